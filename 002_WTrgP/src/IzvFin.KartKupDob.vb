' Builds and launches a financial card or open-items statement (IOS) report for one business
' partner. It loads the partner and assembles header text from the filters and a quoted address
' expression. It then picks the report template, title and stored procedure from the IOS,
' second-database and per-division flags. When any start date is given, a prior-turnover procedure
' first runs on the shared SqlCommand to get the opening amounts before the period. The same
' command is then cleared, set up for the main procedure and handed unexecuted to IzvPreglFin with
' those amounts, so the opening call must finish before the command is reused.
Imports System.Data.SqlClient
Imports WTrgP.modPrv

Partial Public Class IzvFin

    ''' <summary>
    ''' Date arguments are strings: an empty string means no bound, and any other value goes through
    ''' Convert.ToDateTime, so unparseable text throws. Exits after a message, without building a
    ''' report, when the partner code is empty or the partner cannot be loaded.
    ''' </summary>
    Public Shared Sub KartKupDob(ByVal EkranPrinter As String, ByVal SifKomint As String, ByVal SifOrgEd As String, ByVal Konto As String, ByVal KupDob As KupuvacDobavuvac, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal DatNalOd As String, ByVal DatNalDo As String, ByVal DaliIOS As DaNe, ByVal GSifOrgEd As String, ByVal PoKojDat As Podreduvanje, ByVal DatDospOd As String, ByVal DatDospDo As String, ByVal KtoKontra As String, ByVal KFKtoKontra As DaNe, ByVal Prored As DaNe, ByVal Baza2 As String, ByVal TipNal As String, ByVal Divizija As String, ByVal PoDivizii As DaNe, ByVal PrikPrebPrethProm As DaNe)

        ' One command object serves both the opening-balance call and the main report query, on
        ' the shared connection cn.
        Dim mCmd As New SqlClient.SqlCommand
        Dim decWDol As Decimal
        Dim ForReport As IzvPreglFin
        Dim ImeRep As String
        Dim ImeOrgEd As String
        Dim ImeRepDat As String
        Dim ImeRepPaz As String
        Dim KoiFriki As String
        Dim Greska As Greski
        ' These stay at zero unless the opening-balance call runs; the two Ist amounts are read
        ' back only in IOS mode.
        Dim decIstPlateno As Decimal, decIstPobar As Decimal, decDolgovi As Decimal
        Dim ImeBaza As String
        ' Defaults for the card report; the IOS flag, the second database and the division flag
        ' may replace them further down.
        Dim ImeCrRep As String = "crKartIKupIDob"
        Dim strSQL As String = "sp_KartIOS_Komint"
        Dim SQLZaFinKart As String = "sp_KartIOS_Komint"
        Dim AdresSetovi As String
        Dim strAnalitSemetka As String
        Dim strPrikDat As String

        '12.09.2005
        Dim strPrikPrethProm As String

        '23.09.2005
        Dim strKfKto2 As String

        ImeBaza = UCase(resOpisi.GetStrRob("rt-analkart_komint"))
        ImeOrgEd = ""
        ImeRepDat = ""
        Dim BKomint As New BazaKomint
        ' Read once from the current parameters and passed to KarticaIOS unchanged.
        strPrikDat = TekParam.ZemiStr("KartKomint_PrikDat")

        ' The procedures take flags as one-letter strings, so each DaNe option is turned into
        ' "D"/"N" (or "P") before use.
        strKfKto2 = "N"

        '19.09.2005
        Dim strProR As String = "N"

        AdresSetovi = ""
        ImeRep = ""
        ImeRepPaz = ""

        '12.09.2005
        strPrikPrethProm = "N"

        ' The partner code is the only argument that is required; all other filters may be empty.
        If SifKomint = "" Then
            Msg.Por("VnKomint") : Exit Sub
        End If

        If KFKtoKontra = DaNe.Da Then
            strKfKto2 = "D"
        End If

        If Prored = DaNe.Da Then
            strProR = "D"
        End If

        '27.09.2005
        If PoDivizii = DaNe.Da Then
            ' This choice is overridden when a second database is given, because the Baza2 check
            ' further down runs later and also sets strSQL.
            strSQL = "sp_KartIOS_Komint_Divizii"
        End If

        '12.09.2005
        If PrikPrebPrethProm = DaNe.Da Then
            ' "P" instead of "N" is passed to Prikazi at the end to show the prior turnover.
            strPrikPrethProm = "P"
        End If
        With BKomint
            ' Loads the partner record; every header and address field below is read from BKomint.
            If .Podigni(SifKomint.Trim, PodigniOpcii.Postoecki, Greska) = False Then
                Msg.Por("NepozKomint") : Exit Sub
            End If
            ' Either bound alone is enough to add the document-date line to the report header.
            If DatDokOd <> "" Or DatDokDo <> "" Then
                ImeRepDat = resOpisi.GetStrRob("p-dok_od") & Konv.DateTimeVoDat(DatDokOd) & resOpisi.GetStrRob("p-do") & Konv.DateTimeVoDat(DatDokDo) & vbCrLf
            End If

            If Not (DatNalOd = "" And DatNalDo = "") Then
                ImeRepDat = ImeRepDat & resOpisi.GetStrRob("p-nal_od") & Konv.DateTimeVoDat(DatNalOd) & resOpisi.GetStrRob("p-do") & Konv.DateTimeVoDat(DatNalDo) & vbCrLf
            End If

            If Konto <> "" Then
                ' Marks that an account filter was given; passed to KarticaIOS as the last
                ' argument.
                ImeRepPaz = "D"
                Dim BAna As New BazaAnal
                If BAna.Podigni(Konto, PodigniOpcii.Postoecki, Greska) = True Then
                    ' The account text is added only when the account exists; an unknown account
                    ' still filters the queries but adds nothing to the header.
                    ImeRepDat = ImeRepDat & Konto & " " & BAna.ImeAnal
                End If
            End If
            ' A single organisational unit takes precedence over a unit group for the header text;
            ' both codes are still sent to the procedures.
            If SifOrgEd <> "" Then
                Dim BOrgEd As New BazaOrgEd
                If BOrgEd.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) = True Then
                    ImeOrgEd = SifOrgEd & " " & BOrgEd.ImeOE
                End If
            ElseIf GSifOrgEd <> "" Then
                Dim BGrOrgEd As New BazaGrOrg
                If BGrOrgEd.Podigni(GSifOrgEd, PodigniOpcii.Postoecki, Greska) = True Then
                    ImeOrgEd = GSifOrgEd & " " & BGrOrgEd.ImeGrOrg
                End If
            End If

            If TipNal <> "" Then
                Dim BTipNal As New BazaTipNal
                If BTipNal.Podigni(TipNal, PodigniOpcii.Postoecki, Greska) = True Then
                    ImeRepDat = ImeRepDat & vbCrLf & TipNal & " " & BTipNal.ImeNal
                End If
            End If

            If Divizija <> "" Then
                Dim BDiv As New BazaDivizii
                If BDiv.Podigni(Divizija, PodigniOpcii.Postoecki, Greska) = True Then
                    ' The division name goes on a new line under the unit text, so it also appears
                    ' when no unit was chosen.
                    ImeOrgEd = ImeOrgEd & vbCrLf & Divizija & " " & BDiv.Ime
                End If
            End If

            ' Apostrophes are removed from every piece because each piece is wrapped in single
            ' quotes and joined with +Chr(13)+, which would break on an embedded quote; a name
            ' containing an apostrophe is shown without it.
            ImeRep = Replace(Trim(.Sifra_Kup & " " & .ImeKup), "'", "")
            AdresSetovi = "'" & ImeRep & "'+Chr(13)+"

            ImeRep = Replace(Trim(.Adresa.Trim & " " & .Posta.Trim & "  " & .SMesto.Trim), "'", "")
            ' Address, postal code and place make the second line of the expression.
            AdresSetovi = AdresSetovi & "'" & ImeRep & "'+Chr(13)+"

            '05.10.2008
            ImeRep = Replace(resOpisi.GetStrRob("fa-tel") & .Telefon.Trim & " " & resOpisi.GetStrRob("p-fax") & .Fax.Trim, "'", "")
            ' Phone and fax labels come from resources and make the third line.
            AdresSetovi = AdresSetovi & "'" & ImeRep & "'+Chr(13)+"

            '24.01.2006
            If .KBankiSite IsNot Nothing AndAlso UBound(.KBankiSite) >= 0 Then
                ' The first bank account in KBankiSite is preferred; the older Ziro and Banka
                ' fields are used only when the list is missing or empty.
                ImeRep = Replace(resOpisi.GetStrRob("fa-ska_br") & .KBankiSite(0).Smetka.Trim & "  " & .KBankiSite(0).ImeBanka.Trim, "'", "")
            Else
                ImeRep = Replace(resOpisi.GetStrRob("fa-ska_br") & .Ziro.Trim & "  " & .Banka.Trim, "'", "")
            End If
            AdresSetovi = AdresSetovi & "'" & ImeRep & "'+Chr(13)+"
            ' The tax number label depends on the configured country.
            If TekParam.Drzava = "SR" Then
                ImeRep = Replace("PIB: " & .Danocen.Trim, "'", "")
            Else
                ImeRep = Replace("EDB: " & .Danocen.Trim, "'", "")
            End If

            ' The last piece has no trailing +Chr(13)+, so the finished expression holds five
            ' quoted lines joined by four line breaks.
            AdresSetovi = AdresSetovi & "'" & ImeRep & "'"

            If DaliIOS = DaNe.Da Then
                ' KoiFriki goes to both procedures as @KoiFri: "N" in IOS mode, "S" for the card.
                KoiFriki = "N"
                ImeCrRep = "crPrIOSKom"
                ImeBaza = UCase(resOpisi.GetStrRob("rt-ios_kupdob"))
            Else
                KoiFriki = "S"
                ImeCrRep = "crKartIKupIDob"
                ImeBaza = UCase(resOpisi.GetStrRob("rt-analkart_komint"))
            End If

            '01.03.2010
            If Baza2.Trim <> "" Then
                ' A second database switches the main procedure regardless of the division flag.
                strSQL = "sp_KartIOS_Komint_DveBazi"
            End If

            strAnalitSemetka = "0"

            ' Only start dates trigger the opening balance; with only end dates given, the opening
            ' amounts stay at zero.
            If DatDokOd <> "" OrElse DatNalOd <> "" OrElse DatDospOd <> "" Then

                With mCmd
                    .Connection = cn
                    .CommandTimeout = TekOpc.TimeOutGolem
                    .CommandType = CommandType.StoredProcedure
                    ' Clears whatever parameters the command already holds before this call's
                    ' parameters are added.
                    .Parameters.Clear()

                    '01.03.2010
                    If Baza2.Trim <> "" Then
                        ' Uses the same precedence as the main query: a second database wins over
                        ' per-division mode.
                        .CommandText = "sp_Komint_PrethPromet_DveBazi"
                        .Parameters.Add(New SqlParameter("@Baza2", Baza2))
                    Else
                        If PoDivizii = DaNe.Da Then
                            .CommandText = "sp_Komint_PrethPromet_Divizii"
                        Else
                            .CommandText = "sp_Komint_PrethPromet"
                        End If
                    End If

                    .Parameters.Add(New SqlParameter("@Sifra_Za", strAnalitSemetka)) 'NOVO
                    .Parameters.Add(New SqlParameter("@KoiFri", KoiFriki))
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", SifKomint))
                    '23.09.2005
                    .Parameters.Add(New SqlParameter("@Datum_Nal_Od", DBNull.Value))
                    If DatNalOd <> "" Then
                        '16 Decembar 2003, KoiFriki u parameters
                        .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DateAdd(DateInterval.Day, -1, Convert.ToDateTime(DatNalOd))))
                    Else
                        .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DBNull.Value))
                    End If

                    .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
                    If DatDokOd <> "" Then
                        ' The same day-before rule applies to document and due dates; each bound
                        ' is sent as null when its start date is empty.
                        .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DateAdd(DateInterval.Day, -1, Convert.ToDateTime(DatDokOd))))
                    Else
                        .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
                    End If

                    .Parameters.Add(New SqlParameter("@Datum_Dosp_Od", DBNull.Value))
                    If DatDospOd <> "" Then
                        .Parameters.Add(New SqlParameter("@Datum_Dosp_Do", DateAdd(DateInterval.Day, -1, Convert.ToDateTime(DatDospOd))))
                    Else
                        .Parameters.Add(New SqlParameter("@Datum_Dosp_Do", DBNull.Value))
                    End If

                    If Konto <> "" Then
                        .Parameters.Add(New SqlParameter("@Kto", Konto))
                    Else
                        .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
                    End If

                    '26.10.2007
                    If KtoKontra <> "" Then
                        .Parameters.Add(New SqlParameter("@Kto2", KtoKontra))
                    Else
                        .Parameters.Add(New SqlParameter("@Kto2", DBNull.Value))
                    End If

                    '23.09.2005
                    .Parameters.Add(New SqlParameter("@KFKto2", strKfKto2))

                    If SifOrgEd <> "" Then
                        .Parameters.Add(New SqlParameter("@Sifra_OE", SifOrgEd))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
                    End If
                    If GSifOrgEd <> "" Then
                        .Parameters.Add(New SqlParameter("@Koi_OE", GSifOrgEd))
                    Else
                        .Parameters.Add(New SqlParameter("@Koi_OE", DBNull.Value))
                    End If

                    '01.03.2010
                    If Baza2.Trim = "" Then
                        If TipNal <> "" Then
                            .Parameters.Add(New SqlParameter("@Sifra_Nal", Konv.ObjVoInt(TipNal)))
                        Else
                            .Parameters.Add(New SqlParameter("@Sifra_Nal", DBNull.Value))
                        End If

                        If Divizija <> "" Then
                            .Parameters.Add(New SqlParameter("@Sifra_Div", Konv.ObjVoInt(Divizija)))
                        Else
                            .Parameters.Add(New SqlParameter("@Sifra_Div", DBNull.Value))
                        End If

                    End If

                    ' All four amounts are output parameters with two decimal places, set to 0
                    ' before the call.
                    .Parameters.Add(New SqlParameter("@Dolzi", SqlDbType.Decimal))
                    .Parameters("@Dolzi").Value = 0
                    .Parameters("@Dolzi").Scale = 2
                    .Parameters("@Dolzi").Direction = ParameterDirection.Output
                    .Parameters.Add(New SqlParameter("@Pobaruva", SqlDbType.Decimal))
                    .Parameters("@Pobaruva").Value = 0
                    .Parameters("@Pobaruva").Scale = 2
                    .Parameters("@Pobaruva").Direction = ParameterDirection.Output
                    'Only for IOS
                    '19.01.2005
                    .Parameters.Add(New SqlParameter("@Plateno_Dolzi", SqlDbType.Decimal))

                    .Parameters("@Plateno_Dolzi").Value = 0
                    .Parameters("@Plateno_Dolzi").Scale = 2
                    .Parameters("@Plateno_Dolzi").Direction = ParameterDirection.Output
                    .Parameters.Add(New SqlParameter("@Plateno_Pobar", SqlDbType.Decimal))
                    .Parameters("@Plateno_Pobar").Value = 0
                    .Parameters("@Plateno_Pobar").Scale = 2
                    .Parameters("@Plateno_Pobar").Direction = ParameterDirection.Output
                    ' Runs synchronously; the outputs can be read only after this returns.
                    .ExecuteNonQuery()

                    ' @Dolzi becomes the first and @Pobaruva the second opening amount passed to
                    ' KarticaIOS.
                    decWDol = Convert.ToDecimal(.Parameters("@Dolzi").Value)

                    decDolgovi = Convert.ToDecimal(.Parameters("@Pobaruva").Value)

                    ' The paid amounts are read only for IOS; for the card they stay at zero.
                    If DaliIOS = DaNe.Da Then
                        'Only for IOS
                        decIstPlateno = Convert.ToDecimal(.Parameters("@Plateno_Dolzi").Value)
                        decIstPobar = Convert.ToDecimal(.Parameters("@Plateno_Pobar").Value)
                    End If
                End With

            End If

            ' This command is configured but not executed here; PostTekRep receives it, so every
            ' parameter must be set before the hand-over.
            With mCmd
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem
                .CommandType = CommandType.StoredProcedure
                ' Drops the opening-balance parameters left on the shared command so they are not
                ' sent again.
                .Parameters.Clear()
                .CommandText = strSQL
                '01.03.2010
                If Baza2.Trim <> "" Then
                    .Parameters.Add(New SqlParameter("@Baza2", Baza2))
                Else

                    If TipNal <> "" Then
                        .Parameters.Add(New SqlParameter("@Sifra_Nal", Konv.ObjVoInt(TipNal)))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Nal", DBNull.Value))
                    End If

                    If Divizija <> "" Then
                        .Parameters.Add(New SqlParameter("@Sifra_Div", Konv.ObjVoInt(Divizija)))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Div", DBNull.Value))
                    End If

                End If

                If strAnalitSemetka = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Za", DBNull.Value)) 'NOVO
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Za", strAnalitSemetka)) 'NOVO
                End If

                .Parameters.Add(New SqlParameter("@Sifra_Kup", SifKomint))
                .Parameters.Add(New SqlParameter("@KoiFri", KoiFriki))

                If DatDokOd = "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
                Else
                    ' Here the requested bounds are sent as given, unlike the opening call which
                    ' shifts them one day back.
                    .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
                End If

                If DatDokDo = "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
                End If
                If DatNalOd = "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Nal_Od", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
                End If

                If DatNalDo = "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
                End If

                If DatDospOd = "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Dosp_Od", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Dosp_Od", Convert.ToDateTime(DatDospOd)))
                End If

                If DatDospDo = "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Dosp_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Dosp_Do", Convert.ToDateTime(DatDospDo)))
                End If

                If SifOrgEd = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
                Else
                    ' Unlike the opening call, the unit code is converted to an integer here, so a
                    ' non-numeric code throws FormatException.
                    .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
                End If

                If GSifOrgEd <> "" Then
                    .Parameters.Add(New SqlParameter("@Koi_OE", GSifOrgEd))
                Else
                    .Parameters.Add(New SqlParameter("@Koi_OE", DBNull.Value))
                End If

                If Konto = "" Then
                    .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Kto", Konto))
                End If

                If KtoKontra <> "" Then
                    .Parameters.Add(New SqlParameter("@Kto2", KtoKontra))
                Else
                    .Parameters.Add(New SqlParameter("@Kto2", DBNull.Value))
                End If

                .Parameters.Add(New SqlParameter("@KFKto2", strKfKto2))
            End With

            '09.09.2005
            ForReport = New IzvPreglFin(ImeCrRep, SQLZaFinKart, ImeBaza, ImeRepDat, ImeOrgEd)

            '22.05.2008
            ForReport.Text = ImeBaza

            ' The output target code also decides below whether the form is shown.
            ForReport.OutPutNa = EkranPrinter

            '11.11.2014
            ForReport.Prored = strProR

            ' The prepared command must be handed over before the opening amounts and the address
            ' expression are set.
            ForReport.PostTekRep(mCmd)
            ' Passes the opening debit and credit, the IOS paid amounts, the date ordering, the
            ' date display parameter, the address expression and the account flag.
            ForReport.KarticaIOS(decWDol, decDolgovi, decIstPlateno, decIstPobar, Nothing, Nothing, PoKojDat, DaNe.Ne, "N", strPrikDat, AdresSetovi, ImeRepPaz)
            ForReport.Prikazi(strPrikPrethProm)
            ForReport.Startuvaj()

            ' For "E" or "G" the form is also shown after Startuvaj; other targets only run
            ' Startuvaj.
            If EkranPrinter = "E" Or EkranPrinter = "G" Then
                ForReport.Show()
            End If

        End With
    End Sub
End Class
