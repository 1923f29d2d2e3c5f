' Edits one BazaEkvivArt object: a group key typed in txtGrpArt, stored as IdEkviv, and a grid of
' item rows with article code, name and quantity. DodeliOdObj rebuilds the grid from StavkiArt and
' adds a trailing blank row. On accept, ProveriStavki rejects repeated codes and rebuilds
' StavkiArt from the rows that have a code, renumbering Rbr from 1. Enter handlers track whether
' focus was last in the grid editors, and MozePreviewNavig reads that flag.
Imports System.ComponentModel
Imports System.Windows.Forms
Public Class MaskEkvivArt
	Inherits WTrgP.MaskOpst
	Private WithEvents lstStavki As WTrgP.NasLstEd
	Private WithEvents MojEkvivArt As BazaEkvivArt

	Sub New(ByVal LokObj As BazaEkvivArt, ByVal AktMoznost As String)
		MyBase.New(LokObj, False, AktMoznost)

		' Required by the Windows Form Designer
		InitializeComponent()
		MojEkvivArt = LokObj
	End Sub
#Region "Piksli na kontroli"
	Const iLeft10 As Integer = 10

#End Region

#Region "Definicija Kontroli"
	''' <summary>
	''' Set True when a grid editor box is entered and False when the group field is entered.
	''' </summary>
	Private bGridAktiven As Boolean = False
	Private GreskaProv As ErrorProvider = New ErrorProvider
	Private lblGrpArt As Label = New Label
	Private lblImeGrArt As Label = New Label
	Private WithEvents txtGrpArt As WTrgP.StrTextBox = New WTrgP.StrTextBox(10, "", False, Nothing)
	Private grboxOsn As GroupBox = New GroupBox
	Private txtRbr As OpstTextBox = New OpstTextBox
	Private txtImeArt As WTrgP.OpstTextBox = New WTrgP.OpstTextBox
	Private txtSifra_Art As TugaSifra = New TugaSifra("KatArt", 6, txtImeArt, Nothing)
	Private WithEvents txtZa_kolku As WTrgP.NumTextBox = New WTrgP.NumTextBox
#End Region

	Protected Overrides Sub NacrtajEkran()
		Dim fNum As Font = New System.Drawing.Font(WTrgP.TekProm.fontTekNum, 12)
		Dim fTekst As Font = New System.Drawing.Font(WTrgP.TekProm.fontTek, 12)
		GreskaProv.ContainerControl = Me
		OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 820)
		SetirajParamForma(TekProm.TipoviMaski.Gusta)

		NovGroup(grboxOsn)
		DodPole("grpart", iLeft10, lblGrpArt, txtGrpArt)
		txtGrpArt.CharacterCasing = CharacterCasing.Upper
		ZavrsiGroup(624)

		txtSifra_Art.Font = fNum
		txtImeArt.Font = fNum
		txtZa_kolku.Font = fNum

		' The three editor boxes serve as cell editors for the columns and are also added to the
		' form's Controls below.
		lstStavki = New NasLstEd("sostav", 10, 70, 700, 340, Nothing, True, fNum, fTekst)
		lstStavki.MozeBrisenjeRed = True
		With lstStavki
			.PocniCrtanje()
			.SpecFontKoloni = True

			.DodajKolona("sifart", resTek.GetStrRob("m-sifart"), txtSifra_Art, 150, False, Nothing)
			.DodajKolona("imeart", resTek.GetStrRob("m-imeart"), txtImeArt, 360, True, Nothing)
			.DodajKolona("kolic", resTek.GetStrRob("ekviv-kolic"), txtZa_kolku, 120, False, Nothing)

			' A blank row is appended so there is always a row to type a new item into.
			.DodajRedica()
			.ZavrsiCrtanje()
			' On every row change the callback calls ForsCepnat and returns True, so the move is
			' always allowed.
			.PostaviCallBackRutini(New NasLstEd.PromenaNaRed(AddressOf OdiVoNovRed))
			Call DodajHandleri()
			.Pocni()
		End With
		Me.Controls.AddRange(New Control() {lstStavki, txtSifra_Art, txtImeArt, txtZa_kolku})

		txtGrpArt.DelOdKluc = True
	End Sub
	Private Sub DodajHandleri()
		AddHandler txtGrpArt.Enter, AddressOf Pole_Enter
		AddHandler txtZa_kolku.Enter, AddressOf Pole_Enter1
		AddHandler txtSifra_Art.Enter, AddressOf Pole_Enter1
	End Sub
	Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
		bGridAktiven = False
	End Sub
	Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
		bGridAktiven = True
	End Sub
	Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
		MojEkvivArt.ForsCepnat()
		Return (True)
	End Function

	Protected Overrides Sub DrugoLoad()
		Me.ActiveControl = txtGrpArt

	End Sub
	Protected Overrides Sub OdPocetok()
		MojEkvivArt.Odnovo()
		MojEkvivArt_DodeliOdObj()

		If txtGrpArt.Visible And txtGrpArt.Enabled Then
			Me.ActiveControl = Me.txtGrpArt
		End If

	End Sub


	Private Sub MojEkvivArt_DodeliOdObj() Handles MojEkvivArt.DodeliOdObj
		With lstStavki
			.PocniCrtanje()
			.BrisiLista()

			' When StavkiArt is Nothing, the grid ends up holding only the blank row. UBound
			' returns the last index, so three items give BrStav 2 and the loop runs for i = 0 to
			' 2.
			If Not MojEkvivArt.StavkiArt Is Nothing Then
				Dim BrStav As Integer = UBound(MojEkvivArt.StavkiArt)
				Dim i As Integer
				For i = 0 To BrStav
					Dim LokPod As BazaEkvivArt.StArtikli = MojEkvivArt.StavkiArt(i)
					Dim BrPod() As String = {LokPod.Sifra_Art, LokPod.ImeArt, Convert.ToString(LokPod.Za_kolku)}
					.DodajRedica(BrPod)
				Next i
			End If

			.DodajRedica()
			.ZavrsiCrtanjeBezFokus()
			.PocniBezFokus()
		End With

	End Sub

	Protected Overrides Function DrugoProveriAkc() As Boolean
		Dim bPom As Boolean = ProveriStavki()

		Return bPom
	End Function
	Private Function ProveriStavki() As Boolean
		Dim BrStav, i, j, k As Integer
		Dim nPom As Decimal


		BrStav = lstStavki.BrojNaRedici
		Dim LokEkviv As BazaEkvivArt.StArtikli()
		Dim PomStr As String
		Dim ItemsInd As Integer = 0
		Dim LokInd As Integer

		nPom = 0
		' Clears the previous grid error and status text before checking again.
		GreskaProv.SetError(lstStavki, "")
		oForm.staPrv.Panels(0).Text = ""

		' Grid rows are numbered from 1. Each code is compared with every later row, and blank
		' codes are skipped, so several empty rows pass. The first repeat shows a message and
		' returns False, leaving StavkiArt unchanged.
		For i = 1 To BrStav
			PomStr = lstStavki.Pole("sifart", i).ToString.Trim

			If PomStr <> "" Then
				For j = i + 1 To BrStav
					If PomStr = lstStavki.Pole("sifart", j).ToString.Trim Then
						MsgBox("Ima dva isti artikli " & PomStr)
						Return (False)
					End If
				Next
			End If
		Next

		' If the grid has no rows, StavkiArt is not touched.
		ReDim LokEkviv(-1)

		If BrStav > 0 Then
			' The array is oversized here and trimmed later. For example, four rows with codes
			' only in rows 1 and 3 give ItemsInd 1, a two-item array and Rbr values 1 and 2. If no
			' row has a code, ItemsInd stays -1 and the array ends up empty.
			ReDim LokEkviv(BrStav)
			ItemsInd = -1

			For k = 0 To BrStav - 1
				If lstStavki.Pole("sifart", k + 1).Trim <> "" Then
					ItemsInd = ItemsInd + 1
					LokInd = ItemsInd

					LokEkviv(LokInd).Sifra_Art = lstStavki.Pole("sifart", k + 1).Trim
					LokEkviv(LokInd).Rbr = ItemsInd + 1
					LokEkviv(LokInd).Za_kolku = Konv.TxtVoDec(lstStavki.Pole("kolic", k + 1))
				End If
			Next k
			ReDim Preserve LokEkviv(ItemsInd)

			MojEkvivArt.StavkiArt = LokEkviv
		End If

		Return (True)

	End Function

	Protected Overrides Function MozeKopceNavig() As Boolean
		Return (False)
	End Function
	Protected Overrides Function MozeKopcePregled() As Boolean
		Return True
	End Function
	Protected Overrides Function MozePreviewNavig() As Boolean
		' Preview navigation is refused while the grid editors last held focus.
		If bGridAktiven Then
			Return (False)
		End If
		Return (True)
	End Function

	Private Sub txtGrpArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrpArt.Validated
		' The text is stored untrimmed; the box forces it to upper case as it is typed.
		MojEkvivArt.IdEkviv = Me.txtGrpArt.Text
	End Sub

	Protected Overrides Sub CistPregled()
		IzvEdnost.PregEkvivArt("G")
	End Sub

End Class
