Partial Public Class PodgKontZbDok
    Inherits PodgOpst

    Private GreskaProv As New System.Windows.Forms.ErrorProvider

    ' Windows Form Designer generated code
    Private lblGOrgEd As New System.Windows.Forms.Label
    Private lblGImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblLstOE As New System.Windows.Forms.Label
    Private lstOrgEd As New OpstChkListBox
    Private lblOd As New System.Windows.Forms.Label
    Private lblDo As New System.Windows.Forms.Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblTipDok As New System.Windows.Forms.Label
    Private lblImeTipDok As New System.Windows.Forms.Label
    Private WithEvents txtTipDok As New TugaSifra("TipDok", 6, lblImeTipDok, True, Nothing)
    Private lblTipDok2 As New System.Windows.Forms.Label
    Private lblImeTipDok2 As New System.Windows.Forms.Label
    Private WithEvents txtTipDok2 As New TugaSifra("TipDok", 6, lblImeTipDok2, Nothing)
    Private lblTipDok3 As New System.Windows.Forms.Label
    Private lblImeTipDok3 As New System.Windows.Forms.Label
    Private WithEvents txtTipDok3 As New TugaSifra("TipDok", 6, lblImeTipDok3, Nothing)
    Private lblBrDok As New System.Windows.Forms.Label
    Private WithEvents txtBrDokOd As New OpstTextBox
    Private WithEvents txtBrDokDo As New OpstTextBox
    Private lblPrev As New System.Windows.Forms.Label
    Private lblImePrev As New System.Windows.Forms.Label
    Private WithEvents txtPrev As New TugaSifra("Prevoznik", 6, lblImePrev, Nothing)
    Private lblMarkiran As New System.Windows.Forms.Label
    Private lblMarkiranOpis As New System.Windows.Forms.Label
    Private WithEvents txtMarkiran As New StrTextBox(1, "DN ", True, GreskaProv)
    Private lblKomint As New System.Windows.Forms.Label
    Private lblImeKomint As New System.Windows.Forms.Label
    Private WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKomint, Nothing)

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub


End Class
