' Builds and runs two financial reports. Each sub turns the caller's filter choices into a
' stored-procedure SqlCommand, along with a report name, a heading and filter-description text. It
' then passes all of these to an IzvPreglFin form. SpecNenplPobMtrx maps DaNe options to "D"/"N"
' strings, picks the report layout and page orientation, and composes the title text before
' filling parameters for sp_SpecPobMtrx. Sporedba does the same on a small scale for
' sp_Sporedba_Lanvenex_CenGrOrg. Both subs call the form in the same order: construct, set
' properties, PostTekRep with the command, a report-specific call, Startuvaj, then Show for screen
' output.
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports WTrgP.Publikacija
Partial Public Class IzvFin

#Region "Rabotno Specp. Nenpl.Pobaruv."

#Region "Meni-Matrica"
    ''' <summary>
    ''' Its only early return is when Devizna is Da and KojaVal is empty. Otherwise the command is
    ''' always built and the form always started. MaxSkala must parse as an Int16. SifOrgEd must
    ''' also parse as an Int16 when it is not empty, and DatNalDo must parse as a date when it is
    ''' not empty, or the conversions below throw.
    ''' </summary>
    Public Shared Sub SpecNenplPobMtrx(ByVal EkranPrinter As String, ByVal KupDob As KupuvacDobavuvac, _
    ByVal KomOd As String, ByVal KomDo As String, ByVal DatDokDo As DateTime, _
    ByVal DatPresm As DateTime, ByVal KojaSkala As String, ByVal iKupDob As DaNe, _
    ByVal PoDatumDok As DaNe, ByVal MaxSkala As String, ByVal Konta As String, _
    ByVal Nivo As String, ByVal SifOrgEd As String, ByVal ImeParBaza As String, _
    ByVal PrikPodzb As DaNe, ByVal KoiGradovi As String, ByVal KoiRegioni As String, _
    ByVal PrikZaedno As DaNe, ByVal DospNedosp As DaNe, ByVal iSiteKup As DaNe, _
    ByVal iSiteDob As DaNe, ByVal SamoPoz As DaNe, ByVal PromLanTek As DaNe, _
    ByVal Pat As String, ByVal KoiOE As String, ByVal Div As String, _
    ByVal IstTek As String, ByVal PoIOS As DaNe, ByVal PrikPoslNab As DaNe, _
    ByVal Podr As Podreduvanje, ByVal PrikZal As DaNe, ByVal DatPromOd As String, _
    ByVal DatPromDo As String, ByVal Pod1 As String, ByVal Pod2 As String, _
    ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, _
    ByVal TipKup As String, ByVal PrikRok As DaNe, ByVal RokOdKomint As DaNe, _
    ByVal TipDok As String, ByVal Pod6 As String, ByVal Pod7 As String, _
    ByVal KKPod1 As DaNe, ByVal KKPod2 As DaNe, ByVal KKPod3 As DaNe, _
    ByVal KKPod4 As DaNe, ByVal KKPod5 As DaNe, ByVal KKPod6 As DaNe, _
    ByVal KKPod7 As DaNe, ByVal BrDokPocSo As String, ByVal SaldoOd As String, _
    ByVal SaldoDo As String, ByVal GrpPoPocBr As DaNe, ByVal Devizna As DaNe, _
    ByVal KojaVal As String, ByVal Banka As String, ByVal GrKup As String, _
    ByVal DatNalDo As String, ByVal ZalKojaCena As KojaCena, _
    ByVal PrikSaldo As DaNe)

        ' Created here, filled in the With block below and handed to the form through PostTekRep.
        Dim cmdSoRefTab As New SqlCommand
        ' Upper bound of KojaSkala split on commas, which is the count of commas. For example,
        ' "0,30,60" gives 2.
        Dim distbroj As Integer

        Dim Report As String = "crSpecNenplPob"
        Dim Pod As String
        ' Tabela and StoreProc hold the same name. Tabela becomes the command text and StoreProc
        ' goes to the form constructor, so keep them in step.
        Dim Tabela As String = "sp_SpecPobMtrx"
        Dim StoreProc As String = "sp_SpecPobMtrx"
        Dim Naslov As String = ""

        Dim NtPopis As String = ""
        ' These defaults are the values the stored procedure receives when the matching option is
        ' left off. The If blocks below only ever switch them to "D" or another fixed code.
        Dim Order1 As String = "1"
        Dim KupDob1 As String = "N"
        Dim PoDatDok As String = "D"
        Dim SumOrder As String = "N"
        Dim PrikDosp As String = "N"
        Dim iSites1 As String = "N"
        Dim iSites2 As String = "N"
        Dim SamoPreth As String = "N"
        Dim PromProangTek As String = "N"
        Dim OrientKrupno As String = "P"
        Dim PrikazPodzb As String = "N"
        Dim PrikPoslNabav As String = "N"
        Dim Order2 As String = "S"
        Dim PrikZalPoc As String = "N"
        Dim PrikRokDosp As String = "N"
        ' Always sent as @CelaGodina, so that parameter is never "D" from this sub.
        Const PrSalGodPoc As String = "N"

        ' These start empty rather than "N", so an unselected KK flag reaches the procedure as
        ' DBNull, not "N".
        Dim PrikaziKK1 As String = ""
        Dim PrikaziKK2 As String = ""
        Dim PrikaziKK3 As String = ""
        Dim PrikaziKK4 As String = ""
        Dim PrikaziKK5 As String = ""
        Dim PrikaziKK6 As String = ""
        Dim PrikaziKK7 As String = ""

        Dim PrikSoBanka As String
        Dim PrikazDev As String
        Dim NtDevizna As String

        Dim Poraka As String
        Dim par As IzvIfcKom

        Dim FlaOpisi() As String
        Dim Greska As Greski

        ' Any setting value other than "D", including a missing one, becomes "N".
        PrikSoBanka = Konv.ObjVoStr(IIf(TekParam.ZemiStr("SpecPobSoBanka") = "D", "D", "N"))
        ' Holds the SpecPobPrvOtvDok setting and is sent as @NajstarOtvDok.
        Poraka = Konv.ObjVoStr(IIf(TekParam.ZemiStr("SpecPobPrvOtvDok") = "D", "D", "N"))

        PrikazDev = Konv.ObjVoStr(IIf(Devizna = DaNe.Ne, "N", "D"))
        NtDevizna = ""
        par = New IzvIfcKom

        ' Order2 stays "S" unless ordering is by name, where it becomes "A". It is passed to
        ' NenplPob, not to the procedure.
        If Podr = Podreduvanje.PoIme Then
            Order2 = "A"
        End If
        If PrikZaedno = DaNe.Da Then
            SumOrder = "D"
        End If

        If DospNedosp = DaNe.Da Then
            PrikDosp = "D"
        End If
        If iSiteKup = DaNe.Da Then
            iSites1 = "D"
        End If
        If iSiteDob = DaNe.Da Then
            iSites2 = "D"
        End If
        If SamoPoz = DaNe.Da Then
            SamoPreth = "D"
        End If
        If RokOdKomint = DaNe.Da Then
            PrikRokDosp = "D"
        End If
        If KKPod1 = DaNe.Da Then
            PrikaziKK1 = "D"
        End If
        If KKPod2 = DaNe.Da Then
            PrikaziKK2 = "D"
        End If
        If KKPod3 = DaNe.Da Then
            PrikaziKK3 = "D"
        End If
        If KKPod4 = DaNe.Da Then
            PrikaziKK4 = "D"
        End If
        If KKPod5 = DaNe.Da Then
            PrikaziKK5 = "D"
        End If
        If KKPod6 = DaNe.Da Then
            PrikaziKK6 = "D"
        End If
        If KKPod7 = DaNe.Da Then
            PrikaziKK7 = "D"
        End If

        ' Checked before any lookup or command work, so a foreign-currency run without a currency
        ' shows the VnValuta message and builds nothing.
        If Devizna = DaNe.Da AndAlso KojaVal = "" Then
            Msg.Por("VnValuta")
            Exit Sub
        End If

        ' This is the only place Naslov gets a leading line. Every later addition prefixes vbCrLf,
        ' and the Trim at construction removes the leading break when this branch is skipped.
        If PoIOS = DaNe.Da Then
            PrikazPodzb = "D"
            Naslov = "SPORED ZATVORAWA"
        End If

        ' The last-purchase layout applies only when no second database name is given. With
        ' ImeParBaza set, PrikPoslNab is ignored.
        If ImeParBaza.Trim = "" AndAlso PrikPoslNab = DaNe.Da Then
            PrikPoslNabav = "D"
            Report = "crSpecNenplPobPoslNab"
            OrientKrupno = "L"
        End If

        If Devizna = DaNe.Da Then
            NtDevizna = vbCrLf & "devizna"
        End If

        If PromLanTek = DaNe.Da Then
            PromProangTek = "D"
            OrientKrupno = "L"
        End If

        ' Report is assigned in stages, and later stages win. If PrikPoslNab, PrikZal and
        ' GrpPoPocBr are all Da, the result is crSpecNenplPobBrDok2. PrikPoslNabav and PrikZalPoc
        ' still keep their "D"/"X" values, though.
        If PrikZal = DaNe.Da Then
            If PrikPodzb = DaNe.Da Then
                Report = "crSpecNenplPobSTotalZal"

            Else
                Report = "crSpecNenplPobZal"
            End If
            ' NabCena sends "X". Every other KojaCena value sends "D".
            If ZalKojaCena = KojaCena.NabCena Then
                PrikZalPoc = "X"
            Else
                PrikZalPoc = "D"
            End If
        End If

        If GrpPoPocBr = DaNe.Da Then
            Report = "crSpecNenplPobBrDok2"
        End If


        ' Six or more comma-separated scale entries force landscape. For example,
        ' "0,30,60,90,120,150" gives UBound 5, which is greater than 4.
        distbroj = UBound(Split(KojaSkala, ","))
        If distbroj > 4 Then
            OrientKrupno = "L"
        End If

        ' Kupuvac gives "1" and any other KupDob value gives "2". Order1 is sent as @Sifra_Za, set
        ' as the form's SifZa and passed to NenplPob.
        If KupDob = KupuvacDobavuvac.Kupuvac Then
            Order1 = "1"
            Pod = UCase(resOpisi.GetStrRob("rt-specnenplpob"))
        Else
            Order1 = "2"
            Pod = UCase(resOpisi.GetStrRob("rt-specnenplpobdob"))
        End If

        If iKupDob = DaNe.Da Then
            KupDob1 = "D"
        Else
            KupDob1 = "N"
        End If

        If PoDatumDok = DaNe.Da Then
            PoDatDok = "D"         'DaNe.Da='D'
        Else
            PoDatDok = "N"
        End If

        ' ToShortDateString formats with the current culture, so the date text follows the
        ' machine's regional settings.
        NtPopis = "Fakturi zaklu~no so:" + DatDokDo.ToShortDateString + vbCrLf
        NtPopis = NtPopis + "Uplati zaklu~no so" + DatPresm.ToShortDateString + vbCrLf

        Dim PolRep As IzvIfc.PolinjaReport
        ' A text found by NajdiPoleReportIma replaces the built-in label for the chosen date
        ' basis. Otherwise the fixed wording is used.
        If PoDatumDok = DaNe.Da Then
            If par.NajdiPoleReportIma("kkPoDatFakt", PolRep) Then
                NtPopis = NtPopis + PolRep.Tekst + vbCrLf
            Else
                NtPopis = NtPopis + "po datum na faktura" + vbCrLf
            End If
        Else
            If par.NajdiPoleReportIma("kkPoDatPresm", PolRep) Then
                NtPopis = NtPopis + PolRep.Tekst + vbCrLf
            Else
                NtPopis = NtPopis + "po datum na dospevawe" + vbCrLf
            End If
        End If

        ' Each lookup only extends the title when Podigni succeeds. On failure the code is
        ' silently skipped, and Greska is not examined anywhere.
        Dim BazaDiv As BazaDivizii
        Dim BazaDr6 As BazaKDrugo6
        Dim BazaDr7 As BazaKDrugo7

        If Div <> "" Then
            BazaDiv = New BazaDivizii
            If BazaDiv.Podigni(Div, PodigniOpcii.Postoecki, Greska) Then
                Naslov = Naslov & vbCrLf & Div & " " & BazaDiv.Ime
            End If
        End If

        If TipDok.Trim <> "" Then
            Naslov = Naslov & vbCrLf & "Tipovi na dokmenti: " & TipDok
        End If

        If Pod6 <> "" Then
            BazaDr6 = New BazaKDrugo6
            If BazaDr6.Podigni(Pod6, PodigniOpcii.Postoecki, Greska) Then
                ' The same KKPod6 flag that adds the "bez " prefix here is also sent as @KFPod6 =
                ' "D", so the heading and the filter agree.
                If KKPod6 = DaNe.Da Then
                    Naslov = Naslov & vbCrLf & "bez " & Pod6 & "  " & BazaDr6.Ime
                Else
                    Naslov = Naslov & vbCrLf & Pod6 & "  " & BazaDr6.Ime
                End If
            End If
        End If
        If Pod7 <> "" Then
            BazaDr7 = New BazaKDrugo7
            If BazaDr7.Podigni(Pod7, PodigniOpcii.Postoecki, Greska) Then
                If KKPod7 = DaNe.Da Then
                    Naslov = Naslov & vbCrLf & "bez " & Pod7 & "  " & BazaDr7.Ime
                Else
                    Naslov = Naslov & vbCrLf & Pod7 & "  " & BazaDr7.Ime
                End If
            End If
        End If


        If Banka.Trim <> "" Then
            Naslov = Naslov & vbCrLf & "Banka: " & Banka
        End If
        If GrKup <> "" Then
            Naslov = Naslov & vbCrLf & "Grupi na Komintenti-Objekti: " & GrKup
        End If

        Dim StrNaz As String

        ' Last four characters of KojaSkala, passed to NenplPob. "0,30,60,90" gives "0,90". A
        ' shorter string is returned whole.
        StrNaz = Microsoft.VisualBasic.Right(KojaSkala, 4)

        ' A KojaCena that is neither Krajna nor NabCena adds no stock line, even with PrikZal set.
        If PrikZal = DaNe.Da AndAlso ZalKojaCena = KojaCena.Krajna Then
            NtPopis = NtPopis + vbCrLf & "Zaliha po proda`na cena"
        ElseIf PrikZal = DaNe.Da AndAlso ZalKojaCena = KojaCena.NabCena Then
            NtPopis = NtPopis + vbCrLf & "Zaliha po nabavna cena"
        End If

        ' The parameter set depends on ImeParBaza. With a second database, @Baza2 replaces the
        ' whole block of options that follows it. The location, code and KK parameters after that
        ' block are always added.
        With cmdSoRefTab
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = Tabela
            .Parameters.Add(New SqlParameter("@Sifra_Za", Order1))      '2). KUPUVAC 1=KIpuvac 2=Dobavuvac

            .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DatDokDo))
            .Parameters.Add(New SqlParameter("@Datum_Presm", DatPresm))
            ' Empty strings are sent as DBNull rather than "", and most optional filters below
            ' repeat this pattern.
            If KomOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value))  'Sifra Komint Od - Do
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", KomOd))  'Sifra Komint Od - Do
            End If
            If KomDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", KomDo))
            End If
            .Parameters.Add(New SqlParameter("@Skala", KojaSkala))
            ' Empty or non-numeric text throws here, as does a value outside -32768 to 32767.
            .Parameters.Add(New SqlParameter("@MaxSkala", Convert.ToInt16(MaxSkala)))
            .Parameters.Add(New SqlParameter("@KupDob", KupDob1))
            .Parameters.Add(New SqlParameter("@PoDatumDok", PoDatDok))


            If Konta = "" Then
                .Parameters.Add(New SqlParameter("@KoiKta", DBNull.Value))     'KoiKta
            Else
                .Parameters.Add(New SqlParameter("@KoiKta", Konta))     'KoiKta
            End If

            If Nivo <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", Nivo))       'SifNivo
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", DBNull.Value))
            End If

            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))      'Shifra Organizaciona Edinica
            Else
                ' Same Int16 rule as MaxSkala, but only when SifOrgEd is not empty.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))      'Shifra Organizaciona Edinica
            End If

            If KoiOE = "" Then
                .Parameters.Add(New SqlParameter("@Koi_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_OE", KoiOE))
            End If

            If ImeParBaza.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@Baza2", ImeParBaza))
            Else

                .Parameters.Add(New SqlParameter("@ISiteKup", iSites1))      'Isporaka KupDob
                .Parameters.Add(New SqlParameter("@ISiteDob", iSites2))      'Isporaka KupDob
                .Parameters.Add(New SqlParameter("@SamoPozSaldo", SamoPreth))      'SamoPreth
                .Parameters.Add(New SqlParameter("@PrometPrethTek", PromProangTek))
                .Parameters.Add(New SqlParameter("@CelaGodina", PrSalGodPoc))      'PrSalGodPoc
                .Parameters.Add(New SqlParameter("@KomercKako", IstTek))  'Prompr
                .Parameters.Add(New SqlParameter("@PoIOS", PrikazPodzb))      'PoIOS
                .Parameters.Add(New SqlParameter("@PoslNabavka", PrikPoslNabav))    'PoslNaba
                .Parameters.Add(New SqlParameter("@ZalihaObrt", PrikZalPoc))
                .Parameters.Add(New SqlParameter("@RokOdKomint", PrikRokDosp))
                .Parameters.Add(New SqlParameter("@TipDok", IIf(TipDok = "", DBNull.Value, TipDok)))

                ' The two grouping parameters are added only in the single-database branch. With
                ' ImeParBaza set, GrpPoPocBr changes just the report layout.
                If GrpPoPocBr = DaNe.Da Then
                    .Parameters.Add(New SqlParameter("@VratiBrojDok", "D"))
                    .Parameters.Add(New SqlParameter("@GroupByBrDok2", "D"))
                End If

                .Parameters.Add(New SqlParameter("@ImeKupSoBanka", PrikSoBanka))      'PrikSoBanka   PrKartvp1
                .Parameters.Add(New SqlParameter("@NajstarOtvDok", Poraka))      'Poraka
                .Parameters.Add(New SqlParameter("@Devizno", PrikazDev))      'PrikazDev
                ' KojaVal reaches the procedure only for a foreign-currency run, which the check
                ' above guarantees is not empty.
                If PrikazDev = "D" Then
                    .Parameters.Add(New SqlParameter("@KojaVal", KojaVal))
                Else
                    .Parameters.Add(New SqlParameter("@KojaVal", DBNull.Value))
                End If
                ' Only "G" sends "E". Every other output code, "E" included, sends "P".
                If EkranPrinter = "G" Then
                    .Parameters.Add(New SqlParameter("@IzvEkrPP", "E"))
                Else
                    .Parameters.Add(New SqlParameter("@IzvEkrPP", "P"))
                End If
                'Datum na naplata do
                If DatNalDo = "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DBNull.Value))
                Else
                    ' Parsed with the current culture. Text that is neither empty nor a valid date
                    ' throws.
                    .Parameters.Add(New SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
                End If
            End If
            'KoiMesta
            If KoiGradovi = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", KoiGradovi))       'Shif.Oznaka Mesto
            End If
            If KoiRegioni = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Regioni", KoiRegioni))      'Shif.Oznaka Mesto
            End If
            If Pat = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))       'SifPat
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))       'SifPat
            End If

            ' IIf evaluates both arguments, so Konv.ObjVoInt runs on Div and on each Pod value
            ' even when it is empty. DBNull is sent in that case.
            .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(Div = "", DBNull.Value, Konv.ObjVoInt(Div))))
            .Parameters.Add(New SqlParameter("@KPod1", IIf(Pod1 = "", DBNull.Value, Konv.ObjVoInt(Pod1))))
            .Parameters.Add(New SqlParameter("@KPod2", IIf(Pod2 = "", DBNull.Value, Konv.ObjVoInt(Pod2))))
            .Parameters.Add(New SqlParameter("@KPod3", IIf(Pod3 = "", DBNull.Value, Konv.ObjVoInt(Pod3))))
            .Parameters.Add(New SqlParameter("@KPod4", IIf(Pod4 = "", DBNull.Value, Konv.ObjVoInt(Pod4))))
            .Parameters.Add(New SqlParameter("@KPod5", IIf(Pod5 = "", DBNull.Value, Konv.ObjVoInt(Pod5))))
            .Parameters.Add(New SqlParameter("@KPod6", IIf(Pod6 = "", DBNull.Value, Konv.ObjVoInt(Pod6))))
            .Parameters.Add(New SqlParameter("@KPod7", IIf(Pod7 = "", DBNull.Value, Konv.ObjVoInt(Pod7))))

            ' Each KF flag is either "D" or DBNull, never "N", because of the empty defaults
            ' above.
            If PrikaziKK1 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod1", PrikaziKK1))
            End If

            If PrikaziKK2 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod2", PrikaziKK2))
            End If

            If PrikaziKK3 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod3", PrikaziKK3))
            End If

            If PrikaziKK4 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod4", PrikaziKK4))
            End If

            If PrikaziKK5 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod5", PrikaziKK5))
            End If

            If PrikaziKK6 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod6", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod6", PrikaziKK6))
            End If

            If PrikaziKK7 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod7", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod7", PrikaziKK7))
            End If
            .Parameters.Add(New SqlParameter("@TipKup", IIf(TipKup = "", DBNull.Value, TipKup)))
            ' Sent as given, so an empty prefix goes as "" rather than DBNull.
            .Parameters.Add(New SqlParameter("@BrojDok", BrDokPocSo))
            .Parameters.Add(New SqlParameter("@Banka", IIf(Banka = "", DBNull.Value, Banka)))
            If GrKup = "" Then
                .Parameters.Add(New SqlParameter("@GrKup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@GrKup", GrKup))
            End If
            ' Only added when requested. The same PrikSaldo flag also selects the "Limit" start
            ' below for "G" output.
            If PrikSaldo = DaNe.Da Then
                .Parameters.Add(New SqlParameter("@SoSaldoPoDivizii", "D"))
            End If

        End With


        ' The currency suffix set earlier appears in the heading only when no second database is
        ' used.
        If ImeParBaza.Trim = "" Then
            Pod = Pod + NtDevizna
        End If
        ' The title texts are trimmed here, which removes the leading line break Naslov gets when
        ' PoIOS is off.
        Dim FltrPopis As New IzvPreglFin(Report, StoreProc, Pod, NtPopis.Trim, Naslov.Trim)
        FltrPopis.gSaldoOd = SaldoOd
        FltrPopis.gSaldoDo = SaldoDo
        FltrPopis.SifZa = Order1
        FltrPopis.ImaFlaOpisi = True
        Dim Opis As New IzvPreglOpisi
        ' The arguments are positional and mostly placeholders, so a shift of one slot misassigns
        ' every later value. FlaOpisi is passed in unassigned and given to the form right after.
        IzvPreglOpisi.PopolniOpisi(SifOrgEd, "", KoiOE, "", _
        "", "", "", "", "", "", _
        "", "", "", "", DaNe.Ne, KomOd, _
        DaNe.Ne, KomDo, DaNe.Ne, "", _
        DaNe.Ne, Konta, "", DaNe.Ne, "", _
        "", DaNe.Ne, "", TipKup, DaNe.Ne, _
        "", "", "", "", "", "", _
        "", "", DaNe.Ne, "", Pod1, _
        KKPod1, "", Pod2, KKPod2, "", _
        Pod3, KKPod3, "", Pod4, KKPod4, _
        "", Pod5, KKPod5, "", "", _
        DaNe.Ne, "", Pat, DaNe.Ne, "", _
        "", DaNe.Ne, Nivo, DaNe.Ne, "", _
        DaNe.Ne, KoiGradovi, "", DaNe.Ne, KoiRegioni, _
        "", DaNe.Ne, "", "", DaNe.Ne, _
        "", "", DaNe.Ne, "", "", _
        DaNe.Ne, "", "", DaNe.Ne, "", _
        "", DaNe.Ne, "", "", DaNe.Ne, "", KojaVal, "", _
        "", "", "", IstTek, "", _
        "", "", "", "", "", _
        DaNe.Ne, "", FlaOpisi, "", "")

        ' All display properties are set before PostTekRep receives the command. NenplPob then
        ' gets the ordering and display flags before Startuvaj runs.
        FltrPopis.FlaOpisi = FlaOpisi
        FltrPopis.Text = Pod
        FltrPopis.OutPutNa = EkranPrinter
        FltrPopis.Orientacija = OrientKrupno
        FltrPopis.PostTekRep(cmdSoRefTab)

        FltrPopis.NenplPob(Order1, StrNaz, SumOrder, PrikDosp, PromProangTek, Order2, PrikRokDosp)

        ' The "Limit" argument is used only for "G" output with balances by division. Every other
        ' case starts on gFiltTab alone.
        If PrikSaldo = DaNe.Da AndAlso EkranPrinter = "G" Then
            FltrPopis.Startuvaj(FltrPopis.gFiltTab, "Limit")
        Else
            FltrPopis.Startuvaj(FltrPopis.gFiltTab)
        End If

        ' Only "E" and "G" open the form on screen. Any other output code leaves it unshown after
        ' starting.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            FltrPopis.Show()
        End If

    End Sub

