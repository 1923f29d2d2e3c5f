' Edits one customer's price list held in a BazaCenovnik object, with header fields for the
' customer, active flag, currency, tax flag and list code above a grid of article rows.
' Configuration flags from TekParam are read once when the form is built and decide which grid
' columns are shown or editable and which buttons exist. When the object raises DodeliOdObj, the
' grid is refilled from StavkiCen and that array is kept in CenPoc as the loaded state. While rows
' are edited, exit routines recompute price per weight or margin and record changed rows in
' CenovnikH. ProveriStavki rejects duplicate articles, copies loaded values into the history, and
' writes the grid back into StavkiCen. Buttons add rows from another customer's list or from the
' article catalogue, or change prices in bulk by percent or fixed value.
Imports System.Data.SqlClient
Public Class MaskCenovnik

    ''' <summary>
    ''' The base receives the same object that is stored in MojCenovnik, so the DodeliOdObj handler
    ''' below reacts to loads done through the base form's actions; the assignment comes after
    ''' InitializeComponent.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaCenovnik, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        MojCenovnik = LokObj
    End Sub

    ''' <summary>
    ''' True while one of the grid editors has focus and False while a header field has it.
    ''' Pole_Enter and Pole_Enter1 set it; F6 and MozePreviewNavig read it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' Row number the user chose to jump to after a duplicate-article warning, or 0 for none.
    ''' VidiOdisNaLin consumes it when the price editor is next entered, and each new row resets it.
    ''' </summary>
    Private bImaDaOdisNaLin As Integer = 0
    ''' <summary>
    ''' Each flag is read once per form instance, so changing the parameter only affects newly
    ''' opened masks. CenKomPosUsl "M" enables the weight and price-per-weight columns, "N" widens
    ''' text columns and hides special-price columns, and "R" shows the special discount instead of
    ''' the special price.
    ''' </summary>
    Private CenKomRabat As String = TekParam.ZemiStr("cen_kom_rabat")
    Private CenKomPosUsl As String = TekParam.ZemiStr("cen_kom_posusl")
    Private CenPopustGot As String = TekParam.ZemiStr("cen_popustgot")
    Private CenCistGore As String = TekParam.ZemiStr("cen_cist_gore")
    Private wAkciiPodelKup As String = TekParam.ZemiStr("AkciiPodelKup")
    ''' <summary>
    ''' "D" zeroes every price when the grid is read back; "D" and "R" both hide the price and
    ''' weight-related columns.
    ''' </summary>
    Private CenovSamoAsort As String = TekParam.ZemiStr("CenovSamoAsort")
    ''' <summary>
    ''' "D" makes the copy-from-customer button append the other customer's rows instead of loading
    ''' that list in place of the current one.
    ''' </summary>
    Private PrevzDodaj As String = TekParam.ZemiStr("MaskCen_PrevzDodaj").Trim()
    Private PromGrPgrBeltebex As String = TekParam.ZemiStr("Prom_CenDog_GrPgr_Beltebex").Trim()
    ''' <summary>
    ''' "D" adds purchase-price and margin columns, fills the purchase price from the article on
    ''' exit from the article code, and lets the margin drive the price.
    ''' </summary>
    Private PrikNabavnaOdKatArt As String = TekParam.ZemiStr("PrikNabCOdKatArtVoCen").Trim()

#Region " controls declarations "
    Private GreskaProv As New ErrorProvider
    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, GreskaProv)
    Private grboxOsn As New GroupBox
    Private lblKojCen As New Label
    Private WithEvents txtKojCen As New OpstTextBox
    Private lblCenaKgr As New Label
    Private WithEvents txtCenaKgr As New NumTextBox
    Private lblAktiven As New Label
    Private lblDodAktiven As New Label
    Private WithEvents txtAktiven As New StrTextBox(1, "ND", False, GreskaProv)
    Private lblSImeVal As New Label
    Private lblImeValuta As New Label
    Private WithEvents txtSImeVal As New TugaSifra("KrsLista", 3, lblImeValuta, GreskaProv)
    Private txtImeArt As New OpstTextBox
    Private WithEvents txtArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    ''' <summary>
    ''' The same instance passed to the base form. Its DodeliOdObj event refills the grid, and the
    ''' header Validated handlers write into it directly.
    ''' </summary>
    Private WithEvents MojCenovnik As BazaCenovnik
    ''' <summary>
    ''' Built in NacrtajEkran. Its column order must match the 14-element string arrays built in
    ''' MojCenovnik_DodeliOdObj and DodajVoGridOdCen.
    ''' </summary>
    Private WithEvents lstStavki As NasLstEd
    Private WithEvents txtCena As New NumTextBox
    Private WithEvents txtTezEd As New NumTextBox
    Private WithEvents txtCenaTez As New NumTextBox
    Private lblDanCena As New Label
    Private lblOpisDanCena As New Label
    Private WithEvents txtDanCena As New StrTextBox(1, "DN", False, GreskaProv)
    Private txtSCena As New NumTextBox
    Private txtPopust As New NumTextBox
    Private txtSPopust As New NumTextBox
    Private txtPopustGot As New NumTextBox
    Private WithEvents txtPocDat As New OpstTextDatum
    Private WithEvents txtKrDat As New OpstTextDatum
    Private txtEdMera As New OpstTextBox
    Private txtNabavna As New NumTextBox 'vo slucaj kada treba da se prikaze nabavna
    Private txtMarza As New NumTextBox 'vo slucaj kada treba da se prikaze nabavna
    Private sPoraka As String = ""
    ''' <summary>
    ''' Price as it was when the price cell was entered, set by txtCena_Vlez. txtCena_Izlez compares
    ''' against it to decide whether to offer the subgroup-wide change.
    ''' </summary>
    Private bBeseCena As Decimal
    ''' <summary>
    ''' Last date accepted by ProvPocDat and ProvkrDat for the start and end columns.
    ''' </summary>
    Private bBesePocDat As Date
    Private bBeseKrDat As Date
    Private lblOdKomint As New Label
    Private WithEvents cmdOdKomint As New Button
    Private lblZgolemiNamali As New Label
    Private lblOpisZgolNamal As New Label
    Private WithEvents txtZgolemiNamali As New NumTextBox
    Private lblBrDec As New Label
    Private lblZaokOpis As New Label
    Private WithEvents txtBrDec As New NumTextBox(True)

    Private lblPromCeni As New Label
    Private WithEvents cmdPromCeni As New Button
    Private lblPromGrPgr As New Label
    Private WithEvents cmdPromGrPgr As New Button
    Private lblOdKatalog As New Label
    Private WithEvents cmdOdKatalog As New Button
