''' <summary>
''' Form for a materials report filtered by organisational unit or unit group, a date range and
''' article attributes. NacrtajEkran lays the fields out in a left and a right panel, and DrugoLoad
''' then fills in defaults and renames the inputs. Before display, IzvrsiPredPrikaz stores the
''' permitted org units for the report. IzvrsiPrikaz then collects every filter and hands them to
''' IzvMater.RazlC_PoNacPlak. The Validated handlers keep the org unit and the group mutually
''' exclusive, and any date edit clears the chSite check box so the dates take effect.
''' </summary>
Public Class PodgProdKPromet

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String


    End Function
    Protected Overrides Function ImeInterno() As String

        Return modPrv.ImeNaUserot & "PodgProdKPromet"
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)
        NovContainer(pnlLev)

        NovBezGroup()
        NadoluTekMe(0.01F)
        ' Left panel: org unit and unit group, then the From/To date pair on one row, with the To
        ' picker placed right of the From label, then the chSite check box.
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 9, lblch, chSite)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.01F)

        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)

        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        ' The captions for subgroup, brand and the seven article attributes are looked up through
        ' AltIm.NajdiOpcImeMaska rather than used as fixed keys.
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brend"), 6, lblBrend, txtBrend, lblImeBrend, 10)

        NadoluTekMe(1.0F)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)

        ZavrsiNovBezGroup()

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtOrgEd

        chSite.Text = modPrv.resTek.GetStrRob("p-check")

        'Default ima samo po godini
        txtOd.Value = DatVre.PrvDatumGod(Now)

        ' A fixed org-unit restriction wins and locks both org fields. Otherwise the default org
        ' unit is used, then the default group, and finally unit "1".
        If Zemi.OgraniciSamoNaOrgedIzv <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = True
            txtGOrgEd.ReadOnly = True
        ElseIf Not TekParam.DefOrg = "" Then
            txtOrgEd.Text = TekParam.DefOrg
        ElseIf Not TekParam.DefGrOrg = "" Then
            txtGOrgEd.Text = TekParam.DefGrOrg
        Else
            txtOrgEd.Text = "1"
        End If

        IminjataPostavi()
    End Sub

    Private Sub IminjataPostavi()

        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        txtDrugo6.Name = "tDrugo6"
        txtOd.Name = "dtOd"
        txtDo.Name = "dtDo"

        txtArtOd.Name = "ArtOd"
        txtArtDo.Name = "tArtDo"

        txtGr.Name = "tGr"
        txtPodg.Name = "tPodg"

        txtBrend.Name = "tBrend"

        btnEkran.Name = "bEkran"
        btnPreview.Name = "bPreview"
        btnPrint.Name = "bPrint"

    End Sub
    Protected Overrides Sub NaknPoPotv()
        ' After confirmation, focus returns to the org-unit field, as it does on load.
        ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.6F)
    End Function
    Protected Overrides Function IzvrsiPredPrikaz() As Boolean
        Dim ter() As String
        ' The array filled from the org unit and group fields becomes the report's org-unit
        ' restriction, and returning True lets display go ahead.
        UnvFunkcii.DajOrgEdPrivil(ter, txtOrgEd.Text, txtGOrgEd.Text, "", "", "", "")
        IzvestajotESoOrgEd = True
        SakamIzvZaOrgEd = ter
        Return True

    End Function
    Protected Overrides Sub IzvrsiPrikaz()

        Dim Pocetok As String
        Dim Kraj As String
        Dim NOrgEd As String = ""

        ' When chSite is checked the dates are ignored, and Pocetok and Kraj are passed as
        ' Nothing.
        If chSite.CheckState = CheckState.Unchecked Then
            Pocetok = Convert.ToString(txtOd.Value)
            Kraj = Convert.ToString(txtDo.Value)
        End If


        ' A group given without an org unit is expanded to its org-unit list through BazaGrOrg. If
        ' the group cannot be loaded, NOrgEd stays empty.
        If txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then

            Dim BGrOrg As New BazaGrOrg
            Dim Greski As Greski

            If BGrOrg.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Greski) = True Then
                NOrgEd = BGrOrg.DajNizaOrgEd
            End If
        End If


        IzvMater.RazlC_PoNacPlak(KadeIzv,
                    txtOrgEd.Text, NOrgEd, Pocetok, Kraj,
        txtArtOd.Text, txtArtDo.Text, txtGr.Text, txtPodg.Text, txtDrugo1.Text, txtDrugo2.Text,
        txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtDrugo6.Text, txtDrugo7.Text, txtBrend.Text)

    End Sub

    ''' <summary>
    ''' Shared by both pickers: editing either date means the user wants a range, so chSite is
    ''' cleared.
    ''' </summary>
    Private Sub txtOd_ValueChanged(sender As Object, e As EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' Entering a group clears the org unit, and txtOrgEd_Validated does the reverse, so whichever
    ''' field was validated last wins.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(sender As Object, e As EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtOrgEd_Validated(sender As Object, e As EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return {"", "a-ispfakt", "a-kalk", "", "a-anal_devfakt", "a-anal_devkalk", "a-anal_naracki", "", "a-kartart", "h-F8p", "h-F11", "h-F12"}
    End Function

End Class
