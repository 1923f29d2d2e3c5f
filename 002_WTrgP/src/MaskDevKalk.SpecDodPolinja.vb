' Holds the code behind a document-entry form that looks up articles through a stored procedure
' and fills item prices, stock and factors, and that loads a stored document into the form's
' controls. SpecDodPolinja reads one article's data and writes it into the current row of
' lstStavki and the price text boxes. How it converts the price depends on chkMagSoDanok, and
' OdrediSoBezDanok sets that checkbox from the document's first item or from the organizational
' unit. OdPocetok resets the MojDevKalk object and copies it to the form through
' MojDevKalk_DodeliOdObj. That handler then decides whether the loaded document may still be
' edited, and cancels through Ponisti_Akc(True) when it may not.
Imports System.Data.SqlClient

Partial Public Class MaskDevKalk
    Inherits WTrgP.MaskOpstSoTab


    ''' <summary>
    ''' Calls SP_lanvenex_opsiren for the article and the unit code in txtSifOE, and fills the row
    ''' and text boxes only when the procedure returns 0. When DrugArtiklPaZatoaForsiraj is True,
    ''' devcena and prodcena are overwritten even if the row already has them. When it is False,
    ''' they are filled only when the row's field parses as 0.
    ''' </summary>
    Private Sub SpecDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean)
        Dim wst, dec1 As Decimal
        Dim wcen, dec2 As Object
        Dim wProc As String
        Dim bIma As Boolean
        Dim W, zal, wZaliha As Decimal
        Dim VrednZaDevPoednZat, VrednZaDevPoednZat2, VrednPogZal, proc As Decimal
        Dim wProdCen As Decimal
        wSifArt = wSifArt.Trim
        ' The code is trimmed first, so a code of only spaces also returns before any database
        ' call is made.
        If wSifArt = "" Then Exit Sub
        Dim sqlKomand As New SqlCommand
        With sqlKomand
            .CommandType = CommandType.StoredProcedure
            .CommandText = "SP_lanvenex_opsiren"
            ' ExecuteNonQuery requires the shared connection cn to be open already; this method
            ' never opens or closes it.
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
            .Parameters.Add(New SqlParameter("@sifra_oe", Konv.TxtVoInt16(txtSifOE.Text)))
            .Parameters.Add(New SqlParameter("@imeart", SqlDbType.Char, 40))
            .Parameters("@imeart").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@imeart2", SqlDbType.Char, 40))
            .Parameters("@imeart2").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@Lokacija", SqlDbType.Char, 10))
            .Parameters("@Lokacija").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@edmera", SqlDbType.Char, 5))
            .Parameters("@edmera").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@alt_ime", SqlDbType.Char, 40))
            .Parameters("@alt_ime").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@alt_ime2", SqlDbType.Char, 40))
            .Parameters("@alt_ime2").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@alt_edmera", SqlDbType.Char, 5))
            .Parameters("@alt_edmera").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@kto", SqlDbType.Char, 6))
            .Parameters("@kto").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@proc_marza", SqlDbType.Decimal))
            .Parameters("@proc_marza").Direction = ParameterDirection.Output
            ' Decimal outputs are given Scale 4 so that prices and quantities come back with four
            ' decimal places.
            .Parameters("@proc_marza").Scale = 4
            .Parameters.Add(New SqlParameter("@smatusl", SqlDbType.Char, 1))
            .Parameters("@smatusl").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@procosn", SqlDbType.Decimal))
            .Parameters("@procosn").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@vlez", SqlDbType.Decimal))
            .Parameters("@vlez").Direction = ParameterDirection.Output
            .Parameters("@vlez").Scale = 4
            .Parameters.Add(New SqlParameter("@izlez", SqlDbType.Decimal))
            .Parameters("@izlez").Direction = ParameterDirection.Output
            .Parameters("@izlez").Scale = 4
            .Parameters.Add(New SqlParameter("@cena", SqlDbType.Decimal))
            .Parameters("@cena").Direction = ParameterDirection.Output
            .Parameters("@cena").Scale = 4
            .Parameters.Add(New SqlParameter("@dogcena", SqlDbType.Decimal))
            .Parameters("@dogcena").Direction = ParameterDirection.Output
            .Parameters("@dogcena").Scale = 4
            .Parameters.Add(New SqlParameter("@malcena", SqlDbType.Decimal))
            .Parameters("@malcena").Direction = ParameterDirection.Output
            .Parameters("@malcena").Scale = 4
            .Parameters.Add(New SqlParameter("@gotcena", SqlDbType.Decimal))
            .Parameters("@gotcena").Direction = ParameterDirection.Output
            .Parameters("@gotcena").Scale = 4
            .Parameters.Add(New SqlParameter("@specena", SqlDbType.Decimal))
            .Parameters("@specena").Direction = ParameterDirection.Output
            .Parameters("@specena").Scale = 4
            .Parameters.Add(New SqlParameter("@fakturna", SqlDbType.Decimal))
            .Parameters("@fakturna").Direction = ParameterDirection.Output
            .Parameters("@fakturna").Scale = 4
            .Parameters.Add(New SqlParameter("@nabavna", SqlDbType.Decimal))
            .Parameters("@nabavna").Direction = ParameterDirection.Output
            .Parameters("@nabavna").Scale = 4
            .Parameters.Add(New SqlParameter("@nnabcena", SqlDbType.Decimal))
            .Parameters("@nnabcena").Direction = ParameterDirection.Output
            .Parameters("@nnabcena").Scale = 4
            .Parameters.Add(New SqlParameter("@sifra_tar", SqlDbType.Char, 3))
            .Parameters("@sifra_tar").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@dancena", SqlDbType.Char, 1))
            .Parameters("@dancena").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@popusmar", SqlDbType.Char, 1))
            .Parameters("@popusmar").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@sifra_podg", SqlDbType.Char, 6))
            .Parameters("@sifra_podg").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@imakomerc", SqlDbType.Int))
            .Parameters("@imakomerc").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@tezina", SqlDbType.Float))
            .Parameters("@tezina").Direction = ParameterDirection.Output
            .Parameters("@tezina").Scale = 4

            .Parameters.Add(New SqlParameter("@SpecRabat", SqlDbType.Decimal))
            .Parameters("@SpecRabat").Direction = ParameterDirection.Output
            .Parameters("@SpecRabat").Scale = 4
            .Parameters.Add(New SqlParameter("@SpecRabatOd", SqlDbType.SmallDateTime))
            .Parameters("@SpecRabatOd").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@SpecRabatDo", SqlDbType.SmallDateTime))
            .Parameters("@SpecRabatDo").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@RokKontrDali", SqlDbType.Char, 1))
            .Parameters("@RokKontrDali").Direction = ParameterDirection.Output

            ' The procedure's return value is read through this parameter; only 0 counts as
            ' "article found", and any other value leaves every control untouched.
            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

            .ExecuteNonQuery()
            If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                bIma = True
                wProc = Convert.ToString(sqlKomand.Parameters("@dancena").Value)
                bTekRokKontrDali = Konv.ObjVoStr(sqlKomand.Parameters("@RokKontrDali").Value).Trim
                With lstStavki
                    Dim wEdmEd As String
                    wEdmEd = Convert.ToString(sqlKomand.Parameters("@edmera").Value)
                    txtEdM.Text = wEdmEd
                    bTekTezina = Konv.ObjVoDec(sqlKomand.Parameters("@tezina").Value)
                    ' bTekFaktor starts as @imakomerc, and bTekKomerc keeps that raw value even
                    ' after bTekFaktor is changed below.
                    bTekFaktor = Konv.ObjVoDec(sqlKomand.Parameters("@imakomerc").Value)
                    bTekKomerc = bTekFaktor
                    ' For weight-based units the factor becomes weight times count over 1000. For
                    ' example, tezina 250, imakomerc 12, KomercMnoziNeto "D" and unit "KG" give
                    ' 250*12/1000 = 3. The unit test ignores case, so "kg" also matches.
                    If bTekTezina > 0 AndAlso bTekKomerc > 0 AndAlso KomercMnoziNeto = "D" AndAlso _
                       wEdmEd.ToUpper.StartsWith("KG") Then
                        bTekFaktor = bTekTezina * bTekKomerc / 1000
                    End If
                    ' If the factor is still 0, for example because imakomerc is 0 and tezina is
                    ' 0.5, the factor falls back to the weight itself (0.5). This happens unless
                    ' PakuvOpc is "K" or MnoziPakuvTez is "N".
                    If bTekFaktor = 0 AndAlso PakuvOpc <> "K" AndAlso MnoziPakuvTez <> "N" Then
                        bTekFaktor = bTekTezina
                    End If
                    If TekParam.KonvZelezo = "D" Then
                        rtnZelez.CeniDaj(wSifArt, bTekZelPellelor, Konv.ObjVoDec(sqlKomand.Parameters("@procosn").Value))
                    End If
                    If TekParam.Kgr_AltKolic = "P" Then
                        rtnZelez.KoefDaj(wSifArt, bTekKoefArt)
                    End If
                    wcen = sqlKomand.Parameters("@cena").Value
                    ' A NULL price is treated as 0, so the converted price and the shown sale
                    ' price both become 0.
                    If IsDBNull(wcen) Then wcen = 0
                    wst = Convert.ToDecimal(wcen)
                    ' Tax is added or removed only when @dancena disagrees with the checkbox. For
                    ' example, cena 118 with procosn 18 and @dancena "D" gives 118/(1+18/100) =
                    ' 100 when the box is unchecked. With "N" and the box checked, 100 becomes
                    ' 118. Any other combination keeps the price as returned.
                    If wProc = "D" AndAlso chkMagSoDanok.CheckState = System.Windows.Forms.CheckState.Unchecked Then
                        dec1 = Convert.ToDecimal(sqlKomand.Parameters("@procosn").Value)
                        wst = wst / (1 + dec1 / 100)
                    ElseIf wProc = "N" AndAlso chkMagSoDanok.CheckState = System.Windows.Forms.CheckState.Checked Then
                        dec1 = Convert.ToDecimal(sqlKomand.Parameters("@procosn").Value)
                        wst = wst * (1 + dec1 / 100)
                    End If
                    ' The converted price is stored in the row's tekcena field, formatted with
                    ' bPCenaFormat.
                    .Stavi("tekcena", Convert.ToDecimal(wst).ToString(bPCenaFormat))

                    If TekParam.DM5 = "D" Then
                        ' Only W and proc from this call are used below, and only in the DM5
                        ' branch, so W stays 0 when DM5 is not "D" without ever being shown.
                        NajdiDevCenaUcesProdCena(wSifArt, W, VrednZaDevPoednZat, VrednPogZal, proc)
                    End If
                    ' The sources are tried in a fixed order: the DM5 lookup, then the fixed price
                    ' selected by bPredvidenaCena, then the last import price. If none applies,
                    ' txtDevCena keeps its current text.
                    If DrugArtiklPaZatoaForsiraj OrElse Konv.TxtVoDec(lstStavki.Pole("devcena")) = 0 Then
                        If TekParam.DM5 = "D" Then
                            txtDevCena.Text = W.ToString(bPCenaFormat)
                            txtCarProc.Text = proc.ToString("0.##")
                        ElseIf bPredvidenaCena <> UnvMater.FiksniCeni.Nikoja Then
                            Call UnvMater.PresmFixCena(VrednZaDevPoednZat2, sqlKomand, txtSifOE.Text, wSifArt, bPredvidenaCena, False)
                            txtDevCena.Text = VrednZaDevPoednZat2.ToString(bPCenaFormat)
                        ElseIf DevKalkPoslNab = "D" OrElse DevKalkPoslNab = "P" OrElse DevKalkPoslNab = "2" Then
                            zal = UnvMater.NajdiPoslUvozCena(wSifArt)
                            txtDevCena.Text = zal.ToString(bPCenaFormat)
                        End If
                    End If
                    ' The sale price comes from the fixed-price setting when one is chosen. Its
                    ' last argument is True only when DevKalkProdCFixSoDan is "D". Otherwise the
                    ' field gets the tax-adjusted price wst computed above.
                    If DrugArtiklPaZatoaForsiraj OrElse Konv.TxtVoDec(lstStavki.Pole("prodcena")) = 0 Then
                        If bPredvidenaCenaM <> UnvMater.FiksniCeni.Nikoja Then
                            If DevKalkProdCFixSoDan = "D" Then
                                Call UnvMater.PresmFixCena(wProdCen, sqlKomand, txtSifOE.Text, wSifArt, bPredvidenaCenaM, True)
                            Else
                                Call UnvMater.PresmFixCena(wProdCen, sqlKomand, txtSifOE.Text, wSifArt, bPredvidenaCenaM, False)
                            End If
                            txtProdCena.Text = wProdCen.ToString(bPCenaFormat)
                        Else
                            txtProdCena.Text = wst.ToString(bPCenaFormat)
                        End If
                    End If

                    ' Stock is input minus output, with NULLs read as 0. For example, vlez 150 and
                    ' izlez 40 give 110 in the row's zaliha field.
                    wcen = sqlKomand.Parameters("@vlez").Value
                    If IsDBNull(wcen) Then wcen = 0
                    dec2 = sqlKomand.Parameters("@izlez").Value
                    If IsDBNull(dec2) Then dec2 = 0
                    ' The remembered prices are parsed back from the text boxes, so they hold the
                    ' formatted values even when those boxes were not changed above.
                    bBeseCena = Konv.TxtVoDec(txtDevCena.Text)
                    bBesePCena = Konv.TxtVoDec(txtProdCena.Text)
                    wZaliha = Convert.ToDecimal(wcen) - Convert.ToDecimal(dec2)
                    .Stavi("zaliha", wZaliha.ToString(bKolicFormat))
                End With
                ' The item totals are refreshed only after the row has its new price and stock.
                Call PrikSumaStav()
            Else
                bIma = False
            End If
        End With
    End Sub
    ''' <summary>
    ''' Besides making the key fields editable, this rotates three controls' positions, so the order
    ''' of the assignments matters. ww saves txtNeFaktD2's old Left before it moves.
    ''' txtNeFaktD1.Left is read before it is changed, and lblNeFaktD1.Left before the label moves.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Call ForsirajNajlevo()
        Me.ActiveControl = txtSifOE
        txtSifArt.MozeReadOnly = False
        txtKolic.MozeReadOnly = False
        txtDevCena.MozeReadOnly = False
        txtUces.MozeReadOnly = False

        Dim ww As Integer
        With txtNeFaktD2
            ww = .Left
            .Left = txtNeFaktD1.Left
        End With
        With txtNeFaktD1
            .Left = lblNeFaktD1.Left + 10
        End With
        With lblNeFaktD1
            .Left = ww
        End With
        ' After the rotation txtNeFaktD1 sits next to the label's old spot, and BringToFront keeps
        ' it drawn above any control it overlaps.
        txtNeFaktD1.BringToFront()

        lblKurs.TextAlign = ContentAlignment.BottomRight
        lblBrDok.TextAlign = ContentAlignment.BottomRight
        lblBrNal.TextAlign = ContentAlignment.BottomRight
        lblKasa.TextAlign = ContentAlignment.BottomRight
        txtBrDok.Enabled = False
        If BezNalMat = "D" Then
            txtBrNal.TabStop = False
        End If

        MagStTipd = TekParam.ZemiStr("MagSt_so_tipd")
        ' String.Split returns at least one element, so the IIf below always yields True. The next
        ' check then turns the flag off when the setting splits to a single empty element. A value
        ' such as "A,B" keeps it True.
        acMagStTipd = MagStTipd.Split(New [Char]() {","c})
        MagStTipdIma = Convert.ToBoolean(IIf(Not ((Not acMagStTipd Is Nothing) AndAlso (UBound(acMagStTipd, 1) >= 0)), False, True))

        If Not acMagStTipd Is Nothing AndAlso acMagStTipd.Length = 1 AndAlso acMagStTipd(0) = "" Then MagStTipdIma = False
    End Sub
    ''' <summary>
    ''' This clears the listing-mode flag before copying the object, so the lock checks in
    ''' MojDevKalk_DodeliOdObj always apply after a reset.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        VoModZaListanje = False
        MojDevKalk.Odnovo()
        bPrevzOdNar = False
        ' The handler is called directly so that the form shows the reset object without depending
        ' on the event.
        MojDevKalk_DodeliOdObj()

        bBeseRabatGlava = 0
        MojTabCel.SelectedIndex = 0
        If txtSifOE.Visible = True And txtSifOE.Enabled = True Then
            Me.ActiveControl = txtSifOE
        End If
        iZnak = 1
        txtSifDok.ReadOnly = False
        txtBrDok.Enabled = False
    End Sub
    ''' <summary>
    ''' Copies every header field of MojDevKalk into the form. It then loads items and names and
    ''' sets the tax mode, and finally refuses editing for documents that are posted, transferred,
    ''' in a blocked state or too old.
    ''' </summary>
    Private Sub MojDevKalk_DodeliOdObj() Handles MojDevKalk.DodeliOdObj
        With MojDevKalk
            txtSifOE.Text = .Sifra_oe
            txtBrKalk.Text = .Broj_kalk
            txtStorno.Text = .Storno
            txtDatDok.Value = .Datum_dok
            txtECD.Text = .ECD
            txtOpis.Text = .Opis
            txtSifVal.Text = .KojaVal
            lblImeVal.Text = BazaValuti.DajIme(.KojaVal)
            txtKurs.Text = Convert.ToString(.Kurs)
            txtNeFaktTr.Text = Convert.ToString(.NeFaktTros)
            txtNeFaktD1.Text = Convert.ToString(.NeFaktDanok1)
            txtNeFaktD2.Text = Convert.ToString(.NeFaktDanok2)
            txtDodDanok1.Text = Convert.ToString(.Danok1Opc)
            txtDodDanok2.Text = Convert.ToString(.Danok2Opc)
            txtPrelevman.Text = .PrelevmanDod.ToString
            txtPrevoz.Text = .PrevozDod.ToString
            txtOsiguruv.Text = .OsiguruvDod.ToString
            txtSpedicija.Text = .SpedicijaDod.ToString
            txtBProvizija.Text = .BProvizijaDod.ToString
            txtCarina.Text = .CarinaDod.ToString
            txtDrugo.Text = .DrugoDod.ToString
            txtPrevozPoTez.Text = .PrevozPoTez

            txtAkciza.Text = .Akciza.ToString

            txtSifDok.Text = .Sifra_dok
            txtBrDok.Text = .Broj_dok
            txtSifNal.Text = .Sifra_nal
            txtBrNal.Text = .Broj_nal.ToString
            txtKasa.Text = .Kasa.ToString

            ' A document loaded from the database with a document code gets a read-only code box.
            ' Without a code, the box stays editable.
            If .SostObj = SostDataObj.DefiniranOdBaza Then
                If txtSifDok.Text <> "" Then
                    txtSifDok.ReadOnly = True
                Else
                    txtSifDok.ReadOnly = False
                End If
            End If
            txtBrDok.Enabled = False
            ' A new document takes its document number from the calculation number and writes it
            ' back to the object.
            If .SostObj = SostDataObj.DefiniranNov Then
                txtBrDok.Text = txtBrKalk.Text
                MojDevKalk.Broj_dok = txtBrDok.Text
            End If
            Call SetPoslOeDokBroj()
        End With
        Call DodeliMatStavki()
        Call DodeliNaim()
        Call DodeliNaimSt(True)

        ' Runs after DodeliMatStavki because it reads the first item of MatDevStavki.
        Call OdrediSoBezDanok()

        If Not MojDevKalk.SostObj = SostDataObj.Nedefiniran Then Call PredvCeniVidi()

        ' The first two cases, VoGLK "D" and an existing Broj_nal, apply only outside listing mode
        ' and do not exit. The date, confirmation and margin steps below still run for them. The
        ' Prenesen and SMST cases return immediately.
        If MojDevKalk.VoGLK = "D" AndAlso Not VoModZaListanje Then
            Call Msg.Por("prokdokGLKnemen")
            Call Ponisti_Akc(True)
        ElseIf MojDevKalk.Broj_nal > 0 AndAlso Not VoModZaListanje Then
            Call Msg.Por("prokdokGLKnemen")
            Call Ponisti_Akc(True)
        ElseIf MojDevKalk.Prenesen = "D" Then
            Call Msg.Por("prendoknemen")
            Call Ponisti_Akc(True)
            Exit Sub
        ElseIf MojDevKalk.SMST = "L" OrElse MojDevKalk.SMST = "D" OrElse MojDevKalk.SMST = "T" Then
            Call Msg.Kazi("smstdoknemen")
            Call Ponisti_Akc(True)
            Exit Sub
        End If

        If MojDevKalk.SostObj = SostDataObj.DefiniranOdBaza Then
            ' An empty or "N" setting disables the age check. Otherwise the setting is a day count
            ' made negative. For example, "3" with a server date of day 10 sets the cutoff at day
            ' 7, and a document dated before day 7 is refused. Datum_Vnes is compared when
            ' IzmSamoDDDatVnes is "D", and Datum_dok otherwise.
            If Not TekParam.IzmSamoNaDenesniDok = "" AndAlso Not TekParam.IzmSamoNaDenesniDok = "N" Then
                Dim WDen As Date
                WDen = TekParam.ZemiDenesenDatumOdServer()
                Dim iBroDen As Integer
                iBroDen = Konv.TxtVoInt(TekParam.IzmSamoNaDenesniDok) * -1
                If TekParam.IzmSamoDDDatVnes = "D" Then
                    If MojDevKalk.Datum_Vnes < WDen.AddDays(iBroDen) Then
                        Call Msg.Por("nemozeizmstdok")
                        Call Ponisti_Akc(True)
                        Exit Sub
                    End If
                ElseIf MojDevKalk.Datum_dok < WDen.AddDays(iBroDen) Then
                    Call Msg.Por("nemozeizmstdok")
                    Call Ponisti_Akc(True)
                    Exit Sub
                End If
            End If
            ' When the warning option is on, a loaded document is cancelled unless the user
            ' confirms the change.
            If Not VoModZaListanje AndAlso TekParam.IzmMatPredupredi Then
                If Not MaskOpst.DaliDaProdolziSoIzm() Then
                    Call Ponisti_Akc(True)
                    Exit Sub
                End If
            End If
            ' The margin display is recalculated in this order: totals, own sum, margins, then
            ' colour. A document not loaded from the database just gets an empty own sum with its
            ' colour reset.
            If MarzaRedDali = "D" Then
                Call PrikSumi()
                Call OdrediMojaSuma()
                Call ReKalkMarzi()
                Call BojaMojaSuma()
            End If
        Else
            If MarzaRedDali = "D" Then
                txtMojaSuma.Text = ""
                Call BojaMojaSuma()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Does nothing for an undefined object. A loaded document with items follows its first item's
    ''' StDanProdCena when that is "D" or "N". New documents, empty item lists and any other value
    ''' fall back to the organizational unit's setting.
    ''' </summary>
    Private Sub OdrediSoBezDanok()
        If MojDevKalk.SostObj = SostDataObj.Nedefiniran Then Exit Sub
        Dim wPnewt As String
        If MojDevKalk.SostObj = SostDataObj.DefiniranOdBaza Then
            If UBound(MojDevKalk.MatDevStavki) >= 0 Then
                wPnewt = MojDevKalk.MatDevStavki(0).StDanProdCena
                If wPnewt = "D" Then
                    chkMagSoDanok.CheckState = System.Windows.Forms.CheckState.Checked
                    Exit Sub
                ElseIf wPnewt = "N" Then
                    chkMagSoDanok.CheckState = System.Windows.Forms.CheckState.Unchecked
                    Exit Sub
                End If
            End If
        End If
        Call OdrediSoBezDanSporedOrg()
    End Sub
    ''' <summary>
    ''' Loads the organizational unit named in txtSifOE. If it is not found, or its CeniSoDanok is
    ''' neither "D" nor "N", the checkbox keeps its current state.
    ''' </summary>
    Private Sub OdrediSoBezDanSporedOrg()
        Dim WOrgE As New BazaOrgEd
        With WOrgE
            If .Podigni(txtSifOE.Text, PodigniOpcii.Postoecki, Nothing) Then
                If .CeniSoDanok = "D" Then
                    chkMagSoDanok.CheckState = System.Windows.Forms.CheckState.Checked
                ElseIf .CeniSoDanok = "N" Then
                    chkMagSoDanok.CheckState = System.Windows.Forms.CheckState.Unchecked
                End If
            End If
        End With
    End Sub

End Class
