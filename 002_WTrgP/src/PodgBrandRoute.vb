' Builds a brand report screen with two modes selected through KojBrandIzv. When the mode is "O",
' the form runs its own brand-route query and prints a diagram. Any other value hands a brand
' report with customer, article, city and region filters to IzvKomerc.BrandProm. NacrtajEkran,
' DrugoLoad and IzvrsiPrikaz all branch on sKojBrand, so the mode must be set before the screen is
' built. In diagram mode, IzvrsiPrikaz collects the filters and ZemiVrednosti runs sp_Brand_Route,
' filling acProdazba and the level totals kept in form fields. Pecati then prints a PrintDocument
' whose PrintPage handler draws those values as image boxes joined by arrows.
Imports WTrgP.StiftTipovi
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D

Public Class PodgBrandRoute
    Inherits WTrgP.PodgOpst

    ''' <summary>
    ''' Created in PostaviPrivFilt, which applies privilege filtering to this form's lookup boxes.
    ''' </summary>
    Dim cPrivFilt As PrivFilt 'DKCP!!!
    ''' <summary>
    ''' These tab pages are built only outside diagram mode: the first holds customer, location and
    ''' list filters, the second the customer and article division codes.
    ''' </summary>
    Dim WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Dim WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)

    ''' <summary>
    ''' One diagram box: Redica is its level (0 for the UNIVERSE root built after reading, 1 and 2
    ''' from the query) and VoGrupata its position within that level, which fixes its horizontal
    ''' slot.
    ''' </summary>
    Private Structure Prodazba
        Dim Redica As Integer
        Dim Vrednost As Decimal
        Dim Aktivni As Integer
        Dim ImeTip As String
        Dim Procent As Decimal
        Dim VoGrupata As Integer
    End Structure

    Dim KojaFirma As String = TekParam.KojaFirma

    ''' <summary>
    ''' Large bold font for the brand heading, small font for the title block and the text inside
    ''' every box.
    ''' </summary>
    Dim fLatGol As Font = New Font(TekProm.fontTekNum, 20, FontStyle.Bold)
    Dim fLatMid As Font = New Font(TekProm.fontTekNum, 9, FontStyle.Regular)
    ''' <summary>
    ''' Index 0 is reserved for the UNIVERSE root; query rows occupy index 1 upward.
    ''' </summary>
    Dim acProdazba() As Prodazba
    Dim GreskaProv As New ErrorProvider

    Dim lblOrgEd, lblImeOrgEd As New Label
    Dim WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)

    Dim lblGOrgEd, lblGImeOrgEd As New Label
    ''' <summary>
    ''' When filled and no single unit is given, this group drives the unit filter in IzvrsiPrikaz.
    ''' </summary>
    Dim WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

    Dim lblLstOE As New Label
    Dim lstOrgEd As New OpstChkListBox

    Dim lblOd, lblDo As New Label
    Dim WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Dim chSite As New OpstCheckBox
    Dim lblch As New Label
    Dim chDatVnes As New OpstCheckBox

    Dim lblTipKup, lblImeKup As New Label
    Dim WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)

    Dim optKup, optObj As New OpstRadioButton
    Dim lblKupObj As New Label

    Dim lblPodr As New Label
    Dim WithEvents lstPodr As New OpstListBox

    Dim lblZapisi As New Label
    Dim txtZapisi As New NumTextBox

    Dim lblZbBrand As New Label
    Dim chZbBrand As New OpstCheckBox


    Dim lblRazbij As New Label
    Dim chRazbij As New OpstCheckBox

    Dim lblKom, lblImeKom As New Label
    Dim WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, True, Nothing)

    Dim lblGr, lblImeGr As New Label
    Dim WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)

    Dim lblPodg, lblImePodg As New Label
    Dim WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)

    Dim lblLok As New Label
    Dim WithEvents txtLok As New OpstTextBox

    Dim lblSifra, lblImeSifra As New Label
    Dim WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeSifra, Nothing)
    Dim WithEvents txtSifraDo As New TugaSifra("Komint", 6, lblImeSifra, Nothing)

    Dim lblBrand, lblImeBrand As New Label
    ''' <summary>
    ''' A single brand code; IzvrsiPrikaz passes it as both bounds of the brand range.
    ''' </summary>
    Dim WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)

    Dim lblPod1, lblImePod1 As New Label
    Dim WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Dim lblPod2, lblImePod2 As New Label
    Dim WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Dim lblPod3, lblImePod3 As New Label
    Dim WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Dim lblPod4, lblImePod4 As New Label
    Dim WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Dim lblPod5, lblImePod5 As New Label
    Dim WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)

    Dim lblImeDr1, lblImeDr2, lblImeDr3, lblImeDr4, lblImeDr5 As New Label
    Dim lblDr1, lblDr2, lblDr3, lblDr4, lblDr5 As New Label
    ''' <summary>
    ''' The article division lookups report through GreskaProv, while most other lookups get
    ''' Nothing.
    ''' </summary>
    Dim WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Dim WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Dim WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Dim WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Dim WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)

    Dim lblSifraTip, lblImeSifraTip As New Label
    Dim WithEvents txtSifraTip As New TugaSifra("TipKomint", 3, lblImeSifraTip, True, Nothing)

    Dim lblArtOd, lblImeArtOd As New Label
    Dim WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArtOd, Nothing)
    Dim lblArtDo, lblImeArtDo As New Label
    Dim WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Dim grboxArt As New GroupBox
    ''' <summary>
    ''' Default upper bound for the article range, copied into txtArtDo on load when not empty.
    ''' </summary>
    Dim StoricMaxSifArt As String = TekParam.StoricMaxSifArt.Trim

    Dim lblDijagram As New Label
    Dim chDijagram As New OpstCheckBox

    Dim lblGradovi As New Label
    Dim lstGradovi As New OpstChkListBox

    Dim lblReg As New Label
    Dim lstReg As New OpstChkListBox

    Dim optSoDDV, optBezDDV, optBezRab, optNPS As New OpstRadioButton

    Dim grboxSelect As New GroupBox
    Dim grboxKupObj As New GroupBox
    Dim grboxKoiCeni As New GroupBox
    Dim grboxDesno As New GroupBox
    Dim grboxLevo As New GroupBox
    Dim grboxPodKom As New GroupBox
    Dim grboxPodArt As New GroupBox

    ''' <summary>
    ''' A new instance is created by each Pecati call; WithEvents keeps pd_PrintPage attached to the
    ''' current one.
    ''' </summary>
    Private WithEvents pd As PrintDocument

    ''' <summary>
    ''' Mode selector set through KojBrandIzv; "O" switches the form to the brand-route diagram.
    ''' </summary>
    Dim sKojBrand As String
    ''' <summary>
    ''' Taken from the first query row; ImeBrand becomes the diagram heading.
    ''' </summary>
    Dim SifBrand, ImeBrand As String
    ''' <summary>
    ''' VredPrviRed sums all level-1 values and is the 100% base for every box; VredVtoriRed holds
    ''' the level-1 TT value, the base for the TT share shown on level-2 boxes.
    ''' </summary>
    Dim VredPrviRed As Decimal = 0
    Dim VredVtoriRed As Decimal = 0
    ''' <summary>
    ''' Active-customer totals: level-1 boxes other than TT, and all level-2 boxes.
    ''' </summary>
    Dim AkKlientiPrviRed As Integer = 0
    Dim AkKlientiVtoriRed As Integer = 0
    ''' <summary>
    ''' Caption of the chosen price basis, appended to the title block.
    ''' </summary>
    Dim KojaCena As String
    Dim Vred As Decimal = 0
    ''' <summary>
    ''' Index of the last level-1 box; it starts at -1, so three level-1 rows leave 2, and level-2
    ''' arrows start under that box.
    ''' </summary>
    Dim BrKvadrVoPrvRed As Integer = 0

    ''' <summary>
    ''' The base form gets an empty first argument and the menu option; AktMoznost is later handed
    ''' to the privilege filter.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        'Temp. Kaj se povika preku sifrarnik!!!
        MyBase.New("", AktMoznost)
        Me.InitializeComponent()
    End Sub
    ''' <summary>
    ''' Returns an empty title in diagram mode and the fixed report title otherwise.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String
        If sKojBrand = "O" Then
            Return ""
        Else
            Return "VLEZ/IZLEZ SOSTOJBA PO BRENDOVI"
        End If

    End Function
    ''' <summary>
    ''' Lays out the left panel (unit, group, brand, dates, options) and then the right panel; each
    ''' branch tests sKojBrand, so the mode decides which controls exist at all.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.5)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)


        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrand, txtBrandOd, lblImeBrand, 10)
        If sKojBrand <> "O" Then
            DodPoleMe("prazen", 15, lblZbBrand, chZbBrand) 'Privremeno sub_brand ne raboti, pa neka samo kaze sub_brand!
        End If
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        ' chSite means the whole period: when it is checked, IzvrsiPrikaz sends no dates.
        DodPoleMe("prazen", 9, lblch, chSite)
        If sKojBrand <> "O" Then DodPoleMeDesnoTxt(1, 9, lblch, chDatVnes)
        ' Diagram mode puts the customer filter and the split option on the left panel, because
        ' the tab page holding them in the other mode is not built.
        If sKojBrand = "O" Then
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblKom, txtKom, lblImeKom, 10)
            DodPoleMe("prazen", 15, lblRazbij, chRazbij)
        End If

        ZavrsiNovBezGroup()

        ' Diagram mode offers the price basis, with tax by default; ZemiVrednosti reads the value
        ' column matching this choice.
        If sKojBrand = "O" Then
            NovGroupRadio(grboxKoiCeni, pnlLev, "meni-cena")
            DodPoleRadio("qwe", optSoDDV)
            DodPoleRadio("qwe", optBezDDV)
            DodPoleRadio("qwe", optBezRab)
            DodPoleRadio("qwe", optNPS)
            ZavrsiGroupRadio(190)
            optSoDDV.Checked = True
        Else
            ' The other mode chooses customer or object, the sort order and a record count
            ' instead.
            NovGroupRadio(grboxKupObj, pnlLev, "prazen")
            DodPoleRadio("qwe", optKup)
            DodPoleRadio("qwe", optObj)
            ZavrsiGroupRadio(190)
            optKup.Checked = True
            NovBezGroup()
            DodPoleMe("p-podr", 15, lblPodr, lstPodr)
            DodPoleMe("p-zapisi", 6, lblZapisi, txtZapisi)
            ZavrsiNovBezGroup()
        End If

        NovContainer(pnlDesen)


        If sKojBrand <> "O" Then
            NovTabCelAnchorGore(MojTabCel, 550)
            NovTabEden("prazen", MojTabOsnoven, MojTabCel)
            NovContainer(MojTabOsnoven)

            NovBezGroup()
            DodPoleOpisMe("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblKom, txtKom, lblImeKom, 10)
            DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)

            DodPoleMe("Lokacija", 10, lblLok, txtLok)
            DodPoleMe("meni-komint", 6, lblSifra, txtSifraOd)
            DodPoleMeDesnoTxt(1, 6, lblSifra, txtSifraDo)
            ' lblImeSifra is shared by both customer-code boxes, so it gets its own row beneath
            ' them.
            DodPoleMe("prazen", 30, lblImeSifra, lblImeSifra)
            DodPoleMe("prazen", 15, lblDijagram, chDijagram)
            DodPoleMe("prazen", 15, lblRazbij, chRazbij)
            DodPoleMe("p-OE", 10, lblLstOE, lstOrgEd)
            NadoluTekMe(1.5)
            DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
            NadoluTekMe(1.5)
            DodPoleMe("m-region", 12, lblReg, lstReg)
            ZavrsiNovBezGroup()
        Else
            ' In diagram mode the right panel holds only the article code range.
            NovGroup(grboxArt, pnlDesen, "p-art")
            DodPoleOpis("od", 6, lblArtOd, txtArtOd, lblImeArtOd, 10)
            DodPoleOpis("do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
            ZavrsiGroup(390)
        End If

        If sKojBrand <> "O" Then
            ' Second tab page with customer divisions 1-5 and article divisions 1-5.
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
        End If

        DefContainer()

    End Sub
    ''' <summary>
    ''' Fills captions and defaults after layout; the period starts on the first day of the current
    ''' year.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        optKup.Text = resTek.GetStrRob("m-kupuvac")
        optObj.Text = resTek.GetStrRob("m-obj")
        chSite.Text = resTek.GetStrRob("p-check")
        txtOd.Value = DatVre.PrvDatumGod(Now)
        chZbBrand.Text = resTek.GetStrRob("p-sub_brand")

        If sKojBrand <> "O" Then
            ' PopolniListi must run first, because SetSelected(4) needs the fifth sort item (by
            ' value) to exist.
            PopolniListi()
            lstPodr.SetSelected(4, True)
            lstOrgEd.Height = 60
            lstOrgEd.Width = 200
            lstOrgEd.PopolniLista("OrgEd")

            lstGradovi.Height = 60
            lstGradovi.Width = 200
            lstGradovi.PopolniLista("Grad")
        End If

        chDijagram.Text = resTek.GetStrRob("p-dijagram")
        chDijagram.CheckState = CheckState.Checked
        lblImeSifra.Left = txtSifraOd.Left
        chRazbij.Text = resTek.GetStrRob("p-razbij")
        ' One specific KojaFirma value gets the split option checked by default.
        If KojaFirma = "WELBEVIO" Then chRazbij.CheckState = CheckState.Checked

        optSoDDV.Text = resTek.GetStrRob("mp-So_danok")
        optBezDDV.Text = resTek.GetStrRob("p-bez_ddv")
        optBezRab.Text = resTek.GetStrRob("p-bez_rab")
        optNPS.Text = resTek.GetStrRob("p-nps")

        btnXLS.Visible = False
        If StoricMaxSifArt <> "" Then txtArtDo.Text = StoricMaxSifArt

        lstReg.Height = 100
        lstReg.Width = 200
        ' The region list is filled in both modes, although it is placed on screen only outside
        ' diagram mode.
        lstReg.PopolniLista("Gregion")

        chDatVnes.Left = txtDo.Left
        chDatVnes.Text = resTek.GetStrRob("p-po_datvnes")
        UnvFunkcii.PostaviDefSifBrand(txtBrandOd) 'DefBrand, ili politika

        ' Runs last, when every lookup box already exists and has its defaults.
        PostaviPrivFilt() ' DKCP!!!
    End Sub
    ''' <summary>
    ''' Sort options in the fixed order code, name, number of issues, quantity, value. IzvrsiPrikaz
    ''' maps positions 0-4 to PodreduvanjeKomerc in this same order, so reordering items means
    ''' changing both.
    ''' </summary>
    Private Sub PopolniListi()

        Dim KorArr As New ArrayList

        lstPodr.Font = New Font(TekProm.fontTekNum, 9)
        With KorArr

            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-azbucen"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-br_izl"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-kolicina"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("sto"), ""))

        End With
        With lstPodr
            .DataSource = KorArr
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With

    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.8)
    End Function


    ''' <summary>
    ''' Turns the screen state into filter values and runs one of the two reports; in diagram mode
    ''' it then opens a preview when KadeIzv is "E".
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()

        Dim VidPrikaz As DaNe = DaNe.Da
        Dim DatOd, DatDo, BrandOd, BrandDo As String
        Dim ZbirBrand As DaNe
        Dim Org, GrOrg, ZbirOrg As String
        Dim I As Integer
        Dim KomintOb As KomintObjekt
        Dim Razbij As DaNe
        Dim PodrOE As PodreduvanjeKomerc
        Dim Grad, Region, ZbirVP As String
        Dim GrupaOE As BazaGrOrg
        Dim Gres As Greski

        Grad = ""
        Region = ""
        ZbirVP = "D"

        ' Unit filter precedence: a single unit code wins, then a unit group, and otherwise no
        ' unit filter in diagram mode or the checked units of lstOrgEd in the other mode.
        If sKojBrand = "O" Then
            If txtOrgEd.Text.Trim <> "" Then
                ZbirOrg = txtOrgEd.Text.Trim
                GrOrg = ""
            ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
                GrOrg = txtGOrgEd.Text.Trim 'Znaci da ima nekoja vrednost
                ' Org is only title text (group code and name) and stays unassigned when no group
                ' is used.
                Org = (txtGOrgEd.Text.Trim & " ") & lblGImeOrgEd.Text.Trim
                ZbirOrg = ""
            Else
                ZbirOrg = ""
                GrOrg = ""
            End If
        Else
            If txtOrgEd.Text.Trim <> "" Then
                ZbirOrg = txtOrgEd.Text.Trim
                GrOrg = ""
            ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
                GrupaOE = New BazaGrOrg
                With GrupaOE
                    ' GrOrg stays unset if the group record cannot be loaded.
                    If .Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Gres) = True Then GrOrg = .DajNizaOrgEd
                End With
                Org = (txtGOrgEd.Text.Trim & " ") & lblGImeOrgEd.Text.Trim
                ZbirOrg = ""
            Else
                ZbirOrg = ""
                GrOrg = lstOrgEd.DajCekirani
            End If
        End If


        If sKojBrand <> "O" Then
            ' The sort position is taken from TopIndex and mapped in the item order of
            ' PopolniListi; any value outside 0-4 leaves PodrOE at its default.
            I = lstPodr.TopIndex

            lstPodr.SetSelected(I, True)

            If lstPodr.TopIndex = 0 Then
                PodrOE = PodreduvanjeKomerc.PoSifra
            ElseIf lstPodr.TopIndex = 1 Then
                PodrOE = PodreduvanjeKomerc.PoIme
            ElseIf lstPodr.TopIndex = 2 Then
                PodrOE = PodreduvanjeKomerc.PoBrIzlezi
            ElseIf lstPodr.TopIndex = 3 Then
                PodrOE = PodreduvanjeKomerc.PoKolic
            ElseIf lstPodr.TopIndex = 4 Then
                PodrOE = PodreduvanjeKomerc.PoVrednost
            End If

            Grad = lstGradovi.DajCekirani
            Region = lstReg.DajCekirani

            'Ako e odbran treba da se napravi bez zbirovi po vneseni datumi
            If chDatVnes.Checked = True Then ZbirVP = "V"


        End If

        KomintOb = KomintObjekt.Komintent 'Nema naknadno da se bara komintent/artikal!!!

        ' Dates travel as strings that ZemiVrednosti converts back with Convert.ToDateTime, so
        ' both conversions use the current culture; empty strings mean no date limit.
        If chSite.Checked = False Then
            DatOd = Convert.ToString(txtOd.Value)
            DatDo = Convert.ToString(txtDo.Value)
        Else
            DatOd = ""
            DatDo = ""
        End If

        ' Both brand bounds get the same code, so the range covers one brand, or all brands when
        ' empty.
        If txtBrandOd.Text.Trim <> "" Then
            BrandOd = txtBrandOd.Text.Trim
            BrandDo = txtBrandOd.Text.Trim
        Else
            BrandOd = ""
            BrandDo = ""
        End If

        If chZbBrand.CheckState = CheckState.Checked Then
            ZbirBrand = DaNe.Da
        Else
            ZbirBrand = DaNe.Ne
        End If

        If chDijagram.CheckState = CheckState.Checked Then
            VidPrikaz = DaNe.Da
        Else
            VidPrikaz = DaNe.Ne
        End If

        ' Razbij is assigned only when unchecked; otherwise it keeps DaNe's default value, and
        ' ZemiVrednosti sends "D" for anything other than Ne.
        If chRazbij.CheckState = CheckState.Unchecked Then Razbij = DaNe.Ne

        If sKojBrand = "O" Then
            ' Diagram mode queries and prints directly from this form.
            ZemiVrednosti(ZbirOrg, GrOrg, BrandOd, DatOd, DatDo, Razbij, txtKom.Text.Trim, txtArtOd.Text.Trim, txtArtDo.Text.Trim)
        Else
            ' The other mode sends every filter, plus the output destination KadeIzv, to the
            ' shared brand report.
            IzvKomerc.BrandProm(KadeIzv, txtOrgEd.Text.Trim, GrOrg, BrandOd, BrandDo, ZbirBrand, DatOd, DatDo, _
                            KomintOb, PodrOE, txtZapisi.Text.Trim, txtPod1.Text.Trim, txtPod2.Text.Trim, txtTipKup.Text.Trim, _
                            txtKom.Text.Trim, txtGr.Text.Trim, txtPodg.Text.Trim, txtLok.Text.Trim, txtSifraOd.Text.Trim, _
                            txtSifraDo.Text.Trim, VidPrikaz, Org, Razbij, Grad, txtPod3.Text, txtPod4.Text, txtPod5.Text, _
                            txtSifraTip.Text, Region, ZbirVP, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, _
                            txtDrugo4.Text, txtDrugo5.Text)
        End If

        ' After printing, the same pd is shown in a non-modal, maximized, topmost preview when
        ' KadeIzv is "E"; any failure there only shows a generic message.
        If sKojBrand = "O" And KadeIzv = "E" Then
            Dim PP As New System.Windows.Forms.PrintPreviewDialog

            Try
                PP.Document = pd
                PP.Show()
                PP.WindowState = FormWindowState.Maximized
                PP.Text = "Brand Route"
                PP.TopMost = True
            Catch ex As Exception
                Msg.Por("PrikError")
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Runs sp_Brand_Route on the shared connection cn, reads its rows into acProdazba, derives the
    ''' level totals the drawing uses, then prints. Empty filter strings are sent as DB NULL.
    ''' </summary>
    Private Sub ZemiVrednosti(ByVal OrgEd As String, ByVal KoiOE As String, ByVal BrandOd As String, ByVal DatOd As String, ByVal DatDo As String, ByVal Razbij As DaNe, ByVal Kto As String, ByVal ArtOd As String, ByVal ArtDo As String)

        Dim cm As New SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader
        Dim i As Integer


        With cm
            .Connection = cn
            ' Timeout in seconds, long enough for a full-year query.
            .CommandTimeout = 1500
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_Brand_Route"

            .Parameters.Clear()

            If OrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' Unit and brand codes go through Konv.TxtVoInt16, so they are expected as numeric
                ' text in Int16 range.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.TxtVoInt16(OrgEd)))
            End If

            If KoiOE = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOE))
            End If

            If BrandOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", Konv.TxtVoInt16(BrandOd)))
            End If


            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If

            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If

            If Kto = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Kto))
            End If

            If Razbij = DaNe.Ne Then
                .Parameters.Add(New SqlClient.SqlParameter("@RazbijSostav", "N"))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@RazbijSostav", "D"))
            End If

            If ArtOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art_Od", ArtOd))
            End If

            If ArtDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art_Do", ArtDo))
            End If
            ' Four decimal output totals with scale 2; only @Vk_Krajna is read back.
            .Parameters.Add(New SqlClient.SqlParameter("@Vk_NPS", SqlDbType.Decimal))
            .Parameters("@Vk_NPS").Scale = 2
            .Parameters("@Vk_NPS").Direction = ParameterDirection.Output


            .Parameters.Add(New SqlClient.SqlParameter("@Vk_Osnov", SqlDbType.Decimal))
            .Parameters("@Vk_Osnov").Scale = 2
            .Parameters("@Vk_Osnov").Direction = ParameterDirection.Output


            .Parameters.Add(New SqlClient.SqlParameter("@Vk_Krajna", SqlDbType.Decimal))
            .Parameters("@Vk_Krajna").Direction = ParameterDirection.Output
            .Parameters("@Vk_Krajna").Scale = 2


            .Parameters.Add(New SqlClient.SqlParameter("@Vk_SoRabat", SqlDbType.Decimal))
            .Parameters("@Vk_SoRabat").Scale = 2
            .Parameters("@Vk_SoRabat").Direction = ParameterDirection.Output


        End With


        dr = cm.ExecuteReader

        ' i moves from -1 to 0 so that slot 0 is allocated for the root before any row is read;
        ' each row then grows the array by one and lands at index i.
        i = -1
        'Prviot red, prviot klient ni e najgolem pa mu ja sobiram prodazbata
        AkKlientiPrviRed = 0
        ' These totals are form fields and are reset so a repeated run does not accumulate;
        ' BrKvadrVoPrvRed starts at -1 so it ends as the last level-1 index.
        AkKlientiVtoriRed = 0
        VredPrviRed = 0
        VredVtoriRed = 0
        BrKvadrVoPrvRed = -1
        Me.KojaCena = ""

        i = i + 1
        ReDim acProdazba(i)
        Dim RedVid As Integer = 0
        Dim RedicaSZ As Integer = 0
        Dim red As Integer
        While dr.Read

            i = i + 1
            ReDim Preserve acProdazba(i)
            red = i
            ' Brand code and name come from the first row only.
            If i = 1 Then
                SifBrand = Convert.ToString(dr("Sifra_Brand")).Trim
                ImeBrand = Convert.ToString(dr("ImeBrand")).Trim
            End If
            acProdazba(red).Redica = Convert.ToInt32(dr("Red"))
            acProdazba(red).ImeTip = Convert.ToString(dr("ImeTip")).Trim
            acProdazba(red).Aktivni = Convert.ToInt32(dr("Tip_Act"))


            ' The value column follows the price radio: Tip_Krajna with tax, Tip_Osnov net,
            ' Tip_SoRabat before discount, Tip_NPS otherwise, with KojaCena set to the matching
            ' caption.
            If optSoDDV.Checked = True Then
                acProdazba(red).Vrednost = Convert.ToDecimal(dr("Tip_Krajna"))
                Me.KojaCena = "CENI SO DANOK"
            ElseIf optBezDDV.Checked = True Then
                acProdazba(red).Vrednost = Convert.ToDecimal(dr("Tip_Osnov"))
                Me.KojaCena = "NETO CENI BEZ DANOK"
            ElseIf optBezRab.Checked = True Then
                acProdazba(red).Vrednost = Convert.ToDecimal(dr("Tip_SoRabat"))
                Me.KojaCena = "CENI BEZ DANOK PRED RABAT"
            Else
                acProdazba(red).Vrednost = Convert.ToDecimal(dr("Tip_NPS"))
                Me.KojaCena = "DEVIZNI CENI"
            End If

            ' Every level-1 box adds to VredPrviRed, TT included, and the TT value also becomes
            ' the level-2 base while its actives are left out. Example: level-1 values 600 and TT
            ' 400 give VredPrviRed 1000 and VredVtoriRed 400. Level 2 only adds actives.
            If acProdazba(red).Redica = 1 Then
                BrKvadrVoPrvRed = BrKvadrVoPrvRed + 1
                VredPrviRed = VredPrviRed + acProdazba(red).Vrednost
                If acProdazba(red).ImeTip = "TT" Then VredVtoriRed = acProdazba(red).Vrednost
                If acProdazba(red).ImeTip <> "TT" Then AkKlientiPrviRed = AkKlientiPrviRed + acProdazba(red).Aktivni
            ElseIf acProdazba(red).Redica = 2 Then
                AkKlientiVtoriRed = AkKlientiVtoriRed + acProdazba(red).Aktivni
            End If

            ' VoGrupata counts positions within a run of equal Redica and restarts when the level
            ' changes, so rows must arrive grouped by level. Example: Redica 1,1,1,2,2 gives
            ' 0,1,2,0,1.
            If acProdazba(red).Redica <> RedVid Then
                RedicaSZ = 0
                RedVid = acProdazba(red).Redica
            Else
                RedicaSZ = RedicaSZ + 1
            End If
            acProdazba(red).VoGrupata = RedicaSZ
        End While

        ' SqlClient fills output parameters only after the reader is closed, so @Vk_Krajna is read
        ' after Close.
        dr.Close()
        With cm
            Vred = Konv.ObjVoDec(.Parameters("@Vk_Krajna").Value)
        End With
        'Treba da go napravam nov red za UNIVERSE
        Dim ucz As Integer = 0
        ' The root sits at level 0 and carries the level-1 actives and value, so its own share
        ' always works out to 100%.
        acProdazba(ucz).Redica = 0
        acProdazba(ucz).ImeTip = "UNIVERSE"
        acProdazba(ucz).Aktivni = AkKlientiPrviRed
        acProdazba(ucz).Vrednost = VredPrviRed
        ' Every box percentage divides by VredPrviRed, and Decimal division by zero throws, so a
        ' zero total (including an empty result) stops here without printing.
        If VredPrviRed = 0 Then
            Msg.Por("VkVred0")
            Exit Sub
        End If
        Pecati()

    End Sub
    ''' <summary>
    ''' Creates a new PrintDocument on each run and sends it in landscape to the default printer
    ''' through StandardPrintController, which prints without a progress dialog. An invalid printer
    ''' gives a message, and other exceptions show their text.
    ''' </summary>
    Private Sub Pecati()
        Dim CPS As New PaperSize("Custom Paper Size", 591, 394)
        Dim PC As New StandardPrintController
        pd = New PrintDocument

        Try
            pd.PrintController = PC
            pd.DefaultPageSettings.Landscape = True
            If pd.PrinterSettings.IsValid Then
                pd.Print()
            Else
                Msg.Por("PecNotOK")
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Greska vo pecatenje")
        End Try
    End Sub
    ''' <summary>
    ''' Draws the whole diagram on one page: the brand heading, a title block, then one box per
    ''' acProdazba entry. Arrows run from the root to each level-1 box, and from the last level-1
    ''' box to each level-2 box.
    ''' </summary>
    Private Sub pd_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles pd.PrintPage
        Dim pen As Pen
        Dim BrKvadNaRed1 As Integer = 0
        Dim BrKvadNaRed2 As Integer = 0
        Dim YOtstapka1 As Integer = 0
        ' Layout in page units: boxes step 180 across and 210 down from a top offset of 120, and
        ' each box is drawn 180 wide (ROtstapka2) by 110 high (ROtstapka1).
        Dim YOtstapka2 As Integer = 120
        Dim SirKvadrat As Integer = 180
        Dim VisKvadrat As Integer = 210
        Dim KvadratZaNazivFirma As RectangleF
        Dim ROtstapka2 As Integer
        Dim TTProcentTekst As String
        Dim PravoAgoltnikaIstoTekstNaslov As StringFormat
        Dim NaslovTekst As String
        Dim ROtstapka1 As Integer = 110
        ROtstapka2 = 180
        'Pen - e objekt sto sluzi za iscrtuvanje na linii
        pen = New Pen(Color.Black, 1)
        Dim PocetokNaMislata As Single = 0
        Dim Centar As Single = 0
        Dim Sirok As Integer
        Dim KrajNaMislata As Single = 0
        Dim CentarRed2 As Single = 0
        'vo rectangle-ot go staviv naslovot zatoa sto ne umee so drawstring Naslov da napravi enter
        'i da zasece del od naslovot.
        KvadratZaNazivFirma = New RectangleF(800, 50, 300, 300)
        PravoAgoltnikaIstoTekstNaslov = New StringFormat

        ' Title lines: unit or unit group, the period unless whole-period is checked, the
        ' customer, then the price basis caption.
        If txtOrgEd.Text <> "" Then
            NaslovTekst = txtOrgEd.Text.Trim & "  " & lblImeOrgEd.Text.Trim & (Chr(13) & Chr(10))
        ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
            NaslovTekst = txtGOrgEd.Text.Trim & "  " & lblGImeOrgEd.Text.Trim & (Chr(13) & Chr(10))
        End If

        If chSite.CheckState = CheckState.Unchecked Then
            NaslovTekst = NaslovTekst & Format(txtOd.Value, "dd/MM/yy").ToString & " do " & Format(txtDo.Value, "dd/MM/yy").ToString & (Chr(13) & Chr(10))
        End If

        If txtKom.Text.Trim <> "" Then
            NaslovTekst = NaslovTekst & txtKom.Text.Trim & "  " & lblImeKom.Text.Trim & (Chr(13) & Chr(10))
        End If
        NaslovTekst = NaslovTekst & KojaCena

        'StartCap i EndCap ja definiraat goleminata na "mislata" do koja vodi perenata na strelkata
        pen.StartCap = LineCap.Round
        pen.EndCap = LineCap.ArrowAnchor
        PravoAgoltnikaIstoTekstNaslov.Alignment = StringAlignment.Near

        ' The name is drawn in gray, offset by 3 and 5, then in black, giving a shadow.
        If txtBrandOd.Text.Trim <> "" Then
            e.Graphics.DrawString(ImeBrand, fLatGol, Brushes.Gray, 50 + 3, 50 + 5)
            e.Graphics.DrawString(ImeBrand, fLatGol, Brushes.Black, 50, 50)
        Else
            e.Graphics.DrawString("ALL BRANDS", fLatGol, Brushes.Black, 50, 50)
        End If

        ' Ja stavam zaglavnata informacija 
        e.Graphics.DrawString(NaslovTekst, fLatMid, Brushes.Black, KvadratZaNazivFirma, PravoAgoltnikaIstoTekstNaslov)

        BrKvadNaRed1 = 0
        BrKvadNaRed2 = 0

        For I As Integer = 0 To UBound(acProdazba)

            ' Only the root, at index 0, is shifted one column right, so it lands at x 180 above
            ' the second level-1 column.
            If I = 0 Then
                Sirok = SirKvadrat
            Else
                Sirok = 0
            End If
            ' Arrow from the root's bottom centre (270, 230) to the top centre of the k-th level-1
            ' box (k*180+90, 330); k counts level-1 boxes drawn so far, which matches VoGrupata
            ' when rows are grouped.
            If acProdazba(I).Redica = 1 Then
                PocetokNaMislata = Convert.ToSingle(YOtstapka1 + SirKvadrat + 0.5 * ROtstapka2)
                KrajNaMislata = Convert.ToSingle(YOtstapka2 + ROtstapka1)
                Centar = Convert.ToSingle(YOtstapka1 + 0.5 * ROtstapka2)
                CentarRed2 = Convert.ToSingle(YOtstapka2 + VisKvadrat)
                e.Graphics.DrawLine(pen, PocetokNaMislata, KrajNaMislata, BrKvadNaRed1 * SirKvadrat + Centar, CentarRed2)
                BrKvadNaRed1 = BrKvadNaRed1 + 1

                ' Every box shows its share of VredPrviRed, e.g. 250 of 1000 prints 25%; the TT
                ' box shows the level-2 active total instead of its own actives.
                If acProdazba(I).ImeTip <> "TT" Then
                    EdenKvadrat(e, YOtstapka1 + acProdazba(I).VoGrupata * SirKvadrat + Sirok, YOtstapka2 + acProdazba(I).Redica * VisKvadrat, ROtstapka2, ROtstapka1, acProdazba(I).ImeTip, "AKT  " & acProdazba(I).Aktivni.ToString, "Prodazba  " & Math.Round(acProdazba(I).Vrednost, 2).ToString, "Vkupno " & Math.Round((acProdazba(I).Vrednost / VredPrviRed) * 100, 2).ToString & "%")
                Else
                    EdenKvadrat(e, YOtstapka1 + acProdazba(I).VoGrupata * SirKvadrat + Sirok, YOtstapka2 + acProdazba(I).Redica * VisKvadrat, ROtstapka2, ROtstapka1, acProdazba(I).ImeTip, "AKT  " & AkKlientiVtoriRed.ToString, "Prodazba  " & Math.Round(acProdazba(I).Vrednost, 2).ToString, "Vkupno " & Math.Round((acProdazba(I).Vrednost / VredPrviRed) * 100, 2).ToString & "%")
                End If


            ElseIf acProdazba(I).Redica = 2 Then

                ' Level-2 arrows start below the last level-1 box at x 90+BrKvadrVoPrvRed*180, y
                ' 440, and end at the top of the k-th level-2 box at y 540; with three level-1
                ' boxes they start at x 450.
                PocetokNaMislata = Convert.ToSingle(YOtstapka1 + 0.5 * ROtstapka2 + BrKvadrVoPrvRed * SirKvadrat)
                KrajNaMislata = Convert.ToSingle(YOtstapka2 + ROtstapka1 + VisKvadrat)
                Centar = Convert.ToSingle(YOtstapka1 + 0.5 * ROtstapka2)
                CentarRed2 = Convert.ToSingle(YOtstapka2 + 2 * VisKvadrat)
                e.Graphics.DrawLine(pen, PocetokNaMislata, KrajNaMislata, Centar + BrKvadNaRed2 * SirKvadrat, CentarRed2)
                BrKvadNaRed2 = BrKvadNaRed2 + 1

                ' Level-2 boxes add their share of the TT value; when that value is zero the line
                ' is left blank rather than dividing by it.
                If VredVtoriRed <> 0 Then
                    TTProcentTekst = "TT " & Math.Round(((acProdazba(I).Vrednost / VredVtoriRed) * 100), 2).ToString & "%"
                Else
                    TTProcentTekst = ""
                End If
                EdenKvadrat(e, YOtstapka1 + acProdazba(I).VoGrupata * SirKvadrat + Sirok, YOtstapka2 + acProdazba(I).Redica * VisKvadrat, ROtstapka2, ROtstapka1, acProdazba(I).ImeTip, "AKT  " & acProdazba(I).Aktivni.ToString, "Prodazba  " & Math.Round(acProdazba(I).Vrednost, 2).ToString, "Vkupno " & Math.Round((acProdazba(I).Vrednost / VredPrviRed) * 100, 2).ToString & "%", TTProcentTekst)
            Else
                ' The root lands here, showing 100% and the two level active totals added; a query
                ' row at any level other than 1 or 2 would also be drawn with these totals.
                EdenKvadrat(e, YOtstapka1 + acProdazba(I).VoGrupata * SirKvadrat + Sirok, YOtstapka2 + acProdazba(I).Redica * VisKvadrat, ROtstapka2, ROtstapka1, acProdazba(I).ImeTip, "AKT  " & (AkKlientiPrviRed + AkKlientiVtoriRed).ToString, "Prodazba  " & Math.Round(acProdazba(I).Vrednost, 2).ToString, "Vkupno " & Math.Round((acProdazba(I).Vrednost / VredPrviRed) * 100, 2).ToString & "%")
            End If
        Next I

        ' When KadeIzv is "E" this print job is cancelled after drawing; the diagram never spans
        ' more than one page.
        If Me.KadeIzv = "E" Then e.Cancel = True
        e.HasMorePages = False

    End Sub

    Private Sub EdenKvadrat(ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByVal x As Integer, ByVal y As Integer, ByVal Sirina As Integer, ByVal Visina As Integer, ByVal Naslov As String, ByVal Aktivni As String, ByVal Prodazba As String, ByVal Procent As String, Optional ByVal TTProcent As String = "")
        Dim SirinaC, VisinaR As Single
        Dim PocetC As Single = Convert.ToSingle(x)
        Dim PocetR As Single = Convert.ToSingle(y)
        SirinaC = Convert.ToSingle(Sirina)
        VisinaR = Convert.ToSingle(Visina)

        Using Slika As Image = Image.FromFile(PatekaExe & "oblace.gif")
            e.Graphics.DrawImage(Slika, PocetC, PocetR, SirinaC, VisinaR)
        End Using

        e.Graphics.DrawString(Naslov, fLatMid, Brushes.Black, x + 20, y + 3)
        e.Graphics.DrawString(Aktivni, fLatMid, Brushes.Black, x + 20, y + 23)
        e.Graphics.DrawString(Prodazba, fLatMid, Brushes.Black, x + 20, y + 43)
        e.Graphics.DrawString(Procent, fLatMid, Brushes.Black, x + 20, y + 63)
        e.Graphics.DrawString(TTProcent, fLatMid, Brushes.Black, x + 20, y + 83)

    End Sub

    ''' <summary>
    ''' Tags each division and customer lookup with its privilege name, then hands the whole form
    ''' and AktMoznost to RazresiPrivil; the tags must be set before that call.
    ''' </summary>
    Private Sub PostaviPrivFilt()
        ' DKCP!!!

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
    ''' <summary>
    ''' Selects the mode ("O" for the diagram); NacrtajEkran, DrugoLoad, IzvrsiPrikaz and
    ''' ImeIzvestaj all read it, so it must be set before the form is built.
    ''' </summary>
    Public Property KojBrandIzv() As String
        Get
            Return sKojBrand
        End Get
        Set(ByVal Value As String)
            sKojBrand = Value
        End Set
    End Property

End Class
