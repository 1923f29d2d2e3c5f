''' <summary>
''' Builds a full-screen keyboard-and-mouse menu from a jagged string definition: four main panels
''' (Meni1 to Meni4) in a two-by-two grid, plus five hidden submenu panels (Meni5 to Meni9) that
''' open beside them. The constructor sizes the layout, Load sets the offsets and then runs
''' Iniciraj, and Iniciraj positions the panels, creates one option control per code and wires the
''' shared handlers. Every option carries Tag = 10 * panel + position, which the arrow-key,
''' digit-shortcut, click and focus handlers decode to find the current panel and option. Codes
''' starting with "a-" run an action through MeniAktSite.MeniAkt, and codes starting with "aa" open
''' a submenu. The flags FokusVoPodmeni and OdPodMeni track whether a submenu holds focus, and
''' confirmed exit and user change are reported through the Kraj and PromeniUser events.
''' </summary>
Public Class MeniKvadr

    ''' <summary>
    ''' Added to each option's height to get the row step in CrtajPanel, so rows overlap by three
    ''' pixels; with a height of 20 each row is placed 17 pixels below the previous one.
    ''' </summary>
    Private Const OffY As Integer = -3

    ''' <summary>
    ''' Defaults used for other masks; SetirajParam overwrites them for the Gusta mask before Load
    ''' reads them.
    ''' </summary>
    Private KonfVisinaMoznost As Integer = 20, KonfGoleminaFont As Integer = 10
    Private KonfPanelSirina As Integer = 330, KonfPanelVisina As Integer = 230

    ''' <summary>
    ''' Used as the background of both the panels and their inactive options, so an unfocused option
    ''' blends into its panel.
    ''' </summary>
    Private DefPanelBoja As System.Drawing.Color = BojaMng.BojaKvadrMeni

    ''' <summary>
    ''' AktivMeni holds the panel number (1 to 9) of the focused option and decides which first
    ''' digits MeniKvadr_KeyPress accepts.
    ''' </summary>
    Private AktivMeni, AktivOpcija, AktivPodOpcija As Integer
    ''' <summary>
    ''' FokusVoPodmeni is true while focus is on an option of panels 5 to 9; it is cleared when a
    ''' main option gains focus or when a submenu panel is hidden.
    ''' </summary>
    Private OdPodMeni, FokusVoPodmeni As Boolean

    ''' <summary>
    ''' Zero until MeniKvadr_Load sets them to 20, so InicPaneli must run only after that
    ''' assignment.
    ''' </summary>
    Dim VertOffset, HorOffset As Integer
    ''' <summary>
    ''' PanelGolemProd is 140 pixels taller than PanelGolem and is used for Meni1 alone when
    ''' Zemi.MeniProdDali is "D", where it is the only panel shown.
    ''' </summary>
    Dim PanelGolem, OpcGolem, PanelGolemProd As System.Drawing.Size
    Private PanelBoja, AktPanelBoja As System.Drawing.Color
    Private OpcBoja, AktOpcBoja, OpcTekstBoja, AktOpcTekstBoja As System.Drawing.Color
    Private FontBukviBold, FontBukvi As System.Drawing.Font

    'opciite od menito
    Dim KMeni1(), KMeni2(), KMeni3(), KMeni4() As String
    ''' <summary>
    ''' Each KMeniN holds one row of the definition: index 0 is the header label code, and indexes 1
    ''' to UBound are the option codes.
    ''' </summary>
    Dim KMeni5(), KMeni6(), KMeni7(), KMeni8(), KMeni9() As String
    ''' <summary>
    ''' Filled ByRef by CrtajPanel with the option controls at indexes 1 to the option count.
    ''' </summary>
    Dim PMeni1(), PMeni2(), PMeni3(), PMeni4() As MeniOpcija
    Dim PMeni5(), PMeni6(), PMeni7(), PMeni8(), PMeni9() As MeniOpcija
    ''' <summary>
    ''' Indexed by panel number 1 to 9 (slot 0 stays empty), so Akcija can reach an option directly
    ''' as PMeni(panel)(position) decoded from a Tag.
    ''' </summary>
    Dim PMeni(9)() As MeniOpcija

    'broj na opcii vo pomod. i gl. menija
    Dim PanelOpcii(10) As Integer
    Private WithEvents AktivnaOpcija As New MeniOpcija("N"), PrethOpcija As New MeniOpcija("N")

    Dim bCistoPrazen As Boolean

    ''' <summary>
    ''' SetirajParam must run here, before Load, because Load and Iniciraj size the form, fonts and
    ''' panels from the Konf values it sets.
    ''' </summary>
    Public Sub New(ByVal MojaTipMaska As TekProm.TipoviMaski, ByVal CistoPrazen As Boolean)
        MyBase.New()
        bCistoPrazen = CistoPrazen

        SetirajParam(MojaTipMaska)
    End Sub

