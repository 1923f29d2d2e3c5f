Partial Class MaskPriv
    Inherits MaskOpst

    Private components As System.ComponentModel.IContainer
    Private WithEvents MojTabGlaven As New OpstEdenTabPage("")
    Private GreskaProv As New ErrorProvider
    Private lblImeGrKor As New Label
    Private WithEvents txtGrupa As New TugaSifra("SYSUSERS", 20, lblImeGrKor, True, GreskaProv)
    Private lblGrupa As New Label
    Private WithEvents txtNisto As New OpstTextBox
    Private lblNisto As New Label
    Private PanelGlaven As New Panel
    Private WithEvents chk As OpstCheckBox

    ' NOTA: Ova procedura mora se modificira zo Windows Form Designer-ot.
    ' NE POMESTUVAJ ja so Code Editor-ot.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"
    End Sub

End Class
