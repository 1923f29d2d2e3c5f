' Handles keys for the item-entry part of a document form and wraps several dialogs that edit the
' form's extra item lists. LstEdFrm_KeyDown is attached to bVoForma.KeyDown and tests key
' combinations in a fixed order. For many keys it chooses between an item-level action when
' bAktiven is true and a form-level action on bVoForma otherwise, and it returns after the first
' match. AmbIfcNorrelor opens a NorrelorKatAmb dialog in one of several modes and keeps its rows
' in bacAmbStavki. VnesiDokRaspr totals the kolic column of MojList for a NorrelorDokRasprGrid
' dialog, which fills bacDokRasprStavki. DodajHandleri wires the item text boxes: entering one
' switches to item mode through NapredStavki when bGledajStavki is set, and Escape leaves item
' mode through ProbajNazadStavki.
Imports Typ = WTrgP.MaskDokr.TipoviMaskaDokr
Partial Public Class MaskDokrStavki

    ''' <summary>
    ''' Because each matched branch returns, only one action runs per key press, and the order of
    ''' the tests decides which one wins. A combination that no branch matches leaves e.Handled
    ''' false.
    ''' </summary>
    Private Sub LstEdFrm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles bVoForma.KeyDown

        If (e.KeyCode = Keys.F4 AndAlso Not e.Alt) Then

            ' F4 without Alt: in item mode it calls PrikKartica with the sender, otherwise it asks
            ' the form for PrevzOdDokAct.
            If (bAktiven) Then
                PrikKartica(sender, Nothing)

            Else

                bVoForma.PrevzOdDokAct()

            End If

            e.Handled = True
            Return

        End If

        If (e.KeyCode = Keys.F4 AndAlso e.Alt) Then

            bVoForma.PrevzSoKompenz()
            e.Handled = True
            Return

        End If

        ' Alt+R acts only when TekParam.TrajnArt is "D". With any other value no later test
        ' matches R, so the press stays unhandled.
        If (e.Alt AndAlso e.KeyCode = Keys.R AndAlso TekParam.TrajnArt = "D") Then

            VidiTrajn()

            e.Handled = True
            Return

        End If

        ' F12 moves focus from txtKolic or txtCena to SlobTekstUsl, and from SlobTekstUsl back to
        ' txtKolic. From any other control it returns without marking the key handled.
        If (e.KeyCode = Keys.F12) Then

            If (bVoForma.ActiveControl Is txtKolic OrElse bVoForma.ActiveControl Is txtCena) Then

                bVoForma.ActiveControl = bVoForma.SlobTekstUsl
                e.Handled = True

            ElseIf (bVoForma.ActiveControl Is bVoForma.SlobTekstUsl) Then

                bVoForma.ActiveControl = txtKolic
                e.Handled = True

            End If

            Return

        End If

        ' Alt+T and Alt+D share one branch. When bVoForma.SlobTekstRasiren is already true the
        ' press calls ToggleDefKontrola(False); otherwise it calls OdiVoSlobTekst.
        If ((e.KeyCode = Keys.T And e.Alt) OrElse (e.KeyCode = Keys.D And e.Alt)) Then

            If (bVoForma.SlobTekstRasiren) Then

                ToggleDefKontrola(False)
            Else

                OdiVoSlobTekst(Nothing, Nothing)

            End If

            e.Handled = True

            Return

        End If

        If (e.KeyCode = Keys.G And e.Alt) Then

            If (bVoForma.SlobTekstRasirenG) Then

                ToggleDefKontrola(False)
            Else

                OdiVoSlobTekstG(Nothing, Nothing)

            End If

            e.Handled = True

            Return

        End If

        ' F9 in item mode calls PrikSpecKart. Outside item mode, PrevzRealNar = "D" takes
        ' precedence over the fixed-price settings. When neither holds, e.Handled stays false.
        If (e.KeyCode = Keys.F9 AndAlso Not e.Alt) Then

            If (bAktiven) Then

                PrikSpecKart(sender, Nothing)
                e.Handled = True

            Else

                If (bVoForma.PrevzRealNar = "D") Then

                    bVoForma.PrevzOdRealNarAct()
                    e.Handled = True

                ElseIf (TekParam.CeniFixKolku > 0 OrElse TekParam.KonfICeni = "D" OrElse TekParam.KonfICeni = "C") Then

                    bVoForma.PrasajFixniCeni()
                    e.Handled = True

                End If

            End If

            Return

        End If

        ' F5 is always marked handled and chooses between OdiNaStavka and the form's
        ' PrevzOdScanpalAct.
        If (e.KeyCode = Keys.F5) Then

            If (bAktiven) Then

                OdiNaStavka(Nothing, Nothing)
            Else

                bVoForma.PrevzOdScanpalAct()

            End If

            e.Handled = True

            Return

        End If

        If (e.KeyCode = Keys.F7 AndAlso Not e.Alt) Then

            If (bAktiven) Then

                PrikSiteOeZaliha(sender, Nothing)

            Else

                bVoForma.PrevzOdProfraAct()

            End If

            e.Handled = True
            Return

        End If

        ' F6 passes True to ToggleDefKontrola whatever bAktiven is, while the Alt+T/D/G branches
        ' pass False.
        If (e.KeyCode = Keys.F6 And Not e.Alt) Then

            ToggleDefKontrola(True)
            e.Handled = True
            Return

        End If


        If (e.KeyCode = Keys.F10) Then

            If (bAktiven) Then

                NajdiArtiklPoSifra(Nothing, Nothing)

            Else

                bVoForma.SaldoKup(Nothing, Nothing)

            End If
            e.Handled = True
            Return

        End If


        ' F11 in item mode follows a chain. KonvZelezo = "D" wins first. Next it beeps when
        ' CeniFixKolku < 1 or bFceAnaliza is false; for example, CeniFixKolku = 0 beeps even when
        ' bFceAnaliza is true. Only when SkrijBtnFix is not "D", focus is in txtCena, txtKolic or
        ' txtPCena, and an article code is entered does focus move to txtFceCena1.
        If (e.KeyCode = Keys.F11) Then

            'KONV ŽELEZO
            If (bAktiven) Then

                If (TekParam.KonvZelezo = "D") Then

                    Inteli_1_od_4_Polinja()

                ElseIf (TekParam.CeniFixKolku < 1 OrElse bFceAnaliza = False) Then

                    Beep()

                ElseIf (bVoForma.SkrijBtnFix <> "D") Then

                    If (bVoForma.ActiveControl Is txtCena OrElse bVoForma.ActiveControl Is txtKolic OrElse bVoForma.ActiveControl Is txtPCena) Then

                        If (txtSifraArt.Text.Trim <> "") Then

                            ' The field that had focus is stored in bBeseVoTxt before focus moves
                            ' into the txtFce fields.
                            bBeseVoTxt = bVoForma.ActiveControl
                            'ВЛЕЗ

                            If (bFcePrikazan = False) Then

                                bFcePrikazan = True
                                pnlFce.Visible = bFcePrikazan

                                If (bFcePrikazan) Then

                                    PrikFceSite()

                                End If
                                bFceForsiran = True

                            End If

                            bVoForma.ActiveControl = txtFceCena1

                        Else

                            Beep()

                        End If
                    Else
                        Beep()
                    End If
                End If

            Else
                ' Outside item mode F11 does something only when focus is in one of the eight
                ' txtFce fields. Every F11 press is marked handled.
                Dim aktivna As Control = bVoForma.ActiveControl
                If (aktivna Is txtFceCena1 OrElse aktivna Is txtFceCena2 OrElse aktivna Is txtFceCena3 OrElse _
                    aktivna Is txtFceMarza1 OrElse aktivna Is txtFceMarza2 OrElse aktivna Is txtFceMarza3 OrElse _
                    aktivna Is txtFceMarzaFak OrElse aktivna Is txtFceCenaFak) Then
                    VratiSeVoRedovnoPole()
                End If
            End If
            e.Handled = True
            Return


        End If

        If (e.Alt AndAlso e.KeyCode = Keys.C) Then

            StaviNabcOdSoa()
            e.Handled = True

            Return
        End If

        If (e.Alt AndAlso e.KeyCode = Keys.P) Then

            e.Handled = True

            ' The dialog is shown modally with MojDokr.NemaStavki and disposed once it closes.
            Dim obj As PrikNeispor
            obj = New PrikNeispor(bVoForma.MojDokr.NemaStavki)
            obj.ShowDialog()
            obj.Dispose()

            Return
        End If

        'DOKRASPR
        If (e.Alt AndAlso e.KeyCode = Keys.A) Then

            e.Handled = True
            CistoAmb()
            Return
        End If

        If ((e.KeyCode = Keys.I And e.Alt)) Then

            If (bAktiven) Then

                VmetniRed()
                e.Handled = True

            End If

            Return
        End If

        If (e.KeyCode = Keys.O AndAlso e.Alt) Then

            bVoForma.PredlOptZal()
            Return

        End If
        'End - koef
        If (e.KeyCode = Keys.End And bVoForma.ActiveControl Is txtKolic) Then

            VidiElegKonv()
            Return
        End If
        'KOMERCIJALNI USLOVI
        If (e.Alt AndAlso e.KeyCode = Keys.K) Then

            OsveziOdKomercUsl()

            Return
        End If

        ' Alt+M checks the trimmed article code against the header's txtSifra_oe text and the
        ' txtDatum_dok value.
        If (e.Alt AndAlso e.KeyCode = Keys.M) Then

            Dim wSif_OE As String
            Dim wDatDok As Date

            wSif_OE = bVoForma.txtSifra_oe.Text.Trim
            wDatDok = bVoForma.txtDatum_dok.Value

            ProveriArtVoPerCenPoOrgEd(txtSifraArt.Text.Trim, wSif_OE, wDatDok)

            Return
        End If

    End Sub

    ''' <summary>
    ''' Forwards the document's Znak, MojList and the current bacAmbStavki to
    ''' NorrelorKatAmb.CelosnoZamenetaAmbalaza.
    ''' </summary>
    Public Sub CelosnoZamenetaAmb()

        NorrelorKatAmb.CelosnoZamenetaAmbalaza(bVoForma.MojDokr.Znak, MojList, bacAmbStavki)

    End Sub

    ''' <summary>
    ''' VnesiNanovo and IspravkaVneseno differ only in the KakoPopolniVrateno mode they pass.
    ''' DaliPecati receives the dialog's print choice only when the dialog returns a result.
    ''' </summary>
    Public Function VnesiNanovo(ByRef DaliPecati As Boolean) As Boolean
        Return AmbIfcNorrelor(NorrelorKatAmb.KakoPopolniVrateno.Nisto, DaliPecati)
    End Function

    Public Function IspravkaVneseno(ByRef DaliPecati As Boolean) As Boolean
        Return AmbIfcNorrelor(NorrelorKatAmb.KakoPopolniVrateno.ZapisanoVrateno, DaliPecati)
    End Function

    ''' <summary>
    ''' Opens the dialog in Brisi mode and ignores both its result and its print flag.
    ''' </summary>
    Public Sub CistoAmb()
        AmbIfcNorrelor(NorrelorKatAmb.KakoPopolniVrateno.Brisi, False)
    End Sub

    ''' <summary>
    ''' Returns True only when the dialog has a result and its KakoPotvrda is not PotvrdaNazadNaDok.
    ''' bacAmbStavki is replaced whenever ImaRezultat is true, even when the function then returns
    ''' False. Without a result, DaliPecati keeps its incoming value.
    ''' </summary>
    Private Function AmbIfcNorrelor(ByVal KakoVrateno As NorrelorKatAmb.KakoPopolniVrateno, ByRef DaliPecati As Boolean) As Boolean

        Dim vratenoOK As Boolean = True
        Dim obj As NorrelorKatAmb

        obj = New NorrelorKatAmb(bacAmbStavki, bVoForma.MojDokr, MojList, KakoVrateno)

        obj.ShowDialog()

        If (obj.ImaRezultat) Then

            bacAmbStavki = obj.acAmbStav

            If (obj.KakoPotvrda = NorrelorKatAmb.KakoPopolniPotvrda.PotvrdaNazadNaDok) Then

                vratenoOK = False

            End If

            DaliPecati = obj.PecatiDali
        Else

            vratenoOK = False

        End If

        obj.Dispose()

        Return vratenoOK

    End Function

    ''' <summary>
    ''' Rows are read from 1 to BrojNaRedici, and only rows with a non-empty sifra_art add their
    ''' kolic. For example, rows with kolic 3 and 4.5 plus one row with no code give 7.5. An empty
    ''' list still opens the dialog with 0.
    ''' </summary>
    Public Function VnesiDokRaspr() As Boolean

        Dim wRedB As Integer
        Dim wKolic As Decimal = 0
        Dim wSifra_art As String
        Dim wRedovi As Integer

        wRedovi = MojList.BrojNaRedici

        For wRedB = 1 To wRedovi

            wSifra_art = MojList.Pole("sifra_art", wRedB)

            If (wSifra_art <> "") Then

                wKolic = wKolic + ObjVoDec(MojList.Pole("kolic", wRedB))

            End If

        Next

        Return DokRasprNorrelor(wKolic)

    End Function

    ''' <summary>
    ''' The dialog receives an empty first argument, the current bacDokRasprStavki, the total and
    ''' Sifra_oe as a string. The stored rows are replaced only when MozePotvrda is true; otherwise
    ''' the earlier rows stay and False is returned.
    ''' </summary>
    Private Function DokRasprNorrelor(ByVal wKolic As Decimal) As Boolean

        Dim obj As NorrelorDokRasprGrid
        Dim vratenoOK As Boolean = True

        obj = New NorrelorDokRasprGrid("", bacDokRasprStavki, wKolic, ObjVoStr(bVoForma.MojDokr.Sifra_oe))

        obj.ShowDialog()

        If (obj.MozePotvrda) Then

            bacDokRasprStavki = obj.acDokRaspr

        Else

            vratenoOK = False

        End If
        obj.Dispose()
        Return vratenoOK
    End Function

    Private Sub Dvizi()

        ' Places the list at a fixed point (200, 200) in its container's coordinates.
        MojList.Location = New Point(200, 200)

    End Sub

    ''' <summary>
    ''' Every call attaches another copy of each handler, so a second call would make each Enter and
    ''' KeyDown run its handler twice.
    ''' </summary>
    Private Sub DodajHandleri()

        AddHandler txtSifraArt.Enter, AddressOf Pole_Enter
        AddHandler txtImeArt.Enter, AddressOf Pole_Enter
        AddHandler txtEdMera.Enter, AddressOf Pole_Enter
        AddHandler txtKolic.Enter, AddressOf Pole_Enter
        AddHandler txtCena.Enter, AddressOf Pole_Enter
        AddHandler txtRabat.Enter, AddressOf Pole_Enter
        AddHandler txtPCena.Enter, AddressOf Pole_Enter
        AddHandler txtPakuv.Enter, AddressOf Pole_Enter
        AddHandler txtAltKolic.Enter, AddressOf Pole_Enter
        AddHandler txtPloviOpisEdmera.Enter, AddressOf Pole_Enter
        AddHandler txtDobav.Enter, AddressOf Pole_Enter
        AddHandler txtNarVrska.Enter, AddressOf Pole_Enter
        AddHandler txtPloviUcesOsn.Enter, AddressOf Pole_Enter
        AddHandler txtCRR.Enter, AddressOf Pole_Enter
        AddHandler txtSifBoja.Enter, AddressOf Pole_Enter
        AddHandler txtSifVel.Enter, AddressOf Pole_Enter
        AddHandler txtArtPaket.Enter, AddressOf Pole_Enter
        AddHandler txtAkciiKolku.Enter, AddressOf Pole_Enter
        AddHandler txtPloviUcesOsn.Enter, AddressOf Pole_Enter
        AddHandler txtPloviUcesKol.Enter, AddressOf Pole_Enter

        'ДОДАДЕНО 08.2012
        AddHandler txtSifraArt.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPakuv.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtKolic.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtCena.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtRabat.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPCena.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtAltKolic.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPloviOpisEdmera.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtDobav.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtNarVrska.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPloviUcesOsn.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtCRR.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtSifBoja.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtSifVel.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtArtPaket.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtAkciiKolku.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPloviUcesOsn.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPloviUcesKol.KeyDown, AddressOf Pole_KeyDown

        ' The txtFce fields use Fce_Enter instead of Pole_Enter, so entering them does not run
        ' NapredStavki.
        AddHandler txtFceCena1.Enter, AddressOf Fce_Enter
        AddHandler txtFceMarza1.Enter, AddressOf Fce_Enter
        AddHandler txtFceCena2.Enter, AddressOf Fce_Enter
        AddHandler txtFceMarza2.Enter, AddressOf Fce_Enter
        AddHandler txtFceCena3.Enter, AddressOf Fce_Enter
        AddHandler txtFceMarza3.Enter, AddressOf Fce_Enter
        AddHandler txtFceCenaFak.Enter, AddressOf Fce_Enter
        AddHandler txtFceMarzaFak.Enter, AddressOf Fce_Enter

    End Sub

    ''' <summary>
    ''' Escape in a wired field returns the list to the sifra_art cell and tries to leave item mode.
    ''' It then moves focus to txtSifra_kup for a NaMalo form or to txtIdentif_br for any other mask
    ''' type. Other keys pass through untouched.
    ''' </summary>
    Private Sub Pole_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        If (e.KeyValue = Keys.Escape) Then 'ESCAPE

            MojList.VratiSeVoKelija("sifra_art")

            ProbajNazadStavki()

            If (bVoForma.bTipMaska = Typ.NaMalo) Then

                bVoForma.ActiveControl = bVoForma.txtSifra_kup

            Else

                bVoForma.ActiveControl = bVoForma.txtIdentif_br

            End If

            Return
        End If

    End Sub

    ''' <summary>
    ''' bBeseVoTxt is updated on every entry. NapredStavki runs only when bGledajStavki is set and
    ''' item mode is not already active.
    ''' </summary>
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)

        bBeseVoTxt = bVoForma.ActiveControl


        If (bGledajStavki) Then

            If (bAktiven = True) Then

                Return

            End If

            NapredStavki()

        End If

    End Sub

    ''' <summary>
    ''' Enters item mode, then focuses txtKolic with its text selected so that typing replaces the
    ''' old quantity.
    ''' </summary>
    Public Sub NapredKolic()

        NapredStavki()
        bVoForma.ActiveControl = txtKolic
        txtKolic.SelectAll()

    End Sub

    ''' <summary>
    ''' Keeps the trimmed tariff code as it was when the field was entered.
    ''' </summary>
    Private Sub txtSifraTar_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraTar.Enter

        Me.bBeseSifraTar = txtSifraTar.Text.Trim

    End Sub

    ''' <summary>
    ''' Writes the same bBeseProcMarza as txtMarza_Enter, so whichever of the two ran last sets the
    ''' value.
    ''' </summary>
    Private Function txtPloviMarza_Vlez() As Boolean
        bBeseProcMarza = TxtVoDec(txtPloviMarza.Text)
    End Function

    Private Sub txtMarza_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMarza.Enter

        bBeseProcMarza = TxtVoDec(txtMarza.Text)

    End Sub

    ''' <summary>
    ''' NazadStavki runs only when both bGledajStavki and bAktiven are true. The empty first branch
    ''' covers the case where the list is watched but item mode is not active.
    ''' </summary>
    Public Sub ProbajNazadStavki()

        If (bGledajStavki AndAlso bAktiven = False) Then


        ElseIf (bGledajStavki) Then

            NazadStavki()

        End If

    End Sub

End Class
