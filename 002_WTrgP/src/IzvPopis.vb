''' <summary>
''' Builds and launches a set of stored-procedure reports on the shared connection cn. Each public
''' Shared method picks a template name, a procedure name and a title, fills a fresh SqlCommand in
''' which empty text inputs mostly become DBNull, and hands it to a report form (IzvPreglOpst,
''' IzvPreglPopis or IzvPreglMater) through PostTekRep before calling Startuvaj; the form is shown
''' only when EkranPrinter is "E" or "G". Lista, Manjak, ArtVoPopis and Art take their header lines
''' from DajKoment, which collects looked-up names in the shared Koment array and lets PolniKoment
''' pack them four to a block into the shared sInfo array, so sInfo has to be read straight after
''' DajKoment returns. KusokVisok, Zaliha and SporPopisi also build a filter description array
''' through IzvPreglOpisi.PopolniOpisi and pass it as FlaOpisi, and StatusPopis supplies a warning
''' line that KusokVisok can put in its header.
''' </summary>
Public Class IzvPopis

#Region "Popolnuvanje Info i Komentari"

    ''' <summary>
    ''' Header blocks shared by every call. PolniKoment recreates it with five entries (0 to 4),
    ''' each holding up to four lines, and the report methods copy entries 0 to 3 into their header
    ''' variables right after DajKoment fills it.
    ''' </summary>
    Private Shared sInfo() As String
    ''' <summary>
    ''' Working list of single header lines shared by every call. DajKoment resizes it to fifteen
    ''' slots and fills only slots 0 to 7, and PolniKoment cuts any entry longer than 60 characters
    ''' in place.
    ''' </summary>
    Private Shared Koment() As String

#End Region

    ''' <summary>
    ''' Runs sp_PregledPopis with the standard timeout and passes two empty header texts, so the
    ''' report carries only its title. Lista and the other popis reports use TimeOutGolem instead.
    ''' </summary>
    Public Shared Sub PregPopisi(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal DatOd As String)

        Dim Params As New SqlClient.SqlCommand
        Dim Rep As IzvPreglOpst
        Dim ImeRep As String
        Dim ImeProc As String
        Dim NaslovRep As String
        Dim Ddo As String

        ImeRep = "crPrPopis"
        ImeProc = "sp_PregledPopis"
        NaslovRep = "PREGLED NA POPISI"

        With Params
            .Connection = cn
            .CommandTimeout = TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = ImeProc

            ' A code that Konv.TxtVoInt turns into 0, such as "0", is sent as NULL, so zero never
            ' selects a unit. Any other code is sent as the 16-bit value from Konv.TxtVoInt16.
            If (Konv.TxtVoInt(SifOrgEd)) = 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            End If

            ' An empty DatOd becomes NULL. Otherwise CDate parses it, and text that is not a date
            ' throws InvalidCastException before any report is created.
            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum", CDate(DatOd)))
            End If

        End With

        ' IzvPreglOpst gets the template name, the procedure name and the title, and the two
        ' trailing empty strings are its header texts.
        Rep = New IzvPreglOpst(ImeRep, ImeProc, NaslovRep, "", "")
        Rep.Text = NaslovRep
        Rep.OutPutNa = EkranPrinter
        ' The command goes to the report only after all parameters are added, and Startuvaj comes
        ' after PostTekRep. Every method in this class keeps that order.
        Rep.PostTekRep(Params)
        Rep.Startuvaj()

        ' For any EkranPrinter value other than "E" or "G", Startuvaj still runs but Show is never
        ' called. The same test closes every method here.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If

    End Sub

    ''' <summary>
    ''' Lista is the only caller that passes DatDo to DajKoment, so its date header line can read as
    ''' a range. For example, DatOd and DatDo both given produce Konv.DateTimeVoDat(DatOd) &amp; "
    ''' do " &amp; Konv.DateTimeVoDat(DatDo).
    ''' </summary>
    Public Shared Sub Lista(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal DatOd As String, ByVal DatDo As String)

        Dim Params As New SqlClient.SqlCommand
        Dim Rep As IzvPreglPopis
        Dim ImeRep As String
        Dim ImeProc As String
        Dim NaslovRep As String
        Dim Ddo As String
        Dim Prv As String = "", Vtor As String = "", Treta As String = "", Cetvrta As String = ""

        ImeRep = "crListaPopis"
        ImeProc = "sp_Pregled_LPopis"
        NaslovRep = "LISTA NA POPISNI LISTI"
        ' DajKoment rewrites the shared Koment and sInfo arrays on every call, so the blocks are
        ' copied out at once. Only Prv and Vtor, the first two blocks, reach the report.
        DajKoment(SifOrgEd, DatOd, DatDo)
        Prv = sInfo(0)
        Vtor = sInfo(1)
        Treta = sInfo(2)
        Cetvrta = sInfo(3)

        With Params
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = ImeProc

            If (Konv.TxtVoInt(SifOrgEd)) = 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            End If

            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum", CDate(DatOd)))
            End If

            ' @Datum_Do follows the same rule as @Datum: empty text is sent as NULL, and anything
            ' else must parse with CDate.
            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", CDate(DatDo)))
            End If

        End With

        ' DajKoment fills at most eight lines (slots 0 to 7), and PolniKoment packs four to a
        ' block, so Prv and Vtor always hold every header line it produced.
        Rep = New IzvPreglPopis(ImeRep, ImeProc, NaslovRep, Prv, Vtor)
        Rep.Text = NaslovRep
        Rep.OutPutNa = EkranPrinter
        Rep.PostTekRep(Params)
        Rep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If

    End Sub

    Public Shared Sub Manjak(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal DatOd As String)

        Dim Params As New SqlClient.SqlCommand
        Dim Rep As IzvPreglPopis
        Dim ImeRep As String
        Dim ImeProc As String
        Dim NaslovRep As String
        Dim Ddo As String
        Dim Prv As String = "", Vtor As String = "", Treta As String = "", Cetvrta As String = ""

        ImeRep = "crManjak"
        ImeProc = "sp_SumPreglRazlPopis"
        NaslovRep = "PREGLED NA KUSOK/VI[OK PO SKALA NA CENI"
        ' Without DatDo, slot 1 of Koment holds only the formatted DatOd.
        DajKoment(SifOrgEd, DatOd)
        Prv = sInfo(0)
        Vtor = sInfo(1)
        Treta = sInfo(2)
        Cetvrta = sInfo(3)

        With Params
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = ImeProc

            If (Konv.TxtVoInt(SifOrgEd)) = 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            End If

            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum", CDate(DatOd)))
            End If

        End With

        Rep = New IzvPreglPopis(ImeRep, ImeProc, NaslovRep, Prv, Vtor)
        Rep.Text = NaslovRep
        Rep.OutPutNa = EkranPrinter
        Rep.PostTekRep(Params)
        Rep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If

    End Sub

    ''' <summary>
    ''' Adds an article filter to the single-date popis query. The header comes from DajKoment as in
    ''' Manjak.
    ''' </summary>
    Public Shared Sub ArtVoPopis(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal DatOd As String, ByVal Art As String)

        Dim Params As New SqlClient.SqlCommand
        Dim Rep As IzvPreglPopis
        Dim ImeRep As String
        Dim ImeProc As String
        Dim NaslovRep As String
        Dim Ddo As String
        Dim Prv As String = "", Vtor As String = "", Treta As String = "", Cetvrta As String = ""

        ImeRep = "crArtVoPopis"
        ImeProc = "sp_Art_VoPopis"
        NaslovRep = "KARTICA NA ARTIKL PO POPISNI LISTI"
        DajKoment(SifOrgEd, DatOd)
        Prv = sInfo(0)
        Vtor = sInfo(1)
        Treta = sInfo(2)
        Cetvrta = sInfo(3)

        With Params
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = ImeProc

            If (Konv.TxtVoInt(SifOrgEd)) = 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            End If

            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum", CDate(DatOd)))
            End If

            ' The article code is sent as text without conversion, and as NULL when empty.
            If Art = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", Art))
            End If

        End With

        Rep = New IzvPreglPopis(ImeRep, ImeProc, NaslovRep, Prv, Vtor)
        Rep.Text = NaslovRep
        Rep.OutPutNa = EkranPrinter
        Rep.PostTekRep(Params)
        Rep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If

    End Sub

    ''' <summary>
    ''' Shows one popis list, optionally with prices and summed quantities. Besides the shared
    ''' steps, it sets orientation "P" and configures the report through Art, TekstDolu12 and
    ''' Prikazi before Startuvaj.
    ''' </summary>
    Public Shared Sub Art(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal DatOd As String, ByVal BrLista As String, ByVal Ceni As DaNe, ByVal TekstDolu1 As String, ByVal TekstDolu2 As String, ByVal ZbirnoKolic As DaNe)

        Dim Params As New SqlClient.SqlCommand
        Dim Rep As IzvPreglPopis
        Dim ImeRep As String
        Dim ImeProc As String
        Dim NaslovRep As String
        Dim Ddo As String
        Dim Prv As String = "", Vtor As String = "", Orient As String = "S", _
            SoCeni As String = "D", lFakt As String, Flte As String = "P"
        Dim Treta As String = "", Cetvrta As String = ""

        Dim ST As String


        ImeRep = "crArtPopis"
        ImeProc = "sp_Pregled_LPopisArt"
        NaslovRep = "PREGLED NA POPISNA LISTA BR "
        ' ST is B when TekParam.DaliPelveLin is D, and empty otherwise. It goes to Prikazi.
        ST = Konv.ObjVoStr(IIf(TekParam.DaliPelveLin = "D", "B", ""))

        DajKoment(SifOrgEd, DatOd)
        Prv = sInfo(0)
        Vtor = sInfo(1)
        Treta = sInfo(2)
        Cetvrta = sInfo(3)

        ' DaNe.Da maps to "D" and any other value to "N". The same letter goes both to @SoCeni and
        ' to Rep.Art, so the query and the layout agree.
        If (Ceni = DaNe.Da) Then
            SoCeni = "D"
        Else
            SoCeni = "N"
        End If

        With Params
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ImeProc
            If (Konv.TxtVoInt(SifOrgEd)) = 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            End If
            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum", CDate(DatOd)))
            End If
            ' A list number that Konv.TxtVoInt turns into 0 is sent as NULL. Any other number is
            ' sent as a 16-bit value, just like the unit code above.
            If (Konv.TxtVoInt(BrLista)) = 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@BrojLista", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@BrojLista", Konv.TxtVoInt16(BrLista)))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@SoCeni", SoCeni))

            ' @ZbirKolic is added only for DaNe.Da. Otherwise it is left out of the call entirely
            ' rather than being sent as "N".
            If ZbirnoKolic = DaNe.Da Then
                .Parameters.Add(New SqlClient.SqlParameter("@ZbirKolic", "D"))
            End If

        End With

        Rep = New IzvPreglPopis(ImeRep, ImeProc, NaslovRep, Prv, Vtor)
        Rep.Text = NaslovRep
        Rep.OutPutNa = EkranPrinter
        ' Flte keeps its initial "P". Orientacija is set before PostTekRep, the order every method
        ' that sets it follows.
        Rep.Orientacija = Flte
        Rep.PostTekRep(Params)
        ' The report-specific setters run between PostTekRep and Startuvaj: SoCeni goes to Art,
        ' the two footer texts go to TekstDolu12, and ST goes to Prikazi.
        Rep.Art(SoCeni)
        Rep.TekstDolu12(TekstDolu1, TekstDolu2)
        Rep.Prikazi(ST)
        Rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If

    End Sub

