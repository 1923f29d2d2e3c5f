''' <summary>
''' Edits a price card's header code and a grid of article rows, each with a purchase price, margin,
''' price and discount. Loading starts at OdPocetok, which resets the bound BazaCenKartKor and
''' refills the grid through MojCenKartKor_DodeliOdObj. While editing, the margin and price column
''' exits recompute each other from the read-only purchase price, and leaving the article column
''' looks up that price. On accept, ProveriStavki rejects duplicate article codes and writes the
''' non-empty rows back into StavkiCen.
''' </summary>
Public Class MaskCenKartKor : Inherits MaskOpst

    Private WithEvents MojCenKartKor As BazaCenKartKor

    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' Grid row to jump to after the user agrees to go to a duplicate article; 0 means no pending
    ''' jump, and row numbers start at 1.
    ''' </summary>
    Private bImaDaOdisNaLin As Integer = 0
    Dim sPoraka As String = ""

    'KONSTRUKTOR
    Public Sub New(ByVal LokObj As BazaCenKartKor, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)

        InitializeComponent()
        Me.MojCenKartKor = LokObj

    End Sub

    Protected Overrides Sub NacrtajEkran()

        Dim font9 As New Font(TekProm.fontTekNum, 10)
        Dim font10 As New Font(TekProm.fontTek, 10)

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 550)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)

        DodPoleOpis("m-cenkartkor", 4, lblSifCenKartKor, txtSifCenKartKor, lblImeCenKartKor, 30)

        ZavrsiGroup(500)

        NovBezGroup()

        ' The column keys "art", "imeart", "cena" and "pop" are read back by ProveriStavki and
        ' ProvIstiArt, so renaming a key here breaks saving and duplicate checks.
        lstStavki = New NasLstEd("sostav", 10, 100, 500, 370, Nothing, True, font9, font10)
        lstStavki.MozeBrisenjeRed = True
        With lstStavki
            .PocniCrtanje()


            .DodajKolona("art", resTek.GetStrRob("p-art"), DirectCast(txtArt, OpstTextBox), 80, False, AddressOf txtArt_Izlez)

            .DodajKolona("imeart", resTek.GetStrRob("Ime"), txtImeArt, 200, True, Nothing)
            .DodajKolona("teknabcena", resTek.GetStrRob("dogcena"), DirectCast(txtTekNabCena, OpstTextBox), 90, True, Nothing)
            .DodajKolona("marza", resTek.GetStrRob("m-procmarza"), DirectCast(txtMarzaArt, OpstTextBox), 70, False, AddressOf Marza_Izlez)
            .DodajKolona("cena", resTek.GetStrRob("m-cena"), DirectCast(txtCena, OpstTextBox), 80, False, AddressOf Cena_Izlez)
            .DodajKolona("pop", resTek.GetStrRob("mp-Uces"), DirectCast(txtPopust, OpstTextBox), 80, False, Nothing)

            .DodajRedica()
            .ZavrsiCrtanje()
            ' Registers OdiVoNovRed, and the column exit functions above, only after
            ' ZavrsiCrtanje, and before Pocni starts the grid.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            .Pocni()
        End With


        Me.Controls.AddRange(New Control() {lstStavki, Me.txtArt, Me.txtImeArt, Me.txtTekNabCena, Me.txtMarzaArt, Me.txtCena, Me.txtPopust})

        Me.txtSifCenKartKor.DelOdKluc = True

    End Sub

    ''' <summary>
    ''' Entering an editor for the article, price or discount column marks the grid active, and
    ''' MozePreviewNavig checks that flag; entering the header code clears it. The margin editor
    ''' changes neither.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtSifCenKartKor.Enter, AddressOf Pole_Enter
        AddHandler txtArt.Enter, AddressOf Pole_Enter1
        AddHandler txtCena.Enter, AddressOf Pole_Enter1
        AddHandler txtPopust.Enter, AddressOf Pole_Enter1
    End Sub

    Private Function Marza_Izlez() As Boolean
        Dim wMarza, wCena, wNabCena As Decimal

        If Me.txtArt.Text.Trim <> "" Then
            wMarza = Konv.TxtVoDec(txtMarzaArt.Text)
            wNabCena = Konv.TxtVoDec(txtTekNabCena.Text)

            ' Example: purchase price 80 and margin 25 give 80 * 1.25 = 100, which passes through
            ' UnvZaokr.Zaokr with 0 before display.
            wCena = wNabCena * (1 + wMarza / 100)
            txtCena.Text = UnvZaokr.Zaokr(wCena, 0).ToString
        End If

        Return True

    End Function

    Private Function Cena_Izlez() As Boolean
        Dim wMarza, wCena, wNabCena As Decimal

        If Me.txtArt.Text.Trim <> "" Then
            wCena = Konv.TxtVoDec(txtCena.Text)
            wNabCena = Konv.TxtVoDec(txtTekNabCena.Text)

            ' This is the inverse of Marza_Izlez, so the two columns stay consistent whichever one
            ' the user edits last.
            wMarza = Presm_1_Marza(wNabCena, wCena)
            txtMarzaArt.Text = Konv.ObjVoStr(wMarza)
        End If

        Return True

    End Function

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.bGridAktiven = True
    End Sub

    ''' <summary>
    ''' The row index is ignored; every row change forces ForsCepnat on the bound object and always
    ''' allows the move.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojCenKartKor.ForsCepnat()
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtSifCenKartKor

        Me.Width += 170
        ' Purchase price is only filled from the article record, so it cannot be typed.
        Me.txtTekNabCena.ReadOnly = True

    End Sub

    Protected Overrides Sub OdPocetok()

        ' The object is reset first so the grid refill below shows its fresh state.
        MojCenKartKor.Odnovo()

        MojCenKartKor_DodeliOdObj()

        If txtSifCenKartKor.Visible And txtSifCenKartKor.Enabled Then Me.ActiveControl = txtSifCenKartKor

    End Sub

    Private Sub MojCenKartKor_DodeliOdObj() Handles MojCenKartKor.DodeliOdObj


        Dim iBrojRedici As Integer
        Dim iRed As Integer
        Dim vStavka(-1) As String

        Dim refArt As BazaArtikl
        Dim greshki As Greski
        Dim wMarza As Decimal

        lstStavki.PocniCrtanje()

        'da se pocisti pred edit novata ponuda


        lstStavki.BrisiLista()

        ' With no items, the loop is skipped but the trailing blank row is still added.
        If MojCenKartKor.StavkiCen Is Nothing Then GoTo Kraj

        iBrojRedici = UBound(MojCenKartKor.StavkiCen)

        For iRed = 0 To iBrojRedici
            With MojCenKartKor.StavkiCen(iRed)
                refArt = New BazaArtikl
                refArt.Podigni(.SifArt, PodigniOpcii.Postoecki, greshki)
                ' The margin is worked out from the stored price, as the price column shows it.
                wMarza = Presm_1_Marza(refArt.Nabavna, .Cena)
                ' Values follow the column order defined in NacrtajEkran; purchase price and
                ' margin are shown but not stored back by ProveriStavki.
                vStavka = New String() {.SifArt, .ImeArt, Konv.ObjVoStr(UnvZaokr.Zaokr(refArt.Nabavna, 4)), Konv.ObjVoStr(wMarza), System.Convert.ToString(.Cena), _
                System.Convert.ToString(.Popust)}

                lstStavki.DodajRedica(vStavka)
            End With
        Next

Kraj:

        ' The row added without values leaves an empty line at the end for new entries.
        lstStavki.DodajRedica()
        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()

    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean

        Dim bPom As Boolean

        bPom = ProveriStavki()

        Return bPom

    End Function

    Private Function ProveriStavki() As Boolean
        Dim iRed, iKraj As Integer
        Dim iBrStav As Integer
        Dim iPozicijaVoNiza As Integer
        Dim sArt As String
        Dim iPom As Integer
        Dim iKolikuDupl As Integer
        Dim dCena As Decimal
        Dim sZad As Decimal
        Dim vStavki() As BazaCenKartKor.StCenKartKor

        iBrStav = Me.lstStavki.BrojNaRedici

        'da ne ima dupliranje na artikli
        sZad = 0
        Me.GreskaProv.SetError(lstStavki, "")
        oForm.staPrv.Panels(0).Text = ""

        ' Rows are 1-based. Each non-empty code is compared with every later row, so the first
        ' duplicate found stops acceptance with a message box.
        For iRed = 1 To iBrStav
            sArt = lstStavki.Pole("art", iRed).ToString.Trim

            If sArt <> "" Then

                For iPom = iRed + 1 To iBrStav
                    If sArt = lstStavki.Pole("art", iPom).ToString.Trim Then
                        MsgBox("Ima dva isti artikli " & sArt)
                        Return False
                    End If
                Next

            End If
        Next

        ' ***** dodavanje podatoci od vo komponentata pole stavki ****
        ReDim vStavki(-1)

        If iBrStav > 0 Then
            ' The array is sized for every grid row plus one, then filled compactly with only the
            ' rows that have an article. Example: rows "A", "", "B" fill indices 0 and 1, and the
            ' ReDim Preserve below trims the array to (1). If every row is empty, iKolikuDupl
            ' stays -1 and StavkiCen becomes an empty array. If the grid has no rows, StavkiCen is
            ' left unchanged.
            ReDim vStavki(iBrStav)
            iKolikuDupl = -1

            For iRed = 0 To iBrStav - 1
                If lstStavki.Pole("art", iRed + 1).Trim <> "" Then
                    iKolikuDupl += 1
                    iPozicijaVoNiza = iKolikuDupl

                    With vStavki(iPozicijaVoNiza)
                        .SifArt = lstStavki.Pole("art", iRed + 1).Trim
                        .ImeArt = lstStavki.Pole("imeart", iRed + 1).Trim
                        .Cena = Konv.TxtVoDec(lstStavki.Pole("cena", iRed + 1))
                        .Popust = Konv.TxtVoDec(lstStavki.Pole("pop", iRed + 1))
                    End With

                End If

            Next iRed

            ReDim Preserve vStavki(iKolikuDupl)

            Me.MojCenKartKor.StavkiCen = vStavki
        End If

        Return True

    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Preview navigation is blocked while focus is inside the grid editors.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function

    Private Sub txtSifCenKartKor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifCenKartKor.Validated
        ' The header code reaches the object only when the field validates, not on each keystroke.
        MojCenKartKor.Sifra_Kor = Me.txtSifCenKartKor.Text()

    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Dim MeniLevo() As String

        MeniLevo = New String() {"a-vnes_kor", "a-tipkartkor", "a-nivocenikartkor", "a-cenkartkor", "a-pregl_kor", "a-dnizv_kor", "a-spec_kor", "a-kart_kor", "a-kartprom", "a-kartupl", "a-grpuplkor"}

        Return MeniLevo
    End Function

    Private Sub lstStavki_VoNovaRedica(ByVal Kojaredica As Integer) Handles lstStavki.VoNovaRedica
        ' Moving to another row cancels a pending jump to a duplicate.
        bImaDaOdisNaLin = 0
    End Sub

    Private Function txtArt_Izlez() As Boolean
        Dim drow As DataRow
        Dim i As Integer
        Dim s As String
        Dim refArt As BazaArtikl
        Dim greshki As Greski

        ' If the code already exists on another row and the user confirms, the row number is kept
        ' for VidiOdisNaLin. The purchase price below is still loaded either way.
        If ProvIstiArt(txtArt.Text.Trim, lstStavki.TekovnaRedica, i) Then
            If Msg.Norrelor("art-poveke-stv", txtArt.Text & ": Linija " & i.ToString, DaNe.Ne, True, "odi-na-stavkata", "") Then
                bImaDaOdisNaLin = i
            End If


        End If

        If txtArt.Text.Trim <> "" Then
            refArt = New BazaArtikl
            ' The purchase price is updated only when the article load succeeds; otherwise the
            ' previous value stays.
            If refArt.Podigni(txtArt.Text.Trim, PodigniOpcii.Postoecki, greshki) Then txtTekNabCena.Text = Konv.ObjVoStr(UnvZaokr.Zaokr(refArt.Nabavna, 4))
        End If

        Return True

    End Function

    Private Function ProvIstiArt(ByVal wSifArt As String, ByVal NaKojaRedica As Integer, ByRef KadeDupla As Integer) As Boolean
        Dim i, iPom As Integer
        Dim s As String

        If wSifArt = "" Then Return False

        With Me.lstStavki
            For iPom = 1 To .BrojNaRedici
                s = .Pole("art", iPom)
                ' Stored cell values are compared with the trimmed code, and the current row is
                ' skipped so a row does not match itself. The first matching row is returned.
                If s = wSifArt AndAlso iPom <> NaKojaRedica Then
                    KadeDupla = iPom
                    Return True
                End If
            Next iPom
        End With


        Return False

    End Function

    Private Sub VidiOdisNaLin()
        If bImaDaOdisNaLin > 0 Then
            ' Runs when the price editor gains focus, moving to the duplicate row's price column
            ' once and then clearing the request.
            Me.lstStavki.OdiNaRedicaKolona(bImaDaOdisNaLin, "cena")
            bImaDaOdisNaLin = 0
        End If

    End Sub

    Private Sub txtCena_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCena.Enter
        VidiOdisNaLin()
    End Sub

    Private Function Presm_1_Marza(ByVal wNabCena As Decimal, ByVal wNovaCena As Decimal) As Decimal

        ' A zero purchase price returns a margin of 0 instead of dividing by zero.
        If wNabCena = 0 Then Return 0

        ' Example: price 100 over purchase price 80 gives (1.25 - 1) * 100 = 25.00, rounded to two
        ' decimals.
        Return Math.Round((wNovaCena / wNabCena - 1) * 100, 2)

    End Function

End Class
