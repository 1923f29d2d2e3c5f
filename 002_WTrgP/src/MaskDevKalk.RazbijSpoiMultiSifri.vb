' Works on a document's item rows (MojDevKalk.MatDevStavki) and the grid lstStavki that shows
' them: it refreshes row prices from article data, splits qualifying whole-quantity rows into
' one-unit rows with consecutive codes and merges them back, recalculates margin percentages into
' the grid, and keeps a comparison total whose colour shows whether it matches DevSuma. The field
' _Vlez handlers store a field's value in a bBese* field on entry, and the _Izlez handlers compare
' against it so they recalculate only after a real edit. The overrides add work before and after
' printing, block deletion of booked documents, and navigate using the last document key held in
' bPosledenOeDokBroj.
Imports WTrgP.Kluc
Imports WTrgP.Konv
Imports WTrgP.Msg


Partial Public Class MaskDevKalk
    Inherits WTrgP.MaskOpstSoTab

    Private Sub PostaviDogCeniDM5()
        ' Runs only when TekParam.DM5 is "D". Each row's four values are copied into locals,
        ' passed ByRef to NajdiDevCenaUcesProdCena and written back, so a row whose article is not
        ' found keeps its current values.
        If TekParam.DM5 = "D" Then
            Dim i, Kol As Integer
            Dim Dev As Decimal
            Dim Ucest, Proii, ProIIDDV As Decimal
            Dim CarProc As Decimal
            Kol = MojDevKalk.MatDevStavki.Length
            For i = 0 To Kol - 1
                Dev = MojDevKalk.MatDevStavki(i).StDevCena
                Proii = MojDevKalk.MatDevStavki(i).StProdCena
                Ucest = MojDevKalk.MatDevStavki(i).StUces
                CarProc = MojDevKalk.MatDevStavki(i).StCarProc
                NajdiDevCenaUcesProdCena(MojDevKalk.MatDevStavki(i).StSifra_Art, Dev, _
                                                Proii, Ucest, CarProc)
                MojDevKalk.MatDevStavki(i).StDevCena = Dev
                MojDevKalk.MatDevStavki(i).StProdCena = Proii
                MojDevKalk.MatDevStavki(i).StUces = Ucest
                MojDevKalk.MatDevStavki(i).StCarProc = CarProc
            Next
        End If
    End Sub

    ''' <summary>
    ''' Overwrites the four ByRef values only when NajdiArtPodat finds the article under the
    ''' document's unit MojDevKalk.Sifra_oe; a found article also resets the discount to 0, while a
    ''' missing one leaves all four values as the caller passed them.
    ''' </summary>
    Private Sub NajdiDevCenaUcesProdCena(ByVal wSifra_Art As String, ByRef wDevCena As Decimal, ByRef wProdCena As Decimal, ByRef wUces As Decimal, ByRef wCarProc As Decimal)
        Dim cArtPod As SMArtPodat
        If NajdiArtPodat(MojDevKalk.Sifra_oe, wSifra_Art, cArtPod) Then
            wDevCena = cArtPod.SpeCena
            wProdCena = cArtPod.ProdCenaBruto
            wUces = 0
            wCarProc = cArtPod.CarProcKata
        End If
    End Sub

    ''' <summary>
    ''' For each row, PresmAltProdCena fills CenaProd for the row's article, with "1" and True as
    ''' its last two arguments, and that value becomes the row's StProdCena.
    ''' </summary>
    Private Sub PostaviDogCeniVoProdCena()
        Dim iii, Kol As Integer
        Dim CenaProd As Decimal
        Kol = MojDevKalk.MatDevStavki.Length
        For iii = 0 To Kol - 1
            PresmAltProdCena(MojDevKalk.Sifra_oe, CenaProd, _
                            MojDevKalk.MatDevStavki(iii).StSifra_Art, "1", True)
            MojDevKalk.MatDevStavki(iii).StProdCena = CenaProd
        Next
    End Sub

#Region "Sumi po devalvacija"
    ''' <summary>
    ''' The label text is parsed and multiplied by MojDevKalk.Znak, so the sign follows Znak: a
    ''' label of 1500 with Znak -1 gives -1500.
    ''' </summary>
    Public ReadOnly Property DevSuma() As Decimal
        Get
            Return TxtVoDec(lblNabVr.Text) * MojDevKalk.Znak
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Walks the non-blank grid rows and compares each article's DivizArt value with the previous
    ''' article's. At the first mismatch it reports both codes through Por and returns False,
    ''' leaving wDivizOut unassigned. Otherwise it returns True, with wDivizOut set to the common
    ''' division as text.
    ''' </summary>
    Private Function IstaDivizija(ByRef wDivizOut As String) As Boolean
        Dim prevArt As String
        ' -1 means no article has been seen yet, so the first article can never count as a
        ' mismatch.
        Dim prevDiviz As Integer = -1
        Dim Diviz As Integer
        Dim Art As String
        Dim i, ii As Integer
        For i = 1 To lstStavki.BrojNaRedici
            Art = lstStavki.Pole("sifart", i).Trim
            If Art = "" Then Continue For
            Diviz = DivizArt(Art)
            If prevDiviz <> -1 AndAlso Diviz <> prevDiviz Then
                Por("imaartrazldev", prevArt + " , " + Art)
                Return False
            End If
            prevArt = Art
            prevDiviz = Diviz
        Next
        ' With no articles, or a common division of 0 or less, the output is empty. Rows that all
        ' have division 3 give "3".
        If prevDiviz <= 0 Then
            wDivizOut = ""
        Else
            wDivizOut = prevDiviz.ToString
        End If
        Return True
    End Function

#Region "                           TXT-Provers"
    ''' <summary>
    ''' These three entry handlers only record the entry value, so the matching leave handlers can
    ''' tell whether the user changed the field. They always return True.
    ''' </summary>
    Private Function txtAltKolic_Vlez() As Boolean
        bBeseAltKolic = TxtVoDec(txtAltKolic.Text)
        Return True
    End Function
    Private Function txtKolic_Vlez() As Boolean
        bBeseKolic = TxtVoDec(txtKolic.Text)
        Return True
    End Function
    Private Function txtPakuv_Vlez() As Boolean
        bBesePakuv = TxtVoDec(txtPakuv.Text)
        Return True
    End Function
    ''' <summary>
    ''' With Kgr_AltKolic "D", a zero quantity or a changed kilogram value triggers recalculation of
    ''' the price per kilogram, and a zero quantity is first filled with proposed pieces. With "P",
    ''' a changed kilogram value recalculates the quantity, but only when FaktorEgzakten is nonzero.
    ''' Any other setting does nothing.
    ''' </summary>
    Private Function txtAltKolic_Izlez() As Boolean
        'Ako ima promena vo KILOGRAMI
        Dim wKgr, wKolic As Decimal
        Dim wKgr2, wKolic2 As Decimal
        If TekParam.Kgr_AltKolic = "D" Then
            wKgr = TxtVoDec(txtAltKolic.Text)
            wKolic = TxtVoDec(txtKolic.Text)
            If wKolic = 0 OrElse wKgr <> bBeseAltKolic Then ' Ili koli~ina ili kilogram se promeneti
                If wKolic = 0 Then
                    ' A quantity is proposed only when it is zero, so a quantity the user has
                    ' entered is never overwritten.
                    txtKolic.Text = rtnZelez.Predlozi_Parcinja(txtSifArt.Text, wKgr, bTekZelPellelor).ToString
                End If
                CenaKgrPresm(TxtVoDec(txtDevCena.Text), TxtVoDec(lstStavki.Pole("posn")), False)
            End If
        ElseIf TekParam.Kgr_AltKolic = "P" Then
            wKgr2 = TxtVoDec(txtAltKolic.Text)
            wKolic2 = TxtVoDec(txtKolic.Text)
            If wKgr2 <> bBeseAltKolic AndAlso bTekKoefArt.FaktorEgzakten <> 0 Then ' Ako promeneta e kilogramaata
                txtKolic.Text = rtnZelez.Predlozi_Kolic(txtSifArt.Text, wKgr2, bTekKoefArt).ToString
            End If
        End If
        Return True
    End Function
    Private Function txtCenaKgr_Vlez() As Boolean
        bBeseCenaKgr = TxtVoDec(txtCenaKgr.Text)
        Return True
    End Function


    ''' <summary>
    ''' Under setting "D", a zero price or a price per kilogram changed since entry makes
    ''' CenaProdSporedKgrPresm derive the price from the kilogram price, treating the document price
    ''' as without tax.
    ''' </summary>
    Private Function txtCenaKgr_Izlez() As Boolean
        If TekParam.Kgr_AltKolic = "D" Then
            Dim wDevCena, wCenaKgr As Decimal
            wDevCena = TxtVoDec(txtDevCena.Text)
            wCenaKgr = TxtVoDec(txtCenaKgr.Text)
            If wDevCena = 0 OrElse wCenaKgr <> bBeseCenaKgr Then
                CenaProdSporedKgrPresm(wCenaKgr, TxtVoDec(lstStavki.Pole("posn")), False)
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' The result is written to txtDevCena only when it is positive, so a zero or negative result
    ''' leaves the existing price in place.
    ''' </summary>
    Private Sub CenaProdSporedKgrPresm(ByVal wCenaKgr As Decimal, _
                                            ByVal wProcOsn As Decimal, _
                                            ByVal DokCena_e_SoDDV As Boolean)
        Dim CenaDEV As Decimal
        CenaDEV = rtnZelez.PresmCenaProdSporedKgr(bTekZelPellelor, wCenaKgr, wProcOsn, DokCena_e_SoDDV, _
                            TxtVoDec(txtKolic.Text), TxtVoDec(txtAltKolic.Text))
        If CenaDEV > 0 Then
            txtDevCena.Text = CenaDEV.ToString
        End If
    End Sub


    ''' <summary>
    ''' Unlike CenaProdSporedKgrPresm, this writes the result unconditionally, so a result of 0 is
    ''' shown as 0.
    ''' </summary>
    Private Sub CenaKgrPresm(ByVal wCena As Decimal, _
                                            ByVal wProcOsn As Decimal, _
                                            ByVal DokCena_e_SoDDV As Boolean)
        Dim CenaKgr As Decimal
        CenaKgr = rtnZelez.PresmCenaKgr(bTekZelPellelor, wCena, DokCena_e_SoDDV, wProcOsn, _
                                    TxtVoDec(txtKolic.Text), TxtVoDec(txtAltKolic.Text))
        txtCenaKgr.Text = CenaKgr.ToString
    End Sub

    ''' <summary>
    ''' Rows other than the current one load their own article data, because bTekZelPellelor belongs to
    ''' the current row.
    ''' </summary>
    Private Function PresmCenaKgrNeTekovenRed( _
                                ByVal wSifArt As String, _
                                ByVal wDokCena As Decimal, _
                                      ByVal DokCena_e_SoDDV As Boolean, _
                                      ByVal wPosn As Decimal, _
                                      ByVal wKolic As Decimal, _
                                      ByVal wKgr As Decimal) As Decimal
        Dim CenaKgr As Decimal
        Dim ZelPellelor As rtnZelez.ZelPellelorArt
        ' ZelPellelor is loaded here for wSifArt, and the same wPosn goes to both CeniDaj and
        ' PresmCenaKgr.
        rtnZelez.CeniDaj(wSifArt, ZelPellelor, wPosn)
        CenaKgr = rtnZelez.PresmCenaKgr(ZelPellelor, wDokCena, DokCena_e_SoDDV, wPosn, wKolic, wKgr)
        Return CenaKgr
    End Function


