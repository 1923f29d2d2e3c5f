' Reads article rows from an Excel sheet, matches each one to known article data and prices, shows
' them as a preview list, and on request saves the usable rows as one new order document. The mode
' passed to the constructor drives the whole flow: "D" and "F" differ in default codes, in where
' prices come from, in which price is checked, and in what extra data is required. NacrtajEkran
' fills the fields from ZemiDefaulti. IzvrsiObrabotka builds an empty table with
' FormirajSporedbenaTabela, and ProtrcajZapameti fills that table and the shared bacImport array.
' CistoImportImport then turns bacImport into items through NapraviStavki and saves them, and in
' mode "F" ZacuvajDokrVrska links the new document to an existing order. The import button only
' becomes visible after a read finishes without error, and choosing another file hides it again,
' so a save always needs a fresh read first.
Partial Public Class ObrImpExcelDMPredPriem

    Friend WithEvents MojNar As New BazaNaracki

    ''' <summary>
    ''' Mode "D" and mode "F" are the values tested in this class; ZemiDefaulti treats any value
    ''' other than "D" like "F".
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String, ByVal wTipImport As String)
        MyBase.New("", AktMoznost)
        bTipImport = wTipImport

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' One imported row. Rbr through LAN come from sheet columns 1 to 6, the other fields are
    ''' filled by lookups, and NovArtikl and NemaCena mark rows that are unknown or have no usable
    ''' price.
    ''' </summary>
    Structure StructureArt
        Dim Rbr As Integer
        Dim SifraArt As String
        Dim ImeArt As String
        Dim Kolic As Decimal
        Dim BarKod As String
        Dim LAN As String
        Dim PTar As String
        Dim POsn As Decimal
        Dim StaroImeArt As String
        Dim SpeCena As Decimal
        Dim NabCenaNeto As Decimal
        Dim ProdCenaBruto As Decimal
        Dim NovArtikl As Boolean
        Dim NemaCena As Boolean
    End Structure

    ''' <summary>
    ''' Filled ByRef by ProtrcajZapameti, trimmed to exactly the rows read, and read by
    ''' NapraviStavki when saving; it stays Nothing until the first read.
    ''' </summary>
    Dim bacImport() As StructureArt

    Dim PatekaZaFajlovi As String
    ''' <summary>
    ''' Rebound on every read to the first table of the DataSet built for that read, so it always
    ''' holds the latest preview rows.
    ''' </summary>
    Dim wTabela As New DataTable
    Dim bDefOe As String
    Dim bDefNar As String
    Dim bTipImport As String

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Function DaliMozePak() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' An empty parameter falls back to a fixed code. In mode "D" with no parameters this gives an
    ''' empty org unit and document type "20"; otherwise it gives "101" and "24".
    ''' </summary>
    Private Sub ZemiDefaulti()
        If bTipImport = "D" Then
            bDefOe = ""
            bDefNar = TekParam.ZemiStr("vmag_def_pp_dodela").Trim
            If bDefNar = "" Then bDefNar = "20"
        Else
            bDefOe = TekParam.ZemiStr("vmag_def_oe").Trim
            If bDefOe = "" Then bDefOe = "101"
            bDefNar = TekParam.ZemiStr("vmag_def_pp_fakt").Trim
            If bDefNar = "" Then bDefNar = "24"
        End If

    End Sub

    ''' <summary>
    ''' ZemiDefaulti runs before the fields are created because its results are written straight
    ''' into the org unit and document type boxes and their name labels.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("a-import-predPriem-dm5", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        ZemiDefaulti()

        NovContainer(pnlLev) : NovBezGroup()
        KonfPrvGoreY = 5
        NovGroup(grboxOpc)

        If (bTipImport = "F") Then
            DodPole("broj-konsol-nar", 3, lblBroj_nar, txtBroj_nar)
            ' The appended prefix matches the fixed org unit "101" and type "22" that
            ' ZacuvajDokrVrska uses, so the user types only the order number.
            lblBroj_nar.Text &= " 101/22/" : lblBroj_nar.Height += 15
            NadoluTekMe(1.0)
        End If


        DodPoleOpis("m-SifOE", 3, lblSifra_oe, txtSifra_oe, lblImeOrg, 30)
        txtSifra_oe.Text = bDefOe
        ' In mode "F" the org unit stays at its default; the document type is locked in both
        ' modes.
        If (bTipImport = "F") Then txtSifra_oe.Enabled = False
        lblImeOrg.Text = BazaOrgEd.ImeDaj(bDefOe)

        DodPoleOpis("m-SifNar", 3, lblSifra_nar, txtSifra_nar, lblImeDok, 30)
        txtSifra_nar.Text = bDefNar
        txtSifra_nar.Enabled = False
        lblImeDok.Text = BazaTipNar.DajIme(bDefNar)

        DodPole(PrefixNeKod & "File", 22, lblPateka, txtPatekaExcel)
        lblPateka.AutoSize = True
        ' Used as the starting folder for the file dialog until a file is chosen.
        PatekaZaFajlovi = "c:\dmimp\"
        txtPatekaExcel.Font = New Font(fontTekNum, 9)
        txtPatekaExcel.Text = PatekaZaFajlovi
        txtPatekaExcel.Location = New System.Drawing.Point(txtPatekaExcel.Location.X - 100, txtPatekaExcel.Location.Y) : txtPatekaExcel.Height += 15 ' pomesti od lblPateka da ne vkara string od default file-vo vo lblPateka
        DodPoleDesnoBezLbl(6, cmdBrowFile, lblPateka, 30)
        With cmdBrowFile
            .Text = "..." : .BackColor = Color.LightGray : .TabStop = False
        End With



        ' Read only; NajdiKup fills it from the first known article that has an account, and the
        ' save uses it as the document's partner.
        DodPole("m-dobavuvac", 6, lblSifKup, txtSifKup, lblImeSifKup, "") : txtSifKup.Enabled = False
        NadoluTek(0.5)

        ZavrsiGroup(430)


        ' Hidden until ProtrcajZapameti finishes, so there is nothing to save before a successful
        ' read.
        DodButtonMe("prazen", 15, cmdImportNew) : cmdImportNew.Height += 20 : cmdImportNew.Top += 3
        cmdImportNew.TabStop = False : cmdImportNew.Visible = False
        NadoluTekMe(1.0)
        DodLabelaMe("prazen", lbltxtNestoGledaj)
        DodPoleMe(PrefixNeKod & "#", 10, lblBrojac, lbltxtBrojac)
        ZavrsiNovBezGroup()
        DefContainer()


    End Sub

    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Font(fontTekNum, 10)
        TekstPoraki.Height -= 50

        DefKontrola()
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 520
    End Function
    ''' <summary>
    ''' Checks the required input, then reads the file into a fresh table. An earlier preview is
    ''' replaced, and in mode "F" an order number of zero or less stops the run.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim dsTekTabela As DataSet

        lbltxtBrojac.Text = ""
        lbltxtNestoGledaj.Text = ""

        If txtSifra_oe.Text.Trim = "" Then Msg.Por("VnOrgEd") : Exit Sub

        If (bTipImport = "F") AndAlso (Konv.TxtVoInt(txtBroj_nar.Text) <= 0) Then Msg.Por("VnBrNar") : Exit Sub

        FormirajSporedbenaTabela("ImpPredPriem", dsTekTabela)
        ' The Boolean result is not used; ProtrcajZapameti returns False on every path.
        ProtrcajZapameti(txtPatekaExcel.Text.Trim, dsTekTabela, bacImport)
        DefKontrola()

    End Sub

    Private Sub DefKontrola()
        If (bTipImport = "F") Then
            Me.ActiveControl = txtBroj_nar
        Else
            Me.ActiveControl = txtSifra_oe
        End If
    End Sub

    ''' <summary>
    ''' Picking a file hides the import button, so rows read from an earlier file cannot be saved
    ''' until the new one is read.
    ''' </summary>
    Private Sub cmdBrowFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowFile.Click

        With dirBrowser
            .RestoreDirectory = True
            .InitialDirectory = txtPatekaExcel.Text
            .FileName = ""
            .Filter = "Excel files (*.xls)|*.xls"

            If (.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                txtPatekaExcel.Text = .FileName
                cmdImportNew.Visible = False
            End If
        End With

    End Sub


    ''' <summary>
    ''' Creates a new DataSet on each call with one table whose columns mirror StructureArt, plus
    ''' xProblem and xProblemOpis for the per-row warning shown in the preview.
    ''' </summary>
    Private Sub FormirajSporedbenaTabela(ByVal wImeTabela As String, ByRef dsTekTabela As DataSet)
        Dim tcCol As DataColumn
        Dim dtImportedTableExcel As DataTable


        dsTekTabela = New DataSet()

        dtImportedTableExcel = New DataTable(wImeTabela)
        dsTekTabela.Tables.Add(dtImportedTableExcel)

        tcCol = New DataColumn("Rbr", GetType(System.String))
        dtImportedTableExcel.Columns.Add(tcCol)
        tcCol = New DataColumn("SifraArt", GetType(System.String))
        dtImportedTableExcel.Columns.Add(tcCol)
        tcCol = New DataColumn("ImeArt", GetType(System.String))
        dtImportedTableExcel.Columns.Add(tcCol)
        tcCol = New DataColumn("BarKod", GetType(System.String))
        dtImportedTableExcel.Columns.Add(tcCol)
        tcCol = New DataColumn("LAN", GetType(System.String))
        dtImportedTableExcel.Columns.Add(tcCol)
        tcCol = New DataColumn("Kolic", GetType(System.Decimal))
        dtImportedTableExcel.Columns.Add(tcCol)
        tcCol = New DataColumn("SpeCena", GetType(System.Decimal))
        dtImportedTableExcel.Columns.Add(tcCol)
        tcCol = New DataColumn("NabCenaNeto", GetType(System.Decimal))
        dtImportedTableExcel.Columns.Add(tcCol)
        tcCol = New DataColumn("ProdCenaBruto", GetType(System.Decimal))
        dtImportedTableExcel.Columns.Add(tcCol)

        tcCol = New DataColumn("StaroImeArt", GetType(System.String))
        dtImportedTableExcel.Columns.Add(tcCol)


        tcCol = New DataColumn("POsn", GetType(System.Decimal))
        dtImportedTableExcel.Columns.Add(tcCol)
        tcCol = New DataColumn("PTar", GetType(System.String))
        dtImportedTableExcel.Columns.Add(tcCol)


        tcCol = New DataColumn("xProblemOpis", GetType(System.String))
        dtImportedTableExcel.Columns.Add(tcCol)
        tcCol = New DataColumn("xProblem", GetType(System.String))
        dtImportedTableExcel.Columns.Add(tcCol)

    End Sub

    ''' <summary>
    ''' Opens the workbook in Excel and walks "Sheet1" from row 2. Each data row goes into acImp and
    ''' gets a preview row with its lookups and problem flags, and the preview report is shown at
    ''' the end. It always returns False; the results are acImp, the table and the two counters
    ''' reported at the end.
    ''' </summary>
    Private Function ProtrcajZapameti(ByVal wImeFile As String, ByVal dsTabela As DataSet, ByRef acImp() As StructureArt) As Boolean
        Dim oExcel As New Excel.Application
        Dim objBook As Excel.Workbook
        Dim i As Integer
        Dim iSlog As Integer
        Dim iPole As Integer
        Dim iBrojPol As Integer
        Dim objRng As Excel.Range
        Dim objSheet As Excel.Worksheet
        Dim poslSlog As Integer
        Dim PTar As String
        Dim POsn As Decimal
        Dim StaroImeArt As String
        Dim SpeCena As Decimal
        Dim wSifraArt1 As String
        Dim NabCenaNeto As Decimal
        Dim wPomStr1 As String
        Dim wPomStr2 As String
        Dim wRedBroj As String
        Dim wSifraArt As String
        Dim Red As System.Data.DataRow

        Const MAXERR As Integer = 5000
        ' acImp starts with room for 5001 rows and grows by 1000 whenever it fills.
        Dim viKap As Integer = MAXERR
        Dim vKulSt As System.Globalization.CultureInfo

        Dim iEdOtstap As Integer

        Dim iKap As Integer
        Dim acRez() As StructureArt
        Dim iNemaCena As Integer = 0
        Dim iNovArtikl As Integer = 0
        Dim iPrenesiKup As Boolean = False

        iSlog = -1
        ReDim acImp(viKap)

        poslSlog = 0

        wTabela = dsTabela.Tables(0)

        ' postavi ja kulturata za vo importiraniot del. se odnesuva na konvertiranje od string vo broj
        vKulSt = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Cell values are converted under en-US so that "." is read as the decimal separator. The
        ' previous culture is restored on both the success path and the error path.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        iNovArtikl = 0
        iNemaCena = 0
        ' An empty code clears the partner fields. iPrenesiKup stays False until an article with
        ' an account is found, so only the first such article sets the partner.
        NajdiKup("", iPrenesiKup)


        Try
            objBook = oExcel.Workbooks.Open(wImeFile)
            objSheet = objBook.Worksheets("Sheet1")
            ' Rows.Count covers the whole sheet, not the used range, so the loop relies on the
            ' 10000-row cap and the blank-row rule to stop.
            iBrojPol = objSheet.Rows.Count
            i = objSheet.Columns.Count
            iEdOtstap = 10
            wRedBroj = ""
            wSifraArt = ""
            iKap = 50
            ReDim acRez(iKap)
            For iRed As Integer = 2 To iBrojPol
                If iRed > 10000 Then Exit For
                objRng = objSheet.Cells(iRed, 2)
                wRedBroj = Konv.ObjVoStr(objRng.Value).Trim
                objRng = objSheet.Cells(iRed, 5)
                wSifraArt = Konv.ObjVoStr(objRng.Value).Trim
                ' A row is skipped when both column 2 and column 5 are empty, or when column 2
                ' starts with a non-digit, such as a header. The sixth skipped row in a row ends
                ' the read; for example, five blank rows followed by data let reading continue,
                ' because the counter resets below.
                If (wRedBroj = "" AndAlso wSifraArt = "") OrElse (wRedBroj <> "" AndAlso Not Char.IsDigit(Convert.ToChar(wRedBroj.Substring(0, 1)))) Then
                    poslSlog += 1
                    If poslSlog > 5 Then
                        Exit For
                    Else
                        Continue For
                    End If
                End If
                poslSlog = 0
                iSlog += 1
                If iSlog > viKap Then
                    viKap = viKap + 1000
                    ReDim Preserve acImp(viKap)
                End If

                ' zemi go slogot od tabelata
                For iPole = 1 To iEdOtstap
                    objRng = objSheet.Cells(iRed, iPole)
                    DodajPoleVoAc_Tip2(acImp(iSlog), iPole, objRng.Value)
                Next

                ' napravi del od import tabela
                Red = wTabela.NewRow()

                With Red
                    .Item("xProblem") = ""
                    .Item("xProblemOpis") = ""
                    ' When the code column is empty, column 5 is tried as a barcode. If no article
                    ' matches, the code stays empty and the row is treated as a new article.
                    If (acImp(iSlog).SifraArt.Trim = "") AndAlso (wSifraArt.Trim <> "") Then
                        If (RazresiArtOdNom(wSifraArt, wSifraArt1) = True) Then
                            acImp(iSlog).SifraArt = wSifraArt1
                        End If
                    End If
                    .Item("Rbr") = acImp(iSlog).Rbr
                    .Item("SifraArt") = acImp(iSlog).SifraArt
                    .Item("ImeArt") = acImp(iSlog).ImeArt
                    .Item("Kolic") = acImp(iSlog).Kolic
                    .Item("BarKod") = acImp(iSlog).BarKod


                    .Item("LAN") = acImp(iSlog).LAN
                    ' A lookup that succeeds but returns an empty old name also counts as a new
                    ' article. Only a known article takes over its tariff and base and may set the
                    ' partner.
                    If (UnvMater.NajdiCeniITar(txtSifra_oe.Text, acImp(iSlog).SifraArt, NabCenaNeto, PTar, POsn, StaroImeArt, wPomStr1, wPomStr2, 0, 0, 0, 0, SpeCena, 0, 0, 0, 0)) Then
                        .Item("StaroImeArt") = StaroImeArt
                        acImp(iSlog).SpeCena = SpeCena : .Item("SpeCena") = acImp(iSlog).SpeCena
                        If (StaroImeArt.Trim = "") Then
                            acImp(iSlog).NovArtikl = True : iNovArtikl += 1
                        Else
                            acImp(iSlog).NovArtikl = False
                            acImp(iSlog).PTar = PTar : acImp(iSlog).POsn = POsn
                            If (iPrenesiKup = False) Then
                                NajdiKup(acImp(iSlog).SifraArt, iPrenesiKup)
                            End If

                            ' Only in mode "D" do purchase and sale prices come from this lookup;
                            ' in mode "F" they stay zero and SpeCena is the price that gets used.
                            If (bTipImport = "D") Then
                                Dim ar As UnvSM.SMArtPodat
                                UnvSM.NajdiArtPodat(txtSifra_oe.Text, acImp(iSlog).SifraArt, ar)
                                acImp(iSlog).NabCenaNeto = ar.NabCenaNeto
                                acImp(iSlog).ProdCenaBruto = ar.ProdCenaBruto

                                .Item("NabCenaNeto") = acImp(iSlog).NabCenaNeto
                                .Item("ProdCenaBruto") = acImp(iSlog).ProdCenaBruto
                            End If
                        End If
                    Else
                        .Item("StaroImeArt") = "" : acImp(iSlog).NovArtikl = True : iNovArtikl += 1
                    End If
                End With

                ' Zero or negative counts as no price. Mode "F" checks SpeCena and mode "D" checks
                ' NabCenaNeto.
                If (bTipImport = "F") Then
                    ' samo ako e fakturirano, proveri dali ima cena
                    If (acImp(iSlog).SpeCena <= 0) Then
                        acImp(iSlog).NemaCena = True : iNemaCena += 1
                    Else
                        acImp(iSlog).NemaCena = False
                    End If
                Else
                    If (acImp(iSlog).NabCenaNeto <= 0) Then
                        acImp(iSlog).NemaCena = True : iNemaCena += 1
                    Else
                        acImp(iSlog).NemaCena = False
                    End If
                End If


                ' The new-article flag wins: a new article without a price is marked "D" only,
                ' though both counters still grow.
                If (acImp(iSlog).NovArtikl = True) Then
                    Red!xProblem = "D" : Red!xProblemOpis = "artikl / naziv"
                ElseIf (acImp(iSlog).NemaCena = True) Then
                    Red!xProblem = "W"
                    If (bTipImport = "F") Then
                        Red!xProblemOpis = "fakturna cena"
                    Else
                        Red!xProblemOpis = "nabavna cena"
                    End If

                End If

                wTabela.Rows.Add(Red)

                lbltxtBrojac.Text = (iSlog + 1).ToString
                lbltxtNestoGledaj.Text = acImp(iSlog).ImeArt & " " & acImp(iSlog).SifraArt
                Application.DoEvents()
            Next
            ' Shrinks the array to iSlog + 1 entries. When no row was read, iSlog is -1 and the
            ' array becomes empty.
            ReDim Preserve acImp(iSlog)

            ' The workbook is closed without saving and Excel is quit before the report, so the
            ' file is not left open in a running Excel process.
            objBook.Close(False)
            objBook = Nothing
            oExcel.Quit()
            oExcel = Nothing
            System.Threading.Thread.CurrentThread.CurrentCulture = vKulSt
            Application.DoEvents()

            IzvBrz.PredPriemList(dsTabela, bTipImport)

            ' Showing the button here also enables F6 through Me_KeyDown.
            cmdImportNew.Text = resTek.GetStrRob("m-importiraj") & "  (F6)" : cmdImportNew.Visible = True

        Catch ee As Exception
            System.Threading.Thread.CurrentThread.CurrentCulture = vKulSt
            MessageBox.Show(ee.Message)
            Try
                objBook.Close()
            Catch ex11 As Exception

            End Try

            Try
                oExcel.Quit()
            Catch exQ As Exception
            End Try
        Finally
            objBook = Nothing
            oExcel = Nothing
        End Try
        ' Both counts are reported even after an error, covering the rows handled before it.
        If (iNovArtikl > 0) Then Msg.Kazi("ima-nepoznati-artikli", ".(" & iNovArtikl.ToString & ")")

        If (iNemaCena > 0) Then Msg.Kazi("ima-artikli-bez-fakt-cena", ".(" & iNemaCena.ToString & ")")

        Return False
    End Function

    ''' <summary>
    ''' Only sets wNajdovKup to True, when the article exists and its Kto is non-empty; otherwise
    ''' the flag is left as it was, so the caller tries again on the next known article.
    ''' </summary>
    Private Sub NajdiKup(ByVal wSifraArt As String, ByRef wNajdovKup As Boolean)
        If (wSifraArt = "") Then txtSifKup.Text = "" : lblImeSifKup.Text = "" : Exit Sub

        Dim bMat As BazaArtikl = New BazaArtikl
        Dim kKup As String
        Dim Grsk As Greski
        If (bMat.Podigni(wSifraArt, PodigniOpcii.Postoecki, Grsk) = True) Then
            kKup = bMat.Kto
            If (kKup <> "") Then
                txtSifKup.Text = kKup
                lblImeSifKup.Text = BazaKomint.ImeDaj(kKup)
                wNajdovKup = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Maps a sheet column to a field. Quantity is rounded to a whole number with Decimal rounding
    ''' to even, so 2.5 becomes 2 and 3.5 becomes 4. No value is returned, so the result is always
    ''' False.
    ''' </summary>
    Private Function DodajPoleVoAc_Tip2(ByRef wImpArt As StructureArt, ByVal wKoePole As Integer, ByVal wVredn As Object) As Boolean
        If (wKoePole = 1) Then
            wImpArt.Rbr = Konv.ObjVoInt(wVredn)
        ElseIf (wKoePole = 2) Then
            wImpArt.SifraArt = Konv.ObjVoStr(wVredn)
        ElseIf (wKoePole = 3) Then
            wImpArt.ImeArt = Konv.ObjVoStr(wVredn)
        ElseIf (wKoePole = 4) Then
            wImpArt.Kolic = Math.Round(Konv.ObjVoDec(wVredn), 0)
        ElseIf (wKoePole = 5) Then
            wImpArt.BarKod = Konv.ObjVoStr(wVredn)
        ElseIf (wKoePole = 6) Then
            wImpArt.LAN = Konv.ObjVoStr(wVredn)
        End If

    End Function


    Private Sub cmdImportNew_Click(sender As System.Object, e As System.EventArgs) Handles cmdImportNew.Click
        CistoPocniImport()

    End Sub

    ''' <summary>
    ''' F6 acts only while the import button is visible, that is, after a read that ended without
    ''' error.
    ''' </summary>
    Private Sub Me_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        If e.KeyCode = Keys.F6 AndAlso cmdImportNew.Visible Then
            CistoPocniImport()
            e.Handled = True
        End If


    End Sub

    ''' <summary>
    ''' Disabling the button during the save stops a second click from starting another save, and
    ''' any exception ends up in a message box.
    ''' </summary>
    Private Sub CistoPocniImport()
        cmdImportNew.Enabled = False
        Try
            CistoImportImport()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        cmdImportNew.Enabled = True

    End Sub

    ''' <summary>
    ''' Builds a new document with the next number for the org unit and type, the server's date, and
    ''' the partner from the screen. Totals are computed from the items before saving. After a
    ''' successful save, mode "F" also stores the link, then the form closes.
    ''' </summary>
    Private Sub CistoImportImport()

        Dim bNarac As BazaNaracki = New BazaNaracki
        Dim reb As Integer
        Dim nTred As Integer

        reb = 1
        nTred = wTabela.Rows.Count - 1
        Dim N As Integer = -1
        Dim gr As Greski
        lbltxtBrojac.Text = "0"
        Application.DoEvents()

        With bNarac
            .ForsNov = True
            .Sifra_oe = txtSifra_oe.Text
            .Sifra_Nar = txtSifra_nar.Text
            .Broj_Nar = .SledenBroj()
            .Datum_dok = DatVre.DatumNaServerot(True)
            .Identif_Br = ""
            .Sifra_Kup = txtSifKup.Text

            .DanDokCena = "N" : .DanMagCena = "D" : .CenaIznos = ""
            .Stavki = NapraviStavki()
            .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")

            If (.Zacuvaj(gr) = True) Then
                If (bTipImport = "F") Then ZacuvajDokrVrska(.NarID)
                MsgBox("Kreiran je dokument: " & .Sifra_oe & "-" & .Sifra_Nar & "/" & .Broj_Nar)
                ZavrsiForma()
            Else
                MsgBox(gr.Poraka)
            End If

        End With
    End Sub

    Private Sub ZavrsiForma()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Turns bacImport into order items, skipping new articles and rows with an empty code, and
    ''' numbers the kept items from 1 with no gaps. For example, rows known A, new B, known C give
    ''' item 1 = A and item 2 = C. The array starts at 3001 entries, grows by 1000, and is trimmed
    ''' to the items kept; it is empty when none qualify.
    ''' </summary>
    Private Function NapraviStavki() As StaNaracki()
        Dim viKapStav As Integer = 3000
        Dim stavki() As StaNaracki = Nothing
        ReDim stavki(viKapStav)
        If (bacImport Is Nothing) Then ReDim stavki(-1) : Return stavki
        Dim viKol As Integer = bacImport.Length()
        If (viKol <= 0) Then ReDim stavki(-1) : Return stavki

        Dim i As Integer = 0
        Dim N As Integer = -1
        Dim strKey As String

        Do While (i < viKol)
            strKey = bacImport(i).SifraArt

            If (bacImport(i).NovArtikl = False) AndAlso (strKey.Trim <> "") Then
                N += 1

                If (N > viKapStav) Then
                    viKapStav += 1000 : ReDim Preserve stavki(viKapStav)
                End If

                With stavki(N)
                    .STRBr = N + 1
                    .STSifra_Art = strKey : .STKolic = bacImport(i).Kolic
                    .STPTar = bacImport(i).PTar : .STPOsn = bacImport(i).POsn
                    .STPOsnPren = .STPOsn
                    If (bTipImport = "F") Then
                        .STDokCena = bacImport(i).SpeCena
                        ' In mode "F" the warehouse price is the document price plus POsn percent,
                        ' rounded to 4 places; for example SpeCena 100 with POsn 18 gives
                        ' 118.0000.
                        .STMagCena = Math.Round(.STDokCena * (1 + (.STPOsn / 100)), 4)
                    Else
                        .STDokCena = bacImport(i).NabCenaNeto
                        .STMagCena = bacImport(i).ProdCenaBruto
                    End If

                    .STUces = 0.0 : .STDanDokCena = "N" : .STDanMagCena = "D" : .STCenaIznos = "N"
                    .STImeMat = "" : .STEdMera = "" : .STKontrSer = ""
                End With

            End If
            i += 1
        Loop

        ReDim Preserve stavki(N)
        Return stavki

    End Function

    ''' <summary>
    ''' Resolves a barcode to an article code. wArtId is only written when a code is found.
    ''' </summary>
    Private Function RazresiArtOdNom(ByVal wNomId As String, ByRef wArtId As String) As Boolean
        Dim wNajdenaSifra As String
        wNajdenaSifra = BarKod.NajdiSifraOdBar((wNomId))
        If (wNajdenaSifra <> "") Then
            wArtId = wNajdenaSifra
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Stores a link of type "NAR_VIRT_FRA" with Realiziran "F" and both document ids set to zero.
    ''' Its original side is the order found by the fixed org unit "101", type "22" and the typed
    ''' number, and its realized side is the new document. A failure message is shown, but
    ''' CistoImportImport does not use the returned result.
    ''' </summary>
    Private Function ZacuvajDokrVrska(ByVal wNarId As Integer) As Boolean
        Dim bNarac As BazaNaracki = New BazaNaracki
        Dim narId As Int32
        Dim tcVrska As BazaTenokSmDokNarVrski.DokNarVrski
        Dim br As String
        Dim uspesno As Boolean

        With bNarac
            .Sifra_oe = "101"
            .Sifra_Nar = "22"
            .Broj_Nar = txtBroj_nar.Text
            narId = .NarID
        End With

        tcVrska.TipVrska = "NAR_VIRT_FRA"
        tcVrska.DokrID_Orig = 0
        tcVrska.NarID_Orig = narId
        tcVrska.DokrID_Real = 0
        tcVrska.NarID_Real = wNarId
        tcVrska.Realiziran = "F"
        br = ""
        uspesno = BazaTenokSmDokNarVrski.ZacuvajDokNarVrski(tcVrska, Nothing, br)
        If (uspesno = False) Then MsgBox(br)
        Return uspesno

    End Function

End Class
