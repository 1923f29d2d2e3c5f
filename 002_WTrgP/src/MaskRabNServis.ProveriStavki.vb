' Validates the form before its record is accepted and copies the on-screen entry grids into
' arrays on the record held in MojRabNal. DrugoProveriAkc is the entry point: it sets the record's
' type flags, then calls the row collectors in an order that depends on TekParam.AutoAuto and
' TekParam.Zemjod. Each collector reads its grid by column key, so it relies on the keys
' registered when OtvoriListaTros and OtvoriListaRabCasovi build those grids. The remaining
' handlers show and hide the three entry panels, move focus, and copy single text boxes into the
' record as soon as they are validated.
Imports WTrgP.BazaRabN

Partial Public Class MaskRabNServis
    Inherits MaskOpst
    ''' <summary>
    ''' Returning False stops the action, and each step below also returns False as soon as any
    ''' collector fails. The product code is the only required field. When bSistemAlt is "D",
    ''' optKlima is checked before Tip_RabNal is chosen, so the forced option feeds the type choice.
    ''' TipOperacija is only written in that mode.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean

        If Me.txtSifProiz.Text = "" Then
            If TekParam.Zemjod = "D" Then
                MsgBox("Ne e vnesena sifra na masina")
            Else
                MsgBox("Ne e vnesena sifra na artikl")
            End If
            Return False
        End If

        If bSistemAlt = "D" Then
            optKlima.Checked = True
        End If

        If optServis.Checked Then
            MojRabNal.Tip_RabNal = "B"
        ElseIf optKlima.Checked Then
            MojRabNal.Tip_RabNal = "C"
        Else
            MojRabNal.Tip_RabNal = "A"
        End If

        If bKojaPodMaska = "Z" Then
            MojRabNal.DaliZatvoren = "D"
        Else
            MojRabNal.DaliZatvoren = "N"
        End If

        If bSistemAlt = "D" Then
            If optAltServis.Checked = True Then
                MojRabNal.TipOperacija = "S"
            ElseIf optAltMont.Checked = True Then
                MojRabNal.TipOperacija = "M"
            Else
                MojRabNal.TipOperacija = "D"
            End If
        End If

        ' Order matters here. ProveriStavki first sets RabNStav to Nothing, and ProveriStavkiDog
        ' then fills it. Reversing the two calls would wipe the contract rows. Outside AutoAuto,
        ' RabNStav stays Nothing, and the hours rows are collected only when Zemjod is "D".
        If TekParam.AutoAuto Then
            If Not ProveriStavki() Then Return False
            If Not ProveriStavkiDog() Then Return False
        Else
            If Not ProveriStavki() Then Return False
            If TekParam.Zemjod = "D" Then
                If Not ProveriStavkiRabCasovi() Then Return False
            End If
        End If

        
        Return True
    End Function

    ''' <summary>
    ''' Clears any previously collected RabNStav and returns the result of the cost-row check.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        ' The array starts empty but is then replaced with Nothing, so RabNStav ends up as Nothing
        ' rather than a zero-length array.
        Dim NemaStavki(-1) As RabNStavki
        NemaStavki = Nothing
        MojRabNal.RabNStav = NemaStavki
        Return ProveriStavkiTros()

    End Function

    ''' <summary>
    ''' Compacts the cost grid into Stavr rows and can veto the action on a customer check.
    ''' StavkiStavr is assigned before that check runs, so the record holds the rows even when False
    ''' is returned.
    ''' </summary>
    Private Function ProveriStavkiTros() As Boolean

        Dim i As Integer
        Dim j As Integer
        Dim BrRedica As Integer
        Dim n As Integer

        BrRedica = lstStavki.BrojNaRedici

        ' Starting from an empty array means StavkiStavr is never Nothing, even when the grid has
        ' no rows.
        Dim tStavr() As Stavr = New Stavr(-1) {}

        If BrRedica > 0 Then
            ' This allocates BrRedica+1 slots. n counts only the rows whose sifart is not blank.
            ' Grid rows are read 1-based (i+1), while the array is 0-based.
            ReDim tStavr(BrRedica)

            n = -1
            For i = 0 To BrRedica - 1
                If Trim(lstStavki.Pole("sifart", i + 1)) <> "" Then
                    n = n + 1
                    With tStavr(n)
                        ' Example: with 3 grid rows where row 2 is blank, the kept rows get STRBr
                        ' 1 and 2. The gap closes and n ends at 1.
                        .STRBr = n + 1
                        .STVlIzl = "I"
                        .STDanDokCena = "D"
                        .STDanMagCena = "D"
                        .STSifra_Art = Trim(lstStavki.Pole("sifart", i + 1))
                        .STKaloProc = 0
                        .STKolic = Konv.TxtVoDec((lstStavki.Pole("kolic", i + 1)))
                        .STDokCena = Konv.TxtVoDec(lstStavki.Pole("cena", i + 1))
                        If TekParam.AutoAuto Then
                            ' Under AutoAuto the grid price is entered without tax and is raised
                            ' by the record's rate here. For example, a price of 100 at FixDDVProc
                            ' 18 becomes 118.
                            .STDokCena = .STDokCena * (1 + MojRabNal.FixDDVProc() / 100)
                        End If
                        .STMagCena = 0
                        .STKod_Danok = "D"
                        .STTros = ""
                        .STKontrSer = ""
                        ' Discount source: under AutoAuto it always comes from the row. Otherwise,
                        ' when bRabNUcesIma is "D", a header txtProcRabat above 0 overrides the
                        ' row (header 5, row 10 gives 5; header 0, row 10 gives 10). Without that
                        ' flag, the header value is used even when it is 0.
                        If TekParam.AutoAuto Then
                            .STUces = Konv.TxtVoDec(lstStavki.Pole("rabtros", i + 1))
                        Else
                            If bRabNUcesIma = "D" Then

                                If Konv.TxtVoDec(txtProcRabat.Text) > 0 Then
                                    .STUces = Konv.TxtVoDec(txtProcRabat.Text)
                                Else
                                    .STUces = Konv.TxtVoDec(lstStavki.Pole("rabtros", i + 1))
                                End If

                            Else
                                .STUces = Konv.TxtVoDec(txtProcRabat.Text)
                            End If

                        End If
                        .STCenaIznos = "N"
                        .STPTar = "1"
                        .STPOsn = MojRabNal.FixDDVProc()
                        .STPOsnPren = .STPOsn
                        .STDobav = ""
                        .STNabCena = 0
                        .STKaloProc = 0
                        .STImeMat = ""
                        .STEdMera = ""
                        ' Under AutoAuto, only codes that UslugaLiE accepts keep the name typed in
                        ' the grid. Every other row leaves STImeMat empty.
                        If TekParam.AutoAuto Then
                            If UslugaLiE(.STSifra_Art) Then
                                .STImeMat = Trim(lstStavki.Pole("imeart", i + 1))
                            End If
                        End If
                    End With
                End If
            Next i

            ' Trims the array to n+1 elements. If every row was blank, n is -1 and the result is
            ' an empty array.
            ReDim Preserve tStavr(n)

        End If
        MojRabNal.StavkiStavr = tStavr

        ' The customer check applies only to records loaded from the database and never when
        ' bKojaPodMaska is "P". If Podigni fails, the check is skipped and the method returns
        ' True.
        If MojRabNal.SostObj = SostDataObj.DefiniranOdBaza And Not (bKojaPodMaska = "P") Then
          
            Dim cKomint As New BazaKomint

            If cKomint.Podigni(Me.txtSifKup.Text) Then

                Select Case cKomint.MozeIsporaka
                    ' A MozeIsporaka of "N" or "B" blocks the action with a message. Any other
                    ' value passes.
                    Case "N", "B"

                        Msg.Por("nnedozvispkom")

                        Return False
                    Case Else
                End Select
            End If

        End If

        Return True

    End Function
    ''' <summary>
    ''' Builds RabNStav from the contract grid. A row is kept when either its position or its
    ''' description is filled. The method never fails.
    ''' </summary>
    Private Function ProveriStavkiDog() As Boolean

        Dim i As Integer
        Dim j As Integer
        Dim BrRedica As Integer
        Dim n As Integer

        BrRedica = lstStavDog.BrojNaRedici

        Dim tStavDog() As RabNStavki = New RabNStavki(-1) {}

        If BrRedica > 0 Then
            ReDim tStavDog(BrRedica)

            n = -1
            For i = 0 To BrRedica - 1
                If Trim(lstStavDog.Pole("pozdog", i + 1)) <> "" OrElse Trim(lstStavDog.Pole("opisdog", i + 1)) <> "" Then
                    n = n + 1
                    With tStavDog(n)
                        .StKontrSer = Trim(lstStavDog.Pole("pozdog", i + 1))
                        ' A row with a description but no position gets the article code "999".
                        ' Otherwise the position doubles as the article code.
                        If .StKontrSer = "" Then
                            .StSifra_Art = "999"
                        Else
                            .StSifra_Art = .StKontrSer
                        End If
                        .StKolic = Konv.TxtVoDec(lstStavDog.Pole("koldog", i + 1))
                        .StOpis_StaRab = Trim(lstStavDog.Pole("opisdog", i + 1))
                        .StEdMera = ""
                    End With
                End If
            Next i
            ' Same compaction as the cost rows: n+1 kept rows, or an empty array when none
            ' qualify.
            ReDim Preserve tStavDog(n)
        End If
        MojRabNal.RabNStav = tStavDog
        Return True
    End Function

    ''' <summary>
    ''' Collects the hours grid, skipping rows with a blank "sif-rab". Date and numeric cells go
    ''' through Konv.ObjVoDate and Konv.ObjVoDec. The method always returns True.
    ''' </summary>
    Private Function ProveriStavkiRabCasovi() As Boolean

        Dim i As Integer
        Dim j As Integer
        Dim BrRedica As Integer
        Dim n As Integer

        BrRedica = lstRabCasovi.BrojNaRedici

        ' The array starts empty, so RabCasoviStavki is never Nothing after this runs.
        Dim tStavRab(-1) As RabCasoviSt

        If BrRedica > 0 Then
            ReDim tStavRab(BrRedica)

            n = -1
            For i = 0 To BrRedica - 1
                If Trim(lstRabCasovi.Pole("sif-rab", i + 1)) <> "" Then

                    n = n + 1
                    With tStavRab(n)
                        .Sifra_Rab = Trim(lstRabCasovi.Pole("sif-rab", i + 1))
                        .ImeRab = Trim(lstRabCasovi.Pole("ime-rab", i + 1))
                        .Datum = Konv.ObjVoDate(lstRabCasovi.Pole("datum", i + 1))
                        .Operac = Trim(lstRabCasovi.Pole("operac", i + 1))
                        .RabCasovi = Konv.ObjVoDec(lstRabCasovi.Pole("rab-casovi", i + 1))
                        .CenaCas = Konv.ObjVoDec(lstRabCasovi.Pole("cena-cas", i + 1))

                    End With

                End If
            Next i
            ReDim Preserve tStavRab(n)
        End If
        MojRabNal.RabCasoviStavki = tStavRab
        Return True
    End Function

    ''' <summary>
    ''' Copies the code into the record as soon as the box is validated, not at save time. A blank
    ''' code also clears the shown article name.
    ''' </summary>
    Private Sub txtSifProiz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifProiz.Validated
        MojRabNal.Sifra_Art = Me.txtSifProiz.Text
        If Me.txtSifProiz.Text.Trim() = "" Then
            Me.lblImeArt.Text = ""
        End If
   
    End Sub

    ''' <summary>
    ''' When a serial number is entered while the product code is still blank, NajdiPopolniProiz is
    ''' called with that serial. A code already typed is left as it is.
    ''' </summary>
    Private Sub txtSerBr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSerBr.Validated
        MojRabNal.KontrSer = Me.txtSerBr.Text

        ' TUKA ZA NAJDI
        If Me.txtSifProiz.Text.Trim() = "" AndAlso MojRabNal.KontrSer <> "" Then
            NajdiPopolniProiz(MojRabNal.KontrSer)
        End If

    End Sub

    Private Sub txtSerBr1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSerBr1.Validated
        MojRabNal.AltSerBr1 = Me.txtSerBr1.Text
    End Sub


    Private Sub btnTrosoci_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTrosoci.Click
        CistoTrosociVnesi(True)
    End Sub

    Private Sub btnRabCasovi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRabCasovi.Click
        CistoRabCasoviVnesi(True)
    End Sub

    Private Sub btnRabCasoviPotv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRabCasoviPotv.Click
        CistoRabCasoviVnesi(False)
    End Sub

    ''' <summary>
    ''' True shows the hours panel on top with focus in its first field. False hides it and returns
    ''' focus to txtOpis.
    ''' </summary>
    Private Sub CistoRabCasoviVnesi(ByVal wPrikazi As Boolean)

        Me.pnlRabCasovi.Visible = wPrikazi

        If wPrikazi Then
            Me.pnlRabCasovi.BringToFront()
            Me.ActiveControl = Me.txtSifRab
        Else
            Me.ActiveControl = Me.txtOpis
        End If
    End Sub

    ''' <summary>
    ''' Closing the cost panel sends focus to txtGarancija under AutoAuto and to txtOpis otherwise.
    ''' </summary>
    Private Sub CistoTrosociVnesi(ByVal wPrikazi As Boolean)

        Me.pnlStavki.Visible = wPrikazi

        If wPrikazi Then
            Me.pnlStavki.BringToFront()
            Me.ActiveControl = Me.txtSifArt
        Else
            If TekParam.AutoAuto Then
                Me.ActiveControl = Me.txtGarancija
            Else
                Me.ActiveControl = Me.txtOpis
            End If
        End If
    End Sub

    Private Sub btnStavkiDog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStavkiDog.Click
        CistoStavkiDogVnesi(True)
    End Sub

    ''' <summary>
    ''' Under AutoAuto, btnArt and btnKom are hidden while the contract panel is open and shown
    ''' again when it closes.
    ''' </summary>
    Private Sub CistoStavkiDogVnesi(ByVal wPrikazi As Boolean)

        Me.pnlStavDog.Visible = wPrikazi

        If wPrikazi Then
            If TekParam.AutoAuto Then
                Me.btnArt.Visible = False
                Me.btnKom.Visible = False
            End If

            Me.pnlStavDog.BringToFront()
            Me.ActiveControl = Me.txtPozDog
        Else
            If TekParam.AutoAuto Then
                Me.btnArt.Visible = True
                Me.btnKom.Visible = True
            End If
            Me.ActiveControl = Me.txtGarancija
        End If
    End Sub
    ''' <summary>
    ''' Builds the cost grid inside VoPanel. Its column keys ("sifart", "kolic", "cena", "rabtros",
    ''' "imeart") are the ones ProveriStavkiTros reads, so renaming a key here breaks collection
    ''' there.
    ''' </summary>
    Private Sub OtvoriListaTros(ByVal VoPanel As Panel)

        Dim GolemFont As Integer = 11

        Dim xFontNum As New Font(TekProm.fontTek, GolemFont)
        Dim xFontObj As New Font(TekProm.fontTek, GolemFont)  'Vo ovoj slucaj xFontObj e ist so sefNum
        Dim xFontTekNum As New Font(TekProm.fontTekNum, GolemFont)

        Dim IstFontOdSiroko As Integer = 0

        With VoPanel
            .Location = New Point(0, 175)

            ' Extra width: 400 under AutoAuto, 70 when bRabNUcesIma is "D", otherwise 0. This
            ' gives a panel width of 1290, 960 or 890, and the grid is 30 pixels narrower.
            If TekParam.AutoAuto Then
                IstFontOdSiroko = 400
            ElseIf bRabNUcesIma = "D" Then
                IstFontOdSiroko = 10 + 60
            End If

            .Size = New Size(890 + IstFontOdSiroko, 450)
        End With

        Me.txtSifArt.Font = xFontTekNum
        Me.txtImeArt.Font = xFontObj
        Me.txtEdM.Font = xFontObj
        Me.txtKolic.Font = xFontTekNum
        Me.txtPakuv.Font = xFontTekNum
        Me.txtCena.Font = xFontTekNum
        Me.txtCenaN.Font = xFontTekNum
        Me.txtCenaR.Font = xFontTekNum
        Me.txtRabTros.Font = xFontTekNum
        Me.txtCenPoRab.Font = xFontTekNum
        Me.txtKrVredn.Font = xFontTekNum

        If TekParam.P_KirLatImeArt = "L" Then
            Me.txtImeArt.Font = New Font(TekProm.fontTekNum, txtImeArt.Font.Size)
        End If

        Dim BezNaslov As Boolean = True
        ' The grid's title is shown only when bSistemAlt is "1" or "4".
        If bSistemAlt = "1" OrElse bSistemAlt = "4" Then BezNaslov = False

        Me.lstStavki = New NasLstEd(resTek.GetStrRob("meni-art"), 0, 0, 860 + IstFontOdSiroko, 250, Nothing, BezNaslov, xFontNum, xFontObj)
        Me.lstStavki.MozeBrisenjeRed = True
        With Me.lstStavki
            .PocniCrtanje()

            .SpecFontKoloni = True

            Const IstSirinaNul As Integer = 0
            Dim sirPakuv As Integer = 120


            If TekParam.AutoAuto Then
                sirPakuv = 180
            End If

            .DodajKolona("sifart", resMat.GetStrRob("mt-sifra_art"), Me.txtSifArt, sirPakuv, False, AddressOf Me.txtSifArt_Izlez)
            ' Zero-width columns still register their keys, so every mode has the same set of keys
            ' even where a column is not displayed.
            .DodajKolona("imeartvrzan", "", Me.txtImeArtVrzan, IstSirinaNul, True)

            If TekParam.AutoAuto Then
                .DodajKolona("imeart", resMat.GetStrRob("mt-imeart"), Me.txtImeArt, 20 + 400, False, AddressOf Me.txtImeArt_Izlez, AddressOf Me.txtImeArt_Vlez)
            Else
                .DodajKolona("imeart", resMat.GetStrRob("mt-imeart"), Me.txtImeArt, 400, True)
            End If


            .DodajKolona("edm", resMat.GetStrRob("mt-edmera"), Me.txtEdM, 40 + 12, True)

            Dim lPakuv As Integer
            Dim bPakuv As Boolean
            ' The packing column gets the width KonfSirPakuv only when PakuvMaska is "D".
            ' Otherwise it gets width 0 and True as its fifth argument.
            If PakuvMaska = "D" Then
                lPakuv = KonfSirPakuv
                bPakuv = False
            Else
                lPakuv = 0
                bPakuv = True
            End If
            .DodajKolona("pakuv", resMat.GetStrRob("mt-pakuv"), Me.txtPakuv, lPakuv, bPakuv, AddressOf Me.txtPakuv_Izlez)

            .DodajKolona("kolic", resMat.GetStrRob("mt-kolic"), Me.txtKolic, 75, False, AddressOf Me.txtKolic_Izlez)


            ' bCeni is True only when bSistemAlt is "2". It is passed as the fifth argument of the
            ' price columns, the same position where read-only-looking columns such as "edm" pass
            ' True.
            Dim bCeni As Boolean = False
            If bSistemAlt = "2" Then bCeni = True

            If TekParam.AutoAuto Then
                .DodajKolona("cena", resMat.GetStrRob("mt-cena-bez-ddv"), Me.txtCena, 100, bCeni, AddressOf Me.txtCena_Izlez)
                .DodajKolona("rabtros", resMat.GetStrRob("mt-rabat-proc"), Me.txtRabTros, 60, bCeni, AddressOf Me.txtRabTros_Izlez)
                .DodajKolona("cenaR", resMat.GetStrRob("cena-po-rabat"), Me.txtCenaR, 100, bCeni, AddressOf Me.txtCenaR_Izlez)
                .DodajKolona("cenporab", resMat.GetStrRob("krajna-cena"), Me.txtCenPoRab, 100, bCeni, AddressOf Me.txtCenPoRab_Izlez)
                .DodajKolona("krvredn", resMat.GetStrRob("mt-vredn"), Me.txtKrVredn, 100, True)

            Else
                .DodajKolona("cena", resMat.GetStrRob("mt-cena-ddv"), Me.txtCena, 100, bCeni, AddressOf Me.txtCena_Izlez)

                If bRabNUcesIma = "D" Then
                    .DodajKolona("rabtros", resMat.GetStrRob("mt-rabat-proc"), Me.txtRabTros, 60, False, AddressOf Me.txtRabTros_Izlez)
                Else
                    .DodajKolona("rabtros", "", Me.txtRabTros, 0, True)
                End If

                .DodajKolona("cenaN", "", Me.txtCenaR, 0, True)
                .DodajKolona("cenporab", "", Me.txtCenPoRab, 0, True)
                .DodajKolona("krvredn", "", Me.txtKrVredn, 0, True)

            End If
            ' The grid needs this sequence: columns first, then the first row, ZavrsiCrtanje, the
            ' new-row callback, the handlers, and finally Pocni.
            .DodajRedica()

            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf Me.OdiVoNovRed2)
            DodajHandleri()
            .Pocni()
        End With

        ' Must run after the grid exists, because the group box is placed just below lstStavki.
        ' The confirm button is then placed below the group box.
        Me.NacrtajDodStavki(VoPanel)

        With Me.btnTrosPotv
            .BackColor = ObrOpst.BojaPozadinaObr
            .Size = New System.Drawing.Size(150, 50)
            .Text = resTek.GetStrRob("potvrda") & " (F5)"
            .TabStop = False
            .Location = New Point(40, Me.grboxDodStavki.Top + Me.grboxDodStavki.Height + 10)
        End With

        VoPanel.Controls.AddRange(New System.Windows.Forms.Control() {Me.lstStavki, Me.txtSifArt, Me.txtImeArtVrzan, Me.txtImeArt, Me.txtEdM, Me.txtPakuv, Me.txtKolic, Me.txtCena, Me.txtRabTros, Me.txtCenaR, Me.txtCenPoRab, Me.txtKrVredn, Me.btnTrosPotv})

    End Sub
    ''' <summary>
    ''' Builds the hours grid. Its keys ("sif-rab", "datum", "rab-casovi" and so on) must match
    ''' those read by ProveriStavkiRabCasovi. IstFontOdSiroko stays 0 here, so the panel is always
    ''' 890 wide.
    ''' </summary>
    Private Sub OtvoriListaRabCasovi(ByVal VoPanel As Panel)

        Dim GolemFont As Integer = 11

        Dim xFontNum As New Font(TekProm.fontTek, GolemFont)
        Dim xFontObj As New Font(TekProm.fontTek, GolemFont)  'Vo ovoj slucaj xFontObj e ist so sefNum
        Dim xFontTekNum As New Font(TekProm.fontTekNum, GolemFont)

        Dim IstFontOdSiroko As Integer = 0

        With VoPanel
            .Location = New Point(0, 175)

            .Size = New Size(890 + IstFontOdSiroko, 450)
        End With


        Me.txtSifRab.Font = xFontTekNum
        Me.txtImeRab.Font = xFontTekNum
        Me.txtDatum.Font = xFontObj
        Me.txtOperacija.Font = xFontObj
        Me.txtRabCasovi.Font = xFontTekNum
        Me.txtCenaCas.Font = xFontTekNum

        If TekParam.P_KirLatImeArt = "L" Then
            Me.txtSifRab.Font = New Font(TekProm.fontTekNum, txtImeArt.Font.Size)
        End If

        Dim BezNaslov As Boolean = True
        If bSistemAlt = "1" OrElse bSistemAlt = "4" Then BezNaslov = False

        Me.lstRabCasovi = New NasLstEd(resTek.GetStrRob("meni-art"), 0, 0, 860 + IstFontOdSiroko, 250, Nothing, BezNaslov, xFontNum, xFontObj)
        Me.lstRabCasovi.MozeBrisenjeRed = True
        With Me.lstRabCasovi
            .PocniCrtanje()

            .SpecFontKoloni = True

            Const IstSirinaNul As Integer = 0
            Dim BrojStaad As Integer = 12

            .DodajKolona("sif-rab", resMat.GetStrRob("sifra-rab"), Me.txtSifRab, 100, False)
            .DodajKolona("ime-rab", resMat.GetStrRob("ime-rab"), Me.txtImeRab, 160, True)
            .DodajKolona("datum", resMat.GetStrRob("mt-datum"), Me.txtDatum, 100, False)
            .DodajKolona("operac", resMat.GetStrRob("operac"), Me.txtOperacija, 160, False)
            .DodajKolona("rab-casovi", resMat.GetStrRob("rab-casovi"), Me.txtRabCasovi, 100, False)
            .DodajKolona("cena-cas", resMat.GetStrRob("cena-cas"), Me.txtCenaCas, 100, False)

            ' Same build order as the cost grid: columns, first row, ZavrsiCrtanje, callback,
            ' handlers, then Pocni.
            .DodajRedica()

            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf Me.OdiVoNovRed2)
            DodajHandleri()
            .Pocni()
        End With

        With Me.btnRabCasoviPotv
            .BackColor = ObrOpst.BojaPozadinaObr
            .Size = New System.Drawing.Size(150, 50)
            .Text = resTek.GetStrRob("potvrda") & " (F6)"
            .TabStop = False
            ' Positioned from the grid's final bounds, so this must come after the grid is built.
            .Location = New Point(40, Me.lstRabCasovi.Top + Me.lstRabCasovi.Height + 10)
        End With

        ' txtDatum.DatumBox is added alongside txtDatum so that both sit in the panel.
        VoPanel.Controls.AddRange(New System.Windows.Forms.Control() {Me.lstRabCasovi, Me.txtSifRab, Me.txtImeRab, Me.txtDatum, Me.txtDatum.DatumBox, Me.txtOperacija, Me.txtRabCasovi, Me.txtCenaCas, Me.btnRabCasoviPotv})

    End Sub


    ''' <summary>
    ''' Sets the number formats for the cost editors. The price box gets 4 as its second argument
    ''' under AutoAuto and 2 otherwise. txtRabTros gets 100 where the other boxes get 9999999.
    ''' </summary>
    Private Sub PostaviNumParam()
        Dim ns As New NumTextBox
        '********** PAKUV TEKST
        txtPakuv.PostaviFormat(0, 1, 9999999, bPakuvFormat)

        '********** ZA KOLIC TEKST
        txtKolic.PostaviFormat(0, 3, 9999999, bKolicFormat)

        '********** CENA VO TEKST
        If TekParam.AutoAuto Then
            txtCena.PostaviFormat(0, 4, 9999999, bCenaFormat)
        Else
            txtCena.PostaviFormat(0, 2, 9999999, bCenaFormat)
        End If

        '********** CENA PO RABAT VO TEKST
        txtCenPoRab.PostaviFormat(0, 2, 9999999, bCenaFormat)

        '********** CENA NETO VO TEKST
        txtCenaR.PostaviFormat(0, 4, 9999999)

        txtKrVredn.PostaviFormat(0, 2, 9999999, bCenaFormat)

        txtRabTros.PostaviFormat(0, 2, 100, "")

        '********** CENA DO -100 do +100
        bSumaFormat = ns.NajdiFormat(2, 2)

    End Sub

    ''' <summary>
    ''' Adds a group box 3 pixels below lstStavki with two caption and value label pairs. It reads
    ''' the grid's position, so lstStavki must already be created.
    ''' </summary>
    Private Sub NacrtajDodStavki(ByVal VoPanel As Panel)

        Dim aFontNum As New Font(TekProm.fontTek, 10)
        Dim aFontObj As New Font(TekProm.fontTekNum, 9)

        With Me.grboxDodStavki
            .Location = New Point(5, lstStavki.Top + lstStavki.Height + 3)
            .Size = New Size(680, 40)

            With Me.lblpTekSost
                .Text = resMat.GetStrRob("md-teksost")
                .Location = New Point(68, 13)
                .AutoSize = True
                .Font = aFontObj
            End With

            With Me.lblTekSost
                .Location = New Point(120, 12)
                .Size = New Size(90, 18)
                .BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
                .Font = aFontObj
            End With

            With Me.lblpDokVr2
                .Text = resMat.GetStrRob("md-nabvr")
                .Location = New Point(468, 13)
                .AutoSize = True
                .Font = aFontObj
            End With

            With Me.lblDokVr2
                .Location = New Point(520, 12)
                .Size = New Size(90, 18)
                .BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
                .Font = aFontObj
            End With

            .Controls.AddRange(New System.Windows.Forms.Control() {Me.lblpTekSost, Me.lblTekSost, Me.lblpDokVr2, Me.lblDokVr2})
        End With

        VoPanel.Controls.AddRange(New System.Windows.Forms.Control() {Me.grboxDodStavki})

    End Sub

  
End Class
