' Maintains the SmCenDob headers and their per-group rabat rows for the code typed in txtKom. The
' upper grid lists every header loaded for that code, the middle group box shows and edits the
' selected header, and the lower grid holds one row per presm group with five rabat percentages.
' Validating the code loads everything and enters Browse. The three buttons switch bTekOperac, and
' SetDaliMozeEditOperac turns that state into bDaliMozeEdit and read-only fields. IzvrsiObrabotka
' checks dates and overlaps, then writes the header and rows in one SQL transaction; every save or
' cancel ends in BlanPolinja, which clears both grids and returns to Nedef.
Imports WTrgP.DatVre

Public Class ObrSMCenDob

    ''' <summary>
    ''' States for the form. Nedef means no code is active, Browse is read-only viewing, and Nov and
    ''' Izmena are the only states in which IzvrsiObrabotka saves anything.
    ''' </summary>
    Private Enum TekOperac
        Nedef
        Nov
        Izmena
        Browse
    End Enum

    Private bTekOperac As TekOperac

    ''' <summary>
    ''' Server date, read once in NacrtajEkran. It is the lower limit used by the date Validated
    ''' handlers and by PostaviReadOnlyGlava; later checks call DatumNaServerot again instead.
    ''' </summary>
    Private bDenesNaServerot As Date

    Private bImaPromena As Boolean
    ''' <summary>
    ''' Copy of the header last loaded by PrikaziVoVert, with OdBaza set to True; OdnovoGlava and
    ''' PrikaziVoVert reset OdBaza to False before anything else is loaded.
    ''' </summary>
    Private bBeseGlava As BazaTenokSMCenDob.SMCenDobGlava

    ''' <summary>
    ''' VidiDaliMozeEdit sets this after a header loads, and SetDaliMozeEdit overwrites it whenever
    ''' the state changes, so its meaning depends on which of the two ran last.
    ''' </summary>
    Private bDaliMozeEdit As Boolean 'ako vaznosta na maticniot cenovnik e do segasniot datum to ova vo ovaa obrabotka ne moze da se edita
    Private bDaliImaPromena As Boolean

    Private BojaEdit As Color = Color.FromArgb(224, 224, 224)

    ''' <summary>
    ''' Focus flags set by the Enter handlers wired in DodajHandleri; MozePreviewNavig reads them to
    ''' tell whether either grid holds focus.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private bGridAktivenCenDob As Boolean = False

    Private GreskaProv As New ErrorProvider

    ''' <summary>
    ''' A non-empty value means the form was opened for one fixed code; this also makes DaliMozePak
    ''' return False.
    ''' </summary>
    Private bSifraOdnadvor As String = ""
    Private WithEvents bTimer As Timer

    ''' <summary>
    ''' When a code is passed in, a 300 ms timer is started so that the code is entered only after
    ''' the form has finished building and loading.
    ''' </summary>
    Sub New(ByVal AktMoznost As String, ByVal wSifraOdnadvor As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        If wSifraOdnadvor <> "" Then
            bSifraOdnadvor = wSifraOdnadvor
            bTimer = New Timer
            bTimer.Interval = 300
            bTimer.Enabled = True

        End If
    End Sub

    Private Sub bTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        ' The timer is disabled first, so it fires only once. It then fills txtKom and sends an
        ' Enter keystroke to the focused control; any exception from SendKeys is swallowed.
        bTimer.Enabled = False
        Try
            txtKom.Text = bSifraOdnadvor
            SendKeys.Send(Chr(13))
        Catch ex As Exception
            'ne stoi nisto
        End Try
    End Sub

    ''' <summary>
    ''' Base-class hooks: no name or extra options, while cancel and print are offered. Cancel leads
    ''' to IzvrsiPonistuvanje and print to IzvrsiPrikazOdKlasa.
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
    ''' Builds the whole layout top to bottom: the code field, the header-list grid, the header
    ''' group box with its state buttons, and the wide group-rows grid. The column keys given to
    ''' DodajKolona here are the keys that Pole reads later, so renaming a column means updating
    ''' every Pole call.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim fontArial As New Font(TekProm.fontTekNum, 10)
        Dim fontArialBold As New Font(TekProm.fontTekNum, 10)
        Dim fontKont As New Font(TekProm.fontTek, 10)

        ' Cached once per build; PostaviReadOnlyGlava and the date Validated handlers compare
        ' against this value.
        bDenesNaServerot = DatumNaServerot(True)

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-otvkniz", TocnaVisina(), TekProm.fontTekNum, 9, 1280)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        KonfPrvGoreY = 2

        NovContainer(pnlLev)

        NovGroup(grboxOsn)

        DodPoleOpis("komint", 6, lblKom, txtKom, lblImeKom, 30)

        ZavrsiGroup(950)
        NovBezGroup()

        ' The grid is placed 4 pixels below grboxOsn. Its cell editors are form-level textboxes,
        ' which is why they are added to Me.Controls next to the grid further down.
        lstCenDob = New NasLstEd("cendob", 3, grboxOsn.Top + grboxOsn.Height + 4, 600, 140, Nothing, False, fontArialBold, fontKont)

        txtId1.Font = fontArialBold
        txtIme1.Font = fontArialBold
        txtVaziOd1.Font = fontArialBold
        txtVaziDo1.Font = fontArialBold
        txtRedAkc1.Font = fontArialBold
        txtAktiven1.Font = fontArialBold
        txtSifraPlak1.Font = fontArialBold

        With lstCenDob
            .PocniCrtanje()
            .SpecFontKoloni = True

            ' The column order here must match the order of the string array built in
            ' ProbajPopolniCen: prazen, ID, name, from, to, type, the Rok_Plak value and active.
            .DodajKolona("prazen", "", txtPrazen1, 100, False, Nothing)
            .DodajKolona("cendobid", "ID", txtId1, 60, False, Nothing)
            .DodajKolona("ime", resTek.GetStrRob("Ime"), txtIme1, 280, False, Nothing)
            .DodajKolona("vaziod", resTek.GetStrRob("vazi-od"), txtVaziOd1, 100, False, Nothing)
            .DodajKolona("vazido", resTek.GetStrRob("vazi-do"), txtVaziDo1, 100, False, Nothing)
            .DodajKolona("redakc", resTek.GetStrRob("krt-redakc"), txtRedAkc1, 50, False, Nothing)
            .DodajKolona("sifraplak", resTek.GetStrRob("krt-rok-plak"), txtSifraPlak1, 80, False, Nothing)
            .DodajKolona("aktiven", resTek.GetStrRob("m-aktiven"), txtAktiven1, 80, False, Nothing)

            .DodajRedica()

            .ZavrsiCrtanje()

            ' DodajHandleri is called here, after the editor textboxes have been given to the
            ' grid, so every editor's Enter event updates the focus flags.
            .PostaviCallBackRutini(AddressOf OdiVoNovRedCenDob)  'sekogash se zemaat itemite za vosposta
            DodajHandleri()

            .MozeBrisenjeRed = False
            .MozePodreduvanjeKoloni = False
            .Pocni()
        End With

        ' The grid and its editor textboxes are added to the form itself, not to a container.
        Me.Controls.AddRange(New Control() {lstCenDob, txtPrazen1, txtId1, txtIme1, txtVaziOd1, txtVaziDo1, txtRedAkc1, txtSifraPlak1, txtAktiven1})

        NovGroup(grboxTek)
        ' The header group box starts 4 pixels below the bottom of the header-list grid.
        grboxTek.Top = lstCenDob.Top + lstCenDob.Height + 4

        DodPole("id_naziv", 5, lblIDCen, txtIDCen)
        txtIDCen.BorderStyle = BorderStyle.FixedSingle
        txtIDCen.Font = New Font(TekProm.fontTekLat, txtIDCen.Font.Size, FontStyle.Regular)

        DodPoleDesnoBezLbl(20, txtImeCen, lblIDCen, 22)

        DodPole("vazi-od", 8, lblVaziOd, txtVaziOd)
        DodPoleDesnoTxt(1, 10, lblVaziOd, optRedoven)
        optRedoven.Text = resTek.GetStrRob("redoven")

        DodPole("vazi-do", 8, lblVaziDo, txtVaziDo)
        DodPoleDesnoTxt(1, 10, lblVaziDo, optAkciski)
        optAkciski.Text = resTek.GetStrRob("akciski")

        ' The three state buttons are stacked: cmdNovCen lines up with txtImeCen, and each
        ' following button's Top is the bottom of the one above it. Each button is also made 10
        ' pixels taller.
        DodPoleDesnoBezLbl(20, cmdNovCen, lblRokPlak, 45)
        With cmdNovCen
            .Top = txtImeCen.Top
            .Font = New Font(.Font.Name, Me.Font.Size + 3)

            .Height += 10
            .Text = resTek.GetStrRob("nov-cenovnik")
            .TabStop = False
        End With

        DodPole("rok-plak", 8, lblRokPlak, txtRokPlak)
        txtRokPlak.PostaviFormat(0, 0, 270)
        DodPoleDesnoTxt(1, 10, lblRokPlak, chkAktiven)
        chkAktiven.Text = resTek.GetStrRob("m-aktiven")
        ' The active checkbox is hidden, but OdnovoGlava and PrikaziVoVert still set it, and
        ' CistaObrab reads it into Aktiven.
        chkAktiven.Visible = False

        DodPoleDesnoBezLbl(20, cmdEditCen, lblRokPlak, 45)
        With cmdEditCen
            .Top = cmdNovCen.Top + cmdNovCen.Height
            .Height += 10

            .Font = New Font(.Font.Name, Me.Font.Size + 3)
            .Text = resTek.GetStrRob("izmena-cenovnik")
            .TabStop = False
        End With

        DodPoleDesnoBezLbl(20, cmdBrowse, lblRokPlak, 45)
        With cmdBrowse
            .Top = cmdEditCen.Top + cmdEditCen.Height
            .Height += 10
            .Font = New Font(.Font.Name, Me.Font.Size + 3)
            .Text = resTek.GetStrRob("listaj-cenovnik")
            .TabStop = False
        End With

        ' The state label sits level with cmdEditCen and is made over twice its height.
        ' SetDaliMozeEditOperac fills it with the text for the current state.
        DodPoleDesnoBezLbl(8, lblTekOperac, lblRokPlak, 68)
        With lblTekOperac
            .Height = .Height * 2 + 10
            .Top = cmdEditCen.Top
            .Font = New Font(.Font.Name, Me.Font.Size + 3)
            .Text = ""
        End With

        DodPole("kask-rabat-fra", 8, lblKaskFra, chkKaskFra)
        With lblKaskFra
            .Height = .Height + 7
        End With
        DodPoleDesno("rabat-nivo4-na-nivo", 2, lblNivo4, txtNivo4)
        With lblNivo4
            .Height = .Height + 7
            .Left = .Left - 30
            .Width = .Width + 30
        End With
        txtNivo4.PostaviFormat(0, 0, 3)
        DodPoleDesno("rabat-nivo5-na-nivo", 2, lblNivo5, txtNivo5)
        txtNivo5.PostaviFormat(0, 0, 4)
        ' lblNivo5 is placed 15 pixels to the right of txtNivo4, and txtNivo5 2 pixels after the
        ' widened label, so the two level fields sit side by side.
        lblNivo5.Left = txtNivo4.Left + txtNivo4.Width + 15
        With lblNivo5
            .Height = .Height + 7
            .Width = .Width + 30
        End With
        txtNivo5.Left = lblNivo5.Left + lblNivo5.Width + 2

        DodPoleDesnoBezLbl(20, cmdPrevzCen, lblKaskFra, 60)   'za da gi podesi koordinatite
        cmdPrevzCen.Text = resTek.GetStrRob("prevz-od-cen")

        NadoluTek(0.1)
        ' Sets the header defaults before the group box is closed. ZavrsiGroup may size the box
        ' from its controls.
        OdnovoGlava()

        ZavrsiGroup(950)

        Dim dWidth As Integer = 1000

        pnlDesen.Width = dWidth + 20

        ' In the group-rows grid, the presm and opis columns are created with True where every
        ' rabat column gets False. The five rabat editors share one format.
        lstCenGrOrg = New NasLstEd("cengr", 3, 355, dWidth, 145, Nothing, True, fontArialBold, fontKont)

        txtPresm.Font = fontArialBold
        txtOpis.Font = fontArialBold
        txtRabat11.Font = fontArialBold
        txtRabat22.Font = fontArialBold
        txtRabat33.Font = fontArialBold
        txtRabat44.Font = fontArialBold
        txtRabat55.Font = fontArialBold

        With lstCenGrOrg
            .PocniCrtanje()
            .SpecFontKoloni = True

            .DodajKolona("presm", resTek.GetStrRob("m-broj_presm_grupa"), txtPresm, 80, True, Nothing)
            .DodajKolona("opis", resTek.GetStrRob("m-opis"), txtOpis, 140, True, Nothing)
            .DodajKolona("rabat11", resTek.GetStrRob("m-rabat") & "% (1)", txtRabat11, 85, False, Nothing)
            txtRabat11.PostaviFormat(0, 2, 100)
            .DodajKolona("rabat22", resTek.GetStrRob("m-rabat") & "% (2)", txtRabat22, 85, False, Nothing)
            txtRabat22.PostaviFormat(0, 2, 100)
            .DodajKolona("rabat33", resTek.GetStrRob("m-rabat") & "% (3)", txtRabat33, 85, False, Nothing)
            txtRabat33.PostaviFormat(0, 2, 100)
            .DodajKolona("rabat44", resTek.GetStrRob("m-rabat") & "% (4)", txtRabat44, 85, False, Nothing)
            txtRabat44.PostaviFormat(0, 2, 100)
            .DodajKolona("rabat55", resTek.GetStrRob("m-rabat") & "% (5)", txtRabat55, 85, False, Nothing)
            txtRabat55.PostaviFormat(0, 2, 100)

            .DodajRedica()

            .ZavrsiCrtanje()

            ' OdiVoNovRed always returns True, so every row change in this grid is allowed.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)  'sekogash se zemaat itemite za vosposta
            .MozeBrisenjeRed = False

            .Pocni()
        End With

        Me.Controls.AddRange(New Control() {lstCenGrOrg, txtPresm, txtOpis, txtRabat11, txtRabat22, txtRabat33, txtRabat44, txtRabat55})

        DefContainer()

    End Sub

    ''' <summary>
    ''' Widens the form to fit the group-rows grid and aligns both group boxes with it. AktivirajKom
    ''' then leaves the form in Nedef with focus on txtKom.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        Me.Width = lstCenGrOrg.Width() + 20
        grboxOsn.Left = lstCenGrOrg.Left
        grboxTek.Left = lstCenGrOrg.Left
        TekstPoraki.Visible = False

        AktivirajKom()
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 600
    End Function

    ''' <summary>
    ''' Header-field focus clears both grid flags; Pole_Enter1 marks the group-rows grid and
    ''' Pole_EnterCenDob marks the header-list grid.
    ''' </summary>
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
        bGridAktivenCenDob = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
        bGridAktivenCenDob = False
    End Sub

    Private Sub Pole_EnterCenDob(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
        bGridAktivenCenDob = True
    End Sub

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    Private Function OdiVoNovRedCenDob(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

#Region " Izlez od " '(vo sekoja forma)

    ''' <summary>
    ''' Returns False while either grid's editor holds focus, as recorded by the Enter handlers.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Or bGridAktivenCenDob Then
            Return False
        Else
            Return True
        End If
    End Function

#End Region

    ''' <summary>
    ''' Header fields, header-list editors and group-row editors each get their own Enter handler.
    ''' txtPrazen1 is not wired, so focusing it leaves the flags as they were.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtKom.Enter, AddressOf Pole_Enter
        AddHandler txtImeCen.Enter, AddressOf Pole_Enter
        AddHandler txtVaziOd.Enter, AddressOf Pole_Enter
        AddHandler txtVaziDo.Enter, AddressOf Pole_Enter
        AddHandler txtRokPlak.Enter, AddressOf Pole_Enter
        AddHandler chkAktiven.Enter, AddressOf Pole_Enter
        AddHandler optRedoven.Enter, AddressOf Pole_Enter
        AddHandler optAkciski.Enter, AddressOf Pole_Enter
        AddHandler chkKaskFra.Enter, AddressOf Pole_Enter
        AddHandler txtNivo4.Enter, AddressOf Pole_Enter
        AddHandler txtNivo5.Enter, AddressOf Pole_Enter

        AddHandler txtId1.Enter, AddressOf Pole_EnterCenDob
        AddHandler txtIme1.Enter, AddressOf Pole_EnterCenDob
        AddHandler txtVaziOd1.Enter, AddressOf Pole_EnterCenDob
        AddHandler txtVaziDo1.Enter, AddressOf Pole_EnterCenDob
        AddHandler txtRedAkc1.Enter, AddressOf Pole_EnterCenDob
        AddHandler txtSifraPlak1.Enter, AddressOf Pole_EnterCenDob
        AddHandler txtAktiven1.Enter, AddressOf Pole_EnterCenDob

        AddHandler txtPresm.Enter, AddressOf Pole_Enter1
        AddHandler txtOpis.Enter, AddressOf Pole_Enter1
        AddHandler txtRabat11.Enter, AddressOf Pole_Enter1
        AddHandler txtRabat22.Enter, AddressOf Pole_Enter1
        AddHandler txtRabat33.Enter, AddressOf Pole_Enter1
        AddHandler txtRabat44.Enter, AddressOf Pole_Enter1
        AddHandler txtRabat55.Enter, AddressOf Pole_Enter1
    End Sub

