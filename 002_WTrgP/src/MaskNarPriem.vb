' Drives a receiving screen that records goods taken in against an existing order, box by box. The
' operator first picks an order (F7, the order button or the "..." list), which fills the order,
' customer and object labels and gives this document its unit and next number. The operator then
' enters a box, an article and a quantity, and each accepted entry is appended to the grid lstPak
' after a check against the ordered quantity, which a stored procedure returns per article. On
' save, DrugoProveriAkc copies the grid rows into MojPak.MagStavr, groups them per article into
' Stavr lines and prices those lines from the order. Grid columns must stay in the order sifart,
' imeart, narac, kolic, vkkolic, kutija, lokac, because rows are built as seven-element arrays in
' that order.
Imports System.Data.SqlClient

Public Class MaskNarPriem
    Inherits MaskOpst

    Private WithEvents txtSifDok As TugaSifra
    ''' <summary>
    ''' Quantity typed for the entry article; validating this field is what appends a new grid row.
    ''' </summary>
    Private WithEvents txtKolicPak As NumTextBox
    Private WithEvents txtPloviLokacija As OpstTextBox
    ''' <summary>
    ''' Editor of the grid's narac column, which holds the ordered quantity and is saved into each
    ''' item's AltSerBr.
    ''' </summary>
    Private WithEvents txtKolku_Nar As NumTextBox
    Private WithEvents btnSuma As System.Windows.Forms.Button
    Private WithEvents btnNapredok As System.Windows.Forms.Button

    ''' <summary>
    ''' Error marks for the form's fields; ProveriStavki clears the mark on the grid before each
    ''' save check.
    ''' </summary>
    Private GreskaProv As New ErrorProvider

    Private lblDatum As New Label
    Private lblPrikVkupno As New Label
    Private lblVkupno As New Label

    ''' <summary>
    ''' The document being edited; its DodeliOdObj event refreshes the whole screen, and its
    ''' MagStavr and Stavki arrays receive the grid content on save.
    ''' </summary>
    Private WithEvents MojPak As BazaMagStavr

    ''' <summary>
    ''' Folder holding the label templates; the file names Deklaracija.xml and Kutija.xml are
    ''' appended to it when labels are printed.
    ''' </summary>
    Private Shared PatekaXML As String = "C:\ib\wtrg\Etiketi\"

    Private WithEvents txtBrDok As NumTextBox
    Private WithEvents lstPak As WTrgP.NasLstEd
    Private WithEvents txtKolic As WTrgP.NumTextBox

    Private WithEvents cmdArtBezKod As System.Windows.Forms.Button
    ''' <summary>
    ''' Date field of the document; leaving it copies the value into MojPak.Datum_dok, although
    ''' DrugoProveriAkc sets today's date before saving.
    ''' </summary>
    Private WithEvents txtDatum_Dok As New WTrgP.DatumTextBox
    Private WithEvents txtSifra_Art As WTrgP.TugaSifra
    Private WithEvents cmdPrikNar As System.Windows.Forms.Button

    Private WithEvents txtArt As WTrgP.TugaSifra
    Private WithEvents cmdViewNar As System.Windows.Forms.Button

    Private resMat As ResN

    ''' <summary>
    ''' Default unit and document type for receiving, read once from parameters in the constructor;
    ''' the type is forced into txtSifDok each time that field is entered or left.
    ''' </summary>
    Private DefOeNarPriem, DefTipDNarPriem As String
    ''' <summary>
    ''' Upper limit of declaration labels per row; zero or less means no limit.
    ''' </summary>
    Private MaxEtikPak As Integer
    Private DefPecEtikVednas As String
    ''' <summary>
    ''' When "D", leaving the location cell stores the location for the article at once.
    ''' </summary>
    Private LokacPakOdmaKata As String

    Private lblSifDok As Label
    Private lblImeDok As Label
    Private lblBrDok As Label
    Private txtImeArt As OpstTextBox
    Private lblImePloviTipKutija As Label

    Private bTekPakuv, bTekCena As Decimal
    Private bPoslTipKut As String
    Private bKolicFormat As String
    Private grboxOsn As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Working copy of the document's item rows, filled from MojPak.MagStavr when the screen is
    ''' refreshed and rebuilt from the grid on save.
    ''' </summary>
    Private Stavki() As BazaMagStavr.MagStavrStav

    Private lblSuma As Label
    Private lblArtBezKod As Label
    Private lblOePak As Label
    Private txtOePak As Label
    Private txtNarPak As Label
    Private txtBrPak As OpstTextBox
    Private txtDatumPak As Label
    Private lblOeNar As Label
    Private txtOeNar As Label
    Private txtNarNar As Label
    Private txtBrNar As Label
    Private lblKup As Label
    Private lbltxtKup As Label
    Private lblImeKup As Label
    Private lblObj As Label
    Private lbltxtObj As Label
    Private lblImeObj As Label
    Private lbltxtDatumNar As Label
    Private lbltxtRokDosp As Label
    Private lblKutija As Label
    Private txtKutija As OpstTextBox
    Private lblArt As Label
    Private lblImeArt As Label
    Private lblKolic As Label
    Private lblKolicNar As Label
    Private lblOpisKolicNar As Label
    Private lblKolicOst As Label
    Private lblOpisKolicOst As Label
    Private lblKolicZaPak As Label

    ''' <summary>
    ''' Unit, type and number of the order this receipt is against; the constructor takes them from
    ''' the caller so DrugoLoad can load that order, and they are rewritten whenever the order
    ''' fields are filled or cleared.
    ''' </summary>
    Private bOePak, bNarPak, bBrPak As String
    Private bOeFakt As String
    Private PorakaCekajLokalna As JaviPor

    ''' <summary>
    ''' Reads the receiving parameters and creates every control before InitializeComponent runs, so
    ''' the layout code finds them built. The order key passed in is only stored here; DrugoLoad
    ''' loads that order later when the number is positive.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaMagStavr, ByVal AktMoznost As String, ByVal wOePak As String, ByVal wNarPak As String, ByVal wBrPak As String)
        MyBase.New(LokObj, True, AktMoznost, True)

        resMat = ResNasi.ResMatDaj()

        DefOeNarPriem = TekParam.ZemiStr("DefOe_NarPriem").Trim
        DefTipDNarPriem = TekParam.ZemiStr("DefTipD_NarPriem").Trim
        MaxEtikPak = TekParam.ZemiInt("Max_Etik_Pak")
        DefPecEtikVednas = TekParam.ZemiStr("Def_Pec_Etik_Vednas").Trim
        LokacPakOdmaKata = TekParam.ZemiStr("Lokac_Pak_Odma_Kata").Trim

        lblSifDok = New Label
        lblImeDok = New Label
        ' The document type field checks against the TipDok code table, shows the name in
        ' lblImeDok and reports through GreskaProv.
        txtSifDok = New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
        lblBrDok = New Label

        txtBrDok = New NumTextBox(True)
        txtImeArt = New OpstTextBox
        ' The grid article editor writes the article name into txtImeArt, which is also the editor
        ' of the imeart column.
        txtSifra_Art = New TugaSifra("KatArt", 6, txtImeArt, Nothing)
        txtKolku_Nar = New NumTextBox
        txtKolic = New NumTextBox
        txtVkKolic = New NumTextBox
        txtPloviKutija = New OpstTextBox
        txtPloviLokacija = New OpstTextBox

        lblImePloviTipKutija = New Label
        txtPloviTipKutija = New TugaSifra("KatSpecTipMat", lblImePloviTipKutija, Nothing, True)

        bPoslTipKut = ""

        grboxOsn = New System.Windows.Forms.GroupBox
        bGridAktiven = False

        cmdOdProfra = New System.Windows.Forms.Button()
        cmdPrikNar = New System.Windows.Forms.Button()
        btnNapredok = New System.Windows.Forms.Button()
        lblSuma = New System.Windows.Forms.Label()

        lblArtBezKod = New Label
        cmdArtBezKod = New System.Windows.Forms.Button()
        cmdViewNar = New System.Windows.Forms.Button()

        lblOePak = New Label
        txtOePak = New Label
        txtNarPak = New Label
        txtBrPak = New OpstTextBox
        txtDatumPak = New Label
        lblOeNar = New Label
        txtOeNar = New Label
        txtNarNar = New Label
        txtBrNar = New Label

        lblKup = New Label
        lbltxtKup = New Label
        lblImeKup = New Label

        lblObj = New Label
        lbltxtObj = New Label
        lblImeObj = New Label
        lbltxtDatumNar = New Label
        lbltxtRokDosp = New Label

        lblKutija = New Label
        txtKutija = New OpstTextBox
        lblArt = New Label
        lblImeArt = New Label
        ' Entry article field; its name appears in lblImeArt, which DodajVoGridNajdolu copies into
        ' the new row.
        txtArt = New TugaSifra("KatArt", 6, lblImeArt, Nothing)

        lblKolic = New Label
        txtKolicPak = New NumTextBox("0+")
        lblKolicNar = New Label
        lblOpisKolicNar = New Label
        lblKolicOst = New Label
        lblOpisKolicOst = New Label
        lblKolicZaPak = New Label
        txtKolicZaPak = New Label

        chkPecDekl = New OpstCheckBox
        DefPecKutVednas = TekParam.ZemiStr("Def_Pec_Kut_Vednas").Trim
        NasaFirmaKom = TekParam.ZemiStr("Nasa_Firma_Kom").Trim

        btnPrikKadeE = New Button
        btnSuma = New Button

        chkKutEtik = New OpstCheckBox

        InitializeComponent()

        ' Assigning the WithEvents field wires MojPak_DodeliOdObj to this object from here on.
        MojPak = LokObj

        bOePak = wOePak
        bNarPak = wNarPak
        bBrPak = wBrPak

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 590
    End Function

    Protected Overrides Function BojaPozadina() As System.Drawing.Color
        Return PodgOpst.BojaPozadinaPodg
    End Function

    ''' <summary>
    ''' Lays out the header group, the side buttons, the two print check boxes and the grid. It
    ''' overrides a base-class hook, so every control it touches must already have been created in
    ''' the constructor.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim lstFont As New Drawing.Font(TekProm.fontTekNum, 12)
        Dim txtFont As New Font(TekProm.fontTek, 12)
        Dim txtFontNum As New Font(TekProm.fontTekNum, 12)

        ' Error icons from GreskaProv are drawn on this form.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-popis", 550, TekProm.fontTekNum, 9, 860)
        Me.Width = 950
        SetirajParamForma(TekProm.TipoviMaski.Sredna)
        EscapeZatvoriForma = False

        NovGroup(grboxOsn)
        DodPole("dokument", 3, lblOePak, txtOePak)
        With txtOePak
            .BorderStyle = BorderStyle.FixedSingle
            .Font = New Font(TekProm.fontTekNum, 10, FontStyle.Regular)
        End With

        DodPoleDesnoOpis("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 15)

        'izmesteno lavo
        lblSifDok.Width = 0
        ' The same offset is applied to label, code and name, so the three keep their spacing
        ' relative to each other.
        Const fDelta As Integer = 240
        lblSifDok.Left = lblSifDok.Left - fDelta
        txtSifDok.Left = txtSifDok.Left - fDelta
        lblImeDok.Left = lblImeDok.Left - fDelta

        DodPole("m-brdok", 6, lblBrDok, txtBrDok)

        DodPole("p-br_naracka", 3, lblOeNar, txtOeNar)
        With txtOeNar
            .BorderStyle = BorderStyle.FixedSingle
            .Font = New Font(TekProm.fontTekNum, 10, FontStyle.Regular)
        End With

        ' The order type, number, date and due-period labels are placed on the order row in turn,
        ' each starting 5 pixels right of the previous one, so changing one width shifts all that
        ' follow.
        DodPoleDesnoBezLbl(3, txtNarNar, lblOeNar, 5)
        With txtNarNar
            .BorderStyle = BorderStyle.FixedSingle
            .Left = txtOeNar.Left + txtOeNar.Width + 5
            .Font = txtOeNar.Font
        End With
        DodPoleDesnoBezLbl(7, txtBrNar, lblOeNar, 12)
        With txtBrNar
            .BorderStyle = BorderStyle.FixedSingle
            .Left = txtNarNar.Left + txtNarNar.Width + 5
            .Font = txtOeNar.Font
        End With

        DodPoleDesnoBezLbl(10, lbltxtDatumNar, lblOeNar, 12)
        With lbltxtDatumNar
            .Left = txtBrNar.Left + txtBrNar.Width + 5
            .BorderStyle = BorderStyle.FixedSingle
            .Font = txtOeNar.Font
        End With
        DodPoleDesnoBezLbl(10, lbltxtRokDosp, lblOeNar, 3)
        With lbltxtRokDosp
            .BorderStyle = BorderStyle.FixedSingle
            .Left = lbltxtDatumNar.Left + lbltxtDatumNar.Width + 5
            .Font = txtOeNar.Font
        End With

        DodPoleOpis("m-komint", 5, lblKup, lbltxtKup, lblImeKup, 15)
        With lbltxtKup
            .BorderStyle = BorderStyle.FixedSingle
        End With

        DodPoleOpis("m-obj", 5, lblObj, lbltxtObj, lblImeObj, 15)
        With lbltxtObj
            .BorderStyle = BorderStyle.FixedSingle
        End With

        DodPole("kutija-br", 10, lblKutija, txtKutija)
        txtKutija.Font = txtOeNar.Font

        ' The F5 and F9 buttons are placed through the field helpers with an empty label and then
        ' enlarged and nudged up. They are not tab stops, so keyboard users reach them through the
        ' keys handled in Me_KeyDown.
        DodPoleDesno("prazen", 10, lblArtBezKod, cmdArtBezKod)
        lblArtBezKod.AutoSize = True
        With cmdArtBezKod
            .Text = resTek.GetStrRob("art-bez-barkod") & "  (F5)"
            .Height += 14
            .TabStop = False
            .Font = txtOeNar.Font
            .Left -= (cmdArtBezKod.Width + 5)
            .Top -= 4
        End With

        DodPoleDesno("prazen", 10, lblSuma, btnSuma)
        lblSuma.AutoSize = True
        With btnSuma
            .Text = resTek.GetStrRob("sumaren-pregled") & "  (F9)"
            .Height += 14
            .TabStop = False
            .Font = txtOeNar.Font
            .Top -= 4
        End With

        ' Side buttons use fixed form coordinates rather than the field helpers, so they stay put
        ' when the field layout changes.
        With cmdOdProfra
            .Location = New Point(650, 50)
            .Size = New System.Drawing.Size(120, 35)
            .Text = resTek.GetStrRob("cmd-od-profra")
            .TabStop = False
            .BackColor = Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            .FlatStyle = Windows.Forms.FlatStyle.Popup
            .TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        End With
        Me.Controls.Add(cmdOdProfra)

        'grid kolicina
        DodPoleOpis("p-art", 10, lblArt, txtArt, lblImeArt, 15)

        ' Quantity row: the typed quantity, then the ordered quantity and the quantity still to
        ' receive, both read-only labels filled by txtArt_Validated.
        DodPole("p-kolicina", 10, lblKolic, txtKolicPak)
        DodPoleDesno("nar-kolic", 10, lblOpisKolicNar, lblKolicNar)
        With lblOpisKolicNar
            .Left = txtKolicPak.Left + txtKolicPak.Width + 3
            .Width = 75
        End With
        With lblKolicNar
            .Left = lblOpisKolicNar.Left + lblOpisKolicNar.Width + 5
            .Width = 60
            .BorderStyle = BorderStyle.FixedSingle
            .Font = New Font(TekProm.fontTekNum, 12, FontStyle.Regular)
        End With

        DodPoleDesno("ost-za-priem", 10, lblOpisKolicOst, lblKolicOst)
        With lblOpisKolicOst
            .Left = lblKolicNar.Left + lblKolicNar.Width + 3
            .Width = 90
        End With
        With lblKolicOst
            .Left = lblOpisKolicOst.Left + lblOpisKolicOst.Width + 5
            .Width = 60
            .BorderStyle = BorderStyle.FixedSingle
            .Font = lblKolicNar.Font
        End With

        ZavrsiGroup(624)

        With btnPrikKadeE
            .Location = New Point(650, 150)
            .Size = New System.Drawing.Size(120, 35)
            .Text = resTek.GetStrRob("prik-kutii-za-art") & "  (F4)"
            .TabStop = False
            .BackColor = Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            .FlatStyle = Windows.Forms.FlatStyle.Popup
            .TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        End With
        Me.Controls.Add(btnPrikKadeE)

        With cmdPrikNar
            .Location = New Point(775, 45)
            .Size = New System.Drawing.Size(40, 40)
            .Text = "..."
            .TabStop = False
        End With
        Me.Controls.Add(cmdPrikNar)

        With cmdViewNar
            .Location = New Point(650, 100)
            .Size = New System.Drawing.Size(120, 35)
            .Text = resTek.GetStrRob("prikazi-1-nar")
            .Text &= " (F11)"
            .TabStop = False
            .BackColor = Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            .FlatStyle = Windows.Forms.FlatStyle.Popup
            .TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        End With
        Me.Controls.Add(cmdViewNar)

        With btnNapredok
            .Location = New Point(775, 100)
            .Size = New System.Drawing.Size(120, 35)
            .Text = resTek.GetStrRob("prikazi-izraboteno")
            .Text &= " (F10)"
            .TabStop = False
            .BackColor = Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            .FlatStyle = Windows.Forms.FlatStyle.Popup
            .TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        End With
        Me.Controls.Add(btnNapredok)

        With chkPecDekl
            .Location = New Point(650, 190)
            .Text = resTek.GetStrRob("pec-dekl-odma").Trim
            .Width = 300
            ' Declaration labels print for each accepted row while this is checked; it starts
            ' checked when parameter Def_Pec_Etik_Vednas is "D".
            If DefPecEtikVednas = "D" Then
                .Checked = True
            End If
        End With
        Me.Controls.Add(chkPecDekl)

        With chkKutEtik
            .Location = New Point(650, 215)
            .Text = resTek.GetStrRob("pec-kut-odma").Trim
            .Width = 300
            ' Box labels follow the same rule with parameter Def_Pec_Kut_Vednas.
            If DefPecKutVednas = "D" Then
                .Checked = True
            End If
        End With
        Me.Controls.Add(chkKutEtik)

        'Zemanje fontovi
        txtSifra_Art.Font = txtFontNum
        txtImeArt.Font = txtFont
        txtKolku_Nar.Font = txtFontNum
        txtKolic.Font = txtFontNum
        txtPloviKutija.Font = txtFontNum
        txtPloviTipKutija.Font = txtFontNum
        txtVkKolic.Font = txtFontNum

        txtPloviLokacija.Font = txtFontNum

        ' Columns are added in the same order as the seven-element row arrays built in
        ' MojPak_DodeliOdObj and DodajVoGridNajdolu; inserting or moving a column means changing
        ' those arrays too. Only kutija and lokac are added with False in the fifth argument, and
        ' lokac gets txtLokac_Izlez as its exit routine.
        lstPak = New NasLstEd("lpop", 13, 295, 890, 210, Nothing, True, lstFont, txtFont)
        With lstPak
            .KolkuNaednasPrazni(1)
            .MozeBrisenjeRed = True
            .PocniCrtanje()
            .SpecFontKoloni = True

            .DodajKolona("sifart", resTek.GetStrRob("p-art"), txtSifra_Art, 120, True, Nothing)
            .DodajKolona("imeart", resTek.GetStrRob("Ime"), txtImeArt, 340, True, Nothing)
            .DodajKolona("narac", resTek.GetStrRob("naracka"), txtKolku_Nar, 90, True, Nothing)
            .DodajKolona("kolic", resTek.GetStrRob("sken-skr"), txtKolic, 70, True, Nothing)
            .DodajKolona("vkkolic", resTek.GetStrRob("sken-skr-vk"), txtVkKolic, 70, True, Nothing)
            .DodajKolona("kutija", resTek.GetStrRob("kutija-br"), txtPloviKutija, 75, False, Nothing)
            .DodajKolona("lokac", resTek.GetStrRob("Lokacija"), txtPloviLokacija, 90, False, AddressOf txtLokac_Izlez)

            .DodajRedica()
            .ZavrsiCrtanje()

            ' Moving to another grid row calls OdiVoNovRed.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)

            ' Focus handlers are attached only after the editors exist, so bGridAktiven can track
            ' whether the caret is in a header field or a grid editor.
            Call DodajHandleri()

            .Pocni()
        End With

        ' The editors are added to the form next to the grid, which puts them in the control tree
        ' so they can take focus and raise Enter.
        Me.Controls.AddRange(New Control() {lstPak, txtSifra_Art, txtImeArt, txtKolku_Nar, txtKolic, txtPloviKutija, txtPloviLokacija})
        lstPak.MozeBrisenjeRed = True

        ' Wait message shown around the slower report calls and removed when they return.
        PorakaCekajLokalna = New JaviPor(JaviPor.OpasNivo.Pregled, Me, JaviPor.JaviDodOpc.Nisto)

        txtSifDok.DelOdKluc = True
        txtBrDok.DelOdKluc = True

    End Sub

    ''' <summary>
    ''' Exit routine of the lokac cell. When the parameter allows it and both the location and the
    ''' row's article are filled, the location is written for that article through
    ''' UnvMater.StaviLokacZaArt. Empty values are skipped without a message.
    ''' </summary>
    Private Function txtLokac_Izlez() As Boolean
        'treba da zapise lokacija do artiklot

        If LokacPakOdmaKata <> "D" Then Return True

        Dim cLocN As String = txtPloviLokacija.Text.Trim
        Dim cArt As String = txtSifra_Art.Text.Trim
        If cLocN = "" OrElse cArt = "" Then Return True

        UnvMater.StaviLokacZaArt(cArt, cLocN)

        Return True  'ako vrati Fals ne mozi posle tab na sledno pole

    End Function

    Private Sub DodajHandleri()
        AddHandler txtDatum_Dok.Enter, AddressOf Pole_Enter
        AddHandler txtSifDok.Enter, AddressOf Pole_Enter
        AddHandler txtBrDok.Enter, AddressOf Pole_Enter
        AddHandler txtKutija.Enter, AddressOf Pole_Enter
        AddHandler txtKolicPak.Enter, AddressOf Pole_Enter
        AddHandler txtArt.Enter, AddressOf Pole_Enter

        AddHandler txtSifra_Art.Enter, AddressOf Pole_Enter1
        AddHandler txtKolic.Enter, AddressOf Pole_Enter1
        AddHandler txtPloviKutija.Enter, AddressOf Pole_Enter1
        AddHandler txtPloviLokacija.Enter, AddressOf Pole_Enter1
    End Sub

    ''' <summary>
    ''' True while a grid editor has focus and False while a header or entry field has it; read by
    ''' MozePreviewNavig.
    ''' </summary>
    Private bGridAktiven As Boolean

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Row-change callback registered with the grid; returning True lets the move go ahead.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        PresmetajSum()
        Return True
    End Function

    Private Sub PresmetajSum()

        Dim KoiRedi As Integer = lstPak.BrojNaRedici
        Dim VkKurs As Decimal = 0

        Dim i As Integer
        For i = 0 To KoiRedi - 1
        Next i

        lblPrikVkupno.Text = Konv.ObjVoStr(VkKurs)

    End Sub

    'kopceNavig ne moze
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    'kopcePregled ne moze
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function
    ''' <summary>
    ''' Preview navigation is refused while focus is inside the grid, so it cannot interfere with
    ''' row entry.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Runs on load. It shows the default receiving unit and loads the order passed to the
    ''' constructor when that order's number is positive, so a blank or "0" number skips loading. It
    ''' then suggests the next box number and puts focus on the document type field.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        bOeFakt = DefOeNarPriem
        txtOePak.Text = bOeFakt

        If Konv.TxtVoInt(bBrPak) > 0 Then CistoPrevOdProfra(bOePak, bNarPak, bBrPak)

        IscistiAux(True)

        Parkiraj()

        txtKolic.PostaviFormat(0, 0, 99999999, bKolicFormat)

    End Sub

    Private Sub Parkiraj()
        If txtSifDok.Visible AndAlso txtSifDok.Enabled Then Me.ActiveControl = txtSifDok
    End Sub

    ''' <summary>
    ''' Puts focus where scanning continues: the box field while it is empty, otherwise the article
    ''' field. Many handlers end with it so the operator can scan the next item straight away.
    ''' </summary>
    Private Sub ParkirajAkt()
        If txtKutija.Text.Trim = "" Then
            If txtKutija.Visible AndAlso txtKutija.Enabled Then Me.ActiveControl = txtKutija
        Else
            If txtArt.Visible AndAlso txtArt.Enabled Then Me.ActiveControl = txtArt
        End If
    End Sub

    ''' <summary>
    ''' Starts a fresh document. MojPak is reset and the screen refreshed from it first; the order
    ''' fields are cleared only afterwards, so they end blank whatever the refresh wrote.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojPak.Odnovo()
        MojPak_DodeliOdObj()
        PostaviPolinjaOdNar(Nothing)

        IscistiAux(True)
        Parkiraj()
    End Sub

    ''' <summary>
    ''' Refreshes the header labels and the grid from MojPak when the object raises DodeliOdObj;
    ''' OdPocetok also calls it directly. Items are first copied into Stavki, and the grid is filled
    ''' from that copy.
    ''' </summary>
    Private Sub MojPak_DodeliOdObj() Handles MojPak.DodeliOdObj
        With MojPak
            txtSifDok.Text = .Sifra_dok.ToString
            lblImeDok.Text = BazaTipDok.DajIme(.Sifra_dok.ToString)
            txtBrDok.Text = .Broj_dok.ToString
            txtDatum_Dok.Value = .Datum_dok

            lbltxtKup.Text = .Sifra_Kup
            lblImeKup.Text = BazaKomint.ImeDaj(.Sifra_Kup)
            lbltxtObj.Text = Konv.ObjVoStr(Konv.ObjVoStr(.Sifra_Obj))
            lblImeObj.Text = BazaKObj.ImeDaj(.Sifra_Kup, Konv.ObjVoStr(.Sifra_Obj))
        End With

        ' OldUBound stays -1 when MagStavr is Nothing, which leaves Stavki empty and the fill loop
        ' without iterations.
        Dim OldUBound As Integer = -1
        ReDim Stavki(OldUBound)
        With MojPak
            If Not .MagStavr Is Nothing Then
                OldUBound = UBound(.MagStavr)
                ReDim Stavki(OldUBound)
                Array.Copy(.MagStavr, Stavki, OldUBound + 1)
            End If
        End With
        Dim LokArtikl As New BazaArtikl

        Dim NajnovoNezatvInd As New Integer
        NajnovoNezatvInd = 0
        Dim i, j As Integer

        lstPak.PocniCrtanje()
        lstPak.BrisiLista()
        For i = 0 To OldUBound
            j = i
            ' Each row is built in grid column order: the item's AltSerBr goes to narac, SpecOzn
            ' to kutija and LokacPrima to lokac, mirroring what ProveriStavki stores. vkkolic is
            ' left blank because it is not kept on the item.
            Dim RakaNov(6) As String
            RakaNov(0) = Stavki(j).Sifra_Art
            RakaNov(1) = Stavki(j).ImeArt

            RakaNov(2) = Stavki(j).AltSerBr

            RakaNov(3) = Stavki(j).Kolic.ToString("0.###")
            RakaNov(4) = ""
            RakaNov(5) = Konv.ObjVoStr(Stavki(j).SpecOzn).Trim
            RakaNov(6) = Konv.ObjVoStr(Stavki(j).LokacPrima).Trim

            lstPak.DodajRedica(RakaNov)

            ' NajnovoNezatvInd ends as the index of the last item with an article code. For
            ' example, items 0 to 4 with item 4 blank give 3, and the cursor later goes to grid
            ' row 4, the 1-based row holding that item.
            If Stavki(j).Sifra_Art.Trim <> "" Then NajnovoNezatvInd = i
        Next i
        ' An empty row is appended after the items so there is a free row for entry.
        lstPak.DodajRedica()
        lstPak.ZavrsiCrtanjeBezFokus()
        lstPak.PocniBezFokus()

        ' A document read from the database gets its order fields back from its own Real fields,
        ' because the order itself is not reloaded here; a new document keeps the order fields as
        ' they are.
        If MojPak.SostObj = SostDataObj.DefiniranOdBaza Then
            txtKutija.Text = SledenBrojKutija()
            lstPak.OdiNaRedicaKolona(NajnovoNezatvInd + 1, "kutija", False)

            PostaviPolinjaOdPak()
            ParkirajAkt()
            MojPak.PostaviCepnatKogaVekeMoras(True)

        ElseIf MojPak.SostObj = SostDataObj.DefiniranNov Then
            ParkirajAkt()
            MojPak.PostaviCepnatKogaVekeMoras(True)
        End If

        ' The next box number is computed again after both branches, so it reflects the rows just
        ' loaded.
        txtKutija.Text = SledenBrojKutija()

        PresmetajSum()
    End Sub

    ''' <summary>
    ''' Validation step before saving. For a new document the tax flags are set first, because
    ''' SitePodatMatStavki (reached through ProveriStavr) compares MojPak.DanDokCena and DanMagCena
    ''' with the order's flags to convert prices. The grid is then copied into MagStavr and grouped
    ''' into priced Stavr lines, totals are computed and header fields are filled. A failing step
    ''' parks focus on the entry row and cancels the save.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        With MojPak
            If .SostObj = SostDataObj.DefiniranNov Then
                .DanDokCena = .OEDanCena
                .DanMagCena = .OEDanCena
                .Kod_Danok = ""
            End If
        End With

        If Not ProveriStavki() Then
            ParkirajAkt()
            Return False
        End If
        If Not ProveriStavr() Then
            ParkirajAkt()
            Return False
        End If
        With MojPak
            If .ImaDanokTipD = "N" Then
                .NajdiSmestiZbiroviBezZaokr(.DanDokCena, .DanMagCena, .Kod_Danok)
            Else
                .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, .Kod_Danok)
            End If
            .BeseToc200 = .Toc200
            If .Kto.Trim = "" Then .Kto = BazaTipDok.PrvoKonto(.Sifra_dok)
            ' The customer and object shown on screen overwrite the document's, except where
            ' SitePodatMatStavki has already taken them from the order: Sifra_Za "3", an empty
            ' customer label and Kom_i_Prim_Tipd "D".
            If Not (.Sifra_Za = "3" AndAlso lbltxtKup.Text = "" AndAlso .Kom_i_Prim_Tipd = "D") Then
                .Sifra_Kup = lbltxtKup.Text
                .Sifra_Obj = lbltxtObj.Text
            End If
            ' The saved document date is today's date, replacing what txtDatum_Dok put there; the
            ' due period comes from the order's Rok shown in lbltxtRokDosp.
            .Datum_dok = Date.Today
            .Rok = Konv.TxtVoInt(lbltxtRokDosp.Text)
        End With

        Return True

    End Function

    ''' <summary>
    ''' Groups the grid rows by article into Stavr lines. STKolic is the sum of the kolic column and
    ''' STAlt_Kolic the number of rows, so article A in rows with 3 and 2 gives one line with 5 and
    ''' 2. Rows with no article are skipped and articles keep the order in which they first appear.
    ''' The lines are then priced from the order and stored in MojPak.Stavki only if that succeeds.
    ''' </summary>
    Private Function ProveriStavr() As Boolean
        Dim i, Ind As Integer
        Dim wPostoiVeke As Boolean

        Dim NajnovoStavr As String

        Dim OldUBound As Integer = -1
        Dim Stavkite() As Stavr
        ReDim Stavkite(OldUBound)
        Try
            Dim j As Integer
            For i = 0 To lstPak.BrojNaRedici - 1
                NajnovoStavr = lstPak.Pole("sifart", i + 1).Trim
                If NajnovoStavr = "" Then Continue For

                wPostoiVeke = False
                ' Linear search of the lines built so far; on a match j keeps the found index,
                ' because Exit For leaves the loop counter unchanged.
                For j = 0 To OldUBound
                    If Stavkite(j).STSifra_Art = NajnovoStavr Then
                        wPostoiVeke = True
                        Exit For
                    End If
                Next j

                If Not wPostoiVeke Then
                    OldUBound = OldUBound + 1
                    ReDim Preserve Stavkite(OldUBound)
                    Stavkite(OldUBound).STSifra_Art = NajnovoStavr
                    Stavkite(OldUBound).STKolic = 0
                    Stavkite(OldUBound).STAlt_Kolic = 0
                    Ind = OldUBound
                Else
                    Ind = j
                End If

                Stavkite(Ind).STKolic += Konv.TxtVoDec(lstPak.Pole("kolic", i + 1))
                ' Counts rows per article; SitePodatMatStavki sets this back to zero once the line
                ' matches an order line.
                Stavkite(Ind).STAlt_Kolic += 1

            Next i

            ReDim Preserve Stavkite(OldUBound)

            If Not SitePodatMatStavki(Stavkite, 0) Then
                Return False
            Else
                MojPak.Stavki = Stavkite
            End If

        Catch Ex As Exception
            ' Any exception during grouping or pricing is shown and cancels the save.
            MessageBox.Show(Ex.Message)
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Fills each grouped line with unit, name, tax rates, discounts and prices from the order line
    ''' with the same article, and copies the order key, operator, closing mode and till onto the
    ''' document. Nothing is priced when any of the order unit, type or number labels is empty; the
    ''' function then returns True. An article missing from the order stops the whole save with a
    ''' message.
    ''' </summary>
    Private Function SitePodatMatStavki(ByVal Stavkite() As Stavr, ByVal wProcRand As Decimal) As Boolean
        If Stavkite Is Nothing Then Return True

        Dim I, J As Integer
        Dim wPostoiVeke As Boolean

        Dim pOE, pNar, pBroj As String

        Dim KolkuRedici As Integer = UBound(Stavkite)
        pOE = txtOeNar.Text.Trim
        pNar = txtNarNar.Text.Trim
        pBroj = txtBrNar.Text.Trim

        ' For document types with ImaDanokTipD "N", prices are kept without tax: DanDokCena is set
        ' to "N" here, before the conversions below read it.
        If MojPak.ImaDanokTipD = "N" Then
            MojPak.Kod_Danok = "C"
            MojPak.DanDokCena = "N"
        End If

        If pOE <> "" AndAlso pNar <> "" AndAlso pBroj <> "" Then
            Dim LokNaracka As New BazaNaracki
            Dim rezNar As Boolean
            Dim Gr As Greski

            rezNar = LokNaracka.Podigni(pOE, pNar, pBroj, PodigniOpcii.Postoecki, Gr)
            If Not rezNar Then
                MsgBox("Ne mozam da zemam ceni od nar. " & UnvFormat.OeDokBroj(pOE, pNar, pBroj))
                Return False
            End If

            MojPak.RealOe = pOE
            MojPak.RealDok = pNar
            MojPak.RealBroj = pBroj

            MojPak.RealOper = LokNaracka.SifraOper
            ' The order's closing mode is taken only while the receipt is new; an existing
            ' document gets an empty value.
            If MojPak.SostObj = SostDataObj.DefiniranNov Then
                MojPak.RealNacinZatv = LokNaracka.NacinZatv
            Else
                MojPak.RealNacinZatv = ""
            End If
            MojPak.Kasa = LokNaracka.Kasa

            ' Customer and object come from the order only in the case that DrugoProveriAkc later
            ' leaves untouched, so the two conditions must stay identical.
            If MojPak.Sifra_Za = "3" AndAlso lbltxtKup.Text = "" AndAlso MojPak.Kom_i_Prim_Tipd = "D" Then
                MojPak.Sifra_Kup = LokNaracka.Sifra_Kup
                MojPak.Sifra_Obj = LokNaracka.Sifra_Obj
            End If

            ' KolkuRedici is the upper bound, so the loop includes the last line; an empty array
            ' gives -1 and no iterations.
            For I = 0 To KolkuRedici

                wPostoiVeke = False
                Dim pA As Decimal
                For J = 0 To UBound(LokNaracka.Stavki)
                    If Stavkite(I).STSifra_Art = LokNaracka.Stavki(J).STSifra_Art Then
                        wPostoiVeke = True
                        Stavkite(I).STRBr = I + 1

                        Stavkite(I).STVlIzl = MojPak.VlIzl

                        Stavkite(I).STSEdmera = LokNaracka.Stavki(J).STEdMera
                        Stavkite(I).STImeArt = LokNaracka.Stavki(J).STImeArt

                        Stavkite(I).STAlt_Kolic = 0

                        pA = LokNaracka.Stavki(J).STPOsn
                        Stavkite(I).STDokCena = LokNaracka.Stavki(J).STDokCena
                        ' Prices are converted when the order and this document disagree on
                        ' whether a price includes tax, using the order line's rate pA. With pA
                        ' 18, an order price of 118 with tax becomes 100 without tax, and 100
                        ' without tax becomes 118 with tax; equal flags leave the price unchanged.
                        If LokNaracka.DanDokCena = "D" AndAlso MojPak.DanDokCena = "N" Then
                            Stavkite(I).STDokCena /= 1 + pA / 100
                        ElseIf LokNaracka.DanDokCena = "N" AndAlso MojPak.DanDokCena = "D" Then
                            Stavkite(I).STDokCena *= 1 + pA / 100
                        End If

                        Stavkite(I).STMagCena = LokNaracka.Stavki(J).STMagCena
                        If LokNaracka.DanMagCena = "D" AndAlso MojPak.DanMagCena = "N" Then
                            Stavkite(I).STMagCena /= 1 + pA / 100
                        ElseIf LokNaracka.DanMagCena = "N" AndAlso MojPak.DanMagCena = "D" Then
                            Stavkite(I).STMagCena *= 1 + pA / 100
                        End If

                        Stavkite(I).STPOsn = LokNaracka.Stavki(J).STPOsn
                        If MojPak.ImaDanokTipD = "N" Then
                            Stavkite(I).STPOsnPren = 0
                        Else
                            Stavkite(I).STPOsnPren = LokNaracka.Stavki(J).STPOsnPren
                        End If
                        Stavkite(I).STPTar = LokNaracka.Stavki(J).STPTar

                        Stavkite(I).STDanDokCena = MojPak.DanDokCena
                        Stavkite(I).STDanMagCena = MojPak.DanMagCena

                        Stavkite(I).STCenaIznos = "N"
                        Stavkite(I).STKod_Danok = "D"
                        Stavkite(I).STTros = ""
                        Stavkite(I).STDobav = ""
                        Stavkite(I).STUces = LokNaracka.Stavki(J).STUces
                        Stavkite(I).STNabCena = 0
                        ' For VlIzl "V" the purchase price is the document price with tax removed
                        ' (only when that price includes tax), then reduced by the line discount
                        ' and rounded to 6 decimals. DokCena 118, tax 18 and discount 10 give 100
                        ' × 0.9 = 90.
                        If MojPak.VlIzl = "V" Then
                            Dim wTar As Decimal = 0
                            If MojPak.DanDokCena = "D" Then wTar = pA

                            Stavkite(I).STNabCena = Math.Round((Stavkite(I).STDokCena / (1 + wTar / 100)) * (1 - Stavkite(I).STUces / 100), 6)
                        End If

                        Stavkite(I).STImeMat = ""
                        Stavkite(I).STEdMera = ""
                        Stavkite(I).STSMatUsl = ""
                        Stavkite(I).STKontrSer = ""

                        Stavkite(I).STProc_Rand = wProcRand

                        Stavkite(I).STUcesDod = LokNaracka.Stavki(J).STUcesDod
                        Stavkite(I).STUcesOsn = LokNaracka.Stavki(J).STUcesOsn
                        Stavkite(I).STUcesKol = LokNaracka.Stavki(J).STUcesKol

                        Exit For
                    End If

                Next J
                If Not wPostoiVeke Then
                    MessageBox.Show("Artiklot " & Stavkite(I).STSifra_Art & " go nema vo narackata i ne moze da se vnese")
                    Return False
                End If

            Next I

        End If
        Return True
    End Function

    ''' <summary>
    ''' Copies every grid row that has an article into Stavki and then into MojPak.MagStavr, keeping
    ''' rows separate so each row's box and location survive. The array is sized one past the row
    ''' count first and cut back to the filled count at the end; with no filled rows j stays -1 and
    ''' the result is empty. Every path returns True.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim KolkuRedici As Integer = lstPak.BrojNaRedici

        ' Clears any earlier error mark on the grid and the status bar text before the check.
        GreskaProv.SetError(lstPak, "")
        oForm.staPrv.Panels(0).Text = ""

        ReDim Stavki(KolkuRedici)
        Dim i As Integer
        Dim j As Integer = -1
        Dim Ind As Integer

        For i = 0 To KolkuRedici - 1

            If lstPak.Pole("sifart", i + 1).Trim = "" Then Continue For

            j = j + 1
            Ind = j
            Stavki(Ind).Sifra_Art = lstPak.Pole("sifart", i + 1).Trim
            Stavki(Ind).Kolic = Konv.ObjVoDec(lstPak.Pole("kolic", i + 1).Trim)
            Stavki(Ind).SpecOzn = lstPak.Pole("kutija", i + 1).Trim

            ' The narac column, which holds the ordered quantity, is kept in AltSerBr;
            ' MojPak_DodeliOdObj puts it back in the same column.
            Stavki(Ind).AltSerBr = lstPak.Pole("narac", i + 1).Trim

            Stavki(Ind).SifraKatPak = ""
            Stavki(Ind).LokacPrima = lstPak.Pole("lokac", i + 1).Trim

            ' Row numbers run consecutively over filled rows only, so blank grid rows leave no
            ' gaps in STRbr.
            Stavki(Ind).STRbr = Ind + 1
            Stavki(Ind).STVlIzl = MojPak.VlIzl
        Next i

        ReDim Preserve Stavki(j)

        MojPak.MagStavr = Stavki

        Return True

    End Function

    Private Sub txtDatum_Dok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_Dok.Validated

        MojPak.Datum_dok = txtDatum_Dok.Value
    End Sub

    ''' <summary>
    ''' Entering the document type field replaces its content with the receiving default from
    ''' parameters; together with the same step on leaving, the type stays at that default on this
    ''' screen.
    ''' </summary>
    Private Sub txtSifDok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Enter
        txtSifDok.Text = DefTipDNarPriem
        lblImeDok.Text = BazaTipDok.DajIme(txtSifDok.Text)
    End Sub

    ''' <summary>
    ''' On leaving, the default type is written again and copied into MojPak together with the unit
    ''' shown in txtOePak.
    ''' </summary>
    Private Sub txtSifDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Validated

        txtSifDok.Text = DefTipDNarPriem
        lblImeDok.Text = BazaTipDok.DajIme(txtSifDok.Text)
        MojPak.Sifra_oe = txtOePak.Text.Trim
        MojPak.Sifra_dok = txtSifDok.Text.Trim
    End Sub

    Private Sub txtBrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Validated
        MojPak.Broj_dok = txtBrDok.Text.Trim
    End Sub

    ''' <summary>
    ''' Suggests the next document number from MojPak only when the field holds no usable value
    ''' (below 1) and both unit and type are shown; a number already typed is left alone.
    ''' </summary>
    Private Sub txtBrDok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Enter
        If Konv.TxtVoInt(txtBrDok.Text) < 1 AndAlso txtOePak.Text <> "" AndAlso txtSifDok.Text <> "" Then
            txtBrDok.Text = MojPak.SledenBroj()
        End If
    End Sub

    Private Function txtSifraArt_Izlez() As Boolean
        Return True
    End Function

    Private Function txtKolic_Izlez() As Boolean
        Return True
    End Function

    Private Sub txtSifra_Art_ImamPrivrVrednost() Handles txtSifra_Art.ImamPrivrVrednost
    End Sub

    ''' <summary>
    ''' Accepts one scanned quantity for the entry article and box. It needs a positive quantity and
    ''' an article; otherwise focus just returns to the entry row. lblKolicNar, filled by
    ''' txtArt_Validated, holds the ordered quantity, and a zero there means the article is not on
    ''' the order.
    ''' </summary>
    Private Sub txtKolicPak_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKolicPak.Validated

        Dim wKolicPrif As Decimal = Konv.TxtVoDec(txtKolicPak.Text)
        Dim wArt As String = txtArt.Text.Trim
        Dim wKutijBr As String = txtKutija.Text
        Dim NaracanaKoli As Decimal = Konv.TxtVoDec(lblKolicNar.Text)
        Dim wOpisGresna As String = ""

        If wKolicPrif <= 0 OrElse wArt = "" Then ParkirajAkt() : Return

        ' Since the quantity is known to be positive here, the first test fires exactly when the
        ' ordered quantity is 0. The second test rejects a single entry larger than the whole
        ' ordered amount.
        If wKolicPrif <> NaracanaKoli AndAlso NaracanaKoli = 0 Then
            Msg.Kazi("art-ne-e-vo-nar")
            ParkirajAkt()
            Return
        ElseIf wKolicPrif > NaracanaKoli Then
            Msg.Kazi("priem-nad-nar")
            ParkirajAkt()
            Return
        End If

        Dim wVkKolic As Decimal = 0

        ' Adds this entry to what the grid already holds for the article. With 10 ordered and rows
        ' of 6 and 2 already scanned, entering 3 gives 11 and is rejected with the list of those
        ' rows. Entering 1 gives 9, below 10, and asks for confirmation with No as the default;
        ' entering 2 gives exactly 10 and is accepted without a question.
        GrupnoSkenirano(wArt, wKolicPrif, wVkKolic, wOpisGresna)
        If wVkKolic < NaracanaKoli Then
            If Not Msg.Norrelor("priem-pod-nar", DaNe.Ne, True) Then ParkirajAkt() : Exit Sub
        ElseIf wVkKolic > NaracanaKoli Then
            Msg.Kazi("isporaka-nad-nar", ".rbr: " & wOpisGresna)
            ParkirajAkt()
            Exit Sub
        End If

        ' The article's location is looked up before the row is added and goes into the lokac
        ' column.
        Dim cLocN As String = UnvMater.NajdiLokacZaArt(wArt, True)

        ' On success the article and quantities are cleared but the box number is kept, so further
        ' articles go into the same box.
        If DodajVoGridNajdolu(wArt, lblImeArt.Text.Trim, wKolicPrif, wVkKolic, wKutijBr, NaracanaKoli, cLocN) Then
            IscistiAux(False)
        End If

        ParkirajAkt()

    End Sub

    ''' <summary>
    ''' Clears the entry row. With True it also moves to the next free box number computed from the
    ''' grid; with False the current box stays.
    ''' </summary>
    Private Sub IscistiAux(ByVal wCistiKutija As Boolean)
        If wCistiKutija Then txtKutija.Text = SledenBrojKutija()
        txtArt.Text = "" : lblImeArt.Text = ""
        txtKolicPak.Text = ""
        lblKolicNar.Text = ""
        lblKolicOst.Text = ""
    End Sub

    ''' <summary>
    ''' Appends an accepted scan as the new last grid row and puts the cursor on its kutija cell.
    ''' Blank rows are removed first, so KoiRedi equals the filled rows and the new row's 1-based
    ''' index is KoiRedi + 1; four filled rows put the new row at 5. The row is refused with a
    ''' message when no box number is given.
    ''' </summary>
    Private Function DodajVoGridNajdolu(ByVal wSifArt As String, ByVal wImeArt As String, ByVal wKolic As Decimal,
                                        ByVal wVkKolic As Decimal, ByVal wKutijaBr As String,
                                        ByVal wNaracano As Decimal, ByVal wLokac As String) As Boolean

        If wKutijaBr.Trim = "" Then Msg.Kazi("kutija-ne-vnesena") : Return False

        Dim wPova As NasLstEd = lstPak
        wPova.BrisiPrazniRediciOdLista("sifart")

        Dim KoiRedi As Integer = wPova.BrojNaRedici

        wPova.PocniCrtanje()

        Dim wRedica(6) As String
        wRedica(0) = wSifArt
        wRedica(1) = wImeArt
        ' The narac column receives the ordered quantity and vkkolic the running total including
        ' this entry, both with up to three decimals.
        wRedica(2) = wNaracano.ToString("0.###")

        wRedica(3) = wKolic.ToString("0.###")
        wRedica(4) = wVkKolic.ToString("0.###")
        wRedica(5) = wKutijaBr
        wRedica(6) = wLokac

        lstPak.DodajRedica(wRedica)
        wPova.ZavrsiCrtanjeBezFokus()
        wPova.PocniBezFokus()
        wPova.OdiNaRedicaKolona(KoiRedi + 1, "kutija", False)

        wPova.OsveziOdLista()
        ' DoEvents lets the grid repaint so the new row is on screen before label printing starts.
        System.Windows.Forms.Application.DoEvents()

        ' Prints declaration labels only when chkPecDekl is checked.
        PecatiEtikZaTekRed()

        Return True
    End Function

    Private Shared Function Daj_Narac_Kolic(ByVal wOe As String, ByVal wSifNar As String, ByVal wBrojNar As String, _
                                            ByVal wSifArt As String, ByRef wKolicNar As Decimal) As Boolean
        Dim rez As Boolean = False

        Dim scmd As New SqlCommand, sLokSqlCmd As String
        sLokSqlCmd = "SP_Daj_Narac_Kolic"

        Try
            With scmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = sLokSqlCmd
                .Connection = cn

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@sifra_oe", wOe))
                .Parameters.Add(New SqlParameter("@sifra_nar", wSifNar))
                .Parameters.Add(New SqlParameter("@broj_nar", wBrojNar))
                .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
                .Parameters.Add(New SqlParameter("@KolicNar", SqlDbType.Decimal))
                .Parameters("@KolicNar").Direction = ParameterDirection.Output
                .Parameters("@KolicNar").Scale = 5

                .ExecuteNonQuery()
                wKolicNar = Konv.ObjVoDec(scmd.Parameters("@KolicNar").Value)

                rez = True
            End With
        Catch Ex As Exception
            MessageBox.Show(Ex.Message)
            rez = False
        End Try

        Return rez

    End Function

    ''' <summary>
    ''' After an article is entered, shows its ordered quantity and how much is still to receive. An
    ''' empty article clears the entry row; with no order picked (order number not positive) the
    ''' article is refused and cleared. The remaining quantity is ordered minus what the grid
    ''' already holds, so 12 ordered with 5 scanned shows 7.
    ''' </summary>
    Private Sub txtArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtArt.Validated

        Dim wNar As Decimal
        Dim wAg As String = txtArt.Text.Trim

        If wAg = "" Then IscistiAux(False) : Return
        If Konv.TxtVoInt(txtBrNar.Text) <= 0 Then Msg.Kazi("prvo-prevzemi-naracka") : txtArt.Text = "" : lblImeArt.Text = "" : IscistiAux(False) : Return

        Dim uspesno As Boolean = Daj_Narac_Kolic(txtOeNar.Text, txtNarNar.Text, txtBrNar.Text, wAg, wNar)

        ' When the procedure fails the ordered label is blank and wNar stays 0, so the remaining
        ' quantity shows as the negative of the scanned total.
        If Not uspesno Then
            lblKolicNar.Text = ""
        Else
            lblKolicNar.Text = wNar.ToString("0.###")
        End If

        Dim wVkKolic As Decimal = 0
        ' A literal is passed for the ByRef row list, so that list is discarded and only the total
        ' is used here.
        GrupnoSkenirano(wAg, 0, wVkKolic, "")

        Dim wOst As Decimal = wNar - wVkKolic
        lblKolicOst.Text = wOst.ToString("0.###")

    End Sub

    ''' <summary>
    ''' Function keys mirror the side buttons: F7 picks an order by number, F11 shows the order, F10
    ''' the receiving progress, F9 the summary, F4 the boxes of the entry article and F5 the
    ''' articles without barcode. Alt combinations are not handled here. Every branch except F7
    ''' parks focus on the entry row; F7 does so inside PrevzOdProfra after a successful pick.
    ''' </summary>
    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
            Handles MyBase.KeyDown

        If e.KeyCode = Keys.F7 AndAlso Not e.Alt Then
            PrevzOdProfra()
            e.Handled = True
        ElseIf e.KeyCode = Keys.F11 AndAlso Not e.Alt Then
            CistoViewNar()
            e.Handled = True
            ParkirajAkt()
        ElseIf e.KeyCode = Keys.F10 AndAlso Not e.Alt Then
            CistoPrikNapredok()
            e.Handled = True
            ParkirajAkt()
        ElseIf e.KeyCode = Keys.F9 AndAlso Not e.Alt Then
            CistoSuma()
            e.Handled = True
            ParkirajAkt()
        ElseIf e.KeyCode = Keys.F4 AndAlso Not e.Alt Then
            CistoKadeE()
            e.Handled = True
            ParkirajAkt()
        ElseIf e.KeyCode = Keys.F5 AndAlso Not e.Alt Then
            CistoArtBezKod()
            e.Handled = True
            ParkirajAkt()
        End If

    End Sub

    ''' <summary>
    ''' Lets the user pick the order from a list instead of typing its key. It is allowed only on a
    ''' new, unsaved document; a document loaded from the database or an undefined one gets a
    ''' message instead.
    ''' </summary>
    Private Sub cmdPrikNar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrikNar.Click
        If MojPak.SostObj = SostDataObj.DefiniranOdBaza Then Msg.Por("prevznovdok") : Exit Sub
        If MojPak.SostObj = SostDataObj.Nedefiniran Then Msg.Por("prvozapnovdok") : Exit Sub

        Dim cCn As New SqlCommand
        Dim RezVred As String, brw As Integer
        Dim frmM As frmMatic

        Dim TipNar As String = TekParam.ZemiStr("nar_brz_dok").Trim
        TipNar = "22"
        ' The list is limited to orders dated from four days before today up to today that are not
        ' yet realized (@Realiz "N").
        brw = -4

        Dim OrgsOe As String = TekParam.ZemiStr("nar_brz_oe").Trim

        ' A second unit group from grpzalnar2, when set, is appended after a comma, so the
        ' procedure receives both groups in one string.
        Dim pr2 As String = TekParam.ZemiStr("grpzalnar2").Trim
        If pr2 <> "" Then
            OrgsOe = OrgsOe & "," & pr2
        End If

        With cCn
            .Connection = cn
            .CommandType = CommandType.StoredProcedure

            .CommandText = "sp_PreglNarKratok"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", OrgsOe))
            .Parameters.Add(New SqlParameter("@Koi_TipNar", TipNar))
            .Parameters.Add(New SqlParameter("@Datum_Od", Date.Today.AddDays(brw)))
            .Parameters.Add(New SqlParameter("@Datum_Do", Date.Today))
            .Parameters.Add(New SqlParameter("@Realiz", "N"))
        End With

        frmM = New frmMatic("NARACKI", cCn)
        frmM.ShowDialog()

        ' If the list form leaves a follow-up form, focus is handed to it on the main form.
        If Not frmM.NarednaForma Is Nothing Then
            oForm.ActiveControl = frmM.NarednaForma
        End If
        RezVred = frmM.Sifra
        frmM.Close()

        ' The list returns the order's ID, and a second procedure turns it into unit, type and
        ' number. A failed read shows the error; an empty number then ends here with focus parked.
        If RezVred <> "" Then
            Dim NarID As Integer
            Dim OrgCom As String = "", SifraNar As String = "", brojnar As String = ""

            NarID = Konv.TxtVoInt(RezVred)
            Dim rs As SqlDataReader

            Dim cmd As New SqlCommand
            With cmd
                Try
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_PodigniNarackiSkrSoID"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@NarID", NarID))
                    rs = .ExecuteReader
                    If rs.Read Then
                        OrgCom = Konv.ObjVoStr(rs.Item("Sifra_OE"))
                        SifraNar = Konv.ObjVoStr(rs.Item("Sifra_Nar"))
                        brojnar = Konv.ObjVoStr(rs.Item("Broj_Nar"))
                    End If
                    rs.Close()
                Catch Ex As Exception
                    Try
                        rs.Close()
                    Catch E1 As Exception
                    End Try

                    MessageBox.Show(Ex.Message)
                End Try
            End With
            If brojnar = "" Then ParkirajAkt() : Exit Sub
            CistoPrevOdProfra(OrgCom, SifraNar, brojnar)

            ParkirajAkt()
            Exit Sub
        End If
    End Sub

    Private Sub cmdOdProfra_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOdProfra.Click
        PrevzOdProfra()
    End Sub

    ''' <summary>
    ''' Asks for an order unit, type and number in a dialog prefilled from parameters nar_brz_oe and
    ''' nar_brz_dok, then loads that order. The same document-state rule as the list button applies.
    ''' </summary>
    Private Sub PrevzOdProfra()
        If MojPak.SostObj = SostDataObj.DefiniranOdBaza Then Msg.Por("prevznovdok") : Exit Sub
        If MojPak.SostObj = SostDataObj.Nedefiniran Then Msg.Por("prvozapnovdok") : Exit Sub

        Dim brdok, OrgEditNaracka, TipNaracka As String

        OrgEditNaracka = TekParam.ZemiStr("nar_brz_oe").Trim
        TipNaracka = TekParam.ZemiStr("nar_brz_dok").Trim

        Dim wRez As Boolean
        wRez = Izbor.Opcii("prevz-dok", "OrgEd", OrgEditNaracka,
                                    "OrgEd", 3,
                                    "tipdok", TipNaracka, "TipNarac", 3,
                                    "prevz-dok-broj", brdok, 8)
        If Not wRez Then Msg.Por("neizbra") : Exit Sub

        ' All three values must read as positive integers; a blank or zero value stops with a
        ' message.
        If Konv.TxtVoInt(brdok) <= 0 OrElse Konv.TxtVoInt(OrgEditNaracka) <= 0 OrElse Konv.TxtVoInt(TipNaracka) <= 0 Then
            Msg.Por("neispbrdok")
            Exit Sub
        End If

        CistoPrevOdProfra(OrgEditNaracka, TipNaracka, brdok)

        ParkirajAkt()

    End Sub

    ''' <summary>
    ''' Loads an order and, only if it passes every check, shows its fields and sets this document's
    ''' unit and number. Checks run in order: the order exists; this document's type is in the
    ''' order's allowed type list when that list is not empty; with TekParam.StatDokFors "D" the
    ''' order status must be "N"; the order is not fully realized; for an issue document (VlIzl "I",
    ''' Znak not negative) its customer is not blocked. A failed check leaves the screen unchanged.
    ''' </summary>
    Private Sub CistoPrevOdProfra(ByVal OdOrgEd As String, ByVal OdTipNar As String, ByVal OdBrojDok As String)

        Dim Gr As Greski
        Dim LokMetka As New BazaNaracki
        OdOrgEd = OdOrgEd.Trim
        OdTipNar = OdTipNar.Trim
        OdBrojDok = OdBrojDok.Trim
        If Not LokMetka.Podigni(OdOrgEd, OdTipNar, OdBrojDok, PodigniOpcii.Postoecki, Gr) Then
            Msg.Por("profaktnarnepostoi", UnvFormat.OeDokBroj(OdOrgEd, OdTipNar, OdBrojDok))
            Exit Sub
        End If
        If LokMetka.FraTipdSamo <> "" Then
            If Not UnvPole.ElementLiEVoLista(MojPak.Sifra_dok, LokMetka.FraTipdSamo) Then
                Msg.Kazi("moze-nar-samo-vo-tipdok", LokMetka.FraTipdSamo)
                Exit Sub
            End If
        End If

        If TekParam.StatDokFors = "D" AndAlso LokMetka.StatDokNar <> "N" Then
            Msg.Por("narnal") : Exit Sub
        End If
        Dim wNacZatv As String = LokMetka.NacinZatv
        If UnvMater.NarCelaRealDali(LokMetka.Realiziran, wNacZatv) Then Msg.Por("profaktnarreal", UnvFormat.OeDokBroj(OdOrgEd, OdTipNar, OdBrojDok)) : Exit Sub

        If MojPak.VlIzl = "I" AndAlso MojPak.Znak >= 0 AndAlso MaskDokr.BlokiranKom(LokMetka.Sifra_Kup) Then
            Msg.Por("nnedozvispkom")
            Exit Sub
        End If

        ' Order fields are filled before the unit and number are set, and both only after all
        ' checks have passed.
        PostaviPolinjaOdNar(LokMetka)

        PostaviIzleznaOrgEd(LokMetka)
    End Sub

    ''' <summary>
    ''' Fills the order area from the document's own Real fields and customer, for a document read
    ''' from the database; the date label shows the document's date here.
    ''' </summary>
    Private Sub PostaviPolinjaOdPak()
        With MojPak
            txtOeNar.Text = .RealOe
            txtNarNar.Text = .RealDok
            txtBrNar.Text = .RealBroj
            bOePak = .RealOe
            bNarPak = .RealDok
            bBrPak = .RealBroj
            lbltxtKup.Text = .Sifra_Kup
            lblImeKup.Text = BazaKomint.ImeDaj(.Sifra_Kup)
            lbltxtObj.Text = Konv.ObjVoStr(.Sifra_Obj)
            lblImeObj.Text = BazaKObj.ImeDaj(.Sifra_Kup, .Sifra_Obj)
            lbltxtDatumNar.Text = .Datum_dok.ToString("dd.MM.yyyy")
            lbltxtRokDosp.Text = .Rok.ToString("0")
        End With
    End Sub

    ''' <summary>
    ''' Fills the order area and the stored order key from a loaded order, with dates as dd.MM.yyyy
    ''' and the due period without decimals. Nothing clears them all, which is how OdPocetok
    ''' detaches a fresh document from any order.
    ''' </summary>
    Private Sub PostaviPolinjaOdNar(ByVal wMojaNar As BazaNaracki)
        If wMojaNar Is Nothing Then
            txtOeNar.Text = ""
            txtNarNar.Text = ""
            txtBrNar.Text = ""
            bOePak = ""
            bNarPak = ""
            bBrPak = ""
            lbltxtKup.Text = ""
            lblImeKup.Text = ""
            lbltxtObj.Text = ""
            lblImeObj.Text = ""
            lbltxtDatumNar.Text = ""
            lbltxtRokDosp.Text = ""
            Exit Sub
        End If

        With wMojaNar
            txtOeNar.Text = .Sifra_oe
            txtNarNar.Text = .Sifra_Nar
            txtBrNar.Text = .Broj_Nar
            bOePak = .Sifra_oe
            bNarPak = .Sifra_Nar
            bBrPak = .Broj_Nar
            lbltxtKup.Text = .Sifra_Kup
            lblImeKup.Text = BazaKomint.ImeDaj(.Sifra_Kup)
            lbltxtObj.Text = Konv.ObjVoStr(.Sifra_Obj)
            lblImeObj.Text = BazaKObj.ImeDaj(.Sifra_Kup, Konv.ObjVoStr(.Sifra_Obj))
            lbltxtDatumNar.Text = .Datum_dok.ToString("dd.MM.yyyy")
            lbltxtRokDosp.Text = .Rok.ToString("0")
        End With
    End Sub

    ''' <summary>
    ''' Puts this receipt under the default receiving unit, takes the next document number and shows
    ''' both on screen; does nothing when no order is given.
    ''' </summary>
    Private Sub PostaviIzleznaOrgEd(ByVal wMojaNar As BazaNaracki)
        If wMojaNar Is Nothing Then Exit Sub

        Dim wOe As String = DefOeNarPriem
        Dim wBroj As String
        With MojPak
            .PostaviOeAkoMoras(wOe)
            ' The number is requested after the unit is set, since it is taken from MojPak.
            wBroj = MojPak.SledenBroj()
            .PostaviBrojDokAkoMoras(wBroj)
            txtOePak.Text = wOe
            txtBrDok.Text = wBroj
        End With
    End Sub

    Private Sub cmdViewNar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdViewNar.Click
        CistoViewNar()
    End Sub

    Private chkPecDekl As OpstCheckBox
    Private DefPecKutVednas As String

    Private NasaFirmaKom As String
    Private chkKutEtik As OpstCheckBox

    ''' <summary>
    ''' Shows a wait message and lets it paint through DoEvents, opens the order report through
    ''' IzvMater.Naracka for the order shown, then removes the message.
    ''' </summary>
    Private Sub CistoViewNar()
        PorakaCekajLokalna.Javi()

        System.Windows.Forms.Application.DoEvents()
        IzvMater.Naracka("E", txtOeNar.Text, txtNarNar.Text, txtBrNar.Text, False, "", DaNe.Ne, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)

        PorakaCekajLokalna.Brisi()
    End Sub

    Private Sub btnSuma_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSuma.Click
        CistoSuma()
    End Sub

    ''' <summary>
    ''' Summary of the grid for a defined document: number of filled rows, total scanned quantity
    ''' and an amount from each article's fixed price for the unit in txtOePak. Each line is rounded
    ''' to 2 decimals before it is added, so 3 × 1.255 adds 3.77. An article without a price counts
    ''' with price 0.
    ''' </summary>
    Private Sub CistoSuma()
        If MojPak.SostObj <> SostDataObj.DefiniranNov AndAlso MojPak.SostObj <> SostDataObj.DefiniranOdBaza Then Msg.Por("prvozapdoksema") : Exit Sub

        Dim KoiRedi As Integer = lstPak.BrojNaRedici
        Dim i As Integer, VkAmount As Decimal = 0
        Dim VkKolic, wKolic, wCena As Decimal, wSifArt As String, ukizai As Decimal
        Dim wFirma As String = txtOePak.Text.Trim
        For i = 0 To KoiRedi - 1
            wSifArt = Konv.ObjVoStr(lstPak.Pole("sifart", i + 1)).Trim
            If wSifArt <> "" Then
                wKolic = Konv.ObjVoDec(lstPak.Pole("kolic", i + 1))
                If Not UnvMater.NajdiFixnaCenaEfik(wFirma, wSifArt, UnvMater.FiksniCeni.SpeCena, wCena) Then wCena = 0
                ukizai += 1
                VkKolic += wKolic
                VkAmount += Math.Round(wKolic * wCena, 2)
            End If
        Next i

        MessageBox.Show("Linii: " & ukizai.ToString("0") & vbCrLf & _
                        "Kolicina: " & VkKolic.ToString("0.###") & vbCrLf & _
                        "Fakturen iznos: " & VkAmount.ToString("0.00"))

        ParkirajAkt()
    End Sub

