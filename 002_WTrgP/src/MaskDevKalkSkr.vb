' Implements a Windows Forms data-entry screen for a document of type "132". Its rows hold an
' article, a quantity, a price in the currency named in txtSifVal, a discount, customs data and a
' selling price. Header fields write straight into the bound MojDevKalk object in their Validated
' handlers. Grid rows live in lstStavki and are copied to and from MojDevKalk.MatDevStavki by
' DodeliMatStavki (loading) and ProveriStavki (saving). When the article code changes,
' NajdiDodPolinja and SpecDodPolinja call stored procedures to fill the tariff, the customs
' number, the prices and the stock into hidden grid columns. The detail group box then mirrors
' those columns. Key handlers on the form switch their meaning on bGridAktiven, which tracks
' whether the focus is in the header or in the item editors.
Imports System.Data.SqlClient


''' <summary>
''' Depends on the base form for the layout helpers (DodPole, NovGroup), the connection cn and the
''' action flow (OdPocetok, DrugoProveriAkc). This class supplies the screen layout and the
''' document-specific rules.
''' </summary>
Public Class MaskDevKalkSkr
    Inherits WTrgP.MaskOpst

    ''' <summary>
    ''' Separator used by PecatiTekObjekt to split the F3DevKalk_PecCeni setting into single price
    ''' letters.
    ''' </summary>
    Const RazdelnikChar As Char = ","c
    Private GranicaPrelevman As Integer = 3

    'Menuvanja:
    Private bZaokrPCena As Integer = 2
    ''' <summary>
    ''' Rounding digits used by PrikSumi and IznosRed. The document total is rounded with
    ''' bZaokrSumaDok, the internal total with bZaokrSumaDokInterna, and each row amount with
    ''' bZaokrStavkaDok.
    ''' </summary>
    Private bZaokrSumaDok As Integer = 2
    Private bZaokrSumaDokInterna As Integer = 2
    Private bZaokrStavkaDok As Integer = 2
    ''' <summary>
    ''' These format strings are handed to the numeric text boxes in PostaviNumParam and are later
    ''' used with ToString to write prices, quantities and totals back into the boxes.
    ''' </summary>
    Private bSumaFormat As String
    Private bKolicFormat As String
    Private bPCenaFormat As String

    Private bPakuvFormat As String
    ''' <summary>
    ''' Price snapshots taken right after SpecDodPolinja fills a row. txtDevCena_Izlez and
    ''' txtProdCena_Izlez compare a typed price against them to decide whether to warn. A snapshot
    ''' of 0 turns the warning off.
    ''' </summary>
    Private bBeseCena As Decimal = 0
    Private bBesePCena As Decimal = 0
    ''' <summary>
    ''' Per-article values loaded by SpecDodPolinja. bTekFaktor is the divisor PresmPakuv uses to
    ''' turn a quantity into a packaging count, and the multiplier txtPakuv_Izlez uses to go back.
    ''' It stays at whatever the last looked-up article set.
    ''' </summary>
    Private bTekFaktor As Decimal = 0
    Private bTekTezina As Decimal = 0
    Private bTekKomerc As Decimal = 0
    ''' <summary>
    ''' Passed to UnvRokKontr.TrebaCKontrSer in txtKolic_Izlez, together with the document's own
    ''' DaliRokKontr, to decide whether a control serial must be resolved.
    ''' </summary>
    Private bTekRokKontrDali As String = ""   'Se smeta dali artiklot ima rok na kontrola na PPzaliha

    ''' <summary>
    ''' Settings read once, when the form is created. A change made elsewhere at run time is not
    ''' seen by an open form. The "D"/"N" letters are compared literally throughout the class.
    ''' </summary>
    Private LikvidMag As String = TekParam.ZemiStr("likvid_mag")
    Public PakuvMaska As String = TekParam.ZemiStr("pakuv_maska")
    Public PakuvOpc As String = ""
    Public TrosPakuv As String = TekParam.ZemiStr("tros_pakuv")
    Private KomercMnoziNeto As String = TekParam.ZemiStr("komerc_mnozi_neto")
    Public MnoziPakuvTez As String = TekParam.ZemiStr("mnozipakuvtez")
    Private KaloDev As String = TekParam.ZemiStr("kalo_dev")
    Private PecCeni As String = Konv.ObjVoStr(TekParam.ZemiStr("F3DevKalk_PecCeni"))
    Private DevOpcTros As String = TekParam.ZemiStr("dev_opc_tros")
    Private PrelevEdm As String = Konv.ObjVoStr(TekParam.ZemiStr("Prelev_Edm"))
    Private SiteKolVnes As String = Konv.ObjVoStr(TekParam.ZemiStr("Dev_SiteKolVnes"))
    Private BezNalMat As String = Konv.ObjVoStr(TekParam.ZemiStr("dev_kalk_beznal"))
    Private DevKalkDetal As String = TekParam.ZemiStr("dev_kalk_detal")
    Private PakuvDec As String = TekParam.ZemiStr("pakuv_dec")
    Private DevKalkTrosPredCar As String = TekParam.ZemiStr("dev_kalk_tros_pred_car")

    'Konfiguracioni
    Private KonfSirPakuv As Integer = 50
    ''' <summary>
    ''' Column widths in pixels. KonfSirinaSkriena is the width the selling-price column shrinks to
    ''' when txtSifOE_Validated finds Nabavni = "D".
    ''' </summary>
    Private KonfSirKalo As Integer = 60
    Private KonfSirinaPCena As Integer = 80
    Private KonfSirinaSkriena As Integer = 3
    ''' <summary>
    ''' Grid width grows with each optional column. For example, with pakuv_maska = "D" and kalo_dev
    ''' = "D" the wide grid is 700 + 50 + 60 = 810, and the narrow grid is 600 + 50 + 60 = 710.
    ''' </summary>
    Private KonfSirGridSirok As Integer = 700 + Convert.ToInt32(IIf(PakuvMaska = "D", KonfSirPakuv, 0)) + Convert.ToInt32(IIf(KaloDev = "D", KonfSirKalo, 0))
    Private KonfSirGridSkraten As Integer = 600 + Convert.ToInt32(IIf(PakuvMaska = "D", KonfSirPakuv, 0)) + Convert.ToInt32(IIf(KaloDev = "D", KonfSirKalo, 0))

    ''' <summary>
    ''' Tax-rate threshold, set to 12 in PostaviNumParam. IznosRed books a row's tax into the first
    ''' tax bucket when the rate is above it, and into the second bucket otherwise.
    ''' </summary>
    Private bGranDanok As Integer

    Private resMat As ResN = ResNasi.ResMatDaj


    'D I N A M I C N I   P O D A T O C I

    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' TekovenFindok, when set, decides preview navigation in MozePreviewNavig instead of
    ''' bGridAktiven.
    ''' </summary>
    Private TekovenTab As Integer = 0
    Private TekovenFindok As MaskTabFinDok

    ''' <summary>
    ''' iZnak is reset to 1 by OdPocetok.
    ''' </summary>
    Private sPoraka As String = ""
    Private iZnak As Integer = 1
    Private iBrNal As Integer


    Private sIOE, sIDok, sIKom, sIKto, TekKto As String

    ''' <summary>
    ''' Local copy of the item structures. DodeliMatStavki fills it from MojDevKalk before drawing
    ''' the rows. ProveriStavki rebuilds it from the grid and hands it back to MojDevKalk. F10
    ''' passes it to KaziKolkuDaDopolni.
    ''' </summary>
    Private MatStavki() As DevStavki
    ''' <summary>
    ''' Set only by PrevzOdDok("P"), when the rows were copied from an order, and cleared by
    ''' OdPocetok. DrugoProveriAkc uses both fields to update agreed prices and to record the order
    ''' as the source document.
    ''' </summary>
    Private bPrevzOdNar As Boolean = False
    Private bPrevzNar As BazaNaracki
    ''' <summary>
    ''' Fixed-price kinds for the foreign price (bPredvidenaCena) and the selling price
    ''' (bPredvidenaCenaM). Nikoja means none. They are set by PredvCeniVidi and read when an
    ''' article is looked up and when a typed price is checked.
    ''' </summary>
    Private bPredvidenaCena As UnvMater.FiksniCeni = UnvMater.FiksniCeni.Nikoja
    Private bPredvidenaCenaM As UnvMater.FiksniCeni = UnvMater.FiksniCeni.Nikoja
    Private bVleziCena As String = ""
    Private bVleziCenaM As String = ""
    ''' <summary>
    ''' Journal code taken in DrugoLoad from the definition of document type "132". DrugoProveriAkc
    ''' copies it into MojDevKalk.Sifra_nal.
    ''' </summary>
    Private bSifNal As String
    ''' <summary>
    ''' Result of DefMasgDGen. When the configuration row was not found, the document-number field
    ''' is not added to the header at all.
    ''' </summary>
    Private bMozeDaSeRaboti As Boolean = False
    ''' <summary>
    ''' Per-action definition read from sp_PodigniSkrOznaka. Its DaliDokCena, ZemiFaktKolic,
    ''' KoiCeniDok/KoiCeniMag and OrgEd1/TipDok1 lists shape the columns, the price lookup and
    ''' ProvOgranOeDok.
    ''' </summary>
    Private bDGen As MaskDGen.DGenDefStru

    ''' <summary>
    ''' Declared WithEvents so that its DodeliOdObj event drives MojDevKalk_DodeliOdObj, which
    ''' repaints the whole screen from the object.
    ''' </summary>
    Public WithEvents MojDevKalk As BazaDevKalk

    ''' <summary>
    ''' The definition is read before the layout is drawn, because NacrtajEkran and the column setup
    ''' depend on bMozeDaSeRaboti and bDGen.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaDevKalk, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)

        InitializeComponent()
        MojDevKalk = LokObj

        ' DefMasgDGen fills bDGen by reference and returns whether a configuration row existed for
        ' AktMoznost.
        bMozeDaSeRaboti = DefMasgDGen(bDGen, AktMoznost)

        ' Field initializers such as KonfSirGridSirok have already run with the value as read, so
        ' a "K" setting added no packaging width to those grid sizes; it is added here, as the
        ' column is then shown as for "D".
        If PakuvMaska = "K" Then 'na ova maska za sudno ne e vaka tuku -D-
            ' After this point PakuvMaska only ever reads "D" or another value. The original "K"
            ' survives in PakuvOpc, which SpecDodPolinja checks before falling back to the article
            ' weight as the packaging factor.
            PakuvMaska = "D"
            KonfSirGridSirok += KonfSirPakuv
            KonfSirGridSkraten += KonfSirPakuv
            PakuvOpc = "K"
        End If


    End Sub

    ''' <summary>
    ''' Builds the header group, the item grid with its editor controls, the detail group box and
    ''' the take-over button. The column order set up here is the order that DodeliMatStavki fills
    ''' by index.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim ToolTipTekst As New ToolTip()

        Dim fontSmall As Font = New Font(TekProm.fontTek, 10)
        Dim fontNabavna As Font = New Font(TekProm.fontTek, 10)
        Dim fontNum As Font = New Font(TekProm.fontTekNum, 10)

        GreskaProv.ContainerControl = Me

        'Podatoci za ekranot:
        OpstiPodatociForma("meni-devkalk", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        ' The form is enlarged beyond the size OpstiPodatociForma and SetirajParamForma give it,
        ' making room for the wider grid and the button placed at x = 650.
        Me.Width = Me.Width + 160
        Me.Height = Me.Height + 70

        NovGroup(grboxOsn)
        DodPoleOpis("m-SifOE", 3, lblSifOE, txtSifOE, lblImeOrg, 30)
        ' The document number is only shown and marked as part of the key when a configuration row
        ' was found for this action.
        If bMozeDaSeRaboti Then
            DodPole("m-brdok", 6, lblBrKalk, txtBrKalk)
            txtBrKalk.DelOdKluc = True
        End If
        DodPoleDesno("m-datdok", 10, lblDatDok, txtDatDok)
        NadoluTekMe(0.1!)

        DodPole("m-ecd", 30, lblECD, txtECD)
        DodPole("m-opis", 30, lblOpis, txtOpis)
        ' The extra cost and tax fields appear unless dev_opc_tros = "N". DrugoLoad later swaps
        ' the positions of the two tax boxes and their label.
        If DevOpcTros <> "N" Then
            DodPole("m-trosok-dod", 6, lblNeFaktTr, txtNeFaktTr)
            DodPoleDesno("m-danok12", 7, lblNeFaktD1, txtNeFaktD1)
            DodPoleDesnoTxt(1, 6, lblNeFaktD1, txtNeFaktD2)
        End If
        DodPoleOpis("m-val", 3, lblSifVal, txtSifVal, lblImeVal, 10)
        DodPoleDesno("m-kurs", 6, lblKurs, txtKurs)
        NadoluTekMe(0.1!)
        ZavrsiGroup(600)
        ' Marks the organisation code as part of the document key, like txtBrKalk above.
        txtSifOE.DelOdKluc = True
        lblImeDok.AutoSize = False
        lblImeNal.AutoSize = False

        txtSifArt.VoForma = Me
        txtSifArt.Font = fontNum
        txtImeArt.Font = fontSmall
        txtEdM.Font = fontSmall
        txtKolic.Font = fontNum
        txtDevCena.Font = fontNum
        txtUces.Font = fontNum
        txtKasa.Font = fontNum
        txtProdCena.Font = fontNum
        txtPakuv.Font = fontNum
        txtFaktKolic.Font = fontNum

        ' Article names use a Latin font either for a special screen variant or when
        ' P_KirLatImeArt = "L". Otherwise the small default font stays.
        If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
            txtImeArt.Font = New Font(TekProm.fontTekLatYU, txtImeArt.Font.Size, FontStyle.Regular)
        Else
            If TekParam.P_KirLatImeArt = "L" Then txtImeArt.Font = New Font(TekProm.fontTekNum, txtImeArt.Font.Size)
        End If

        NovBezGroup()
        ' The grid is placed 60 pixels below the exchange-rate box, so header layout changes move
        ' it too. Its width comes from KonfSirGridSirok, and txtSifOE_Validated may change it
        ' later.
        lstStavki = New NasLstEd(resTek.GetStrRob("meni-art"), 10, txtKurs.Top + 60, KonfSirGridSirok, 200, Nothing, True, fontNabavna, fontSmall)

        lstStavki.MozeBrisenjeRed = True

        With lstStavki
            .PocniCrtanje()
            .SpecFontKoloni = True

            ' Each DodajKolona ties a grid key to an editor control, a width and read-only state,
            ' plus an optional exit callback. That callback returns True to let the focus leave
            ' the field.
            .DodajKolona("sifart", resMat.GetStrRob("mt-sifra_art"), txtSifArt, 70, False, AddressOf txtSifArt_Izlez)
            .DodajKolona("imeart", resMat.GetStrRob("mt-imeart"), txtImeArt, 200, True, Nothing)
            .DodajKolona("edm", resMat.GetStrRob("mt-edmera"), txtEdM, 48, True, Nothing)

            Dim PakuvSirok As Integer
            Dim PakuvReadOnly As Boolean
            ' Width 0 with read-only keeps the packaging column in the row layout while hiding it,
            ' so index 3 in DodeliMatStavki stays valid.
            If PakuvMaska = "D" Then
                PakuvSirok = KonfSirPakuv
                PakuvReadOnly = False
            Else
                PakuvSirok = 0
                PakuvReadOnly = True
            End If
            ' txtPakuv_Izlez turns a packaging count back into a quantity. txtKolic_Izlez does the
            ' reverse through PresmPakuv.
            .DodajKolona("pakuv", resMat.GetStrRob("mt-pakuv"), txtPakuv, PakuvSirok, PakuvReadOnly, AddressOf txtPakuv_Izlez)
            .DodajKolona("kolic", resMat.GetStrRob("mt-kolic"), txtKolic, 80, False, AddressOf txtKolic_Izlez)

            'Devizna Cena
            Dim DevCenaSirina As Integer = 0
            Dim DevCenaReadOnly As Boolean
            ' DaliDokCena "D" shows an editable price column, "P" shows it read-only, and any
            ' other value hides it with width 0. The price is still filled by SpecDodPolinja in
            ' every case.
            If bDGen.DaliDokCena = "D" Then
                DevCenaSirina = 85 : DevCenaReadOnly = False
            ElseIf bDGen.DaliDokCena = "P" Then
                DevCenaSirina = 85 : DevCenaReadOnly = True
            Else
                DevCenaSirina = 0 : DevCenaReadOnly = True
            End If
            .DodajKolona("devcena", resMat.GetStrRob("mt-devcena"), txtDevCena, DevCenaSirina, DevCenaReadOnly, AddressOf txtDevCena_Izlez)

            ' These start hidden and read-only. SiteKolVnes below or a BaraAktiviranjePole request
            ' can make them editable.
            .DodajKolona("uces", resMat.GetStrRob("mt-rabat"), txtUces, 0, True, Nothing)
            .DodajKolona("carproc", resMat.GetStrRob("mt-car"), txtCarProc, 0, True, Nothing)
            Dim PrelevStrIme As String
            ' With Prelev_Edm = "D" the column shows the levy per unit. DodeliMatStavki divides
            ' the stored total by the quantity, and ProveriStavki multiplies it back.
            If PrelevEdm = "D" Then PrelevStrIme = "mt-prelev-edm" Else PrelevStrIme = "mt-prelev"
            .DodajKolona("prelev", resMat.GetStrRob(PrelevStrIme), txtPrelev, 0, True, Nothing)

            Dim KaloSirina As Integer = 0
            Dim KaloReadOnly As Boolean = True
            ' The shrinkage column is always created hidden and read-only here.
            ' MojList_BaraAktiviranjePole can still toggle its read-only state.
            .DodajKolona("kaloproc", resMat.GetStrRob("mt-kaloproc"), txtKalo, KaloSirina, KaloReadOnly, Nothing)
            ' Starts hidden. txtSifOE_Validated sets its width and editability from
            ' MojDevKalk.Nabavni once an organisation is entered.
            .DodajKolona("prodcena", resMat.GetStrRob("mt-prodcena"), txtProdCena, 0, True, AddressOf txtProdCena_Izlez)

            ' Hidden carrier columns with no caption. They keep per-row customs number, costs,
            ' tariff, tax rate, stock, current price and control serial, so that PrikDodPolinja,
            ' IznosRed and ProveriStavki can read them per row.
            .DodajKolona("carbr", "", txtCarBroj, 0, True, Nothing)
            .DodajKolona("trpred", "", txtTrPredCar, 0, True, Nothing)
            .DodajKolona("trpo", "", txtTrPoCar, 0, True, Nothing)
            .DodajKolona("ptar", "", txtSifTar, 0, True, Nothing)
            .DodajKolona("posn", "", txtPOsn, 0, True, Nothing)
            .DodajKolona("zaliha", "", txtPloviTekSost, 0, True, Nothing)
            .DodajKolona("tekcena", "", txtPloviTekCena, 0, True, Nothing)
            .DodajKolona("kontrser", "", txtPloviKontrSer, 0, True, Nothing)


            Dim FaktKolicSirina As Integer = 0
            Dim FaktKolicReadOnly As Boolean = True
            ' The invoiced-quantity column is shown and editable only when ZemiFaktKolic = "D".
            If bDGen.ZemiFaktKolic = "D" Then FaktKolicSirina = 80 : FaktKolicReadOnly = False
            .DodajKolona("faktkolic", resMat.GetStrRob("mt-nafakt"), txtFaktKolic, FaktKolicSirina, FaktKolicReadOnly, Nothing)

            ' Adds one empty row so that entry can start right away.
            .DodajRedica()
            .ZavrsiCrtanje()

            'zakaci gi callback rutinite:
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)

            ' Enter handlers are attached before Pocni starts the grid. They set bGridAktiven,
            ' which the key handler and MozePreviewNavig rely on.
            DodajHandleriGlavni()
            .Pocni()

        End With


        ' The editor controls are added to the form itself, not to the grid, so that the grid can
        ' position them over the current cell.
        Me.Controls.AddRange(New System.Windows.Forms.Control() _
                        {lstStavki, txtSifArt, txtImeArt, txtEdM, txtPakuv, txtKolic, txtDevCena, txtUces, txtCarProc, _
                         txtPrelev, txtKalo, txtProdCena, txtCarBroj, txtTrPredCar, txtTrPoCar, txtFaktKolic, txtSifTar, txtPOsn})

        ' The detail box is laid out relative to lstStavki.Top, so it must be drawn after the
        ' grid.
        NacrtajDodStavki() 'Nacrtaj go delot od ekranot so dodatni stavki
        ZavrsiNovBezGroup()
        PostaviNumParam()
        txtDatDok.ForsEnabled = True

        ' Dev_SiteKolVnes = "D" opens discount, customs and levy for typing in every row.
        ' Otherwise they stay read-only.
        If SiteKolVnes = "D" Then
            lstStavki.PoleSetReadOnly("uces", False)
            lstStavki.PoleSetReadOnly("carproc", False)
            lstStavki.PoleSetReadOnly("prelev", False)
        Else
            lstStavki.PoleSetReadOnly("uces", True)
            lstStavki.PoleSetReadOnly("carproc", True)
            lstStavki.PoleSetReadOnly("prelev", True)
        End If

        'Dodavanje na kopceto za prevzemanje od profaktura.
        cmdPrevzProfra.Location = New Point(650, 100)
        ' The button sits at a fixed position to the right of the header group and has no tab
        ' stop. It can be reached only with the mouse or by F5 outside the grid.
        cmdPrevzProfra.Size = New Size(120, 35)
        cmdPrevzProfra.Text = resTek.GetStrRob("cmd-od-nar")
        cmdPrevzProfra.TabStop = False
        cmdPrevzProfra.BackColor = Color.FromArgb(189, 189, 214)
        cmdPrevzProfra.FlatStyle = FlatStyle.Popup
        cmdPrevzProfra.TextAlign = System.Drawing.ContentAlignment.MiddleCenter

        ' Its Click handler calls PrevzOdDok("P").
        Me.Controls.Add(cmdPrevzProfra)

    End Sub


    Private Sub PostaviNumParam()
        'Postavuvanje na param za numeric textboxovi
        txtProdCena.PostaviFormat(2, 5, 100000, bPCenaFormat)
        ' Sets decimals, ranges and display formats for the numeric editors. The bPakuvFormat and
        ' bKolicFormat strings here are the ones used later to write computed values back.
        txtPakuv.PostaviFormat(0, 1, 99999999, bPakuvFormat)
        txtKolic.PostaviFormat(0, 3, 99999999, bKolicFormat)
        txtFaktKolic.PostaviFormat(0, 3, 99999999, Nothing)
        ' Totals are formatted with two decimals when PrikSumi writes lblNabVr.
        bSumaFormat = NumTextBox.NajdiFormat(2, 2)

        ' bGranDanok is fixed here and not taken from a setting.
        bGranDanok = 12
    End Sub

    ''' <summary>
    ''' Lays out the detail group box under the grid, showing tariff, tax rate, stock, current
    ''' price, customs number, purchase total and after-customs cost for the current row.
    ''' </summary>
    Private Sub NacrtajDodStavki()


        Dim fontSmall As Font = New Font(TekProm.fontTek, 10)
        Dim fontNum As Font = New Font(TekProm.fontTekNum, 9)

        ' Placed 205 pixels below the grid top, just under the grid's 200-pixel height.
        grboxDodStavki.Location = New Point(30, lstStavki.Top + 205)
        grboxDodStavki.Size = New Size(600, 65)


        lblSifTar.Text = resTek.GetStrRob("tarifa")
        lblSifTar.Location = New Point(6, 13) : lblSifTar.AutoSize = True
        lblSifTar.Font = fontNum

        txtDSifTar.Location = New Point(54, 12)
        txtDSifTar.Size = New System.Drawing.Size(30, 18)
        lblDDvProc.Text = resTek.GetStrRob("m-ProcOsn")
        lblDDvProc.Location = New Point(160, 13)
        lblDDvProc.Size = New System.Drawing.Size(55, 18)
        lblDDvProc.Font = fontNum
        lblDPOsn.Location = New Point(220, 13)
        lblDPOsn.Size = New System.Drawing.Size(30, 17)
        lblDPOsn.BorderStyle = BorderStyle.FixedSingle
        lblDPOsn.Font = fontNum

        lblpTekSost.Text = resMat.GetStrRob("md-teksost")
        lblpTekSost.Location = New Point(297, 13) : lblpTekSost.AutoSize = True
        lblpTekSost.Font = fontNum
        lblTekSost.Location = New Point(350, 12)
        lblTekSost.Size = New System.Drawing.Size(80, 17)
        lblTekSost.BorderStyle = BorderStyle.FixedSingle
        lblTekSost.Font = fontNum
        lblTekSost.BackColor = Color.GreenYellow

        lblpTekCena.Text = resMat.GetStrRob("md-tekcena")
        lblpTekCena.Location = New Point(455, 13) : lblpTekCena.AutoSize = True
        lblpTekCena.Font = fontNum
        lblTekCena.Location = New Point(500, 12)
        lblTekCena.Size = New System.Drawing.Size(70, 18)
        lblTekCena.BorderStyle = BorderStyle.FixedSingle
        lblTekCena.Font = fontNum

        lblSifCarB.Text = resTek.GetStrRob("m-carb")
        lblSifCarB.Location = New Point(4, 39) : lblSifCarB.AutoSize = True
        lblSifCarB.Font = fontNum
        txtDCarBroj.Location = New Point(54, 39)
        txtDCarBroj.Size = New System.Drawing.Size(100, 18)

        lblpNabVr.Text = resMat.GetStrRob("md-nabvr")
        lblpNabVr.Location = New Point(160, 39) : lblpNabVr.AutoSize = True
        lblpNabVr.Font = fontNum
        lblNabVr.Location = New Point(208, 39)
        lblNabVr.Size = New System.Drawing.Size(60, 18)
        lblNabVr.BorderStyle = BorderStyle.FixedSingle
        lblNabVr.Font = fontNum
        lblNabVr.BackColor = Color.Yellow

        lblTrPoC.Text = resTek.GetStrRob("m-trpo")
        lblTrPoC.Location = New Point(410, 39)
        lblTrPoC.Size = New System.Drawing.Size(90, 18)
        lblTrPoC.Font = fontNum
        txtDTrPoCar.Location = New Point(500, 39)
        txtDTrPoCar.Size = New System.Drawing.Size(70, 18)

        ' Several controls filled in PrikDodPolinja (lblImeCarBr, txtDTrPredCar, txtDMarza) are
        ' not added to this box here.
        grboxDodStavki.Controls.AddRange(New System.Windows.Forms.Control() _
                        {lblSifTar, txtDSifTar, lblDDvProc, lblDPOsn, lblSifCarB, txtDCarBroj, lblpNabVr, lblNabVr, _
                            lblpTekSost, lblTekSost, lblpTekCena, lblTekCena, lblTrPoC, txtDTrPoCar})

        Me.Controls.AddRange(New System.Windows.Forms.Control() {grboxDodStavki})

    End Sub

    ''' <summary>
    ''' Copies the hidden per-row columns of the current grid row into the detail controls, so the
    ''' detail box always matches the selected row. Whatever the row stored is shown, even after a
    ''' lookup.
    ''' </summary>
    Private Sub PrikDodPolinja()
        Dim j As NasLstEd
        j = lstStavki

        ' Pole with a key and no row number reads the current row.
        txtDSifTar.Text = j.Pole("ptar")
        lblDPOsn.Text = j.Pole("posn")
        txtDCarBroj.Text = j.Pole("carbr")
        ' The customs-number name and the margin are cleared rather than looked up.
        lblImeCarBr.Text = ""
        txtDTrPredCar.Text = j.Pole("trpred")

        txtDTrPoCar.Text = j.Pole("trpo")
        lblTekSost.Text = j.Pole("zaliha")
        lblTekCena.Text = j.Pole("tekcena")
        txtDMarza.Text = ""

        j = Nothing
    End Sub

#Region "Dodavanje na handleri"
    ''' <summary>
    ''' Header fields clear bGridAktiven on Enter, and row editors and detail-box fields set it.
    ''' This makes function keys act on the document header or on the current row depending on where
    ''' the focus is.
    ''' </summary>
    Private Sub DodajHandleriGlavni()
        'Glavni podatoci
        AddHandler txtSifOE.Enter, AddressOf Pole_Enter
        AddHandler txtBrKalk.Enter, AddressOf Pole_Enter
        AddHandler txtSifDok.Enter, AddressOf Pole_Enter
        AddHandler txtBrDok.Enter, AddressOf Pole_Enter
        AddHandler txtSifNal.Enter, AddressOf Pole_Enter
        AddHandler txtBrNal.Enter, AddressOf Pole_Enter
        AddHandler txtStorno.Enter, AddressOf Pole_Enter
        AddHandler txtECD.Enter, AddressOf Pole_Enter
        AddHandler txtOpis.Enter, AddressOf Pole_Enter
        AddHandler txtRok.Enter, AddressOf Pole_Enter
        AddHandler txtDatDosp.Enter, AddressOf Pole_Enter
        AddHandler txtGenUces.Enter, AddressOf Pole_Enter
        AddHandler txtKasa.Enter, AddressOf Pole_Enter


        '-----------
        AddHandler txtSifArt.Enter, AddressOf Pole_Enter1
        AddHandler txtKolic.Enter, AddressOf Pole_Enter1
        AddHandler txtPakuv.Enter, AddressOf Pole_Enter1
        AddHandler txtDevCena.Enter, AddressOf Pole_Enter1
        AddHandler txtUces.Enter, AddressOf Pole_Enter1
        AddHandler txtProdCena.Enter, AddressOf Pole_Enter1
        AddHandler txtDSifTar.Enter, AddressOf Pole_Enter1
        AddHandler txtDCarBroj.Enter, AddressOf Pole_Enter1
        AddHandler txtDTrPoCar.Enter, AddressOf Pole_Enter1
        AddHandler txtDTrPredCar.Enter, AddressOf Pole_Enter1
        AddHandler txtFaktKolic.Enter, AddressOf Pole_Enter1


    End Sub

    'iskluceno KopceNavig
    Protected Overrides Function MozeKopceNavig() As Boolean
        ' Turns off the base navigation and overview buttons for this screen.
        Return False
    End Function

    'iskluceno KopcePregled
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function


    ''' <summary>
    ''' An active financial tab decides first. Otherwise preview navigation is allowed only while
    ''' the focus is in the header, so paging never moves away from a row being edited.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If TekovenFindok IsNot Nothing Then
            Return TekovenFindok.MozeTabPreviewNavig()
        Else
            If bGridAktiven Then
                Return False
            Else
                Return True
            End If
        End If
    End Function


    ''' <summary>
    ''' These fire on Enter, so bGridAktiven reflects the last field entered, not the field that
    ''' owns the focus when a key arrives.
    ''' </summary>
    Private Sub Pole_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

#End Region

    ''' <summary>
    ''' Row-change callback given to the grid. It always allows the move.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function


#Region "Dodatni Polinja vo stavkite"

    ''' <summary>
    ''' Runs when the article code of a row is set or the row is entered. It first reads the tariff
    ''' and customs number from sp_Pregl_Katart_Kratok, then calls SpecDodPolinja for the prices,
    ''' stock and packaging factor. An empty code does nothing.
    ''' </summary>
    Private Sub NajdiDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean)
        'glavna procedura zosto treba da se napravi vo red pri promenata na sifraArt

        wSifArt = wSifArt.Trim()
        ' Without an article there is nothing to look up, and the row keeps its old hidden values.
        If wSifArt = "" Then Exit Sub

        'Prviot del od slednava procedura 
        Dim rdAcc As SqlDataReader
        ' Errors are shown in a message box, and SpecDodPolinja still runs afterwards, so a failed
        ' tariff read does not stop the price lookup.
        Try

            'Prvin treba da se iscita: C A R B R O J E V I T E
            'Ovie se vadat vo zavisnost od artiklot !
            If DrugArtiklPaZatoaForsiraj OrElse txtDSifTar.Text.Trim() = "" Then 'Samo ako e nov artikl go vadi
                ' The tariff is re-read only for a new article, or when the detail box has no
                ' tariff. A tariff typed earlier for the same article therefore survives a row
                ' revisit.
                Dim cmd As New SqlCommand
                With cmd
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_Pregl_Katart_Kratok"
                    .Connection = cn
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
                    rdAcc = .ExecuteReader()
                End With

                With rdAcc
                    If .Read Then
                        ' Each value is written three times: to the detail box, to the hidden grid
                        ' editor and to the current row's hidden column. That keeps PrikDodPolinja
                        ' and ProveriStavki consistent.
                        txtDSifTar.Text = Convert.ToString(.Item("Sifra_tar"))
                        lblDPOsn.Text = Convert.ToString(.Item("procosn"))
                        'ova e za ostanatiot del od maskata..
                        txtSifTar.Text = txtDSifTar.Text
                        txtPOsn.Text = lblDPOsn.Text
                        'Go stavam i vo listot
                        lstStavki.Stavi("ptar", txtDSifTar.Text)
                        ' A missing article (no row read) leaves all three copies untouched.
                        lstStavki.Stavi("posn", lblDPOsn.Text)

                        ' The customs number is taken from the article together with the tariff.
                        txtDCarBroj.Text = Konv.ObjVoStr(.Item("carbroj"))
                        'ova e za ostanatiot del od maskata..
                        txtCarBroj.Text = txtDCarBroj.Text
                        'Go stavam i vo listot
                        lstStavki.Stavi("carbr", txtDCarBroj.Text)


                    End If
                    ' The reader is closed before SpecDodPolinja runs another command on the same
                    ' connection.
                    .Close()
                End With
            End If
        Catch myExcept As Exception
            ' The inner Try swallows a failure of the close call itself.
            Try
                MessageBox.Show(myExcept.Message)
                rdAcc.Close()
            Catch
            End Try
        End Try

        ' Runs whether or not the tariff block ran or failed.
        SpecDodPolinja(wSifArt, DrugArtiklPaZatoaForsiraj)

    End Sub


    ''' <summary>
    ''' Calls SP_lanvenex_opsiren for the article and organisation, then sets the unit, the
    ''' packaging factor, the current price, the foreign and selling prices, the warning snapshots
    ''' and the stock of the current row. Nothing is changed unless the procedure's return value is
    ''' 0.
    ''' </summary>
    Private Sub SpecDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean)

        'spec: segat treba da se zeme prodazna
        'kako sto profra treba da bide nabavna

        wSifArt = wSifArt.Trim()
        ' The code is trimmed again because this method can be called on its own.
        If wSifArt = "" Then Exit Sub

        ' The command reuses the form's open connection cn. All output parameters must be declared
        ' so the procedure can fill them. PresmFixProdCena later reads @dogcena, @malcena,
        ' @gotcena, @nnabcena and @procosn from this same command object.
        Dim selCmd As New System.Data.SqlClient.SqlCommand
        Dim sp_name As String = "SP_lanvenex_opsiren"

        With selCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = sp_name
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
            .Parameters.Add(New SqlParameter("@sifra_oe", Konv.TxtVoInt16(txtSifOE.Text)))
            ' Char outputs need a size, and decimal outputs get Scale 4, so that values come back
            ' with four decimal places.
            .Parameters.Add(New SqlParameter("@imeart", SqlDbType.Char, 40)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@imeart2", SqlDbType.Char, 40)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@Lokacija", SqlDbType.Char, 10)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@edmera", SqlDbType.Char, 5)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@alt_ime", SqlDbType.Char, 40)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@alt_ime2", SqlDbType.Char, 40)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@alt_edmera", SqlDbType.Char, 5)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@kto", SqlDbType.Char, 6)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@proc_marza", SqlDbType.Decimal)).Direction = ParameterDirection.Output
            .Parameters("@proc_marza").Scale = 4
            .Parameters.Add(New SqlParameter("@smatusl", SqlDbType.Char, 1)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@procosn", SqlDbType.Decimal)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@vlez", SqlDbType.Decimal)).Direction = ParameterDirection.Output
            .Parameters("@vlez").Scale = 4
            .Parameters.Add(New SqlParameter("@izlez", SqlDbType.Decimal)).Direction = ParameterDirection.Output
            .Parameters("@izlez").Scale = 4
            .Parameters.Add(New SqlParameter("@cena", SqlDbType.Decimal)).Direction = ParameterDirection.Output
            .Parameters("@cena").Scale = 4

            .Parameters.Add(New SqlParameter("@dogcena", SqlDbType.Decimal)).Direction = ParameterDirection.Output
            .Parameters("@dogcena").Scale = 4
            .Parameters.Add(New SqlParameter("@malcena", SqlDbType.Decimal)).Direction = ParameterDirection.Output
            .Parameters("@malcena").Scale = 4
            .Parameters.Add(New SqlParameter("@gotcena", SqlDbType.Decimal)).Direction = ParameterDirection.Output
            .Parameters("@gotcena").Scale = 4
            .Parameters.Add(New SqlParameter("@specena", SqlDbType.Decimal)).Direction = ParameterDirection.Output
            .Parameters("@specena").Scale = 4

            .Parameters.Add(New SqlParameter("@fakturna", SqlDbType.Decimal)).Direction = ParameterDirection.Output
            .Parameters("@fakturna").Scale = 4
            .Parameters.Add(New SqlParameter("@nabavna", SqlDbType.Decimal)).Direction = ParameterDirection.Output
            .Parameters("@nabavna").Scale = 4
            .Parameters.Add(New SqlParameter("@nnabcena", SqlDbType.Decimal)).Direction = ParameterDirection.Output
            .Parameters("@nnabcena").Scale = 4


            .Parameters.Add(New SqlParameter("@sifra_tar", SqlDbType.Char, 3)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@dancena", SqlDbType.Char, 1)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@popusmar", SqlDbType.Char, 1)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@sifra_podg", SqlDbType.Char, 6)).Direction = ParameterDirection.Output
            ' @imakomerc is read as a count per package, and @tezina as the article weight used in
            ' the packaging factor.
            .Parameters.Add(New SqlParameter("@imakomerc", SqlDbType.Int)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@tezina", SqlDbType.Float)).Direction = ParameterDirection.Output
            .Parameters("@tezina").Scale = 4
            .Parameters.Add(New SqlParameter("@SpecRabat", SqlDbType.Decimal)).Direction = ParameterDirection.Output
            .Parameters("@SpecRabat").Scale = 4
            .Parameters.Add(New SqlParameter("@SpecRabatOd", SqlDbType.SmallDateTime)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@SpecRabatDo", SqlDbType.SmallDateTime)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@RokKontrDali", SqlDbType.Char, 1)).Direction = ParameterDirection.Output


            ' The procedure's return value is bound as @Greska. 0 means success.
            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int)).Direction = ParameterDirection.ReturnValue

            ' The output parameters are filled once the non-query call has run.
            .ExecuteNonQuery()
            ' Any non-zero return leaves the row exactly as it was, with no message.
            If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then 'nema greska
                Dim DanCena As String
                Dim IznosDan As Decimal
                Dim Cena As Object
                Dim PC As Decimal

                ' @dancena tells whether the stored price includes tax ("D") or not ("N").
                DanCena = Convert.ToString(selCmd.Parameters("@dancena").Value)
                bTekRokKontrDali = Konv.ObjVoStr(selCmd.Parameters("@RokKontrDali").Value).Trim()

                Dim ss As NasLstEd
                ss = lstStavki

                ' The unit is written into the grid editor, so it lands in the row's edm column.
                Dim Edm As String = Convert.ToString(selCmd.Parameters("@edmera").Value)
                txtEdM.Text = Edm
                ' The factor starts as the count per package. With komerc_mnozi_neto = "D", a unit
                ' starting with "KG" and both values positive, it becomes weight times count over
                ' 1000. For example, weight 500 and count 12 give 500 × 12 / 1000 = 6.
                bTekTezina = Konv.ObjVoDec(selCmd.Parameters("@tezina").Value)
                bTekFaktor = Konv.ObjVoDec(selCmd.Parameters("@imakomerc").Value)
                bTekKomerc = bTekFaktor
                If (bTekTezina > 0) AndAlso (bTekKomerc > 0) AndAlso (KomercMnoziNeto = "D") AndAlso (Edm.ToUpper.StartsWith("KG")) Then
                    bTekFaktor = (bTekTezina * bTekKomerc) / 1000
                End If
                ' With no factor yet, and unless packaging option "K" or mnozipakuvtez = "N"
                ' applies, the article weight itself is used. If the weight is also 0, the factor
                ' stays 0 and PresmPakuv skips the row.
                If (bTekFaktor = 0) AndAlso (PakuvOpc <> "K") AndAlso (MnoziPakuvTez <> "N") Then  'sekogash trebalo pakuvanje -KG
                    bTekFaktor = bTekTezina
                End If


                ' A DBNull price becomes 0 so that Convert.ToDecimal does not throw.
                Cena = selCmd.Parameters("@cena").Value
                If IsDBNull(Cena) Then
                    Cena = 0
                End If

                ' The price is converted to match the form's with/without-tax setting. For
                ' example, 118 with tax at rate 18 shown without tax becomes 118 / 1.18 = 100, and
                ' 100 without tax shown with tax becomes 118.
                Dim dCena As Decimal = Convert.ToDecimal(Cena)

                If (DanCena = "D") AndAlso (chkMagSoDanok.CheckState = CheckState.Unchecked) Then 'od vnesena osnovica
                    IznosDan = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
                    dCena = dCena / (1 + IznosDan / 100)
                ElseIf (DanCena = "N") AndAlso (chkMagSoDanok.CheckState = CheckState.Checked) Then 'od vnesen iznos
                    ' In both branches the tax rate is the article's @procosn percentage.
                    IznosDan = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
                    dCena = dCena * (1 + IznosDan / 100)
                End If


                ' The current price is recorded in the row's hidden column and shown later by
                ' PrikDodPolinja.
                ss.Stavi("tekcena", Convert.ToDecimal(dCena).ToString(bPCenaFormat))

                'Ako e vo dev cena
                Dim ImaDevCena As Boolean = DrugArtiklPaZatoaForsiraj OrElse (Konv.TxtVoDec(lstStavki.Pole("devcena")) = 0)
                ' ImaDevCena is true for a new article or a row without a foreign price. Only then
                ' are prices proposed, so an existing row's typed prices survive revisits.
                If ImaDevCena AndAlso bPredvidenaCena <> UnvMater.FiksniCeni.Nikoja Then
                    Dim CovCena As Decimal = 0
                    ' PresmFixCena fills CovCena by reference from the same command's outputs.
                    UnvMater.PresmFixCena(CovCena, selCmd, txtSifOE.Text, wSifArt, bPredvidenaCena, False)
                    txtDevCena.Text = CovCena.ToString(bPCenaFormat)
                End If

                'ako e vo prodazna cena
                If DrugArtiklPaZatoaForsiraj OrElse Konv.TxtVoDec(lstStavki.Pole("prodcena")) = 0 Then
                    ' The selling price is proposed only when the article changed or the row had
                    ' none. It is either the fixed-price kind or the tax-adjusted current price.
                    If bPredvidenaCenaM <> UnvMater.FiksniCeni.Nikoja Then
                        Dim CovCena As Decimal = 0
                        UnvMater.PresmFixCena(CovCena, selCmd, txtSifOE.Text, wSifArt, bPredvidenaCenaM, False)
                        txtProdCena.Text = CovCena.ToString(bPCenaFormat)
                    Else
                        ' When ImaDevCena also holds, the block below writes txtProdCena again, so
                        ' this value survives only for rows that already had a foreign price.
                        txtProdCena.Text = dCena.ToString(bPCenaFormat)
                    End If
                End If

                ' When ImaDevCena holds, this block runs last and decides the final foreign and
                ' selling prices, replacing those proposed above.
                If ImaDevCena Then
                    ' KoiCeniDok picks the price kind for the document column. Empty or "0" keeps
                    ' the tax-adjusted current price.
                    Dim KojaCena As String = bDGen.KoiCeniDok

                    If KojaCena <> "" AndAlso KojaCena <> "0" Then
                        ' The domestic price of the chosen kind is converted to the currency by
                        ' dividing by the rate in txtKurs. For example, 615 at rate 61.5 gives 10.
                        ' A rate of 0 leaves the price undivided.
                        PresmFixProdCena(dCena, selCmd, txtSifOE.Text.Trim(), wSifArt, KojaCena, False, txtDatDok.Value)
                        Dim xKurs As Decimal
                        xKurs = Konv.TxtVoDec(txtKurs.Text)
                        If xKurs <> 0 Then dCena = Math.Round(dCena / xKurs, 6)
                    End If
                    ' This replaces any fixed price written into txtDevCena above.
                    txtDevCena.Text = dCena.ToString(bPCenaFormat)

                    ' When the document and stock use the same price kind, the selling price
                    ' equals the foreign price just computed. With different kinds the stock kind
                    ' is looked up with the form's tax setting. If KoiCeniMag is empty or "0", PC
                    ' stays 0.
                    If bDGen.KoiCeniDok = bDGen.KoiCeniMag Then
                        PC = dCena
                    Else
                        Dim KoiCeniSoDDV As String = bDGen.KoiCeniMag

                        If KoiCeniSoDDV <> "" AndAlso KoiCeniSoDDV <> "0" Then
                            PresmFixProdCena(PC, selCmd, txtSifOE.Text.Trim(), wSifArt, KoiCeniSoDDV, chkMagSoDanok.Checked, txtDatDok.Value)
                        End If
                    End If
                    ' The row's current price is overwritten with the foreign price, so the detail
                    ' box then shows the document-currency value.
                    txtProdCena.Text = PC.ToString(bPCenaFormat)
                    ss.Stavi("tekcena", dCena.ToString(bPCenaFormat))
                End If

                ' Stock is @vlez minus @izlez, with DBNull read as 0. For example, 120 in and 45
                ' out give 75 in the row's hidden stock column.
                Cena = selCmd.Parameters("@vlez").Value
                If IsDBNull(Cena) Then
                    Cena = 0
                End If
                Dim dOstanat As Object = selCmd.Parameters("@izlez").Value
                If IsDBNull(dOstanat) Then
                    dOstanat = 0
                End If

                'ako se promeni sifra na artikl pak znaci nema cena
                bBeseCena = Konv.TxtVoDec(txtDevCena.Text)
                ' Snapshots are taken after all proposals, so the warning in the exit handlers
                ' compares against what this lookup placed in the row.
                bBesePCena = Konv.TxtVoDec(txtProdCena.Text)

                Dim dOstaniva As Decimal
                dOstaniva = Convert.ToDecimal(Cena) - Convert.ToDecimal(dOstanat)

                ss.Stavi("zaliha", dOstaniva.ToString(bKolicFormat))
                ss = Nothing

            End If
        End With


    End Sub

    ''' <summary>
    ''' Replaces Cena with the price kind named by bPredlKojaCena, taken from the output parameters
    ''' of SP_lanvenex_opsiren. It then converts the price to with or without tax as wBaraDan asks.
    ''' selCmd must already have been executed.
    ''' </summary>
    Private Sub PresmFixProdCena(ByRef Cena As Decimal, _
                ByVal selCmd As System.Data.SqlClient.SqlCommand, ByVal OrgEdSoa As String, ByVal wSifArt As String, _
                ByVal bPredlKojaCena As String, ByVal wBaraDan As Boolean, ByVal wDatum As Date)
        ' Codes other than "1", "2", "3", "P" and "L" leave Cena as passed in and DanCena unset,
        ' so no tax conversion happens either.
        Dim IznosDan As Decimal
        Dim DanCena As String

        ' Price kinds 1 to 3 take their with/without-tax flag from global settings. Kind "P" is
        ' always treated as without tax.
        If bPredlKojaCena = "1" Then
            Cena = Konv.ObjVoDec(selCmd.Parameters("@dogcena").Value)
            DanCena = TekParam.Cena1SoDanok

        ElseIf bPredlKojaCena = "2" Then
            Cena = Konv.ObjVoDec(selCmd.Parameters("@malcena").Value)
            DanCena = TekParam.Cena2SoDanok


        ElseIf bPredlKojaCena = "3" Then
            Cena = Konv.ObjVoDec(selCmd.Parameters("@gotcena").Value)
            DanCena = TekParam.Cena3SoDanok


        ElseIf bPredlKojaCena = "P" Then
            Cena = Konv.ObjVoDec(selCmd.Parameters("@nnabcena").Value)
            DanCena = "N"
        ElseIf bPredlKojaCena = "L" Then
            'planska cena
            Cena = 0 : DanCena = "D"
            ' The planned price is looked up separately. NajdiPlanskaCena can overwrite both the
            ' price and its tax flag, which start as 0 and "D".
            UnvMater.NajdiPlanskaCena(OrgEdSoa, wSifArt, wDatum, Cena, DanCena)
        End If

        ' The same tax rule as in SpecDodPolinja: a price with tax is divided by 1 + rate/100 when
        ' tax is not wanted, and a price without tax is multiplied when it is wanted.
        If (DanCena = "D") And Not wBaraDan Then 'od vnesena osnovica
            IznosDan = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
            Cena = Cena / (1 + IznosDan / 100)
        ElseIf (DanCena = "N") And wBaraDan Then 'od vnesen iznos
            IznosDan = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
            Cena = Cena * (1 + IznosDan / 100)
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Runs after load. It sets the first focus, opens the main editors for typing, rearranges the
    ''' two extra-tax boxes and reads the journal code of document type "132".
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Dim Pom As Greski

        ' Focus starts on the organisation code, which the other lookups depend on.
        ForsirajNajlevo()
        Me.ActiveControl = txtSifOE

        ' MozeReadOnly = False lets these editors be typed into.
        txtSifArt.MozeReadOnly = False
        txtKolic.MozeReadOnly = False
        txtDevCena.MozeReadOnly = False
        txtUces.MozeReadOnly = False

        ' Three-way position swap. txtNeFaktD2 takes txtNeFaktD1's left edge, txtNeFaktD1 moves 10
        ' pixels right of its label, and the label takes txtNeFaktD2's old spot.
        Dim LokalenLeft As Integer = txtNeFaktD2.Left
        txtNeFaktD2.Left = txtNeFaktD1.Left
        txtNeFaktD1.Left = lblNeFaktD1.Left + 10
        lblNeFaktD1.Left = LokalenLeft
        txtNeFaktD1.BringToFront()

        lblKurs.TextAlign = System.Drawing.ContentAlignment.BottomRight
        lblBrDok.TextAlign = System.Drawing.ContentAlignment.BottomRight
        lblBrNal.TextAlign = System.Drawing.ContentAlignment.BottomRight
        lblKasa.TextAlign = System.Drawing.ContentAlignment.BottomRight
        txtBrDok.Enabled = False
        ' With dev_kalk_beznal = "D" the journal number is skipped in tab order.
        ' txtBrNal_Validated also forces it back to 0.
        If BezNalMat = "D" Then
            txtBrNal.TabStop = False
        End If
        ' bSifNal stays unset if type "132" cannot be loaded.
        Dim TDDev As New BazaTipDok
        With TDDev
            If .Podigni("132", PodigniOpcii.Postoecki, Pom) Then
                bSifNal = .Sifra_Nal.ToString
            End If
        End With


    End Sub

    ''' <summary>
    ''' Resets the bound object and the order-take-over flag, then repaints everything from the
    ''' empty object.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        ' Odnovo clears MojDevKalk, so the repaint below shows an empty document.
        MojDevKalk.Odnovo()
        bPrevzOdNar = False
        MojDevKalk_DodeliOdObj()

        If txtSifOE.Visible And txtSifOE.Enabled Then Me.ActiveControl = txtSifOE
        iZnak = 1
    End Sub

    ''' <summary>
    ''' Copies every header field and all item rows from MojDevKalk into the screen. It then sets
    ''' the tax checkbox and blocks editing of posted, transferred, liquidated or disallowed
    ''' documents. PrevzOdDok and OdPocetok call it directly, and the object's DodeliOdObj event
    ''' calls it too.
    ''' </summary>
    Private Sub MojDevKalk_DodeliOdObj() Handles MojDevKalk.DodeliOdObj

        ' Filling the text boxes does not itself write back to MojDevKalk. That happens only in
        ' the Validated handlers.
        With MojDevKalk
            txtSifOE.Text = .Sifra_oe
            txtBrKalk.Text = .Broj_kalk
            txtStorno.Text = .Storno
            txtDatDok.Value = .Datum_dok
            txtECD.Text = .ECD
            txtOpis.Text = .Opis
            txtSifVal.Text = .KojaVal
            txtKurs.Text = Convert.ToString(.Kurs)
            txtNeFaktTr.Text = Convert.ToString(.NeFaktTros)
            txtNeFaktD1.Text = Convert.ToString(.NeFaktDanok1)
            txtNeFaktD2.Text = Convert.ToString(.NeFaktDanok2)

            txtDodDanok1.Text = Convert.ToString(.Danok1Opc)
            txtDodDanok2.Text = Convert.ToString(.Danok2Opc)

            txtSifDok.Text = .Sifra_dok
            txtBrDok.Text = .Broj_dok
            txtSifNal.Text = .Sifra_nal
            txtBrNal.Text = .Broj_nal.ToString()

            txtKasa.Text = .Kasa.ToString()
            ' For a loaded document the document type becomes read-only once it has a value.
            If .SostObj = SostDataObj.DefiniranOdBaza Then
                If txtSifDok.Text <> "" Then
                    txtSifDok.ReadOnly = True
                Else
                    txtSifDok.ReadOnly = False
                End If
            End If

            ' For a new document the document number follows the calculation number, in the screen
            ' and in the object.
            txtBrDok.Enabled = False
            If .SostObj = SostDataObj.DefiniranNov Then
                txtBrDok.Text = txtBrKalk.Text
                MojDevKalk.Broj_dok = txtBrDok.Text
            End If

        End With
        ' Rows are drawn before the tax checkbox is decided. Later edits are computed with the
        ' checkbox state set here.
        DodeliMatStavki()
        OdrediSoBezDanok()

        ' A posted document cancels the action and then goes on to the organisation and type
        ' check. A transferred document, or a liquidated one (when likvid_mag = "D" and Likvid is
        ' neither "M" nor blank), cancels and returns at once.
        If MojDevKalk.VoGLK = "D" Then
            MsgBox("Proknizen dokument vo GLK--ne moze da se menuva")
            Ponisti_Akc(True)
        Else
            If MojDevKalk.Prenesen = "D" Then
                MsgBox("Prenesen dokument--ne moze da se menuva")
                Ponisti_Akc(True)
                Exit Sub
            End If
            ' Likvid "M" is the value DrugoProveriAkc itself writes, so documents saved from this
            ' screen stay editable.
            If (LikvidMag = "D") AndAlso (MojDevKalk.Likvid <> "M") AndAlso (MojDevKalk.Likvid.Trim <> "") Then
                MsgBox("Likvidiran dokument--ne moze da se menuva")
                Ponisti_Akc(True)
                Exit Sub
            End If
        End If

        ' Only defined documents are checked against the allowed organisation and type lists.
        If Not MojDevKalk.SostObj = SostDataObj.Nedefiniran Then
            If Not ProvOgranOeDok() Then
                Ponisti_Akc(True)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Decides the with/without-tax checkbox. A loaded document follows its first item's
    ''' StDanProdCena flag. A new document, or a loaded one whose flag is neither "D" nor "N",
    ''' follows the organisation setting.
    ''' </summary>
    Private Sub OdrediSoBezDanok()
        Dim Pom As String
        ' An undefined document leaves the checkbox as it was.
        If MojDevKalk.SostObj = SostDataObj.Nedefiniran Then
            Exit Sub
        End If

        'vo slucaj da se vcita stara (postoecki dokument)
        If MojDevKalk.SostObj = SostDataObj.DefiniranOdBaza Then
            ' UBound is -1 for an empty item array, so a loaded document with no items falls
            ' through to the organisation setting.
            If UBound(MojDevKalk.MatDevStavki) >= 0 Then
                Pom = MojDevKalk.MatDevStavki(0).StDanProdCena
                If Pom = "D" Then
                    chkMagSoDanok.CheckState = CheckState.Checked
                    Exit Sub

                ElseIf Pom = "N" Then
                    chkMagSoDanok.CheckState = CheckState.Unchecked
                    Exit Sub
                End If
            End If
        End If
        ' Reached for new documents and for loaded ones with no usable item flag.
        OdrediSoBezDanSporedOrg() 'ova go zema od org/ed
    End Sub
    ''' <summary>
    ''' Sets the checkbox from the organisation's CeniSoDanok. If the organisation cannot be loaded,
    ''' or the flag is neither "D" nor "N", the checkbox keeps its state.
    ''' </summary>
    Private Sub OdrediSoBezDanSporedOrg()

        Dim NodOE As New BazaOrgEd
        Dim Pom As Greski
        With NodOE
            If .Podigni(txtSifOE.Text, PodigniOpcii.Postoecki, Pom) Then
                If .CeniSoDanok = "D" Then
                    chkMagSoDanok.CheckState = CheckState.Checked
                ElseIf .CeniSoDanok = "N" Then
                    chkMagSoDanok.CheckState = CheckState.Unchecked
                End If
            End If
        End With

    End Sub

    ''' <summary>
    ''' Redraws lstStavki from MojDevKalk.MatDevStavki, skipping items without an article, and ends
    ''' with one empty row for new input.
    ''' </summary>
    Private Sub DodeliMatStavki()
        Dim i, PoslStav As Integer
        Dim MStavka() As String

        Dim SifKontrSer As String
        Dim Dod_TekFaktor As String = ""
        Dim TekPrelev As Decimal


        ' The items are copied into the form's own array, so later grid edits do not touch
        ' MojDevKalk until ProveriStavki hands the rebuilt array back.
        With MojDevKalk
            ' With an empty array UBound is -1, ReDim makes an empty array and Array.Copy copies 0
            ' elements.
            PoslStav = UBound(.MatDevStavki)
            ReDim MatStavki(PoslStav)
            Array.Copy(.MatDevStavki, MatStavki, PoslStav + 1)
        End With


        ' Drawing is bracketed by PocniCrtanje and ZavrsiCrtanjeBezFokus so the grid is rebuilt
        ' without taking the focus.
        With lstStavki
            .PocniCrtanje()
            .BrisiLista()

            For i = 0 To PoslStav
                ' Items with an empty article code are not shown, and ProveriStavki will then drop
                ' them on save.
                If MatStavki(i).StSifra_Art <> "" Then
                    If MatStavki(i).StKontrSer Is Nothing Then SifKontrSer = "" Else SifKontrSer = MatStavki(i).StKontrSer
                    ' With Prelev_Edm = "D" the stored levy total becomes a per-unit value. For
                    ' example, 50 over a quantity of 10 shows 5. A zero quantity keeps the total.
                    TekPrelev = MatStavki(i).StPrelev
                    If PrelevEdm = "D" And MatStavki(i).StKolic <> 0 Then TekPrelev = TekPrelev / MatStavki(i).StKolic
                    ' Twenty values, one per column, in exactly the order the columns were added
                    ' in NacrtajEkran. Adding, removing or moving a column means changing these
                    ' indexes too.
                    ReDim MStavka(19)
                    MStavka(0) = MatStavki(i).StSifra_Art
                    MStavka(1) = MatStavki(i).StImeArt
                    MStavka(2) = MatStavki(i).StEdMera
                    ' The packaging column is filled with an empty string. PresmPakuv fills it
                    ' only when a row is entered.
                    MStavka(3) = Dod_TekFaktor
                    MStavka(4) = Convert.ToString(MatStavki(i).StKolic)
                    MStavka(5) = Convert.ToString(MatStavki(i).StDevCena)
                    MStavka(6) = Convert.ToString(MatStavki(i).StUces)
                    MStavka(7) = Convert.ToString(MatStavki(i).StCarProc)
                    MStavka(8) = Convert.ToString(TekPrelev)
                    MStavka(9) = Convert.ToString(MatStavki(i).StKaloProc)
                    MStavka(10) = Convert.ToString(MatStavki(i).StProdCena)
                    MStavka(11) = MatStavki(i).StCarBroj
                    MStavka(12) = Convert.ToString(MatStavki(i).StTrPredCar)
                    MStavka(13) = Convert.ToString(MatStavki(i).StTrPoCar)
                    MStavka(14) = MatStavki(i).StPTar
                    MStavka(15) = Convert.ToString(MatStavki(i).StPOsn)
                    ' Stock and current price start at "0" and are refilled by the lookup when the
                    ' row is entered.
                    MStavka(16) = "0"
                    MStavka(17) = "0"
                    MStavka(18) = SifKontrSer
                    MStavka(19) = MatStavki(i).StFaktKolic.ToString
                    ' The hidden columns, including tariff, tax rate and customs number, come from
                    ' the saved item, so PrikDodPolinja can show them without a database call.
                    .DodajRedica(MStavka)
                End If
            Next
            ' The trailing empty row lets the user continue adding items.
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()

        End With

    End Sub

    ''' <summary>
    ''' Runs before the base class saves. It fixes the document type, price flag and journal,
    ''' rebuilds the items from the grid and marks the liquidation state. For order take-overs it
    ''' also updates agreed prices and records the source order.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim Ok As Boolean

        ' These values are set on every save, whatever the user typed in txtSifDok.
        MojDevKalk.DaliCenaSoa = "D"
        MojDevKalk.Sifra_dok = "132"
        MojDevKalk.Sifra_nal = bSifNal


        ' ProveriStavki as shown always returns True, so Ok depends only on the order branch
        ' below.
        Ok = ProveriStavki()
        ' With likvid_mag = "D" a saved document gets Likvid = "M", which MojDevKalk_DodeliOdObj
        ' treats as still editable.
        If Ok AndAlso (LikvidMag = "D") Then
            MojDevKalk.Likvid = "M"
        End If

        ' The source-document fields are cleared first, so they stay filled only when an order was
        ' taken over, SifAvtoDel = "D" and every agreed-price update succeeded.
        MojDevKalk.RealOe = "" : MojDevKalk.RealDok = "" : MojDevKalk.RealBroj = ""
        ' AzurDogCeni runs only in this case. A failed update returns False, which the base class
        ' receives as the result of this check.
        If Ok AndAlso (TekParam.SifAvtoDel = "D") AndAlso bPrevzOdNar Then
            Ok = AzurDogCeni()
            If Ok Then
                MojDevKalk.RealOe = bPrevzNar.Sifra_oe
                MojDevKalk.RealDok = bPrevzNar.Sifra_Nar
                MojDevKalk.RealBroj = bPrevzNar.Broj_Nar
            End If
        End If

        Return Ok

    End Function

    ''' <summary>
    ''' Sums quantity × foreign price × (1 − discount/100) × (1 − kasa/100) × rate over all items.
    ''' For example, 10 × 5 × 0.9 × 0.98 × 61.5 = 2712.15 for one row with a 10% discount and kasa
    ''' 2. It also returns the total levy through wVkPrelevman.
    ''' </summary>
    Private Function OdrediSumaDeviznaVoDenari(ByVal MatDevStav() As DevStavki, ByRef wVkPrelevman As Decimal) As Decimal
        'Procedurata ja naoga vrednosta na devizniot del vo denari za site redovi

        Dim i As Integer
        Dim PakKolic, NeumSuma, DenSuma, DevDef As Decimal

        ' Both results start at 0, so an empty array yields 0 and 0.
        OdrediSumaDeviznaVoDenari = 0
        wVkPrelevman = 0
        ' The kasa percentage is read from the screen, not from MojDevKalk.Kasa. The rate,
        ' however, comes from MojDevKalk.Kurs.
        DevDef = Konv.TxtVoDec(txtKasa.Text)

        For i = 0 To UBound(MatDevStav)
            PakKolic = MatDevStav(i).StKolic
            NeumSuma = MatDevStav(i).StDevCena * (1 - MatDevStav(i).StUces / 100) * (1 - DevDef / 100)
            DenSuma = NeumSuma * MojDevKalk.Kurs
            OdrediSumaDeviznaVoDenari = OdrediSumaDeviznaVoDenari + PakKolic * DenSuma
            wVkPrelevman = wVkPrelevman + MatDevStav(i).StPrelev
        Next

    End Function

    ''' <summary>
    ''' Rebuilds the item array from every grid row that has an article code and stores it in
    ''' MojDevKalk.MatDevStavki. The with/without-tax flag, fixed values and per-unit levy
    ''' conversion are applied on the way. Rows without an article are dropped.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim i, poslstav As Integer
        Dim BrojRedici As Integer
        Dim StavProdCena As String
        ProveriStavki = True

        ' Grid rows are numbered from 1 in Pole, while the array is indexed from 0.
        BrojRedici = lstStavki.BrojNaRedici
        ' Every item gets the same flag, taken from the checkbox. OdrediSoBezDanok later reads it
        ' back from the first item.
        If chkMagSoDanok.CheckState = CheckState.Checked Then StavProdCena = "D" Else StavProdCena = "N"


        ' With no rows the array ends up empty, and that empty array is handed to MojDevKalk.
        ReDim MatStavki(-1)
        If BrojRedici > 0 Then
            ' One more slot than the row count is reserved, and the surplus is trimmed at the end.
            ' If no row has an article, poslstav stays -1 and the array becomes empty.
            ReDim MatStavki(BrojRedici)
            poslstav = -1

            ' Loop index i reads grid row i + 1.
            For i = 0 To BrojRedici - 1
                ' Only rows with a non-blank article code are kept, so blank rows in between close
                ' up.
                If lstStavki.Pole("sifart", i + 1).Trim <> "" Then
                    poslstav = poslstav + 1

                    ' Text cells are parsed with Konv.TxtVoDec, and the result feeds the price and
                    ' amount fields.
                    With MatStavki(poslstav)
                        .StSifra_Art = lstStavki.Pole("sifart", i + 1).Trim
                        .StKolic = Konv.TxtVoDec(lstStavki.Pole("kolic", i + 1))
                        .StDevCena = Konv.TxtVoDec(lstStavki.Pole("devcena", i + 1))
                        .StUces = Konv.TxtVoDec(lstStavki.Pole("uces", i + 1))
                        ' Price-is-amount, purchase price, unit tax and unit cost are set to fixed
                        ' values here for every item.
                        .StCenaIznos = "N"
                        .StPTar = lstStavki.Pole("ptar", i + 1)
                        .StPOsn = Konv.TxtVoDec(lstStavki.Pole("posn", i + 1))
                        .StCarBroj = lstStavki.Pole("carbr", i + 1)
                        .StCarProc = Konv.TxtVoDec(lstStavki.Pole("carproc", i + 1))
                        .StPrelev = Konv.TxtVoDec(lstStavki.Pole("prelev", i + 1))
                        ' The reverse of the conversion in DodeliMatStavki. A per-unit levy of 5
                        ' on a quantity of 10 is stored as 50. A zero quantity stores the typed
                        ' value as it is.
                        If PrelevEdm = "D" And MatStavki(poslstav).StKolic <> 0 Then
                            MatStavki(poslstav).StPrelev = MatStavki(poslstav).StPrelev * MatStavki(poslstav).StKolic
                        End If
                        .StKaloProc = Konv.TxtVoDec(lstStavki.Pole("kaloproc", i + 1))

                        .StTrPredCar = Konv.TxtVoDec(lstStavki.Pole("trpred", i + 1))
                        .StTrPoCar = Konv.TxtVoDec(lstStavki.Pole("trpo", i + 1))
                        .StProdCena = Konv.TxtVoDec(lstStavki.Pole("prodcena", i + 1))

                        .StDanProdCena = StavProdCena
                        .StNabCena = 0
                        .StEdPlatDan = 0
                        .StEdTrosok = 0
                        .StKontrSer = lstStavki.Pole("kontrser", i + 1)
                        .StFaktKolic = Konv.TxtVoDec(lstStavki.Pole("faktkolic", i + 1))

                    End With
                End If
            Next


            'kraj na zapolnuvanje na MatStavki() so stavkite
            ReDim Preserve MatStavki(poslstav)

        End If
        ' The form's array and MojDevKalk's array are then the same object, so later changes to
        ' one are seen in the other.
        MojDevKalk.MatDevStavki = MatStavki
    End Function
#Region "Konstruktor i definitori"

    Private Sub txtBrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Validated
        MojDevKalk.Broj_dok = txtBrDok.Text
    End Sub

    ''' <summary>
    ''' A non-zero journal number is written to the object but reset to 0 when dev_kalk_beznal =
    ''' "D".
    ''' </summary>
    Private Sub txtBrNal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrNal.Validated
        MojDevKalk.Broj_nal = Konv.TxtVoInt(txtBrNal.Text)
        If MojDevKalk.Broj_nal <> 0 Then
            If BezNalMat = "D" Then
                txtBrNal.Text = "0"
                MojDevKalk.Broj_nal = 0
            End If
        End If
    End Sub

    Private Sub txtECD_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtECD.Validated
        MojDevKalk.ECD = txtECD.Text
    End Sub

    ''' <summary>
    ''' Stores the date. For a new document with a currency it also refreshes the rate. A rate of 0
    ''' from DajKursZaDatum leaves the existing rate in place.
    ''' </summary>
    Private Sub txtDatDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDok.Validated
        MojDevKalk.Datum_dok = txtDatDok.Value
        ' Without a currency there is nothing to look up.
        If txtSifVal.Text = "" Then Exit Sub
        ' Loaded documents keep their saved rate when the date changes.
        If MojDevKalk.SostObj <> SostDataObj.DefiniranNov Then Exit Sub

        Dim SifVal As String
        Dim DatKurs As Date
        Dim Pom, Pom1, Pom2, Kurs As Decimal

        SifVal = txtSifVal.Text
        DatKurs = txtDatDok.Value
        Pom = 0 : Pom1 = 0 : Pom2 = 0
        ' The three extra values come back by reference and are not used here.
        Kurs = BazaKrsVaznost.DajKursZaDatum(SifVal, DatKurs, Pom, Pom1, Pom2)
        ' Setting txtKurs.Text does not store the rate in MojDevKalk. txtKurs_Validated does that
        ' once that field is validated.
        If Kurs <> 0 Then
            txtKurs.Text = Kurs.ToString()
        End If
    End Sub

    Private Sub txtOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpis.Validated
        MojDevKalk.Opis = txtOpis.Text
    End Sub

    ''' <summary>
    ''' The document type is forced to "132", whatever was typed. An empty document or journal
    ''' number is then taken from the object.
    ''' </summary>
    Private Sub txtSifDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Validated
        txtSifDok.Text = "132"
        MojDevKalk.Sifra_dok = txtSifDok.Text
        If txtBrDok.Text = "" Then
            txtBrDok.Text = MojDevKalk.Broj_dok
        End If
        If txtSifNal.Text = "" Then
            txtSifNal.Text = MojDevKalk.Sifra_nal
        End If

    End Sub

    ''' <summary>
    ''' F11 in the journal-number field opens a journal entry screen as an MDI child, without a link
    ''' back to this field.
    ''' </summary>
    Private Sub txtBrNal_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBrNal.KeyDown
        If e.KeyCode = Keys.F11 Then
            Dim MojObj As New BazaNalozi
            Dim MojMask As New MaskNalozi(MojObj, "a-vnesnal")
            MojMask.MdiParent = oForm
            MojMask.Show()
        End If
    End Sub

    ''' <summary>
    ''' Stores the organisation code, then shows or hides the selling-price column depending on
    ''' MojDevKalk.Nabavni. The grid width switches between the wide and the narrow size to match.
    ''' </summary>
    Private Sub txtSifOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOE.Validated
        MojDevKalk.Sifra_oe = txtSifOE.Text

        ' Nabavni = "D" hides the column by shrinking it to KonfSirinaSkriena and makes it
        ' read-only. Any other value shows it at KonfSirinaPCena and makes it editable.
        If MojDevKalk.Nabavni = "D" Then
            lstStavki.PoleSetReadOnly("prodcena", True)
            lstStavki.PoleSetSirina("prodcena", KonfSirinaSkriena)
            lstStavki.Width = KonfSirGridSkraten
        Else
            lstStavki.PoleSetReadOnly("prodcena", False)
            lstStavki.PoleSetSirina("prodcena", KonfSirinaPCena)
            lstStavki.Width = KonfSirGridSirok
        End If
    End Sub


#End Region



    ''' <summary>
    ''' Keys for the left-side menu entries of this screen.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim a() As String = {"a-katart", "a-tipdok", "a-tekzal", "a-cbroevi", "h-MF10"}
        Return a
    End Function


#Region "Ne baruvalo e vo trigp4"

    ''' <summary>
    ''' These handlers store one header field each in MojDevKalk. The currency handler also
    ''' refreshes the rate for new documents.
    ''' </summary>
    Private Sub txtBrKalk_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrKalk.Validated
        MojDevKalk.Broj_kalk = txtBrKalk.Text.Trim
    End Sub

    Private Sub txtSifNal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifNal.Validated
        MojDevKalk.Sifra_nal = txtSifNal.Text.Trim
    End Sub

    Private Sub txtStorno_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStorno.Validated
        MojDevKalk.Storno = txtStorno.Text
    End Sub

    ''' <summary>
    ''' Same rate refresh as txtDatDok_Validated, triggered here by a change of currency.
    ''' </summary>
    Private Sub txtSifVal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifVal.Validated
        MojDevKalk.KojaVal = txtSifVal.Text.Trim
        If txtSifVal.Text = "" Then Exit Sub

        ' Only a new document gets a fresh rate. A rate of 0 keeps the current text.
        If MojDevKalk.SostObj <> SostDataObj.DefiniranNov Then Exit Sub
        Dim SifVal As String
        Dim DatKurs As Date
        Dim Pom, Pom1, Pom2, Kurs As Decimal

        SifVal = txtSifVal.Text
        DatKurs = txtDatDok.Value
        Pom = 0 : Pom1 = 0 : Pom2 = 0
        Kurs = BazaKrsVaznost.DajKursZaDatum(SifVal, DatKurs, Pom, Pom1, Pom2)
        If Kurs <> 0 Then txtKurs.Text = Kurs.ToString()
    End Sub

    ''' <summary>
    ''' The rate used by OdrediSumaDeviznaVoDenari and KaziKolkuDaDopolni comes from here, not from
    ''' the text box.
    ''' </summary>
    Private Sub txtKurs_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKurs.Validated
        MojDevKalk.Kurs = Konv.TxtVoDec(txtKurs.Text)
    End Sub

    ''' <summary>
    ''' On entering an empty or invalid calculation number, the next number is proposed, but only
    ''' once the organisation is known. A number of 1 or more is kept.
    ''' </summary>
    Private Sub txtBrKalk_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrKalk.Enter
        ' The non-short-circuit And evaluates both sides. Neither side has side effects.
        If (Konv.TxtVoInt(txtBrKalk.Text) < 1) And (txtSifOE.Text <> "") Then
            txtBrKalk.Text = MojDevKalk.SledenBroj(cn)
        End If
    End Sub

    ''' <summary>
    ''' Changes typed in the detail box go back to the current row and to the hidden grid editor,
    ''' the reverse of PrikDodPolinja.
    ''' </summary>
    Private Sub txtDCarBroj_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDCarBroj.Validated
        lstStavki.Stavi("carbr", txtDCarBroj.Text)
        txtCarBroj.Text = txtDCarBroj.Text
    End Sub

    ''' <summary>
    ''' Reads the tax rate for the typed tariff. It then writes the tariff and rate to the current
    ''' row and to the hidden editors, even when the read failed or found nothing.
    ''' </summary>
    Private Sub txtDSifTar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDSifTar.Validated
        Dim rdAcc As SqlDataReader

        Try
            Dim cmd As New SqlCommand
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniTarifa"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@sifra_tar", txtDSifTar.Text))
                rdAcc = .ExecuteReader()
            End With

            With rdAcc
                ' If several rows come back, the last one wins. If none does, lblDPOsn keeps its
                ' previous rate.
                Do While .Read
                    lblDPOsn.Text = Convert.ToString(.Item("procosn"))

                Loop
                .Close()
            End With
        Catch myExcept As Exception
            Try
                MessageBox.Show(myExcept.Message)
                rdAcc.Close()
            Catch
            End Try
        End Try
        ' These run after the Try, so the row always gets the typed tariff, possibly with the old
        ' rate.
        lstStavki.Stavi("ptar", txtDSifTar.Text)
        lstStavki.Stavi("posn", lblDPOsn.Text)

        txtSifTar.Text = txtDSifTar.Text
        txtPOsn.Text = lblDPOsn.Text
    End Sub

    ''' <summary>
    ''' Costs typed in the detail box go straight into the current row's hidden columns.
    ''' </summary>
    Private Sub txtDTrPoCar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDTrPoCar.Validated
        lstStavki.Stavi("trpo", txtDTrPoCar.Text)
        txtTrPoCar.Text = txtDTrPoCar.Text
    End Sub

    Private Sub txtDTrPredCar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDTrPredCar.Validated
        lstStavki.Stavi("trpred", txtDTrPredCar.Text)
        txtTrPredCar.Text = txtDTrPredCar.Text
    End Sub


#End Region


    ''' <summary>
    ''' Exit callback of the article column. It refreshes the lookups, forced when the code changed,
    ''' then fills the discount and shows the detail box. Returning True always lets the focus move
    ''' on.
    ''' </summary>
    Private Function txtSifArt_Izlez() As Boolean

        ' ImaPromena acts as the force flag, so only a changed code re-reads the tariff and
        ' re-proposes prices.
        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena)
        NajdiRabat()
        PrikDodPolinja()
        Return True
    End Function

    ''' <summary>
    ''' An empty article clears the row discount. A row discount of 0 or blank takes the general
    ''' discount from txtGenUces, and a non-zero row discount is kept.
    ''' </summary>
    Private Sub NajdiRabat()
        If txtSifArt.Text.Trim() = "" Then
            txtUces.Text = ""
        Else
            If Konv.TxtVoDec(txtUces.Text.Trim()) = 0 Then txtUces.Text = txtGenUces.Text
        End If

    End Sub

    ''' <summary>
    ''' Raised by the article editor when it has a provisional value. It does the same lookups as
    ''' the exit callback but leaves the discount alone.
    ''' </summary>
    Private Sub txtSifArt_ImamVrednost() Handles txtSifArt.ImamPrivrVrednost
        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena)
        PrikDodPolinja()
    End Sub


    ''' <summary>
    ''' On entering a row, the lookups run unforced. Prices typed in that row are kept, but the
    ''' unit, factor, stock and current price are refreshed. Then the detail box, the packaging
    ''' count and the total are recomputed.
    ''' </summary>
    Private Sub lstStavki_VoNovaRedica(ByVal kojaredica As Integer) Handles lstStavki.VoNovaRedica
        ' An empty row's code makes NajdiDodPolinja return at once, so the detail box shows the
        ' empty row's values.
        NajdiDodPolinja(lstStavki.Pole("sifart"), False)
        PrikDodPolinja()
        PresmPakuv()

        PrikSumi()
    End Sub


    ''' <summary>
    ''' Sums every grid row with IznosRed and shows the purchase total in lblNabVr.
    ''' KaziKolkuDaDopolni later reads that label back.
    ''' </summary>
    Private Sub PrikSumi()
        Dim i, j As Integer
        Dim MIzn, TekIzn As Decimal
        Dim TekDan1, TekDan2, PDan1, PDan2 As Decimal
        Dim MagIzn As Decimal
        Dim NabaviVkDanok As Decimal = 0
        Dim NabaviVo As Decimal = 0
        Dim MagIznosVk As Decimal = 0
        Dim Danok1 As Decimal = 0
        Dim Danok2 As Decimal = 0
        Dim NeFaktDanok As Decimal = 0
        Dim NeFaktDanOpc As Decimal = 0
        ' BrojNaRedici is used as a 1-based upper bound, matching the row numbers IznosRed passes
        ' to Pole.
        j = lstStavki.BrojNaRedici

        ' The empty trailing row adds 0 to each sum, because blank cells are read as 0 in
        ' IznosRed.
        For i = 1 To j
            IznosRed(TekIzn, MIzn, MagIzn, i, TekDan1, TekDan2, PDan1, PDan2)
            NabaviVkDanok = NabaviVkDanok + TekIzn
            NabaviVo = NabaviVo + MIzn
            MagIznosVk = MagIznosVk + MagIzn
            Danok1 = Danok1 + TekDan1
            Danok2 = Danok2 + TekDan2
            NeFaktDanok = NeFaktDanok + PDan1
            NeFaktDanOpc = NeFaktDanOpc + PDan2
        Next

        ' Totals are rounded after summing rounded row amounts, so the sum of rounded rows can
        ' differ from a direct rounding of the total.
        NabaviVkDanok = Math.Round(NabaviVkDanok, bZaokrSumaDok)
        NabaviVo = Math.Round(NabaviVo, bZaokrSumaDokInterna)

        Danok1 = Math.Round(Danok1, 2)
        Danok2 = Math.Round(Danok2, 2)
        NeFaktDanok = Math.Round(NeFaktDanok, 2)
        NeFaktDanOpc = Math.Round(NeFaktDanOpc, 2)

        ' Only the purchase total is displayed. The tax and stock sums are computed here but
        ' written nowhere.
        lblNabVr.Text = NabaviVkDanok.ToString(bSumaFormat)

    End Sub

    ''' <summary>
    ''' Computes one row's purchase amount, its stock amount without and with tax, and its tax split
    ''' into the two buckets by the rate threshold. Blank cells count as 0, while a non-numeric text
    ''' would make Convert.ToDecimal throw.
    ''' </summary>
    Private Sub IznosRed(ByRef NabIznos As Decimal, ByRef MagIznos As Decimal, ByRef MagIznosDan As Decimal, _
                            ByVal KojRed As Integer, ByRef Danok1 As Decimal, ByRef Danok2 As Decimal, ByRef PDanok1 As Decimal, _
                            ByRef PDanok2 As Decimal)

        ' ..........  1) Izraz za nabaven iznos ........................................
        '  KOLIC * DEVCENA * (1-UCES/100) * (1-KASA/100)

        '  ...................... 2)  Izraz za  MagIznos *****************************
        '      PCENA * KOLIC / StapkaVkluc

        Dim Pom As String
        ' TDovoz holds the quantity, and TekNabCena holds the price from the devcena column.
        Dim TekNabCena, TekProdCena, TDovoz As Decimal
        Dim DtekDDV As Decimal
        Dim DtekStapka As Decimal
        Dim StapkaVkluc As Decimal
        Dim StapkaDan As Decimal
        Dim TekUces As Decimal
        Dim DevDef As Decimal

        ' Cells are read by row number KojRed, not from the current-row editors.
        Pom = lstStavki.Pole("uces", KojRed)
        If Pom.Trim = "" Then TekUces = 0 Else TekUces = Convert.ToDecimal(Pom)

        Pom = lstStavki.Pole("posn", KojRed)
        If Pom.Trim = "" Then DtekDDV = 0 Else DtekDDV = Convert.ToDecimal(Pom)

        ' A fixed factor of 1, so it leaves the tax formulas unchanged.
        DtekStapka = 1

        ' With tax-inclusive prices, StapkaVkluc removes tax from the selling price. Otherwise
        ' StapkaDan adds it. For example, at rate 18, 118 becomes 100 net, or 100 becomes 118
        ' gross.
        If chkMagSoDanok.CheckState = CheckState.Checked Then
            StapkaVkluc = 1 + DtekDDV / 100
            StapkaDan = 1
        Else
            StapkaVkluc = 1
            StapkaDan = 1 + DtekDDV / 100

        End If

        ' The row's quantity drives all amounts.
        Pom = lstStavki.Pole("kolic", KojRed)
        If Pom.Trim = "" Then TDovoz = 0 Else TDovoz = Convert.ToDecimal(Pom)


        'Zemi na stavka
        Pom = lstStavki.Pole("devcena", KojRed)
        If Pom.Trim = "" Then TekNabCena = 0 Else TekNabCena = Convert.ToDecimal(Pom)

        Pom = lstStavki.Pole("prodcena", KojRed)
        If Pom.Trim = "" Then TekProdCena = 0 Else TekProdCena = Convert.ToDecimal(Pom)

        ' The kasa percentage comes from the header and applies to every row alike.
        DevDef = Konv.TxtVoDec(txtKasa.Text)

        ' A rate above bGranDanok (12) goes to bucket 1, otherwise to bucket 2. For example,
        ' quantity 10, price 5, discount 10 and kasa 2 give a base of 44.1. At rate 18 that is
        ' Danok1 = 7.938, and at rate 5 it is Danok2 = 2.205.
        If DtekDDV > bGranDanok Then 'ako e povecje 
            Danok2 = 0
            PDanok2 = 0
            Danok1 = (((((TDovoz * TekNabCena * (1 - TekUces / 100)) * (1 - DevDef / 100)) * DtekStapka) _
                                * DtekDDV) / 100)
            PDanok1 = (((TDovoz * TekProdCena) / StapkaVkluc) * DtekDDV) / 100
        Else
            Danok1 = 0
            PDanok1 = 0
            Danok2 = (((((TDovoz * TekNabCena * (1 - TekUces / 100)) * (1 - DevDef / 100)) * DtekStapka) _
                                * DtekDDV) / 100)
            PDanok2 = (((TDovoz * TekProdCena) / StapkaVkluc) * DtekDDV) / 100

        End If

        ' The same base as the tax formula, rounded to bZaokrStavkaDok places. For example, 44.1
        ' for the row above.
        NabIznos = Math.Round(TDovoz * TekNabCena * (1 - TekUces / 100) * (1 - DevDef / 100), bZaokrStavkaDok)
        ' The net stock amount divides the selling-price total by StapkaVkluc, which is 1 when
        ' prices are entered without tax.
        MagIznos = Math.Round((TDovoz * TekProdCena) / StapkaVkluc, bZaokrStavkaDok)
        'SoDanok
        MagIznosDan = Math.Round(TDovoz * TekProdCena * StapkaDan, bZaokrStavkaDok)

    End Sub

    ''' <summary>
    ''' Prints the document. The F3DevKalk_PecCeni setting decides whether the retail and agreed
    ''' price kinds are printed instead of the basic price.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()

        Dim MaloproCena As KojaCena = KojaCena.Osnovna
        Dim DogCena As KojaCena = KojaCena.Osnovna
        Dim i As Integer
        ' The setting is a comma-separated list of letters. "M" selects the retail price and "D"
        ' the agreed price, and other letters are ignored. For example, "M,D" selects both.
        Dim CeniStr() As String = Split(PecCeni, RazdelnikChar)
        For i = 0 To UBound(CeniStr)
            If CeniStr(i) = "M" Then ' malopro
                MaloproCena = KojaCena.MalCena
            ElseIf CeniStr(i) = "D" Then ' dogovorna
                DogCena = KojaCena.DogCena
            End If
        Next

        ' SecZB becomes Da when dev_kalk_detal = "D" or for one firm code.
        Dim SecZB As DaNe = DaNe.Ne
        If DevKalkDetal = "D" OrElse TekParam.KojaFirma.Trim = "CALNOREL" Then
            SecZB = DaNe.Da
        End If

        ' Prints organisation, type and calculation number from MojDevKalk. That is the saved
        ' state, not unsaved screen edits.
        IzvMater.FakturaKalkulacija("P", txtSifOE.Text, MojDevKalk.Sifra_dok, MojDevKalk.Broj_kalk, "", _
                                    TipObrazec.Priemnica, False, DaNe.Ne, 1, DogCena, MaloproCena, "X", _
                                    DaNe.Ne, DaNe.Da, DaNe.Ne)
    End Sub

#Region "Trosoci specir danoci "

    ''' <summary>
    ''' These handlers store the extra cost and tax amounts in MojDevKalk as decimals. Blank text is
    ''' parsed by Konv.TxtVoDec.
    ''' </summary>
    Private Sub txtNeFaktTr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNeFaktTr.Validated
        MojDevKalk.NeFaktTros = Konv.TxtVoDec(txtNeFaktTr.Text)
    End Sub
    Private Sub txtNeFaktD1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNeFaktD1.Validated
        MojDevKalk.NeFaktDanok1 = Konv.TxtVoDec(txtNeFaktD1.Text)
    End Sub
    Private Sub txtNeFaktD2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNeFaktD2.Validated
        MojDevKalk.NeFaktDanok2 = Konv.TxtVoDec(txtNeFaktD2.Text)
    End Sub

    Private Sub txtDodDanok1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDodDanok1.Validated
        MojDevKalk.Danok1Opc = Konv.TxtVoDec(txtDodDanok1.Text)
    End Sub

    Private Sub txtDodDanok2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDodDanok2.Validated
        MojDevKalk.Danok2Opc = Konv.TxtVoDec(txtDodDanok2.Text)
    End Sub

#End Region

#Region "Sifrarnici za odenj.."
    ''' <summary>
    ''' Attached to the form's own KeyDown, so it sees keys from any control. bGridAktiven decides
    ''' whether a key acts on the current row or on the document as a whole.
    ''' </summary>
    Private Sub lstStavki_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        ' F4 opens the article card in the grid. Outside it, F4 takes over a document with mode
        ' "N".
        If e.KeyCode = Keys.F4 AndAlso Not e.Alt Then
            If bGridAktiven Then
                PrikKartica(sender, Nothing)
            Else
                ' F4 takes over a document of the same type or another item document. F7 uses the
                ' consignment path, and F5 uses an order.
                PrevzOdDok("N")
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.F7 And Not e.Alt Then
            ' F7 in the grid shows stock for all organisations. Outside, it takes over with mode
            ' "D".
            If bGridAktiven Then
                PrikSiteOeZaliha(sender, Nothing)
            Else
                PrevzOdDok("D")
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.F5 And Not e.Alt Then
            ' F5 is marked handled even in the grid, where it does nothing.
            If Not bGridAktiven Then
                PrevzOdDok("P")
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.F10 Then
            ' F10 works in both areas and reports the extra cost needed from the financial
            ' documents and the purchase total.
            KaziKolkuDaDopolni(MatStavki)
            e.Handled = True
        ElseIf e.KeyCode = Keys.F6 And Not e.Alt Then
            ' F6 switches the focus between the header and the grid.
            ToggleDefKontrola(True)
            e.Handled = True

        ElseIf e.KeyCode = Keys.I And e.Alt Then
            If bGridAktiven Then
                VmetniRed()
                e.Handled = True
            End If

        ElseIf e.KeyCode = Keys.F11 AndAlso Not e.Alt Then
            ' F11 opens the selling-price calculation for the current article only from the grid.
            ' In the journal field, the field's own handler uses F11.
            If bGridAktiven Then
                PresmKalkCena()
                e.Handled = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Inserts an empty row at the current position, refreshes the editors from the list and puts
    ''' the focus on the article code.
    ''' </summary>
    Private Sub VmetniRed()
        lstStavki.InsertRedica(lstStavki.TekovnaRedica)
        lstStavki.OsveziOdLista()
        Me.ActiveControl = txtSifArt
    End Sub

    ''' <summary>
    ''' Lets the user pick an organisation (defaulting to the header's), then opens the article card
    ''' for the current article in descending order.
    ''' </summary>
    Private Sub PrikKartica(ByVal sender As Object, ByVal e As EventArgs)

        Dim ArtProf As String
        Dim SifOE As String

        SifOE = txtSifOE.Text.Trim
        ' Izbor.Opcii can overwrite SifOE by reference. A blank result falls back to the header
        ' organisation.
        If Izbor.Opcii("KartArt", "OrgEd", SifOE, "OrgEd", 3) Then
            If SifOE.Trim() = "" Then SifOE = txtSifOE.Text.Trim()

            Dim TipZemaj As String
            ' EkranDef = "D" selects mode "G", otherwise "E".
            If TekParam.EkranDef = "D" Then TipZemaj = "G" Else TipZemaj = "E"

            ArtProf = txtSifArt.Text.Trim()
            IzvMater.KarticaArt(TipZemaj, SifOE, ArtProf, "", "", "", RastiOpagja.Opagjacki, "", DaNe.Ne, "", DaNe.Ne)
        End If
    End Sub

    ''' <summary>
    ''' Shows a modal stock overview for the current article across organisations. With no article
    ''' it only beeps.
    ''' </summary>
    Private Sub PrikSiteOeZaliha(ByVal sender As Object, ByVal e As EventArgs)
        Dim JKZO As PrikZalSiteOe
        Dim ArtProf As String
        Dim NazArt As String


        ArtProf = txtSifArt.Text.Trim
        ' The article name shown in the dialog comes from the row editor.
        If ArtProf = "" Then
            Beep()
            Exit Sub
        End If
        NazArt = txtImeArt.Text.Trim
        JKZO = New PrikZalSiteOe(ArtProf, NazArt)
        JKZO.ShowDialog()
    End Sub

#End Region


#Region "Pakuvan na kolicinata .."

    ''' <summary>
    ''' Exit callback of the quantity column. It recalculates the packaging count and, when the
    ''' article needs control serials, resolves one. An empty article skips both and always lets the
    ''' focus move.
    ''' </summary>
    Private Function txtKolic_Izlez() As Boolean

        Dim ArtProf As String
        ArtProf = txtSifArt.Text.Trim
        If ArtProf = "" Then Return True

        ' PresmPakuv uses the factor left by the last lookup, which is the current row's article
        ' once the row has been entered.
        PresmPakuv()

        Dim PoebniArt As BazaDokr.KakviKontrolniBroevi
        ' Serial handling is decided by the article's flag from SpecDodPolinja together with the
        ' document's DaliRokKontr.
        PoebniArt = UnvRokKontr.TrebaKontrSer(ArtProf, bTekRokKontrDali, MojDevKalk.DaliRokKontr)
        ' The resolved serial goes into the hidden kontrser editor, so ProveriStavki stores it
        ' with the row.
        If PoebniArt = BazaDokr.KakviKontrolniBroevi.KontrolniBroevi Then
            UnvRokKontr.ResiKontrolenBroj(ArtProf, MojDevKalk.Sifra_oe, "V", txtPloviKontrSer.Text, _
            1, MojDevKalk.SostObj)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Packaging count = quantity / factor, written to the packaging editor. For example, a
    ''' quantity of 24 with a factor of 6 gives 4. It runs only when the column is shown and the
    ''' factor is positive, so a factor of 0 cannot divide.
    ''' </summary>
    Private Sub PresmPakuv()

        If (PakuvMaska = "D") AndAlso (bTekFaktor > 0) Then
            Dim Kolic As Decimal
            Kolic = Konv.TxtVoDec(txtKolic.Text)
            ' A non-whole result such as 25 / 6 is written with bPakuvFormat's decimals.
            txtPakuv.Text = (Kolic / bTekFaktor).ToString(bPakuvFormat)
        End If

    End Sub

    ''' <summary>
    ''' Exit callback of the packaging column. Quantity = packages × factor. For example, 3 packages
    ''' × 6 gives 18. With pakuv_dec other than "D", a fractional package count or quantity clears
    ''' the packaging field and keeps the old quantity.
    ''' </summary>
    Private Function txtPakuv_Izlez() As Boolean
        Dim Pakuvanje, Kolic As Decimal
        If txtSifArt.Text.Trim = "" Then Return True

        ' Without an article or a positive factor the typed count is ignored.
        If bTekFaktor <= 0 Then Return True
        Pakuvanje = Konv.TxtVoDec(txtPakuv.Text)

        ' A count of 0 or less leaves the quantity unchanged.
        If Pakuvanje > 0 Then
            Kolic = Pakuvanje * bTekFaktor

            ' For example, 2.5 packages × 4 = 10 is rejected because 2.5 is fractional, and 3 ×
            ' 1.5 = 4.5 is rejected because the quantity is fractional. Both are accepted when
            ' pakuv_dec = "D".
            If (Math.Truncate(Pakuvanje) <> Pakuvanje) OrElse (Math.Truncate(Kolic) <> Kolic) Then 'ocekuvana greska
                If PakuvDec <> "D" Then
                    txtPakuv.Text = ""
                    Return True
                End If
            End If
            ' The computed quantity is written only to the editor. PresmPakuv and the grid pick it
            ' up later.
            txtKolic.Text = Kolic.ToString(bKolicFormat)
        End If
        Return True
    End Function