#Region " Operacii "
#Region " Glavna obrabotka "
    '------------------------------------------------------------------Glavna-obrabotka/zapisuvanje
    Protected Overrides Sub IzvrsiObrabotka()
        ' An empty code does nothing. Browse and Nedef show the message keyed "nema-promeni" and
        ' reset the form, so only Nov and Izmena reach CistaObrab.
        If Trim(txtKom.Text) = "" Then
            Exit Sub
        End If

        If bTekOperac = TekOperac.Browse Or bTekOperac = TekOperac.Nedef Then
            Msg.Kazi("nema-promeni")
            BlanPolinja()
            Exit Sub
        End If

        ' The run button stays disabled for the whole save. BlanPolinja runs afterwards whether
        ' the save succeeded or not.
        cmdObrabotka.Enabled = False
        CistaObrab()
        cmdObrabotka.Enabled = True
        BlanPolinja()
    End Sub

    ''' <summary>
    ''' Builds a header from the fields, validates it, then writes it in one transaction. The steps
    ''' run in order: close an overlapping header if ProverkiPredAz found one, update an existing
    ''' header and delete its group rows, or insert a new one, and finally write all group rows. Any
    ''' failure rolls everything back.
    ''' </summary>
    Private Sub CistaObrab()
        If Not bDaliMozeEdit Then
            Msg.Kazi("vnes-pod-nedozvolen")
            Exit Sub
        End If

        Dim wGlava As BazaTenokSMCenDob.SMCenDobGlava
        Dim wTrans As System.Data.SqlClient.SqlTransaction
        Dim wCenZaZatvor As Integer
        Dim wPraka As String = ""

        ' An empty or zero ID gives SmCenDobId 0, which takes the insert path below; a positive ID
        ' takes the update path.
        wGlava.SmCenDobId = TxtVoInt(txtIDCen.Text)
        wGlava.Sifra_Kup = txtKom.Text.Trim
        wGlava.SmCenDob_Ime = txtImeCen.Text.Trim
        wGlava.Vazi_Od = txtVaziOd.Value
        wGlava.Vazi_Do = txtVaziDo.Value
        wGlava.Rok_Plak = TxtVoInt(txtRokPlak.Text)

        If optAkciski.Checked Then
            wGlava.TipRedAkc = "A"
        Else
            wGlava.TipRedAkc = "R"
        End If

        If chkAktiven.Checked Then
            wGlava.Aktiven = "D"
        Else
            wGlava.Aktiven = "N"
        End If

        ' ProverkiPredAz may return the ID of an overlapping header that may be closed.
        ' wCenZaZatvor starts at 0, which means no header is closed.
        If Not ProverkiPredAz(wGlava, wCenZaZatvor) Then
            Exit Sub
        End If

        Try
            wTrans = cn.BeginTransaction
            Dim uspesno As Boolean = True

            If wCenZaZatvor > 0 Then
                ' The overlapping header is ended one day before the new start. For example, a new
                ' header valid from day 10 closes the old one at day 9.
                uspesno = BazaTenokSMCenDob.ZatvoriCenDoDatum(wCenZaZatvor, wGlava.Sifra_Kup, wGlava.Vazi_Od.AddDays(-1), wTrans, wPraka)
            End If
            If uspesno Then
                If wGlava.SmCenDobId > 0 Then
                    uspesno = BazaTenokSMCenDob.IzmeniCenGlava(wGlava, wTrans, wPraka)
                    If uspesno Then
                        ' For an update, the old group rows are deleted before ZacuvajPoPresmGrupi
                        ' writes the whole grid again, so rows never pile up.
                        uspesno = BazaTenokSMCenDob.BrisiPoPresmGrupi(wGlava, wTrans, wPraka)
                    End If
                Else
                    uspesno = BazaTenokSMCenDob.ZacuvajCenGlava(wGlava, wTrans, wPraka)
                End If
            End If
            If uspesno Then
                uspesno = ZacuvajPoPresmGrupi(wGlava, wTrans, wPraka)
            End If

            If Not uspesno Then
                wTrans.Rollback()
                If wPraka <> "" Then
                    MsgBox(wPraka)
                End If
                Exit Sub
            End If

            wTrans.Commit()
            ' Runs only after the commit, to report periods left without conditions.
            ProveriPopolnetost(wGlava.Sifra_Kup)

        Catch ex As Exception
            ' The inner Try swallows a rollback failure, including the case where BeginTransaction
            ' itself threw and wTrans was never assigned.
            Try
                wTrans.Rollback()
            Catch exp As Exception

            End Try
            If wPraka <> "" Then
                MsgBox(wPraka)
            End If
            MsgBox(ex.Message)
        End Try
    End Sub

    Protected Overrides Sub IzvrsiPonistuvanje()
        BlanPolinja()
    End Sub
