Option Strict Off
Option Explicit On
Partial Class PodgZalMMO
	Inherits PodgOpst
#Region "Windows Form Designer generated code "
	Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	
	Private components As System.ComponentModel.IContainer
	
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(656, 365)
		Me.Name = "PodgZalMMO"
	End Sub
#End Region
	
	Private GreskaProv As New System.Windows.Forms.ErrorProvider
	Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
	Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
	Private WithEvents MojTabTreb As New OpstEdenTabPage("", TipoviEkrani.Podg)
	Private lblOrgEd As New System.Windows.Forms.Label
	Private lblImeOrgEd As New System.Windows.Forms.Label
	Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, True, Nothing)
	Private lblGOrgEd As New System.Windows.Forms.Label
	Private lblGImeOrgEd As New System.Windows.Forms.Label
	Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
	Private lblLstOE As New System.Windows.Forms.Label
	Private WithEvents lstOrgEd As New OpstChkListBox
	Private lblPodr As New System.Windows.Forms.Label
	Private WithEvents lstPodr As New OpstListBox
	Private WithEvents optSite As New OpstRadioButton
	Private WithEvents optNeNula As New OpstRadioButton
	Private WithEvents optPoz As New OpstRadioButton
	Private WithEvents optNeg As New OpstRadioButton
	Private lblArtOd As New System.Windows.Forms.Label
	Private lblImeArtOd As New System.Windows.Forms.Label
	Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArtOd, Nothing)
	Private lblArtDo As New System.Windows.Forms.Label
	Private lblImeArtdo As New System.Windows.Forms.Label
	Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtdo, Nothing)
	Private lblKom As New System.Windows.Forms.Label
	Private lblImeKom As New System.Windows.Forms.Label
	Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
	Private lblGr As New System.Windows.Forms.Label
	Private lblImeGr As New System.Windows.Forms.Label
	Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
	Private lblPodg As New System.Windows.Forms.Label
	Private lblImePodg As New System.Windows.Forms.Label
	Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
	Private lblLok As New System.Windows.Forms.Label
	Private WithEvents txtLok As New OpstTextBox
	Private grboxSelect As New System.Windows.Forms.GroupBox
	Private grboxKoiArt As New System.Windows.Forms.GroupBox
	Private grboxPromet As New System.Windows.Forms.GroupBox
	Private lblImeTar As New System.Windows.Forms.Label
	Private lblTar As New System.Windows.Forms.Label
	Private WithEvents txtTar As New TugaSifra("Tarifi", 3, lblImeTar, Nothing, True)
	Private lblBrands As New System.Windows.Forms.Label
	Private lblImeBrand As New System.Windows.Forms.Label
	Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
	Private lblSifZbiren As New System.Windows.Forms.Label
	Private lblImeSifZbiren As New System.Windows.Forms.Label
	Private WithEvents txtSifZbiren As New TugaSifra("DrgPodel1", 4, lblImeSifZbiren, Nothing, True)
	Private lblImeDr1 As New System.Windows.Forms.Label
	Private lblImeDr2 As New System.Windows.Forms.Label
	Private lblImeDr3 As New System.Windows.Forms.Label
	Private lblImeDr4 As New System.Windows.Forms.Label
	Private lblImeDr5 As New System.Windows.Forms.Label
	Private lblDr1 As New System.Windows.Forms.Label
	Private lblDr2 As New System.Windows.Forms.Label
	Private lblDr3 As New System.Windows.Forms.Label
	Private lblDr4 As New System.Windows.Forms.Label
	Private lblDr5 As New System.Windows.Forms.Label
	Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
	Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
	Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
	Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
	Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
	Private lblChLok As New System.Windows.Forms.Label
	Private WithEvents chLok As New OpstCheckBox
	Private lblPrikIskl As New System.Windows.Forms.Label
	Private WithEvents chPrikIskl As New OpstCheckBox
	Private lblPoEdMera As New System.Windows.Forms.Label
	Private WithEvents chPoEdMera As New OpstCheckBox
	Private lblSiteArt As New System.Windows.Forms.Label
	Private WithEvents chSiteArt As New OpstCheckBox
	Private grboxPrikazi As New System.Windows.Forms.GroupBox
	Private WithEvents chPrikPakuv As New OpstCheckBox
	Private WithEvents chPrikTezina As New OpstCheckBox
	Private WithEvents chPrikVredn As New OpstCheckBox
	Private WithEvents chUL As New OpstCheckBox
	Private WithEvents chPrikLok As New OpstCheckBox
	Private lblKolkuMesta As New System.Windows.Forms.Label
	Private WithEvents txtKolkuMesta As New StrTextBox(1, "23456", False, GreskaProv)
	Private lblOpisKolkuMesta As New System.Windows.Forms.Label
	Private lblPocnuvaSo As New System.Windows.Forms.Label
	Private WithEvents chPocnuvaSo As New OpstCheckBox
	Private optSoDDV As New OpstRadioButton
	Private optBezDDV As New OpstRadioButton
	Private optNPS As New OpstRadioButton
	Private grboxKoiCeni As New System.Windows.Forms.GroupBox
	Private optMax As New OpstRadioButton
	Private WithEvents optMin As New OpstRadioButton
	Private optOpt As New OpstRadioButton
	Private WithEvents chPod As New OpstCheckBox
	Private WithEvents chNad As New OpstCheckBox
	Private WithEvents chEdnakvo As New OpstCheckBox
	Private grboxOpt As New System.Windows.Forms.GroupBox
	Private lblAnalTreb As New System.Windows.Forms.Label
	Private WithEvents optNe As New OpstRadioButton
	Private WithEvents optAnalTreb As New OpstRadioButton
	Private WithEvents optTreb As New OpstRadioButton
	Private grboxKoeTreb As New System.Windows.Forms.GroupBox
	Private chPogNula As New OpstCheckBox
	Private chPomNula As New OpstCheckBox
	Private chEdnNula As New OpstCheckBox
	Private grboxNaracka As New System.Windows.Forms.GroupBox
	Private optMaxT As New OpstRadioButton
	Private WithEvents optMinT As New OpstRadioButton
	Private optOptT As New OpstRadioButton
	Private grboxOptT As New System.Windows.Forms.GroupBox
	Private WithEvents optKatArt As New OpstRadioButton
	Private WithEvents optOptZalOe As New OpstRadioButton
	Private WithEvents grboxKojaZal As New System.Windows.Forms.GroupBox
	Private WithEvents grboxOrgEd As New System.Windows.Forms.GroupBox
	Private WithEvents grboxStatus As New System.Windows.Forms.GroupBox
	Private lblSifra_KatStatus As New System.Windows.Forms.Label
	Private lblImeSifra_KatStatus As New System.Windows.Forms.Label
	Private WithEvents txtSifra_KatStatus As New TugaSifra("KatStatus", 3, lblImeSifra_KatStatus, Nothing, True)
	Private lblArtPromTekGod As New System.Windows.Forms.Label
	Private WithEvents chArtPromTekGod As New OpstCheckBox
	Private lblPrikaziPromet As New System.Windows.Forms.Label
	Private WithEvents chPrikaziPromet As New OpstCheckBox
	Private lblOd As New System.Windows.Forms.Label
	Private lblDo As New System.Windows.Forms.Label
	Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
	Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
End Class
