Partial Class PodgPlanTrosMesto
    Inherits PodgOpst

    Private GreskaProv As New ErrorProvider

    Private lblGodina As New Label
    Private WithEvents txtGodina As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, "0+")
    Private lblRbr As New Label
    Private WithEvents txtRbr As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, "0+")
    Private lblTrosM As New Label
    Private lblImeTrosM As New Label
    Private WithEvents txtTrosM As New TugaSifra("TrosokMesto", 4, lblImeTrosM)

    Private lblDiv As New Label
    Private lblImeDiv As New Label
    Private WithEvents txtDiv As New TugaSifra("Divizii", 4, lblImeDiv)

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 4, lblImeOrgEd)

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'PodgPlanTrosMesto
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = ""

    End Sub

End Class
