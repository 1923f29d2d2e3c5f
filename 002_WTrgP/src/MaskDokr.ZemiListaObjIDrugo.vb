' Fills the document form from the record loaded for SifKup, then rebuilds the object list lstObj.
' ZemiListaObjIDrugo loads the record once and copies its values into the form-level Sega* fields.
' Depending on configuration flags, and on whether the document is new or DrugKomint is set, it
' then writes due days, discount, cash, price type, rep and account into text boxes. It calls each
' box's Validated handler so the document takes up the value. It stops early when the level and
' document type fall on the ban lists; the remaining handlers keep txtSifra_oe, txtBroj_dok and
' MojDokr in step as those fields are entered.
Imports System.Data.SqlClient

Partial Public Class MaskDokr
    Inherits MaskOpst

    ''' <summary>
    ''' wDaliRokUces equal to "N" skips the due-day, discount, cash and rep defaults. DrugKomint
    ''' applies most defaults even to a document that is not new. MozeIsporaka is returned ByRef
    ''' from the loaded record and is left untouched if loading fails. A failed load sets ImaObj to
    ''' "N", so the list stays empty and hidden and MojDokr.Sifra_Obj is cleared.
    ''' </summary>
    Private Sub ZemiListaObjIDrugo(ByVal SifKup As String, ByVal SifObj As String, ByVal DrugKomint As Boolean, ByVal wDaliRokUces As String, ByRef MozeIsporaka As String)
        Dim ImaObj As String
        Dim Greska As Greski
        ' The IzlFriFix form type returns before anything is touched, so the list is not even
        ' cleared.
        If bTipMaska = TipoviMaskaDokr.IzlFriFix Then
            Exit Sub
        End If
        Dim wKasaNivo As Decimal
        Dim KomintInfo As New BazaKomint
        Dim wUcesKom, wKasaKom As Decimal
        Dim wRokDNivo, wRokDKom As Integer
        Dim wUcesNivo As Decimal
        Dim brOb As Integer = 0
        ' The list is emptied first, so a failed load or an empty result never leaves entries from
        ' an earlier call; brOb counts only rows added in this call.
        lstObj.BrisiCelaLista()
        Dim wBroiPoseti As Integer
        Dim wCenaNivo, wSifraNivo As String
        Dim wCenaKom As String
        Dim OjcC_Nivo As Integer
        Dim rk As Integer
        Dim lRabatBaza As BazaUslKolRabKomint
        Dim wVid As Integer
        Dim ObjInfoRet As BazaKObj
        Dim rsK As SqlDataReader
        Dim lSifraObj, lImeObj, cmdText As String
        Dim cmd2 As SqlCommand
        Dim wUspesnoIzvrseno As Boolean
        If Not KomintInfo.Podigni(SifKup, PodigniOpcii.Postoecki, Greska) Then
            ImaObj = "N"
            wSifraNivo = ""
        Else
            With KomintInfo
                ' With region enforcement "D", an empty region code shows the "komreg" message and
                ' blanks both region labels; otherwise PrikRegion shows the region.
                If RegionFors = "D" Then
                    If .Sifra_Reg = "" Then
                        Msg.Por("komreg")
                        lbltxtRegion.Text = ""
                        lblImeReg.Text = ""
                    Else
                        PrikRegion(.Sifra_Reg)
                    End If
                End If
                MozeIsporaka = .MozeIsporaka
                KomintTipKup = .TipKup.Trim
                KomintPrivLice = .Priv_Lice
                ' CenPoPodgrTipKup picks the source of the subgroup price key: "1" to "7" take
                ' KDrugo1 to KDrugo7, "K" takes SifKup itself, and any other value falls back to
                ' the trimmed TipKup.
                Select Case CenPoPodgrTipKup
                    Case "1"
                        KomintTipKupZaCenPoPodgr = .KDrugo1
                    Case "2"
                        KomintTipKupZaCenPoPodgr = .KDrugo2
                    Case "3"
                        KomintTipKupZaCenPoPodgr = .KDrugo3
                    Case "4"
                        KomintTipKupZaCenPoPodgr = .KDrugo4
                    Case "5"
                        KomintTipKupZaCenPoPodgr = .KDrugo5
                    Case "6"
                        KomintTipKupZaCenPoPodgr = .KDrugo6
                    Case "7"
                        KomintTipKupZaCenPoPodgr = .KDrugo7
                    Case "K"
                        KomintTipKupZaCenPoPodgr = SifKup
                    Case Else
                        KomintTipKupZaCenPoPodgr = KomintTipKup
                End Select
                ImaObj = .ImaObj
                wUcesKom = .UcesKom
                wKasaKom = .Kasa
                wUcesNivo = .UcesNivo
                wKasaNivo = .KasaNivo
                wSifraNivo = .Sifra_Nivo.Trim
                wCenaNivo = .KojaCenaNivo
                wCenaKom = .KojaCenaKom
                wRokDKom = .Rok_Dosp
                ' Without a level code the level due days are forced to 0, so the level-based
                ' due-day default below writes "0".
                If wSifraNivo = "" Then
                    wRokDNivo = 0
                Else
                    wRokDNivo = .Rok_Dosp_Nivo
                End If
                wBroiPoseti = .BrPoseti
                bForsUcesKom = .ForsUces
                SegaKomintLimit = .LimitDolzi
                SegaKomintGaranc = .Garancija
                SegaKomintSifraTip = .Sifra_Tip
                SegaKomintUcesKol = .Uces_Kol
                SegaKomintKDrugo1 = .KDrugo1
                SegaKomintAneks1 = .Aneks1.Trim
                SegaKomintRabat = .UcesKom
                SegaKojaCenKom = .KojaCenaKom
                SegaKomintSifraVpj = .Sifra_VPJ
                ' UnvFin.ImaLimitPoDiv receives OjcC_Nivo, and any positive result marks a
                ' per-division limit. When LimitPoDiv is not "D", SegaImaLimitPoDiv keeps its
                ' earlier value.
                If LimitPoDiv = "D" Then
                    OjcC_Nivo = 0
                    UnvFin.ImaLimitPoDiv(SifKup, OjcC_Nivo)
                    If OjcC_Nivo > 0 Then
                        SegaImaLimitPoDiv = True
                    Else
                        SegaImaLimitPoDiv = False
                    End If
                End If
                ' With split-article discounts ("V"), SegaKomintUcesKol is reset to 0, then taken
                ' from the entry whose Sifra_Podelba equals the document's division. If several
                ' entries match, the last one wins; if none match, it stays 0.
                If TekParam.PodelArtZaRabat = "V" AndAlso TrebaOpstiUslovi() Then
                    SegaKomintUcesKol = 0
                    lRabatBaza = New BazaUslKolRabKomint
                    lRabatBaza.Sifra_Kup = SifKup
                    If lRabatBaza.SostObj = SostDataObj.DefiniranOdBaza Then
                        For rk = 0 To UBound(lRabatBaza.Stavki)
                            If lRabatBaza.Stavki(rk).Sifra_Podelba = MojDokr.Sifra_Div_OE Then
                                SegaKomintUcesKol = lRabatBaza.Stavki(rk).Rabat
                            End If
                        Next rk
                    End If
                End If
                ' Both tender-price flags are reset on each call. SegaCeniGenerTend needs VlIzl
                ' "I" and TendCeniMat "I", "M", "G" or "2"; the first matching rule then sets
                ' SegaCeniKomintTend. Example: TendCeniMat "M" with VlIzl "I" sets it only when
                ' TipKup is "6". TendCeniMat "2" with VlIzl "V" sets only SegaCeniKomintTend.
                SegaCeniKomintTend = False
                SegaCeniGenerTend = False
                If (TendCeniMat = "I" OrElse TendCeniMat = "M" OrElse _
                    TendCeniMat = "G" OrElse TendCeniMat = "2") AndAlso MojDokr.VlIzl = "I" Then
                    SegaCeniGenerTend = True
                    If TendCeniMat = "I" OrElse TendCeniMat = "G" OrElse TendCeniMat = "2" Then
                        If UnvKomObj.CenKolkuZaKom(SifKup) > 0 Then
                            SegaCeniKomintTend = True
                        ElseIf SpecGrpCenKom = "R" OrElse SpecGrpCenKom = "2" OrElse _
                            SpecGrpCenKom = "S" OrElse SpecGrpCenKom = "5" OrElse SpecGrpCenKom = "P" Then
                            SegaCeniKomintTend = True
                        ElseIf TendCeniMat = "G" AndAlso .TipKup = "6" Then
                            SegaCeniKomintTend = True
                        ElseIf OsnCenKomBazen = "" OrElse wCenaKom = "" Then
                        Else
                            SegaCeniKomintTend = True
                        End If
                    ElseIf TendCeniMat = "M" Then
                        If .TipKup = "6" Then SegaCeniKomintTend = True
                    End If
                ElseIf TendCeniMat = "2" AndAlso MojDokr.VlIzl = "V" Then
                    SegaCeniKomintTend = True
                End If
                ' SegaKomintDozvArt stays False unless AltSifriKomSeDozv is "D" and
                ' UnvKomArt.MozeArtKom changes it.
                SegaKomintDozvArt = False
                If AltSifriKomSeDozv = "D" Then
                    UnvKomArt.MozeArtKom(SifKup, "112233", SegaKomintDozvArt)
                End If
            End With
            ' Only a new document receives the level code; an existing one keeps its stored level.
            If MojDokr.SostObj = SostDataObj.DefiniranNov Then
                MojDokr.Sifra_Nivo = wSifraNivo
                txtNivo.Text = wSifraNivo
            End If
            ' Level due days apply only to Sifra_Za "1" documents that are new or have DrugKomint
            ' set, and only when TrebaOpstiUslovi is False. A "d" in PredlOdNivo leaves txtRok
            ' unwritten.
            If wDaliRokUces <> "N" AndAlso MojDokr.Sifra_Za = "1" Then
                If MojDokr.SostObj = SostDataObj.DefiniranNov OrElse DrugKomint Then
                    If Not TrebaOpstiUslovi() Then
                        If wRokDNivo >= 0 Then
                            If PredlOdNivo.IndexOf("d") >= 0 Then
                                'samo provera a ne i ja sitavam Rok_Dosp od Nivo
                            Else
                                txtRok.Text = wRokDNivo.ToString
                                txtRok_Validated(Nothing, Nothing)
                            End If
                        End If
                    End If
                End If
            End If
            ' This block runs after the level default and can overwrite txtRok. With Sifra_Za "2"
            ' and RokOdDobav "D", Rok_Dobav is used. When the document type equals RokGotovTipd,
            ' BrPoseti is used. Otherwise Rok_Dosp is used, forced to 0 for types accepted by
            ' ImaTipDRok0. Validation runs even when no branch wrote a value.
            If wDaliRokUces <> "N" Then
                If RokOdKom = "D" OrElse RokOdDobav = "D" Then
                    If Not TrebaOpstiUslovi() Then
                        If MojDokr.SostObj = SostDataObj.DefiniranNov OrElse DrugKomint Then
                            If ImaTipDRok0(MojDokr.Sifra_dok) Then wRokDKom = 0
                            If RokOdDobav = "D" AndAlso MojDokr.Sifra_Za = "2" Then
                                txtRok.Text = KomintInfo.Rok_Dobav.ToString
                            ElseIf RokOdKom = "D" AndAlso RokGotovTipd <> "" AndAlso MojDokr.Sifra_dok = RokGotovTipd Then
                                txtRok.Text = wBroiPoseti.ToString
                            ElseIf RokOdKom = "D" Then
                                txtRok.Text = wRokDKom.ToString
                                'Rok za komint 
                            End If
                            txtRok_Validated(Nothing, Nothing)
                        End If
                    End If
                End If
            End If
            If wDaliRokUces <> "N" Then
                ' Discount default for Sifra_Za "1" or "3", tried in order. First, RabatOdKom "D"
                ' with a positive UcesKom. Next, RabatOdKom "U" writes UcesKom when Aneks1 is
                ' empty, and blanks the box when Aneks1 is set but ImaKlauzulaTipD rejects the
                ' type. Otherwise the level discount is used when PredlOdNivo has "R" and it is
                ' positive, else the box is blanked. Example: RabatOdKom "D", UcesKom 0,
                ' PredlOdNivo "R" and UcesNivo 5 give "5".
                If (RabatOdKom = "D" OrElse RabatOdKom = "U" OrElse PredlOdNivo.IndexOf("R") >= 0) AndAlso _
                    (MojDokr.Sifra_Za = "1" OrElse MojDokr.Sifra_Za = "3") Then
                    If Not IsklRabatTipDok(MojDokr.Sifra_dok) Then
                        If MojDokr.SostObj = SostDataObj.DefiniranNov OrElse DrugKomint Then
                            If Not TrebaOpstiUslovi() Then
                                If RabatOdKom = "D" AndAlso wUcesKom > 0 Then
                                    txtUces.Text = wUcesKom.ToString
                                ElseIf RabatOdKom = "U" AndAlso (SegaKomintAneks1 = "" OrElse Not ImaKlauzulaTipD(MojDokr.Sifra_dok)) Then
                                    If SegaKomintAneks1 = "" Then
                                        txtUces.Text = wUcesKom.ToString
                                    Else
                                        txtUces.Text = ""
                                    End If
                                Else
                                    If PredlOdNivo.IndexOf("R") >= 0 AndAlso wUcesNivo > 0 Then
                                        txtUces.Text = wUcesNivo.ToString
                                    Else
                                        txtUces.Text = ""
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Validation and the bBeseUces copy of MojDokr.Uces happen even when the
                    ' guards above left txtUces unchanged.
                    txtUces_Validated(Nothing, Nothing)
                    bBeseUces = MojDokr.Uces
                ElseIf RabatOdKomDob = "D" AndAlso MojDokr.Sifra_Za = "2" Then
                    If Not IsklRabatTipDok(MojDokr.Sifra_dok) Then
                        If MojDokr.SostObj = SostDataObj.DefiniranNov OrElse DrugKomint Then
                            If Not TrebaOpstiUslovi() Then
                                If wUcesKom > 0 Then
                                    txtUces.Text = wUcesKom.ToString
                                Else
                                    txtUces.Text = ""
                                End If
                            End If
                        End If
                    End If
                    txtUces_Validated(Nothing, Nothing)
                    bBeseUces = MojDokr.Uces
                End If
            End If
            If wDaliRokUces <> "N" Then
                ' Cash default for Sifra_Za "1": UcesKom's cash value Kasa when KasaOdKom is "D"
                ' and it is positive, else KasaNivo if positive, else blank. The KasaNivo fallback
                ' is used even when PredlOdNivo has no "K".
                If KasaOdKom = "D" OrElse PredlOdNivo.IndexOf("K") >= 0 Then
                    If MojDokr.Sifra_Za = "1" Then
                        If Not IsklRabatTipDok(MojDokr.Sifra_dok) Then
                            If MojDokr.SostObj = SostDataObj.DefiniranNov OrElse DrugKomint Then
                                If KasaOdKom = "D" AndAlso wKasaKom > 0 Then
                                    txtKasa.Text = wKasaKom.ToString
                                ElseIf wKasaNivo > 0 Then
                                    txtKasa.Text = wKasaNivo.ToString
                                Else
                                    txtKasa.Text = ""
                                End If
                                txtKasa_Validated(Nothing, Nothing)
                            End If
                        End If
                    End If
                End If
            End If
            ' The record's price type applies when CenaOdKom is "D" or "A", whether the document
            ' is new or not, and wCenaKom lies between "1" and "4" by string comparison. "4" maps
            ' to TekParam.CeniFixKolku + 2; for example, CeniFixKolku 3 gives type 5. The level
            ' price type ("1" to "3") is used only when this rule did not apply and PredlOdNivo
            ' has "C".
            If (CenaOdKom = "D" OrElse CenaOdKom = "A") AndAlso MojDokr.Sifra_Za = "1" AndAlso _
                wCenaKom >= "1" AndAlso wCenaKom <= "4" Then
                wVid = Konv.TxtVoInt(wCenaKom)
                If wCenaKom = "4" Then
                    wVid = TekParam.CeniFixKolku + 2
                End If
                MatStavki.PredvidenaCenaDokStavi(wVid)
                PostaviVoMatstavki(wVid, False)
            ElseIf PredlOdNivo.IndexOf("C") >= 0 AndAlso MojDokr.Sifra_Za = "1" Then
                If MojDokr.SostObj = SostDataObj.DefiniranNov OrElse DrugKomint Then
                    If wCenaNivo >= "1" AndAlso wCenaNivo <= "3" Then
                        wVid = Konv.TxtVoInt(wCenaNivo)
                        MatStavki.PredvidenaCenaDokStavi(wVid)
                        PostaviVoMatstavki(wVid, False)
                    End If
                End If
            End If
            If wDaliRokUces <> "N" Then
                ' The rep code is taken from object SifObj when SifObj is given and loads,
                ' otherwise from the record. It is also filled when the box is empty, even on an
                ' existing document.
                If KomercOdKom = "D" AndAlso MojDokr.Sifra_Za = "1" Then
                    ' With the Telnevex screens, unit "5" keeps the rep unchanged.
                    If TekParam.PosebniMaski <> PosebniMaskiMozni.Telnevex OrElse MojDokr.Sifra_oe <> "5" Then
                        If MojDokr.SostObj = SostDataObj.DefiniranNov OrElse DrugKomint OrElse txtSifra_Pat.Text.Trim = "" Then
                            If SifObj <> "" Then
                                ObjInfoRet = New BazaKObj
                                If ObjInfoRet.Podigni(SifKup, SifObj, PodigniOpcii.Postoecki, Greska) Then
                                    txtSifra_Pat.Text = ObjInfoRet.Sifra_Pat.Trim
                                Else
                                    txtSifra_Pat.Text = KomintInfo.Sifra_pat.Trim
                                End If
                            Else
                                txtSifra_Pat.Text = KomintInfo.Sifra_pat.Trim
                            End If
                            txtSifra_pat_Validated(Nothing, Nothing)
                        End If
                    End If
                End If
            End If
            ' For the account, "K" copies it from the record, "D" on a document loaded from the
            ' database keeps the current text, and any other setting blanks it.
            If TekParam.PovekeSmetki = "K" Then
                txtKojaSmetka.Text = KomintInfo.KojaSmetka
            ElseIf TekParam.PovekeSmetki = "D" AndAlso MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
            Else
                txtKojaSmetka.Text = ""
            End If
            ' With PredlIspr "A", txtIspratnica gets a fixed prefix plus the trimmed AltImeKup, or
            ' is blanked when that is empty; it is validated either way.
            If MojDokr.PredlIspr = "A" Then
                If KomintInfo.AltImeKup.Trim = "" Then
                    txtIspratnica.Text = ""
                Else
                    txtIspratnica.Text = "Alt.{ifra " & KomintInfo.AltImeKup.Trim
                End If
                txtIspratnica_Validated(Nothing, Nothing)
            End If
            ' If the trimmed level code appears in the comma list SifNivoZabrFK and the document
            ' type appears in SifNivoZabrTipDok, the code box is cleared and focused. The method
            ' then stops with all earlier defaults already applied and lstObj left empty. An empty
            ' SifNivoZabrTipDok never bans. Example: a list "A, B" and level "B" match after
            ' trimming.
            If SifNivoZabrFK <> "" Then
                Dim vSpisokN() As String = SifNivoZabrFK.Split(","c)
                Dim vSpisokD() As String = New String() {}
                If SifNivoZabrTipDok <> "" Then vSpisokD = SifNivoZabrTipDok.Split(","c)
                Dim vImaN As Boolean
                Dim vImaT As Boolean
                Dim iG As Integer
                For iG = 0 To vSpisokN.Length - 1
                    If wSifraNivo.Trim = vSpisokN(iG).Trim Then
                        vImaN = True
                        Exit For
                    End If
                Next
                If vImaN Then
                    For iG = 0 To vSpisokD.Length - 1
                        If txtSifra_dok.Text.Trim = vSpisokD(iG).Trim Then
                            vImaT = True
                            Exit For
                        End If
                    Next
                    If vImaT Then
                        Msg.Por("nemoze-kup-dok")
                        txtSifra_kup.Text = ""
                        txtSifra_kup.Focus()
                        Exit Sub
                    End If
                End If
            End If
        End If
        ' Objects are read only when ImaObj is "D". Every row is listed, but a row with code "0"
        ' is not counted, so a list holding only "0" ends up hidden.
        If ImaObj = "D" Then
            cmdText = "SP_PregledKObjekti"
            cmd2 = New SqlCommand
            Try
                With cmd2
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = cmdText
                    .Connection = cn
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", SifKup))
                    .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                    .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                    rsK = .ExecuteReader(CommandBehavior.Default)
                    Do While rsK.Read
                        lSifraObj = rsK("Sifra_Obj").ToString
                        lImeObj = rsK("ImeObj").ToString
                        lstObj.Dodaj(lSifraObj, lImeObj)
                        If lSifraObj <> "0" Then brOb = brOb + 1
                    Loop
                    rsK.Close()
                    ' The return value is set only after the reader is closed.
                    If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                        wUspesnoIzvrseno = True
                    Else
                        wUspesnoIzvrseno = False
                    End If
                    ' A nonzero return code discards the rows just read and resets the count; on
                    ' success the entry matching SifObj is selected.
                    If wUspesnoIzvrseno Then
                        lstObj.OdberiZapis(SifObj, False)
                    Else
                        lstObj.BrisiCelaLista()
                        brOb = 0
                    End If
                End With
            Catch ex As Exception
                ' On any exception the message is shown and the reader is closed if open; rows
                ' read before the failure stay in the list and are still counted in brOb.
                wUspesnoIzvrseno = False
                MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
                If rsK IsNot Nothing AndAlso Not rsK.IsClosed Then
                    rsK.Close()
                End If
            End Try
        End If
        ' MojDokr.Sifra_Obj follows the selected entry only when at least one counted object
        ' exists. Otherwise it is cleared, and if lstObj has focus a Tab keystroke moves focus
        ' away before the list is hidden.
        If brOb > 0 Then
            MojDokr.Sifra_Obj = lstObj.SelektiranaSifra
            lstObj.Visible = True
            lblSifra_Obj.Visible = True
        Else
            MojDokr.Sifra_Obj = ""
            If ActiveControl Is lstObj Then
                SendKeys.Send(vbTab)
            End If
            lstObj.Visible = False
            lblSifra_Obj.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' For the listed form types, entering the unit field calls OdPocetok first. An empty box is
    ''' then prefilled from StOE when PredlOEDokVoDokr is "D".
    ''' </summary>
    Private Sub txtSifra_oe_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_oe.Enter
        If bTipMaska = TipoviMaskaDokr.NaMalo OrElse bTipMaska = TipoviMaskaDokr.IzlFriFix OrElse bTipMaska = TipoviMaskaDokr.FixDrgFri OrElse _
            bTipMaska = TipoviMaskaDokr.VlzFri OrElse bTipMaska = TipoviMaskaDokr.Prodavnica Then
            OdPocetok()
        End If
        If PredlOEDokVoDokr = "D" AndAlso txtSifra_oe.Text.Trim = "" Then txtSifra_oe.Text = StOE
    End Sub

    Private Sub txtBroj_dok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBroj_dok.Enter
        ' An empty number box is prefilled with MojDokr.SledenBroj on entry; an existing value is
        ' never overwritten.
        If txtBroj_dok.Text = "" Then txtBroj_dok.Text = MojDokr.SledenBroj
    End Sub

    Private Sub MojDokr_SmenetBroj() Handles MojDokr.SmenetBroj
        ' Keeps the number box in step whenever MojDokr raises SmenetBroj.
        txtBroj_dok.Text = MojDokr.Broj_dok
    End Sub

    Private Sub txtSifra_oe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_oe.Validated

        ' When Zemi.OgraniciSamoNaOrgedVns is set, any other unit typed is replaced by it and the
        ' name label is refreshed, so only that unit can reach MojDokr.
        If Zemi.OgraniciSamoNaOrgedVns <> "" Then
            If txtSifra_oe.Text.Trim <> Zemi.OgraniciSamoNaOrgedVns Then
                txtSifra_oe.Text = Zemi.OgraniciSamoNaOrgedVns
                lblImeOrg.Text = BazaOrgEd.ImeDaj(txtSifra_oe.Text)
            End If
        End If

        MojDokr.Sifra_oe = txtSifra_oe.Text
        ' AltKolicDali "D" becomes "A" when AltKolicAmb is "D"; other values are left as they are.
        If AltKolicAmb = "D" Then
            If MojDokr.AltKolicDali = "D" Then
                MojDokr.AltKolicDali = "A"
            End If

        End If
        MatStavki.bGledajStavki = True
        TekProm.KoiOeZalF12 = txtSifra_oe.Text
        ' StOE feeds the prefill in txtSifra_oe_Enter, so the next empty entry repeats this unit.
        StOE = txtSifra_oe.Text

    End Sub

End Class
