' Part of the MaskRabNServis form that fills and edits a work-order document held in MojRabNal.
' Entering an article runs a stored procedure on the shared connection cn. Its output parameters
' set the unit, the price and the stock shown on the form, and shared fields that other code
' reads. Other handlers copy control values into MojRabNal, resize a free-text box on focus, pick
' serial numbers with F12, suggest a vehicle for the customer and build the editable list
' lstStavDog inside a panel. Most customer-dependent steps run only when TekParam.AutoAuto is set.
Imports System.Data.SqlClient

Partial Public Class MaskRabNServis
    Inherits MaskOpst

#Region " Windows Form Designer generated code "

#End Region

#Region "Deklaracii i propertiwa"

#End Region

#Region "Specificni na programi"

    ''' <summary>
    ''' Fields are filled only when the procedure's return value is 0. The unit, the stock and the
    ''' shared fields bTekFaktor and bTekSmatUsl are then always updated, but txtCena is rewritten
    ''' only when DrugArtiklPaZatoaForsiraj is True, so a manually entered price survives a
    ''' re-lookup of the same article.
    ''' </summary>
    Private Sub SpecDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean)
        wSifArt = wSifArt.Trim

        ' A blank or all-space code returns before any query, so the controls keep whatever they
        ' showed for the previous article.
        If wSifArt = "" Then Exit Sub

        Dim cmdArt As SqlCommand = New SqlCommand
        Dim cmdText As String = "SP_lanvenex_opsiren"
        Dim Uspe As Boolean


        '2006-09-03 ********************************************************                                        
        Dim HasErr As Int32

        With cmdArt
            .CommandType = CommandType.StoredProcedure
            .CommandText = cmdText
            ' The command borrows the form's connection and never opens it, so cn must already be
            ' open when this runs.
            .Connection = cn

            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
            .Parameters.Add(New SqlParameter("@sifra_oe", DefProizOrgTrosok))

            ' Fixed-length Char outputs need an explicit size, and values come back space-padded
            ' to it, which is why the unit is trimmed before display.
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

            ' As a ReturnValue this receives the procedure's RETURN status rather than an output
            ' argument, and any nonzero status leaves every control and shared field untouched.
            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

            .ExecuteNonQuery()

            HasErr = Convert.ToInt32(.Parameters("@Greska").Value)
            If HasErr = 0 Then
                Uspe = True
                bTekFaktor = Konv.ObjVoDec(cmdArt.Parameters("@imakomerc").Value)
                bTekSmatUsl = Konv.ObjVoStr(cmdArt.Parameters("@smatusl").Value)
                Dim tekstEdm As String = Konv.ObjVoStr(cmdArt.Parameters("@edmera").Value).Trim
                With lstStavki
                    txtEdM.Text = tekstEdm

                    ' The price is chosen in layers, and each later rule overrides the earlier
                    ' ones. First comes @cena, with DBNull treated as 0. When bRabnKoiCeniTros is
                    ' "1", a nonzero contract price is used, or else a nonzero retail price. For
                    ' example, cena 100, DogCena 0 and MalCena 90 give 90.
                    If DrugArtiklPaZatoaForsiraj Then
                        Dim dCena As Object = cmdArt.Parameters("@cena").Value
                        If IsDBNull(dCena) Then
                            dCena = 0
                        End If

                        If bRabnKoiCeniTros = "1" Then
                            Dim DogCena, MalCena As Decimal
                            DogCena = Konv.ObjVoDec(cmdArt.Parameters("@DogCena").Value)
                            MalCena = Konv.ObjVoDec(cmdArt.Parameters("@MalCena").Value)
                            If DogCena <> 0 Then
                                dCena = DogCena
                            ElseIf MalCena <> 0 Then
                                dCena = MalCena
                            End If
                        End If

                        ' The guarantee branch is checked before the fixed conditional price, and
                        ' either one discards the value picked above.
                        If MojRabNal.Garancija = "D" AndAlso CenaGarOdDefOrgTros = False Then
                            dCena = NajdiCenaSoaSoDDV("1", wSifArt)

                        ElseIf UslCeniFixIma Then
                            Dim MPCena As Decimal
                            ' MPCena starts at 0 and, after the lookup for the document's opening
                            ' date, becomes the price as it stands.
                            UnvUslKomerc.NajdiUslCena(True, 2, wSifArt, "", MPCena, MojRabNal.Datum_Otv, UslCeniFixMap, 0D)
                            dCena = MPCena
                        End If

                        ' dCena may hold the boxed Integer 0 or a Decimal, and Convert.ToDecimal
                        ' accepts both before formatting with the current culture.
                        txtCena.Text = Convert.ToDecimal(dCena).ToString
                    End If  ' If DrugArtiklPaZatoaForsiraj 

                    ' Stock is incoming minus outgoing, for example 120.5 minus 20 gives 100.5,
                    ' and it is shown for every successful lookup, forced or not.
                    lblTekSost.Text = (Konv.ObjVoDec(cmdArt.Parameters("@vlez").Value) - Konv.ObjVoDec(cmdArt.Parameters("@izlez").Value)).ToString

                End With

            Else
                Uspe = False
            End If

        End With

    End Sub

    ''' <summary>
    ''' Preview navigation is refused while any of the three grids is active, so only the case where
    ''' none is active allows it.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven OrElse bGridAktivenDog OrElse bGridAktRabCasovi Then
            Return False
        End If
        Return True
    End Function


    ''' <summary>
    ''' Builds lstStavDog inside the given panel at a fixed position and size, with four columns
    ''' bound to the text boxes and a confirm button below it. BrRedovi is passed as the font size,
    ''' not used as a row count.
    ''' </summary>
    Private Sub OtvoriListaDog(ByVal VoPanel As Panel)

        Dim BrRedovi As Integer = 12

        'Fontovite  
        Dim LewoFontHead As New Font(TekProm.fontTek, BrRedovi)
        Dim LewoFont As New Font(TekProm.fontTek, BrRedovi)
        Dim DeliFont As New Font(TekProm.fontTekNum, BrRedovi)

        VoPanel.Location = New Point(0, 175)
        VoPanel.Size = New Size(890, 450)

        txtPozDog.Font = DeliFont
        txtKolDog.Font = DeliFont
        txtOpisDog.Font = DeliFont

        Dim JaviSeNaz As Boolean = True

        ' For bSistemAlt values 2, 3 or 4 the list is created with JaviSeNaz False. Every other
        ' value, including blank, keeps True.
        If bSistemAlt = "2" OrElse bSistemAlt = "3" OrElse bSistemAlt = "4" Then
            JaviSeNaz = False
        End If
        lstStavDog = New NasLstEd(resTek.GetStrRob("meni-art"), 0, 0, 855, 300, Nothing, JaviSeNaz, LewoFontHead, LewoFont)
        lstStavDog.MozeBrisenjeRed = True

        With lstStavDog
            .PocniCrtanje()
            .SpecFontKoloni = True

            .DodajKolona("pozdog", "Pozicioni", txtPozDog, 120, False, AddressOf txtPozDog_Izlez)
            ' This column is bound to txtImeDog but given width 0, unlike the other three columns.
            .DodajKolona("imedog", "", txtImeDog, 0, True, Nothing)
            .DodajKolona("koldog", "Sasia", txtKolDog, 60, False, Nothing)
            .DodajKolona("opisdog", "Pershkrimi", txtOpisDog, 600, False, Nothing)

            .DodajRedica()
            .ZavrsiCrtanje()

            ' The row-change callback is OdiVoNovRedDog, which returns True for every row, so
            ' moving to a new row is never blocked.
            .PostaviCallBackRutini(AddressOf OdiVoNovRedDog)

            ' -- La inizializamos --
            DodajHandleri()
            .Pocni()

        End With

        With btnDogPotv
            .BackColor = ObrOpst.BojaPozadinaObr
            .Size = New Size(150, 50)
            .Text = resTek.GetStrRob("potvrda") & " (F5)"
            .TabStop = False
            ' The button sits 10 pixels below the list's bottom edge, computed from the list's Top
            ' and Height after ZavrsiCrtanje.
            .Location = New Point(40, lstStavDog.Top + lstStavDog.Height + 10)
            Me.Controls.Add(btnDogPotv)
        End With

        ' A WinForms control has one parent, so adding btnDogPotv here moves it from the form's
        ' Controls into the panel.
        VoPanel.Controls.AddRange(New Control() {lstStavDog, txtPozDog, txtImeDog, txtKolDog, txtOpisDog, btnDogPotv})

    End Sub

    Private Function OdiVoNovRedDog(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Hiding the items panel refreshes the amount due, but not while the document is still
    ''' undefined.
    ''' </summary>
    Private Sub pnlStavki_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlStavki.VisibleChanged
        If pnlStavki.Visible = False AndAlso MojRabNal.SostObj <> SostDataObj.Nedefiniran Then
            StaviZaNaplata()
        End If
    End Sub

    Private Sub txtZaNaplata_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZaNaplata.Enter
        StaviZaNaplata()
    End Sub

    ''' <summary>
    ''' Parses the document total shown in lblDokVr2, stores it on the document and writes it back,
    ''' so the text box always shows the value as parsed.
    ''' </summary>
    Private Sub StaviZaNaplata()
        MojRabNal.ZaNaplata = Konv.TxtVoDec(lblDokVr2.Text)
        txtZaNaplata.Text = MojRabNal.ZaNaplata.ToString()
    End Sub

    ''' <summary>
    ''' Maps the checkbox to "D" or "N" and then recalculates the grid so its amounts reflect the
    ''' new flag.
    ''' </summary>
    Private Sub chkPlatenDDV_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPlatenDDV.Validated
        If chkPlatenDDV.Checked Then
            MojRabNal.ImaDDV = "D"
        Else
            MojRabNal.ImaDDV = "N"
        End If
        RekalkGridTros(lstStavki)
    End Sub

    ''' <summary>
    ''' Looks up a price with the literal "1" and adds tax only when the lookup reports ImaDDV "N".
    ''' For example, 100 with ddv 18 gives 100 × 1.18 = 118, rounded to 6 decimals. A price that
    ''' already includes tax is returned unchanged.
    ''' </summary>
    Private Function NajdiCenaSoaSoDDV(ByVal wSifOe As String, ByVal wSifArt As String) As Decimal
        Dim CenaDef As Decimal = 0

        Dim ddv As Decimal
        Dim ImaDDV As String

        Dim Cena As Decimal = UnvMater.NajdiCenaSoa("1", wSifArt, ddv, ImaDDV, CenaDef)

        If ImaDDV = "N" Then
            Cena *= (1 + ddv / 100)
            Cena = Math.Round(Cena, 6)
        End If
        Return Cena
    End Function

    Private Sub txtPomKm_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPomKm.Validated
        MojRabNal.Pom_km = Konv.TxtVoInt(txtPomKm.Text)
    End Sub

#End Region


#Region "Slob tekst"

    ''' <summary>
    ''' Alt plus the numeric-keypad plus key drops any selection in the free-text box and leaves the
    ''' caret where it is.
    ''' </summary>
    Private Sub SlobTekst_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SlobTekst.KeyDown
        If e.KeyCode = (System.Windows.Forms.Keys.Add) And e.Alt Then
            SlobTekst.SelectionLength = 0

        End If
    End Sub

    ''' <summary>
    ''' Switches the free-text box between a large layout in front of other controls and a small one
    ''' behind them, and SlobTekstRasiren records which layout is active.
    ''' </summary>
    Private Sub SlobTekstLok(ByVal Rasiren As Boolean)
        If Rasiren Then
            SlobTekst.Location = New Point(16, 100)
            SlobTekst.Size = New Size(765, 205)
            SlobTekst.BringToFront()
            SlobTekst.SelectionLength = 0
            SlobTekstRasiren = True

        Else
            SlobTekst.Location = New Point(405, 40)
            SlobTekst.Size = New Size(210, 45)

            SlobTekst.SendToBack()
            SlobTekstRasiren = False

        End If
    End Sub

    ''' <summary>
    ''' Focus expands the box and Leave shrinks it, so the large layout lasts only while the box has
    ''' focus.
    ''' </summary>
    Private Sub SlobTekst_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Enter
        SlobTekstLok(True)

    End Sub

    Private Sub SlobTekst_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Leave
        SlobTekstLok(False)

    End Sub

    ''' <summary>
    ''' The text reaches the document only on Validated, not on each keystroke.
    ''' </summary>
    Private Sub SlobTekst_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Validated
        MojRabNal.TekstPosle = SlobTekst.Text

    End Sub


#End Region

#Region "Seriski broj, site art, proiz"

    ''' <summary>
    ''' F12 works only when documents use serial numbers. With a product code entered, the picker is
    ''' limited to that product. Without one, serial and article are picked together and the
    ''' returned code then sets the product.
    ''' </summary>
    Private Sub txtSerBr_KeyUp(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSerBr.KeyUp

        If e.KeyCode = Keys.F12 AndAlso TekParam.MatDokSoSerBr = "D" Then
            e.Handled = True
            Dim wSerBr As String
            Dim wSifProiz As String = txtSifProiz.Text.Trim
            If wSifProiz <> "" Then
                NorrelorKatSerBrKlas.OdberiSerBr(wSifProiz, Nothing, wSerBr)
                ' In VB a Nothing string equals "", so a picker that leaves wSerBr unset changes
                ' nothing.
                If wSerBr <> "" Then
                    txtSerBr.Text = wSerBr
                End If

            Else
                NorrelorKatSerBrKlas.OdberiSerBr_i_Art(wSifProiz, Nothing, wSerBr)
                If wSerBr <> "" Then
                    txtSerBr.Text = wSerBr
                    PostaviProiz(wSifProiz)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the product code, its looked-up name and the document's article code together, so all
    ''' three stay in step.
    ''' </summary>
    Private Sub PostaviProiz(ByVal wSifProiz As String)
        txtSifProiz.Text = wSifProiz
        lblImeArt.Text = BazaArtikl.ImeDaj(wSifProiz)
        MojRabNal.Sifra_Art = txtSifProiz.Text
    End Sub

    ''' <summary>
    ''' Fills the product only when serial numbers are enabled and the serial lookup succeeds.
    ''' Otherwise the current product stays as it is.
    ''' </summary>
    Private Sub NajdiPopolniProiz(ByVal wSerBr As String)
        Dim KSerK As BazaKatSerKlas.KatSerKlasStru

        If TekParam.MatDokSoSerBr = "D" AndAlso BazaKatSerKlas.PodigniSporedKontrSerExt_SiteArt(wSerBr, KSerK) Then
            PostaviProiz(KSerK.Sifra_Art)
        End If
    End Sub

    ''' <summary>
    ''' Shows the customer's two phone numbers separated by three spaces, and clears the label when
    ''' the code is blank or no existing customer is found.
    ''' </summary>
    Private Sub PrikDetaliKup()
        If TekParam.AutoAuto Then
            Dim Kup As New BazaKomint
            Dim wSif As String = txtSifKup.Text.Trim
            Dim Greski As Greski

            If wSif <> "" AndAlso Kup.Podigni(wSif, PodigniOpcii.Postoecki, Greski) Then
                lbltxtTelefon.Text = Kup.Telefon + "   " + Kup.Telefon1
            Else
                lbltxtTelefon.Text = ""
            End If
        End If

    End Sub

    Private Sub txtSifra_Kor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Kor.Validated
        MojRabNal.Sifra_Kor = txtSifra_Kor.Text
    End Sub

    ''' <summary>
    ''' Suggests a vehicle for the customer. A single returned code is filled in directly. A count
    ''' of 0 shows a message. Otherwise a prepared command feeds a selection list, and only a
    ''' non-blank choice is copied into the document.
    ''' </summary>
    Private Sub PredloziArt()
        If TekParam.AutoAuto Then
            Dim wSifVoz As String = ""
            Dim wBrVoz As Integer = 0

            Dim Kup As String
            Dim wCmd As SqlCommand
            Kup = txtSifKup.Text.Trim

            If Kup <> "" AndAlso SrvAvto.Daj_1_Voz_Kup(Kup, wSifVoz, wBrVoz) Then
                If wSifVoz <> "" Then
                    txtSifProiz.Text = wSifVoz
                    MojRabNal.Sifra_Art = txtSifProiz.Text
                    lblImeArt.Text = BazaArtikl.ImeDaj(MojRabNal.Sifra_Art)

                ElseIf wBrVoz = 0 Then
                    Msg.Kazi("nema-vozila-za-kup")

                ElseIf SrvAvto.Spremi_Cmd_Daj_Voz_Kup(Kup, wCmd) Then
                    Dim GoIzbraloSifraV, GoIzbraloImeV As String
                    IzvAuto.ListaAvto("G", wCmd, GoIzbraloSifraV, GoIzbraloImeV)

                    If GoIzbraloSifraV.Trim <> "" Then
                        txtSifProiz.Text = GoIzbraloSifraV
                        MojRabNal.Sifra_Art = txtSifProiz.Text
                        ' Here the name comes from the selection list rather than from BazaArtikl.
                        lblImeArt.Text = GoIzbraloImeV
                    End If
                End If
            End If

        End If

    End Sub

#End Region

#Region "Meniuna spored kom ol art"

    ''' <summary>
    ''' Both buttons hand control to MeniAktSite, one opening the vehicle form and one the customer
    ''' form.
    ''' </summary>
    Private Sub btnArt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnArt.Click
        MeniAktSite.MaskVozOdnadvor()
    End Sub

    Private Sub btnKom_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnKom.Click
        MeniAktSite.MaskKomOdnadvor()
    End Sub


#End Region




End Class
