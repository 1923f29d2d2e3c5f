' A data-entry form built on MaskOpst that edits one BazaOblast object through a key field, a name
' box and, under some settings, an Asortiman picker. The constructor keeps the object and creates
' the Kluc key field tied to the base form's first, previous, next and last buttons. Values flow
' from the object into the controls in MojaOblast_DodeliOdObj, which runs on the object's
' DodeliOdObj event and also directly from OdPocetok after Odnovo. Values flow back through each
' control's Validated handler.
Option Strict Off
Option Explicit On

Public Class MaskOblast
	Inherits MaskOpst
	
	Private WithEvents MojaOblast As BazaOblast
	
	Private WithEvents txtSifra As Kluc
	
	
	Private GreskaProv As New ErrorProvider
	
	Private grboxOsn As New GroupBox
	
	Private lblIme As New Label
	Private WithEvents txtIme As New StrTextBox(100, "", False, GreskaProv)
	
	Private lblSifra_Asort As New Label
	Private WithEvents lstSifra_Asort As New OpstTugaComboBox("Asortiman", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
	Private lblSifra As New Label
	
	Sub New(ByVal LokObj As BazaOblast, ByVal AktMoznost As String)
		MyBase.New(LokObj, AktMoznost)
		
		
		'Tuka manuelno go zema ova property vo "staroto" stanje
		'Narednava 2 linija treba da ostane vo ovaa forma!!!
		InitializeComponent()
		
		'inicijaliziranje na objektot za softwerot
		MojaOblast = LokObj
		
		' Created only after MojaOblast is assigned, because the key field receives that object.
		txtSifra = New Kluc("Oblast", 10, MojaOblast, False, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
		
	End Sub
	
	Protected Overrides Sub NacrtajEkran()
		GreskaProv.ContainerControl = Me
		
		OpstiPodatociForma("meni-gr", 550, TekProm.fontTekNum, 9)
		SetirajParamForma(TipoviMaski.Mala)
		
		NovGroup(grboxOsn)
		DodPole(AltIm.NajdiOpcImeMaska("p-sifra_oblast"), 8, lblSifra, txtSifra)
		DodPole(AltIm.NajdiOpcImeMaska("p-ime_oblast"), 30, lblIme, txtIme)
		txtIme.Font = TekProm.FontMaskiUnicode
		' The picker is placed only when HierAsortKolku is 0 or at least 5. With 3, for example,
		' it is left off the form, though DodeliOdObj still fills it.
		If TekParam.HierAsortKolku = 0 OrElse TekParam.HierAsortKolku >= 5 Then
			DodPole(AltIm.NajdiOpcImeMaska("p-asortiman"), 20, lblSifra_Asort, lstSifra_Asort)
			lstSifra_Asort.Font = TekProm.FontMaskiUnicode
		End If
		ZavrsiGroup(624)
	End Sub
	
	Protected Overrides Sub DrugoLoad()
		Me.ActiveControl = txtSifra
	End Sub
	
	Protected Overrides Sub OdPocetok()
		
		' Odnovo resets the object first. The handler is then called by hand so the controls show
		' the reset values.
		MojaOblast.Odnovo()
		
		MojaOblast_DodeliOdObj()
		' Focus moves to the key field only when it can take it.
		If txtSifra.Visible And txtSifra.Enabled Then
			Me.ActiveControl = txtSifra
		End If
	End Sub
	
	Protected Overrides Function TocnaVisina() As Integer
		Return 300
	End Function
	
	Private Sub MojaOblast_DodeliOdObj() Handles MojaOblast.DodeliOdObj
		With MojaOblast
			txtSifra.Text = .Sifra_Oblast
			txtIme.Text = .Ime_Oblast
			
			lstSifra_Asort.NajdiPrikazi(.Sifra_Asort, .Ime_Asort)
		End With
	End Sub
	
	Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
		' The name is trimmed before it is stored.
		MojaOblast.Ime_Oblast = txtIme.Text.Trim
	End Sub
	
	Private Sub lstSifra_Asort_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSifra_Asort.Validated
		' Stores the selected code, not the displayed text.
		MojaOblast.Sifra_Asort = lstSifra_Asort.SelektiranaSifra().Trim
	End Sub
	
	Protected Overrides Sub CistPregled()
		IzvMatic.PregOblasti("G")
	End Sub
	Protected Overrides Function DefMeniLevo() As String()
		' A default list of three entries. It is replaced in full, not extended, when DM5 is "D".
		DefMeniLevo = New String() {"a-preggr", "a-podgr", "a-pregpgr"}
		
		If TekParam.DM5 = "D" Then
			DefMeniLevo = New String() {"a-podgr", "a-grupi", "a-podoblast", "a-oblast", "a-asortiman", "-", "a-drgpodel", "a-drgpodel1", "-", "a-layoutunit"}
		End If
	End Function
End Class
