' Produces a partner account card report for one customer, filtered by document, posting-order and
' due-date ranges and by organisational unit, account, agent, order type and division. It checks
' that the partner code is given and exists, then builds a title, a filter subtitle and a quoted
' partner-details expression from the looked-up records. When any start date is set, it first runs
' a stored procedure on the shared command to get opening balances for the period before that
' date. It then clears and reloads the same command for the main card procedure and hands the
' command, titles and balances to an IzvPreglFin report, which is started and shown for
' screen-type output.
Partial Public Class IzvFin

	Public Shared Sub KartKupSoOdobr(ByVal EkranPrinter As String, ByVal SifKomint As String, ByVal SifOrgEd As String, ByVal Konto As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal DatNalOd As String, ByVal DatNalDo As String, ByVal GSifOrgEd As String, ByVal PokojDat As Podreduvanje, ByVal DatDospOd As String, ByVal DatDospDo As String, ByVal Pat As String, ByVal TipNal As String, ByVal Divizija As String, ByVal KoiFri As String)

		' The same command object is used twice, first for the opening-balance call and then for
		' the main card query; the second use clears the parameters before reloading them.
		Dim cm, cmAlt As New SqlClient.SqlCommand
		Dim DolzPreAmbDef, DolziOdNeg As Decimal
		Dim ImeSif As String = ""
		Dim Naslov As String
		Dim Rpt As IzvPreglFin
		Dim BK As New BazaKomint
		Dim Greska As Greski
		Dim PobarPreAmb, PobarVoAmb, PobarVoAlt, PobarVoAmbNeg As Decimal
		Dim ImeReport As String = "crKartKupSoOdobr"
		Dim StSP As String = "sp_Kart_Kup_SoOdobr"
		Dim DobavPodatoci As String = ""
		Dim DatOd As String = ""
		Dim NaslovPodructen As String = ""
		' This stored setting is passed through unchanged to KarticaIOS and is not used anywhere
		' else here.
		Dim KomintPrikDat As String = TekParam.ZemiStr("KartKomint_PrikDat")
		' "X" is sent as the ordering flag unless date ordering is chosen, in which case it
		' becomes "D".
		Dim Podr As String = "X"

		Dim IC As New IzvIfcKom
		' Without a partner code the method warns and returns before any lookup or database call.
		If SifKomint = "" Then
			Msg.Por("VnKomint") : Exit Sub
		End If
		If PokojDat = Podreduvanje.PoDatum Then
			Podr = "D"
		End If

		Naslov = "KARTICA NA KUPUVA^"

		' The partner record must exist; its fields supply the details header built further down.
		If Not BK.Podigni(SifKomint.Trim, PodigniOpcii.Postoecki, Greska) Then
			Msg.Por("NepozKomint") : Exit Sub
		End If

		' Each given range adds one line to the subtitle. The label comes from the configured
		' report field when IC finds it, otherwise the built-in text is used. Either date alone is
		' enough to add the line.
		If DatDokOd <> "" OrElse DatDokDo <> "" Then
			Dim PR As IzvIfc.PolinjaReport
			If IC.NajdiPoleReportIma("kkDatDokOd", PR) Then
				DatOd = DatOd & PR.Tekst & Konv.DateTimeVoDat(DatDokOd) & " to " & Konv.DateTimeVoDat(DatDokDo) & vbCrLf
			Else
				DatOd = DatOd & "dokumenti od " & Konv.DateTimeVoDat(DatDokOd) & " do " & Konv.DateTimeVoDat(DatDokDo) & vbCrLf
			End If
		End If

		If DatNalOd <> "" OrElse DatNalDo <> "" Then
			Dim PR As IzvIfc.PolinjaReport
			If IC.NajdiPoleReportIma("kkDatNalOd", PR) Then
				DatOd = DatOd & PR.Tekst & Konv.DateTimeVoDat(DatNalOd) & " to " & Konv.DateTimeVoDat(DatNalDo) & vbCrLf
			Else
				DatOd = DatOd & "nalozi od " & Konv.DateTimeVoDat(DatNalOd) & " do " & Konv.DateTimeVoDat(DatNalDo) & vbCrLf
			End If
		End If

		' Unlike the two ranges above, this one is added only when the start date is set, and it
		' is not followed by a line break.
		If DatDospOd <> "" Then
			DatOd = DatOd & "dospeva od " & Konv.DateTimeVoDat(DatDospOd) & " do " & Konv.DateTimeVoDat(DatDospDo)
		End If
		' An organisational unit code takes precedence over the group code, so only one of them
		' reaches the subtitle. A failed lookup simply adds nothing.
		If SifOrgEd <> "" Then
			Dim OE As New BazaOrgEd
			If OE.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) Then
				NaslovPodructen = SifOrgEd & " " & OE.ImeOE & vbCrLf
			End If
		ElseIf GSifOrgEd <> "" Then
			Dim GO As New BazaGrOrg
			If GO.Podigni(GSifOrgEd, PodigniOpcii.Postoecki, Greska) Then
				NaslovPodructen = GSifOrgEd & " " & GO.ImeGrOrg & vbCrLf
			End If
		End If

		If Konto <> "" Then
			Dim Anal As New BazaAnal
			If Anal.Podigni(Konto, PodigniOpcii.Postoecki, Greska) Then
				NaslovPodructen = NaslovPodructen & Konto & " " & Anal.ImeAnal & vbCrLf
			End If
		End If

		If Pat <> "" Then
			Dim Patn As New BazaPatnici
			If Patn.Podigni(Pat, PodigniOpcii.Postoecki, Greska) Then
				' No line break is added after the agent, and the division below supplies its own
				' leading break.
				NaslovPodructen = NaslovPodructen & Pat & " " & Patn.Ime
			End If
		End If

		If Divizija <> "" Then
			Dim Dv As New BazaDivizii
			If Dv.Podigni(Divizija, PodigniOpcii.Postoecki, Greska) Then
				NaslovPodructen = NaslovPodructen & vbCrLf & Divizija & " " & Dv.Ime
			End If
		End If

		' The header is built as a text expression of single-quoted pieces joined by +Chr(13)+.
		' Apostrophes are removed from each piece so that none of them can end its literal early;
		' for example, a name containing O'Neil becomes ONeil.
		ImeSif = Trim(BK.Sifra_Kup & " " & BK.ImeKup)
		DobavPodatoci = "'" & Replace(ImeSif, "'", "") & "'+Chr(13)+"

		ImeSif = Replace(Trim(BK.Adresa.Trim & " " & BK.Posta.Trim & "  " & BK.SMesto.Trim), "'", "")
		DobavPodatoci = DobavPodatoci & "'" & ImeSif & "'+Chr(13)+"

		ImeSif = Replace("Tel.: " & BK.Telefon.Trim & " Faks: " & BK.Fax.Trim, "'", "")
		DobavPodatoci = DobavPodatoci & "'" & ImeSif & "'+Chr(13)+"

		' The first entry of the partner's bank-account list is preferred when the list has at
		' least one element; otherwise the account and bank fields stored on the partner record
		' are used.
		If BK.KBankiSite IsNot Nothing AndAlso UBound(BK.KBankiSite) >= 0 Then
			ImeSif = Replace("S-ka: " & BK.KBankiSite(0).Smetka.Trim & "  " & _
			  BK.KBankiSite(0).ImeBanka.Trim, "'", "")
		Else
			ImeSif = Replace("S-ka: " & BK.Ziro.Trim & "  " & BK.Banka.Trim, "'", "")
		End If
		' The last piece has no trailing +Chr(13)+, so the expression ends on the quoted account
		' text.
		DobavPodatoci = DobavPodatoci & "'" & ImeSif & "'"

		' The order type name goes into the main title on its own line, not into the filter
		' subtitle.
		If TipNal <> "" Then
			Dim TN As New BazaTipNal
			If TN.Podigni(TipNal, PodigniOpcii.Postoecki, Greska) Then
				Naslov = Naslov & vbCrLf & TipNal & " " & TN.ImeNal
			End If
		End If

		' Opening balances are fetched only when some start date exists. Otherwise they stay at
		' zero and the card starts from nothing.
		If DatDokOd <> "" Or DatNalOd <> "" Or DatDospOd <> "" Then

			With cm
				.Connection = cn
				.CommandTimeout = TekOpc.TimeOutGolem
				.CommandType = CommandType.StoredProcedure
				.Parameters.Clear()

				.CommandText = "sp_Komint_PrethPromet"

				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", "1"))
				.Parameters.Add(New SqlClient.SqlParameter("@KoiFri", KoiFri))

				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", SifKomint))
				' For each date dimension the "from" bound is null and the "to" bound is the range
				' start minus one day. So a range starting on the 1st gets an opening balance up
				' to the last day of the previous month. A dimension with no start date gets a
				' null "to" bound.
				.Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", DBNull.Value))
				If DatNalOd <> "" Then
					' Convert.ToDateTime throws if the text cannot be parsed as a date, which ends
					' the report before anything is shown.
					.Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", DateAdd(DateInterval.Day, -1, Convert.ToDateTime(DatNalOd))))
				Else
					.Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", DBNull.Value))
				End If

				.Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", DBNull.Value))
				If DatDokOd <> "" Then
					.Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DateAdd(DateInterval.Day, -1, Convert.ToDateTime(DatDokOd))))
				Else
					.Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DBNull.Value))
				End If

				.Parameters.Add(New SqlClient.SqlParameter("@Datum_Dosp_Od", DBNull.Value))
				If DatDospOd <> "" Then
					.Parameters.Add(New SqlClient.SqlParameter("@Datum_Dosp_Do", DateAdd(DateInterval.Day, -1, Convert.ToDateTime(DatDospOd))))
				Else
					.Parameters.Add(New SqlClient.SqlParameter("@Datum_Dosp_Do", DBNull.Value))
				End If

				If Konto <> "" Then
					.Parameters.Add(New SqlClient.SqlParameter("@Kto", Konto))
				Else
					.Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
				End If

				If SifOrgEd <> "" Then
					.Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", SifOrgEd))
				Else
					.Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
				End If
				If GSifOrgEd <> "" Then
					.Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", GSifOrgEd))
				Else
					.Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", DBNull.Value))
				End If

				If Pat <> "" Then
					.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", Pat))
				Else
					.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", DBNull.Value))
				End If
				If TipNal <> "" Then
					' Order type and division codes are converted to integers here, while account,
					' agent and unit codes are passed as text.
					.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Konv.ObjVoInt(TipNal)))
				Else
					.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", DBNull.Value))
				End If
				If Divizija <> "" Then
					.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", Konv.ObjVoInt(Divizija)))
				Else
					.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", DBNull.Value))
				End If

				' Each output parameter is decimal with two decimal places and starts at zero
				' before execution.
				.Parameters.Add(New SqlClient.SqlParameter("@Dolzi", SqlDbType.Decimal))
				.Parameters("@Dolzi").Value = 0 : .Parameters("@Dolzi").Scale = 2 : .Parameters("@Dolzi").Direction = Data.ParameterDirection.Output

				.Parameters.Add(New SqlClient.SqlParameter("@Pobaruva", SqlDbType.Decimal))
				.Parameters("@Pobaruva").Value = 0 : .Parameters("@Pobaruva").Scale = 2
				.Parameters("@Pobaruva").Direction = Data.ParameterDirection.Output

				.Parameters.Add(New SqlClient.SqlParameter("@Plateno_Dolzi", SqlDbType.Decimal))
				.Parameters("@Plateno_Dolzi").Value = 0 : .Parameters("@Plateno_Dolzi").Scale = 2 : .Parameters("@Plateno_Dolzi").Direction = Data.ParameterDirection.Output

				.Parameters.Add(New SqlClient.SqlParameter("@Plateno_Pobar", SqlDbType.Decimal))
				.Parameters("@Plateno_Pobar").Value = 0 : .Parameters("@Plateno_Pobar").Scale = 2 : .Parameters("@Plateno_Pobar").Direction = Data.ParameterDirection.Output

				.Parameters.Add(New SqlClient.SqlParameter("@DolziNeg", SqlDbType.Decimal))
				.Parameters("@DolziNeg").Value = 0 : .Parameters("@DolziNeg").Scale = 2 : .Parameters("@DolziNeg").Direction = Data.ParameterDirection.Output

				.Parameters.Add(New SqlClient.SqlParameter("@PobaruvaNeg", SqlDbType.Decimal))
				.Parameters("@PobaruvaNeg").Value = 0 : .Parameters("@PobaruvaNeg").Scale = 2 : .Parameters("@PobaruvaNeg").Direction = Data.ParameterDirection.Output

				.ExecuteNonQuery()
				' Only these four outputs are read back; they become the opening debit and credit
				' figures passed to KarticaIOS.
				DolzPreAmbDef = Convert.ToDecimal(.Parameters("@Dolzi").Value)
				PobarPreAmb = Convert.ToDecimal(.Parameters("@Pobaruva").Value)
				PobarVoAmbNeg = Convert.ToDecimal(.Parameters("@PobaruvaNeg").Value)
				DolziOdNeg = Convert.ToDecimal(.Parameters("@DolziNeg").Value)
			End With

		End If

		With cm
			.Connection = cn
			.CommandTimeout = TekOpc.TimeOutGolem
			.CommandType = CommandType.StoredProcedure
			.Parameters.Clear()

			' Clearing the parameters first ensures the main procedure receives only its own set,
			' not the leftover opening-balance parameters.
			.CommandText = StSP

			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", SifKomint))
			.Parameters.Add(New SqlClient.SqlParameter("@KoiFri", KoiFri))
			.Parameters.Add(New SqlClient.SqlParameter("@Podred", Podr))
			If DatDokOd = "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", DBNull.Value))
			Else
				' Unlike the opening-balance call, the main query receives both bounds of every
				' range, each as null when its text is empty.
				.Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
			End If
			If DatDokDo = "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DBNull.Value))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
			End If

			If DatNalOd = "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", DBNull.Value))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
			End If
			If DatNalDo = "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", DBNull.Value))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
			End If

			If DatDospOd = "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@Datum_Dosp_Od", DBNull.Value))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@Datum_Dosp_Od", Convert.ToDateTime(DatDospOd)))
			End If
			If DatDospDo = "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@Datum_Dosp_Do", DBNull.Value))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@Datum_Dosp_Do", Convert.ToDateTime(DatDospDo)))
			End If

			If SifOrgEd = "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
			Else
				' Here the unit code must be numeric, because Convert.ToInt32 throws otherwise.
				' The earlier call passed the same code as text.
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
			End If
			If GSifOrgEd <> "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", GSifOrgEd))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", DBNull.Value))
			End If

			If TipNal <> "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Konv.ObjVoInt(TipNal)))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", DBNull.Value))
			End If
			If Divizija <> "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", Konv.ObjVoInt(Divizija)))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", DBNull.Value))
			End If

			If Konto = "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@Kto", Konto))
			End If

			If Pat <> "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", Pat))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", DBNull.Value))
			End If

		End With
		' The report receives the layout name, a second procedure name and the three title texts
		' built above.
		Rpt = New WTrgP.IzvPreglFin(ImeReport, "sp_KartIOS_Komint", Naslov, DatOd, NaslovPodructen)
		Rpt.Text = Naslov

		Rpt.OutPutNa = EkranPrinter
		' The prepared command is handed to the report rather than executed here.
		Rpt.PostTekRep(cm)
		' When the opening-balance call was skipped, the balance arguments reach the report as
		' zero.
		Rpt.KarticaIOS(DolzPreAmbDef, PobarPreAmb, PobarVoAmb, PobarVoAlt, DolziOdNeg, PobarVoAmbNeg, Podreduvanje.Nema, DaNe.Ne, "", KomintPrikDat, DobavPodatoci, "")

		Rpt.Startuvaj()
		' Only the "E" and "G" output targets open the report window after it starts.
		If EkranPrinter = "E" Or EkranPrinter = "G" Then Rpt.Show()
	End Sub

End Class
