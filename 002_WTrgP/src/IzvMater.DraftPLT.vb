' Prints the PLT form for one document on a draft printer. A header query through
' sp_PodigniDokrSite supplies the parties, discounts, closing text and two ready totals. A line
' query through sp_StavkiPoDok or sp_StavkiPoDokPoIme then loads every item into arrays that grow
' as rows are read. A single pass over those arrays works out purchase and sale values with and
' without VAT, prints each row and builds the per-tariff recap. Both readers use the shared
' connection cn one after the other, and each is closed before the next command runs. A document
' type that fails to load, a missing header row or a consumption document for another receiving
' unit ends the routine before any output starts.
Imports System.Data.SqlClient

Partial Public Class IzvMater

    ''' <summary>
    ''' SifOrgEd, SifTipDok and BrDok together identify the document. They are converted to Int16,
    ''' Int16 and Int32 for both procedures, so non-numeric text throws FormatException and
    ''' out-of-range values throw OverflowException. KojObrazec chooses the party labels and the
    ''' title. SegaIgraOrgEdPrima, when not empty, limits consumption documents to one receiving
    ''' unit.
    ''' </summary>
    Private Shared Sub DraftPLT(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal SifTipDok As String, _
            ByVal BrDok As String, ByVal SegaIgraOrgEdPrima As String, ByVal KojObrazec As TipObrazec, ByVal PoOpseg As Boolean, _
            ByVal Smetka As DaNe)

        '****** Pocetok na lokalni promenlivi
        Dim SpecDoln As Integer = 0
        ' Cash discount percent from the header, applied after the per-line discount when the
        ' purchase price is derived.
        Dim Kasa As Decimal = 0
        Dim KasaPoDDV As Decimal = 0
        ' Marza and Toc200 are taken from the header row and printed unchanged under the item
        ' table; they are not rebuilt from the line totals.
        Dim Marza As Decimal = 0
        Dim Toc200 As Decimal = 0
        Dim TekstPosle As String = ""
        ' Counts printed pages; once it passes 1, the blank-line feed before the signatures is
        ' capped at 3.
        Dim BrStrana As Integer = 1

        Const Objekt As String = "EDB: "
        ' Its length decides how far the date is padded, so that the first header line ends at
        ' column 80.
        Dim LabelaEdb As String = Objekt & TekParam.ZemiStr("EDB")
        Dim ExcCommand As New SqlCommand()
        Dim CommDodatna As New SqlCommand()
        Dim SpName1 As String = "sp_StavkiPoDok"
        Const SpName2 As String = "sp_PodigniDokrSite"
        ' Second character of KalkPodr. Mid returns an empty string when KalkPodr is shorter than
        ' two characters, and that selects the default line procedure.
        Dim AddressaPodr As String = Mid(TekParam.KalkPodr, 2, 1)
        ' Every PecatiRed, SkokniRed and font call below goes to this one object, so the output
        ' order is the call order.
        Dim DraftTrust As New PrnDraft.DraftPrn
        Dim BazaT As New BazaTipDok()
        Dim OE As New BazaOrgEd()
        Dim LinkNaSl As String = ""
        Dim LImeRM As String = ""
        Dim SifraZa As String = ""
        Dim ImeProd As String = ""
        Dim SifraOper As String = ""
        Dim SifraOpiz As String = ""

        Dim GreskaPriOtvaranje As Greski
        '***** Obrazec
        Dim EdSifAlternat, PonuduvacVoIzvestaj As String
        Dim PrnDraft15 As String
        Dim PrnDraft20 As String
        Dim StyleDraft As String
        '****** Podatoci za organizacioni edinici
        Dim ImeOpiz, ImeOper, LImeRE As String
        Dim SMestoEdBr As String  'mesto i edinstven br na Vlez
        Dim SMestoEdBrRE As String  'mesto i edinstven br na Vlez za drugi pat
        Dim Vozvrateno, vratena As String
        Dim SifraKup, ImeKup, Adresa, SMestoRM, Posta, Zemja, SifraObj, ImeObj As String
        Dim KojaSmetka As String
        Dim ImeSkPMesto, ImeSkPAdresa, ImeSkPPosta As String
        Dim RE As BazaOrgEd
        Dim DatumVaziDo As Date
        ' Both arrays grow by one element per item row through ReDim Preserve and are indexed
        ' together from 0 to IndST.
        Dim TablZbirStav() As Stavr
        Dim Cud() As Integer
        Dim brkol As Integer

        '*******________________________________________
        '***** Zapocnuva kod
        EdSifAlternat = TekParam.ZemiStr("KojaFirma").Trim
        ' Stays N unless the unit record loads; D switches the value column heading to the
        ' purchase-value wording.
        PonuduvacVoIzvestaj = "N"
        PrnDraft15 = Zemi.Draft15
        PrnDraft20 = Zemi.Draft20
        StyleDraft = "Condensed"
        If PrnDraft15 = "D" Then StyleDraft = "Cond15"
        ' Draft20 is checked last, so when both flags are D the 20-pitch style wins.
        If PrnDraft20 = "D" Then StyleDraft = "Cond20"

        '** Zemi go obrasecot za trebuvanjeto
        If BazaT.Podigni(SifTipDok, PodigniOpcii.Postoecki, GreskaPriOtvaranje) = False Then Exit Sub

        ' A failed unit load is not fatal; the column heading just keeps its default.
        If OE.Podigni(SifOrgEd, PodigniOpcii.Postoecki, GreskaPriOtvaranje) Then
            PonuduvacVoIzvestaj = OE.Nabavni
        End If

        ImeOpiz = ""
        ImeOper = ""
        SMestoEdBr = ""
        LImeRE = ""

        '************** Citanje na zaglavjeto na dokumentot
        Dim RDZag As SqlDataReader

        With CommDodatna
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = SpName2
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
            .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
            RDZag = .ExecuteReader
        End With

        ' Today is the fallback. When the header row exists, it is replaced by Datum_Dok plus Rok
        ' days.
        DatumVaziDo = Date.Today
        ' Set only after the header row has been read; without a header, the routine leaves before
        ' loading items or printing anything.
        Dim PodatokZaStavki As Boolean = False

        Try
        ' Only the first row of the header result is used.
        If RDZag.Read Then
            LImeRE = Convert.ToString(RDZag("Sifra_Za"))
            Marza = Konv.ObjVoDec(RDZag("Marza"))
            Toc200 = Konv.ObjVoDec(RDZag("Toc200"))
            ' Sifra_Za 3 marks a document whose counterpart is the unit in Sifra_Prim/ImePrim
            ' rather than the customer in Sifra_Kup/ImeKup. The labels below pick source and
            ' destination from that.
            If LImeRE <> "3" Then
                If KojObrazec = TipObrazec.Trebuvanje OrElse KojObrazec = TipObrazec.Priemnica Then
                    If KojObrazec = TipObrazec.Trebuvanje Then
                        ImeOpiz = "Izdadeno od: " & Convert.ToString(RDZag("Sifra_OE")).Trim & "  " & Convert.ToString(RDZag("ImeOrg")).Trim
                    Else
                        ImeOpiz = "Priem vo: " & Convert.ToString(RDZag("Sifra_OE")).Trim & "  " & Convert.ToString(RDZag("ImeOrg")).Trim
                    End If
                    ImeOper = Convert.ToString(RDZag("Sifra_Kup")) & " " & Convert.ToString(RDZag("ImeKup")).Trim
                    SMestoEdBr = Convert.ToString(RDZag("Identif_Br")).Trim
                End If
            Else
                If KojObrazec = TipObrazec.Priemnica Then
                    ImeOpiz = "Izdadeno od: " & Convert.ToString(RDZag("Sifra_Prim")).Trim & "  " & Convert.ToString(RDZag("ImePrim")).Trim
                    ImeOper = "Priem vo: " & Convert.ToString(RDZag("Sifra_OE")).Trim & "  " & Convert.ToString(RDZag("ImeOrg")).Trim
                    SMestoEdBr = Convert.ToString(RDZag("Identif_Br")).Trim
                ElseIf KojObrazec = TipObrazec.Trebuvanje Then
                    ImeOpiz = "Izdadeno od: " & Convert.ToString(RDZag("Sifra_OE")).Trim & "  " & Convert.ToString(RDZag("ImeOrg")).Trim
                    ImeOper = "Priem vo: " & Convert.ToString(RDZag("Sifra_Prim")).Trim & "  " & Convert.ToString(RDZag("ImePrim")).Trim
                    SMestoEdBr = Convert.ToString(RDZag("Identif_Br")).Trim
                End If
            End If

            '**** Isprakn. i aranzman
            ImeProd = Konv.ObjVoStr(RDZag("ispratnica"))
            SifraOper = Konv.ObjVoStr(RDZag("Sifra_Oper"))
            SifraOpiz = Konv.ObjVoStr(RDZag("Sifra_Opiz"))

            Kasa = Konv.ObjVoDec(RDZag("Kasa"))
            KasaPoDDV = Konv.ObjVoDec(RDZag("KasaPoDDV"))
            PodatokZaStavki = True
            DatumVaziDo = DateAdd(DateInterval.Day, Convert.ToDouble(RDZag("Rok")), Convert.ToDateTime(RDZag("Datum_Dok")))
            SifraZa = Convert.ToString(RDZag("Sifra_za"))
            ' For type 3 the receiving unit code is kept in LImeRM, so it can be checked against
            ' SegaIgraOrgEdPrima and looked up after the reader closes.
            If SifraZa = "3" Then
                LImeRM = Convert.ToString(RDZag("Sifra_Prim"))
                SifraObj = ""
            Else
                SifraKup = Convert.ToString(RDZag("Sifra_Kup"))
                ImeKup = Convert.ToString(RDZag("ImeKup")).Trim
                Adresa = Convert.ToString(RDZag("Adresa")).Trim
                SMestoRM = Convert.ToString(RDZag("SMesto")).Trim
                Posta = Convert.ToString(RDZag("Posta")).Trim
                Zemja = Convert.ToString(RDZag("Zemja")).Trim
                SifraObj = Konv.ObjVoStr(RDZag("Sifra_Obj"))
                ImeObj = Konv.ObjVoStr(RDZag("ImeObj")).Trim
            End If
            KojaSmetka = Konv.ObjVoStr(RDZag("KojaSmetka"))
            TekstPosle = Konv.ObjVoStr(RDZag("TekstPosle"))
            LImeRE = Convert.ToString(RDZag("Sifra_Za"))
            ' Vozvrateno, vratena and SMestoEdBrRE are the party lines printed under the title.
            ' For a type other than 3 on a form other than Trebuvanje or Priemnica, such as PLT,
            ' the customer is shown as supplier, the own unit as receiver, and Identif_Br as the
            ' invoice number.
            If LImeRE <> "3" Then
                If KojObrazec = TipObrazec.Trebuvanje OrElse KojObrazec = TipObrazec.Priemnica Then
                    If KojObrazec = TipObrazec.Priemnica Then
                        Vozvrateno = "Priem vo: " & Convert.ToString(RDZag("Sifra_OE")).Trim & "  " & Convert.ToString(RDZag("ImeOrg")).Trim
                    Else
                        Vozvrateno = "Izlez od: " & Convert.ToString(RDZag("Sifra_OE")).Trim & "  " & Convert.ToString(RDZag("ImeOrg")).Trim
                    End If
                    vratena = Convert.ToString(RDZag("Sifra_Kup")) & " " & Convert.ToString(RDZag("ImeKup")).Trim
                    SMestoEdBrRE = Convert.ToString(RDZag("Identif_Br")).Trim
                Else
                    Vozvrateno = "Dobavuva~: " & Convert.ToString(RDZag("Sifra_Kup")) & " " & Convert.ToString(RDZag("ImeKup")).Trim
                    vratena = "Priem vo: " & Convert.ToString(RDZag("Sifra_OE")).Trim & "  " & Convert.ToString(RDZag("ImeOrg")).Trim
                    SMestoEdBrRE = "Br. na faktura: " & Convert.ToString(RDZag("Identif_Br")).Trim
                End If
            Else
                If KojObrazec = TipObrazec.Priemnica Then
                    Vozvrateno = "Izdadeno od: " & Convert.ToString(RDZag("Sifra_Prim")).Trim & "  " & Convert.ToString(RDZag("ImePrim")).Trim
                    vratena = "Priem vo: " & Convert.ToString(RDZag("Sifra_OE")).Trim & "  " & Convert.ToString(RDZag("ImeOrg")).Trim
                    SMestoEdBrRE = Convert.ToString(RDZag("Identif_Br")).Trim
                ElseIf KojObrazec = TipObrazec.Trebuvanje Then
                    Vozvrateno = "Izdadeno od: " & Convert.ToString(RDZag("Sifra_OE")).Trim & "  " & Convert.ToString(RDZag("ImeOrg")).Trim
                    vratena = "Priem vo: " & Convert.ToString(RDZag("Sifra_Prim")).Trim & "  " & Convert.ToString(RDZag("ImePrim")).Trim
                    SMestoEdBrRE = Convert.ToString(RDZag("Identif_Br")).Trim
                Else
                    Vozvrateno = "Izdadeno od: " & Convert.ToString(RDZag("Sifra_Prim")).Trim & "  " & Convert.ToString(RDZag("ImePrim")).Trim
                    vratena = "Priem vo: " & Convert.ToString(RDZag("Sifra_OE")).Trim & "  " & Convert.ToString(RDZag("ImeOrg")).Trim
                    SMestoEdBrRE = "Br. na faktura: " & Convert.ToString(RDZag("Identif_Br")).Trim
                End If
            End If

        End If
        Finally
            ' Closing in Finally frees cn for the next ExecuteReader even if a column read throws.
            ' SqlClient allows only one open reader per connection unless MARS is enabled.
            RDZag.Close()
        End Try

        If PodatokZaStavki = False Then Exit Sub

        '** Za potroshna uvek trebuva da bidat ednakvi LImeRM i SegaIgraOrgEdPrima
        If SifraZa = "3" AndAlso SegaIgraOrgEdPrima <> "" AndAlso LImeRM <> SegaIgraOrgEdPrima Then Exit Sub

        ' OE is reloaded with the receiving unit here, so after this block it no longer holds the
        ' data for SifOrgEd; only ImeKup is built from it.
        If SifraZa = "3" Then
            RE = OE
            If OE.Podigni(LImeRM, PodigniOpcii.Postoecki, GreskaPriOtvaranje) Then
                ImeKup = CStr(OE.Sifra_OE) & " " & OE.ImeOE
            Else
                ImeKup = ""
            End If
            RE = Nothing
        End If
        '************************

        Dim Datum1 As Date = Date.Today
        With ExcCommand
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            ' A and K both call sp_StavkiPoDokPoIme with @Podr. Any other value uses
            ' sp_StavkiPoDok without that parameter.
            If AddressaPodr = "A" Then
                .CommandText = "sp_StavkiPoDokPoIme"
                .Parameters.Add(New SqlParameter("@Podr", AddressaPodr))
            ElseIf AddressaPodr = "K" Then
                .CommandText = "sp_StavkiPoDokPoIme"
                .Parameters.Add(New SqlParameter("@Podr", AddressaPodr))
            Else
                .CommandText = "sp_StavkiPoDok"
            End If
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
            .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
            ' Both extra parameters are always sent as NULL.
            .Parameters.Add(New SqlParameter("@Sifra_Prim", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Imadodatna", DBNull.Value))
            RDZag = .ExecuteReader()
        End With

        '****** Promenlivi za summaryto po tarifi
        Dim TablTarifi(-1) As StaPoTarifi
        Dim IndST As Integer = -1
        Dim Tar As Integer
        '******

        Try
        ' Each row grows both arrays by one. With no rows, IndST stays -1 and the item loop below
        ' does nothing.
        Do While RDZag.Read
            IndST += 1
            ReDim Preserve TablZbirStav(IndST)
            ReDim Preserve Cud(IndST)
            With TablZbirStav(IndST)
                ' Overwritten on every row, so the printed date is the last row's datum_dok, or
                ' today when there are no rows.
                Datum1 = Convert.ToDateTime(RDZag("datum_dok"))
                .STSifra_Art = Convert.ToString(RDZag("Sifra_Art"))
                .STImeArt = Convert.ToString(RDZag("ImeArt"))
                .STEdMera = Konv.ObjVoStr(RDZag("SEdmera"))
                .STDanDokCena = Convert.ToString(RDZag("DanDokCena"))
                .STDokCena = Convert.ToDecimal(Format(RDZag("DokCena"), ""))
                .STUces = Konv.ObjVoDec(RDZag("uces"))
                .STPOsn = Konv.ObjVoDec(RDZag("posn"))
                .STKolic = Konv.ObjVoDec(RDZag("Kolic"))
                .STMagCena = Konv.ObjVoDec(RDZag("MagCena"))
                .STVlIzl = Konv.ObjVoStr(RDZag("VlIzl"))
                .STImeArt2 = Konv.ObjVoStr(RDZag("ImeArt2"))
                .STDanMagCena = Convert.ToString(RDZag("DanMagCena"))
                .STPTar = Konv.ObjVoStr(RDZag("PTar"))
                .STNabCena = Konv.ObjVoDec(RDZag("NabCena"))
                Cud(IndST) = Konv.ObjVoInt(RDZag("ImaKomerc"))
            End With
        Loop
        Finally
            RDZag.Close()
        End Try

        '************** Pecatenje ***********************
        Dim SmetkaPrnTek As String = Zemi.SmetkaPrn

        ImeSkPMesto = Zemi.ImePret
        ImeSkPAdresa = Zemi.AdresaPret
        ImeSkPPosta = Zemi.MestoPret

        Dim prnNabIzn As String
        prnNabIzn = " FAKTURNA VREDN."
        If PonuduvacVoIzvestaj = "D" Then
            prnNabIzn = "  NABAVNA VREDN."
        End If

        Dim Dolzina As Integer = 90
        Dim Visina As Integer = 36
        Dim RedenBrBeleski As Integer = 4
        ' Paper width and height settings are converted to Int16 and passed to PostaviPrinter as
        ' height first, then width.
        Dim Hor As Short = Konv.TxtVoInt16(Zemi.DraftFaktSir)
        Dim Ver As Short = Konv.TxtVoInt16(Zemi.DraftFaktVis)

        DraftTrust.PostaviPrinter(SmetkaPrnTek, Ver, Hor)
        DraftTrust.PostaviNeDraftFont(TekProm.fontTek, 16)

        ' Each sender line prints only when it is non-blank. The bold font switch and one blank
        ' line follow even when the place line is skipped.
        If ImeSkPMesto.Trim <> "" Then
            DraftTrust.PecatiRed(RedenBrBeleski, ImeSkPMesto)
        End If
        DraftTrust.PostaviFont("Zdebeleni")
        DraftTrust.SkokniRed()

        If ImeSkPAdresa.Trim <> "" Then
            DraftTrust.PecatiRed(RedenBrBeleski, ImeSkPAdresa)
        End If

        If ImeSkPPosta.Trim <> "" Then
            DraftTrust.PecatiRed(RedenBrBeleski, ImeSkPPosta)
        End If
        If LabelaEdb <> "" Then
            ' The date is padded on the left so that label plus date fill 80 characters; for
            ' example, a 15-character label pads the date text to 65.
            DraftTrust.PecatiRed(0, LabelaEdb & ("Datum: " & Format(Date.Today, "dd.MM.yyyy")).PadLeft(80 - Len(LabelaEdb)))
        Else
            DraftTrust.PecatiRed(0, ("Datum: " & Format(Date.Today, "dd.MM.yyyy")).PadLeft(73))
        End If
        DraftTrust.PecatiRed(0, "OBRAZEC PLT".PadLeft(80))
        DraftTrust.PostaviFont(StyleDraft)
        ' 136 dashes, the full width of the condensed item table.
        DraftTrust.PecatiRed(0, "-".PadLeft(136, "-"c))
        DraftTrust.SkokniRed()
        DraftTrust.SkokniRed()

        '********* Pecatenje na br. na dokumentot ako toa go sodrzi shema na dokumentot *****
        If BazaT.PecBrDok <> "N" Then
            DraftTrust.PostaviNeDraftFont(TekProm.fontTek, 14)
            If KojObrazec = TipObrazec.Trebuvanje Or KojObrazec = TipObrazec.Priemnica Then
                DraftTrust.PecatiRed(30, BazaT.NaslovObicPr & " " & UnvFormat.OeDokBroj(SifOrgEd, SifTipDok, BrDok))
            Else
                DraftTrust.PecatiRed(30, BazaT.NaslovDok & " " & UnvFormat.OeDokBroj(SifOrgEd, SifTipDok, BrDok))
            End If
            DraftTrust.PostaviNeDraftFont(TekProm.fontTek, 8)
        End If

        DraftTrust.SkokniRed() : DraftTrust.SkokniRed()

        DraftTrust.PostaviFont("Normal")
        DraftTrust.PecatiRed(0, Vozvrateno)
        DraftTrust.PecatiRed(0, vratena)
        DraftTrust.PecatiRed(0, SMestoEdBrRE)
        DraftTrust.PecatiRed(0, "Datum: " & Format(Datum1, "dd.MM.yyyy"))

        DraftTrust.PostaviFont(StyleDraft)

        Dim P1ImeK, P2ImeK, P3ImeK As String
        ' The three heading rows and the numbering row are kept in variables because they are
        ' printed again after each page break.
        P1ImeK = "|  " & "|".PadLeft(58) & "  " & prnNabIzn & "  |  DDV PRI   " & _
                            "|DDV%|    PRODA@NA VREDN.   | VKUPEN DDV |"
        P2ImeK = "|  " & "|".PadLeft(58) & "       BEZ DDV      |  NABAVKA   " & _
                            "|STAP|          SO DDV      |  VO PROD.  |"

        P3ImeK = "|RBR" _
               & "|Naziv na proizvodot".PadRight(38) & "|E.M.|" & "Kolicina|".PadLeft(13) _
               & "Cena|".PadLeft(8) & "Iznos|".PadLeft(13) _
               & "Iznos|".PadLeft(13) & "prop|".PadLeft(5) & "Cena|".PadLeft(9) _
               & "Iznos".PadLeft(13) & "|  vrednost  |"

        Dim niza8 As String = " 1  " _
              & "2".PadLeft(10) _
              & "3".PadLeft(30) _
              & "4".PadLeft(11) & "5".PadLeft(11) _
              & "6".PadLeft(11) & "7".PadLeft(13) & "8".PadLeft(8) _
              & "9".PadLeft(8) & "10".PadLeft(12) & "11".PadLeft(12)
        DraftTrust.PecatiRed(0, "=".PadLeft(136, "="c))
        DraftTrust.PecatiRed(0, P1ImeK)
        DraftTrust.PecatiRed(0, P2ImeK)
        DraftTrust.PecatiRed(0, P3ImeK)
        DraftTrust.PecatiRed(0, "-".PadLeft(136, "-"c))
        DraftTrust.PecatiRed(0, niza8)
        DraftTrust.PecatiRed(0, "-".PadLeft(136, "-"c))
        '****
        Dim RedenBroj As Integer
        Dim IznosVkPDV As Decimal = 0
        Dim brstav, StR As Integer
        Dim KomAsortiman As Integer
        Dim ThisStaPoTarifa As Boolean
        Dim SifraArt, NazivArt, StrVoIzvo, EdMera10 As String
        Dim prnProd, prnProd2, prnProd2Zbir, prnCena, prnNabIznos As String
        Dim prnProdCena, prnProdIzn, prnProdIzn2Zbir, prnDDVProd, prnDDVProdIzn, prnProdIzn3Zbir As String
        Dim prnKolicina, prnNabSoDDV, prnNabIznSoDDV, prnNabCenaBezDDV, prnNabIznBezDDV As String
        Dim ProcentUces, PrvaR, prvaRPrethVk, ProcentPDV, prnProdSoDDV As String
        Dim prnKolicinaKraj, prvaRPrethKraj, prnNabBezPDVKraj As String
        Dim ProdCena, ProdIzn, ZbirProd, PoVkCenaBruto, PoVkCenaNeto As Decimal
        Dim NabCena, NabCenaBezDDV, FaktCena, NabIzn, ZbirNab As Decimal
        Dim ProdCenaSoDDV, DDVProdPoEd, ProdIznSoDDV, ZbirProdSoDDV, DDVProdIzn, ZbirDDVProd As Decimal
        Dim KolicinaVk, ZbirKolic, NabIznSoDDV, ZbirSoPDV, NabIznBezDDV, SumaVkBezPDV, SumaVkRazlikaPDV As Decimal
        Dim PrenesenZbir, zbirIznosRazl, SumaVkPDV, DirektenPDV, DirektenPDVbezDanok, IzlazenPDV As Decimal

        ' One pass works out every amount for a row, prints it, and updates the running totals and
        ' the tariff table. This keeps the totals and the recap in step with what was printed.
        For brstav = 0 To IndST
            With TablZbirStav(brstav)
                SifraArt = .STSifra_Art
                NazivArt = Microsoft.VisualBasic.Left(.STImeArt, 32).Trim
                StrVoIzvo = Microsoft.VisualBasic.Left(.STImeArt2, 7).Trim
                EdMera10 = .STEdMera

                ProdCena = .STDokCena
                prnProd = Format(ProdCena, "###,###0.00")
                ProdIzn = .STDokCena * .STKolic
                prnProd2 = Format(ProdIzn, "###,###0.00")
                ZbirProd = ZbirProd + ProdIzn
                prnProd2Zbir = Format(ZbirProd, "###,###0.00")
                KomAsortiman = Cud(brstav)

                PoVkCenaBruto = .STDokCena
                ' Line discount, then cash discount, both as percents. DokCena 100, uces 10 and
                ' Kasa 2 give 100 × 0.90 × 0.98 = 88.20.
                NabCena = .STDokCena * (1 - .STUces / 100) * (1 - Kasa / 100)
                ' For the two listed KojaFirma codes, a type-3 PLT whose document price and VAT
                ' flag match the warehouse ones takes the stored NabCena instead. Its price is
                ' then treated as excluding VAT.
                If EdSifAlternat = "VANE" OrElse EdSifAlternat = "ANI" Then
                    If LImeRE = "3" AndAlso KojObrazec = TipObrazec.PLT AndAlso .STDokCena = .STMagCena AndAlso .STDanDokCena = .STDanMagCena Then
                        NabCena = .STNabCena
                        .STDanDokCena = "N"
                    End If
                End If
                ' FaktCena, NabIzn and ZbirNab take the price before the VAT adjustment below
                ' changes NabCena.
                FaktCena = NabCena
                NabIzn = .STKolic * FaktCena
                ZbirNab = ZbirNab + NabIzn
                prnCena = Format(FaktCena, "###,###0.00")
                prnNabIznos = Format(NabIzn, "###,###,###0.00")

                ' DanDokCena N means the price excludes VAT: 88.20 at 18% stays the net price and
                ' becomes 104.08 gross. Otherwise 88.20 is taken as gross and 88.20 / 1.18 ≈ 74.75
                ' is the net.
                If .STDanDokCena = "N" Then
                    PoVkCenaNeto = PoVkCenaBruto
                    NabCenaBezDDV = NabCena
                    NabCena = NabCena * (1 + .STPOsn / 100)
                Else
                    PoVkCenaNeto = PoVkCenaBruto / (1 + .STPOsn / 100)
                    NabCenaBezDDV = NabCena / (1 + .STPOsn / 100)
                End If

                ' DanMagCena N means MagCena is net: 100 at 18% gives 118 gross with 18 VAT per
                ' unit. Otherwise MagCena 118 is gross and the VAT is 118 / 1.18 × 0.18 = 18.
                If .STDanMagCena = "N" Then
                    ProdCenaSoDDV = .STMagCena * (1 + .STPOsn / 100)
                    DDVProdPoEd = .STMagCena * .STPOsn / 100
                Else
                    ProdCenaSoDDV = .STMagCena
                    DDVProdPoEd = .STMagCena / (1 + .STPOsn / 100) * .STPOsn / 100
                End If

                prnProdCena = Format(ProdCenaSoDDV, "###,###,###0.00")
                ProdIznSoDDV = ProdCenaSoDDV * .STKolic
                prnProdIzn = Format(ProdIznSoDDV, "###,###,###0.00")
                ZbirProdSoDDV = ZbirProdSoDDV + ProdIznSoDDV
                prnProdIzn2Zbir = Format(ZbirProdSoDDV, "###,###,###0.00")

                prnDDVProd = Format(DDVProdPoEd, "###,###,###0.00")
                DDVProdIzn = DDVProdPoEd * .STKolic
                prnDDVProdIzn = Format(DDVProdIzn, "###,###,###0.00")
                ZbirDDVProd = ZbirDDVProd + DDVProdIzn
                prnProdIzn3Zbir = Format(ZbirDDVProd, "###,###,###0.00")

                prnKolicina = Format(.STKolic, "###,###0.00")
                KolicinaVk = .STKolic
                ZbirKolic = ZbirKolic + .STKolic

                prnNabSoDDV = Format(NabCena, "###,###0.00")
                NabIznSoDDV = KolicinaVk * NabCena
                ZbirSoPDV = ZbirSoPDV + NabIznSoDDV
                prnNabIznSoDDV = Format(NabIznSoDDV, "###,###,###0.00")

                NabIznBezDDV = KolicinaVk * NabCenaBezDDV
                SumaVkBezPDV = SumaVkBezPDV + NabIznBezDDV
                prnNabCenaBezDDV = Format(NabCenaBezDDV, "###,###,###0.00")
                prnNabIznBezDDV = Format(NabIznBezDDV, "###,###,###0.00")

                ProcentUces = Format(.STUces, "#0.00")
                ' Gross minus net purchase price is the input VAT per unit. Times the quantity, it
                ' is the printed input-VAT column and is added to SumaVkRazlikaPDV.
                PrvaR = Format(NabCena - NabCenaBezDDV, "###,###0.00")
                prvaRPrethVk = Format((NabCena - NabCenaBezDDV) * KolicinaVk, "###,###0.00")
                SumaVkRazlikaPDV = SumaVkRazlikaPDV + (NabCena - NabCenaBezDDV) * KolicinaVk

                ThisStaPoTarifa = False
                ' The first row always opens a tariff entry. Later rows search the table by STPTar
                ' and add an entry only when no match exists.
                If brstav = 0 Then
                    Tar = -1
                Else
                    For StR = 0 To UBound(TablTarifi)
                        If TablTarifi(StR).sTarifa = .STPTar Then
                            Tar = StR
                            ThisStaPoTarifa = True
                            Exit For
                        End If
                    Next
                End If

                If ThisStaPoTarifa = False Then
                    Tar = UBound(TablTarifi) + 1
                    ReDim Preserve TablTarifi(Tar)
                    TablTarifi(Tar).sTarifa = .STPTar
                    ' The VAT rate of the first row seen for a tariff is the one kept and printed
                    ' in the recap.
                    TablTarifi(Tar).dPosn = .STPOsn
                    TablTarifi(Tar).dNeto = 0@
                    TablTarifi(Tar).dPrethDDV = 0@
                    TablTarifi(Tar).dVkDDV = 0@
                    TablTarifi(Tar).dBruto = 0@
                    TablTarifi(Tar).dNetoRazl = 0@
                    TablTarifi(Tar).dNetoZad = 0@
                End If

                TablTarifi(Tar).dNeto += NabIznBezDDV
                TablTarifi(Tar).dPrethDDV += (NabCena - NabCenaBezDDV) * KolicinaVk
                TablTarifi(Tar).dVkDDV += DDVProdIzn
                TablTarifi(Tar).dBruto += ProdIznSoDDV
                ' Both values are rebuilt from the running sums on every row, so after the last
                ' row they hold that tariff's final figures. For the example row, net purchase
                ' 74.75 with sale gross 118 and VAT 18 gives NetoZad 100.00 and NetoRazl 25.25.
                TablTarifi(Tar).dNetoRazl = TablTarifi(Tar).dBruto - TablTarifi(Tar).dVkDDV - TablTarifi(Tar).dNeto
                TablTarifi(Tar).dNetoZad = TablTarifi(Tar).dBruto - TablTarifi(Tar).dVkDDV

                ' RedenBroj counts rows on the current page. The 43rd row triggers a closing rule,
                ' a page break and repeated headings, and is then counted as row 1 of the new
                ' page.
                RedenBroj = RedenBroj + 1
                If RedenBroj > 42 Then
                    RedenBroj = 1
                    DraftTrust.PecatiRed(0, "-".PadLeft(136, "-"c))
                    DraftTrust.NovaStrana()
                    BrStrana = BrStrana + 1
                    ' Continuation pages always use NaslovDok, even for Trebuvanje and Priemnica,
                    ' in whatever font is active.
                    DraftTrust.PecatiRed(30, BazaT.NaslovDok & " " & UnvFormat.OeDokBroj(SifOrgEd, SifTipDok, BrDok))

                    DraftTrust.SkokniRed() : DraftTrust.SkokniRed() : DraftTrust.SkokniRed()

                    DraftTrust.PecatiRed(0, "=".PadLeft(136, "="c))
                    DraftTrust.PecatiRed(0, P1ImeK)
                    DraftTrust.PecatiRed(0, P2ImeK)
                    DraftTrust.PecatiRed(0, P3ImeK)
                    DraftTrust.PecatiRed(0, "-".PadLeft(136, "-"c))
                    DraftTrust.PecatiRed(0, niza8)
                    DraftTrust.PecatiRed(0, "-".PadLeft(136, "-"c))
                End If
                ProcentPDV = Format(.STPOsn, "#0") & "%"
                prnProdSoDDV = Format(NabIznSoDDV, "#,###,###0.00")

                ' The ordinal is brstav + 1, so numbering runs on across pages. The code and the
                ' name, cut to 32 characters, share a 39-wide field.
                DraftTrust.PecatiRed(0, (brstav + 1).ToString.PadLeft(3) & " " _
                                     & (SifraArt & " " & NazivArt).PadRight(39) & EdMera10.PadRight(4) _
                                     & prnKolicina.PadLeft(12) & prnNabCenaBezDDV.PadLeft(9) _
                                     & prnNabIznBezDDV.PadLeft(13) & prvaRPrethVk.PadLeft(13) & ProcentPDV.PadLeft(5) _
                                     & prnProdCena.PadLeft(9) & prnProdIzn.PadLeft(14) _
                                     & prnDDVProdIzn.PadLeft(13))

                ' These four sums feed the recap's VKUPNO line and match the totals of the
                ' corresponding tariff columns.
                PrenesenZbir = PrenesenZbir + NabIznBezDDV
                zbirIznosRazl = zbirIznosRazl + (NabCena - NabCenaBezDDV) * KolicinaVk
                SumaVkPDV = SumaVkPDV + DDVProdIzn
                DirektenPDV = DirektenPDV + ProdIznSoDDV
            End With
        Next brstav

        ' Gross sale minus sale VAT minus net purchase gives the price difference, and gross minus
        ' VAT gives the net charge. These are the summed forms of each tariff's NetoRazl and
        ' NetoZad.
        DirektenPDVbezDanok = DirektenPDV - SumaVkPDV - PrenesenZbir
        IzlazenPDV = DirektenPDV - SumaVkPDV

        DraftTrust.PecatiRed(0, "-".PadLeft(136, "-"c))
        prnKolicinaKraj = Format(ZbirKolic, "###,###,###0.00")
        prvaRPrethKraj = Format(SumaVkRazlikaPDV, "###,###,###0.00")
        prnNabBezPDVKraj = Format(SumaVkBezPDV, "###,###,###0.00")
        prnProdIzn2Zbir = Format(ZbirProdSoDDV, "###,###,###0.00")
        prnProdIzn3Zbir = Format(ZbirDDVProd, "###,###,###0.00")

        ' Total quantity, net purchase, input VAT, gross sale and sale VAT, padded to sit under
        ' their columns.
        DraftTrust.PecatiRed(0, Space(4) & "VKUPNO:".PadRight(41) _
                             & prnKolicinaKraj.PadLeft(15) & prnNabBezPDVKraj.PadLeft(22) _
                             & prvaRPrethKraj.PadLeft(13) & prnProdIzn2Zbir.PadLeft(28) & prnProdIzn3Zbir.PadLeft(13))

        DraftTrust.PecatiRed(0, "=".PadLeft(136, "="c))
        DraftTrust.PecatiRed(0, "RAZLIKA VO CENA:      " & Format(Marza, "###,###,###0.00").PadLeft(15))
        DraftTrust.PecatiRed(0, "OBVRSKA KON DOBAVUVA^:" & Format(Toc200, "###,###,###0.00").PadLeft(15))

        DraftTrust.SkokniRed()
        DraftTrust.SkokniRed()

        '********* Rekapitulacija po tarifi
        Dim NazivTar As String
        NazivTar = "Tarifa".PadRight(24) & "NETO VREDNOST".PadLeft(14) & "PRETH. DDV".PadLeft(14) & "NETO RAZL.C.".PadLeft(14) & _
                   "NETO ZADOLZ.".PadLeft(14) & "VKUPEN DDV".PadLeft(14) & "BRUTO ZADOLZ.".PadLeft(14)

        DraftTrust.PecatiRed(0, NazivTar)
        DraftTrust.PecatiRed(0, "=".PadLeft(136, "="c))

        ' One line per tariff, in the order the tariffs first appeared among the items.
        For brstav = 0 To UBound(TablTarifi)
            DraftTrust.PecatiRed(0, TablTarifi(brstav).sTarifa.PadRight(3) & "DDV " & (Format(TablTarifi(brstav).dPosn, "#0") & " %").PadRight(17) & _
                                    Format(TablTarifi(brstav).dNeto, "###,###,###0.00").PadLeft(14) & _
                                    Format(TablTarifi(brstav).dPrethDDV, "###,###,###0.00").PadLeft(14) & _
                                    Format(TablTarifi(brstav).dNetoRazl, "###,###,###0.00").PadLeft(14) & _
                                    Format(TablTarifi(brstav).dNetoZad, "###,###,###0.00").PadLeft(14) & _
                                    Format(TablTarifi(brstav).dVkDDV, "###,###,###0.00").PadLeft(14) & _
                                    Format(TablTarifi(brstav).dBruto, "###,###,###0.00").PadLeft(14))
        Next
        DraftTrust.PecatiRed(0, "-".PadLeft(136, "-"c))
        DraftTrust.PecatiRed(0, "   VKUPNO".PadRight(24) & _
                                Format(PrenesenZbir, "###,###,###0.00").PadLeft(14) & _
                                Format(zbirIznosRazl, "###,###,###0.00").PadLeft(14) & _
                                Format(DirektenPDVbezDanok, "###,###,###0.00").PadLeft(14) & _
                                Format(IzlazenPDV, "###,###,###0.00").PadLeft(14) & _
                                Format(SumaVkPDV, "###,###,###0.00").PadLeft(14) & _
                                Format(DirektenPDV, "###,###,###0.00").PadLeft(14))
        DraftTrust.PecatiRed(0, "=".PadLeft(136, "="c))

        '************* KRAJ NA TABELATA

        brkol = 35 - RedenBroj - SpecDoln
        If BrStrana > 1 Then
            If brkol > 3 Then brkol = 3
        End If
        '**** Pecatenje tekstot posle
        If TekstPosle <> "" Then
            DraftTrust.SkokniRed()
            DraftTrust.PecatiRed(0, TekstPosle)
            ' The closing text is split on carriage returns. One line per piece, plus one for the
            ' blank line before it, comes off the feed; two pieces take away 3. A zero or negative
            ' result skips the loop below.
            Dim niza1 As String() = TekstPosle.Split(ControlChars.Cr)
            If niza1 Is Nothing Then
                brkol -= 2
            Else
                brkol -= 1 + UBound(niza1) + 1
            End If
        End If
        '*********************************************
        For ind As Integer = 1 To brkol
            DraftTrust.SkokniRed()
        Next
        DraftTrust.SkokniRed() : DraftTrust.SkokniRed()
        ' Signature lines for the calculator and the manager close the form after the feed.
        DraftTrust.PecatiRed(10, "___________________                                                         ___________________")
        DraftTrust.PecatiRed(10, "     KALKULANT                                                                  RAKOVODITEL")
        ' Ends the print job started by PostaviPrinter.
        DraftTrust.ZavrsiPrinter(0, "")
        ' Lets the Windows Forms message loop process pending events after the print job before
        ' control returns.
        System.Windows.Forms.Application.DoEvents()

    End Sub

End Class
