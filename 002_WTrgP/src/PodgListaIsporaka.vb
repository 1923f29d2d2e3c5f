''' <summary>
''' Collects the filters for the "LISTA ZA ISPORAKA" report and passes them to
''' IzvMater.ListaIsporaka. The constructor creates every control, NacrtajEkran lays them out in a
''' left panel and a tabbed right panel, and DrugoLoad fills captions, lists and default values.
''' Validated and ValueChanged handlers keep related inputs consistent while the user edits:
''' txtOrgEd and txtGOrgEd exclude each other, editing a date clears its "all" check box, and
''' dependent check boxes are hidden and cleared when their code box is empty. IzvrsiPrikaz then
''' turns check boxes into DaNe flags and list positions into codes, and resolves the org choice
''' into either one code or a string from BazaGrOrg before making the report call.
''' </summary>
Public Class PodgListaIsporaka
    Inherits PodgOpst

    Private DaliVlez As String
    Private Koment() As String
    Private sKade As String
    Private sKoment As String
    Private sImeRep As String
    Private sNsl As String


#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' NacrtajEkran, DrugoLoad and IzvrsiPrikaz use these fields directly, so every control they
    ''' touch must be assigned here before InitializeComponent runs. Each TugaSifra gets a key
    ''' string, a number and the label passed with it. Several boxes share a key: txtArtOd and
    ''' txtArtDo both use "KatArt", and txtOrgEd and txtPrOrgEd both use "OrgEd".
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        MojTabOsnoven = New OpstEdenTabPage("", TipoviEkrani.Podg)
        MojTabPrv = New OpstEdenTabPage("", TipoviEkrani.Podg)
        MojTabVtor = New OpstEdenTabPage("", TipoviEkrani.Podg)
        MojTabPodelba = New OpstEdenTabPage("", TipoviEkrani.Podg)
        lblOrgEd = New System.Windows.Forms.Label
        lblImeOrgEd = New System.Windows.Forms.Label
        txtOrgEd = New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
        lblGOrgEd = New System.Windows.Forms.Label
        lblGImeOrgEd = New System.Windows.Forms.Label
        txtGOrgEd = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
        lblOd = New System.Windows.Forms.Label
        lblDo = New System.Windows.Forms.Label
        txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        chSite = New OpstCheckBox
        lblTipDok = New System.Windows.Forms.Label
        lblImeTipDok = New System.Windows.Forms.Label
        txtTipDok = New TugaSifra("TipDok", 6, lblImeTipDok, Nothing)
        lblTipNal = New System.Windows.Forms.Label
        lblImeTipNal = New System.Windows.Forms.Label
        txtTipNal = New TugaSifra("TipNal", 6, lblImeTipNal, Nothing)
        lblBrNalOd = New System.Windows.Forms.Label
        lblBrNalDo = New System.Windows.Forms.Label
        txtBrNalOd = New OpstTextBox
        txtBrNalDo = New OpstTextBox
        lblDatNalOd = New System.Windows.Forms.Label
        lblDatNalDo = New System.Windows.Forms.Label
        txtDatNalOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDatNalDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        chSite1 = New OpstCheckBox
        lblBrDok = New System.Windows.Forms.Label
        txtBrDokOd = New OpstTextBox
        txtBrDokDo = New OpstTextBox
        lblKomint = New System.Windows.Forms.Label
        lblImeKomint = New System.Windows.Forms.Label
        txtKomint = New TugaSifra("Komint", 6, lblImeKomint, Nothing)
        lblPrOrgEd = New System.Windows.Forms.Label
        lblPrImeOrgEd = New System.Windows.Forms.Label
        txtPrOrgEd = New TugaSifra("OrgEd", 6, lblPrImeOrgEd, Nothing)
        lblChTipKup = New System.Windows.Forms.Label
        chTipKup = New OpstCheckBox
        lblTipKomint = New System.Windows.Forms.Label
        lstTipKomint = New OpstListBox
        lblch = New System.Windows.Forms.Label
        lblch1 = New System.Windows.Forms.Label
        lblSoDanok = New System.Windows.Forms.Label
        chSoDanok = New OpstCheckBox
        lblChArt = New System.Windows.Forms.Label
        lblUsl = New System.Windows.Forms.Label
        chArt = New OpstCheckBox
        chUsl = New OpstCheckBox
        lblSamoFisc = New System.Windows.Forms.Label
        chSamoFisc = New OpstCheckBox
        lblPatnik = New System.Windows.Forms.Label
        lblImePat = New System.Windows.Forms.Label
        txtPat = New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
        lblArt = New System.Windows.Forms.Label
        lblImeArt = New System.Windows.Forms.Label
        txtArtOd = New TugaSifra("KatArt", 6, lblImeArt, Nothing)
        lblArtDo = New System.Windows.Forms.Label
        lblImeArtDo = New System.Windows.Forms.Label
        txtArtDo = New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
        lblKom = New System.Windows.Forms.Label
        lblImeKom = New System.Windows.Forms.Label
        txtKom = New TugaSifra("Anal", 10, lblImeKom, Nothing)
        lblGr = New System.Windows.Forms.Label
        lblImeGr = New System.Windows.Forms.Label
        txtGr = New TugaSifra("Grupi", 3, lblImeGr, Nothing)
        lblPodg = New System.Windows.Forms.Label
        lblImePodg = New System.Windows.Forms.Label
        txtPodg = New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
        lblNivo = New System.Windows.Forms.Label
        lblImeNivo = New System.Windows.Forms.Label
        txtNivo = New TugaSifra("Nivo", 6, lblImeNivo, True, Nothing)
        lblKFNivo = New System.Windows.Forms.Label
        chKFNivo = New OpstCheckBox
        lblLok = New System.Windows.Forms.Label
        txtLok = New OpstTextBox
        lblGradovi = New System.Windows.Forms.Label
        lstGradovi = New OpstChkListBox
        lblReg = New System.Windows.Forms.Label
        lstReg = New OpstChkListBox
        lblPodr = New System.Windows.Forms.Label
        lstPodr = New OpstListBox
        lblPod1 = New System.Windows.Forms.Label
        lblImePod1 = New System.Windows.Forms.Label
        txtPod1 = New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
        lblPod2 = New System.Windows.Forms.Label
        lblImePod2 = New System.Windows.Forms.Label
        txtPod2 = New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
        lblPod3 = New System.Windows.Forms.Label
        lblImePod3 = New System.Windows.Forms.Label
        txtPod3 = New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
        lblPod4 = New System.Windows.Forms.Label
        lblImePod4 = New System.Windows.Forms.Label
        txtPod4 = New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
        lblPod5 = New System.Windows.Forms.Label
        lblImePod5 = New System.Windows.Forms.Label
        txtPod5 = New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
        lblPod6 = New System.Windows.Forms.Label
        lblImePod6 = New System.Windows.Forms.Label
        txtPod6 = New TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)
        lblPod7 = New System.Windows.Forms.Label
        lblImePod7 = New System.Windows.Forms.Label
        txtPod7 = New TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)
        grboxPodr = New System.Windows.Forms.GroupBox
        grboxSelect = New System.Windows.Forms.GroupBox
        grboxOpcii = New System.Windows.Forms.GroupBox
        grboxPoArtikli = New System.Windows.Forms.GroupBox
        grboxDesnoDrugo = New System.Windows.Forms.GroupBox

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#End Region

#Region " Deklaracii za MaskTarifi  "

#End Region

    ''' <summary>
    ''' Report title returned to the base class; it is a fixed literal, not a resource lookup.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String
        Return "LISTA ZA ISPORAKA"
    End Function

    ''' <summary>
    ''' Fields appear in the order these calls are made. Each NovGroup is closed by ZavrsiGroup and
    ''' each NovBezGroup by ZavrsiNovBezGroup before the next container starts. pnlLev holds the
    ''' org, date, type, level, tax and ordering inputs. pnlDesen holds MojTabCel with three tabs:
    ''' MojTabOsnoven, MojTabPrv and MojTabPodelba.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_mat_dok", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' The to-date is placed against lblOd, so one caption serves both ends of the date range;
        ' the order-number and order-date ranges below follow the same pattern.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 12, lblch, chSite)
        DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
        DodPoleOpisMe("p-TN", 6, lblTipNal, txtTipNal, lblImeTipNal, 10)
        DodPoleOpisMe("m-nivo", 6, lblNivo, txtNivo, lblImeNivo, 10)
        DodPoleMe("prazen", 15, lblKFNivo, chKFNivo)
        DodPoleMe("prazen", 10, lblSoDanok, chSoDanok)
        DodPoleMe("p-podr", 12, lblPodr, lstPodr)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        NovTabCelAnchorGore(MojTabCel, 560)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)

        ' The first group on the main tab holds the document-number range, the two partner-related
        ' codes, the type list and the fiscal-only box. ZavrsiGroup(400) is given the same value
        ' for every group on the tabs.
        NovGroup(grboxDesnoDrugo, MojTabOsnoven, "prazen")
        DodPole("m-brdok", 6, lblBrDok, txtBrDokOd)
        DodPoleDesnoTxt(1, 6, lblBrDok, txtBrDokDo)
        DodPoleOpis("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
        DodPoleOpis("p-org_ed_pren", 6, lblPrOrgEd, txtPrOrgEd, lblPrImeOrgEd, 10)
        DodPole("prazen", 15, lblChTipKup, chTipKup)
        ' This caption is looked up through NajdiOpcImeMaska instead of being passed as a plain
        ' key, as is done for the Podgrupa, city and partition captions.
        DodPoleOpis(NajdiOpcImeMaska("m-patnik"), 6, lblPatnik, txtPat, lblImePat, 10)
        DodPole("p-TipKom", 15, lblTipKomint, lstTipKomint)
        NadoluTekMe(1.5)
        DodPole("prazen", 18, lblSamoFisc, chSamoFisc)
        ZavrsiGroup(400)
        NadoluTekMe(0.1)

        ' The article group collects an article range, a further code, group, subgroup, location
        ' and the article/service check boxes.
        NovGroup(grboxPoArtikli, MojTabOsnoven, "p-po_art")
        DodPoleOpis("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        DodPoleOpis("komint", 8, lblKom, txtKom, lblImeKom, 10)
        DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpis(NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPole("Lokacija", 10, lblLok, txtLok)
        DodPole("prazen", 10, lblChArt, chArt)
        DodPole("prazen", 10, lblUsl, chUsl)
        ZavrsiGroup(400)

        ' The second tab holds order-number and order-date ranges with their own "all" box
        ' chSite1, plus the city and region checked lists.
        NovTabEden("p-dr_filtri", MojTabPrv, MojTabCel)
        NovContainer(MojTabPrv)
        NovGroup(grboxPodr, MojTabPrv, "prazen")
        DodPole("m-brnal", 8, lblBrNalOd, txtBrNalOd)
        DodPoleDesnoTxt(1, 8, lblBrNalOd, txtBrNalDo)
        DodPole("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        DodPoleDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
        DodPole("prazen", 12, lblch1, chSite1)
        ZavrsiGroup(400)

        NovBezGroup()
        DodPoleMe(NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
        NadoluTekMe(2.5)
        DodPoleMe("m-region", 12, lblReg, lstReg)
        ZavrsiNovBezGroup()

        ' The third tab holds seven four-character codes txtPod1 to txtPod7, which IzvrsiPrikaz
        ' passes unchanged as the last arguments of the report call.
        NovTabEden("p-pod_kom", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)
        NovBezGroup()
        DodPoleOpisMe(NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpisMe(NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpisMe(NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpisMe(NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpisMe(NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        DodPoleOpisMe(NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)
        DodPoleOpisMe(NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    ''' <summary>
    ''' Runs once the layout exists. It sets captions from resTek, default dates and states, fills
    ''' the lists, and picks the initial org choice.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtOrgEd
        chSite.Text = resTek.GetStrRob("p-check")
        chSite1.Text = resTek.GetStrRob("p-check")
        ' Both date "from" boxes start at PrvDatumGod(Now). chSite1 is checked only after
        ' txtDatNalOd gets its value, because the ValueChanged handler on that box unchecks
        ' chSite1. No check state is set here for chSite.
        txtDatNalOd.Value = PrvDatumGod(Now)
        txtOd.Value = PrvDatumGod(Now)
        chSite1.CheckState = CheckState.Checked
        chSoDanok.Text = resTek.GetStrRob("mp-So_danok")
        chSoDanok.CheckState = CheckState.Checked
        chTipKup.Text = resTek.GetStrRob("p-kontra")
        ' Moves the type caption and list 10 pixels lower than where NacrtajEkran placed them.
        lblTipKomint.Top = lblTipKomint.Top + 10
        lstTipKomint.Top = lstTipKomint.Top + 10
        PopolniListi()
        ' Default org: TekParam.DefOrg if set, otherwise TekParam.DefGrOrg in the group box,
        ' otherwise "1". Only one of the two boxes is filled, which matches the exclusion the
        ' Validated handlers enforce.
        If (TekParam.DefOrg <> "") Then
            txtOrgEd.Text = TekParam.DefOrg
        ElseIf (TekParam.DefGrOrg <> "") Then
            txtGOrgEd.Text = TekParam.DefGrOrg
        Else
            txtOrgEd.Text = "1"
        End If
        chArt.CheckState = CheckState.Checked
        chUsl.CheckState = CheckState.Checked
        chArt.Text = resTek.GetStrRob("meni-art")
        chUsl.Text = resTek.GetStrRob("p-usl")
        chSamoFisc.Text = resTek.GetStrRob("p-samo_fisc")
        chKFNivo.Text = resTek.GetStrRob("p-kontra")
        ' Both boxes start hidden. They become visible only through txtNivo_Validated and
        ' txtPrOrgEd_Validated once their related code box has a value.
        chKFNivo.Visible = False
        chTipKup.Visible = False
        grboxOpcii.Top = grboxOpcii.Top - 25
        lstGradovi.Height = 100
        lstGradovi.Width = 200
        ' The checked lists are sized to 200 by 100 and filled from the "Grad" and "Gregion" keys.
        ' DajCekirani later reads their ticked items for the report.
        lstGradovi.PopolniLista("Grad")
        lstReg.Height = 100
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")
        lstPodr.Height = lstPodr.Height + 10
        PopolniListiPodr()
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' Asks the base class for a height scaled by 2.8 through ZgolemenaVisina.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.8)
    End Function

    ''' <summary>
    ''' Fills the partner-type list with five items from resTek paired with code strings, then
    ''' selects the first ("m-za_site", code "") so the list never starts empty. IzvrsiPrikaz reads
    ''' the position, not the getKod value.
    ''' </summary>
    Private Sub PopolniListi()
        Dim lista As New ArrayList
        lstTipKomint.Font = New Font(fontTekNum, 9)
        With lista
            .Add(New ArrListBox(resTek.GetStrRob("m-za_site"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("m-kupuvac"), "Kupuva~"))
            .Add(New ArrListBox(resTek.GetStrRob("m-dobavuvac"), "Dobavuva~"))
            .Add(New ArrListBox(resTek.GetStrRob("m-prenosnica"), "Prenosnica"))
            .Add(New ArrListBox(resTek.GetStrRob("m-int_dok"), "Interen dokument"))
        End With
        With lstTipKomint
            .DataSource = lista
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
        lstTipKomint.BorderStyle = BorderStyle.FixedSingle
        lstTipKomint.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Two ordering choices, document date then document number, both with an empty code.
    ''' IzvrsiPrikaz tells them apart only by position: index 1 gives "B" and anything else gives
    ''' "D".
    ''' </summary>
    Private Sub PopolniListiPodr()
        Dim lista As New ArrayList
        lstPodr.Font = New Font(fontTekNum, 9)
        With lista
            .Add(New ArrListBox(resTek.GetStrRob("m-datdok"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("m-brdok"), ""))
        End With
        With lstPodr
            .DataSource = lista
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    ''' <summary>
    ''' Reads every filter and makes a single IzvMater.ListaIsporaka call. poVlezIzlez is always
    ''' Izlez, and the DaNe flags default to Ne unless their check box is checked.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim ak As Boolean = True
        Dim DatOd As String
        Dim DatDo As String
        Dim PrvDatNal As String
        Dim PosDatNal As String
        Dim Klas As Integer
        Dim bRedBroj As DaNe = DaNe.Ne
        Dim bFilter As DaNe = DaNe.Ne
        Dim bTipKup As DaNe = DaNe.Ne
        Dim bDrugo As DaNe
        Dim cSoTipKup As String
        Dim bSoDanok As DaNe
        Dim pGrOrg As String
        Dim poVlezIzlez As VlezIzlez = VlezIzlez.Izlez
        Dim gradovi As String
        Dim regioni As String
        Dim kone As String
        Dim IzbPodR As String
        Dim Br As Greski
        ' Ticked cities and regions are taken as the strings DajCekirani returns and passed on
        ' without further processing.
        gradovi = lstGradovi.DajCekirani()
        regioni = lstReg.DajCekirani()
        IzbPodR = "D"
        If chTipKup.CheckState = CheckState.Checked Then
            bTipKup = DaNe.Da
        End If
        If chSoDanok.CheckState = CheckState.Checked Then
            bSoDanok = DaNe.Da
        Else
            bSoDanok = DaNe.Ne
        End If
        ' With chSite checked, DatOd and DatDo are never assigned and go to the report as Nothing,
        ' so the date range is left open. The order dates follow the same rule through chSite1.
        If chSite.CheckState = CheckState.Unchecked Then
            DatOd = Convert.ToString(txtOd.Value)
            DatDo = Convert.ToString(txtDo.Value)
        End If
        If chSite1.CheckState = CheckState.Unchecked Then
            PrvDatNal = Convert.ToString(txtDatNalOd.Value)
            PosDatNal = Convert.ToString(txtDatNalDo.Value)
        End If
        ' The type code comes from TopIndex. Index 0 gives "", index 4 gives "9", and any other
        ' index gives its own digit, so index 2 sends "2".
        Klas = lstTipKomint.TopIndex
        lstTipKomint.SetSelected(Klas, True)
        If (lstTipKomint.TopIndex = 0) Then
            cSoTipKup = ""
        ElseIf (lstTipKomint.TopIndex = 4) Then
            cSoTipKup = "9"
        Else
            cSoTipKup = Convert.ToString(lstTipKomint.TopIndex)
        End If
        ' A non-empty txtOrgEd wins: kone is that code and pGrOrg is "". Otherwise a non-empty
        ' group code is loaded through BazaGrOrg, pGrOrg receives DajNizaOrgEd, and kone is "". If
        ' both boxes are blank, neither variable is assigned and both are passed as Nothing.
        If txtOrgEd.Text.Trim <> "" Then
            kone = txtOrgEd.Text.Trim
            pGrOrg = ""
        ElseIf (txtGOrgEd.Text.Trim <> "") And (txtOrgEd.Text.Trim = "") Then
            Dim orgov As New BazaGrOrg
            With orgov
                ' pGrOrg is set only when Podigni returns True (ak). If the load fails it stays
                ' Nothing while kone is still "".
                If .Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Br) = ak Then
                    pGrOrg = .DajNizaOrgEd
                End If
            End With
            kone = ""
        End If


        ' chSamoFisc drives bFilter. chKFNivo drives bRedBroj, and chKFNivo can only be checked
        ' while txtNivo has a value.
        If chSamoFisc.CheckState = CheckState.Checked Then
            bFilter = DaNe.Da
        End If
        If chKFNivo.CheckState = CheckState.Checked Then
            bRedBroj = DaNe.Da
        End If
        ' Ordering code: "D" by default, and "B" when lstPodr's top index is 1.
        If lstPodr.TopIndex = 1 Then
            IzbPodR = "B"
        End If
        ' Only txtBrDokOd and txtNivo are trimmed before passing. The other code and text boxes go
        ' through exactly as typed.
        IzvMater.ListaIsporaka(Me.KadeIzv, txtTipNal.Text, txtTipDok.Text, kone, txtPrOrgEd.Text, _
                            txtBrNalOd.Text, txtBrNalDo.Text, txtBrDokOd.Text.Trim, _
                            txtBrDokDo.Text, DatOd, DatDo, PrvDatNal, PosDatNal, _
                            txtKomint.Text, poVlezIzlez, bDrugo, bSoDanok, cSoTipKup, pGrOrg, bFilter, txtNivo.Text.Trim, bRedBroj, bTipKup, txtPat.Text, gradovi, regioni, IzbPodR, _
                            txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtPod6.Text, txtPod7.Text)
    End Sub

    ''' <summary>
    ''' Editing either end of the document date range unchecks chSite, so IzvrsiPrikaz will use the
    ''' typed dates.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged, txtOd.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' The same rule for the order date range and chSite1.
    ''' </summary>
    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalOd.ValueChanged, txtDatNalDo.ValueChanged
        chSite1.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' Entering a group code clears txtOrgEd. Together with txtOrgEd_Validated, this leaves at most
    ''' one of the two filled after validation.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' chKFNivo is shown only when a level is entered. Hiding it also unchecks it, so a hidden box
    ''' cannot turn bRedBroj on.
    ''' </summary>
    Private Sub txtNivo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNivo.Validated
        If txtNivo.Text.Trim <> "" Then
            chKFNivo.Visible = True
        Else
            chKFNivo.CheckState = CheckState.Unchecked
            chKFNivo.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Shared show-or-clear rule for a check box tied to a code box. A non-blank text shows the
    ''' box; a blank one unchecks and hides it.
    ''' </summary>
    Private Function Proveri(ByVal txt As TextBox, ByVal ch As OpstCheckBox) As String
        If txt.Text.Trim <> "" Then
            ch.Visible = True
        Else
            ch.CheckState = CheckState.Unchecked
            ch.Visible = False
        End If

    End Function
    ''' <summary>
    ''' Applies that rule so chTipKup, and with it bTipKup, is available only while txtPrOrgEd has a
    ''' value.
    ''' </summary>
    Private Sub txtPrOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrOrgEd.Validated
        Call Proveri(txtPrOrgEd, chTipKup)
    End Sub

    ''' <summary>
    ''' Returns the action keys for the left menu: an empty first entry, then the "a-" keys and
    ''' three "h-" keys.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim s() As String = New String() {"", "a-pregorg", "a-pregart", "a-kartart", _
               "a-pregtipdok", "a-analmatdok", "a-ispfakt", "a-kalk", _
                "h-F8p", "h-F11", "h-F12"}
        Return s
    End Function


#Region " Mesta za snimanje "


#End Region

End Class
