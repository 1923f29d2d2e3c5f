Partial Public Class MaskPriciniZastoj

#Region " Windows Form Designer generated code "
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private WithEvents txtImePZ As New StrTextBox(30, "", False, GreskaProv)
    Private WithEvents txtSifra As WTrgP.Kluc
    Private lblSifraPZ As New System.Windows.Forms.Label
    Private lblImePZ As New System.Windows.Forms.Label
    'grupa
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskPriciniZastoj"

    End Sub
#End Region

End Class
