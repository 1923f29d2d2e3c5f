' Builds and runs an editing form for the privileges of one group, backed by a BazaPriv object
' that holds the group name and SitePrivil, a set of privilege arrays. NacrtajEkran lays out one
' tab per array and one row of seven checkboxes per privilege. It stores those checkboxes on each
' privilege in NaEkranPrez and tags each checkbox with its array and row index in XPole and YPole.
' The CheckedChanged handlers use those indexes to find the sibling checkboxes, apply the
' exclusion rules among them, and write the six editable states back to the privilege as "D" or
' "N". The other direction, privilege to checkboxes, runs through PostaviTekCheck when a panel is
' built, when BazaPriv raises DodeliOdObj, and when the form restarts.
Imports System.Data.SqlClient
Imports System.Data.DataTable
Imports System.Runtime.InteropServices


Public Class MaskPriv
    ''' <summary>
    ''' Declared WithEvents so that its DodeliOdObj event reaches MoiPriv_DodeliOdObj; the same
    ''' object is also passed to the base form in the constructor.
    ''' </summary>
    Private WithEvents MoiPriv As BazaPriv
    Private sPoraka As String = ""

    Sub New(ByVal LokObj As BazaPriv, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        ' Ovoj povik e neophoden za Windows Form Designer-ot.
        InitializeComponent()

        '
        ' Add any constructor code after InitializeComponent call
        '
        MoiPriv = LokObj
        ' The arrays must be filled before NacrtajEkran runs, because it reads SitePrivil(0)(0)
        ' and walks every array to build the tabs.
        MoiPriv.PolniPrivilegii()
    End Sub

    ''' <summary>
    ''' Fixed answers to base-form queries; neither depends on the loaded privileges.
    ''' </summary>
    Protected Overloads Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overloads Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Places the group field on the main tab, then builds one privilege panel per array: array 0
    ''' shares the main tab, and each later array gets its own tab. SitePrivil(0) is used without a
    ''' null check, so at least one array with an element 0 is required.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim xcc As Integer, VisinPanelRob As Integer = 420
        Dim OffTopPanel As Integer = 60
        GreskaProv.ContainerControl = Me


        ' ------------ Prv Container od Ekran - Opsti ---------------------
        OpstiPodatociForma("a-privil", 600, TekProm.fontTekNum, 9, 830)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        Call ForsirajNajlevo()
        ' ---------------------------------------------------------
        Call NovTabCelAnchorGore(MojTabCel, 495)

        ' Element 0 of each array serves only as a header: its Operacija names the tab, and every
        ' row loop starts at index 1.
        Dim Laa As String = MeniAktSite.MeniMapIme(MoiPriv.SitePrivil(0)(0).Operacija)
        Call NovTabEden(PrefixNeKod + Laa, MojTabGlaven, MojTabCel)
        Call NovContainer(MojTabGlaven)

        Call NovBezGroup()
        ' Postavka na poleto "GRUPA-KORISNIK" itn predefinirana za formata
        DodPoleOpisMe("priv-grupa-korisnik", 17, lblGrupa, txtGrupa, lblImeGrKor, 20)
        txtGrupa.DelOdKluc = True
        Call NadoluTekMe(-0.5F)
        DodPoleMe("prazen", 1, lblNisto, txtNisto)

        Call ZavrsiNovBezGroup()

        ' The array index is passed on as KadeX and becomes each checkbox's XPole, which is how
        ' the handlers find their way back into SitePrivil; arrays that are Nothing are skipped
        ' without a tab.
        For xcc = 0 To UBound(MoiPriv.SitePrivil)
            If xcc = 0 Then
                DodajPanel(MojTabGlaven, MoiPriv.SitePrivil(xcc), VisinPanelRob, OffTopPanel, xcc)
            Else
                If IsNothing(MoiPriv.SitePrivil(xcc)) = False Then
                    DodajPanel(Nothing, MoiPriv.SitePrivil(xcc), VisinPanelRob, OffTopPanel, xcc)
                End If
            End If
        Next
        Call DefContainer()

    End Sub

    ''' <summary>
    ''' Creates the column headers, a panel with three bulk buttons, and one row of label plus seven
    ''' checkboxes for each element from 1 to UBound(acPole). It then links each row's checkboxes to
    ''' its privilege and shows the current values.
    ''' </summary>
    Private Sub DodajPanel(ByVal wPrethTab As OpstEdenTabPage, ByVal acPole() As BazaPriv.Privilegija, ByVal VisinaPanel As Integer, ByVal OffsetPanelY As Integer, ByVal KadeX As Integer)
        Dim LokPanel As New Panel
        Dim ccPriv As Integer
        Dim wMapIme As String = MeniAktSite.MeniMapIme(acPole(0).Operacija)
        Dim lbl1 As New Label
        Dim lbl2 As New Label
        Dim lbl3 As New Label
        Dim lbl4 As New Label
        Dim lbl5 As New Label
        Dim lbl6 As New Label
        Dim lbl7 As New Label
        Dim LokTab As OpstEdenTabPage, OffTekLabela As Single

        ' With an existing tab, the headers move up slightly to sit under the group field; on a
        ' new tab they move down from the top. That is the only layout difference.
        If IsNothing(wPrethTab) = False Then
            LokTab = wPrethTab
            OffTekLabela = -0.6
        Else
            LokTab = New OpstEdenTabPage("")
            Call NovTabEden(PrefixNeKod + wMapIme, LokTab, MojTabCel)
            Call NovContainer(LokTab)
            OffTekLabela = 0.7
        End If

        ' -----------------------------------------------
        ' labeli ja Stvori
        Call NovBezGroup()
        Call NadoluTekMe(OffTekLabela)
        ' Header columns 0 to 6 match checkbox slots 0 to 6 (Dozv, Moze, NeMoze, Vnes, Izmena,
        ' Brisenje, Pregled); their X positions are corrected later from the first row.
        DodLabelaMeDesno(0, 5, lbl1, resTek.GetStrRob("priv-opst-dozv"), KonfOffXDesnoChkVoNiza)
        DodLabelaMeDesno(1, 5, lbl2, resTek.GetStrRob("priv-gener-moze"), KonfOffXDesnoChkVoNiza)
        DodLabelaMeDesno(2, 5, lbl3, resTek.GetStrRob("priv-gener-nemoze"), KonfOffXDesnoChkVoNiza)
        DodLabelaMeDesno(3, 5, lbl4, resTek.GetStrRob("priv-vnes"), KonfOffXDesnoChkVoNiza)
        DodLabelaMeDesno(4, 5, lbl5, resTek.GetStrRob("priv-izmena"), KonfOffXDesnoChkVoNiza)
        DodLabelaMeDesno(5, 5, lbl6, resTek.GetStrRob("priv-brisenje"), KonfOffXDesnoChkVoNiza)
        DodLabelaMeDesno(6, 5, lbl7, resTek.GetStrRob("priv-pregled"), KonfOffXDesnoChkVoNiza)
        Call ZavrsiNovBezGroup()

        ' The checkboxes and buttons created from here on go into this panel, so SiteCheck can
        ' find them through the panel's Controls.
        Call NovPanel(LokPanel, VisinaPanel, OffsetPanelY)
        Call NovContainer(LokPanel)
        Call NovBezGroup()
        Call NadoluTekMe(0.2F)

        Dim LokBut As New Button
        With LokBut
            .Location = New System.Drawing.Point(25, 5)
            .Size = New System.Drawing.Size(120, 20)
            .Text = resTek.GetStrRob("site") & " " & resTek.GetStrRob("priv-gener-moze")
            LokPanel.Controls.Add(LokBut)
            AddHandler LokBut.Click, AddressOf cmdSiteMoze_Click
            ' The Tag gives the shared click handler the panel it acts on, since every panel's
            ' buttons use the same three handlers.
            .Tag = LokPanel
            .TabStop = False
        End With

        Dim LokBut1 As New Button
        With LokBut1
            .Location = New System.Drawing.Point(160, 5)
            .Size = New System.Drawing.Size(120, 20)
            .Text = resTek.GetStrRob("site") & " " & resTek.GetStrRob("priv-gener-nemoze")
            LokPanel.Controls.Add(LokBut1)
            AddHandler LokBut1.Click, AddressOf cmdSiteNeMoze_Click
            .Tag = LokPanel
            .TabStop = False
        End With

        Dim LokBut2 As New Button
        With LokBut2
            .Location = New System.Drawing.Point(295, 5)
            .Size = New System.Drawing.Size(120, 20)
            .Text = resTek.GetStrRob("site") & " " & resTek.GetStrRob("priv-pregled")
            LokPanel.Controls.Add(LokBut2)
            AddHandler LokBut2.Click, AddressOf cmdSitePregled_Click
            .Tag = LokPanel
            .TabStop = False
        End With


        ' Priv operac
        For ccPriv = 1 To UBound(acPole)
            ' New controls are created on each pass, so every row has its own set, and the
            ' privilege refers to that set through NaEkranPrez.
            Dim lblPrivOper As New Label
            Dim chkPrivDozv As New OpstCheckBox
            Dim chkPrivMoze As New OpstCheckBox
            Dim chkPrivNeMoze As New OpstCheckBox
            Dim chkPrivVnes As New OpstCheckBox
            Dim chkPrivIzmen As New OpstCheckBox
            Dim chkPrivBris As New OpstCheckBox
            Dim chkPrivPreg As New OpstCheckBox

            ' The first checkbox only shows Operac_DefMoze; it is disabled here and again below,
            ' and PovratnoZapisi never writes it back.
            chkPrivDozv.MozeEnabled = False


            Call DodPoleMe(PrefixNeKod + MeniAktSite.MeniMapIme(acPole(ccPriv).Operacija), 1, _
                lblPrivOper, chkPrivDozv, KonfSirinaLabelaTockiSiroka, KonfOffXSirokaLbl)
            ' These six checkboxes use column slots 2 to 7 with width 4, which is why the header
            ' labels cannot share their X positions and are realigned on the first row.
            Call DodPoleMeDesnoTxt(1 + 1, 4, lblPrivOper, chkPrivMoze, KonfOffXDesnoChkVoNiza)
            Call DodPoleMeDesnoTxt(2 + 1, 4, lblPrivOper, chkPrivNeMoze, KonfOffXDesnoChkVoNiza)
            Call DodPoleMeDesnoTxt(3 + 1, 4, lblPrivOper, chkPrivVnes, KonfOffXDesnoChkVoNiza)
            Call DodPoleMeDesnoTxt(4 + 1, 4, lblPrivOper, chkPrivIzmen, KonfOffXDesnoChkVoNiza)
            Call DodPoleMeDesnoTxt(5 + 1, 4, lblPrivOper, chkPrivBris, KonfOffXDesnoChkVoNiza)
            Call DodPoleMeDesnoTxt(6 + 1, 4, lblPrivOper, chkPrivPreg, KonfOffXDesnoChkVoNiza)

            ' add the event handler to chkmoze/chknemoze / chkpregled
            AddHandler chkPrivMoze.CheckedChanged, AddressOf GenerMoze_CheckedChanged
            ' Handlers are attached before PostaviTekCheck sets the initial states, so loading
            ' also runs the exclusion rules and the write-back.
            AddHandler chkPrivNeMoze.CheckedChanged, AddressOf GenerNeMoze_CheckedChanged
            AddHandler chkPrivVnes.CheckedChanged, AddressOf Vnes_CheckedChanged
            AddHandler chkPrivIzmen.CheckedChanged, AddressOf Izmena_CheckedChanged
            AddHandler chkPrivBris.CheckedChanged, AddressOf Brisenje_CheckedChanged
            AddHandler chkPrivPreg.CheckedChanged, AddressOf Pregled_CheckedChanged

            ' XPole and YPole together address MoiPriv.SitePrivil(XPole)(YPole); for example, the
            ' third row of the second tab gets XPole 1 and YPole 3.
            chkPrivDozv.XPole = KadeX
            chkPrivDozv.YPole = ccPriv
            chkPrivMoze.XPole = KadeX
            chkPrivMoze.YPole = ccPriv
            ' SpecOzn marks only the Moze, NeMoze and Pregled checkboxes ("M", "N", "P"); these
            ' are the ones the bulk buttons select.
            chkPrivMoze.SpecOzn = "M"
            chkPrivNeMoze.XPole = KadeX
            chkPrivNeMoze.YPole = ccPriv
            chkPrivNeMoze.SpecOzn = "N"
            chkPrivVnes.XPole = KadeX
            chkPrivVnes.YPole = ccPriv
            chkPrivIzmen.XPole = KadeX
            chkPrivIzmen.YPole = ccPriv
            chkPrivBris.XPole = KadeX
            chkPrivBris.YPole = ccPriv
            chkPrivPreg.XPole = KadeX
            chkPrivPreg.YPole = ccPriv
            chkPrivPreg.SpecOzn = "P"

            ' FENOMENALNO: prvin red od labelite da bide ist kako i labelite
            If ccPriv = 1 Then
                ' Only the Y of each header is kept; the X is taken from the first row's checkbox
                ' in the same column, so the headers line up with the columns.
                lbl1.Location = New System.Drawing.Point(chkPrivDozv.Location.X, lbl1.Location.Y)
                lbl2.Location = New System.Drawing.Point(chkPrivMoze.Location.X, lbl2.Location.Y)
                lbl3.Location = New System.Drawing.Point(chkPrivNeMoze.Location.X, lbl3.Location.Y)
                lbl4.Location = New System.Drawing.Point(chkPrivVnes.Location.X, lbl4.Location.Y)
                lbl5.Location = New System.Drawing.Point(chkPrivIzmen.Location.X, lbl5.Location.Y)
                lbl6.Location = New System.Drawing.Point(chkPrivBris.Location.X, lbl6.Location.Y)
                lbl7.Location = New System.Drawing.Point(chkPrivPreg.Location.X, lbl7.Location.Y)

            End If
            ' NaEkranPrez must be set before PostaviTekCheck, because the handlers it triggers
            ' look up NaEkranPrez through SitePrivil and would otherwise find nothing there.
            chkPrivDozv.Enabled = False

            ' fenomenalna strukt na UI vo MoiPriv, da se navrakja mozh. do oti trazime

            acPole(ccPriv).NaEkranPrez = New OpstCheckBox() {chkPrivDozv, chkPrivMoze, chkPrivNeMoze, chkPrivVnes, chkPrivIzmen, _
                chkPrivBris, chkPrivPreg}

            ' sega go postavi
            PostaviTekCheck(acPole(ccPriv))


        Next
        Call ZavrsiNovBezGroup()

    End Sub

    ''' <summary>
    ''' Copies the seven stored flags onto the checkboxes in NaEkranPrez order; only "D" gives a
    ''' checked box, and any other value, empty included, leaves it unchecked.
    ''' </summary>
    Private Sub PostaviTekCheck(ByVal Privil As BazaPriv.Privilegija)
        With Privil
            ' Setting Checked fires the attached handlers, so a later slot can undo an earlier
            ' one; for example, Vnes = "D" clears Moze even if Gener_Moze was "D".
            .NaEkranPrez(0).Checked = IIf(.Operac_DefMoze = "D", True, False)
            .NaEkranPrez(1).Checked = IIf(.Gener_Moze = "D", True, False)
            .NaEkranPrez(2).Checked = IIf(.Gener_NeMoze = "D", True, False)
            .NaEkranPrez(3).Checked = IIf(.Vnes = "D", True, False)
            .NaEkranPrez(4).Checked = IIf(.Izmena = "D", True, False)
            .NaEkranPrez(5).Checked = IIf(.Brisenje = "D", True, False)
            .NaEkranPrez(6).Checked = IIf(.Pregled = "D", True, False)
        End With
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' provizorno
        Me.ActiveControl = txtGrupa
    End Sub

    ''' <summary>
    ''' Resets the privilege object and then calls the DodeliOdObj handler directly, so the group
    ''' text and all checkboxes reflect the reset state.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        Call MoiPriv.Odnovo()

        Call MoiPriv_DodeliOdObj()

        ' nemoze ova so tabovi  
        If txtGrupa.Enabled = True Then
            ' txtGrupa sits on the main tab, so that tab is selected first; otherwise the focus
            ' would land on a hidden control.
            MojTabCel.SelectedTab = MojTabGlaven
            Me.ActiveControl = txtGrupa

        End If
    End Sub

    ''' <summary>
    ''' Runs when BazaPriv raises DodeliOdObj and when OdPocetok calls it directly; it refreshes the
    ''' screen from the object.
    ''' </summary>
    Private Sub MoiPriv_DodeliOdObj() Handles MoiPriv.DodeliOdObj

        txtGrupa.Text = MoiPriv.Grupa
        Call DodeliPrivilegii()

    End Sub

    Private Sub DodeliPrivilegii()
        Dim xcc As Integer, ycc As Integer
        Dim LokArr() As BazaPriv.Privilegija

        ' If SitePrivil is Nothing, the screen is not refreshed, and arrays that are Nothing are
        ' skipped the same way NacrtajEkran skips them.
        If IsNothing(MoiPriv.SitePrivil) = True Then Exit Sub

        For xcc = 0 To UBound(MoiPriv.SitePrivil)
            LokArr = MoiPriv.SitePrivil(xcc)
            If IsNothing(LokArr) = False Then
                ' Starts at 1 to match DodajPanel; element 0 never has checkboxes.
                For ycc = 1 To UBound(LokArr)
                    PostaviTekCheck(LokArr(ycc))
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads slots 1 to 6 of the row's checkboxes and stores "D" for checked and "N" for unchecked.
    ''' Slot 0 (Operac_DefMoze) is left untouched. Example: Vnes and Pregled checked give Vnes =
    ''' "D", Pregled = "D" and "N" for the other four.
    ''' </summary>
    Private Sub PovratnoZapisi(ByVal xKoor As Integer, ByVal yKoor As Integer, ByVal InternaPrez() As OpstCheckBox)

        With MoiPriv.SitePrivil(xKoor)(yKoor)
            ' "D" - vo radna sostojba ovde da ima 'N', na privremeno
            .Gener_Moze = IIf(InternaPrez(1).Checked = True, "D", "N").ToString
            .Gener_NeMoze = IIf(InternaPrez(2).Checked = True, "D", "N").ToString
            .Vnes = IIf(InternaPrez(3).Checked = True, "D", "N").ToString
            .Izmena = IIf(InternaPrez(4).Checked = True, "D", "N").ToString
            .Brisenje = IIf(InternaPrez(5).Checked = True, "D", "N").ToString
            .Pregled = IIf(InternaPrez(6).Checked = True, "D", "N").ToString
            ' nemoze - momentalno "N"
        End With
    End Sub

    ''' <summary>
    ''' Moze excludes every other editable slot. Clearing them fires their own handlers, which only
    ''' uncheck themselves and write back, so the cascade ends after one level.
    ''' </summary>
    Private Sub GenerMoze_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim PrivCheck As OpstCheckBox = sender
        Dim xKoor As Integer = PrivCheck.XPole
        Dim yKoor As Integer = PrivCheck.YPole
        Dim Internaprez() As OpstCheckBox

        Internaprez = MoiPriv.SitePrivil(xKoor)(yKoor).NaEkranPrez
        ' The sender is slot 1 itself, so this assignment does not change its state.
        Internaprez(1).Checked = PrivCheck.Checked
        ' Unchecking Moze changes nothing else; the other slots stay as they were.
        If PrivCheck.Checked = True Then
            ' mutualno ekskluzivni site drugi
            Internaprez(2).Checked = False
            Internaprez(3).Checked = False
            Internaprez(4).Checked = False
            Internaprez(5).Checked = False
            Internaprez(6).Checked = False
        End If
        ' povratno
        Call PovratnoZapisi(xKoor, yKoor, Internaprez)
        ' Processes pending window messages, such as repaints of the checkboxes changed in the
        ' cascade, before the handler returns.
        Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Mirror of the Moze rule for slot 2: checking NeMoze clears Moze and all four action slots.
    ''' </summary>
    Private Sub GenerNeMoze_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim PrivCheck As OpstCheckBox = sender
        Dim xKoor As Integer = PrivCheck.XPole
        Dim yKoor As Integer = PrivCheck.YPole
        Dim InternaPrez() As OpstCheckBox

        InternaPrez = MoiPriv.SitePrivil(xKoor)(yKoor).NaEkranPrez
        InternaPrez(2).Checked = PrivCheck.Checked
        If PrivCheck.Checked = True Then
            ' mutualno ekskluzivni no nezavisni
            InternaPrez(1).Checked = False
            InternaPrez(3).Checked = False
            InternaPrez(4).Checked = False
            InternaPrez(5).Checked = False
            InternaPrez(6).Checked = False
        End If

        ' povratno
        Call PovratnoZapisi(xKoor, yKoor, InternaPrez)
        Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub Vnes_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim PrivCheck As OpstCheckBox = sender
        Dim xKoor As Integer = PrivCheck.XPole
        Dim yKoor As Integer = PrivCheck.YPole
        Dim InternaPrez() As OpstCheckBox

        InternaPrez = MoiPriv.SitePrivil(xKoor)(yKoor).NaEkranPrez
        ' A checked action slot clears both Moze and NeMoze but leaves the other action slots
        ' alone, so Vnes, Izmena, Brisenje and Pregled can be combined.
        If PrivCheck.Checked = True Then
            InternaPrez(1).Checked = False
            InternaPrez(2).Checked = False
        End If
        InternaPrez(3).Checked = PrivCheck.Checked


        ' povratno
        Call PovratnoZapisi(xKoor, yKoor, InternaPrez)
        Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Same rule as Vnes, applied to slot 4.
    ''' </summary>
    Private Sub Izmena_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim PrivCheck As OpstCheckBox = sender
        Dim xKoor As Integer = PrivCheck.XPole
        Dim yKoor As Integer = PrivCheck.YPole
        Dim InternaPrez() As OpstCheckBox

        InternaPrez = MoiPriv.SitePrivil(xKoor)(yKoor).NaEkranPrez
        If PrivCheck.Checked = True Then
            InternaPrez(1).Checked = False
            InternaPrez(2).Checked = False
        End If
        InternaPrez(4).Checked = PrivCheck.Checked


        ' povratno
        Call PovratnoZapisi(xKoor, yKoor, InternaPrez)
        Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Same rule as Vnes, applied to slot 5.
    ''' </summary>
    Private Sub Brisenje_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim PrivCheck As OpstCheckBox = sender
        Dim xKoor As Integer = PrivCheck.XPole
        Dim yKoor As Integer = PrivCheck.YPole
        Dim InternaPrez() As OpstCheckBox

        InternaPrez = MoiPriv.SitePrivil(xKoor)(yKoor).NaEkranPrez
        If PrivCheck.Checked = True Then
            InternaPrez(1).Checked = False
            InternaPrez(2).Checked = False
        End If
        InternaPrez(5).Checked = PrivCheck.Checked


        ' povratno
        Call PovratnoZapisi(xKoor, yKoor, InternaPrez)
        Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Same rule as Vnes, applied to slot 6.
    ''' </summary>
    Private Sub Pregled_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim PrivCheck As OpstCheckBox = sender
        Dim xKoor As Integer = PrivCheck.XPole
        Dim yKoor As Integer = PrivCheck.YPole
        Dim InternaPrez() As OpstCheckBox

        InternaPrez = MoiPriv.SitePrivil(xKoor)(yKoor).NaEkranPrez
        If PrivCheck.Checked = True Then
            InternaPrez(1).Checked = False
            InternaPrez(2).Checked = False
        End If
        InternaPrez(6).Checked = PrivCheck.Checked


        ' povratno
        Call PovratnoZapisi(xKoor, yKoor, InternaPrez)
        Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The group name reaches MoiPriv only when txtGrupa passes validation, not on each keystroke.
    ''' </summary>
    Private Sub txtGrupa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrupa.Validated
        MoiPriv.Grupa = txtGrupa.Text
    End Sub

    ''' <summary>
    ''' Checks every checkbox in the clicked button's panel whose SpecOzn matches, which selects one
    ''' column across all rows of that tab. It only checks boxes and never clears them; the
    ''' per-checkbox handlers then apply the exclusion rules row by row.
    ''' </summary>
    Private Sub SiteCheck(ByVal sender As Object, ByVal wSpecOzn As String)
        Dim ctlControl As Control, wPanel As Panel
        Dim wChkMust As OpstCheckBox, wButt As Button
        wButt = CType(sender, Button)
        wPanel = wButt.Tag
        For Each ctlControl In wPanel.Controls
            ' The exact type name is compared, so a control of a class derived from OpstCheckBox
            ' would not match.
            If ctlControl.GetType.Name = "OpstCheckBox" Then
                wChkMust = ctlControl
                If wChkMust.SpecOzn = wSpecOzn Then
                    wChkMust.Checked = True
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' The three bulk buttons differ only in the mark they pass: "M", "N" or "P".
    ''' </summary>
    Private Sub cmdSiteMoze_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Call SiteCheck(sender, "M")
    End Sub

    Private Sub cmdSiteNeMoze_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Call SiteCheck(sender, "N")
    End Sub

    Private Sub cmdSitePregled_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Call SiteCheck(sender, "P")
    End Sub

    ''' <summary>
    ''' Passes the fixed argument "G" to IzvEdnost.PregledPrivil.
    ''' </summary>
    Protected Overrides Sub CistPregled()
        IzvEdnost.PregledPrivil("G")
    End Sub


End Class
