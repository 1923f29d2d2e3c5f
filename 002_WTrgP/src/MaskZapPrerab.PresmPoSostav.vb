' Recalculates a production document from its recipes. Each product row in lstStavki has its
' recipe loaded through sp_PodigniSostav, and the raw material quantities of all rows are summed
' into two shared arrays. A unit cost is derived from the material prices and written back to the
' product row. lstStavki2 is then rebuilt with one row per distinct material, its prices converted
' to the consumption-side tax settings, and the totals are refreshed. Under Selviria, a dezen
' check runs first, material codes may be swapped for dezen variants, and formula quantities use
' the work order's characteristic values. The other handlers store the tax checkboxes into
' MojRabNal, derive sale prices from purchase prices and fill default organisational unit codes.
Imports System.Data.SqlClient

Partial Public Class MaskZapPrerab
    Inherits MaskOpst

    'PraciKorekcii
    'ProiektiPosebno

#Region "Deklarirani tabeli"

#End Region


    Private Sub PresmPoSostav()

        ' Under Selviria every row's dezen is checked first; one bad row aborts the whole
        ' recalculation, so neither grid is touched.
        If TekParam.PosebniMaski = PosebniMaskiMozni.Selviria Then
            If Not ProveriPotrebenDezenIma() Then
                Exit Sub
            End If
        End If

        Dim n As Integer
        Dim wKolicInp As Decimal
        ' wSifSurov and wKolicSurov are passed ByRef to every Presm_1_PoSostav call. They
        ' therefore accumulate the materials of all product rows, and a code used by two products
        ' ends up as a single summed entry.
        Dim wSifSurov() As String = Nothing
        Dim wKolicSurov() As Decimal
        Dim wSifArt As String
        Dim wCenaNab As Decimal
        Dim wCenaNabSur As Decimal
        Dim wCenaNabNoSoDan As Decimal
        Dim wCenaNabProdNarac As Decimal
        Dim wDaliProdNarac As String
        Dim wDaliSoDanok As String
        Dim wProc As Decimal
        Dim bRes As Boolean
        Dim wDPO As Decimal
        Dim wKontrSer As String
        Dim wTokenKontr As String
        Dim wr() As String
        Dim BaznaJed As String
        Dim wCena As Decimal
        Dim wPcena As Decimal

        For n = 1 To lstStavki.BrojNaRedici
            With lstStavki
                wSifArt = .Pole("sifart", n).Trim
                wKolicInp = Konv.TxtVoDec(.Pole("kolic", n))
                wKontrSer = .Pole("kontrser", n).Trim
                wTokenKontr = .Pole("tokenkontr", n).Trim
                ' With this option on and a newly defined work order, the recipe is costed for one
                ' unit rather than the entered quantity.
                If ZapisPrik1Tros = "D" AndAlso (MojRabNal.SostObj = SostDataObj.DefiniranNov) Then
                    wKolicInp = 1
                End If
                If wSifArt <> "" Then
                    Dim wKolicPred As Decimal = wKolicInp
                    Presm_1_PoSostav(wSifSurov, wKolicSurov, wSifArt, wKolicInp, wCenaNab, wKontrSer, wTokenKontr)
                    If TekParam.PosebniMaski = PosebniMaskiMozni.Selviria AndAlso wKolicInp <> wKolicPred Then
                        ' Under Selviria, Presm_1_PoSostav may replace the quantity with one
                        ' computed from the product formula, so the new value is written back to
                        ' the row.
                        .Stavi("kolic", n, wKolicInp.ToString("0.###"))
                    End If
                    ' Prices are written only when PlanCProizPredl is not "D". ZapisPriemTekc "D"
                    ' keeps the row's existing cena, and "D" or "K" keeps its pcena. Otherwise the
                    ' computed unit cost is used, raised by the row's posn percent when the
                    ' matching checkbox is on. For example, a cost of 50 with posn 18 gives 59.
                    If PlanCProizPredl <> "D" Then
                        If ZapisPriemTekc = "D" Then
                            wCena = Konv.TxtVoDec(.Pole("cena", n))
                        Else
                            If chkSoDanokProiz.Checked Then
                                wCena = wCenaNab * (1 + Konv.TxtVoDec(.Pole("posn", n)) / 100)
                            Else
                                wCena = wCenaNab
                            End If
                        End If
                        If ZapisPriemTekc = "D" OrElse ZapisPriemTekc = "K" Then
                            wPcena = Konv.TxtVoDec(.Pole("pcena", n))
                        Else
                            If chkMagSoDanokProiz.Checked Then
                                wPcena = wCenaNab * (1 + Konv.TxtVoDec(.Pole("posn", n)) / 100)
                            Else
                                wPcena = wCenaNab
                            End If
                        End If
                        .Stavi("cena", n, wCena.ToString())
                        .Stavi("pcena", n, wPcena.ToString())
                    End If
                End If
            End With
        Next
        lstStavki.OsveziOdLista()

        ' UB stays -1 when no recipe produced any material, so the loop below adds no material
        ' rows.
        Dim UB As Integer = -1
        If Not wSifSurov Is Nothing Then UB = UBound(wSifSurov)
        Dim sPoCena As String = ""
        Dim wBazJ As String

        lstStavki2.PocniCrtanje()
        lstStavki2.BrisiLista()

        For n = 0 To UB
            wSifArt = wSifSurov(n)
            ' The average-price lookup reports no tax flag, so its price is treated as net ("N").
            ' The other lookup reports whether its price already includes tax.
            If TrosProsCena = "D" OrElse MojRabNal.VleciKatProsOETros = "D" Then
                bRes = UnvMater.NajdiNabcKomercSoa(txtSifOETros.Text, wSifArt, False, 0, wCenaNabSur, BaznaJed, wProc, wBazJ, wDaliProdNarac)
                wDaliSoDanok = "N"
            Else
                bRes = UnvMater.NajdiCeniITar(txtSifOETros.Text, wSifArt, wCenaNabSur, BaznaJed, wProc, wBazJ, wDaliProdNarac, wDaliSoDanok)
            End If
            ' A material whose price lookup fails gets no row in lstStavki2 at all, not even a row
            ' with a zero price.
            If Not bRes Then
                GoTo SLEDNA
            End If
            ' Converts the looked-up price to the document tax setting. With wProc 18, a net 100
            ' becomes 118 when the box is checked, and a gross 118 becomes 100 when it is not.
            ' When the flags already agree, the price is used unchanged. The block below does the
            ' same for the warehouse price.
            If chkSoDanokTros.Checked AndAlso wDaliSoDanok = "N" Then
                wCenaNabNoSoDan = wCenaNabSur * (1 + wProc / 100)
            ElseIf Not chkSoDanokTros.Checked AndAlso wDaliSoDanok = "D" Then
                wCenaNabNoSoDan = wCenaNabSur / (1 + wProc / 100)
            Else
                wCenaNabNoSoDan = wCenaNabSur
            End If
            If chkMagSoDanokTros.Checked AndAlso wDaliSoDanok = "N" Then
                wCenaNabProdNarac = wCenaNabSur * (1 + wProc / 100)
            ElseIf Not chkMagSoDanokTros.Checked AndAlso wDaliSoDanok = "D" Then
                wCenaNabProdNarac = wCenaNabSur / (1 + wProc / 100)
            Else
                wCenaNabProdNarac = wCenaNabSur
            End If
            ' Each material row gets a fresh token, independent of the product rows' tokens.
            wTokenKontr = TokenKontr.DajNov()

            wDPO = wKolicSurov(n)
            ' With this option the material rows are written with zero quantities, while prices
            ' are still filled.
            If bZapPrerabFors0Tros = "D" Then
                wDPO = 0
            End If
            ' Builds a 19-column row: code, wBazJ, the lookup's flag, "0", sPoCena (always empty
            ' here), quantity, document price, warehouse price, base unit and tax percent. The
            ' remaining columns are empty except the token at index 13.
            ReDim wr(18)
            wr(0) = wSifArt
            wr(1) = wBazJ
            wr(2) = wDaliProdNarac
            wr(3) = "0"
            wr(4) = sPoCena
            wr(5) = Convert.ToString(wDPO)
            wr(6) = Convert.ToString(wCenaNabNoSoDan)
            wr(7) = Convert.ToString(wCenaNabProdNarac)
            wr(8) = BaznaJed
            wr(9) = Convert.ToString(wProc)
            wr(10) = ""
            wr(11) = ""
            wr(12) = ""
            wr(13) = wTokenKontr
            wr(14) = ""
            wr(15) = ""
            wr(16) = ""
            wr(17) = ""
            wr(18) = ""
            lstStavki2.DodajRedica(wr)
SLEDNA:
        Next

        ' A blank row is appended after the material rows before drawing ends.
        lstStavki2.DodajRedica()
        lstStavki2.ZavrsiCrtanje()
        lstStavki2.Pocni()

        ' Totals are shown for the product grid first and then for the materials, each with its
        ' own tax checkboxes, before PrikRazl runs.
        PrikSumi(lstStavki, lblDokVr, lblMagVr, chkSoDanokProiz.Checked, chkMagSoDanokProiz.Checked, True)
        PrikSumi(lstStavki2, lblDokVr2, lblMagVr2, chkSoDanokTros.Checked, chkMagSoDanokTros.Checked, False)
        PrikRazl()
    End Sub
    ''' <summary>
    ''' Adds one product's recipe into the shared material arrays and returns its unit cost in
    ''' wCenaNab. Under Selviria it may also replace wKolicProizvod. Costs are summed net of tax: a
    ''' price flagged as including tax is divided by (1 + wProc/100).
    ''' </summary>
    Private Sub Presm_1_PoSostav(ByRef acSifraSurov() As String, ByRef acKolicSurov() As Decimal,
         ByVal wSifArt As String, ByRef wKolicProizvod As Decimal, ByRef wCenaNab As Decimal,
         ByVal wKontrSer As String, ByVal wTokenKontr As String)
        Dim cmd As New SqlCommand
        Dim n As Integer
        Dim rdr As SqlDataReader
        Dim acKolic() As Decimal = Nothing
        Dim acSifra() As String = Nothing
        Dim acFormula() As String = Nothing
        Dim acVodeckiArt() As String = Nothing
        Dim wKolic As Decimal
        Dim wFormula As String
        Dim wSifSur As String
        Dim wSostS_Ima As Boolean
        Dim n1 As Integer = -1
        Dim wVodeckiArt As String
        Dim wKolicOsnova As Decimal
        Dim wVkCena As Decimal
        Dim wVkKolic As Decimal
        Dim wProc As Decimal
        Dim wc4 As String
        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            ' Executes through the form's connection cn, which must already be open. The reader is
            ' closed in the Finally block even if a read fails, before the price lookups below
            ' make further calls.
            .CommandText = "sp_PodigniSostav"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
        End With
        rdr = cmd.ExecuteReader
        Try

        While rdr.Read()

            wKolicOsnova = Konv.ObjVoDec(rdr("Za_Kolku"))
            ' Za_Kolku is the batch size that Ima_kolic refers to; a zero or negative value is
            ' treated as 1 so the division below cannot fail.
            If wKolicOsnova <= 0 Then wKolicOsnova = 1

            wSifSur = Convert.ToString(rdr("Sifra_Sur"))
            wKolic = Convert.ToDecimal(rdr("Ima_kolic"))
            wFormula = Konv.ObjVoStr(rdr("Sifra_Formula"))
            wVodeckiArt = Konv.ObjVoStr(rdr("VodeckiArtikal"))
            n1 += 1
            ReDim Preserve acSifra(n1)
            ReDim Preserve acKolic(n1)
            ReDim Preserve acFormula(n1)
            ReDim Preserve acVodeckiArt(n1)
            acSifra(n1) = wSifSur
            ' Stores the quantity per single product unit, rounded to six decimals. For example,
            ' Ima_kolic 25 for Za_Kolku 10 gives 2.5.
            acKolic(n1) = Math.Round(wKolic / wKolicOsnova, 6)
            acFormula(n1) = wFormula
            acVodeckiArt(n1) = wVodeckiArt
        End While

        Finally
        rdr.Close()
        End Try

        ' With no recipe rows the call returns a unit cost of 0.
        If n1 < 0 Then
            Msg.Kazi("nema-sostav", " " & wSifArt)
            wCenaNab = 0
            Exit Sub
        End If

        wSostS_Ima = False
        Dim wCelaPlata As Decimal = 0

        If TekParam.PosebniMaski = PosebniMaskiMozni.Selviria Then

            Dim m1, m2 As Integer

            'Go zema od rab nalog, pa nema potreba posebno da se resolvira formularot
            Dim acElementi_Zadadeni() As FormulaPresm.ElementFormula = New FormulaPresm.ElementFormula() {}
            ' Only characteristics whose article, kontrser and token all match this row become
            ' formula variables (SkrOzn as the name, DVredn as the value). The array is sized for
            ' every entry and trimmed to the matches at the ReDim below. With no matches it
            ' becomes empty rather than Nothing.
            If Not MojRabNal.bStaRabNKarakt Is Nothing Then
                m1 = MojRabNal.bStaRabNKarakt.Length
                ReDim acElementi_Zadadeni(m1 - 1)
                m2 = 0
                For n = 0 To m1 - 1
                    If MojRabNal.bStaRabNKarakt(n).Sifra_Art = wSifArt AndAlso
                       MojRabNal.bStaRabNKarakt(n).KontrSer = wKontrSer AndAlso
                       MojRabNal.bStaRabNKarakt(n).TokenKontr = wTokenKontr Then
                        m2 += 1
                        acElementi_Zadadeni(m2 - 1).ImeVar = MojRabNal.bStaRabNKarakt(n).SkrOzn.Trim
                        acElementi_Zadadeni(m2 - 1).VrVar = MojRabNal.bStaRabNKarakt(n).DVredn
                    End If
                Next
                ReDim Preserve acElementi_Zadadeni(m2 - 1)

                Dim wgotProd As Decimal = NajdiGotPrPoFormula(wSifArt, acElementi_Zadadeni)
                ' A zero result means no product formula applied, so the row's entered quantity is
                ' kept.
                If wgotProd <> 0 Then
                    wKolicProizvod = wgotProd
                End If
            End If


            For n = 0 To n1
                wSifSur = acSifra(n)
                ' When the recipe line's VodeckiArtikal is "D", the material code may be swapped
                ' for its dezen variant. This happens before merging and pricing, so the variant
                ' is what gets summed and priced.
                AdjSifraDezen(wSifSur, wKontrSer, acVodeckiArt(n))
                wFormula = acFormula(n).Trim
                ' Lines without a formula scale their per-unit quantity by the product quantity.
                ' Formula lines are merged with a multiplier of 1, so the formula result is used
                ' as the line's quantity without scaling.
                If wFormula = "" Then
                    wKolic = acKolic(n)
                    Merge_Surov_Vo_Grid(acSifraSurov, acKolicSurov, wKolicProizvod, wSifSur, wKolic)
                    If UnvMater.NajdiCeniITar(txtSifOETros.Text, wSifSur, wVkCena, "", wProc, "", "", wc4) Then
                        ' Despite its name, wVkKolic holds a value: quantity times product
                        ' quantity times price. For example, 2.5 per unit times 4 units at 10 adds
                        ' 100 to wCelaPlata.
                        wVkKolic = wKolic * wKolicProizvod * wVkCena
                        If wc4 = "D" Then
                            wVkKolic = wVkKolic / (1 + wProc / 100)
                        End If
                        wCelaPlata += wVkKolic
                    End If

                Else
                    wSostS_Ima = True
                    wKolic = PresmPoFormula(wFormula, acElementi_Zadadeni)
                    Merge_Surov_Vo_Grid(acSifraSurov, acKolicSurov, 1, wSifSur, wKolic)

                    If UnvMater.NajdiCeniITar(txtSifOETros.Text, wSifSur, wVkCena, "", wProc, "", "", wc4) Then
                        wVkKolic = wKolic * 1 * wVkCena
                        If wc4 = "D" Then
                            wVkKolic = wVkKolic / (1 + wProc / 100)
                        End If
                        wCelaPlata += wVkKolic
                    End If
                End If
            Next
        Else
            For n = 0 To n1
                wSifSur = acSifra(n)
                wKolic = acKolic(n)
                Merge_Surov_Vo_Grid(acSifraSurov, acKolicSurov, wKolicProizvod, wSifSur, wKolic)
                Dim bOK As Boolean
                If TrosProsCena = "D" OrElse MojRabNal.VleciKatProsOETros = "D" Then
                    ' The same price-source choice as in PresmPoSostav. Prices from the
                    ' average-price lookup are never divided by tax.
                    bOK = UnvMater.NajdiNabcKomercSoa(txtSifOETros.Text, wSifSur, False, 0, wVkCena, "", wProc, "", "")
                    wc4 = "N"
                Else
                    bOK = UnvMater.NajdiCeniITar(txtSifOETros.Text, wSifSur, wVkCena, "", wProc, "", "", wc4)
                End If
                If bOK Then
                    wVkKolic = wKolic * wKolicProizvod * wVkCena
                    If wc4 = "D" Then
                        wVkKolic = wVkKolic / (1 + wProc / 100)
                    End If
                    wCelaPlata += wVkKolic
                End If
            Next
        End If

        wCenaNab = 0

        ' Unit cost is total material value over the product quantity, so 250 for 4 units gives
        ' 62.5. A zero or negative quantity leaves the cost at 0 instead of dividing. Selviria
        ' rounds the result to two decimals.
        If wKolicProizvod > 0 Then
            wCenaNab = wCelaPlata / wKolicProizvod
            If TekParam.PosebniMaski = PosebniMaskiMozni.Selviria Then
                wCenaNab = Math.Round(wCenaNab, 2)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Replaces the last three characters of a material code with the three-character dezen, so
    ''' ABC123 with 456 becomes ABC456. If that code does not exist, an equivalent found by
    ''' NajdiEkvivArt_PoDezen is used. If there is none, the original code is restored.
    ''' </summary>
    Private Sub AdjSifraDezen(ByRef wSifSur As String, ByVal wDezen As String,
         ByVal wImaDezen As String)
        If wImaDezen <> "D" Then
            Exit Sub
        End If
        ' A dezen that is not exactly three characters only shows a message, and the material code
        ' stays unchanged.
        If wDezen.Trim.Length <> 3 Then
            MsgBox("Dezenot mora da e 3-cifren broj")
            Exit Sub
        End If
        Dim wSifStar As String = wSifSur
        wSifSur = wSifSur.Substring(0, wSifSur.Length - 3) & wDezen
        If Not BazaArtikl.PostoiLi(wSifSur) Then
            Dim wNovaSifra As String = ""
            NajdiEkvivArt_PoDezen(wSifSur, wDezen, wNovaSifra)
            If wNovaSifra <> "" Then
                wSifSur = wNovaSifra
            Else
                wSifSur = wSifStar
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks every row instead of stopping at the first failure, so a message is shown for each
    ''' bad row. It returns False if any row failed.
    ''' </summary>
    Private Function ProveriPotrebenDezenIma() As Boolean
        Dim i As Integer
        Dim wKontrSer As String
        Dim wSifArt As String

        Dim bDobro As Boolean = True
        With lstStavki
            For i = 1 To lstStavki.BrojNaRedici
                wSifArt = .Pole("sifart", i).Trim
                wKontrSer = .Pole("kontrser", i).Trim
                If wSifArt <> "" Then
                    If Not DezenPotrebaProveri(wSifArt, wKontrSer) Then
                        bDobro = False
                    End If
                End If
            Next
        End With

        ProveriPotrebenDezenIma = bDobro
    End Function

    Private Function DezenPotrebaProveri(ByVal wSifArt As String, ByVal wKontrSer As String) As Boolean
        ' A three-character kontrser always passes. An empty one fails only when BazaSostav
        ' reports that the article's recipe needs a dezen. Any other length fails.
        Select Case wKontrSer.Length
            Case 3
                DezenPotrebaProveri = True
            Case 0
                If BazaSostav.Potreben_Li_e_Dezen(wSifArt) Then
                    MsgBox("Artikl " & wSifArt & " - potrebno e da se vnese DEZEN")
                    DezenPotrebaProveri = False
                Else
                    DezenPotrebaProveri = True
                End If
            Case Else
                MsgBox("Artikl " & wSifArt & " - dolzinata na dezenot mora da e 3 mesta")
                DezenPotrebaProveri = False
        End Select
    End Function


    ''' <summary>
    ''' Loads the formula definition and evaluates Formula1 with the given variables, using the
    ''' definition's rounding flag and decimal count. A missing definition shows a message, and a
    ''' blank code both return 0, which adds a zero quantity for that material.
    ''' </summary>
    Private Function PresmPoFormula(ByVal wSifraFormula As String, ByVal acElementi As FormulaPresm.ElementFormula()) As Decimal
        Dim gr As Greski

        Dim mFor As New BazaFormulaDef
        If Not mFor.Podigni(wSifraFormula, PodigniOpcii.Postoecki, gr) Then
            MsgBox("Ne e definirana formula " & wSifraFormula)
            Return 0
        End If

        Dim wPresm As Decimal
        Dim mGr As Boolean

        If wSifraFormula.Trim <> "" Then
            wPresm = FormulaPresm.Presmetaj(mFor.Formula1, mFor.DaliZaok, mFor.BrDecimali, mGr, acElementi)
            Return wPresm
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Follows the article's Drugo7 code to a BazaDrugoX record of kind "7" and evaluates its
    ''' FormulaP, unrounded, then rounds to two decimals. Every missing link returns 0, which the
    ''' caller treats as keeping the entered quantity.
    ''' </summary>
    Private Function NajdiGotPrPoFormula(ByVal wSifArt As String, ByVal acElementi As FormulaPresm.ElementFormula()) As Decimal
        Dim grx, gr As Greski
        Dim mArt As New BazaArtikl
        If Not mArt.Podigni(wSifArt, PodigniOpcii.Postoecki, grx) Then
            Return 0
        End If
        Dim wSifKoe As String = mArt.Drugo7
        If wSifKoe = "" Then
            Return 0
        End If

        Dim mK As New BazaDrugoX
        mK.KoeDrugo = "7"
        If Not mK.Podigni(wSifKoe, PodigniOpcii.Postoecki, gr) Then
            Return 0
        End If
        Dim mFormula As String = mK.FormulaP
        If mFormula = "" Then
            Return 0
        End If

        Dim wPresm As Decimal
        Dim mGr As Boolean
        wPresm = FormulaPresm.Presmetaj(mFormula, "N", 0, mGr, acElementi)
        Return Math.Round(wPresm, 2)
    End Function

    ''' <summary>
    ''' Finds the material by a linear search. On a match, the loop exits with i still holding the
    ''' match index and the quantity is added there; otherwise both arrays grow by one. For example,
    ''' 4 units needing 2.5 adds 10, and a second product of 2 units needing 1 brings the total to
    ''' 12.
    ''' </summary>
    Private Sub Merge_Surov_Vo_Grid(ByRef acSifraSurov() As String, ByRef acKolicSurov() As Decimal,
         ByVal wKolicProizvod As Decimal, ByVal wSifSur As String, ByVal wKolicSurov As Decimal)

        Dim n1 As Integer = -1
        If Not acSifraSurov Is Nothing Then n1 = UBound(acSifraSurov)
        Dim i As Integer
        Dim bima As Boolean
        For i = 0 To n1
            If acSifraSurov(i) = wSifSur Then
                bima = True
                Exit For
            End If
        Next
        If Not bima Then
            ReDim Preserve acSifraSurov(n1 + 1)
            ReDim Preserve acKolicSurov(n1 + 1)
            Dim m As Integer = n1 + 1
            acSifraSurov(m) = wSifSur
            acKolicSurov(m) = wKolicProizvod * wKolicSurov
        Else
            Dim m As Integer = i
            acKolicSurov(m) += wKolicProizvod * wKolicSurov
        End If
    End Sub

    Private Sub chkMagSoDanokTros_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMagSoDanokTros.Validated
        ' When MagCenaDozvDanOpc is "N", the warehouse tax option is locked. Any change reverts to
        ' the value captured in the matching Enter handler, which must therefore have run first.
        ' Otherwise the new state is stored in MojRabNal as "D" or "N".
        If TekParam.MagCenaDozvDanOpc = "N" Then
            If bBeseMagSoDanokTros <> chkMagSoDanokTros.Checked Then
                Beep()
                chkMagSoDanokTros.Checked = bBeseMagSoDanokTros
                MsgBox("Opcijata ne moze da se menuva")
                Exit Sub
            End If
        Else
            If chkMagSoDanokTros.Checked Then
                MojRabNal.DanMagCenaTros = "D"
            Else
                MojRabNal.DanMagCenaTros = "N"
            End If
        End If
    End Sub

    Private Sub chkMagSoDanokProiz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMagSoDanokProiz.Validated
        If TekParam.MagCenaDozvDanOpc = "N" Then
            If bBeseMagSoDanokProiz <> chkMagSoDanokProiz.Checked Then
                Beep()
                chkMagSoDanokProiz.Checked = bBeseMagSoDanokProiz
                MsgBox("Opcijata ne moze da se menuva")
                Exit Sub
            End If
        Else
            If chkMagSoDanokProiz.Checked Then
                MojRabNal.DanMagCenaProiz = "D"
            Else
                MojRabNal.DanMagCenaProiz = "N"
            End If
        End If
    End Sub

    ''' <summary>
    ''' The document tax checkboxes are never locked; their state is copied straight into MojRabNal.
    ''' </summary>
    Private Sub chkSoDanokTros_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSoDanokTros.Validated
        If chkSoDanokTros.Checked Then
            MojRabNal.DanCenaTros = "D"
        Else
            MojRabNal.DanCenaTros = "N"
        End If
    End Sub

    Private Sub chkSoDanokProiz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSoDanokProiz.Validated
        If chkSoDanokProiz.Checked Then
            MojRabNal.DanCenaProiz = "D"
        Else
            MojRabNal.DanCenaProiz = "N"
        End If
    End Sub


    ''' <summary>
    ''' Captures the state on entry so the Validated handler can undo a change while the option is
    ''' locked.
    ''' </summary>
    Private Sub ChkMagSoDanokTros_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMagSoDanokTros.Enter
        bBeseMagSoDanokTros = chkMagSoDanokTros.Checked
    End Sub

    Private Sub ChkMagSoDanokProiz_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMagSoDanokProiz.Enter
        bBeseMagSoDanokProiz = chkMagSoDanokProiz.Checked
    End Sub

    ''' <summary>
    ''' Always returns True, so leaving the field is never blocked. The sale price is recomputed
    ''' only when bPomosen or NabVoProdTros is "D".
    ''' </summary>
    Private Function txtCena2_Izlez() As Boolean
        If bPomosen = "D" OrElse NabVoProdTros = "D" Then
            NabCenaVoProdCena2()
        End If
        txtCena2_Izlez = True
    End Function

    Private Function txtCena_Izlez() As Boolean
        If bPomosen = "D" OrElse NabVoProdProiz = "D" Then
            NabCenaVoProdCena()
        End If
        txtCena_Izlez = True
    End Function

    Private Sub NabCenaVoProdCena2()
        Dim wProc As Decimal
        Dim wMnoz As Decimal
        Dim wCena As Decimal
        Dim wPCena As Decimal
        If lblDPOsn2.Text.Trim = "" Then
            wProc = 0
        Else
            wProc = Convert.ToDecimal(lblDPOsn2.Text)
        End If
        ' The multiplier converts between the document and warehouse tax settings. Equal states
        ' give 1. Document with tax and warehouse without divides, so 118 at 18 percent becomes
        ' 100; the reverse multiplies, so 100 becomes 118. Empty price or percent fields count as
        ' 0.
        If chkSoDanokTros.CheckState = chkMagSoDanokTros.CheckState Then
            wMnoz = 1
        ElseIf chkSoDanokTros.CheckState = CheckState.Checked Then
            wMnoz = 1 / (1 + wProc / 100)
        Else
            wMnoz = (1 + wProc / 100)
        End If
        If txtCena2.Text.Trim = "" Then
            wCena = 0
        Else
            wCena = Convert.ToDecimal(txtCena2.Text)
        End If
        wPCena = wCena * wMnoz
        txtPCena2.Text = wPCena.ToString(bPCenaFormat)
    End Sub

    Private Sub NabCenaVoProdCena()
        Dim wProc As Decimal
        Dim wMnoz As Decimal
        Dim wCena As Decimal
        Dim wPCena As Decimal
        If lblDPOsn.Text.Trim = "" Then
            wProc = 0
        Else
            wProc = Convert.ToDecimal(lblDPOsn.Text)
        End If
        If chkSoDanokProiz.CheckState = chkMagSoDanokProiz.CheckState Then
            wMnoz = 1
        ElseIf chkSoDanokProiz.CheckState = CheckState.Checked Then
            wMnoz = 1 / (1 + wProc / 100)
        Else
            wMnoz = (1 + wProc / 100)
        End If
        If txtCena.Text.Trim = "" Then
            wCena = 0
        Else
            wCena = Convert.ToDecimal(txtCena.Text)
        End If
        wPCena = wCena * wMnoz
        txtPCena.Text = wPCena.ToString(bPCenaFormat)
    End Sub

    ''' <summary>
    ''' An empty field is filled from the lot's unit if set, then from the specific default when it
    ''' is non-zero, and otherwise from DefProizOrgTrosok.
    ''' </summary>
    Private Sub txtSifOETros_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOETros.Enter
        If txtSifOETros.Text.Trim = "" Then
            If Zemi.OrgTrosSoLot <> "" Then
                txtSifOETros.Text = Zemi.OrgTrosSoLot
            ElseIf DefProizOrgTrosokZap <> 0 Then
                txtSifOETros.Text = DefProizOrgTrosokZap.ToString
            Else
                txtSifOETros.Text = DefProizOrgTrosok.ToString
            End If
        End If
    End Sub
    Private Sub txtSifOEProiz_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOEProiz.Enter
        If txtSifOEProiz.Text.Trim = "" Then
            If Zemi.OrgProizSoLot <> "" Then
                txtSifOEProiz.Text = Zemi.OrgProizSoLot
            ElseIf DefProizOrgProiz <> 0 Then
                txtSifOEProiz.Text = DefProizOrgProiz.ToString
            Else
                txtSifOEProiz.Text = DefProizOrgTrosok.ToString
            End If
        End If
        ' A set OgraniciSamoNaOrgedVns overrides whatever the field holds, including a value the
        ' user typed. The final value is recorded in bBeseSifraPrim as the code at entry.
        If Zemi.OgraniciSamoNaOrgedVns <> "" Then
            txtSifOEProiz.Text = Zemi.OgraniciSamoNaOrgedVns.Trim
        End If
        bBeseSifraPrim = txtSifOEProiz.Text.Trim
    End Sub

    ''' <summary>
    ''' Shows the current non-zero stock of the consumption unit in txtSifOETros, sorted by code.
    ''' Prices include tax when chkSoDanokTros is checked.
    ''' </summary>
    Private Sub PrikZaliha(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim bDalSoDanok As DaNe = DaNe.Ne
        If chkSoDanokTros.Checked Then
            bDalSoDanok = DaNe.Da
        End If
        IzvMater.ZalihaTek("E", _
                txtSifOETros.Text.Trim, _
                "", "", "", "", "", _
                "", Podreduvanje.PoSifra, KojaZaliha.NeNula, DaNe.Da, bDalSoDanok, _
                "", "", "", _
                DaNe.Ne, DaNe.Ne, DaNe.Ne, KojaCena.Osnovna, DaNe.Ne, _
                DaNe.Da, DaNe.Ne, "6", DaNe.Da, _
                "", "", "", "", "", _
                DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, GrupirajPo.PoNisto, "", "", "", "", "", "", "", DaNe.Ne, "", "", "", "", "")
    End Sub


    ''' <summary>
    ''' A request on the pcena column toggles its read-only state in lstStavki; requests for other
    ''' columns are ignored. lstStavki2 below behaves the same way.
    ''' </summary>
    Private Sub lstStavki_BaraAktiviranjePole(ByVal KlucRedica As String) Handles lstStavki.BaraAktiviranjePole
        If KlucRedica = "pcena" Then
            lstStavki.PoleSetReadOnly(KlucRedica, Not lstStavki.PoleGetReadOnly(KlucRedica))
        End If
    End Sub

    Private Sub lstStavki2_BaraAktiviranjePole(ByVal KlucRedica As String) Handles lstStavki2.BaraAktiviranjePole
        If KlucRedica = "pcena" Then
            lstStavki2.PoleSetReadOnly(KlucRedica, Not lstStavki2.PoleGetReadOnly(KlucRedica))
        End If
    End Sub

End Class
