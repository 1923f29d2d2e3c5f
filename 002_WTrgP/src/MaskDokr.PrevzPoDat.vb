' Fills the current new document's item list from other sources: documents picked by date range
' and type codes, a separate date-only path, or items found by a stored procedure up to a money
' amount. Each public entry point checks the document state, collects criteria from a modal
' dialog, fills an item array, assigns it to MojDokr.Stavki and then loads it into MatStavki.
' Between filling and loading, PrevzPoDat runs a fixed sequence of price, tax-flag and date
' adjustments chosen by TekParam settings. The rest of the file holds helpers for resizing the
' free-text boxes, discount exclusion by document type, the delete-permission check and building a
' type-code list.
Imports System.Data.SqlClient

Partial Public Class MaskDokr
    Inherits MaskOpst

    ''' <summary>
    ''' DaliMater picks the criteria dialog, and OdDrugaBaza is only passed on to ZemiPoDat. Every
    ''' Exit Sub before the ZemiPoDat call leaves MojDokr.Stavki untouched.
    ''' </summary>
    Public Sub PrevzPoDat(ByVal DaliMater As Boolean, ByVal OdDrugaBaza As Boolean)

        ' Only a document that is neither loaded from the database nor undefined may be filled, so
        ' existing stored documents are never overwritten here.
        If MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
            Msg.Por("prevznovdok")
            Exit Sub
        ElseIf MojDokr.SostObj = SostDataObj.Nedefiniran Then
            Msg.Por("prvozapnovdok")
            Exit Sub
        End If
        ' When Sifra_Za is "3", a recipient unit must be entered before items are fetched, because
        ' later steps use it (for example PrimaSpecPopust and the prefilled org unit).
        If MojDokr.Sifra_Za = "3" AndAlso MojDokr.Sifra_prim.Trim = "" Then
            Msg.Por("vnorgedprima")
            Exit Sub
        End If
        ' With PrevzPecat set to "D", the date-only path in PrevzOdPecat replaces everything
        ' below, but only after a customer code is present.
        If PrevzPecat = "D" Then
            If MojDokr.Sifra_Kup.Trim = "" Then
                Msg.Por("nevnkup")
                Exit Sub
            End If
            PrevzOdPecat()
            Exit Sub
        End If

        Dim DaliFormStanje, BrDokOd, BrDokDo, wSifraArt, wSifraGr, wSifPodgr As String
        Dim DatOdDo, DatIspOdDo As Date
        Dim wTipDok, wTipDok2, wTipDok3, wTipDok4, wOE, wRedosled As String
        Dim wSifraKup As String
        Dim MatStavNiza2() As Stavr
        Dim wRabat As Decimal
        Dim DaliStavkiBezCena As Boolean
        Dim Sizvesti As String

        ' Read once and passed both to the criteria dialog and to ZemiPoDat, so both see the same
        ' setting.
        Sizvesti = TekParam.ZemiStr("NorrelorPoDatRabat")

        Dim DaliIspOdDo As Boolean = False
        Dim PredvidenaCeNivoStavki As Boolean = False


        ' Three dialog paths. Only the DaliMater path sets the document-number range, article,
        ' group, subgroup, discount and the DaliIspOdDo flag. The group path sets only wOE and
        ' wTipDok, so every other criterion reaches ZemiPoDat as Nothing, a zero date or zero.
        If DaliMater Then
            Dim PodDatForm As NorrelorPoDat

            Dim DaliVnesDat As Boolean = False
            If TekParam.ZemiStr("NorrelorPoDatVnes").Trim = "D" Then
                DaliVnesDat = True
            End If
            PodDatForm = New NorrelorPoDat("a-qwe", Sizvesti, DaliVnesDat)
            PodDatForm.txtTipDok.Text = TekParam.ZemiStr("def_podat_tipd1")
            PodDatForm.txtTipDok2.Text = TekParam.ZemiStr("def_podat_tipd2")
            PodDatForm.txtTipDok3.Text = TekParam.ZemiStr("def_podat_tipd3")
            PodDatForm.txtTipDok4.Text = TekParam.ZemiStr("def_podat_tipd4")
            ' When OstvarProdVoMagCena is "D", the org unit defaults to the recipient typed on
            ' this form rather than to the def_podat_org parameter.
            If OstvarProdVoMagCena = "D" Then
                PodDatForm.txtOrgEd.Text = Me.txtSifra_prim.Text
            Else
                PodDatForm.txtOrgEd.Text = TekParam.ZemiStr("def_podat_org")
            End If
            PodDatForm.txtDatumOd.Value = Date.Today
            PodDatForm.txtDatumDo.Value = Date.Today
            PodDatForm.txtPodred.Text = "I"
            PodDatForm.ShowDialog()
            wTipDok = PodDatForm.txtTipDok.Text
            wTipDok2 = PodDatForm.txtTipDok2.Text
            wTipDok3 = PodDatForm.txtTipDok3.Text
            wTipDok4 = PodDatForm.txtTipDok4.Text
            wOE = PodDatForm.txtOrgEd.Text
            ' The dialog's start date goes into DatIspOdDo and its end date into DatOdDo. They are
            ' passed to ZemiPoDat in that order.
            DatIspOdDo = PodDatForm.txtDatumOd.Value
            DatOdDo = PodDatForm.txtDatumDo.Value
            wRedosled = PodDatForm.txtPodred.Text
            wSifraKup = PodDatForm.txtSifraKup.Text
            BrDokOd = PodDatForm.txtBrDokOd.Text
            BrDokDo = PodDatForm.txtBrDokDo.Text
            ' A typed "0" is treated the same as an empty bound, so "0" to "0" means no
            ' document-number limit.
            If BrDokOd = "0" Then BrDokOd = ""
            If BrDokDo = "0" Then BrDokDo = ""
            wSifraArt = PodDatForm.txtSifraPrev.Text
            wSifPodgr = PodDatForm.txtSifPodgr.Text
            wSifraGr = PodDatForm.txtSifraGr.Text
            wRabat = Konv.ObjVoDec(PodDatForm.txtRabat.Text)
            DaliIspOdDo = PodDatForm.chkPoDatVnes.Checked

            ' All fields are read before the Izbra check, but a cancelled dialog still ends the
            ' method before anything is fetched.
            If PodDatForm.Izbra = False Then
                Msg.Por("neizbra")
                Exit Sub
            End If

        ElseIf PrevzNarZalGrp = "D" Then
            Dim PodNaredForm As New NorrelorNarZalGrp("a-qwe")
            PodNaredForm.txtSifOE.Text = Me.txtSifra_prim.Text
            PodNaredForm.txtSifGrNar.Text = ""
            PodNaredForm.ShowDialog()
            wOE = PodNaredForm.txtSifOE.Text
            wTipDok = PodNaredForm.txtSifGrNar.Text
            ' The org unit must parse to a positive integer. Blank or non-numeric text gives a
            ' value of zero or less and is rejected like a cancel.
            If Not PodNaredForm.Izbra OrElse Konv.TxtVoInt(wOE) <= 0 Then
                Msg.Por("neizbra")
                Exit Sub
            End If

        Else
            Dim PodNaredForm As New NorrelorPoDatNar("a-qwe", False)
            PodNaredForm.txtTipDok.Text = TekParam.ZemiStr("def_podat_tipd1")
            PodNaredForm.txtTipDok2.Text = TekParam.ZemiStr("def_podat_tipd2")
            PodNaredForm.txtTipDok3.Text = TekParam.ZemiStr("def_podat_tipd3")
            PodNaredForm.txtTipDok4.Text = TekParam.ZemiStr("def_podat_tipd4")
            PodNaredForm.txtOrgEd.Text = TekParam.ZemiStr("def_podat_org")
            PodNaredForm.txtDatumOd.Value = Date.Today
            PodNaredForm.txtDatumDo.Value = Date.Today
            PodNaredForm.txtPodred.Text = "I"
            PodNaredForm.ShowDialog()
            wTipDok = PodNaredForm.txtTipDok.Text
            wTipDok2 = PodNaredForm.txtTipDok2.Text
            wTipDok3 = PodNaredForm.txtTipDok3.Text
            wTipDok4 = PodNaredForm.txtTipDok4.Text
            wOE = PodNaredForm.txtOrgEd.Text
            DatIspOdDo = PodNaredForm.txtDatumOd.Value
            DatOdDo = PodNaredForm.txtDatumDo.Value
            wRedosled = PodNaredForm.txtPodred.Text
            wSifraKup = PodNaredForm.txtSifraKup.Text
            If Not PodNaredForm.Izbra Then
                Msg.Por("neizbra")
                Exit Sub
            End If
        End If

        ' On every path wTipDok must parse to a positive integer. In the group path this is the
        ' group code from the dialog.
        If Konv.TxtVoInt(wTipDok) <= 0 Then
            Msg.Por("nesifdok")
            Exit Sub
        End If

        DaliFormStanje = TekParam.ZemiStr("OENabCIzlPoDat")
        DaliStavkiBezCena = False

        ' OENabCIzlPoDat is a comma list matched exactly against the document's Sifra_oe, with no
        ' trimming. For example, "01,05" with Sifra_oe "05" sets DaliStavkiBezCena, while "01, 05"
        ' would not match.
        If Not DaliFormStanje = "" Then
            Dim ArrDaliFormStanje As String()
            ArrDaliFormStanje = DaliFormStanje.Split(","c)
            If Not Array.IndexOf(ArrDaliFormStanje, MojDokr.Sifra_oe) < 0 Then
                DaliStavkiBezCena = True
            End If
        End If

        ' The item array left in MatStavNiza2 after this call becomes the document's items. The
        ' adjustments below work on MatStavki, and the final load brings the document's items back
        ' into it.
        ZemiPoDat(DaliMater, MojDokr, MatStavNiza2, wOE, wTipDok, wTipDok2, DatIspOdDo, DatOdDo, wRedosled, _
                       wTipDok3, wTipDok4, wSifraKup, BrDokOd, BrDokDo, wSifraArt, Sizvesti, wRabat, OdDrugaBaza, _
                       wSifPodgr, wSifraGr, DaliStavkiBezCena, DaliIspOdDo)
        MojDokr.Stavki = MatStavNiza2

        If MojDokr.Sifra_Za = "3" AndAlso MojDokr.PrimaSpecPopust > 0 Then

            'Sredi Cena koga e regulirana marza na dokument (specijalen atribut)
            If GledajPopustMar = "D" Then
                MatStavki.SrediSpecCeni(MojDokr.PrimaSpecPopust)
            End If

        End If

        'Ako se bara da se prezemaat artikli so ucest (nabavki i prodazba)
        If TekParam.ZemiStr("art_uces_prevz_podat") = "D" Then
            MatStavki.SrediArtUces()
        End If

        ' Unless prevz_orig_usldok_podat is "D", at most one of the three price sources below
        ' applies, tested in this order. Whichever runs sets PredvidenaCeNivoStavki, and that
        ' later skips the tax-checkbox sync from the source documents.
        If TekParam.ZemiStr("prevz_orig_usldok_podat") <> "D" Then

            If MatStavki.PredvidenaCena > 0 OrElse MatStavki.PredvidenaCenaM > 0 Then
                MatStavki.SrediPredvCeni()
                PredvidenaCeNivoStavki = True
            ElseIf MojDokr.Sifra_Za = "3" AndAlso MaskDokrStavki.TrebaPredlSpecDok(MojDokr) Then
                MatStavki.SrediFixCeniTX("", False)
                PredvidenaCeNivoStavki = True
            ElseIf MojDokr.Sifra_Za = "3" AndAlso TekParam.PrevzFixcMal > 0 Then
                MatStavki.StaviFixCenOdKata(TekParam.PrevzFixcMal)
                ' Fixed catalogue prices are taken to include tax, so both tax checkboxes are
                ' forced on to match them.
                Me.chkSoDanok.Checked = True
                Me.chkMagSoDanok.Checked = True
                PredvidenaCeNivoStavki = True
            End If


        End If

        'Planska cena samo za 2-primka
        If MojDokr.VleciPlanskaC = "D" AndAlso MojDokr.Sifra_Za = "2" Then
            Dim PrimDokSoDan, PrimDokMagSoDan As String
            PrimDokSoDan = "D"
            PrimDokMagSoDan = "D"
            If Not Me.chkSoDanok.Checked Then PrimDokSoDan = "N"
            If Not Me.chkMagSoDanok.Checked Then PrimDokMagSoDan = "N"
            MatStavki.StaviPlanskiCeni(PrimDokSoDan, PrimDokMagSoDan)
        End If


        ' Document-currency pricing applies only when the document asks for it, no fixed
        ' conditional prices exist, and the form is not in the FraMarza = "D" mode for Sifra_Za
        ' "1".
        If MojDokr.DokCenaDevTipD = "D" Then
            If FraMarza <> "D" OrElse MojDokr.Sifra_Za <> "1" Then
                If Not UslCeniFixIma Then
                    Dim CenOs As Integer = 0
                    OdrTekOpcijaCena(CenOs)
                    PostaviVoMatstavki(CenOs, False)
                    If MojDokr.Sifra_Za = "1" Then
                        MatStavki.PostaviCena(CenOs)
                    End If
                End If
            End If
        End If

        ' When averaging is enabled and SpakProsCeni returns False, the document is left with no
        ' items. The later load then shows an empty list.
        If TekParam.ZemiStr("prevz_podat_pros") = "D" Then
            If Not MatStavki.SpakProsCeni(OstvarProdVoMagCenaFors) Then
                MojDokr.Stavki = Nothing
            End If
        Else
            MatStavki.SpakIstiCeni()
        End If

        ' Incoming documents (VlIzl "V") take priority. They use the org unit from
        ' vleci_dokcena_podat_org, while a "3" document uses its own Sifra_oe. The tax flag
        ' follows the document checkbox only.
        If MojDokr.VlIzl = "V" AndAlso TekParam.ZemiStr("vleci_dokcena_podat_vlez") = "D" Then
            Dim PrimDokSoDan As String
            PrimDokSoDan = "D"
            If Not Me.chkSoDanok.Checked Then PrimDokSoDan = "N"
            MatStavki.StaviKatCeniVoDokCena(TekParam.ZemiStr("vleci_dokcena_podat_org"), PrimDokSoDan)
        ElseIf MojDokr.Sifra_Za = "3" AndAlso TekParam.ZemiStr("vleci_dokcena_podat_pren") = "D" Then
            Dim PrimDokSoDan As String
            PrimDokSoDan = "D"
            If Not Me.chkSoDanok.Checked Then PrimDokSoDan = "N"
            MatStavki.StaviKatCeniVoDokCena(MojDokr.Sifra_oe, PrimDokSoDan)
        End If
        ' The order matters for incoming documents. Warehouse prices are first copied into the
        ' document price, and then catalogue purchase prices overwrite the warehouse price.
        ' Outgoing documents also get the catalogue purchase price as the document price.
        If DaliStavkiBezCena Then
            If MojDokr.VlIzl = "V" Then MatStavki.StaviMagCeniVoDok()
            MatStavki.StaviKatNabCeniVoMagCenaFlex()
            If MojDokr.VlIzl = "I" Then MatStavki.StaviKatNabCeniVoDokCenaFlex()
        End If

        ' This reduces to: the OENabCIzlPoDat list is non-empty and contains this unit. One day
        ' count is then used, for both dates on outgoing documents and only for the second date on
        ' incoming ones. Otherwise two separate counts apply, and the call is skipped when both
        ' are zero.
        If Not DaliFormStanje = "" AndAlso Not DaliStavkiBezCena = False Then
            Dim PristigDenovi As Integer
            PristigDenovi = TekParam.ZemiInt("prevz_dat_zgol_c_dok1")
            If MojDokr.VlIzl = "I" AndAlso PristigDenovi <> 0 Then
                MatStavki.SrediZgolDat(PristigDenovi, PristigDenovi, True)
            ElseIf MojDokr.VlIzl = "V" AndAlso PristigDenovi <> 0 Then
                MatStavki.SrediZgolDat(0, PristigDenovi, True)
            End If
        Else
            Dim IsporDenovi As Integer
            IsporDenovi = TekParam.ZemiInt("prevz_dat_zgol_c_dok")
            Dim ProdDenovi As Integer
            ProdDenovi = TekParam.ZemiInt("prevz_dat_zgol_c_mag")
            If IsporDenovi <> 0 OrElse ProdDenovi <> 0 Then
                MatStavki.SrediZgolDat(IsporDenovi, ProdDenovi, False)
            End If
        End If


        ' The tax checkboxes are synced from the source documents only if no predicted or fixed
        ' price step has already set them.
        If Not PredvidenaCeNivoStavki Then
            VidiCheckSoDanokOrigDan("D", MojDokr)
        End If

        ' This closing sequence is shared with PrevzOdPecat and PrevzSoKompenz: reset the grid,
        ' load the document's items, and apply fixed prices when ForsBTekC is "D" and a
        ' fixed-price option is active.
        MatStavki.StavkiOdPocetok()
        MatStavki.ZemiStavkiOdObj(MojDokr)

        If TekParam.ForsBTekC = "D" AndAlso TekOpcijaFixCena > 0 Then
            FiksniCeniResi(TekOpcijaFixCena)
        End If

        ' Focus returns to the document date field after items are loaded or cleared.
        Me.ActiveControl = txtDatum_dok

    End Sub

    'Koga PrevzPecat = "D"
    Private Sub PrevzOdPecat()

        Dim DaliFormStanje As Boolean
        Dim MatStavNiza2() As Stavr
        Dim PrevzDatFrom, PrevzDatUnt As Date

        ' DaliFormStanje is never set to True here, so the tax-checkbox sync always runs on this
        ' path.
        DaliFormStanje = False

        Dim PodDatForm As NorrelorDatOdDo

        PodDatForm = New NorrelorDatOdDo("a-qwe")

        PodDatForm.txtDatumOd.Value = bPoslDatOd
        PodDatForm.txtDatumDo.Value = bPoslDatDo

        PodDatForm.ShowDialog()

        PrevzDatFrom = PodDatForm.txtDatumOd.Value
        PrevzDatUnt = PodDatForm.txtDatumDo.Value
        bPoslDatOd = PrevzDatFrom
        bPoslDatDo = PrevzDatUnt

        If PodDatForm.Izbra = False Then
            Msg.Por("neizbra")
            Exit Sub
        End If

        ' The date range is the only criterion. Items left in MatStavNiza2 become the document's
        ' items with no price adjustments before loading.
        ZemiCistoOdPecat(MojDokr, MatStavNiza2, PrevzDatFrom, PrevzDatUnt)
        MojDokr.Stavki = MatStavNiza2
        If Not DaliFormStanje Then
            VidiCheckSoDanokOrigDan("D", MojDokr)
        End If
        MatStavki.StavkiOdPocetok()
        MatStavki.ZemiStavkiOdObj(MojDokr)
        If TekParam.ForsBTekC = "D" AndAlso TekOpcijaFixCena > 0 Then
            FiksniCeniResi(TekOpcijaFixCena)
        End If

        Me.ActiveControl = txtDatum_dok

    End Sub


    ''' <summary>
    ''' Works only for a new "3" document whose recipient differs from its own org unit, with both
    ''' compared after trimming. The opc_alt_f4 parameter chooses the source. With "M", a dialog for
    ''' org unit, type and dates feeds ZemiOrgTipDat. Any other value opens an amount dialog that
    ''' feeds ZemiSoKompenz, and the parameter value itself is passed on as its pricing mode.
    ''' </summary>
    Public Sub PrevzSoKompenz()
        Dim OpcDod As String
        Dim MojKomp As NorrelorSoKompenz
        Dim MojOrganTipDat As NorrelorOrgTipDat

        Dim wIznosDo As Decimal
        Dim wSifraArt, wOE As String

        Dim SiteStavki() As Stavr

        If MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
            Msg.Por("prevznovdok")
            Exit Sub
        ElseIf MojDokr.SostObj = SostDataObj.Nedefiniran Then
            Msg.Por("prvozapnovdok")
            Exit Sub
        ElseIf MojDokr.Sifra_Za <> "3" Then
            Msg.Por("dokpren")
            Exit Sub
        End If
        If MojDokr.Sifra_prim.Trim = "" Then
            Msg.Por("vnorgedprima")
            Exit Sub
        End If
        If MojDokr.Sifra_prim.Trim = MojDokr.Sifra_oe.Trim Then
            Msg.Por("orgedisti")
            Exit Sub
        End If
        OpcDod = TekParam.ZemiStr("opc_alt_f4")
        If OpcDod = "M" Then
            MojOrganTipDat = New NorrelorOrgTipDat("a-qwe")
            MojOrganTipDat.txtSifOe.Text = Me.txtSifra_prim.Text
            MojOrganTipDat.txtDatOd.Value = Date.Today
            MojOrganTipDat.txtDatDo.Value = Date.Today
            MojOrganTipDat.ShowDialog()
            wOE = MojOrganTipDat.txtSifOe.Text
            Dim wTipDok As String
            wTipDok = MojOrganTipDat.txtSifDok.Text
            Dim wDatOd, wDatDo As Date
            wDatOd = MojOrganTipDat.txtDatOd.Value
            wDatDo = MojOrganTipDat.txtDatDo.Value
            ' A blank org unit or type code counts as a cancel, even if the dialog was confirmed.
            If Not MojOrganTipDat.Izbra OrElse wOE = "" OrElse wTipDok = "" Then
                Msg.Por("neizbra")
                Exit Sub
            End If
            ZemiOrgTipDat(MojDokr, SiteStavki, wOE, wTipDok, wDatOd, wDatDo)
        Else
            MojKomp = New NorrelorSoKompenz("a-qwe")
            MojKomp.txtIznosDo.Text = ""
            MojKomp.txtSifraArt.Text = ""
            MojKomp.ShowDialog()
            Dim wPrestojuvanje As Decimal
            wSifraArt = MojKomp.txtSifraArt.Text
            wPrestojuvanje = Konv.TxtVoDec(MojKomp.txtIznosDo.Text)
            ' The amount must be positive. Blank or non-numeric input converts to zero or less and
            ' is rejected.
            If Not MojKomp.Izbra OrElse wPrestojuvanje <= 0 Then
                Msg.Por("neizbra")
                Exit Sub
            End If
            wIznosDo = wPrestojuvanje
            ' The stored procedure is filtered by this document's own sender and recipient units,
            ' not by values from the dialog. The typed article code is passed as the starting
            ' article.
            ZemiSoKompenz(MojDokr, SiteStavki, wIznosDo, wSifraArt, Me.MojDokr.Sifra_oe.Trim, Me.MojDokr.Sifra_prim.Trim, OpcDod)
        End If
        MojDokr.Stavki = SiteStavki
        MatStavki.StavkiOdPocetok()
        MatStavki.ZemiStavkiOdObj(MojDokr)
        If TekParam.ForsBTekC = "D" AndAlso TekOpcijaFixCena > 0 Then
            FiksniCeniResi(TekOpcijaFixCena)
        End If

        Me.ActiveControl = txtDatum_dok

    End Sub


    ''' <summary>
    ''' Entering a free-text box expands it and leaving shrinks it. The three Rasiren flags record
    ''' the current state of each box.
    ''' </summary>
    Private Sub SlobTekst_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Enter
        SlobTekstLok(True)
    End Sub

    Private Sub SlobTekstG_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekstG.Enter
        SlobTekstLokG(True)
    End Sub

    Private Sub SlobTekstUsl_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekstUsl.Enter
        SlobTekstLokUsl(True)
    End Sub

    Private Sub SlobTekst_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Leave
        SlobTekstLok(False)
    End Sub

    Private Sub SlobTekstG_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekstG.Leave
        SlobTekstLokG(False)

    End Sub

    Private Sub SlobTekstUsl_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekstUsl.Leave
        SlobTekstLokUsl(False)
    End Sub

    ''' <summary>
    ''' When expanded, the box is moved over the form and brought to the front with no text
    ''' selected. When collapsed, it returns to its small position and is sent behind the other
    ''' controls.
    ''' </summary>
    Private Sub SlobTekstLok(ByVal Rasiren As Boolean)
        If Rasiren Then
            SlobTekst.Location = New System.Drawing.Point(16, 100)
            SlobTekst.Size = New System.Drawing.Size(765, 205)
            SlobTekst.BringToFront()
            SlobTekst.SelectionLength = 0
            SlobTekstRasiren = True
        Else
            SlobTekst.Location = New System.Drawing.Point(650, 85)
            SlobTekst.Size = New System.Drawing.Size(210, 45)
            SlobTekst.SendToBack()
            SlobTekstRasiren = False
        End If
    End Sub

    Private Sub SlobTekstLokG(ByVal Rasiren As Boolean)
        If Rasiren Then
            SlobTekstG.Location = New System.Drawing.Point(16, 100)
            SlobTekstG.Size = New System.Drawing.Size(765, 205)
            SlobTekstG.BringToFront()
            SlobTekstG.SelectionLength = 0
            SlobTekstRasirenG = True
        Else
            SlobTekstG.Location = New System.Drawing.Point(650, 30)
            SlobTekstG.Size = New System.Drawing.Size(210, 45)
            SlobTekstG.SendToBack()
            SlobTekstRasirenG = False
        End If
    End Sub

    Private Sub SlobTekstLokUsl(ByVal Rasiren As Boolean)
        If Rasiren Then
            SlobTekstUsl.Location = New System.Drawing.Point(16, 435)
            SlobTekstUsl.Size = New System.Drawing.Size(265, 150)
            SlobTekstUsl.BringToFront()
            SlobTekstUsl.SelectionLength = 0
            SlobTekstRasirenUsl = True
        Else
            SlobTekstUsl.Location = New System.Drawing.Point(550, 535)
            SlobTekstUsl.Size = New System.Drawing.Size(310, 45)
            SlobTekstUsl.SendToBack()
            SlobTekstRasirenUsl = False
        End If
    End Sub


    ''' <summary>
    ''' Returns True only when RabatOgrTipIma is set and the given type code exactly matches an
    ''' entry in acRabatKomIsklTip. The parameterless overload does the same for the current
    ''' document's type.
    ''' </summary>
    Private Function IsklRabatTipDok(ByVal wSifDok As String) As Boolean
        If Not RabatOgrTipIma Then
            IsklRabatTipDok = False
            Exit Function
        End If
        If Array.IndexOf(acRabatKomIsklTip, wSifDok) >= 0 Then
            IsklRabatTipDok = True
        Else
            IsklRabatTipDok = False
        End If
    End Function

    Public Function IsklRabatTipDok() As Boolean
        If Not RabatOgrTipIma Then
            IsklRabatTipDok = False
            Exit Function
        End If
        If Array.IndexOf(acRabatKomIsklTip, MojDokr.Sifra_dok) >= 0 Then
            IsklRabatTipDok = True
        Else
            IsklRabatTipDok = False
        End If
    End Function


    ''' <summary>
    ''' Deletion is allowed only if the current user passes ProvDozvOrgTip for this document's org
    ''' unit, type, recipient and state.
    ''' </summary>
    Protected Overrides Function BrisiProverkaPrivil() As Boolean

        With MojDokr
            Return TekKorisnik.ProvDozvOrgTip(.Sifra_oe, .Sifra_dok, .Sifra_prim, .SostObj, True, "")
        End With

    End Function

    ''' <summary>
    ''' Appends wTipDok to a comma-separated list, skipping blank codes. For example, "" then "10"
    ''' gives "10", and adding "12" gives "10,12". Non-blank codes are appended untrimmed.
    ''' </summary>
    Private Sub DodTipDok(ByRef wSiteDok As String, ByVal wTipDok As String)
        If wTipDok.Trim = "" Then Exit Sub
        If wSiteDok <> "" Then
            wSiteDok = wSiteDok & ","
        End If
        wSiteDok = wSiteDok & wTipDok
    End Sub

    'SoKompenz
    Private Sub ZemiSoKompenz(ByVal TempDokr As BazaDokr, ByRef SiteStavki() As Stavr, ByVal wIznosDo As Decimal, ByVal wPocArt As String, ByVal wOe As String, ByVal wPrima As String, ByVal OpcObrab As String)
        Dim wSifraArt, wSifTar, wImeArt, wMera As String
        Dim wKolNeg, wProcOsn, wDogcena, wDokCenaPrestoj, wDokCenaInitial, wUces As Decimal
        Dim cProcenZana As Decimal
        Dim itI, itI2 As Integer
        Dim max_StavAvto As Integer
        Dim ZalihaPoz, ZalihaNeg, wVkNabCena As Decimal

        ' A missing or non-positive limit falls back to 100 items.
        max_StavAvto = TekParam.ZemiInt("max_stavki_avtpren")
        If max_StavAvto <= 0 Then max_StavAvto = 100

        cProcenZana = Konv.TxtVoDec(TekParam.ZemiStr("Alt_F4_Proc"))

        Dim cm As New SqlCommand

        Dim dr As SqlDataReader
        Dim StrSql As String = "sp_neg_vtora_poz_prva"
        Dim ima As Boolean

        Try
            With cm
                .CommandType = CommandType.StoredProcedure
                .CommandText = StrSql
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", wOe))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", wPrima))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", wPocArt))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                dr = .ExecuteReader(CommandBehavior.Default)
                ' The return value is set only after the reader is closed, so it is checked there.
                ima = True
                wDokCenaPrestoj = 0
                itI = -1
                If ima Then
                    ' The loop stops when the reader is exhausted, when the running total is
                    ' within 0.9 of the target, or when max_StavAvto items have been added. For
                    ' example, with a target of 1000, a total of 999.2 ends the loop.
                    While dr.Read() AndAlso wDokCenaPrestoj < wIznosDo - 0.9 AndAlso itI < max_StavAvto - 1
                        wSifraArt = dr("Sifra_art").ToString
                        wProcOsn = Konv.ObjVoDec(dr("ProcOsn"))
                        wSifTar = dr("Sifra_Tar").ToString
                        wImeArt = dr("ImeArt").ToString
                        wMera = Konv.ObjVoStr(dr("EdMera"))

                        ZalihaPoz = Konv.ObjVoDec(dr("ZalihaPoz"))
                        ZalihaNeg = Konv.ObjVoDec(dr("ZalihaNeg"))

                        ' In mode "F", the purchase price is raised by Alt_F4_Proc percent and
                        ' used as the document price when it is positive and cheaper. For example,
                        ' a purchase price of 80 at 10% gives 88, which is below a Cena of 100, so
                        ' 88 is used while the warehouse price stays 100.
                        If OpcObrab = "F" Then 'prodajna
                            wDokCenaInitial = Konv.ObjVoDec(dr("Cena"))
                            wDogcena = wDokCenaInitial
                            wVkNabCena = Konv.ObjVoDec(dr("Nabavna"))
                            wVkNabCena = Math.Round(wVkNabCena * (1 + (cProcenZana / 100)), 2)
                            If wVkNabCena > 0 AndAlso wVkNabCena < wDokCenaInitial Then wDokCenaInitial = wVkNabCena
                        Else
                            wDokCenaInitial = Konv.ObjVoDec(dr("Dogcena"))
                        End If

                        ' The quantity is the smaller of the positive stock and the negated
                        ' negative stock. For example, 10 and -4 give 4. If ZalihaNeg is positive
                        ' the result is negative, and the row is skipped.
                        wKolNeg = Math.Min(ZalihaPoz, -ZalihaNeg)
                        wUces = wKolNeg
                        ' When the full quantity would overshoot, it is cut to the whole units
                        ' that still fit. For example, a target of 1000, a total of 700 and a
                        ' price of 120 give floor(300/120) = 2, so the total becomes 940. A zero
                        ' price never overshoots, so the division is not reached.
                        If wDokCenaPrestoj + (wUces * wDokCenaInitial) - wIznosDo > 0.001 Then
                            wUces = Math.Floor(CDbl((wIznosDo - wDokCenaPrestoj) / wDokCenaInitial))
                            If wUces < 0.5 Then wUces = 0
                        End If

                        If wUces > 0 Then
                            wDokCenaPrestoj = wDokCenaPrestoj + (wUces * wDokCenaInitial)
                            itI = itI + 1
                            ' The array is created on the first accepted row and grown by one on
                            ' each later row, so it always holds exactly itI + 1 items.
                            If itI = 0 Then
                                ReDim SiteStavki(0)
                            Else
                                ReDim Preserve SiteStavki(itI)
                            End If
                            itI2 = itI
                            SiteStavki(itI2).STSifra_Art = wSifraArt
                            SiteStavki(itI2).STImeArt = wImeArt
                            SiteStavki(itI2).STSEdmera = wMera
                            SiteStavki(itI2).STPTar = wSifTar
                            SiteStavki(itI2).STPOsn = wProcOsn
                            SiteStavki(itI2).STKolic = Math.Abs(wUces)
                            SiteStavki(itI2).STUces = 0
                            SiteStavki(itI2).STDokCena = wDokCenaInitial
                            If OpcObrab = "F" Then 'prodajna
                                SiteStavki(itI2).STMagCena = wDogcena
                            Else
                                SiteStavki(itI2).STMagCena = SiteStavki(itI2).STDokCena
                            End If
                            SiteStavki(itI2).STNabCena = 0
                            SiteStavki(itI2).STSifBoja = ""
                            SiteStavki(itI2).STimeBoja = ""
                            SiteStavki(itI2).STSifVelic = ""
                            SiteStavki(itI2).StImeVelic = ""
                        End If

                    End While
                    dr.Close()
                    ' A non-zero return value from the procedure discards every item collected,
                    ' even though the rows were read successfully.
                    If CType(.Parameters("@Greska").Value, Integer) <> 0 Then
                        ima = False
                        SiteStavki = Nothing
                    End If
                End If
            End With
        Catch ex As Exception
            ima = False
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
            ' dr is still Nothing if ExecuteReader itself failed, so it is closed only when it was
            ' opened.
            If Not dr Is Nothing AndAlso Not dr.IsClosed Then
                dr.Close()
            End If
        End Try
    End Sub

End Class
