' Builds a report-parameter form that collects filters and passes them to IzvMater.AMDVreme. The
' filters cover organisational units, document and order number ranges, date ranges, partner,
' object and fiscal flags. NacrtajEkran lays out the controls and DrugoLoad fills in captions and
' defaults. IzvrsiPrikaz then reads the controls and converts them into that call's arguments.
' Validated handlers keep the single-unit code, the unit-group code and the checked unit list
' mutually exclusive, and ValueChanged handlers clear the matching "all" checkbox when a date is
' edited.
Option Explicit On 
Public Class PodgAMDVreme

    ''' <summary>
    ''' Trimmed partner code whose objects are currently loaded in lstObj. It is empty after the
    ''' list is cleared; VB treats the initial Nothing as "" when comparing, so validating an empty
    ''' partner first does nothing.
    ''' </summary>
    Dim bBeseKom As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeInterno() As String
        ImeInterno = ImeNaUserot + "AMDVreme"
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-anal_mat_dok", 550, fontTekNum, 9, 880)

        SetirajParamForma(TipoviMaski.Gusta)

        ' Left panel: single unit code, unit-group code and a checked list of units, which
        ' IzvrsiPrikaz ranks in that order of precedence.
        NovContainer(pnlLev)
        NovGroup(grboxOrgEd, pnlLev, "prazen")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPole("p-OE", 15, lblLstOE, lstOrgEd)
        NadoluTekMe(1.6)
        ZavrsiGroup(390)

        NovBezGroup()
        ' From/to dates share one row and the lblOd label; the same row pattern is used for
        ' chSite/chDatVnes and the number ranges.
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        DodPoleMe("prazen", 9, lblch, chSite)
        DodPoleMeDesnoTxt(1, 9, lblch, chDatVnes)

        DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
        DodPoleOpisMe("p-TN", 6, lblTipNal, txtTipNal, lblImeTipNal, 10)

        DodPoleOpisMe("p-VlIz", 2, lblVlIz, txtVlIz, lblOpisVlIz, 15)

        ZavrsiNovBezGroup()

        ' Date or document type grouping; IzvrsiPrikaz maps optPoTipDok to GrupirajPo.PoDokument
        ' and anything else to PoDatum.
        NovGroupRadio(grboxGrpBy, pnlLev, "p-grp_po")
        DodPoleRadio("datum", optPoDatum)
        DodPoleRadio("p-TD", optPoTipDok)
        ZavrsiGroupRadio(190)

        NovContainer(pnlDesen)
        NovGroup(grboxDesnoDrugo, pnlDesen, "prazen")


        DodPole("m-brdok", 6, lblBrDok, txtBrDokOd)
        DodPoleDesnoTxt(1, 6, lblBrDok, txtBrDokDo)

        DodPoleOpis("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
        DodPole("m-obj", 18, lblSifra_Obj, lstObj)
        DodPoleOpisMe("m-nivo", 6, lblNivo, txtNivo, lblImeNivo, 10)
        DodPoleOpis(NajdiOpcImeMaska("m-patnik"), 6, lblPatnik, txtPat, lblImePat, 10)
        DodPoleOpis(NajdiOpcImeMaska("p-prodmst"), 6, lblSifMst, txtSifMest, lblImeMst, 15)
        DodPole("p-operator", 8, lblOperator, txtOperator)
        DodPole("prazen", 18, lblSamoFisc, chSamoFisc)
        DodPole("prazen", 18, lblSamoNeFisc, chSamoNeFisc)
        ZavrsiGroup(400)

        NovGroup(grboxPodr, pnlDesen, "p-nalog")
        DodPole("m-brnal", 8, lblBrNalOd, txtBrNalOd)
        DodPoleDesnoTxt(1, 8, lblBrNalOd, txtBrNalDo)
        DodPole("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        DodPoleDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
        DodPole("prazen", 12, lblch1, chSite1)
        ZavrsiGroup(400)


        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd

        chSite.Text = resTek.GetStrRob("p-check")

        lblOpisVlIz.Text = resTek.GetStrRob("p-lblvliz")
        chSite1.Text = resTek.GetStrRob("p-check")

        ' Setting these values raises the ValueChanged handlers, which uncheck the "all" boxes, so
        ' chSite1 must be checked after txtDatNalOd is set or it would be cleared again; chSite is
        ' left unchecked, so the document date range applies by default.
        txtDatNalOd.Value = PrvDatumGod(Now)
        txtOd.Value = PrvDatumGod(Now)
        chSite1.CheckState = CheckState.Checked
        ' "S" is the value IzvrsiPrikaz maps to VlezIzlez.Site.
        txtVlIz.Text = "S"
        chSamoFisc.Text = resTek.GetStrRob("p-samo_fisc")
        chDatVnes.Text = resTek.GetStrRob("p-po_datvnes")

        lstOrgEd.PopolniLista("OrgEd")
        ' The shorter list and the raised grouping box are adjusted together so the left panel
        ' keeps its spacing.
        lstOrgEd.Height = 60
        grboxGrpBy.Top -= 160 'Bidejki ima pomalku org edinici.

        optPoDatum.Checked = True
        btnEkran.Checked = True

        ' Runs after the layout is built, replacing the controls' names with the fixed short names
        ' below.
        IminjataPostavi()

        chSamoNeFisc.Text = resTek.GetStrRob("p-samo_nefisc")

    End Sub

    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtTipDok.Name = "tTipDok"
        txtVlIz.Name = "tVlIz"
        txtTipNal.Name = "tTipNal"
        txtBrNalOd.Name = "tBrNalOd"
        txtBrNalDo.Name = "tBrNalDo"
        txtBrDokOd.Name = "tBrDokOd"
        txtBrDokDo.Name = "tBrDokDo"
        txtKomint.Name = "tKomint"
        chSamoFisc.Name = "cSamoFisc"
        txtPat.Name = "tPat"
        txtNivo.Name = "tNivo"
        txtSifMest.Name = "tSifMest"
        optPoDatum.Name = "oPodatum"
        optPoTipDok.Name = "oPoTipDok"
        chSamoNeFisc.Name = "cSamoNeFisc"
    End Sub

    Protected Overrides Sub NaknPoPotv()

        Me.ActiveControl = txtOrgEd

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()

        ' Always True and only compared with Checked values, so each "= ZacuvajPodesuvanja" test
        ' simply means "is checked".
        Dim ZacuvajPodesuvanja As Boolean = True
        Dim Nizaod, Nizado As String
        Dim NizaDatNalOd As String
        Dim NizaDatNalDo As String


        Dim OrgEd, GrOrgEd As String
        Dim PoVremeNaDV As String
        Dim GrupirajPo As GrupirajPo
        Dim SamoFiskal As DaNe
        Dim SamoNefiskal As DaNe = DaNe.Ne

        Dim VlezIzlez As VlezIzlez
        Dim SifraObjekt As String


        SifraObjekt = ""
        ' Both "" and "0" mean no object selected, and SifraObjekt is then passed as "".
        If lstObj.SelektiranaSifra <> "" And lstObj.SelektiranaSifra <> "0" Then
            SifraObjekt = lstObj.SelektiranaSifra
        End If

        ' Starts from the checked units; the block below overwrites it when a unit or group code
        ' is typed.
        GrOrgEd = lstOrgEd.DajCekiraniPoNovo()
        PoVremeNaDV = "D"
        GrupirajPo = WTrgP.GrupirajPo.PoDatum
        SamoFiskal = DaNe.Ne

        If chDatVnes.Checked = ZacuvajPodesuvanja Then
            PoVremeNaDV = "V"
        End If

        If optPoTipDok.Checked = ZacuvajPodesuvanja Then
            GrupirajPo = GrupirajPo.PoDokument
        End If

        If chSamoFisc.Checked = ZacuvajPodesuvanja Then
            SamoFiskal = DaNe.Da
        End If

        If txtVlIz.Text = "V" Then
            VlezIzlez = VlezIzlez.Vlez
        ElseIf txtVlIz.Text = "I" Then
            VlezIzlez = VlezIzlez.Izlez
        ElseIf txtVlIz.Text = "S" Then
            VlezIzlez = VlezIzlez.Site
        End If


        ' When the "all" box is checked the strings stay Nothing, so no date limit is passed;
        ' otherwise CStr formats the date with the current culture.
        If chSite.CheckState = CheckState.Unchecked Then 'Kontroliraj za datumot
            Nizaod = CStr(txtOd.Value)
            Nizado = CStr(txtDo.Value)
        End If

        If chSite1.CheckState = CheckState.Unchecked Then
            NizaDatNalOd = CStr(txtDatNalOd.Value)
            NizaDatNalDo = CStr(txtDatNalDo.Value)
        End If

        ' A typed unit wins over a group: e.g. txtOrgEd "5" gives OrgEd "5" and GrOrgEd "". A
        ' group code is loaded through BazaGrOrg and replaced by its unit list only if Podigni
        ' succeeds. With both fields empty, OrgEd stays Nothing and the checked-list value is
        ' used.
        If txtOrgEd.Text.Trim <> "" Then
            OrgEd = txtOrgEd.Text.Trim
            GrOrgEd = ""
        ElseIf txtGOrgEd.Text.Trim <> "" Then
            Dim GOrg As New BazaGrOrg
            If GOrg.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Nothing) = ZacuvajPodesuvanja Then
                GrOrgEd = GOrg.DajNizaOrgEd
            End If
            OrgEd = ""
        End If

        If chSamoNeFisc.Checked = ZacuvajPodesuvanja Then
            SamoNefiskal = DaNe.Da
        End If

        ' Arguments are positional and must stay in the order of AMDVreme's parameter list.
        IzvMater.AMDVreme(KadeIzv, txtTipNal.Text, txtTipDok.Text, OrgEd, _
        GrOrgEd, txtBrNalOd.Text, txtBrNalDo.Text, txtBrDokOd.Text, txtBrDokDo.Text, _
        Nizaod, Nizado, NizaDatNalOd, NizaDatNalDo, txtKomint.Text, SifraObjekt, VlezIzlez, _
        txtSifMest.Text, SamoFiskal, txtNivo.Text, txtPat.Text, txtOperator.Text, PoVremeNaDV, GrupirajPo, SamoNefiskal)

    End Sub

    ''' <summary>
    ''' Editing any date implies a specific range is wanted, so the matching "all" box is unchecked.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub
    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalOd.ValueChanged
        chSite1.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDatNalDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalDo.ValueChanged
        chSite1.CheckState = CheckState.Unchecked
    End Sub
    ''' <summary>
    ''' Entering a group code discards the single unit and the checked list; the two handlers below
    ''' apply the same exclusivity from the other fields.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub
    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        If lstOrgEd.DaliECekirano = True Then
            txtGOrgEd.Text = ""
            txtOrgEd.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Reloads objects only when the trimmed code differs from the last one loaded. For example,
    ''' "12 " after "12" keeps the list, while clearing the field empties lstObj and resets bBeseKom
    ''' to "".
    ''' </summary>
    Private Sub txtKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKomint.Validated
        Dim BrKom As String
        BrKom = txtKomint.Text.Trim

        If bBeseKom <> BrKom Then

            lstObj.BrisiCelaLista()
            bBeseKom = ""

            If BrKom <> "" Then
                UnvKomObj.KomObjZemi(BrKom, lstObj)
                bBeseKom = txtKomint.Text.Trim
            End If
        End If
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-pregorg", "a-pregart", "a-kartart", "a-pregtipdok", "a-analmatdok", "a-ispfakt", "a-kalk", "h-F8p", "h-F11", "h-F12"}
    End Function
End Class
