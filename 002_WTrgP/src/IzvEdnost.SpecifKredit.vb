' Builds and opens reports. Each shared method sets up a SqlCommand for one stored procedure on
' the shared connection cn, passes it to a report form (IzvPreglOpst or IzvPreglEdnost) along with
' a table name, a title and two condition texts, then calls PostTekRep and Startuvaj. The form is
' shown only when the output target is "E" or "G". Every method follows the same order: build the
' command, construct the form, set Text and OutPutNa, hand over the command, start, and optionally
' show. Most filter arguments that are empty strings, or zero for credit numbers, are sent as
' DBNull so the procedure receives NULL. FondZaVodi instead leaves such parameters out.
Imports System.Data.SqlClient

Partial Public Class IzvEdnost

    ''' <summary>
    ''' Runs sp_list_proekt with no parameters and the default command timeout, since CommandTimeout
    ''' is not set here, and gives the form empty condition texts.
    ''' </summary>
    Public Shared Sub PregProekt(ByVal EkranPrinter As String)

        Dim MyCommand As New SqlCommand
        Dim MyIzvestaj As IzvPreglOpst        'tabela za crystal report
        Dim ImeTabelaKR As String
        Dim NazivNaIzvestaj As String
        Dim Naslov As String


        ImeTabelaKR = "crNemaTakov"
        NazivNaIzvestaj = "sp_list_proekt"
        Naslov = "PREGLED NA PROEKTI"

        With MyCommand
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazivNaIzvestaj
        End With

        MyIzvestaj = New IzvPreglOpst(ImeTabelaKR, NazivNaIzvestaj, Naslov, "", "")
        MyIzvestaj.Text = Naslov
        MyIzvestaj.OutPutNa = EkranPrinter
        MyIzvestaj.PostTekRep(MyCommand)
        MyIzvestaj.Startuvaj()
        ' Any EkranPrinter value other than "E" or "G" still configures and starts the report, but
        ' the form is never shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then MyIzvestaj.Show()

    End Sub

    ''' <summary>
    ''' Same flow as PregProekt, but it runs sp_list_whmlokacgrupi under the title "PREGLED NA
    ''' FORMULI".
    ''' </summary>
    Public Shared Sub PregWhmLokacGrupi(ByVal EkranPrinter As String)

        Dim MyCommand As New SqlCommand
        Dim MyIzvestaj As IzvPreglOpst        'tabela za crystal report
        Dim ImeTabelaKR As String
        Dim NazivNaIzvestaj As String
        Dim Naslov As String


        ImeTabelaKR = "crNemaTakov"
        NazivNaIzvestaj = "sp_list_whmlokacgrupi"
        Naslov = "PREGLED NA FORMULI"

        With MyCommand
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazivNaIzvestaj
        End With

        MyIzvestaj = New IzvPreglOpst(ImeTabelaKR, NazivNaIzvestaj, Naslov, "", "")
        MyIzvestaj.Text = Naslov
        MyIzvestaj.OutPutNa = EkranPrinter
        MyIzvestaj.PostTekRep(MyCommand)
        MyIzvestaj.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then MyIzvestaj.Show()

    End Sub

    ''' <summary>
    ''' Same parameterless flow as PregProekt, for sp_list_rabkalendar.
    ''' </summary>
    Public Shared Sub PreglRabKalendar(ByVal EkranPrinter As String)

        Dim MyCommand As New SqlCommand
        Dim MyIzvestaj As IzvPreglOpst        'tabela za crystal report
        Dim ImeTabelaKR As String
        Dim NazivNaIzvestaj As String
        Dim Naslov As String


        ImeTabelaKR = "crNemaTakov"
        NazivNaIzvestaj = "sp_list_rabkalendar"

        Naslov = "PREGLED NA RABOTEN KALENDAR  "

        With MyCommand
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazivNaIzvestaj
        End With

        MyIzvestaj = New IzvPreglOpst(ImeTabelaKR, NazivNaIzvestaj, Naslov, "", "")
        MyIzvestaj.Text = Naslov
        MyIzvestaj.OutPutNa = EkranPrinter
        MyIzvestaj.PostTekRep(MyCommand)
        MyIzvestaj.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then MyIzvestaj.Show()

    End Sub
    Public Shared Sub SpecifKredit( _
       ByVal EkranPrinter As String, ByVal OrgEd As String, _
       ByVal SifraKor As String, ByVal DatumOd As Date, _
       ByVal DatumDo As Date, ByVal Status As String, _
       ByVal StatusZatv As String, ByVal NacPresm As String, ByVal Opomena As String)

        Dim MyCommand As New SqlCommand
        Dim MyIzvestaj As IzvPreglEdnost        'tabela za crystal report
        Dim ImeTabelaKR As String
        Dim NazivNaIzvestaj As String
        Dim Naslov As String
        Dim TempKupGrup As String = ""
        Dim TempKupGrupOpis As String = ""
        ImeTabelaKR = "crPregledKredit"
        NazivNaIzvestaj = "sp_KreditiSpecifikacija"
        Naslov = "SPECIFIKACIJA NA KREDITI"
        ' Merging examples: with Status "A" and StatusZatv "Z" the result is "A,Z". With Status ""
        ' and StatusZatv "Z" it is "Z". With a blank StatusZatv it is just the trimmed Status.
        ' Note that the Else branch joins the untrimmed Status.
        Dim StatusKredit As String = Status.Trim
        If StatusZatv.Trim <> "" Then
            If StatusKredit = "" Then
                StatusKredit = StatusZatv
            Else
                StatusKredit = Status & "," & StatusZatv
            End If
        End If



        With MyCommand

            .Connection = cn
            ' Uses the longer timeout from TekOpc.TimeOutGolem instead of the default one used by
            ' the parameterless reports above.
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            ' The command is new and has no parameters yet, so after this only the parameters
            ' added below are sent.
            .Parameters.Clear()
            .CommandText = NazivNaIzvestaj
            ' IIf evaluates both of its arguments, so Konv.ObjVoInt(OrgEd) is called even when
            ' OrgEd is empty. Only the value that IIf selects is sent.
            .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@Sifra_Kor", IIf(SifraKor = "", DBNull.Value, SifraKor)))
            ' The date bounds are always sent; there is no NULL handling for them.
            .Parameters.Add(New SqlParameter("@DatumOd", DatumOd))
            .Parameters.Add(New SqlParameter("@DatumDo", DatumDo))
            .Parameters.Add(New SqlParameter("@Nacin_Presm", IIf(NacPresm = "", DBNull.Value, NacPresm)))
            .Parameters.Add(New SqlParameter("@Status_kredit", IIf(StatusKredit = "", DBNull.Value, StatusKredit)))
            .Parameters.Add(New SqlParameter("@Tip_posl_Opomena", IIf(Opomena = "", DBNull.Value, Opomena)))

        End With

        ' TempKupGrup and TempKupGrupOpis are never filled, so the form receives two empty
        ' condition texts.
        MyIzvestaj = New IzvPreglEdnost(ImeTabelaKR, NazivNaIzvestaj, Naslov, TempKupGrup.Trim, TempKupGrupOpis.Trim)

        MyIzvestaj.Text = Naslov
        MyIzvestaj.OutPutNa = EkranPrinter
        MyIzvestaj.PostTekRep(MyCommand)
        MyIzvestaj.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then MyIzvestaj.Show()

    End Sub
    ''' <summary>
    ''' Report of unpaid credits on a date scale. It adds a credit-number range, a scale and a
    ''' second organisational filter to the SpecifKredit filters, and uses a different procedure and
    ''' report table.
    ''' </summary>
    Public Shared Sub PreglKreditSkalaDatum( _
       ByVal EkranPrinter As String, ByVal DatumKreditDo As DateTime, _
       ByVal DatumPresm As DateTime, ByVal SifraKor As String, _
           ByVal OrgEd As String, ByVal koi_oe As String, ByVal Skala As String, _
           ByVal BrKrod As Integer, ByVal BrKrDo As Integer, ByVal Status As String, _
           ByVal StatusZatv As String, ByVal NacPresm As String, ByVal Opomena As String)

        Dim MyCommand As New SqlCommand
        Dim MyIzvestaj As IzvPreglEdnost        'tabela za crystal report
        Dim ImeTabelaKR As String
        Dim NazivNaIzvestaj As String
        Dim Naslov As String
        Dim TempKupGrup As String = ""
        Dim TempKupGrupOpis As String = ""
        ImeTabelaKR = "crKartKredit"
        NazivNaIzvestaj = "sp_Krediti_SkalaNaDatumi"
        Naslov = "NEPLATENI KREDITI PO SKALA NA DATUMI"
        ' Merges the statuses the same way as SpecifKredit: "A" and "Z" give "A,Z", "" and "Z"
        ' give "Z".
        Dim StatusKredit As String = Status.Trim
        If StatusZatv.Trim <> "" Then
            If StatusKredit = "" Then
                StatusKredit = StatusZatv
            Else
                StatusKredit = Status & "," & StatusZatv
            End If
        End If

        With MyCommand

            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = NazivNaIzvestaj
            .Parameters.Add(New SqlParameter("@Datum_kredit_Do", DatumKreditDo))
            .Parameters.Add(New SqlParameter("@Datum_Presm", DatumPresm))
            .Parameters.Add(New SqlParameter("@Sifra_Kor", IIf(SifraKor = "", DBNull.Value, SifraKor)))
            .Parameters.Add(New SqlParameter("@Skala", IIf(Skala = "", DBNull.Value, Skala)))
            ' As in SpecifKredit, IIf evaluates Konv.ObjVoInt(OrgEd) even when OrgEd is empty.
            .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@Koi_Oe", IIf(koi_oe = "", DBNull.Value, koi_oe)))
            ' Zero means the bound is open. For example, BrKrod 0 with BrKrDo 500 sends NULL as
            ' the lower bound and 500 as the upper.
            .Parameters.Add(New SqlParameter("@Broj_KreditOd", IIf(BrKrod = 0, DBNull.Value, Konv.ObjVoInt(BrKrod))))
            .Parameters.Add(New SqlParameter("@Broj_KreditDo", IIf(BrKrDo = 0, DBNull.Value, Konv.ObjVoInt(BrKrDo))))
            .Parameters.Add(New SqlParameter("@Nacin_Presm", IIf(NacPresm = "", DBNull.Value, NacPresm)))
            .Parameters.Add(New SqlParameter("@Status_kredit", IIf(StatusKredit = "", DBNull.Value, StatusKredit)))
            .Parameters.Add(New SqlParameter("@Tip_posl_Opomena", IIf(Opomena = "", DBNull.Value, Opomena)))
        End With

        MyIzvestaj = New IzvPreglEdnost(ImeTabelaKR, NazivNaIzvestaj, Naslov, TempKupGrup.Trim, TempKupGrupOpis.Trim)

        MyIzvestaj.Text = Naslov
        MyIzvestaj.OutPutNa = EkranPrinter
        MyIzvestaj.PostTekRep(MyCommand)
        MyIzvestaj.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then MyIzvestaj.Show()

    End Sub
    ''' <summary>
    ''' Report of changed items and business partners within a period. The dates arrive as strings
    ''' and are converted with Konv.ObjVoDate before being sent. Prik chooses which of two report
    ''' layouts Startuvaj uses.
    ''' </summary>
    Public Shared Sub Izmeneti(ByVal EkranPrinter As String, ByVal DatumOd As String, ByVal DatumDo As String, ByVal Kom As String, ByVal KomDo As String, ByVal Art As String, ByVal ArtDo As String, ByVal Prik As String)

        Dim MyCommand As New SqlCommand
        Dim MyIzvestaj As IzvPreglEdnost        'tabela za crystal report
        Dim ImeTabelaKR As String
        Dim NazivNaIzvestaj As String
        Dim Naslov As String
        ImeTabelaKR = "crKartKredit"
        NazivNaIzvestaj = "sp_ListIzmenetiArtKom"
        Naslov = "IZMENETI ARTIKLI I KOMINTETNI VO PEROID"
        Dim Uslov As String = ""
        Dim UslovStrana As String = ""

        ' UslovStrana starts with a line break, but the String.Trim call below removes it. The
        ' period line is what remains.
        UslovStrana += vbCrLf & "PREIOD:" & DatumOd & "-" & DatumDo
        ' Example: Art "100", ArtDo "200" and blank partner codes give "ARTIKLI:100-200" and then,
        ' on the next line, "KOMINTENTI:-". Empty bounds still appear in the text even though they
        ' are sent as NULL.
        Uslov += "ARTIKLI:" & Art & "-" & ArtDo
        Uslov += vbCrLf & "KOMINTENTI:" & Kom & "-" & KomDo


        With MyCommand

            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = NazivNaIzvestaj
            .Parameters.Add(New SqlParameter("@DatumOd", Konv.ObjVoDate(DatumOd)))
            .Parameters.Add(New SqlParameter("@DatumDo", Konv.ObjVoDate(DatumDo)))
            .Parameters.Add(New SqlParameter("@Sifra_Art", IIf(Art = "", DBNull.Value, Art)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(Kom = "", DBNull.Value, Kom)))
            .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", IIf(KomDo = "", DBNull.Value, KomDo)))
            ' Prik is sent unchanged, even when it is empty, unlike the code filters above it.
            .Parameters.Add(New SqlParameter("@Prik", Prik))
        End With


        MyIzvestaj = New IzvPreglEdnost(ImeTabelaKR, NazivNaIzvestaj, Naslov, Uslov.Trim, UslovStrana.Trim)

        MyIzvestaj.Text = Naslov
        MyIzvestaj.OutPutNa = EkranPrinter
        MyIzvestaj.PostTekRep(MyCommand)
        ' Startuvaj gets "A" only when Prik is exactly "A". Any other value, including an empty
        ' string, selects "K".
        If Prik = "A" Then
            MyIzvestaj.Startuvaj("A")
        Else
            MyIzvestaj.Startuvaj("K")
        End If

        If EkranPrinter = "E" Or EkranPrinter = "G" Then MyIzvestaj.Show()

    End Sub
    ''' <summary>
    ''' Analysis of material documents by document type. Empty filters here are left out of the
    ''' command instead of being sent as NULL, so the procedure falls back on its own parameter
    ''' defaults for them.
    ''' </summary>
    Public Shared Sub FondZaVodi(ByVal EkranPrinter As String, _
                                 ByVal KoiOE As String, _
                                 ByVal ArtikalOd As String, _
                                 ByVal ArtikalDo As String, _
                                 ByVal SiteDatumi As Boolean, _
                                 ByVal DatOd As Date, _
                                 ByVal DatDo As Date, _
                                 ByVal TipDokProd As String, _
                                 ByVal PoArtikli As Boolean)

        Dim MyCommand As New SqlCommand
        Dim MyIzvestaj As IzvPreglEdnost        'tabela za crystal report
        Dim ImeTabelaKR As String
        Dim NazivNaIzvestaj As String
        Dim Naslov As String
        Dim Uslov As String = ""
        Dim UslovStrana As String = ""
        Dim StrNaslov As String
        ImeTabelaKR = "crNemaTakov"

        NazivNaIzvestaj = "sp_Anal_MatDok_PoTipDok"
        ' The title and both condition texts stay empty, so the form caption set below is also
        ' empty.
        Naslov = ""
        Uslov = ""
        UslovStrana = ""

        With MyCommand

            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure

            .CommandText = NazivNaIzvestaj
            ' Each optional filter is added only when it is non-empty, so the number and set of
            ' parameters changes from call to call.
            If KoiOE <> "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
            End If
            If ArtikalOd <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtikalOd))
            End If
            If ArtikalDo <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtikalDo))
            End If

            ' When SiteDatumi is True, neither date bound is sent, and DatOd and DatDo are
            ' ignored.
            If SiteDatumi = False Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DatOd))
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DatDo))
            End If

            If TipDokProd <> "" Then
                .Parameters.Add(New SqlParameter("@TipDok", TipDokProd))
            End If
            ' @ZbirnoPoDok "D" is added only for the per-document view. When PoArtikli is True the
            ' parameter is omitted.
            If PoArtikli = False Then
                .Parameters.Add(New SqlParameter("@ZbirnoPoDok", "D"))
            End If
        End With


        MyIzvestaj = New IzvPreglEdnost(ImeTabelaKR, NazivNaIzvestaj, Naslov, Uslov, UslovStrana)


        MyIzvestaj.Text = Naslov
        MyIzvestaj.OutPutNa = EkranPrinter
        MyIzvestaj.PostTekRep(MyCommand)
        ' The layout name passed to Startuvaj is "Vodi" for the per-document view and "Vodi_Art"
        ' when PoArtikli is True. This matches the @ZbirnoPoDok choice made above.
        StrNaslov = "Vodi"
        If PoArtikli = True Then
            StrNaslov += "_Art"
        End If
        MyIzvestaj.Startuvaj(StrNaslov)
        If EkranPrinter = "E" Or EkranPrinter = "G" Then MyIzvestaj.Show()

    End Sub

End Class
