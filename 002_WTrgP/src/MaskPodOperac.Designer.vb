Partial Public Class MaskPodOperac
    Inherits MaskOpst

    Private GreskaProv As New ErrorProvider
    Private lblOperac As New Label
    Private lblPodOperac As New Label
    Private lblIme As New Label
    Private lblImePodOperac As New Label
    Private WithEvents txtOperac As New TugaSifra("Operac", 6, lblImePodOperac, GreskaProv)
    Private WithEvents txtPodOperac As New NumTextBox(True)
    Private WithEvents txtIme As New StrTextBox(100, "", True, GreskaProv)
    Private grboxOsn As New GroupBox
    Private lblSifra_PodOblast As New Label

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
        'MaskPodOperac
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskPodOperac"

    End Sub
End Class
