' Handles input on the bank-order part of the MaskDoznaki form, with MoiDozn as the shared object
' that every handler edits. Three check boxes act as a single choice stored in
' MoiDozn.TrosNaBanki. Each text box copies its content into the matching MoiDozn field when it is
' validated. The customer code box remembers its value on Enter, so only a changed code runs
' PredloziOdKup, which loads that customer and fills txtVoKorist and MoiDozn.Vo_Korist. cmdPick
' lets the user pick an existing record, then either open it or copy it under the next free
' number.
Partial Public Class MaskDoznaki
    Inherits MaskOpst

    ''' <summary>
    ''' Unchecking a box changes nothing, so TrosNaBanki keeps the last checked letter. Clearing the
    ''' other two boxes raises their handlers, but they stop at once because their box is now
    ''' unchecked, so the handlers do not recurse.
    ''' </summary>
    Private Sub chTrosNaBankiN_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chTrosNaBankiN.CheckedChanged
        If chTrosNaBankiN.Checked = True Then
            MoiDozn.TrosNaBanki = "N"
            chTrosNaBankiK.Checked = False
            chTrosNaBankiP.Checked = False
        End If
    End Sub

    Private Sub chTrosNaBnkiP_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chTrosNaBankiP.CheckedChanged
        If chTrosNaBankiP.Checked = True Then
            MoiDozn.TrosNaBanki = "P"
            chTrosNaBankiN.Checked = False
            chTrosNaBankiK.Checked = False
        End If
    End Sub
    Private Sub chTrosNaBankiK_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chTrosNaBankiK.CheckedChanged
        If chTrosNaBankiK.Checked = True Then
            MoiDozn.TrosNaBanki = "K"
            chTrosNaBankiN.Checked = False
            chTrosNaBankiP.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' bBeseKup holds the code as it stood when focus entered the box, and txtKup_Validated
    ''' compares against it.
    ''' </summary>
    Private Sub txtKup_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKup.Enter
        bBeseKup = txtKup.Text.Trim
    End Sub
    Private Sub txtKup_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtKup.Validated
        MoiDozn.Sifra_Kup_Za = txtKup.Text.Trim()
        ' Validated fires every time focus leaves, even with no edit. This comparison keeps
        ' PredloziOdKup from overwriting a hand-edited txtVoKorist. Both sides are trimmed, so
        ' changing "A1" to "A1 " counts as unchanged.
        If MoiDozn.Sifra_Kup_Za = bBeseKup Then Exit Sub
        PredloziOdKup()
    End Sub

    Private Sub txtIme1Nalog_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIme1Nalog.Validated
        MoiDozn.Ime1Nalog = txtIme1Nalog.Text
    End Sub
    Private Sub txtAdr1Nalog_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAdr1Nalog.Validated
        MoiDozn.Adr1Nalog = txtAdr1Nalog.Text
    End Sub
    Private Sub txtAdr2Nalog_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAdr2Nalog.Validated
        MoiDozn.Adr2Nalog = txtAdr2Nalog.Text
    End Sub
    Private Sub txtIBan1Nalog_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIBan1Nalog.Validated
        MoiDozn.IBan1Nalog = txtIBan1Nalog.Text
    End Sub
    Private Sub txtIBan2Nalog_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIBan2Nalog.Validated
        MoiDozn.IBan2Nalog = txtIBan2Nalog.Text
    End Sub

    Private Sub txtIme1Banka_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIme1Banka.Validated
        MoiDozn.Ime1Banka = txtIme1Banka.Text
    End Sub
    Private Sub txtAdr1Banka_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAdr1Banka.Validated
        MoiDozn.Adr1Banka = txtAdr1Banka.Text
    End Sub
    Private Sub txtAdr2Banka_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAdr2Banka.Validated
        MoiDozn.Adr2Banka = txtAdr2Banka.Text
    End Sub
    Private Sub txtIBan1Banka_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIBan1Banka.Validated
        MoiDozn.IBan1Banka = txtIBan1Banka.Text
    End Sub
    Private Sub txtIBan2Banka_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIBan2Banka.Validated
        MoiDozn.IBan2Banka = txtIBan2Banka.Text
    End Sub

    Private Sub txtIme1Kup_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIme1Kup.Validated
        MoiDozn.Ime1Kup = txtIme1Kup.Text
    End Sub
    Private Sub txtAdr1Kup_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAdr1Kup.Validated
        MoiDozn.Adr1Kup = txtAdr1Kup.Text
    End Sub
    Private Sub txtAdr2Kup_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAdr2Kup.Validated
        MoiDozn.Adr2Kup = txtAdr2Kup.Text
    End Sub
    Private Sub txtIBan1Kup_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIBan1Kup.Validated
        MoiDozn.IBan1Kup = txtIBan1Kup.Text
    End Sub

    Private Sub txtIme1KBanka_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIme1KBanka.Validated
        MoiDozn.Ime1KBanka = txtIme1KBanka.Text
    End Sub
    Private Sub txtAdr1KBanka_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAdr1KBanka.Validated
        MoiDozn.Adr1KBanka = txtAdr1KBanka.Text
    End Sub
    Private Sub txtAdr2KBanka_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAdr2KBanka.Validated
        MoiDozn.Adr2KBanka = txtAdr2KBanka.Text
    End Sub
    Private Sub txtIBan1KBanka_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIBan1KBanka.Validated
        MoiDozn.IBan1KBanka = txtIBan1KBanka.Text
    End Sub

    Private Sub txtMestoPec_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMestoPec.Validated
        MoiDozn.MestoPec = txtMestoPec.Text
    End Sub
    Private Sub txtDatumPec_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDatumPec.Validated
        MoiDozn.DatumPec = txtDatumPec.Value
    End Sub
    Private Sub txtMatBrNalog_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMatBrNalog.Validated
        MoiDozn.MatBrNalog = txtMatBrNalog.Text
    End Sub
    Private Sub txtMatBrBanka_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMatBrBanka.Validated
        MoiDozn.MatBrBanka = txtMatBrBanka.Text
    End Sub

    ''' <summary>
    ''' A blank code exits before any lookup. If Podigni returns False, the form and MoiDozn are
    ''' left as they were.
    ''' </summary>
    Private Sub PredloziOdKup()
        Dim idKup As String

        Dim grs As Greski

        idKup = MoiDozn.Sifra_Kup_Za.Trim()
        If idKup = "" Then Exit Sub

        Dim rBK As New BazaKomint
        With rBK
            If .Podigni(idKup, PodigniOpcii.Postoecki, grs) Then
                ' The text has three lines: the name, the trimmed address, and the trimmed place
                ' followed by four spaces and the trimmed country. For example, name "X", address
                ' " St 1 ", place "Town" and country "MK" give "X", "St 1" and "Town    MK". The
                ' name itself is not trimmed.
                Dim adrVKorist As String = .ImeKup & vbNewLine & .Adresa.Trim() & vbNewLine & .SMesto.Trim() & "    " & .Zemja.Trim
                txtVoKorist.Text = adrVKorist
                MoiDozn.Vo_Korist = adrVKorist
            End If
        End With
    End Sub

    Private Sub cmdPick_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPick.Click
        Dim dt As DataTable
        dt = BazaDoznaki.Doznaki_Prik(txtKom.Text.Trim(), txtKom2.Text.Trim(), txtKup.Text.Trim())
        ' A Nothing or empty result shows the message and stops before the pick list opens.
        If dt Is Nothing OrElse dt.Rows.Count <= 0 Then MsgBox("Nema takvi") : Exit Sub
        Dim pick As New PickDoznaki(dt)
        ' An empty value means no row was chosen, and nothing else happens.
        Dim vv As String = pick.VratiVrednost
        If vv <> "" Then
            Const idOpt As String = "izberi-opcija"
            Dim opcii As String() = {"x-kopiraj-dok", "x-vlezi-vo-dok"}
            ' ind starts at 1 and is read again after OpciiGrpRes returns. The branches below act
            ' only on 1 or 2, and a False return cancels.
            Dim ind As Integer = 1
            If Not Izbor.OpciiGrpRes(idOpt, opcii, ind) Then
                Exit Sub
            End If
            ' The form is reset first, and DoEvents lets the resulting UI messages run. The method
            ' continues only if MoiDozn ends up in the Nedefiniran state.
            Ponisti_Akc(True)
            Application.DoEvents()
            If MoiDozn.SostObj <> SostDataObj.Nedefiniran Then : Exit Sub : End If
            ' Typing the picked number and sending Tab moves focus out of txtBrDozn. That way, the
            ' box's own leave handling runs as if the user had typed the number.
            If ind = 2 Then
                txtBrDozn.Focus()
                txtBrDozn.Text = vv
                SendKeys.Send(vbTab)
            ElseIf ind = 1 Then
                txtBrDozn.Focus()
                ' The next free number is entered and tabbed out first, and the picked record is
                ' loaded only after that.
                Dim vvNov As Integer = MoiDozn.NajdiSledenBrojDoznaka(cn)
                Dim sVv As String = vvNov.ToString
                txtBrDozn.Text = sVv
                SendKeys.Send(vbTab)
                Application.DoEvents()
                Dim grs As Greski
                ' Podigni fills MoiDozn with the picked record. The number, the DefiniranNov state
                ' and the zeroed amounts must be set after that call, or the loaded values would
                ' replace them. MoiDozn_DodeliOdObj then shows the result in the controls, and if
                ' loading fails the form is reset again.
                If MoiDozn.Podigni(vv, PodigniOpcii.Postoecki, grs) Then
                    MoiDozn.PostaviBrojDoznAkoVekeMoras(sVv)
                    MoiDozn.PostaviSostojbaICepnatKogaVekeMoras(SostDataObj.DefiniranNov, False)
                    MoiDozn.PostaviIznosi_0()
                    MoiDozn_DodeliOdObj()
                Else
                    Ponisti_Akc(True)
                End If
            End If
        End If
    End Sub

End Class
