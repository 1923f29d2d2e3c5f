''' <summary>
''' Collects the filters and options for one report and passes them in a single call to
''' IzvFin.KngFktNaplata. NacrtajEkran builds the layout: radio groups and code/date fields on the
''' left panel, and two tabs of partner, order and region filters on the right. DrugoLoad then fills
''' in defaults and checks optPoFri, which runs the CheckedChanged handlers that show or hide
''' fields. The optPoFri/optPoUpl pair decides which radio group and which one-letter filter field
''' IzvrsiPrikaz reads. Validated and CheckedChanged handlers keep dependent controls in step: the
''' contra checkboxes, the date-range "all" boxes, and the choice between the txtKomerc and txtGrPat
''' fields.
''' </summary>
Public Class PodgKnigaFaktNapl
    Inherits PodgOpst

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' The base class gets an empty string as its first argument and the caller's AktMoznost
    ''' unchanged.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region
    ''' <summary>
    ''' The two tab pages of MojTabCel on the right panel: MojTabOsnoven holds the partner filters
    ''' and MojTabPrv holds the order, unit, due-date, city and region filters.
    ''' </summary>
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    ''' <summary>
    ''' One ErrorProvider shared by the StrTextBox fields and txtDivizija. NacrtajEkran sets its
    ''' ContainerControl before any field is laid out.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Read and trimmed once when the form is built. Compared against one fixed code to decide
    ''' whether chSamoAneks1 and chFaktBezOdob are added and shown.
    ''' </summary>
    Dim KojaFirma As String = TekParam.KojaFirma.Trim

    Private lblOrgEd As New Label, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblOd As New Label, lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblTipNal As New Label, lblImeTipNal As New Label
    Private WithEvents txtTipNal As New TugaSifra("TipNal", 6, lblImeTipNal, Nothing)
    Private lblTipDok As New Label, lblImeTipDok As New Label
    Private WithEvents txtTipDok As New TugaSifra("TipDok", 6, lblImeTipDok, Nothing)
    Private lblDatNalOd As New Label, lblDatNalDo As New Label
    Private WithEvents txtDatNalOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatNalDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite1 As New OpstCheckBox
    Private lblDatDospOd As New Label, lblDatDospDo As New Label
    Private WithEvents txtDatDospOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatDospDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite2 As New OpstCheckBox
    Private lblKto As New Label, lblImeKto As New Label
    Private WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, Nothing)
    Private lblKomerc As New Label, lblImeKomerc As New Label
    Private WithEvents txtKomerc As New TugaSifra("Patnici", 3, lblImeKomerc, Nothing)
    Private lblIstTek As New Label
    ''' <summary>
    ''' txtKniga, txtFakt, txtFaktIz and txtIstTek are one-character fields. Their second
    ''' constructor argument lists the same letters that IzvrsiPrikaz and ImeIzvestaj test, for
    ''' example "21" for txtKniga.
    ''' </summary>
    Private WithEvents txtIstTek As New StrTextBox(1, "TI", False, GreskaProv)
    Private lblOpisIstTek As New Label
    Private lblGrPat As New Label, lblImeGrPat As New Label
    Private WithEvents txtGrPat As New TugaSifra("GrPat", 6, lblImeGrPat, Nothing)
    Private lblKomintOd As New Label, lblImeKomintOd As New Label
    Private lblKomintDo As New Label, lblImeKomintDo As New Label
    Private WithEvents txtKomintOd As New TugaSifra("Komint", 6, lblImeKomintOd, Nothing)
    Private WithEvents txtKomintDo As New TugaSifra("Komint", 6, lblImeKomintDo, Nothing)
    Private lblChKomintOd As New Label
    Private WithEvents chKomintOd As New OpstCheckBox
    Private lblKniga As New Label, lblOpisKniga As New Label
    Private WithEvents txtKniga As New StrTextBox(1, "21", False, GreskaProv)
    Private lblFakt As New Label, lblOpisFakt As New Label
    Private WithEvents txtFakt As New StrTextBox(1, "NPS", False, GreskaProv)
    Private lblFaktIz As New Label, lblOpisFaktIz As New Label
    Private WithEvents txtFaktIz As New StrTextBox(1, "DNPS", False, GreskaProv)
    Private lblch As New Label, lblch1 As New Label
    Private lblTipKup As New Label, lblImeKup As New Label
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)
    Private lblChTipKup As New Label
    Private WithEvents chTipKup As New OpstCheckBox
    Private lblPod1 As New Label, lblImePod1 As New Label
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Private lblChPod1 As New Label
    Private WithEvents chPod1 As New OpstCheckBox
    Private lblPod2 As New Label, lblImePod2 As New Label
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Private lblChPod2 As New Label
    Private WithEvents chPod2 As New OpstCheckBox
    Private lblPod3 As New Label, lblImePod3 As New Label
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Private lblPod4 As New Label, lblImePod4 As New Label
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Private lblPod5 As New Label, lblImePod5 As New Label
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    Private lblSifraTip As New Label, lblImeSifraTip As New Label
    Private WithEvents txtSifraTip As New TugaSifra("TipKomint", 3, lblImeSifraTip, True, Nothing)
    ''' <summary>
    ''' optPoFri and optPoUpl form the top radio group. optPoUpl switches the report to the
    ''' grboxPoKoj options and the txtFakt filter; optPoFri uses grboxPoKoj1 and txtFaktIz.
    ''' </summary>
    Private WithEvents optPoFri As New OpstRadioButton
    Private WithEvents optPoUpl As New OpstRadioButton
    Private grboxPoSto As New GroupBox
    Private WithEvents optPoDok As New OpstRadioButton
    Private WithEvents optPoFakt As New OpstRadioButton
    Private WithEvents optPoKomint As New OpstRadioButton
    Private WithEvents optPoKomerc As New OpstRadioButton
    Private WithEvents optPoOrgEd As New OpstRadioButton
    Private WithEvents optPoDiv As New OpstRadioButton
    Private grboxPoKoj As New GroupBox
    Private WithEvents optZbPoFakt As New OpstRadioButton
    Private WithEvents optKnIzlFakt As New OpstRadioButton
    Private WithEvents chSamoAneks1 As New OpstCheckBox
    Private WithEvents chFaktBezOdob As New OpstCheckBox
    Private grboxPoKoj1 As New GroupBox
    Private lblPoDatNal As New Label
    Private WithEvents chPoDatNal As New OpstCheckBox
    Private lblStavki As New Label
    Private WithEvents chStavki As New OpstCheckBox
    Private lblGradovi As New Label
    Private lstGradovi As New OpstChkListBox
    Private lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox
    Private lblPodr1 As New Label
    Private WithEvents lstPodr1 As New OpstListBox
    Private lblDenari As New Label
    Private WithEvents txtDenari As New NumTextBox(True)
    Private lblReg As New Label
    Private lstReg As New OpstChkListBox
    Private lblKomercOd As New Label
    Private WithEvents chKomercOd As New OpstCheckBox
    Private lblDivizija As New Label, lblImeDivizija As New Label
    Private WithEvents txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)
    Private grboxPodr As New GroupBox
    Private grboxSelect As New GroupBox
    Private grboxOstatok As New GroupBox
    Private grboxNalog As New GroupBox
    Private lblIzvEOS As New Label
    Private WithEvents chEOS As New OpstCheckBox
    ''' <summary>
    ''' Read once at construction. When it equals "E", NacrtajEkran adds the chEOS row and DrugoLoad
    ''' positions it.
    ''' </summary>
    Dim IzvAgencija As String = TekParam.ZemiStr("IzvAgencija")


    ''' <summary>
    ''' The title depends only on txtKniga: "2" gives the fixed title and any other value gives an
    ''' empty string. txtKniga_Validated trims the text, so " 2" still matches after the user leaves
    ''' the field.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String
        If txtKniga.Text = "2" Then
            Return "KNIGA NA FAKTURI PO NAPLATA"
        Else : Return ""
        End If
    End Function
    Protected Overrides Sub NacrtajEkran()

        ' Set before the fields are created on screen, so errors raised by the StrTextBox fields
        ' can be shown on this form.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)


        'levo
        NovContainer(pnlLev)
        ' Left panel, top to bottom: the mode radio group, then the loose fields, then grboxPoKoj
        ' and grboxPoKoj1. DrugoLoad later moves the two option groups beside the mode group.
        NovGroupRadio(grboxPoSto, Me.pnlLev, "prazen")
        DodPoleRadio("p-pofakt", optPoFri)
        DodPoleRadio("p-poupl", optPoUpl)
        ZavrsiGroupRadio(190)
        NovBezGroup()
        NadoluTekMe(0.8)
        DodPoleOpisMe("p-kniga", 2, lblKniga, txtKniga, lblOpisKniga, 15)
        DodPoleOpisMe("p-koi_fakt", 2, lblFakt, txtFakt, lblOpisFakt, 15)
        DodPoleOpisMe("p-koi_fakt", 2, lblFaktIz, txtFaktIz, lblOpisFaktIz, 15)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)
        DodPoleOpisMe("m-kto", 8, lblKto, txtKto, lblImeKto, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-gr_pat"), 5, lblGrPat, txtGrPat, lblImeGrPat, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 4, lblKomerc, txtKomerc, lblImeKomerc, 10)
        DodPoleOpisMe("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)
        DodPoleMe("prazen", 15, lblKomercOd, chKomercOd)
        DodPoleMe("m-tolerrazl", 3, lblDenari, txtDenari)
        DodPoleMe("prazen", 15, lblStavki, chStavki)
        ' The EOS checkbox row exists on screen only for this setting. When it is absent, chEOS
        ' stays unchecked, so IzvrsiPrikaz sends DaNe.Ne.
        If IzvAgencija = "E" Then
            DodPoleMe("prazen", 15, lblIzvEOS, chEOS)
        End If
        ZavrsiNovBezGroup()

        NovGroupRadio(grboxPoKoj, Me.pnlLev, "prazen")
        DodPoleRadio("p-po_dok", optPoDok)
        DodPoleRadio("p-detfakt", optPoFakt)
        DodPoleRadio("p-zbkomint", optPoKomint)
        DodPoleRadio("p-zbkomerc", optPoKomerc)
        DodPoleRadio("p-poorged_zatv", optPoOrgEd)
        DodPoleRadio("zb-podiv", optPoDiv)
        ' optPoDok is the default. IzvrsiPrikaz has no branch for it, so choosing it keeps TipIzv
        ' at its initial "U".
        optPoDok.Checked = True
        ZavrsiGroupRadio(190)

        NovGroupRadio(grboxPoKoj1, Me.pnlLev, "prazen")
        DodPoleRadio("p-zb_pofakt", optZbPoFakt)
        DodPoleRadio("p-knigafakt", optKnIzlFakt)
        ' These two checkboxes are added only for one company code. IzvrsiPrikaz reads them for
        ' every company; elsewhere they are never shown, so they stay unchecked.
        If KojaFirma = "CALNOREL" Then
            DodPoleCheckBox("p-kup_aneks1", chSamoAneks1)
            DodPoleCheckBox("p-fakt_bezodob", chFaktBezOdob)
        End If
        optZbPoFakt.Checked = True
        ZavrsiGroupRadio(190)

        'desno

        NovContainer(pnlDesen)
        ' Right panel: a tab control anchored to the top with two pages. The first holds the
        ' partner range, KDrugo codes, type and division; the second holds the order, unit,
        ' document-type, due-date, city and region filters.
        NovTabCelAnchorGore(MojTabCel, 570)
        NovTabEden("komint", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)

        NovGroup(grboxSelect, "prazen")
        DodPoleOpis("p-kom_od", 6, lblKomintOd, txtKomintOd, lblImeKomintOd, 10)
        DodPole("prazen", 15, lblChKomintOd, chKomintOd)
        NadoluTekMe(0.5)
        DodPoleOpis("p-kom_do", 6, lblKomintDo, txtKomintDo, lblImeKomintDo, 10)
        DodPoleOpis("meni-kdr1", 6, lblPod1, txtPod1, lblImePod1, 10)
        DodPole("prazen", 15, lblChPod1, chPod1)
        NadoluTekMe(0.5)
        DodPoleOpis("meni-kdr2", 6, lblPod2, txtPod2, lblImePod2, 10)
        DodPole("prazen", 15, lblChPod2, chPod2)
        NadoluTekMe(0.5)
        DodPoleOpis("meni-kdr3", 6, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpis("podelba4", 6, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpis("podelba5", 6, lblPod5, txtPod5, lblImePod5, 10)
        DodPoleOpis("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
        DodPole("prazen", 15, lblChTipKup, chTipKup)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)

        ZavrsiGroup(390)
        NovBezGroup()
        ' lstPodr and lstPodr1 are laid out at the same row. DrugoLoad hides lstPodr1, and
        ' optKnIzlFakt_CheckedChanged swaps which one is visible.
        DodPoleMe("p-podr", 11, lblPodr, lstPodr)
        DodPoleMe("p-podr", 11, lblPodr1, lstPodr1)

        ZavrsiNovBezGroup()

        NovTabEden("p-dr_filtri", MojTabPrv, MojTabCel)
        NovContainer(MojTabPrv)
        NovGroup(grboxNalog, "m-nalozi")
        DodPoleOpis("p-TN", 6, lblTipNal, txtTipNal, lblImeTipNal, 10)
        DodPole("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        DodPoleDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
        DodPole("prazen", 10, lblch1, chSite1)
        ZavrsiGroup(390)

        NovGroup(grboxPodr, "prazen")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
        ZavrsiGroup(390)
        NovBezGroup()
        DodPoleMe("p-datdosp", 8, lblDatDospOd, txtDatDospOd)
        DodPoleMeDesnoTxt(1, 8, lblDatDospOd, txtDatDospDo)
        DodPoleMe("prazen", 10, lblch1, chSite2)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 12, lblGradovi, lstGradovi)
        NadoluTekMe(2.3)
        DodPoleMe("m-region", 12, lblReg, lstReg)
        ZavrsiNovBezGroup()
        DefContainer()

    End Sub


    ''' <summary>
    ''' Order matters in this method. Defaults that feed optPoFri_CheckedChanged, such as txtKniga,
    ''' are set before optPoFri is checked at the end. Each checkbox tied to a date range is set
    ''' after its date, so the ValueChanged handlers cannot undo it.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtKniga
        lblOpisKniga.Text = resTek.GetStrRob("p-lblopiskniga")
        lblOpisFakt.Text = resTek.GetStrRob("p-fakturi")
        lblOpisFaktIz.Text = resTek.GetStrRob("p-fakturi_1")
        chSite.Text = resTek.GetStrRob("p-check")
        ' chSite unchecked means the document-date range txtOd/txtDo is applied. Both dates start
        ' at the first date of the current year as returned by DatVre.PrvDatumGod.
        chSite.CheckState = CheckState.Unchecked
        chSite1.Text = resTek.GetStrRob("p-check")
        txtDatNalOd.Value = DatVre.PrvDatumGod(Now)
        txtOd.Value = DatVre.PrvDatumGod(Now)
        ' Checked only after txtDatNalOd is set, because txtDatNalOd_ValueChanged clears chSite1
        ' whenever an order date changes. With this order, order dates start out ignored.
        chSite1.CheckState = CheckState.Checked
        txtFakt.Text = "S"
        txtFaktIz.Text = "S"
        chKomintOd.Text = resTek.GetStrRob("p-kontra")
        chPod1.Text = resTek.GetStrRob("p-kontra")
        chPod2.Text = resTek.GetStrRob("p-kontra")
        chTipKup.Text = resTek.GetStrRob("p-kontra")
        ' The contra checkboxes stay hidden until Proveri finds a value in their code field.
        chKomintOd.Visible = False
        chPod1.Visible = False
        chPod2.Visible = False
        chTipKup.Visible = False
        ' grboxPoKoj sits 25 pixels above the shifted top of grboxPoSto and 15 pixels to its
        ' right. For example, Left 10 and Width 190 give Left 215. It stays hidden until optPoUpl
        ' is chosen.
        grboxPoSto.Top = grboxPoSto.Top - 5
        grboxPoKoj.Top = grboxPoSto.Top - 25
        grboxPoKoj.Left = grboxPoSto.Left + grboxPoSto.Width + 15
        grboxPoKoj.Visible = False

        ' grboxPoKoj1 takes the same spot as grboxPoKoj, level with grboxPoSto. The two groups are
        ' swapped by optPoUpl_CheckedChanged rather than shown together.
        grboxPoKoj1.Top = grboxPoSto.Top
        grboxPoKoj1.Left = grboxPoSto.Left + grboxPoSto.Width + 15

        txtIstTek.Text = "I"
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")
        chPoDatNal.Text = resTek.GetStrRob("p-po_datnal")
        chStavki.Text = resTek.GetStrRob("p-stavki")
        chStavki.Checked = True

        grboxPodr.Top = grboxPodr.Top - 5
        grboxSelect.Top = grboxSelect.Top - 10
        lstGradovi.Height = 80
        lstGradovi.Width = 200
        ' Both checked lists are filled from their lookup tables. IzvrsiPrikaz passes the checked
        ' entries from DajCekiraniPoNovo as strings.
        lstGradovi.PopolniLista("Grad")
        lstReg.Height = 80
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")
        lstPodr.Height += 5
        lstPodr1.Height += 5
        lblPodr1.Visible = False
        lstPodr1.Visible = False
        ' Builds the two fixed sort lists. Their entries are read by position in IzvrsiPrikaz.
        PopolniListi()
        PopolniListi1()
        ' The due-date lower bound is derived from a fixed date string. chSite2 is then checked,
        ' so due dates are ignored by default.
        txtDatDospOd.Value = DatVre.PrvDatumGod("01.01.2000")
        chSite2.Text = resTek.GetStrRob("p-check")
        chSite2.Checked = True
        chKomercOd.Text = resTek.GetStrRob("p-patnik_od")
        chKomercOd.Visible = False
        lblStavki.SendToBack()
        ' Set before optPoFri.Checked below, so optPoFri_CheckedChanged takes its "1" branch: it
        ' shows txtDenari and txtFaktIz and hides txtFakt.
        txtKniga.Text = "1"
        ' The field labelled "m-tolerrazl" starts at 30 and is passed to the report as text.
        txtDenari.Text = "30"
        lblDenari.Left += 180
        txtDenari.Left += 180
        chStavki.Left += 30
        chStavki.Top += 5
        ' Checking optPoFri here raises its CheckedChanged handler. This applies the field
        ' visibility that matches the defaults above.
        optPoFri.Checked = True
        ' The EOS row is placed 7 pixels below chStavki and hidden. optPoUpl_CheckedChanged shows
        ' it.
        If IzvAgencija = "E" Then
            chEOS.Left += 30
            chEOS.Top = chStavki.Top + chStavki.Height + 7
            lblIzvEOS.Top = chStavki.Top + chStavki.Height + 7
            chEOS.Text = resTek.GetStrRob("p-izveos")
            lblIzvEOS.SendToBack()
            chEOS.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Two entries with empty codes. Only their position matters: IzvrsiPrikaz maps position 1 (the
    ''' partner entry) to Podreduvanje.PoKomintent, and any other position keeps PoDatum.
    ''' </summary>
    Private Sub PopolniListi()
        Dim ar As New ArrayList
        lstPodr.Font = New Font(TekProm.fontTekNum, 9)
        With ar
            .Add(New ArrListBox(resTek.GetStrRob("datum"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("komint"), ""))
        End With

        With Me.lstPodr
            .DataSource = ar
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    ''' <summary>
    ''' Same layout as PopolniListi, with a different first entry. This list is used only when
    ''' optKnIzlFakt is chosen.
    ''' </summary>
    Private Sub PopolniListi1()
        Dim ar As New ArrayList
        lstPodr1.Font = New Font(TekProm.fontTekNum, 9)
        With ar
            .Add(New ArrListBox(resTek.GetStrRob("m-dok"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("komint"), ""))

        End With

        With Me.lstPodr1
            .DataSource = ar
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    ''' <summary>
    ''' After confirmation, focus returns to txtKniga, the first field DrugoLoad focuses.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtKniga
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.8)
    End Function

    ''' <summary>
    ''' Turns the state of the controls into the arguments for IzvFin.KngFktNaplata. The chosen
    ''' radio buttons give the report kind and the TipIzv letter. Checkboxes become DaNe flags. A
    ''' checked "all" box sends empty date strings.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()

        ' par is just True. Every "= par" test below checks whether a control is checked or
        ' selected.
        Dim par As Boolean = True
        Dim DatPOd, DatPDo, DatNalOd, DatNalDo, DatDospOd, DatDospDo As String
        Dim KomintOd As DaNe = DaNe.Ne
        Dim TinKup1 As DaNe = DaNe.Ne
        Dim Pod1 As DaNe = DaNe.Ne
        Dim Pod2 As DaNe = DaNe.Ne

        ' Starting values for the optPoFri mode: PoFakturi and TipIzv "U". Only the radio chain
        ' below changes them.
        Dim LisKnigi As KakovReport = KakovReport.PoFakturi
        Dim VoI As VlezIzlez
        Dim PleNepOdb As PlatNeplat
        Dim TipIzv As String = "U"
        Dim PoDatNal As DaNe = DaNe.Ne
        Dim PoStavki As DaNe = DaNe.Da
        Dim Gradovi As String = lstGradovi.DajCekiraniPoNovo
        Dim Regioni As String = lstReg.DajCekiraniPoNovo
        Dim PoKoi As Podreduvanje = Podreduvanje.PoDatum
        Dim PoSamoAne As DaNe = DaNe.Ne
        Dim FktBezOd As DaNe = DaNe.Ne
        Dim PoKomSite As DaNe = DaNe.Ne
        Dim NizaPatnici As String = ""
        Dim EOS As DaNe = DaNe.Ne
        ' Example: optPoUpl with optPoKomerc gives PoUplati and "P". optPoUpl with optPoDok keeps
        ' "U". optPoFri with optKnIzlFakt gives PoFakturi and "I".
        If Me.optPoUpl.Checked = par Then
            LisKnigi = KakovReport.PoUplati
            If Me.optPoFakt.Checked = par Then
                TipIzv = "D"
            ElseIf Me.optPoKomint.Checked = par Then
                TipIzv = "K"
            ElseIf Me.optPoKomerc.Checked = par Then
                TipIzv = "P"
            ElseIf Me.optPoOrgEd.Checked = par Then
                TipIzv = "O"
            ElseIf Me.optPoDiv.Checked = par Then
                TipIzv = "V"
            End If
        Else
            If optZbPoFakt.Checked = par Then
                TipIzv = "Z"
            ElseIf optKnIzlFakt.Checked = par Then
                TipIzv = "I"
            End If
        End If

        ' A contra flag becomes Da only when its checkbox is ticked. Proveri unchecks the box
        ' whenever the matching code field is cleared.
        If chKomintOd.CheckState = CheckState.Checked Then KomintOd = DaNe.Da
        If chTipKup.CheckState = CheckState.Checked Then TinKup1 = DaNe.Da
        If chPod1.CheckState = CheckState.Checked Then Pod1 = DaNe.Da
        If chPod2.CheckState = CheckState.Checked Then Pod2 = DaNe.Da
        If chPoDatNal.Checked = par Then PoDatNal = DaNe.Da
        ' This parses as (chStavki.Checked = True) = False, which is true when chStavki is
        ' unchecked. PoStavki starts as Da, so the line only ever turns it off.
        If chStavki.Checked = par = False Then PoStavki = DaNe.Ne
        If chSamoAneks1.Checked = par Then PoSamoAne = DaNe.Da
        If chFaktBezOdob.Checked = par Then FktBezOd = DaNe.Da
        If chKomercOd.Checked = par Then PoKomSite = DaNe.Da
        ' Only "2" selects Vlez. Any other value, including the default "1", selects Izlez.
        If Me.txtKniga.Text.Trim = "2" Then
            VoI = VlezIzlez.Vlez
        Else
            VoI = VlezIzlez.Izlez
        End If
        ' The paid/unpaid filter comes from whichever letter field the mode shows. optPoUpl reads
        ' txtFakt (S, P or N). optPoFri reads txtFaktIz, which also accepts D for Delumno.
        If Me.optPoUpl.Checked = par Then
            If txtFakt.Text.Trim = "S" Then
                PleNepOdb = PlatNeplat.Site
            ElseIf txtFakt.Text.Trim = "P" Then
                PleNepOdb = PlatNeplat.Plateni
            ElseIf txtFakt.Text.Trim = "N" Then
                PleNepOdb = PlatNeplat.Neplateni
            End If
        Else : If txtFaktIz.Text.Trim = "S" Then
                PleNepOdb = PlatNeplat.Site
            ElseIf txtFaktIz.Text.Trim = "P" Then
                PleNepOdb = PlatNeplat.Plateni
            ElseIf txtFaktIz.Text.Trim = "N" Then
                PleNepOdb = PlatNeplat.Neplateni
            ElseIf txtFaktIz.Text.Trim = "D" Then
                PleNepOdb = PlatNeplat.Delumno
            End If
        End If
        ' An empty string pair is passed when the "all" box is checked. Otherwise the two date
        ' values are converted to strings.
        If chSite.Checked = False Then
            DatPOd = Convert.ToString(txtOd.Value)
            DatPDo = Convert.ToString(txtDo.Value)
        Else
            DatPOd = ""
            DatPDo = ""
        End If
        If chSite1.Checked = False Then
            DatNalOd = Convert.ToString(txtDatNalOd.Value)
            DatNalDo = Convert.ToString(txtDatNalDo.Value)
        Else
            DatNalOd = ""
            DatNalDo = ""
        End If
        ' Due dates are converted only when chSite2 is unchecked.
        If chSite2.Checked = False Then
            DatDospOd = Convert.ToString(txtDatDospOd.Value)
            DatDospDo = Convert.ToString(txtDatDospDo.Value)
        End If
        'popolneto stanuvanje poddatok
        If optPoFri.Checked = par AndAlso Not optKnIzlFakt.Checked Then
            ' Reached when optPoFri is on and optKnIzlFakt is off, so lstPodr is the visible sort
            ' list. A TopIndex of 1 selects sorting by partner.
            If lstPodr.TopIndex = 1 Then
                PoKoi = Podreduvanje.PoKomintent
            End If
        Else
            ' With optKnIzlFakt the visible list is lstPodr1. Its index 1 likewise selects sorting
            ' by partner.
            If optKnIzlFakt.Checked = par Then
                If lstPodr1.TopIndex = 1 Then
                    PoKoi = Podreduvanje.PoKomintent
                End If
            End If
        End If
        Dim GreskiBaza As Greski
        ' A single txtKomerc code takes precedence. Without one, the txtGrPat group code is loaded
        ' through BazaGrPat and its DajNizaPatnici string is used. If Podigni does not return
        ' True, NizaPatnici stays empty. The two Validated handlers below normally keep only one
        ' of these fields filled.
        If txtKomerc.Text <> "" Then
            NizaPatnici = txtKomerc.Text
        ElseIf txtGrPat.Text <> "" And txtKomerc.Text = "" Then
            Dim BazaGr As New BazaGrPat
            If BazaGr.Podigni(txtGrPat.Text, PodigniOpcii.Postoecki, GreskiBaza) = par Then
                NizaPatnici = BazaGr.DajNizaPatnici
            End If
        End If
        If chEOS.Checked = True Then
            EOS = DaNe.Da
        End If
        ' All filters go out in one call, together with KadeIzv from the base class. The argument
        ' order must match the parameter list of KngFktNaplata exactly.
        IzvFin.KngFktNaplata(Me.KadeIzv, VoI, PleNepOdb, DatPOd, DatPDo, DatNalOd, DatNalDo, Me.txtOrgEd.Text.Trim, Me.txtTipNal.Text.Trim, Me.txtKomintOd.Text.Trim, KomintOd, Me.txtKomintDo.Text.Trim, Me.txtKto.Text.Trim, NizaPatnici, Me.txtTipKup.Text, TinKup1, Me.txtPod1.Text, Pod1, Me.txtPod2.Text, Pod2, LisKnigi, TipIzv, Me.txtPod3.Text, Me.txtPod4.Text, Me.txtPod5.Text, Me.txtSifraTip.Text, Me.txtIstTek.Text, PoDatNal, PoStavki, Gradovi, PoKoi, txtTipDok.Text, PoSamoAne, txtDenari.Text, DatDospOd, DatDospDo, Regioni, FktBezOd, PoKomSite, Me.txtDivizija.Text, EOS)
    End Sub

    ''' <summary>
    ''' Editing either document date clears chSite, so the new range is applied without the user
    ''' unticking "all".
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' Same rule for the order-date pair and chSite1.
    ''' </summary>
    Private Sub txtDatNalOd_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDatNalOd.ValueChanged, txtDatNalDo.ValueChanged
        Me.chSite1.CheckState = CheckState.Unchecked
    End Sub


    ''' <summary>
    ''' The text is trimmed before PrikaziCistoNaslov runs, so the comparison in ImeIzvestaj sees
    ''' "2" rather than " 2".
    ''' </summary>
    Private Sub txtKniga_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKniga.Validated
        txtKniga.Text = txtKniga.Text.Trim
        PrikaziCistoNaslov()

    End Sub

    Private Sub txtKomintOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKomintOd.Validated
        Proveri(txtKomintOd, chKomintOd)
    End Sub
    Private Sub txtPod1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod1.Validated
        Proveri(txtPod1, chPod1)
    End Sub
    Private Sub txtPod2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod2.Validated
        Proveri(txtPod2, chPod2)
    End Sub
    Private Sub txtTipKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipKup.Validated
        Proveri(txtTipKup, chTipKup)
    End Sub
    ''' <summary>
    ''' Shows the contra checkbox only while its code field has a value. On an empty value the box
    ''' is unchecked before it is hidden, so IzvrsiPrikaz cannot send a Da flag for a blank code.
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
    ''' Runs both when optPoFri becomes checked and when it is cleared because optPoUpl was chosen.
    ''' The two branches set opposite visibility for the txtFakt and txtFaktIz rows. In the checked
    ''' branch, visibility changes only when txtKniga is "1".
    ''' </summary>
    Private Sub optPoFri_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPoFri.CheckedChanged
        Dim par As Boolean = True
        If optPoFri.Checked = par Then
            lblOpisFakt.Text = resTek.GetStrRob("p-fakturi")
            Me.lblPodr.Visible = True
            Me.lstPodr.Visible = True

            If txtKniga.Text = "1" Then
                Me.lblDenari.Visible = True
                Me.txtDenari.Visible = True
                Me.lblFaktIz.Visible = True
                Me.txtFaktIz.Visible = True
                Me.lblOpisFaktIz.Visible = True
                If KojaFirma = "CALNOREL" Then
                    Me.chSamoAneks1.Visible = True
                    Me.chFaktBezOdob.Visible = True
                End If
                Me.lblFakt.Visible = False
                Me.txtFakt.Visible = False
                Me.lblOpisFakt.Visible = False
            End If
        Else
            lblOpisFakt.Text = resTek.GetStrRob("p-otv_zatv_site")
            Me.lblPodr.Visible = False
            Me.lstPodr.Visible = False
            Me.lblDenari.Visible = False
            Me.txtDenari.Visible = False
            Me.lblFaktIz.Visible = False
            Me.txtFaktIz.Visible = False
            Me.lblOpisFaktIz.Visible = False
            Me.lblFakt.Visible = True
            Me.txtFakt.Visible = True
            Me.lblOpisFakt.Visible = True
            ' On leaving optPoFri these boxes are also unchecked. IzvrsiPrikaz reads them in every
            ' mode, so this stops their flags reaching the optPoUpl report.
            Me.chSamoAneks1.Checked = False
            Me.chSamoAneks1.Visible = False
            Me.chFaktBezOdob.Checked = False
            Me.chFaktBezOdob.Visible = False
        End If
    End Sub


    ''' <summary>
    ''' Swaps lstPodr for lstPodr1, so the visible list is the one IzvrsiPrikaz reads for the chosen
    ''' grboxPoKoj1 option.
    ''' </summary>
    Private Sub optKnIzlFakt_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optKnIzlFakt.CheckedChanged
        Dim par As Boolean = True
        If optKnIzlFakt.Checked = par Then
            Me.lblPodr.Visible = False
            Me.lstPodr.Visible = False
            Me.lblPodr1.Visible = True
            Me.lstPodr1.Visible = True
        Else
            Me.lblPodr.Visible = True
            Me.lstPodr.Visible = True
            Me.lblPodr1.Visible = False
            Me.lstPodr1.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Switches between the two option groups and shows the checkboxes that apply only to the
    ''' optPoUpl report. chKomercOd is unchecked when hidden, so PoKomSite cannot stay Da in the
    ''' other mode.
    ''' </summary>
    Private Sub optPoUpl_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPoUpl.CheckedChanged
        Dim par As Boolean = True
        If optPoUpl.Checked = par Then
            Me.grboxPoKoj.Visible = True
            Me.grboxPoKoj1.Visible = False
            Me.chStavki.Visible = True
            Me.chKomercOd.Visible = True
            Me.chEOS.Visible = True
        Else
            Me.chStavki.Visible = False
            Me.grboxPoKoj.Visible = False
            Me.grboxPoKoj1.Visible = True
            Me.chKomercOd.Checked = False
            Me.chKomercOd.Visible = False
            Me.chEOS.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' txtKomerc and txtGrPat are kept mutually exclusive: entering one clears the other. This
    ''' matches the either/or choice of NizaPatnici in IzvrsiPrikaz.
    ''' </summary>
    Private Sub txtKomerc_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKomerc.Validated
        If Me.txtKomerc.Text <> "" Then
            Me.txtGrPat.Text = ""
        End If
    End Sub
    Private Sub txtGrPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrPat.Validated
        If Me.txtGrPat.Text <> "" Then
            Me.txtKomerc.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Five menu keys for the base class, with an empty first entry.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim Meni(4) As String
        Meni(0) = ""
        Meni(1) = "a-kartkup"
        Meni(2) = "a-specifkup"
        Meni(3) = "a-analfindok"
        Meni(4) = "a-pregkomint"
        Return Meni
    End Function
    ''' <summary>
    ''' Ticking EOS selects the btnEkran output option, and unticking it selects btnPreview. Both
    ''' buttons come from the base form.
    ''' </summary>
    Private Sub Cheos_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chEOS.CheckedChanged
        If chEOS.Checked Then
            btnEkran.Checked = True
        Else
            btnPreview.Checked = True
        End If
    End Sub
End Class
