' Shows one MoiDozn record on a form and keeps the two in step. MoiDozn_DodeliOdObj runs on the
' object's DodeliOdObj event and after OdPocetok resets the object; it copies the record's fields
' into text boxes, date pickers, check boxes and option buttons. Validated and CheckedChanged
' handlers write edits back into the matching properties, and flags are stored as single letters
' such as "D"/"N". The five amount boxes are summed by PresmIznos into three labels. A separate
' tab loads a grid from an XML file through PodigniXML and saves it through PromeniXML; the two
' share oDS and mXMLNeProcitan.
Partial Public Class MaskDoznaki
    Inherits WTrgP.MaskOpst

    ''' <summary>
    ''' Runs once per enabling, because the timer is switched off first. It resets the form through
    ''' OdPocetok and then overwrites the number box with the value from
    ''' MoiDozn.NajdiSledenBrojDoznaka. The number is written only to txtBrDozn, not into MoiDozn.
    ''' SelectAll lets the first keystroke replace it.
    ''' </summary>
    Private Sub bTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        bTimer.Enabled = False
        Try
            OdPocetok()
            txtBrDozn.Text = MoiDozn.NajdiSledenBrojDoznaka(cn).ToString
            txtBrDozn.SelectAll()
        Catch ex As Exception
            ' An exception from the reset or from the number lookup is only shown. The form stays
            ' open with whatever OdPocetok had already filled in.
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Answers False unconditionally for this form.
    ''' </summary>
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Odnovo resets MoiDozn, and MoiDozn_DodeliOdObj is then called directly so the controls show
    ''' the reset values. Focus moves to the number box only when it is both visible and enabled;
    ''' And on two Booleans is True only when both are.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MoiDozn.Odnovo()
        MoiDozn_DodeliOdObj()
        If (txtBrDozn.Visible And txtBrDozn.Enabled) = True Then
            Me.ActiveControl = txtBrDozn
        End If
    End Sub

    ''' <summary>
    ''' Copies every MoiDozn property shown below into its control, passing each value through
    ''' Konv.ObjVoStr or Konv.ObjVoDate. Setting Checked on a check box or option button also raises
    ''' its CheckedChanged handler, which writes a letter back into MoiDozn. PresmIznos runs last so
    ''' the total labels match the loaded amounts.
    ''' </summary>
    Private Sub MoiDozn_DodeliOdObj() Handles MoiDozn.DodeliOdObj
        With MoiDozn
            txtBrDozn.Text = Konv.ObjVoStr(.Broj_Doznaka)
            txtKom.Text = Konv.ObjVoStr(.Sif_Nal)
            txtKom2.Text = Konv.ObjVoStr(.Sif_Banka)
            txtKup.Text = Konv.ObjVoStr(.Sifra_Kup_Za)
            txtNalOpis.Text = Konv.ObjVoStr(.Nalog_Opis)
            txtNalBroj.Text = Konv.ObjVoStr(.Nalog_Broj)
            txtNacPlak.Text = Konv.ObjVoStr(.Nac_Plak)
            txtNacSif.Text = Konv.ObjVoStr(.Nac_Plak_Sif)
            txtVoKorist.Text = Konv.ObjVoStr(.Vo_Korist)
            txtVoKoristSif.Text = Konv.ObjVoStr(.Vo_Korist_Sif)
            txtKojaBanka.Text = Konv.ObjVoStr(.Koja_Banka)
            txtKojaBankaSif.Text = Konv.ObjVoStr(.Koja_Banka_Sif)
            txtVal.Text = Konv.ObjVoStr(.Koja_Val)
            ' The currency name is set here and nowhere else in the class. It has to be filled
            ' before PresmIznos runs at the end, because lblIznos3 is built from lblImeVal.Text.
            lblImeVal.Text = BazaValuti.DajIme(.Koja_Val)
            ' Konv.DefDatum in Dat_Dosp means there is no due date: the box is cleared and the
            ' picker just shows today. In the other branch the picker gets its value before
            ' Checked is set. That order matters because chPecDatVal_CheckedChanged copies
            ' txtDatVal.Value into Dat_Dosp, so the loaded date, not the picker's old value, is
            ' what gets copied back.
            If .Dat_Dosp = Konv.DefDatum Then
                chPecDatVal.Checked = False
                txtDatVal.Value = Date.Today
            Else
                txtDatVal.Value = Konv.ObjVoDate(.Dat_Dosp)
                chPecDatVal.Checked = True
            End If
            txtSifOsn1.Text = Konv.ObjVoStr(.Sif_Osn1)
            txtBrOsn1.Text = Konv.ObjVoStr(.Br_Dok1)
            txtOpisTr1.Text = Konv.ObjVoStr(.Opis_Tr1)
            txtIzn1.Text = Konv.ObjVoStr(.Izn_Val1)
            txtSifOsn2.Text = Konv.ObjVoStr(.Sif_Osn2)
            txtBrOsn2.Text = Konv.ObjVoStr(.Br_Dok2)
            txtOpisTr2.Text = Konv.ObjVoStr(.Opis_Tr2)
            txtIzn2.Text = Konv.ObjVoStr(.Izn_Val2)
            txtSifOsn3.Text = Konv.ObjVoStr(.Sif_Osn3)
            txtBrOsn3.Text = Konv.ObjVoStr(.Br_Dok3)
            txtOpisTr3.Text = Konv.ObjVoStr(.Opis_Tr3)
            txtIzn3.Text = Konv.ObjVoStr(.Izn_Val3)
            txtSifOsn4.Text = Konv.ObjVoStr(.Sif_Osn4)
            txtBrOsn4.Text = Konv.ObjVoStr(.Br_Dok4)
            txtOpisTr4.Text = Konv.ObjVoStr(.Opis_Tr4)
            txtIzn4.Text = Konv.ObjVoStr(.Izn_Val4)
            txtSifOsn5.Text = Konv.ObjVoStr(.Sif_Osn5)
            txtBrOsn5.Text = Konv.ObjVoStr(.Br_Dok5)
            txtOpisTr5.Text = Konv.ObjVoStr(.Opis_Tr5)
            txtIzn5.Text = Konv.ObjVoStr(.Izn_Val5)
            txtZabeleska.Text = Konv.ObjVoStr(.Zabeleska)
            txtPosZabel.Text = Konv.ObjVoStr(.PosZabel)
            txtPodFirma.Text = Konv.ObjVoStr(.PodFirma)
            txtMesto.Text = Konv.ObjVoStr(.Mesto)
            txtBrAkr.Text = Konv.ObjVoStr(.BrAkr)
            txtDatum.Value = Konv.ObjVoDate(.Datum)
            txtDatRokDo.Value = Konv.ObjVoDate(.Dat_RokDo)
            txtVo.Text = Konv.ObjVoStr(.Vo)
            'akreditiv
            If Konv.ObjVoStr(.NeotpAkr) = "D" Then
                chNeOtp.Checked = True
            Else
                chNeOtp.Checked = False
            End If
            If Konv.ObjVoStr(.OtpAkr) = "D" Then
                chOtp.Checked = True
            Else
                chOtp.Checked = False
            End If
            If Konv.ObjVoStr(.NeKonfAkr) = "D" Then
                chNeKonf.Checked = True
            Else
                chNeKonf.Checked = False
            End If
            If Konv.ObjVoStr(.KonfAkr) = "D" Then
                chKonf.Checked = True
            Else
                chKonf.Checked = False
            End If
            If Konv.ObjVoStr(.NePrenAkr) = "D" Then
                chNePren.Checked = True
            Else
                chNePren.Checked = False
            End If
            If Konv.ObjVoStr(.PrenAkr) = "D" Then
                chPren.Checked = True
            Else
                chPren.Checked = False
            End If
            ' "P" selects post and "T" selects telephone; every other value, empty included,
            ' selects optAviza. The change handler maps that button back to "A".
            If Konv.ObjVoStr(.SoSto) = "P" Then
                optPosta.Checked = True
            Else
                If Konv.ObjVoStr(.SoSto) = "T" Then
                    optTel.Checked = True
                Else
                    optAviza.Checked = True
                End If
            End If
            txtStrBanka.Text = Konv.ObjVoStr(.StrBanka)
            txtImeKor.Text = Konv.ObjVoStr(.ImeKor)
            txtMestoTov.Text = Konv.ObjVoStr(.MestoTov)
            txtNajkasnoDo.Value = Konv.ObjVoDate(.NajkasnoDo)
            ' Only "D" selects the allowed option; anything else selects the not-allowed one,
            ' which its handler stores as "N".
            If Konv.ObjVoStr(.Delumno) = "D" Then
                optDSDozv.Checked = True
            Else
                optDSNedozv.Checked = True
            End If
            If Konv.ObjVoStr(.Pretovar) = "D" Then
                optPRDozv.Checked = True
            Else
                optPRNedozv.Checked = True
            End If
            ' The codes are tested in the order "V", "A", "N", and any other value falls to
            ' optOdloz. Its handler writes "O" for that button, so an unknown loaded code can come
            ' back as "O".
            If Konv.ObjVoStr(.NacPlak) = "V" Then
                optPoVid.Checked = True
            Else
                If Konv.ObjVoStr(.NacPlak) = "A" Then
                    optSoAkc.Checked = True
                Else
                    If Konv.ObjVoStr(.NacPlak) = "N" Then
                        optSoNeg.Checked = True
                    Else
                        optOdloz.Checked = True
                    End If
                End If
            End If
            txtPrevozDo.Text = Konv.ObjVoStr(.PrevozDo)
            txtPrezDok.Text = Konv.ObjVoStr(.PrezDok)
            txtStrJaz.Text = Konv.ObjVoStr(.StrJaz)
            txtFOB.Text = Konv.ObjVoStr(.FOB)
            txtCF.Text = Konv.ObjVoStr(.CF)
            txtCIF.Text = Konv.ObjVoStr(.CIF)
            txtRok.Text = Konv.ObjVoStr(.DenaRok)
            ' "N" selects optNal and anything else selects optKor. This is the mirror of
            ' optNal_CheckedChanged, which stores "K" only for optKor.
            If Konv.ObjVoStr(.ProvizTrStr) = "N" Then
                optNal.Checked = True
            Else
                optKor.Checked = True
            End If
            ' A box is checked only for "N", "K" or "P". There is no else branch and nothing is
            ' cleared here, so any other value leaves all three boxes as they were before the
            ' load.
            If Konv.ObjVoStr(.TrosNaBanki) = "N" Then
                chTrosNaBankiN.Checked = True
            ElseIf Konv.ObjVoStr(.TrosNaBanki) = "K" Then
                chTrosNaBankiK.Checked = True
            ElseIf Konv.ObjVoStr(.TrosNaBanki) = "P" Then
                chTrosNaBankiP.Checked = True
            End If

            txtIme1Nalog.Text = Konv.ObjVoStr(.Ime1Nalog)
            txtAdr1Nalog.Text = Konv.ObjVoStr(.Adr1Nalog)
            txtAdr2Nalog.Text = Konv.ObjVoStr(.Adr2Nalog)
            txtIBan1Nalog.Text = Konv.ObjVoStr(.IBan1Nalog)
            txtIBan2Nalog.Text = Konv.ObjVoStr(.IBan2Nalog)
            txtIme1Banka.Text = Konv.ObjVoStr(.Ime1Banka)
            txtAdr1Banka.Text = Konv.ObjVoStr(.Adr1Banka)
            txtAdr2Banka.Text = Konv.ObjVoStr(.Adr2Banka)
            txtIBan1Banka.Text = Konv.ObjVoStr(.IBan1Banka)
            txtIBan2Banka.Text = Konv.ObjVoStr(.IBan2Banka)
            txtIme1Kup.Text = Konv.ObjVoStr(.Ime1Kup)
            txtAdr1Kup.Text = Konv.ObjVoStr(.Adr1Kup)
            txtAdr2Kup.Text = Konv.ObjVoStr(.Adr2Kup)
            txtIBan1Kup.Text = Konv.ObjVoStr(.IBan1Kup)
            txtIme1KBanka.Text = Konv.ObjVoStr(.Ime1KBanka)
            txtAdr1KBanka.Text = Konv.ObjVoStr(.Adr1KBanka)
            txtAdr2KBanka.Text = Konv.ObjVoStr(.Adr2KBanka)
            txtIBan1KBanka.Text = Konv.ObjVoStr(.IBan1KBanka)

            txtMestoPec.Text = Konv.ObjVoStr(.MestoPec)
            txtDatumPec.Value = .DatumPec
            txtMatBrNalog.Text = Konv.ObjVoStr(.MatBrNalog)
            txtMatBrBanka.Text = Konv.ObjVoStr(.MatBrBanka)
        End With

        ' The totals are recomputed from the text boxes just filled, so they match the loaded
        ' amounts.
        PresmIznos()
    End Sub

    ''' <summary>
    ''' Prints the record whose number is in the text box, which is not necessarily
    ''' MoiDozn.Broj_Doznaka. The status passed on is 1450 by default and 1451 in one case. Kir and
    ''' Slob are turned into the DaNe and Boolean arguments that IzvVirmani.PecDoznaka expects.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        Dim pecd_Status As Integer = 1450
        Dim bKir As DaNe = DaNe.Ne

        ' Control.Focus tries to move input focus to MojTabPrv and returns whether it succeeded.
        ' So this test also moves focus as a side effect, and the status becomes 1451 only when
        ' the move succeeds.
        If MojTabPrv.Focus = True Then
            pecd_Status = 1451
        End If
        If chKir.Checked = True Then
            bKir = DaNe.Da
        End If
        Dim bSlob As Boolean = False
        ' bSlob is True only when DoznSlob is exactly "D".
        If DoznSlob = "D" Then
            bSlob = True
        End If

        IzvVirmani.PecDoznaka(txtBrDozn.Text, pecd_Status, bKir, bSlob)

    End Sub

    ''' <summary>
    ''' A non-empty code is looked up with BazaKomint.Podigni. If found, the label shows name,
    ''' address and tax number on three lines, and lblMatBr shows MatBr; otherwise both labels are
    ''' cleared. Sif_Nal takes the typed code even when the lookup fails. An empty box only clears
    ''' the labels and leaves Sif_Nal unchanged. The label colour and its 200 px height are
    ''' reapplied on every validation.
    ''' </summary>
    Private Sub txtKom_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKom.Validated
        Dim Greska As Greski
        If (txtKom.Text = "") = False Then
            Dim KomI As New BazaKomint

            If KomI.Podigni(txtKom.Text, PodigniOpcii.Postoecki, Greska) = True Then
                lblImeKom.Text = KomI.ImeKup & vbNewLine & KomI.Adresa & vbNewLine & "EDB: " & KomI.Danocen
                lblMatBr.Text = KomI.MatBr
            Else
                lblMatBr.Text = ""
                lblImeKom.Text = ""
            End If
            MoiDozn.Sif_Nal = txtKom.Text
        Else
            lblImeKom.Text = ""
            lblMatBr.Text = ""
        End If
        lblImeKom.BackColor = Color.Transparent
        lblImeKom.Height = 200
    End Sub

    ''' <summary>
    ''' Same lookup as txtKom_Validated, but for the second code, its own labels and Sif_Banka. An
    ''' empty box again leaves Sif_Banka unchanged.
    ''' </summary>
    Private Sub txtKom2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKom2.Validated
        Dim Greska As Greski
        If (txtKom2.Text = "") = False Then
            Dim KomI As New BazaKomint

            If KomI.Podigni(txtKom2.Text, PodigniOpcii.Postoecki, Greska) = True Then
                lblImeKom2.Text = KomI.ImeKup & vbNewLine & KomI.Adresa & vbNewLine & "EDB: " & KomI.Danocen
                lblMatBr2.Text = KomI.MatBr
            Else
                lblMatBr2.Text = ""
                lblImeKom2.Text = ""
            End If
            MoiDozn.Sif_Banka = txtKom2.Text
        Else
            lblMatBr2.Text = ""
            lblImeKom2.Text = ""
        End If
        lblImeKom2.BackColor = Color.Transparent
        lblImeKom2.Height = 200
    End Sub

    ''' <summary>
    ''' This handler and the ones down to txtVal_Validated store the text exactly as typed. From
    ''' txtZabeleska on, most text handlers trim the text first.
    ''' </summary>
    Private Sub txtNalOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNalOpis.Validated
        MoiDozn.Nalog_Opis = txtNalOpis.Text
    End Sub

    Private Sub txtNalBroj_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNalBroj.Validated
        MoiDozn.Nalog_Broj = txtNalBroj.Text
    End Sub

    Private Sub txtNacPlak_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNacPlak.Validated
        MoiDozn.Nac_Plak = txtNacPlak.Text
    End Sub

    Private Sub txtNacSif_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNacSif.Validated
        MoiDozn.Nac_Plak_Sif = txtNacSif.Text
    End Sub

    Private Sub txtVoKorist_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVoKorist.Validated
        MoiDozn.Vo_Korist = txtVoKorist.Text
    End Sub

    Private Sub txtVoKoristSif_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVoKoristSif.Validated
        MoiDozn.Vo_Korist_Sif = txtVoKoristSif.Text
    End Sub

    Private Sub txtKojaBanka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKojaBanka.Validated
        MoiDozn.Koja_Banka = txtKojaBanka.Text
    End Sub

    Private Sub txtKojaBankaSif_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKojaBankaSif.Validated
        MoiDozn.Koja_Banka_Sif = txtKojaBankaSif.Text
    End Sub

    ''' <summary>
    ''' Only Koja_Val changes here. lblImeVal, and with it lblIznos3, is refreshed only when
    ''' MoiDozn_DodeliOdObj runs again.
    ''' </summary>
    Private Sub txtVal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVal.Validated
        MoiDozn.Koja_Val = txtVal.Text
    End Sub

    ''' <summary>
    ''' Covers date edits made while the box is checked. When the box is clear, Konv.DefDatum is
    ''' stored instead, the same value the loader reads as "no due date".
    ''' </summary>
    Private Sub txtDatVal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatVal.Validated
        Dim b As Boolean = True
        If chPecDatVal.Checked = b Then
            MoiDozn.Dat_Dosp = txtDatVal.Value
        Else
            MoiDozn.Dat_Dosp = Konv.DefDatum
        End If
    End Sub

    ''' <summary>
    ''' Covers toggling the box without touching the picker. It is also raised by
    ''' MoiDozn_DodeliOdObj, which is why the loader sets the picker first.
    ''' </summary>
    Private Sub chPecDatVal_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPecDatVal.CheckedChanged
        Dim b As Boolean = True
        If chPecDatVal.Checked = b Then
            MoiDozn.Dat_Dosp = txtDatVal.Value
        Else
            MoiDozn.Dat_Dosp = Konv.DefDatum
        End If
    End Sub

    Private Sub txtSifOsn1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOsn1.Validated
        MoiDozn.Sif_Osn1 = txtSifOsn1.Text
    End Sub

    Private Sub txtBrOsn1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrOsn1.Validated
        MoiDozn.Br_Dok1 = txtBrOsn1.Text
    End Sub

    Private Sub txtOpisTr1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpisTr1.Validated
        MoiDozn.Opis_Tr1 = txtOpisTr1.Text
    End Sub

    ''' <summary>
    ''' The amount is parsed with Konv.ObjVoDec before it is stored. PresmIznos then re-sums all
    ''' five boxes from their text, not from MoiDozn.
    ''' </summary>
    Private Sub txtIzn1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIzn1.Validated
        MoiDozn.Izn_Val1 = Konv.ObjVoDec(txtIzn1.Text)
        PresmIznos()
    End Sub

    Private Sub txtSifOsn2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOsn2.Validated
        MoiDozn.Sif_Osn2 = txtSifOsn2.Text
    End Sub

    Private Sub txtBrOsn2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrOsn2.Validated
        MoiDozn.Br_Dok2 = txtBrOsn2.Text
    End Sub

    Private Sub txtOpisTr2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpisTr2.Validated
        MoiDozn.Opis_Tr2 = txtOpisTr2.Text
    End Sub

    Private Sub txtIzn2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIzn2.Validated
        MoiDozn.Izn_Val2 = Konv.ObjVoDec(txtIzn2.Text)
        PresmIznos()
    End Sub

    Private Sub txtSifOsn3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOsn3.Validated
        MoiDozn.Sif_Osn3 = txtSifOsn3.Text
    End Sub

    Private Sub txtBrOsn3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrOsn3.Validated
        MoiDozn.Br_Dok3 = txtBrOsn3.Text
    End Sub

    Private Sub txtOpisTr3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpisTr3.Validated
        MoiDozn.Opis_Tr3 = txtOpisTr3.Text
    End Sub

    Private Sub txtIzn3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIzn3.Validated
        MoiDozn.Izn_Val3 = Konv.ObjVoDec(txtIzn3.Text)
        PresmIznos()
    End Sub

    Private Sub txtSifOsn4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOsn4.Validated
        MoiDozn.Sif_Osn4 = txtSifOsn4.Text
    End Sub

    Private Sub txtBrOsn4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrOsn4.Validated
        MoiDozn.Br_Dok4 = txtBrOsn4.Text
    End Sub

    Private Sub txtOpisTr4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpisTr4.Validated
        MoiDozn.Opis_Tr4 = txtOpisTr4.Text
    End Sub

    Private Sub txtIzn4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIzn4.Validated
        MoiDozn.Izn_Val4 = Konv.ObjVoDec(txtIzn4.Text)
        PresmIznos()
    End Sub

    Private Sub txtSifOsn5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOsn5.Validated
        MoiDozn.Sif_Osn5 = txtSifOsn5.Text
    End Sub

    Private Sub txtBrOsn5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrOsn5.Validated
        MoiDozn.Br_Dok5 = txtBrOsn5.Text
    End Sub

    Private Sub txtOpisTr5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpisTr5.Validated
        MoiDozn.Opis_Tr5 = txtOpisTr5.Text
    End Sub

    Private Sub txtIzn5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIzn5.Validated
        MoiDozn.Izn_Val5 = Konv.ObjVoDec(txtIzn5.Text)
        PresmIznos()
    End Sub

    ''' <summary>
    ''' Text handlers from here on trim surrounding spaces before storing.
    ''' </summary>
    Private Sub txtZabeleska_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZabeleska.Validated
        MoiDozn.Zabeleska = txtZabeleska.Text.Trim
    End Sub

    ''' <summary>
    ''' Adds up the five amount boxes, each parsed with Konv.ObjVoDec, and formats the sum with
    ''' grouped thousands and two decimals, using the current culture's separators. With amounts
    ''' 1000, 200.5, 0, 0 and 0 the sum is 1200.5 and shows as "1,200.50" in a culture that groups
    ''' with commas. A zero sum still shows as "0.00" because of the trailing 0.00. The third label
    ''' puts the currency name and two spaces in front of the amount.
    ''' </summary>
    Private Sub PresmIznos()
        lblIznos.Text = Format((Konv.ObjVoDec(txtIzn1.Text) + Konv.ObjVoDec(txtIzn2.Text) + Konv.ObjVoDec(txtIzn3.Text) + Konv.ObjVoDec(txtIzn4.Text) + Konv.ObjVoDec(txtIzn5.Text)), "###,###,###,##0.00")
        lblIznos2.Text = lblIznos.Text
        lblIznos3.Text = lblImeVal.Text & "  " & lblIznos.Text
    End Sub

    ''' <summary>
    ''' Grows the box by 20 px while it has focus; txtVoKorist_Leave takes the same 20 px back. The
    ''' two must stay paired, or the height drifts each time focus passes through.
    ''' </summary>
    Private Sub txtVoKorist_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVoKorist.Enter
        With txtVoKorist
            .Height = .Height + 20
        End With
    End Sub

    Private Sub txtVoKorist_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVoKorist.Leave
        With txtVoKorist
            .Height = .Height - 20
        End With
    End Sub

    Private Sub txtKojaBanka_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKojaBanka.Enter
        With txtKojaBanka
            .Height = .Height + 20
        End With
    End Sub

    ''' <summary>
    ''' Undoes the 20 px added in txtKojaBanka_Enter.
    ''' </summary>
    Private Sub txtKojaBanka_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKojaBanka.Leave
        With txtKojaBanka
            .Height = .Height - 20
        End With
    End Sub

    Private Sub txtPosZabel_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPosZabel.Validated
        MoiDozn.PosZabel = txtPosZabel.Text.Trim
    End Sub

    Private Sub txtDatRokDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatRokDo.Validated
        MoiDozn.Dat_RokDo = txtDatRokDo.Value
    End Sub

    Private Sub txtPodFirma_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPodFirma.Validated
        MoiDozn.PodFirma = txtPodFirma.Text.Trim
    End Sub

    Private Sub txtMesto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMesto.Validated
        MoiDozn.Mesto = txtMesto.Text.Trim
    End Sub

    Private Sub txtbrakr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrAkr.Validated
        MoiDozn.BrAkr = txtBrAkr.Text.Trim
    End Sub

    Private Sub txtDatum_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum.Validated
        MoiDozn.Datum = txtDatum.Value
    End Sub

    Private Sub txtVo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVo.Validated
        MoiDozn.Vo = txtVo.Text.Trim
    End Sub

    ''' <summary>
    ''' Each check box handler clears the back colour and stores "D" or "N". It also runs when
    ''' MoiDozn_DodeliOdObj sets Checked, so loading a record can rewrite these fields.
    ''' </summary>
    Private Sub chNeOtp_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chNeOtp.CheckedChanged
        Dim b As Boolean = True
        chNeOtp.BackColor = Color.Transparent
        If chNeOtp.Checked = b Then
            MoiDozn.NeotpAkr = "D"
        Else
            MoiDozn.NeotpAkr = "N"
        End If
    End Sub

    Private Sub chOtp_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chOtp.CheckedChanged
        Dim b As Boolean = True
        chOtp.BackColor = Color.Transparent
        If chOtp.Checked = b Then
            MoiDozn.OtpAkr = "D"
        Else
            MoiDozn.OtpAkr = "N"
        End If
    End Sub

    Private Sub chNeKonf_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chNeKonf.CheckedChanged
        Dim b As Boolean = True
        chNeKonf.BackColor = Color.Transparent
        If chNeKonf.Checked = b Then
            MoiDozn.NeKonfAkr = "D"
        Else
            MoiDozn.NeKonfAkr = "N"
        End If
    End Sub

    Private Sub chKonf_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chKonf.CheckedChanged
        Dim b As Boolean = True
        chKonf.BackColor = Color.Transparent
        If chKonf.Checked = b Then
            MoiDozn.KonfAkr = "D"
        Else
            MoiDozn.KonfAkr = "N"
        End If
    End Sub

    Private Sub chNePren_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chNePren.CheckedChanged
        Dim b As Boolean = True
        chNePren.BackColor = Color.Transparent
        If chNePren.Checked = b Then
            MoiDozn.NePrenAkr = "D"
        Else
            MoiDozn.NePrenAkr = "N"
        End If
    End Sub

    Private Sub chPren_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPren.CheckedChanged
        Dim b As Boolean = True
        chPren.BackColor = Color.Transparent
        If chPren.Checked = b Then
            MoiDozn.PrenAkr = "D"
        Else
            MoiDozn.PrenAkr = "N"
        End If
    End Sub

    Private Sub txtStrBanka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStrBanka.Validated
        MoiDozn.StrBanka = txtStrBanka.Text.Trim
    End Sub

    Private Sub txtImeKor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImeKor.Validated
        MoiDozn.ImeKor = txtImeKor.Text.Trim
    End Sub

    ''' <summary>
    ''' One handler serves all three option buttons. A change of selection can raise it more than
    ''' once, since the button losing its check also raises CheckedChanged. Each run rebuilds SoSto
    ''' from all three buttons, so the last run decides. If no button is checked, the result is "A".
    ''' </summary>
    Private Sub optPosta_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optTel.CheckedChanged, optPosta.CheckedChanged, optAviza.CheckedChanged
        Dim b As Boolean = True
        optTel.BackColor = Color.Transparent
        optPosta.BackColor = Color.Transparent
        optAviza.BackColor = Color.Transparent
        If optPosta.Checked = b Then
            MoiDozn.SoSto = "P"
        Else
            If optTel.Checked = b Then
                MoiDozn.SoSto = "T"
            Else
                MoiDozn.SoSto = "A"
            End If
        End If
    End Sub

    Private Sub txtMestoTov_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMestoTov.Validated
        MoiDozn.MestoTov = txtMestoTov.Text.Trim
    End Sub

    Private Sub txtNajkasnoDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNajkasnoDo.Validated
        MoiDozn.NajkasnoDo = txtNajkasnoDo.Value
    End Sub

    Private Sub txtPrevozDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrevozDo.Validated
        MoiDozn.PrevozDo = txtPrevozDo.Text.Trim
    End Sub

    ''' <summary>
    ''' Shared by both buttons, so the value is recomputed from optDSDozv alone: checked gives "D",
    ''' anything else "N".
    ''' </summary>
    Private Sub optDSDozv_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optDSDozv.CheckedChanged, optDSNedozv.CheckedChanged
        Dim b As Boolean = True
        optDSDozv.BackColor = Color.Transparent
        optDSNedozv.BackColor = Color.Transparent
        If optDSDozv.Checked = b Then
            MoiDozn.Delumno = "D"
        Else
            MoiDozn.Delumno = "N"
        End If
    End Sub

    Private Sub optPrDozv_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optPRDozv.CheckedChanged, optPRNedozv.CheckedChanged
        Dim b As Boolean = True
        optPRDozv.BackColor = Color.Transparent
        optPRNedozv.BackColor = Color.Transparent
        If optPRDozv.Checked = b Then
            MoiDozn.Pretovar = "D"
        Else
            MoiDozn.Pretovar = "N"
        End If
    End Sub

    ''' <summary>
    ''' The buttons are tested in the order optPoVid, optSoAkc, optSoNeg. If none of those is
    ''' checked, the result is "O", even when optOdloz is not checked either.
    ''' </summary>
    Private Sub optPoVid_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optPoVid.CheckedChanged, optSoAkc.CheckedChanged, optOdloz.CheckedChanged, optSoNeg.CheckedChanged
        Dim b As Boolean = True
        optPoVid.BackColor = Color.Transparent
        optSoAkc.BackColor = Color.Transparent
        optOdloz.BackColor = Color.Transparent
        optSoNeg.BackColor = Color.Transparent
        If optPoVid.Checked = b Then
            MoiDozn.NacPlak = "V"
        Else
            If optSoAkc.Checked = b Then
                MoiDozn.NacPlak = "A"
            Else
                If optSoNeg.Checked = b Then
                    MoiDozn.NacPlak = "N"
                Else
                    MoiDozn.NacPlak = "O"
                End If
            End If
        End If
    End Sub

    Private Sub txtPrezDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrezDok.Validated
        MoiDozn.PrezDok = txtPrezDok.Text.Trim
    End Sub

    Private Sub txtStrJaz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStrJaz.Validated
        MoiDozn.StrJaz = txtStrJaz.Text.Trim
    End Sub

    Private Sub txtFOB_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFOB.Validated
        MoiDozn.FOB = txtFOB.Text.Trim
    End Sub

    Private Sub txtcf_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCF.Validated
        MoiDozn.CF = txtCF.Text.Trim
    End Sub

    Private Sub txtcif_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCIF.Validated
        MoiDozn.CIF = txtCIF.Text.Trim
    End Sub

    Private Sub txtRok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRok.Validated
        ' The text is parsed with Konv.ObjVoInt before it reaches DenaRok.
        MoiDozn.DenaRok = Konv.ObjVoInt(txtRok.Text)
    End Sub

    Private Sub optNal_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optNal.CheckedChanged, optKor.CheckedChanged
        Dim b As Boolean = True
        optNal.BackColor = Color.Transparent
        optKor.BackColor = Color.Transparent
        ' The test is on optKor, so "N" is stored whenever optKor is not checked, including when
        ' neither button is.
        If optKor.Checked = b Then
            MoiDozn.ProvizTrStr = "K"
        Else
            MoiDozn.ProvizTrStr = "N"
        End If
    End Sub

    ''' <summary>
    ''' Loads the XML file into a fresh DataSet and binds it to the given grid. Any earlier oDS is
    ''' disposed first, so the grid never stays bound to a DataSet that belongs to an earlier load.
    ''' The file path is plain concatenation, so PatekaVirmani must end with a path separator.
    ''' </summary>
    Private Sub PodigniXML(ByVal KojXML As String, ByVal grd As DataGrid)

        If IsNothing(oDS) Then
            oDS = New DataSet
        Else
            oDS.Dispose()
            oDS = Nothing
            oDS = New DataSet()
        End If

        ' A missing file is ignored, an unreadable one is reported. The grid is then bound to an
        ' empty DataSet.
        Try
            oDS.ReadXml(PatekaVirmani & KojXML)
            mXMLNeProcitan = False
        Catch ex As Exception
            ' After a failed read the flag is True only if the file exists. It then stops
            ' PromeniXML from overwriting a file that could not be read. A missing file leaves the
            ' flag False, so a later save creates it.
            mXMLNeProcitan = System.IO.File.Exists(PatekaVirmani & KojXML)
            If mXMLNeProcitan Then MsgBox(ex.Message)
        End Try

        ' Clearing DataSource first drops the binding to the old, disposed DataSet before the new
        ' one is attached.
        If IsNothing(grd.DataSource) Then
            grd.DataSource = oDS
        Else
            grd.DataSource = Nothing
            grd.DataSource = oDS
        End If
        ' Every row of the grid is opened. Mono's DataGrid takes no -1 (all rows) in Expand, so each
        ' row is opened in turn.
        For r As Integer = 0 To grd.BindingContext(grd.DataSource, grd.DataMember).Count - 1
            grd.Expand(r)
        Next

    End Sub

    ''' <summary>
    ''' True while the last PodigniXML call failed on an existing file. PromeniXML refuses to write
    ''' while it is set, and only a successful read clears it.
    ''' </summary>
    Private mXMLNeProcitan As Boolean = False

    Private Sub PromeniXML(ByVal KojXML As String)
        ' After a save the DataSet is disposed and set to Nothing. It must be reloaded through
        ' PodigniXML before another save, or the next AcceptChanges has no DataSet to work on.
        If mXMLNeProcitan Then
            ' The method returns without touching oDS, so the loaded DataSet and the grid stay as
            ' they are.
            MsgBox("Datotekata " & KojXML & " ne moze da se procita i ne e prepisana.")
            Exit Sub
        End If
        ' AcceptChanges commits the grid's edits and drops deleted rows before the write. A failed
        ' write is only shown, and the DataSet is disposed afterwards either way.
        oDS.AcceptChanges()
        Try
            oDS.WriteXml(PatekaVirmani & KojXML)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        oDS.Dispose()
        oDS = Nothing
    End Sub

    Private Sub MojTabKoord_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MojTabKoord.Enter
        ' Every visit to the tab reloads the file from disk, so unsaved grid edits are lost when
        ' the tab is entered again.
        PodigniXML("Doznaki.xml", grd_Data)
    End Sub

    Private Sub cmdXML_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdXML.Click
        ' The save has to be followed by a reload, because PromeniXML leaves oDS as Nothing. The
        ' reload also resets mXMLNeProcitan to match the file as it now is.
        PromeniXML("Doznaki.xml")
        PodigniXML("Doznaki.xml", grd_Data)
    End Sub

End Class
