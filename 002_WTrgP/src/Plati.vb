''' <summary>
''' Two small parameter-entry forms share one pattern. The constructor creates the input controls
''' before InitializeComponent runs. NacrtajEkran places those controls in the left panel between
''' NovBezGroup and ZavrsiNovBezGroup, then switches to the right panel and calls DefContainer.
''' DrugoLoad puts the cursor in the first field. The first form takes a plan code, a year and a
''' month, and checks the year and the month as each one is validated. The second form takes one
''' text value, and neither form gives a report name.
''' </summary>
Public Class NorrelorPlanStav

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        ' All three boxes are built here so they exist before InitializeComponent and NacrtajEkran
        ' use them; the year box allows 4 digits and the month box 2.
        txtSifra_Plan = New TugaSifra("PlanGener", 6, lblImePlan, True, Nothing, True)
        txtGodina = New WTrgP.NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 4)
        txtMesec = New WTrgP.NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 2)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""   ' Treba da dade prazno ako ne gi zema podatocite od tretata forma
    End Function

    Protected Overrides Sub NacrtajEkran()
        With Me
            .GreskaProv.ContainerControl = Me
            .OpstiPodatociForma("", 250, TekProm.fontTekNum, 9, 880)
            .SetirajParamForma(TipoviMaski.Mala)
            .NovContainer(.pnlLev)
            .NovBezGroup()
            .NadoluTekMe(0.01)
            .DodPoleOpisMe("p-br_plan", 5, .lblSifra_Plan, .txtSifra_Plan, .lblImePlan, 10)

            .DodPoleMe("m-godina", 4, .lblGodina, .txtGodina)
            .DodPoleMe("p-mesec", 2, .lblMesec, .txtMesec)
            .ZavrsiNovBezGroup()

            .NovContainer(Me.pnlDesen)
            .DefContainer()
        End With
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' The form height is fixed at 300.
        Return 300
    End Function 'TocnaVisina

    Protected Overrides Sub DrugoLoad()
        Me.Text = "Prezemi Stavki za Planot"
        Me.ActiveControl = txtSifra_Plan
    End Sub

    Private Sub txtGodina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGodina.Validated
        Dim GodinaDoc As Integer = Konv.TxtVoInt(txtGodina.Text)
        ' The range runs from 1950 to the current year plus one, so next year is accepted and the
        ' year after it fails.
        If GodinaDoc < 1950 OrElse GodinaDoc > (DateTime.Today.Year + 1) Then
            MessageBox.Show("Proveri ja godinata")
            ' After the message, focus goes back to the year box so the user can correct the value
            ' straight away.
            txtGodina.Focus()
            Exit Sub
        End If
    End Sub 'txtGodina_Validated

    Private Sub txtMesec_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMesec.Validated
        Dim MesecDoc As Integer = Konv.TxtVoInt(txtMesec.Text)
        ' Only 1 to 12 is accepted, so a month of 0 or 13 brings up the message and returns focus
        ' to the box.
        If MesecDoc < 1 OrElse MesecDoc > 12 Then
            MessageBox.Show("Proveri go mesecot")
            txtMesec.Focus()
            Exit Sub
        End If
    End Sub 'txtMesec_Validated


End Class

Public Class NorrelorOznGrOrg

    ''' <summary>
    ''' Unlike the other inputs, this box is declared here as a public field.
    ''' </summary>
    Public txtOzn As OpstTextBox

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        txtOzn = New OpstTextBox
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""   ' Treba da dade prazno ako ne gi zema podatocite od tretata forma
    End Function

    Protected Overrides Sub NacrtajEkran()
        With Me
            .GreskaProv.ContainerControl = Me
            .OpstiPodatociForma("", 100, TekProm.fontTekNum, 9, 880)
            .SetirajParamForma(TipoviMaski.Mala)
            .NovContainer(.pnlLev)
            .NovBezGroup()
            .NadoluTekMe(0.01)

            ' The single field is added with a width of 6.
            .DodPoleMe("m-ozn-grorg", 6, .lblOzn, .txtOzn)

            .ZavrsiNovBezGroup()

            .NovContainer(Me.pnlDesen)
            .DefContainer()
        End With
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOzn
    End Sub

End Class
