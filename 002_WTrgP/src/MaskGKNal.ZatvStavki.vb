' Builds and drives the grid of open items that the current ledger line can close.
' NacrtajZatvStavki lays the grid out once, and DajStavkiZatvPoNovo reloads the open items into
' bPoNovoZatv, either from the partner's open postings or from the saved document.
' NapolniZatvGridPoNovo then shows those items as grid rows. Keys in the "ok" column fill the
' amount to close, IznZaZatvProv checks edited amounts, and OdiVoNovRedZatv writes each edited row
' back into bPoNovoZatv. PresmZbirZatv keeps decVkIznStav (the sum being closed) and the
' remaining-amount label in step with the grid.
Imports WTrgP.Konv
Imports WTrgP.Msg
Imports WTrgP.modPrv
Imports WTrgP.Tekst
Imports WTrgP.UserApp
Imports WTrgP.Util
Imports System.Math
Imports ADODB
Imports CrystalDecisions.Shared

Partial Public Class MaskGKNal
    Inherits MaskOpst

    ''' <summary>
    ''' Lays out the closing grid under lstStavki, its remaining-amount labels and the optional
    ''' fiscal hint, then sets bNacrtanZ so other code can tell the grid exists.
    ''' </summary>
    Private Sub NacrtajZatvStavki()
        Dim Tf14 As System.Drawing.Font
        Dim Tf12 As System.Drawing.Font = New System.Drawing.Font(fontTekNum, 10)
        Tf14 = New System.Drawing.Font(fontTekNum, 9)
        Dim pom As String, PoKrPom As Integer, Raz As Integer
        Raz = 0
        PoKrPom = 0
        ' The division column has zero width unless divisions are used. When they are, the grid
        ' moves 15 left and grows 15 wider to make room for the 20-wide column.
        If bDaliDivizii = "D" Then
            Raz = 20
            PoKrPom = 15
        End If
        pom = AltIm.NajdiOpcImeMaska("p-divizija")

        ' The grid's top edge follows lstStavki, so it sits 35 below the lines grid wherever that
        ' ends.
        lstStZatv = New NasLstEd( _
        "stzatv", _
        20 - PoKrPom, _
        lstStavki.Top + lstStavki.Height + 35, _
        670 + PoKrPom, _
        114, _
        Nothing, _
        True, _
        Tf12, Tf12)

        With lstStZatv
            .PocniCrtanje()
            .DodajKolona("ok", "", CtrlOk, 20, False)
            .DodajKolona("brdok", resTek.GetStrRob("m-brdok"), BrDok, 160, True)
            ' A custom option name with the "#nekod#" marker is used as the header with the marker
            ' stripped. Otherwise the standard resource text is used.
            If InStr(pom, "#nekod#") > 0 Then
                .DodajKolona("divz", Replace(AltIm.NajdiOpcImeMaska("p-divizija"), "#nekod#", ""), txtSifDivZatv, Raz, True)
            Else
                .DodajKolona("divz", resTek.GetStrRob("p-divizija"), txtSifDivZatv, Raz, True)
            End If
            .DodajKolona("datum", resTek.GetStrRob("datum"), DatDok, 80, True)
            .DodajKolona("dosp", resTek.GetStrRob("m-datdosp"), DatDosp, 70, True)
            .DodajKolona("izndok", resTek.GetStrRob("m-iznos"), IznDok, 90, True)
            .DodajKolona("nezatv", resTek.GetStrRob("m-nezatvizn"), IznNeZatv, 100, True)
            ' Only the "ok" and "iznzazatv" columns are editable. IznZaZatvProv validates the
            ' amount column.
            .DodajKolona("iznzazatv", resTek.GetStrRob("m-iznzazatv"), IznZaZatv, 100, False, AddressOf IznZaZatvProv)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRedZatv runs on row changes, so the sum and bPoNovoZatv are updated each
            ' time the user leaves a row.
            .PostaviCallBackRutini(AddressOf OdiVoNovRedZatv)
            DodajHandleriGlavni()
            .Pocni()
        End With
        ' The "ok" cell holds a single marker character, "+" or " ", set by CtrlOk_KeyPress.
        CtrlOk.MaxLength = 1
        Controls.AddRange(New System.Windows.Forms.Control() {lstStZatv, CtrlOk, BrDok, txtSifDivZatv, DatDok, IznDok, IznNeZatv, IznZaZatv})

        lblONeZatvIzn.Text = resTek.GetStrRob("m-nezatvizn")
        lblONeZatvIzn.Location = New System.Drawing.Point(lstStZatv.Left + lstStZatv.Width + 10, lstStZatv.Top + 30)
        lblONeZatvIzn.Size = New System.Drawing.Size(100, 18)
        lblONeZatvIzn.Font = Tf12

        lblNeZatvIzn.Location = New System.Drawing.Point(lblONeZatvIzn.Left + lblONeZatvIzn.Width + 10, lblONeZatvIzn.Top)
        lblNeZatvIzn.Size = New System.Drawing.Size(130, 18)
        lblNeZatvIzn.Font = Tf12
        Controls.AddRange(New System.Windows.Forms.Control() {lblONeZatvIzn, lblNeZatvIzn})
        ' The fiscal hint and its Ctrl-A shortcut label show only when bFiscOdKtoPobar is set.
        ' They are placed 30 below the remaining-amount caption.
        If bFiscOdKtoPobar <> "" Then
            With lblPecFisc
                .Location = New System.Drawing.Point(lblONeZatvIzn.Left, lblONeZatvIzn.Top + 30)
                .Text = resTek.GetStrRob("p-fisc")
                .AutoSize = True
                .Font = Tf14
            End With
            With lblPecFisc2
                .Location = New System.Drawing.Point(lblPecFisc.Left, lblPecFisc.Top + 20)
                .Text = "Ctrl-A"
                .AutoSize = True
                .Font = Tf14
            End With
            Controls.AddRange(New System.Windows.Forms.Control() {lblPecFisc, lblPecFisc2})
        End If

        bNacrtanZ = True
    End Sub


    ''' <summary>
    ''' Turns a key in the "ok" cell into an amount to close for the current row. The amount is
    ''' capped at what the line still has left, and then the cursor moves to the next row.
    ''' </summary>
    Private Sub CtrlOk_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
           Handles CtrlOk.KeyPress
        Dim NezatvIzn As Decimal, IznZaNaselba As Decimal, ZnVr As Integer
        Dim DolPob As Decimal
        Dim Vnes As String = e.KeyChar
        Dim Dolzi As Decimal, Pobar As Decimal
        ZnVr = 1
        ' Denar fields are used unless the form is in foreign currency without closing in denars.
        ' PresmZbirZatv and NapolniZatvGridPoNovo use the same rule.
        If bDaliDev <> "D" Or bDevZatvDen = "D" Then
            Dolzi = TxtVoDec(txtDolzi.Text)
            Pobar = TxtVoDec(txtPobar.Text)
        Else
            Dolzi = TxtVoDec(txtDolziDev.Text)
            Pobar = TxtVoDec(txtPobarDev.Text)
        End If
        Call MarkImaPromena()
        DolPob = Dolzi + Pobar
        ' "/" only shows the allowed discounted amount and changes nothing. Example with IznDok
        ' 1000, unclosed 600 and bProcOdobr 2: 1000*0.98 - (1000-600) = 580.
        If Vnes = "/" AndAlso bProcOdobr > 0 Then
            Dim DovolenoZatv As Decimal
            DovolenoZatv = Round( _
                            TxtVoDec(IznDok.Text) * (1 - bProcOdobr / 100) - _
                            (TxtVoDec(IznDok.Text) - TxtVoDec(IznNeZatv.Text)))
            MessageBox.Show("Dovolen iznos za zatvaranje: " & DovolenoZatv.ToString())
            e.Handled = True
            Exit Sub
        ElseIf Vnes = "+" Or Vnes = "." Or Vnes = " " OrElse Vnes = "*" OrElse IsNumeric(Vnes) Then
            ' Nothing is left to distribute when the line amount equals the sum already closed, so
            ' the key is rejected with a beep.
            If DolPob - decVkIznStav = 0 Then
                Beep()
                e.Handled = True
                Exit Sub
            End If
            CtrlOk.Text = "+"
            NezatvIzn = TxtVoDec(IznNeZatv.Text)
            IznZaNaselba = TxtVoDec(IznDok.Text)
            'se naoagja predznakot na iznosot dali e na strana na zadolzuvanje ili razduzuvanje
            If DolPob > 0 And IznZaNaselba < 0 Or DolPob < 0 And IznZaNaselba > 0 Then
                ZnVr = -1
            End If
            ' "*" with no bProcOdobr is not numeric, so it falls through to the plain
            ' full-unclosed-amount branch below.
            If Vnes = "*" AndAlso bProcOdobr > 0 Then
                Dim pomIzn As Decimal
                pomIzn = Round( _
                        IznZaNaselba * (1 - bProcOdobr / 100) - _
                       (IznZaNaselba - NezatvIzn))
                ' The discounted amount is used only if it fits in what is left. Otherwise the
                ' remainder is used, with ZnVr applied. Example: DolPob 500, already 200,
                ' discounted 250 gives 300 > 250, so 250 is used.
                If Abs(DolPob) - Abs(decVkIznStav) > Abs(pomIzn) Then
                    IznZaZatv.Text = pomIzn.ToString(bIznosFormat)
                Else
                    IznZaZatv.Text = ((Convert.ToDecimal(Dolzi + Pobar) - decVkIznStav) * ZnVr).ToString(bIznosFormat)
                End If
            ElseIf IsNumeric(Vnes) Then
                Dim NekotPom As Decimal
                ' A digit key is used as the discount percent itself, so "3" closes the unclosed
                ' amount less 3% of the document amount.
                NekotPom = Round( _
                            IznZaNaselba * (1 - TxtVoDec(Vnes) / 100) - _
                           (IznZaNaselba - NezatvIzn))
                If Abs(DolPob) - Abs(decVkIznStav) > Abs(NekotPom) Then
                    IznZaZatv.Text = NekotPom.ToString(bIznosFormat)
                Else
                    IznZaZatv.Text = ((Convert.ToDecimal(Dolzi + Pobar) - decVkIznStav) * ZnVr).ToString(bIznosFormat)
                End If
            Else
                ' Example: DolPob 500, already closed 200, unclosed 400 gives 300, which is not >
                ' 400, so (500-200)*ZnVr = 300 is written.
                If Abs(DolPob) - Abs(decVkIznStav) > Abs(NezatvIzn) Then
                    IznZaZatv.Text = NezatvIzn.ToString(bIznosFormat)
                Else
                    IznZaZatv.Text = ((Convert.ToDecimal(Dolzi + Pobar) - decVkIznStav) * ZnVr).ToString(bIznosFormat)
                End If
            End If
            e.Handled = True
            lstStZatv.OdiVoNarednaRedica()
        ElseIf Vnes = "-" Then
            ' "-" unmarks the row and zeroes its amount. Other keys are left unhandled and reach
            ' the one-character cell as typed.
            CtrlOk.Text = " "
            IznZaZatv.Text = "0"
            e.Handled = True
            lstStZatv.OdiVoNarednaRedica()
        End If

    End Sub

    ''' <summary>
    ''' Checks the amount typed in the "iznzazatv" cell. On failure it puts the reason on the main
    ''' status bar and returns Nothing, which for Boolean is False.
    ''' </summary>
    Private Function IznZaZatvProv() As Boolean
        Dim DebObraboten As Decimal, ZaZatvObraboten As Decimal, IznNezatv As Decimal
        Call MarkImaPromena()
        DebObraboten = TxtVoDec(IznDok.Text)
        ZaZatvObraboten = TxtVoDec(IznZaZatv.Text)

        ' The amount to close must have the same sign as the document amount. Zero on either side
        ' always passes.
        If (DebObraboten < 0 And ZaZatvObraboten > 0 Or DebObraboten > 0 And ZaZatvObraboten < 0) Then
            oForm.staPrv.Panels(0).Text = resTek.GetStrRob("neokznak")
            Return Nothing
        End If
        IznNezatv = TxtVoDec(lstStZatv.Pole("nezatv"))
        ' The amount may not exceed the row's unclosed amount in absolute value. Example: unclosed
        ' 600 with -700 typed is rejected.
        If Abs(ZaZatvObraboten) > Abs(IznNezatv) Then
            oForm.staPrv.Panels(0).Text = resTek.GetStrRob("nemozepov")
            Return Nothing
        End If
        Return True
    End Function

    ''' <summary>
    ''' Reloads the open items for the current line into bPoNovoZatv and redraws the grid.
    ''' CistiStariZatv forces a fresh load from open postings even when the line already has an ID.
    ''' </summary>
    Private Sub DajStavkiZatvPoNovo(ByVal CistiStariZatv As Boolean)
        Dim Dolzi As Decimal, Pobar As Decimal
        'zacistuvanje na lst so zatvarawa vo slucaj ako e denarna
        If bDaliDev <> "D" Or bDevZatvDen = "D" Then
            Dolzi = Konv.TxtVoDec(txtDolzi.Text)
            Pobar = Konv.TxtVoDec(txtPobar.Text)
        Else
            Dolzi = Konv.TxtVoDec(txtDolziDev.Text)
            Pobar = Konv.TxtVoDec(txtPobarDev.Text)
        End If
        lblNeZatvIzn.Text = ""
        ' The grid is reset to a single empty row before reloading, or when both sides are filled.
        If CistiStariZatv OrElse _
                (Dolzi <> 0 And Pobar <> 0) Then
            If Not lstStZatv Is Nothing Then
                lstStZatv.PocniCrtanje()
                lstStZatv.BrisiLista()
                lstStZatv.DodajRedica()
                lstStZatv.ZavrsiCrtanjeBezFokus()
                lstStZatv.PocniBezFokus()
            End If
            ' A line with both debit and credit amounts gets no items to close, so the grid stays
            ' empty.
            If Dolzi <> 0 And Pobar <> 0 Then
                Exit Sub
            End If
        End If
        ' Clearing first means that any exit path below, with no account, no partner or zero
        ' amounts, shows an empty grid with the full amount as remaining.
        bPoNovoZatv = Nothing
        If txtKto.Text <> "" AndAlso txtSifraKup.Text <> "" Then
            If Dolzi <> 0 OrElse Pobar <> 0 Then
                Dim MojFD As New BazaFinDok
                Dim StBaras As Integer
                StBaras = Konv.TxtVoInt(txtAnID.Text)

                ' A new line (AnID 0), or a forced refresh, reads the partner's open postings. A
                ' saved line reloads its own document by ID instead.
                If CistiStariZatv OrElse StBaras = 0 Then
                    With MojFD
                        .Sifra_Dok = OdrTipDok(Dolzi, Pobar)
                        .Dolzi = Dolzi
                        .Pobaruva = Pobar
                        .Sifra_Kup = txtSifraKup.Text
                        .Kto = txtKto.Text
                        ' For a foreign-currency document type, the currency and the sum of both
                        ' foreign-currency amounts are passed along.
                        If .bTDDev = "D" Then
                            .KojaVal = txtKojaVal.Text
                            .DevIznos = Konv.TxtVoDec(txtDolziDev.Text) + Konv.TxtVoDec(txtPobarDev.Text)
                        End If
                    End With
                    ' Open postings of a foreign-currency type are read only once a currency is
                    ' entered. Until then bPoNovoZatv stays Nothing.
                    If MojFD.bTDDev <> "D" Or txtKojaVal.Text <> "" Then
                        ' "D" always limits closing to the line's organisational unit. "S" limits
                        ' it only for accounts listed in bAnalZatvFinEdnaOE.
                        If TekParam.ZatvFinEdnaOE = "D" Then
                            MojFD.ZatvFinEdnaOE = "D"
                            MojFD.Sifra_OE = txtSifraOE.Text
                        ElseIf TekParam.ZatvFinEdnaOE = "S" Then
                            Dim bTazi As String, ii As Integer
                            bTazi = "N"
                            ' Codes are compared trimmed. The first match ends the search.
                            For ii = 0 To UBound(bAnalZatvFinEdnaOE)
                                If txtKto.Text.Trim = bAnalZatvFinEdnaOE(ii).Trim Then
                                    bTazi = "D"
                                    Exit For
                                End If
                            Next

                            MojFD.ZatvFinEdnaOE = bTazi
                            MojFD.Sifra_OE = txtSifraOE.Text
                        End If
                        MojFD.PodigniOtvStavki(cn)
                        Call DodeliStZatvPoNovo(MojFD)
                    End If
                ElseIf SrvGlk.PodigniFindokSoId(MojFD, StBaras) Then
                    Call DodeliStZatvPoNovo(MojFD)
                End If
            End If
        End If
        ' Always runs, so the grid and the remaining label match bPoNovoZatv whichever path was
        ' taken.
        Call NapolniZatvGridPoNovo(Me.bPoNovoZatv)
    End Sub

    ''' <summary>
    ''' Picks the document type for reading open postings from the account's DaliDev and DaliKupuv
    ''' flags. With DaliKupuv "K", a non-zero debit picks the ...FakKup constant and otherwise
    ''' ...UplKup. For any other value, a non-zero credit picks ...FakDob and otherwise ...UplDob.
    ''' </summary>
    Private Function OdrTipDok(ByVal TDolzi As Decimal, ByVal TPobar As Decimal) As String
        Dim TDDev As String, TKupDob As String
        OdrTipDok = ""
        Dim MojaAnal As New BazaAnal
        Dim MiZn As Greski = Nothing
        ' If the account cannot be loaded, both flags stay Nothing. Comparisons against "D" and
        ' "K" then fail, so the non-currency ...Dob branch is chosen.
        If MojaAnal.Podigni(txtKto.Text, PodigniOpcii.Postoecki, MiZn) Then
            TDDev = MojaAnal.DaliDev
            TKupDob = MojaAnal.DaliKupuv
        End If
        If TDDev = "D" Then
            If TKupDob = "K" Then
                If TDolzi <> 0 Then
                    OdrTipDok = BazaGKNal.TDDevFakKup
                Else
                    OdrTipDok = BazaGKNal.TDDevUplKup
                End If
            Else
                If TPobar <> 0 Then
                    OdrTipDok = BazaGKNal.TDDevFakDob
                Else
                    OdrTipDok = BazaGKNal.TDDevUplDob
                End If
            End If
        Else
            If TKupDob = "K" Then
                If TDolzi <> 0 Then
                    OdrTipDok = BazaGKNal.TDFakKup
                Else
                    OdrTipDok = BazaGKNal.TDUplKup
                End If
            Else
                If TPobar <> 0 Then
                    OdrTipDok = BazaGKNal.TDFakDob
                Else
                    OdrTipDok = BazaGKNal.TDUplDob
                End If
            End If
        End If
        ' The type constants may carry padding, which is trimmed before the value is used as
        ' Sifra_Dok.
        OdrTipDok = OdrTipDok.Trim
    End Function

    ''' <summary>
    ''' Copies the loaded open items into bPoNovoZatv and zeroes decVkIznStav, so the sum is rebuilt
    ''' from the grid afterwards. With no items, bPoNovoZatv stays Nothing.
    ''' </summary>
    Private Sub DodeliStZatvPoNovo(ByVal MojFinDok As BazaFinDok)
        Dim i As Integer
        decVkIznStav = 0
        bPoNovoZatv = Nothing
        With MojFinDok
            If MojFinDok.StavkiZatv Is Nothing Then
                i = -1
            Else
                i = UBound(.StavkiZatv)
                ' bPoNovoZatv gets its own array of the same length, so later write-backs from
                ' OdiVoNovRedZatv do not resize the document's array.
                ReDim bPoNovoZatv(i)
                Array.Copy(.StavkiZatv, bPoNovoZatv, i + 1)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds the grid rows from the given items and refreshes the sum and the remaining label.
    ''' Grid row numbers count only the items shown, a rule OdiVoNovRedZatv relies on.
    ''' </summary>
    Private Sub NapolniZatvGridPoNovo(ByVal MojStavkiZatv() As FinZatv)
        ' With no items, the grid is emptied and the whole line amount is shown as remaining.
        If MojStavkiZatv Is Nothing Then
            If Not lstStZatv Is Nothing Then
                lstStZatv.PocniCrtanje()
                lstStZatv.BrisiLista()
                lstStZatv.DodajRedica()
                lstStZatv.ZavrsiCrtanjeBezFokus()
                lstStZatv.PocniBezFokus()
            End If
            If bDaliDev <> "D" Or bDevZatvDen = "D" Then
                lblNeZatvIzn.Text = (Konv.TxtVoDec(txtDolzi.Text) + Konv.TxtVoDec(txtPobar.Text)).ToString(bIznosFormat)
            Else
                lblNeZatvIzn.Text = (Konv.TxtVoDec(txtDolziDev.Text) + Konv.TxtVoDec(txtPobarDev.Text)).ToString(bIznosFormat)
            End If
            Exit Sub
        End If
        Dim UBMojstaviZatv As Integer = UBound(MojStavkiZatv)
        Dim StBaras As Integer
        StBaras = Konv.TxtVoInt(txtAnID.Text)
        lstStZatv.PocniCrtanje()
        lstStZatv.BrisiLista()
        Dim i As Integer, RedenBroj As Integer
        Dim StrOkP As String, BrDP As String, StrNaslF As String, StrN As String
        For i = 0 To UBMojstaviZatv
            ' Items without an organisational unit, and the posting that belongs to the current
            ' line itself (same AnID), are not shown.
            If MojStavkiZatv(i).Sifra_OE <> "" AndAlso MojStavkiZatv(i).AnID <> StBaras Then
                If MojStavkiZatv(i).IznZaZatv <> 0 Then
                    StrOkP = "+"
                Else
                    StrOkP = " "
                End If
                StrN = MojStavkiZatv(i).Sifra_Dok
                ' Without an external number the label is OE-type/number. With one, the formatted
                ' internal number is appended in parentheses. The NapolniZatvGridPoNovo search
                ' below looks for that ")".
                If MojStavkiZatv(i).EkstBrDok.Trim = "" Then
                    StrNaslF = MojStavkiZatv(i).Sifra_OE & "-" & StrN & "/" & MojStavkiZatv(i).Broj_Dok.ToString
                Else
                    StrNaslF = MojStavkiZatv(i).EkstBrDok
                    ' Document types of exactly three characters starting with "80" show only the
                    ' external number.
                    If Not (StrN.StartsWith("80") And StrN.Length = 3) Then
                        StrNaslF = StrNaslF & "   (" & _
                            UnvFormat.OeDokBroj(MojStavkiZatv(i).Sifra_OE, _
                                StrN, _
                                MojStavkiZatv(i).Broj_Dok.ToString) & ")"
                    End If
                End If
                If MojStavkiZatv(i).Sifra_Pat <> "" Then
                    StrNaslF = StrNaslF & " K" & MojStavkiZatv(i).Sifra_Pat
                End If
                ' The due date is Datum plus Rok days. Example: 10/03 with Rok 30 gives 09/04.
                Dim PomString() As String = New String() { _
                    StrOkP, _
                    StrNaslF, _
                    MojStavkiZatv(i).Sifra_Div, _
                    Format(MojStavkiZatv(i).Datum, "dd/MM/yyyy").ToString, _
                    Format(DateAdd(DateInterval.Day, MojStavkiZatv(i).Rok, MojStavkiZatv(i).Datum), "dd/MM/yy").ToString, _
                    MojStavkiZatv(i).IznDok.ToString(bIznosFormat), _
                    MojStavkiZatv(i).NezatvIzn.ToString(bIznosFormat), _
                    MojStavkiZatv(i).IznZaZatv.ToString(bIznosFormat)}
                lstStZatv.DodajRedica(PomString)
            End If
        Next
        ' The trailing empty row is added after the items and matches no item in bPoNovoZatv.
        lstStZatv.DodajRedica()
        lstStZatv.ZavrsiCrtanjeBezFokus()
        lstStZatv.PocniBezFokus()
        ' This value is overwritten right away by PresmZbirZatv, which recomputes decVkIznStav
        ' from the rows.
        If bDaliDev <> "D" Or bDevZatvDen = "D" Then
            lblNeZatvIzn.Text = (Konv.TxtVoDec(txtDolzi.Text) + Konv.TxtVoDec(txtPobar.Text) - decVkIznStav).ToString(bIznosFormat)
        Else
            lblNeZatvIzn.Text = (Konv.TxtVoDec(txtDolziDev.Text) + Konv.TxtVoDec(txtPobarDev.Text) - decVkIznStav).ToString(bIznosFormat)
        End If
        Call PresmZbirZatv()
        ' decPrethSost keeps the sum as loaded, before the user edits anything.
        decPrethSost = decVkIznStav
        RedenBroj = lstStZatv.BrojNaRedici
        Dim BrDokNajden_DaliE As Boolean = False

        ' When nothing is marked yet, the cursor jumps to the row matching the line's document
        ' number. Rows count from 1.
        If txtBrDok.Text <> "" AndAlso decVkIznStav = 0 AndAlso Not MojStavkiZatv Is Nothing Then
            For i = 1 To RedenBroj
                BrDP = lstStZatv.Pole("brdok", i)
                ' The first pass matches the number just before ")", which is the end of the
                ' parenthesized internal number. Only positions after the start count.
                If BrDP.IndexOf(txtBrDok.Text & ")") > 0 Then
                    lstStZatv.OdiNaRedicaKolona(i, "ok", False)
                    BrDokNajden_DaliE = True
                    Exit For
                End If
            Next
            If Not BrDokNajden_DaliE Then
                For i = 1 To RedenBroj
                    ' A leading space lets a match at the very start count. Example: "123/45" with
                    ' txtBrDok "123" gives " 123/45", found at index 1.
                    StrNaslF = " " & lstStZatv.Pole("brdok", i)
                    If StrNaslF.IndexOf(txtBrDok.Text) > 0 Then
                        lstStZatv.OdiNaRedicaKolona(i, "ok", False)
                        BrDokNajden_DaliE = True
                        Exit For
                    End If
                Next

            End If
        End If
    End Sub


    ''' <summary>
    ''' Recomputes the sum from the grid before writing the edited amount back into bPoNovoZatv.
    ''' </summary>
    Private Function OdiVoNovRedZatv(ByVal OdRed As Integer) As Boolean
        Call PresmZbirZatv()

        ' Writes the edited amount back to bPoNovoZatv, matching grid row OdRed to the item shown
        ' in that row with the same rule NapolniZatvGridPoNovo uses. The trailing blank row
        ' matches no item.
        If (bPoNovoZatv Is Nothing) = False Then
            Dim StBaras As Integer = Konv.TxtVoInt(txtAnID.Text)
            Dim k As Integer, Red As Integer = 0
            For k = 0 To UBound(bPoNovoZatv)
                If bPoNovoZatv(k).Sifra_OE <> "" AndAlso bPoNovoZatv(k).AnID <> StBaras Then
                    Red = Red + 1
                    If Red = OdRed Then
                        bPoNovoZatv(k).IznZaZatv = Konv.TxtVoDec(IznZaZatv.Text)
                        Exit For
                    End If
                End If
            Next
        End If
        Return True
    End Function


    ''' <summary>
    ''' Sums the "iznzazatv" column over all rows into decVkIznStav and shows the line amount minus
    ''' that sum in lblNeZatvIzn.
    ''' </summary>
    Private Sub PresmZbirZatv()
        Dim RedenB As Integer, i As Integer
        RedenB = lstStZatv.BrojNaRedici
        Dim VkIzn As Decimal = 0
        Dim DolPob As Decimal
        Dim IznOtvorStAPIRN As Decimal
        If bDaliDev <> "D" Or bDevZatvDen = "D" Then
            DolPob = Konv.TxtVoDec(txtDolzi.Text) + Konv.TxtVoDec(txtPobar.Text)
        Else
            DolPob = Konv.TxtVoDec(txtDolziDev.Text) + Konv.TxtVoDec(txtPobarDev.Text)
        End If
        For i = 1 To RedenB

            IznOtvorStAPIRN = Konv.TxtVoDec(lstStZatv.Pole("iznzazatv", i))
            ' Each amount is added with DolPob's sign. Example: DolPob -1000 with rows 300 and
            ' -200 gives a sum of -500 and a remaining amount of -500. When DolPob is 0, amounts
            ' are added as they are.
            If DolPob < 0 And IznOtvorStAPIRN > 0 Or DolPob > 0 And IznOtvorStAPIRN < 0 Then
                VkIzn = VkIzn + (IznOtvorStAPIRN * -1)
            Else
                VkIzn = VkIzn + IznOtvorStAPIRN
            End If
        Next
        decVkIznStav = VkIzn
        lblNeZatvIzn.Text = (DolPob - decVkIznStav).ToString(bIznosFormat)
    End Sub

    ''' <summary>
    ''' Collects the distinct division codes of the rows being closed. If there is more than one, it
    ''' reports "RazlDiv". If there is exactly one, it fills the line's division when that is empty,
    ''' or reports "RazlDivStav" when it differs.
    ''' </summary>
    Private Sub ProvRazlDivizii()
        Dim SifDiv As String, i As Integer, JaNajdigriv As Boolean, PostojatDivi As Integer
        Dim Izn As Decimal
        Dim n As Integer

        n = lstStZatv.BrojNaRedici
        SifDiv = txtSifraDiv.Text.Trim()
        JaNajdigriv = False
        PostojatDivi = -1
        n = 5
        ' The array starts with slots 0..5 and grows by 5 whenever PostojatDivi passes its top
        ' index.
        Dim SifDivNiza(n) As String

        For i = 1 To lstStZatv.BrojNaRedici
            Izn = TxtVoDec(lstStZatv.Pole("iznzazatv", i))
            ' Rows with a zero amount, including the trailing empty row, do not count. With
            ' divisions turned off, no code is collected.
            If bDaliDivizii = "D" AndAlso Izn <> 0 Then
                Dim j As Integer
                Dim novadiv As Boolean
                Dim noviven As String = lstStZatv.Pole("divz", i)
                novadiv = True
                For j = 0 To PostojatDivi
                    If noviven = SifDivNiza(j) Then
                        novadiv = False
                        Exit For
                    End If
                Next
                If novadiv Then
                    PostojatDivi = PostojatDivi + 1
                    If PostojatDivi > n Then
                        n = n + 5
                        ReDim Preserve SifDivNiza(n)
                    End If
                    SifDivNiza(PostojatDivi) = noviven
                End If
            End If
        Next
        ReDim Preserve SifDivNiza(PostojatDivi)
        ' PostojatDivi is the last filled index, so 0 means exactly one division and -1 means
        ' none. With none, nothing is done.
        If PostojatDivi > 0 Then
            Por("RazlDiv")
        ElseIf PostojatDivi > -1 Then
            If SifDiv = "" Then
                txtSifraDiv.Text = SifDivNiza(0)
                lstStavki.Stavi("div", SifDivNiza(0))
            ElseIf SifDiv <> SifDivNiza(0) Then
                Por("RazlDivStav")
            End If
        End If
    End Sub


    ''' <summary>
    ''' The three Enter handlers record which area has focus. Header fields clear both flags, line
    ''' fields set bGridAktiven, and closing-grid cells set bGridZAktiven.
    ''' </summary>
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
        bGridZAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
        bGridZAktiven = False
    End Sub
    Private Sub Pole_Enter2(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
        bGridZAktiven = True
    End Sub

    ''' <summary>
    ''' Wires the focus flags: the order header fields use Pole_Enter, the line-entry fields use
    ''' Pole_Enter1, and the two editable closing cells use Pole_Enter2.
    ''' </summary>
    Private Sub DodajHandleriGlavni()
        AddHandler txtSifNal.Enter, _
                   New EventHandler(AddressOf Pole_Enter)
        AddHandler txtBrNal.Enter, _
                   New EventHandler(AddressOf Pole_Enter)
        AddHandler txtDatum.Enter, _
                   New EventHandler(AddressOf Pole_Enter)
        AddHandler txtOdiNaRed.Enter, _
                   New EventHandler(AddressOf Pole_Enter)

        AddHandler txtKto.Enter, _
                   New EventHandler(AddressOf Pole_Enter1)
        AddHandler txtDatDok.Enter, _
                   New EventHandler(AddressOf Pole_Enter1)
        AddHandler txtRok.Enter, _
                   New EventHandler(AddressOf Pole_Enter1)
        AddHandler txtBrDok.Enter, _
                   New EventHandler(AddressOf Pole_Enter1)
        AddHandler txtSifraOE.Enter, _
                   New EventHandler(AddressOf Pole_Enter1)
        AddHandler txtSifraDiv.Enter, _
                   New EventHandler(AddressOf Pole_Enter1)
        AddHandler txtSifraKup.Enter, _
                   New EventHandler(AddressOf Pole_Enter1)
        AddHandler txtDolzi.Enter, _
                   New EventHandler(AddressOf Pole_Enter1)
        AddHandler txtPobar.Enter, _
                   New EventHandler(AddressOf Pole_Enter1)
        AddHandler txtOpis.Enter, _
                   New EventHandler(AddressOf Pole_Enter1)
        AddHandler txtSifPat.Enter, _
                   New EventHandler(AddressOf Pole_Enter1)

        AddHandler CtrlOk.Enter, _
                   New EventHandler(AddressOf Pole_Enter2)
        AddHandler IznZaZatv.Enter, _
                    New EventHandler(AddressOf Pole_Enter2)
    End Sub

    ''' <summary>
    ''' These MaskOpst hooks are overridden to always return False for this form.
    ''' </summary>
    Overrides Protected Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Overrides Protected Function MozeKopcePregled() As Boolean
        Return False
    End Function

End Class
