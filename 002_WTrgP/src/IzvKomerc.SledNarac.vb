' Builds three order reports for IzvKomerc, each following the same pattern. Each method first
' assembles two header texts: OpisSlg for the left side and OpisDesno for the right. Part of that
' text comes from records loaded through BazaKomint, BazaOrgEd or BazaGrOrg. The method then fills
' a SqlCommand for a stored procedure on the shared connection cn, turning every empty string
' filter into DBNull. It passes report name, procedure name, title and headers to a new
' IzvPreglKomerc, sets its output properties, hands it the command through PostTekRep and only
' then calls Startuvaj. The report form is shown only when EkranPrinter is "E" or "G".
Imports System.Data.SqlClient
Imports WTrgP.Konv


Partial Public Class IzvKomerc

    ''' <summary>
    ''' Prints the report crPodgNaracPecati for a single SifKup, optionally narrowed to the date
    ''' DatNar, producing BrojNaKopii copies. The header holds the name and address loaded for
    ''' SifKup, and the title comes from the resource lookup rather than a literal.
    ''' </summary>
    Public Shared Sub PodgNaracPecati(ByVal EkranPrinter As String, _
                             ByVal SifKup As String, ByVal DatNar As String, _
                             ByVal BrojNaKopii As Integer)
        ' A copy count of zero or less returns before any lookup, command or report object is
        ' created, so nothing is printed or shown.
        If BrojNaKopii < 1 Then Exit Sub

        Dim cmdTmp As New SqlCommand
        Dim rep As IzvPreglKomerc
        Dim Naslov As String
        Dim gRepIme As String = "crPodgNaracPecati"
        Dim gSQLText As String = "sp_Narac_Komint_Datum"
        Naslov = resTek.GetStrRob("naracka").ToUpper
        Dim OpisSlg As String = ""
        Dim OpisDesno As String = ""
        Dim BazaK As BazaKomint
        Dim greska As Greski
        Dim Orientacija As String = ""
        Dim Tabela As String = ""

        ' Trim makes a blank or whitespace-only code count as empty. SifKup itself is used
        ' untrimmed below, both in the lookup and as the procedure parameter.
        If SifKup.Trim = "" Then
            Msg.Por("VnKomint")
            Exit Sub
        End If

        BazaK = New BazaKomint
        ' If the lookup fails, OpisSlg stays empty and the report still runs without a header. On
        ' success the header has three lines: code and name, then Adresa, then Posta and SMesto
        ' separated by two spaces.
        If BazaK.Podigni(SifKup, PodigniOpcii.Postoecki, greska) Then
            OpisSlg = SifKup + " " + BazaK.ImeKup + ControlChars.CrLf + _
                      BazaK.Adresa + ControlChars.CrLf + BazaK.Posta + _
                      "  " + BazaK.SMesto
        End If

        With cmdTmp
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = gSQLText
            .Parameters.Add(New SqlParameter("@Sifra_Kup", SifKup))
            ' An empty DatNar sends DBNull. Otherwise Convert.ToDateTime parses the text with the
            ' current culture and throws on unreadable input before the report object exists.
            If DatNar = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Nar", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Nar", Convert.ToDateTime(DatNar)))
            End If
        End With

        ' OpisDesno is never filled in this method, so the right-hand header is always empty here.
        rep = New IzvPreglKomerc(gRepIme, gSQLText, Naslov, OpisSlg, OpisDesno)

        rep.KolkuKopii = BrojNaKopii
        rep.Text = Naslov
        rep.OutPutNa = EkranPrinter
        ' The command must be handed over with PostTekRep before Startuvaj, because Startuvaj is
        ' the last configuration step before showing.
        rep.PostTekRep(cmdTmp)
        rep.Startuvaj()
        ' For any EkranPrinter value other than "E" or "G", no form is shown after Startuvaj.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then rep.Show()
    End Sub

    ''' <summary>
    ''' Produces the crAnalSledNarac analysis from sp_AnalizaNaNaracki, with landscape orientation
    ''' "L". Three org-unit filter groups are involved: OrgEd or KoiOE, ZOrgEd or ZKoiOE, and
    ''' OrgEdNar. These sit alongside date, article, group, Podgr, SifDok and SifNar filters. Only
    ''' some of the filters are echoed into the headers and the filter description array.
    ''' </summary>
    Public Shared Sub AnalSledNarac(ByVal EkranPrinter As String, _
                           ByVal OrgEd As String, ByVal KoiOE As String, _
                           ByVal ZOrgEd As String, ByVal ZKoiOE As String, _
                           ByVal DatOd As String, ByVal DatDo As String, _
                           ByVal ArtOd As String, ByVal ArtDo As String, _
                           ByVal Kup As String, ByVal Podred As Podreduvanje, _
                           ByVal Grupa As String, ByVal Podgr As String, _
                           ByVal SifDok As String, ByVal SifNar As String, ByVal OrgEdNar As String)
        Dim cmdTmp As New SqlCommand
        Dim rep As IzvPreglKomerc
        Dim opis As IzvPreglOpisi
        Dim OpisSlg As String = ""
        Dim OpisDesno As String = ""
        Dim FlaOpisi() As String
        Dim greska As Greski
        Dim gRepIme As String = "crAnalSledNarac"
        Dim gSQLText As String = "sp_AnalizaNaNaracki"
        Dim Naslov As String = "ANALIZA ZA NARA^KI"
        ' The default ordering code is "S". Only Podreduvanje.PoIme changes it, to "A", so every
        ' other Podred value sends "S".
        Dim gPodred As String = "S"  'Po sifra
        Dim Orientacija As String = "L"

        If Podred = Podreduvanje.PoIme Then gPodred = "A" 'Podredi po ime

        ' The Kup line ends with CrLf, so any org-unit text appended after it starts on a new
        ' line.
        If Kup <> "" Then
            Dim BazaK As New BazaKomint
            If BazaK.Podigni(Kup, PodigniOpcii.Postoecki, greska) Then
                OpisSlg = "Dobavuva~: " & Kup + " " + BazaK.ImeKup + ControlChars.CrLf
            End If
        End If

        ' For the header, OrgEd wins over KoiOE and only one of them is described. Both are still
        ' sent to the procedure independently below.
        If OrgEd <> "" Then
            Dim BazaOE As New BazaOrgEd
            If BazaOE.Podigni(OrgEd, PodigniOpcii.Postoecki, greska) Then
                OpisSlg += "Proda`ba od org.ed. " & OrgEd + " " + BazaOE.ImeOE
            End If
        ElseIf KoiOE <> "" Then
            Dim BazaKOE As New BazaGrOrg
            If BazaKOE.Podigni(KoiOE, PodigniOpcii.Postoecki, greska) Then
                OpisSlg += "Proda`ba od org.ed. " & KoiOE + " " + BazaKOE.ImeGrOrg
            End If
        End If

        ' This follows the same precedence as the OrgEd/KoiOE pair, but writes to OpisDesno with a
        ' trailing CrLf.
        If ZOrgEd <> "" Then
            Dim BazaZ As New BazaOrgEd
            If BazaZ.Podigni(ZOrgEd, PodigniOpcii.Postoecki, greska) Then
                OpisDesno = "Zaliha vo org.ed. " & ZOrgEd + " " + BazaZ.ImeOE + ControlChars.CrLf
            End If
        ElseIf ZKoiOE <> "" Then
            Dim BazaZK As New BazaGrOrg
            If BazaZK.Podigni(ZKoiOE, PodigniOpcii.Postoecki, greska) Then
                OpisDesno = "Zaliha vo org.ed. " & ZKoiOE + " " + BazaZK.ImeGrOrg + ControlChars.CrLf
            End If
        End If
        If OrgEdNar <> "" Then
            Dim BazaOE As New BazaOrgEd
            If BazaOE.Podigni(OrgEdNar, PodigniOpcii.Postoecki, greska) Then
                ' The OrgEd and KoiOE texts end without CrLf, so a separator is added only when
                ' needed. With only Kup set, OpisSlg already ends in CrLf and nothing is added.
                ' With Kup and OrgEd set, it ends in the unit name and CrLf is inserted first.
                If OpisSlg <> "" AndAlso Not OpisSlg.EndsWith(ControlChars.CrLf) Then OpisSlg += ControlChars.CrLf
                OpisSlg += "Nara~ki od org.ed. " & OrgEdNar + " " + BazaOE.ImeOE
            End If
        End If

        With cmdTmp
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = gSQLText

            ' Each optional filter follows one rule: an empty string sends DBNull, otherwise the
            ' value is sent. Org-unit codes, SifDok and SifNar go through ObjVoInt. KoiOE, ZKoiOE,
            ' article, Kup, Grupa and Podgr codes are sent as strings unchanged.
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE_Prod", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE_Prod", ObjVoInt(OrgEd)))
            End If
            If KoiOE = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE_Prod", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE_Prod", KoiOE))
            End If
            'Zaliha
            If ZOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE_Zal", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE_Zal", ObjVoInt(ZOrgEd)))
            End If
            If ZKoiOE = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE_Zal", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE_Zal", ZKoiOE))
            End If

            If OrgEdNar = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE_Nar", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE_Nar", ObjVoInt(OrgEdNar)))
            End If
            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If
            If ArtOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
            End If
            If ArtDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtDo))
            End If
            If Kup = "" Then
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Kup))
            End If
            ' @Podred is the only parameter here that is never null; it is always "S" or "A".
            .Parameters.Add(New SqlParameter("@Podred", gPodred))
            If Grupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podgr = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgr))
            End If
            If SifDok = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Dok_Priem", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Dok_Priem", ObjVoInt(SifDok)))
            End If

            If SifNar = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nar", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nar", ObjVoInt(SifNar)))
            End If

        End With

        rep = New IzvPreglKomerc(gRepIme, gSQLText, Naslov, OpisSlg, OpisDesno)
        ' ImaFlaOpisi is set before the array is built, and FlaOpisi is assigned once PopolniOpisi
        ' has returned.
        rep.ImaFlaOpisi = True
        opis = New IzvPreglOpisi
        ' PopolniOpisi is positional. Only DatOd, DatDo, ArtOd, ArtDo, Grupa, Podgr, SifDok and
        ' SifNar are supplied; every other slot is an empty string or DaNe.Ne. Moving any argument
        ' changes which description it produces.
        IzvPreglOpisi.PopolniOpisi("", "", "", DatOd, DatDo, _
                 "", "", "", "", "", "", _
                 ArtOd, ArtDo, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, _
                 "", Grupa, DaNe.Ne, "", Podgr, DaNe.Ne, "", "", DaNe.Ne, _
                 "", SifDok, "", "", "", "", "", "", DaNe.Ne, _
                 "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
                 "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
                 "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, _
                 "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
                 "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
                 "", SifNar, DaNe.Ne, "", "", DaNe.Ne, _
                 "", "", "", "", "", "", "", "", "", "", "", "", "", _
                 DaNe.Ne, "", FlaOpisi, "", "")
        ' Whatever FlaOpisi holds after the PopolniOpisi call is what the report receives.
        rep.FlaOpisi = FlaOpisi
        ' The raw OrgEd, KoiOE and date strings are copied onto the report unconverted, in
        ' addition to being sent as procedure parameters.
        rep.gSifraOe = OrgEd
        rep.gGrupaOe = KoiOE
        rep.gDatDokOd = DatOd
        rep.gDatDokDo = DatDo
        rep.Text = Naslov
        rep.OutPutNa = EkranPrinter
        rep.Orientacija = Orientacija
        rep.PostTekRep(cmdTmp)

        rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then rep.Show()
    End Sub

    ''' <summary>
    ''' Produces one of four order reviews from sp_PreglNaracPotvrdeni, chosen by KojIzv. Standarden
    ''' keeps crPrPotvSledNarac, landscape and the default title. Skraten, PoArtikl and Kontrolen
    ''' switch report, orientation and, for the last two, the title. KojIzv together with SoStavki
    ''' also decides which Startuvaj variant runs at the end.
    ''' </summary>
    Public Shared Sub PrPotvSledNarac(ByVal EkranPrinter As String, _
                         ByVal DatOd As String, ByVal DatDo As String, ByVal DatOcekOd As String, ByVal DatOcekDo As String, ByVal DatPristOd As String, ByVal DatPristDo As String, _
                         ByVal ArtOd As String, ByVal ArtDo As String, _
                         ByVal Kup As String, ByVal Podred As Podreduvanje, ByVal Podgr As String, ByVal SifNar As String, _
                         ByVal dPocSo As DaNe, ByVal SoStavki As DaNe, ByVal OrgEd As String, ByVal Realiz As DaNe, ByVal Nerealiz As DaNe, ByVal Otkaz As DaNe, ByVal ImaNema As String, ByVal KojIzv As KakovReport, _
                         ByVal DatNaplOd As String, ByVal DatNaplDo As String)

        Dim cmdTmp As New SqlCommand
        Dim rep As IzvPreglKomerc
        Dim opis As IzvPreglOpisi
        Dim OpisSlg As String = ""
        Dim OpisDesno As String = ""
        Dim FlaOpisi() As String
        Dim greska As Greski
        Dim gRepIme As String = "crPrPotvSledNarac"
        Dim gSQLText As String = "sp_PreglNaracPotvrdeni"
        Dim Naslov As String = "PREGLED NA NARA^KI"
        Dim gPodred As String = "S"  'Po sifra
        Dim Orientacija As String = "L"
        ' Status flags go to the procedure as "D" or "N" strings. They default to "D" and become
        ' "N" only when the matching DaNe argument is Ne.
        Dim gRealiz As String = "D"
        Dim gNerealiz As String = "D"
        Dim gOtkazani As String = "D"
        Dim gSoStav As String = "D"
        Dim gNeSoStav As String = "N"
        If KojIzv = KakovReport.Skraten Then
            gRepIme = "crPrPotvSledNaracK"
            Orientacija = "P"
        ElseIf KojIzv = KakovReport.PoArtikl Then
            gRepIme = "crSpecSledNarac"
            Orientacija = "P"
            Naslov = "SPECIFIKACIJA PO NARA^KI"
        ElseIf KojIzv = KakovReport.Kontrolen Then
            gRepIme = "crNaplSledNarac"
            Orientacija = "P"
            Naslov = "PREGLED NA NARA^KI DOSPEANI ZA NAPLATA"
        End If

        ' gSoStav reaches the report only through PrPoNabC, not as a procedure parameter.
        If SoStavki = DaNe.Ne Then
            gSoStav = "N"
        End If

        ' The ordering maps PoIme to "A" and PoDatum to "D"; any other value keeps "S".
        If Podred = Podreduvanje.PoIme Then
            gPodred = "A" 'Podredi po ime
        ElseIf Podred = Podreduvanje.PoDatum Then
            gPodred = "D" 'Podredi po datum
        End If
        ' With items included and grid output "G", Standarden and Skraten are forced to order "D"
        ' regardless of Podred. For example, PoIme with "G", SoStavki Da and Standarden still
        ' sends "D".
        If SoStavki = DaNe.Da AndAlso EkranPrinter = "G" Then
            If KojIzv = KakovReport.Skraten OrElse KojIzv = KakovReport.Standarden Then
                gPodred = "D"
            End If
        End If

        ' Each included status appends its label to OpisDesno. When all three are Da the text is
        ' cleared, otherwise CrLf is added. For example, Realiz Da, Nerealiz Ne, Otkaz Da gives
        ' the Realizirani and Otkazani labels followed by CrLf. If all three are Ne, OpisDesno is
        ' just CrLf.
        If Realiz = DaNe.Ne Then gRealiz = "N" Else OpisDesno = "Realizirani nara~ki, "
        If Nerealiz = DaNe.Ne Then gNerealiz = "N" Else OpisDesno &= "Nerealizirani nara~ki, "
        If Otkaz = DaNe.Ne Then gOtkazani = "N" Else OpisDesno &= "Otkazani nara~ki, "
        If Realiz = DaNe.Da AndAlso Nerealiz = DaNe.Da AndAlso Otkaz = DaNe.Da Then
            OpisDesno = ""
        Else
            OpisDesno &= ControlChars.CrLf
        End If

        ' The Kup line is appended to the right-hand header, after any status text.
        If Kup <> "" Then
            Dim BazaK As New BazaKomint
            If BazaK.Podigni(Kup, PodigniOpcii.Postoecki, greska) Then
                OpisDesno &= "Dobavuva~: " & Kup + " " + BazaK.ImeKup + ControlChars.CrLf
            End If
        End If
        ' Only DatNaplOd decides whether the due-date line appears, and DatNaplDo is formatted
        ' alongside it. The line has no trailing CrLf, so it is the last right-hand header line.
        If DatNaplOd <> "" Then
            OpisDesno &= "Dospeani za naplata od " & DateTimeVoDat(DatNaplOd) & _
                " do " & DateTimeVoDat(DatNaplDo)
        End If

        ' Each date line is included only when its "Od" value is non-empty, and each ends in CrLf.
        ' The veterinary line below is appended last without one.
        If DatOd <> "" Then
            OpisSlg = "Dogovori od " & DateTimeVoDat(DatOd) & _
                " do " & DateTimeVoDat(DatDo) + ControlChars.CrLf
        End If
        If DatOcekOd <> "" Then
            OpisSlg &= "O~ek. pristig. od " & DateTimeVoDat(DatOcekOd) & _
                " do " & DateTimeVoDat(DatOcekDo) + ControlChars.CrLf
        End If
        If DatPristOd <> "" Then
            OpisSlg &= "Pristignati od " & DateTimeVoDat(DatPristOd) & _
                " do " & DateTimeVoDat(DatPristDo) + ControlChars.CrLf
        End If

        ' Only "D" and "N" add header text. Any other ImaNema value adds nothing but is still sent
        ' unchanged as @Vet_Br.
        If ImaNema = "D" Then
            OpisSlg &= "So veterinarni broevi"
        ElseIf ImaNema = "N" Then
            OpisSlg &= "Bez veterinarni broevi"
        End If

        With cmdTmp
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = gSQLText


            ' Every date filter is optional: an empty string sends DBNull, otherwise the text goes
            ' through Convert.ToDateTime, which throws on an unparseable date.
            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Nar_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Nar_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Nar_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Nar_Do", Convert.ToDateTime(DatDo)))
            End If

            If DatOcekOd = "" Then
                .Parameters.Add(New SqlParameter("@Dat_Ocek_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Dat_Ocek_Od", Convert.ToDateTime(DatOcekOd)))
            End If
            If DatOcekDo = "" Then
                .Parameters.Add(New SqlParameter("@Dat_Ocek_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Dat_Ocek_Do", Convert.ToDateTime(DatOcekDo)))
            End If

            If DatPristOd = "" Then
                .Parameters.Add(New SqlParameter("@Dat_Pristig_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Dat_Pristig_Od", Convert.ToDateTime(DatPristOd)))
            End If
            If DatPristDo = "" Then
                .Parameters.Add(New SqlParameter("@Dat_Pristig_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Dat_Pristig_Do", Convert.ToDateTime(DatPristDo)))
            End If

            If DatNaplOd = "" Then
                .Parameters.Add(New SqlParameter("@Dat_Dosp_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Dat_Dosp_Od", Convert.ToDateTime(DatNaplOd)))
            End If
            If DatNaplDo = "" Then
                .Parameters.Add(New SqlParameter("@Dat_Dosp_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Dat_Dosp_Do", Convert.ToDateTime(DatNaplDo)))
            End If

            ' OrgEd and SifNar are converted with ObjVoInt. The article codes, Kup and Podgr are
            ' passed as strings.
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", ObjVoInt(OrgEd)))
            End If

            If ArtOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
            End If
            If ArtDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtDo))
            End If
            If Kup = "" Then
                .Parameters.Add(New SqlParameter("@Dobavuvac", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Dobavuvac", Kup))
            End If
            If Podgr = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgr))
            End If

            If SifNar = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nar", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nar", ObjVoInt(SifNar)))
            End If

            ' @PocnuvaSo is added only for Da. Otherwise the parameter is left out of the command
            ' entirely rather than sent as null.
            If dPocSo = DaNe.Da Then
                .Parameters.Add(New SqlParameter("@PocnuvaSo", "D"))
            End If

            ' Grid output without items sends @GroupZaGrid "D" and a null @Podred, so the gPodred
            ' value computed above is ignored in that case. All other combinations send gPodred.
            If EkranPrinter = "G" AndAlso SoStavki = DaNe.Ne Then
                .Parameters.Add(New SqlParameter("@GroupZaGrid", "D"))
                .Parameters.Add(New SqlParameter("@Podred", DBNull.Value)) ' Ne vazi ovoj parametar
            Else
                .Parameters.Add(New SqlParameter("@Podred", gPodred))
            End If
            .Parameters.Add(New SqlParameter("@Realizirani", gRealiz))
            .Parameters.Add(New SqlParameter("@Nerealizirani", gNerealiz))
            .Parameters.Add(New SqlParameter("@Otkazani", gOtkazani))
            .Parameters.Add(New SqlParameter("@Vet_Br", ImaNema))


        End With

        rep = New IzvPreglKomerc(gRepIme, gSQLText, Naslov, OpisSlg, OpisDesno)
        rep.ImaFlaOpisi = True
        opis = New IzvPreglOpisi
        ' Here PopolniOpisi receives OrgEd in the first slot plus ArtOd, ArtDo, Podgr and SifNar.
        ' The date ranges are not passed, because they appear in OpisSlg instead.
        IzvPreglOpisi.PopolniOpisi(OrgEd, "", "", "", "", _
                 "", "", "", "", "", "", _
                 ArtOd, ArtDo, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, _
                 "", "", DaNe.Ne, "", Podgr, DaNe.Ne, "", "", DaNe.Ne, _
                 "", "", "", "", "", "", "", "", DaNe.Ne, _
                 "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
                 "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
                 "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, _
                 "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
                 "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
                 "", SifNar, DaNe.Ne, "", "", DaNe.Ne, _
                 "", "", "", "", "", "", "", "", "", "", "", "", "", _
                 DaNe.Ne, "", FlaOpisi, "", "")

        rep.FlaOpisi = FlaOpisi
        rep.Text = Naslov
        rep.OutPutNa = EkranPrinter
        rep.Orientacija = Orientacija
        rep.PostTekRep(cmdTmp)
        ' PrPoNabC receives gSoStav after the command is posted and before Startuvaj runs.
        rep.PrPoNabC(gSoStav)

        ' Standarden and Skraten start with no argument when items are included, otherwise
        ' "bezSt". Kontrolen uses "napl" or "napl_bezSt". Any other KojIzv, including PoArtikl,
        ' always starts with "spec" whatever SoStavki is.
        If KojIzv = KakovReport.Standarden OrElse KojIzv = KakovReport.Skraten Then
            If SoStavki = DaNe.Da Then rep.Startuvaj() Else rep.Startuvaj("bezSt") ' Startuvanje bez raspredelba po stavki
        ElseIf KojIzv = KakovReport.Kontrolen Then
            If SoStavki = DaNe.Da Then rep.Startuvaj("napl") Else rep.Startuvaj("napl_bezSt")
        Else
            rep.Startuvaj("spec")
        End If
        ' As in the other methods, only "E" and "G" open the form.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then rep.Show()
    End Sub

End Class
