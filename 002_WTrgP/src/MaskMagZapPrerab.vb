' Drives a Windows Forms entry screen for one BazaMagZapPrerab object (MojRabNal) that has a
' header and two item grids. lstStavki holds the Proiz side and lstStavki2 the Tros side. The
' grids are loaded from MojRabNal through the DodeliOdObj event. Field Validated handlers write
' header values back, and DrugoProveriAkc turns the grid rows into item arrays on the object. Row
' edits run a stored-procedure article lookup that caches a per-article package factor, which
' keeps the quantity and package columns in step. Other helpers rebuild the second grid from
' compositions or from a recent document, weigh items from a scale dialog, print, and split cost
' across the first grid's rows. bGridAktiven/bGridAktiven2 record which grid has focus, and the
' function keys, the focus cycling and the preview navigation all read them.
Imports System.Data.SqlClient
Imports WTrgP.modPrv

''' <summary>
''' The form edits a single MojRabNal object. Grid contents reach the object only when
''' DrugoProveriAkc runs, while header fields are copied back field by field as each one validates.
''' </summary>
Public Class MaskMagZapPrerab

#Region "Constants"
    ''' <summary>
    ''' Width and height passed to OpstiPodatociForma in NacrtajEkran. The height also closes the
    ''' header group in ZavrsiGroup.
    ''' </summary>
    Const SirinaForma As Integer = 850
    Const VisinaForma As Integer = 600

#End Region

    ''' <summary>
    ''' Display formats for the quantity and package editors. PostaviNumParam passes them to
    ''' PostaviFormat, and PresmPakuv and the pakuv exit handlers use them when writing computed
    ''' numbers back as text.
    ''' </summary>
    Private bKolicFormat As String 'za kolic i za altkolic
    Private bPakuvFormat As String
    Private bSumaFormat As String
    Private bPCenaFormat As String
    ''' <summary>
    ''' Lot text last seen. DodeliMat leaves it at the lot of the last loaded row, and txtLot_Izlez
    ''' sets it to the lot typed in a grid.
    ''' </summary>
    Private bPoslLot As String = ""
    ''' <summary>
    ''' Configuration flag. When it is "D", NacrtajEkran adds the txtDobav row with its name label
    ''' to the header and puts txtOpis beside it instead of giving txtOpis the full width.
    ''' </summary>
    Private DobavVoZPrerab As String = TekParam.ZemiStr("dobav_vo_zprerab")
    ''' <summary>
    ''' Comma-separated list of organisation codes. PecatiTekObjekt offers label printing only when
    ''' MojRabNal.Sifra_OeProiz appears exactly in this list after splitting on commas.
    ''' </summary>
    Private PecEtikOrg As String = TekParam.ZemiStr("pec_etik_org")
    Public TrosProsCena As String = TekParam.ZemiStr("tros_pros_cena")

    Private bPredlKojaCena As String = ""
    ''' <summary>
    ''' Pixel width of the pakuv column in both grids.
    ''' </summary>
    Private KonfSirPakuv As Integer = 50
    Private bTekFaktor As Decimal = 0
    ''' <summary>
    ''' Same role as bTekFaktor, for the second grid; PresmPakuv2 and txtPakuv2_Izlez use it.
    ''' </summary>
    Private bTekFaktor2 As Decimal = 0
    Private bTekRokKontrDali As String = ""
    Private bProizRokKontrDali As String = ""
    Private bGranDanok As Integer

    Private resMat As ResN = ResNasi.ResMatDaj
    Public SlobTekstRasiren As Boolean

    ''' <summary>
    ''' Focus tracking. The Enter handlers make at most one of the two flags True. The F4, F5, F7
    ''' and F6 handling, ToggleDefKontrola and MozePreviewNavig all branch on them, so any new grid
    ''' editor must be hooked to Pole_Enter1 or Pole_Enter2 to keep them right.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private bGridAktiven2 As Boolean = False

    Private bBeseMagSoDanokTros As Boolean
    Private bBeseMagSoDanokProiz As Boolean
    ''' <summary>
    ''' Layout switch set in the constructor. With "D", the second grid's panel is placed above the
    ''' first and cmdPoSostav and F11 are unavailable; with "N", the first grid is on top. The value
    ''' is also copied into MojRabNal in DrugoProveriAkc and passed to SledenBroj.
    ''' </summary>
    Private bPomosen As String
    Private bVoKg As Boolean
    ''' <summary>
    ''' Comma-separated list of document type codes. ProveriStavr builds aggregated items only when
    ''' MojRabNal.Sifra_Dok_Proiz is one of the split entries.
    ''' </summary>
    Private MagStTipd As String = TekParam.ZemiStr("MagSt_VoStavr_TipD")
    Private acMagStTipd() As String = MagStTipd.Split(","c)
    Private MagStTipdIma As Boolean = Convert.ToBoolean(IIf(acMagStTipd Is Nothing OrElse UBound(acMagStTipd) < 0, False, True))
    ''' <summary>
    ''' Scale dialog. When its Stabilizirano event fires, frmOdVaga_Stabilizirano fills the current
    ''' row of the first grid with the weighed values.
    ''' </summary>
    Private WithEvents frmOdVaga As New NorrelorOdVaga("aa")
    ''' <summary>
    ''' Vl_Izl of the Tros document type, loaded in DrugoLoad; it stays "I" when that type cannot be
    ''' loaded. Together with LotoviEvidTros = "S", the value "I" makes txtKolic2_Izlez open the lot
    ''' selection dialog.
    ''' </summary>
    Private wVlIzlTros As String = "I"

    ''' <summary>
    ''' Declared WithEvents so that MojRabNal_DodeliOdObj runs whenever the object raises
    ''' DodeliOdObj, for example after Odnovo in OdPocetok.
    ''' </summary>
    Public WithEvents MojRabNal As BazaMagZapPrerab

    ''' <summary>
    ''' LokObj is passed to the base form and also kept in MojRabNal. Pomosen picks the layout used
    ''' later by the drawing methods.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaMagZapPrerab, ByVal AktMoznost As String, ByVal Pomosen As String)
        MyBase.New(LokObj, True, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        bPomosen = Pomosen

        Dim PCsif, MCsif As Integer

        ' Configured default document types replace the object's defaults only when the configured
        ' code converts to a number above zero; otherwise the object's own defaults stay.
        MCsif = Konv.TxtVoInt(Zemi.ZemiKonfig("magzapisn_tipd_tros"))
        If MCsif > 0 Then LokObj.StaviDefSifraDokTros = MCsif.ToString

        PCsif = Konv.TxtVoInt(Zemi.ZemiKonfig("magzapisn_tipd_proiz"))
        If PCsif > 0 Then LokObj.StaviDefSifraDokProiz = PCsif.ToString

        MojRabNal = LokObj
    End Sub

    ''' <summary>
    ''' Builds the screen. Header fields come first inside grboxOsn, then the free-text box and the
    ''' action buttons, then the two grid panels in an order that depends on bPomosen, and last the
    ''' numeric formats.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim T As New ToolTip

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-devkalk", VisinaForma, TekProm.fontTekNum, 9, SirinaForma)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)

        DodPoleOpis("m-SifOE", 3, lblSifOETros, txtSifOETros, lblImeOrgTros, 30)
        DodPole("m-brdok", 6, lblBrRabNal, txtBrRabNal)
        DodPoleDesno("m-datdok", 8, lblDatDok, txtDatDok)

        NadoluTekMe(0.1F)

        DodPoleOpis("m-SifPrima", 3, lblSifOEProiz, txtSifOEProiz, lblImeOrgProiz, 30)
        ' With the supplier option on, the supplier code, its name label and the description share
        ' one row, and an extra vertical gap follows. Otherwise the description takes a
        ' 30-character field on its own.
        If DobavVoZPrerab = "D" Then
            DodPoleOpis("mp-Sifra_dob", 6, lblDobav, txtDobav, lblImeDobav, 15)
            lblImeDobav.AutoSize = False
            lblImeDobav.Width = 80
            lblImeDobav.Height += 10
            DodPoleDesno("m-opis", 10, lblOpis, txtOpis)
            NadoluTekMe(0.1F)
        Else
            DodPole("m-opis", 30, lblOpis, txtOpis)
        End If
        NadoluTekMe(0.1F)

        ZavrsiGroup(VisinaForma)


        ' The free-text box starts in its small corner position; SlobTekst_Enter enlarges it and
        ' SlobTekst_Leave shrinks it again.
        SlobTekstLok(False)
        Controls.Add(SlobTekst)

        ' This button opens a list of recent documents and copies the chosen document's items into
        ' the second grid (cmdPredlDokPotr_Click).
        With cmdPredlDokPotr
            .Location = New System.Drawing.Point(630, 105)
            .Size = New System.Drawing.Size(175, 20)
            .Text = resTek.GetStrRob("cmd-prevz")
        End With

        Controls.Add(cmdPredlDokPotr)
        cmdPredlDokPotr.TabStop = False

        ' The scale button and the auto-label checkbox are kept out of the tab order, so keyboard
        ' entry skips them.
        With cmdOdVaga
            .Location = New System.Drawing.Point(400, 160)
            .Size = New System.Drawing.Size(175, 20)
            .Text = resTek.GetStrRob("p-odvaga")
            Controls.Add(cmdOdVaga)
            cmdOdVaga.TabStop = False
        End With

        With chAvtPecEtik
            .Location = New System.Drawing.Point(150, 160)
            .Size = New System.Drawing.Size(175, 20)
            .Text = resTek.GetStrRob("p-avtpecetik")
            Controls.Add(chAvtPecEtik)
            chAvtPecEtik.TabStop = False
        End With

        txtSifOETros.DelOdKluc = True
        txtBrRabNal.DelOdKluc = True

        lblImeDok.AutoSize = False
        lblImeNal.AutoSize = False

        ' Panel positions are fixed inside OtvoriLista and OtvoriLista2, so this order only
        ' changes which panel is added to Controls first. Each grid's total labels are placed by
        ' whichever method runs with the matching bPomosen value.
        If bPomosen = "D" Then
            OtvoriLista2(pnlStavki2)
            Controls.Add(pnlStavki2)
            OtvoriLista(pnlStavki)
            Controls.Add(pnlStavki)
        Else
            OtvoriLista(pnlStavki)
            Controls.Add(pnlStavki)
            OtvoriLista2(pnlStavki2)
            Controls.Add(pnlStavki2)
        End If

        ' Runs after both grids exist, because it sets formats on the grid editors those methods
        ' created fonts for.
        PostaviNumParam()

        txtDatDok.ForsEnabled = True
    End Sub

    ''' <summary>
    ''' Builds the first grid inside VoPanel. It sets fonts on the shared editor text boxes, defines
    ''' the columns with their exit callbacks, wires the focus handlers and starts the grid. In the
    ''' "D" layout it also places both sets of total labels.
    ''' </summary>
    Private Sub OtvoriLista(ByVal VoPanel As Panel)
        Dim FontByte As Integer = 11
        Dim lblProizvedeno As Label
        Dim Font1 As New Font(TekProm.fontTek, FontByte)
        Dim Font2 As New Font(TekProm.fontTek, FontByte)
        Dim FontNum As New Font(TekProm.fontTekNum, FontByte)
        Dim FontNum1 As New Font(TekProm.fontTekNum, 9)
        Dim SirPakuv As Integer

        ' In "D" the panel spans 305 to 515, below the second grid's panel; in "N" it spans 145 to
        ' 355, with the second grid placed underneath.
        If bPomosen = "D" Then
            VoPanel.Location = New Point(0, 305)
            VoPanel.Size = New System.Drawing.Size(890, 210)
        Else
            VoPanel.Location = New Point(0, 145)
            VoPanel.Size = New System.Drawing.Size(890, 210)
        End If

        lblProizvedeno = New Label()
        lblProizvedeno.Text = resTek.GetStrRob("mp-proizvedeno")
        lblProizvedeno.Location = New System.Drawing.Point(6, 10)
        lblProizvedeno.AutoSize = True
        lblProizvedeno.Font = FontNum
        VoPanel.Controls.Add(lblProizvedeno)

        ' In the "D" layout the second grid's total labels go at the top of this panel, which lies
        ' just below the second grid's panel. Each total therefore appears directly under its own
        ' grid.
        If bPomosen = "D" Then
            With lblVkKolicOp2
                .Location = New Point(500, 10)
                .Size = New Size(80, 20)
                .Text = resTek.GetStrRob("m-vkupno")
            End With

            With lblVkKolic2
                .Location = New Point(570, 10)
                .Size = New Size(60, 20)
                .TextAlign = ContentAlignment.MiddleRight
            End With
        End If


        txtSifArt.Font = FontNum
        txtImeArt.Font = Font2
        txtEdM.Font = Font2
        txtKolic.Font = FontNum
        txtPakuv.Font = FontNum
        txtAltKolic.Font = FontNum
        txtPloviKontrSer.Font = FontNum

        ' With P_KirLatImeArt = "L", the name editor switches to the numeric font family but keeps
        ' its current size.
        If TekParam.P_KirLatImeArt = "L" Then
            txtImeArt.Font = New Font(TekProm.fontTekNum, txtImeArt.Font.Size)
        End If

        ' NasLstEd is created at the same size in both layouts; only the surrounding panel moves.
        lstStavki = New NasLstEd(resTek.GetStrRob("meni-art"), 2, 35, 795, 170, Nothing, True, Font1, Font2)

        lstStavki.MozeBrisenjeRed = True
        With lstStavki
            .PocniCrtanje()
            .SpecFontKoloni = True

            ' The article code column width depends on the configured code length, see OdrSirArt.
            SirPakuv = OdrSirArt()

            ' Column order matters: sifart, imeart, edm, altkolic, pakuv, kolic, kontrser, faktor.
            ' DodeliMat, PresmPoSostav and cmdPredlDokPotr_Click add rows as eight-element arrays
            ' in exactly this order, so a new or reordered column must be mirrored there.
            .DodajKolona("sifart", resMat.GetStrRob("mt-sifra_art"), txtSifArt, SirPakuv, False, AddressOf txtSifArt_Izlez)
            .DodajKolona("imeart", resMat.GetStrRob("mt-imeart"), txtImeArt, 340, True, Nothing)
            .DodajKolona("edm", resMat.GetStrRob("mt-edmera"), txtEdM, 52, True, Nothing)
            ' The altkolic column starts at width 0. NapredStavki1 widens it and makes it editable
            ' when MojRabNal.AltKolicDaliTros is "D".
            .DodajKolona("altkolic", resMat.GetStrRob("mt-broevi"), txtAltKolic, 0, True, Nothing)
            .DodajKolona("pakuv", resMat.GetStrRob("mt-pakuv"), txtPakuv, KonfSirPakuv, False, AddressOf txtPakuv_Izlez)
            .DodajKolona("kolic", resMat.GetStrRob("mt-kolic"), txtKolic, 80, False, AddressOf txtKolic_Izlez)
            .DodajKolona("kontrser", resMat.GetStrRob("mt-lot"), txtPloviKontrSer, 100, False, AddressOf txtLot_Izlez)
            ' Hidden read-only column that keeps each row's package factor. ProveriStavki reads it
            ' to build SpecOzn, and DodeliMat fills it from ImaKomerc.
            .DodajKolona("faktor", "", txtFaktor, 0, True, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed always returns True, so no row change is ever refused.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)

            DodajHandleriGlavni()
            .Pocni()
        End With

        ' In the "D" layout the first grid's totals sit one pixel below its panel, directly on the
        ' form.
        If bPomosen = "D" Then
            With lblVkKolicOp
                .Location = New Point(500, VoPanel.Top + VoPanel.Height + 1)
                .Size = New Size(50, 18)
                .Text = resTek.GetStrRob("m-vkupno")
            End With

            With lblVkKolic
                .Location = New Point(570, VoPanel.Top + VoPanel.Height + 1)
                .Size = New Size(60, 20)
                .TextAlign = ContentAlignment.MiddleRight
            End With
            Me.Controls.AddRange(New System.Windows.Forms.Control() {lblVkKolicOp, lblVkKolic})
            VoPanel.Controls.AddRange(New System.Windows.Forms.Control() {lblVkKolicOp2, lblVkKolic2})
        End If

        ' The editor text boxes are added to the same panel as the grid, since the grid places
        ' them over the active cell.
        VoPanel.Controls.AddRange(New System.Windows.Forms.Control() {lstStavki, txtSifArt, txtImeArt, txtEdM, txtAltKolic, txtPakuv, txtKolic, txtPloviKontrSer, txtFaktor})
    End Sub

    ''' <summary>
    ''' Maps TekParam.ArtSir to a pixel width. For example, ArtSir 8 fails the first test (8 &gt;
    ''' 10), passes the second (8 &gt; 7) and gives 90. Any value of 6 or less gives 70.
    ''' </summary>
    Private Function OdrSirArt() As Integer
        If TekParam.ArtSir > 10 Then
            OdrSirArt = 120
        ElseIf TekParam.ArtSir > 7 Then
            OdrSirArt = 90
        ElseIf TekParam.ArtSir > 6 Then
            OdrSirArt = 80
        Else
            OdrSirArt = 70
        End If
    End Function

    ''' <summary>
    ''' Builds the second grid in the same way as OtvoriLista, with its own editor set (suffix 2), a
    ''' smaller grid height and the cmdPoSostav button. In the "N" layout it also places both sets
    ''' of total labels.
    ''' </summary>
    Private Sub OtvoriLista2(ByVal VoPanel As Panel)
        Dim FontByte As Integer = 11
        Dim lblPotroseno As Label
        Dim Font1 As New Font(TekProm.fontTek, FontByte)
        Dim Font2 As New Font(TekProm.fontTek, FontByte)
        Dim FontNum As New Font(TekProm.fontTekNum, FontByte)
        Dim SirPakuv As Integer
        ' "D" puts this panel at 158 to 316, above the first grid. "N" puts it at 360 to 530,
        ' below the first grid's panel, which ends at 355.
        If bPomosen = "D" Then
            VoPanel.Location = New Point(0, 158)
            VoPanel.Size = New System.Drawing.Size(890, 158)
        Else
            VoPanel.Location = New Point(0, 360)
            VoPanel.Size = New System.Drawing.Size(890, 170)
        End If

        txtSifArt2.Font = FontNum
        txtImeArt2.Font = Font2
        txtEdM2.Font = Font2
        txtKolic2.Font = FontNum
        txtPakuv2.Font = FontNum
        txtAltKolic2.Font = FontNum
        txtPloviKontrSer2.Font = FontNum

        If TekParam.P_KirLatImeArt = "L" Then
            txtImeArt2.Font = New Font(TekProm.fontTekNum, txtImeArt2.Font.Size)
        End If

        lblPotroseno = New Label()
        lblPotroseno.Text = resTek.GetStrRob("mp-potroseno")
        lblPotroseno.Location = New System.Drawing.Point(6, 10)
        lblPotroseno.AutoSize = True
        lblPotroseno.Font = FontNum
        VoPanel.Controls.Add(lblPotroseno)

        With cmdPoSostav
            .Location = New System.Drawing.Point(200, 5)
            .Text = resTek.GetStrRob("mp-po_sostav")
            .Size = New System.Drawing.Size(260, 25)
            .Font = FontNum
        End With


        ' The composition button exists only in the "N" layout. The first grid's total labels go
        ' at the top of this panel, which is just under the first grid.
        If bPomosen = "N" Then
            VoPanel.Controls.Add(cmdPoSostav)
            With lblVkKolicOp
                .Location = New Point(500, 1)
                .Size = New Size(80, 20)
                .Text = resTek.GetStrRob("m-vkupno")
            End With

            With lblVkKolic
                .Location = New Point(570, 1)
                .Size = New Size(60, 20)
                .TextAlign = ContentAlignment.MiddleRight
            End With
        End If

        lstStavki2 = New NasLstEd(resTek.GetStrRob("meni-art"), 2, 35, 795, 115, Nothing, True, Font1, Font2)
        lstStavki2.MozeBrisenjeRed = True

        With lstStavki2
            .PocniCrtanje()
            .SpecFontKoloni = True

            SirPakuv = OdrSirArt()

            ' The columns mirror the first grid so that the same eight-value row arrays fit both
            ' grids.
            .DodajKolona("sifart", resMat.GetStrRob("mt-sifra_art"), txtSifArt2, SirPakuv, False, AddressOf txtSifArt2_Izlez)
            .DodajKolona("imeart", resMat.GetStrRob("mt-imeart"), txtImeArt2, 340, True, Nothing)
            .DodajKolona("edm", resMat.GetStrRob("mt-edmera"), txtEdM2, 52, True, Nothing)
            .DodajKolona("altkolic", resMat.GetStrRob("mt-broevi"), txtAltKolic2, 0, True, Nothing)
            .DodajKolona("pakuv", resMat.GetStrRob("mt-pakuv"), txtPakuv2, KonfSirPakuv, False, AddressOf txtPakuv2_Izlez)
            .DodajKolona("kolic", resMat.GetStrRob("mt-kolic"), txtKolic2, 80, False, AddressOf txtKolic2_Izlez)
            ' The lot column of this grid also exits through txtLot_Izlez, which reads the first
            ' grid's lot editor.
            .DodajKolona("kontrser", resMat.GetStrRob("mt-lot"), txtPloviKontrSer2, 100, False, AddressOf txtLot_Izlez)

            .DodajKolona("faktor", "", txtFaktor2, 0, True, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed2)

            DodajHandleriLista2()

            .Pocni()
        End With

        ' The second grid's total is placed 5 pixels below the grid itself, inside its panel.
        If bPomosen = "N" Then
            With lblVkKolicOp2
                .Location = New Point(500, lstStavki2.Top + lstStavki2.Height + 5)
                .Size = New Size(80, 20)
                .Text = resTek.GetStrRob("m-vkupno")
            End With

            With lblVkKolic2
                .Location = New Point(570, lstStavki2.Top + lstStavki2.Height + 5)
                .Size = New Size(60, 20)
                .TextAlign = ContentAlignment.MiddleRight
            End With

            VoPanel.Controls.AddRange(New System.Windows.Forms.Control() {lblVkKolicOp, lblVkKolic, lblVkKolicOp2, lblVkKolic2})
        End If

        VoPanel.Controls.AddRange(New System.Windows.Forms.Control() {lstStavki2, txtSifArt2, txtImeArt2, txtEdM2, txtAltKolic2, txtPakuv2, txtKolic2, txtPloviKontrSer2, txtFaktor2})
    End Sub

    ''' <summary>
    ''' Sets decimals and limits on the numeric editors of both grids. The quantity fields allow 3
    ''' decimals and the package fields 1, both capped at 9999999.
    ''' </summary>
    Private Sub PostaviNumParam()
        Dim wDecimal As New NumTextBox()
        wDecimal.PostaviFormat(2, 5, 100000, bPCenaFormat)
        txtPakuv.PostaviFormat(0, 1, 9999999, bPakuvFormat)
        txtKolic.PostaviFormat(0, 3, 9999999, bKolicFormat)
        txtPakuv2.PostaviFormat(0, 1, 9999999, bPakuvFormat)
        txtKolic2.PostaviFormat(0, 3, 9999999, bKolicFormat)

        ' Two-decimal format string, kept in bSumaFormat.
        bSumaFormat = NumTextBox.NajdiFormat(2, 2)
        bGranDanok = 12

        txtAltKolic.PostaviFormat(0, 3, 9999999, Nothing)
        txtAltKolic2.PostaviFormat(0, 3, 9999999, Nothing)
    End Sub

