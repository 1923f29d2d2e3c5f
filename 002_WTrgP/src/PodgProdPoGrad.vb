' Builds and runs a report filter screen for sales by city: it lays out filter fields, fills its
' lists on load, and on run passes the collected filters to a report routine in IzvKomerc. The
' constructor stores the option string bKojaOpc, and three methods check it: NacrtajEkran,
' DrugoLoad and IzvrsiPrikaz. When bKojaOpc is "KOMPL", the screen adds a partner field, two
' grouping checkboxes and a document-type tab, and the run goes to ProdPoGrad_Kompl. In any other
' case the run goes to ProdPoGrad. A one-shot timer checks the document types saved in
' TekParam.TipDokProd shortly after construction.
Option Strict On
Imports System.Windows.Forms
Imports System.Data.SqlClient


Public Class PodgProdPoGrad
    Inherits PodgOpst

    ''' <summary>
    ''' Keeps the option string for later layout and run decisions, then starts a 500 ms timer whose
    ''' tick handler turns it off, so it fires only once.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String, ByVal wKojaOpc As String)
        MyBase.New("", AktMoznost, True)

        InitializeComponent()

        bKojaOpc = wKojaOpc

        bTimer = New Timer
        bTimer.Interval = 500
        bTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' Error provider shared by txtDrugo1 to txtDrugo5; NacrtajEkran makes this form its container.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabTipDok As New OpstEdenTabPage("", TipoviEkrani.Podg)
    ''' <summary>
    ''' Firm code read once, when the form is created; DrugoLoad uses it to preset chRazbij.
    ''' </summary>
    Private KojaFirma As String = TekParam.KojaFirma

    WithEvents bTimer As Timer
    Private lblOrgEd As New Label, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing, True)
    Private lblGOrgEd As New Label, lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing, True)
    Private lblLstOE As New Label
    Private lstOrgEd As New OpstChkListBox
    Private lblArt As New Label, lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo As New Label, lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 20, lblImeArtDo, Nothing)
    Private lblSifra As New Label, lblImeSifra As New Label, lblImeSifraOd As New Label
    Private WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeSifraOd, Nothing)
    Private WithEvents txtSifraDo As New TugaSifra("Komint", 6, lblImeSifra, Nothing)
    Private lblGradovi As New Label
    Private lstGradovi As New OpstChkListBox
    Private lblKom As New Label, lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblOd As New Label, lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblch As New Label
    Private chDatVnes As New OpstCheckBox
    Private lblBrand As New Label, lblImeBrand As New Label
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 6, lblImeBrand, Nothing)
    Private lblPoKom As New Label
    Private chKom As New OpstCheckBox
    Private lblPoArt As New Label
    Private chArt As New OpstCheckBox
    Private lblGr As New Label, lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New Label, lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblPod1 As New Label, lblImePod1 As New Label
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Private lblPod2 As New Label, lblImePod2 As New Label
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Private lblPod3 As New Label, lblImePod3 As New Label
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Private lblPod4 As New Label, lblImePod4 As New Label
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Private lblPod5 As New Label, lblImePod5 As New Label
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    Private lblImeDr1 As New Label, lblImeDr2 As New Label, lblImeDr3 As New Label, lblImeDr4 As New Label, lblImeDr5 As New Label
    Private lblDr1 As New Label, lblDr2 As New Label, lblDr3 As New Label, lblDr4 As New Label, lblDr5 As New Label
    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Private lblTipKup As New Label, lblImeKup As New Label
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)
    Private lblSifraTip As New Label, lblImeSifraTip As New Label
    Private WithEvents txtSifraTip As New TugaSifra("TipKomint", 3, lblImeSifraTip, True, Nothing)
    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox
    Private lblRazbij As New Label
    Private chRazbij As New OpstCheckBox
    Private grboxArtikl As New GroupBox
    Private grboxOrgEd As New GroupBox
    Private grboxGrad As New GroupBox
    Private grboxPodKom As New GroupBox
    Private grboxPodArt As New GroupBox

    Dim lblTipDokProd As New Label
    Dim lstTipDokProd As New OpstChkListBox

    ''' <summary>
    ''' Option passed to the constructor; "KOMPL" switches on the extended layout and the
    ''' ProdPoGrad_Kompl call, and any other value gives the plain variant.
    ''' </summary>
    Private bKojaOpc As String

    Protected Overrides Function ImeIzvestaj() As String
        Return "PRODA@BA PO GRADOVI"
    End Function

    ''' <summary>
    ''' Fields are added in call order. The left panel gets the city list, the article group and the
    ''' date rows; the right panel gets a tab set with the basic and division tabs, plus a
    ''' document-type tab in KOMPL mode.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovGroup(grboxGrad, pnlLev, "prazen")
        DodPole("p-po_izbor", 10, lblGradovi, lstGradovi)
        ' Extra vertical space in KOMPL mode makes room for the taller city list, which DrugoLoad
        ' sets to 195 there instead of 100.
        NadoluTekMe(3)
        If bKojaOpc = "KOMPL" Then
            NadoluTekMe(3)
        End If


        ZavrsiGroup(390)

        NovGroup(grboxArtikl, pnlLev, "p-art")
        DodPoleOpis("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
        DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
        DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrand, txtBrandOd, lblImeBrand, 10)
        ZavrsiGroup(390)

        NovBezGroup()
        DodPoleMe("datum", 8, lblOd, txtOd)
        ' The end date sits on the same row as the start date and reuses lblOd as its label.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 9, lblch, chSite)
        ' chDatVnes shares the row with chSite; DrugoLoad later aligns it under txtDo.
        DodPoleMeDesnoTxt(1, 9, lblch, chDatVnes)

        If bKojaOpc = "KOMPL" Then
            NadoluTekMe(0.5)
            DodPoleMe("po-komintenti", 9, lblPoArt, chKom)
            DodPoleMe("p-po_art", 9, lblPoKom, chArt)
        End If
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)

        NovTabCelAnchorGore(MojTabCel, 500)

        NovTabEden("tab-osnoven", MojTabOsnoven, MojTabCel)

        NovContainer(MojTabOsnoven)

        NovGroup(grboxOrgEd, MojTabOsnoven, "prazen")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPole("p-po_izbor", 10, lblLstOE, lstOrgEd)
        NadoluTekMe(1.2)
        ZavrsiGroup(390)

        NovBezGroup()
        DodPoleMe("meni-komint", 6, lblSifra, txtSifraOd)
        DodPoleMeDesnoTxt(1, 6, lblSifra, txtSifraDo)
        ' Separate row showing the name looked up for txtSifraOd; DrugoLoad moves it to line up
        ' with lblSifra.
        DodPoleMe("prazen", 30, lblImeSifraOd, lblImeSifraOd)
        If bKojaOpc = "KOMPL" Then
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblKom, txtKom, lblImeKom, 10)
        End If
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
        DodPoleOpisMe("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        ' chRazbij is placed only outside KOMPL mode, but IzvrsiPrikaz reads it in both modes. In
        ' KOMPL it therefore keeps its preset state from DrugoLoad.
        If bKojaOpc <> "KOMPL" Then
            DodPoleMe("prazen", 15, lblRazbij, chRazbij)
        End If

        ZavrsiNovBezGroup()

        NovTabEden("podelba", MojTabPodelba, MojTabCel)

        NovContainer(MojTabPodelba)

        NovGroup(grboxPodKom, MojTabPodelba, "p-pod_kom")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        ZavrsiGroup(390)

        NovGroup(grboxPodArt, MojTabPodelba, "p-pod_art")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        ZavrsiGroup(390)

        If bKojaOpc = "KOMPL" Then

            NovTabEden("tab-tip-dok", MojTabTipDok, MojTabCel)

            NovContainer(MojTabTipDok)
            NovBezGroup()

            DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
            ' The document-type list is filled from the stored procedure sp_PodigniMatTipDok, and
            ' only in KOMPL mode.
            lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
            lstTipDokProd.Height = 250
            lstTipDokProd.Width = 200


            ZavrsiNovBezGroup()


        End If
        DefContainer()
    End Sub

    ''' <summary>
    ''' Turns the timer off first so the list is checked only once.
    ''' </summary>
    Private Sub bTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        bTimer.Enabled = False
        ' The stored setting is comma-separated; for example "10,20" becomes {"10","20"}, and
        ' those entries are checked in the list.
        lstTipDokProd.CekirajOdLista(Split(TekParam.TipDokProd, ","))
    End Sub


    ''' <summary>
    ''' Sets the initial values. KOMPL mode forces on-screen output and hides the output choice. The
    ''' start date defaults to the first day of the current year, and the org-unit and city lists
    ''' are filled from their code tables.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = lstGradovi

        chSite.Text = resTek.GetStrRob("p-check")
        If bKojaOpc = "KOMPL" Then
            btnEkran.Checked = True
            grpKadePrikazi.Visible = False
        End If

        txtOd.Value = PrvDatumGod(Now())
        lstOrgEd.Height = 60
        lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("OrgEd")
        lstGradovi.Height = 100
        ' 195 matches the extra space left by NacrtajEkran in KOMPL mode.
        If bKojaOpc = "KOMPL" Then
            lstGradovi.Height = 195
        Else
            lstGradovi.Height = 100
        End If

        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")

        ' Only this firm gets the breakdown checkbox ticked by default.
        If KojaFirma = "WELBEVIO" Then
            chRazbij.CheckState = CheckState.Checked
        End If

        chRazbij.Text = resTek.GetStrRob("p-razbij")

        lblImeSifraOd.Left = lblSifra.Left
        chDatVnes.Left = txtDo.Left
        chDatVnes.Text = resTek.GetStrRob("p-po_datvnes")
        PostaviDefSifBrand(txtBrandOd)

    End Sub

    ''' <summary>
    ''' After confirmation, focus returns to the city list, as it does on load.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = lstGradovi
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2)
    End Function


    ''' <summary>
    ''' Collects the filters and calls the report. Org units are resolved by priority: a single unit
    ''' typed in txtOrgEd wins; otherwise a unit group in txtGOrgEd is expanded to its units;
    ''' otherwise the units checked in lstOrgEd are used.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim bKkor As Boolean = True
        Dim bDoDatum, bOdDat As String
        Dim bOrgEd As String = ""
        Dim bGrOrgTxt As String = ""
        Dim bGrOrg As String = ""
        Dim bVkPodat As DaNe = DaNe.Da
        Dim bMesto As String = ""
        Dim bPoDatumVnes As String = "D"
        Dim bGreska As Greski

        If txtOrgEd.Text.Trim() <> "" Then
            bOrgEd = txtOrgEd.Text.Trim()
            bGrOrg = ""
        ElseIf Not (txtGOrgEd.Text.Trim() = "") And txtOrgEd.Text.Trim() = "" Then
            Dim bGrOrgEd As New BazaGrOrg
            ' If the group cannot be loaded, bGrOrg stays empty.
            If bGrOrgEd.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, bGreska) = bKkor Then
                bGrOrg = bGrOrgEd.DajNizaOrgEd
            End If
            bGrOrgTxt = txtGOrgEd.Text.Trim() + " " + lblGOrgEd.Text.Trim()
            bOrgEd = ""
        Else
            bOrgEd = ""
            bGrOrg = lstOrgEd.DajCekirani
        End If

        ' With chSite checked, ProdPoGrad gets empty date strings. ProdPoGrad_Kompl gets
        ' chSite.Checked and the raw date values instead.
        If chSite.Checked = False Then
            bOdDat = ObjVoStr(txtOd.Value)
            bDoDatum = ObjVoStr(txtDo.Value)
        Else
            bOdDat = ""
            bDoDatum = ""
        End If

        ' Checked cities are passed in the form DajCekirani returns them.
        bMesto = lstGradovi.DajCekirani


        ' bVkPodat stays Da for both checked and indeterminate states; only an unchecked box gives
        ' Ne.
        If chRazbij.CheckState = CheckState.Unchecked Then
            bVkPodat = DaNe.Ne
        End If

        ' Date mode defaults to "D" and becomes "V" only when chDatVnes is checked.
        If chDatVnes.Checked = True Then
            bPoDatumVnes = "V"
        End If


        If bKojaOpc = "KOMPL" Then
            Dim TipDokProd As String
            ' Only the KOMPL call receives the checked document types, the two grouping checkboxes
            ' and the partner field txtKom.
            TipDokProd = lstTipDokProd.DajCekiraniPoNovo()
            IzvKomerc.ProdPoGrad_Kompl(KadeIzv, bOrgEd, bGrOrg, chSite.Checked, txtOd.Value, txtDo.Value, txtArtOd.Text, txtArtDo.Text, txtBrandOd.Text, txtSifraOd.Text, txtSifraDo.Text, txtGr.Text, txtPodg.Text, txtLok.Text, bVkPodat, bMesto, txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtSifraTip.Text, txtTipKup.Text, bPoDatumVnes, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, chArt.Checked, chKom.Checked, TipDokProd, txtKom.Text)
        Else
            IzvKomerc.ProdPoGrad(KadeIzv, bOrgEd, bGrOrg, bOdDat, bDoDatum, txtArtOd.Text, txtArtDo.Text, txtBrandOd.Text, txtSifraOd.Text, txtSifraDo.Text, txtGr.Text, txtPodg.Text, txtLok.Text, bVkPodat, bMesto, txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtSifraTip.Text, txtTipKup.Text, bPoDatumVnes, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text)
        End If

    End Sub
End Class
