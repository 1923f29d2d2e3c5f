''' <summary>
''' Lets the user review and edit the selling price of one article for each organizational group,
''' and hands the edited list back through StavkiPopolneti. The constructor stores the article data
''' and the item array. NacrtajEkran lays out the header and the grid, then calls Napolni, which
''' loads the items and derives each margin. Editing a price recomputes its margin and the other way
''' round, and F4 or cmdPredl fills prices from a margin scheme. IzvrsiPrikaz writes the grid rows
''' back into Stavki before closing.
''' </summary>
Public Class NorrelorSmCenGrOrg
    Inherits NorrelorOpst

    ''' <summary>
    ''' True while a price, permission or margin cell editor was last entered, and False after
    ''' txtGrpMarza gets focus. MozePreviewNavig reads it.
    ''' </summary>
    Dim bGridAktiven As Boolean = False

    Dim bSifArt, bImeArt As String
    ''' <summary>
    ''' bTekNabCena is the purchase price shown in lbltxtNabCena. bTekPOsn is a percentage applied
    ''' on top of it, before the margin, in every price and margin formula here.
    ''' </summary>
    Dim bTekNabCena, bTekPOsn As Decimal
    Dim bGrupaMarza As Integer
    ''' <summary>
    ''' Holds the caller's items. ProveriStavki replaces this field with a resized copy through
    ''' ReDim Preserve.
    ''' </summary>
    Dim Stavki() As BazaTenokSMCenArtProd.SmCenArtPr_Org

    ''' <summary>
    ''' Returns whatever Stavki holds at the time of the call, so it reflects the grid only after
    ''' IzvrsiPrikaz has run.
    ''' </summary>
    Public ReadOnly Property StavkiPopolneti() As BazaTenokSMCenArtProd.SmCenArtPr_Org()
        Get
            Return Stavki
        End Get
    End Property

    Public Sub New(ByVal wSifArt As String, ByVal wImeArt As String, ByVal wTekNabCena As Decimal, _
        ByVal wTekPOsn As Decimal, ByVal wGrupaMarza As Integer, ByVal wacStavki() As BazaTenokSMCenArtProd.SmCenArtPr_Org, ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        Stavki = wacStavki
        bSifArt = wSifArt
        bImeArt = wImeArt
        bTekNabCena = wTekNabCena
        bTekPOsn = wTekPOsn
        bGrupaMarza = wGrupaMarza

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = 610
    End Function

    Protected Overrides Sub NacrtajEkran()
        Dim fontNum As New Font(TekProm.fontTekNum, 12)
        Dim fontTxt As New Font(TekProm.fontTek, 12)

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-CenGrOrg", 570, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'overall group na sifra/naz
        NovGroup(grboxOsn)

        '### sifra artikal
        DodPoleOpis("m-sifart", 6, lblSifArt, lbltxtSifArt, lblImeArt, 30)

        ' The label is added with empty text, then shifted 220 pixels right of where
        ' DodLabelaDesno placed it.
        DodLabelaDesno(1, 10, lblOznakaGrOrg, "", 45)
        lblOznakaGrOrg.Left += 220

        DodPole("m-nabcena", 8, lblNabCena, lbltxtNabCena)
        DodPoleOpis("m-semamarza", 3, lblSifGrpMarza, txtGrpMarza, Me.lblImeGrpMarza, 20)
        DodPoleDesnoBezLbl(22, cmdPredl, lblSifGrpMarza, 30)
        cmdPredl.Text = resTek.GetStrRob("cmd-predl-posema") & " (F4)"

        ZavrsiGroup(790)


        NovBezGroup()

        txtCena.Font = fontNum
        txtMarza.Font = fontNum
        txtZaliha.Font = fontNum
        txtCenaR.Font = fontNum

        txtSifGrOrg.Font = fontTxt
        txtImeGrOrg.Font = fontTxt
        txtDozv.Font = fontTxt

        ' Each grid column is edited through one of the shared text boxes above, which were given
        ' the 12-point fonts just before.
        lstCenGrOrg = New NasLstEd("cengr", 10, 180, 550, 300, Nothing, True, fontNum, fontTxt)
        With lstCenGrOrg
            .PocniCrtanje()
            .SpecFontKoloni = True
            .DodajKolona("grorg", resTek.GetStrRob("Sifra"), txtSifGrOrg, 80, True, Nothing)
            .DodajKolona("imegr", resTek.GetStrRob("p-gr_orged"), txtImeGrOrg, 160, True, Nothing)
            ' Cena and marza get exit callbacks, so leaving either cell recalculates the other one
            ' in the same row.
            .DodajKolona("cena", resTek.GetStrRob("m-cena"), txtCena, 90, False, AddressOf Cena_Izlez)
            .DodajKolona("dozv", resTek.GetStrRob("m-dozv"), txtDozv, 80, False, Nothing)
            .DodajKolona("marza", resTek.GetStrRob("marza"), txtMarza, 90, False, AddressOf Marza_Izlez)
            .DodajKolona("zaliha", resTek.GetStrRob("p-zaliha"), txtZaliha, 80, True, Nothing)
            ' cenar and marzast get width 0. marzast receives the scheme margin in PredlOdSema but
            ' is not read back by ProveriStavki.
            .DodajKolona("cenar", resTek.GetStrRob("m-cena-pos"), Me.txtCenaR, 0, True, Nothing)
            .DodajKolona("marzast", "", Me.txtMarzaSt, 0, True, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()

            ' OdiVoNovRed returns True, so moving to another row is not refused here.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            .Pocni()
        End With

        Me.Controls.AddRange(New Control() _
                             {lstCenGrOrg, Me.txtSifGrOrg, txtImeGrOrg, txtCena, Me.txtDozv, txtMarza, Me.txtZaliha, Me.txtCenaR, Me.txtMarzaSt})

        ZavrsiNovBezGroup()

        ' Runs only after the grid exists; PresmSiteMarzi, which Napolni calls, returns early
        ' while lstCenGrOrg is Nothing.
        Napolni()
    End Sub

    Private Sub DodajHandleri()
        AddHandler txtGrpMarza.Enter, AddressOf Pole_Enter
        AddHandler txtCena.Enter, AddressOf Pole_Enter1
        AddHandler txtDozv.Enter, AddressOf Pole_Enter1
        AddHandler txtMarza.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtCena
        Me.Width = 800

    End Sub

    Private Sub Napolni()
        Dim CntStavki As Integer
        ' With no items the loop bound is -1, and no item rows are added.
        If Stavki Is Nothing Then CntStavki = -1 Else CntStavki = Stavki.Length - 1

        lbltxtSifArt.Text = bSifArt
        lblImeArt.Text = bImeArt
        lbltxtNabCena.Text = bTekNabCena.ToString("0.00##")
        ' A zero or negative margin group leaves the scheme field empty, which PredlOdSema then
        ' refuses until a code is typed.
        If bGrupaMarza > 0 Then txtGrpMarza.Text = bGrupaMarza.ToString()

        With lstCenGrOrg
            .PocniCrtanje()
            .BrisiLista()

            For i As Integer = 0 To CntStavki
                Dim si As Integer = i
                ' Values follow the column order set in NacrtajEkran. Every row starts with
                ' permission "D" whatever the item's AktivenOrg is, and with zero margin, stock,
                ' cenar and marzast. Real margins are filled in by PresmSiteMarzi below.
                Dim RedicaLista() As String = New String() {Stavki(si).Sif_GrOrg, Stavki(si).Ime_GrOrg, Stavki(si).CenaProdOrg.ToString("0.00#"), "D", 0D.ToString("0.00"), "0", "0", 0D.ToString("0.00")}
                .DodajRedica(RedicaLista)
            Next

            ' DodajRedica is called once more, with no values, after the loaded items.
            .DodajRedica()

            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With


        ' Margins are derived from the loaded prices here because the rows were filled with a zero
        ' margin.
        PresmSiteMarzi()
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        ' bIzbra is set before the rows are copied. ProveriStavki's result is not checked, and the
        ' form closes in any case.
        bIzbra = True

        ProveriStavki()
        Me.Close()

    End Sub

    Private Function ProveriStavki() As Boolean
        Dim brojStavki As Integer = lstCenGrOrg.BrojNaRedici

        ' With no grid rows, Stavki is left unchanged.
        If brojStavki > 0 Then
            Dim brStavkaDod As Integer = -1
            ' Sizes Stavki to one slot per grid row. Rows with a blank group code are skipped, and
            ' the kept ones are packed from index 0; for example, rows A, blank, B give
            ' Stavki(0)=A and Stavki(1)=B.
            ReDim Preserve Stavki(brojStavki - 1)

            For i As Integer = 0 To brojStavki - 1
                ' Pole numbers grid rows from 1, hence i + 1 against the 0-based loop.
                If lstCenGrOrg.Pole("grorg", i + 1).Trim() <> "" Then
                    brStavkaDod = brStavkaDod + 1

                    'dozvoleniVr
                    Dim dozv As String = lstCenGrOrg.Pole("dozv", i + 1).Trim()
                    ' Any permission other than N, including a blank one, is stored as D.
                    If dozv <> "N" Then dozv = "D"

                    'maticni podatoci
                    Stavki(brStavkaDod).Sif_GrOrg = lstCenGrOrg.Pole("grorg", i + 1).Trim
                    Stavki(brStavkaDod).Ime_GrOrg = lstCenGrOrg.Pole("imegr", i + 1).Trim
                    Stavki(brStavkaDod).CenaProdOrg = Konv.TxtVoDec(lstCenGrOrg.Pole("cena", i + 1))
                    Stavki(brStavkaDod).OpisCenArtProdOrg = ""
                    Stavki(brStavkaDod).AktivenOrg = dozv
                End If
            Next

            ' Trims the array to the rows actually kept. If every group code was blank,
            ' brStavkaDod stays -1 and Stavki becomes an empty array.
            ReDim Preserve Stavki(brStavkaDod)
        End If

        Return True
    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Navigation is reported as not allowed while a grid cell editor was the last field
        ' entered.
        If bGridAktiven = True Then Return False Else Return True
    End Function

    Private Sub Me_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        'predlog od sema
        If e.KeyCode = System.Windows.Forms.Keys.F4 Then
            PredlOdSema()
            e.Handled = True
        End If
    End Sub

    Private Sub cmdPredl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPredl.Click
        PredlOdSema()
    End Sub

    Private Sub PredlOdSema()
        Dim i, j As Integer
        Dim sem As New BazaGrpMarza


        ' An empty scheme code shows a message and changes nothing.
        If txtGrpMarza.Text = "" Then
            Msg.Por("nevnes-sema")
            Return
        End If

        Try
            Dim novaCena, tekCenaBezDDVBezRP As Decimal
            tekCenaBezDDVBezRP = Konv.TxtVoDec(Me.lbltxtNabCena.Text)

            ' StavkiMarzi is read only after Grupa_Marza has been assigned.
            sem.Grupa_Marza = txtGrpMarza.Text


            For i = 1 To lstCenGrOrg.BrojNaRedici
                If lstCenGrOrg.Pole("grorg", i).Trim <> "" Then
                    For j = 0 To UBound(sem.StavkiMarzi)
                        If sem.StavkiMarzi(j).Sif_GrOrg.Trim = lstCenGrOrg.Pole("grorg", i).Trim Then
                            ' Price = purchase price × (1 + bTekPOsn/100) × (1 + scheme
                            ' margin/100), rounded to TekParam.SmProdCZaokr decimals. For example,
                            ' 100 with bTekPOsn 5 and a margin of 20 gives 100 × 1.05 × 1.2 = 126.
                            novaCena = System.Math.Round(tekCenaBezDDVBezRP * (1 + bTekPOsn / 100) * (1 + sem.StavkiMarzi(j).Proc_Marza / 100), TekParam.SmProdCZaokr)
                            lstCenGrOrg.Stavi("cena", i, novaCena.ToString)
                            lstCenGrOrg.Stavi("marza", i, sem.StavkiMarzi(j).Proc_Marza.ToString)
                            lstCenGrOrg.Stavi("marzast", i, sem.StavkiMarzi(j).Proc_Marza.ToString)
                            ' Only the first scheme entry with the same trimmed group code is
                            ' used. Rows with no match keep their price and margin.
                            Exit For
                        End If
                    Next
                End If
            Next

            lstCenGrOrg.OsveziOdLista()

        Catch eks As Exception
            ' Any error, for instance from the scheme lookup or a text conversion, is shown as a
            ' message; rows already written before it keep their new values.
            MessageBox.Show(eks.Message)
        End Try

    End Sub

    Private Sub PresmSiteMarzi()
        If lstCenGrOrg Is Nothing Then Exit Sub

        Try
            Dim i As Integer
            Dim novaCena, tekCenaBezDDVBezRP, novaMarza As Decimal
            tekCenaBezDDVBezRP = Konv.TxtVoDec(Me.lbltxtNabCena.Text)

            For i = 1 To lstCenGrOrg.BrojNaRedici
                If lstCenGrOrg.Pole("grorg", i) <> "" Then
                    novaCena = Konv.ObjVoDec(lstCenGrOrg.Pole("cena", i))
                    ' A zero purchase price leaves each row's margin as it was, instead of
                    ' dividing by zero.
                    If tekCenaBezDDVBezRP <> 0 Then
                        novaMarza = Presm_1_Marza(tekCenaBezDDVBezRP, novaCena)
                        lstCenGrOrg.Stavi("marza", i, novaMarza.ToString)
                    End If
                End If
            Next

            lstCenGrOrg.OsveziOdLista()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Function Marza_Izlez() As Boolean
        If txtSifGrOrg.Text.Trim <> "" Then
            Dim nMarza As Decimal = Konv.TxtVoDec(txtMarza.Text)
            Dim nCBDDVBRP As Decimal = Konv.TxtVoDec(Me.lbltxtNabCena.Text)

            ' Recomputes the price from the typed margin with the same formula as PredlOdSema,
            ' only when the current row has a group code.
            txtCena.Text = System.Math.Round(nCBDDVBRP * (1 + bTekPOsn / 100) * (1 + nMarza / 100), TekParam.SmProdCZaokr).ToString
        End If

        Return True
    End Function

    Private Function Cena_Izlez() As Boolean
        If txtSifGrOrg.Text.Trim <> "" Then
            Dim nCena As Decimal = Konv.TxtVoDec(txtCena.Text)
            Dim nCBDDVBRP As Decimal = Konv.TxtVoDec(Me.lbltxtNabCena.Text)

            If nCBDDVBRP <> 0 Then
                ' Derives the margin from the typed price. With a purchase price of 0, the margin
                ' cell is left as it is.
                txtMarza.Text = Presm_1_Marza(nCBDDVBRP, nCena).ToString
            End If
        End If

        Return True
    End Function

    Private Function Presm_1_Marza(ByVal wNabCena As Decimal, ByVal wNovaCena As Decimal) As Decimal
        If wNabCena <> 0 Then
            ' Inverse of the price formula. For example, price 126, purchase price 100 and
            ' bTekPOsn 5 give (126 / 105 − 1) × 100 = 20.00, rounded to 2 decimals.
            Presm_1_Marza = System.Math.Round((wNovaCena / (wNabCena * (1 + bTekPOsn / 100)) - 1) * 100, 2)
        Else
            Presm_1_Marza = 0
        End If
    End Function

    Private Sub txtGrpMarza_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrpMarza.Validated
        ' Once the scheme code is validated, focus moves to the price editor.
        Me.ActiveControl = txtCena
    End Sub
End Class
