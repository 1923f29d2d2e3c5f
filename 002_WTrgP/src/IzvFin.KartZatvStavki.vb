' Builds the closed-items card report for one business partner and hands it to a report form. It
' checks the partner, builds a title, a filter caption and a partner header expression. When any
' start date is given, it calls sp_Komint_PrethPromet on the shared connection to fetch opening
' balances for the period before that start. It then loads the same SqlCommand with
' sp_Kart_ZatvStavki and the full filter set, without running it. The form receives the command,
' the balances and the captions, then is started and shown only for screen output.
Imports WTrgP.Konstanti
Imports WTrgP.Sub_Procedures
Imports WTrgP.Strings_Procedures
Imports System.Data.SqlClient

Partial Public Class IzvFin

    'Ova e efikasnata procedura za kartica zatvoreni stavki

    Public Shared Sub KartZatvStavki(ByVal EkranPrinter As String, _
     ByVal SifKomint As String, ByVal SifOrgEd As String, ByVal Konto As String, _
     ByVal DatDokOd As String, ByVal DatDokDo As String, _
     ByVal DatNalOd As String, ByVal DatNalDo As String, _
     ByVal GSifOrgEd As String, _
     ByVal PokojDat As Podreduvanje, _
     ByVal DatDospOd As String, ByVal DatDospDo As String, ByVal PlatNeplat As String, _
     ByVal KupDob As KupuvacDobavuvac)

        ' A single command object serves both the opening-balance call and the report call, so
        ' each use begins with Parameters.Clear to drop the previous parameter set.
        Dim Cmd As SqlCommand
        Cmd = New SqlCommand
        ' These six balances are set only by the opening-balance call; with no start date they
        ' stay at zero when passed to KarticaIOS.
        Dim DolziA, DolziNegA As Decimal
        Dim DolziR, DolziNegR As Decimal
        Dim DolziZaOsnov, DolziNegPocetno As Decimal
        ' The table and procedure names are passed to the IzvPreglFin constructor; the procedure
        ' name is also the CommandText of the report command.
        Const cImeCrystalTabela As String = "crKartKomZatvStavki"
        Const cImeSPSnimanje As String = "sp_Kart_ZatvStavki"
        Dim cSoIzraz As String
        Dim cSOrgED As String
        Dim cKto As String
        Dim cNaslov As String
        Dim cNasIzv As String
        Dim cKupDob As String
        Dim rsKomint As BazaKomint
        Dim cPrikaziDatNa As String
        Dim cForm As IzvPreglFin
        Dim cText As String
        Dim cKoeFri As String
        Dim Pret1 As String
        cNaslov = "PREGLED NA ZATVORENI STAVKI"
        cSOrgED = ""
        cSoIzraz = ""
        cNasIzv = "N"
        ' The default "1" is kept for KupDob.Kupuvac or any value the branches below do not match;
        ' "2" selects supplier and "0" both roles, and the same code goes to both procedures as
        ' @Sifra_Za.
        cKupDob = "1"
        rsKomint = New BazaKomint
        ' This setting is read once and only forwarded to KarticaIOS.
        cPrikaziDatNa = TekParam.ZemiStr("KartKomint_PrikDat")
        Pret1 = ""
        cText = ""
        cKoeFri = ""
        cKto = ""
        Dim cXX As New IzvIfcKom

        ' An empty partner code stops the method before any database access.
        If SifKomint = "" Then
            Msg.Por("VnKomint") : Exit Sub
        End If
        If KupDob = KupuvacDobavuvac.Dobavuvac Then
            cKupDob = "2" : cNaslov = cNaslov + " - DOBAVUVA^"
        ElseIf KupDob = KupuvacDobavuvac.IKupIDob Then
            cKupDob = "0" : cNaslov = cNaslov + " - KAKO KUPUVA^ I DOBAVUVA^"
        ElseIf KupDob = KupuvacDobavuvac.Kupuvac Then
            cNaslov = cNaslov + " - KUPUVA^"
        End If

        Dim lGreska As Greski
        Dim PolSoIzraz As IzvIfc.PolinjaReport


        ' The partner must already exist; otherwise the method shows a message and exits, so every
        ' later rsKomint field read refers to a loaded record.
        If Not rsKomint.Podigni(SifKomint.Trim, PodigniOpcii.Postoecki, lGreska) Then
            Msg.Por("NepozKomint") : Exit Sub
        End If

        ' The caption line uses the report field's own text when IzvIfcKom defines one, and a
        ' built-in wording otherwise; the range appears if either end is set.
        If DatDokOd <> "" Or DatDokDo <> "" Then
            If cXX.NajdiPoleReportIma("kkDatDokOd", PolSoIzraz) Then
                cSoIzraz = PolSoIzraz.Tekst & _
                Konv.DateTimeVoDat(DatDokOd) & " to " & Konv.DateTimeVoDat(DatDokDo) & Chr(13) + Chr(10)
            Else
                cSoIzraz = "dokumenti od " + Konv.DateTimeVoDat(DatDokOd) + " do " + _
                Konv.DateTimeVoDat(DatDokDo) + Chr(13) + Chr(10)
            End If
        End If
        ' Order-date text is appended after the document-date line, so both ranges can appear,
        ' each ending with CR LF.
        If DatNalOd <> "" Or DatNalDo <> "" Then
            If cXX.NajdiPoleReportIma("kkDatNalOd", PolSoIzraz) Then
                cSoIzraz = cSoIzraz & PolSoIzraz.Tekst & _
                Konv.DateTimeVoDat(DatNalOd) & " to " & Konv.DateTimeVoDat(DatNalDo) & _
                Chr(13) + Chr(10)
            Else
                cSoIzraz = cSoIzraz & "nalozi od " + Konv.DateTimeVoDat(DatNalOd) + " do " + _
                Konv.DateTimeVoDat(DatNalDo) & Chr(13) + Chr(10)
            End If
        End If

        ' A single organisational unit takes precedence over a group in the caption, although both
        ' codes still go to the procedures; a failed lookup adds nothing to the caption.
        If SifOrgEd <> "" Then
            Dim rsOrgEd As New BazaOrgEd
            If rsOrgEd.Podigni(SifOrgEd, PodigniOpcii.Postoecki, lGreska) Then
                cSOrgED = SifOrgEd + " " + rsOrgEd.ImeOE + Chr(13) + Chr(10)
            End If
        ElseIf GSifOrgEd <> "" Then
            Dim rsGrOrgEd As New BazaGrOrg
            If rsGrOrgEd.Podigni(GSifOrgEd, PodigniOpcii.Postoecki, lGreska) Then
                cSOrgED = cSOrgED + GSifOrgEd + " " + rsGrOrgEd.ImeGrOrg + Chr(13) + Chr(10)
            End If
        End If

        If Konto <> "" Then
            ' cKto becomes "D" whenever an account is given, even if the lookup below fails and no
            ' account name reaches the caption.
            cKto = "D"
            Dim rsAnal As New BazaAnal
            If rsAnal.Podigni(Konto, PodigniOpcii.Postoecki, lGreska) Then
                cSOrgED = cSOrgED + Konto + " " + rsAnal.ImeAnal
            End If
        End If

        ' cText is a formula-style expression, a chain of single-quoted literals joined by
        ' +Chr(13)+, so each piece ends on its own line in the report.
        cKoeFri = Trim(rsKomint.Sifra_Kup + " " + rsKomint.ImeKup)
        ' Apostrophes are removed rather than escaped; a name such as A'B becomes 'AB', keeping
        ' the literal's quotes balanced.
        cText = "'" & (Replace(cKoeFri, "'", "")) & "'+Chr(13)+"

        cKoeFri = Replace(Trim(rsKomint.Adresa.Trim & " " & rsKomint.Posta.Trim & _
        "  " & rsKomint.SMesto.Trim), "'", "")
        cText = cText & "'" & cKoeFri & "'" & "+Chr(13)+"

        cKoeFri = Replace("Tel.: " & rsKomint.Telefon.Trim & " Faks: " & rsKomint.Fax.Trim, "'", "")
        cText = cText & "'" & cKoeFri & "'" & "+Chr(13)+"

        ' The first entry of KBankiSite is used when the list exists and has at least one element;
        ' otherwise the older Ziro and Banka fields supply the account line.
        If rsKomint.KBankiSite IsNot Nothing AndAlso UBound(rsKomint.KBankiSite) >= 0 Then
            cKoeFri = Replace("S-ka: " & rsKomint.KBankiSite(0).Smetka.Trim & _
            "  " & rsKomint.KBankiSite(0).ImeBanka.Trim, "'", "")
        Else
            cKoeFri = Replace("S-ka: " & rsKomint.Ziro.Trim & "  " & rsKomint.Banka.Trim, "'", "")
        End If
        cText = cText & "'" & cKoeFri & "'" & "+Chr(13)+"

        cKoeFri = Replace("EDB: " & rsKomint.Danocen.Trim, "'", "")
        ' The tax number is the last piece, so no trailing +Chr(13)+ is added.
        cText = cText & "'" & cKoeFri & "'"

        'Odi vo prometot pred poc datum
        If DatDokOd <> "" Or DatNalOd <> "" Or DatDospOd <> "" Then
            With Cmd
                ' The large timeout from TekOpc applies to both procedure calls; cn is the shared
                ' connection the command runs on.
                .Connection = cn : .CommandTimeout = TekOpc.TimeOutGolem
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                .CommandText = "sp_Komint_PrethPromet"

                'Pocekovo saldo po datum na nalog
                .Parameters.Add(New SqlParameter("@Sifra_Za", cKupDob))
                .Parameters.Add(New SqlParameter("@KoiFri", PlatNeplat))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", SifKomint))
                ' Every lower bound is null and every upper bound is the day before the chosen
                ' start, so the procedure sums all movement before the report period.
                .Parameters.Add(New SqlParameter("@Datum_Nal_Od", DBNull.Value))
                ' Convert.ToDateTime parses with the current culture and throws if the text is not
                ' a valid date.
                If DatNalOd <> "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Nal_Do", _
                               DateAdd(DateInterval.Day, -1, Convert.ToDateTime(DatNalOd))))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DBNull.Value))
                End If
                'Pocekovo saldo po datum na dokument
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
                If DatDokOd <> "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Dok_Do", _
                              DateAdd(DateInterval.Day, -1, Convert.ToDateTime(DatDokOd))))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
                End If
                'Pocekovo saldo po datum na dospevanje
                .Parameters.Add(New SqlParameter("@Datum_Dosp_Od", DBNull.Value))
                If DatDospOd <> "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Dosp_Do", _
                              DateAdd(DateInterval.Day, -1, Convert.ToDateTime(DatDospOd))))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Dosp_Do", DBNull.Value))
                End If

                'Pocekovo saldo po konto
                If Konto <> "" Then
                    .Parameters.Add(New SqlParameter("@Kto", Konto))
                Else
                    .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
                End If
                'Pocekovo saldo po Org Ed
                If SifOrgEd <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_OE", SifOrgEd))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
                End If
                'Pocekovo saldo po grupa Org ED
                If GSifOrgEd <> "" Then
                    .Parameters.Add(New SqlParameter("@Koi_OE", GSifOrgEd))
                Else
                    .Parameters.Add(New SqlParameter("@Koi_OE", DBNull.Value))
                End If



                ' The six outputs are declared as decimals with scale 2 and start at zero.
                .Parameters.Add(New SqlParameter("@Dolzi", SqlDbType.Decimal))
                .Parameters("@Dolzi").Value = 0
                .Parameters("@Dolzi").Scale = 2
                .Parameters("@Dolzi").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlParameter("@Pobaruva", SqlDbType.Decimal))
                .Parameters("@Pobaruva").Value = 0
                .Parameters("@Pobaruva").Scale = 2
                .Parameters("@Pobaruva").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlParameter("@Plateno_Dolzi", SqlDbType.Decimal))
                .Parameters("@Plateno_Dolzi").Value = 0
                .Parameters("@Plateno_Dolzi").Scale = 2
                .Parameters("@Plateno_Dolzi").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlParameter("@Plateno_Pobar", SqlDbType.Decimal))
                .Parameters("@Plateno_Pobar").Value = 0
                .Parameters("@Plateno_Pobar").Scale = 2
                .Parameters("@Plateno_Pobar").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlParameter("@DolziNeg", SqlDbType.Decimal))
                .Parameters("@DolziNeg").Value = 0
                .Parameters("@DolziNeg").Scale = 2
                .Parameters("@DolziNeg").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlParameter("@PobaruvaNeg", SqlDbType.Decimal))
                .Parameters("@PobaruvaNeg").Value = 0
                .Parameters("@PobaruvaNeg").Scale = 2
                .Parameters("@PobaruvaNeg").Direction = ParameterDirection.Output

                ' The procedure runs at once; its outputs are read immediately after.
                .ExecuteNonQuery()
                ' @Dolzi goes to DolziZaOsnov, @Pobaruva to DolziA, @Plateno_Dolzi to DolziR,
                ' @Plateno_Pobar to DolziNegA, @PobaruvaNeg to DolziNegPocetno and @DolziNeg to
                ' DolziNegR; the positional order in KarticaIOS depends on this mapping.
                DolziZaOsnov = Convert.ToDecimal(.Parameters("@Dolzi").Value)
                DolziA = Convert.ToDecimal(.Parameters("@Pobaruva").Value)
                DolziR = Convert.ToDecimal(.Parameters("@Plateno_Dolzi").Value)
                DolziNegA = Convert.ToDecimal(.Parameters("@Plateno_Pobar").Value)
                DolziNegPocetno = Convert.ToDecimal(.Parameters("@PobaruvaNeg").Value)
                DolziNegR = Convert.ToDecimal(.Parameters("@DolziNeg").Value)

            End With
        End If

        ' The command is only prepared here; running it is left to the form it is handed to.
        With Cmd
            .Connection = cn : .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = cImeSPSnimanje

            ' Parameter order differs from the first call but each value is added by name; empty
            ' strings map to DBNull so the procedure treats that filter as open.
            .Parameters.Add(New SqlParameter("@Sifra_Za", cKupDob))
            .Parameters.Add(New SqlParameter("@Sifra_Kup", SifKomint))
            .Parameters.Add(New SqlParameter("@KoiFri", PlatNeplat))
            If DatDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", _
                                                          DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", _
                                                          Convert.ToDateTime(DatDokOd)))
            End If
            If DatDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", _
                                                          DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", _
                                                          Convert.ToDateTime(DatDokDo)))
            End If
            If DatNalOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Nal_Od", _
                                                          DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Nal_Od", _
                                                          Convert.ToDateTime(DatNalOd)))
            End If
            If DatNalDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Nal_Do", _
                                                          DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Nal_Do", _
                                                          Convert.ToDateTime(DatNalDo)))
            End If
            If DatDospOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dosp_Od", _
                                                          DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dosp_Od", _
                                                          Convert.ToDateTime(DatDospOd)))
            End If
            If DatDospDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dosp_Do", _
                                                          DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dosp_Do", _
                                                          Convert.ToDateTime(DatDospDo)))
            End If

            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", _
                                                          DBNull.Value))
            Else
                ' Here the unit code must be numeric, since Convert.ToInt32 throws on other text;
                ' the opening-balance call sent it as a string.
                .Parameters.Add(New SqlParameter("@Sifra_OE", _
                                                          Convert.ToInt32(SifOrgEd)))
            End If

            If GSifOrgEd <> "" Then
                .Parameters.Add(New SqlParameter("@Koi_OE", GSifOrgEd))
            Else
                .Parameters.Add(New SqlParameter("@Koi_OE", DBNull.Value))
            End If

            If Konto = "" Then
                .Parameters.Add(New SqlParameter("@Kto", _
                                                          DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Konto))
            End If
        End With

        ' Title, filter caption and unit/account caption are fixed at construction; the caption
        ' line is empty when no dates were chosen.
        cForm = New IzvPreglFin(cImeCrystalTabela, cImeSPSnimanje, cNaslov, cSoIzraz, cSOrgED)
        cForm.Text = cNaslov
        ' The same output code later decides whether the form is shown.
        cForm.OutPutNa = EkranPrinter
        ' The prepared report command is passed here, before KarticaIOS and Startuvaj, so the form
        ' holds it when it starts.
        cForm.PostTekRep(Cmd)

        'Vo formata se vikaat i site drugi proc.
        cForm.KarticaIOS(DolziZaOsnov, DolziA, DolziR, DolziNegA, DolziNegR, DolziNegPocetno, _
        PokojDat, DaNe.Ne, "", cPrikaziDatNa, cText, cKto)
        cForm.Startuvaj()
        ' The form is shown only for "E" or "G"; for any other output code it is started but not
        ' shown.
        If (EkranPrinter = "E") Or (EkranPrinter = "G") Then
            cForm.Show()
        End If

    End Sub

End Class
