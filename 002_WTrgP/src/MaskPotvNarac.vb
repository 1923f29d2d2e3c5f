' Builds a data-entry form around the BazaNaracki object held in MojNar, with header text boxes,
' check-box/date pairs and an editable grid of article lines. Data moves in two directions. The
' DodeliOdObj event fills every control and rebuilds the grid through MojNar_DodeliOdObj and
' DodeliMatStavki, while each Validated or CheckedChanged handler writes one field back to MojNar.
' Grid edits go through IzlezOdPole, which fills a default price, recomputes the pallet column and
' refreshes the totals in txtVredn and txtPaleti. DrugoProveriAkc copies the total and rebuilds
' MojNar.Stavki from the rows in TekTabela, the table every grid routine shares.
Imports ADODB
Imports System.Data.SqlClient
Public Class MaskPotvNarac

    ''' <summary>
    ''' Form width, also used in OtvoriLista to stretch the grid across the whole form; VisinaForma
    ''' is the height passed to OpstiPodatociForma.
    ''' </summary>
    Const SirinaForma As Integer = 910
    Const VisinaForma As Integer = 610
    ''' <summary>
    ''' Set only while MojNar_DodeliOdObj loads the check boxes, so their CheckedChanged handlers do
    ''' not stamp today's date over loaded values.
    ''' </summary>
    Dim bSeLoadira As Boolean = False
    ''' <summary>
    ''' Parameter values read once when the form is created. RoNarOe and RoNarDok fill MojNar's two
    ''' codes when they are blank, label the form and select the document that gets printed.
    ''' </summary>
    Dim RoNarOe As String = TekParam.ZemiStr("rnar_oe")
    Dim RoNarDok As String = TekParam.ZemiStr("rnar_dok")
    Dim RoNarZal As String = TekParam.ZemiStr("rnar_zal")

    Dim resMat As ResN = ResNasi.ResMatDaj
    ''' <summary>
    ''' True while focus is in the grid; Pole_Enter1 sets it, Pole_Enter clears it, and
    ''' MozePreviewNavig reads it.
    ''' </summary>
    Dim bGridAktiven As Boolean = False
    ''' <summary>
    ''' Backing table for the grid, created in OtvoriLista. DodeliMatStavki fills it, and PresmSuma
    ''' and ProveriStavki read it.
    ''' </summary>
    Dim TekTabela As DataTable
    ''' <summary>
    ''' Declared WithEvents so MojNar_DodeliOdObj can handle the object's DodeliOdObj event.
    ''' </summary>
    Dim WithEvents MojNar As BazaNaracki
    ''' <summary>
    ''' Optional starting number from the caller. txtBroj_Nar_Enter uses it once for an empty number
    ''' field and then clears it, so later entries fall back to MojNar.SledenBroj.
    ''' </summary>
    Dim bOpcPocNarac As String

#Region "Nacrtaj Ekran - ovaa e ubava"
    ''' <summary>
    ''' The base constructor receives the same object that is stored in MojNar after
    ''' InitializeComponent.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaNaracki, ByVal AktMoznost As String, ByVal OpcPocNarac As String)
        MyBase.New(LokObj, True, AktMoznost)
        InitializeComponent()
        MojNar = LokObj
        bOpcPocNarac = OpcPocNarac
    End Sub

    Protected Overrides Sub NacrtajEkran()

        Dim MaliFont As System.Drawing.Font
        Dim ToolTipKom As New ToolTip
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("qwe", VisinaForma, TekProm.fontTekNum, 9, SirinaForma)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'lbl outlook na ekranot
        NovGroup(grboxOsn)

        DodPole("m-brdok", 6, lblBroj_Nar, txtBroj_Nar)
        DodPoleOpis("mp-Sifra_dob", 6, lblSifra_kup, txtSifra_kup, lblImeKup, 30)
        DodPole("dogov-profra", 12, lblDogovor, txtDogovor)
        DodPoleDesno("p-dat_dog", 8, lblDatum_dok, txtDatum_dok)

        DodPole("nacin-plak", 4, lblPlakOpis, txtPlakOpis)
        DodPoleDesno("vredn-nar", 10, lblVredn, txtVredn)

        lblOpisStatNar.Text = modPrv.resTek.GetStrRob("real-ne-otkaz")
        DodPoleOpis("status", 2, lblStatNar, txtStatNar, lblOpisStatNar, 15)

        ' Each dated field pairs a check box with a date box placed beside the same label. The
        ' check box decides whether the date box is enabled, as applied in SpecVoMaskaDozvoli and
        ' the CheckedChanged handlers.
        DodPole("ocek-prist", 4, lblDat_Ocek_Dali, chkDat_Ocek_Dali)
        DodPoleDesnoBezLbl(9, txtDat_Ocek, lblDat_Ocek_Dali, 20)

        DodPole("utov-na", 4, lblDat_Utov_Dali, chkDat_Utov_Dali)
        DodPoleDesnoBezLbl(9, txtDat_Utov, lblDat_Utov_Dali, 20)

        DodPole("rok-po-utov", 4, lblRok, txtRok)
        DodPoleDesnoBezLbl(9, txtDat_Plak, lblRok, 20)
        ' Computed right away so the payment date box shows a value on first display, using
        ' whatever Rok and Dat_Utov_Dali MojNar holds at this point.
        PresmDat_Plak()


        DodPole("prist-na", 4, lblDat_Pristig_Dali, chkDat_Pristig_Dali)
        DodPoleDesnoBezLbl(9, txtDat_Pristig, lblDat_Pristig_Dali, 20)

        DodPole("vet-broj", 4, lblVet_Broj_Dali, chkVet_Broj_Dali)
        DodPoleDesnoBezLbl(19, txtVet_Broj, lblVet_Broj_Dali, 20)
        DodPoleDesnoBezLbl(9, txtDat_Vet_Vazn, lblVet_Broj_Dali, 40)

        DodPole("vozilo-kont", 12, lblVozilo_Kont, txtVozilo_Kont)
        DodPoleDesno("mp-paleti", 10, lblPaleti, txtPaleti)
        ZavrsiGroup(600)

        Dim TopVred As Integer
        ' The two small labels sit at x=620 relative to the row of lblDogovor, one 5 pixels above
        ' it and one 18 pixels below, and are kept out of the tab order.
        TopVred = lblDogovor.Top
        MaliFont = New Font(TekProm.fontTekNum, 9)

        lblOeNar.Location = New Point(620, TopVred - 5)
        lblOeNar.Text = RoNarOe & "-" & RoNarDok
        lblOeNar.AutoSize = True
        lblOeNar.Font = MaliFont
        lblOeNar.TabStop = False
        Controls.Add(lblOeNar)

        lblOsvezi.Location = New Point(620, TopVred + 18)
        lblOsvezi.Text = modPrv.resTek.GetStrRob("OsveziTabela")
        lblOsvezi.AutoSize = True
        lblOsvezi.Font = MaliFont
        lblOsvezi.TabStop = False
        Controls.Add(lblOsvezi)

        txtBroj_Nar.DelOdKluc = True
        OtvoriLista()
    End Sub

    Private Sub OtvoriLista()
        Dim TekTabelaINaz As String = "Az_PotvNarac"

        ' The grid sits at y=340 under the header group, 195 pixels high.
        pnlIzv = New NasEditGrid(Me, Me, TekTabelaINaz)
        pnlIzv.Location = New Point(0, 340)
        pnlIzv.Size = New Size(SirinaForma, 195)
        Me.Controls.Add(pnlIzv)
        ' Handlers are attached only now because one of them goes on pnlIzv, which exists only
        ' from the lines above.
        DodajHandleri()

        Dim TabelaPlusVo As New DataSet
        ' Column names must match those read in DodeliMatStavki, PaletiRed, VidiCena, PresmSuma
        ' and ProveriStavki; IzlezOdPole compares them lower-cased, so Sifra_Art arrives there as
        ' sifra_art.
        TekTabela = New DataTable(TekTabelaINaz)
        Dim TekKol As DataColumn

        TekKol = New DataColumn("Sifra_Art", GetType(System.String))
        TekTabela.Columns.Add(TekKol)
        TekKol = New DataColumn("ImeArt", GetType(System.String))
        TekTabela.Columns.Add(TekKol)
        TekKol = New DataColumn("EdMera", GetType(System.String))
        TekTabela.Columns.Add(TekKol)
        TekKol = New DataColumn("Naracka", GetType(System.Decimal))
        TekTabela.Columns.Add(TekKol)
        TekKol = New DataColumn("DokCena", GetType(System.Decimal))
        TekTabela.Columns.Add(TekKol)
        TekKol = New DataColumn("ImaKomerc", GetType(System.Decimal))
        TekTabela.Columns.Add(TekKol)
        TekKol = New DataColumn("ImaBroevi", GetType(System.Decimal))
        TekTabela.Columns.Add(TekKol)

        TekKol = New DataColumn("Paleti", GetType(System.Decimal))
        TekTabela.Columns.Add(TekKol)

        TabelaPlusVo.Tables.Add(TekTabela)

        Try
            ' IzlezOdPole is the callback for leaving a cell and SprovediFunk the callback for key
            ' presses. Any exception during grid setup is shown in a message box instead of
            ' propagating.
            pnlIzv.PostTekRep(TabelaPlusVo, AddressOf IzlezOdPole, AddressOf SprovediFunk)
            pnlIzv.Startuvaj()
            ' When this parameter is L, the article-name column gets the form's numeric font.
            If TekParam.P_KirLatImeArt = "L" Then
                pnlIzv.PostaviFontKolona("ImeArt", TekProm.fontTekNum)
            End If

            pnlIzv.Show()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

