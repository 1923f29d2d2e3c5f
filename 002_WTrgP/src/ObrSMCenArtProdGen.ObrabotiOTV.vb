' Keeps a form's helper logic for checking a cached set of price rows for an article, showing an
' article's purchase-price history, filling a list of still-valid supplier condition rows, and
' creating or editing a group price-list header (name, valid-from, valid-to). The header panel is
' driven by the shared field bTekOperac_OTV. Entering new or edit mode sets it, leaving any mode
' first offers to save pending input, and Obraboti_OTV saves and then resets it to Nedef. Saving
' runs ProverkiPredAz_OTV (with ImaPreklop_Art_OTV for date changes) before CistaObrab_OTV writes
' inside one SQL transaction.
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Imports WTrgP.ModZaOtvPoz
Imports WTrgP.modPrv

Partial Public Class ObrSMCenArtProdGen
    Inherits WTrgP.ObrOpst

    Private Structure AkcCeni
        Public Sifra_Art As String
        Public AkcCena As Decimal
        Public IdCen1 As Integer
        Public Sifra_Art_Orig As String
        Public Id_Za_Zatv As Integer
        Public DatumNabC As DateTime
    End Structure

    ''' <summary>
    ''' Panel mode. Only Nov and Izmena get a mode label and a save prompt when the user leaves.
    ''' Nedef and Browse make Obraboti_OTV report that nothing changed.
    ''' </summary>
    Private Enum TekOperac
        Nedef = 0
        Nov = 1
        Izmena = 2
        Browse = 3
    End Enum

    ''' <summary>
    ''' True only when the id and article both equal the cached pair and bTekCenVerif is set. A
    ''' matching id and article with the flag cleared returns False.
    ''' </summary>
    Private Function Od_Org_Zemeno_W(ByVal wSegaArt As String, ByVal wSegaId As Integer) As Boolean
        If wSegaId = bTekCen_ID_Org_W AndAlso wSegaArt = bTekCen_SifArt_Org_W AndAlso bTekCenVerif Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Reads the id from lbltxtWIDCen and the article from txtWArt, and exits when the cache is
    ''' non-empty and already verified for that exact pair.
    ''' </summary>
    Private Sub Obezb_Org_W()
        Dim wIdOrg As Integer = Konv.TxtVoInt(lbltxtWIDCen.Text.Trim)
        Dim wSifArt As String = Me.txtWArt.Text.Trim
        If Not acSmCenArtPr_Org_W Is Nothing AndAlso acSmCenArtPr_Org_W.Length > 0 AndAlso wIdOrg = bTekCen_ID_Org_W AndAlso wSifArt = bTekCen_SifArt_Org_W AndAlso bTekCenVerif Then
            Exit Sub
        End If
        ' Reloads only when the id is zero or the cache is empty. A non-empty cache with a
        ' non-zero id is kept as it is, even when the id or article differs from the cached pair.
        If wIdOrg = 0 OrElse acSmCenArtPr_Org_W Is Nothing OrElse acSmCenArtPr_Org_W.Length <= 0 Then
            Dim wMsgErr As String = ""
            If Not BazaTenokSMCenArtProd.PodigniGrOrgZaArt(wSifArt, acSmCenArtPr_Org_W, wMsgErr) Then
                ' A failed load with an empty error text shows nothing to the user.
                If wMsgErr <> "" Then
                    MsgBox(wMsgErr)
                End If
            End If
        End If
    End Sub

