Partial Class MaskCenKartKor

    'KONTROLI NA EKRANOT
    Private GreskaProv As New ErrorProvider
    Private lblSifCenKartKor As New Label
    Private lblImeCenKartKor As New Label
    Private WithEvents txtSifCenKartKor As New TugaSifra("NivoCeniKartKor", 4, lblImeCenKartKor, GreskaProv)
    Private grboxOsn As New GroupBox
    Private WithEvents txtMarzaArt As New NumTextBox
    Private WithEvents txtTekNabCena As New NumTextBox
    Private txtImeArt As New OpstTextBox
    Private WithEvents txtArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    Private WithEvents txtCena As New NumTextBox
    Private txtPopust As New NumTextBox
    Private WithEvents lstStavki As NasLstEd

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'MaskArt
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskArt"

    End Sub

End Class
