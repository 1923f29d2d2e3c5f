Public Class PodgIzvOsigKomint
    Inherits PodgOpst

    ' Za smestuvanje na opseg na privilegii.
    Private cPrivFilt As PrivFilt

    ' Na koja firma rabotam
    Private KojaFirma As String = TekParam.KojaFirma.Trim

    ' Izgradba.
    Sub New(ByVal AktMoznost As String)

        ' This call is required by the Windows Form Designer.
        MyBase.New("", AktMoznost)
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ' Za imeto/imeto na reportot
    Protected Overrides Function ImeIzvestaj() As String
        Return Nothing
    End Function

    ' Za imeto na reportot vo baza.
    'VAZNO: Vo momentov ne pravi razlika megju razlicni pecatenja.
    Protected Overrides Function ImeInterno() As String
        ' VB's & treats an unset KojIzv as empty, so for user U1 the name is U1KartArt, shared by
        ' all three report types.
        Return ImeNaUserot & KojIzv & "KartArt"
    End Function

    ' Kade vo baza da ja proveri definicijata na pecateweto.
    Protected Overrides Function PregledKadeDef() As String
        Return "G"
    End Function

    ' Nacrtuvanje na ekranot.
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-kart_art", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'Definiranje na levata i na desnata strana.
        NovContainer(pnlLev)

        NovBezGroup()

        NadoluTekMe(0.01)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        DodPoleOpisMe("komint", 6, lblSifKup, txtSifKup, lblImeKup, 10)

        DodPoleMe("m-datfakt", 8, lblOd, txtOd)
        ' The end date sits right of the start date under the shared lblOd, so the caption change
        ' for optFaktRaskn covers both dates.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("m-staridok", 5, lblStariDok, chStariDok)
        ZavrsiNovBezGroup()

        NovGroupRadio(grboxOpt, pnlLev, "p-prik")
        DodPoleRadio("m-faktprijava", optFaktPrijava)
        DodPoleRadio("m-realprod", optRealProd)
        DodPoleRadio("m-faktraskn", optFaktRaskn)
        ZavrsiGroup(200)

        NovContainer(pnlDesen)
        ZavrsiNovBezGroup()


        ' Reset na containers.
        DefContainer()

    End Sub

    ' Sekoja maska pooedinecno si go preoptovaruva ovoj metod.
    Protected Overrides Sub DrugoLoad()
        ' Postavuvanje na fokusot.
        Me.ActiveControl = txtOrgEd
        ' Start date defaults to yesterday; the end date is not preset.
        txtOd.Value = System.DateTime.Today.AddDays(-1)
        optFaktPrijava.Checked = True

        ' Post. ime - koristi se za vnes na nozhot.
        IminjataPostavi()
        PostaviPrivFilt()
        btnEkran.Checked = True
        chStariDok.Checked = False

    End Sub


    ' Postavuvanje na imiwa
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        btnEkran.Name = "bEkran"
        btnPreview.Name = "bPreview"
        btnPrint.Name = "bPrint"
    End Sub


    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim p As Boolean = True
        Dim p_TipPrg As String
        ' Any state other than the first two options, including none checked, maps to "3".
        If optFaktPrijava.Checked = True Then
            p_TipPrg = "1"
        Else
            If optRealProd.Checked = True Then
                p_TipPrg = "2"
            Else
                p_TipPrg = "3"
            End If
        End If
        ' Pristapot kon interfejsot za pecatewe
        Dim p_StariDok As String
        ' p is always True, so "D" means the box is ticked and "N" that it is not.
        If chStariDok.Checked = p Then
            p_StariDok = "D"
        Else
            p_StariDok = "N"
        End If

        IzvMater.OsigPob(KadeIzv, txtOrgEd.Text, txtSifKup.Text, Konv.ObjVoDate(txtOd.Text), Konv.ObjVoDate(txtDo.Text), p_TipPrg, p_StariDok)

    End Sub

    Private sKojIzv As String
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    Protected Overrides Function DefMeniLevo() As String()
        Return Nothing
    End Function

    Private Sub PostaviPrivFilt()
        'Smestuvanje i proverka na dadeniot opseg na privilegii.
        cPrivFilt = New PrivFilt
        cPrivFilt.RazresiPrivil(Me, AktMoznost)
    End Sub

    Private Sub optFaktRaskn_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optFaktRaskn.CheckedChanged
        ' Runs on both check and uncheck: the date caption follows this option, and both branches
        ' choose preview, so leaving this option also selects preview.
        If optFaktRaskn.Checked = True Then
            lblOd.Text = modPrv.resTek.GetStrRob("m-datzatvoddo")
            btnPreview.Checked = True
        Else
            lblOd.Text = modPrv.resTek.GetStrRob("m-datfakt")
            btnPreview.Checked = True

        End If
    End Sub

    Private Sub optRealProd_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optRealProd.CheckedChanged
        If optRealProd.Checked = True Then
            btnPreview.Checked = True
        End If
    End Sub

    Private Sub optFaktPrijava_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optFaktPrijava.CheckedChanged
        If optFaktPrijava.Checked = True Then
            btnEkran.Checked = True
        End If
    End Sub

End Class
