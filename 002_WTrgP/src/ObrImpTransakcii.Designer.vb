Partial Class ObrImpTransakcii
    Inherits ObrOpst
#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    Private WithEvents txtPatekaExcel As New OpstTextBox
    Private WithEvents cmdBrowFile As New System.Windows.Forms.Button
    Private WithEvents cmdImportNew As New System.Windows.Forms.Button
    Private grboxOpc As New System.Windows.Forms.GroupBox
    Private lblNestoGledaj As New System.Windows.Forms.Label
    Private lbltxtNestoGledaj As New System.Windows.Forms.Label
    Private lblBrojac As New System.Windows.Forms.Label
    Private lbltxtBrojac As New System.Windows.Forms.Label
    Private lblPateka As New Label
    Private lblImeImp As New Label
    Private txtImeImp As New OpstTextBox

End Class
