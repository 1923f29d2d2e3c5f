' Collects a date range and either an article range or a client range, then passes them to
' IzvEdnost.Izmeneti with a mode letter, "A" for articles or "K" for clients. NacrtajEkran lays
' out the radio group and the code fields. DrugoLoad sets the defaults: article mode, start date
' today, end date one day later, and the client fields hidden. The two CheckedChanged handlers
' keep only the chosen group's fields visible. IzvrsiPrikaz reads the same option to decide which
' pair of bounds to send and which pair to blank.
Imports System.Environment

Public Class PodgIzmenaArtKom

    Private sTipDokProd() As String = Split(TekParam.TipDokProd, ",")

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "ProdSporedba"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        'Setiranje na realna velicina na ekran
        OpstiPodatociForma("meni-prom_art", 550, fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(1.9!)
        NovGroupRadio(grboxOpt, pnlLev, "p-prik_izm")
        DodPoleRadio("meni-art", optArt)
        DodPoleRadio("meni-komint", optKup)
        ZavrsiGroupRadio(190)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleOpisMe("p-kom_od", 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleOpisMe("p-kom_do", 6, lblKomDo, txtKomDo, lblImeKomDo, 10)
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOd
        txtOd.Value = Today
        ' Checking optArt raises optArt_CheckedChanged only if its state actually changes, which
        ' shows the article fields; the client fields are hidden explicitly below because optKup's
        ' handler does not run while it stays unchecked.
        optArt.Checked = True
        IminjataPostavi()
        btnEkran.Checked = True
        txtKom.Visible = False
        txtKomDo.Visible = False
        lblKom.Visible = False
        lblImeKom.Visible = False
        lblKomDo.Visible = False
        lblImeKomDo.Visible = False
        ' The end date is derived from the start date, so on 10 March the range defaults to 10
        ' March to 11 March.
        txtDo.Value = txtOd.Value.AddDays(1)
    End Sub

    Private Sub IminjataPostavi()
        txtKom.Name = "tKom"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = ZgolemenaVisina(2.9!)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim KatArt As Boolean = True
        Dim dat_od, dat_do As String
        ' Both dates are passed as text from ToString, so their format follows the current culture
        ' settings.
        dat_od = txtOd.Value.ToString : dat_do = txtDo.Value.ToString
        ' KatArt is always True, so this only tests whether optArt is checked; with both options
        ' in one radio group, the else branch is the client case.
        If optArt.Checked = KatArt Then
            ' In article mode the client bounds go as empty strings with mode A; the client branch
            ' mirrors this with empty article bounds and K, so text left in hidden fields is never
            ' sent.
            IzvEdnost.Izmeneti(KadeIzv, dat_od, dat_do, "", "", txtArtOd.Text, txtArtDo.Text, "A")
        Else
            IzvEdnost.Izmeneti(KadeIzv, dat_od, dat_do, txtKom.Text, txtKomDo.Text, "", "", "K")
        End If
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
    End Function

    Private Sub optArt_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optArt.CheckedChanged
        Dim KatArt As Boolean = True
        ' Each handler toggles only its own six controls; switching options raises both handlers,
        ' one for the option turned off and one for the option turned on, so the two groups swap
        ' visibility together.
        If optArt.Checked = KatArt Then
            txtArtOd.Visible = True
            txtArtDo.Visible = True
            lblArt.Visible = True
            lblImeArt.Visible = True
            lblArtDo.Visible = True
            lblImeArtDo.Visible = True
        Else
            txtArtOd.Visible = False
            txtArtDo.Visible = False
            lblArt.Visible = False
            lblImeArt.Visible = False
            lblArtDo.Visible = False
            lblImeArtDo.Visible = False
        End If
    End Sub

    Private Sub optKup_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optKup.CheckedChanged
        Dim KatArt As Boolean = True
        If optKup.Checked = KatArt Then
            txtKom.Visible = True
            txtKomDo.Visible = True
            lblKom.Visible = True
            lblImeKom.Visible = True
            lblKomDo.Visible = True
            lblImeKomDo.Visible = True
        Else
            txtKom.Visible = False
            txtKomDo.Visible = False
            lblKom.Visible = False
            lblImeKom.Visible = False
            lblKomDo.Visible = False
            lblImeKomDo.Visible = False
        End If
    End Sub
End Class
