' A data-entry form built on MaskOpst that edits one BazaOperac object: a six-character Kluc key,
' a name and an OperacGr code whose name is shown in a label. The constructor keeps the object and
' builds the key field wired to the base form's navigation buttons. MojOperac_DodeliOdObj copies
' the object's fields into the controls, both on the object's DodeliOdObj event and after
' OdPocetok calls Odnovo. The Validated handlers write the name and group code back.
Option Strict Off
Option Explicit On

Public Class MaskOperac
	Inherits MaskOpst
	
	Private WithEvents txtSifra As Kluc
	
	'Postoi aktiven grid so stavki
	Dim bGridAktiven As Boolean = False
	
	Private WithEvents MojOperac As BazaOperac
	
	Private GreskaProv As New ErrorProvider
	
	Private lblSifra As New Label
	Private lblIme As New Label
	Private WithEvents txtIme As New StrTextBox(30, "", False, GreskaProv)
	
	Private lblSifOperGr As New Label
	Private lblImeOperGr As New Label
	Private WithEvents txtSifOperGr As New TugaSifra("OperacGr", 6, lblImeOperGr, GreskaProv)
	
	Private grboxOsn As New GroupBox
	
	Sub New(ByVal LokObj As BazaOperac, ByVal AktMoznost As String)
		MyBase.New(LokObj, AktMoznost)
		
		
		'Tuka go vrakjam vo staroto stanje
		'Narednava 2 linija treba da ostane vo ovaa forma!!!
		InitializeComponent()
		
		'inicijaliziranje na objektot za softwerot
		MojOperac = LokObj
		
		' Created after MojOperac is set, because the key field receives that object.
		txtSifra = New Kluc("Operac", 6, MojOperac, True, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
		
	End Sub
	
	Protected Overrides Sub NacrtajEkran()
		Dim MojFont As New Font(TekProm.fontTekNum, 10)
		
		GreskaProv.ContainerControl = Me
		
		OpstiPodatociForma("p-gr_Diviz", 550, TekProm.fontTekNum, 9)
		SetirajParamForma(TipoviMaski.Gusta)
		
		NovGroup(grboxOsn)
		DodPole("Sifra", 10, lblSifra, txtSifra)
		DodPole("Ime", 30, lblIme, txtIme)
		' lblImeOperGr was passed to txtSifOperGr's constructor and sits beside it as its
		' description.
		DodPoleOpis("sif-opergr", 6, lblSifOperGr, txtSifOperGr, lblImeOperGr, 10)
		ZavrsiGroup(624)
		
	End Sub
	
	Protected Overrides Sub DrugoLoad()
		
		Me.ActiveControl = txtSifra
	End Sub
	
	'Pri vleze vo postoranecite maski
	Protected Overrides Function TocnaVisina() As Integer
		Return 300
	End Function
	
	Protected Overrides Sub OdPocetok()
		' The object is reset first, then the handler is called directly so the controls show the
		' reset values.
		MojOperac.Odnovo()
		
		MojOperac_DodeliOdObj()
		' Focus moves to the key field only if it is visible and enabled.
		If txtSifra.Visible And txtSifra.Enabled Then
			Me.ActiveControl = txtSifra
		End If
	End Sub
	
	Private Sub MojOperac_DodeliOdObj() Handles MojOperac.DodeliOdObj
		With MojOperac
			txtSifra.Text = .Sif_Oper
			txtIme.Text = .ImeOper
			txtSifOperGr.Text = .Sif_OperGr
		End With
	End Sub
	
	Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
		' The name is stored as typed, without trimming.
		MojOperac.ImeOper = txtIme.Text
	End Sub
	
	Private Sub txtSifOperGr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOperGr.Validated
		MojOperac.Sif_OperGr = txtSifOperGr.Text
	End Sub
	
	''' <summary>
	''' Preview navigation is always allowed on this form.
	''' </summary>
	Protected Overrides Function MozePreviewNavig() As Boolean
		Return True
	End Function
	
	Protected Overrides Sub CistPregled()
		' Passes "G" to IzvMatic.PreglOperac.
		IzvMatic.PreglOperac("G")
	End Sub
	
End Class
