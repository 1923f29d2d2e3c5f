' Fills and checks prices on the open document's line items (bVoForma.MojDokr.Stavki) and on its
' grid (MojList), and trims or splits those items by warehouse location. Prices come from plan
' prices, catalogue and purchase prices, or a margin fund, and are converted between with-tax and
' without-tax amounts using each item's tax percentage. The "D"/"N" flags DanDokCena and
' DanMagCena decide which basis is wanted. The Stavi* methods return early when Stavki is Nothing;
' otherwise they overwrite STDokCena and/or STMagCena on every item in place. QualerexLokacija
' rebuilds Stavki and NemaStavki from an order, using Obr_O_Nar to split each requested quantity
' into a filled part and an unfilled part.
Option Strict Off
Option Explicit On

Partial Public Class MaskDokrStavki


    Private Sub PrikRetkiPolinja(ByVal selCmd As SqlClient.SqlCommand)
        If bVoForma.FirDrugo5 = "D" Then
            bTekDrugo5 = Konv.ObjVoInt(selCmd.Parameters("@Drugo5").Value)
            lblDrugo5.Text = bTekDrugo5.ToString
        End If
    End Sub

    'Provera na razlika cena - fond
    Private Function ProvRazlCenaFond() As Boolean
        ' Net cost is the price without tax, after the line discount and the document Kasa
        ' percentage. The selling price without tax, minus that net cost, must lie within 0.2 of
        ' the margin DajMarza gives for the reference price. Example: 118 entered with tax at 18%
        ' gives 100, and a 10% discount gives 90. A margin of 15 then accepts a net selling price
        ' from 104.80 to 105.20.
        Dim wCena, wPCena, wPOsn, wReferCena, wRazlika, wPom As Decimal
        wCena = Konv.TxtVoDec(txtCena.Text)

        wPCena = Konv.TxtVoDec(txtPCena.Text)

        wPOsn = Konv.TxtVoDec(lblProcOsn.Text)
        If bVoForma.chkSoDanok.CheckState = CheckState.Checked Then
            ' Tax is removed only when the purchase price was entered with tax, so both sides of
            ' the comparison are without tax.
            wCena = wCena / (1 + wPOsn / 100)
        End If

        ' The two percentages compound rather than add: 10% and 5% give a factor of 0.9 × 0.95 =
        ' 0.855, not 0.85.
        wCena = wCena * ((1 - Konv.TxtVoDec(txtRabat.Text) / 100) * _
                                        (1 - bVoForma.MojDokr.Kasa / 100))

        wReferCena = wCena
        ' The reference price starts as the net cost and goes through ReferentnaCenaOdredi
        ' together with the current special and retail price fields before the margin is looked
        ' up.
        BazaTenokParticMarza.ReferentnaCenaOdredi(bTekSpeCena, bTekMalCena, wReferCena)
        ' When bTekMalCena is 2 and a positive special price is lower than the reference, the
        ' special price becomes the reference.
        If bTekMalCena = 2 AndAlso bTekSpeCena > 0 Then
            If bTekSpeCena < wReferCena Then wReferCena = bTekSpeCena
        End If
        If bVoForma.chkMagSoDanok.CheckState = CheckState.Checked Then
            wPCena = wPCena / (1 + wPOsn / 100)
        End If
        wPom = BazaTenokParticMarza.DajMarza(wReferCena)
        wRazlika = Math.Round(wPCena - wCena, 2)
        ' Outside the ±0.2 band, the result of the margin-fund message, which carries the
        ' difference in den, is returned instead of True.
        If wRazlika < (wPom - 0.2) OrElse wRazlika > (wPom + 0.2) Then
            Return Msg.Norrelor("marza-fond", wRazlika.ToString & " den", DaNe.Ne, True)
        End If
        Return True
    End Function
    'Presmetuvanje Prod Cena So Fond-Marza
    Private Sub PresmProdCenaFond(ByRef PCena As Decimal)
        ' Builds the same net cost as ProvRazlCenaFond, adds the margin for the reference price,
        ' and re-adds tax when the warehouse price is with tax. Example: 118 at 18% with tax gives
        ' 100, with no discount 100; a margin of 20 gives 120, and with tax 141.60.
        Dim wPOsn, wCena As Decimal

        ' A blank tax label counts as 0%; any other text goes through Convert.ToDecimal, which
        ' throws on non-numeric text.
        If lblProcOsn.Text.Trim = "" Then
            wPOsn = 0
        Else
            wPOsn = Convert.ToDecimal(lblProcOsn.Text)
        End If

        wCena = Konv.TxtVoDec(txtCena.Text)

        If bVoForma.chkSoDanok.CheckState = CheckState.Checked Then
            wCena = wCena / (1 + wPOsn / 100)
        End If

        wCena = wCena * ((1 - Konv.TxtVoDec(txtRabat.Text) / 100) * _
                                        (1 - bVoForma.MojDokr.Kasa / 100))

        Dim wReferCena As Decimal = wCena
        BazaTenokParticMarza.ReferentnaCenaOdredi(bTekSpeCena, bTekMalCena, wReferCena)
        wCena = wCena + BazaTenokParticMarza.DajMarza(wReferCena)

        If bVoForma.chkMagSoDanok.CheckState = CheckState.Checked Then
            wCena = wCena * (1 + wPOsn / 100)
        End If
        ' The result is rounded to 2 decimals only at the end, after any tax is re-added.
        PCena = Math.Round(wCena, 2)
    End Sub

    ''' <summary>
    ''' Gets the plan price and its tax flag from UnvMater.NajdiPlanskaCena, then converts the price
    ''' to the basis the caller wants (wBaraDan True means with tax). Example: 118 flagged "D" at
    ''' 18% with wBaraDan False gives 100. When the flag already matches, or is neither "D" nor "N",
    ''' the price is unchanged.
    ''' </summary>
    Private Sub NajdiPlanskaC(ByVal wPOsn As Decimal, ByVal wSifArt As String, _
                     ByVal wSifOe As String, ByVal wDatum As Date, _
                     ByRef PCena As Decimal, ByVal wBaraDan As Boolean)

        Dim wDanC As String
        Dim wDanPOsn As Decimal

        PCena = 0
        wDanC = "D"
        wDanPOsn = 0

        UnvMater.NajdiPlanskaCena(wSifOe, wSifArt, wDatum, PCena, wDanC)

        If wDanC = "D" And Not wBaraDan Then
            wDanPOsn = wPOsn
            PCena = PCena / (1 + wDanPOsn / 100)
        ElseIf wDanC = "N" And wBaraDan Then
            wDanPOsn = wPOsn
            PCena = PCena * (1 + wDanPOsn / 100)
        End If

    End Sub

    ''' <summary>
    ''' For each item the plan price is fetched on the document-price basis and stored as STDokCena
    ''' when Sifra_Za is "2" or "3". It is then converted to the warehouse-price basis and stored as
    ''' STMagCena when Sifra_Za is "2" or "1". Example: document "D", warehouse "N", 18%: 118
    ''' becomes DokCena 118 and MagCena 100.
    ''' </summary>
    Public Sub StaviPlanskiCeni(ByVal wDanDokCena As String, ByVal wDanMagCena As String)
        Dim wCena As Decimal
        Dim wI As Integer

        If bVoForma.MojDokr.Stavki Is Nothing Then Return

        'ako dokCenata e so DDV daj planska C so DDV-ja 
        'ako dokCenata e bez DDV daj planska C bez DDV-ja
        Dim wBaraDan As Boolean = False
        If wDanDokCena = "D" Then
            wBaraDan = True
        End If

        For wI = 0 To UBound(bVoForma.MojDokr.Stavki)
            With bVoForma.MojDokr.Stavki(wI)
                NajdiPlanskaC(.STPOsn, .STSifra_Art, bVoForma.MojDokr.Sifra_oe, bVoForma.MojDokr.Datum_dok, wCena, _
                            wBaraDan)

                If bVoForma.MojDokr.Sifra_Za = "2" OrElse bVoForma.MojDokr.Sifra_Za = "3" Then
                    .STDokCena = wCena
                End If
                'na konec ja pravam Usoglanena magacinska cena
                If wDanMagCena <> wDanDokCena Then
                    ' Conversion happens only when the two flags differ and one of them is exactly
                    ' "D".
                    If wDanMagCena <> "D" AndAlso wDanDokCena = "D" Then
                        wCena = wCena / (1 + .STPOsn / 100)
                    ElseIf wDanMagCena = "D" AndAlso wDanDokCena <> "D" Then
                        wCena = wCena * (1 + .STPOsn / 100)
                    End If
                End If
                If bVoForma.MojDokr.Sifra_Za = "2" OrElse bVoForma.MojDokr.Sifra_Za = "1" Then
                    .STMagCena = wCena
                End If
            End With
        Next

    End Sub

    ''' <summary>
    ''' Each item gets its current selling price from VidiTekCenaProdDM as its warehouse price. The
    ''' document price is set too, except for organisational units "100" and "101", which keep their
    ''' existing document price.
    ''' </summary>
    Public Sub StaviCeniDM()
        Dim wI As Integer
        Dim wCena As Decimal

        If bVoForma.MojDokr.Stavki Is Nothing Then Return

        For wI = 0 To UBound(bVoForma.MojDokr.Stavki)
            With bVoForma.MojDokr.Stavki(wI)
                VidiTekCenaProdDM(.STSifra_Art, wCena)
                If bVoForma.MojDokr.Sifra_oe <> "100" AndAlso bVoForma.MojDokr.Sifra_oe <> "101" Then
                    .STDokCena = wCena
                End If
                .STMagCena = wCena
            End With
        Next
    End Sub

    ''' <summary>
    ''' A fresh command is filled by QueryFixniPolinja for each article and passed to PresmFixCena
    ''' with the KatalSoa price kind and organisation wOrg. The with-tax request follows wDanDokCena
    ''' = "D". Only STDokCena changes.
    ''' </summary>
    Public Sub StaviKatCeniVoDokCena(ByVal wOrg As String, ByVal wDanDokCena As String)
        Dim wCena As Decimal
        Dim wI As Integer

        If bVoForma.MojDokr.Stavki Is Nothing Then Return

        'ako dokCenata e so DDV daj katCena so DDV-ja 
        'ako dokCenata e bez DDV daj katCena bez DDV-ja
        Dim wPretSoDDV As Boolean = False
        If wDanDokCena = "D" Then
            wPretSoDDV = True
        End If

        For wI = 0 To UBound(bVoForma.MojDokr.Stavki)
            With bVoForma.MojDokr.Stavki(wI)
                Dim SelCmd1 As New SqlClient.SqlCommand
                QueryFixniPolinja(SelCmd1, .STSifra_Art, False, "")
                UnvMater.PresmFixCena(wCena, SelCmd1, wOrg, .STSifra_Art, UnvMater.FiksniCeni.KatalSoa, wPretSoDDV)
                .STDokCena = wCena
            End With
        Next
    End Sub

    ''' <summary>
    ''' Same flow as StaviKatCeniVoDokCena, but with the NabCena price kind, no organisation, and a
    ''' with-tax request that is always True whatever the document flag.
    ''' </summary>
    Public Sub StaviKatNabCeniVoDokCena()
        Dim wCena As Decimal
        Dim wI As Integer

        If bVoForma.MojDokr.Stavki Is Nothing Then Return

        For wI = 0 To UBound(bVoForma.MojDokr.Stavki)
            With bVoForma.MojDokr.Stavki(wI)
                Dim SelCmd1 As New SqlClient.SqlCommand
                QueryFixniPolinja(SelCmd1, .STSifra_Art, False, "")
                UnvMater.PresmFixCena(wCena, SelCmd1, "", .STSifra_Art, UnvMater.FiksniCeni.NabCena, True)
                .STDokCena = wCena
            End With
        Next
    End Sub

    Public Sub StaviKatNabCeniVoDokCenaFlex()
        Dim wCena, wPOsn As Decimal
        Dim wI As Integer

        If bVoForma.MojDokr.Stavki Is Nothing Then Return

        For wI = 0 To UBound(bVoForma.MojDokr.Stavki)
            With bVoForma.MojDokr.Stavki(wI)
                Dim SelCmd1 As New SqlClient.SqlCommand
                QueryFixniPolinja(SelCmd1, .STSifra_Art, False, "")
                wCena = Konv.ObjVoDec(SelCmd1.Parameters("@nabavna").Value)
                wPOsn = Convert.ToDecimal(SelCmd1.Parameters("@procosn").Value)
                If bVoForma.bNabCKatArtBezDDV = "D" Then
                    If bVoForma.MojDokr.DanDokCena = "D" Then wCena = wCena * (1 + wPOsn / 100)
                Else
                    If bVoForma.MojDokr.DanDokCena = "N" Then wCena = wCena / (1 + wPOsn / 100)
                End If
                .STDokCena = wCena
            End With
        Next
    End Sub

    ''' <summary>
    ''' Same conversion as StaviKatNabCeniVoDokCenaFlex, but driven by DanMagCena and written to
    ''' STMagCena.
    ''' </summary>
    Public Sub StaviKatNabCeniVoMagCenaFlex()
        Dim wCena, wPOsn As Decimal
        Dim wI As Integer

        If bVoForma.MojDokr.Stavki Is Nothing Then Return

        For wI = 0 To UBound(bVoForma.MojDokr.Stavki)
            With bVoForma.MojDokr.Stavki(wI)
                Dim SelCmd1 As New SqlClient.SqlCommand
                QueryFixniPolinja(SelCmd1, .STSifra_Art, False, "")
                wCena = Konv.ObjVoDec(SelCmd1.Parameters("@nabavna").Value)
                wPOsn = Convert.ToDecimal(SelCmd1.Parameters("@procosn").Value)
                If bVoForma.bNabCKatArtBezDDV = "D" Then
                    If bVoForma.MojDokr.DanMagCena = "D" Then wCena = wCena * (1 + wPOsn / 100)
                Else
                    If bVoForma.MojDokr.DanMagCena = "N" Then wCena = wCena / (1 + wPOsn / 100)
                End If
                .STMagCena = wCena
            End With
        Next
    End Sub

    Private Sub OdrNNabCena(ByVal selCmd As SqlClient.SqlCommand, ByRef Cena As Decimal)
        Dim wPom, wPOsn As Decimal

        wPom = Konv.ObjVoDec(selCmd.Parameters("@nnabcena").Value)
        If wPom > 0 Then
            Cena = wPom
            If bVoForma.chkSoDanok.Checked Then
                wPOsn = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
                Cena = Cena * (1 + wPOsn / 100)
            End If
        End If

    End Sub

    Public Function ImaBaremEdenArtikl() As Boolean
        ' Only grid row 1 is checked, so a blank first row gives False even when later rows hold
        ' articles.
        If MojList.BrojNaRedici > 0 AndAlso MojList.Pole("sifra_art", 1).Trim <> "" Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Keeps only items whose article, loaded through BazaArtikl, has a location equal to wLok,
    ''' ignoring case and surrounding spaces. Items whose article fails to load are dropped. Stavki
    ''' must not be Nothing, because UBound is taken on it directly.
    ''' </summary>
    Public Sub SamoOdLokacija(ByVal wLok As String)
        Dim wI, wJ As Integer
        Dim MiniArt As BazaArtikl = New BazaArtikl
        Dim Msg1 As Greski
        Dim wNLok As String

        wJ = -1
        ' A bound of -1 makes a zero-length array, so when nothing matches, Stavki becomes empty
        ' rather than Nothing.
        Dim acStavki() As Stavr = New Stavr(wJ) {}
        wLok = wLok.Trim.ToUpper()

        'Izbrisi gi stavkite sto ne se od soodvetnata lokacija
        For wI = 0 To UBound(bVoForma.MojDokr.Stavki)
            If MiniArt.Podigni(bVoForma.MojDokr.Stavki(wI).STSifra_Art, PodigniOpcii.Postoecki, Msg1) Then
                wNLok = MiniArt.Lokacija.ToUpper()
                If wNLok.Trim() = wLok Then
                    wJ = wJ + 1
                    ReDim Preserve acStavki(wJ)
                    acStavki(wJ) = bVoForma.MojDokr.Stavki(wI)
                End If
            End If
        Next

        bVoForma.MojDokr.Stavki = acStavki
    End Sub

    ''' <summary>
    ''' The inverse of SamoOdLokacija: keeps items whose article location differs from wLok.
    ''' Articles that fail to load are still dropped, not kept.
    ''' </summary>
    Public Sub SamoOdOsvenLokacija(ByVal wLok As String)
        Dim wI, wJ As Integer
        Dim MiniArt As BazaArtikl = New BazaArtikl
        Dim Msg1 As Greski
        Dim wNLok As String

        wJ = -1
        Dim acStavki() As Stavr = New Stavr(wJ) {}

        wLok = wLok.Trim.ToUpper()

        'Izbrisi gi stavkite sto se od soodvetnata lokacija
        For wI = 0 To UBound(bVoForma.MojDokr.Stavki)
            If MiniArt.Podigni(bVoForma.MojDokr.Stavki(wI).STSifra_Art, PodigniOpcii.Postoecki, Msg1) Then
                wNLok = MiniArt.Lokacija.ToUpper()
                If wNLok.Trim() <> wLok Then
                    wJ = wJ + 1
                    ReDim Preserve acStavki(wJ)
                    acStavki(wJ) = bVoForma.MojDokr.Stavki(wI)
                End If
            End If
        Next

        bVoForma.MojDokr.Stavki = acStavki
    End Sub

    ''' <summary>
    ''' Filters on the item's own STLokacija field instead of the article record, so no article
    ''' lookup is made.
    ''' </summary>
    Public Sub SamoOdNarLokacija(ByVal wLok As String)
        Dim wI, wJ As Integer
        Dim wNLok As String

        wJ = -1
        Dim acStavki() As Stavr = New Stavr(wJ) {}

        For wI = 0 To UBound(bVoForma.MojDokr.Stavki)
            wNLok = bVoForma.MojDokr.Stavki(wI).STLokacija.Trim().ToUpper()
            If wNLok = wLok.Trim.ToUpper Then
                wJ = wJ + 1
                ReDim Preserve acStavki(wJ)
                acStavki(wJ) = bVoForma.MojDokr.Stavki(wI)
            End If
        Next

        bVoForma.MojDokr.Stavki = acStavki
    End Sub

    ''' <summary>
    ''' Rebuilds the items from an order. New rows are appended after copies of acStavkiStari and
    ''' acNerealStari; ReDim Preserve makes new arrays, so the caller's arrays keep their length.
    ''' The price, name, location and the per-unit size (wRolK) come from NajdiCeniITar, or from the
    ''' article record when that lookup fails. The value returned in wPCena serves as the available
    ''' quantity for Obr_O_Nar.
    ''' </summary>
    Public Sub QualerexLokacija(ByVal wLok As String, ByVal wLokac8 As String, ByVal wOdNarId As Integer, _
              ByVal acStavkiStari() As Stavr, _
      ByVal acNerealStari() As BazaDokr.NemaStavr, ByRef ArtOdNar() As ArtKolic)

        Dim MiniArt As BazaArtikl = New BazaArtikl
        Dim Msg1 As Greski
        Dim wCena, wPCena, wNar, wRolK, wNeRol, wIsp, wFixCena As Decimal
        Dim wOrgaKasa, wImeArt, wAktNeakt, wArtLok As String
        Dim wI, wJ, wL, wIspIP As Integer
        Dim wDaFaKat As Boolean

        Dim acNovS1() As Stavr = acStavkiStari
        wJ = -1
        If acNovS1 IsNot Nothing Then
            wJ = UBound(acNovS1)
        End If
        ReDim Preserve acNovS1(wJ)

        Dim acNovN1() As BazaDokr.NemaStavr = acNerealStari
        wL = -1
        If acNovN1 IsNot Nothing Then
            wL = UBound(acNovN1)
        End If
        ReDim Preserve acNovN1(wL)

        wIspIP = -1
        ReDim ArtOdNar(wIspIP)

        For wI = 0 To UBound(bVoForma.MojDokr.Stavki)

            wOrgaKasa = bVoForma.MojDokr.Stavki(wI).STSifra_Art
            wCena = 0
            wPCena = 0
            If UnvMater.NajdiCeniITar(bVoForma.MojDokr.Sifra_oe, wOrgaKasa, wCena, "", 0, wImeArt, "", "", wPCena, wArtLok, wRolK) = False Then
                ' On this fallback, wCena and wPCena stay 0, so Obr_O_Nar puts the whole quantity
                ' into the unfilled part.
                If MiniArt.Podigni(wOrgaKasa, PodigniOpcii.Postoecki, Msg1) = False Then
                    wArtLok = ""
                    wRolK = 0
                Else
                    wArtLok = MiniArt.Lokacija.Trim
                    wRolK = MiniArt.Imakomerc
                    wImeArt = MiniArt.ImeArt
                End If
            Else
                wArtLok = wArtLok.Trim
            End If

            ' Sifra_Za "2" accepts every item. Otherwise only the listed locations or a blank one
            ' pass. wLokac8 then narrows the set: "D" keeps only 8, "N" drops 7, 8, 9, 10 and 11,
            ' and "7", "9", "10" or "11" keep only that location. Any other value adds no further
            ' limit.
            If bVoForma.MojDokr.Sifra_Za = "2" OrElse wArtLok = "4" OrElse wArtLok = "8" OrElse wArtLok = "" _
              OrElse wArtLok = "7" OrElse wArtLok = "9" OrElse wArtLok = "10" OrElse wArtLok = "11" OrElse wArtLok = "100" Then
                wDaFaKat = True
                If bVoForma.MojDokr.Sifra_Za <> "2" Then
                    If wLokac8 = "D" Then
                        If wArtLok <> "8" Then
                            wDaFaKat = False
                        End If
                    ElseIf wLokac8 = "N" Then
                        If wArtLok = "8" OrElse wArtLok = "7" OrElse wArtLok = "9" OrElse wArtLok = "10" OrElse wArtLok = "11" Then
                            wDaFaKat = False
                        End If
                    ElseIf wLokac8 = "7" Then
                        If wArtLok <> "7" Then
                            wDaFaKat = False
                        End If
                    ElseIf wLokac8 = "9" Then
                        If wArtLok <> "9" Then
                            wDaFaKat = False
                        End If
                    ElseIf wLokac8 = "10" Then
                        If wArtLok <> "10" Then
                            wDaFaKat = False
                        End If
                    ElseIf wLokac8 = "11" Then
                        If wArtLok <> "11" Then
                            wDaFaKat = False
                        End If
                    End If
                End If

                If wDaFaKat = True Then
                    wIsp = bVoForma.MojDokr.Stavki(wI).STKolic
                    ' With Sifra_Za "2", the whole quantity is taken and no ArtOdNar entry is
                    ' made. Otherwise the requested quantity is logged in ArtOdNar and split by
                    ' Obr_O_Nar.
                    If bVoForma.MojDokr.Sifra_Za = "2" Then
                        wNar = wIsp
                        wNeRol = 0
                    Else
                        wIspIP = wIspIP + 1
                        ReDim Preserve ArtOdNar(wIspIP)
                        ArtOdNar(wIspIP).Sifra_Art = wOrgaKasa
                        ArtOdNar(wIspIP).Kolic = wIsp
                        Obr_O_Nar(wPCena, wIsp, wRolK, wNar, wNeRol)
                    End If
                    If wNar > 0 Then
                        ' A positive customer fixed price from OdrProvFixCenaTX replaces the
                        ' looked-up price only when CenaGrupaPredl is "D".
                        If bVoForma.CenaGrupaPredl = "D" Then
                            wFixCena = 0
                            If OdrProvFixCenaTX(bVoForma.MojDokr.Sifra_prim, wOrgaKasa, wFixCena, wImeArt, True, True) Then
                                If wFixCena > 0 Then
                                    wCena = wFixCena
                                End If
                            End If
                        End If
                        ' The filled part becomes a copy of the item with the same price as both
                        ' document and warehouse price. Its name is prefixed with the article name
                        ' when the item already has STImeMat.
                        wJ = wJ + 1
                        ReDim Preserve acNovS1(wJ)
                        acNovS1(wJ) = bVoForma.MojDokr.Stavki(wI)
                        With acNovS1(wJ)
                            .STDokCena = wCena
                            .STMagCena = wCena
                            .STKolic = wNar

                            If .STImeMat.Trim <> "" Then
                                .STImeMat = wImeArt.Trim & " //" & .STImeMat.Trim
                            End If
                        End With
                    End If

                    ' The unfilled part goes to the NemaStavki rows. The active flag is normalised
                    ' to "N" or "A", with STIsporac holding the filled quantity and STNarac the
                    ' requested one.
                    If wNeRol > 0 Then
                        wAktNeakt = "A"
                        If MiniArt.Podigni(wOrgaKasa, PodigniOpcii.Postoecki, Msg1) Then
                            wAktNeakt = MiniArt.Aktiven
                            If wAktNeakt <> "N" Then wAktNeakt = "A"
                            wImeArt = MiniArt.ImeArt
                        End If

                        wL = wL + 1
                        ReDim Preserve acNovN1(wL)
                        With acNovN1(wL)
                            .STSifra_Art = wOrgaKasa
                            .STImeArt = wImeArt
                            .STAktNeakt = wAktNeakt
                            .STImeMat = bVoForma.MojDokr.Stavki(wI).STImeMat
                            .STIsporac = wNar
                            .STNarac = wIsp
                        End With
                    End If
                End If
            End If
        Next

        bVoForma.MojDokr.Stavki = acNovS1

        ' wL also counts rows carried over from acNerealStari, so NemaStavki is cleared only when
        ' there are neither old nor new unfilled rows. OdNarID is still set below whenever any
        ' ArtOdNar entry was made.
        If acNovN1 Is Nothing OrElse wL < 0 Then
            bVoForma.MojDokr.NemaStavki = Nothing
            bVoForma.MojDokr.OdNarID = 0
        Else
            bVoForma.MojDokr.NemaStavki = acNovN1
            bVoForma.MojDokr.OdNarID = wOdNarId
        End If

        If wIspIP >= 0 Then
            bVoForma.MojDokr.OdNarID = wOdNarId
        End If
    End Sub

    ''' <summary>
    ''' Splits the absolute requested quantity wKolic against the available wSost. With nothing
    ''' available, everything is unfilled; with nothing requested, both parts are 0. The filled part
    ''' is then rounded to multiples of wImaKomerc when that is positive.
    ''' </summary>
    Private Sub Obr_O_Nar(ByVal wSost As Decimal, ByVal wKolic As Decimal, ByVal wImaKomerc As Decimal, _
                  ByRef wNaracanaKol As Decimal, ByRef wNemaKol As Decimal)
        Dim wPom, wNar, wRolK As Decimal

        wKolic = Math.Abs(wKolic)

        If wSost <= 0 Then
            wNaracanaKol = 0
            wNemaKol = wKolic
            Exit Sub
        End If

        If wKolic <= 0 Then
            wNaracanaKol = 0
            wNemaKol = 0
            Exit Sub
        End If

        If wSost >= wKolic Then
            wNar = wKolic
            wNemaKol = 0
        Else
            wNar = wSost
            wNemaKol = wKolic - wSost
        End If

        wRolK = wImaKomerc

        If wRolK > 0 Then
            ' Math.Round on Decimal rounds halves to even, so 2.5 becomes 2.
            wPom = Math.Round(wNar / wRolK, 0)
            ' Example: available 50, requested 5, unit 12: 5/12 rounds to 0, and since 50 > 12 a
            ' full unit of 12 is filled and the unfilled part becomes 0.
            If wPom < 1 Then
                If wSost > wRolK Then
                    wNar = wRolK
                    wNemaKol = 0
                End If
            Else
                wNar = wPom * wRolK
                ' Example: available 20, requested 30, unit 12: filled 20 and unfilled 10. 20/12
                ' rounds to 2, giving 24 > 20, so one unit is dropped and 12 is filled while the
                ' unfilled part stays 10.
                If wNar > wSost Then
                    wPom = wPom - 1
                    If wPom = 0 Then
                        wNar = wSost
                    Else
                        wNar = wPom * wRolK
                    End If
                End If
            End If
        End If

        wNaracanaKol = wNar
    End Sub

    ''' <summary>
    ''' Runs only for Sifra_Za "1"; grid rows are 1-based. A row's discount is set to "0" when the
    ''' article's subgroup is listed in acRabatNePodgr, or when the article's RabatDali is "N".
    ''' bForsUcesKom "D" blocks both resets, and RabatForsKomb "N" blocks the second.
    ''' </summary>
    Public Sub PostaviRabatPaziPodgr()
        If bVoForma.MojDokr.Sifra_Za <> "1" Then Return

        Dim Msg1 As Greski
        For j As Integer = 1 To MojList.BrojNaRedici
            Dim wSif As String = MojList.Pole("sifra_art", j).Trim
            If wSif <> "" Then
                Dim MiniArt1 As BazaArtikl = New BazaArtikl
                If MiniArt1.Podigni(wSif, PodigniOpcii.Postoecki, Msg1) Then
                    If Array.IndexOf(bVoForma.acRabatNePodgr, MiniArt1.Sifra_podg) >= 0 AndAlso _
                                                                bVoForma.bForsUcesKom <> "D" Then
                        MojList.Stavi("rabat", j, "0")
                    End If

                    If MiniArt1.RabatDali = "N" AndAlso bVoForma.bForsUcesKom <> "D" _
                                        AndAlso bVoForma.RabatForsKomb <> "N" Then
                        MojList.Stavi("rabat", j, "0")
                    End If
                End If
            End If
        Next
    End Sub

End Class
