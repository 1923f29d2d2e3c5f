' Prepares and opens a ranked sales or purchase report for a large set of filter arguments.
' TopOrgEd first turns its enum options into the one-letter codes that the report and the stored
' procedures use. It then builds printable filter descriptions through DajKoment, PolniKoment and
' several code-to-name lookups. Next it fills one SqlCommand for the main stored procedure and, in
' sales mode only, a second one for the sp_Izlezi_PoOE subreport. Both commands and the
' descriptions go to an IzvPreglKomerc form in a fixed order before Startuvaj runs the report, and
' the form is shown for screen output.
Imports System.Math
Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class IzvKomerc

    ''' <summary>
    ''' Every argument arrives as text or an enum, and an empty string means the filter is not
    ''' applied: it becomes an SQL NULL parameter. Nabavki switches between sales mode and purchase
    ''' mode, which changes the report file, the stored procedure, the title and which parameters
    ''' are sent. EkranPrinter is passed on as the output target, and at the end it decides whether
    ''' the form is shown.
    ''' </summary>
    Public Shared Sub TopOrgEd(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOrgEd As String, _
    ByVal DatOd As String, ByVal DatDo As String, ByVal ArtOd As String, ByVal ArtDo As String, _
    ByVal KupOd As String, ByVal KupDo As String, ByVal Podred As PodreduvanjeKomerc, ByVal Konto As String, _
    ByVal Grupa As String, ByVal Podgr As String, ByVal Lokac As String, ByVal TipKup As String, _
    ByVal Cena As KojaCena, ByVal Pakuvanje As DaNe, ByVal Podvleci As Podvleci, ByVal Dijagram As DaNe, _
    ByVal StandKol As DaNe, ByVal KojaGOrgEd As String, ByVal Brand As String, ByVal Pod1 As String, _
    ByVal Pod2 As String, ByVal Razbij As DaNe, ByVal Nabavki As DaNe, ByVal PrikTezina As DaNe, ByVal TipDokProd As String, _
    ByVal KoiPat As String, ByVal PoOePat As String, ByVal PrikRazlCena As DaNe, ByVal KoiGradovi As String, ByVal Pod3 As String, _
    ByVal Pod4 As String, ByVal Pod5 As String, ByVal SifTip As String, ByVal Regioni As String, ByVal KomercKako As String, ByVal PoKojDatum As String, _
    ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, ByVal PocnuvaSo As DaNe, _
    ByVal Pod6 As String, ByVal Pod7 As String, ByVal Drugo6 As String, ByVal Drugo7 As String, ByVal GrKup As String, ByVal GrArt As String, _
    ByVal PrikLitri As DaNe, ByVal Div As String, ByVal TipDokKalo As String, ByVal PatLok As String, ByVal KomKObj As KomintObjekt)

        Dim NazIzv As String
        Dim DatVal As String
        Dim TekstVoIzvestaj As String
        Dim TipKomerc As String
        Dim Spakuj As String
        Dim Dijag As String
        Dim VrstaCena As String
        Dim VidNaPodvl As String
        Dim GrOrgEdinici As String
        Dim Vika As String
        Dim StoreProcedura As String
        Dim PodrVoStored As String
        Dim Diviz As BazaDivizii
        Dim DrugoVo6 As BazaKDrugo6
        Dim DrugoVo7 As BazaKDrugo7
        Dim Dr As BazaDrugoX
        Dim Dr7 As BazaDrugoX
        Dim Greska As Greski
        ' Main data source for the report: its parameter list is built below, and the command is
        ' then handed to the form through PostTekRep.
        Dim CmdTop As New SqlClient.SqlCommand
        Dim sPod1 As String
        Dim sPod2 As String
        Dim sPod3 As String
        Dim sPod4 As String
        Dim sPod5 As String
        Dim sRazbij As String
        Dim dLit As String
        Dim sPoOe As String
        ' Holds the @Komint_KObj code: O by default, or K when KomKObj is Komintent.
        Dim KomKObjekt As String
        ' Sales-mode defaults. Both branches of the Nabavki check below set NazIzv, StoreProcedura
        ' and DatVal again, so these first values only matter if that check is changed.
        NazIzv = "crTopListaOrg"
        StoreProcedura = "sp_Prod_PoOE"
        DatVal = "PRODA@BA PO ORGANIZACIONI EDINICI"
        ' VrstaCena is what gets sent as @Podred. It keeps S when Podred matches none of the
        ' orderings tested below.
        VrstaCena = "S"
        Vika = "K"
        ' Orientation code handed to the report form through Orientacija.
        Dim Orient As String = "L"
        ' Description texts are filled from sInfo and from the extra lookups below. They reach the
        ' form through its constructor, Opis3456 and Opis78910.
        Dim sOrgEd As String = ""
        Dim sRegion As String = ""
        Dim sGrad As String = ""
        Dim sKom As String = ""
        Dim sGrup As String = ""
        Dim sArt As String = ""
        Dim sDrugo1 As String = ""
        Dim sDrugo2 As String = ""
        Dim sDrugo3 As String = ""
        Dim sPatOE As String = ""

        KomKObjekt = "O"
        If KomKObj = KomintObjekt.Komintent Then
            KomKObjekt = "K"
        End If

        ' In sales mode the title depends on PoOePat (P, G, K, D, L or M). Any other value,
        ' including an empty one, keeps the organisational-unit title. The same PoOePat is later
        ' sent as @PoOEPat, and the value K also adds two parameters and changes the Startuvaj
        ' call.
        If Nabavki = DaNe.Ne Then
            NazIzv = "crTopListaOrg"
            StoreProcedura = "sp_Prod_PoOE"
            If PoOePat = "P" Then
                DatVal = "PRODA@BA PO KOMERCIJALISTI"
            ElseIf PoOePat = "G" Then
                DatVal = "PRODA@BA PO GRUPA NA KOMERCIJALISTI"
            ElseIf PoOePat = "K" Then
                DatVal = "PRODA@BA PO KUPUVA^I"
            ElseIf PoOePat = "D" Then
                DatVal = "PRODA@BA PO PREVOZNICI"
            ElseIf PoOePat = "L" Then
                DatVal = "PRODA@BA PO LOKACII"
            ElseIf PoOePat = "M" Then
                ' For M the title depends on the current firm setting in TekParam, so the same
                ' choice can print different headings depending on that setting.
                If TekParam.KojaFirma = "SOLROZO" Then
                    DatVal = "PRODA@BA PO FRI@IDERI"
                Else
                    DatVal = "PRODA@BA PO PRODA@NI MESTA"
                End If
            Else
                DatVal = "PRODA@BA PO ORGANIZACIONI EDINICI"
            End If
        Else
            ' Purchase mode uses its own report file and procedure, and its title ignores PoOePat.
            ' Later on, the sales-only parameters, Prikazi and the subreport are all skipped in
            ' this mode.
            NazIzv = "crTopListaOrgNab"
            StoreProcedura = "sp_Nab_PoOE"
            DatVal = "NABAVKA PO ORGANIZACIONI EDINICI"
        End If
        ' Maps the ordering choice to the @Podred code S, A, 1, 2 or 3. Example:
        ' PodreduvanjeKomerc.PoKolic gives 2, which is sent to both the main procedure and the
        ' subreport procedure.
        If Podred = PodreduvanjeKomerc.PoSifra Then
            VrstaCena = "S"
        ElseIf Podred = PodreduvanjeKomerc.PoIme Then
            VrstaCena = "A"
        ElseIf Podred = PodreduvanjeKomerc.PoBrIzlezi Then
            VrstaCena = "1"
        ElseIf Podred = PodreduvanjeKomerc.PoKolic Then
            VrstaCena = "2"
        ElseIf Podred = PodreduvanjeKomerc.PoVrednost Then
            VrstaCena = "3"
        End If
        ' Each yes/no option becomes a D/N flag. Every flag starts at N, except sRazbij which
        ' starts at D, and only its own option below changes it.
        Spakuj = "N"
        Dijag = "N"
        Dim StandKolV As String = "N"
        sRazbij = "D"
        Dim Tezina As String = "N"
        Dim RazlCena As String = "N"
        dLit = "N"
        ' The price choice becomes the VidNaPodvl code 1 to 4. This code goes to DajKoment for the
        ' description and to TopListaVredn; it is not sent to either procedure.
        If Cena = KojaCena.Krajna Then
            VidNaPodvl = "1"
        ElseIf Cena = KojaCena.Osnovna Then
            VidNaPodvl = "3"
        ElseIf Cena = KojaCena.SoRabat Then
            VidNaPodvl = "2"
        ElseIf Cena = KojaCena.DeviznaNPS Then
            VidNaPodvl = "4"
        End If
        If Pakuvanje = DaNe.Da Then
            Spakuj = "D"
        End If
        If Dijagram = DaNe.Da Then
            Dijag = "D"
        End If
        If StandKol = DaNe.Da Then
            StandKolV = "D"
        End If
        If PrikTezina = DaNe.Da Then
            Tezina = "D"
        End If
        If PrikRazlCena = DaNe.Da Then
            RazlCena = "D"
        End If
        ' The underline choice becomes TipKomerc: 1 for PodvlKrajna, 2 for PodvlSoRabat, and 3 for
        ' any other value.
        If Podvleci = WTrgP.Podvleci.PodvlKrajna Then
            TipKomerc = "1"
        ElseIf Podvleci = WTrgP.Podvleci.PodvlSoRabat Then
            TipKomerc = "2"
        Else
            TipKomerc = "3"
        End If
        ' Splitting is on by default; only an explicit Ne sends N as @RazbijSostav.
        If Razbij = DaNe.Ne Then
            sRazbij = "N"
        End If
        ' dLit is L or N and is used only by Prikazi, which runs only in sales mode.
        If PrikLitri = DaNe.Da Then
            dLit = "L"
        End If
        ' Builds the filter description from the raw arguments. Several slots are passed as empty
        ' strings, and the price slot takes the VidNaPodvl code worked out above, so this call has
        ' to come after those mappings.
        DajKoment(SifOrgEd, KoiOrgEd, KojaGOrgEd, DatOd, DatDo, ArtOd, ArtDo, KupOd, KupDo, Konto, Grupa, Podgr, _
        TipKup, Brand, Pod1, Pod2, Pod3, Pod4, Pod5, VidNaPodvl, "", "", "", "", KoiGradovi, Regioni, Drugo1, Drugo2, Drugo3, Drugo4, Drugo5, _
        "", TipDokProd, "", sRazbij, PoKojDatum, KomercKako, "", "")
        PolniKoment(Koment)
        ' Reads ten description slots, sInfo(0) to sInfo(9), after the DajKoment and PolniKoment
        ' calls. The index order must stay in step with the variables through which each text
        ' reaches the form.
        sOrgEd = sInfo(0)
        sRegion = sInfo(1)
        sGrad = sInfo(2)
        sKom = sInfo(3)
        sGrup = sInfo(4)
        sArt = sInfo(5)
        sDrugo1 = sInfo(6)
        sDrugo2 = sInfo(7)
        sDrugo3 = sInfo(8)
        sPatOE = sInfo(9)

        ' When a division code is given and BazaDivizii finds it, the code and its name are added
        ' on a new line (Chr(13) & Chr(10)) to the third extra description. A failed lookup adds
        ' nothing, and Greska is not inspected.
        If Not Div = "" Then
            Diviz = New BazaDivizii
            If Diviz.Podigni(Div, PodigniOpcii.Postoecki, Greska) Then
                sDrugo3 = sDrugo3 & Chr(13) & Chr(10) & Div & " " & Diviz.Ime
            End If
        End If
        ' The second document type is appended as text only; unlike Div, it is not looked up in
        ' any table.
        If Not TipDokKalo = "" Then
            sDrugo3 = sDrugo3 & Chr(13) & Chr(10) & "Tip dok. 2" & TipDokKalo
        End If

        ' KoiPat is appended with no leading line break, straight after the text that came from
        ' sInfo(9). Every later addition starts with a line break. So with KoiPat 3 and a Pod6
        ' that is found, the text reads: the sInfo text, then Patnici: 3, then a new line with the
        ' Pod6 code and name.
        If Not KoiPat = "" Then
            sPatOE = sPatOE & "Patnici: " & KoiPat
        End If

        ' Pod6 and Pod7 are each looked up in their own table, and when found their code and name
        ' go on a new line. Here the name is separated by two spaces, while Drugo6 and Drugo7
        ' below use one space.
        If Not Pod6 = "" Then
            DrugoVo6 = New BazaKDrugo6
            If DrugoVo6.Podigni(Pod6, PodigniOpcii.Postoecki, Greska) Then
                sPatOE = sPatOE & Chr(13) & Chr(10) & Pod6 & "  " & DrugoVo6.Ime
            End If
        End If

        If Not Pod7 = "" Then
            DrugoVo7 = New BazaKDrugo7
            If DrugoVo7.Podigni(Pod7, PodigniOpcii.Postoecki, Greska) Then
                sPatOE = sPatOE & Chr(13) & Chr(10) & Pod7 & "  " & DrugoVo7.Ime
            End If
        End If
        If Not Drugo6 = "" Then
            Dr = New BazaDrugoX
            ' The same BazaDrugoX type serves both Drugo6 and Drugo7. KoeDrugo is set to 6 or 7
            ' before Podigni, so the lookup runs for that number.
            Dr.KoeDrugo = "6"
            If Dr.Podigni(Drugo6, PodigniOpcii.Postoecki, Greska) Then
                sPatOE = sPatOE & Chr(13) & Chr(10) & Drugo6 & " " & Dr.Ime
            End If
        End If
        If Not Drugo7 = "" Then
            Dr7 = New BazaDrugoX
            Dr7.KoeDrugo = "7"
            If Dr7.Podigni(Drugo7, PodigniOpcii.Postoecki, Greska) Then
                sPatOE = sPatOE & Chr(13) & Chr(10) & Drugo7 & " " & Dr7.Ime
            End If
        End If

        ' Group lists are shown as the raw text the caller passed, with no name lookup.
        If Not GrKup = "" Then
            sPatOE = sPatOE & Chr(13) & Chr(10) & "Grupi na Komintenti-Objekti: " & GrKup
        End If

        If Not GrArt = "" Then
            sPatOE = sPatOE & Chr(13) & Chr(10) & "Grupi na Artikli: " & GrArt
        End If


        ' Runs the procedure named in StoreProcedura over the shared connection cn, using the
        ' large timeout from TekOpc.
        With CmdTop
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = StoreProcedura
            ' The test is on the converted number, not on empty text. Any code that TxtVoInt turns
            ' into 0 is therefore sent as NULL, and every other code is sent as a 16-bit integer
            ' from TxtVoInt16.
            If TxtVoInt(SifOrgEd) = 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", TxtVoInt16(SifOrgEd)))
            End If
            If KoiOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOrgEd))
            End If
            ' Each optional filter follows the same rule. Empty text becomes DBNull, so the
            ' procedure receives NULL. Otherwise the value is converted (TxtVoInt16 for the Pod
            ' codes, ObjVoInt for the Drugo codes) or sent as text.
            If Pod1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod1", TxtVoInt16(Pod1)))
            End If
            If Pod2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod2", TxtVoInt16(Pod2)))
            End If
            If Pod3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod3", TxtVoInt16(Pod3)))
            End If
            If Pod4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod4", TxtVoInt16(Pod4)))
            End If
            If Pod5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod5", TxtVoInt16(Pod5)))
            End If
            If Drugo1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", ObjVoInt(Drugo1)))
            End If
            If Drugo2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", ObjVoInt(Drugo2)))
            End If
            If Drugo3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", ObjVoInt(Drugo3)))
            End If
            If Drugo4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", ObjVoInt(Drugo4)))
            End If
            If Drugo5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", ObjVoInt(Drugo5)))
            End If
            If SifTip = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", TxtVoInt16(SifTip)))
            End If
            ' Dates are parsed with Convert.ToDateTime under the current culture. Text it cannot
            ' parse throws a FormatException before any report is built.
            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If
            ' PoKojDatum is always sent as given, so an empty value reaches the procedure as an
            ' empty string, not as NULL.
            .Parameters.Add(New SqlClient.SqlParameter("@PoKojDatum", PoKojDatum))
            ' Article and buyer range limits are sent as text with no conversion.
            If ArtOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
            End If
            If ArtDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtDo))
            End If
            If KupOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", KupOd))
            End If
            If KupDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", KupDo))
            End If
            ' VrstaCena always holds one of the codes set above, so this check always takes the
            ' branch that sends a value.
            If VrstaCena = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Podred", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Podred", VrstaCena))
            End If
            If Konto = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Konto))
            End If
            If Grupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podgr = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgr))
            End If
            If Lokac = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lokac))
            End If
            If TipKup = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Tipkup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Tipkup", TipKup))
            End If
            If Brand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", TxtVoInt16(Brand)))
            End If
            ' Always sent, as either D or N.
            .Parameters.Add(New SqlClient.SqlParameter("@RazbijSostav", sRazbij))

            ' Sales-only parameters, which sp_Nab_PoOE does not receive. A parameter added outside
            ' this If would be sent to the purchase procedure as well.
            If Nabavki = DaNe.Ne Then
                If TipDokProd = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", TipDokProd))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@PoOEPat", PoOePat))
                ' Grouping by K adds two fixed flags: G for @VratiSto and D for @SoFinSaldo.
                If PoOePat = "K" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@VratiSto", "G"))
                    .Parameters.Add(New SqlClient.SqlParameter("@SoFinSaldo", "D"))
                End If
                If KoiPat = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@KoiPat", DBNull.Value))

                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@KoiPat", KoiPat))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@KomercKako", KomercKako))
                If TipDokKalo = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@TipDokKalo", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@TipDokKalo", TipDokKalo))
                End If
            End If
            If KoiGradovi = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If
            If Regioni = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", Regioni))
            End If
            ' @PocnuvaSo is added only when requested. Otherwise it is left out entirely, rather
            ' than sent as NULL or N.
            If PocnuvaSo = DaNe.Da Then
                .Parameters.Add(New SqlClient.SqlParameter("@PocnuvaSo", "D"))
            End If
            If Pod6 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod6", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod6", TxtVoInt16(Pod6)))
            End If
            If Pod7 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod7", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod7", TxtVoInt16(Pod7)))
            End If
            If Drugo6 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo6", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo6", ObjVoInt(Drugo6)))
            End If
            If Drugo7 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo7", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo7", ObjVoInt(Drugo7)))
            End If

            If GrKup = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@GrKup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@GrKup", GrKup))
            End If
            If GrArt = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@GrArt", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@GrArt", GrArt))
            End If

            ' IIf evaluates both of its arguments, so ObjVoInt(Div) is called even when Div is
            ' empty; in that case the value sent is still DBNull.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", IIf(Div = "", DBNull.Value, ObjVoInt(Div))))
            ' PatLok is sent as given, with no empty check.
            .Parameters.Add(New SqlClient.SqlParameter("@PatnikPoLokOdArt", PatLok))

            ' KomKObjekt is always O or K at this point, so @Komint_KObj is sent in both modes.
            If Not KomKObjekt.Trim = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Komint_KObj", KomKObjekt))
            End If
        End With

        ' The form receives the report name, the procedure, the title and the first two
        ' descriptions. The data source, options and remaining descriptions are then set on it,
        ' all before Startuvaj.
        Dim TopList As New IzvPreglKomerc(NazIzv, StoreProcedura, DatVal, sOrgEd, sRegion)
        TopList.Text = DatVal
        TopList.Orientacija = Orient
        TopList.OutPutNa = EkranPrinter
        TopList.PostTekRep(CmdTop)
        ' Passes the codes worked out above, in the order the form takes them; the last four
        ' arguments are fixed values.
        TopList.TopListaVredn(VidNaPodvl, Spakuj, TipKomerc, Dijag, StandKolV, Tezina, RazlCena, DaNe.Ne, "", "", "")
        TopList.Opis3456(sGrad, sKom, sGrup, sArt)
        TopList.Opis78910(sDrugo1, sDrugo2, sDrugo3, sPatOE)

        ' Prikazi, with the litre flag, is called only in sales mode.
        If Nabavki = DaNe.Ne Then
            TopList.Prikazi(dLit)
        End If

        ' In sales mode a second command feeds the sp_Izlezi_PoOE subreport, with the shared
        ' filters converted the same way as above, so a change to a shared filter belongs in both
        ' blocks. This command leaves out @Koi_Regioni, @PoOEPat, @KoiPat, @KomercKako,
        ' @TipDokKalo, @PocnuvaSo, @GrKup, @GrArt, @PatnikPoLokOdArt and @Komint_KObj, so those
        ' values never reach the subreport procedure.
        If Nabavki = DaNe.Ne Then
            Dim CmdSpecif As New SqlClient.SqlCommand
            With CmdSpecif
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                .CommandText = "sp_Izlezi_PoOE"
                If TxtVoInt(SifOrgEd) = 0 Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", TxtVoInt16(SifOrgEd)))
                End If
                If KoiOrgEd = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOrgEd))
                End If
                If Pod1 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Pod1", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Pod1", TxtVoInt16(Pod1)))
                End If
                If Pod2 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Pod2", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Pod2", TxtVoInt16(Pod2)))
                End If
                If Pod3 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Pod3", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Pod3", TxtVoInt16(Pod3)))
                End If
                If Pod4 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Pod4", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Pod4", TxtVoInt16(Pod4)))
                End If
                If Pod5 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Pod5", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Pod5", TxtVoInt16(Pod5)))
                End If
                If Drugo1 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", ObjVoInt(Drugo1)))
                End If
                If Drugo2 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", ObjVoInt(Drugo2)))
                End If
                If Drugo3 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", ObjVoInt(Drugo3)))
                End If
                If Drugo4 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", ObjVoInt(Drugo4)))
                End If
                If Drugo5 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", ObjVoInt(Drugo5)))
                End If
                If SifTip = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", TxtVoInt16(SifTip)))
                End If
                If DatOd = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
                End If
                If DatDo = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@PoKojDatum", PoKojDatum))
                If ArtOd = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
                End If
                If ArtDo = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtDo))
                End If
                If KupOd = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", KupOd))
                End If
                If KupDo = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", KupDo))
                End If
                If VrstaCena = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Podred", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Podred", VrstaCena))
                End If
                If Konto = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Kto", Konto))
                End If
                If Grupa = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
                End If
                If Podgr = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgr))
                End If
                If Lokac = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lokac))
                End If
                If TipKup = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Tipkup", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Tipkup", TipKup))
                End If
                If Brand = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", TxtVoInt16(Brand)))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@RazbijSostav", sRazbij))

                If KoiGradovi = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", KoiGradovi))
                End If
                If Pod6 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Pod6", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Pod6", TxtVoInt16(Pod6)))
                End If
                If Pod7 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Pod7", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Pod7", TxtVoInt16(Pod7)))
                End If
                If Drugo6 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo6", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo6", ObjVoInt(Drugo6)))
                End If
                If Drugo7 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo7", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo7", ObjVoInt(Drugo7)))
                End If

                If TipDokProd = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", TipDokProd))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", IIf(Div = "", DBNull.Value, ObjVoInt(Div))))
            End With
            ' The subreport command is attached after the main data source has been set, and the
            ' procedure name is passed along with it.
            TopList.PostSubReport(CmdSpecif, "sp_Izlezi_PoOE")

        End If

        ' Grouping by K starts the report with the kup argument; every other grouping uses the
        ' call without arguments.
        If PoOePat = "K" Then
            TopList.Startuvaj("kup")
        Else
            TopList.Startuvaj()
        End If
        ' The form is shown only for the output targets E and G. For any other EkranPrinter value,
        ' Show is not called here.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then TopList.Show()

    End Sub

End Class
