' Maintains one article's selling-price records on a form. The W panel builds a record from an
' existing price list (picked in a dialog) or as a new regular or "A" record, shows margins worked
' out from net purchase price, the ProcOsn percentage and selling price, and saves it in one SQL
' transaction. bTekOperac_W carries the mode (Nov, Izmena, Nedef) that decides which fields are
' editable and whether saving inserts or updates. The usual order is: article validated,
' CistoPrikaziArt_W, editing, Obraboti_W, then Odnovo_W to reset. The Y functions are enter/leave
' hooks for list rows; each returns True.
Imports System.Data.SqlClient

Partial Public Class ObrSMCenArtProdGen
    Inherits ObrOpst


#Region "ROBA RELATED TO WAR object (TENOK)"


    ''' <summary>
    ''' An empty article clears the side panels. Otherwise they are refilled for the code. The
    ''' valuation date is reset to the server's day before the mode-specific branch runs.
    ''' </summary>
    Private Sub txtWArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWArt.Validated
        If txtWArt.Text.Trim = "" Then
            lblWImeArt.Text = ""
            Cisti_NNN()
            Cisti_DDD()
        Else
            Napolni_NNN(txtWArt.Text.Trim)
            Napolni_DDD(txtWArt.Text.Trim)
        End If
        CistDatumVaznostW()

        ' In Nov mode, changing the article only refreshes the blank entry. In any other mode the
        ' article's existing price lists are offered through CistoPrikaziArt_W.
        If bTekOperac_W = TekOperac.Nov Then
            Iscisti_W()
            PostaviReadOnly_W(False)
            PostaviReadOnly_Glava_W(True)
            Polinja_Pri_Nov_W()
        Else
            CistoPrikaziArt_W()
        End If
    End Sub

    ''' <summary>
    ''' Switches the panel to new-entry mode: fields are emptied, current figures come from the
    ''' article data, and the article box is locked so the record stays tied to it.
    ''' </summary>
    Private Sub VleziVoModVnes_W()
        Iscisti_W()
        bTekOperac_W = TekOperac.Nov
        SetDaliMozeEditOperac_W()
        Polinja_Pri_Nov_W()
        DefPoleW_CenaMarza()
        PostaviReadOnly_W(False)
        PostaviReadOnly_Glava_W(True)
    End Sub

    Private Sub DefPoleW_CenaMarza()
        ' Parameter value "D" puts the cursor on the new price first. Any other value starts on
        ' the margin field.
        If TekParam.SMProdPrvoCena = "D" Then
            txtWNovaCenaProd.Focus()
            txtWNovaCenaProd.SelectAll()
        Else
            txtWNovaMarzaProc.Focus()
            txtWNovaMarzaProc.SelectAll()
        End If
    End Sub

    Private Sub Popolni_Zaliha_W()
        Dim wSifNaArtikl As String = txtWArt.Text.Trim
        If wSifNaArtikl = "" Then Exit Sub
        Dim wArtPodat As UnvSM.SMArtPodat
        If Not UnvSM.NajdiArtPodat("1", wSifNaArtikl, wArtPodat) Then Exit Sub
        ' Only the stock label is touched, so a loaded record keeps the prices Napolni_W filled
        ' in.
        lbltxtWTekSost.Text = wArtPodat.ZalihaCela.ToString("0.###")
    End Sub

    Private Sub Polinja_Pri_Nov_W()
        Dim wSifNaArtikl As String = txtWArt.Text.Trim
        Iscisti_W()
        If wSifNaArtikl = "" Then Exit Sub
        Dim wArtPodat As UnvSM.SMArtPodat
        If Not UnvSM.NajdiArtPodat("1", wSifNaArtikl, wArtPodat) Then Exit Sub
        ' If NajdiArtPodat finds nothing, the labels stay as Iscisti_W left them.
        PopolniOdArtPodat_W(wArtPodat)
    End Sub

    Private Sub PopolniOdArtPodat_W(ByVal cArtPodat As UnvSM.SMArtPodat)
        lbltxtWTekNabCena.Text = cArtPodat.NabCenaNeto.ToString("0.00#")
        lbltxtWProcOsn.Text = cArtPodat.ProcOsn.ToString("0.##")
        lbltxtWTekSost.Text = cArtPodat.ZalihaCela.ToString("0.###")
        lbltxtWTekProdCena.Text = cArtPodat.ProdCenaBruto.ToString("0.##")
        Dim wProcMarza As Decimal
        ' A zero selling price would divide by zero, so the margin stays 0 and shows "0.00".
        ' Example: 118 with ProcOsn 18 and net 80 gives 118/1.18 = 100, then (100-80)/118*100 =
        ' 16.95.
        If cArtPodat.ProdCenaBruto <> 0 Then
            wProcMarza = ((((cArtPodat.ProdCenaBruto / (1 + cArtPodat.ProcOsn / 100)) - cArtPodat.NabCenaNeto) / cArtPodat.ProdCenaBruto) * 100)
        End If
        lbltxtWTekMarzaProc.Text = wProcMarza.ToString("0.00")
    End Sub

    ''' <summary>
    ''' Returns the panel to an undefined state: price fields locked and the article box unlocked.
    ''' wDaliFokusArt decides whether focus goes back to the article code.
    ''' </summary>
    Private Sub Odnovo_W(ByVal wDaliFokusArt As Boolean)
        bTekOperac_W = TekOperac.Nedef
        SetDaliMozeEditOperac_W()
        Iscisti_W()
        PostaviReadOnly_W(True)
        PostaviReadOnly_Glava_W(False)
        If txtWArt.Text.Trim = "" Then
            Cisti_NNN()
            Cisti_DDD()
        End If
        CistDatumVaznostW()
        If wDaliFokusArt Then
            Me.ActiveControl = txtWArt
            txtWArt.SelectAll()
        End If
    End Sub

    Private Sub CistoPrikaziArt_W()
        Dim wShifraArt As String = txtWArt.Text.Trim
        If wShifraArt = "" Then
            Odnovo_W(False)
            Exit Sub
        End If

        Dim wIzlezPoraka As String
        Dim wGlavaCenDs As New DataSet
        Dim wIzbranaCena As Boolean
        Dim wRedAkc As String = "R"
        ' When this lookup returns False, the article is cleared and the panel reset, so no entry
        ' is started.
        If BazaTenokSMCenArtProd.PodigniIdniCenovnici(wShifraArt, "S", wGlavaCenDs, wIzlezPoraka) Then
            Dim frmSelCen As New frmSelektCena(wGlavaCenDs.Tables(0))
            frmSelCen.ShowDialog()

            Dim wIzbCenaStr = frmSelCen.OdbranCenId
            Dim wIzbCena As Integer = Konv.ObjVoInt(wIzbCenaStr)
            wRedAkc = frmSelCen.RedAkc
            frmSelCen.Dispose()
            ' A positive id loads that record for editing. With no id and an empty RedAkc,
            ' everything is cleared. Otherwise control falls through to new-entry mode, and RedAkc
            ' picks regular or "A".
            If wIzbCena > 0 Then
                Dim wGlavaCen As New BazaTenokSMCenArtProd.SMCenArtProdGlava
                ' The record and its stored originals are loaded before the mode becomes Izmena.
                ' Saving later updates this id instead of inserting.
                If BazaTenokSMCenArtProd.PodigniCenGlava_1(wShifraArt, wIzbCena, wGlavaCen, wIzlezPoraka) Then
                    Napolni_W(wGlavaCen)
                    Napolni_Org_W(wGlavaCen)
                    PostaviReadOnly_W(False)
                    PostaviReadOnly_Glava_W(True)
                    bTekOperac_W = TekOperac.Izmena
                    SetDaliMozeEditOperac_W()
                    Popolni_Zaliha_W()
                    wIzbranaCena = True
                End If
            ElseIf wRedAkc = "" Then
                txtWArt.Text = ""
                lblWImeArt.Text = ""
                Odnovo_W(True)
                Exit Sub
            End If
        Else
            txtWArt.Text = ""
            lblWImeArt.Text = ""
            Odnovo_W(False)
            Exit Sub
        End If

        If wIzbranaCena Then
            DefPoleW_CenaMarza()
            Exit Sub
        End If

        ' Only reached when no existing record was loaded.
        VleziVoModVnes_W()
        If wRedAkc = "A" Then
            'Select akciski cenovnik
            If Not RazresiKojAkcCenovnik_W(wShifraArt) Then
                txtWArt.Text = ""
                lblWImeArt.Text = ""
                Odnovo_W(False)
                Exit Sub
            Else
                optAkciski_W.Checked = True
                ' The validity dates come from the promotional list header, so they are not
                ' editable.
                txtWVaziOd.Enabled = False
                txtWVaziDo.Enabled = False
            End If
        Else
            optRedoven_W.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when a list was picked, the article is not reported as already in it
    ''' ("D"), and the list header loaded. The header's id, name and validity dates are then copied
    ''' into the panel.
    ''' </summary>
    Private Function RazresiKojAkcCenovnik_W(ByVal wArt As String) As Boolean
        Dim wAkcDs As New DataSet
        Dim wAkcGlava As BazaTenokSmCenProdGrupen.SMCenProdGrupen
        Dim wIzlez As Boolean = False
        Dim wIzlezPoraka As String
        If BazaTenokSmCenProdGrupen.PodigniIdniCenProdGrupen("A", wAkcDs, wIzlezPoraka) Then
            ' An empty list table shows a message and returns False without opening the dialog.
            If wAkcDs.Tables(0).Rows.Count < 1 Then
                Msg.Kazi("nema-akciski-cenovnici")
            Else
                Dim frmSelAkcCen As New frmSelektAkcCen(wAkcDs.Tables(0))
                frmSelAkcCen.ShowDialog()
                Dim wIzbranaAkcijaStr = frmSelAkcCen.OdbranCenId
                frmSelAkcCen.Dispose()
                Dim wIzbranaAkcija As Integer = Konv.ObjVoInt(wIzbranaAkcijaStr)

                If wIzbranaAkcija > 0 Then
                    Dim wRedAkcVeke As String
                    If BazaTenokSMCenArtProd.Art_Dali_Veke_Vo_Akcijata(wArt, wIzbranaAkcija, wRedAkcVeke) Then
                        If wRedAkcVeke = "D" Then
                            Msg.Kazi("art-veke-vo-akcijata")
                            Return False
                        End If
                    End If

                    If BazaTenokSmCenProdGrupen.PodigniCenProdGrupenGlava(wIzbranaAkcija, wAkcGlava, wIzlezPoraka) Then
                        lbltxtIDAkcCen_W.Text = wAkcGlava.SmCenArtProdGrupenId.ToString
                        lblImeAkcCen_W.Text = wAkcGlava.SmCenProdAkc_Ime
                        txtWVaziOd.Value = wAkcGlava.Vazi_Od
                        txtWVaziDo.Value = wAkcGlava.Vazi_Do
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Resets every W field to defaults: today to MaxDatCen() validity, regular type, no
    ''' promotional list. It also drops the remembered original data, so a later save has nothing
    ''' stale to write.
    ''' </summary>
    Private Sub Iscisti_W()
        With Me
            .lbltxtWIDCen.Text = ""
            .lbltxtWProcOsn.Text = ""
            .lbltxtWTekNabCena.Text = ""
            .lbltxtWTekProdCena.Text = ""
            .lbltxtWTekMarzaProc.Text = ""
            .txtWVaziOd.Value = Date.Today
            .txtWVaziDo.Value = MaxDatCen()
            .txtWNovaCenaProd.Text = ""
            .txtWNovaMarzaProc.Text = ""
            .lbltxtWTekSost.Text = ""
            .optRedoven_W.Checked = True

            .lbltxtIDAkcCen_W.Text = ""
            .lblImeAkcCen_W.Text = ""
            Tek_W_Org_Nema()
        End With
    End Sub

    Private Sub Napolni_Org_W(ByVal cGlavaCen As BazaTenokSMCenArtProd.SMCenArtProdGlava)
        'NAPOLNI GI ORIGINALNIT PODATOCI

        Dim wIzlezPoraka As String = ""
        ' On success, the article code and record id are remembered alongside the loaded rows. On
        ' failure, all original-data state is cleared through Tek_W_Org_Nema.
        If BazaTenokSMCenArtProd.PodigniSMCenArtPr_Org(cGlavaCen.Sifra_Art, cGlavaCen.SmCenArtProdId, acSmCenArtPr_Org_W, wIzlezPoraka) Then
            bTekCen_SifArt_Org_W = cGlavaCen.Sifra_Art
            bTekCen_ID_Org_W = cGlavaCen.SmCenArtProdId
            bTekCenVerif = False
        Else
            Tek_W_Org_Nema()
        End If
    End Sub

    Private Sub Tek_W_Org_Nema()
        bTekCen_SifArt_Org_W = ""
        bTekCen_ID_Org_W = 0
        bTekCenVerif = False
        acSmCenArtPr_Org_W = Nothing
    End Sub

    ''' <summary>
    ''' Fills the panel from a stored record. The net purchase price starts from the article master
    ''' and the tariff percentage from the article's tariff. Margins are then recomputed from what
    ''' is shown.
    ''' </summary>
    Private Sub Napolni_W(ByVal cGlavaCen As BazaTenokSMCenArtProd.SMCenArtProdGlava)

        Dim wProcOsn As Decimal
        Dim wGr As Greski
        Dim wArt As New BazaArtikl
        Dim wNabC As Decimal
        If cGlavaCen.Sifra_Art <> "" Then
            If wArt.Podigni(cGlavaCen.Sifra_Art, PodigniOpcii.Postoecki, wGr) Then
                wNabC = wArt.Nabavna

                Dim wTarif As New BazaTarifi
                If wTarif.Podigni(wArt.Sifra_Tar, PodigniOpcii.Postoecki, wGr) Then
                    wProcOsn = wTarif.ProcOsn
                End If
            End If

            Dim wNovaDatumNabC As Date
            ' ProvDatNabC supplies the valuation date actually used, given the record's stored
            ' date and validity range.
            ProvDatNabC(cGlavaCen.DatumNabC, cGlavaCen.Vazi_Od, cGlavaCen.Vazi_Do, wNovaDatumNabC)
            cGlavaCen.DatumNabC = wNovaDatumNabC

            Dim wNabCena As BazaTenokSMCenArtNab.NabCeniStru
            Dim wNetoNab As Decimal = 0
            ' When a net price exists for that date, it replaces the article master's value.
            If BazaTenokSMCenArtNab.DajNabCenaDat(cGlavaCen.Sifra_Art, cGlavaCen.DatumNabC, wNabCena) Then
                wNetoNab = wNabCena.NetoNabavna
                wNabC = wNetoNab
            End If
        End If

        txtWArt.Text = cGlavaCen.Sifra_Art
        lblWImeArt.Text = BazaArtikl.ImeDaj(cGlavaCen.Sifra_Art)

        lbltxtWTekNabCena.Text = wNabC.ToString("0.00#")
        lbltxtWProcOsn.Text = wProcOsn.ToString("0.##")

        ' "A" records show their promotional list id and description. Regular records blank both.
        If cGlavaCen.TipRedAkc = "A" Then
            optAkciski_W.Checked = True
            lbltxtIDAkcCen_W.Text = cGlavaCen.SMCenArtProdGrupenId.ToString
            lblImeAkcCen_W.Text = cGlavaCen.OpisCenArtProd
        Else
            optRedoven_W.Checked = True
            lbltxtIDAkcCen_W.Text = ""
            lblImeAkcCen_W.Text = ""
        End If

        lbltxtWTekProdCena.Text = cGlavaCen.CenaProd.ToString("0.00")
        lbltxtWTekMarzaProc.Text = "" 'da se presmeta !
        lbltxtWIDCen.Text = cGlavaCen.SmCenArtProdId.ToString
        txtWVaziOd.Value = cGlavaCen.Vazi_Od
        txtWVaziDo.Value = cGlavaCen.Vazi_Do
        txtWZemiVaznost.Value = cGlavaCen.DatumNabC
        txtWNovaCenaProd.Text = cGlavaCen.CenaProd.ToString("0.00")
        txtWNovaMarzaProc.Text = ""

        lbltxtWTekSost.Text = ""
        PresmMarzi_W()
    End Sub

    ''' <summary>
    ''' The valuation date is first adjusted by ProvDatNabC against the validity range. A net price
    ''' found for the new date replaces the shown one and the margins follow.
    ''' </summary>
    Private Sub txtWZemiVaznost_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWZemiVaznost.Validated
        Dim wNovaDatumNabC As Date
        ProvDatNabC(txtWZemiVaznost.Value, txtWVaziOd.Value, txtWVaziDo.Value, wNovaDatumNabC)
        txtWZemiVaznost.Value = wNovaDatumNabC
        Dim wArtSifra As String = txtWArt.Text.Trim
        If wArtSifra = "" Then Return

        Dim wNabCena As BazaTenokSMCenArtNab.NabCeniStru
        If BazaTenokSMCenArtNab.DajNabCenaDat(wArtSifra, txtWZemiVaznost.Value, wNabCena) Then
            lbltxtWTekNabCena.Text = wNabCena.NetoNabavna.ToString("0.00#")
            PresmMarzi_W()
        End If
    End Sub

    Private Sub CistDatumVaznostW()
        txtWZemiVaznost.Value = bDenesNaServerot
    End Sub

    ''' <summary>
    ''' A start date before the server's day is raised to that day. The end date below follows the
    ''' same rule.
    ''' </summary>
    Private Sub txtWVaziOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWVaziOd.Validated
        If txtWVaziOd.Value < bDenesNaServerot Then
            txtWVaziOd.Value = bDenesNaServerot
        End If
    End Sub

    Private Sub txtWVaziDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWVaziDo.Validated
        If txtWVaziDo.Value < bDenesNaServerot Then
            txtWVaziDo.Value = bDenesNaServerot
        End If
    End Sub

#Region "PRVA CENA, MARZA"

    ''' <summary>
    ''' Re-evaluates the margin colour whenever focus leaves or enters these fields.
    ''' </summary>
    Private Sub txt_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWNovaCenaProd.Leave, txtWNovaMarzaProc.Leave
        MarzaBojaW()
    End Sub

    Private Sub txt_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWNovaCenaProd.Enter, txtWVaziOd.Enter, txtWVaziDo.Enter, txtWZemiVaznost.Enter
        MarzaBojaW()
    End Sub

    ''' <summary>
    ''' Any pending new or changed record is offered for saving first. Then a new entry starts for
    ''' the same article, or the panel resets if no article is set.
    ''' </summary>
    Private Sub cmdNovCen_W_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNovCen_W.Click
        PrasajSrediPotvrda_W()

        If txtWArt.Text.Trim() <> "" Then
            VleziVoModVnes_W()
            Exit Sub
        Else
            bTekOperac_W = TekOperac.Nov
            Odnovo_W(True)
            Exit Sub
        End If

    End Sub

    Private Sub PrasajSrediPotvrda_W()
        If bTekOperac_W = TekOperac.Izmena Then
            PrasajPriIzm_W()
        ElseIf bTekOperac_W = TekOperac.Nov Then
            PrasajPriNov_W()
        End If
    End Sub

    Private Sub PrasajPriNov_W()
        ' A new record with a zero, negative or unreadable price is left unsaved with no prompt.
        If Konv.TxtVoDec(txtWNovaCenaProd.Text.Trim) <= 0 Then Return
        If Not Msg.Norrelor("dali-vnesi-nov-podatok", DaNe.Ne, True) Then Exit Sub
        Obraboti_W()
    End Sub

    Private Sub PrasajPriIzm_W()
        ' An unchanged record is not offered for saving.
        If PotpolnoIst_W() Then
            Exit Sub
        End If
        If Not Msg.Norrelor("dali-vnesi-izmenet-podatok", DaNe.Ne, True) Then Exit Sub
        Obraboti_W()
    End Sub


    Private Sub SetDaliMozeEditOperac_W()
        If bTekOperac_W = TekOperac.Izmena Then
            lblTekOperac_W.Text = resTek.GetStrRob("akc-odbaza")
        ElseIf bTekOperac_W = TekOperac.Nov Then
            lblTekOperac_W.Text = resTek.GetStrRob("akc-nov")
        Else
            lblTekOperac_W.Text = resTek.GetStrRob("akc-listanje")
        End If
    End Sub

    Private Sub Obraboti_W()
        Dim wShifraNaArt As String = txtWArt.Text.Trim
        If wShifraNaArt = "" Then Exit Sub
        ' Only Nov and Izmena can save. The other modes report no changes and reset.
        If bTekOperac_W = TekOperac.Browse OrElse bTekOperac_W = TekOperac.Nedef Then
            Msg.Kazi("nema-promeni")
            Odnovo_W(True)
            Exit Sub
        End If
        ' The button is disabled so it cannot start a second save while this one runs.
        cmdObrabotka.Enabled = False
        CistaObrab_W()
        cmdObrabotka.Enabled = True
        Odnovo_W(True)
    End Sub

    ''' <summary>
    ''' Margins are refreshed, then a record is built from the screen. An id of 0 from a blank label
    ''' means insert; a positive id means update. ProverkiPredAz can stop the save and can return
    ''' the id of an earlier record to close.
    ''' </summary>
    Private Sub CistaObrab_W()
        PresmMarzi_W()

        Dim wArt As String = txtWArt.Text.Trim
        Dim wCena As BazaTenokSMCenArtProd.SMCenArtProdGlava
        wCena.SmCenArtProdId = Konv.TxtVoInt(lbltxtWIDCen.Text)
        wCena.Sifra_Art = wArt
        wCena.SmCenArtProd_Ime = ""
        wCena.Vazi_Od = txtWVaziOd.Value
        wCena.Vazi_Do = txtWVaziDo.Value
        If optAkciski_W.Checked Then
            wCena.TipRedAkc = "A"
            wCena.SMCenArtProdGrupenId = Konv.TxtVoInt(lbltxtIDAkcCen_W.Text)
            wCena.OpisCenArtProd = lblImeAkcCen_W.Text.Trim
        Else
            wCena.TipRedAkc = "R"
            wCena.SMCenArtProdGrupenId = 0 : wCena.OpisCenArtProd = ""
        End If
        wCena.Aktiven = "D"
        wCena.CenaProd = Konv.TxtVoDec(txtWNovaCenaProd.Text)
        wCena.DatumNabC = txtWZemiVaznost.Value

        Dim wZatSMCenArtProdId As Integer
        If Not ProverkiPredAz(wCena, bTekOperac_W, wZatSMCenArtProdId, Konv.TxtVoDec(txtWNovaMarzaProc.Text), Konv.TxtVoDec(lbltxtWTekNabCena.Text)) Then Exit Sub

        Dim wTransakcija As SqlClient.SqlTransaction = Nothing
        Dim wIzlezPoraka As String = ""
        Try
            wTransakcija = cn.BeginTransaction()
            Dim wIzlez As Boolean = True

            ' The earlier record closes one day before the new start, so the two validity ranges
            ' do not overlap.
            If wZatSMCenArtProdId > 0 Then
                wIzlez = BazaTenokSMCenArtProd.ZatvoriCenDoDatum(wZatSMCenArtProdId, wCena.Sifra_Art, wCena.Vazi_Od.AddDays(-1), wTransakcija, wIzlezPoraka)
            End If

            ' If closing failed, the header steps are skipped and wIzlez stays False, so
            ' everything is rolled back below.
            If Not wIzlez Then
            ElseIf wCena.SmCenArtProdId > 0 Then
                wIzlez = BazaTenokSMCenArtProd.IzmeniCenGlava(wCena, wTransakcija, wIzlezPoraka)
                If wIzlez Then
                    ' The stored original rows for this record are replaced (delete, then save)
                    ' inside the same transaction only when Od_Org_Zemeno_W reports True.
                    If Od_Org_Zemeno_W(wCena.Sifra_Art, wCena.SmCenArtProdId) Then
                        'Izbrisi gi site vo promeni
                        wIzlez = BazaTenokSMCenArtProd.BrisiSMCenArtPr_Org(wCena.Sifra_Art, wCena.SmCenArtProdId, wTransakcija, wIzlezPoraka)
                        If wIzlez Then
                            wIzlez = BazaTenokSMCenArtProd.ZacuvajSMCenArtPr_Org(wCena.Sifra_Art, wCena.SmCenArtProdId, acSmCenArtPr_Org_W, wTransakcija, wIzlezPoraka)
                        End If
                    End If
                End If
            Else
                wIzlez = BazaTenokSMCenArtProd.ZacuvajCenGlava(wCena, wTransakcija, wIzlezPoraka)
                If wIzlez Then
                    If Od_Org_Zemeno_W(wCena.Sifra_Art, 0) Then
                        wIzlez = BazaTenokSMCenArtProd.ZacuvajSMCenArtPr_Org(wCena.Sifra_Art, wCena.SmCenArtProdId, acSmCenArtPr_Org_W, wTransakcija, wIzlezPoraka)
                    End If
                End If
            End If

            ' Commit happens only if every step succeeded. ProveriPopolnetost runs only after a
            ' commit.
            If Not wIzlez Then
                wTransakcija.Rollback()
                If wIzlezPoraka <> "" Then
                    MsgBox(wIzlezPoraka)
                End If
            Else
                wTransakcija.Commit()
                ProveriPopolnetost(wCena.Sifra_Art)
            End If

        Catch ex As Exception
            ' Rollback is attempted on an exception. An error from the rollback itself is ignored
            ' so the original message still shows.
            Try
                wTransakcija.Rollback()
            Catch ex2 As Exception

            End Try
            If wIzlezPoraka <> "" Then
                MsgBox(wIzlezPoraka)
            End If
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a regular record from the on-screen id, article, validity and new price, and asks
    ''' IstaLiECenGlava whether it matches the stored one. True only for reply "D". A blank article
    ''' or an id of 0 or less returns False, so unsaved records always count as changed.
    ''' </summary>
    Private Function PotpolnoIst_W() As Boolean
        Dim wCena As BazaTenokSMCenArtProd.SMCenArtProdGlava
        wCena.SmCenArtProdId = Konv.TxtVoInt(lbltxtWIDCen.Text)
        wCena.Sifra_Art = txtWArt.Text.Trim
        wCena.SmCenArtProd_Ime = ""
        wCena.Vazi_Od = txtWVaziOd.Value
        wCena.Vazi_Do = txtWVaziDo.Value

        wCena.TipRedAkc = "R"
        wCena.Aktiven = "D"
        wCena.CenaProd = Konv.TxtVoDec(txtWNovaCenaProd.Text)
        wCena.SMCenArtProdGrupenId = 0 : wCena.OpisCenArtProd = ""
        wCena.DatumNabC = Date.Today

        If wCena.Sifra_Art = "" OrElse wCena.SmCenArtProdId <= 0 Then
            Return False
        End If

        Dim wIsta As String

        If BazaTenokSMCenArtProd.IstaLiECenGlava(wCena, wIsta) Then
            If wIsta = "D" Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Works out both margins from the same net price and percentage: the current one from the
    ''' current price, the new one from the entered price. The colour is then refreshed.
    ''' </summary>
    Private Sub PresmMarzi_W()
        Dim wNabCena, wMarzaProc, wProdCena, wProcOsn, wNovMarzaProc As Decimal
        wNabCena = Konv.TxtVoDec(lbltxtWTekNabCena.Text)
        wProdCena = Konv.TxtVoDec(lbltxtWTekProdCena.Text)
        wProcOsn = Konv.TxtVoDec(lbltxtWProcOsn.Text)

        Dim wNovaProdCena As Decimal = Konv.TxtVoDec(txtWNovaCenaProd.Text)

        wMarzaProc = CistoPresmProcMarza(wProdCena, wProcOsn, wNabCena)
        lbltxtWTekMarzaProc.Text = wMarzaProc.ToString("0.00")

        wNovMarzaProc = CistoPresmProcMarza(wNovaProdCena, wProcOsn, wNabCena)
        txtWNovaMarzaProc.Text = wNovMarzaProc.ToString("0.00")
        MarzaBojaW()
    End Sub

    ''' <summary>
    ''' SmMarzaTipPresmSpec picks the formula. With net 80, ProcOsn 18 and price 118: OdNabavna
    ''' gives 118/(80*1.18) - 1 = 25.00%; the other formula gives (118/1.18 - 80)/118 = 16.95%. A
    ''' non-positive divisor returns 0.
    ''' </summary>
    Private Shared Function CistoPresmProcMarza(ByVal wProdCena As Decimal, ByVal wProcOsn As Decimal, ByVal wNabCena As Decimal) As Decimal
        If SmCen.SmMarzaTipPresmSpec = SmCen.MarzaTipPresm.OdNabavna Then
            If wNabCena <= 0 Then Return 0
            Return ((((wProdCena) / (wNabCena * (1 + (wProcOsn / 100)))) - 1) * 100)
        Else
            If wProdCena <= 0 Then Return 0
            Return ((((wProdCena / (1 + wProcOsn / 100)) - wNabCena) / wProdCena) * 100)
        End If
    End Function

    Private Sub MarzaBojaW()
        Dim wProcMarza As Decimal = Konv.TxtVoDec(txtWNovaMarzaProc.Text)
        ' Bounds are inclusive: with min 5 and max 50, a margin of 3 turns coral. A zero price
        ' keeps the neutral colour even if the margin is out of range.
        If Not DozvolenaMarza(wProcMarza) AndAlso Konv.TxtVoDec(txtWNovaCenaProd.Text) <> 0 Then
            txtWNovaMarzaProc.BackColor = Color.LightCoral
        Else
            txtWNovaMarzaProc.BackColor = txtWVaziOd.BackColor
        End If
    End Sub

    Private Shared Function DozvolenaMarza(ByVal wProcMarza As Decimal) As Boolean
        If wProcMarza < TekParam.SmProdMinMarza OrElse wProcMarza > TekParam.SmProdMaxMarza Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The reverse of PresmMarzi_W: a new price is derived from the typed margin, then rounded to
    ''' two decimals for display.
    ''' </summary>
    Private Sub PresmProdCena_W()
        Dim wNabCena, wMarzaProc, wNovProdCena, wProcOsn As Decimal
        wNabCena = Konv.TxtVoDec(lbltxtWTekNabCena.Text)
        wProcOsn = Konv.TxtVoDec(lbltxtWProcOsn.Text)

        wMarzaProc = Konv.TxtVoDec(txtWNovaMarzaProc.Text)
        wNovProdCena = PresmProdCena_SpecMarza(wNabCena, wMarzaProc, wProcOsn)

        txtWNovaCenaProd.Text = wNovProdCena.ToString("0.##")
    End Sub

    Private Sub PostaviReadOnly_W(ByVal wReadOnly As Boolean)
        With Me
            ' "A" records keep their validity dates disabled in every mode.
            If .optAkciski_W.Checked Then
                .txtWVaziOd.Enabled = False
                .txtWVaziDo.Enabled = False
            Else
                .txtWVaziOd.Enabled = Not wReadOnly
                .txtWVaziDo.Enabled = Not wReadOnly
            End If

            .txtWNovaCenaProd.ReadOnly = wReadOnly
            .txtWNovaMarzaProc.ReadOnly = wReadOnly
            ' The type options follow the opposite sense: they are enabled only while the price
            ' fields are read-only.
            optAkciski_W.Enabled = wReadOnly
            optRedoven_W.Enabled = wReadOnly
        End With
    End Sub

    Private Sub PostaviReadOnly_Glava_W(ByVal wReadOnly As Boolean)
        With Me
            .txtWArt.ReadOnly = wReadOnly
        End With
    End Sub

#End Region

    Private Sub txtWNovaCenaProd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWNovaCenaProd.Validated
        PresmMarzi_W()
    End Sub

    Private Sub txtWNovaMarzaProc_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWNovaMarzaProc.Enter
        ' Remembers the margin on entry so leaving can tell whether the user actually changed it.
        bBeseProcMarza_W = Konv.TxtVoDec(txtWNovaMarzaProc.Text)
    End Sub

    Private Sub txtWNovaMarzaProc_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWNovaMarzaProc.Validated
        Dim wNovaMarza As Decimal = Konv.TxtVoDec(txtWNovaMarzaProc.Text)
        ' The price is rebuilt only when the margin changed. Otherwise the typed price would be
        ' replaced by one derived from the two-decimal margin before PresmMarzi_W rounds the
        ' margin again.
        If wNovaMarza <> bBeseProcMarza_W Then
            PresmProdCena_W()
        End If
        PresmMarzi_W()
    End Sub

#End Region

    
#Region "ROBA RELATED TO RED OBJECT"

    Private Function txtYSifArt_Vlez() As Boolean
        bBeseY_Art = txtYSifArt.Text.Trim
        Return True
    End Function

    ''' <summary>
    ''' A changed, non-empty code refills the row from article data. A duplicate in another row only
    ''' shows a message naming that line; leaving is still allowed.
    ''' </summary>
    Private Function txtYSifArt_Izlez() As Boolean
        Dim wLinija As Integer
        If txtYSifArt.Text.Trim <> "" AndAlso txtYSifArt.ImaPromena Then
            Napolni_Od_Art_Y()
            If ProvIstiArt_Y(txtYSifArt.Text.Trim, lstPerCenCeni.TekovnaRedica, wLinija) Then
                Msg.Norrelor("art-poveke-stv", "." & txtYSifArt.Text & ": Linija " & wLinija.ToString, DaNe.Ne, True)
            End If
        End If
        Return True
    End Function

    Private Function txtYNamalProc_Vlez() As Boolean
        bBeseNamalProc_Y = Konv.TxtVoDec(txtYNamalProc.Text)
        Return True
    End Function

    ''' <summary>
    ''' The promotional price is recomputed only when the percentage really changed since entry and
    ''' an article is set.
    ''' </summary>
    Private Function txtYNamalProc_Izlez() As Boolean
        If txtYSifArt.Text.Trim <> "" Then
            Dim wNovNamalProc As Decimal = Konv.TxtVoDec(txtYNamalProc.Text)
            If bBeseNamalProc_Y <> wNovNamalProc Then
                Presm_Akc_Cena_Y()
            End If
        End If
        Return True
    End Function

    Private Function txtYNovaCena_Izlez() As Boolean
        If txtYSifArt.Text.Trim <> "" Then
            PresmProcenti_Txt_Y()
        End If
        Return True
    End Function

    ''' <summary>
    ''' The date is first adjusted by ProvDatNabC against the row's validity. Only a date differing
    ''' from bBeseYDatumNabC fetches that date's net price and recomputes the percentages; if no
    ''' price is found, the row is left as it was.
    ''' </summary>
    Private Function txtYDatumNabC_Izlez() As Boolean
        Dim wNovaDatumNabC As Date
        ProvDatNabC(txtYDatumNabC.DatumBox.Value, txtYVaziOd.Value, txtYVaziDo.Value, wNovaDatumNabC)
        If wNovaDatumNabC <> txtYDatumNabC.DatumBox.Value Then
            txtYDatumNabC.DatumBox.Value = wNovaDatumNabC
        End If

        Dim wArtSifra As String
        Dim wNabCena As BazaTenokSMCenArtNab.NabCeniStru
        If bBeseYDatumNabC <> txtYDatumNabC.DatumBox.Value Then
            wArtSifra = txtYSifArt.Text.Trim
            If wArtSifra <> "" Then
                Dim wNetoNab As Decimal = 0
                If BazaTenokSMCenArtNab.DajNabCenaDat(wArtSifra, txtYDatumNabC.DatumBox.Value, wNabCena) Then
                    wNetoNab = wNabCena.NetoNabavna
                    txtYTekNabCena.Text = wNetoNab.ToString("0.00##")
                    PresmProcenti_Txt_Y()
                End If
            End If
        End If
        Return True
    End Function

#End Region


End Class