#Region "Nov_Kusok_Visok_Popis"

    ''' <summary>
    ''' Stavki chooses the variant. With DaNe.Da the report reads sp_Pregled_RPopis itself, using
    ''' the full filter set and layout letters passed to KusVis. With DaNe.Ne, sp_Sum_RPopis runs
    ''' here, its four decimal outputs are read, and the report is created with an empty procedure
    ''' name and gets the totals through ArtBezSt.
    ''' </summary>
    Public Shared Sub KusokVisok(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal DatOd As String, _
        ByVal Ceni As DaNe, ByVal KusokVisok As String, ByVal Stavki As DaNe, ByVal Podr As PodreduvanjeKomerc, _
        ByVal CenaSoDanok As DaNe, ByVal Konto As String, ByVal GOrgEd As String, ByVal DatDo As String, _
        ByVal PrikIznosi As DaNe, ByVal sKojaCena As KojaCena, ByVal ArtOd As String, ByVal ArtDo As String, _
        ByVal Gr As String, ByVal Podg As String, ByVal Brand As String, ByVal Lok As String, _
        ByVal KF_Lok As DaNe, ByVal PrikPodg As DaNe, ByVal PrikGr As DaNe, _
        ByVal Dob As String, ByVal KF_Dob As DaNe, ByVal GrpPoArt As DaNe, _
        ByVal TekstDolu1 As String, ByVal TekstDolu2 As String, ByVal Kontr As DaNe, ByVal ZakIzgl As DaNe, ByVal PoStilovi As DaNe)

        Dim Params As New SqlClient.SqlCommand
        Dim Rep As IzvPreglPopis
        Dim RepOpisi As IzvPreglOpisi

        Dim ImeRep As String
        Dim ImeProc As String
        Dim NaslovRep As String
        Dim Prv As String, Vtor As String
        Dim FOpisi() As String

        Dim Treta As String = "", Cetvrta As String = ""
        Dim Prika As String = "P", Cen As String = "D", CSDanok As String = "D", _
            kv As String = "S", Stavk As String = "D", _
            flBezSt As String = "N", flGrup As String = "K", BrSmet As String = "K", PrKF_Lok As String = "N", _
            PrKF_Dob As String = "N", PrKFGr As String = "N", GrpArt As String = "N", PodrLokac As String = "X"
        Dim BezKontr As String = "K", VrPopis As Decimal, VrZaliha As Decimal, _
            VrKusok As Decimal, VrVisok As Decimal, DatOpis As String

        ImeRep = "crKusokVisokPopis"
        ImeProc = "sp_Pregled_RPopis"
        ' The title comes from the resource key "rt-kusokvisok" and is replaced only in the
        ' ZakIzgl layout below.
        NaslovRep = modPrv.resOpisi.GetStrRob("rt-kusokvisok")
        ' DatOd must convert to a date here, because StatusPopis parses it with
        ' Convert.ToDateTime. DatOpis starts as the warning text or an empty string.
        DatOpis = StatusPopis(SifOrgEd, DatOd)

        Treta = ""
        Cetvrta = ""

        ' Template choice. Stavki Da with ZakIzgl Da gives crKusokVisokPopisZak in landscape "L"
        ' with a fixed title. Stavki Da alone gives crKusokVisokPopis. Stavki Ne gives
        ' crKusokVisokPopisBezSt with the summary procedure.
        If Stavki = DaNe.Da Then
            If ZakIzgl = DaNe.Da Then
                ImeRep = "crKusokVisokPopisZak"
                Prika = "L"
                NaslovRep = "POPIS NA STOKI I MATERIJALI"
            Else
                ImeRep = "crKusokVisokPopis"
            End If
            ImeProc = "sp_Pregled_RPopis"
            ' PrikIznosi affects only the detailed variant: DaNe.Ne turns Stavk to "N", which
            ' later reaches KusVis.
            If PrikIznosi = DaNe.Ne Then
                Stavk = "N"
            End If
        Else
            ImeRep = "crKusokVisokPopisBezSt"
            ImeProc = "sp_Sum_RPopis"
        End If


        ' BrSmet is sent as @KojaCena: NNabCena gives "P", NabCena gives "N", and any other
        ' KojaCena keeps "K". Treta starts with the matching resource label.
        If sKojaCena = KojaCena.NNabCena Then
            BrSmet = "P"
            Treta += modPrv.resOpisi.GetStrRob("poslnabcena")
        ElseIf sKojaCena = KojaCena.NabCena Then
            BrSmet = "N"
            Treta += modPrv.resOpisi.GetStrRob("p-tekproscena")
        Else
            Treta += modPrv.resOpisi.GetStrRob("p-katcena")
        End If

        ' The second line of Treta is the date. The ZakIzgl layout shows only DatOd, even when
        ' DatDo differs. Otherwise, when DatOd differs from DatDo, the line reads p-od text,
        ' DatOd, p-do text, DatDo. Equal dates give the single date.
        If Stavki = DaNe.Da AndAlso ZakIzgl = DaNe.Da Then
            Treta += VbCrLf + Konv.DateTimeVoDat(DatOd)
        ElseIf DatOd <> DatDo Then
            Treta += VbCrLf + modPrv.resOpisi.GetStrRob("p-od") + Konv.DateTimeVoDat(DatOd) + _
                modPrv.resOpisi.GetStrRob("p-do") + Konv.DateTimeVoDat(DatDo)
        Else
            Treta += VbCrLf + Konv.DateTimeVoDat(DatOd)
        End If

        ' A supplier filter replaces the StatusPopis text in DatOpis with the supplier code behind
        ' one of two resource prefixes, chosen by KF_Dob.
        If Dob <> "" Then
            If KF_Dob = DaNe.Da Then
                DatOpis = modPrv.resOpisi.GetStrRob("p-bezdob") + Dob
            Else
                DatOpis = modPrv.resOpisi.GetStrRob("p-dob") + Dob
            End If
        End If
        If Ceni = DaNe.Ne Then
            Cen = "N"
        End If
        If CenaSoDanok = DaNe.Ne Then
            CSDanok = "N"
        End If
        If KF_Lok = DaNe.Da Then
            PrKF_Lok = "D"
        End If
        If KF_Dob = DaNe.Da Then
            PrKF_Dob = "D"
        End If
        ' PrKFGr encodes the two display flags: subgroup only gives "D", both give "Z", group only
        ' gives "G", and neither keeps "N".
        If PrikPodg = DaNe.Da AndAlso PrikGr = DaNe.Ne Then
            PrKFGr = "D"
        ElseIf PrikPodg = DaNe.Da AndAlso PrikGr = DaNe.Da Then
            PrKFGr = "Z"
        ElseIf PrikPodg = DaNe.Ne AndAlso PrikGr = DaNe.Da Then
            PrKFGr = "G"
        End If

        If GrpPoArt = DaNe.Da Then
            GrpArt = "D"
        End If

        ' kv is the sort letter handed to KusVis: PoSifra gives "S", PoIme gives "I", and any
        ' other PodreduvanjeKomerc value gives "V".
        If Podr = PodreduvanjeKomerc.PoSifra Then
            kv = "S"
        ElseIf Podr = PodreduvanjeKomerc.PoIme Then
            kv = "I"
        Else
            kv = "V"
        End If

        ' This test comes after the Stavki branch, so PoStilovi replaces the template in every
        ' variant, including ZakIzgl and the summary one.
        If PoStilovi = DaNe.Da Then
            ImeRep = "crKusokVisokPopisStil"
        End If

        With Params
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = ImeProc

            ' Here the unit code is tested for empty text and converted with Konv.ObjVoInt,
            ' whereas the earlier single-popis methods use TxtVoInt and TxtVoInt16.
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
            End If

            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum", CDate(DatOd)))
            End If

            If ArtOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art_Od", ArtOd))
            End If
            If ArtDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art_Do", ArtDo))
            End If

            If Gr = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Gr))
            End If

            If Podg = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podg))
            End If

            ' Brand goes to @Sifra_Drg as an integer. The article range, group, subgroup, konto,
            ' location and supplier codes are sent as text.
            If Brand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg", Konv.ObjVoInt(Brand)))
            End If

            If Konto = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Konto", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Konto", Konto))
            End If

            If Lok = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lok))
            End If

            ' @KFLokacija and @KFDobav are always sent as "D" or "N", even when the matching
            ' location or supplier code is empty.
            .Parameters.Add(New SqlClient.SqlParameter("@KFLokacija", PrKF_Lok))

            If Dob = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Dobav", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Dobav", Dob))
            End If

            .Parameters.Add(New SqlClient.SqlParameter("@KFDobav", PrKF_Dob))

            ' Only the detailed call gets these parameters. @SoZbBrend is fixed at "N",
            ' @KusokVisok passes the caller's text unchanged, and @Datum_Do is converted with
            ' Konv.ObjVoDate(DatDo) with no empty-text branch.
            If Stavki = DaNe.Da Then
                If Kontr = DaNe.Da Then
                    .Parameters.Add(New SqlClient.SqlParameter("@BezKontr", "D"))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@BezKontr", "N"))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@SoZbBrend", "N"))
                .Parameters.Add(New SqlClient.SqlParameter("@KusokVisok", KusokVisok))
                If GOrgEd = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Grupa_OrgEd", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Grupa_OrgEd", GOrgEd))
                End If

                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Konv.ObjVoDate(DatDo)))
                .Parameters.Add(New SqlClient.SqlParameter("@CenaSoDanok", CSDanok))
                .Parameters.Add(New SqlClient.SqlParameter("@KojaCena", BrSmet))

            ElseIf Stavki = DaNe.Ne Then

                ' The summary call adds four decimal output parameters with scale 2, each seeded
                ' with 0. The filter inputs above are shared with the detailed branch.
                .Parameters.Add(New SqlClient.SqlParameter("@VrPopis", SqlDbType.Decimal))
                .Parameters("@VrPopis").Value = 0
                .Parameters("@VrPopis").Scale = 2
                .Parameters("@VrPopis").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlClient.SqlParameter("@VrZaliha", SqlDbType.Decimal))
                .Parameters("@VrZaliha").Value = 0
                .Parameters("@VrZaliha").Scale = 2
                .Parameters("@VrZaliha").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlClient.SqlParameter("@VrKusok", SqlDbType.Decimal))
                .Parameters("@VrKusok").Value = 0
                .Parameters("@VrKusok").Scale = 2
                .Parameters("@VrKusok").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlClient.SqlParameter("@VrVisok", SqlDbType.Decimal))
                .Parameters("@VrVisok").Value = 0
                .Parameters("@VrVisok").Scale = 2
                .Parameters("@VrVisok").Direction = ParameterDirection.Output

                ' The summary procedure runs here, synchronously, before the report object exists.
                ' A NULL output becomes 0, so ArtBezSt always receives four numbers.
                .ExecuteNonQuery()
                If .Parameters("@VrPopis").Value IsNot DBNull.Value Then
                    VrPopis = Convert.ToDecimal(.Parameters("@VrPopis").Value)
                Else
                    VrPopis = 0
                End If
                If .Parameters("@VrZaliha").Value IsNot DBNull.Value Then
                    VrZaliha = Convert.ToDecimal(.Parameters("@VrZaliha").Value)
                Else
                    VrZaliha = 0
                End If
                If .Parameters("@VrKusok").Value IsNot DBNull.Value Then
                    VrKusok = Convert.ToDecimal(.Parameters("@VrKusok").Value)
                Else
                    VrKusok = 0
                End If
                If .Parameters("@VrVisok").Value IsNot DBNull.Value Then
                    VrVisok = Convert.ToDecimal(.Parameters("@VrVisok").Value)
                Else
                    VrVisok = 0
                End If
            End If
        End With

        ' Once the totals are read, the procedure name is cleared, so the summary report is
        ' created with an empty ImeProc and gets its figures through ArtBezSt.
        If Stavki = DaNe.Ne Then
            ImeProc = ""
        End If


        ' The header texts here are Treta (price label and dates) and DatOpis (status or supplier
        ' text). This method does not use the sInfo path.
        Rep = New IzvPreglPopis(ImeRep, ImeProc, NaslovRep, Treta, DatOpis)

        Rep.ImaFlaOpisi = True
        RepOpisi = New IzvPreglOpisi()
        ' Arguments are positional, so adding or dropping a comma shifts every later value into
        ' another parameter. Only SifOrgEd, GOrgEd, ArtOd, ArtDo, Gr, Podg, Brand, Lok and KF_Lok
        ' carry caller data, and FOpisi, passed last, is then given to the report as FlaOpisi.
        RepOpisi.PopolniOpisi(SifOrgEd, GOrgEd, , , , , , , , , , ArtOd, ArtDo, , DaNe.Ne, , _
            DaNe.Ne, , DaNe.Ne, , DaNe.Ne, , Gr, DaNe.Ne, , Podg, DaNe.Ne, , , DaNe.Ne, , , , , , , , Brand, DaNe.Ne, , , _
            DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , Lok, KF_Lok, _
            , DaNe.Ne, , DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
            , , , , , , , , , , , , , DaNe.Ne, , FOpisi)
        Rep.FlaOpisi = FOpisi

        Rep.Text = NaslovRep
        Rep.OutPutNa = EkranPrinter
        Rep.Orientacija = Prika
        Rep.PostTekRep(Params)
        ' The detailed variant passes the price, sort, tax, amount, group-display and
        ' article-grouping letters to KusVis. The summary variant passes the four totals read
        ' above to ArtBezSt.
        If Stavki = DaNe.Da Then
            Rep.KusVis(Cen, kv, CSDanok, Stavk, PrKFGr, GrpArt)
        Else
            Rep.ArtBezSt(VrPopis, VrZaliha, VrKusok, VrVisok)
        End If
        Rep.TekstDolu12(TekstDolu1, TekstDolu2)
        Rep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If

    End Sub

