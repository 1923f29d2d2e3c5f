Partial Class frmSelektBrMarkica
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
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
        '
        'frmSelektBrMarkica
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(616, 365)
        Me.Name = "frmSelektBrMarkica"
        Me.Text = "Markica"

    End Sub

#End Region

    Private WithEvents lsvMatic As NasLstEd

    Private txtBrMarkica As New OpstTextBox
    Private txtSifra_Div As New OpstTextBox
    Private txtIme_Div As New OpstTextBox
    Private txtBroj As New OpstTextBox

End Class
