Partial Class PodgProdSporedba
	Inherits PodgOpst

#Region " Windows Form Designer generated code "
	
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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
		'
		'MaskTarifi
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(656, 365)
		Me.Name = "MaskTarifi"
		
	End Sub
#End Region

#Region "VARIJABLI I KONTROLI"

    Private GreskaProv As New ErrorProvider
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
	Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)
	Private WithEvents MojTabArt As New OpstEdenTabPage("", TipoviEkrani.Podg)
	Private WithEvents MojTabGrp As New OpstEdenTabPage("", TipoviEkrani.Podg)
	
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
	Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblOd As New Label
    Private lblDo As New Label
	Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblArt As New Label
	Private lblImeArt As New Label
	Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
	Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblDob As New Label
    Private lblImeDob As New Label
	Private WithEvents txtDob As New TugaSifra("Komint", 6, lblImeDob, Nothing)
    Private lblKlkGodNazad As New Label
    Private lblKlkGodNOpis As New Label
    Private WithEvents txtKlkGodNazad As New NumTextBox
    Private lblBrDec As New Label
    Private lblBrDecOpis As New Label
    Private WithEvents txtBrDec As New NumTextBox("+0")
    Private lblGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New Label
    Private lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)

    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox
    Private grboxArt As New GroupBox
	Private grboxChk As New System.Windows.Forms.GroupBox
	Private lblTipDokProd As New System.Windows.Forms.Label
	Private lstTipDokProd As New OpstChkListBox
	Private lblPod1 As New System.Windows.Forms.Label
	Private lblImePod1 As New System.Windows.Forms.Label
	Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
	Private lblPod2 As New System.Windows.Forms.Label
	Private lblImePod2 As New System.Windows.Forms.Label
	Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
	Private lblPod3 As New System.Windows.Forms.Label
	Private lblImePod3 As New System.Windows.Forms.Label
	Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
	Private lblPod4 As New System.Windows.Forms.Label
	Private lblImePod4 As New System.Windows.Forms.Label
	Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
	Private lblPod5 As New System.Windows.Forms.Label
	Private lblImePod5 As New System.Windows.Forms.Label
	Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
	Private lblPod6 As New System.Windows.Forms.Label
	Private lblImePod6 As New System.Windows.Forms.Label
	Private WithEvents txtPod6 As New TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)
	Private lblPod7 As New System.Windows.Forms.Label
	Private lblImePod7 As New System.Windows.Forms.Label
	Private WithEvents txtPod7 As New TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)
	Private lblImeDr1 As New System.Windows.Forms.Label
	Private lblImeDr2 As New System.Windows.Forms.Label
	Private lblImeDr3 As New System.Windows.Forms.Label
	Private lblImeDr4 As New System.Windows.Forms.Label
	Private lblImeDr5 As New System.Windows.Forms.Label
	Private lblImeDr6 As New System.Windows.Forms.Label
	Private lblImeDr7 As New System.Windows.Forms.Label
	Private lblDr1 As New System.Windows.Forms.Label
	Private lblDr2 As New System.Windows.Forms.Label
	Private lblDr3 As New System.Windows.Forms.Label
	Private lblDr4 As New System.Windows.Forms.Label
	Private lblDr5 As New System.Windows.Forms.Label
	Private lblDr6 As New System.Windows.Forms.Label
	Private lblDr7 As New System.Windows.Forms.Label
	Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
	Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
	Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
	Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
	Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
	Private WithEvents txtDrugo6 As New TugaSifra("Drugo6", 4, lblImeDr6, GreskaProv, True)
	Private WithEvents txtDrugo7 As New TugaSifra("Drugo7", 4, lblImeDr7, GreskaProv, True)
	Private lblGradovi As New Label
	Private lstGradovi As New OpstChkListBox
	Private lblReg As New Label
	Private lstReg As New OpstChkListBox
	Private lblBrand As New Label
	Private lblImeBrand As New Label
	Private WithEvents txtBrand As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
	Private lblZBrand As New Label
	Private lblImeZBrand As New Label
	Private WithEvents txtZBrand As New TugaSifra("DrgPodel1", 4, lblImeZBrand, Nothing, True)
	Private lblPatnik As New Label
	Private lblImePat As New Label
	Private WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
	Private lblIstTek As New Label
	Private lblOpisIstTek As New Label
	Private WithEvents txtIstTek As New StrTextBox(1, "TI", False, GreskaProv)
	Private lblTipKup As New Label
	Private lblImeKup As New Label
	Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)
	Private lblSifraTip As New Label
	Private lblImeSifraTip As New Label
	Private WithEvents txtSifraTip As New TugaSifra("TipKomint", 3, lblImeSifraTip, True, Nothing)
	Private lblNivo As New Label
	Private lblImeNivo As New Label
	Private WithEvents txtNivo As New TugaSifra("Nivo", 2, lblImeNivo, True, Nothing)
	Private optKolic As New OpstRadioButton
	Private optBrendKol As New OpstRadioButton
	Private optTezina As New OpstRadioButton
    Private optPakuv As New OpstRadioButton
    Private optHL As New OpstRadioButton
    Private optAPod45 As New OpstRadioButton
	Private optVredn As New OpstRadioButton
	Private grboxOpt As New System.Windows.Forms.GroupBox
	Private grboxPrv As New System.Windows.Forms.GroupBox
	Private optZPodg As New OpstRadioButton
	Private optZBrend As New OpstRadioButton
    Private optAPod1 As New OpstRadioButton
	Private optZMesec As New OpstRadioButton
	Private optZDen As New OpstRadioButton
	Private optZArt As New OpstRadioButton
	Private optZOrged As New OpstRadioButton
	Private WithEvents optKupuvac As New OpstRadioButton
	Private WithEvents optObjekt As New OpstRadioButton
	Private optRegion As New OpstRadioButton
	Private optDobavuvac As New OpstRadioButton
	Private optAPod3 As New OpstRadioButton
	Private optPatnik As New OpstRadioButton
	Private optObjPatnik As New OpstRadioButton
	Private optKPod1 As New OpstRadioButton
	Private optAPod2 As New OpstRadioButton
	Private optAPod5 As New OpstRadioButton
	Private optAPod6 As New OpstRadioButton
	Private optAPod7 As New OpstRadioButton
	Private optKPod2 As New OpstRadioButton
	Private optKPod3 As New OpstRadioButton
	Private optKPod4 As New OpstRadioButton
	Private optKPod5 As New OpstRadioButton
	Private optKPod6 As New OpstRadioButton
	Private optKPod7 As New OpstRadioButton
	Private optTipKup As New OpstRadioButton
	Private optTipKomint As New OpstRadioButton
	Private optVPO As New OpstRadioButton
	Private grboxGrpBy As New System.Windows.Forms.GroupBox
	Private lblDijagram As New System.Windows.Forms.Label
	Private chDijagram As New OpstCheckBox
    Private lblSpored As New System.Windows.Forms.Label
    Private WithEvents optSpored As New OpstRadioButton
    Private lblMesecen As New System.Windows.Forms.Label
    Private WithEvents optMesecen As New OpstRadioButton
    Private lblPoPod5 As New System.Windows.Forms.Label
	Private WithEvents optPoPod5 As New OpstRadioButton
    Private lblPoGrad As New System.Windows.Forms.Label
	Private WithEvents optPoGrad As New OpstRadioButton
	Private lblSporGrupi As New Label
	Private WithEvents optSporGrupi As New OpstRadioButton
	Private lblSifZa As New Label
	Private lblImeSifZa As New Label
	Private WithEvents txtSifZa As New StrTextBox(1, "21", False, GreskaProv)
	Private lblKontraKomint As New Label
	Private chKontraKomint As New OpstCheckBox
    Private grboxPodArt As New System.Windows.Forms.GroupBox
    Private grboxPodKom As New System.Windows.Forms.GroupBox
    Private lblGrKup As New System.Windows.Forms.Label
	Private WithEvents btnGrKup As New System.Windows.Forms.Button
	Private WithEvents wPopUpKomint As New NasPanelPopUpGrKomObj(5, 100, Nothing, Nothing, True, "M")
    Private lblGrArt As New System.Windows.Forms.Label
    Private WithEvents btnGrArt As New System.Windows.Forms.Button
	Private WithEvents wPopUpArt As New NasPanelPopUpGrArt(5, 100, Nothing, Nothing, True)
    Private pnlGrArtKup As New System.Windows.Forms.Panel
	Private lblGrPat As New System.Windows.Forms.Label
	Private lblImeGrPat As New System.Windows.Forms.Label
	Private WithEvents txtGrPat As New TugaSifra("GrPat", 6, lblImeGrPat, Nothing)
	Private chTop150 As New OpstCheckBox
#End Region

End Class
