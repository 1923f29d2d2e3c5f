' Two shared report launchers on the IzvMater partial class, one for price differences (or
' retariffing) and one for price differences not yet posted. Each turns its arguments into two
' filter-summary strings built from localized resource text and from lookups of organisational
' units, partners, groups and subgroups. Each also builds a SqlCommand for a stored procedure on
' the shared connection cn. The command and summaries go to an IzvPreglMater dialog in a fixed
' order: construct it, set output and options, call PostTekRep with the command, call Startuvaj,
' then Show only for screen or graphics output. The first launcher also stops after PostTekRep
' when the dialog reports an empty table.
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Drawing.Printing
Imports ADODB

Imports WTrgP.Instalacii
Imports WTrgP.ModRZ
Imports WTrgP.modPrv
Imports WTrgP.modRC

Partial Public Class IzvMater
#Region "IZVESTAI"

#Region "OD NIVELACIJA: Pregled razlika vo ceni i Pregled neazurirani razliki vo ceni"
    ''' <summary>
    ''' Builds either the price-difference report (sp_IzvRazlCeni) or, when Pretar is Da, the
    ''' retariffing report (sp_PretarArt_IzvPretar). Enum arguments are mapped to one-letter codes
    ''' that drive both the stored-procedure parameters and the choice of report layout. When the
    ''' result is empty the method returns before the dialog is started or shown.
    ''' </summary>
    Public Shared Sub IzvRazlCeni(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal DatOd As String, _
    ByVal DatDo As String, ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Komintent As String, _
    ByVal Podreduv As Podreduvanje, ByVal Grupa As String, ByVal Podgrupa As String, ByVal Lokacija As String, _
    ByVal SifRazl As String, ByVal ZgNam As ZgolemNamal, ByVal Danok As DaNe, ByVal Stavki As DaNe, _
    ByVal KoiOE As String, ByVal KojaGOrgEd As String, ByVal KolicRazlOdO As DaNe, ByVal Pretar As DaNe, _
    ByVal KojaKolic As KojaZaliha, ByVal PrikKup As DaNe, ByVal wImeOper As String, ByVal Orig_Dok As String, _
    ByVal Orig_Broj As String, ByVal PrikBrFra As DaNe, ByVal Broj_Razl As String, ByVal SifNal As String, _
    ByVal BrNal As String)

        ' Passed to each Podigni lookup below; this method only tests the Boolean each lookup
        ' returns, never g itself.
        Dim g As Greski
        ' Compared with dlgIzvest.PraznaTabela after PostTekRep, so an empty result (True) ends
        ' the method before Startuvaj.
        Dim rest As Boolean = True 'Dali ke ima rezultati od query-to

        'Deklaracija na izvestajot
        Dim cmdIzvest As SqlCommand = New SqlCommand
        Dim dlgIzvest As IzvPreglMater
        Dim KritSelekcija As String 'Kriterium po koj se selektira i parameterot po koj se vrakja izvestajot
        Dim OrientIzvest As String 'Deklaracija na orientacijata
        Dim NazivNaIzvestaj, NazivSP, ImeRep As String
        ' Default procedure; the Pretar branch later replaces NazivSP, so the constant is only
        ' used when Pretar is Ne.
        Const sPrintOneSP As String = "sp_IzvRazlCeni"
        Dim FiltriPomosni, FiltriSostav, PomosniFilteri, WhereRazl As String
        NazivSP = sPrintOneSP
        ImeRep = "crIzvRazlCeni"
        ' Uppercased resource title; for a single-day range a lowercase suffix is appended further
        ' down, and Pretar replaces the whole title.
        NazivNaIzvestaj = modPrv.resOpisi.GetStrRob("rt-izv_promc").ToUpper
        ' Portrait code handed to the dialog through Orientacija; this method never changes it.
        OrientIzvest = "P"

        Dim PodredProd As String
        Dim SoDanok, sWhereNZ, RazlStav As String
        ' Defaults here are the values sent when no Select Case branch matches: Zgolem_Namal "Z",
        ' NulaZal "S" (no stock filter), PodredProd "S" and RazlStav "D".
        Dim Zgolem_Namal As String = "Z"
        Dim NulaZal As String = "S"
        Dim KoiKup As String ' cPrikazKupuvac
        Dim BrFra As String
        PodredProd = "S"
        SoDanok = "D"
        RazlStav = "D"

        FiltriPomosni = ""
        FiltriSostav = ""
        PomosniFilteri = ""
        ' Stays "N" unless KolicRazlOdO is Da; it is passed only to dlgIzvest.IzvRazlCeni, not to
        ' the stored procedure.
        WhereRazl = "N"

        ' Always "D" or "N", never empty, so the DBNull branch of the @VratiKup IIf further down
        ' is never taken.
        KoiKup = Konv.ObjVoStr(IIf(PrikKup = DaNe.Da, "D", "N"))
        ' Starts as "D"/"N" from the checkbox, but PoBrFraGrp sorting overrides it with "G".
        BrFra = Konv.ObjVoStr(IIf(PrikBrFra = DaNe.Da, "D", "N"))

        Dim ImeOrg As String
        '****************************************
        'Dvata TextBoxa ne smeat da bidat prazni * SifOrgEd i OE vo GOE 
        '****************************************

        If SifOrgEd = "" And KoiOE = "" Then
            Msg.Por("VnOrgEdGOrgEd")
            Exit Sub
        End If

        ' For a one-day range, PomosniFilteri becomes the date as six yyMMdd digits with the dots
        ' stripped by Replace. Convert.ToDateTime throws if DatOd is not a parseable date.
        If DatOd = DatDo AndAlso DatOd <> "" Then
            NazivNaIzvestaj = NazivNaIzvestaj & " " & modPrv.resOpisi.GetStrRob("fa-br").ToLower & "  "
            PomosniFilteri = Replace(Format(Convert.ToDateTime(DatOd), "yy.MM.dd"), ".", "")
        End If

        ' Sort code for @Podred. PoBrFra and PoBrFraGrp share "F" and differ only through BrFra.
        ' PoDatNal and PoKonto have no case here, so they keep the default "S".
        Select Case Podreduv
            Case Podreduvanje.PoDatum
                PodredProd = "D"
            Case Podreduvanje.PoIme
                PodredProd = "A"
            Case Podreduvanje.PoSifra
                PodredProd = "S"
            Case Podreduvanje.PoBrFra
                PodredProd = "F"
            Case Podreduvanje.PoBrFraGrp
                PodredProd = "F"
                BrFra = "G"
        End Select

        ' ZgolNamal (both directions) gives an empty code, which the parameter block below turns
        ' into DBNull for @ZgolNam.
        Select Case ZgNam
            Case ZgolemNamal.Namaluvanje
                Zgolem_Namal = "N"
            Case ZgolemNamal.Zgolemuvanje
                Zgolem_Namal = "Z"
            Case ZgolemNamal.ZgolNamal
                Zgolem_Namal = ""
        End Select

        If Danok = DaNe.Ne Then
            SoDanok = "N"
        End If


        ' Picks the report layout. PoDatNal and PoKonto use their own layouts whatever Stavki is,
        ' and only RazlStav follows Stavki. All other orderings choose between the itemised and
        ' the item-less layout.
        Select Case Podreduv
            Case Podreduvanje.PoDatNal
                ImeRep = "crIzvRazlCeniDat90X"
                If Stavki = DaNe.Ne Then
                    RazlStav = "N"
                End If
            Case Podreduvanje.PoKonto
                ImeRep = "crIzvRazlCeni90X"

                If Stavki = DaNe.Ne Then
                    RazlStav = "N"
                End If
            Case Else
                If Stavki = DaNe.Da Then
                    ImeRep = "crIzvRazlCeni"
                    RazlStav = "D"
                Else
                    ImeRep = "crIzvRazlCeniBezSt"
                    RazlStav = "N"
                End If
        End Select
        ' Retariffing overrides the layout, procedure and title chosen above. It also suppresses
        ' most of the optional parameters later, because the parameter block checks Pretar = Ne.
        If Pretar = DaNe.Da Then
            ImeRep = "crIzvPretar"

            NazivSP = "sp_PretarArt_IzvPretar"
            NazivNaIzvestaj = "IZVE[TAJ ZA PRETARIFIRAWE"
        End If

        If KolicRazlOdO = DaNe.Da Then
            WhereRazl = "D"
        End If

        'Za "Po datum"
        If DatOd <> "" And DatDo <> "" And DatOd <> DatDo Then
            FiltriPomosni = FiltriPomosni & modPrv.resOpisi.GetStrRob("p-od") & Convert.ToString(Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy")) & modPrv.resOpisi.GetStrRob("p-do") & Convert.ToString(Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy")) & vbCrLf
        ElseIf DatOd <> "" And DatDo <> "" And DatOd = DatDo Then
            FiltriPomosni = FiltriPomosni & modPrv.resOpisi.GetStrRob("p-za") & Convert.ToString(Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy")) & vbCrLf
        End If


        '*******************************************************
        'Pomosni filteri - parametri od organizaciona edinica
        'SifOrgEd_Org - so sifra
        'ImeOrgED_Org - so ime

        If SifOrgEd <> "" Then 'Frla parametar na SP
            ' The unit name is added only if the lookup succeeds; a failed lookup leaves no line,
            ' but the code is still sent as @Sifra_OE.
            Dim cBOE As New BazaOrgEd
            With cBOE
                If .Podigni(SifOrgEd, PodigniOpcii.Postoecki, g) = True Then
                    FiltriPomosni = FiltriPomosni & SifOrgEd & " " & .ImeOE & vbCrLf
                End If
            End With
        End If

        If KojaGOrgEd <> "" Then 'Frla parametar na SP
            ' The unit group is printed as given, without a name lookup, unlike the single unit
            ' above.
            FiltriPomosni = FiltriPomosni & modPrv.resOpisi.GetStrRob("p-grorg") & KojaGOrgEd & vbCrLf
        End If

        '*******************************************************
        'Pomosni filteri - parametri od artikal 

        If ArtikalOd <> "" Or ArtikalDo <> "" Then
            ' Written when either bound is set, so a line can show an empty start or end, for
            ' example only ArtikalOd filled in.
            FiltriPomosni = FiltriPomosni & modPrv.resOpisi.GetStrRob("p-art_od") & ArtikalOd & modPrv.resOpisi.GetStrRob("p-do") & ArtikalDo & vbCrLf
        End If

        '*******************************************************
        'Pomosni filteri - parametri od komintent 
        If Komintent <> "" Then 'Frla parametar na SP
            Dim cBKomint As New BazaKomint
            With cBKomint
                If .Podigni(Komintent, PodigniOpcii.Postoecki, g) = True Then
                    FiltriPomosni = FiltriPomosni & modPrv.resOpisi.GetStrRob("p-komint") & ": " & Komintent & " " & .ImeKup.Trim & vbCrLf
                End If
            End With
        End If


        '***********
        'Filter po FRA
        '***********

        If SifOrgEd <> "" AndAlso Orig_Dok <> "" AndAlso Orig_Broj <> "" Then
            ' Printed only when unit, document type and number are all present, formatted as
            ' unit/document-number. The line has no trailing vbCrLf, but nothing is appended to
            ' FiltriPomosni after it.
            FiltriPomosni = FiltriPomosni & modPrv.resOpisi.GetStrRob("broj_faktura") & ": " & SifOrgEd & "/" & Orig_Dok & "-" & Orig_Broj
        End If

        '*******************************************************
        'Pomosni filteri - parametri od grupi 
        If Grupa <> "" Then
            Dim cBGrup As New BazaGrupi
            With cBGrup
                If .Podigni(Grupa, PodigniOpcii.Postoecki, g) = True Then
                    ' Assignment rather than append, so the group line is always the first text in
                    ' FiltriSostav; this is harmless only because FiltriSostav is still empty at
                    ' this point.
                    FiltriSostav = modPrv.resOpisi.GetStrRob("p-grupa") & ": " & Grupa & " " & .ImeGrupa & vbCrLf
                End If
            End With
        End If

        '*******************************************************
        'Pomosni filteri - parametri od podgrupi 
        If Podgrupa <> "" Then
            Dim cBPodg As New BazaPodgrupi
            With cBPodg
                If .Podigni(Podgrupa, PodigniOpcii.Postoecki, g) = True Then
                    FiltriSostav = FiltriSostav & modPrv.resOpisi.GetStrRob("p-podgrupa") & ": " & Podgrupa & " " & .ImePodGr & vbCrLf
                End If
            End With
        End If

        '*******************************************************
        'Pomosni filteri - parametri od lokacija 
        If Lokacija <> "" Then
            FiltriSostav = FiltriSostav & modPrv.resOpisi.GetStrRob("p-lok") & ": " & Lokacija & vbCrLf
        End If

        'Pomosni filteri - sifra na razlikata 

        If Pretar = DaNe.Ne Then
            ' The difference code is listed only for the price-difference report, matching the
            ' @Sifra_Razl parameter that is likewise sent only when Pretar is Ne.
            FiltriSostav = FiltriSostav & modPrv.resOpisi.GetStrRob("p-sifra") & ": " & SifRazl & vbCrLf
        End If

        'Pomosni filteri - danok 
        If SoDanok = ("D") Then
            ' The tax line carries no trailing newline; every line appended after it starts with
            ' vbCrLf instead.
            FiltriSostav = FiltriSostav & modPrv.resOpisi.GetStrRob("p-sodanok").ToUpper.Trim
        Else
            FiltriSostav = FiltriSostav & modPrv.resOpisi.GetStrRob("p-bezdanok").ToUpper.Trim
        End If

        ' Maps the stock selection to the @KoiArt code: R non-zero, N negative, P positive, E
        ' exactly zero. Any other KojaKolic value keeps "S" and adds no summary line.
        If KojaKolic = KojaZaliha.NeNula Then
            NulaZal = "R"
            FiltriSostav = FiltriSostav & vbCrLf & modPrv.resOpisi.GetStrRob("n-zal_razl_nula")
        ElseIf KojaKolic = KojaZaliha.Negativni Then
            NulaZal = "N"
            FiltriSostav = FiltriSostav & vbCrLf & modPrv.resOpisi.GetStrRob("n-zal_neg")
        ElseIf KojaKolic = KojaZaliha.Pozitivni Then
            NulaZal = "P"
            FiltriSostav = FiltriSostav & vbCrLf & modPrv.resOpisi.GetStrRob("n-zal_poz")
        ElseIf KojaKolic = KojaZaliha.Nula Then
            NulaZal = "E"
            FiltriSostav = FiltriSostav & vbCrLf & modPrv.resOpisi.GetStrRob("n-zal_edn_nula")
        End If

        If wImeOper <> "" Then
            FiltriSostav = FiltriSostav & vbCrLf & modPrv.resOpisi.GetStrRob("operator") & wImeOper
        End If


        If Broj_Razl <> "" Then
            ' This label comes from resTek, while every other label in this method comes from
            ' resOpisi.
            FiltriSostav = FiltriSostav & vbCrLf & modPrv.resTek.GetStrRob("broj-razl") & ": " & Broj_Razl
        End If

        'Go vrakja parametarot i uslovot za selekcija 
        With cmdIzvest
            'za izvestajot
            .Connection = cn

            ' Uses the shared connection cn and the standard timeout from TekOpc; the command is
            ' only executed inside the dialog's PostTekRep.
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazivSP

            '****************************************************
            'Podigni go parametarot
            'SifOrgEd * String - SifOrgEd
            If SifOrgEd = "" Then
                ' An empty unit code becomes DBNull; otherwise the text goes through
                ' Konv.TxtVoInt16, so the procedure receives a number rather than the string.
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            End If

            '****************************************************
            'Podigni go parametarot
            'KoiOE * String - KoiOE
            If KoiOE = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
            End If

            '****************************************************
            'Podigni go parametarot
            'DatOd * Date - Datum_Od
            If DatOd <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            End If

            '****************************************************
            'Podigni go parametarot
            'DatDo * Date - Datum_Do
            If DatDo <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            End If

            '****************************************************
            'Podigni go parametarot
            'ArtikalOd * String - Sifra_Art_Od
            If ArtikalOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtikalOd))
            End If

            '****************************************************
            'Podigni go parametarot
            'ArtikalDo * String - Sifra_Art_Do
            If ArtikalDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtikalDo))
            End If

            '****************************************************
            'Podigni go parametarot
            'Komintent * String - Sifra_Kup
            If Komintent = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Komintent))
            End If


            '****************************************************
            'Podigni go parametarot
            'Podredeni * Tinyint - Podred
            If PodredProd = "" Then
                .Parameters.Add(New SqlParameter("@Podred", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Podred", PodredProd))
            End If

            '****************************************************
            'Podigni go parametarot
            'Grupa * String - Sifra_Gr
            If Grupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            End If

            '****************************************************
            'Podigni go parametarot
            'Podgrupa * String - Sifra_Podg
            If Podgrupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgrupa))
            End If

            '****************************************************
            'Podigni go parametarot
            'Lokacija * String - Lokacija
            If Lokacija = "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
            End If

            '****************************************************
            'Podigni go parametarot
            'ZgoMal * Tinyint - ZgolNam
            If Zgolem_Namal = "" Then
                .Parameters.Add(New SqlParameter("@ZgolNam", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@ZgolNam", Zgolem_Namal))
            End If

            '****************************************************
            'Podigni go parametarot
            'NulaZal * String - KoiArt
            .Parameters.Add(New SqlParameter("@KoiArt", NulaZal))
            '****************************************************
            'Podigni go parametarot
            'BrRazl * Int - BrRazl
            If Broj_Razl <> "" Then
                ' Unlike the other optional filters, @Broj_Razl is left out entirely when empty
                ' instead of being sent as DBNull.
                .Parameters.Add(New SqlParameter("@Broj_Razl", Konv.ObjVoInt(Broj_Razl)))
            End If

            ' Everything inside this block is sent only for the price-difference procedure; the
            ' retariffing call receives just the common parameters added above.
            If Pretar = DaNe.Ne Then
                '****************************************************
                'Podigni go parametarot
                'SoDanok * Bit - SoDanok
                .Parameters.Add(New SqlParameter("@SoDanok", SoDanok))

                '****************************************************
                'Podigni go parametarot
                'SifRazl * String - Sifra_Razl
                .Parameters.Add(New SqlParameter("@Sifra_Razl", SifRazl))

                '****************************************************
                'Podigni go parametarot
                'RazlStav * Bit - SoStavki
                If Podreduv = Podreduvanje.PoKonto OrElse Podreduv = Podreduvanje.PoDatNal Then
                    ' The PoKonto and PoDatNal layouts always get "D" here, even when Stavki is Ne
                    ' and RazlStav was set to "N". That "N" is only passed later through
                    ' dlgIzvest.Stavki.
                    .Parameters.Add(New SqlParameter("@SoStavki", "D"))
                Else
                    .Parameters.Add(New SqlParameter("@SoStavki", RazlStav))
                End If

                '****************************************************
                'Podigni go parametarot
                'KoiKup * Bit - VratiKup
                .Parameters.Add(New SqlParameter("@VratiKup", IIf(KoiKup = "", DBNull.Value, KoiKup)))
                '****************************************************
                'Podigni go parametarot
                'Sif_Oper * String - Sifra_Oper
                .Parameters.Add(New SqlParameter("@Sifra_Oper", IIf(wImeOper = "", DBNull.Value, "'" + wImeOper + "'")))

                '****************************************************
                'Podigni go parametarot
                'OrigDok * String - Orig_Dok
                If Orig_Dok <> "" Then
                    .Parameters.Add(New SqlParameter("@Orig_Dok", Orig_Dok))
                Else
                    .Parameters.Add(New SqlParameter("@Orig_Dok", DBNull.Value))
                End If

                '****************************************************
                'Podigni go parametarot
                'OrigBroj * String - OrigBroj
                If Orig_Broj <> "" Then
                    ' The same document number is sent as both the lower and the upper bound, so
                    ' the range selects exactly that one number.
                    .Parameters.Add(New SqlParameter("@Orig_Broj_Od", Orig_Broj))
                    .Parameters.Add(New SqlParameter("@Orig_Broj_Do", Orig_Broj))
                Else
                    .Parameters.Add(New SqlParameter("@Orig_Broj_Od", DBNull.Value))
                    .Parameters.Add(New SqlParameter("@Orig_Broj_Do", DBNull.Value))

                End If

                '****************************************************
                'Podigni go parametarot
                'wSifNal * Int - SifNal
                If SifNal <> "" Then
                    ' Order code and number are converted with Konv.ObjVoInt when present and sent
                    ' as DBNull when empty.
                    .Parameters.Add(New SqlParameter("@SIfra_Nal", Konv.ObjVoInt(SifNal)))
                Else
                    .Parameters.Add(New SqlParameter("@SIfra_Nal", DBNull.Value))
                End If

                '****************************************************
                'Podigni go parametarot
                'wBrNal * Int - BrNal
                If BrNal <> "" Then
                    .Parameters.Add(New SqlParameter("@Broj_nal", Konv.ObjVoInt(BrNal)))
                Else
                    .Parameters.Add(New SqlParameter("@Broj_nal", DBNull.Value))
                End If

            End If

        End With

        'izvestajot ke go vika SP
        dlgIzvest = New IzvPreglMater(ImeRep, NazivSP, NazivNaIzvestaj, FiltriPomosni, FiltriSostav)
        ' The dialog caption repeats the report title already passed to the constructor.
        dlgIzvest.Text = NazivNaIzvestaj

        'Na formata i se dodeluvaat vrednostite od odgovoren izvestaj i kriterium po koj se selektira (ke se koorisat vo PostTekRep()) 
        dlgIzvest.OutPutNa = EkranPrinter
        dlgIzvest.Orientacija = OrientIzvest
        ' Set before PostTekRep, so the dialog is told how to treat an empty result before the
        ' command runs.
        dlgIzvest.IzlezPriPrazen = True

        'Se proveruva ima li podatoci za pechatenje
        dlgIzvest.PostTekRep(cmdIzvest)


        'Ako nema podatoci za pechatenje, dijagnostirba deka ke se pojavi a pak ja vrakja kontrolata
        If dlgIzvest.PraznaTabela = rest Then
            ' PraznaTabela equal to rest (True) means no rows, so no further settings are applied
            ' and no form appears.
            Exit Sub
        End If

        '************************************
        'Dodeli promenlivi koi se koristat
        '************************************
        dlgIzvest.IzvRazlCeni(SoDanok, WhereRazl, PomosniFilteri, BrFra)

        'Ako imalo stavki se pecati i nivno
        If (Pretar = DaNe.Da) OrElse Podreduv = Podreduvanje.PoKonto OrElse Podreduv = Podreduvanje.PoDatNal Then
            ' dlgIzvest.Stavki is called only for retariffing and for the PoKonto/PoDatNal
            ' layouts, the cases where RazlStav was not already expressed through the layout
            ' choice.
            dlgIzvest.Stavki(RazlStav)
        End If

        ' Called after every dialog setting is applied; for output codes other than "E" or "G"
        ' nothing is shown after this call.
        dlgIzvest.Startuvaj()

        'Ako izlezot e Ekran ili Grafika, se prikazuva formata
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            dlgIzvest.Show()
        End If
    End Sub
    ''' <summary>
    ''' Lists price differences not yet posted through sp_NeazuriraniRazlCeni, with fewer filters
    ''' than IzvRazlCeni. Unlike IzvRazlCeni, it does not require a unit or unit group and does not
    ''' set Orientacija or IzlezPriPrazen. It also does not check PraznaTabela before Startuvaj.
    ''' </summary>
    Public Shared Sub PreglNeazurNivelacii(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal DatOd As String, _
    ByVal DatDo As String, ByVal SifRazl As String, ByVal Danok As DaNe, ByVal KoiOE As String)
        'Deklaracija na izvestajot
        Dim cmdIzvest As SqlCommand = New SqlCommand
        Dim dlgIzvest As IzvPreglMater
        Dim KritSelekcija As String 'Kriterium po koj se selektira i parameterot po koj se vrakja izvestajot
        Dim OrientIzvest As String 'Deklaracija na orientacijata
        Dim NazivNaIzvestaj, NazivSP, ImeRep As String
        Const sPrintOneSP As String = "sp_NeazuriraniRazlCeni"
        Dim FiltriPomosni, FiltriSostav, SoDanok As String
        NazivSP = sPrintOneSP
        ImeRep = "crNeazurRazlCeni"

        ' Passed to the Podigni lookups below; only their Boolean results are used.
        Dim g As Greski
        NazivNaIzvestaj = "PREGLED NA NEA@URIRANI RAZLIKI VO CENI"
        Dim BrFra As String

        FiltriPomosni = ""
        FiltriSostav = ""

        'Filter za danokot
        SoDanok = "D"
        ' SoDanok is also sent as @SoDanok; the summary line in FiltriSostav ends in vbCrLf.
        If Danok = DaNe.Ne Then
            SoDanok = "N"
            FiltriSostav = UCase(modPrv.resOpisi.GetStrRob("p-bezdanok")) & vbCrLf
        Else
            FiltriSostav = UCase(modPrv.resOpisi.GetStrRob("p-sodanok")) & vbCrLf
        End If

        ' The difference code is always appended, even when SifRazl is empty, after an extra blank
        ' line.
        FiltriSostav = FiltriSostav & vbCrLf & "[ifra: " & SifRazl

        'Da go dodadam filterot za datumot
        If DatOd <> "" Then
            ' The date line depends only on DatOd being set; DatDo is converted with
            ' Konv.ObjVoDate whatever its content.
            FiltriPomosni = "od " & Konv.ObjVoDate(DatOd) & " do " & Konv.ObjVoDate(DatDo)
        End If

        'Pomosni filteri - parametri od organizaciona edinica
        'SifOrgEd_Org - so sifra
        'ImeOrgED_Org - so ime
        If SifOrgEd <> "" Then 'Frla parametar na SP
            ' A unit name appears only when the lookup succeeds; each unit line is prefixed with
            ' vbCrLf, so it follows the date line.
            Dim cBOE As New BazaOrgEd
            With cBOE
                If .Podigni(SifOrgEd, PodigniOpcii.Postoecki, g) = True Then
                    FiltriPomosni = FiltriPomosni & vbCrLf & SifOrgEd & " " & .ImeOE
                End If
            End With
        End If

        If KoiOE <> "" Then 'Frla parametar na SP
            ' Unlike IzvRazlCeni, the unit group is looked up here and printed with its name when
            ' the lookup succeeds.
            Dim cBGrOrg As New BazaGrOrg
            With cBGrOrg
                If .Podigni(KoiOE, PodigniOpcii.Postoecki, g) = True Then
                    FiltriPomosni = FiltriPomosni & vbCrLf & KoiOE & " " & .ImeGrOrg
                End If
            End With
        End If

        'Go vrakja parametarot i uslovot za selekcija 
        With cmdIzvest
            'za izvestajot
            .Connection = cn

            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure

            .CommandText = NazivSP

            '****************************************************
            'Podigni go parametarot
            'SifRazl * String - Sifra_Razl
            .Parameters.Add(New SqlParameter("@Sifra_Razl", SifRazl))

            '****************************************************
            'Podigni go parametarot
            'SoDanok * Bit - SoDanok
            .Parameters.Add(New SqlParameter("@SoDanok", SoDanok))

            '****************************************************
            'Podigni go parametarot
            'SifOrgEd * String - SifOrgEd
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' As in IzvRazlCeni, the unit code is converted to Int16 with Konv.TxtVoInt16
                ' before being sent.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            End If


            '****************************************************
            'Podigni go parametarot
            'KoiOE * String - KoiOE
            If KoiOE = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
            End If
            '****************************************************
            'Podigni go parametarot
            'DatOd * Date - Datum_Od
            If DatOd <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            End If

            '****************************************************
            'Podigni go parametarot
            'DatDo * Date - Datum_Do
            If DatDo <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            End If

        End With

        'izvestajot ke go vika SP
        dlgIzvest = New IzvPreglMater(ImeRep, NazivSP, NazivNaIzvestaj, FiltriPomosni, FiltriSostav)
        dlgIzvest.Text = NazivNaIzvestaj

        'Na formata i se dodeluvaat vrednostite od odgovoren izvestaj i kriterium po koj se selektira (ke se koorisat vo PostTekRep()) 
        dlgIzvest.OutPutNa = EkranPrinter

        ' Runs with the dialog's default orientation and empty-result setting, since neither is
        ' assigned in this method.
        Call dlgIzvest.PostTekRep(cmdIzvest)

        ' Started whether or not PostTekRep found rows, because no PraznaTabela check comes before
        ' it.
        dlgIzvest.Startuvaj()

        'Ako izlezot e Ekran ili Grafika, se prikazuva formata
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            ' The form is shown only for screen ("E") or graphics ("G") output, as in IzvRazlCeni.
            dlgIzvest.Show()
        End If
    End Sub
#End Region

#End Region
End Class