#Region " parametri na site opcii "

    ''' <summary>
    ''' Only the Gusta mask changes the font and panel sizes, with smaller values at 800x600; at
    ''' that resolution Load makes the form 3*20 + 2*296 = 652 by 3*20 + 2*200 = 460. Load resets
    ''' Size, so the 500 by 500 set here lasts only until then.
    ''' </summary>
    Private Sub SetirajParam(ByVal MojaTipMaska As TekProm.TipoviMaski)
        If MojaTipMaska = TekProm.TipoviMaski.Gusta Then
            If EkranParam.TekRezolucija = EkranParam.Rezolucija.r_800_600 Then
                KonfGoleminaFont = 9
                KonfPanelSirina = 296
                KonfPanelVisina = 200
                KonfVisinaMoznost = 15
            Else
                KonfGoleminaFont = 11
                KonfPanelSirina = 355
                KonfPanelVisina = 233
                KonfVisinaMoznost = 20
            End If
            Me.Height = 500
            Me.Width = 500
        ElseIf MojaTipMaska = TekProm.TipoviMaski.Mala Then
            Me.Height = 500
            Me.Width = 500
        End If
    End Sub
#End Region

#Region " Overridnuvanja "
    ''' <summary>
    ''' Runs on every Enter or Activated, so the left-side menu is rebuilt from DefMeniLevo each
    ''' time this form comes forward.
    ''' </summary>
    Friend Sub MeniKvadr_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter, MyBase.Activated
        oForm.LevPanelGolemina(True)
        MeniLevo.SetirajParam(TekProm.TipoviMaski.Gusta)
        MeniLevo.MeniLevoPrik(DefMeniLevo)
    End Sub
#End Region

#Region " Meni Levo "
    ''' <summary>
    ''' Uses the same branch order as Iniciraj: MeniSistem "K" wins over MeniProdDali "D", which
    ''' wins over the default list. Every list starts with "IME".
    ''' </summary>
    Private Function DefMeniLevo() As String()
        If TekParam.MeniSistem = "K" Then
            Dim MeniLevoExpXP(9) As String
            MeniLevoExpXP(0) = "IME" 'Gazda
            MeniLevoExpXP(1) = "a-profak" 'pregled fakturi
            MeniLevoExpXP(2) = "a-anal_naracki"
            MeniLevoExpXP(3) = "a-naracka_scan"
            MeniLevoExpXP(4) = "a-prevz-od-baza"
            MeniLevoExpXP(5) = "a-katart" 'Katalog na artikli
            MeniLevoExpXP(6) = "a-komint"
            MeniLevoExpXP(7) = "a-pregart" 'pregled art
            MeniLevoExpXP(8) = "a-pregkomint"
            MeniLevoExpXP(9) = "a-barajdok"
            Return MeniLevoExpXP
        ElseIf Zemi.MeniProdDali = "D" Then
            Dim MeniLevoProdDali(0) As String
            MeniLevoProdDali(0) = "IME" 'Gazda
            Return MeniLevoProdDali
        Else
            Dim MeniLevoDefault(9) As String
            MeniLevoDefault(0) = "IME" 'Gazda
            MeniLevoDefault(1) = "a-tekzal"
            MeniLevoDefault(2) = "a-katart" 'Katalog na artikli
            MeniLevoDefault(3) = "a-kartkup"
            MeniLevoDefault(4) = "a-kartdob"
            MeniLevoDefault(5) = "a-komint"
            MeniLevoDefault(6) = "a-specifkup"
            MeniLevoDefault(7) = "a-specifdob"
            MeniLevoDefault(8) = "a-barajdok"
            MeniLevoDefault(9) = "h-home"
            Return MeniLevoDefault
        End If
    End Function
#End Region

#Region " Inicijalizacija na Kvadr.Meni "
    ''' <summary>
    ''' Picks the definition row set, builds fonts, sizes and colors, then lays out the panels,
    ''' creates the options, copies them into PMeni and wires the handlers. Any exception, such as a
    ''' definition with fewer than nine rows, stops the remaining steps and only shows a message.
    ''' </summary>
    Private Sub Iniciraj()
        Dim MojKvadrMeni()() As String

        If TekParam.MeniSistem = "K" Then
            MojKvadrMeni = MeniDef.KvadrMeniSamoXDefinicija
        ElseIf Zemi.MeniProdDali = "D" Then
            MojKvadrMeni = MeniDef.KvadrMeniSamoProdDefinicija
        Else
            MojKvadrMeni = MeniDef.KvadrMeniDefinicija
        End If

        ' The bold font is used for each panel's header label and the regular font for its
        ' options.
        FontBukviBold = New System.Drawing.Font(TekProm.fontTekNum, KonfGoleminaFont, Drawing.FontStyle.Bold)
        FontBukvi = New System.Drawing.Font(TekProm.fontTekNum, KonfGoleminaFont, Drawing.FontStyle.Regular)
        Dim Brojac As Integer

        Try
            KMeni1 = MojKvadrMeni(0)
            KMeni2 = MojKvadrMeni(1)
            KMeni3 = MojKvadrMeni(2)
            KMeni4 = MojKvadrMeni(3)
            KMeni5 = MojKvadrMeni(4)
            KMeni6 = MojKvadrMeni(5)
            KMeni7 = MojKvadrMeni(6)
            KMeni8 = MojKvadrMeni(7)
            KMeni9 = MojKvadrMeni(8)

            ' With the defaults, panels are 330x230 and each option is 310x20, leaving a 20-pixel
            ' margin.
            PanelGolem = New System.Drawing.Size(KonfPanelSirina, KonfPanelVisina)
            OpcGolem = New System.Drawing.Size(KonfPanelSirina - 20, KonfVisinaMoznost)

            PanelGolemProd = New System.Drawing.Size(KonfPanelSirina, KonfPanelVisina + 140)

            PanelBoja = DefPanelBoja
            AktPanelBoja = System.Drawing.Color.LightGray

            OpcBoja = DefPanelBoja
            AktOpcBoja = BojaMng.BojaAktivnaPozadina

            OpcTekstBoja = System.Drawing.Color.MidnightBlue
            AktOpcTekstBoja = System.Drawing.Color.Black

            ' Must follow the size and color assignments above, because InicPaneli reads
            ' PanelGolem, OpcGolem and PanelBoja.
            InicPaneli()

            ' Meni1 is always shown, Meni2 is shown unless MeniProdDali is "D", and Meni3 to Meni9
            ' are shown only in the default system. Panels not added still get their options
            ' built, but DodeliHandleri walks only the form's controls, so those options get no
            ' handlers.
            Me.Controls.Add(Me.Meni1)

            If Zemi.MeniProdDali <> "D" Then
                Me.Controls.Add(Me.Meni2)
            End If

            If TekParam.MeniSistem <> "K" Then
                If Zemi.MeniProdDali <> "D" Then
                    Me.Controls.Add(Me.Meni3)
                    Me.Controls.Add(Me.Meni4)
                    Me.Controls.Add(Me.Meni5)
                    Me.Controls.Add(Me.Meni6)
                    Me.Controls.Add(Me.Meni7)
                    Me.Controls.Add(Me.Meni8)
                    Me.Controls.Add(Me.Meni9)
                End If
            End If

            ' Because index 0 is the header, UBound equals the option count; a row of six codes
            ' gives 5. CrtajPanel reads these counts, so they must be filled before it runs.
            PanelOpcii(1) = UBound(KMeni1)
            PanelOpcii(2) = UBound(KMeni2)
            PanelOpcii(3) = UBound(KMeni3)
            PanelOpcii(4) = UBound(KMeni4)
            PanelOpcii(5) = UBound(KMeni5)
            PanelOpcii(6) = UBound(KMeni6)
            PanelOpcii(7) = UBound(KMeni7)
            PanelOpcii(8) = UBound(KMeni8)
            PanelOpcii(9) = UBound(KMeni9)

            ' Panels 1 to 4 get "N" and submenu panels 5 to 9 get "D"; only "D" options receive
            ' the DesnoMeni context menu.
            CrtajPanel(Meni1, KMeni1, PMeni1, "N")
            CrtajPanel(Meni2, KMeni2, PMeni2, "N")
            CrtajPanel(Meni3, KMeni3, PMeni3, "N")
            CrtajPanel(Meni4, KMeni4, PMeni4, "N")
            CrtajPanel(Meni5, KMeni5, PMeni5, "D")
            CrtajPanel(Meni6, KMeni6, PMeni6, "D")
            CrtajPanel(Meni7, KMeni7, PMeni7, "D")
            CrtajPanel(Meni8, KMeni8, PMeni8, "D")
            CrtajPanel(Meni9, KMeni9, PMeni9, "D")

            ' Each array gets count + 2 slots, but only 1 to count are filled; Akcija keeps
            ' navigation inside that range, so slot 0 and the last slot stay Nothing.
            ReDim PMeni(1)(PanelOpcii(1) + 1)
            For Brojac = 1 To PanelOpcii(1)
                PMeni(1)(Brojac) = PMeni1(Brojac)
            Next

            ReDim PMeni(2)(PanelOpcii(2) + 1)
            For Brojac = 1 To PanelOpcii(2)
                PMeni(2)(Brojac) = PMeni2(Brojac)
            Next

            ReDim PMeni(3)(PanelOpcii(3) + 1)
            For Brojac = 1 To PanelOpcii(3)
                PMeni(3)(Brojac) = PMeni3(Brojac)
            Next

            ReDim PMeni(4)(PanelOpcii(4) + 1)
            For Brojac = 1 To PanelOpcii(4)
                PMeni(4)(Brojac) = PMeni4(Brojac)
            Next

            ReDim PMeni(5)(PanelOpcii(5) + 1)
            For Brojac = 1 To PanelOpcii(5)
                PMeni(5)(Brojac) = PMeni5(Brojac)
            Next

            ReDim PMeni(6)(PanelOpcii(6) + 1)
            For Brojac = 1 To PanelOpcii(6)
                PMeni(6)(Brojac) = PMeni6(Brojac)
            Next

            ReDim PMeni(7)(PanelOpcii(7) + 1)
            For Brojac = 1 To PanelOpcii(7)
                PMeni(7)(Brojac) = PMeni7(Brojac)
            Next

            ReDim PMeni(8)(PanelOpcii(8) + 1)
            For Brojac = 1 To PanelOpcii(8)
                PMeni(8)(Brojac) = PMeni8(Brojac)
            Next

            ReDim PMeni(9)(PanelOpcii(9) + 1)
            For Brojac = 1 To PanelOpcii(9)
                PMeni(9)(Brojac) = PMeni9(Brojac)
            Next

            ' Runs last so the recursive walk finds every option already placed inside the panels
            ' added to the form.
            DodeliHandleri(Me)

        Catch ex As Exception
            MsgBox(" vo Iniciraj(): " & ex.Message & "Source: " & ex.Source)
        End Try
    End Sub

