' Builds a filter screen on top of PodgOpst and turns its inputs into one call to
' IzvEdnost.NaplEdnost. NacrtajEkran lays out the controls on a left panel and on a right panel
' holding a two-page tab control. DrugoLoad then fills captions, lists and defaults, and
' IzvrsiPrikaz reads the controls back into flags and strings for that call. The Validated
' handlers and Proveri keep each kontra check box hidden and cleared while its text box is blank.
' The ValueChanged handlers uncheck the matching "all" box whenever a date in its range is edited.
Imports VB = Microsoft.VisualBasic
Imports WTrgP.IzvPresmetki

Public Class PodgNaplEdnost
    Inherits PodgOpst

    ''' <summary>
    ''' Hands AktMoznost to the PodgOpst constructor with an empty first argument and True, then
    ''' creates the designer controls that the layout and load routines refer to.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' Controls are placed in the order of these calls inside whichever container NovContainer,
    ''' NovGroup or NovBezGroup opened last, and each group is closed by its Zavrsi call before the
    ''' next one starts, so moving a call moves the field on screen.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        MyBase.OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)

        ' The first radio group sets the direction passed to NaplEdnost and the second picks
        ' between OptKomerc and OptOrg for OrgKomerc; both groups are closed at width 240.
        NovGroupRadio(grboxPoSto, pnlLev, "prazen")
        MyBase.DodPoleRadio("m-kupuvac", OptKupuv)
        MyBase.DodPoleRadio("m-dobavuvac", OptDobav)
        MyBase.ZavrsiGroupRadio(240)

        NovGroupRadio(grboxKomOrg, pnlLev, "prazen")
        MyBase.DodPoleRadio("p-po_komerc", OptKomerc)
        MyBase.DodPoleRadio("p-po_orged", OptOrg)
        MyBase.ZavrsiGroupRadio(240)


        NovBezGroup()
        NadoluTekMe(0.5)
        MyBase.DodPoleMe("m-datdok", 8, lblOd, txtOd) 'datum
        ' txtDo reuses lblOd, so the from and to dates share one caption on the same row.
        MyBase.DodPoleMeDesnoTxt(1, 8, lblOd, txtDo) 'datum
        MyBase.DodPoleMe("prazen", 10, lblch, chSite) 'check
        MyBase.DodPoleOpisMe("m-kto", 8, lblKto, txtKto, lblImeKto, 10)
        MyBase.DodPoleOpisMe("p-komerc", 4, lblKomerc, txtKomerc, lblImeKomerc, 10)
        ' txtIstTek gets its default value and its description label text in DrugoLoad rather than
        ' here.
        MyBase.DodPoleOpisMe("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)

        'menuvanje
        MyBase.DodPoleMe("prazen", 15, lblKomercOd, chKomercOd)
        MyBase.DodPoleMe("prazen", 15, lblStavki, chStavki)
        MyBase.ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        ' The first tab page holds the kontra-capable filters and the second, built from the key
        ' p-dr_filtri, holds the document date filters and the OE, city and region fields.
        NovTabCelAnchorGore(MojTabCel, 570)
        NovTabEden("komint", MojTabOsnoven, MojTabCel)

        NovContainer(MojTabOsnoven)
        NovGroup(grboxSelect, "prazen")
        MyBase.DodPoleOpis("p-kom_od", 6, lblKomintOd, txtKomintOd, lblImeKomintOd, 10)
        MyBase.DodPole("prazen", 15, lblChKomintOd, chKomintOd)
        NadoluTekMe(0.5)
        MyBase.DodPoleOpis("p-kom_do", 6, lblKomintDo, txtKomintDo, lblImeKomintDo, 10)
        MyBase.DodPoleOpis("meni-kdr1", 6, lblPod1, txtPod1, lblImePod1, 10)
        MyBase.DodPole("prazen", 15, lblChPod1, chPod1)

        NadoluTekMe(0.5)
        MyBase.DodPoleOpis("meni-kdr2", 6, lblPod2, txtPod2, lblImePod2, 10)
        MyBase.DodPole("prazen", 15, lblChPod2, chPod2)

        NadoluTekMe(0.5)
        MyBase.DodPoleOpis("meni-kdr3", 6, lblPod3, txtPod3, lblImePod3, 10)
        MyBase.DodPoleOpis("podelba4", 6, lblPod4, txtPod4, lblImePod4, 10)
        MyBase.DodPoleOpis("podelba5", 6, lblPod5, txtPod5, lblImePod5, 10)
        ' The captions for these two fields come through AltIm.NajdiOpcImeMaska rather than from a
        ' fixed key.
        MyBase.DodPoleOpis(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
        MyBase.DodPole("prazen", 15, lblChTipKup, chTipKup)
        MyBase.DodPoleOpis(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
        ZavrsiGroup(390)

        NovTabEden("p-dr_filtri", MojTabPrv, MojTabCel)
        NovContainer(MojTabPrv)
        NovGroup(grboxNalog, "m-nalozi")
        MyBase.DodPoleOpis("p-TN", 6, lblTipNal, txtTipNal, lblImeTipNal, 10)
        MyBase.DodPole("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        MyBase.DodPoleDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo) 'datum 
        MyBase.DodPole("prazen", 10, lblch1, chSite1) 'check
        ZavrsiGroup(390)

        '------------ostanato-------------------------------------------
        NovBezGroup()
        MyBase.DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        NadoluTekMe(0.5)
        MyBase.DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 12, lblGradovi, lstGradovi)
        ' The 2.3-row gap leaves room below lstGradovi, whose height DrugoLoad sets to 80, before
        ' lstReg is placed.
        NadoluTekMe(2.3)
        MyBase.DodPoleMe("m-region", 12, lblReg, lstReg)
        ZavrsiNovBezGroup()
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOd
        chSite.Text = modPrv.resTek.GetStrRob("p-check")
        chSite.CheckState = CheckState.Unchecked
        chSite1.Text = modPrv.resTek.GetStrRob("p-check")
        ' Both from-dates start at DatVre.PrvDatumGod(Now).
        txtDatNalOd.Value = DatVre.PrvDatumGod(Now)
        txtOd.Value = DatVre.PrvDatumGod(Now)
        ' This must follow the assignment to txtDatNalOd.Value, because that assignment raises
        ' ValueChanged, and its handler unchecks chSite1.
        chSite1.CheckState = CheckState.Checked
        chKomintOd.Text = modPrv.resTek.GetStrRob("p-kontra")
        chPod1.Text = modPrv.resTek.GetStrRob("p-kontra")
        chPod2.Text = modPrv.resTek.GetStrRob("p-kontra")
        chTipKup.Text = modPrv.resTek.GetStrRob("p-kontra")
        ' The kontra boxes start hidden; Proveri shows each one only after its text box is
        ' validated with non-blank text.
        chKomintOd.Visible = False
        chPod1.Visible = False
        chPod2.Visible = False
        chTipKup.Visible = False

        grboxPoSto.Top -= 5

        txtIstTek.Text = "I"
        lblOpisIstTek.Text = modPrv.resTek.GetStrRob("p-ist_tek")
        chPoDatNal.Text = modPrv.resTek.GetStrRob("p-po_datnal")
        chStavki.Text = modPrv.resTek.GetStrRob("p-stavki")

        grboxSelect.Top -= 10
        lstGradovi.Height = 80
        lstGradovi.Width = 200
        ' Both lists are filled here and read back in IzvrsiPrikaz through DajCekiraniPoNovo,
        ' which gives one string per list.
        Call lstGradovi.PopolniLista("Grad")
        lstReg.Height = 80
        lstReg.Width = 200
        Call lstReg.PopolniLista("Gregion")
        chKomercOd.Text = modPrv.resTek.GetStrRob("p-patnik_od")
        chKomercOd.Visible = False
        ' Default choices are OptKupuv, which maps to VlezIzlez.Izlez, and OptKomerc, which maps
        ' to OrgKomerc K.
        OptKupuv.Checked = True
        OptKomerc.Checked = True
        OptOrg.Width += 20
    End Sub


    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOd
    End Sub
    ''' <summary>
    ''' Fixed form height for this screen, in place of any computed value.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 580
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim AzurDoSta As PlatNeplat = Nothing
        Dim PosledniNaEkr As DaNe
        Dim DaNeKomint As DaNe = DaNe.Ne
        Dim DaTipKup As DaNe = DaNe.Ne
        Dim DaNePod1 As DaNe = DaNe.Ne
        Dim DaNePod2 As DaNe = DaNe.Ne
        Dim PoDatNal As DaNe = DaNe.Ne
        Dim DaNeStavki As DaNe = DaNe.Ne
        Dim DaNeKomercDoAz As DaNe = DaNe.Ne
        Dim OrgKomerc As String
        Dim SelektGradovi As String
        Dim SelektRegioni As String
        Dim VlezIzlezPar As VlezIzlez
        Dim DaNePogOrgEd As DaNe

        PosledniNaEkr = DaNe.Ne
        ' DaNeStavki ends up mirroring chStavki: Da by default, and Ne once the check below finds
        ' the box unchecked.
        DaNeStavki = DaNe.Da
        OrgKomerc = "U"
        SelektGradovi = lstGradovi.DajCekiraniPoNovo
        SelektRegioni = lstReg.DajCekiraniPoNovo
        DaNePogOrgEd = DaNe.Ne
        DaNeKomercDoAz = DaNe.Ne
        ' Each kontra flag is Da only when its box is checked, and Proveri leaves a box checkable
        ' only while its text box has text.
        If chKomintOd.CheckState = CheckState.Checked Then
            DaNeKomint = DaNe.Da
        End If
        If chTipKup.CheckState = CheckState.Checked Then
            DaTipKup = DaNe.Da
        End If
        If chPod1.CheckState = CheckState.Checked Then
            DaNePod1 = DaNe.Da
        End If
        If chPod2.CheckState = CheckState.Checked Then
            DaNePod2 = DaNe.Da
        End If
        If chPoDatNal.Checked = True Then
            PoDatNal = DaNe.Da
        End If
        If Not chStavki.Checked Then
            DaNeStavki = DaNe.Ne
        End If
        If chKomercOd.Checked = True Then
            DaNeKomercDoAz = DaNe.Da

        End If
        ' A checked OptKupuv gives Izlez; any other state, such as OptDobav being selected, gives
        ' Vlez.
        If OptKupuv.Checked = True Then
            VlezIzlezPar = VlezIzlez.Izlez
        Else
            VlezIzlezPar = VlezIzlez.Vlez
        End If
        ' The OrgKomerc value that reaches NaplEdnost is K, or O when OptOrg is checked.
        OrgKomerc = "K"
        If OptOrg.Checked Then
            OrgKomerc = "O"
        End If
        ' The code fields up to txtKomerc are trimmed. txtTipKup, the txtPod fields, txtIstTek and
        ' txtDivizija are passed as entered, and each date pair travels with its chSite or chSite1
        ' flag.
        Call IzvEdnost.NaplEdnost(KadeIzv, VlezIzlezPar, AzurDoSta, txtOd.Value, txtDo.Value, chSite.Checked, txtDatNalOd.Value, txtDatNalDo.Value, chSite1.Checked, txtOrgEd.Text.Trim, txtTipNal.Text.Trim, txtKomintOd.Text.Trim, DaNeKomint, txtKomintDo.Text.Trim, txtKto.Text.Trim, txtKomerc.Text.Trim, txtTipKup.Text, DaTipKup, txtPod1.Text, DaNePod1, txtPod2.Text, DaNePod2, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtIstTek.Text, PoDatNal, DaNeStavki, SelektGradovi, SelektRegioni, txtDivizija.Text, OrgKomerc)
    End Sub


    ''' <summary>
    ''' After any edit of txtOd or txtDo, the chSite value passed to NaplEdnost is False until the
    ''' user checks the box again.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' This is the same rule for the document date pair and chSite1.
    ''' </summary>
    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalOd.ValueChanged, txtDatNalDo.ValueChanged
        chSite1.CheckState = CheckState.Unchecked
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
    ''' Clearing CheckState before hiding the box means a blank field cannot send Da for its kontra
    ''' flag, even if the box was checked while the field had text.
    ''' </summary>
    Private Function Proveri(ByVal txt As System.Windows.Forms.TextBox, ByVal ch As OpstCheckBox) As String
        If txt.Text.Trim <> "" Then
            ch.Visible = True
        Else
            ch.CheckState = CheckState.Unchecked
            ch.Visible = False
        End If
    End Function


    ''' <summary>
    ''' These overrides return fixed per-screen values to PodgOpst: G here, no Crystal output, and
    ''' the left-menu array below.
    ''' </summary>
    Protected Overrides Function PregledKadeFors() As String
        Return "G"
    End Function
    Protected Overrides Function ImaCrystal() As Boolean
        Return False
    End Function
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-kartkup", "a-specifkup", "-", "a-kartkup", "a-specifkup", "-", "a-speckom_zanaplata", "a-nepl_fakt", "-", "a-analfindok"}
    End Function

End Class
