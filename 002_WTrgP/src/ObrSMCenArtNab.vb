' Maintains one article's purchase price lists on a single WinForms screen. Entering an article
' code fills a grid with all its price-list headers from BazaTenokSMCenArtNab, and choosing a row
' copies that header, its five discount tiers and its validity dates into the edit panel below. A
' mode field (undefined, new, edit, browse) decides which fields are writable, the panel colour
' and the status label. The new, edit and browse buttons first offer to save pending work of the
' current mode. Saving builds a header from the panel and checks dates, price and overlaps. Then,
' in one SQL transaction, it optionally closes an overlapping list, inserts or updates the header
' and refreshes the catalogue purchase price.
Imports System.Data.SqlClient

Public Class ObrSMCenArtNab

    ''' <summary>
    ''' Screen modes: Nedef before an article is chosen, Nov and Izmena allow editing and saving,
    ''' Browse only shows rows; IzvrsiObrabotka refuses to save in Nedef and Browse.
    ''' </summary>
    Private Enum TekOperac
        Nedef = 0
        Nov = 1
        Izmena = 2
        Browse = 3
    End Enum
    ''' <summary>
    ''' Current mode; each assignment in this class is followed by SetDaliMozeEditOperac so the
    ''' read-only state, status label and bDaliMozeEdit follow it.
    ''' </summary>
    Private bTekOperac As TekOperac
    ''' <summary>
    ''' Server date read once in NacrtajEkran; the date validators and PostaviReadOnlyGlava compare
    ''' against this cached value, while ProverkiPredAz and VidiDaliMozeEdit ask the server again
    ''' each time.
    ''' </summary>
    Private bDenesNaServerot As Date
    Private bImaPromena As Boolean
    ''' <summary>
    ''' Copy of the header last loaded by PrikaziVoVert, with OdBaza set True there and reset to
    ''' False by OdnovoGlava.
    ''' </summary>
    Private bBeseGlava As BazaTenokSMCenArtNab.SMCenArtNabGlava
    ''' <summary>
    ''' Edit permission: SetDaliMozeEdit sets it from the mode, and VidiDaliMozeEdit clears it for a
    ''' loaded header whose valid-to date is already past; CistaObrab and PrasajPriIzm refuse work
    ''' while it is False.
    ''' </summary>
    Private bDaliMozeEdit As Boolean
    Private bDaliImaPromena As Boolean
    ''' <summary>
    ''' Background for the header and discount groups while editing; BojaPozadinaAktuelna also
    ''' returns it in the Nov and Izmena modes.
    ''' </summary>
    Private BojaEdit As Color = Color.FromArgb(224, 224, 224)
    Private bTekPrivLabel As String = "" 'Dev tekovno i dev cena gore te podesuvaj
    ''' <summary>
    ''' Supplier code of the current article, filled by PrikaziDobav only when its lookup succeeds.
    ''' </summary>
    Private bTekDobav As String = ""
    Private bTekPresmGrupa As Integer
    Private bTekIzvorNab As String = "" 'Status na artikl
    Private bGridAktivenCenDob As Boolean = False 'Za da znas dali e fokus vrz grid-ot ili vrz lstcendob.TekovnaRedica=0 ; a trgovski ed. e vo moodot txt=lblime (t.e edit=false) pa ne pomaga

    ''' <summary>
    ''' Article code handed in by the caller; a non-empty value starts the auto-fill timer and makes
    ''' DaliMozePak return False.
    ''' </summary>
    Private bSifraOdnadvor As String = ""
    ''' <summary>
    ''' Created only when an external code is given; WithEvents lets bTimer_Tick handle its ticks.
    ''' </summary>
    Private WithEvents bTimer As System.Windows.Forms.Timer

    ''' <summary>
    ''' When an article code is supplied it is not put into txtArt here; the timer enters it 300 ms
    ''' after construction, once the form is running its message loop.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String, ByVal wSifraOdnadvor As String)
        MyBase.New("", AktMoznost)

        InitializeComponent()
        If wSifraOdnadvor <> "" Then
            bSifraOdnadvor = wSifraOdnadvor
            bTimer = New System.Windows.Forms.Timer ' Creates a new timer
            bTimer.Interval = 300
            bTimer.Enabled = True ' Starts the timer

        End If
    End Sub
    Private Sub bTimer_Tick(ByVal sender As System.Object, _
         ByVal e As System.EventArgs) Handles bTimer.Tick

        ' The timer is disabled first so the code is entered exactly once, even if the handler
        ' runs longer than the interval.
        bTimer.Enabled = False

        Try

            ' Puts the external code into txtArt and sends an Enter keystroke, as if the user had
            ' typed it; any exception from these two steps is swallowed.
            txtArt.Text = bSifraOdnadvor
            SendKeys.Send(vbCr)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Base-form hooks: this screen reports no processing name and no extra options, but offers
    ''' cancel and print.
    ''' </summary>
    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function
    Protected Overrides Function ImaPonisti() As Boolean
        Return True
    End Function
    Protected Overrides Function ImaPecati() As Boolean
        Return True
    End Function


    ''' <summary>
    ''' Lays out the screen top to bottom: article field, price-list grid, current-header group,
    ''' price group with exchange rate, then five discount-tier groups side by side. Each group is
    ''' placed from the bottom or right edge of the previous one, so resizing one shifts everything
    ''' after it.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        'pomali za edit durgi pomasheni
        Dim lblFontTek As New System.Drawing.Font(TekProm.fontTekNum, 10)
        Dim lblFontTekFinans As New System.Drawing.Font(TekProm.fontTekNum, 10)
        Dim txtFontBold As New System.Drawing.Font(TekProm.fontTek, 10)

        ' Cached once here; later date clamps use this value even if the form stays open past
        ' midnight.
        bDenesNaServerot = DatVre.DatumNaServerot(True)

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-otvkniz", TocnaVisina, TekProm.fontTekNum, 9, 1280)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        KonfPrvGoreY = 2

        NovContainer(pnlLev)
        NovGroup(grboxOsn)
        DodPoleOpis("p-art", 6, lblArt, txtArt, lblImeArt, 30)
        ZavrsiGroup(1008)
        NovBezGroup()

        'N.B
        'Pravi ListBox Edit-ni Glavi
        '     - (CRTANJE Pocni ... Zavrsi...)
        ' Fontot site bezuslovno go aplicira na site controli sho se nevo kreirani 
        'Tryk na Form_Load pa go samo aplicira na ovie sho trebit, vo Doit.
        'So tastatura bez klik (Mouse) ne raboti: (daliOpusti - nekoj go granisal)
        '        - Ofarba celo Edit Pole na pocetok
        '        - ne raboti Ctrl-Ins,Shift-Ins...

        'Pravi prvo Listbox-ot za Cen. Dob.
        lstCenDob = New NasLstEd("cendob", 3, grboxOsn.Top + grboxOsn.Height + 4, 600, 140, Nothing, False, lblFontTekFinans, txtFontBold)
        ' The column edit boxes get the same finance font that was handed to the grid constructor.
        txtId1.Font = lblFontTekFinans
        txtIme1.Font = lblFontTekFinans
        txtVaziOd1.Font = lblFontTekFinans
        txtVaziDo1.Font = lblFontTekFinans
        txtRedAkc1.Font = lblFontTekFinans
        txtAktiven1.Font = lblFontTekFinans
        txtCenaNab1.Font = lblFontTekFinans
        txtRabat1.Font = lblFontTekFinans
        txtRabat2.Font = lblFontTekFinans
        txtRabat3.Font = lblFontTekFinans
        txtRabat4.Font = lblFontTekFinans
        txtRabat5.Font = lblFontTekFinans
        txtKolic44.Font = lblFontTekFinans
        txtKolic55.Font = lblFontTekFinans
        txtIznos44.Font = lblFontTekFinans
        txtIznos55.Font = lblFontTekFinans

        With lstCenDob

            ' Column keys and their order must match the positional wPar array built in
            ' ProbajPopolniCen and the key "cendobid" read in PrikaziVoVert; each column is bound
            ' to its own edit textbox.
            .PocniCrtanje()
            .SpecFontKoloni = True

            ' Column "prazen" carries no data; cmdEditCen moves the grid cursor to it on row 1.
            .DodajKolona("prazen", "", txtPrazen1, 30, False)
            .DodajKolona("cendobid", resTek.GetStrRob("id_id"), txtId1, 60, False)
            .DodajKolona("ime", resTek.GetStrRob("Ime"), txtIme1, 120, False)
            .DodajKolona("cenanab", resTek.GetStrRob("m-cena"), txtCenaNab1, 90, False)
            .DodajKolona("rabat1", resTek.GetStrRob("usl-nivo-1") & "%", txtRabat1, 70, False)
            .DodajKolona("rabat2", resTek.GetStrRob("usl-nivo-2") & "%", txtRabat2, 70, False)
            .DodajKolona("rabat3", resTek.GetStrRob("usl-nivo-3") & "%", txtRabat3, 70, False)
            .DodajKolona("rabat4", resTek.GetStrRob("usl-nivo-4") & "%", txtRabat4, 70, False)
            .DodajKolona("rabat5", resTek.GetStrRob("usl-nivo-5") & "%", txtRabat5, 70, False)
            .DodajKolona("vaziod", resTek.GetStrRob("vazi-od"), txtVaziOd1, 100, False)
            .DodajKolona("vazido", resTek.GetStrRob("vazi-do"), txtVaziDo1, 100, False)
            .DodajKolona("redakc", resTek.GetStrRob("krt-redakc"), txtRedAkc1, 50, False)
            .DodajKolona("aktiven", resTek.GetStrRob("m-aktiven"), txtAktiven1, 80, False)

            ' The grid is drawn with one empty row; ListiOdnovo and ProbajPopolniCen also always
            ' finish with a trailing empty row.
            .DodajRedica()
            .ZavrsiCrtanje()

            ' OdiVoNovRedCenDob returns True, so moving between grid rows is never blocked.
            .PostaviCallBackRutini(AddressOf OdiVoNovRedCenDob)  'Osvezi gi sostojbite na lista sekoj pat za nova redica

        End With

        ' Handlers are attached after the grid's edit boxes have been created above.
        DodajHandleri()

        With lstCenDob
            ' Rows cannot be deleted and columns cannot be reordered from the grid, keeping rows
            ' aligned with the positional fill in ProbajPopolniCen.
            .MozeBrisenjeRed = False
            .MozePodreduvanjeKoloni = False

            .Pocni()

        End With

        ' The grid and its column editors are added directly to the form's controls, not to a
        ' group.
        Controls.AddRange(New Control() {lstCenDob, txtPrazen1, txtId1, txtIme1, txtCenaNab1, txtRabat1, txtRabat2, txtRabat3, txtRabat4, _
                        txtRabat5, txtVaziOd1, txtVaziDo1, txtRedAkc1, txtAktiven1})

        NovGroup(grboxTek)

        ' The current-header group starts 4 px below the grid.
        grboxTek.Top = lstCenDob.Top + lstCenDob.Height + 4
        DodPole("id_naziv", 5, lblIDCen, txtIDCen)
        txtIDCen.BorderStyle = BorderStyle.FixedSingle
        ' The id box uses the Latin font from TekProm in regular style at its existing size.
        txtIDCen.Font = New System.Drawing.Font(TekProm.fontTekLat, txtIDCen.Font.Size, FontStyle.Regular)
        DodPoleDesnoBezLbl(20, txtImeCen, lblIDCen, 22)
        DodPole("vazi-od", 8, lblVaziOd, txtVaziOd)
        DodPoleDesnoTxt(1, 10, lblVaziOd, optRedoven)
        optRedoven.Text = resTek.GetStrRob("redoven")
        DodPole("vazi-do", 8, lblVaziDo, txtVaziDo)
        DodPoleDesnoTxt(1, 10, lblAkciski, optAkciski)
        optAkciski.Text = resTek.GetStrRob("akciski")
        DodPoleDesnoBezLbl(20, cmdNovCen, lblVaziDo, 45)
        ' The buttons are stacked: cmdEditCen below cmdNovCen and cmdBrowse below cmdEditCen, with
        ' the two history buttons in a column to the right; TabStop False keeps all of them out of
        ' the Tab order so Tab moves only between data fields.
        With cmdNovCen
            .Top = txtImeCen.Top
            .Font = New System.Drawing.Font(.Font.Name, Me.Font.Size + 3)
            .Height = .Height + 10
            .Text = resTek.GetStrRob("nov-cenovnik")
            .TabStop = False
        End With
        DodPoleDesnoBezLbl(17, cmdIstorNabC, lblVaziDo, 60)
        With cmdIstorNabC
            .Location = New Drawing.Point(cmdNovCen.Left + cmdNovCen.Width + 25, cmdNovCen.Top)
            .Font = New System.Drawing.Font(.Font.Name, Me.Font.Size + 3)
            .Height = .Height + 30
            .Text = resTek.GetStrRob("istor-nabc-art")
            .TabStop = False
        End With
        DodPoleDesnoBezLbl(17, cmdIstorDobC, lblVaziDo, 60)
        With cmdIstorDobC
            .Location = New Drawing.Point(cmdIstorNabC.Left, cmdIstorNabC.Top + cmdIstorNabC.Height)
            .Font = New System.Drawing.Font(.Font.Name, Me.Font.Size + 3)
            .Height = .Height + 30
            .Text = resTek.GetStrRob("istor-dob-usl")
            .TabStop = False
        End With
        DodPoleDesnoBezLbl(20, cmdEditCen, lblVaziDo, 45)
        With cmdEditCen
            .Top = cmdNovCen.Top + cmdNovCen.Height
            .Height = .Height + 10
            .Font = New System.Drawing.Font(.Font.Name, Me.Font.Size + 3)
            .Text = resTek.GetStrRob("izmena-cenovnik")
            .TabStop = False
        End With
        DodPoleDesnoBezLbl(20, cmdBrowse, lblVaziDo, 45)
        With cmdBrowse
            .Top = cmdEditCen.Top + cmdEditCen.Height
            .Height = .Height + 10
            .Font = New System.Drawing.Font(.Font.Name, Me.Font.Size + 3)
            .Text = resTek.GetStrRob("listaj-cenovnik")
            .TabStop = False
        End With

        ' lblTekOperac sits just left of cmdEditCen at double height; SetDaliMozeEditOperac writes
        ' the mode name into it.
        DodPoleDesnoBezLbl(8, lblTekOperac, lblVaziDo, 68)
        With lblTekOperac
            .Left = cmdEditCen.Left - lblTekOperac.Width - 2
            .Height = .Height * 2 + 10
            .Top = cmdEditCen.Top
            .Font = New System.Drawing.Font(.Font.Name, Me.Font.Size + 3)
            .Text = ""
        End With
        DodLabela("", lbltxtImeKup)
        ' chkAktiven is hidden, but CistaObrab still saves its state, OdnovoGlava checks it and
        ' PrikaziVoVert copies the loaded flag into it.
        DodPoleDesno("m-aktiven", 2, lblAktiven, chkAktiven)
        lblAktiven.Visible = False
        chkAktiven.Visible = False

        ' Header fields are reset to their defaults while the layout is still being built.
        OdnovoGlava()

        ZavrsiGroup(1008)
        NovGroup(grboxUslovi)

        DodPole("fakt-cena-bez-danok", 8, lblCenaNab, txtCenaNab)
        DodPoleDesno("kurs-eur", 7, lblKursEUR, lbltxtKursEUR)
        lblKursEUR.AutoSize = True
        lblKursEUR.Left -= 50
        With lbltxtKursEUR

            .Left -= 120
            .BorderStyle = BorderStyle.FixedSingle
            .Font = txtCenaNab.Font
            ' The exchange rate is looked up once for the server date with the fixed code string
            ' "002" and shown with up to six decimals only when DajKursZaDatum returns a non-zero
            ' value; otherwise the label stays empty.
            Dim wKodNaAlt As String = "002"
            Dim wDatumOd As Date
            wDatumOd = DatVre.DatumNaServerot(True)
            Dim wMNozKurs As Decimal = 0
            Dim wSrKurs As Decimal = 0
            Dim wKupKurs As Decimal = 0
            Dim wKursno As Decimal

            wKursno = BazaKrsVaznost.DajKursZaDatum(wKodNaAlt, wDatumOd, wMNozKurs, wSrKurs, wKupKurs)
            If wKursno <> 0 Then .Text = wKursno.ToString("0.######")

        End With

        ' The foreign-price label is filled by PrikaziDevCAkoTreba; PrikSkrijDevElem shows or
        ' hides it together with the rate.
        DodPoleDesno("fakt-cena-uvoz", 8, lblCenaEUR, lbltxtCenaEUR)
        lblCenaEUR.Left += 150
        lblCenaEUR.AutoSize = True
        With lbltxtCenaEUR
            .Font = txtCenaNab.Font
            .Left += 190
            .BorderStyle = BorderStyle.FixedSingle
        End With

        ZavrsiGroup(1008)
        grboxUslovi.Top = grboxTek.Top + grboxTek.Height + 3

        ' Each tier's rate label is narrowed by wOff5 and its textbox shifted left by the same 15
        ' px.
        Dim wOff5 As Integer = 15

        KonfOffX = 148
        KonfSirinaLabelaTocki = 140

        'group11 ------------------------------------

        NovGroup(grBox11, "usl-nivo-1")
        DodPole("mp-Uces", 4, lblRabat11, txtRabat11)
        txtRabat11.PostaviFormat(0, 2, 100)
        lblRabat11.Width -= wOff5
        txtRabat11.Left -= wOff5
        DodPole("dodaj-na-rabat-dob", 2, lblDodaj11, optDodaj11)
        DodPole("forsiraj-ovoj-rabat", 2, lblFors11, optFors11)
        ZavrsiGroup(200)
        ' The first tier group aligns with the grid's left edge under grboxUslovi; each later tier
        ' is placed 2 px to the right of the previous one.
        grBox11.Location = New Drawing.Point(lstCenDob.Left, grboxUslovi.Top + grboxUslovi.Height + 4)

        'group22 ------------------------------------

        NovGroup(grBox22, "usl-nivo-2")
        DodPole("mp-Uces", 4, lblRabat22, txtRabat22)
        txtRabat22.PostaviFormat(0, 2, 100)
        lblRabat22.Width -= wOff5
        txtRabat22.Left -= wOff5
        DodPole("dodaj-na-rabat-dob", 2, lblDodaj22, optDodaj22)
        DodPole("forsiraj-ovoj-rabat", 2, lblFors22, optFors22)
        ZavrsiGroup(200)
        grBox22.Location = New Drawing.Point(grBox11.Left + grBox11.Width + 2, grBox11.Top)

        'group33 ------------------------------------

        NovGroup(grBox33, "usl-nivo-3")
        DodPole("mp-Uces", 4, lblRabat33, txtRabat33)
        txtRabat33.PostaviFormat(0, 2, 100)
        lblRabat33.Width -= wOff5
        txtRabat33.Left -= wOff5
        DodPole("dodaj-na-rabat-dob", 2, lblDodaj33, optDodaj33)
        DodPole("forsiraj-ovoj-rabat", 2, lblFors33, OptFors33)
        ZavrsiGroup(200)
        grBox33.Location = New Drawing.Point(grBox22.Left + grBox22.Width + 2, grBox22.Top)

        'group44 ------------------------------------

        NovGroup(grBox44, "usl-nivo-4")
        DodPole("mp-Uces", 4, lblRabat44, txtRabat44)
        txtRabat44.PostaviFormat(0, 2, 100)
        lblRabat44.Width -= wOff5
        txtRabat44.Left -= wOff5
        DodPole("dodaj-na-rabat-dob", 2, lblDodaj44, optDodaj44)
        DodPole("forsiraj-ovoj-rabat", 2, lblFors44, OptFors44)
        ' Only tiers 4 and 5 carry a quantity and an amount field, which map to KolicDog4/5 and
        ' IznosDog4/5 in the header.
        DodPole("m-zakolku", 6, lblKolic44, txtKolic44)
        lblKolic44.AutoSize = True
        txtKolic44.Left -= 50
        DodPole("p-izn_nad", 6, lblIznos44, txtIznos44)
        lblIznos44.AutoSize = True
        txtIznos44.Left -= 50
        ZavrsiGroup(200)
        grBox44.Location = New Drawing.Point(grBox33.Left + grBox33.Width + 2, grBox33.Top)

        'group55 ------------------------------------

        NovGroup(grBox55, "usl-nivo-5")
        DodPole("mp-Uces", 4, lblRabat55, txtRabat55)
        txtRabat55.PostaviFormat(0, 2, 100)
        lblRabat55.Width -= wOff5
        txtRabat55.Left -= wOff5
        DodPole("dodaj-na-rabat-dob", 2, lblDodaj55, optDodaj55)
        DodPole("forsiraj-ovoj-rabat", 2, lblFors55, OptFors55)
        DodPole("m-zakolku", 6, lblKolic55, txtKolic55)
        lblKolic55.AutoSize = True
        txtKolic55.Left -= 50
        DodPole("p-izn_nad", 6, lblIznos55, txtIznos55)
        lblIznos55.AutoSize = True
        txtIznos55.Left -= 50
        ZavrsiGroup(200)
        grBox55.Location = New Drawing.Point(grBox44.Left + grBox44.Width + 2, grBox44.Top)

        DefContainer()

    End Sub


    ''' <summary>
    ''' After load the form width follows the grid plus 20 px and the upper groups align to the
    ''' grid's left edge; then the screen enters Nedef mode with focus on the article code.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        Me.Width = lstCenDob.Width + 20
        grboxOsn.Left = lstCenDob.Left
        grboxTek.Left = lstCenDob.Left
        grboxUslovi.Left = lstCenDob.Left

        TekstPoraki.Visible = False
        AktivirajArt()
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 600
    End Function
    ''' <summary>
    ''' Focus entered a field outside the grid.
    ''' </summary>
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)

        bGridAktivenCenDob = False

    End Sub
    ''' <summary>
    ''' Focus entered one of the grid's column editors.
    ''' </summary>
    Private Sub Pole_EnterCenDob(ByVal sender As Object, ByVal e As System.EventArgs)

        bGridAktivenCenDob = True

    End Sub

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean

        Return True

    End Function


    ''' <summary>
    ''' Callback registered with the grid in NacrtajEkran; returning True always lets the grid move
    ''' to another row.
    ''' </summary>
    Private Function OdiVoNovRedCenDob(ByVal OdRed As Integer) As Boolean

        Return True

    End Function
    ''' <summary>
    ''' Returns False while focus is inside the price-list grid; bGridAktivenCenDob is maintained by
    ''' the Enter handlers attached in DodajHandleri.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktivenCenDob Then
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Every editable field outside the grid marks focus as outside, and every grid editor marks it
    ''' as inside; a new editable field needs its own line here, or MozePreviewNavig keeps answering
    ''' from the previous field.
    ''' </summary>
    Private Sub DodajHandleri()

        AddHandler txtArt.Enter, AddressOf Pole_Enter
        AddHandler txtImeCen.Enter, AddressOf Pole_Enter
        AddHandler txtVaziOd.Enter, AddressOf Pole_Enter
        AddHandler txtVaziDo.Enter, AddressOf Pole_Enter
        AddHandler chkAktiven.Enter, AddressOf Pole_Enter
        AddHandler optRedoven.Enter, AddressOf Pole_Enter
        AddHandler optAkciski.Enter, AddressOf Pole_Enter

        AddHandler txtCenaNab.Enter, AddressOf Pole_Enter
        AddHandler txtRabat11.Enter, AddressOf Pole_Enter
        AddHandler optDodaj11.Enter, AddressOf Pole_Enter
        AddHandler optFors11.Enter, AddressOf Pole_Enter
        AddHandler txtRabat22.Enter, AddressOf Pole_Enter
        AddHandler optDodaj22.Enter, AddressOf Pole_Enter
        AddHandler optFors22.Enter, AddressOf Pole_Enter
        AddHandler txtRabat33.Enter, AddressOf Pole_Enter
        AddHandler optDodaj33.Enter, AddressOf Pole_Enter
        AddHandler OptFors33.Enter, AddressOf Pole_Enter
        AddHandler txtRabat44.Enter, AddressOf Pole_Enter
        AddHandler optDodaj44.Enter, AddressOf Pole_Enter
        AddHandler OptFors44.Enter, AddressOf Pole_Enter
        AddHandler txtRabat55.Enter, AddressOf Pole_Enter
        AddHandler optDodaj55.Enter, AddressOf Pole_Enter
        AddHandler OptFors55.Enter, AddressOf Pole_Enter


        AddHandler txtKolic44.Enter, AddressOf Pole_Enter
        AddHandler txtIznos44.Enter, AddressOf Pole_Enter
        AddHandler txtKolic55.Enter, AddressOf Pole_Enter
        AddHandler txtIznos55.Enter, AddressOf Pole_Enter


        AddHandler txtId1.Enter, AddressOf Pole_EnterCenDob
        AddHandler txtIme1.Enter, AddressOf Pole_EnterCenDob
        AddHandler txtCenaNab1.Enter, AddressOf Pole_EnterCenDob
        AddHandler txtRabat1.Enter, AddressOf Pole_EnterCenDob
        AddHandler txtRabat2.Enter, AddressOf Pole_EnterCenDob
        AddHandler txtRabat3.Enter, AddressOf Pole_EnterCenDob
        AddHandler txtRabat4.Enter, AddressOf Pole_EnterCenDob
        AddHandler txtRabat5.Enter, AddressOf Pole_EnterCenDob
        AddHandler txtVaziOd1.Enter, AddressOf Pole_EnterCenDob
        AddHandler txtVaziDo1.Enter, AddressOf Pole_EnterCenDob
        AddHandler txtRedAkc1.Enter, AddressOf Pole_EnterCenDob
        AddHandler txtAktiven1.Enter, AddressOf Pole_EnterCenDob

    End Sub
    ''' <summary>
    ''' Saving needs an article code and an editing mode; in Browse or Nedef it only shows a message
    ''' and resets the screen.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        If txtArt.Text.Trim = "" Then Exit Sub
        If bTekOperac = TekOperac.Browse OrElse bTekOperac = TekOperac.Nedef Then
            Msg.Kazi("nema-promeni")
            BlanPolinja()
            Exit Sub
        End If

        ' The process button stays disabled during the save; BlanPolinja then clears the screen
        ' and returns to Nedef whether or not CistaObrab succeeded.
        cmdObrabotka.Enabled = False
        CistaObrab()
        cmdObrabotka.Enabled = True
        BlanPolinja()

    End Sub
    ''' <summary>
    ''' Builds a header from the panel, validates it, and writes it inside one transaction; any
    ''' failure rolls back every step, including the close of an overlapping list.
    ''' </summary>
    Private Sub CistaObrab()
        If Not bDaliMozeEdit Then
            Msg.Kazi("vnes-pod-nedozvolen")
            Exit Sub
        End If

        Dim Ok As Boolean

        Dim GlavaCen As BazaTenokSMCenArtNab.SMCenArtNabGlava
        Dim Trans As SqlTransaction = Nothing
        Dim wStatus As String = ""
        With GlavaCen
            ' A positive id from txtIDCen makes the save update that header; otherwise a new one
            ' is inserted.
            .SmCenArtNabId = Konv.TxtVoInt(txtIDCen.Text)
            .Sifra_Art = txtArt.Text.Trim
            .SmCenArtNab_Ime = txtImeCen.Text.Trim
            .Vazi_Od = txtVaziOd.Value
            .Vazi_Do = txtVaziDo.Value
            ' Type and active flags are stored as letters: A when optAkciski is checked, else R; D
            ' when chkAktiven is checked, else N.
            If optAkciski.Checked Then .TipRedAkc = "A" Else .TipRedAkc = "R"
            If chkAktiven.Checked Then .Aktiven = "D" Else .Aktiven = "N"
            .CenaNab = Konv.TxtVoDec(txtCenaNab.Text)
            ' From this screen the customer code is always empty and the group id zero.
            .Sifra_Kup = ""

            .SMCenArtNabGrupenId = 0

            DodeliRabati(GlavaCen)

        End With

        'ProverkiPredAz vo sebe pravi proverka dali ima presecuvanje.
        Dim Cen_ID_Zatvori As Integer
        ' ProverkiPredAz may set Cen_ID_Zatvori to the id of an existing list that is to be
        ' closed; it stays 0 when nothing needs closing.
        If Not ProverkiPredAz(GlavaCen, Cen_ID_Zatvori) Then Exit Sub

        Try

            ' The transaction runs on the base form's connection cn.
            Trans = cn.BeginTransaction()
            Ok = True

            If Cen_ID_Zatvori > 0 Then
                ' The overlapping list is closed on the day before the new one starts; for
                ' example, a new list valid from the 10th closes the old one on the 9th.
                Ok = BazaTenokSMCenArtNab.ZatvoriCenDoDatum(Cen_ID_Zatvori, GlavaCen.Sifra_Art, GlavaCen.Vazi_Od.AddDays(-1), Trans, wStatus)
            End If

            If Ok Then
                If GlavaCen.SmCenArtNabId > 0 Then
                    Ok = BazaTenokSMCenArtNab.IzmeniCenGlava(GlavaCen, Trans, wStatus)
                Else
                    Ok = BazaTenokSMCenArtNab.ZacuvajCenGlava(GlavaCen, Trans, wStatus)
                End If
            End If

            If Ok Then
                ' The catalogue purchase price is recomputed inside the same transaction, so a
                ' failure there also rolls back the header write.
                Ok = BazaTenokSMCenArtNab.Postavi_NabC_Kata(GlavaCen.Sifra_Art, Trans, wStatus)
            End If

            ' When a step reports failure, everything is rolled back and that step's status text
            ' is shown.
            If Not Ok Then
                Trans.Rollback()
                If wStatus <> "" Then MsgBox(wStatus)
                Exit Sub

            End If

            Trans.Commit()

            'N.B Ja sredi cenata po katalog. Legalno. Na krajot, natamu kakvi nabavki da napravis tuka ne vleguva.
            ProveriPopolnetost(GlavaCen.Sifra_Art)

        Catch ex As Exception
            ' Rollback has its own Try because Trans is still Nothing if BeginTransaction itself
            ' threw; the original exception message is shown afterwards.
            Try
                Trans.Rollback()
            Catch ex2 As Exception
            End Try

            If wStatus <> "" Then MsgBox(wStatus)
            MsgBox(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Cancel discards the panel and grid and returns to the article field.
    ''' </summary>
    Protected Overrides Sub IzvrsiPonistuvanje()
        BlanPolinja()
    End Sub

    ''' <summary>
    ''' Full reset: empty grid, default header, Nedef mode with focus on the article code; the
    ''' article text itself is kept.
    ''' </summary>
    Private Sub BlanPolinja()
        ListiOdnovo()
        OdnovoGlava()
        AktivirajArt()
    End Sub
    ''' <summary>
    ''' Default header for a new list: regular type, active, valid from today to MaxDatCen, and the
    ''' add option chosen in every tier. It changes neither the mode nor the read-only state.
    ''' </summary>
    Private Sub OdnovoGlava()
        txtIDCen.Text = ""
        txtImeCen.Text = ""
        optRedoven.Checked = True
        chkAktiven.Checked = True

        txtVaziOd.Value = Date.Today
        txtVaziDo.Value = MaxDatCen()
        lbltxtImeKup.Text = ""
        txtCenaNab.Text = ""
        lbltxtCenaEUR.Text = ""
        txtRabat11.Text = ""
        optDodaj11.Checked = True
        optFors11.Checked = False
        txtRabat22.Text = ""
        optDodaj22.Checked = True
        optFors22.Checked = False
        txtRabat33.Text = ""
        optDodaj33.Checked = True
        OptFors33.Checked = False
        txtRabat44.Text = ""
        optDodaj44.Checked = True
        OptFors44.Checked = False
        txtRabat55.Text = ""
        optDodaj55.Checked = True
        OptFors55.Checked = False

        txtKolic44.Text = ""
        txtIznos44.Text = ""
        txtKolic55.Text = ""
        txtIznos55.Text = ""

        bImaPromena = False
        bBeseGlava.OdBaza = False
    End Sub
    ''' <summary>
    ''' Empties the grid and leaves only the single trailing empty row, without taking focus.
    ''' </summary>
    Private Sub ListiOdnovo()
        With lstCenDob
            .PocniCrtanje()
            .BrisiLista()
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With

    End Sub
    ''' <summary>
    ''' After the base form's confirmation step, control goes back to the article field.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        AktivirajArt()
    End Sub
    ''' <summary>
    ''' Fixed end date used as the default valid-to for new headers.
    ''' </summary>
    Private Function MaxDatCen() As Date
        Return DatVre.NapraviDatumVreme("31/12/2050", "00:00:00")
    End Function

    ''' <summary>
    ''' Runs when focus leaves a non-empty article code. It reloads the grid, switches to Browse,
    ''' shows the first row in the panel, and then displays supplier and foreign-price information.
    ''' </summary>
    Private Sub txtArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtArt.Validated

        Dim wSifArt As String = txtArt.Text.Trim
        If wSifArt = "" Then Exit Sub

        txtArt.ReadOnly = False
        ProbajPopolniCen(wSifArt)

        'REM ovaa reset izvestuva po gore (dodavanje na nov) 
        bTekOperac = TekOperac.Browse : SetDaliMozeEditOperac()
        ' Row 1 is the first stored list; if the article has none, row 1 is the trailing empty row
        ' and PrikaziVoVert only clears the panel.
        PrikaziVoVert(1)

        PrikaziDobav(txtArt.Text)
        PrikaziDevCAkoTreba(txtArt.Text)

    End Sub

    ''' <summary>
    ''' Replaces the grid content with every header PodigniCenGlava returns for the article, in the
    ''' returned order, then appends one empty row; on failure or a Nothing result only the empty
    ''' row remains, and wStatus is not shown.
    ''' </summary>
    Private Sub ProbajPopolniCen(ByVal wSifArt As String)
        Dim arrCen() As BazaTenokSMCenArtNab.SMCenArtNabGlava
        Dim i As Integer
        Dim j As Integer
        Dim Ok As Boolean

        Dim wPar() As String
        Dim wStatus As String

        With lstCenDob

            .PocniCrtanje()
            .BrisiLista()

            wStatus = ""
            Ok = BazaTenokSMCenArtNab.PodigniCenGlava(wSifArt, arrCen, wStatus)
            If Ok AndAlso Not arrCen Is Nothing Then

                For i = 0 To arrCen.Length - 1
                    j = i
                    ' Values are positional and follow the column order from NacrtajEkran. The
                    ' price keeps at least two decimals, so 12.5 shows as 12.50 and 12.34567 as
                    ' 12.3457; discounts keep at most two, so 7.126 shows as 7.13.
                    wPar = New String() {"", arrCen(j).SmCenArtNabId.ToString("0"), arrCen(j).SmCenArtNab_Ime, _
                                arrCen(j).CenaNab.ToString("0.00##"), arrCen(j).RabatProc1.ToString("0.##"), _
                                    arrCen(j).RabatProc2.ToString("0.##"), arrCen(j).RabatProc3.ToString("0.##"), _
                                    arrCen(j).RabatProc4.ToString("0.##"), arrCen(j).RabatProc5.ToString("0.##"), _
                                    arrCen(j).Vazi_Od.ToShortDateString, arrCen(j).Vazi_Do.ToShortDateString, arrCen(j).TipRedAkc, arrCen(j).Aktiven}

                    lstCenDob.DodajRedica(wPar)
                Next

            End If

            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()

        End With

    End Sub

    ''' <summary>
    ''' Copies grid row wRedica (1-based) into the edit panel by reloading that header from the
    ''' database, not from the grid text.
    ''' </summary>
    Private Sub PrikaziVoVert(ByVal wRedica As Integer)
        Dim wCenaId As Integer
        If wRedica <= 0 Then Exit Sub

        If wRedica > lstCenDob.BrojNaRedici Then Exit Sub 'Ne mozis da odis na nova redica novo presmetuvanje e za nova sifra

        bImaPromena = False
        bBeseGlava.OdBaza = False

        ' The header id comes from the grid's "cendobid" column of that row.
        wCenaId = Konv.TxtVoInt(lstCenDob.Pole("cendobid", wRedica))

        ' The panel is cleared before loading, so a blank or unloadable row leaves the default
        ' values on screen.
        OdnovoGlava()

        ' A row without a positive id, such as the trailing empty row, or an article code that
        ' does not convert to a positive integer stops here with the defaults shown.
        If wCenaId <= 0 OrElse Konv.TxtVoInt(txtArt.Text) <= 0 Then
            Exit Sub
        End If

        Dim wStatus As String

        Dim wCen As BazaTenokSMCenArtNab.SMCenArtNabGlava
        wStatus = ""

        If Not BazaTenokSMCenArtNab.PodigniCenGlava_1(txtArt.Text.Trim, wCenaId, wCen, wStatus) Then Exit Sub
        txtIDCen.Text = wCen.SmCenArtNabId.ToString()
        txtImeCen.Text = wCen.SmCenArtNab_Ime

        If wCen.TipRedAkc = "A" Then optAkciski.Checked = True Else optRedoven.Checked = True
        If wCen.Aktiven = "D" Then chkAktiven.Checked = True Else chkAktiven.Checked = False

        txtVaziOd.Value = wCen.Vazi_Od
        txtVaziDo.Value = wCen.Vazi_Do

        ' The panel shows the same price format as the grid, but PrikaziRabati shows discounts
        ' with three decimals instead of two.
        txtCenaNab.Text = wCen.CenaNab.ToString("0.00##")

        PrikaziRabati(wCen)

        bBeseGlava = wCen
        bBeseGlava.OdBaza = True

        ' VidiDaliMozeEdit must run after txtVaziDo is filled, because it reads the displayed
        ' valid-to date.
        VidiDaliMozeEdit()


    End Sub

    ''' <summary>
    ''' The grid's row index is one lower than PrikaziVoVert's numbering, hence the +1; rows are
    ''' followed into the panel only in Browse mode.
    ''' </summary>
    Private Sub lstCenDob_VoNovaRedica(ByVal Kojaredica As Int32) Handles lstCenDob.VoNovaRedica
        If bTekOperac = TekOperac.Browse Then
            PrikaziVoVert(Kojaredica + 1)
        End If
    End Sub
    ''' <summary>
    ''' Pending work is offered for saving first, then the panel is cleared; with an article chosen
    ''' the screen enters Nov, shows supplier info and may propose a price, and without one it
    ''' resets.
    ''' </summary>
    Private Sub cmdNovCen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNovCen.Click

        PrasajSrediPotvrda()

        OdnovoGlava()
        If txtArt.Text.Trim <> "" Then
            txtImeCen.Focus()
            'REM ova reset izvestuva po gore (vo poketokot shto ima akcija) 
            bTekOperac = TekOperac.Nov : SetDaliMozeEditOperac()
            PrikaziDobav(txtArt.Text.Trim)
            ' The proposal relies on bTekPrivLabel and bTekIzvorNab, which PrikaziDevCAkoTreba set
            ' when the article was validated.
            PredloziCenaDevAkoTreba()

        Else
            OdnovoArt()
        End If
    End Sub

    ''' <summary>
    ''' Switches to Izmena for the header under the grid cursor, or falls back to browsing when
    ''' there is none or it may not be edited.
    ''' </summary>
    Private Sub cmdEditCen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEditCen.Click
        PrasajSrediPotvrda()

        If txtArt.Text.Trim <> "" Then
            If Konv.TxtVoInt(txtIDCen.Text) <= 0 Then
                ' With no header shown, the grid cursor is moved to row 1 and DoEvents lets the
                ' grid process the move before TekovnaRedica is read.
                lstCenDob.OdiNaRedicaKolona(1, "prazen", False)
                Application.DoEvents()
            End If

            PrikaziVoVert(lstCenDob.TekovnaRedica)

            If Konv.TxtVoInt(txtIDCen.Text) > 0 Then
                ' A header whose valid-to is already past has bDaliMozeEdit cleared by
                ' VidiDaliMozeEdit and is only browsed; for editable ones SetDaliMozeEditOperac
                ' then sets bDaliMozeEdit True for Izmena.
                If Not bDaliMozeEdit Then Msg.Kazi("vnes-pod-nedozvolen") : CistoBrowse() : Exit Sub
                txtImeCen.Focus()
                'REM ova reset izvestuva po gore (vo poketokot shto ima akcija) 
                bTekOperac = TekOperac.Izmena : SetDaliMozeEditOperac()
            Else
                CistoBrowse()

            End If
        Else
            OdnovoArt()
        End If

    End Sub

    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        PrasajSrediPotvrda()
        CistoBrowse()
    End Sub
    ''' <summary>
    ''' Shows the grid's current row in Browse mode. If that row has no header it retries row 1, and
    ''' if that also fails it resets the screen to Nedef.
    ''' </summary>
    Private Sub CistoBrowse()
        OdnovoGlava()
        If txtArt.Text.Trim <> "" Then
            PrikaziVoVert(lstCenDob.TekovnaRedica)

            If Konv.TxtVoInt(txtIDCen.Text) > 0 Then
                txtImeCen.Focus()
                'REM ova reset izvestuva po gore (vo poketokot shto ima akcija) 
                bTekOperac = TekOperac.Browse : SetDaliMozeEditOperac()

            Else
                'Neshto gi izbrka indeksite , :-( , Inaku raboti - dodadeno prvi Prikazvooverti(1), ponekogaja treba, ponekogaja ne

                PrikaziVoVert(1)

                If Konv.TxtVoInt(txtIDCen.Text) > 0 Then
                    txtImeCen.Focus()
                    'REM ova reset izvestuva po gore (vo poketokot shto ima akcija) 
                    bTekOperac = TekOperac.Browse : SetDaliMozeEditOperac()
                Else
                    OdnovoArt()

                End If

            End If
        Else
            OdnovoArt()
        End If
    End Sub

    ''' <summary>
    ''' Alias for a full reset of the screen.
    ''' </summary>
    Private Sub OdnovoArt()
        BlanPolinja()
    End Sub

    ''' <summary>
    ''' Nedef mode makes the panel read-only and clears the status label; the article code becomes
    ''' editable again and takes focus.
    ''' </summary>
    Private Sub AktivirajArt()
        bTekOperac = TekOperac.Nedef : SetDaliMozeEditOperac()
        txtArt.ReadOnly = False
        txtArt.Focus()
    End Sub
    ''' <summary>
    ''' Offers four reports: article price history, the selected list, all lists of the article, and
    ''' all lists of all articles.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikazOdKlasa()
        Dim wOpcii As String() = New String() {resTek.GetStrRob("istor-nabc-art"), resTek.GetStrRob("izbran-cen"), resTek.GetStrRob("site-cen-art"), resTek.GetStrRob("cen-site-art")}
        Dim wRedica As Integer = 1
        Dim wDob As String
        ' A True result with row 0 prints nothing.
        If Izbor.OpciiGrp("p-pecati", wOpcii, wRedica) Then
            If wRedica = 0 Then Exit Sub
        End If

        Select Case wRedica

            ' An empty article code and id 0 ask IzvSMR for all articles.
            Case 4
                IzvSMR.SMCenArtNab("G", "", 0)
            Case 3
                IzvSMR.SMCenArtNab("G", txtArt.Text.Trim, 0)

            Case 2

                ' The selected-list report needs a header id in the panel; otherwise only a
                ' message is shown.
                wDob = txtIDCen.Text.Trim
                If wDob <> "" Then
                    IzvSMR.SMCenArtNab("G", txtArt.Text.Trim, Konv.TxtVoInt(txtIDCen.Text))
                Else
                    Msg.Kazi("nedef-param-izv")
                End If

            Case 1

                If txtArt.Text.Trim <> "" Then
                    Try
                        ' Effective purchase-price history of the article, with today's local date
                        ' as both start and end.
                        IzvDM5.PreglEffNabCeni("G", txtArt.Text, True, Date.Today(), Date.Today(), "")

                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try
                Else
                    Msg.Kazi("nedef-param-izv")
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Validates a header before saving and returns False after showing a message for the first
    ''' rule it breaks; it may set Cen_ID_Zatvori to an existing list that can be closed instead of
    ''' refusing.
    ''' </summary>
    Private Function ProverkiPredAz(ByVal cGlavaDok As BazaTenokSMCenArtNab.SMCenArtNabGlava, ByRef Cen_ID_Zatvori As Integer) As Boolean
        ' Valid-to earlier than valid-from is always refused; equal dates pass.
        If cGlavaDok.Vazi_Do < cGlavaDok.Vazi_Od Then
            Msg.Kazi("vaznost-od-do-opseg")
            Return False
        End If

        Dim wEv1, wEv2 As Integer

        Dim wDattek As Date = DatVre.DatumNaServerot(True)
        ' A new header may not have either date before the server date, while an edited one is
        ' refused only when its valid-to lies before it.
        If bTekOperac = TekOperac.Nov AndAlso (cGlavaDok.Vazi_Do < wDattek OrElse cGlavaDok.Vazi_Od < wDattek) Then
            Msg.Kazi("nema-vns-star-datum")
            Return False

        ElseIf bTekOperac = TekOperac.Izmena AndAlso cGlavaDok.Vazi_Do < wDattek Then
            Msg.Kazi("nema-izm-star-datum")
            Return False

        End If

        'verojatno edna od funckciite idna akcija shto moze ja vnese e da ima obvrska da napravi preklop.

        If cGlavaDok.TipRedAkc = "A" Then
            ' With SmNabMaxDenoviIdnaAkcija set to 30, a list of type A may start at most 30 days
            ' after the server date, and day 31 is refused; zero or a negative value turns the
            ' rule off.
            If TekParam.SmNabMaxDenoviIdnaAkcija > 0 Then
                If wDattek.AddDays(TekParam.SmNabMaxDenoviIdnaAkcija) < cGlavaDok.Vazi_Od Then
                    Msg.Kazi("nedozv-idna-akcija")
                    Return False
                End If
            End If

            ' With SmNabMaxTraenjeDenoviAkcija set to 10 and valid-from on day 1, valid-to may go
            ' up to day 10; day 11 gives Od+10 <= Do and is refused.
            If TekParam.SmNabMaxTraenjeDenoviAkcija > 0 Then
                If cGlavaDok.Vazi_Od.AddDays(TekParam.SmNabMaxTraenjeDenoviAkcija) <= cGlavaDok.Vazi_Do Then
                    Msg.Kazi("nedozv-traenje-akcija")
                    Return False

                End If
            End If
        End If

        ' A negative price is always refused; a zero price is accepted only when
        ' TekParam.SMFaktC_Moze0 is "D".
        If cGlavaDok.CenaNab < 0 Then
            Msg.Kazi("nema-cena")
            Return False

        ElseIf cGlavaDok.CenaNab = 0 AndAlso TekParam.SMFaktC_Moze0 <> "D" Then
            Msg.Kazi("nema-cena")
            Return False

        End If

        wEv1 = 0
        wEv2 = 0
        ' ImaPreklopuvanje returns values in wEv1 and wEv2; a False result or a positive wEv1
        ' counts as a conflict. Only when wEv1 > 0 and wEv2 = 1 can MozeDaSeZatvoriCenDat name a
        ' list to close, and without such an id the save is refused with wEv1 appended to the
        ' message.
        If Not BazaTenokSMCenArtNab.ImaPreklopuvanje(cGlavaDok, wEv1, wEv2) OrElse wEv1 > 0 Then
            If wEv1 > 0 AndAlso wEv2 = 1 Then
                ' mozi ima opcija zatvori kako prethodnata i prodolzi.
                BazaTenokSMCenArtNab.MozeDaSeZatvoriCenDat(cGlavaDok, wEv1, Cen_ID_Zatvori)
            End If

            If Cen_ID_Zatvori <= 0 Then
                Msg.Kazi("preklop-so-cenovnik", ". " & wEv1.ToString)
                Return False
            End If

        End If

        Return True

    End Function

    ''' <summary>
    ''' Editing is allowed unless the displayed valid-to date is before the current server date.
    ''' </summary>
    Private Sub VidiDaliMozeEdit()

        bDaliMozeEdit = True
        If txtVaziDo.Value < DatVre.DatumNaServerot(True) Then bDaliMozeEdit = False

    End Sub
    ''' <summary>
    ''' Maps the mode to edit permission and label text: Izmena and Nov are editable, while Browse
    ''' and Nedef are read-only, with Nedef leaving the label empty.
    ''' </summary>
    Private Sub SetDaliMozeEditOperac()
        If bTekOperac = TekOperac.Izmena Then
            SetDaliMozeEdit(True) : lblTekOperac.Text = resTek.GetStrRob("akc-odbaza")

        ElseIf bTekOperac = TekOperac.Nov Then
            SetDaliMozeEdit(True) : lblTekOperac.Text = resTek.GetStrRob("akc-nov")

        ElseIf bTekOperac = TekOperac.Browse Then
            SetDaliMozeEdit(False) : lblTekOperac.Text = resTek.GetStrRob("akc-listanje")
        Else
            SetDaliMozeEdit(False) : lblTekOperac.Text = ""

        End If

    End Sub
    ''' <summary>
    ''' Keeps bDaliMozeEdit and the panel's read-only state in step; callers should use this rather
    ''' than setting either one alone.
    ''' </summary>
    Private Sub SetDaliMozeEdit(ByVal wMozeEdit As Boolean)
        bDaliMozeEdit = wMozeEdit
        PostaviReadOnlyGlava(Not bDaliMozeEdit)

    End Sub
    ''' <summary>
    ''' Applies read-only or editable state to every header and tier field and recolours the groups
    ''' to match.
    ''' </summary>
    Private Sub PostaviReadOnlyGlava(ByVal wReadOnly As Boolean)

        txtImeCen.ReadOnly = wReadOnly

        optRedoven.Enabled = Not wReadOnly
        optAkciski.Enabled = Not wReadOnly
        chkAktiven.Enabled = Not wReadOnly

        ' Date fields whose value is before the cached server date stay disabled even in edit
        ' modes, so a past valid-from cannot be changed while a future valid-to still can.
        If txtVaziOd.Value < bDenesNaServerot Then
            txtVaziOd.Enabled = False
        Else
            txtVaziOd.Enabled = Not wReadOnly
        End If
        If txtVaziDo.Value < bDenesNaServerot Then
            txtVaziDo.Enabled = False
        Else
            txtVaziDo.Enabled = Not wReadOnly
        End If


        If wReadOnly Then
            grboxTek.BackColor = Me.BojaPozadina
            grBox11.BackColor = Me.BojaPozadina
            grBox22.BackColor = Me.BojaPozadina
            grBox33.BackColor = Me.BojaPozadina
            grBox44.BackColor = Me.BojaPozadina
            grBox55.BackColor = Me.BojaPozadina

        Else
            grboxTek.BackColor = BojaEdit
            grBox11.BackColor = BojaEdit
            grBox22.BackColor = BojaEdit
            grBox33.BackColor = BojaEdit
            grBox44.BackColor = BojaEdit
            grBox55.BackColor = BojaEdit

        End If
        ' Labels and buttons inside the groups receive the group colour explicitly through
        ' GeneralnoOboiLbl.
        GeneralnoOboiLbl(grboxTek, grboxTek.BackColor)

        txtCenaNab.ReadOnly = wReadOnly

        txtRabat11.ReadOnly = wReadOnly
        optDodaj11.Enabled = Not wReadOnly
        optFors11.Enabled = Not wReadOnly
        txtRabat22.ReadOnly = wReadOnly
        optDodaj22.Enabled = Not wReadOnly
        optFors22.Enabled = Not wReadOnly
        txtRabat33.ReadOnly = wReadOnly
        optDodaj33.Enabled = Not wReadOnly
        OptFors33.Enabled = Not wReadOnly
        txtRabat44.ReadOnly = wReadOnly
        optDodaj44.Enabled = Not wReadOnly
        OptFors44.Enabled = Not wReadOnly
        txtRabat55.ReadOnly = wReadOnly
        optDodaj55.Enabled = Not wReadOnly
        OptFors55.Enabled = Not wReadOnly


        txtKolic44.ReadOnly = wReadOnly
        txtIznos44.ReadOnly = wReadOnly
        txtKolic55.ReadOnly = wReadOnly
        txtIznos55.ReadOnly = wReadOnly

        GeneralnoOboiLbl(grBox11, grboxTek.BackColor)
        GeneralnoOboiLbl(grBox22, grboxTek.BackColor)
        GeneralnoOboiLbl(grBox33, grboxTek.BackColor)
        GeneralnoOboiLbl(grBox44, grboxTek.BackColor)
        GeneralnoOboiLbl(grBox55, grboxTek.BackColor)
        grboxUslovi.BackColor = grboxTek.BackColor
        GeneralnoOboiLbl(grboxUslovi, grboxTek.BackColor)

    End Sub
    ''' <summary>
    ''' Before a mode switch, offers to save: in Nov only if a name was typed, in Izmena only if
    ''' editing is allowed; Browse and Nedef ask nothing. Answering yes saves through
    ''' IzvrsiObrabotka, which also resets the screen.
    ''' </summary>
    Private Sub PrasajSrediPotvrda()
        If bTekOperac = TekOperac.Izmena Then
            PrasajPriIzm()

        ElseIf bTekOperac = TekOperac.Nov Then
            PrasajPriNov()

        End If

    End Sub
    Private Sub PrasajPriNov()
        If txtImeCen.Text.Trim <> "" Then
            If Msg.Norrelor("dali-vnesi-nov-podatok", DaNe.Ne, True) Then IzvrsiObrabotka()
        End If

    End Sub

    Private Sub PrasajPriIzm()
        If Not bDaliMozeEdit Then Exit Sub
        If Msg.Norrelor("dali-vnesi-izmenet-podatok", DaNe.Ne, True) Then IzvrsiObrabotka()

    End Sub

    ''' <summary>
    ''' Nov and Izmena report the edit colour to the base form; other modes report the normal
    ''' processing background.
    ''' </summary>
    Protected Overrides Function BojaPozadinaAktuelna() As System.Drawing.Color
        If bTekOperac = TekOperac.Izmena OrElse bTekOperac = TekOperac.Nov Then
            Return BojaEdit
        Else
            Return BojaPozadinaObr
        End If
    End Function
    ''' <summary>
    ''' Recurses into controls whose type name is exactly "GroupBox" and recolours only those named
    ''' "Label" or "Button"; controls of any subclass type are matched by their own type name and so
    ''' are skipped.
    ''' </summary>
    Private Sub GeneralnoOboiLbl(ByVal MojContainer As Control, ByVal wBoja As Color)
        Dim MojKontrol As Control
        Dim StrVidKon As String

        For Each MojKontrol In MojContainer.Controls
            StrVidKon = MojKontrol.GetType.Name
            If StrVidKon = "GroupBox" Then
                GeneralnoOboiLbl(MojKontrol, wBoja)
            ElseIf StrVidKon = "Label" OrElse StrVidKon = "Button" Then
                MojKontrol.BackColor = wBoja
            End If
            'ostanatite gi shasha.
        Next

    End Sub
#Region "RABATI"



    ''' <summary>
    ''' Converts between check states and the D/N letters stored in the header; only "N" reads as
    ''' False, and any other text reads as True.
    ''' </summary>
    Private Function VoStr(ByVal wBoolean As Boolean) As String
        If wBoolean Then Return "D" Else Return "N"
    End Function
    Private Function VoBool(ByVal wStr As String) As Boolean
        If wStr = "N" Then Return False Else Return True

    End Function

    ''' <summary>
    ''' Each tier's two options are set as opposites from Dod_HierDob: N checks the force option,
    ''' anything else checks add. Percentages keep up to three decimals, so 5.125 stays 5.125 and
    ''' 5.0 shows as 5.
    ''' </summary>
    Private Sub PrikaziRabati(ByVal cGlavaCen As BazaTenokSMCenArtNab.SMCenArtNabGlava)

        txtRabat11.Text = cGlavaCen.RabatProc1.ToString("0.###")
        optDodaj11.Checked = VoBool(cGlavaCen.Dod_HierDob1) : optFors11.Checked = Not VoBool(cGlavaCen.Dod_HierDob1)

        txtRabat22.Text = cGlavaCen.RabatProc2.ToString("0.###")
        optDodaj22.Checked = VoBool(cGlavaCen.Dod_HierDob2) : optFors22.Checked = Not VoBool(cGlavaCen.Dod_HierDob2)

        txtRabat33.Text = cGlavaCen.RabatProc3.ToString("0.###")
        optDodaj33.Checked = VoBool(cGlavaCen.Dod_HierDob3) : OptFors33.Checked = Not VoBool(cGlavaCen.Dod_HierDob3)

        txtRabat44.Text = cGlavaCen.RabatProc4.ToString("0.###")
        optDodaj44.Checked = VoBool(cGlavaCen.Dod_HierDob4) : OptFors44.Checked = Not VoBool(cGlavaCen.Dod_HierDob4)

        txtRabat55.Text = cGlavaCen.RabatProc5.ToString("0.###")
        optDodaj55.Checked = VoBool(cGlavaCen.Dod_HierDob5) : OptFors55.Checked = Not VoBool(cGlavaCen.Dod_HierDob5)

        txtKolic44.Text = cGlavaCen.KolicDog4.ToString("0.###")
        txtKolic55.Text = cGlavaCen.KolicDog5.ToString("0.###")
        txtIznos44.Text = cGlavaCen.IznosDog4.ToString("0.###")
        txtIznos55.Text = cGlavaCen.IznosDog5.ToString("0.###")

    End Sub
    ''' <summary>
    ''' Copies the five tiers from the panel into the header; ByRef makes the values land in
    ''' CistaObrab's GlavaCen. Dod_HierRab is always empty and every tier marked active; Iskaz_Fra
    ''' is D for tiers 1 to 3 and N for tiers 4 and 5.
    ''' </summary>
    Private Sub DodeliRabati(ByRef cGlavaDok As BazaTenokSMCenArtNab.SMCenArtNabGlava)
        'Rabatite
        cGlavaDok.RabatProc1 = Konv.TxtVoDec(txtRabat11.Text)
        cGlavaDok.Dod_HierDob1 = VoStr(optDodaj11.Checked) : cGlavaDok.Dod_HierRab1 = "" : cGlavaDok.Iskaz_Fra1 = "D" : cGlavaDok.SmCenArtNabStaAktiven1 = "D"
        cGlavaDok.RabatProc2 = Konv.TxtVoDec(txtRabat22.Text)
        cGlavaDok.Dod_HierDob2 = VoStr(optDodaj22.Checked) : cGlavaDok.Dod_HierRab2 = "" : cGlavaDok.Iskaz_Fra2 = "D" : cGlavaDok.SmCenArtNabStaAktiven2 = "D"
        cGlavaDok.RabatProc3 = Konv.TxtVoDec(txtRabat33.Text)
        cGlavaDok.Dod_HierDob3 = VoStr(optDodaj33.Checked) : cGlavaDok.Dod_HierRab3 = "" : cGlavaDok.Iskaz_Fra3 = "D" : cGlavaDok.SmCenArtNabStaAktiven3 = "D"
        cGlavaDok.RabatProc4 = Konv.TxtVoDec(txtRabat44.Text)
        cGlavaDok.Dod_HierDob4 = VoStr(optDodaj44.Checked) : cGlavaDok.Dod_HierRab4 = "" : cGlavaDok.Iskaz_Fra4 = "N" : cGlavaDok.SmCenArtNabStaAktiven4 = "D"
        cGlavaDok.RabatProc5 = Konv.TxtVoDec(txtRabat55.Text)
        cGlavaDok.Dod_HierDob5 = VoStr(optDodaj55.Checked) : cGlavaDok.Dod_HierRab5 = "" : cGlavaDok.Iskaz_Fra5 = "N" : cGlavaDok.SmCenArtNabStaAktiven5 = "D"
        cGlavaDok.KolicDog4 = Konv.TxtVoDec(txtKolic44.Text)
        cGlavaDok.KolicDog5 = Konv.TxtVoDec(txtKolic55.Text)
        cGlavaDok.IznosDog4 = Konv.TxtVoDec(txtIznos44.Text)
        cGlavaDok.IznosDog5 = Konv.TxtVoDec(txtIznos55.Text)

    End Sub
#End Region


    ''' <summary>
    ''' Returns False whenever the screen was opened with an external article code.
    ''' </summary>
    Protected Overrides Function DaliMozePak() As Boolean
        If bSifraOdnadvor <> "" Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' On success shows the supplier name with its calculation group number and stores both; on
    ''' failure clears only the label, so bTekDobav and bTekPresmGrupa keep their earlier values.
    ''' </summary>
    Private Sub PrikaziDobav(ByVal wArt As String)
        Dim wPresmGrupa As Integer
        Dim wNazPresmGrupa As String
        Dim wImeKup As String
        Dim wIdKup As String
        If BazaTenokSMCenArtNab.DajDob_I_PresmGrupa(wArt, wIdKup, wImeKup, wPresmGrupa, wNazPresmGrupa) Then
            lbltxtImeKup.Text = wImeKup & " (obr.grupa:" & wPresmGrupa.ToString("0") & ")"
            bTekDobav = wIdKup
            bTekPresmGrupa = wPresmGrupa

        Else
            lbltxtImeKup.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Loads the article and, when it is flagged PrivLabel "D" or has IzvorNab "0", shows its
    ''' Specena as the foreign price together with the rate; otherwise it hides those fields.
    ''' </summary>
    Private Sub PrikaziDevCAkoTreba(ByVal wArt As String)

        Dim bObr As BazaArtikl
        Dim Greski As Greski
        Dim Ok As Boolean

        bObr = New BazaArtikl
        ' The flags are reset before the load, so a failed load leaves bTekPrivLabel at "N" and
        ' bTekIzvorNab empty.
        bTekPrivLabel = "N"
        bTekIzvorNab = ""

        Ok = bObr.Podigni(wArt, PodigniOpcii.Postoecki, Greski)


        If Ok Then
            With bObr
                If .PrivLabel = "D" OrElse .IzvorNab = "0" Then
                    lbltxtCenaEUR.Text = .Specena.ToString("0.######")
                    ' bTekPrivLabel becomes "D" in this branch even when only IzvorNab was "0".
                    bTekPrivLabel = "D" 'Dev tekovno. ima da go cuva.
                    bTekIzvorNab = .IzvorNab
                    PrikSkrijDevElem(True)
                Else
                    lbltxtCenaEUR.Text = ""
                    PrikSkrijDevElem(False)
                End If
            End With
        Else
            lbltxtCenaEUR.Text = ""
            PrikSkrijDevElem(False)
        End If

    End Sub

    ''' <summary>
    ''' Proposes a local price only when the price field is still zero: it is the foreign price
    ''' times the displayed rate, rounded to three decimals. For example, 1.2345 × 61.6 = 76.04520
    ''' is shown as 76.045.
    ''' </summary>
    Private Sub PredloziCenaDevAkoTreba()
        If bTekPrivLabel = "D" OrElse bTekIzvorNab = "0" Then 'Dev tekovno. ima da go cuva.
            'prvo proveri dali veke ima cena


            If Konv.TxtVoDec(txtCenaNab.Text) = 0 Then
                ' The foreign price is reloaded first, so the proposal uses the article's current
                ' Specena.
                PrikaziDevCAkoTreba(txtArt.Text)
                txtCenaNab.Text = Math.Round(Konv.TxtVoDec(lbltxtCenaEUR.Text) * Konv.TxtVoDec(lbltxtKursEUR.Text), 3).ToString("0.###")

            End If

        End If


    End Sub
    ''' <summary>
    ''' Shows or hides the rate and the foreign price as one unit.
    ''' </summary>
    Private Sub PrikSkrijDevElem(ByVal wVidliv As Boolean)
        lblKursEUR.Visible = wVidliv : lbltxtKursEUR.Visible = wVidliv
        lblCenaEUR.Visible = wVidliv : lbltxtCenaEUR.Visible = wVidliv


    End Sub

    ''' <summary>
    ''' A valid-from typed before the cached server date is raised to that date.
    ''' </summary>
    Private Sub txtVaziOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVaziOd.Validated
        If txtVaziOd.Value < bDenesNaServerot Then txtVaziOd.Value = bDenesNaServerot
    End Sub

    ''' <summary>
    ''' The same clamp applies to valid-to, so after leaving the field it can never be before the
    ''' cached server date.
    ''' </summary>
    Private Sub txtVaziDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVaziDo.Validated
        If txtVaziDo.Value < bDenesNaServerot Then txtVaziDo.Value = bDenesNaServerot
    End Sub

    ''' <summary>
    ''' Runs after commit and only warns: when PopolnetostSoCena reports "N", the returned date is
    ''' shown with the message.
    ''' </summary>
    Private Sub ProveriPopolnetost(ByVal wSifArt As String)
        Dim wPop As String = ""
        Dim wDt As Date

        If BazaTenokSMCenArtNab.PopolnetostSoCena(wSifArt, wPop, wDt) AndAlso wPop = "N" Then
            Msg.Kazi("ima-datumi-bez-cena", "." & "(" & wDt.ToShortDateString & ")")
        End If


    End Sub

    ''' <summary>
    ''' Opens the article's effective purchase-price history for today's local date; any error is
    ''' only shown.
    ''' </summary>
    Private Sub cmdIstorNabC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdIstorNabC.Click

        Try
            If txtArt.Text.Trim <> "" Then
                IzvDM5.PreglEffNabCeni("G", txtArt.Text, True, Date.Today(), Date.Today(), "")
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the supplier-conditions report for the article's supplier; nothing happens when the
    ''' lookup fails or returns an empty supplier code.
    ''' </summary>
    Private Sub cmdIstorDobC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdIstorDobC.Click
        Dim wIdDob As String
        Dim wImeDob As String
        Dim wPresmGrupa As Integer
        Dim wNazPresmGrupa As String


        Try
            If txtArt.Text.Trim <> "" Then
                If BazaTenokSMCenArtNab.DajDob_I_PresmGrupa(txtArt.Text.Trim, wIdDob, wImeDob, wPresmGrupa, wNazPresmGrupa) Then
                    If Konv.ObjVoStr(wIdDob).Trim = "" Then Exit Sub
                    IzvSMR.SMCenDob("G", wIdDob, 0)

                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

End Class
