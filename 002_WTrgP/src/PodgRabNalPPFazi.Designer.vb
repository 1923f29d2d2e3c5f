Partial Class PodgRabNalPPFazi
    Inherits WTrgP.PodgOpst

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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

    Private GreskaProv As New ErrorProvider
    Private lblOrged As New System.Windows.Forms.Label
    Private lblImeOrged As New System.Windows.Forms.Label
    Private txtOrged As New TugaSifra("OrgEd", lblImeOrged, GreskaProv, True)
    Private lblBrRabNal As New System.Windows.Forms.Label
    Private WithEvents txtBrRabNal As New NumTextBox(True)
    Private WithEvents lblProc As New System.Windows.Forms.Label
    Private WithEvents lblImeProc As New System.Windows.Forms.Label
    Private WithEvents txtProc As New TugaSifra("ProizProces", 6, lblImeProc, GreskaProv, True)
    Private WithEvents lblFaza As New System.Windows.Forms.Label
    Private WithEvents lblImeFaza As New System.Windows.Forms.Label
    Private WithEvents txtFaza As New TugaSifra("ProizFazi", 6, lblImeFaza, GreskaProv, True)

    Private lblArt As New System.Windows.Forms.Label
    Private lblImeArt As New System.Windows.Forms.Label
    Private WithEvents txtArt As New TugaSifra("KatArt", 20, lblImeArt)


End Class
