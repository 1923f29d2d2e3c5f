' Builds a document from an order (BazaNaracki) and manages the document's key and header
' properties. KopirajOdDrugNar copies groups of header fields chosen by flags, then
' KopirajStavkiOdNar rebuilds the bStavr line array from the order's lines. Lines are filtered by
' closure mode and service status, priced either from a fresh article lookup or from the order,
' and compacted and renumbered. For listed order types, NamaliZaRealizKolic then lowers each line
' by the quantity a stored procedure reports as already realized. The key setters trim and
' normalise their values, and OdrediParamSporedTipdok and the Sifra_oe setter reload the
' parameters that depend on the key. Most plain header setters store a changed value and call
' ObrabCepnat(True).
Partial Public Class BazaDokr
    Inherits BazaOpstObj


    ''' <summary>
    ''' Each Dali flag selects one group of header fields, and fields outside the chosen groups keep
    ''' their current values. Kasa, CenaIznos, ProcMarza, TekstPosle and TekstPred are set on every
    ''' call. Lines are rebuilt only when DaliStavki is true, and they are priced against this
    ''' document's own Sifra_oe. Set the org unit and document type before calling, because line
    ''' prices and the line direction (VlIzl) are read from them.
    ''' </summary>
    Public Sub KopirajOdDrugNar(ByVal DrugObj As BazaNaracki, ByVal DaliStavki As Boolean, ByVal DaliIdentif As Boolean, _
                                ByVal DaliKomint As Boolean, ByVal DaliZbirni As Boolean, ByVal DaliDan As Boolean, _
                                ByVal DaliUslugi As Boolean, ByVal DaliTekCeni As Boolean, _
                                ByVal DaliCistKomint As Boolean, ByVal DaliRabatStav As Boolean, _
                                ByVal wNacinZatv As String, ByVal wDaliPakuv As Boolean, ByVal DaliKasa As Boolean, _
                                ByVal TipNarBO As String, ByVal TipNPrevzKolTrans As String)

        ' Copying the identification number clears Ispratnica instead of taking a value from the
        ' order.
        If DaliIdentif = True Then
            bIdentif_Br = DrugObj.Identif_Br
            bIspratnica = ""
        End If

        ' Customer and object come from the order, while Sifra_Mest and Sifra_Kor are blanked.
        If DaliCistKomint Then
            bSifra_Kup = DrugObj.Sifra_Kup
            bSifra_Obj = DrugObj.Sifra_Obj
            bSifra_Mest = ""
            bSifra_Kor = ""
        End If


        ' Serial, contract and account fields are cleared and KasaPoDDV is zeroed, even though the
        ' rest of this group is taken from the order.
        If DaliKomint = True Then
            bOpis = DrugObj.Opis
            bDatum_Dok = DrugObj.Datum_dok
            bUces = DrugObj.Uces
            bKasaPoDDV = 0
            bRok = DrugObj.Rok
            bSifra_pat = DrugObj.Sifra_Pat
            bSerBr = ""
            bDogBr = ""
            bKojaSmetka = ""
            bKurs = DrugObj.Kurs
            bKojaVal = DrugObj.KojaVal
            bNivo = DrugObj.Sifra_Nivo
            bBrojProekt = DrugObj.Broj_Proekt
        End If

        ' Unlike the other groups, Kasa is reset to 0 when it is not copied instead of keeping its
        ' previous value.
        If DaliKasa Then
            bKasa = DrugObj.Kasa
        Else
            bKasa = 0
        End If

        ' BeseToc200 is set to the copied Toc200 so that both start out equal.
        If DaliZbirni = True Then
            bToc200 = DrugObj.Toc200
            bBeseToc200 = bToc200
        End If

        If DaliDan = True Then
            bDanDokCena = DrugObj.DanDokCena
            bDanMagCena = DrugObj.DanMagCena
        End If

        'vo ova verzija da ne se kopira
        bCenaIznos = ""

        'zatoa sto se knima tuka  bobjNar.ProcMarza
        bProcMarza = 0

        ' Both texts are copied whatever the flags are.
        bTekstPosle = DrugObj.TekstPosle
        bTekstPred = DrugObj.TekstPred
        ' Sifra_oe here is this document's property; no org unit is passed in by the caller.
        If DaliStavki = True Then
            KopirajStavkiOdNar(DrugObj, DaliUslugi, Sifra_oe, DaliTekCeni, DaliRabatStav, wNacinZatv, wDaliPakuv, TipNarBO, TipNPrevzKolTrans)
        End If

    End Sub


    ''' <summary>
    ''' Fills bStavr compactly: JS counts only the kept lines, and the array is trimmed to that
    ''' count after the loop. A line is kept only if it passes, in order, the closure-mode filters,
    ''' the service filter and the nonzero-quantity test. Lines that fail leave no gap. For example,
    ''' with three order lines where only the second is dropped, the first and third become rows 1
    ''' and 2 in slots 0 and 1.
    ''' </summary>
    Private Sub KopirajStavkiOdNar(ByVal DrugObj As BazaNaracki, ByVal DaliUslugi As Boolean, ByVal wSifOe As String, ByVal DaliTekCeni As Boolean, ByVal DaliRabatStav As Boolean, ByVal wNacinZatv As String, ByVal wDaliPakuv As Boolean, ByVal TipNarBO As String, ByVal TipNPrevzKolTrans As String)

        Dim ListaTipD() As String = Nothing

        ' An order with no lines leaves the document with no lines, and the early exit also skips
        ' the realized-quantity reduction.
        If DrugObj.Stavki Is Nothing Then
            bStavr = Nothing
            Exit Sub
        Else
            ' The array is sized for the largest possible result, one slot per order line; unused
            ' trailing slots are removed by the ReDim Preserve after the loop.
            ReDim bStavr(UBound(DrugObj.Stavki))
        End If


        ' TipNarBO is a comma-separated list of order types, and entries are compared exactly as
        ' split, without trimming. ListaTipD stays Nothing when the list is blank, so every later
        ' use first checks TipNarBO.Trim <> "".
        If TipNarBO.Trim <> "" Then
            ListaTipD = TipNarBO.Split(","c)
        End If

        ' When the order type is in TipNPrevzKolTrans, quantities are converted by the article's
        ' unit content and the order line's location is carried over.
        Dim DaliTypeNPrKolT As Boolean = False
        If TipNPrevzKolTrans.Trim <> "" Then
            Dim ListaTipDPrevzKolTrans As String() = TipNPrevzKolTrans.Split(","c)
            If Array.IndexOf(ListaTipDPrevzKolTrans, DrugObj.Sifra_Nar) >= 0 Then
                DaliTypeNPrKolT = True
            End If
        End If

        ' When the order type is listed in TekParam.PrevzNarVoDokSkalDanC, the lines' tax-included
        ' flags are forced to this document's settings, and order prices are rescaled to match.
        Dim DaliDanTip As Boolean = False
        If TekParam.PrevzNarVoDokSkalDanC <> "" Then
            Dim ListanDD() As String = TekParam.PrevzNarVoDokSkalDanC.Split(","c)
            If Array.IndexOf(ListanDD, DrugObj.Sifra_Nar) >= 0 Then
                DaliDanTip = True
            End If
        End If

        Dim BrojStavki As Integer = 0
        Dim i As Integer
        Dim JS As Integer
        Dim PomKol As Decimal
        Dim StavrNar As StaNaracki
        For i = 0 To UBound(DrugObj.Stavki)
            StavrNar = DrugObj.Stavki(i)
            ' Closure modes "E" and "C" drop lines whose StRealiziran is "P" or "D".
            If wNacinZatv = "E" OrElse wNacinZatv = "C" Then
                If StavrNar.StRealiziran = "P" OrElse StavrNar.StRealiziran = "D" Then
                    Continue For
                End If
            End If
            ' Mode "D" drops lines whose StRealiziran is "D". Mode "P" keeps only lines with a
            ' positive remainder (STKolic - StRealKolic). Every other mode passes both tests.
            If wNacinZatv <> "D" OrElse StavrNar.StRealiziran <> "D" Then
                If wNacinZatv <> "P" OrElse StavrNar.STKolic - StavrNar.StRealKolic > 0 Then
                    ' A non-service article always passes this test. A service article passes only
                    ' when the caller sets DaliUslugi and TekParam.KopirajUslStavki is "D".
                    ' Because OrElse short-circuits, the database lookup in DaliUsluga runs only
                    ' when that first condition is false.
                    If (DaliUslugi = True AndAlso TekParam.KopirajUslStavki = "D") OrElse DaliUsluga(StavrNar.STSifra_Art) = False Then
                        ' Mode "D" copies the unrealized remainder, so ordered 10 with 4 realized
                        ' gives 6. Every other mode copies the full ordered quantity.
                        If wNacinZatv = "D" Then
                            PomKol = StavrNar.STKolic - StavrNar.StRealKolic
                        Else
                            PomKol = StavrNar.STKolic
                        End If
                        ' Only an exactly zero quantity drops the line; a negative remainder is
                        ' not zero and is kept.
                        If PomKol <> 0 Then
                            BrojStavki = BrojStavki + 1

                            ' JS is the zero-based slot and STRBr the one-based row number, so
                            ' kept lines are numbered 1, 2, 3 with no gaps.
                            JS = BrojStavki - 1

                            bStavr(JS).STRBr = BrojStavki
                            ' The direction comes from this document's VlIzl, which
                            ' OdrediParamSporedTipdok sets from the document type.
                            bStavr(JS).STVlIzl = VlIzl
                            bStavr(JS).STSifra_Art = StavrNar.STSifra_Art
                            bStavr(JS).STKolic = PomKol


                            bStavr(JS).STLokacija = ""

                            If DaliTypeNPrKolT Then
                                Dim PomKolicEd As Decimal
                                Dim PomOrg As Integer
                                ' SodrziEdArt returns the article's unit content through
                                ' PomKolicEd, and a positive content divides the quantity, rounded
                                ' to 6 decimals. For example, 24 with a content of 12 gives 2. If
                                ' the lookup fails or the content is not positive, the quantity is
                                ' left unchanged.
                                If UnvMater.SodrziEdArt(StavrNar.STSifra_Art, PomKolicEd, PomOrg) Then
                                    If PomKolicEd > 0 Then
                                        bStavr(JS).STKolic = Math.Round(bStavr(JS).STKolic / PomKolicEd, 6)
                                    End If
                                End If

                                ' The order line's location is used only for these order types;
                                ' all other lines keep the blank set above.
                                bStavr(JS).STLokacija = StavrNar.STNarLokac
                            End If

                            ' When TekParam.PrevzDanDokCena is "D", the tax-included flags come
                            ' from the order line; otherwise both flags are set to "D".
                            If TekParam.PrevzDanDokCena = "D" Then
                                bStavr(JS).STDanDokCena = StavrNar.STDanDokCena
                                bStavr(JS).STDanMagCena = StavrNar.STDanMagCena
                            Else
                                bStavr(JS).STDanDokCena = "D"
                                bStavr(JS).STDanMagCena = "D"
                            End If
                            ' This overrides the previous choice with the flags of this document's
                            ' header, which DaliDan may just have copied from the order.
                            If DaliDanTip Then
                                bStavr(JS).STDanDokCena = DanDokCena
                                bStavr(JS).STDanMagCena = DanMagCena
                            End If


                            Dim PolNabC As String
                            Dim PolDrugo As String
                            Dim PolProdC As Decimal
                            Dim PolOsn As Decimal
                            Dim PolTarifa As String
                            ' A fresh lookup for the org unit returns the sales price, tariff and
                            ' base through ByRef arguments, and PolNabC and PolDrugo are not used
                            ' afterwards.
                            If DaliTekCeni = True Then
                                UnvMater.NajdiCeniITar(wSifOe, bStavr(JS).STSifra_Art, PolProdC, PolTarifa, PolOsn, PolNabC, PolDrugo, "")
                            Else
                                'zemi gi originalnite
                                PolProdC = StavrNar.STDokCena
                                PolTarifa = StavrNar.STPTar
                                PolOsn = StavrNar.STPOsn

                                ' Rescaling applies only to prices taken from the order. Equal
                                ' flags leave the price unchanged. A target flag of "D" multiplies
                                ' by (1 + PolOsn/100), and any other target divides by it. For
                                ' example, 100 with PolOsn 18 becomes 118.00, and 118 converted
                                ' the other way becomes 100.00, rounded to 2 decimals.
                                If DaliDanTip Then
                                    Dim SkalDanC As Decimal = 1
                                    If StavrNar.STDanDokCena = bStavr(JS).STDanDokCena Then
                                        SkalDanC = 1
                                    ElseIf bStavr(JS).STDanDokCena = "D" Then
                                        SkalDanC = 1 * (1 + PolOsn / 100)
                                    Else
                                        SkalDanC = 1 / (1 + PolOsn / 100)
                                    End If
                                    PolProdC = Math.Round(PolProdC * SkalDanC, 2)
                                End If
                            End If

                            ' The document price and the stock price start out the same, and the
                            ' purchase price is zeroed.
                            bStavr(JS).STDokCena = PolProdC
                            bStavr(JS).STMagCena = PolProdC
                            bStavr(JS).STNabCena = 0
                            ' For a document with direction "V" and an order type listed in
                            ' TekParam.TipNarPrevzMagC, the stock price is taken from the order
                            ' line instead.
                            If TekParam.TipNarPrevzMagC <> "" Then
                                Dim ListaTipNarPrevzMagC As String() = TekParam.TipNarPrevzMagC.Split(","c)
                                If bVlIzl = "V" AndAlso Array.IndexOf(ListaTipNarPrevzMagC, DrugObj.Sifra_Nar) >= 0 Then
                                    bStavr(JS).STMagCena = StavrNar.STMagCena
                                End If
                            End If


                            bStavr(JS).STPOsn = PolOsn
                            ' STPOsnPren starts equal to the line's base so that both carry the
                            ' same value.
                            bStavr(JS).STPOsnPren = bStavr(JS).STPOsn
                            bStavr(JS).STPTar = PolTarifa
                            ' All four discount fields are zeroed first, so they are nonzero only
                            ' when DaliRabatStav copies them from the order line.
                            bStavr(JS).STUces = 0
                            bStavr(JS).STUcesOsn = 0
                            bStavr(JS).STUcesKol = 0
                            bStavr(JS).STUcesDod = 0
                            If DaliRabatStav = True Then
                                bStavr(JS).STUces = StavrNar.STUces
                                bStavr(JS).STUcesOsn = StavrNar.STUcesOsn
                                bStavr(JS).STUcesKol = StavrNar.STUcesKol
                                bStavr(JS).STUcesDod = StavrNar.STUcesDod
                            End If
                            bStavr(JS).STCenaIznos = "N"
                            bStavr(JS).STKod_Danok = "D"
                            bStavr(JS).STKontrSer = ""
                            bStavr(JS).STTros = ""
                            ' With packaging requested, a nonzero package count is stored as text
                            ' in STTros; otherwise STTros stays blank.
                            If wDaliPakuv AndAlso StavrNar.STPaketi <> 0 Then
                                bStavr(JS).STTros = StavrNar.STPaketi.ToString
                            End If
                            bStavr(JS).STImeMat = StavrNar.STImeMat
                            bStavr(JS).STEdMera = ""
                            bStavr(JS).STDobav = ""
                            bStavr(JS).STCrr = ""
                            bStavr(JS).STKaloProc = 0


                            '  Izmena radi vnesuvanje alternativna kolicina
                            bStavr(JS).STAlt_Kolic = StavrNar.STAlt_Kolic

                            bStavr(JS).STProc_Rand = 0
                            bStavr(JS).STTrsCena = 0
                            bStavr(JS).STBrAmbal = 0
                            bStavr(JS).STImeArt = StavrNar.STImeArt
                            bStavr(JS).STSEdmera = StavrNar.STSEdmera
                            bStavr(JS).STSMatUsl = StavrNar.STSMatUsl
                            bStavr(JS).STTezina = StavrNar.STTezina


                            ' For order types listed in TipNarBO, each line is linked to the order
                            ' by its NarID, and bTrebaRealNar is set for the document.
                            If TipNarBO.Trim <> "" AndAlso Array.IndexOf(ListaTipD, DrugObj.Sifra_Nar) >= 0 Then
                                bStavr(JS).STNarVrska = DrugObj.NarID.ToString
                                bTrebaRealNar = True
                            End If

                            bStavr(JS).STSifBoja = StavrNar.STSifBoja
                            bStavr(JS).STimeBoja = StavrNar.STImeBoja
                            bStavr(JS).STSifVelic = StavrNar.STSifVelic
                            bStavr(JS).StImeVelic = StavrNar.StImeVelic
                        End If
                    End If
                End If
            End If
        Next i

        ' With no lines kept, BrojStavki - 1 is -1, which leaves bStavr as an empty array rather
        ' than Nothing.
        ReDim Preserve bStavr(BrojStavki - 1)

        ' The reduction runs only when at least one line was kept and the order type is listed in
        ' TipNarBO.
        If TipNarBO.Trim <> "" AndAlso Array.IndexOf(ListaTipD, DrugObj.Sifra_Nar) >= 0 AndAlso BrojStavki > 0 Then
            NamaliZaRealizKolic(DrugObj)
        End If

    End Sub


    ''' <summary>
    ''' Calls sp_Realizirano_PoNar with the order's org unit, type and number, and collects article
    ''' and realized-quantity pairs. Each pair is then subtracted from the matching document lines,
    ''' with the result clamped at zero. It works on bStavr as KopirajStavkiOdNar left it, including
    ''' any unit conversion already applied.
    ''' </summary>
    Private Sub NamaliZaRealizKolic(ByVal DrugNar As BazaNaracki)
        Dim SqlObj As New SqlClient.SqlCommand
        Dim Rs As SqlClient.SqlDataReader
        ' An array declared with bound -1 starts empty, and the counter at -1 means no rows have
        ' been read; each row grows the array by one through ReDim Preserve.
        Dim ArtKolKoiSeRealNaret(-1) As ArtKolic
        Dim BrArtKolKoiSeRealNar As Integer = -1

        Try
            With SqlObj
                ' The command runs on the shared connection cn, so ExecuteReader needs it open;
                ' otherwise the exception lands in the Catch and no line is reduced.
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Realizirano_PoNar"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DrugNar.Sifra_oe))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", DrugNar.Sifra_Nar))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", DrugNar.Broj_Nar))
                Rs = .ExecuteReader
            End With
            ' The reader is fully consumed and closed before the lines are updated, which frees
            ' the connection for other commands.
            With Rs
                Do While .Read
                    BrArtKolKoiSeRealNar += 1
                    ReDim Preserve ArtKolKoiSeRealNaret(BrArtKolKoiSeRealNar)
                    ArtKolKoiSeRealNaret(BrArtKolKoiSeRealNar).Sifra_Art = Konv.ObjVoStr(.Item("Sifra_Art"))
                    ArtKolKoiSeRealNaret(BrArtKolKoiSeRealNar).Kolic = Konv.ObjVoDec(.Item("KolicReal"))
                Loop
                .Close()
            End With

            If BrArtKolKoiSeRealNar > -1 Then
                Dim I, J As Integer
                ' Each document line stops at its first matching row because of Exit For. A
                ' repeated article in the results therefore counts only once, while two document
                ' lines with the same article each receive the full subtraction. For example, a
                ' line of 10 with 4 realized becomes 6, and with 12 realized it becomes -2, which
                ' is clamped to 0.
                For J = 0 To UBound(bStavr)
                    For I = 0 To BrArtKolKoiSeRealNar
                        If bStavr(J).STSifra_Art = ArtKolKoiSeRealNaret(I).Sifra_Art Then
                            bStavr(J).STKolic -= ArtKolKoiSeRealNaret(I).Kolic
                            If bStavr(J).STKolic < 0 Then
                                bStavr(J).STKolic = 0
                            End If
                            Exit For
                        End If
                    Next
                Next
            End If

        Catch e As Exception
            ' Rs is still Nothing if ExecuteReader threw, so it is closed only when it was
            ' actually opened and left open.
            If Rs IsNot Nothing AndAlso Not Rs.IsClosed Then
                Rs.Close()
            End If
            ' No caller catches, so the error is shown here: the lines may be unreduced.
            MsgBox("NamaliZaRealizKolic: " & e.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns true only when the article loads and its SMatUsl is "U"; an article that cannot be
    ''' loaded counts as a non-service.
    ''' </summary>
    Private Function DaliUsluga(ByVal wSifra_art As String) As Boolean
        Dim Artiklce As New BazaArtikl
        Dim NasaGreska As Greski
        If Artiklce.Podigni(wSifra_art, PodigniOpcii.Postoecki, NasaGreska) Then
            If Artiklce.SMatUsl = "U" Then
                Return True
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' The key is complete when the org unit and document type are set. The number is required only
    ''' when GledajBroj is true: SledenBroj asks without it, and Broj_dok asks with it before
    ''' reloading.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_oe = "" OrElse bSifra_dok = "" Then
            Return False
        End If
        If GledajBroj AndAlso bBroj_dok = "" Then
            Return False
        End If
        Return True
    End Function


    ''' <summary>
    ''' Stores the key in the p* fields, trimming only Sifra_prim and Imadodatna, and loads through
    ''' the base Podigni with False and the caller's option. DodeliOdObj is raised whether or not
    ''' the load succeeded.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_oe As String, ByVal Sifra_dok As String, ByVal Broj_dok As String, Optional ByVal Sifra_prim As String = "", Optional ByVal Imadodatna As String = "", Optional ByVal OpcPostoi As PodigniOpcii = PodigniOpcii.Postoecki, Optional ByRef NasaGreska As Greski = Nothing) As Boolean
        pSifra_oe = Sifra_oe
        pSifra_dok = Sifra_dok
        pBroj_dok = Broj_dok
        pSifra_prim = Sifra_prim.Trim
        pImaDodatna = Imadodatna.Trim
        Dim Odg As Boolean = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
        Return Odg
    End Function

    ''' <summary>
    ''' Reloads this document from its current key, accepting both an existing and a new record. The
    ''' error detail is discarded and only the success flag is returned.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        Dim Odg As Boolean = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
        Return Odg
    End Function

    ''' <summary>
    ''' SmenetBroj is raised only when there was a number to clear, but the state is reset to
    ''' Nedefiniran and MojRaise is called every time.
    ''' </summary>
    Private Sub SrediBroj()
        If bBroj_dok <> "" Then
            bBroj_dok = ""
            RaiseEvent SmenetBroj()
        End If


        eSostojba = SostDataObj.Nedefiniran
        MojRaise()
    End Sub


    ''' <summary>
    ''' Proposes the next number as the stored last number plus one: a stored "41" gives "42". When
    ''' no number record exists the result is "1", and an incomplete key gives "". The record is
    ''' keyed by this document's org unit and document type.
    ''' </summary>
    Public Function SledenBroj() As String
        If Not KompletenKluc(False) Then
            Return ""
        End If
        Dim NasaGreska As Greski
        Dim PomBroj As String
        Dim BrDokNov As BazaBrDok = MojBrDok
        BrDokNov.Sifra_OE = bSifra_oe
        BrDokNov.Sifra_Dok = bSifra_dok
        If BrDokNov.Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska) Then
            PomBroj = Convert.ToString(Konv.TxtVoInt(BrDokNov.Broj_Dok) + 1)
        Else
            PomBroj = "1"
        End If
        BrDokNov = Nothing
        Return PomBroj
    End Function

    ''' <summary>
    ''' The Postavi...AkoMoras methods write the backing fields directly. This skips the setters'
    ''' trimming, number clearing, reloading and ObrabCepnat, although the document-type variant
    ''' still recomputes the type parameters.
    ''' </summary>
    Public Sub PostaviOeAkoMoras(ByVal Sifra_oe As String)
        bSifra_oe = Sifra_oe
    End Sub


    Public Sub PostaviSifraDokAkoMoras(ByVal wSifra_Dok As String)
        bSifra_dok = wSifra_Dok
        OdrediParamSporedTipdok()
    End Sub

    Public Sub PostaviPrimaAkoMoras(ByVal Sifra_prim As String)
        bSifra_prim = Sifra_prim
    End Sub

    Public Sub PostaviBrojDokAkoMoras(ByVal Broj_Dok As String)
        bBroj_dok = Broj_Dok
    End Sub

    ''' <summary>
    ''' Loads the document type and copies its settings. If the type cannot be loaded, every
    ''' dependent field keeps its previous value. Direction "P" is stored as "I", and a Plus_Minus
    ''' other than "+" gives a sign of -1. Sifra_Za "3" gives ImaDodatna "D", and any other value
    ''' gives a single space. ZaokrSumaDok is raised to at least TekParam.ZaokrFra.
    ''' </summary>
    Public Sub OdrediParamSporedTipdok()
        Dim NasaGreska As Greski
        Dim ObjTipDok As New BazaTipDok
        If ObjTipDok.Podigni(bSifra_dok, PodigniOpcii.Postoecki, NasaGreska) Then
            bSifra_Nal = Convert.ToString(ObjTipDok.Sifra_Nal)
            bSifra_Za = ObjTipDok.Sifra_Za
            bVlIzl = ObjTipDok.Vl_Izl
            If bVlIzl = "P" Then
                bVlIzl = "I"
            End If
            If ObjTipDok.Plus_Minus = "+" Then
                bZnak = 1
            Else
                bZnak = -1
            End If
            If bSifra_Za = "3" Then
                bImaDodatna = "D"
            Else
                bImaDodatna = " "
            End If
            bImeTipDok = ObjTipDok.ImeDok
            bAnalProf = ObjTipDok.Anal_Prof
            bObrazec = ObjTipDok.Obrazec
            bTipObr = ObjTipDok.TipObr
            bNorrelorTekCeni = ObjTipDok.Norrelor_Tek_Ceni
            bUplDok = ObjTipDok.UplDok.ToString
            bOdmaKP = ObjTipDok.Odma_KP.ToString
            bOdmaAz = ObjTipDok.OdmaAz
            bDaliFisc = ObjTipDok.DaliFisc
            bDaliAnalKto = ObjTipDok.AnalKupDob
            bDaliDev = ObjTipDok.Dev
            bFixTekstKoi = ObjTipDok.KoiFixText
            bDozvKta = ObjTipDok.KoeKto.Trim
            bAmbDali = ObjTipDok.AmbDali
            bImaDanokTipd = ObjTipDok.ImaDanok
            bKolkuDokPec = ObjTipDok.KolkuDokPec
            bPredlIspr = ObjTipDok.PredlIspr
            bProvLimit = ObjTipDok.ProvLimit
            bCRRStavrKoga = ObjTipDok.Dali_CRR
            bSamoNivel = ObjTipDok.SamoNivel
            bLokacijaTipD = ObjTipDok.Lokacija.Trim

            bPrevzOdSifDok = ObjTipDok.PrevzOdSifDok
            bZaokrSumaDok = ObjTipDok.ZaokrSumaDok
            If bZaokrSumaDok < TekParam.ZaokrFra Then
                bZaokrSumaDok = TekParam.ZaokrFra
            End If
            bFixOrgPrima = ObjTipDok.FixOrgPrima
            bForsNetoCTipd = ObjTipDok.ForsNetoC
            bDokCenaDevTipd = ObjTipDok.DokCenaDev
            bKom_i_Prim_Tipd = ObjTipDok.Kom_i_Prim


            bOstaviNabc = ObjTipDok.Ostavi_Nabc
            bSifKupTipd = ObjTipDok.Sifra_Kup

            bSifDokStorno = ObjTipDok.SifraDokStorno


        End If
    End Sub

#Region "Properties"
    ''' <summary>
    ''' Acts only when the trimmed value differs from the current one. It then loads the org unit's
    ''' settings, which keep their previous values if the unit cannot be loaded, and clears the
    ''' document number through SrediBroj.
    ''' </summary>
    Public Property Sifra_oe() As String
        Get
            Return bSifra_oe
        End Get
        Set(ByVal Value As String)
            Dim PomVal As String = Trim(Value)
            Dim NasaGreska As Greski
            If PomVal <> bSifra_oe Then
                bSifra_oe = PomVal
                Dim BazaObj As New BazaOrgEd
                If BazaObj.Podigni(bSifra_oe, PodigniOpcii.Postoecki, NasaGreska) Then
                    With BazaObj
                        bOeDanCena = .CeniSoDanok
                        bOeGM = .GM
                        bDaliZbirenMag = .DaliZbirenMag
                        bNabFifo = .NabFifo
                        bNabavni = .Nabavni
                        bDozvTipdok = .DozvTipdok.Trim
                        bZabrTipdok = .ZabrTipdok.Trim
                        bOePrva = .OePrva
                        bOeVtora = .OeVtora
                        bPreduprNeg = .PreduprNeg
                        bDaliRokKontr = .DaliRokKontr

                        bOeDanDokMaska = .DanDokMaska

                        bOsnUslProd = .OsnUslProd
                        bKolicUslRabat = .KolicUslRabat
                        bRabati3 = .Rabati3
                        bAltKolicDali = .AltKolicDali
                        bDobavStavrKoga = .DobavStavrKoga
                        bVleciPlanskaC = .VleciPlanskaC
                        bProdCenaVlez = .ProdCenaVlez
                        bLotoviOrgEd = .LotoviEvid
                        bSifKupOrg = .Sifra_Kup
                        bNabCenaOdLanvenex = .NabCenaOdLanvenex
                        bDenaMaxRabPlak = .DenaMaxRabPlak
                        bDenaRabPlak = .DenaRabPlak
                        bVleciKatProsORG = .VleciKatPros
                        bDefPatnikOE = .Def_Patnik
                        bLokacijaOE = .Lokacija
                        bWHM1Lok = .WHM_1Lok
                        bWHM_DefLok = .WHM_DefLok
                        bDat_Zatv_PoslPopis = .Dat_Zatv_PoslPopis
                        bSifra_Oe_Whm = .Sifra_Oe_Whm
                        bSifraDivOE = .Sifra_Div
                    End With
                End If
                SrediBroj()
                If KompletenKluc(True) Then
                    SebePodigni()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' A changed document type first recomputes the type parameters and then clears the number, so
    ''' the direction and sign always follow the new type.
    ''' </summary>
    Public Property Sifra_dok() As String
        Get
            Return bSifra_dok
        End Get
        Set(ByVal Value As String)
            Dim PomVal As String = Trim(Value)
            If PomVal <> bSifra_dok Then
                bSifra_dok = PomVal
                OdrediParamSporedTipdok()
                SrediBroj()
                If KompletenKluc(True) Then
                    SebePodigni()
                End If
            End If
        End Set
    End Property


    ''' <summary>
    ''' The number is normalised through TxtVoInt, so "007" is stored as "7" and any text converting
    ''' to 0 is stored as "". A change reloads the document once the full key, including the number,
    ''' is present.
    ''' </summary>
    Public Property Broj_dok() As String
        Get
            Return bBroj_dok
        End Get
        Set(ByVal Value As String)
            Dim BrCif As Integer
            Dim PomVal As String = Trim(Value)
            BrCif = Konv.TxtVoInt(PomVal)
            If BrCif = 0 Then
                PomVal = ""
            Else
                PomVal = BrCif.ToString
            End If
            If PomVal <> bBroj_dok Then
                bBroj_dok = PomVal
                If KompletenKluc(True) Then
                    SebePodigni()
                End If
            End If
        End Set
    End Property


    ''' <summary>
    ''' An empty value is stored as a single space, the same form OdrediParamSporedTipdok uses when
    ''' a type has no extra data.
    ''' </summary>
    Public Property Imadodatna() As String
        Get
            Return bImaDodatna
        End Get
        Set(ByVal Value As String)
            Dim PomVal As String = Trim(Value)
            If PomVal <> bImaDodatna Then
                bImaDodatna = PomVal
                If bImaDodatna = "" Then
                    bImaDodatna = " "
                End If
            End If
        End Set
    End Property
#End Region


#Region "Properties, koi ne predizvikuvaat citanje na drugi podatoci"

    ''' <summary>
    ''' Unlike its neighbours, this setter always stores the value, reloads the receiving unit's
    ''' settings and calls ObrabCepnat, even when the value is unchanged. Settings of a unit that
    ''' cannot be loaded keep their previous values.
    ''' </summary>
    Public Property Sifra_prim() As String
        Get
            Return bSifra_prim
        End Get
        Set(ByVal Value As String)
            Dim NasaGreska As Greski

            Dim PomVal As String = Trim(Value)

            bSifra_prim = PomVal

            Dim BazaObj As New BazaOrgEd
            If BazaObj.Podigni(bSifra_prim, PodigniOpcii.Postoecki, NasaGreska) Then
                With BazaObj
                    bPrimaDanCena = .CeniSoDanok
                    bPrimaSpecPopust = .ProcSpecPopust
                    bPosCenaPriPren = .PosCenaPriPren
                    bPrimaGolMalo = .GM
                    bWHM1LokPrim = .WHM_1Lok
                    bWHM_DefLokPrim = .WHM_DefLok
                    bSifra_Oe_Whm_Prim = .Sifra_Oe_Whm
                    bDat_Zatv_PoslPopisPrim = .Dat_Zatv_PoslPopis

                End With

            End If
            ObrabCepnat(True)

        End Set
    End Property

    ''' <summary>
    ''' Like the other setters in this region, it stores a changed value and calls
    ''' ObrabCepnat(True). Lines already built in bStavr keep the STVlIzl they were given when they
    ''' were copied.
    ''' </summary>
    Public Property VlIzl() As String
        Get
            Return bVlIzl
        End Get
        Set(ByVal Value As String)
            If Value <> bVlIzl Then
                bVlIzl = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_Za() As String
        Get
            Return bSifra_Za
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_Za Then
                bSifra_Za = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Znak() As Integer
        Get
            Return bZnak
        End Get
        Set(ByVal Value As Integer)
            If Value <> bZnak Then
                bZnak = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_nal() As String
        Get
            Return bSifra_Nal
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_Nal Then
                bSifra_Nal = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Broj_nal() As Integer
        Get
            Return bBroj_Nal
        End Get
        Set(ByVal Value As Integer)
            If Value <> bBroj_Nal Then
                bBroj_Nal = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property PrimaBroj_nal() As Integer
        Get
            Return bPrimaBroj_Nal
        End Get
        Set(ByVal Value As Integer)
            If Value <> bPrimaBroj_Nal Then
                bPrimaBroj_Nal = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Prenesen() As String
        Get
            Return bPrenesen
        End Get
        Set(ByVal Value As String)
            ' The trimmed value is both compared and stored, so padding alone never counts as a
            ' change.
            If Value.Trim() <> bPrenesen Then
                bPrenesen = Value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public ReadOnly Property SMST() As String
        Get
            Return bSMST
        End Get
    End Property

    Public Property Blokiran() As String
        Get
            Return bBlokiran
        End Get
        Set(ByVal Value As String)
            If Value.Trim() <> bBlokiran Then
                bBlokiran = Value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stores the trimmed value but, unlike the neighbouring setters, does not call ObrabCepnat.
    ''' </summary>
    Public Property Likvid() As String
        Get
            Return bLikvid
        End Get
        Set(ByVal Value As String)
            If Value.Trim() <> bLikvid Then
                bLikvid = Value.Trim
            End If
        End Set
    End Property


    Public Property Identif_Br() As String
        Get
            Return bIdentif_Br
        End Get
        Set(ByVal Value As String)
            If Value <> bIdentif_Br Then
                bIdentif_Br = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Ispratnica() As String
        Get
            Return bIspratnica
        End Get
        Set(ByVal Value As String)
            If Value <> bIspratnica Then
                bIspratnica = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Opis() As String
        Get
            Return bOpis
        End Get
        Set(ByVal Value As String)
            If Value <> bOpis Then
                bOpis = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_Kup() As String
        Get
            Return bSifra_Kup
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_Kup Then
                bSifra_Kup = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_Obj() As String
        Get
            Return bSifra_Obj
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_Obj Then
                bSifra_Obj = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_Mest() As String
        Get
            Return bSifra_Mest
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_Mest Then
                bSifra_Mest = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Dates are compared by value, so assigning the same date again triggers nothing.
    ''' </summary>
    Public Property Datum_dok() As Date
        Get
            Return bDatum_Dok
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatum_Dok Then
                bDatum_Dok = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Datum_Ispor() As Date
        Get
            Return bDatIspor
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatIspor Then
                bDatIspor = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property Uces() As Decimal
        Get
            Return bUces
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bUces Then
                bUces = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Kasa() As Decimal
        Get
            Return bKasa
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bKasa Then
                bKasa = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property KasaPoDDV() As Decimal
        Get
            Return bKasaPoDDV
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bKasaPoDDV Then
                bKasaPoDDV = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Kto() As String
        Get
            Return bKto
        End Get
        Set(ByVal Value As String)
            If Value <> bKto Then
                bKto = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Rok() As Integer
        Get
            Return bRok
        End Get
        Set(ByVal Value As Integer)
            If Value <> bRok Then
                bRok = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

#End Region


End Class