#Region "pecatenje"
    ''' <summary>
    ''' Printing for the saved document in two rounds. The first asks how many copies of the receipt
    ''' against the order to print (1 by default) and skips that round on cancel or a non-positive
    ''' count. The second asks how many packing lists to print; cancelling it ends printing.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        Dim koku As Integer = 1
        If Izbor.Opcii("pec-spor-nar-dok", "kolku-dokumenti", koku) AndAlso koku > 0 Then
            Dim i As Integer
            System.Windows.Forms.Application.DoEvents()
            For i = 1 To koku
                IzvMater.NarDok1Spor("P", MojPak.Sifra_oe, MojPak.Sifra_dok, MojPak.Broj_dok, txtOeNar.Text.Trim, txtNarNar.Text.Trim, txtBrNar.Text.Trim)
            Next i
        End If

        Dim kolkuK As Integer = 0
        If Not Izbor.Opcii("pec-dokumenti", "kolku-packl", kolkuK) Then
            Exit Sub
        End If

        Dim j As Integer
        System.Windows.Forms.Application.DoEvents()
        For j = 1 To kolkuK
            IzvMater.PecPakingListaITI("P", MojPak.Sifra_oe, MojPak.Sifra_dok, MojPak.Broj_dok, "D")
        Next j
    End Sub

    ''' <summary>
    ''' Prints declaration labels for a row when chkPecDekl is checked, with the article and
    ''' quantity read from the grid's sifart and kolic editors. The label count is the quantity
    ''' rounded up and capped by MaxEtikPak when that is positive: 2.3 gives 3, and 25 with a cap of
    ''' 10 gives 10.
    ''' </summary>
    Private Sub PecatiEtikZaTekRed()
        If Not chkPecDekl.Checked Then Exit Sub

        Dim kolku As Integer
        Dim KodArt As String, MAltKol As Decimal
        Dim pom As PecEtikNov, gr As Greski

        Dim imeEtik As String

        KodArt = txtSifra_Art.Text.Trim
        MAltKol = Konv.TxtVoDec(txtKolic.Text.Trim)
        kolku = Math.Ceiling(MAltKol)
        If MaxEtikPak > 0 AndAlso kolku > MaxEtikPak Then kolku = MaxEtikPak

        imeEtik = "Deklaracija.xml"

        Dim KupOint As String
        KupOint = lbltxtKup.Text.Trim
        ' The object is appended after a slash only when its code reads as a positive number.
        If Konv.TxtVoInt(lbltxtObj.Text) > 0 Then KupOint = KupOint & "/" & lbltxtObj.Text.Trim

        Dim Neto As String = ""

        Dim MatA As New BazaArtikl
        With MatA
            If .Podigni(KodArt, PodigniOpcii.Postoecki, gr) Then
                ' Shelf-life text: 999 means unlimited, VoPDA "D" gives a count of months after
                ' opening, and otherwise the month name and year that many months after today. A
                ' found article gets a closing full stop even when it has no shelf life.
                If .RokTraDen > 0 Then
                    Neto = "Rok na traewe: "
                    If .RokTraDen = 999 Then
                        Neto &= " Neograni~en"
                    ElseIf .VoPDA = "D" Then
                        Neto &= .RokTraDen.ToString("0") & " meseci od denot na otvarawe"
                    Else
                        Dim wDatRT As Date = Date.Today.AddMonths(.RokTraDen), mes, god As Integer
                        mes = wDatRT.Month : god = wDatRT.Year
                        Neto &= DatVre.VratiMesecIme(mes, True) & " " & god.ToString("0")
                    End If
                End If

                Neto &= "."
            End If
        End With

        pom = New PecEtikNov(Me, kolku, KodArt, KodArt, "", "", "", "", "", "", "", "", "", KojaCena.DogCena, PatekaXML & imeEtik, "", KupOint, Neto)
    End Sub

    ''' <summary>
    ''' Prints a box label when chkKutEtik is checked, showing the box's net and gross weight, the
    ''' buyer from the customer shown and the seller from parameter Nasa_Firma_Kom. Captions stay
    ''' without values when a party cannot be loaded.
    ''' </summary>
    Private Sub PecEtikKutija(ByVal wBrKutija As String, ByVal wTipKutija As String)
        If Not chkKutEtik.Checked Then Exit Sub
        Dim gr As Greski
        Dim imeEtik As String
        Dim pom As PecEtikNov

        imeEtik = "Kutija.xml"

        Dim VkNeto As Decimal, VkBruto As Decimal

        OdrNetoBruto(wBrKutija, wTipKutija, VkNeto, VkBruto)

        Dim Neto As String
        Neto = "Net Weight KG: " & VkNeto.ToString("0.00")

        Dim Bruto As String
        Bruto = "Gross Weight KG: " & VkBruto.ToString("0.00")

        Dim KutijaOznaka As String = wBrKutija

        Dim buyer, buyername, buyeraddr, buyercity, buyercountry As String
        Dim wFirma1 As BazaKomint
        Dim rez As Boolean

        buyer = "Buyer: "
        buyername = "Name: "
        buyeraddr = "Address: "
        buyercity = "City: "
        buyercountry = "Country: "
        wFirma1 = New BazaKomint
        With wFirma1
            Dim wSif As String
            wSif = lbltxtKup.Text.Trim
            rez = .Podigni(wSif, PodigniOpcii.Postoecki, gr)

            If rez Then
                buyername &= .ImeKup.Trim
                buyeraddr &= .Adresa.Trim
                buyercity &= .SMesto.Trim
                buyercountry &= .Zemja.Trim
            End If
        End With

        Dim seller, sellername, selleraddr, sellercity, sellercountry As String
        Dim wKup1 As BazaKomint

        seller = "Seller: "
        sellername = "Name: "
        selleraddr = "Address: "
        sellercity = "City: "
        sellercountry = "Country: "
        ' The same BazaKomint object is reused for the seller; the buyer texts have already been
        ' copied into strings before this second Podigni reloads it.
        wKup1 = wFirma1
        With wKup1
            rez = .Podigni(NasaFirmaKom, PodigniOpcii.Postoecki, gr)

            If rez Then
                sellername &= .ImeKup.Trim
                selleraddr &= .Adresa.Trim
                sellercity &= .SMesto.Trim
                sellercountry &= .Zemja.Trim
            End If
        End With

        pom = New PecEtikNov(Me, PatekaXML & imeEtik, "", buyer, buyername, buyeraddr, buyercity, buyercountry, seller, sellername, selleraddr, sellercity, sellercountry, Bruto, Neto, KutijaOznaka)

    End Sub

    ''' <summary>
    ''' Totals the weights of one box. For each grid row in that box, the article's Tezina and
    ''' BrutoTezina are divided by 1000 and multiplied by the row quantity, so 250 for 4 pieces adds
    ''' 1.00. Rows whose article cannot be loaded add nothing, and box numbers are compared after
    ''' trimming.
    ''' </summary>
    Private Sub OdrNetoBruto(ByVal wBrKutija As String, ByVal wTipKutija As String,
                             ByRef wVkNeto As Decimal, ByRef wVkBruto As Decimal)

        Dim i As Integer
        Dim wSifArt As String
        Dim wKolicArt As Decimal
        Dim MrtA As BazaArtikl
        Dim gr As Greski

        Dim KoiRedi As Integer = lstPak.BrojNaRedici
        wBrKutija = wBrKutija.Trim
        wTipKutija = wTipKutija.Trim
        wVkNeto = 0
        wVkBruto = 0
        For i = 0 To KoiRedi - 1
            If lstPak.Pole("sifart", i + 1).Trim <> "" AndAlso _
               lstPak.Pole("kutija", i + 1).Trim = wBrKutija Then
                wSifArt = lstPak.Pole("sifart", i + 1).Trim
                wKolicArt = Konv.TxtVoDec(lstPak.Pole("kolic", i + 1).Trim)
                MrtA = New BazaArtikl
                With MrtA
                    If .Podigni(wSifArt, PodigniOpcii.Postoecki, gr) Then
                        wVkNeto += (CDec(.Tezina) / 1000) * wKolicArt
                        wVkBruto += (CDec(.BrutoTezina) / 1000) * wKolicArt
                    End If
                End With
            End If
        Next i

        ' The box type's Param1 plus Param2 are then added to gross weight only.
        Dim BMrtSpec As New BazaKatSpecTipMat
        If BMrtSpec.Podigni(wTipKutija, PodigniOpcii.Postoecki, gr) Then
            wVkBruto += BMrtSpec.Param1 + BMrtSpec.Param2
        End If

    End Sub

    Private Function SledenBrojKutija() As String
        'vrakja kolku logicki vo kutija ima, dodeka logistikata ima kutii

        Dim Kutija As Integer = 0
        ' The next box number is the largest numeric box in the grid plus one: boxes 1, 3 and 2
        ' give "4", and an empty grid gives "1". A number freed by deleting rows is reused only
        ' when it was the highest.
        Dim KoiRedi As Integer = lstPak.BrojNaRedici
        Dim rezKutija As Integer

        Dim i As Integer
        For i = 0 To KoiRedi - 1
            If Konv.ObjVoInt(lstPak.Pole("kutija", i + 1)) > Kutija Then
                Kutija = Konv.ObjVoInt(lstPak.Pole("kutija", i + 1))
            End If
        Next i

        rezKutija = Kutija + 1

        Return rezKutija.ToString

    End Function

#End Region

    Private Sub btnPrikKadeE_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrikKadeE.Click
        CistoKadeE()
    End Sub

    ''' <summary>
    ''' Shows in which boxes, and with which quantities, the entry article has been scanned, one
    ''' entry per matching grid row in grid order. It needs an article in txtArt.
    ''' </summary>
    Private Sub CistoKadeE()
        Dim wAgIze As String = txtArt.Text.Trim
        If wAgIze = "" Then MsgBox("Prvo vnesi artikl") : Exit Sub

        Dim OrigRedici As Integer = lstPak.BrojNaRedici
        Dim KolicinaFilt() As PrikArtKut.ArtKut
        ' Sized for every grid row, then cut to the matches found.
        ReDim KolicinaFilt(OrigRedici - 1)
        Dim broj As Integer = 0 'ova vo slucaj da nema ni edna stavka
        Dim i As Integer, ind As Integer
        For i = 0 To OrigRedici - 1
            If Konv.ObjVoStr(lstPak.Pole("sifart", i + 1)).Trim = wAgIze Then
                broj += 1
                ind = broj - 1
                KolicinaFilt(ind).Kolicina = Konv.ObjVoDec(lstPak.Pole("kolic", i + 1))
                KolicinaFilt(ind).Kutija = Konv.ObjVoStr(lstPak.Pole("kutija", i + 1))
            End If
        Next

        ReDim Preserve KolicinaFilt(broj - 1)

        Dim Kolicina2 As New PrikArtKut(KolicinaFilt)
        Kolicina2.ShowDialog()

    End Sub

    'vraka dali e za kontrolno skenirawe kolicina
    Private Function GrupnoSkenirano(ByVal wSifArt As String, ByVal wSegaKolic As Decimal,
                                     ByRef wVkupnoSkenirano As Decimal,
                                     ByRef wVoKoiRedici As String) As Boolean
        ' Sums the kolic column over all grid rows of the article and adds wSegaKolic, returning
        ' the total in wVkupnoSkenirano and the 1-based row numbers as a comma list. Rows 2 and 5
        ' holding 3 and 4, plus 2 now, give 9 and "2,5". Every path returns True.
        Dim i As Integer
        Dim KoiRedi As Integer = lstPak.BrojNaRedici

        Dim VkupnoSkenirano As Decimal = 0
        wVoKoiRedici = ""
        For i = 0 To KoiRedi - 1
            If Konv.ObjVoStr(lstPak.Pole("sifart", i + 1)).Trim = wSifArt Then
                VkupnoSkenirano += Konv.ObjVoDec(lstPak.Pole("kolic", i + 1))
                If wVoKoiRedici <> "" Then wVoKoiRedici &= ","
                wVoKoiRedici &= (i + 1).ToString
            End If
        Next i
        wVkupnoSkenirano = VkupnoSkenirano + wSegaKolic

        Return True
    End Function

    Private Sub cmdArtBezKod_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdArtBezKod.Click
        CistoArtBezKod()
    End Sub

    ''' <summary>
    ''' Lists the order's articles without barcode. The picked code goes into txtArt with its name
    ''' and takes focus, so leaving the field runs txtArt_Validated and loads the quantities. An
    ''' empty or missing result only shows a message.
    ''' </summary>
    Private Sub CistoArtBezKod()
        Dim RezTabela As DataTable
        RezTabela = UnvNarForm.ArtBezBarKod(txtOeNar.Text, txtNarNar.Text, txtBrNar.Text)

        If RezTabela Is Nothing OrElse RezTabela.Rows.Count <= 0 Then
            MsgBox("Nema takvi")
            Exit Sub
        End If

        Dim pa As PickArt
        pa = New PickArt(RezTabela)
        Dim rez As String
        rez = pa.VratiVrednost
        If rez <> "" Then
            txtArt.Text = rez
            lblImeArt.Text = BazaArtikl.ImeDaj(txtArt.Text.Trim)
            txtArt.Focus()
        End If
    End Sub

    Private Sub btnNapredok_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNapredok.Click

        CistoPrikNapredok()
        Exit Sub

    End Sub

    ''' <summary>
    ''' Receiving progress report for the picked order. The option dialog starts on the first
    ''' choice: 1 passes "N", 2 passes "S", 3 passes "R", and 0 cancels. The table from
    ''' UnvNarForm.StavkiNarVoTek is combined with the unsaved grid quantities before it is wrapped
    ''' in a new DataSet for the report.
    ''' </summary>
    Private Sub CistoPrikNapredok()
        If MojPak.SostObj = SostDataObj.Nedefiniran Then Msg.Por("prvozapdoksema") : Exit Sub

        Dim rez As Integer
        Dim opcii() As String = { _
         "x-preostanati", _
         "x-site-stavki", _
         "x-spremani"}
        rez = 1
        Izbor.OpciiGrpRes("izberi-opcija", opcii, rez)
        If rez = 0 Then Exit Sub

        Dim Nasl As String, ozn As String
        If rez = 1 Then
            ozn = "N"
            Nasl = "preostanati"
        ElseIf rez = 2 Then
            ozn = "S"
            Nasl = "site"
        Else
            ozn = "R"
            Nasl = "spremani"
        End If

        PorakaCekajLokalna.Javi()
        System.Windows.Forms.Application.DoEvents()

        Dim dtTabela As DataTable
        dtTabela = UnvNarForm.StavkiNarVoTek(txtOeNar.Text, txtNarNar.Text, txtBrNar.Text, ozn)
        ' NapolniSoPodatociOdGrid may replace dtTabela with a filtered copy through its ByRef
        ' parameter, so the table added to the DataSet below is the filtered one.
        NapolniSoPodatociOdGrid(dtTabela, ozn)

        Dim dsNovDataSet As DataSet
        dsNovDataSet = New DataSet
        dsNovDataSet.Tables.Add(dtTabela)

        IzvCD.NarackaVoTek(dsNovDataSet, Nasl)

        PorakaCekajLokalna.Brisi()

        ParkirajAkt()

    End Sub

    ''' <summary>
    ''' Adds the quantity of each filled grid row to KolicDok of the table row with the same
    ''' article, so the report counts scans not yet saved. With "S" the whole table is kept;
    ''' otherwise matching rows are imported into a clone and the ByRef parameter is pointed at it.
    ''' With Kolic 10, saved KolicDok 4 and 6 in the grid, KolicDok becomes 10, so the row drops out
    ''' of the "N" set and stays in the "R" set.
    ''' </summary>
    Private Sub NapolniSoPodatociOdGrid(ByRef dtTabela As DataTable, ByVal wOznOpc As String)
        'ova go napravi samo za naracki bez seriski nu~nosti

        'odi go gridot
        'pogodi gi kolonite i pronajdi go
        'na edna smetni steba dokolku ima sovpagawe
        '1. ako se site da gi zeme od tabelata
        '2. ako se spremni da bea site i kolicina dok ja izednace so narac
        '3. ako se nespremni da bea site i kolic-kolicdok mora da e pogolemo od 0

        If dtTabela Is Nothing Then Exit Sub

        Dim i, j As Integer
        Dim KoiRedi As Integer = lstPak.BrojNaRedici
        Dim kolicDeklaracija As Decimal

        Dim kolicTabela As Integer = dtTabela.Rows.Count

        Dim SifraVoGrid As String
        For i = 0 To KoiRedi - 1
            SifraVoGrid = Konv.ObjVoStr(lstPak.Pole("sifart", i + 1)).Trim

            If SifraVoGrid = "" Then Continue For

            kolicDeklaracija = Konv.ObjVoDec(lstPak.Pole("kolic", i + 1))

            For j = 0 To kolicTabela - 1
                If Konv.ObjVoStr(dtTabela.Rows(j).Item("Sifra_Art")).Trim = SifraVoGrid Then
                    ' Only the first matching table row is raised; a later table row for the same
                    ' article keeps its value.
                    dtTabela.Rows(j).Item("KolicDok") = Konv.ObjVoDec(dtTabela.Rows(j).Item("KolicDok")) + kolicDeklaracija
                    Exit For
                End If
            Next j
        Next i

        If wOznOpc = "S" Then Exit Sub

        Dim novaTabela As DataTable
        novaTabela = dtTabela.Clone

        Dim Setilo As DataSet, Filter As String
        Setilo = dtTabela.DataSet
        ' "N" keeps rows still short of the ordered quantity, and any other option keeps rows with
        ' some quantity received.
        If wOznOpc = "N" Then
            Filter = "Kolic - KolicDok > 0"
        Else
            Filter = "KolicDok <> 0"
        End If
        Dim red As DataRow
        For Each red In dtTabela.Select(Filter)
            novaTabela.ImportRow(red)
        Next

        ' The clone has no DataSet, so the caller can add it to a new one.
        dtTabela = novaTabela

    End Sub

End Class
