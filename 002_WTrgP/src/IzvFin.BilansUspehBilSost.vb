' Each shared Sub turns filter values from the caller into parameters of a stored procedure on the
' shared connection cn, builds heading text, and passes the command to a new IzvPreglFin form. The
' form also gets a report name and the procedure name. Every Sub follows the same order: build the
' command, build the headings, construct the form, set Text and OutPutNa, call PostTekRep with the
' command, call Startuvaj, then call Show only when EkranPrinter is "E" or "G". Empty optional
' filters usually become DBNull so the procedure receives NULL. Some Subs look up display names
' through the Baza classes to put codes and names in the headings. Timeouts come from the shared
' TekOpc settings.
Imports WTrgP.Util
Imports WTrgP.Util.Konvertori
Imports WTrgP.Baza
Imports Microsoft.VisualBasic.ControlChars
Imports System.Drawing.Printing

Partial Public Class IzvFin
#Region "Komint : SostojbaKomint"
	''' <summary>
	''' Builds the customer balance report up to DatumDo. Komint, DatumDo, konto and kdz are each
	''' optional: an empty string sends NULL for that parameter.
	''' </summary>
	Public Shared Sub SostojbaKonintent( _
		ByVal EkranPrinter As String, ByVal Komint As String, ByVal DatumDo As String, _
		ByVal konto As String, ByVal kdz As String)

		Const NazivRep As String = "crSostKomint"
		Const ImeProc As String = "sp_SostKomint"
		Dim Naslov As String = "SOSTOJBA NA KOMINTENTI PO FIRMI- KERKI"
		Dim PotNasl As String
		Dim DopNas2 As String
		Dim Cmd As New SqlClient.SqlCommand
		With Cmd
			.Connection = cn
			.CommandTimeout = TekOpc.TimeOutGolem
			.CommandType = CommandType.StoredProcedure
			.Parameters.Clear()
			.CommandText = ImeProc
			' IIf returns Object, so the parameter value is either DBNull or the customer code
			' string unchanged.
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", IIf(Komint = "", DBNull.Value, Komint)))
			If DatumDo = "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@DatumDo", DBNull.Value))

			Else
				' A non-empty DatumDo must parse as a date, or Convert.ToDateTime throws before
				' the form is created.
				.Parameters.Add(New SqlClient.SqlParameter("@DatumDo", Convert.ToDateTime(DatumDo)))

			End If
			If konto = "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@konto", DBNull.Value))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@konto", Convert.ToString(konto)))
			End If

			If kdz = "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@kdz", DBNull.Value))
			Else
				' Maps the kdz letter to a code string: "K" gives "1", "D" gives "2", and any
				' other non-empty value, such as "X", falls through to "3".
				If kdz = "K" Then
					.Parameters.Add(New SqlClient.SqlParameter("@kdz", "1"))
				Else
					If kdz = "D" Then
						.Parameters.Add(New SqlClient.SqlParameter("@kdz", "2"))
					Else
						.Parameters.Add(New SqlClient.SqlParameter("@kdz", "3"))
					End If
				End If
			End If

		End With
		' PotNasl and DopNas2 are never assigned in this Sub, so the form gets them exactly as
		' declared.
		Dim tmp As New IzvPreglFin(NazivRep, ImeProc, Naslov, PotNasl, DopNas2)
		tmp.Text = Naslov
		tmp.OutPutNa = EkranPrinter
		Call tmp.PostTekRep(Cmd)
		tmp.Startuvaj()
		' For any other EkranPrinter value the form is started but not shown from here.
		If EkranPrinter = "E" Or EkranPrinter = "G" Then tmp.Show()

	End Sub
#End Region

