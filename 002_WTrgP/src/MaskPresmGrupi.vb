''' <summary>
''' Form for editing a list of numbered, named groups that belong to one client code held in a
''' BazaPresmGrupi object. OdPocetok resets the object, and MojaPresmGrupa_DodeliOdObj then copies
''' its items into Stavki and into the grid, followed by one empty row for new entry. On acceptance,
''' DrugoProveriAkc requires a non-empty code and ProveriStavki rebuilds the items from the grid and
''' writes them back to the object. Enter handlers track whether focus is in the grid, and that flag
''' decides preview navigation. Leaving the number cell rejects a number already used on another
''' row.
''' </summary>
Public Class MaskPresmGrupi

	' Stavkite koja vo tekovniot moment se gledaat vo gridot
	Private Stavki() As BazaPresmGrupi.StaPresmGrupi

	''' <summary>
	''' The object goes to the base form and into the WithEvents field, so its DodeliOdObj event
	''' refills this form.
	''' </summary>
	Public Sub New(ByVal LokObj As BazaPresmGrupi, ByVal AktMoznost As String)
		MyBase.New(LokObj, AktMoznost)


		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
		MojaPresmGrupa = LokObj

	End Sub

	Private WithEvents MojaPresmGrupa As BazaPresmGrupi

	''' <summary>
	''' True while a grid cell editor has focus and false while the code field has it;
	''' MozePreviewNavig returns the opposite.
	''' </summary>
	Private bGridAktiven As Boolean = False
	Private GreskaProv As New ErrorProvider

	Private grboxOsn As New GroupBox
	Private lblSifra_Kup As New Label
	Private lblImeKup As New Label
	Private WithEvents txtSifra_Kup As New TugaSifra("Komint", 6, lblImeKup, False, Nothing)
	Private WithEvents txtBroj_PresmGrupa As New NumTextBox
	Private WithEvents txtIme_PresmGrupa As New OpstTextBox
	Private WithEvents lstPresmGrupi As NasLstEd

	Protected Overrides Sub NacrtajEkran()
		Dim fontNum12 As New Font(TekProm.fontTekNum, 12)
		Dim fontReg12 As New Font(TekProm.fontTek, 12)

		GreskaProv.ContainerControl = Me
		OpstiPodatociForma("meni-gr", 550, TekProm.fontTekNum, 9)
		SetirajParamForma(TekProm.TipoviMaski.Mala)

		NovGroup(grboxOsn)

		'prvata kolona vo grupa sekogas pocinuva na 5. od zacetokot - zatoa treba da znae sirina na kolona+razmaci (3+27)
		DodPoleOpis(AltIm.NajdiOpcImeMaska("komint"), 5, lblSifra_Kup, txtSifra_Kup, lblImeKup, 30)
		ZavrsiGroup(624)

		' The grid sits 55 pixels below the code label, and the exit callback of the broj column
		' runs the duplicate check.
		lstPresmGrupi = New NasLstEd("KatPodSifra", 15, lblSifra_Kup.Top + 55, 580, 300, Nothing, True, fontNum12, fontReg12)
		lstPresmGrupi.PocniCrtanje()

		lstPresmGrupi.DodajKolona("broj", resTek.GetStrRob("m-broj_presm_grupa"), txtBroj_PresmGrupa, 120, False, AddressOf txtBroj_PresmGrupa_Izlez)
		lstPresmGrupi.DodajKolona("ime", resTek.GetStrRob("m-ime_presm_grupa"), txtIme_PresmGrupa, 450, False, Nothing)
		' With no arguments this adds one empty row for entry.
		lstPresmGrupi.DodajRedica()
		lstPresmGrupi.ZavrsiCrtanje()
		' OdiVoNovRed runs when the user leaves a row.
		lstPresmGrupi.PostaviCallBackRutini(AddressOf OdiVoNovRed)

		DodajHandleri()

		lstPresmGrupi.Pocni()
		lstPresmGrupi.MozeBrisenjeRed = True

		Me.Controls.AddRange(New Control() {lstPresmGrupi, txtBroj_PresmGrupa, txtIme_PresmGrupa})

		txtSifra_Kup.DelOdKluc = True
	End Sub


	Private Sub DodajHandleri()
		AddHandler txtSifra_Kup.Enter, AddressOf Pole_Enter
		AddHandler txtBroj_PresmGrupa.Enter, AddressOf Pole_Enter1
		AddHandler txtIme_PresmGrupa.Enter, AddressOf Pole_Enter1
	End Sub

	Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
		bGridAktiven = False
	End Sub

	Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
		bGridAktiven = True
	End Sub

	Protected Overrides Function MozePreviewNavig() As Boolean
		If bGridAktiven Then
			Return False
		Else
			Return True
		End If
	End Function

#Region " Iscrtuvanja "

	Protected Overrides Sub DrugoLoad()
		Me.ActiveControl = txtSifra_Kup
	End Sub

	Protected Overrides Function TocnaVisina() As Integer
		Return 450
	End Function

	Protected Overrides Sub OdPocetok()

		MojaPresmGrupa.Odnovo()
		' The handler is also called directly, so the fields and grid show the object's state
		' right after Odnovo.
		MojaPresmGrupa_DodeliOdObj()

		If (txtSifra_Kup.Visible) And (txtSifra_Kup.Enabled) Then Me.ActiveControl = txtSifra_Kup


		lblImeKup.Text = ""
	End Sub

#End Region

	Private Sub MojaPresmGrupa_DodeliOdObj() Handles MojaPresmGrupa.DodeliOdObj

		Dim BrStv As Integer
		Dim wPodGrupa As BazaPresmGrupi = MojaPresmGrupa
		With wPodGrupa
			txtSifra_Kup.Text = Konv.ObjVoStr(.Sifra_Kup)

			' UBound is the last index, so three items give 2 and three are copied; an empty array
			' gives -1, nothing is copied and the loop does not run.
			BrStv = UBound(.StavkiPresmGrupa)
			ReDim Stavki(BrStv)
			System.Array.Copy(.StavkiPresmGrupa, Stavki, BrStv + 1)

		End With

		Dim wRed() As String
		Dim w, pom As Integer
		lstPresmGrupi.PocniCrtanje()
		lstPresmGrupi.BrisiLista()
		For w = 0 To BrStv
			pom = w

			ReDim wRed(1)
			wRed(0) = Konv.ObjVoStr(Stavki(pom).Broj_PresmGrupa)
			wRed(1) = Stavki(pom).Ime_PresmGrupa

			lstPresmGrupi.DodajRedica(wRed)

		Next w

		lstPresmGrupi.DodajRedica()
		' Finishing the grid is skipped once it is disposed.
		If Not lstPresmGrupi.IsDisposed Then
			lstPresmGrupi.ZavrsiCrtanjeBezFokus()
			lstPresmGrupi.PocniBezFokus()
		End If

	End Sub

	Protected Overrides Function DrugoProveriAkc() As Boolean
		Dim vrati As Boolean = False

		' An empty code gives False, and AndAlso then skips ProveriStavki, which itself always
		' returns True.
		If txtSifra_Kup.Text.Trim <> "" Then vrati = True
		If (vrati) AndAlso (ProveriStavki()) Then vrati = True

		Return vrati
	End Function

	Private Function ProveriStavki() As Boolean
		Dim BrStavki As Integer = lstPresmGrupi.BrojNaRedici
		Dim StvBroj As Integer = -1
		Dim i As Integer


		GreskaProv.SetError(lstPresmGrupi, "")
		oForm.staPrv.Panels(0).Text = ""

		' If the grid has no rows, Stavki stays empty and the object's items are left unchanged.
		ReDim Stavki(-1)
		If BrStavki > 0 Then
			' Grid rows are counted from 1, hence i + 1, and the array is trimmed afterwards. For
			' example, with 4 rows where rows 2 and 4 have number 0, StvBroj ends at 1 and two
			' items remain.
			ReDim Stavki(BrStavki)

			For i = 0 To BrStavki - 1
				Dim pomstr As String
				Dim pomint As Integer

				pomint = Konv.ObjVoInt(lstPresmGrupi.Pole("broj", i + 1).Trim)

				If pomint <> 0 Then
					StvBroj += 1
					Stavki(StvBroj).Sifra_Kup = txtSifra_Kup.Text.Trim
					Stavki(StvBroj).Broj_PresmGrupa = pomint
					pomstr = Konv.ObjVoStr(lstPresmGrupi.Pole("ime", i + 1).Trim)
					Stavki(StvBroj).Ime_PresmGrupa = pomstr

				End If
			Next i

			' If every number was zero, StvBroj is still -1 and the object receives an empty
			' array.
			ReDim Preserve Stavki(StvBroj)
			MojaPresmGrupa.StavkiPresmGrupa = Stavki

		End If
		Return True

	End Function

	Protected Overrides Function MozeKopceNavig() As Boolean
		Return False
	End Function

	Private Sub txtSifra_Kup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Kup.Validated

		' The code reaches the object only when the field validates.
		MojaPresmGrupa.Sifra_Kup = txtSifra_Kup.Text.Trim

	End Sub

	Protected Overrides Sub CistPregled()

		IzvMatic.PreglPresmGrupi("G")

	End Sub

	Protected Overrides Function DefMeniLevo() As String()

		Dim vr() As String = {"a-preggr", "a-podgr", "a-pregpgr"}
		Return vr

	End Function
#Region " Provera duplikat sifra "

	''' <summary>
	''' Compares the broj text of each row with wSifra, skipping NaKojaRedica, and reports the first
	''' other match in KadeDupla. An empty value never counts as a duplicate.
	''' </summary>
	Private Function ProvIstiArt(ByVal wSifra As String, ByVal NaKojaRedica As Integer, ByRef KadeDupla As Integer) As Boolean
		Dim QTekst As String
		Dim TekRed As Integer

		If wSifra = "" Then Return False

		With lstPresmGrupi
			For TekRed = 1 To lstPresmGrupi.BrojNaRedici

				QTekst = .Pole("broj", TekRed)
				If (QTekst = wSifra) AndAlso (TekRed <> NaKojaRedica) Then
					KadeDupla = TekRed
					Return True
				End If
			Next
		End With
		Return False
	End Function

	Private Function txtBroj_PresmGrupa_Izlez() As Boolean
		Dim KadeDupla As Integer
		Dim PromZborVred As String

		PromZborVred = txtBroj_PresmGrupa.Text.Trim
		' A zero or non-numeric entry is cleared, so it cannot match another row.
		If Konv.TxtVoInt(PromZborVred) = 0 Then
			txtBroj_PresmGrupa.Text = ""
			PromZborVred = ""
		End If

		' On a duplicate, both cell editors are emptied, but True is still returned, so the cell
		' can be left.
		If ProvIstiArt(PromZborVred, lstPresmGrupi.TekovnaRedica, KadeDupla) Then
			Msg.Kazi("podatok-poveke-stv", ".Linija " & KadeDupla.ToString)
			txtBroj_PresmGrupa.Text = ""
			txtIme_PresmGrupa.Text = ""
		End If

		Return True

	End Function

#End Region
	Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean

		' A number of zero or less blanks both cells of the row being left, so ProveriStavki later
		' skips that row.
		If Konv.TxtVoInt(txtBroj_PresmGrupa.Text) <= 0 Then
			lstPresmGrupi.Stavi("broj", OdRed, "")
			lstPresmGrupi.Stavi("ime", OdRed, "")
		End If

		Return True
	End Function

End Class
