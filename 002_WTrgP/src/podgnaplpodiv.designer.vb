Partial Class PodgNaplPoDiv
    Inherits WTrgP.PodgOpst

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblDatOd As New System.Windows.Forms.Label
    Private lblDatDo As New System.Windows.Forms.Label
    Private WithEvents txtDatOd As New WTrgP.DatumTextBox(WTrgP.DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatDo As New WTrgP.DatumTextBox(WTrgP.DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblch As New System.Windows.Forms.Label
    Private WithEvents chSite As New WTrgP.OpstCheckBox
    Private lblSifNal As New System.Windows.Forms.Label
    Private lblImeNal As New System.Windows.Forms.Label
    Private WithEvents txtSifNal As New WTrgP.TugaSifra("TipNal", 3, lblImeNal, GreskaProv)
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    'Do not modify the following code with the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PodgNaplPoDiv
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

End Class