#End Region

    ''' <summary>
    ''' Filled by DodadiVoIstorija with at most one entry per article code. OdPocetok empties it,
    ''' and ProveriStavki completes the old values and hands it to MojCenovnik.StavkiHCen.
    ''' </summary>
    Private CenovnikH As BazaCenovnik.StCenovnik() 'istorija
    ''' <summary>
    ''' Holds the array StavkiCen returned when the list was loaded. ProveriStavki later assigns a
    ''' newly built array to StavkiCen rather than writing into this one, so old values can still be
    ''' read from it.
    ''' </summary>
    Private CenPoc As BazaCenovnik.StCenovnik() 'cenovnik pred zacuvuvanje--- za istorija

    ''' <summary>
    ''' Snapshot of the current row taken in lstStavki_VoNovaRedica. ProveriZapisiIstorija compares
    ''' the editors against it to detect a change, and DodadiVoIstorija stores it as the old values.
    ''' </summary>
    Private bStArt As String
    Private bStCena As Decimal
    Private bStPopust As Decimal
    Private bStSCena As Decimal
    Private bStSPopust As Decimal
    Private bStTezina As Decimal
    Private bStPopustGot As Decimal
    Private bStPocDat As Date
    Private bStKrDat As Date
    Private bStSImeVal As String
    Private bStDanCeni As String

    ''' <summary>
    ''' Set only by ZafatiRes when the resource check does not report the resource as taken.
    ''' </summary>
    Private bZafatiRes As SrvMonitResUse.ZafatiRes

    ''' <summary>
    ''' Lays out the header group, the rounding and percent row with its buttons, and then the grid.
    ''' Columns added with width 0 still exist, so every row array keeps all 14 positions whatever
    ''' the configuration.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim fontBrojki As New Font(TekProm.fontTekNum, 12)
        Dim fontPodat As New Font(TekProm.fontTek, 12)
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 820)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        ' Extra width for the wider grid. DrugoLoad adds more when AkciiPodelKup or the
        ' purchase-price columns are on.
        Me.Width = Me.Width + 180

        txtArt.Font = fontBrojki
        txtImeArt.Font = fontPodat
        txtEdMera.Font = fontPodat
        txtTezEd.Font = fontBrojki
        txtCena.Font = fontBrojki
        txtCenaTez.Font = fontBrojki
        txtPopust.Font = fontBrojki
        txtSCena.Font = fontBrojki
        txtSPopust.Font = fontBrojki
        txtPopustGot.Font = fontBrojki
        txtPocDat.DatumBox.Font = fontBrojki
        txtKrDat.DatumBox.Font = fontBrojki
        txtPocDat.Font = fontBrojki
        txtKrDat.Font = fontBrojki
        txtNabavna.Font = fontBrojki
        txtMarza.Font = fontBrojki

        ' When article names are kept in Latin script, the name and unit columns use the numeric
        ' font.
        If TekParam.P_KirLatImeArt = "L" Then
            txtImeArt.Font = fontBrojki
            txtEdMera.Font = fontBrojki
        End If

        NovGroup(Me.grboxOsn)
        DodPoleOpis("komint", 6, lblKom, txtKom, lblImeKom, 30)
        ' With weight pricing, the header gets a default price-per-weight field, unless only the
        ' assortment is kept, and the copy button sits to the right of it.
        If CenKomPosUsl = "M" Then
            If CenovSamoAsort <> "D" Then
                DodPole("cenatez", 7, lblCenaKgr, txtCenaKgr)
            End If
            DodPoleDesno("prazen", 10, lblOdKomint, cmdOdKomint)
        End If
        DodPole("m-aktiven", 2, lblAktiven, txtAktiven, lblDodAktiven, "m-dod-neda")
        ' CenCistGore "D" leaves out the tax-flag, currency and price-list fields and only leaves
        ' half a row of space.
        If CenCistGore = "D" Then
            NadoluTek(0.5)
        Else
            If TekParam.DanCenaVoCenovnik = "D" Then
                DodPoleDesnoOpis("p-cena_so_danok", 2, lblDanCena, txtDanCena, lblOpisDanCena, 15)
                lblOpisDanCena.Text = resTek.GetStrRob("m-dod-dane")
            End If

            DodPoleOpis("m-val", 3, lblSImeVal, txtSImeVal, lblImeValuta, 20)
            DodPoleDesno("Cenovnik", 2, lblKojCen, txtKojCen)
        End If
        ' Without weight pricing, the copy button gets its own row here, since it was not placed
        ' on the "M" branch above.
        If CenKomPosUsl <> "M" Then
            DodPole("prazen", 10, lblOdKomint, cmdOdKomint)
        End If
        ZavrsiGroup(624)
        NovBezGroup()

        ' Width of the special discount column and its fifth DodajKolona argument. The column
        ' stays hidden at width 0 unless AkciiPodelKup is set or CenKomPosUsl is "R".
        Dim PomOdm As Integer = 0
        Dim fPrazen As Boolean = True
        If wAkciiPodelKup <> "" Then
            PomOdm = 90
            fPrazen = False
        End If
        DodPoleOpisMe("m-zaokr", 4, lblBrDec, txtBrDec, lblZaokOpis, 10)
        ' Hint shown next to the rounding field, which holds the number of decimals used by the
        ' bulk percent change.
        lblZaokOpis.Text = "0,1,2,3"

        ' The group-change and insert-from-catalogue buttons exist only under this parameter. The
        ' second button is placed 10 pixels right of the first.
        If PromGrPgrBeltebex = "D" Then
            DodPoleMeDesno("prazen", 16, lblPromGrPgr, cmdPromGrPgr)
            cmdPromGrPgr.Text = resTek.GetStrRob("grupna-promena-c")

            DodPoleMeDesno("prazen", 16, lblOdKatalog, cmdOdKatalog)
            cmdOdKatalog.Left = cmdPromGrPgr.Left + cmdPromGrPgr.Width + 10
            cmdOdKatalog.Text = resTek.GetStrRob("vmetni-od-sifrarnik")
        End If

        DodPoleMe("m-proczgol", 6, lblZgolemiNamali, txtZgolemiNamali, lblOpisZgolNamal, "opis-zgol-namal")
        DodPoleMeDesno("prazen", 16, lblPromCeni, cmdPromCeni)
        cmdPromCeni.Text = resTek.GetStrRob("site-promena-c")
        ' The grid grows by 90 pixels when the special discount column is visible.
        lstStavki = New NasLstEd("sostav", 10, 195, 890 + PomOdm, 310, Nothing, True, fontBrojki, fontPodat)

        lstStavki.MozeBrisenjeRed = True
        With lstStavki
            .PocniCrtanje()

            .SpecFontKoloni = True
            txtArt.MozePageUpDown = False
            Dim wA, wB, wZ As Integer
            wA = 80
            wB = 0
            wZ = 0
            ' Wider article column for "N" or for long article codes; "N" also widens the name by
            ' 100 and the unit by 30.
            If CenKomPosUsl = "N" OrElse TekParam.ArtSir > 10 Then
                wA = 160
            End If
            If CenKomPosUsl = "N" Then
                wB = 100
                wZ = 30
            End If

            ' Every zero-width column below also gets True as its fifth argument, the same value
            ' as the display-only name and unit columns. Editable columns get False and an exit
            ' routine.
            .DodajKolona("art", resTek.GetStrRob("p-art"), txtArt, wA, False, AddressOf txtArt_Izlez)
            .DodajKolona("imeart", resTek.GetStrRob("Ime"), txtImeArt, 320 + wB, True, Nothing)
            .DodajKolona("edmera", resTek.GetStrRob("m-edmskr"), txtEdMera, 50 + wZ, True, Nothing)
            ' Weight per unit is shown only for weight pricing without the assortment-only modes.
            If CenKomPosUsl = "M" AndAlso CenovSamoAsort <> "D" AndAlso CenovSamoAsort <> "R" Then
                .DodajKolona("tezed", resTek.GetStrRob("tezed"), txtTezEd, 90, True, Nothing)
            Else
                .DodajKolona("tezed", "", txtTezEd, 0, True, Nothing)
            End If

            ' The purchase-price column reuses the name "cena" and is placed before the
            ' selling-price column. Its width is 0 when the purchase-price option is off.
            If PrikNabavnaOdKatArt = "D" Then
                .Width = .Width + 180
                .DodajKolona("cena", resTek.GetStrRob("m-nabcena"), txtNabavna, 90, True, Nothing, Nothing)
                .DodajKolona("marza", resTek.GetStrRob("marza"), txtMarza, 90, False, AddressOf txtMarza_Izlez)
            Else
                .DodajKolona("cena", resTek.GetStrRob("m-cena"), txtNabavna, 0, True, Nothing, Nothing)
                .DodajKolona("marza", resTek.GetStrRob("marza"), txtMarza, 0, True, Nothing)
            End If

            ' In assortment-only modes the price column is hidden and has no exit routine, so
            ' prices cannot be typed.
            If CenovSamoAsort = "D" OrElse CenovSamoAsort = "R" Then
                .DodajKolona("cena", resTek.GetStrRob("m-cena"), txtCena, 0, True, Nothing)
            Else
                .DodajKolona("cena", resTek.GetStrRob("m-cena"), txtCena, 90, False, AddressOf txtCena_Izlez, AddressOf txtCena_Vlez)
            End If
            If CenKomPosUsl = "M" AndAlso CenovSamoAsort <> "D" AndAlso CenovSamoAsort <> "R" Then
                .DodajKolona("cenatez", resTek.GetStrRob("cenatez"), txtCenaTez, 90, False, AddressOf txtCenaTez_Izlez)
            Else
                .DodajKolona("cenatez", "", txtCenaTez, 0, True, Nothing)
            End If

            ' Discount column is editable only with CenKomRabat "D" and without assortment-only
            ' "D".
            If CenKomRabat = "D" AndAlso CenovSamoAsort <> "D" Then
                .DodajKolona("pop", resTek.GetStrRob("mp-Uces"), txtPopust, 60, False, AddressOf txtPopust_Izlez)
            Else
                .DodajKolona("pop", resTek.GetStrRob("mp-Uces"), txtPopust, 0, True, Nothing)
            End If

            If CenPopustGot = "D" AndAlso CenovSamoAsort <> "D" AndAlso CenovSamoAsort <> "R" Then
                .DodajKolona("popgot", resTek.GetStrRob("vo-gotovo"), txtPopustGot, 90, False, AddressOf txtPopustGot_Izlez)
            Else
                .DodajKolona("popgot", resTek.GetStrRob("vo-gotovo"), txtPopustGot, 0, True, Nothing)
            End If

            'rabotenje so kolona NovaCena,  NovPopust,  NovaSCena, spop, pocdat, krdat
            'hrakanje so kolona SPopust, PocDat, KrDat
            Dim fIstoCenaChecked, fFakeChecked As Boolean
            Dim Moze1 As Integer = 120
            Dim Moze2 As Integer = 90
            ' These modes hide the special price and both special-date columns by giving them
            ' width 0. They also set the fifth argument to True.
            If CenKomPosUsl = "N" OrElse CenKomPosUsl = "M" OrElse CenovSamoAsort = "D" OrElse CenovSamoAsort = "R" Then
                fFakeChecked = True
                fIstoCenaChecked = True
                Moze1 = 0
                Moze2 = 0
            End If
            ' "R" keeps the special dates visible but hides the special price and shows the
            ' special discount at width 90.
            If CenKomPosUsl = "R" Then
                PomOdm = 90
                fPrazen = False
                fFakeChecked = True
                Moze2 = 0
            End If
            .DodajKolona("scena", resTek.GetStrRob("m-cena-pos"), txtSCena, Moze2, fFakeChecked, AddressOf txtSCena_Izlez)
            .DodajKolona("spop", resTek.GetStrRob("m-uces-spec"), txtSPopust, PomOdm, fPrazen, AddressOf txtSPopust_Izlez)
            .DodajKolona("pocdat", resTek.GetStrRob("datum-spec-od"), txtPocDat, Moze1, fIstoCenaChecked, AddressOf ProvPocDat)
            .DodajKolona("krdat", resTek.GetStrRob("datum-spec-do"), txtKrDat, Moze1, fIstoCenaChecked, AddressOf ProvkrDat)

            ' Adds an empty row so input can start at once.
            .DodajRedica()
            .ZavrsiCrtanje()

            ' OdiVoNovRed always returns True, so moving to another row is never refused.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            .Pocni()

        End With
        ' The DatumBox of each date editor is a separate control and has to be added next to its
        ' owner.
        Me.Controls.AddRange(New Control() {lstStavki, txtArt, txtImeArt, txtEdMera, txtTezEd, txtNabavna, txtMarza, _
            txtCena, txtCenaTez, txtPopust, txtPopustGot, txtSCena, txtSPopust, txtPocDat, txtPocDat.DatumBox, _
            txtKrDat, txtKrDat.DatumBox})
        txtKom.DelOdKluc = True
    End Sub

    ''' <summary>
    ''' Header fields clear bGridAktiven and grid editors set it, which is how F6 and
    ''' MozePreviewNavig know where focus is.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtKom.Enter, AddressOf Pole_Enter
        AddHandler txtKojCen.Enter, AddressOf Pole_Enter
        AddHandler txtAktiven.Enter, AddressOf Pole_Enter
        AddHandler txtSImeVal.Enter, AddressOf Pole_Enter
        AddHandler txtCenaKgr.Enter, AddressOf Pole_Enter
        AddHandler txtDanCena.Enter, AddressOf Pole_Enter

        AddHandler txtArt.Enter, AddressOf Pole_Enter1
        AddHandler txtCena.Enter, AddressOf Pole_Enter1
        AddHandler txtSCena.Enter, AddressOf Pole_Enter1
        AddHandler txtPopust.Enter, AddressOf Pole_Enter1
        AddHandler txtPopustGot.Enter, AddressOf Pole_Enter1
        AddHandler txtSPopust.Enter, AddressOf Pole_Enter1
        AddHandler txtPocDat.Enter, AddressOf Pole_Enter1
        AddHandler txtKrDat.Enter, AddressOf Pole_Enter1
        AddHandler txtNabavna.Enter, AddressOf Pole_Enter1
        AddHandler txtMarza.Enter, AddressOf Pole_Enter1
    End Sub

    ''' <summary>
    ''' Keeps the date just accepted in bBesePocDat and always returns True, so leaving the
    ''' start-date cell is never blocked.
    ''' </summary>
    Private Function ProvPocDat() As Boolean
        Dim dVrednost As Date = txtPocDat.DatumBox.Value 'novata vred
        Dim PomVo As String = lstStavki.Pole("pocdat")
        If PomVo <> "" AndAlso dVrednost = Konv.TxtVoDate(PomVo) AndAlso dVrednost <> bBesePocDat Then
        End If
        bBesePocDat = dVrednost

        Return True
    End Function

    ''' <summary>
    ''' Same as ProvPocDat for the end date. It always returns True and remembers the value in
    ''' bBeseKrDat.
    ''' </summary>
    Private Function ProvkrDat() As Boolean
        Dim dVrednost As Date = txtKrDat.DatumBox.Value 'novata vred
        Dim PomVo As String = lstStavki.Pole("krdat")
        If PomVo <> "" AndAlso dVrednost = Konv.TxtVoDate(PomVo) AndAlso dVrednost <> bBeseKrDat Then
        End If
        bBeseKrDat = dVrednost

        Return True
    End Function
    Private Sub Pole_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Records the current row in the history when a monitored value differs from the snapshot
    ''' taken on row entry. A snapshot of 0 or empty never triggers, so an old price of 0 changed to
    ''' 50 is not recorded through the price. An old price of 100 changed to 110 is recorded.
    ''' Currency and tax flag are header fields, so changing them records against whatever article
    ''' row is current.
    ''' </summary>
    Private Sub ProveriZapisiIstorija()
        'snimkuvaj cenovnik vo istorija ako e menlivo poleto
        Dim fDodadiVoIstorija As Boolean = False

        MojCenovnik.ForsCepnat()
        If bStCena <> 0 AndAlso Konv.TxtVoDec(txtCena.Text.Trim()) <> bStCena Then
            fDodadiVoIstorija = True
        End If
        If bStSCena <> 0 AndAlso Konv.TxtVoDec(txtSCena.Text.Trim()) <> bStSCena Then
            fDodadiVoIstorija = True
        End If
        If bStSPopust <> 0 AndAlso Konv.TxtVoDec(txtSPopust.Text.Trim()) <> bStSPopust Then
            fDodadiVoIstorija = True
        End If

        If bStSImeVal <> "" AndAlso txtSImeVal.Text.Trim() <> bStSImeVal Then
            fDodadiVoIstorija = True
        End If

        If bStPopust <> 0 AndAlso Konv.TxtVoDec(txtPopust.Text.Trim()) <> bStPopust Then
            fDodadiVoIstorija = True
        End If

        If bStPopustGot <> 0 AndAlso Konv.TxtVoDec(txtPopustGot.Text.Trim()) <> bStPopustGot Then
            fDodadiVoIstorija = True
        End If

        If bStDanCeni <> "" AndAlso bStDanCeni <> txtDanCena.Text.Trim Then
            fDodadiVoIstorija = True
        End If

        If fDodadiVoIstorija Then
            DodadiVoIstorija()
        End If
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' Focus starts on the customer code, because nothing else can be loaded before it is
        ' known.
        Me.ActiveControl = Me.txtKom
        txtKojCen.MaxLength = 1

        If wAkciiPodelKup <> "" Then
            Me.Width = Me.Width + 100
        End If
        ' The copy button has fixed position and size and is skipped by Tab, so keyboard flow
        ' through the header is not interrupted.
        With cmdOdKomint
            .Location = New System.Drawing.Point(500, 60)

            .Size = New System.Drawing.Size(100, 40)
            .Text = resTek.GetStrRob("m-prevz_odkomint")
            .TabStop = False
            .BackColor = Color.FromArgb(&HBD, &HBD, &HD6)
            .FlatStyle = FlatStyle.Flat
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        ' The percent and rounding fields start at "0" each time the form loads.
        txtZgolemiNamali.Text = "0"
        txtBrDec.Text = "0"

        cmdPromCeni.TabStop = False
        cmdPromGrPgr.TabStop = False
        cmdOdKatalog.TabStop = False
        If PrikNabavnaOdKatArt = "D" Then
            Me.Width = Me.Width + 200
        End If
    End Sub
    ''' <summary>
    ''' Resets the object, refills the grid from the now empty item list, and empties the history.
    ''' ReDim to -1 gives a zero-length array, so the next DodadiVoIstorija writes index 0.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojCenovnik.Odnovo()
        MojCenovnik_DodeliOdObj()
        ReDim CenovnikH(-1) 'istorija
        If Me.txtKom.Visible And Me.txtKom.Enabled Then
            Me.ActiveControl = Me.txtKom
        End If
        txtZgolemiNamali.Text = "0"
        txtBrDec.Text = "0"
    End Sub

    ''' <summary>
    ''' Runs whenever MojCenovnik raises DodeliOdObj. It copies the header values, rebuilds the grid
    ''' with one row per item plus a trailing empty row, and remembers the loaded array in CenPoc.
    ''' When StavkiCen is Nothing, CenPoc stays Nothing and the grid has only the empty row.
    ''' </summary>
    Private Sub MojCenovnik_DodeliOdObj() Handles MojCenovnik.DodeliOdObj
        'ovde kje se zeme cenovnikot od baza
        Dim i, GornaGr As Integer
        Dim PomBroi As Decimal = 0.0
        Dim PomBroiDva As Decimal = 0.0
        Dim PomBroiTri As Decimal = 0.0
        Dim lista As String()
        Dim PomCena As Decimal
        Me.txtKojCen.Text = MojCenovnik.KojCen
        Me.txtAktiven.Text = MojCenovnik.Aktiven
        Me.txtSImeVal.Text = MojCenovnik.SImeVal
        Me.txtDanCena.Text = MojCenovnik.DanCeni
        Me.lblImeValuta.Text = ""
        ' The default price per weight is not part of the stored list and returns to 0 on each
        ' load.
        Me.txtCenaKgr.Text = "0"

        With Me.lstStavki
            .PocniCrtanje()
            .BrisiLista()
        End With
        CenPoc = Nothing
        If MojCenovnik.StavkiCen IsNot Nothing Then
            GornaGr = UBound(MojCenovnik.StavkiCen)
            For i = 0 To GornaGr
                With MojCenovnik.StavkiCen(i)
                    ' Tezina is divided by 1000 for the weight column. Tezina 2500 shows as 2.5,
                    ' and a price of 150 then gives a price per weight of 60.0000.
                    PomCena = .Tezina / 1000
                    PomBroi = 0
                    If PomCena <> 0 AndAlso CenKomPosUsl = "M" Then
                        PomBroi = CistoPresmCenaTez(.Cena, PomCena)
                    End If

                    ' Margin is computed only for a nonzero purchase price. Purchase 80 and price
                    ' 100 give 25.00.
                    If PrikNabavnaOdKatArt = "D" Then
                        PomBroiDva = .Nabavna
                        If PomBroiDva <> 0 Then
                            PomBroiTri = Presm_1_Marza(PomBroiDva, .Cena)
                        End If
                    End If

                    ' Positions follow the column order from NacrtajEkran: code, name, unit,
                    ' weight, purchase price, margin, price, price per weight, discount, cash
                    ' discount, special price, special discount, start date, end date.
                    lista = New String() {.SifArt, .ImeArt, .EdMera, PomCena.ToString, Konv.ObjVoStr(PomBroiDva), Konv.ObjVoStr(PomBroiTri), .Cena, PomBroi.ToString, .Popust, _
                                          .PopustGot, .SCena, .SPopust, .PocDat.Date.ToString, _
                                          .KrDat.Date.ToString}
                    Me.lstStavki.DodajRedica(lista)
                End With
            Next
            'vo CenPoc zamisti go samo delot so cenovnikot pred vrakjanje od DO
            CenPoc = MojCenovnik.StavkiCen
        End If
        ' Trailing empty row for new input. The grid is finished and started without taking focus.
        Me.lstStavki.DodajRedica()
        Me.lstStavki.ZavrsiCrtanjeBezFokus()
        Me.lstStavki.PocniBezFokus()

    End Sub
    ''' <summary>
    ''' Appends new items after the existing ones and redraws the whole grid. ProveriStavki runs
    ''' first so that edits still only in the grid are written into StavkiCen before it is used as
    ''' the base. The merged array is only displayed. It reaches StavkiCen when ProveriStavki next
    ''' reads the grid.
    ''' </summary>
    Private Sub DodajVoGridOdCen(ByVal acStavkiNovi As BazaCenovnik.StCenovnik())
        If Not acStavkiNovi Is Nothing Then
            ' An empty array leaves the grid untouched, which is the case for a catalogue query
            ' that returns no rows.
            If acStavkiNovi.Length <= 0 Then Return

            ProveriStavki()
            Dim i, GornaGr, j, PomCel As Integer
            Dim lista As String()
            Dim PomBroi As Decimal
            Dim acStCen As BazaCenovnik.StCenovnik()
            Dim nStaraLen As Integer = 0

            If MojCenovnik.StavkiCen IsNot Nothing Then
                acStCen = MojCenovnik.StavkiCen
                nStaraLen = acStCen.Length
            Else
                acStCen = New BazaCenovnik.StCenovnik() {}
            End If

            Dim nNovaLen As Integer = acStavkiNovi.Length
            ' With 3 existing and 2 new items, the array is resized to upper bound 4 and the new
            ' items go to indexes 3 and 4.
            ReDim Preserve acStCen(nStaraLen - 1 + nNovaLen)
            For i = 0 To (nNovaLen - 1)
                acStCen(nStaraLen + i) = acStavkiNovi(i)
            Next

            Dim PomBroiDva As Decimal = 0.0
            Dim PomBroiTri As Decimal = 0.0
            Dim PomCena As Decimal

            With Me.lstStavki
                .PocniCrtanje()
                .BrisiLista()
                GornaGr = UBound(acStCen)
                For j = 0 To GornaGr
                    PomCel = j
                    With acStCen(PomCel)
                        ' Same weight and price-per-weight conversion as on load. A weight of 0 or
                        ' a mode other than "M" leaves the price-per-weight column at 0.
                        PomCena = .Tezina / 1000
                        PomBroi = 0
                        If PomCena <> 0 AndAlso CenKomPosUsl = "M" Then
                            PomBroi = CistoPresmCenaTez(.Cena, PomCena)
                        End If

                        ' Here PomBroiTri holds the purchase price and PomBroiDva the margin, the
                        ' reverse of the names on load. Both still land in the purchase and margin
                        ' positions of the row array.
                        If PrikNabavnaOdKatArt = "D" Then
                            PomBroiTri = .Nabavna
                            If PomBroiTri <> 0 Then
                                PomBroiDva = Presm_1_Marza(PomBroiTri, .Cena)
                            End If
                        End If
                        lista = New String() {.SifArt, .ImeArt, .EdMera, PomCena.ToString, Konv.ObjVoStr(PomBroiTri) _
                                              , Konv.ObjVoStr(PomBroiDva), .Cena, PomBroi.ToString, .Popust, .PopustGot, .SCena, _
                                              .SPopust, .PocDat.Date.ToString, .KrDat.Date.ToString}
                        lstStavki.DodajRedica(lista)
                    End With
                Next
                .DodajRedica()
                .ZavrsiCrtanjeBezFokus()
                .PocniBezFokus()
            End With
        End If

    End Sub

    ''' <summary>
    ''' The base form's check hook forwards ProveriStavki's result, so a duplicate article code
    ''' returns False to the base form.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Return ProveriStavki()
    End Function

    ''' <summary>
    ''' Validates the grid and writes it back into MojCenovnik. It also completes the history with
    ''' loaded old values. Grid rows are numbered from 1. On a duplicate it returns False before
    ''' StavkiHCen or StavkiCen are assigned.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim i, r, j As Integer
        Dim nextRow As Integer = lstStavki.BrojNaRedici

        Dim PomBroi As Decimal = 0.0
        GreskaProv.SetError(lstStavki, "")
        modPrv.oForm.staPrv.Panels(0).Text = ""
        ' Every non-empty trimmed code is compared with each later row, and only the first
        ' duplicate pair is reported. Blank rows are ignored, so several empty rows are allowed.
        For r = 1 To nextRow
            Dim PomVo As String = lstStavki.Pole("art", r).ToString.Trim
            If PomVo = "" Then Continue For
            For i = r + 1 To nextRow
                If PomVo = lstStavki.Pole("art", i).ToString.Trim Then
                    MsgBox("Ima dva isti artikli " + PomVo)
                    Return False
                End If
            Next
        Next
        'cena iz baza da ja stavi od pred ispravka
        If CenovnikH IsNot Nothing AndAlso CenPoc IsNot Nothing Then
            ' For every history entry whose article existed at load, the old values are replaced
            ' by the loaded ones. The history therefore shows the change against the stored list,
            ' not against an intermediate edit. Articles added since load keep their row-entry
            ' snapshot.
            For r = 0 To UBound(CenovnikH)
                For i = 0 To UBound(CenPoc)
                    If CenovnikH(r).SifArt = CenPoc(i).SifArt Then
                        CenovnikH(r).StaraCena = CenPoc(i).Cena
                        CenovnikH(r).StarPopust = CenPoc(i).Popust
                        CenovnikH(r).StaraSCena = CenPoc(i).SCena
                        CenovnikH(r).StarSPopust = CenPoc(i).SPopust
                        CenovnikH(r).StarPocDat = CenPoc(i).PocDat
                        CenovnikH(r).StarKrDat = CenPoc(i).KrDat
                        CenovnikH(r).StarPopustGot = CenPoc(i).PopustGot
                        CenovnikH(r).StarSImeVal = CenPoc(i).SImeVal

                        CenovnikH(r).StarDanCeni = CenPoc(i).DanCeni
                    End If
                Next
            Next
            ' The history goes to the object only when both arrays exist, which after OdPocetok
            ' needs a list that loaded at least one item.
            MojCenovnik.StavkiHCen = CenovnikH
        End If

        ' With an empty grid StavkiCen is not assigned, so the object keeps its previous items.
        Dim acStavkiMi() As BazaCenovnik.StCenovnik = New BazaCenovnik.StCenovnik() {}

        If nextRow > 0 Then
            ' The array is sized with room for every row, and j tracks the last filled index.
            ' ReDim Preserve trims it. With 5 rows of which 2 are blank, j ends at 2 and StavkiCen
            ' gets 3 items. With all rows blank, j stays -1 and StavkiCen becomes a zero-length
            ' array.
            ReDim acStavkiMi(nextRow)
            j = -1
            For i = 0 To nextRow - 1
                If lstStavki.Pole("art", i + 1).Trim <> "" Then
                    j += 1
                    With acStavkiMi(j)
                        .SifArt = lstStavki.Pole("art", i + 1).Trim
                        .ImeArt = lstStavki.Pole("imeart", i + 1).Trim
                        .EdMera = lstStavki.Pole("edmera", i + 1).Trim
                        ' In assortment-only mode every amount is saved as 0 whatever the grid
                        ' shows, and only the dates are taken over.
                        If CenovSamoAsort = "D" Then
                            .Cena = 0
                            .Popust = 0
                            .PopustGot = 0
                            .SCena = 0
                            .SPopust = 0
                            .PocDat = Konv.TxtVoDate(lstStavki.Pole("pocdat", i + 1))
                            .KrDat = Konv.TxtVoDate(lstStavki.Pole("krdat", i + 1))
                        Else
                            .Cena = Konv.TxtVoDec(lstStavki.Pole("cena", i + 1))
                            .Popust = Konv.TxtVoDec(lstStavki.Pole("pop", i + 1))
                            .PopustGot = Konv.TxtVoDec(lstStavki.Pole("popgot", i + 1))
                            .SCena = Konv.TxtVoDec(lstStavki.Pole("scena", i + 1))
                            .SPopust = Konv.TxtVoDec(lstStavki.Pole("spop", i + 1))
                            .PocDat = Konv.TxtVoDate(lstStavki.Pole("pocdat", i + 1))
                            .KrDat = Konv.TxtVoDate(lstStavki.Pole("krdat", i + 1))
                        End If
                    End With
                End If
            Next
            ReDim Preserve acStavkiMi(j)
            MojCenovnik.StavkiCen = acStavkiMi
        End If

        ' The bulk-change inputs are cleared after each check, including the call made from
        ' DodajVoGridOdCen.
        txtZgolemiNamali.Text = ""
        txtBrDec.Text = ""
        Return True
    End Function
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Returns False while a grid editor has focus and True when focus is in a header field.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Each header field goes to the object as soon as it validates, so the object is current even
    ''' before ProveriStavki runs.
    ''' </summary>
    Private Sub txtKom_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKom.Validated
        MojCenovnik.Sifra_Kup = txtKom.Text
    End Sub

    Private Sub txtKojCen_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtKojCen.Validated
        MojCenovnik.KojCen = txtKojCen.Text.Trim
    End Sub

    Private Sub txtAktiven_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAktiven.Validated
        MojCenovnik.Aktiven = txtAktiven.Text.Trim
    End Sub

    Private Sub txtSimeVal_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSImeVal.Validated
        MojCenovnik.SImeVal = txtSImeVal.Text.Trim
    End Sub

    ''' <summary>
    ''' Keys of the left-hand menu entries; the first entry is empty.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim Tekst As String() = {"", "a-preg_cenpokomint", "a-spec_cenpokomint", "a-katart", "a-pregart"}
        Return Tekst
    End Function

    ''' <summary>
    ''' On entering a row, any pending jump is cancelled and the price per weight is recomputed from
    ''' the current editors. It then snapshots the row for the history checks.
    ''' </summary>
    Private Sub lstStavki_VoNovaRedica(ByVal Kojaredica As Integer) Handles lstStavki.VoNovaRedica
        bImaDaOdisNaLin = 0
        PresmCenaTez(False)

        bStArt = txtArt.Text.Trim
        bStCena = Konv.TxtVoDec(txtCena.Text.Trim())
        bStPopust = Konv.TxtVoDec(txtPopust.Text.Trim())
        bStSCena = Konv.TxtVoDec(txtSCena.Text.Trim())
        bStSPopust = Konv.ObjVoDec(txtSPopust.Text)
        bStTezina = Konv.ObjVoDec(txtTezEd.Text)
        bStPopustGot = Konv.ObjVoDec(txtPopustGot.Text)
        bStPocDat = txtPocDat.DatumBox.Value
        bStKrDat = txtKrDat.DatumBox.Value
        bStDanCeni = txtDanCena.Text.Trim()
        bStSImeVal = txtSImeVal.Text.Trim()
    End Sub

    ''' <summary>
    ''' Always returns True, so the code cell never blocks leaving; a duplicate only produces a
    ''' question. Answering with a jump stores the other row, and the move happens on the next entry
    ''' into the price editor. The article is then read for its weight or purchase price, and its
    ''' unit is filled in.
    ''' </summary>
    Private Function txtArt_Izlez() As Boolean
        Dim PomBroi As Integer
        Dim PomArt As String = txtArt.Text.Trim
        If ProvIstiArt(PomArt, lstStavki.TekovnaRedica, PomBroi) Then
            If Msg.Norrelor("art-poveke-stv", _
                PomArt + ": Linija " + PomBroi.ToString, _
                DaNe.Ne, True, "odi-na-stavkata", "") Then
                bImaDaOdisNaLin = PomBroi
            End If
        End If


        ' With weight pricing, the article's Tezina is divided by 1000 into the weight column and
        ' the price per weight follows. The purchase-price branch is not reached in this mode.
        If CenKomPosUsl = "M" Then
            Dim pArtikl As BazaArtikl = New BazaArtikl
            Dim gr_arti As Greski
            If pArtikl.Podigni(PomArt, PodigniOpcii.Postoecki, gr_arti) Then
                Me.txtTezEd.Text = (pArtikl.Tezina / 1000).ToString
            End If
            PresmCenaTez(False)
        ElseIf PrikNabavnaOdKatArt = "D" Then
            Dim gr As Greski
            Dim pArtikl As BazaArtikl = New BazaArtikl
            If pArtikl.Podigni(PomArt, PodigniOpcii.Postoecki, gr) Then
                txtNabavna.Text = pArtikl.Nabavna.ToString("#.00")
            End If
        End If

        ' The unit is looked up again on every exit from the code cell and replaces any existing
        ' text.
        If PomArt <> "" Then
            txtEdMera.Text = UnvMater.EdMeraDaj(PomArt).Trim
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns True with KadeDupla set to the first other row holding exactly the same code. Grid
    ''' values are compared without trimming. An empty code is never a duplicate. When nothing is
    ''' found, KadeDupla is left unchanged.
    ''' </summary>
    Private Function ProvIstiArt(ByVal wSifArt As String, ByVal NaKojaRedica As Integer, ByRef KadeDupla As Integer) As Boolean
        If wSifArt = "" Then Return False

        Dim i, upperLim As Integer
        Dim LokVrednost As String

        With lstStavki
            upperLim = .BrojNaRedici()
            For i = 1 To upperLim
                LokVrednost = .Pole("art", i)
                If LokVrednost = wSifArt AndAlso i <> NaKojaRedica Then
                    KadeDupla = i
                    Return True
                End If
            Next
        End With
        Return False
    End Function

    ''' <summary>
    ''' Moves to the remembered row's price column and clears the marker, so the jump happens only
    ''' once.
    ''' </summary>
    Private Sub VidiOdisNaLin()
        If bImaDaOdisNaLin > 0 Then
            lstStavki.OdiNaRedicaKolona(bImaDaOdisNaLin, "cena")
            bImaDaOdisNaLin = 0
        End If
    End Sub

    Private Sub txtCena_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCena.Enter
        VidiOdisNaLin()
    End Sub

    ''' <summary>
    ''' F6 switches focus between the header and the grid: from a header field to the article code,
    ''' from the grid to the active flag.
    ''' </summary>
    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F6 Then
            If Not bGridAktiven Then
                Me.ActiveControl = Me.txtArt
            Else
                Me.ActiveControl = Me.txtAktiven
            End If
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Applies only in weight pricing with an article code. A positive default price per weight
    ''' from the header is copied in and the price per unit is derived from it. Otherwise the price
    ''' per weight is computed from price and weight. Passing True, as the price exit does, makes a
    ''' typed price win over the header default.
    ''' </summary>
    Private Function PresmCenaTez(ByVal IsklucivoCenaTez As Boolean) As Boolean
        'vistinskata cena e cena po kolo
        'cenatez e cena po kg
        'tezina po kolo e za edinica
        'kaj prozivodi na lajsni cena po kolo e za 1 m x tolku kolo

        If CenKomPosUsl = "M" AndAlso txtArt.Text.Trim <> "" Then
            If Konv.TxtVoDec(txtCenaKgr.Text) > 0 AndAlso IsklucivoCenaTez = False Then
                txtCenaTez.Text = txtCenaKgr.Text
                PresmCenaEd()
            Else
                txtCenaTez.Text = CistoPresmCenaTez(Konv.TxtVoDec(txtCena.Text), Konv.TxtVoDec(txtTezEd.Text)).ToString
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Price per unit is weight times price per weight, rounded to 4 decimals. A weight of 2.5 at
    ''' 60 gives 150.0000. When either value is 0 the price is left as it is.
    ''' </summary>
    Private Function PresmCenaEd() As Boolean
        If CenKomPosUsl = "M" AndAlso txtArt.Text.Trim <> "" Then
            Dim PomCena As Decimal = Konv.TxtVoDec(txtCena.Text)
            Dim PomCenaKg As Decimal
            Dim PomTez As Decimal = Konv.TxtVoDec(txtTezEd.Text)
            PomCenaKg = Konv.TxtVoDec(txtCenaTez.Text)
            If PomTez <> 0 AndAlso PomCenaKg <> 0 Then
                txtCena.Text = Math.Round(PomTez * PomCenaKg, 4).ToString
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Divides price by weight to 4 decimals and returns 0 for a zero weight, so a missing weight
    ''' never raises a division error.
    ''' </summary>
    Private Function CistoPresmCenaTez(ByVal wCena As Decimal, ByVal wTezEd As Decimal) As Decimal
        Dim broi As Decimal = 0
        If wTezEd <> 0 Then
            broi = Math.Round(wCena / wTezEd, 4)
        End If
        Return broi
    End Function

    ''' <summary>
    ''' Order matters. The price per weight is refreshed from the typed price, then the subgroup
    ''' question is asked only when the price changed from a positive entry value, then the history
    ''' is checked. With purchase price 80 and a new price 100, the margin becomes 25.00.
    ''' </summary>
    Private Function txtCena_Izlez() As Boolean
        PresmCenaTez(True)
        Dim PomCena As Decimal = Konv.TxtVoDec(txtCena.Text)
        Dim PomNovatacena As Decimal
        If PomCena <> bBeseCena AndAlso bBeseCena > 0 Then
            PromeniCelaGrupaAkoTreba()
        End If
        ProveriZapisiIstorija()

        PomNovatacena = Konv.TxtVoDec(txtNabavna.Text)
        If PomNovatacena <> 0 Then
            txtMarza.Text = Presm_1_Marza(PomNovatacena, PomCena).ToString
        End If
        Return True
    End Function

    ''' <summary>
    ''' Margin in percent over the purchase price, rounded to 2 decimals. Purchase 80 and price 90
    ''' give 12.50; a zero purchase price gives 0.
    ''' </summary>
    Private Function Presm_1_Marza(ByVal wNabCena As Decimal, ByVal wNovaCena As Decimal) As Decimal
        If wNabCena <> 0 Then
            Dim PomBrojka As Decimal = (wNovaCena / wNabCena - 1) * 100
            Return Math.Round(PomBrojka, 2)
        End If
        Return 0

    End Function
    ''' <summary>
    ''' Entry routine of the price cell. It records the price before editing for txtCena_Izlez.
    ''' </summary>
    Private Function txtCena_Vlez() As Boolean
        bBeseCena = Konv.TxtVoDec(txtCena.Text)

    End Function

    ''' <summary>
    ''' A typed price per weight is turned back into a price per unit.
    ''' </summary>
    Private Function txtCenaTez_Izlez() As Boolean

        PresmCenaEd()
        Return True
    End Function

    ''' <summary>
    ''' The special price, special discount, discount and cash discount exits only check whether the
    ''' row belongs in the history.
    ''' </summary>
    Private Function txtSCena_Izlez() As Boolean
        ProveriZapisiIstorija()
        Return True
    End Function
    Private Function txtSPopust_Izlez() As Boolean
        ProveriZapisiIstorija()
        Return True
    End Function

    Private Function txtPopust_Izlez() As Boolean
        ProveriZapisiIstorija()
        Return True
    End Function

    Private Function txtPopustGot_Izlez() As Boolean
        ProveriZapisiIstorija()
        Return True
    End Function

    ''' <summary>
    ''' Runs only when a customer code is filled. Price is purchase price times (1 + margin/100),
    ''' rounded by UnvZaokr.Zaokr to the decimals in the rounding field and shown with two decimals.
    ''' Purchase 80 with margin 25 gives 100.00.
    ''' </summary>
    Private Function txtMarza_Izlez() As Boolean
        If txtKom.Text.Trim <> "" Then
            Dim PomMarza As Decimal = Konv.TxtVoDec(txtMarza.Text)
            Dim PomNabavna As Decimal
            PomNabavna = Konv.TxtVoDec(txtNabavna.Text)
            txtCena.Text = UnvZaokr.Zaokr(PomNabavna * (1 + PomMarza / 100), txtBrDec.Text).ToString("#.00")
        End If
        Return True
    End Function

    ''' <summary>
    ''' A list loaded from the database may only take rows from another customer when PrevzDodaj is
    ''' "D". An undefined object first needs a customer. Nothing happens without a customer code in
    ''' the header.
    ''' </summary>
    Private Sub cmdOdKomint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOdKomint.Click
        'prasaj za komintent
        'spored objasnuvanje komintent da ima definiran
        If MojCenovnik.SostObj = SostDataObj.DefiniranOdBaza Then
            If PrevzDodaj <> "D" Then
                Return
            End If
        ElseIf MojCenovnik.SostObj = SostDataObj.Nedefiniran Then
            Msg.Kazi("prvo-vnesi-komintent")
            Return
        End If

        Dim NorrelorKomint As NorrelorKojKomint
        If txtKom.Text <> "" Then
            NorrelorKomint = New NorrelorKojKomint("a-qwe", "")
            NorrelorKomint.ShowDialog()
            ' Append mode loads the other customer's list into a separate object. Its rows are
            ' added only when, after Sifra_Kup is set, that object reports DefiniranOdBaza.
            If PrevzDodaj = "D" Then
                'dodadi novi zapisi kaj MojCenovnik.StavkiCen
                Dim LokCenovnik As New BazaCenovnik
                With LokCenovnik
                    .Sifra_Kup = NorrelorKomint.txtKomint.Text.Trim
                    If .Sifra_Kup <> "" AndAlso .SostObj = SostDataObj.DefiniranOdBaza Then
                        DodajVoGridOdCen(LokCenovnik.StavkiCen)
                    End If
                End With
            Else
                'ovojde proverka vo ne postoi cenovnik za taa sifra
                Dim gr As Greski
                ' Replace mode loads the other customer's list into MojCenovnik itself. On success
                ' the state is set to DefiniranNov; on failure a message names the customer.
                If Not MojCenovnik.DrugPodigni(NorrelorKomint.txtKomint.Text, PodigniOpcii.Postoecki, gr) Then
                    MsgBox("Ne postoi cenovnik za komintent " + NorrelorKomint.txtKomint.Text)
                Else
                    MojCenovnik.PostaviSostojbaKogaVekeMoras(SostDataObj.DefiniranNov)
                End If

            End If

        End If
    End Sub
    ''' <summary>
    ''' Applies one percent to the price of every non-empty row, for example 200 at +10% with 0
    ''' decimals gives 220 and at -10% gives 180. A zero percent does nothing. The decimals must be
    ''' 0 to 4, otherwise a message is shown and nothing changes.
    ''' </summary>
    Private Sub cmdPromCeni_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPromCeni.Click
        If MojCenovnik.SostObj = SostDataObj.Nedefiniran Then
            Msg.Kazi("prvo-vnesi-komintent")
            Return
        End If
        Dim i, UpperLim As Integer
        Dim PomBroi As Decimal = 0.0
        Dim decZaokBr As Integer = 0
        PomBroi = Konv.ObjVoDec(txtZgolemiNamali.Text)
        decZaokBr = Konv.ObjVoInt(txtBrDec.Text)

        If PomBroi = 0 Then Return
        If txtBrDec.Text.Trim <> "0" AndAlso _
            txtBrDec.Text.Trim <> "1" AndAlso _
            txtBrDec.Text.Trim <> "2" AndAlso _
            txtBrDec.Text.Trim <> "3" AndAlso _
            txtBrDec.Text.Trim <> "4" Then
            Msg.Por("NeDozVrednost", "vo pole zaokruzuvanje")
            Return
        End If

        Dim PomArt As String
        Dim PomArtBroj As Decimal

        With lstStavki
            UpperLim = .BrojNaRedici
            For i = 1 To UpperLim
                PomArt = .Pole("art", i).Trim
                If PomArt <> "" Then
                    PomArtBroj = UnvZaokr.Zaokr( _
                        (Konv.TxtVoDec(.Pole("cena", i)) * (1 + PomBroi / 100)), _
                        decZaokBr)
                    .Stavi("cena", i, PomArtBroj.ToString)
                    ' The open editor of the current row is updated too, so it shows the same
                    ' value as the grid.
                    If i = .TekovnaRedica Then
                        txtCena.Text = PomArtBroj.ToString
                    End If
                End If
            Next
        End With
        ' The grid is refreshed from its data, and the percent is cleared so a second click does
        ' not apply it again.
        lstStavki.OsveziOdLista()
        txtZgolemiNamali.Text = ""
    End Sub

    ''' <summary>
    ''' Prints the standard price report for the customer in the header.
    ''' </summary>
    Protected Overrides Sub CistPregled()
        IzvMater.PrCenPoKomint("G", "", "", "", "", "", txtKom.Text, "", "", "", KakovReport.Standarden, "", "", 1, Podreduvanje.PoSifra, "", DaNe.Ne, "", "")
    End Sub

    Private Sub txtDanCena_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                          Handles txtDanCena.Validated
        MojCenovnik.DanCeni = txtDanCena.Text.Trim
    End Sub

    ''' <summary>
    ''' Offers to copy the new price to every other grid row whose article has the same subgroup.
    ''' This applies only when that subgroup is in the comma-separated PodgrIstiCeni list. List
    ''' entries are compared exactly, so "10,20" matches subgroup 20 but "10, 20" does not. A price
    ''' of 0 or less, an unknown subgroup or a "No" answer leaves the grid unchanged.
    ''' </summary>
    Private Sub PromeniCelaGrupaAkoTreba()
        If TekParam.PodgrIstiCeni.Trim = "" Then
            Return
        End If

        Dim SifArt As String = Konv.ObjVoStr(txtArt.Text).Trim
        Dim NovaCena As Decimal = Konv.TxtVoDec(txtCena.Text)
        Dim ImePodgr As String
        Dim i, UpperLim As Integer
        Dim PomArt, SifPodgr, PomPodgr As String
        Dim fPostojano As Boolean
        If SifArt <> "" Then
            If NovaCena <= 0 Then Return
            SifPodgr = UnvMater.NajdiPodgrZaArt(SifArt, fPostojano).Trim
            If fPostojano = False Then
                Return
            End If
            If SifPodgr = "" Then
                Return
            End If
            If Array.IndexOf(TekParam.PodgrIstiCeni.Split(","c), SifPodgr) < 0 Then Return

            ImePodgr = BazaPodgrupi.ImeDaj(SifPodgr)
            If Msg.Norrelor("promeni-cena-podgr", ImePodgr, DaNe.Ne, True) = False Then
                Return
            End If

            Dim IsmeniArt As Integer = 0
            With lstStavki
                UpperLim = .BrojNaRedici
                For i = 1 To UpperLim
                    PomArt = .Pole("art", i).ToString.Trim
                    If PomArt <> "" AndAlso i <> .TekovnaRedica Then
                        PomPodgr = UnvMater.NajdiPodgrZaArt(PomArt, fPostojano).Trim
                        If fPostojano AndAlso PomPodgr <> "" AndAlso PomPodgr = SifPodgr Then
                            IsmeniArt += 1
                            ' The other rows get the price text exactly as typed in the editor.
                            ' The current row is skipped because its editor already holds it.
                            .Stavi("cena", i, txtCena.Text)
                        End If
                    End If
                Next
            End With
            MsgBox("Smeneti ceni na " + IsmeniArt.ToString("0") + " dodatni artikli od istata podgrupa")
        End If
    End Sub

    ''' <summary>
    ''' Writes the current row into CenovnikH, reusing the entry for the same article code or
    ''' appending one. The first record goes to index 0 whether the array is Nothing or empty. New
    ''' values come from the editors and old ones from the row-entry snapshot.
    ''' </summary>
    Private Sub DodadiVoIstorija()
        Dim PomInd As Integer = -1
        Dim MestoKadeIstorija As Integer

        ' A row without an article code is never recorded.
        If txtArt.Text.Trim = "" Then Return
        MestoKadeIstorija = DaliPostoiIstorija(txtArt.Text.Trim)
        If MestoKadeIstorija > -1 Then
            PomInd = MestoKadeIstorija
        Else
            If CenovnikH IsNot Nothing Then
                PomInd = UBound(CenovnikH)
            End If
            PomInd += 1

            ReDim Preserve CenovnikH(PomInd)
        End If
        With CenovnikH(PomInd)
            .SifArt = txtArt.Text.Trim
            .Cena = Konv.TxtVoDec(txtCena.Text.Trim)
            .StaraCena = bStCena
            .Popust = Konv.TxtVoDec(txtPopust.Text.Trim)
            .StarPopust = bStPopust
            .SCena = Konv.TxtVoDec(txtSCena.Text.Trim())
            .StaraSCena = bStSCena
            .SPopust = Konv.TxtVoDec(txtSPopust.Text.Trim)
            .StarSPopust = bStSPopust
            .PocDat = txtPocDat.DatumBox.Value
            .StarPocDat = bStPocDat
            .KrDat = txtKrDat.DatumBox.Value
            .StarKrDat = bStKrDat
            .PopustGot = Konv.TxtVoDec(txtPopustGot.Text.Trim())
            .StarPopustGot = bStPopustGot
            .SImeVal = txtSImeVal.Text.Trim
            .StarSImeVal = bStSImeVal
            .DanCeni = txtDanCena.Text.Trim
            .StarDanCeni = bStDanCeni
        End With
    End Sub

    ''' <summary>
    ''' A dialog asks for group and subgroup filters plus either a percent or a fixed price, but not
    ''' both. A fixed price above 0 replaces the price; otherwise the percent is applied and
    ''' rounded. Percent 0 with a fixed price of 0 or less is refused. Without filters, every
    ''' non-empty row changes.
    ''' </summary>
    Private Sub cmdPromGrPgr_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPromGrPgr.Click
        If MojCenovnik.SostObj = SostDataObj.Nedefiniran Then
            Msg.Kazi("prvo-vnesi-komintent")
            Return
        End If

        Dim i As Integer

        Dim NovaCena As Decimal = 0.0
        Dim NovPodgrupa As Boolean
        Dim NovGrupa As Boolean
        Dim ArtGr, ArtPgr As String
        Dim fPostoi As Boolean
        Dim wPodgr As String
        Dim decZaokBr As Integer = 0
        Dim PomBroi As Decimal = 0
        Dim PomArt As String
        Dim decFiksnaCena As Decimal

        Dim PromeniCena As New NorrelorPromCenAv("")
        With PromeniCena
            .ShowDialog()
            If Not .Izbra Then Return

            PomBroi = Konv.ObjVoDec(.txtZgolemiNamali.Text)
            decZaokBr = Konv.ObjVoInt(.txtBrDec.Text)
            decFiksnaCena = Konv.ObjVoDec(.txtFiksnaCena.Text)

            ArtGr = Konv.ObjVoStr(.txtTekGr.Text).Trim
            ArtPgr = Konv.ObjVoStr(.txtTekPGr.Text).Trim
            If PomBroi <> 0 AndAlso decFiksnaCena <> 0 Then
                Msg.Kazi("ili-nova-cena-ili-proc")
                Return
            ElseIf PomBroi = 0 AndAlso decFiksnaCena <= 0 Then
                Msg.Kazi("vnesi-nova-cena-ili-proc")
                Return
            End If
        End With

        NovPodgrupa = False
        If ArtPgr <> "" Then
            NovPodgrupa = True
        End If
        NovGrupa = False
        If ArtGr <> "" Then
            NovGrupa = True
        End If

        With lstStavki
            For i = 1 To .BrojNaRedici
                wPodgr = ""
                PomArt = .Pole("art", i).Trim
                Dim ProveriArt As Boolean = False
                If PomArt <> "" Then
                    ProveriArt = True
                    If NovGrupa OrElse NovPodgrupa Then
                        ' When a group filter is given, the value BazaPodgrupi.ImeDaj returns
                        ' through its second argument for the article's subgroup must equal it.
                        ' When a subgroup filter is given, the subgroup code must match. With both
                        ' given, both tests must pass.
                        Dim SifPodgrupa As String = UnvMater.NajdiPodgrCisto(PomArt, fPostoi)
                        wPodgr = ""
                        If NovGrupa AndAlso SifPodgrupa <> "" Then BazaPodgrupi.ImeDaj(SifPodgrupa, wPodgr)

                        If NovGrupa AndAlso wPodgr <> ArtGr Then
                            ProveriArt = False
                        ElseIf NovPodgrupa AndAlso SifPodgrupa <> ArtPgr Then
                            ProveriArt = False
                        End If
                    End If
                End If
                If ProveriArt Then
                    If decFiksnaCena > 0 Then
                        NovaCena = decFiksnaCena
                    Else
                        NovaCena = UnvZaokr.Zaokr( _
                                  (Konv.TxtVoDec(.Pole("cena", i)) * (1 + PomBroi / 100)), _
                                  decZaokBr)
                    End If
                    .Stavi("cena", i, NovaCena.ToString)
                End If
            Next
        End With
        ' Redraws the grid from its data. The open editor of the current row is not updated here.
        lstStavki.OsveziOdLista()
    End Sub

    ''' <summary>
    ''' Opens a dialog with group, subgroup and code-range criteria and needs at least one of them.
    ''' Matching catalogue articles are appended to the grid with zero prices.
    ''' </summary>
    Private Sub cmdOdKatalog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOdKatalog.Click
        If MojCenovnik.SostObj = SostDataObj.Nedefiniran Then
            Msg.Kazi("prvo-vnesi-komintent")
            Return
        End If
        'dodadi odnosno vmetni nekolku artikli vo listata.

        Dim NorrelorPromena As New NorrelorInsCenAv("")
        Dim GrArt, PodgrArt, ArtOd, ArtDo As String
        Dim Tbl As DataTable

        With NorrelorPromena
            .ShowDialog()
            If Not .Izbra Then Return
            GrArt = Konv.ObjVoStr(.txtTekGr.Text).Trim
            PodgrArt = Konv.ObjVoStr(.txtTekPGr.Text).Trim
            ArtOd = Konv.ObjVoStr(.txtArt.Text).Trim
            ArtDo = Konv.ObjVoStr(.txtArtDo.Text).Trim
            If GrArt = "" AndAlso PodgrArt = "" AndAlso ArtOd = "" AndAlso ArtDo = "" Then
                Msg.Kazi("vnesi-barem-eden-krit")
                Return
            End If
            If DajListaArt(GrArt, PodgrArt, ArtOd, ArtDo, Tbl) Then
                DodajOdTbl(Tbl)
            End If
        End With

    End Sub
    ''' <summary>
    ''' Turns catalogue rows into price-list items. Name, unit, weight and purchase price come from
    ''' the catalogue, while prices and discounts are 0 and dates are Konv.DefDatum. An empty table
    ''' gives a zero-length array, which DodajVoGridOdCen ignores.
    ''' </summary>
    Private Sub DodajOdTbl(ByVal tblArt As DataTable)
        If tblArt Is Nothing Then Return
        If tblArt.Rows Is Nothing Then Return

        Dim nBrojek As Integer = tblArt.Rows.Count
        Dim acStavkiMi(nBrojek - 1) As BazaCenovnik.StCenovnik

        Dim r As Integer
        For r = 0 To nBrojek - 1
            Dim dr As DataRow = tblArt.Rows(r)
            Dim j As Integer = r
            With acStavkiMi(j)
                .SifArt = Konv.ObjVoStr(dr("Sifra_Art"))
                .ImeArt = Konv.ObjVoStr(dr("ImeArt"))
                .EdMera = Konv.ObjVoStr(dr("EdMera"))
                .Tezina = Konv.ObjVoDec(dr("Tezina"))
                .Cena = 0
                .Popust = 0
                .PopustGot = 0
                .SCena = 0
                .SPopust = 0
                .PocDat = Konv.DefDatum
                .KrDat = Konv.DefDatum
                .Nabavna = Konv.ObjVoDec(dr("Nabavna"))
            End With
        Next
        DodajVoGridOdCen(acStavkiMi)
    End Sub

    ''' <summary>
    ''' Runs the stored procedure sp_Katart_Pregled on the shared connection, passing only the
    ''' criteria that are filled in. It fills a new DataTable into tblArt. Any exception shows its
    ''' message and returns False, and the caller then adds nothing.
    ''' </summary>
    Private Function DajListaArt(ByVal wGrupa As String, ByVal wPodgrupa As String, ByVal wSifArtOd As String, ByVal wSifArtDo As String, ByRef tblArt As DataTable) As Boolean
        Dim cmArt As New Data.SqlClient.SqlCommand
        Dim Ad As SqlDataAdapter
        Try


            With cmArt
                .Connection = modPrv.cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Katart_Pregled"
                .Parameters.Clear()
                If wSifArtOd <> "" Then
                    .Parameters.Add(New SqlParameter("@Od", wSifArtOd))
                End If
                If wSifArtDo <> "" Then
                    .Parameters.Add(New SqlParameter("@Do", wSifArtDo))
                End If
                If wPodgrupa <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Podg", wPodgrupa))
                End If
                If wGrupa <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Gr", wGrupa))
                End If
                Ad = New SqlDataAdapter
                tblArt = New DataTable
                Ad.SelectCommand = cmArt
                ' SqlDataAdapter.Fill opens a closed connection itself and closes it again
                ' afterwards.
                Ad.Fill(tblArt)
            End With

        Catch x As Exception
            MsgBox(x.Message)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Asks SrvMonitResUse to reserve a resource. When it is reported as taken, the action is
    ''' cancelled with Ponisti_Akc and False is returned. Otherwise the reservation is marked "D"
    ''' with the returned resource name in bZafatiRes.
    ''' </summary>
    Private Function ZafatiRes() As Boolean
        Application.DoEvents()
        Dim KojStar As String = ""
        Dim KoePromena As Date
        Dim Resurs As String = ""
        Dim ZameniStaraVerzija As SrvMonitResUse.ZafatenResurs _
            = SrvMonitResUse.Proveri_I_Zafati_Resurs(Resurs, KojStar, KoePromena)
        If ZameniStaraVerzija = SrvMonitResUse.ZafatenResurs.Zafaten Then
            If SrvMonitResUse.Prasaj_Natamu(KojStar, KoePromena) Then
            End If
            Ponisti_Akc()
            Return False
        Else
            bZafatiRes.Zafaten = "D"
            bZafatiRes.Resurs = Resurs
            Return True
        End If


    End Function

    ''' <summary>
    ''' Returns the index of the first history entry whose trimmed code equals the trimmed argument,
    ''' or -1. A Nothing or zero-length CenovnikH also gives -1, because UBound is -1 and the loop
    ''' does not run.
    ''' </summary>
    Private Function DaliPostoiIstorija(ByVal wSifra_Art As String) As Integer
        'vrati -1 ako ne postoi
        Dim i As Integer
        Dim upperlim As Integer = 0
        If Me.CenovnikH IsNot Nothing Then
            upperlim = UBound(CenovnikH)
            For i = 0 To upperlim
                If wSifra_Art.Trim = Me.CenovnikH(i).SifArt.Trim Then
                    Return i
                End If
            Next
        End If
        Return -1
    End Function
End Class
