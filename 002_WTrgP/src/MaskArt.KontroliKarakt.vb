' Holds the controls of MaskArt, a partial class deriving from MaskOpst, as private WithEvents
' fields, so a method of the class that names one of them in a Handles clause is attached to that
' control's events. Assigning a new instance to a field moves those handlers onto it, and setting
' the field to Nothing detaches them.
Partial Public Class MaskArt
	Inherits MaskOpst

#Region "Components"

	''' <summary>
	''' Each field is Nothing until it is assigned, so no Handles method on it runs before then;
	''' being Private, it is reachable only from code within MaskArt's own parts.
	''' </summary>
	Private WithEvents lstDrugo1 As OpstTugaComboBox
	Private WithEvents txtOEM As OpstTextBox

	Private WithEvents lstDrugo2 As OpstTugaComboBox
	Private WithEvents lstDrugo3 As OpstTugaComboBox
	Private WithEvents lstDrugo4 As OpstTugaComboBox
	Private WithEvents lstDrugo5 As OpstTugaComboBox
	Private WithEvents lstOEM As NasLstEd
	Private WithEvents lstDrugo6 As OpstTugaComboBox
	Private WithEvents lstDrugo7 As OpstTugaComboBox
	Private WithEvents txtSirinaPak As NumTextBox
	Private WithEvents txtKarakt As OpstTextBox


	Private WithEvents txtImeKarakt As OpstTextBox
	Private WithEvents txtSifra_Karakt As OpstTextBox
	Private WithEvents txtVisinaPak As NumTextBox
	Private WithEvents lstKarakt As NasLstEd
	Private WithEvents lstSifTar As OpstTugaComboBox
	Private WithEvents txtDolzinaPal As NumTextBox
	Private WithEvents txtCarBr As TugaSifra
	Private WithEvents lstDivizija As OpstTugaComboBox
	Private WithEvents txtSirinaPal As NumTextBox
	''' <summary>
	''' MojTabKarakt, MojTabPodelba, MojTabDrugiPod and MojTabOsnPod are the four OpstEdenTabPage
	''' fields of this class.
	''' </summary>
	Private WithEvents MojTabKarakt As OpstEdenTabPage
	Private WithEvents MojTabPodelba As OpstEdenTabPage
	Private WithEvents txtImeArt2 As OpstTextBox
	Private WithEvents txtVisinaPal As NumTextBox
	Private WithEvents txtAltSifra As OpstTextBox
	Private WithEvents MojTabDrugiPod As OpstEdenTabPage
	Private WithEvents txtAltIme As OpstTextBox
	Private WithEvents txtAltIme2 As OpstTextBox
	Private WithEvents MojTabOsnPod As OpstEdenTabPage
	Private WithEvents txtPDA_Ime As OpstTextBox
	Private WithEvents txtProizvoditel As TugaSifra
	''' <summary>
	''' These two Buttons are the only fields typed directly from System.Windows.Forms.
	''' </summary>
	Private WithEvents cmdPromRefBroj As System.Windows.Forms.Button
	Private WithEvents cmdArtStrana As System.Windows.Forms.Button
	Private WithEvents lstSifBrand As OpstTugaComboBox
	Private WithEvents txtAmbalaza As OpstTextBox
	Private WithEvents txtRefTend As StrTextBox
	Private WithEvents txtSifPodg As TugaSifra
	Private WithEvents txtImakomerc As NumTextBox
	Private WithEvents txtImaPaleti As NumTextBox
	Private WithEvents txtTezina As NumTextBox
	Private WithEvents txtIme As StrTextBox
	Private WithEvents txtBruto As NumTextBox
	Private WithEvents txtProcAlkoh As NumTextBox
	Private WithEvents lstSifPodg As OpstTugaComboBox
	Private WithEvents txtDaliSurov As StrTextBox
	Private WithEvents txtMultiFaktor As NumTextBox
	Private WithEvents lstSifHier As OpstTugaComboBox

#End Region

End Class
