Partial Class PrevzOdPsion
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

    Private WithEvents RBr As System.Windows.Forms.ColumnHeader
    Private WithEvents lvwStatus As System.Windows.Forms.ListView
    Private WithEvents lblPrevzemam As System.Windows.Forms.Label
    Private WithEvents Vreme As System.Windows.Forms.ColumnHeader
    Private WithEvents txtPatekaDBF As System.Windows.Forms.TextBox
    Private WithEvents Status As System.Windows.Forms.ColumnHeader
    Private WithEvents DataView1 As System.Data.DataView
    Private WithEvents stsTabeli As System.Windows.Forms.ProgressBar
    Private WithEvents PrevZapisi As System.Windows.Forms.ColumnHeader
    Private WithEvents stsTekTabela As System.Windows.Forms.ProgressBar
    Private WithEvents lblDir As System.Windows.Forms.Label
    Private WithEvents IzvTabela As System.Windows.Forms.ColumnHeader
    Private WithEvents lblKonekcija As System.Windows.Forms.Label
    Private WithEvents VkZapisi As System.Windows.Forms.ColumnHeader
    Private WithEvents lblRecNo As System.Windows.Forms.Label
    Private WithEvents KrTabela As System.Windows.Forms.ColumnHeader

    Private WithEvents cmdPocni As System.Windows.Forms.Button
    Private WithEvents cmdIzlez As System.Windows.Forms.Button

End Class