#Region "Cena za nabavka"
    ''' <summary>
    ''' Opens the purchase-price history for the article in txtArt, with both period bounds set to
    ''' today. An empty article does nothing, and any exception is shown as a message box instead of
    ''' propagating.
    ''' </summary>
    Private Sub cmdIstorNabC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdIstorNabC.Click
        Try
            If Me.txtArt.Text.Trim = "" Then Exit Sub
            Call IzvDM5.PreglEffNabCeni("G", Me.txtArt.Text, True, System.DateTime.Today, System.DateTime.Today, "")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
#End Region

#Region "DDD"
    ''' <summary>
    ''' Leaves the list with a single blank row. The clear and the add sit between PocniCrtanje and
    ''' ZavrsiCrtanjeBezFokus, so the list is drawn once.
    ''' </summary>
    Private Sub Cisti_DDD()
        With Me.lstCenDob_DDD
            .PocniCrtanje()
            .BrisiLista()
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds the condition list for an article and keeps only rows whose Vazi_Do is not before
    ''' the server's date and whose Aktiven is "D". A row ending exactly on the server date stays,
    ''' one that ended the day before is dropped. A failed load shows no message and leaves just the
    ''' trailing blank row.
    ''' </summary>
    Private Sub Napolni_DDD(ByVal wSifArt As String)
        Dim cAktAkcStav() As BazaTenokSMCenDob.SMCenDobAktSta
        Dim i, ub As Integer
        Dim wRed() As String
        Dim wEk As Boolean
        Dim wMsgGreska As String
        Dim wRedic() As String
        Dim j As Integer
        With lstCenDob_DDD
            .PocniCrtanje()
            .BrisiLista()
        End With
        wMsgGreska = ""
        wEk = False ' podesi dali ja ima
        If BazaTenokSMCenDob.PodigniAktUslStavki(wSifArt, cAktAkcStav, wMsgGreska) Then
            If cAktAkcStav IsNot Nothing Then
                ub = cAktAkcStav.Length - 1
                For i = 0 To ub
                    j = i
                    If cAktAkcStav(j).Vazi_Do >= bDenesNaServerot AndAlso cAktAkcStav(j).Aktiven = "D" Then
                        ' Column order is id, from, to, group number, rebate 1, cascade flag,
                        ' rebate 2, rebate 3, type and active. Rebates use "0.##", so 12.5 shows
                        ' as "12.5" and 10 as "10".
                        wRedic = New String() {cAktAkcStav(j).SmCenDobId.ToString("0"), cAktAkcStav(j).Vazi_Od.ToShortDateString _
                           , cAktAkcStav(j).Vazi_Do.ToShortDateString, cAktAkcStav(j).Broj_PresmGrupa.ToString("0") _
                           , cAktAkcStav(j).RabatProc1.ToString("0.##"), cAktAkcStav(j).Kaskadno, cAktAkcStav(j).RabatProc2.ToString("0.##") _
                           , cAktAkcStav(j).RabatProc3.ToString("0.##"), cAktAkcStav(j).TipRedAkc, cAktAkcStav(j).Aktiven}
                        wRed = wRedic
                        lstCenDob_DDD.DodajRedica(wRed)
                    End If
                Next
            End If
        End If
        ' Ends with a blank row, the same as Cisti_DDD, so an empty result looks the same as a
        ' cleared list.
        With lstCenDob_DDD
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub
#End Region

#Region "OTV"

    ''' <summary>
    ''' Any start date earlier than the server date is replaced by the server date. If the server
    ''' date is the 10th and the 8th is entered, the field becomes the 10th.
    ''' </summary>
    Private Sub txtVaziOd_OTV_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVaziOd_OTV.Validated
        If txtVaziOd_OTV.Value < bDenesNaServerot Then
            Dim wOFD As DateTime = bDenesNaServerot
            txtVaziOd_OTV.Value = wOFD
        End If
    End Sub

    ''' <summary>
    ''' The end date gets the same lower bound as the start date. The check that the end is not
    ''' before the start is left to ProverkiPredAz_OTV.
    ''' </summary>
    Private Sub txtVaziDo_OTV_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVaziDo_OTV.Validated
        If txtVaziDo_OTV.Value < bDenesNaServerot Then
            Dim wOFD As DateTime = bDenesNaServerot
            txtVaziDo_OTV.Value = wOFD
        End If
    End Sub

    ''' <summary>
    ''' Clears first, then sets Nov, so the mode label and the editable state describe an empty new
    ''' header.
    ''' </summary>
    Private Sub VleziVoModVnes_OTV()
        Me.Iscisti_OTV()
        Me.bTekOperac_OTV = TekOperac.Nov
        Call Me.SetDaliMozeEditOperac_OTV()
        Call Me.Polinja_Pri_Nov_OTV()
        Me.txtImeAkcCen_OTV.Focus()
        Me.txtImeAkcCen_OTV.SelectAll()
        Call PostaviReadOnly_OTV(False)
    End Sub

    ''' <summary>
    ''' Toggles the name and both date fields together and repaints the group box with the read-only
    ''' or the edit colour. The labels are recoloured through GeneralnoOboiLbl with the same colour.
    ''' </summary>
    Private Sub PostaviReadOnly_OTV(ByVal wReadOnly As Boolean)
        With Me
            .txtImeAkcCen_OTV.ReadOnly = wReadOnly
            .txtVaziOd_OTV.Enabled = Not wReadOnly
            .txtVaziDo_OTV.Enabled = Not wReadOnly

            If wReadOnly Then
                grboxTek_OTV.BackColor = MyBase.BojaPozadina
            Else
                grboxTek_OTV.BackColor = Me.BojaEdit
            End If
            GeneralnoOboiLbl(grboxTek_OTV, grboxTek_OTV.BackColor)
        End With
    End Sub

    ''' <summary>
    ''' The dates reset to the local machine's date, not the server date used by the validators.
    ''' CistaObrab_OTV inserts a new header whenever the id read from the cleared label is not
    ''' positive.
    ''' </summary>
    Private Sub Iscisti_OTV()
        With Me
            .lbltxtIdAkcCen_OTV.Text = ""
            .txtImeAkcCen_OTV.Text = ""
            .txtVaziOd_OTV.Value = DateTime.Today
            .txtVaziDo_OTV.Value = DateTime.Today
            .txtVaziOd_OTV.Enabled = True
            .txtVaziDo_OTV.Enabled = True
        End With
    End Sub

    Private Sub SetDaliMozeEditOperac_OTV()
        If Me.bTekOperac_OTV = TekOperac.Izmena Then
            Me.lblTekOperac_OTV.Text = resTek.GetStrRob("akc-odbaza")
        ElseIf Me.bTekOperac_OTV = TekOperac.Nov Then
            Me.lblTekOperac_OTV.Text = resTek.GetStrRob("akc-nov")
        Else
            Me.lblTekOperac_OTV.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Any unsaved new or edited header is offered for saving before the fields are cleared for a
    ''' new one.
    ''' </summary>
    Private Sub cmdNovAkcCen_OTV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNovAkcCen_OTV.Click
        Me.PrasajSrediPotvrda_OTV()
        Me.VleziVoModVnes_OTV()
    End Sub

    ''' <summary>
    ''' Offers to save pending work, lists the headers of type "A" in a selection dialog, and loads
    ''' the chosen one when its id is positive.
    ''' </summary>
    Private Sub cmdEditAkcCen_OTV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEditAkcCen_OTV.Click
        Me.PrasajSrediPotvrda_OTV()
        Dim ds As New DataSet
        Dim cGlavaCen As BazaTenokSmCenProdGrupen.SMCenProdGrupen
        Dim wMsgGreska As String
        Dim wStrIdCenGlava As String
        Dim wIdCenGlava As Integer
        Dim IstaDesk As Boolean = False
        wMsgGreska = Nothing
        If BazaTenokSmCenProdGrupen.PodigniIdniCenProdGrupen("A", ds, wMsgGreska) Then
            ' A failed list load shows nothing here and falls through to the mode decision below.
            If ds.Tables(0).Rows.Count >= 1 Then
                Dim wFrmSpisCen As New frmSelektAkcCen(ds.Tables(0))
                wFrmSpisCen.ShowDialog()
                wStrIdCenGlava = wFrmSpisCen.OdbranCenId
                wFrmSpisCen.Dispose()
                wIdCenGlava = Konv.ObjVoInt(wStrIdCenGlava)
                If wIdCenGlava > 0 Then
                    If BazaTenokSmCenProdGrupen.PodigniCenProdGrupenGlava(wIdCenGlava, cGlavaCen, wMsgGreska) _
                      Then
                        Call Me.PostaviReadOnly_OTV(False)
                        Call Me.Napolni_OTV(cGlavaCen)
                        IstaDesk = True
                    End If
                End If
            Else
                Msg.Kazi("nema-akciski-cenovnici")
            End If
        End If
        ' The mode depends on the id label, not on whether this load succeeded. If a header was
        ' already shown and the dialog returns no id, that header stays in edit mode; otherwise
        ' the panel is reset.
        If Konv.TxtVoInt(lbltxtIdAkcCen_OTV.Text) > 0 Then
            Me.txtImeAkcCen_OTV.Focus()
            Me.bTekOperac_OTV = TekOperac.Izmena
            Call Me.SetDaliMozeEditOperac_OTV()
        Else
            Me.Odnovo_OTV(True)
        End If
    End Sub

    ''' <summary>
    ''' Copies the stored header into the panel, including its dates even when they lie in the past.
    ''' </summary>
    Private Sub Napolni_OTV(ByVal cGlavaCen As BazaTenokSmCenProdGrupen.SMCenProdGrupen)
        With Me
            .lbltxtIdAkcCen_OTV.Text = cGlavaCen.SmCenArtProdGrupenId.ToString
            .txtImeAkcCen_OTV.Text = cGlavaCen.SmCenProdAkc_Ime
            .txtVaziOd_OTV.Value = cGlavaCen.Vazi_Od
            .txtVaziDo_OTV.Value = cGlavaCen.Vazi_Do
            ' A start date that has already passed is locked. If the field stayed enabled,
            ' txtVaziOd_OTV_Validated could replace that stored start with the server date. The
            ' end date stays editable either way.
            If txtVaziOd_OTV.Value < bDenesNaServerot Then
                Me.txtVaziOd_OTV.Enabled = False
                Me.txtVaziDo_OTV.Enabled = True
            Else
                Me.txtVaziOd_OTV.Enabled = True
                Me.txtVaziDo_OTV.Enabled = True
            End If
        End With
    End Sub

    ''' <summary>
    ''' Prompts only in Nov or Izmena mode, so calling it with no active edit is harmless.
    ''' </summary>
    Private Sub PrasajSrediPotvrda_OTV()
        If Me.bTekOperac_OTV = TekOperac.Izmena Then
            Call PrasajPriIzm_OTV()
        ElseIf Me.bTekOperac_OTV = TekOperac.Nov Then
            Call Me.PrasajPriNov_OTV()
        End If
    End Sub

    ''' <summary>
    ''' A new header with a blank name is dropped without asking.
    ''' </summary>
    Private Sub PrasajPriNov_OTV()
        If Me.txtImeAkcCen_OTV.Text.Trim = "" Then Exit Sub
        If Msg.Norrelor("dali-vnesi-nov-podatok", DaNe.Ne, True) Then
            Call Me.Obraboti_OTV()
        End If
    End Sub

    ''' <summary>
    ''' Returns the panel to the idle state: mode Nedef, empty fields, read-only colours.
    ''' </summary>
    Private Sub Odnovo_OTV(ByVal wDaliFokusArt As Boolean)
        Me.bTekOperac_OTV = TekOperac.Nedef
        Call Me.SetDaliMozeEditOperac_OTV()
        Call Me.Iscisti_OTV()
        Call PostaviReadOnly_OTV(True)
    End Sub

    Private Sub PrasajPriIzm_OTV()
        If Msg.Norrelor("dali-vnesi-izmenet-podatok", DaNe.Ne, True) Then
            Call Me.Obraboti_OTV()
        End If
    End Sub

    ''' <summary>
    ''' A blank name exits without resetting. In Browse or Nedef mode the user is told there are no
    ''' changes and the panel is reset.
    ''' </summary>
    Private Sub Obraboti_OTV()
        If Me.txtImeAkcCen_OTV.Text.Trim = "" Then Exit Sub
        If Me.bTekOperac_OTV = TekOperac.Browse OrElse Me.bTekOperac_OTV = TekOperac.Nedef Then
            Call Msg.Kazi("nema-promeni")
            Call Me.Odnovo_OTV(True)
            Exit Sub
        End If
        ' The processing button is disabled only while saving. Odnovo_OTV then runs whether the
        ' save succeeded, failed validation or rolled back, so the entered values are cleared in
        ' every case.
        Me.cmdObrabotka.Enabled = False
        Call Me.CistaObrab_OTV()
        Me.cmdObrabotka.Enabled = True
        Call Me.Odnovo_OTV(True)
    End Sub

    Private Sub Polinja_Pri_Nov_OTV()
        Call Me.Iscisti_OTV()
    End Sub

    ''' <summary>
    ''' Runs the checks in order and stops at the first failure with its message. The end must not
    ''' be before the start, the name must not be blank, and the end must not be before the server
    ''' date.
    ''' </summary>
    Private Shared Function ProverkiPredAz_OTV(ByVal cGlavaDok As BazaTenokSmCenProdGrupen.SMCenProdGrupen, ByRef wImaPromenaDat As Boolean) As Boolean
        Dim wDatSever As DateTime

        If cGlavaDok.Vazi_Do < cGlavaDok.Vazi_Od Then
            Call Msg.Kazi("vaznost-od-do-opseg")
            Return False
        End If

        If cGlavaDok.SmCenProdAkc_Ime.Trim = "" Then
            Call Msg.Kazi("ime-cenovnik")
            Return False
        End If

        wDatSever = DatVre.DatumNaServerot(True)
        If cGlavaDok.Vazi_Do < wDatSever Then
            Call Msg.Kazi("nema-vns-star-datum")
            Return False
        End If
        ' Applies only when the parameter is positive. With 7 days and a server date of the 10th,
        ' a start on the 17th passes and one on the 18th is rejected.
        If TekParam.SmProdMaxDenoviIdnaAkcija > 0 Then
            If wDatSever.AddDays(TekParam.SmProdMaxDenoviIdnaAkcija) < cGlavaDok.Vazi_Od Then
                Call Msg.Kazi("nedozv-idna-akcija")
                Return False
            End If
        End If

        ' A span is rejected when the start plus the limit is on or before the end. With a 30-day
        ' limit and a start on the 1st, an end on the 31st is rejected and one on the 30th passes.
        If TekParam.SmProdMaxTraenjeDenoviAkcija > 0 Then
            If cGlavaDok.Vazi_Od.AddDays(TekParam.SmProdMaxTraenjeDenoviAkcija) <= cGlavaDok.Vazi_Do Then
                Call Msg.Kazi("nedozv-traenje-akcija")
                Return False
            End If
        End If
        ' For an existing header, the stored dates are compared with the new ones. If they differ,
        ' the user must confirm, and no article row of the header may overlap another price list
        ' under the new dates. Only then is wImaPromenaDat set for CistaObrab_OTV. If the
        ' comparison call returns False, the dates are treated as unchanged.
        wImaPromenaDat = False
        Dim wImaIstaVaznost As String = "D"
        If cGlavaDok.SmCenArtProdGrupenId > 0 AndAlso _
        BazaTenokSMCenArtProd.Obezbedi_Ista_Vaznost_Akcija(cGlavaDok.SmCenArtProdGrupenId, cGlavaDok.Vazi_Od, cGlavaDok.Vazi_Do _
                                                                , wImaIstaVaznost) Then
            If wImaIstaVaznost = "N" Then
                If Not Msg.Norrelor("akc-smenil-vaznost", DaNe.Ne, True) Then Return False
                If ImaPreklop_Art_OTV(cGlavaDok.SmCenArtProdGrupenId, cGlavaDok) Then
                    Return False
                End If
                wImaPromenaDat = True
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Loads the article rows that belong to the group header and gives each one the new header
    ''' dates. Each row is checked for overlap with other price lists, and the first overlap is
    ''' reported with its article and id and returns True. A failed load returns False.
    ''' </summary>
    Private Shared Function ImaPreklop_Art_OTV(ByVal wIdGrupenCenovnik As Integer, ByVal cGlavaDokGrupen As BazaTenokSmCenProdGrupen.SMCenProdGrupen) As Boolean
        Dim cSmCenArtProd() As BazaTenokSMCenArtProd.SMCenArtProdGlava
        Dim ub, i As Integer
        Dim wImaPreklop As Boolean = False
        Dim wIdPreklop As Integer = 0
        Dim wIdPreklopLinija As Integer = 0
        Dim wMsgGreska As String
        If BazaTenokSMCenArtProd.PodigniCenGrupenID(wIdGrupenCenovnik, cSmCenArtProd, wMsgGreska) Then
            If cSmCenArtProd IsNot Nothing Then
                ub = cSmCenArtProd.Length - 1
                Dim j As Integer
                For i = 0 To ub
                    j = i
                    cSmCenArtProd(j).Vazi_Od = cGlavaDokGrupen.Vazi_Od
                    cSmCenArtProd(j).Vazi_Do = cGlavaDokGrupen.Vazi_Do
                    ' The outcome depends only on wIdPreklop being positive, whatever
                    ' ImaPreklopuvanje returns.
                    If Not BazaTenokSMCenArtProd.ImaPreklopuvanje(cSmCenArtProd(i), wIdPreklop, wIdPreklopLinija) OrElse wIdPreklop > 0 Then
                        If wIdPreklop > 0 Then
                            Call Msg.Kazi("preklop-so-cenovnik", ".Art:" & cSmCenArtProd(i).Sifra_Art & " Id:" & wIdPreklop.ToString)
                            Return True
                        End If
                    End If
                Next
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Builds the header from the panel with type "A" and active "D", validates it, and writes it
    ''' in a transaction on the shared connection modPrv.cn.
    ''' </summary>
    Private Sub CistaObrab_OTV()
        Dim cGlavaDok As BazaTenokSmCenProdGrupen.SMCenProdGrupen
        Dim wMsgGreska As String = ""
        Dim wSqlTrans As SqlTransaction
        Dim wImaPromenaDat As Boolean

        cGlavaDok.SmCenArtProdGrupenId = Konv.TxtVoInt(lbltxtIdAkcCen_OTV.Text)
        cGlavaDok.SmCenProdAkc_Ime = txtImeAkcCen_OTV.Text.Trim
        cGlavaDok.Vazi_Od = txtVaziOd_OTV.Value
        cGlavaDok.Vazi_Do = txtVaziDo_OTV.Value
        cGlavaDok.TipRedAkc = "A"
        cGlavaDok.Aktiven = "D"
        If Not ProverkiPredAz_OTV(cGlavaDok, wImaPromenaDat) Then Exit Sub
        Try
            wSqlTrans = modPrv.cn.BeginTransaction
            Dim wStatus As Boolean = True
            ' A positive id updates the header. When the validity changed, SetVaznostArtAkcija
            ' runs in the same transaction, so the header and its article rows change together or
            ' not at all. A non-positive id inserts a new header.
            If cGlavaDok.SmCenArtProdGrupenId > 0 Then
                wStatus = BazaTenokSmCenProdGrupen.IzmeniCenGlava(cGlavaDok, wSqlTrans, wMsgGreska)
                If wStatus Then
                    If wImaPromenaDat Then
                        wStatus = BazaTenokSmCenProdGrupen.SetVaznostArtAkcija(cGlavaDok, wSqlTrans, wMsgGreska)
                    End If
                End If
            Else
                wStatus = BazaTenokSmCenProdGrupen.ZacuvajCenProdGlava(cGlavaDok, wSqlTrans, wMsgGreska)
            End If
            If Not wStatus Then
                wSqlTrans.Rollback()
                If wMsgGreska <> "" Then
                    MsgBox(wMsgGreska)
                End If
            Else
                wSqlTrans.Commit()
            End If
        Catch ex As Exception
            ' The rollback may itself fail, for example when BeginTransaction threw and wSqlTrans
            ' was never assigned. That failure is ignored so the original error is still shown.
            Try
                wSqlTrans.Rollback()
            Catch ex1 As Exception

            End Try
            If wMsgGreska <> "" Then
                MsgBox(wMsgGreska)
            End If
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Offers three report choices and runs the report with "S" for choice 3, "N" for choice 2, and
    ''' "A" for any other value, including the starting value 1. A confirmed result of 0 cancels.
    ''' </summary>
    Private Sub IzvrsiPrikaz_Otv()
        Dim wPrasanje As Integer = 1
        Dim arrGotovosOpstDok(2) As String
        arrGotovosOpstDok(0) = resTek.GetStrRob("akt-akcii")
        arrGotovosOpstDok(1) = resTek.GetStrRob("izminati-akcii")
        arrGotovosOpstDok(2) = resTek.GetStrRob("site-akcii")
        If Izbor.OpciiGrp("p-pecati", arrGotovosOpstDok, wPrasanje) Then
            If wPrasanje = 0 Then Exit Sub
        End If
        If wPrasanje = 3 Then
            Call IzvSMR.SMCenProdGrupen("G", "S")
        ElseIf wPrasanje = 2 Then
            Call IzvSMR.SMCenProdGrupen("G", "N")
        Else
            Call IzvSMR.SMCenProdGrupen("G", "A")
        End If
    End Sub

#End Region
End Class
