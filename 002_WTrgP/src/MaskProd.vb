' Drives a register-style sales form built over the BazaDokr object MojPromet: a header with
' operator, customer and description fields, a large total label, and an editable NasLstEd item
' grid. Grid editors look up article data through NajdiDodPolinja, recompute row values and
' refresh the total as cells are left. On accept, DrugoProveriAkc turns the grid into
' MojPromet.Stavki, runs the division, lot, payment, limit, serial and stock checks, and refills
' MojPromet's header for a new document. PecatiTekObjekt then prints invoice and ispratnica forms
' and the fiscal receipt. The flags bDozvoliDodeliOdObj, ZaFiskalen and bIznosInterenKredit carry
' state between these steps, and the grid column order ties OtvoriLista to every place that loads
' rows by position.
Imports WTrgP.Konv
Imports System.Data.SqlClient
Imports WTrgP.ResNasi
Public Class MaskProd
    Inherits VnesOpst

    ''' <summary>
    ''' Base form width; the constructor adds 100 when TekParam.DaliPelveLin is "D", before
    ''' NacrtajEkran passes it to OpstiPodatociForma.
    ''' </summary>
    Private SirinaForma As Integer = 1100
    Private Const VisinaForma As Integer = 650
    ''' <summary>
    ''' Grid height in pixels; in full-screen mode NacrtajEkran replaces it with screen height minus
    ''' 350 (e.g. 1080 − 350 = 730) before OtvoriLista sizes the panel and grid from it.
    ''' </summary>
    Private VisinaGrid As Integer = 250
    ''' <summary>
    ''' Set by SrediPlkProm to the sum of payment amounts whose KreditDali is "D"; a positive value
    ''' makes DrugoSrabotiPoPec fill bKreditDetStr and DrugoSrabotiMirnaSost open the a-kredit
    ''' action.
    ''' </summary>
    Private bIznosInterenKredit As Decimal 'ke go dozvoli ili ne kreditiranje
    ''' <summary>
    ''' Gate for DodeliPrometStavki: while False, the DodeliOdObj handler leaves the grid untouched;
    ''' DrugoProveriAkc lowers it around its rebuild of MojPromet and OdPocetok raises it again.
    ''' </summary>
    Private bDozvoliDodeliOdObj As Boolean = True
    Private WithEvents DesnoMeni As New ContextMenu

    Private bGrp_Kasa As String = "1" ' vo forma
    Private bBrKasa As String = "101" ' vo forma
    Private bTekOperator As String = ""  ' vo forma
    Private bTekOperatorIme As String = ""  ' vo forma
    ''' <summary>
    ''' bTekMaxPopust caps the discount accepted by txtPopust_Izlez and must be above zero for the
    ''' discount column to open; bOrigMaxPopust keeps the constructor value so OdPocetok can restore
    ''' it.
    ''' </summary>
    Private bTekMaxPopust As Decimal = 0 ' vo forma
    Private bOrigMaxPopust As Decimal = 0
    Private bSumaFormat, bCenaFormat, bKolicFormat As String 'vo forma
    ''' <summary>
    ''' Shape of one payment row returned by the NorrelorNacKasaGrid dialog through SiteNacIznos;
    ''' SrediPlkProm copies each into a PlkPromStavki entry.
    ''' </summary>
    Structure NacIznos
        Dim Sifra_Nac As String
        Dim IznosPlakanje As Decimal 'ova ma prisili na extra label
        Dim Kamata As Decimal
        Dim KreditDali As String
    End Structure

    ''' <summary>
    ''' Credit package filled by DrugoSrabotiPoPec and handed to the a-kredit action in
    ''' DrugoSrabotiMirnaSost.
    ''' </summary>
    Private bKreditDetStr As MaskKredit.KreditDetStr

    Private bGranDanok As Integer ' vo forma
    Private resMat As ResN = ResNasi.ResMatDaj ' vo forma
    Public WithEvents SlobTekst As New OpstTextMultBox("D") ' vo forma
    Public SlobTekstRasiren As Boolean ' vo forma
    Private bGrOper_VleziCena_Prod As String = TekParam.ZemiStr("GrOper_VlezCena_Prod")
    Private bMaxCena_MaskProd As Decimal = TekParam.ZemiDec("MaxCena_MaskProd") ' sekunas

    Private bVednasLimit As String = TekParam.ZemiStr("komint_vednas_limit")

    Private lblIznosSmetka As New Label ' vo forma

    ''' <summary>
    ''' True while focus is in the grid editors; set by the Enter handlers and by NazadStavki and
    ''' NapredStavki, and read by MozePreviewNavig and ProbajNazadStavki.
    ''' </summary>
    Private bGridAktiven As Boolean = False ' vo forma
    Public bGledajStavki As Boolean = False ' vo forma

    Private GreskaProv As New ErrorProvider
    Private lblOrgEd As New Label
    Private lbltxtOrgEd As New Label
    Private lblOper As New Label
    Private lbltxtOper As New Label
    Private lblGenPopust As New Label  ' vo forma
    Private WithEvents txtGenPopust As New NumTextBox ' vo forma
    Private WithEvents btnPustiPopust As New Button ' vo forma
    Private WithEvents btnKorVoSka As New Button ' vo forma

    Private grboxOsn As New GroupBox
    Private grpKorisnik As New GroupBox
    Private lblKorisnik As New Label
    Private lblOpis As New Label
    Private WithEvents txtOpis As New OpstTextBox ' vo forma
    Private lblSifKor As New Label
    Private lblImeKor As New Label
    Private WithEvents txtSifKor As New TugaSifra("KartKor", 8, lblImeKor, Nothing, True)
    Private txtImeArt As New OpstTextBox ' vo forma
    Private txtEdMera As New OpstTextBox ' vo forma
    Private WithEvents txtSifArt As New BrzaArtGridSifra("KatArt", txtImeArt, Nothing)
    Private WithEvents txtKolic As New NumTextBox
    Private WithEvents txtCena As New NumTextBox ' vo forma
    Private WithEvents txtPOsn As New NumTextBox
    Private WithEvents txtROnly As New NumTextBox 'vo forma
    Private WithEvents txtVredn As New NumTextBox
    Private WithEvents txtPTar As New OpstTextBox
    Private WithEvents txtSerBr As New OpstTextBox
    Private WithEvents txtNarVrska As New OpstTextBox
    Private lblImeBoja As New OpstTextBox ' vo forma
    Private lblImeVel As New OpstTextBox ' vo forma
    Private WithEvents txtSifBoja As New TugaSifra("Boja", 4, lblImeBoja, Nothing)
    Private WithEvents txtSifVel As New TugaSifra("Velicina", 4, lblImeVel, Nothing)
    Private WithEvents txtPopust As New NumTextBox
    Private grboxDodStavki As New GroupBox ' vo forma
    Private WithEvents cmdOdProfra As New Button  'vo forma
    Private lblpTekSost As New Label
    Private lblTekSost As New Label
    Private lblpSuma As New Label
    Private lblSuma As New Label
    Private pnlStavki As New Panel   '  vo forma
    ''' <summary>
    ''' Payment methods loaded once in DrugoLoad; passed to the payment dialog and searched by
    ''' SrediPlkProm for the Fisc_Nacin of the chosen method.
    ''' </summary>
    Private SiteNaciniPlak() As BazaNacPlak
    ''' <summary>
    ''' Any value other than "D" makes OdiVoNovRed lock each filled row once the cursor leaves it.
    ''' </summary>
    Private SlobIzmStavka As String = "D"
    ''' <summary>
    ''' When "D", leaving a row whose quantity exceeds the shown stock gives a warning only;
    ''' DrugoLoad turns an empty setting into "D".
    ''' </summary>
    Private bRKPreduprNegZal As String = TekParam.ZemiStr("RKPreduprNegZal")
    ''' <summary>
    ''' When "D", OtvoriLista widens the grid by 140 and gives the vredn column 100 pixels;
    ''' otherwise that column has width 0.
    ''' </summary>
    Private bImaKolVredn As String = "D"
    Private bDaliOruzje As String = TekParam.ZemiStr("DaliOruzje")
    Private bFullScreenMode As Boolean = False
    Private bDaliFullScreen As Boolean = False
    Private DaliDivizii As String = TekParam.ZemiStr("dalidivizii").Trim
    Private bPrevzNarVoKasa As String = TekParam.ZemiStr("PrevzNarVoKasa").Trim
    Private TipNarBO As String = TekParam.ZemiStr("TipNarBO").Trim

    ''' <summary>
    ''' Filled in DrugoLoad from usl_ceni_fix_map; a non-blank map sets UslCeniFixIma, which routes
    ''' price lookups in NajdiDodPolinja through UnvUslKomerc.NajdiUslCena and is also handed to
    ''' txtSifArt.
    ''' </summary>
    Private UslCeniFixMap As String
    Private UslCeniFixIma As Boolean


    ''' <summary>
    ''' Set when items are taken over from an order in CistoPrevOdProfra and written to
    ''' MojPromet.RealOper and RealNacinZatv in DrugoProveriAkc; OdPocetok clears both.
    ''' </summary>
    Private wRealOper As String = ""
    Private wNacZatv As String = ""
    Private bSifKor As String = ""

    Private lblSifra_Kup As New Label
    Private lblImeKup As New Label
    Private WithEvents txtSifra_Kup As New TugaSifra("Komint", 6, lblImeKup, Nothing) 'vo forma

    Private PrikLblZal As String = TekParam.ZemiStr("MaskProd_PrikZal").Trim
    Private ZatvMaskPoslVnes As String = TekParam.ZemiStr("MaskProdZatvoriPotv").Trim

    ''' <summary>
    ''' Cleared by DrugoProveriAkc when the payment step's fiscal mode is "H" or "X";
    ''' PecatiTekObjekt then skips the fiscal receipt only when Zemi.FiscPrn is "B". OdPocetok sets
    ''' it back to True.
    ''' </summary>
    Private ZaFiskalen As Boolean = True

    Private WithEvents lstStavki As NasLstEd ' vo forma
    Public WithEvents MojPromet As BazaDokr

    ''' <summary>
    ''' The caller's maximum discount is kept twice so each new sale can restore it; wDaliFullScreen
    ''' turns on full-screen layout only when it equals "D".
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaDokr, ByVal AktMoznost As String, ByVal wTekOper As String, _
    ByVal wImeOper As String, ByVal wMaxPopust As Decimal, ByVal wDaliFullScreen As String)
        MyBase.New(LokObj, AktMoznost, "RK")

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MojPromet = LokObj
        bTekOperator = wTekOper
        bTekOperatorIme = wImeOper
        bTekMaxPopust = wMaxPopust
        bOrigMaxPopust = wMaxPopust
        If wDaliFullScreen = "D" Then bDaliFullScreen = True

        If TekParam.DaliPelveLin = "D" Then SirinaForma += 100
    End Sub
    ''' <summary>
    ''' Builds the header group, the total label, the customer box and the item grid, then places
    ''' them; in full-screen mode the header, grid and stock labels shift right by half the screen
    ''' width left after 790 pixels, e.g. (1920 − 790) / 2 = 565.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim SirinaEkran As Integer
        SirinaEkran = SirinaForma
        If bDaliFullScreen Then VisinaGrid = Screen.PrimaryScreen.Bounds.Height - 350

        Dim myToolTip As New ToolTip()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-promet", VisinaForma, TekProm.fontTekNum, 9, SirinaEkran)


        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPole("prazen", 1, lblOrgEd, lbltxtOrgEd)

        ' With DaliOruzje "D" the operator field goes to the right, and the customer field
        ' txtSifKor is added only when KorVoDokr is "P" or "2".
        If bDaliOruzje = "D" Then
            DodPoleDesno("prazen", 1, lblOper, lbltxtOper)

            lblOper.Left -= 110
            lbltxtOper.Left -= 110
            lbltxtOper.Width -= 50
            If TekParam.KorVoDokr = "P" OrElse TekParam.KorVoDokr = "2" Then
                DodPoleOpis("p-korisnik", 7, lblSifKor, txtSifKor, lblImeKor, 10)
            End If

        Else
            DodPole("prazen", 5, lblOper, lbltxtOper)

        End If

        DodPoleOpis("komint", 6, lblSifra_Kup, txtSifra_Kup, lblImeKup, 10)
        DodPole("m-opis", 20, lblOpis, txtOpis)
        DodBtnPustiPopust(grboxOsn)
        DodBtnKorVoSka(grboxOsn)
        ZavrsiGroup(500)

        ' Starts the free-text box in its collapsed position.
        SlobTekstLok(False)
        If bDaliFullScreen Then

            grboxOsn.Left += ObjVoInt((Screen.PrimaryScreen.Bounds.Width - 790) / 2)

            grboxOsn.Top += 40

            lblIznosSmetka.Location = New Point(grboxOsn.Left + grboxOsn.Width + 40, 55)
            lblIznosSmetka.AutoSize = True
            lblIznosSmetka.Font = New Font(TekProm.fontTekNum, 50)

            lblpTekSost.Left += ObjVoInt((Screen.PrimaryScreen.Bounds.Width - 790) / 2)
            lblTekSost.Left += ObjVoInt((Screen.PrimaryScreen.Bounds.Width - 790) / 2)
        Else
            lblIznosSmetka.Location = New Point(550, 25)
            lblIznosSmetka.AutoSize = True
            lblIznosSmetka.Font = New Font(TekProm.fontTekNum, 30)

        End If
        Me.Controls.Add(lblIznosSmetka)


        ' The customer box sits 220 pixels right of the total label and at the header's top; both
        ' are realigned again at the end of this method.
        grpKorisnik = New GroupBox
        grpKorisnik.Location = New Point(lblIznosSmetka.Left + 220, grboxOsn.Top)
        grpKorisnik.Size = New Size(280, 80)
        Me.Controls.Add(grpKorisnik)

        lblKorisnik.Location = New Point(0, 0)
        lblKorisnik.Font = New Font(TekProm.fontTek, 10)
        grpKorisnik.Controls.Add(lblKorisnik)
        lblKorisnik.Dock = DockStyle.Fill


        OtvoriLista(pnlStavki)
        Me.Controls.Add(pnlStavki)

        ' The stock label is placed 5 pixels under the grid panel, so it has to come after
        ' OtvoriLista, which sizes and positions the panel.
        DodPoleMe("m-zaliha", 9, lblpTekSost, lblTekSost)
        lblpTekSost.Top = pnlStavki.Top + pnlStavki.Height + 5
        lblTekSost.Top = pnlStavki.Top + pnlStavki.Height + 5
        lblTekSost.Font = New Font(TekProm.fontTekLat, 11)

        If bDaliFullScreen Then
            lblpTekSost.Left += ObjVoInt((Screen.PrimaryScreen.Bounds.Width - 790) / 2)
            lblTekSost.Left += ObjVoInt((Screen.PrimaryScreen.Bounds.Width - 790) / 2)
        End If

        ' The take-over button exists only when PrevzNarVoKasa is "D"; F7 in a grid editor still
        ' calls its click handler either way.
        If bPrevzNarVoKasa = "D" Then
            With cmdOdProfra
                Controls.Add(cmdOdProfra)
                .Location = New Point(850, 50)
                .Size = New Size(120, 35)
                .Text = resTek.GetStrRob("cmd-od-profra")
                .TabStop = False
                .BackColor = Color.FromArgb(189, 189, 214)
                .FlatStyle = FlatStyle.Popup
                .TextAlign = ContentAlignment.MiddleCenter
                cmdOdProfra.BringToFront()
            End With
        End If

        ' grpKorisnik is realigned after the header moves up so both keep the same top.
        grboxOsn.Top -= 13

        grpKorisnik.Top = grboxOsn.Top

        ' Runs after the grid exists; bCenaFormat and bKolicFormat are passed only in
        ' PostaviNumParam, and later formatting of prices and quantities uses them.
        PostaviNumParam()
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        ' 650 − 160 = 490 pixels.
        Return VisinaForma - 160
    End Function

    ''' <summary>
    ''' Creates the NasLstEd grid and its column editors inside VoPanel. The column order fixed here
    ''' is also the positional order of the string arrays that DodeliPrometStavki and
    ''' CistoPrevOdProfra pass to DodajRedica, so adding or moving a column means changing those
    ''' arrays too.
    ''' </summary>
    Private Sub OtvoriLista(ByVal VoPanel As Panel)
        Dim GrupaOper As String
        Dim fontGrid As Integer = 14
        Dim fontLstKont As New Font(TekProm.fontTek, fontGrid)
        Dim fontLst As New Font(TekProm.fontTek, fontGrid)
        Dim fontLstNum As New Font(TekProm.fontTekNum, fontGrid)
        Dim DozvoliVnesCena As Boolean = True

        ' If the operator cannot be loaded, GrupaOper stays Nothing, which never equals a
        ' non-blank group setting, so price entry stays locked.
        With New BazaOperatori
            If .Podigni(bTekOperator, PodigniOpcii.Postoecki, New Greski) Then
                GrupaOper = .Sifra_GrOper
            End If

            ' Only operators in the group named by GrOper_VlezCena_Prod can edit the price column:
            ' DozvoliVnesCena goes to the column as its skip flag, so an empty setting keeps the
            ' price read-only for everyone.
            If bGrOper_VleziCena_Prod.Trim <> "" Then
                If bGrOper_VleziCena_Prod = GrupaOper Then
                    DozvoliVnesCena = False
                End If
            End If
        End With


        txtSifArt.VoForma = Me
        txtSifArt.Font = fontLstNum
        txtImeArt.Font = fontLst
        txtEdMera.Font = fontLst
        txtKolic.Font = fontLstNum
        txtCena.Font = fontLstNum
        txtPopust.Font = fontLstNum
        txtVredn.Font = fontLstNum
        txtSerBr.Font = fontLstNum
        txtNarVrska.Font = fontLstNum
        txtSifBoja.Font = fontLstNum
        lblImeBoja.Font = fontLst
        txtSifVel.Font = fontLstNum
        lblImeVel.Font = fontLstNum


        SrediDesnoMeni()

        If TekParam.P_KirLatImeArt = "L" Then txtImeArt.Font = New Font(TekProm.fontTekNum, txtImeArt.Font.Size)

        If bDaliFullScreen Then
            Dim DesnaMarg As Double = (Screen.PrimaryScreen.Bounds.Width - 790) / 2
            VoPanel.Location = New Point(ObjVoInt(DesnaMarg), 175)

        Else
            VoPanel.Location = New Point(0, 125)
        End If

        ' Grid width: 790 base, +90 with DaliPelveLin, +140 with the vredn column, +100; e.g.
        ' without DaliPelveLin and with vredn, 790 + 140 + 100 = 1030, and the panel is 40 wider
        ' at 1070.
        Dim SirVkupno As Integer = 790
        If TekParam.DaliPelveLin = "D" Then SirVkupno += 90
        Dim PomVredn As Integer = 0
        If bImaKolVredn = "D" Then
            SirVkupno += 140
            PomVredn = 100
        End If

        SirVkupno += 100
        VoPanel.Size = New Size(SirVkupno + 40, VisinaGrid + 5)


        lstStavki = New NasLstEd(resTek.GetString("meni-art"), 0, 0, SirVkupno, VisinaGrid, Nothing, True, fontLstKont, fontLst)
        lstStavki.MozeBrisenjeRed = True

        With lstStavki

            .PocniCrtanje()

            .SpecFontKoloni = True

            ' The code column widens with UnvPosebniMaski.ArtSirProd: above 10 gives 170, 8 to 10
            ' gives 120, anything lower 80.
            Dim PrvaSir As Integer
            If UnvPosebniMaski.ArtSirProd > 10 Then
                PrvaSir = 170

            ElseIf UnvPosebniMaski.ArtSirProd > 7 Then
                PrvaSir = 120
            Else
                PrvaSir = 80
            End If

            .DodajKolona("sifart", resMat.GetStrRob("mt-sifra_art"), txtSifArt, PrvaSir, False, AddressOf txtSifArt_Izlez)
            .DodajKolona("imeart", resMat.GetStrRob("mt-imeart"), txtImeArt, 350, True, Nothing)
            .DodajKolona("edmera", resMat.GetStrRob("mt-edmera"), txtEdMera, 70, True, Nothing)
            Dim bPrikVelBoja As Boolean = False
            If TekParam.DaliPelveLin = "D" Then bPrikVelBoja = True

            ' Without DaliPelveLin the four boja and vel columns get width 0 and are skipped; with
            ' it they are 55, 75, 55 and 40 wide and the two code columns take input.
            .DodajKolona("boja", resMat.GetStrRob("boja"), txtSifBoja, ObjVoInt(IIf(bPrikVelBoja, 55, 0)), Not bPrikVelBoja, Nothing)
            .DodajKolona("imeboja", resMat.GetStrRob("m-ime"), lblImeBoja, ObjVoInt(IIf(bPrikVelBoja, 75, 0)), True, Nothing)
            .DodajKolona("vel", resMat.GetStrRob("m-velicina"), txtSifVel, ObjVoInt(IIf(bPrikVelBoja, 55, 0)), Not bPrikVelBoja, Nothing)
            .DodajKolona("imevel", resMat.GetStrRob("m-ime"), lblImeVel, ObjVoInt(IIf(bPrikVelBoja, 40, 0)), True, Nothing)

            .DodajKolona("kolic", resMat.GetStrRob("mt-kolic"), txtKolic, 80, False, AddressOf txtKolic_Izlez)
            ' The last argument of each column is the exit check run when its editor is left; the
            ' checks for kolic, cena and popust recompute the row value.
            .DodajKolona("cena", resMat.GetStrRob("mt-cena"), txtCena, 100, DozvoliVnesCena, AddressOf txtCena_Izlez)
            .DodajKolona("popust", resMat.GetStrRob("mt-popust"), txtPopust, 80, True, AddressOf txtPopust_Izlez)
            ' posn, ronly, ptar and narv have width 0; they hold values that NajdiDodPolinja and
            ' ProveriStavki write and read back, such as the ronly marker of taken-over rows.
            .DodajKolona("posn", "", txtPOsn, 0, True, Nothing)
            .DodajKolona("ronly", "", txtROnly, 0, True, Nothing)
            .DodajKolona("vredn", resMat.GetStrRob("mt-vredn"), txtVredn, PomVredn, True, Nothing)
            .DodajKolona("ptar", "", txtPTar, 0, True, Nothing)
            ' serbr takes input at 100 pixels without DaliPelveLin and is skipped at 10 pixels
            ' with it.
            .DodajKolona("serbr", resMat.GetStrRob("mt-serbr"), txtSerBr, ObjVoInt(IIf(bPrikVelBoja, 10, 100)), bPrikVelBoja, Nothing)
            .DodajKolona("narv", "narvrska", txtNarVrska, 0, True, Nothing)

            .DodajRedica()

            .ZavrsiCrtanje()

            ' OdiVoNovRed runs when the cursor leaves a row and can refuse the move by returning
            ' False.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)

            DodajHandleriGlavni()


            .Pocni()


        End With


        VoPanel.Controls.AddRange(New Control() {lstStavki, txtSifArt, txtImeArt, txtEdMera, _
        txtSifBoja, lblImeBoja, txtSifVel, lblImeVel, _
         txtKolic, txtCena, txtPopust, txtVredn, txtSerBr, txtNarVrska})
        NacrtajDodStavki(VoPanel)
    End Sub

    ''' <summary>
    ''' One context menu is shared by four editors; its only item calls PrikSiteOeZaliha for the
    ''' code in txtSifArt.
    ''' </summary>
    Private Sub SrediDesnoMeni()

        With DesnoMeni.MenuItems
            .Add(New MenuItem("Zaliha po org.ed", AddressOf PrikSiteOeZaliha))
        End With
        txtSifArt.ContextMenu = DesnoMeni
        txtKolic.ContextMenu = DesnoMeni
        txtPopust.ContextMenu = DesnoMeni
        txtSerBr.ContextMenu = DesnoMeni
    End Sub
    Private Sub PostaviNumParam()
        Dim numTb As New NumTextBox

        ' A missing or non-positive price cap falls back to 100000 before it is applied to
        ' txtCena.
        If bMaxCena_MaskProd <= 0 Then bMaxCena_MaskProd = 100000

        txtCena.PostaviFormat(2, 5, bMaxCena_MaskProd, bCenaFormat)
        txtKolic.PostaviFormat(0, 3, 9999999, bKolicFormat)
        bSumaFormat = numTb.NajdiFormat(2, 2)
        bGranDanok = 12
    End Sub
    Private Sub NacrtajDodStavki(ByVal VoPanel As Panel)

    End Sub
    Private Sub PrikDodPolinja()

    End Sub
    ''' <summary>
    ''' Row value is kolic × cena × (1 − popust / 100), rounded to MojPromet.ZaokrStavkaDok
    ''' decimals; e.g. 3 × 19.99 with popust 10 gives 53.973, shown as 53.97 at 2 decimals.
    ''' </summary>
    Private Sub PrikVredn()

        txtVredn.Text = Math.Round(TxtVoDec(txtKolic.Text) * TxtVoDec(txtCena.Text) * (1 - TxtVoDec(txtPopust.Text) / 100), MojPromet.ZaokrStavkaDok).ToString
    End Sub

    ''' <summary>
    ''' The Enter handlers record through bGridAktiven whether focus is in the header (Pole_Enter)
    ''' or in the grid (Pole_Enter1); the KeyDown handlers give F9, F5 and F7 to the grid editors.
    ''' </summary>
    Private Sub DodajHandleriGlavni()
        'glavni kontroli
        AddHandler txtGenPopust.Enter, AddressOf Pole_Enter
        AddHandler txtSifra_Kup.Enter, AddressOf Pole_Enter
        AddHandler txtOpis.Enter, AddressOf Pole_Enter
        ' vo grid
        AddHandler txtSifArt.Enter, AddressOf Pole_Enter1
        AddHandler txtKolic.Enter, AddressOf Pole_Enter1
        AddHandler txtCena.Enter, AddressOf Pole_Enter1
        AddHandler txtPopust.Enter, AddressOf Pole_Enter1
        AddHandler txtSifBoja.Enter, AddressOf Pole_Enter1
        AddHandler txtSifVel.Enter, AddressOf Pole_Enter1

        AddHandler txtSifArt.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtKolic.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtCena.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPopust.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtSifBoja.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtSifVel.KeyDown, AddressOf Pole_KeyDown

    End Sub
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function
    ''' <summary>
    ''' Preview navigation is turned off while focus is in the grid.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub
    ''' <summary>
    ''' Row-leave check for the grid. A row with a blank code is emptied and always let go;
    ''' otherwise the row may be locked, a stock warning may be shown, and with DaliPelveLin a
    ''' missing boja or vel keeps the cursor in the row.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        'proverka zosto go napustva (pozitivni kol)
        If txtSifArt.Text.Trim = "" Then

            ' Clears every other cell so values left from an earlier code do not reach totals or
            ' ProveriStavki.
            lstStavki.Stavi("imeart", OdRed, "")
            lstStavki.Stavi("edmera", OdRed, "")
            lstStavki.Stavi("kolic", OdRed, "")
            lstStavki.Stavi("cena", OdRed, "")
            lstStavki.Stavi("popust", OdRed, "")
            lstStavki.Stavi("posn", OdRed, "")
            lstStavki.Stavi("vredn", OdRed, "")
            lstStavki.Stavi("ptar", OdRed, "")
            lstStavki.Stavi("serbr", OdRed, "")
            lstStavki.Stavi("narv", OdRed, "")

            lstStavki.Stavi("boja", OdRed, "")
            lstStavki.Stavi("imeboja", OdRed, "")
            lstStavki.Stavi("vel", OdRed, "")
            lstStavki.Stavi("imevel", OdRed, "")

            Return True
        End If

        ' toa sto go napustva, da go zabrana da go menuva 
        If SlobIzmStavka <> "D" Then lstStavki.ReadOnlyStavi(OdRed, True)

        ' Compares the stock label filled by NajdiDodPolinja with the entered quantity; e.g. stock
        ' 2 and quantity 5 shows nedovolna-zaliha, but the row is still accepted.
        If bRKPreduprNegZal = "D" Then
            If TxtVoDec(lblTekSost.Text) < TxtVoDec(txtKolic.Text) Then Msg.Kazi("nedovolna-zaliha")
        End If

        If TekParam.DaliPelveLin = "D" Then
            If txtSifArt.Text.Trim <> "" Then
                ' Returning False here blocks the row change and puts focus on the missing field.
                Dim tBoja As String = ObjVoStr(txtSifBoja.Text)
                Dim tVelicina As String = ObjVoStr(txtSifVel.Text)
                If tBoja.Trim = "" Then
                    Msg.Por("vnesi-boja")
                    txtSifBoja.Focus()
                    Return False
                End If
                If tVelicina.Trim = "" Then
                    Msg.Por("vnesi-golemina")
                    txtSifVel.Focus()
                    Return False
                End If
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Fills name, unit, posn, ptar and stock for a code and, where allowed, its price.
    ''' DrugArtiklPaZatoaForsiraj forces the looked-up price over the cell; otherwise a price is
    ''' written only when the cena cell is 0, so a hand-entered or copied price survives revisiting
    ''' the row.
    ''' </summary>
    Private Sub NajdiDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean)
        wSifArt = wSifArt.Trim
        If wSifArt = "" Then Exit Sub

        Dim wImeArt As String
        Dim wEdMera As String
        Dim wKoef As Decimal
        Dim wTipkoef As String
        Dim wCena As Decimal
        Dim wProcOsn As Decimal = 18
        Dim wSifTar As String
        Dim wSifArtObj As String

        Dim wSost As Decimal

        '---za zaliha
        If lstStavki.Pole("ronly") = "1" Then
            wSost = UnvMater.NajdiZal(MojaOrgEd, wSifArt)
            lblTekSost.Text = wSost.ToString(bKolicFormat)
            Exit Sub
        End If


        Dim DodCena As Decimal

        ' When the code matches the one txtSifArt itself validated, the data it already loaded is
        ' reused with no further lookup.
        If wSifArt = txtSifArt.ProverenaSifra Then
            With txtSifArt
                wImeArt = .ImeArt
                wEdMera = .EdMera
                wSost = .Sostojba
                wCena = .Cena
                wProcOsn = .ProcOsn
                wSifTar = .SifTar
            End With
            If DrugArtiklPaZatoaForsiraj OrElse TxtVoDec(lstStavki.Pole("cena")) = 0 Then
                txtCena.Text = wCena.ToString(bCenaFormat)
                PrikVredn()

            End If

        ElseIf UslCeniFixIma Then

            ' With a fixed-price map, the price comes from UnvUslKomerc.NajdiUslCena for today's
            ' date instead of the article lookup.
            UnvUslKomerc.NajdiUslCena(True, 2, wSifArt, "", wCena, Date.Today, UslCeniFixMap, DodCena)
            If DrugArtiklPaZatoaForsiraj OrElse TxtVoDec(lstStavki.Pole("cena")) = 0 Then
                txtCena.Text = wCena.ToString(bCenaFormat)
                PrikVredn()
            End If
        Else

            If UnvMater.NajdiCeniITar(MojaOrgEd, wSifArt, wCena, wSifTar, wProcOsn, wImeArt, wEdMera, wTipkoef, wSost, wSifArtObj, wKoef) Then
                ' A price of type "N" is grossed up by wProcOsn percent and rounded to 2 decimals:
                ' 100 with 18 gives 118.00.
                If wTipkoef = "N" Then wCena = Math.Round(wCena * (1 + wProcOsn / 100), 2)
                If DrugArtiklPaZatoaForsiraj OrElse TxtVoDec(lstStavki.Pole("cena")) = 0 Then
                    txtCena.Text = wCena.ToString(bCenaFormat)
                    PrikVredn()
                End If
            Else
                ' artikl ne postoi
                wImeArt = ""
                ' Unknown codes blank the descriptive fields and show zero stock; the price cell
                ' is not touched.
                wEdMera = ""
                wSost = 0
                wCena = 0
                wProcOsn = 0
                wSifTar = ""
            End If
        End If

        lblTekSost.Text = wSost.ToString(bKolicFormat)
        txtImeArt.Text = wImeArt
        txtEdMera.Text = wEdMera
        txtPOsn.Text = wProcOsn.ToString
        txtPTar.Text = wSifTar
    End Sub

    ''' <summary>
    ''' Runs after the form loads: labels, the starting focus area, payment methods and the
    ''' fixed-price map are set up here, so the payment step in DrugoProveriAkc relies on what
    ''' PodigniNacPlak loaded.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        lblOrgEd.Text = resTek.GetString("m-oe") & ": " & MojaOrgEd
        lblOrgEd.AutoSize = True
        lblOper.Text = bTekOperator & ": " & bTekOperatorIme
        lblOper.AutoSize = True


        ' An empty RKPreduprNegZal setting is treated as "D", so the stock warning is on unless
        ' switched off explicitly.
        If bRKPreduprNegZal = "" Then bRKPreduprNegZal = "D"

        ForsirajNajlevo()

        ' With DaliOruzje "D" the form starts in the customer field with bGridAktiven False;
        ' otherwise it starts in the grid code cell.
        If bDaliOruzje = "D" Then
            ActiveControl = txtSifKor
            NazadStavki()
        Else
            ActiveControl = txtSifArt
            NapredStavki()

        End If
        txtSifArt.MozeReadOnly = False
        txtKolic.MozeReadOnly = False
        txtCena.MozeReadOnly = False
        txtPopust.MozeReadOnly = False

        SlobTekst.Font = New Font(TekProm.fontTekNum, 10)

        PodigniNacPlak()

        UslCeniFixMap = TekParam.ZemiStr("usl_ceni_fix_map")

        If UslCeniFixMap.Trim <> "" Then
            UslCeniFixIma = True
        Else
            UslCeniFixIma = False
        End If

        txtSifArt.UslCeniFixIma = UslCeniFixIma
        txtSifArt.UslCeniFixMap = UslCeniFixMap

        If PrikLblZal = "N" Then
            lblTekSost.Visible = False
        End If
        ' With MaskProdZatvoriPotv set to "D", Ednokraten is turned on.
        If ZatvMaskPoslVnes = "D" Then Ednokraten = True


    End Sub
    ''' <summary>
    ''' Resets for a new sale: MojPromet is cleared and pushed back into the controls, the take-over
    ''' fields are emptied, the discount cap is restored and the discount column closed again.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        ' Has to be True before MojPromet_DodeliOdObj runs, or DodeliPrometStavki would leave the
        ' previous sale's rows in the grid.
        bDozvoliDodeliOdObj = True

        MojPromet.Odnovo()
        MojPromet_DodeliOdObj()

        wNacZatv = ""
        wRealOper = ""

        bTekMaxPopust = bOrigMaxPopust
        AktDeaktPopust(False)

        If bDaliOruzje = "D" Then
            ActiveControl = txtSifKor
            NazadStavki()
        Else
            ActiveControl = txtSifArt
            NapredStavki()
        End If
        ZaFiskalen = True
    End Sub
    ''' <summary>
    ''' Copies the document header into the controls, clears the person details label and reloads
    ''' the grid.
    ''' </summary>
    Private Sub MojPromet_DodeliOdObj() Handles MojPromet.DodeliOdObj

        txtSifra_Kup.Text = MojPromet.Sifra_Kup
        txtOpis.Text = MojPromet.Opis

        bSifKor = MojPromet.Sifra_Kor


        lblKorisnik.Text = ""
        txtSifKor.Text = MojPromet.Sifra_Kor
        DodeliPrometStavki()

    End Sub
    ''' <summary>
    ''' Rebuilds the grid from MojPromet.Stavki, skipping entries with an empty code, then adds one
    ''' empty row and moves to it; e.g. three loaded items put the cursor on row 4. A Nothing array
    ''' loads nothing and still leaves the one empty row.
    ''' </summary>
    Private Sub DodeliPrometStavki()
        Dim Indx, CurrRow, VkStavki As Integer
        Dim Stavi() As String
        Dim tIznos As Decimal
        If Not bDozvoliDodeliOdObj Then Exit Sub
        If MojPromet.Stavki Is Nothing Then
            VkStavki = -1
        Else

            VkStavki = UBound(MojPromet.Stavki)
        End If


        CurrRow = 0

        lstStavki.PocniCrtanje()

        lstStavki.BrisiLista()


        With MojPromet
            For Indx = 0 To VkStavki
                With .Stavki(Indx)
                    If .STSifra_Art <> "" Then
                        ' Row value here is rounded to 2 decimals; PresmSuma and ProveriStavki
                        ' recompute from kolic, cena and popust and do not read the vredn cell
                        ' back.
                        tIznos = Math.Round(.STKolic * .STDokCena * (1 - .STUces / 100), 2)

                        ' Positions match the grid columns set in OtvoriLista; the ronly slot gets
                        ' "D", not the "1" that marks taken-over rows.
                        Stavi = New String() {.STSifra_Art, .STImeArt, .STSEdmera, .STSifBoja, .STimeBoja, .STSifVelic, .StImeVelic, _
                        .STKolic.ToString, .STDokCena.ToString, .STUces.ToString, .STPOsnPren.ToString, "D", tIznos.ToString, .STPTar, .STKontrSer}
                        lstStavki.DodajRedica(Stavi, True)
                        CurrRow += 1


                    End If

                End With


            Next

        End With
        lstStavki.DodajRedica()

        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()
        lstStavki.OdiNaRedicaKolona(CurrRow + 1, "sifart")


    End Sub
    ''' <summary>
    ''' Keeps MojPromet.TekstPosle in step with the free text; DrugoProveriAkc later sets it to an
    ''' empty string when it rebuilds the header.
    ''' </summary>
    Private Sub SlobTekst_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Validated
        MojPromet.TekstPosle = SlobTekst.Text
    End Sub
    ''' <summary>
    ''' Accept step. It totals the grid, checks division and lot fields, turns grid rows into
    ''' MojPromet.Stavki, asks for payment, picks the document code and checks the customer limit,
    ''' then clears MojPromet and refills its header for a new document before the serial-number and
    ''' stock checks. Values needed after MojPromet.Odnovo are read into locals first, because the
    ''' header is rebuilt from them.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim Sucess As Boolean = True

        Dim DokrAzMagStavr As String = ""
        Dim SifKup As String = MojPromet.Sifra_Kup '   bara od polje txtSifKup
        Dim SifKor As String = MojPromet.Sifra_Kor
        Dim Opis As String = MojPromet.Opis
        Dim wSuma As Decimal
        Dim SifDiv As String = ""
        Dim PlkProm() As BazaPromet.PlkPromStavki ' ja zima od prikalnite rutini
        Dim MagStavr() As BazaMagStavr.MagStavrStav
        Dim Stavi() As Stavr

        PrikSumi()

        ' With dalidivizii "D", every item has to share one division; SifDiv receives it for
        ' Sifra_Div.
        If DaliDivizii = "D" Then
            If Not IstaDivizija(SifDiv) Then Return False

        End If

        If TekParam.DaliPelveLin = "D" Then

            ' Returns without a message when a filled row lacks boja or vel.
            If Not ProveriImaPelveLin() Then Return False
        End If

        If Sucess Then
            Sucess = ProveriStavki()
            ' Stavi takes the array ProveriStavki just stored, even when that check failed, so it
            ' can be put back after Odnovo.
            Stavi = MojPromet.Stavki
            If TekParam.DaliPelveLin = "D" Then
                MagStavr = MojPromet.DokrMagStavr
                DokrAzMagStavr = MojPromet.DokrAzMagStavr
            End If
        End If

        ' Blocks DodeliPrometStavki so the grid keeps its rows while MojPromet is cleared and
        ' refilled below.
        bDozvoliDodeliOdObj = False

        ' The sign of wSuma carries return sales: ProveriStavki stores quantities as absolute
        ' values, so only this signed total tells SrediPlkProm and OdrSifDok that the sale is
        ' negative.
        wSuma = PresmSuma()

        Dim Result2 As String = "" ' DALI JE FISKAL ILI HOTEL ILI PRAZNO
        Dim sifnacuze As String
        If Sucess Then
            ' SifKup may be changed by the payment dialog; Result2 receives the Fisc_Nacin found
            ' in SiteNaciniPlak for the earliest payment row that yields a non-empty value.
            Sucess = SrediPlkProm(wSuma, SifKup, PlkProm, sifnacuze, Result2)
            If Result2 = "H" OrElse Result2 = "X" Then ZaFiskalen = False
        End If

        ' Document code depends on the total's sign and on either the first payment code or the
        ' fiscal mode; see OdrSifDok.
        Dim SifDok2 As String = OdrSifDok(wSuma, sifnacuze, Result2)

        ' For payment code 7 the customer chosen in the dialog is put on MojPromet only for the
        ' limit check and then restored, because ProveriLimitZaKomint reads MojPromet.Sifra_Kup.
        If sifnacuze = "7" Then
            Dim PrethKup As String = MojPromet.Sifra_Kup
            MojPromet.Sifra_Kup = SifKup
            Dim LimitOk As Boolean = ProveriLimitZaKomint(SifDok2)
            MojPromet.Sifra_Kup = PrethKup
            If Not LimitOk Then
                bDozvoliDodeliOdObj = True
                Return False
            End If
        End If

        ' The order take-over links and flag are saved before Odnovo and written back after it.
        Dim TrebaRealNar As Boolean = MojPromet.TrebaRealNar
        Dim RealOe As String = MojPromet.RealOe
        Dim RealDok As String = MojPromet.RealDok
        Dim RealBroj As String = MojPromet.RealBroj


        If Sucess Then
            With MojPromet

                .Odnovo()

                'Ovie ne gi setiram vo metodata Odnovo() zostot im ja postavuvam vrednosta
                .ForsNov = True
                .Sifra_oe = MojaOrgEd
                .Sifra_dok = SifDok2


                .Broj_dok = .SledenBroj
                .Sifra_prim = ""
                .Imadodatna = ""
                .Sifra_Kup = SifKup
                .Broj_nal = 0
                .Identif_Br = ""
                .Ispratnica = ""
                .Opis = Opis
                .Sifra_Obj = ""
                .Datum_dok = Date.Today
                .Sifra_Mest = ""
                .Uces = 0
                .Kasa = 0
                .KasaPoDDV = 0
                .Rok = 0
                .Sifra_Pat = ""
                .SerBr = ""
                ' Kto is derived from Sifra_dok, so it has to stay after Sifra_dok is assigned.
                .Kto = BazaTipDok.PrvoKonto(.Sifra_dok)
                .Kurs = 1
                .KojaVal = ""
                .Toc200 = 0
                .Marza = 0
                .Magvr = 0
                .MagVrDan = 0
                .Danok1 = 0
                .Danok2 = 0
                .Pdanok1 = 0
                .Pdanok2 = 0
                .PTrosok = 0
                .DanDokCena = "D"
                .DanMagCena = "D"
                .CenaIznos = ""
                .ProcMarza = 0
                .TekstPosle = ""
                ' For a sale with no customer code, TekstPred holds the person's name and address
                ' block; with a customer code it is empty.
                .TekstPred = SpoiDetaliZaKorisnik(.Sifra_Kup, SifKor)

                .Kod_Danok = ""
                .Sifra_Div = SifDiv
                .Stavki = Stavi
                .StavkiPlkProm = PlkProm ' ova treba da go zema od prikaznata forma
                ' Totals are recomputed only after Stavki and StavkiPlkProm are in place.
                .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")
                .Sifra_Oper = bTekOperator
                If TekParam.DaliPelveLin = "D" Then
                    .DokrAzMagStavr = DokrAzMagStavr
                    .DokrMagStavr = MagStavr
                End If
                .Sifra_Kor = SifKor
                .RegKasa = "D"
                .RealOe = RealOe
                .RealDok = RealDok
                .RealBroj = RealBroj
                .RealOper = wRealOper
                .RealNacinZatv = wNacZatv
                ' TrebaRealNar is only raised here, never cleared.
                If TrebaRealNar Then .TrebaRealNar = True

            End With
        End If
        ' Raised again before the checks below, so a failure there does not leave later
        ' DodeliOdObj refreshes blocked.
        bDozvoliDodeliOdObj = True

        Dim StaSer() As BazaKatSerKlas.KatSerKlasStru = {}
        ' Serial numbers are checked and saved against the rebuilt MojPromet; StaSer receives the
        ' per-item serial entries that ProvNegZal walks.
        If Not SrvKatSerKlas.ProveriPoSeriskiBroevi(MojPromet, StaSer, MojPromet.Sifra_oe) Then Return False
        If Not SrvKatSerKlas.ZacuvajSeriskiBroevi(MojPromet, StaSer) Then Return False
        ' Stock per serial is checked only for documents whose VlIzl is not "V", with positive
        ' Znak, that are still new.
        If MojPromet.VlIzl <> "V" Then
            If MojPromet.Znak > 0 AndAlso MojPromet.SostObj = SostDataObj.DefiniranNov Then
                If Not ProvNegZal(StaSer) Then Return False
            End If

        End If

        Return Sucess
    End Function
    ''' <summary>
    ''' Customer limit check driven by komint_vednas_limit: "Z" or "S" refuses when the limit is
    ''' exceeded, "D" asks and refuses on No, and any other value skips the check; the document type
    ''' also needs ProvLimit "D" and the customer a positive LimitDolzi.
    ''' </summary>
    Private Function ProveriLimitZaKomint(ByVal wSifDok As String) As Boolean
        Dim Greska1 As Greski
        Dim wTipDok As New BazaTipDok

        Dim PrevKup As Decimal = 0

        wTipDok.Podigni(wSifDok, PodigniOpcii.Postoecki, Greska1)

        If bVednasLimit = "D" OrElse bVednasLimit = "Z" OrElse bVednasLimit = "S" Then

            If wTipDok.ProvLimit = "D" Then

                Dim wKomint As New BazaKomint
                If MojPromet.Sifra_Kup <> "" AndAlso wKomint.Podigni(MojPromet.Sifra_Kup, PodigniOpcii.Postoecki, Greska1) Then PrevKup = wKomint.LimitDolzi


                If MojPromet.Sifra_Kup <> "" AndAlso PrevKup > 0 Then

                    ' A LimitDolzi above 0 and below 101 is read as a count of open invoices; e.g.
                    ' limit 5 with 5 open invoices is already over.
                    If PrevKup > 0 AndAlso PrevKup < 101 Then
                        Dim BrOtvFak As Integer
                        UnvFin.BrOtvFakKup(MojPromet.Sifra_Kup, BrOtvFak)
                        If BrOtvFak >= PrevKup Then
                            If bVednasLimit = "Z" OrElse bVednasLimit = "S" Then

                                Msg.Por("nadminat-brotvf", "(otv.fakt.=" & BrOtvFak.ToString & ") Limit " & PrevKup.ToString)

                                Return False
                            Else
                                If Not Msg.Norrelor("nadminat-brotvf", "(limit=" & "(otv.fakt.=" & BrOtvFak.ToString & ") Limit " & PrevKup.ToString, DaNe.Ne, True) Then Return False
                            End If
                        End If

                    Else
                        ' A larger LimitDolzi is read as an amount: balance plus this document's
                        ' Toc200 minus the limit, with anything above 0.9 counted as over; e.g.
                        ' limit 5000, balance 4800 and Toc200 300 give 100.
                        Dim Razlika As Decimal
                        Dim Saldo1, Saldo2 As Decimal

                        UnvFin.SaldoKup(MojPromet.Sifra_Kup, False, Saldo1, Saldo2)
                        Razlika = Saldo1 + MojPromet.Toc200 - PrevKup

                        If Razlika > 0.9 Then
                            If bVednasLimit = "Z" OrElse bVednasLimit = "S" Then
                                Msg.Por("nadminat-limit", "(limit=" & PrevKup.ToString & ") za " & Razlika.ToString)
                                Return False
                            Else
                                If Not Msg.Norrelor("nadminat-limit", "(limit=" & PrevKup.ToString & ") za " & Razlika.ToString & " den", DaNe.Ne, True) Then Return False

                            End If

                        End If
                    End If
                End If

            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' For each serial entry with an article code, looks up stock for that serial in Sifra_oe and
    ''' refuses at zero or below; entries whose lookup fails are skipped. Any exception is shown and
    ''' refuses the save.
    ''' </summary>
    Private Function ProvNegZal(ByVal acStaSer() As BazaKatSerKlas.KatSerKlasStru) As Boolean
        Dim MagOe As String = ""
        Dim MagArtSif As String = ""
        Dim wKontrSer As String = ""
        Dim wZal As Decimal = 0
        Dim wi As Integer


        Try
            If MojPromet.Stavki Is Nothing Then Return True

            For wi = 0 To UBound(acStaSer)
                MagOe = MojPromet.Sifra_oe
                MagArtSif = acStaSer(wi).Sifra_Art
                wKontrSer = acStaSer(wi).KontrSer
                If MagArtSif = "" Then Continue For
                If Not UnvMater.NajdiZalihaSerBr(MagOe, MagArtSif, wKontrSer, wZal) Then Continue For
                If wZal <= 0 Then
                    Msg.Kazi("nedovolna-zaliha", " Art. " & MagArtSif & " ser.br. " & acStaSer(wi).KontrSerExt)
                    Return False
                End If


            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Chooses the document code from the sign of wSuma: for one specific KojaFirma the split is by
    ''' payment code 7, for any other by fiscal mode "F". E.g. fiscal "F" with a total of −50 gives
    ''' "3", non-fiscal with 120 gives "100"; a zero total counts as positive.
    ''' </summary>
    Private Function OdrSifDok(ByVal wSuma As Decimal, ByVal wSifNac As String, ByVal wFiscPromet As String) As String
        If TekParam.KojaFirma = "SOLROZO" Then

            If wSifNac = "7" Then

                If wSuma >= 0 Then Return "1"
                Return "3"
            Else

                If wSuma >= 0 Then Return "100"
                Return "101"
            End If
        Else

            If wFiscPromet = "F" Then

                If wSuma >= 0 Then Return "1"
                Return "3"
            Else

                If wSuma >= 0 Then Return "100"
                Return "101"
            End If

        End If
    End Function
    ''' <summary>
    ''' Turns filled grid rows into Stavr entries numbered 1, 2, 3 with no gaps for blank rows.
    ''' Quantities are stored as absolute values and counted by sign; rows of 3, 0 and −2 give one
    ''' positive and one negative, which is refused. With DaliPelveLin each row with boja or vel
    ''' also adds a lot record. The result replaces MojPromet.Stavki even when it then returns
    ''' False.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim brStavki As Integer = lstStavki.BrojNaRedici

        Dim Total As Integer = 0
        Dim TotalBoi As Integer = 0

        Dim RedBroj As Integer = -1
        Dim ResRedBroj As Integer = -1
        ' Declared with upper bound −1, so it stays empty until the first lot record.
        Dim MagStavr(ResRedBroj) As BazaMagStavr.MagStavrStav

        Dim RedBr As Integer = 0
        Dim arrStav() As Stavr = {}

        If brStavki > 0 Then
            Dim AkcRedBroj As Integer = 0

            ' Sized to the grid row count and trimmed to the filled rows after the loop; with no
            ' filled rows RedBroj stays −1 and the array ends empty.
            ReDim arrStav(brStavki)

            Dim SifArt As String
            For RedBr = 0 To brStavki - 1
                With lstStavki

                    ' Grid rows are 1-based while RedBr is 0-based, hence RedBr + 1.
                    SifArt = .Pole("sifart", RedBr + 1).Trim()
                    If SifArt <> "" Then

                        RedBroj += 1
                        AkcRedBroj += 1            ' mora zatoa sto nekoi mozda nema da kazat

                        With arrStav(RedBroj)
                            .STRBr = AkcRedBroj
                            .STVlIzl = "I"
                            .STSifra_Art = SifArt

                            .STPTar = lstStavki.Pole("ptar", RedBr + 1)
                            .STPOsn = TxtVoDec(lstStavki.Pole("posn", RedBr + 1))
                            .STPOsnPren = .STPOsn
                            .STDobav = ""
                            Dim pKolica As Decimal = TxtVoDec(lstStavki.Pole("kolic", RedBr + 1))
                            If pKolica > 0 Then Total += 1
                            If pKolica < 0 Then TotalBoi += 1
                            .STKolic = Math.Abs(pKolica)

                            .STDokCena = TxtVoDec(lstStavki.Pole("cena", RedBr + 1))
                            .STMagCena = .STDokCena
                            .STNabCena = 0
                            .STUces = TxtVoDec(lstStavki.Pole("popust", RedBr + 1))

                            .STDanDokCena = "D"
                            .STDanMagCena = "D"
                            .STCenaIznos = "N"
                            .STKod_Danok = "D"
                            .STTros = ""

                            .STImeMat = ""
                            .STEdMera = ""
                            .STKontrSer = lstStavki.Pole("serbr", RedBr + 1)
                            .STNarVrska = lstStavki.Pole("narv", RedBr + 1)

                            Dim LotBr, LotVel As String

                            If TekParam.DaliPelveLin = "D" Then

                                LotBr = lstStavki.Pole("boja", RedBr + 1)
                                LotVel = lstStavki.Pole("vel", RedBr + 1)
                                If LotBr <> "" OrElse LotVel <> "" Then
                                    ' The lot code is built by BazaMagStavr.GenerirajLot from the
                                    ' code, boja and vel and serves as both SpecOzn and LotBr;
                                    ' Lokacija stores the item's row number to link the two
                                    ' records.
                                    Dim NovLotBr As String = BazaMagStavr.GenerirajLot(SifArt, LotBr, LotVel)
                                    ResRedBroj += 1
                                    ReDim Preserve MagStavr(ResRedBroj)
                                    With MagStavr(ResRedBroj)
                                        .STRbr = ResRedBroj + 1
                                        .STVlIzl = "I"
                                        .Sifra_Art = SifArt

                                        .Kolic = Math.Abs(pKolica)
                                        .Paketi = 1

                                        .SpecOzn = NovLotBr

                                        .LotBr = NovLotBr
                                        .Lokacija = AkcRedBroj.ToString

                                        .SifraKatPak = "1"
                                        .SifraKatStatus = "1"
                                        .RokRed = ""
                                        .WHMSys = ""


                                    End With

                                End If
                            End If


                        End With
                    End If
                End With

            Next
            ReDim Preserve arrStav(RedBroj)

            If TekParam.DaliPelveLin = "D" Then
                MojPromet.DokrMagStavr = MagStavr
                ' DokrAzMagStavr becomes "D" only when at least one lot record was made.
                If ResRedBroj > -1 Then MojPromet.DokrAzMagStavr = "D"
            End If
        End If
        MojPromet.Stavki = arrStav
        MojPromet.NajdiSmestiZbirovi("D", "D", "")
        If Total > 0 AndAlso TotalBoi > 0 Then
            MsgBox("Na edna smetka ne moze da ima i pozitivni i negativni kolicini")
            txtSifArt.Focus()
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Opens the payment dialog for the absolute total, reads back its payment rows and possibly
    ''' changed customer code, and builds PlkPromStavki entries. An empty or cancelled result
    ''' returns False with no payments and focus back on the code cell.
    ''' </summary>
    Private Function SrediPlkProm(ByVal wSuma As Decimal, ByRef wSifKup As String, ByRef acPlkProm() As BazaPromet.PlkPromStavki, ByRef wSifNac As String, ByRef FiscPromet As String) As Boolean
        Dim otvoriPlakanje As New NorrelorNacKasaGrid("", Math.Abs(wSuma), SiteNaciniPlak, wSifKup)
        Dim Nac() As NacIznos
        Dim PlkPromTek() As BazaPromet.PlkPromStavki
        Dim i, j As Integer
        otvoriPlakanje.ShowDialog()
        Nac = otvoriPlakanje.SiteNacIznos
        wSifKup = otvoriPlakanje.Sifra_Kup
        otvoriPlakanje.Dispose()
        If Nac Is Nothing OrElse Nac.Length <= 0 Then ' ne kreira plakanje-plakanje ce go prasa kasaxxxx
            txtSifArt.Focus()
            acPlkProm = Nothing
            wSifNac = ""
            Return False
        End If

        ' For negative sales each amount is negated so payments carry the sale's sign: a −250 sale
        ' paid as 250 is stored as −250.
        If wSuma < 0 Then
            For j = 0 To UBound(Nac)
                Nac(j).IznosPlakanje = -Nac(j).IznosPlakanje
            Next
        End If

        bIznosInterenKredit = 0
        For j = 0 To UBound(Nac)
            ReDim Preserve PlkPromTek(j)
            With PlkPromTek(j)
                .STRBr = j + 1
                .STSifra_Nac = Nac(j).Sifra_Nac
                .STIznos = Nac(j).IznosPlakanje
                .STKamata = Nac(j).Kamata
                .STSifra_Kup = wSifKup
                .STBroj_Nac = ""
                .STOpis = ImeNaUserot

                ' wSifNac is the code of the first payment row, which DrugoProveriAkc uses for the
                ' limit check and the document code.
                If j = 0 Then wSifNac = .STSifra_Nac
                If FiscPromet = "" Then
                    For i = 0 To UBound(SiteNaciniPlak)
                        If .STSifra_Nac = SiteNaciniPlak(i).Sifra_Nac Then
                            FiscPromet = SiteNaciniPlak(i).Fisc_Nacin

                        End If
                    Next

                End If
                ' Payments marked for credit add up in bIznosInterenKredit, which was reset to 0
                ' just before this loop.
                If Nac(j).KreditDali = "D" Then bIznosInterenKredit += .STIznos
            End With
        Next
        acPlkProm = PlkPromTek
        Return True
    End Function

    ''' <summary>
    ''' F9 opens the discount column, F5 opens the person dialog, F7 runs the order take-over.
    ''' </summary>
    Private Sub Pole_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.F9 Then
            CistoPustiPopust()


        ElseIf e.KeyCode = Keys.F5 Then
            CistoKor()
        ElseIf e.KeyCode = Keys.F7 Then
            cmdOdProfra_Click(Nothing, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' After the code cell is left: loads article data, forcing the price when txtSifArt reports a
    ''' change, fills boja and vel from a scanned barcode, and turns a zero quantity into 1.
    ''' </summary>
    Private Function txtSifArt_Izlez() As Boolean
        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena)
        PrikDodPolinja()

        DajBojaGol_Od_BarKod()

        If TxtVoDec(txtKolic.Text) = 0 Then txtKolic.Text = "1"

        Return True

    End Function

    Private Function txtPopust_Izlez() As Boolean
        ' Values below 0, above 100 or above bTekMaxPopust become 0; e.g. with a cap of 15, an
        ' entry of 20 drops to 0. Articles whose RabatDali is "N" get 0 as well.
        Dim tPopust As Decimal = TxtVoDec(txtPopust.Text)
        If tPopust < 0 OrElse tPopust > 100 OrElse tPopust > bTekMaxPopust Then
            tPopust = 0
            txtPopust.Text = tPopust.ToString
        End If

        Dim greska As Greski
        If tPopust > 0 Then

            With New BazaArtikl
                If .Podigni(txtSifArt.Text, PodigniOpcii.Postoecki, greska) Then
                    If .RabatDali = "N" Then txtPopust.Text = "0"
                End If
            End With
        End If
        PrikVredn()

        Return True
    End Function
    ''' <summary>
    ''' On entering a row the editors reflect that row, so article data, stock and the total are
    ''' refreshed without forcing the price.
    ''' </summary>
    Private Sub lstStavki_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstStavki.VoNovaRedica
        NajdiDodPolinja(lstStavki.Pole("sifart"), False)
        PrikDodPolinja()
        PrikSumi()

    End Sub
    Private Sub PrikSumi()

        lblIznosSmetka.Text = PresmSuma.ToString

    End Sub
    ''' <summary>
    ''' Sums every grid row, each rounded to ZaokrStavkaDok, then rounds the total to ZaokrSumaDok,
    ''' so the total can differ slightly from rounding the raw sum once.
    ''' </summary>
    Private Function PresmSuma() As Decimal
        Dim BrStavki As Integer = lstStavki.BrojNaRedici
        Dim Rbr As Integer
        Dim Iznos As Decimal
        Dim Suma As Decimal = 0
        Dim ZaokrStavkaDok As Integer = MojPromet.ZaokrStavkaDok

        For Rbr = 1 To BrStavki
            IznosRed(Iznos, Rbr, ZaokrStavkaDok)

            Suma += Iznos
        Next

        Return Math.Round(Suma, MojPromet.ZaokrSumaDok)
    End Function
    Private Sub IznosRed(ByRef Iznos As Decimal, ByVal KojRed As Integer, ByVal wZaokrStavkaDok As Integer)
        Dim tKolic, tCena, tPopust As Decimal

        tKolic = TxtVoDec(lstStavki.Pole("kolic", KojRed))
        tCena = TxtVoDec(lstStavki.Pole("cena", KojRed))
        tPopust = TxtVoDec(lstStavki.Pole("popust", KojRed))

        Iznos = Math.Round((tKolic * tCena) * (1 - tPopust / 100), wZaokrStavkaDok)
    End Sub
    ''' <summary>
    ''' Prints after save. F3Fakt_Malopr sets the default invoice count, 0 becoming 2; a negative
    ''' value skips both the invoice and ispratnica prompts. Each form print is retried once on
    ''' ArithmeticException. For DaliFisc "V" or "D" the fiscal receipt goes through
    ''' IzvFiscGeneralen when FiscPrn is "B" or "D" and through IzvFiscPrn otherwise, skipped only
    ''' for "B" when ZaFiskalen is False.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        Application.DoEvents()


        Dim Cen1 As String
        Dim BrFaktI As Integer
        Dim BrIsp As Integer

        Cen1 = "X"


        With MojPromet


            BrFaktI = TekParam.ZemiInt("F3Fakt_Malopr")
            If BrFaktI = 0 Then BrFaktI = 2
            Dim SoObr As Boolean
            Dim wPitajZaFakt As String = "kolku-fakturi"
            If BrFaktI > -1 Then
                SoObr = Izbor.Opcii("pec-dokumenti", wPitajZaFakt, BrFaktI)
                ' Declining the prompt sets the invoice count to 0 so no invoice is printed.
                If Not SoObr Then BrFaktI = 0
            End If
            If BrFaktI > 0 Then
                Try
                    IzvMater.FakturaKalkulacija("P", .Sifra_oe, .Sifra_dok, .Broj_dok, "", TipObrazec.Faktura, False, DaNe.Ne, BrFaktI, KojaCena.Osnovna, KojaCena.Osnovna, Cen1, DaNe.Ne, DaNe.Da, DaNe.Ne)
                Catch ex As ArithmeticException
                    IzvMater.FakturaKalkulacija("P", .Sifra_oe, .Sifra_dok, .Broj_dok, "", TipObrazec.Faktura, False, DaNe.Ne, BrFaktI, KojaCena.Osnovna, KojaCena.Osnovna, Cen1, DaNe.Ne, DaNe.Da, DaNe.Ne)
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Information, "Greska pri pecatenje-izlez")

                End Try
            End If
            'Ispratnica 
            '1 - bez vrednost
            '2 - so vrednost


            Dim TipIsp As TipObrazec
            Dim SoVrednost As String
            If BrFaktI > -1 Then
                BrIsp = 0 'ostanuva ova da ja zema kolicinataod Izbor.Opcii

                SoVrednost = "N"

                SoObr = Izbor.Opcii("pec-dokumenti", "kolku-ispratnici", BrIsp, "vredn-da-ne", SoVrednost)
                System.Windows.Forms.Application.DoEvents()

                ' An answer starting with D, in either case, picks the form with values.
                If SoVrednost.ToUpper.StartsWith("D") Then
                    TipIsp = TipObrazec.IspratnicaSoVrednost
                Else
                    TipIsp = TipObrazec.IspratnicaBezVrednost
                End If

                Try
                    IzvMater.FakturaKalkulacija("P", .Sifra_oe, .Sifra_dok, .Broj_dok, "", TipIsp, False, DaNe.Ne, BrIsp, KojaCena.Osnovna, KojaCena.Osnovna, Cen1, DaNe.Ne, DaNe.Da, DaNe.Ne)
                Catch ex As ArithmeticException
                    IzvMater.FakturaKalkulacija("P", .Sifra_oe, .Sifra_dok, .Broj_dok, "", TipIsp, False, DaNe.Ne, BrIsp, KojaCena.Osnovna, KojaCena.Osnovna, Cen1, DaNe.Ne, DaNe.Da, DaNe.Ne)
                Catch ex As Exception
                    MsgBox("Greska pri pecatenje-izlez")

                End Try

            End If

        End With
        Try

            'ako se prasuva da pecati i na fiskalen printer

            If MojPromet.DaliFisc = "V" OrElse MojPromet.DaliFisc = "D" Then

                Dim Prasanje As DaNe = DaNe.Da
                If Zemi.FiscPrn <> "B" OrElse ZaFiskalen Then
                    If Zemi.FiscPrn = "B" OrElse Zemi.FiscPrn = "D" Then
                        IzvFiscGeneralen.FiscSmetka(MojPromet.Sifra_oe, MojPromet.Sifra_dok, MojPromet.Broj_dok, False)

                    Else
                        Dim BezPrasuvanje As Boolean = True
                        IzvFiscPrn.FiscSmetka(BezPrasuvanje, MojPromet.Sifra_oe, MojPromet.Sifra_dok, MojPromet.Broj_dok)

                    End If

                End If
            End If
        Catch ex As Exception
            MsgBox("Greska pri pecatenje na FISKALEN printer")
        End Try

    End Sub

    ''' <summary>
    ''' Alt+T expands or collapses the free-text box, F6 returns focus to the code cell, F7 shows
    ''' stock by unit.
    ''' </summary>
    Private Sub lstStavki_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.T And e.Alt Then
            If SlobTekstRasiren Then
                ToggleDefKontrola(False)
            Else
                OdiVoSlobTekst(Nothing, Nothing)
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.F6 And Not e.Alt Then
            ToggleDefKontrola(True)
            e.Handled = True
        ElseIf e.KeyCode = Keys.F7 AndAlso Not e.Alt Then
            PrikSiteOeZaliha(sender, Nothing)
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Leaves the grid only when bGledajStavki allows it and focus is in the grid.
    ''' </summary>
    Public Sub ProbajNazadStavki()
        If Not bGledajStavki Then Exit Sub 'nemoze da ode nazad
        If Not bGridAktiven Then Exit Sub
        NazadStavki()
    End Sub
    Private Sub NazadStavki()
        bGridAktiven = False


    End Sub
    Private Sub NapredStavki()
        bGridAktiven = True

    End Sub
    Private Sub SlobTekst_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SlobTekst.Enter
        SlobTekstLok(True)

    End Sub
    Private Sub SlobTekst_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SlobTekst.Leave
        SlobTekstLok(False)
    End Sub

    ''' <summary>
    ''' Expanded, the box is 765×205 over the area above the grid and in front; collapsed, it is
    ''' 170×70 near the top right and sent back. SlobTekstRasiren records which state is active for
    ''' Alt+T.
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
        ActiveControl = SlobTekst
    End Sub

    Private Sub ToggleDefKontrola(ByVal DaliToggle As Boolean)
        ActiveControl = txtSifArt

    End Sub

    ''' <summary>
    ''' A quantity change updates the row value and the total label.
    ''' </summary>
    Private Function txtKolic_Izlez() As Boolean
        PrikVredn()


        PrikSumi()
        Return True
    End Function
    Private Function txtCena_Izlez() As Boolean

        ' Rows without a code are skipped, so a price typed there does not touch the row value or
        ' total.
        If txtSifArt.Text.Trim = "" Then Return True

        PrikVredn()
        PrikSumi()

        Return True
    End Function

    ''' <summary>
    ''' Places a scanned code on the first empty code cell at or after the current row, moving past
    ''' a filled current row and adding rows at the end as needed. E.g. three filled rows with the
    ''' cursor on row 2: row 3 is filled, so row 4 is created and used.
    ''' </summary>
    Protected Overrides Sub BarKodProcitan(ByVal wBarKod As String)
        Dim BrStavki As Integer = lstStavki.BrojNaRedici
        Dim Rbr As Integer = lstStavki.TekovnaRedica
        Dim wKol As Decimal


        If Rbr < 1 Then Rbr = 1
        ' vo kontekst da ne go prebrila i da make tekovna so vo akc

        If txtSifArt.Text.Trim <> "" Then Rbr += 1

        Do While True
            If Rbr > BrStavki Then lstStavki.DodajRedica()
            If lstStavki.Pole("sifart", Rbr).Trim = "" Then
                lstStavki.OdiNaRedicaKolona(Rbr, "sifart")
                Exit Do
            Else
                Rbr += 1
            End If
        Loop
        wKol = 0
        txtSifArt.EveTiBarKod(wBarKod, wKol)
        DajBojaGol_Od_BarKod()
        ' A quantity carried by the barcode fills kolic and moves on to a new row; otherwise the
        ' cursor stays for manual quantity entry.
        If wKol > 0 Then
            txtKolic.Text = wKol.ToString(bKolicFormat)
            lstStavki.DodajRedica()
            lstStavki.OdiVoNarednaRedica()
        End If


    End Sub
    ''' <summary>
    ''' Loads payment method codes through the stored procedure rk_podigni_site_nacplak on cn; a
    ''' failure shows a message and leaves SiteNaciniPlak as it was.
    ''' </summary>
    Private Function PodigniNacPlak() As Boolean

        Dim PodigniCmd As New SqlCommand
        Dim site_nacini As New DataSet
        Try
            With PodigniCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "rk_podigni_site_nacplak"

                .Parameters.Clear()

                Dim pomadapter As New SqlDataAdapter
                pomadapter.SelectCommand = PodigniCmd

                pomadapter.Fill(site_nacini, .CommandText)
            End With
        Catch ex As Exception
            MessageBox.Show("Ne mozam da gi podignam nacinite na plakanje")
            Return False
        End Try
        Return NapolniNacPlak(site_nacini.Tables(0))
    End Function
    ''' <summary>
    ''' Keeps only codes that BazaNacPlak.Podigni can load, in table order; SiteNaciniPlak is
    ''' emptied first.
    ''' </summary>
    Private Function NapolniNacPlak(ByVal tblNacPlak As DataTable) As Boolean
        Dim Indx As Integer

        ReDim SiteNaciniPlak(-1)
        Dim BrNac As Integer = -1
        If tblNacPlak Is Nothing Then Return False
        Dim Vk As Integer = tblNacPlak.Rows.Count - 1
        Dim SifraNac As String
        Dim greska As Greski
        For Indx = 0 To Vk
            SifraNac = ObjVoStr(tblNacPlak.Rows(Indx).Item("Sifra_Nac"))
            Dim Nac As New BazaNacPlak
            If Nac.Podigni(SifraNac, PodigniOpcii.Postoecki, greska) Then
                BrNac += 1
                ReDim Preserve SiteNaciniPlak(BrNac)
                SiteNaciniPlak(BrNac) = Nac
            End If

        Next
    End Function

    ''' <summary>
    ''' A locked row is unlocked before deletion, so rows locked by OdiVoNovRed can still be
    ''' removed.
    ''' </summary>
    Private Sub lstStavki_StegnaDeleteRedica(ByVal KojaRedica As Integer) Handles lstStavki.StegnaDeleteRedica
        lstStavki.ReadOnlyStavi(KojaRedica, False)
        lstStavki.OsveziTekRedReadOnly()

        lstStavki.BrisiTekRedica()

    End Sub
    Private Sub DodBtnPustiPopust(ByVal VoContain As GroupBox)
        With btnPustiPopust
            .Location = New Point(400, 15)
            .Size = New Size(80, 40)
            .Text = resTek.GetString("akt-popust")
            ' ovde nema da ima pecat
            .TabStop = False
            .BringToFront()
        End With
        VoContain.Controls.Add(btnPustiPopust)


    End Sub
    Private Sub DodBtnKorVoSka(ByVal VoContain As GroupBox)
        ' AndAlso binds tighter than OrElse: the button appears for KorVoDokr "P" always, and for
        ' "2" only when DaliOruzje is not "D".
        If TekParam.KorVoDokr = "P" OrElse TekParam.KorVoDokr = "2" AndAlso bDaliOruzje <> "D" Then
            With btnKorVoSka
                .Location = New Point(300, 15)
                .Size = New Size(80, 40)
                .Text = resTek.GetString("fizicko-lice")
                .Text &= " (F5)"
                .TabStop = False
            End With

            VoContain.Controls.Add(btnKorVoSka)
        End If
    End Sub

    Private Sub btnPustiPopust_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPustiPopust.Click
        CistoPustiPopust()
    End Sub
    Private Sub CistoPustiPopust()
        AktDeaktPopust(True)

    End Sub
    ''' <summary>
    ''' Opening needs bTekMaxPopust above 0, and focus moves to the code cell first either way;
    ''' closing makes popust read-only with width 0.
    ''' </summary>
    Private Sub AktDeaktPopust(ByVal wAkt As Boolean)
        Dim wSir As Integer
        Dim wReadOnly As Boolean

        If wAkt Then
            Dim wAkt1 As Control = ActiveControl
            ActiveControl = txtSifArt
            If bTekMaxPopust <= 0 Then Exit Sub

        End If


        If wAkt Then
            wReadOnly = False
            wSir = 80
        Else
            wReadOnly = True
            wSir = 0

        End If
        lstStavki.PoleSetReadOnly("popust", wReadOnly)
        lstStavki.PoleSetSirina("popust", wSir)

    End Sub

    ''' <summary>
    ''' Needs a code in the current row; otherwise it only beeps.
    ''' </summary>
    Private Sub PrikSiteOeZaliha(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim SifArt, ImeArt As String

        SifArt = txtSifArt.Text.Trim
        If SifArt = "" Then
            Beep()
            Exit Sub
        End If

        ImeArt = txtImeArt.Text.Trim
        Dim PrikZalSiteOe As New PrikZalSiteOe(SifArt, ImeArt)
        PrikZalSiteOe.ShowDialog()
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        Dim tDefMeniLevo As String() = {"a-dnizv_maloprod", "-", "a-tekzal", "a-analmatdok", "h-MF7"}
        Return tDefMeniLevo
    End Function

    ''' <summary>
    ''' Every filled row has to return the same UnvMater.DivizArt; the first mismatch names both
    ''' codes and fails. The division is returned as text, or empty when no row was found or the
    ''' value is 0 or below.
    ''' </summary>
    Private Function IstaDivizija(ByRef wDivizOut As String) As Boolean
        ' vo wDivOUt go vrakja pronajdeniot broj
        Dim wSifArt As String
        Dim wSifArtPretn As String
        Dim wDiviz As Integer
        Dim wDivizPretn As Integer = -1
        Dim i As Integer
        With lstStavki
            For i = 1 To .BrojNaRedici
                wSifArt = .Pole("sifart", i).Trim
                If wSifArt = "" Then Continue For
                wDiviz = UnvMater.DivizArt(wSifArt)
                If wDivizPretn <> -1 AndAlso wDiviz <> wDivizPretn Then
                    MsgBox("Ima artikli od razlicni divizii, na primer " & wSifArtPretn & " i " & wSifArt)
                    Return False
                Else
                    wSifArtPretn = wSifArt
                    wDivizPretn = wDiviz
                End If
            Next
        End With
        If wDivizPretn <= 0 Then
            wDivizOut = ""
        Else
            wDivizOut = wDivizPretn.ToString
        End If
        Return True

    End Function

    ''' <summary>
    ''' Asks for unit, order type and number, defaulting the first two from prof_prevz_oe and
    ''' prof_prevz_dok; each has to read as an integer above 0.
    ''' </summary>
    Private Sub cmdOdProfra_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOdProfra.Click
        Dim wProfOe As String
        Dim wProfTipNar As String
        Dim wProfBroj As String
        wProfOe = TekParam.ZemiStr("prof_prevz_oe")
        wProfTipNar = TekParam.ZemiStr("prof_prevz_dok")


        Dim DaliNastan As Boolean = False
        If Not Izbor.Opcii("prevz-dok", _
                "OrgEd", wProfOe, "OrgEd", 3, _
                "tipdok", wProfTipNar, "TipNarac", 3, _
                "prevz-dok-broj", wProfBroj, 8) Then
            MsgBox("Ne izbra nisto")
            Exit Sub
        End If
        If TxtVoInt(wProfBroj) <= 0 OrElse TxtVoInt(wProfOe) <= 0 OrElse TxtVoInt(wProfTipNar) <= 0 Then
            MsgBox("Neispraven broj na naracka")
            Exit Sub
        End If
        CistoPrevOdProfra(wProfOe, wProfTipNar, wProfBroj)

    End Sub

    ''' <summary>
    ''' Replaces the current items with those of an existing order. KopirajOdDrugNar fills
    ''' MojPromet, the Real fields record the source for DrugoProveriAkc, and the grid is rebuilt
    ''' with "1" in ronly so NajdiDodPolinja keeps the copied prices.
    ''' </summary>
    Private Sub CistoPrevOdProfra(ByVal OdOrgEd As String, ByVal OdTipNar As String, ByVal OdBrojDok As String)

        Dim nar As New BazaNaracki
        Dim ImaKup As New BazaKomint

        Dim Greska1 As Greski

        If Not nar.Podigni(OdOrgEd, OdTipNar, OdBrojDok, PodigniOpcii.Postoecki, Greska1) Then
            MsgBox("Prof-ra/Naracka " & UnvFormat.OeDokBroj(OdOrgEd, OdTipNar, OdBrojDok) & " ne postoi")
            Exit Sub
        End If

        Dim FaktVoRef As Boolean = False
        Dim ZastLim1 As Boolean


        If TekParam.SistemNarNalozuv = "D" Then FaktVoRef = True

        Dim Akc1 As Boolean
        Akc1 = True
        ZastLim1 = False
        wNacZatv = nar.NacinZatv
        MojPromet.KopirajOdDrugNar(nar, True, True, True, False, False, False, False, True, Akc1, wNacZatv, ZastLim1, True, TipNarBO, "")
        MojPromet.RealOe = OdOrgEd
        MojPromet.RealDok = OdTipNar
        MojPromet.RealBroj = OdBrojDok


        MojPromet.Sifra_Kup = nar.Sifra_Kup

        wRealOper = nar.SifraOper

        txtSifra_Kup.Text = nar.Sifra_Kup
        Dim tSifKup As String = nar.Sifra_Kup
        If ImaKup.Podigni(tSifKup, PodigniOpcii.Postoecki, Greska1) Then lblImeKup.Text = ImaKup.ImeKup

        lstStavki.PocniCrtanje()

        lstStavki.BrisiLista()


        Dim VkStavki, CurrRow, Indx As Integer
        Dim dodStavr() As String

        With MojPromet
            If .Stavki Is Nothing Then
                VkStavki = -1
            Else
                VkStavki = .Stavki.GetUpperBound(0)
            End If


            For Indx = 0 To VkStavki
                With .Stavki(Indx)

                    ' Quantity and price use bKolicFormat and bCenaFormat; boja, vel and serbr are
                    ' blank and narv takes STNarVrska.
                    dodStavr = New String() {.STSifra_Art, .STImeArt, .STSEdmera, "", "", "", "", .STKolic.ToString(bKolicFormat), .STDokCena.ToString(bCenaFormat), _
                    .STUces.ToString, .STPOsn.ToString, "1", Math.Round(.STKolic * .STDokCena * (1 - .STUces / 100), MojPromet.ZaokrStavkaDok).ToString, _
                    .STPTar.ToString, "", Konv.ObjVoStr(.STNarVrska)}

                    lstStavki.DodajRedica(dodStavr)
                End With


            Next
        End With

        lstStavki.DodajRedica()

        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()

        PrikSumi()

        ActiveControl = txtSifArt
    End Sub



    ''' <summary>
    ''' Header edits are pushed into MojPromet on validation, which is where DrugoProveriAkc reads
    ''' them from.
    ''' </summary>
    Private Sub txtSifra_Kup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Kup.Validated
        MojPromet.Sifra_Kup = txtSifra_Kup.Text
    End Sub

    Private Sub btnKorVoSka_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnKorVoSka.Click
        CistoKor()

    End Sub
    ''' <summary>
    ''' The person dialog is used only when KorVoDokr is "P" or "2"; its chosen code is applied
    ''' through CistoSrediKor.
    ''' </summary>
    Private Sub CistoKor()

        If TekParam.KorVoDokr = "P" OrElse TekParam.KorVoDokr = "2" Then
            Dim Otvori As New NorrelorKojKor("a-qwe", MojPromet.Sifra_Kor)

            Otvori.ShowDialog()

            CistoSrediKor(Otvori.txtKor.Text)
        End If


    End Sub
    ''' <summary>
    ''' Builds the person detail block used for TekstPred and lblKorisnik; a non-empty customer
    ''' code, a blank person code or a failed load gives an empty string.
    ''' </summary>
    Public Shared Function SpoiDetaliZaKorisnik(ByVal wSifKup As String, ByVal wSifKor As String) As String
        If ObjVoStr(wSifKup) <> "" Then Return ""
        If ObjVoStr(wSifKor).Trim = "" Then Return ""

        Dim greska As Greski
        Dim wKartKor As New BazaKartKor

        If wKartKor.Podigni( _
        "1", wSifKor, PodigniOpcii.Postoecki, greska) Then
            Return SpoiGeneraliiKorisnik(wKartKor)

        End If


        Return ""

    End Function
    ''' <summary>
    ''' Four lines joined by CR LF: ImeKor, Adresa, Posta with SMesto, and trimmed LK.
    ''' </summary>
    Public Shared Function SpoiGeneraliiKorisnik(ByVal wMojKor As BazaKartKor) As String

        With wMojKor

            Return .ImeKor & vbCr & vbLf & _
            .Adresa & vbCr & vbLf & _
            .Posta & " " & .SMesto & vbCr & vbLf & _
            .LK.Trim


        End With
    End Function

    ''' <summary>
    ''' After printing, a positive credit amount from the payment step is packed with the person
    ''' code and items for the credit action.
    ''' </summary>
    Protected Overrides Sub DrugoSrabotiPoPec()
        If bIznosInterenKredit > 0 Then
            With bKreditDetStr
                .IznosZaKredit = bIznosInterenKredit
                .Sifra_Kor = MojPromet.Sifra_Kor
                .Stavki = MojPromet.Stavki
            End With
        End If

    End Sub
    ''' <summary>
    ''' Once the form is idle, that package opens the a-kredit action for the current unit.
    ''' </summary>
    Protected Overrides Sub DrugoSrabotiMirnaSost()
        If bIznosInterenKredit > 0 Then

            MeniAktSite.MeniAkt("a-kredit", "DirNal" & Zemi.MojaOrgEd, "N", "", Me, bKreditDetStr)

        End If

    End Sub

    Private Sub txtSifKor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifKor.Validated
        CistoSrediKor(txtSifKor.Text)

    End Sub
    ''' <summary>
    ''' Single path for the person code: stores it, writes MojPromet.Sifra_Kor and refreshes the
    ''' details label using the current customer code.
    ''' </summary>
    Private Sub CistoSrediKor(ByVal wSifKor As String)
        bSifKor = wSifKor
        MojPromet.Sifra_Kor = bSifKor
        lblKorisnik.Text = SpoiDetaliZaKorisnik(txtSifra_Kup.Text, bSifKor)
    End Sub

    Private Sub txtSifOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpis.Validated
        MojPromet.Opis = txtOpis.Text
    End Sub
    ''' <summary>
    ''' With DaliPelveLin, fills boja and vel from the values txtSifArt found for a barcode, only
    ''' where the cells are still empty.
    ''' </summary>
    Private Sub DajBojaGol_Od_BarKod()
        If TekParam.DaliPelveLin = "D" Then
            If txtSifBoja.Text = "" AndAlso txtSifArt.Sifra_Boja <> "" Then txtSifBoja.Text = txtSifArt.Sifra_Boja
            If txtSifVel.Text = "" AndAlso txtSifArt.Sifra_Gol <> "" Then txtSifVel.Text = txtSifArt.Sifra_Gol

        End If

    End Sub

    ''' <summary>
    ''' F4 opens PodgRabFisc as an MDI child of oForm.
    ''' </summary>
    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F4 Then
            Dim podFisc As New PodgRabFisc(AktMoznost)
            podFisc.MdiParent = oForm
            podFisc.Show()
        End If
    End Sub

    ''' <summary>
    ''' Returns False at the first filled row missing boja or vel; rows without a code are skipped.
    ''' </summary>
    Private Function ProveriImaPelveLin() As Boolean
        Dim brStavki As Integer = lstStavki.BrojNaRedici

        If brStavki > 0 Then

            Dim RedBr As Integer
            Dim SifArt As String
            Dim Lotb, LotV As String
            For RedBr = 0 To brStavki - 1
                SifArt = lstStavki.Pole("sifart", RedBr + 1).Trim()
                If SifArt = "" Then Continue For

                Lotb = lstStavki.Pole("boja", RedBr + 1)
                LotV = lstStavki.Pole("vel", RedBr + 1)
                If Lotb.Trim = "" OrElse LotV.Trim = "" Then
                    Return False
                End If

            Next


        End If
        Return True
    End Function
End Class