#End Region

    ''' <summary>
    ''' The button always uses the order path, like F5 outside the grid.
    ''' </summary>
    Private Sub cmdPrevzProfra_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevzProfra.Click
        PrevzOdDok("P") 'Prevzeto od profaktura
    End Sub

    ''' <summary>
    ''' Copies rows from another document into a new, unsaved one after the user picks organisation,
    ''' type and number. "N" copies a same-type calculation or another item document. "P" copies
    ''' from an order after checks. Any other value, including the "D" sent by F7, loads a document
    ''' through BazaKonsDok and copies it with KopirajOdKons.
    ''' </summary>
    Public Sub PrevzOdDok(ByVal OdKons As String)
        ' Trite mozni vrednosti na prv parametar OdKons:
        '1) N - od NOV DOKUMENT
        '2) D - od DEFINIRAN DOKUMENT
        '3) P - od PRODAZEN PROFAKTURA
        Dim OeSoa As String
        Dim BrSoa As String
        Dim TipSoa As String
        Dim Greska As Greski
        Dim DokKK As BazaKonsDok
        Dim DokFinDok As BazaDevKalk
        Dim DokFinStavka As BazaDokr
        Dim DokNarac As BazaNaracki
        Dim SoaNes As String

        ' Only a new document may receive copied rows. Loaded and undefined ones are refused with
        ' a message.
        If MojDevKalk.SostObj = SostDataObj.DefiniranOdBaza Then
            MsgBox("Moze da se prevzema samo vo NOV dokument")
            Exit Sub
        End If
        If MojDevKalk.SostObj = SostDataObj.Nedefiniran Then
            MsgBox("Prvo zapocni NOV dokument")
            Exit Sub
        End If
        DokKK = New BazaKonsDok
        DokFinDok = New BazaDevKalk
        DokFinStavka = New BazaDokr
        DokNarac = New BazaNaracki

        'Prevrzema od Narac. Tip Dokumenti

        Dim PrevzPodesUByte As Integer = TekParam.ZemiInt("fra_brz_oe")
        ' Defaults from fra_brz_oe and fra_brz_dok prefill the selection when positive. Otherwise
        ' the fields start unset.
        If PrevzPodesUByte > 0 Then OeSoa = PrevzPodesUByte.ToString()
        PrevzPodesUByte = TekParam.ZemiInt("fra_brz_dok")
        If PrevzPodesUByte > 0 Then TipSoa = PrevzPodesUByte.ToString()
        ' Orders are chosen from the order-type list. All other modes use the document-type list.
        If OdKons = "P" Then
            If Not Izbor.Opcii("prevz-dok", "OrgEd", OeSoa, "OrgEd", 3, "tipdok", TipSoa, "TipNarac", _
                                3, "prevz-dok-broj", BrSoa, 8) Then
                MsgBox("Ne izbra nisto")
                Exit Sub
            End If
        Else
            If Not Izbor.Opcii("prevz-dok", "OrgEd", OeSoa, "OrgEd", 3, "tipdok", TipSoa, "TipDok", _
                                3, "prevz-dok-broj", BrSoa, 8) Then
                MsgBox("Ne izbra nisto")
                Exit Sub
            End If
        End If
        ' Zero, negative or unparsable organisation, type or number values stop the take-over.
        If Konv.TxtVoInt(BrSoa) <= 0 OrElse Konv.TxtVoInt(OeSoa) <= 0 OrElse _
            Konv.TxtVoInt(TipSoa) <= 0 Then
            MsgBox("Neispraven broj na dokument")
            Exit Sub
        End If
        SoaNes = BrSoa.Trim()
        ' Mode "N" with type "132" copies from another calculation. Any other type copies from a
        ' general item document, using the current tax checkbox.
        If OdKons = "N" Then
            ' TipSoa is compared as text, so a type of "0132" would not match.
            If TipSoa = "132" Then
                If Not DokFinDok.Podigni(OeSoa, SoaNes, "132", PodigniOpcii.Postoecki, Greska) Then
                    MsgBox("Dokumentot " & UnvFormat.OeDokBroj(OeSoa, TipSoa, SoaNes) & " ne postoi")
                    Exit Sub
                End If
                ' KopirajOdDrugaKalk changes MojDevKalk only. MojDevKalk_DodeliOdObj at the end
                ' redraws the screen.
                MojDevKalk.KopirajOdDrugaKalk(DokFinDok, True)
            Else
                If Not DokFinStavka.Podigni(OeSoa, TipSoa, SoaNes, "", "", PodigniOpcii.Postoecki, Greska) Then
                    MsgBox("Dokumentot " & UnvFormat.OeDokBroj(OeSoa, TipSoa, SoaNes) & " ne postoi")
                    Exit Sub
                End If
                MojDevKalk.KopirajOdNekojDokr(DokFinStavka, True, chkMagSoDanok.Checked)
            End If


        ElseIf OdKons = "P" Then
            ' An order must exist and must not yet be realised.
            If Not DokNarac.Podigni(OeSoa, TipSoa, SoaNes, PodigniOpcii.Postoecki, Greska) Then
                MsgBox("Dokumentot " & UnvFormat.OeDokBroj(OeSoa, TipSoa, SoaNes) & " ne postoi")
                Exit Sub
            End If
            If DokNarac.Realiziran = "D" Then
                MsgBox("Dokumentot " & UnvFormat.OeDokBroj(OeSoa, TipSoa, SoaNes) & " e veke realiziran")
                Exit Sub
            End If

            ' With SifAvtoDel = "D", every order row must have a location and a positive price.
            ' Otherwise the first failing article is named and nothing is copied.
            If TekParam.SifAvtoDel = "D" Then
                Dim SpecArt As String
                If Not ProvSiteImaatLok(DokNarac, SpecArt) Then
                    MsgBox("Nema lokacija za artikl " & SpecArt)
                    Exit Sub
                End If
                If Not ProvSiteImaatProdC(DokNarac, SpecArt) Then
                    MsgBox("Nema proda`na cena za artikl " & SpecArt)
                    Exit Sub
                End If
            End If
            ' Remembered so that DrugoProveriAkc can update agreed prices and record this order as
            ' the source on save.
            bPrevzOdNar = True
            bPrevzNar = DokNarac

            ' Rows are copied with the current tax checkbox state, which must be set before taking
            ' over.
            MojDevKalk.KopirajOdDrugaNar(DokNarac, True, chkMagSoDanok.Checked, "")
        Else 'Od konsignacioen

            If Not DokKK.Podigni(OeSoa, TipSoa, SoaNes, PodigniOpcii.Postoecki, Greska) Then
                MsgBox("Dokumentot " & UnvFormat.OeDokBroj(OeSoa, TipSoa, SoaNes) & " ne postoi")
                Exit Sub
            End If
            MojDevKalk.KopirajOdKons(DokKK, True, chkMagSoDanok.Checked) 'treba da go zeme za drugo oe
        End If

        ' The whole screen, rows included, is repainted from the updated object, and the focus
        ' moves to the date.
        MojDevKalk_DodeliOdObj()
        Me.ActiveControl = txtDatDok 'Postavi fokus od ovoj vo nekoj od procedurite
    End Sub

    ''' <summary>
    ''' The grid asks to toggle a column. Only discount, customs, levy and shrinkage may flip
    ''' between read-only and editable, and other keys are ignored.
    ''' </summary>
    Private Sub MojList_BaraAktiviranjePole(ByVal KlucRedica As String) Handles lstStavki.BaraAktiviranjePole
        If KlucRedica = "uces" OrElse KlucRedica = "carproc" OrElse KlucRedica = "prelev" OrElse KlucRedica = "kaloproc" Then
            lstStavki.PoleSetReadOnly(KlucRedica, Not (lstStavki.PoleGetReadOnly(KlucRedica)))
        End If
    End Sub

#Region "Vo vrska so prevzemanje od Naracka"
    ''' <summary>
    ''' Returns False with the first order row whose location is blank, naming its article in
    ''' wSpecArt. An order without rows passes.
    ''' </summary>
    Public Function ProvSiteImaatLok(ByVal NekojNar As BazaNaracki, _
                        ByRef wSpecArt As String) As Boolean
        Dim Stav() As StaNaracki
        Dim i, j As Integer

        wSpecArt = ""

        Stav = NekojNar.Stavki
        ' Stavki being Nothing counts as having no rows.
        If Stav Is Nothing Then Return True

        j = UBound(Stav)
        For i = 0 To j

            If Stav(i).STLokacija.Trim = "" Then
                wSpecArt = Stav(i).STSifra_Art
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Checks each order row's price. Rows proposed as "D" need a positive stock price, and the
    ''' others need a positive agreed price from the catalogue. The first failure is named in
    ''' wSpecArt.
    ''' </summary>
    Public Function ProvSiteImaatProdC(ByVal NekojNar As BazaNaracki, _
                        ByRef wSpecArt As String) As Boolean
        Dim Stav() As StaNaracki
        Dim i, j As Integer

        wSpecArt = ""

        Stav = NekojNar.Stavki
        If Stav Is Nothing Then Return True

        j = UBound(Stav)
        For i = 0 To j
            'proverka za proda`na cena
            If Stav(i).STPrifPredlog = "D" Then
                ' A price of exactly 0 fails as well as a negative one.
                If Stav(i).STMagCena <= 0 Then
                    wSpecArt = Stav(i).STSifra_Art
                    Return False
                End If
            Else
                If Stav(i).STKatDogCena <= 0 Then
                    wSpecArt = Stav(i).STSifra_Art
                    Return False
                End If
            End If
        Next
        Return True
    End Function


    ''' <summary>
    ''' For each row of the taken-over order marked "D", writes its stock price rounded to two
    ''' places as the article's agreed price. It stops at the first missing price or failed update,
    ''' and updates already done stay in the database.
    ''' </summary>
    Private Function AzurDogCeni() As Boolean
        Dim Stav() As StaNaracki
        Dim i, j As Integer
        Dim SifArti As String

        ' Uses the order stored by PrevzOdDok, so it must run only after a take-over.
        Stav = bPrevzNar.Stavki
        If Stav Is Nothing Then Return True

        j = UBound(Stav)
        For i = 0 To j
            ' Rows not marked "D" are not updated.
            If Stav(i).STPrifPredlog = "D" Then
                SifArti = Stav(i).STSifra_Art
                If Stav(i).STMagCena <= 0 Then
                    MsgBox("Artiklot nema nova prodazna cena " & SifArti)
                    Return False
                End If
                ' For example, 12.3456 is stored as 12.35.
                If Not Azur1Cena(SifArti, Math.Round(Stav(i).STMagCena, 2)) Then Return False
            End If
        Next
        Return True

    End Function
    ''' <summary>
    ''' Writes one article's agreed price with SP_IzmeniDogCena. An empty article or a non-positive
    ''' price returns True without a call, so the caller goes on.
    ''' </summary>
    Private Function Azur1Cena(ByVal wSifArt As String, ByVal SegaDogCena As Decimal) As Boolean

        If wSifArt.Trim() = "" Then Return True
        If SegaDogCena <= 0 Then Return True

        Dim selCmd As New System.Data.SqlClient.SqlCommand
        Dim sp_name As String = "SP_IzmeniDogCena"

        With selCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = sp_name
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
            .Parameters.Add(New SqlParameter("@dogcena", SegaDogCena))
            .Parameters("@dogcena").Scale = 4
            ' The procedure's return value is read as @Greska. Any non-zero value is reported and
            ' fails the save.
            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int)).Direction = ParameterDirection.ReturnValue
            .ExecuteNonQuery()
            If Convert.ToInt32(.Parameters("@Greska").Value) <> 0 Then
                MsgBox("Greska pri vnes na prodazna cena za artikl " & wSifArt)
                Return False
            End If
        End With
        Return True

    End Function

    ''' <summary>
    ''' Works out how large the extra costs should be so that the booked taxes match tax at the
    ''' valid rate on the purchase total plus the financial documents. It shows the result in a
    ''' message.
    ''' </summary>
    Private Sub KaziKolkuDaDopolni(ByVal MatDevStav() As DevStavki)
        Dim i As Integer
        Dim TrebaloDoDDV As Decimal
        Dim TrebaloDano1 As Decimal
        Dim TrebaloDano2 As Decimal
        Dim TrebaloTotal As Decimal
        Dim LimitTrebalo As Decimal
        Dim PlanSud As Decimal
        Dim DdvProcent As Decimal
        Dim PosDdvProc As Decimal
        Dim PosSud As Decimal

        Dim TekFin As BazaFinDok

        TrebaloDano1 = 0
        TrebaloDano2 = 0
        TrebaloTotal = 0

        ' SiteFinDok is read from MojDevKalk. Entries marked deleted are skipped.
        For i = 0 To UBound(MojDevKalk.SiteFinDok)
            TekFin = MojDevKalk.SiteFinDok(i)
            If TekFin.Izbrisan = False Then
                ' Types "D" and "C" add their net amount and their taxes. Type "U" adds its full
                ' amount with no tax. Other types add nothing.
                If TekFin.TipDevKalk = "D" Then
                    TrebaloTotal = TrebaloTotal + (TekFin.Dolzi + TekFin.Pobaruva - TekFin.Danok1 - TekFin.Danok2)
                    TrebaloDano1 = TrebaloDano1 + TekFin.Danok1
                    TrebaloDano2 = TrebaloDano2 + TekFin.Danok2
                ElseIf TekFin.TipDevKalk = "C" Then
                    TrebaloTotal = TrebaloTotal + (TekFin.Dolzi + TekFin.Pobaruva - TekFin.Danok1 - TekFin.Danok2)
                    TrebaloDano1 = TrebaloDano1 + TekFin.Danok1
                    TrebaloDano2 = TrebaloDano2 + TekFin.Danok2
                ElseIf TekFin.TipDevKalk = "U" Then
                    ' Dolzi and Pobaruva are added together, not netted.
                    TrebaloTotal = TrebaloTotal + (TekFin.Dolzi + TekFin.Pobaruva)
                End If
            End If
            TekFin = Nothing
        Next

        ' The purchase total is read back from the label PrikSumi wrote, and converted with the
        ' object's rate. A stale or empty label gives a stale or zero base.
        TrebaloDoDDV = Konv.TxtVoDec(lblNabVr.Text) * MojDevKalk.Kurs
        PosSud = 18 : PosDdvProc = 5
        ' The valid rates for the document date are filled into PosSud and PosDdvProc by
        ' reference. The values set just above are what is passed in.
        BazaDDVStapki.VazeckiStapkiZaDatum(MojDevKalk.Datum_dok, PosSud, PosDdvProc)

        ' A rate of 0 or less would divide by zero below, so the method stops with a message.
        If PosSud <= 0 Then
            MsgBox("Ne mozam da go najdam procentot na DDV")
            Exit Sub
        End If

        ' For example, a base of 800 plus 200 is 1000. At rate 18 planned tax is 180, and booked
        ' taxes of 200 give (200 − 180) / 0.18 = 111.11.
        LimitTrebalo = TrebaloDoDDV + TrebaloTotal
        PlanSud = LimitTrebalo * PosSud / 100

        ' Rounded to two places before showing.
        DdvProcent = Math.Round(((TrebaloDano1 + TrebaloDano2) - PlanSud) / (PosSud / 100), 2)

        MsgBox("Dodatnite trosoci treba da bidat " & DdvProcent)

    End Sub

