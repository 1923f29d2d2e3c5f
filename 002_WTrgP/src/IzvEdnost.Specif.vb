' Each shared procedure turns its filter arguments into report header text and a SqlCommand for
' one stored procedure on the shared connection cn, then hands both to an IzvPreglEdnost report
' window. The calls on that window follow one fixed order in every method: construct it with the
' column name, procedure name, title and header strings, set Text and OutPutNa, attach the command
' with PostTekRep, run Startuvaj, and show the window only for output "E" or "G". Most optional
' filters map an empty string to DBNull. Date filters governed by an "all dates" flag are left out
' of the command entirely when the flag is set.
Imports System.Data.SqlClient

Partial Public Class IzvEdnost

    ''' <summary>
    ''' Builds four header blocks. Storprohead holds the org unit, operator and cash register.
    ''' Opisi1 holds the date range and register group. Potprohead holds Drugo codes 1 to 5, and
    ''' Potprohead1 holds Drugo 6, the activation range and the card type. Article range, group,
    ''' subgroup, brands, ADrugo7, payment method and Kor reach only the command parameters, not the
    ''' header.
    ''' </summary>
    Public Shared Sub SpecifPromKorPoKomint(ByVal EkranPrinter As String _
                                           , ByVal OrgEd As String, ByVal SiteDat As Boolean, ByVal DatOd As Date, ByVal DatDo As Date _
                                           , ByVal ArtOd As String, ByVal ArtDo As String, ByVal Grupa As String, ByVal Podg As String _
                                           , ByVal Brend As String, ByVal ZBrend As String, ByVal ADrugo1 As String, ByVal ADrugo2 As String, ByVal ADrugo3 As String _
                                           , ByVal ADrugo4 As String, ByVal ADrugo5 As String, ByVal ADrugo6 As String, ByVal ADrugo7 As String _
                                           , ByVal Oper As String, ByVal GrpKasa As String, ByVal BrKasa As String, ByVal NacPlak As String _
                                           , ByVal Kor As String, ByVal PrikKor As DaNe _
                                           , ByVal SiteDatAkt As Boolean, ByVal DatAktOd As Date, ByVal DatAktDo As Date, ByVal TipKartKor As String)

        Dim cmd As New SqlCommand
        Dim i As IzvPreglEdnost
        Dim Opisi1, Naslov, Storprohead, Potprohead, Potprohead1 As String
        Dim kolona As String = "crNemaTakov"
        Const sp1 As String = "rk_Specif_Korisnici_PoKomint"
        '-------------------------------------------------------
        Naslov = "SPECIFIKACIJA NA PROMET PO KOMINTENTI"
        Storprohead = ""
        Opisi1 = ""
        Potprohead = "" : Potprohead1 = ""
        '-
        Dim wPrikKor As String = Konv.ObjVoStr(IIf(PrikKor = DaNe.Da, "D", "N"))
        '-
        Dim Org As BazaOrgEd
        Dim opr As BazaOperatori
        Dim dx1, dx2, dx3, dx4, dx5, dx6 As BazaDrugoX
        Dim tk As BazaTipKartKor
        ' Every Podigni call receives greska, but this method never reads it. Only each call's
        ' Boolean result decides whether a name line is added.
        Dim greska As Greski
        '------------------------------------------------------
        If OrgEd <> "" Then
            Org = New BazaOrgEd
            ' If the lookup fails, the org code is left out of the header, but it is still sent to
            ' the procedure as @Sifra_Oe.
            If Org.Podigni(OrgEd, PodigniOpcii.Postoecki, greska) Then
                Storprohead = Storprohead & OrgEd & " " & Org.ImeOE & vbCrLf
            End If
        End If
        If Oper <> "" Then
            opr = New BazaOperatori
            If opr.Podigni(Oper, PodigniOpcii.Postoecki, greska) Then
                Storprohead = Storprohead & vbCrLf & Oper & " " & opr.Ime_Oper
            End If
        End If
        If BrKasa <> "" Then
            Storprohead = Storprohead & vbCrLf & "Kasa:" & BrKasa
        End If


        ' The same SiteDat flag decides at 118 whether @Datum_Od and @Datum_Do are added. The
        ' header range and the filter therefore appear together or not at all.
        If SiteDat = False Then
            Opisi1 = resOpisi.GetStrRob("p-od") & Konv.ObjVoDate(DatOd) & resOpisi.GetStrRob("p-do") & Konv.ObjVoDate(DatDo)
        End If
        If GrpKasa <> "" Then
            Opisi1 = Opisi1 & vbCrLf & resOpisi.GetStrRob("grpkasa") & " " & GrpKasa
        End If
        ' A single BazaDrugoX class resolves all six code lists. Setting KoeDrugo to the slot
        ' number ("1" to "6") before Podigni selects which list the code is looked up in. The line
        ' breaks before and after each entry differ from slot to slot, and only the outer
        ' whitespace is removed by Trim at 155.
        If ADrugo1 <> "" Then
            dx1 = New BazaDrugoX
            dx1.KoeDrugo = "1"
            If dx1.Podigni(ADrugo1, PodigniOpcii.Postoecki, greska) Then
                Potprohead = Potprohead & ADrugo1 & " " & dx1.Ime & vbCrLf
            End If

        End If
        If ADrugo2 <> "" Then
            dx2 = New BazaDrugoX
            dx2.KoeDrugo = "2"
            If dx2.Podigni(ADrugo2, PodigniOpcii.Postoecki, greska) Then
                Potprohead = Potprohead & vbCrLf & ADrugo2 & " " & dx2.Ime & vbCrLf
            End If
        End If
        If ADrugo3 <> "" Then
            dx3 = New BazaDrugoX
            dx3.KoeDrugo = "3"
            If dx3.Podigni(ADrugo3, PodigniOpcii.Postoecki, greska) Then
                Potprohead = Potprohead & vbCrLf & ADrugo3 & " " & dx3.Ime
            End If
        End If
        If ADrugo4 <> "" Then
            dx4 = New BazaDrugoX
            dx4.KoeDrugo = "4"
            If dx4.Podigni(ADrugo4, PodigniOpcii.Postoecki, greska) Then
                Potprohead = Potprohead & vbCrLf & ADrugo4 & " " & dx4.Ime & vbCrLf
            End If
        End If
        If ADrugo5 <> "" Then
            dx5 = New BazaDrugoX
            dx5.KoeDrugo = "5"
            If dx5.Podigni(ADrugo5, PodigniOpcii.Postoecki, greska) Then
                Potprohead = Potprohead & vbCrLf & ADrugo5 & " " & dx5.Ime & vbCrLf
            End If
        End If
        ' Drugo 6 goes into the second block, Potprohead1, together with the activation range and
        ' card type.
        If ADrugo6 <> "" Then
            dx6 = New BazaDrugoX
            dx6.KoeDrugo = "6"
            If dx6.Podigni(ADrugo6, PodigniOpcii.Postoecki, greska) Then
                Potprohead1 = Potprohead1 & ADrugo6 & " " & dx6.Ime & vbCrLf
            End If

        End If
        ' The activation range uses the "akt-od" label but reuses the ordinary "p-do" label for
        ' its upper bound.
        If SiteDatAkt = False Then
            Potprohead1 = Potprohead1 & vbCrLf & resOpisi.GetStrRob("akt-od") & Konv.ObjVoDate(DatAktOd) & resOpisi.GetStrRob("p-do") & Konv.ObjVoDate(DatAktDo)
        End If
        If TipKartKor <> "" Then
            tk = New BazaTipKartKor
            If tk.Podigni(TipKartKor, PodigniOpcii.Postoecki, greska) Then
                Potprohead1 = Potprohead1 & vbCrLf & TipKartKor & " " & tk.Ime
            End If
        End If
        '----------------------------------
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = sp1
            ' IIf evaluates both branches. Konv.ObjVoInt(OrgEd) therefore also runs when OrgEd is
            ' empty, and its result is discarded because DBNull is chosen.
            .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            ' When SiteDat is True these two parameters are not added at all, rather than being
            ' sent as DBNull.
            If SiteDat = False Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
                .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
            End If
            .Parameters.Add(New SqlParameter("@Sifra_Oper", IIf(Oper = "", DBNull.Value, Konv.ObjVoInt(Oper))))
            ' Article codes, group and subgroup are passed as strings without conversion, unlike
            ' the integer-converted codes around them.
            .Parameters.Add(New SqlParameter("@Sifra_ArtOd", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlParameter("@Sifra_ArtDo", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(Grupa = "", DBNull.Value, Grupa)))
            .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Podg = "", DBNull.Value, Podg)))
            .Parameters.Add(New SqlParameter("@Sifra_Drg", IIf(Brend = "", DBNull.Value, Konv.ObjVoInt(Brend))))
            .Parameters.Add(New SqlParameter("@Sifra_Drg1", IIf(ZBrend = "", DBNull.Value, Konv.ObjVoInt(ZBrend))))
            .Parameters.Add(New SqlParameter("@ADrugo1", IIf(ADrugo1 = "", DBNull.Value, Konv.ObjVoInt(ADrugo1))))
            .Parameters.Add(New SqlParameter("@ADrugo2", IIf(ADrugo2 = "", DBNull.Value, Konv.ObjVoInt(ADrugo2))))
            .Parameters.Add(New SqlParameter("@ADrugo3", IIf(ADrugo3 = "", DBNull.Value, Konv.ObjVoInt(ADrugo3))))
            .Parameters.Add(New SqlParameter("@ADrugo4", IIf(ADrugo4 = "", DBNull.Value, Konv.ObjVoInt(ADrugo4))))
            .Parameters.Add(New SqlParameter("@ADrugo5", IIf(ADrugo5 = "", DBNull.Value, Konv.ObjVoInt(ADrugo5))))
            .Parameters.Add(New SqlParameter("@ADrugo6", IIf(ADrugo6 = "", DBNull.Value, Konv.ObjVoInt(ADrugo6))))
            .Parameters.Add(New SqlParameter("@ADrugo7", IIf(ADrugo7 = "", DBNull.Value, Konv.ObjVoInt(ADrugo7))))
            .Parameters.Add(New SqlParameter("@Grp_Kasa", IIf(GrpKasa = "", DBNull.Value, Konv.ObjVoInt(GrpKasa))))
            .Parameters.Add(New SqlParameter("@BrKasa", IIf(BrKasa = "", DBNull.Value, Konv.ObjVoInt(BrKasa))))
            ' Both parameters always carry the fixed value "K", whatever arguments were passed.
            .Parameters.Add(New SqlParameter("@ArkaKat_KatArt", "K"))
            .Parameters.Add(New SqlParameter("@KorisnikOd", "K"))
            .Parameters.Add(New SqlParameter("@PrikaziKor", wPrikKor))
            .Parameters.Add(New SqlParameter("@Sifra_Kor", IIf(Kor = "", DBNull.Value, Kor)))
            .Parameters.Add(New SqlParameter("@Nac_Plak", IIf(NacPlak = "", DBNull.Value, Konv.ObjVoInt(NacPlak))))

            ' Same pattern as 118: the activation dates are omitted rather than nulled when
            ' SiteDatAkt is True.
            If SiteDatAkt = False Then
                .Parameters.Add(New SqlParameter("@Datum_Akt_Od", DatAktOd))
                .Parameters.Add(New SqlParameter("@Datum_Akt_Do", DatAktDo))
            End If
            .Parameters.Add(New SqlParameter("@Sifra_TipKartKor", IIf(TipKartKor = "", DBNull.Value, Konv.ObjVoInt(TipKartKor))))
            ' The value comes from the global TekParam setting, not from any argument.
            .Parameters.Add(New SqlParameter("@DolzSifrKartKor", TekParam.KartKor_Dolz_Sifra))
        End With
        '--------------izvestaj
        i = New IzvPreglEdnost(kolona, sp1, Naslov, Storprohead, Opisi1)
        i.Text = Naslov
        i.OutPutNa = EkranPrinter
        ' Opis12 supplies the two extra header blocks, trimmed so the leading and trailing line
        ' breaks from the concatenation above are dropped.
        i.Opis12(Potprohead.Trim, Potprohead1.Trim)
        ' The command must be attached before Startuvaj, because it is built here but executed
        ' only through the report.
        i.PostTekRep(cmd)
        i.Startuvaj()
        ' For "E" or "G" the window is shown non-modally and this method returns at once. Any
        ' other output value only runs Startuvaj.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then i.Show()
    End Sub


    ''' <summary>
    ''' The header always reads "ARTIKLI:" followed by both bounds. With both empty it shows
    ''' "ARTIKLI:-".
    ''' </summary>
    Public Shared Sub ZalihaDveBazi(ByVal EkranPrinter As String, ByVal Oe As String, ByVal Art As String, ByVal ArtDo As String)
        Dim cmd As New SqlCommand
        Dim i As IzvPreglEdnost
        Dim Opisi1, Naslov, Storprohead As String
        Dim kolona As String = "crKartKredit"
        Const sp1 As String = "sp_ZalihaDveBazi"
        '--------------------------------------
        Naslov = "ZALIHA NA DVE BAZI"
        Storprohead = ""
        Opisi1 = ""
        '----------------------------------
        Storprohead = Storprohead & "ARTIKLI:" & Art & "-" & ArtDo
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = sp1
            ' Oe has no DBNull branch and is always converted to an integer. This procedure
            ' therefore needs an org unit, while both article bounds may be empty.
            .Parameters.Add(New SqlParameter("@SIfra_Oe", Konv.ObjVoInt(Oe)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(Art = "", DBNull.Value, Art)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
        End With

        '--------------izvestaj
        i = New IzvPreglEdnost(kolona, sp1, Naslov, Storprohead.Trim, Opisi1.Trim)
        i.Text = Naslov
        i.OutPutNa = EkranPrinter
        i.PostTekRep(cmd)
        i.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then i.Show()

    End Sub

    ''' <summary>
    ''' The dates arrive as text and are converted with Konv.TxtVoDate, both for the header and for
    ''' the parameters. NarDok and NarScan appear only as parameters.
    ''' </summary>
    Public Shared Sub ImportSporedba(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal NarDok As String, ByVal NarScan As String _
                                    , ByVal DatOd As String, ByVal DatDo As String, ByVal BrojNar As String)
        Dim cmd As New SqlCommand
        Dim i As IzvPreglEdnost
        Dim Opisi1, Naslov, Storprohead As String
        Dim kolona As String = "crNemaTakov"
        Const sp1 As String = "sp_Import_Sporedba"
        '-------------------------------------------------------
        Naslov = "SPOREDBA"
        Storprohead = ""
        Opisi1 = ""
        '-
        Dim Org As BazaOrgEd
        Dim greska As Greski
        '------------------------------------------------------
        If OrgEd <> "" Then
            Org = New BazaOrgEd
            ' A failed org lookup leaves the org line out of the header, while @Sifra_Oe is still
            ' sent.
            If Org.Podigni(OrgEd, PodigniOpcii.Postoecki, greska) Then
                Storprohead = Storprohead & vbCrLf & "Org.Ed.: " & OrgEd & " - " & Org.ImeOE
            End If

        End If
        If BrojNar <> "" Then
            Storprohead = Storprohead & vbCrLf & "Broj na nara~ka (dok): " & BrojNar
        End If
        ' Only DatOd is tested, yet the line also formats DatDo. DatDo is therefore expected to
        ' hold a date whenever DatOd does. Dates print as two-digit day and month and a four-digit
        ' year, separated by dots.
        If DatOd <> "" Then
            Opisi1 = Opisi1 & vbCrLf & "Datum od " & Konv.TxtVoDate(DatOd).ToString("dd.MM.yyyy") & " do " & Konv.TxtVoDate(DatDo).ToString("dd.MM.yyyy")

        End If
        '----------------------------------
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = sp1
            ' Text inputs are converted with TxtVoInt and TxtVoDate here, instead of the ObjVo
            ' conversions used in the methods above.
            .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, Konv.TxtVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@Sifra_Nar_Orig", IIf(NarDok = "", DBNull.Value, Konv.TxtVoInt(NarDok))))
            .Parameters.Add(New SqlParameter("@Sifra_Nar_Scan", IIf(NarScan = "", DBNull.Value, Konv.TxtVoInt(NarScan))))
            .Parameters.Add(New SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.TxtVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.TxtVoDate(DatDo))))
            .Parameters.Add(New SqlParameter("@Broj_Nar_Orig", IIf(BrojNar = "", DBNull.Value, Konv.TxtVoInt(BrojNar))))

        End With
        '--------------izvestaj
        i = New IzvPreglEdnost(kolona, sp1, Naslov, Storprohead.Trim, Opisi1.Trim)
        i.Text = Naslov
        i.OutPutNa = EkranPrinter
        i.PostTekRep(cmd)
        i.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then i.Show()
    End Sub
    ''' <summary>
    ''' All three arguments are sent exactly as given. Empty strings are not turned into DBNull, so
    ''' an empty account or partner code goes to the procedure as an empty string.
    ''' </summary>
    Public Shared Sub PreglOtvKursniRazl(ByVal EkranPrinter As String, ByVal wKto As String, ByVal wKomint As String, ByVal DatDo As Date)
        Dim cmd As New SqlCommand
        Dim i As IzvPreglEdnost
        Dim Opisi1, Naslov, Storprohead As String
        Dim kolona As String = "crNemaTakov"
        Const sp1 As String = "sp_pregl_kursni_razl_otv"
        '-------------------------------------------------------
        Naslov = "PREGLED NA OTVORENI KURSNI RAZLIKI"
        Storprohead = ""
        Opisi1 = ""
        '-
        Storprohead = "Konto: " & wKto
        Storprohead = Storprohead & vbCrLf & "Komintent: " & wKomint
        Storprohead = Storprohead & vbCrLf & "Datum do: " & DatDo.ToShortDateString
        '----------------------------------
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = sp1
            .Parameters.Add(New SqlParameter("@Kto", wKto))
            .Parameters.Add(New SqlParameter("@Sifra_Kup", wKomint))
            .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
        End With
        '--------------izvestaj
        i = New IzvPreglEdnost(kolona, sp1, Naslov, Storprohead.Trim, Opisi1.Trim)
        i.Text = Naslov
        i.OutPutNa = EkranPrinter
        i.PostTekRep(cmd)
        i.Startuvaj()
        ' ShowDialog opens the report modally, so the caller waits until it is closed. The first
        ' three methods use Show instead.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then i.ShowDialog()

    End Sub
    ''' <summary>
    ''' The header always shows org and document type, even when they are empty; for example an
    ''' empty SifOe yields "Org.: ".
    ''' </summary>
    Public Shared Sub ProvPriem(ByVal EkranPrinter As String, ByVal SifOe As String, ByVal SifDok As String, ByVal DatOd As Date, ByVal DatDo As Date)
        Dim cmd As New SqlCommand
        Dim i As IzvPreglEdnost
        Dim Opisi1, Naslov, Storprohead As String
        Dim kolona As String = "crNemaTakov"
        Const sp1 As String = "sp_SporedbaStaStaPotv"
        '-------------------------------------------------------
        Naslov = "PROVERKA NA PRIEM"
        Storprohead = ""
        Opisi1 = ""
        '-
        Storprohead = "Org.: " & SifOe
        Storprohead = Storprohead & vbCrLf & "Tip.Dok: " & SifDok
        Storprohead = Storprohead & vbCrLf & "Datum " & DatOd.ToShortDateString & " - " & DatDo.ToShortDateString
        '----------------------------------
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = sp1
            ' Whitespace-only codes count as empty after Trim. In that case @Sifra_Oe and
            ' @Sifra_Dok are omitted rather than sent as DBNull. Both dates are always sent.
            If SifOe.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Oe", SifOe))
            End If
            If SifDok.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Dok", SifDok))
            End If
            .Parameters.Add(New SqlParameter("@DatumOd", DatOd))
            .Parameters.Add(New SqlParameter("@DatumDo", DatDo))
        End With
        '--------------izvestaj
        i = New IzvPreglEdnost(kolona, sp1, Naslov, Storprohead.Trim, Opisi1.Trim)
        i.Text = Naslov
        i.OutPutNa = EkranPrinter
        i.PostTekRep(cmd)
        i.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then i.ShowDialog()
    End Sub
End Class