#End Region

    ''' <summary>
    ''' Empties both grids to a single blank row, resets the header to its defaults, and returns to
    ''' Nedef with focus on txtKom. The text in txtKom is kept.
    ''' </summary>
    Private Sub BlanPolinja()
        ListiOdnovo()
        OdnovoGlava()
        AktivirajKom()
    End Sub

    Private Sub OdnovoGlava()
        txtIDCen.Text = ""
        txtImeCen.Text = ""
        txtRokPlak.Text = ""
        optRedoven.Checked = True
        chkAktiven.Checked = True
        ' Defaults for a new header: valid from today up to MaxDatCen, regular type, active, and
        ' the cascade checkbox ticked.
        txtVaziOd.Value = Date.Today
        txtVaziDo.Value = MaxDatCen()
        chkKaskFra.Checked = True
        txtNivo4.Text = ""
        txtNivo5.Text = ""

        bImaPromena = False
        bBeseGlava.OdBaza = False
    End Sub

    Private Sub ListiOdnovo()
        With lstCenDob
            .PocniCrtanje()
            .BrisiLista()
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With

        With lstCenGrOrg
            .PocniCrtanje()
            .BrisiLista()
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub

    Protected Overrides Sub NaknPoPotv()
        AktivirajKom()
    End Sub
