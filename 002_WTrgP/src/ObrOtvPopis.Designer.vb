Partial Class ObrOtvPopis
    Inherits ObrOpst

    Private WithEvents txtDatum As DatumTextBox
    Private WithEvents txtSifOE As TugaSifra

    Private GreskaProv As New ErrorProvider
    Private lblSifOE As New Label, lblImeOE As New Label, lblDatum As New Label

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)

    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(292, 273)
        Me.Name = "ObrRasknKasa"
        Me.Text = "ObrRasknKasa"
    End Sub

End Class
