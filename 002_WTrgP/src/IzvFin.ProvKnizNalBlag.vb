' Four shared report launchers for the financial module, each of which builds a stored-procedure
' SqlCommand on the shared connection cn and gives it to a new IzvPreglFin form. Caller filters
' arrive mostly as strings: empty ones become DBNull parameters, and the others go through Konv or
' Convert. Each launcher also fills a report file name, a title and header text built from
' lookups. The calls to the form always run in the same order: PostTekRep, then Startuvaj, then
' Show, and Show only when the output code is "E" or "G". PecUplKart and BlagIzvDatVnes execute
' the procedure themselves before passing the command on.
Imports System.Data.SqlClient
Imports WTrgP.Konv
Imports WTrgP.StrucUse
Imports WTrgP.UnvFunkcii

Partial Public Class IzvFin


    ''' <summary>
    ''' Builds the header text in two parts: crpta holds the order type, the date range, the number
    ''' range and the unposted-only flag, and opisDont holds the organisational unit. Every empty
    ''' filter string is sent to sp_Prov_KnizNal_Blag as DBNull.
    ''' </summary>
    Public Shared Sub ProvKnizNalBlag(ByVal EkranPrinter As String, ByVal DatNalOd As String, ByVal DatNalDo As String, ByVal SifNal As String, ByVal BrNalOd As String, ByVal BrNalDo As String, ByVal OrgEd As String, ByVal DaliNeslozeni As Boolean, ByVal KasStavDetal As String, ByVal KnizBlagPoStavki As String)
        Dim dc As New System.Data.SqlClient.SqlCommand
        Dim repKarti As IzvPreglFin
        Dim crf As String
        Dim crpta As String
        Dim nazrepNaloz As String
        Dim nazspNaloz As String
        Dim pom As Greski
        crf = "crProvKnizNalBlag" 'ime na rpt fajl
        nazspNaloz = "sp_Prov_KnizNal_Blag" 'na storiraniot proces
        nazrepNaloz = "PROVERKA NA KNI@ENI NALOZI VO BLAGAJNA"
        crpta = ""
        Dim opisDont As String = ""
        Dim nal As New BazaTipNal
        ' If the order type lookup fails, crpta stays empty and the header starts with the date
        ' line.
        If nal.Podigni(SifNal, PodigniOpcii.Postoecki, pom) Then
            crpta = SifNal & " " & nal.ImeNal & vbCrLf
        End If
        ' Only the start date decides whether the date line is added.
        If DatNalOd <> "" Then
            crpta &= "nalozi od " & DateTimeVoDat(DatNalOd) & " do " & DateTimeVoDat(DatNalDo) & vbCrLf
        End If

        ' Either bound is enough to add this part, so BrNalOd "5" with BrNalDo "" gives "od 5 do
        ' ". No line break follows it, so the unposted-only suffix below lands on the same line.
        If BrNalOd <> "" Or BrNalDo <> "" Then
            crpta &= "od " & BrNalOd & " do " & BrNalDo
        End If

        If DaliNeslozeni Then
            crpta = crpta & " samo nelo`eni"
        End If

        If OrgEd <> "" Then
            Dim Oe As New BazaOrgEd
            If Oe.Podigni(OrgEd, PodigniOpcii.Postoecki, pom) Then
                ' opisDont starts with a line break here, and the Trim at the form constructor
                ' strips it.
                opisDont = opisDont & vbCrLf & OrgEd & " " & Oe.ImeOE
            End If
        End If


        With dc
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = nazspNaloz
            ' Every optional filter follows the same rule: an empty string becomes DBNull, and any
            ' other value is converted through Konv, so non-numeric text fails at conversion
            ' before the procedure runs.
            If SifNal = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Nal", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Nal", ObjVoInt(SifNal)))
            End If
            If DatNalOd = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Nal_Od", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Nal_Od", Konv.ObjVoDate(DatNalOd)))
            End If

            If DatNalDo = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Nal_Do", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Nal_Do", Konv.ObjVoDate(DatNalDo)))
            End If

            If BrNalOd = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Broj_NalOd", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Broj_NalOd", Konv.ObjVoInt(BrNalOd)))
            End If

            If BrNalDo = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Broj_NalDo", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Broj_NalDo", Konv.ObjVoInt(BrNalDo)))
            End If

            If OrgEd = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If

            ' The flag is sent as "D" when true and as DBNull otherwise, never as a negative
            ' value.
            If DaliNeslozeni Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@DaliNeslozeni", "D"))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@DaliNeslozeni", DBNull.Value))
            End If

            ' KasStavDetal "D" overrides the caller's KnizBlagPoStavki with "S". Any other
            ' KasStavDetal passes KnizBlagPoStavki through unchanged.
            If KasStavDetal = "D" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KnizBlagPoStavki", "S"))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KnizBlagPoStavki", KnizBlagPoStavki))
            End If
        End With

        ' The header strings are trimmed so the leading and trailing vbCrLf added while building
        ' them do not show as blank lines.
        repKarti = New IzvPreglFin(crf, nazspNaloz, nazrepNaloz, crpta.Trim, opisDont.Trim)
        repKarti.Text = nazrepNaloz       'naslov na formata
        repKarti.OutPutNa = EkranPrinter

        ' Here the command is handed over without having been executed.
        repKarti.PostTekRep(dc)
        repKarti.Startuvaj()
        ' For any output code other than "E" or "G" the form is started but never shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            repKarti.Show()
        End If
    End Sub

    ''' <summary>
    ''' Runs sp_PecatiKartProm_ZaUpl once to read the debit and credit totals from its output
    ''' parameters. It converts the applicable total to words and passes them to the form before
    ''' starting it.
    ''' </summary>
    Public Shared Sub PecUplKart(ByVal EkranPrinter As String, ByVal BrMark As Integer, ByVal OrgEd As Integer, ByVal Kor As String, ByVal SifraNac As Integer, ByVal Datum As Date, ByVal BrojSka As Integer, ByVal FraUpl As String, ByVal KolkuPrimeroci As Integer)
        ' A copy count of zero or less returns before any database work.
        If KolkuPrimeroci < 1 Then Exit Sub
        Dim dc As New System.Data.SqlClient.SqlCommand
        Dim repKarti As IzvPreglFin
        Dim crf As String
        Dim zem As New Zemi

        Dim nazrepNaloz As String
        Dim nazspNaloz As String
        Dim Dolzi, Pobaruva As Decimal
        Dim opisFin As String
        Dim opisDRE As String
        ' The configured card type picks the report file: TK "2" gives "crUplKartKor2".
        Dim TK As String = Konv.ObjVoStr(Zemi.ZemiKonfig("TipKartUpl"))
        crf = "crUplKartKor" & TK 'ime na rpt fajl
        nazspNaloz = "sp_PecatiKartProm_ZaUpl" 'na storiraniot proces
        ' With "#0", BrojSka 42 gives the title "UPLATA 42".
        nazrepNaloz = "UPLATA " & Format(BrojSka, "#0")
        opisFin = ""
        opisDRE = ""
        Dim Brojam As String = ""

        With dc
            .Connection = cn
            ' This call uses the largest timeout option, while the others use the standard or
            ' large ones.
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = nazspNaloz
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Mark", BrMark))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Oe", OrgEd))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Kor", Kor))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Nac", SifraNac))

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Ska", Datum))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Broj_Ska", BrojSka))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@FraUpl", FraUpl))
            ' Both totals are decimal outputs with scale 2, preset to 0 before the call.
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Dolzi", SqlDbType.Decimal))
            .Parameters("@Dolzi").Value = 0
            .Parameters("@Dolzi").Scale = 2
            .Parameters("@Dolzi").Direction = ParameterDirection.Output
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Pobaruva", SqlDbType.Decimal))
            .Parameters("@Pobaruva").Value = 0
            .Parameters("@Pobaruva").Scale = 2
            .Parameters("@Pobaruva").Direction = ParameterDirection.Output
            ' The procedure runs here, and the same command, with its output parameters still
            ' attached, is then handed to PostTekRep.
            .ExecuteNonQuery()
            Dolzi = ObjVoDec(.Parameters("@Dolzi").Value)
            Pobaruva = ObjVoDec(.Parameters("@Pobaruva").Value)
            ' Debit wins when positive; otherwise a positive credit is used. With Dolzi 0 and
            ' Pobaruva 150.00, Brojam holds the words for 150.00. If neither total is above zero,
            ' Brojam stays empty.
            If Dolzi > 0 Then
                Brojam = IznosSoBukvi(Dolzi)

            ElseIf Pobaruva > 0 Then
                Brojam = IznosSoBukvi(Pobaruva)
            End If
        End With

        repKarti = New IzvPreglFin(crf, nazspNaloz, nazrepNaloz, opisFin, opisDRE)
        ' Sets the number of copies from the caller's count, already known to be at least 1.
        repKarti.KolkuKopii = KolkuPrimeroci
        repKarti.Text = nazrepNaloz       'naslov na formata
        repKarti.OutPutNa = EkranPrinter
        repKarti.PostTekRep(dc)
        ' Prikazi receives the amount in words before Startuvaj.
        repKarti.Prikazi(Brojam)
        repKarti.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            repKarti.Show()
        End If
    End Sub
    ''' <summary>
    ''' Income statement for a date period. Both dates are required, because Convert.ToDateTime
    ''' throws FormatException on an empty string.
    ''' </summary>
    Public Shared Sub BilansUspehSR(ByVal EkranPrinter As String, ByVal DatumOd As String, ByVal DatumDo As String)
        Dim dc As New System.Data.SqlClient.SqlCommand
        Dim repKarti As IzvPreglFin
        Dim crf As String
        Dim crpta As String
        Dim opisDRE As String
        crf = "crBilansUspehSR" 'ime na rpt fajl
        Dim nazspNaloz As String = "sp_BilansUspehSR" 'na storiraniot proces
        Dim nazrepNaloz As String = "BILANS NA USPEHA"
        ' The period line is shown as the main header text.
        crpta = "u periodu od " & Konv.DateTimeVoDat(DatumOd) & " do " & Konv.DateTimeVoDat(DatumDo)
        With dc
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = nazspNaloz
            ' The raw strings go through Convert.ToDateTime here, while the header above formats
            ' them with DateTimeVoDat.
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatumOd)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatumDo)))
        End With
        repKarti = New IzvPreglFin(crf, nazspNaloz, nazrepNaloz, crpta, opisDRE)
        repKarti.Text = nazrepNaloz       'naslov na formata
        repKarti.OutPutNa = EkranPrinter
        repKarti.PostTekRep(dc)
        repKarti.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            repKarti.Show()
        End If
    End Sub


    ''' <summary>
    ''' Cash-desk document report filtered by entry date, organisational unit and document type. The
    ''' title and header labels come from resOpisi resource keys.
    ''' </summary>
    Public Shared Sub BlagIzvDatVnes(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal DatVnesOd As String, ByVal DatVnesDo As String, ByVal TipDok As String)
        Dim dc As New System.Data.SqlClient.SqlCommand
        Dim repKarti As IzvPreglFin
        Dim crf As String
        Dim pom As Greski
        Dim nazsp As String
        crf = "crPrBlagIzvDatVnes" 'ime na rpt fajl
        nazsp = "sp_BlagIzvDatVnes" 'na storiraniot proces
        Dim nazrep As String = UCase(resOpisi.GetStrRob("rt-analfindok")) 'naslov na izvestajot
        Dim opisFin As String = ""
        Dim opisDont As String = ""
        Dim crpta As String = ""
        Dim Orient As String = "P"

        If SifOrgEd <> "" Then
            Dim Oe As New BazaOrgEd
            ' When the unit lookup fails, no unit line is added, but the unit code is still sent
            ' as a filter.
            If Oe.Podigni(SifOrgEd, PodigniOpcii.Postoecki, pom) Then
                opisDont = SifOrgEd & " " & Oe.ImeOE & vbCrLf
            End If
        End If
        ' Either date is enough to add the range line, so one side may print empty.
        If DatVnesOd <> "" Or DatVnesDo <> "" Then
            opisDont = opisDont & resOpisi.GetStrRob("p-dok_od") & DateTimeVoDat(DatVnesOd) & resOpisi.GetStrRob("p-do") & DateTimeVoDat(DatVnesDo) & vbCrLf
        End If

        ' The document type code is shown as given, with no name lookup.
        If TipDok <> "" Then
            opisFin = resOpisi.GetStrRob("p-tipdok") & TipDok & vbCrLf
        End If

        With dc
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = nazsp
            ' The document type goes to the procedure as a string, with no numeric conversion.
            If TipDok = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Dok", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Dok", TipDok))
            End If

            If SifOrgEd = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' Convert.ToInt16 throws OverflowException for unit codes outside the Int16 range
                ' and FormatException for non-numeric text.
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            End If

            If DatVnesOd = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Vnes_Od", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Vnes_Od", Convert.ToDateTime(DatVnesOd)))
            End If

            If DatVnesDo = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Vnes_Do", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Vnes_Do", Convert.ToDateTime(DatVnesDo)))
            End If
            ' The procedure runs once here, before the command goes to the form.
            .ExecuteNonQuery()
        End With
        ' opisDont fills the argument that the other launchers give their main header, and opisFin
        ' the second one.
        repKarti = New IzvPreglFin(crf, nazsp, nazrep, opisDont.Trim, opisFin.Trim)
        repKarti.Text = nazrep    'naslov na formata
        repKarti.OutPutNa = EkranPrinter
        ' Orientation is always "P" here, since Orient is never reassigned.
        repKarti.Orientacija = Orient
        repKarti.PostTekRep(dc)
        repKarti.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            repKarti.Show()
        End If
    End Sub


End Class
