' Gathers one customer record from the form: each control's Validated handler copies its value
' into MoiKomintenti as soon as the user leaves it, while FormirajDataSet builds a one-row
' "komint" table by reading the controls directly, not MoiKomintenti. Two settings change what
' gets stored: a firm value keeps the region and lstKDrugo4 in step, and another trims the price
' choice. Switching tabs moves focus to the first editable field on the new tab, and the memo box
' grows on Enter and shrinks back on Leave. Picture bytes are shared between pboxSlika, which
' shows them, and MoiKomintenti.Slika, which holds them.
Partial Public Class MaskKomint
    Inherits MaskOpst

    ''' <summary>
    ''' Fills the caller's DataSet with a new "komint" table holding exactly one row, taken from the
    ''' current control values. dsKomint must already exist. The method reads the controls, not
    ''' MoiKomintenti, so a control whose Validated event has not fired yet still shows up here with
    ''' its current text.
    ''' </summary>
    Private Sub FormirajDataSet(ByRef dsKomint As DataSet)
        Dim tk As DataTable, dsR As DataRow

        tk = New DataTable("komint")
        ' Only tk's name is used here. Tables.Add(String) creates a new empty table inside
        ' dsKomint, and the columns below are added to that table, not to tk. If dsKomint already
        ' holds a table named "komint", this Add throws DuplicateNameException, so each DataSet
        ' can be passed in only once.
        dsKomint.Tables.Add(tk.TableName)

        ' The 57 columns set the names and types the row assignments below must match. Most are
        ' String; Rok_Dosp, BrPoseti, BrProdMesta and BrAktProdMesta are Int32; Kasa, Uces and
        ' Limit_Dolzi are Decimal. Renaming a column here means renaming it in the matching
        ' assignment too, or that assignment throws ArgumentException.
        With dsKomint.Tables(tk.TableName).Columns
            .Add("Sifra_Kup", GetType(String))
            .Add("ImeKup", GetType(String))
            .Add("Adresa", GetType(String))
            .Add("SMesto", GetType(String))
            .Add("Posta", GetType(String))
            .Add("Telefon", GetType(String))
            .Add("Sifra_Nivo", GetType(String))
            .Add("Rok_Dosp", GetType(Int32))
            .Add("Kasa", GetType(Decimal))
            .Add("KojaCena", GetType(String))
            .Add("MozeIsporaka", GetType(String))
            .Add("ImeKup2", GetType(String))
            .Add("Adresa2", GetType(String))
            .Add("Zemja", GetType(String))
            .Add("IspZemja", GetType(String))
            .Add("Tel1", GetType(String))
            .Add("Fax", GetType(String))
            .Add("EMail", GetType(String))
            .Add("AdrWeb", GetType(String))
            .Add("Ziro", GetType(String))
            .Add("Banka", GetType(String))
            .Add("Ziro2", GetType(String))
            .Add("Banka2", GetType(String))
            .Add("Danocen", GetType(String))
            .Add("Sopstvenik", GetType(String))
            .Add("Sifra_pat", GetType(String))
            .Add("Sifra_pat2", GetType(String))
            .Add("Sifra_Grad", GetType(String))
            .Add("Sifra_Reg", GetType(String))
            .Add("TipKup", GetType(String))
            .Add("KojaSmetka", GetType(String))
            .Add("KDrugo1", GetType(String))
            .Add("KDrugo2", GetType(String))
            .Add("KDrugo3", GetType(String))
            .Add("KDrugo4", GetType(String))
            .Add("KDrugo5", GetType(String))
            .Add("KDrugo6", GetType(String))
            .Add("KDrugo7", GetType(String))
            .Add("Uces", GetType(Decimal))
            .Add("BrPoseti", GetType(Int32))
            .Add("DirDistr", GetType(String))
            .Add("ZemaOd", GetType(String))
            .Add("Kontakt", GetType(String))
            .Add("Zabeleska", GetType(String))
            .Add("Aktiven", GetType(String))
            .Add("DogovorBroj", GetType(String))
            .Add("BrProdMesta", GetType(Int32))
            .Add("BrAktProdMesta", GetType(Int32))
            .Add("Alt_ImeKup", GetType(String))
            .Add("Alt_Adresa", GetType(String))
            .Add("Garancija", GetType(String))
            .Add("MatBr", GetType(String))
            .Add("Prenesen", GetType(String))
            .Add("Limit_Dolzi", GetType(Decimal))
            .Add("IspMesto", GetType(String))
            .Add("EMail2", GetType(String))
            .Add("EMail3", GetType(String))
        End With

        ' Text boxes are copied untrimmed. Every list control gives its selected code with Trim
        ' applied, so a code shown as "12 " is stored as "12".
        dsR = dsKomint.Tables(tk.TableName).NewRow()
        dsR("Sifra_Kup") = txtSifra.Text
        dsR("ImeKup") = txtIme.Text
        dsR("Adresa") = txtAdresa.Text
        dsR("SMesto") = txtMesto.Text
        dsR("Posta") = txtPosta.Text
        dsR("Telefon") = txtTel.Text
        dsR("Sifra_Nivo") = lstNivo.SelektiranaSifra.Trim
        ' The numeric columns receive Konv's result. DataRow converts an assigned value to the
        ' column's type and throws if it cannot, so these converters have to return values that
        ' fit Int32 or Decimal.
        dsR("Rok_Dosp") = Konv.TxtVoInt(txtRok.Text)
        dsR("Kasa") = Konv.TxtVoDec(txtKasa.Text)
        dsR("KojaCena") = txtKojaCena.Text
        dsR("MozeIsporaka") = txtMozeIsporaka.Text
        dsR("ImeKup2") = txtIme2.Text
        dsR("Adresa2") = txtAdresa2.Text
        dsR("Zemja") = txtZemja.Text
        dsR("IspZemja") = txtIspZemja.Text
        dsR("Tel1") = txtTel1.Text
        dsR("Fax") = txtFax.Text
        dsR("EMail") = txtEMail.Text
        dsR("AdrWeb") = txtWeb.Text
        dsR("Ziro") = txtZiro.Text
        dsR("Banka") = txtBanka.Text
        dsR("Ziro2") = txtZiro2.Text
        dsR("Banka2") = txtBanka2.Text
        dsR("Danocen") = txtDanocen.Text
        dsR("Sopstvenik") = txtSopstvenik.Text
        dsR("Sifra_pat") = txtPatnici.Text
        dsR("Sifra_pat2") = txtPatnici2.Text
        dsR("Sifra_Grad") = lstGrad.SelektiranaSifra.Trim
        dsR("Sifra_Reg") = lstRegion.SelektiranaSifra.Trim
        dsR("TipKup") = lstTipKup.SelektiranaSifra.Trim
        dsR("KojaSmetka") = txtKojaSmetka.Text
        dsR("KDrugo1") = lstKDrugo1.SelektiranaSifra.Trim
        dsR("KDrugo2") = lstKDrugo2.SelektiranaSifra.Trim
        dsR("KDrugo3") = lstKDrugo3.SelektiranaSifra.Trim
        dsR("KDrugo4") = lstKDrugo4.SelektiranaSifra.Trim
        dsR("KDrugo5") = lstKDrugo5.SelektiranaSifra.Trim
        dsR("KDrugo6") = lstKDrugo6.SelektiranaSifra.Trim
        dsR("KDrugo7") = lstKDrugo7.SelektiranaSifra.Trim
        dsR("Uces") = Konv.TxtVoDec(txtUces.Text)
        dsR("BrPoseti") = Konv.TxtVoInt(txtBrPoseti.Text)
        dsR("DirDistr") = txtDirDistr.Text
        dsR("ZemaOd") = txtZemaOd.Text
        dsR("Kontakt") = txtKontakt.Text
        dsR("Zabeleska") = txtZabel.Text
        dsR("Aktiven") = txtAktiven.Text
        dsR("DogovorBroj") = txtDogovorBroj.Text
        dsR("BrProdMesta") = Konv.TxtVoInt(txtBrProdM.Text)
        dsR("BrAktProdMesta") = Konv.TxtVoInt(txtAktBrProdM.Text)
        dsR("Alt_ImeKup") = txtAltIme.Text
        dsR("Alt_Adresa") = txtAltAdresa.Text
        dsR("Garancija") = txtGarancija.Text
        dsR("MatBr") = txtMatBr.Text
        ' This column is not taken from any control on the form. It is filled from
        ' TekParam.ImeOvojObj, so it records where the record was entered rather than anything the
        ' user typed.
        dsR("Prenesen") = TekParam.ImeOvojObj
        dsR("Limit_Dolzi") = Konv.TxtVoDec(txtLimitDolzi.Text)
        dsR("IspMesto") = txtIspMesto.Text
        dsR("EMail2") = txtEMail2.Text
        dsR("EMail3") = txtEMail3.Text
        ' The row joins the table only after all 57 fields are set. An exception in any assignment
        ' above leaves the table with its columns but no row.
        dsKomint.Tables(tk.TableName).Rows.Add(dsR)

    End Sub

    ''' <summary>
    ''' Each Validated handler in this file copies one control into the matching MoiKomintenti
    ''' property as soon as the control passes validation. A value typed but never left does not
    ''' reach MoiKomintenti. Text goes in as typed, except in the handlers that call Trim or convert
    ''' through Konv.
    ''' </summary>
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoiKomintenti.ImeKup = txtIme.Text
    End Sub

    Private Sub txtIme2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme2.Validated
        MoiKomintenti.ImeKup2 = txtIme2.Text
    End Sub

    Private Sub txtAltIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAltIme.Validated
        MoiKomintenti.AltImeKup = txtAltIme.Text
    End Sub

    Private Sub txtAdresa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAdresa.Validated
        MoiKomintenti.Adresa = txtAdresa.Text
    End Sub

    Private Sub txtAltAdresa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAltAdresa.Validated
        MoiKomintenti.AltAdresa = txtAltAdresa.Text
    End Sub

    Private Sub txtAdresa2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAdresa2.Validated
        MoiKomintenti.Adresa2 = txtAdresa2.Text
    End Sub

    Private Sub txtPosta_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPosta.Validated
        MoiKomintenti.Posta = txtPosta.Text
    End Sub

    Private Sub txtMesto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMesto.Validated
        MoiKomintenti.SMesto = txtMesto.Text
    End Sub

    Private Sub txtZemja_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZemja.Validated
        MoiKomintenti.Zemja = txtZemja.Text
    End Sub

    Private Sub txtTel_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTel.Validated
        MoiKomintenti.Telefon = txtTel.Text
    End Sub

    Private Sub txtTel1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTel1.Validated
        MoiKomintenti.Telefon1 = txtTel1.Text
    End Sub

    Private Sub txtFax_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFax.Validated
        MoiKomintenti.Fax = txtFax.Text
    End Sub

    Private Sub txtEMail_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEMail.Validated
        MoiKomintenti.EMail = txtEMail.Text
    End Sub

    Private Sub txtWeb_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWeb.Validated
        MoiKomintenti.Web = txtWeb.Text
    End Sub

    Private Sub txtZiro_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZiro.Validated
        MoiKomintenti.Ziro = txtZiro.Text
    End Sub

    Private Sub txtBanka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBanka.Validated
        MoiKomintenti.Banka = txtBanka.Text
    End Sub

    Private Sub txtZiro2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZiro2.Validated
        MoiKomintenti.Ziro2 = txtZiro2.Text
    End Sub

    Private Sub txtBanka2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBanka2.Validated
        MoiKomintenti.Banka2 = txtBanka2.Text
    End Sub

    Private Sub txtGLN_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGLN.Validated
        MoiKomintenti.GLN = txtGLN.Text
    End Sub

    Private Sub txtPriemPoNar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPriemPoNar.Validated
        MoiKomintenti.PriemPoNar = txtPriemPoNar.Text
    End Sub

    Private Sub txtDanocen_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDanocen.Validated
        MoiKomintenti.Danocen = txtDanocen.Text
    End Sub

    ''' <summary>
    ''' List controls store their selected code, trimmed, not the displayed text. The matching
    ''' description labels are the ones BrisiLabeli clears.
    ''' </summary>
    Private Sub txtTipKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTipKup.Validated
        MoiKomintenti.TipKup = lstTipKup.SelektiranaSifra.Trim
    End Sub

    ''' <summary>
    ''' Supplies the base class with the six entries of the left-hand menu, in display order,
    ''' including one "-" entry between the first three and the last two.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-pregkomint", "a-kobjekt", "a-pregobj", "-", "a-kartkup", "a-kartdob"}
    End Function

    Private Sub txtKDrugo1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKDrugo1.Validated
        MoiKomintenti.KDrugo1 = lstKDrugo1.SelektiranaSifra.Trim
    End Sub

    Private Sub txtKDrugo2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKDrugo2.Validated
        MoiKomintenti.KDrugo2 = lstKDrugo2.SelektiranaSifra.Trim
    End Sub

    Private Sub txtKDrugo3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKDrugo3.Validated
        MoiKomintenti.KDrugo3 = lstKDrugo3.SelektiranaSifra.Trim
    End Sub

    ''' <summary>
    ''' Fills whichever of lstRegion and lstKDrugo4 is empty, using the other one's code, then
    ''' stores the result. Example: the region is "" and lstKDrugo4 is "07", so lstRegion looks up
    ''' "07" and Sifra_Reg takes what the list now shows. When both lists are empty or both are
    ''' filled, nothing changes, so an existing choice is never overwritten.
    ''' </summary>
    Private Sub CistoVrziRegDr4()
        If lstRegion.SelektiranaSifra.Trim = "" AndAlso lstKDrugo4.SelektiranaSifra.Trim <> "" Then
            lstRegion.NajdiPrikazi(lstKDrugo4.SelektiranaSifra.Trim, "")
            ' The value is read back from lstRegion after the lookup rather than reusing the code
            ' passed in. The stored code is therefore whatever the list ended up selecting.
            MoiKomintenti.Sifra_Reg = lstRegion.SelektiranaSifra.Trim
        ElseIf lstKDrugo4.SelektiranaSifra.Trim = "" AndAlso lstRegion.SelektiranaSifra.Trim <> "" Then
            lstKDrugo4.NajdiPrikazi(lstRegion.SelektiranaSifra.Trim, "")
            ' This mirrors the region branch: the stored KDrugo4 is what lstKDrugo4 reports after
            ' its own lookup.
            MoiKomintenti.KDrugo4 = lstKDrugo4.SelektiranaSifra.Trim
        End If
    End Sub

    Private Sub txtKDrugo4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKDrugo4.Validated
        MoiKomintenti.KDrugo4 = lstKDrugo4.SelektiranaSifra.Trim
        ' The region and lstKDrugo4 are kept in step only when KojaFirma is "ELBELIA". For every
        ' other value, this handler just stores lstKDrugo4 as chosen.
        If KojaFirma = "ELBELIA" Then
            CistoVrziRegDr4()
        End If
    End Sub

    ''' <summary>
    ''' This handler stores the region first and then runs the same sync as the lstKDrugo4 handler.
    ''' Validating either list can therefore fill the other one when the firm value matches.
    ''' </summary>
    Private Sub txtRegion_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstRegion.Validated
        MoiKomintenti.Sifra_Reg = lstRegion.SelektiranaSifra.Trim
        If KojaFirma = "ELBELIA" Then
            CistoVrziRegDr4()
        End If
    End Sub
    Private Sub txtKDrugo5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKDrugo5.Validated
        MoiKomintenti.KDrugo5 = lstKDrugo5.SelektiranaSifra.Trim
    End Sub

    Private Sub txtKDrugo6_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKDrugo6.Validated
        MoiKomintenti.KDrugo6 = lstKDrugo6.SelektiranaSifra.Trim
    End Sub

    Private Sub txtKDrugo7_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKDrugo7.Validated
        MoiKomintenti.KDrugo7 = lstKDrugo7.SelektiranaSifra.Trim
    End Sub

    Private Sub txtKDrugo8_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKDrugo11.Validated
        MoiKomintenti.KDrugo11 = lstKDrugo11.SelektiranaSifra.Trim
    End Sub

    Private Sub txtKDrugo9_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKDrugo12.Validated
        MoiKomintenti.KDrugo12 = lstKDrugo12.SelektiranaSifra.Trim
    End Sub

    Private Sub txtPatnici_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPatnici.Validated
        ' Both traveller code boxes are trimmed before being stored, unlike most plain text boxes
        ' here. FormirajDataSet copies the same boxes without Trim.
        MoiKomintenti.Sifra_pat = txtPatnici.Text.Trim
    End Sub

    Private Sub txtPatnici2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPatnici2.Validated
        MoiKomintenti.Sifra_pat2 = txtPatnici2.Text.Trim
    End Sub

    Private Sub txtUces_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUces.Validated
        MoiKomintenti.UcesKom = Konv.TxtVoDec(txtUces.Text)
    End Sub

    Private Sub txtRok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRok.Validated
        MoiKomintenti.Rok_Dosp = Konv.ObjVoInt(txtRok.Text)
    End Sub

    Private Sub txtKasa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKasa.Validated
        MoiKomintenti.Kasa = Konv.TxtVoDec(txtKasa.Text)
    End Sub

    Private Sub txtLimitDolzi_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLimitDolzi.Validated
        MoiKomintenti.LimitDolzi = Konv.TxtVoDec(txtLimitDolzi.Text)
    End Sub

    Private Sub txtKojaCena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKojaCena.Validated
        Dim sCena As String
        sCena = txtKojaCena.Text.Trim
        ' For "CALNOREL" a price choice above 5 is dropped to an empty string. For example "7" is
        ' stored as "" and "5" is kept. Other firms store the trimmed text unchanged.
        If TekParam.KojaFirma = "CALNOREL" Then
            ' Example for the matching firm: "7" becomes 7, which is above 5, so the choice is
            ' cleared. "5" and "" pass through unchanged.
            If Konv.TxtVoDec(sCena) > 5 Then
                sCena = ""
            End If
        End If
        MoiKomintenti.KojaCenaKom = sCena
        ' The box is rewritten from the stored property, so the user sees the trimmed or cleared
        ' value, not what they typed.
        txtKojaCena.Text = MoiKomintenti.KojaCenaKom
    End Sub

    Private Sub txtGrad_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstGrad.Validated
        MoiKomintenti.Sifra_grad = lstGrad.SelektiranaSifra.Trim
    End Sub

    Private Sub txtSopstvenik_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSopstvenik.Validated
        MoiKomintenti.Sopstvenik = txtSopstvenik.Text
    End Sub

    Private Sub txtLK_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLK.Validated
        MoiKomintenti.LK = txtLK.Text
    End Sub

    Private Sub txtSopstvMat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSopstvMat.Validated
        MoiKomintenti.Sopst_Mat = txtSopstvMat.Text
    End Sub

    Private Sub txtSopstvAdr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSopstvAdr.Validated
        MoiKomintenti.Sopst_Adr = txtSopstvAdr.Text
    End Sub

    Private Sub txtSopstvMesto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSopstvMesto.Validated
        MoiKomintenti.Sopst_Mesto = txtSopstvMesto.Text
    End Sub

    Private Sub txtNivo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstNivo.Validated
        MoiKomintenti.Sifra_Nivo = lstNivo.SelektiranaSifra.Trim
    End Sub

    Private Sub txtKojaSmetka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKojaSmetka.Validated
        MoiKomintenti.KojaSmetka = txtKojaSmetka.Text
    End Sub

    ''' <summary>
    ''' Moves focus to a sensible first field whenever the user switches tabs. A field is picked
    ''' only if it is enabled.
    ''' </summary>
    Private Sub MojTabCel_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MojTabCel.SelectedIndexChanged
        ' Mono raises SelectedIndexChanged already when the first page is added, before its fields are on the form.
        If Not Contains(txtIme) Then Exit Sub
        If MojTabCel.SelectedTab Is MojTabOsnPod Then
            ' On the basic-data tab the name gets focus when it can be edited; otherwise focus
            ' falls back to the code box. If neither is enabled, focus stays where it was.
            If txtIme.Enabled AndAlso Not txtIme.ReadOnly Then
                Me.ActiveControl = txtIme
            ElseIf txtSifra.Enabled Then
                Me.ActiveControl = txtSifra
            End If
        ElseIf MojTabCel.SelectedTab Is MojTabKontakt Then
            ' On the contact tab, bDetaliKup = "D" sends focus to txtSopstvenik, and any other
            ' value sends it to txtTel.
            If bDetaliKup = "D" Then
                If txtSopstvenik.Enabled Then
                    Me.ActiveControl = txtSopstvenik
                End If
            ElseIf txtTel.Enabled Then
                Me.ActiveControl = txtTel
            End If
        ElseIf MojTabCel.SelectedTab Is MojTabVtor Then
            ' On this tab, any RokPlakGot value other than "D" sends focus to txtBrPoseti; "D"
            ' sends it to txtDirDistr.
            If RokPlakGot <> "D" Then
                If txtBrPoseti.Enabled Then
                    Me.ActiveControl = txtBrPoseti
                End If
            ElseIf txtDirDistr.Enabled Then
                Me.ActiveControl = txtDirDistr
            End If
        ElseIf MojTabCel.SelectedTab Is MojTabPodelba Then
            If lstKDrugo1.Enabled Then
                Me.ActiveControl = lstKDrugo1
            End If
        End If

        ' Pole_Enter runs on every tab change that gets past the opening check, even when no
        ' branch moved focus. It is passed Nothing for both sender and e.
        Pole_Enter(Nothing, Nothing)
    End Sub

    Private Sub txtBrPoseti_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrPoseti.Validated
        MoiKomintenti.BrPoseti = Konv.ObjVoInt(txtBrPoseti.Text)
    End Sub

    Private Sub txtDirDistr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDirDistr.Validated
        MoiKomintenti.DirDistr = txtDirDistr.Text
    End Sub

    Private Sub txtZemaOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZemaOd.Validated
        MoiKomintenti.ZemaOd = txtZemaOd.Text
    End Sub

    Private Sub txtKontakt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKontakt.Validated
        MoiKomintenti.Kontakt = txtKontakt.Text
    End Sub

    Private Sub txtZabel_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZabel.Validated
        MoiKomintenti.Zabeleska = txtZabel.Text
    End Sub

    Private Sub txtAktiven_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAktiven.Validated
        MoiKomintenti.Aktiven = txtAktiven.Text
    End Sub

    Private Sub txtBrProdM_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrProdM.Validated
        MoiKomintenti.BrProdM = Konv.ObjVoInt(txtBrProdM.Text)
    End Sub

    Private Sub txtAktBrProdM_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAktBrProdM.Validated
        MoiKomintenti.BrAktProdM = Konv.ObjVoInt(txtAktBrProdM.Text)

    End Sub

    Private Sub txtM2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtM2.Validated
        MoiKomintenti.M2 = Konv.TxtVoInt(txtM2.Text)
    End Sub

    Private Sub txtPriv_Lice_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPriv_Lice.Validated
        MoiKomintenti.Priv_Lice = txtPriv_Lice.Text
    End Sub

    ''' <summary>
    ''' Blanks the 13 description labels beside the list and code fields, so no text from a previous
    ''' record stays on screen.
    ''' </summary>
    Private Sub BrisiLabeli()
        lblImeTipKup.Text = ""
        lblImeReg.Text = ""
        lblImeKDr1.Text = ""
        lblImeKDr2.Text = ""
        lblImeKDr3.Text = ""
        lblImeKDr4.Text = ""
        lblImeKDr5.Text = ""
        lblImeKDr6.Text = ""
        lblImeKDr7.Text = ""
        lblImePatnici.Text = ""
        lblImePatnici2.Text = ""
        lblImeGrad.Text = ""
        lblImeNivo.Text = ""
    End Sub

    Private Sub txtIspZemja_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIspZemja.Validated
        ' The box itself is upper-cased, but it is trimmed only for the stored value. Example: "mk
        ' " shows as "MK " and is stored as "MK".
        txtIspZemja.Text = UCase(txtIspZemja.Text)
        MoiKomintenti.IspZemja = txtIspZemja.Text.Trim
    End Sub

    Private Sub txtDogovorBroj_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDogovorBroj.Validated
        MoiKomintenti.DogovorBroj = txtDogovorBroj.Text.Trim
    End Sub

    Private Sub txtAneks1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAneks1.Validated
        MoiKomintenti.Aneks1 = txtAneks1.Text.Trim
    End Sub

    Private Sub txtAneks2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAneks2.Validated
        MoiKomintenti.Aneks2 = txtAneks2.Text
    End Sub

    Private Sub txtBrIzjava_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrIzjava.Validated
        MoiKomintenti.Brizjava = txtBrIzjava.Text
    End Sub

    Private Sub txtMatBr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMatBr.Validated
        MoiKomintenti.MatBr = txtMatBr.Text
    End Sub

    Private Sub txtMozeIsporaka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMozeIsporaka.Validated
        MoiKomintenti.MozeIsporaka = txtMozeIsporaka.Text
    End Sub

    Private Sub txtGarancija_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGarancija.Validated
        MoiKomintenti.Garancija = txtGarancija.Text
    End Sub

    Private Sub txtIme_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Enter
        ' The check runs only when the code box has been entered and the record was loaded from
        ' the database, not for a new record.
        If txtSifra.VlezeVoKluc AndAlso MoiKomintenti.SostObj = SostDataObj.DefiniranOdBaza Then
            ' The flag is cleared before the question is asked. Entering the name box again does
            ' not ask twice unless the code box sets VlezeVoKluc once more.
            txtSifra.VlezeVoKluc = False
            If bIzmeniMaticPredupredi = "D" Then
                If Not DaliDaProdolziSoIzmMatic() Then
                    ' When the user declines to change an existing record, the current action is
                    ' cancelled through Ponisti_Akc(True), and the handler stops there.
                    Ponisti_Akc(True)
                    Exit Sub
                End If
            End If
        End If
    End Sub

    Private Sub cmdKomStrana_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdKomStrana.Click
        ' Passes txtSifra.Text as both the lower and the upper bound, so the detailed report,
        ' ordered by code, covers only this one customer.
        IzvMatic.PregKomint("E", txtSifra.Text, txtSifra.Text, "", "", "", Podreduvanje.PoSifra, "", KakovReport.Detalen, 0, 0, "", "", "", DaNe.Ne, "", "", "", "", "", "", "", "", "", "", "", "", "", DaNe.Ne, "", "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, "", "", "")
    End Sub

    Private Sub chkForsRabat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkForsRabat.Validated
        ' The checkbox is stored as the text flags "D" and "N", not as a Boolean.
        If Not chkForsRabat.Checked Then
            MoiKomintenti.ForsUces = "N"
        Else
            MoiKomintenti.ForsUces = "D"
        End If
    End Sub

    Private Sub txtPrioritet_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrioritet.Validated
        MoiKomintenti.Prioritet = Konv.TxtVoInt(txtPrioritet.Text)
    End Sub

    Private Sub txtRok_Dobav_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRok_Dobav.Validated
        MoiKomintenti.Rok_Dobav = Konv.ObjVoStr(txtRok_Dobav.Text)
    End Sub

    Private Sub txtGodRabat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGodRabat.Validated
        MoiKomintenti.God_Rabat = Konv.TxtVoDec(txtGodRabat.Text)
    End Sub

    Private Sub txtSpecRabat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSpecRabat.Validated
        MoiKomintenti.Spec_Rabat = Konv.TxtVoDec(txtSpecRabat.Text)
    End Sub

    Private Sub lstKanalProd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKanalProd.Validated
        MoiKomintenti.Sifra_Tip = lstKanalProd.SelektiranaSifra.Trim
    End Sub

    Private Sub lstSifVPJ_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSifVPJ.Validated
        MoiKomintenti.Sifra_VPJ = lstSifVPJ.SelektiranaSifra.Trim
    End Sub

    Private Sub lstKomintPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKomintPat.Validated
        ' Stores the list of checked entries, not a single selected code as the other list
        ' handlers do.
        MoiKomintenti.KomintPat = lstKomintPat.DajListaCekirani
    End Sub

    Private Sub txtSkrOznaka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSkrOznaka.Validated
        MoiKomintenti.SkrOznaka = txtSkrOznaka.Text.Trim
    End Sub

    Private Sub txtMemoKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMemoKup.Validated
        MoiKomintenti.MemoKup = txtMemoKup.Text
    End Sub

    Private Sub txtMemoKup_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMemoKup.Enter
        ' Leaves the caret without a selection on entry, so typing does not replace the whole
        ' memo.
        txtMemoKup.SelectionLength = 0
    End Sub
    ''' <summary>
    ''' Rasiren = True enlarges the memo over the form; False puts it back. Enter and Leave must
    ''' alternate: a False call with no earlier True restores the default, empty Point and Size.
    ''' </summary>
    Private Sub MemoKupLok(ByVal Rasiren As Boolean)
        If Rasiren Then
            ' The current bounds are saved before resizing, and the Leave call restores these
            ' exact values.
            bBeseMemoLok = txtMemoKup.Location
            bBeseMemoSize = txtMemoKup.Size
            ' The enlarged bounds are fixed pixel values, 765 by 385 at (16, 100), and do not
            ' follow the form's size.
            txtMemoKup.Location = New Point(16, 100)
            txtMemoKup.Size = New System.Drawing.Size(765, 385)
            txtMemoKup.BringToFront()
            txtMemoKup.SelectionLength = 0
        Else
            txtMemoKup.Location = bBeseMemoLok
            txtMemoKup.Size = bBeseMemoSize
            txtMemoKup.SendToBack()
        End If
    End Sub
    ''' <summary>
    ''' Both this handler and txtMemoKup_Enter handle txtMemoKup.Enter, and each one clears the
    ''' selection.
    ''' </summary>
    Private Sub MemoKup_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMemoKup.Enter
        MemoKupLok(True)
    End Sub

    Private Sub MemoKup_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMemoKup.Leave
        MemoKupLok(False)
    End Sub

    ''' <summary>
    ''' Clears both the shown picture and the stored bytes, so a later save sees no picture.
    ''' </summary>
    Private Sub CistoBrisiSlika(ByVal sender As System.Object, ByVal e As System.EventArgs)
        pboxSlika.Image = Nothing
        MoiKomintenti.Slika = Nothing
    End Sub

    ''' <summary>
    ''' Lets the user pick an image file, shows it in pboxSlika, and stores its raw bytes in
    ''' MoiKomintenti.Slika. Cancelling the dialog, choosing a missing file or failing to read or
    ''' decode the file all leave both the picture and Slika unchanged.
    ''' </summary>
    Private Sub CistoZemiSlika(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ofdSlika As New OpenFileDialog()
        Try
            ' Setting Filter throws ArgumentException only when the filter string is malformed. If
            ' that happens, the error is shown and the dialog still opens with no filter.
            ofdSlika.Filter = "Image Files(*.jpg, *.jpeg, *.bmp, *.gif, *.png, *.ico)|*.jpg;*.jpeg;*.bmp;*.gif;*.png;*.ico|All files (*.*)|*.*"
        Catch ex As System.ArgumentException
            MsgBox("Argument exception: " & vbCrLf & ex.Message, MsgBoxStyle.Critical)
        End Try
        If ofdSlika.ShowDialog() = DialogResult.OK Then
            Dim imageFile As String = ofdSlika.FileName.Trim
            If System.IO.File.Exists(imageFile) = False Then
                MsgBox("Datotekata ne postoi", MsgBoxStyle.Critical)
            Else
                Try
                    Dim bytes() As Byte
                    Dim inSt As System.IO.FileStream = Nothing
                    inSt = New System.IO.FileStream(imageFile, System.IO.FileMode.Open)
                    Dim infi As New System.IO.FileInfo(imageFile)
                    Dim LenSl As Int64 = infi.Length
                    ' Convert.ToInt32 throws OverflowException for a file longer than
                    ' Int32.MaxValue bytes. The general handler below catches it and shows the
                    ' message.
                    Dim len As Int32 = Convert.ToInt32(LenSl)
                    ' A zero-length file gives an empty array here. Image.FromStream then throws
                    ' ArgumentException, and the general handler reports it.
                    ReDim bytes(len - 1)
                    inSt.Read(bytes, 0, len)
                    inSt.Close()
                    ' Slika is assigned only after FromStream succeeds. A non-image chosen through
                    ' "All files" fails here and leaves the earlier Slika in place.
                    pboxSlika.Image = Image.FromStream(New System.IO.MemoryStream(bytes))
                    ' The file's original bytes are stored, not a re-encoded copy of the decoded
                    ' image.
                    MoiKomintenti.Slika = bytes

                Catch ioException As System.IO.IOException
                    MsgBox("IOException" & vbCrLf & ioException.Message, MsgBoxStyle.Exclamation)
                Catch exc As Exception
                    MsgBox(exc.Message, MsgBoxStyle.Exclamation)
                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Shows MoiKomintenti.Slika in pboxSlika, but only when DigniSlikaDali is True; otherwise the
    ''' picture is cleared. A Nothing Slika also clears the picture.
    ''' </summary>
    Private Sub PodigniSlika()
        If Not MoiKomintenti.DigniSlikaDali Then
            pboxSlika.Image = Nothing
        Else
            Try
                If MoiKomintenti.Slika Is Nothing Then
                    pboxSlika.Image = Nothing
                Else
                    Dim stream As New System.IO.MemoryStream(MoiKomintenti.Slika)
                    ' If the bytes cannot be decoded, FromStream throws before this assignment.
                    ' The previous image stays on screen and the error is shown.
                    pboxSlika.Image = Image.FromStream(stream)
                End If
            Catch ioException As System.IO.IOException
                MsgBox("IOException" & vbCrLf & ioException.Message, MsgBoxStyle.Critical)
            Catch exc As Exception
                MsgBox(exc.Message, MsgBoxStyle.Critical) 'ova treba da stoi zasekogas
            End Try
        End If
    End Sub
End Class
