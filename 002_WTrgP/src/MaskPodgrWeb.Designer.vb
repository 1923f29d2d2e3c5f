Partial Public Class MaskPodgrWeb
    Inherits MaskOpst

    Private GreskaProv As New ErrorProvider
    Private WithEvents txtIme As New StrTextBox(30, "", False, GreskaProv)
    Private lblSifra As New Label
    Private lblIme As New Label
    Private lblSifGrWeb As New Label
    Private WithEvents lstSifGrWeb As New OpstTugaComboBox("GrupaWeb", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private grboxOsn As New GroupBox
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
        'MaskPodgrupi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskPodgrupi"

    End Sub
End Class
