' A parameter form for a warehouse document analysis. The constructor creates the filter controls,
' NacrtajEkran lays them out in a left and a right panel, DrugoLoad fills in defaults, and
' IzvrsiPrikaz passes the collected filters to IzvWHM.AnalWMSDok. The document-type list is first
' checked from a comma-separated setting and then re-checked from remembered state on every paint.
' The value set through KojIzv feeds the internal name and decides which AnalWMSDok variant runs.
' The org-unit and org-group fields clear each other, and editing either date unchecks chSite.
Partial Public Class PodgAnalWHM
    Inherits PodgOpst


    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        GreskaProv = New ErrorProvider
        ' Split on commas, so a setting of "A,B" gives {"A","B"}; these codes are checked in
        ' lstTipDok on load.
        sTipDok = Split(TekParam.ZemiStr("AnalWHM_TipDok"), ",")

        lblOrgEdWHM = New Label
        lblImeOrgEdWHM = New Label
        txtOrgEdWHM = New TugaSifra("OrgEd", 3, lblImeOrgEdWHM, Nothing)
        lblOrgEd = New Label
        lblImeOrgEd = New Label
        txtOrgEd = New TugaSifra("OrgEd", 3, lblImeOrgEd, Nothing)
        lblGOrgEd = New Label
        lblGImeOrgEd = New Label
        txtGOrgEd = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
        lblSifArt = New Label
        lblImeArt = New Label
        ' Only the article and status fields get GreskaProv; the org, partner, operator and SSCC
        ' fields are built with Nothing instead.
        txtSifArt = New TugaSifra("KatArt", 6, lblImeArt, GreskaProv)
        lblSifArtDo = New Label
        lblImeArtDo = New Label
        txtSifArtDo = New TugaSifra("KatArt", 6, lblImeArtDo, GreskaProv)
        lblLot = New Label
        txtLot = New OpstTextBox
        lblLok = New Label
        txtLok = New OpstTextBox
        lblRok = New Label
        txtRokOd = New OpstTextBox
        txtRokDo = New OpstTextBox
        lblStatus = New Label
        lblImeStatus = New Label
        txtStatus = New TugaSifra("KatStatus", 3, lblImeStatus, GreskaProv)
        lblOd = New Label
        lblDo = New Label
        txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        chSite = New OpstCheckBox
        lblch = New Label
        lblTipDok = New Label
        lstTipDok = New OpstChkListBox
        lblKomint = New Label
        lblImeKomint = New Label
        txtKomint = New TugaSifra("Komint", 6, lblImeKomint, Nothing)
        lblOperator = New Label
        lblImeOperator = New Label
        txtOperator = New TugaSifra("Operatori", 6, lblImeOperator, Nothing)
        lblSSCC = New Label
        lblImeSSCC = New Label
        txtSSCC = New TugaSifra("SSCC", 18, lblImeSSCC, Nothing, True)

        Me.InitializeComponent()
    End Sub

    Protected Overrides Function ImeInterno() As String
        ' Joining the user name and sKojIzv gives each user and each report variant a distinct
        ' internal name.
        Return ImeNaUserot & sKojIzv & "PodgAnalWHM"
    End Function

    Protected Overrides Sub NacrtajEkran()

        ' Binds the error provider to this form so that its error icons appear on these controls.
        GreskaProv.ContainerControl = Me


        OpstiPodatociForma("prazen", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(Me.pnlLev)
        NovBezGroup()
        NadoluTekMe(0.1)
        DodPoleOpisMe("orged-wms", 3, lblOrgEdWHM, txtOrgEdWHM, lblImeOrgEdWHM, 10)
        NadoluTekMe(0.5)
        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        DodPoleMe("prazen", 10, lblch, chSite)

        DodPoleOpisMe("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
        DodPoleOpisMe("p-art", 6, lblSifArt, txtSifArt, lblImeArt, 20)
        DodPoleOpisMe("p-art_do", 6, lblSifArtDo, txtSifArtDo, lblImeArtDo, 20)
        DodPoleMe("p-lot", 10, lblLot, txtLot)
        DodPoleMe("m-rok", 5, lblRok, txtRokOd)
        DodPoleMeDesnoTxt(1, 5, lblRok, txtRokDo)

        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleOpisMe("status", 4, lblStatus, txtStatus, lblImeStatus, 20)
        DodPoleOpisMe("sscc_oznaka", 14, lblSSCC, txtSSCC, lblImeSSCC, 14)

        ZavrsiNovBezGroup()

        NovContainer(Me.pnlDesen)
        NovBezGroup()

        NadoluTekMe(0.1)
        DodPoleOpisMe("p-operator", 6, lblOperator, txtOperator, lblImeOperator, 20)
        NadoluTekMe(1.0)
        DodPoleMe("m-TipDok", 16, lblTipDok, lstTipDok)
        NadoluTekMe(4.0)

        ZavrsiNovBezGroup()

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEdWHM

        ' The default WHM org unit is filled in unless the setting equals "S".
        If TekParam.WHM_Def_Org <> "S" Then
            txtOrgEdWHM.Text = TekParam.WHM_Def_Org
        End If

        lstTipDok.Height = 200
        lstTipDok.Width = 200
        lstTipDok.PopolniLista("TipDok")
        ' This must run after PopolniLista, because checking works on items that are already in
        ' the list.
        lstTipDok.CekirajOdLista(sTipDok)
        ' The start date defaults to DatVre.PrvDatumGod of the current moment, and the end date
        ' stays empty.
        txtOd.Value = DatVre.PrvDatumGod(Now)
        chSite.Text = resTek.GetStrRob("p-check")

        grpKadePrikazi.Visible = False

        IminjataPostavi()

    End Sub


    Private Sub IminjataPostavi()
        txtOrgEdWHM.Name = "tOrgEdWHM"
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtSifArt.Name = "tSifArt"
        txtSifArtDo.Name = "tSifArtDo"
        txtOd.Name = "tOd"
        txtDo.Name = "tDo"
        txtLot.Name = "tLot"
        txtStatus.Name = "tStatus"
        lstTipDok.Name = "chlTipDok"
        txtOperator.Name = "tOperator"
    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEdWHM
    End Sub

    ''' <summary>
    ''' ZgolemenaVisina(2.8) raises the base form height to fit the extra field rows.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.8)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim sItTipDok, sDatOd, sDatDo As String
        sItTipDok = lstTipDok.DajCekiraniPoNovo()
        ' When chSite is checked, sDatOd and sDatDo stay Nothing, so the report gets no date
        ' bounds at all.
        If Not chSite.Checked Then
            sDatOd = Convert.ToString(txtOd.Value)
            sDatDo = Convert.ToString(txtDo.Value)
        End If


        Dim sImeOperator As String

        sImeOperator = ""
        ' The operator's name is sent, not the code. The label text is used if a lookup has
        ' already filled it, otherwise the name is fetched by code, and an empty code gives an
        ' empty name.
        If (txtOperator.Text <> "") Then
            If (lblImeOperator.Text = "") Then
                sImeOperator = BazaOperatori.ImeDaj(txtOperator.Text)
            Else
                sImeOperator = lblImeOperator.Text.Trim

            End If
        Else
            sImeOperator = ""
        End If


        ' The "SPEC" variant passes DaNe.Da and an empty SSCC, so txtSSCC is ignored. Every other
        ' value, including Nothing, passes DaNe.Ne and the trimmed SSCC.
        If sKojIzv = "SPEC" Then
            IzvWHM.AnalWMSDok("G", txtSifArt.Text, txtSifArtDo.Text, txtOrgEd.Text, txtGOrgEd.Text, txtOrgEdWHM.Text, sDatOd, sDatDo, txtLot.Text.Trim, txtLok.Text.Trim, txtRokOd.Text.Trim, txtRokDo.Text.Trim, txtStatus.Text, txtKomint.Text, sItTipDok, sImeOperator, DaNe.Da, "")
        Else
            IzvWHM.AnalWMSDok("G", txtSifArt.Text, txtSifArtDo.Text, txtOrgEd.Text, txtGOrgEd.Text, txtOrgEdWHM.Text, sDatOd, sDatDo, txtLot.Text.Trim, txtLok.Text.Trim, txtRokOd.Text.Trim, txtRokDo.Text.Trim, txtStatus.Text, txtKomint.Text, sItTipDok, sImeOperator, DaNe.Ne, txtSSCC.Text.Trim)
        End If

    End Sub

    ''' <summary>
    ''' Changing either date unchecks chSite, so that the entered range is actually applied in
    ''' IzvrsiPrikaz.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    ''' <summary>
    ''' Org unit and org group are exclusive: a non-blank unit clears the group, and the handler
    ''' below does the reverse.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub


    ''' <summary>
    ''' Resource keys for the left-hand menu entries shown beside this form.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-magstavr", "a-magstatus", "a-mag_priemizlez", "a-mag_promlokstatus", "a-mag_sost", "a-mag_kartart", "a-mag_sporedba", "a-anal_scan_lista", "a-mag_etiketi", "a-pecetik_slob", "a-katstatus", "a-tippakuv", "a-katpakuv"}
    End Function

    ''' <summary>
    ''' Stays Nothing until KojIzv is set. Concatenation then treats it as empty, and IzvrsiPrikaz
    ''' takes the non-SPEC branch.
    ''' </summary>
    Private sKojIzv As String


    Private sTipDok() As String

    Private GreskaProv As ErrorProvider

    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    ''' <summary>
    ''' After the base painting, the remembered document-type checks are applied again, so the list
    ''' reflects saved state on every repaint.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        lstTipDok.CekirajPoZapameteno()
    End Sub
End Class
