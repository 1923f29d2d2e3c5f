Option Strict Off
Option Explicit On
Partial Class PodgProdPoObj
	Inherits WTrgP.PodgOpst

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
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
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"
    End Sub

	Private GreskaProv As New ErrorProvider

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New WTrgP.TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing, True)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New WTrgP.TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing, True)
    Private lblLstOE As New Label
    Private lstOrgEd As New OpstChkListBox

    Private lblArt As New Label
    Private lblImeArt As New Label
    Private lblImeArtDo As New Label
    Private lblArtDo As New Label
    Private WithEvents txtArtOd As New WTrgP.TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private WithEvents txtArtDo As New WTrgP.TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblTipKup As New Label
    Private lblImeKup As New Label
    Private WithEvents txtTipKup As New WTrgP.TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)
    Private lblGradovi As New Label
    Private lstGradovi As New OpstChkListBox
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblch As New Label
    Private chDatVnes As New OpstCheckBox
    Private lblBrand As New Label
    Private lblImeBrand As New Label
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 6, lblImeBrand, Nothing)
    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As New WTrgP.TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtGr As New WTrgP.TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New Label
    Private lblImePodg As New Label
	Private WithEvents txtPodg As New WTrgP.TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblImeDr1 As New Label
    Private lblImeDr2 As New Label
    Private lblImeDr3 As New Label
    Private lblImeDr4 As New Label
    Private lblImeDr5 As New Label
    Private lblDr1 As New Label
    Private lblDr2 As New Label
    Private lblDr3 As New Label
    Private lblDr4 As New Label
    Private lblDr5 As New Label
    Private WithEvents txtDrugo1 As New WTrgP.TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
	Private WithEvents txtDrugo2 As New WTrgP.TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
	Private WithEvents txtDrugo3 As New WTrgP.TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New WTrgP.TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New WTrgP.TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Private lblLok As New Label
	Private WithEvents txtLok As New WTrgP.OpstTextBox
    Private lblRazbij As New Label
    Private chRazbij As New OpstCheckBox
    Private optSoDDV As New OpstRadioButton
    Private optBezDDV As New OpstRadioButton
    Private optBezRab As New OpstRadioButton
    Private optNPS As New OpstRadioButton

    Private grboxKoiCeni As New GroupBox
	Private WithEvents optTezina As New WTrgP.OpstRadioButton
	Private WithEvents optKolicVredn As New WTrgP.OpstRadioButton
	Private WithEvents optVredn As New WTrgP.OpstRadioButton
    Private grboxPrikazi As New GroupBox

    Private lblPod1 As New Label
    Private lblImePod1 As New Label
    Private WithEvents txtPod1 As New WTrgP.TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Private lblPod2 As New Label
    Private lblImePod2 As New Label
	Private WithEvents txtPod2 As New WTrgP.TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Private lblPod3 As New Label
    Private lblImePod3 As New Label
    Private WithEvents txtPod3 As New WTrgP.TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Private lblPod4 As New Label
    Private lblImePod4 As New Label
    Private WithEvents txtPod4 As New WTrgP.TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Private lblPod5 As New Label
    Private lblImePod5 As New Label
    Private WithEvents txtPod5 As New WTrgP.TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)

    Private grboxArtikl As New GroupBox
    Private grboxOrgEd As New GroupBox
    Private grboxPodArt As New GroupBox
    Private grboxPodKom As New GroupBox

End Class
