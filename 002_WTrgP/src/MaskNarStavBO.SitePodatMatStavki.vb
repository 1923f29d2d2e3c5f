' Fills and reprices arrays of order items and runs the price-option buttons of the item-entry
' form. SitePodatMatStavki and DrugiPodatMatStavki get each article's price and tax rate from
' UnvMater.NajdiCeniITar and convert that price to the with-tax or without-tax basis wanted for
' the document price and for the warehouse price. SrediPredvCeni reprices the items already on
' bVoForma.MojNar for the tier picked with the radio buttons. VidiTendCena,
' ProbajCenaGrupaIliOsnCen and AdjCenaTend1 form a chain: it looks for a tender or customer-list
' price, falls back through other lists, and fits the result to the form's tax basis using the
' @procosn value already set on the SqlCommand. VidiBtn, DozvBtnFix and PostaviVoMatstavki share
' the remembered state in bAbsDozvCeni and bAbsIzborCeni, while the button handlers, list checks
' and serial-range dialog work on the current entry row.
Partial Public Class MaskNarStavBO
    Inherits System.Windows.Forms.Form

#Region "Podatoci za matrica stavki"
    Public Sub SitePodatMatStavki(ByVal Stavkite() As StaNaracki)
        Dim b As Integer
        Dim wDanDokBara As String
        Dim wDanMagBara As String
        Dim wTekCenaDec As Decimal
        Dim wTekCenaStr As String
        ' A Nothing array leaves nothing to fill.
        If Stavkite Is Nothing Then
            Return
        End If
        ' b is the last index, so an empty array gives -1 and the loop body never runs.
        b = UBound(Stavkite)
        ' "D" means the document price must include tax and "N" means it must not; chkMagSoDanok
        ' sets the same flag for the warehouse price. Both flags are later compared with the flag
        ' the lookup returns for the selling object.
        If bVoForma.chkSoDanok.Checked = True Then
            wDanDokBara = "D"
        Else
            wDanDokBara = "N"
        End If
        If bVoForma.chkMagSoDanok.Checked = True Then
            wDanMagBara = "D"
        Else
            wDanMagBara = "N"
        End If
        Dim i As Integer
        For i = 0 To b
            Dim j As Integer
            j = i
            ' Items are renumbered 1-based by array position, overwriting any earlier numbering.
            Stavkite(j).STRBr = i + 1
            Dim wDanPDV_prodagna As String
            Dim wTekStopaDDV As Decimal
            Dim wTekSEdMera As String
            Dim wTekIMeArt As String
            ' On the first failed lookup the method returns. Earlier items are already fully
            ' filled, and this item has only its new number.
            If UnvMater.NajdiCeniITar(bVoForma.MojNar.Sifra_oe, Stavkite(j).STSifra_Art, wTekCenaDec, wTekCenaStr, _
                           wTekStopaDDV, wTekIMeArt, wTekSEdMera, wDanPDV_prodagna) = False Then
                Return
            End If
            Stavkite(j).STSEdmera = wTekSEdMera
            Stavkite(j).STImeArt = wTekIMeArt
            Stavkite(j).STDokCena = wTekCenaDec
            ' Conversion happens only when the lookup's tax flag and the wanted flag differ. For
            ' example, a looked-up 118 that includes tax at rate 18 becomes 118 / 1.18 = 100 for a
            ' net document. A net 100 becomes 100 * 1.18 = 118 for a gross one. When the flags
            ' match, the price is kept as found.
            If wDanPDV_prodagna = "D" And wDanDokBara = "N" Then
                Stavkite(j).STDokCena = Stavkite(j).STDokCena / (1 + wTekStopaDDV / 100)
            ElseIf wDanPDV_prodagna = "N" And wDanDokBara = "D" Then
                Stavkite(j).STDokCena = Stavkite(j).STDokCena * (1 + wTekStopaDDV / 100)
            End If
            ' The warehouse price starts again from the raw looked-up price, not from the
            ' converted document price, so the two conversions stay independent.
            Stavkite(j).STMagCena = wTekCenaDec
            If wDanPDV_prodagna = "D" And wDanMagBara = "N" Then
                Stavkite(j).STMagCena = Stavkite(j).STMagCena / (1 + wTekStopaDDV / 100)
            ElseIf wDanPDV_prodagna = "N" And wDanMagBara = "D" Then
                Stavkite(j).STMagCena = Stavkite(j).STMagCena * (1 + wTekStopaDDV / 100)
            End If
            ' Both rate fields get the same looked-up rate, and STPTar takes the text value the
            ' lookup returned.
            Stavkite(j).STPOsn = wTekStopaDDV
            Stavkite(j).STPOsnPren = wTekStopaDDV
            Stavkite(j).STPTar = wTekCenaStr

            ' These fields are reset on every call, so any discount, text, location, box number or
            ' serial range already on the item is cleared.
            Stavkite(j).STUces = 0
            Stavkite(j).STImeMat = ""
            Stavkite(j).STEdMera = ""
            Stavkite(j).STCenaIznos = "N"
            Stavkite(j).STNarIdOdNar = 0
            Stavkite(j).STLokacija = ""
            Stavkite(j).STKutijaBr = ""
            Stavkite(j).STKontrSer = ""
        Next
    End Sub

    ''' <summary>
    ''' Does the same as SitePodatMatStavki, but it is Shared and takes the organisational unit and
    ''' the D/N flags as arguments instead of reading the form. It also negates quantities and
    ''' records the flags on each item.
    ''' </summary>
    Public Shared Sub DrugiPodatMatStavki(ByVal Stavkite() As StaNaracki, _
                                      ByVal wSifOe As String, _
                                      ByVal wDanDokBara As String, _
                                      ByVal wDanMagBara As String)
        '   wDanPDV_prodagna - da li e iznosot prodazna vo toj prodaven objekt  
        '      so danok(D)  , ili bez danok (N)

        '     VAZNO - i dodadeni stavki vo Fakturata se prepisuvaat ovde 
        Dim b As Integer
        Dim wTekCenaDec As Decimal
        Dim wTekCenaStr As String
        If Stavkite Is Nothing Then
            Return
        End If
        b = UBound(Stavkite)
        Dim i As Integer
        For i = 0 To b
            Dim j As Integer
            j = i
            Stavkite(j).STRBr = i + 1
            ' The sign of the quantity flips on each call. A quantity of 5 becomes -5, and a
            ' second call on the same array turns it back to 5.
            Stavkite(j).STKolic = -Stavkite(j).STKolic
            Dim wDanPDV_prodagna As String
            Dim wTekStopaDDV As Decimal
            Dim wTekSEdMera As String
            Dim wTekIMeArt As String
            ' The lookup uses the passed wSifOe, not the form's order.
            If UnvMater.NajdiCeniITar(wSifOe, Stavkite(j).STSifra_Art, wTekCenaDec, wTekCenaStr, _
                           wTekStopaDDV, wTekIMeArt, wTekSEdMera, wDanPDV_prodagna) = False Then
                Return
            End If
            Stavkite(j).STSEdmera = wTekSEdMera
            Stavkite(j).STImeArt = wTekIMeArt
            Stavkite(j).STDokCena = wTekCenaDec
            If wDanPDV_prodagna = "D" And wDanDokBara = "N" Then
                Stavkite(j).STDokCena = Stavkite(j).STDokCena / (1 + wTekStopaDDV / 100)
            ElseIf wDanPDV_prodagna = "N" And wDanDokBara = "D" Then
                Stavkite(j).STDokCena = Stavkite(j).STDokCena * (1 + wTekStopaDDV / 100)
            End If
            Stavkite(j).STMagCena = wTekCenaDec
            If wDanPDV_prodagna = "D" And wDanMagBara = "N" Then
                Stavkite(j).STMagCena = Stavkite(j).STMagCena / (1 + wTekStopaDDV / 100)
            ElseIf wDanPDV_prodagna = "N" And wDanMagBara = "D" Then
                Stavkite(j).STMagCena = Stavkite(j).STMagCena * (1 + wTekStopaDDV / 100)
            End If

            ' Keeps on the item the basis its two prices were converted to, which
            ' SitePodatMatStavki does not set.
            Stavkite(j).STDanDokCena = wDanDokBara
            Stavkite(j).STDanMagCena = wDanMagBara

            Stavkite(j).STPOsn = wTekStopaDDV
            Stavkite(j).STPOsnPren = wTekStopaDDV
            Stavkite(j).STPTar = wTekCenaStr

            Stavkite(j).STUces = 0
            Stavkite(j).STImeMat = ""
            Stavkite(j).STEdMera = ""
            Stavkite(j).STCenaIznos = "N"
            Stavkite(j).STNarIdOdNar = 0
            Stavkite(j).STLokacija = ""
            Stavkite(j).STKutijaBr = ""
            Stavkite(j).STKontrSer = ""
        Next
    End Sub
    ''' <summary>
    ''' Reprices only STDokCena of every item on the form's order for the tier chosen with the radio
    ''' buttons. Warehouse prices and tax fields are not touched.
    ''' </summary>
    Public Sub SrediPredvCeni()
        Dim i As Integer
        Dim wDanPrikazCena As Boolean
        Dim wTekCenaDec As Decimal
        Dim wCenovnaTar As String
        Dim wArt As String
        Dim wSifOe As String
        Dim VlIzlNar As String

        '  Sredi gi stavkite od matricata spored tipot na cenovnikot..
        VlIzlNar = bVoForma.MojNar.VlIzl
        wSifOe = bVoForma.MojNar.Sifra_oe

        ' This Boolean tells PresmAltProdCena whether the price it produces should include tax.
        If bVoForma.chkSoDanok.Checked = True Then
            wDanPrikazCena = True
        Else
            wDanPrikazCena = False
        End If

        ' Buttons 1–3 map to tier codes "1"–"3" and buttons 4–6 to "14"–"16". The invoice button
        ' gives CeniFixKolku + 2, so a CeniFixKolku of 16 yields "18". When none of these is
        ' checked, for example only btnCena0, nothing is repriced.
        If btnCena1.Checked = True Then
            wCenovnaTar = "1"
        ElseIf btnCena2.Checked = True Then
            wCenovnaTar = "2"
        ElseIf btnCena3.Checked = True Then
            wCenovnaTar = "3"
        ElseIf btnCena4.Checked = True Then
            wCenovnaTar = "14"
        ElseIf btnCena5.Checked = True Then
            wCenovnaTar = "15"
        ElseIf btnCena6.Checked = True Then
            wCenovnaTar = "16"
        ElseIf btnFakturna.Checked = True Then
            wCenovnaTar = (TekParam.CeniFixKolku + 2).ToString
        Else
            Return
        End If

        With bVoForma.MojNar

            For i = 0 To UBound(.Stavki)
                wArt = .Stavki(i).STSifra_Art

                ' Rows with a blank article code are skipped, so empty trailing rows keep their
                ' price.
                If wArt.Trim = "" Then
                    Continue For
                End If

                ' The current document price is handed to PresmAltProdCena, and whatever value
                ' wTekCenaDec holds afterwards is written back as the new price.
                wTekCenaDec = .Stavki(i).STDokCena
                UnvMater.PresmAltProdCena(wSifOe, wTekCenaDec, wArt, wCenovnaTar, wDanPrikazCena)

                .Stavki(i).STDokCena = wTekCenaDec
            Next
        End With
    End Sub
#End Region

    ''' <summary>
    ''' Returns True when the subgroup code starts with any prefix in bVoForma.acPodgSlobFix; for
    ''' example the prefix "12" matches "1205". When no prefix list exists, the result is False.
    ''' </summary>
    Private Function SlobFixCen(ByVal bTekPgr As String) As Boolean
        If bVoForma.acPodgSlobFix Is Nothing Then
            Return False
        End If
        Dim acSlobFixPodgr() As String
        acSlobFixPodgr = bVoForma.acPodgSlobFix
        Dim i As Integer
        For i = 0 To UBound(acSlobFixPodgr)
            If bTekPgr.StartsWith(acSlobFixPodgr(i)) = True Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub VidiBtn()
        ' Runs only when the free/fixed-price subgroup feature is on, and only for the VlIzl value
        ' "I".
        If bVoForma.PodgSlobFixIma = True Then
            If bVoForma.MojNar.VlIzl <> "I" Then
                Return           '  Fix e samo za mal.na drobno od magacin
            End If
            ' A subgroup in the free list enables every price button for now. Otherwise the
            ' remembered permission is restored, and the last chosen option is checked again.
            If SlobFixCen(bTekPgr) = True Then
                DozvBtnInterno(True)
            Else
                DozvBtnInterno(bAbsDozvCeni)
            End If
            PostaviVoMatstavki(bAbsIzborCeni, False)
        End If
    End Sub

    ''' <summary>
    ''' Changes both the buttons and the remembered permission; VidiBtn later restores that
    ''' permission after a free subgroup enabled the buttons.
    ''' </summary>
    Public Sub DozvBtnFix(ByVal wDozv As Boolean)
        DozvBtnInterno(wDozv)
        bAbsDozvCeni = wDozv
    End Sub

    ''' <summary>
    ''' Covers btnCena0 as well as the other price buttons. bAbsDozvCeni is left alone so VidiBtn
    ''' can enable the buttons for a while without losing the saved setting.
    ''' </summary>
    Private Sub DozvBtnInterno(ByVal wDozv As Boolean)
        btnCena1.Enabled = wDozv
        btnCena2.Enabled = wDozv
        btnCena3.Enabled = wDozv
        btnCena0.Enabled = wDozv
        btnCena4.Enabled = wDozv
        btnCena5.Enabled = wDozv
        btnCena6.Enabled = wDozv
        btnFakturna.Enabled = wDozv
    End Sub

    ''' <summary>
    ''' Decides whether a tender or customer-list price applies to wSifArt and, when it does, writes
    ''' it into Cena and raises wNajdeTend. wNajdeTendRabat tells the caller to use the discount in
    ''' wTendRabat. lblTenderska shows "tend" in pink whenever a tender price or discount is in
    ''' force.
    ''' </summary>
    Private Sub VidiTendCena(ByRef Cena As Decimal, ByVal wSifArt As String, ByVal selCmd As SqlClient.SqlCommand, ByRef wNajdeTend As Boolean, ByRef wNajdeTendRabat As Boolean, ByRef wTendRabat As Decimal)
        Dim TrebaNesto As Boolean = False
        ' A tender lookup is forced when tender prices are on, a document-type list is set, VlIzl
        ' is "I" and the order's Sifra_Nar is in acTendCeniTipd. Otherwise, when
        ' SegaCeniKomintTend is False, the method clears the label and returns with Cena and
        ' wNajdeTendRabat as the caller passed them.
        If bVoForma.CeniKomintTend = "D" AndAlso bVoForma.TendCeniTipd <> "" AndAlso bVoForma.MojNar.VlIzl = "I" _
                            AndAlso System.Array.IndexOf(bVoForma.acTendCeniTipd, bVoForma.MojNar.Sifra_Nar) >= 0 Then
            TrebaNesto = True
        ElseIf bVoForma.SegaCeniKomintTend = False Then
            '  Sto znaci - ili ne ima tend ili ne se bara. Po pat 
            '             se pravi na expl izbor na Tend ili Komint cen so SHIFT. A toa se pamti vo bVoForma.SegaCeniKomintTend
            lblTenderska.Text = ""
            lblTenderska.BackColor = Color.WhiteSmoke
            wNajdeTend = False
            Return
        End If
        Dim TekCena As Decimal
        Dim TekProcPop As Boolean
        Dim TekProcTxt As String
        ' The first lookup is made against the buyer's own code on the document date. wTendRabat
        ' is passed to it and is then tested as the discount it found.
        TekCena = UnvMater.CenaTendNajdi(wSifArt, bVoForma.MojNar.Sifra_Kup, bVoForma.MojNar.Datum_dok, wTendRabat, TekProcPop, TekProcTxt, "")
        wNajdeTend = False
        wNajdeTendRabat = False
        ' This branch is taken for a found price, a forced lookup, or mode "2" with a discount.
        ' Cena is overwritten even when no price was found, so a forced lookup with no result sets
        ' Cena to 0 with wNajdeTend True.
        If TekCena > 0 OrElse TrebaNesto = True OrElse (bVoForma.SpecGrpCenKom = "2" AndAlso wTendRabat > 0) Then
            Call AdjCenaTend1(selCmd, TekCena)
            If TekCena <= 0 AndAlso bVoForma.SpecGrpCenKom = "2" AndAlso wTendRabat > 0 Then
                ' A literal 0 goes in as the discount, so the discount already held in wTendRabat
                ' is kept.
                ProbajCenaGrupaIliOsnCen(selCmd, wSifArt, TekCena, 0)
            End If
            Cena = TekCena
            wNajdeTend = True

            If TekCena > 0 Then
                lblTenderska.Text = "tend"
                lblTenderska.BackColor = Color.Pink
            Else
                '  Padne vo ova e ako ne  najde cena - ama najdi rabat od  grupa ili osnovna komintentska cenovnik
                lblTenderska.Text = ""
                lblTenderska.BackColor = Color.WhiteSmoke
            End If
            ' The discount is used when it is positive under CenKomRabatTend "D", when the
            ' lookup's percent flag came back with a zero discount under CenKomRabat0Spec "D", or
            ' always under CenKomRabatTend "2".
            If wTendRabat > 0 AndAlso bVoForma.CenKomRabatTend = "D" Then
                wNajdeTendRabat = True
            ElseIf TekProcPop = True AndAlso wTendRabat = 0 AndAlso bVoForma.CenKomRabat0Spec = "D" Then
                ' Ako pri barane i e skratena slovo R (a ne celo RABAT)  pa ostane na 0 RABAT.. 
                wNajdeTendRabat = True
            ElseIf bVoForma.CenKomRabatTend = "2" Then
                ' Visok (PLIB) rab. priotitet na komint pred tenderska
                wNajdeTendRabat = True
            End If

        ElseIf wTendRabat > 0 AndAlso bVoForma.CenKomRabatTend = "D" Then
            ' No tender price was found, but a positive discount still applies, so only the
            ' discount flag is raised while the label still shows "tend".
            wNajdeTendRabat = True


            ' za color
            lblTenderska.Text = "tend"
            lblTenderska.BackColor = Color.Pink

        ElseIf bVoForma.SpecGrpCenKom = "B" OrElse bVoForma.SpecGrpCenKom = "R" Then
            ' Modes "B" and "R" first try a list chosen by KomintTipKup and then a fixed fallback
            ' code. TekCena is still at most 0 here, so an unmatched KomintTipKup goes straight to
            ' the fallback.
            Dim wSifStaMag As String = ""
            If bVoForma.KomintTipKup = "MAGACIN" Then
                wSifStaMag = "900002"   'Za partiski da bara prod.
            ElseIf bVoForma.KomintTipKup = "PRODAVNICI" Then
                wSifStaMag = "900003"   'Za partiski da bara prod.
            End If
            If wSifStaMag <> "" Then
                TekCena = UnvMater.CenaTendNajdi(wSifArt, wSifStaMag, bVoForma.MojNar.Datum_dok, wTendRabat, TekProcPop, TekProcTxt, "")
            End If
            If TekCena <= 0 Then
                wSifStaMag = "900001"
                TekCena = UnvMater.CenaTendNajdi(wSifArt, wSifStaMag, bVoForma.MojNar.Datum_dok, wTendRabat, TekProcPop, TekProcTxt, "")
            End If
            If TekCena > 0 Then
                Call AdjCenaTend1(selCmd, TekCena)
                Cena = TekCena
                wNajdeTend = True

                ' za color
                lblTenderska.Text = "tend"
                lblTenderska.BackColor = Color.Pink
                If TekProcPop = True AndAlso wTendRabat = 0 AndAlso bVoForma.CenKomRabat0Spec = "D" Then
                    ' Ako pri barane i e skratena slovo R (a ne celo RABAT)  pa ostane na 0 RABAT.. 
                    wNajdeTendRabat = True
                End If
            End If

        ElseIf bVoForma.SpecGrpCenKom = "2" Then
            ' Mode "2" without a discount tries the customer-type list and then the base list.
            ' Cena and both flags are set even when nothing is found, which leaves Cena at 0.
            ProbajCenaGrupaIliOsnCen(selCmd, wSifArt, TekCena, wTendRabat)
            If TekCena > 0 Then
                lblTenderska.Text = "tend"
                lblTenderska.BackColor = Color.Pink
            Else
                lblTenderska.Text = ""
                lblTenderska.BackColor = Color.WhiteSmoke
            End If
            Cena = TekCena
            wNajdeTend = True
            wNajdeTendRabat = True

        End If
        ' Clears the label when neither a price nor a discount was taken.
        If wNajdeTend = False AndAlso wNajdeTendRabat = False Then
            lblTenderska.Text = ""
            lblTenderska.BackColor = Color.WhiteSmoke
            wNajdeTend = False
        End If
    End Sub

    ''' <summary>
    ''' Gives a base customer list code only in mode "2": the trimmed OsnCenKom, or "000001" when
    ''' that is blank. Every other mode gets an empty string, which makes ProbajCenaGrupaIliOsnCen
    ''' skip its second lookup.
    ''' </summary>
    Private Function OdrSpcKom() As String
        Dim Rez As String = ""
        If bVoForma.SpecGrpCenKom = "2" Then
            If bVoForma.OsnCenKom.Trim <> "" Then
                Rez = bVoForma.OsnCenKom.Trim
            Else
                Rez = "000001"
            End If
        End If
        Return Rez
    End Function
    ''' <summary>
    ''' Tries the KomintTipKup list first and stops as soon as it yields a positive, tax-adjusted
    ''' price. It then tries the base list from OdrSpcKom, whose result replaces Cena1 even when it
    ''' is 0.
    ''' </summary>
    Private Sub ProbajCenaGrupaIliOsnCen(ByVal selCmd As SqlClient.SqlCommand, ByVal wSifArt As String, ByRef Cena1 As Decimal, ByRef wTendRabat As Decimal)
        Dim TekProcPop As Boolean
        Dim TekProcTxt As String
        Dim TekRabatDummy As Decimal
        Dim TekKomCenovnik As String = bVoForma.KomintTipKup
        If TekKomCenovnik <> "" Then
            ' This first lookup can replace the caller's wTendRabat with the discount of the
            ' customer-type list.
            Cena1 = UnvMater.CenaTendNajdi(wSifArt, TekKomCenovnik, bVoForma.MojNar.Datum_dok, wTendRabat, TekProcPop, TekProcTxt, "")
            Call AdjCenaTend1(selCmd, Cena1)
            If Cena1 > 0 Then
                Return
            End If
        End If
        TekKomCenovnik = OdrSpcKom()
        If TekKomCenovnik <> "" Then
            ' The base list's discount goes into a separate variable and is copied out only when
            ' no positive discount was found before.
            Cena1 = UnvMater.CenaTendNajdi(wSifArt, TekKomCenovnik, bVoForma.MojNar.Datum_dok, TekRabatDummy, TekProcPop, TekProcTxt, "")
            Call AdjCenaTend1(selCmd, Cena1)
            If wTendRabat <= 0 Then
                ' rabat go zema ako nema iznad. Tuka pazi
                wTendRabat = TekRabatDummy
            End If
        End If
    End Sub
    Private Sub AdjCenaTend1(ByVal selCmd As SqlClient.SqlCommand, ByRef Cena1 As Decimal)
        '  pazi tuka, vo selCmd ima ubaceno procosn so narSelCen vo Cen() 
        If Cena1 > 0 Then
            If bVoForma.CeniTendNeto = "D" Then
                If bVoForma.chkSoDanok.Checked = True Then
                    Dim TekProcDanok As Decimal
                    ' Convert.ToDecimal throws on a DBNull value, so @procosn must be filled
                    ' before this is called.
                    TekProcDanok = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
                    Cena1 = Cena1 * (1 + TekProcDanok / 100)
                End If
            Else    ' ako  e bez danok .. i ako procjenkata sodrzi poblem, istata e popolneta na narSelCen()
                If bVoForma.chkSoDanok.Checked = False Then
                    Dim TekProcDanok As Decimal
                    TekProcDanok = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
                    Cena1 = Cena1 / (1 + TekProcDanok / 100)
                End If

            End If
        End If

    End Sub

    'Popolnuva matrica stavki so cena od tekoven kontekst
    Public Sub PostaviVoMatstavki(ByVal wTekOpcija As Integer, ByVal MozeINula As Boolean)

        ' Option numbers 1–7 map to the six tier buttons and the invoice button. Any other number
        ' checks no button but is still remembered in bAbsIzborCeni.
        If wTekOpcija = 1 Then
            btnCena1.Checked = True
        ElseIf wTekOpcija = 2 Then
            btnCena2.Checked = True
        ElseIf wTekOpcija = 3 Then
            btnCena3.Checked = True
        ElseIf wTekOpcija = 4 Then
            btnCena4.Checked = True
        ElseIf wTekOpcija = 5 Then
            btnCena5.Checked = True
        ElseIf wTekOpcija = 6 Then
            btnCena6.Checked = True
        ElseIf wTekOpcija = 7 Then
            btnFakturna.Checked = True
        End If
        bAbsIzborCeni = wTekOpcija
    End Sub

#Region "OznakaZaStavki"


    Private Sub btnCena1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCena1.Click
        OdrCenaF(1)
    End Sub

    Private Sub btnCena2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCena2.Click
        OdrCenaF(2)
    End Sub

    Private Sub btnCena3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCena3.Click
        OdrCenaF(3)
    End Sub
    ''' <summary>
    ''' Buttons 4–6 pass lookup codes 14–16, and the invoice button passes 18, instead of their
    ''' option numbers.
    ''' </summary>
    Private Sub btnCena4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCena4.Click
        OdrCenaF(14)
    End Sub
    Private Sub btnCena5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCena5.Click
        OdrCenaF(15)
    End Sub
    Private Sub btnCena6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCena6.Click
        OdrCenaF(16)
    End Sub

    Private Sub btnFakturna_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFakturna.Click
        OdrCenaF(18)
    End Sub

    ''' <summary>
    ''' wKojaCena uses the lookup codes 1, 2, 3, 14, 15, 16 and 18 (the invoice price), not the
    ''' option numbers of PostaviVoMatstavki. A failed lookup or an unknown code leaves txtCena
    ''' unchanged.
    ''' </summary>
    Private Sub OdrCenaF(ByVal wKojaCena As Integer)
        '    Za momentlana sifra i  magacinski objekt ja ostanuva kontrolata..
        Dim TekDec1, TekDec2 As Decimal
        Dim TekSif, TekSif1 As String
        Dim Stopa, Stopa1, Stopa2, Stopa3, wProcDDV_PD, wFaktCena As Decimal
        ' The organisational unit comes from the form's text box and the article from this form's
        ' txtSifraArt, not from the order.
        TekSif = bVoForma.txtSifra_oe.Text
        TekSif1 = txtSifraArt.Text


        ' Only the trailing outputs are read; the literals fill the earlier arguments. The order
        ' of the outputs decides which tier each variable holds, so the Stopa variables carry
        ' prices here, not rates.
        If UnvMater.NajdiCeniITar(TekSif, TekSif1, 0, "", 0, "", "", "", _
                                   0, _
                                   TekDec1, TekDec2, Stopa, wProcDDV_PD, Stopa1, Stopa2, Stopa3, _
                                   wFaktCena) = False Then
            Return
        End If
        If wKojaCena = 1 Then
            txtCena.Text = TekDec1.ToString
        ElseIf wKojaCena = 2 Then
            txtCena.Text = TekDec2.ToString
        ElseIf wKojaCena = 3 Then
            txtCena.Text = Stopa.ToString
        ElseIf wKojaCena = 14 Then
            txtCena.Text = Stopa1.ToString
        ElseIf wKojaCena = 15 Then
            txtCena.Text = Stopa2.ToString
        ElseIf wKojaCena = 16 Then
            txtCena.Text = Stopa3.ToString
        ElseIf wKojaCena = 18 Then
            txtCena.Text = wFaktCena.ToString
        End If
    End Sub
