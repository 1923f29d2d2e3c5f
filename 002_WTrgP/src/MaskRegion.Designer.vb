Partial Class MaskRegion

    Private GreskaProv As New ErrorProvider

    Private WithEvents txtIme As New StrTextBox(40, "", False, GreskaProv)
    Private lblSifra, lblIme As New Label
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private WithEvents txtSifra As Kluc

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Me.Text = "MaskRegion"
    End Sub

End Class