#Region "Bilans Uspeh "
	''' <summary>
	''' Builds the income report for the closed range DatumOd to DatumDo. Both dates are required:
	''' an empty or unparseable string makes Convert.ToDateTime throw.
	''' </summary>
	Public Shared Sub BilansUspehSreden( _
		ByVal EkranPrinter As String, ByVal DatumOd As String, ByVal DatumDo As String, _
		ByVal KtoPenz As String)

		Const NazivRep As String = "crBilansUspeh"
		Const ImeProc As String = "sp_BilansUspeh"
		Dim Naslov As String = "BILANS NA USPEHOT"
		' Both dates go through DateTimeVoDat for the subtitle and through Convert.ToDateTime for
		' the parameters, so they must be valid in both forms.
		Dim PotNasl As String = "vo periodot od " & DateTimeVoDat(DatumOd) & " do " & DateTimeVoDat(DatumDo)
		Dim DopNas2 As String
		Dim Cmd As New SqlClient.SqlCommand
		With Cmd
			.Connection = cn
			.CommandTimeout = TekOpc.TimeOutGolem
			.CommandType = CommandType.StoredProcedure
			.Parameters.Clear()
			.CommandText = ImeProc
			.Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatumOd)))
			.Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatumDo)))
			' Unlike the optional filters in the other Subs, KtoPenz is passed as given; an empty
			' string reaches the procedure as an empty string, not NULL.
			.Parameters.Add(New SqlClient.SqlParameter("@Kto_Penz", KtoPenz))
		End With
		Dim tmp As New IzvPreglFin(NazivRep, ImeProc, Naslov, PotNasl, DopNas2)
		tmp.Text = Naslov
		tmp.OutPutNa = EkranPrinter
		Call tmp.PostTekRep(Cmd)
		tmp.Startuvaj()
		If EkranPrinter = "E" Or EkranPrinter = "G" Then tmp.Show()

	End Sub

	''' <summary>
	''' Same parameters and flow as BilansUspehSreden, but it uses a different report layout and
	''' procedure name.
	''' </summary>
	Public Shared Sub BilansUspehMal( _
		ByVal EkranPrinter As String, ByVal DatumOd As String, ByVal DatumDo As String, _
		ByVal KtoPenz As String)

		Const NazivRep As String = "crBilansUspehMal"
		Const ImeProc As String = "sp_BilansUspeh_Mal"
		Dim Naslov As String = "BILANS NA USPEHOT"
		Dim PotNasl As String = "vo periodot od " & DateTimeVoDat(DatumOd) & " do " & DateTimeVoDat(DatumDo)
		Dim DopNas2 As String
		Dim Cmd As New SqlClient.SqlCommand
		With Cmd
			.Connection = cn
			.CommandTimeout = TekOpc.TimeOutGolem
			.CommandType = CommandType.StoredProcedure
			.Parameters.Clear()
			.CommandText = ImeProc
			.Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatumOd)))
			.Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatumDo)))
			.Parameters.Add(New SqlClient.SqlParameter("@Kto_Penz", KtoPenz))
		End With
		Dim tmp As New IzvPreglFin(NazivRep, ImeProc, Naslov, PotNasl, DopNas2)
		tmp.Text = Naslov
		tmp.OutPutNa = EkranPrinter
		Call tmp.PostTekRep(Cmd)
		tmp.Startuvaj()
		If EkranPrinter = "E" Or EkranPrinter = "G" Then tmp.Show()

	End Sub
#End Region

