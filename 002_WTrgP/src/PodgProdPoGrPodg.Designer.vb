Option Strict Off
Option Explicit On 
Partial Public Class PodgProdPoGrPodg
	Private WithEvents txtPodg As TugaSifra
	Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
	Private WithEvents txtArtOd As TugaSifra
	Private WithEvents txtSifraOd As TugaSifra
	Private WithEvents txtKolkuMesta As StrTextBox
	Private WithEvents chSkraten As OpstCheckBox
	Private WithEvents lstPodg As OpstChkListBox
	Private WithEvents txtLok As OpstTextBox
	Private WithEvents txtDo As DatumTextBox
	Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
	Private WithEvents txtOd As DatumTextBox
	Private WithEvents txtArtDo As TugaSifra
	Private WithEvents lstGrupa As OpstChkListBox
	Private WithEvents chPrikBrand As OpstCheckBox
	Private WithEvents txtOrgEd As TugaSifra
	Private WithEvents lstBrand As OpstChkListBox
	Private WithEvents lstOrgEd As OpstChkListBox
	Private WithEvents txtGOrgEd As TugaSifra
	Private WithEvents chPrikArt As OpstCheckBox
	Private WithEvents chPocnuvaSo As OpstCheckBox
	Private lblOrgEd As System.Windows.Forms.Label
	Private lblImeOrgEd As System.Windows.Forms.Label
	Private lblGOrgEd As System.Windows.Forms.Label
	Private lblGImeOrgEd As System.Windows.Forms.Label
	Private lblLstOE As System.Windows.Forms.Label
	Private lblArt As System.Windows.Forms.Label
	Private lblImeArt As System.Windows.Forms.Label
	Private lblArtDo As System.Windows.Forms.Label
	Private lblImeArtDo As System.Windows.Forms.Label
	Private lblSifra As System.Windows.Forms.Label
	Private lblImeSifra As System.Windows.Forms.Label
	Private lblOd As System.Windows.Forms.Label
	Private lblDo As System.Windows.Forms.Label
	Private chSite As OpstCheckBox
	Private lblch As System.Windows.Forms.Label
	Private lblBrand As System.Windows.Forms.Label
	Private lblGrupa As System.Windows.Forms.Label
	Private lblPodg As System.Windows.Forms.Label
	Private lblPodg1 As System.Windows.Forms.Label
	Private lblImePodg As System.Windows.Forms.Label
	Private lblKolkuMesta As System.Windows.Forms.Label
	Private lblOpisKolkuMesta As System.Windows.Forms.Label
	Private lblPocnuvaSo As System.Windows.Forms.Label
	Private lblLok As System.Windows.Forms.Label
	Private lblDanok As System.Windows.Forms.Label
	Private chDanok As OpstCheckBox
	Private lblPrikArt As System.Windows.Forms.Label
	Private lblPrikBrand As System.Windows.Forms.Label
	Private lblSkraten As System.Windows.Forms.Label
	Private lblTipDokProd As System.Windows.Forms.Label
	Private lstTipDokProd As OpstChkListBox
	Private grboxArtikl As System.Windows.Forms.GroupBox
	Private grboxOrgEd As System.Windows.Forms.GroupBox
	
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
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
End Class
