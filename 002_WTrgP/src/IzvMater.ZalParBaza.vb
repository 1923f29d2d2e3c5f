' Builds and runs two stock reports on SQL Server stored procedures and shows them through
' IzvPreglMater. Each routine follows the same path: it turns the caller's filter strings and
' DaNe/enum choices into one-letter flags, then fills a SqlCommand in which an empty string
' becomes a database null. It then builds the report object and fills its filter descriptions
' through IzvPreglOpisi. Finally it hands over the command and starts the report. The shared
' connection cn and the timeout settings in TekOpc are read rather than created here, so both must
' be ready before either routine is called.
Imports System.Data.SqlClient
Imports System.Globalization.CultureInfo
Imports WTrgP.Konstanti
Imports WTrgP.Utilities
Imports WTrgP.Reporting
Imports WTrgP.TabeliReporting
Imports WTrgP.Enumeracii
Imports WTrgP.Printing
Imports WTrgP.InterfejsNaKomponenti
Imports Microsoft.Office
Imports CrystalDecisions
Imports System.Runtime.InteropServices
Imports System.IO

Partial Public Class IzvMater

#Region " Zaliha "

    ''' <summary>
    ''' Runs sp_Zaliha_DveBazi for current stock, with the second and third databases named by
    ''' ImeParBaza and ImeParBaza2. It needs at least one of SifOrgEd or KoiOE, and bad numeric or
    ''' date text makes the Convert calls below throw before any report is built.
    ''' </summary>
    Public Shared Sub ZalParBaza(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOE As String, ByVal ArtikalOd As String, _
    ByVal ArtikalDo As String, ByVal Grupa As String, ByVal Podgrupa As String, ByVal Lokacija As String, _
    ByVal Komintent As String, ByVal Podreduv As Podreduvanje, ByVal KojaZaliha As KojaZaliha, _
    ByVal Danok As DaNe, ByVal Tarifa As String, ByVal Brand As String, _
    ByVal ZbBrand As String, ByVal Datum As String, _
    ByVal PrikPakuv As DaNe, ByVal PrikTezina As DaNe, ByVal dKojaCena As KojaCena, ByVal sImeCena As String, ByVal DalieSoDanok As String, _
    ByVal Razbij As DaNe, ByVal PrikIskl As DaNe, ByVal PrikVredn As DaNe, _
    ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, _
    ByVal KFLok As DaNe, ByVal PrikUL As DaNe, ByVal PrikLok As DaNe, _
    ByVal DanDogCena As String, ByVal DanMalCena As String, ByVal DanGotCena As String, ByVal DanSpeCena As String, _
    ByVal ImeParBaza As String, ByVal PocSo As DaNe, ByVal KolkuMesta As String, ByVal PrikZaedno As DaNe, ByVal PoArtikl As DaNe, ByVal Skraten As DaNe, _
    ByVal KDrugo1 As String, ByVal KDrugo2 As String, ByVal KDrugo3 As String, ByVal KDrugo4 As String, _
    ByVal KDrugo5 As String, ByVal ImeParBaza2 As String, ByVal KDrugo6 As String, ByVal KDrugo7 As String)
        Dim SqlCmd As New SqlCommand
        Dim Rpt As IzvPreglMater, Opis As IzvPreglOpisi
        Dim Prom1 As String, PrefRep As String, Cena As String, Naslov As String, TekstFirma As String
        Dim IfcKom As IzvIfcKom
        Dim St() As String = Nothing
        Dim Path As String
        Dim Pom5 As String
        ' Prom1 is set to "P" only to become the report orientation further down.
        Prom1 = "P"
        PrefRep = "crZalDveBazi"
        ' The same procedure name goes to CommandText and to the report constructor, so both must
        ' change together.
        Path = "sp_Zaliha_DveBazi"
        Naslov = "TEKOVNA ZALIHA"
        TekstFirma = ""
        Cena = ""
        ' Sort code, "S" by default and "A" when sorting by name; it is sent as @Podred and again
        ' to ZalDveBazi.
        Pom5 = "S"
        Dim KojaZ As String = ""
        ' These one-letter flags start at their default values and are switched to "D" (or another
        ' letter) by the option mapping below, so an option not mentioned there keeps the default
        ' shown here.
        Dim SoDDV As String = "D"
        Dim IcPak As String = "N"
        Dim IcTez As String = "N"
        Dim IcLok As String = "N"
        Dim VidCena As String = "C"
        Dim Iskl As String = "N"
        Dim RazbijSost As String = "N"
        Dim ZoO As String = ""
        Dim PocSoP As String = "N"
        Dim KFLoc As String = "N"
        Dim KNepak As String = "N"
        Dim PrikazEd As String = "N"
        Dim PokazDan As String = "N"
#Region " Kriterium "
        IfcKom = New IzvIfcKom
        ' With no organisational unit at all, Por is given the message key and the routine returns
        ' before any command or report exists.
        If SifOrgEd = "" And KoiOE = "" Then
            Por("VnOrgEdGOrgEd")
            Exit Sub
        End If
#End Region
#Region " Reports "
        If Razbij = DaNe.Da Then RazbijSost = "D"
        ' This mapping is inverted: PrikIskl = Ne sets Iskl to "D", while PrikIskl = Da leaves it
        ' "N".
        If PrikIskl = DaNe.Ne Then Iskl = "D"
        If KFLok = DaNe.Da Then ZoO = "D"
        If PrikUL = DaNe.Da Then KFLoc = "D"
        If PrikVredn = DaNe.Da Then PokazDan = "D"
        If PrikLok = DaNe.Da Then IcLok = "D"
        If PrikPakuv = DaNe.Da Then IcPak = "D"
        If PrikTezina = DaNe.Da Then IcTez = "D"
        If Podreduv = Podreduvanje.PoIme Then Pom5 = "A"
        If PocSo = DaNe.Da Then PocSoP = "D"
        If PrikZaedno = DaNe.Da Then KNepak = "D"
        If PoArtikl = DaNe.Da Then PrikazEd = "D"
        ' Maps the price choice to a letter; any other KojaCena value keeps "C". Only the NNabCena
        ' case also replaces the report title.
        If dKojaCena = KojaCena.NNabCena Then
            VidCena = "N"
            Naslov = "TEKOVNA ZALIHA NA ARTIKLI SO PROSE^NI NABAVNI CENI"
        ElseIf dKojaCena = KojaCena.DogCena Then
            VidCena = "D"
        ElseIf dKojaCena = KojaCena.MalCena Then
            VidCena = "M"
        ElseIf dKojaCena = KojaCena.GotCena Then
            VidCena = "G"
        ElseIf dKojaCena = KojaCena.SpeCena Then
            VidCena = "S"
        End If
        Dim Pole As IzvIfc.PolinjaReport
        ' Sets the stock filter letter and the subtitle line. For Negativni with no "kkZalNeg"
        ' field found, KojaZ becomes "N" and TekstFirma becomes "Negativna zaliha" plus CRLF. A
        ' value outside these four cases leaves KojaZ empty, which sends @Koi_Artikli as null and
        ' leaves the subtitle blank.
        If KojaZaliha = WTrgP.KojaZaliha.NeNula Then
            KojaZ = "S"
            If IfcKom.NajdiPoleReportIma("kkZalRaz", Pole) Then
                TekstFirma = Pole.Tekst & vbCrLf
            Else
                TekstFirma = "Zaliha razli~na od 0" & vbCrLf
            End If
        ElseIf KojaZaliha = WTrgP.KojaZaliha.Negativni Then
            KojaZ = "N"
            If IfcKom.NajdiPoleReportIma("kkZalNeg", Pole) Then
                TekstFirma = Pole.Tekst & vbCrLf
            Else
                TekstFirma = "Negativna zaliha" & vbCrLf
            End If
        ElseIf KojaZaliha = WTrgP.KojaZaliha.Pozitivni Then
            KojaZ = "P"
            If IfcKom.NajdiPoleReportIma("kkZalPoz", Pole) Then
                TekstFirma = Pole.Tekst & vbCrLf
            Else
                TekstFirma = "Pozitivna zaliha" & vbCrLf
            End If
        ElseIf KojaZaliha = WTrgP.KojaZaliha.Nula Then
            KojaZ = "0"
            If IfcKom.NajdiPoleReportIma("kkZalNula", Pole) Then
                TekstFirma = Pole.Tekst & vbCrLf
            Else
                TekstFirma = "Zaliha = 0" & vbCrLf
            End If
        End If

        ' The price name is passed through unchanged to the report constructor.
        Cena = sImeCena

        '---Sql---
        With SqlCmd
            .Connection = cn
            ' This report gets three times TekOpc.TimeOutOgromen(), compared with the single
            ' TimeOutGolem() used by ZalSoRezZal.
            .CommandTimeout = 3 * TekOpc.TimeOutOgromen()
            .CommandType = CommandType.StoredProcedure
            .CommandText = Path

            ' An empty date sends null. Any other text goes through Convert.ToDateTime, which
            ' parses with the current culture and throws FormatException on text it cannot read.
            If Datum = "" Then
                .Parameters.Add(New SqlParameter("@Datum", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum", Convert.ToDateTime(Datum)))
            End If

            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' Convert.ToInt16 limits the unit code to -32768..32767. "40000" throws
                ' OverflowException and "abc" throws FormatException.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            End If

            If KoiOE = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
            End If

            ' KojaZ is only empty when KojaZaliha matched none of the cases above.
            If KojaZ = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Artikli", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Artikli", KojaZ))
            End If

            If Pom5 = "" Then
                .Parameters.Add(New SqlParameter("@Podred", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Podred", Pom5))
            End If

            If ArtikalOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtikalOd))
            End If

            If ArtikalDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtikalDo))
            End If

            If Komintent = "" Then
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Komintent))
            End If

            If Grupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            End If

            If Podgrupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgrupa))
            End If

            If Lokacija = "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
            End If

            If ZoO = "" Then
                .Parameters.Add(New SqlParameter("@KFLokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFLokacija", ZoO))
            End If

            If Tarifa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Tar", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Tar", Tarifa))
            End If

            If Brand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                ' Brand and ZbBrand are parsed with Convert.ToInt32, so "12" is sent as 12 and
                ' non-numeric text throws, unlike the Drugo fields that go through Konv.ObjVoInt.
                .Parameters.Add(New SqlParameter("@Sifra_Brand", Convert.ToInt32(Brand)))
            End If
            If ZbBrand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", Convert.ToInt32(ZbBrand)))
            End If

            ' These three flags are always sent. SoDDV is fixed at "D" in this routine, and Iskl
            ' and RazbijSost carry the "D"/"N" values set above.
            .Parameters.Add(New SqlParameter("@SoDDV", SoDDV))
            .Parameters.Add(New SqlParameter("@Iskluci", Iskl))
            .Parameters.Add(New SqlParameter("@RazbijSostav", RazbijSost))

            ' The four Dan...Cena strings are sent as given, with no empty-to-null step, so an
            ' empty string reaches the procedure as an empty string.
            .Parameters.Add(New SqlParameter("@DanDogCena", DanDogCena))
            .Parameters.Add(New SqlParameter("@DanMalCena", DanMalCena))
            .Parameters.Add(New SqlParameter("@DanGotCena", DanGotCena))
            .Parameters.Add(New SqlParameter("@DanSpeCena", DanSpeCena))

            ' IIf returns Object, so the parameter receives either DBNull or the database name
            ' string.
            .Parameters.Add(New SqlParameter("@Baza2", IIf(ImeParBaza = "", DBNull.Value, ImeParBaza)))
            .Parameters.Add(New SqlParameter("@Baza3", IIf(ImeParBaza2 = "", DBNull.Value, ImeParBaza2)))

            ' These three parameters exist on the command only when PocSo is Da. Otherwise they
            ' are left out of the call rather than sent as null.
            If PocSo = DaNe.Da Then
                .Parameters.Add(New SqlParameter("@SoPodgrupi", "D"))
                .Parameters.Add(New SqlParameter("@PocnuvaSo", "D"))
                .Parameters.Add(New SqlParameter("@KolkuMesta", KolkuMesta))
            End If

            ' Each Drugo and KDrugo value is converted by Konv.ObjVoInt, and an empty string sends
            ' null instead.
            If Drugo1 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
            End If

            If Drugo2 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
            End If

            If Drugo3 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
            End If

            If Drugo4 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
            End If

            If Drugo5 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
            End If

            If KDrugo1 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo1", Konv.ObjVoInt(KDrugo1)))
            End If

            If KDrugo2 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo2", Konv.ObjVoInt(KDrugo2)))
            End If

            If KDrugo3 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo3", Konv.ObjVoInt(KDrugo3)))
            End If

            If KDrugo4 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo4", Konv.ObjVoInt(KDrugo4)))
            End If

            If KDrugo5 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo5", Konv.ObjVoInt(KDrugo5)))
            End If

            ' Unlike KDrugo1..5, an empty KDrugo6 or KDrugo7 adds no parameter at all. These two
            ' are also not passed to PopolniOpisi, so they filter data without appearing in the
            ' descriptions.
            If KDrugo6 <> "" Then .Parameters.Add(New SqlParameter("@KDrugo6", Konv.ObjVoInt(KDrugo6)))
            If KDrugo7 <> "" Then .Parameters.Add(New SqlParameter("@KDrugo7", Konv.ObjVoInt(KDrugo7)))

        End With
        '-------------'
#End Region

#Region " PreglMater "

        ' The report is created from the prefix, procedure name, title, subtitle and price name.
        ' ImaFlaOpisi must be set so the description lines filled next are used.
        Rpt = New IzvPreglMater(PrefRep, Path, Naslov, TekstFirma, Cena)
        Rpt.ImaFlaOpisi = True
        Opis = New IzvPreglOpisi
        ' PopolniOpisi takes the filters positionally and receives St last. St is then assigned to
        ' FlaOpisi, so this call must come before that line.
        Opis.PopolniOpisi(SifOrgEd, , KoiOE, , , , , , , , , ArtikalOd, ArtikalDo, Komintent, DaNe.Ne, , DaNe.Ne, , DaNe.Ne, , DaNe.Ne, , Grupa, DaNe.Ne, , Podgrupa, DaNe.Ne, , , DaNe.Ne, , , , , , , , Brand, DaNe.Ne, , KDrugo1, DaNe.Ne, , KDrugo2, DaNe.Ne, , KDrugo3, DaNe.Ne, , KDrugo4, DaNe.Ne, , KDrugo5, DaNe.Ne, , ZbBrand, DaNe.Ne, , , DaNe.Ne, , Lokacija, KFLok, , DaNe.Ne, , DaNe.Ne, , , DaNe.Ne, , Drugo1, DaNe.Ne, , Drugo2, DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , , , , RazbijSost, , , , , , , SoDDV, Tarifa, DaNe.Ne, , St)
        Rpt.FlaOpisi = St
        Rpt.Text = Naslov
        Rpt.OutPutNa = EkranPrinter
        Rpt.Orientacija = Prom1
        ' The command is handed over before ZalDveBazi and Startuvaj, so the report has its data
        ' source before the layout flags and the start.
        Rpt.PostTekRep(SqlCmd)
        ' Passes the display flags in fixed positions, with empty strings for the unused slots.
        ' Each "D"/"N" value here comes from the mapping near the top.
        Rpt.ZalDveBazi(PrikazEd, IcPak, IcTez, VidCena, DalieSoDanok, SoDDV, Pom5, "", KFLoc, PokazDan, IcLok, "", "", "", "", PocSoP, KNepak, KojaZ)
        ' When PrikZaedno is Da (KNepak = "D"), the report is started with the "krt" argument;
        ' otherwise the plain start is used.
        If KNepak = "D" Then
            Rpt.Startuvaj("krt")
        Else
            Rpt.Startuvaj()
        End If
        ' The window is shown only for output codes "E" and "G"; any other EkranPrinter value
        ' stops after Startuvaj.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Rpt.Show()
#End Region

    End Sub

#End Region

#Region " ZalSoRezZal "
    ''' <summary>
    ''' Runs sp_Zaliha_SoRezerviranaZaliha for current and reserved stock. Unlike ZalParBaza, it has
    ''' no required filter and no early exit. Every empty filter simply becomes a database null.
    ''' </summary>
    Public Shared Sub ZalSoRezZal(ByVal EkranPrinter As String, _
    ByVal OrgEd As String, ByVal ArtOd As String, ByVal ArtDo As String, _
    ByVal Grupa As String, ByVal Podg As String, _
    ByVal Podreduv As Podreduvanje, ByVal Brand As String, ByVal ZBrand As String, ByVal GrNar As String, _
    ByVal ADrugo1 As String, ByVal ADrugo2 As String, ByVal ADrugo3 As String, ByVal ADrugo4 As String, _
    ByVal ADrugo5 As String _
    )
        Dim SqlCmd As New SqlCommand
        Dim Rpt As IzvPreglMater, Opis As IzvPreglOpisi
        Dim PrefRep As String, TekstFirma As String, Naslov As String
        Dim Cena As String
        Dim St() As String = Nothing
        Dim Path As String
        Dim Pom5 As String
        PrefRep = "crZalSoRezZal"
        Path = "sp_Zaliha_SoRezerviranaZaliha"
        Naslov = "PREGLED NA TEKOVNA I REZERVIRANA ZALIHA"
        TekstFirma = ""
        Cena = ""
        ' The same sort mapping as in ZalParBaza, but the code goes to the report through
        ' Podreduvanje, not to the procedure.
        Pom5 = "S"
        If Podreduv = Podreduvanje.PoIme Then Pom5 = "A"

        '---Sql---
        With SqlCmd
            .Connection = cn
            ' Uses TimeOutGolem() once, a smaller setting than the tripled value in ZalParBaza.
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = Path
            ' IIf evaluates both branches, so Konv.ObjVoInt runs on the empty string too. Only the
            ' chosen value reaches the parameter: OrgEd "" sends null and "7" sends
            ' Konv.ObjVoInt("7").
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(Grupa = "", DBNull.Value, Grupa)))
            .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Podg = "", DBNull.Value, Podg)))
            .Parameters.Add(New SqlParameter("@ADrugo1", IIf(ADrugo1 = "", DBNull.Value, Konv.ObjVoInt(ADrugo1))))
            .Parameters.Add(New SqlParameter("@ADrugo2", IIf(ADrugo2 = "", DBNull.Value, Konv.ObjVoInt(ADrugo2))))
            .Parameters.Add(New SqlParameter("@ADrugo3", IIf(ADrugo3 = "", DBNull.Value, Konv.ObjVoInt(ADrugo3))))
            .Parameters.Add(New SqlParameter("@ADrugo4", IIf(ADrugo4 = "", DBNull.Value, Konv.ObjVoInt(ADrugo4))))
            .Parameters.Add(New SqlParameter("@ADrugo5", IIf(ADrugo5 = "", DBNull.Value, Konv.ObjVoInt(ADrugo5))))

            ' Brand and ZBrand are sent under the parameter names @Sifra_Drg and @Sifra_Drg1.
            .Parameters.Add(New SqlParameter("@Sifra_Drg", IIf(Brand = "", DBNull.Value, Konv.ObjVoInt(Brand))))
            .Parameters.Add(New SqlParameter("@Sifra_Drg1", IIf(ZBrand = "", DBNull.Value, Konv.ObjVoInt(ZBrand))))

        End With
        '-------------'
#Region " PreglMater "
        Rpt = New IzvPreglMater(PrefRep, Path, Naslov, TekstFirma, Cena)
        Rpt.ImaFlaOpisi = True
        Opis = New IzvPreglOpisi
        ' GrNar appears only in the filter descriptions and is never added to the command, so it
        ' labels the report without narrowing its rows.
        Opis.PopolniOpisi(OrgEd, , , , , , , , , , , ArtOd, ArtDo, , DaNe.Ne, , DaNe.Ne, , DaNe.Ne, , DaNe.Ne, , Grupa, DaNe.Ne, , Podg, DaNe.Ne, , , DaNe.Ne, , , , , , , , Brand, DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , ZBrand, DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , DaNe.Ne, , DaNe.Ne, , , DaNe.Ne, , ADrugo1, DaNe.Ne, , ADrugo2, DaNe.Ne, , ADrugo3, DaNe.Ne, , ADrugo4, DaNe.Ne, , ADrugo5, DaNe.Ne, , , DaNe.Ne, , GrNar, DaNe.Ne, , , , , , , , , , , , , , DaNe.Ne, , St)
        Rpt.FlaOpisi = St
        Rpt.Text = Naslov
        Rpt.OutPutNa = EkranPrinter
        Rpt.PostTekRep(SqlCmd)
        ' The sort order is applied after the command is handed over and before Startuvaj.
        Rpt.Podreduvanje(Pom5)
        Rpt.Startuvaj()
        ' As in ZalParBaza, only "E" and "G" open the report window.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Rpt.Show()
#End Region
    End Sub
#End Region

End Class
