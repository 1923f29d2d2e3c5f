' Drives the visibility and check state of this form's filter controls as the user edits them,
' with behaviour that varies by the report kind held in sKojTop. Options that must not combine are
' kept apart by handlers that clear a sibling when one is checked. A typed filter and its
' checklist clear each other on Validated. Setting Checked from code raises the target's own
' CheckedChanged and CheckStateChanged handlers when the value actually changes, so one click can
' cascade through several handlers. The KoiPrik string carries the checked lstFirParal positions
' from the tab's Leave event to its Paint event, which checks them again.
Partial Public Class PodgTopLista
    Inherits PodgOpst

    ''' <summary>
    ''' Reads and writes sKojTop, which the handlers compare against the literals "TopVrednost",
    ''' "TopKupuvac", "TopOrgEd" and "ProdPoKup". With any other value, every kind-specific branch
    ''' is skipped and only the shared logic runs.
    ''' </summary>
    Public Property KojTopList() As String
        Get
            KojTopList = sKojTop
        End Get
        Set(ByVal Value As String)
            sKojTop = Value
        End Set
    End Property

    ''' <summary>
    ''' For TopVrednost, ticking brand mode swaps the article options and the salesman list for the
    ''' brand list. For TopKupuvac it clears and hides the salesman list. For every kind, the txtPosr
    ''' filter is hidden while brand mode is on.
    ''' </summary>
    Private Sub chPoBrand_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPoBrand.CheckedChanged
        ' vkl is always True, so each "= vkl" test here and in the later handlers is simply a test
        ' of Checked.
        Dim vkl = True
        If sKojTop = "TopVrednost" Then
            If chPoBrand.Checked = vkl Then
                chSubBrand.Visible = True
                lblSubBrand.Visible = True
                chPakuv.Visible = False
                lblPakuv.Visible = False
                chNabavki.Visible = False
                chPrikProd.Visible = False
                chSoVred.Visible = False
                chPrikRabat.Checked = False
                lstBrand.Decekiraj()
                lstBrand.Visible = True
                lblBrand.Visible = True
                chPoEdMera.Visible = False
                chSiteArt.Checked = False
                chSiteArt.Visible = False
                chSkraten.Checked = False
                chSkraten.Visible = False
                lstPat.Decekiraj()
                lstPat.Visible = False
            Else
                chSubBrand.CheckState = CheckState.Unchecked
                chSubBrand.Visible = False
                lblSubBrand.Visible = False
                chPakuv.Visible = True
                lblPakuv.Visible = True
                chNabavki.Visible = True
                ' chPrikProd is reset to unchecked and shown again only when chNabavki is checked.
                ' This matches chNabavki_CheckStateChanged, which shows chPrikProd only in that
                ' state.
                chPrikProd.CheckState = CheckState.Unchecked
                If chNabavki.CheckState = CheckState.Checked Then
                    chPrikProd.Visible = True
                End If
                chSoVred.Visible = True
                ' Leaving brand mode re-checks chSoVred, so the value column is on by default
                ' again.
                chSoVred.CheckState = CheckState.Checked
                chPrikRabat.Checked = False
                lstBrand.Visible = False
                lblBrand.Visible = False
                chPoEdMera.Visible = True
                chSiteArt.Visible = True
                chSkraten.Visible = True
                lstPat.Visible = True
            End If
        ElseIf sKojTop = "TopKupuvac" Then
            ' For TopKupuvac, brand mode only affects lstPat. Its other controls stay as they are.
            If chPoBrand.Checked = vkl Then
                lstPat.Decekiraj()
                lstPat.Visible = False
            Else
                lstPat.Visible = True
            End If
        End If
        If chPoBrand.Checked = vkl Then
            ' The text is cleared as well as hidden, so no value remains in the hidden box.
            txtPosr.Text = ""
            lblPosr.Visible = False
            txtPosr.Visible = False
            lblImePosr.Visible = False
        Else
            lblPosr.Visible = True
            txtPosr.Visible = True
            lblImePosr.Visible = True
        End If
    End Sub

    Private Sub chPrikProd_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikProd.CheckStateChanged
        ' chSoVred is set to checked before its visibility is decided. Checking chPrikProd
        ' therefore leaves chSoVred checked but hidden. Unchecking chPrikProd shows chSoVred
        ' again, still checked.
        chSoVred.Checked = True
        If chPrikProd.CheckState = CheckState.Checked Then
            chSoVred.Visible = False
        Else
            chSoVred.Visible = True
        End If
    End Sub

    Private Sub txtTipKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipKup.Validated
        If txtTipKup.Text <> "" Then
            lstTipKup.Decekiraj()
        End If
    End Sub

    Private Sub chNabavki_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chNabavki.CheckStateChanged
        ' Every kind except ProdPoKup uses chNabavki to switch between two layouts. ProdPoKup
        ' takes the Else branch below, where the box only chooses which document-type list is
        ' shown.
        If sKojTop <> "ProdPoKup" Then
            If chNabavki.CheckState = CheckState.Checked Then
                chTekZal.CheckState = CheckState.Checked
                chPrikProd.Visible = True
                chPrikProd.CheckState = CheckState.Unchecked
                chPrikDobav.Visible = True
                ' Unchecking chTop10 here raises chTop10_CheckStateChanged. At that point
                ' chNabavki is already checked, so that handler leaves txtPosr hidden.
                chTop10.Checked = False
                chTop10.Visible = False
                If sKojTop = "TopVrednost" Or sKojTop = "TopKupuvac" Then
                    txtPosr.Text = ""
                    lblPosr.Visible = False
                    txtPosr.Visible = False
                    lblImePosr.Visible = False
                ElseIf sKojTop = "TopOrgEd" Then
                    ' optPoOrgEd is selected before its sibling options are hidden, so the only
                    ' visible option is also the chosen one.
                    optPoOrgEd.Checked = True
                    optPoPat.Visible = False
                    optPoGrPat.Visible = False
                    optPoKomint.Visible = False
                    optPoPrevoz.Visible = False
                    optPoProdM.Visible = False
                    chPrikLitri.Checked = False
                    chPrikLitri.Visible = False
                End If
                chSiteArt.Checked = False
                chSiteArt.Visible = False
                chSkraten.Checked = False
                chSkraten.Visible = False
                ' If chPrethBaza was checked, unchecking it runs chPrethBaza_CheckedChanged. That
                ' handler's unchecked branch shows lstFirParal and lblFirParal.
                chPrethBaza.Checked = False
                chPrethBaza.Visible = False
                lstFirParal.Decekiraj()
                lblFirParal.Visible = False
                lstFirParal.Visible = False
            Else
                chPrikProd.Visible = False
                chPrikDobav.CheckState = CheckState.Unchecked
                chPrikDobav.Visible = False
                chTekZal.CheckState = CheckState.Unchecked
                ' chTop10 is reset to unchecked before being shown, so the top-N mode always
                ' starts off after leaving purchase mode.
                chTop10.Checked = False
                chTop10.Visible = True
                ' Only TopVrednost and TopKupuvac get txtPosr, chPrethBaza and lstFirParal back
                ' here. TopOrgEd restores just the options named in its own branch.
                If sKojTop = "TopVrednost" OrElse sKojTop = "TopKupuvac" Then
                    lblPosr.Visible = True
                    txtPosr.Visible = True
                    lblImePosr.Visible = True
                    chPrethBaza.Visible = True
                    lblFirParal.Visible = True
                    lstFirParal.Visible = True
                    chPrikLitri.Visible = True
                ElseIf sKojTop = "TopOrgEd" Then
                    optPoPat.Visible = True
                    optPoGrPat.Visible = True
                    optPoKomint.Visible = True
                    optPoPrevoz.Visible = True
                    optPoProdM.Visible = True
                    chPrikLitri.Visible = True
                End If
                chSiteArt.Visible = True
                chSkraten.Visible = True
            End If
        Else
            ' For ProdPoKup, lstTipDokNab is shown when chNabavki is checked and lstTipDokProd
            ' otherwise, so exactly one document-type list is visible.
            lblTipDokProd.Visible = Not chNabavki.Checked
            lstTipDokProd.Visible = Not chNabavki.Checked
            lblTipDokNab.Visible = chNabavki.Checked
            lstTipDokNab.Visible = chNabavki.Checked
        End If
        ' ova e napraveno poradi fakt deka cekiranjeto ja gubi vrednosta na kontrolite, a go pravi toa tuka zatoa sto funkcijata vo modulot ja gubi podesenosta za chPrikBarKod dokolku toa go napravi prethodnata linija koda
        If sKojTop = "TopVrednost" Then
            chPrikBarKod.Visible = Not chNabavki.Checked
        End If
        ' For TopOrgEd, the lstTipDokKalo list is visible only in sales mode. Decekiraj is called
        ' on it on every change of chNabavki, whichever way it goes.
        If sKojTop = "TopOrgEd" Then
            lstTipDokKalo.Decekiraj()
            lblTipDokKalo.Visible = Not chNabavki.Checked
            lstTipDokKalo.Visible = Not chNabavki.Checked
        End If
    End Sub

    ''' <summary>
    ''' bBeseKom holds the last code whose objects were loaded, so validating the same code again
    ''' keeps the list and skips the reload. An empty code clears the list and bBeseKom.
    ''' </summary>
    Private Sub txtSifraOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraOd.Validated
        Dim novaSif As String = txtSifraOd.Text
        If bBeseKom = novaSif Then
            Exit Sub
        End If
        lstObj.BrisiCelaLista()
        bBeseKom = ""
        If novaSif = "" Then
        Else
            ' A new starting code also becomes the end code, making the range a single code. For
            ' example, typing 1234 sets txtSifraDo to 1234.
            txtSifraDo.Text = novaSif
            UnvKomObj.KomObjZemi(novaSif, lstObj)
            ' bBeseKom is set only after KomObjZemi returns. If that call throws, bBeseKom stays
            ' empty and the next validation tries the load again.
            bBeseKom = txtSifraOd.Text
        End If
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' txtOrgEd and txtGOrgEd are alternative filters. Filling one copies its value into its TZ
        ' twin and clears the other pair. For example, entering 05 in txtOrgEd sets txtTZOrgEd to
        ' 05 and empties txtGOrgEd and txtTZGOrgEd.
        If txtOrgEd.Text <> "" Then
            txtTZOrgEd.Text = txtOrgEd.Text
            lstOrgEd.Decekiraj()
            txtGOrgEd.Text = ""
            txtTZGOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text <> "" Then
            txtTZGOrgEd.Text = txtGOrgEd.Text
            lstOrgEd.Decekiraj()
            txtOrgEd.Text = ""
            txtTZOrgEd.Text = ""
        End If
    End Sub

    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        Dim vkl = True
        ' When DaliECekirano is true, both typed org-unit filters are cleared, so the list and the
        ' text boxes are never both in effect.
        If lstOrgEd.DaliECekirano = vkl Then
            txtOrgEd.Text = ""
            txtGOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtTZOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTZOrgEd.Validated
        ' The two TZ boxes exclude each other in the same way as txtOrgEd and txtGOrgEd.
        If txtTZOrgEd.Text <> "" Then
            txtTZGOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtTZGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTZGOrgEd.Validated
        If txtTZGOrgEd.Text <> "" Then
            txtTZOrgEd.Text = ""
        End If
    End Sub

    Private Sub chPrikRabat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikRabat.Validated
        Dim vkl = True
        ' This runs when focus leaves the box, not on each click. Checking it forces optBezRab and
        ' hides the price group. Unchecking it shows the group with optSoDDV selected, so any
        ' earlier price choice is not kept.
        If chPrikRabat.Checked = vkl Then
            optBezRab.Checked = True
            grboxKoiCeni.Visible = False
        Else
            grboxKoiCeni.Visible = True
            optSoDDV.Checked = True
        End If
    End Sub

    Private Sub chPrikRabat_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikRabat.CheckStateChanged
        Dim vkl = True
        If chPrikRabat.Checked = vkl Then
            ' Each of these assignments raises the target's own handler when the value changes.
            ' For example, unchecking chNabavki runs chNabavki_CheckStateChanged, which restores
            ' the non-purchase layout.
            chPoBrand.Checked = False
            chNabavki.Checked = False
            chNabavki.Visible = False
            chSiteArt.Checked = False
            chSiteArt.Visible = False
            chSkraten.Checked = False
            chSkraten.Visible = False
        Else
            chNabavki.Visible = True
            chSiteArt.Visible = True
            chSkraten.Visible = True
        End If
    End Sub

    Private Sub chStandKol_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chStandKol.Validated
        Dim vkl = True
        ' chStandKol and chPrikRazlCena exclude each other only while chSoPodgr, chSoBrendovi or
        ' chSoAPod4 is checked. Otherwise both may stay checked. The rule is applied on Validated.
        If chStandKol.Checked = vkl Then
            If chSoPodgr.Checked = vkl OrElse chSoBrendovi.Checked = vkl OrElse chSoAPod4.Checked = vkl Then
                chPrikRazlCena.Checked = False
            End If
        End If
    End Sub

    Private Sub chPrikRazlCena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikRazlCena.Validated
        Dim vkl = True
        If chPrikRazlCena.Checked = vkl Then
            If chSoPodgr.Checked = vkl OrElse chSoBrendovi.Checked = vkl OrElse chSoAPod4.Checked = vkl Then
                chStandKol.Checked = False
            End If
        End If
    End Sub

    Private Sub chSoProsek_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chSoProsek.CheckedChanged
        Dim vkl = True
        If chSoProsek.Checked = vkl Then
            ' Unchecking the partner raises its handler, but that handler acts only when its box
            ' is checked, so the two handlers never call each other back and forth.
            chProcZast.Checked = False
        End If
    End Sub

    Private Sub chProcZast_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chProcZast.CheckedChanged
        Dim vkl = True
        If chProcZast.Checked = vkl Then
            chSoProsek.Checked = False
        End If
    End Sub

    Private Sub chTop10_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chTop10.CheckStateChanged
        Dim vkl = True
        ' Top-N mode shows its two groups and hides and clears the txtPosr filter.
        If chTop10.Checked = vkl Then
            grboxTopOrgEd.Visible = True
            grboxKolVredn.Visible = True
            txtPosr.Text = ""
            lblPosr.Visible = False
            txtPosr.Visible = False
            lblImePosr.Visible = False
        Else
            grboxTopOrgEd.Visible = False
            grboxKolVredn.Visible = False
            ' On leaving top-N mode, txtPosr comes back only if chNabavki is not checked. This
            ' matches chNabavki_CheckStateChanged, which hides txtPosr in purchase mode for
            ' TopVrednost and TopKupuvac.
            If chNabavki.Checked = False Then
                lblPosr.Visible = True
                txtPosr.Visible = True
                lblImePosr.Visible = True
            End If
        End If
    End Sub

    Private Sub txtBrandOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrandOd.Validated
        ' A typed brand and lstBrand are treated as alternative filters. Entering text calls
        ' Decekiraj on the list.
        If txtBrandOd.Text <> "" Then
            lstBrand.Decekiraj()
        End If
    End Sub

    Private Sub chSoPodgr_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chSoPodgr.CheckedChanged
        Dim vkl = True
        ' chSoPodgr, chSoBrendovi and chSoAPod4 form one exclusive group. Checking any of them
        ' unchecks the other two, and all three share chPocnuvaSo and txtKolkuMesta.
        If chSoPodgr.Checked = vkl Then
            chPocnuvaSo.Visible = True
            txtKolkuMesta.Visible = True
            lblKolkuMesta.Visible = True
            lblOpisKolkuMesta.Visible = True
            chSoBrendovi.Checked = False
            chSoAPod4.Checked = False
        Else
            chPocnuvaSo.Checked = False
            ' "6" is the value txtKolkuMesta returns to whenever a box of the group is unchecked.
            txtKolkuMesta.Text = "6"
            chPocnuvaSo.Visible = False
            txtKolkuMesta.Visible = False
            lblKolkuMesta.Visible = False
            lblOpisKolkuMesta.Visible = False
        End If
    End Sub

    Private Sub chSoBrendovi_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chSoBrendovi.CheckedChanged
        Dim vkl = True
        If chSoBrendovi.Checked = vkl Then
            chPocnuvaSo.Visible = True
            txtKolkuMesta.Visible = True
            lblKolkuMesta.Visible = True
            lblOpisKolkuMesta.Visible = True
            chSoPodgr.Checked = False
            chSoAPod4.Checked = False
        Else
            chPocnuvaSo.Checked = False
            txtKolkuMesta.Text = "6"
            chPocnuvaSo.Visible = False
            txtKolkuMesta.Visible = False
            lblKolkuMesta.Visible = False
            lblOpisKolkuMesta.Visible = False
        End If
    End Sub

    Private Sub chSoApod4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chSoAPod4.CheckedChanged
        Dim vkl = True
        If chSoAPod4.Checked = vkl Then
            chPocnuvaSo.Visible = True
            txtKolkuMesta.Visible = True
            lblKolkuMesta.Visible = True
            lblOpisKolkuMesta.Visible = True
            chSoPodgr.Checked = False
            chSoBrendovi.Checked = False
        Else
            chPocnuvaSo.Checked = False
            txtKolkuMesta.Text = "6"
            chPocnuvaSo.Visible = False
            txtKolkuMesta.Visible = False
            lblKolkuMesta.Visible = False
            lblOpisKolkuMesta.Visible = False
        End If
    End Sub

    Private Sub txtPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPodg.Validated
        If txtPodg.Text <> "" Then
            ' A code shorter than six characters checks chPocnuvaSo when PocnuvaSo is "D". For
            ' example, "123" has length 3, so the box is checked, while "123456" leaves it
            ' unchanged.
            If (Len(txtPodg.Text) < 6) AndAlso (PocnuvaSo = "D") Then
                chPocnuvaSo.Checked = True
            End If
            lstPodg.Decekiraj()
        End If
    End Sub

    Private Sub txtOd_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        ' Editing either date unchecks chSite.
        chSite.Checked = False
    End Sub

    Private Sub txtDo_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    Private Sub chPrikRazlCena_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPrikRazlCena.CheckedChanged
        Dim vkl = True
        ' The two price options for the difference column are shown only for TopKupuvac and
        ' TopVrednost, and only while chPrikRazlCena is checked.
        If sKojTop = "TopKupuvac" OrElse sKojTop = "TopVrednost" Then
            If chPrikRazlCena.Checked = vkl Then
                optNabavna.Visible = True
                optProdazna.Visible = True
            Else
                optNabavna.Visible = False
                optProdazna.Visible = False
            End If

        End If
        If sKojTop = "TopVrednost" Then
            ' For TopVrednost, chPrikBarKod is cleared and hidden by chPrikRazlCena, by chStandKol
            ' and by chNabavki. Each of these handlers sets chPrikBarKod.Visible from its own box
            ' only.
            If chPrikRazlCena.Checked = vkl Then
                chPrikBarKod.Checked = False
            End If
            chPrikBarKod.Visible = Not chPrikRazlCena.Checked
        End If
    End Sub


    Private Sub chPoMes_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPoMes.CheckedChanged
        Dim vkl = True
        If sKojTop = "TopKupuvac" Then
            ' chPrikKolic follows chPoMes only for TopKupuvac. For other kinds, its visibility is
            ' left unchanged.
            If chPoMes.Checked = vkl Then
                chPrikKolic.Visible = True
            Else
                chPrikKolic.Visible = False
            End If
        End If

    End Sub

    Private Sub chPoGodini_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPoGodini.CheckedChanged
        Dim vkl = True
        If chPoGodini.Checked = vkl Then
            chPoMes.Visible = True
        Else
            ' Unchecking chPoMes raises chPoMes_CheckedChanged. For TopKupuvac, that handler hides
            ' chPrikKolic.
            chPoMes.Checked = False
            chPoMes.Visible = False
        End If
    End Sub

    Private Sub chPrikKolic_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPrikKolic.CheckedChanged
        Dim vkl = True
        ' For ProdPoKup, chPrikKolic and chPrikBKolic exclude each other. Clearing the partner
        ' runs a handler that does nothing when its box is unchecked.
        If sKojTop = "ProdPoKup" Then
            If chPrikKolic.Checked = vkl Then
                chPrikBKolic.Checked = False
            End If
        End If
    End Sub

    Private Sub chPrikBKolic_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPrikBKolic.CheckedChanged
        Dim vkl = True
        If sKojTop = "ProdPoKup" Then
            If chPrikBKolic.Checked = vkl Then
                chPrikKolic.Checked = False
            End If
        End If
    End Sub


    Private Sub txtGr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGr.Validated
        ' As with the other text and list pairs, typing a group calls Decekiraj on lstGrupa, and
        ' lstGrupa_Validated clears txtGr when the list reports a check.
        If txtGr.Text <> "" Then
            lstGrupa.Decekiraj()
        End If
    End Sub

    Private Sub lstGrupa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstGrupa.Validated
        Dim vkl = True
        If lstGrupa.DaliECekirano = vkl Then
            txtGr.Text = ""
        End If
    End Sub

    Private Sub lstPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPodg.Validated
        Dim vkl = True
        If lstPodg.DaliECekirano = vkl Then
            txtPodg.Text = ""
        End If
    End Sub

    Private Sub txtPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPat.Validated
        If txtPat.Text <> "" Then
            ' txtPat and txtGrPat exclude each other, and both exclude lstPat.
            lstPat.Decekiraj()
            txtGrPat.Text = ""
        End If
        ' SetirajBezPromet runs on every validation of txtPat, including when the box is empty.
        SetirajBezPromet()
    End Sub

    Private Sub lstPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPat.Validated
        Dim vkl = True
        If lstPat.DaliECekirano = vkl Then
            txtPat.Text = ""
            txtGrPat.Text = ""
        End If
    End Sub

    Private Sub txtGrPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrPat.Validated
        If txtGrPat.Text <> "" Then
            lstPat.Decekiraj()
            txtPat.Text = ""
        End If
    End Sub

    Private Sub txtPod1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod1.Validated
        ' Each txtPodN box controls the visibility of the chKPodN box with the same number through
        ' Proveri.
        Proveri(txtPod1, chKPod1)
    End Sub

    Private Sub txtPod2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod2.Validated
        Proveri(txtPod2, chKPod2)
    End Sub

    Private Sub txtPod3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod3.Validated
        Proveri(txtPod3, chKPod3)
    End Sub

    Private Sub txtPod4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod4.Validated
        Proveri(txtPod4, chKPod4)
    End Sub

    Private Sub txtPod5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod5.Validated
        Proveri(txtPod5, chKPod5)
    End Sub

    Private Sub txtPod6_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod6.Validated
        Proveri(txtPod6, chKPod6)
    End Sub

    Private Sub txtPod7_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod7.Validated
        Proveri(txtPod7, chKPod7)
    End Sub

    ''' <summary>
    ''' The text is trimmed before testing, so a box holding only spaces counts as empty. Its
    ''' checkbox is then unchecked and hidden. Any other text makes the checkbox visible and leaves
    ''' its check state unchanged.
    ''' </summary>
    Private Function Proveri(ByVal txt As System.Windows.Forms.TextBox, ByVal ch As OpstCheckBox) As String
        If txt.Text.Trim <> "" Then
            ch.Visible = True
        Else
            ch.CheckState = CheckState.Unchecked
            ch.Visible = False
        End If
    End Function

    Private Sub MojTabParalBaza_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MojTabParalBaza.Leave
        Dim kraj As Integer = lstFirParal.KolkuImaCekirani
        ' KoiPrik is reset first, so with nothing checked it stays empty and the Paint handler
        ' restores nothing.
        KoiPrik = ""
        ' Calling DajCekirani2Bazi only when at least one item is checked keeps its Mid$ call from
        ' receiving a length of -1.
        If kraj > 0 Then
            KoiPrik = Konv.ObjVoStr(DajCekirani2Bazi(lstFirParal))
        End If
    End Sub

    ''' <summary>
    ''' Walks every item. For each checked item, it selects the item and appends lst.SelectedIndex
    ''' followed by a comma. The final Mid$ drops the trailing comma. For example, appended values 0
    ''' and 2 give "0,2," and return "0,2". The items it visits stay selected afterwards.
    ''' </summary>
    Private Shared Function DajCekirani2Bazi(ByVal lst As OpstChkListBox) As String
        Dim vkl As Boolean = True
        Dim ista As Integer = 0
        Dim kraj As Integer = lst.Items.Count - 1
        Dim Pom As String = ""
        Dim itt As Integer
        For itt = ista To kraj
            If lst.GetItemChecked(itt) = vkl Then
                lst.SetSelected(itt, True)
                Pom = Pom & Convert.ToString(lst.SelectedIndex) & ","
            End If
        Next
        DajCekirani2Bazi = Mid$(Pom, 1, Len(Pom) - 1)
    End Function

    Private Sub MojTabParalBaza_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MojTabParalBaza.Paint
        ' This runs on every repaint of the tab, not only once. While lstFirParal is visible, each
        ' index in KoiPrik is converted with Konv.ObjVoInt and checked. For example, "0,2" checks
        ' items 0 and 2.
        If KoiPrik.Trim <> "" AndAlso lstFirParal.Visible Then
            Dim mv() As String = Split(KoiPrik, ",")
            Dim itt, kraj As Integer
            kraj = UBound(mv)
            For itt = 0 To kraj
                lstFirParal.SetItemChecked(Konv.ObjVoInt(mv(itt)), True)
            Next
        End If

    End Sub

    Private Sub MojTabVtorDesno_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MojTabVtorDesno.Paint


        ' Calls CekirajPoZapameteno on lstOrgEd and lstGradovi on every paint. lstTipKup gets the
        ' same call only for TopVrednost and TopKupuvac.
        lstOrgEd.CekirajPoZapameteno()
        lstGradovi.CekirajPoZapameteno()
        If sKojTop = "TopVrednost" OrElse sKojTop = "TopKupuvac" Then
            lstTipKup.CekirajPoZapameteno()
        End If
    End Sub

    Private Sub chPrethBaza_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPrethBaza.CheckedChanged
        Dim vkl = True
        ' chPrethBaza and lstFirParal exclude each other. Checking this box calls Decekiraj on the
        ' list and hides it, and lstFirParal_Validated hides this box when the list reports a
        ' check.
        If chPrethBaza.Checked = vkl Then
            lstFirParal.Decekiraj()
            lblFirParal.Visible = False
            lstFirParal.Visible = False
        Else
            lblFirParal.Visible = True
            lstFirParal.Visible = True
        End If
    End Sub

    Private Sub lstFirParal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstFirParal.Validated
        Dim vkl = True
        If lstFirParal.DaliECekirano = vkl Then
            chPrethBaza.Checked = False
            chPrethBaza.Visible = False
        Else
            chPrethBaza.Visible = True
        End If
    End Sub

    Private Sub optPod4PatBrArt_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPod4PatBrArt.CheckedChanged
        Dim vkl As Boolean = True
        ' While this option is selected, chPoPatGrPat is checked and hidden, so its value is
        ' fixed. When the option is deselected, chPoPatGrPat becomes visible again but stays
        ' checked.
        chPoPatGrPat.Checked = optPod4PatBrArt.Checked
        chPoPatGrPat.Visible = Not optPod4PatBrArt.Checked
        grboxTopPoMes.Visible = Not optPod4PatBrArt.Checked
        If optPod4PatBrArt.Checked = vkl Then
            chPoBrendRov.Visible = True
            chPoPatRov.Visible = True
        Else
            chPoBrendRov.Checked = False
            chPoBrendRov.Visible = False
            chPoPatRov.Checked = False
            chPoPatRov.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Works like optPod4PatBrArt_CheckedChanged, and also hides grboxKupObj and grboxKojPeriod. It
    ''' also sets the optULT caption from the resTek resource "m-vredprod" or "p-prik_ul" and clears
    ''' and hides chDajFinOdobr while the option is selected.
    ''' </summary>
    Private Sub optPod4Datum_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPod4Datum.CheckedChanged
        Dim vkl As Boolean = True
        chPoPatGrPat.Checked = optPod4Datum.Checked
        chPoPatGrPat.Visible = Not optPod4Datum.Checked
        grboxTopPoMes.Visible = Not optPod4Datum.Checked
        grboxKupObj.Visible = Not optPod4Datum.Checked
        grboxKojPeriod.Visible = Not optPod4Datum.Checked
        If optPod4Datum.Checked = vkl Then
            Me.optULT.Text = resTek.GetString("m-vredprod")
            Me.chDajFinOdobr.Checked = False
            Me.chDajFinOdobr.Visible = False
        Else
            Me.chDajFinOdobr.Visible = True
            Me.optULT.Text = resTek.GetString("p-prik_ul")
        End If
        If optPod4Datum.Checked = vkl Then
            chPoBrendRov.Visible = True
            chPoPatRov.Visible = True
        Else
            chPoBrendRov.Checked = False
            chPoBrendRov.Visible = False
            chPoPatRov.Checked = False
            chPoPatRov.Visible = False
        End If
    End Sub

    Private Sub chStandKol_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chStandKol.CheckedChanged
        ' Applies only to TopVrednost. It sets chPrikBarKod's visibility from chStandKol alone, in
        ' the same way as the chPrikRazlCena and chNabavki handlers.
        If sKojTop = "TopVrednost" Then
            If chStandKol.Checked = True Then
                chPrikBarKod.Checked = False
            End If
            chPrikBarKod.Visible = Not chStandKol.Checked
        End If
    End Sub

	Private Sub chkBezPromet_CheckedChanged(sender As Object, e As EventArgs) Handles chkBezPromet.CheckedChanged
		' Checking chkBezPromet selects btnEkran. Unchecking it leaves btnEkran as it is.
		If (chkBezPromet.Checked) Then
			btnEkran.Checked = True
		End If
	End Sub
End Class