#Region " Postavi gi Panels "
    ''' <summary>
    ''' Each panel's Tag is its number, which CrtajPanel uses to look up its option count and build
    ''' option Tags. With 20-pixel offsets and 330x230 panels, Meni2 sits at x = 40 + 330 = 370 and
    ''' Meni3 at y = 40 + 230 = 270. Meni5 sits at y = 20 + 3*20 + 5 = 85 with the default option
    ''' height.
    ''' </summary>
    Private Sub InicPaneli()
        With Meni1
            .Name = "Meni1"
            .BorderStyle = BorderStyle.FixedSingle
            .Visible = True
            If Zemi.MeniProdDali <> "D" Then
                .Size = PanelGolem
            Else
                .Size = PanelGolemProd
            End If
            .BackColor = PanelBoja
            .Location = New System.Drawing.Point(HorOffset, VertOffset)
            .Tag = 1
        End With

        With Meni2
            .Name = "Meni2"
            .BorderStyle = BorderStyle.FixedSingle
            .Visible = True
            .Size = PanelGolem
            .BackColor = PanelBoja
            .Location = New System.Drawing.Point(2 * HorOffset + PanelGolem.Width, VertOffset)
            .Tag = 2
        End With

        With Meni3
            .Name = "Meni3"
            .BorderStyle = BorderStyle.FixedSingle
            .Visible = True
            .Size = PanelGolem
            .BackColor = PanelBoja
            .Location = New System.Drawing.Point(HorOffset, 2 * VertOffset + PanelGolem.Height)
            .Tag = 3
        End With

        With Meni4
            .Name = "Meni4"
            .BorderStyle = BorderStyle.FixedSingle
            .Visible = True
            .Size = PanelGolem
            .BackColor = PanelBoja
            .Location = New Point(2 * HorOffset + PanelGolem.Width, 2 * VertOffset + PanelGolem.Height)
            .Tag = 4
        End With

        With Meni5
            .Name = "Meni5"
            .BorderStyle = BorderStyle.FixedSingle
            .Visible = False
            .Size = PanelGolem
            .BackColor = PanelBoja
            .Location = New System.Drawing.Point(300 + HorOffset, VertOffset + 3 * OpcGolem.Height + 5)
            .Tag = 5
        End With

        With Meni6
            .Name = "Meni6"
            .BorderStyle = BorderStyle.FixedSingle
            .Visible = False
            .Size = PanelGolem
            .BackColor = PanelBoja
            .Location = New System.Drawing.Point(300 + HorOffset, VertOffset + 4 * OpcGolem.Height + 5)
            .Tag = 6
        End With

        With Meni7
            .Name = "Meni7"
            .BorderStyle = BorderStyle.FixedSingle
            .Visible = False
            .Size = PanelGolem
            ' Submenus 7 to 9 are 40 pixels taller than the main panels to hold more rows.
            .Height += 40
            .BackColor = PanelBoja
            .Location = New System.Drawing.Point(30 + HorOffset, VertOffset + 7 * OpcGolem.Height)
            .Tag = 7
        End With

        With Meni8
            .Name = "Meni8"
            .BorderStyle = BorderStyle.FixedSingle
            .Visible = False
            .Size = PanelGolem
            .Height += 40
            .BackColor = PanelBoja
            .Location = New System.Drawing.Point(30 + HorOffset, VertOffset + 8 * OpcGolem.Height)
            .Tag = 8
        End With

        With Meni9
            .Name = "Meni9"
            .BorderStyle = BorderStyle.FixedSingle
            .Visible = False
            .Size = PanelGolem
            .Height += 40
            .BackColor = PanelBoja
            .Location = New System.Drawing.Point(30 + HorOffset, VertOffset + 5 * OpcGolem.Height)
            .Tag = 9
        End With
    End Sub
