Partial Class MaskvidVozila
    Inherits WTrgP.MaskOpst

    Private WithEvents txtSifra As WTrgP.Kluc
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private WithEvents txtIme As New WTrgP.StrTextBox(40, "", False, GreskaProv)
    Private lblSifra As New System.Windows.Forms.Label
    Private lblIme As New System.Windows.Forms.Label
    Private grboxOsn As New System.Windows.Forms.GroupBox


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Me.Text = "MaskTipKup"
    End Sub

End Class
