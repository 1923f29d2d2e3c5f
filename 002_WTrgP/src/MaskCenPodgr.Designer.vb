Partial Public Class MaskCenPodgr

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblKluc As New System.Windows.Forms.Label
    Private lblImeKluc As New System.Windows.Forms.Label
    Private WithEvents txtKluc As TugaSifra
    Private txtSifra As New OpstTextBox
    Private txtIme As New OpstTextBox
    Private WithEvents txtUces As New NumTextBox(HorizontalAlignment.Right, "0+")
    Private WithEvents txtUces2 As New NumTextBox(HorizontalAlignment.Right, "0+")
    Private WithEvents lstStavki As NasLstEd

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskCenPodgr
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskCenPodgr"

    End Sub

End Class
