' Event handlers and helpers for a report-filter form that show, hide, check and clear filter
' controls as the user switches report modes. Three modes reshape the layout in much the same way:
' reporting on a date (chNaDatum), choosing parallel databases (lstFirParal) and a serial-number
' card view (chKarticki). Each mode's branches also read txtGOrgEd, the TekZalPrikProd and
' TekZalTovList flags and sKojIzv, so the final layout depends on the order in which controls
' change. Several pairs of controls are kept mutually exclusive by handlers that clear the other
' side. The checked parallel-database indexes are saved into KoiPrik as a comma list when their
' tab is left and re-applied on paint, and further helpers build comma-joined codes, output column
' names, left-menu keys and privilege filters.
Partial Public Class PodgZalPoOE
    Inherits WTrgP.PodgOpst

    ''' <summary>
    ''' Checked switches to date mode: the date is shown, the org-unit list is hidden, the
    ''' single-price group replaces the multi-price group, lists are refilled with PopolniListi and
    ''' grouping is reset to optPoNisto. Unchecked reverses this, with the branch on txtGOrgEd
    ''' choosing which price group comes back.
    ''' </summary>
    Private Sub chNaDatum_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chNaDatum.CheckStateChanged

        If chNaDatum.CheckState = CheckState.Checked Then
            txtDatum.Visible = True
            lblDatum.Visible = True
            lstOrgEd.Visible = False
            lblLstOE.Visible = False
            chPrikVredn.Visible = True
            grboxKoiCeni.Visible = False
            grboxKojaCena.Visible = True
            chStavki.Text = resTek.GetStrRob("p-zb_orged")
            PopolniListi()
            optPoNisto.Checked = True
            grboxOpt.Visible = False
            chGroupArt.Visible = True

            ' The prefix filter is unchecked and its length reset to "6" before it is hidden, the
            ' same reset chKarticki_CheckStateChanged does; with a parallel database checked these
            ' controls are left as they were.
            If (Not lstFirParal.DaliECekirano) Then
                chPocnuvaSo.Checked = False
                txtKolkuMesta.Text = "6"
                chPocnuvaSo.Visible = False
                txtKolkuMesta.Visible = False
                lblKolkuMesta.Visible = False
                lblOpisKolkuMesta.Visible = False
            End If
            chCrossTab.Checked = False
            chCrossTab.Visible = False
            chAltSifra.Checked = False
            chAltSifra.Visible = False
            lblTraOd.Visible = False
            txtTraOd.Visible = False
            txtTraDo.Visible = False

            chSite.Visible = False
            lblKto.Visible = True
            txtKto.Visible = True
            lblImeKto.Visible = True

            ' When the "D" flags are on, product display and the goods list are unchecked here;
            ' chTovList_CheckedChanged also refuses a check while chNaDatum is checked.
            If TekZalPrikProd = "D" Then
                chPrikProd.Checked = False
                grboxProd.Visible = False
            End If

            If TekZalTovList = "D" Then
                chTovList.Checked = False
            End If
        Else
            txtDatum.Visible = False
            lblDatum.Visible = False
            ' chGroupArt stays visible if a parallel database is checked, because
            ' lstFirParal_Validated shows it in that case.
            If Not lstFirParal.DaliECekirano Then
                chGroupArt.Visible = False
            End If
            chPocnuvaSo.Visible = True
            txtKolkuMesta.Visible = True
            lblKolkuMesta.Visible = True
            lblOpisKolkuMesta.Visible = True
            lstOrgEd.Visible = True
            lblLstOE.Visible = True
            ' A non-empty group org unit brings back the multi-price group and the crosstab
            ' option. An empty one restores the single-price group, refills through PopolniListi1
            ' and clears the crosstab; the options group returns only when no parallel database is
            ' checked.
            If txtGOrgEd.Text <> "" Then
                grboxKoiCeni.Visible = True
                grboxKojaCena.Visible = False
                chCrossTab.Visible = True
                If TekZalPrikProd = "D" Then
                    grboxProd.Visible = True
                End If
            Else
                grboxKoiCeni.Visible = False
                grboxKojaCena.Visible = True
                If (Not lstFirParal.DaliECekirano) Then
                    grboxOpt.Visible = True
                End If
                PopolniListi1()
                chCrossTab.Checked = False
                chCrossTab.Visible = False
            End If
            chStavki.Text = resTek.GetStrRob("p-stavki")
            chAltSifra.Visible = True
            ' The transfer-date range and chSite are offered only for one particular KojaFirma
            ' value.
            If KojaFirma = "VIOLA" Then
                lblTraOd.Visible = True
                txtTraOd.Visible = True
                txtTraDo.Visible = True
                chSite.Visible = True
            End If

            ' The account filter exists only in date mode, so its text is emptied as well as
            ' hidden.
            txtKto.Text = ""
            lblKto.Visible = False
            txtKto.Visible = False
            lblImeKto.Visible = False

        End If

    End Sub

    ''' <summary>
    ''' Handles both purchase-price radios and runs on check and on uncheck, clearing chRazbij
    ''' either way.
    ''' </summary>
    Private Sub rbNabCena_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbNabCena.CheckedChanged, optgNabCena.CheckedChanged

        chRazbij.Checked = False

    End Sub

    ''' <summary>
    ''' Checking any parallel database gives a layout much like date mode and also hides rbPoslNab;
    ''' chSkraten is offered only when btnEkran is checked. Otherwise the org-unit layout comes
    ''' back.
    ''' </summary>
    Private Sub lstFirParal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstFirParal.Validated

        Const c1 = True

        If lstFirParal.DaliECekirano = c1 Then
            chGroupArt.Visible = True
            lstOrgEd.Visible = False
            lblLstOE.Visible = False
            chPrikVredn.Visible = True
            grboxKoiCeni.Visible = False
            grboxKojaCena.Visible = True
            chStavki.Text = resTek.GetStrRob("p-zb_orged")
            PopolniListi()
            optPoNisto.Checked = True
            grboxOpt.Visible = False
            rbPoslNab.Visible = False
            chGroupArt.Visible = True

            If btnEkran.Checked = c1 Then
                chSkraten.Visible = True
            End If

        Else
            chGroupArt.Visible = False

            chPocnuvaSo.Visible = True
            txtKolkuMesta.Visible = True
            lblKolkuMesta.Visible = True
            lblOpisKolkuMesta.Visible = True

            lstOrgEd.Visible = True
            lblLstOE.Visible = True
            rbPoslNab.Visible = True
            If txtGOrgEd.Text <> "" Then
                grboxKoiCeni.Visible = True
                ' For the "Cenovnik" report the single-price group stays visible next to the
                ' multi-price group.
                If sKojIzv <> "Cenovnik" Then
                    grboxKojaCena.Visible = False
                Else
                    grboxKojaCena.Visible = True

                End If
            Else
                grboxKoiCeni.Visible = False
                grboxKojaCena.Visible = True
                grboxOpt.Visible = True
                PopolniListi1()
            End If
            chStavki.Text = resTek.GetStrRob("p-stavki")
            ' chSkraten is unchecked before hiding so no hidden value stays set.
            chSkraten.Checked = False
            chSkraten.Visible = False
        End If

    End Sub

    Private Sub chKarticki_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chKarticki.CheckStateChanged

        ' Card mode is allowed only when TekParam.SerBrDali or SerBrIzv is "D"; otherwise the
        ' check is undone. That raises this handler again, and the current call then also takes
        ' the Else branch, because CheckState is now Unchecked.
        If TekParam.SerBrDali <> "D" Then
            If SerBrIzv <> "D" Then
                chKarticki.Checked = False
            End If
        End If

        If chKarticki.CheckState = CheckState.Checked Then

            ' Clearing chNaDatum fires its own handler, which changes some of the visibility set
            ' below, so it is cleared first.
            chNaDatum.Checked = False

            txtDatum.Visible = True
            lblDatum.Visible = True

            chGroupArt.Visible = False

            chPocnuvaSo.Checked = False
            txtKolkuMesta.Text = "6"
            chPocnuvaSo.Visible = False
            txtKolkuMesta.Visible = False
            lblKolkuMesta.Visible = False
            lblOpisKolkuMesta.Visible = False

            lstOrgEd.Visible = False
            lblLstOE.Visible = False
            chPrikVredn.Visible = True
            grboxKoiCeni.Visible = False
            grboxKojaCena.Visible = True
            chStavki.Text = resTek.GetStrRob("p-stavki")
            PopolniListi()
            optPoNisto.Checked = True
            grboxOpt.Visible = False

            ' Card mode shows the serial-number range and hides the weight, packing, unit and
            ' value options that do not apply to it.
            lblSerBr.Visible = True
            lblSerBrDo.Visible = True
            txtSerBrOd.Visible = True
            txtSerBrDo.Visible = True

            chUL.Visible = False
            chPrikTezina.Visible = False
            chPrikPakuv.Visible = False
            chPoEdMera.Visible = False
            chPrikVredn.Visible = False
            chRazbij.Visible = False
        Else
            txtDatum.Visible = False
            lblDatum.Visible = False
            ' Unlike the date-mode handler, chGroupArt is shown here whether or not parallel
            ' databases are checked.
            chGroupArt.Visible = True

            chPocnuvaSo.Visible = True
            txtKolkuMesta.Visible = True
            lblKolkuMesta.Visible = True
            lblOpisKolkuMesta.Visible = True

            lstOrgEd.Visible = True
            lblLstOE.Visible = True
            If txtGOrgEd.Text <> "" Then
                grboxKoiCeni.Visible = True
                grboxKojaCena.Visible = False
            Else
                grboxKoiCeni.Visible = False
                grboxKojaCena.Visible = True
                grboxOpt.Visible = True
                PopolniListi1()
            End If
            lblSerBr.Visible = False
            lblSerBrDo.Visible = False
            txtSerBrOd.Visible = False
            txtSerBrDo.Visible = False
            chUL.Visible = True
            chPrikTezina.Visible = True
            chPrikPakuv.Visible = True
            chPoEdMera.Visible = True
            chPrikVredn.Visible = True
            chRazbij.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' chLok is offered only when txtLok has non-blank text, and it is unchecked when hidden so it
    ''' cannot apply without a location.
    ''' </summary>
    Private Sub txtLok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLok.Validated

        If txtLok.Text.Trim <> "" Then
            chLok.Visible = True
        Else
            chLok.Visible = False
            chLok.Checked = False
        End If

    End Sub


    ''' <summary>
    ''' The org-unit list and the single and group org-unit text boxes exclude each other: checking
    ''' any list item empties both texts and refills the lists, offers the crosstab and clears the
    ''' goods list. With nothing checked, the crosstab is cleared and the single-price group comes
    ''' back.
    ''' </summary>
    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated

        Const c1 = True
        If lstOrgEd.DaliECekirano = c1 Then
            txtOrgEd.Text = ""
            txtGOrgEd.Text = ""
            PopolniListi()
            grboxKoiCeni.Visible = True
            grboxKojaCena.Visible = False
            optPoNisto.Checked = True
            grboxOpt.Visible = False
            chCrossTab.Visible = True
            If TekZalTovList = "D" Then
                chTovList.Checked = False
            End If
        Else
            chCrossTab.Checked = False
            chCrossTab.Visible = False
            grboxKoiCeni.Visible = False
            grboxKojaCena.Visible = True
        End If
        ' The chStavki caption follows date mode, whichever branch ran above.
        If chNaDatum.Checked = False Then
            chStavki.Text = resTek.GetStrRob("p-stavki")
        Else
            chStavki.Text = resTek.GetStrRob("p-zb_orged")
        End If

    End Sub

    Private Sub txtPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPodg.Validated

        ' A non-blank code shorter than six characters turns the prefix match on when PocnuvaSo is
        ' "D"; for example "12" (length 2) checks it, while "123456" leaves it as it is. The
        ' handler never unchecks it.
        If (txtPodg.Text.Trim <> "") AndAlso (Len(txtPodg.Text.Trim) < 6) Then
            If PocnuvaSo = "D" Then
                chPocnuvaSo.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' chRazbij and chSiteArt exclude each other. chRazbij also empties txtDivizija and makes it
    ''' read-only, and unchecking makes it editable again.
    ''' </summary>
    Private Sub chRazbij_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chRazbij.CheckedChanged
        Const c1 = True
        If chRazbij.Checked = c1 Then
            chSiteArt.Checked = False
            txtDivizija.Text = ""
            txtDivizija.ReadOnly = True
        Else
            txtDivizija.ReadOnly = False
        End If
    End Sub

    Private Sub chSiteArt_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chSiteArt.CheckedChanged
        Const c1 = True
        If chSiteArt.Checked = c1 Then
            chRazbij.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' The crosstab swaps the normal display group for the crosstab one and hides the options
    ''' group; unchecking restores both.
    ''' </summary>
    Private Sub chCrossTab_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chCrossTab.CheckedChanged
        Const c1 = True
        If chCrossTab.Checked = c1 Then
            grboxPrikazi.Visible = False
            grboxPrikVoCross.Visible = True
            grboxOpt.Visible = False
        Else
            grboxPrikazi.Visible = True
            grboxPrikVoCross.Visible = False
            grboxOpt.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Changing either transfer date clears chSite, so the explicit range takes effect in place of
    ''' the "all" option.
    ''' </summary>
    Private Sub txtTraOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTraOd.ValueChanged
        chSite.Checked = False
    End Sub

    Private Sub txtTraDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTraDo.ValueChanged
        chSite.Checked = False
    End Sub

    ''' <summary>
    ''' chNaBaranDatum clears location, UL and weight display; unchecking it restores nothing.
    ''' </summary>
    Private Sub chNaBaranDatum_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chNaBaranDatum.CheckedChanged

        If chNaBaranDatum.Checked = True Then
            chPrikLok.Checked = False
            chUL.Checked = False
            chPrikTezina.Checked = False
        End If
    End Sub


    ''' <summary>
    ''' A negative rate is replaced with "1"; for example "-2" becomes "1", while zero and positive
    ''' values are kept.
    ''' </summary>
    Private Sub txtKurs_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKurs.Validated
        Dim vKurs As Decimal
        vKurs = Konv.ObjVoDec(txtKurs.Text)

        If vKurs < 0 Then
            txtKurs.Text = "1"

        End If

    End Sub

    ''' <summary>
    ''' KoiPrik is rebuilt on every leave: empty when nothing is checked, else the checked indexes
    ''' as produced by DajCekirani2Bazi. MojTabParalBaza_Paint reads it back.
    ''' </summary>
    Private Sub MojTabParalBaza_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MojTabParalBaza.Leave
        Dim iKolku As Int32
        iKolku = lstFirParal.KolkuImaCekirani
        KoiPrik = ""


        ' DajCekirani2Bazi removes the last character, so it is called only when at least one item
        ' is checked.
        If iKolku > 0 Then

            KoiPrik = Konv.ObjVoStr(DajCekirani2Bazi(lstFirParal))
        End If


    End Sub
    ''' <summary>
    ''' Each checked item is selected and the list's SelectedIndex is appended with a trailing
    ''' comma, then the final character is cut off; with items 1 and 3 checked, "1,3," becomes
    ''' "1,3". It changes the list's selection as a side effect, and it needs at least one checked
    ''' item.
    ''' </summary>
    Private Shared Function DajCekirani2Bazi(ByVal lst As OpstChkListBox) As String
        Const c1 = True
        Dim i As Integer
        Dim vTekst As String = ""

        For i = 0 To lst.Items.Count - 1
            If lst.GetItemChecked(i) = c1 Then
                lst.SetSelected(i, True)
                vTekst = vTekst & Convert.ToString(lst.SelectedIndex) & ","
            End If
        Next
        vTekst = Mid(vTekst, 1, Len(vTekst) - 1)
        Return vTekst
    End Function

    ''' <summary>
    ''' Each paint re-checks every index listed in KoiPrik; for "1,3", Split gives two parts, UBound
    ''' is 1 and items 1 and 3 are checked. It only checks items and never unchecks them.
    ''' </summary>
    Private Sub MojTabParalBaza_Paint(ByVal sender As Object, _
                                       ByVal e As System.Windows.Forms.PaintEventArgs) Handles MojTabParalBaza.Paint

        Dim aString() As String
        Dim i, iMaxi As Integer

        If (KoiPrik.Trim <> "") Then
            aString = Split(KoiPrik, ",")
            iMaxi = UBound(aString)

            For i = 0 To iMaxi
                lstFirParal.SetItemChecked(Konv.ObjVoInt(aString(i)), True)
            Next

        End If
    End Sub

    ''' <summary>
    ''' The brand text and the brand list exclude each other: non-empty text unchecks the whole
    ''' list, and checking any list item empties the text.
    ''' </summary>
    Private Sub txtBrandOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrandOd.Validated

        If txtBrandOd.Text <> "" Then
            lstBrand.Decekiraj()
        End If

    End Sub

    Private Sub lstBrand_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstBrand.Validated
        Const c1 = True
        If lstBrand.DaliECekirano = c1 Then
            txtBrandOd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Each filter box is given its privilege name first, because RazresiPrivil then receives the
    ''' whole form (Me) together with AktMoznost. Several date boxes share Datum_Od.
    ''' </summary>
    Private Sub PostaviPrivFilt()
        txtDrugo1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt1
        txtDrugo2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt2
        txtDrugo3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt3
        txtDrugo4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt4
        txtDrugo5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt5

        txtPod1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup1
        txtPod2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup2
        txtPod3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup3
        txtPod4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup4
        txtPod5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup5

        txtKom.PrivFiltIme = PrivFilt.IminjaPrivil.Kto

        txtDatum.PrivFiltIme = PrivFilt.IminjaPrivil.Datum_Od
        txtTraOd.PrivFiltIme = PrivFilt.IminjaPrivil.Datum_Od
        txtProdOd.PrivFiltIme = PrivFilt.IminjaPrivil.Datum_Od

        txtIzlistanOd.PrivFiltIme = PrivFilt.IminjaPrivil.Datum_Od
        cPrivFilt = New PrivFilt
        cPrivFilt.RazresiPrivil(Me, AktMoznost)

    End Sub

    ''' <summary>
    ''' Changing either product date clears chSiteProd, in the same way the transfer dates clear
    ''' chSite.
    ''' </summary>
    Private Sub txtProdOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProdOd.ValueChanged, txtProdDo.ValueChanged

        chSiteProd.Checked = False

    End Sub

    ''' <summary>
    ''' The handlers compare this value with "Cenovnik" to change price-group visibility and
    ''' grouping choices.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value

        End Set
    End Property

    Public Property SM_SM() As Boolean
        Get
            Return bSM_SM
        End Get
        Set(ByVal Value As Boolean)
            bSM_SM = Value
        End Set
    End Property

    Public Property SM_NAB() As Boolean
        Get
            Return bSM_NAB
        End Get
        Set(ByVal Value As Boolean)
            bSM_NAB = Value
        End Set
    End Property
    ''' <summary>
    ''' Eleven resource keys at indexes 0 to 10, with index 0 an empty string.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim aMenuLevo(10) As String
        aMenuLevo(0) = ""
        aMenuLevo(1) = "a-pregorg"
        aMenuLevo(2) = "a-pregart"
        aMenuLevo(3) = "a-kartart"
        aMenuLevo(4) = "a-pregtipdok"
        aMenuLevo(5) = "a-analmatdok"
        aMenuLevo(6) = "a-ispfakt"
        aMenuLevo(7) = "a-kalk"
        aMenuLevo(8) = "h-F8p"
        aMenuLevo(9) = "h-F11"
        aMenuLevo(10) = "h-F12"
        Return aMenuLevo
    End Function

    ''' <summary>
    ''' Joins up to four supplier codes with commas and skips blank ones; " A ", "", "B", "" gives
    ''' "A,B".
    ''' </summary>
    Private Function OdrediDobav() As String
        Dim vDobav As String

        vDobav = ""
        DodajDob(vDobav, txtKom.Text)
        DodajDob(vDobav, txtKom2.Text)
        DodajDob(vDobav, txtKom3.Text)
        DodajDob(vDobav, txtKom4.Text)
        Return vDobav
    End Function


    ''' <summary>
    ''' A comma is added only when the accumulator already holds text, so the result never has a
    ''' leading or doubled comma; the new value is trimmed first.
    ''' </summary>
    Private Shared Sub DodajDob(ByRef wDobav As String, ByVal w1Dob As String)

        Const c1 = ","
        w1Dob = w1Dob.Trim
        If w1Dob <> "" Then
            If wDobav <> "" Then
                wDobav = wDobav + c1
            End If
            wDobav = wDobav + w1Dob
        End If
    End Sub

    ''' <summary>
    ''' When TekZalTovList is "D", the goods list cannot stay checked in date mode, with a group org
    ''' unit, or with any org-unit list item checked.
    ''' </summary>
    Private Sub chTovList_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chTovList.CheckedChanged
        Const c1 = True
        If TekZalTovList = "D" Then
            If chNaDatum.Checked = c1 Or txtGOrgEd.Text <> "" OrElse lstOrgEd.DaliECekirano = c1 Then
                chTovList.Checked = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles both language radios. Cover text and cover printing are offered for optMak, or for
    ''' optEng when TekstKorCen is set, and only when no org-unit filter is active; choosing them
    ''' also resets grouping to optPoNisto.
    ''' </summary>
    Private Sub optMak_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optMak.CheckedChanged, optEng.CheckedChanged
        Const c1 = True
        If optMak.Checked = c1 OrElse (optEng.Checked = c1 AndAlso TekstKorCen <> "") Then
            optPoNisto.Checked = True
            If txtGOrgEd.Text = "" AndAlso lstOrgEd.DaliECekirano = False Then
                txtTekstGore.Visible = True
                chPecKorica.Visible = True
            Else
                txtTekstGore.Visible = False
                chPecKorica.Visible = False
            End If
        Else
            txtTekstGore.Visible = False
            chPecKorica.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' In the "Cenovnik" report, choosing any grouping option forces optStand.
    ''' </summary>
    Private Sub optPoKomint_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPoKomint.CheckedChanged, optPoTarifa.CheckedChanged, optPoBrand.CheckedChanged, _
                optPoGrupa.CheckedChanged, _
                optPoPodgrupa.CheckedChanged
        Const c1 = True

        If sKojIzv = "Cenovnik" Then
            If optPoKomint.Checked = c1 OrElse optPoTarifa.Checked = c1 _
                OrElse optPoBrand.Checked = c1 OrElse optPoGrupa.Checked = c1 OrElse optPoPodgrupa.Checked = c1 _
                Then
                optStand.Checked = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Allocates 101 slots, then adds a fixed first entry, one name column (Alt_Ime first, then
    ''' Alt_Ime2, else ImeArt), one code column, and a price and value pair for the first checked
    ''' price radio. For example, alternate code plus rbCenaSpe gives 5 entries. At least three
    ''' entries are always added, so the final trim to iKolku entries is always valid.
    ''' </summary>
    Private Sub OdrOpcKoloni(ByRef acOpcKoloni As String())
        Dim iKolku As Int32
        ReDim acOpcKoloni(100)
        iKolku = 0

        Dodaj_1_Kolona("qwe123xy", acOpcKoloni, iKolku)


        If chkAltIme.Checked Then
            Dodaj_1_Kolona("Alt_Ime", acOpcKoloni, iKolku)
        Else
            If chkAltIme2.Checked Then
                Dodaj_1_Kolona("Alt_Ime2", acOpcKoloni, iKolku)
            Else
                Dodaj_1_Kolona("ImeArt", acOpcKoloni, iKolku)
            End If
        End If

        If chkAltSifra.Checked Then
            Dodaj_1_Kolona("Alt_Sifra", acOpcKoloni, iKolku)
        Else
            Dodaj_1_Kolona("Sifra_Art", acOpcKoloni, iKolku)
        End If

        If rbFakturna.Checked = True Then
            Dodaj_1_Kolona("Fakturna", acOpcKoloni, iKolku)
            Dodaj_1_Kolona("VrFakturna", acOpcKoloni, iKolku)
        Else
            If rbCenaSpe.Checked = True Then
                Dodaj_1_Kolona("SpeCena", acOpcKoloni, iKolku)
                Dodaj_1_Kolona("VrSpeCena", acOpcKoloni, iKolku)
            Else
                If rbCenaNsl1.Checked = True Then
                    Dodaj_1_Kolona("DogCena", acOpcKoloni, iKolku)
                    Dodaj_1_Kolona("VrDogCena", acOpcKoloni, iKolku)
                Else
                    If rbCenaNsl2.Checked = True Then
                        Dodaj_1_Kolona("MalCena", acOpcKoloni, iKolku)
                        Dodaj_1_Kolona("VrMalCena", acOpcKoloni, iKolku)
                    Else
                        If rbCenaNsl3.Checked = True Then
                            Dodaj_1_Kolona("GotCena", acOpcKoloni, iKolku)
                            Dodaj_1_Kolona("VrGotCena", acOpcKoloni, iKolku)
                        End If
                    End If
                End If
            End If
        End If


        ReDim Preserve acOpcKoloni(iKolku - 1)

    End Sub
    ''' <summary>
    ''' Writes at index wKolku and then advances it; the caller's array must already have room, as
    ''' OdrOpcKoloni provides.
    ''' </summary>
    Private Sub Dodaj_1_Kolona(ByVal wImeKolona As String, ByRef acOpcKoloni As String(), ByRef wKolku As Int32)
        acOpcKoloni(wKolku) = wImeKolona
        wKolku = wKolku + 1
    End Sub


    ''' <summary>
    ''' The two alternate-name options exclude each other, matching the order of preference in
    ''' OdrOpcKoloni; each handler clears only the other box.
    ''' </summary>
    Private Sub chkAltIme_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAltIme.CheckedChanged
        If chkAltIme.Checked = True Then
            chkAltIme2.Checked = False
        End If

    End Sub

    Private Sub chkAltIme2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAltIme2.CheckedChanged
        If chkAltIme2.Checked = True Then
            chkAltIme.Checked = False
        End If

    End Sub
End Class
