Partial Class MaskRelacIspor

    Private GreskaProv As New ErrorProvider

    Private lblSifra, lblIme, lblImeRelIsp As New Label
    Private WithEvents txtIme As New OpstTextBox
    Private txtRbr As New OpstTextBox
    Private txtImeGrad As New OpstTextBox
    Private WithEvents txtSifGrad As New TugaSifra("Grad", 6, txtImeGrad, Nothing)
    Private WithEvents txtPrior_Poseta As New OpstTextBox
    Private WithEvents cmdVmetniRed As New System.Windows.Forms.Button
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private WithEvents lslRelacIspor As NasLstEd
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
        '
        'MaskArt
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskArt"

    End Sub

End Class
