' A data-entry form that edits one cost object (`BazaTrosPatn`): a header with an
' organisational-unit code and a date range, and a grid of cost items below it. Header fields
' write into `MojTros` when each one passes validation. The grid is rebuilt from
' `MojTros.StavkiTros` whenever the object raises `DodeliOdObj`. `ProveriStavki` copies the filled
' grid rows back into `MojTros.StavkiTros` when the base form checks the entry. While the grid is
' in use, `OdiVoNovRed` keeps each filled row's date inside the header range, and `PrikSumi` keeps
' the running total label current.
Partial Public Class MaskTrosPatn : Inherits MaskOpst

    Private WithEvents lstStavki As NasLstEd
    ''' <summary>
    ''' True while focus is in one of the grid's cell editors and false in the header fields.
    ''' `MozePreviewNavig` reads it.
    ''' </summary>
    Dim bGridAktiven As Boolean = False

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Dim lblSifra_oe As New System.Windows.Forms.Label
    Dim lblImeOe As New System.Windows.Forms.Label
    Private WithEvents txtSifra_oe As New TugaSifra("OrgEd", 3, lblImeOe, GreskaProv)

    Dim grboxOsn As New System.Windows.Forms.GroupBox
    Dim lblPocDat As New System.Windows.Forms.Label
    Private WithEvents txtPocDat As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblKrDat As New System.Windows.Forms.Label
    Private WithEvents txtKrDat As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblpSuma As New System.Windows.Forms.Label
    Dim lblSuma As New System.Windows.Forms.Label
    Dim txtNekoj As New NumTextBox
    Private WithEvents txtDatum As New OpstTextDatum
    Dim txtOpis As New OpstTextBox
    Dim txtKrKM As New OpstTextBox
    Dim txtIznos As New NumTextBox
    Dim sPoraka As String = ""
    ''' <summary>
    ''' Format string used by `PrikSumi` for the total. It is also passed to
    ''' `txtNekoj.PostaviFormat` in `PostaviNumParam`.
    ''' </summary>
    Dim bIznosFormat As String
    Private WithEvents MojTros As BazaTrosPatn

    Private lblKodSifTros As New System.Windows.Forms.Label
    Private lblKodSifTros1 As New System.Windows.Forms.Label
    ''' <summary>
    ''' One-character editor for the grid's code column. Its `Validated` handler turns the code into
    ''' a default description.
    ''' </summary>
    Private WithEvents txtSifTrosok As New StrTextBox(1, "234567801", False, Nothing)

    Public Sub New(ByVal LokObj As BazaTrosPatn, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        MojTros = LokObj

    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim fMala As New System.Drawing.Font(TekProm.fontTekNum, 10)
        Dim fTeks As New System.Drawing.Font(TekProm.fontTek, 10)

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 820)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)

        DodPole("m-datod", 8, lblPocDat, txtPocDat, lblKodSifTros, "kodsiftros")
        DodPole("m-datdo", 8, lblKrDat, txtKrDat, lblKodSifTros1, "kodsiftros1")
        DodPoleOpis("m-oe", 4, lblSifra_oe, txtSifra_oe, lblImeOe, 30)

        ZavrsiGroup(680)

        ' Grid of cost items. Each column below is edited through one of the text controls
        ' declared above.
        lstStavki = New NasLstEd("trosoci", 10, 120, 640, 340, Nothing, True, fMala, fMala)
        lstStavki.MozeBrisenjeRed = True
        With lstStavki
            .PocniCrtanje()
            .DodajKolona("sifTros", resTek.GetStrRob("m-sifTros"), txtSifTrosok, 70, False, Nothing)
            .DodajKolona("opis", resTek.GetStrRob("m-opis"), txtOpis, 180, False, Nothing)
            .DodajKolona("datum", resTek.GetStrRob("datum"), txtDatum, 120, False, Nothing)
            .DodajKolona("iznos", resTek.GetStrRob("m-iznos"), txtIznos, 120, False, Nothing)
            .DodajKolona("krkm", resTek.GetStrRob("kr-km"), txtKrKM, 90, False, Nothing)
            ' Adds one empty row so the user can start typing at once.
            .DodajRedica()
            .ZavrsiCrtanje()
            ' Before the grid leaves a row it calls `OdiVoNovRed`, which returns False when a
            ' filled row's date is outside the header range.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            .Pocni()
        End With

        ' The cell editors are added to the form's own controls. The date editor's inner
        ' `DatumBox` is added separately because it is a control of its own.
        Controls.AddRange(New System.Windows.Forms.Control() {lstStavki, txtSifTrosok, txtOpis, txtDatum, txtDatum.DatumBox, txtIznos, txtKrKM})

        lblpSuma.Location = New System.Drawing.Point(242, 458 + 7)
        lblpSuma.Size = New System.Drawing.Size(95, 17)
        lblpSuma.Text = resTek.GetStrRob("m-vkupno")

        lblSuma.Location = New System.Drawing.Point(340, 458 + 7)
        lblSuma.Size = New System.Drawing.Size(120, 17)
        lblSuma.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle

        Controls.AddRange(New System.Windows.Forms.Control() {lblpSuma, lblSuma})

        txtSifra_oe.DelOdKluc = True
        txtPocDat.DelOdKluc = True
        txtKrDat.DelOdKluc = True

        PostaviNumParam()

    End Sub

    Private Sub PostaviNumParam()
        txtNekoj.PostaviFormat(2, 2, 1000000000, bIznosFormat)
    End Sub

    Private Sub DodajHandleri()
        AddHandler txtSifra_oe.Enter, AddressOf Pole_Enter
        AddHandler txtPocDat.Enter, AddressOf Pole_Enter
        AddHandler txtKrDat.Enter, AddressOf Pole_Enter
        AddHandler txtSifTrosok.Enter, AddressOf Pole_Enter1
        AddHandler txtDatum.Enter, AddressOf Pole_Enter1
        AddHandler txtOpis.Enter, AddressOf Pole_Enter1
        AddHandler txtKrKM.Enter, AddressOf Pole_Enter1
        AddHandler txtIznos.Enter, AddressOf Pole_Enter1
        AddHandler txtDatum.Enter, AddressOf Pole_Enter1
    End Sub

    Private Function ProvPocDat() As Boolean
        Return True
    End Function

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = True
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtPocDat
    End Sub


    Protected Overrides Sub OdPocetok()
        ' `Odnovo` resets the object. The grid handler is then called directly so the grid is
        ' emptied and reloaded from the reset object.
        MojTros.Odnovo()
        MojTros_DodeliOdObj()

        If txtPocDat.Visible And txtPocDat.Enabled Then _
            Me.ActiveControl = txtPocDat
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from the object's items. It converts the date with `ToShortDateString`,
    ''' the amount with `ToString` and the km value through `Konv.ObjVoStr`. One blank row is always
    ''' appended for new input.
    ''' </summary>
    Private Sub MojTros_DodeliOdObj() Handles MojTros.DodeliOdObj
        Dim i As Integer
        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()
        If Not MojTros.StavkiTros Is Nothing Then
            ' A null array skips the loop. An array created with `ReDim (-1)` has `UBound` -1, so
            ' it skips the loop as well.
            For i = 0 To UBound(MojTros.StavkiTros)
                With MojTros.StavkiTros(i)
                    lstStavki.DodajRedica(New String() {.Sif_Tros, .Opis, .Datum_Dok.ToShortDateString, .Iznos.ToString, Konv.ObjVoStr(.KrKM)})
                End With
            Next
        End If
        lstStavki.DodajRedica()
        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()

    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Return ProveriStavki()
    End Function

    ''' <summary>
    ''' Grid rows are addressed from 1, so index `i` reads row `i + 1`. A row is kept only if its
    ''' description is not blank or its amount is non-zero, which is the same rule `PrikSumi` uses.
    ''' Example: with 3 rows where row 2 is blank, `KopStav` is sized to 4 slots, `BrRed` ends at 1,
    ''' and the array is trimmed to 2 items. When the grid has no rows, `StavkiTros` is left as it
    ''' was. The result is always True.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim BrojStav As Integer = lstStavki.BrojNaRedici, BrRed As Integer
        Dim IznosVo As Decimal = 0
        Dim KopStav() As BazaTrosPatn.StTrosPatn

        GreskaProv.SetError(lstStavki, "")

        ReDim KopStav(-1)
        If BrojStav > 0 Then
            ReDim KopStav(BrojStav)
            BrRed = -1
            For i As Integer = 0 To BrojStav - 1
                If lstStavki.Pole("opis", i + 1).Trim() <> "" OrElse Konv.TxtVoDec(lstStavki.Pole("iznos", i + 1)) <> 0 Then
                    BrRed += 1
                    With KopStav(BrRed)
                        .Opis = lstStavki.Pole("opis", i + 1).Trim()
                        .Datum_Dok = lstStavki.PoleDatum("datum", i + 1)
                        .Iznos = Konv.TxtVoDec(lstStavki.Pole("iznos", i + 1))
                        .KrKM = lstStavki.Pole("krkm", i + 1).Trim()
                        .Sif_Tros = lstStavki.Pole("sifTros", i + 1).Trim()
                    End With
                End If
            Next
            ' If no row qualified, `BrRed` is still -1, and this leaves an empty array rather than
            ' Nothing.
            ReDim Preserve KopStav(BrRed)
            MojTros.StavkiTros = KopStav
        End If
        Return True
    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function
    ''' <summary>
    ''' Answers False while a grid editor has focus, and True otherwise.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function

    Private Sub txtSifra_Oe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_oe.Validated
        MojTros.Sifra_Oe = txtSifra_oe.Text
    End Sub
    Private Sub txtPocDat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPocDat.Validated
        MojTros.PocDat = txtPocDat.Value
    End Sub
    Private Sub txtKrDat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKrDat.Validated
        MojTros.KrDat = txtKrDat.Value
    End Sub
    ''' <summary>
    ''' Maps the codes "0" to "8" to description texts from `resOpisi`. Any other non-blank code
    ''' sets the description to an empty string. A blank code leaves the description as it is. The
    ''' description text is selected in every case, so typing overwrites it.
    ''' </summary>
    Private Sub txtSifTrosok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifTrosok.Validated
        Dim sTrosok As String = txtSifTrosok.Text.Trim
        If sTrosok <> "" Then
            Dim sOpis As String = ""
            Select Case sTrosok
                Case "1"
                    sOpis = resOpisi.GetStrRob("m-gorivo")
                Case "2"
                    sOpis = resOpisi.GetStrRob("m-patarina")
                Case "3"
                    sOpis = resOpisi.GetStrRob("m-parking")
                Case "4"
                    sOpis = resOpisi.GetStrRob("m-redservis")
                Case "5"
                    sOpis = resOpisi.GetStrRob("m-vonservis")
                Case "6"
                    sOpis = resOpisi.GetStrRob("m-perenje")
                Case "7"
                    sOpis = resOpisi.GetStrRob("m-regist")
                Case "8"
                    sOpis = resOpisi.GetStrRob("m-drtrosoci")
                Case "0"
                    sOpis = resOpisi.GetStrRob("m-kilometri")
            End Select
            txtOpis.Text = sOpis
        End If
        txtOpis.SelectAll()
    End Sub

    ''' <summary>
    ''' Prints through `IzvFin.PregDokTros` with a fixed "P" value, the org-unit code and both
    ''' header dates converted to strings with their default `ToString`. The two filters are empty
    ''' and no grouping is used.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        Dim stIzveduvac As String = "P"
        Dim stObrabotuvac As String = txtSifra_oe.Text
        Dim stDatumOd As String = txtPocDat.Value.ToString
        Dim stDatumDo As Date = txtKrDat.Value
        IzvFin.PregDokTros(stIzveduvac, stObrabotuvac, stDatumOd, stDatumDo.ToString, "", "", GrupirajPo.PoNisto)
    End Sub

    ''' <summary>
    ''' A fresh blank row gets the header end date as its default date, and the total is recomputed.
    ''' </summary>
    Private Sub lstStavki_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstStavki.VoNovaRedica
        If txtOpis.Text = "" AndAlso Konv.TxtVoDec(txtIznos.Text) = 0 Then
            txtDatum.DatumBox.Value = txtKrDat.Value
        End If
        PrikSumi()
    End Sub

    ''' <summary>
    ''' `MojTros.ForsCepnat` is called on every row change, before any check. For a filled row, the
    ''' date must lie between the header start and end dates, both inclusive. Example: a date one
    ''' day after the end date shows the message and returns False. Blank rows always pass.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojTros.ForsCepnat()
        If txtOpis.Text.Trim() <> "" OrElse Konv.TxtVoDec(txtIznos.Text) <> 0 Then
            If txtDatum.DatumBox.Value < txtPocDat.Value OrElse txtDatum.DatumBox.Value > txtKrDat.Value Then
                MsgBox("Datumot e von izbraniot opseg")
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Sums amounts over rows 1 to `BrojNaRedici` that have a description or a non-zero amount.
    ''' Example: rows with 10.50, 4 and one blank row give 14.50.
    ''' </summary>
    Private Sub PrikSumi()
        Dim Suma As Decimal = 0
        Dim i As Integer
        For i = 1 To lstStavki.BrojNaRedici
            If lstStavki.Pole("opis", i).Trim() <> "" OrElse Konv.TxtVoDec(lstStavki.Pole("iznos", i)) <> 0 Then
                Suma += Konv.TxtVoDec(lstStavki.Pole("iznos", i))
            End If
        Next
        lblSuma.Text = Suma.ToString(bIznosFormat)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' The first menu entry is deliberately empty. The other two are resource keys.
        Return New String() {"", "a-izv_zanaplata", "a-preg_doktros"}
    End Function
End Class