#End Region

    Public Shared Sub Zaliha(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal DatOd As String, _
      ByVal Ceni As DaNe, ByVal CenaSoDanok As DaNe, ByVal Konto As String, ByVal GOrgEd As String, ByVal DatDo As String, _
      ByVal sKojaCena As KojaCena, ByVal Lok As String, _
      ByVal KF_Lok As DaNe, _
      ByVal Dob As String, ByVal KF_Dob As DaNe, ByVal SoStavki As DaNe, _
      ByVal TekstDolu1 As String, ByVal TekstDolu2 As String, ByVal GrpBy As GrupirajPo, ByVal PoStilovi As DaNe)

        Dim Params As New SqlClient.SqlCommand
        Dim Rep As IzvPreglPopis
        Dim RepOpisi As IzvPreglOpisi

        Dim ImeRep As String
        Dim ImeProc As String
        Dim NaslovRep As String
        Dim Prv As String, Vtor As String
        Dim FOpisi() As String

        Dim Treta As String = "", Cetvrta As String = ""

        Dim Prika As String = "P", Cen As String = "D", CSDanok As String = "D", _
            kv As String = "S", Stavk As String = "D", _
            flBezSt As String = "N", flGrup As String = "K", BrSmet As String = "K", PrKF_Lok As String = "N", _
            PrKF_Dob As String = "N", DatOpis As String, rek As String = "D", PoGrPL As String = "X"

        ImeRep = "crZalihaPopis"
        ImeProc = "sp_Pregled_RPopis"
        NaslovRep = "ZALIHA PO ZADADEN POPIS"
        kv = "S"
        DatOpis = StatusPopis(SifOrgEd, DatOd)

        If PoStilovi = DaNe.Da Then
            ImeRep = "crZalihaPopisStil"
        End If

        ' Sets BrSmet as KusokVisok does ("P", "N", or "K" for other values), but Treta gets fixed
        ' texts here and stays empty for any other KojaCena.
        If sKojaCena = KojaCena.NNabCena Then
            BrSmet = "P"
            Treta += "Tekovna prose~na nabavna cena"
        ElseIf sKojaCena = KojaCena.NabCena Then
            BrSmet = "N"
            Treta += "Posledna nabavna cena"
        End If

        ' DatOpis ends as the date text. For example, differing dates give "od " + DatOd + " do "
        ' + DatDo, each formatted by Konv.DateTimeVoDat, and equal dates give only the formatted
        ' DatOd.
        If DatOd <> DatDo Then
            DatOpis = "od " + Konv.DateTimeVoDat(DatOd) + " do " + Konv.DateTimeVoDat(DatDo)
        Else
            DatOpis = Konv.DateTimeVoDat(DatOd)
        End If
        If Ceni = DaNe.Ne Then
            Cen = "N"
        End If
        If CenaSoDanok = DaNe.Ne Then
            CSDanok = "N"
        End If
        If KF_Lok = DaNe.Da Then
            PrKF_Lok = "D"
        End If
        If KF_Dob = DaNe.Da Then
            PrKF_Dob = "D"
        End If
        ' rek becomes "N" only when SoStavki is DaNe.Ne and otherwise stays "D". It reaches the
        ' layout through Rep.Zaliha.
        If SoStavki = DaNe.Ne Then
            rek = "N"
        End If

        ' PoGrPL is "G" for PoGrupa and "P" for PoPodgrupa, and any other GrupirajPo value keeps
        ' "X".
        If GrpBy = GrupirajPo.PoGrupa Then
            PoGrPL = "G"
        ElseIf GrpBy = GrupirajPo.PoPodgrupa Then
            PoGrPL = "P"
        End If

        With Params
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = ImeProc

            If SifOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
            End If

            If GOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Grupa_OrgEd", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Grupa_OrgEd", GOrgEd))
            End If

            ' @Datum_Do is sent on every call through Konv.ObjVoDate, without an empty-text
            ' branch.
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Konv.ObjVoDate(DatDo)))

            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum", CDate(DatOd)))
            End If

            ' The stock view always sends NULL for @KusokVisok, so the procedure gets no shortage
            ' or surplus selector.
            .Parameters.Add(New SqlClient.SqlParameter("@KusokVisok", DBNull.Value))

            .Parameters.Add(New SqlClient.SqlParameter("@CenaSoDanok", CSDanok))
            .Parameters.Add(New SqlClient.SqlParameter("@KojaCena", BrSmet))

            If Lok = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lok))
            End If
            If Konto = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Konto", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Konto", Konto))
            End If

            .Parameters.Add(New SqlClient.SqlParameter("@KFLokacija", PrKF_Lok))

            If Dob = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Dobav", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Dobav", Dob))
            End If

            .Parameters.Add(New SqlClient.SqlParameter("@KFDobav", PrKF_Dob))

        End With

        Rep = New IzvPreglPopis(ImeRep, ImeProc, NaslovRep, Treta, DatOpis)

        Rep.ImaFlaOpisi = True
        RepOpisi = New IzvPreglOpisi()
        ' The positional call matches KusokVisok's, except that the article, group, subgroup and
        ' brand slots stay empty and CSDanok is passed near the end.
        RepOpisi.PopolniOpisi(SifOrgEd, GOrgEd, , , , , , , , , , , , , DaNe.Ne, , _
            DaNe.Ne, , DaNe.Ne, , DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , , , , , , , , DaNe.Ne, , , _
            DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , Lok, KF_Lok, _
            , DaNe.Ne, , DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
            , , , , , , , , , , , CSDanok, , DaNe.Ne, , FOpisi)
        Rep.FlaOpisi = FOpisi
        Rep.Text = NaslovRep
        Rep.OutPutNa = EkranPrinter
        Rep.Orientacija = Prika
        Rep.PostTekRep(Params)

        ' Cen, CSDanok, rek and PoGrPL go to the layout after PostTekRep and before the footer
        ' texts are set.
        Rep.Zaliha(Cen, CSDanok, rek, PoGrPL)

        Rep.TekstDolu12(TekstDolu1, TekstDolu2)
        ' Zaliha is the only method that calls Startuvaj with an argument, "zal".
        Rep.Startuvaj("zal")

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If

    End Sub

