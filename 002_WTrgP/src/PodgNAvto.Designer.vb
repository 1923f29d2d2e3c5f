Partial Class PodgNAvto
    Inherits PodgOpst

    Private GreskaProv As New ErrorProvider
    Private lblDatDo As New Label
    Private WithEvents txtDatDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblDob As New Label
    Private lblImeDob As New Label
    Private WithEvents txtDob As New WTrgP.TugaSifra("Komint", 6, lblImeDob, Nothing)
    Private lblMeseci As New Label
    Private txtMeseci As New NumTextBox("0+")
    Private lblNasaNarBr As New Label
    Private txtNasaNarBr As New NumTextBox("0+")

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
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
        'PodgNAvto
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgNAvto"

    End Sub

End Class
