' Prints one stored document, identified by org unit, document type and number, as a paged item
' list with per-row prices and a closing block of totals split by percentage rate. Page positions
' come from FaktPec.xml in the configuration folder. Data is read in a fixed order over the shared
' connection modPrv.cn: the document header from sp_PodigniDokrSite, an optional bank record, then
' all item rows, buffered into Vidikoj and Inparakomer. Each reader is closed before the next
' command runs. Printing starts only after every row is buffered, and page breaks reprint the same
' header block each time.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Partial Public Class IzvMater

    ''' <summary>
    ''' Returns without printing when the document type cannot be loaded, the header row is missing,
    ''' or a "3" document belongs to a different receiver than SegaIgraOrgEdPrima. KojObrazec picks
    ''' the header texts and the TipOO passed to NajdiPodZaDok. KojaFirma changes two outputs: "PIL"
    ''' blanks the top text line and "BULL" prints quantities without decimals.
    ''' </summary>
    Private Shared Sub FaktJugo(ByVal EkranPrinter As String, _
                               ByVal SifOrgEd As String, _
                               ByVal SifTipDok As String, _
                               ByVal BrDok As String, _
                               ByVal SegaIgraOrgEdPrima As String, _
                               ByVal KojObrazec As TipObrazec, _
                               ByVal PoOpseg As Boolean, _
                               ByVal Smetka As DaNe, ByVal KojaFirma As String)

        Dim Inparakomer() As Integer
        Dim KomintentAdresa As String
        Dim ObjAdresa As String
        Dim Tekst10 As String
        Dim Tekst9 As String
        Dim ImeBanka As String
        Dim xBanka, yBanka As Single
        Dim SifraNarVid As String
        Dim BrStavki As Short
        Dim datumdok As Date
        Dim DatumRok As String
        Dim xDatum, yDatum As Single
        Dim StapkaNiska, DanVisoka, StapkaVisoka, DanNiska As Decimal
        Dim Broj3, Broj2 As Integer
        Dim TxtTrag As String
        Dim VisekratFakt As Single
        Dim EdmNabav As String
        Dim Fnt1, Fnt2, Fnt3, Fnt4, Fnt5, Fnt6, Fnt7, Fnt8 As Font
        Dim KojFontReport As String
        Dim FraStil As String
        Dim Broj1 As Integer
        Dim KomintentIme As String
        Dim ImeObj As String
        Dim PretpriemTxt As String
        Dim xImePret, yImePret As Single
        Dim z As Integer
        Dim Tekst11 As String
        Dim KojaSmetka As String
        Dim Klx, Kly As Single
        Dim Koord1, Koord2, Koord3, Koord4, Koord5, Koord6, Koord7, Koord8 As Koordinati
        Dim LMarg As Single
        Dim Mest As String
        Dim KomintentMesto As String
        Dim ObjMesto As String
        Dim Vidikoj() As Stavr
        Dim xNaslov, yNaslov As Single
        Dim SifraOeNar As String
        Dim xOpis1, yOpis1, xOpis2, yOpis2 As Single
        Dim OsnVisoka, OsnNiska As Decimal
        Dim Greska As Greski
        Dim Original As String
        Dim PecKomerc As String
        Dim KomintentPosta As String
        Dim Tekst13 As String
        Dim PecKlient As String
        Dim Tekst8 As String
        Dim PecVreme As String
        Dim dbCollPodTmp As Integer
        Dim PomDleT, PomOdT, PomSTD As String
        Dim xSerBr, ySerBr As Single
        Dim KomintentSifra As String
        Dim SifraNar As String
        Dim SifraObj As String
        Dim ImeArt As String
        Dim tblName As String
        Dim yPoz As Single
        Dim SirFakt As Short
        Dim PomDCT, PomDOT, PomNabT, PomKolT As String
        Dim Tekst7 As String
        Dim ZiroSmetka As String
        Dim xSoZbor, ySoZbor As Single
        Dim PomNabVkMal As String
        Dim PomPOsnT As String
        Dim SifraArt As String
        Dim Stampac As String
        Dim xStavki, yStavki As Single
        Dim BrojVStav As Integer
        Dim xStrana, yStrana As Single
        Dim PomUce As String
        Dim IznosNeto As String = ""
        Dim IznosRabat As String = ""
        Dim xTarifi, yTarifi As Single
        Dim SiteVmet As SqlDataReader
        Dim s1, s2, s3, s4, s5, s6 As String
        Dim Tekst12 As String

        Dim TekstPosle As String = ""
        Dim BrStrana As Integer = 1
        Dim SqlKomanda As New SqlCommand
        Dim SqlKomanda1 As New SqlCommand
        Dim cdSql As New SqlCommand
        Dim ZemiJaCijata As String = (TekParam.ZemiStr("CijaFakt")).Trim

        Dim tblNameVr As String = "sp_StavkiPoDok"
        tblName = tblNameVr

        Dim PrnoPromenliv As PrnDraft.DraftPrn = New PrnDraft.DraftPrn

        Dim Bt As New BazaTipDok
        Dim Bo As New BazaOrgEd

        Dim Prazen As String = ""
        Dim SifraPrim As String = ""
        Dim FaktPoKol As String = ""
        Dim BrIspratnica As String = ""
        Dim SifraOperat As String = ""
        Dim SifraKomerc As String = ""
        DatumRok = ""

        ' An unknown document type ends the method before any query runs or any page is printed.
        If Not Bt.Podigni(SifTipDok, PodigniOpcii.Postoecki, Greska) Then
            Exit Sub
        End If

        ' Zemi.Draft15 set to "D" switches the item and time font from "Condensed" to "Cond15".
        TxtTrag = Zemi.Draft15
        KojFontReport = "Condensed"
        If TxtTrag = "D" Then
            KojFontReport = "Cond15"
        End If

        Original = TekParam.ZemiStr("pakuv_draft")

        FraStil = TekParam.ZemiStr("fra_stil")
        Dim FraZ As String = ""
        ' A FraStil of two or more characters is split. For example, "AC" leaves FraStil as "A"
        ' and FraZ as "C", and any characters after the second are dropped.
        If FraStil.Length > 1 Then
            FraZ = FraStil.Substring(1, 1)
            FraStil = FraStil.Substring(0, 1)
        End If

        Dim TipOO As String
        Dim TMarg As Single
        Dim VisFakt As Short
        Dim VkIznos, VkNeto, VkNab As Decimal
        Dim xVkKol, yVkKol As Single
        Dim VkKol, VkOsn, VkRabat As Decimal
        Dim dbCollPodSummGO As Integer
        Dim PomDle, PomOd As Decimal
        Dim DatumStavka As Date
        Dim PomNDO, PomDC, PomDO, PomNab As Decimal
        Dim BrStav As Integer
        Dim PomKol, PomPOsn, PomIzn As Decimal

        Dim PecatiCeliBroevi As Integer = 0
        ' A second character of "C" sets PecatiCeliBroevi to 11 and is rewritten to "D".
        If FraZ = "C" Then
            PecatiCeliBroevi = 11
            FraZ = "D"
        End If

        Dim ZV As New ZemiVirman
        Dim FixenKup As String = ""
        ' Every X coordinate read below has LMarg added and every Y coordinate has TMarg added, so
        ' later PostaviY and PecatiRed calls get absolute positions. For example, StavkiX of 5
        ' with LMarg of 10 gives 15. LMarg and TMarg are read as Int16, so they are whole numbers,
        ' while the coordinates themselves may be fractional.
        Stampac = Konv.ObjVoStr(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "Stampac"))
        EdmNabav = Konv.ObjVoStr(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "Edm"))
        BrStavki = Konv.TxtVoInt16(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "BrStavki"))
        SirFakt = Konv.TxtVoInt16(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "SirFakt"))
        VisFakt = Konv.TxtVoInt16(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "VisFakt"))
        LMarg = Konv.TxtVoInt16(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "LMarg"))
        TMarg = Konv.TxtVoInt16(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "TMarg"))
        Klx = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "KomintX")) + LMarg
        Kly = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "KomintY")) + TMarg
        xImePret = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "ImePretX")) + LMarg
        yImePret = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "ImePretY")) + TMarg
        xSerBr = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "SerBrX")) + LMarg
        ySerBr = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "SerBrY")) + TMarg
        xOpis1 = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "Opis1X")) + LMarg
        yOpis1 = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "Opis1Y")) + TMarg
        xOpis2 = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "Opis2X")) + LMarg
        yOpis2 = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "Opis2Y")) + TMarg
        xDatum = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "DatumX")) + LMarg
        yDatum = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "DatumY")) + TMarg
        xNaslov = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "NaslovX")) + LMarg
        yNaslov = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "NaslovY")) + TMarg
        xStavki = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "StavkiX")) + LMarg
        yStavki = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "StavkiY")) + TMarg
        xVkKol = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "VkKolX")) + LMarg
        yVkKol = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "VkKolY")) + TMarg
        xTarifi = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "TarifiX")) + LMarg
        yTarifi = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "TarifiY")) + TMarg

        Dim VkTezina As Decimal
        Dim VkDDV As Decimal
        Dim ZaNaplOff As Single
        Dim xZaNapl As Single = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "ZaNaplX")) + LMarg
        Dim yZaNapl As Single = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "ZaNaplY")) + TMarg
        ' ZaNaplOff already includes TMarg. It is later added to yStavki + yVkKol and multiplied
        ' by 3, so the top margin counts again in each of those offsets.
        ZaNaplOff = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "ZaNaplOff")) + TMarg
        xStrana = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "StranaX")) + LMarg
        yStrana = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "StranaY")) + TMarg
        xBanka = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "BankaX")) + LMarg
        yBanka = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "BankaY")) + TMarg
        xSoZbor = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "SoZborX")) + LMarg
        ySoZbor = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "SoZborY")) + TMarg
        FixenKup = Konv.ObjVoStr(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "FixenKup"))

        Dim OETxt As String = ""
        Dim DobavTxt As String = ""
        Dim BrAkt As String = ""
        Dim SifraZa As String = ""

        Dim EMera As String
        Dim PrNid As String = ""

        ' Only the first row of this reader is used. The reader is closed right after the fields
        ' are copied, before any other command runs on the same connection.
        With cdSql
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniDokrSite"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
            .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
            SiteVmet = .ExecuteReader
        End With

        Dim DatumIstek As Date = Today
        Dim ImaDok As Boolean = False
        If SiteVmet.Read Then
            SifraZa = Convert.ToString(SiteVmet!Sifra_Za)
            ' When Sifra_Za is not "3", the org unit appears as issuer or receiver depending on
            ' KojObrazec, and Sifra_Kup is the other party. For a "3" document, Sifra_Prim and the
            ' org unit take the two roles the other way round for each form.
            If SifraZa <> "3" Then
                If KojObrazec = TipObrazec.Trebuvanje OrElse KojObrazec = TipObrazec.Priemnica Then
                    If KojObrazec = TipObrazec.Trebuvanje Then
                        OETxt = "Izdadeno od: " & Convert.ToString(SiteVmet!Sifra_OE).Trim & "  " & Convert.ToString(SiteVmet!ImeOrg).Trim
                    Else
                        OETxt = "Priem vo: " & Convert.ToString(SiteVmet!Sifra_OE).Trim & "  " & Convert.ToString(SiteVmet!ImeOrg).Trim
                    End If
                    DobavTxt = Convert.ToString(SiteVmet!Sifra_Kup) & " " & Convert.ToString(SiteVmet!ImeKup).Trim
                    BrAkt = Convert.ToString(SiteVmet!Identif_Br).Trim
                End If
            ElseIf KojObrazec = TipObrazec.Priemnica Then
                OETxt = "Izdadeno od: " & Convert.ToString(SiteVmet!Sifra_Prim).Trim & "  " & Convert.ToString(SiteVmet!ImePrim).Trim
                DobavTxt = "Priem vo: " & Convert.ToString(SiteVmet!Sifra_OE).Trim & "  " & Convert.ToString(SiteVmet!ImeOrg).Trim
                BrAkt = Convert.ToString(SiteVmet!Identif_Br).Trim
            ElseIf KojObrazec = TipObrazec.Trebuvanje Then
                OETxt = "Izdadeno od: " & Convert.ToString(SiteVmet!Sifra_OE).Trim & "  " & Convert.ToString(SiteVmet!ImeOrg).Trim
                DobavTxt = "Priem vo: " & Convert.ToString(SiteVmet!Sifra_Prim).Trim & "  " & Convert.ToString(SiteVmet!ImePrim).Trim
                BrAkt = Convert.ToString(SiteVmet!Identif_Br).Trim
            End If
            BrIspratnica = Konv.ObjVoStr(SiteVmet!ispratnica)
            SifraOperat = Konv.ObjVoStr(SiteVmet!Sifra_Oper)
            SifraKomerc = Konv.ObjVoStr(SiteVmet!Sifra_Opiz)
            PrNid = Konv.ObjVoStr(SiteVmet!Sifra_Pat)
            SifraNar = Konv.ObjVoStr(SiteVmet!Sifra_Nar)
            SifraNarVid = Konv.ObjVoStr(SiteVmet!Broj_Nar)
            SifraOeNar = Konv.ObjVoStr(SiteVmet!Sifra_OeNar)
            ImaDok = True
            DatumIstek = DateAdd(DateInterval.Day, Convert.ToDouble(SiteVmet!Rok), Convert.ToDateTime(SiteVmet!Datum_Dok))
            FaktPoKol = Convert.ToString(SiteVmet!Sifra_za)
            datumdok = Convert.ToDateTime(SiteVmet!Datum_Dok)
            ' DatumRok is Datum_Dok moved forward by Rok days and formatted as text. A Rok of 15
            ' gives the date 15 days later, and a null Rok goes through Konv.ObjVoInt first. It is
            ' printed at the SoZbor position at the end.
            DatumRok = Format(DateAdd(DateInterval.Day, CDbl(Konv.ObjVoInt(SiteVmet!Rok)), datumdok), "dd/MM/yyyy")
            Mest = Konv.ObjVoStr(SiteVmet!MestoIsporaka).Trim
            ' For a "3" document only Sifra_Prim is read here and SifraObj is emptied. The buyer
            ' and object fields stay unset for the printout.
            If FaktPoKol = "3" Then
                SifraPrim = Convert.ToString(SiteVmet!Sifra_Prim)
                SifraObj = ""
            Else
                KomintentSifra = Convert.ToString(SiteVmet!Sifra_Kup)
                KomintentIme = Convert.ToString(SiteVmet!ImeKup).Trim
                KomintentAdresa = Konv.ObjVoStr(SiteVmet!Adresa).Trim
                KomintentPosta = Konv.ObjVoStr(SiteVmet!Posta).Trim
                KomintentMesto = Konv.ObjVoStr(SiteVmet!SMesto).Trim
                SifraObj = Konv.ObjVoStr(SiteVmet!Sifra_Obj)
                ImeObj = Konv.ObjVoStr(SiteVmet!ImeObj).Trim
                ObjAdresa = Konv.ObjVoStr(SiteVmet!OAdresa).Trim
                ObjMesto = Konv.ObjVoStr(SiteVmet!OSMesto).Trim
            End If
            KojaSmetka = Konv.ObjVoStr(SiteVmet!KojaSmetka)
            TekstPosle = Konv.ObjVoStr(SiteVmet!TekstPosle)
        End If

        SiteVmet.Close()
        ' The place text falls back in order: MestoIsporaka, then the object's place, then the
        ' buyer's place. A leading space is always added because it follows "Mesto:" directly when
        ' printed.
        If Mest = "" AndAlso ObjMesto <> "" Then
            Mest = " " & ObjMesto
        ElseIf Mest = "" AndAlso ObjMesto = "" Then
            Mest = " " & KomintentMesto
        Else
            Mest = " " & Mest
        End If

        ' This check sits after the reader is closed, so the connection is free even when no
        ' header row was found.
        If Not ImaDok Then
            Exit Sub
        End If

        ' A "3" document is skipped when a receiver filter is given and the document's Sifra_Prim
        ' differs from it. An empty SegaIgraOrgEdPrima disables the filter.
        If FaktPoKol = "3" AndAlso SegaIgraOrgEdPrima <> "" AndAlso SifraPrim <> SegaIgraOrgEdPrima Then
            Exit Sub
        End If

        ' "PR" wins for "3" documents whatever the form. Otherwise the two Ispratnica forms give
        ' "IS" and every other form gives "FA".
        If FaktPoKol = "3" Then
            TipOO = "PR"
        ElseIf KojObrazec = TipObrazec.IspratnicaBezVrednost Or KojObrazec = TipObrazec.IspratnicaSoVrednost Then
            TipOO = "IS"
        Else
            TipOO = "FA"
        End If

        ' PecKlient, PecVreme, PecKomerc and PretpriemTxt are not set anywhere else in this
        ' method, so the printing branches below depend on what this call leaves in them.
        NajdiPodZaDok(TipOO, Convert.ToInt32(SifOrgEd), Convert.ToInt32(SifTipDok), PretpriemTxt, "", "", ZiroSmetka, ImeBanka, "", "", "", s1, s2, s3, s4, s5, s6, Fnt1, Fnt2, Fnt3, Fnt4, Fnt5, Fnt6, Fnt7, Fnt8, Koord1, Koord2, Koord3, Broj1, Tekst7, Tekst8, PecKlient, Tekst9, Tekst10, Tekst11, Broj2, Broj3, Tekst12, Koord4, Koord5, Koord6, Koord7, PecKomerc, Tekst13, 0, 0, PecVreme, Koord8, "", "", "", "", "", "")

        ' A bank code on the document replaces the account and bank name from NajdiPodZaDok with
        ' the BankSmetki record. If that record is not found, the earlier values stay.
        If KojaSmetka.Trim <> "" Then
            With SqlKomanda1
                .Connection = modPrv.cn
                .CommandTimeout = TekOpc.TimeOutStd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniMatic"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra", KojaSmetka))
                .Parameters.Add(New SqlParameter("@Tabela", "BankSmetki"))
                SiteVmet = .ExecuteReader
                If SiteVmet.Read Then
                    ZiroSmetka = Konv.ObjVoStr(SiteVmet!Smetka).Trim
                    ImeBanka = Konv.ObjVoStr(SiteVmet!Banka).Trim
                End If
            End With
            SiteVmet.Close()
        End If
        If KojaFirma = "PIL" Then
            PretpriemTxt = ""
        End If

        ' When the patnik record loads, PecKomerc "D" prefixes the code and appends the name, and
        ' "S" prefixes the code only. Any other value leaves the raw code in PrNid.
        If PrNid.Trim <> "" Then
            Dim Bp1 As New BazaPatnici
            If Bp1.Podigni(PrNid, PodigniOpcii.Postoecki, Greska) Then
                If PecKomerc = "D" Then
                    PrNid = "Komercijalist: " & PrNid & " " & Bp1.Ime
                ElseIf PecKomerc = "S" Then
                    PrNid = "Komercijalist: " & PrNid
                End If
            End If
        End If

        DatumStavka = Today

        With SqlKomanda
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            ' FraPodr "A" and "K" use the same procedure and differ only in the @Podr value
            ' passed. Every other value uses sp_StavkiPoDok with no @Podr parameter.
            If TekParam.FraPodr = "A" Then
                .CommandText = "sp_StavkiPoDokPoIme"
            ElseIf TekParam.FraPodr = "K" Then
                .CommandText = "sp_StavkiPoDokPoIme"
            Else
                .CommandText = "sp_StavkiPoDok"
            End If
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
            .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
            .Parameters.Add(New SqlParameter("@Sifra_Prim", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Imadodatna", DBNull.Value))
            If TekParam.FraPodr = "A" OrElse TekParam.FraPodr = "K" Then
                .Parameters.Add(New SqlParameter("@Podr", TekParam.FraPodr))
            End If
            SiteVmet = .ExecuteReader
        End With

        ' BrStav starts at -1 so that after the loop it is the last filled index. With no rows it
        ' stays -1, and the print loop from 0 to -1 runs zero times.
        BrStav = -1
        While SiteVmet.Read
            BrStav += 1
            ' Both arrays grow by one slot per row, so Inparakomer(i) always matches Vidikoj(i).
            ReDim Preserve Vidikoj(BrStav)
            ReDim Preserve Inparakomer(BrStav)

            With Vidikoj(BrStav)
                DatumStavka = Convert.ToDateTime(SiteVmet!datum_dok)
                .STSifra_Art = Convert.ToString(SiteVmet!Sifra_Art)
                .STImeArt = Convert.ToString(SiteVmet!ImeArt)
                .STEdMera = Konv.ObjVoStr(SiteVmet!SEdmera)
                .STDanDokCena = Convert.ToString(SiteVmet!DanDokCena)
                .STDokCena = Convert.ToDecimal(Format(SiteVmet!DokCena, ""))
                .STUces = Konv.ObjVoDec(SiteVmet!uces)
                .STPOsn = Konv.ObjVoDec(SiteVmet!posn)
                .STKolic = Konv.ObjVoDec(SiteVmet!Kolic)
                EMera = .STEdMera
                ' The unit comparison ignores case and trims only the row's unit. When it matches
                ' EdmNabav, the row's quantity goes into STNabCena; otherwise it goes into
                ' STMagCena. Only STNabCena is read back in the print loop.
                If UCase(.STEdMera).Trim = UCase(EdmNabav) Then
                    .STNabCena = Konv.ObjVoDec(SiteVmet!Kolic)
                Else
                    .STMagCena = Konv.ObjVoDec(SiteVmet!Kolic)
                End If

                .STVlIzl = Konv.ObjVoStr(SiteVmet!VlIzl)
                .STImeArt2 = Konv.ObjVoStr(SiteVmet!ImeArt2)
                .STTezina = Konv.ObjVoDec(SiteVmet!BTezina)
                ' ImaKomerc becomes the divisor for the last printed column. Values of 0 or less
                ' leave that column blank.
                Inparakomer(BrStav) = Konv.ObjVoInt(SiteVmet!ImaKomerc)
            End With

        End While
        SiteVmet.Close()

        With PrnoPromenliv
            ' Page height and width come from VisFakt and SirFakt in FaktPec.xml. Stampac names
            ' the target printer.
            .PostaviPrinter(Stampac, VisFakt, SirFakt)
            .PostaviNeDraftFont(TekProm.fontTek, 14)

            ' This block up to the item rows is repeated word for word at each page break below,
            ' so any change here must be made in both places.
            If PretpriemTxt.Trim <> "" Then
                .PostaviY(yImePret)
                .PecatiRed(xImePret, PretpriemTxt)
            End If

            .PostaviFont(KojFontReport)
            If PecVreme = "D" Then
                .PecXY0(0, 0, "Vreme na pe~atewe: " & Format(Now, "dd.MM.yyyy HH:mm:ss"))
            End If
            .PostaviFont("Normal")
            .PostaviY(Kly)
            ' PecKlient "N" replaces the whole buyer and object block with the single fixed line
            ' FixenKup.
            If PecKlient = "N" Then
                .PecatiRed(Klx, FixenKup)
            Else
                .PecatiRed(Klx, KomintentSifra)
                .PecatiRed(Klx, KomintentIme)
                .PecatiRed(Klx, KomintentAdresa)
                .PecatiRed(Klx, KomintentPosta & " " & KomintentMesto)
                .PecatiRed(Klx, "")

                .PecatiRed(Klx, SifraObj & "  " & ImeObj)

                .PecatiRed(Klx, ObjAdresa)
                .PecatiRed(Klx, ObjMesto)
            End If
            .PostaviNeDraftFont(TekProm.fontTek, 14)
            .PostaviY(yNaslov)

            .PecatiRed(xNaslov, UnvFormat.OeDokBroj(SifOrgEd, SifTipDok, BrDok))
            .PostaviFont("Normal")
            .PostaviY(yOpis1)
            .PecatiRed(xOpis1, Format(datumdok, "dd/MM/yyyy") & " Mesto:" & Mest)

            .PostaviY(yStavki)
            .PostaviFont(KojFontReport)

            VisekratFakt = Konv.TxtVoSingle(Zemi.DraftFaktVisProred)

            BrojVStav = -1

            For z = 0 To BrStav
                BrojVStav = BrojVStav + 1

                SifraArt = Vidikoj(z).STSifra_Art
                ImeArt = Vidikoj(z).STImeArt

                ' STDanDokCena "D" means the stored price already includes the STPOsn percentage,
                ' so it is divided out. Example: DokCena 118, POsn 18, Uces 10, Kolic 2 gives
                ' PomDle 100, PomOd 106.20 and PomIzn 20. Otherwise the price lacks the
                ' percentage. DokCena 100 with the same figures gives the same three results
                ' through the second formula.
                If Vidikoj(z).STDanDokCena = "D" Then
                    PomDle = Vidikoj(z).STDokCena / (1 + Vidikoj(z).STPOsn / 100)
                    PomOd = Vidikoj(z).STDokCena * (1 - Vidikoj(z).STUces / 100)
                    PomIzn = Vidikoj(z).STDokCena / (1 + Vidikoj(z).STPOsn / 100) * Vidikoj(z).STKolic * Vidikoj(z).STUces / 100
                Else
                    PomDle = Vidikoj(z).STDokCena
                    PomOd = Vidikoj(z).STDokCena * (1 + Vidikoj(z).STPOsn / 100) * (1 - Vidikoj(z).STUces / 100)
                    PomIzn = Vidikoj(z).STDokCena * Vidikoj(z).STKolic * Vidikoj(z).STUces / 100
                End If

                PomDleT = Format(PomDle, "#,###,###0.00")
                PomOdT = Format(PomOd, "#,###,###0.00")
                ' PomSTD is the per-unit gap between the price after the discount with the
                ' percentage added and the price without either. In the example, 106.20 - 100 =
                ' 6.20.
                PomSTD = Format(PomOd - PomDle, "###,###0.00")

                PomNab = Konv.ObjVoDec(Vidikoj(z).STNabCena)
                VkNab = VkNab + PomNab
                If PomNab <> 0 Then
                    PomNabT = Format(PomNab, "#,###,###0.000")
                Else
                    PomNabT = ""
                End If

                ' This divides the quantity by the row's ImaKomerc; for example, 24 / 6 prints as
                ' 4.0. The guard avoids dividing by zero.
                If Inparakomer(z) > 0 Then
                    PomNabVkMal = Format(Vidikoj(z).STKolic / Inparakomer(z), "#####0.0")
                Else
                    PomNabVkMal = ""
                End If

                PomKol = Konv.ObjVoDec(Vidikoj(z).STKolic)
                VkKol = VkKol + PomKol
                If PomKol <> 0 Then
                    ' For "BULL" the format "#0" rounds quantities to whole numbers, so 2.5 prints
                    ' as a whole number. Zero quantities print as blank for every firm.
                    If KojaFirma = "BULL" Then
                        PomKolT = Format(PomKol, "#0")
                    Else
                        PomKolT = Format(PomKol, "#,###,###0.00")
                    End If
                Else
                    PomKolT = ""
                End If
                PomPOsn = Vidikoj(z).STPOsn
                PomPOsnT = Format(PomPOsn, "#0")
                PomUce = Format(Vidikoj(z).STUces, "#0")
                ' PomDC applies the rate to the undiscounted amount; VkDDV then scales it by the
                ' discount. In the example, 2 * 100 * 18 / 100 = 36, then 36 * 0.9 = 32.40. This
                ' matches what the rate buckets below add.
                PomDC = Vidikoj(z).STKolic * PomDle * PomPOsn / 100
                PomDCT = Format(PomDC, "#,###,###0.00")
                VkDDV = VkDDV + PomDC * (1 - Vidikoj(z).STUces / 100)
                PomDO = PomOd * Vidikoj(z).STKolic
                PomDOT = Format(PomDO, "#,###,###0.00")
                VkIznos = VkIznos + PomDO
                ' PomNDO is quantity times the unit price without the percentage, before discount
                ' (200 in the example). IznosNeto and IznosRabat are reformatted after every row,
                ' so after the loop they hold the grand totals. With no rows they stay "".
                PomNDO = Vidikoj(z).STKolic * PomDle
                VkNeto = VkNeto + PomNDO
                IznosNeto = Format(VkNeto, "#,###,###0.00")
                VkRabat = VkRabat + PomIzn
                IznosRabat = Format(VkRabat, "#,###,###0.00")

                ' Each row adds quantity times BTezina divided by 1000. For example, 2 * 500 /
                ' 1000 adds 1.000.
                VkTezina = VkTezina + Vidikoj(z).STKolic * Vidikoj(z).STTezina / 1000

                ' Rows with a rate above 0 and below 15 go to the low bucket, rows at 15 or above
                ' go to the high bucket, and rows at 0 or below go to neither. The base is the
                ' discounted amount without the percentage (90 * 2 = 180 in the example). The
                ' percentage part is PomOd minus that base per unit, times quantity (32.40). Each
                ' bucket keeps the rate of the last row that fell into it, so mixed rates within a
                ' bucket print under one rate.
                If Vidikoj(z).STPOsn < 15 AndAlso Vidikoj(z).STPOsn > 0 Then
                    DanNiska = DanNiska + (PomOd - PomDle * (1 - Vidikoj(z).STUces / 100)) * Vidikoj(z).STKolic
                    OsnNiska = OsnNiska + PomDle * (1 - Vidikoj(z).STUces / 100) * Vidikoj(z).STKolic
                    StapkaNiska = Vidikoj(z).STPOsn
                ElseIf Vidikoj(z).STPOsn >= 15 Then
                    DanVisoka = DanVisoka + (PomOd - PomDle * (1 - Vidikoj(z).STUces / 100)) * Vidikoj(z).STKolic
                    OsnVisoka = OsnVisoka + PomDle * (1 - Vidikoj(z).STUces / 100) * Vidikoj(z).STKolic
                    StapkaVisoka = Vidikoj(z).STPOsn
                End If

                ' dbCollPodTmp counts rows on the current page, and dbCollPodSummGO is the running
                ' row number that gets printed. With BrStavki 20, row 21 starts page 2, and the
                ' counter resets to 1 because that row is the first on the new page. A BrStavki of
                ' 0 or less makes every row, the first included, start a new page.
                dbCollPodTmp = dbCollPodTmp + 1
                dbCollPodSummGO = dbCollPodSummGO + 1
                If dbCollPodTmp > BrStavki Then
                    dbCollPodTmp = 1
                    .NovaStrana()
                    BrStrana += 1
                    If PretpriemTxt.Trim <> "" Then
                        .PostaviY(yImePret)
                        .PecatiRed(xImePret, PretpriemTxt)
                    End If

                    .PostaviFont(KojFontReport)
                    If PecVreme = "D" Then
                        ' Later pages print the time with slashes in the date, while the first
                        ' page uses dots.
                        .PecXY0(0, 0, "Vreme na pe~atewe: " & Format(Now, "dd/MM/yyyy HH:mm:ss"))
                    End If
                    .PostaviFont("Normal")
                    .PostaviY(Kly)
                    If PecKlient = "N" Then
                        .PecatiRed(Klx, FixenKup)
                    Else
                        .PecatiRed(Klx, KomintentSifra)
                        .PecatiRed(Klx, KomintentIme)
                        .PecatiRed(Klx, KomintentAdresa)
                        .PecatiRed(Klx, KomintentPosta & " " & KomintentMesto)
                        .PecatiRed(Klx, "")

                        .PecatiRed(Klx, SifraObj & "  " & ImeObj)

                        .PecatiRed(Klx, ObjAdresa)
                        .PecatiRed(Klx, ObjMesto)
                    End If
                    .PostaviNeDraftFont(TekProm.fontTek, 14)
                    .PostaviY(yNaslov)

                    .PecatiRed(xNaslov, UnvFormat.OeDokBroj(SifOrgEd, SifTipDok, BrDok))
                    .PostaviFont("Normal")
                    .PostaviY(yOpis1)
                    .PecatiRed(xOpis1, Format(datumdok, "dd/MM/yyyy") & " Mesto:" & Mest)

                    .PostaviFont(KojFontReport)
                    .PostaviY(yStavki)
                End If

                ' The row uses fixed-width columns. The number is 4 wide, the code is padded to 6,
                ' and the name is cut to 28 characters, with code and name together padded to 37.
                ' The unit is padded to 4, followed by quantity 13, price 12, amount 12, discount
                ' 6, price after discount 10, rate 6, difference 15 and the ImaKomerc column 6.
                ' PadLeft and PadRight never shorten text, so a longer value shifts every column
                ' to its right.
                .PecatiRed(xStavki, Format(dbCollPodSummGO, "#0").PadLeft(4) & "  " & (SifraArt.PadRight(6) & "  " & Mid(ImeArt.Trim, 1, 28)).PadRight(37) & Vidikoj(z).STEdMera.Trim.PadRight(4) & PomKolT.PadLeft(13) & PomDleT.PadLeft(12) & Format(PomNDO, "#,###,###0.00").PadLeft(12) & PomUce.PadLeft(6) & PomOdT.PadLeft(10) & PomPOsnT.PadLeft(6) & PomSTD.PadLeft(15) & PomNabVkMal.PadLeft(6))

            Next

            ' The footer position is fixed relative to yStavki and does not depend on how many
            ' rows the last page holds.
            .PostaviY(yStavki + yVkKol)
            VkOsn = OsnNiska + OsnVisoka
            .PostaviFont("Normal")

            ' The 28-character heading is followed by the pre-discount total right-aligned in 43
            ' characters. The discount total sits on the next line at the same width so the two
            ' line up.
            .PecatiRed(xStavki, "%       Osnovica         DDV" & IznosNeto.PadLeft(43))
            yPoz = yStavki + yVkKol + ZaNaplOff
            .PostaviY(yPoz)
            .PecatiRed(xStavki, "----------------------------" & IznosRabat.PadLeft(43))

            ' The low-rate line and the high-rate line each show rate, base and percentage amount.
            ' VkDDV is appended only to the high-rate line, in the same 43-wide column as the
            ' totals above.
            .PecatiRed(xStavki, Format(StapkaNiska, "#0").PadRight(4) + Format(OsnNiska, "#,###,###0.00").PadLeft(12) + Format(DanNiska, "#,###,###0.00").PadLeft(12))
            .PecatiRed(xStavki, Format(StapkaVisoka, "#0").PadRight(4) + Format(OsnVisoka, "#,###,###0.00").PadLeft(12) + Format(DanVisoka, "#,###,###0.00").PadLeft(12) + Format(VkDDV, "#,###,###0.00").PadLeft(43))
            .PecatiRed(xStavki, "----------------------------")
            ' The grand line sits 3 ZaNaplOff below the first footer block and shows the two
            ' bucket bases summed, the two percentage amounts summed, and VkIznos, the sum of
            ' price after discount times quantity over all rows.
            .PostaviY(yPoz + 3 * ZaNaplOff)
            .PecatiRed(xStavki, "    " + Format(OsnVisoka + OsnNiska, "#,###,###0.00").PadLeft(12) + Format(DanVisoka + DanNiska, "#,###,###0.00").PadLeft(12) + Format(VkIznos, "###,###,###,###0.00").PadLeft(43))
            .PecatiRed(xStavki, "Vkupna bruto te`ina: " + Format(VkTezina, "#,###,###0.000"))
            .PostaviY(ySoZbor)

            ' Only the due date computed from Datum_Dok and Rok is printed at the SoZbor position.
            .PecatiRed(xSoZbor, DatumRok)

        End With

        ' Output is finished only after the whole footer is written. DoEvents then lets the window
        ' process pending messages before the method returns.
        PrnoPromenliv.ZavrsiPrinter(0, "")
        Application.DoEvents()

    End Sub

End Class
