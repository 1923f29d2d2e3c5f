' Partial form class that handles the voucher header (code, number, date) and checks each line
' field as the user leaves it. Each Prov function compares the field with the value kept in its
' matching bBese field and calls MarkImaPromena when they differ. For the account, customer, unit,
' currency and amount fields it also calls DajStavkiZatvPoNovo. ParamKto loads the account's
' attributes into the bDali and related flags, which BrisiNepotrebniPolinja and StoMozeDaSeEditira
' then use to clear and lock grid columns. The header events call OslobTekNalogAkoIma when focus
' enters the code or number field, and call ZafatiNalog once the number is validated.
Imports WTrgP.BazaGKNal
Imports WTrgP.BazaNalozi
Imports WTrgP.ServGK
Imports WTrgP.BazaTipNal
Imports WTrgP.NorrelorUtil
Imports WTrgP.SostSt
Imports WTrgP.BazaKomInt
Imports WTrgP.BazaAnal
Imports WTrgP.BazaTenokDanok
Imports WTrgP.BazaDivizii
Imports WTrgP.BazaTenokAmort
Imports WTrgP.UnvPreglBrDok

Partial Public Class MaskGKNal
    Inherits MaskOpst

    ''' <summary>
    ''' Calls OslobTekNalogAkoIma before the base confirm action goes ahead, and never blocks it
    ''' because it always returns True.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        OslobTekNalogAkoIma()
        Return True
    End Function
    ''' <summary>
    ''' Same as DrugoProveriAkc but for the cancel action: calls OslobTekNalogAkoIma and always lets
    ''' the cancel proceed.
    ''' </summary>
    Protected Overrides Function DrugoProveriPonisti() As Boolean
        OslobTekNalogAkoIma()
        Return True
    End Function

#Region " Fields "
#End Region

#Region " XTragac staski "
    ''' <summary>
    ''' Keeps the date as it was on entry, so txtDatum_Validated can tell a real change from a plain
    ''' pass through the field.
    ''' </summary>
    Private Sub txtDatum_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDatum.Enter
        bBeseDatum = txtDatum.Value
    End Sub
    Private Sub txtDatum_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDatum.Validated

        ' The model gets the new date first; if the change is rejected below, both the model and
        ' the control are set back to the date kept on entry.
        MojGKNal.Datum_Nal = txtDatum.Value
        If MojGKNal.Datum_Nal <> bBeseDatum Then
            ' A DelovGod of zero turns off the year check. Otherwise the year must equal DelovGod,
            ' so a date in any other year is refused with "nemendat" and reverted.
            If TekParam.DelovGod <> 0 Then
                If MojGKNal.Datum_Nal.Year <> TekParam.DelovGod Then
                    Msg.Por("nemendat") : MojGKNal.Datum_Nal = bBeseDatum : txtDatum.Value = bBeseDatum : Exit Sub
                End If
            End If
            ' The date is sent to SrvGlk only once bKreiranNalogot is True; before that, the new
            ' date lives only in MojGKNal.
            If bKreiranNalogot = True Then
                SrvGlk.PromeniDatNal(txtSifNal.Text.Trim, txtBrNal.Text.Trim, txtDatum.Value)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Proposes a number only when the field is empty, so a number the user already typed is never
    ''' overwritten.
    ''' </summary>
    Private Sub txtBrNal_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim wSifraNal As String, wPosledenBr As String
        OslobTekNalogAkoIma()
        If txtBrNal.Text = "" Then
            wSifraNal = txtSifNal.Text
            wPosledenBr = BazaNalozi.SledenBrojOdBrNal(wSifraNal)
            ' When DaliPredlNarNal returns "N", the proposal is one less than the next free
            ' number, but never below 1. For example, a next number of "15" becomes "14", while
            ' "1" stays "1".
            If BazaTipNal.DaliPredlNarNal(wSifraNal) = "N" Then
                If Konv.TxtVoInt(wPosledenBr) > 1 Then wPosledenBr = (Konv.TxtVoInt(wPosledenBr) - 1).ToString
            End If
            txtBrNal.Text = wPosledenBr
        End If
    End Sub
    Private Sub txtBrNal_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' A voucher reported with status "D" cannot be used: the number is cleared, and the code
        ' below then runs with the empty number.
        If SrvGlk.Status_Nalog_Zemi(MojGKNal.Sifra_Nal, txtBrNal.Text) = "D" Then 'Proveri dali nalogot e zatvoren
            txtBrNal.Text = ""
            Msg.Por("nalzatv")
        End If
        MojGKNal.Broj_Nal = txtBrNal.Text
        ' The date field is enabled only when ZafatiNalog succeeds.
        If ZafatiNalog() = False Then Exit Sub
        txtDatum.Enabled = True
    End Sub

    Private Sub txtSifNal_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSifNal.Enter
        OslobTekNalogAkoIma()
    End Sub
    Private Sub txtSifNal_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSifNal.Validated
        ' Copies the code into the model and shows whatever number the model already holds for it.
        MojGKNal.Sifra_Nal = txtSifNal.Text
        txtBrNal.Text = MojGKNal.Broj_Nal

        txtDatum.Enabled = True

        ' The MozeVoOvojObjProv check runs last, after the number and date fields are already
        ' filled and enabled.
        If Not MozeVoOvojObjProv() Then Exit Sub
    End Sub

    ''' <summary>
    ''' Returns True when no ImeOvojObj is configured. Otherwise it reads the "moze_glk" config
    ''' field for that object and allows entry only when the field is "D".
    ''' </summary>
    Private Function MozeVoOvojObjProv() As Boolean
        Dim wZem As String
        If TekParam.ImeOvojObj.Trim = "" Then Return True
        wZem = SrvKonfObj.KonfOpstZemiPole(TekParam.ImeOvojObj, "moze_glk")
        If wZem <> "D" Then
            ' DoEvents lets the message appear before the voucher state is reset and the current
            ' action is cancelled via Ponisti_Akc(True).
            Msg.Kazi("nedozv-ovoj-obj") : System.Windows.Forms.Application.DoEvents()
            MojGKNal.PostaviCepnatKogaVekeMoras(False)
            Me.Ponisti_Akc(True)
            Return False
        End If
        Return True
    End Function
#End Region

#Region " Provervanje "
    ''' <summary>
    ''' Every Prov check flags a changed line by setting txtSostSt to "P".
    ''' </summary>
    Private Sub MarkImaPromena()
        txtSostSt.Text = "P"
    End Sub
    ''' <summary>
    ''' Runs when focus leaves the account field. A changed account marks the line and calls
    ''' DajStavkiZatvPoNovo(True).
    ''' </summary>
    Private Function ProvKto_Izlez() As Boolean
        Dim wVal As String
        wVal = txtKto.Text.Trim
        If wVal <> bBeseKto Then
            MarkImaPromena()

            DajStavkiZatvPoNovo(True)

            Dim wrVO As Integer = lstStavki.TekovnaRedica
            ' An empty previous account means the line is being filled for the first time, so it
            ' gets a default document date.
            If bBeseKto = "" Then
                ' Takes the date from the row above when it has an account. Any error while
                ' reading that date is shown in a message box, and the date is left as it was.
                If wrVO > 1 AndAlso lstStavki.Pole("kto", wrVO - 1).Trim <> "" Then
                    Try
                        txtDatDok.DatumBox.Value = lstStavki.PoleDatum("datdok", wrVO - 1)
                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try
                Else
                    ' On the first row, or below a row with no account, the voucher date is used.
                    txtDatDok.DatumBox.Value = txtDatum.Value
                End If
            End If
        End If
        ' ParamKto, BrisiNepotrebniPolinja and StoMozeDaSeEditira run on every exit, even if the
        ' account did not change. The order matters because the last two read the flags that
        ' ParamKto sets.
        bBeseKto = wVal
        ParamKto() : BrisiNepotrebniPolinja() : StoMozeDaSeEditira()

        ' Customer/supplier accounts ("D" or "K") need an organisational unit. An empty one gets
        ' the default, or the last one entered on an earlier line. For CALNOREL the default is
        ' always used.
        If bDaliKupuv = "D" OrElse bDaliKupuv = "K" Then
            If Me.txtSifraOE.Text = "" Then
                If TekParam.KojaFirma = "CALNOREL" Then
                    Me.txtSifraOE.Text = MojDefOe
                ElseIf bPoslOrg <> "" Then
                    Me.txtSifraOE.Text = bPoslOrg
                Else : Me.txtSifraOE.Text = MojDefOe
                End If
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Returns False, keeping the user in the field, when a year or month warning is declined.
    ''' </summary>
    Private Function ProvDatDok() As Boolean
        Dim wVal As String, wDat, wDatDok As Date
        wDatDok = txtDatDok.DatumBox.Value
        wDat = txtDatum.Value
        ' A year that differs from the voucher date always asks for confirmation, with "No" as the
        ' default answer.
        If wDatDok.Year <> wDat.Year Then
            If Not Msg.Norrelor("razl-god", DaNe.Ne, True) Then Return False
        End If
        If wDatDok.Month <> wDat.Month Then
            ' For a month mismatch, GlkPreduprMesGod "P" asks only on the first row and defaults
            ' to "Yes". "N" never asks. Any other value asks on every row and defaults to "No".
            If GlkPreduprMesGod = "P" Then
                If lstStavki.TekovnaRedica = 1 Then
                    If Not Msg.Norrelor("razl-mes", DaNe.Da, True) Then Return False
                End If
            ElseIf GlkPreduprMesGod = "N" Then
            Else
                If Not Msg.Norrelor("razl-mes", DaNe.Ne, True) Then Return False
            End If
        End If

        ' The line counts as changed if the grid has no date yet, or if the date differs from
        ' either the grid value or the last checked value.
        wVal = lstStavki.Pole("datdok")
        If wVal = "" Then
            MarkImaPromena()
        ElseIf wDatDok <> Konv.TxtVoDate(wVal) Then
            MarkImaPromena()
        ElseIf wDatDok <> bBeseDatDok Then
            MarkImaPromena()
        End If
        bBeseDatDok = wDatDok
        Return True
    End Function
    ''' <summary>
    ''' Same compare, mark and remember pattern as the other simple checks; the text is converted to
    ''' a decimal before comparing.
    ''' </summary>
    Private Function ProvRok() As Boolean
        Dim wVal As Decimal
        wVal = Konv.TxtVoDec(txtRok.Text.Trim)
        If wVal <> bBeseRok Then
            MarkImaPromena()
        End If
        bBeseRok = wVal
        Return True
    End Function
    Private Function ProvBrDok() As Boolean
        Dim wVal As String
        wVal = txtBrDok.Text.Trim
        If wVal <> bBeseBrDok Then
            MarkImaPromena()
        End If
        bBeseBrDok = wVal
        Return True
    End Function
    ''' <summary>
    ''' When TekParam.ZatvFinEdnaOE is "D" or "S", changing the unit also calls DajStavkiZatvPoNovo.
    ''' </summary>
    Private Function ProvOE() As Boolean
        Dim wVal As String
        wVal = txtSifraOE.Text.Trim
        If wVal <> bBeseOe Then
            MarkImaPromena()
            If TekParam.ZatvFinEdnaOE = "D" OrElse TekParam.ZatvFinEdnaOE = "S" Then
                DajStavkiZatvPoNovo(True)
            End If
        End If
        ' bPoslOrg is remembered so that ProvKto_Izlez can default the next customer/supplier line
        ' to this unit.
        bPoslOrg = wVal : bBeseOe = wVal
        Return True
    End Function
    Private Function ProvDiv() As Boolean
        Dim wVal As String
        wVal = txtSifraDiv.Text.Trim
        If wVal <> bBeseDiv Then
            MarkImaPromena()
        End If
        bBeseDiv = wVal
        Return True
    End Function
    ''' <summary>
    ''' Same compare, mark and remember pattern, applied to txtSifPat.
    ''' </summary>
    Private Function ProvPat() As Boolean
        Dim wVal As String
        wVal = txtSifPat.Text
        If wVal <> bBesePat Then
            MarkImaPromena()
        End If
        bBesePat = wVal
        Return True
    End Function

    ''' <summary>
    ''' Default overload: runs the missing-customer question.
    ''' </summary>
    Private Function ProvKup() As Boolean
        Return ProvKup(True)
    End Function
    ''' <summary>
    ''' wPrasaj False skips the missing-customer question, leaving only the change tracking.
    ''' </summary>
    Private Function ProvKup(ByVal wPrasaj As Boolean) As Boolean
        Dim wVal As String
        wVal = txtSifraKup.Text.Trim
        If wVal <> bBeseKup Then
            MarkImaPromena()
            DajStavkiZatvPoNovo(True)
        End If
        lbltxtImeKup.Text = txtImeKup.Text
        bBeseKup = wVal
        If wPrasaj Then
            If bGlkOdmaKupKontr = "D" Then
                If bDaliKupuv = "D" OrElse bDaliKupuv = "K" Then
                    ' Asks only when bGlkOdmaKupKontr is "D", the account is a customer/supplier
                    ' account, an account is entered and no customer is. A True answer from
                    ' Msg.Norrelor fails the check so the user can fix the line.
                    If txtSifraKup.Text.Trim = "" AndAlso txtKto.Text.Trim <> "" Then
                        If Msg.Norrelor("ne-e-vnesen-komint", resTek.GetStrRob("ispravka") & "?", DaNe.Da, True) Then Return False
                    End If
                End If
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' For customer/supplier accounts, a debit change that flips the sign is refused, but only when
    ''' lblNeZatvIzn differs from the old value. For example, old 100, new -50 and lblNeZatvIzn 80
    ''' is refused. If lblNeZatvIzn were 100, the change would be accepted. On refusal, bBeseDolzi
    ''' keeps the old value.
    ''' </summary>
    Private Function ProvDolzi() As Boolean
        Dim wVal, wStVal, wDolzi As Decimal
        wVal = Konv.TxtVoDec(txtDolzi.Text.Trim)
        wStVal = Me.bBeseDolzi
        If wVal <> bBeseDolzi Then
            If bDaliKupuv = "D" OrElse bDaliKupuv = "K" Then
                wDolzi = Konv.TxtVoDec(lblNeZatvIzn.Text)
                If wDolzi <> wStVal Then
                    If (wVal > 0 AndAlso wStVal < 0) OrElse (wVal < 0 AndAlso wStVal > 0) Then
                        Msg.Por("NeMozeDrStr") : Return False
                    End If
                End If
            End If
            MarkImaPromena()
            Dim wPrPoG As Boolean = False
            ' DajStavkiZatvPoNovo runs only when bPoNovoZatv is Nothing, when the amount drops to
            ' zero from non-zero, or when its sign flips. With bPoNovoZatv set, going from 100 to
            ' 120 does not call it.
            If bPoNovoZatv Is Nothing OrElse (wVal = 0 AndAlso wStVal <> 0) OrElse (wVal > 0 AndAlso wStVal < 0) OrElse (wVal < 0 AndAlso wStVal > 0) Then
                wPrPoG = True
                DajStavkiZatvPoNovo(wPrPoG)
            End If
        End If
        bBeseDolzi = wVal
        Return True
    End Function
    ''' <summary>
    ''' Credit counterpart of ProvDolzi, using the same sign rule and the same reload conditions
    ''' against bBesePobar.
    ''' </summary>
    Private Function ProvPobar() As Boolean
        Dim wVal, wStVal, wDolzi As Decimal
        wVal = Konv.TxtVoDec(txtPobar.Text.Trim)
        wStVal = Me.bBesePobar
        If wVal <> bBesePobar Then
            If bDaliKupuv = "D" OrElse bDaliKupuv = "K" Then
                wDolzi = Konv.TxtVoDec(lblNeZatvIzn.Text)
                If wDolzi <> wStVal Then
                    If (wVal > 0 AndAlso wStVal < 0) OrElse (wVal < 0 AndAlso wStVal > 0) Then
                        Msg.Por("NeMozeDrStr") : Return False
                    End If
                End If
            End If
            MarkImaPromena()
            Dim wPrPoG As Boolean = False
            If bPoNovoZatv Is Nothing OrElse (wVal = 0 AndAlso wStVal <> 0) OrElse (wVal > 0 AndAlso wStVal < 0) OrElse (wVal < 0 AndAlso wStVal > 0) Then
                wPrPoG = True
                DajStavkiZatvPoNovo(wPrPoG)
            End If
        End If
        bBesePobar = wVal
        ' After the amount is accepted, the division dialog takes precedence. The fin-key dialog
        ' opens only when there is no division breakdown, so a single call never shows both.
        If ImaSubAnDiviz() Then
            Return DivizSpecMaska()
        End If
        If ImaGstFinKluc() Then
            Return FinKlucSpecMaska()
        Else
            Return True
        End If
    End Function
    Private Function ProvOpis() As Boolean
        Dim wVal As String
        wVal = txtOpis.Text.Trim
        If wVal <> bBeseOpis Then
            MarkImaPromena()
        End If
        ' bPoslOpis keeps the last description, separate from the change tracking in bBeseOpis.
        bPoslOpis = wVal : bBeseOpis = wVal
        Return True
    End Function
    ''' <summary>
    ''' Spreads debit plus credit over divisions. First it parses the text already in txtDivB into
    ''' wacVrDiv, so the dialog opens with the current breakdown.
    ''' </summary>
    Private Function DivizSpecMaska() As Boolean
        Dim wVrednIznos As Decimal, wStVrDiv As String, wacVrDiv(-1) As DivizStr
        wVrednIznos = Konv.TxtVoDec(txtDolzi.Text) + Konv.TxtVoDec(txtPobar.Text)
        wStVrDiv = txtDivB.Text.Trim

        NapolniVrednPoDiviz(bacSiteDiv, txtDivB.Text, wacVrDiv)

        ' bDivizSpecGrid "D" selects the grid dialog, which also receives the three cost flags set
        ' by ParamKto. Otherwise the simpler dialog gets the full division list bacSiteDiv.
        If bDivizSpecGrid = "D" Then
            Dim wNorrelorDivizGrid As NorrelorDivizGrid
            wNorrelorDivizGrid = New NorrelorDivizGrid("", wacVrDiv, wVrednIznos, bSoTrosok, bDaliVidTros, bDaliRazniTros)
            With wNorrelorDivizGrid
                .ShowDialog()
                ' txtDivB is replaced only when the dialog is confirmed. The line is marked as
                ' changed only if the new text differs from the old trimmed text.
                If .MozePotvrda Then
                    txtDivB.Text = .SerVrednPoDivizii
                    If wStVrDiv <> txtDivB.Text.Trim Then MarkImaPromena()
                End If
            End With
            ' The dialog is disposed explicitly once its result has been read. The function
            ' returns True whether or not the user confirmed.
            wNorrelorDivizGrid.Dispose()
        Else
            Dim wNorrelorDiviz As NorrelorDiviz
            wNorrelorDiviz = New NorrelorDiviz("a-qwe", bacSiteDiv, wVrednIznos)
            With wNorrelorDiviz
                .ShowDialog()
                If .Izbra Then
                    txtDivB.Text = .SerVrednPoDivizii
                    If wStVrDiv <> txtDivB.Text.Trim Then MarkImaPromena()
                End If
            End With
            wNorrelorDiviz.Dispose()
        End If
        Return True

    End Function
    ''' <summary>
    ''' Works like DivizSpecMaska, but for fin keys: it parses txtFinKluc, shows the dialog with the
    ''' amount and account, and writes the result back.
    ''' </summary>
    Private Function FinKlucSpecMaska() As Boolean
        Dim wVrednIznos As Decimal, wNorrelorGstFinKluc As NorrelorGstFinKluc, wStVrdKluc As String, wFinKlucSta(-1) As BazaTenokGstFinKluc.GstFinKlucSta
        wVrednIznos = Konv.TxtVoDec(txtDolzi.Text) + Konv.TxtVoDec(txtPobar.Text)
        wStVrdKluc = txtFinKluc.Text.Trim

        NorrelorGstFinKluc.NapolniVrednFinKluc(wStVrdKluc, wFinKlucSta)

        wNorrelorGstFinKluc = New NorrelorGstFinKluc("", wFinKlucSta, wVrednIznos, txtKto.Text, txtImeKto.Text)
        With wNorrelorGstFinKluc
            .ShowDialog()
            If .MozePotvrda Then
                ' NapolniOdKontroli must run before StavkiPopolneti is serialised, so the edits
                ' made in the dialog reach txtFinKluc.
                .NapolniOdKontroli()
                txtFinKluc.Text = NorrelorGstFinKluc.SerVredn(.StavkiPopolneti)
                If wStVrdKluc <> txtFinKluc.Text.Trim Then MarkImaPromena()
            End If
        End With
        wNorrelorGstFinKluc.Dispose()
        Return True

    End Function
    ''' <summary>
    ''' Foreign-currency debit, following the same sign-flip refusal and reload rules as ProvDolzi
    ''' but against bBeseDolziDev.
    ''' </summary>
    Private Function ProvDolziDev() As Boolean
        Dim wVal, wStVal, wDolzi As Decimal
        wVal = Konv.TxtVoDec(txtDolziDev.Text.Trim)
        wStVal = Me.bBeseDolziDev
        If wVal <> bBeseDolziDev Then
            If bDaliKupuv = "D" OrElse bDaliKupuv = "K" Then
                wDolzi = Konv.TxtVoDec(lblNeZatvIzn.Text)
                If wDolzi <> wStVal Then
                    If (wVal > 0 AndAlso wStVal < 0) OrElse (wVal < 0 AndAlso wStVal > 0) Then
                        Msg.Por("NeMozeDrStr") : Return False
                    End If
                End If
            End If
            MarkImaPromena()
            Dim wPrPoG As Boolean = False
            If bPoNovoZatv Is Nothing OrElse (wVal = 0 AndAlso wStVal <> 0) OrElse (wVal > 0 AndAlso wStVal < 0) OrElse (wVal < 0 AndAlso wStVal > 0) Then
                wPrPoG = True : DajStavkiZatvPoNovo(wPrPoG)
            End If
        End If
        bBeseDolziDev = wVal
        Return True
    End Function
    ''' <summary>
    ''' Foreign-currency credit, following the same rules as ProvPobar's amount part but without the
    ''' division or fin-key dialogs.
    ''' </summary>
    Private Function ProvPobarDev() As Boolean
        Dim wVal As Decimal, wStVal As Decimal, wDolzi As Decimal
        wVal = Konv.TxtVoDec(txtPobarDev.Text.Trim)
        wStVal = Me.bBesePobarDev
        If wVal <> bBesePobarDev Then
            If bDaliKupuv = "D" OrElse bDaliKupuv = "K" Then
                wDolzi = Konv.TxtVoDec(lblNeZatvIzn.Text)
                If wDolzi <> wStVal Then
                    If (wVal > 0 AndAlso wStVal < 0) OrElse (wVal < 0 AndAlso wStVal > 0) Then
                        Msg.Por("NeMozeDrStr") : Return False
                    End If
                End If
            End If
            MarkImaPromena()
            Dim wPrPoG As Boolean = False
            If bPoNovoZatv Is Nothing OrElse (wVal = 0 AndAlso wStVal <> 0) OrElse (wVal > 0 AndAlso wStVal < 0) OrElse (wVal < 0 AndAlso wStVal > 0) Then
                wPrPoG = True : DajStavkiZatvPoNovo(wPrPoG)
            End If
        End If
        bBesePobarDev = wVal
        Return True
    End Function
    Private Function ProvKojaVal() As Boolean
        Dim wVal As String
        wVal = txtKojaVal.Text.Trim
        If wVal <> bBeseKojaVal Then
            ' Changing the currency both marks the line and calls DajStavkiZatvPoNovo(True).
            MarkImaPromena() : DajStavkiZatvPoNovo(True)
        End If
        bBeseKojaVal = wVal
        Return True
    End Function
    Private Function ProvKurs() As Boolean
        Dim wVal As Decimal
        wVal = Konv.TxtVoDec(txtKurs.Text.Trim)
        If wVal <> bBeseKurs Then
            MarkImaPromena()
        End If
        bBeseKurs = wVal
        Return True
    End Function
    ''' <summary>
    ''' The two tax checks only track changes and always return True.
    ''' </summary>
    Private Function ProvDanok1() As Boolean
        Dim wVal As Decimal
        wVal = Konv.TxtVoDec(txtDanok1.Text.Trim)
        If wVal <> bBeseDanok1 Then
            MarkImaPromena()
        End If
        bBeseDanok1 = wVal
        Return True
    End Function
    Private Function ProvDanok2() As Boolean
        Dim wVal As Decimal
        wVal = Konv.TxtVoDec(txtDanok2.Text.Trim)
        If wVal <> bBeseDanok2 Then
            MarkImaPromena()
        End If
        bBeseDanok2 = wVal
        Return True
    End Function
    ''' <summary>
    ''' Clears the fields the account's flags do not allow, so values left over from a previous
    ''' account are not saved with this line.
    ''' </summary>
    Private Sub BrisiNepotrebniPolinja()
        If bDaliKupuv = "N" Then
            txtSifraKup.Text = "" : txtImeKup.Text = "" : lbltxtImeKup.Text = "" : txtSifPat.Text = ""
            ' Foreign-currency accounts keep the due date and document number. Other accounts
            ' clear the due date, and clear the document number too unless GlkSekogasBrDok is "D".
            If bDaliDev <> "D" Then
                txtRok.Text = ""
                If GlkSekogasBrDok <> "D" Then txtBrDok.Text = ""
            End If
            ' The tax amounts are reset to a formatted zero rather than emptied, so they still
            ' read as valid amounts.
            txtDanok1.Text = (0).ToString(bIznosFormat) : txtDanok2.Text = (0).ToString(bIznosFormat) : txtDanokNeOdb.Text = (0).ToString(bIznosFormat)
        End If
        If bDaliDev = "N" Then
            txtKojaVal.Text = "" : txtKurs.Text = "" : txtDolziDev.Text = (0).ToString(bIznosFormat) : txtPobarDev.Text = (0).ToString(bIznosFormat) : lbltxtDevIznos.Text = ""
        End If
        ' The unit is cleared only when the account needs neither a unit nor a customer.
        If bDaliOrg = "N" Then
            If bDaliKupuv = "N" Then
                txtSifraOE.Text = "" : txtImeOE.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets which grid columns are read-only from the flags. It runs after BrisiNepotrebniPolinja,
    ''' which has already emptied the customer for "N" accounts.
    ''' </summary>
    Private Sub StoMozeDaSeEditira()
        If bDaliKupuv = "N" AndAlso txtSifraKup.Text = "" Then
            lstStavki.PoleSetReadOnly("sifkup", True)
            lstStavki.PoleSetReadOnly("pat", True)
            ' Even without a customer, foreign-currency accounts keep the due date and document
            ' number editable.
            If bDaliDev = "D" Then
                lstStavki.PoleSetReadOnly("rok", False)
                lstStavki.PoleSetReadOnly("brdok", False)
            Else
                lstStavki.PoleSetReadOnly("rok", True)
                If GlkSekogasBrDok = "D" Then
                    lstStavki.PoleSetReadOnly("brdok", False)
                Else
                    lstStavki.PoleSetReadOnly("brdok", True)
                End If
            End If
        Else
            lstStavki.PoleSetReadOnly("sifkup", False)
            lstStavki.PoleSetReadOnly("rok", False)
            lstStavki.PoleSetReadOnly("brdok", False)
            ' The partner column opens only when bGlkDaliPat is "D", even for customer/supplier
            ' accounts.
            If bGlkDaliPat = "D" Then
                lstStavki.PoleSetReadOnly("pat", False)
            Else
                lstStavki.PoleSetReadOnly("pat", True)
            End If
        End If

        If bDaliOrg = "N" AndAlso bDaliKupuv = "N" AndAlso txtSifraOE.Text = "" Then
            lstStavki.PoleSetReadOnly("sifoe", True)
        Else
            lstStavki.PoleSetReadOnly("sifoe", False)
        End If

        ' On foreign-currency accounts the local debit and credit columns are locked, so amounts
        ' go through the foreign-currency fields.
        If bDaliDev = "D" Then
            lstStavki.PoleSetReadOnly("dolzi", True)
            lstStavki.PoleSetReadOnly("pobar", True)
        Else
            lstStavki.PoleSetReadOnly("dolzi", False)
            lstStavki.PoleSetReadOnly("pobar", False)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Sets every flag to its default before looking the account up. An empty account or a failed
    ''' Podigni therefore leaves all defaults in place.
    ''' </summary>
    Private Sub ParamKto()
        Dim wVal As String, wAnal As BazaAnal, wGr As Greski, wRet As Boolean
        wVal = txtKto.Text.Trim
        bDaliKupuv = "N" : bDaliOrg = "N" : bDaliDev = "N" : bDanMaskKto = "D" : bDetalDiv = "N" : bDevZatvDen = "N" : bSoTrosok = "N" : bDaliVidTros = "N" : bDaliRazniTros = "N"
        ' An empty account clears its name and skips the lookup.
        If wVal = "" Then txtImeKto.Text = "" : Exit Sub
        wAnal = New BazaAnal
        With wAnal
            wRet = .Podigni(wVal, PodigniOpcii.Postoecki, wGr)
            If wRet Then
                ' Only the listed values are copied, so any other value from the account leaves
                ' the default. bDanMaskKto is the reverse case: it defaults to "D" and is changed
                ' only to "N".
                If .DaliKupuv = "D" OrElse .DaliKupuv = "K" Then bDaliKupuv = .DaliKupuv
                If .DaliOrg = "D" Then bDaliOrg = .DaliOrg
                If .DaliDev = "D" Then bDaliDev = .DaliDev
                If .DanMaskGlk = "N" Then bDanMaskKto = .DanMaskGlk
                If .DetalDiv = "D" Then bDetalDiv = .DetalDiv
                If .DevZatvDen = "D" Then bDevZatvDen = .DevZatvDen
                If .SoTrosok = "D" Then bSoTrosok = "D"
                If .DaliVidTros = "D" Then bDaliVidTros = "D"
                If .DaliRazniTros = "D" Then bDaliRazniTros = "D"

                txtImeKto.Text = .ImeAnal

            End If
        End With
    End Sub
    ''' <summary>
    ''' Asks how many copies to print through Izbor.Opcii, starting from 1. If the user confirms, it
    ''' prints the current voucher through IzvNal.PreglNalog.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        Dim wRedNalog As Integer = 1
        Dim wDivSpec As DaNe = DaNe.Ne
        ' TekParam.DivizSpec "D" or "T" includes the division breakdown in the printout.
        If TekParam.DivizSpec = "D" OrElse TekParam.DivizSpec = "T" Then wDivSpec = DaNe.Da
        If wRedNalog = 0 Then Exit Sub
        If Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", wRedNalog) Then
            System.Windows.Forms.Application.DoEvents()
            IzvNal.PreglNalog("P", txtSifNal.Text.Trim, txtBrNal.Text.Trim, wRedNalog, KakovReport.Detalen, "", DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, "", "", "", "", DaNe.Ne, wDivSpec, "")

        End If
    End Sub

    ''' <summary>
    ''' Builds the left-menu entries. F7 shows a different help item when TekParam.FinIzvSys is on,
    ''' matching the F7 branch in MaskGKNal_KeyDown.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim wF7 As String = "h-GKF7"
        If TekParam.FinIzvSys = True Then wF7 = "h-GKFin7"
        Dim wacArt() As String = _
            {"a-gknal", "", "a-preglnalog", "a-kartanal", "a-kartsint", "a-pregl_nalozi", "a-brutobilans", "", "a-tipnal", "a-ktoan", "a-komint", "a-kartkup", "a-kartdob", "h-F12", wF7, "h-GKF6", "a-barajdok"}
        Return wacArt
    End Function

    Private Sub MaskGKNal_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = System.Windows.Forms.Keys.F6 Then
            ' F6 moves focus to the OK button while bGridZAktiven is False, and back to the
            ' account field when it is True.
            If bGridZAktiven = False Then
                Me.ActiveControl = CtrlOk
            Else : Me.ActiveControl = txtKto
            End If
        ElseIf e.KeyCode = System.Windows.Forms.Keys.F5 Then
            ' F5, F10 and Ctrl+A mark the key as handled after PrikIzvestaj, while F9, F11 and F4
            ' leave it unhandled.
            PrikIzvestaj(e.KeyCode)
            e.Handled = True
        ElseIf e.KeyCode = System.Windows.Forms.Keys.F10 Then
            PrikIzvestaj(e.KeyCode)
            e.Handled = True
        ElseIf e.KeyCode = System.Windows.Forms.Keys.F9 OrElse e.KeyCode = System.Windows.Forms.Keys.F11 OrElse e.KeyCode = System.Windows.Forms.Keys.F4 Then
            PrikIzvestaj(e.KeyCode)
        ElseIf e.KeyCode = System.Windows.Forms.Keys.F7 Then
            ' When TekParam.FinIzvSys is on, F7 calls PrasajFinIzv; otherwise it calls
            ' DanocnaMaska.
            If TekParam.FinIzvSys = True Then PrasajFinIzv() Else DanocnaMaska()
        ElseIf e.KeyCode = System.Windows.Forms.Keys.P AndAlso e.Control = True Then 'Proveri Br Dok na fakt
            ' Passes "D" to ProveriBrojDok, or "P" when the credit amount is non-zero, along with
            ' the document number, account and customer.
            Dim wZaFakt As String = "D"
            If Konv.TxtVoDec(txtPobar.Text) <> 0 Then wZaFakt = "P"
            UnvPreglBrDok.ProveriBrojDok("F", txtBrDok.Text, txtKto.Text.Trim, wZaFakt, txtSifraKup.Text)
        ElseIf e.KeyCode = System.Windows.Forms.Keys.A AndAlso e.Control = True Then 'prik art
            PrikIzvestaj(System.Windows.Forms.Keys.A) : e.Handled = True
        End If
    End Sub

End Class