#Region "Sporedba Popisi"

    ''' <summary>
    ''' Compares popisi over a date range for the units given by SifOrgEd and KoiOE, with article,
    ''' group, brand and five ADrugo filters. When KusokVisok is Da, it switches to a landscape
    ''' layout keyed by PopisID.
    ''' </summary>
    Public Shared Sub SporPopisi(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOE As String, ByVal DatOd As String, ByVal DatDo As String, _
       ByVal ArtOd As String, ByVal ArtDo As String, ByVal Podg As String, ByVal Gr As String, ByVal ADrugo1 As String, ByVal ADrugo2 As String, _
       ByVal ADrugo3 As String, ByVal ADrugo4 As String, ByVal ADrugo5 As String, ByVal Brand As String, ByVal Dob As String, _
       ByVal PopisID As String, ByVal KusokVisok As DaNe)

        Dim Params As New SqlClient.SqlCommand
        Dim Rep As IzvPreglPopis
        Dim RepOpisi As IzvPreglOpisi

        Dim ImeRep As String
        Dim ImeProc As String
        Dim NaslovRep As String
        Dim Prv As String, Vtor As String
        Dim FOpisi() As String

        Dim Treta As String = "", Cetvrta As String = ""
        Dim Orient As String = "P", Prik As String

        ImeRep = "crSporPopisi"
        ImeProc = "sp_PopisiSporedba"
        NaslovRep = "SPOREDBA NA POPISI"
        Prv = ""
        Vtor = ""
        Prik = "P"

        ' KusokVisok Da swaps the template and the title, sets orientation "L", and adds @PopisID
        ' as the first parameter below.
        If KusokVisok = DaNe.Da Then
            ImeRep = "crSporKusokVisok"
            NaslovRep = "PREGLED NA KUSOK/VI[OK PO GRUPA NA POPISI"
            Prik = "L"
        End If

        ' Prv is the only header text. Differing dates give "popisi od " + DatOd + " do " + DatDo,
        ' equal ones give "datum " + DatOd, and Vtor stays empty.
        If DatOd <> DatDo Then
            Prv = "popisi od " + Konv.DateTimeVoDat(DatOd) + " do " + Konv.DateTimeVoDat(DatDo)
        Else
            Prv = "datum " + Konv.DateTimeVoDat(DatOd)
        End If

        With Params
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = ImeProc

            ' @PopisID is sent only in KusokVisok mode, as NULL when empty. The plain comparison
            ' leaves it out of the call.
            If KusokVisok = DaNe.Da Then
                If PopisID = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@PopisID", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@PopisID", PopisID))
                End If
            End If

            If SifOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
            End If

            If KoiOE = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", KoiOE))
            End If

            ' The start date goes to @Datum_Od here, not to @Datum as in the single-popis reports.
            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", CDate(DatOd)))
            End If

            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", CDate(DatDo)))
            End If

            If ArtOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art_Od", ArtOd))
            End If

            If ArtDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art_Do", ArtDo))
            End If

            If Gr = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Gr))
            End If

            If Podg = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podg))
            End If

            If Brand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg", Konv.ObjVoInt(Brand)))
            End If

            ' Each of the five ADrugo codes is sent as an integer from Konv.ObjVoInt, or as NULL
            ' when empty.
            If ADrugo1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@ADrugo1", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@ADrugo1", Konv.ObjVoInt(ADrugo1)))
            End If

            If ADrugo2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@ADrugo2", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@ADrugo2", Konv.ObjVoInt(ADrugo2)))
            End If

            If ADrugo3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@ADrugo3", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@ADrugo3", Konv.ObjVoInt(ADrugo3)))
            End If

            If ADrugo4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@ADrugo4", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@ADrugo4", Konv.ObjVoInt(ADrugo4)))
            End If

            If ADrugo5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@ADrugo5", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@ADrugo5", Konv.ObjVoInt(ADrugo5)))
            End If

        End With

        Rep = New IzvPreglPopis(ImeRep, ImeProc, NaslovRep, Prv, Vtor)

        Rep.ImaFlaOpisi = True
        RepOpisi = New IzvPreglOpisi()
        ' PopolniOpisi gets KoiOE in the third slot and each ADrugo code followed by DaNe.Ne. The
        ' resulting FOpisi becomes the report's FlaOpisi.
        RepOpisi.PopolniOpisi(SifOrgEd, , KoiOE, , , , , , , , , ArtOd, ArtDo, , DaNe.Ne, , _
            DaNe.Ne, , DaNe.Ne, , DaNe.Ne, , Gr, DaNe.Ne, , Podg, DaNe.Ne, , , DaNe.Ne, , , , , , , , Brand, DaNe.Ne, , , _
            DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, _
            , DaNe.Ne, , DaNe.Ne, , , DaNe.Ne, , ADrugo1, DaNe.Ne, , ADrugo2, DaNe.Ne, , ADrugo3, DaNe.Ne, , ADrugo4, DaNe.Ne, , ADrugo5, DaNe.Ne, , , _
            DaNe.Ne, , , DaNe.Ne, , , , , , , , , , , , , , DaNe.Ne, , FOpisi)
        Rep.FlaOpisi = FOpisi
        Rep.Text = NaslovRep
        Rep.OutPutNa = EkranPrinter
        Rep.Orientacija = Prik
        Rep.PostTekRep(Params)
        Rep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If

    End Sub

    Public Shared Sub SporPopisiA(ByVal EkranPrinter As String, ByVal DatOd As String)

        Dim Params As New SqlClient.SqlCommand
        Dim Rep As IzvPreglPopis
        Dim ImeRep As String
        Dim ImeProc As String
        Dim NaslovRep As String
        Dim Prv As String = "", Vtor As String = ""

        Dim Treta As String = "", Cetvrta As String = "", Prik As String = "L"

        ImeRep = "crSporPopisiAl"
        ImeProc = "sp_Popis_PovekeOe"
        NaslovRep = "SPOREDBA NA POPISI NA  " + Konv.DateTimeVoDat(DatOd)

        ' For "XLS" output the date moves from the title to the first header text. Any other
        ' output keeps it in the title and leaves Prv empty.
        If EkranPrinter = "XLS" Then
            NaslovRep = "SPOREDBA NA POPISI"
            Prv = Format(DatOd, "dd.MM.yyyy")
        End If

        With Params
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = ImeProc
            .Parameters.Add(New SqlClient.SqlParameter("@Datum", CDate(DatOd)))

        End With

        Rep = New IzvPreglPopis(ImeRep, ImeProc, NaslovRep, Prv, Vtor)
        Rep.Text = NaslovRep
        Rep.OutPutNa = EkranPrinter
        Rep.Orientacija = Prik
        Rep.PostTekRep(Params)
        ' KadeIzv also receives the output code after PostTekRep, in addition to OutPutNa.
        Rep.KadeIzv(EkranPrinter)
        Rep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If


    End Sub

#End Region

#Region "Pregled na Naprefrlen popis"

    ''' <summary>
    ''' Shows one inventory list. The unit code and the list number are both required, and the
    ''' header combines the unit name with the list number.
    ''' </summary>
    Public Shared Sub PregPopInventar(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal broj As String)

        Dim Params As New SqlClient.SqlCommand
        Dim Rep As IzvPreglOpst
        Dim RepPopis As BazaOrgEd
        Dim ImeRep As String
        Dim ImeProc As String
        Dim NaslovRep As String
        Dim Prv As String = ""
        Dim Vtor As String = "L"
        Dim gGreska As Greski

        ImeRep = "crPopisInv"
        ImeProc = "sp_Pregled_Popis_Inventar"
        NaslovRep = "PREGLED NA POPISNA LISTA - INVENTAR"

        ' If either value is empty, a message is shown and the method returns before any query or
        ' report is created.
        If SifOrgEd = "" OrElse broj = "" Then
            Msg.Por("VnOrgEdBrDok")
            Exit Sub
        End If

        RepPopis = New BazaOrgEd()

        ' The unit line and its line break are added only when the unit loads, while the list line
        ' is added either way. For example, an unknown unit with list 12 gives Prv = "br. lista
        ' 12".
        If RepPopis.Podigni(SifOrgEd, PodigniOpcii.Postoecki, gGreska) Then
            Prv = SifOrgEd & " " & RepPopis.ImeOE & VbCrLf
        End If

        Prv += "br. lista " & broj

        With Params
            .Connection = cn
            .CommandTimeout = TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = ImeProc
            ' Both values go as integers from Konv.ObjVoInt with no NULL branch, since empty input
            ' was already rejected.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_InvP", Konv.ObjVoInt(broj)))
        End With

        Rep = New IzvPreglOpst(ImeRep, ImeProc, NaslovRep, Prv, "")
        Rep.Text = NaslovRep
        Rep.OutPutNa = EkranPrinter
        Rep.Orientacija = Vtor
        Rep.PostTekRep(Params)
        Rep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If

    End Sub

    ''' <summary>
    ''' Lists inventory popisi in landscape, filtered by unit, date range, number range, Sifra_Kup,
    ''' TipProdMest and Patnik. Four DaNe switches go to the procedure as "D" or "N".
    ''' </summary>
    Public Shared Sub AnalPopInventar(ByVal EkranPrinter As String, ByVal SifOrgEd As String, _
        ByVal DatOd As String, ByVal DatDo As String, ByVal BrojOd As String, ByVal BrojDo As String, _
        ByVal SoStavki As DaNe, ByVal PrikaziSite As DaNe, ByVal Popisani As DaNe, ByVal Nepopisani As DaNe, _
        ByVal Sifra_Kup As String, ByVal TipProdMest As String, ByVal Patnik As String)

        Dim Params As New SqlClient.SqlCommand
        Dim Rep As IzvPreglOpst

        Dim ImeRep As String
        Dim ImeProc As String
        Dim NaslovRep As String
        Dim Prv As String = ""
        Dim Vtor As String = ""
        Dim gGreska As Greski

        Dim Treta As String = "", Cetvrta As String = ""

        ImeRep = "crAnalPopisInv"
        ImeProc = "sp_AnalPopis_Inventar"
        NaslovRep = "ANALITIKA NA POPISI - INVENTAR"

        ' The unit line is added only when a code is given and loads. A lookup failure leaves Prv
        ' without it and shows no message.
        If SifOrgEd <> "" Then
            Dim RepPopis As New BazaOrgEd()

            If RepPopis.Podigni(SifOrgEd, PodigniOpcii.Postoecki, gGreska) Then
                Prv = SifOrgEd & " " & RepPopis.ImeOE & VbCrLf
            End If
        End If
        ' The date line appears when either date is given, so a one-sided range still prints both
        ' "od" and "do".
        If DatOd <> "" OrElse DatDo <> "" Then
            Prv += "od " & Konv.DateTimeVoDat(DatOd) & " do " & Konv.DateTimeVoDat(DatDo) & VbCrLf
        End If
        ' Vtor holds the number range, and either end may be blank. For example, only BrojOd 5
        ' gives "broj od 5 do ".
        If BrojOd <> "" OrElse BrojDo <> "" Then
            Vtor = "broj od " & BrojOd & " do " & BrojDo
        End If

        With Params
            .Connection = cn
            .CommandTimeout = TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = ImeProc
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
            End If
            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", CDate(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", CDate(DatDo)))
            End If
            If BrojOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@BrojInvP_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@BrojInvP_Od", Konv.ObjVoInt(BrojOd)))
            End If
            If BrojDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@BrojInvP_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@BrojInvP_Do", Konv.ObjVoInt(BrojDo)))
            End If
            ' Each DaNe switch sends "N" for DaNe.Ne and "D" for any other value.
            If SoStavki = DaNe.Ne Then
                .Parameters.Add(New SqlClient.SqlParameter("@SoStavki", "N"))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@SoStavki", "D"))
            End If
            If PrikaziSite = DaNe.Ne Then
                .Parameters.Add(New SqlClient.SqlParameter("@PrikSitePM", "N"))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@PrikSitePM", "D"))
            End If
            If Popisani = DaNe.Ne Then
                .Parameters.Add(New SqlClient.SqlParameter("@Popisani", "N"))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Popisani", "D"))
            End If
            If Nepopisani = DaNe.Ne Then
                .Parameters.Add(New SqlClient.SqlParameter("@NePopisani", "N"))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@NePopisani", "D"))
            End If

            ' Sifra_Kup is sent as text, while TipProdMest and Patnik are converted to integers.
            ' All three become NULL when empty.
            If Sifra_Kup = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", Sifra_Kup))
            End If
            If TipProdMest = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@TipProdM", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@TipProdM", Konv.ObjVoInt(TipProdMest)))
            End If
            If Patnik = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Patnik)))
            End If
        End With

        Rep = New IzvPreglOpst(ImeRep, ImeProc, NaslovRep, Prv, Vtor)
        Rep.Text = NaslovRep
        Rep.OutPutNa = EkranPrinter
        Rep.Orientacija = "L"
        Rep.PostTekRep(Params)
        Rep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If

    End Sub

#End Region

#Region "Specifikacija na cekovi"

    ''' <summary>
    ''' Runs sp_SpecifikacijaNaCekovi with a fixed three-line header built from TekParam.ImePret and
    ''' TekParam.EDB. The account, the bank and two date ranges are each sent as NULL when empty.
    ''' </summary>
    Public Shared Sub SpecCekovi(ByVal EkranPrinter As String, ByVal DatVnesOd As String, ByVal DatVnesDo As String, ByVal DatDospOd As String, _
        ByVal DatDospDo As String, ByVal KojaSka As String, ByVal KojaBanka As String)

        Dim Params As New SqlClient.SqlCommand
        Dim NazivPret As String
        Dim EmbrPre As String
        Dim Rep As IzvPreglOpst

        Dim ImeRep As String
        Dim ImeProc As String
        Dim NaslovRep As String
        Dim Prv As String = ""
        Dim Vtor As String = ""
        Dim gGreska As Greski

        ImeRep = "crSpecCekovi"
        ImeProc = "sp_SpecifikacijaNaCekovi"
        NaslovRep = "SPECIFIKACIJA NA ^EKOVI"

        NazivPret = TekParam.ImePret
        EmbrPre = TekParam.EDB
        ' Prv holds three lines separated by Chr(13)+Chr(10): the ImePret line, a "***" line and
        ' the EDB line.
        Prv = "Naziv na uplatitelot: " + NazivPret + Chr(13) + Chr(10)
        Prv += "***" + Chr(13) + Chr(10)
        Prv += "Dano~en broj: " + EmbrPre

        With Params
            .Connection = cn
            .CommandTimeout = TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ImeProc
            ' IIf returns Object, so each parameter gets either DBNull.Value or the given value.
            .Parameters.Add(New SqlClient.SqlParameter("@KojaSmetka", IIf(KojaSka = "", DBNull.Value, KojaSka)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Ban", IIf(KojaBanka = "", DBNull.Value, KojaBanka)))
            ' IIf evaluates both of its arguments, so Konv.ObjVoDate runs even for empty text.
            ' Only the value IIf selects reaches the parameter.
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Vnes_Od", IIf(DatVnesOd = "", DBNull.Value, Konv.ObjVoDate(DatVnesOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Vnes_Do", IIf(DatVnesDo = "", DBNull.Value, Konv.ObjVoDate(DatVnesDo))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dosp_Od", IIf(DatDospOd = "", DBNull.Value, Konv.ObjVoDate(DatDospOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dosp_Do", IIf(DatDospDo = "", DBNull.Value, Konv.ObjVoDate(DatDospDo))))
        End With

        Rep = New IzvPreglOpst(ImeRep, ImeProc, NaslovRep, Prv, "")
        Rep.Text = NaslovRep
        Rep.OutPutNa = EkranPrinter
        Rep.PostTekRep(Params)
        Rep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Sets date and unit on a new BazaPopis and reads Izmenet. "D" returns the warning text, and
    ''' any other value returns an empty string. Datum goes through Convert.ToDateTime, which throws
    ''' FormatException for text that is not a date.
    ''' </summary>
    Private Shared Function StatusPopis(ByVal SifOrgEd As String, ByVal Datum As String) As String
        Dim sPorIzm As New BazaPopis
        Dim Komentar As String = ""

        With sPorIzm
            ' Datum and Sifra_OE are both set before Izmenet is read, so the check uses this unit
            ' and date.
            .Datum = Convert.ToDateTime(Datum)
            .Sifra_OE = SifOrgEd
            If .Izmenet = "D" Then
                Komentar = "PAZI - NE SE OBRABOTENI SITE POPISNI LISTI"
            End If
        End With
        Return Komentar
    End Function

