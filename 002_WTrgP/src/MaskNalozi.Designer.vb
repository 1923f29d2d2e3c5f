Partial Class MaskNalozi
    Inherits MaskOpst

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Private GreskaProv As New ErrorProvider
    Private lblSifNal As New Label
    Private lblImeNal As New Label
    Private lblBrNal As New Label
    Private lblDatum As New Label
    Private lblVlVoRekap As New Label
    Private lblOVlVoRekap As New Label
    Private WithEvents txtBrNal As New NumTextBox(True)
    Private WithEvents txtDatum As New DatumTextBox
    Private WithEvents txtVleguvaVoRekap As New StrTextBox(1, "ND", False, GreskaProv)
    Private grboxOsn As New GroupBox
    Private WithEvents txtSifNal As New TugaSifra("TipNal", 3, lblImeNal, GreskaProv)

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"
    End Sub

End Class
