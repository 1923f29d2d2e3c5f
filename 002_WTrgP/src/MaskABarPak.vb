' Edit form for an article's barcode/package list: an article-code field sits above an editable
' grid whose rows hold barcode, package code, name, price, quantity per package, description, and
' net and gross weight. Data moves between the form and the BazaABarPak object passed to the
' constructor. When that object raises DodeliOdObj, and after OdPocetok calls Odnovo, the grid is
' refilled from StavkiCen. On acceptance, ProveriStavki rejects duplicate barcodes and writes the
' non-blank rows back to StavkiCen. Focus handlers keep bGridAktiven current, and MozePreviewNavig
' uses it to block preview navigation while a grid editor has focus.
Partial Public Class MaskABarPak
    Inherits MaskOpst

    ''' <summary>
    ''' True while focus is in a grid editor control and false once the article-code field gets
    ''' focus; MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' Row number that VidiOdisNaLin should jump to, where 0 means no pending jump; it is reset
    ''' whenever the grid moves to a new row.
    ''' </summary>
    Private bImaDaOdisNaLin As Integer = 0
    ''' <summary>
    ''' Declared WithEvents so that MojArkaKatList_DodeliOdObj is wired to the object's DodeliOdObj
    ''' event.
    ''' </summary>
    Private WithEvents MojArkaKatList As BazaABarPak

    Public Sub New(ByVal LokObj As BazaABarPak, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        MojArkaKatList = LokObj

    End Sub


    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 1000)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        DodPoleOpis("p-art", 10, lblSifra_Art, txtSifra_Art, lblImeArt, 24)
        ZavrsiGroup(734)
        NovBezGroup()
        Dim fontTekN10 As New Font(TekProm.fontTek, 10)
        Dim fontN10 As New Font(TekProm.fontTekNum, 10)
        Dim fontNumLst As Font = New Font(TekProm.fontTekNum, 10)
        Dim fontTekN9 As Font = New Font(TekProm.fontTekNum, 9)
        txtBarKOd.Font = fontN10
        txtKatPak.Font = fontN10
        lblKatPak.Font = fontTekN10
        txtCena.Font = fontN10
        txtOpis.Font = fontTekN10
        txtZaKolic.Font = fontN10
        txtNetoTez.Font = fontN10
        txtBrutoTez.Font = fontN10

        lstStavki = New NasLstEd("sostav", 10, 120, 940, 370, Nothing, True, fontNumLst, fontTekN10)
        lstStavki.MozeBrisenjeRed = True
        With lstStavki
            .PocniCrtanje()
            .SpecFontKoloni = True
            .DodajKolona("barkod", resTek.GetStrRob("m-barkod"), txtBarKOd, 160, False, Nothing)
            ' Only the package-code column has an exit callback, which turns a blank entry into
            ' "0".
            .DodajKolona("sifpak", resTek.GetStrRob("sifra-pak"), txtKatPak, 105, False, New NasLstEd.IzlezOdPole(AddressOf txtKatPak_Izlez))
            .DodajKolona("ime", resTek.GetStrRob("Ime"), lblKatPak, 210, True, Nothing)
            .DodajKolona("cena", resTek.GetStrRob("m-cena"), txtCena, 0, True, Nothing)
            .DodajKolona("zakolic", resTek.GetStrRob("m-artpaket"), txtZaKolic, 80, False, Nothing)
            .DodajKolona("opis", resTek.GetStrRob("m-opis"), txtOpis, 130, False, Nothing)
            .DodajKolona("neto", resTek.GetStrRob("mp-neto"), txtNetoTez, 100, False, Nothing)
            .DodajKolona("bruto", resTek.GetStrRob("mp-bruto"), txtBrutoTez, 100, False, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' Registers OdiVoNovRed for row changes, and DodajHandleri attaches the focus handlers
            ' before the grid is started with Pocni.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            .Pocni()
        End With
        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstStavki, txtBarKOd, txtKatPak, lblKatPak, txtCena, txtZaKolic, txtOpis, txtNetoTez, txtBrutoTez})

        txtSifra_Art.DelOdKluc = True

    End Sub

    ''' <summary>
    ''' Focus entering any grid editor, including the name label, sets bGridAktiven; focus entering
    ''' the article code clears it.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtSifra_Art.Enter, AddressOf Pole_Enter
        AddHandler txtBarKOd.Enter, AddressOf Pole_Enter1
        AddHandler txtKatPak.Enter, AddressOf Pole_Enter1
        AddHandler txtCena.Enter, AddressOf Pole_Enter1
        AddHandler lblKatPak.Enter, AddressOf Pole_Enter1
        AddHandler txtZaKolic.Enter, AddressOf Pole_Enter1
        AddHandler txtOpis.Enter, AddressOf Pole_Enter1
        AddHandler txtNetoTez.Enter, AddressOf Pole_Enter1
        AddHandler txtBrutoTez.Enter, AddressOf Pole_Enter1
    End Sub

    Private Function ProvPocDat() As Boolean
        Dim vRedica As Integer
        Dim wPoc As Date

    End Function
    Private Function ProvkrDat() As Boolean
        Dim vRedica As Integer
        Dim wKr As Date

    End Function
    Private bBesePocDat As Date
    Private bBeseKrDat As Date
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Makes the data object run ForsCepnat on every row change and always reports success.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojArkaKatList.ForsCepnat()
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra_Art
    End Sub

    Protected Overrides Sub OdPocetok()

        ' Odnovo runs first so the refill that follows reads the object's reset state.
        MojArkaKatList.Odnovo()

        MojArkaKatList_DodeliOdObj()

        If txtSifra_Art.Visible And txtSifra_Art.Enabled Then Me.ActiveControl = txtSifra_Art

    End Sub

    ''' <summary>
    ''' Rebuilds the grid from the object with one row per StavkiCen element, in array order,
    ''' followed by a trailing row. Quantity uses "0.##" and weights use "0.####", so 2.500 shows as
    ''' "2.5". When StavkiCen is Nothing, only the trailing row remains. The drawing is closed and
    ''' started with the BezFokus variants so that focus does not move.
    ''' </summary>
    Private Sub MojArkaKatList_DodeliOdObj() Handles MojArkaKatList.DodeliOdObj
        txtSifra_Art.Text = MojArkaKatList.Sifra_Art
        With lstStavki
            .PocniCrtanje()
            Dim i As Integer
            .BrisiLista()
            Dim wUboundStavki As Integer
            If MojArkaKatList.StavkiCen IsNot Nothing Then
                wUboundStavki = UBound(MojArkaKatList.StavkiCen)
                For i = 0 To wUboundStavki
                    With MojArkaKatList.StavkiCen(i)
                        Dim w() As String
                        w = New String() {.BarKOd, .SifPak, Convert.ToString(.ImePak), Convert.ToString(.Cena), .ZaKolic.ToString("0.##"), _
                                                    .Opis, .NetoTez.ToString("0.####"), .BrutoTez.ToString("0.####")}
                        lstStavki.DodajRedica(w)
                    End With
                Next
            End If
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Return ProveriStavki()
    End Function
    ''' <summary>
    ''' Runs in two passes. The first compares every pair of non-blank barcodes after trimming and
    ''' upper-casing, so "ab " and "AB" count as duplicates; on a duplicate it shows a message and
    ''' returns False without touching StavkiCen. The second pass packs only rows with a non-blank
    ''' barcode into a new array. With no grid rows at all, StavkiCen is left unchanged.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim vRedica As Integer
        Dim BrojVRed As Integer = lstStavki.BrojNaRedici
        Dim bMagOd, bMagDo As Integer
        Dim iRedica As Integer
        Dim wTotal As Decimal = 0D
        Dim Kade As Integer
        GreskaProv.SetError(lstStavki, "")
        oForm.staPrv.Panels(0).Text = ""
        For vRedica = 1 To BrojVRed
            Dim StrBarKod As String = lstStavki.Pole("barkod", vRedica).ToString.Trim.ToUpper
            If StrBarKod <> "" Then
                For bMagOd = vRedica + 1 To BrojVRed
                    If StrBarKod = lstStavki.Pole("barkod", bMagOd).ToString.Trim.ToUpper Then
                        MsgBox("Ima dva isti barkodovi " & StrBarKod)
                        Return False
                    End If
                Next
            End If
        Next
        '********* Konverzija vo array *********
        Dim wFunStavki(-1) As BazaABarPak.BarKodovi
        If BrojVRed > 0 Then
            ' The grid is 1-based while the array is 0-based, and the array gets one spare slot
            ' that the trim below removes.
            ReDim wFunStavki(BrojVRed)
            bMagOd = -1
            For vRedica = 0 To BrojVRed - 1
                If lstStavki.Pole("barkod", vRedica + 1).Trim <> "" Then
                    bMagOd = bMagOd + 1
                    Dim lind As Integer = bMagOd
                    With wFunStavki(lind)
                        .BarKOd = lstStavki.Pole("barkod", vRedica + 1).Trim.ToUpper
                        .SifPak = lstStavki.Pole("sifpak", vRedica + 1).Trim
                        .Cena = Konv.TxtVoDec(lstStavki.Pole("cena", vRedica + 1))
                        .ZaKolic = Konv.TxtVoDec(lstStavki.Pole("zakolic", vRedica + 1))
                        .Opis = Konv.ObjVoStr(lstStavki.Pole("opis", vRedica + 1)).Trim
                        .NetoTez = Konv.TxtVoDec(lstStavki.Pole("neto", vRedica + 1))
                        .BrutoTez = Konv.TxtVoDec(lstStavki.Pole("bruto", vRedica + 1))
                    End With
                End If
            Next vRedica
            ' Cuts the array to the rows actually filled. For example, with 3 rows and row 2
            ' blank, rows 1 and 3 go to indexes 0 and 1. If every row is blank, bMagOd stays -1
            ' and the array becomes empty.
            ReDim Preserve wFunStavki(bMagOd)
            MojArkaKatList.StavkiCen = wFunStavki
        End If
        Return True
    End Function

    ''' <summary>
    ''' Both the navigation buttons and the review button are disabled on this form.
    ''' </summary>
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function


    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Normalizes the article code into both the object and the textbox, so " ab12 " becomes
    ''' "AB12".
    ''' </summary>
    Private Sub txtSifra_Art_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Art.Validated
        MojArkaKatList.Sifra_Art = txtSifra_Art.Text.Trim.ToUpper
        txtSifra_Art.Text = MojArkaKatList.Sifra_Art
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {""}
    End Function

    Private Sub lstStavki_VoNovaRedica(ByVal Kojaredica As Integer) Handles lstStavki.VoNovaRedica
        bImaDaOdisNaLin = 0
    End Sub
    Private Function txtArt_Izlez() As Boolean
    End Function

    ''' <summary>
    ''' A blank package code becomes "0", and its name is looked up for the label; a non-blank code
    ''' is left as entered. The exit is always allowed.
    ''' </summary>
    Private Function txtKatPak_Izlez() As Boolean
        If txtKatPak.Text.Trim = "" Then
            txtKatPak.Text = "0"
            lblKatPak.Text = BazaTipKatPakuv.ImeDaj(txtKatPak.Text)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns the first other row whose barcode matches ignoring case and stores its number in
    ''' KadeDupla, which is assigned only on a match. Unlike ProveriStavki, it does not trim the
    ''' grid values before comparing. An empty code returns False.
    ''' </summary>
    Private Function ProvIstiArt(ByVal wSifArt As String, ByVal NaKojaRedica As Integer, ByRef KadeDupla As Integer) As Boolean
        Dim RedArt As String
        Dim iRedica As Integer
        If wSifArt = "" Then Return False
        wSifArt = wSifArt.ToUpper
        With lstStavki
            For iRedica = 1 To .BrojNaRedici()
                RedArt = .Pole("barkod", iRedica).ToUpper
                If RedArt = wSifArt AndAlso iRedica <> NaKojaRedica Then
                    KadeDupla = iRedica
                    Return True
                End If
            Next
        End With
        Return False
    End Function

    ''' <summary>
    ''' Performs the pending jump to column "param2" of the stored row, then clears it so the jump
    ''' happens only once.
    ''' </summary>
    Private Sub VidiOdisNaLin()
        If bImaDaOdisNaLin > 0 Then
            lstStavki.OdiNaRedicaKolona(bImaDaOdisNaLin, "param2")
            bImaDaOdisNaLin = 0
        End If
    End Sub

End Class
