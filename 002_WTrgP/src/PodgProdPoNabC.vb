''' <summary>
''' A report screen for sales at purchase prices. NacrtajEkran lays out tabbed filters for
''' organisational unit or group, dates, clients, articles, customer types, divisions, traveller and
''' document types. DrugoLoad then fills the lists and defaults, names the controls and applies
''' privilege filters. IzvrsiPrikaz reads every control and passes the values in one positional call
''' to IzvKomerc.ProdPoNabC. The Validated and ValueChanged handlers keep competing inputs apart: a
''' single unit code, a unit group and the checked unit list clear one another, and editing a date
''' clears both date checkboxes.
''' </summary>
Public Class PodgProdPoNabC
    Inherits PodgOpst
    ''' <summary>
    ''' Shared by txtDrugo1 to txtDrugo5 and txtIstTek. Field initializers run in textual order, so
    ''' this field must stay above them or they would receive Nothing; NacrtajEkran attaches it to
    ''' this form.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Created and applied in PostaviPrivFilt, which DrugoLoad calls at its end.
    ''' </summary>
    Dim cPrivFilt As PrivFilt

    ''' <summary>
    ''' Only MojTabOsnoven, MojTabPodelba, MojTabVtor and MojTabTret are added to MojTabCel by
    ''' NacrtajEkran, in that order.
    ''' </summary>
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabTret As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPatnik As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabBrand As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    ''' <summary>
    ''' Each TugaSifra receives the label that shows the name for the entered code, so that label
    ''' must be declared on an earlier line.
    ''' </summary>
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)

    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

    Private lblLstOE As New Label
    Private lstOrgEd As New OpstChkListBox
    Private lblGradovi As New Label
    Private lstGradovi As New OpstChkListBox
    Private lblOd, lblDo As New Label
    ''' <summary>
    ''' Both boxes have handlers that uncheck chSite and chDatVnes whenever a date changes.
    ''' </summary>
    Private WithEvents txtOd, txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    ''' <summary>
    ''' When checked, IzvrsiPrikaz leaves Od and Do_ as empty strings, so no date range is sent.
    ''' </summary>
    Private chSite As New OpstCheckBox
    Private lblch As New Label
    ''' <summary>
    ''' When checked, IzvrsiPrikaz sends "V" instead of "D" as GrOrgIzw.
    ''' </summary>
    Private chDatVnes As New OpstCheckBox
    Private lblTipKup, lblImeKup As New Label
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)
    Private lblSifraTip As New Label
    Private lblImeSifraTip As New Label
    Private WithEvents txtSifraTip As New TugaSifra("TipKomint", 3, lblImeSifraTip, True, Nothing)
    Private lblTipKup1 As New Label
    Private WithEvents lstTipKup As New OpstChkListBox
    Private optKup, optObj As New OpstRadioButton
    Private lblKupObj As New Label
    Private lblStavki As New Label
    Private chStavki As New OpstCheckBox
    Private lblArt, lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo, lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblKom, lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblGr, lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg, lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox
    Private lblSifra, lblImeSifra, lblImeSifraOd As New Label
    Private WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeSifraOd, Nothing)
    Private WithEvents txtSifraDo As New TugaSifra("Komint", 6, lblImeSifra, Nothing)
    Private lblBrands, lblImeBrand As New Label
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
    Private lblPod1, lblImePod1 As New Label
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Private lblPod2, lblImePod2 As New Label
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Private lblPod3, lblImePod3 As New Label
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Private lblPod4, lblImePod4 As New Label
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Private lblPod5, lblImePod5 As New Label
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    Private lblImeDr1, lblImeDr2 As New Label
    Private lblImeDr3, lblImeDr4 As New Label
    Private lblImeDr5 As New Label
    Private lblDr1, lblDr2 As New Label
    Private lblDr3, lblDr4 As New Label
    Private lblDr5 As New Label
    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Private lblReg As New Label
    Private lstReg As New OpstChkListBox
    Private optProsC As New OpstRadioButton
    Private optPoslC As New OpstRadioButton
    Private grboxOpt As New System.Windows.Forms.GroupBox
    Private grboxSelect As New System.Windows.Forms.GroupBox
    Private grboxKupObj As New System.Windows.Forms.GroupBox
    Private grboxKoiCeni As New System.Windows.Forms.GroupBox
    Private grboxDesno As New System.Windows.Forms.GroupBox
    Private grboxLevo As New System.Windows.Forms.GroupBox
    Private grboxPrikazi As New System.Windows.Forms.GroupBox
    Private grboxPodKom As New System.Windows.Forms.GroupBox
    Private grboxPodArt As New System.Windows.Forms.GroupBox
    Private lblPatnik As New Label
    Private lblImePat As New Label
    Private WithEvents txtPat As New TugaSifra("Patnici", 3, lblImePat, Nothing, True)
    Private lblIstTek As New Label
    ''' <summary>
    ''' Holds one character; DrugoLoad sets it to "I" and it is passed to the report unchanged.
    ''' </summary>
    Private WithEvents txtIstTek As New StrTextBox(1, "TI", False, GreskaProv)
    Private lblOpisIstTek As New Label
    Private lblPoPatnik As New Label
    ''' <summary>
    ''' Checked maps to DaNe.Da for the PoPatnikDN argument of the report call.
    ''' </summary>
    Private WithEvents chPoPatnik As New OpstCheckBox
    Private lblTipDokProd As New Label
    Private lstTipDokProd As New OpstChkListBox

    ''' <summary>
    ''' AktMoznost goes to the base class and is used again in PostaviPrivFilt when privileges are
    ''' resolved.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region "Overrides"

    Protected Overrides Function ImeIzvestaj() As String
        Return "PREGLED NA PRODA@BA POD NABAVNI CENI"
    End Function

    Protected Overrides Function ImeInterno() As String
        ' Joins ImeNaUserot with a fixed suffix, so the result differs per value of ImeNaUserot.
        Return ImeNaUserot & "ProdPoNabC"
    End Function

    ''' <summary>
    ''' Layout is sequential: each DodPole call goes into the container or group opened last, until
    ''' the matching Zavrsi call closes it. Moving a call therefore moves its field to another group
    ''' or tab.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        ' Error icons from the shared provider are shown on this form.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovTabCelAnchorGore(MojTabCel, 390)

        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)
        ' The radio group for the price kind; optPoslC is added before optProsC, while DrugoLoad
        ' checks optProsC by default.
        NovGroupRadio(grboxOpt, MojTabOsnoven, "m-nabcena")
        DodPoleRadio("qwe", optPoslC)
        DodPoleRadio("qwe", optProsC)
        ZavrsiGroupRadio(190)

        NovGroup(grboxSelect, MojTabOsnoven, "prazen")

        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPole("m-datdok", 8, lblOd, txtOd)
        ' Puts txtDo on the same row as txtOd, to its right, sharing lblOd as the row caption.
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)
        DodPole("prazen", 9, lblch, chSite)
        DodPoleDesnoTxt(1, 9, lblch, chDatVnes)
        DodPole("meni-komint", 6, lblSifra, txtSifraOd)
        DodPoleDesnoTxt(1, 6, lblSifra, txtSifraDo)
        ' lblImeSifraOd is passed as both caption and field, giving the name of the starting
        ' client its own row; DrugoLoad later aligns it with lblSifra.
        DodPole("prazen", 30, lblImeSifraOd, lblImeSifraOd)

        ZavrsiGroup(390)
        ' Client versus object choice; optKup starts checked, and optObj switches ObjKup to
        ' KomintObjekt.Objekt.
        NovGroupRadio(grboxKupObj, MojTabOsnoven, "prazen")
        DodPoleRadio("qwe", optKup)
        DodPoleRadio("qwe", optObj)
        ZavrsiGroupRadio(190)
        NovBezGroup()
        DodPoleMe("prazen", 15, lblStavki, chStavki)
        ZavrsiNovBezGroup()
        NovTabEden("podelba", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)

        ' Customer division codes; captions come from NajdiOpcImeMaska, so they follow that lookup
        ' rather than fixed keys.
        NovGroup(grboxPodKom, MojTabPodelba, "p-pod_kom")
        DodPoleOpis(NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpis(NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpis(NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpis(NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpis(NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        ZavrsiGroup(390)

        ' Article division codes; PostaviPrivFilt ties each of these to an article-division
        ' privilege.
        NovGroup(grboxPodArt, MojTabPodelba, "p-pod_art")
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)

        ZavrsiGroup(390)

        NovTabEden("p-dr_filtri", MojTabVtor, MojTabCel)
        NovContainer(MojTabVtor)
        NovBezGroup()
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        DodPoleOpisMe(NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
        DodPoleOpisMe("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)
        DodPoleOpisMe(NajdiOpcImeMaska("p-komint_kto"), 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleOpisMe(NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)

        ZavrsiNovBezGroup()

        ' Tab holding the document type list, filled from a stored procedure in DrugoLoad.
        NovTabEden("m-tipdokskr", MojTabTret, MojTabCel)
        NovContainer(MojTabTret)
        NovBezGroup()
        DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
        ZavrsiNovBezGroup()
        ' The right panel stacks the checked lists vertically, with NadoluTekMe adding vertical
        ' spacing between them.
        NovContainer(pnlDesen)

        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleMe("p-OE", 10, lblLstOE, lstOrgEd)
        NadoluTekMe(1.2)
        DodPoleMe(NajdiOpcImeMaska("p-tip_kup"), 10, lblTipKup1, lstTipKup)
        NadoluTekMe(1.2)
        DodPoleMe(NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
        NadoluTekMe(1.2)
        DodPoleMe("m-region", 12, lblReg, lstReg)
        NadoluTekMe(2)
        DodPoleMe("prazen", 18, lblPoPatnik, chPoPatnik)
        DodPoleOpisMe(NajdiOpcImeMaska("m-patnik"), 6, lblPatnik, txtPat, lblImePat, 10)
        DodPoleOpisMe("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)
        ZavrsiNovBezGroup()

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()

        ' A non-empty restriction fixes the unit code and locks both unit fields, so the group and
        ' the code cannot be changed. Otherwise the default unit is filled in but stays editable.
        If OgraniciSamoNaOrgedIzv <> "" Then
            txtOrgEd.Text = OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = True
            txtGOrgEd.ReadOnly = True
        Else
            txtOrgEd.Text = ObjVoStr(TekParam.DefOrg)
        End If

        Me.ActiveControl = optProsC


        optKup.Text = resTek.GetStrRob("m-kupuvac")
        optObj.Text = resTek.GetStrRob("m-obj")
        chSite.Text = resTek.GetStrRob("p-check")

        ' Start date defaults to the first day of the current year; txtDo is not set here. Setting
        ' txtOd also fires its ValueChanged handler, which unchecks chSite and chDatVnes.
        txtOd.Value = PrvDatumGod(Now)
        ' Each checked list is sized to 60 by 200 pixels before it is filled.
        lstOrgEd.Height = (6 * 10)
        lstOrgEd.Width = (20 * 10)
        lstOrgEd.PopolniLista("OrgEd")
        lstTipKup.Height = (6 * 10)
        lstTipKup.Width = (20 * 10)
        lstTipKup.PopolniLista("Gtipkup")
        lstGradovi.Height = (6 * 10)
        lstGradovi.Width = (20 * 10)
        lstGradovi.PopolniLista("Grad")

        lblImeSifraOd.Left = lblSifra.Left
        grboxPrikazi.Top = 20
        grboxPrikazi.Left = 220
        lstReg.Height = (6 * 10)
        lstReg.Width = (20 * 10)
        lstReg.PopolniLista("Gregion")
        ' Items are included by default; unchecking sends DaNe.Ne as Stavki.
        chStavki.CheckState = CheckState.Checked
        chStavki.Text = resTek.GetStrRob("p-stavki")
        chDatVnes.Left = txtDo.Left
        chDatVnes.Text = resTek.GetStrRob("p-po_datvnes")
        optKup.Checked = True
        optProsC.Text = resTek.GetStrRob("p-prosecna")
        optPoslC.Text = resTek.GetStrRob("p-posl")
        optProsC.Checked = True
        txtIstTek.Text = "I"
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")
        chPoPatnik.Text = modPrv.resTek.GetStrRob("p-group_by") + " " + modPrv.resTek.GetStrRob("m-patnik").ToLower
        ' Document types come from sp_PodigniMatTipDok, with "sifra_za" and "1" passed as
        ' arguments; this list is taller (150) than the others.
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokProd.Height = (10 * 15)
        lstTipDokProd.Width = (20 * 10)
        ' Control names are set before PostaviPrivFilt runs, which passes the whole form to
        ' RazresiPrivil.
        IminjataPostavi()
        PostaviPrivFilt()
    End Sub

    Protected Overrides Sub DrugoLoadPoUserPref()
        ' Puts the default brand code into txtBrandOd after user preferences are loaded.
        PostaviDefSifBrand(txtBrandOd)
    End Sub

#End Region

    ''' <summary>
    ''' Gives fixed Name strings to the code fields, options and checkboxes; the checked lists,
    ''' labels and txtIstTek get no name here.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtSifraOd.Name = "tSifraOd"
        txtSifraDo.Name = "tSifraDo"
        txtTipKup.Name = "tTipKup"
        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"
        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        txtSifraTip.Name = "tSifraTip"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtPodg.Name = "tPodg"
        txtGr.Name = "tGrupa"
        txtBrandOd.Name = "Brand"
        txtKom.Name = "tKto"
        txtLok.Name = "tLok"
        optProsC.Name = "oProsC"
        optPoslC.Name = "oPoslC"
        optKup.Name = "oKup"
        optObj.Name = "oObj"
        chStavki.Name = "cStavki"
        chDatVnes.Name = "cDatVnes"
        txtPat.Name = "tPat"
        chPoPatnik.Name = "cPoPatnik"
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' Form height comes from ZgolemenaVisina with factor 2.9.
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub NaknPoPotv()
        ' After confirmation, focus returns to the unit code field.
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        ' Compared with the Boolean result of Podigni, so the group's unit list is taken only when
        ' loading returns True.
        Dim Razlicno As Boolean = True
        Dim Od As String = ""
        Dim Do_ As String = ""
        Dim PoPatnikDN As DaNe = DaNe.Ne

        Dim NizaOrgEd, IstOrg, IzborGrad, IzborRegion As String
        Dim GrOrgIzw As String
        Dim Stavki As DaNe = DaNe.Da
        Dim ObjKup As KomintObjekt = KomintObjekt.Komintent
        Dim ProsPoslCen As String
        Dim TipDokProd As String
        Dim GrOrg As BazaGrOrg

        IzborGrad = lstGradovi.DajCekiraniPoNovo

        IzborRegion = lstReg.DajCekiraniPoNovo

        ' Both flags default to "D"; chDatVnes changes GrOrgIzw to "V" and optPoslC changes
        ' ProsPoslCen to "P".
        GrOrgIzw = "D"
        ProsPoslCen = "D"
        Dim Greska As Greski = Nothing

        TipDokProd = lstTipDokProd.DajCekiraniPoNovo

        ' Unit selection has a fixed priority: single code, then group, then checked list. For
        ' example, code "01" gives IstOrg "01" and NizaOrgEd ""; an empty code with group "G1"
        ' gives IstOrg "" and the group's unit list.
        If Me.txtOrgEd.Text.Trim <> "" Then
            IstOrg = Me.txtOrgEd.Text.Trim
            NizaOrgEd = ""
        Else
            ' The second test always holds here, because this branch is reached only when the unit
            ' code is empty.
            If (Me.txtGOrgEd.Text.Trim <> "") And (Me.txtOrgEd.Text.Trim = "") Then
                GrOrg = New BazaGrOrg
                With GrOrg
                    If .Podigni(Me.txtGOrgEd.Text, PodigniOpcii.Postoecki, Greska) = Razlicno Then
                        NizaOrgEd = .DajNizaOrgEd
                    End If
                End With
                IstOrg = ""
            Else
                ' With neither code nor group filled, the checked units are used, as returned by
                ' DajCekiraniPoNovo.
                IstOrg = ""
                NizaOrgEd = lstOrgEd.DajCekiraniPoNovo
            End If
        End If

        Dim ListaTipKup As String
        ' A typed customer type wins over the checked list and is quoted with apostrophes doubled,
        ' so O'K becomes 'O''K'. Otherwise the checked items come back already quoted.
        If Me.txtTipKup.Text.Trim <> "" Then
            ListaTipKup = "'" & Me.txtTipKup.Text.Trim.Replace("'", "''") & "'"
        Else
            ListaTipKup = lstTipKup.DajCekiraniSoNavodnici
        End If


        ' Dates are converted to strings only when chSite is unchecked; with it checked both stay
        ' "".
        If Me.chSite.Checked = False Then
            Od = Convert.ToString(Me.txtOd.Value)
            Do_ = Convert.ToString(Me.txtDo.Value)
        End If


        If Me.chStavki.Checked = False Then
            Stavki = DaNe.Ne
        End If

        If Me.chDatVnes.Checked = True Then
            GrOrgIzw = "V"
        End If

        If Me.optObj.Checked = True Then
            ObjKup = KomintObjekt.Objekt
        End If

        If Me.optPoslC.Checked = True Then
            ProsPoslCen = "P"
        End If

        If Me.chPoPatnik.Checked = True Then
            PoPatnikDN = DaNe.Da
        End If

        ' Every argument is positional, so this order must match the parameter list of ProdPoNabC
        ' exactly. KadeIzv selects where the report goes.
        IzvKomerc.ProdPoNabC(KadeIzv, IstOrg, NizaOrgEd, Od, Do_, Me.txtArtOd.Text.Trim, Me.txtArtDo.Text.Trim, _
            Me.txtSifraOd.Text, Me.txtSifraDo.Text, Me.txtGr.Text, Me.txtPodg.Text, Me.txtLok.Text, ListaTipKup, ObjKup, _
            Me.txtBrandOd.Text, Me.txtPod1.Text, Me.txtPod2.Text, IzborGrad, Me.txtPod3.Text, _
            Me.txtPod4.Text, Me.txtPod5.Text, Me.txtSifraTip.Text, IzborRegion, GrOrgIzw, Me.txtDrugo1.Text, Me.txtDrugo2.Text, _
            Me.txtDrugo3.Text, Me.txtDrugo4.Text, Me.txtDrugo5.Text, Me.txtKom.Text, ProsPoslCen, Stavki, _
            Me.txtPat.Text, Me.txtIstTek.Text, PoPatnikDN, TipDokProd)

    End Sub

    ''' <summary>
    ''' A typed customer type unchecks the list, so that only one of the two sources is ever set by
    ''' the user.
    ''' </summary>
    Private Sub txtTipKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipKup.Validated
        If Me.txtTipKup.Text.Trim <> "" Then
            lstTipKup.Decekiraj()
        End If
    End Sub

    ''' <summary>
    ''' A unit code clears the group and unchecks the unit list, matching the priority used in
    ''' IzvrsiPrikaz.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If Me.txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub
    ''' <summary>
    ''' A group clears the unit code and unchecks the unit list; if the code were left filled,
    ''' IzvrsiPrikaz would ignore the group.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If Me.txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub

    ''' <summary>
    ''' Any change to the start date clears the "all dates" and entry-date checkboxes, so the typed
    ''' range is used.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        chSite.CheckState = 0
        chDatVnes.Checked = False
    End Sub

    ''' <summary>
    ''' Same rule as for txtOd, applied to the end date.
    ''' </summary>
    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        chSite.CheckState = 0
        chDatVnes.Checked = False
    End Sub


    ''' <summary>
    ''' Privilege names are assigned to the division and client fields first, then RazresiPrivil
    ''' applies them to the whole form for AktMoznost. Reversing the order would resolve privileges
    ''' before the fields are tagged.
    ''' </summary>
    Private Sub PostaviPrivFilt()

        txtDrugo1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt1
        txtDrugo2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt2
        txtDrugo3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt3
        txtDrugo4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt4
        txtDrugo5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt5

        txtPod1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup1
        txtPod2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup2
        txtPod3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup3
        txtPod4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup4
        txtPod5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup5
        txtKom.PrivFiltIme = PrivFilt.IminjaPrivil.Kto

        cPrivFilt = New PrivFilt
        cPrivFilt.RazresiPrivil(Me, AktMoznost)
    End Sub

End Class