#End Region

#Region " Razno"
    ''' <summary>
    ''' Every header box shares Pole_Enter, which marks the grid inactive and locks txtDat_Plak;
    ''' entering the grid sets the flag back through Pole_Enter1.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtBroj_Nar.Enter, AddressOf Pole_Enter
        AddHandler txtDogovor.Enter, AddressOf Pole_Enter
        AddHandler txtSifra_kup.Enter, AddressOf Pole_Enter
        AddHandler txtDatum_dok.Enter, AddressOf Pole_Enter
        AddHandler txtPlakOpis.Enter, AddressOf Pole_Enter
        AddHandler txtStatNar.Enter, AddressOf Pole_Enter
        AddHandler txtDat_Ocek.Enter, AddressOf Pole_Enter
        AddHandler txtDat_Pristig.Enter, AddressOf Pole_Enter
        AddHandler txtDat_Utov.Enter, AddressOf Pole_Enter
        AddHandler txtVet_Broj.Enter, AddressOf Pole_Enter
        AddHandler txtDat_Vet_Vazn.Enter, AddressOf Pole_Enter
        AddHandler txtVozilo_Kont.Enter, AddressOf Pole_Enter
        AddHandler txtRok.Enter, AddressOf Pole_Enter

        AddHandler pnlIzv.Enter, AddressOf Pole_Enter1

    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As EventArgs)
        ' txtDat_Plak is filled only by PresmDat_Plak in this form, so it is disabled again
        ' whenever focus moves to a header field.
        txtDat_Plak.Enabled = False
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = True
    End Sub


#End Region

#Region "Override"

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function
    ''' <summary>
    ''' Preview navigation is offered only while focus is outside the grid.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function
    Protected Overrides Sub DrugoLoad()
        ForsirajNajlevo()
        ' Setting ActiveControl moves focus into the number field, so its Enter handler can
        ' propose a number at once.
        Me.ActiveControl = txtBroj_Nar
    End Sub
    Protected Overrides Sub OdPocetok()
        ' Resets MojNar, then copies its state into every control and the grid. Focus returns to
        ' the number field only if that field can accept it.
        MojNar.Odnovo()
        MojNar_DodeliOdObj()
        If txtBroj_Nar.Visible And txtBroj_Nar.Enabled Then Me.ActiveControl = txtBroj_Nar
    End Sub
#End Region

#Region "Baza Naracki"
    ''' <summary>
    ''' Runs on MojNar's DodeliOdObj event and from OdPocetok. Text and date boxes are filled first.
    ''' The check boxes are then set under bSeLoadira, so their handlers only sync flags and Enabled
    ''' states. SpecVoMaskaDozvoli re-applies the enable rules, and PresmDat_Plak recomputes the
    ''' payment date from the loaded Rok and loading date.
    ''' </summary>
    Private Sub MojNar_DodeliOdObj() Handles MojNar.DodeliOdObj
        With MojNar
            txtBroj_Nar.Text = .Broj_Nar
            txtDogovor.Text = .Identif_Br
            txtSifra_kup.Text = .Sifra_Kup
            txtDatum_dok.Value = .Datum_dok
            txtPlakOpis.Text = .PlakOpis
            txtStatNar.Text = .StatNar
            txtDat_Ocek.Value = .Dat_Ocek
            txtDat_Pristig.Value = .Dat_Pristig
            txtDat_Utov.Value = .Dat_Utov
            txtVet_Broj.Text = .Vet_Broj
            txtDat_Vet_Vazn.Value = .Dat_Vet_Vazn
            txtVozilo_Kont.Text = .Vozilo_Kont
            txtRok.Text = .Rok.ToString

            bSeLoadira = True
            chkDat_Ocek_Dali.Checked = MojNar.Dat_Ocek_Dali
            chkDat_Pristig_Dali.Checked = MojNar.Dat_Pristig_Dali
            chkDat_Utov_Dali.Checked = MojNar.Dat_Utov_Dali
            chkVet_Broj_Dali.Checked = MojNar.Dat_Vet_Vazn_Dali
            bSeLoadira = False
            SpecVoMaskaDozvoli()
            PresmDat_Plak()
            ' Kept disabled after loading because its value is derived, not typed.
            txtDat_Plak.Enabled = False

        End With

        ' The grid is rebuilt after the header so that PresmSuma totals the freshly loaded lines.
        DodeliMatStavki()
        PresmSuma()
    End Sub

    ''' <summary>
    ''' Clears the grid and adds one row per element of MojNar.Stavki. A non-empty STImeMat is
    ''' preferred over STImeArt, and a non-empty STEdMera over STSEdmera. ImaKomerc, ImaBroevi and
    ''' the pallet count are filled only when the article lookup by code succeeds; otherwise those
    ''' cells are left unset.
    ''' </summary>
    Private Sub DodeliMatStavki()
        Dim Brojac As Integer
        Dim DoKraj As Integer
        Dim TekSifra As String
        Dim RedSt As DataRow
        Dim BrGrid As Integer = -1
        Dim GreskiMat As Greski
        Dim MatZapisi As BazaArtikl

        pnlIzv.Izbrisi()
        ' With no lines at all, the grid still gets one blank row for input.
        If MojNar.Stavki Is Nothing Then
            pnlIzv.DodajPrazenRed()
            Exit Sub
        End If
        ' UBound gives the last index, so three lines loop from 0 to 2.
        DoKraj = UBound(MojNar.Stavki)

        Try
            With MojNar
                For Brojac = 0 To DoKraj
                    TekSifra = .Stavki(Brojac).STSifra_Art

                    ' BrGrid starts at -1, so it equals Brojac on every pass.
                    BrGrid = BrGrid + 1
                    pnlIzv.PostaviNestabilno(BrGrid)
                    RedSt = TekTabela.NewRow
                    ' The row is added before its cells are set. If a later assignment throws, the
                    ' row stays in the table, the Catch ends the loop and the message is shown.
                    TekTabela.Rows.Add(RedSt)

                    RedSt("Sifra_Art") = .Stavki(Brojac).STSifra_Art
                    If .Stavki(Brojac).STImeMat <> "" Then
                        RedSt("ImeArt") = .Stavki(Brojac).STImeMat
                    Else
                        RedSt("ImeArt") = .Stavki(Brojac).STImeArt
                    End If
                    If .Stavki(Brojac).STEdMera <> "" Then
                        RedSt("EdMera") = .Stavki(Brojac).STEdMera
                    Else
                        RedSt("EdMera") = .Stavki(Brojac).STSEdmera
                    End If

                    RedSt("Naracka") = .Stavki(Brojac).STKolic
                    RedSt("DokCena") = .Stavki(Brojac).STDokCena

                    MatZapisi = New BazaArtikl
                    If MatZapisi.Podigni(TekSifra, PodigniOpcii.Postoecki, GreskiMat) Then
                        RedSt("ImaKomerc") = MatZapisi.Imakomerc
                        RedSt("ImaBroevi") = MatZapisi.Imabroevi
                        PaletiRed(RedSt)
                    End If

                Next Brojac
                ' If no row was added, one blank row is added, as in the Nothing case.
                If TekTabela.Rows.Count < 1 Then
                    pnlIzv.DodajPrazenRed()
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Called by the grid when a cell is left, with the column name and its text. The three Select
    ''' blocks run in order: a new article code first gets a default price, then quantity or code
    ''' changes recompute the pallet column, and finally the totals refresh. A change to sifra_art
    ''' passes through all three, while DokCena or paleti edits only refresh the totals.
    ''' </summary>
    Private Sub IzlezOdPole(ByVal DataRedica As DataRow, ByVal ImePole As String, ByVal VrednostNaPoleto As String)
        Select Case ImePole.ToLower
            Case "sifra_art"
                VidiCena(DataRedica)
        End Select

        Select Case ImePole.ToLower
            Case "naracka", "sifra_art"
                PaletiRed(DataRedica)
        End Select

        Select Case ImePole.ToLower
            Case "naracka", "dokcena", "paleti", "sifra_art"
                PresmSuma()
        End Select
    End Sub


    ''' <summary>
    ''' Pallets are the quantity divided by ImaBroevi, rounded to two decimals; a zero quantity or
    ''' zero ImaBroevi gives 0 instead of dividing. Example: 250 with ImaBroevi 40 gives 6.25, and
    ''' 100 with 30 gives 3.33.
    ''' </summary>
    Private Sub PaletiRed(ByVal Redica As DataRow)
        Dim Naracka As Decimal
        Dim Paketa As Decimal
        Dim Paleti As Decimal = 0

        Naracka = Konv.ObjVoDec(Redica("Naracka"))
        If Naracka <> 0 Then
            Paketa = Konv.ObjVoDec(Redica("ImaBroevi"))
            If Paketa <> 0 Then
                Paleti = Math.Round(Naracka / Paketa, 2)
            End If
        End If
        ' The cell is overwritten on every call, so a pallet value typed by hand is replaced
        ' whenever the quantity or code changes.
        Redica("Paleti") = Paleti

    End Sub

    ''' <summary>
    ''' Fills DokCena from UnvMater.NajdiPoslUvozCena only when the row has an article code and its
    ''' price is still zero, so a price already entered is kept.
    ''' </summary>
    Private Sub VidiCena(ByVal Redica As DataRow)
        Dim TekDokCena As Decimal
        Dim TekPOsn As Decimal
        Dim TekSif As String

        TekDokCena = Konv.ObjVoDec(Redica("DokCena"))
        TekSif = Konv.ObjVoStr(Redica("Sifra_Art")).Trim
        If TekSif = "" Then Exit Sub
        If TekDokCena <> 0 Then Exit Sub

        TekPOsn = UnvMater.NajdiPoslUvozCena(TekSif)
        Redica("DokCena") = TekPOsn

    End Sub

    ''' <summary>
    ''' Sums quantity times DokCena, and the Paleti column, over rows with a non-blank article code;
    ''' blank rows such as the input row are skipped. Example: lines of 10 × 2.50 and 4 × 5 give a
    ''' value of 45.
    ''' </summary>
    Private Sub PresmSuma()
        Dim TekRed As DataRow
        Dim RedNovo As DataRow

        Dim CiklRed As Integer
        Dim DoKrajRed As Integer

        Dim SumaVred As Decimal = 0
        Dim SumaPal As Decimal = 0


        ' If reading a row throws, the sums gathered up to that row are still written to the two
        ' boxes below.
        Try
            DoKrajRed = TekTabela.Rows.Count - 1
            For CiklRed = 0 To DoKrajRed
                TekRed = TekTabela.Rows(CiklRed)
                RedNovo = TekRed
                If Konv.ObjVoStr(TekRed("Sifra_art")).Trim <> "" Then
                    SumaVred = SumaVred + (Konv.ObjVoDec(TekRed("Naracka")) * Konv.ObjVoDec(TekRed("DokCena")))
                    SumaPal = SumaPal + Konv.ObjVoDec(TekRed("Paleti"))

                End If
                RedNovo = Nothing
            Next CiklRed
        Catch ex As Exception

        End Try

        ' DrugoProveriAkc later parses this text back into MojNar, so the displayed total is what
        ' gets stored.
        txtVredn.Text = SumaVred.ToString
        txtPaleti.Text = SumaPal.ToString

    End Sub
    Private Function SumaRed(ByVal EveRedica As DataRow) As Decimal

    End Function


    ''' <summary>
    ''' Of the grid's key presses, only F7 is acted on, refreshing the grid the same way as clicking
    ''' lblOsvezi.
    ''' </summary>
    Private Sub SprovediFunk(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String, ByVal MojKey As System.Windows.Forms.Keys, ByVal EveVrednost As String, ByVal EveRedica As System.Data.DataRow)
        If MojKey = Keys.F7 Then CistoRefresh()
    End Sub

#End Region

#Region "Provera i Akcija"
    ''' <summary>
    ''' Refreshes the grid, stores the displayed total in Toc200, sets fixed values for the other
    ''' header fields, then returns ProveriStavki's result.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        pnlIzv.Refreshiraj()
        With MojNar
            .Toc200 = TxtVoDec(txtVredn.Text.ToString)
            .Sifra_Obj = ""
            .Uces = 0
            .Sifra_Pat = ""
            .DanDokCena = "N"
            .DanMagCena = "N"
            .CenaIznos = ""
        End With
        Return ProveriStavki()
    End Function
