' Loads an XML file into the shared DataSet oDS and shows it in a grid, saves grid edits back to
' the same file, and copies form control values into fields of MoiDozn as the user edits them.
' PodigniXML and PromeniXML share oDS and mXMLNeProcitan. A load records whether an existing file
' failed to parse, and a save refuses to write while that is so. Entering the MojTabKoord tab
' loads Doznaki.xml, and cmdXML saves it and then reloads it. Check box handlers store "D" or "N",
' or a one-letter code for the bank-cost group, and Validated handlers store trimmed text, dates,
' converted numbers or list indexes once the control loses focus.
Partial Public Class MaskDoznakiTX
	Inherits WTrgPCommon.MaskOpst
#Region " Windows Form Designer generated code "
#End Region

#Region " XML "
    ''' <summary>
    ''' True only when the last read threw and the file does exist, so it exists but could not be
    ''' read. A missing file leaves it False, so a later save may create the file.
    ''' </summary>
    Private mXMLNeProcitan As Boolean = False

    ''' <summary>
    ''' Every call builds a fresh DataSet and disposes any previous one, so tables from an earlier
    ''' read never mix with the new one.
    ''' </summary>
    Private Sub PodigniXML(ByVal KojXML As String, ByVal grd As DataGrid)
        If IsNothing(oDS) Then
            oDS = New DataSet
        Else
            oDS.Dispose()
            oDS = Nothing
            oDS = New DataSet
        End If

        Try
            ' No separator is inserted, so PatekaVirmani has to carry its own trailing one. A
            ' missing file is ignored, a malformed one is reported, and the grid then shows an empty set.
            oDS.ReadXml(PatekaVirmani & KojXML)
            mXMLNeProcitan = False
        Catch ex As Exception
            ' The existence check separates a missing file, which stays silent, from an existing
            ' but unreadable one, which sets the flag and shows the error.
            mXMLNeProcitan = System.IO.File.Exists(PatekaVirmani & KojXML)
            If mXMLNeProcitan Then MessageBox.Show(ex.Message)
        End Try

        ' When the grid is already bound, its binding is cleared first and the new set is then
        ' attached.
        If IsNothing(grd.DataSource) Then
            grd.DataSource = oDS
        Else
            grd.DataSource = Nothing
            grd.DataSource = oDS
        End If

        ' Passing -1 to DataGrid.Expand expands every row, so related child rows are shown without
        ' the user opening each one.
        grd.Expand(-1)
    End Sub

    Private Sub PromeniXML(ByVal KojXML As String)
        ' A file that exists but failed to load is never overwritten, because the set holds none
        ' of its contents and writing it would replace the file.
        If mXMLNeProcitan Then
            MessageBox.Show("Datotekata " & KojXML & " ne moze da se procita i ne e prepisana.")
            Exit Sub
        End If
        ' Marks every row as unchanged so the set matches what is about to be written.
        oDS.AcceptChanges()
        Try
            ' A failed write is reported, and the set is kept so the edits stay in the grid.
            oDS.WriteXml(PatekaVirmani & KojXML)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Exit Sub
        End Try

        ' After a successful write the set is released and oDS is left Nothing. This method therefore needs a prior
        ' PodigniXML call, and the grid must be rebound afterwards.
        oDS.Dispose()
        oDS = Nothing
    End Sub