#End Region

#Region " Postavi gi Opciite na kopce vo sekoj panel "
    'Procedura za pronaoganje i postavuvanje na opciite vo sekoj panel.
    'KoiOpcii ke sodrzi konkretni opcii

    Private Sub CrtajPanel(ByVal KojPanel As System.Windows.Forms.Panel, ByVal KoiOpcii() As String, ByRef PMeni() As MeniOpcija, ByVal VoPodmeni As String)
        ' Creates one header label and MaxOp option controls inside KojPanel, and returns the
        ' options through the ByRef PMeni. Exceptions are reduced to a fixed message, leaving the
        ' panel partly filled.
        Dim OprIzgled As System.Windows.Forms.Cursor
        Dim Brojac, MaxOp As Integer
        Dim OprPrvaOpcija As System.Windows.Forms.Label

        Try
            ' KojPanel.Tag holds the panel number set in InicPaneli, so this looks up the count
            ' stored in Iniciraj.
            MaxOp = PanelOpcii(KojPanel.Tag)
            'Postavuvanje na inicijalen broj na clenovi vo opciite vo sekoj panel
            ReDim Preserve PMeni(MaxOp + 1)

            OprIzgled = Cursors.Hand

            'Prva opcija vo sekoj Meni
            OprPrvaOpcija = New System.Windows.Forms.Label
            With OprPrvaOpcija
                .Name = KoiOpcii(0)
                ' The header label shows the display name that MeniAktSite.MeniMapIme gives for
                ' code KoiOpcii(0).
                .Text = MeniAktSite.MeniMapIme(.Name)
                .Size = OpcGolem
                .Font = FontBukviBold
                .Location = New System.Drawing.Point(48, 5)
                .BackColor = OpcBoja
                .ForeColor = OpcTekstBoja
                .BorderStyle = BorderStyle.None
            End With
            ' The header is added first, so it is Controls(0), and options are Controls(1) onward;
            ' Load and PrikaziPodmeni rely on Controls(1) being the first option.
            KojPanel.Controls.Add(OprPrvaOpcija)

            'Drugi Opcii vo sekoj Meni.
            Dim PanelOpc As MeniOpcija
            For Brojac = 1 To MaxOp
                PanelOpc = New MeniOpcija(VoPodmeni)
                With PanelOpc
                    .Name = KoiOpcii(Brojac)
                    ' Panel 3, option 4 gets Tag 34. The Tag is decoded with \ 10 and Mod 10, so
                    ' it maps back correctly only while a panel has at most nine options.
                    .Tag = 10 * KojPanel.Tag + Brojac
                    ' Str puts a leading space before a positive number, so option 34 reads " (
                    ' 34)    " followed by its display name.
                    .Text = " (" & Str(.Tag) & ")    " & MeniAktSite.MeniMapIme(.Name)
                    .Size = OpcGolem
                    .Font = FontBukvi
                    ' The control's height after Size and Font are set drives the spacing; with a
                    ' height of 20, option 1 lands at 6 + 3 + 17 = 26 and option 2 at 43.
                    .Location = New Point(5, .Height \ 3 + 3 + Brojac * (.Height + OffY))

                    .BackColor = OpcBoja
                    .ForeColor = OpcTekstBoja

                    ' Read-only, with no visible selection and a hand cursor, so the control acts
                    ' as a clickable menu entry rather than an editable field.
                    .ReadOnly = True
                    .BorderStyle = BorderStyle.None
                    .SelectionLength = 0
                    .HideSelection = True
                    .Cursor = OprIzgled
                    If VoPodmeni = "D" Then
                        .ContextMenu = Me.DesnoMeni
                    End If
                End With

                ' Stores into the caller's PMeniN array through ByRef, which Iniciraj then copies
                ' into PMeni.
                PMeni(Brojac) = PanelOpc
                KojPanel.Controls.Add(PanelOpc)
            Next

        Catch ex As Exception
            MsgBox("Vo CrtajPanel()")
        End Try
    End Sub

