Partial Class MaskTrosok4Tip
    Inherits MaskOpst

#Region " Windows Form Designer generated code "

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
        '
        'MaskTrosok4Tip
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTrosok4Tip"

    End Sub

#End Region

    Private GreskaProv As New ErrorProvider
    Private lblIme4Tros As New Label
    Private WithEvents txtIme4Tros As New StrTextBox(50, "", False, GreskaProv)
    Private grboxOsn As New GroupBox
    Private lblSifra As New Label
    Private WithEvents txtSifra As Kluc
End Class
