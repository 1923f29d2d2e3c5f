' Builds and saves a stock document, held in MojPak, by scanning articles from a chosen
' BazaNaracki into the lstPak grid, where each row carries a kutija number and later a tipkut
' code. An order is attached either from the constructor arguments in DrugoLoad, from a picker
' list (cmdPrikNar) or from an entry dialog (F7). CistoPrevOdProfra then validates it and fills
' the order fields. txtArt_Validated looks up the ordered and remaining quantity,
' txtKolicPak_Validated checks the scanned quantity against the order and appends a grid row, and
' CistoPromenaKutija stamps a tipkut on every row of the current kutija and moves to the next
' number. On accept, DrugoProveriAkc turns the grid into MojPak.MagStavr, then aggregates it per
' article with prices copied from the order, and only then computes totals. The state shared
' across methods is MojPak, the Stavki array, the bOePak/bNarPak/bBrPak order triple and
' bGridAktiven.
Imports System.Data.SqlClient

Public Class MaskNarPak

    ''' <summary>
    ''' The last three arguments name an order by org unit, type and number; DrugoLoad loads it
    ''' automatically only when the number converts to an integer above zero.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaMagStavr, ByVal AktMoznost As String, ByVal wOePak As String, ByVal wNarPak As String, ByVal wBrPak As String)
        MyBase.New(LokObj, True, AktMoznost, True)
        InitializeComponent()
        '----  Koga kje go izedam prebaci go posle go InitializeComponent
        '     -----------------------------------------------------------
        MojPak = LokObj
        ' These three fields always mirror the order currently shown; PostaviPolinjaOdNar and
        ' PostaviPolinjaOdPak overwrite them whenever the order fields change.
        bOePak = wOePak
        bNarPak = wNarPak
        bBrPak = wBrPak
    End Sub

    ''' <summary>
    ''' Fixed form height handed to the base class layout.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 590
    End Function
    ''' <summary>
    ''' Lays out the header group, the side buttons and the grid; the grid column order set here is
    ''' relied on positionally by every place that builds a row array.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim fontGrid As Font = New Font(TekProm.fontTekNum, 12)
        Dim fontLst As Font = New Font(TekProm.fontTek, 12)
        Dim fontNum As Font = New Font(TekProm.fontTekNum, 12)


        '   ovie se od osnovna klasa - mora da pagjaat tuka za da ke rabotat WInMessage
        GreskaProv.ContainerControl = Me

        Call OpstiPodatociForma("meni-popis", 550, TekProm.fontTekNum, 9, 860)
        Me.Width = 930

        Call SetirajParamForma(TekProm.TipoviMaski.Sredna)
        EscapeZatvoriForma = False


        Call NovGroup(grboxOsn)
        Call DodPole("dokument", 3, lblOePak, txtOePak)
        With txtOePak
            .BorderStyle = BorderStyle.FixedSingle
            .Font = New Font(TekProm.fontTekNum, 10, FontStyle.Regular)
        End With

        '--- sifra dok
        Call DodPoleDesnoOpis("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 15)
        ' The code label is collapsed to zero width and the three controls are shifted 240 pixels
        ' left, so the code box and its name label sit at the label's former position.
        lblSifDok.Width = 0
        Dim wProm As Integer = 240
        lblSifDok.Left = lblSifDok.Left - wProm
        txtSifDok.Left = txtSifDok.Left - wProm
        lblImeDok.Left = lblImeDok.Left - wProm

        Call DodPole("m-brdok", 6, lblBrDok, txtBrDok)

        '--- treba da si napravi LEFT od onoj do nego

        Call DodPole("p-br_naracka", 3, lblOeNar, txtOeNar)
        With txtOeNar
            .BorderStyle = BorderStyle.FixedSingle
            .Font = New Font(TekProm.fontTekNum, 10, FontStyle.Regular)
        End With
        ' The order type, number, date and due-day boxes are chained on one row, each starting 5
        ' pixels right of the previous control's right edge, so widening one pushes the rest
        ' along.
        Call DodPoleDesnoBezLbl(3, txtNarNar, lblOeNar, 5)
        With txtNarNar
            .BorderStyle = BorderStyle.FixedSingle
            .Left = txtOeNar.Left + txtOeNar.Width + 5
            .Font = txtOeNar.Font
        End With

        Call DodPoleDesnoBezLbl(7, txtBrNar, lblOeNar, 12)
        With txtBrNar
            .BorderStyle = BorderStyle.FixedSingle
            .Left = txtNarNar.Left + txtNarNar.Width + 5
            .Font = txtOeNar.Font
        End With

        Call DodPoleDesnoBezLbl(10, lbltxtDatumNar, lblOeNar, 12)
        With lbltxtDatumNar
            .Left = txtBrNar.Left + txtBrNar.Width + 5
            .BorderStyle = BorderStyle.FixedSingle
            .Font = txtOeNar.Font
        End With

        Call DodPoleDesnoBezLbl(10, lbltxtRokDosp, lblOeNar, 3)
        With lbltxtRokDosp
            .BorderStyle = BorderStyle.FixedSingle
            .Left = lbltxtDatumNar.Left + lbltxtDatumNar.Width + 5
            .Font = txtOeNar.Font
        End With

        Call DodPoleOpis("m-komint", 5, lblKup, lbltxtKup, lblImeKup, 15)
        With lbltxtKup
            .BorderStyle = BorderStyle.FixedSingle
        End With

        Call DodPoleOpis("m-obj", 5, lblObj, lbltxtObj, lblImeObj, 15)
        With lbltxtObj
            .BorderStyle = BorderStyle.FixedSingle
        End With

        Call DodPole("kutija-br", 10, lblKutija, txtKutija)
        txtKutija.Font = txtOeNar.Font

        ' The button is then moved left by its own width plus 5 so it ends where the placeholder
        ' label starts.
        Call DodPoleDesno("prazen", 10, lblArtBezKod, cmdArtBezKod)
        lblArtBezKod.AutoSize = True
        With cmdArtBezKod
            .Text = resTek.GetStrRob("art-bez-barkod") + "  (F5)"
            .Height += 14
            .TabStop = False
            .Font = txtOeNar.Font
            .Left = .Left - (.Width + 5)
            .Top = .Top - 4
        End With

        Call DodPoleDesno("prazen", 10, lblCistoPromenaKutija, cmdCistoPromenaKutija)
        lblCistoPromenaKutija.AutoSize = True
        With cmdCistoPromenaKutija
            .Text = resTek.GetStrRob("zatvori-kutija") + "  (F9)"
            .Height += 14
            .TabStop = False
            .Font = txtOeNar.Font
            .Top = .Top - 4
        End With

        '*****   Button za prevzemanje od profaktura; kade ja napravi sporiot narKalk
        With cmdOdProfra
            ' The side buttons and check boxes use absolute form coordinates outside the group, so
            ' they do not move with the group layout.
            .Location = New Point(650, 50)
            .Size = New Size(120, 35)
            .Text = resTek.GetStrRob("cmd-od-profra")
            .TabStop = False
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        Me.Controls.Add(cmdOdProfra)


        Call DodPoleOpis("p-art", 10, lblArt, txtArt, lblImeArt, 15)
        Call DodPole("p-kolicina", 10, lblKolic, txtKolicPak)

        Call DodPoleDesno("nar-kolic", 10, lblOpisKolicNar, lblKolicNar)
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

        Call DodPoleDesno("ost-za-spremanje", 10, lblOpisKolicOst, lblKolicOst)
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



        ' Closes the header group at width 624, leaving the area to its right free for the
        ' absolutely placed buttons.
        Call ZavrsiGroup(624)

        '*****   Button za prikaz na kutiite kade ja dodelil tekovniot Artikl
        With btnPrikKadeE
            .Location = New Point(650, 150)
            .Size = New Size(120, 35)
            .Text = resTek.GetStrRob("prik-kutii-za-art") + "  (F4)"
            .TabStop = False
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        Me.Controls.Add(btnPrikKadeE)


        '*****   Button za picklanje na narackata
        With cmdPrikNar
            .Location = New Point(775, 45)
            .Size = New Size(40, 40)
            .Text = "..."
            .TabStop = False
        End With
        Me.Controls.Add(cmdPrikNar)

        '*****   Button za prikaz na tekovnata naracka
        With cmdViewNar
            .Location = New Point(650, 100)
            .Size = New Size(120, 35)
            .Text = resTek.GetStrRob("prikazi-1-nar")
            .Text += " (F11)"
            .TabStop = False
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        Me.Controls.Add(cmdViewNar)

        '*****   Button za prikaz na prevzeti !! od profaktura Artikli
        With btnNapredok
            .Location = New Point(775, 100)
            .Size = New Size(120, 35)
            .Text = resTek.GetStrRob("prikazi-izraboteno")
            .Text += " (F10)"
            .TabStop = False
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        Me.Controls.Add(btnNapredok)


        '*****   Checkbox za pechatenje na deklaraciite
        With chkPecDekl
            .Location = New Point(650, 190)
            .Text = resTek.GetStrRob("pec-dekl-odma").Trim
            .Width = 300
            ' The check box starts ticked only when the parameter is exactly "D"; any other value,
            ' including blank, leaves it cleared.
            If DefPecEtikVednas = "D" Then .Checked = True
        End With
        Me.Controls.Add(chkPecDekl)


        '*****   Checkbox za pechatenje na etiketi za kutijata po dodela
        With chkKutEtik
            .Location = New Point(650, 215)
            .Text = resTek.GetStrRob("pec-kut-odma").Trim
            .Width = 300
            If DefPecKutVednas = "D" Then .Checked = True
        End With
        Me.Controls.Add(chkKutEtik)

        '*****   Button za prepec na etiketi VLEZEN OD-DO RBR
        With btnPecEtik
            .Location = New Point(650, 255)
            .Text = resTek.GetStrRob("prepec-etik").Trim
            .Width = 150
            .BackColor = Color.YellowGreen
        End With
        Me.Controls.Add(btnPecEtik)


        txtSifra_Art.Font = fontNum
        txtImeArt.Font = fontLst
        txtKolku_Nar.Font = fontNum
        txtKolic.Font = fontNum
        txtPloviKutija.Font = fontNum
        txtPloviTipKutija.Font = fontNum
        txtVkKolic.Font = fontNum

        ' Column order is sifart, imeart, narac, kolic, vkkolic, kutija, tipkut;
        ' MojPak_DodeliOdObj and DodajVoGridNajdolu fill rows as positional arrays in exactly this
        ' order.
        lstPak = New NasLstEd("lpop", 13, 295, 840, 210, Nothing, True, fontGrid, fontLst)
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
            .DodajKolona("kutija", resTek.GetStrRob("kutija-br"), txtPloviKutija, 70, False, Nothing)
            .DodajKolona("tipkut", resTek.GetStrRob("m-tip"), txtPloviTipKutija, 40, False, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed is registered as the row-change callback, so the footer total is
            ' refreshed each time the cursor moves to a new row.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            ' Handlers are attached while the grid is still being built, before Pocni starts it,
            ' so focus events on the cell editors are caught from the first use.
            Call DodajHandleri()
            .Pocni()
        End With

        ' The cell editor text boxes must also be on the form itself for the grid to show them
        ' over its cells.
        Me.Controls.AddRange(New Control() {lstPak, txtSifra_Art, txtImeArt, txtKolku_Nar, txtKolic, txtPloviKutija, txtPloviTipKutija})
        lstPak.MozeBrisenjeRed = True

        PorakaCekajLokalna = New JaviPor(JaviPor.OpasNivo.Pregled, Me, JaviPor.JaviDodOpc.Nisto)

        txtSifDok.DelOdKluc = True
        txtBrDok.DelOdKluc = True
    End Sub

    ''' <summary>
    ''' Header fields set bGridAktiven to False and grid cell editors set it to True;
    ''' MozePreviewNavig reads the flag to decide whether preview navigation is offered.
    ''' </summary>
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
        AddHandler txtPloviTipKutija.Enter, AddressOf Pole_Enter1
    End Sub
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub


    ''' <summary>
    ''' Always allows the move to the new row; its only side effect is the footer total refresh.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean

        PresmetajSum()
        Return True
    End Function

    Private Sub PresmetajSum()
        Dim i As Integer
        Dim wBrRedici As Integer = lstPak.BrojNaRedici
        Dim wSumaKol As Decimal = 0


        For i = 0 To wBrRedici - 1

        Next
        lblPrikVkupno.Text = Konv.ObjVoStr(wSumaKol)
    End Sub

    ''' <summary>
    ''' Record navigation and the browse button of the base form are switched off for this mask.
    ''' </summary>
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function
    ''' <summary>
    ''' Preview navigation is allowed only while the focus last entered a header field, not a grid
    ''' cell.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven = True Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Shows the default org unit from the DefOe_NarPak parameter. When an order was passed in, it
    ''' loads it, then resets the entry fields and proposes the next kutija number. Finally it sets
    ''' the grid quantity format to the range 0 to 99999999.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        bOeFakt = DefOeNarPak
        txtOePak.Text = bOeFakt
        If Konv.TxtVoInt(bBrPak) > 0 Then
            Call CistoPrevOdProfra(bOePak, bNarPak, bBrPak)
        End If
        Call IscistiAux(True)
        Call Parkiraj()
        txtKolic.PostaviFormat(0, 0, 99999999, bKolicFormat)
    End Sub

    Private Sub Parkiraj()
        If txtSifDok.Visible AndAlso txtSifDok.Enabled Then
            Me.ActiveControl = txtSifDok
        End If
    End Sub

    ''' <summary>
    ''' After each action focus goes to txtKutija if no kutija number is entered, otherwise to
    ''' txtArt, so the operator can keep scanning articles into the same kutija.
    ''' </summary>
    Private Sub ParkirajAkt()
        If txtKutija.Text.Trim = "" Then
            If txtKutija.Visible AndAlso txtKutija.Enabled Then
                Me.ActiveControl = txtKutija
            End If
        Else
            If txtArt.Visible AndAlso txtArt.Enabled Then
                Me.ActiveControl = txtArt
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears MojPak, redraws the form from the now empty object and blanks every order field and
    ''' the order triple before focusing the document code.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojPak.Odnovo()
        Call MojPak_DodeliOdObj()
        Call PostaviPolinjaOdNar(Nothing)
        Call IscistiAux(True)
        Call Parkiraj()
    End Sub

    ''' <summary>
    ''' Runs whenever MojPak raises DodeliOdObj. It copies the header to the labels, copies
    ''' MojPak.MagStavr into Stavki, rebuilds the grid with one empty row at the end, and positions
    ''' the cursor according to the object state.
    ''' </summary>
    Private Sub MojPak_DodeliOdObj() Handles MojPak.DodeliOdObj
        Dim wGorna, i As Integer
        Dim Pole() As String
        Dim wArtikl As BazaArtikl
        Dim wPosleden As Integer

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

        ' Stavki starts as a zero-length array, so a document without MagStavr leaves the grid
        ' with only the trailing empty row.
        wGorna = -1
        ReDim Stavki(wGorna)
        With MojPak
            If Not .MagStavr Is Nothing Then
                wGorna = UBound(.MagStavr)
                ReDim Stavki(wGorna)
                Array.Copy(.MagStavr, Stavki, wGorna + 1)
            End If
        End With

        wArtikl = New BazaArtikl
        wPosleden = 0
        lstPak.PocniCrtanje()
        lstPak.BrisiLista()
        For i = 0 To wGorna
            With Stavki(i)
                ' Row layout: AltSerBr goes into the narac column and SpecOzn into kutija, which
                ' is the reverse of the mapping ProveriStavki applies when saving, so values
                ' round-trip unchanged.
                Pole = New String() {.Sifra_Art, .ImeArt, .AltSerBr, .Kolic.ToString("0.###"), "", _
                                     Konv.ObjVoStr(.SpecOzn).Trim, Konv.ObjVoStr(.SifraKatPak).Trim}
                lstPak.DodajRedica(Pole)
                ' wPosleden ends as the one-based index of the last row with an article; for
                ' example, articles in items 0 and 1 and a blank item 2 give 2, and the cursor
                ' then goes to row 3.
                If .Sifra_Art.Trim <> "" Then wPosleden = i + 1
            End With
        Next
        lstPak.DodajRedica()
        lstPak.ZavrsiCrtanjeBezFokus()
        lstPak.PocniBezFokus()

        ' A document read from the database takes its order fields from the stored Real* values; a
        ' new document only has its focus set.
        If MojPak.SostObj = SostDataObj.DefiniranOdBaza Then
            txtKutija.Text = SledenBrojKutija()
            lstPak.OdiNaRedicaKolona(wPosleden + 1, "kutija", False)
            Call PostaviPolinjaOdPak()
            Call ParkirajAkt()
            MojPak.PostaviCepnatKogaVekeMoras(True)
        ElseIf MojPak.SostObj = SostDataObj.DefiniranNov Then
            Call ParkirajAkt()
            MojPak.PostaviCepnatKogaVekeMoras(True)
        End If

        ' The kutija number is recomputed in every state, after the grid is filled, so it is
        ' always one past the highest number already in the grid.
        txtKutija.Text = SledenBrojKutija()
        Call PresmetajSum()
    End Sub

    ''' <summary>
    ''' Runs before saving. For new documents it sets the price and tax flags and the currency,
    ''' which falls back to "001" when Def_Val_Pak is blank. ProveriStavki must run before
    ''' ProveriStavr, because the first writes MagStavr from the grid and the second builds the
    ''' priced Stavki that the totals below are computed from.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        With MojPak
            If .SostObj = SostDataObj.DefiniranNov Then
                .DanDokCena = .OEDanCena
                .DanMagCena = .OEDanCena
                .Kod_Danok = ""
                .KojaVal = TekParam.ZemiStr("Def_Val_Pak").Trim
                If .KojaVal = "" Then .KojaVal = "001"
            End If
        End With

        If Not ProveriStavki() Then
            Call ParkirajAkt()
            Return False
        End If
        If Not ProveriStavr() Then
            Call ParkirajAkt()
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
            ' Customer and object come from the labels, except for Sifra_Za "3" with an empty
            ' customer label and Kom_i_Prim_Tipd "D"; SitePodatMatStavki has already copied them
            ' from the order in that case.
            If Not (.Sifra_Za = "3" AndAlso lbltxtKup.Text = "" AndAlso .Kom_i_Prim_Tipd = "D") Then
                .Sifra_Kup = lbltxtKup.Text
                .Sifra_Obj = lbltxtObj.Text
            End If
            ' The document date is always set to today here, overriding anything entered in
            ' txtDatum_Dok.
            .Datum_dok = DateTime.Today
            .Rok = Konv.TxtVoInt(lbltxtRokDosp.Text)
        End With
        Return True
    End Function

    ''' <summary>
    ''' Aggregates the grid per article: STKolic sums the kolic column and STAlt_Kolic counts rows.
    ''' For example, rows A 2, B 1, A 3 give A with 5 and 2, and B with 1 and 1. The result is
    ''' priced from the order and stored in MojPak.Stavki; any exception is shown and returns False.
    ''' </summary>
    Private Function ProveriStavr() As Boolean
        Dim i, j As Integer
        Dim wGorna As Integer = -1
        Dim wStavki(-1) As Stavr
        Dim wNajden As Boolean
        Dim wSifArt As String

        Try
            For i = 0 To lstPak.BrojNaRedici - 1
                wSifArt = lstPak.Pole("sifart", i + 1).Trim
                If wSifArt <> "" Then
                    wNajden = False
                    ' A linear search over the articles collected so far; j is left pointing at
                    ' the match, or at the new slot when none is found.
                    For j = 0 To wGorna
                        If wStavki(j).STSifra_Art = wSifArt Then
                            wNajden = True
                            Exit For
                        End If
                    Next
                    If Not wNajden Then
                        wGorna += 1
                        ReDim Preserve wStavki(wGorna)
                        wStavki(wGorna).STSifra_Art = wSifArt
                        wStavki(wGorna).STKolic = 0
                        wStavki(wGorna).STAlt_Kolic = 0
                        j = wGorna
                    End If
                    wStavki(j).STKolic += Konv.TxtVoDec(lstPak.Pole("kolic", i + 1))
                    wStavki(j).STAlt_Kolic += 1
                End If
            Next
            ' Leaves the array at wGorna + 1 elements; with no article rows it stays empty, and
            ' SitePodatMatStavki then has nothing to check.
            ReDim Preserve wStavki(wGorna)

            If Not SitePodatMatStavki(wStavki, 0) Then
                Return False
            End If
            MojPak.Stavki = wStavki

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Works only when all three order fields are filled; otherwise items pass through unchanged
    ''' and True is returned, as it also is for Nothing. It loads the order, records it in MojPak's
    ''' Real* fields, and fills each item's unit, name, prices, tax and discount fields from the
    ''' matching order line.
    ''' </summary>
    Private Function SitePodatMatStavki(ByVal Stavkite() As Stavr, ByVal wProcRand As Decimal) As Boolean
        If Stavkite Is Nothing Then Return True

        Dim wBrNar As String
        Dim wNajden As Boolean
        Dim wSifNar, wOeNar As String
        Dim wGorna As Integer = UBound(Stavkite)

        wOeNar = txtOeNar.Text.Trim
        wSifNar = txtNarNar.Text.Trim
        wBrNar = txtBrNar.Text.Trim

        ' Documents with ImaDanokTipD "N" are forced to net document prices, so the conversion
        ' below strips tax from gross order prices.
        If MojPak.ImaDanokTipD = "N" Then
            MojPak.Kod_Danok = "C"
            MojPak.DanDokCena = "N"
        End If

        Dim i, j As Integer
        Dim wProcOsn As Decimal
        Dim wGreska As Greski
        If wOeNar <> "" AndAlso wSifNar <> "" AndAlso wBrNar <> "" Then
            Dim wNar As New BazaNaracki
            If Not wNar.Podigni(wOeNar, wSifNar, wBrNar, PodigniOpcii.Postoecki, wGreska) Then
                MsgBox("Ne mozam da zemam ceni od nar. " + UnvFormat.OeDokBroj(wOeNar, wSifNar, wBrNar))
                Return False
            End If

            MojPak.RealOe = wOeNar
            MojPak.RealDok = wSifNar
            MojPak.RealBroj = wBrNar
            MojPak.RealOper = wNar.SifraOper
            If MojPak.SostObj = SostDataObj.DefiniranNov Then
                MojPak.RealNacinZatv = wNar.NacinZatv
            Else
                MojPak.RealNacinZatv = ""
            End If
            MojPak.Kasa = wNar.Kasa
            If MojPak.Sifra_Za = "3" AndAlso lbltxtKup.Text = "" AndAlso MojPak.Kom_i_Prim_Tipd = "D" Then
                MojPak.Sifra_Kup = wNar.Sifra_Kup
                MojPak.Sifra_Obj = wNar.Sifra_Obj
            End If

            For i = 0 To wGorna
                wNajden = False
                For j = 0 To UBound(wNar.Stavki)
                    If Stavkite(i).STSifra_Art = wNar.Stavki(j).STSifra_Art Then
                        wNajden = True
                        ' STRBr numbers the aggregated items from 1 in their first-scan order, not
                        ' by grid row.
                        Stavkite(i).STRBr = i + 1
                        Stavkite(i).STVlIzl = MojPak.VlIzl
                        Stavkite(i).STSEdmera = wNar.Stavki(j).STEdMera
                        Stavkite(i).STImeArt = wNar.Stavki(j).STImeArt
                        Stavkite(i).STAlt_Kolic = 0
                        wProcOsn = wNar.Stavki(j).STPOsn

                        Stavkite(i).STDokCena = wNar.Stavki(j).STDokCena
                        ' Prices are converted when the order and the document disagree on whether
                        ' they include tax; for example, an order price of 118 with STPOsn 18,
                        ' order flag D and document flag N gives 118 / 1.18 = 100.
                        If wNar.DanDokCena = "D" AndAlso MojPak.DanDokCena = "N" Then
                            Stavkite(i).STDokCena /= (1 + wProcOsn / 100)
                        ElseIf wNar.DanDokCena = "N" AndAlso MojPak.DanDokCena = "D" Then
                            Stavkite(i).STDokCena *= (1 + wProcOsn / 100)
                        End If

                        Stavkite(i).STMagCena = wNar.Stavki(j).STMagCena
                        If wNar.DanMagCena = "D" AndAlso MojPak.DanMagCena = "N" Then
                            Stavkite(i).STMagCena /= (1 + wProcOsn / 100)
                        ElseIf wNar.DanMagCena = "N" AndAlso MojPak.DanMagCena = "D" Then
                            Stavkite(i).STMagCena *= (1 + wProcOsn / 100)
                        End If

                        Stavkite(i).STPOsn = wNar.Stavki(j).STPOsn
                        If MojPak.ImaDanokTipD = "N" Then
                            Stavkite(i).STPOsnPren = 0
                        Else
                            Stavkite(i).STPOsnPren = wNar.Stavki(j).STPOsnPren
                        End If
                        Stavkite(i).STPTar = wNar.Stavki(j).STPTar
                        Stavkite(i).STDanDokCena = MojPak.DanDokCena
                        Stavkite(i).STDanMagCena = MojPak.DanMagCena
                        Stavkite(i).STCenaIznos = "N"
                        Stavkite(i).STKod_Danok = "D"
                        Stavkite(i).STTros = ""
                        Stavkite(i).STDobav = ""
                        Stavkite(i).STUces = wNar.Stavki(j).STUces
                        Stavkite(i).STNabCena = 0
                        ' For VlIzl "V", STNabCena is the document price net of tax (only when
                        ' DanDokCena is "D") less the STUces percent, rounded to 6 places; for
                        ' example, 118 with tax 18 and discount 10 gives 100 × 0.9 = 90.
                        If MojPak.VlIzl = "V" Then
                            Dim wProcDan As Decimal = 0
                            If MojPak.DanDokCena = "D" Then wProcDan = wProcOsn
                            Stavkite(i).STNabCena = Math.Round(Stavkite(i).STDokCena / (1 + wProcDan / 100) * (1 - Stavkite(i).STUces / 100), 6)
                        End If
                        Stavkite(i).STImeMat = ""
                        Stavkite(i).STEdMera = ""
                        Stavkite(i).STSMatUsl = ""
                        Stavkite(i).STKontrSer = ""
                        Stavkite(i).STProc_Rand = wProcRand
                        Stavkite(i).STUcesDod = wNar.Stavki(j).STUcesDod
                        Stavkite(i).STUcesOsn = wNar.Stavki(j).STUcesOsn
                        Stavkite(i).STUcesKol = wNar.Stavki(j).STUcesKol
                        Exit For
                    End If
                Next
                ' One article missing from the order rejects the whole save; items checked before
                ' it keep the values already written.
                If Not wNajden Then
                    MessageBox.Show("Artiklot " + Stavkite(i).STSifra_Art + " go nema vo narackata i ne moze da se vnese")
                    Return False
                End If
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' Copies every grid row that has an article into Stavki and MojPak.MagStavr, numbering them 1,
    ''' 2, 3 in grid order. A row without tipkut stops the copy with a message naming its one-based
    ''' grid row, and MagStavr is left as it was.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim wBrRedici As Integer = lstPak.BrojNaRedici
        GreskaProv.SetError(lstPak, "")
        modPrv.oForm.staPrv.Panels(0).Text = ""
        ' Sized one larger than the row count so every row fits, then trimmed to the filled part;
        ' with no article rows the result is an empty array.
        ReDim Stavki(wBrRedici)

        Dim i As Integer
        Dim wGorna As Integer = -1
        For i = 0 To wBrRedici - 1
            If lstPak.Pole("sifart", i + 1).Trim <> "" Then
                If lstPak.Pole("tipkut", i + 1).Trim = "" Then
                    Call Msg.Kazi("tip-kutija-ne-vnesena", ".Rbr: " + (i + 1).ToString("0"))
                    Return False
                End If
                wGorna += 1
                With Stavki(wGorna)
                    .Sifra_Art = lstPak.Pole("sifart", i + 1).Trim
                    .Kolic = Konv.ObjVoDec(lstPak.Pole("kolic", i + 1).Trim)
                    .SpecOzn = lstPak.Pole("kutija", i + 1).Trim
                    .AltSerBr = lstPak.Pole("narac", i + 1).Trim
                    .SifraKatPak = lstPak.Pole("tipkut", i + 1).Trim
                    .STRbr = wGorna + 1
                    .STVlIzl = MojPak.VlIzl
                End With
            End If
        Next
        ReDim Preserve Stavki(wGorna)
        MojPak.MagStavr = Stavki
        Return True
    End Function

    ''' <summary>
    ''' Declared WithEvents so DodeliOdObj drives MojPak_DodeliOdObj each time the object is
    ''' refilled.
    ''' </summary>
    Private WithEvents MojPak As BazaMagStavr

    Dim resMat As ResN = ResNasi.ResMatDaj()

    ''' <summary>
    ''' These parameters are read once, when the form instance is created, so a change takes effect
    ''' only for a newly opened form.
    ''' </summary>
    Dim DefOeNarPak As String = TekParam.ZemiStr("DefOe_NarPak").Trim
    Dim MaxEtikPak As Integer = TekParam.ZemiInt("Max_Etik_Pak")
    Dim DefPecEtikVednas As String = TekParam.ZemiStr("Def_Pec_Etik_Vednas").Trim

    Dim bTekPakuv As Decimal
    Dim bTekCena As Decimal

    Dim bGridAktiven As Boolean = False
    ''' <summary>
    ''' Working copy of the document rows, filled from MojPak.MagStavr on refill and rebuilt from
    ''' the grid by ProveriStavki.
    ''' </summary>
    Dim Stavki() As BazaMagStavr.MagStavrStav

    Private Sub txtDatum_Dok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_Dok.Validated
        MojPak.Datum_dok = txtDatum_Dok.Value
    End Sub
    ''' <summary>
    ''' Leaving the document code also pushes the org unit from txtOePak, so the object always gets
    ''' both together.
    ''' </summary>
    Private Sub txtSifDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Validated
        MojPak.Sifra_oe = txtOePak.Text.Trim
        MojPak.Sifra_dok = txtSifDok.Text.Trim
    End Sub
    Private Sub txtBrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Validated
        MojPak.Broj_dok = txtBrDok.Text.Trim
    End Sub
    ''' <summary>
    ''' Proposes the next document number only when the box holds no positive number and both org
    ''' unit and document code are filled.
    ''' </summary>
    Private Sub txtBrDok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Enter
        If Konv.TxtVoInt(txtBrDok.Text) < 1 Then
            If Not txtOePak.Text = "" Then
                If Not txtSifDok.Text = "" Then
                    txtBrDok.Text = MojPak.SledenBroj()
                End If
            End If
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
    ''' Accepts a scanned quantity for the current article. A zero or negative quantity or a blank
    ''' article just returns focus. A single quantity above the ordered one is refused, and ordered
    ''' 0 means the article is not in the order. The running total then decides the outcome.
    ''' </summary>
    Private Sub txtKolicPak_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKolicPak.Validated
        Dim wVoKoiRedici As String
        Dim wKolkuPak As Decimal = Konv.TxtVoDec(txtKolicPak.Text)
        Dim wSifArt As String = txtArt.Text.Trim
        Dim wKutija As String = txtKutija.Text
        Dim wKolicNar As Decimal = Konv.TxtVoDec(lblKolicNar.Text)
        Dim wKonflikt As String = ""

        If wKolkuPak <= 0 Then
            Call ParkirajAkt()
            Exit Sub
        End If
        If wSifArt = "" Then
            Call ParkirajAkt()
            Exit Sub
        End If

        If wKolkuPak <> wKolicNar Then
            If wKolicNar = 0 Then
                Call Msg.Kazi("art-ne-e-vo-nar")
                Call ParkirajAkt()
                Exit Sub
            End If
            If wKolkuPak > wKolicNar Then
                Call Msg.Kazi("isporaka-nad-nar")
                Call ParkirajAkt()
                Exit Sub
            End If
        End If

        ' For example, with 10 ordered and 6 already in rows 2 and 5, a scan of 3 totals 9 and
        ' asks for confirmation (default No), while a scan of 5 totals 11 and is refused with the
        ' row list "2,5".
        Dim wVkupnoSkenirano As Decimal = Decimal.Zero
        Call GrupnoSkenirano(wSifArt, wKolkuPak, wVkupnoSkenirano, wVoKoiRedici)
        If wVkupnoSkenirano < wKolicNar Then
            If Not Msg.Norrelor("isporaka-pod-nar", DaNe.Ne, True) Then
                Call ParkirajAkt()
                Exit Sub
            End If
        ElseIf wVkupnoSkenirano > wKolicNar Then
            Call Msg.Kazi("isporaka-nad-nar", ".rbr: " + wVoKoiRedici)
            Call ParkirajAkt()
            Exit Sub
        End If

        ' On success only the article fields are cleared; the kutija number is kept so the next
        ' scan lands in the same kutija.
        If DodajVoGridNajdolu(wSifArt, lblImeArt.Text.Trim, wKolkuPak, wVkupnoSkenirano, wKutija, wKolicNar) Then
            Call IscistiAux(False)
        End If

        Call ParkirajAkt()

    End Sub
    ''' <summary>
    ''' Clears the article, quantity and ordered/remaining labels; with True it also proposes a
    ''' fresh kutija number from the grid.
    ''' </summary>
    Private Sub IscistiAux(ByVal wCistiKutija As Boolean)
        If wCistiKutija = True Then txtKutija.Text = SledenBrojKutija()
        txtArt.Text = ""
        lblImeArt.Text = ""
        txtKolicPak.Text = ""
        lblKolicNar.Text = ""
        lblKolicOst.Text = ""
    End Sub
    ''' <summary>
    ''' Refuses a blank kutija and then appends one row at the bottom after removing empty rows.
    ''' Sledna is the count before the append, so Sledna + 1 is the new row. tipkut stays blank
    ''' until CistoPromenaKutija fills it, and ProveriStavki rejects the save until then.
    ''' </summary>
    Private Function DodajVoGridNajdolu(ByVal wSifArt As String, ByVal wImeArt As String, ByVal wKolic As Decimal, ByVal wVkKolic As Decimal, _
                ByVal wKutijaBr As String, ByVal wNaracano As Decimal) As Boolean
        If wKutijaBr.Trim = "" Then
            Call Msg.Kazi("kutija-ne-vnesena")
            Return False
        End If

        Dim Sledna As Integer
        With lstPak
            .BrisiPrazniRediciOdLista("sifart")
            Sledna = .BrojNaRedici
            .PocniCrtanje()

            Dim Pole(6) As String
            Pole(0) = wSifArt
            Pole(1) = wImeArt
            Pole(2) = wNaracano.ToString("0.###")
            Pole(3) = wKolic.ToString("0.###")
            Pole(4) = wVkKolic.ToString("0.###")
            Pole(5) = wKutijaBr
            Pole(6) = ""

            lstPak.DodajRedica(Pole)
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()

            .OdiNaRedicaKolona(Sledna + 1, "kutija", False)
            .OsveziOdLista()
            ' Lets the grid repaint before the optional label printing starts.
            Application.DoEvents()
        End With

        If chkPecDekl.Checked = True Then
            Call PecatiEtikZaTekRed(wSifArt, wKolic, Me, lbltxtKup.Text.Trim, lbltxtObj.Text.Trim, MaxEtikPak)
        End If

        Return True
    End Function
    ''' <summary>
    ''' Calls a stored procedure on the shared connection and reads the ordered quantity from a
    ''' decimal output parameter with scale 5. On an exception it shows the message, returns False
    ''' and leaves wKolicNar unchanged.
    ''' </summary>
    Private Shared Function Daj_Narac_Kolic(ByVal wOe As String, ByVal wSifNar As String, ByVal wBrojNar As String, _
                            ByVal wSifArt As String, ByRef wKolicNar As Decimal) As Boolean
        Dim Komanda As SqlCommand
        Dim SqlProc As String
        Dim Uspesno As Boolean = False

        Komanda = New SqlCommand
        SqlProc = "SP_Daj_Narac_Kolic"

        Try
            With Komanda
                .CommandType = CommandType.StoredProcedure
                .CommandText = SqlProc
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
                wKolicNar = Konv.ObjVoDec(Komanda.Parameters("@KolicNar").Value)

                Uspesno = True

            End With

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Uspesno = False
        End Try

        Return Uspesno

    End Function


    ''' <summary>
    ''' Shows the ordered quantity for the article and how much is still open, which is the ordered
    ''' quantity minus everything already in the grid. For example, 10 ordered with 4 scanned shows
    ''' 6. An order must be attached first, meaning the number field converts to above zero.
    ''' </summary>
    Private Sub txtArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtArt.Validated
        Dim wKolicNar As Decimal
        Dim wSegaKolic As Decimal
        Dim wSifArt As String = txtArt.Text.Trim
        If wSifArt = "" Then
            Call IscistiAux(False)
            Exit Sub
        End If

        If Konv.TxtVoInt(txtBrNar.Text) <= 0 Then
            Call Msg.Kazi("prvo-prevzemi-naracka")
            txtArt.Text = ""
            lblImeArt.Text = ""
            Call IscistiAux(False)
            Exit Sub
        End If

        ' If the lookup fails, the ordered label is blanked but wKolicNar stays 0, so the
        ' remaining label shows the negative of the quantity already scanned.
        If Not Daj_Narac_Kolic(txtOeNar.Text, txtNarNar.Text, txtBrNar.Text, _
                                 wSifArt, wKolicNar) Then
            lblKolicNar.Text = ""
        Else
            lblKolicNar.Text = wKolicNar.ToString("0.###")
        End If

        Dim wvkskenirano As Decimal = Decimal.Zero
        Dim wVokoiredici As String = ""
        Call GrupnoSkenirano(wSifArt, Decimal.Zero, wvkskenirano, wVokoiredici)
        wSegaKolic = wKolicNar - wvkskenirano
        lblKolicOst.Text = wSegaKolic.ToString("0.###")

    End Sub


    ''' <summary>
    ''' Function keys act only without Alt; every key except F7 returns focus to the kutija or
    ''' article field afterwards, while F7 does that inside its own path.
    ''' </summary>
    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F7 And e.Alt = False Then
            Call PrevzOdProfra()
            e.Handled = True
        ElseIf e.KeyCode = Keys.F11 And e.Alt = False Then
            Call CistoViewNar()
            e.Handled = True
            Call ParkirajAkt()
        ElseIf e.KeyCode = Keys.F10 And e.Alt = False Then
            Call CistoPrikNapredok()
            e.Handled = True
            Call ParkirajAkt()
        ElseIf e.KeyCode = Keys.F9 And e.Alt = False Then
            Call CistoPromenaKutija()
            e.Handled = True
            Call ParkirajAkt()
        ElseIf e.KeyCode = Keys.F4 And e.Alt = False Then
            Call CistoKadeE()
            e.Handled = True
            Call ParkirajAkt()
        ElseIf e.KeyCode = Keys.F5 And e.Alt = False Then
            Call CistoArtBezKod()
            e.Handled = True
            Call ParkirajAkt()
        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick an order from a list, allowed only on a new document. The list covers
    ''' order type 11 when the document code is "6" and type 10 otherwise, unrealised orders dated
    ''' from four days ago up to today, and the org units from nar_brz_oe plus grpzalnar2 when that
    ''' is set.
    ''' </summary>
    Private Sub cmdPrikNar_Click(sender As Object, e As System.EventArgs) Handles cmdPrikNar.Click
        If MojPak.SostObj = SostDataObj.DefiniranOdBaza Then
            Call Msg.Por("prevznovdok") : Exit Sub
        End If
        If MojPak.SostObj = SostDataObj.Nedefiniran Then
            Call Msg.Por("prvozapnovdok") : Exit Sub
        End If

        Dim wTipNar As String = TekParam.ZemiStr("nar_brz_dok").Trim
        wTipNar = "10,11"
        If MojPak.Sifra_dok = "6" Then
            wTipNar = "11"
        Else
            wTipNar = "10"
        End If


        Dim wMaxBroj As Integer
        Dim rbrNar As String
        wMaxBroj = -4
        Dim wSifOE As String = TekParam.ZemiStr("nar_brz_oe").Trim
        Dim wVtor As String = TekParam.ZemiStr("grpzalnar2").Trim
        If Not wVtor = "" Then
            wSifOE += "," + wVtor
        End If


        Dim Komanda As New SqlCommand
        With Komanda
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PreglNarKratok"

            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", wSifOE))
            .Parameters.Add(New SqlParameter("@Koi_TipNar", wTipNar))
            .Parameters.Add(New SqlParameter("@Datum_Od", System.DateTime.Today.AddDays(wMaxBroj)))
            .Parameters.Add(New SqlParameter("@Datum_Do", System.DateTime.Today))
            .Parameters.Add(New SqlParameter("@Realiz", "N"))
        End With

        '   ****    otvaranje na ProfakturiMatic
        Dim FormaCol As New frmMatic("NARACKI", Komanda)
        FormaCol.ShowDialog()
        If Not FormaCol.NarednaForma Is Nothing Then
            modPrv.oForm.ActiveControl = FormaCol.NarednaForma
        End If

        ' The picker returns the chosen row's ID as text; an empty value means nothing was chosen
        ' and the method stops.
        rbrNar = FormaCol.Sifra
        FormaCol.Close()
        If rbrNar = "" Then Exit Sub
        Dim wMojID As Integer = Konv.TxtVoInt(rbrNar)

        '*******************************************************
        Dim SlCom As New SqlCommand
        Dim Citac As SqlDataReader
        Dim SifNar As String = ""
        Dim BrNar As String = ""
        Dim wOeNar As String = ""

        Try
            With SlCom
                .Connection = modPrv.cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniNarackiSkrSoID"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@NarID", wMojID))

                Citac = .ExecuteReader
            End With

            ' If no row is read, the three keys stay empty strings and are passed on as they stand
            ' to CistoPrevOdProfra.
            If Citac.Read Then
                wOeNar = Konv.ObjVoStr(Citac("Sifra_OE"))
                SifNar = Konv.ObjVoStr(Citac("Sifra_Nar"))
                BrNar = Konv.ObjVoStr(Citac("Broj_Nar"))
            End If
            Citac.Close()

        Catch ex As Exception
            Try
                Citac.Close()

            Catch

            End Try

            MessageBox.Show(ex.Message)

        End Try

        Call CistoPrevOdProfra(wOeNar, SifNar, BrNar)
        Call ParkirajAkt()

    End Sub


    Dim DefPecKutVednas As String = TekParam.ZemiStr("Def_Pec_Kut_Vednas").Trim
    Dim NasaFirmaKom As String = TekParam.ZemiStr("Nasa_Firma_Kom").Trim

    Private Sub cmdOdProfra_Click(sender As Object, e As System.EventArgs) Handles cmdOdProfra.Click
        Call PrevzOdProfra()
    End Sub
    ''' <summary>
    ''' Asks for an order by org unit, type and number, with defaults from the nar_brz parameters.
    ''' It is allowed only on a new document, and all three values must convert to integers above
    ''' zero.
    ''' </summary>
    Private Sub PrevzOdProfra()
        If MojPak.SostObj = SostDataObj.DefiniranOdBaza Then
            Call Msg.Por("prevznovdok") : Exit Sub
        End If
        If MojPak.SostObj = SostDataObj.Nedefiniran Then
            Call Msg.Por("prvozapnovdok") : Exit Sub
        End If

        Dim wBroj As String
        Dim wOE As String = TekParam.ZemiStr("nar_brz_oe").Trim
        Dim wTD As String = TekParam.ZemiStr("nar_brz_dok").Trim
        If Not Izbor.Opcii("prevz-dok", "OrgEd", wOE, _
                           "OrgEd", 3, _
                           "tipdok", wTD, _
                           "TipNarac", 3, _
                           "prevz-dok-broj", wBroj, 8) Then
            Call Msg.Por("neizbra") : Exit Sub
        End If
        If Not Konv.TxtVoInt(wBroj) > 0 OrElse Not Konv.TxtVoInt(wOE) > 0 OrElse _
           Not Konv.TxtVoInt(wTD) > 0 Then Call Msg.Por("neispbrdok") : Exit Sub

        Call CistoPrevOdProfra(wOE, wTD, wBroj)
        Call ParkirajAkt()

    End Sub
    ''' <summary>
    ''' Attaches an order after checks in this order: it exists; its FraTipdSamo list, when set,
    ''' contains the document code; its StatDokNar is "N" when StatDokFors is "D"; it is not fully
    ''' realised; and for outgoing documents with Znak of zero or more, its customer is not blocked.
    ''' The first failed check shows a message and leaves the form unchanged.
    ''' </summary>
    Private Sub CistoPrevOdProfra(ByVal OdOrgEd As String, ByVal OdTipNar As String, ByVal OdBrojDok As String)
        Dim wMojaNar As BazaNaracki
        Dim wGreska As Greski
        wMojaNar = New BazaNaracki

        OdOrgEd = OdOrgEd.Trim
        OdTipNar = OdTipNar.Trim
        OdBrojDok = OdBrojDok.Trim

        If Not wMojaNar.Podigni(OdOrgEd, OdTipNar, OdBrojDok, PodigniOpcii.Postoecki, _
                                wGreska) Then
            Call Msg.Por("profaktnarnepostoi", UnvFormat.OeDokBroj(OdOrgEd, OdTipNar, OdBrojDok)) : Exit Sub
        End If

        '--- Proverka dali tip-dok-ot za dadeniot pak se slaga so fra-tipd-same od narackata
        If Not wMojaNar.FraTipdSamo = "" Then
            If Not UnvPole.ElementLiEVoLista(MojPak.Sifra_dok, wMojaNar.FraTipdSamo) Then
                Call Msg.Kazi("moze-nar-samo-vo-tipdok", wMojaNar.FraTipdSamo) : Exit Sub
            End If
        End If

        If TekParam.StatDokFors = "D" Then
            If Not wMojaNar.StatDokNar = "N" Then
                Call Msg.Por("narnal") : Exit Sub
            End If
        End If

        Dim wNacinZatv As String = wMojaNar.NacinZatv
        If UnvMater.NarCelaRealDali(wMojaNar.Realiziran, wNacinZatv) Then
            Call Msg.Por("profaktnarreal", UnvFormat.OeDokBroj(OdOrgEd, OdTipNar, OdBrojDok)) : Exit Sub
        End If

        If MojPak.VlIzl = "I" Then
            If MojPak.Znak >= 0 Then
                If MaskDokr.BlokiranKom(wMojaNar.Sifra_Kup) Then
                    Call Msg.Por("nnedozvispkom") : Exit Sub
                End If
            End If
        End If

        Call PostaviPolinjaOdNar(wMojaNar)
        ' Runs after the fields are filled so the document's org unit and number follow the
        ' attached order.
        Call PostaviIzleznaOrgEd(wMojaNar)

    End Sub

    ''' <summary>
    ''' For a document read back from the database, the order keys come from its stored Real*
    ''' fields, while the date and due days shown are the document's own.
    ''' </summary>
    Private Sub PostaviPolinjaOdPak()
        With MojPak
            txtOeNar.Text = .RealOe
            txtNarNar.Text = .RealDok
            txtBrNar.Text = .RealBroj
            bOePak = .RealOe : bNarPak = .RealDok : bBrPak = .RealBroj

            lbltxtKup.Text = .Sifra_Kup
            lblImeKup.Text = BazaKomint.ImeDaj(.Sifra_Kup)
            lbltxtObj.Text = Konv.ObjVoStr(.Sifra_Obj)
            lblImeObj.Text = BazaKObj.ImeDaj(.Sifra_Kup, .Sifra_Obj)
            lbltxtDatumNar.Text = .Datum_dok.ToString("dd.MM.yyyy")
            lbltxtRokDosp.Text = .Rok.ToString("0")
        End With
    End Sub
    ''' <summary>
    ''' Nothing clears every order field and the order triple; otherwise the fields and triple are
    ''' filled from the given order.
    ''' </summary>
    Private Sub PostaviPolinjaOdNar(ByVal wMojaNar As BazaNaracki)
        If wMojaNar Is Nothing Then
            txtOeNar.Text = ""
            txtNarNar.Text = ""
            txtBrNar.Text = ""
            bOePak = "" : bNarPak = "" : bBrPak = ""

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
            bOePak = .Sifra_oe : bNarPak = .Sifra_Nar : bBrPak = .Broj_Nar

            lbltxtKup.Text = .Sifra_Kup
            lblImeKup.Text = BazaKomint.ImeDaj(.Sifra_Kup)
            lbltxtObj.Text = Konv.ObjVoStr(.Sifra_Obj)
            lblImeObj.Text = BazaKObj.ImeDaj(.Sifra_Kup, Konv.ObjVoStr(.Sifra_Obj))
            lbltxtDatumNar.Text = .Datum_dok.ToString("dd.MM.yyyy")
            lbltxtRokDosp.Text = .Rok.ToString("0")
        End With
    End Sub
    ''' <summary>
    ''' Moves the document to the order's org unit and only then asks for the next number, so the
    ''' number is requested after the org unit has been set.
    ''' </summary>
    Private Sub PostaviIzleznaOrgEd(ByVal wMojaNar As BazaNaracki)
        If wMojaNar Is Nothing Then
            Exit Sub
        End If

        Dim SifOe As String = wMojaNar.Sifra_oe
        Dim SledenBrDok As String
        With MojPak
            .PostaviOeAkoMoras(SifOe)
            SledenBrDok = MojPak.SledenBroj()
            .PostaviBrojDokAkoMoras(SledenBrDok)
        End With

        txtOePak.Text = SifOe
        txtBrDok.Text = SledenBrDok
    End Sub

    ''' <summary>
    ''' The last tipkut chosen is offered as the default the next time the dialog opens.
    ''' </summary>
    Dim bPoslTipKut As String = ""
    Dim bKolicFormat As String
    Private Sub cmdViewNar_Click(sender As Object, e As System.EventArgs) Handles cmdViewNar.Click
        Call CistoViewNar()
    End Sub

    '*********************************************
    '   ***   Pomosna rutina za eden Print na Tekovniot Pak
    '
    Private Sub CistoViewNar()
        ' A wait message is shown and the form repainted before the report, then removed
        ' afterwards.
        PorakaCekajLokalna.Javi()
        Application.DoEvents()
        Call IzvMater.Naracka("E", txtOeNar.Text, txtNarNar.Text, txtBrNar.Text, _
                              False, "", DaNe.Ne, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
        PorakaCekajLokalna.Brisi()

    End Sub

    Private Sub cmdCistoPromenaKutija_Click(sender As Object, e As System.EventArgs) Handles cmdCistoPromenaKutija.Click
        Call CistoPromenaKutija()
    End Sub
    ''' <summary>
    ''' Closes the current kutija, allowed only when the document is defined. The chosen tipkut is
    ''' written to every row with this kutija number, a kutija label is printed when enabled, and
    ''' the next number is proposed. An empty choice changes nothing.
    ''' </summary>
    Private Sub CistoPromenaKutija()
        If Not (MojPak.SostObj = SostDataObj.DefiniranNov OrElse MojPak.SostObj = SostDataObj.DefiniranOdBaza) Then
            Call Msg.Por("prvozapdoksema") : Exit Sub
        End If

        Dim FormaTipMat As NorrelorKatSpecTipMat
        FormaTipMat = New NorrelorKatSpecTipMat("", bPoslTipKut)
        FormaTipMat.ShowDialog()
        Dim wTipMat As String = FormaTipMat.txtTipMat.Text.Trim
        If Not wTipMat = "" Then
            bPoslTipKut = wTipMat
            Call PromeniZaKutija(txtKutija.Text, bPoslTipKut)
            Call PecEtikKutija(txtKutija.Text, bPoslTipKut)
            txtKutija.Text = SledenBrojKutija()

        End If

        Call ParkirajAkt()

    End Sub
    ''' <summary>
    ''' Matches trimmed kutija values and skips rows without an article.
    ''' </summary>
    Private Sub PromeniZaKutija(ByVal wKutija As String, ByVal wTipKutija As String)
        Dim j As Integer
        Dim wBrRedici As Integer = lstPak.BrojNaRedici

        wKutija = wKutija.Trim
        wTipKutija = wTipKutija.Trim

        For j = 0 To wBrRedici - 1
            If Not lstPak.Pole("sifart", j + 1).Trim = "" Then
                If lstPak.Pole("kutija", j + 1).Trim = wKutija Then
                    lstPak.Stavi("tipkut", j + 1, wTipKutija)
                End If
            End If
        Next

        lstPak.OsveziOdLista()

    End Sub

    ''' <summary>
    ''' Asks four print questions in turn: copies of the order document (default 1), invoice count
    ''' (default 1, passed to the report), and transport and packing-list copies (both default 0).
    ''' Each is skipped when its dialog is cancelled.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        Dim Broj As Integer = 1
        Dim J As Integer
        If Izbor.Opcii("pec-spor-nar-dok", "kolku-dokumenti", Broj) Then
            If Broj > 0 Then
                Application.DoEvents()
                For J = 1 To Broj
                    Call IzvMater.NarDok1Spor("P", MojPak.Sifra_oe, MojPak.Sifra_dok, MojPak.Broj_dok, _
                                             txtOeNar.Text.Trim(), txtNarNar.Text.Trim(), txtBrNar.Text.Trim())
                Next
            End If
        End If

        Dim BrajKom As Integer = 1
        If Izbor.Opcii("pec-dokumenti", "kolku-fakturi", BrajKom) Then
            If BrajKom > 0 Then
                Application.DoEvents()
                Call IzvMater.FakturaKalkulacija("P", MojPak.Sifra_oe, MojPak.Sifra_dok, MojPak.Broj_dok, "", _
                                                 TipObrazec.Faktura, False, DaNe.Ne, BrajKom, KojaCena.Osnovna, KojaCena.Osnovna, "", DaNe.Ne, DaNe.Da, DaNe.Ne)
            End If
        End If
        Dim BrojTov As Integer = 0
        If Izbor.Opcii("pec-dokumenti", "kolku-transportni", BrojTov) Then
            Application.DoEvents()
            For J = 1 To BrojTov
                Call IzvMater.TovarenList("P", MojPak.Sifra_oe, MojPak.Sifra_dok, MojPak.Broj_dok, "", False, 1, DaNe.Ne, DaNe.Da)
            Next
        End If

        Dim BrojPi As Integer = 0
        If Izbor.Opcii("pec-dokumenti", "kolku-packl", BrojPi) Then
            Application.DoEvents()
            For J = 1 To BrojPi
                Call IzvMater.PecPakingListaITI("E", MojPak.Sifra_oe, MojPak.Sifra_dok, MojPak.Broj_dok, "D")
            Next
        End If

    End Sub


    '********************************************************************************************
    Private Shared Sub PecatiEtikZaTekRed(ByVal wArt As String, ByVal wKolic As Decimal, ByVal VoForma As EkranOpst, _
                                       ByVal wSifKup As String, ByVal wSifObj As String, ByVal wMaxEtikPak As Integer)
        Dim wKolkuEtiki As Integer = CInt(Math.Ceiling(wKolic))
        If wMaxEtikPak > 0 AndAlso wKolkuEtiki > wMaxEtikPak Then
            wKolkuEtiki = wMaxEtikPak
        End If

        Dim wNazivXML As String
        Dim wGreska As Greski

        '--- Etiketa za Artilot (Proizd) vo kutijata
        wNazivXML = "Deklaracija.xml"
        Dim wKupP As String = wSifKup
        If Konv.TxtVoInt(wSifObj) > 0 Then wKupP += "/" + wSifObj.Trim
        Dim wRok As String = ""
        Dim wMatArt As New BazaArtikl
        With wMatArt
            If .Podigni(wArt, PodigniOpcii.Postoecki, wGreska) Then
                ' RokTraDen 999 and VoPDA "D" produce fixed texts; otherwise the text shows the
                ' month and year reached by adding RokTraDen months to today. The final "." is
                ' appended whenever the article loads, even if RokTraDen is 0.
                If .RokTraDen > 0 Then
                    wRok = "Rok na traewe: "
                    If .RokTraDen = 999 Then
                        wRok += " Neograni~en"
                    ElseIf .VoPDA = "D" Then
                        wRok += .RokTraDen.ToString("0") + " meseci od denot na otvarawe"
                    Else
                        Dim Pogodok As DateTime = DateTime.Today.AddMonths(.RokTraDen)
                        Dim Mesec As Integer = Pogodok.Month
                        Dim Godina As Integer = Pogodok.Year
                        wRok += DatVre.VratiMesecIme(Mesec, True) + " " + Godina.ToString("0")
                    End If
                End If
                wRok += "."
            End If
        End With
        Dim wEtiMatA As New PecEtikNov(VoForma, wKolkuEtiki, _
                                        wArt, wArt, _
                                        "", "", "", "", _
                                        "", "", "", "", "", _
                                        KojaCena.DogCena, _
                                        PatekaXML + wNazivXML, "", wKupP, wRok)

    End Sub

    ''' <summary>
    ''' Prints a kutija label only when chkKutEtik is ticked. It uses net and gross weights from
    ''' OdrNetoBruto and the buyer and seller name, address, city and country. The same BazaKomint
    ''' instance is loaded for the buyer and then reloaded for the seller from Nasa_Firma_Kom.
    ''' </summary>
    Private Sub PecEtikKutija(ByVal wBrKutija As String, ByVal wTipKutija As String)
        Dim wGreska As Greski
        Dim wNazivXML As String
        Dim wEtik As PecEtikNov
        Dim wKutBr, wBruto As String
        Dim wVkBruto As Decimal
        Dim wKupNaslov, wProdNaslov, wKupIme, wProdIme, wKupAdresa, wProdAdresa As String
        Dim wKupGrad, wProdGrad, wKupZemja, wProdZemja As String
        Dim wKom As BazaKomint
        Dim wNeto As String
        Dim wVkNeto As Decimal

        If chkKutEtik.Checked Then
            wNazivXML = "Kutija.xml"
            Call OdrNetoBruto(wBrKutija, wTipKutija, wVkNeto, wVkBruto)
            wNeto = "Net Weight KG: " + wVkNeto.ToString("0.00")
            wBruto = "Gross Weight KG: " + wVkBruto.ToString("0.00")
            wKutBr = wBrKutija

            wKupNaslov = "Buyer: "
            wKupIme = "Name: "
            wKupAdresa = "Address: "
            wKupGrad = "City: "
            wKupZemja = "Country: "
            wKom = New BazaKomint
            With wKom
                If .Podigni(lbltxtKup.Text.Trim, PodigniOpcii.Postoecki, wGreska) Then
                    wKupIme += .ImeKup.Trim
                    wKupAdresa += .Adresa.Trim
                    wKupGrad += .SMesto.Trim
                    wKupZemja += .Zemja.Trim
                End If
            End With

            wProdNaslov = "Seller: "
            wProdIme = "Name: "
            wProdAdresa = "Address: "
            wProdGrad = "City: "
            wProdZemja = "Country: "
            With wKom
                If .Podigni(NasaFirmaKom, PodigniOpcii.Postoecki, wGreska) Then
                    wProdIme += .ImeKup.Trim
                    wProdAdresa += .Adresa.Trim
                    wProdGrad += .SMesto.Trim
                    wProdZemja += .Zemja.Trim
                End If
            End With

            wEtik = New PecEtikNov(Me, PatekaXML + wNazivXML, "", _
                                   wKupNaslov, wKupIme, wKupAdresa, wKupGrad, wKupZemja, _
                                   wProdNaslov, wProdIme, wProdAdresa, wProdGrad, wProdZemja, _
                                   wBruto, wNeto, wKutBr)
        End If
    End Sub

    ''' <summary>
    ''' Sums Tezina / 1000 × kolic for net and BrutoTezina / 1000 × kolic for gross over the
    ''' kutija's rows; for example, Tezina 250 with kolic 4 adds 1.0. The tipkut record's Param1 and
    ''' Param2 are then added once to the gross.
    ''' </summary>
    Private Sub OdrNetoBruto(ByVal wBrKutija As String, ByVal wTipKutija As String, ByRef wVkNeto As Decimal, ByRef wVkBruto As Decimal)
        Dim wGreska As Greski
        Dim wBrRedici As Integer = lstPak.BrojNaRedici

        wBrKutija = wBrKutija.Trim
        wTipKutija = wTipKutija.Trim
        wVkNeto = 0
        wVkBruto = 0

        Dim i As Integer
        Dim wKolic As Decimal
        Dim wTipMat As BazaKatSpecTipMat
        For i = 0 To wBrRedici - 1
            If lstPak.Pole("sifart", i + 1).Trim <> "" AndAlso lstPak.Pole("kutija", i + 1).Trim = wBrKutija Then
                Dim wSifArt As String = lstPak.Pole("sifart", i + 1).Trim
                wKolic = Konv.TxtVoDec(lstPak.Pole("kolic", i + 1).Trim)
                Dim wArtikl As New BazaArtikl
                If wArtikl.Podigni(wSifArt, PodigniOpcii.Postoecki, wGreska) Then
                    wVkNeto += CDec(wArtikl.Tezina) / 1000 * wKolic
                    wVkBruto += CDec(wArtikl.BrutoTezina) / 1000 * wKolic
                End If
            End If
        Next

        wTipMat = New BazaKatSpecTipMat
        If wTipMat.Podigni(wTipKutija, PodigniOpcii.Postoecki, wGreska) Then
            wVkBruto += wTipMat.Param1 + wTipMat.Param2
        End If
    End Sub

    ''' <summary>
    ''' Returns one more than the highest kutija value in the grid as read by Konv.ObjVoInt; for
    ''' example, rows holding 1, 3 and 2 give "4", and an empty grid gives "1".
    ''' </summary>
    Private Function SledenBrojKutija() As String
        Dim i, wBrRedici As Integer
        Dim wMax As Integer = 0
        wBrRedici = lstPak.BrojNaRedici
        For i = 0 To wBrRedici - 1
            If Konv.ObjVoInt(lstPak.Pole("kutija", i + 1)) > wMax Then
                wMax = Konv.ObjVoInt(lstPak.Pole("kutija", i + 1))
            End If
        Next
        Return (wMax + 1).ToString
    End Function

    Private Sub btnPrikKadeE_Click(sender As Object, e As System.EventArgs) Handles btnPrikKadeE.Click
        Call CistoKadeE()
    End Sub
    ''' <summary>
    ''' Collects the quantity and kutija of every grid row holding the current article and shows
    ''' them in PrikArtKut; with no match the array ends up empty.
    ''' </summary>
    Private Sub CistoKadeE()
        Dim wNiza() As PrikArtKut.ArtKut
        Dim i As Integer
        Dim wForma As PrikArtKut
        Dim wSifArt As String = txtArt.Text.Trim
        If wSifArt = "" Then
            MsgBox("Prvo vnesi artikl")
            Exit Sub
        End If

        Dim wBrRedici As Integer = lstPak.BrojNaRedici
        ReDim wNiza(wBrRedici - 1)
        Dim wBroj As Integer = 0
        For i = 0 To wBrRedici - 1
            If Konv.ObjVoStr(lstPak.Pole("sifart", i + 1)).Trim = wSifArt Then
                wBroj += 1
                With wNiza(wBroj - 1)
                    .Kolicina = Konv.ObjVoDec(lstPak.Pole("kolic", i + 1))
                    .Kutija = Konv.ObjVoStr(lstPak.Pole("kutija", i + 1))
                End With
            End If
        Next
        ReDim Preserve wNiza(wBroj - 1)

        wForma = New PrikArtKut(wNiza)
        wForma.ShowDialog()
    End Sub

    ''' <summary>
    ''' Sums kolic over all grid rows with the article and adds wSegaKolic. It also returns the
    ''' one-based matching row numbers joined by commas, and always returns True.
    ''' </summary>
    Private Function GrupnoSkenirano(ByVal wSifArt As String, ByVal wSegaKolic As Decimal, _
                                     ByRef wVkupnoSkenirano As Decimal, ByRef wVoKoiRedici As String) As Boolean
        Dim i As Integer
        Dim wBrRedici As Integer = lstPak.BrojNaRedici
        Dim wSuma As Decimal = 0

        wVoKoiRedici = ""
        For i = 0 To wBrRedici - 1
            If Konv.ObjVoStr(lstPak.Pole("sifart", i + 1)).Trim = wSifArt Then
                wSuma += Konv.ObjVoDec(lstPak.Pole("kolic", i + 1))
                If wVoKoiRedici <> "" Then wVoKoiRedici += ","
                wVoKoiRedici += (i + 1).ToString
            End If
        Next
        wVkupnoSkenirano = wSuma + wSegaKolic
        Return True
    End Function

    Dim bOePak, bNarPak, bBrPak As String

    Dim bOeFakt As String
    Dim PorakaCekajLokalna As JaviPor

    ''' <summary>
    ''' Folder prefix joined to the label template file names in both printing routines.
    ''' </summary>
    Private Shared PatekaXML As String = "C:\ib\wtrg\Etiketi\"

    Private Sub cmdArtBezKod_Click(sender As Object, e As System.EventArgs) Handles cmdArtBezKod.Click
        Call CistoArtBezKod()
    End Sub
    ''' <summary>
    ''' Offers the order's articles from UnvNarForm.ArtBezBarKod; a chosen code is put into txtArt
    ''' and focused, so the normal validation runs when the field is left.
    ''' </summary>
    Private Sub CistoArtBezKod()
        Dim PickTabela As DataTable

        PickTabela = UnvNarForm.ArtBezBarKod(Me.txtOeNar.Text, Me.txtNarNar.Text, Me.txtBrNar.Text)
        '*** proverka dali nema takvi
        If PickTabela Is Nothing OrElse PickTabela.Rows.Count <= 0 Then
            MsgBox("Nema takvi")
            Exit Sub
        End If

        Dim wDod As New PickArt(PickTabela)
        Dim Vrednost As String = wDod.VratiVrednost
        If Vrednost <> "" Then
            Me.txtArt.Text = Vrednost
            Me.lblImeArt.Text = BazaArtikl.ImeDaj(Me.txtArt.Text.Trim())
            Me.txtArt.Focus()
        End If


    End Sub

    Private Sub btnNapredok_Click(sender As Object, e As System.EventArgs) Handles btnNapredok.Click
        Call CistoPrikNapredok()
    End Sub
    ''' <summary>
    ''' Reports order progress: option 1 maps to "N", 2 to "S" and 3 to "R", and 0 means the dialog
    ''' was cancelled. The grid quantities are merged into the order table before the report is
    ''' built.
    ''' </summary>
    Private Sub CistoPrikNapredok()
        If MojPak.SostObj = SostDataObj.Nedefiniran Then
            Call Msg.Por("prvozapdoksema") : Exit Sub
        End If
        '*** Matrica so tri stavki za izbor
        '    1. preostanati 2. celosno 3.KolicDok
        Dim Opci() As String _
            = {"x-preostanati", "x-site-stavki", _
               "x-spremani"}
        Dim Izbrano As Integer = 1
        Call Izbor.OpciiGrpRes("izberi-opcija", Opci, Izbrano) : If Izbrano = 0 Then Exit Sub
        Dim wOznOpc As String
        Dim wZagIme As String

        If Izbrano = 1 Then
            wOznOpc = "N" : wZagIme = "preostanati"
        ElseIf Izbrano = 2 Then
            wOznOpc = "S" : wZagIme = "site"
        Else
            wOznOpc = "R" : wZagIme = "spremani"
        End If

        PorakaCekajLokalna.Javi()
        Application.DoEvents()
        '*** Go zema gridot za segasniot dokument
        '*** Go zema delot od narackata za segasniot dokument

        Dim dtTabela As DataTable
        dtTabela = UnvNarForm.StavkiNarVoTek(Me.txtOeNar.Text, Me.txtNarNar.Text, Me.txtBrNar.Text, wOznOpc)
        Call NapolniSoPodatociOdGrid(dtTabela, wOznOpc)

        Dim ds As DataSet        '*** prosledi
        ds = New DataSet
        ds.Tables.Add(dtTabela)
        Call IzvCD.NarackaVoTek(ds, wZagIme)

        PorakaCekajLokalna.Brisi()
        Call ParkirajAkt()
    End Sub
    ''' <summary>
    ''' Adds each grid row's kolic to KolicDok of the first table row with the same article; grid
    ''' articles absent from the table are ignored. Because dtTabela is ByRef, the caller receives
    ''' the filtered copy.
    ''' </summary>
    Private Sub NapolniSoPodatociOdGrid(ByRef dtTabela As DataTable, ByVal wOznOpc As String)
        Dim drRed, arRedici() As DataRow
        Dim i As Integer
        Dim wBrRedici As Integer
        Dim wKolic As Decimal

        If dtTabela Is Nothing Then Exit Sub
        wBrRedici = lstPak.BrojNaRedici

        '----  Gi pronaoga vkupno kolic na artiklite
        '      (mo`e da gi ima povikeaz)
        Dim VkBroj As Integer = dtTabela.Rows.Count
        With lstPak
            For i = 0 To wBrRedici - 1
                Dim wSifArt As String = Konv.ObjVoStr(lstPak.Pole("sifart", i + 1)).Trim
                If wSifArt = "" Then Continue For
                wKolic = Konv.ObjVoDec(lstPak.Pole("kolic", i + 1))

                Dim wJ As Integer
                For wJ = 0 To VkBroj - 1
                    If Konv.ObjVoStr(dtTabela.Rows(wJ)("Sifra_Art")).Trim = wSifArt Then
                        dtTabela.Rows(wJ)("KolicDok") = Konv.ObjVoDec(dtTabela.Rows(wJ)("KolicDok")) + wKolic
                        Exit For
                    End If
                Next

            Next
        End With

        If wOznOpc = "S" Then Exit Sub

        Dim dtNov As DataTable = dtTabela.Clone
        Dim wznak As String

        Dim wDataSet As DataSet = dtTabela.DataSet
        '   --- Se pravi preku filter
        If wOznOpc = "N" Then
            wznak = "Kolic - KolicDok > 0"
        Else
            wznak = "KolicDok <> 0"
        End If
        arRedici = dtTabela.Select(wznak)
        For Each drRed In arRedici
            dtNov.ImportRow(drRed)
        Next

        '   --- Vo izvestajot se pechati teloto od dtTabela
        '       (backcallot momentalno ne raboti po ime)
        dtTabela = dtNov

    End Sub

    ''' <summary>
    ''' Reprints declaration labels for a stored document without opening the form. It covers the
    ''' items whose STRBr lies between the two limits, or every item when both convert to 0, and
    ''' goes on only when the object reports DefiniranOdBaza after its keys are set.
    ''' </summary>
    Public Shared Sub PecatiOdnadvor(ByVal wSifOe As String, ByVal wSifDok As String, _
                                     ByVal wBrDok As String, ByVal wRbrOd As String, ByVal wRbrDo As String, _
                                     ByVal VoForma As EkranOpst)
        Dim wMag As New BazaDokr
        Dim i, iOd, iDo, wVozBrRedici, wMaxEtikPak As Integer
        Dim wVozCol() As Stavr

        With wMag
            .Sifra_oe = wSifOe
            .Sifra_dok = wSifDok
            .Broj_dok = wBrDok
            If Not .SostObj = SostDataObj.DefiniranOdBaza Then
                Call Msg.Por("NemaDok") : Exit Sub
            End If

            iOd = Konv.ObjVoInt(wRbrOd)
            iDo = Konv.ObjVoInt(wRbrDo)

            wVozBrRedici = .Stavki.Length
            wMaxEtikPak = TekParam.ZemiInt("Max_Etik_Pak")

            '***   Ovde go vozime Stavkata.i
            For i = 0 To wVozBrRedici - 1
                wVozCol = .Stavki
                With wVozCol(i)
                    If (iOd = 0 AndAlso iDo = 0) OrElse (.STRBr >= iOd AndAlso .STRBr <= iDo) Then
                        Call PecatiEtikZaTekRed(.STSifra_Art, .STKolic, VoForma, _
                                                wMag.Sifra_Kup, wMag.Sifra_Obj, wMaxEtikPak)
                    End If
                End With
            Next
        End With
    End Sub


    ''' <summary>
    ''' Reprints declaration labels for a range of grid rows, defaulting to 1 through the last row
    ''' with an article. The bottom-up scan ends at 0 when no row has one, and a from value above
    ''' the to value prints nothing.
    ''' </summary>
    Private Sub btnPecEtik_Click(sender As Object, e As System.EventArgs) Handles btnPecEtik.Click

        If MojPak.SostObj = SostDataObj.Nedefiniran Then
            Call Msg.Por("prvozapnovdok") : Exit Sub
        End If

        'prodren do kade ima nesto popolneto vo grid
        Dim Rredovi As Integer = lstPak.BrojNaRedici
        Dim rrr As Integer
        For rrr = Rredovi To 1 Step -1
            If Not lstPak.Pole("sifart", rrr).Trim = "" Then Exit For
        Next
        Rredovi = rrr

        Dim wOd As Integer = 1
        Dim wDo As Integer = Rredovi
        If Izbor.Opcii("prepec-etik", "rbr-od", wOd, "rbr-do", wDo) Then
            If wOd > wDo Then Exit Sub

            Dim i As Integer
            For i = wOd To wDo
                Dim wArt As String = lstPak.Pole("sifart", i).Trim
                Dim wKolic As Decimal = Konv.TxtVoDec(lstPak.Pole("kolic", i).Trim)

                Call PecatiEtikZaTekRed(wArt, wKolic, Me, lbltxtKup.Text.Trim, lbltxtObj.Text, MaxEtikPak)

            Next
        End If

    End Sub


End Class