#End Region

#End Region 'Iniciraj

#Region " Menuja i opciite "
    Private Sub MeniKvadr_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Must be set before Iniciraj, because InicPaneli positions the panels from these offsets.
        VertOffset = 20
        HorOffset = 20

        With Me
            ' Image.FromFile throws if the file is absent, and that exception escapes Load before
            ' Iniciraj runs.
            .BackgroundImage = Image.FromFile(PatekaExe & "bck.gif")
            .KeyPreview = True
            .SendToBack()
            .FormBorderStyle = Windows.Forms.FormBorderStyle.None

            ' With the defaults the form is 3*20 + 2*330 = 720 by 3*20 + 2*230 = 520: two panel
            ' columns and rows with three gaps.
            .Size = New System.Drawing.Size(3 * HorOffset + 2 * KonfPanelSirina, 3 * VertOffset + 2 * KonfPanelVisina)

            .KeyPreview = True
        End With

        Iniciraj()

        ' The single context-menu item, shown on submenu options, hides all submenus through
        ' Zatvori.
        With DesnoMeni.MenuItems
            .Add(New MenuItem("Zatvori Podmeni", New EventHandler(AddressOf Zatvori)))
        End With
        OdPodMeni = False
        FokusVoPodmeni = False
        AktivMeni = 1
        AktivOpcija = 1
        AktivPodOpcija = 0

        Try
            ' Controls(1) is the first option, because Controls(0) is the header label; the empty
            ' Catch leaves focus unset when Meni1 has no options.
            Me.ActiveControl = Meni1.Controls(1)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Recurses into nested panels and attaches the four option handlers to every TextBox or
    ''' MeniOpcija; header labels get none. Each call adds handlers again, so it is run once from
    ''' Iniciraj.
    ''' </summary>
    Private Sub DodeliHandleri(ByVal MojContainer As System.Windows.Forms.Control)
        Dim KoiScreen As System.Windows.Forms.Control

        For Each KoiScreen In MojContainer.Controls
            If TypeOf KoiScreen Is Panel Then
                DodeliHandleri(KoiScreen)
            ElseIf TypeOf KoiScreen Is TextBox Or TypeOf KoiScreen Is MeniOpcija Then
                AddHandler KoiScreen.MouseEnter, AddressOf Me.Opcija_MouseEnter
                AddHandler KoiScreen.Click, AddressOf Me.Opcija_Click
                AddHandler KoiScreen.Enter, AddressOf Me.Opcija_Enter
                AddHandler KoiScreen.Leave, AddressOf Me.Opcija_Leave
            End If
        Next
    End Sub
#End Region


#Region " Eventi "

    Private Sub Meni_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Meni8.Enter, Meni9.Enter, Meni7.Enter, Meni6.Enter, Meni5.Enter, Meni4.Enter, Meni2.Enter, Meni1.Enter, Meni3.Enter
        ' sender.Tag is the panel number assigned in InicPaneli.
        AktivMeni = sender.Tag
    End Sub

    ''' <summary>
    ''' Hovering moves focus to the option, which fires Opcija_Enter and recolors it. While a
    ''' submenu holds focus, hovering over an option whose code is in any submenu list keeps
    ''' submenus open; any other option first closes them.
    ''' </summary>
    Private Sub Opcija_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        If Meni5.Visible Or Meni6.Visible Or Meni7.Visible Or Meni8.Visible Or Meni9.Visible Then

            If FokusVoPodmeni Then
                Dim x As Integer = Array.IndexOf(KMeni5, sender.Name)
                If x <> -1 Then
                    Me.ActiveControl = sender
                Else
                    x = Array.IndexOf(KMeni6, sender.Name)
                    If x <> -1 Then
                        Me.ActiveControl = sender
                    Else '7 8 9
                        x = Array.IndexOf(KMeni7, sender.Name)
                        If x <> -1 Then
                            Me.ActiveControl = sender
                        Else
                            x = Array.IndexOf(KMeni8, sender.Name)
                            If x <> -1 Then
                                Me.ActiveControl = sender
                            Else
                                x = Array.IndexOf(KMeni9, sender.Name)
                                If x <> -1 Then
                                    Me.ActiveControl = sender
                                Else
                                    SkrijPodmeni()
                                    Me.ActiveControl = sender
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                Me.ActiveControl = sender
            End If

        Else
            Me.ActiveControl = sender
        End If

    End Sub

    Private Sub Opcija_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Tag \ 10 of 4 or less means a main-panel option. Outside a submenu, "a-" codes run their
        ' action and other codes open their submenu with focus. While a submenu has focus, a main
        ' option only takes focus.
        If (sender.Tag \ 10) <= 4 And Not FokusVoPodmeni Then
            SkrijPodmeni()

            If sender.Name.StartsWith("a-") Then
                MeniAktSite.MeniAkt(sender.Name)
            Else
                PrikaziPodmeni(sender.Name, True)
            End If

        ElseIf (sender.Tag \ 10) <= 4 And FokusVoPodmeni Then
            Me.ActiveControl = sender
        Else
            ' A click on a submenu option runs its code as an action, whatever its prefix.
            If sender.Tag \ 10 >= 5 Then
                MeniAktSite.MeniAkt(sender.Name)
            End If
        End If
    End Sub

    Private Sub Opcija_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Tag 14 gives AktivMeni 1, keeping the digit-shortcut rules in step with focus.
        AktivMeni = sender.Tag \ 10

        ' A main option closes any open submenu. An "aa" code previews its submenu without moving
        ' focus, which lets Akcija step into it with Left or Right.
        If sender.Tag \ 10 <= 4 Then

            SkrijPodmeni()
            FokusVoPodmeni = False

            If CStr(sender.Name).StartsWith("aa") Then
                PrikaziPodmeni(CStr(sender.Name), False)
            End If
        ElseIf sender.Tag \ 10 >= 5 Then
            ' Entering a submenu option marks focus as inside a submenu, which changes how
            ' MouseEnter and Click behave.
            OdPodMeni = True
            FokusVoPodmeni = True
        End If
        sender.BackColor = AktOpcBoja 'na fokus go bojame

        sender.ForeColor = AktOpcTekstBoja
    End Sub

    Private Sub Opcija_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Restores the colors set by Opcija_Enter, so only the focused option is highlighted.
        sender.BackColor = OpcBoja
        sender.ForeColor = OpcTekstBoja
    End Sub

    Private Sub PodMeni_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Meni8.VisibleChanged, Meni7.VisibleChanged, Meni6.VisibleChanged, Meni5.VisibleChanged, Meni9.VisibleChanged

        ' Hiding any submenu panel clears both flags, so after SkrijPodmeni, main options behave
        ' as top level again.
        If sender.Visible = False Then
            FokusVoPodmeni = False
            OdPodMeni = False
        Else
            OdPodMeni = True
        End If
    End Sub

    Private Sub Opcija_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            ' Arrives at form level because KeyPreview is set; these keys are marked handled and
            ' passed to Akcija with the focused control, and all other keys pass through
            ' unchanged.
            Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.Escape, Keys.F10
                e.Handled = True
                Akcija(e.KeyCode, Me.ActiveControl)
        End Select
    End Sub

    Private Sub MeniKvadr_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim Tipka As Keys = e.KeyCode
        ' Alt is tested before Control, so Alt+F12 opens the modal dialog, which is disposed once
        ' it closes.
        If Tipka = Keys.F12 And e.Alt Then
            e.Handled = True
            Dim FormaZem As New PrevzOperacii
            FormaZem.ShowDialog()
            FormaZem.Dispose()
        ElseIf Tipka = Keys.F12 And e.Control Then
            ' Ctrl+F12 is only consumed here, with no further action.
            e.Handled = True
        ElseIf Tipka = Keys.End Then
            'Cisti go brzo prebarot ako e vkluceno tasteriranje.
            If TekParam.SifAvtoDel = "D" Then
                TugaSifra.CistBrzPrebar(Me)
            End If
        ElseIf Tipka = Keys.Home Then
            'Pregled na saldo na izbraniot komintent.
            BrzKomint.PrikaziSaldo(Me)
        ElseIf Tipka = Keys.F11 And e.Alt Then
            e.Handled = True
            ' Alt+F11 lets the host form react to a user change through the PromeniUser event.
            RaiseEvent PromeniUser()
        End If
    End Sub

    Private Sub MeniKvadr_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Static state spans keypresses: Brojka holds the accepted first digit (the panel) and
        ' Zatvori is true while a second digit is awaited.
        Static Brojka As Integer
        Static Zatvori As Boolean
        Dim Opcija As Integer
        Dim PopUpMeniSod As Boolean = False
        Dim KodOpcija As String

        If Char.IsDigit(e.KeyChar) Then
            e.Handled = True

            If Not Zatvori Then
                Brojka = Val(e.KeyChar.ToString)
                ' A first digit 9 is always rejected, so panel 9 options cannot be reached by
                ' typed digits.
                If Brojka = 9 Then
                    Brojka = 0
                    Beep()
                ElseIf Brojka = 0 Then
                    Zatvori = True
                Else
                    ' From a main panel any panel 1 to 4 may be chosen; from a submenu only its
                    ' own number is accepted, so in panel 5 only 5 starts a shortcut.
                    If AktivMeni >= 1 And AktivMeni <= 4 Then
                        If Brojka >= 1 And Brojka <= 4 Then
                            Zatvori = True
                        Else
                            Brojka = 0
                            Beep()
                        End If
                    Else
                        If Brojka = AktivMeni Then
                            Zatvori = True
                        Else
                            Brojka = 0
                            Beep()
                        End If
                    End If
                End If
            Else
                ' Second digit: it always ends the waiting state, accepted or not.
                Opcija = Val(e.KeyChar.ToString)
                Zatvori = False
                ' "00" asks for exit; a 0 after a nonzero first digit only leaves Opcija at 0, so
                ' no option runs.
                If Opcija = 0 Then
                    If Brojka = 0 Then
                        PopUpMeniSod = True
                    End If
                ElseIf Opcija > PanelOpcii(Brojka) Then
                    Opcija = 0
                    Brojka = 0
                    Beep()
                End If
            End If

            ' Both digits are nonzero only after an accepted pair; typing 3 then 4 maps Tag 34 to
            ' KMeni3(4). After the first digit Opcija is still 0, so nothing runs yet.
            If Not Brojka = 0 And Not Opcija = 0 Then
                KodOpcija = MapTagOpcijaIme(Brojka * 10 + Opcija)
                Brojka = 0
                Opcija = 0
            Else
                KodOpcija = ""
            End If
        ElseIf e.KeyChar = ChrW(Keys.Return) Then
            e.Handled = True
            KodOpcija = Me.ActiveControl.Name
        End If

        ' For other keys KodOpcija is never assigned, and in VB an unassigned string equals "", so
        ' nothing runs.
        If KodOpcija <> "" Then
            If KodOpcija.StartsWith("a-") Then
                MeniAktSite.MeniAkt(KodOpcija)
            Else
                PrikaziPodmeni(KodOpcija, True)
            End If
        ElseIf PopUpMeniSod = True Then
            ObrabotiKraj()
        End If
    End Sub

    ''' <summary>
    ''' Reverses the Tag encoding: 34 gives panel 3 and position 4, so the result is KMeni3(4). A
    ''' panel number outside 1 to 9 returns Nothing.
    ''' </summary>
    Private Function MapTagOpcijaIme(ByVal TagBr As Integer) As String
        Dim RedenBrMeni, RedenBrOpc As Integer

        RedenBrMeni = TagBr \ 10
        RedenBrOpc = TagBr Mod 10

        If RedenBrMeni = 1 Then
            Return KMeni1(RedenBrOpc)
        ElseIf RedenBrMeni = 2 Then
            Return KMeni2(RedenBrOpc)
        ElseIf RedenBrMeni = 3 Then
            Return KMeni3(RedenBrOpc)
        ElseIf RedenBrMeni = 4 Then
            Return KMeni4(RedenBrOpc)
        ElseIf RedenBrMeni = 5 Then
            Return KMeni5(RedenBrOpc)
        ElseIf RedenBrMeni = 6 Then
            Return KMeni6(RedenBrOpc)
        ElseIf RedenBrMeni = 7 Then
            Return KMeni7(RedenBrOpc)
        ElseIf RedenBrMeni = 8 Then
            Return KMeni8(RedenBrOpc)
        ElseIf RedenBrMeni = 9 Then
            Return KMeni9(RedenBrOpc)
        End If
    End Function

