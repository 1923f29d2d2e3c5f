' Validates and collects the lines of a foreign-currency invoice form before it is saved, and
' keeps the invoice object in step with header fields as the user leaves them. DrugoProveriAkc
' runs ProveriStavki, which turns the grid rows into the item array, fills local-currency prices,
' applies subgroup or planned prices and stores the array, warehouse lines and currency total on
' MojDevFra. Only after that can PresmKoleti total packages and weights from the stored items. The
' Validated handlers copy each header field into MojDevFra, and some pull related data such as the
' exchange rate or customer objects. ZemiOdMagStavr fills an empty grid from the summed warehouse
' lines of the linked document when an invoice loaded from the database has a listed document
' type.
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Imports WTrgP.Konv
Imports WTrgP.BazaDevFra
Imports WTrgP.BazaMagStavr
Partial Public Class MaskDevFra
    Inherits WTrgP.MaskOpst
    ''' <summary>
    ''' Runs the save-time checks in a fixed order. The item result is kept in bRez and returned at
    ''' the end, so a failed item check still lets the division, negative-stock and sales-rep checks
    ''' run, and any of those can return False first.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim bRez As Boolean
        Dim sDaliSoIstaDiv As String

        bRez = ProveriStavki()

        ' When divisions are in use, the items must pass IstaDivizija, and the division code it
        ' gives back is written to the invoice.
        If DaliDivizii = "D" Then
            If IstaDivizija(sDaliSoIstaDiv) = False Then
                Return False
            End If
            Me.MojDevFra.Sifra_Div = sDaliSoIstaDiv
        End If

        If bRez = True Then
            ' Recalculating packages and weights is offered only after a successful item check,
            ' because PresmKoleti reads MojDevFra.MatDevFraStavki, which ProveriStavki assigns
            ' only when it succeeds.
            If Msg.Norrelor("presm-kol-tez", DaNe.Ne, True) Then
                PresmKoleti()
            End If
        End If
        ' The service flag is rewritten on every check: "D" when SiteUsluzni holds and "N"
        ' otherwise.
        Dim sUsluzna As String = "N"
        If Me.SiteUsluzni Then
            sUsluzna = "D"
        End If
        Me.MojDevFra.Usluzna = sUsluzna

        ' With negative-stock enforcement on, the linked document's PreduprNeg decides the
        ' outcome. With "D", a failed check asks the user and continues on confirmation. With "Z",
        ' a failed check returns False without asking. Any other value skips the check.
        If TekParam.ZabrMinusFors = "D" Then
            If Me.MojDevFra.BazaDokrVrzana.PreduprNeg = "D" OrElse Me.MojDevFra.BazaDokrVrzana.PreduprNeg = "Z" Then
                Dim bMinus As Boolean = ProvMinusJako.ProvMinusDokr(Me.MojDevFra.BazaDokrVrzana, Me.MojDevFra.SostObj = SostDataObj.DefiniranNov, False, True)
                If bMinus = False AndAlso Me.MojDevFra.BazaDokrVrzana.PreduprNeg = "D" AndAlso Msg.Norrelor("prodolzi", DaNe.Ne, True) Then
                    bMinus = True
                End If
                If bMinus = False Then
                    Return False
                End If
            End If
        End If

        ' These settings require a sales representative, so a code that converts to zero or less,
        ' such as an empty field, stops the save.
        If bForsKomerc = "D" OrElse bForsKomerc = "I" OrElse DivOdPatZaAzur = "M" Then
            If TxtVoInt(Me.MojDevFra.Sifra_Pat) <= 0 Then
                Msg.Por("nevnkom")
                Return False
            End If
        End If

        Return bRez

    End Function
    ''' <summary>
    ''' Totals packages, net weight, gross weight and pallets over the stored items, shows them in
    ''' the text boxes and writes them to the invoice. An item whose article cannot be loaded adds
    ''' only its pallets.
    ''' </summary>
    Private Sub PresmKoleti()
        Dim iRedica, iRedicaU, iI As Integer
        Dim MatStavki() As DevFraStavki = MojDevFra.MatDevFraStavki
        Dim decKoleti, decImaKomerc, decBruto, decPaleti As Decimal
        Dim decNeto As Decimal = 0
        decKoleti = 0
        decBruto = 0

        Dim bArt As BazaArtikl
        If MatStavki Is Nothing = False Then
            iRedica = VB.UBound(MatStavki)
            For iRedicaU = 0 To iRedica
                iI = iRedicaU

                bArt = New BazaArtikl
                Dim bArtG1 As Greski
                If bArt.Podigni(MatStavki(iI).StSifra_Art, PodigniOpcii.Postoecki, bArtG1) = True Then
                    decImaKomerc = bArt.Imakomerc
                    ' Whole packages per item are rounded down: 25 units with Imakomerc 12 give
                    ' Floor(2.08) = 2. A zero Imakomerc adds nothing, which also avoids dividing
                    ' by zero.
                    If decImaKomerc <> 0 Then decKoleti = decKoleti + CDec(Math.Floor(CDbl(MatStavki(iI).StKolic / decImaKomerc)))
                    If bArt.Tezina <> 0 Then
                        ' Weight per unit is divided by 1000, and each item is rounded to two
                        ' decimals before it is added: 25 units at 500 give 12.5.
                        decNeto += CDec(Math.Round(CSng(MatStavki(iI).StKolic) * bArt.Tezina / 1000, 2))
                    End If

                    If (bArt.BrutoTezina <> 0) Then
                        decBruto += CDec(Math.Round((MatStavki(iI).StKolic * bArt.BrutoTezina) / 1000, 2))
                    End If

                End If
                decPaleti = decPaleti + MatStavki(iI).StPaleti
            Next iRedicaU
        End If

        With Me.MojDevFra
            Me.txtKoleti.Text = decKoleti.ToString
            ' Gross weight is written to the object in every case but is not shown in the text box
            ' under the MZT special masks.
            If TekParam.PosebniMaski <> PosebniMaskiMozni.MZT Then Me.txtBruto.Text = decBruto.ToString
            Me.txtNeto.Text = decNeto.ToString
            .Koleti = decKoleti
            .Bruto = decBruto
            .Neto = decNeto
            ' Pallets overwrite the invoice value only when pallets are enabled.
            If Me.bDaliPaleti = "D" Then .Paleti = decPaleti

        End With
    End Sub
    ''' <summary>
    ''' Sets each item's local price to its currency price times the invoice rate, so 10 at rate
    ''' 61.5 gives 615. The array is changed in place, so the caller sees the result.
    ''' </summary>
    Private Sub PresmDenCeni(ByVal MatDevFraStav() As DevFraStavki)
        Dim iRedicaU, iI, iRedica As Integer
        Dim v_DevFraStavki() As WTrgP.DevFraStavki
        v_DevFraStavki = MatDevFraStav
        If v_DevFraStavki Is Nothing Then Exit Sub
        iRedica = VB.UBound(v_DevFraStavki)
        For iRedicaU = 0 To iRedica
            iI = iRedicaU
            v_DevFraStavki(iI).StDenCena = v_DevFraStavki(iI).StDevCena * MojDevFra.Kurs
        Next iRedicaU
    End Sub
    ''' <summary>
    ''' Rebuilds the MatStavki field from grid rows 1 to BrojNaRedici and, on success, stores it on
    ''' MojDevFra. It returns False only when subgroup or planned prices fail, and in that case
    ''' MojDevFra keeps its earlier items.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim i, iRedica As Integer
        Dim iStavkaArtID, iRbr, iStPostoi As Integer
        Dim MagStReds() As BazaMagStavr.MagStavrStav
        Dim bRekordPostoi As Boolean = False
        Dim sLot, sBoja, sVel, sSifraArt As String
        Dim bPostoiArtikl As Boolean
        Dim decPom As Decimal
        iRedica = lstStavki.BrojNaRedici
        ' MagStReds is sized to the row count so that every row could yield a warehouse line; it
        ' is trimmed after the loop.
        ReDim MagStReds(iRedica)
        ' With DaliPelveLin set to "D", rows with a colour or size become warehouse lines with a
        ' generated lot and are merged into one item per article. Rows without colour or size
        ' always get an item of their own.
        If TekParam.DaliPelveLin = "D" Then
            '###########################################################################
            bPostoiArtikl = False
            ReDim MatStavki(iRedica)
            iStavkaArtID = -1
            iRbr = -1
            For i = 0 To iRedica - 1
                sSifraArt = lstStavki.Pole("sifart", i + 1).Trim
                decPom = TxtVoDec(lstStavki.Pole("kolic", i + 1))
                sBoja = lstStavki.Pole("boja", i + 1)
                sVel = lstStavki.Pole("vel", i + 1)

                ' In this branch, rows with no article or a zero quantity are skipped entirely.
                If (sSifraArt <> "" AndAlso decPom <> 0) Then

                    If sBoja <> "" OrElse sVel <> "" Then
                        sLot = BazaMagStavr.GenerirajLot(sSifraArt, sBoja, sVel)
                        iRbr += 1
                        ' STRbr is 1-based, while iRbr is the 0-based index.
                        MagStReds(iRbr).STRbr = iRbr + 1
                        MagStReds(iRbr).STVlIzl = "I"
                        MagStReds(iRbr).Sifra_Art = sSifraArt
                        MagStReds(iRbr).Kolic = decPom
                        MagStReds(iRbr).Paketi = 1
                        MagStReds(iRbr).SpecOzn = sLot
                        MagStReds(iRbr).LotBr = sLot
                        MagStReds(iRbr).Lokacija = ""
                        MagStReds(iRbr).SifraKatPak = "1"
                        MagStReds(iRbr).SifraKatStatus = "1"
                        MagStReds(iRbr).RokRed = ""
                        MagStReds(iRbr).WHMSys = ""
                    End If

                    'Proveruvam dali ovoj sifrart vo devstav vo lista postoi.
                    bRekordPostoi = False
                    ' Merging searches the whole array for the same article. Only rows with a
                    ' colour or size are merged, so a plain row that repeats an article still adds
                    ' a new item.
                    If (sBoja <> "" OrElse sVel <> "") Then
                        For iStPostoi = 0 To iRedica
                            If (Me.MatStavki(iStPostoi).StSifra_Art = sSifraArt) Then
                                bRekordPostoi = True
                                Exit For
                            End If
                        Next
                    End If

                    ' A new item starts with zero quantity, pallets and alternate quantity. The
                    ' shared additions below then give it this row's values, the same path used
                    ' when adding to an item that was found.
                    If bRekordPostoi = False Then
                        iStavkaArtID += 1
                        iStPostoi = iStavkaArtID

                        MatStavki(iStavkaArtID).StSifra_Art = sSifraArt
                        MatStavki(iStavkaArtID).StKolic = 0
                        MatStavki(iStavkaArtID).StDevCena = TxtVoDec(lstStavki.Pole("devcena", i + 1))
                        If PovRabatiVoGrid = "2" AndAlso rabati3 = "3" Then
                            MatStavki(iStavkaArtID).STUcesOsn = TxtVoDec(lstStavki.Pole("uces", i + 1))
                            MatStavki(iStavkaArtID).STUcesDod = TxtVoDec(lstStavki.Pole("ucesdod", i + 1))
                            ' The two discounts compound rather than add: 10 and 5 give (1 - 0.9 *
                            ' 0.95) * 100 = 14.5.
                            MatStavki(iStavkaArtID).StUces = (1 - (1 - MatStavki(iStavkaArtID).STUcesOsn / 100) * (1 - MatStavki(iStavkaArtID).STUcesDod / 100)) * 100
                        Else
                            MatStavki(iStavkaArtID).StUces = TxtVoDec(lstStavki.Pole("uces", i + 1))
                        End If
                        MatStavki(iStavkaArtID).StCenaIznos = "N"
                        MatStavki(iStavkaArtID).StPTar = lstStavki.Pole("ptar", i + 1)
                        ' The tax base is taken only when prices include tax; otherwise it is
                        ' zero.
                        If chkSoDanok.Checked = True Then
                            MatStavki(iStavkaArtID).StPOsn = TxtVoDec(lstStavki.Pole("posn", i + 1))
                        Else
                            MatStavki(iStavkaArtID).StPOsn = 0
                        End If
                        MatStavki(iStavkaArtID).StDenCena = 0
                        MatStavki(iStavkaArtID).StMagCena = TxtVoDec(lstStavki.Pole("pcena", i + 1))
                        MatStavki(iStavkaArtID).StPaleti = 0
                        MatStavki(iStavkaArtID).StAltKolic = 0
                        MatStavki(iStavkaArtID).STImeMat = lstStavki.Pole("imemat", i + 1)
                        MatStavki(iStavkaArtID).STKontrSer = lstStavki.Pole("kontrser", i + 1)
                        MatStavki(iStavkaArtID).StDobav = ""
                        If TxtVoInt(lstStavki.Pole("dobav", i + 1)) > 0 Then
                            MatStavki(iStavkaArtID).StDobav = lstStavki.Pole("dobav", i + 1)
                        End If
                    End If

                    MatStavki(iStPostoi).StKolic += decPom
                    MatStavki(iStPostoi).StPaleti += TxtVoDec(lstStavki.Pole("paleti", i + 1))
                    MatStavki(iStPostoi).StAltKolic += TxtVoDec(lstStavki.Pole("altkolic", i + 1))

                    If (sBoja <> "" Or sVel <> "") Then
                        ' Lokacija holds the 1-based position of the item this warehouse line
                        ' belongs to, which links the two arrays.
                        MagStReds(iRbr).Lokacija = (iStPostoi + 1).ToString()
                    End If
                    ' For merged rows, these two fields take the values of the last row for the
                    ' article.
                    MatStavki(iStPostoi).SDaliVoIzjava = lstStavki.Pole("dalivoizjava", i + 1)
                    MatStavki(iStPostoi).STEdmSto = lstStavki.Pole("edmsto", i + 1)

                End If

            Next i
            ' Trimming to an upper bound of -1 leaves an empty array when no row qualified, for
            ' both arrays.
            ReDim Preserve MatStavki(iStavkaArtID)
            ReDim Preserve MagStReds(iRbr)

            If iRbr > -1 Then bPostoiArtikl = True

            '############################################################################

        Else
            ' Without lot handling, each row with an article becomes its own item in grid order,
            ' even with a zero quantity. The array stays empty when the grid has no rows or only
            ' blank ones.
            ReDim MatStavki(-1)
            If iRedica > 0 Then
                ReDim MatStavki(iRedica)
                Dim iPoz As Integer
                iRbr = -1
                For i = 0 To iRedica - 1
                    If lstStavki.Pole("sifart", i + 1).Trim <> "" Then
                        iRbr = iRbr + 1
                        iPoz = iRbr
                        MatStavki(iPoz).StSifra_Art = lstStavki.Pole("sifart", i + 1).Trim
                        MatStavki(iPoz).StKolic = TxtVoDec(lstStavki.Pole("kolic", i + 1))
                        MatStavki(iPoz).StDevCena = TxtVoDec(lstStavki.Pole("devcena", i + 1))
                        If PovRabatiVoGrid = "2" AndAlso rabati3 = "3" Then
                            MatStavki(iPoz).STUcesOsn = TxtVoDec(lstStavki.Pole("uces", i + 1))
                            MatStavki(iPoz).STUcesDod = TxtVoDec(lstStavki.Pole("ucesdod", i + 1))
                            MatStavki(iPoz).StUces = (1 - (1 - MatStavki(iPoz).STUcesOsn / 100) * (1 - MatStavki(iPoz).STUcesDod / 100)) * 100
                        Else
                            MatStavki(iPoz).StUces = TxtVoDec(lstStavki.Pole("uces", i + 1))
                        End If
                        MatStavki(iPoz).StCenaIznos = "N"
                        MatStavki(iPoz).StPTar = lstStavki.Pole("ptar", i + 1)
                        If chkSoDanok.Checked = True Then
                            MatStavki(iPoz).StPOsn = TxtVoDec(lstStavki.Pole("posn", i + 1))
                        Else
                            MatStavki(iPoz).StPOsn = 0
                        End If
                        MatStavki(iPoz).StDenCena = 0
                        MatStavki(iPoz).StMagCena = TxtVoDec(lstStavki.Pole("pcena", i + 1))
                        MatStavki(iPoz).StPaleti = TxtVoDec(lstStavki.Pole("paleti", i + 1))
                        MatStavki(iPoz).STImeMat = lstStavki.Pole("imemat", i + 1)
                        MatStavki(iPoz).STKontrSer = lstStavki.Pole("kontrser", i + 1)
                        MatStavki(iPoz).StAltKolic = TxtVoDec(lstStavki.Pole("altkolic", i + 1))
                        MatStavki(iPoz).StDobav = ""
                        If TxtVoInt(lstStavki.Pole("dobav", i + 1)) > 0 Then
                            MatStavki(iPoz).StDobav = lstStavki.Pole("dobav", i + 1)
                        End If

                        MatStavki(iPoz).SDaliVoIzjava = lstStavki.Pole("dalivoizjava", i + 1)
                        MatStavki(iPoz).STEdmSto = lstStavki.Pole("edmsto", i + 1)

                    End If

                Next i
                ReDim Preserve MatStavki(iRbr)
            End If

        End If

        ' Local prices are computed from the currency prices before subgroup and planned prices
        ' are applied.
        PresmDenCeni(MatStavki)

        Dim sSifraPodGr As String
        ' When the invoice uses subgroup prices, they are applied to the items, and a failure
        ' returns before the items are stored.
        If CeniPoPodgrupiImaDevFra(sSifraPodGr) = True Then
            If StaviCeniOdPodgrupiDevFra(sSifraPodGr, MatStavki) = False Then
                Return False
            End If
        End If

        ' When the invoice asks for planned prices, they replace the warehouse price on each item.
        If MojDevFra.VleciPlanskaC = "D" Then
            If StaviPlanskiCeni(MatStavki) = False Then
                Return False
            End If
        End If

        MojDevFra.MatDevFraStavki = MatStavki

        ' Warehouse lines are attached and marked for update only in the lot branch. The other
        ' branch leaves MojDevFra.MagStavr as it was.
        If TekParam.DaliPelveLin = "D" Then
            MojDevFra.MagStavr = MagStReds
            MojDevFra.AzMagStavr = "D"
        End If
        ' PrikSumi refreshes the totals, and the currency total is then read back from lblDevVr.
        ' When the currency is the local one, that total is rounded to bZaokrSumaDokDen decimals.
        PrikSumi()
        Dim decDevVr As Decimal
        decDevVr = ObjVoDec(Me.lblDevVr.Text)
        If Me.txtSifVal.Text.Trim = bSifraDenar Then
            decDevVr = Math.Round(decDevVr, bZaokrSumaDokDen)
        End If
        MojDevFra.DevIznos = decDevVr
        Return True

    End Function
    ''' <summary>
    ''' Sets each item's warehouse price to the planned price for the org unit, article and document
    ''' date. A missing planned price reports the article and makes the result False, but the loop
    ''' goes on so that every such article is reported. An exception ends the loop and also returns
    ''' False.
    ''' </summary>
    Private Function StaviPlanskiCeni(ByVal acStavki() As DevFraStavki) As Boolean
        Dim i As Integer
        Dim myReader As SqlClient.SqlDataReader
        Dim decProcOsn As Decimal
        Dim sDaliPoCen As String
        Dim bRet As Boolean
        If acStavki Is Nothing Then Return True
        bRet = True
        Dim objCmd As New SqlClient.SqlCommand
        Try
            Dim decMagCena As Decimal
            For i = 0 To acStavki.Length - 1
                ' These values are reset for each item so one article's result cannot carry over to
                ' the next.
                decMagCena = 0 : sDaliPoCen = "N" : decProcOsn = 0
                If UnvMater.NajdiPlanskaCena(Me.txtSifOE.Text, acStavki(i).StSifra_Art, Me.txtDatDok.Value, decMagCena, sDaliPoCen) = True Then
                    ' A planned price that includes tax is reduced to net using the article's tax
                    ' rate, so 118 at 18 percent becomes 118 / 1.18 = 100. If no row is read, the
                    ' rate stays zero and the price is unchanged.
                    If sDaliPoCen = "D" Then
                        With objCmd
                            .Connection = cn
                            .CommandType = System.Data.CommandType.StoredProcedure
                            .CommandText = "sp_Pregl_Katart_Kratok"
                            ' The same command serves every item, so its parameters are cleared
                            ' before each call.
                            .Parameters.Clear()
                            .Parameters.Add(New SqlParameter("@sifra_art", acStavki(i).StSifra_Art))
                            myReader = .ExecuteReader
                            If myReader.Read Then
                                decProcOsn = ObjVoDec(myReader("procosn")) ' ja zema cenata so DDV
                            End If
                            myReader.Close()
                            decMagCena = decMagCena / (1 + decProcOsn / 100)
                        End With
                    End If

                    acStavki(i).StMagCena = decMagCena
                Else
                    bRet = False
                    Msg.Por("neplancenaart", acStavki(i).StSifra_Art.ToString)
                End If
            Next

        Catch err As Exception
            MessageBox.Show(err.Message)
            bRet = False
        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' An order number of zero is shown as "0" with an error marker, and any other value clears the
    ''' marker; the value is stored on the invoice either way.
    ''' </summary>
    Private Sub txtBrNal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles txtBrNal.Validated
        Me.MojDevFra.Broj_nal = TxtVoInt(txtBrNal.Text)
        If Me.MojDevFra.Broj_nal = 0 Then
            Me.txtBrNal.Text = "0"
            GreskaProv.SetError(txtBrNal, resTek.GetStrRob("otvorinal"))
        Else
            GreskaProv.SetError(txtBrNal, "")
        End If
    End Sub
    Private Sub txtIspratnica_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles txtIspratnica.Validated
        Me.MojDevFra.Ispratnica = Me.txtIspratnica.Text
    End Sub
    Private Sub txtECD_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles txtECD.Validated
        Me.MojDevFra.ECD = Me.txtECD.Text

    End Sub
    Private Sub txtKto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles txtKto.Validated
        Me.MojDevFra.Kto = Me.txtKto.Text
    End Sub
    Private Sub txtSifKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles txtSifKup.Validated

        ' The customer code is stored on the invoice before CistoKom and ZemiListaObj are called
        ' with it.
        Me.MojDevFra.Sifra_Kup = Me.txtSifKup.Text
        Me.CistoKom(Me.MojDevFra.Sifra_Kup)
        Me.ZemiListaObj(Me.MojDevFra.Sifra_Kup, Me.MojDevFra.Sifra_Obj)

    End Sub
    Private Sub txtDatDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles txtDatDok.Validated

        ' The due date is recalculated first. The rate is refreshed from the currency and the new
        ' date only for new documents, and a zero rate leaves the old value in the box.
        PresmDospevanje(True)
        Me.MojDevFra.Datum_dok = Me.txtDatDok.Value

        If Me.txtSifVal.Text <> "" AndAlso Me.MojDevFra.SostObj = SostDataObj.DefiniranNov Then
            Dim sSifVal As String = Me.txtSifVal.Text
            Dim dtDatum As Date = Me.txtDatDok.Value
            Dim decKurs As Decimal
            Dim decKursPom1, decKursPom2, decKursPom3 As Decimal
            decKursPom1 = 0 : decKursPom2 = 0 : decKursPom3 = 0
            decKurs = BazaKrsVaznost.DajKursZaDatum(sSifVal, dtDatum, decKursPom1, decKursPom2, decKursPom3)
            If decKurs <> 0 Then
                Me.txtKurs.Text = decKurs.ToString
            End If
        End If
    End Sub
    Private Sub txtOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles txtOpis.Validated
        Me.MojDevFra.Opis = Me.txtOpis.Text
    End Sub
    ''' <summary>
    ''' Accepts a document type only if it loads and has Dev "D", Sifra_Za "1", TipDok "1" and
    ''' Vl_Izl "I". Anything else clears both the field and the invoice's code, with a message when
    ''' the type exists but does not fit.
    ''' </summary>
    Private Sub txtSifDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles txtSifDok.Validated
        Dim bObjT As New BazaTipDok
        Dim objG As Greski
        Dim sSifraTekst As String
        sSifraTekst = Me.txtSifDok.Text.Trim
        If sSifraTekst <> "" Then
            If bObjT.Podigni(sSifraTekst, PodigniOpcii.Postoecki, objG) = False Then
                sSifraTekst = ""
            Else
                If bObjT.Dev <> "D" OrElse bObjT.Sifra_Za <> "1" OrElse bObjT.TipDok <> "1" OrElse bObjT.Vl_Izl <> "I" Then
                    Msg.Por("tipdoknesodv")
                    sSifraTekst = ""
                End If
            End If
        End If
        Me.txtSifDok.Text = sSifraTekst
        Me.MojDevFra.Sifra_dok = sSifraTekst

        ' Empty order fields take the invoice's current order code and number, and iBrNal then
        ' holds the number shown.
        If Me.txtSifNal.Text = "" Then Me.txtSifNal.Text = Me.MojDevFra.Sifra_nal
        If TxtVoInt(Me.txtBrNal.Text) < 1 Then Me.txtBrNal.Text = Me.MojDevFra.Broj_nal.ToString
        iBrNal = TxtVoInt(Me.txtBrNal.Text)
        Me.VidliviKlient()
    End Sub
    Private Sub Pole_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        ' Escape returns the grid to the article cell, calls ProbajNazadStavki and moves focus to
        ' the customer field.
        If e.KeyValue = Windows.Forms.Keys.Escape Then
            Me.lstStavki.VratiSeVoKelija("sifart")
            Me.ProbajNazadStavki()
            Me.ActiveControl = Me.txtSifKup
        End If
    End Sub
    Private Sub txtBrNal_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBrNal.KeyDown
        Dim frmBroj As MaskNalozi

        ' F11 opens the order entry form as a child of oForm. It is shown without waiting, so
        ' nothing is read back from it here.
        If e.KeyCode = Keys.F11 Then
            Dim oNaloziBaza As New BazaNalozi
            frmBroj = New MaskNalozi(oNaloziBaza, "a-vnesnal")
            frmBroj.MdiParent = oForm
            frmBroj.Show()
        End If
    End Sub
    Private Sub txtSifOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles txtSifOE.Validated
        Me.MojDevFra.Sifra_oe = Me.txtSifOE.Text

        Me.bGledajStavki = True

        ' The org unit's Rabati3 is taken only when the unit loads; otherwise the previous rabati3
        ' remains. The second discount column is editable and 55 wide only under the same
        ' condition ProveriStavki uses to compound discounts; otherwise it is read-only with width
        ' 0.
        Dim bRet As Boolean = Me.OrgEd.Podigni(Me.txtSifOE.Text, PodigniOpcii.Postoecki, Nothing)
        If bRet Then Me.rabati3 = Me.OrgEd.Rabati3
        If PovRabatiVoGrid = "2" AndAlso rabati3 = "3" Then
            Me.lstStavki.PoleSetReadOnly("ucesdod", False)
            lstStavki.PoleSetSirina("ucesdod", 55)
        Else
            Me.lstStavki.PoleSetReadOnly("ucesdod", True)
            Me.lstStavki.PoleSetSirina("ucesdod", 0)
        End If
    End Sub
    ''' <summary>
    ''' Returns the keys for the left menu entries, one of them empty.
    ''' </summary>
    Protected Overloads Overrides Function DefMeniLevo() As String()
        Return New String() {"a-pec_dev_fra", "a-ispfakt", "", _
            "a-anal_devfakt", "a-analmatdok", "a-anal_naracki"}
    End Function
    Private Sub txtBrDevF_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
           Handles txtBrDevF.Validated
        ' Entering the invoice number may pull items from the warehouse lines of the linked
        ' document.
        MojDevFra.Broj_DevF = txtBrDevF.Text.Trim
        Me.ZemiOdMagStavr()
    End Sub
    ''' <summary>
    ''' Runs only for an invoice loaded from the database whose type is in acMagStTipd, when
    ''' MagStTipdIma is set and the first grid row has no article, so a grid with items there is
    ''' left alone.
    ''' </summary>
    Private Sub ZemiOdMagStavr()
        If Me.MojDevFra.SostObj <> SostDataObj.DefiniranOdBaza Then Exit Sub
        If Me.MagStTipdIma = False Then Exit Sub
        If Array.IndexOf(acMagStTipd, Me.MojDevFra.Sifra_dok) < 0 Then Exit Sub
        If Me.ImaBaremEdenArtikl = True Then Exit Sub
        Dim DevFraStav() As DevFraStavki
        Dim objCmd As New SqlClient.SqlCommand
        Dim myReader As SqlClient.SqlDataReader
        Dim decKolic As Decimal
        Dim i, iPoz, iPoc As Integer
        ' The array grows in steps of 50: the 52nd row makes iPoz 51, above 50, so the upper bound
        ' becomes 100. After reading, it is trimmed to iPoz, which gives an empty array when no
        ' rows came back.
        iPoz = -1 : iPoc = 50
        ReDim DevFraStav(iPoc)
        Dim sSifra_Art As String
        Try
            With objCmd
                .Connection = cn
                .CommandType = System.Data.CommandType.StoredProcedure
                .CommandText = "sp_DajZbStavOdMagStavr"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@DokrID", Me.MojDevFra.BazaDokrVrzana.DokrID))
                myReader = .ExecuteReader
            End With
            ' Only the article code and quantity are set on each item before the array is passed
            ' to SitePodatMatStavki.
            While myReader.Read
                decKolic = Convert.ToDecimal(myReader("Kolic"))
                sSifra_Art = Convert.ToString(myReader("Sifra_Art"))
                iPoz += 1
                If iPoz > iPoc Then
                    iPoc += 50
                    ReDim Preserve DevFraStav(iPoc)
                End If
                i = iPoz
                DevFraStav(i).StSifra_Art = sSifra_Art
                DevFraStav(i).StKolic = decKolic
            End While
            myReader.Close()
            ReDim Preserve DevFraStav(iPoz)
            ' The items are stored on the invoice and redisplayed, and the form is then refreshed
            ' from the object. An empty account gets the first account of the document type.
            Me.SitePodatMatStavki(DevFraStav)
            Me.MojDevFra.MatDevFraStavki = DevFraStav
            Me.StavkiOdPocetok()
            Me.MojDevFra_DodeliOdObj()
            If Me.txtKto.Text.Trim = "" Then
                txtKto.Text = BazaTipDok.PrvoKonto(Me.MojDevFra.Sifra_dok)
                Me.MojDevFra.Kto = txtKto.Text
            End If


            Me.ActiveControl = txtDatDok
        Catch err As Exception
            ' Any failure is shown to the user and the reader is closed. The inner Try absorbs the error
            ' when the reader was never opened.
            MessageBox.Show(err.Message)
            Try
                myReader.Close()
            Catch errI As Exception
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Only the first grid row is checked, so a grid with a blank first row and articles below it
    ''' counts as having none.
    ''' </summary>
    Private Function ImaBaremEdenArtikl() As Boolean
        If Me.lstStavki.BrojNaRedici > 0 Then
            If Me.lstStavki.Pole("sifart", 1).Trim <> "" Then Return True
        End If
        Return False
    End Function

End Class