#End Region


    ''' <summary>
    ''' Three independent steps run before printing. Row prices are pushed through
    ''' Stavi_Kata_MalCena when both flags are "D". A preview report is produced when Avt_F8_Preview
    ''' is "D". Sub-codes are saved for grid rows when AvtFormKatPodSifra is "D".
    ''' </summary>
    Protected Overrides Sub DrugoSrabotiPredPec()
        Dim iii, Kol As Integer
        Dim wProdCe As Decimal
        If PrvaProd_Vo_MalCena = "D" AndAlso MojDevKalk.DaliCenaSoa = "D" Then  'MARKETING Ja pravi ProdajnataCena za mnogu da bide nizok broj
            If Not MojDevKalk.MatDevStavki Is Nothing Then
                Kol = MojDevKalk.MatDevStavki.Length
                For iii = 0 To Kol - 1
                    wProdCe = MojDevKalk.MatDevStavki(iii).StProdCena
                    ' Rows with a zero or negative price are skipped.
                    If wProdCe > 0 Then
                        Stavi_Kata_MalCena(MojDevKalk.MatDevStavki(iii).StSifra_Art, wProdCe)
                    End If
                Next

            End If
        End If
        If TekParam.Avt_F8_Preview = "D" Then
            IzvMater.DeviznaKalkulacija("E", MojDevKalk.Sifra_oe, _
                                            MojDevKalk.Sifra_dok, MojDevKalk.Broj_kalk, KojaCena.Osnovna, _
                                            KojaCena.Osnovna, DaNe.Ne, DaNe.Ne)
        End If
        If AvtFormKatPodSifra = "D" Then
            Dim ii, Koj As Integer
            Dim SA, BO, VE As String
            Koj = lstStavki.BrojNaRedici
            For ii = 1 To Koj
                SA = lstStavki.Pole("sifart", ii).Trim
                BO = lstStavki.Pole("boja", ii).Trim
                VE = lstStavki.Pole("vel", ii).Trim
                ' A row is saved only when its trimmed article, colour and size are all non-empty.
                If Not SA = "" AndAlso Not BO = "" AndAlso Not VE = "" Then
                    BazaKatPodSifra.ZacuvajPodSifraOdnadvor(SA, BO, VE)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' After printing, when DevRealP6 is "D", every row with a nonzero STSpecCena has that value
    ''' stored through Stavi_Kata_PCena6. Negative values also pass, unlike the positive-only check
    ''' before printing.
    ''' </summary>
    Protected Overrides Sub DrugoSrabotiPoPec()
        Dim iii, Kol As Integer
        Dim wPCena6 As Decimal
        If DevRealP6 = "D" Then
            If Not MojDevKalk.MatDevStavki Is Nothing Then
                Kol = MojDevKalk.MatDevStavki.Length
                For iii = 0 To Kol - 1
                    wPCena6 = MojDevKalk.MatDevStavki(iii).STSpecCena
                    If wPCena6 <> 0 Then
                        Stavi_Kata_PCena6(MojDevKalk.MatDevStavki(iii).StSifra_Art, wPCena6)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Exits unless PrefixForsSer is set, PrefixForsSerNapustiv is not "D", rows exist, at least
    ''' one row code passes DozvKakoSifraNaVozilo, and the user confirms through Norrelor. It then
    ''' rebuilds the rows in their original order: qualifying rows go through VmetniVoNoviStavki and
    ''' the others are copied as they are. The result replaces MatDevStavki.
    ''' </summary>
    Private Sub RazbijMultiSifri()
        If TekParam.PrefixForsSer.Trim = "" OrElse TekParam.PrefixForsSerNapustiv = "D" Then Exit Sub
        Dim cGrid() As DevStavki = MojDevKalk.MatDevStavki
        If cGrid Is Nothing Then Exit Sub
        Dim iii, Kol As Integer
        Dim VoIsphod As Boolean = False
        Kol = cGrid.Length
        For iii = 0 To Kol - 1
            If DozvKakoSifraNaVozilo(cGrid(iii).StSifra_Art) Then
                VoIsphod = True
                Exit For
            End If
        Next
        If Not VoIsphod Then Exit Sub
        If Not Norrelor("form-sifra-ser", DaNe.Da, True) Then Exit Sub

        Dim iGrid As Integer
        ' In VB the bound is the last index, so Kol*2 gives Kol*2+1 slots; for example, Kol 3
        ' gives indices 0 to 6. Whenever the next index passes the bound, the array grows by 100.
        Dim noviGrid(Kol * 2) As DevStavki
        iGrid = -1
        For iii = 0 To Kol - 1
            If DozvKakoSifraNaVozilo(cGrid(iii).StSifra_Art) Then
                VmetniVoNoviStavki(cGrid(iii), noviGrid, iGrid)
            Else
                iGrid += 1
                If iGrid > UBound(noviGrid) Then ReDim Preserve noviGrid(UBound(noviGrid) + 100)
                noviGrid(iGrid) = cGrid(iii)
            End If
        Next
        ' iGrid is the last filled index, so this trims the unused slots before the array is
        ' stored.
        ReDim Preserve noviGrid(iGrid)
        MojDevKalk.MatDevStavki = noviGrid
    End Sub

    ''' <summary>
    ''' A row with quantity 1 or less, or with a fractional quantity, is appended unchanged.
    ''' Otherwise it becomes that many one-unit rows, each carrying StTrPredCar and StTrPoCar
    ''' divided by the quantity and a consecutive code. For example, quantity 3 with code "1000" and
    ''' StTrPredCar 90 gives codes 1000, 1001 and 1002, each with 30. Any code missing from the
    ''' article base gets a record created.
    ''' </summary>
    Private Sub VmetniVoNoviStavki(ByVal cDevStavka As DevStavki, _
                                    ByRef acNoviStavki() As DevStavki, _
                                    ByRef iNoviStavki As Integer)
        Dim Kol, kolko As Decimal
        Kol = cDevStavka.StKolic
        If Kol <= 1 OrElse Int(Kol) <> Kol Then
            iNoviStavki += 1
            If iNoviStavki > UBound(acNoviStavki) Then ReDim Preserve acNoviStavki(UBound(acNoviStavki) + 100)
            acNoviStavki(iNoviStavki) = cDevStavka
        Else
            Dim carr, CarProc As Decimal
            Dim bazSifra As String
            Dim koj_kolku As Integer
            Dim ii As Integer
            carr = cDevStavka.StTrPredCar / Kol
            CarProc = cDevStavka.StTrPoCar / Kol
            ' The quantity and amounts are set once, before the loop; inside the loop only the
            ' code changes for each stored row.
            cDevStavka.StKolic = 1
            cDevStavka.StTrPredCar = carr
            cDevStavka.StTrPoCar = CarProc
            bazSifra = cDevStavka.StSifra_Art
            ' Kol is a whole number here; CShort throws an OverflowException for quantities above
            ' 32767.
            koj_kolku = CShort(Kol)
            For ii = 0 To koj_kolku - 1
                iNoviStavki += 1
                If iNoviStavki > UBound(acNoviStavki) Then ReDim Preserve acNoviStavki(UBound(acNoviStavki) + 100)
                cDevStavka.StSifra_Art = PresmRedoslednaSifra(bazSifra, ii)
                acNoviStavki(iNoviStavki) = cDevStavka
                FormirajSifraArtiklAkoTreba(bazSifra, cDevStavka.StSifra_Art)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Parses the base code as a number and adds the position, so "1000" with position 2 gives
    ''' "1002". Position 0 returns the base code itself.
    ''' </summary>
    Private Function PresmRedoslednaSifra(ByVal wBaznaSifra As String, ByVal wKojaPoRed As Integer) As String
        Dim decSifBaz As Decimal
        decSifBaz = ObjVoDec(wBaznaSifra)
        Return (decSifBaz + wKojaPoRed).ToString
    End Function

    ''' <summary>
    ''' Acts only when the code is not yet in BazaArtikl. It loads the base code's record into a
    ''' BazaVozila, re-keys it to the new code and marks it as new. BrSasija and BrMotor are blanked
    ''' so the copy does not carry them, and the record is saved. If Podigni fails, nothing is
    ''' created.
    ''' </summary>
    Private Sub FormirajSifraArtiklAkoTreba(ByVal wBaznaSifra As String, ByVal wSifraArtFormiraj As String)
        If BazaArtikl.PostoiLi(wSifraArtFormiraj) Then Exit Sub
        Dim Gr1 As Greski
        Dim bz As New BazaVozila
        If bz.Podigni(wBaznaSifra, PodigniOpcii.Postoecki, Gr1) Then
            bz.PostaviSifraArtKogaMoras(wSifraArtFormiraj)
            bz.PostaviSostojbaKogaVekeMoras(SostDataObj.DefiniranNov)
            bz.BrSasija = ""
            bz.BrMotor = ""
            Dim gr As Greski
            bz.Zacuvaj(gr)
        End If
    End Sub

    ''' <summary>
    ''' Reverses the splitting on a passed array, with the same preconditions but no confirmation.
    ''' One-unit qualifying rows are folded into an earlier row that has their base code. acStavki
    ''' receives the shrunken array and iGr its last index.
    ''' </summary>
    Private Sub SpoiMultiSifri(ByRef acStavki() As DevStavki, ByRef iGr As Integer)
        If TekParam.PrefixForsSer = "" OrElse TekParam.PrefixForsSerNapustiv = "D" Then Exit Sub
        If acStavki Is Nothing Then Exit Sub
        Dim iii, Kol As Integer
        Dim VoIsphod As Boolean = False
        Kol = acStavki.Length
        For iii = 0 To Kol - 1
            If DozvKakoSifraNaVozilo(acStavki(iii).StSifra_Art) Then
                VoIsphod = True
                Exit For
            End If
        Next
        If Not VoIsphod Then Exit Sub

        Dim iGrid As Integer
        ' Kol is the bound, which gives Kol+1 slots. Merging never yields more rows than it
        ' receives, so, unlike the split, no growth is needed.
        Dim noviGrid(Kol) As DevStavki
        iGrid = -1
        For iii = 0 To Kol - 1
            If DozvKakoSifraNaVozilo(acStavki(iii).StSifra_Art) Then
                SpoiVoNoviStavki(acStavki(iii), noviGrid, iGrid)
            Else
                iGrid += 1
                noviGrid(iGrid) = acStavki(iii)
            End If
        Next
        ReDim Preserve noviGrid(iGrid)
        acStavki = noviGrid
        iGr = iGrid
    End Sub

    ''' <summary>
    ''' A row whose quantity is not exactly 1 is appended unchanged. A one-unit row looks for an
    ''' already collected row whose code equals OdrBaznaSifra_PrefixForsSer of its own code. If one
    ''' is found, that row gains 1 in quantity plus both amounts; for example, quantity 1 with 30
    ''' becomes 2 with 60. If none is found, the row is appended as it is.
    ''' </summary>
    Private Sub SpoiVoNoviStavki(ByVal cDevStavka As DevStavki, _
                                    ByRef acNoviStavki() As DevStavki, _
                                    ByRef iNoviStavki As Integer)
        Dim Kol As Decimal
        Kol = cDevStavka.StKolic
        If Kol <> 1 Then
            iNoviStavki += 1
            acNoviStavki(iNoviStavki) = cDevStavka
        Else
            Dim ii As Integer
            Dim bazSifra As String
            Dim carr, CarProc As Decimal
            carr = cDevStavka.StTrPredCar
            CarProc = cDevStavka.StTrPoCar
            bazSifra = OdrBaznaSifra_PrefixForsSer(cDevStavka.StSifra_Art)
            ' Only rows already placed (0 to iNoviStavki) are searched, so the base row must come
            ' earlier in input order, and the first match wins.
            For ii = 0 To iNoviStavki
                If acNoviStavki(ii).StSifra_Art = bazSifra Then
                    acNoviStavki(ii).StKolic += 1
                    acNoviStavki(ii).StTrPredCar += carr
                    acNoviStavki(ii).StTrPoCar += CarProc
                    Exit Sub
                End If
            Next
            '   =================  N E M Y  Prenovar =================================
            iNoviStavki += 1
            acNoviStavki(iNoviStavki) = cDevStavka
        End If
    End Sub

    ''' <summary>
    ''' An empty field is prefilled from the document's Sifra_nal on entry; a typed value is kept.
    ''' </summary>
    Private Sub txtSifNal_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifNal.Enter
        If txtSifNal.Text = "" Then
            txtSifNal.Text = MojDevKalk.Sifra_nal
        End If
    End Sub


    ''' <summary>
    ''' The key is recorded only for documents that are DefiniranNov or DefiniranOdBaza; in any
    ''' other state the previous key stays, and HandleNavig navigates from it.
    ''' </summary>
    Private Sub SetPoslOeDokBroj()
        If Not MojDevKalk.SostObj = SostDataObj.DefiniranNov AndAlso _
                Not MojDevKalk.SostObj = SostDataObj.DefiniranOdBaza Then
            Exit Sub
        End If
        bPosledenOeDokBroj.Sifra_OE = TxtVoInt(MojDevKalk.Sifra_oe)
        bPosledenOeDokBroj.Sifra_Dok = TxtVoInt(MojDevKalk.Sifra_dok)
        bPosledenOeDokBroj.Broj_dok = TxtVoInt(MojDevKalk.Broj_kalk)
    End Sub

    ''' <summary>
    ''' If any part of the stored key is zero, the key is rebuilt from the current document. Empty
    ''' texts fall back to 1 for the unit, 132 for the type and 0 for the number. When DajNavigDok
    ''' returns the neighbouring key for direction KonKade, the form switches to browsing mode and
    ''' MojDevKalk is reset and re-keyed to that document.
    ''' </summary>
    Protected Overrides Sub HandleNavig(ByVal KonKade As String)
        Dim prevOeDokBroj As OeDokBroj
        ' Obesmisluvanje na pocetniot dokument 
        ' Ako ne se vrakjat baranite broevi na OE Dok Broj
        If bPosledenOeDokBroj.Sifra_OE = 0 OrElse bPosledenOeDokBroj.Sifra_Dok = 0 OrElse _
                                        bPosledenOeDokBroj.Broj_dok = 0 Then
            If MojDevKalk.Sifra_oe <> "" Then
                bPosledenOeDokBroj.Sifra_OE = ObjVoInt(MojDevKalk.Sifra_oe)
            Else
                bPosledenOeDokBroj.Sifra_OE = 1
            End If
            If MojDevKalk.Sifra_dok <> "" Then
                bPosledenOeDokBroj.Sifra_Dok = ObjVoInt(MojDevKalk.Sifra_dok)
            Else
                bPosledenOeDokBroj.Sifra_Dok = 132
            End If
            If MojDevKalk.Broj_kalk <> "" Then
                bPosledenOeDokBroj.Broj_dok = ObjVoInt(MojDevKalk.Broj_kalk)
            Else
                bPosledenOeDokBroj.Broj_dok = 0
            End If
        End If
        ' Sosema obesmisluvanje na dokumentot

        If DajNavigDok(KonKade, bPosledenOeDokBroj, prevOeDokBroj) Then
            VoModZaListanje = True
            With MojDevKalk
                .Odnovo()
                .Sifra_oe = prevOeDokBroj.Sifra_OE.ToString
                .Sifra_dok = prevOeDokBroj.Sifra_Dok.ToString
                .Broj_kalk = prevOeDokBroj.Broj_dok.ToString
            End With
        End If
    End Sub

    ''' <summary>
    ''' Unless ProvAzDokr is "N", a document loaded from the database is refused with "prokn-dok"
    ''' when VoGLK is "D" or KnizenLiEDok reports its DokrID as booked. OrElse skips the
    ''' KnizenLiEDok lookup when VoGLK is already "D".
    ''' </summary>
    Private Function ProveriMozeLiPotvrdaZaradiProknizenDok() As Boolean
        If Not ProvAzDokr = "N" Then
            If MojDevKalk.SostObj = SostDataObj.DefiniranOdBaza AndAlso _
                        (MojDevKalk.VoGLK = "D" OrElse KnizenLiEDok(MojDevKalk.DokrVrati_SamoAkoMoras.DokrID)) Then
                Kazi("prokn-dok")
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Deletion is blocked by the same booked-document rule.
    ''' </summary>
    Protected Overrides Function DrugoProveriPredBrisenje() As Boolean
        If Not ProveriMozeLiPotvrdaZaradiProknizenDok() Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Requires MarzaRedDali "D" and a defined document. It commits the current grid row and
    ''' validates the rows, then needs at least one row and a nonzero txtMojaSuma, otherwise it
    ''' shows a message. Each non-blank grid row gets the margin of the array row with the same
    ''' code, and then the grid, the totals and the sum colour are refreshed.
    ''' </summary>
    Private Sub ReKalkMarzi()
        If MarzaRedDali = "D" Then
            Dim i, iGrid, KolGr As Integer
            Dim Kol As Integer
            Dim wSifArt As String
            Dim wDevStavka As DevStavki
            Dim wProcMarza As Decimal
            If MojDevKalk.SostObj = SostDataObj.Nedefiniran Then Exit Sub
            lstStavki.SmestiVoKeliiTekovenRed()
            ProveriStavki(True)
            If MojDevKalk.MatDevStavki Is Nothing Then Exit Sub
            Kol = MojDevKalk.MatDevStavki.Length
            If Kol <= 0 Then Exit Sub
            If TxtVoDec(txtMojaSuma.Text) = 0 Then
                Kazi("za-rekalk-popolni", resTek.GetStrRob("izn-dev-fra"))
                Exit Sub
            End If
            ' iGrid is not reset for each grid row, and Exit For leaves it on the matched index.
            ' The search therefore resumes at the previous match, so a repeated code matches the
            ' same array row. A code that is not found leaves iGrid at Kol, so later grid rows
            ' match nothing.
            iGrid = 0
            lstStavki.BeginUpdate()
            For i = 1 To lstStavki.BrojNaRedici
                wSifArt = lstStavki.Pole("sifart", i).Trim
                If wSifArt <> "" Then
                    For iGrid = iGrid To Kol - 1
                        If MojDevKalk.MatDevStavki(iGrid).StSifra_Art = wSifArt Then
                            PresmProcMarza(MojDevKalk.MatDevStavki(iGrid), wProcMarza)
                            ' Up to four decimals are shown; 25.5 shows as "25.5".
                            lstStavki.Stavi("procmarza", i, wProcMarza.ToString("0.####"))
                            Exit For
                        End If
                    Next


                End If
            Next
            lstStavki.OsveziOdLista()
            lstStavki.EndUpdate()
            PrikSumi()
            BojaMojaSuma()
        End If
    End Sub

    ''' <summary>
    ''' When chkMagSoDanok is checked, the tax StPOsn percent is first removed from the sale price.
    ''' Margin is (sale / cost - 1) * 100, and a zero cost gives 0. For example, cost 80 and sale
    ''' 118 with 18% tax gives net 100 and a margin of 25.
    ''' </summary>
    Private Sub PresmProcMarza(ByVal cDevStavka As DevStavki, ByRef wProcMarza As Decimal)
        Dim wNabCena, wProdCena As Decimal
        wNabCena = cDevStavka.StNabCena
        wProdCena = cDevStavka.StProdCena
        If chkMagSoDanok.Checked Then
            wProdCena = wProdCena / (1 + cDevStavka.StPOsn / 100)
        End If

        If wNabCena = 0 Then
            wProcMarza = 0
        Else
            wProcMarza = (wProdCena / wNabCena - 1) * 100
        End If
    End Sub

    ''' <summary>
    ''' This leave handler and the three similar ones below recalculate margins only when the field
    ''' differs from its stored bBese* value.
    ''' </summary>
    Private Function txtCarProc_Izlez() As Boolean
        If bBeseCarProc <> TxtVoDec(txtCarProc.Text) Then
            ReKalkMarzi()
        End If
        Return True
    End Function

    Private Function txtPrelev_Izlez() As Boolean
        If bBesePrelevman <> TxtVoDec(txtPrelev.Text) Then
            ReKalkMarzi()
        End If
        Return True
    End Function
    Private Function txtKalo_Izlez() As Boolean
        If bBeseKalo <> TxtVoDec(txtKalo.Text) Then
            ReKalkMarzi()
        End If
        Return True
    End Function

    Private Sub cmdAktRabat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAktRabat.Click
        MojList_BaraAktiviranjePole("uces")
    End Sub

    Private Sub cmdAktCar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAktCar.Click
        MojList_BaraAktiviranjePole("carproc")
    End Sub

    Private Function txtUces_Izlez() As Boolean
        If bBeseUces <> TxtVoDec(txtUces.Text) Then
            ReKalkMarzi()
        End If
        Return True
    End Function

    Private Function txtProcMarza_Vlez() As Boolean
        bBeseProcMarza = TxtVoDec(txtProcMarza.Text)
        Return True
    End Function

    ''' <summary>
    ''' A changed margin triggers a recalculation. Then, if the current article has a cost above 0,
    ''' the sale price becomes cost * (1 + margin / 100), plus tax when chkMagSoDanok is checked. It
    ''' is rounded to MarzaProdCZaokr decimals, shown with two decimals, and recalculated again. For
    ''' example, cost 80, margin 25 and tax 18 give 100, then 118, shown as "118.00".
    ''' </summary>
    Private Function txtProcMarza_Izlez() As Boolean
        Dim wProcMarza As Decimal
        wProcMarza = TxtVoDec(txtProcMarza.Text)
        If wProcMarza <> bBeseProcMarza Then
            ReKalkMarzi()
            Dim wNabCena As Decimal = OdrIntelNabCena(txtSifArt.Text)
            If wNabCena > 0 Then
                Dim wProdSoDDV As Decimal
                wProdSoDDV = wNabCena * (1 + wProcMarza / 100)
                If chkMagSoDanok.Checked Then
                    wProdSoDDV = wProdSoDDV * (1 + TxtVoDec(txtPOsn.Text) / 100)
                End If
                wProdSoDDV = Math.Round(wProdSoDDV, MarzaProdCZaokr)
                txtProdCena.Text = wProdSoDDV.ToString("0.00")
                ReKalkMarzi()
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns the StNabCena of the first row with the code. With no rows, or no match, the
    ''' function reaches its end and returns Decimal's default of 0, so the caller leaves the price
    ''' alone.
    ''' </summary>
    Private Function OdrIntelNabCena(ByVal wSifArt As String) As Decimal
        Dim i, Kol As Integer
        If Not MojDevKalk.MatDevStavki Is Nothing Then
            Kol = MojDevKalk.MatDevStavki.Length
        End If
        For i = 0 To Kol - 1
            If MojDevKalk.MatDevStavki(i).StSifra_Art = wSifArt Then
                Return MojDevKalk.MatDevStavki(i).StNabCena
            End If
        Next
    End Function

    ''' <summary>
    ''' Coral means the typed sum differs from DevSuma, and LightGreen means they are equal.
    ''' </summary>
    Private Sub BojaMojaSuma()
        If DevSuma <> TxtVoDec(txtMojaSuma.Text) Then
            txtMojaSuma.BackColor = Color.Coral
        Else
            txtMojaSuma.BackColor = Color.LightGreen
        End If
    End Sub

    Private Sub txtMojaSuma_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMojaSuma.Validated
        BojaMojaSuma()
    End Sub

    Private Sub txtMojaSuma_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMojaSuma.Leave
        BojaMojaSuma()
    End Sub


