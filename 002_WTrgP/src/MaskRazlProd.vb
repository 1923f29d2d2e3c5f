''' <summary>
''' Edits one price-difference document held in MojFinRazl: a header (org unit, number, date,
''' with-tax flag) plus a grid of article rows. When the object raises DodeliOdObj, the header
''' controls and the grid are filled from it; on save, DrugoProveriAkc rebuilds the item array from
''' the grid and writes it back to the object. The CistoFinRazl flag fixes the mode. "D" shows only
''' the entry/exit value columns and rejects documents with quantities. "N" shows quantity, old
''' price and new price, computes the entry value from them, and offers a button that loads stock
''' from a stored procedure. While an article row is being edited, hidden columns carry the tariff,
''' base percent, stock and current price, which are looked up per article and shown under the grid.
''' </summary>
Public Class MaskRazlProd
    Inherits MaskOpst

    ''' <summary>
    ''' Form size handed to OpstiPodatociForma in NacrtajEkran, height first and width last.
    ''' </summary>
    Private Const SirinaForma As Integer = 780  '664
    Private Const VisinaForma As Integer = 610  '370
    ''' <summary>
    ''' Number of decimals PrikSumi rounds the entry and exit totals to.
    ''' </summary>
    Private bZaokrSumaDok As Integer = 2
    ''' <summary>
    ''' Format strings used with ToString when grid cells are filled. The three per-field formats
    ''' are passed to PostaviFormat in PostaviNumParam, and bSumaFormat comes from NajdiFormat
    ''' there.
    ''' </summary>
    Private bSumaFormat, bIznosFormat, bCenaFormat, bKolicFormat As String
    Private resMat As ResN = ResNasi.ResMatDaj
    ''' <summary>
    ''' True while focus is in one of the grid editors and false in the header fields (see
    ''' Pole_Enter/Pole_Enter1). It decides whether F4/F7 act and whether MozePreviewNavig allows
    ''' preview navigation.
    ''' </summary>
    Private bGridAktiven As Boolean = False

    ''' <summary>
    ''' Shared error provider given to txtSifOE and txtVrednSoDanok; its container is set to this
    ''' form in NacrtajEkran.
    ''' </summary>
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblSifOE As New System.Windows.Forms.Label
    Private lblImeOrg As New System.Windows.Forms.Label
    Private lblBrDok As New System.Windows.Forms.Label
    Private lblDatum_Dok As New System.Windows.Forms.Label
    ''' <summary>
    ''' Org-unit code box; the looked-up name is written into lblImeOrg.
    ''' </summary>
    Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv)
    Private WithEvents txtBrDok As New NumTextBox(True)
    Private WithEvents txtDatum_Dok As New DatumTextBox

    Private grboxOsn As New System.Windows.Forms.GroupBox

    Private txtImeArt As New OpstTextBox
    ''' <summary>
    ''' Article code editor for the sifart column; the looked-up name goes into txtImeArt.
    ''' </summary>
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    Private WithEvents txtEdMera As New OpstTextBox
    Private WithEvents txtVlez As New NumTextBox
    Private WithEvents txtIzlez As New NumTextBox
    ''' <summary>
    ''' txtSifTar through txtPloviTekCena edit zero-width columns (ptar, posn, zaliha, tekcena) and
    ''' are filled by NajdiDodPolinja rather than by the user.
    ''' </summary>
    Private WithEvents txtSifTar As New OpstTextBox
    Private WithEvents txtPOsn As New NumTextBox
    Private WithEvents txtKolic As New NumTextBox
    Private WithEvents txtStaraCena As New NumTextBox
    Private WithEvents txtNovaCena As New NumTextBox
    Private WithEvents txtPloviTekSost As New OpstTextBox
    Private WithEvents txtPloviTekCena As New OpstTextBox

    Private grboxDodStavki As New System.Windows.Forms.GroupBox
    Private lblSifTar As New System.Windows.Forms.Label
    Private lblImeTar As New System.Windows.Forms.Label
    ''' <summary>
    ''' Tariff box in the info group under the grid, showing the ptar value of the current row.
    ''' </summary>
    Private WithEvents txtDSifTar As New TugaSifra("Tarifi", 3, lblImeTar, Nothing)
    Private WithEvents lblDDvProc As New System.Windows.Forms.Label
    Private WithEvents lblDPOsn As New System.Windows.Forms.Label
    Private WithEvents txtVrednSoDanok As New StrTextBox(1, "DN", False, GreskaProv)
    Private lblVrednSoDanok As New System.Windows.Forms.Label
    Private lblDod_VrednSoDanok As New System.Windows.Forms.Label

    Private lblpTekSost As New System.Windows.Forms.Label
    Private lblTekSost As New System.Windows.Forms.Label
    Private lblpTekCena As New System.Windows.Forms.Label
    Private lblTekCena As New System.Windows.Forms.Label
    Private lblpZbirVlez As New System.Windows.Forms.Label
    Private lblZbirVlez As New System.Windows.Forms.Label
    Private lblpZbirIzlez As New System.Windows.Forms.Label
    Private lblZbirIzlez As New System.Windows.Forms.Label

    ''' <summary>
    ''' Working item array, rebuilt from the object in DodeliMatStavki and from the grid in
    ''' ProveriStavki before it is assigned to FinRazlikiStav.
    ''' </summary>
    Private MatStavki() As BazaRazlProd.RazlProdStavki
    Private pnlStavki As New System.Windows.Forms.Panel
    Private WithEvents btnPrevzemi As New System.Windows.Forms.Button

    ''' <summary>
    ''' Items supplied from outside through PriemniStavki; they replace the object's items only when
    ''' the object is a newly defined document.
    ''' </summary>
    Private bPriemniStavki() As BazaRazlProd.RazlProdStavki
    ''' <summary>
    ''' Mode flag: "D" for the value-only layout, "N" for the quantity and price layout with the
    ''' load button.
    ''' </summary>
    Private bCistoFinRazl As String

    ''' <summary>
    ''' Table and adapter that receive the stored-procedure result in btnPrevzemi_Click; the table
    ''' is cleared before every fill.
    ''' </summary>
    Private tabela As New DataTable
    Private adapter As New SqlClient.SqlDataAdapter

    Private WithEvents lstStavki As NasLstEd

    Public WithEvents MojFinRazl As BazaRazlProd

    ''' <summary>
    ''' The mode flag is stored here and is read later by NacrtajEkran, OtvoriLista and ProvPodTip.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaRazlProd, ByVal AktMoznost As String, ByVal CistoFinRazl As String)
        MyBase.New(LokObj, True, AktMoznost)
        InitializeComponent()

        MojFinRazl = LokObj
        bCistoFinRazl = CistoFinRazl


    End Sub

    ''' <summary>
    ''' Write-only; the array is only stored here and is applied in MojFinRazl_DodeliOdObj.
    ''' </summary>
    Public WriteOnly Property PriemniStavki() As BazaRazlProd.RazlProdStavki()
        Set(ByVal Value As BazaRazlProd.RazlProdStavki())
            bPriemniStavki = Value
        End Set
    End Property

    ''' <summary>
    ''' Presets the org-unit code shown in the header box.
    ''' </summary>
    Public WriteOnly Property OrgEdZadaj() As String
        Set(ByVal Value As String)
            txtSifOE.Text = Value
        End Set
    End Property
#Region "Izgled"
    ''' <summary>
    ''' Builds the header group, then the grid panel. The number formats are set after the grid
    ''' editors exist. The org-unit and number boxes are marked as parts of the document key.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim ToolTipZaFin As New System.Windows.Forms.ToolTip
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-fin_razl", VisinaForma, _
            TekProm.fontTekNum, 9, SirinaForma)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPoleOpis("m-SifOE", 3, lblSifOE, txtSifOE, lblImeOrg, 30)
        DodPole("m-brdok", 6, lblBrDok, txtBrDok)
        NadoluTekMe(0.1)
        DodPole("mp-Datum_dok", 8, lblDatum_Dok, txtDatum_Dok)
        DodPoleDesno("mp-So_danok", 2, lblVrednSoDanok, txtVrednSoDanok, lblDod_VrednSoDanok, "m-dod-dane")
        NadoluTekMe(0.1)
        ' The load button belongs only to the quantity mode. In "D" mode it stays hidden even
        ' though DrugoLoad adds it to the form.
        If bCistoFinRazl = "N" Then
            btnPrevzemi.Visible = True
            Me.Controls.Add(btnPrevzemi)
        Else
            btnPrevzemi.Visible = False
        End If
        ZavrsiGroup(600)
        txtSifOE.DelOdKluc = True
        txtBrDok.DelOdKluc = True
        OtvoriLista(pnlStavki)
        Me.Controls.Add(pnlStavki)
        PostaviNumParam()
        txtDatum_Dok.ForsEnabled = True

    End Sub

    ''' <summary>
    ''' Creates the item grid, binds an editor control to each column, and places grid, editors and
    ''' info group on the given panel.
    ''' </summary>
    Private Sub OtvoriLista(ByVal VoPanel As Panel)

        Dim VisinaRed As Integer = 12
        Dim FontPozic, FontTabela, FontPoleNum As System.Drawing.Font


        FontPozic = New System.Drawing.Font(TekProm.fontTek, VisinaRed)
        FontTabela = New System.Drawing.Font(TekProm.fontTek, VisinaRed)
        FontPoleNum = New System.Drawing.Font(TekProm.fontTekNum, VisinaRed)


        txtSifArt.VoForma = Me
        txtSifArt.Font = FontPoleNum
        txtImeArt.Font = FontTabela
        txtEdMera.Font = FontTabela
        txtVlez.Font = FontPoleNum
        txtIzlez.Font = FontPoleNum
        txtKolic.Font = FontPoleNum
        txtStaraCena.Font = FontPoleNum
        txtNovaCena.Font = FontPoleNum
        ' With Latin article names the name column uses the numeric font instead of the table
        ' font.
        If TekParam.P_KirLatImeArt = "L" Then
            txtImeArt.Font = New Font(TekProm.fontTekNum, txtImeArt.Font.Size)
        End If
        lstStavki = New NasLstEd(resTek.GetStrRob("meni-art"), 0, 0, 770, 290, _
        Nothing, True, FontPozic, FontTabela)
        lstStavki.MozeBrisenjeRed = True
        Dim wlstStavki As NasLstEd = lstStavki
        With wlstStavki
            .PocniCrtanje()

            .SpecFontKoloni = True

            ' Leaving the article-code cell runs txtSifArt_Izlez, which refreshes the hidden
            ' columns and warns about duplicates.
            .DodajKolona("sifart", resMat.GetStrRob("mt-sifra_art"), txtSifArt, 70, False, _
                AddressOf txtSifArt_Izlez)
            .DodajKolona("imeart", resMat.GetStrRob("mt-imeart"), txtImeArt, 310, True, Nothing)
            .DodajKolona("edmera", resMat.GetStrRob("mt-edmera"), txtEdMera, 60, True, Nothing)
            Dim WVlezIzlez, WKolic As Integer
            Dim FalsBezKolic As Boolean
            Dim TrueBezKolic As Boolean
            ' The mode swaps the column sets. "D" gives vlez/izlez a width of 110 and zero width
            ' to quantity and both prices. "N" does the reverse with 85. The boolean passed with
            ' each set is flipped with its width.
            If bCistoFinRazl = "D" Then
                WVlezIzlez = 110
                WKolic = 0
                TrueBezKolic = False
                FalsBezKolic = True
            Else
                WVlezIzlez = 0
                WKolic = 85
                TrueBezKolic = True
                FalsBezKolic = False
            End If
            .DodajKolona("kolic", resMat.GetStrRob("mt-kolic"), txtKolic, WKolic, FalsBezKolic, Nothing)
            .DodajKolona("staracena", resMat.GetStrRob("mt-staracena"), txtStaraCena, WKolic, FalsBezKolic, Nothing)
            .DodajKolona("novacena", resMat.GetStrRob("mt-novacena"), txtNovaCena, WKolic, FalsBezKolic, Nothing)
            .DodajKolona("vlez", resMat.GetStrRob("mt-vlez"), txtVlez, WVlezIzlez, TrueBezKolic, Nothing)
            .DodajKolona("izlez", resMat.GetStrRob("mt-izlez"), txtIzlez, WVlezIzlez, TrueBezKolic, Nothing)
            'povtoruvam go poleto realno
            .DodajKolona("ptar", "", txtSifTar, 0, True, Nothing)
            ' posn, zaliha and tekcena are zero-width columns like ptar, holding the lookup
            ' results for each row.
            .DodajKolona("posn", "", txtPOsn, 0, True, Nothing)
            .DodajKolona("zaliha", "", txtPloviTekSost, 0, True, Nothing)
            .DodajKolona("tekcena", "", txtPloviTekCena, 0, True, Nothing)

            ' A blank trailing row gives the user a place to type a new item.
            .DodajRedica()

            .ZavrsiCrtanje()
            ' OdiVoNovRed is called back by the grid when it moves to another row.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            ' Focus and key handlers are attached only after the grid and its editors exist.
            DodajHandleriGlavni()

            .Pocni()
        End With

        ' Editors are added to the same panel as the grid so they can sit over its cells.
        VoPanel.Controls.AddRange(New Control() {lstStavki, txtSifArt, txtImeArt, txtEdMera, _
            txtVlez, txtIzlez, txtKolic, _
            txtStaraCena, txtNovaCena, _
            txtSifTar, txtPOsn})
        NacrtajDodStavki(VoPanel)
        ' Puts the panel under the header group; the info group sits 305 pixels below the grid
        ' top, past the 290-pixel grid.
        VoPanel.Location = New System.Drawing.Point(0, 141)
        VoPanel.Size = New Size(890, 375)

    End Sub

    ''' <summary>
    ''' Amount fields get 2,2 with a ceiling of 99999999, prices 2,4 with 100000000, and quantity 0
    ''' with TekParam.KDec decimals.
    ''' </summary>
    Private Sub PostaviNumParam()
        Dim txtg As New NumTextBox
        txtVlez.PostaviFormat(2, 2, 99999999, bIznosFormat)
        txtIzlez.PostaviFormat(2, 2, 99999999, bIznosFormat)
        txtStaraCena.PostaviFormat(2, 4, 100000000, bCenaFormat)
        txtNovaCena.PostaviFormat(2, 4, 100000000, bCenaFormat)

        txtKolic.PostaviFormat(0, TekParam.KDec, 9999999, bKolicFormat)

        bSumaFormat = txtg.NajdiFormat(2, 2)
    End Sub

    ''' <summary>
    ''' Lays out the info group under the grid: tariff, base percent, current stock and price on the
    ''' first line, entry and exit totals on the second.
    ''' </summary>
    Private Sub NacrtajDodStavki(ByVal VoPanel As Panel)
        Dim FontDopolnitelni As New System.Drawing.Font(TekProm.fontTek, 10)
        Dim FontDopolnNum As New System.Drawing.Font(TekProm.fontTekNum, 9)
        With grboxDodStavki
            .Location = New System.Drawing.Point(17, lstStavki.Top + 305)
            .Size = New System.Drawing.Size(600, 65)
        End With
        With lblSifTar
            .Text = resTek.GetStrRob("tarifa")

            .Location = New System.Drawing.Point(6, 13)
            .AutoSize = True
            .Font = FontDopolnNum
        End With
        With txtDSifTar
            .Location = New System.Drawing.Point(54, 12)
            .Size = New Size(30, 18)
        End With
        With lblDDvProc
            .Text = resTek.GetStrRob("m-ProcOsn")
            .Location = New Point(160, 13)
            .Size = New Size(55, 18)
            .Font = FontDopolnNum
        End With
        With lblDPOsn
            .Location = New Point(220, 13)
            .Size = New Size(30, 17)
            .BorderStyle = BorderStyle.FixedSingle
            .Font = FontDopolnNum
        End With
        With lblpTekSost
            .Text = resMat.GetStrRob("md-teksost")
            .Location = New Point(297, 13)
            .AutoSize = True
            .Font = FontDopolnNum
        End With
        With lblTekSost
            .Location = New Point(350, 12)
            .Size = New Size(80, 17)
            .BorderStyle = BorderStyle.FixedSingle
            .Font = FontDopolnNum
        End With
        With lblpTekCena
            .Text = resMat.GetStrRob("md-tekcena")
            .Location = New System.Drawing.Point(455, 13)
            .AutoSize = True
            .Font = FontDopolnNum
        End With
        With lblTekCena
            .Location = New System.Drawing.Point(500, 12)
            .Size = New Size(70, 18)
            .BorderStyle = BorderStyle.FixedSingle
            .Font = FontDopolnNum
        End With
        With lblpZbirVlez
            .Text = resTek.GetStrRob("p-vlez")
            .Location = New Point(160, 39)
            .Size = New Size(55, 18)
            .Font = FontDopolnNum
        End With
        With lblZbirVlez
            .Location = New Point(220, 38)
            .Size = New Size(70, 17)
            .BorderStyle = BorderStyle.FixedSingle
            .Font = FontDopolnNum
        End With
        With lblpZbirIzlez
            .Text = resTek.GetStrRob("p-izlez")
            .Location = New Point(297, 39)
            .AutoSize = True
            .Font = FontDopolnNum
        End With
        With lblZbirIzlez

            .Location = New System.Drawing.Point(350, 38)
            .Size = New Size(90, 18)
            .BorderStyle = BorderStyle.FixedSingle
            .Font = FontDopolnNum
        End With

        grboxDodStavki.Controls.AddRange(New Control() {lblSifTar, txtDSifTar, _
            lblDDvProc, lblDPOsn, lblpZbirVlez, lblZbirVlez, _
            lblpZbirIzlez, lblZbirIzlez, _
            lblpTekSost, lblTekSost, lblpTekCena, lblTekCena})

        VoPanel.Controls.AddRange(New Control() {grboxDodStavki})

    End Sub

    ''' <summary>
    ''' Copies the current row's hidden columns into the info labels. It must run after
    ''' NajdiDodPolinja so the labels show the fresh lookup.
    ''' </summary>
    Private Sub PrikDodPolinja()
        Dim li As NasLstEd
        li = lstStavki
        txtDSifTar.Text = li.Pole("ptar")
        lblDPOsn.Text = li.Pole("posn")
        lblTekSost.Text = li.Pole("zaliha")
        lblTekCena.Text = li.Pole("tekcena")

        li = Nothing
    End Sub

    ''' <summary>
    ''' Header fields clear bGridAktiven on focus and grid editors set it. Escape in any grid editor
    ''' or the tariff box leaves the grid.
    ''' </summary>
    Private Sub DodajHandleriGlavni()
        AddHandler txtSifOE.Enter, AddressOf Pole_Enter
        AddHandler txtBrDok.Enter, AddressOf Pole_Enter
        AddHandler txtDatum_Dok.Enter, AddressOf Pole_Enter
        AddHandler txtSifArt.Enter, AddressOf Pole_Enter1
        AddHandler txtImeArt.Enter, AddressOf Pole_Enter1
        AddHandler txtEdMera.Enter, AddressOf Pole_Enter1
        AddHandler txtVlez.Enter, AddressOf Pole_Enter1
        AddHandler txtIzlez.Enter, AddressOf Pole_Enter1
        AddHandler txtKolic.Enter, AddressOf Pole_Enter1
        AddHandler txtStaraCena.Enter, AddressOf Pole_Enter1
        AddHandler txtNovaCena.Enter, AddressOf Pole_Enter1


        AddHandler txtSifArt.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtImeArt.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtEdMera.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtVlez.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtIzlez.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtKolic.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtStaraCena.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtNovaCena.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtDSifTar.KeyDown, AddressOf Pole_KeyDown
    End Sub

    Private Sub Pole_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Navigation and overview buttons are always off; preview navigation is allowed only outside
    ''' the grid.
    ''' </summary>
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function