#End Region

    Private Sub MojTabKoord_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MojTabKoord.Enter
        ' The file is reread every time the tab is entered, so unsaved edits in the grid are
        ' discarded.
        PodigniXML("Doznaki.xml", grd_Data)
    End Sub

    Private Sub cmdXML_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdXML.Click
        ' The save must run before the reload. PromeniXML disposes the set that the grid is still
        ' bound to, and PodigniXML supplies the new one. If the save did not succeed, the set is kept.
        PromeniXML("Doznaki.xml")
        If IsNothing(oDS) Then PodigniXML("Doznaki.xml", grd_Data)
    End Sub

    ''' <summary>
    ''' The three bank-cost boxes behave as one choice. Checking N unchecks K and P, and their
    ''' handlers then set TrosNaBanki to "". The "N" is assigned after those unchecks, so it is the
    ''' value that remains.
    ''' </summary>
    Private Sub chTrosNaBankiN_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chTrosNaBankiN.CheckedChanged
        If chTrosNaBankiN.Checked = True Then
            chTrosNaBankiK.Checked = False
            chTrosNaBankiP.Checked = False
            MoiDozn.TrosNaBanki = "N"
        Else
            ' Unchecking the selected box with none other checked leaves TrosNaBanki empty, which
            ' stands for no choice.
            MoiDozn.TrosNaBanki = ""
        End If
    End Sub
    ''' <summary>
    ''' Same pattern as the N box: K and N are cleared first so that "P" is written last.
    ''' </summary>
    Private Sub chTrosNaBnkiP_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chTrosNaBankiP.CheckedChanged
        If chTrosNaBankiP.Checked = True Then
            chTrosNaBankiN.Checked = False
            chTrosNaBankiK.Checked = False
            MoiDozn.TrosNaBanki = "P"
        Else
            MoiDozn.TrosNaBanki = ""
        End If
    End Sub
    ''' <summary>
    ''' Same pattern again: clearing N and P runs their handlers, and "K" then overwrites the ""
    ''' they set.
    ''' </summary>
    Private Sub chTrosNaBankiK_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chTrosNaBankiK.CheckedChanged
        If chTrosNaBankiK.Checked = True Then
            chTrosNaBankiN.Checked = False
            chTrosNaBankiP.Checked = False
            MoiDozn.TrosNaBanki = "K"
        Else
            MoiDozn.TrosNaBanki = ""
        End If
    End Sub

    Private Sub txtKontakt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKontakt.Validated
        ' Validated fires only after the control has passed validation and lost focus, so MoiDozn
        ' is not updated on each keystroke. The text is trimmed before it is stored.
        MoiDozn.Kontakt = txtKontakt.Text.Trim
    End Sub
    Private Sub txtMestoRokDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMestoRokDo.Validated
        MoiDozn.MestoRok = txtMestoRokDo.Text.Trim
    End Sub
    Private Sub txtDatIspor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatIspor.Validated
        ' The picker's Value is stored as it stands.
        MoiDozn.Posl_Dat_Ispor = txtDatIspor.Value
    End Sub

    ''' <summary>
    ''' Each of these check boxes writes "D" when checked and "N" when unchecked, and first resets
    ''' its background to transparent. Nothing here links a Ne box to its partner, so chNeOtp and
    ''' chOtp can both be "D".
    ''' </summary>
    Private Sub chNeOtp_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chNeOtp.CheckedChanged
        Me.chNeOtp.BackColor = Color.Transparent
        If chNeOtp.Checked = True Then
            MoiDozn.NeotpAkr = "D"
        Else
            MoiDozn.NeotpAkr = "N"
        End If
    End Sub
    ''' <summary>
    ''' Same "D"/"N" pattern, independent of chNeOtp.
    ''' </summary>
    Private Sub chOtp_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chOtp.CheckedChanged
        Me.chOtp.BackColor = Color.Transparent
        If chOtp.Checked = True Then
            MoiDozn.OtpAkr = "D"
        Else
            MoiDozn.OtpAkr = "N"
        End If
    End Sub


    ''' <summary>
    ''' Same "D"/"N" pattern for NeKonfAkr.
    ''' </summary>
    Private Sub chNeKonf_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chNeKonf.CheckedChanged
        Me.chNeKonf.BackColor = Color.Transparent
        If chNeKonf.Checked = True Then
            MoiDozn.NeKonfAkr = "D"
        Else
            MoiDozn.NeKonfAkr = "N"
        End If
    End Sub
    ''' <summary>
    ''' Same pattern for KonfAkr, independent of chNeKonf.
    ''' </summary>
    Private Sub chKonf_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chKonf.CheckedChanged
        Me.chKonf.BackColor = Color.Transparent
        If chKonf.Checked = True Then
            MoiDozn.KonfAkr = "D"
        Else
            MoiDozn.KonfAkr = "N"
        End If
    End Sub

    ''' <summary>
    ''' Same pattern for NePrenAkr.
    ''' </summary>
    Private Sub chNePren_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chNePren.CheckedChanged
        Me.chNePren.BackColor = Color.Transparent
        If chNePren.Checked = True Then
            MoiDozn.NePrenAkr = "D"
        Else
            MoiDozn.NePrenAkr = "N"
        End If
    End Sub
    ''' <summary>
    ''' Same pattern for PrenAkr.
    ''' </summary>
    Private Sub chPren_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPren.CheckedChanged
        Me.chPren.BackColor = Color.Transparent
        If chPren.Checked = True Then
            MoiDozn.PrenAkr = "D"
        Else
            MoiDozn.PrenAkr = "N"
        End If
    End Sub

    ''' <summary>
    ''' The four boxes AkrPoVid, AkrSoNeg, AkrOdl and AkrSoKomb are set independently, so any
    ''' combination can be stored.
    ''' </summary>
    Private Sub chPoVid_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPoVid.CheckedChanged
        Me.chPoVid.BackColor = Color.Transparent
        If chPoVid.Checked = True Then
            MoiDozn.AkrPoVid = "D"
        Else
            MoiDozn.AkrPoVid = "N"
        End If
    End Sub
    Private Sub chSoNeg_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chSoNeg.CheckedChanged
        Me.chSoNeg.BackColor = Color.Transparent
        If chSoNeg.Checked = True Then
            MoiDozn.AkrSoNeg = "D"
        Else
            MoiDozn.AkrSoNeg = "N"
        End If
    End Sub
    Private Sub chOdlPlak_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chOdlPlak.CheckedChanged
        Me.chOdlPlak.BackColor = Color.Transparent
        If chOdlPlak.Checked = True Then
            MoiDozn.AkrOdl = "D"
        Else
            MoiDozn.AkrOdl = "N"
        End If
    End Sub
    Private Sub chSoKomb_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chSoKomb.CheckedChanged
        Me.chSoKomb.BackColor = Color.Transparent
        If chSoKomb.Checked = True Then
            MoiDozn.AkrSoKomb = "D"
        Else
            MoiDozn.AkrSoKomb = "N"
        End If
    End Sub

    Private Sub txtOdlPlakDen_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOdlPlakDen.Validated
        ' The raw text is passed untrimmed to Konv.ObjVoInt, and its result becomes AkrOdlDena.
        MoiDozn.AkrOdlDena = Konv.ObjVoInt(txtOdlPlakDen.Text)
    End Sub

    Private Sub txtOdlPlakOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOdlPlakOpis.Validated
        ' The description is stored whether or not chOdlPlak is checked, since no check links the
        ' two.
        MoiDozn.AkrOdlOpis = txtOdlPlakOpis.Text.Trim
    End Sub

    Private Sub txtSoKombOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSoKombOpis.Validated
        ' The description is stored regardless of the state of chSoKomb.
        MoiDozn.AkrSoKombOpis = txtSoKombOpis.Text.Trim
    End Sub

    Private Sub txtMestoPriem_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMestoPriem.Validated
        MoiDozn.MestoPriem = txtMestoPriem.Text.Trim
    End Sub
    Private Sub txtMestoIstov_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMestoIstov.Validated
        MoiDozn.MestoIstov = txtMestoIstov.Text.Trim
    End Sub
    ''' <summary>
    ''' Same "D"/"N" pattern for Otstap, and the transparent background is reset as in the other
    ''' boxes.
    ''' </summary>
    Private Sub chOtstap_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chOtstap.CheckedChanged
        Me.chOtstap.BackColor = Color.Transparent
        If chOtstap.Checked = True Then
            MoiDozn.Otstap = "D"
        Else
            MoiDozn.Otstap = "N"
        End If
    End Sub
    Private Sub txtOtstapProc_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOtstapProc.Validated
        ' The percentage text goes untrimmed through Konv.ObjVoDec, and its result is stored in
        ' OtstapProc.
        MoiDozn.OtstapProc = Konv.ObjVoDec(txtOtstapProc.Text)
    End Sub

    ''' <summary>
    ''' OpisProf and OpisDog are set independently with the same "D"/"N" pattern.
    ''' </summary>
    Private Sub chProf_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chProf.CheckedChanged
        Me.chProf.BackColor = Color.Transparent
        If chProf.Checked = True Then
            MoiDozn.OpisProf = "D"
        Else
            MoiDozn.OpisProf = "N"
        End If
    End Sub
    Private Sub chDog_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chDog.CheckedChanged
        Me.chDog.BackColor = Color.Transparent
        If chDog.Checked = True Then
            MoiDozn.OpisDog = "D"
        Else
            MoiDozn.OpisDog = "N"
        End If
    End Sub

    ''' <summary>
    ''' These four fields are stored independently, with text trimmed and the date taken from the
    ''' picker's Value.
    ''' </summary>
    Private Sub txtDrugo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDrugo.Validated
        MoiDozn.OpisDrugo = txtDrugo.Text.Trim
    End Sub
    Private Sub txtDrugoBr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDrugoBr.Validated
        MoiDozn.OpisDrugoBr = txtDrugoBr.Text.Trim
    End Sub
    Private Sub txtDrugoDatum_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDrugoDatum.Validated
        MoiDozn.OpisDrugoDatum = txtDrugoDatum.Value
    End Sub
    Private Sub txtDrugoProvOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDrugoProvOpis.Validated
        MoiDozn.DrugoProvOpis = txtDrugoProvOpis.Text.Trim
    End Sub

    ''' <summary>
    ''' Trimmed like the other text fields.
    ''' </summary>
    Private Sub txtBankObezb_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBankObezb.Validated
        MoiDozn.BankObezbed = txtBankObezb.Text.Trim
    End Sub

    ''' <summary>
    ''' The two place fields are copied the same way, each into its own field.
    ''' </summary>
    Private Sub txtmesto1450_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMesto1450.Validated
        MoiDozn.MestoDatum1450 = txtMesto1450.Text.Trim
    End Sub
    Private Sub txtmesto1451_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMesto1451.Validated
        MoiDozn.MestoDatum1451 = txtMesto1451.Text.Trim
    End Sub

    ''' <summary>
    ''' The stored value is the position of the selection in the list, not an item value, so it
    ''' depends on the list order. It is -1 when nothing is selected.
    ''' </summary>
    Private Sub lstBan_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstBan.Validated
        MoiDozn.Nal_Sifra_Ban = lstBan.SelectedIndex
    End Sub
    ''' <summary>
    ''' Same rule: the list position is stored and depends on the order of lstPBan.
    ''' </summary>
    Private Sub lstPBan_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPBan.Validated
        MoiDozn.Prim_Sifra_Ban = lstPBan.SelectedIndex
    End Sub

End Class
