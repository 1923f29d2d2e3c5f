Partial Class PodgNDMark
    Inherits WTrgP.PodgOpst

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblOd, lblDo, lblCh As New System.Windows.Forms.Label()
    Private WithEvents txtOd, txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblOrgEd, lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGOrgEd, lblGImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblTipDok, lblImeTipDok As New System.Windows.Forms.Label
    Private WithEvents txtTipDok As New TugaSifra("TipDok", 6, lblImeTipDok, Nothing)
    Private lblKom, lblImeKom As New System.Windows.Forms.Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If

        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'PodgNDMark
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgNDMark"

    End Sub

End Class
