' Builds a parameter form for a sales report and hands the entered filters to IzvKomerc.ProdPoAkc.
' The base class PodgOpst drives it: NacrtajEkran lays out the controls, DrugoLoad repositions
' some of them and fills in defaults, and IzvrsiPrikaz turns the control values into the report
' arguments. The three Validated handlers keep the single org-unit code, the org-unit group code
' and the org-unit checklist mutually exclusive. IzvrsiPrikaz still applies its own precedence in
' case more than one of them is filled.
Imports WTrgP.IzgledPrint
Imports WTrgP.Konverzija
Imports WTrgP.ProcFunk
Imports WTrgP.Baznite
Imports WTrgP.Utils
Imports WTrgP.Greski


Public Class PodgProdPoAkcCena
    Inherits PodgOpst

    Private KojaFirma As String = TekParam.KojaFirma
    Private PoNetoCeni As String = TekParam.PoNetoCeni

    ''' <summary>
    ''' The base constructor receives an empty string plus AktMoznost, and InitializeComponent runs
    ''' only after the base is built.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The base class uses this title for the report.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String
        Return "PRODA@BA PO AKCISKI RABAT"
    End Function

    ''' <summary>
    ''' Each NovContainer, NovGroup or NovBezGroup opened here is closed by its ZavrsiGroup or
    ''' ZavrsiNovBezGroup before the next one starts, and DefContainer runs last. The left panel
    ''' holds dates, clients, the option code, the VAT box and the org-unit group; the right panel
    ''' holds the article, two five-field groups, location and cities.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.1F)
        DodPoleMe("datum", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 9, lblch, chSite)
        DodPoleMeDesnoTxt(1, 9, lblch, chDatVnes)


        NadoluTekMe(0.1F)
        DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleOpisMe("komint", 6, lblKom1, txtKom1, lblImeKom1, 10)
        DodPoleOpisMe("opcii", 2, lblPoArt_PoDok, txtPoArt_PoDok, lblArtDok, 10)
        DodPoleMe("prazen", 15, SoDDV, chSoDDV)

        ZavrsiNovBezGroup()

        NovGroup(grboxOrgEd, "prazen")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPole("p-po_izbor", 10, lblLstOE, lstOrgEd)

        NadoluTekMe(1)
        ZavrsiGroup(390)


        NovContainer(pnlDesen)

        NovGroup(grboxArtikl, "p-art")
        DodPoleOpis("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
        DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
        DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrand, txtBrandOd, lblImeBrand, 10)

        ZavrsiGroup(390)

        NovGroup(grboxPodArt, pnlDesen, "p-pod_art")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        ZavrsiGroup(390)

        NovGroup(grboxPodKom, pnlDesen, "p-pod_kom")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        ZavrsiGroup(390)

        NovBezGroup()
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)

        ZavrsiNovBezGroup()

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOd


        ' Fixed Top values (90, 115, 145) override where NacrtajEkran placed the two client rows
        ' and the option row.
        txtKom.Top = 90
        lblKom.Top = 90
        lblImeKom.Top = 90

        txtKom1.Top = 115
        lblKom1.Top = 115
        lblImeKom1.Top = 115

        lblPoArt_PoDok.Top = 145
        txtPoArt_PoDok.Top = 145
        lblArtDok.Text = resTek.GetStrRob("m-artdok")
        lblArtDok.Top = 145


        chSite.Text = resTek.GetStrRob("p-check")
        ' Only the start date gets a default, DatVre.PrvDatumGod(Now); the end date keeps its
        ' control default.
        txtOd.Value = DatVre.PrvDatumGod(Now)

        lstOrgEd.Height = 60
        lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("OrgEd")

        lstGradovi.Height = 60
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")

        ' Aligns the entry-date checkbox under the end date, which sits on the same layout row as
        ' chSite.
        chDatVnes.Left = txtDo.Left
        chDatVnes.Text = resTek.GetStrRob("p-po_datvnes")

        UnvFunkcii.PostaviDefSifBrand(txtBrandOd)
        chSoDDV.Text = resTek.GetStrRob("mp-So_danok")
        ' The option code starts as "A" and is passed through unchanged as the last ProdPoAkc
        ' argument.
        txtPoArt_PoDok.Text = "A"

        grpKadePrikazi.Visible = False
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOd
    End Sub
    Protected Overrides Function TocnaVisina() As Integer ' Integer
        Return ZgolemenaVisina(2.9F)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()

        ' The constant equals True, so comparisons against it simply test for True.
        Const DATUMI_SE_KONTROLIRANI = True
        Dim OdDatString As String
        Dim DoDatString As String
        Dim Grads As String = ""
        Dim OrgEdVo As String = ""
        Dim OrgEdPodThis As String = ""
        Dim PoDatVnes As String = "D"
        Dim cNeto As DaNe = DaNe.Da
        Dim Greska As Greski

        'OrgEd
        If txtOrgEd.Text.Trim <> "" Then   'ima orgEd
            ' A typed single org unit wins over everything else. Example: txtOrgEd " 12 " gives
            ' OrgEdVo "12" and OrgEdPodThis "".
            OrgEdVo = txtOrgEd.Text.Trim
            OrgEdPodThis = ""
        ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
            ' With only a group code, BazaGrOrg loads it. OrgEdPodThis gets the group's unit list
            ' only when Podigni returns True; otherwise it stays "".
            Dim GrOrg As New BazaGrOrg
            If GrOrg.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Greska) = DATUMI_SE_KONTROLIRANI Then
                OrgEdPodThis = GrOrg.DajNizaOrgEd
            End If
            OrgEdVo = ""
        Else
            OrgEdVo = ""
            ' With both text fields blank, the checked list items are used; this may be empty,
            ' meaning no org-unit restriction is passed.
            OrgEdPodThis = lstOrgEd.DajCekirani
        End If

        ' When chSite is checked, both date strings are empty instead of the control values.
        If chSite.Checked = False Then
            OdDatString = Konv.ObjVoStr(txtOd.Value)
            DoDatString = Konv.ObjVoStr(txtDo.Value)
        Else
            OdDatString = ""
            DoDatString = ""
        End If

        ' Cities are always taken from the checklist; there is no text alternative.
        Grads = lstGradovi.DajCekirani


        If chDatVnes.Checked = DATUMI_SE_KONTROLIRANI Then
            ' PoDatVnes stays "D" unless the entry-date checkbox is checked, which makes it "V".
            PoDatVnes = "V"
        End If

        If chSoDDV.Checked = False Then
            ' cNeto defaults to DaNe.Da and becomes DaNe.Ne only when the VAT checkbox is cleared.
            cNeto = DaNe.Ne
        End If

        ' Apart from the org-unit values, every text field is passed untrimmed. The first argument
        ' is always the literal "G".
        IzvKomerc.ProdPoAkc("G", OrgEdVo, OrgEdPodThis, _
        OdDatString, DoDatString, txtArtOd.Text, txtArtDo.Text, txtBrandOd.Text, txtKom.Text, txtKom1.Text, _
        txtGr.Text, txtPodg.Text, txtLok.Text, Grads, PoDatVnes, _
        txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, _
        txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, _
        cNeto, txtPoArt_PoDok.Text)


    End Sub

#Region "Promeni Datum"

    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles txtOd.ValueChanged, txtDo.ValueChanged
        ' Changing either date clears chSite, so picking a date turns date filtering back on.
        chSite.Checked = False
    End Sub
#End Region

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' A non-empty single unit clears the list checks and the group code so that only one
        ' source stays filled.
        If txtOrgEd.Text <> "" Then
            lstOrgEd.Decekiraj()
            txtGOrgEd.Text = ""
        End If
    End Sub
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        ' Mirrors the single-unit handler: a group code clears the list and the single unit.
        If txtGOrgEd.Text <> "" Then
            lstOrgEd.Decekiraj()
            txtOrgEd.Text = ""
        End If

    End Sub

    '/
    'metod: lstOrgEd.Validated
    'vnesenaOrgEd: Reset OrgEd 
    '/
    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        Const ZNACI_NESTO_NAPISANO = True
        ' Checking any list item clears both text fields. Without this, IzvrsiPrikaz would ignore
        ' the checks whenever either text field still held a value.
        If lstOrgEd.DaliECekirano = ZNACI_NESTO_NAPISANO Then
            txtOrgEd.Text = ""
            txtGOrgEd.Text = ""
        End If
    End Sub


End Class