#Region "Bilans na sostojba"
	''' <summary>
	''' Builds the balance report for a required date range. It takes no account filter, so only the
	''' two date parameters are sent.
	''' </summary>
	Public Shared Sub BilSost( _
		ByVal EkranPrinter As String, ByVal DatumOd As String, ByVal DatumDo As String)

		Const NazivRep As String = "crBilSost"
		Const ImeProc As String = "sp_BilSost"
		Dim Naslov As String = "BILANS NA SOSTOJBA"
		Dim PotNasl As String = "vo periodot od " & DateTimeVoDat(DatumOd) & " do " & DateTimeVoDat(DatumDo)
		Dim DopNas2 As String
		Dim Cmd As New SqlClient.SqlCommand
		With Cmd
			.Connection = cn
			.CommandTimeout = TekOpc.TimeOutGolem
			.CommandType = CommandType.StoredProcedure
			.Parameters.Clear()
			.CommandText = ImeProc
			.Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatumOd)))
			.Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatumDo)))
		End With
		Dim tmp As New IzvPreglFin(NazivRep, ImeProc, Naslov, PotNasl, DopNas2)
		tmp.Text = Naslov
		tmp.OutPutNa = EkranPrinter
		Call tmp.PostTekRep(Cmd)
		tmp.Startuvaj()
		If EkranPrinter = "E" Or EkranPrinter = "G" Then tmp.Show()

	End Sub

	''' <summary>
	''' Same flow and parameters as BilSost, but with its own report, procedure, title and subtitle
	''' strings.
	''' </summary>
	Public Shared Sub BilSostSR( _
		ByVal EkranPrinter As String, ByVal DatumOd As String, ByVal DatumDo As String)

		Const NazivRep As String = "crBilSostSR"
		Const ImeProc As String = "sp_BilSostSR"
		Dim Naslov As String = "ÁÈËÀÍÑ ÑÒÀŒÀ"
		Dim PotNasl As String = "ó ïåðèîäó " & DateTimeVoDat(DatumOd) & " do " & DateTimeVoDat(DatumDo)
		Dim DopNas2 As String
		Dim Cmd As New SqlClient.SqlCommand
		With Cmd
			.Connection = cn
			.CommandTimeout = TekOpc.TimeOutGolem
			.CommandType = CommandType.StoredProcedure
			.Parameters.Clear()
			.CommandText = ImeProc
			.Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatumOd)))
			.Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatumDo)))
		End With
		Dim tmp As New IzvPreglFin(NazivRep, ImeProc, Naslov, PotNasl, DopNas2)
		tmp.Text = Naslov
		tmp.OutPutNa = EkranPrinter
		Call tmp.PostTekRep(Cmd)
		tmp.Startuvaj()
		If EkranPrinter = "E" Or EkranPrinter = "G" Then tmp.Show()

	End Sub
#End Region

#Region "Nagraduvanje na komercijalsti"	'ET
	''' <summary>
	''' Builds the salesperson reward report. The heading lines come from whichever filters are
	''' non-empty, and the parameters carry the same filters.
	''' </summary>
	Public Shared Sub NagrPatnET( _
		ByVal EkranPrinter As String, ByVal Pat As String, ByVal IstTek As String, _
		ByVal DatOd As String, ByVal DatDo As String, _
		ByVal Stavki As DaNe, ByVal TipDok As String, _
		ByVal DenPoKgr As String, ByVal ProcNapl As String)

		Const NazivRep As String = "crNemaTakov"
		Const ImeProc As String = "sp_Nagraduvanje_Komerc_ET"
		Dim Naslov As String = "NAGRADUVAWE - KOMERCIJALISTI"
		Dim PotNasl As String = ""
		Dim DopNas2 As String = ""
		' Defaults to "D" and switches to "N" only when Stavki is DaNe.Ne; the value is sent as
		' @SoStavki.
		Dim tipDokKgr As String = "D"

		If Stavki = DaNe.Ne Then tipDokKgr = "N"
		If TipDok <> "" Then
			PotNasl &= "Tip dok.: " & TipDok.Trim & CrLf
		End If
		' The date line is added only when DatOd is given, but it also prints DatDo.
		If DatOd <> "" Then
			PotNasl &= "Dokumenti od " & DateTimeVoDat(DatOd) & " do " & DateTimeVoDat(DatDo)
		End If
		If Pat <> "" Then
			Dim BazaPat As New BazaPatnici
			Dim Greska As Greski
			' The salesperson line is added only when Podigni finds an existing record. If the
			' lookup fails, DopNas2 stays empty and the later lines start with a line break.
			If ((BazaPat).Podigni(Pat, PodigniOpcii.Postoecki, Greska)) Then
				' IstTek is shown in brackets after the name and is also sent as @KomercKako.
				DopNas2 = Pat & " " & BazaPat.Ime & "(" & IstTek & ")"
			End If
		End If
		If DenPoKgr <> "" Then
			DopNas2 &= CrLf & "Den po kgr.: " & DenPoKgr
		End If
		If ProcNapl <> "" Then
			DopNas2 &= CrLf & "Proc.napl.: " & ProcNapl
		End If

		Dim Cmd As New SqlClient.SqlCommand
		With Cmd
			.Connection = cn
			.CommandTimeout = TekOpc.TimeOutGolem
			.CommandType = CommandType.StoredProcedure
			.Parameters.Clear()
			.CommandText = ImeProc
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", IIf(Pat = "", DBNull.Value, ObjVoInt(Pat))))
			' Each date is converted with ObjVoDate only when it is non-empty, so either end of
			' the range can be left open as NULL.
			.Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", IIf(DatOd = "", DBNull.Value, ObjVoDate(DatOd))))
			.Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", IIf(DatDo = "", DBNull.Value, ObjVoDate(DatDo))))
			.Parameters.Add(New SqlClient.SqlParameter("@SoStavki", tipDokKgr))
			.Parameters.Add(New SqlClient.SqlParameter("@KomercKako", IstTek))
			.Parameters.Add(New SqlClient.SqlParameter("@TipDokKgr", IIf(TipDok = "", DBNull.Value, TipDok)))
			' DenPoKgr and ProcNapl always go through ObjVoDec, with no empty-string check before
			' the call.
			.Parameters.Add(New SqlClient.SqlParameter("@DenariPoKgr", ObjVoDec(DenPoKgr)))
			.Parameters.Add(New SqlClient.SqlParameter("@ProcentNapl", ObjVoDec(ProcNapl)))

		End With
		Dim tmp As New IzvPreglFin(NazivRep, ImeProc, Naslov, PotNasl, DopNas2)
		tmp.Text = Naslov
		tmp.OutPutNa = EkranPrinter
		Call tmp.PostTekRep(Cmd)
		tmp.Startuvaj()
		If EkranPrinter = "E" Or EkranPrinter = "G" Then tmp.Show()

	End Sub
