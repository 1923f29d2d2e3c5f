Partial Class ObrSmeniBrNal
Inherits ObrOpst

    Private GreskaProv As New ErrorProvider
    Private lblSifNal As New Label
    Private lblImeNal As New Label
    Private lblBrNal As New Label
    Private lblDatum As New Label
    Private lblBrNalVo As New Label
    Private lblOpis As New Label
    Private lblSifNalVo As New Label
    Private lblImeNalVo As New Label
    Private WithEvents txtBrNal As New NumTextBox(True)
    Private WithEvents txtBrNalVo As New NumTextBox(True)
    Private WithEvents txtSifNal As New TugaSifra("TipNal", 3, lblImeNal, GreskaProv)
    Private WithEvents txtSifNalVo As New TugaSifra("TipNal", 3, lblImeNalVo, GreskaProv)

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'ObrZatvNalog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(292, 273)
        Me.Name = "ObrZatvNalog"
        Me.Text = "ObrZatvNalog"

    End Sub

End Class
