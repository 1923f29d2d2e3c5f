' Builds and launches one report from a long list of options by filling a stored-procedure
' SqlCommand and handing it to an IzvPreglFin window. The DaNe options become single-letter flags,
' and a procedure name, a layout name, an orientation and two blocks of header text are chosen.
' These choices are made by successive If blocks, so a later match replaces an earlier one and the
' order of the blocks decides which choice wins. The set of parameters depends on ImeParBaza: when
' it is non-empty, @Baza2 replaces the whole block of single-base options. At the end the report
' object receives the command through PostTekRep and its display flags through NenplPob, then it
' is started and, for screen output, shown.
Imports Transakcija
Imports Dokumenti
Imports Utils.EditStamp

Partial Public Class IzvFin

    ''' <summary>
    ''' Every option arrives as a string or a DaNe value, and an empty string means no filter, which
    ''' is mostly sent as DBNull. The only validation is the currency check below, and when it fails
    ''' the method returns without building a report.
    ''' </summary>
    Public Shared Sub SpecNenplPob(ByVal EkranPrinter As String, ByVal KupDob As KupuvacDobavuvac, ByVal KomOd As String, ByVal KomDo As String, ByVal DatDokDo As String, _
     ByVal DatPresm As String, ByVal KojaSkala As String, ByVal iKupDob As DaNe, _
     ByVal PoDatumDok As DaNe, ByVal MaxSkala As String, _
     ByVal Konta As String, ByVal Nivo As String, ByVal SifOrgEd As String, ByVal ImeParBaza As String, ByVal PrikPodzb As DaNe, _
     ByVal KoiGradovi As String, ByVal KoiRegioni As String, ByVal PrikZaedno As DaNe, _
     ByVal DospNedosp As DaNe, ByVal iSiteKup As DaNe, ByVal iSiteDob As DaNe, ByVal SamoPoz As DaNe, _
     ByVal PromLanTek As DaNe, ByVal Pat As String, ByVal KoiOE As String, ByVal Div As String, _
     ByVal IstTek As String, ByVal PoIOS As DaNe, ByVal PrikPoslNab As DaNe, _
     ByVal Podr As Podreduvanje, ByVal PrikZal As DaNe, _
     ByVal DatPromOd As String, ByVal DatPromDo As String, _
     ByVal Pod1 As String, ByVal Pod2 As String, ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, _
     ByVal TipKup As String, ByVal PrikRok As DaNe, ByVal RokOdKomint As DaNe, _
     ByVal TipDok As String, ByVal Pod6 As String, ByVal Pod7 As String, ByVal KKPod1 As DaNe, ByVal KKPod2 As DaNe, ByVal KKPod3 As DaNe, ByVal KKPod4 As DaNe, ByVal KKPod5 As DaNe, ByVal KKPod6 As DaNe, ByVal KKPod7 As DaNe, ByVal BrDokPocSo As String, _
      ByVal SaldoOd As String, ByVal SaldoDo As String, ByVal GrpPoPocBr As DaNe, ByVal Devizna As DaNe, ByVal KojaVal As String, ByVal Banka As String, ByVal GrKup As String, ByVal DatNalDo As String, ByVal ZalKojaCena As KojaCena, ByVal PrikSaldo As DaNe, ByVal Konsolidirano As Boolean, ByVal IOSNaDat As DaNe)

        ' Built up through the whole method and handed to the report object only at the end
        ' through PostTekRep, so every parameter must be added before that call.
        Dim cmd As New SqlClient.SqlCommand
        Dim MaxSkal%
        Dim Opis$ = ""
        Dim DatVoKojSo$ = ""
        Dim SifFZ$ = "1"
        Dim NazivTabela$ = "crSpecNenplPob"
        ' These flags default to "N" and switch to "D" or another letter from the matching DaNe
        ' options; they are what the procedure and NenplPob receive.
        Dim KupDobKol$ = "N"
        Dim PoDatOdKol$ = "D"
        Dim PrikZaedn$ = "N"
        Dim NeSiteKup$ = "N"
        Dim NeSiteDob$ = "N"
        Dim SamoPozKol$ = "N"
        ' Page orientation stays "P" unless a later option needs the wider "L" layout.
        Dim Orient$ = "P"
        Dim DospNedo$ = "N"
        Dim PoIOSKol$ = "N"
        Dim PoslNab$ = "N"
        Dim PromLanTe$ = "N"
        Dim ZalihaO$ = "N"
        ' Sort flag for NenplPob: "S" by default, "A" when Podr is PoIme.
        Dim Redepodred$ = "S"
        Dim RokOdKom$ = "N"
        ' These stay empty when unchecked, so they reach the procedure as NULL rather than "N".
        Dim KFPod1$ = ""
        Dim KFPod2$ = ""
        Dim KFPod3$ = ""
        Dim KFPod4$ = ""
        Dim KFPod5$ = ""
        Dim KFPod6$ = ""
        Dim KFPod7$ = ""
        Dim IspStr1$ = ""
        ' Each of these becomes "D" only when the stored setting is exactly "D"; any other value
        ' gives "N".
        Dim ImeKupSoBanka$ = Konv.ObjVoStr(IIf(TekParam.ZemiStr("SpecPobSoBanka") = "D", "D", "N"))
        Dim NajstarOtvDok$ = Konv.ObjVoStr(IIf(TekParam.ZemiStr("SpecPobPrvOtvDok") = "D", "D", "N"))
        Dim Devizno$ = Konv.ObjVoStr(IIf(Devizna = DaNe.Ne, "N", "D"))
        ' Passed to each Podigni call below but never read; only the Boolean result of Podigni
        ' decides whether a name is added.
        Dim Greska As Greski

        Dim SiklSta$

        ' Used only to look up report-field labels through NajdiPoleReportIma. When a label is not
        ' found, a literal text is used instead.
        Dim ImeTipDok As New IzvIfcKom()

        ' The layout name is overridden in turn by PrikRok, PrikPodzb, consolidated output,
        ' last-purchase, stock and document-number grouping. For example, PrikRok together with
        ' GrpPoPocBr ends with crSpecNenplPobBrDok2.
        If PrikRok = DaNe.Da Then NazivTabela = "crSpecNenplPobRok"
        If Podr = Podreduvanje.PoIme Then Redepodred = "A"


        If PrikPodzb = DaNe.Da Then NazivTabela = "crSpecNenplPobSTotal"
        ' NazSpTab is the procedure that is executed. Tabela goes to IzvPreglFin and changes only
        ' for consolidated output, so the two-base and LJM procedures still pass "sp_SpecPob" as
        ' Tabela.
        Dim NazSpTab = "sp_SpecPob"
        Dim Tabela$ = "sp_SpecPob"

        ' Consolidated output applies only when EkranPrinter is "G". A non-empty ImeParBaza or the
        ' LJM company code checked later still replaces the procedure name, but not Tabela or the
        ' layout.
        If Konsolidirano AndAlso EkranPrinter = "G" Then
            NazSpTab = "ff_specpob_konsol"
            Tabela = "ff_specpob_konsol"
            NazivTabela = "crSpecNenplPobKonsol"
        End If

        If ImeParBaza.Trim <> "" Then
            NazSpTab = "sp_SpecPob_DveBazi"
        End If

        If PrikZaedno = DaNe.Da Then PrikZaedn = "D"
        If DospNedosp = DaNe.Da Then DospNedo = "D"
        If iSiteKup = DaNe.Da Then NeSiteKup = "D"
        If iSiteDob = DaNe.Da Then NeSiteDob = "D"
        If SamoPoz = DaNe.Da Then SamoPozKol = "D"
        If RokOdKomint = DaNe.Da Then RokOdKom = "D"

        If KKPod1 = DaNe.Da Then KFPod1 = "D"
        If KKPod2 = DaNe.Da Then KFPod2 = "D"
        If KKPod3 = DaNe.Da Then KFPod3 = "D"
        If KKPod4 = DaNe.Da Then KFPod4 = "D"
        If KKPod5 = DaNe.Da Then KFPod5 = "D"
        If KKPod6 = DaNe.Da Then KFPod6 = "D"
        If KKPod7 = DaNe.Da Then KFPod7 = "D"

        ' Checked after the two-base and consolidated choices, so for this company code
        ' sp_SpecPob_Plus is executed regardless of those options.
        If TekParam.FirmaRPT = "LJM" Then
            NazSpTab = "sp_SpecPob_Plus"
        End If


        ' Foreign-currency mode needs a currency code. Without one, a message is shown and nothing
        ' is queried or displayed.
        If Devizna = DaNe.Da AndAlso KojaVal = "" Then
            Msg.Por("VnValuta") : Exit Sub
        End If

        ' PoIOSKol is "T" for closing on a date, "D" for plain closing, and stays "N" otherwise.
        ' Opis starts with the matching caption, and the later filter lines are appended after it.
        If PoIOS = DaNe.Da Then
            If IOSNaDat = DaNe.Da Then
                PoIOSKol$ = "T" : Opis = "SPORED ZATVORAWA NA DATUM"
            Else
                PoIOSKol$ = "D" : Opis = "SPORED ZATVORAWA"
            End If
        End If
        ' The last-purchase layout and flag apply only without a second database, because
        ' @PoslNabavka is sent only in the single-base parameter block.
        If ImeParBaza.Trim = "" Then
            If PrikPoslNab = DaNe.Da Then
                PoslNab = "D"
                NazivTabela = "crSpecNenplPobPoslNab"
                Orient = "L"
            End If
        End If
        ' IspStr1 is appended to the title further down, and only for the single-base report.
        If Devizna = DaNe.Da Then IspStr1 = vbCrLf & "devizna"

        If PromLanTek = DaNe.Da Then
            PromLanTe = "D" : Orient = "L"
        End If

        ' With stock shown, ZalihaO is "X" for purchase price and "D" for any other KojaCena. The
        ' subtotal variant of the stock layout is picked when PrikPodzb is also set.
        If PrikZal = DaNe.Da Then
            If PrikPodzb = DaNe.Da Then
                NazivTabela = "crSpecNenplPobSTotalZal"
            Else
                NazivTabela = "crSpecNenplPobZal"
            End If
            If ZalKojaCena = KojaCena.NabCena Then
                ZalihaO = "X"
            Else
                ZalihaO = "D"

            End If

        End If
        If GrpPoPocBr = DaNe.Da Then
            NazivTabela = "crSpecNenplPobBrDok2"
        End If

        ' UBound of the split equals the number of commas, one less than the number of scale
        ' entries. For "30,60,90,120,180,365" it is 5, which is more than 4 and forces landscape.
        MaxSkal = UBound(Split(KojaSkala, ",", , CompareMethod.Binary))
        If MaxSkal > 4 Then Orient = "L"

        Dim NazivIzv$

        ' SifFZ is "1" for Kupuvac and "2" for any other value. It goes to @Sifra_Za, ZIT.SifZa
        ' and NenplPob, and the title resource is chosen by the same test.
        If KupDob = KupuvacDobavuvac.Kupuvac Then
            SifFZ = "1"
            NazivIzv = UCase(resOpisi.GetStrRob("rt-specnenplpob"))
        Else
            SifFZ = "2"
            NazivIzv = UCase(resOpisi.GetStrRob("rt-specnenplpobdob"))
        End If

        If iKupDob = DaNe.Da Then KupDobKol = "D" Else KupDobKol = "N"
        If PoDatumDok = DaNe.Da Then PoDatOdKol = "D" Else PoDatOdKol = "N"

        Dim poleIzv As IzvIfc.PolinjaReport

        ' DatVoKojSo collects the header's date lines: a document-date line, an optional
        ' calculation-date line, a line naming which date the periods are counted from, and
        ' optionally the order-date line.
        If ImeTipDok.NajdiPoleReportIma("kkDatDok", poleIzv) Then
            DatVoKojSo$ = poleIzv.Tekst & Konv.DateTimeVoDat(DatDokDo) & vbCrLf
        Else
            DatVoKojSo$ = "datum na dokument " & Konv.DateTimeVoDat(DatDokDo) & vbCrLf
        End If

        If DatPresm <> "" Then

            If ImeTipDok.NajdiPoleReportIma("kkDatPresm", poleIzv) Then
                DatVoKojSo += poleIzv.Tekst & Konv.DateTimeVoDat(DatPresm) & vbCrLf
            Else
                DatVoKojSo += "presmetka na " & Konv.DateTimeVoDat(DatPresm) & vbCrLf
            End If


        End If
        ' Only the label differs between these branches; the same choice is sent to the procedure
        ' as @PoDatumDok.
        If PoDatumDok = DaNe.Da Then

            If ImeTipDok.NajdiPoleReportIma("kkPoDatFakt", poleIzv) Then
                DatVoKojSo += poleIzv.Tekst & vbCrLf
            Else
                DatVoKojSo &= "po datum na faktura" & vbCrLf
            End If

        Else
            If ImeTipDok.NajdiPoleReportIma("kkPoDatPresm", poleIzv) Then
                DatVoKojSo += poleIzv.Tekst & vbCrLf
            Else
                DatVoKojSo &= "po datum na dospevawe" & vbCrLf
            End If

        End If
        ' The order-date line is shown only for the single-base report, which sends @Datum_Nal_Do.
        If ImeParBaza.Trim = "" Then

            ' This line has no trailing line break, unlike the ones above, so the stock-price line
            ' below starts with its own vbCrLf.
            If Not DatNalDo = "" Then DatVoKojSo &= "datum na nalog do " & Konv.DateTimeVoDat(DatNalDo)

        End If

        ' Each filter below that has a value adds one line to Opis with a leading vbCrLf.
        ' Opis.Trim later removes that leading break when Opis started empty.
        If Div <> "" Then
            Dim DDD As New BazaDivizii

            ' The name is added only when Podigni finds an existing record. An unknown code adds
            ' nothing to the text but is still sent as @Sifra_Div.
            If DDD.Podigni(Div, PodigniOpcii.Postoecki, Greska) Then
                Opis = Opis & vbCrLf & Div & " " & DDD.Ime
            End If
        End If

        If PrikZal = DaNe.Da AndAlso Not DatPromOd = "" Then
            Opis = Opis & vbCrLf & "proda`ba od " & Konv.DateTimeVoDat(DatPromOd) & " do " & Konv.DateTimeVoDat(DatPromDo)
        End If

        If TipDok.Trim <> "" Then
            Opis = Opis & vbCrLf & "Tipovi na dokmenti: " & TipDok
        End If

        ' When KKPod6 is set, the line starts with "bez", matching the "D" sent as @KFPod6. Pod7
        ' follows the same pattern.
        If Pod6 <> "" Then
            Dim BD6 As New BazaKDrugo6
            If BD6.Podigni(Pod6, PodigniOpcii.Postoecki, Greska) Then
                If KKPod6 = DaNe.Da Then
                    Opis = Opis & vbCrLf & "bez " & Pod6 & "  " & BD6.Ime
                Else
                    Opis = Opis & vbCrLf & Pod6 & "  " & BD6.Ime
                End If
            End If
        End If

        If Pod7 <> "" Then
            Dim BD7 As New BazaKDrugo7
            If BD7.Podigni(Pod7, PodigniOpcii.Postoecki, Greska) Then
                If KKPod7 = DaNe.Da Then
                    Opis = Opis & vbCrLf & "bez " & Pod7 & "  " & BD7.Ime
                Else
                    Opis = Opis & vbCrLf & Pod7 & "  " & BD7.Ime
                End If
            End If
        End If

        If Banka.Trim <> "" Then
            Opis = Opis & vbCrLf & "Banka: " & Banka
        End If
        If Not GrKup = "" Then
            Opis = Opis & vbCrLf & "Grupi na Komintenti-Objekti: " & GrKup
        End If

        ' NenplPob gets the last four characters of the scale string. For "30,60,90,120" that is
        ' ",120", and a string shorter than four characters is passed whole.
        SiklSta = Right(KojaSkala, 4)


        If PrikZal = DaNe.Da AndAlso ZalKojaCena = KojaCena.Krajna Then
            DatVoKojSo &= vbCrLf & "Zaliha po proda`na cena"
        ElseIf PrikZal = DaNe.Da AndAlso ZalKojaCena = KojaCena.NabCena Then
            DatVoKojSo &= vbCrLf & "Zaliha po nabavna cena"
        End If

        ' Parameters are added by name, so their order does not matter, but which ones are added
        ' does: the two-base procedure gets @Baza2 instead of the whole single-base option block.
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = NazSpTab
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", SifFZ))
            ' Empty date strings become DBNull. Non-empty ones must parse with Convert.ToDateTime,
            ' or an exception is thrown before any query runs.
            If DatDokDo = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
            If DatPresm = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Datum_Presm", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Datum_Presm", Convert.ToDateTime(DatPresm)))
            If KomOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", KomOd))
            End If
            If KomDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", KomDo))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Skala", KojaSkala))
            ' MaxSkala must be a numeric string within Int16 range, since Convert.ToInt16 throws
            ' otherwise; the same holds for a non-empty SifOrgEd below.
            .Parameters.Add(New SqlClient.SqlParameter("@MaxSkala", Convert.ToInt16(MaxSkala)))
            .Parameters.Add(New SqlClient.SqlParameter("@KupDob", KupDobKol))
            .Parameters.Add(New SqlClient.SqlParameter("@PoDatumDok", PoDatOdKol))
            If Konta = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiKta", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiKta", Konta))
            End If
            If Nivo <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nivo", Nivo))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nivo", DBNull.Value))
            End If
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            End If
            If KoiOE = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", KoiOE))
            End If
            If ImeParBaza.Trim <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Baza2", ImeParBaza))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@ISiteKup", NeSiteKup))
                .Parameters.Add(New SqlClient.SqlParameter("@ISiteDob", NeSiteDob))
                .Parameters.Add(New SqlClient.SqlParameter("@SamoPozSaldo", SamoPozKol))
                .Parameters.Add(New SqlClient.SqlParameter("@PrometPrethTek", PromLanTe))
                ' @CelaGodina is always sent as "N".
                .Parameters.Add(New SqlClient.SqlParameter("@CelaGodina", "N"))
                .Parameters.Add(New SqlClient.SqlParameter("@KomercKako", IstTek))
                .Parameters.Add(New SqlClient.SqlParameter("@PoIOS", PoIOSKol))
                .Parameters.Add(New SqlClient.SqlParameter("@PoslNabavka", PoslNab))
                .Parameters.Add(New SqlClient.SqlParameter("@ZalihaObrt", ZalihaO))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Promet_Od", Convert.ToDateTime(DatPromOd)))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Promet_Do", Convert.ToDateTime(DatPromDo)))
                .Parameters.Add(New SqlClient.SqlParameter("@RokOdKomint", RokOdKom))
                .Parameters.Add(New SqlClient.SqlParameter("@TipDok", IIf(TipDok = "", DBNull.Value, TipDok)))

                If GrpPoPocBr = DaNe.Da Then
                    .Parameters.Add(New SqlClient.SqlParameter("@VratiBrojDok", "D"))
                    .Parameters.Add(New SqlClient.SqlParameter("@GroupByBrDok2", "D"))
                End If

                .Parameters.Add(New SqlClient.SqlParameter("@ImeKupSoBanka", ImeKupSoBanka))
                .Parameters.Add(New SqlClient.SqlParameter("@NajstarOtvDok", NajstarOtvDok))

                .Parameters.Add(New SqlClient.SqlParameter("@Devizno", Devizno))

                ' The currency code is sent only in foreign-currency mode; otherwise NULL is sent
                ' even if KojaVal holds a value.
                If Devizno = "D" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@KojaVal", KojaVal))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@KojaVal", DBNull.Value))
                End If


                ' Only "G" maps to "E". Both "E" and printer output send "P".
                If EkranPrinter = "G" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@IzvEkrPP", "E"))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@IzvEkrPP", "P"))
                End If

                If DatNalDo = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
                End If
            End If
            ' The parameters from here on are sent to every procedure, whether or not a second
            ' database is used.
            If KoiGradovi = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If
            If KoiRegioni = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", KoiRegioni))
            End If
            If Pat = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            End If
            ' IIf returns Object, so each value is either DBNull or the integer produced by
            ' Konv.ObjVoInt.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", IIf(Div = "", DBNull.Value, Konv.ObjVoInt(Div))))
            .Parameters.Add(New SqlClient.SqlParameter("@KPod1", IIf(Pod1 = "", DBNull.Value, Konv.ObjVoInt(Pod1))))
            .Parameters.Add(New SqlClient.SqlParameter("@KPod2", IIf(Pod2 = "", DBNull.Value, Konv.ObjVoInt(Pod2))))
            .Parameters.Add(New SqlClient.SqlParameter("@KPod3", IIf(Pod3 = "", DBNull.Value, Konv.ObjVoInt(Pod3))))
            .Parameters.Add(New SqlClient.SqlParameter("@KPod4", IIf(Pod4 = "", DBNull.Value, Konv.ObjVoInt(Pod4))))
            .Parameters.Add(New SqlClient.SqlParameter("@KPod5", IIf(Pod5 = "", DBNull.Value, Konv.ObjVoInt(Pod5))))
            .Parameters.Add(New SqlClient.SqlParameter("@KPod6", IIf(Pod6 = "", DBNull.Value, Konv.ObjVoInt(Pod6))))
            .Parameters.Add(New SqlClient.SqlParameter("@KPod7", IIf(Pod7 = "", DBNull.Value, Konv.ObjVoInt(Pod7))))
            ' Exclusion flags are sent as "D" or NULL, never "N", because the KFPod variables were
            ' left empty when their options were unchecked.
            If KFPod1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod1", KFPod1))
            End If
            If KFPod2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod2", KFPod2))
            End If
            If KFPod3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod3", KFPod3))
            End If
            If KFPod4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod4", KFPod4))
            End If
            If KFPod5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod5", KFPod5))
            End If
            If KFPod6 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod6", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod6", KFPod6))
            End If
            If KFPod7 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod7", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod7", KFPod7))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@TipKup", IIf(TipKup = "", DBNull.Value, TipKup)))
            ' @BrojDok is sent as given, even when it is empty, unlike the other text filters.
            .Parameters.Add(New SqlClient.SqlParameter("@BrojDok", BrDokPocSo))
            .Parameters.Add(New SqlClient.SqlParameter("@Banka", IIf(Banka = "", DBNull.Value, Banka)))
            If GrKup = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@GrKup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@GrKup", GrKup))
            End If
            ' Added only for PrikSaldo, which also makes "G" output start with the "Limit"
            ' argument below.
            If PrikSaldo = DaNe.Da Then
                .Parameters.Add(New SqlClient.SqlParameter("@SoSaldoPoDivizii", "D"))
            End If
        End With

        ' The foreign-currency suffix goes into the title only for the single-base report.
        If ImeParBaza.Trim = "" Then
            NazivIzv &= IspStr1
        End If


        ' Trim drops the leading line break Opis has when its first line is a filter line. It also
        ' drops the trailing break DatVoKojSo keeps when no order-date or stock line was added.
        Dim ZIT As New IzvPreglFin(NazivTabela, Tabela, NazivIzv, DatVoKojSo.Trim, Opis.Trim)

        ' The balance bounds go only to the report object as text; they are not sent to the
        ' procedure.
        ZIT.gSaldoOd = SaldoOd : ZIT.gSaldoDo = SaldoDo

        ZIT.SifZa = SifFZ
        ZIT.ImaFlaOpisi = True

        Dim ListaIzvOpisi As New IzvPreglOpisi

        Dim Opisi() As String
        ' PopolniOpisi fills Opisi from the filters this report uses, with empty strings and
        ' DaNe.Ne for every option it does not use. The resulting lines become ZIT.FlaOpisi.
        IzvPreglOpisi.PopolniOpisi(SifOrgEd, "", KoiOE, "", "", "", "", "", "", "", "", "", _
                                   "", "", DaNe.Ne, KomOd, DaNe.Ne, KomDo, DaNe.Ne, "", _
                                   DaNe.Ne, Konta, "", DaNe.Ne, "", "", DaNe.Ne, "", TipKup, _
                                   DaNe.Ne, "", "", "", "", "", "", "", "", DaNe.Ne, "", Pod1, KKPod1, _
                                   "", Pod2, KKPod2, "", Pod3, KKPod3, "", Pod4, KKPod4, "", Pod5, KKPod5, "", _
                                   "", DaNe.Ne, "", Pat, DaNe.Ne, "", "", DaNe.Ne, Nivo, DaNe.Ne, "", _
                                   DaNe.Ne, KoiGradovi, "", DaNe.Ne, KoiRegioni, "", DaNe.Ne, _
                                   "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
                                   "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
                                   "", KojaVal, "", "", "", "", IstTek, "", "", "", "", "", "", DaNe.Ne, "", Opisi, "", "")

        ZIT.FlaOpisi = Opisi

        ZIT.Text = NazivIzv

        ' OutPutNa carries EkranPrinter unchanged. Orientacija is "L" when last-purchase,
        ' PromLanTek or more than five scale entries asked for it.
        ZIT.OutPutNa = EkranPrinter
        ZIT.Orientacija = Orient

        ' The finished command is handed over first, then NenplPob receives the single-letter
        ' flags, and only after that is the report started.
        ZIT.PostTekRep(cmd)

        ZIT.NenplPob(SifFZ, SiklSta, PrikZaedn, DospNedo, PromLanTe, Redepodred, RokOdKom)
        ' The "Limit" argument is used only when PrikSaldo is set and output is "G". The window is
        ' shown for "E" and "G"; other values only run Startuvaj.
        If PrikSaldo = DaNe.Da AndAlso EkranPrinter = "G" Then
            ZIT.Startuvaj(ZIT.gFiltTab, "Limit")
        Else
            ZIT.Startuvaj(ZIT.gFiltTab)
        End If
        If EkranPrinter = "E" Or EkranPrinter = "G" Then ZIT.Show()

    End Sub

End Class
