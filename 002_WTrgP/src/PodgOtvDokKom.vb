''' <summary>
''' Builds a two-panel parameter screen of text fields and two checked lists, then hands every
''' entered value to IzvFin.OtvDokKom. NacrtajEkran lays the controls out into pnlLev and pnlDesen,
''' and DrugoLoad then sizes and fills the lists. IzvrsiPrikaz reads the text fields and the checked
''' list items at display time. Two Validated handlers keep txtOrgEd and txtGOrgEd from both holding
''' a value.
''' </summary>
Public Class PodgOtvDokKom
    Inherits PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()

    End Sub

#Region "Nasledeno"

    Protected Overrides Function ImeIzvestaj() As String
        Return ""

    End Function

    Protected Overrides Sub NacrtajEkran()
        'Forma Pozicioni Parametri
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("a-promtar", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        ' Fields added after NovContainer/NovBezGroup go into pnlLev until ZavrsiNovBezGroup
        ' closes the group and pnlDesen is opened.
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(1)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' Reuses lblOd, so txtDo has no caption of its own and sits beside txtOd as the end of the
        ' same range.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("meni-komint", 6, lblKomint, txtKomintOd)
        DodPoleMeDesnoTxt(1, 6, lblKomint, txtKomintDo)
        ' The same label is passed as both caption and field.
        DodPoleMe("prazen", 30, lblImeKomintOd, lblImeKomintOd)

        DodPoleOpisMe("m-kto", 6, lblKonto, txtKonto, lblImeKonto, 10)
        ' These captions come from AltIm.NajdiOpcImeMaska instead of a fixed resource key.
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-gr_pat"), 5, lblGrPat, txtGrPat, lblImeGrPat, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 4, lblKomerc, txtKomerc, lblImeKomerc, 10)

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        NovBezGroup()
        DodPoleOpisMe("meni-kdr1", 6, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpisMe("meni-kdr2", 6, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpisMe("meni-kdr3", 6, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpisMe("podelba4", 6, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpisMe("podelba5", 6, lblPod5, txtPod5, lblImePod5, 10)
        DodPoleOpisMe("podelba6", 6, lblPod6, txtPod6, lblImePod6, 10)
        DodPoleOpisMe("podelba7", 6, lblPod7, txtPod7, lblImePod7, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)

        ' lstGradovi and lstReg are only laid out here; their items are loaded in DrugoLoad.
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)

        NadoluTekMe(1.2)
        DodPoleMe("m-region", 12, lblReg, lstReg)
        ZavrsiNovBezGroup()

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtOrgEd
        btnEkran.Checked = True
        ' Size is set after layout, and the list is filled from the "Grad" source.
        lstGradovi.Height = 60
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")

        lstReg.Height = 60
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")

    End Sub

    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim regionire As String
        Dim mesto As String
        ' DajCekiraniPoNovo gives the checked items as one string, which is passed on unchanged.
        mesto = lstGradovi.DajCekiraniPoNovo
        regionire = lstReg.DajCekiraniPoNovo
        ' Arguments are positional, so their order must match OtvDokKom's parameters; regionire
        ' goes before mesto, and the dates go as Value, not Text.
        IzvFin.OtvDokKom(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, txtOd.Value, txtDo.Value, _
        txtKomintOd.Text, txtKomintDo.Text, txtPod1.Text, txtPod2.Text, _
        txtPod3.Text, txtPod4.Text, txtPod5.Text, txtPod6.Text, txtPod7.Text, _
        regionire, mesto, txtTipKup.Text, txtKonto.Text, txtKomerc.Text, txtGrPat.Text, txtDivizija.Text)
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' Filling txtOrgEd clears txtGOrgEd; only a trimmed, non-empty value counts.
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If

    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        ' No Trim here, so a value of only spaces in txtGOrgEd still clears txtOrgEd.
        If txtGOrgEd.Text <> "" Then
            txtOrgEd.Text = ""
        End If

    End Sub

    Protected Overrides Function DefMeniLevo() As String()
    End Function

#End Region


End Class
