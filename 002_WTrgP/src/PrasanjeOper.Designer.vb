Partial Public Class NorrelorOper
    Private WithEvents KopceDA As System.Windows.Forms.Button
    Private WithEvents KopceNE As System.Windows.Forms.Button
    Private WithEvents txtIzbor1 As WTrgP.OpstTextBox
    Private WithEvents txtIzbor2 As WTrgP.OpstTextBox
    Private lblPoraka1 As System.Windows.Forms.Label
    Private lblPoraka2 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
End Class

Partial Public Class NorrelorOpcAmb
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Public WithEvents optCelosno As New WTrgP.OpstRadioButton
    Public WithEvents optNema As New WTrgP.OpstRadioButton
    Public WithEvents optVnesiNanovo As New WTrgP.OpstRadioButton
    Public WithEvents optIspravkaVneseno As New WTrgP.OpstRadioButton
    Public WithEvents optPotvrdiVneseno As New WTrgP.OpstRadioButton
    Private grboxOpt As New System.Windows.Forms.GroupBox
    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub
End Class