#Region "Moja suma"
    ''' <summary>
    ''' Adds Dev_Dolzi plus Dev_Pobaruva for every entry not marked Izbrisan whose TipDevKalk is
    ''' "M". UBound gives the last index, so the loop covers all entries, and no entries give 0.
    ''' </summary>
    Private Function OdrediSumaDevKalk() As Decimal
        Dim i As Integer
        Dim Kol As Integer
        Dim mojDevFinCzaok As BazaFinDok
        Dim sumMoi As Decimal = 0
        If Not MojDevKalk.SiteFinDok Is Nothing Then
            Kol = UBound(MojDevKalk.SiteFinDok)
            For i = 0 To Kol
                mojDevFinCzaok = MojDevKalk.SiteFinDok(i)
                If Not mojDevFinCzaok.Izbrisan Then
                    If mojDevFinCzaok.TipDevKalk = "M" Then
                        sumMoi += mojDevFinCzaok.Dev_Dolzi + mojDevFinCzaok.Dev_Pobaruva
                    End If
                End If
                mojDevFinCzaok = Nothing
            Next
        End If
        Return sumMoi
    End Function

    ''' <summary>
    ''' A zero sum leaves the field untouched, whereas OdrediMojaSuma falls back to DevSuma. "0.##"
    ''' shows 1234.5 as "1234.5".
    ''' </summary>
    Private Sub PostaviSumaDev()
        Dim sumMoi As Decimal = OdrediSumaDevKalk()
        If sumMoi <> 0 Then
            txtMojaSuma.Text = sumMoi.ToString("0.##")
        End If
    End Sub

    Private Sub OdrediMojaSuma()
        Dim sumMoi As Decimal = OdrediSumaDevKalk()

        If sumMoi <> 0 Then
            txtMojaSuma.Text = sumMoi.ToString("0.##")
        Else
            txtMojaSuma.Text = DevSuma.ToString("0.##")
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Compares the edit fields with earlier grid rows 1 to OdRed-1, and returns True for an empty
    ''' code. At the first earlier row with the same code whose price, sale price, duty percent or
    ''' discount differs, it warns, applies PostaviNaredniIdenticniOdGrid with that row, refreshes
    ''' the grid and returns False.
    ''' </summary>
    Private Function ProveriIdenticniPreth(ByVal OdRed As Integer) As Boolean
        Dim R As Integer
        Dim SS As String
        Dim jasSifArt As String
        Dim jasDevCena As Decimal
        Dim jasProdCena As Decimal
        Dim jasCarProc As Decimal
        Dim jasUces As Decimal

        jasSifArt = txtSifArt.Text.Trim
        If jasSifArt = "" Then Return True
        jasDevCena = TxtVoDec(txtDevCena.Text)
        jasProdCena = TxtVoDec(txtProdCena.Text)
        jasCarProc = TxtVoDec(txtCarProc.Text)
        jasUces = TxtVoDec(txtUces.Text)

        For R = 1 To OdRed - 1
            SS = lstStavki.Pole("sifart", R).Trim
            If SS = jasSifArt Then
                If Not (TxtVoDec(lstStavki.Pole("devcena", R)) = jasDevCena AndAlso _
                TxtVoDec(lstStavki.Pole("prodcena", R)) = jasProdCena AndAlso _
                TxtVoDec(lstStavki.Pole("carproc", R)) = jasCarProc AndAlso _
                TxtVoDec(lstStavki.Pole("uces", R)) = jasUces) Then
                    MsgBox("Ima PRETHODNI stavki vo kalkulacijata so ist artikl a razlicni ceni/uslovi -- istite ke bidat prevzemeni vo TEKOVNATA I NAREDNITE STAVKI")
                    PostaviNaredniIdenticniOdGrid(R)
                    lstStavki.OsveziOdLista()
                    Return False
                End If
            End If
        Next
        Return True
    End Function

End Class
