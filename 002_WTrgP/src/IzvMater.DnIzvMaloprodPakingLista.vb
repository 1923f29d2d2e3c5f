' Builds two reports for the IzvPreglMater viewer from stored procedures on the shared connection
' cn. DnIzvMaloprod sets up one main command and two subreport commands with the same filters: org
' unit, document dates, operator and two optional integer codes. PakingLista reads one document's
' header through sp_PodigniDokrSite to build the heading, document number, due date and addressee
' text. For invoices it also loads layout settings and the bank account, then reuses the header
' command for the main report. In both methods, commands are posted first, then display options
' are set, then Startuvaj runs, and the form is shown only for output "E" or "G".
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports WTrgP.Konv
Imports WTrgP.Msg
Imports WTrgP.TekOpc
Imports WTrgP.modPrv
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared

Partial Public Class IzvMater
    Public Shared Sub DnIzvMaloprod(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal DatDokOd As String, _
    ByVal DatDokDo As String, ByVal PoArtikli As DaNe, ByVal [Operator] As String, ByVal wTwistOrg As Integer, ByVal wTwistDok As Integer)
        Dim myCommand1 As New SqlCommand()
        Dim myCommand3 As SqlCommand
        Dim MatIzv As IzvPreglMater
        Dim Podnas As String
        Dim naslov As String
        Dim TipGreska As Greski
        ' One procedure name serves both the main report and the first subreport. Only @PrikaziSto
        ' tells them apart: "D" for the main report, "A" for the subreport.
        Dim SPName As String = "sp_DnevenIzvestaj_Maloprodazba"
        naslov = "DNEVEN IZVE[TAJ - MALOPRODA@BA"
        Dim CR_Name As String = "crDnIzvMaloprod"
        ' Grouping code for Prikazi: "A" when the report is per article, otherwise "D".
        Dim PoKol As String = "D"
        If PoArtikli = DaNe.Da Then
            PoKol = "A"
        End If
        ' The subtitle gets the org unit code and name only when the code is given and BazaOrgEd
        ' finds the unit. Otherwise no subtitle is added.
        If OrgEd <> "" Then
            Dim OE As BazaOrgEd
            OE = New BazaOrgEd
            If OE.Podigni(OrgEd, PodigniOpcii.Postoecki, TipGreska) Then
                Podnas = Podnas & OrgEd & " " & OE.ImeOE
            End If
        End If
        Dim DatumPeriod As String
        ' Period text is built only when a start date is given. If DatDokOd is set, DatDokDo is
        ' formatted here as well.
        If DatDokOd <> "" Then
            DatumPeriod = "dok. od " & DateTimeVoDat(DatDokOd) & " do " & DateTimeVoDat(DatDokDo)
        End If

        With myCommand1
            .Connection = cn
            ' The main command gets TimeOutOgromen, while both subreport commands use
            ' TimeOutGolem.
            .CommandTimeout = TimeOutOgromen()
            .CommandType = CommandType.StoredProcedure
            .CommandText = SPName
            ' Each empty string filter is sent as DBNull, not left out, so the procedure always
            ' gets the same parameter list.
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", ObjVoInt(OrgEd)))
            End If
            If DatDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                ' Convert.ToDateTime throws FormatException for text it cannot parse, so non-empty
                ' dates must be in a format the current culture accepts.
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatDokOd)))
            End If
            If DatDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDokDo)))
            End If
            If [Operator] = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Oper", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Oper", [Operator]))
            End If
            .Parameters.Add(New SqlParameter("@PrikaziSto", "D"))
            ' Comparing an Integer with Nothing is the same as comparing it with 0. A zero
            ' TwistOrg or TwistDok therefore leaves the parameter out, unlike the string filters,
            ' which send DBNull.
            If wTwistOrg <> Nothing Then
                .Parameters.Add(New SqlParameter("@TwistOrg", wTwistOrg))

            End If
            If wTwistDok <> Nothing Then
                .Parameters.Add(New SqlParameter("@TwistDok", wTwistDok))
            End If

        End With

        ' The viewer is built with the layout name, procedure name, title, subtitle and period
        ' text. The commands that follow are attached to it.
        MatIzv = New IzvPreglMater(CR_Name, SPName, naslov, Podnas, DatumPeriod)
        MatIzv.Text = naslov
        MatIzv.OutPutNa = EkranPrinter
        ' Attaches the main report's command. The subreport commands must be posted to this same
        ' MatIzv before Startuvaj runs.
        MatIzv.PostTekRep(myCommand1)

        ' Each subreport gets its own new command, so its parameters do not mix with those of the
        ' command already posted.
        myCommand3 = New SqlCommand()
        With myCommand3
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SPName
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", ObjVoInt(OrgEd)))
            End If
            If DatDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatDokOd)))
            End If
            If DatDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDokDo)))
            End If
            If [Operator] = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Oper", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Oper", [Operator]))
            End If
            ' "A" here, against "D" for the main report, is the only difference from the main
            ' command's parameters.
            .Parameters.Add(New SqlParameter("@PrikaziSto", "A"))
            If wTwistOrg <> Nothing Then
                .Parameters.Add(New SqlParameter("@TwistOrg", wTwistOrg))
            End If
            If wTwistDok <> Nothing Then
                .Parameters.Add(New SqlParameter("@TwistDok", wTwistDok))
            End If
        End With
        ' Same procedure as the main report, posted under a subreport name that ends in 1.
        MatIzv.PostSubReport(myCommand3, "sp_DnevenIzvestaj_Maloprodazba1")

        myCommand3 = New SqlCommand()
        With myCommand3
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            ' The summary procedure gets the same filters but no @PrikaziSto parameter.
            .CommandText = "sp_DnevenIzvestaj_MaloprodazbaSUM"
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", ObjVoInt(OrgEd)))
            End If
            If DatDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatDokOd)))
            End If
            If DatDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDokDo)))
            End If
            If [Operator] = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Oper", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Oper", [Operator]))
            End If
            If wTwistOrg <> Nothing Then
                .Parameters.Add(New SqlParameter("@TwistOrg", wTwistOrg))
            End If
            If wTwistDok <> Nothing Then
                .Parameters.Add(New SqlParameter("@TwistDok", wTwistDok))
            End If
        End With
        MatIzv.PostSubReport(myCommand3, "sp_DnevenIzvestaj_MaloprodazbaSUM")
        ' Grouping is passed before Startuvaj, which runs the report with everything posted so
        ' far.
        MatIzv.Prikazi(PoKol)
        MatIzv.Startuvaj()

        ' For any other output value, such as direct printing, no form is shown after Startuvaj.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            MatIzv.Show()
        End If
    End Sub
    ''' <summary>
    ''' Prints or shows one document as a packing list or dispatch note. The document is found by
    ''' org unit, document type and document number, and the list can print several copies.
    ''' </summary>
    Public Shared Sub PakingLista(ByVal EkranPrinter As String, ByVal SifOrgEd As String, _
    ByVal BrDok As String, ByVal KojObrazec As TipObrazec, ByVal BrojNaKopii As Integer, ByVal SifraDok As String)
        ' Zero or negative copies means nothing is built or printed.
        If BrojNaKopii < 1 Then
            Exit Sub
        End If
        Dim CR_Name As String = "crPakListaMStavr"
        Dim SPName As String = "sp_KontrolenList_Priem"

        Dim naslov As String = "ISPRATNICA"
        Dim PakLista As New SqlCommand()
        Dim BankaSmet As New SqlCommand()

        Dim myCommand As New SqlCommand()

        Dim Podnas As String = ""
        Dim GoreD As String = ""
        Dim BazaOrg As New BazaOrgEd
        Dim BazaDok As New BazaTipDok
        Dim Podnas1 As String = ""
        Dim RokVaz As String = ""
        Dim Adresa As String = ""
        Dim Adresa2 As String = ""
        Dim datum As Date
        Dim PoKol As String = "P"
        Dim Fusnota, VozenPret, RokPlat As String
        Dim Smetka, Pecatena As String
        Dim Npak, Brut, BrojPaleti, GrupnaTar As String
        Dim Sifra_Upl, LokUpl, ITDepartman, OOEBroj, OOEDat As String
        Dim FontNas1, FontNas2, FontNas3, FontNas4, FontNas5, FontNas6, FontNas7, FontNas8 As Font
        Dim Koord1, Koord2, Koord3, Koord4, Koord5, Koord6, Koord7, Koord8 As Koordinati
        Dim ImaLogo As String
        Dim Poglavje, KoiFaktori, Prevoznik, Tezina, BrPoliski As String
        Dim BrojKolona, BrojRedovi As Integer
        Dim ImaPrevoz As String
        Dim SegaKomer As String
        Dim Popust As String
        Dim FormatMatA As String
        Dim Komercijalist As String = ""
        Dim KomerName As String = ""
        Dim TekstPrv As String = ""
        Dim Marza As String = ""
        Dim PresmetajVoEvra As Decimal
        Dim IznosSoBukvi As String = ""
        Dim UseLogo As Integer
        Dim GaziMag As String
        Dim MagacinOrg As String = " "
        Dim BrojIspr As String = " "
        Dim viznuvanje As String = ""
        Dim KojaSmetka As String = ""
        Dim Ednom As String = "S"
        Dim Preden As String = ""
        Dim Sufix As String
        Dim Vrati_MESO_KOST As String = ""
        Dim BezIspratnica As String = ""
        Dim VremeRealizacija As String = ""
        Dim TekstPosle As String = ""
        Dim Identif_Br As String
        Dim ImeFir_Kup As String = ""
        Dim BrKol As String = "Br "
        ' When the parameter Samo_BrDok is "D", only the bare document number is printed.
        ' Otherwise a composite number is built further down.
        Dim SamoBr As String = TekParam.ZemiStr("Samo_BrDok")
        Dim Rok As String = ""
        Dim SifAgent As String = ""
        Dim SifIncKup As String = ""
        Dim myReader As SqlDataReader

        ' Inputs are trimmed before the check, so codes made only of spaces count as missing.
        SifOrgEd = SifOrgEd.Trim
        BrDok = BrDok.Trim
        If SifOrgEd = "" Or BrDok = "" Or SifraDok = "" Then
            Por("MoraOrgSifBrDok")
            Exit Sub
        End If

        Dim TipGreska As Greski

        ' The document type must exist. Its NaslovIspr then replaces the default title.
        If Not BazaDok.Podigni(SifraDok, PodigniOpcii.Postoecki, TipGreska) Then
            Exit Sub
        End If
        naslov = BazaDok.NaslovIspr.Trim

        ' Only invoices set GaziMag to "F". That turns on the customer address block, the delivery
        ' block and the NajdiPodZaDok layout lookup, and supplies Ednom, prefix and suffix. Other
        ' forms keep Ednom "S" and an empty prefix.
        If KojObrazec = TipObrazec.Faktura Then
            GaziMag = "F"
            Ednom = ObjVoStr(TekParam.FraPodr)
            Preden = TekParam.PrefixFri
            Sufix = TekParam.SufixFri
        End If

        With PakLista
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniDokrSite"
            .Parameters.Clear()
            ' Convert.ToInt16 throws on non-numeric codes or codes above 32767. The document
            ' number is converted to Int32.
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt16(SifraDok)))
            .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
            ' The reader holds the shared connection. It has to be closed before any other command
            ' on cn opens its own reader.
            myReader = .ExecuteReader()
            Try
            If myReader.Read Then
                ImeFir_Kup = UCase(Convert.ToString(myReader("VlIzl")))
                KojaSmetka = ObjVoStr(myReader("KojaSmetka"))
                TekstPosle = ObjVoStr(myReader("TekstPosle"))
                TekstPrv = ObjVoStr(myReader("TekstPred"))
                Identif_Br = ObjVoStr(myReader("Identif_Br"))

                Marza = Convert.ToString(myReader("Marza"))
                PresmetajVoEvra = ObjVoDec(myReader("Toc200"))
                ' The amount in words and PresmetajVoEvra both come from the same column, Toc200.
                IznosSoBukvi = UnvFunkcii.IznosSoBukvi(ObjVoDec(myReader("Toc200")))
                Rok = ObjVoStr(myReader("Rok"))
                If GaziMag = "F" Then
                    If Convert.ToString(myReader("ImeKup")).Trim <> "" Then
                        Podnas1 = Convert.ToString(myReader("ImeKup")).Trim
                    End If
                    If Convert.ToString(myReader("Adresa")).Trim <> "" Then
                        Adresa = Convert.ToString(myReader("Adresa")).Trim
                    End If
                    ' Postal code and place are joined by two spaces and trimmed, so a missing
                    ' part leaves no stray spaces. For example, Posta "1000" with SMesto "" gives
                    ' "1000".
                    If Convert.ToString(myReader("Posta")).Trim <> "" Or Convert.ToString(myReader("SMesto")).Trim <> "" Then
                        Adresa2 = (Convert.ToString(myReader("Posta")).Trim & "  " & Convert.ToString(myReader("SMesto"))).Trim
                    End If
                    ' The delivery block appears only when Sifra_Obj is not null. Address and
                    ' place lines are added only when they are not blank.
                    If Not myReader("Sifra_Obj") Is DBNull.Value Then
                        MagacinOrg = "Ispora~ano na:" & vbCrLf & "(" & Convert.ToString(myReader("Sifra_Obj")).Trim & ") " & Convert.ToString(myReader("ImeObj")).Trim
                        If Convert.ToString(myReader("OAdresa")).Trim <> "" Then
                            MagacinOrg = MagacinOrg & vbCrLf & Convert.ToString(myReader("OAdresa")).Trim
                        End If
                        If Convert.ToString(myReader("OSMesto")).Trim <> "" Then
                            MagacinOrg = MagacinOrg & vbCrLf & Convert.ToString(myReader("OSMesto")).Trim
                        End If
                    End If

                End If
                ' Always three lines, even when parts are empty. Outer blank lines are trimmed
                ' when the viewer is built.
                Podnas = Podnas1 & vbCrLf & Adresa & vbCrLf & Adresa2
                If SamoBr <> "D" Then
                    ' Example: BrKol "Br ", empty prefix, SifOrgEd "12", SifraDok "5", BrDok "77"
                    ' and an unset suffix give "Br 12-5/77". An unset String joins as empty.
                    BrojIspr = BrKol & Preden & SifOrgEd.Trim & "-" & SifraDok & "/" & BrDok & Sufix
                Else
                    BrojIspr = BrDok
                End If
                datum = Convert.ToDateTime(myReader("Datum_Dok"))
                GoreD = "Datum na dokument: " & ObjVoDate(datum)
                If Rok <> "" Then
                    ' The due date is the document date plus Rok days, formatted dd/MM/yyyy. For
                    ' example, Rok 30 gives the date 30 days after the document date.
                    viznuvanje = Format(DateAdd(DateInterval.Day, Convert.ToInt16(myReader("Rok")), datum), "dd/MM/yyyy")
                    GoreD = GoreD & vbCrLf & "Dospeva na: " & viznuvanje
                End If
                Komercijalist = ObjVoStr(myReader("Sifra_Pat")).Trim
                myReader.Close()

            Else
                ' If the header row is missing, a message is shown and nothing is built.
                Por("NemaDok")
                myReader.Close()
                Exit Sub
            End If
            Finally
                ' Finally closes the reader on every path, including when a column read throws.
                myReader.Close()
            End Try

            ' The header command is reused for the main report. Its parameters are cleared and
            ' replaced, and @Imadodatna is always DBNull. It is not run here; PostTekRep receives
            ' it.
            .CommandText = SPName
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", ObjVoInt(SifraDok)))
            .Parameters.Add(New SqlParameter("@Imadodatna", DBNull.Value))
        End With

        If GaziMag = "F" Then
            Dim Imad As String = "PL"
            ' Only for invoices. The variables passed here are the ones later given to PakLista
            ' and FormatFaktLogo, including SegaKomer and UseLogo. The zeros and empty strings are
            ' fixed arguments.
            NajdiPodZaDok(Imad, Convert.ToInt32(SifOrgEd), Convert.ToInt32(SifraDok), _
             Fusnota, VozenPret, RokPlat, Smetka, Pecatena, Npak, Brut, BrojPaleti, GrupnaTar, _
             Sifra_Upl, LokUpl, ITDepartman, OOEBroj, OOEDat, _
             FontNas1, FontNas2, FontNas3, FontNas4, FontNas5, FontNas6, FontNas7, FontNas8, _
             Koord1, Koord2, Koord3, UseLogo, ImaLogo, _
             Poglavje, KoiFaktori, Prevoznik, Tezina, BrPoliski, BrojKolona, BrojRedovi, ImaPrevoz, _
             Koord4, Koord5, Koord6, Koord7, SegaKomer, Popust, 0, 0, FormatMatA, Koord8, _
             "", "", "", "", "", "")
        End If

        ' The salesperson line depends on SegaKomer: "D" shows code and name, "S" shows only the
        ' code, and any other value adds nothing.
        If Komercijalist.Trim <> "" Then
            Dim Komer As New BazaPatnici()
            If Komer.Podigni(Komercijalist, PodigniOpcii.Postoecki, TipGreska) Then
                If SegaKomer = "D" Then
                    KomerName = KomerName & vbCrLf & "Komercijalist: " & Komercijalist & " " & Komer.Ime
                ElseIf SegaKomer = "S" Then
                    KomerName = KomerName & vbCrLf & "Komercijalist: " & Komercijalist
                End If
            End If
        End If

        If KojObrazec = TipObrazec.Faktura Then
            ' The bank lookup runs only for invoices with an account code. A trailing ", " is
            ' added to Smetka so it reads before the bank name.
            If KojaSmetka.Trim <> "" Then
                With BankaSmet
                    .Connection = cn
                    .CommandTimeout = TimeOutStd()
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_PodigniMatic"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra", KojaSmetka))
                    .Parameters.Add(New SqlParameter("@Tabela", "BankSmetki"))

                    myReader = .ExecuteReader()
                    If myReader.Read Then
                        Smetka = Convert.ToString(myReader("Smetka")).Trim & ", "
                        Pecatena = Convert.ToString(myReader("Banka")).Trim
                    End If
                End With
                myReader.Close()
            End If
        End If
        'end na IF

        Dim PakListMatic As IzvPreglMater = New IzvPreglMater(CR_Name, SPName, naslov, Podnas.Trim, GoreD.Trim)
        ' Copy count, title, output target and orientation "P" are set before the commands are
        ' posted.
        PakListMatic.KolkuKopii = BrojNaKopii
        PakListMatic.Text = naslov
        PakListMatic.OutPutNa = EkranPrinter
        PakListMatic.Orientacija = PoKol
        PakListMatic.PostTekRep(PakLista)

        '-----------------------------------------------------------------------------------------------
        'logo*
        With myCommand
            .Connection = cn
            .CommandTimeout = TimeOutStd()
            ' Selects the display flags and picture of the Logo row chosen by UseLogo. The integer
            ' is inserted into the SQL text.
            .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic, DecCena, Kasa, IznSoBukvi, PrikSubPoTarifi, MemoGore, MemoDolu, PresmPak, PrikNeispArt, PrikKontrBr, PrikVremePec, PrikTezina from Logo where LogoID=" & UseLogo
        End With

        ' Posted as the subreport "Logo" alongside the main report command.
        PakListMatic.PostSubReport(myCommand, "Logo")
        ' Passes the number, margin, totals, delivery block, account, text before and after, and
        ' salesperson line gathered above to the packing-list layout.
        PakListMatic.PakLista(BrojIspr.Trim, Marza, PresmetajVoEvra, MagacinOrg.Trim, Ednom, 0, "", TipObrazec.Faktura, _
                              Fusnota, VozenPret, RokPlat, Smetka, Pecatena, Npak, Brut, BrojPaleti, TekstPosle, _
                              Sifra_Upl, LokUpl, ITDepartman, OOEBroj, OOEDat, 0, IznosSoBukvi, "", ImaPrevoz, _
                              SifAgent.Trim, KomerName.Trim, "", TekstPrv, "", Popust, "")
        ' Applies the fonts and coordinates collected for the heading areas, plus the logo flag.
        PakListMatic.FormatFaktLogo(FontNas1, FontNas2, FontNas3, FontNas4, FontNas5, FontNas6, FontNas7, FontNas8, _
        Koord1, Koord2, Koord3, ImaLogo, Koord4, Koord5, Koord6, Koord7, "", 0, 0, Koord8)
        '-----------------------------------------------------------------------------------------------
        PakListMatic.Startuvaj()
        ' Shown only for output "E" or "G". Other targets only run Startuvaj.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            PakListMatic.Show()
        End If

    End Sub

End Class