#End Region

#Region "Stavki narackite"

    ''' <summary>
    ''' Builds a new StaNaracki array from rows with a non-blank article code, numbering them 1, 2,
    ''' 3 in STRBr even when blank rows lie between them. UnvMater.NajdiCeniITar supplies the name,
    ''' unit, tariff and base price. The grid price becomes both the document and stock price, and
    ''' the typed name and unit go to STImeMat and STEdMera. If a lookup fails the loop stops,
    ''' MojNar.Stavki receives the lines built so far, including the partly filled one, and False is
    ''' returned.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim BrStavka As Integer
        Dim VoRedica As DataRow
        Dim DoKraj As Integer
        Dim BrGres As Integer
        Dim BrStavki As Integer = -1
        Dim StaNarDat() As StaNaracki
        Dim KolNar As Decimal
        Dim ImeArt As String
        Dim SEdMera As String
        Dim EdMera As String
        Dim DokCena As Decimal
        Dim PDokCena As Decimal
        Dim POsn As Decimal
        Dim PTar As String
        Dim SifraArt As String
        Dim ImeMat As String
        Dim Post As Boolean = True

        ' BrStavki starts at -1, so this creates an empty array; each accepted row grows it by one
        ' with Preserve. A grid with no coded rows leaves MojNar.Stavki empty and returns True.
        ReDim StaNarDat(BrStavki)
        DoKraj = TekTabela.Rows.Count - 1
        With MojNar
            For BrStavka = 0 To DoKraj
                VoRedica = TekTabela.Rows(BrStavka)
                SifraArt = VoRedica.Item("Sifra_Art").ToString.Trim
                ImeMat = VoRedica.Item("ImeArt").ToString.Trim
                EdMera = VoRedica.Item("EdMera").ToString.Trim
                If SifraArt <> "" Then
                    KolNar = Konv.ObjVoDec(VoRedica.Item("Naracka"))
                    PDokCena = Konv.ObjVoDec(VoRedica.Item("DokCena"))
                    BrStavki = BrStavki + 1
                    ReDim Preserve StaNarDat(BrStavki)
                    BrGres = BrStavki
                    ' STRBr is one-based, while the array index is zero-based.
                    StaNarDat(BrGres).STRBr = BrStavki + 1
                    StaNarDat(BrGres).STSifra_Art = SifraArt
                    StaNarDat(BrGres).STKolic = KolNar

                    Post = UnvMater.NajdiCeniITar(.Sifra_oe, SifraArt, DokCena, PTar, POsn, ImeArt, SEdMera, "")
                    If Post = False Then Exit For

                    StaNarDat(BrGres).STImeArt = ImeArt
                    StaNarDat(BrGres).STSEdmera = SEdMera
                    StaNarDat(BrGres).STPTar = PTar
                    StaNarDat(BrGres).STPOsn = POsn
                    StaNarDat(BrGres).STPOsnPren = StaNarDat(BrGres).STPOsn
                    StaNarDat(BrGres).STDokCena = PDokCena
                    StaNarDat(BrGres).STMagCena = PDokCena
                    StaNarDat(BrGres).STUces = 0
                    StaNarDat(BrGres).STDanDokCena = "N"
                    StaNarDat(BrGres).STDanMagCena = "N"
                    StaNarDat(BrGres).STCenaIznos = "N"
                    StaNarDat(BrGres).STImeMat = ImeMat
                    StaNarDat(BrGres).STEdMera = EdMera
                    StaNarDat(BrGres).STNarIdOdNar = 0
                    StaNarDat(BrGres).STKutijaBr = ""
                    StaNarDat(BrGres).STLokacija = ""
                    StaNarDat(BrGres).STKontrSer = ""
                    StaNarDat(BrGres).STPaketi = 0
                End If
            Next BrStavka

        End With
        MojNar.Stavki = StaNarDat
        Return Post
    End Function

#End Region

#Region "Pecatenje"
    Protected Overrides Function DefMeniLevo() As String()
        Dim ret() As String = {"", _
                               "a-anal_narac", "a-sost_narac", "a-potv_narac", "a-pregl_narac", _
                               "h-F8p", "h-F11", "h-F12"}
        Return ret
    End Function

    ''' <summary>
    ''' Asks for a number of copies, and a cancelled dialog prints nothing. DoEvents lets pending
    ''' window messages be processed before printing. Each copy is a separate IzvMater.Naracka call
    ''' with the form's parameter codes and the current number, so three copies make three calls.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt() 'prenapisano od osnova vo mask, potvnarac
        Dim i As Integer
        Dim BrKopii As Integer = 1
        If Not Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", BrKopii) Then Exit Sub
        System.Windows.Forms.Application.DoEvents()
        For i = 1 To BrKopii
            IzvMater.Naracka("P", RoNarOe, RoNarDok, MojNar.Broj_Nar, False, "", DaNe.Da, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
        Next
    End Sub
#End Region

    Private Sub lblOsvezi_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lblOsvezi.Click
        CistoRefresh()
    End Sub

    Private Sub CistoRefresh()
        pnlIzv.Refreshiraj()
    End Sub

#Region "Handles Txt"

    ''' <summary>
    ''' MojNar's two codes take the form's parameters if they are blank. An empty number then gets
    ''' the caller's starting number once, or MojNar.SledenBroj otherwise.
    ''' </summary>
    Private Sub txtBroj_Nar_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBroj_Nar.Enter
        If MojNar.Sifra_oe = "" Then MojNar.Sifra_oe = RoNarOe
        If MojNar.Sifra_Nar = "" Then MojNar.Sifra_Nar = RoNarDok
        If txtBroj_Nar.Text = "" Then
            If bOpcPocNarac = "" Then
                txtBroj_Nar.Text = MojNar.SledenBroj()
            Else
                txtBroj_Nar.Text = bOpcPocNarac
                bOpcPocNarac = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' The text is written to MojNar and read back, so whatever the Broj_Nar property does to the
    ''' value shows in the box.
    ''' </summary>
    Private Sub txtBroj_nar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBroj_Nar.Validated
        MojNar.Broj_Nar = txtBroj_Nar.Text
        txtBroj_Nar.Text = MojNar.Broj_Nar
    End Sub

    ''' <summary>
    ''' Each Validated handler copies one control into the matching MojNar property; only the
    ''' loading date and Rok handlers also recompute the payment date.
    ''' </summary>
    Private Sub txtDogovor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDogovor.Validated
        MojNar.Identif_Br = txtDogovor.Text
    End Sub

    Private Sub txtSifra_kup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_kup.Validated
        MojNar.Sifra_Kup = txtSifra_kup.Text
    End Sub


    Private Sub txtStatNar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStatNar.Validated
        MojNar.StatNar = txtStatNar.Text
    End Sub

    Private Sub txtPlakOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPlakOpis.Validated
        MojNar.PlakOpis = txtPlakOpis.Text
    End Sub


    Private Sub txtDat_Ocek_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDat_Ocek.Validated
        MojNar.Dat_Ocek = txtDat_Ocek.Value
    End Sub

    Private Sub txtDat_Pristig_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDat_Pristig.Validated
        MojNar.Dat_Pristig = txtDat_Pristig.Value
    End Sub

    Private Sub txtDat_Utov_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDat_Utov.Validated
        MojNar.Dat_Utov = txtDat_Utov.Value
        PresmDat_Plak()
    End Sub

    Private Sub txtVet_Broj_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVet_Broj.Validated
        MojNar.Vet_Broj = txtVet_Broj.Text
    End Sub

    Private Sub txtDat_Vet_Vazn_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDat_Vet_Vazn.Validated
        MojNar.Dat_Vet_Vazn = txtDat_Vet_Vazn.Value
    End Sub

    Private Sub txtVozilo_Kont_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVozilo_Kont.Validated
        MojNar.Vozilo_Kont = txtVozilo_Kont.Text
    End Sub


#End Region

#Region "Handles Chkbox"

    ''' <summary>
    ''' The flag and the date box's Enabled state are synced first. Today's date is filled in only
    ''' when the user ticks a box whose date was disabled before. During loading, or when the box
    ''' was already enabled, the existing date stays. Writing through the Validated handler keeps
    ''' MojNar in step.
    ''' </summary>
    Private Sub chkDat_Ocek_Dali_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDat_Ocek_Dali.CheckedChanged
        Dim BilaEnab As Boolean
        MojNar.Dat_Ocek_Dali = chkDat_Ocek_Dali.Checked
        BilaEnab = txtDat_Ocek.Enabled
        txtDat_Ocek.Enabled = chkDat_Ocek_Dali.Checked

        If bSeLoadira Then Exit Sub
        If BilaEnab Then Exit Sub

        If MojNar.Dat_Ocek_Dali Then
            txtDat_Ocek.Value = DateTime.Today
            txtDat_Ocek_Validated(Nothing, Nothing)
        End If

    End Sub
    Private Sub chkDat_Pristig_Dali_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDat_Pristig_Dali.CheckedChanged
        Dim BilaEnab As Boolean
        MojNar.Dat_Pristig_Dali = chkDat_Pristig_Dali.Checked
        BilaEnab = txtDat_Pristig.Enabled
        txtDat_Pristig.Enabled = chkDat_Pristig_Dali.Checked
        If bSeLoadira Then Exit Sub
        If BilaEnab Then Exit Sub
        If MojNar.Dat_Pristig_Dali Then
            txtDat_Pristig.Value = DateTime.Today
            txtDat_Pristig_Validated(Nothing, Nothing)
        End If

    End Sub
    ''' <summary>
    ''' Unlike the other three, this handler always reaches Kraj, so the payment date follows the
    ''' check box even during loading and when it is unticked.
    ''' </summary>
    Private Sub chkDat_Utov_Dali_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDat_Utov_Dali.CheckedChanged
        Dim BilaEnab As Boolean
        MojNar.Dat_Utov_Dali = chkDat_Utov_Dali.Checked
        BilaEnab = txtDat_Utov.Enabled
        txtDat_Utov.Enabled = chkDat_Utov_Dali.Checked

        If bSeLoadira Then GoTo Kraj
        If BilaEnab Then GoTo Kraj

        If MojNar.Dat_Utov_Dali Then
            txtDat_Utov.Value = DateTime.Today
            txtDat_Utov_Validated(Nothing, Nothing)
        End If

Kraj:
        PresmDat_Plak()
    End Sub
    ''' <summary>
    ''' Controls only txtDat_Vet_Vazn; txtVet_Broj beside it keeps its own Enabled state.
    ''' </summary>
    Private Sub chkVet_Broj_Dali_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkVet_Broj_Dali.CheckedChanged
        Dim BilaEnab As Boolean
        MojNar.Dat_Vet_Vazn_Dali = chkVet_Broj_Dali.Checked
        BilaEnab = txtDat_Vet_Vazn.Enabled
        txtDat_Vet_Vazn.Enabled = chkVet_Broj_Dali.Checked
        If bSeLoadira Then Exit Sub
        If BilaEnab Then Exit Sub
        If MojNar.Dat_Vet_Vazn_Dali Then
            txtDat_Vet_Vazn.Value = DateTime.Today
            txtDat_Vet_Vazn_Validated(Nothing, Nothing)
        End If
    End Sub


