Partial Class MaskVernTraenje
    Inherits WTrgP.MaskOpst
    Private WithEvents txtSifra As WTrgP.Kluc

#Region " Windows Form Designer generated code "
    Private grboxOsn As New System.Windows.Forms.GroupBox

    Dim GreskaProv As New System.Windows.Forms.ErrorProvider
    Private WithEvents txtIme As New StrTextBox(40, "", False, GreskaProv)
    Private lblSifra As New System.Windows.Forms.Label
    Private lblIme As New System.Windows.Forms.Label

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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskKatHier
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskVernTraenje"

    End Sub

#End Region

End Class
