' Collects filter choices for a report on material documents and starts it, showing results on
' screen only. The constructor creates every control before InitializeComponent runs. NacrtajEkran
' lays out a subset of them in a left and a right container, and DrugoLoad fills in defaults.
' IzvrsiPrikaz then reads the controls and passes them to one of two IzvMater calls, chosen by
' chArtikli. Validated handlers keep the single org unit code, the org group code and the checked
' org unit list mutually exclusive. bBeseKom remembers which partner's objects are loaded in
' lstObj, so that list is refilled only when the partner changes.
Partial Public Class Podg_SM_AMD

    ''' <summary>
    ''' Partner code whose objects are currently in lstObj, or empty after the list was cleared;
    ''' only txtKomint_Validated reads and writes it.
    ''' </summary>
    Dim bBeseKom As String

#Region " Windows Form Designer generated code "

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        ' Created first because txtVlIz, built further down, receives GreskaProv in its
        ' constructor and would otherwise get Nothing.
        GreskaProv = New System.Windows.Forms.ErrorProvider()
        lblOrgEd = New System.Windows.Forms.Label()
        lblImeOrgEd = New System.Windows.Forms.Label
        txtOrgEd = New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
        lblGOrgEd = New System.Windows.Forms.Label
        lblGImeOrgEd = New System.Windows.Forms.Label
        txtGOrgEd = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

        lblLstOE = New System.Windows.Forms.Label
        lstOrgEd = New OpstChkListBox
        lblOd = New System.Windows.Forms.Label
        lblDo = New System.Windows.Forms.Label
        txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        chSite = New OpstCheckBox
        chDatVnes = New OpstCheckBox
        lblTipDok = New System.Windows.Forms.Label
        lblImeTipDok = New System.Windows.Forms.Label
        txtTipDok = New TugaSifra("TipDok", 6, lblImeTipDok, Nothing)

        lblVlIz = New System.Windows.Forms.Label
        lblOpisVlIz = New System.Windows.Forms.Label
        txtVlIz = New StrTextBox(1, "IVS", False, Me.GreskaProv)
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
        lstObj = New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
        lblSifra_Obj = New System.Windows.Forms.Label()
        lblch = New System.Windows.Forms.Label
        lblch1 = New System.Windows.Forms.Label
        lblSamoFisc = New System.Windows.Forms.Label
        chSamoFisc = New OpstCheckBox
        lblPatnik = New System.Windows.Forms.Label
        lblImePat = New System.Windows.Forms.Label
        txtPat = New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
        lblNivo = New System.Windows.Forms.Label
        lblImeNivo = New System.Windows.Forms.Label
        txtNivo = New TugaSifra("Nivo", 6, lblImeNivo, True, Nothing)
        lblSifMst = New System.Windows.Forms.Label
        lblImeMst = New System.Windows.Forms.Label
        txtSifMest = New TugaSifra("ProdMest", 6, lblImeMst, Nothing, True)

        lblOperator = New System.Windows.Forms.Label
        txtOperator = New OpstTextBox
        optPoTipDok = New OpstRadioButton
        optPoDatum = New OpstRadioButton
        grboxPodr = New System.Windows.Forms.GroupBox
        grboxOrgEd = New System.Windows.Forms.GroupBox
        grboxDesnoDrugo = New System.Windows.Forms.GroupBox
        grboxGrpBy = New System.Windows.Forms.GroupBox
        grboxCh = New System.Windows.Forms.GroupBox
        lblSamoNeFisc = New System.Windows.Forms.Label
        chSamoNeFisc = New WTrgP.OpstCheckBox
        lblArtikli = New System.Windows.Forms.Label
        chArtikli = New WTrgP.OpstCheckBox

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Prefixes the fixed suffix with modPrv.ImeNaUserot, so the internal name varies with that
    ''' value.
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        Return modPrv.ImeNaUserot + "SM_AMD"

    End Function

    Protected Overrides Sub NacrtajEkran()
        Me.GreskaProv.ContainerControl = Me

        ' GreskaProv is attached to the form just above so that errors from txtVlIz can be shown
        ' before any layout call runs.
        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        ' Each NovContainer, NovGroup or NovBezGroup is closed by its matching Zavrsi call before
        ' the next one opens; DefContainer finishes the layout after both panels are built.
        NovContainer(pnlLev)

        NovGroup(Me.grboxOrgEd, Me.pnlLev, "prazen")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        ZavrsiGroup(390)

        NovBezGroup()
        DodPoleMe("m-datdok", 8, lblOd, txtOd)

        ' Passes lblOd again together with txtDo, so the end date is placed against the start
        ' date's label rather than one of its own.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 9, lblch, chSite)
        DodPoleMeDesnoTxt(1, 9, lblch, chDatVnes)
        ZavrsiNovBezGroup()

        Me.NovGroupRadio(Me.grboxCh, Me.pnlLev, "prazen")
        DodPoleCheckBox("p-po_art", chArtikli)
        Me.ZavrsiGroupRadio(190)


        NovContainer(pnlDesen)


        NovBezGroup()
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        NadoluTekMe(1)
        DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
        DodPoleOpisMe("p-TN", 6, lblTipNal, txtTipNal, lblImeTipNal, 10)
        NadoluTekMe(1)
        DodPoleOpisMe("p-VlIz", 2, lblVlIz, txtVlIz, lblOpisVlIz, 15)
        NadoluTekMe(1)
        DodPoleOpisMe("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
        ZavrsiNovBezGroup()

        DefContainer()

    End Sub

    ''' <summary>
    ''' When Zemi.OgraniciSamoNaOrgedIzv is non-empty, the org unit is fixed to that value and
    ''' locked, the group field is hidden, and the start date becomes today instead of seven days
    ''' back (today the 10th gives the 3rd).
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        IF Zemi.OgraniciSamoNaOrgedIzv <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = true
            txtGOrgEd.ReadOnly = True
            txtGOrgEd.Visible = False
            lblGOrgEd.Visible = False
        End If

        Me.ActiveControl = txtOrgEd
        chSite.Text = resTek.GetStrRob("p-check")
        lblOpisVlIz.Text = resTek.GetStrRob("p-lblvliz")
        chSite1.Text = resTek.GetStrRob("p-check")
        txtDatNalOd.Value = DatVre.PrvDatumGod(Now)
        IF Zemi.OgraniciSamoNaOrgedIzv <> "" Then
            txtOd.Value = Date.Today
        Else
            txtOd.Value = Date.Today.AddDays(-7)
        End If
        ' Comes after txtDatNalOd.Value is set, so that if that assignment raises ValueChanged and
        ' unchecks chSite1, the box still ends up checked.
        chSite1.CheckState = CheckState.Checked
        ' "S" is the value IzvrsiPrikaz maps to VlezIzlez.Site.
        txtVlIz.Text = "S"
        chSamoFisc.Text = resTek.GetStrRob("p-samo_fisc")
        Me.chDatVnes.Text = resTek.GetStrRob("p-po_datvnes")
        lstOrgEd.PopolniLista("OrgEd")
        Me.lstOrgEd.Height = 60
        ' Moves the grouping box 160 pixels up from its designed position.
        grboxGrpBy.Top = grboxGrpBy.Top - 160
        Me.optPoDatum.Checked = True
        ' Screen output is the only destination left available; print, preview and XLS are hidden.
        Me.btnEkran.Checked = True
        Me.btnPrint.Visible = False
        btnPreview.Visible = False
        btnXLS.Visible = False
        IminjataPostavi()
        chSamoNeFisc.Text = resTek.GetStrRob("p-samo_nefisc")

    End Sub
    Private Sub IminjataPostavi()
        Me.txtOrgEd.Name = "tOrgEd"
        Me.txtGOrgEd.Name = "tGOrgEd"
        Me.txtTipDok.Name = "tTipDok"
        Me.txtVlIz.Name = "tVlIz"
        Me.txtTipNal.Name = "tTipNal"
        Me.txtBrNalOd.Name = "tBrNalOd"
        Me.txtBrNalDo.Name = "tBrNalDo"
        Me.txtBrDokOd.Name = "tBrDokOd"
        Me.txtBrDokDo.Name = "tBrDokDo"
        Me.txtKomint.Name = "tKomint"
        Me.chSamoFisc.Name = "cSamoFisc"
        Me.txtPat.Name = "tPat"
        Me.txtNivo.Name = "tNivo"
        Me.txtSifMest.Name = "tSifMest"
        Me.optPoDatum.Name = "oPodatum"
        Me.optPoTipDok.Name = "oPoTipDok"
        Me.chSamoNeFisc.Name = "cSamoNeFisc"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = Me.txtOrgEd
    End Sub

    ''' <summary>
    ''' Fixed form height, independent of how many fields the layout placed.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 500
    End Function
    ''' <summary>
    ''' Starts OrgED from the checked list entries; the org unit fields below may replace it.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()

        Dim da As Boolean = True
        Dim od, ddo, ndo, ndod As String
        Dim SamoFisc As DaNe = DaNe.Ne
        Dim Strana As GrupirajPo
        Dim OrgED, GrOE As String
        OrgED = lstOrgEd.DajCekiraniPoNovo
        Dim DatVnes As String = "D"
        Strana = GrupirajPo.PoDatum
        Dim SamoNeFisc As DaNe = DaNe.Ne
        Dim VliIzs As VlezIzlez
        Dim Objekt As String = ""
        ' A selected code of "0" counts as no object, the same as an empty selection.
        If Me.lstObj.SelektiranaSifra <> "" AndAlso Me.lstObj.SelektiranaSifra <> "0" Then
            Objekt = lstObj.SelektiranaSifra
        End If


        If Me.chDatVnes.Checked = da Then DatVnes = "V"
        If Me.optPoTipDok.Checked = da Then Strana = GrupirajPo.PoDokument
        If chSamoFisc.Checked = da Then SamoFisc = DaNe.Da
        If txtVlIz.Text = "V" Then
            VliIzs = VlezIzlez.Vlez
        ElseIf txtVlIz.Text = "I" Then
            VliIzs = VlezIzlez.Izlez
        ElseIf txtVlIz.Text = "S" Then
            VliIzs = VlezIzlez.Site
        End If


        ' With chSite checked, od and ddo stay Nothing, and both report calls receive them that
        ' way.
        If chSite.CheckState = CheckState.Unchecked Then
            ddo = Convert.ToString(txtDo.Value)
            od = Convert.ToString(txtOd.Value)
        End If

        If chSite1.CheckState = CheckState.Unchecked Then
            ndod = Convert.ToString(Me.txtDatNalOd.Value)
            ndo = Convert.ToString(Me.txtDatNalDo.Value)
        End If

        ' A single org unit wins over a group. Its code travels in the GrOE argument and OrgED is
        ' emptied. With only a group, OrgED becomes the group's list of org units, or keeps the
        ' checked list if Podigni fails, and GrOE is "". With neither filled, GrOE stays Nothing.
        If Me.txtOrgEd.Text.Trim <> "" Then
            GrOE = txtOrgEd.Text.Trim
            OrgED = ""
        ElseIf Me.txtGOrgEd.Text.Trim <> "" Then
            Dim goe As New BazaGrOrg
            Dim ggreska As Greski
            If goe.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, ggreska) = da Then
                OrgED = goe.DajNizaOrgEd
            End If
            GrOE = ""
        End If

        If chSamoNeFisc.Checked = da Then
            SamoNeFisc = DaNe.Da
        End If

        ' The per-article branch passes trimmed texts and forces GrupirajPo.PoDokument, ignoring
        ' Strana, chSamoFisc, chSamoNeFisc and the outlet, level, passenger and operator fields.
        ' The other branch passes untrimmed texts, including those fields.
        If chArtikli.Checked Then
            IzvMater.AAnalMatDok(KadeIzv, Me.txtTipNal.Text.Trim, Me.txtTipDok.Text.Trim, GrOE, "", Me.txtBrNalOd.Text.Trim, _
                    Me.txtBrNalDo.Text.Trim, Me.txtBrDokOd.Text.Trim, Me.txtBrDokDo.Text.Trim, od, ddo, ndod, ndo, _
                    Me.txtKomint.Text.Trim, VliIzs, DaNe.Da, DaNe.Da, "", "", "", Me.txtKomint.Text.Trim, _
                    "", "", "", MaterUsl.Site, OrgED, "", DaNe.Nisto, "", DaNe.Ne, _
                    "", DaNe.Nisto, KakovReport.PoDokument, _
                    "", DaNe.Ne, "", "", "", "", _
                    "", "", "", DaNe.Ne, DaNe.Ne, _
                    "", Objekt, DatVnes, "", DaNe.Da, "", _
                    "", GrupirajPo.PoDokument, DaNe.Ne, DaNe.Ne, DaNe.Ne, _
                    0D, 0D, 0D, 0D, 0D, 0D, _
                    0D, DaNe.Ne, "", "", "", "", _
                    "", "", "", "", "", DaNe.Nisto, _
                    "", "", "", "", DaNe.Ne, "", _
                    Sostojba.Site, DaNe.Ne, DaNe.Ne, _
                    "", "", "", "", DaNe.Ne)
        Else
            IzvMater.AMDVreme(KadeIzv, Me.txtTipNal.Text, Me.txtTipDok.Text, GrOE, OrgED, _
                      Me.txtBrNalOd.Text, Me.txtBrNalDo.Text, Me.txtBrDokOd.Text, Me.txtBrDokDo.Text, od, ddo, _
                      ndod, ndo, Me.txtKomint.Text, Objekt, VliIzs, _
                      Me.txtSifMest.Text, SamoFisc, Me.txtNivo.Text, Me.txtPat.Text, Me.txtOperator.Text, _
                      DatVnes, Strana, SamoNeFisc)
        End If


    End Sub

    ''' <summary>
    ''' Editing either document date unchecks chSite, so IzvrsiPrikaz applies the range instead of
    ''' ignoring it.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' Same rule for the second date pair and chSite1.
    ''' </summary>
    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalOd.ValueChanged
        chSite1.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDatNalDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalDo.ValueChanged
        chSite1.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' Choosing a group clears the single org unit and the checked list, so IzvrsiPrikaz sees one
    ''' source only.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub

    ''' <summary>
    ''' The mirror of the group rule: a single org unit clears the group and the list.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub

    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        Dim da As Boolean = True
        ' When the org unit is locked by Zemi.OgraniciSamoNaOrgedIzv, checking the list must not
        ' wipe the locked code, so the clearing is skipped.
        If lstOrgEd.DaliECekirano = da AndAlso Zemi.OgraniciSamoNaOrgedIzv = "" Then
            txtGOrgEd.Text = ""
            txtOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Refills lstObj only when the trimmed partner code differs from bBeseKom. For example, going
    ''' from "100" to "200" clears the list, loads the objects for 200 and stores "200". Clearing
    ''' the field empties the list and sets bBeseKom to "". Re-validating the same code does
    ''' nothing.
    ''' </summary>
    Private Sub txtKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKomint.Validated
        Dim noobeKom As String = txtKomint.Text.Trim
        If bBeseKom <> noobeKom Then
            lstObj.BrisiCelaLista()
            bBeseKom = ""
            If noobeKom <> "" Then
                UnvKomObj.KomObjZemi(noobeKom, Me.lstObj)
                bBeseKom = txtKomint.Text.Trim
            End If
        End If
    End Sub
    
    ''' <summary>
    ''' Returns a fixed array of eleven menu entries, the first of them empty.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim MeniNiza() As String
        MeniNiza = New String() {"", "a-pregorg", "a-pregart", "a-kartart", "a-pregtipdok", "a-analmatdok", "a-ispfakt", "a-kalk", "h-F8p", "h-F11", "h-F12"}
        Return MeniNiza
    End Function

End Class
