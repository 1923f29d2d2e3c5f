' Builds a label-printing parameter form whose fields and print path depend on the mode string
' held in sKojIzv. NacrtajEkran lays out the controls, adding date fields only for "KASA" and
' price level plus free text only for "NIVO". DrugoLoad then hides the standard output buttons,
' fills defaults, shows the configured printer and renames controls. IzvrsiPrikaz reads the fields
' and builds PecEtik for "NIVO" or PecEtik2 for any other value. KojIzv must be set before
' NacrtajEkran and DrugoLoad run, since both branch on it.
Imports System.Drawing.Printing
Imports Microsoft
Imports System.Resources

Public Class PodgEtik
    Inherits PodgOpst

    ''' <summary>
    ''' Compared only against "KASA" and "NIVO"; any other value, including an empty one, follows
    ''' the else branches.
    ''' </summary>
    Private sKojIzv As String
    Private ProcitajKonfig As New Zemi

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String

        Return ""

    End Function

    Protected Overrides Function ImeInterno() As String

    ' Concatenates ImeNaUserot, the mode and "Etik", so each mode gets a distinct name; with mode
    ' "KASA" the tail is "KASAEtik".
    Return ImeNaUserot & sKojIzv & "Etik"

    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-prom_art", 550, fontTekNum, 9, 880)

        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovBezGroup()

        NadoluTekMe(0.01)

        If sKojIzv = "KASA" Then
            DodPoleMe("m-datdok", 8, lblOd, txtOd)
            DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        End If

        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)

        If sKojIzv = "NIVO" Then
            DodPoleOpisMe("m-nivoceni", 3, lblImeKartKor, txtSifra_CeniKartKor, lblDodImeKartKor, 10)
            DodPoleMe("p-slob_tekst", 16, lblTxt, txtTxt)
        End If

        NadoluTekMe(0.5)

        DodPoleMe("p-br_lab", 6, lblBrEtik, txtBrEtik)
        NadoluTekMe(0.3)

        ' The caption is replaced in IminjataPostavi, and toggling this box shows or hides the
        ' radio group built below.
        DodPoleMe("prazen", 18, lblZaliha, chZaliha)


        NadoluTekMe(0.5)

        ZavrsiNovBezGroup()
        NovGroupRadio(grboxKoiArt, pnlLev, "prazen")
        DodPoleOpis("m-oe", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 15)
        NadoluTek(0.3)

        DodPoleRadio("p-nenula", optNeNula)
        DodPoleRadio("p-poz", optPoz)
        DodPoleRadio("p-neg", optNeg)

        ' Default choice, so IzvrsiPrikaz maps to NeNula unless the user picks another option.
        optNeNula.Checked = True

        ZavrsiGroupRadio(380)


        Me.Controls.Add(lblStampac)

        NovContainer(pnlDesen)

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()

        If sKojIzv = "NIVO" Then
            Me.ActiveControl = txtArtOd
        Else
            ' Every mode other than "NIVO" starts on the date field, which NacrtajEkran places
            ' only in "KASA" mode.
            Me.ActiveControl = txtOd
        End If

        Me.btnEkran.Visible = False
        Me.btnPreview.Visible = False
        Me.btnPrint.Visible = False
        Me.btnXLS.Visible = False
        Me.btnTxt.Visible = False
        ' Shrinks the group by 70 and moves it down 60, so its bottom edge ends 10 higher than
        ' before.
        With Me.grpKadePrikazi
            .Height = .Height - 70
            .Top = .Top + 60
        End With
        Me.grpKadePrikazi.Text = ""
        ' Defaults to price level "2" and one label per article.
        Me.txtSifra_CeniKartKor.Text = "2"
        Me.txtBrEtik.Text = "1"

        With Me.lblStampac
            ' Shows the configured printer name 20 pixels above cmdPrikazi.
            .Text = Zemi.ZemiKonfig("Stampac")
            .Left = cmdPrikazi.Left
            .Top = cmdPrikazi.Top - 20
            .BackColor = Color.FromArgb(204, 232, 214)
            .Font = New System.Drawing.Font("Tahoma", 10, FontStyle.Bold)
            .Width = 200
            .Height = 20
        End With

        ' Stays hidden until chZaliha is checked.
        grboxKoiArt.Visible = False

        IminjataPostavi()
    End Sub

    Private Sub IminjataPostavi()

        Me.txtOd.Name = "dOd"
        Me.txtDo.Name = "dDo"

        Me.txtArtOd.Name = "tArtOd"
        Me.txtArtDo.Name = "tArtdo"
        Me.txtSifra_CeniKartKor.Name = "tSifraCeniKartKor"
        Me.txtTxt.Name = "tTxt"
        Me.txtBrEtik.Name = "tBrEtik"

        chZaliha.Text = resTek.GetStrRob("p-orged_zal")

    End Sub

    Protected Overrides Sub NaknPoPotv()
        If sKojIzv = "NIVO" Then
            Me.ActiveControl = txtArtOd
        Else
            Me.ActiveControl = txtOd
        End If
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = ZgolemenaVisina(2.8)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()

        Dim DaNe As Boolean = True

        Dim sOd As String = txtOd.Value.ToString
        Dim sDo As String = txtDo.Value.ToString

        If sKojIzv = "NIVO" Then

            Dim Zal As KojaZaliha

            ' Options are tested in order, so Negativni is chosen whenever neither of the first
            ' two is checked.
            If optNeNula.Checked = DaNe Then
                Zal = KojaZaliha.NeNula
            ElseIf optPoz.Checked = DaNe Then
                Zal = KojaZaliha.Pozitivni
            Else
                Zal = KojaZaliha.Negativni
            End If

            Dim Etik As PecEtik = New PecEtik(Me, Me.txtArtOd.Text, Me.txtArtDo.Text, Me.txtSifra_CeniKartKor.Text, Konv.ObjVoInt(Me.txtBrEtik.Text), Me.txtTxt.Text.Trim, Zal, Me.txtOrgEd.Text, Me.chZaliha.Checked)
        Else
            ' Taken for "KASA" and any other non-"NIVO" mode, passing the date strings and the
            ' fixed "NoviCKasa" argument.
            Dim Etik2 As PecEtik2 = New PecEtik2(Me, sOd, sDo, Me.txtArtOd.Text, Me.txtArtDo.Text, Konv.ObjVoInt(Me.txtBrEtik.Text), "NoviCKasa")
        End If


    End Sub

    Public Property KojIzv() As String
        Get
            KojIzv = sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    Private Sub chZaliha_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chZaliha.CheckedChanged

        ' Group visibility always mirrors the checkbox state.
        If chZaliha.Checked = True Then
            Me.grboxKoiArt.Visible = True
        Else
            Me.grboxKoiArt.Visible = False

        End If

    End Sub

End Class
