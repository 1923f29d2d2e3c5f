' Builds three material reports (brand stock, activities, and fixed-price changes) as shared
' procedures of IzvMater. Each procedure turns its filter arguments into header text by loading
' names for the entered codes through the Podigni lookups. It then fills a stored-procedure
' SqlCommand on the shared connection cn, with empty filters sent as DBNull. The command goes to a
' new IzvPreglMater through PostTekRep, before any BrandZal or PostSubReport call and before
' Startuvaj. The form is shown only when the output target is "E" or "G".
Imports System.Data
Imports System.Data.SqlClient

Partial Public Class IzvMater


    'Priten formular
    'Preparirana SP,za stavki
    'Grupen pecat
    Public Shared Sub BrandZaliha(ByVal EkranPrinter As String, ByVal SifOrgEd As String, _
                           ByVal BrandOd As String, ByVal BrandDo As String, ByVal Grupa As String, ByVal Podgrupa As String, _
                           ByVal Komintent As String, ByVal Podreduv As Podreduvanje, _
                           ByVal Stavki As DaNe, ByVal KoiOE As String, ByVal KojaCena As KojaCena, _
                           ByVal NaDatum As DaNe, ByVal Dat As String, ByVal SoDanok As DaNe, _
                           ByVal Lok As String, ByVal KF_Lok As DaNe, ByVal ArtOd As String, _
                           ByVal ArtDo As String, ByVal Razbij As DaNe, ByVal PrikIskl As DaNe, _
                           ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, _
                           ByVal Drugo4 As String, ByVal Drugo5 As String)
        'Parametri
        Dim Cena As String
        ' Sostav starts as "D" and is overwritten below from Stavki, so a Stavki value other than
        ' Da or Ne keeps "D".
        Dim Sostav As String = "D"
        ' The command is only built here and is never executed in this method; it is handed to the
        ' report object through PostTekRep.
        Dim SPcm As New SqlCommand
        'Deklaracii
        Dim Izv As IzvPreglMater
        Dim lReportName, Podnaslov, SPtek, qPtekReport, SP, RepTitle, Filter, TipPodr, KF_Lokacija, lIskluci As String
        Dim lOrientacija As String
        Dim OrgEd, Brand As String
        Dim Greska As Greski
        'pres
        OrgEd = ""
        Brand = ""
        ' These are the defaults for current stock. qPtekReport is the second constructor argument
        ' and SP is what the command actually runs, so the two differ whenever a _Sostav procedure
        ' is chosen.
        lReportName = "crBrandZaliha" : SP = "sp_Brand_Zaliha" : qPtekReport = "sp_Brand_Zaliha" : RepTitle = "ZALIHA PO BRANDOVI"
        lOrientacija = "P"
        ' TipPodr, KF_Lokacija and lIskluci start at "S", "N" and "N", and the flag checks below
        ' may change them.
        TipPodr = "S" : KF_Lokacija = "N" : lIskluci = "N"
        Dim DDvSt As String = "N"
        'Proveri dali operacijata e validna,t.e. dali sto e vnesano e ,zapisano i vo baza
        If SifOrgEd = "" And KoiOE = "" Then Msg.Por("VnOrgEdGOrgEd") : Return
        If KF_Lok = DaNe.Da Then KF_Lokacija = "D"
        ' The mapping is inverted: not showing excluded items (PrikIskl = Ne) sends "D" as
        ' @Iskluci.
        If PrikIskl = DaNe.Ne Then lIskluci = "D"
        ' NaDatum and Razbij together pick one of four procedures. For example, NaDatum Da with
        ' Razbij Ne runs sp_Brand_Zaliha_Datum with report crBrandZalihaDatum, and NaDatum Ne with
        ' Razbij Da runs sp_Brand_Zaliha_Sostav with crBrandZaliha.
        If NaDatum = DaNe.Da Then
            'NaDatum             crBrandZalihaDatum          sp_Brand_Zaliha_Datum
            lReportName = "crBrandZalihaDatum"
            If Razbij = DaNe.Da Then SP = "sp_Brand_Zaliha_Datum_Sostav" Else SP = "sp_Brand_Zaliha_Datum"
            qPtekReport = "sp_Brand_Zaliha_Datum" : RepTitle = "ZALIHA PO BRANDOVI NA DADEN DATUM"
            ' DDvSt only matters on the date branch, because @SoDDV is added only when NaDatum is
            ' Da. SoDanok is ignored otherwise.
            If SoDanok = DaNe.Da Then DDvSt = "D"
        Else
            If Razbij = DaNe.Da Then SP = "sp_Brand_Zaliha_Sostav"
        End If
        ' These are independent checks on one enum value, so at most one matches. Any other
        ' Podreduvanje value keeps the default "S".
        If Podreduv = Podreduvanje.PoGrupa Then TipPodr = "G"
        If Podreduv = Podreduvanje.PoIme Then TipPodr = "A"
        If Podreduv = Podreduvanje.PoSifra Then TipPodr = "S"
        If Podreduv = Podreduvanje.PoPodgr Then TipPodr = "P"
        If Podreduv = Podreduvanje.PoLokacija Then TipPodr = "L"
        If Podreduv = Podreduvanje.PoKomintent Then TipPodr = "K"
        If Stavki = DaNe.Da Then
            'Vo Procedra vrakja posledna cena
            Sostav = "D"
        ElseIf Stavki = DaNe.Ne Then
            'Procedura ne vrakja posledna cena
            Sostav = "N"
        End If
        ' The price choice becomes a code (Krajna 1, SoRabat 2, Osnovna 3, DeviznaNPS 4). The code
        ' is not a stored-procedure parameter; it goes to Izv.BrandZal together with Sostav.
        If KojaCena = WTrgP.KojaCena.Krajna Then
            Cena = "1"
        ElseIf KojaCena = WTrgP.KojaCena.Osnovna Then
            Cena = "3"
        ElseIf KojaCena = WTrgP.KojaCena.SoRabat Then
            Cena = "2"
        ElseIf KojaCena = WTrgP.KojaCena.DeviznaNPS Then
            Cena = "4"
        End If
        'Filter
        Dim MatOrgEd As BazaOrgEd
        Dim BrendOd As BazaBrand
        Dim BrendDo As BazaBrand
        Dim Dobav As BazaKomint
        Dim Gr As BazaGrupi
        Dim PodGr As BazaPodgrupi
        ' These lookups only build header text. When Podigni returns something other than True,
        ' the line is simply left out and the report still runs; Greska is not checked afterwards.
        If SifOrgEd <> "" Then
            MatOrgEd = New BazaOrgEd
            If MatOrgEd.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) = True Then
                OrgEd = "Org.ed: " & SifOrgEd & " " & MatOrgEd.ImeOE & vbCrLf
            End If
        End If
        ' A KoiOE list replaces the single-unit line instead of appending to it. When both are
        ' given, only the list appears in the header, although both are sent as parameters.
        If KoiOE <> "" Then OrgEd = "Org.edinici: " & KoiOE & vbCrLf
        If BrandOd <> "" Then
            BrendOd = New BazaBrand
            If BrendOd.Podigni(BrandOd, PodigniOpcii.Postoecki, Greska) = True Then
                OrgEd = OrgEd & "Brand od: " & BrandOd & " " & BrendOd.ImeBrend & vbCrLf
            End If
        End If
        If BrandDo <> "" Then
            BrendDo = New BazaBrand
            If BrendDo.Podigni(BrandDo, PodigniOpcii.Postoecki, Greska) = True Then
                ' The "Brand do" line gets no trailing line break, unlike the lines before it.
                OrgEd = OrgEd & "Brand do: " & BrandDo & " " & BrendDo.ImeBrend
            End If
        End If
        ' The Brand string gathers komintent, group, subgroup and location text and becomes the
        ' fifth constructor argument. OrgEd carries org unit and brand range as the fourth.
        If Komintent <> "" Then
            Dobav = New BazaKomint
            If Dobav.Podigni(Komintent, PodigniOpcii.Postoecki, Greska) = True Then
                Brand = "Komintent: " & Komintent & " " & Dobav.ImeKup.Trim & vbCrLf
            End If
        End If
        If Grupa <> "" Then
            Gr = New BazaGrupi
            If Gr.Podigni(Grupa, PodigniOpcii.Postoecki, Greska) = True Then
                Brand = Brand & "Grupa: " & Grupa & " " & Gr.ImeGrupa & vbCrLf
            End If
        End If
        If Podgrupa <> "" Then
            PodGr = New BazaPodgrupi
            If PodGr.Podigni(Podgrupa, PodigniOpcii.Postoecki, Greska) = True Then
                Brand = Brand & "Podgrupa: " & Podgrupa & " " & PodGr.ImePodGr & vbCrLf
            End If
        End If
        ' The header test trims Lok, but the @Lokacija parameter tests the untrimmed value. A
        ' whitespace-only Lok is therefore sent to the procedure without appearing in the header.
        If Lok.Trim <> "" Then
            If KF_Lokacija = "N" Then
                Brand = Brand & "Lokacija: " & Lok
            Else
                Brand = Brand & "Bez lokacija: " & Lok
            End If
        End If
        ' Parameter names must match the chosen procedure. @Sifra_OE goes through Convert.ToInt16,
        ' so a non-numeric code or one above 32767 throws before the report is created.
        With SPcm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = SP
            'Po sifra od org.edinica
            If SifOrgEd = "" Then .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            'Tip na podredenost
            If TipPodr = "" Then .Parameters.Add(New SqlParameter("@Tip_Podr", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Tip_Podr", TipPodr))
            'Brand od
            If BrandOd = "" Then .Parameters.Add(New SqlParameter("@Brand_Od", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Brand_Od", BrandOd))
            'Brand do
            If BrandDo = "" Then .Parameters.Add(New SqlParameter("@Brand_Do", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Brand_Do", BrandDo))
            'Komintent od
            If Komintent = "" Then .Parameters.Add(New SqlParameter("@Kto", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Kto", Komintent))
            'Grupa
            If Grupa = "" Then .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            'Podgrupa
            If Podgrupa = "" Then .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgrupa))
            'Koi org.ed
            If KoiOE = "" Then .Parameters.Add(New SqlParameter("@Koi_OE", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Koi_OE", KoiOE))
            'Datum(ako se raboti za zaliha na daden datum)
            If NaDatum = DaNe.Da Then
                'Da vo cenata sto ja vrakja se vkluceni d.d i marza. Vistinska Cena
                .Parameters.Add(New SqlParameter("@SoDDV", DDvSt))
                ' When NaDatum is Da, Dat must be a parseable date string; Convert.ToDateTime
                ' throws a FormatException on text it cannot read.
                .Parameters.Add(New SqlParameter("@Datum", Convert.ToDateTime(Dat)))
            End If
            'Artikal od
            If ArtOd = "" Then .Parameters.Add(New SqlParameter("@Sifra_art_Od", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_art_Od", ArtOd))
            'Artikal do
            If ArtDo = "" Then .Parameters.Add(New SqlParameter("@Sifra_art_Do", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_art_Do", ArtDo))
            'Lokacija
            If Lok = "" Then .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Lokacija", Lok))
            'Da se vrakja lokacija iako nema na kosinata
            .Parameters.Add(New SqlParameter("@KF_Lokacija", KF_Lokacija))
            ' @KF_Lokacija and @Iskluci are always sent as "D" or "N", never as null.
            .Parameters.Add(New SqlParameter("@Iskluci", lIskluci))
            ' Each non-empty Drugo value is converted through ObjVoInt, and an empty one is sent
            ' as DBNull.
            If Drugo1 = "" Then .Parameters.Add(New SqlParameter("@Drugo1", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Drugo1", ObjVoInt(Drugo1)))
            If Drugo2 = "" Then .Parameters.Add(New SqlParameter("@Drugo2", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Drugo2", ObjVoInt(Drugo2)))
            If Drugo3 = "" Then .Parameters.Add(New SqlParameter("@Drugo3", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Drugo3", ObjVoInt(Drugo3)))
            If Drugo4 = "" Then .Parameters.Add(New SqlParameter("@Drugo4", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Drugo4", ObjVoInt(Drugo4)))
            If Drugo5 = "" Then .Parameters.Add(New SqlParameter("@Drugo5", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Drugo5", ObjVoInt(Drugo5)))
        End With
        'END OBICEN SP
        Izv = New IzvPreglMater(lReportName, qPtekReport, RepTitle, OrgEd, Brand)
        ' The report object is configured in a fixed order: title, output target and orientation
        ' first, then the command, then BrandZal, and only after that Startuvaj.
        Izv.Text = RepTitle
        Izv.OutPutNa = EkranPrinter
        Izv.Orientacija = lOrientacija
        Izv.PostTekRep(SPcm)
        'Za prikazi vo grupi kako sto se zavedeni, ili grupirano po brandovi... 
        Izv.BrandZal(Sostav, Cena)
        'Zapocni ja sostavuvanjeto na prepratniot izvestaj
        Izv.Startuvaj()
        ' For any other EkranPrinter value the form is not shown here, and output is left to
        ' Startuvaj with OutPutNa already set.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Izv.Show()
    End Sub
    'Preparirana SP, preparirani gridovi,za grupen pecat
    Public Shared Sub Aktivnosti(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal GOrgEd As String, ByVal DatOd As String, ByVal DatDo As String, ByVal DokFinDok As String, ByVal TipDokProd As String, ByVal PoObj As DaNe, ByVal GrKup As String, ByVal GrArt As String)
        'Proveri dali operacijata e validna,t.e. dali sto e vnesano e ,zapisano i vo baza
        Dim MatOrgEd As BazaOrgEd
        ' SPcm feeds the main report. Cm is only filled when PoObj is Da, for the SifAkc
        ' subreport.
        Dim SPcm As New SqlCommand
        Dim Cm As New SqlCommand
        'Deklaracii
        Dim Izv As IzvPreglMater
        Dim SP, RepTitle, Firma As String
        Dim Podnaslov, Filter As String
        Dim lReportTitle, lPodnaslov As String
        Dim lOrientacija As String
        Dim Greska As Greski
        'Inicijalizacii
        SP = "sp_PreglAktivnosti"
        RepTitle = "PREGLED NA AKTIVNOSTI"
        ' Landscape ("L") is the default, and the firm check below may switch it to portrait.
        Podnaslov = "" : Filter = "" : lReportTitle = "crAktivnosti" : lOrientacija = "L"
        Firma = TekParam.KojaFirma.Trim
        ' Landscape is kept only when the trimmed firm name equals that one value; every other
        ' firm gets "P".
        If Firma <> "WELBEVIO" Then lOrientacija = "P"
        ' PoObj switches both the report and the procedure. It also drops the two document-type
        ' filters from the header and from the parameter list.
        If PoObj = DaNe.Da Then
            lReportTitle = "crAktivnostiPoObj"
            SP = "sp_PreglAktivnosti_PoObj"
        End If
        'Proveri dali operacijata e validna,t.e. dali sto e vnesano e ,zapisano i vo baza
        If SifOrgEd <> "" Then
            MatOrgEd = New BazaOrgEd
            If MatOrgEd.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) = True Then
                Podnaslov = SifOrgEd & " " & MatOrgEd.ImeOE & vbCrLf
            End If
        End If
        ' A non-empty DatOd also formats DatDo, so the end date is expected whenever the start
        ' date is given.
        If DatOd <> "" Then Podnaslov = Podnaslov & "dok. od " & DateTimeVoDat(DatOd) & " do " & DateTimeVoDat(DatDo)
        If PoObj = DaNe.Ne Then
            If DokFinDok <> "" Then Filter = "Finansiski dok.: " & DokFinDok & vbCrLf
            If TipDokProd <> "" Then Filter = Filter & "Materijalni dok.: " & TipDokProd
        End If
        ' Group filters are appended after a line break, so they start on a new line even when
        ' Filter is still empty.
        If GrKup <> "" Then Filter = Filter & vbCrLf & "Grupi na Komintenti-Objekti: " & GrKup
        If GrArt <> "" Then Filter = Filter & vbCrLf & "Grupi na Artikli: " & GrArt
        ' IIf evaluates both of its arguments, so ObjVoInt and ObjVoDate run even for empty
        ' strings; only their results are discarded in that case.
        With SPcm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = SP
            'Org.edinici
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(SifOrgEd = "", DBNull.Value, ObjVoInt(SifOrgEd))))
            'Koi org.ed
            .Parameters.Add(New SqlParameter("@KoiOE", IIf(GOrgEd = "", DBNull.Value, GOrgEd)))
            'Datum od
            .Parameters.Add(New SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, ObjVoDate(DatOd))))
            'Datum do
            .Parameters.Add(New SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, ObjVoDate(DatDo))))
            'Tip na produna kniga
            If PoObj = DaNe.Ne Then
                ' These two parameters exist only for the non-PoObj procedure, which matches the
                ' header filter built above.
                .Parameters.Add(New SqlParameter("@TipDokProd", IIf(TipDokProd = "", DBNull.Value, TipDokProd)))
                'Tip na naplatna kniga
                .Parameters.Add(New SqlParameter("@TipDokNapl", IIf(DokFinDok = "", DBNull.Value, DokFinDok)))
            End If
            'GrKup
            If GrKup = "" Then .Parameters.Add(New SqlParameter("@GrKup", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@GrKup", GrKup))
            'GrArt
            If GrArt = "" Then .Parameters.Add(New SqlParameter("@GrArt", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@GrArt", GrArt))
        End With
        'EndSP
        Izv = New IzvPreglMater(lReportTitle, SP, RepTitle, Podnaslov, Filter)
        Izv.Text = RepTitle
        Izv.OutPutNa = EkranPrinter
        Izv.Orientacija = lOrientacija
        ' The main command must be posted before the subreport and before Startuvaj.
        Izv.PostTekRep(SPcm)
        If PoObj = DaNe.Da Then
            With Cm
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutStd
                .CommandType = CommandType.StoredProcedure
                ' The subreport reads the SifAkc table through sp_Matic_Pregled, with @Tabela as a
                ' 15-character char. The same name is passed to PostSubReport, and this call uses
                ' the standard timeout rather than the large one.
                .CommandText = "sp_Matic_Pregled"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Tabela", SqlDbType.Char, 15)).Value = "SifAkc"
            End With
            Izv.PostSubReport(Cm, "SifAkc")
        End If
        Izv.Startuvaj()
        'Vo Zavisnost kade da se prikluci
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Izv.Show()
    End Sub
    'Priten formular
    'Preparirana SP,za stavki
    'Grupen pecat
    Public Shared Sub PromFixCeni(ByVal EkranPrinter As String, ByVal DatOd As String, ByVal DatDo As String, _
                           ByVal ArtOd As String, ByVal ArtDo As String, ByVal GrOrgEd As String, _
                           ByVal Podg As String, ByVal Tip As String, ByVal Lok As String, _
                           ByVal Dob As String, _
                           ByVal ZgNam As ZgolemNamal, ByVal Podr As Podreduvanje)
        'Proveri dali operacijata e validna,t.e. dali sto e vnesano e ,zapisano i vo baza
        Dim SPcm As New SqlCommand
        'Deklaracii
        Dim Izv As IzvPreglMater
        Dim SP, RepTitle, Firma As String
        Dim Podnaslov, Filter As String
        Dim lReportName, lPodnaslov As String
        Dim DeviznaPS As String, KolonaQV As String
        Dim lOrientacija As String
        Dim Artikli, GrOE, Dobav, Pg As String
        Dim Greska As Greski
        ' An empty ZgolNam is sent as DBNull. Only Namaluvanje ("N") and Zgolemuvanje ("Z") set a
        ' value.
        Dim ZgolNam As String
        Dim Podred As String
        'pres
        lReportName = "crPreglRazlFix"
        SP = "sp_PreglRazlFix" : RepTitle = "PREGLED ZA PROMENA NA FIKSNI CENI"
        lOrientacija = "P"
        Podred = "S"
        ZgolNam = ""     'P-pozitiven raz. zg. i na.; N-neg. raz. zg.; Z-pozit. raz. zgolemuvanje
        ' For example, ZgNam = Zgolemuvanje fails the first test and sets "Z" in the Else If; any
        ' third enum value leaves it empty.
        If ZgNam = ZgolemNamal.Namaluvanje Then ZgolNam = "N" Else If ZgNam = ZgolemNamal.Zgolemuvanje Then ZgolNam = "Z"
        ' Podred becomes "D" for PoKomintent, "P" for PoPodgr and "S" otherwise. It is always sent
        ' as @Podred.
        If Podr = Podreduvanje.PoKomintent Then Podred = "D" Else If Podr = Podreduvanje.PoPodgr Then Podred = "P"
        'Filter
        If ArtOd <> "" Then
            Dim Art As New BazaArtikl
            If Art.Podigni(ArtOd, PodigniOpcii.Postoecki, Greska) = True Then
                Artikli = "od " & ArtOd & " " & Art.ImeArt & vbCrLf
            End If
        End If
        If ArtDo <> "" Then
            ' Each lookup gets its own BazaArtikl, scoped to its If block, so the start and end
            ' names come from separate loads.
            Dim Art As New BazaArtikl
            If Art.Podigni(ArtDo, PodigniOpcii.Postoecki, Greska) = True Then
                Artikli = Artikli & " do " & ArtDo & " " & Art.ImeArt & vbCrLf
            End If
        End If
        If GrOrgEd <> "" Then
            Dim GrOg As New BazaGrOrg
            If GrOg.Podigni(GrOrgEd, PodigniOpcii.Postoecki, Greska) = True Then
                Artikli = Artikli & GrOrgEd & " " & GrOg.ImeGrOrg & vbCrLf
            End If
        End If
        If DatOd <> "" Then
            ' A non-empty DatOd requires DatDo to be parseable too; both dates are shown as
            ' dd/MM/yyyy.
            Artikli = Artikli & "od " & Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy") & " do " & Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy") & vbCrLf
        End If
        If Podg <> "" Then
            Dim Podg1 As New BazaPodgrupi
            If Podg1.Podigni(Podg, PodigniOpcii.Postoecki, Greska) = True Then
                Pg = Podg & " " & Podg1.ImePodGr & vbCrLf
            End If
        End If
        If Dob <> "" Then
            Dim Pred As New BazaKomint
            If Pred.Podigni(Dob, PodigniOpcii.Postoecki, Greska) = True Then
                Pg = Pg & Dob & " " & Pred.ImeKup & vbCrLf
            End If
        End If
        ' Unlike BrandZaliha, Lok is not trimmed here, and it is shown with a plain "Lokacija"
        ' label because there is no exclusion flag.
        If Lok <> "" Then Pg = Pg & "Lokacija: " & Lok
        With SPcm
            .Connection = cn
            ' This report uses the standard timeout, not the large one used by the other two.
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SP
            'Datum od
            If DatOd = "" Then .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            'Datum do
            If DatDo = "" Then .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            'Artikal od
            If ArtOd = "" Then .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
            'ArtDo
            If ArtDo = "" Then .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtDo))
            'GrOrg
            If GrOrgEd = "" Then .Parameters.Add(New SqlParameter("@Sif_GrOrg", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sif_GrOrg", GrOrgEd))
            'Sif_Podg
            If Podg = "" Then .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Podg", Podg))
            'Tip 
            If Tip = "" Then .Parameters.Add(New SqlParameter("@Tip", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Tip", Tip))
            'Lokacija 
            If Lok = "" Then .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Lokacija", Lok))
            ' The supplier code Dob is passed as @Kto, the same parameter name BrandZaliha uses
            ' for Komintent.
            If Dob = "" Then .Parameters.Add(New SqlParameter("@Kto", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Kto", Dob))
            'Za zgoemuvanje i namaluvanje
            If ZgolNam <> "" Then .Parameters.Add(New SqlParameter("@ZgolNam", ZgolNam)) Else .Parameters.Add(New SqlParameter("@ZgolNam", DBNull.Value))
            'Polje po koe vo groupheader-ot da se grupira
            .Parameters.Add(New SqlParameter("@Podred", Podred))
        End With
        'EndSP
        Izv = New IzvPreglMater(lReportName, SP, RepTitle, Artikli, Pg)
        Izv.Text = RepTitle
        Izv.OutPutNa = EkranPrinter
        ' Orientacija is not assigned in this method, so whatever the report object already holds
        ' applies.
        Izv.PostTekRep(SPcm)
        ' Startuvaj runs only after the command has been posted.
        Izv.Startuvaj()
        'Vo Zavisnost kade da se prikluci
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Izv.Show()
    End Sub
End Class