#End Region

#End Region
#Region "Rabotna Specifikacija Sporedba"

#Region "Meni Matrica"
    ''' <summary>
    ''' Naslov is never assigned, so the form gets Nothing for it. NtPopis is also Nothing unless
    ''' the org-unit lookup succeeds. A non-empty SifOrgEd must parse as an Int16.
    ''' </summary>
    Public Shared Sub Sporedba(ByVal EkranPrinter As String, ByVal SifOrgEd As String, _
    ByVal SamoRazliki As DaNe, ByVal Podred As PodreduvanjeKomerc)
        Dim cmdSporLis As New SqlCommand

        Dim OPravno As BazaOrgEd

        Dim Report As String = "crSporedba"
        Dim Naslov As String
        Dim StoreProcedure As String = "sp_Sporedba_Lanvenex_CenGrOrg"
        Dim Pod As String = "SPOREDBA NA CENI SO FIKSNI CENI"
        Dim NtPopis As String
        Dim SamoRazl As String = "N"
        Dim Sort As String = "S"
        Dim Greska As Greski

        If SifOrgEd <> "" Then
            OPravno = New BazaOrgEd
            ' A failed lookup leaves NtPopis unset but still sends the unit code to the procedure.
            If OPravno.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) Then
                NtPopis = "Org.ed.: " & SifOrgEd & " " & OPravno.ImeOE & vbCrLf
            End If
        End If


        ' "A" when ordering by name, otherwise "S". The value is passed to the form's Sporedba
        ' call, not to the procedure.
        If Podred = PodreduvanjeKomerc.PoIme Then
            Sort = "A"
        End If
        If SamoRazliki = DaNe.Da Then
            SamoRazl = "D"
        End If
        With cmdSporLis
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen
            'Determines that the command text is the name of a stored procedure.
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = StoreProcedure
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            End If
            ' "D" when only differences are wanted, otherwise "N".
            .Parameters.Add(New SqlParameter("@SamoRazliki", SamoRazl))

        End With
        ' Same sequence as the other report: construct, set Text and OutPutNa, post the command,
        ' apply the sort, then start.
        Dim FrmIzvestaj As New IzvPreglFin(Report, StoreProcedure, Pod, NtPopis, Naslov)
        FrmIzvestaj.Text = Pod
        FrmIzvestaj.OutPutNa = EkranPrinter
        FrmIzvestaj.PostTekRep(cmdSporLis)
        FrmIzvestaj.Sporedba(Sort)

        FrmIzvestaj.Startuvaj()

        ' Only "E" and "G" open the form on screen.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            FrmIzvestaj.Show()
        End If

    End Sub
#End Region


#End Region
End Class
