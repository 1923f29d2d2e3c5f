Partial Class MaskGAmbal
    Inherits MaskOpst

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private WithEvents txtIme As New StrTextBox(30, "", False, GreskaProv)
    Private lblSifra As New System.Windows.Forms.Label
    Private lblIme As New System.Windows.Forms.Label
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private lblSodrziAmb As New System.Windows.Forms.Label
    Private WithEvents txtSodrziAmb As New NumTextBox
    Private WithEvents txtSifra As Kluc

#Region " Windows Form Designer generated code "

    Private components As System.ComponentModel.IContainer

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

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"
    End Sub

#End Region

End Class
