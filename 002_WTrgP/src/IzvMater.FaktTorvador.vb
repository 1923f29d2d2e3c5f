' Prints one stored document, identified by organisational unit, document type and number, as an
' invoice-style form on the printer named in a layout XML file, with every block placed at
' coordinates from that file. Header data comes from sp_PodigniDokrSite, an optional bank account
' override from sp_PodigniMatic, and the item rows from sp_StavkiPoDok or sp_StavkiPoDokPoIme; the
' item rows are buffered into an array before anything is printed. The item loop prints one
' fixed-width row per item, accumulates the net, discount, tax and gross totals, and repeats the
' page header whenever the per-page item limit is passed. The totals and the gross amount in words
' are printed after the loop. PostaviPrinter must run before any output and ZavrsiPrinter closes
' the job at the end.
Imports System.Data.SqlClient

Partial Public Class IzvMater

    ''' <summary>
    ''' Returns without printing when the document type cannot be loaded, when no header row is
    ''' found, or when a Sifra_Za "3" document's receiver differs from a non-empty
    ''' SegaIgraOrgEdPrima. SifOrgEd and SifTipDok must be numeric strings that fit Int16 and BrDok
    ''' one that fits Int32, because System.Convert turns them into query parameters and throws
    ''' otherwise.
    ''' </summary>
    Private Shared Sub FaktTorvador(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal SifTipDok As String, _
    ByVal BrDok As String, ByVal SegaIgraOrgEdPrima As String, ByVal KojObrazec As TipObrazec, _
    ByVal PoOpseg As Boolean, ByVal Smetka As DaNe, ByVal KojaFirma As String)

        ' Every X coordinate below gets LTMarg added and every Y gets TTMarg, so the XML holds
        ' positions relative to the form's left and top margins.
        Dim LTMarg, TTMarg, IPXMarg, IPYMarg, SBXMarg, SBYMarg, O1XMarg, O1YMarg, DXMarg, _
            DYMarg, NXMarg, NYMarg, SXMarg, SYMarg, FXMarg, FYMarg, KomX, KomY, ImePretX, ImePretY, _
            BankaX, BankaY, SoZborX, SoZborY As Single
        Dim Raboten, TabN As New SqlClient.SqlCommand
        Dim TabD As New SqlCommand
        Dim stBankaJas As String = TekParam.ZemiStr("CijaFakt").Trim
        Dim BrStavki As Short
        Dim SirFakt As Short
        Dim VisFakt As Short
        Dim SifTab As String = "sp_StavkiPoDok"
        Dim KojiPrinter As New PrnDraft.DraftPrn
        Dim DistVal, FraStil As String
        Dim cen7, cen8 As Single
        Dim Strana As Integer = 1
        Dim KojTipDok As New BazaTipDok
        Dim OrgEd As New BazaOrgEd
        Dim Greska As Greski
        Dim pom1 As Integer = 0

        Dim IzdadenoOd, Smestuvanje, Manipulirano As String
        Dim DodMomentalno As String = ""
        Dim FaktTekst2 As String = ""
        Dim VrskiPriB As String = ""
        Dim DrPreden As String = ""
        Dim JaKomint As String = ""
        Dim JaOpera As String = ""
        Dim PrimenoOd As String = ""
        Dim DanOrg As String = ""
        Dim TekstPosle As String = ""

        ' Printing stops here if the SifTipDok record cannot be loaded as an existing document
        ' type.
        If Not KojTipDok.Podigni(SifTipDok, PodigniOpcii.Postoecki, Greska) Then
            Exit Sub
        End If

        ' Zemi.Draft15 equal to "D" swaps the "Condensed" font name for "Cond15"; DistVal is then
        ' used for the item rows, the test timestamp and the page number.
        Dim FaktBul As String = Zemi.Draft15
        DistVal = "Condensed"
        If FaktBul = "D" Then
            DistVal = "Cond15"
        End If
        FraStil = TekParam.ZemiStr("pakuv_draft")

        Dim aktVoPril, DaliOsnovica As String
        ' fra_stil is split by position: its first character goes to aktVoPril and its second to
        ' DaliOsnovica, so "XC" gives "X" and "C", while a one-character value leaves DaliOsnovica
        ' empty.
        aktVoPril = TekParam.ZemiStr("fra_stil")
        DaliOsnovica = ""
        If aktVoPril.Length > 1 Then
            DaliOsnovica = aktVoPril.Substring(1, 1)
            aktVoPril = aktVoPril.Substring(0, 1)
        End If
        Dim BrisiKol As Integer = 0
        ' A second character of "C" sets BrisiKol to 11 and turns DaliOsnovica into "D".
        If DaliOsnovica = "C" Then
            BrisiKol = 11
            DaliOsnovica = "D"
        End If

        Dim Detmp As New ZemiVirman
        ' All layout settings come from FaktPec.xml in the configuration folder: the printer name,
        ' the unit name that marks net-weight rows, rows per page, form size and the X/Y of each
        ' printed block.
        Dim Podpora As String = Konv.ObjVoStr(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "Stampac"))
        Dim EdmKg As String = Konv.ObjVoStr(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "Edm"))
        ' BrStavki is the number of item rows per page; the item loop starts a new page once its
        ' per-page counter passes this value.
        BrStavki = Konv.TxtVoInt16(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "BrStavki"))
        SirFakt = Konv.TxtVoInt16(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "SirFakt"))
        VisFakt = Konv.TxtVoInt16(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "VisFakt"))
        ' The margins are read as Int16 and added to each coordinate below; for example KomintX 20
        ' with LMarg 5 gives KomX 25.
        LTMarg = Konv.TxtVoInt16(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "LMarg"))
        TTMarg = Konv.TxtVoInt16(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "TMarg"))
        KomX = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "KomintX")) + LTMarg
        KomY = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "KomintY")) + TTMarg
        ImePretX = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "ImePretX")) + LTMarg
        ImePretY = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "ImePretY")) + TTMarg
        IPXMarg = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "SerBrX")) + LTMarg
        IPYMarg = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "SerBrY")) + TTMarg
        SBXMarg = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "Opis1X")) + LTMarg
        SBYMarg = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "Opis1Y")) + TTMarg
        O1XMarg = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "Opis2X")) + LTMarg
        O1YMarg = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "Opis2Y")) + TTMarg
        DXMarg = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "DatumX")) + LTMarg
        DYMarg = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "DatumY")) + TTMarg
        NXMarg = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "NaslovX")) + LTMarg
        NYMarg = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "NaslovY")) + TTMarg
        SXMarg = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "StavkiX")) + LTMarg
        SYMarg = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "StavkiY")) + TTMarg
        FXMarg = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "VkKolX")) + LTMarg
        FYMarg = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "VkKolY")) + TTMarg
        cen7 = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "TarifiX")) + LTMarg
        cen8 = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "TarifiY")) + TTMarg
        Dim ZaNaplX, ZaNaplY, ZaNaplOff, spe, spe2 As Single
        ZaNaplX = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "ZaNaplX")) + LTMarg
        ZaNaplY = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "ZaNaplY")) + TTMarg
        ' ZaNaplOff is the vertical step between the total lines after the items, and it also gets
        ' TTMarg added, so with ZaNaplOff 4 and TMarg 2 each total sits 6 units below the previous
        ' one.
        ZaNaplOff = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "ZaNaplOff")) + TTMarg
        ' spe and spe2 place the "Strana:" page number, which is printed only on continuation
        ' pages.
        spe = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "StranaX")) + LTMarg
        spe2 = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "StranaY")) + TTMarg
        BankaX = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "BankaX")) + LTMarg
        BankaY = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "BankaY")) + TTMarg
        SoZborX = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "SoZborX")) + LTMarg
        SoZborY = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(modPrv.PatekaKonfig, "FaktPec.xml", "SoZborY")) + TTMarg

        Dim VrskiSigB As String
        IzdadenoOd = ""
        Smestuvanje = ""
        Manipulirano = ""
        VrskiSigB = ""

        Dim sifkup, FaktTekst1, DrAdresa, DrPosta, DrMesto, Sifra_Kup, PriDatRokIs, PriDrAdresa, PriDrPosta, PriDrMesto As String
        Dim DrProdMesto, Narac, Broj_Nar, SifraAe, KojaSmetka As String
        Dim DatumDokTmp As Date

        ' sp_PodigniDokrSite returns the document header; only its first row is read.
        TabD.Connection = modPrv.cn
        TabD.CommandTimeout = TekOpc.TimeOutGolem
        TabD.CommandType = CommandType.StoredProcedure
        TabD.CommandText = "sp_PodigniDokrSite"
        TabD.Parameters.Clear()
        TabD.Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", System.Convert.ToInt16(SifOrgEd)))
        TabD.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", System.Convert.ToInt16(SifTipDok)))
        TabD.Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", System.Convert.ToInt32(BrDok)))
        ' The reader holds the shared connection modPrv.cn until it is closed in the Finally
        ' block, which has to happen before the later commands on the same connection run.
        Dim DatVoBroj As SqlDataReader = TabD.ExecuteReader
        TabD = Nothing
        ' DatDoKoga defaults to today and is replaced by Datum_Dok plus Rok days when a header row
        ' is found.
        Dim DatDoKoga As Date = Date.Today
        Dim Pronajdeno As Boolean = False
        Try
        If DatVoBroj.Read Then
            ' Sifra_Za "3" reverses the roles: the Sifra_Prim party becomes the issuer and
            ' Sifra_OE the receiver; for any other value only the Trebuvanje and Priemnica forms
            ' fill these three texts.
            VrskiSigB = System.Convert.ToString(DatVoBroj("Sifra_Za"))
            If VrskiSigB <> "3" Then
                If KojObrazec = TipObrazec.Trebuvanje OrElse KojObrazec = TipObrazec.Priemnica Then
                    If KojObrazec = TipObrazec.Trebuvanje Then
                        IzdadenoOd = "Izdadeno od: " & System.Convert.ToString(DatVoBroj("Sifra_OE")).Trim & "  " & System.Convert.ToString(DatVoBroj("ImeOrg")).Trim
                    Else
                        IzdadenoOd = "Priem vo: " & System.Convert.ToString(DatVoBroj("Sifra_OE")).Trim & "  " & System.Convert.ToString(DatVoBroj("ImeOrg")).Trim
                    End If
                    Smestuvanje = System.Convert.ToString(DatVoBroj("Sifra_Kup")) & " " & System.Convert.ToString(DatVoBroj("ImeKup")).Trim
                    Manipulirano = System.Convert.ToString(DatVoBroj("Identif_Br")).Trim
                End If

            Else
                If KojObrazec = TipObrazec.Priemnica Then
                    IzdadenoOd = "Izdadeno od: " & System.Convert.ToString(DatVoBroj("Sifra_Prim")).Trim & "  " & System.Convert.ToString(DatVoBroj("ImePrim")).Trim
                    Smestuvanje = "Priem vo: " & System.Convert.ToString(DatVoBroj("Sifra_OE")).Trim & "  " & System.Convert.ToString(DatVoBroj("ImeOrg")).Trim
                    Manipulirano = System.Convert.ToString(DatVoBroj("Identif_Br")).Trim
                ElseIf KojObrazec = TipObrazec.Trebuvanje Then
                    IzdadenoOd = "Izdadeno od: " & System.Convert.ToString(DatVoBroj("Sifra_OE")).Trim & "  " & System.Convert.ToString(DatVoBroj("ImeOrg")).Trim
                    Smestuvanje = "Priem vo: " & System.Convert.ToString(DatVoBroj("Sifra_Prim")).Trim & "  " & System.Convert.ToString(DatVoBroj("ImePrim")).Trim
                    Manipulirano = System.Convert.ToString(DatVoBroj("Identif_Br")).Trim
                End If
            End If
            ' NaslovDok, upper-cased, is the title printed before the formatted document number on
            ' the first page.
            PrimenoOd = UCase(System.Convert.ToString(DatVoBroj("NaslovDok"))).Trim
            DrPreden = Konv.ObjVoStr(DatVoBroj("ispratnica"))
            JaKomint = Konv.ObjVoStr(DatVoBroj("Sifra_Oper"))
            JaOpera = Konv.ObjVoStr(DatVoBroj("Sifra_Opiz"))
            DanOrg = Konv.ObjVoStr(DatVoBroj("Sifra_Pat"))
            Narac = Konv.ObjVoStr(DatVoBroj("Sifra_Nar"))
            Broj_Nar = Konv.ObjVoStr(DatVoBroj("Broj_Nar"))
            SifraAe = Konv.ObjVoStr(DatVoBroj("Sifra_OeNar"))

            ' Pronajdeno records that a header row was read; if it stays False the method returns
            ' right after the reader is closed.
            Pronajdeno = True

            ' The due date is the document date moved forward by Rok days, so a document dated the
            ' 1st of a 30-day month with Rok 15 is due on the 16th.
            DatDoKoga = DateAdd(DateInterval.Day, System.Convert.ToDouble(DatVoBroj("Rok")), System.Convert.ToDateTime(DatVoBroj("Datum_Dok")))
            ' Sifra_za differs from Sifra_Za above only in case; SqlDataReader falls back to a
            ' case-insensitive name match, so VrskiPriB and VrskiSigB hold the same value.
            VrskiPriB = System.Convert.ToString(DatVoBroj("Sifra_za"))

            DatumDokTmp = System.Convert.ToDateTime(DatVoBroj("Datum_Dok"))

            ' MestoIsporaka is the delivery place that is appended after the document date in the
            ' second header column.
            DrProdMesto = Konv.ObjVoStr(DatVoBroj("MestoIsporaka")).Trim
            ' When Sifra_Za is "3", FaktTekst2 is set, Sifra_Kup and PriDatRokIs are blank, and the
            ' other customer and delivery-site fields stay unassigned.
            If VrskiPriB = "3" Then
                ' FaktTekst2 keeps the receiver code, which is compared with SegaIgraOrgEdPrima
                ' below.
                FaktTekst2 = System.Convert.ToString(DatVoBroj("Sifra_Prim"))
                Sifra_Kup = ""
                PriDatRokIs = ""
            Else
                ' These customer fields feed the block at KomX/KomY, and Sifra_Obj with ImeObj
                ' feed the last line of the second header column.
                sifkup = System.Convert.ToString(DatVoBroj("Sifra_Kup"))
                FaktTekst1 = System.Convert.ToString(DatVoBroj("ImeKup")).Trim
                DrAdresa = Konv.ObjVoStr(DatVoBroj("Adresa")).Trim
                DrPosta = Konv.ObjVoStr(DatVoBroj("Posta")).Trim
                DrMesto = Konv.ObjVoStr(DatVoBroj("SMesto")).Trim
                Sifra_Kup = Konv.ObjVoStr(DatVoBroj("Sifra_Obj"))
                PriDatRokIs = Konv.ObjVoStr(DatVoBroj("ImeObj")).Trim
                PriDrAdresa = Konv.ObjVoStr(DatVoBroj("OAdresa")).Trim
                PriDrPosta = Konv.ObjVoStr(DatVoBroj("OPosta")).Trim
                PriDrMesto = Konv.ObjVoStr(DatVoBroj("OSMesto")).Trim
            End If
            ' A non-blank KojaSmetka selects a bank account that replaces the one found by
            ' NajdiPodZaDok.
            KojaSmetka = Konv.ObjVoStr(DatVoBroj("KojaSmetka"))
            TekstPosle = Konv.ObjVoStr(DatVoBroj("TekstPosle"))
        End If
        Finally
        DatVoBroj.Close()
        End Try

        ' The delivery place falls back from MestoIsporaka to the object's OSMesto and then to the
        ' customer's SMesto; the result gets a leading space because it is appended directly after
        ' the date, so an empty MestoIsporaka with OSMesto "X" gives " X".
        If DrProdMesto = "" AndAlso PriDrMesto <> "" Then
            DrProdMesto = " " & PriDrMesto
        Else
            If DrProdMesto = "" AndAlso PriDrMesto = "" Then
                DrProdMesto = " " & DrMesto
            Else
                DrProdMesto = " " & DrProdMesto
            End If
        End If

        If Pronajdeno = False Then Exit Sub
        ' The receiver filter compares Sifra_Prim with SegaIgraOrgEdPrima exactly, without
        ' trimming either side.
        If VrskiPriB = "3" AndAlso SegaIgraOrgEdPrima <> "" Then
            If FaktTekst2 <> SegaIgraOrgEdPrima Then
                Exit Sub
            End If
        End If
        ' SegaTipBaraj selects which print settings NajdiPodZaDok looks up: "PR" for Sifra_Za "3",
        ' "IS" for the two dispatch-note forms, and "FA" for every other case.
        Dim SegaTipBaraj As String
        If VrskiPriB = "3" Then
            SegaTipBaraj = "PR"
        Else
            If KojObrazec = TipObrazec.IspratnicaBezVrednost Or KojObrazec = TipObrazec.IspratnicaSoVrednost Then
                SegaTipBaraj = "IS"
            Else
                SegaTipBaraj = "FA"
            End If
        End If

        Dim ImePret, DrBrSmetka, DrBankaNaziv, EnDraftProba, percena As String
        Dim PodTekst1, PodTekst2, PodTekst3, PodTekst4, PodTekst5, PodTekst6, PodTekst7 As String
        Dim PodOpis1, PodOpis2, PodOpis3, PodOpis4, PodOpis5, PodOpis6, PodOpis7 As String
        Dim Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8 As Font
        Dim Koord1, Koord2, Koord3, Koord4, Koord5, Koord6, Koord7, Koord8 As Koordinati
        Dim PodBroj1, PodBroj2, PodBroj3 As Integer

        ' Of the many arguments passed here, this method later reads only ImePret, DrBrSmetka,
        ' DrBankaNaziv, percena and EnDraftProba.
        NajdiPodZaDok(SegaTipBaraj, System.Convert.ToInt32(SifOrgEd), System.Convert.ToInt32(SifTipDok), ImePret, "", "", _
                      DrBrSmetka, DrBankaNaziv, "", "", "", _
                      PodTekst1, PodTekst2, PodTekst3, PodTekst4, PodTekst5, PodTekst6, _
                      Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8, Koord1, Koord2, Koord3, _
                      PodBroj1, PodOpis1, PodOpis2, PodOpis3, PodOpis4, PodOpis5, PodOpis6, PodBroj2, PodBroj3, PodTekst7, _
                      Koord4, Koord5, Koord6, Koord7, percena, PodOpis7, 0, 0, EnDraftProba, Koord8, _
                      "", "", "", "", "", "")

        ' The account is read with sp_PodigniMatic from table BankSmetki, and Smetka and Banka
        ' overwrite the account lines only when a row comes back.
        If KojaSmetka.Trim <> "" Then
            TabN.Connection = modPrv.cn
            TabN.CommandTimeout = TekOpc.TimeOutStd
            TabN.CommandType = CommandType.StoredProcedure
            TabN.CommandText = "sp_PodigniMatic"
            TabN.Parameters.Clear()
            TabN.Parameters.Add(New SqlClient.SqlParameter("@Sifra", KojaSmetka))
            TabN.Parameters.Add(New SqlClient.SqlParameter("@Tabela", "BankSmetki"))
            Dim VoBroj As SqlDataReader = TabN.ExecuteReader
            If VoBroj.Read Then
                DrBrSmetka = Konv.ObjVoStr(VoBroj("Smetka")).Trim
                DrBankaNaziv = Konv.ObjVoStr(VoBroj("Banka")).Trim
            End If
            TabN = Nothing
            VoBroj.Close()
        End If

        ' For this one KojaFirma value the header name is cleared, so the ImePret line is skipped
        ' on every page.
        If KojaFirma = "PIL" Then
            ImePret = ""
        End If
        ' When the salesperson code loads, percena "D" makes DanOrg a label with code and name,
        ' "S" a label with the code only, and any other value leaves the bare code.
        If DanOrg.Trim <> "" Then
            Dim DDod As New BazaPatnici
            If DDod.Podigni(DanOrg, PodigniOpcii.Postoecki, Greska) Then
                If percena = "D" Then
                    DanOrg = "Komercijalist: " & DanOrg & " " & DDod.Ime
                ElseIf percena = "S" Then
                    DanOrg = "Komercijalist: " & DanOrg
                End If
            End If
        End If

        Dim DatumRR As Date = Date.Today
        Raboten.Connection = modPrv.cn
        Raboten.CommandTimeout = TekOpc.TimeOutGolem
        Raboten.CommandType = CommandType.StoredProcedure
        Raboten.Parameters.Clear()

        ' FraPodr "A" or "K" chooses sp_StavkiPoDokPoIme and adds @Podr with that letter; any
        ' other value uses sp_StavkiPoDok without @Podr.
        If TekParam.FraPodr = "A" Then
            Raboten.CommandText = "sp_StavkiPoDokPoIme"
        ElseIf TekParam.FraPodr = "K" Then
            Raboten.CommandText = "sp_StavkiPoDokPoIme"
        Else
            Raboten.CommandText = "sp_StavkiPoDok"
        End If
        Raboten.Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", System.Convert.ToInt16(SifOrgEd)))
        Raboten.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", System.Convert.ToInt16(SifTipDok)))
        Raboten.Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", System.Convert.ToInt32(BrDok)))
        ' The receiver and extra-data filters are passed as DBNull.
        Raboten.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", DBNull.Value))
        Raboten.Parameters.Add(New SqlClient.SqlParameter("@Imadodatna", DBNull.Value))

        If TekParam.FraPodr = "A" OrElse TekParam.FraPodr = "K" Then
            Raboten.Parameters.Add(New SqlClient.SqlParameter("@Podr", TekParam.FraPodr))
        End If

        ' All rows are copied into Stavki before printing starts; tr ends as the index of the last
        ' row, or -1 when the document has no items.
        Dim VoBr As SqlDataReader = Raboten.ExecuteReader
        Raboten = Nothing
        Dim Stavki() As Stavr
        Dim nn33() As Integer
        Dim amj As String
        Dim vo As Integer
        Dim tr As Integer = -1
        While VoBr.Read
            tr = tr + 1
            ' Both arrays grow by one element per row and keep earlier rows, so nn33 stays
            ' index-aligned with Stavki.
            ReDim Preserve Stavki(tr)
            ReDim Preserve nn33(tr)

            vo = tr
            DatumRR = System.Convert.ToDateTime(VoBr("datum_dok"))
            Stavki(vo).STSifra_Art = System.Convert.ToString(VoBr("Sifra_Art"))
            Stavki(vo).STImeArt = System.Convert.ToString(VoBr("ImeArt"))
            Stavki(vo).STEdMera = Konv.ObjVoStr(VoBr("SEdmera"))
            Stavki(vo).STDanDokCena = System.Convert.ToString(VoBr("DanDokCena"))
            ' DokCena goes through Format and is then parsed back to Decimal.
            Stavki(vo).STDokCena = System.Convert.ToDecimal(Format(VoBr("DokCena")))
            Stavki(vo).STUces = Konv.ObjVoDec(VoBr("uces"))
            Stavki(vo).STPOsn = Konv.ObjVoDec(VoBr("posn"))
            Stavki(vo).STKolic = Konv.ObjVoDec(VoBr("Kolic"))
            amj = Stavki(vo).STEdMera
            ' The quantity goes to STNabCena when the trimmed, upper-cased unit equals the
            ' upper-cased EdmKg, otherwise to STMagCena; with EdmKg "kg", a unit of "KG " counts
            ' as net weight, and the two fields are totalled separately in the loop.
            If UCase(Stavki(vo).STEdMera).Trim = UCase(EdmKg) Then
                Stavki(vo).STNabCena = Konv.ObjVoDec(VoBr("Kolic"))
            Else
                Stavki(vo).STMagCena = Konv.ObjVoDec(VoBr("Kolic"))
            End If
            Stavki(vo).STVlIzl = Konv.ObjVoStr(VoBr("VlIzl"))
            Stavki(vo).STImeArt2 = Konv.ObjVoStr(VoBr("ImeArt2"))
            nn33(tr) = Konv.ObjVoInt(VoBr("ImaKomerc"))
        End While
        VoBr.Close()

        ' The printer must be configured before any output; the size-14 font set next is used for
        ' the ImePret header.
        KojiPrinter.PostaviPrinter(Podpora, VisFakt, SirFakt)
        KojiPrinter.PostaviNeDraftFont(TekProm.fontTek, 14)

        If ImePret.Trim <> "" Then
            KojiPrinter.PostaviY(ImePretY)
            KojiPrinter.PecatiRed(ImePretX, ImePret)
        End If

        KojiPrinter.PostaviFont(DistVal)
        ' EnDraftProba "D" prints a timestamp at the page origin, here and on every continuation
        ' page.
        If EnDraftProba = "D" Then
            KojiPrinter.PecXY0(0.0, 0, "Vreme na pe~atewe: " & Format(System.DateTime.Now, "dd.MM.yyyy HH:mm:ss"))
        End If

        KojiPrinter.PostaviFont("Normal")
        ' The bank and customer blocks printed here are repeated field by field in the page-break
        ' branch, so a change to one must be made in both places.
        KojiPrinter.PostaviY(BankaY)
        KojiPrinter.PecatiRed(BankaX, DrBrSmetka)
        KojiPrinter.PecatiRed(BankaX, DrBankaNaziv)
        KojiPrinter.PostaviY(KomY)
        KojiPrinter.PecatiRed(KomX, sifkup)
        KojiPrinter.PecatiRed(KomX, FaktTekst1)
        KojiPrinter.PecatiRed(KomX, DrAdresa)
        KojiPrinter.PecatiRed(KomX, DrPosta & " " & DrMesto)

        KojiPrinter.PostaviFont("Normal")
        KojiPrinter.PostaviNeDraftFont(TekProm.fontTek, 12)

        KojiPrinter.PostaviY(NYMarg)
        ' The first page prints NaslovDok with the formatted number in the size-12 font;
        ' continuation pages print only the number, in size 14.
        KojiPrinter.PecatiRed(NXMarg, PrimenoOd & " " & UnvFormat.OeDokBroj(SifOrgEd, SifTipDok, BrDok))
        KojiPrinter.PostaviFont("Normal")
        ' Both header columns start at SBYMarg: the first holds the ispratnica text, the unit code
        ' and the date, and the second at O1XMarg holds the date with the delivery place, the due
        ' date and the object code and name.
        KojiPrinter.PostaviY(SBYMarg)
        KojiPrinter.PecatiRed(SBXMarg, DrPreden.Trim)
        KojiPrinter.PecatiRed(SBXMarg, SifOrgEd)
        KojiPrinter.PecatiRed(SBXMarg, Format(DatumDokTmp, "dd/MM/yyyy"))

        KojiPrinter.PostaviY(SBYMarg)
        KojiPrinter.PecatiRed(O1XMarg, Format(DatumDokTmp, "dd/MM/yyyy") & DrProdMesto)
        KojiPrinter.PecatiRed(O1XMarg, Format(DatDoKoga, "dd/MM/yyyy"))

        KojiPrinter.PecatiRed(O1XMarg, Sifra_Kup & "  " & PriDatRokIs.Trim)

        KojiPrinter.PostaviY(SYMarg)

        KojiPrinter.PostaviFont(DistVal)

        Dim PrebZemiLinija As Single = Konv.TxtVoSingle(Zemi.DraftFaktVisProred)

        Dim PrevkupenKKolicinaNeto, PrevkupenMKolicinaNeznaizaiBruto, PrevkupenDanokKolicinaPaketi, PrevkupenDanokKolicinaNeznaizaiBruto As Decimal
        Dim PrevkupenPopustPaketi, PrevsamNeto As Decimal
        Dim PrevkupenDanokKolicinaMagVrednostEdinica, PrevkupenDanokKolicinaMagVrednostEdinica2 As Decimal
        Dim PrevkupenDanokKolicinaMagVrednostEpromil, PrevkupenDanokKolicinaMagVrednostEpromil2 As Decimal
        ' The two running totals start as formatted zero, so "0.00" is printed when the document
        ' has no items.
        Dim ZbirPrv As String = Format(0D, "#,###,###0.00")
        Dim ZbZaIspVkol As String = Format(0D, "#,###,###0.00")
        Dim BrojacStazaJas As Integer

        ' The loop runs from 0 to tr; with no rows tr is -1, the body never runs, and only the
        ' header and zero totals are printed.
        Dim kol0 As Integer = -1
        Dim BrKol As Integer = 0
        For kl = 0 To tr
            kol0 = kol0 + 1
            Dim ind As Integer = kl
            Dim k1, k2 As String
            Dim cenPrv, cenVt, PdvStr, NetoStr As String
            Dim ZbirVt, Popust1, Uces1 As String
            Dim ZbZaIsp As String
            Dim CenPrvBezPdv, CenVtBezPdv, ZkKolBezPdv, ZkKol As Decimal

            k1 = Stavki(ind).STSifra_Art
            k2 = Stavki(ind).STImeArt

            ' With STDanDokCena "D" the stored price already includes tax: price 118 at rate 18
            ' and discount 10 gives net 118/1.18*0.9 = 90 and gross 118*0.9 = 106.2; otherwise a
            ' net price of 100 gives the same 90 and 106.2. ZkKolBezPdv is the discount amount, 20
            ' for quantity 2 in both cases.
            If Stavki(ind).STDanDokCena = "D" Then
                CenPrvBezPdv = Stavki(ind).STDokCena / (1 + (Stavki(ind).STPOsn / 100)) * (1 - (Stavki(ind).STUces / 100))
                CenVtBezPdv = Stavki(ind).STDokCena * (1 - (Stavki(ind).STUces / 100))
                ZkKolBezPdv = Stavki(ind).STDokCena / (1 + (Stavki(ind).STPOsn / 100)) * Stavki(ind).STKolic * Stavki(ind).STUces / 100
            Else
                CenPrvBezPdv = Stavki(ind).STDokCena * (1 - (Stavki(ind).STUces / 100))
                CenVtBezPdv = Stavki(ind).STDokCena * (1 + (Stavki(ind).STPOsn / 100)) * (1 - (Stavki(ind).STUces / 100))
                ZkKolBezPdv = Stavki(ind).STDokCena * Stavki(ind).STKolic * Stavki(ind).STUces / 100
            End If
            cenPrv = Format(CenPrvBezPdv, "#,###,###0.00")
            cenVt = Format(CenVtBezPdv, "#,###,###0.00")

            ' STNabCena holds the net-weight quantity; it is totalled and formatted with three
            ' decimals.
            Dim KKolicinaNetoZbor As Decimal = Konv.ObjVoDec(Stavki(ind).STNabCena)
            PrevkupenKKolicinaNeto = PrevkupenKKolicinaNeto + KKolicinaNetoZbor
            If KKolicinaNetoZbor <> 0 Then
                NetoStr = Format(KKolicinaNetoZbor, "#,###,###0.000")
            Else : NetoStr = ""
            End If

            ' STMagCena is the quantity printed in the item row; one KojaFirma value shows it
            ' without decimals and every other value with two.
            Dim MKolicinaBruto As Decimal = Konv.ObjVoDec(Stavki(ind).STMagCena)
            PrevkupenMKolicinaNeznaizaiBruto = PrevkupenMKolicinaNeznaizaiBruto + MKolicinaBruto

            If MKolicinaBruto <> 0 Then
                If KojaFirma = "BULL" Then
                    PdvStr = Format(MKolicinaBruto, "#0")
                Else
                    PdvStr = Format(MKolicinaBruto, "#,###,###0.00")
                End If
            Else : PdvStr = ""
            End If

            ' The rate STPOsn and the discount STUces are printed as whole percentages.
            Dim PersentPopust1 As Decimal = Stavki(ind).STPOsn

            Popust1 = Format(PersentPopust1, "#0")

            Uces1 = Format(Stavki(ind).STUces, "#0")
            ' ZkKol is the line's tax, quantity times net price times rate, so 2 × 90 × 18% =
            ' 32.4; it adds to the tax total.
            ZkKol = Stavki(ind).STKolic * CenPrvBezPdv * PersentPopust1 / 100
            ZbZaIsp = Format(ZkKol, "#,###,###0.00")

            PrevkupenDanokKolicinaPaketi = PrevkupenDanokKolicinaPaketi + ZkKol
            ' The line gross value, 2 × 106.2 = 212.4 in the running example, adds to the gross
            ' total that is printed last and spelled out in words.
            Dim MVrenostLImg2 As Decimal = CenVtBezPdv * Stavki(ind).STKolic

            ZbirVt = Format(MVrenostLImg2, "#,###,###0.00")
            PrevkupenDanokKolicinaNeznaizaiBruto = PrevkupenDanokKolicinaNeznaizaiBruto + MVrenostLImg2

            ' The net total is reformatted on every pass, so after the loop ZbirPrv holds the
            ' grand net total, 180 for the example line.
            Dim KolicAnetoCena As Decimal = (Stavki(ind).STKolic * CenPrvBezPdv)
            PrevkupenPopustPaketi = (PrevkupenPopustPaketi + KolicAnetoCena)
            ZbirPrv = Format(PrevkupenPopustPaketi, "#,###,###0.00")

            PrevsamNeto = (PrevsamNeto + ZkKolBezPdv)

            ZbZaIspVkol = Format(PrevsamNeto, "#,###,###0.00")

            ' Lines with a rate strictly between 0 and 15 add their tax and net value to the first
            ' pair and lines at 15 or above to the second pair; a rate of 0 adds to neither, so
            ' ZbirDrugVkKol covers only taxed lines.
            If Stavki(ind).STPOsn < 15 AndAlso Stavki(ind).STPOsn > 0 Then
                PrevkupenDanokKolicinaMagVrednostEdinica = (PrevkupenDanokKolicinaMagVrednostEdinica + ((CenVtBezPdv - CenPrvBezPdv) * Stavki(ind).STKolic))
                PrevkupenDanokKolicinaMagVrednostEdinica2 = (PrevkupenDanokKolicinaMagVrednostEdinica2 + (CenPrvBezPdv * Stavki(ind).STKolic))
            ElseIf Stavki(ind).STPOsn >= 15 Then
                PrevkupenDanokKolicinaMagVrednostEpromil = PrevkupenDanokKolicinaMagVrednostEpromil + ((CenVtBezPdv - CenPrvBezPdv) * Stavki(ind).STKolic)
                PrevkupenDanokKolicinaMagVrednostEpromil2 = PrevkupenDanokKolicinaMagVrednostEpromil2 + (CenPrvBezPdv * Stavki(ind).STKolic)
            End If

            ' BrojacStazaJas counts rows on the current page and BrKol numbers rows across the
            ' whole document; with BrStavki 20, row 21 starts page 2, resets the counter to 1, and
            ' is printed as that page's first row.
            BrojacStazaJas = BrojacStazaJas + 1
            BrKol = BrKol + 1
            If BrojacStazaJas > BrStavki Then
                BrojacStazaJas = 1
                KojiPrinter.NovaStrana()
                Strana = Strana + 1
                If ImePret.Trim <> "" Then
                    KojiPrinter.PostaviY(ImePretY)
                    KojiPrinter.PecatiRed(ImePretX, ImePret)
                End If
                KojiPrinter.PostaviFont(DistVal)
                If EnDraftProba = "D" Then
                    KojiPrinter.PecXY0(0, 0, "Vreme na pe~atewe: " & Format(System.DateTime.Now, "dd/MM/yyyy HH:mm:ss"))
                End If

                KojiPrinter.PostaviFont("Normal")
                KojiPrinter.PostaviY(BankaY)
                KojiPrinter.PecatiRed(BankaX, DrBrSmetka)
                KojiPrinter.PecatiRed(BankaX, DrBankaNaziv)
                KojiPrinter.PostaviY(KomY)
                KojiPrinter.PecatiRed(KomX, sifkup)
                KojiPrinter.PecatiRed(KomX, FaktTekst1)
                KojiPrinter.PecatiRed(KomX, DrAdresa)
                KojiPrinter.PecatiRed(KomX, DrPosta & " " & DrMesto)
                KojiPrinter.PostaviNeDraftFont(TekProm.fontTek, 14)
                KojiPrinter.PostaviY(NYMarg)
                KojiPrinter.PecatiRed(NXMarg, UnvFormat.OeDokBroj(SifOrgEd, SifTipDok, BrDok))
                KojiPrinter.PostaviFont("Normal")
                KojiPrinter.PostaviY(SBYMarg)
                KojiPrinter.PecatiRed(SBXMarg, DrPreden.Trim)
                KojiPrinter.PecatiRed(SBXMarg, SifOrgEd)
                KojiPrinter.PecatiRed(SBXMarg, Format(DatumDokTmp, "dd/MM/yyyy"))

                KojiPrinter.PostaviY(SBYMarg)
                KojiPrinter.PecatiRed(O1XMarg, Format(DatumDokTmp, "dd/MM/yyyy") & DrProdMesto)
                KojiPrinter.PecatiRed(O1XMarg, Format(DatDoKoga, "dd/MM/yyyy"))

                KojiPrinter.PecatiRed(O1XMarg, Sifra_Kup & "  " & PriDatRokIs.Trim)

                KojiPrinter.PostaviFont(DistVal)

                ' The page number is printed only here, so the first page carries none.
                KojiPrinter.PostaviY(spe2)
                KojiPrinter.PecatiRed(spe, "Strana: " & Konv.ObjVoStr(Strana))

                KojiPrinter.PostaviY(SYMarg)

            End If
            ' Columns line up only through padding: row number 4, code plus the first 29
            ' characters of the name padded to 37, unit 4, quantity 7, net price 10, discount 6,
            ' rate 5, gross price 10 and line gross 20, so changing one width shifts every column
            ' to its right.
            KojiPrinter.PecatiRed(SXMarg, Format(BrKol, "#0").PadLeft(4) & _
                                  "  " & (k1 & "  " & Mid(k2.Trim, 1, 29)).PadRight(37) & _
                                  Stavki(ind).STEdMera.Trim.PadRight(4) & _
                                  PdvStr.PadLeft(7) & _
                                  cenPrv.PadLeft(10) & _
                                  Uces1.PadLeft(6) & _
                                  Popust1.PadLeft(5) & _
                                  cenVt.PadLeft(10) & _
                                  ZbirVt.PadLeft(20))
        Next
        ' The totals start FYMarg below the item area's start, not below the last printed row.
        KojiPrinter.PostaviY(SYMarg + FYMarg)
        Dim ZbirDrugVkKol As Decimal = PrevkupenDanokKolicinaMagVrednostEdinica2 + PrevkupenDanokKolicinaMagVrednostEpromil2
        KojiPrinter.PostaviFont("Normal")
        ' The totals print net, discount, taxable net, tax and gross, each ZaNaplOff lower and
        ' right-aligned in 70 characters.
        KojiPrinter.PecatiRed(SXMarg, ZbirPrv.PadLeft(70))
        Dim PrevkupenDanokKolicinaMagVrednostPopust As Single = SYMarg + FYMarg + ZaNaplOff
        KojiPrinter.PostaviY(PrevkupenDanokKolicinaMagVrednostPopust)
        KojiPrinter.PecatiRed(SXMarg, ZbZaIspVkol.PadLeft(70))

        KojiPrinter.PostaviY(PrevkupenDanokKolicinaMagVrednostPopust + ZaNaplOff)
        KojiPrinter.PecatiRed(SXMarg, Format(ZbirDrugVkKol, "###,###,###,###0.00").PadLeft(70))

        KojiPrinter.PostaviY(PrevkupenDanokKolicinaMagVrednostPopust + (2 * ZaNaplOff))
        KojiPrinter.PecatiRed(SXMarg, Format(PrevkupenDanokKolicinaPaketi, "###,###,###,###0.00").PadLeft(70))

        KojiPrinter.PostaviY(PrevkupenDanokKolicinaMagVrednostPopust + (3 * ZaNaplOff))
        KojiPrinter.PecatiRed(SXMarg, Format(PrevkupenDanokKolicinaNeznaizaiBruto, "###,###,###,###0.00").PadLeft(70))

        KojiPrinter.PostaviY(SoZborY)
        ' The gross total is rounded to two decimals away from zero before it is spelled out, so
        ' 212.405 becomes 212.41.
        KojiPrinter.PecatiRed(SoZborX, "SO ZBOROVI: " & UnvFunkcii.IznosSoBukvi(Math.Round(PrevkupenDanokKolicinaNeznaizaiBruto, 2, System.MidpointRounding.AwayFromZero)))
        ' ZavrsiPrinter closes the print job, and DoEvents then lets the UI handle messages that
        ' queued during printing.
        KojiPrinter.ZavrsiPrinter(0, "")

        System.Windows.Forms.Application.DoEvents()

    End Sub

End Class
