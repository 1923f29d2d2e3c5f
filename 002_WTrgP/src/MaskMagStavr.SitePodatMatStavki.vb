' Fills prices and descriptive data on the document lines (a Stavr array) of the current document
' MojDokr. The sources are planned prices, commercial purchase prices, a linked order, a previous
' document or the article catalog. Each routine changes the lines in place and reads flags from
' MojDokr, mainly DanDokCena, DanMagCena, Sifra_Za and VlIzl. A price whose flag is "D" includes
' the line's STPOsn percentage and is divided by (1 + STPOsn/100) to reach the "N" basis; going
' the other way multiplies by the same factor. SitePodatMatStavki takes an order first, then a
' previous document, then ImaOdStavr or the catalog, and may finally replace warehouse prices. A
' False result means the lines must not be accepted, even though lines before the failing one may
' already have changed.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Partial Public Class MaskMagStavr
    Inherits MaskOpst

    '******************************************************
    'Dokumentite od koi se zema kolicina ili cena i narackite
    'se pamti vo ova
    '******************************************************

    Private Function StaviPlanskiCeni(ByVal wDanDokCena As String, ByVal wDanMagCena As String, ByVal Stavki() As Stavr) As Boolean

        ' Sets each line's document, warehouse and purchase price from the article's planned price
        ' for MojDokr's unit and document date. A Nothing array means there is nothing to do, so
        ' it counts as success.
        If Stavki Is Nothing = True Then
            Return True
        End If

        Dim ii As Integer
        Dim dPlanCena As Decimal
        Dim dNab_Plan As String
        Dim bOK As Boolean

        Dim bDanDokCena As Boolean

        bDanDokCena = False
        If wDanDokCena = "D" Then
            bDanDokCena = True
        End If

        For ii = 0 To UBound(Stavki)
            dPlanCena = 0
            dNab_Plan = "D"
            ' dPlanCena is reset for every line so that a missing price stays zero. dNab_Plan
            ' starts as "D" and is handed to the lookup together with the price; its value after
            ' the call decides the basis conversion below.
            bOK = UnvMater.NajdiPlanskaCena(MojDokr.Sifra_oe, Stavki(ii).STSifra_Art, MojDokr.Datum_dok, dPlanCena, dNab_Plan)
            ' A missing or non-positive planned price stops the run only when MoraDaImaPlanCena is
            ' "D". Otherwise the zero price is written into the line like any other value.
            If bOK = False OrElse dPlanCena <= 0 Then
                If MoraDaImaPlanCena = "D" Then
                    Msg.Por("nema-cenaplan", "art. " & Stavki(ii).STSifra_Art)
                    Return False
                End If
            End If

            'ako se zema od vlez(dokumenot od koj se zemaat cenite),
            'togash e vo istata cena kako kje vleze vo magacin
            If MojDokr.Sifra_Za = "1" And MojDokr.DaliAnalKto = "D" Then
                'okej
            Else
                ' Brings the planned price onto the document's basis. Example: 118 with dNab_Plan
                ' "D", STPOsn 18 and DanDokCena "N" becomes 118 / 1.18 = 100, and the reverse case
                ' turns 100 into 118. For Sifra_Za "1" with DaliAnalKto "D", this step is skipped,
                ' STDokCena keeps its earlier value and dPlanCena stays as found.
                If dNab_Plan = "D" And MojDokr.DanDokCena = "N" Then
                    'ovaa cena dNab_Plan e nabavna, predpostavuvam
                    dPlanCena = dPlanCena / (1 + Stavki(ii).STPOsn / 100)
                ElseIf dNab_Plan = "N" And MojDokr.DanDokCena = "D" Then
                    dPlanCena = dPlanCena * (1 + Stavki(ii).STPOsn / 100)
                End If
                Stavki(ii).STDokCena = dPlanCena
            End If


            ' For Sifra_Za "3", the warehouse price is left as it was.
            If MojDokr.Sifra_Za = "3" Then
                'okej
            Else
                ' dPlanCena, possibly already converted above, is converted once more from the
                ' wDanDokCena basis to the wDanMagCena basis before it becomes the warehouse
                ' price. When the two flags match, it is stored unchanged.
                If wDanMagCena <> wDanDokCena Then
                    If wDanMagCena <> "D" Then
                        If wDanDokCena = "D" Then
                            dPlanCena = dPlanCena / (1 + Stavki(ii).STPOsn / 100)
                        End If
                    Else
                        If wDanDokCena <> "D" Then
                            dPlanCena = dPlanCena * (1 + Stavki(ii).STPOsn / 100)
                        End If
                    End If
                End If
                Stavki(ii).STMagCena = dPlanCena
            End If

            ' STNabCena is the document price without the percentage. Only when the percentage has
            ' to be divided out is the result rounded to six places, for example 118 with STPOsn
            ' 18 gives 100.
            If MojDokr.DanDokCena = "N" Then
                Stavki(ii).STNabCena = Stavki(ii).STDokCena
            Else
                Stavki(ii).STNabCena = Math.Round(Stavki(ii).STDokCena / (1 + Stavki(ii).STPOsn / 100), 6)
            End If

        Next ii

        Return True

    End Function

    ''' <summary>
    ''' Fills each line's document price from the article's commercial purchase price and derives
    ''' the warehouse and purchase prices from it. When wStaviNula is "0", the document price is
    ''' cleared afterwards. Nothing is returned, and a Nothing array is left alone.
    ''' </summary>
    Public Sub StaviNabCeni_Ili_0(ByVal wDanDokCena As String, ByVal wDanMagCena As String, ByVal Stavki() As Stavr, ByVal wStaviNula As String)

        If Stavki Is Nothing = True Then
            Exit Sub
        End If


        Dim ii As Integer


        Dim wNabCenaKomercAngeb As Decimal
        Dim dKomercAngeb As Decimal
        Dim sTarifa As String
        Dim dProcOsn As Decimal
        Dim sImeArt As String
        Dim sEdMera As String

        Dim bDanDokCena As Boolean
        bDanDokCena = False
        ' The string flag is turned into the Boolean that the purchase-price lookup takes.
        If wDanDokCena = "D" Then
            bDanDokCena = True
        End If

        For ii = 0 To UBound(Stavki)
            ' Reset for every line so that the previous line's price is not carried into this one.
            wNabCenaKomercAngeb = 0
            UnvMater.NajdiNabcKomercSoa(MojDokr.Sifra_oe, Stavki(ii).STSifra_Art, bDanDokCena, dKomercAngeb, wNabCenaKomercAngeb, sTarifa, dProcOsn, sImeArt, sEdMera)
            Stavki(ii).STDokCena = wNabCenaKomercAngeb

            ' Same conversion as in StaviPlanskiCeni. A "D" document price is divided by (1 +
            ' STPOsn/100) for an "N" warehouse basis and multiplied in the reverse case.
            If wDanMagCena <> wDanDokCena Then
                If wDanMagCena <> "D" Then
                    If wDanDokCena = "D" Then
                        wNabCenaKomercAngeb = wNabCenaKomercAngeb / (1 + Stavki(ii).STPOsn / 100)
                    End If
                Else
                    If wDanDokCena <> "D" Then
                        wNabCenaKomercAngeb = wNabCenaKomercAngeb * (1 + Stavki(ii).STPOsn / 100)
                    End If
                End If
            End If
            If MojDokr.Sifra_Za <> "3" Then
                Stavki(ii).STMagCena = wNabCenaKomercAngeb
            End If

            ' STNabCena is taken from STDokCena before the optional clearing below, so it keeps
            ' the found price even when the document price ends up zero.
            If MojDokr.DanDokCena = "N" Then
                Stavki(ii).STNabCena = Stavki(ii).STDokCena
            Else
                Stavki(ii).STNabCena = Math.Round(Stavki(ii).STDokCena / (1 + Stavki(ii).STPOsn / 100), 6)
            End If

            ' Only the exact string "0" clears the document price; any other value keeps it.
            If wStaviNula = "0" Then
                Stavki(ii).STDokCena = 0
            End If
        Next ii

    End Sub


    ''' <summary>
    ''' Completes lines picked from related documents with name, unit, tax data and prices. It uses
    ''' exactly one source: a linked order, a previous document for types in acMagStTipDZemiCeni, or
    ''' else ImaOdStavr and the catalog.
    ''' </summary>
    Private Function SitePodatMatStavki(ByVal Stavkite() As Stavr, ByVal wProcRand As Decimal) As Boolean
        ' postavuva nekoi podatoci za matronimot pri izbor od sogledni dokumenti
        ' vo slucaj a ima bilo vo nar. bilo od predhoden dok

        If Stavkite Is Nothing Then
            ' An empty selection succeeds without touching the lines or MojDokr.
            Return True
        End If

        Dim N As Integer

        Dim ii, jj As Integer
        Dim wDodadiArtikal As Boolean
        Dim dNabCena, dOsnovica, dCenaSoPopu As Decimal
        Dim dNajdenaCena As Decimal
        Dim dAltKolic As Decimal
        Dim dCenaSoa As Decimal
        Dim wProcPopust As Decimal
        Dim sNab_Komerc_Popust_Proc As String
        Dim sSifKomerc_Popust As String
        Dim sDdv_Kolk_Danok As String
        Dim sTros, sDobav As String
        Dim sSerBroj As String
        Dim sSEdmera, sImeArt As String

        N = UBound(Stavkite)
        ' This is set before any source is read. For a document type without tax, every later
        ' conversion therefore treats document prices as excluding the percentage.
        If MojDokr.ImaDanokTipD = "N" Then
            MojDokr.Kod_Danok = "C"
            MojDokr.DanDokCena = "N"
        End If

        ' All three order keys must be non-empty for the order path. If any one is empty, control
        ' goes to the other branches.
        If bSifOeNar <> "" And bSifNar <> "" And bBrNar <> "" Then
            Dim bzNar As New BazaNaracki
            Dim srNar As Greski
            ' If the order cannot be loaded, only document types in acMagStTipDMoraNar fail. For
            ' any other type, True is returned and the lines stay as they were.
            If bzNar.Podigni(bSifOeNar, bSifNar, bBrNar, PodigniOpcii.Postoecki, srNar) = False Then
                MsgBox("Ne mozam da zemam ceni od nar. " & UnvFormat.OeDokBroj(bSifOeNar, bSifNar, bBrNar))
                If System.Array.IndexOf(acMagStTipDMoraNar, CType(MojDokr.Sifra_dok, Object)) >= 0 Then
                    Return False
                Else
                    Return True
                End If
            End If
            ' Links this document to the order and copies the order's operator and cash register.
            MojDokr.RealOe = bSifOeNar
            MojDokr.RealDok = bSifNar
            MojDokr.RealBroj = bBrNar
            MojDokr.RealOper = bzNar.SifraOper
            MojDokr.Kasa = bzNar.Kasa

            ' The customer is taken from the order only for Sifra_Za "3", when the form's customer
            ' field is empty and Kom_i_Prim_Tipd is "D".
            If MojDokr.Sifra_Za = "3" And txtSifra_kup.Text = "" AndAlso _
                    MojDokr.Kom_i_Prim_Tipd = "D" Then
                MojDokr.Sifra_Kup = bzNar.Sifra_Kup
            End If

            ' ----------------
            ' --- Vo slucaj da ima nar pa da dade cenite od nar
            For ii = 0 To N
                wDodadiArtikal = False
                ' Linear search: the first order line with the same article code is used, and Exit
                ' For ignores any later duplicates.
                For jj = 0 To UBound(bzNar.Stavki)
                    If Stavkite(ii).STSifra_Art = bzNar.Stavki(jj).STSifra_Art Then
                        wDodadiArtikal = True
                        'OK da go polni
                        Stavkite(ii).STRBr = ii + 1
                        Stavkite(ii).STVlIzl = MojDokr.VlIzl
                        Stavkite(ii).STSEdmera = bzNar.Stavki(jj).STEdMera
                        Stavkite(ii).STImeArt = bzNar.Stavki(jj).STImeArt

                        ' If the document does not use alternative quantities, the line's
                        ' alternative quantity is cleared; otherwise it is kept as picked.
                        If MojDokr.AltKolicDali <> "D" Then
                            Stavkite(ii).STAlt_Kolic = 0
                        End If

                        ' The order line's percentage drives both conversions below and is then
                        ' copied into the line's STPOsn.
                        wProcPopust = bzNar.Stavki(jj).STPOsn

                        Stavkite(ii).STDokCena = bzNar.Stavki(jj).STDokCena
                        ' Moves the order's document price onto this document's basis. An order
                        ' price of 118 with flag "D" and percentage 18 becomes 100 on an "N"
                        ' document.
                        If bzNar.DanDokCena = "D" And MojDokr.DanDokCena = "N" Then
                            Stavkite(ii).STDokCena = Stavkite(ii).STDokCena / (1 + wProcPopust / 100)
                        ElseIf bzNar.DanDokCena = "N" And MojDokr.DanDokCena = "D" Then
                            Stavkite(ii).STDokCena = Stavkite(ii).STDokCena * (1 + wProcPopust / 100)
                        End If

                        Stavkite(ii).STMagCena = bzNar.Stavki(jj).STMagCena
                        ' The warehouse price follows the same rule, using the DanMagCena flags of
                        ' the order and of this document.
                        If bzNar.DanMagCena = "D" And MojDokr.DanMagCena = "N" Then
                            Stavkite(ii).STMagCena = Stavkite(ii).STMagCena / (1 + wProcPopust / 100)
                        ElseIf bzNar.DanMagCena = "N" And MojDokr.DanMagCena = "D" Then
                            Stavkite(ii).STMagCena = Stavkite(ii).STMagCena * (1 + wProcPopust / 100)
                        End If

                        Stavkite(ii).STPOsn = bzNar.Stavki(jj).STPOsn

                        ' For a document type without tax, the carried percentage is zero, while
                        ' STPOsn still keeps the order's value.
                        If MojDokr.ImaDanokTipD = "N" Then
                            Stavkite(ii).STPOsnPren = 0
                        Else
                            Stavkite(ii).STPOsnPren = bzNar.Stavki(jj).STPOsnPren
                        End If


                        Stavkite(ii).STPTar = bzNar.Stavki(jj).STPTar
                        Stavkite(ii).STDanDokCena = MojDokr.DanDokCena
                        Stavkite(ii).STDanMagCena = MojDokr.DanMagCena
                        Stavkite(ii).STCenaIznos = "N"
                        Stavkite(ii).STKod_Danok = "D"
                        Stavkite(ii).STTros = ""
                        Stavkite(ii).STDobav = ""

                        Stavkite(ii).STUces = bzNar.Stavki(jj).STUces
                        'novo 27.10.2012
                        Stavkite(ii).STNabCena = 0
                        ' A purchase price is set only on incoming ("V") documents; other lines
                        ' keep zero.
                        If MojDokr.VlIzl = "V" Then
                            'ova e novo 27.10.2012 , da se setuva vo bazata nabavna cena
                            dCenaSoPopu = 0
                            If MojDokr.DanDokCena = "D" Then
                                dCenaSoPopu = wProcPopust
                            End If
                            ' Removes the percentage only when the document price includes it,
                            ' then applies the line discount STUces. Example: 118, percentage 18,
                            ' DanDokCena "D" and discount 10 give 118 / 1.18 * 0.9 = 90, rounded
                            ' to six places.
                            Stavkite(ii).STNabCena = Math.Round(((Stavkite(ii).STDokCena / (1 + dCenaSoPopu / 100)) * (1 - Stavkite(ii).STUces / 100)), 6)
                        End If

                        'floating se neoformeni
                        Stavkite(ii).STImeMat = ""
                        Stavkite(ii).STEdMera = ""
                        Stavkite(ii).STSMatUsl = ""
                        Stavkite(ii).STKontrSer = ""

                        ' Every filled line gets the same wProcRand that the caller passed in.
                        Stavkite(ii).STProc_Rand = wProcRand

                        Stavkite(ii).STUcesDod = bzNar.Stavki(jj).STUcesDod

                        Stavkite(ii).STUcesOsn = bzNar.Stavki(jj).STUcesOsn
                        Stavkite(ii).STUcesKol = bzNar.Stavki(jj).STUcesKol
                        Exit For
                    End If
                Next jj
                'ako nema artikal koj go bara vo narackata NE MOZE
                'da se stava vo dokumentot
                If System.Array.IndexOf(acMagStTipDMoraNar, CType(MojDokr.Sifra_dok, Object)) >= 0 Then
                    ' A line with no matching order article is rejected only for types that must
                    ' follow an order. Other types keep such a line in the selection without order
                    ' data or a row number.
                    If wDodadiArtikal = False Then
                        System.Windows.Forms.MessageBox.Show("Artiklot " & Stavkite(ii).STSifra_Art & " go nema vo narackata i ne moze da se vnese")

                        Return False
                    End If

                End If
            Next ii

        ElseIf System.Array.IndexOf(acMagStTipDZemiCeni, CType(MojDokr.Sifra_dok, Object)) >= 0 Then
            'zema ceni od predhoden dokument

            If bSifOeDok = "" And bSifDok = "" And bBrDok = "" Then
                ' This error appears only when all three previous-document keys are empty. If some
                ' of them are filled, the load below is attempted.
                MsgBox("Ovoj tip na dok. mora da se raboti so prevzemanje")
                Return False
            End If

            Dim bzDok As New BazaDokr
            Dim srDok As Greski
            ' On this path, a failed load always rejects the selection.
            If bzDok.Podigni(bSifOeDok, bSifDok, bBrDok, "", "", PodigniOpcii.Postoecki, srDok) = False Then
                MsgBox("Ne mozam da zemam ceni od dok. " & UnvFormat.OeDokBroj(bSifOeDok, bSifDok, bBrDok))
                Return False
            End If

            ' Only the cash register is copied from the previous document; the order path's
            ' reference fields are not set here.
            MojDokr.Kasa = bzDok.Kasa
            ' ----------------
            ' --- Ako ima predhoden dokument pa da dade cenite od predhoden dokument 

            For ii = 0 To N
                wDodadiArtikal = False
                ' Matching and filling work exactly as on the order path, with the previous
                ' document's lines and price flags as the source.
                For jj = 0 To UBound(bzDok.Stavki)
                    If Stavkite(ii).STSifra_Art = bzDok.Stavki(jj).STSifra_Art Then
                        wDodadiArtikal = True
                        'OK da go polni
                        Stavkite(ii).STRBr = ii + 1
                        Stavkite(ii).STVlIzl = MojDokr.VlIzl
                        Stavkite(ii).STSEdmera = bzDok.Stavki(jj).STEdMera
                        Stavkite(ii).STImeArt = bzDok.Stavki(jj).STImeArt
                        If MojDokr.AltKolicDali <> "D" Then
                            Stavkite(ii).STAlt_Kolic = 0
                        End If

                        wProcPopust = bzDok.Stavki(jj).STPOsn

                        Stavkite(ii).STDokCena = bzDok.Stavki(jj).STDokCena
                        If bzDok.DanDokCena = "D" And MojDokr.DanDokCena = "N" Then
                            Stavkite(ii).STDokCena = Stavkite(ii).STDokCena / (1 + wProcPopust / 100)
                        ElseIf bzDok.DanDokCena = "N" And MojDokr.DanDokCena = "D" Then
                            Stavkite(ii).STDokCena = Stavkite(ii).STDokCena * (1 + wProcPopust / 100)
                        End If

                        Stavkite(ii).STMagCena = bzDok.Stavki(jj).STMagCena
                        If bzDok.DanMagCena = "D" And MojDokr.DanMagCena = "N" Then
                            Stavkite(ii).STMagCena = Stavkite(ii).STMagCena / (1 + wProcPopust / 100)
                        ElseIf bzDok.DanMagCena = "N" And MojDokr.DanMagCena = "D" Then
                            Stavkite(ii).STMagCena = Stavkite(ii).STMagCena * (1 + wProcPopust / 100)
                        End If

                        Stavkite(ii).STPOsn = bzDok.Stavki(jj).STPOsn

                        If MojDokr.ImaDanokTipD = "N" Then
                            Stavkite(ii).STPOsnPren = 0
                        Else
                            Stavkite(ii).STPOsnPren = bzDok.Stavki(jj).STPOsnPren
                        End If


                        Stavkite(ii).STPTar = bzDok.Stavki(jj).STPTar
                        Stavkite(ii).STDanDokCena = MojDokr.DanDokCena
                        Stavkite(ii).STDanMagCena = MojDokr.DanMagCena
                        Stavkite(ii).STCenaIznos = "N"
                        Stavkite(ii).STKod_Danok = "D"
                        Stavkite(ii).STTros = ""
                        Stavkite(ii).STDobav = ""

                        Stavkite(ii).STUces = bzDok.Stavki(jj).STUces
                        'novo 27.10.2012
                        Stavkite(ii).STNabCena = 0
                        If MojDokr.VlIzl = "V" Then
                            'ova e novo 27.10.2012 , da se setuva vo bazata nabavna cena
                            dCenaSoPopu = 0
                            If MojDokr.DanDokCena = "D" Then
                                dCenaSoPopu = wProcPopust
                            End If
                            Stavkite(ii).STNabCena = Math.Round(((Stavkite(ii).STDokCena / (1 + dCenaSoPopu / 100)) * (1 - Stavkite(ii).STUces / 100)), 6)
                        End If

                        'floating se neoformeni
                        Stavkite(ii).STImeMat = ""
                        Stavkite(ii).STEdMera = ""
                        Stavkite(ii).STSMatUsl = ""
                        Stavkite(ii).STKontrSer = ""

                        Stavkite(ii).STProc_Rand = wProcRand

                        Stavkite(ii).STUcesDod = bzDok.Stavki(jj).STUcesDod

                        Stavkite(ii).STUcesOsn = bzDok.Stavki(jj).STUcesOsn
                        Stavkite(ii).STUcesKol = bzDok.Stavki(jj).STUcesKol


                        Exit For
                    End If
                Next jj
                'ako nema artikal koj go bara vo dokumentot NE MOZE
                'da se stava vo noviot dokument
                If wDodadiArtikal = False Then
                    ' Here, any article missing from the previous document rejects the selection
                    ' whatever the document type, stopping at the first such article.
                    System.Windows.Forms.MessageBox.Show("Artiklot " & Stavkite(ii).STSifra_Art & " go nema vo narackata i ne moze da se vnese")
                    Return False
                End If
            Next ii


        Else
            ' With neither an order nor a previous document, each line is priced on its own from
            ' ImaOdStavr or from the catalog.
            For ii = 0 To N
                Stavkite(ii).STRBr = ii + 1

                ' These are reset for every line so that values from the previous article cannot
                ' leak into this one when a lookup leaves an output untouched.
                dNabCena = 0
                sNab_Komerc_Popust_Proc = ""
                dOsnovica = 0
                sSifKomerc_Popust = ""
                sDdv_Kolk_Danok = ""
                wProcPopust = 0
                sTros = ""
                sDobav = ""
                sSerBroj = ""
                sSEdmera = ""
                sImeArt = ""

                ' When ImaOdStavr returns True, its values are used and the catalog is read only for
                ' the name and unit.
                If ImaOdStavr(Stavkite(ii).STSifra_Art, dNabCena, sNab_Komerc_Popust_Proc, dOsnovica, sSifKomerc_Popust, sDdv_Kolk_Danok, wProcPopust, sTros, sDobav, sSerBroj) = False Then

                    Dim zDoNabCena As Boolean = False
                    ' The commercial purchase price is used instead of the catalog price only for
                    ' incoming documents with NabFifo "D" whose type appears in the
                    ' comma-separated list bTipDokPredlNNabCenaVlez.
                    If bTipDokPredlNNabCenaVlez <> "" Then

                        If MojDokr.VlIzl = "V" And MojDokr.NabFifo = "D" Then
                            Dim aZoba() As String = _
                            bTipDokPredlNNabCenaVlez.Split(CChar(","))
                            If System.Array.IndexOf(aZoba, CType(MojDokr.Sifra_dok, Object)) >= 0 Then
                                zDoNabCena = True
                            End If
                        End If
                    End If
                    If zDoNabCena Then
                        If UnvMater.NajdiNabcKomercSoa(MojDokr.Sifra_oe, Stavkite(ii).STSifra_Art, False, _
                        0, dNajdenaCena, sDdv_Kolk_Danok, _
                        wProcPopust, sImeArt, sSEdmera) = False Then
                            ' Returning here ends the loop at the first article that is not found,
                            ' so the caller gets False and does not accept the lines.
                            MsgBox("Ne mozam da najdam ceni za artiklot " & Stavkite(ii).STSifra_Art)
                            Return False
                        End If

                        ' The found price is marked "N", so both conversions below treat it as
                        ' excluding the percentage.
                        sNab_Komerc_Popust_Proc = "N"
                        sSifKomerc_Popust = sNab_Komerc_Popust_Proc

                        dNabCena = dNajdenaCena
                        dOsnovica = dNajdenaCena
                    Else
                        ' Otherwise the catalog supplies the price, tax code, percentage, basis
                        ' flag and alternative quantity.
                        If UnvMater.NajdiCeniITar(MojDokr.Sifra_oe, Stavkite(ii).STSifra_Art, _
                        dNajdenaCena, sDdv_Kolk_Danok, wProcPopust, sImeArt, _
                        sSEdmera, sNab_Komerc_Popust_Proc, 0, "", dAltKolic) = False Then
                            MsgBox("Ne mozam da najdam ceni za artiklot " & Stavkite(ii).STSifra_Art)
                            Return False
                        End If

                        ' The warehouse price then uses the same basis flag as the document price.
                        sSifKomerc_Popust = sNab_Komerc_Popust_Proc

                        dNabCena = dNajdenaCena
                        dOsnovica = dNajdenaCena
                    End If
                Else
                    ' The catalog call here is used only for the article name and unit. Its price
                    ' outputs go into temporaries, and its result is not checked.
                    Dim dTmpCena As Decimal = 0
                    Dim sTmpTar As String = ""
                    Dim dTmpProc As Decimal = 0
                    Dim sTmpNab As String = ""
                    Dim dTmpAlt As Decimal = 0
                    UnvMater.NajdiCeniITar(MojDokr.Sifra_oe, Stavkite(ii).STSifra_Art, _
                    dTmpCena, sTmpTar, dTmpProc, sImeArt, _
                    sSEdmera, sTmpNab, 0, "", dTmpAlt)
                End If
                Stavkite(ii).STVlIzl = MojDokr.VlIzl
                Stavkite(ii).STSEdmera = sSEdmera
                Stavkite(ii).STImeArt = sImeArt

                ' With alternative quantities enabled, the line's value is cleared only when
                ' dAltKolic is zero.
                If MojDokr.AltKolicDali = "D" Then
                    If dAltKolic = 0 Then
                        Stavkite(ii).STAlt_Kolic = 0
                    End If
                Else
                    Stavkite(ii).STAlt_Kolic = 0
                End If

                ' Both prices start from the found value and are converted separately: the
                ' document price by sNab_Komerc_Popust_Proc and the warehouse price by
                ' sSifKomerc_Popust.
                Stavkite(ii).STDokCena = dNabCena
                If sNab_Komerc_Popust_Proc = "D" And MojDokr.DanDokCena = "N" Then
                    Stavkite(ii).STDokCena = Stavkite(ii).STDokCena / (1 + wProcPopust / 100)
                ElseIf sNab_Komerc_Popust_Proc = "N" And MojDokr.DanDokCena = "D" Then
                    Stavkite(ii).STDokCena = Stavkite(ii).STDokCena * (1 + wProcPopust / 100)
                End If

                Stavkite(ii).STMagCena = dOsnovica
                If sSifKomerc_Popust = "D" And MojDokr.DanMagCena = "N" Then
                    Stavkite(ii).STMagCena = Stavkite(ii).STMagCena / (1 + wProcPopust / 100)
                ElseIf sSifKomerc_Popust = "N" And MojDokr.DanMagCena = "D" Then
                    Stavkite(ii).STMagCena = Stavkite(ii).STMagCena * (1 + wProcPopust / 100)
                End If
                ' On this path, STPOsn and STPOsnPren come from the same looked-up percentage,
                ' unless the document type has no tax.
                Stavkite(ii).STPOsn = wProcPopust

                If MojDokr.ImaDanokTipD = "N" Then
                    Stavkite(ii).STPOsnPren = 0
                Else
                    Stavkite(ii).STPOsnPren = wProcPopust
                End If

                Stavkite(ii).STPTar = sDdv_Kolk_Danok

                Stavkite(ii).STDanDokCena = MojDokr.DanDokCena
                Stavkite(ii).STDanMagCena = MojDokr.DanMagCena
                Stavkite(ii).STCenaIznos = "N"
                Stavkite(ii).STKod_Danok = "D"
                Stavkite(ii).STTros = sTros
                Stavkite(ii).STDobav = sDobav
                ' The discount is zero on this path, so the purchase price below is the document
                ' price without the percentage, unrounded.
                Stavkite(ii).STUces = 0
                'novo 27.10.2012
                Stavkite(ii).STNabCena = 0

                If MojDokr.VlIzl = "V" Then
                    If Stavkite(ii).STDanDokCena = "D" Then
                        Stavkite(ii).STNabCena = Stavkite(ii).STDokCena / (1 + wProcPopust / 100)
                    Else
                        Stavkite(ii).STNabCena = Stavkite(ii).STDokCena
                    End If
                End If


                'floating se neoformeni
                Stavkite(ii).STImeMat = ""
                Stavkite(ii).STEdMera = ""
                Stavkite(ii).STSMatUsl = ""
                ' The serial number is filled only when ImaOdStavr supplied one; otherwise it
                ' becomes the empty default.
                Stavkite(ii).STKontrSer = sSerBroj

                Stavkite(ii).STProc_Rand = wProcRand

            Next ii
        End If
        ' For Sifra_Za "3" and document types listed in MagSt_KoiPren_TekCena, warehouse prices
        ' are replaced by the receiver's current prices. This runs after whichever path filled the
        ' lines.
        If MojDokr.Sifra_Za = "3" Then
            If MagSt_KoiPren_TekCena <> "" Then
                Dim aZoba() As String = _
                MagSt_KoiPren_TekCena.Split(CChar(","))
                If System.Array.IndexOf(aZoba, CType(MojDokr.Sifra_dok, Object)) >= 0 Then
                    For ii = 0 To N
                        ' Looks up the price for MojDokr.Sifra_prim. The conversion below reads
                        ' wProcPopust and sSifKomerc_Popust as they stand after this call.
                        dNajdenaCena = UnvMater.NajdiCenaSoa(MojDokr.Sifra_prim, Stavkite(ii).STSifra_Art, wProcPopust, sSifKomerc_Popust, dCenaSoa)
                        ' A zero or negative result keeps the warehouse price set earlier.
                        If dNajdenaCena > 0 Then
                            ' Matching flags copy the price unchanged. Otherwise, 100 with
                            ' percentage 18 becomes 118 on a "D" warehouse basis, or 100 / 1.18 on
                            ' an "N" basis, rounded to TekParam.ZaokrPcena places.
                            If sSifKomerc_Popust = MojDokr.DanMagCena Then
                                Stavkite(ii).STMagCena = dNajdenaCena
                            ElseIf MojDokr.DanMagCena = "D" Then
                                'novo 10.11.2012
                                Stavkite(ii).STMagCena = Math.Round(dNajdenaCena * (1 + wProcPopust / 100), TekParam.ZaokrPcena)
                            Else
                                Stavkite(ii).STMagCena = Math.Round(dNajdenaCena / (1 + wProcPopust / 100), TekParam.ZaokrPcena)
                            End If
                        End If
                    Next ii
                End If
            End If
        End If
        ' Reaching here means every line was filled or, on the order path, allowed to stay
        ' unfilled.
        Return True

    End Function

End Class
