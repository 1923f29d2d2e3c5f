Partial Class PrevzDbf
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
    Friend WithEvents RBr As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvwStatus As System.Windows.Forms.ListView
    Friend WithEvents lblPrevzemam As System.Windows.Forms.Label
    Friend WithEvents Vreme As System.Windows.Forms.ColumnHeader
    Friend WithEvents txtPatekaDBF As System.Windows.Forms.TextBox
    Friend WithEvents Status As System.Windows.Forms.ColumnHeader
    Friend WithEvents stsTabeli As System.Windows.Forms.ProgressBar
    Friend WithEvents stsTekTabela As System.Windows.Forms.ProgressBar
    Friend WithEvents IzvTabela As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblKonekcija As System.Windows.Forms.Label
    Friend WithEvents DataView1 As System.Data.DataView
    Friend WithEvents lblRecNo As System.Windows.Forms.Label
    Friend WithEvents KrTabela As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdPocni As System.Windows.Forms.Button
    Friend WithEvents PrevZapisi As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdIzlez As System.Windows.Forms.Button
    Friend WithEvents VkZapisi As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblDir As System.Windows.Forms.Label
End Class
