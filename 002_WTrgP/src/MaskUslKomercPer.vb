''' <summary>
''' Vnes na komercijalni uslovi po datum vrz BazaUslKomercPer. DefUslKomerc kazuva za koj vid
''' kupuvac (Tip_Sif_Kup: "K" komintent, "T" kanal na prodazba, "1"-"7" podelba na komintenti,
''' prazno = opsti) i za koja podelba na artikli se uslovite, i koi koloni se vnesuvaat (cena, mal.
''' cena, marza, ucestvo, rok, dop. ucestvo). So Odnadvor = True kupuvacot i datumot se dadeni
''' (ObrKomercUsl, ObrKomercUslTip) i uslovite se podigaat vednas.
''' </summary>
Public Class MaskUslKomercPer
    Inherits MaskOpst

    Private WithEvents MojUsl As BazaUslKomercPer

    ''' <summary>
    ''' The constructor replaces Nothing with "" in four of its string fields, so that Trim in
    ''' ImaKup and the string comparisons never meet Nothing.
    ''' </summary>
    Private bDefKom As DefUslKomerc
    Private bOdnadvor As Boolean
    ''' <summary>
    ''' Set to True when a grid cell editor gets the focus (Pole_Enter1) and to False when a header
    ''' field does (Pole_Enter). MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' A copy of the loaded StavUslKomerc rows. ProveriStavki compares grid row i with element i -
    ''' 1 and writes the array back to MojUsl.
    ''' </summary>
    Private Stavki() As StavkiUslKomerc

    Private GreskaProv As New ErrorProvider
    Private grboxOsn As New GroupBox
    Private lblKup As New Label, lblImeKup As New Label
    Private WithEvents txtKup As TugaSifra
    Private lblDatOd As New Label
    Private WithEvents txtDatOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblDatDo As New Label
    Private WithEvents txtDatDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblGr As New Label, lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New Label, lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblBrand As New Label, lblImeBrand As New Label
    Private WithEvents txtBrand As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
    Private WithEvents lblPodigni As New LinkLabel

    Private txtSifra As New OpstTextBox
    Private txtIme As New OpstTextBox
    Private WithEvents txtCena As New NumTextBox(HorizontalAlignment.Right, "0+")
    Private WithEvents txtMalCena As New NumTextBox(HorizontalAlignment.Right, "0+")
    Private WithEvents txtMarza As New NumTextBox(HorizontalAlignment.Right, "+-")
    Private WithEvents txtUces As New NumTextBox(HorizontalAlignment.Right, "0+")
    Private WithEvents txtRok As New NumTextBox(HorizontalAlignment.Right, "+-")
    Private WithEvents txtDodUces As New NumTextBox(HorizontalAlignment.Right, "0+")
    Private WithEvents lstStavki As NasLstEd

    Public Sub New(ByVal LokObj As BazaUslKomercPer, ByVal AktMoznost As String, ByVal DefKom As DefUslKomerc, ByVal Odnadvor As Boolean)
        MyBase.New(LokObj, False, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        MojUsl = LokObj
        bDefKom = DefKom
        bOdnadvor = Odnadvor
        If bDefKom.VlIzl Is Nothing Then bDefKom.VlIzl = ""
        If bDefKom.Tip_Sif_Kup Is Nothing Then bDefKom.Tip_Sif_Kup = ""
        If bDefKom.Sif_Kup_Gen Is Nothing Then bDefKom.Sif_Kup_Gen = ""
        If bDefKom.Tip_Sif_Art Is Nothing Then bDefKom.Tip_Sif_Art = ""

        ' Picks the lookup table and code length from Tip_Sif_Kup. Any other value, including "",
        ' falls back to Komint with length 6. So txtKup is never Nothing, even when the field is
        ' not shown, and DrugoLoad and OdPocetok can set its Text unconditionally.
        Select Case bDefKom.Tip_Sif_Kup
            Case "K"
                txtKup = New TugaSifra("Komint", 6, lblImeKup, GreskaProv)
            Case "T"
                txtKup = New TugaSifra("TipKomint", 3, lblImeKup, True, GreskaProv)
            Case "1", "2", "3", "4", "5", "6", "7"
                txtKup = New TugaSifra("KDrugo" & bDefKom.Tip_Sif_Kup, 4, lblImeKup, GreskaProv, True)
            Case Else
                txtKup = New TugaSifra("Komint", 6, lblImeKup, GreskaProv)
        End Select
    End Sub

    ''' <summary>
    ''' Kupuvacot se vnesuva samo koga Tip_Sif_Kup ne e prazen.
    ''' </summary>
    Private Function ImaKup() As Boolean
        Return bDefKom.Tip_Sif_Kup.Trim <> ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        Dim NumFont As New Font(TekProm.fontTekNum, 10)
        Dim RegFont As New Font(TekProm.fontTek, 10)
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("komerc-usl", 600, TekProm.fontTekNum, 9, 900)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        If ImaKup() Then
            Select Case bDefKom.Tip_Sif_Kup
                Case "T"
                    DodPoleOpis("m-kanalprod", 3, lblKup, txtKup, lblImeKup, 30)
                Case "K"
                    DodPoleOpis("m-komint", 6, lblKup, txtKup, lblImeKup, 30)
                Case Else
                    ' Besides "1" to "7", any other non-empty Tip_Sif_Kup also lands here.
                    DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr" & bDefKom.Tip_Sif_Kup), 4, lblKup, txtKup, lblImeKup, 30)
            End Select
        End If
        DodPole("vazi-od", 8, lblDatOd, txtDatOd)
        ' txtDatDo always exists and keeps its Enter and Validated handlers. txtDatDo_Validated
        ' writes to the object only when Periodicen is "D".
        If bDefKom.Periodicen = "D" Then DodPoleDesno("vazi-do", 8, lblDatDo, txtDatDo)
        ' Filtrite po grupa, podgrupa i brend procedurata gi zema samo za uslovi po artikl ("A").
        If bDefKom.Tip_Sif_Art = "A" Then
            DodPoleOpis(AltIm.NajdiOpcImeMaska("Grupa"), 3, lblGr, txtGr, lblImeGr, 20)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 20)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrand, txtBrand, lblImeBrand, 20)
        End If
        ' The group is closed at width 700, so the refresh link at x = 720 sits to its right.
        ZavrsiGroup(700)

        With lblPodigni
            .Location = New Point(720, grboxOsn.Top + 10)
            .Text = resTek.GetStrRob("osvezi-komerc-usl") & " (F5)"
            .AutoSize = True
            .TabStop = False
        End With
        Me.Controls.Add(lblPodigni)

        txtSifra.Font = NumFont
        txtIme.Font = RegFont
        For Each Pole As OpstTextBox In New OpstTextBox() {txtCena, txtMalCena, txtMarza, txtUces, txtRok, txtDodUces}
            Pole.Font = NumFont
        Next

        NovBezGroup()
        ' The grid is placed 15 pixels below the header group. This must come after ZavrsiGroup,
        ' when the group's height is final.
        lstStavki = New NasLstEd("uslkom", 10, grboxOsn.Top + grboxOsn.Height + 15, 860, 330, Nothing, True, NumFont, RegFont)
        With lstStavki
            .PocniCrtanje()
            .SpecFontKoloni = True
            ' Code and name pass True for the fifth argument, the value that columns not entered
            ' also get. They are shown but not typed into.
            .DodajKolona("sifra", resTek.GetStrRob("Sifra"), txtSifra, 90, True, Nothing)
            .DodajKolona("ime", resTek.GetStrRob("m-ime"), txtIme, 280, True, Nothing)
            ' Kolona sto ne se vnesuva dobiva sirina 0 i se preskoknuva.
            .DodajKolona("cena", resTek.GetStrRob("m-cena"), txtCena, IIf(bDefKom.VnesiCena = "D", 80, 0), bDefKom.VnesiCena <> "D", AddressOf Cena_Izlez)
            ' Both price columns share Cena_Izlez, so leaving either one recalculates the margin.
            .DodajKolona("malcena", resTek.GetStrRob("m-malcena"), txtMalCena, IIf(bDefKom.VnesiMalCena = "D", 80, 0), bDefKom.VnesiMalCena <> "D", AddressOf Cena_Izlez)
            .DodajKolona("marza", resTek.GetStrRob("marza"), txtMarza, IIf(bDefKom.VnesiMarza = "D", 70, 0), bDefKom.VnesiMarza <> "D", AddressOf Marza_Izlez)
            ' Participation and extra participation share ProvUces, which checks both values on
            ' leaving either column.
            .DodajKolona("uces", resTek.GetStrRob("mp-Uces"), txtUces, IIf(bDefKom.VnesiUces = "D", 70, 0), bDefKom.VnesiUces <> "D", AddressOf ProvUces)
            .DodajKolona("rok", resTek.GetStrRob("m-rok"), txtRok, IIf(bDefKom.VnesiRok = "D", 60, 0), bDefKom.VnesiRok <> "D", Nothing)
            .DodajKolona("doduces", resTek.GetStrRob("m-doduces"), txtDodUces, IIf(bDefKom.VnesiDodUces = "D", 70, 0), bDefKom.VnesiDodUces <> "D", AddressOf ProvUces)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' The callback OdiVoNovRed returns True, so moving to a new row is always allowed.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
        End With
        DodajHandleri()
        lstStavki.Pocni()
        Me.Controls.AddRange(New Control() {lstStavki, txtSifra, txtIme, txtCena, txtMalCena, txtMarza, txtUces, txtRok, txtDodUces})
        ZavrsiNovBezGroup()

        ' Customer and valid-from date get DelOdKluc. The customer only does when it is shown.
        If ImaKup() Then txtKup.DelOdKluc = True
        txtDatOd.DelOdKluc = True
    End Sub

    Private Sub DodajHandleri()
        If ImaKup() Then AddHandler txtKup.Enter, AddressOf Pole_Enter
        AddHandler txtDatOd.Enter, AddressOf Pole_Enter
        ' Hooked even on non-periodic definitions, where the field is not on the screen.
        AddHandler txtDatDo.Enter, AddressOf Pole_Enter
        For Each Pole As OpstTextBox In New OpstTextBox() {txtCena, txtMalCena, txtMarza, txtUces, txtRok, txtDodUces}
            AddHandler Pole.Enter, AddressOf Pole_Enter1
        Next
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Never refuses a new row.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Marzata e procent na malo-prodaznata cena nad cenata: izlez od cena ja presmetuva marzata,
    ''' izlez od marzata ja presmetuva mal. cena (na 2 decimali).
    ''' </summary>
    Private Function Cena_Izlez() As Boolean
        ' The margin is recalculated only when its column is entered. For example, cena 100 and
        ' mal. cena 125 give (125 / 100 - 1) * 100 = 25.00. A cena of 0 skips the division and
        ' leaves the old margin.
        If bDefKom.VnesiMarza = "D" Then
            Dim Cena As Decimal = Konv.TxtVoDec(txtCena.Text)
            If Cena <> 0 Then txtMarza.Text = Math.Round((Konv.TxtVoDec(txtMalCena.Text) / Cena - 1) * 100, 2).ToString
        End If
        Return True
    End Function

    Private Function Marza_Izlez() As Boolean
        ' The inverse of Cena_Izlez: cena 100 and margin 25 give 100 * 1.25 = 125.00. This writes
        ' mal. cena even when its column has width 0.
        txtMalCena.Text = Math.Round(Konv.TxtVoDec(txtCena.Text) * (1 + Konv.TxtVoDec(txtMarza.Text) / 100), 2).ToString
        Return True
    End Function

    Private Function ProvUces() As Boolean
        Dim Uces As Decimal = Konv.TxtVoDec(txtUces.Text)
        Dim DodUces As Decimal = Konv.TxtVoDec(txtDodUces.Text)
        ' Each value must lie in 0 to 100 inclusive: 100 passes, and 100.01 or -1 in either column
        ' shows the message and returns False.
        If Uces < 0 OrElse Uces > 100 OrElse DodUces < 0 OrElse DodUces > 100 Then
            Msg.Kazi("nedozv-rabat", "")
            Return False
        End If
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        If bOdnadvor Then
            ' Kupuvacot i datumot se dadeni: se zakluvaat i uslovite se podigaat odma.
            txtKup.Text = bDefKom.Sif_Kup_Gen.Trim
            ' Date.MinValue means no date was given, and the field keeps its own value.
            If bDefKom.Datum_Od <> Date.MinValue Then txtDatOd.Value = bDefKom.Datum_Od
            txtKup.Enabled = False
            txtDatOd.Enabled = False
            ' The rows are loaded before the focus goes to the grid.
            PodigniStavki()
            Me.ActiveControl = lstStavki
        ElseIf ImaKup() Then
            Me.ActiveControl = txtKup
        Else
            Me.ActiveControl = txtDatOd
        End If
    End Sub

    Protected Overrides Sub OdPocetok()
        MojUsl.Odnovo()
        MojUsl_DodeliOdObj()
        ' In external mode the customer and date set in DrugoLoad are kept. Only the list is
        ' cleared by the reset above.
        If bOdnadvor Then Exit Sub
        txtKup.Text = ""
        If ImaKup() AndAlso txtKup.Enabled Then
            Me.ActiveControl = txtKup
        ElseIf txtDatOd.Enabled Then
            Me.ActiveControl = txtDatOd
        End If
    End Sub

    ''' <summary>
    ''' Gi podiga uslovite za kupuvacot i datumot (od prethodnite uslovi koga za datumot gi nema)
    ''' preku BazaUslKomercPer.PodigniPoBaranje; po toa objektot vazi kako podignat od baza.
    ''' </summary>
    Private Sub PodigniStavki()
        ' Without a customer field, the generic code from the definition is used as it is. With
        ' one, an empty field loads nothing and leaves the list as it was.
        Dim SifKupGen As String = bDefKom.Sif_Kup_Gen
        If ImaKup() Then
            SifKupGen = txtKup.Text.Trim
            If SifKupGen = "" Then Exit Sub
        End If
        With MojUsl
            .Periodicen = bDefKom.Periodicen
            .VnesiRok = bDefKom.VnesiRok
            ' The group, subgroup and brand fields are never added to the form unless Tip_Sif_Art
            ' is "A", and nothing here sets their text.
            .PodigniPoBaranje(cn, bDefKom.VlIzl, bDefKom.Tip_Sif_Kup, SifKupGen, bDefKom.Tip_Sif_Art, txtDatOd.Value, "D", _
                              txtPodg.Text.Trim, txtGr.Text.Trim, txtBrand.Text.Trim, "", "N", "N", True, True, False)
            .PostaviSostojbaKogaVekeMoras(SostDataObj.DefiniranOdBaza)
            ' The valid-to date is read back from the object after loading, so periodic
            ' definitions show the date that was loaded.
            If bDefKom.Periodicen = "D" Then txtDatDo.Value = .Datum_Do
        End With
    End Sub

    ''' <summary>
    ''' Redovite od StavUslKomerc vo listata, po redot na kolonite; na krajot prazen red.
    ''' </summary>
    Private Sub MojUsl_DodeliOdObj() Handles MojUsl.DodeliOdObj
        ' -1 keeps the loop below from running when there are no rows, so only the empty row is
        ' added.
        Dim MaxStav As Integer = -1
        Dim i As Integer

        Stavki = Nothing
        If Not MojUsl.StavUslKomerc Is Nothing Then
            MaxStav = UBound(MojUsl.StavUslKomerc)
            ReDim Stavki(MaxStav)
            ' Copies MaxStav + 1 entries, which is all of them, into a new array of the same
            ' length.
            Array.Copy(MojUsl.StavUslKomerc, Stavki, MaxStav + 1)
        End If

        With lstStavki
            .PocniCrtanje()
            .BrisiLista()
            For i = 0 To MaxStav
                ' The values must follow the DodajKolona order: sifra, ime, cena, malcena, marza,
                ' uces, rok, doduces.
                .DodajRedica(New String() {Stavki(i).SifArtGen, Stavki(i).ImeArtGen, Stavki(i).Cena.ToString, _
                                           Stavki(i).MalCena.ToString, Stavki(i).Marza.ToString, Stavki(i).Uces.ToString, _
                                           Stavki(i).Rok_Dosp.ToString, Stavki(i).DodUces.ToString})
            Next
            ' The trailing empty row, as in NacrtajEkran.
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Return ProveriStavki()
    End Function

    ''' <summary>
    ''' Redovite na listata odat po red so podignatite (sifrata ne se menuva); red so promeneta
    ''' vrednost se oznacuva Cepnat = "D" i samo takvite BazaUslKomercPer gi zapisuva.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        ' When nothing was loaded there is nothing to compare, and the check passes.
        If Stavki Is Nothing Then Return True
        Dim i As Integer
        ' The grid holds an extra empty row, so only the loaded rows are compared. For example, 3
        ' loaded rows in a 4-row grid give BrRed = 3.
        Dim BrRed As Integer = Math.Min(lstStavki.BrojNaRedici, Stavki.Length)
        Dim Cena, MalCena, Uces, DodUces As Decimal, Rok As Integer

        GreskaProv.SetError(lstStavki, "")
        oForm.staPrv.Panels(0).Text = ""
        ' Grid rows are 1-based and Stavki is 0-based, hence i - 1.
        For i = 1 To BrRed
            Cena = Konv.TxtVoDec(lstStavki.Pole("cena", i))
            MalCena = Konv.TxtVoDec(lstStavki.Pole("malcena", i))
            Uces = Konv.TxtVoDec(lstStavki.Pole("uces", i))
            DodUces = Konv.TxtVoDec(lstStavki.Pole("doduces", i))
            Rok = Konv.TxtVoInt(lstStavki.Pole("rok", i))
            With Stavki(i - 1)
                ' Margin is not part of the comparison. It is stored only together with a change
                ' in one of the compared values.
                If .Cena <> Cena OrElse .MalCena <> MalCena OrElse .Uces <> Uces OrElse .DodUces <> DodUces OrElse .Rok_Dosp <> Rok Then
                    .Cena = Cena
                    .MalCena = MalCena
                    .Marza = Konv.TxtVoDec(lstStavki.Pole("marza", i))
                    .Uces = Uces
                    .DodUces = DodUces
                    .Rok_Dosp = Rok
                    .Cepnat = "D"
                End If
            End With
        Next
        ' Rows not marked Cepnat keep the values they were loaded with.
        MojUsl.StavUslKomerc = Stavki
        ' Never blocks the accept. Invalid participation is already refused when the cell is left.
        Return True
    End Function

    ''' <summary>
    ''' Navigation buttons are turned off for this screen.
    ''' </summary>
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The preview button is turned off as well.
    ''' </summary>
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Preview navigation is refused while a grid cell editor has the focus.
        If bGridAktiven Then Return False
        Return True
    End Function

    Private Sub txtKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKup.Validated
        ' Validating an empty customer field does not reload, so the current list stays.
        If txtKup.Text.Trim <> "" Then PodigniStavki()
    End Sub

    Private Sub txtDatOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatOd.Validated
        ' Reloads on every validation of the date, with no check of whether it changed.
        PodigniStavki()
    End Sub

    Private Sub txtDatDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDo.Validated
        ' The valid-to date is stored only for periodic definitions. Otherwise Datum_Do on the
        ' object is left as loaded.
        If bDefKom.Periodicen = "D" Then MojUsl.Datum_Do = txtDatDo.Value
    End Sub

    ''' <summary>
    ''' Po promena na filtrite (grupa, podgrupa, brend) listata se podiga odnovo.
    ''' </summary>
    Private Sub lblPodigni_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblPodigni.Click
        PodigniStavki()
    End Sub

    Private Sub MaskUslKomercPer_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' F5 does the same reload as the link label. Handled stops the key from being processed
        ' further.
        If e.KeyCode = Keys.F5 Then
            PodigniStavki()
            e.Handled = True
        End If
    End Sub

End Class
