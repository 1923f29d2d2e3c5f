Partial Class PodgNeazDok
    Inherits WTrgP.PodgOpst

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblOrgEd, lblImeOrgEd As New System.Windows.Forms.Label()
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblGrOrg, lblImeGrOrg As New System.Windows.Forms.Label()
    Private WithEvents txtGrOrg As New TugaSifra("GrOrg", 6, lblImeGrOrg, True, GreskaProv)
    Private lblSifraDok, lblImeDok As New System.Windows.Forms.Label()
    Private WithEvents txtSifraDok As New TugaSifra("TipDok", 6, lblImeDok, GreskaProv)
    Private lblSifraNal, lblImeNal As New System.Windows.Forms.Label()
    Private WithEvents txtSifraNal As New TugaSifra("TipNal", 6, lblImeNal, GreskaProv)
    Private lblOd, lblDo As New System.Windows.Forms.Label()
    Private lblch As New System.Windows.Forms.Label()
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblStavki As New System.Windows.Forms.Label()
    Private WithEvents chStavki As New OpstCheckBox
    Private lblKom, lblImeKom As New System.Windows.Forms.Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblPodr As New System.Windows.Forms.Label
    Private WithEvents lstPodr As New OpstListBox
    Private lblToc200Nula As New System.Windows.Forms.Label
    Private WithEvents chToc200Nula As New OpstCheckBox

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
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

End Class