#End Region

#Region " FOrmulapodKlik a podFokus "
    ''' <summary>
    ''' Only the five listed "aa" codes have submenus. Any other code leaves PomocenMeni as Nothing,
    ''' and the resulting exception is caught and ignored, so nothing is shown.
    ''' </summary>
    Private Sub PrikaziPodmeni(ByVal KojaOpcija As String, ByVal SoFokus As Boolean)
        Dim PomocenMeni As System.Windows.Forms.Panel
        If KojaOpcija = "aa-pregnal" Then
            PomocenMeni = Meni5
        ElseIf KojaOpcija = "aa-pecdok" Then
            PomocenMeni = Meni6
        ElseIf KojaOpcija = "aa-matic" Then
            PomocenMeni = Meni7
        ElseIf KojaOpcija = "aa-pregmatic" Then
            PomocenMeni = Meni8
        ElseIf KojaOpcija = "aa-komerc" Then
            PomocenMeni = Meni9
        End If

        Try
            With PomocenMeni
                .Show()
                .BringToFront()
                If SoFokus Then
                    ' Controls(1) is the first option; focusing it fires Opcija_Enter, which sets
                    ' FokusVoPodmeni, while Show fires PodMeni_VisibleChanged.
                    .Controls(1).Focus()
                End If
            End With
        Catch ex As Exception
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Decodes the focused option's Tag into panel and position and picks the next option to focus.
    ''' Combinations with no matching branch leave PanelOp as the current option, so focus stays
    ''' put.
    ''' </summary>
    Private Sub Akcija(ByVal Tipka As Keys, ByVal Opcija As System.Windows.Forms.Control)
        Dim PrvBroj, VtorBroj As Integer
        Dim PanelOp As New MeniOpcija("N"), PomInt As Integer

        PomInt = Opcija.Tag
        PrvBroj = PomInt \ 10
        VtorBroj = PomInt Mod 10
        PanelOp = Opcija

        Try
            If TypeOf Opcija Is MeniOpcija Then 'ak e MeniOpcija
                Select Case Tipka
                    Case Keys.Up
                        ' Up and Down wrap inside the panel: in a five-option panel 2, Up from 21
                        ' goes to 25 and Down from 25 goes to 21.
                        If VtorBroj = 1 Then
                            PanelOp = PMeni(PrvBroj)(PanelOpcii(PrvBroj))
                        Else
                            PanelOp = PMeni(PrvBroj)(VtorBroj - 1)
                        End If
                    Case Keys.Down
                        If VtorBroj = PanelOpcii(PrvBroj) Then
                            PanelOp = PMeni(PrvBroj)(1)
                        Else
                            PanelOp = PMeni(PrvBroj)(VtorBroj + 1)
                        End If
                    Case Keys.Left
                        ' Left cycles the main panels 1 to 4 to 3 to 2 to 1, landing on their
                        ' first options; from submenus 5 and 6 it closes them and returns to
                        ' options 4 and 5 of panel 1.
                        If Opcija.Name.StartsWith("a-") Or (Opcija.Name.StartsWith("aa") And (PrvBroj = 1 Or PrvBroj = 3)) Then
                            If PrvBroj = 1 Then
                                PanelOp = PMeni(4)(1)
                            ElseIf PrvBroj >= 2 And PrvBroj <= 4 Then
                                PanelOp = PMeni(PrvBroj - 1)(1)
                            ElseIf PrvBroj = 5 Then
                                SkrijPodmeni()
                                PanelOp = PMeni(1)(4)
                            ElseIf PrvBroj = 6 Then
                                SkrijPodmeni()
                                PanelOp = PMeni(1)(5)
                            End If


                        ElseIf Opcija.Name = "aa-matic" Then
                            PanelOp = PMeni(7)(1)
                        ElseIf Opcija.Name = "aa-pregmatic" Then
                            PanelOp = PMeni(8)(1)
                        ElseIf Opcija.Name = "aa-komerc" Then
                            PanelOp = PMeni(9)(1)
                        End If

                    Case Keys.Right
                        ' Right mirrors Left: 1 to 2 to 3 to 4 to 1. From submenus 7, 8 and 9 it
                        ' closes them and goes to options 3 and 4 of panel 4 or option 6 of panel
                        ' 2.
                        If Opcija.Name.StartsWith("a-") Or (Opcija.Name.StartsWith("aa") And (PrvBroj = 2 Or PrvBroj = 4)) Then
                            If PrvBroj = 4 Then
                                PanelOp = PMeni(1)(1)
                            ElseIf PrvBroj >= 1 And PrvBroj <= 3 Then
                                PanelOp = PMeni(PrvBroj + 1)(1)
                            ElseIf PrvBroj = 7 Then
                                SkrijPodmeni()
                                PanelOp = PMeni(4)(3)
                            ElseIf PrvBroj = 8 Then
                                SkrijPodmeni()
                                PanelOp = PMeni(4)(4)
                            ElseIf PrvBroj = 9 Then
                                SkrijPodmeni()
                                PanelOp = PMeni(2)(6)
                            End If
                        ElseIf Opcija.Name = "aa-pregnal" Then
                            PanelOp = PMeni(5)(1)
                        ElseIf Opcija.Name = "aa-pecdok" Then
                            PanelOp = PMeni(6)(1)
                        End If
                    Case Keys.Escape
                        ' Escape closes the submenus and goes to the first option of the parent
                        ' panel: 7 and 8 return to panel 4, 9 to panel 2, 5 and 6 to panel 1.
                        If PrvBroj = 7 Or PrvBroj = 8 Then
                            PrvBroj = 4
                        ElseIf PrvBroj = 9 Then
                            PrvBroj = 2
                        ElseIf PrvBroj = 5 Or PrvBroj = 6 Then
                            PrvBroj = 1
                        End If
                        SkrijPodmeni()
                        PanelOp = PMeni(PrvBroj)(1)
                    Case Keys.F10
                        ' F10 asks for exit confirmation, and focus then stays on the current
                        ' option.
                        ObrabotiKraj()
                End Select

                ' Setting ActiveControl fires Leave and Enter, so the highlight and AktivMeni
                ' follow the move.
                Me.ActiveControl = PanelOp
            ElseIf TypeOf Opcija Is System.Windows.Forms.Panel Then
                Opcija.Controls(1).Focus()
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Hides all five submenus; each one hidden fires PodMeni_VisibleChanged, which clears the
    ''' submenu flags.
    ''' </summary>
    Private Sub SkrijPodmeni()
        If Meni5.Visible Then
            Meni5.Hide()
        End If
        If Meni6.Visible Then
            Meni6.Hide()
        End If
        If Meni7.Visible Then
            Meni7.Hide()
        End If
        If Meni8.Visible Then
            Meni8.Hide()
        End If
        If Meni9.Visible Then
            Meni9.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Handler for the "Zatvori Podmeni" item added to DesnoMeni in Load.
    ''' </summary>
    Private Sub Zatvori(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SkrijPodmeni()
    End Sub

#End Region

#Region " Obrabotka na kraj "
    ''' <summary>
    ''' Loads the dialog's message, title and button texts from resources and shows the dialog
    ''' modally. Kraj is raised only on Yes, and the dialog is disposed after its result is read.
    ''' </summary>
    Private Sub ObrabotiKraj()
        Dim KrajProzor As New MsgKraj
        Dim KrajMsg, KrajNasl, KrajDA, KrajNE As String

        With ResNasi.ResMeniDaj
            KrajMsg = .GetStrRob("Kraj")
            KrajNasl = .GetStrRob("KrajNasl")
            KrajDA = .GetStrRob("KopceDA")
            KrajNE = .GetStrRob("KopceNE")
        End With

        Dim Izlez As System.Windows.Forms.DialogResult
        With KrajProzor
            .Poraka = KrajMsg
            .Naslov = KrajNasl
            .DA = KrajDA
            .NE = KrajNE
        End With
        Izlez = KrajProzor.ShowDialog
        KrajProzor.Dispose()

        If Izlez = Windows.Forms.DialogResult.Yes Then
            RaiseEvent Kraj()
        End If
    End Sub
#End Region

#Region " Delegates "
    ''' <summary>
    ''' PromeniUser is raised on Alt+F11 and Kraj after a confirmed exit; the hosting code decides
    ''' what each means.
    ''' </summary>
    Public Delegate Sub PromeniUserEventHandler()
    Public Event PromeniUser As PromeniUserEventHandler
    Public Delegate Sub KrajEventHandler()
    Public Event Kraj As KrajEventHandler

#End Region

End Class
