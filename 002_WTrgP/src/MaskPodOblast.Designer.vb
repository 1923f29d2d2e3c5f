Partial Public Class MaskPodOblast
    Inherits MaskOpst

    Private GreskaProv As New ErrorProvider
    Private grboxOsn As New GroupBox
    Private lblIme As New Label
    Private WithEvents txtIme As New StrTextBox(100, "", False, GreskaProv)
    Private lblSifra_Oblast As New Label
    Private WithEvents lstSifra_Oblast As New OpstTugaComboBox("Oblast", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private lblSifra As New Label
    Private WithEvents txtSifra As Kluc

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Private components As System.ComponentModel.IContainer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskPodOblast
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskPodOblast"

    End Sub
End Class