#Region "Handleri"

    ''' <summary>
    ''' Header fields route through Pole_Enter and the first grid's editors through Pole_Enter1, so
    ''' focus moving between them updates the grid flags. Escape handling is attached only to the
    ''' grid editors.
    ''' </summary>
    Private Sub DodajHandleriGlavni()
        AddHandler txtSifOETros.Enter, AddressOf Pole_Enter
        AddHandler txtSifOEProiz.Enter, AddressOf Pole_Enter
        AddHandler txtBrRabNal.Enter, AddressOf Pole_Enter
        AddHandler txtOpis.Enter, AddressOf Pole_Enter
        AddHandler txtDatDok.Enter, AddressOf Pole_Enter
        AddHandler txtBrGotovi.Enter, AddressOf Pole_Enter
        AddHandler txtSifArt.Enter, AddressOf Pole_Enter1
        AddHandler txtKolic.Enter, AddressOf Pole_Enter1
        AddHandler txtPakuv.Enter, AddressOf Pole_Enter1
        AddHandler txtAltKolic.Enter, AddressOf Pole_Enter1
        AddHandler txtPloviKontrSer.Enter, AddressOf Pole_Enter1

        AddHandler txtSifArt.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtKolic.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPakuv.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtAltKolic.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPloviKontrSer.KeyDown, AddressOf Pole_KeyDown
    End Sub

    ''' <summary>
    ''' The second grid's lot editor has no Enter hook here, so entering it leaves the grid flags as
    ''' they were.
    ''' </summary>
    Private Sub DodajHandleriLista2()
        AddHandler txtSifArt2.Enter, AddressOf Pole_Enter2
        AddHandler txtKolic2.Enter, AddressOf Pole_Enter2
        AddHandler txtPakuv2.Enter, AddressOf Pole_Enter2
        AddHandler txtAltKolic2.Enter, AddressOf Pole_Enter2

        AddHandler txtSifArt2.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtKolic2.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtPakuv2.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtAltKolic2.KeyDown, AddressOf Pole_KeyDown2
    End Sub

#End Region
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Record preview navigation is disabled while either grid has focus, so arrow keys stay with
    ''' the grid.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven OrElse bGridAktiven2 Then Return False
        Return True
    End Function

    Private Sub Pole_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = False
        bGridAktiven2 = False
    End Sub

    ''' <summary>
    ''' Entering any first-grid editor also refreshes the alternate-quantity column's visibility,
    ''' because MojRabNal.AltKolicDaliTros can change after the grid is built.
    ''' </summary>
    Private Sub Pole_Enter1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = True
        bGridAktiven2 = False
        NapredStavki1()

    End Sub

    Private Sub Pole_Enter2(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven2 = True
        bGridAktiven = False
        NapredStavki2()
    End Sub

    ''' <summary>
    ''' Width 55 with editing, or width 0 and read-only, depending on the object's flag read at this
    ''' moment.
    ''' </summary>
    Private Sub NapredStavki1()
        If MojRabNal.AltKolicDaliTros = "D" Then
            lstStavki.PoleSetSirina("altkolic", 55)
            lstStavki.PoleSetReadOnly("altkolic", False)
        Else
            lstStavki.PoleSetSirina("altkolic", 0)
            lstStavki.PoleSetReadOnly("altkolic", True)
        End If
    End Sub


    Private Sub NapredStavki2()
        If MojRabNal.AltKolicDaliProiz = "D" Then
            lstStavki2.PoleSetSirina("altkolic", 55)
            lstStavki2.PoleSetReadOnly("altkolic", False)
        Else
            lstStavki2.PoleSetSirina("altkolic", 0)
            lstStavki2.PoleSetReadOnly("altkolic", True)
        End If
    End Sub

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    Private Function OdiVoNovRed2(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Ignores blank codes, then passes the factor field of the chosen grid by reference, so the
    ''' lookup stores its factor into bTekFaktor for grid 1 or bTekFaktor2 for grid 2.
    ''' </summary>
    Private Sub NajdiDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean, ByVal KojGrid As Integer)
        wSifArt = wSifArt.Trim
        If wSifArt = "" Then Exit Sub

        If KojGrid = 1 Then
            SpecDodPolinja(wSifArt, DrugArtiklPaZatoaForsiraj, KojGrid, bTekFaktor)
        Else
            SpecDodPolinja(wSifArt, DrugArtiklPaZatoaForsiraj, KojGrid, bTekFaktor2)
        End If

    End Sub
    ''' <summary>
    ''' Runs stored procedure SP_lanvenex_opsiren on the open connection cn, for the article and an
    ''' organisation unit. A zero return value means the article was found; then the factor and
    ''' RokKontrDali are cached and the unit of measure is written into the current row. A non-zero
    ''' return leaves the cached factor unchanged.
    ''' </summary>
    Private Sub SpecDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean, ByVal KojGrid As Integer, ByRef SpecFakt As Decimal)
        wSifArt = wSifArt.Trim
        If wSifArt = "" Then Exit Sub

        Dim cmd As New SqlCommand
        Dim cmdtekst As String = "SP_lanvenex_opsiren"
        Dim wNajden As Boolean

        With cmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = cmdtekst
            .Connection = cn

            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))

            ' Grid 1 articles are looked up under the Proiz organisation code and grid 2 articles
            ' under the Tros code, both converted to Int16.
            If KojGrid = 1 Then
                .Parameters.Add(New SqlParameter("@sifra_oe", Konv.TxtVoInt16(txtSifOEProiz.Text)))
            Else
                .Parameters.Add(New SqlParameter("@sifra_oe", Konv.TxtVoInt16(txtSifOETros.Text)))
            End If

            ' Most outputs are declared only to satisfy the procedure's signature; the code reads
            ' back only @imakomerc, @RokKontrDali, the unit of measure and the return value.
            .Parameters.Add(New SqlParameter("@imeart", SqlDbType.Char, 40))
            .Parameters("@imeart").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@imeart2", SqlDbType.Char, 40))
            .Parameters("@imeart2").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@Lokacija", SqlDbType.Char, 10))
            .Parameters("@Lokacija").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@edmera", SqlDbType.Char, 5))
            .Parameters("@edmera").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@alt_ime", SqlDbType.Char, 40))
            .Parameters("@alt_ime").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@alt_ime2", SqlDbType.Char, 40))
            .Parameters("@alt_ime2").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@alt_edmera", SqlDbType.Char, 5))
            .Parameters("@alt_edmera").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@kto", SqlDbType.Char, 6))
            .Parameters("@kto").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@proc_marza", SqlDbType.Decimal))
            .Parameters("@proc_marza").Direction = ParameterDirection.Output
            .Parameters("@proc_marza").Scale = 4

            .Parameters.Add(New SqlParameter("@smatusl", SqlDbType.Char, 1))
            .Parameters("@smatusl").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@procosn", SqlDbType.Decimal))
            .Parameters("@procosn").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@vlez", SqlDbType.Decimal))
            .Parameters("@vlez").Direction = ParameterDirection.Output
            .Parameters("@vlez").Scale = 4

            .Parameters.Add(New SqlParameter("@izlez", SqlDbType.Decimal))
            .Parameters("@izlez").Direction = ParameterDirection.Output
            .Parameters("@izlez").Scale = 4

            .Parameters.Add(New SqlParameter("@cena", SqlDbType.Decimal))
            .Parameters("@cena").Direction = ParameterDirection.Output
            .Parameters("@cena").Scale = 4

            .Parameters.Add(New SqlParameter("@dogcena", SqlDbType.Decimal))
            .Parameters("@dogcena").Direction = ParameterDirection.Output
            .Parameters("@dogcena").Scale = 4

            .Parameters.Add(New SqlParameter("@malcena", SqlDbType.Decimal))
            .Parameters("@malcena").Direction = ParameterDirection.Output
            .Parameters("@malcena").Scale = 4

            .Parameters.Add(New SqlParameter("@gotcena", SqlDbType.Decimal))
            .Parameters("@gotcena").Direction = ParameterDirection.Output
            .Parameters("@gotcena").Scale = 4

            .Parameters.Add(New SqlParameter("@specena", SqlDbType.Decimal))
            .Parameters("@specena").Direction = ParameterDirection.Output
            .Parameters("@specena").Scale = 4

            .Parameters.Add(New SqlParameter("@fakturna", SqlDbType.Decimal))
            .Parameters("@fakturna").Direction = ParameterDirection.Output
            .Parameters("@fakturna").Scale = 4

            .Parameters.Add(New SqlParameter("@nabavna", SqlDbType.Decimal))
            .Parameters("@nabavna").Direction = ParameterDirection.Output
            .Parameters("@nabavna").Scale = 4

            .Parameters.Add(New SqlParameter("@nnabcena", SqlDbType.Decimal))
            .Parameters("@nnabcena").Direction = ParameterDirection.Output
            .Parameters("@nnabcena").Scale = 4

            .Parameters.Add(New SqlParameter("@sifra_tar", SqlDbType.Char, 3))
            .Parameters("@sifra_tar").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@dancena", SqlDbType.Char, 1))
            .Parameters("@dancena").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@popusmar", SqlDbType.Char, 1))
            .Parameters("@popusmar").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@sifra_podg", SqlDbType.Char, 6))
            .Parameters("@sifra_podg").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@imakomerc", SqlDbType.Int))
            .Parameters("@imakomerc").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@tezina", SqlDbType.Float))
            .Parameters("@tezina").Direction = ParameterDirection.Output
            .Parameters("@tezina").Scale = 4

            .Parameters.Add(New SqlParameter("@SpecRabat", SqlDbType.Decimal))
            .Parameters("@SpecRabat").Direction = ParameterDirection.Output
            .Parameters("@SpecRabat").Scale = 4

            .Parameters.Add(New SqlParameter("@SpecRabatOd", SqlDbType.SmallDateTime))
            .Parameters("@SpecRabatOd").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@SpecRabatDo", SqlDbType.SmallDateTime))
            .Parameters("@SpecRabatDo").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@RokKontrDali", SqlDbType.Char, 1))
            .Parameters("@RokKontrDali").Direction = ParameterDirection.Output

            ' The return value of the procedure comes back through this parameter; it is read
            ' after ExecuteNonQuery.
            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

            .ExecuteNonQuery()

            If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                wNajden = True
                ' SpecFakt is the same field the caller passed by reference, so the explicit
                ' assignments below store the same number again for the grid in use.
                SpecFakt = Konv.ObjVoDec(cmd.Parameters("@imakomerc").Value)
                bTekRokKontrDali = Konv.ObjVoStr(cmd.Parameters("@RokKontrDali").Value).Trim
                Dim L As NasLstEd
                If KojGrid = 1 Then
                    L = lstStavki
                    bTekFaktor = Konv.ObjVoDec(cmd.Parameters("@imakomerc").Value)
                Else
                    L = lstStavki2
                    bTekFaktor2 = Konv.ObjVoDec(cmd.Parameters("@imakomerc").Value)
                End If

                Dim wlstStavki As NasLstEd = L
                ' The unit of measure goes through txtEdM for either grid and is then copied into
                ' the edm cell of the chosen grid's current row.
                txtEdM.Text = Konv.ObjVoStr(cmd.Parameters("@EdMera").Value).Trim
                wlstStavki.Stavi("edm", txtEdM.Text)
            Else
                wNajden = False
            End If
        End With
    End Sub

    ''' <summary>
    ''' Runs after loading. It starts focus in the first header field, lets the article, quantity
    ''' and alternate-quantity editors of both grids be edited, and caches the Tros document type's
    ''' Vl_Izl in wVlIzlTros.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        ForsirajNajlevo()

        Me.ActiveControl = txtSifOETros
        txtSifArt.MozeReadOnly = False
        txtKolic.MozeReadOnly = False
        txtAltKolic.MozeReadOnly = False

        txtSifArt2.MozeReadOnly = False
        txtKolic2.MozeReadOnly = False
        txtAltKolic2.MozeReadOnly = False


        SlobTekst.Font = New Font(TekProm.fontTekNum, 10)

        Dim TekGreski As Greski
        Dim wMagDok As New BazaTipDok
        ' If the document type cannot be loaded, wVlIzlTros keeps its initial "I".
        If wMagDok.Podigni(MojRabNal.Sifra_Dok_Tros, PodigniOpcii.Postoecki, TekGreski) Then
            wVlIzlTros = wMagDok.Vl_Izl
        End If
    End Sub

    ''' <summary>
    ''' Resets the object to a fresh state. The screen is refilled by calling MojRabNal_DodeliOdObj
    ''' directly, and focus returns to the first header field only if that field can take it.
    ''' </summary>
    Protected Overrides Sub OdPocetok()

        MojRabNal.Odnovo()
        MojRabNal_DodeliOdObj()
        If txtSifOETros.Visible And txtSifOETros.Enabled Then
            Me.ActiveControl = txtSifOETros
        End If
    End Sub

    ''' <summary>
    ''' Copies the object's header into the controls and reloads both grids. Name labels and the
    ''' supplier fields are cleared first, so stale values do not stay shown next to new codes.
    ''' </summary>
    Private Sub MojRabNal_DodeliOdObj() Handles MojRabNal.DodeliOdObj
        Dim TekObjekt As BazaMagZapPrerab = MojRabNal

        lblImeOrgProiz.Text = ""
        lblImeOrgTros.Text = ""
        lblImeDobav.Text = ""
        txtDobav.Text = ""

        txtSifOETros.Text = TekObjekt.Sifra_OeTros
        txtBrRabNal.Text = TekObjekt.BrojRabN
        txtSifOEProiz.Text = TekObjekt.Sifra_OeProiz

        txtDatDok.Value = TekObjekt.Datum_Otv
        txtOpis.Text = TekObjekt.Opis
        txtBrGotovi.Text = TekObjekt.BrGotovi.ToString
        SlobTekst.Text = TekObjekt.TekstPosle


        ' A newly defined object starts with document prices without tax and stock prices with tax
        ' on both sides. The OE Validated handlers may later change these from the organisation
        ' unit's CeniSoDanok.
        If TekObjekt.SostObj = SostDataObj.DefiniranNov Then
            TekObjekt.DanCenaTros = "N"
            TekObjekt.DanCenaProiz = "N"
            TekObjekt.DanMagCenaTros = "D"
            TekObjekt.DanMagCenaProiz = "D"
        End If

        ' The first grid is loaded from MatProizMagStavr and the second from MatTrosMagStavr, the
        ' same arrays ProveriStavki writes back for "P" and "T".
        DodeliMat(lstStavki, MojRabNal.MatProizMagStavr)
        DodeliMat(lstStavki2, MojRabNal.MatTrosMagStavr)

    End Sub

    ''' <summary>
    ''' Replaces a grid's rows with the given items inside a PocniCrtanje/ZavrsiCrtanjeBezFokus
    ''' bracket. Items with a blank article code are skipped, and one empty row is always appended
    ''' for new input. A Nothing array gives n = -1, which leaves only that empty row.
    ''' </summary>
    Private Sub DodeliMat(ByVal lstOpst As NasLstEd, ByVal MatStavki As BazaMagStavr.MagStavrStav())
        Dim i, n As Integer
        If Not MatStavki Is Nothing Then
            n = UBound(MatStavki)
        Else
            n = -1
        End If

        lstOpst.PocniCrtanje()
        lstOpst.BrisiLista()

        For i = 0 To n
            With MatStavki(i)
                If .Sifra_Art <> "" Then
                    Dim wOzna As String
                    ' The visible lot text is rebuilt from the stored SpecOzn and LotBr through
                    ' BazaMagStavr.OdSpecOznVoLot, the inverse direction of OdLotVoSpecOzn in
                    ' ProveriStavki.
                    wOzna = BazaMagStavr.OdSpecOznVoLot(Konv.ObjVoStr(.SpecOzn), Konv.ObjVoStr(.LotBr))

                    bPoslLot = wOzna
                    ' Eight values in column order. The alternate quantity is left empty and
                    ' ImaKomerc goes into the hidden faktor column.
                    Dim acPrimer() As String = {.Sifra_Art, .ImeArt, .EdMera, "", .Paketi.ToString, Convert.ToString(.Kolic), wOzna, Konv.ObjVoStr(.ImaKomerc)}

                    lstOpst.DodajRedica(acPrimer)
                End If
            End With
        Next

        ' The trailing blank row is where the user types the next item; the grid is started
        ' without taking focus.
        lstOpst.DodajRedica()
        lstOpst.ZavrsiCrtanjeBezFokus()
        lstOpst.PocniBezFokus()
    End Sub

    ''' <summary>
    ''' The free text is stored on the object as soon as the box validates, not at save time.
    ''' </summary>
    Private Sub SlobTekst_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Validated
        MojRabNal.TekstPosle = SlobTekst.Text
    End Sub

    ''' <summary>
    ''' Accept check. For each grid in turn, ProveriStavki first stores the raw rows as MagStavrStav
    ''' items, then ProveriStavr derives the aggregated Stavr items. The first grid goes under "P"
    ''' and the second under "T". The results of ProveriStavr are not checked.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        MojRabNal.Pomosen = bPomosen
        MojRabNal.Sifra_OeProiz = MojRabNal.Sifra_OeProiz
        If Not ProveriStavki(lstStavki, "P") Then Return False
        ProveriStavr(lstStavki, "P")
        If Not ProveriStavki(lstStavki2, "T") Then Return False
        ProveriStavr(lstStavki2, "T")
        Return True
    End Function

    ''' <summary>
    ''' Builds one Stavr per distinct article of a grid, with quantities summed, then fills names,
    ''' taxes and prices from the matching BazaMagDokRabNal. It stores the result as MatProizStavki
    ''' or MatTrosStavki. It does nothing when the Proiz document type is not listed in
    ''' MagSt_VoStavr_TipD, even when it is called for the "T" grid.
    ''' </summary>
    Private Function ProveriStavr(ByVal lstOpst As NasLstEd, ByVal KoiStavki As String) As Boolean
        Dim wTezTros As Decimal
        If Array.IndexOf(acMagStTipd, MojRabNal.Sifra_Dok_Proiz) < 0 Then Return True
        Dim i, j, xk As Integer
        Dim wProcRand As Decimal = 0
        Dim wStavrNiz() As Stavr
        xk = -1
        ReDim wStavrNiz(-1)
        Dim wSifraArt As String
        Dim wMagDok As BazaMagDokRabNal
        If KoiStavki = "P" Then
            wMagDok = MojRabNal.BazaDokrProiz
        Else
            wMagDok = MojRabNal.BazaDokrTros
        End If
        Dim wVkTez As Decimal
        Try

            DajZaProcRand(wTezTros)
            wVkTez = 0
            Dim IraboteniNetreba As Boolean
            ' Grid rows are 1-based in Pole, hence i + 1. Rows A 5, B 2 and A 3 give two items: A
            ' with STKolic 8 and STAlt_Kolic 2, and B with 2 and 1.
            For i = 0 To lstOpst.BrojNaRedici - 1
                wSifraArt = lstOpst.Pole("sifart", i + 1).Trim
                If wSifraArt <> "" Then
                    IraboteniNetreba = False
                    For j = 0 To xk
                        If wStavrNiz(j).STSifra_Art = wSifraArt Then
                            IraboteniNetreba = True
                            Exit For
                        End If
                    Next
                    If Not IraboteniNetreba Then
                        xk += 1
                        ReDim Preserve wStavrNiz(xk)
                        wStavrNiz(xk).STSifra_Art = wSifraArt
                        wStavrNiz(xk).STKolic = 0
                        wStavrNiz(xk).STAlt_Kolic = 0
                        ' j is reused below as the index of the item to add to, whether the item
                        ' was found in the loop above or just appended.
                        j = xk
                    End If
                    wStavrNiz(j).STKolic += Konv.TxtVoDec(lstOpst.Pole("kolic", i + 1))
                    ' STAlt_Kolic counts how many grid rows fed the item; SitePodatMatStavki later
                    ' resets it to 0 unless the document uses alternate quantities and the
                    ' article's factor is non-zero.
                    wStavrNiz(j).STAlt_Kolic += 1
                    wVkTez += Konv.TxtVoDec(lstOpst.Pole("kolic", i + 1))
                End If
            Next
            ReDim Preserve wStavrNiz(xk)
            ' Share of the summed quantity in wTezTros as a percentage with 2 decimals, e.g. 45 of
            ' 50 gives 90.00. When wTezTros is not positive the share stays 0.
            If wTezTros > 0 Then
                wProcRand = Math.Round(wVkTez * 100 / wTezTros, 2)
            End If

            SitePodatMatStavki(wStavrNiz, wProcRand, wMagDok)

            'Treba li planska cena
            If wMagDok.VleciPlanskaC = "D" Then
                ' A plan price takes priority; FIFO purchase prices are used only when
                ' VleciPlanskaC is not "D" and NabFifo is "D". With neither flag set, the prices
                ' from SitePodatMatStavki remain.
                StaviPlanskiCeni(wMagDok.DanDokCena, wMagDok.DanMagCena, wStavrNiz, wMagDok)

            ElseIf wMagDok.NabFifo = "D" Then
                StaviNabCeni(wMagDok.DanDokCena, wMagDok.DanMagCena, wStavrNiz, wMagDok)

            End If

            If KoiStavki = "P" Then
                MojRabNal.MatProizStavki = wStavrNiz
            Else
                MojRabNal.MatTrosStavki = wStavrNiz
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)

        End Try

        Return True
    End Function
    Private Function DajZaProcRand(ByRef wTezTros As Decimal) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Overwrites the document, stock and purchase prices of each item with the plan price of its
    ''' article on the document date. Each price is converted between with-tax and without-tax form
    ''' using the item's STPOsn rate.
    ''' </summary>
    Public Sub StaviPlanskiCeni(ByVal wDanDokCena As String, ByVal wDanMagCena As String, ByVal Stavki() As Stavr, ByVal wTekMagDokRabNal As BazaMagDokRabNal)
        If Stavki Is Nothing Then Exit Sub

        Dim i As Integer
        Dim wCena As Decimal
        Dim wDaliIma As Boolean = False

        If wDanDokCena = "D" Then wDaliIma = True

        For i = 0 To UBound(Stavki)

            wCena = 0
            Dim wDanOmDok As String = "D"
            ' wDanOmDok comes back saying whether the returned plan price includes tax; the "D"
            ' set beforehand is the value kept if the call does not change it.
            UnvMater.NajdiPlanskaCena(wTekMagDokRabNal.Sifra_oe, Stavki(i).STSifra_Art, MojRabNal.Datum_Otv, wCena, wDanOmDok)

            ' Converts the plan price to the document's tax mode. With STPOsn 18, a tax-inclusive
            ' 118 becomes 118 / 1.18 = 100 for a document without tax, and a tax-exclusive 100
            ' becomes 118 for a document with tax.
            If wDanOmDok = "D" And wTekMagDokRabNal.DanDokCena = "N" Then
                wCena = wCena / (1 + Stavki(i).STPOsn / 100)
            ElseIf wDanOmDok = "N" And wTekMagDokRabNal.DanDokCena = "D" Then
                wCena = wCena * (1 + Stavki(i).STPOsn / 100)
            End If

            Stavki(i).STDokCena = wCena

            ' The stock price starts from the converted document price and changes again only when
            ' the passed stock and document tax modes differ, using the same rate.
            If wDanMagCena <> wDanDokCena Then
                If wDanMagCena <> "D" AndAlso wDanDokCena = "D" Then
                    wCena = wCena / (1 + Stavki(i).STPOsn / 100)
                ElseIf wDanMagCena = "D" AndAlso wDanDokCena <> "D" Then
                    wCena = wCena * (1 + Stavki(i).STPOsn / 100)
                End If
            End If

            Stavki(i).STMagCena = wCena
            ' The purchase price is always without tax: the document price unchanged when the
            ' document is without tax, otherwise the document price divided by (1 + rate/100) and
            ' rounded to 6 decimals.
            If wTekMagDokRabNal.DanDokCena = "N" Then
                Stavki(i).STNabCena = Stavki(i).STDokCena
            Else
                Stavki(i).STNabCena = Math.Round(Stavki(i).STDokCena / (1 + Stavki(i).STPOsn / 100), 6)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Same price layout as StaviPlanskiCeni, but the base price comes from
    ''' UnvMater.NajdiNabcKomercSoa. wDaliIma tells that lookup whether the document price includes
    ''' tax. The returned price goes into STDokCena unconverted.
    ''' </summary>
    Public Sub StaviNabCeni(ByVal wDanDokCena As String, ByVal wDanMagCena As String, ByVal Stavki() As Stavr, ByVal wTekMagDokRabNal As BazaMagDokRabNal)
        If Stavki Is Nothing Then Exit Sub

        Dim i As Integer

        Dim wDaliIma As Boolean = False

        If wDanDokCena = "D" Then wDaliIma = True

        For i = 0 To UBound(Stavki)

            Dim wCena As Decimal = 0
            Dim wNov As Decimal
            Dim nv_KomerSoa As Decimal
            Dim nv_Tar As String
            Dim nv_DanVlez As String
            Dim nv_PostojatCenKomerc As String

            UnvMater.NajdiNabcKomercSoa(wTekMagDokRabNal.Sifra_oe, Stavki(i).STSifra_Art, wDaliIma, wNov, wCena, nv_Tar, nv_KomerSoa, nv_DanVlez, nv_PostojatCenKomerc)


            Stavki(i).STDokCena = wCena

            ' The stock price is converted only when the stock and document tax modes differ, e.g.
            ' 118 with 18% becomes 100 when only the document price includes tax.
            If wDanMagCena <> wDanDokCena Then
                If wDanMagCena <> "D" AndAlso wDanDokCena = "D" Then
                    wCena = wCena / (1 + Stavki(i).STPOsn / 100)
                ElseIf wDanMagCena = "D" AndAlso wDanDokCena <> "D" Then
                    wCena = wCena * (1 + Stavki(i).STPOsn / 100)
                End If
            End If

            Stavki(i).STMagCena = wCena
            If wTekMagDokRabNal.DanDokCena = "N" Then
                Stavki(i).STNabCena = Stavki(i).STDokCena
            Else
                Stavki(i).STNabCena = Math.Round(Stavki(i).STDokCena / (1 + Stavki(i).STPOsn / 100), 6)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Fills each aggregated item from UnvMater.NajdiCeniITar: row number, name, unit, tax code and
    ''' rate, the document and stock prices converted to the document's tax modes, and fixed
    ''' defaults for the remaining fields.
    ''' </summary>
    Private Sub SitePodatMatStavki(ByVal Stavkite() As Stavr, ByVal wProcRand As Decimal, ByVal wTekMagDokRabNal As BazaMagDokRabNal)
        If Stavkite Is Nothing Then Exit Sub

        Dim i As Integer
        Dim wBrStavki As Integer = UBound(Stavkite)
        For i = 0 To wBrStavki


            ' Row numbers follow array order, starting at 1.
            Stavkite(i).STRBr = i + 1

            Dim wCena As Decimal
            Dim wSifra_Tar As String
            Dim wProcOsn As Decimal
            Dim wImeArt As String
            Dim wEdMera As String
            Dim wDanCena As String
            Dim SpecRabat As Decimal = 0
            Dim wImaKomercSoa As Decimal

            ' A failed lookup ends the whole method, so that item and every later one keep only
            ' the values set before, including the row number of the failing item.
            If Not UnvMater.NajdiCeniITar(wTekMagDokRabNal.Sifra_oe, Stavkite(i).STSifra_Art, wCena, wSifra_Tar, wProcOsn, wImeArt, wEdMera, wDanCena, SpecRabat, "", wImaKomercSoa) Then
                Exit Sub
            End If


            Stavkite(i).STVlIzl = wTekMagDokRabNal.VlIzl

            Stavkite(i).STSEdmera = wEdMera
            Stavkite(i).STImeArt = wImeArt

            ' The summed row count in STAlt_Kolic survives only when the document uses alternate
            ' quantities and the article's factor from the lookup is non-zero.
            If (wTekMagDokRabNal.AltKolicDali = "D") Then
                If wImaKomercSoa = 0 Then
                    Stavkite(i).STAlt_Kolic = 0
                End If
            Else
                Stavkite(i).STAlt_Kolic = 0
            End If
            Stavkite(i).STDokCena = wCena

            ' The lookup says through wDanCena whether wCena includes tax. The document price is
            ' divided or multiplied by (1 + wProcOsn/100) only when that disagrees with
            ' DanDokCena, e.g. 59 with 18% and a document without tax gives 50.
            If wDanCena = "D" AndAlso wTekMagDokRabNal.DanDokCena = "N" Then
                Stavkite(i).STDokCena = Stavkite(i).STDokCena / (1 + wProcOsn / 100)
            ElseIf wDanCena = "N" AndAlso wTekMagDokRabNal.DanDokCena = "D" Then
                Stavkite(i).STDokCena = Stavkite(i).STDokCena * (1 + wProcOsn / 100)
            End If

            Stavkite(i).STMagCena = wCena

            ' The stock price is converted separately against DanMagCena, so the two prices can
            ' end up in different tax modes.
            If wDanCena = "D" AndAlso wTekMagDokRabNal.DanMagCena = "N" Then
                Stavkite(i).STMagCena = Stavkite(i).STMagCena / (1 + wProcOsn / 100)
            ElseIf wDanCena = "N" AndAlso wTekMagDokRabNal.DanMagCena = "D" Then
                Stavkite(i).STMagCena = Stavkite(i).STMagCena * (1 + wProcOsn / 100)
            End If

            Stavkite(i).STPOsn = wProcOsn
            Stavkite(i).STPOsnPren = wProcOsn

            Stavkite(i).STPTar = wSifra_Tar
            Stavkite(i).STDanDokCena = wTekMagDokRabNal.DanDokCena
            Stavkite(i).STDanMagCena = wTekMagDokRabNal.DanMagCena

            ' Fixed values for every item of this screen. STNabCena is zeroed here and is set
            ' again only by StaviPlanskiCeni or StaviNabCeni.
            Stavkite(i).STCenaIznos = "N"
            Stavkite(i).STKod_Danok = "D"
            Stavkite(i).STTros = ""
            Stavkite(i).STDobav = ""
            Stavkite(i).STUces = 0
            Stavkite(i).STNabCena = 0

            Stavkite(i).STImeMat = ""
            Stavkite(i).STEdMera = ""
            Stavkite(i).STSMatUsl = ""
            Stavkite(i).STKontrSer = ""
            Stavkite(i).STProc_Rand = wProcRand

        Next

    End Sub

    ''' <summary>
    ''' Turns each non-blank grid row into a MagStavrStav item and stores the array on the object
    ''' under the Proiz ("P") or Tros ("T") side. It always returns True, and an empty grid stores
    ''' an empty array.
    ''' </summary>
    Private Function ProveriStavki(ByVal lstOpst As NasLstEd, ByVal KoiStavki As String) As Boolean
        Dim i, j As Integer

        Dim wBrStavki As Integer = lstOpst.BrojNaRedici
        Dim wStavki() As BazaMagStavr.MagStavrStav = New BazaMagStavr.MagStavrStav() {}

        If wBrStavki > 0 Then
            ' One slot per grid row plus a spare; the array is trimmed to the filled count after
            ' the loop.
            ReDim wStavki(wBrStavki)
            j = -1
            Dim wSifraArt As String

            For i = 0 To wBrStavki - 1
                wSifraArt = lstOpst.Pole("sifart", i + 1).Trim

                If wSifraArt <> "" Then
                    j += 1
                    With wStavki(j)
                        .STRbr = j + 1
                        .Sifra_Art = lstOpst.Pole("sifart", i + 1).Trim
                        .Kolic = Konv.TxtVoDec(lstOpst.Pole("kolic", i + 1))
                        .Paketi = Konv.TxtVoDec(lstOpst.Pole("pakuv", i + 1))
                        ' A zero package count is stored as 1, so each item counts as at least one
                        ' package for OdLotVoSpecOzn.
                        If .Paketi = 0 Then .Paketi = 1
                        .LotBr = lstOpst.Pole("kontrser", i + 1)
                        ' SpecOzn is built from the typed lot, article, quantity, the hidden
                        ' faktor column and the package count; DodeliMat converts it back for
                        ' display.
                        .SpecOzn = BazaMagStavr.OdLotVoSpecOzn(lstOpst.Pole("kontrser", i + 1), .Sifra_Art, .Kolic, Konv.TxtVoDec(lstOpst.Pole("faktor", i + 1)), .Paketi, "", "")
                        .Lokacija = ""
                        .SifraKatPak = ""
                        .SifraKatStatus = ""
                    End With
                End If
            Next
            ' With no filled rows, j stays -1 and this gives an empty array rather than Nothing.
            ReDim Preserve wStavki(j)
        End If

        If KoiStavki = "P" Then
            MojRabNal.MatProizMagStavr = wStavki
        Else
            MojRabNal.MatTrosMagStavr = wStavki
        End If

        Return True
    End Function

    Private Function ProveriStavkiSTARO(ByVal lstOpst As NasLstEd, ByVal KoiStavki As String) As Boolean
        Dim i, j As Integer

        Dim wBrStavki As Integer = lstOpst.BrojNaRedici
        Dim wStavki() As BazaMagStavr.MagStavrStav = New BazaMagStavr.MagStavrStav() {}

        If wBrStavki > 0 Then
            ReDim wStavki(wBrStavki)
            j = -1
            For i = 0 To wBrStavki - 1
                If lstOpst.Pole("sifart", i + 1).Trim <> "" Then
                    j += 1
                    With wStavki(j)
                        .STRbr = j + 1
                        .Sifra_Art = lstOpst.Pole("sifart", i + 1).Trim
                        .Kolic = Konv.TxtVoDec(lstOpst.Pole("kolic", i + 1))
                        .Paketi = Konv.TxtVoDec(lstOpst.Pole("pakuv", i + 1))
                        If .Paketi = 0 Then .Paketi = 1
                        .LotBr = lstOpst.Pole("kontrser", i + 1)
                        .SpecOzn = BazaMagStavr.OdLotVoSpecOzn(lstOpst.Pole("kontrser", i + 1), .Sifra_Art, .Kolic, Konv.TxtVoDec(lstOpst.Pole("faktor", i + 1)), .Paketi, "", "")
                    End With
                End If
            Next
            ReDim Preserve wStavki(j)
        End If

        Return True
    End Function

    ''' <summary>
    ''' The date, description and finished count are copied to the object on validation, so the
    ''' object holds them before DrugoProveriAkc runs.
    ''' </summary>
    Private Sub txtDatDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDok.Validated
        MojRabNal.Datum_Otv = txtDatDok.Value
    End Sub

    Private Sub txtOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpis.Validated
        MojRabNal.Opis = txtOpis.Text
    End Sub

    Private Sub txtBrGotovi_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrGotovi.Validated
        MojRabNal.BrGotovi = Konv.TxtVoInt(txtBrGotovi.Text)
    End Sub

    ''' <summary>
    ''' Escape in a first-grid editor returns the grid to the named cell and moves focus to the
    ''' document date in the header.
    ''' </summary>
    Private Sub Pole_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyValue = Keys.Escape Then
            lstStavki.VratiSeVoKelija("sifra_art")
            Me.ActiveControl = txtDatDok
        End If
    End Sub

    Private Sub Pole_KeyDown2(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyValue = Keys.Escape Then
            lstStavki2.VratiSeVoKelija("sifra_art")
            Me.ActiveControl = txtDatDok
        End If
    End Sub

#Region "Vo Dokr Proiz Trosi"

    ''' <summary>
    ''' Stores the Tros organisation code. For a new object with a code that loads, the
    ''' organisation's CeniSoDanok sets both Tros tax-mode flags: "D" turns both on, anything else
    ''' turns both off.
    ''' </summary>
    Private Sub txtSifOETros_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOETros.Validated
        Dim TekGreski As Greski
        With MojRabNal
            .Sifra_OeTros = txtSifOETros.Text
            If .SostObj = SostDataObj.DefiniranNov Then
                If txtSifOETros.Text <> "" Then
                    Dim ObjBOE As New BazaOrgEd
                    If ObjBOE.Podigni(.Sifra_OeTros, PodigniOpcii.Postoecki, TekGreski) Then
                        If ObjBOE.CeniSoDanok = "D" Then
                            .DanCenaTros = "D"
                            .DanMagCenaTros = "D"
                        Else
                            .DanCenaTros = "N"
                            .DanMagCenaTros = "N"

                        End If
                    End If
                End If

            End If
        End With
    End Sub

    ''' <summary>
    ''' Like txtSifOETros_Validated but for the Proiz flags. Here the organisation is looked up even
    ''' when the code is empty; if it does not load, the flags stay as they were.
    ''' </summary>
    Private Sub txtSifOEProiz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOEProiz.Validated
        Dim TekGreski As Greski

        With MojRabNal
            .Sifra_OeProiz = txtSifOEProiz.Text

            If .SostObj = SostDataObj.DefiniranNov Then
                Dim ObjBOE As New BazaOrgEd
                If ObjBOE.Podigni(.Sifra_OeProiz, PodigniOpcii.Postoecki, TekGreski) Then
                    If ObjBOE.CeniSoDanok = "D" Then
                        .DanCenaProiz = "D"
                        .DanMagCenaProiz = "D"
                    Else
                        .DanCenaProiz = "N"
                        .DanMagCenaProiz = "N"
                    End If
                End If
            End If

        End With

    End Sub

#End Region


    ''' <summary>
    ''' Resource keys for the left-hand menu, in the order the base form receives them.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim acMI() As String = {"a-magstavr", "a-pec_klist", "a-kartart_kontrbr", "a-kart_nalot", "a-zalart_kontrbr", "-", "a-pecetik_kontrlist", "h-F12", "h-MF7", "h-MF6", "h-MF4"}
        Return acMI
    End Function

    Private Sub txtBrRabNal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrRabNal.Validated
        MojRabNal.BrojRabN = txtBrRabNal.Text.Trim
    End Sub

    ''' <summary>
    ''' On entering the number field, a value below 1 is replaced with the next number from
    ''' MojRabNal.SledenBroj, which receives the layout flag. This happens only when the Tros
    ''' organisation is already filled; otherwise the field is left alone.
    ''' </summary>
    Private Sub txtBrRabNal_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBrRabNal.Enter
        If Konv.TxtVoInt(txtBrRabNal.Text) < 1 And txtSifOETros.Text <> "" Then
            txtBrRabNal.Text = MojRabNal.SledenBroj(cn, bPomosen)
        End If
    End Sub

    ''' <summary>
    ''' Exit callback of the first grid's article column. Besides the lookup, an empty lot is filled
    ''' with the lot in row 1 of the second grid.
    ''' </summary>
    Private Function txtSifArt_Izlez() As Boolean
        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena, 1)
        If txtPloviKontrSer.Text = "" Then txtPloviKontrSer.Text = lstStavki2.Pole("kontrser", 1)
        Return True
    End Function

    Private Function txtSifArt2_Izlez() As Boolean
        NajdiDodPolinja(txtSifArt2.Text, txtSifArt2.ImaPromena, 2)
        Return True
    End Function

    ''' <summary>
    ''' The same lookup runs when the article editor reports a temporary value, so the factor and
    ''' unit are current before the cell is left.
    ''' </summary>
    Private Sub txtSifArt_ImamVrednost() Handles txtSifArt.ImamPrivrVrednost
        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena, 1)
    End Sub

    Private Sub txtSifArt2_ImamVrednost() Handles txtSifArt2.ImamPrivrVrednost
        NajdiDodPolinja(txtSifArt2.Text, txtSifArt2.ImaPromena, 2)
    End Sub

    ''' <summary>
    ''' Exit callback of the lot column in both grids; it records the first grid's lot editor text
    ''' in bPoslLot and never blocks the exit.
    ''' </summary>
    Private Function txtLot_Izlez() As Boolean
        bPoslLot = txtPloviKontrSer.Text.Trim
        Return True
    End Function

    Private Function txtLot2_Izlez() As Boolean
        bPoslLot = txtPloviKontrSer2.Text.Trim
        Return True
    End Function


    ''' <summary>
    ''' Proposes a lot only when the field is empty. With the LotSoRok mask and an article filled,
    ''' MaskMagStavr.DajLotSoRok builds it from the article and document date; otherwise a lot is
    ''' generated from the date alone.
    ''' </summary>
    Private Sub txtPloviKontrSer_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPloviKontrSer.Enter
        If (TekParam.PosebniMaski = PosebniMaskiMozni.LotSoRok) AndAlso txtSifArt.Text <> "" AndAlso txtPloviKontrSer.Text = "" Then
            txtPloviKontrSer.Text = MaskMagStavr.DajLotSoRok(txtSifArt.Text, txtDatDok.Value)
        ElseIf txtPloviKontrSer.Text = "" Then
            txtPloviKontrSer.Text = BazaMagStavr.GenerirajLot(txtDatDok.Value, "")
        End If
    End Sub

    ''' <summary>
    ''' The second grid's lot is proposed only from the document date when empty.
    ''' </summary>
    Private Sub txtPloviKontrSer2_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPloviKontrSer2.Enter
        If txtPloviKontrSer2.Text = "" Then
            txtPloviKontrSer2.Text = BazaMagStavr.GenerirajLot(txtDatDok.Value, "")
        End If
    End Sub


    ''' <summary>
    ''' On a row change the article of the new row is looked up again, so bTekFaktor matches that
    ''' row before the package count is recomputed and the total refreshed. Lookup is not forced,
    ''' since the article did not change.
    ''' </summary>
    Private Sub lstStavki_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstStavki.VoNovaRedica
        NajdiDodPolinja(lstStavki.Pole("sifart"), False, 1)
        PresmPakuv()
        PrikSumi(1)
    End Sub

    Private Sub lstStavki2_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstStavki2.VoNovaRedica
        NajdiDodPolinja(lstStavki2.Pole("sifart"), False, 2)
        PresmPakuv2()
        PrikSumi(2)
    End Sub

    ''' <summary>
    ''' Sums the kolic column over rows 1 to BrojNaRedici, where unparsable text counts as whatever
    ''' Konv.TxtVoDec returns. For example 2.5, 3 and a blank row give 5.5 for the first grid's
    ''' label.
    ''' </summary>
    Private Sub PrikSumi(ByVal KojGrid As Integer)
        Dim i, n As Integer
        Dim wVkupno As Decimal = 0
        Dim lstOpst As NasLstEd

        If KojGrid = 1 Then lstOpst = lstStavki Else lstOpst = lstStavki2
        n = lstOpst.BrojNaRedici

        For i = 1 To n
            wVkupno += Konv.TxtVoDec(lstOpst.Pole("kolic", i))
        Next

        If KojGrid = 1 Then
            lblVkKolic.Text = wVkupno.ToString
        Else
            lblVkKolic2.Text = wVkupno.ToString
        End If
    End Sub

    ''' <summary>
    ''' Prints the document the chosen number of times, then optionally starts label printing for
    ''' the Proiz document.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        Dim Kolku As Integer = 1
        Dim i As Integer

        If Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", Kolku) Then
            Application.DoEvents()
            For i = 1 To Kolku
                Try
                    ' Each copy is printed with the Tros organisation code and the object's
                    ' number.
                    IzvMater.PecRabNal("P", txtSifOETros.Text, MojRabNal.BrojRabN, "", DaNe.Ne, "N", TipObrazec.Faktura, "")
                Catch ex As ArithmeticException
                    IzvMater.PecRabNal("P", txtSifOETros.Text, MojRabNal.BrojRabN, "", DaNe.Ne, "N", TipObrazec.Faktura, "")
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Information, "Greska pri pecatenje-izlez")

                End Try

            Next
        End If

        ' Labels are offered only for Proiz organisations listed in pec_etik_org. A choice of "D"
        ' or "1" starts PecEtik, and "1" also passes DaNe.Ne as the NeReddi argument.
        If PecEtikOrg.Trim <> "" Then
            If Array.IndexOf(PecEtikOrg.Split(","c), MojRabNal.Sifra_OeProiz) >= 0 Then
                Dim wKolku As String
                Dim NeReddi As DaNe = DaNe.Da
                Dim wPecEtik As PecEtik
                If Izbor.Opcii("pec_etik", "etik-po-dok", wKolku, 3) Then
                    If wKolku = "D" OrElse wKolku = "1" Then
                        If wKolku = "1" Then NeReddi = DaNe.Ne
                        wPecEtik = New PecEtik(Me, MojRabNal.Sifra_OeProiz, MojRabNal.Sifra_Dok_Proiz, MojRabNal.Broj_Dok_Proiz, NeReddi, DaNe.Da, DaNe.Da, "", DaNe.Ne, "", "")
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Form-level key handler for the function keys. F4 opens the article card for the focused
    ''' grid's article and organisation, and Alt+F7 shows the stock report. F7 shows stock across
    ''' all organisations, F6 cycles focus and Alt+T opens or closes the free text. F11 rebuilds the
    ''' second grid from compositions, and F5 prints a label for the first grid's row.
    ''' </summary>
    Private Sub lstStavki_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F4 AndAlso Not e.Alt Then
            If bGridAktiven Then
                PrikKartica(txtSifOEProiz.Text.Trim, txtSifArt.Text.Trim)
            ElseIf bGridAktiven2 Then
                PrikKartica(txtSifOETros.Text.Trim, txtSifArt2.Text.Trim)
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.F7 AndAlso e.Alt Then
            PrikZaliha(Nothing, Nothing)
            e.Handled = True

        ElseIf e.KeyCode = Keys.F7 Then
            If bGridAktiven Then
                PrikSiteOeZaliha(txtSifArt.Text.Trim, txtImeArt.Text.Trim)
            ElseIf bGridAktiven2 Then
                PrikSiteOeZaliha(txtSifArt2.Text.Trim, txtImeArt2.Text.Trim)
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.F6 And Not e.Alt Then
            ToggleDefKontrola(True)
            e.Handled = True
        ElseIf e.KeyCode = Keys.T And e.Alt Then
            If SlobTekstRasiren Then
                ToggleDefKontrola(False)
            Else
                OdiVoSlobTekst(Nothing, Nothing)
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.F11 AndAlso Not e.Alt Then
            ' F11 works only in the "N" layout, where cmdPoSostav is shown, and it is not marked
            ' handled.
            If bPomosen = "N" Then
                PresmPoSostav()
            End If
        ElseIf e.KeyCode = Keys.F5 AndAlso bGridAktiven Then
            PecatiOdmaEtiketa()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Asks for the organisation first, with the given one as default. The card opens only if the
    ''' choice is confirmed. EkranDef "D" selects report type "G", anything else "E".
    ''' </summary>
    Private Sub PrikKartica(ByVal OeSega As String, ByVal ArtSega As String)
        If Izbor.Opcii("KartArt", "OrgEd", OeSega, "OrgEd", 3) Then
            Dim wTip As String
            If TekParam.EkranDef = "D" Then
                wTip = "G"
            Else
                wTip = "E"
            End If
            IzvMater.KarticaArt(wTip, OeSega, ArtSega, "", "", "", RastiOpagja.Opagjacki, "", DaNe.Ne, "", DaNe.Ne)
        End If
    End Sub

    ''' <summary>
    ''' A blank article only beeps; otherwise a modal form lists the article's stock for all
    ''' organisations.
    ''' </summary>
    Private Sub PrikSiteOeZaliha(ByVal wSifArt As String, ByVal wImeArt As String)
        If wSifArt = "" Then
            Beep()
        Else
            Dim frm As New PrikZalSiteOe(wSifArt, wImeArt)
            frm.ShowDialog()
        End If
    End Sub

    Private Sub SlobTekst_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Enter
        SlobTekstLok(True)
    End Sub
    Private Sub SlobTekst_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Leave
        SlobTekstLok(False)
    End Sub

    ''' <summary>
    ''' Switches the free-text box between its large editing size, placed in front of the header,
    ''' and its small corner size, placed behind. SlobTekstRasiren records the state for Alt+T.
    ''' </summary>
    Private Sub SlobTekstLok(ByVal Rasiren As Boolean)
        If Rasiren Then
            SlobTekst.Location = New Point(16, 100)
            SlobTekst.Size = New Size(765, 205)
            SlobTekst.BringToFront()
            SlobTekst.SelectionLength = 0
            SlobTekstRasiren = True
        Else
            SlobTekst.Location = New Point(630, 30)
            SlobTekst.Size = New Size(170, 70)
            SlobTekst.SendToBack()
            SlobTekstRasiren = False

        End If
    End Sub

    Private Sub OdiVoSlobTekst(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.ActiveControl = SlobTekst
    End Sub

    ''' <summary>
    ''' Chooses the next focus target: 0 is the document date, 1 the first grid, 2 the second grid
    ''' and 3 means no move. With DaliToggle (F6) focus cycles in screen order: header, second grid,
    ''' first grid in "D", and header, first grid, second grid in "N". Without it (Alt+T leaving the
    ''' free text), focus returns to the grid that was active.
    ''' </summary>
    Private Sub ToggleDefKontrola(ByVal DaliToggle As Boolean)
        Dim Odd As Integer
        If bPomosen = "D" Then
            If DaliToggle Then
                If bGridAktiven Then
                    Odd = 0
                ElseIf bGridAktiven2 Then
                    Odd = 1
                Else : Odd = 2
                End If
            Else
                If bGridAktiven Then
                    Odd = 1
                ElseIf bGridAktiven2 Then
                    Odd = 2
                Else : Odd = 3
                End If

            End If
        Else
            If DaliToggle Then
                If bGridAktiven Then
                    Odd = 2
                ElseIf bGridAktiven2 Then
                    Odd = 0
                Else : Odd = 1
                End If
            Else
                If bGridAktiven Then
                    Odd = 1
                ElseIf bGridAktiven2 Then
                    Odd = 2
                Else : Odd = 3
                End If

            End If
        End If

        ' Both flags are cleared first and set again only for the grid that receives focus, so
        ' target 0 or 3 leaves no grid marked active.
        bGridAktiven = False
        bGridAktiven2 = False

        If Odd = 1 Then
            Me.ActiveControl = txtSifArt
            bGridAktiven = True
        ElseIf Odd = 2 Then
            Me.ActiveControl = txtSifArt2
            bGridAktiven2 = True
        ElseIf Odd = 0 Then
            Me.ActiveControl = txtDatDok
        End If
    End Sub

    ''' <summary>
    ''' Leaving the first grid's quantity with an article present recomputes the package count from
    ''' the cached factor.
    ''' </summary>
    Private Function txtKolic_Izlez() As Boolean
        Dim wSifraArt As String = txtSifArt.Text.Trim
        If wSifraArt = "" Then Return True

        PresmPakuv()
        Return True
    End Function

    ''' <summary>
    ''' After the package recalculation, lot-tracked Tros stock ("S") on a document type with Vl_Izl
    ''' "I" asks the user to pick a lot for the entered quantity.
    ''' </summary>
    Private Function txtKolic2_Izlez() As Boolean
        If txtSifArt2.Text.Trim = "" Then Return True
        PresmPakuv2()
        If MojRabNal.LotoviEvidTros = "S" And wVlIzlTros = "I" Then PrikSostojbiPoLotovi()
        Return True
    End Function

    ''' <summary>
    ''' Opens frmSelektLot with an unexecuted command for sp_DajSoMagZaArt, filtered by the Tros
    ''' organisation and the second grid's article. The command, the current lot and quantity are
    ''' passed in, and the lot the user picks replaces the lot cell. Errors are shown and leave the
    ''' lot unchanged.
    ''' </summary>
    Private Sub PrikSostojbiPoLotovi()

        Dim cmd As New SqlCommand
        Dim wRetPodaroc As Boolean = False
        Dim wKolic As Decimal = Konv.TxtVoDec(txtKolic2.Text)
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajSoMagZaArt"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", txtSifOETros.Text))
                .Parameters.Add(New SqlParameter("@Sifra_Art", txtSifArt2.Text))

            End With

            Dim wSelektLot As New frmSelektLot(cmd, txtPloviKontrSer2.Text, MojRabNal.SostObj, wKolic, "D", "I", 1)
            wSelektLot.ShowDialog()
            Dim wOdbraniLot As String = wSelektLot.OdbranLotBr
            txtPloviKontrSer2.Text = wOdbraniLot
            wSelektLot.Close()

        Catch e As Exception
            MessageBox.Show(e.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Puts the cached factor into the hidden faktor cell, and when the factor is positive writes
    ''' quantity divided by factor into the pakuv cell. For example, quantity 12 with factor 4 gives
    ''' 3.
    ''' </summary>
    Private Sub PresmPakuv()
        txtFaktor.Text = bTekFaktor.ToString
        If bTekFaktor > 0 Then
            Dim wKolic As Decimal = Konv.TxtVoDec(txtKolic.Text)
            txtPakuv.Text = (wKolic / bTekFaktor).ToString(bPakuvFormat)
        End If
    End Sub

    Private Sub PresmPakuv2()
        txtFaktor2.Text = bTekFaktor2.ToString
        If bTekFaktor2 > 0 Then
            Dim wKolic As Decimal = Konv.TxtVoDec(txtKolic2.Text)
            txtPakuv2.Text = (wKolic / bTekFaktor2).ToString(bPakuvFormat)
        End If
    End Sub

    ''' <summary>
    ''' The reverse of PresmPakuv. When an article is present, the factor is positive and the typed
    ''' package count is above zero, quantity becomes packages times factor, e.g. 3 packages with
    ''' factor 4 give 12. Otherwise the typed quantity is kept.
    ''' </summary>
    Private Function txtPakuv_Izlez() As Boolean
        Dim wPaket As Decimal
        If txtSifArt.Text.Trim = "" Then Return True
        If bTekFaktor <= 0 Then Return True

        wPaket = Konv.TxtVoDec(txtPakuv.Text)

        If wPaket > 0 Then
            txtKolic.Text = (wPaket * bTekFaktor).ToString(bKolicFormat)
        End If
        Return True
    End Function

    Private Function txtPakuv2_Izlez() As Boolean
        Dim wPaket As Decimal
        If txtSifArt2.Text.Trim = "" Then Return True
        If bTekFaktor2 <= 0 Then Return True

        wPaket = Konv.TxtVoDec(txtPakuv2.Text)

        If wPaket > 0 Then
            txtKolic2.Text = (wPaket * bTekFaktor2).ToString(bKolicFormat)
        End If
        Return True
    End Function


#Region "Smetani kontroli"

    Private Sub cmdPoSostav_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPoSostav.Click
        PresmPoSostav()
    End Sub

    ''' <summary>
    ''' Rebuilds the second grid from the compositions of the first grid's articles. Each article's
    ''' quantity is spread over its raw materials, and totals for the same raw material are merged.
    ''' The new rows all take the lot of the first grid's row 1, with "0" alternate quantity and
    ''' empty package and faktor cells.
    ''' </summary>
    Private Sub PresmPoSostav()
        Dim Redica As Integer
        Dim acSifraSurov() As String
        Dim acKolicSurov() As Decimal
        Dim wCenaNab As Decimal
        ' Rows with blank article codes are skipped; articles without a composition show a message
        ' in Presm_1_PoSostav and add nothing.
        For Redica = 1 To lstStavki.BrojNaRedici
            Dim wLstStavki As NasLstEd = lstStavki
            Dim wSifraArt As String = wLstStavki.Pole("sifart", Redica).Trim
            Dim wKolicArt As Decimal = Konv.TxtVoDec(wLstStavki.Pole("kolic", Redica))
            If wSifraArt <> "" Then
                Presm_1_PoSostav(acSifraSurov, acKolicSurov, wSifraArt, wKolicArt, wCenaNab)
            End If

        Next
        ' LotSurovi stays -1 when nothing was collected, so the loop adds no rows and the grid
        ' ends with just its blank row.
        Dim LotSurovi As Integer = -1
        If Not acSifraSurov Is Nothing Then
            LotSurovi = UBound(acSifraSurov)
        End If
        Dim Kolic As String = ""
        Dim kontrser As String = lstStavki.Pole("kontrser", 1)
        Dim ImeArt As String
        Dim EdMera As String
        Dim i As Integer

        lstStavki2.PocniCrtanje()
        lstStavki2.BrisiLista()
        For i = 0 To LotSurovi
            Dim wSifSur As String = acSifraSurov(i)
            ' Row values follow the grid's column order, with the summed raw-material quantity in
            ' the kolic position.
            Dim wProcesSurov() As String = {wSifSur, ImeArt, EdMera, "0", Kolic, Convert.ToString(acKolicSurov(i)), kontrser, ""}
            lstStavki2.DodajRedica(wProcesSurov)
        Next


        lstStavki2.DodajRedica()
        lstStavki2.ZavrsiCrtanje()
        lstStavki2.Pocni()
        PrikSumi(2)
    End Sub

    ''' <summary>
    ''' Reads the composition of one article through sp_PodigniSostav and turns each line into a
    ''' quantity per unit of product. Each line is then merged into the running arrays scaled by
    ''' wKolicProizvod, the product quantity.
    ''' </summary>
    Private Sub Presm_1_PoSostav(ByRef acSifraSurov() As String, ByRef acKolicSurov() As Decimal, ByVal wSifArt As String, ByVal wKolicProizvod As Decimal, ByRef wCenaNab As Decimal)
        Dim i As Integer
        Dim cmd As New SqlCommand
        Dim DR As SqlDataReader
        Dim acKolicSostav() As Decimal
        Dim acSifraSostav() As String
        Dim wKolicSurov As Decimal
        Dim wSurov As String

        Dim n As Integer = -1
        Dim wKolicProiz As Decimal
        Dim wZaKolku As Decimal

        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniSostav"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
        End With
        DR = cmd.ExecuteReader

        While DR.Read
            wZaKolku = Konv.ObjVoDec(DR("Za_Kolku"))
            ' A Za_Kolku of zero or less is treated as 1, so the division below never divides by
            ' zero.
            If wZaKolku <= 0 Then wZaKolku = 1

            wSurov = Convert.ToString(DR("Sifra_Sur"))
            wKolicSurov = Convert.ToDecimal(DR("Ima_kolic"))
            n += 1
            ReDim Preserve acSifraSostav(n)
            ReDim Preserve acKolicSostav(n)
            acSifraSostav(n) = wSurov
            ' Per-unit quantity: for example, Ima_kolic 2 for Za_Kolku 5 units gives 0.4 per unit
            ' of the product.
            acKolicSostav(n) = wKolicSurov / wZaKolku

        End While
        DR.Close()

        ' No composition rows means the message names the article and nothing is merged.
        If n < 0 Then
            Msg.Kazi("nema-sostav", " " & wSifArt)
            Exit Sub
        End If

        wKolicProiz = 0

        For i = 0 To n
            wSurov = acSifraSostav(i)
            wKolicSurov = acKolicSostav(i)

            Merge_Surov_Vo_Grid(acSifraSurov, acKolicSurov, wKolicProizvod, wSurov, wKolicSurov)

        Next

    End Sub

    ''' <summary>
    ''' Adds wKolicProizvod × wKolicSurov to the entry for wSifSur, appending a new entry at the end
    ''' of both arrays when the code is not there yet. The two arrays are always grown together, so
    ''' the same index refers to the same raw material in both.
    ''' </summary>
    Private Sub Merge_Surov_Vo_Grid(ByRef acSifraSurov() As String, ByRef acKolicSurov() As Decimal, ByVal wKolicProizvod As Decimal, ByVal wSifSur As String, ByVal wKolicSurov As Decimal)
        Dim i, SurovElsewhereInGrid As Integer
        Dim nSurov As Boolean
        Dim LastSurov As Integer = -1
        If Not acSifraSurov Is Nothing Then
            LastSurov = UBound(acSifraSurov)
        End If

        For i = 0 To LastSurov
            If acSifraSurov(i) = wSifSur Then
                nSurov = True
                Exit For
            End If
        Next

        If Not nSurov Then
            ReDim Preserve acSifraSurov(LastSurov + 1)
            ReDim Preserve acKolicSurov(LastSurov + 1)
            SurovElsewhereInGrid = LastSurov + 1
            acSifraSurov(SurovElsewhereInGrid) = wSifSur
            ' For example, 10 units of product at 0.4 per unit add 4 of that raw material; a
            ' second product needing the same material adds its share to the same entry.
            acKolicSurov(SurovElsewhereInGrid) = wKolicProizvod * wKolicSurov
        Else
            ' i still holds the index where the matching code was found, because the search loop
            ' exited early.
            SurovElsewhereInGrid = i
            acKolicSurov(SurovElsewhereInGrid) += wKolicProizvod * wKolicSurov
        End If

    End Sub

    ''' <summary>
    ''' An empty Tros organisation field is prefilled with Zemi.OrgTrosSoLot when that value is not
    ''' empty.
    ''' </summary>
    Private Sub txtSifOETros_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOETros.Enter
        If txtSifOETros.Text.Trim = "" AndAlso Zemi.OrgTrosSoLot <> "" Then
            txtSifOETros.Text = Zemi.OrgTrosSoLot
        End If
    End Sub

    ''' <summary>
    ''' The same prefill for the Proiz organisation, from Zemi.OrgProizSoLot.
    ''' </summary>
    Private Sub txtSifOEProiz_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOEProiz.Enter
        If txtSifOEProiz.Text.Trim = "" AndAlso Zemi.OrgProizSoLot <> "" Then
            txtSifOEProiz.Text = Zemi.OrgProizSoLot
        End If
    End Sub

    ''' <summary>
    ''' Runs the current stock report for the Tros organisation, ordered by code, with non-zero
    ''' stock only and the basic price.
    ''' </summary>
    Private Sub PrikZaliha(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim wPoOE As DaNe = DaNe.Ne

        IzvMater.ZalihaTek("E", txtSifOETros.Text.Trim, "", "", "", "", "", "", Podreduvanje.PoSifra, KojaZaliha.NeNula, DaNe.Da, wPoOE, "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, KojaCena.Osnovna, DaNe.Ne, DaNe.Da, DaNe.Ne, "6", DaNe.Da, "", "", "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, GrupirajPo.PoNisto, "", "", "", "", "", "", "", DaNe.Ne, "", "", "", "", "")

    End Sub

    ''' <summary>
    ''' A request to activate the pcena column flips its read-only state; all other column keys are
    ''' ignored.
    ''' </summary>
    Private Sub lstStavki_BaraAktiviranjePole(ByVal KlucRedica As String) Handles lstStavki.BaraAktiviranjePole
        If KlucRedica = "pcena" Then
            lstStavki.PoleSetReadOnly(KlucRedica, Not lstStavki.PoleGetReadOnly(KlucRedica))
        End If
    End Sub


    Private Sub lstStavki2_BaraAktiviranjePole(ByVal KlucRedica As String) Handles lstStavki2.BaraAktiviranjePole
        If KlucRedica = "pcena" Then
            lstStavki2.PoleSetReadOnly(KlucRedica, Not lstStavki.PoleGetReadOnly(KlucRedica))
        End If
    End Sub

    ''' <summary>
    ''' Fetches the plan price for an article and organisation on a date and converts it to the tax
    ''' mode asked for by wBaraDan. For example, 118 with tax at rate 18 becomes 100 when a price
    ''' without tax is wanted. PCena is left untouched if no plan price is found.
    ''' </summary>
    Private Sub NajdiPlanskaC(ByVal wPOsn As Decimal, ByVal wSifArt As String, ByVal wSifOe As String, ByVal wDatum As Date, ByRef PCena As Decimal, ByVal wBaraDan As Boolean)
        Dim PlsC As Decimal = 0
        Dim wDanDanok As String = "D"
        If UnvMater.NajdiPlanskaCena(wSifOe, wSifArt, wDatum, PlsC, wDanDanok) Then
            PCena = PlsC
            If wDanDanok = "D" And Not wBaraDan Then
                PCena /= (1 + wPOsn / 100)
            ElseIf wDanDanok = "N" And wBaraDan Then
                PCena *= (1 + wPOsn / 100)
            End If
        End If
    End Sub

#End Region


    ''' <summary>
    ''' Needs an object already started. It lists Tros organisation documents of direction "V" from
    ''' the last five days, and after a choice replaces the second grid with that document's items
    ''' that have a positive quantity.
    ''' </summary>
    Private Sub cmdPredlDokPotr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPredlDokPotr.Click
        If MojRabNal.SostObj = SostDataObj.Nedefiniran Then
            MsgBox("Prvo zapocni NOV dokument")
            Exit Sub
        End If

        Dim cmd As New SqlCommand

        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PreglMatDokKratok"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", txtSifOETros.Text))
            .Parameters.Add(New SqlParameter("@Koi_TipDok", DBNull.Value))
            .Parameters.Add(New SqlParameter("@VlIzl", "V"))
            ' The date window runs from five days before today to today.
            .Parameters.Add(New SqlParameter("@Datum_Od", Date.Today.AddDays(-5)))
            .Parameters.Add(New SqlParameter("@Datum_Do", Date.Today))
        End With

        Dim SelektForm As New frmMatic("Dokr", cmd)
        SelektForm.ShowDialog()
        ' If the selection form chose another form to go to, that form's control becomes active on
        ' oForm.
        If SelektForm.NarednaForma IsNot Nothing Then
            oForm.ActiveControl = SelektForm.NarednaForma
        End If

        Dim strSifra As String = SelektForm.Sifra
        SelektForm.Close()


        ' An empty code means the selection was cancelled and the grids are not touched. Otherwise
        ' the chosen code is used as the document ID and the chosen name goes into the supplier
        ' field.
        If strSifra <> "" Then
            Dim wPoDokrID As Integer = Konv.TxtVoInt(strSifra)
            txtDobav.Text = SelektForm.Ime


            Dim DatR As SqlDataReader
            Dim cmm As New SqlCommand

            Dim wPaket As String = ""
            Try
                With cmm
                    .Connection = cn

                    .CommandType = CommandType.StoredProcedure
                    ' Lot-tracked Tros stock ("D" or "S") reads the items by document ID with
                    ' lots; otherwise sp_StavkiPoDok is called with every filter null except the
                    ' document ID.
                    If MojRabNal.LotoviEvidTros = "D" OrElse MojRabNal.LotoviEvidTros = "S" Then
                        .CommandText = "SP_PodigniMagStavr_DokrID1"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@DokrID", wPoDokrID))
                    Else

                        .CommandText = "sp_StavkiPoDok"

                        .Parameters.Clear()

                        .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
                        .Parameters.Add(New SqlParameter("@Sifra_Dok", DBNull.Value))
                        .Parameters.Add(New SqlParameter("@Broj_Dok", DBNull.Value))
                        .Parameters.Add(New SqlParameter("@Sifra_Prim", DBNull.Value))
                        .Parameters.Add(New SqlParameter("@ImaDodatna", DBNull.Value))

                        .Parameters.Add(New SqlParameter("@DokrID", wPoDokrID))
                    End If

                    DatR = .ExecuteReader

                End With

                ' The buffer starts with 51 slots (0 to 50) and grows by 20 whenever the next
                ' index passes the current upper bound.
                Dim nMax As Integer = 50
                Dim wKomponenti(nMax) As Stavr
                Dim i As Integer
                Dim wLastStavr As Integer = -1
                Dim wKolic As Decimal
                While DatR.Read
                    wKolic = Konv.ObjVoDec(DatR("Kolic"))
                    ' Items with zero or negative quantity are left out.
                    If wKolic > 0 Then
                        wLastStavr += 1
                        If wLastStavr > nMax Then
                            nMax += 20
                            ReDim Preserve wKomponenti(nMax)
                        End If
                        wKomponenti(wLastStavr).STSifra_Art = Konv.ObjVoStr(DatR("Sifra_Art"))
                        wKomponenti(wLastStavr).STImeArt = Konv.ObjVoStr(DatR("ImeArt"))
                        wKomponenti(wLastStavr).STEdMera = Konv.ObjVoStr(DatR("EdMera"))
                        wKomponenti(wLastStavr).STPTar = Konv.ObjVoStr(DatR("Sifra_Tar"))
                        wKomponenti(wLastStavr).STPOsn = Konv.ObjVoDec(DatR("ProcOsn"))
                        wKomponenti(wLastStavr).STKolic = wKolic
                        wKomponenti(wLastStavr).STAlt_Kolic = 0
                        wKomponenti(wLastStavr).STKontrSer = Konv.ObjVoStr(DatR("LotBr"))

                        wKomponenti(wLastStavr).STDokCena = Konv.ObjVoDec(DatR("DokCena"))
                        wKomponenti(wLastStavr).STDanDokCena = Konv.ObjVoStr(DatR("DanDokCena"))

                        ' ImaKomerc is parked in STTros so that it lands in the hidden faktor
                        ' column of the row built below.
                        wKomponenti(wLastStavr).STTros = Konv.ObjVoStr(DatR("ImaKomerc"))
                    End If

                End While
                DatR.Close()

                ' Trims the buffer to the items read; with none, this gives an empty array and the
                ' grid keeps only its blank row.
                nMax = wLastStavr
                ReDim Preserve wKomponenti(nMax)

                lstStavki2.PocniCrtanje()
                lstStavki2.BrisiLista()

                For i = 0 To nMax
                    Dim acPrimer() As String = {wKomponenti(i).STSifra_Art, wKomponenti(i).STImeArt, wKomponenti(i).STEdMera, wKomponenti(i).STAlt_Kolic.ToString, wPaket, Convert.ToString(wKomponenti(i).STKolic), wKomponenti(i).STKontrSer, wKomponenti(i).STTros}

                    lstStavki2.DodajRedica(acPrimer)

                Next

                lstStavki2.DodajRedica()
                lstStavki2.ZavrsiCrtanje()
                lstStavki2.Pocni()
                PrikSumi(2)

            Catch ex As Exception
                Try
                    DatR.Close()
                Catch ex1 As Exception
                End Try

                MessageBox.Show(ex.Message)
            End Try

            PrikSumi(1)
            PrikSumi(2)
        End If

        ' Focus always returns to the first grid's article editor, even after a cancelled
        ' selection.
        Me.ActiveControl = txtSifArt

    End Sub

    ''' <summary>
    ''' Spreads the cost of the second grid's items over the first grid's articles that have a
    ''' positive Koef. Articles without a Koef keep their own price and reduce the cost to share.
    ''' The computed unit price is written to the cena and pcena cells when it exceeds 0.5. Any
    ''' error, including a zero total quantity, is shown in a message box.
    ''' </summary>
    Private Sub cmdPresmCenaCini_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPresmCenaCini.Click
        If MojRabNal.SostObj = SostDataObj.Nedefiniran Then
            MsgBox("Prvo zapocni NOV dokument")
            Exit Sub
        End If

        Dim TekGreski As Greski
        Dim VkTros As Decimal = 0
        Dim VkProiz As Decimal = 0
        Dim VkKolicTros As Decimal = 0
        Dim BrojKoi As Integer = 0
        Dim nCenaKomp As New BazaArtikl

        Dim Kolic, Cena As Decimal

        Dim PCena() As Decimal
        Dim Koef() As Decimal
        Dim i As Integer
        Dim sSifArt As String


        Try

            ' VkTros is the value of the second grid (quantity × price per row) and VkKolicTros
            ' its total quantity.
            For i = 1 To lstStavki2.BrojNaRedici 'Trosi
                Kolic = Konv.TxtVoDec(lstStavki2.Pole("kolic", i))
                Cena = Konv.TxtVoDec(lstStavki2.Pole("cena", i))
                VkTros += Kolic * Cena
                VkKolicTros += Kolic
            Next

            ReDim PCena(lstStavki.BrojNaRedici)
            ReDim Koef(lstStavki.BrojNaRedici)

            ' Arrays are indexed by grid row (1-based), with index 0 unused. Rows whose article
            ' does not load keep Koef 0 and add nothing to either total.
            For i = 1 To lstStavki.BrojNaRedici
                sSifArt = lstStavki.Pole("sifart", i)
                If sSifArt <> "" Then
                    If nCenaKomp.Podigni(sSifArt, PodigniOpcii.Postoecki, TekGreski) Then
                        Koef(i) = nCenaKomp.Koef
                        PCena(i) = 1
                        If Koef(i) > 0 Then
                            BrojKoi += 1
                        Else
                            Kolic = Konv.TxtVoDec(lstStavki.Pole("kolic", i))
                            Cena = Konv.TxtVoDec(lstStavki.Pole("cena", i))
                            VkProiz += Kolic * Cena
                        End If
                    End If
                End If
            Next

            If BrojKoi > 0 Then
                Dim Zbir As Decimal = 0
                For i = 1 To lstStavki.BrojNaRedici
                    If Koef(i) > 0 Then
                        Kolic = Konv.TxtVoDec(lstStavki.Pole("kolic", i))
                        ' Weight of each row is quantity × 100 × Koef / VkKolicTros. For example,
                        ' with the second grid worth 1000 over 100 units, product A has 10 units
                        ' with Koef 1 (weight 10) and B 20 units with Koef 2 (weight 40). The sum
                        ' is 50.
                        PCena(i) = Kolic * 100 * Koef(i) / VkKolicTros
                        Zbir += PCena(i)
                    End If
                Next
                For i = 1 To lstStavki.BrojNaRedici
                    If Koef(i) > 0 Then
                        Kolic = Konv.TxtVoDec(lstStavki.Pole("kolic", i))
                        ' Continuing the example with no fixed-price rows: A gets 10/50 × 1000 /
                        ' 10 = 20 per unit and B gets 40/50 × 1000 / 20 = 40 per unit. VkKolicTros
                        ' cancels out of this ratio.
                        Cena = Math.Round((PCena(i) / Zbir * (VkTros - VkProiz)) / Kolic, 2)
                        ' Results of 0.5 or less are not written, so the row keeps its previous
                        ' price.
                        If Cena > 0.5 Then
                            lstStavki.Stavi("cena", i, Cena.ToString)
                            lstStavki.Stavi("pcena", i, Cena.ToString)
                        End If
                    End If
                Next
                lstStavki.OsveziOdLista()
                PrikSumi(1)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Moves the first grid to the article cell of the row after the last row with an article,
    ''' appending a row if the last filled row is the final one. With no filled rows nothing moves.
    ''' </summary>
    Private Sub OdiNaPrvaPraznaStavka()
        Dim i As Integer

        Dim n As Integer = lstStavki.BrojNaRedici
        Dim wLasteDodet As Integer = -1
        For i = 1 To n
            If lstStavki.Pole("sifart", i).Trim <> "" Then wLasteDodet = i
        Next

        If wLasteDodet > 0 Then
            If wLasteDodet = lstStavki.BrojNaRedici Then
                lstStavki.DodajRedica()
            End If
            lstStavki.OdiNaRedicaKolona(wLasteDodet + 1, "sifart")
        End If

    End Sub

    ''' <summary>
    ''' Scale callback. A positive weight fills the current first-grid row with the scale's article,
    ''' name, weight, package count and lot, optionally prints a label, then moves to a new row. In
    ''' every case the scale's package count is reset to "1" and its weight cleared for the next
    ''' reading.
    ''' </summary>
    Private Sub frmOdVaga_Stabilizirano() Handles frmOdVaga.Stabilizirano
        Dim wKolic As Decimal = Konv.TxtVoDec(frmOdVaga.Tezina)
        If wKolic > 0 Then
            txtSifArt.Text = frmOdVaga.SifraArt
            txtImeArt.Text = frmOdVaga.ImeArt
            txtKolic.Text = frmOdVaga.Tezina
            txtPakuv.Text = frmOdVaga.Pak
            txtPloviKontrSer.Text = frmOdVaga.Lot
            ' The trimmed lot is sent back to the dialog, so the next weighing proposes the same
            ' lot.
            frmOdVaga.Lot = txtPloviKontrSer.Text.Trim
            If chAvtPecEtik.Checked Then
                PecatiOdmaEtiketa()
            End If
            ' After moving to the next row, the new row's article (if any) is handed to the scale
            ' dialog; a failure to read the cell is ignored.
            lstStavki.OdiVoNarednaRedica()
            lstStavki.DodajRedica()
            Try
                frmOdVaga.SifraArt = lstStavki.Pole("sifart", lstStavki.TekRed)
            Catch ex As Exception
            End Try
        End If

        frmOdVaga.Pak = "1"
        frmOdVaga.Tezina = ""

    End Sub

    ''' <summary>
    ''' Prints a label for the first grid's current editors. A zero package count is treated as 1,
    ''' and SpecOzn is built the same way as in ProveriStavki before being passed to PecEtik.
    ''' </summary>
    Private Sub PecatiOdmaEtiketa()
        Dim wSifArt As String = txtSifArt.Text.Trim
        Dim wKolic As Decimal = Konv.TxtVoDec(txtKolic.Text)
        Dim wPakuv As Decimal = Konv.TxtVoDec(txtPakuv.Text)

        If wPakuv = 0 Then wPakuv = 1
        Dim wFaktor As Decimal = Konv.TxtVoDec(txtFaktor.Text)
        Dim wSpecOzn As String = BazaMagStavr.OdLotVoSpecOzn(txtPloviKontrSer.Text, wSifArt, wKolic, wFaktor, wPakuv, "", "")

        Dim wPecEtik As New PecEtik(Me, wSifArt, wSpecOzn, txtPloviKontrSer.Text.Trim, Konv.ObjVoInt(wPakuv))

    End Sub

    ''' <summary>
    ''' Needs an object already started. It positions the first grid on the first free row, prefills
    ''' the scale dialog from that row and shows the dialog modally; weighings arrive through
    ''' frmOdVaga_Stabilizirano while it is open.
    ''' </summary>
    Private Sub cmdOdVaga_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOdVaga.Click
        If MojRabNal.SostObj = SostDataObj.Nedefiniran Then
            MsgBox("Ne e zapocnat Dokument")
            Exit Sub
        End If
        OdiNaPrvaPraznaStavka()
        ' The grid's KolkuNaednasPrazni setting is 1 while the dialog is open and is set to 10
        ' after it closes.
        lstStavki.KolkuNaednasPrazni(1)
        Try
            frmOdVaga.SifraArt = lstStavki.Pole("sifart", lstStavki.TekRed)
            frmOdVaga.ImeArt = lstStavki.Pole("imeart", lstStavki.TekRed)
            frmOdVaga.Lot = lstStavki.Pole("kontrser", lstStavki.TekRed)
        Catch ex As Exception
            ' If the row's cells cannot be read, a lot generated from the document date is
            ' proposed instead.
            frmOdVaga.Lot = BazaMagStavr.GenerirajLot(txtDatDok.Value, "")
        End Try
        frmOdVaga.Pak = "1"
        frmOdVaga.ShowDialog()
        frmOdVaga.Tezina = ""
        lstStavki.KolkuNaednasPrazni(10)
    End Sub


End Class
