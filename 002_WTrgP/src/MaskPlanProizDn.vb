' Provides a data-entry form for a daily production plan over a date range and an organisational
' unit, bound to a BazaPlanProizDn object. NacrtajEkran builds a header group with from/to dates
' and the unit code, and below it an editable grid of shift, plan date, shift name, article,
' article name and quantity. When the object raises DodeliOdObj, its StavkiPlanProizDn rows are
' copied and loaded into the grid. On acceptance, ProveriStavki reads the grid back into that
' array. Header fields push their values to the object when validated, and a focus flag decides
' whether preview navigation is allowed.
Option Strict Off
Option Explicit On 
Partial Public Class MaskPlanProizDn
	Inherits WTrgP.MaskOpst
	''' <summary>
	''' Set True when any grid editor gains focus and False when a header field does;
	''' MozePreviewNavig reads it.
	''' </summary>
	Private bGridAktiven As Boolean = False
	Private lblSifOE As System.Windows.Forms.Label = New System.Windows.Forms.Label
	Private lblImeOE As System.Windows.Forms.Label = New System.Windows.Forms.Label
	Private lblDatum As System.Windows.Forms.Label = New System.Windows.Forms.Label
	Private lblBrInvP As System.Windows.Forms.Label = New System.Windows.Forms.Label
	Private WithEvents txtSifOE As WTrgP.TugaSifra = New WTrgP.TugaSifra("OrgEd", 3, lblImeOE, GreskaProv)
	Private lblDatum_Od As System.Windows.Forms.Label = New System.Windows.Forms.Label
	Private WithEvents txtDatum_Od As WTrgP.DatumTextBox = New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
	Private lblDatum_Do As System.Windows.Forms.Label = New System.Windows.Forms.Label
	Private WithEvents txtDatum_Do As WTrgP.DatumTextBox = New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
	Private GreskaProv As System.Windows.Forms.ErrorProvider = New System.Windows.Forms.ErrorProvider
	Private grboxOsn As System.Windows.Forms.GroupBox = New System.Windows.Forms.GroupBox
	Private txtDatum_Pl As WTrgP.OpstTextDatum = New WTrgP.OpstTextDatum(DatumTextBox.OgranicuvanjaDatum.Nema)
	Private txtIme_Smena As WTrgP.OpstTextBox = New WTrgP.OpstTextBox
	Private txtKolicina As WTrgP.OpstTextBox = New WTrgP.OpstTextBox
	Private WithEvents txtSifra_Smena As WTrgP.TugaSifra = New WTrgP.TugaSifra("Smeni", 3, txtIme_Smena, Nothing)
	Private txtImeArt As WTrgP.OpstTextBox = New WTrgP.OpstTextBox
	Private WithEvents txtSifra_Art As WTrgP.TugaSifra = New WTrgP.TugaSifra("KatArt", 6, txtImeArt, Nothing)
	''' <summary>
	''' Working copy of the plan rows, filled from the object on load and rebuilt from the grid on
	''' accept.
	''' </summary>
	Private Stavki() As BazaPlanProizDn.PlanProizDn
	Private sPoraka As String = ""
	Private brojInvP As Integer
	Private bImaDaOdisNaLin As Integer = 0
	Private WithEvents MojPlanProizDn As BazaPlanProizDn
	Private WithEvents lstStavki As WTrgP.NasLstEd

	Public Sub New(ByVal LokObj As BazaPlanProizDn, ByVal AktMoznost As String)
		MyBase.New(LokObj, True, AktMoznost)

		InitializeComponent()
		' Because the field is WithEvents, assigning it here attaches MojPlanProizDn_DodeliOdObj
		' to this object's event.
		MojPlanProizDn = LokObj

	End Sub
	'-----------------------------Nacrtaj_Ekran----------------------------------------
	Protected Overrides Sub NacrtajEkran()
        Dim Fontce As System.Drawing.Font = New System.Drawing.Font(TekProm.fontTekNum, 10)
        Dim FontceKol As System.Drawing.Font = New System.Drawing.Font(TekProm.fontTek, 10)

        'Zadaj koj objekt ti e texBoxError
        GreskaProv.ContainerControl = Me
        'Hedaer so site kopcinja
        OpstiPodatociForma("meni-lpopis", 570, fontTekNum, 9)
		'Parametri za ova forma
		SetirajParamForma(TipoviMaski.Gusta)
        'Nacrtaj grbox
        NovGroup(grboxOsn)

        DodPole("m-datumod", 8, lblDatum_Od, txtDatum_Od)
		DodPoleDesno("m-datumdo", 8, lblDatum_Do, txtDatum_Do)
      
		DodPoleOpis("p-OE", 3, lblSifOE, txtSifOE, lblImeOE, 30)

        ZavrsiGroup(624)

		'Operacija dolu vo grid
		NovBezGroup()
        lstStavki = New NasLstEd("lpop", 12, 120, 800, 360, Nothing, True, Fontce, FontceKol)
        lstStavki.PocniCrtanje()
		' Column order must match the Red indices 0 to 5 in MojPlanProizDn_DodeliOdObj, and the
		' column names must match the Pole lookups in ProveriStavki.
		lstStavki.DodajKolona("Sifra_Smena", resTek.GetStrRob("m-sifSmena"), txtSifra_Smena, 90, False, Nothing)
        lstStavki.DodajKolona("Datum_Pl", resTek.GetStrRob("datum"), txtDatum_Pl, 90, False, Nothing)
        lstStavki.DodajKolona("Ime_Smena", resTek.GetStrRob("m-imeSmena"), txtIme_Smena, 100, True, Nothing)
        lstStavki.DodajKolona("Sifra_Art", resTek.GetStrRob("p-sif_art"), txtSifra_Art, 90, False, Nothing)
		lstStavki.DodajKolona("ImeArt", resTek.GetStrRob("p-art"), txtImeArt, 250, True, Nothing)
		lstStavki.DodajKolona("Kolicina", resTek.GetStrRob("p-kolicina"), txtKolicina, 100, False, Nothing)

		' Starts the grid with one empty row to type into.
		lstStavki.DodajRedica()
		lstStavki.ZavrsiCrtanje()
		' OdiVoNovRed is handed to the grid as a callback; it returns False only when a filled
		' row's plan date is outside the header range.
		lstStavki.PostaviCallBackRutini(AddressOf OdiVoNovRed)
		DodajHandleri()
		lstStavki.Pocni()

		Me.Controls.AddRange(New System.Windows.Forms.Control() _
		{Me.lstStavki, Me.txtSifra_Smena, Me.txtDatum_Pl, Me.txtDatum_Pl.DatumBox, Me.txtIme_Smena, _
		Me.txtSifra_Art, Me.txtImeArt, Me.txtKolicina})
		txtSifOE.DelOdKluc = True
		txtDatum_Od.DelOdKluc = True
		txtDatum_Do.DelOdKluc = True

	End Sub
	'------------------------------------------------------------------------------------
	Private Sub DodajHandleri()
		AddHandler txtDatum_Od.Enter, AddressOf Pole_Enter
		AddHandler txtDatum_Do.Enter, AddressOf Pole_Enter
		AddHandler txtSifOE.Enter, AddressOf Pole_Enter

		AddHandler txtSifra_Smena.Enter, AddressOf Pole_Enter1
		AddHandler txtDatum_Pl.Enter, AddressOf Pole_Enter1
		AddHandler txtIme_Smena.Enter, AddressOf Pole_Enter1
		AddHandler txtSifra_Art.Enter, AddressOf Pole_Enter1
		AddHandler txtImeArt.Enter, AddressOf Pole_Enter1
		AddHandler txtKolicina.Enter, AddressOf Pole_Enter1


	End Sub
	Protected Overrides Sub DrugoLoad()

		Me.ActiveControl = txtDatum_Od

		Me.Width = 930
		' Defaults the range to the days one and eight after today, inclusive, and seeds the
		' grid's plan date editor with the start date.
		txtDatum_Od.Value = Today.AddDays(1)
		txtDatum_Do.Value = Today.AddDays(8)
		txtDatum_Pl.DatumBox.Value = txtDatum_Od.Value
	End Sub
	Protected Overrides Function DrugoProveriAkc() As Boolean
		' ProveriStavki always returns True, so this check never blocks acceptance; it only copies
		' the grid into the object.
		DrugoProveriAkc = ProveriStavki()
	End Function
	Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
		bGridAktiven = False
	End Sub
	Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
		bGridAktiven = True
	End Sub
	Protected Overrides Sub OdPocetok()

		' After the reset, the handler is called directly so the grid is reloaded without waiting
		' for the DodeliOdObj event.
		MojPlanProizDn.Odnovo()
		MojPlanProizDn_DodeliOdObj()

		If txtDatum_Od.Visible And txtDatum_Od.Enabled Then
			Me.ActiveControl = txtDatum_Od
		End If

	End Sub

	'-------------------------------------------------------------------------------
	Private Sub MojPlanProizDn_DodeliOdObj() Handles MojPlanProizDn.DodeliOdObj
		Dim i, iBroj As Integer
		Dim Red() As String
		Dim tmp() As String

		With MojPlanProizDn
			'Setiraj grid
			iBroj = UBound(.StavkiPlanProizDn)
			ReDim Stavki(iBroj)
            Array.Copy(.StavkiPlanProizDn, Stavki, iBroj + 1)
		End With

            lstStavki.PocniCrtanje()
			lstStavki.BrisiLista()
			For i = 0 To iBroj

				' ReDim on each pass allocates a new array, so every grid row gets its own cells,
				' in column order.
				ReDim Red(5)
				Red(0) = Stavki(i).Sifra_Smena.ToString
				Red(1) = Stavki(i).Datum_Pl.ToString
				Red(2) = Stavki(i).Ime_Smena.ToString
				Red(3) = Stavki(i).Sifra_Art.ToString
				Red(4) = Stavki(i).ImeArt.ToString
				Red(5) = Stavki(i).Kolicina.ToString

				tmp = Red
				lstStavki.DodajRedica(tmp)
			Next
		' Trailing empty row for entering new items.
		lstStavki.DodajRedica()
		lstStavki.ZavrsiCrtanjeBezFokus()

		lstStavki.PocniBezFokus()

	End Sub
	'------------------------------------------------------------------------------
	Private Function ProveriStavki() As Boolean
		Dim i, iBroj As Integer
		Dim j As Integer
		' Pole takes a 1-based row number, hence i + 1 with a 0-based loop.
		iBroj = lstStavki.BrojNaRedici
		GreskaProv.SetError(lstStavki, "")
		oForm.staPrv.Panels(0).Text = ""
		' Cleared first so that, with no rows, the object's StavkiPlanProizDn is left untouched.
		ReDim Stavki(-1)

		If iBroj > 0 Then

			ReDim Stavki(iBroj)
			j = -1
			' Rows with a blank shift code are skipped, and j counts the kept rows. With four rows
			' where the second and fourth are blank, j ends at 1 and the array is trimmed to two
			' elements. If all rows are blank, j stays -1 and an empty array is stored. Ime_Smena
			' and ImeArt are not read back.
			For i = 0 To iBroj - 1
				If lstStavki.Pole("Sifra_Smena", i + 1).Trim <> "" Then
					j = j + 1
					Stavki(j).Sifra_Smena = Konv.ObjVoInt(lstStavki.Pole("Sifra_Smena", i + 1).Trim)
					Stavki(j).Datum_Pl = Konv.TxtVoDate(lstStavki.Pole("Datum_Pl", i + 1))
					' The article code is kept as text and is not trimmed, unlike the other
					' fields.
					Stavki(j).Sifra_Art = lstStavki.Pole("Sifra_Art", i + 1)
					Stavki(j).Kolicina = Konv.ObjVoDec(lstStavki.Pole("Kolicina", i + 1).Trim)
				End If
			Next
			ReDim Preserve Stavki(j)
			MojPlanProizDn.StavkiPlanProizDn = Stavki
		End If

		' There is no failing path.
		ProveriStavki = True
	End Function
	'------------------------------------------------------------------------------------
	Protected Overrides Function MozeKopceNavig() As Boolean
		'!!! BITNO:-> Mora da se ovozmozi samo ako se ovozmozat i kopcinjata za promena na modovite !!!
		Return False
	End Function
	'------------------------------------------------------------------------------------
	Protected Overrides Function MozeKopcePregled() As Boolean
		Return True
	End Function
	'-------------------------------------------------------------------------------
	Protected Overrides Function MozePreviewNavig() As Boolean
		' Preview navigation is turned off while a grid editor has focus.
		If bGridAktiven Then
			Return False
		Else
			Return True
		End If
	End Function
	'---------------- data-binding za txtSifOE -----------------------------
	Private Sub txtSifOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOE.Validated
		' The object receives header edits only on Validated, that is, once focus leaves the
		' field.
		MojPlanProizDn.Sifra_OE = Konv.ObjVoInt(txtSifOE.Text)
	End Sub
	'---------------- data-binding za txtDatum_Od -----------------------------
	Private Sub txtDatum_Od_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_Od.Validated
		MojPlanProizDn.Datum_Od = txtDatum_Od.Value
	End Sub
	'---------------- data-binding za txtDatum_Do -----------------------------
	Private Sub txtDatum_Do_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_Do.Validated
		MojPlanProizDn.Datum_Do = txtDatum_Do.Value
	End Sub
	'------------------------------------------------------------------------
	Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
		' dali ima nesto vo stavkata koja ja naplnuvame

		If txtSifra_Smena.Text <> "" Then
			' The date check applies only when both a shift code and a positive quantity are
			' entered. The plan date must lie within the From and To dates, inclusive. With a
			' range of days 11 to 18, a plan date of day 20 shows "datumprob" and returns False.
			' Rows with no shift code or no positive quantity return True.
			If Konv.TxtVoDec(txtKolicina.Text) > 0 Then

				If txtDatum_Od.Value <= txtDatum_Pl.DatumBox.Value AndAlso txtDatum_Do.Value >= txtDatum_Pl.DatumBox.Value Then
					Return True
				Else
					Por("datumprob")
					Return False
				End If
			End If
		End If
		Return True
	End Function
	'-------------------------------------------------------------------------------
	Private Sub lstStavki_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstStavki.VoNovaRedica

		' A new row with no shift code starts on the range's start date.
		If txtSifra_Smena.Text = "" Then
			txtDatum_Pl.DatumBox.Value = txtDatum_Od.Value
		End If


		' For any row after the first, the start date is then replaced by the Datum_Pl the grid
		' holds at index KojaRedica.
		If txtSifra_Smena.Text = "" AndAlso KojaRedica > 0 Then
			txtDatum_Pl.DatumBox.Value = lstStavki.PoleDatum("Datum_Pl", KojaRedica)
		End If

	End Sub

End Class
