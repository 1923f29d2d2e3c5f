Partial Public Class PodgSpecKomNaplata
#Region "PromEkran"
    Private WithEvents MojTabOsnoven As OpstEdenTabPage = New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As OpstEdenTabPage = New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblKto As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblImeKto As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents txtKto As TugaSifra = New TugaSifra("Anal", 10, lblImeKto, Nothing)
    Private lblKtoKontra As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblImeKtoKontra As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents txtKtoKontra As TugaSifra = New TugaSifra("Anal", 10, lblImeKtoKontra, Nothing)
    Private lblKonta As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents lstKonta As OpstChkListBox = New OpstChkListBox
    Private lblPod1 As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents lstPod1 As OpstChkListBox = New OpstChkListBox
    Private lblPod2 As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents lstPod2 As OpstChkListBox = New OpstChkListBox
    Private lblPod3 As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents lstPod3 As OpstChkListBox = New OpstChkListBox
    Private lblPod4 As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents lstPod4 As OpstChkListBox = New OpstChkListBox
    Private lblPod5 As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents lstPod5 As OpstChkListBox = New OpstChkListBox
    Private lblSifra As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblSifraDo As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblImeSifraOd As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblImeSifraDo As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents txtSifraOd As TugaSifra = New TugaSifra("Komint", 6, lblImeSifraOd, Nothing)
    Private WithEvents txtSifraDo As TugaSifra = New TugaSifra("Komint", 6, lblImeSifraDo, Nothing)
    Private lblOd As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblDo As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents txtOd As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As OpstCheckBox = New OpstCheckBox
    Private lblch As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblch1 As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblParBaza As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private chParBaza As OpstCheckBox = New OpstCheckBox
    Private lblPrikZaedno As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private chPrikZaedno As OpstCheckBox = New OpstCheckBox
    Private lblDivizija As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblImeDivizija As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents txtDivizija As TugaSifra = New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)
    Private grboxKonta As System.Windows.Forms.GroupBox = New System.Windows.Forms.GroupBox
    Private grboxKomint As System.Windows.Forms.GroupBox = New System.Windows.Forms.GroupBox
#End Region
#Region "KodZaWindowsFormDesigner"
	
	Private components As System.ComponentModel.IContainer
	
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not components Is Nothing Then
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
#End Region
End Class