#Region "Poveke Popisni Sporedba"

#End Region

#Region "Popolnuvanje Info i Komentari"

    ''' <summary>
    ''' Builds the header texts into Koment and then sInfo. If an org-unit code is given but cannot
    ''' be loaded, a message is shown and the sub returns before PolniKoment. In that case sInfo
    ''' is left with empty header blocks.
    ''' </summary>
    Private Shared Sub DajKoment(ByVal SifOrgEd As String, ByVal DatOd As String, Optional ByVal DatDo As String = "", _
        Optional ByVal Status As String = "", Optional ByVal DrugKoment As String = "", Optional ByVal ArtOd As String = "", Optional ByVal Artdo As String = "", _
        Optional ByVal Grupa As String = "", Optional ByVal Podgr As String = "", Optional ByVal Brand As String = "")
        Dim RKom As New IzvIfcKom
        ' Koment is resized to fifteen empty slots on each call, so nothing from an earlier report
        ' survives. This method fills only slots 0 to 7.
        ReDim Koment(14)
        Dim gGreska As Greski
        Dim pPole As IzvIfc.PolinjaReport
        Dim Rep As BazaOrgEd
        Dim RepPopis As BazaGrupi
        Dim RepPodGrupi As BazaPodgrupi
        Dim RepBrand As BazaBrand
        Dim Uspesno As Boolean

        ' Slot 0 becomes the unit's code and name from the loaded record. An empty code leaves it
        ' empty with no lookup.
        If SifOrgEd <> "" Then
            Rep = New BazaOrgEd()

            Uspesno = Rep.Podigni(SifOrgEd.Trim(), PodigniOpcii.Postoecki, gGreska)
            If Not Uspesno Then
                Msg.Por("NepozOrgEd")
                ReDim sInfo(4)
                Exit Sub
            Else
                Koment(0) = Rep.Sifra_OE & " " & Rep.ImeOE
            End If
        End If

        ' Slot 1 is the date line. When only DatDo is given, the slot starts with " do ". When
        ' both are given, it reads formatted DatOd, " do ", formatted DatDo.
        If DatOd <> "" Then Koment(1) = Konv.DateTimeVoDat(DatOd)
        If DatDo <> "" Then Koment(1) += " do " & Konv.DateTimeVoDat(DatDo)

        ' Slots 2 and 3 take Status and DrugKoment as given. Empty values are skipped later by
        ' PolniKoment.
        Koment(2) = Status
        Koment(3) = DrugKoment

        ' The slot 4 labels come from the IzvIfcKom report fields kkArtOd and kkDo when found,
        ' otherwise from the fixed "artikli od " and " do " texts. Artdo is appended even when
        ' empty.
        If ArtOd <> "" Then
            If RKom.NajdiPoleReportIma("kkArtOd", pPole) = True Then
                Koment(4) = pPole.Tekst & ArtOd
            Else : Koment(4) = "artikli od " & ArtOd
            End If

            If RKom.NajdiPoleReportIma("kkDo", pPole) = True Then
                Koment(4) += pPole.Tekst & Artdo
            Else : Koment(4) += " do " & Artdo
            End If
        End If

        ' Slots 5 to 7 get "code name" only when their lookup succeeds. A failed lookup leaves the
        ' slot empty with no message, unlike the unit lookup.
        If Grupa <> "" Then
            RepPopis = New BazaGrupi
            If RepPopis.Podigni(Grupa, PodigniOpcii.Postoecki, gGreska) Then Koment(5) = Grupa & " " & RepPopis.ImeGrupa
        End If

        If Podgr <> "" Then
            RepPodGrupi = New BazaPodgrupi
            If RepPodGrupi.Podigni(Podgr, PodigniOpcii.Postoecki, gGreska) Then Koment(6) = Podgr & " " & RepPodGrupi.ImePodGr
        End If

        If Brand <> "" Then
            RepBrand = New BazaBrand
            If RepBrand.Podigni(Brand, PodigniOpcii.Postoecki, gGreska) Then Koment(7) = Brand & " " & RepBrand.ImeBrend
        End If

        ' Packing into sInfo happens only on this path, so the caller reads sInfo right after
        ' DajKoment returns.
        PolniKoment(Koment)

    End Sub

    ''' <summary>
    ''' Packs the non-empty Koment entries in order into sInfo, four per block, joined by vbCrLf.
    ''' For example, non-empty slots 0, 1, 4, 5 and 6 give sInfo(0) = K0, K1, K4 and K5 on four
    ''' lines and sInfo(1) = K6, while blocks 2 to 4 stay Nothing. Five blocks hold up to twenty
    ''' lines, more than fifteen slots can supply.
    ''' </summary>
    Private Shared Sub PolniKoment(ByVal Koment() As String)
        Dim pozicija As Integer, brojac As Integer = 0, kom As String, inf As Integer = 0, colonka As Integer = 0
        ' sInfo is recreated with five empty blocks, which drops the previous report's headers
        ' before packing.
        ReDim sInfo(4)

        For pozicija = 0 To UBound(Koment)
            If Koment(pozicija) <> "" Then
                ' An entry over 60 characters is cut to its first 57 plus " **", exactly 60 in
                ' all. The array parameter refers to the same array as the shared Koment, so the
                ' shortened text is stored there too.
                If Koment(pozicija).Length > 60 Then Koment(pozicija) = Left(Koment(pozicija), 57) & " **"
                If brojac <> 0 Then sInfo(inf) += vbCrLf + Koment(pozicija)
                If brojac = 0 Then sInfo(inf) = Koment(pozicija)
                kom = sInfo(inf)
                brojac += 1
                ' After the fourth line of a block, brojac returns to 0 and inf moves on, so the
                ' next entry starts a new block without a leading vbCrLf.
                If brojac = 4 Then brojac = 0 : inf += 1
            End If
        Next

    End Sub

#End Region

    ''' <summary>
    ''' Takes an article code and two real Date values and sends all three to sp_ProdIZalPoOEZaArt
    ''' without NULL branches. The header texts stay empty.
    ''' </summary>
    Public Shared Sub ProdIZalPoOEZaArt(ByVal EkranPrinter As String, _
                                 ByVal Sifra_Art As String, _
                                 ByVal DatOd As Date, _
                                 ByVal DatDo As Date)

        Dim Params As New SqlClient.SqlCommand
        Dim Rep As IzvPreglOpst
        Dim ImeRep As String
        Dim ImeProc As String
        Dim NaslovRep As String
        Dim Ddo As String

        ImeRep = "crSostojbaArt"
        ImeProc = "sp_ProdIZalPoOEZaArt"
        NaslovRep = "PREGLED NA ZALIHA I PROMET NA ARTIKAL"

        With Params
            .Connection = cn
            .CommandTimeout = TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = ImeProc
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", Sifra_Art))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DatOd))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DatDo))
        End With

        Rep = New IzvPreglOpst(ImeRep, ImeProc, NaslovRep, "", "")
        Rep.Text = NaslovRep
        Rep.OutPutNa = EkranPrinter
        Rep.PostTekRep(Params)
        Rep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If
    End Sub

    ''' <summary>
    ''' Selects documents up to DatDo for a customer range. Each end of the range is sent as NULL
    ''' when empty.
    ''' </summary>
    Public Shared Sub DokZaZbirni(ByVal EkranPrinter As String, _
        ByVal DatDo As Date, ByVal SifKupOd As String, ByVal SifKupDo As String)

        Dim Params As New SqlClient.SqlCommand
        Dim Rep As IzvPreglMater

        Dim ImeRep As String
        Dim ImeProc As String
        Dim NaslovRep As String
        Dim Prv As String, Vtor As String

        ImeRep = "crSostojbaArt"
        ImeProc = "sp_DajDokZaDokrVoZbirniCen"
        NaslovRep = "PREGLED NA DOKUMENTI ZA ZBIRNA PRESMETKA"

        ' TekParam.Drzava "SR" switches to sp_DajDokZaDokrVoZbirni and its own title. Any other
        ' value keeps sp_DajDokZaDokrVoZbirniCen.
        If TekParam.Drzava = "SR" Then
            ImeProc = "sp_DajDokZaDokrVoZbirni"
            NaslovRep = "PREGLED DOKUMENTA ZA ZBIRNI OBRA^UN"
        End If

        With Params
            .Connection = cn
            .CommandTimeout = TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = ImeProc
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DatDo))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", IIf(SifKupOd = "", DBNull.Value, SifKupOd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", IIf(SifKupDo = "", DBNull.Value, SifKupDo)))
        End With

        Rep = New IzvPreglMater(ImeRep, ImeProc, NaslovRep, "", "")
        Rep.Text = NaslovRep
        Rep.OutPutNa = EkranPrinter
        Rep.PostTekRep(Params)
        Rep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If

    End Sub

    ''' <summary>
    ''' Shows the popis processing log for an optional unit and period. The header texts are built
    ''' with leading line breaks that are trimmed when passed to the report.
    ''' </summary>
    Public Shared Sub PreglLogPopis(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal DatOd As String, ByVal DatDo As String)
        Dim Params As New SqlClient.SqlCommand


        Dim Rep As IzvPreglMater
        Dim ImeRep As String
        Dim ImeProc As String
        Dim NaslovRep As String
        Dim Prv As String = ""
        Dim Vtor As String = ""
        Dim gGreska As Greski

        ImeRep = "crNemaTakov"
        ImeProc = "sp_PreglLogObrabPopis"
        NaslovRep = "PREGLED NA LOGOT ZA POPIS"

        If OrgEd <> "" Then
            Dim RepPopis As New BazaOrgEd
            If RepPopis.Podigni(OrgEd, PodigniOpcii.Postoecki, gGreska) Then
                ' Prv starts with vbCrLf and is trimmed on the way into the report, so a loaded
                ' unit gives "Organizaciona edinica: " plus its name with no leading break. An
                ' empty or unknown unit leaves Prv empty.
                Prv = Prv & vbCrLf & "Organizaciona edinica: " & RepPopis.ImeOE
            End If
        End If
        ' The period line needs both dates. Each is parsed with Konv.TxtVoDate and formatted as
        ' dd.MM.yyyy, for example "Za period: 01.03.2020 - 31.03.2020".
        If DatOd <> "" AndAlso DatDo <> "" Then
            Vtor = Vtor & vbCrLf & "Za period: " & Konv.TxtVoDate(DatOd).ToString("dd.MM.yyyy") & " - " & Konv.TxtVoDate(DatDo).ToString("dd.MM.yyyy")
        End If

        With Params
            .Connection = cn
            .CommandTimeout = TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeProc
            .Parameters.Clear()
            If OrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", DBNull.Value))
            Else
                ' The unit code goes as text under @Sifra_Oe, while the dates are sent as
                ' Konv.TxtVoDate values and as NULL when empty.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", OrgEd))
            End If
            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Konv.TxtVoDate(DatOd)))
            End If

            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Konv.TxtVoDate(DatDo)))
            End If
        End With

        ' String.Trim removes the leading CR/LF from both header texts, so a text holding only a
        ' line break reaches the report as an empty string.
        Rep = New IzvPreglMater(ImeRep, ImeProc, NaslovRep, Prv.Trim, Vtor.Trim)
        Rep.Text = NaslovRep
        Rep.OutPutNa = EkranPrinter
        Rep.PostTekRep(Params)
        Rep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If
    End Sub

End Class
