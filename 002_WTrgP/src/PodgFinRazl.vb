''' <summary>
''' Collects the parameters for one of two financial-differences analytic reports and runs the
''' chosen one: an organisational unit code, a date range with a checkbox that drops the date
''' limits, and a numeric range. The KojPregled property picks the variant; "PCENI" switches the
''' report title, the left-menu entries and the IzvFin routine that IzvrsiPrikaz calls, together and
''' consistently. The checkbox and the date fields are linked: it starts checked, and editing either
''' date unchecks it. Nothing in the form itself validates the ranges before they go to the report
''' routine.
''' </summary>
Public Class PodgFinRazl

    Private GreskaProv As New ErrorProvider

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblOd As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblDo As New Label
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblch As New Label
    Private chSite As New OpstCheckBox
    Private lblBrOd As New Label
    Private WithEvents txtBrOd As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtBrDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    ''' <summary>
    ''' Empty by default, so until KojPregled is set to "PCENI" the form behaves as the
    ''' financial-differences variant (AnalFinRazl, its title and its menu).
    ''' </summary>
    Dim sKojPregl As String = ""

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub


    Protected Overrides Function DaliMozePrekin() As Boolean
        Return True
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        If sKojPregl = "PCENI" Then
            ImeIzvestaj = "ANALITIKA NA ZAPISNICI PO PLANSKI CENI"
        Else
            ImeIzvestaj = "ANALITIKA NA FINANSISKI RAZLIKI"
        End If
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovContainer(pnlLev)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe("datum", 8, lblOd, txtOd)
        ' The end date goes on the same row as lblOd, so one label serves both ends of the range;
        ' the number range below is built the same way.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)

        DodPoleMe("broj", 8, lblBrOd, txtBrOd)
        DodPoleMeDesnoTxt(1, 8, lblBrOd, txtBrDo)

        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        ' If assigning Value raises ValueChanged, the handler unchecks chSite, so the checkbox
        ' must be set after this line for the form to open with the "all dates" option on.
        txtOd.Value = DatVre.PrvDatumGod(Now)
        chSite.CheckState = CheckState.Checked
        chSite.Text = resTek.GetStrRob("p-check")

        ' Appends rather than replaces, so each run of DrugoLoad adds the suffix to the label
        ' again.
        lblOd.Text += "  " + resTek.GetStrRob("p-od_do")
        lblBrOd.Text += "  " + resTek.GetStrRob("p-od_do")

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Dim stDatOd As String
        Dim stDatDo As String
        ' When chSite is checked, both dates go out as empty strings, whatever the date fields
        ' show, so the report gets no date limit.
        If chSite.Checked = False Then
            stDatOd = Convert.ToString(txtOd.Value)
            stDatDo = Convert.ToString(txtDo.Value)
        Else
            stDatOd = ""
            stDatDo = ""
        End If
        If sKojPregl = "PCENI" Then
            ' The org unit code and both numbers are trimmed; a blank number field yields an empty
            ' string, not zero.
            IzvFin.AnalRazlProd(KadeIzv, txtOrgEd.Text.Trim, stDatOd, stDatDo, txtBrOd.Text.Trim, txtBrDo.Text.Trim)
        Else
            IzvFin.AnalFinRazl(KadeIzv, txtOrgEd.Text.Trim, stDatOd, stDatDo, txtBrOd.Text.Trim, txtBrDo.Text.Trim)
        End If
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        txtOrgEd.Text = Trim(txtOrgEd.Text)
    End Sub

    ''' <summary>
    ''' Entering a specific date means the user wants a bounded range, so the "all dates" option is
    ''' cleared; txtDo_ValueChanged does the same.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' Each array starts with an empty string; the other three entries differ by variant, just
        ' as the title and the report call do.
        If sKojPregl = "PCENI" Then
            Dim strPC() As String = {"", "a-vnes_razlprod", "a-vnes_razlprod_fin", "a-pregl_razlprod"}
            Return strPC
        Else
            Dim strFR() As String = {"", "a-pregl_finrazl", "a-upr_kart", "a-vnes_finrazl"}
            Return strFR
        End If
    End Function
    Public Property KojPregled() As String
        Get
            Return sKojPregl
        End Get
        Set(ByVal value As String)
            sKojPregl = value
        End Set
    End Property
End Class
