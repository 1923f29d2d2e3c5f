' Handles the item-entry part of an order form: it checks a row before the cursor moves on,
' expands and collapses the item panel, routes function keys and a shared right-click menu to
' reports and searches, and loads the order's items into the MojList grid. Pole_Enter calls
' NapredStavki and the Escape key calls ProbajNazadStavki, which calls NazadStavki; both switch
' the flag bAktiven, and Me_KeyDown uses it to give each function key one meaning while items are
' edited and another while the header is edited. NapredStavki also decides which price, discount
' and backorder columns are visible or editable. ZemiStavkiOdObj rebuilds the whole grid from a
' BazaNaracki.
Imports System.Drawing.Printing
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Runtime.InteropServices.Marshal
Partial Public Class MaskNarStavBO

    ''' <summary>
    ''' Declared WithEvents so that MojList_BaraAktiviranjePole can use a Handles clause on its
    ''' BaraAktiviranjePole event.
    ''' </summary>
    <System.CLSCompliant(False)> WithEvents MojList As WTrgP.NasLstEd

#Region "Kategorija na Artikli"

    ''' <summary>
    ''' Checks the row in the entry fields before leaving it and returns True only if every check
    ''' passes. The Exit Function paths return False, the Boolean default. The values sifra_tar,
    ''' procosn, imemat and tezina are written to row OdRed and the row colour is set before any
    ''' check runs, so they stay even when the row is refused.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean

        PresmRazlCena()

        Me.MojList.Stavi("sifra_tar", OdRed, Me.txtSifraTar.Text)
        Me.MojList.Stavi("procosn", OdRed, Me.lblProcOsn.Text)
        Me.MojList.Stavi("imemat", OdRed, Me.bVoForma.SlobTekstUsl.Text)
        Me.MojList.Stavi("tezina", OdRed, Math.Round(Me.bTekTezina, 3).ToString)

        Dim SifraNaArt As String
        SifraNaArt = Me.txtSifraArt.Text.Trim
        Dim rVrati As Integer = 0
        Dim KolicDec As Decimal
        Me.MojList.RStatus("rstatus", rVrati)
        Me.MojList.PostaviBoja(rVrati)

        ' The backorder checks apply only to rows that have an article code and only when the
        ' order uses backorders.
        If SifraNaArt <> "" Then

            If Me.bVoForma.MojNar.DaliBO = "D" Then
                Dim KolicVkup As Decimal = Konv.TxtVoDec(Me.txtKolic.Text)
                Dim KolicBO As Decimal = Konv.TxtVoDec(Me.txtKolicBO.Text)
                If KolicVkup < 0 OrElse KolicBO < 0 Then
                    MsgBox("Ne e dozvolena negativna kolicina")
                    Exit Function
                ElseIf KolicBO > KolicVkup Then
                    MsgBox("Odlozenata kolicina e pogolema na vkupnata naracka ?")
                    Exit Function
                ElseIf KolicVkup - KolicBO > Konv.TxtVoDec(Me.lblTekSost.Text) - Konv.TxtVoDec(Me.lblTekRez.Text) + 0.000001 Then
                    ' A shortage only beeps and, for outgoing orders without negative stock
                    ' allowed, shows a message. It does not return, so the row is still accepted.
                    Beep()
                    If Me.bVoForma.MojNar.VlIzl <> "V" Then
                        If Me.bVoForma.MojNar.DozvNeg <> "D" Then
                            Msg.Kazi("nedovolna-zaliha")
                        End If
                    End If
                End If
            End If

        End If

        If ProvDecimKolic() = False Then
            MsgBox("Ne e dozvolena decimalna kolicina")
            Return False
        End If


        ' The price check covers only outgoing ("I") rows with an article. Mode "Z" refuses any
        ' price of zero or less. Mode "N" refuses a negative price and lets a zero price through
        ' only when Msg.Norrelor returns True.
        If Me.bVoForma.MozeC0Izlez = "N" OrElse Me.bVoForma.MozeC0Izlez = "Z" Then
            If Me.bVoForma.MojNar.VlIzl = "I" Then
                Dim CenaV As Decimal = Konv.TxtVoDec(Me.txtCena.Text)
                If CenaV <= 0 AndAlso Me.txtSifraArt.Text.Trim <> "" Then

                    If CenaV < 0 OrElse Me.bVoForma.MozeC0Izlez = "Z" Then
                        Msg.Kazi("nema-cena")
                        OdiVoNovRed = False
                        Exit Function
                    Else
                        If Msg.Norrelor("nema-cena", DaNe.Ne, True) = False Then
                            OdiVoNovRed = False
                            Exit Function
                        End If
                    End If
                End If
            End If
        End If

        ' Runs after the price check. A quantity of zero or less is refused only when an article
        ' code is present, so a blank row still passes.
        KolicDec = Konv.TxtVoDec(Me.txtKolic.Text)
        If KolicDec <= 0 AndAlso SifraNaArt <> "" Then
            Msg.Kazi("nema-kolic")
            Exit Function
        End If

        Return True
    End Function

    ''' <summary>
    ''' Only for firm "CALNOREL": quantities in units "KUT" and "PAR" must be whole. For example, 3
    ''' passes and 2.5 is refused.
    ''' </summary>
    Private Function ProvDecimKolic() As Boolean
        If TekParam.KojaFirma = "CALNOREL" Then
            'dozvolena decimalna
            Dim SifraMera As String = Me.txtEdMera.Text.Trim.ToUpper
            If SifraMera = "KUT" OrElse SifraMera = "PAR" Then
                Dim KolicVkup As Decimal = Konv.TxtVoDec(Me.txtKolic.Text)
                If Math.Round(KolicVkup, 0) <> KolicVkup Then
                    Return False
                End If
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Treats a row as empty when its index is past the last row, its article code is blank, or its
    ''' quantity is within 1e-7 of zero. For example, a kolic of 0.00000005 counts as empty.
    ''' </summary>
    Private Function DaliEPrazenRed(ByVal KojRed As Integer) As Boolean
        If KojRed > Me.MojList.BrojNaRedici Then Return True

        If Me.MojList.Pole("sifra_art", KojRed).Trim = "" Then
            Return True
        Else
            Dim Kolic As Decimal = Konv.TxtVoDec(Me.MojList.Pole("kolic", KojRed))
            If Math.Abs(Kolic) < 0.0000001 Then Return True
        End If
        Return False
    End Function

#End Region

#Region "Desno Meni"

    ''' <summary>
    ''' Builds one context menu and assigns that same instance to eight entry fields, so each menu
    ''' item's handler receives the field's events no matter which field was right-clicked.
    ''' </summary>
    Private Sub SrediDesnoMeni()

        With Me.DesnoMeni.MenuItems

            .Add(New MenuItem("Kartica", AddressOf Me.PrikKartica))
            .Add(New MenuItem("Kartica za komintent", AddressOf Me.PrikSpecKart))
            .Add(New MenuItem("Zaliha", AddressOf Me.PrikZaliha))
            .Add(New MenuItem("Zaliha po org.ed", AddressOf Me.PrikSiteOeZaliha))
            .Add(New MenuItem("Prebaraj po sifra artikl", AddressOf Me.NajdiArtiklPoSifra))
            .Add(New MenuItem("Odi na stavka br.", AddressOf Me.OdiNaStavka))
            .Add(New MenuItem("Sloboden tekst", AddressOf OdiVoSlobTekst))

        End With

        Me.txtSifraArt.ContextMenu = Me.DesnoMeni
        Me.txtImeArt.ContextMenu = Me.DesnoMeni
        Me.txtEdMera.ContextMenu = Me.DesnoMeni
        Me.txtKolic.ContextMenu = Me.DesnoMeni
        Me.txtCena.ContextMenu = Me.DesnoMeni
        Me.txtRabat.ContextMenu = Me.DesnoMeni
        Me.txtPCena.ContextMenu = Me.DesnoMeni
        Me.txtPakuv.ContextMenu = Me.DesnoMeni

    End Sub

    ''' <summary>
    ''' Outgoing orders filter the card by the order's customer code and pass "I". Other orders pass
    ''' an empty customer and "V".
    ''' </summary>
    Private Sub PrikSpecKart(ByVal sender As Object, ByVal e As System.EventArgs)
        'Spec kartica za artikl 
        If Me.bVoForma.MojNar.VlIzl = "I" Then
            IzvMater.KarticaArtikalSamoVlez("G", "", Me.txtSifraArt.Text.Trim, Me.bVoForma.MojNar.Sifra_Kup, "", "", RastiOpagja.Opagjacki, TekParam.DefGrupaOrgZal, "I")
        Else
            IzvMater.KarticaArtikalSamoVlez("G", "", Me.txtSifraArt.Text.Trim, "", "", "", RastiOpagja.Opagjacki, TekParam.DefGrupaOrgZal, "V")
        End If
    End Sub

    Private Sub PrikKartica(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim VoOrgEd As String = Me.bVoForma.txtSifra_oe.Text.Trim
        ' The card is shown only if Izbor.Opcii returns True. If VoOrgEd comes back blank, the
        ' form's own org unit is used instead.
        If Izbor.Opcii("KartArt", "OrgEd", VoOrgEd, "OrgEd", 3) Then
            If VoOrgEd.Trim = "" Then
                VoOrgEd = Me.bVoForma.txtSifra_oe.Text.Trim
            End If
            IzvMater.KarticaArt("E", VoOrgEd, Me.txtSifraArt.Text.Trim, "", "", "", RastiOpagja.Opagjacki, "", DaNe.Ne, "", DaNe.Ne)
        End If
    End Sub

    Private Sub PrikZaliha(ByVal sender As Object, ByVal e As System.EventArgs)
        IzvMater.ZalihaTek("E", Me.bVoForma.txtSifra_oe.Text.Trim, "", "", "", "", "", "", Podreduvanje.PoSifra, KojaZaliha.Pozitivni, DaNe.Da, DaNe.Da, _
            "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, KojaCena.Osnovna, DaNe.Ne, DaNe.Da, DaNe.Ne, "6", DaNe.Da, _
            "", "", "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, GrupirajPo.PoNisto, _
            "", "", "", "", "", "", "", DaNe.Ne, "", "", "", "", "")
    End Sub

    ''' <summary>
    ''' Beeps and does nothing when no article code is entered. The dialog is disposed as soon as it
    ''' closes.
    ''' </summary>
    Private Sub PrikSiteOeZaliha(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim SifraA As String = Me.txtSifraArt.Text.Trim
        If SifraA = "" Then
            Beep()
            Exit Sub
        End If

        Dim NazivA As String = Me.txtImeArt.Text.Trim

        Dim ZalOe As New PrikZalSiteOe(SifraA, NazivA)
        ZalOe.ShowDialog()
        ZalOe.Dispose()
    End Sub

#End Region

#Region "Obrabotka na tastature"

    ''' <summary>
    ''' Me_KeyDown handles the form's KeyDown, so it receives keys pressed in child controls only
    ''' while KeyPreview is True.
    ''' </summary>
    Private Sub Privremeno(ByVal VoForma As Form)
        VoForma.KeyPreview = True
    End Sub

    ''' <summary>
    ''' Most keys have two meanings. While bAktiven is True (items panel expanded) they act on the
    ''' current article; otherwise they start the form's header actions. Setting e.Handled stops the
    ''' key from reaching the focused control.
    ''' </summary>
    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles bVoForma.KeyDown
        If e.KeyCode = Keys.F4 AndAlso e.Alt = False Then
            If Me.bAktiven Then
                PrikKartica(sender, Nothing)
            Else
                Me.bVoForma.PrevzOdDokAct()
            End If
            e.Handled = True

        ElseIf e.KeyCode = Keys.F12 Then
            ' F12 switches focus between the quantity/price fields and SlobTekstUsl in both
            ' directions. In any other control it is left unhandled.
            If Me.bVoForma.ActiveControl Is Me.txtKolic OrElse Me.bVoForma.ActiveControl Is Me.txtCena Then
                Me.bVoForma.ActiveControl = Me.bVoForma.SlobTekstUsl
                e.Handled = True
            ElseIf Me.bVoForma.ActiveControl Is Me.bVoForma.SlobTekstUsl Then
                Me.bVoForma.ActiveControl = Me.txtKolic
                e.Handled = True
            End If

        ElseIf e.KeyCode = Keys.F5 Then
            If Me.bAktiven Then
                OdiNaStavka(Nothing, Nothing)
            Else
                Me.bVoForma.PrevzOdScanpalAct()

            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.F10 Then
            If Me.bAktiven Then
                NajdiArtiklPoSifra(Nothing, Nothing)
            Else
                Me.bVoForma.SaldoKup(Nothing, Nothing)
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.F7 Then
            If Me.bAktiven Then
                PrikSiteOeZaliha(sender, Nothing)
            Else
                Me.bVoForma.PrevzOdProfraAct()
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.T And e.Alt OrElse e.KeyCode = Keys.D And e.Alt Then
            If Me.bVoForma.SlobTekstRasiren Then
                Me.ToggleDefKontrola(False)
            Else
                OdiVoSlobTekst(Nothing, Nothing)
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.F9 AndAlso e.Alt = False Then
            If Me.bAktiven Then
                PrikSpecKart(sender, Nothing)
                e.Handled = True
            Else
                ' With the items panel collapsed, F9 is handled only when fixed or configured
                ' prices apply. Otherwise the key passes through.
                If TekParam.CeniFixKolku > 0 OrElse TekParam.KonfICeni = "D" OrElse TekParam.KonfICeni = "C" Then
                    Me.bVoForma.PrasajFiksniCeni()
                    e.Handled = True
                End If
            End If
        ElseIf e.KeyCode = Keys.F6 Then
            ' F6 sends focus to the part of the form that is not currently being edited: items
            ' when on the header, the customer field when on items.
            If Me.bAktiven = False Then
                Me.bVoForma.ActiveControl = Me.txtSifraArt
            Else
                Me.bVoForma.ActiveControl = Me.bVoForma.txtSifra_kup
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.F11 Then
            Dim VoAktiven As Control = Me.bVoForma.ActiveControl
            ' When the focus is in one of the eight price/margin fields, F11 returns to the
            ' regular field. Otherwise F11 opens txtFceCena1, but only from quantity, price or
            ' sale price on a row that has an article. The field it came from is stored in
            ' bBeseVoTxt.
            If VoAktiven Is Me.txtFceCena1 OrElse VoAktiven Is Me.txtFceCena2 OrElse VoAktiven Is Me.txtFceCena3 OrElse _
                VoAktiven Is Me.txtFceMarza1 OrElse VoAktiven Is Me.txtFceMarza2 OrElse VoAktiven Is Me.txtFceMarza3 OrElse _
                VoAktiven Is Me.txtFceMarzaFak OrElse VoAktiven Is Me.txtFceCenaFak Then
                Me.VratiSeVoRedovnoPole()
            ElseIf Me.bAktiven Then
                If Me.bVoForma.ActiveControl Is Me.txtCena OrElse Me.bVoForma.ActiveControl Is Me.txtKolic OrElse Me.bVoForma.ActiveControl Is Me.txtPCena Then
                    If Me.txtSifraArt.Text.Trim <> "" Then
                        Me.bBeseVoTxt = Me.bVoForma.ActiveControl
                        Me.bVoForma.ActiveControl = Me.txtFceCena1
                    Else
                        Beep()
                    End If
                Else
                    Beep()
                End If
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.Z AndAlso e.Alt Then
            Me.bVoForma.CistoNedNar()
            e.Handled = True

        End If
    End Sub

    Private Sub OdiVoSlobTekst(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.bVoForma.ActiveControl = Me.bVoForma.SlobTekst
    End Sub

    Private Sub OdiVoSlobTekstUsl(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.bVoForma.ActiveControl = Me.bVoForma.SlobTekstUsl
    End Sub

    ''' <summary>
    ''' Focus goes to the article field when exactly one of bAktiven and DaliToggle is True, and to
    ''' the customer field otherwise. Example: bAktiven True with DaliToggle False gives
    ''' txtSifraArt, and True with True gives txtSifra_kup.
    ''' </summary>
    Private Sub ToggleDefKontrola(ByVal DaliToggle As Boolean)
        If Me.bAktiven = False AndAlso DaliToggle = True _
           OrElse Me.bAktiven AndAlso DaliToggle = False Then
            Me.bVoForma.ActiveControl = Me.txtSifraArt
        Else
            Me.bVoForma.ActiveControl = Me.bVoForma.txtSifra_kup
        End If
    End Sub

    Private Sub OdiNaStavka(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim VoRed As Integer
        If Izbor.Opcii("prebaraj", "odi-na-stavka", VoRed) Then
            ' Row numbers are 1-based and must lie between 1 and BrojNaRedici.
            If VoRed >= 1 AndAlso VoRed <= Me.MojList.BrojNaRedici Then

                Me.MojList.OdiNaRedicaKolona(VoRed, "sifra_art")
            Else
                MsgBox("Nepostoecki reden broj")
            End If
        End If
    End Sub

    Private Sub NajdiArtiklPoSifra(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim IndRed As Integer
        Dim SifraB As String
        Dim Sifra As String
        ' The search stops at the first row whose code equals Sifra exactly, with no trimming or
        ' case folding, then places the cursor on that row's quantity column.
        If Izbor.Opcii("prebaraj", "artikl", Sifra, "KatArt", 5) Then
            With Me.MojList
                For IndRed = 1 To Me.MojList.BrojNaRedici
                    SifraB = .Pole("sifra_art", IndRed)
                    If SifraB = Sifra Then
                        MsgBox("Redica: " + IndRed.ToString)
                        Me.MojList.OdiNaRedicaKolona(IndRed, "kolic")
                        Exit Sub
                    End If
                Next
                MsgBox("Artiklot ne e vo dokumentot")
            End With
        End If
    End Sub

#End Region

#Region "Prikaz na stavki"

    Private Sub Dvizi()
        Me.MojList.Location = New Point(200, 200)
    End Sub

#End Region

#Region "Handleri"

    ''' <summary>
    ''' Ten fields get the Enter handler and eight get the KeyDown handler; txtImeArt and txtEdMera
    ''' have no Escape handling. Each further call attaches the handlers again, and they then run
    ''' once per attachment.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler Me.txtSifraArt.Enter, AddressOf Me.Pole_Enter
        AddHandler Me.txtImeArt.Enter, AddressOf Me.Pole_Enter
        AddHandler Me.txtEdMera.Enter, AddressOf Me.Pole_Enter
        AddHandler Me.txtKolic.Enter, AddressOf Me.Pole_Enter
        AddHandler Me.txtCena.Enter, AddressOf Me.Pole_Enter
        AddHandler Me.txtRabat.Enter, AddressOf Me.Pole_Enter
        AddHandler Me.txtPCena.Enter, AddressOf Me.Pole_Enter
        AddHandler Me.txtPakuv.Enter, AddressOf Me.Pole_Enter
        AddHandler Me.txtRezerKolic.Enter, AddressOf Me.Pole_Enter
        AddHandler Me.txtKolicBO.Enter, AddressOf Me.Pole_Enter

        AddHandler Me.txtSifraArt.KeyDown, AddressOf Me.Pole_KeyDown
        AddHandler Me.txtKolic.KeyDown, AddressOf Me.Pole_KeyDown
        AddHandler Me.txtCena.KeyDown, AddressOf Me.Pole_KeyDown
        AddHandler Me.txtRabat.KeyDown, AddressOf Me.Pole_KeyDown
        AddHandler Me.txtPCena.KeyDown, AddressOf Me.Pole_KeyDown
        AddHandler Me.txtPakuv.KeyDown, AddressOf Me.Pole_KeyDown
        AddHandler Me.txtRezerKolic.KeyDown, AddressOf Me.Pole_KeyDown
        AddHandler Me.txtKolicBO.KeyDown, AddressOf Me.Pole_KeyDown

    End Sub

    ''' <summary>
    ''' Escape moves the grid back to the article-code cell, collapses the item panel and returns
    ''' focus to the header's customer field.
    ''' </summary>
    Private Sub Pole_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyValue = Keys.Escape Then
            Me.MojList.VratiSeVoKelija("sifra_art")
            Me.ProbajNazadStavki()
            Me.bVoForma.ActiveControl = Me.bVoForma.txtSifra_kup
            Exit Sub
        End If
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Records the field being entered before the guards run, so bBeseVoTxt is updated even
        ' when the panel is already open.
        Me.bBeseVoTxt = Me.bVoForma.ActiveControl

        If Me.bGledajStavki = False Then Exit Sub
        If Me.bAktiven Then Exit Sub
        Me.NapredStavki()
    End Sub

    Private Sub txtSifraTar_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSifraTar.Enter
        Me.bBeseSifraTar = Me.txtSifraTar.Text.Trim
    End Sub

    ''' <summary>
    ''' Public entry point for collapsing the panel. It does nothing unless item viewing is enabled
    ''' and the panel is currently expanded.
    ''' </summary>
    Public Sub ProbajNazadStavki()
        If Me.bGledajStavki = False Then Exit Sub
        If Me.bAktiven = False Then Exit Sub
        Me.NazadStavki()
    End Sub

#End Region

#Region "Pozicioneri"

    ''' <summary>
    ''' Expands the item panel and sets the rules for which grid columns are editable. Later steps
    ''' override earlier ones: PrikSkrijMagCena and the non-valued-order block can narrow columns
    ''' that were just made read-only or editable.
    ''' </summary>
    Private Sub NapredStavki()
        ' When fixed prices are in use, pnlKoiCeni is shown only on outgoing orders. Otherwise
        ' pnlFce is hidden.
        If TekParam.CeniFixKolku > 0 Then
            If Me.bVoForma.MojNar.VlIzl = "I" Then
                Me.pnlKoiCeni.Visible = True
            Else
                Me.pnlKoiCeni.Visible = False
            End If
        Else
            pnlFce.Visible = False
        End If

        ' The expanded layout (top 206, height 325) is undone by NazadStavki (top 373, height
        ' 140). bAktiven must change together with these sizes, because the key handling depends
        ' on it.
        Me.pnlStavki.Location = New Point(0, 206)
        Me.pnlStavki.Size = New Size(890, 325)

        Me.pnlStavki.BringToFront()
        Me.bAktiven = True

        Me.PrikSumi()


        ' Sale price is editable only on incoming ("V") orders, except when OeGM is "G" and
        ' ProdCenaVlez is "N". Discount always starts read-only, and MojList_BaraAktiviranjePole
        ' can unlock it.
        If Me.bVoForma.MojNar.VlIzl = "V" Then
            If Me.bVoForma.MojNar.OeGM = "G" AndAlso TekParam.ProdCenaVlez = "N" Then
                Me.MojList.PoleSetReadOnly("pcena", True)
            Else
                Me.MojList.PoleSetReadOnly("pcena", False)
            End If
        Else
            Me.MojList.PoleSetReadOnly("pcena", True)
        End If
        Me.MojList.PoleSetReadOnly("rabat", True)
        If Me.VleziCena = "N" OrElse Me.bVoForma.PodTipNar = "P" Then
            Me.MojList.PoleSetReadOnly("cena", True)
        Else
            Me.MojList.PoleSetReadOnly("cena", False)
        End If
        Me.PrikSkrijMagCena()


        ' For orders without values, unless order-based ordering is on, price, sale price and
        ' discount are locked and set to the hidden width.
        If Me.bVoForma.MojNar.DaliVredn = "N" AndAlso TekParam.SistemNarNalozuv <> "D" Then
            Me.MojList.PoleSetReadOnly("cena", True)
            Me.MojList.PoleSetReadOnly("pcena", True)
            Me.MojList.PoleSetSirina("cena", Me.KonfSirinaSkriena)
            Me.MojList.PoleSetSirina("pcena", Me.KonfSirinaSkriena)
            Me.MojList.PoleSetSirina("rabat", Me.KonfSirinaSkriena)
        End If

        ' The backorder column nakn gets width 70 and is editable only on backorder orders.
        ' Otherwise it is zero-width and locked.
        If Me.bVoForma.MojNar.DaliBO = "D" Then
            Me.MojList.PoleSetSirina("nakn", 70)
            Me.MojList.PoleSetReadOnly("nakn", False)
        Else
            Me.MojList.PoleSetSirina("nakn", 0)
            Me.MojList.PoleSetReadOnly("nakn", True)
        End If

        ' When the rebate column is shown, the article name narrows from 320 to 290, so the two
        ' columns take 345 in total instead of 320.
        If Me.bVoForma.PovRabatiVoGrid = "2" Then
            If Me.bVoForma.MojNar.VlIzl = "I" AndAlso Me.bVoForma.MojNar.Rabati3 = "3" Then
                Me.MojList.PoleSetSirina("ucesosn", 55)
                Me.MojList.PoleSetReadOnly("ucesosn", False)
                Me.MojList.PoleSetSirina("imeart", 290)
            Else
                Me.MojList.PoleSetSirina("ucesosn", 0)
                Me.MojList.PoleSetReadOnly("ucesosn", True)
                Me.MojList.PoleSetSirina("imeart", 320)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Acts only when MagCeSkrijIzlez and PodTipNar are both "D". In that case outgoing orders hide
    ''' the stock price column and labels, and other orders show them. In all other cases the widths
    ''' are left as they are.
    ''' </summary>
    Private Sub PrikSkrijMagCena()
        If TekParam.MagCeSkrijIzlez = "D" AndAlso Me.bVoForma.PodTipNar = "D" Then
            If Me.bVoForma.MojNar.VlIzl = "I" Then
                Me.MojList.PoleSetSirina("pcena", KonfSirinaSkriena)
                Me.lblTekCena.Visible = False
                Me.lblMagVr.Visible = False
            Else
                Me.MojList.PoleSetSirina("pcena", KonfSirinaCena)
                Me.lblTekCena.Visible = True
                Me.lblMagVr.Visible = True
            End If


        End If
    End Sub


    ''' <summary>
    ''' Raised by the grid to unlock a column. pcena and rabat flip between read-only and editable
    ''' on each request. rabat is not flipped when RabatArtDali is "W" on subtype "S", and other
    ''' keys are ignored.
    ''' </summary>
    Private Sub MojList_BaraAktiviranjePole(ByVal KlucRedica As String) Handles MojList.BaraAktiviranjePole
        If KlucRedica = "pcena" Then
            Me.MojList.PoleSetReadOnly(KlucRedica, Not Me.MojList.PoleGetReadOnly(KlucRedica))
        ElseIf KlucRedica = "rabat" Then

            If TekParam.RabatArtDali = "W" AndAlso Me.bVoForma.PodTipNar = "S" Then

            Else
                Me.MojList.PoleSetReadOnly(KlucRedica, Not Me.MojList.PoleGetReadOnly(KlucRedica))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Restores the collapsed layout and clears bAktiven. Column read-only settings from
    ''' NapredStavki are kept as they are.
    ''' </summary>
    Private Sub NazadStavki()

        Me.pnlStavki.Location = New Point(0, 373)
        Me.pnlStavki.Size = New Size(890, 140)
        Me.pnlStavki.BringToFront()

        Me.pnlFce.Visible = False

        Me.bAktiven = False

    End Sub

#End Region

    ''' <summary>
    ''' Replaces all grid rows with the items of MojNar, in array order. If Stavki is Nothing, only
    ''' the final DodajRedica call without values runs.
    ''' </summary>
    Public Sub ZemiStavkiOdObj(ByVal MojNar As BazaNaracki)
        Dim IndKol As Integer
        Dim StavkaMat As String()

        Dim PomArt As String

        Dim VoRedPol As String
        Dim VoPakuvanje As String = ""
        Dim VoKutija As String
        Dim VoCena1 As String
        Dim VoLokacija As String

        Dim PakStrings As Boolean = False

        ' Every loaded row is given the same status value from DobarRStatus.
        Dim Pver As String = Me.MojList.DobarRStatus

        If Me.bVoForma.TrosPakuv = "D" Then
            PakStrings = True
        End If
        Me.MojList.PocniCrtanje()
        Me.MojList.BrisiLista()

        If MojNar.Stavki IsNot Nothing Then
            For IndKol = 0 To MojNar.Stavki.GetUpperBound(0)
                With MojNar.Stavki(IndKol)

                    ' Packaging counts are filled in only when TrosPakuv is "D". Otherwise
                    ' VoPakuvanje keeps its initial empty value for every row.
                    If PakStrings Then
                        If .STPaketi > 0 Then
                            VoPakuvanje = .STPaketi.ToString
                        Else
                            VoPakuvanje = ""
                        End If
                    End If

                    If .STKontrSer Is Nothing Then
                        VoRedPol = ""
                    Else
                        VoRedPol = .STKontrSer
                    End If

                    VoKutija = ""
                    VoCena1 = ""
                    PomArt = .STUces.ToString


                    ' On backorder orders the shown total is STKolic plus STKolic_BO. The next two
                    ' columns are the total minus BO and BO itself. Example: STKolic 8 and BO 2
                    ' give 10, 8 and 2.
                    Dim Kolic As Decimal = .STKolic
                    If Me.bVoForma.MojNar.DaliBO = "D" Then
                        Kolic += .STKolic_BO
                    End If

                    VoLokacija = .STKutijaBr
                    ' Subtype "P" shows STImeMat in the location column instead of the box number.
                    If Me.bVoForma.PodTipNar = "P" Then VoLokacija = .STImeMat

                    ' The 24 values are positional and must stay in the grid's column order.
                    ' Adding or moving a column means changing this array in the same place.
                    StavkaMat = New String() { _
                        .STSifra_Art, _
                        .STImeArt, _
                        .STSEdmera, _
                        VoPakuvanje, _
                        Kolic.ToString, _
                        (Kolic - .STKolic_BO).ToString, _
                        .STKolic_BO.ToString, _
                        .STDokCena.ToString, _
                        PomArt, _
                        .STMagCena.ToString, _
                        .STNarIdOdNar.ToString, _
                        .STLokacija, _
                        VoLokacija, _
                        Pver, _
                        .STPTar.ToString, _
                        .STPOsn.ToString, _
                        "", _
                        "", _
                        "", _
                          .STImeMat, _
                        VoRedPol, _
                        .STTezina.ToString, _
                        VoCena1, _
                        VoKutija _
                        }

                    Me.MojList.DodajRedica(StavkaMat)

                End With
            Next
        End If
        Me.MojList.DodajRedica()
        Me.MojList.ZavrsiCrtanjeBezFokus()

        ' Column widths are applied again after loading, so the stock-price visibility matches the
        ' current order.
        Me.PrikSkrijMagCena()
        Me.MojList.PocniBezFokus()
    End Sub


End Class
