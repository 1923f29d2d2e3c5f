' A form that edits a BazaOgrArt object: a SYSUSERS group code plus a grid of rows with a Podgrupi
' code, its name and a one-letter mozeprom flag. MojOgrArt_DodeliOdObj copies the object's Stavki
' array into the local Stavki and fills the grid from it. On acceptance, DrugoProveriAkc calls
' ProveriStavki, which rebuilds Stavki from the grid and assigns it back to the object. The Enter
' handlers track whether focus is in the grid editors or in the group field, and MozePreviewNavig
' reads that flag.
Option Strict Off
Option Explicit On

Public Class MaskOgrArt
	Inherits MaskOpst

	'Postoi aktiven grid so stavki
	Dim bGridAktiven As Boolean = False

	Private WithEvents MojOgrArt As BazaOgrArt

	Private grboxOsn As New GroupBox

	Private GreskaProv As New ErrorProvider
	Private lblImeGrKor As New Label
	Private WithEvents txtGrupa As New TugaSifra("SYSUSERS", 20, lblImeGrKor, True, GreskaProv)
	Private lblGrupa As New Label

	Private WithEvents lstStavki As NasLstEd
	Private txtImePodg As New OpstTextBox
	Private lblSifra_GrKor As New Label
	Private lblImePodg As New Label
	Private WithEvents txtSifraPodg As New TugaSifra("Podgrupi", 6, txtImePodg, GreskaProv, False)
	''' <summary>
	''' Takes one character from the set "ND".
	''' </summary>
	Private WithEvents txtMozeProm As New StrTextBox(1, "ND", True, Nothing)

	Private txtTipKup As TugaSifra

	'Definiram Array vo ova svojstvo
	Private Stavki() As BazaOgrArt.StavkiOgrArt

	Sub New(ByVal LokObj As BazaOgrArt, ByVal AktMoznost As String)
		MyBase.New(LokObj, False, AktMoznost)

		'Tuka go stavam vo staroto stanje
		'Narednava 2 linija treba da ostane vo ovaa forma!!!
		InitializeComponent()

		'inicijaliziranje na objektot za softwerot
		MojOgrArt = LokObj

	End Sub

	Protected Overrides Sub NacrtajEkran()
		Dim MojFont As New Font(TekProm.fontTekNum, 11)
		Dim MojFontGrid As New Font(TekProm.fontTek, 12)

		Dim StringAzOpis As String = ""

		GreskaProv.ContainerControl = Me

		OpstiPodatociForma("meni-ceni-podg", 570, TekProm.fontTekNum, 9)
		SetirajParamForma(TipoviMaski.Gusta)

		NovGroup(grboxOsn)
		DodPoleOpis("priv-grupa-korisnik", 17, lblGrupa, txtGrupa, lblImeGrKor, 20)
		ZavrsiGroup(624)


		'Zatoa sto postoi KOMPLIKACIJA izmedju promenlivite
		'lblSifra_GrKor i txtImeGrKor
		NovBezGroup()

		' The grid has a fixed position and size and takes the two fonts built above.
		lstStavki = New NasLstEd("", 30, 70, 460, 400, Nothing, True, MojFont, MojFontGrid)
		'Edno rwsenie zosto dozvoluvam cel da ne gi vnese celite redici
		'celite kolku sto se staveni
		With lstStavki
			.PocniCrtanje()
			.SpecFontKoloni = True

			' Each column is bound to an editor control. txtImePodg, used for the name column, is
			' also handed to txtSifraPodg's constructor.
			.DodajKolona("sifpod", resTek.GetStrRob("Podgrupa"), txtSifraPodg, 90, False, Nothing)
			.DodajKolona("imepod", resTek.GetStrRob("Ime"), txtImePodg, 180, True, Nothing)
			.DodajKolona("mozeprom", resTek.GetStrRob("m-mozeprom"), txtMozeProm, 120, False, Nothing)

			' Appends a row with no values after the columns are defined.
			.DodajRedica()
			.ZavrsiCrtanje()

			' OdiVoNovRed always returns True, so moving to a new row is never refused.
			.PostaviCallBackRutini(AddressOf OdiVoNovRed)
			DodajHandleri()

			.Pocni()
		End With


		'Addiranje na kontrolite vo forma:
		Me.Controls.AddRange(New System.Windows.Forms.Control() {lstStavki, txtSifraPodg, txtImePodg, txtMozeProm})
		ZavrsiNovBezGroup()

		txtGrupa.DelOdKluc = True
	End Sub

	Private Sub DodajHandleri()
		AddHandler txtGrupa.Enter, AddressOf Pole_Enter
		AddHandler txtSifraPodg.Enter, AddressOf Pole_Enter1
		AddHandler txtMozeProm.Enter, AddressOf Pole_Enter1

	End Sub


	Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
		bGridAktiven = False
	End Sub

	Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
		bGridAktiven = True
	End Sub

	Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
		'Ovde se proveruva dali moze da se odi vo  nov red
		Return True
	End Function


	Protected Overrides Sub DrugoLoad()
		Me.ActiveControl = txtGrupa
	End Sub

	Protected Overrides Sub OdPocetok()

		MojOgrArt.Odnovo()

		MojOgrArt_DodeliOdObj()
		If txtGrupa.Visible And txtGrupa.Enabled Then
			Me.ActiveControl = txtGrupa
		End If
	End Sub

	Private Sub MojOgrArt_DodeliOdObj() Handles MojOgrArt.DodeliOdObj
		' Starts at -1 so the fill loop runs zero times when the object has no Stavki.
		Dim intBrojac As Integer = -1
		Dim i As Integer
		Dim Zapisi() As String

		With MojOgrArt
			If Not .Stavki Is Nothing Then
				' Copies every element. For example, UBound 2 gives ReDim Stavki(2) and a copy of
				' 3 elements.
				intBrojac = UBound(.Stavki)
				ReDim Stavki(intBrojac)
				Array.Copy(.Stavki, Stavki, intBrojac + 1)
			Else
				Stavki = Nothing
			End If
		End With

		lstStavki.PocniCrtanje()

		lstStavki.BrisiLista()

		For i = 0 To intBrojac
			' One string per column, in the order the columns were added.
			ReDim Zapisi(2)
			Zapisi(0) = Stavki(i).Sifra
			Zapisi(1) = Stavki(i).Ime
			Zapisi(2) = Stavki(i).Promena
			lstStavki.DodajRedica(Zapisi)
		Next

		' A row with no values follows the data rows, as when the grid was first drawn.
		lstStavki.DodajRedica()

		lstStavki.ZavrsiCrtanjeBezFokus()
		lstStavki.PocniBezFokus()
	End Sub

	Protected Overrides Function DrugoProveriAkc() As Boolean
		Return ProveriStavki()
	End Function

	''' <summary>
	''' Always returns True, so acceptance is never blocked here. Rows are filtered instead of
	''' rejected.
	''' </summary>
	Private Function ProveriStavki() As Boolean
		Dim BrRedici As Integer
		Dim i As Integer, Brojac As Integer

		'Go zema brojot na redici i predava se tabelata BuduciZapisi
		'ispolneta (brojac e za vistinski broj na redici)
		BrRedici = lstStavki.BrojNaRedici
		With MojOgrArt

			' Clears the previous error mark and the status panel text.
			GreskaProv.SetError(lstStavki, "")
			modPrv.oForm.staPrv.Panels(0).Text = ""

			' An empty array, not Nothing. With zero grid rows the object receives this empty
			' array.
			ReDim Stavki(-1)

			If BrRedici > 0 Then
				' Grid rows are numbered 1 to BrRedici, so this holds one spare slot. ReDim
				' Preserve below trims it to the rows kept.
				ReDim Stavki(BrRedici)
				Brojac = -1
				For i = 1 To BrRedici

					'Vo sekoj slucaj posto ovde ne zabaruvam vo SQL tabelata
					If lstStavki.Pole("sifpod", i).Trim <> "" AndAlso lstStavki.Pole("mozeprom", i).Trim <> "" Then
						Brojac = Brojac + 1
						With Stavki(Brojac)
							.Sifra = lstStavki.Pole("sifpod", i).Trim
							.Promena = lstStavki.Pole("mozeprom", i).Trim

						End With
					End If
				Next
				ReDim Preserve Stavki(Brojac)
			End If
			.Stavki = Stavki
		End With

		Return True
	End Function

	''' <summary>
	''' Record navigation and preview buttons are turned off for this form.
	''' </summary>
	Protected Overrides Function MozeKopceNavig() As Boolean
		Return False
	End Function

	Protected Overrides Function MozeKopcePregled() As Boolean
		Return False
	End Function

	Protected Overrides Function MozePreviewNavig() As Boolean
		If bGridAktiven Then
			Return False
		Else
			Return True
		End If
	End Function

	Private Sub txtGrupa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrupa.Validated
		' The trimmed text is written back to the box and stored in the object.
		txtGrupa.Text = txtGrupa.Text.Trim
		MojOgrArt.Sifra_GrKor = txtGrupa.Text
	End Sub

	Protected Overrides Function DefMeniLevo() As String()
		' The first entry is an empty string.
		Return New String() {"", "a-podgr", "a-gtipkup", "a-katart", "a-kartart", "a-pregpgr", "a-pregtipkup"}
	End Function

End Class
