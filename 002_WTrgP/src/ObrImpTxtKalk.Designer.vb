Partial Class ObrImpTxtKalk
    Inherits ObrOpst

    Private GreskaProv As New System.Windows.Forms.ErrorProvider

    Private lblArt As New System.Windows.Forms.Label
    Private grboxOpc As New System.Windows.Forms.GroupBox
    Private grboxPateka As New System.Windows.Forms.GroupBox
    Private grBoxOrgEd As New System.Windows.Forms.GroupBox
    Private lbltxtNestoGledaj As New System.Windows.Forms.Label

    Private lblBrojac As New System.Windows.Forms.Label
    Private lbltxtBrojac As New System.Windows.Forms.Label

    Private lblBrojac2 As New System.Windows.Forms.Label
    Private lbltxtBrojac2 As New System.Windows.Forms.Label

    Private lblBrojac3 As New System.Windows.Forms.Label
    Private lbltxtBrojac3 As New System.Windows.Forms.Label

    Private lblBrojac4 As New System.Windows.Forms.Label
    Private lbltxtBrojac4 As New System.Windows.Forms.Label

    Private lblBrojac5 As New System.Windows.Forms.Label
    Private lbltxtBrojac5 As New System.Windows.Forms.Label

    Private lblPateka As New System.Windows.Forms.Label
    Private WithEvents txtPatekaExcel As New OpstTextBox
    Private WithEvents cmdBrowFile As New System.Windows.Forms.Button
    Private WithEvents cmdSporedba As New System.Windows.Forms.Button
    Private WithEvents cmdOdnadvor As New System.Windows.Forms.Button
    Private WithEvents rbPriem As New OpstRadioButton
    Private WithEvents rbCeni As New OpstRadioButton
    Private lblImportNar As New System.Windows.Forms.Label
    Private WithEvents cmdImportNar As New System.Windows.Forms.Button
    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, False)

    Private components As System.ComponentModel.IContainer

    'Runs when the Form is closing
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (Me.components Is Nothing) Then
                Me.components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub 'InitializeComponent

End Class