#End Region
    ''' <summary>
    ''' Warns when a row has both an entry and an exit value, but returns True on both paths, so
    ''' moving between rows is never blocked. The blocking check is in ProveriStavki.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Dim WVlez, WIzlez As Decimal
        WVlez = Konv.TxtVoDec(txtVlez.Text)
        WIzlez = Konv.TxtVoDec(txtIzlez.Text)
        If WVlez <> 0 AndAlso WIzlez <> 0 Then
            MsgBox("Ne moze istovremeno da se knizi na VLEZ i IZLEZ")
            Return True
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Fetches price, tariff, base percent, unit and stock for the article in the header org unit.
    ''' The tariff and base are overwritten only when the article changed or the row has no tariff
    ''' yet, so a tariff already on the row is kept. Stock, current price and unit are refreshed on
    ''' every successful lookup.
    ''' </summary>
    Private Sub NajdiDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean)
        Dim WCena As Decimal
        Dim StrTar, WEdMera As String
        Dim DecPOsn, WPloviTekSost As Decimal
        Dim WImeParam, WOpis As String


        wSifArt = wSifArt.Trim
        ' An empty code leaves the row untouched, and so does a failed lookup.
        If wSifArt = "" Then Exit Sub
        'Proni me ja cenata na aktuelniot artikal 
        'i do prvata tarifa sto ja ima vo cenovnik, 
        'Poslednata tarifa sto se ima za artikalot moze i da se smeni prekz Forma 

        If UnvMater.NajdiCeniITar(txtSifOE.Text, wSifArt, WCena, StrTar, DecPOsn, WImeParam, WEdMera, WOpis, _
             WPloviTekSost, "", 0) Then

            If DrugArtiklPaZatoaForsiraj OrElse lstStavki.Pole("ptar").Trim = "" Then
                txtSifTar.Text = StrTar : txtPOsn.Text = DecPOsn.ToString
                lstStavki.Stavi("ptar", Me.txtSifTar.Text)
                lstStavki.Stavi("posn", Me.txtPOsn.Text)
            End If

            ' Stock and current price are stored as formatted text in hidden columns and read back
            ' as text by PrikDodPolinja.
            lstStavki.Stavi("zaliha", WPloviTekSost.ToString(bKolicFormat))
            lstStavki.Stavi("tekcena", WCena.ToString(bCenaFormat))

            lstStavki.Stavi("edmera", WEdMera)
            txtEdMera.Text = WEdMera
        End If

    End Sub

#Region "Load"
    ''' <summary>
    ''' Defaults the with-tax flag to "D", starts focus on the org unit, and places the load button
    ''' 20 pixels right of the header group.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        txtVrednSoDanok.Text = "D"
        Me.ActiveControl = txtSifOE
        txtSifArt.MozeReadOnly = False

        With btnPrevzemi
            .Location = New Point(grboxOsn.Left + grboxOsn.Width + 20, grboxOsn.Top + 10)
            .Size = New Size(120, 33)
            .Text = resTek.GetStrRob("m-prevzzal")
            .TabStop = False
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        Me.Controls.Add(btnPrevzemi)
    End Sub

    ''' <summary>
    ''' Resets the object and then refills the controls through the same routine that handles
    ''' DodeliOdObj.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojFinRazl.Odnovo()
        MojFinRazl_DodeliOdObj()
        If txtSifOE.Visible And txtSifOE.Enabled Then Me.ActiveControl = txtSifOE

    End Sub

#End Region


    ''' <summary>
    ''' Copies the header from the object and injects externally supplied items only for a new
    ''' document, before the grid is filled. A posted document (Broj_nal not zero) or one whose
    ''' items do not fit the mode is cancelled through Ponisti_Akc.
    ''' </summary>
    Private Sub MojFinRazl_DodeliOdObj() Handles MojFinRazl.DodeliOdObj

        With MojFinRazl
            txtSifOE.Text = .Sifra_oe
            txtBrDok.Text = .Broj_dok
            txtDatum_Dok.Value = .Datum_dok
            txtVrednSoDanok.Text = .VrednSoDanok

            If MojFinRazl.SostObj = SostDataObj.DefiniranNov AndAlso bPriemniStavki IsNot Nothing Then
                .FinRazlikiStav = bPriemniStavki
            End If
        End With
        DodeliMatStavki()

        If MojFinRazl.Broj_nal <> 0 Then
            MsgBox("Proknizen dokument--ne moze da se menuva")
            Ponisti_Akc()
        End If
        If Not ProvPodTip() Then Ponisti_Akc()

    End Sub


    ''' <summary>
    ''' LBound here holds the upper index of the object's items, so an empty array gives -1: nothing
    ''' is copied and the grid ends with only the blank row. Rows with an empty article code are
    ''' skipped. Each row gets 12 cells in column order, with stock and current price left empty.
    ''' </summary>
    Private Sub DodeliMatStavki()
        Dim i, LBound As Integer
        With MojFinRazl
            LBound = UBound(.FinRazlikiStav)
            ReDim MatStavki(LBound)
            Array.Copy(.FinRazlikiStav, MatStavki, LBound + 1)

        End With
        Dim wLstStavki As NasLstEd
        wLstStavki = lstStavki
        wLstStavki.PocniCrtanje()
        wLstStavki.BrisiLista()
        For i = 0 To LBound
            If MatStavki(i).StSifra_Art <> "" Then
                Dim lRed(11) As String
                lRed(0) = MatStavki(i).StSifra_Art
                lRed(1) = MatStavki(i).StImeArt
                lRed(2) = MatStavki(i).StEdMera
                lRed(3) = MatStavki(i).StKolic.ToString(bKolicFormat)
                lRed(4) = MatStavki(i).StStaraCena.ToString(bCenaFormat)
                lRed(5) = MatStavki(i).StNovaCena.ToString(bCenaFormat)
                lRed(6) = MatStavki(i).StVlez.ToString(bIznosFormat)
                lRed(7) = MatStavki(i).StIzlez.ToString(bIznosFormat)
                lRed(8) = MatStavki(i).StPTar
                lRed(9) = MatStavki(i).StPOsn.ToString : lRed(10) = "" : lRed(11) = ""
                wLstStavki.DodajRedica(lRed)
            End If

        Next
        wLstStavki.DodajRedica()
        wLstStavki.ZavrsiCrtanjeBezFokus()
        wLstStavki.PocniBezFokus()

    End Sub

    ''' <summary>
    ''' Save validation is entirely the grid-to-object transfer in ProveriStavki.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim vali As Boolean
        vali = ProveriStavki()
        Return vali
    End Function


    ''' <summary>
    ''' Grid rows are 1-based, hence i + 1. The array gets one spare slot and is trimmed to the kept
    ''' count at the end, so an all-empty grid yields an empty array. Rows without a code, or with
    ''' entry, exit and quantity all zero, are dropped.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim BrStavki As Integer = lstStavki.BrojNaRedici
        Dim i, Wcnt As Integer
        Dim WKolic, WVlez, WIzlez As Decimal
        Dim WSifArt As String
        ReDim MatStavki(-1)


        If BrStavki > 0 Then
            ReDim MatStavki(BrStavki)
            Wcnt = -1 : Dim lLI As NasLstEd = lstStavki
            For i = 0 To BrStavki - 1
                WSifArt = lLI.Pole("sifart", i + 1).Trim
                WVlez = Konv.TxtVoDec(lLI.Pole("vlez", i + 1))
                WIzlez = Konv.TxtVoDec(lLI.Pole("izlez", i + 1))
                WKolic = Konv.TxtVoDec(lLI.Pole("kolic", i + 1))

                ' A single row with both an entry and an exit value rejects the whole save before
                ' anything is assigned to the object.
                If WVlez <> 0 AndAlso WIzlez <> 0 Then
                    MsgBox("Ne moze istovremeno da se knizi na VLEZ i IZLEZ")
                    Return False
                End If

                If WSifArt <> "" Then
                    'ne treba dali se primeni vo zatvorena.
                    If WVlez <> 0 OrElse WIzlez <> 0 OrElse WKolic <> 0 Then
                        Wcnt += 1
                        MatStavki(Wcnt).StSifra_Art = WSifArt
                        MatStavki(Wcnt).StVlez = WVlez
                        MatStavki(Wcnt).StIzlez = WIzlez
                        MatStavki(Wcnt).StPTar = lLI.Pole("ptar", i + 1)
                        MatStavki(Wcnt).StPOsn = Konv.TxtVoDec(lLI.Pole("posn", i + 1))
                        MatStavki(Wcnt).StKolic = WKolic
                        MatStavki(Wcnt).StStaraCena = Konv.TxtVoDec(lLI.Pole("staracena", i + 1))
                        MatStavki(Wcnt).StNovaCena = Konv.TxtVoDec(lLI.Pole("novacena", i + 1))
                        ' With a quantity, the entry value is derived and the exit value is
                        ' cleared. For example, quantity 10, old price 5.00 and new price 5.25
                        ' give Round(10 × 0.25, 2) = 2.50 as entry and 0 as exit.
                        If MatStavki(Wcnt).StKolic <> 0 Then
                            MatStavki(Wcnt).StVlez = Math.Round(MatStavki(Wcnt).StKolic * (MatStavki(Wcnt).StNovaCena - MatStavki(Wcnt).StStaraCena), 2)
                            MatStavki(Wcnt).StIzlez = 0
                        End If


                    End If

                End If
            Next
            ReDim Preserve MatStavki(Wcnt)
        End If
        ' Only the filtered array reaches the object, and the totals are recomputed from the grid.
        MojFinRazl.FinRazlikiStav = MatStavki
        PrikSumi()
        Return True
    End Function

    ''' <summary>
    ''' After an org-unit change the number is blanked, so entering the number box fetches a new one
    ''' in txtBrdok_Enter.
    ''' </summary>
    Private Sub txtSifOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOE.Validated
        MojFinRazl.Sifra_oe = txtSifOE.Text
        txtBrDok.Text = ""
        MojFinRazl.Broj_dok = "" 'za da se napravi generiranje na sl. broj 
    End Sub

    ''' <summary>
    ''' The number is read back from the object, so the box shows whatever value the object keeps.
    ''' </summary>
    Private Sub txtBrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Validated
        MojFinRazl.Broj_dok = txtBrDok.Text
        txtBrDok.Text = MojFinRazl.Broj_dok
    End Sub
    Private Sub txtDatum_Dok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_Dok.Validated
        MojFinRazl.Datum_dok = txtDatum_Dok.Value
    End Sub

    ''' <summary>
    ''' Escape returns the grid to the article-code cell and moves focus to the date field in the
    ''' header.
    ''' </summary>
    Private Sub Pole_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyValue = Keys.Escape Then
            lstStavki.VratiSeVoKelija("sifart")
            Me.ActiveControl = txtDatum_Dok
        End If
    End Sub

    ''' <summary>
    ''' Menu keys for the left-side menu of this form.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return ({"a-kartart", "a-tekzal", "a-pregl_finrazl", "a-upr_kart", "a-anal_finrazl"})
    End Function


    ''' <summary>
    ''' A next number is fetched only when the box holds no number of 1 or more and an org unit is
    ''' filled in.
    ''' </summary>
    Private Sub txtBrdok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Enter
        If Konv.TxtVoInt(txtBrDok.Text) >= 1 Then Exit Sub
        If txtSifOE.Text = "" Then Exit Sub
        txtBrDok.Text = MojFinRazl.SledenBroj(cn)
    End Sub

    ''' <summary>
    ''' Passes ImaPromena as the force flag, so a changed article replaces the row's tariff. The
    ''' duplicate scan starts at row 1 and skips the current row. The check only warns, and True is
    ''' returned either way.
    ''' </summary>
    Private Function txtSifArt_Izlez() As Boolean
        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena)
        PrikDodPolinja()
        Dim WKadeDupl As Integer
        If ProvIstiArt(txtSifArt.Text.Trim, lstStavki.TekovnaRedica, WKadeDupl, 1) Then
            MsgBox("Artiklot go ima na poveke stavki: " & txtSifArt.Text & ": Linija " & WKadeDupl.ToString)
        End If
        Return True  'ne sakam da se vrakja kontrola 
    End Function

    ''' <summary>
    ''' Compares the untrimmed cell text with the given code and returns the first other row that
    ''' matches through KadeDupla. For example, with the code in rows 2 and 5 and the current row 5,
    ''' it returns True with KadeDupla = 2.
    ''' </summary>
    Private Function ProvIstiArt(ByVal wSifArt As String, ByVal NaKojaRedica As Integer, _
         ByRef KadeDupla As Integer, ByVal PocniOdRedica As Integer) As Boolean
        'proveruva dali ima dvapati ist artikal vo listata od DaArtikal do DoArtikal
        Dim i As Integer
        Dim WSif As String
        If wSifArt = "" Then Return False

        With lstStavki
            For i = PocniOdRedica To .BrojNaRedici
                WSif = .Pole("sifart", i)
                If WSif = wSifArt AndAlso i <> NaKojaRedica Then KadeDupla = i : Return True
            Next i
        End With
        Return False
    End Function

    ''' <summary>
    ''' Raised by the code box when it has an interim value; it refreshes the lookup fields without
    ''' the duplicate check.
    ''' </summary>
    Private Sub txtSifArt_ImamVrednost() Handles txtSifArt.ImamPrivrVrednost
        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena)
        PrikDodPolinja()
    End Sub

    ''' <summary>
    ''' On entering a row the lookup runs unforced, so a tariff already on that row survives, and
    ''' the totals are refreshed.
    ''' </summary>
    Private Sub lstStavki_VoNovaRedica(ByVal kojaredica As Integer) Handles lstStavki.VoNovaRedica
        NajdiDodPolinja(lstStavki.Pole("sifart"), False)
        PrikDodPolinja()
        PrikSumi()
    End Sub

    ''' <summary>
    ''' Sums the entry and exit cells of every grid row, then rounds each total to bZaokrSumaDok
    ''' decimals.
    ''' </summary>
    Private Sub PrikSumi()
        Dim BrRed, i As Integer
        Dim WIzlez, WVlez As Decimal
        Dim WZIzlez, WZVlez As Decimal
        WZVlez = 0 : WZIzlez = 0

        BrRed = lstStavki.BrojNaRedici
        For i = 1 To BrRed
            IznosRed(i, WVlez, WIzlez)
            WZVlez += WVlez : WZIzlez += WIzlez
        Next
        WZVlez = Math.Round(WZVlez, bZaokrSumaDok)
        WZIzlez = Math.Round(WZIzlez, bZaokrSumaDok)
        lblZbirVlez.Text = WZVlez.ToString
        lblZbirIzlez.Text = WZIzlez.ToString
    End Sub

    ''' <summary>
    ''' Reads one row's entry and exit cell text as decimals through the ByRef parameters.
    ''' </summary>
    Private Sub IznosRed(ByVal KojRed As Integer, ByRef wVlez As Decimal, ByRef wIzlez As Decimal)
        wVlez = Konv.TxtVoDec(lstStavki.Pole("vlez", KojRed))
        wIzlez = Konv.TxtVoDec(lstStavki.Pole("izlez", KojRed))

    End Sub
    ''' <summary>
    ''' Izbor.Opcii asks for the number of copies, starting from 1, and cancelling it skips
    ''' printing. An ArithmeticException retries the print once, and an exception from that retry is
    ''' not caught here. Any other error is shown in a message box.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        Dim WVo As Integer = 1
        If WVo <= 0 Then Exit Sub  '0 ili negativno ne prasuvam
        If Not (Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", WVo)) Then Exit Sub
        Application.DoEvents()
        Try
            IzvFin.PreglRazlProd("P", MojFinRazl.Sifra_oe, MojFinRazl.Broj_dok)
        Catch ex As ArithmeticException
            IzvFin.PreglRazlProd("P", MojFinRazl.Sifra_oe, MojFinRazl.Broj_dok)

        Catch Ex As Exception
            MsgBox(Ex.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Greska pri pecatenje-izlez")
        End Try
    End Sub

    ''' <summary>
    ''' Attached to the form's own KeyDown. F4 without Alt opens the article card and F7 shows stock
    ''' in all org units, both only while the grid is active. Either key is marked handled even when
    ''' the grid is not active.
    ''' </summary>
    Private Sub lstStavki_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F4 AndAlso Not e.Alt Then
            'Ako e aktuelen grid prikazi kartica 
            If bGridAktiven Then PrikKartica(sender, Nothing)
            e.Handled = True
        ElseIf e.KeyCode = Keys.F7 Then
            If bGridAktiven Then PrikSiteOeZaliha(sender, Nothing)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick an org unit, defaulting to the header one, and falls back to the header
    ''' value if the choice is blank. The card is shown with "G" when TekParam.EkranDef is "D",
    ''' otherwise with "E".
    ''' </summary>
    Private Sub PrikKartica(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim WSifObjekt As String
        WSifObjekt = txtSifOE.Text.Trim
        If Izbor.Opcii("KartArt", "OrgEd", WSifObjekt, "OrgEd", 3) Then
            If WSifObjekt.Trim = "" Then WSifObjekt = txtSifOE.Text.Trim
            Dim StrEkran As String
            If TekParam.EkranDef = "D" Then
                StrEkran = "G"
            Else
                StrEkran = "E"
            End If

            IzvMater.KarticaArt(StrEkran, _
                WSifObjekt, txtSifArt.Text.Trim, _
            "", "", "", _
            RastiOpagja.Opagjacki, "", _
            DaNe.Ne, "", DaNe.Ne)

        End If
    End Sub

    ''' <summary>
    ''' Without an article code it only beeps. Otherwise the stock dialog is modal and disposed as
    ''' soon as it closes.
    ''' </summary>
    Private Sub PrikSiteOeZaliha(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Forma As PrikZalSiteOe
        Dim WSifArt, WImeArt As String
        WSifArt = txtSifArt.Text.Trim
        If WSifArt = "" Then Beep() : Exit Sub
        WImeArt = txtImeArt.Text.Trim
        Forma = New PrikZalSiteOe(WSifArt, WImeArt)
        Forma.ShowDialog()
        Forma.Dispose()
    End Sub

    ''' <summary>
    ''' AndAlso binds tighter than OrElse, so the test is an exclusive or. With DaliToggle True
    ''' focus jumps to the other area (header to txtSifArt, grid to txtDatum_Dok); with False it
    ''' goes to the area already active.
    ''' </summary>
    Private Sub ToggleDefKontrola(ByVal DaliToggle As Boolean)
        If Not bGridAktiven AndAlso DaliToggle OrElse bGridAktiven AndAlso Not DaliToggle Then

            Me.ActiveControl = txtSifArt
        Else
            Me.ActiveControl = txtDatum_Dok
        End If

    End Sub

    ''' <summary>
    ''' Checks the object's items against the mode. "D" rejects any row with a quantity; "N" rejects
    ''' a document that has rows but no quantity at all. An empty document passes in both modes.
    ''' </summary>
    Private Function ProvPodTip() As Boolean
        Dim LBound, i As Integer
        Dim imaKolic As Boolean = False
        Dim IspravnoStorno As Boolean = True
        With MojFinRazl
            LBound = UBound(.FinRazlikiStav)
            For i = 0 To LBound
                If .FinRazlikiStav(i).StKolic <> 0 Then
                    imaKolic = True : Exit For
                End If
            Next
        End With
        If imaKolic AndAlso bCistoFinRazl = "D" Then
            MsgBox("Vo zapisnikot ima kolicini--odi vo soodvetnata maska")
            IspravnoStorno = False
        ElseIf Not imaKolic AndAlso Not LBound < 0 AndAlso bCistoFinRazl = "N" Then
            MsgBox("Vo zapisnikot nema kolicini--odi vo soodvetnata maska")
            IspravnoStorno = False
        End If
        Return IspravnoStorno
    End Function

    ''' <summary>
    ''' The with-tax flag is stored trimmed on the object.
    ''' </summary>
    Private Sub txtVrednSoDanok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVrednSoDanok.Validated
        MojFinRazl.VrednSoDanok = txtVrednSoDanok.Text.Trim
    End Sub

#Region " Prevzemi "

    ''' <summary>
    ''' Does nothing without an org unit. Otherwise it runs the stored procedure for that unit and
    ''' the document date and replaces every grid row with the result rows. The previous price goes
    ''' to old price and the new price to new price, both as raw text, and the tariff cells are left
    ''' empty. Because the tariff is empty, entering each row later lets NajdiDodPolinja fill it.
    ''' </summary>
    Private Sub btnPrevzemi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrevzemi.Click
        If txtSifOE.Text = "" Then Exit Sub
        Dim cmd As New SqlClient.SqlCommand
        Dim i As Integer
        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_Zemi_Zaliha_PlanskiCeni"

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", txtSifOE.Text))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum", txtDatum_Dok.Value))

        End With
        Me.adapter.SelectCommand = cmd

        Me.tabela.Clear()
        Me.adapter.Fill(tabela)
        Dim KPreg, Nazivart, Kolic As String
        Dim pReg, CenaNab As String
        Dim edMera As String
        With lstStavki
            .PocniCrtanje()
            .BrisiLista()
            For i = 0 To Me.tabela.Rows.Count - 1

                KPreg = Konv.ObjVoStr(tabela.Rows(i).Item("Sifra_Art"))
                Nazivart = Konv.ObjVoStr(tabela.Rows(i).Item("ImeArt"))
                pReg = Konv.ObjVoStr(tabela.Rows(i).Item("PrethCena"))
                CenaNab = Konv.ObjVoStr(tabela.Rows(i).Item("NovaCena"))
                Kolic = Konv.ObjVoStr(tabela.Rows(i).Item("Kolicina"))
                edMera = Konv.ObjVoStr(tabela.Rows(i).Item("edmera"))
                Dim lRed(11) As String
                lRed(0) = KPreg : lRed(1) = Nazivart : lRed(2) = edMera : lRed(3) = Kolic
                lRed(4) = pReg : lRed(5) = CenaNab
                lRed(6) = "" : lRed(7) = "" : lRed(8) = "" : lRed(9) = ""
                lRed(10) = "" : lRed(11) = ""
                .DodajRedica(lRed)
            Next
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With


    End Sub

#End Region

End Class
