Partial Public Class PodgPreglDok
    Inherits WTrgP.PodgOpst

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Dim GreskaProv As New System.Windows.Forms.ErrorProvider

    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblOd As New System.Windows.Forms.Label
    Private lblDo As New System.Windows.Forms.Label
    Private lblCh As New System.Windows.Forms.Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblTipDok As New System.Windows.Forms.Label
    Private lblImeTipDok As New System.Windows.Forms.Label
    Private WithEvents txtTipDok As New TugaSifra("TipDok", 6, lblImeTipDok, Nothing)
    Private lblKom As New System.Windows.Forms.Label
    Private lblImeKom As New System.Windows.Forms.Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblTipDokProd As New System.Windows.Forms.Label
    Private lstTipDokProd As New OpstChkListBox
    Private WithEvents optPoDok As New OpstRadioButton
    Private WithEvents optPoCena1 As New OpstRadioButton
    Private WithEvents optPoCena2 As New OpstRadioButton

    Private grboxCeni As New System.Windows.Forms.GroupBox
    Private grboxOpt As New System.Windows.Forms.GroupBox
    Private lblGOrgEd As New System.Windows.Forms.Label
    Private lblGImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

    Private lblArtikli As New System.Windows.Forms.Label
    Private WithEvents chArtikli As New OpstCheckBox
    Private lblPoTarifi As New System.Windows.Forms.Label
    Private WithEvents chPoTarifi As New OpstCheckBox

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

End Class
