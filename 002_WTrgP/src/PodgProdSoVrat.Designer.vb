Option Strict Off
Option Explicit On

Partial Public Class PodgProdSoVrat
	Inherits PodgOpst

	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	Private components As System.ComponentModel.IContainer

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(656, 365)
		Me.Name = "PodgProdSoVrat"
	End Sub

	Private WithEvents MojTabOsnoven As OpstEdenTabPage
	Private WithEvents MojTabPrv As OpstEdenTabPage
	Private WithEvents MojTabVtor As OpstEdenTabPage
	Private WithEvents MojTabTret As OpstEdenTabPage
	Private WithEvents MojTabPatnik As OpstEdenTabPage
	Private WithEvents MojTabBrand As OpstEdenTabPage
	Private WithEvents MojTabPodelba As OpstEdenTabPage

	Private WithEvents optPoKomint As OpstRadioButton
	Private WithEvents optPoArt As OpstRadioButton
	Private WithEvents optPoBrend As OpstRadioButton
	Private WithEvents optPoZbirenBrend As OpstRadioButton
	Private WithEvents optPoGrupi As OpstRadioButton
	Private WithEvents optPoPodgr As OpstRadioButton
	Private WithEvents optPoPodelba4Art As OpstRadioButton

	Private lblOrgEd As Label
	Private lblImeOrgEd As Label
	Private WithEvents txtOrgEd As TugaSifra

	Private lblGOrgEd As Label
	Private lblGImeOrgEd As Label
	Private WithEvents txtGOrgEd As TugaSifra

	Private lblLstOE As Label
	Private lstOrgEd As OpstChkListBox


	Private lblLstPatnici As Label
	Private lstPatnici As OpstChkListBox

	Private lblTipDokProd As Label
	Private lstTipDokProd As OpstChkListBox

	Private lblOd As Label
	Private lblDo As Label
	Private WithEvents txtOd As DatumTextBox
	Private WithEvents txtDo As DatumTextBox

	Private chSite As OpstCheckBox
	Private WithEvents chSiteObj As OpstCheckBox
	Private lblch As Label

	Private grpRadio As GroupBox
	Private lblPodr As Label
	Private WithEvents lstPodr As OpstListBox
	Private txtZapisi As NumTextBox
	Private lblDijagram As Label
	Private chDijagram As OpstCheckBox


	Private lblArt As Label
	Private lblImeArt As Label
	Private WithEvents txtArtOd As TugaSifra
	Private lblArtDo As Label
	Private lblImeArtDo As Label
	Private WithEvents txtArtDo As TugaSifra

	Private lblchObj As Label

	Private lblKom As Label
	Private lblImeKom As Label
	Private WithEvents txtKom As TugaSifra

	Private lblGr As Label
	Private lblImeGr As Label
	Private WithEvents txtGr As TugaSifra

	Private lblPodg As Label
	Private lblImePodg As Label
	Private WithEvents txtPodg As TugaSifra


	Private lblLok As Label
	Private WithEvents txtLok As OpstTextBox
	Private lblSifra As Label
	Private lblImeSifra As Label

	Private lblImeSifraOd As Label
	Private WithEvents txtSifraOd As TugaSifra
	Private WithEvents txtSifraDo As TugaSifra


	Private lblBrands As Label
	Private lblImeBrand As Label
	Private WithEvents txtBrandOd As TugaSifra
	Private lblPrikTezina As Label
	Private lblSifZbiren As Label
	Private lblImeSifZbiren As Label
	Private WithEvents txtSifZbiren As TugaSifra

	Private WithEvents chPoObj As OpstCheckBox
	Private lblPoObj As Label

	Private lblImeDr1 As Label
	Private lblImeDr2 As Label
	Private lblImeDr3 As Label
	Private lblImeDr4 As Label
	Private lblImeDr5 As Label

	Private lblDr1 As Label
	Private lblDr2 As Label
	Private lblDr3 As Label
	Private lblDr4 As Label
	Private lblDr5 As Label

	Private WithEvents txtDrugo1 As TugaSifra
	Private WithEvents txtDrugo2 As TugaSifra
	Private WithEvents txtDrugo3 As TugaSifra
	Private WithEvents txtDrugo4 As TugaSifra
	Private WithEvents txtDrugo5 As TugaSifra

	Private optSoDDV, optBezDDV As OpstRadioButton
	Private lblCeni As Label
	Private grboxSelect As GroupBox
	Private grboxKoiCeni As GroupBox
	Private grboxPodArt As GroupBox
	Private grboxArt As GroupBox
	Private lblPat As Label
	Private lblImePat As Label
	Private WithEvents txtPat As TugaSifra

	Private chPatnikOdDokr As OpstCheckBox
	Private lblPatnikOd As Label
	Private WithEvents chPoArt As OpstCheckBox
	Private lblPoArt As Label
	Private lblGrPat As Label
	Private lblImeGrPat As Label
	Private txtGrPat As TugaSifra

	Private lblLstGr As Label
	Private lstGr As OpstChkListBox

	Private lblLstPodgr As Label
	Private lstPodgr As OpstChkListBox
	Private lblTipKomint As Label
	Private lblImeTimKomint As Label
	Private txtTipKomint As TugaSifra
	Private lblGrad As Label
	Private lblImeGrad As Label
	Private txtGrad As TugaSifra
	Private lblKgNad As Label
	Private lblProcKgNad As Label
	Private txtKgNad As NumTextBox
	Private txtProcKgNad As NumTextBox
	Private lblSifra_Obj As Label
	Private WithEvents lstObj As OpstSifComboBox

End Class
