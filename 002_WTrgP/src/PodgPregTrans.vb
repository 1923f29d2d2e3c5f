' A report-parameter form that collects a patient or patient group, a business partner, optional
' dates and an optional position, then starts one of two reports. The constructor creates the
' input controls, and NacrtajEkran places them on the left panel. Both NacrtajEkran and
' IzvrsiPrikaz read KojIzv, so it should be set before the screen is laid out. With "MCANAL" the
' form shows a date range, an all-dates checkbox and a position field, and it runs
' IzvMater.IzvAnalMCStavki. With "MCSOSTDAT" it shows only the From date and runs
' IzvMater.IzvMCSostojbaNaDatum.
Partial Public Class PodgPregTrans
    Inherits WTrgP.PodgOpst

    ''' <summary>
    ''' This is attached to the form in NacrtajEkran, by setting its ContainerControl.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    Private chSite As OpstCheckBox
    ''' <summary>
    ''' This selects the report. Any value other than "MCANAL" or "MCSOSTDAT" still lays out the
    ''' common fields, but IzvrsiPrikaz then runs nothing.
    ''' </summary>
    Private sKojIzv As String

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        optPregAnal = New OpstRadioButton
        optSostDat = New OpstRadioButton
        lblOd = New System.Windows.Forms.Label
        txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        lblDo = New System.Windows.Forms.Label
        txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        lblDatum = New System.Windows.Forms.Label
        txtDatum = New DatumTextBox
        lblCh = New System.Windows.Forms.Label
        chSite = New OpstCheckBox
        lblPatnik = New System.Windows.Forms.Label
        lblImePatnik = New System.Windows.Forms.Label
        txtPatnik = New TugaSifra("Patnici", 6, lblImePatnik, , True)
        lblGrPat = New System.Windows.Forms.Label
        lblImeGrPat = New System.Windows.Forms.Label
        txtGrPat = New TugaSifra("GrPat", 6, lblImeGrPat, True)
        lblPozicija = New System.Windows.Forms.Label
        lblImePozicija = New System.Windows.Forms.Label
        txtPozicija = New TugaSifra("MCKatPozicija", 6, lblImePozicija, , True)
        lblKomint = New System.Windows.Forms.Label
        lblImeKomint = New System.Windows.Forms.Label
        txtKomint = New TugaSifra("Komint", 6, lblImeKomint, , True)

        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(Me.pnlLev)
        NovBezGroup()

        NadoluTekMe(1)
        DodPoleOpisMe("m-patnik", 4, Me.lblPatnik, Me.txtPatnik, Me.lblImePatnik)
        DodPoleOpisMe("g-patnici", 4, Me.lblGrPat, Me.txtGrPat, Me.lblImeGrPat)

        DodPoleMe("m-datumod", 8, lblOd, txtOd)
        ' Only the analysis report gets a To date and the all-dates checkbox. For "MCSOSTDAT", the
        ' From date alone serves as the single date sent to the report.
        If sKojIzv = "MCANAL" Then
            DodPoleMeDesnoTxt(1, 8, lblDo, txtDo)
            DodPoleMe("prazen", 9, lblCh, chSite)

        End If

        DodPoleOpisMe("komint", 5, lblKomint, txtKomint, Me.lblImeKomint)
        ' The position field appears only for "MCANAL", the only branch in IzvrsiPrikaz that
        ' passes txtPozicija.
        If sKojIzv = "MCANAL" Then
            DodPoleOpisMe("m-mcpozicija", 5, lblPozicija, txtPozicija, Me.lblImePozicija)
        End If


        ZavrsiNovBezGroup()

        ' The right panel receives no fields before DefContainer runs.
        NovContainer(Me.pnlDesen)

        DefContainer()

    End Sub


    Protected Overrides Sub DrugoLoad()
        chSite.Text = resTek.GetStrRob("p-check")
        txtOd.Value = DatVre.PrvDatumMesec(Now)
        Me.ActiveControl = Me.txtPatnik
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.8)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim OdVo, DoVo As String
        ' A CheckState of 0 means unchecked. When the box is checked, both bounds go to the report
        ' as empty strings in place of the dates.
        If chSite.CheckState = 0 Then
            OdVo = Convert.ToString(Me.txtOd.Value)
            DoVo = Convert.ToString(Me.txtDo.Value)
        Else
            OdVo = ""
            DoVo = ""
        End If

        If sKojIzv = "MCANAL" Then
            IzvMater.IzvAnalMCStavki(KadeIzv, OdVo, DoVo, Me.txtPatnik.Text.Trim, Me.txtGrPat.Text, Me.txtPozicija.Text.Trim, Me.txtKomint.Text.Trim)

        ElseIf sKojIzv = "MCSOSTDAT" Then
            ' This report receives only OdVo, so the To date and the position field are ignored
            ' for it.
            IzvMater.IzvMCSostojbaNaDatum(KadeIzv, OdVo, Me.txtPatnik.Text.Trim, Me.txtGrPat.Text, Me.txtKomint.Text.Trim)
        End If
    End Sub

    ''' <summary>
    ''' The patient and group filters exclude each other: a non-blank value here clears the group
    ''' field once validation completes.
    ''' </summary>
    Private Sub txtPatnik_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPatnik.Validated
        If Me.txtPatnik.Text.Trim <> "" Then
            Me.txtGrPat.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' This mirrors the patient handler, so a non-blank group clears the patient code.
    ''' </summary>
    Private Sub txtGrPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrPat.Validated
        If Me.txtGrPat.Text.Trim <> "" Then
            Me.txtPatnik.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Editing either date unchecks the all-dates box, which makes IzvrsiPrikaz send the typed
    ''' range again.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.CheckState = 0
    End Sub

    Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    Protected Overrides Function DefMeniLevo() As String()
        Dim IzbMeni() As String

        ' The menu has eight keys, indices 0 to 7, and the first one is empty.
        Dim MeniLevo(7) As String

        MeniLevo(0) = ""
        MeniLevo(1) = "a-pregorg"
        MeniLevo(2) = "a-pregart"
        MeniLevo(3) = "a-kartart"
        MeniLevo(4) = "a-pregtipdok"
        MeniLevo(5) = "a-analmatdok"
        MeniLevo(6) = "a-ispfakt"
        MeniLevo(7) = "a-kalk"

        IzbMeni = MeniLevo
        Return IzbMeni
    End Function
End Class