#End Region
    Public Function ImaBaremEdenArtiklPriblizno() As Boolean
        ' Looks only at the first row (rows are 1-based), so an article on a later row alone gives
        ' False.
        If MojList.BrojNaRedici > 0 AndAlso MojList.Pole("sifra_art", 1).Trim <> "" Then
            Return True
        End If
        Return False
    End Function
    Public Function ImaBaremEdenArtiklPrecizno() As Boolean
        Dim i As Integer
        ' Scans every row from 1 to BrojNaRedici and stops at the first non-blank article code.
        For i = 1 To MojList.BrojNaRedici
            If MojList.Pole("sifra_art", i).Trim <> "" Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Sub SlobTekstSmesti()
        ' A negative TekRed means there is no current row to write to.
        If MojList.TekRed < 0 Then
            Return
        End If

        MojList.Stavi("imemat", bVoForma.SlobTekstUsl.Text.Trim)
        Return
    End Sub

    Private Function TrebaKontrSer(ByVal wArt As String) As Boolean
        ' Applies only to one configured firm and to article codes between "000700" and "000750"
        ' compared as strings, so six-digit codes such as "000725" fall inside by numeric order.
        If TekParam.KojaFirma = "SOLROZO" AndAlso wArt >= "000700" AndAlso wArt <= "000750" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Edits the serial range of the current row in a dialog that reopens until the user's answers
    ''' end it. The range is stored as OznSerBrStav, a ten-digit "from", a dash and a ten-digit
    ''' "to".
    ''' </summary>
    Private Sub ResiKontrSer(ByVal wArt As String)
        Dim StOd, StDo, StOdDo As String
        Dim DaliPov As Boolean = True
        Dim TekForma As NorrelorKodOdDo = Nothing
        Dim TekBroj As Decimal

        While DaliPov = True
            StOdDo = txtPloviKontrSer.Text
            If StOdDo.StartsWith(BazaDokr.OznSerBrStav) Then
                ' These fixed offsets fit only when OznSerBrStav is three characters long: "from"
                ' at positions 3–12, the dash at 13 and "to" at 14–23.
                StOd = StOdDo.Substring(3, 10)
                StDo = StOdDo.Substring(14, 10)
            Else
                StOd = ""
                StDo = ""
            End If


            ' Each pass disposes the previous dialog before creating a new one; the last one is
            ' disposed after the loop.
            If TekForma IsNot Nothing Then TekForma.Dispose()
            TekForma = New NorrelorKodOdDo("qwe")
            ' The loop ends after this pass unless one of the checks below sets DaliPov back to
            ' True.
            DaliPov = False
            With TekForma
                .txtOd.Text = StOd
                .txtDo.Text = StDo
                .ShowDialog()
                ' Because DaliPov is already False, Continue While leaves the loop, so cancelling
                ' keeps the stored range unchanged.
                If .Izbra = False Then
                    Continue While
                End If
                If .txtOd.Text.Trim <> "" Then
                    If .txtDo.Text.Trim = "" Then
                        ' A single number is treated as a range of one.
                        .txtDo.Text = .txtOd.Text
                    End If
                    txtPloviKontrSer.Text = BazaDokr.OznSerBrStav _
                                        & UnvStr.LevoPopolni(.txtOd.Text, 10, "0"c) _
                                        & "-" & _
                                        UnvStr.LevoPopolni(.txtDo.Text, 10, "0"c)
                    ' The count is inclusive: from 101 to 110 gives 10. The range is already
                    ' saved, and when it differs from the quantity and Msg.Norrelor returns False,
                    ' the dialog reopens with the saved values.
                    TekBroj = 1 + Konv.TxtVoDec(.txtDo.Text) - Konv.TxtVoDec(.txtOd.Text)
                    If TekBroj <> Konv.TxtVoDec(txtKolic.Text) Then
                        If Msg.Norrelor("kolic-ser-br", TekBroj.ToString, DaNe.Ne, True) = False Then
                            DaliPov = True
                        End If
                    End If
                Else
                    ' An empty "from" either reopens the dialog, when Msg.Norrelor returns False,
                    ' or clears the stored range.
                    If Msg.Norrelor("nevnes-ser-br", DaNe.Ne, True) = False Then
                        DaliPov = True
                    Else
                        txtPloviKontrSer.Text = ""
                    End If
                End If

            End With
        End While
        If TekForma IsNot Nothing Then TekForma.Dispose()
    End Sub

    '  Zona za star kod za oformuvanje stavki, preku plovecki panel
#Region "StaraMeniRadiSoStavki"

    Private Sub cmdAktRabat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAktRabat.Click
        ' Asks the item list to activate its "rabat" column for editing.
        MojList_BaraAktiviranjePole("rabat")

    End Sub


#End Region

End Class