#End Region

    ''' <summary>
    ''' Fixed end date used as the default for txtVaziDo in OdnovoGlava.
    ''' </summary>
    Private Function MaxDatCen() As Date
        Return NapraviDatumVreme("31/12/2050", "00:00:00")
    End Function

    ''' <summary>
    ''' Loads every header for the code, enters Browse, shows row 1 in the header fields and loads
    ''' that header's group rows. Focus then moves into the header-list grid.
    ''' </summary>
    Private Sub txtKom_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKom.Validated
        Dim wSifKup As String

        wSifKup = txtKom.Text.Trim
        If wSifKup = "" Then
            Exit Sub
        End If

        txtKom.ReadOnly = False
        ProbajPopolniCen(wSifKup)

        bTekOperac = TekOperac.Browse
        SetDaliMozeEditOperac()

        PrikaziVoVert(1)
        ProbajPopolniPresmGrupi(wSifKup, 1, False)

        txtPrazen1.Focus()
    End Sub

    ''' <summary>
    ''' Rebuilds the header-list grid from PodigniCenGlava. When the load fails or returns Nothing,
    ''' only the trailing blank row is left, and that row is always appended last.
    ''' </summary>
    Private Sub ProbajPopolniCen(ByVal wSifKup As String)
        Dim iDen As Integer
        Dim rMaxDen As Integer
        Dim objDen() As String
        Dim bUspeh As Boolean
        Dim bPorakaSL As String
        Dim arrDokum() As BazaTenokSMCenDob.SMCenDobGlava

        With lstCenDob
            .PocniCrtanje()
            .BrisiLista()
            bPorakaSL = ""
            bUspeh = False
            If BazaTenokSMCenDob.PodigniCenGlava(wSifKup, arrDokum, bPorakaSL) Then
                If Not arrDokum Is Nothing Then
                    rMaxDen = arrDokum.Length - 1

                    Dim redica As Integer

                    For iDen = 0 To rMaxDen
                        redica = iDen

                        ' The first cell stays empty for the prazen column. Rok_Plak is written
                        ' into the column keyed sifraplak, and the IDs and Rok_Plak are formatted
                        ' with no decimals.
                        objDen = New String() {"", arrDokum(redica).SmCenDobId.ToString("0"), arrDokum(redica).SmCenDob_Ime _
                        , arrDokum(redica).Vazi_Od.ToShortDateString, arrDokum(redica).Vazi_Do.ToShortDateString _
                        , arrDokum(redica).TipRedAkc _
                        , arrDokum(redica).Rok_Plak.ToString("0") _
                        , arrDokum(redica).Aktiven}

                        lstCenDob.DodajRedica(objDen)

                    Next
                End If
            End If

            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()

        End With
    End Sub

    ''' <summary>
    ''' wRedica is 1-based. An index of 0 or less, or one past the row count, returns without
    ''' touching the fields. Otherwise the header is reset and reloaded from the ID in that row. If
    ''' the row has no ID, or txtKom does not convert to a positive integer, the fields are left at
    ''' their defaults.
    ''' </summary>
    Private Sub PrikaziVoVert(ByVal wRedica As Integer)
        Dim rRedica As Integer
        Dim iCen As Integer
        Dim bGlava As BazaTenokSMCenDob.SMCenDobGlava
        Dim bPraka As String

        If wRedica > 0 Then
            If wRedica > lstCenDob.BrojNaRedici Then
                Exit Sub
            End If
            bImaPromena = False
            bBeseGlava.OdBaza = False

            rRedica = TxtVoInt(lstCenDob.Pole("cendobid", wRedica))

            OdnovoGlava()
            If rRedica > 0 Then
                If TxtVoInt(txtKom.Text) > 0 Then
                    bPraka = ""
                    iCen = rRedica
                    If BazaTenokSMCenDob.PodigniCenGlava_1(txtKom.Text.Trim, iCen, bGlava, bPraka) Then
                        txtIDCen.Text = bGlava.SmCenDobId.ToString
                        txtImeCen.Text = bGlava.SmCenDob_Ime
                        txtRokPlak.Text = bGlava.Rok_Plak.ToString
                        If bGlava.TipRedAkc = "A" Then
                            optAkciski.Checked = True
                        Else
                            optRedoven.Checked = True
                        End If

                        If bGlava.Aktiven = "D" Then
                            chkAktiven.Checked = True
                        Else
                            chkAktiven.Checked = False
                        End If

                        txtVaziOd.Value = bGlava.Vazi_Od
                        txtVaziDo.Value = bGlava.Vazi_Do

                        bBeseGlava = bGlava
                        bBeseGlava.OdBaza = True

                        ' Editability is decided here by the loaded end date. Callers that then
                        ' change state overwrite it through SetDaliMozeEditOperac.
                        VidiDaliMozeEdit()

                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The grid reports a 0-based row, hence the +1. Rows are followed only in Browse, so moving
    ''' the cursor during Nov or Izmena does not overwrite the fields being edited.
    ''' </summary>
    Private Sub lstCenDob_VoNovaRedica(ByVal Kojaredica As Integer) Handles lstCenDob.VoNovaRedica
        If bTekOperac = TekOperac.Browse Then
            PrikaziVoVert(Kojaredica + 1)
            ProbajPopolniPresmGrupi(txtKom.Text.Trim, Kojaredica + 1, False)
        End If
    End Sub

    ''' <summary>
    ''' Any pending new or edited header is offered for saving first. In Nov, the group rows come
    ''' from PodigniCenStavki with ID -1, because wDaliNov is True.
    ''' </summary>
    Private Sub cmdNovCen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNovCen.Click
        PrasajSrediPotvrda()

        OdnovoGlava()
        If txtKom.Text.Trim <> "" Then
            txtImeCen.Focus()
            bTekOperac = TekOperac.Nov
            SetDaliMozeEditOperac()

            ProbajPopolniPresmGrupi(txtKom.Text.Trim, 0, True)  'podesuva broj presm

        Else
            OdnovoKom()
        End If
    End Sub

    Private Sub cmdEditCen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEditCen.Click
        PrasajSrediPotvrda()

        If txtKom.Text.Trim <> "" Then
            ' With no header shown, the grid is moved to row 1. DoEvents lets that move be
            ' processed before TekovnaRedica is read.
            If TxtVoInt(txtIDCen.Text) <= 0 Then
                lstCenDob.OdiNaRedicaKolona(1, "prazen", False)
                Application.DoEvents()
            End If
            PrikaziVoVert(lstCenDob.TekovnaRedica)
            If TxtVoInt(txtIDCen.Text) > 0 Then
                ' bDaliMozeEdit here still holds VidiDaliMozeEdit's result for the loaded end
                ' date. A header that ended before the server date falls back to Browse instead of
                ' Izmena.
                If Not bDaliMozeEdit Then
                    Msg.Kazi("vnes-pod-nedozvolen")
                    CistoBrowse()
                    Exit Sub
                End If

                txtImeCen.Focus()
                bTekOperac = TekOperac.Izmena
                SetDaliMozeEditOperac()

                ProbajPopolniPresmGrupi(txtKom.Text.Trim, lstCenDob.TekovnaRedica, False)

            Else
                CistoBrowse()
            End If
        Else
            OdnovoKom()
        End If

    End Sub

    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        PrasajSrediPotvrda()

        CistoBrowse()
    End Sub

    ''' <summary>
    ''' Shows the grid's current row. If that row has no header, it tries row 1, and if that is
    ''' empty too it resets the whole form through OdnovoKom.
    ''' </summary>
    Private Sub CistoBrowse()
        OdnovoGlava()
        If txtKom.Text.Trim <> "" Then
            PrikaziVoVert(lstCenDob.TekovnaRedica)
            If TxtVoInt(txtIDCen.Text) > 0 Then
                txtImeCen.Focus()
                bTekOperac = TekOperac.Browse
                SetDaliMozeEditOperac()

                ProbajPopolniPresmGrupi(txtKom.Text.Trim, lstCenDob.TekovnaRedica, False)
            Else
                PrikaziVoVert(1)
                If TxtVoInt(txtIDCen.Text) > 0 Then
                    txtImeCen.Focus()
                    bTekOperac = TekOperac.Browse
                    SetDaliMozeEditOperac()

                    ProbajPopolniPresmGrupi(txtKom.Text.Trim, 1, False)
                Else
                    OdnovoKom()
                End If
            End If

        Else
            OdnovoKom()
        End If
    End Sub

    Private Sub OdnovoKom()
        BlanPolinja()
    End Sub

    ''' <summary>
    ''' Sets Nedef, which locks the header fields through SetDaliMozeEditOperac, and gives focus
    ''' back to the code field.
    ''' </summary>
    Private Sub AktivirajKom()
        bTekOperac = TekOperac.Nedef
        SetDaliMozeEditOperac()
        txtKom.ReadOnly = False
        txtKom.Focus()
    End Sub

    ''' <summary>
    ''' Rebuilds the group-rows grid. With wDaliNov False it needs a valid 1-based row in the
    ''' header-list grid whose ID is non-zero; with wDaliNov True it loads ID -1. It does nothing at
    ''' all when txtKom does not convert to a positive integer.
    ''' </summary>
    Private Sub ProbajPopolniPresmGrupi(ByVal wSifKup As String, ByVal wRedica As Integer _
    , ByVal wDaliNov As Boolean)

        If TxtVoInt(txtKom.Text) <= 0 Then
            Exit Sub
        End If

        If Not wDaliNov Then
            If wRedica <= 0 Then
                Exit Sub
            End If
            If wRedica > lstCenDob.BrojNaRedici Then
                Exit Sub
            End If
        End If

        ' Rows are editable only when bDaliMozeEdit is True and the state is Nov or Izmena. In
        ' Browse, every loaded row is made read-only.
        Dim bMozeEdit As Boolean = bDaliMozeEdit
        If Not bMozeEdit Then
            bMozeEdit = False

        Else 'proveruvame dali ovaa obrabotka e vo fazata izmena ili vo fazata nov
            If bTekOperac <> TekOperac.Nov AndAlso bTekOperac <> TekOperac.Izmena Then
                bMozeEdit = False
            End If
        End If

        Dim iDen As Integer
        Dim rMaxDen As Integer
        Dim objDen() As String
        Dim bTipRed As String

        Dim bUspeh As Boolean
        Dim bPorakaSL As String
        Dim arrDokum() As BazaTenokSMCenDob.SMCenDobSta
        Dim bRedSta As String
        Dim bPod_CenID As Integer

        With lstCenGrOrg

            .PocniCrtanje()
            .BrisiLista()
            bPorakaSL = ""
            bUspeh = True
            bPod_CenID = 0

            If wDaliNov Then
                bUspeh = True
                bPod_CenID = -1

            Else
                bRedSta = lstCenDob.Pole("cendobid", wRedica).Trim
                If bRedSta = "" Then
                    bUspeh = False
                    bPod_CenID = 0
                Else
                    bPod_CenID = TxtVoInt(bRedSta)
                End If

                If bPod_CenID = 0 Then
                    bUspeh = False
                End If

            End If

            If bUspeh Then
                bUspeh = BazaTenokSMCenDob.PodigniCenStavki(wSifKup, bPod_CenID, arrDokum, bPorakaSL)
            End If

            If bUspeh Then

                If Not arrDokum Is Nothing Then
                    rMaxDen = arrDokum.Length - 1

                    Dim redica As Integer

                    For iDen = 0 To rMaxDen
                        redica = iDen

                        ' The row with group number 0 also carries the values shown in the header
                        ' group box: Dod_HierRab1 "N" clears the cascade checkbox, any other value
                        ' ticks it, and levels 4 and 5 fill txtNivo4 and txtNivo5.
                        If arrDokum(redica).Broj_PresmGrupa = 0 Then
                            bTipRed = resTek.GetStrRob("na-nivo-na-dob")

                            If ObjVoStr(arrDokum(redica).Dod_HierRab1) = "N" Then
                                chkKaskFra.Checked = False
                            Else
                                chkKaskFra.Checked = True
                            End If
                            txtNivo4.Text = arrDokum(redica).Dod_HierRab4
                            txtNivo5.Text = arrDokum(redica).Dod_HierRab5
                        Else
                            bTipRed = arrDokum(redica).Ime_PresmGrupa
                        End If

                        ' Rabat values use the format "0.##", so 12.5 shows as "12.5", 10 as "10"
                        ' and 7.125 as "7.13".
                        objDen = New String() {arrDokum(redica).Broj_PresmGrupa.ToString _
                        , bTipRed, arrDokum(redica).RabatProc1.ToString("0.##"), arrDokum(redica).RabatProc2.ToString("0.##") _
                        , arrDokum(redica).RabatProc3.ToString("0.##"), arrDokum(redica).RabatProc4.ToString("0.##") _
                        , arrDokum(redica).RabatProc5.ToString("0.##")}

                        lstCenGrOrg.DodajRedica(objDen)

                        lstCenGrOrg.ReadOnlyStavi(redica + 1, Not bMozeEdit)

                    Next
                End If

            End If

            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
            ' The blank rows are locked after drawing, and the current row's read-only state is
            ' refreshed so the cursor row matches.
            StaviReadOnlySitePrazniRedici()
            .OsveziTekRedReadOnly()

            .OsveziOdLista()
        End With

    End Sub

    ''' <summary>
    ''' Every row whose presm cell is blank is made read-only, including the trailing blank row, so
    ''' group rows cannot be typed in by hand.
    ''' </summary>
    Private Sub StaviReadOnlySitePrazniRedici()
        Dim iRed As Integer
        Dim rPresmGrupa As String

        With lstCenGrOrg
            Dim i As Integer = 1
            For iRed = i To .BrojNaRedici
                rPresmGrupa = .Pole("presm", iRed).Trim
                If rPresmGrupa = "" Then
                    .ReadOnlyStavi(iRed, True)
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Writes one SmCenDobSta per non-blank grid row, inside the caller's transaction. The loop
    ''' stops at the first failure and returns False. A grid with no group rows writes nothing and
    ''' returns True.
    ''' </summary>
    Private Function ZacuvajPoPresmGrupi(ByVal cGlavaDok As BazaTenokSMCenDob.SMCenDobGlava _
    , ByVal EdnaTrans As System.Data.SqlClient.SqlTransaction _
    , ByVal wPoraka As String) As Boolean
        Dim i As Integer
        Dim rMaxRed As Integer
        Dim rHierRab1 As String
        Dim rHierRabNiv4 As String
        Dim rHierRabNiv5 As String
        Dim cPresmGrupaRed As String
        Dim bVecePrejdeno As Boolean
        Dim cStavka As BazaTenokSMCenDob.SMCenDobSta
        Dim bStavkaUspeh As Boolean = True

        rMaxRed = lstCenGrOrg.BrojNaRedici
        ' These defaults apply to rows written before the row with group number 0 is reached. From
        ' that row onward, the cascade checkbox and txtNivo4 and txtNivo5 supply the values, so
        ' row order decides which rows use the defaults.
        rHierRab1 = "D"
        rHierRabNiv4 = "3"
        rHierRabNiv5 = "4"
        bVecePrejdeno = False

        For i = 1 To rMaxRed
            cPresmGrupaRed = lstCenGrOrg.Pole("presm", i).Trim
            If cPresmGrupaRed <> "" Then
                cStavka.Broj_PresmGrupa = TxtVoInt(cPresmGrupaRed)
                If cStavka.Broj_PresmGrupa = 0 Then
                    If Not bVecePrejdeno Then
                        bVecePrejdeno = True

                        If chkKaskFra.Checked Then
                            rHierRab1 = "D"
                        Else
                            rHierRab1 = "N"
                        End If
                        rHierRabNiv4 = txtNivo4.Text.Trim
                        rHierRabNiv5 = txtNivo5.Text.Trim
                    End If
                End If

                cStavka.Sifra_Plak = 0

                cStavka.RabatProc1 = ObjVoDec(lstCenGrOrg.Pole("rabat11", i))
                ' Levels 1 to 3 share rHierRab1 and Iskaz_Fra "D". Levels 4 and 5 take their own
                ' hierarchy values and Iskaz_Fra "N". Every level is written as active.
                cStavka.Dod_HierRab1 = rHierRab1
                cStavka.Dod_HierDob1 = ""
                cStavka.Iskaz_Fra1 = "D"
                cStavka.SmCenDobStaAktiven1 = "D"

                cStavka.RabatProc2 = ObjVoDec(lstCenGrOrg.Pole("rabat22", i))
                cStavka.Dod_HierRab2 = rHierRab1
                cStavka.Dod_HierDob2 = ""
                cStavka.Iskaz_Fra2 = "D"
                cStavka.SmCenDobStaAktiven2 = "D"

                cStavka.RabatProc3 = ObjVoDec(lstCenGrOrg.Pole("rabat33", i))
                cStavka.Dod_HierRab3 = rHierRab1
                cStavka.Dod_HierDob3 = ""
                cStavka.Iskaz_Fra3 = "D"
                cStavka.SmCenDobStaAktiven3 = "D"

                cStavka.RabatProc4 = ObjVoDec(lstCenGrOrg.Pole("rabat44", i))
                cStavka.Dod_HierRab4 = rHierRabNiv4
                cStavka.Dod_HierDob4 = ""
                cStavka.Iskaz_Fra4 = "N"
                cStavka.SmCenDobStaAktiven4 = "D"

                cStavka.RabatProc5 = ObjVoDec(lstCenGrOrg.Pole("rabat55", i))
                cStavka.Dod_HierRab5 = rHierRabNiv5
                cStavka.Dod_HierDob5 = ""
                cStavka.Iskaz_Fra5 = "N"
                cStavka.SmCenDobStaAktiven5 = "D"

                bStavkaUspeh = BazaTenokSMCenDob.ZacuvajCenStavki(cGlavaDok, cStavka, EdnaTrans, wPoraka)
                If Not bStavkaUspeh Then
                    If wPoraka <> "" Then
                        MsgBox(wPoraka)
                    End If
                    Exit For
                End If

            End If
        Next
        Return bStavkaUspeh
    End Function

    ''' <summary>
    ''' The choice index follows the order of wPonudi, from 1 to 4: the selected header, all headers
    ''' for the code, the index for the code, and the index for everything. A returned 0 cancels.
    ''' Choices 1 and 3 need a header ID or a code, and show the message keyed "nedef-param-izv"
    ''' when it is missing.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikazOdKlasa()
        Dim wPonudi() As String

        Dim wReturnVal As Integer = 1
        wPonudi = New String() {resTek.GetStrRob("izbran-cen"), resTek.GetStrRob("site-cen-kom") _
        , resTek.GetStrRob("index-cen-kom"), resTek.GetStrRob("index-cen-site")}

        If Izbor.OpciiGrp("p-pecati", wPonudi, wReturnVal) AndAlso wReturnVal = 0 Then
            Return
        End If

        If wReturnVal = 4 Then
            IzvSMR.SMCenDobIndex("G", "")

        ElseIf wReturnVal = 3 Then
            If txtKom.Text.Trim <> "" Then
                IzvSMR.SMCenDobIndex("G", txtKom.Text.Trim)
            Else
                Msg.Kazi("nedef-param-izv")
            End If

        ElseIf wReturnVal = 2 Then
            IzvSMR.SMCenDob("G", txtKom.Text.Trim, 0)

        Else
            Dim rCenID As String
            rCenID = txtIDCen.Text.Trim
            If rCenID <> "" Then
                IzvSMR.SMCenDob("G", txtKom.Text.Trim, TxtVoInt(txtIDCen.Text))
            Else
                Msg.Kazi("nedef-param-izv")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks run in order, and the first failure shows its message and returns False. An end date
    ''' before the start date is always rejected. Nov also rejects any date before the server date,
    ''' while Izmena rejects only an end date before it.
    ''' </summary>
    Private Function ProverkiPredAz(ByVal cGlavaDok As BazaTenokSMCenDob.SMCenDobGlava, ByRef Cen_ID_Zatvori As Integer) As Boolean
        If cGlavaDok.Vazi_Do < cGlavaDok.Vazi_Od Then
            Msg.Kazi("vaznost-od-do-opseg")
            Return False
        End If

        Dim wPreklopRab As Integer
        Dim wDaliDozvoleno As Integer
        Dim wDenesnenshiot As Date = DatumNaServerot(True)

        If bTekOperac = TekOperac.Nov Then
            If cGlavaDok.Vazi_Do < wDenesnenshiot Or cGlavaDok.Vazi_Od < wDenesnenshiot Then
                Msg.Kazi("nema-vns-star-datum")
                Return False
            End If
        End If

        If bTekOperac = TekOperac.Izmena Then
            If cGlavaDok.Vazi_Do < wDenesnenshiot Then
                Msg.Kazi("nema-izm-star-datum")
                Return False
            End If
        End If

        ' Type-A headers have two limits, each active only when the parameter is above 0. With a
        ' future-start limit of 30, a start 31 days after today fails and one 30 days after
        ' passes. With a length limit of 7, a header from day 0 to day 6 passes and one from day 0
        ' to day 7 fails.
        If cGlavaDok.TipRedAkc = "A" Then
            If TekParam.SmNabMaxDenoviIdnaAkcija > 0 Then
                If wDenesnenshiot.AddDays(TekParam.SmNabMaxDenoviIdnaAkcija) < cGlavaDok.Vazi_Od Then
                    Msg.Kazi("nedozv-idna-akcija")
                    Return False
                End If
            End If
            If TekParam.SmNabMaxTraenjeDenoviAkcija > 0 Then
                If cGlavaDok.Vazi_Od.AddDays(TekParam.SmNabMaxTraenjeDenoviAkcija) <= cGlavaDok.Vazi_Do Then
                    Msg.Kazi("nedozv-traenje-akcija")
                    Return False
                End If
            End If
        End If

        wPreklopRab = 0 'treba da se stavi 0
        wDaliDozvoleno = 0 '0 - ne, 1 - dozvoleno
        ' The block is entered when ImaPreklopuvanje returns False or reports an overlapping ID.
        ' The header is accepted only if Cen_ID_Zatvori is positive afterwards, and it can only be
        ' filled when wDaliDozvoleno is 1. When ImaPreklopuvanje returns False with no ID, the
        ' save fails with ". 0" appended to the message, unless Cen_ID_Zatvori already held a
        ' positive value.
        If Not BazaTenokSMCenDob.ImaPreklopuvanje(cGlavaDok, wPreklopRab, wDaliDozvoleno) OrElse wPreklopRab > 0 Then
            If wPreklopRab > 0 Then
                If wDaliDozvoleno = 1 Then
                    BazaTenokSMCenDob.MozeDaSeZatvoriCenDat(cGlavaDok, wPreklopRab, Cen_ID_Zatvori)
                End If
            End If
            If Cen_ID_Zatvori <= 0 Then
                Msg.Kazi("preklop-so-cenovnik", ". " & wPreklopRab.ToString)
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Reads a fresh server date. A header whose end date is earlier than that date is not
    ''' editable; one ending today still is.
    ''' </summary>
    Private Sub VidiDaliMozeEdit()
        bDaliMozeEdit = True
        If txtVaziDo.Value < DatumNaServerot(True) Then
            bDaliMozeEdit = False
        End If
    End Sub
    ''' <summary>
    ''' Nov and Izmena unlock the header fields; Browse and Nedef lock them. Each state also sets
    ''' its own label text.
    ''' </summary>
    Private Sub SetDaliMozeEditOperac()
        If bTekOperac = TekOperac.Izmena Then
            SetDaliMozeEdit(True)
            lblTekOperac.Text = resTek.GetStrRob("akc-odbaza")
        ElseIf bTekOperac = TekOperac.Nov Then
            SetDaliMozeEdit(True)
            lblTekOperac.Text = resTek.GetStrRob("akc-nov")
        ElseIf bTekOperac = TekOperac.Browse Then
            SetDaliMozeEdit(False)
            lblTekOperac.Text = resTek.GetStrRob("akc-listanje")

        Else
            SetDaliMozeEdit(False)
            lblTekOperac.Text = ""
        End If
    End Sub

    Private Sub SetDaliMozeEdit(ByVal wMozeEdit As Boolean)
        bDaliMozeEdit = wMozeEdit
        PostaviReadOnlyGlava(Not bDaliMozeEdit)
    End Sub

    Private Sub PostaviReadOnlyGlava(ByVal wReadOnly As Boolean)
        txtImeCen.ReadOnly = wReadOnly
        txtRokPlak.ReadOnly = wReadOnly
        optRedoven.Enabled = Not wReadOnly
        optAkciski.Enabled = Not wReadOnly
        chkAktiven.Enabled = Not wReadOnly

        ' Dates before the cached server date stay disabled even in edit states, so a header that
        ' has already started keeps its start date.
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

        chkKaskFra.Enabled = Not wReadOnly
        txtNivo4.Enabled = Not wReadOnly
        txtNivo5.Enabled = Not wReadOnly

        If wReadOnly Then
            grboxTek.BackColor = BojaPozadina()
        Else
            grboxTek.BackColor = BojaEdit
        End If
        ' Colours every Label and Button in the group box, including those inside nested group
        ' boxes, to match the new background.
        GeneralnoOboiLbl(grboxTek, grboxTek.BackColor)
    End Sub

    ''' <summary>
    ''' Runs before each state button acts. A confirmed save ends in BlanPolinja, which empties both
    ''' grids and returns to Nedef before the calling button continues.
    ''' </summary>
    Private Sub PrasajSrediPotvrda()
        If bTekOperac = TekOperac.Izmena Then
            PrasajPriIzm()
        ElseIf bTekOperac = TekOperac.Nov Then
            PrasajPriNov()
        End If
    End Sub

    Private Sub PrasajPriNov()
        ' A new header is offered for saving only if a name or a non-zero Rok_Plak was entered.
        If Trim(txtImeCen.Text) <> "" OrElse TxtVoInt(txtRokPlak.Text) <> 0 Then
            If Msg.Norrelor("dali-vnesi-nov-podatok", DaNe.Ne, True) Then
                IzvrsiObrabotka()
            End If
        End If
    End Sub

    Private Sub PrasajPriIzm()
        If Not bDaliMozeEdit Then
            Exit Sub
        End If

        If Msg.Norrelor("dali-vnesi-izmenet-podatok", DaNe.Ne, True) Then
            IzvrsiObrabotka()
        End If
    End Sub

    Protected Overrides Function BojaPozadinaAktuelna() As Color
        If bTekOperac = TekOperac.Izmena OrElse bTekOperac = TekOperac.Nov Then
            Return BojaEdit
        Else
            Return ObrOpst.BojaPozadinaObr
        End If
    End Function
    ''' <summary>
    ''' Matches by exact type name, so only controls whose runtime type is named Label, Button or
    ''' GroupBox are affected; subclasses with other names are skipped.
    ''' </summary>
    Private Sub GeneralnoOboiLbl(ByVal MojContainer As Control, ByVal wBoja As Color)
        Dim ctrl As Control
        Dim tipKont As String

        For Each ctrl In MojContainer.Controls
            tipKont = ctrl.GetType.Name
            If tipKont = "GroupBox" Then
                GeneralnoOboiLbl(ctrl, wBoja)
            ElseIf tipKont = "Label" OrElse tipKont = "Button" Then
                ctrl.BackColor = wBoja
            End If
        Next
    End Sub

    Protected Overrides Function DaliMozePak() As Boolean
        If bSifraOdnadvor <> "" Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Both date fields are raised to the cached server date when left earlier than it.
    ''' </summary>
    Private Sub txtVaziOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVaziOd.Validated
        If txtVaziOd.Value < bDenesNaServerot Then
            txtVaziOd.Value = bDenesNaServerot
        End If
    End Sub

    Private Sub txtVaziDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVaziDo.Validated
        If txtVaziDo.Value < bDenesNaServerot Then
            txtVaziDo.Value = bDenesNaServerot
        End If
    End Sub

    ''' <summary>
    ''' Called after a commit. When PopolnetostSoCena succeeds and reports "N", the message keyed
    ''' "ima-datumi-bez-usl" is shown with the returned date in parentheses.
    ''' </summary>
    Private Sub ProveriPopolnetost(ByVal wSifKup As String)
        Dim wDaliPopolnet As String
        Dim wDat As Date

        wDaliPopolnet = ""

        If BazaTenokSMCenDob.PopolnetostSoCena(wSifKup, wDaliPopolnet, wDat) Then
            If wDaliPopolnet = "N" Then
                Msg.Kazi("ima-datumi-bez-usl", ".(" & wDat.ToShortDateString & ")")
            End If

        End If
    End Sub

End Class
