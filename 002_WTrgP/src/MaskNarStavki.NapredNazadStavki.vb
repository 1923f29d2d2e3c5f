' Switches the item panel pnlStavki between an expanded editing state and a collapsed state, and
' routes the form's function keys. The flag bAktiven records which state is showing. NapredStavki
' sets it True and NazadStavki sets it False. Me_KeyDown and ToggleDefKontrola read it to decide
' what a key does. Entering any registered item field expands the panel through Pole_Enter, and
' only while bGledajStavki is set. Escape in those fields collapses it again. NapredStavki also
' sets each grid column's width and read-only flag from TekParam and the current bVoForma.MojNar
' settings, so those settings must be loaded before the panel is expanded.
Option Strict Off
Option Explicit On

Partial Public Class MaskNarStavki

    'Vo nar treba da se vrati bGledajStavki

    ' *************************************************************
    ' ***** Promenlivi od klasata *********************************
    ' *************************************************************

    ' *************************************************************
    ' ***** Objekti od klasata *********************************
    ' *************************************************************

    Private Sub PrikSpecKart(ByVal sender As Object, ByVal e As System.EventArgs)
        ' When VlIzl is "I", the call passes the customer code and "I" as the last argument.
        ' Otherwise the customer code is blank and the last argument is "V". Both branches pass
        ' the trimmed article code from txtSifraArt.
        If bVoForma.MojNar.VlIzl = "I" Then
            IzvMater.KarticaArtikalSamoVlez("G", "", txtSifraArt.Text.Trim, bVoForma.MojNar.Sifra_Kup, _
                                      "", "", RastiOpagja.Opagjacki, TekParam.DefGrupaOrgZal, "I")
        Else
            IzvMater.KarticaArtikalSamoVlez("G", "", txtSifraArt.Text.Trim, "", _
                                      "", "", RastiOpagja.Opagjacki, TekParam.DefGrupaOrgZal, "V")
        End If

    End Sub

    ''' <summary>
    ''' Opens the article card for an org unit picked in the Izbor.Opcii dialog. The form's org-unit
    ''' code is offered as the starting value, and the card opens only when the dialog returns True.
    ''' </summary>
    Private Sub PrikKartica(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim SifraOe As String
        SifraOe = bVoForma.txtSifra_oe.Text.Trim

        If Izbor.Opcii("KartArt", "OrgEd", SifraOe, "OrgEd", 3) Then
            ' A blank code at this point is replaced with the form's org-unit code, so the card
            ' always receives some unit.
            If SifraOe.Trim = "" Then
                SifraOe = bVoForma.txtSifra_oe.Text.Trim
            End If
            IzvMater.KarticaArt("E", SifraOe, txtSifraArt.Text.Trim, "", "", "", RastiOpagja.Opagjacki, "", DaNe.Ne, "", DaNe.Ne)
        End If
    End Sub

#Region "Prevzemi Cena"

    Private Sub PrikFce(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Each call flips the fixed-price panel. PrikFceSite runs only on the call that makes the
        ' panel visible, not on the one that hides it.
        bFcePrikazan = Not bFcePrikazan
        pnlFce.Visible = bFcePrikazan
        If bFcePrikazan Then
            PrikFceSite()
        End If
    End Sub


    Private Sub PrikZaliha(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim SifraOrg As String
        SifraOrg = bVoForma.txtSifra_oe.Text.Trim
        ' Only the org-unit code comes from the form. Every other argument is a fixed default for
        ' this stock report.
        IzvMater.ZalihaTek("E", SifraOrg, "", "", "", "", "", "", Podreduvanje.PoSifra, KojaZaliha.Pozitivni, DaNe.Da, DaNe.Da, _
                           "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, KojaCena.Osnovna, DaNe.Ne, DaNe.Da, DaNe.Ne, "6", DaNe.Da, _
                           "", "", "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, GrupirajPo.PoNisto, _
                           "", "", "", "", "", "", "", DaNe.Ne, "", "", "", "", "")
    End Sub

    Private Sub PrikSiteOeZaliha(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim SifraArt, ImeArt As String, PrZalSiteOe As PrikZalSiteOe

        SifraArt = txtSifraArt.Text.Trim
        ' An empty article code gives a beep and opens no dialog.
        If SifraArt = "" Then Beep() : Exit Sub

        ImeArt = txtImeArt.Text.Trim
        PrZalSiteOe = New PrikZalSiteOe(SifraArt, ImeArt)
        ' The dialog is modal, so Dispose runs only after the user closes it.
        PrZalSiteOe.ShowDialog()
        PrZalSiteOe.Dispose()
    End Sub

#End Region

    'Privremeno ova se smeni vo Me_KeyPreview
    Private Sub Privremeno(ByVal VoForma As System.Windows.Forms.Form)
        ' With KeyPreview on, the form receives key events before the focused child control.
        ' Me_KeyDown depends on this to see function keys pressed inside text boxes.
        VoForma.KeyPreview = True
    End Sub

    ''' <summary>
    ''' Most keys do one thing while the item panel is expanded (bAktiven True) and another while it
    ''' is collapsed. Setting e.Handled stops the key from also reaching the focused control. Keys
    ''' that match no branch pass through untouched.
    ''' </summary>
    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles bVoForma.KeyDown
        If e.KeyCode = Keys.F4 AndAlso e.Alt = False Then
            If bAktiven Then
                PrikKartica(sender, Nothing)
            Else
                bVoForma.PrevzOdDokAct()
            End If

            e.Handled = True

        ElseIf e.KeyCode = Keys.F12 Then
            ' F12 swaps focus between the quantity or price box and SlobTekstUsl. On any other
            ' control F12 is left unhandled.
            If bVoForma.ActiveControl Is txtKolic OrElse bVoForma.ActiveControl Is txtCena Then
                bVoForma.ActiveControl = bVoForma.SlobTekstUsl
                e.Handled = True
            ElseIf bVoForma.ActiveControl Is bVoForma.SlobTekstUsl Then
                bVoForma.ActiveControl = txtKolic
                e.Handled = True
            End If

            'dodadeno na 15.1.2010
        ElseIf e.KeyCode = Keys.F5 Then
            If bAktiven Then
                OdiNaStavka(Nothing, Nothing)
            Else
                bVoForma.PrevzOdScanpalAct()
            End If
            e.Handled = True

        ElseIf e.KeyCode = Keys.F10 Then
            If bAktiven Then
                NajdiArtiklPoSifra(Nothing, Nothing)
            Else
                bVoForma.SaldoKup(Nothing, Nothing)
            End If

            e.Handled = True

        ElseIf e.KeyCode = Keys.F7 Then
            If bAktiven Then
                PrikSiteOeZaliha(sender, Nothing)
            Else
                bVoForma.PrevzOdProfraAct()
            End If
            e.Handled = True

        ElseIf e.KeyCode = Keys.T And e.Alt OrElse e.KeyCode = Keys.D And e.Alt Then
            If bVoForma.SlobTekstRasiren Then
                ToggleDefKontrola(False)
            Else
                OdiVoSlobTekst(Nothing, Nothing)
            End If
            e.Handled = True

        ElseIf e.KeyCode = Keys.F9 AndAlso e.Alt = False Then
            ' In collapsed mode F9 is marked handled only when fixed prices are configured.
            ' Otherwise the key passes on.
            If bAktiven Then
                PrikSpecKart(sender, Nothing)
                e.Handled = True
            ElseIf TekParam.CeniFixKolku > 0 OrElse TekParam.KonfICeni = "D" OrElse TekParam.KonfICeni = "C" Then
                bVoForma.PrasajFiksniCeni()
                e.Handled = True
            End If

        ElseIf e.KeyCode = Keys.F6 Then
            If bAktiven = False Then
                bVoForma.ActiveControl = txtSifraArt
            Else
                bVoForma.ActiveControl = bVoForma.txtSifra_kup
            End If
            e.Handled = True

        ElseIf e.KeyCode = Keys.F11 Then
            ' F11 has three paths. With NarPoAsortSpec "D" it advances to the next grid row
            ' regardless of bAktiven. In active mode it jumps from the price or quantity fields
            ' into the first fixed-price box. In collapsed mode it returns from a fixed-price box
            ' to the regular field.
            If bVoForma.NarPoAsortSpec = "D" Then
                MojList.OdiVoNarednaRedica()
                bVoForma.CistoAsortVnes()
            ElseIf bAktiven Then
                If (bVoForma.ActiveControl Is txtCena OrElse bVoForma.ActiveControl Is txtKolic OrElse _
                    bVoForma.ActiveControl Is txtPCena) AndAlso txtSifraArt.Text.Trim <> "" Then
                    ' The field being left is saved in bBeseVoTxt before focus moves, so the
                    ' return path has a field to go back to. The jump needs an article code, and a
                    ' blank code gives a beep instead.
                    bBeseVoTxt = bVoForma.ActiveControl
                    bVoForma.ActiveControl = txtFceCena1
                Else
                    Beep()
                End If
            Else
                Dim AktKontrola As Control = bVoForma.ActiveControl
                If AktKontrola Is txtFceCena1 OrElse AktKontrola Is txtFceCena2 OrElse AktKontrola Is txtFceCena3 OrElse _
                    AktKontrola Is txtFceMarza1 OrElse AktKontrola Is txtFceMarza2 OrElse AktKontrola Is txtFceMarza3 OrElse _
                    AktKontrola Is txtFceMarzaFak OrElse AktKontrola Is txtFceCenaFak Then
                    VratiSeVoRedovnoPole()
                End If
            End If
            e.Handled = True

        ElseIf e.KeyCode = Keys.Z AndAlso e.Alt Then
            ' Alt+Z runs on the form whether or not the panel is expanded.
            bVoForma.CistoNedNar()
            e.Handled = True
        End If

    End Sub

    Private Sub OdiVoSlobTekst(ByVal sender As Object, ByVal e As System.EventArgs)
        bVoForma.ActiveControl = bVoForma.SlobTekst
    End Sub

    Private Sub OdiVoSlobTekstUsl(ByVal sender As Object, ByVal e As System.EventArgs)
        bVoForma.ActiveControl = bVoForma.SlobTekstUsl
    End Sub

    Private Sub ToggleDefKontrola(ByVal DaliToggle As Boolean)
        ' Focus goes to txtSifraArt when exactly one of "panel active" and DaliToggle holds.
        ' Otherwise it goes to txtSifra_kup. For example, bAktiven True with DaliToggle False
        ' gives txtSifraArt, and bAktiven True with DaliToggle True gives txtSifra_kup.
        If (bAktiven = False AndAlso DaliToggle = True) OrElse bAktiven AndAlso DaliToggle = False Then
            bVoForma.ActiveControl = txtSifraArt
        Else
            bVoForma.ActiveControl = bVoForma.txtSifra_kup
        End If
    End Sub

    Private Sub OdiNaStavka(ByVal sender As Object, ByVal e As System.EventArgs)
        'Go podzema Red
        Dim Br As Integer
        ' i is declared outside the loop so its final value is still available after the loop
        ' ends.
        Dim i As Integer

        Br = MojList.BrojNaRedici
        ' Walks back from the last row to find the last row with a non-blank article code. If
        ' every row is blank, the loop ends with i = 0.
        For i = Br To 1 Step -1
            If MojList.Pole("sifra_art", i).Trim <> "" Then Exit For
        Next i
        ' Br becomes the last filled row. For example, with 10 rows where rows 8 to 10 are blank,
        ' Br = 7 and the prompt shows "(1 - 7)".
        Br = i

        Const Naslov As String = "prebaraj"
        Const Red As String = "odi-na-stavka"
        Const CmdVmetniRed As String = "cmd-vmetni-red"
        Const CmdNeNov As String = "N"
        ' The insert option defaults to "N", so a new row is inserted only if the dialog returns
        ' "D" in any letter case.
        Dim DaliNov As String = CmdNeNov

        Dim BrRed As Integer
        If Izbor.Opcii(Naslov, Red, BrRed, "(1 - " & Br.ToString & ")", CmdVmetniRed, DaliNov) Then
            ' The entered number is checked against the full row count, not Br, so a blank row
            ' after the last filled one can also be chosen. Out-of-range numbers, including the
            ' starting 0, show the "neprbr" message.
            If BrRed >= 1 AndAlso BrRed <= MojList.BrojNaRedici Then
                If DaliNov.ToUpper = "D" Then
                    ' The new row goes in at BrRed and the list is refreshed before focus moves to
                    ' that row's article column.
                    MojList.InsertRedica(BrRed)
                    MojList.OsveziOdLista()
                End If
                MojList.OdiNaRedicaKolona(BrRed, "sifra_art")
            Else
                Msg.Por("neprbr")
            End If
        End If
    End Sub

    Private Sub VmetniRed()
        'se vmetnuva pred oznacenata stavka
        With MojList
            ' The new row is inserted at the current row position. Focus then returns to the
            ' article code so the new row can be filled in.
            .InsertRedica(.TekovnaRedica)
            .OsveziOdLista()
        End With
        bVoForma.ActiveControl = txtSifraArt

    End Sub

    'dodadeno na 20.12.2009
    Private Sub NajdiArtiklPoSifra(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim i As Integer
        Dim TekSifraArt, DaliSif As String

        ' DaliSif is filled by the dialog. The scan runs only if the dialog returns True.
        If Izbor.Opcii("prebaraj", "artikl", DaliSif, "KatArt", 5) Then
            With MojList
                For i = 1 To MojList.BrojNaRedici
                    TekSifraArt = .Pole("sifra_art", i)
                    ' The comparison is exact, with no trimming or case folding, and the first
                    ' matching row wins. The row number is reported and focus moves to that row's
                    ' quantity column.
                    If TekSifraArt = DaliSif Then
                        Msg.Por("red", i.ToString)
                        MojList.OdiNaRedicaKolona(i, "kolic") '14.06.2019

                        Exit Sub
                    End If
                Next
            End With
            ' This is reached only when no row matched.
            Msg.Por("artnedok")
        End If

    End Sub

    Private Sub Dvizi()
        ' Moves the list to a fixed position of 200,200 in its parent.
        MojList.Location = New Drawing.Point(200, 200)
    End Sub

    Private Sub DodajHandleri()
        ' Entering any of these fields expands the panel through Pole_Enter. Each AddHandler adds
        ' one more subscription, so calling this method twice would run every handler twice.
        AddHandler txtSifraArt.Enter, AddressOf Pole_Enter
        AddHandler txtImeArt.Enter, AddressOf Pole_Enter
        AddHandler txtEdMera.Enter, AddressOf Pole_Enter
        AddHandler txtKolic.Enter, AddressOf Pole_Enter
        AddHandler txtCena.Enter, AddressOf Pole_Enter
        AddHandler txtRabat.Enter, AddressOf Pole_Enter
        AddHandler txtPCena.Enter, AddressOf Pole_Enter
        AddHandler txtPakuv.Enter, AddressOf Pole_Enter
        AddHandler txtAltKolic.Enter, AddressOf Pole_Enter
        AddHandler txtKolicBO.Enter, AddressOf Pole_Enter
        AddHandler txtPloviUcesOsn.Enter, AddressOf Pole_Enter
        AddHandler txtPloviUcesKol.Enter, AddressOf Pole_Enter
        AddHandler txtCRR.Enter, AddressOf Pole_Enter
        AddHandler txtSifBoja.Enter, AddressOf Pole_Enter
        AddHandler txtSifVel.Enter, AddressOf Pole_Enter
        AddHandler txtBarKod.Enter, AddressOf Pole_Enter
        AddHandler txtNekojPodat.Enter, AddressOf Pole_Enter

        ' Only this subset gets the Escape handling. The name, unit, barcode and txtNekojPodat
        ' fields expand the panel on Enter but do not collapse it on Escape.
        AddHandler txtSifraArt.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtKolic.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtCena.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtRabat.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPCena.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPakuv.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtAltKolic.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtKolicBO.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPloviUcesOsn.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPloviUcesKol.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtCRR.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtSifBoja.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtSifVel.KeyDown, AddressOf Pole_KeyDown

        ' The fixed-price boxes get their own Enter handler, so entering them does not pass
        ' through Pole_Enter.
        AddHandler txtFceCena1.Enter, AddressOf Fce_Enter
        AddHandler txtFceMarza1.Enter, AddressOf Fce_Enter
        AddHandler txtFceCena2.Enter, AddressOf Fce_Enter
        AddHandler txtFceMarza2.Enter, AddressOf Fce_Enter
        AddHandler txtFceCena3.Enter, AddressOf Fce_Enter
        AddHandler txtFceMarza3.Enter, AddressOf Fce_Enter
        AddHandler txtFceCenaFak.Enter, AddressOf Fce_Enter
        AddHandler txtFceMarzaFak.Enter, AddressOf Fce_Enter

    End Sub

    Private Sub Pole_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' The order matters. The grid first goes back to the article code cell, then the panel
        ' collapses, and only then does focus move to the header field txtSifra_kup.
        If e.KeyValue = Keys.Escape Then
            MojList.VratiSeVoKelija("sifra_art")
            ProbajNazadStavki()
            bVoForma.ActiveControl = bVoForma.txtSifra_kup
        End If
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The previously active control is recorded on every entry, even when no expansion
        ' follows.
        bBeseVoTxt = bVoForma.ActiveControl
        If bGledajStavki Then
            ' When the panel is already expanded, moving between item fields does not re-run the
            ' layout and column setup.
            If bAktiven Then Exit Sub
            NapredStavki()
        End If
    End Sub

    Private Sub txtSifraTar_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraTar.Enter
        ' The tariff code is captured on entry so a later change can be detected against it.
        bBeseSifraTar = txtSifraTar.Text.Trim
    End Sub

    Private Sub txtMarza_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMarza.Enter
        ' The margin is captured as a decimal on entry for the same kind of comparison.
        bBeseProcMarza = Konv.TxtVoDec(txtMarza.Text)
    End Sub

    Public Sub ProbajNazadStavki()
        ' Collapses only when bGledajStavki is on and the panel is actually expanded. Otherwise
        ' the call does nothing.
        If bGledajStavki = False OrElse bAktiven = False Then Exit Sub
        'go viknuva editorot za tekuvata stavka
        NazadStavki()
    End Sub

#Region "Stavki"

    ''' <summary>
    ''' Expands the panel and sets up the grid. Later blocks can override earlier ones for the same
    ''' column. For example, the PovRabatiVoGrid "2" block runs after the DM5 block, so it can make
    ''' rabat editable again.
    ''' </summary>
    Private Sub NapredStavki()
        Dim ShiriStavki As Integer

        'Proveri dali treba da se prikaze panelot so Fix Ceni
        'Ceni Fix vidlivost ###################################
        If TekParam.CeniFixKolku > 0 Then
            ' Analysis is on by default when fixed prices exist, and is switched off below only
            ' when FixCeProzor is "N".
            bFceAnaliza = True
            If bVoForma.MojNar.VlIzl = "I" Then
                pnlKoiCeni.Visible = True
            Else
                pnlKoiCeni.Visible = False
            End If
            ' For "V", a FixCeProzor value other than "D", "V" or "N" leaves bFcePrikazan as it
            ' was, so the panel keeps its previous state. For other directions, any value except
            ' "D" or "I" hides it.
            If bVoForma.MojNar.VlIzl = "V" Then
                If TekParam.FixCeProzor = "D" OrElse TekParam.FixCeProzor = "V" Then
                    bFcePrikazan = True
                ElseIf TekParam.FixCeProzor = "N" Then
                    bFcePrikazan = False
                End If
            Else
                If TekParam.FixCeProzor = "D" OrElse TekParam.FixCeProzor = "I" Then
                    bFcePrikazan = True
                Else
                    bFcePrikazan = False
                End If
            End If
            If TekParam.FixCeProzor = "N" Then
                bFceAnaliza = False
            End If
            pnlFce.Visible = bFcePrikazan
            If bFcePrikazan Then
                PrikFceSite()
            End If
        Else
            pnlFce.Visible = False
            bFceAnaliza = False
        End If

        ' Extra width depends on the parameters. DaliPelveLin "D" gives 935 + 220 = 1155.
        ' Otherwise DM5 "D" or UpMal gives 935 + 290 = 1225. Otherwise the width stays 935.
        ' NazadStavki uses the matching collapsed widths, each 45 narrower.
        ShiriStavki = 0
        If TekParam.DaliPelveLin = "D" Then
            ShiriStavki = ShiriStavki + 220
        ElseIf TekParam.DM5 = "D" OrElse TekParam.UpMal Then
            ShiriStavki = ShiriStavki + 290
        End If

        pnlStavki.Location = New System.Drawing.Point(0, 206)
        pnlStavki.Size = New System.Drawing.Size(935 + ShiriStavki, 325)
        pnlStavki.BringToFront()

        ' The active flag is set before the sums are shown and before the column setup below.
        bAktiven = True
        PrikSumi()

        bStaviNabCenaVoProd = False
        ' pcena is editable only for "V" and only when OeGM "G" and ProdCenaVlez "N" do not both
        ' hold. In that case it is locked, and bStaviNabCenaVoProd is raised.
        If bVoForma.MojNar.VlIzl = "V" Then
            If bVoForma.MojNar.OeGM = "G" AndAlso TekParam.ProdCenaVlez = "N" Then
                MojList.PoleSetReadOnly("pcena", True)
                bStaviNabCenaVoProd = True
            Else
                MojList.PoleSetReadOnly("pcena", False)
            End If
        Else
            MojList.PoleSetReadOnly("pcena", True)
        End If

        ' With CRRNarKoga "D", the crr columns get widths and crr becomes editable, and the
        ' article name is narrowed to 250. Otherwise both crr columns get width 0 and crr is
        ' locked.
        If bVoForma.MojNar.CRRNarKoga = "D" Then
            MojList.PoleSetSirina("crr", 40)
            MojList.PoleSetReadOnly("crr", False)
            MojList.PoleSetSirina("crrime", 150)
            If bVoForma.MojNar.VlIzl = "I" Then
                MojList.PoleSetSirina("pcena", KonfSirinaSkriena)
            End If
            MojList.PoleSetSirina("imeart", 250)
        Else
            MojList.PoleSetSirina("crr", 0)
            MojList.PoleSetReadOnly("crr", True)
            MojList.PoleSetSirina("crrime", 0)
        End If

        ' rabat starts locked here and can be unlocked only by the PovRabatiVoGrid "2" block
        ' further down.
        MojList.PoleSetReadOnly("rabat", True)

        ' cena is locked when VleziCena is "N" or PodTipNar is "P".
        If VleziCena = "N" OrElse bVoForma.PodTipNar = "P" Then
            MojList.PoleSetReadOnly("cena", True)
        Else
            MojList.PoleSetReadOnly("cena", False)
        End If

        ' Runs before the DM5 and DaliVredn checks, so those checks can still lock or hide pcena
        ' afterwards.
        PrikSkrijMagCena()

        If TekParam.DM5 = "D" Then
            MojList.PoleSetReadOnly("cena", True)
            MojList.PoleSetReadOnly("pcena", True)
            MojList.PoleSetReadOnly("rabat", True)
        ElseIf bVoForma.MojNar.DaliVredn = "N" AndAlso TekParam.SistemNarNalozuv <> "D" Then
            MojList.PoleSetReadOnly("cena", True)
            MojList.PoleSetReadOnly("pcena", True)
            MojList.PoleSetSirina("cena", KonfSirinaSkriena)
            MojList.PoleSetSirina("pcena", KonfSirinaSkriena)
            MojList.PoleSetSirina("rabat", KonfSirinaSkriena)
        End If

        ' The alternate-quantity column is shown and editable when either flag is "D". Otherwise
        ' it has width 0 and is locked.
        If bVoForma.MojNar.DaliAltKolic = "D" OrElse bVoForma.MojNar.DokCenaDevTipD = "D" Then
            MojList.PoleSetSirina("altkolic", 70)
            MojList.PoleSetReadOnly("altkolic", False)
        Else
            MojList.PoleSetSirina("altkolic", 0)
            MojList.PoleSetReadOnly("altkolic", True)
        End If

        If bVoForma.MojNar.DaliBO = "D" Then
            MojList.PoleSetSirina("nakn", 70)
            MojList.PoleSetReadOnly("nakn", False)
        Else
            MojList.PoleSetSirina("nakn", 0)
            MojList.PoleSetReadOnly("nakn", True)
        End If

        ' In this mode the ucesosn column and the article name width trade space: 55 + 290 when
        ' ucesosn is shown, 0 + 320 when it is not.
        If bVoForma.PovRabatiVoGrid = "2" Then
            If bVoForma.MojNar.VlIzl = "I" AndAlso bVoForma.MojNar.Rabati3 = "3" Then
                MojList.PoleSetSirina("ucesosn", 55)
                MojList.PoleSetReadOnly("ucesosn", False)
                MojList.PoleSetSirina("imeart", 290)
            Else
                MojList.PoleSetSirina("ucesosn", 0)
                MojList.PoleSetReadOnly("ucesosn", True)
                MojList.PoleSetSirina("imeart", 320)
            End If
            If bVoForma.MojNar.VlIzl = "I" AndAlso bVoForma.AkciiPodelKup = "1" Then
                MojList.PoleSetReadOnly("rabat", True)
            Else
                MojList.PoleSetReadOnly("rabat", False)
            End If
        End If


        ' uceskol only changes width here and never its read-only flag. It is shown only for "I"
        ' with Rabati3 "3" and KolicUslRabat "A".
        If bVoForma.MojNar.Rabati3 = "3" AndAlso bVoForma.MojNar.KolicUslRabat = "A" And bVoForma.MojNar.VlIzl = "I" Then
            MojList.PoleSetSirina("uceskol", 55)
        Else
            MojList.PoleSetSirina("uceskol", 0)
        End If

    End Sub

    Private Sub PrikSkrijMagCena()
        'Modificirano, bilo UnosNabCena
        If TekParam.MagCeSkrijIzlez = "D" Then
            If bVoForma.PodTipNar = "D" OrElse bVoForma.PodTipNar = "TN" Then
                If bVoForma.MojNar.VlIzl = "I" Then
                    MojList.PoleSetSirina("pcena", KonfSirinaSkriena)
                    lblTekCena.Visible = False
                    lblMagVr.Visible = False
                Else
                    'Show Cena
                    MojList.PoleSetSirina("pcena", KonfSirinaCena)
                    lblTekCena.Visible = True
                    lblMagVr.Visible = True
                End If

            End If
        End If

    End Sub

    Private Sub MojList_BaraAktiviranjePole(ByVal KlucRedica As String) Handles MojList.BaraAktiviranjePole
        ' The grid asks for a column to be activated. pcena always flips its read-only state.
        ' rabat flips unless RabatArtDali is "W" and PodTipNar is "S" together. Other column keys
        ' are ignored.
        If KlucRedica = "pcena" Then
            MojList.PoleSetReadOnly(KlucRedica, Not MojList.PoleGetReadOnly(KlucRedica))
        ElseIf KlucRedica = "rabat" Then
            If TekParam.RabatArtDali <> "W" OrElse bVoForma.PodTipNar <> "S" Then
                MojList.PoleSetReadOnly(KlucRedica, Not MojList.PoleGetReadOnly(KlucRedica))
            End If
        End If

    End Sub

    Private Sub NazadStavki()

        ' The collapsed layout sits lower (y 373) and is shorter (height 140). Its widths 890,
        ' 1110 and 1180 follow the same parameter checks as NapredStavki.
        pnlStavki.Location = New System.Drawing.Point(0, 373)
        pnlStavki.Size = New System.Drawing.Size(890, 140)
        If TekParam.DaliPelveLin = "D" Then
            pnlStavki.Size = New System.Drawing.Size(1110, 140)
        ElseIf TekParam.DM5 = "D" OrElse TekParam.UpMal Then
            pnlStavki.Size = New System.Drawing.Size(1180, 140)
        Else
            pnlStavki.Size = New System.Drawing.Size(890, 140)
        End If

        pnlStavki.BringToFront()
        ' The fixed-price panel is hidden every time the panel collapses, whatever bFcePrikazan
        ' says, and bAktiven is cleared so keys switch to their collapsed behaviour.
        pnlFce.Visible = False

        bAktiven = False

    End Sub

#End Region

    Public Sub ZemiStavkiOdObj(ByVal MojNar As BazaNaracki)
        ' Overload that forwards to the three-argument version with True and False as the extra
        ' arguments.
        ZemiStavkiOdObj(MojNar, True, False)
    End Sub

End Class
