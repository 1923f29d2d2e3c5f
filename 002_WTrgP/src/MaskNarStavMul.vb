' Builds and runs the line-item grid of a document form: a NasLstEd grid with its editor boxes, a
' summary panel and optional fixed-price panels, all attached to the MaskNarMul passed to New.
' Entering an article code or a row calls NajdiDodPolinja, which loads article data through stored
' procedures. The Presm* methods and PrikSumi then recompute selling price, price difference, unit
' tax, line total and document totals from the editors and the form's tax check boxes. Layout and
' editability follow PodTipNar and MojNar.VlIzl, set in OtvoriLista and again in NapredStavki.
' ZemiStavkiOdObj and ZacuvajStavkiVoObj move rows between the grid and a BazaNaracki.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient

''' <summary>
''' Holds no window of its own: the grid panel goes onto the form passed to New. The calculations
''' read that form's header state (txtSifra_oe, chkSoDanok, chkMagSoDanok, chkPlatenDDV, MojNar,
''' PodTipNar) each time they run, so changing a header check box changes the next recomputed
''' figures.
''' </summary>
Public Class MaskNarStavMul
    Private WithEvents txtTekProdC As NumTextBox
    Private WithEvents txtPakuv As NumTextBox
    ''' <summary>
    ''' Margin editor in the side panel. PrikDodPolinja fills it from the row's marza column,
    ''' txtMarza_Enter stores its starting value in bBeseProcMarza, and txtMarza_Validated
    ''' recomputes prices and stores a changed margin.
    ''' </summary>
    Private WithEvents txtMarza As New NumTextBox(HorizontalAlignment.Left)
    Private WithEvents txtPCena As NumTextBox
    Private WithEvents txtSrednaNabC As NumTextBox
    ''' <summary>
    ''' txtPloviSifraTar, txtPloviProcOsn, txtPloviMarza, txtPloviTekSost and txtPloviTekCena edit
    ''' the zero-width columns sifra_tar, procosn, marza, zaliha and tekcena. TekArtFaktorDanok
    ''' reads txtPloviProcOsn, so the tax factor given to txtCena follows the procosn value of the
    ''' row being edited.
    ''' </summary>
    Private WithEvents txtPloviTekSost As OpstTextBox
    Private WithEvents txtPloviTekCena As OpstTextBox
    Private WithEvents txtPrifPredlog As StrTextBox
    ''' <summary>
    ''' Owning form. It is declared WithEvents so LstEdFrm_KeyDown can handle its KeyDown, and
    ''' Privremeno sets KeyPreview so those keys arrive before the focused control sees them.
    ''' </summary>
    Private WithEvents bVoForma As MaskNarMul
    Private WithEvents txtTekNabC As NumTextBox
    Private WithEvents txtCarProc As NumTextBox
    Private WithEvents txtDokNabC As NumTextBox
    Private WithEvents txtEdMera As OpstTextBox
    Public WithEvents txtSifraArt As TugaSifra
    Private WithEvents txtFceCena1 As New NumTextBox
    Private WithEvents txtFceMarza1 As New NumTextBox
    Private WithEvents txtFceMarzaFak As New NumTextBox
    Private WithEvents txtRabat As NumTextBox
    Private WithEvents txtKolic As NumTextBox
    Private WithEvents txtFceCenaFak As New NumTextBox
    Private WithEvents txtPloviProcOsn As OpstTextBox
    ''' <summary>
    ''' One context menu shared by the article, name, unit, quantity, price, discount, selling price
    ''' and package editors. SrediDesnoMeni fills it, and most of its handlers read the article code
    ''' from txtSifraArt, i.e. the row being edited.
    ''' </summary>
    Private WithEvents DesnoMeni As New ContextMenu
    Private WithEvents txtStatus As OpstTextBox
    Private WithEvents txtFceMarza3 As New NumTextBox
    Private WithEvents txtKutijaBr As OpstTextBox
    Private WithEvents txtLokacija As OpstTextBox
    Private WithEvents MojList As NasLstEd
    ''' <summary>
    ''' Tax-rate threshold copied from MojNar.GranDanok in PostaviNumParam. IznosRed books a row's
    ''' tax as tariff 1 when its rate is above it and as tariff 2 otherwise.
    ''' </summary>
    Private bGranDanok As Integer
    Private WithEvents txtNarIdOdNar As OpstTextBox
    ''' <summary>
    ''' bGledajStavki enables the auto-expand in Pole_Enter. bAktiven is True while NapredStavki has
    ''' the grid expanded, and False after NazadStavki or when focus enters the fixed-price panel
    ''' (Fce_Enter). LstEdFrm_KeyDown uses bAktiven to choose between the grid and header meanings
    ''' of the function keys.
    ''' </summary>
    Public bGledajStavki As Boolean = False
    Public bAktiven As Boolean = False
    Private WithEvents txtFceCena3 As New NumTextBox
    Private WithEvents txtFceCena2 As New NumTextBox
    Private WithEvents txtFceMarza2 As New NumTextBox
    ''' <summary>
    ''' bFcePrikazan tracks whether pnlFce is shown. bFceAnaliza gates loading (FceNapolni),
    ''' recalculating (FcePresm) and saving (ZapisiFceAkoTreba) of fixed prices. NapredStavki sets
    ''' both from TekParam.CeniFixKolku and TekParam.FixCeProzor.
    ''' </summary>
    Private bFcePrikazan As Boolean = False
    Private bFceAnaliza As Boolean = False
    ''' <summary>
    ''' "D" or "N" flag for the tax basis that FcePresm converts the net purchase price to before
    ''' comparing it with fixed prices. StavkiInic sets it to "N" only when fixed prices exist and
    ''' TekParam.Cena1SoDanok is "N".
    ''' </summary>
    Private bFceSoDan As String
    Private WithEvents txtImeArt As OpstTextBox
    Private WithEvents txtPloviSifraTar As OpstTextBox
    Private WithEvents pnlFce As New Panel
    Private WithEvents txtPloviMarza As OpstTextBox
    ''' <summary>
    ''' Width of the package column. When bVoForma.PakuvMaska is "D", OtvoriLista adds it both to
    ''' the list width and to the pakuv column, so the other columns keep their room.
    ''' </summary>
    Private KonfSirPakuv As Integer = 43
    Private WithEvents txtPloviNabCena As OpstTextBox
    ''' <summary>
    ''' Set by NapredStavki for VlIzl "V" documents outside sub-types D, P and C when MojNar.OeGM is
    ''' "G" and TekParam.ProdCenaVlez is "N". While True, txtCena_Izlez and txtRabat_Izlez overwrite
    ''' pcena with NabCenaVoProdCena instead of the margin-based PresmProdCena.
    ''' </summary>
    Private bStaviNabCenaVoProd As Boolean = False
    Private WithEvents txtCena As NumTextBox
    Private WithEvents txtSifraTar As New OpstTextBox
    ''' <summary>
    ''' Set through PredvideniCeniStavi. VleziCena = "N" makes NapredStavki lock the cena column;
    ''' VleziCenaM is only stored.
    ''' </summary>
    Public VleziCena As String = ""
    Public VleziCenaM As String = ""
    Private resMat As ResN = ResNasi.ResMatDaj
    Private BojaNegRazl As Color = System.Drawing.Color.Red
    Private BojaPozRazl As Color = System.Drawing.Color.Gray
    ''' <summary>
    ''' Fixed prices as loaded by FceNapolni. ZapisiFceAkoTreba compares the panel boxes with these
    ''' four values and calls sp_PostaviCeni only when at least one differs.
    ''' </summary>
    Private bBeseDogCena As Decimal
    Private bBeseMalCena As Decimal
    Private bBeseGotCena As Decimal
    Private bBeseFakturna As Decimal
    ''' <summary>
    ''' Editor that had focus before a jump into the fixed-price panel; F11 and Pole_Enter set it.
    ''' VratiSeVoRedovnoPole returns focus there, or to txtCena when it is Nothing.
    ''' </summary>
    Private bBeseVoTxt As OpstTextBox = Nothing
    Private bTekFaktor As Decimal = 0
    Private bCenaFormat As String
    Private bPCenaFormat As String
    Private bKolicFormat As String
    Private bSumaFormat As String
    Private bPakuvFormat As String
    ''' <summary>
    ''' Decimal places for rounding: bZaokrPCena for computed selling prices, bZaokrStavkaDok for
    ''' each row amount in IznosRed, and the two document-level values for totals in PrikSumi.
    ''' PostaviNumParam copies them from TekParam and MojNar.
    ''' </summary>
    Private bZaokrPCena As Integer
    Private bZaokrSumaDok As Integer
    Private bZaokrSumaDokInterna As Integer
    Private bZaokrStavkaDok As Integer
    Private pnlDodPod As New GroupBox
    Private pnlStavki As New Panel
    Private pnlKoiCeni As New GroupBox
    Private lblpSifraTar As New Label
    Private lblpProcOsn As New Label
    Private lblProcOsn As New Label
    Private lblpMarza As New Label
    Private lblpTekSost As New Label
    Private lblTekSost As New Label
    Private lblpTekRez As New Label
    Private lblTekRez As New Label
    Private lblpTekCena As New Label
    Private lblTekCena As New Label
    Private lblpRazlCena As New Label
    Private lblRazlCena As New Label
    Private lblpDanEd As New Label
    Private lblDanEd As New Label
    Private lblpNabVr As New Label
    Private lblNabVr As New Label
    Private lblpMagVr As New Label
    Private lblMagVr As New Label
    Private lblpIznosStavka As New Label
    Private lblIznosStavka As New Label
    Private lblpIznosDanok As New Label
    Private lblIznosDanok As New Label
    Private lblpIznosTar1 As New Label
    Private lblIznosTar1 As New Label
    Private lblpIznosTar2 As New Label
    Private lblIznosTar2 As New Label
    Private lblCena1 As New Label
    Private lblCena2 As New Label
    Private lblCena3 As New Label
    Private lblCena0 As New Label
    Public btnCena1 As New RadioButton
    Public btnCena2 As New RadioButton
    Public btnCena3 As New RadioButton
    Public btnCena0 As New RadioButton
    Private lblFceCena As New Label
    Private lblFceMarza As New Label
    Private lblFceCenaNab As New Label
    Private lblFceCenaNabVredn As New Label
    Private lblFceCena1 As New Label
    Private lblFceCena2 As New Label
    Private lblFceCena3 As New Label
    Private lblFceCenaFak As New Label
    ''' <summary>
    ''' Margin and tariff code captured when txtMarza and txtSifraTar gain focus. Their Validated
    ''' handlers compare against them, so an unchanged value causes no stored-procedure call or
    ''' tariff lookup.
    ''' </summary>
    Private bBeseProcMarza As Decimal = 0
    Private bBeseSifraTar As String = ""
    ''' <summary>
    ''' Creates the editor boxes before StavkiInic because OtvoriLista registers them as grid
    ''' columns. txtSifraArt is created later inside OtvoriLista, since its constructor takes
    ''' txtImeArt.
    ''' </summary>
    Public Sub New(ByVal VoForma As MaskNarMul)
        txtImeArt = New OpstTextBox
        txtEdMera = New OpstTextBox

        txtKolic = New NumTextBox("+0")
        txtCena = New NumTextBox("+0")
        txtRabat = New NumTextBox("+0")
        txtPCena = New NumTextBox("+0")

        txtStatus = New OpstTextBox
        txtPakuv = New NumTextBox("+0")
        txtNarIdOdNar = New OpstTextBox
        txtLokacija = New OpstTextBox
        txtKutijaBr = New OpstTextBox

        txtCarProc = New NumTextBox("+0")
        txtSrednaNabC = New NumTextBox("+0")
        txtTekProdC = New NumTextBox("+0")

        txtPrifPredlog = New StrTextBox(1, "DN", True, Nothing)
        txtTekNabC = New NumTextBox("+0")
        txtDokNabC = New NumTextBox("+0")
        txtPloviSifraTar = New OpstTextBox
        txtPloviProcOsn = New OpstTextBox
        txtPloviMarza = New OpstTextBox
        txtPloviTekSost = New OpstTextBox
        txtPloviTekCena = New OpstTextBox

        txtPloviNabCena = New OpstTextBox

        ' bVoForma must be set before StavkiInic, because OtvoriLista and PostaviNumParam read
        ' PakuvMaska, PodTipNar, ImeCenaFakturna and MojNar from it.
        bVoForma = VoForma
        StavkiInic(VoForma)
    End Sub
    ''' <summary>
    ''' Builds the grid inside pnlStavki and attaches it to VoForma. NazadStavki runs first so
    ''' pnlStavki starts at its collapsed position and bAktiven is False. PostaviNumParam follows
    ''' OtvoriLista and fills bCenaFormat, bPCenaFormat, bKolicFormat and bPakuvFormat, which are
    ''' not assigned anywhere else in the class.
    ''' </summary>
    Public Sub StavkiInic(ByVal VoForma As Form)
        Call NazadStavki()

        Call OtvoriLista(pnlStavki)
        VoForma.Controls.Add(pnlStavki)

        Call PostaviNumParam()

        Call SrediDesnoMeni()

        ' Turns on KeyPreview so LstEdFrm_KeyDown sees function keys; focus then starts in the
        ' article code editor.
        Call Privremeno(VoForma)
        VoForma.ActiveControl = txtSifraArt

        bFceSoDan = "D"
        If TekParam.CeniFixKolku > 0 AndAlso TekParam.Cena1SoDanok = "N" Then
            bFceSoDan = "N"
        End If
    End Sub
    ''' <summary>
    ''' Creates the grid and the summary panel. Columns are registered with DodajKolona in a fixed
    ''' order of 23, from sifra_art to tekcena. ZemiStavkiOdObj and PrevzOdSpecIzv build row arrays
    ''' in that same order, so adding or moving a column here needs the same change there. A width
    ''' of 0 keeps a column out of view while it still carries its value.
    ''' </summary>
    Private Sub OtvoriLista(ByVal VoPanel As Panel)
        Dim KolSize As Int32 = 11
        Dim LstFont As System.Drawing.Font = New System.Drawing.Font(TekProm.fontTek, KolSize)
        Dim NumFont As System.Drawing.Font = New System.Drawing.Font(TekProm.fontTekNum, KolSize)
        Dim KolaFont As System.Drawing.Font = New System.Drawing.Font(TekProm.fontTek, KolSize)
        Dim LabFont As System.Drawing.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)

        ' The article code editor is tied to txtImeArt and given the owning form, so it has to be
        ' created after txtImeArt exists and after bVoForma is set.
        txtSifraArt = New TugaSifra("KatArt", 6, txtImeArt, Nothing)
        txtSifraArt.VoForma = bVoForma

        'pnlDodPod
        pnlDodPod.Location = New System.Drawing.Point(16, 233)
        pnlDodPod.Size = New System.Drawing.Size(590, 90)

        lblpSifraTar.Text = resMat.GetStrRob("md-sifra_tar")
        lblpSifraTar.Location = New System.Drawing.Point(4, 13)
        lblpSifraTar.Font = LabFont
        lblpSifraTar.AutoSize = True

        txtSifraTar.Location = New System.Drawing.Point(54, 12)
        txtSifraTar.Size = New System.Drawing.Size(30, 18)
        txtSifraTar.Font = LabFont

        lblpProcOsn.Text = resMat.GetStrRob("md-procosn")
        lblpProcOsn.Location = New System.Drawing.Point(104, 13)
        lblpProcOsn.Font = LabFont
        lblpProcOsn.AutoSize = True

        lblProcOsn.Location = New System.Drawing.Point(150, 12)
        lblProcOsn.Size = New System.Drawing.Size(30, 17)
        lblProcOsn.BorderStyle = BorderStyle.FixedSingle

        lblpMarza.Text = resMat.GetStrRob("md-marza")
        lblpMarza.Location = New System.Drawing.Point(197, 13)
        lblpMarza.Font = LabFont
        lblpMarza.AutoSize = True

        txtMarza.Location = New System.Drawing.Point(255, 12)
        txtMarza.Size = New System.Drawing.Size(40, 17)
        txtMarza.Font = LabFont

        lblpTekSost.Text = resMat.GetStrRob("md-teksost")
        lblpTekSost.Location = New System.Drawing.Point(315, 13)
        lblpTekSost.Font = LabFont
        lblpTekSost.AutoSize = True

        lblTekSost.Location = New System.Drawing.Point(363, 12)
        lblTekSost.Size = New System.Drawing.Size(80, 17)
        lblTekSost.BorderStyle = BorderStyle.FixedSingle
        lblTekSost.BackColor = Color.GreenYellow

        lblpTekRez.Text = resMat.GetStrRob("mt-rezsost")
        lblpTekRez.Location = New System.Drawing.Point(455, 13)
        lblpTekRez.Font = LabFont
        lblpTekRez.AutoSize = True

        lblTekRez.Location = New System.Drawing.Point(502, 12)
        lblTekRez.Size = New System.Drawing.Size(80, 17)
        lblTekRez.BorderStyle = BorderStyle.FixedSingle

        lblpRazlCena.Text = resMat.GetStrRob("md-razlcena")
        lblpRazlCena.Location = New System.Drawing.Point(199, 39)
        lblpRazlCena.Font = LabFont
        lblpRazlCena.AutoSize = True

        lblRazlCena.Location = New System.Drawing.Point(255, 38)
        lblRazlCena.Size = New System.Drawing.Size(40, 17)
        lblRazlCena.BorderStyle = BorderStyle.FixedSingle

        lblpDanEd.Text = resMat.GetStrRob("md-daned")
        lblpDanEd.Location = New System.Drawing.Point(100, 39)
        lblpDanEd.Font = LabFont
        lblpDanEd.AutoSize = True

        lblDanEd.Location = New System.Drawing.Point(150, 38)
        lblDanEd.Size = New System.Drawing.Size(47, 17)
        lblDanEd.BorderStyle = BorderStyle.FixedSingle

        lblpNabVr.Text = resMat.GetStrRob("md-nabvr")
        lblpNabVr.Location = New System.Drawing.Point(315, 39)
        lblpNabVr.Font = LabFont
        lblpNabVr.AutoSize = True

        lblNabVr.Location = New System.Drawing.Point(363, 38)
        lblNabVr.Size = New System.Drawing.Size(80, 17)
        lblNabVr.BorderStyle = BorderStyle.FixedSingle
        lblNabVr.BackColor = Color.Yellow

        lblpMagVr.Text = resMat.GetStrRob("md-magvr")
        lblpMagVr.Location = New System.Drawing.Point(455, 39)
        lblpMagVr.Font = LabFont
        lblpMagVr.AutoSize = True

        lblMagVr.Location = New System.Drawing.Point(502, 38)
        lblMagVr.Size = New System.Drawing.Size(80, 17)
        lblMagVr.BorderStyle = BorderStyle.FixedSingle

        lblpIznosStavka.Text = resMat.GetStrRob("md-iznos-stavka")
        lblpIznosStavka.Location = New System.Drawing.Point(4, 65)
        lblpIznosStavka.Font = LabFont
        lblpIznosStavka.AutoSize = True

        lblIznosStavka.Location = New System.Drawing.Point(54, 64)
        lblIznosStavka.Size = New System.Drawing.Size(65, 17)
        lblIznosStavka.BorderStyle = BorderStyle.FixedSingle

        lblpIznosDanok.Text = resMat.GetStrRob("md-iznos-danok")
        lblpIznosDanok.Location = New System.Drawing.Point(146, 65)
        lblpIznosDanok.Font = LabFont
        lblpIznosDanok.AutoSize = True

        lblIznosDanok.Location = New System.Drawing.Point(215, 64)
        lblIznosDanok.Size = New System.Drawing.Size(80, 17)
        lblIznosDanok.BorderStyle = BorderStyle.FixedSingle

        lblpIznosTar1.Text = resMat.GetStrRob("md-iznos-tar1")
        lblpIznosTar1.Location = New System.Drawing.Point(315, 65)
        lblpIznosTar1.Font = LabFont
        lblpIznosTar1.AutoSize = True

        lblIznosTar1.Location = New System.Drawing.Point(363, 64)
        lblIznosTar1.Size = New System.Drawing.Size(80, 17)
        lblIznosTar1.BorderStyle = BorderStyle.FixedSingle

        lblpIznosTar2.Text = resMat.GetStrRob("md-iznos-tar2")
        lblpIznosTar2.Location = New System.Drawing.Point(455, 65)
        lblpIznosTar2.Font = LabFont
        lblpIznosTar2.AutoSize = True

        lblIznosTar2.Location = New System.Drawing.Point(502, 64)
        lblIznosTar2.Size = New System.Drawing.Size(80, 17)
        lblIznosTar2.BorderStyle = BorderStyle.FixedSingle

        ' Places the tariff, rate, stock, reservation, unit-tax, total and tax-total labels that
        ' PrikDodPolinja, NapolniRezerv, PresmDanEdIVkupno and PrikSumi write into.
        pnlDodPod.Controls.AddRange(New Control() {lblpSifraTar, txtSifraTar, lblpProcOsn, lblProcOsn, lblpTekSost, lblTekSost, lblpTekRez, lblTekRez, lblpDanEd, lblDanEd, _
                                                  lblpNabVr, lblNabVr, lblpIznosStavka, lblIznosStavka, lblpIznosDanok, lblIznosDanok, _
                                                  lblpIznosTar1, lblIznosTar1, lblpIznosTar2, lblIznosTar2})

        Call DodajPanelKoiCeni(LstFont)

        Call DodajPanelFce(LstFont, NumFont)

        'txtSifraArt
        txtSifraArt.Font = NumFont
        txtImeArt.Font = LstFont
        txtEdMera.Font = LstFont

        txtKolic.Font = NumFont
        txtCena.Font = NumFont
        txtRabat.Font = NumFont
        txtPCena.Font = NumFont
        txtStatus.Font = NumFont
        txtPakuv.Font = NumFont
        txtNarIdOdNar.Font = NumFont
        txtLokacija.Font = NumFont
        txtKutijaBr.Font = NumFont

        txtCarProc.Font = NumFont
        txtSrednaNabC.Font = NumFont
        txtTekProdC.Font = NumFont
        txtPrifPredlog.Font = LstFont
        txtTekNabC.Font = NumFont
        txtDokNabC.Font = NumFont

        If TekParam.P_KirLatImeArt = "L" Then txtImeArt.Font = New System.Drawing.Font(TekProm.fontTekNum, txtImeArt.Font.Size)

        ' SoBezDanok is switched on and FaktorDanok points at TekArtFaktorDanok, so any factor
        ' txtCena asks for comes from the procosn editor of the row being edited (a rate of 20
        ' gives 1.2).
        txtCena.SoBezDanok = True
        txtCena.FaktorDanok = AddressOf TekArtFaktorDanok

        Dim wSirPakuv As Int32 = 0
        ' With package entry on, the list is widened by KonfSirPakuv so the extra pakuv column
        ' does not squeeze the others (810 becomes 853).
        If bVoForma.PakuvMaska = "D" Then wSirPakuv = wSirPakuv + KonfSirPakuv

        MojList = New NasLstEd("Mojlist", 2, 5, 810 + wSirPakuv, 225, Nothing, True, KolaFont, LstFont)
        MojList.TabIndex = 0

        MojList.MozeBrisenjeRed = True

        MojList.PocniCrtanje()
        MojList.SpecFontKoloni = True

        ' The exit callbacks given here and below (txtSifraArt_Izlez, txtKolic_Izlez,
        ' txtCena_Izlez, txtRabat_Izlez) are where loading and recalculation start when the user
        ' leaves those cells.
        MojList.DodajKolona("sifra_art", resMat.GetStrRob("mt-sifra_art"), txtSifraArt, 140, False, AddressOf txtSifraArt_Izlez)
        MojList.DodajKolona("imeart", resMat.GetStrRob("mt-imeart"), txtImeArt, 300, True, Nothing)
        MojList.DodajKolona("edmera", resMat.GetStrRob("mt-edmera"), txtEdMera, 0, True, Nothing)

        Dim wLenKolic As Integer
        Dim wLenCena As Integer
        Dim wLenRabat As Integer
        Dim wLenKRaz As Integer
        Dim wLenProd As Integer
        Dim wLenCar As Integer
        Dim wLenKVred As Integer
        Dim wLenKCena As Integer
        Dim wLenPakuvIsti As Boolean
        Dim wTekMaskToRabat As Boolean

        Dim Ed_KolicPakuv As Boolean
        Dim Ed_Cena As Boolean
        Dim Ed_NarIdOdNar As Boolean
        Dim Ed_LokKutij As Boolean
        Dim Ed_Predlog As Boolean
        Dim Ed_CarProc As Boolean
        Dim Ed_Nabavna As Boolean

        ' Picks widths and flags per form sub-type. D and K show quantity and price, and only K
        ' shows rabat. P adds customs, location and box columns. C shows price and the
        ' purchase-value columns (snabc, tekprodc, pcena, prifpredl) but no quantity. Any other
        ' value shows quantity plus location and box.
        If bVoForma.PodTipNar = "D" OrElse bVoForma.PodTipNar = "K" Then
            'ako domasha naracka ili kalkulacija
            Ed_KolicPakuv = False
            wLenKVred = 0
            wLenKCena = 0
            wLenKolic = 85
            wLenCena = 70
            wLenProd = 0
            wLenKRaz = 0
            wLenCar = 0
            Ed_Cena = False
            If bVoForma.PodTipNar = "K" Then
                'kalkulacija
                wTekMaskToRabat = False
                wLenRabat = 50
            Else
                wTekMaskToRabat = True
                wLenRabat = 0
            End If
            Ed_Predlog = True
            Ed_LokKutij = True
            Ed_NarIdOdNar = True
            Ed_CarProc = True
            Ed_Nabavna = True
        ElseIf bVoForma.PodTipNar = "P" Then
            Ed_KolicPakuv = False
            wLenKVred = 0
            wLenKCena = 0
            wLenKolic = 85
            wLenCena = 70
            wLenRabat = 0
            wLenKRaz = 0
            wLenCar = 55
            wLenProd = 85
            Ed_Cena = False
            wTekMaskToRabat = False
            Ed_Predlog = False
            Ed_LokKutij = True
            Ed_NarIdOdNar = True
            Ed_CarProc = False
            Ed_Nabavna = True
        ElseIf bVoForma.PodTipNar = "C" Then
            'nova nabavka, ja polnam cenata a ne kolicinata 
            Ed_KolicPakuv = True
            wLenKVred = 70
            wLenKCena = 60
            wLenKolic = 0
            wLenCena = 70
            wLenRabat = 0
            wLenKRaz = 0
            wLenCar = 0
            wLenProd = 0
            Ed_Cena = True
            wTekMaskToRabat = True
            Ed_Predlog = True
            Ed_LokKutij = True
            Ed_NarIdOdNar = True
            Ed_CarProc = True
            Ed_Nabavna = False
        Else
            'redovna prodazba
            Ed_KolicPakuv = False
            wLenKVred = 0
            wLenKolic = 85
            wLenKCena = 0
            wLenCena = 0
            wLenRabat = 0
            wLenKRaz = 0
            wLenCar = 0
            wLenProd = 85
            Ed_Cena = True
            wTekMaskToRabat = True
            Ed_Predlog = False
            Ed_LokKutij = True
            Ed_NarIdOdNar = True
            Ed_CarProc = True
            Ed_Nabavna = True
        End If

        Dim wLenPakuvIsto As Integer

        ' With PakuvMaska "D", the package column is shown and takes the quantity flag of the
        ' mode; otherwise it gets width 0 and flag True.
        If bVoForma.PakuvMaska = "D" Then
            wLenPakuvIsto = KonfSirPakuv
            wLenPakuvIsti = Ed_KolicPakuv
        Else
            wLenPakuvIsto = 0
            wLenPakuvIsti = True
        End If

        MojList.DodajKolona("pakuv", resMat.GetStrRob("mt-pakuv"), txtPakuv, wLenPakuvIsto, wLenPakuvIsti, Nothing)
        MojList.DodajKolona("kolic", resMat.GetStrRob("mt-kolic"), txtKolic, wLenKolic, Ed_KolicPakuv, AddressOf txtKolic_Izlez)
        MojList.DodajKolona("cena", resMat.GetStrRob("mt-cena"), txtCena, wLenCena, Ed_Cena, AddressOf txtCena_Izlez)
        MojList.DodajKolona("rabat", resMat.GetStrRob("mt-rabat"), txtRabat, wLenRabat, wTekMaskToRabat, AddressOf txtRabat_Izlez)
        MojList.DodajKolona("carproc", resMat.GetStrRob("mt-car"), txtCarProc, wLenCar, Ed_CarProc, Nothing)
        MojList.DodajKolona("teknabc", "", txtTekNabC, 0, True, Nothing)
        MojList.DodajKolona("doknabc", "", txtDokNabC, 0, True, Nothing)
        MojList.DodajKolona("snabc", resMat.GetStrRob("mt-snabc"), txtSrednaNabC, wLenKVred, Ed_Nabavna, Nothing)
        MojList.DodajKolona("tekprodc", resMat.GetStrRob("mt-tekprodc"), txtTekProdC, wLenKVred, Ed_Nabavna, Nothing)
        MojList.DodajKolona("pcena", resMat.GetStrRob("mt-predlc"), txtPCena, wLenKVred, Ed_Nabavna, Nothing)
        MojList.DodajKolona("prifpredl", resMat.GetStrRob("mt-prifpredl"), txtPrifPredlog, wLenKCena, Ed_Nabavna, Nothing)
        MojList.DodajKolona("naridodnar", resMat.GetStrRob("mt-naridodnar"), txtNarIdOdNar, wLenKRaz, Ed_NarIdOdNar, Nothing)
        MojList.DodajKolona("lokacija", resMat.GetStrRob("mt-lokacija"), txtLokacija, wLenProd, Ed_LokKutij, Nothing)
        MojList.DodajKolona("kutijabr", resMat.GetStrRob("mt-kutijabr"), txtKutijaBr, wLenProd, Ed_Predlog, Nothing)
        ' rstatus gets a fixed width of 35. OdiVoNovRed passes a status through RStatus to
        ' PostaviBoja, and the loaders fill this column with MojList.DobarRStatus.
        MojList.DodajKolona("rstatus", "", txtStatus, 35, True, Nothing)

        ' Zero-width columns holding per-row article data, which NajdiDodPolinja writes and
        ' PrikDodPolinja shows. OdiVoNovRed writes sifra_tar and procosn back from the side
        ' editors.
        MojList.DodajKolona("sifra_tar", "", txtPloviSifraTar, 0, True, Nothing)
        MojList.DodajKolona("procosn", "", txtPloviProcOsn, 0, True, Nothing)

        MojList.DodajKolona("marza", "", txtPloviMarza, 0, True, Nothing)
        MojList.DodajKolona("zaliha", "", txtPloviTekSost, 0, True, Nothing)
        MojList.DodajKolona("tekcena", "", txtPloviTekCena, 0, True, Nothing)

        ' Starts with one empty row, then registers OdiVoNovRed as the row-change callback; it
        ' receives a row number in OdRed and writes into that row.
        MojList.DodajRedica()
        MojList.ZavrsiCrtanje()
        MojList.PostaviCallBackRutini(AddressOf OdiVoNovRed)

        VoPanel.Controls.AddRange(New Control() {MojList, txtSifraArt, txtImeArt, txtEdMera, txtPakuv, txtKolic, txtCena, txtRabat, txtCarProc, txtTekNabC, txtDokNabC, _
            txtSrednaNabC, txtTekProdC, txtPCena, txtPrifPredlog, txtNarIdOdNar, txtLokacija, txtKutijaBr, pnlDodPod})

        ' The fixed-price panels exist only when TekParam.CeniFixKolku > 0. pnlFce goes on the
        ' owning form rather than pnlStavki, so its position is in form coordinates.
        If TekParam.CeniFixKolku > 0 Then
            bVoForma.Controls.Add(pnlFce)
            VoPanel.Controls.Add(pnlKoiCeni)
        End If

        Call DodajHandleri()

        MojList.Pocni()

    End Sub
    ''' <summary>
    ''' Lays out the fixed-price panel in rows 23 apart, starting at y = 7: headers, the net
    ''' purchase value, one price/margin pair per configured fixed price (at most three), and a
    ''' fakturna pair when TekParam.FakturnaSifrovnik is "D". The height follows the last row. With
    ''' two prices and no fakturna, wRed goes 7, 30, 53, 76, 99 and the height is 103.
    ''' </summary>
    Private Sub DodajPanelFce(ByVal KojFontOpisi As Font, ByVal KojFontNaslovi As Font)
        Dim wBroj As Integer = TekParam.CeniFixKolku
        Dim wRed As Int32 = 7
        Dim wHRed As Int32 = 23
        Dim wWText As Int32 = 75
        Dim wWProc As Int32 = 60
        Dim wHText As Int32 = 17
        Dim wPosDecText As Int32 = 30
        Dim wPosVredn As Int32 = 120
        Dim wPosProc As Int32 = 200

        lblFceCena.Text = resMat.GetStrRob("fce-cena")
        lblFceCena.Location = New System.Drawing.Point(wPosVredn, wRed)
        lblFceCena.Font = KojFontNaslovi
        lblFceCena.AutoSize = True

        lblFceMarza.Text = resMat.GetStrRob("fce-marza")
        lblFceMarza.Location = New System.Drawing.Point(wPosProc, wRed)
        lblFceMarza.Font = KojFontNaslovi
        lblFceMarza.AutoSize = True

        pnlFce.Controls.AddRange(New Control() {lblFceCena, lblFceMarza})

        wRed = wRed + wHRed

        lblFceCenaNab.Text = TekParam.CenaNaslov0
        lblFceCenaNab.Location = New System.Drawing.Point(wPosDecText, wRed)
        lblFceCenaNab.Font = KojFontOpisi
        lblFceCenaNab.AutoSize = True

        lblFceCenaNabVredn.Location = New System.Drawing.Point(wPosVredn, wRed)
        lblFceCenaNabVredn.Font = KojFontNaslovi
        lblFceCenaNabVredn.Size = New System.Drawing.Size(wWText, wHText)
        lblFceCenaNabVredn.TextAlign = ContentAlignment.MiddleRight
        lblFceCenaNabVredn.BorderStyle = BorderStyle.FixedSingle

        pnlFce.Controls.AddRange(New Control() {lblFceCenaNab, lblFceCenaNabVredn})

        wRed = wRed + wHRed

        If wBroj > 0 Then
            lblFceCena1.Text = TekParam.CenaNaslov1
            lblFceCena1.Location = New System.Drawing.Point(wPosDecText, wRed)
            lblFceCena1.Font = KojFontOpisi
            lblFceCena1.AutoSize = True

            txtFceCena1.Location = New System.Drawing.Point(wPosVredn, wRed)
            txtFceCena1.Font = KojFontNaslovi
            txtFceCena1.Size = New System.Drawing.Size(wWText, wHText)
            txtFceCena1.PostaviFormat(2, 2, 100000000)

            txtFceMarza1.Location = New System.Drawing.Point(wPosProc, wRed)
            txtFceMarza1.Font = KojFontNaslovi
            txtFceMarza1.Size = New System.Drawing.Size(wWProc, wHText)
            txtFceMarza1.PostaviFormat(2, 2, 100000000)

            pnlFce.Controls.AddRange(New Control() {lblFceCena1, txtFceCena1, txtFceMarza1})

            wRed = wRed + wHRed
        End If

        If wBroj > 1 Then
            lblFceCena2.Text = TekParam.CenaNaslov2
            lblFceCena2.Location = New System.Drawing.Point(wPosDecText, wRed)
            lblFceCena2.Font = KojFontOpisi
            lblFceCena2.AutoSize = True

            txtFceCena2.Location = New System.Drawing.Point(wPosVredn, wRed)
            txtFceCena2.Font = KojFontNaslovi
            txtFceCena2.Size = New System.Drawing.Size(wWText, wHText)
            txtFceCena2.PostaviFormat(2, 2, 100000000)

            txtFceMarza2.Location = New System.Drawing.Point(wPosProc, wRed)
            txtFceMarza2.Font = KojFontNaslovi
            txtFceMarza2.Size = New System.Drawing.Size(wWProc, wHText)
            txtFceMarza2.PostaviFormat(2, 2, 100000000)

            pnlFce.Controls.AddRange(New Control() {lblFceCena2, txtFceCena2, txtFceMarza2})

            wRed = wRed + wHRed
        End If

        If wBroj > 2 Then
            lblFceCena3.Text = TekParam.CenaNaslov3
            lblFceCena3.Location = New System.Drawing.Point(wPosDecText, wRed)
            lblFceCena3.Font = KojFontOpisi
            lblFceCena3.AutoSize = True

            txtFceCena3.Location = New System.Drawing.Point(wPosVredn, wRed)
            txtFceCena3.Font = KojFontNaslovi
            txtFceCena3.Size = New System.Drawing.Size(wWText, wHText)
            txtFceCena3.PostaviFormat(2, 2, 100000000)

            txtFceMarza3.Location = New System.Drawing.Point(wPosProc, wRed)
            txtFceMarza3.Font = KojFontNaslovi
            txtFceMarza3.Size = New System.Drawing.Size(wWProc, wHText)
            txtFceMarza3.PostaviFormat(2, 2, 100000000)

            pnlFce.Controls.AddRange(New Control() {lblFceCena3, txtFceCena3, txtFceMarza3})

            wRed = wRed + wHRed
        End If

        If TekParam.FakturnaSifrovnik = "D" Then
            ' The fakturna row takes its caption from the owning form. FcePresm and its Validated
            ' handlers give it the tax flag and rounding of price 1.
            lblFceCenaFak.Text = bVoForma.ImeCenaFakturna
            lblFceCenaFak.Location = New System.Drawing.Point(wPosDecText, wRed)
            lblFceCenaFak.Font = KojFontOpisi
            lblFceCenaFak.AutoSize = True

            txtFceCenaFak.Location = New System.Drawing.Point(wPosVredn, wRed)
            txtFceCenaFak.Font = KojFontNaslovi
            txtFceCenaFak.Size = New System.Drawing.Size(wWText, wHText)
            txtFceCenaFak.PostaviFormat(2, 2, 100000000)

            txtFceMarzaFak.Location = New System.Drawing.Point(wPosProc, wRed)
            txtFceMarzaFak.Font = KojFontNaslovi
            txtFceMarzaFak.Size = New System.Drawing.Size(wWProc, wHText)
            txtFceMarzaFak.PostaviFormat(2, 2, 100000000)


            pnlFce.Controls.AddRange(New Control() {lblFceCenaFak, txtFceCenaFak, txtFceMarzaFak})

            wRed = wRed + wHRed

        End If
        pnlFce.Location = New System.Drawing.Point(501, 58)
        pnlFce.Size = New System.Drawing.Size(270, wRed + 4)
        pnlFce.BorderStyle = BorderStyle.FixedSingle
        ' Visibility follows bFcePrikazan, which is still False at construction; NapredStavki and
        ' PrikFce change it later.
        pnlFce.Visible = bFcePrikazan

    End Sub

    ''' <summary>
    ''' Builds the radio buttons that select which fixed price PresmFixProdCena uses: one per
    ''' configured price, 19 apart from y = 7, plus btnCena0 last. With three prices the buttons sit
    ''' at 7, 26, 45 and 64, and the group is 90 high.
    ''' </summary>
    Private Sub DodajPanelKoiCeni(ByVal KojFont As Font)
        Dim wBroj As Integer = TekParam.CeniFixKolku
        Dim wRed As Integer = 7
        Dim wHRed As Integer = 19

        If wBroj > 0 Then
            btnCena1.Location = New System.Drawing.Point(10, wRed)

            lblCena1.Text = TekParam.CenaNaslov1
            lblCena1.Location = New System.Drawing.Point(30, 4 + wRed)
            lblCena1.Font = KojFont
            lblCena1.AutoSize = True

            ' Price 1 is the default choice. PresmFixProdCena leaves the price unchanged when
            ' btnCena0 or no button is checked.
            btnCena1.Checked = True
            pnlKoiCeni.Controls.AddRange(New Control() {lblCena1, btnCena1})

            wRed = wRed + wHRed
        End If

        If wBroj > 1 Then
            btnCena2.Location = New System.Drawing.Point(10, wRed)

            lblCena2.Text = TekParam.CenaNaslov2
            lblCena2.Location = New System.Drawing.Point(30, 4 + wRed)
            lblCena2.Font = KojFont
            lblCena2.AutoSize = True

            pnlKoiCeni.Controls.AddRange(New Control() {lblCena2, btnCena2})

            wRed = wRed + wHRed
        End If

        If wBroj > 2 Then
            btnCena3.Location = New System.Drawing.Point(10, wRed)

            lblCena3.Text = TekParam.CenaNaslov3
            lblCena3.Location = New System.Drawing.Point(30, 4 + wRed)
            lblCena3.Font = KojFont
            lblCena3.AutoSize = True

            pnlKoiCeni.Controls.AddRange(New Control() {lblCena3, btnCena3})

            wRed = wRed + wHRed
        End If

        btnCena0.Location = New System.Drawing.Point(10, wRed)

        lblCena0.Text = TekParam.CenaNaslov0
        lblCena0.Location = New System.Drawing.Point(30, 4 + wRed)
        lblCena0.Font = KojFont
        lblCena0.AutoSize = True

        pnlKoiCeni.Controls.AddRange(New Control() {lblCena0, btnCena0})

        pnlKoiCeni.Location = New System.Drawing.Point(620, 233)
        pnlKoiCeni.Size = New System.Drawing.Size(120, 26 + wRed)

        ' The group is created disabled, so the user cannot change the checked button while
        ' Enabled is False. NapredStavki only toggles its visibility, showing it for VlIzl "I".
        pnlKoiCeni.Enabled = False

    End Sub
    Private Sub MojList_Prifateno(ByVal Redica As Integer) Handles MojList.Prifateno

    End Sub

    ''' <summary>
    ''' Copies the current row's zero-width columns into the side-panel editors and labels. It is
    ''' called after NajdiDodPolinja and txtSifraTar_Validated, so the panel shows what was just
    ''' written. PresmProdCena, PresmRazlCena and PresmDanEdIVkupno read lblProcOsn and txtMarza
    ''' afterwards, so this must run before them.
    ''' </summary>
    Private Sub PrikDodPolinja()
        txtSifraTar.Text = MojList.Pole("sifra_tar")
        lblProcOsn.Text = MojList.Pole("procosn")
        txtMarza.Text = MojList.Pole("marza")
        lblTekSost.Text = MojList.Pole("zaliha")
        lblTekCena.Text = MojList.Pole("tekcena")
    End Sub
    ''' <summary>
    ''' Loads article data through SP_lanvenex_opsiren and writes it into the current grid row.
    ''' ForsirajCena = True overwrites tariff and price even when the row already has them;
    ''' otherwise they are filled only while still zero. A blank article or a blank org unit does
    ''' nothing.
    ''' </summary>
    Private Sub NajdiDodPolinja(ByVal wSifArt As String, ByVal ForsirajCena As Boolean)
        Dim ResBool As Boolean
        Dim bSoDanok As Boolean = True
        Dim wPD As String
        Dim wProcOsn As Decimal
        Dim KorDec As Decimal
        Dim KorDecPos As Decimal
        Dim KorObj As Object
        Dim KorObjIznos As Object

        wSifArt = wSifArt.Trim

        ' A blank code or a blank org unit returns before any database call, leaving the row and
        ' bTekFaktor as they were.
        If wSifArt = "" Then Exit Sub

        If bVoForma.txtSifra_oe.Text.Trim = "" Then Exit Sub

        ' Apart from the two inputs, every parameter is an output. Their Char sizes and Scale of 4
        ' set how the returned values are typed, and @Greska receives the procedure's return
        ' value.
        Dim selCmd As New SqlClient.SqlCommand()

        Dim cmdText As String = "SP_lanvenex_opsiren"

        With selCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = cmdText
            .Connection = cn

            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
            .Parameters.Add(New SqlParameter("@sifra_oe", TxtVoInt16(bVoForma.txtSifra_oe.Text)))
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
            .Parameters("@procosn").Scale = 4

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

            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

            .ExecuteNonQuery()

            ' Only a zero return value leads to any change; otherwise the row keeps its previous
            ' data.
            If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then

                ResBool = True

                wPD = Convert.ToString(selCmd.Parameters("@dancena").Value)
                ' bTekFaktor feeds PresmPakuv. For example, with @imakomerc 0 and @tezina 12, a
                ' quantity of 24 shows as 2 packages.
                bTekFaktor = ObjVoDec(selCmd.Parameters("@imakomerc").Value)
                If bTekFaktor = 0 Then bTekFaktor = ObjVoDec(selCmd.Parameters("@tezina").Value)


                With MojList
                    ' Tariff and rate are refreshed only when forced or when TxtVoDec of the
                    ' stored tariff is 0. A tariff set by txtSifraTar_Validated therefore survives
                    ' a plain revisit of the row, because MojList_VoNovaRedica passes False.
                    If ForsirajCena OrElse TxtVoDec(.Pole("sifra_tar")) = 0 Then
                        .Stavi("sifra_tar", Convert.ToString(selCmd.Parameters("@sifra_tar").Value))
                        .Stavi("procosn", Convert.ToString(selCmd.Parameters("@procosn").Value))
                    End If

                    ' The unit goes both to the row and to its editor, so the visible edit box
                    ' agrees with the column.
                    Dim wEdMera As String = Convert.ToString(selCmd.Parameters("@edmera").Value)
                    .Stavi("edmera", wEdMera)
                    txtEdMera.Text = wEdMera

                    ' Database nulls become 0 for margin, price and stock movements. tekcena keeps
                    ' @cena as returned, before any tax conversion.
                    KorObj = selCmd.Parameters("@proc_marza").Value
                    If IsDBNull(KorObj) Then KorObj = 0
                    .Stavi("marza", Convert.ToString(KorObj))

                    KorObj = selCmd.Parameters("@cena").Value
                    If IsDBNull(KorObj) Then KorObj = 0

                    .Stavi("tekcena", Convert.ToDecimal(KorObj).ToString(Me.bCenaFormat))

                    ' The price goes into txtCena, not into the row, and only when forced or when
                    ' the row has no price. An entered price is therefore not overwritten when the
                    ' row is revisited.
                    If ForsirajCena OrElse TxtVoDec(MojList.Pole("cena")) = 0 Then
                        wProcOsn = Convert.ToDecimal(KorObj)

                        ' Converts @cena to the document's tax basis using @procosn. With @dancena
                        ' "D", an untaxed document and a rate of 20, 120 becomes 100; with "N" and
                        ' a taxed document, 100 becomes 120. Other combinations keep the value.
                        If wPD = "D" And bVoForma.chkSoDanok.Checked = False Then
                            KorDecPos = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
                            wProcOsn = wProcOsn / (1 + (KorDecPos / 100))

                        ElseIf wPD = "N" And bVoForma.chkSoDanok.Checked = bSoDanok Then

                            KorDecPos = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
                            wProcOsn = wProcOsn * (1 + (KorDecPos / 100))
                        End If

                        ' With fixed prices configured and VlIzl "I", the selected fixed price
                        ' replaces the converted @cena entirely.
                        If TekParam.CeniFixKolku > 0 AndAlso bVoForma.MojNar.VlIzl = "I" Then
                            Me.PresmFixProdCena(wProcOsn, selCmd)
                        End If

                        txtCena.Text = wProcOsn.ToString(bCenaFormat)
                    End If

                    KorObj = selCmd.Parameters("@vlez").Value
                    If IsDBNull(KorObj) Then KorObj = 0

                    KorObjIznos = selCmd.Parameters("@izlez").Value
                    If IsDBNull(KorObjIznos) Then KorObjIznos = 0
                    ' Stock is @vlez minus @izlez, e.g. 50 − 35 = 15, written in bKolicFormat.
                    KorDec = Convert.ToDecimal(KorObj) - Convert.ToDecimal(KorObjIznos)
                    .Stavi("zaliha", KorDec.ToString(Me.bKolicFormat))

                    ' The follow-up steps run in this order: fixed-price snapshot, reservation
                    ' label, sub-group discount (K only), then location. Each does its own lookup
                    ' with wSifArt.
                    Me.FceNapolni(selCmd)

                    Call NapolniRezerv(wSifArt)

                    If bVoForma.PodTipNar = "K" Then
                        'specijalni uslovi od podgrupite
                        Call VidiRabatPoPodgr(wSifArt)
                    End If

                    Call NapolniLokac(wSifArt)

                End With 'MojList

            Else
                ResBool = False
            End If

        End With

    End Sub
    ''' <summary>
    ''' Looks only at row 1: it returns True when at least one row exists and row 1 has an article
    ''' code. Otherwise the function falls through and returns the default False, even if a later
    ''' row has an article.
    ''' </summary>
    Function ImaBaremEdenArtikl() As Boolean
        If (MojList.BrojNaRedici > 0) AndAlso (MojList.Pole("sifra_art", 1).Trim <> "") Then Return True
    End Function
    'ova e potrebno da go prevzeme od glavnata forma voshto
    '   ima pole za rabat za cela naracka
    Public Sub PostaviRabat(ByVal NovUces As Decimal)
        Dim wRed As Integer
        Dim wRabat As String
        wRabat = NovUces.ToString

        ' Writes NovUces.ToString, in the current culture's format, to the discount editor and to
        ' every row that has an article code; rows with a blank code keep their discount.
        txtRabat.Text = wRabat
        With MojList
            'za site stavki
            For wRed = 1 To .BrojNaRedici
                If .Pole("sifra_art", wRed).Trim <> "" Then
                    .Stavi("rabat", wRed, wRabat)
                End If
            Next wRed
        End With

    End Sub
    ''' <summary>
    ''' Reduces Cena by ProcPopust divided by a digit modifier and rounds to a whole number.
    ''' Example: 1000 with 20 and "4" gives 1000 × (1 − 5/100) = 950. "N" or a zero discount leaves
    ''' Cena as is, and a modifier that does not compare between "2" and "9" divides by 1.
    ''' </summary>
    Private Sub PresmSpecCena(ByRef Cena As Decimal, ByVal ProcPopust As Decimal, ByVal Modifikator As String)
        Dim wBroj As Decimal
        Dim swRes As Decimal

        If ProcPopust = 0 Then Exit Sub
        If Modifikator = "N" Then Exit Sub

        wBroj = 1
        If Modifikator >= "2" AndAlso Modifikator <= "9" Then wBroj = Convert.ToDecimal(Modifikator)

        swRes = Cena * (1 - ((ProcPopust / wBroj) / 100))

        Cena = Math.Round(swRes, 0)
    End Sub

    ''' <summary>
    ''' Entering a row reloads article data without forcing prices and refreshes the side panel. It
    ''' then recomputes in dependency order: price difference, packages, unit tax and line total,
    ''' fixed-price margins, then document totals.
    ''' </summary>
    Private Sub MojList_VoNovaRedica(ByVal Kojaredica As Integer) Handles MojList.VoNovaRedica
        NajdiDodPolinja(MojList.Pole("sifra_art"), False)
        Call PrikDodPolinja()
        Call PresmRazlCena()
        Call PresmPakuv()
        Call PresmDanEdIVkupno()
        Call FcePresm()
        Call PrikSumi()
    End Sub
    ''' <summary>
    ''' Fires with an interim code value. Prices are forced only when txtSifraArt reports a change
    ''' (ImaPromena), so re-showing the same article keeps typed prices.
    ''' </summary>
    Private Sub txtSifraArt_ImamVrednost() Handles txtSifraArt.ImamPrivrVrednost
        NajdiDodPolinja(txtSifraArt.Text, txtSifraArt.ImaPromena)
        Call PrikDodPolinja()
        Call FcePresm()
    End Sub
    ''' <summary>
    ''' Exit callback of the article column. Unlike txtSifraArt_ImamVrednost, it also sets a default
    ''' discount through NajdiRabat, and it returns True to accept the cell.
    ''' </summary>
    Private Function txtSifraArt_Izlez() As Boolean
        NajdiDodPolinja(txtSifraArt.Text, txtSifraArt.ImaPromena)
        NajdiRabat()
        Call PrikDodPolinja()

        Call FcePresm()
        Return True
    End Function

    ''' <summary>
    ''' Clears the discount for a blank article. Otherwise it takes the document-wide discount
    ''' txtUces only when the discount or the price is still blank, so an existing discount is kept.
    ''' </summary>
    Private Sub NajdiRabat()
        If txtSifraArt.Text.Trim = "" Then
            txtRabat.Text = ""

        ElseIf txtRabat.Text.Trim = "" OrElse txtCena.Text.Trim = "" Then
            txtRabat.Text = bVoForma.txtUces.Text

        End If
    End Sub
    ''' <summary>
    ''' Derives a selling price from the purchase price in txtCena: a tax factor between the
    ''' document and stock bases, an optional discount, then the margin from txtMarza, rounded to
    ''' bZaokrPCena. Example: rate 10, taxed document and untaxed stock give a factor of 1/1.1, so
    ''' 110 with a 20 margin gives 120. With TekParam.OdzemiRabatPaDodajMarza "D" and a 10 discount
    ''' it gives 108. A purchase price of 0 or blank leaves txtPCena unchanged.
    ''' </summary>
    Private Sub PresmProdCena()
        Dim bNabCena As Decimal
        Dim wCenaDanokMar As Decimal
        Dim wUcesProc As Decimal
        Dim ProdCenaDec As Decimal

        If lblProcOsn.Text.Trim = "" Then
            wUcesProc = 0
        Else
            wUcesProc = Convert.ToDecimal(lblProcOsn.Text)
        End If

        If bVoForma.chkSoDanok.CheckState = bVoForma.chkMagSoDanok.CheckState Then
            'ako start podizvor i dest podizvor se so danok ili
            'ako start podizvor i dest podizvor ne se so danok
            wCenaDanokMar = 1

        ElseIf bVoForma.chkSoDanok.CheckState = System.Windows.Forms.CheckState.Checked Then
            'ako start podizvor e so danok
            wCenaDanokMar = 1 / (1 + (wUcesProc / 100))

        Else
            'ako start podizvor ne e so danok
            wCenaDanokMar = 1 + (wUcesProc / 100)

        End If

        If TekParam.OdzemiRabatPaDodajMarza = "D" Then wCenaDanokMar = wCenaDanokMar * (1 - TxtVoDec(txtRabat.Text) / 100)

        If txtCena.Text.Trim = "" Then
            bNabCena = 0
        Else
            bNabCena = Convert.ToDecimal(txtCena.Text)
        End If

        If bNabCena > 0 Then
            ' When MojNar.Znak is negative, the purchase price is copied unchanged, with no tax
            ' factor, margin or rounding.
            If bVoForma.MojNar.Znak < 0 Then
                'ova e vo slucaj na odbivki
                ProdCenaDec = bNabCena

            Else
                ProdCenaDec = (bNabCena * wCenaDanokMar * (1 + (TxtVoDec(txtMarza.Text) / 100)))

                ProdCenaDec = Decimal.Round(ProdCenaDec, bZaokrPCena)
            End If

            txtPCena.Text = ProdCenaDec.ToString(bPCenaFormat)
        End If


    End Sub
    ''' <summary>
    ''' Works like PresmProdCena without the margin: selling price = price × (1 − discount/100) ×
    ''' tax factor. It is not rounded, and it is written even for a zero price. Example: 100 with a
    ''' 10 discount and matching check boxes gives 90.
    ''' </summary>
    Private Sub NabCenaVoProdCena()
        Dim bNabCena As Decimal
        Dim wCenaDanokMar As Decimal
        Dim wUcesProc As Decimal
        Dim ProdCenaDec As Decimal

        If lblProcOsn.Text.Trim = "" Then
            wUcesProc = 0
        Else
            wUcesProc = Convert.ToDecimal(lblProcOsn.Text)
        End If

        If bVoForma.chkSoDanok.CheckState = bVoForma.chkMagSoDanok.CheckState Then
            'ako start podizvor i dest podizvor se so danok ili
            'ako start podizvor i dest podizvor ne se so danok
            wCenaDanokMar = 1

        ElseIf bVoForma.chkSoDanok.CheckState = System.Windows.Forms.CheckState.Checked Then
            'ako start podizvor e so danok
            wCenaDanokMar = 1 / (1 + (wUcesProc / 100))

        Else
            'ako start podizvor ne e so danok
            wCenaDanokMar = 1 + (wUcesProc / 100)

        End If

        If txtCena.Text.Trim = "" Then
            bNabCena = 0
        Else
            bNabCena = Convert.ToDecimal(txtCena.Text)
        End If

        Dim wTekRabat As Decimal = TxtVoDec(txtRabat.Text)
        ProdCenaDec = bNabCena * (1 - (wTekRabat / 100)) * wCenaDanokMar

        txtPCena.Text = ProdCenaDec.ToString(bPCenaFormat)
    End Sub
    ''' <summary>
    ''' Computes tax per unit (lblDanEd, 3 decimals) and the line total (lblIznosStavka, 2 decimals)
    ''' from the editors. With chkPlatenDDV unchecked, the tax is 0 and the total is net. Example
    ''' with rate 20, discount 10 and quantity 2: a taxed document at price 120 gives unit tax
    ''' 120/1.2 × 0.9 × 0.2 = 18 and total 216; an untaxed document at price 100 gives unit tax 18
    ''' and total 2 × 100 × 0.9 × 1.2 = 216.
    ''' </summary>
    Private Sub PresmDanEdIVkupno()
        Dim bCena As Decimal
        Dim bKolic As Decimal
        Dim bDanEd As Decimal
        Dim bVkupno As Decimal
        Dim bProcOsn As Decimal
        Dim bProcRabat As Decimal
        Dim bDaliVoBroj As Decimal

        If txtCena.Text.Trim = "" Then
            bCena = 0
        Else
            bCena = Convert.ToDecimal(txtCena.Text)
        End If

        bKolic = TxtVoDec(txtKolic.Text)

        If lblProcOsn.Text.Trim = "" Then
            bProcOsn = 0
        Else
            bProcOsn = Convert.ToDecimal(lblProcOsn.Text)
        End If

        If txtRabat.Text.Trim = "" Then
            bProcRabat = 0
        Else
            bProcRabat = Convert.ToDecimal(txtRabat.Text)
        End If

        If bVoForma.chkPlatenDDV.CheckState = CheckState.Unchecked Then
            bDanEd = 0
            bDaliVoBroj = 1
        Else
            If bVoForma.chkSoDanok.CheckState = CheckState.Checked Then
                bDanEd = Math.Round((bCena / (1 + (bProcOsn / 100))) * (1 - (bProcRabat / 100)) * bProcOsn / 100, 3)
                bDaliVoBroj = 1
            Else
                bDanEd = Math.Round(bCena * (1 - (bProcRabat / 100)) * bProcOsn / 100, 3)
                bDaliVoBroj = 1 + (bProcOsn / 100)
            End If
        End If

        bVkupno = Math.Round((bKolic * bCena * (1 - (bProcRabat / 100)) * bDaliVoBroj), 2)

        ' Both labels use the default Decimal.ToString rather than bCenaFormat or bSumaFormat.
        lblDanEd.Text = bDanEd.ToString
        lblIznosStavka.Text = bVkupno.ToString
    End Sub
    ''' <summary>
    ''' Shows the selling price's markup over the discounted purchase price, in percent to 2
    ''' decimals. The purchase price is brought to a taxed basis unless chkPlatenDDV is checked and
    ''' the document is taxed. Example: price 100, rate 20, no discount and an untaxed document give
    ''' a divisor of 120, so a selling price of 150 gives 25.00.
    ''' </summary>
    Private Sub PresmRazlCena()
        Dim bCena As Decimal
        Dim bProdCena As Decimal
        Dim bProcRabat As Decimal
        Dim bProcOsn As Decimal

        Dim bDelitel As Decimal
        Dim bRazlika As Decimal

        If txtCena.Text.Trim = "" Then
            bCena = 0
        Else
            bCena = Convert.ToDecimal(txtCena.Text)
        End If

        If txtRabat.Text.Trim = "" Then
            bProcRabat = 0
        Else
            bProcRabat = Convert.ToDecimal(txtRabat.Text)
        End If

        If lblProcOsn.Text.Trim = "" Then
            bProcOsn = 0
        Else
            bProcOsn = Convert.ToDecimal(lblProcOsn.Text)
        End If

        If txtPCena.Text.Trim = "" Then
            bProdCena = 0
        Else
            bProdCena = Convert.ToDecimal(txtPCena.Text)
        End If

        ' A 100 discount would make the divisor zero, so the label is cleared first. The following
        ' test on a positive price likewise keeps a zero price from being divided by.
        If bProcRabat = 100 Then
            'ova e za slucaj kada keshot kod prodazba so otpis e 100
            'i zatoa nema metod za presmetka na razlikata na cenata
            lblRazlCena.Text = ""

        ElseIf bCena > 0 Then
            If bVoForma.chkPlatenDDV.CheckState = CheckState.Unchecked Then
                bDelitel = bCena * (1 + (bProcOsn / 100)) * (1 - (bProcRabat / 100))
                bRazlika = Math.Round(((bProdCena / bDelitel) - 1) * 100, 2)

            Else
                If bVoForma.chkSoDanok.CheckState = CheckState.Checked Then
                    bDelitel = bCena * (1 - (bProcRabat / 100))
                    bRazlika = Math.Round(((bProdCena / bDelitel) - 1) * 100, 2)

                Else
                    bDelitel = bCena * (1 + (bProcOsn / 100)) * (1 - (bProcRabat / 100))
                    bRazlika = Math.Round(((bProdCena / bDelitel) - 1) * 100, 2)
                End If
            End If

            lblRazlCena.Text = bRazlika.ToString("0.00")

        Else
            'ova e za slucaj nabavna cena 0
            lblRazlCena.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' True when txtPCena holds a non-zero value; blank counts as zero. Callers use it so that a
    ''' selling price already entered is not recomputed.
    ''' </summary>
    Private Function ImaProdCena() As Boolean
        Dim bProdCena As Decimal

        If txtPCena.Text.Trim = "" Then
            bProdCena = 0
        Else
            bProdCena = Convert.ToDecimal(txtPCena.Text)
        End If

        If bProdCena = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Exit callback of cena. A negative price beeps and returns False, so the cell does not accept
    ''' it. Otherwise the selling price is replaced by NabCenaVoProdCena in copy mode, or computed
    ''' by PresmProdCena only when none exists, and the dependent figures are refreshed.
    ''' </summary>
    Private Function txtCena_Izlez() As Boolean

        If TxtVoDec(txtCena.Text) < 0 Then
            Beep()
            Return False
        Else
            If bStaviNabCenaVoProd Then
                Call NabCenaVoProdCena()
            Else
                If ImaProdCena() = False Then Call PresmProdCena()
            End If

            Call PresmRazlCena()
            Call PresmDanEdIVkupno()
            Call FcePresm()
            Return True
        End If
    End Function
    ''' <summary>
    ''' Exit callback of rabat. A discount changes the computed selling price only in two cases:
    ''' VlIzl "V" with TekParam.OdzemiRabatPaDodajMarza "D" and no selling price yet, or copy mode.
    ''' The difference, totals and fixed-price margins are always refreshed.
    ''' </summary>
    Private Function txtRabat_Izlez() As Boolean

        If TekParam.OdzemiRabatPaDodajMarza = "D" AndAlso bVoForma.MojNar.VlIzl = "V" AndAlso ImaProdCena() = False Then
            PresmProdCena()
        End If

        If bStaviNabCenaVoProd Then
            Call NabCenaVoProdCena()
        End If

        Call PresmRazlCena()
        Call PresmDanEdIVkupno()
        Call FcePresm()

        Return True
    End Function
    ''' <summary>
    ''' Refreshes only the price difference after the selling price changes.
    ''' </summary>
    Private Function txtPCena_Izlez() As Boolean
        Call PresmRazlCena()
        Return True
    End Function

    ''' <summary>
    ''' Accepts a new tariff only for VlIzl "I" and only if NajdiProcOsnOdTar finds it; otherwise it
    ''' beeps and restores the code captured on Enter. On success, the tariff and its rate go to the
    ''' current row and the side panel is refreshed.
    ''' </summary>
    Private Sub txtSifraTar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraTar.Validated
        Dim ProcOsnNova As Decimal
        Dim WTekSifraTar As String = txtSifraTar.Text.Trim

        If bBeseSifraTar = WTekSifraTar Then Exit Sub
        If bVoForma.MojNar.VlIzl <> "I" Then
            Beep()
            txtSifraTar.Text = bBeseSifraTar
        Else
            If NajdiProcOsnOdTar(WTekSifraTar, ProcOsnNova) = False Then
                Beep()
                txtSifraTar.Text = bBeseSifraTar
            Else
                MojList.Stavi("sifra_tar", txtSifraTar.Text.Trim)
                MojList.Stavi("procosn", Convert.ToString(ProcOsnNova))
                Call PrikDodPolinja()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Recomputes the selling price and the difference on every validation, but stores the margin
    ''' through AzurProcMarza only when it differs from the value captured on Enter.
    ''' </summary>
    Private Sub txtMarza_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMarza.Validated
        Dim WTekProcMarza As Decimal = TxtVoDec(txtMarza.Text)
        Call PresmProdCena()
        Call PresmRazlCena()

        If bBeseProcMarza = WTekProcMarza Then Exit Sub

        Call AzurProcMarza(txtSifraArt.Text, WTekProcMarza)

    End Sub

    ''' <summary>
    ''' Computes one row's amounts from the grid columns, not from the editors. It yields the net
    ''' purchase amount with and without the tax factor, the stock value without and with tax, and
    ''' the tax split into tariff 1 or 2 for purchase (Danok) and stock (PDanok). Example: quantity
    ''' 2, price 100, discount 10, rate 20, chkPlatenDDV checked and an untaxed document give
    ''' NabIznos 216, NabIznosCist 180 and purchase tax 36.
    ''' </summary>
    Private Sub IznosRed(ByRef NabIznos As Decimal, ByRef MagIznos As Decimal, ByRef MagIznosDan As Decimal, ByVal KojRed As Integer, ByRef Danok1 As Decimal, ByRef Danok2 As Decimal, ByRef PDanok1 As Decimal, ByRef PDanok2 As Decimal, ByRef NabIznosCist As Decimal)
        Dim wNabCena As Decimal
        Dim wMagCena As Decimal
        Dim wKolic As Decimal
        Dim wFaktorNabIznos As Decimal
        Dim wFaktorDanok As Decimal
        Dim wFaktorMagIznos As Decimal
        Dim wFaktorMagDanok As Decimal
        Dim wPDan As Decimal
        Dim wRab As Decimal
        Dim Slognata As String

        Slognata = MojList.Pole("rabat", KojRed)
        If Slognata.Trim = "" Then
            wRab = 0
        Else
            wRab = Convert.ToDecimal(Slognata)
        End If

        Slognata = MojList.Pole("procosn", KojRed)
        If Slognata.Trim = "" Then
            wPDan = 0
        Else
            wPDan = Convert.ToDecimal(Slognata)
        End If

        ' wProcOsnPren is the rate used for purchase tax. With chkPlatenDDV unchecked it becomes
        ' 0, so Danok1 and Danok2 are 0 while the stock-side PDanok still uses the row rate.
        Dim wProcOsnPren As Decimal = wPDan

        If bVoForma.chkPlatenDDV.CheckState = CheckState.Unchecked Then
            wFaktorNabIznos = 1
            wFaktorDanok = 1
            wProcOsnPren = 0
        ElseIf bVoForma.chkSoDanok.CheckState = CheckState.Checked Then
            wFaktorNabIznos = 1
            wFaktorDanok = 1 + (wPDan / 100)
        Else
            wFaktorNabIznos = 1 + (wPDan / 100)
            wFaktorDanok = 1
        End If

        ' The stock factors depend only on chkMagSoDanok: a taxed stock price is divided by the
        ' factor for MagIznos, and an untaxed one is multiplied by it for MagIznosDan.
        If bVoForma.chkMagSoDanok.CheckState = System.Windows.Forms.CheckState.Checked Then
            wFaktorMagIznos = 1 + (wPDan / 100)
            wFaktorMagDanok = 1
        Else
            wFaktorMagIznos = 1
            wFaktorMagDanok = 1 + (wPDan / 100)
        End If

        Slognata = MojList.Pole("kolic", KojRed)
        If Slognata.Trim = "" Then
            wKolic = 0
        Else
            wKolic = Convert.ToDecimal(Slognata)
        End If

        Slognata = MojList.Pole("cena", KojRed)
        If Slognata.Trim = "" Then
            wNabCena = 0
        Else
            wNabCena = Convert.ToDecimal(Slognata)
        End If

        Slognata = MojList.Pole("pcena", KojRed)
        If Slognata.Trim = "" Then
            wMagCena = 0
        Else
            wMagCena = Convert.ToDecimal(Slognata)
        End If

        ' Rates above bGranDanok count as tariff 1 and the rest as tariff 2. With a threshold of
        ' 10, a row at 20 fills Danok1/PDanok1 and a row at 5 fills Danok2/PDanok2; the other pair
        ' is set to 0.
        If wPDan > bGranDanok Then
            Danok2 = 0
            PDanok2 = 0
            Danok1 = (((wKolic * wNabCena * (1 - wRab / 100)) / wFaktorDanok) * wProcOsnPren) / 100
            PDanok1 = ((wKolic * wMagCena / wFaktorMagIznos) * wPDan) / 100
        Else
            Danok1 = 0
            PDanok1 = 0
            Danok2 = (((wKolic * wNabCena * (1 - wRab / 100)) / wFaktorDanok) * wProcOsnPren) / 100
            PDanok2 = ((wKolic * wMagCena / wFaktorMagIznos) * wPDan) / 100
        End If

        ' Row amounts are rounded to bZaokrStavkaDok here. Tax amounts stay unrounded and are
        ' rounded only as totals in PrikSumi.
        NabIznos = Decimal.Round(wKolic * wNabCena * wFaktorNabIznos * (1 - wRab / 100), bZaokrStavkaDok)

        NabIznosCist = Decimal.Round(wKolic * wNabCena * (1 - wRab / 100), bZaokrStavkaDok)

        MagIznos = Decimal.Round((wKolic * wMagCena / wFaktorMagIznos), bZaokrStavkaDok)
        MagIznosDan = Decimal.Round(wKolic * wMagCena * wFaktorMagDanok, bZaokrStavkaDok)

    End Sub
    ''' <summary>
    ''' Sums IznosRed over every grid row and writes the document totals to the summary labels.
    ''' Blank columns read as zero, so empty rows add nothing.
    ''' </summary>
    Private Sub PrikSumi()
        Dim VkBrRed As Integer = MojList.BrojNaRedici
        Dim bRed As Integer
        Dim wDanok1, wDanok2, wPDanok1, wPDanok2 As Decimal
        Dim wIznos As Decimal
        Dim wMagIznos As Decimal
        Dim wMagIznosDan As Decimal
        Dim wNabCist As Decimal

        Dim wVkIznos As Decimal = 0
        Dim wVkMagIznos As Decimal = 0
        Dim wVkNabCist As Decimal = 0
        Dim wVkMagIznosDan As Decimal = 0
        Dim wVkDanok1 As Decimal = 0
        Dim wVkDanok2 As Decimal = 0
        Dim wVkPDanok1 As Decimal = 0
        Dim wVkPDanok2 As Decimal = 0

        For bRed = 1 To VkBrRed
            Call IznosRed(wIznos, wMagIznos, wMagIznosDan, bRed, wDanok1, wDanok2, wPDanok1, wPDanok2, wNabCist)

            wVkIznos = wVkIznos + wIznos
            wVkMagIznos = wVkMagIznos + wMagIznos
            wVkNabCist = wVkNabCist + wNabCist
            wVkMagIznosDan = wVkMagIznosDan + wMagIznosDan
            wVkDanok1 = wVkDanok1 + wDanok1
            wVkDanok2 = wVkDanok2 + wDanok2
            wVkPDanok1 = wVkPDanok1 + wPDanok1
            wVkPDanok2 = wVkPDanok2 + wPDanok2
        Next

        ' Totals are rounded after summing: purchase totals to bZaokrSumaDok, the stock total to
        ' bZaokrSumaDokInterna and the tax totals to 2 places.
        wVkIznos = Decimal.Round(wVkIznos, bZaokrSumaDok)
        wVkMagIznos = Decimal.Round(wVkMagIznos, bZaokrSumaDokInterna)
        wVkNabCist = Decimal.Round(wVkNabCist, bZaokrSumaDok)

        wVkDanok1 = Decimal.Round(wVkDanok1, 2)
        wVkDanok2 = Decimal.Round(wVkDanok2, 2)
        wVkPDanok1 = Decimal.Round(wVkPDanok1, 2)
        wVkPDanok2 = Decimal.Round(wVkPDanok2, 2)

        ' K documents show the purchase total including the tax factor; all others show the net
        ' total. The stock value follows chkMagSoDanok.
        If bVoForma.PodTipNar = "K" Then
            lblNabVr.Text = wVkIznos.ToString(bSumaFormat)
        Else
            lblNabVr.Text = wVkNabCist.ToString(bSumaFormat)
        End If


        If bVoForma.chkMagSoDanok.CheckState = System.Windows.Forms.CheckState.Checked Then
            lblMagVr.Text = wVkMagIznosDan.ToString(bSumaFormat)
        Else
            lblMagVr.Text = wVkMagIznos.ToString(bSumaFormat)
        End If

        lblIznosDanok.Text = (wVkDanok1 + wVkDanok2).ToString(bSumaFormat)
        lblIznosTar1.Text = wVkDanok1.ToString(bSumaFormat)
        lblIznosTar2.Text = wVkDanok2.ToString(bSumaFormat)

    End Sub


    ''' <summary>
    ''' Sets the editor formats and rounding, and NumTextBox.NajdiFormat(2, 2) supplies the totals
    ''' format. bGranDanok and the document rounding values are read from MojNar only here.
    ''' </summary>
    Private Sub PostaviNumParam()
        txtCena.PostaviFormat(2, 5, 10000000, bCenaFormat)
        txtPCena.PostaviFormat(2, 5, 10000000, bPCenaFormat)

        txtKolic.PostaviFormat(0, 3, 9999999, bKolicFormat)
        txtPakuv.PostaviFormat(0, 1, 9999999, bPakuvFormat)

        bSumaFormat = NumTextBox.NajdiFormat(2, 2)

        bZaokrPCena = TekParam.ZaokrPcena

        bGranDanok = bVoForma.MojNar.GranDanok

        bZaokrSumaDok = bVoForma.MojNar.ZaokrSumaDok
        bZaokrSumaDokInterna = bVoForma.MojNar.ZaokrSumaDokInterna
        bZaokrStavkaDok = bVoForma.MojNar.ZaokrStavkaDok
    End Sub
    ''' <summary>
    ''' Row-change callback. It refreshes the price difference, writes the side-panel tariff and
    ''' rate into row OdRed, passes a status value starting at 0 through RStatus to PostaviBoja, and
    ''' saves edited fixed prices.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Call PresmRazlCena()

        MojList.Stavi("sifra_tar", OdRed, txtSifraTar.Text)
        MojList.Stavi("procosn", OdRed, lblProcOsn.Text)

        Dim wVraj As Integer = 0
        MojList.RStatus("rstatus", wVraj)
        MojList.PostaviBoja(wVraj)

        Call ZapisiFceAkoTreba()

        Return True

    End Function
    ''' <summary>
    ''' A row counts as empty when it is past the last row, has a blank article code, or has a
    ''' quantity within 0.0000001 of zero.
    ''' </summary>
    Private Function DaliEPrazenRed(ByVal KojRed As Integer) As Boolean
        Dim SKolic As Decimal

        If KojRed > MojList.BrojNaRedici Then Return True
        If MojList.Pole("sifra_art", KojRed).Trim = "" Then Return True

        SKolic = TxtVoDec(MojList.Pole("kolic", KojRed))

        If Math.Abs(SKolic) < 0.0000001 Then Return True

        Return False

    End Function
    ''' <summary>
    ''' The menu items run the card, stock, fixed-price, search and go-to-row handlers. The same
    ''' menu object is then assigned to eight editors.
    ''' </summary>
    Private Sub SrediDesnoMeni()
        Dim KorMeni As Menu.MenuItemCollection

        KorMeni = DesnoMeni.MenuItems
        KorMeni.Add(New MenuItem("Kartica", AddressOf PrikKartica))
        KorMeni.Add(New MenuItem("Kartica za komintent", AddressOf PrikSpecKart))
        KorMeni.Add(New MenuItem("Zaliha", AddressOf PrikZaliha))
        KorMeni.Add(New MenuItem("Zaliha po org.ed", AddressOf PrikSiteOeZaliha))
        KorMeni.Add(New MenuItem("Prikaz fiksni ceni", AddressOf PrikFce))
        KorMeni.Add(New MenuItem("Prebaraj po sifra artikl", AddressOf NajdiArtiklPoSifra))
        KorMeni.Add(New MenuItem("Odi na stavka br.", AddressOf OdiNaStavka))

        KorMeni = Nothing
        txtSifraArt.ContextMenu = Me.DesnoMeni
        txtImeArt.ContextMenu = Me.DesnoMeni

        txtEdMera.ContextMenu = Me.DesnoMeni

        txtKolic.ContextMenu = Me.DesnoMeni
        txtCena.ContextMenu = Me.DesnoMeni
        txtRabat.ContextMenu = Me.DesnoMeni
        txtPCena.ContextMenu = Me.DesnoMeni
        txtPakuv.ContextMenu = Me.DesnoMeni

    End Sub
    ''' <summary>
    ''' Opens the article card for the current code. For VlIzl "I" it passes MojNar.Sifra_Kup and
    ''' "I"; otherwise it passes a blank partner and "V".
    ''' </summary>
    Private Sub PrikSpecKart(ByVal sender As Object, ByVal e As System.EventArgs)
        If bVoForma.MojNar.VlIzl = "I" Then
            KarticaArtikalSamoVlez("G", "", txtSifraArt.Text.Trim, bVoForma.MojNar.Sifra_Kup, "", "", RastiOpagja.Opagjacki, TekParam.DefGrupaOrgZal, "I")
        Else
            KarticaArtikalSamoVlez("G", "", txtSifraArt.Text.Trim, "", "", "", RastiOpagja.Opagjacki, TekParam.DefGrupaOrgZal, "V")
        End If
    End Sub
    ''' <summary>
    ''' Asks for an org unit, starting from the form's value. Izbor.Opcii may change wOe, and a
    ''' blank answer falls back to the form's unit. If Opcii returns False, nothing opens.
    ''' </summary>
    Private Sub PrikKartica(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim wOe As String = bVoForma.txtSifra_oe.Text.Trim

        If Izbor.Opcii("KartArt", "OrgEd", wOe, "OrgEd", 3) Then
            If wOe.Trim = "" Then wOe = bVoForma.txtSifra_oe.Text.Trim
            KarticaArt("E", wOe, txtSifraArt.Text.Trim, "", "", "", RastiOpagja.Opagjacki, "", DaNe.Ne, "", DaNe.Ne)
        End If
    End Sub
    ''' <summary>
    ''' Toggles the fixed-price panel and recomputes its margins when it becomes visible.
    ''' </summary>
    Private Sub PrikFce(ByVal sender As Object, ByVal e As System.EventArgs)
        bFcePrikazan = Not bFcePrikazan
        Me.pnlFce.Visible = bFcePrikazan
        If bFcePrikazan Then Call PrikFceSite()
    End Sub
    Private Sub PrikZaliha(ByVal sender As Object, ByVal e As System.EventArgs)
        ZalihaTek("E", bVoForma.txtSifra_oe.Text.Trim, "", "", "", "", "", "", Podreduvanje.PoSifra, KojaZaliha.Pozitivni, DaNe.Da, DaNe.Da, "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, KojaCena.Osnovna, DaNe.Ne, DaNe.Da, DaNe.Ne, "6", DaNe.Da, "", "", "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, GrupirajPo.PoNisto, "", "", "", "", "", "", "", DaNe.Ne, "", "", "", "", "")
    End Sub
    ''' <summary>
    ''' Needs an article code. It opens the all-units stock dialog modally and disposes it after it
    ''' closes.
    ''' </summary>
    Private Sub PrikSiteOeZaliha(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim wSifArt As String = txtSifraArt.Text.Trim

        If wSifArt = "" Then Beep() : Exit Sub

        Dim wImeArt As String = txtImeArt.Text.Trim

        Dim mpo As New PrikZalSiteOe(wSifArt, wImeArt)
        mpo.ShowDialog()
        mpo.Dispose()

    End Sub

    Private Sub Privremeno(ByVal VoForma As Form)
        VoForma.KeyPreview = True

    End Sub
    ''' <summary>
    ''' Form-level function keys, whose meaning depends on bAktiven. With the grid expanded, F4, F5,
    ''' F7, F9 and F10 act on the current article or row; otherwise F4 and F10 call the form's own
    ''' actions. F6 moves focus between txtSifra_kup and the grid, and F11 jumps between the price
    ''' editors and the fixed-price panel.
    ''' </summary>
    Private Sub LstEdFrm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles bVoForma.KeyDown
        If e.KeyCode = Keys.F4 AndAlso e.Alt = False Then
            If bAktiven Then
                PrikKartica(sender, Nothing)
            Else
                bVoForma.PrevzOdDokAct()
            End If

            e.Handled = True

        ElseIf e.KeyCode = Keys.F5 Then
            If bAktiven Then
                OdiNaStavka(Nothing, Nothing)
                e.Handled = True
            End If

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
            End If

            e.Handled = True

        ElseIf e.KeyCode = Keys.F9 AndAlso e.Alt = False Then
            ' F5 and F9 are marked handled only in grid mode, so outside it they reach the focused
            ' control; F7 is always marked handled.
            If bAktiven Then
                PrikSpecKart(sender, Nothing)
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
            If bAktiven Then
                ' F11 enters the fixed-price panel only from cena, kolic or pcena, and only with
                ' an article present, remembering that field in bBeseVoTxt. Inside the panel
                ' Fce_Enter has cleared bAktiven, so the next F11 takes the Else branch and
                ' returns to that field.
                If bVoForma.ActiveControl Is txtCena OrElse bVoForma.ActiveControl Is txtKolic OrElse bVoForma.ActiveControl Is txtPCena Then
                    If txtSifraArt.Text.Trim <> "" Then
                        bBeseVoTxt = bVoForma.ActiveControl
                        bVoForma.ActiveControl = txtFceCena1
                    Else
                        Beep()
                    End If

                Else
                    Beep()
                End If

            Else
                Dim wAktivno As Control = bVoForma.ActiveControl
                If wAktivno Is txtFceCena1 OrElse wAktivno Is txtFceCena2 OrElse wAktivno Is txtFceCena3 OrElse wAktivno Is txtFceMarza1 OrElse wAktivno Is txtFceMarza2 OrElse wAktivno Is txtFceMarza3 OrElse wAktivno Is txtFceMarzaFak OrElse wAktivno Is txtFceCenaFak Then
                    VratiSeVoRedovnoPole()
                End If

            End If
            e.Handled = True

        End If

    End Sub
    ''' <summary>
    ''' Asks for a row number and moves to its sifra_art cell. Numbers outside 1..BrojNaRedici only
    ''' show a message.
    ''' </summary>
    Private Sub OdiNaStavka(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim WRed As Integer
        Dim ResBool As Boolean

        ResBool = Izbor.Opcii("prebaraj", "odi-na-stavka", WRed)
        If ResBool Then
            If WRed >= 1 AndAlso WRed <= MojList.BrojNaRedici Then
                MojList.OdiNaRedicaKolona(WRed, "sifra_art")
            Else
                MsgBox("Nepostoecki reden broj")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Asks for an article code and moves to the kolic cell of the first row whose code equals it
    ''' exactly, with no trimming. If no row matches, it reports that the article is not in the
    ''' document.
    ''' </summary>
    Private Sub NajdiArtiklPoSifra(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ResBool As Boolean
        Dim bRed As Integer
        Dim bVrednostString As String
        Dim WVrednostSifraKup As String

        ResBool = Izbor.Opcii("prebaraj", "artikl", WVrednostSifraKup, "KatArt", 5)
        If ResBool = True Then
            With MojList
                For bRed = 1 To MojList.BrojNaRedici
                    bVrednostString = .Pole("sifra_art", bRed)
                    If bVrednostString = WVrednostSifraKup Then
                        MsgBox("Redica: " & bRed.ToString)
                        MojList.OdiNaRedicaKolona(bRed, "kolic")
                        Exit Sub
                    End If
                Next bRed

                MsgBox("Artiklot ne e vo dokumentot")
            End With 'MojList
        End If
    End Sub
    Private Sub Dvizi()

        MojList.Location = New System.Drawing.Point(200, 200)

    End Sub
    ''' <summary>
    ''' Attaches focus and key handlers by hand: Pole_Enter and Pole_KeyDown for the grid editors,
    ''' and Fce_Enter for the eight fixed-price boxes. txtImeArt and txtEdMera get Enter but not
    ''' KeyDown, so Escape has no special effect there.
    ''' </summary>
    Private Sub DodajHandleri()

        AddHandler txtSifraArt.Enter, AddressOf Pole_Enter
        AddHandler txtImeArt.Enter, AddressOf Pole_Enter
        AddHandler txtEdMera.Enter, AddressOf Pole_Enter
        AddHandler txtKolic.Enter, AddressOf Pole_Enter
        AddHandler txtCena.Enter, AddressOf Pole_Enter
        AddHandler txtRabat.Enter, AddressOf Pole_Enter
        AddHandler txtCarProc.Enter, AddressOf Pole_Enter
        AddHandler txtPCena.Enter, AddressOf Pole_Enter
        AddHandler txtPakuv.Enter, AddressOf Pole_Enter
        AddHandler txtTekNabC.Enter, AddressOf Pole_Enter
        AddHandler txtDokNabC.Enter, AddressOf Pole_Enter
        AddHandler txtSrednaNabC.Enter, AddressOf Pole_Enter
        AddHandler txtTekProdC.Enter, AddressOf Pole_Enter
        AddHandler txtPrifPredlog.Enter, AddressOf Pole_Enter

        AddHandler txtSifraArt.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtKolic.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtCena.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtRabat.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtCarProc.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPCena.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPakuv.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtTekNabC.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtDokNabC.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtSrednaNabC.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtTekProdC.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPrifPredlog.KeyDown, AddressOf Pole_KeyDown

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
    ''' Escape returns the grid to the sifra_art cell, collapses the grid if it is expanded, and
    ''' moves focus to bVoForma.txtSifra_kup.
    ''' </summary>
    Private Sub Pole_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyValue = Keys.Escape Then
            MojList.VratiSeVoKelija("sifra_art")
            Call ProbajNazadStavki()
            bVoForma.ActiveControl = bVoForma.txtSifra_kup

        End If
    End Sub
    ''' <summary>
    ''' Remembers the focused editor for F11. With bGledajStavki set, it expands the grid on first
    ''' entry and does nothing more once the grid is expanded.
    ''' </summary>
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bBeseVoTxt = bVoForma.ActiveControl
        If bGledajStavki Then
            If bAktiven = True Then Exit Sub
            NapredStavki()
        End If

    End Sub

    Private Sub txtSifraTar_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraTar.Enter
        bBeseSifraTar = txtSifraTar.Text.Trim
    End Sub

    Private Sub txtMarza_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMarza.Enter
        bBeseProcMarza = TxtVoDec(txtMarza.Text)
    End Sub


    ''' <summary>
    ''' Collapses the grid only when auto-expand is on and the grid is expanded; otherwise nothing
    ''' changes.
    ''' </summary>
    Public Sub ProbajNazadStavki()
        If bGledajStavki Then
            If bAktiven Then
                NazadStavki()
            Else
                Exit Sub

            End If

        End If

    End Sub
    ''' <summary>
    ''' Expands the grid and sets the mode for the current document: fixed-price panels, column
    ''' editability and copy mode. It runs on every expansion, so it picks up changes to VlIzl,
    ''' PodTipNar or VleziCena made since the last one.
    ''' </summary>
    Private Sub NapredStavki()

        If TekParam.CeniFixKolku > 0 Then
            bFceAnaliza = True
            If bVoForma.MojNar.VlIzl = "I" Then
                pnlKoiCeni.Visible = True
            Else
                pnlKoiCeni.Visible = False
            End If

            If bVoForma.MojNar.VlIzl = "V" Then
                ' For VlIzl "V", FixCeProzor "D" or "V" shows the panel and "N" hides it, while
                ' any other value keeps the previous state, for example one set by PrikFce. For
                ' other VlIzl values, only "D" or "I" show it.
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

            ' FixCeProzor "N" also stops all fixed-price loading, recalculation and saving.
            If TekParam.FixCeProzor = "N" Then
                bFceAnaliza = False
            End If

            Me.pnlFce.Visible = bFcePrikazan
            If bFcePrikazan Then Call PrikFceSite()

        Else
            Me.pnlFce.Visible = False
            bFceAnaliza = False
        End If

        ' Expanded layout is 325 high at y 206, against 140 high at y 373 in NazadStavki.
        Me.pnlStavki.Location = New System.Drawing.Point(0, 206)
        Me.pnlStavki.Size = New System.Drawing.Size(890, 325)
        Me.pnlStavki.BringToFront()
        bAktiven = True

        Call PrikSumi()

        ' Copy mode is reset first and set again only in the one VlIzl "V" case below.
        bStaviNabCenaVoProd = False

        ' pcena editability works as follows. V with D or P leaves the previous setting, and V
        ' with C locks it. Other V sub-types lock it in copy mode and free it otherwise. Documents
        ' that are not V free it only for C.
        If bVoForma.MojNar.VlIzl = "V" Then
            If bVoForma.PodTipNar = "D" OrElse bVoForma.PodTipNar = "P" Then
            ElseIf bVoForma.PodTipNar = "C" Then
                MojList.PoleSetReadOnly("pcena", True)

            Else
                If bVoForma.MojNar.OeGM = "G" AndAlso TekParam.ProdCenaVlez = "N" Then
                    MojList.PoleSetReadOnly("pcena", True)
                    bStaviNabCenaVoProd = True
                Else
                    MojList.PoleSetReadOnly("pcena", False)
                End If

            End If

        Else
            If bVoForma.PodTipNar = "C" Then
                MojList.PoleSetReadOnly("pcena", False)
            Else
                MojList.PoleSetReadOnly("pcena", True)
            End If

        End If
        ' The discount is locked on every expansion; MojList_BaraAktiviranjePole can toggle rabat
        ' and pcena when the grid asks.
        MojList.PoleSetReadOnly("rabat", True)

        If bVoForma.PodTipNar = "K" OrElse VleziCena = "N" OrElse bVoForma.PodTipNar = "C" Then
            MojList.PoleSetReadOnly("cena", True)
        Else
            MojList.PoleSetReadOnly("cena", False)
        End If
        ' C documents also lock the article code and the two computed purchase columns, snabc and
        ' tekprodc, which PresmCeniKalk fills.
        If bVoForma.PodTipNar = "C" Then
            MojList.PoleSetReadOnly("sifra_art", True)

            MojList.PoleSetReadOnly("snabc", True)
            MojList.PoleSetReadOnly("tekprodc", True)

        End If

    End Sub
    ''' <summary>
    ''' Toggles read-only for rabat and pcena only; requests for other columns are ignored.
    ''' </summary>
    Private Sub MojList_BaraAktiviranjePole(ByVal KlucRedica As String) Handles MojList.BaraAktiviranjePole

        If KlucRedica = "rabat" OrElse KlucRedica = "pcena" Then
            MojList.PoleSetReadOnly(KlucRedica, Not MojList.PoleGetReadOnly(KlucRedica))
        End If
    End Sub
    ''' <summary>
    ''' Collapsed layout. It hides the fixed-price panel and clears bAktiven, which LstEdFrm_KeyDown
    ''' and Pole_Enter rely on.
    ''' </summary>
    Private Sub NazadStavki()
        Me.pnlStavki.Location = New System.Drawing.Point(0, 373)
        Me.pnlStavki.Size = New System.Drawing.Size(890, 140)
        Me.pnlStavki.BringToFront()

        Me.pnlFce.Visible = False

        bAktiven = False

    End Sub
    ''' <summary>
    ''' Loads the rows of MojNar into the grid. PresmCeniKalk runs first and may rewrite the
    ''' purchase and stock values in Stavki, so the grid shows the recalculated figures. Each array
    ''' follows the column order of OtvoriLista: pakuv starts blank, and marza, zaliha and tekcena
    ''' stay empty until the row is entered. One empty row is appended at the end.
    ''' </summary>
    Public Sub ZemiStavkiOdObj(ByVal MojNar As BazaNaracki)
        Dim BrRed As Integer
        Dim ArrLin() As String
        Dim redPromenlivi As String

        Call PresmCeniKalk(MojNar)

        ' Every loaded row gets the same status text from DobarRStatus.
        redPromenlivi = MojList.DobarRStatus

        Dim wText As String = ""

        MojList.PocniCrtanje()
        MojList.BrisiLista()
        With MojNar

            For BrRed = 0 To .Stavki.GetUpperBound(0)
                With .Stavki(BrRed)

                    ArrLin = New String() {.STSifra_Art, .STImeArt, .STSEdmera, wText, .STKolic.ToString, .STDokCena.ToString, .STUces.ToString, .STCarProc.ToString, .STTekNabC.ToString, .STDokNabC.ToString, _
                                           .STSrednaNabC.ToString, .STTekProdC.ToString, .STMagCena.ToString, .STPrifPredlog, .STNarIdOdNar.ToString, .STLokacija, .STKutijaBr, _
                                           redPromenlivi, .STPTar.ToString, .STPOsn.ToString, "", "", ""}

                    MojList.DodajRedica(ArrLin)
                End With
            Next BrRed


            MojList.DodajRedica()
            MojList.ZavrsiCrtanjeBezFokus()
            MojList.PocniBezFokus()

        End With 'MojNar

    End Sub

    ''' <summary>
    ''' Recalculates purchase values for C documents. Each row's discounted price × MojNar.Kurs goes
    ''' to STTempNabc. Transport and insurance are spread in proportion to value, the row's customs
    ''' percentage is added, and the rest of MojNar.Carina plus SiteTros and Spedicija is spread the
    ''' same way. The result is averaged with STTekProsC. STTempNabc is set for every row even when
    ''' the method stops early.
    ''' </summary>
    Private Sub PresmCeniKalk(ByVal MojNar As BazaNaracki)
        Dim BrRed As Integer
        Dim tekProdC As Decimal
        Dim tekNabC As Decimal
        Dim novaNabC As Decimal
        Dim koefTrosoc As Decimal
        Dim osOsn As Decimal

        Dim PrevozOsig As Decimal
        Dim TTr As Decimal
        Dim OsOsnarin As Decimal
        Dim carinaIznos As Decimal

        Dim KursNar As Decimal
        Dim OsPlusD As Decimal
        Dim ZbZadKol As Decimal
        Dim total As Decimal
        Dim Vrednost As Decimal
        Dim AmVred As Decimal
        Dim TotalX As Decimal
        Dim VrIzn As Decimal
        Dim ZbVrIzn As Decimal
        Dim TrosKol As Decimal

        KursNar = MojNar.Kurs

        For BrRed = 0 To MojNar.Stavki.GetUpperBound(0)
            With MojNar.Stavki(BrRed)
                'iznos vo valuta na dokumentot po kurs
                AmVred = (.STDokCena * (1 - .STUces / 100)) * KursNar

                .STTempNabc = AmVred

                VrIzn = AmVred * .STKolic

                ZbVrIzn = ZbVrIzn + VrIzn
            End With

        Next BrRed

        ' With a total value of zero or less, the method stops here. It stops at the next check
        ' for any PodTipNar other than "C" as well. The later divisions rely on ZbVrIzn being
        ' positive.
        If ZbVrIzn <= 0 Then
            Exit Sub
        End If

        If bVoForma.PodTipNar <> "C" Then Exit Sub

        ' Example: price 10, no discount, Kurs 2 and quantity 5 give 20 per unit and a value of
        ' 100. Transport plus insurance of 10 gives total 0.1, so the unit price becomes 22.
        OsOsnarin = MojNar.Prevoz + MojNar.Osiguruv

        total = OsOsnarin / ZbVrIzn

        If OsOsnarin <> 0 Then
            For BrRed = 0 To MojNar.Stavki.GetUpperBound(0)
                With MojNar.Stavki(BrRed)
                    .STTempNabc = .STTempNabc * (1 + total)

                End With
            Next BrRed
        End If

        TTr = 0
        TotalX = 0

        For BrRed = 0 To MojNar.Stavki.GetUpperBound(0)
            With MojNar.Stavki(BrRed)

                ' Customs per unit is STCarProc percent of the adjusted price: at 10, 22 gains 2.2
                ' and becomes 24.2. TTr sums it over quantities (11), and TotalX is the new value
                ' (121).
                TrosKol = (.STTempNabc * .STCarProc) / 100

                TTr = TTr + (TrosKol * .STKolic)
                .STTempNabc = .STTempNabc + TrosKol
                TotalX = TotalX + (.STTempNabc * .STKolic)
            End With
        Next BrRed


        ' Only the part of MojNar.Carina not already covered by row percentages is spread: Carina
        ' 11 minus TTr 11 leaves 0. With SiteTros plus Spedicija of 12.1, total is 0.1, so the
        ' unit gains 2.42 and OsPlusD is 26.62.
        carinaIznos = MojNar.Carina - TTr

        PrevozOsig = (MojNar.SiteTros + MojNar.Spedicija + carinaIznos)

        total = PrevozOsig / TotalX

        For BrRed = 0 To MojNar.Stavki.GetUpperBound(0)
            With MojNar.Stavki(BrRed)

                osOsn = .STTekProsC
                tekNabC = .STTekKolic
                tekProdC = .STTekProdC
                novaNabC = .STKolic
                VrIzn = .STTempNabc
                koefTrosoc = VrIzn * total

                OsPlusD = (VrIzn + koefTrosoc)

                ' Weighted average of OsPlusD (weight STKolic) and STTekProsC (weight STTekKolic):
                ' 5 at 26.62 and 5 at 20 give 23.31. A zero total weight or a negative result
                ' yields 0.
                ZbZadKol = ((OsPlusD * novaNabC) + (osOsn * tekNabC))


                If novaNabC + tekNabC <> 0 Then
                    Vrednost = ZbZadKol / (novaNabC + tekNabC)
                Else
                    Vrednost = 0
                End If

                If Vrednost <= 0 Then
                    Vrednost = 0
                End If

                .STSrednaNabC = Math.Round(Vrednost, 2)

                ' Stock price = average × (1 + STMarzaGol/100) × (1 + STPOsn/100), rounded to a
                ' whole number. STTekNabC keeps STTekProsC, and STDokNabC keeps OsPlusD.
                Vrednost = Math.Round(.STSrednaNabC * (1 + (.STMarzaGol / 100)) * (1 + (.STPOsn / 100)), 0)

                .STMagCena = Vrednost
                .STTekNabC = osOsn
                .STDokNabC = OsPlusD
            End With
        Next BrRed

    End Sub
    ''' <summary>
    ''' Counts rows that have an article code but a blank location and reports the count in a
    ''' message; rows without an article are ignored.
    ''' </summary>
    Public Sub ProvPrazniLokac()
        Dim WRed As Integer
        Dim WBrRed As Integer = 0
        Dim swLok As String

        For WRed = 1 To MojList.BrojNaRedici
            If MojList.Pole("sifra_art", WRed).Trim <> "" Then
                swLok = MojList.Pole("lokacija", WRed).Trim
                If swLok = "" Then
                    WBrRed = WBrRed + 1
                End If
            End If
        Next WRed


        If WBrRed > 0 Then
            MsgBox("Ima " & WBrRed.ToString & " prazni lokacii")
        End If
    End Sub

    ''' <summary>
    ''' Copies every row with an article code into a new StaNaracki array and replaces MojNar.Stavki
    ''' with it. Blank rows are skipped, and STRBr renumbers from 1 without gaps. If no row
    ''' qualifies, KBazaRed is never allocated and Stavki becomes Nothing.
    ''' </summary>
    Public Sub ZacuvajStavkiVoObj(ByVal MojNar As BazaNaracki, ByVal wKod_Danok As String)
        Dim bRed As Integer
        Dim RCount As Integer = 0
        Dim KBazaRed As StaNaracki()
        Dim RCountRabat As Boolean = False

        If MojNar.VlIzl = "V" Then RCountRabat = True

        For bRed = 1 To MojList.BrojNaRedici
            If MojList.Pole("sifra_art", bRed).Trim <> "" Then

                RCount = RCount + 1
                Dim ExRed As Integer = RCount - 1
                ' The array grows by one with ReDim Preserve for each copied row, so earlier
                ' entries keep their values.
                ReDim Preserve KBazaRed(RCount - 1)

                KBazaRed(ExRed).STRBr = RCount
                KBazaRed(ExRed).STSifra_Art = MojList.Pole("sifra_art", bRed)
                KBazaRed(ExRed).STKolic = TxtVoDec(MojList.Pole("kolic", bRed))
                KBazaRed(ExRed).STDokCena = TxtVoDec(MojList.Pole("cena", bRed))
                KBazaRed(ExRed).STMagCena = TxtVoDec(MojList.Pole("pcena", bRed))
                KBazaRed(ExRed).STPOsn = TxtVoDec(MojList.Pole("procosn", bRed))
                ' wKod_Danok "C" zeroes STPOsnPren and, for VlIzl "I", STPOsn as well; otherwise
                ' STPOsnPren copies the row rate.
                If wKod_Danok = "C" Then
                    KBazaRed(ExRed).STPOsnPren = 0
                    If MojNar.VlIzl = "I" Then KBazaRed(ExRed).STPOsn = 0

                Else
                    KBazaRed(ExRed).STPOsnPren = KBazaRed(ExRed).STPOsn

                End If

                KBazaRed(ExRed).STPTar = MojList.Pole("sifra_tar", bRed)
                KBazaRed(ExRed).STUces = TxtVoDec(MojList.Pole("rabat", bRed))
                ' The tax-basis flags come from the header check boxes at save time and are the
                ' same for every row.
                If bVoForma.chkSoDanok.CheckState = CheckState.Checked Then
                    KBazaRed(ExRed).STDanDokCena = "D"
                Else
                    KBazaRed(ExRed).STDanDokCena = "N"
                End If

                If bVoForma.chkMagSoDanok.CheckState = CheckState.Checked Then
                    KBazaRed(ExRed).STDanMagCena = "D"
                Else
                    KBazaRed(ExRed).STDanMagCena = "N"
                End If

                KBazaRed(ExRed).STCenaIznos = "N"
                KBazaRed(ExRed).STNarIdOdNar = TxtVoInt(MojList.Pole("naridodnar", bRed))
                KBazaRed(ExRed).STLokacija = MojList.Pole("lokacija", bRed)
                KBazaRed(ExRed).STKutijaBr = MojList.Pole("kutijabr", bRed)
                KBazaRed(ExRed).STCarProc = TxtVoDec(MojList.Pole("carproc", bRed))
                KBazaRed(ExRed).STDrugiTros = 0
                KBazaRed(ExRed).STTekNabC = TxtVoDec(MojList.Pole("teknabc", bRed))
                KBazaRed(ExRed).STDokNabC = TxtVoDec(MojList.Pole("doknabc", bRed))
                KBazaRed(ExRed).STSrednaNabC = TxtVoDec(MojList.Pole("snabc", bRed))
                KBazaRed(ExRed).STTekProdC = TxtVoDec(MojList.Pole("tekprodc", bRed))
                KBazaRed(ExRed).STPrifPredlog = MojList.Pole("prifpredl", bRed)

                ' Serial, name and unit fields are saved blank; the grid's name and unit columns
                ' are not copied into them.
                KBazaRed(ExRed).STKontrSer = ""
                KBazaRed(ExRed).STImeMat = ""
                KBazaRed(ExRed).STEdMera = ""

            End If

        Next

        MojNar.Stavki = KBazaRed


    End Sub
    ''' <summary>
    ''' Resets the grid to a single empty row and collapses it.
    ''' </summary>
    Public Sub StavkiOdPocetok()

        MojList.PocniCrtanje()
        MojList.BrisiLista()
        MojList.DodajRedica()
        MojList.ZavrsiCrtanje()
        MojList.Pocni()
        Call NazadStavki()

    End Sub
    ''' <summary>
    ''' Enter in the margin box, and likewise in the tariff box below, is swallowed and returns
    ''' focus to the grid cell.
    ''' </summary>
    Private Sub txtMarza_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMarza.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            e.Handled = True
            MojList.VratiSeVoKelija()
        End If

    End Sub
    Private Sub txtSifraTar_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSifraTar.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            e.Handled = True
            MojList.VratiSeVoKelija()
        End If

    End Sub
    ''' <summary>
    ''' Tax factor for txtCena: 1 + rate/100 from the procosn editor, e.g. 20 gives 1.2.
    ''' </summary>
    Private Function TekArtFaktorDanok() As Decimal
        Return 1 + (TxtVoDec(txtPloviProcOsn.Text) / 100)
    End Function

    ''' <summary>
    ''' Stores a changed margin for the article via SP_IzmeniMarza, unless the code is blank or
    ''' TekParam.MarzaOdMatVoArt is "N". A non-zero return value is shown together with the
    ''' procedure name and the code.
    ''' </summary>
    Private Sub AzurProcMarza(ByVal wSifArt As String, ByVal SegaMarza As Decimal)
        If wSifArt.Trim = "" Then Exit Sub
        If TekParam.MarzaOdMatVoArt = "N" Then Exit Sub

        Dim selCmd As New SqlClient.SqlCommand()

        Dim cmdText As String = "SP_IzmeniMarza"

        With selCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = cmdText
            .Connection = cn

            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
            .Parameters.Add(New SqlParameter("@proc_marza", SegaMarza))

            .Parameters("@proc_marza").Scale = 4

            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

            .ExecuteNonQuery()

            If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then

            Else
                MsgBox(cmdText & " " & wSifArt.Trim & ": " & Convert.ToInt32(.Parameters("@Greska").Value).ToString())
            End If

        End With

    End Sub
    ''' <summary>
    ''' Looks the tariff up through BazaTarifi.Podigni. ProcOsn is set only on success, so callers
    ''' check the result before using it.
    ''' </summary>
    Private Function NajdiProcOsnOdTar(ByVal Sifra_Tar As String, ByRef ProcOsn As Decimal) As Boolean
        Dim wTar As New BazaTarifi
        Dim wGreska As Greski

        Dim wRes As Boolean

        wRes = wTar.Podigni(Sifra_Tar.Trim, PodigniOpcii.Postoecki, wGreska)

        If wRes Then
            ProcOsn = wTar.ProcOsn
        End If

        Return wRes

    End Function

    Private Sub PresmFixProdCena(ByRef Cena As Decimal, ByVal selCmd As SqlClient.SqlCommand)

        Dim WProcOsn As Decimal

        If btnCena1.Checked Then
            Cena = ObjVoDec(selCmd.Parameters("@dogcena").Value)

            If TekParam.Cena1SoDanok = "D" And bVoForma.chkSoDanok.Checked = False Then
                WProcOsn = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
                Cena = Cena / (1 + (WProcOsn / 100))

            ElseIf TekParam.Cena1SoDanok = "N" And bVoForma.chkSoDanok.Checked = True Then

                WProcOsn = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
                Cena = Cena * (1 + (WProcOsn / 100))
            End If

        ElseIf btnCena2.Checked Then
            Cena = ObjVoDec(selCmd.Parameters("@malcena").Value)

            If TekParam.Cena2SoDanok = "D" And bVoForma.chkSoDanok.Checked = False Then
                WProcOsn = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
                Cena = Cena / (1 + (WProcOsn / 100))

            ElseIf TekParam.Cena2SoDanok = "N" And bVoForma.chkSoDanok.Checked = True Then

                WProcOsn = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
                Cena = Cena * (1 + (WProcOsn / 100))
            End If

        ElseIf btnCena3.Checked Then
            Cena = ObjVoDec(selCmd.Parameters("@gotcena").Value)

            If TekParam.Cena3SoDanok = "D" And bVoForma.chkSoDanok.Checked = False Then
                WProcOsn = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
                Cena = Cena / (1 + (WProcOsn / 100))

            ElseIf TekParam.Cena3SoDanok = "N" And bVoForma.chkSoDanok.Checked = True Then

                WProcOsn = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
                Cena = Cena * (1 + (WProcOsn / 100))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Brings the fixed-price panel to the front and refreshes its margins.
    ''' </summary>
    Private Sub PrikFceSite()
        Me.pnlFce.BringToFront()
        Call FcePresm()
    End Sub
    ''' <summary>
    ''' Loads the four fixed prices into the panel and keeps them in the bBese* fields as the
    ''' baseline for ZapisiFceAkoTreba. It does nothing when bFceAnaliza is False.
    ''' </summary>
    Private Sub FceNapolni(ByVal selCmd As SqlClient.SqlCommand)
        If Me.bFceAnaliza = False Then Exit Sub
        bBeseDogCena = ObjVoDec(selCmd.Parameters("@dogcena").Value)
        bBeseMalCena = ObjVoDec(selCmd.Parameters("@malcena").Value)
        bBeseGotCena = ObjVoDec(selCmd.Parameters("@gotcena").Value)
        bBeseFakturna = ObjVoDec(selCmd.Parameters("@fakturna").Value)

        txtFceCena1.Text = bBeseDogCena.ToString("0.00")
        txtFceCena2.Text = bBeseMalCena.ToString("0.00")
        txtFceCena3.Text = bBeseGotCena.ToString("0.00")

        txtFceCenaFak.Text = bBeseFakturna.ToString("0.00")
    End Sub
    ''' <summary>
    ''' Called from OdiVoNovRed. It saves the panel prices through sp_PostaviCeni for the code in
    ''' txtSifraArt only when analysis is on, the code is present and a price differs from the
    ''' loaded one. A non-zero return value beeps and shows a message.
    ''' </summary>
    Private Sub ZapisiFceAkoTreba()
        If bFceAnaliza = False Then Exit Sub

        Dim NovaCena1 As Decimal = TxtVoDec(txtFceCena1.Text)
        Dim NovaCena2 As Decimal = TxtVoDec(txtFceCena2.Text)
        Dim NovaCena3 As Decimal = TxtVoDec(txtFceCena3.Text)
        Dim NovaCenaFak As Decimal = TxtVoDec(txtFceCenaFak.Text)
        Dim wTekSifraArt As String = txtSifraArt.Text.Trim
        If wTekSifraArt = "" Then Exit Sub
        If NovaCena1 = bBeseDogCena AndAlso NovaCena2 = bBeseMalCena AndAlso NovaCena3 = bBeseGotCena AndAlso NovaCenaFak = bBeseFakturna Then Exit Sub
        'azuriraj gi novite ceni
        Dim selCmd As New SqlClient.SqlCommand()
        Dim cmdText As String = "sp_PostaviCeni"

        With selCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = cmdText
            .Connection = cn

            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@sifra_art", wTekSifraArt))
            .Parameters.Add(New SqlParameter("@dogcena", NovaCena1))
            .Parameters("@dogcena").Scale = 4

            .Parameters.Add(New SqlParameter("@malcena", NovaCena2))
            .Parameters("@malcena").Scale = 4

            .Parameters.Add(New SqlParameter("@gotcena", NovaCena3))
            .Parameters("@gotcena").Scale = 4

            .Parameters.Add(New SqlParameter("@fakturna", NovaCenaFak))
            .Parameters("@fakturna").Scale = 4

            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

            .ExecuteNonQuery()

            If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then

            Else
                Beep()
                MsgBox("Fiksnite ceni ne se zapisani")
            End If
        End With

    End Sub
    ''' <summary>
    ''' Recomputes the net purchase value and the margin of each fixed price. It is skipped unless
    ''' analysis is on, the panel is shown and VlIzl is not "I". Example: 100 with a 10 discount
    ''' gives 90; with bFceSoDan "D", an untaxed document and rate 20, it becomes 108 and is shown
    ''' as the purchase value.
    ''' </summary>
    Private Sub FcePresm()
        If bFceAnaliza = False Then Exit Sub
        If bFcePrikazan = False Then Exit Sub
        If bVoForma.MojNar.VlIzl = "I" Then Exit Sub

        Dim wCenaNabRab As Decimal = TxtVoDec(txtCena.Text) * (1 - (TxtVoDec(txtRabat.Text) / 100))
        Dim wPOsn As Decimal = TxtVoDec(Me.lblProcOsn.Text)
        If bFceSoDan = "D" AndAlso bVoForma.chkSoDanok.CheckState = CheckState.Unchecked Then
            'nabavna so dan, dokument bez dan
            wCenaNabRab = wCenaNabRab * (1 + wPOsn / 100)

        ElseIf bFceSoDan = "N" AndAlso bVoForma.chkSoDanok.CheckState = CheckState.Checked Then
            'nabavna bez dan, dokument so dan
            wCenaNabRab = wCenaNabRab / (1 + wPOsn / 100)

        End If

        lblFceCenaNabVredn.Text = Decimal.Round(wCenaNabRab, 2).ToString("0.00")

        ' One row per configured fixed price; the fakturna row uses price 1's tax flag.
        If TekParam.CeniFixKolku > 0 Then
            Call FcePresmEdenRed(TekParam.Cena1SoDanok, Me.txtFceCena1, txtFceMarza1, bFceSoDan, wCenaNabRab, wPOsn)
        End If
        If TekParam.CeniFixKolku > 1 Then
            Call FcePresmEdenRed(TekParam.Cena2SoDanok, txtFceCena2, txtFceMarza2, bFceSoDan, wCenaNabRab, wPOsn)
        End If
        If TekParam.CeniFixKolku > 2 Then
            Call FcePresmEdenRed(TekParam.Cena3SoDanok, txtFceCena3, txtFceMarza3, bFceSoDan, wCenaNabRab, wPOsn)
        End If
        If TekParam.FakturnaSifrovnik = "D" Then
            Call FcePresmEdenRed(TekParam.Cena1SoDanok, txtFceCenaFak, txtFceMarzaFak, bFceSoDan, wCenaNabRab, wPOsn)
        End If

    End Sub
    ''' <summary>
    ''' Margin of a fixed price over the purchase value, after bringing the fixed price to the
    ''' purchase basis. Example: 135 with both bases "D" and a purchase value of 108 gives (135/108
    ''' − 1) × 100 = 25.00. A purchase value of 0 clears the margin instead of dividing.
    ''' </summary>
    Private Sub FcePresmEdenRed(ByVal wDanProdCena As String, ByVal txtProdCenaFix As NumTextBox, ByVal txtProcMarzaFix As NumTextBox, ByVal wDanNab As String, ByVal wNabCena As Decimal, ByVal wPosn As Decimal)
        If wNabCena = 0 Then
            txtProcMarzaFix.Text = ""
            Exit Sub
        End If

        Dim WVred As Decimal
        Dim WProc As Decimal

        WVred = TxtVoDec(txtProdCenaFix.Text)
        If wDanProdCena = "D" AndAlso wDanNab = "N" Then
            WVred = WVred / (1 + wPosn / 100)
        ElseIf wDanProdCena = "N" AndAlso wDanNab = "D" Then
            WVred = WVred * (1 + wPosn / 100)
        End If

        WProc = Math.Round((((WVred / wNabCena) - 1) * 100), 2)
        txtProcMarzaFix.Text = WProc.ToString("0.00")

    End Sub
    ''' <summary>
    ''' Inverse of FcePresmEdenRed: from a margin, it builds the fixed price on its own tax basis
    ''' and rounds it to wZaokr places before display. Example: purchase 108, margin 25 and the same
    ''' basis give 135.00. A purchase value of 0 leaves the price unchanged.
    ''' </summary>
    Private Sub FcePresmEdenRed_Prod(ByVal wDanProdCena As String, ByVal txtProdCenaFix As NumTextBox, ByVal txtProcMarzaFix As NumTextBox, ByVal wDanNab As String, ByVal wNabCena As Decimal, ByVal wPosn As Decimal, ByVal wZaokr As Int32)
        If wNabCena = 0 Then Exit Sub

        Dim WProd As Decimal
        Dim WProc As Decimal = TxtVoDec(txtProcMarzaFix.Text)

        WProd = wNabCena
        If wDanProdCena = "D" AndAlso wDanNab = "N" Then
            WProd = WProd * (1 + wPosn / 100)
        ElseIf wDanProdCena = "N" AndAlso wDanNab = "D" Then
            WProd = WProd / (1 + wPosn / 100)
        End If
        WProd = Math.Round((WProd * (1 + WProc / 100)), wZaokr)
        txtProdCenaFix.Text = WProd.ToString("0.00")

    End Sub
    ''' <summary>
    ''' Each price box recalculates its margin on validation, and each margin box recalculates its
    ''' price. Both read the purchase value from lblFceCenaNabVredn as last shown by FcePresm.
    ''' </summary>
    Private Sub txtFceCena1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFceCena1.Validated
        Call FcePresmEdenRed(TekParam.Cena1SoDanok, Me.txtFceCena1, txtFceMarza1, bFceSoDan, TxtVoDec(Me.lblFceCenaNabVredn.Text), TxtVoDec(Me.lblProcOsn.Text))
    End Sub
    Private Sub txtFceMarza1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFceMarza1.Validated
        Call FcePresmEdenRed_Prod(TekParam.Cena1SoDanok, Me.txtFceCena1, txtFceMarza1, bFceSoDan, TxtVoDec(Me.lblFceCenaNabVredn.Text), TxtVoDec(Me.lblProcOsn.Text), TekParam.Cena1Zaokr)
    End Sub
    Private Sub txtFceCena2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFceCena2.Validated
        Call FcePresmEdenRed(TekParam.Cena2SoDanok, Me.txtFceCena2, txtFceMarza2, bFceSoDan, TxtVoDec(Me.lblFceCenaNabVredn.Text), TxtVoDec(Me.lblProcOsn.Text))
    End Sub
    Private Sub txtFceMarza2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFceMarza2.Validated
        Call FcePresmEdenRed_Prod(TekParam.Cena2SoDanok, Me.txtFceCena2, txtFceMarza2, bFceSoDan, TxtVoDec(Me.lblFceCenaNabVredn.Text), TxtVoDec(Me.lblProcOsn.Text), TekParam.Cena2Zaokr)
    End Sub
    Private Sub txtFceCena3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFceCena3.Validated
        Call FcePresmEdenRed(TekParam.Cena3SoDanok, Me.txtFceCena3, txtFceMarza3, bFceSoDan, TxtVoDec(Me.lblFceCenaNabVredn.Text), TxtVoDec(Me.lblProcOsn.Text))
    End Sub
    Private Sub txtFceMarza3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFceMarza3.Validated
        Call FcePresmEdenRed_Prod(TekParam.Cena3SoDanok, Me.txtFceCena3, txtFceMarza3, bFceSoDan, TxtVoDec(Me.lblFceCenaNabVredn.Text), TxtVoDec(Me.lblProcOsn.Text), TekParam.Cena3Zaokr)
    End Sub
    Private Sub txtFceCenaFak_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFceCenaFak.Validated
        Call FcePresmEdenRed(TekParam.Cena1SoDanok, Me.txtFceCenaFak, txtFceMarzaFak, bFceSoDan, TxtVoDec(Me.lblFceCenaNabVredn.Text), TxtVoDec(Me.lblProcOsn.Text))
    End Sub
    Private Sub txtFceMarzaFak_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFceMarzaFak.Validated
        Call FcePresmEdenRed_Prod(TekParam.Cena1SoDanok, Me.txtFceCenaFak, txtFceMarzaFak, bFceSoDan, TxtVoDec(Me.lblFceCenaNabVredn.Text), TxtVoDec(Me.lblProcOsn.Text), TekParam.Cena1Zaokr)
    End Sub

    ''' <summary>
    ''' Entering the panel clears bAktiven, so function keys act in non-grid mode while focus is
    ''' here. Without an article it beeps and sends focus back.
    ''' </summary>
    Private Sub Fce_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bAktiven = False
        If txtSifraArt.Text.Trim = "" Then
            Beep()
            VratiSeVoRedovnoPole()
        End If

    End Sub
    ''' <summary>
    ''' Leaving the panel returns focus to the remembered grid editor.
    ''' </summary>
    Private Sub pnlFce_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles pnlFce.Validating

        VratiSeVoRedovnoPole()

    End Sub
    Private Sub VratiSeVoRedovnoPole()
        If bBeseVoTxt Is Nothing Then
            bVoForma.ActiveControl = txtCena
        Else
            bVoForma.ActiveControl = bBeseVoTxt
        End If

    End Sub

    ''' <summary>
    ''' Exit callback of kolic: it refreshes packages when an article is present and always
    ''' refreshes the line total. The stock check applies only for documents that are not V, have a
    ''' non-negative Znak, and where TekParam.IzlezDozvNegZal is not "D". It warns but still returns
    ''' True, so the quantity is kept.
    ''' </summary>
    Private Function txtKolic_Izlez() As Boolean
        If txtSifraArt.Text.Trim <> "" Then Call PresmPakuv()

        PresmDanEdIVkupno()

        If txtSifraArt.Text.Trim = "" OrElse bVoForma.MojNar.VlIzl = "V" OrElse bVoForma.MojNar.Znak < 0 OrElse TekParam.IzlezDozvNegZal = "D" Then Return True

        Dim Kolic, Saldo, RG, NovaZal As Decimal
        Kolic = TxtVoDec(txtKolic.Text)
        Saldo = TxtVoDec(lblTekSost.Text)
        RG = TxtVoDec(lblTekRez.Text)
        NovaZal = Saldo - RG
        ' Available = stock minus reserved: stock 15 and reserved 4 leave 11, so a quantity of 12
        ' warns. The 0.000001 margin absorbs rounding, and one Sifra_Nar value is exempt.
        If Kolic > (NovaZal + 0.000001) AndAlso bVoForma.MojNar.Sifra_Nar <> "120" Then
            Beep()
            Msg.Kazi("nedovolna-zaliha")
        End If

        Return True

    End Function
    ''' <summary>
    ''' Packages = quantity ÷ bTekFaktor when package entry is on: 24 with a factor of 12 gives 2.
    ''' </summary>
    Private Sub PresmPakuv()
        If bVoForma.PakuvMaska = "D" AndAlso bTekFaktor > 0 Then
            Dim iznk As Decimal = TxtVoDec(txtKolic.Text)
            txtPakuv.Text = (iznk / bTekFaktor).ToString(bPakuvFormat)
        End If
    End Sub
    ''' <summary>
    ''' Reverse of PresmPakuv: 3 packages at factor 12 set the quantity to 36. A package count of 0
    ''' or less leaves the quantity alone, but the line total is still recomputed.
    ''' </summary>
    Private Sub txtPakuv_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPakuv.Validated
        If txtSifraArt.Text.Trim = "" Then Exit Sub
        If bTekFaktor <= 0 Then Exit Sub

        Dim ipk As Decimal = TxtVoDec(txtPakuv.Text)
        If ipk > 0 Then txtKolic.Text = (ipk * bTekFaktor).ToString(bKolicFormat)
        PresmDanEdIVkupno()

    End Sub
    ''' <summary>
    ''' Only stores the flags; they take effect on the next NapredStavki.
    ''' </summary>
    Public Sub PredvideniCeniStavi(ByVal wVleziCena As String, ByVal wVleziCenaM As String)
        VleziCena = wVleziCena
        VleziCenaM = wVleziCenaM
    End Sub

    Private Sub NapolniRezerv(ByVal wSifArt As String)
        Dim selCmd As New SqlClient.SqlCommand
        Dim cmdText As String = "SP_sonar"
        Dim WSRez As Decimal

        With selCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = cmdText
            .Connection = cn

            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
            .Parameters.Add(New SqlParameter("@sifra_oe", TxtVoInt16(Me.bVoForma.txtSifra_oe.Text)))

            If Me.bVoForma.PodTipNar = "K" Then
                .Parameters.Add(New SqlParameter("@sifra_grnar", 1))
            ElseIf Me.bVoForma.PodTipNar = "D" Then
                .Parameters.Add(New SqlParameter("@sifra_grnar", 2))
            Else
                .Parameters.Add(New SqlParameter("@sifra_grnar", 3))
            End If
            .Parameters.Add(New SqlParameter("@vlez", SqlDbType.Decimal))
            .Parameters("@vlez").Direction = ParameterDirection.Output
            .Parameters("@vlez").Scale = 4

            .Parameters.Add(New SqlParameter("@izlez", SqlDbType.Decimal))
            .Parameters("@izlez").Direction = ParameterDirection.Output
            .Parameters("@izlez").Scale = 4

            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

            .ExecuteNonQuery()

            If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                WSRez = ObjVoDec(selCmd.Parameters("@vlez").Value) - ObjVoDec(selCmd.Parameters("@izlez").Value)
                ' @vlez 2 and @izlez 6 give 4, which txtKolic_Izlez subtracts from stock.
                WSRez = -WSRez
                lblTekRez.Text = WSRez.ToString(bKolicFormat)
            End If

        End With

    End Sub
    ''' <summary>
    ''' For K documents, sets the discount to the sub-group discount for bVoForma.KomintTipKup plus
    ''' the document-wide discount, so 5 and 3 give 8. A non-zero return leaves the discount
    ''' unchanged.
    ''' </summary>
    Private Sub VidiRabatPoPodgr(ByVal wSifArt As String)
        Dim WRabat, WPoPodgr As Decimal
        Dim bPosebni As Boolean = False

        Dim selCmd As New SqlClient.SqlCommand
        Dim cmdText As String = "SP_DajRabatZaTipKup"

        With selCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = cmdText
            .Connection = cn

            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@tipkup", bVoForma.KomintTipKup))
            .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))

            .Parameters.Add(New SqlParameter("@uces", SqlDbType.Decimal, 40))
            .Parameters("@uces").Direction = ParameterDirection.Output
            .Parameters("@uces").Scale = 4

            .Parameters.Add(New SqlParameter("@uces2", SqlDbType.Decimal, 40))
            .Parameters("@uces2").Direction = ParameterDirection.Output
            .Parameters("@uces2").Scale = 4

            .Parameters.Add(New SqlParameter("@uces3", SqlDbType.Decimal, 40))
            .Parameters("@uces3").Direction = ParameterDirection.Output
            .Parameters("@uces3").Scale = 4

            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

            .ExecuteNonQuery()

            If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                WPoPodgr = ObjVoDec(selCmd.Parameters("@Uces").Value)
                WRabat = TxtVoDec(bVoForma.txtUces.Text)
                txtRabat.Text = (WPoPodgr + WRabat).ToString()

            End If

        End With
    End Sub
    ''' <summary>
    ''' Writes the article's location from BazaArtikl to the row and its editor. If Podigni fails,
    ''' the location stays as it was.
    ''' </summary>
    Private Sub NapolniLokac(ByVal wSifArt As String)
        Dim MatwArt As New BazaArtikl
        Dim wGreska As Greski

        If MatwArt.Podigni(wSifArt, PodigniOpcii.Postoecki, wGreska) Then
            Dim wLokacija As String = MatwArt.Lokacija
            MojList.Stavi("lokacija", wLokacija)
            txtLokacija.Text = wLokacija
        End If
    End Sub
    ''' <summary>
    ''' Replaces all grid rows with suggested quantities from sp_ProdPoMesSoNarac, for the period
    ''' from DatVre.PrvDatumGod(Now) to today and optionally limited to one sub-group. Each
    ''' suggestion is ProsNedProd × (Period_Nar + Period_Sigurno) − KolicNar − the KolicZaliha
    ''' column of the current month.
    ''' </summary>
    Public Sub PrevzOdSpecIzv(ByVal wPodgr As String)
        Dim selCmd As New SqlClient.SqlCommand
        Dim cmdText As String = "sp_ProdPoMesSoNarac"
        Dim Des, Dno As Date

        Des = DatVre.PrvDatumGod(Now)
        Dno = Date.Today

        With selCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = cmdText

            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Datum_od", Convert.ToDateTime(Des)))
            .Parameters.Add(New SqlParameter("@Datum_do", Convert.ToDateTime(Dno)))
            .Parameters.Add(New SqlParameter("@Sifra_OEProd", "'1'"))

            If wPodgr <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", wPodgr))
            End If

            Dim dr As SqlClient.SqlDataReader = .ExecuteReader
            Dim wSifArt As String
            Dim wImematKod As String
            Dim WKol As Decimal
            Dim wRezNar As Decimal
            Dim wKolPoCM As Decimal
            Dim wPeriod_Nar, wPeriod_Sigurno As Decimal
            Dim wPeriodZalDec As Decimal
            Dim ArLin() As String

            MojList.PocniCrtanje()
            MojList.BrisiLista()

            Dim redPromenlivi As String

            redPromenlivi = MojList.DobarRStatus

            While dr.Read

                wSifArt = dr("Sifra_art").ToString
                wImematKod = dr("Imeart").ToString
                wKolPoCM = ObjVoDec(dr("ProsNedProd"))
                WKol = ObjVoDec(dr("KolicNar"))
                wPeriod_Nar = ObjVoDec(dr("Period_Nar"))
                wPeriod_Sigurno = ObjVoDec(dr("Period_Sigurno"))
                ' The stock column is chosen by today's month number, e.g. KolicZaliha3 in the
                ' third month.
                wPeriodZalDec = ObjVoDec(dr("KolicZaliha" & Dno.Month.ToString))
                wRezNar = (wKolPoCM * (wPeriod_Nar + wPeriod_Sigurno)) - WKol - wPeriodZalDec

                ' Only positive suggestions become rows: anything up to 1 is raised to 1, and
                ' larger values are rounded to whole units. Example: 4 × (3 + 1) − 5 − 6 = 5; a
                ' result of 0.4 becomes 1; −2 is skipped.
                If wRezNar > 0 Then
                    If wRezNar <= 1 Then
                        wRezNar = 1
                    Else
                        wRezNar = Decimal.Round(wRezNar, 0)
                    End If
                    ' Row array in the OtvoriLista column order: code, name, quantity, zeroed
                    ' numeric columns, the status from DobarRStatus, and fixed literal values in
                    ' the sifra_tar and procosn positions.
                    ArLin = New String() {wSifArt, wImematKod, "", "", wRezNar.ToString, "0", "0", "0", "0", "0", "0", "0", "0", "", "0", "", "", _
                                                   redPromenlivi, "1", "18", "", "", ""}
                    MojList.DodajRedica(ArLin)
                End If

            End While

            ' The reader is closed before the final empty row is added and drawing finishes
            ' without moving focus.
            dr.Close()
            dr = Nothing

            MojList.DodajRedica()
            MojList.ZavrsiCrtanjeBezFokus()
            MojList.PocniBezFokus()
        End With
    End Sub
End Class
