' Drives a Windows Forms screen for entering and editing one consignment document, a header plus a
' grid of item rows, bound to a BazaKonsDok object. Header edits flow into the object through
' Validated handlers, and the DodeliOdObj event flows the object back into the controls and the
' grid. When an article code is entered in the grid, the form queries stored procedures for
' tariff, weight and pack factors, price and stock, and fills hidden grid columns and a detail
' strip. Saving goes through DrugoProveriAkc, which rebuilds the item array from the grid, rejects
' duplicate articles and reconciles the computed total with an amount the user confirms. The grid
' panel switches between a collapsed and an expanded layout, and the bGridAktiven flag records
' which one is showing.
Imports System.Data.SqlClient


''' <summary>
''' Specialises the generic MaskOpst screen. The base class calls the overridden hooks
''' (NacrtajEkran, DrugoLoad, OdPocetok, DrugoProveriAkc, PecatiTekObjekt, DefMeniLevo) at its own
''' points in the form's life.
''' </summary>
Public Class MaskKonsDok
    Inherits WTrgP.MaskOpst


    Private Const SirinaForma As Integer = 860
    Private Const VisinaForma As Integer = 610
    ''' <summary>
    ''' Number of decimals used when the document total is rounded in PrikSumi. bZaokrStavkaDok
    ''' plays the same role for each row amount in IznosRed.
    ''' </summary>
    Private bZaokrSumaDok As Integer = 2
    Private bZaokrSumaDokDen As Integer = 0
    Private bZaokrStavkaDok As Integer = 2
    Private bSumaFormat As String
    Private bCenaFormat As String
    Private bCenaPakFormat As String
    Private bKolicFormat As String
    Private bPakuvFormat As String
    Private bTezFormat As String
    ''' <summary>
    ''' Width in pixels given to the package-count column of the grid.
    ''' </summary>
    Private KonfSirPakuv As Integer = 66
    ''' <summary>
    ''' Per-article factors loaded in NajdiDodPolinja from the article record: units per package,
    ''' and net and gross weight per unit after dividing by 1000. A value of zero or less switches
    ''' off the matching recalculations in PresmPakuv, PresmNeto, PresmBruto and the price handlers.
    ''' </summary>
    Private bTekFaktor As Decimal = 0
    Private bTekFaktorNeto As Decimal = 0
    Private bTekFaktorBruto As Decimal = 0
    ''' <summary>
    ''' Package price of the current article, taken from the last SP_SostArtKons row in
    ''' SpecDodPolinja or BiloKoiPolinja.
    ''' </summary>
    Private bTekCenaPak As Decimal = 0
    ''' <summary>
    ''' Flag read from the article record and passed to UnvRokKontr.TrebaKontrSer to decide whether
    ''' a control or serial number must be resolved when a quantity is entered.
    ''' </summary>
    Private bTekRokKontrDali As String = ""
    Private bGranDanok As Integer
    Public PakuvMaska As String = "D"
    ''' <summary>
    ''' Parameter that PresmFixProdCena compares against "1", "2" and "3" to pick one of three price
    ''' output parameters.
    ''' </summary>
    Private bPredlKojaCena As String = TekParam.ZemiStr("fixc_devizna")
    ''' <summary>
    ''' When this parameter equals "D", ProvIstiArt always returns False, so the same article may
    ''' appear on several rows.
    ''' </summary>
    Private bDvaIstiArtKonsMoze As String = TekParam.ZemiStr("dva_isti_art_kons_moze")
    Private resMat As ResN = ResNasi.ResMatDaj
    Public SlobTekstRasiren As Boolean
    ''' <summary>
    ''' True while the items panel is in its expanded position (NapredStavki) and False when it is
    ''' collapsed (NazadStavki). Navigation, F4/F7 and focus toggling all depend on it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' Becomes True once the org unit field has been validated. Until then, entering grid editors
    ''' does not expand the panel and header fields do not collapse it.
    ''' </summary>
    Public bGledajStavki As Boolean = False

    ''' <summary>
    ''' Bounds of lstObj saved in lstObj_Enter and restored by NormalenLst after the enlarged
    ''' drop-down is used.
    ''' </summary>
    Private wBeseSize As Size
    Private wBeseLocation As Point

    ''' <summary>
    ''' Working copy of the item rows. DodeliMatStavki fills it from the object, and ProveriStavki
    ''' rebuilds it from the grid and hands it back to the object.
    ''' </summary>
    Private MatStavki() As DevKonsStavki

    ''' <summary>
    ''' Quantity baseline for the current row, captured on entering the quantity cell or a row.
    ''' Gross weight is recomputed only when the new quantity differs from it, so a manually edited
    ''' gross weight survives re-entering an unchanged quantity.
    ''' </summary>
    Private wBeseKolic As Decimal = 0

    ''' <summary>
    ''' Declared WithEvents so that MojKonsDok_DodeliOdObj runs whenever the object raises
    ''' DodeliOdObj.
    ''' </summary>
    Public WithEvents MojKonsDok As BazaKonsDok



    ''' <summary>
    ''' The base constructor receives the same object. The field is assigned after
    ''' InitializeComponent, and that assignment is what attaches the event handler.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaKonsDok, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)

        InitializeComponent()
        MojKonsDok = LokObj

    End Sub
    ''' <summary>
    ''' Builds the header group through the base helpers (label-and-field pairs placed in flow
    ''' order), then the free-text box and the items panel. NazadStavki runs before OtvoriLista so
    ''' the panel starts in its collapsed position with bGridAktiven False.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        Dim ToolTip2 As New ToolTip

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-devkalk", VisinaForma, TekProm.fontTekNum, 9, SirinaForma)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)


        DodPoleOpis("m-SifOE", 3, lblSifOE, txtSifOE, lblImeOrg, 30)
        DodPoleOpis("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 30)
        DodPole("m-brdok", 6, lblBrDok, txtBrDok)

        DodPoleDesno("m-DatMag", 8, lblDatMag, txtDatMag)
        NadoluTekMe(0.1)

        DodPole("m-ecd-vlez", 20, lblEcdVlezZaedn, txtEcdVlezZaedn)
        DodPoleDesnoBezLbl(15, lstObj, lblECD, 35)
        lstObj.TabStop = False


        DodPoleOpis("m-SifDok-vlez", 3, lblSifDokVlezZaedn, txtSifDokVlezZaedn, lblImeDokVlezZaedn, 10)
        DodPoleDesno("m-brdok", 6, lblBrDokVlezZaedn, txtBrDokVlezZaedn)

        DodPoleOpis("mp-Sifra_kup", 6, lblSifKup, txtSifKup, lblImeKup, 30)
        DodPoleOpis("m-val", 3, lblSifVal, txtSifVal, lblImeVal, 5)
        DodPoleDesno("m-kurs", 6, lblKurs, txtKurs)


        DodPole("mp-Uces", 5, lblGenUces, txtGenUces)
        DodPoleOpis("mp-Kto", 5, lblKto, txtKto, lblImeKto, 30)


        DodPole("m-datdok", 8, lblDatDok, txtDatDok)

        DodPole("mp-Rok", 4, lblRok, txtRok)
        DodPoleDesno("mp-Datum_dosp", 8, lblDatum_dosp, txtDatum_dosp)

        DodPole("mp-Identif_br", 13, lblIdentif, txtIdentif)

        DodPoleDesno("mp-vozilo", 12, lblVozilo, txtVozilo)

        DodPole("z-broj", 12, lblZBroj, txtZBroj)
        DodPole("m-ecd", 12, lblECD, txtECD)


        DodPoleDesno("mp-paleti", 8, lblPaleti, txtPaleti)
        NadoluTekMe(0.1)

        ZavrsiGroup(600)
        SlobTekstLok(False)

        Me.Controls.Add(SlobTekst)


        ' Org unit, document code and number are flagged as parts of the key.
        txtSifOE.DelOdKluc = True
        txtSifDok.DelOdKluc = True
        txtBrDok.DelOdKluc = True
        lblImeDok.AutoSize = False
        lblImeDokVlezZaedn.AutoSize = False

        ' Puts the panel in its collapsed position and clears bGridAktiven before the grid is
        ' created inside it.
        NazadStavki()
        OtvoriLista(pnlStavki)
        Me.Controls.Add(pnlStavki)

        PostaviNumParam()
        PostaviLatFontovi()

        txtDatDok.ForsEnabled = True
    End Sub
    ''' <summary>
    ''' Creates the item grid and binds each column to an editor control, with exit callbacks on the
    ''' code, package, quantity and package-price columns. The order of DodajKolona calls sets the
    ''' column order, and DodeliMatStavki relies on that order when it adds rows as plain string
    ''' arrays.
    ''' </summary>
    Private Sub OtvoriLista(ByVal VoPanel As Panel)

        Dim golemina As Integer = 12

        Dim fontGrid As Font = New Font(TekProm.fontTek, golemina)

        Dim fontTek As Font = New Font(TekProm.fontTek, golemina)
        Dim fontBroj As Font = New Font(TekProm.fontTekNum, golemina)

        txtSifArt.VoForma = Me
        txtSifArt.Font = fontBroj
        txtImeArt.Font = fontTek

        txtKolic.Font = fontBroj
        txtPakuv.Font = fontBroj

        txtNetoStav.Font = fontBroj
        txtBrutoStav.Font = fontBroj
        txtDevCena.Font = fontBroj
        txtUces.Font = fontBroj
        txtCenaPak.Font = fontBroj

        If TekParam.P_KirLatImeArt = "L" Then
            txtImeArt.Font = New Font(TekProm.fontTekNum, txtImeArt.Font.Size)
        End If

        lstStavki = New NasLstEd(resTek.GetStrRob("meni-art"), 0, 0, 850, 190, Nothing, True, fontGrid, fontTek)

        lstStavki.MozeBrisenjeRed = True
        With lstStavki
            .PocniCrtanje()
            .SpecFontKoloni = True

            Dim Sir As Integer
            ' The code column's width follows configuration: 160 when the automatic code split is
            ' "D", otherwise by article code length. For example, an ArtSir of 8 falls into the
            ' second test and gives 90.
            If TekParam.SifAvtoDel = "D" Then
                Sir = 160
            ElseIf TekParam.ArtSir > 10 Then
                Sir = 120
            ElseIf TekParam.ArtSir > 7 Then
                Sir = 90
            Else
                Sir = 70
            End If
            .DodajKolona("sifart", resMat.GetStrRob("mt-sifra_art"), txtSifArt, Sir, False, AddressOf txtSifArt_Izlez)
            .DodajKolona("imeart", resMat.GetStrRob("mt-imeart"), txtImeArt, 280, True, Nothing)

            .DodajKolona("pakuv", resMat.GetStrRob("mt-pakuv"), txtPakuv, KonfSirPakuv, False, AddressOf txtPakuv_Izlez)
            .DodajKolona("kolic", resMat.GetStrRob("mt-kolic"), txtKolic, 80, False, AddressOf txtKolic_Izlez)
            .DodajKolona("neto", resMat.GetStrRob("mt-neto"), txtNetoStav, 66, False, Nothing)
            .DodajKolona("bruto", resMat.GetStrRob("mt-bruto"), txtBrutoStav, 66, False, Nothing)
            .DodajKolona("cenapak", resMat.GetStrRob("mt-cenapak"), txtCenaPak, 70, False, AddressOf txtCenaPak_Izlez)
            .DodajKolona("devcena", resMat.GetStrRob("mt-cena"), txtDevCena, 70, False, Nothing)

            ' When kons_rabat is "N", the discount column is added with True, as the name and
            ' hidden columns are. MojList_BaraAktiviranjePole can later flip its read-only state.
            Dim ostanatata1 As Boolean = False
            If TekParam.ZemiStr("kons_rabat") = "N" Then
                ostanatata1 = True
            End If
            .DodajKolona("uces", resMat.GetStrRob("mt-rabat"), txtUces, 30, ostanatata1, Nothing)


            'ostanito
            .DodajKolona("ptar", "", txtSifTar, 0, True, Nothing)
            ' Zero-width columns, including ptar above, carry per-row data that is not typed in
            ' the grid: tariff and its percentage, current stock and price, the linked input
            ' document and the control or serial number. They are read through Pole and written
            ' through Stavi.
            .DodajKolona("posn", "", txtPOsn, 0, True, Nothing)
            .DodajKolona("zaliha", "", txtPloviTekSost, 0, True, Nothing)
            .DodajKolona("tekcena", "", txtPloviTekCena, 0, True, Nothing)
            .DodajKolona("sifdokvlez", "", txtSifDokVlezStav, 0, True, Nothing) 'dodadeno na 12 10 2004
            .DodajKolona("brojkonsvlez", "", txtBrojKonsVlezStav, 0, True, Nothing) 'dodadeno na 12 10 2004 
            .DodajKolona("kontrser", "", txtPloviKontrSer, 0, True, Nothing)

            ' Adds one empty row so that editing can start, then installs the new-row callback and
            ' the focus and key handlers before Pocni starts the grid.
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)

            DodajHandleriGlavni()

            .Pocni()
        End With

        ' Only the visible editors and the two hidden tariff boxes are added to the panel. The
        ' other hidden editors are not placed in it here.
        VoPanel.Controls.AddRange(New Control() {lstStavki, txtSifArt, txtImeArt, txtPakuv, txtKolic, txtNetoStav, txtBrutoStav, txtCenaPak, txtDevCena, txtUces, txtSifTar, txtPOsn})
        NacrtajDodStavki(VoPanel)
    End Sub
    ''' <summary>
    ''' Gives the Latin-text fields the same font as the org unit field.
    ''' </summary>
    Private Sub PostaviLatFontovi()
        Dim FontL As Font = txtSifOE.Font
        txtSwift.Font = FontL
        txtVozilo.Font = FontL
        txtECD.Font = FontL
        txtIspratnica.Font = FontL
        txtIdentif.Font = FontL
        txtZBroj.Font = FontL
        txtSBroj.Font = FontL
    End Sub
    ''' <summary>
    ''' Sets digits, decimals and maximum for each numeric editor. The format strings passed in are
    ''' used later by ToString calls across the form.
    ''' </summary>
    Private Sub PostaviNumParam()

        Dim n As New NumTextBox
        txtDevCena.PostaviFormat(2, 5, 100000, bCenaFormat)
        txtCenaPak.PostaviFormat(2, 5, 100000, bCenaPakFormat)

        txtPakuv.PostaviFormat(0, 1, 9999999, bPakuvFormat)
        txtKolic.PostaviFormat(0, 3, 9999999, bKolicFormat)
        txtNeto.PostaviFormat(0, 3, 9999999, bTezFormat)
        txtBruto.PostaviFormat(0, 3, 9999999, bTezFormat)

        ' Format used for the document total label in PrikSumi.
        bSumaFormat = NumTextBox.NajdiFormat(2, 2)

        bGranDanok = 12
    End Sub
    ''' <summary>
    ''' Lays out the detail strip below the grid in two rows: tariff, percentage, stock and price
    ''' for the current row, then totals for packages, net, gross and amount.
    ''' </summary>
    Private Sub NacrtajDodStavki(ByVal VoPanel As Panel)
        Dim golemFont As New Font(TekProm.fontTek, 10)
        Dim fontBroj As New Font(TekProm.fontTekNum, 9)

        With Me.grboxDodStavki
            ' The strip is placed 205 pixels below the grid's top, just under the grid's height of
            ' 190.
            .Location = New Point(17, lstStavki.Top + 205)
            .Size = New Size(800, 65)

        End With

        'prvi red

        lblSifTar.Text = resTek.GetStrRob("tarifa")
        With Me.lblSifTar
            .Location = New Point(6, 13)
            .AutoSize = True
            .Font = fontBroj
        End With


        With txtDSifTar
            .Location = New Point(54, 12)
            .Size = New Size(30, 18)
        End With
        lblDDvProc.Text = resTek.GetStrRob("m-ProcOsn")
        With Me.lblDDvProc
            .Location = New Point(160, 13)
            .Size = New Size(55, 18)
            .Font = fontBroj
        End With
        With Me.lblDPOsn
            .Location = New Point(220, 13)
            .Size = New Size(30, 17)
            .BorderStyle = BorderStyle.FixedSingle
            .Font = fontBroj
        End With

        lblpTekSost.Text = resMat.GetStrRob("md-teksost-ecd")
        With Me.lblpTekSost
            .Location = New Point(260, 13)
            .AutoSize = True
            .Font = fontBroj
        End With
        With Me.lblTekSost
            .Location = New Point(350, 12)
            .Size = New Size(80, 17)
            .BorderStyle = BorderStyle.FixedSingle
            .Font = fontBroj
        End With


        lblpTekCena.Text = resMat.GetStrRob("md-tekcena")
        With Me.lblpTekCena
            .Location = New Point(455, 13)
            .AutoSize = True
            .Font = fontBroj
        End With
        With Me.lblTekCena
            .Location = New Point(500, 12)
            .Size = New Size(70, 18)
            .BorderStyle = BorderStyle.FixedSingle
            .Font = fontBroj
        End With


        lblpTekSostZbirna.Text = resMat.GetStrRob("md-teksost-vkup")
        With Me.lblpTekSostZbirna
            .Location = New Point(600, 13)
            .AutoSize = True
            .Font = fontBroj
        End With
        With Me.lblTekSostZbirna
            .Location = New Point(700, 12)
            .Size = New Size(80, 17)
            .BorderStyle = BorderStyle.FixedSingle
            .Font = fontBroj
        End With


        'vtor red

        lblpZbirPak.Text = resMat.GetStrRob("mtk-pakuv")
        With Me.lblpZbirPak
            .Location = New Point(6, 39)
            .Size = New Size(46, 17)
            .Font = fontBroj
        End With
        With Me.lblZbirPak
            .Location = New Point(54, 38)
            .Size = New Size(70, 18)
            .BorderStyle = BorderStyle.FixedSingle
            .Font = fontBroj
        End With

        lblpZbirNeto.Text = resMat.GetStrRob("mtk-neto")
        With Me.lblpZbirNeto
            .Location = New Point(160, 39)
            .Size = New Size(55, 18)
            .Font = fontBroj
        End With
        With Me.lblZbirNeto
            .Location = New Point(220, 38)
            .Size = New Size(70, 17)
            .BorderStyle = BorderStyle.FixedSingle
            .Font = fontBroj
        End With

        lblpZbirBruto.Text = resMat.GetStrRob("mtk-bruto")
        With Me.lblpZbirBruto
            .Location = New Point(297, 39)
            .AutoSize = True
            .Font = fontBroj
        End With
        With Me.lblZbirBruto
            .Location = New Point(350, 38)
            .Size = New Size(90, 18)
            .BorderStyle = BorderStyle.FixedSingle
            .Font = fontBroj
        End With

        lblpDevVr.Text = resMat.GetStrRob("mtk-iznos")
        With Me.lblpDevVr
            .Location = New Point(455, 39)
            .AutoSize = True
            .Font = fontBroj
        End With
        With Me.lblDevVr
            .Location = New Point(500, 38)
            .Size = New Size(90, 18)
            .BorderStyle = BorderStyle.FixedSingle
            .Font = fontBroj
        End With


        ' Every label and the tariff box belong to the group box, and only the group box is added
        ' to the panel.
        grboxDodStavki.Controls.AddRange(New Control() {lblSifTar, txtDSifTar, lblDDvProc, lblDPOsn, lblpDevVr, lblDevVr, lblpZbirPak, lblZbirPak, lblpZbirNeto, lblZbirNeto, lblpZbirBruto, lblZbirBruto, lblpTekSost, lblTekSost, lblpTekCena, lblTekCena, lblpTekSostZbirna, lblTekSostZbirna})

        VoPanel.Controls.AddRange(New Control() {grboxDodStavki})
    End Sub
    ''' <summary>
    ''' Copies the hidden tariff, percentage, stock and price columns of the current row into the
    ''' detail strip.
    ''' </summary>
    Private Sub PrikDodPolinja()

        With lstStavki

            txtDSifTar.Text = .Pole("ptar")
            lblDPOsn.Text = .Pole("posn")
            lblTekSost.Text = .Pole("zaliha")
            lblTekCena.Text = .Pole("tekcena")

        End With

    End Sub
    ''' <summary>
    ''' Header fields get Pole_Enter so that focusing them collapses the grid. Grid editors get
    ''' Pole_Enter1 to expand it and Pole_KeyDown so that Esc leaves the grid.
    ''' </summary>
    Private Sub DodajHandleriGlavni()
        AddHandler txtSifOE.Enter, AddressOf Pole_Enter
        AddHandler txtSifDok.Enter, AddressOf Pole_Enter
        AddHandler txtBrDok.Enter, AddressOf Pole_Enter

        AddHandler txtDatMag.Enter, AddressOf Pole_Enter
        AddHandler txtEcdVlezZaedn.Enter, AddressOf Pole_Enter
        AddHandler txtSifDokVlezZaedn.Enter, AddressOf Pole_Enter

        AddHandler txtBrDokVlezZaedn.Enter, AddressOf Pole_Enter
        AddHandler txtSifKup.Enter, AddressOf Pole_Enter
        AddHandler txtSifVal.Enter, AddressOf Pole_Enter
        AddHandler txtKurs.Enter, AddressOf Pole_Enter
        AddHandler txtKto.Enter, AddressOf Pole_Enter
        AddHandler txtDatDok.Enter, AddressOf Pole_Enter
        AddHandler txtRok.Enter, AddressOf Pole_Enter
        AddHandler txtDatum_dosp.Enter, AddressOf Pole_Enter
        AddHandler txtIdentif.Enter, AddressOf Pole_Enter
        AddHandler txtVozilo.Enter, AddressOf Pole_Enter

        AddHandler txtIspratnica.Enter, AddressOf Pole_Enter
        AddHandler txtECD.Enter, AddressOf Pole_Enter
        AddHandler txtKojaSmetka.Enter, AddressOf Pole_Enter

        AddHandler txtKoleti.Enter, AddressOf Pole_Enter
        AddHandler txtPaleti.Enter, AddressOf Pole_Enter
        AddHandler txtBruto.Enter, AddressOf Pole_Enter
        AddHandler txtNeto.Enter, AddressOf Pole_Enter

        AddHandler txtGenUces.Enter, AddressOf Pole_Enter
        AddHandler txtZBroj.Enter, AddressOf Pole_Enter
        AddHandler txtSBroj.Enter, AddressOf Pole_Enter

        AddHandler txtSifArt.Enter, AddressOf Pole_Enter1
        AddHandler txtPakuv.Enter, AddressOf Pole_Enter1
        AddHandler txtKolic.Enter, AddressOf Pole_Enter1
        AddHandler txtNetoStav.Enter, AddressOf Pole_Enter1
        AddHandler txtBrutoStav.Enter, AddressOf Pole_Enter1
        AddHandler txtCenaPak.Enter, AddressOf Pole_Enter1
        AddHandler txtDevCena.Enter, AddressOf Pole_Enter1
        AddHandler txtUces.Enter, AddressOf Pole_Enter1
        AddHandler txtDSifTar.Enter, AddressOf Pole_Enter1

        AddHandler txtSifArt.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPakuv.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtKolic.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtNetoStav.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtBrutoStav.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtCenaPak.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtDevCena.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtUces.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtDSifTar.KeyDown, AddressOf Pole_KeyDown

    End Sub
    ''' <summary>
    ''' Record navigation and the browse button are always turned off on this screen. Preview
    ''' navigation is turned off only while the grid is expanded.
    ''' </summary>
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function
    Protected Overrides Function MozePreviewNavig() As Boolean
        If Me.bGridAktiven = True Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Collapses the grid when focus returns to any header field.
    ''' </summary>
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        ProbajNazadStavki()
    End Sub
    ''' <summary>
    ''' Expands the panel the first time a grid editor gets focus, and only once the org unit has
    ''' been validated.
    ''' </summary>
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.bGledajStavki Then
            If Me.bGridAktiven Then

            Else
                NapredStavki()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Lets the grid move to a new row unconditionally.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Loads everything the current row needs for an article. It gets total stock from UnvMater,
    ''' tariff and factors from sp_Pregl_Katart_Kratok, and price and stock for the document from
    ''' SpecDodPolinja. For an input document whose package price is still zero, it falls back to
    ''' BiloKoiPolinja. The second argument says the article has just changed, which forces the
    ''' tariff to be reloaded from the article.
    ''' </summary>
    Private Sub NajdiDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean)

        wSifArt = wSifArt.Trim
        If wSifArt = "" Then Return


        Dim wSifOE As String = MojKonsDok.Sifra_oe
        Dim wSifArtikl As String = wSifArt

        '-----------------------
        Dim wMagacin As Decimal = 0
        Dim wTipKart As String = ""
        Dim wStopaDDV As Decimal = 0
        Dim wFaktorPak As String = ""
        Dim wTekCena As String = ""
        Dim wRokKontrDali As String = ""
        '-----------------------
        Dim wTekZaliha As Decimal

        ' Total stock goes in the right-hand label. It is blanked when the lookup returns False.
        If UnvMater.NajdiCeniITar(wSifOE, wSifArtikl, wMagacin, wTipKart, wStopaDDV, wFaktorPak, "", wRokKontrDali, wTekZaliha, wTekCena, 0) Then
            lblTekSostZbirna.Text = wTekZaliha.ToString
        Else
            lblTekSostZbirna.Text = ""
        End If

        ' The reader is opened on the shared connection cn, so any earlier reader on it must
        ' already be closed.
        Dim selCmd As New SqlCommand
        Dim ddr As SqlDataReader


        Try

            With selCmd

                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Pregl_Katart_Kratok"
                .Connection = cn

                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))

                ddr = .ExecuteReader

            End With
            With ddr
                If .Read Then
                    ' toa ja boja dodadeno na 23 03 2003 tarifata nosi tarifa i za vlez i za izlaz voobicaeno taa se zema od artiklot no ako klientot sakaza da izbere drugacija?taaga e za nea OTVOREN DrugArtiklPaZatoaForsiraj sto povikuvac go postavuva na TRUE 
                    If DrugArtiklPaZatoaForsiraj Or txtDSifTar.Text.Trim = "" Then
                        txtDSifTar.Text = Convert.ToString(ddr.Item("Sifra_tar"))
                        lblDPOsn.Text = Convert.ToString(ddr.Item("procosn"))

                        txtSifTar.Text = txtDSifTar.Text
                        txtPOsn.Text = lblDPOsn.Text

                        ' Pushing the values into the grid as well as into the hidden editors
                        ' keeps the row and the detail strip in step.
                        lstStavki.Stavi("ptar", txtDSifTar.Text)
                        lstStavki.Stavi("posn", lblDPOsn.Text)
                    End If

                    ' Weights are divided by 1000 to get a per-unit factor. For example, 250
                    ' becomes 0.25, so a quantity of 40 gives a net weight of 10. The imakomerc
                    ' value is taken unchanged as units per package. If no row comes back, all
                    ' four keep their earlier values.
                    bTekFaktorNeto = Konv.ObjVoDec(.Item("tezina")) / 1000
                    bTekFaktorBruto = Konv.ObjVoDec(.Item("btezina")) / 1000
                    bTekFaktor = Konv.ObjVoDec(.Item("imakomerc"))
                    bTekRokKontrDali = Konv.ObjVoStr(.Item("RokKontrDali"))
                End If
                .Close()
            End With

        Catch aex As System.Exception
            ' The inner Try covers the case where the reader was never assigned or cannot be
            ' closed, so the error message is the only visible effect.
            Try
                MessageBox.Show(aex.Message)
                ddr.Close()
            Catch
            End Try
        End Try

        ' Runs after the factors are loaded, so PresmPakuv and the price handlers see the new
        ' article.
        SpecDodPolinja(wSifArt, DrugArtiklPaZatoaForsiraj)

        ' Only on an input ("V") document, and only if no package price was found, does a lookup
        ' with no document filter run.
        If MojKonsDok.VlIzl = "V" Then
            If Konv.TxtVoDec(txtCenaPak.Text) = 0 Then
                BiloKoiPolinja(wSifArt)
            End If
        End If
    End Sub
    Private Sub BiloKoiPolinja(ByVal wSifArt As String)

        wSifArt = wSifArt.Trim
        If wSifArt = "" Then Return

        Dim wSifDok As String
        Dim wBrojDok As String
        With MojKonsDok
            ' An input document uses its own code and number. Any other direction uses the linked
            ' input document. This branch and the guards below only decide whether to query; the
            ' values are not passed on.
            If .VlIzl = "V" Then
                wSifDok = .Sifra_dok.Trim
                wBrojDok = .Broj_dok.Trim
            Else
                wSifDok = .Sifra_Dok_Vlez.Trim
                wBrojDok = .Broj_Dok_Vlez.Trim
            End If
        End With

        If txtSifOE.Text.Trim = "" Then Return
        If wSifDok = "" Then Return
        If wBrojDok = "" Then Return

        Dim LokCena As Decimal
        Dim ddr As SqlDataReader
        Dim selCmd As New SqlCommand
        Dim NemaNikakov As Boolean
        Dim vlRe As Object

        Dim iCommandTxt As String = "SP_SostArtKons"

        Try

            With selCmd

                .CommandType = CommandType.StoredProcedure
                .CommandText = iCommandTxt
                .Connection = cn

                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
                .Parameters.Add(New SqlParameter("@sifra_oe", Konv.TxtVoInt16(txtSifOE.Text)))
                .Parameters.Add(New SqlParameter("@sifra_dok", DBNull.Value))
                .Parameters.Add(New SqlParameter("@broj_kons", DBNull.Value))
                .Parameters.Add(New SqlParameter("@koiart", "S"))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                NemaNikakov = False
                ddr = .ExecuteReader(CommandBehavior.SingleRow)

                ' With SingleRow at most one row is read. Package price stays in vlRe for use
                ' after the reader is closed.
                While ddr.Read
                    NemaNikakov = True

                    vlRe = ddr("devcena")
                    If IsDBNull(vlRe) Then vlRe = 0
                    LokCena = Convert.ToDecimal(vlRe)

                    vlRe = ddr("cena_pak")
                    If IsDBNull(vlRe) Then vlRe = 0

                End While
                ddr.Close()

                ' The return value is set only after the reader is closed.
                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then

                    ' Writes the price to the editors and the row's current-price column. Stock
                    ' and the detail labels are left untouched here.
                    If NemaNikakov Then
                        bTekCenaPak = Convert.ToDecimal(vlRe)
                        txtDevCena.Text = LokCena.ToString(bCenaFormat)
                        txtCenaPak.Text = bTekCenaPak.ToString(bCenaPakFormat)
                        lstStavki.Stavi("tekcena", LokCena.ToString(bCenaFormat))
                    End If

                End If

            End With

        Catch aex As System.Exception
            MessageBox.Show(aex.GetBaseException.ToString & " " & aex.Message)
            If Not ddr Is Nothing AndAlso Not ddr.IsClosed Then ddr.Close()
        End Try

    End Sub
    ''' <summary>
    ''' Queries SP_SostArtKons for the article within the document chosen by direction, and takes
    ''' from it price, package price and stock (vlez minus izlez). It also writes the current-price
    ''' and stock columns of the row. It returns without a query if the org unit, document code or
    ''' number is blank.
    ''' </summary>
    Private Sub SpecDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean)
        'Zema tekovna pred prv vlez
        wSifArt = wSifArt.Trim
        If wSifArt = "" Then Return

        Dim wSifDok As String
        Dim wBrojDok As String
        With MojKonsDok
            If .VlIzl = "V" Then
                wSifDok = .Sifra_dok.Trim
                wBrojDok = .Broj_dok.Trim
            Else
                wSifDok = .Sifra_Dok_Vlez.Trim
                wBrojDok = .Broj_Dok_Vlez.Trim
            End If
        End With

        ' The org unit is read from the form field, while the document comes from the object, so
        ' both must already be validated.
        If txtSifOE.Text.Trim = "" Then Return
        If wSifDok = "" Then Return
        If wBrojDok = "" Then Return

        Dim LokCena As Decimal
        Dim ddr As SqlDataReader
        Dim selCmd As New SqlCommand
        Dim NemaNikakov As Boolean
        Dim vlRe As Object
        Dim izRe As Object
        Dim TekZal As Decimal
        Dim NaStavka As Boolean

        Dim iCommandTxt As String = "SP_SostArtKons"

        Try

            With selCmd

                .CommandType = CommandType.StoredProcedure
                .CommandText = iCommandTxt
                .Connection = cn

                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
                .Parameters.Add(New SqlParameter("@sifra_oe", Konv.TxtVoInt16(txtSifOE.Text)))
                .Parameters.Add(New SqlParameter("@sifra_dok", Konv.TxtVoInt16(wSifDok)))
                .Parameters.Add(New SqlParameter("@broj_kons", Konv.TxtVoInt16(wBrojDok)))
                .Parameters.Add(New SqlParameter("@koiart", "S")) '09 01 04 


                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                NemaNikakov = False
                ddr = .ExecuteReader(CommandBehavior.SingleRow)

                'zemam i cena

                NaStavka = Not DrugArtiklPaZatoaForsiraj AndAlso Konv.TxtVoDec(lstStavki.Pole("devcena")) <> 0

                ' The row is read first: the return value is set only after the reader is closed.
                If ddr.Read Then
                    NemaNikakov = True
                    vlRe = ddr("devcena")
                    If IsDBNull(vlRe) Then vlRe = 0
                    LokCena = Convert.ToDecimal(vlRe)

                    ' Stock is inputs minus outputs. For example, vlez 100 and izlez 35 give 65.
                    ' Nulls count as 0.
                    vlRe = ddr("vlez")
                    If IsDBNull(vlRe) Then vlRe = 0
                    izRe = ddr("izlez")
                    If IsDBNull(izRe) Then izRe = 0
                    TekZal = Convert.ToDecimal(vlRe) - Convert.ToDecimal(izRe)

                    vlRe = ddr("cena_pak")
                    If IsDBNull(vlRe) Then vlRe = 0
                End If
                ddr.Close()

                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then

                    If NemaNikakov Then
                        bTekCenaPak = Convert.ToDecimal(vlRe)

                        ' NaStavka is True when the article was not just changed and the row
                        ' already has a price. In that case the price and package price already in
                        ' the row are kept, and only the hidden columns and stock label are
                        ' refreshed.
                        If Not NaStavka Then
                            txtDevCena.Text = LokCena.ToString(bCenaFormat)
                            txtCenaPak.Text = bTekCenaPak.ToString(bCenaPakFormat)
                        End If

                    Else
                        ' When no row exists, price, package price and stock are reset to zero, so
                        ' an article unknown to the document shows zero stock.
                        LokCena = 0
                        bTekCenaPak = 0
                        If Not NaStavka Then
                            txtDevCena.Text = "0"
                            txtCenaPak.Text = "0"
                        End If

                        TekZal = 0
                    End If

                    ' Runs whether or not a row was found, as long as the return code is 0.
                    lstStavki.Stavi("tekcena", LokCena.ToString(bCenaFormat))
                    lstStavki.Stavi("zaliha", TekZal.ToString(bKolicFormat))

                    lblTekSost.Text = TekZal.ToString(bKolicFormat)

                End If

            End With

        Catch aex As System.Exception
            MessageBox.Show(aex.GetBaseException.ToString & " " & aex.Message)
            If Not ddr Is Nothing AndAlso Not ddr.IsClosed Then ddr.Close()
        End Try


    End Sub
    ''' <summary>
    ''' Starts with focus on the org unit field and makes the code, quantity, price and discount
    ''' editors editable.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        ForsirajNajlevo()
        'spec za matkonsdok
        Me.ActiveControl = txtSifOE
        txtSifArt.MozeReadOnly = False
        txtKolic.MozeReadOnly = False
        txtDevCena.MozeReadOnly = False
        txtUces.MozeReadOnly = False

        SlobTekst.Font = New Font(TekProm.fontTekNum, 10)

    End Sub
    ''' <summary>
    ''' Resets the object, then refills every control from it by calling the event handler directly.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojKonsDok.Odnovo()
        MojKonsDok_DodeliOdObj()
        If txtSifOE.Visible And txtSifOE.Enabled Then
            Me.ActiveControl = txtSifOE
        End If


    End Sub
    ''' <summary>
    ''' Copies every header property into the controls, recomputes the due date, and reloads the
    ''' grid. A document whose Broj_nal is non-zero is rejected right away through Ponisti_Akc.
    ''' </summary>
    Private Sub MojKonsDok_DodeliOdObj() Handles MojKonsDok.DodeliOdObj
        With MojKonsDok
            txtSifOE.Text = .Sifra_oe
            txtSifDok.Text = .Sifra_dok
            txtBrDok.Text = .Broj_dok
            txtDatDok.Value = .Datum_dok
            txtDatMag.Value = .Datum_Mag
            txtECD.Text = .ECD
            txtSifVal.Text = .KojaVal
            txtKurs.Text = Convert.ToString(.Kurs)
            txtSifKup.Text = .Sifra_Kup
            txtVozilo.Text = .Vozilo
            txtKojaSmetka.Text = .KojaSmetka
            txtKto.Text = .Kto
            txtRok.Text = CStr(.Rok_Dosp)
            ' The due date is set from document date plus Rok_Dosp days, then set again by
            ' PresmDospevanje from the field values.
            txtDatum_dosp.Value = CDate(.Datum_dok).AddDays(CInt(.Rok_Dosp))
            PresmDospevanje(True)

            txtIspratnica.Text = .Ispratnica
            txtIdentif.Text = .Identif_Br

            txtSwift.Text = .Swift
            txtKoleti.Text = CStr(.Koleti)
            txtPaleti.Text = CStr(.Paleti)
            txtBruto.Text = CStr(.Bruto)
            txtNeto.Text = CStr(.Neto)

            txtZBroj.Text = .ZBroj
            txtSBroj.Text = .SBroj

            'dodadeni na 14 09
            txtEcdVlezZaedn.Text = .ECD_Vlez
            txtSifDokVlezZaedn.Text = .Sifra_Dok_Vlez
            txtBrDokVlezZaedn.Text = .Broj_Dok_Vlez
            SlobTekst.Text = .TekstPosle

            ' The input-document pick list is cleared each time a document is loaded.
            lstObj.BrisiCelaLista()
            ' A newly defined document takes the first account of its document type, and this is
            ' written back to the object.
            If .SostObj = SostDataObj.DefiniranNov Then
                txtKto.Text = BazaTipDok.PrvoKonto(txtSifDok.Text)
                .Kto = txtKto.Text
            End If

        End With

        ' Runs after the header is loaded, so the grid reflects the same object.
        DodeliMatStavki()

        If MojKonsDok.Broj_nal <> 0 Then
            MsgBox("Proknizen dokument--ne moze da se menuva")
            Me.Ponisti_Akc()

        End If


    End Sub
    ''' <summary>
    ''' Copies the object's item array and rebuilds the grid from it, skipping entries with an empty
    ''' article code. One empty row is always added at the end for new input.
    ''' </summary>
    Private Sub DodeliMatStavki()
        Dim wUB As Integer

        With MojKonsDok
            ' UBound of an empty array is -1, which gives an empty MatStavki and zero elements
            ' copied.
            wUB = UBound(.MatKonsDokStavki)

            ReDim MatStavki(wUB)
            Array.Copy(.MatKonsDokStavki, MatStavki, wUB + 1)

        End With

        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()

        Dim i As Integer

        Dim Kontr As String
        For i = 0 To wUB
            ' Each array has 16 values in column order. The four blanks fill stock, current price
            ' and the two linked-document columns, and the control number goes last.
            If MatStavki(i).StSifra_Art <> "" Then

                If MatStavki(i).StKontrSer Is Nothing Then
                    Kontr = ""
                Else
                    Kontr = MatStavki(i).StKontrSer
                End If

                lstStavki.DodajRedica( _
                   New String() {MatStavki(i).StSifra_Art, _
                   MatStavki(i).StImeArt, _
                   MatStavki(i).StPakuv.ToString, _
                   MatStavki(i).StKolic.ToString, _
                   MatStavki(i).StNeto.ToString, _
                   MatStavki(i).StBruto.ToString, _
                   MatStavki(i).StCenaPak.ToString, _
                   MatStavki(i).StDevCena.ToString, _
                   MatStavki(i).StUces.ToString, _
                   MatStavki(i).StPTar, _
                   MatStavki(i).StPOsn.ToString, _
                   "", "", "", "", Kontr}) '09 01 2004 vo slucaj da nemam vo porane dosijata tpka ova dodadev  
            End If
        Next

        ' Finishing without focus keeps focus out of the grid while a document is being loaded.
        lstStavki.DodajRedica()
        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()

    End Sub
    ''' <summary>
    ''' Free text is stored in the object on every successful validation.
    ''' </summary>
    Private Sub SlobTekst_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Validated
        MojKonsDok.TekstPosle = SlobTekst.Text
    End Sub
    ''' <summary>
    ''' The base class's save check. False blocks the action.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        ' kreirani 03 03 2004 moze da ima razlicni iznosi pazi
        Return ProveriStavki()
    End Function
    ''' <summary>
    ''' Fills the local-currency price of each item as foreign price times the document rate. For
    ''' example, 2.50 at a rate of 61.5 gives 153.75. A Nothing array is ignored.
    ''' </summary>
    Private Sub PresmDenCeni(ByVal MatDevKonsStav() As DevKonsStavki)

        If MatDevKonsStav Is Nothing Then Return
        Dim a, wUB As Integer

        wUB = UBound(MatDevKonsStav)
        For a = 0 To wUB
            MatDevKonsStav(a).StDenCena = MatDevKonsStav(a).StDevCena * MojKonsDok.Kurs
        Next


    End Sub
    ''' <summary>
    ''' Validates and collects the grid before saving. It needs an ECD (or a linked input document
    ''' for outputs), rejects any article that appears twice, copies non-empty rows into MatStavki
    ''' with local prices, writes totals to the object, and for input documents reconciles the total
    ''' with a confirmed amount. It returns False when the user cancels.
    ''' </summary>
    Private Function ProveriStavki() As Boolean

        Dim i As Integer
        Dim wBrojStavki As Integer
        wBrojStavki = lstStavki.BrojNaRedici

        Dim wVlIzl As String
        ' An output ("I") document must point to an input document. Any other direction must have
        ' its own ECD.
        With MojKonsDok
            wVlIzl = .VlIzl
            If wVlIzl = "I" Then
                If .Sifra_Dok_Vlez.Trim = "" OrElse .Broj_Dok_Vlez.Trim = "" Then
                    MsgBox("Ne e definiran ECD od priem")
                    Return False
                End If
            Else
                If .ECD.Trim = "" Then
                    MsgBox("Ne e definiran ECD")
                    Return False
                End If
            End If

        End With

        ' Starts empty so that a grid with no rows still stores an empty array in the object.
        ReDim MatStavki(-1)

        Dim wSifArt As String
        Dim wIndexIsti As Integer

        If wBrojStavki > 0 Then
            ' Sized for every grid row plus one. kazImaBr counts the rows actually kept, and the
            ' array is trimmed to that afterwards.
            ReDim MatStavki(wBrojStavki)
            Dim kazImaBr As Integer = -1

            For i = 0 To wBrojStavki - 1

                ' Grid rows are 1-based, so loop index i addresses row i+1.
                wSifArt = lstStavki.Pole("sifart", i + 1).Trim
                If wSifArt = "" Then Continue For
                ' Searches only from the next row down. A pair on rows 1 and 3 is found while
                ' handling row 1, and saving stops.
                If ProvIstiArt(wSifArt, i + 1, wIndexIsti, i + 2) Then
                    MsgBox("Artiklot go ima na poveke stavki: " & wSifArt)
                    Return False
                End If

                kazImaBr = kazImaBr + 1

                With MatStavki(kazImaBr)
                    .StSifra_Art = wSifArt
                    .StKolic = Konv.TxtVoDec(lstStavki.Pole("kolic", i + 1))
                    .StDevCena = Konv.TxtVoDec(lstStavki.Pole("devcena", i + 1))
                    .StCenaIznos = "N" 'so dodek ne e vo upotreba
                    .StPTar = lstStavki.Pole("ptar", i + 1)
                    .StPOsn = Konv.TxtVoDec(lstStavki.Pole("posn", i + 1))
                    .StUces = Konv.TxtVoDec(lstStavki.Pole("uces", i + 1))

                    .StDenCena = 0
                    .StPakuv = Konv.TxtVoDec(lstStavki.Pole("pakuv", i + 1))
                    .StNeto = Konv.TxtVoDec(lstStavki.Pole("neto", i + 1))
                    .StBruto = Konv.TxtVoDec(lstStavki.Pole("bruto", i + 1))
                    .StCenaPak = Konv.TxtVoDec(lstStavki.Pole("cenapak", i + 1))
                    .StKontrSer = lstStavki.Pole("kontrser", i + 1) '09 01

                    ' Input items carry no link. Output items are linked to the document's input
                    ' document.
                    If wVlIzl = "V" Then
                        .StSifDokVlez = ""
                        .StBrojKonsVlez = ""
                    Else
                        .StSifDokVlez = MojKonsDok.Sifra_Dok_Vlez
                        .StBrojKonsVlez = MojKonsDok.Broj_Dok_Vlez

                    End If
                End With
            Next

            ' Trims to the rows kept. If every row was blank, kazImaBr is -1 and the array becomes
            ' empty.
            ReDim Preserve MatStavki(kazImaBr)
            PresmDenCeni(MatStavki)
        End If

        ' PrikSumi recomputes the labels from the grid, and the object's totals are then parsed
        ' back from the label text.
        MojKonsDok.MatKonsDokStavki = MatStavki
        PrikSumi()
        With MojKonsDok
            .DevIznos = Konv.ObjVoDec(lblDevVr.Text)
            .Neto = Konv.TxtVoDec(lblZbirNeto.Text)
            .Bruto = Konv.TxtVoDec(lblZbirBruto.Text)
            .Koleti = Konv.TxtVoDec(lblZbirPak.Text)
        End With
        ' For input documents the user must confirm an amount. It is prefilled from the computed
        ' total, or from the stored amount BeseDevIznos when the document came from the database.
        Dim wFinIzn As Decimal
        If MojKonsDok.VlIzl = "V" Then
            wFinIzn = MojKonsDok.DevIznos
            ' A document loaded from the database is reconciled against its previously stored
            ' amount, not the newly computed one.
            If MojKonsDok.SostObj = SostDataObj.DefiniranOdBaza Then
                wFinIzn = MojKonsDok.BeseDevIznos
            End If
            Dim SpecRazlDozvolena As Boolean
            ' Repeats until the difference is accepted or the dialog is cancelled. For example,
            ' computed 100 and confirmed 103 differ by 3 and pass straight away. Confirmed 110
            ' differs by 10, so the user is asked first, and a "No" answer reopens the dialog.
            Do
                If Not Izbor.Opcii("prov-iznos", "nas-iznos", _
                            MojKonsDok.DevIznos, False, _
                             "fra-iznos", wFinIzn, True) Then Return False
                Dim RazlikaDozvolena As Decimal = System.Math.Abs(System.Math.Abs(wFinIzn) - System.Math.Abs(MojKonsDok.DevIznos))
                SpecRazlDozvolena = True
                If RazlikaDozvolena > 5 Then
                    If Not Msg.Norrelor("razl-iznos", RazlikaDozvolena.ToString, DaNe.Ne) Then SpecRazlDozvolena = False
                End If
                If SpecRazlDozvolena Then
                    ' The confirmed amount replaces the computed one, with its sign taken from
                    ' Znak. A confirmed 110 becomes -110 when Znak is negative.
                    If MojKonsDok.Znak >= 0 Then
                        MojKonsDok.DevIznos = Math.Abs(wFinIzn)
                    Else
                        MojKonsDok.DevIznos = -System.Math.Abs(wFinIzn)
                    End If
                    Exit Do
                End If
            Loop
        End If

        Return True

    End Function
    ''' <summary>
    ''' Writing the org unit also enables grid expansion through bGledajStavki.
    ''' </summary>
    Private Sub txtSifOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOE.Validated
        MojKonsDok.Sifra_oe = txtSifOE.Text
        bGledajStavki = True
    End Sub
    ''' <summary>
    ''' Accepts a document type only if it exists, Dev is "D", Sifra_Za is "1" or "2", TipDok is "1"
    ''' and Vl_Izl is "I" or "V". Otherwise the field is cleared. After storing the code, VlIzl sets
    ''' the partner label and shows the input-document link fields only for non-input documents.
    ''' </summary>
    Private Sub txtSifDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Validated
        Dim wSif As String = txtSifDok.Text.Trim


        Dim tip As New BazaTipDok
        Dim loKonBod As Greski
        If wSif <> "" Then
            If Not tip.Podigni(wSif, PodigniOpcii.Postoecki, loKonBod) Then
                MsgBox("Tipot na dokument ne postoi")
                wSif = ""
            ElseIf tip.Dev <> "D" OrElse ((tip.Sifra_Za <> "1" AndAlso tip.Sifra_Za <> "2") OrElse _
                               tip.TipDok <> "1" OrElse _
                               (tip.Vl_Izl <> "I" AndAlso tip.Vl_Izl <> "V")) Then
                ' A rejected code is emptied before being stored, so the object never keeps an
                ' unsuitable type.
                MsgBox("Tipot na dokument ne e soodveten")
                wSif = ""
            End If
        End If
        txtSifDok.Text = wSif
        MojKonsDok.Sifra_dok = txtSifDok.Text

        Dim daliGoNemaDelorg As Boolean 'dodadeno za vlez matkons ednostavno da gi zeme site ecd
        If MojKonsDok.VlIzl = "V" Then
            lblSifKup.Text = " " & resTek.GetStrRob("mp-Sifra_dob")
            daliGoNemaDelorg = False
        Else
            lblSifKup.Text = " " & resTek.GetStrRob("mp-Sifra_kup")
            daliGoNemaDelorg = True
        End If

        lblEcdVlezZaedn.Visible = daliGoNemaDelorg
        lblSifDokVlezZaedn.Visible = daliGoNemaDelorg
        lblBrDokVlezZaedn.Visible = daliGoNemaDelorg
        lblImeDokVlezZaedn.Visible = daliGoNemaDelorg

        txtEcdVlezZaedn.Visible = daliGoNemaDelorg

        txtSifDokVlezZaedn.Visible = daliGoNemaDelorg
        txtBrDokVlezZaedn.Visible = daliGoNemaDelorg
        lstObj.Visible = daliGoNemaDelorg
    End Sub
    ''' <summary>
    ''' The number is read back from the object after it is set, so the field shows what the object
    ''' holds.
    ''' </summary>
    Private Sub txtBrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Validated
        MojKonsDok.Broj_dok = txtBrDok.Text
        txtBrDok.Text = MojKonsDok.Broj_dok
    End Sub
    Private Sub txtIspratnica_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIspratnica.Validated
        MojKonsDok.Ispratnica = txtIspratnica.Text
    End Sub
    Private Sub txtIdentif_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIdentif.Validated
        MojKonsDok.Identif_Br = txtIdentif.Text
    End Sub
    Private Sub txtECD_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtECD.Validated
        MojKonsDok.ECD = txtECD.Text
    End Sub
    Private Sub txtZBroj_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZBroj.Validated
        MojKonsDok.ZBroj = txtZBroj.Text
    End Sub
    Private Sub txtSBroj_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSBroj.Validated
        MojKonsDok.SBroj = txtSBroj.Text
    End Sub
    Private Sub txtKto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKto.Validated
        MojKonsDok.Kto = txtKto.Text

    End Sub
    Private Sub txtSifKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifKup.Validated
        MojKonsDok.Sifra_Kup = txtSifKup.Text
    End Sub
    ''' <summary>
    ''' The due date is recomputed from the field before the document date is stored.
    ''' </summary>
    Private Sub txtDatDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDok.Validated
        PresmDospevanje(True)
        MojKonsDok.Datum_dok = txtDatDok.Value
    End Sub
    Private Sub txtDatMag_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatMag.Validated
        MojKonsDok.Datum_Mag = txtDatMag.Value

    End Sub
    ''' <summary>
    ''' Esc in any grid editor moves the grid back to the code cell, collapses the panel and moves
    ''' focus to the partner field.
    ''' </summary>
    Private Sub Pole_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyValue = Keys.Escape Then 'Esc
            lstStavki.VratiSeVoKelija("sifart")
            ProbajNazadStavki()
            Me.ActiveControl = txtSifKup
        End If
    End Sub
    ''' <summary>
    ''' Menu keys shown on the left-hand side of the screen.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim wMeni() As String

        wMeni = New String() _
        {"a-konsdok", _
        "a-preg_konsig", _
        "a-pec_konsdok"}
        Return wMeni
    End Function
    Private Sub txtKojaSmetka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKojaSmetka.Validated
        MojKonsDok.KojaSmetka = txtKojaSmetka.Text
    End Sub
    Private Sub txtVozilo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVozilo.Validated
        MojKonsDok.Vozilo = txtVozilo.Text
    End Sub
    Private Sub txtSwift_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSwift.Validated
        MojKonsDok.Swift = txtSwift.Text
    End Sub
    Private Sub txtKoleti_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKoleti.Validated
        MojKonsDok.Koleti = Konv.TxtVoDec(txtKoleti.Text)
    End Sub
    Private Sub txtPaleti_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPaleti.Validated
        MojKonsDok.Paleti = Konv.TxtVoDec(txtPaleti.Text)
    End Sub
    Private Sub txtBruto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBruto.Validated
        MojKonsDok.Bruto = Konv.TxtVoDec(txtBruto.Text)
    End Sub
    Private Sub txtNeto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNeto.Validated
        MojKonsDok.Neto = Konv.TxtVoDec(txtNeto.Text)

    End Sub
    Private Sub txtSifVal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifVal.Validated
        MojKonsDok.KojaVal = txtSifVal.Text.Trim
    End Sub
    Private Sub txtKurs_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKurs.Validated
        MojKonsDok.Kurs = Konv.TxtVoDec(txtKurs.Text)

    End Sub
    ''' <summary>
    ''' Term changes recompute the date. Date changes, below, recompute the term, and both then
    ''' store the term in the object.
    ''' </summary>
    Private Sub txtRok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRok.Validated
        PresmDospevanje(True)
        MojKonsDok.Rok_Dosp = Konv.TxtVoInt(txtRok.Text)
    End Sub
    Private Sub txtDatum_dosp_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_dosp.Validated
        PresmDospevanje(False)
        MojKonsDok.Rok_Dosp = Konv.TxtVoInt(txtRok.Text)


    End Sub
    ''' <summary>
    ''' With True, due date = document date + term days, so a term of 30 gives a date 30 days later.
    ''' With False, term = days from document date to due date, which can be negative.
    ''' </summary>
    Private Sub PresmDospevanje(ByVal PresmDatum As Boolean)
        If PresmDatum Then
            txtDatum_dosp.Value = DateAdd(DateInterval.Day, Konv.TxtVoDouble(txtRok.Text), txtDatDok.Value)
        Else
            txtRok.Text = CStr(DateDiff(DateInterval.Day, txtDatDok.Value, txtDatum_dosp.Value))
        End If
    End Sub

    ''' <summary>
    ''' When the number is empty or less than 1 and an org unit is set, the next free number is
    ''' proposed from the object.
    ''' </summary>
    Private Sub txtBrdok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Enter
        If Konv.TxtVoInt(txtBrDok.Text) < 1 Then
            If txtSifOE.Text <> "" Then
                txtBrDok.Text = MojKonsDok.SledenBroj(cn)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Loads the percentage for the typed tariff and copies tariff and percentage into the row and
    ''' the hidden editors. If no tariff row is found, the percentage label keeps its previous text.
    ''' </summary>
    Private Sub txtDSifTar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDSifTar.Validated
        Dim ddr As SqlDataReader
        Dim selCmd As New SqlCommand
        Try
            With selCmd

                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniTarifa"
                .Connection = cn

                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@sifra_tar", txtDSifTar.Text))

                ddr = .ExecuteReader
            End With
            With ddr
                While .Read

                    lblDPOsn.Text = Convert.ToString(.Item("procosn"))

                End While
                .Close()
            End With
        Catch aex As System.Exception
            Try
                MessageBox.Show(aex.Message)
                ddr.Close()
            Catch
            End Try
        End Try
        lstStavki.Stavi("ptar", txtDSifTar.Text)
        lstStavki.Stavi("posn", lblDPOsn.Text)


        txtSifTar.Text = txtDSifTar.Text
        txtPOsn.Text = lblDPOsn.Text

    End Sub
    ''' <summary>
    ''' Exit callback of the code column. It loads article data (forcing the tariff when the code
    ''' was changed), fills the discount and shows the detail strip. A duplicate only produces a
    ''' warning, and True lets the cursor move on; ProveriStavki blocks the duplicate at save time.
    ''' </summary>
    Private Function txtSifArt_Izlez() As Boolean
        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena)

        NajdiRabat()
        PrikDodPolinja()

        Dim KadeDupla As Integer
        ' Scans from row 1, skipping the current row, so the reported line is the first other row
        ' with the same code.
        If ProvIstiArt(txtSifArt.Text.Trim, lstStavki.TekovnaRedica, KadeDupla, 1) Then
            MsgBox("Artiklot go ima na poveke stavki: " & txtSifArt.Text & ": Linija " & KadeDupla.ToString)
        End If

        Return True
    End Function
    ''' <summary>
    ''' An empty article clears the discount. A zero discount is replaced by the header's general
    ''' discount.
    ''' </summary>
    Private Sub NajdiRabat()
        If txtSifArt.Text.Trim = "" Then
            txtUces.Text = ""
        ElseIf Konv.TxtVoDec(txtUces.Text.Trim) = 0 Then
            txtUces.Text = txtGenUces.Text
        End If
    End Sub
    ''' <summary>
    ''' Returns True and sets KadeDupla to the first row, from PocniOdRedica onward, other than
    ''' NaKojaRedica whose code equals wSifArt. It returns False when duplicates are allowed or the
    ''' code is empty.
    ''' </summary>
    Private Function ProvIstiArt(ByVal wSifArt As String, ByVal NaKojaRedica As Integer, ByRef KadeDupla As Integer, ByVal PocniOdRedica As Integer) As Boolean
        If bDvaIstiArtKonsMoze = "D" Then Return False
        If wSifArt = "" Then Return False
        Dim i As Integer
        Dim LokSif As String
        With lstStavki
            For i = PocniOdRedica To .BrojNaRedici
                LokSif = .Pole("sifart", i)
                If LokSif = wSifArt AndAlso i <> NaKojaRedica Then
                    KadeDupla = i
                    Return True
                End If
            Next
        End With

        Return False
    End Function
    ''' <summary>
    ''' Same lookup as the column exit, without the discount fill or the duplicate check.
    ''' </summary>
    Private Sub txtSifArt_ImamVrednost() Handles txtSifArt.ImamPrivrVrednost
        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena)
        PrikDodPolinja()

    End Sub
    ''' <summary>
    ''' Entering a row reloads its data without forcing, so a row's stored tariff and nonzero price
    ''' are kept. It also refreshes the totals and resets the quantity baseline.
    ''' </summary>
    Private Sub lstStavki_VoNovaRedica(ByVal kojaredica As Integer) Handles lstStavki.VoNovaRedica
        NajdiDodPolinja(lstStavki.Pole("sifart"), False)
        PrikDodPolinja()
        PrikSumi()
        wBeseKolic = Konv.TxtVoDec(txtKolic.Text)
    End Sub
    ''' <summary>
    ''' Recomputes the strip totals over all grid rows. The amount is the sum of rounded row
    ''' amounts, rounded again to bZaokrSumaDok. Package, net and gross totals are plain sums.
    ''' </summary>
    Private Sub PrikSumi()
        Dim i, wBrojRed As Integer

        wBrojRed = lstStavki.BrojNaRedici

        Dim SumIznosDevizen As Decimal = 0 'stavki iznos devizen
        Dim Devizen, Neto, Bruto, SumNeto, SumBruto, IznosDev As Decimal
        Dim SumBroj As Decimal = 0

        For i = 1 To wBrojRed
            IznosRed(IznosDev, i, Devizen, Neto, Bruto)
            SumIznosDevizen = SumIznosDevizen + IznosDev
            SumBroj = SumBroj + Devizen 'broj pak
            SumNeto = SumNeto + Neto
            SumBruto = SumBruto + Bruto

        Next i

        SumIznosDevizen = Math.Round(SumIznosDevizen, bZaokrSumaDok)
        lblDevVr.Text = SumIznosDevizen.ToString(bSumaFormat)

        lblZbirPak.Text = SumBroj.ToString
        lblZbirNeto.Text = SumNeto.ToString
        lblZbirBruto.Text = SumBruto.ToString

    End Sub
    ''' <summary>
    ''' Row amount = quantity × price × (1 − discount/100), rounded to bZaokrStavkaDok. For example,
    ''' 10 × 3.456 × 0.95 = 32.832 gives 32.83. The row's package, net and gross values are returned
    ''' through the other ByRef arguments.
    ''' </summary>
    Private Sub IznosRed(ByRef IznosDevizen As Decimal, ByVal KojRed As Integer, ByRef wBrojPak As Decimal, ByRef wNeto As Decimal, ByRef wBruto As Decimal)
        Dim wDevCena, wKolic, wUces As Decimal

        With lstStavki
            wKolic = Konv.TxtVoDec(.Pole("kolic", KojRed))
            wDevCena = Konv.TxtVoDec(.Pole("devcena", KojRed))
            wUces = Konv.TxtVoDec(.Pole("uces", KojRed))

            IznosDevizen = wKolic * wDevCena * (1 - wUces / 100)
            IznosDevizen = Math.Round(IznosDevizen, bZaokrStavkaDok)

            wBrojPak = Konv.TxtVoDec(.Pole("pakuv", KojRed))
            wNeto = Konv.TxtVoDec(.Pole("neto", KojRed))
            wBruto = Konv.TxtVoDec(.Pole("bruto", KojRed))
        End With
    End Sub
    ''' <summary>
    ''' Asks how many copies to print, starting from the f3konsdok parameter, then prints the
    ''' document by org unit, number and document code.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()

        Dim BrKop As Integer
        Dim DaliPecati As Boolean

        BrKop = TekParam.ZemiInt("f3konsdok")
        DaliPecati = Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", _
                           BrKop)
        If DaliPecati Then
            ' Lets pending painting finish before the print call.
            System.Windows.Forms.Application.DoEvents()
            Try
                IzvMater.PecKonsDok("P", txtSifOE.Text, MojKonsDok.Broj_dok, TipObrazec.Faktura, False, BrKop, txtSifDok.Text, DaNe.Da, "", DaNe.Ne)
            Catch aex As ArithmeticException
                ' An ArithmeticException triggers one more identical attempt, outside any handler,
                ' so a second failure is not caught here.
                IzvMater.PecKonsDok("P", txtSifOE.Text, MojKonsDok.Broj_dok, TipObrazec.Faktura, False, BrKop, txtSifDok.Text, DaNe.Da, "", DaNe.Ne)
            Catch ex As Exception

                MsgBox(ex.Message, MsgBoxStyle.Information, "Greska pri pecatenje-izlez")
            End Try

        End If
    End Sub
    ''' <summary>
    ''' Form-level keys. F4 opens the article card and F7 opens stock across all org units, both
    ''' only while the grid is expanded. Alt+T enters or leaves the enlarged free text, and F6
    ''' without Alt switches focus between grid and header.
    ''' </summary>
    Private Sub lstStavki_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F4 AndAlso e.Alt = False Then
            If bGridAktiven Then PrikKartica(sender, Nothing)
            e.Handled = True
        ElseIf e.KeyCode = Keys.F7 Then
            If bGridAktiven Then PrikSiteOeZaliha(sender, Nothing)
            e.Handled = True
        ElseIf e.KeyCode = Keys.T And Not e.Alt = False Then
            If SlobTekstRasiren Then
                ToggleDefKontrola(False)
            Else
                OdiVoSlobTekst(Nothing, Nothing)
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.F6 And Not e.Alt Then
            ToggleDefKontrola(True)
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Lets the user pick an org unit for the article card, falling back to the form's org unit
    ''' when left blank. It then opens the card in the mode chosen by EkranDef.
    ''' </summary>
    Private Sub PrikKartica(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim wSifOpag As String = txtSifOE.Text.Trim

        If Izbor.Opcii("KartArt", "OrgEd", wSifOpag, "OrgEd", 3) Then
            If wSifOpag.Trim = "" Then wSifOpag = txtSifOE.Text.Trim

            Dim vlStr As String
            If TekParam.EkranDef = "D" Then
                vlStr = "G"
            Else
                vlStr = "E"
            End If
            IzvMater.KarticaArt(vlStr, wSifOpag, txtSifArt.Text.Trim, "", "", "", RastiOpagja.Opagjacki, "", DaNe.Ne, "", DaNe.Ne)
        End If

    End Sub
    ''' <summary>
    ''' Beeps and returns when the code cell is empty. Otherwise it shows a modal stock overview for
    ''' the article.
    ''' </summary>
    Private Sub PrikSiteOeZaliha(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim wSifArt As String = txtSifArt.Text.Trim
        Dim wImeArt As String

        If wSifArt = "" Then
            Beep()
            Return
        End If

        wImeArt = txtImeArt.Text.Trim

        Dim pr As New PrikZalSiteOe(wSifArt, wImeArt)
        pr.ShowDialog()
    End Sub
    ''' <summary>
    ''' Collapses only when the grid is in use and currently expanded.
    ''' </summary>
    Public Sub ProbajNazadStavki()
        If bGledajStavki Then
            If bGridAktiven Then
                NazadStavki()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Collapsed layout: the panel is moved down and shortened to 120 pixels.
    ''' </summary>
    Private Sub NazadStavki()

        pnlStavki.Location = New Point(0, 412)
        pnlStavki.Size = New Size(890, 120)
        pnlStavki.BringToFront()
        bGridAktiven = False

    End Sub
    ''' <summary>
    ''' Expanded layout: the panel is moved up to 275 pixels high and totals are refreshed. Price is
    ''' always read-only, and package price is editable only on non-output documents.
    ''' </summary>
    Private Sub NapredStavki()

        pnlStavki.Location = New Point(0, 241)
        pnlStavki.Size = New Size(890, 275)
        pnlStavki.BringToFront()

        bGridAktiven = True

        PrikSumi()

        lstStavki.PoleSetReadOnly("devcena", True)

        If MojKonsDok.VlIzl = "I" Then
            lstStavki.PoleSetReadOnly("cenapak", True)
        Else
            lstStavki.PoleSetReadOnly("cenapak", False)
        End If

    End Sub
    Private Sub SlobTekst_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Enter
        SlobTekstLok(True)
    End Sub
    Private Sub SlobTekst_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Leave
        SlobTekstLok(False)
    End Sub
    ''' <summary>
    ''' Enlarges the free-text box over the header while it is edited, and shrinks it into the
    ''' corner otherwise. SlobTekstRasiren follows the current state.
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
    ''' Because And binds tighter than Or, focus goes to the code cell when the grid is collapsed
    ''' and DaliToggle is True, or when it is expanded and DaliToggle is False. Every other case
    ''' goes to the partner field.
    ''' </summary>
    Private Sub ToggleDefKontrola(ByVal DaliToggle As Boolean)
        'Toggle poleto za vnes    DaliToggle=True napred
        'Nazad      DaliToggle=False
        If bGridAktiven = False And DaliToggle Or bGridAktiven AndAlso DaliToggle = False Then
            Me.ActiveControl = txtSifArt
        Else
            Me.ActiveControl = txtSifKup
        End If

    End Sub
    Private Sub PresmFixProdCena(ByRef Cena As Decimal, ByVal selCmd As SqlCommand, ByVal OrgEdSoa As String, ByVal wSifArt As String, ByVal bPredlKojaCena As String)

        If bPredlKojaCena = "1" Then
            Cena = Konv.ObjVoDec(selCmd.Parameters("@dogcena").Value)
        ElseIf bPredlKojaCena = "2" Then
            Cena = Konv.ObjVoDec(selCmd.Parameters("@malcena").Value)
        ElseIf bPredlKojaCena = "3" Then
            Cena = Konv.ObjVoDec(selCmd.Parameters("@gotcena").Value)
        End If

    End Sub
    ''' <summary>
    ''' Exit callback of the quantity column. It recomputes packages and net weight, resolves a
    ''' control number when the article needs one, warns about low stock on outgoing documents, and
    ''' recomputes gross weight only when the quantity changed. It always returns True, so the
    ''' warning does not block input.
    ''' </summary>
    Private Function txtKolic_Izlez() As Boolean
        Dim wx As String = txtSifArt.Text.Trim
        If wx = "" Then Return True

        PresmPakuv()
        PresmNeto()
        Dim Bezdzak As Decimal
        ' The resolved number is kept in the hidden kontrser editor, which ProveriStavki reads
        ' back per row.
        If UnvRokKontr.TrebaKontrSer(wx, bTekRokKontrDali, MojKonsDok.DaliRokKontr) = BazaDokr.KakviKontrolniBroevi.KontrolniBroevi Then
            Dim vlScr As String = txtPloviKontrSer.Text
            UnvRokKontr.ResiKontrolenBroj(wx, MojKonsDok.Sifra_oe, MojKonsDok.VlIzl, vlScr, 1, MojKonsDok.SostObj)
            txtPloviKontrSer.Text = vlScr
        End If

        Bezdzak = Konv.TxtVoDec(txtKolic.Text)
        If MojKonsDok.VlIzl <> "V" Then
            If MojKonsDok.Znak >= 0 Then
                ' Applies only to non-input documents with Znak of zero or more. The small
                ' tolerance keeps a quantity equal to the displayed, rounded stock from triggering
                ' the warning.
                If Bezdzak > Konv.TxtVoDec(lblTekSost.Text) + 0.000001 Then
                    Beep()
                    Msg.Kazi("nedovolna-zaliha")
                End If
            End If
        End If

        If Bezdzak <> wBeseKolic Then
            PresmBruto()
            wBeseKolic = Bezdzak

        End If
        Return True
    End Function
    ''' <summary>
    ''' Net = quantity × net factor. With no positive factor, the typed value is left alone.
    ''' </summary>
    Private Sub PresmNeto()
        If bTekFaktorNeto > 0 Then
            Me.txtNetoStav.Text = (Konv.TxtVoDec(txtKolic.Text) * bTekFaktorNeto).ToString(bTezFormat)
        End If
    End Sub
    Private Sub PresmBruto()
        If bTekFaktorBruto > 0 Then
            Me.txtBrutoStav.Text = (Konv.TxtVoDec(txtKolic.Text) * bTekFaktorBruto).ToString(bTezFormat)
        End If
    End Sub
    ''' <summary>
    ''' Runs only when PakuvMaska is "D". Packages = quantity ÷ units per package, so 120 units at
    ''' 12 per package gives 10.
    ''' </summary>
    Private Sub PresmPakuv()
        'ako sum promeni kolic presmetaj go pakuv.
        If PakuvMaska = "D" Then
            Dim bezdzak As Decimal
            If bTekFaktor > 0 Then
                bezdzak = Konv.TxtVoDec(txtKolic.Text)
                Me.txtPakuv.Text = (bezdzak / bTekFaktor).ToString(bPakuvFormat)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Exit callback of the package column, the reverse of PresmPakuv: quantity = packages × units
    ''' per package, so 10 packages at 12 give 120. It does nothing without an article, a positive
    ''' factor or a positive package count.
    ''' </summary>
    Private Function txtPakuv_Izlez() As Boolean
        Dim wx As Decimal
        If txtSifArt.Text.Trim = "" Then Return True
        If bTekFaktor <= 0 Then
            Return True
        End If
        wx = Konv.TxtVoDec(txtPakuv.Text)
        If wx <= 0 Then Return True

        Dim wxKol As Decimal

        wxKol = wx * bTekFaktor
        txtKolic.Text = wxKol.ToString(bKolicFormat)

        PresmNeto()
        If wBeseKolic <> wxKol Then
            PresmBruto()
            wBeseKolic = wxKol
        End If
        Return True
    End Function
    ''' <summary>
    ''' Exit callback of the package-price column. Unit price = package price ÷ units per package,
    ''' so 24 at 12 per package gives 2. Without a positive factor the package price is copied as
    ''' the unit price.
    ''' </summary>
    Private Function txtCenaPak_Izlez() As Boolean
        Dim wx As Decimal = Konv.TxtVoDec(txtCenaPak.Text)
        If txtSifArt.Text.Trim = "" Then Return True

        If bTekFaktor <= 0 Then
            txtDevCena.Text = wx.ToString(bCenaFormat)
            Return True
        End If


        If wx > 0 Then
            txtDevCena.Text = (wx / bTekFaktor).ToString(bCenaFormat)
        End If

        Return True
    End Function
    ''' <summary>
    ''' Reverse of txtCenaPak_Izlez: package price = unit price × units per package, applied only
    ''' when both are positive.
    ''' </summary>
    Private Function txtDevCena_Izlez() As Boolean
        If txtSifArt.Text.Trim = "" Then Return True

        If bTekFaktor <= 0 Then
            Return True
        End If

        Dim wDevCena As Decimal
        wDevCena = Konv.TxtVoDec(txtDevCena.Text)
        If wDevCena > 0 Then
            txtCenaPak.Text = (wDevCena * bTekFaktor).ToString(bCenaFormat)
        End If

        Return True

    End Function
    ''' <summary>
    ''' Stores the input ECD and, when it is not blank, fills the pick list with matching input
    ''' documents.
    ''' </summary>
    Private Sub txtEcdVlezZaedn_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEcdVlezZaedn.Validated
        MojKonsDok.ECD_Vlez = txtEcdVlezZaedn.Text

        If txtEcdVlezZaedn.Text.Trim = "" Then Exit Sub
        OdberiKonsDok(txtEcdVlezZaedn.Text.Trim, MojKonsDok.Sifra_oe, lstObj)
    End Sub
    Private Sub txtSifDokVlezZaedn_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDokVlezZaedn.Validated
        MojKonsDok.Sifra_Dok_Vlez = txtSifDokVlezZaedn.Text
    End Sub
    ''' <summary>
    ''' After the input document number is set, its ECD is looked up by org unit, document code and
    ''' number, and written to both the field and the object.
    ''' </summary>
    Private Sub txtBrDokVlezZaedn_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDokVlezZaedn.Validated

        With MojKonsDok
            .Broj_Dok_Vlez = txtBrDokVlezZaedn.Text
            Dim LoEcdVlez As String = BazaKonsDok.Najdi_Ecd_Od_OeDokBroj(.Sifra_oe, .Sifra_Dok_Vlez, .Broj_Dok_Vlez)
            txtEcdVlezZaedn.Text = LoEcdVlez
            .ECD_Vlez = LoEcdVlez

        End With

    End Sub
    ''' <summary>
    ''' Runs SP_VlezoviKons for the given ECD, with a null org unit when empty and a null document
    ''' code. It refills the combo with one entry per row: the key "org-doc/number" and the text
    ''' "ECD identifier date". When any row arrives, the list is brought forward and focused, which
    ''' lets lstObj_Enter enlarge it.
    ''' </summary>
    Public Shared Function OdberiKonsDok(ByVal wBarajEcd As String, ByVal wSifOe As String, ByVal wLstObj As OpstSifComboBox) As Boolean
        '20 03 Zemi go ecd na vlez od Konsig_stav bez ogled dali e vo ecd_vo_mat
        Dim NemaNijednoVleziENapraviDruga As Boolean = False
        Dim NemaNikakov As Boolean = False
        Dim ddr As SqlDataReader
        Dim selCmd As New SqlCommand
        Dim Broi As Integer = 0
        Dim iCommandTxt As String = "SP_VlezoviKons"

        Dim wSifOeDokBr As String
        Dim wSifDok As String
        Dim wBrojDok As String
        Dim wEcd As String
        Dim wPid As String

        Try


            With selCmd

                .CommandType = CommandType.StoredProcedure
                .CommandText = iCommandTxt
                .Connection = cn

                .Parameters.Clear()


                If wSifOe = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_OE", wSifOe))
                End If


                .Parameters.Add(New SqlParameter("@sifra_Dok", DBNull.Value))
                .Parameters.Add(New SqlParameter("@KoiArt", "S")) '2.09.2004
                .Parameters.Add(New SqlParameter("@ECD", wBarajEcd))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                ' The list is cleared only after the query has run, so a failed call leaves the
                ' earlier entries in place.
                ddr = .ExecuteReader()


                wLstObj.BrisiCelaLista()

                Dim pomDat As Date
                Dim TextDatum As String

                While ddr.Read
                    Broi = Broi + 1
                    wSifOeDokBr = ddr("sifra_oe").ToString
                    wSifDok = ddr("sifra_dok").ToString
                    wBrojDok = ddr("broj_kons").ToString
                    wEcd = ddr("ecd").ToString
                    wPid = ddr("identif_br").ToString

                    pomDat = Konv.ObjVoDate(ddr("datum_mag"))
                    TextDatum = pomDat.ToShortDateString

                    ' PredloziOdLst parses this key format back, so both must change together.
                    wLstObj.Dodaj(wSifOeDokBr & "-" & wSifDok & "/" & wBrojDok, wEcd & " " & wPid & " " & TextDatum)

                End While

                ddr.Close()
            End With

        Catch aex As System.Exception
            MessageBox.Show(aex.GetBaseException.ToString & " " & aex.Message)
            If Not ddr Is Nothing AndAlso Not ddr.IsClosed Then ddr.Close()
        End Try

        If Broi > 0 Then
            wLstObj.BringToFront()
            wLstObj.Focus()
        End If

    End Function
    ''' <summary>
    ''' Leaving the list or committing a selection restores its saved bounds and applies the
    ''' selected document.
    ''' </summary>
    Private Sub lstObj_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstObj.Validated
        NormalenLst()
        PredloziOdLst()
    End Sub
    ''' <summary>
    ''' Saves the small bounds, then enlarges and opens the drop-down so the long entries are
    ''' readable.
    ''' </summary>
    Private Sub lstObj_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstObj.Enter
        wBeseSize = lstObj.Size
        wBeseLocation = lstObj.Location

        lstObj.Location = New Point(200, 100)
        lstObj.Size = New Size(500, 300)
        lstObj.DroppedDown = True
    End Sub
    Private Sub lstObj_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstObj.SelectionChangeCommitted

        PredloziOdLst()
        NormalenLst()

    End Sub
    Private Sub NormalenLst()
        lstObj.Location = wBeseLocation
        lstObj.Size = wBeseSize
    End Sub
    ''' <summary>
    ''' Splits the selected key "org-doc/number" at the first "-" and first "/". For example,
    ''' "1-20/345" gives document code "20" and number "345", which go to the object and the link
    ''' fields. The org part is not stored.
    ''' </summary>
    Private Sub PredloziOdLst()
        Dim wSel As String = lstObj.SelektiranaSifra
        If wSel = "" Then Return
        Dim wSifDok As String
        Dim wBrojDok As String
        Dim Prvata As Integer
        Dim Vtorata As Integer

        Prvata = wSel.IndexOf("-")
        Vtorata = wSel.IndexOf("/")
        If Vtorata >= 0 AndAlso Prvata >= 0 Then
            'moze sifDok=sifra_oe-sifra_dok
            Dim wSifOe As String = wSel.Substring(0, Prvata)
            wSifDok = wSel.Substring(Prvata + 1, Vtorata - Prvata - 1)
            wBrojDok = wSel.Substring(Vtorata + 1)
            MojKonsDok.Sifra_Dok_Vlez = wSifDok
            txtSifDokVlezZaedn.Text = wSifDok
            MojKonsDok.Broj_Dok_Vlez = wBrojDok
            txtBrDokVlezZaedn.Text = wBrojDok
        End If
    End Sub
    ''' <summary>
    ''' Captures the quantity before editing so the exit callback can tell whether it changed.
    ''' </summary>
    Private Sub txtKolic_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKolic.Enter
        wBeseKolic = Konv.TxtVoDec(txtKolic.Text)
    End Sub
    ''' <summary>
    ''' Flips the read-only state of the discount column when the grid asks to activate it. Any
    ''' other column's request is ignored.
    ''' </summary>
    Private Sub MojList_BaraAktiviranjePole(ByVal KlucRedica As String) Handles lstStavki.BaraAktiviranjePole
        'dodadeno za 09 11
        If KlucRedica = "uces" Then
            lstStavki.PoleSetReadOnly(KlucRedica, Not lstStavki.PoleGetReadOnly(KlucRedica))

        End If

    End Sub

End Class