#End Region

#Region "Otvoreni dokumenti komercijalisti"
	''' <summary>
	''' Builds the open-document balance report per salesperson. Most filters use the same rule: an
	''' empty string becomes NULL. The unit, group and customer-range codes are resolved to names
	''' for the headings.
	''' </summary>
	Public Shared Sub OtvDokKom( _
		ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal Koi_OE As String, _
		ByVal Datum_Od As Date, ByVal Datum_Do As Date, _
		ByVal Sifra_Kup_Od As String, ByVal Sifra_Kup_Do As String, _
		ByVal Pod1 As String, ByVal Pod2 As String, ByVal Pod3 As String, _
		ByVal Pod4 As String, ByVal Pod5 As String, ByVal Pod6 As String, _
		ByVal Pod7 As String, ByVal Regioni As String, ByVal Gradovi As String, _
		ByVal TipKup As String, ByVal Kto As String, ByVal Pat As String, _
		ByVal GrPat As String, ByVal Diviz As String)
		Const NazivRep As String = "crOtvDokKom"
		Const ImeProc As String = "sp_OtvDokKom"
		Dim Naslov As String = "SALDO NA OTVORENI DOKUMENTI PO KOMERCIJALISTI"
		Dim Potn_Naslov1 As String = ""
		Dim Potn_Naslov2 As String = ""
		Dim Potn_Naslov3 As String = ""
		Dim Greska As Greski
		Dim PrikazTot As String = "D"
		' The date range is appended to the main title on a second line, in the day.month.year
		' format.
		Naslov &= CrLf & "od " & Format(Datum_Od, "dd.MM.yyyy")
		Naslov &= " do " & Format(Datum_Do, "dd.MM.yyyy")
		If OrgEd <> "" Then
			Dim BazaOE As New BazaOrgEd
			If (BazaOE.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska)) Then
				Potn_Naslov2 = OrgEd & " " & BazaOE.ImeOE & CrLf
			End If
		End If
		If Koi_OE <> "" Then
			Dim BazaGO As New BazaGrOrg
			' When both OrgEd and Koi_OE are given, this assignment replaces the unit line with
			' the group line, so only the group appears.
			If (BazaGO.Podigni(Koi_OE, PodigniOpcii.Postoecki, Greska)) Then
				Potn_Naslov2 = Koi_OE & " " & BazaGO.ImeGrOrg & CrLf
			End If
		End If
		If Sifra_Kup_Od <> "" Then
			Dim KupOd As New BazaKomint
			If (KupOd.Podigni(Sifra_Kup_Od, PodigniOpcii.Postoecki, Greska)) Then
				' Both ends of the customer range go into one line. For example, "12 Name"
				' followed by " do 40 Other" gives "12 Name do 40 Other". With only the upper end,
				' the line starts with " do ", and Trim later removes the leading space.
				Potn_Naslov1 &= Sifra_Kup_Od & " " & KupOd.ImeKup
			End If
		End If
		If Sifra_Kup_Do <> "" Then
			Dim KupDo As New BazaKomint
			If (KupDo.Podigni(Sifra_Kup_Do, PodigniOpcii.Postoecki, Greska)) Then
				Potn_Naslov1 &= " do " & Sifra_Kup_Do & " " & KupDo.ImeKup
			End If
		End If
		Dim Cmd As New SqlClient.SqlCommand
		With Cmd
			.Connection = cn
			' Uses TekOpc.TimeOutOgromen rather than the TimeOutGolem used by the other reports
			' here.
			.CommandTimeout = TekOpc.TimeOutOgromen
			.CommandType = CommandType.StoredProcedure
			.Parameters.Clear()
			.CommandText = ImeProc
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, OrgEd)))
			.Parameters.Add(New SqlClient.SqlParameter("@Koi_oe", IIf(Koi_OE = "", DBNull.Value, Koi_OE)))
			.Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(Datum_Od)))
			.Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(Datum_Do)))
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", IIf(Sifra_Kup_Od = "", DBNull.Value, Sifra_Kup_Od)))
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", IIf(Sifra_Kup_Do = "", DBNull.Value, Sifra_Kup_Do)))
			' Pod1 to Pod7 each map to one @Sifra_nK parameter: a non-empty value is converted
			' with ObjVoInt, and an empty one sends NULL.
			If Pod1 <> "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_1K", ObjVoInt(Pod1)))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_1K", DBNull.Value))
			End If
			If Pod2 <> "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_2K", ObjVoInt(Pod2)))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_2K", DBNull.Value))
			End If
			If Pod3 <> "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_3K", ObjVoInt(Pod3)))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_3K", DBNull.Value))
			End If
			If Pod4 <> "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_4K", ObjVoInt(Pod4)))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_4K", DBNull.Value))
			End If
			If Pod5 <> "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_5K", ObjVoInt(Pod5)))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_5K", DBNull.Value))
			End If
			If Pod6 <> "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_6K", ObjVoInt(Pod6)))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_6K", DBNull.Value))
			End If
			If Pod7 <> "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_7K", ObjVoInt(Pod7)))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_7K", DBNull.Value))
			End If
			.Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", IIf(Gradovi = "", DBNull.Value, Gradovi)))
			.Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", IIf(Regioni = "", DBNull.Value, Regioni)))
			.Parameters.Add(New SqlClient.SqlParameter("@TipKup", IIf(TipKup = "", DBNull.Value, TipKup)))
			.Parameters.Add(New SqlClient.SqlParameter("@Kto", IIf(Kto = "", DBNull.Value, Kto)))
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", IIf(Pat = "", DBNull.Value, Pat)))
			.Parameters.Add(New SqlClient.SqlParameter("@Sif_GrPat", IIf(GrPat = "", DBNull.Value, GrPat)))
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", IIf(Diviz = "", DBNull.Value, Diviz)))
			' The procedure runs here once through ExecuteNonQuery, which needs cn to be open.
			' After that, the same command with all its parameters is handed to the form.
			.ExecuteNonQuery()
		End With

		' The unit or group line is passed in the subtitle position and the customer range in the
		' second position. Trim strips the trailing CrLf and any leading space left by the string
		' building.
		Dim tmp As New IzvPreglFin(NazivRep, ImeProc, Naslov, Potn_Naslov2.Trim, Potn_Naslov1.Trim)
		tmp.Text = Naslov
		tmp.OutPutNa = EkranPrinter
		' Only this report sets Orientacija, to "L", before the command is passed to the form.
		tmp.Orientacija = "L"
		Call tmp.PostTekRep(Cmd)
		tmp.Startuvaj()
		If EkranPrinter = "E" Or EkranPrinter = "G" Then tmp.Show()
		Exit Sub

	End Sub

#End Region
End Class
