Partial Class PodgSpecPobMTRX
    Inherits WTrgP.PodgOpst

    Private GreskaProv As New ErrorProvider
    Dim lblDatPresm As New Label
    Private WithEvents txtDatPresm As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblFakturiDenovi As New Label
    Private WithEvents txtFakturiDenovi As New NumTextBox(True)
    Dim grboxOsn As New Windows.Forms.GroupBox

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgSpecPobMtrx"

    End Sub
End Class
