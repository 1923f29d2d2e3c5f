''' <summary>
''' Parameter form that collects a year, a month and a subgroup code, building on the layout and
''' load hooks of NorrelorOpst. The constructor creates the three input controls, NacrtajEkran
''' places them with their labels in the left panel, DrugoLoad moves focus to the year, and the
''' Validated handlers range-check year and month after the user leaves each field.
''' </summary>
Public Class NorrelorGodMes

    Inherits NorrelorOpst

#Region "Commponets"
    Public WithEvents txtSifra_Podg As TugaSifra
    Public WithEvents txtMesec As NumTextBox
    Public WithEvents txtGodina As NumTextBox
    Private GreskaProv As New ErrorProvider
    Private lblGodina As New Label, lblMesec As New Label
    Private lblSifra_Podg As New Label, lblImePodg As New Label
#End Region

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        ' Each control is created before InitializeComponent so it exists when the layout hooks
        ' add it; the lengths 4 and 2 match those later given to DodPoleMe.
        txtGodina = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 4)
        txtMesec = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 2)
        ' lblImePodg is passed both here and to DodPoleOpisMe, so the code box and the layout
        ' share one description label.
        txtSifra_Podg = New TugaSifra("Podgrupi", 6, lblImePodg, True, Nothing, True)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 250, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleMe("m-godina", 4, lblGodina, txtGodina)
        DodPoleMe("p-mesec", 2, lblMesec, txtMesec)
        DodPoleOpisMe("Podgrupa", 5, lblSifra_Podg, txtSifra_Podg, lblImePodg, 10)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 300
    End Function

    Protected Overrides Sub DrugoLoad()
        MyBase.Text = ""
        MyBase.ActiveControl = txtGodina
    End Sub

    Private Sub txtGodina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGodina.Validated
        Dim MyGodina As Integer = Konv.TxtVoInt(txtGodina.Text)
        ' Accepts 1950 through next year, so in 2024 the range is 1950 to 2025.
        If MyGodina < 1950 OrElse MyGodina > Date.Today.Year + 1 Then
            MessageBox.Show("Proveri ja godinata")
            ' Validated runs after focus has already left, so Focus pulls the user back rather
            ' than cancelling the move.
            txtGodina.Focus()
            Exit Sub
        End If
    End Sub

    Private Sub txtMesec_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMesec.Validated
        Dim MyMesec As Integer = Konv.TxtVoInt(txtMesec.Text)
        ' Only months 1 through 12 pass.
        If MyMesec < 1 OrElse MyMesec > 12 Then
            MessageBox.Show("Proveri go mesecot")
            txtMesec.Focus()
            Exit Sub
        End If
    End Sub

End Class
