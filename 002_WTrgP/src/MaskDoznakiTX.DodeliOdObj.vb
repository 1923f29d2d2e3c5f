' Binds one MoiDozn record to the controls of this form in both directions. When the record raises
' DodeliOdObj, the handler copies every field into a text box, date picker, check box or option
' button, turning single-letter codes into checked states. Each control's Validated or
' CheckedChanged handler then writes its value back into the matching MoiDozn field as the user
' edits. The amount fields also refresh a shared total through PresmIznos. The fields bBeseBan and
' bPBeseBan record which client code's bank list is loaded, so a list is only reloaded when that
' code changes. PecatiTekObjekt sends the current record and selected banks to
' IzvVirmaniTX.PecDoznaka.
Imports WTrgP.Konv
Imports WTrgPBase

Partial Public Class MaskDoznakiTX
    Inherits MaskOpst

    ''' <summary>
    ''' Copies every MoiDozn field into its control. Because setting Checked on the option buttons
    ''' and check boxes below raises their CheckedChanged handlers, loading can also write codes
    ''' back into MoiDozn. For example, a SoSto that is neither "P" nor "T" checks optAviza, and
    ''' that handler then stores "A".
    ''' </summary>
    Private Sub MoiDozn_DodeliOdObj() Handles MoiDozn.DodeliOdObj
        With MoiDozn
            txtBrDozn.Text = ObjVoStr(.Broj_Doznaka)
            txtKom.Text = ObjVoStr(.Sif_Nal)
            txtKom2.Text = ObjVoStr(.Sif_Banka)
            txtNalOpis.Text = ObjVoStr(.Nalog_Opis)
            txtNalBroj.Text = ObjVoStr(.Nalog_Broj)
            txtNacPlak.Text = ObjVoStr(.Nac_Plak)
            txtNacSif.Text = ObjVoStr(.Nac_Plak_Sif)
            txtVoKorist.Text = ObjVoStr(.Vo_Korist)
            txtVoKoristSif.Text = ObjVoStr(.Vo_Korist_Sif)
            txtKojaBanka.Text = ObjVoStr(.Koja_Banka)
            txtKojaBankaSif.Text = ObjVoStr(.Koja_Banka_Sif)
            txtVal.Text = ObjVoStr(.Koja_Val)
            ' DefDatum marks a record with no due date. In that case the box is unchecked and the
            ' picker shows today. Checked is cleared before the picker is set, so
            ' chPecDatVal_CheckedChanged stores DefDatum rather than today's date.
            If .Dat_Dosp = DefDatum Then
                chPecDatVal.Checked = False
                txtDatVal.Value = Date.Now
            Else
                ' The picker is filled before Checked becomes True, so chPecDatVal_CheckedChanged
                ' writes the same stored date back instead of a stale picker value.
                txtDatVal.Value = ObjVoDate(.Dat_Dosp)
                chPecDatVal.Checked = True
            End If

            txtSifOsn1.Text = ObjVoStr(.Sif_Osn1)
            txtBrOsn1.Text = ObjVoStr(.Br_Dok1)
            txtOpisTr1.Text = ObjVoStr(.Opis_Tr1)
            txtIzn1.Text = ObjVoStr(.Izn_Val1)

            txtSifOsn2.Text = ObjVoStr(.Sif_Osn2)
            txtBrOsn2.Text = ObjVoStr(.Br_Dok2)
            txtOpisTr2.Text = ObjVoStr(.Opis_Tr2)
            txtIzn2.Text = ObjVoStr(.Izn_Val2)

            txtSifOsn3.Text = ObjVoStr(.Sif_Osn3)
            txtBrOsn3.Text = ObjVoStr(.Br_Dok3)
            txtOpisTr3.Text = ObjVoStr(.Opis_Tr3)
            txtIzn3.Text = ObjVoStr(.Izn_Val3)

            txtSifOsn4.Text = ObjVoStr(.Sif_Osn4)
            txtBrOsn4.Text = ObjVoStr(.Br_Dok4)
            txtOpisTr4.Text = ObjVoStr(.Opis_Tr4)
            txtIzn4.Text = ObjVoStr(.Izn_Val4)

            txtSifOsn5.Text = ObjVoStr(.Sif_Osn5)
            txtBrOsn5.Text = ObjVoStr(.Br_Dok5)
            txtOpisTr5.Text = ObjVoStr(.Opis_Tr5)
            txtIzn5.Text = ObjVoStr(.Izn_Val5)


            txtZabeleska.Text = ObjVoStr(.Zabeleska)
            txtPosZabel.Text = ObjVoStr(.PosZabel)
            txtPodFirma.Text = ObjVoStr(.PodFirma)
            txtMesto.Text = ObjVoStr(.Mesto)
            txtBrAkr.Text = ObjVoStr(.BrAkr)
            txtDatum.Value = ObjVoDate(.Datum)
            txtDatRokDo.Value = ObjVoDate(.Dat_RokDo)
            txtVo.Text = ObjVoStr(.Vo)
            ' Each of these flags is checked only for the exact code "D"; any other value,
            ' including empty, clears it.
            If ObjVoStr(.NeotpAkr) = "D" Then chNeOtp.Checked = True Else chNeOtp.Checked = False
            If ObjVoStr(.OtpAkr) = "D" Then chOtp.Checked = True Else chOtp.Checked = False
            If ObjVoStr(.NeKonfAkr) = "D" Then chNeKonf.Checked = True Else chNeKonf.Checked = False
            If ObjVoStr(.KonfAkr) = "D" Then chKonf.Checked = True Else chKonf.Checked = False
            If ObjVoStr(.NePrenAkr) = "D" Then chNePren.Checked = True Else chNePren.Checked = False
            If ObjVoStr(.PrenAkr) = "D" Then chPren.Checked = True Else chPren.Checked = False
            ' The three options map "P" to optPosta and "T" to optTel; every other value,
            ' including empty, falls to optAviza.
            If ObjVoStr(.SoSto) = "P" Then
                optPosta.Checked = True
            ElseIf ObjVoStr(.SoSto) = "T" Then
                optTel.Checked = True
            Else
                optAviza.Checked = True
            End If

            txtStrBanka.Text = ObjVoStr(.StrBanka)
            txtImeKor.Text = ObjVoStr(.ImeKor)

            txtMestoTov.Text = ObjVoStr(.MestoTov)
            txtNajkasnoDo.Value = ObjVoDate(.NajkasnoDo)
            ' Any value other than "D" selects the second option, whose handler stores "N".
            If ObjVoStr(.Delumno) = "D" Then optDSDozv.Checked = True Else optDSNedozv.Checked = True
            If ObjVoStr(.Pretovar) = "D" Then optPRDozv.Checked = True Else optPRNedozv.Checked = True

            ' Exactly one of four options is selected. Any NacPlak other than "V", "A" or "N"
            ' selects optOdloz, and its handler then stores "O".
            If ObjVoStr(.NacPlak) = "V" Then optPoVid.Checked = True
            If ObjVoStr(.NacPlak) = "A" Then optSoAkc.Checked = True
            If ObjVoStr(.NacPlak) = "N" Then optSoNeg.Checked = True
            If ObjVoStr(.NacPlak) <> "V" AndAlso ObjVoStr(.NacPlak) <> "A" AndAlso ObjVoStr(.NacPlak) <> "N" Then optOdloz.Checked = True

            txtPrevozDo.Text = ObjVoStr(.PrevozDo)

            txtPrezDok.Text = ObjVoStr(.PrezDok)
            txtStrJaz.Text = ObjVoStr(.StrJaz)
            txtFOB.Text = ObjVoStr(.FOB)
            txtCF.Text = ObjVoStr(.CF)
            txtCIF.Text = ObjVoStr(.CIF)

            txtRok.Text = ObjVoStr(.DenaRok)

            ' "2" checks both optNal and optKor. Each CheckedChanged recomputes ProvizTrStr from
            ' both controls, so the stored code matches the final pair of states.
            If ObjVoStr(.ProvizTrStr) = "N" OrElse ObjVoStr(.ProvizTrStr) = "2" Then optNal.Checked = True Else optNal.Checked = False
            If ObjVoStr(.ProvizTrStr) = "K" OrElse ObjVoStr(.ProvizTrStr) = "2" Then optKor.Checked = True Else optKor.Checked = False

            ' An empty value clears all three boxes. "N", "K" or "P" checks only its own box and
            ' leaves the other two as they were. Any other value changes none of them.
            Select Case ObjVoStr(.TrosNaBanki).Trim
                Case "" : chTrosNaBankiN.Checked = False : chTrosNaBankiK.Checked = False : chTrosNaBankiP.Checked = False
                Case "N" : chTrosNaBankiN.Checked = True
                Case "K" : chTrosNaBankiK.Checked = True
                Case "P" : chTrosNaBankiP.Checked = True
            End Select

            txtKontakt.Text = ObjVoStr(.Kontakt)
            txtMestoRokDo.Text = ObjVoStr(.MestoRok)
            ' The same DefDatum rule as Dat_Dosp applies here: with no stored date, the picker
            ' shows today.
            If .Posl_Dat_Ispor = DefDatum Then
                txtDatIspor.Value = Date.Now
            Else
                txtDatIspor.Value = ObjVoDate(.Posl_Dat_Ispor)
            End If

            If ObjVoStr(.AkrPoVid) = "D" Then chPoVid.Checked = True Else chPoVid.Checked = False
            If ObjVoStr(.AkrSoNeg) = "D" Then chSoNeg.Checked = True Else chSoNeg.Checked = False
            If ObjVoStr(.AkrOdl) = "D" Then chOdlPlak.Checked = True Else chOdlPlak.Checked = False
            txtOdlPlakDen.Text = ObjVoStr(.AkrOdlDena)
            txtOdlPlakOpis.Text = ObjVoStr(.AkrOdlOpis)
            If ObjVoStr(.AkrSoKomb) = "D" Then chSoKomb.Checked = True Else chSoKomb.Checked = False
            txtSoKombOpis.Text = ObjVoStr(.AkrSoKombOpis)
            txtMestoPriem.Text = ObjVoStr(.MestoPriem)
            txtMestoIstov.Text = ObjVoStr(.MestoIstov)
            If ObjVoStr(.Otstap) = "D" Then chOtstap.Checked = True Else chOtstap.Checked = False
            txtOtstapProc.Text = ObjVoStr(.OtstapProc)
            If ObjVoStr(.OpisProf) = "D" Then chProf.Checked = True Else chProf.Checked = False
            If ObjVoStr(.OpisDog) = "D" Then chDog.Checked = True Else chDog.Checked = False
            ' With no OpisDrugo text, the box is cleared and the date reset to today, while
            ' txtDrugo and txtDrugoBr keep whatever they held before.
            If ObjVoStr(.OpisDrugo) = "" Then
                chDrugo.Checked = False
                txtDrugoDatum.Value = Date.Now
            Else
                chDrugo.Checked = True
                txtDrugo.Text = ObjVoStr(.OpisDrugo)
                txtDrugoBr.Text = ObjVoStr(.OpisDrugoBr)
                txtDrugoDatum.Value = ObjVoDate(.OpisDrugoDatum)
            End If
            ' A non-empty description both selects optDrugoProv and fills the text box; an empty
            ' one clears both.
            If ObjVoStr(.DrugoProvOpis) = "" Then
                optDrugoProv.Checked = False
                txtDrugoProvOpis.Text = ""
            Else
                optDrugoProv.Checked = True
                txtDrugoProvOpis.Text = ObjVoStr(.DrugoProvOpis)
            End If
            txtBankObezb.Text = ObjVoStr(.BankObezbed)
            txtMesto1450.Text = ObjVoStr(.MestoDatum1450)
            txtMesto1451.Text = ObjVoStr(.MestoDatum1451)

            ' A negative stored index, or an empty client code, skips loading the bank list.
            ' Recording the loaded code in bBeseBan before selecting the index stops a later
            ' txtKom_Validated with the same code from clearing the list and losing this
            ' selection.
            If .Nal_Sifra_Ban >= 0 AndAlso txtKom.Text <> "" Then
                UnvKomBanki.KomObjZemi(txtKom.Text, lstBan)
                bBeseBan = txtKom.Text.Trim
                lstBan.SelectedIndex = .Nal_Sifra_Ban
            End If
            ' The same list loading as above, using txtKom2, lstPBan and bPBeseBan.
            If .Prim_Sifra_Ban >= 0 AndAlso txtKom2.Text <> "" Then
                UnvKomBanki.KomObjZemi(txtKom2.Text, lstPBan)
                bPBeseBan = txtKom2.Text.Trim
                lstPBan.SelectedIndex = .Prim_Sifra_Ban
            End If

        End With
        ' Runs after all amount boxes are filled, so the total labels match the loaded record.
        PresmIznos()
    End Sub

    ''' <summary>
    ''' Chooses the print variant and options and passes them, with the number in txtBrDozn and both
    ''' selected bank codes, to IzvVirmaniTX.PecDoznaka.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        'Pecati
        Dim pecPrvaStr As DaNe = DaNe.Ne
        Dim strSkBR, sifraBan As String
        ' 1450 is the default variant; it switches to 1451 only when either Focus call below
        ' returns True.
        Dim PoBan As Integer = 1450
        strSkBR = lstBan.SelektiranaSifra
        sifraBan = lstPBan.SelektiranaSifra

        Dim pecDatVal, pecAkrBanka As DaNe
        pecDatVal = DaNe.Da
        pecAkrBanka = DaNe.Da

        ' OrElse means MojTabVtor.Focus is called only when MojTabPrv.Focus returns False.
        If MojTabPrv.Focus OrElse MojTabVtor.Focus Then PoBan = 1451

        ' chKir alone decides pecPrvaStr, whichever variant is chosen.
        If chKir.Checked Then pecPrvaStr = DaNe.Da
        ' Both options default to Da and are read from the 1451 check boxes even when PoBan stays
        ' 1450.
        If chPecPrvaStr1451.Checked = False Then pecDatVal = DaNe.Ne
        If chPecAkrBanka1451.Checked = False Then pecAkrBanka = DaNe.Ne

        IzvVirmaniTX.PecDoznaka(txtBrDozn.Text, PoBan, pecPrvaStr, strSkBR, sifraBan, pecDatVal, pecAkrBanka)
    End Sub

    ''' <summary>
    ''' Shows the client found for the code, stores the code in Sif_Nal, and reloads lstBan when the
    ''' trimmed code differs from bBeseBan.
    ''' </summary>
    Private Sub txtKom_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKom.Validated
        If txtKom.Text <> "" Then
            Dim ob As New BazaKomint
            Dim gr As Greski
            ' On a failed lookup both labels are blanked, but the code is still stored below.
            If ob.Podigni(txtKom.Text, PodigniOpcii.Postoecki, gr) Then
                lblImeKom.Text = ob.ImeKup & vbNewLine & ob.Adresa & vbNewLine & "EDB: " & ob.Danocen
                lblMatBr.Text = ob.MatBr
            Else
                lblMatBr.Text = ""
                lblImeKom.Text = ""
            End If

            ' Only the non-empty branch writes Sif_Nal, so clearing the box leaves the previous
            ' code in MoiDozn.
            MoiDozn.Sif_Nal = txtKom.Text

            Dim bNovaBan As String
            bNovaBan = txtKom.Text.Trim
            ' Validating the same code again skips the reload, so the user's bank selection
            ' survives. A whitespace-only code clears the list without reloading it, and bBeseBan
            ' keeps the old code.
            If bBeseBan <> bNovaBan Then
                lstBan.BrisiCelaLista()
                If bNovaBan <> "" Then
                    UnvKomBanki.KomObjZemi(bNovaBan, lstBan)
                    bBeseBan = txtKom.Text.Trim
                End If
            End If
        Else
            lblImeKom.Text = ""
            lblMatBr.Text = ""
            ' The list itself is not cleared here. Resetting bBeseBan makes the next non-empty
            ' code always differ, so that code forces a reload.
            bBeseBan = ""
        End If
        lblImeKom.BackColor = System.Drawing.Color.Transparent
        ' The label is set taller so the three lines built above (name, address, EDB) have room.
        lblImeKom.Height = 200
    End Sub

    ''' <summary>
    ''' Mirrors txtKom_Validated for the second client code, using lblImeKom2, lblMatBr2, Sif_Banka,
    ''' lstPBan and bPBeseBan.
    ''' </summary>
    Private Sub txtKom2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKom2.Validated
        If txtKom2.Text <> "" Then
            Dim ob As New BazaKomint
            Dim gr As Greski
            If ob.Podigni(txtKom2.Text, PodigniOpcii.Postoecki, gr) Then
                lblImeKom2.Text = ob.ImeKup & vbNewLine & ob.Adresa & vbNewLine & "EDB: " & ob.Danocen
                lblMatBr2.Text = ob.MatBr
            Else
                lblMatBr2.Text = ""
                lblImeKom2.Text = ""
            End If

            MoiDozn.Sif_Banka = txtKom2.Text

            Dim bNovaBan As String
            bNovaBan = txtKom2.Text.Trim
            ' The same change test as txtKom_Validated, so revalidating an unchanged code keeps
            ' the lstPBan selection.
            If bPBeseBan <> bNovaBan Then
                lstPBan.BrisiCelaLista()
                If bNovaBan <> "" Then
                    UnvKomBanki.KomObjZemi(bNovaBan, lstPBan)
                    bPBeseBan = txtKom2.Text.Trim
                End If
            End If
        Else
            lblMatBr2.Text = ""
            lblImeKom2.Text = ""
            bPBeseBan = ""
        End If
        lblImeKom2.BackColor = System.Drawing.Color.Transparent
        lblImeKom2.Height = 200
    End Sub

    Private Sub txtNalOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNalOpis.Validated
        ' These text fields are stored exactly as typed. The later handlers trim their text first.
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

    Private Sub txtVal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVal.Validated
        MoiDozn.Koja_Val = txtVal.Text
    End Sub

    Private Sub txtDatVal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatVal.Validated
        ' The date is stored only while chPecDatVal is checked; otherwise DefDatum is stored,
        ' which DodeliOdObj reads back as no date.
        If chPecDatVal.Checked = True Then MoiDozn.Dat_Dosp = txtDatVal.Value Else MoiDozn.Dat_Dosp = DefDatum
    End Sub

    Private Sub chPecDatVal_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPecDatVal.CheckedChanged
        ' Repeats the rule in txtDatVal_Validated, so toggling the box updates Dat_Dosp without
        ' leaving the picker.
        If chPecDatVal.Checked = True Then MoiDozn.Dat_Dosp = txtDatVal.Value Else MoiDozn.Dat_Dosp = DefDatum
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

    Private Sub txtIzn1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIzn1.Validated
        ' The typed text is converted with ObjVoDec before storing, and the total is recomputed.
        ' The other four amount handlers below follow the same pattern.
        MoiDozn.Izn_Val1 = ObjVoDec(txtIzn1.Text)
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
        MoiDozn.Izn_Val2 = ObjVoDec(txtIzn2.Text)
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
        MoiDozn.Izn_Val3 = ObjVoDec(txtIzn3.Text)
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
        MoiDozn.Izn_Val4 = ObjVoDec(txtIzn4.Text)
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
        MoiDozn.Izn_Val5 = ObjVoDec(txtIzn5.Text)
        PresmIznos()
    End Sub

    Private Sub txtZabeleska_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZabeleska.Validated
        MoiDozn.Zabeleska = txtZabeleska.Text.Trim
    End Sub

    ''' <summary>
    ''' Sums the five amount boxes as they are displayed, not the MoiDozn fields. For example,
    ''' 1234.5 and 100 with the rest empty give "1,334.50", using the current culture's separators.
    ''' The result is copied to lblIznos2, and lblIznos3 gets it after lblImeVal's text and two
    ''' spaces.
    ''' </summary>
    Private Sub PresmIznos()
        lblIznos.Text = Format(ObjVoDec(txtIzn1.Text) + ObjVoDec(txtIzn2.Text) + ObjVoDec(txtIzn3.Text) + ObjVoDec(txtIzn4.Text) + ObjVoDec(txtIzn5.Text), "###,###,###,##0.00")
        lblIznos2.Text = lblIznos.Text
        lblIznos3.Text = lblImeVal.Text & "  " & lblIznos.Text
    End Sub

    Private Sub txtVoKorist_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtVoKorist.Enter
        ' This is paired with the Leave handler's -20, so the box grows while it has focus and
        ' returns to its original height afterwards.
        txtVoKorist.Height += 20
    End Sub

    Private Sub txtVoKorist_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVoKorist.Leave
        txtVoKorist.Height -= 20
    End Sub

    Private Sub txtKojaBanka_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKojaBanka.Enter
        ' This is paired with txtKojaBanka_Leave in the same way as txtVoKorist.
        txtKojaBanka.Height += 20
    End Sub

    Private Sub txtKojaBanka_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKojaBanka.Leave
        txtKojaBanka.Height -= 20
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

    Private Sub txtStrBanka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStrBanka.Validated
        MoiDozn.StrBanka = txtStrBanka.Text.Trim
    End Sub

    Private Sub txtImeKor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImeKor.Validated
        MoiDozn.ImeKor = txtImeKor.Text.Trim
    End Sub

    ''' <summary>
    ''' One handler serves all three options, and any CheckedChanged event rewrites SoSto from the
    ''' current states. Codes are checked in the order P, then T, and "A" is stored when neither is
    ''' checked.
    ''' </summary>
    Private Sub optPosta_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optTel.CheckedChanged, optPosta.CheckedChanged, optAviza.CheckedChanged
        optTel.BackColor = System.Drawing.Color.Transparent
        optPosta.BackColor = System.Drawing.Color.Transparent
        optAviza.BackColor = System.Drawing.Color.Transparent
        If optPosta.Checked = True Then
            MoiDozn.SoSto = "P"
        ElseIf optTel.Checked = True Then
            MoiDozn.SoSto = "T"
        Else
            MoiDozn.SoSto = "A"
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
    ''' The code is "D" when optDSDozv is checked and "N" otherwise, so both events of the pair
    ''' produce the same final code.
    ''' </summary>
    Private Sub optDSDozv_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optDSDozv.CheckedChanged, optDSNedozv.CheckedChanged
        optDSDozv.BackColor = System.Drawing.Color.Transparent
        optDSNedozv.BackColor = System.Drawing.Color.Transparent
        If optDSDozv.Checked = True Then
            MoiDozn.Delumno = "D"
        Else
            MoiDozn.Delumno = "N"
        End If
    End Sub

    Private Sub optPrDozv_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optPRDozv.CheckedChanged, optPRNedozv.CheckedChanged
        optPRDozv.BackColor = System.Drawing.Color.Transparent
        optPRNedozv.BackColor = System.Drawing.Color.Transparent
        If optPRDozv.Checked = True Then
            MoiDozn.Pretovar = "D"
        Else
            MoiDozn.Pretovar = "N"
        End If
    End Sub

    ''' <summary>
    ''' Checks the options in the order V, A, N. "O" is stored when none of those three is checked,
    ''' which matches how DodeliOdObj maps unknown codes to optOdloz.
    ''' </summary>
    Private Sub optPoVid_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optPoVid.CheckedChanged, optSoAkc.CheckedChanged, optOdloz.CheckedChanged, optSoNeg.CheckedChanged
        optPoVid.BackColor = System.Drawing.Color.Transparent
        optSoAkc.BackColor = System.Drawing.Color.Transparent
        optOdloz.BackColor = System.Drawing.Color.Transparent
        optSoNeg.BackColor = System.Drawing.Color.Transparent
        If optPoVid.Checked = True Then
            MoiDozn.NacPlak = "V"
        ElseIf optSoAkc.Checked = True Then
            MoiDozn.NacPlak = "A"
        ElseIf optSoNeg.Checked = True Then
            MoiDozn.NacPlak = "N"
        Else
            MoiDozn.NacPlak = "O"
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
        ' Stored as a number through ObjVoInt, unlike the neighbouring text fields.
        MoiDozn.DenaRok = ObjVoInt(txtRok.Text)
    End Sub

    ''' <summary>
    ''' The two controls give four codes: both checked is "2", only optKor is "K", only optNal is
    ''' "N", and neither is an empty string. These are the codes DodeliOdObj reads back.
    ''' </summary>
    Private Sub optNal_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optNal.CheckedChanged, optKor.CheckedChanged
        optNal.BackColor = System.Drawing.Color.Transparent
        optKor.BackColor = System.Drawing.Color.Transparent
        If optKor.Checked = True AndAlso optNal.Checked = True Then
            MoiDozn.ProvizTrStr = "2"
        ElseIf optKor.Checked = True AndAlso optNal.Checked = False Then
            MoiDozn.ProvizTrStr = "K"
        ElseIf optNal.Checked = True AndAlso optKor.Checked = False Then
            MoiDozn.ProvizTrStr = "N"
        Else
            MoiDozn.ProvizTrStr = ""
        End If
    End Sub

End Class