#End Region

    ''' <summary>
    ''' The two totals are display-only, and each date box is enabled exactly when its check box is
    ''' ticked; this is re-applied after loading whatever the handlers did under bSeLoadira.
    ''' </summary>
    Protected Overrides Sub SpecVoMaskaDozvoli()
        txtVredn.Enabled = False
        txtPaleti.Enabled = False
        txtDat_Ocek.Enabled = chkDat_Ocek_Dali.Checked
        txtDat_Pristig.Enabled = chkDat_Pristig_Dali.Checked
        txtDat_Utov.Enabled = chkDat_Utov_Dali.Checked
        txtDat_Vet_Vazn.Enabled = chkVet_Broj_Dali.Checked
    End Sub

    Private Sub txtRok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRok.Validated
        ' Parsed into MojNar first because PresmDat_Plak reads MojNar.Rok, not the text box.
        MojNar.Rok = TxtVoInt(txtRok.Text)
        PresmDat_Plak()
    End Sub

    Private Sub PresmDat_Plak()
        If MojNar.Dat_Utov_Dali Then
            ' The payment date is the loading date plus the Rok days already parsed into MojNar.
            ' For example, loading on the 10th with Rok 30 gives a
            ' payment date 30 days later.
            txtDat_Plak.Value = DateAdd(DateInterval.Day, MojNar.Rok, txtDat_Utov.Value)
        Else
            ' Without a ticked loading date, the payment date is set from TxtVoDate of empty text
            ' rather than computed.
            txtDat_Plak.Value = TxtVoDate("")
        End If
    End Sub
End Class
