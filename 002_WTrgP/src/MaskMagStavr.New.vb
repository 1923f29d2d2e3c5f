' Defines a form, derived from MaskOpst, that declares its input controls, labels, buttons and
' configuration values as fields and builds them when an instance is created. The configuration
' values are read through TekParam.ZemiStr as text, and several comma-separated lists are split
' into arrays with a Boolean flag derived from each. The constructor passes the BazaMagStavr
' object and AktMoznost to the base form with True. It then sets the form size and name through
' InitializeComponent, keeps the same object in MojDokr and attaches a new CitajVaga in MojaVaga.
Imports TSU.RTlkKlas

Partial Public Class MaskMagStavr
	Inherits MaskOpst

#Region " Windows Form Designer generated code "

	''' <summary>
	''' Owned components are released only on an explicit Dispose call (disposing True), not during
	''' finalization, when other managed objects may already be gone.
	''' </summary>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			' components stays Nothing when the designer added no component, so the check avoids a
			' null reference.
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		' The base form is disposed in both cases so its own resources are always released.
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		'
		'MaskMagStavr
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(656, 365)
		Me.Name = "MaskMagStavr"
	End Sub

#End Region

	Dim MapArtIma As Boolean = False

	Dim lblpTekSost As New Label
	Dim lblTekSost As New Label
	Dim bZaokrSumaDok As Integer = 2
	Dim KonfSirPakuv As Integer = 50
	Private bTekFaktor As Decimal = 0
	''' <summary>
	''' Taken once from ResNasi.ResMatDaj as each instance is built, so every form holds whatever
	''' that call returned at that moment.
	''' </summary>
	Dim resMat As ResN = ResNasi.ResMatDaj
	''' <summary>
	''' WithEvents lets handlers declared with Handles in this class receive its events; plain Dim
	''' controls such as txtDekl cannot be used that way.
	''' </summary>
	Public WithEvents SlobTekst As New TSU.OpstTextMultBox("D")

	Dim bGridAktiven As Boolean = False
	Dim bGridDeklAktiven As Boolean = False
	''' <summary>
	''' One ErrorProvider is shared by txtSifOETros, txtSifDok and txtSifra_kup; txtSifOEPrim and
	''' txtSifra_Pat get Nothing instead.
	''' </summary>
	Dim GreskaProv As New System.Windows.Forms.ErrorProvider
	Dim lblSifOETros As New Label
	Dim lblImeOrgTros As New Label
	Dim lblSifDok As New Label

	Dim lblImeDok As New Label

	Dim lblSum As New Label
	Dim lblImeSum As New Label
	Dim lblSifOEPrim As New Label
	Dim lblImeOrgPrim As New Label
	Dim lblBrDok As New Label
	Dim lblDatDok As New Label
	Dim lblSifra_kup As New Label
	Dim lblImeKup As New Label

	''' <summary>
	''' Field initializers run in textual order, so each label and GreskaProv must be declared above
	''' the box that receives them; moving one below would hand the box Nothing.
	''' </summary>
	Private WithEvents txtSifOETros As New TugaSifra("OrgEd", 3, lblImeOrgTros, GreskaProv)
	Private WithEvents txtSifOEPrim As New TSU.TugaSifra("OrgEd", 3, lblImeOrgPrim, Nothing)
	Private WithEvents txtSifDok As New TSU.TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
	Private WithEvents txtBrDok As New TSU.NumTextBox(True)
	Public WithEvents txtSifra_kup As New TSU.TugaSifra("Komint", 6, lblImeKup, GreskaProv)

	Dim lblSifra_Pat As New Label
	Dim lblImePat As New Label
	Private WithEvents txtSifra_Pat As New TugaSifra("Patnici", 4, lblImePat, Nothing)
	Dim lblBrRabNal As New Label
	Private WithEvents txtBrRabNal As New NumTextBox(True)

	Private WithEvents chAvtPecEtik As New TSU.OpstCheckBox
	Dim lblAvtPecEtik As New Label
	Private WithEvents chAvtPecEtikF9 As New TSU.OpstCheckBox
	Dim lblAvtPecEtikF9 As New Label
	Private WithEvents chCitajVagaF5 As New TSU.OpstCheckBox
	Dim lblCitajVagaF5 As New Label
	Private WithEvents txtDatDok As New TSU.DatumTextBox
	Dim lblIdentif_br As New Label
	Private WithEvents txtIdentif_br As New TSU.OpstTextBox

	Dim grboxOsn As New System.Windows.Forms.GroupBox
	Dim grboxDrugo As New System.Windows.Forms.GroupBox

	''' <summary>
	''' txtImeArt and txtImeSts are created before txtSifArt and txtKatStatus for the same ordering
	''' reason; txtKatStatus uses a different TugaSifra overload with no length argument.
	''' </summary>
	Dim txtImeArt As New OpstTextBox
	Dim txtImeSts As New OpstTextBox
	Private WithEvents txtSifArt As New TSU.TugaSifra("KatArt", 6, txtImeArt, Nothing)
	Private WithEvents txtPakuv As New TSU.NumTextBox("+0")
	Private WithEvents txtKolic As New TSU.NumTextBox
	Private WithEvents txtEdM As New TSU.OpstTextBox
	Private WithEvents txtPloviTekSost As New TSU.OpstTextBox
	Private WithEvents txtLot As New TSU.OpstTextBox
	Private WithEvents txtFaktor As New TSU.NumTextBox
	Private WithEvents txtRokRed As New TSU.OpstTextBox
	Private WithEvents txtLokac As New TSU.OpstTextBox
	Private WithEvents txtLokacPrima As New TSU.OpstTextBox
	Private WithEvents txtKatStatus As New TSU.TugaSifra("KatStatus", txtImeSts, Nothing, True)
	Private WithEvents txtKatPak As New TSU.OpstTextBox
	Private WithEvents txtAltSerBr As New TSU.OpstTextBox
	Private WithEvents txtSpecOzn As New TSU.OpstTextBox
	Private WithEvents txtSifra_Oe_WHM As New TSU.OpstTextBox
	Private WithEvents txtSifra_Oper As New TSU.OpstTextBox
	Private WithEvents txtNarID As New TSU.OpstTextBox
	Dim grboxDodStavki As New System.Windows.Forms.GroupBox

	Dim bPoslLot As String = ""
	Dim pnlStavki As New Panel
	Private WithEvents cmdPrevz As New System.Windows.Forms.Button
	Private WithEvents cmdPrevzDok As New System.Windows.Forms.Button
	Private WithEvents cmdPrevzNar As New System.Windows.Forms.Button
	Private WithEvents cmdOdVaga As New System.Windows.Forms.Button
	Private WithEvents cmdOdScanLista As New System.Windows.Forms.Button
	Private WithEvents chkSiteScanListi As New TSU.OpstCheckBox
	Private WithEvents cmdPrikNar As New System.Windows.Forms.Button
	Dim lblSiteScanListi As New Label
	Private WithEvents cmdPrSporedba As New System.Windows.Forms.Button

	''' <summary>
	''' Every TekParam value here is read once per form instance during field initialization, so
	''' later changes to a parameter are not seen by an open form.
	''' </summary>
	Dim MagOgrPakZaKG As String = TekParam.ZemiStr("MagOgrPakZaKG") 'tekst TRUE/FALSE/T/F/+/- i sl

	Dim MagStTipd As String = TekParam.ZemiStr("MagSt_VoStavr_TipD")
	''' <summary>
	''' Splitting on a comma turns a list such as "A,B" into two elements; UBound is then 1, so the
	''' flag below becomes True.
	''' </summary>
	Dim acMagStTipd() As String = MagStTipd.Split(",")
	''' <summary>
	''' IIf evaluates both branches and returns Object, which is why the result is passed through
	''' Convert.ToBoolean.
	''' </summary>
	Dim MagStTipdIma As Boolean = Convert.ToBoolean(IIf(acMagStTipd Is Nothing OrElse UBound(acMagStTipd) < 0, False, True))

	Private bTipDokZaRabNalSoLot As String = TekParam.ZemiStr("TipDokZaRabNalSoLot")
	Dim acTDRabNalLot() As String = bTipDokZaRabNalSoLot.Split(",")  'sekoja vo ista PROGRAMA, dec/hex
	''' <summary>
	''' Built the same way as MagStTipdIma, from acTDRabNalLot.
	''' </summary>
	Dim TDRabNalLotIma As Boolean = Convert.ToBoolean(IIf(acTDRabNalLot Is Nothing OrElse UBound(acTDRabNalLot) < 0, False, True))

	Dim DefProizOrgTrosok As String = TekParam.ZemiStr("proiz_org_trosok") 'ORG.ED za trosok
	Dim MagSerBr As String = TekParam.ZemiStr("MagSerBr") '"da", "ne" ... pa nesto ni treba..

	Dim bTipDokNePredlLot As String = TekParam.ZemiStr("TipDokNePredlLot")
	Dim acTipDokNePredlLot() As String = bTipDokNePredlLot.Split(",") 'za nove lotovi
	Dim EtikMagPoDekl As String = TekParam.ZemiStr("EtikMagPoDekl")

	Dim bMagStTipDMoraNar As String = TekParam.ZemiStr("MagSt_TipD_MoraNar")
	Dim acMagStTipDMoraNar() As String = bMagStTipDMoraNar.Split(",") 'lista na td koi premineale preku SOR NA 32
	Dim bMagStTipDZemiCeni As String = TekParam.ZemiStr("MagSt_TipD_ZemiCeni")
	Dim acMagStTipDZemiCeni() As String = bMagStTipDZemiCeni.Split(",") 'lista na td koi zemaat cena
	Dim PlanCPriemMagStavr As String = TekParam.ZemiStr("PlanCPriemMagStavr")
	Dim MoraDaImaPlanCena As String = TekParam.ZemiStr("MoraDaImaPlanCena")
	''' <summary>
	''' Only these parameters are trimmed, so comparisons against the untrimmed ones keep any
	''' surrounding spaces.
	''' </summary>
	Dim MaskMagDodajPrevzDok As String = TekParam.ZemiStr("MaskMag_Dodaj_Prevz_Dok").Trim
	Dim MaskMagMozePrevz1Dok As String = TekParam.ZemiStr("MaskMag_Moze_Prevz_1_Dok").Trim
	Dim MaskMagPrevzDokAbs As String = TekParam.ZemiStr("MaskMag_Prevz_Dok_Abs").Trim

	Dim MaskMagPrevzForsLok As String = TekParam.ZemiStr("MaskMag_Prevz_Fors_Lok").Trim
	Dim MaskMagOdmaStavr As String = TekParam.ZemiStr("MaskMag_Odma_Stavr_Tipd").Trim
	Dim MaskMagVnesPatn As String = TekParam.ZemiStr("MaskMag_Vnes_Patn").Trim
	Dim VnesLotIzlWHM10 As String = TekParam.ZemiStr("VnesLotIzlWHM10")
	Dim PredlStsWHM As String = TekParam.ZemiStr("PredlStsWHM")
	Dim PakuvMnoziWHM As String = TekParam.ZemiStr("PakuvMnoziWHM") 'ovoj param konbinira broj na pak, predlaga i multiplicira
	Dim TipD_EdnaLok As String = TekParam.ZemiStr("TipD_EdnaLok").Trim 'parametar koj ne pubutuva lokacija
	Dim KonfForsDanMag As String = TekParam.ZemiStr("Konf_Fors_DanMag") 'konfiguracija na iznosi vo magacin

	'modifikator za prenos
	Dim MagSt_KoiPren_TekCena As String = TekParam.ZemiStr("MagSt_KoiPren_TekCena")
	Dim MagStPrevzNarBezArt As String = TekParam.ZemiStr("MagStPrevzNarBezArt")
	Dim WHMKakovRokProiz As String = TekParam.ZemiStr("WHMKakovRokProiz")
	Dim KopceZaDirPrevzVaga As String = TekParam.ZemiStr("KopceZaDirPrevzVaga") 'magacinski proces za zemaje vaga i podos
	Dim ZabrVnesDokPoPopis As String = TekParam.ZemiStr("ZabrVnesDokPoPopis") 'ne dozvoluvaj prenos na dokumenti od popis
	Dim MagSt_KoiPren_MagCena As String = TekParam.ZemiStr("MagSt_KoiPren_MagCena")
	Dim MagSt_KoiPren_MagCenaKatC As String = TekParam.ZemiStr("MagSt_KoiPren_MagCenaKatC")
	Dim bTipDokPredlNNabCenaVlez As String = TekParam.ZemiStr("TipDokPredlNNabCenaVlez") 'fakt TD na koe da se predloze nabavna vo vleznata cena

	''' <summary>
	''' Not declared WithEvents, so these boxes cannot be wired with Handles clauses.
	''' </summary>
	Private txtDekl As New OpstTextBox  'deklaracija, za bazi
	Private txtDeklOpis As New OpstTextBox  'deklaracija, za bazi
	Private txtMozeIzm As New OpstTextBox

	Private lblIdentifKart As New Label
	Private chIdentifKart As New TSU.OpstCheckBox

	Dim F9_LotKgr As String = TekParam.ZemiStr("F9_LotKgr")

	Private WithEvents txtSSCC As New TSU.OpstTextBox
	Dim lblImeSSCCDokr As New Label
	Private WithEvents lblSSCCDokr As New System.Windows.Forms.Label

#Region " Code "

	''' <summary>
	''' VB runs the field initializers above right after MyBase.new returns, so every control and
	''' parameter field already exists when InitializeComponent runs; the base constructor itself
	''' runs before any of them are set.
	''' </summary>
	Public Sub New(ByVal LokObj As WTrgP.BazaMagStavr, ByVal AktMoznost As String)
		MyBase.new(LokObj, True, AktMoznost)

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
		MojDokr = LokObj
		' Each form instance gets its own CitajVaga, created after MojDokr is assigned.
		MojaVaga = New CitajVaga
	End Sub

#End Region

End Class
