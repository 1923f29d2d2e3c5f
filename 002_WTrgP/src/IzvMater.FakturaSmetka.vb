' Prints one stored document, found by org unit, document type and number, as fixed-width text
' rows through a PrnDraft.DraftPrn object. FakturaSmetka first loads the document type settings.
' It then reads the document header with sp_PodigniDokrSite and the items with sp_StavkiPoDok or
' sp_StavkiPoDokPoIme on the same connection, closing each reader before the next query opens. The
' header, party block, item table, totals and footer go to DraftPrint in page order, and the VAT
' band totals are summed while the item rows print. The layout depends on KojObrazec,
' BazaTD.Obrazec and parameter strings such as CijaFakt, KojaFirma and fra_stil, and PrvRedPotpis
' splits each signature label into two rows.
Imports System.Drawing.Printing
Imports System.Data.SqlClient
Imports ADODB
Imports WTrgP.TipoviNS
Imports WTrgP.PomosniProcNS
Imports System.IO.Directory
Imports System.IO.Path
Imports System.IO.File
Imports System.Math

Partial Public Class IzvMater

    ''' <summary>
    ''' Returns without printing anything if the document type cannot be loaded, the header row is
    ''' missing, or a document with Sifra_Za "3" belongs to a different receiving unit than
    ''' SegaIgraOrgEdPrima. SifOrgEd, SifTipDok and BrDok must be numeric strings, because
    ''' Convert.ToInt16 and Convert.ToInt32 throw on anything else. EkranPrinter, PoOpseg and Smetka
    ''' are not read by the code shown here.
    ''' </summary>
    Private Shared Sub FakturaSmetka(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal SifTipDok As String, _
      ByVal BrDok As String, ByVal SegaIgraOrgEdPrima As String, _
      ByVal KojObrazec As TipObrazec, ByVal PoOpseg As Boolean, _
      ByVal Smetka As DaNe)

        ' One entry per item, kept parallel to Stavki by the same index. Each entry holds the
        ' ImaKomerc count that divides the quantity into the Pakuv column.
        Dim ImaKomercNiza() As Integer
        Dim Adresa As String
        Dim PodAdresa As String
        Dim PodOpcija3 As String
        Dim PodOpcija2 As String
        Dim PodBanka As String
        ' DDV18 and DDV5 sum the VAT amounts of items whose rate is at least 15 and between 0 and
        ' 15. Osnovica18 and Osnovica5 sum the matching net bases.
        Dim DDV18 As Decimal
        Dim DDV5 As Decimal
        Dim PodDanBr As String
        Dim PodBroj3 As Integer
        Dim PodBroj2 As Integer
        Dim PodOpis1 As String
        Dim PodFont1 As Font
        Dim PodFont2 As Font
        Dim PodFont3 As Font
        Dim PodFont4 As Font
        Dim PodFont5 As Font
        Dim PodFont6 As Font
        Dim PodFont7 As Font
        Dim PodFont8 As Font
        Dim PodBroj1 As Integer
        Dim ImeKup As String
        Dim ImeObj As String
        Dim PodNaziv As String
        Dim PodOpcija4 As String
        Dim KojaSmetka As String
        Dim Koord1 As Koordinati
        Dim Koord2 As Koordinati
        Dim Koord3 As Koordinati
        Dim Koord4 As Koordinati
        Dim Koord5 As Koordinati
        Dim Koord6 As Koordinati
        Dim Koord7 As Koordinati
        Dim Koord8 As Koordinati
        Dim MestoIsporaka As String
        Dim OMesto As String
        Dim PodMesto As String
        ' Grows by ReDim Preserve once per item row that is read, so after the read loop
        ' PoslStavka is its last index, or -1 when there are no items.
        Dim Stavki() As Stavr
        Dim Osnovica18 As Decimal
        Dim Osnovica5 As Decimal
        Dim Greska As Greski
        Dim PodKomercijalist As String
        Dim Posta As String
        Dim PodOpcija5 As String
        Dim PodPecKupuvac As String
        Dim PodOpcija1 As String
        Dim PodVremePecatenje As String
        Dim BrRedovi As Integer
        Dim SifKup As String
        Dim SifObj As String
        Dim PodLevaMargina As String
        Dim SMesto As String
        Dim PodSmetka As String
        Dim VkupnoSoRabat As Decimal
        Dim VkupnoSoDDV As Decimal
        Dim PodOpis2 As String
        Dim PodFusnota1 As String
        Dim PodFusnota2 As String
        Dim PodPotpis1 As String
        Dim PodPotpis2 As String
        Dim PodPotpis3 As String
        Dim PodPotpis4 As String
        Dim PodTel As String
        Dim VkupnoVrednost As Decimal

        Dim cmdSTav As New SqlClient.SqlCommand
        Dim cmdSTav2 As New SqlClient.SqlCommand
        ' Trimmed before comparing, so a value of "TAC" with surrounding spaces still selects the
        ' currency, bank column and narrow-table variants below.
        Dim CijaFakt As String = TekParam.ZemiStr("CijaFakt").Trim
        Dim crFakt As String = "crFaktura"
        Dim sp_StavkiPoDok As String = "sp_StavkiPoDok"
        ' Every printed line, font change, page break and position query in this method goes
        ' through this single object. It is opened by PostaviPrinter and finished by ZavrsiPrinter
        ' at the end.
        Dim DraftPrint As PrnDraft.DraftPrn = New PrnDraft.DraftPrnClass
        Dim BazaTD As New BazaTipDok
        Dim BazaOE As New BazaOrgEd
        Dim PomStr As String = ""
        Dim SifPrim As String = ""
        Dim SifraZaDok As String = ""
        Dim Ispratnica As String = ""
        Dim SifOper As String = ""
        Dim SifOpiz As String = ""
        Dim KojaFirma As String = TekParam.ZemiStr("KojaFirma").Trim
        Dim DraftSoLogo As String = TekParam.ZemiStr("DraftSoLogo")
        ' When this returns "D", the condensed font name is "Cond15" instead of "Condensed".
        Dim KLFont As String = Zemi.Draft15

        Dim ImePodr As String
        Dim Opis As String = ""
        Dim DopProred As Single
        Dim ImaObrazec As String
        Dim KojStilObr As String
        Dim IdentifBr As String
        Dim ImaDok As Boolean
        Dim IzdavacRed As String
        Dim Red As Integer
        Dim KupLevo As Integer
        Dim DolzFusnota1 As Integer
        Dim DolzFusnota2 As Integer
        ' Counts the extra header and total rows that are printed.
        Dim BrDopRedovi As Integer = 0
        Dim ImePodrKom As String
        Dim PozLogo As Single
        Dim PozY As Single
        Dim SifraZa As String
        Dim ZagLevo As Integer
        Dim PrimacRed As String
        Dim SirinaIspor As Integer
        Dim KrajnaCenaStr As String
        Dim NetoCenaStr As String
        Dim DDVEdmStr As String
        Dim EdMera As String
        Dim SifPat As String = ""
        Dim ImeArt As String
        Dim ImeArt2 As String
        Dim KolicStr As String
        Dim Zaglavie As String
        Dim CenaSoRabatStr As String
        Dim CenaStr As String
        Dim VrednostStr As String
        Dim VkupnoStr As String
        Dim VrednostSoRabatStr As String
        Dim DDVStapkaStr As String
        Dim SmetkaPrinter As String
        Dim SifArt As String
        Dim Kolic As Decimal
        Dim VkupnoNeto As Decimal
        Dim BrojacStavki As Integer
        Dim RabatStr As String
        Dim NetoVrednostStr As String
        Dim KrajnaVrednostStr As String
        Dim Citac As SqlClient.SqlDataReader
        Dim TekstPosle As String = ""
        Dim Strana As Integer = 1
        Dim TipPod As String
        Dim PrazniRedovi As Integer
        Dim KrajnaCena As Decimal
        Dim KrajnaCenaBezDDV As Decimal
        Dim DokCena As Decimal
        Dim DokCenaBezDDV As Decimal
        Dim DatumDok As Date
        Dim PakuvStr As String
        Dim Kurs As Decimal
        Dim BrKomerc As Integer
        Dim PoslStavka As Integer
        Dim VoKurs As Boolean
        Dim CenaSoRabat As Decimal
        Dim CenaPoKurs As Decimal
        Dim Vrednost As Decimal
        Dim VrednostSoRabat As Decimal
        Dim FaktSir As Int16
        Dim OpisArtOd As Integer
        Dim DatumValuta As Date
        Dim FaktVis As Int16
        Dim VkupnoRabat As Decimal
        Dim KrajnaVrednostBezDDV As Decimal
        Dim KrajnaVrednost As Decimal
        Dim SmaYOff As Int16
        ' Taken from the document type's total rounding setting: the number of decimals the
        ' Math.Round calls on the totals keep. With 0, .NET rounds midpoints to even, so 12.50
        ' becomes 12 and 13.50 becomes 14.
        Dim ZaokrPiknatiPovicokr As Integer = 0
        Dim Zemja As String
        Dim KursDok As Decimal
        Dim BazaPat As BazaPatnici
        Dim Cena As Decimal
        Dim Pakuv As Decimal
        Dim PozYRed As Single
        Dim PakuvKom As Decimal
        Dim IznosStr As String
        Dim SirinaVkupno As Integer
        Dim Pomestuvanje As Integer
        Dim VkupenIznos As Decimal
        Dim PotpisRed1 As String
        Dim PotpisRed2 As String
        Dim PozPrazno1 As Integer
        Dim PozPrazno2 As Integer
        Dim PozPrazno3 As Integer
        Dim PozPrazno4 As Integer

        ' The return value decides whether printing continues. Greska is passed in but never
        ' examined, so a failed load ends the method with no message.
        If Not BazaTD.Podigni(SifTipDok, PodigniOpcii.Postoecki, Greska) Then
            Exit Sub
        End If
        ' The total rounding setting is read once here. It is used by every Math.Round call on
        ' VkupnoSoRabat and VkupnoSoDDV, but not by the currency total, which always rounds to 0
        ' decimals.
        ZaokrPiknatiPovicokr = Konv.ObjVoInt(BazaTD.ZaokrSumaDok)

        ImaObrazec = "Condensed"
        If KLFont = "D" Then ImaObrazec = "Cond15"

        ImePodrKom = TekParam.ZemiStr("pakuv_draft")

        ' fra_stil holds up to two characters: the first is the style letter (KojStilObr) and the
        ' second is the column option (ImePodr).
        KojStilObr = TekParam.ZemiStr("fra_stil")

        ImePodr = ""
        ' Example: "SC" gives KojStilObr "S" and ImePodr "C". A one-character value leaves ImePodr
        ' empty.
        If KojStilObr.Length > 1 Then
            ImePodr = KojStilObr.Substring(1, 1)
            KojStilObr = KojStilObr.Substring(0, 1)
        End If
        OpisArtOd = 0
        ' Option "C" behaves like "D" but narrows the article column by 11 characters. With it,
        ' the header pads "Artikl" to 34 instead of 45, and the detailed rows cut the code and
        ' name to 36 characters.
        If ImePodr = "C" Then
            OpisArtOd = 11
            ImePodr = "D"
        End If

        VkupnoNeto = 0
        IzdavacRed = ""
        PrimacRed = ""
        IdentifBr = ""
        SifraZa = ""

        ' The header query uses the long timeout. Its reader must be closed, as done after the If
        ' block, before cmdSTav can open another reader on the same connection.
        With cmdSTav2
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniDokrSite"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
            Citac = .ExecuteReader
        End With

        Kurs = 1
        VoKurs = False
        DatumValuta = Today
        ImaDok = False
        ' Only the first header row is read. With no row, ImaDok stays False and the method
        ' returns after the delivery place fallback.
        If Citac.Read Then
            SifraZa = Convert.ToString(Citac("Sifra_Za"))
            KursDok = Konv.ObjVoDec(Citac("Kurs"))
            ' The exchange rate is used only for CijaFakt "TAC", and only when it is neither 0 nor
            ' 1. Example: KursDok 61.5 gives Kurs 61.5 and VoKurs True, so every item price is
            ' multiplied by 61.5 and the currency totals branch prints.
            If KursDok <> 1 AndAlso KursDok <> 0 AndAlso CijaFakt = "TAC" Then
                Kurs = KursDok
                VoKurs = True
            End If
            ' Sifra_Za "3" documents take the other party from Sifra_Prim/ImePrim. All other
            ' documents take it from Sifra_Kup/ImeKup. Issuer and recipient lines are built only
            ' for Trebuvanje and Priemnica.
            If SifraZa <> "3" Then
                If KojObrazec = TipObrazec.Trebuvanje OrElse KojObrazec = TipObrazec.Priemnica Then
                    If KojObrazec = TipObrazec.Trebuvanje Then
                        IzdavacRed = "Izdadeno od: " & Convert.ToString(Citac("Sifra_OE")).Trim & "  " & Convert.ToString(Citac("ImeOrg")).Trim
                    Else
                        IzdavacRed = "Priem vo: " & Convert.ToString(Citac("Sifra_OE")).Trim & "  " & Convert.ToString(Citac("ImeOrg")).Trim
                    End If
                    PrimacRed = Convert.ToString(Citac("Sifra_Kup")) & " " & Convert.ToString(Citac("ImeKup")).Trim
                    IdentifBr = Convert.ToString(Citac("Identif_Br")).Trim
                End If
            ElseIf KojObrazec = TipObrazec.Priemnica Then
                IzdavacRed = "Izdadeno od: " & Convert.ToString(Citac("Sifra_Prim")).Trim & "  " & Convert.ToString(Citac("ImePrim")).Trim
                PrimacRed = "Priem vo: " & Convert.ToString(Citac("Sifra_OE")).Trim & "  " & Convert.ToString(Citac("ImeOrg")).Trim
                IdentifBr = Convert.ToString(Citac("Identif_Br")).Trim
            ElseIf KojObrazec = TipObrazec.Trebuvanje Then
                IzdavacRed = "Izdadeno od: " & Convert.ToString(Citac("Sifra_OE")).Trim & "  " & Convert.ToString(Citac("ImeOrg")).Trim
                PrimacRed = "Priem vo: " & Convert.ToString(Citac("Sifra_Prim")).Trim & "  " & Convert.ToString(Citac("ImePrim")).Trim
                IdentifBr = Convert.ToString(Citac("Identif_Br")).Trim
            End If
            Ispratnica = Konv.ObjVoStr(Citac("ispratnica"))
            SifOper = Konv.ObjVoStr(Citac("Sifra_Oper"))
            SifOpiz = Konv.ObjVoStr(Citac("Sifra_Opiz"))
            SifPat = Konv.ObjVoStr(Citac("Sifra_Pat"))
            ImaDok = True
            ' The due date is the document date plus Rok days. For example, Rok 15 gives a Valuta
            ' date 15 days after Datum_Dok. A null Rok or Datum_Dok makes the Convert calls throw.
            DatumValuta = DateAdd(DateInterval.Day, Convert.ToDouble(Citac("Rok")), Convert.ToDateTime(Citac("Datum_Dok")))
            SifraZaDok = Convert.ToString(Citac("Sifra_za"))
            MestoIsporaka = Konv.ObjVoStr(Citac("MestoIsporaka")).Trim
            ' Documents with Sifra_Za "3" fill SifPrim and set SifObj to empty, so the
            ' delivery-object layout in the party block is never chosen for them.
            If SifraZaDok = "3" Then
                SifPrim = Convert.ToString(Citac("Sifra_Prim"))
                SifObj = ""
            Else
                SifKup = Convert.ToString(Citac("Sifra_Kup"))
                ImeKup = Convert.ToString(Citac("ImeKup")).Trim
                Adresa = Convert.ToString(Citac("Adresa")).Trim
                SMesto = Convert.ToString(Citac("SMesto")).Trim
                Posta = Convert.ToString(Citac("Posta")).Trim
                Zemja = Convert.ToString(Citac("Zemja")).Trim
                SifObj = Konv.ObjVoStr(Citac("Sifra_Obj"))
                ImeObj = Konv.ObjVoStr(Citac("ImeObj")).Trim
                OMesto = Konv.ObjVoStr(Citac("OSMesto")).Trim
            End If
            KojaSmetka = Konv.ObjVoStr(Citac("KojaSmetka"))
            TekstPosle = Konv.ObjVoStr(Citac("TekstPosle"))
            Opis = Konv.ObjVoStr(Citac("Opis"))
        End If
        Citac.Close()

        ' The delivery place falls back from the document's own value, to the object's place, to
        ' the customer's place. The result always gets a leading space because it is printed
        ' straight after "Mesto:".
        If MestoIsporaka = "" AndAlso OMesto <> "" Then
            MestoIsporaka = " " & OMesto
        ElseIf MestoIsporaka = "" AndAlso OMesto = "" Then
            MestoIsporaka = " " & SMesto
        Else
            MestoIsporaka = " " & MestoIsporaka
        End If

        If Not ImaDok Then
            Exit Sub
        End If

        ' SegaIgraOrgEdPrima filters only Sifra_Za "3" documents. An empty filter prints every
        ' document.
        If SifraZaDok = "3" AndAlso SegaIgraOrgEdPrima <> "" AndAlso SifPrim <> SegaIgraOrgEdPrima Then
            Exit Sub
        End If

        ' For Sifra_Za "3", the party name becomes the code and name of the SifPrim org unit, or
        ' stays empty if that unit cannot be loaded.
        If SifraZaDok = "3" Then
            With BazaOE
                If .Podigni(SifPrim, PodigniOpcii.Postoecki, Greska) Then
                    ImeKup = .Sifra_OE & " " & .ImeOE
                Else
                    ImeKup = ""
                End If
            End With
        End If

        ' Picks the settings group passed to NajdiPodZaDok: "PR" for Sifra_Za "3", "IS" for the
        ' two Ispratnica kinds, and "FA" for everything else.
        If SifraZaDok = "3" Then
            TipPod = "PR"
        ElseIf KojObrazec = TipObrazec.IspratnicaBezVrednost Or KojObrazec = TipObrazec.IspratnicaSoVrednost Then
            TipPod = "IS"
        Else
            TipPod = "FA"
        End If

        ' The Pod*, PodFont* and Koord* values are read after this call to lay out the header,
        ' bank rows, signatures and footnotes, so this call must come before any printing.
        NajdiPodZaDok(TipPod, Convert.ToInt32(SifOrgEd), Convert.ToInt32(SifTipDok), PodNaziv, PodAdresa, PodMesto, PodSmetka, PodBanka, PodDanBr, PodTel, PodOpis1, _
            PodOpis2, PodFusnota1, PodFusnota2, PodPotpis1, PodPotpis2, PodPotpis3, PodFont1, PodFont2, PodFont3, PodFont4, PodFont5, PodFont6, PodFont7, PodFont8, _
            Koord1, Koord2, Koord3, PodBroj1, PodLevaMargina, PodOpcija1, PodPecKupuvac, PodOpcija2, PodOpcija3, PodOpcija4, PodBroj2, PodBroj3, PodPotpis4, _
            Koord4, Koord5, Koord6, Koord7, PodKomercijalist, PodOpcija5, 0, 0, PodVremePecatenje, Koord8, "", "", "", "", "", "")

        ' SifPat becomes the printed label shown next to the reference number. Mode "D" adds the
        ' name from BazaPatnici, and mode "S" shows only the code. Any other mode, or a code that
        ' cannot be loaded, leaves the bare code.
        If SifPat.Trim <> "" Then
            BazaPat = New BazaPatnici
            If BazaPat.Podigni(SifPat, PodigniOpcii.Postoecki, Greska) Then
                If PodKomercijalist = "D" Then
                    SifPat = "Komercijalist: " & SifPat & " " & BazaPat.Ime
                ElseIf PodKomercijalist = "S" Then
                    SifPat = "Komercijalist: " & SifPat
                End If
            End If
        End If

        ' Only Faktura documents that name a bank account replace the bank rows. The account gets
        ' a trailing ", " before it is printed. If no row is found, the earlier values are kept.
        If KojObrazec = TipObrazec.Faktura AndAlso KojaSmetka.Trim <> "" Then
            With cmdSTav
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutStd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniMatic"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra", KojaSmetka))
                .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "BankSmetki"))
                Citac = .ExecuteReader
                If Citac.Read Then
                    PodSmetka = Convert.ToString(Citac("Smetka")).Trim & ", "
                    PodBanka = Convert.ToString(Citac("Banka")).Trim
                End If
            End With
            Citac.Close()
        End If

        ' Starts at today and is overwritten by each item's datum_dok, so a document with no items
        ' prints today's date.
        DatumDok = Today
        With cmdSTav
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            ' FraPodr "A", "K" or "L" selects the by-name procedure and adds the extra @Podr
            ' parameter to it. Any other value uses the plain procedure without @Podr.
            If TekParam.FraPodr = "A" Then
                .CommandText = "sp_StavkiPoDokPoIme"
            ElseIf TekParam.FraPodr = "K" Then
                .CommandText = "sp_StavkiPoDokPoIme"
            ElseIf TekParam.FraPodr = "L" Then
                .CommandText = "sp_StavkiPoDokPoIme"
            Else
                .CommandText = "sp_StavkiPoDok"
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", DBNull.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@Imadodatna", DBNull.Value))
            If TekParam.FraPodr = "A" OrElse TekParam.FraPodr = "K" OrElse TekParam.FraPodr = "L" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Podr", TekParam.FraPodr))
            End If
            Citac = .ExecuteReader
        End With

        PoslStavka = -1
        ' Only values are copied here. All price, VAT and total arithmetic happens in the print
        ' loop, which reads Stavki back in the same order.
        Do While Citac.Read
            PoslStavka = PoslStavka + 1
            ReDim Preserve Stavki(PoslStavka)
            ReDim Preserve ImaKomercNiza(PoslStavka)
            With Stavki(PoslStavka)
                DatumDok = Convert.ToDateTime(Citac("datum_dok"))
                .STSifra_Art = Convert.ToString(Citac("Sifra_Art"))
                .STImeArt = Convert.ToString(Citac("ImeArt"))
                .STEdMera = Konv.ObjVoStr(Citac("SEdmera"))
                .STDanDokCena = Convert.ToString(Citac("DanDokCena"))
                .STDokCena = Convert.ToDecimal(Format(Citac("DokCena"), ""))
                .STUces = Konv.ObjVoDec(Citac("uces"))
                .STPOsn = Konv.ObjVoDec(Citac("posn"))
                .STKolic = Konv.ObjVoDec(Citac("Kolic"))
                .STMagCena = Konv.ObjVoDec(Citac("MagCena"))
                .STVlIzl = Konv.ObjVoStr(Citac("VlIzl"))
                .STImeArt2 = Konv.ObjVoStr(Citac("ImeArt2"))
                ' A zero or missing ImaKomerc leaves the Pakuv cell blank in the print loop, which
                ' avoids dividing by zero.
                ImaKomercNiza(PoslStavka) = Konv.ObjVoInt(Citac("ImaKomerc"))
            End With
        Loop
        Citac.Close()

        SmetkaPrinter = Zemi.SmetkaPrn
        ' These default column positions are replaced from the Koord2 and left margin settings for
        ' KojaFirma "ZLEB", or for the margin only when DraftSoLogo is "D".
        KupLevo = 90
        SirinaIspor = 36
        ZagLevo = 4
        If KojaFirma = "ZLEB" Then
            ' Example: Koord2.Levo 1701 gives 1701 / 56.7 = 30 for KupLevo. For SirinaIspor it
            ' gives 30 / 2.52 ≈ 11.9 before ObjVoInt converts it.
            KupLevo = Konv.ObjVoInt(Koord2.Levo / 56.7)
            SirinaIspor = Konv.ObjVoInt(Koord2.Levo / 56.7 / 2.52)
        End If
        FaktSir = Konv.TxtVoInt16(Zemi.DraftFaktSir)
        FaktVis = Konv.TxtVoInt16(Zemi.DraftFaktVis)
        ' For Obrazec "S", unless the configured height is -1, the page height grows with the item
        ' count. Example: 10 items and SmaYOff 500 give 10 * 226 + 500 = 2760. From 145 items on,
        ' the result exceeds the Int16 range and Convert.ToInt16 throws OverflowException.
        If BazaTD.Obrazec = "S" AndAlso FaktVis <> -1 Then
            SmaYOff = Konv.TxtVoInt16(Zemi.DraftSmaYOff)
            FaktVis = Convert.ToInt16((PoslStavka + 1) * 226 + SmaYOff)
        Else
            FaktVis = Konv.TxtVoInt16(Zemi.DraftFaktVis)
        End If
        If KojaFirma = "ZLEB" OrElse DraftSoLogo = "D" Then
            ZagLevo = Konv.ObjVoInt(Konv.ObjVoDec(PodLevaMargina) / 56.7)
        End If

        ' Must run before any PecatiRed call, because the paper size computed above is passed only
        ' here.
        DraftPrint.PostaviPrinter(SmetkaPrinter, FaktVis, FaktSir)
        PozLogo = 0
        If DraftSoLogo = "D" Then
            DraftPrint.PecatiLogo(PatekaExe & "DLogo.jpg", 0, 0)
        End If
        DraftPrint.PostaviNeDraftFont(TekProm.fontTek, 16)
        If PodNaziv.Trim <> "" Then
            DraftPrint.PecatiRed(ZagLevo, PodNaziv)
        End If
        DraftPrint.PostaviFont("Zdebeleni")
        If PodAdresa.Trim <> "" Then
            DraftPrint.PecatiRed(ZagLevo, PodAdresa)
        End If
        If PodMesto.Trim <> "" Then
            DraftPrint.PecatiRed(ZagLevo, PodMesto)
        End If
        ' Bank, account and tax-number rows are printed only for documents other than Trebuvanje
        ' and Priemnica. CijaFakt "TAC" moves them to column 140 instead of the header margin.
        If Not (KojObrazec = TipObrazec.Trebuvanje) And Not (KojObrazec = TipObrazec.Priemnica) Then
            If CijaFakt <> "TAC" Then
                If PodBanka.Trim <> "" Then
                    DraftPrint.PecatiRed(ZagLevo, PodBanka)
                End If
                If PodSmetka.Trim <> "" Then
                    DraftPrint.PecatiRed(ZagLevo, PodSmetka)
                End If
                If PodDanBr.Trim <> "" Then
                    DraftPrint.PecatiRed(ZagLevo, PodDanBr)
                End If
            Else
                If PodBanka.Trim <> "" Then
                    DraftPrint.PecatiRed(140, PodBanka)
                End If
                If PodSmetka.Trim <> "" Then
                    DraftPrint.PecatiRed(140, PodSmetka)
                End If
                If PodDanBr.Trim <> "" Then
                    DraftPrint.PecatiRed(140, PodDanBr)
                End If
            End If
        End If
        If PodTel.Trim <> "" Then
            DraftPrint.PecatiRed(ZagLevo, "Tel. " & PodTel)
        End If
        If DraftSoLogo = "D" AndAlso KojaFirma = "MKINV" Then
            DraftPrint.PostaviNeDraftFont("Macedonian Handwriting", 20)
            DraftPrint.PecatiRed(0, "Eden mnogu korekten odnos")
        End If
        ' Switches back to the condensed font after the 16-point header so that the 136-character
        ' rule fits the page width.
        DraftPrint.PostaviFont(ImaObrazec)
        DraftPrint.PecatiRed(0, "-".PadLeft(136, "-"c))
        If PodVremePecatenje = "D" Then
            DraftPrint.PecatiRed(0, "Vreme na pe~atewe:" & Format(Now, "dd.MM.yyyy HH:mm:ss"))
        Else
            DraftPrint.SkokniRed()
        End If
        DraftPrint.SkokniRed()

        ' PecBrDok "N" suppresses the title. Trebuvanje and Priemnica use NaslovObicPr, and all
        ' other documents use NaslovDok, each followed by the formatted org/type/number.
        If BazaTD.PecBrDok <> "N" Then
            DraftPrint.PostaviNeDraftFont(TekProm.fontTek, 14)
            If KojObrazec = TipObrazec.Trebuvanje Or KojObrazec = TipObrazec.Priemnica Then
                DraftPrint.PecatiRed(30, BazaTD.NaslovObicPr & " " & UnvFormat.OeDokBroj(SifOrgEd, SifTipDok, BrDok))
            Else
                DraftPrint.PecatiRed(30, BazaTD.NaslovDok & " " & UnvFormat.OeDokBroj(SifOrgEd, SifTipDok, BrDok))
            End If
            DraftPrint.PostaviNeDraftFont(TekProm.fontTek, 8)
        End If
        DraftPrint.SkokniRed()
        DraftPrint.SkokniRed()
        DraftPrint.PostaviFont("Normal")

        ' Trebuvanje and Priemnica print the issuer, recipient and identification lines built from
        ' the header. Other documents print the customer block unless PodPecKupuvac is "N".
        If KojObrazec = TipObrazec.Trebuvanje Or KojObrazec = TipObrazec.Priemnica Then
            If IzdavacRed.Trim <> "" Then
                DraftPrint.PecatiRed(4, IzdavacRed)
            End If
            If PrimacRed.Trim <> "" Then
                DraftPrint.PecatiRed(4, PrimacRed)
            End If
            If IdentifBr.Trim <> "" Then
                DraftPrint.PecatiRed(4, IdentifBr)
            End If
        ElseIf PodPecKupuvac <> "N" Then
            ' A real delivery object ("0" counts as none) switches to two columns: the delivery
            ' label and object name are padded to SirinaIspor, and the customer address follows on
            ' the same row.
            If SifObj <> "" AndAlso SifObj <> "0" Then
                DraftPrint.PostaviNeDraftFont(TekProm.fontTek, 14)
                DraftPrint.PecatiRed(KupLevo, ImeKup)
                DraftPrint.PostaviFont("Normal")
                DraftPrint.PecatiRed(0, "Ispora~ano na:".PadRight(SirinaIspor) & Adresa)
                DraftPrint.PecatiRed(0, ImeObj.PadRight(SirinaIspor) & Posta & " " & SMesto)
            Else
                DraftPrint.PostaviNeDraftFont(TekProm.fontTek, 14)
                DraftPrint.PecatiRed(KupLevo, ImeKup)
                DraftPrint.PostaviFont("Normal")
                DraftPrint.PecatiRed(KupLevo, Adresa)
                DraftPrint.PecatiRed(KupLevo, Posta & " " & SMesto)
            End If
        Else
            DraftPrint.SkokniRed()
        End If
        DraftPrint.SkokniRed()
        DraftPrint.SkokniRed()

        ' Style "S" prints date, place, due date and reference on two rows plus an optional
        ' Ispratnica row, and counts them in BrDopRedovi. Other styles print three rows that
        ' include the representative label in SifPat.
        If KojStilObr = "S" Then
            DraftPrint.PecatiRed(0, "Datum:  " & Format(DatumDok, "dd.MM.yyyy") & "  Mesto:" & MestoIsporaka)
            DraftPrint.PecatiRed(0, "Valuta: " & Format(DatumValuta, "dd.MM.yyyy") & "".PadRight(18) & "Povikuvawe na br:" & SifKup)
            BrDopRedovi = BrDopRedovi + 1
            If Ispratnica <> "" Then
                DraftPrint.PecatiRed(0, "Po ispratnica: " & Ispratnica)
                BrDopRedovi = BrDopRedovi + 1
            End If
        Else
            DraftPrint.PecatiRed(0, ("Povikuvawe na broj: " & SifKup).PadRight(35) & SifPat)
            DraftPrint.PecatiRed(0, ("Datum: " & Format(DatumDok, "dd.MM.yyyy")).PadRight(35) & "Valuta: " & Format(DatumValuta, "dd.MM.yyyy"))
            DraftPrint.PecatiRed(0, "Mesto:" & MestoIsporaka)
        End If

        If KojaFirma = "ZLEB" Then
            If SifOper.Trim <> "" Then
                DraftPrint.PecatiRed(0, "Izrabotil: " & SifOper)
            End If
            If SifOpiz.Trim <> "" Then
                DraftPrint.PecatiRed(0, "Izmenil: " & SifOpiz)
            End If
        End If

        DraftPrint.PostaviFont(ImaObrazec)
        ' The short table (Obrazec "S", Trebuvanje or Priemnica) is 120 characters wide and has
        ' price and value columns only. The other layouts are 136 or 137 wide and add net price,
        ' discount and VAT columns.
        If BazaTD.Obrazec = "S" Or KojObrazec = TipObrazec.Trebuvanje Or KojObrazec = TipObrazec.Priemnica Then
            Zaglavie = "Rbr  " & "Artikl".PadRight(45) & "  E.M     "
            If ImePodrKom = "D" Then
                Zaglavie = Zaglavie & "Pakuv".PadLeft(8) & " "
            End If
            Zaglavie = Zaglavie & "Kolicina".PadLeft(14)
            Zaglavie = Zaglavie & "Cena".PadLeft(14) & "Vrednost".PadLeft(16)
            DraftPrint.PecatiRed(0, "-".PadLeft(120, "-"c))
            DraftPrint.PecatiRed(0, Zaglavie)
            DraftPrint.PecatiRed(0, "-".PadLeft(120, "-"c))
        Else
            ' The Pakuv column appears when either pakuv_draft or the fra_stil option is "D". The
            ' retail price column is added only for the fra_stil option.
            If ImePodrKom = "D" OrElse ImePodr = "D" Then
                Zaglavie = "Rbr  " & "Artikl".PadRight(45 - OpisArtOd) & "  E.M  "
                Zaglavie = Zaglavie & "Pakuv".PadLeft(7) & "Kolicina".PadLeft(9) & "Neto cena".PadLeft(10)
                Zaglavie = Zaglavie & "Vrednost".PadLeft(13) & "Rabat".PadLeft(6) & "  D.S. DDV Ed.m  Cena so DDV"
                If ImePodr = "D" Then
                    Zaglavie = Zaglavie & "  Malopr.c."
                End If
            Else
                Zaglavie = "Rbr " & "Artikl".PadRight(45 - OpisArtOd) & "  E.M" & "Kolicina".PadLeft(12) & "Cena bez DDV".PadLeft(13) & _
                    "Vrednost".PadLeft(11) & "Rabat".PadLeft(6) & " D.S. DDV Ed.m Cena so DDV  Vred.so DDV"
            End If
            ' For "TAC", this header replaces whatever was built just above it, and it is printed
            ' in the "Elt" font between two 137-character rules.
            If CijaFakt = "TAC" Then
                Zaglavie = "Rbr  " & "Sifra".PadRight(14) & " " & "Opis".PadRight(31) & "Boja".PadRight(8) & "E.M  " & _
                    "Kolicina".PadLeft(10) & "Cena".PadLeft(10) & "Iznos".PadLeft(12)
            End If
            DraftPrint.PecatiRed(0, "-".PadLeft(137, "-"c))
            If CijaFakt = "TAC" Then
                DraftPrint.PostaviFont("Elt")
            End If
            DraftPrint.PecatiRed(0, Zaglavie)
            If CijaFakt = "TAC" Then
                DraftPrint.PostaviFont(ImaObrazec)
                DraftPrint.PecatiRed(0, "-".PadLeft(137, "-"c))
            Else
                DraftPrint.PecatiRed(0, "-".PadLeft(136, "-"c))
            End If
        End If

        ' Extra spacing added after every item row. Zero adds nothing.
        DopProred = Konv.TxtVoSingle(Zemi.DraftFaktVisProred)
        VkupnoRabat = 0
        BrojacStavki = -1
        ' Each pass converts the price, applies the discount and VAT, adds to the running totals,
        ' and then prints one row. The totals are therefore complete only after the loop ends.
        For Red = 0 To PoslStavka
            BrojacStavki = BrojacStavki + 1
            With Stavki(Red)
                SifArt = .STSifra_Art
                ImeArt = .STImeArt
                ImeArt2 = Left(.STImeArt2, 7).Trim
                EdMera = .STEdMera
                Cena = .STDokCena
                ' Prices are converted to the exchange rate here, so every value, total and VAT
                ' amount computed below is already in the converted amount.
                If VoKurs Then
                    Cena = Cena * Kurs
                End If
                CenaPoKurs = Cena
                CenaStr = Format(CenaPoKurs, "###,###0.00")
                Vrednost = CenaPoKurs * .STKolic
                VrednostStr = Format(Vrednost, "###,###0.00")
                VkupnoVrednost = VkupnoVrednost + Vrednost
                VkupnoStr = Format(VkupnoVrednost, "###,###0.00")
                BrKomerc = ImaKomercNiza(Red)
                DokCena = Cena
                ' The discount (uces) is a percentage. Example: Cena 200 with uces 10 gives
                ' KrajnaCena and CenaSoRabat 180 and, with Kolic 3, VrednostSoRabat 540.
                KrajnaCena = Cena * (1 - .STUces / 100)
                CenaSoRabat = KrajnaCena
                VrednostSoRabat = .STKolic * CenaSoRabat
                VkupnoSoRabat = VkupnoSoRabat + VrednostSoRabat
                CenaSoRabatStr = Format(CenaSoRabat, "###,###0.00")
                VrednostSoRabatStr = Format(VrednostSoRabat, "###,###,###0.00")
                ' For Trebuvanje and Priemnica, the VAT calculation uses the stock price (VlIzl
                ' "V") or the undiscounted document price instead. CenaSoRabat was already taken
                ' from the discounted price.
                If KojObrazec = TipObrazec.Trebuvanje Or KojObrazec = TipObrazec.Priemnica Then
                    If .STVlIzl = "V" Then
                        KrajnaCena = .STMagCena
                    Else
                        KrajnaCena = .STDokCena
                    End If
                End If
                ' DanDokCena "N" means the price excludes VAT, so VAT is added. Example: 180 at
                ' posn 18 becomes 212.40. Otherwise VAT is removed: 118 at 18 gives 100 without
                ' VAT.
                If .STDanDokCena = "N" Then
                    DokCenaBezDDV = DokCena
                    KrajnaCenaBezDDV = KrajnaCena
                    KrajnaCena = KrajnaCena * (1 + .STPOsn / 100)
                Else
                    DokCenaBezDDV = DokCena / (1 + .STPOsn / 100)
                    KrajnaCenaBezDDV = KrajnaCena / (1 + .STPOsn / 100)
                End If
                KolicStr = Format(.STKolic, "###,###0.00")
                Kolic = .STKolic
                KrajnaCenaStr = Format(KrajnaCena, "###,###0.00")
                ' VkupnoSoDDV and VkupnoNeto become the VAT-inclusive and net totals printed after
                ' the loop.
                KrajnaVrednost = Kolic * KrajnaCena
                VkupnoSoDDV = VkupnoSoDDV + KrajnaVrednost
                KrajnaVrednostStr = Format(KrajnaVrednost, "###,###,###0.00")
                KrajnaVrednostBezDDV = Kolic * KrajnaCenaBezDDV
                VkupnoNeto = VkupnoNeto + KrajnaVrednostBezDDV
                If KojStilObr = "S" AndAlso Not (BazaTD.Obrazec = "S" Or KojObrazec = TipObrazec.Trebuvanje Or KojObrazec = TipObrazec.Priemnica) Then
                    NetoCenaStr = Format(DokCenaBezDDV, "###,###,###0.00")
                    NetoVrednostStr = Format(Kolic * DokCenaBezDDV, "###,###,###0.00")
                    ' The discount is taken from the net undiscounted price. Example: Kolic 10,
                    ' net price 100 and uces 5 add 50 to VkupnoRabat.
                    VkupnoRabat = VkupnoRabat + Kolic * DokCenaBezDDV * .STUces / 100
                Else
                    NetoCenaStr = Format(DokCenaBezDDV, "###,###,###0.00")
                    NetoVrednostStr = Format(Kolic * DokCenaBezDDV, "###,###,###0.00")
                    VkupnoRabat = VkupnoRabat + Kolic * DokCenaBezDDV * .STUces / 100
                End If
                RabatStr = Format(.STUces, "#0.00")
                DDVStapkaStr = Format(.STPOsn, "#0.00")
                DDVEdmStr = Format(KrajnaCena - KrajnaCenaBezDDV, "###,###0.00")
                ' Rates above 0 and below 15 go to the 5% band, and rates of 15 and above go to
                ' the 18% band. A rate of 0 or less goes into neither band, so its value still
                ' counts in VkupnoSoDDV but in no Osnovica.
                If .STPOsn < 15 And .STPOsn > 0 Then
                    DDV5 = DDV5 + (KrajnaCena - KrajnaCenaBezDDV) * Kolic
                    Osnovica5 = Osnovica5 + KrajnaVrednostBezDDV
                ElseIf .STPOsn >= 15 Then
                    DDV18 = DDV18 + (KrajnaCena - KrajnaCenaBezDDV) * Kolic
                    Osnovica18 = Osnovica18 + KrajnaVrednostBezDDV
                End If

                If BazaTD.Obrazec = "S" Or KojObrazec = TipObrazec.Trebuvanje Or KojObrazec = TipObrazec.Priemnica Then
                    BrRedovi = BrRedovi + 1
                    ' Only Trebuvanje breaks pages by count: row 51 starts a new page, repeats the
                    ' title and header, and BrRedovi restarts at 1.
                    If KojObrazec = TipObrazec.Trebuvanje And BrRedovi > 50 Then
                        BrRedovi = 1
                        DraftPrint.PecatiRed(0, "-".PadLeft(102, "-"c))
                        DraftPrint.NovaStrana()
                        Strana = Strana + 1
                        DraftPrint.PecatiRed(30, BazaTD.NaslovPrIme & " " & UnvFormat.OeDokBroj(SifOrgEd, SifTipDok, BrDok))
                        DraftPrint.SkokniRed()
                        DraftPrint.SkokniRed()
                        DraftPrint.SkokniRed()
                        DraftPrint.PecatiRed(0, "-".PadLeft(102, "-"c))
                        DraftPrint.PecatiRed(0, Zaglavie)
                        DraftPrint.PecatiRed(0, "-".PadLeft(102, "-"c))
                    End If
                    ' Pakuv is quantity divided by ImaKomerc. Example: 24 / 6 gives "4.00", padded
                    ' to 9. Without a count, the cell is 9 blanks so the columns stay aligned.
                    If ImePodrKom = "D" Then
                        If BrKomerc > 0 Then
                            Pakuv = .STKolic / BrKomerc
                            PakuvStr = Format(Pakuv, "#####0.00").PadLeft(9)
                        Else
                            PakuvStr = "".PadLeft(9)
                        End If
                    Else
                        PakuvStr = ""
                    End If
                    ' Trebuvanje and Priemnica rows show the discounted price and value. Obrazec
                    ' "S" rows show the VAT-inclusive KrajnaCena.
                    If KojObrazec = TipObrazec.Trebuvanje Or KojObrazec = TipObrazec.Priemnica Then
                        DraftPrint.PecatiRed(0, (Red + 1).ToString.PadLeft(4) & " " & (SifArt & " " & ImeArt).PadRight(45) & " " & _
                            EdMera.PadRight(5) & " " & PakuvStr & KolicStr.PadLeft(15) & " " & CenaSoRabatStr.PadLeft(13) & " " & _
                            VrednostSoRabatStr.PadLeft(15))
                    Else
                        DraftPrint.PecatiRed(0, (Red + 1).ToString.PadLeft(4) & " " & (SifArt & " " & ImeArt).PadRight(45) & " " & _
                            EdMera.PadRight(5) & " " & PakuvStr & KolicStr.PadLeft(15) & " " & KrajnaCenaStr.PadLeft(13) & " " & _
                            KrajnaVrednostStr.PadLeft(15))
                    End If
                Else
                    ' PozYRed is passed to PozicijaPoY and then compared, so the page break below
                    ' depends on the vertical position read back there.
                    PozYRed = 0
                    DraftPrint.PozicijaPoY(PozYRed)
                    BrRedovi = BrRedovi + 1
                    ' AndAlso binds tighter than OrElse: a break happens past 280, or past 230
                    ' when this is the last item. That leaves room for the totals after the final
                    ' row.
                    If PozYRed > 280 OrElse PozYRed > 230 AndAlso BrojacStavki = PoslStavka Then
                        BrRedovi = 1
                        DraftPrint.PecatiRed(0, "-".PadLeft(136, "-"c))
                        DraftPrint.NovaStrana()
                        Strana = Strana + 1
                        DraftPrint.PecatiRed(30, BazaTD.NaslovDok & " " & UnvFormat.OeDokBroj(SifOrgEd, SifTipDok, BrDok))
                        DraftPrint.SkokniRed()
                        DraftPrint.SkokniRed()
                        DraftPrint.PecatiRed(0, "Strana: " & Konv.ObjVoStr(Strana))
                        DraftPrint.PecatiRed(0, "-".PadLeft(136, "-"c))
                        DraftPrint.PecatiRed(0, Zaglavie)
                        DraftPrint.PecatiRed(0, "-".PadLeft(136, "-"c))
                    End If
                    ' In the "TAC" row, PakuvStr is reused to hold the quantity. With an exchange
                    ' rate, the net converted price and value are shown. Otherwise the discounted
                    ' price and value are shown.
                    If CijaFakt = "TAC" Then
                        PakuvStr = KolicStr.PadLeft(10)
                        DraftPrint.PostaviFont("Elt")
                        If VoKurs Then
                            DraftPrint.PecatiRed(0, (Red + 1).ToString.PadLeft(4) & " " & SifArt.PadRight(14) & " " & _
                                Left(ImeArt, 30).PadRight(31) & ImeArt2.PadRight(8) & EdMera.PadRight(5) & PakuvStr & _
                                Format(KrajnaCenaBezDDV, "###,###0.00").PadLeft(10) & Format(KrajnaVrednostBezDDV, "###,###,###0.00").PadLeft(12))
                        Else
                            DraftPrint.PecatiRed(0, (Red + 1).ToString.PadLeft(4) & " " & SifArt.PadRight(14) & " " & _
                                Left(ImeArt, 30).PadRight(31) & ImeArt2.PadRight(8) & EdMera.PadRight(5) & PakuvStr & _
                                CenaSoRabatStr.PadLeft(10) & VrednostSoRabatStr.PadLeft(12))
                        End If
                    ElseIf ImePodrKom = "D" OrElse ImePodr = "D" Then
                        ' The same Pakuv division as in the short layout, but 7 wide and joined
                        ' with the quantity and net price columns into one string.
                        If BrKomerc > 0 Then
                            PakuvKom = .STKolic / BrKomerc
                            PakuvStr = Format(PakuvKom, "###0.00").PadLeft(7) & KolicStr.PadLeft(9) & NetoCenaStr.PadLeft(10)
                        Else
                            PakuvStr = "".PadLeft(7) & KolicStr.PadLeft(9) & NetoCenaStr.PadLeft(10)
                        End If
                        ' Padding to 64 before cutting to 47 keeps Substring from throwing on
                        ' short names. Longer code and name pairs are cut to 47 characters, or 36
                        ' with option "C".
                        DraftPrint.PecatiRed(0, (Red + 1).ToString.PadLeft(4) & " " & _
                            (SifArt & " " & ImeArt).PadRight(64 - OpisArtOd).Substring(0, 47 - OpisArtOd) & _
                            EdMera.PadRight(5) & PakuvStr & NetoVrednostStr.PadLeft(13) & RabatStr.PadLeft(6) & _
                            DDVStapkaStr.PadLeft(6) & " " & DDVEdmStr.PadLeft(8) & KrajnaCenaStr.PadLeft(13) & _
                            IIf(ImePodr = "D", CenaStr.PadLeft(11), "").ToString)
                    Else
                        ' The rate is reprinted as a whole percent for this layout. Example: 18.00
                        ' becomes "18%".
                        DDVStapkaStr = Format(.STPOsn, "#0") & "%"
                        IznosStr = Format(KrajnaVrednost, "#,###,###0.00")
                        DraftPrint.PecatiRed(0, (Red + 1).ToString.PadLeft(3) & " " & (SifArt & " " & ImeArt).PadRight(47) & _
                            EdMera.PadRight(5) & KolicStr.PadLeft(11) & NetoCenaStr.PadLeft(10) & NetoVrednostStr.PadLeft(13) & _
                            RabatStr.PadLeft(6) & DDVStapkaStr.PadLeft(4) & " " & DDVEdmStr.PadLeft(10) & _
                            KrajnaCenaStr.PadLeft(12) & IznosStr.PadLeft(13))
                    End If
                End If
                If DopProred <> 0 Then
                    DraftPrint.DodajProred(DopProred)
                End If
            End With
        Next

        ' The totals use the same layout test as the item rows, so the labels line up under the
        ' column that was printed.
        If BazaTD.Obrazec = "S" OrElse KojObrazec = TipObrazec.Trebuvanje OrElse KojObrazec = TipObrazec.Priemnica Then
            DraftPrint.PecatiRed(0, "-".PadLeft(120, "-"c))
            ' 89 aligns "Vkupno:" with the value column. The 9-character Pakuv column moves it to
            ' 98.
            SirinaVkupno = 89
            If ImePodrKom = "D" Then
                SirinaVkupno = SirinaVkupno + 9
            End If
            If KojObrazec = TipObrazec.Trebuvanje Or KojObrazec = TipObrazec.Priemnica Then
                ' Trebuvanje and Priemnica total the discounted values. Obrazec "S" totals the
                ' VAT-inclusive values. Both are rounded to the document type's decimals.
                DraftPrint.PecatiRed(0, "Vkupno:".PadLeft(SirinaVkupno) & Format(Math.Round(VkupnoSoRabat, ZaokrPiknatiPovicokr), "###,###,###,###0.00").PadLeft(15))
            Else
                DraftPrint.PecatiRed(0, "Vkupno:".PadLeft(SirinaVkupno) & Format(Math.Round(VkupnoSoDDV, ZaokrPiknatiPovicokr), "###,###,###,###0.00").PadLeft(15))
            End If
            If DDV5 > 0 Then
                DraftPrint.PecatiRed(0, "DDV 5%:".PadRight(15) & Format(DDV5, "###,###,###,###0.00").PadLeft(15) & "  Osnovica  : " & Format(Osnovica5, "###,###,###,###0.00").PadLeft(15))
            End If
            If DDV18 > 0 Then
                DraftPrint.PecatiRed(0, "DDV 18%:".PadRight(15) & Format(DDV18, "###,###,###,###0.00").PadLeft(15) & "  Osnovica  : " & Format(Osnovica18, "###,###,###,###0.00").PadLeft(15))
            End If
        Else
            If CijaFakt = "TAC" Then
                DraftPrint.PostaviFont(ImaObrazec)
                DraftPrint.PecatiRed(0, "-".PadLeft(137, "-"c))
            Else
                DraftPrint.PecatiRed(0, "-".PadLeft(136, "-"c))
            End If
            If CijaFakt <> "TAC" Then
                ' Pomestuvanje 8 moves the total labels left for the narrower layout without a
                ' Pakuv column: their indent becomes 60 instead of 68, or 49 with option "C".
                Pomestuvanje = 0
                If ImePodrKom <> "D" AndAlso ImePodr <> "D" Then
                    Pomestuvanje = 8
                End If
                ' Adding the discount back onto the VAT-free total gives the net before discount.
                ' The discount row below then shows the amount taken off.
                DraftPrint.PecatiRed(0, Space(68 - OpisArtOd - Pomestuvanje) & "Vkupno neto:".PadRight(15) & Format(VkupnoSoDDV - DDV5 - DDV18 + VkupnoRabat, "###,###,###,###0.00").PadLeft(15))
                If VkupnoRabat <> 0 Then
                    DraftPrint.PecatiRed(0, Space(68 - OpisArtOd - Pomestuvanje) & "Vkupno rabat:".PadRight(15) & Format(VkupnoRabat, "###,###,###,###0.00").PadLeft(15))
                    BrDopRedovi = BrDopRedovi + 1
                End If
                If DDV5 > 0 Then
                    DraftPrint.PecatiRed(0, Space(68 - OpisArtOd - Pomestuvanje) & "DDV 5%:".PadRight(15) & Format(DDV5, "###,###,###,###0.00").PadLeft(15) & _
                        "  Osnovica  : " & Format(Osnovica5, "###,###,###,###0.00").PadLeft(15))
                End If
                If DDV18 > 0 Then
                    DraftPrint.PecatiRed(0, Space(68 - OpisArtOd - Pomestuvanje) & "DDV 18%:".PadRight(15) & Format(DDV18, "###,###,###,###0.00").PadLeft(15) & _
                        "  Osnovica  : " & Format(Osnovica18, "###,###,###,###0.00").PadLeft(15))
                End If
                DraftPrint.PecatiRed(0, Space(68 - OpisArtOd - Pomestuvanje) & "------------------------------")
                DraftPrint.PostaviNeDraftFont(TekProm.fontTek, 14)
                ' Non-"S" styles print the large amount due here. Style "S" prints it after this
                ' block instead, so it appears exactly once either way.
                If KojStilObr <> "S" Then
                    DraftPrint.PecatiRed(55, "VKUPNO ZA NAPLATA" & Format(Math.Round(VkupnoSoDDV, ZaokrPiknatiPovicokr), "###,###,###,###0.00").PadLeft(15))
                End If
            Else
                If CijaFakt = "TAC" Then
                    DraftPrint.PostaviFont("Elt")
                End If
                ' With an exchange rate, the amount due is net plus both VAT bands, rounded to 0
                ' decimals. Math.Round rounds midpoints to even, so 1234.50 prints as 1234.00.
                ' Without a rate, the discounted total prints unrounded.
                If VoKurs Then
                    DraftPrint.PecatiRed(0, Space(51) & "NETO IZNOS:".PadRight(30) & Format(VkupnoNeto, "###,###,###,###0.00").PadLeft(15))
                    If DDV5 > 0 Then
                        DraftPrint.PecatiRed(0, Space(51) & "DDV 5%:".PadRight(30) & Format(DDV5, "###,###,###,###0.00").PadLeft(15))
                    End If
                    If DDV18 > 0 Then
                        DraftPrint.PecatiRed(0, Space(51) & "DDV 18%:".PadRight(30) & Format(DDV18, "###,###,###,###0.00").PadLeft(15))
                    End If
                    DraftPrint.PecatiRed(0, Space(51) & "".PadLeft(45, "-"c))
                    VkupenIznos = Math.Round(VkupnoNeto + DDV5 + DDV18, 0)
                    DraftPrint.PecatiRed(0, Space(51) & "VKUPEN IZNOS ZA NAPLATA:".PadRight(30) & Format(VkupenIznos, "###,###,###,###0.00").PadLeft(15))
                Else
                    DraftPrint.PecatiRed(0, Space(51) & "VKUPEN IZNOS ZA NAPLATA:".PadRight(30) & Format(VkupnoSoRabat, "###,###,###,###0.00").PadLeft(15))
                End If
            End If
            If KojStilObr = "S" Then
                DraftPrint.SkokniRed()
                DraftPrint.PostaviNeDraftFont(TekProm.fontTek, 14)
                DraftPrint.PecatiRed(55, "VKUPNO ZA NAPLATA" & Format(Math.Round(VkupnoSoDDV, ZaokrPiknatiPovicokr), "###,###,###,###0.00").PadLeft(15))
                DraftPrint.PostaviNeDraftFont(TekProm.fontTek, 8)
                DraftPrint.PostaviFont("Normal")
                BrDopRedovi = BrDopRedovi + 2
            End If
        End If

        DraftPrint.PostaviFont("Elt")
        ' Prints the Ispratnica text once more in a larger numeric font and counts it as an extra
        ' row.
        If KojaFirma = "MKINV" AndAlso Ispratnica.Trim <> "" Then
            DraftPrint.PostaviNeDraftFont(TekProm.fontTekNum, 12)
            DraftPrint.PecatiRed(5, Ispratnica)
            DraftPrint.PostaviNeDraftFont(TekProm.fontTek, 8)
            DraftPrint.PostaviFont("Normal")
            BrDopRedovi = BrDopRedovi + 1
        End If
        PrazniRedovi = 35 - BrRedovi - BrDopRedovi
        If Strana > 1 AndAlso PrazniRedovi > 3 Then
            PrazniRedovi = 3
        End If
        ' The text after the items is not printed for exchange-rate documents.
        If Not VoKurs AndAlso TekstPosle <> "" Then
            DraftPrint.PecatiRed(0, TekstPosle)
        End If
        If BazaTD.Obrazec = "S" OrElse BazaTD.Obrazec = "K" Then
            DraftPrint.SkokniRed()
            DraftPrint.SkokniRed()
        End If
        ' Trailing spaces are trimmed first, because the footnote lengths measured below decide
        ' whether a footnote prints on one, two or three rows.
        If CijaFakt = "TAC" Then
            PodFusnota1 = PodFusnota1.TrimEnd()
            PodFusnota2 = PodFusnota2.TrimEnd()
        End If
        PozY = 0
        DolzFusnota1 = Len(PodFusnota1)
        DolzFusnota2 = Len(PodFusnota2)

        ' Trebuvanje and Priemnica end with fixed received/handed-over signature lines. All other
        ' documents get configured signatures and footnotes.
        If Not (KojObrazec = TipObrazec.Priemnica) And Not (KojObrazec = TipObrazec.Trebuvanje) Then
            DraftPrint.SkokniRed()
            If BazaTD.Obrazec <> "S" Then
                If BazaTD.Obrazec <> "K" Then
                    ' Except for Obrazec "S" and "K", blank rows are added until the position read
                    ' back through PozicijaPoY reaches 255. This pushes the signatures toward the
                    ' bottom of the page.
                    Do While PozY < 255
                        DraftPrint.SkokniRed()
                        DraftPrint.PozicijaPoY(PozY)
                    Loop
                End If
            End If
            PozPrazno1 = 0
            PozPrazno2 = 0
            PozPrazno3 = 0
            PozPrazno4 = 0
            PotpisRed1 = ""
            PotpisRed2 = ""
            If PodPotpis1.Trim <> "" Then
                ' Each label splits at its first space. Example: "Primil robata" gives position 7,
                ' "Primil" on the first row and "robata" on the second. A label without a space
                ' appears whole on both rows, because Mid from position 1 returns the full text.
                PozPrazno1 = InStr(PodPotpis1, " ")
                PotpisRed1 = PrvRedPotpis(PodPotpis1, PozPrazno1)
                PotpisRed2 = Mid(PodPotpis1, PozPrazno1 + 1)
            End If
            If PodPotpis2.Trim <> "" Then
                PozPrazno2 = InStr(PodPotpis2, " ")
                ' Labels are separated by ten spaces on both rows. If a label's two halves differ
                ' in length, the second-row columns do not line up under the first.
                PotpisRed1 = PotpisRed1 & "          " & PrvRedPotpis(PodPotpis2, PozPrazno2)
                PotpisRed2 = PotpisRed2 & "          " & Mid(PodPotpis2, PozPrazno2 + 1)
            End If
            If PodPotpis3.Trim <> "" Then
                PozPrazno3 = InStr(PodPotpis3, " ")
                PotpisRed1 = PotpisRed1 & "          " & PrvRedPotpis(PodPotpis3, PozPrazno3)
                PotpisRed2 = PotpisRed2 & "          " & Mid(PodPotpis3, PozPrazno3 + 1)
            End If
            If PodPotpis4.Trim <> "" Then
                PozPrazno4 = InStr(PodPotpis4, " ")
                PotpisRed1 = PotpisRed1 & "          " & PrvRedPotpis(PodPotpis4, PozPrazno4)
                PotpisRed2 = PotpisRed2 & "          " & Mid(PodPotpis4, PozPrazno4 + 1)
            End If
            DraftPrint.PostaviFont("Normal")
            DraftPrint.PecatiRed(10, PotpisRed1)
            DraftPrint.PecatiRed(10, PotpisRed2)
            DraftPrint.SkokniRed()
            DraftPrint.PostaviFont("Elt")
            ' Footnotes are cut into 95-character rows. At 180 characters or more they print as
            ' characters 1-95, 96-191 and 192 onward. Between 95 and 179 they print as 95
            ' characters plus the rest. Example: 150 characters print as 95 and 55.
            If DolzFusnota1 >= 180 Then
                DraftPrint.PecatiRed(0, Left(PodFusnota1, 95))
                DraftPrint.PecatiRed(0, Mid(PodFusnota1, 96, 96))
                DraftPrint.PecatiRed(0, Mid(PodFusnota1, 192))
            ElseIf DolzFusnota1 >= 95 AndAlso DolzFusnota1 < 180 Then
                DraftPrint.PecatiRed(0, Left(PodFusnota1, 95))
                DraftPrint.PecatiRed(0, Mid(PodFusnota1, 96))
            Else
                DraftPrint.PecatiRed(0, PodFusnota1)
            End If
            If DolzFusnota2 >= 180 Then
                DraftPrint.PecatiRed(0, Left(PodFusnota2, 95))
                DraftPrint.PecatiRed(0, Mid(PodFusnota2, 96, 96))
                DraftPrint.PecatiRed(0, Mid(PodFusnota2, 192))
            ElseIf DolzFusnota2 >= 95 AndAlso DolzFusnota2 < 180 Then
                DraftPrint.PecatiRed(0, Left(PodFusnota2, 95))
                DraftPrint.PecatiRed(0, Mid(PodFusnota2, 96))
            Else
                DraftPrint.PecatiRed(0, PodFusnota2)
            End If
        Else
            DraftPrint.SkokniRed()
            DraftPrint.SkokniRed()
            DraftPrint.PecatiRed(10, "___________________             ___________________")
            DraftPrint.PecatiRed(10, "       PRIMIL                          PREDAL")
        End If

        ' Must be the last DraftPrint call, because everything queued since PostaviPrinter is
        ' finished here. DoEvents then lets the UI process pending messages.
        DraftPrint.ZavrsiPrinter(0, "")
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' PozPrazno is the 1-based position of the first space returned by InStr, so the text before
    ''' it has PozPrazno - 1 characters. Example: 7 returns the first 6. When it is 0 (no space),
    ''' the whole label is returned.
    ''' </summary>
    Private Shared Function PrvRedPotpis(ByVal Potpis As String, ByVal PozPrazno As Integer) As String
        If PozPrazno > 0 Then
            Return Potpis.Substring(0, PozPrazno - 1)
        End If
        Return Potpis
    End Function

End Class
