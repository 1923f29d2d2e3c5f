Partial Class ObrPocNalGLK

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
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

    Private grboxOsn As New GroupBox
    Private WithEvents cmdPrik As New Button
    Private lblZaGod As New Label
    Private txtZaGod As New NumTextBox(4)
    Private lblSifNal As New System.Windows.Forms.Label
    Private lblImeNal As New System.Windows.Forms.Label
    Private lblBrNal As New System.Windows.Forms.Label
    Private WithEvents txtSifNal As TugaSifra
    Private WithEvents txtBrNal As NumTextBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

End Class