#End Region


#Region "Predvideni ceni"
    ''' <summary>
    ''' Decides from KonfICeni and the organisation/type pair which fixed-price kinds to propose for
    ''' the foreign and selling prices. A forbidden combination cancels the action.
    ''' </summary>
    Private Sub PredvCeniVidi()
        Dim bPredlog As String
        Dim SoDDV As String = ""
        Dim BezDDV As String = ""
        Dim GreskaStr As String = ""
        Dim Greska As Boolean = False

        ' Both kinds are reset first, so a failed lookup leaves them at Nikoja.
        bPredlog = TekParam.KonfICeni
        bPredvidenaCena = UnvMater.FiksniCeni.Nikoja
        bPredvidenaCenaM = UnvMater.FiksniCeni.Nikoja
        bVleziCena = ""
        bVleziCenaM = ""

        ' Only "D", "C" and "K" query the allowed price kinds, and only with an organisation code.
        ' "K" still runs the query, so a forbidden combination is caught, but it keeps no kinds.
        If (bPredlog = "D") OrElse (bPredlog = "C") OrElse (bPredlog = "K") Then
            If txtSifOE.Text.Trim <> "" AndAlso UnvMater.DajKoiCeniIMoze("132", txtSifOE.Text, "", BezDDV, SoDDV, GreskaStr, bVleziCena, bVleziCenaM) Then
                If BezDDV <> "" Then
                    If (bPredlog = "D") OrElse (bPredlog = "C") Then
                        bPredvidenaCena = UnvMater.NajdiFixOpc(BezDDV)
                    End If
                End If
                If SoDDV <> "" Then
                    If (bPredlog = "D") OrElse (bPredlog = "C") Then
                        bPredvidenaCenaM = UnvMater.NajdiFixOpc(SoDDV)
                    End If
                End If
                ' GreskaStr = "N" from DajKoiCeniIMoze marks a forbidden organisation/type pair.
                If GreskaStr = "N" Then Greska = True
            End If
        End If
        If (bPredlog = "K") Then
            ' For "K" the kinds are cleared again, whatever the query returned.
            bPredvidenaCena = UnvMater.FiksniCeni.Nikoja
            bPredvidenaCenaM = UnvMater.FiksniCeni.Nikoja
        End If

        ' DoEvents lets the screen finish painting before the modal message. Then the object is
        ' marked with PostaviCepnatKogaVekeMoras and the action is cancelled.
        If Greska Then
            Application.DoEvents()
            MsgBox("Nedozvolena kombinacija ORG/TIPDOK")
            MojDevKalk.PostaviCepnatKogaVekeMoras(False)
            Ponisti_Akc(True)
        End If
    End Sub
    ''' <summary>
    ''' Exit callback of the foreign-price column. A negative price beeps and keeps the focus. When
    ''' warnings are on and a fixed-price kind applies, a change larger than TxMaxRazlFixc from the
    ''' looked-up price asks for confirmation.
    ''' </summary>
    Private Function txtDevCena_Izlez() As Boolean
        ' Returning False keeps the focus in the field.
        If Konv.TxtVoDec(txtDevCena.Text) < 0 Then
            Beep()
            Return False
        End If

        Dim BaraPreduprduvanje As Boolean = False
        ' PreduprRazlFixc "D" or "2" turns the warning on, but only when a fixed price kind was
        ' found.
        If (TekParam.PreduprRazlFixc = "D") OrElse (TekParam.PreduprRazlFixc = "2") Then
            If bPredvidenaCena <> UnvMater.FiksniCeni.Nikoja Then BaraPreduprduvanje = True
        End If

        If BaraPreduprduvanje AndAlso txtSifArt.Text.Trim <> "" Then
            Dim KolkavaDevCena As Decimal = Konv.TxtVoDec(txtDevCena.Text)
            ' For example, a looked-up price of 10, a typed 12 and a maximum of 1 give a
            ' difference of 2, which prompts. A looked-up price of 0 never prompts.
            If (Math.Abs(KolkavaDevCena - bBeseCena) > TekParam.TxMaxRazlFixc) AndAlso (bBeseCena <> 0) Then
                Dim DalipPrasaj As DaNe = DaNe.Ne
                If (TekParam.PreduprRazlFixcDef = "D") OrElse (TekParam.PreduprRazlFixcDef = "1") Then _
                            DalipPrasaj = DaNe.Da
                ' If the change is declined, the user may restore the looked-up price. The field
                ' is held either way.
                If Not Msg.Norrelor("smeneta-cena", DalipPrasaj, True) Then
                    If Msg.Norrelor("vrati-cena", DaNe.Ne, True) Then txtDevCena.Text = bBeseCena.ToString() 'vrati ja bese
                    Return False
                End If
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Same checks as the foreign-price exit, for the selling price and its own fixed-price kind.
    ''' When Nabavni = "P", a large change is always reverted without a prompt.
    ''' </summary>
    Private Function txtProdCena_Izlez() As Boolean
        If Konv.TxtVoDec(txtProdCena.Text) < 0 Then
            Beep()
            Return False
        End If

        Dim BaraPreduprduvanje As Boolean = False
        If (TekParam.PreduprRazlFixc = "D") OrElse (TekParam.PreduprRazlFixc = "2") Then
            If bPredvidenaCenaM <> UnvMater.FiksniCeni.Nikoja Then BaraPreduprduvanje = True
        End If

        If BaraPreduprduvanje AndAlso txtSifArt.Text.Trim <> "" Then
            Dim KolkavaProdCena As Decimal = Konv.TxtVoDec(txtProdCena.Text)
            ' The comparison is against bBesePCena, the selling price just after the last lookup.
            If (Math.Abs(KolkavaProdCena - bBesePCena) > TekParam.TxMaxRazlFixc) AndAlso (bBesePCena <> 0) Then
                ' Nabavni "P" forbids the change outright. Otherwise the prompt mirrors
                ' txtDevCena_Izlez.
                If MojDevKalk.Nabavni = "P" Then
                    Msg.Kazi("smeneta-cena-prod")
                    txtProdCena.Text = bBesePCena.ToString() 'vrati ja bese
                    Return False
                Else

                    Dim DalipPrasaj As DaNe = DaNe.Ne
                    If (TekParam.PreduprRazlFixcDef = "D") OrElse (TekParam.PreduprRazlFixcDef = "1") Then _
                                DalipPrasaj = DaNe.Da
                    If Not Msg.Norrelor("smeneta-cena", DalipPrasaj, True) Then
                        If Msg.Norrelor("vrati-cena", DaNe.Ne, True) Then txtProdCena.Text = bBesePCena.ToString() 'vrati ja bese
                        Return False
                    End If
                End If
            End If
        End If
        Return True
    End Function

#End Region

    ''' <summary>
    ''' Moves the focus between the header (txtECD) and the grid (article code). With True it
    ''' toggles from the current area, and with False it goes back to the area the focus came from.
    ''' </summary>
    Private Sub ToggleDefKontrola(ByVal DaliToggle As Boolean)
        'True znaci vo GRID, False  znaci  - vo DEFINIRAJ KONTROLI
        If (Not bGridAktiven AndAlso DaliToggle) _
                OrElse (bGridAktiven AndAlso Not DaliToggle) Then
            'Zemi prvo definiraj kontroli
            Me.ActiveControl = txtSifArt
        Else
            ' Any case not matching the condition above, such as toggling from inside the grid,
            ' lands on txtECD.
            Me.ActiveControl = txtECD
        End If
    End Sub

    ''' <summary>
    ''' Opens the selling-price calculation dialog for the current row's article. It passes the
    ''' purchase price of the first item with the same article and foreign price, plus the row's tax
    ''' rate, and saves only when the user picks a result.
    ''' </summary>
    Private Sub PresmKalkCena()
        'Presmetaj prodazna cena

        Dim oArt As String = txtSifArt.Text.Trim()
        If oArt = "" Then Exit Sub

        Dim BaseDevCena As Decimal = Konv.TxtVoDec(txtDevCena.Text)
        Dim priemnOsn As Decimal = 0
        Dim OsnPriemna As Decimal

        ' Rebuilds MojDevKalk.MatDevStavki from the grid first, so the search below sees unsaved
        ' rows.
        ProveriStavki()
        If Not MojDevKalk.MatDevStavki Is Nothing Then
            With MojDevKalk
                Dim i, PoslStav As Integer
                PoslStav = UBound(.MatDevStavki)
                For i = 0 To PoslStav
                    With .MatDevStavki(i)
                        ' The first item with the same article code and the same foreign price is
                        ' used.
                        If .StSifra_Art = oArt AndAlso .StDevCena = BaseDevCena Then
                            priemnOsn = .StNabCena
                            Exit For
                        End If
                    End With
                Next
            End With
        End If

        ' The tax rate comes from the hidden posn editor of the current row.
        OsnPriemna = Konv.TxtVoDec(txtPOsn.Text)

        Dim PrasfceForma As New NorrelorFce(resMat, oArt, priemnOsn, "N", OsnPriemna)

        PrasfceForma.ShowDialog()
        ' ZacuvajAkoTreba runs only when the dialog reports a choice.
        If PrasfceForma.Izbra Then
            PrasfceForma.ZacuvajAkoTreba()
        End If
    End Sub

    ''' <summary>
    ''' Stores the kasa percentage. IznosRed and OdrediSumaDeviznaVoDenari still read the text box
    ''' directly.
    ''' </summary>
    Private Sub txtKasa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKasa.Validated
        MojDevKalk.Kasa = Konv.TxtVoDec(txtKasa.Text)
    End Sub

    ''' <summary>
    ''' Reads the configuration row for the action key and menu group from sp_PodigniSkrOznaka into
    ''' wDGen. Returns True only when a row was read, and False when none exists or the read fails.
    ''' </summary>
    Private Function DefMasgDGen(ByRef wDGen As MaskDGen.DGenDefStru, ByVal wAktMoznost As String) As Boolean
        'Gi zema definiciite za dokumentot spored skratenata oznaka
        Dim SqlCmd As New SqlCommand
        Dim rdAcc As SqlDataReader
        Dim Greskaa As MaskDGen.DGenOgranic
        Dim StrVr As String
        Dim Opravdalo As Boolean = False

        Try
            With SqlCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniSkrOznaka"
                .Connection = cn
                .Parameters.Clear()
                ' SpecMeniMag is the group key sent with the action key.
                .Parameters.Add(New SqlParameter("@skroznaka", wAktMoznost))
                .Parameters.Add(New SqlParameter("@SkrGrupa", SpecMeniMag))
                rdAcc = .ExecuteReader()
            End With

            With rdAcc
                ' Only the first row is read. Any further rows are ignored.
                If .Read Then

                    'Ottuka vadi
                    StrVr = Konv.ObjVoStr(.Item("DaliDvaDok"))
                    ' "D" flags become True, and every other value, including blank, becomes
                    ' False.
                    If StrVr = "D" Then wDGen.DaliDvaDok = True Else wDGen.DaliDvaDok = False
                    StrVr = Konv.ObjVoStr(.Item("DaliPrenosnica"))
                    If StrVr = "D" Then wDGen.DaliPrenosnica = True Else wDGen.DaliPrenosnica = False
                    StrVr = Konv.ObjVoStr(.Item("IstiOrgEd"))
                    If StrVr = "D" Then wDGen.IstiOrg = True Else wDGen.IstiOrg = False
                    StrVr = Konv.ObjVoStr(.Item("IstiTipDok"))
                    If StrVr = "D" Then wDGen.IstiTipDok = True Else wDGen.IstiTipDok = False
                    StrVr = Konv.ObjVoStr(.Item("IstiPrima"))
                    If StrVr = "D" Then wDGen.IstiPrima = True Else wDGen.IstiPrima = False

                    StrVr = Konv.ObjVoStr(.Item("OrgEd1"))
                    ' Comma lists become arrays, and the restriction level comes back by
                    ' reference. It records whether there is no entry, exactly one, or more than
                    ' one.
                    wDGen.OrgEd1 = RazdeliProveri(StrVr, Greskaa)
                    wDGen.DaliOrgEd1 = Greskaa
                    StrVr = Konv.ObjVoStr(.Item("TipDok1"))
                    wDGen.TipDok1 = RazdeliProveri(StrVr, Greskaa)
                    wDGen.DaliTipDok1 = Greskaa
                    StrVr = Konv.ObjVoStr(.Item("Prima1"))
                    wDGen.Prima1 = RazdeliProveri(StrVr, Greskaa)
                    wDGen.DaliPrima1 = Greskaa

                    StrVr = Konv.ObjVoStr(.Item("OrgEd2"))
                    wDGen.OrgEd2 = RazdeliProveri(StrVr, Greskaa)
                    wDGen.DaliOrgEd2 = Greskaa
                    StrVr = Konv.ObjVoStr(.Item("TipDok2"))
                    wDGen.TipDok2 = RazdeliProveri(StrVr, Greskaa)
                    wDGen.DaliTipDok2 = Greskaa
                    StrVr = Konv.ObjVoStr(.Item("Prima2"))
                    wDGen.Prima2 = RazdeliProveri(StrVr, Greskaa)
                    wDGen.DaliPrima2 = Greskaa

                    ' These are kept as letters. NacrtajEkran and SpecDodPolinja compare them with
                    ' "D", "P" or price codes.
                    wDGen.DaliShift = Konv.ObjVoStr(.Item("DaliShift"))
                    wDGen.DaliDat = Konv.ObjVoStr(.Item("DaliDat"))
                    wDGen.DaliRok = Konv.ObjVoStr(.Item("DaliRok"))
                    wDGen.DaliKom = Konv.ObjVoStr(.Item("DaliKom"))
                    wDGen.DaliDokCena = Konv.ObjVoStr(.Item("DaliDokCena"))
                    wDGen.DaliMagCena = Konv.ObjVoStr(.Item("DaliMagCena"))
                    wDGen.KoiCeniDok = Konv.ObjVoStr(.Item("KoiCeniDok"))
                    wDGen.KoiCeniMag = Konv.ObjVoStr(.Item("KoiCeniMag"))
                    wDGen.MozeDokCena0 = Konv.ObjVoStr(.Item("MozeDokCena0"))
                    wDGen.MozeMagCena0 = Konv.ObjVoStr(.Item("MozeMagCena0"))
                    wDGen.IstiKolic = Konv.ObjVoStr(.Item("IstiKolic"))
                    wDGen.ProdCOdShift = Konv.ObjVoStr(.Item("ProdCOdShift"))

                    wDGen.NslKolic1Tocen = Konv.ObjVoStr(.Item("NslKolic1Tocen")).Trim
                    wDGen.NslKolic2Tocen = Konv.ObjVoStr(.Item("NslKolic2Tocen")).Trim
                    wDGen.NslOrgedKod = Konv.ObjVoStr(.Item("NslOrgedKod")).Trim
                    wDGen.NslPrimaKod = Konv.ObjVoStr(.Item("NslPrimaKod")).Trim
                    'Tie novi
                    wDGen.Obrazec1Pec = Konv.ObjVoStr(.Item("Obrazec1Pec")).Trim
                    wDGen.Obrazec2Pec = Konv.ObjVoStr(.Item("Obrazec2Pec")).Trim
                    wDGen.Obrazec3Pec = Konv.ObjVoStr(.Item("Obrazec3Pec")).Trim

                    wDGen.Obrazec1Kolku = Konv.ObjVoInt(.Item("Obrazec1Kolku"))
                    wDGen.Obrazec2Kolku = Konv.ObjVoInt(.Item("Obrazec2Kolku"))
                    wDGen.Obrazec3Kolku = Konv.ObjVoInt(.Item("Obrazec3Kolku"))

                    wDGen.DaliIspr = Konv.ObjVoStr(.Item("DaliIspr"))
                    wDGen.DaliOpis = Konv.ObjVoStr(.Item("DaliOpis"))

                    wDGen.PoFaktura = Konv.ObjVoStr(.Item("PoFaktura"))
                    wDGen.StaviNabcVoProd = Konv.ObjVoStr(.Item("StaviNabcVoProd"))
                    wDGen.PresmNabCenaKako = Konv.ObjVoStr(.Item("PresmNabCenaKako"))
                    wDGen.ZemiFaktKolic = Konv.ObjVoStr(.Item("ZemiFaktKolic"))
                    ' Set only after every column has been read. A missing column throws before
                    ' this, and the method then returns False.
                    Opravdalo = True
                End If
                ' The reader is closed before any other command uses cn.
                .Close()
            End With
        Catch myExcept As Exception
            Try
                rdAcc.Close()
            Catch
            End Try
            MessageBox.Show(myExcept.GetBaseException.ToString & " " & myExcept.Message)
        End Try
        ' The constructor stores this as bMozeDaSeRaboti.
        Return Opravdalo
    End Function

    ''' <summary>
    ''' Splits a comma list into codes after removing spaces, and reports the count as a restriction
    ''' level. For example, "1, 2" becomes {"1","2"} with Poveke, "5" becomes {"5"} with TocnoEden,
    ''' and "" becomes Nothing with Nema.
    ''' </summary>
    Private Function RazdeliProveri(ByVal wPole As String, ByRef wOgranic As MaskDGen.DGenOgranic) As String()
        Dim p1 As String
        Dim MatrOrg As String()

        ' Spaces are removed before the split, so " 1 , 2 " gives the same codes as "1,2".
        p1 = UnvStr.IscistiOdChar(wPole.Trim(), " ")
        MatrOrg = p1.Split(","c)

        ' Splitting an empty string gives one empty entry. Setting Nothing makes it count as no
        ' restriction.
        If p1 = "" Then MatrOrg = Nothing
        ' A list of exactly one code is TocnoEden, and anything longer is Poveke.
        If MatrOrg Is Nothing OrElse UBound(MatrOrg) < 0 Then
            wOgranic = MaskDGen.DGenOgranic.Nema
        ElseIf UBound(MatrOrg) = 0 Then
            wOgranic = MaskDGen.DGenOgranic.TocnoEden
        Else
            wOgranic = MaskDGen.DGenOgranic.Poveke
        End If
        Return MatrOrg
    End Function

    ''' <summary>
    ''' Blocks editing when the document's organisation or type is not in the configured lists. Only
    ''' lists with more than one entry are checked here, and empty or single-entry lists always
    ''' pass.
    ''' </summary>
    Private Function ProvOgranOeDok() As Boolean
        ' Array.IndexOf uses exact string matching, so codes must match the stored text, including
        ' leading zeros.
        If bDGen.DaliOrgEd1 = MaskDGen.DGenOgranic.Poveke Then
            If Array.IndexOf(bDGen.OrgEd1, MojDevKalk.Sifra_oe) < 0 Then
                MsgBox("Nedozvolena org.edinica " & MojDevKalk.Sifra_oe)
                Return False
            End If
        End If
        ' The same rule applies to the document type, which DrugoProveriAkc fixes at "132".
        If bDGen.DaliTipDok1 = MaskDGen.DGenOgranic.Poveke Then
            If Array.IndexOf(bDGen.TipDok1, MojDevKalk.Sifra_dok) < 0 Then
                MsgBox("Nedozvolen tip na dokument " & MojDevKalk.Sifra_dok)
                Return False
            End If
        End If
        Return True
    End Function

End Class
