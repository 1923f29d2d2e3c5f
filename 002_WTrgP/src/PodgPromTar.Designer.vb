Partial Class PodgPromTar
    Inherits PodgOpst

    Private GreskaProv As New ErrorProvider
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblLstOE As New Label
    Private WithEvents lstOrgEd As New OpstChkListBox
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblSifDok As New Label
    Private lblImeSifDok As New Label
    Private WithEvents txtSifDok As New TugaSifra("TipDok", 6, lblImeSifDok, Nothing)
    Private lblDatNalOd As New Label
    Private lblDatNalDo As New Label
    Private WithEvents txtDatNalOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatNalDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite1 As New OpstCheckBox
    Private lblKniga As New Label
    Private lblOpisKniga As New Label
    Private WithEvents txtKniga As New StrTextBox(1, "IV", False, GreskaProv)
    Private lblSifNal As New Label
    Private lblImeNal As New Label
    Private WithEvents txtSifNal As New TugaSifra("TipNal", 3, lblImeNal, GreskaProv)
    Private lblKTipNal As New Label
    Private WithEvents chKTipNal As New OpstCheckBox
    Private lblPromCeni As New Label
    Private WithEvents chPromCeni As New OpstCheckBox
    Private lblstavki As New Label
    Private chStavki As New OpstCheckBox
    Private lblDanok As New Label
    Private chDanok As New OpstCheckBox
    Private lblPoDatum As New Label
    Private chPoDatum As New OpstCheckBox
    Private lblSubRPod1 As New Label
    Private chSubRPod1 As New OpstCheckBox
    Private lblch As New Label
    Private lblch1 As New Label
    Private lblStrana As New Label
    Private WithEvents chStrana As New OpstCheckBox
    Private lblGrpPoOrgEd As New Label
    Private WithEvents chGrpPoOrgEd As New OpstCheckBox
    Private lblPodr As New System.Windows.Forms.Label
    Private WithEvents lstPodr As New OpstListBox
    Private grboxPodr As New GroupBox
    Private grboxOrg As New GroupBox

    Dim components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

End Class
