' Imports article codes and descriptions from the first worksheet of an Excel workbook and writes
' them onto existing articles, attaching a picture when one is found. The user picks the workbook
' with the browse button. IzvrsiObrabotka then builds an empty two-column table and has
' ProtrcajZapameti read the rows through Excel automation into the shared wImport array. That
' array goes to ZapisiVoGrid for saving. Picture files are matched by name in the workbook's own
' folder and read into bytes by ZacuvajSlika, and the counter label shows progress in both the
' read and save phases.
Imports System.IO

Public Class ObrImpArtExcelWeld
    Inherits ObrOpst

    ''' <summary>
    ''' One imported row: sheet column 1 goes to SifraArt and column 2 to Opis, as set by
    ''' DodajPoleVoAc_Tip2.
    ''' </summary>
    Structure StructExcel
        Dim SifraArt As String
        Dim Opis As String
    End Structure

    ''' <summary>
    ''' Filled by ProtrcajZapameti and trimmed to the rows actually read; an upper bound of -1 means
    ''' there is nothing to save.
    ''' </summary>
    Dim wImport() As StructExcel


    Dim GreskaProv As New ErrorProvider

    Dim PatekaZaFajlovi As String

    Dim lblArt As New Label

    ''' <summary>
    ''' Points at the first table of the DataSet from FormirajSporedbenaTabela, so that method must
    ''' run before the read adds rows here.
    ''' </summary>
    Dim wTabela As New DataTable

    Dim dirBrowser As New OpenFileDialog
    Private WithEvents cmdImportNew As New Button
    Dim grboxOpc As New GroupBox

    Dim lblNestoGledaj As New Label
    Dim lbltxtNestoGledaj As New Label
    Dim lblBrojac As New Label
    Dim lbltxtBrojac As New Label
    Dim lblPateka As New Label
    Dim Pateka As String = ""
    Private WithEvents txtPatekaExcel As New OpstTextBox
    Private WithEvents cmdBrowFile As New Button

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        InitializeComponent()

    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Function DaliMozePak() As Boolean
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("a-impartexcelweld", 380, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()

        KonfPrvGoreY = 5
        NovGroup(grboxOpc)
        DodPole(EkranOpst.PrefixNeKod & "File", 22, lblPateka, txtPatekaExcel)
        lblPateka.AutoSize = True
        PatekaZaFajlovi = "c:\"
        txtPatekaExcel.Font = New Font(TekProm.fontTekNum, 9)

        ' Starts as c:\ until the user picks a workbook with the browse button; the text is
        ' trimmed before use.
        txtPatekaExcel.Text = PatekaZaFajlovi
        txtPatekaExcel.Location = New Point(txtPatekaExcel.Location.X - 100, txtPatekaExcel.Location.Y)
        txtPatekaExcel.Height += 15

        DodPoleDesnoBezLbl(6, cmdBrowFile, lblPateka, 30)
        With cmdBrowFile

            .Text = "..."
            .BackColor = Color.LightGray
            .TabStop = False
        End With
        NadoluTek(0.5)
        ZavrsiGroup(430)

        DodButtonMe("prazen", 15, cmdImportNew)
        cmdImportNew.Height += 20
        cmdImportNew.Top += 3
        cmdImportNew.TabStop = False
        ' The import button is laid out but hidden and kept out of the tab order.
        cmdImportNew.Visible = False
        NadoluTekMe(1)
        DodLabelaMe("prazen", lbltxtNestoGledaj)
        DodPoleMe(EkranOpst.PrefixNeKod & "#", 15, lblBrojac, lbltxtBrojac)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub


    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 10)
        TekstPoraki.Height -= 50
        DefKontrola()
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 520

    End Function

    ''' <summary>
    ''' Order matters: the table must exist before ProtrcajZapameti fills it, and wImport is reset
    ''' to empty first so a failed read leaves nothing for ZapisiVoGrid to save.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()

        lbltxtBrojac.Text = ""
        lbltxtNestoGledaj.Text = ""
        Dim wImportDat As DataSet
        FormirajSporedbenaTabela("ImpArt", wImportDat)

        ReDim wImport(-1)
        ProtrcajZapameti(txtPatekaExcel.Text.Trim(), wImportDat, wImport)

        ZapisiVoGrid(wImport)


        DefKontrola()


    End Sub


    Private Sub DefKontrola()

    End Sub

    Private Sub cmdBrowFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowFile.Click
        With dirBrowser

            .RestoreDirectory = True
            .FileName = ""

            ' Admits .xls and .xlsx; the wildcards also admit other extensions beginning with
            ' .xls.
            .Filter = "Excel files (*.xls;*.xlsx)|*.xls*;*.xlsx*"

            If .ShowDialog() = DialogResult.OK Then
                txtPatekaExcel.Text = .FileName

            End If

        End With
    End Sub
    ''' <summary>
    ''' Sets File to the first entry whose name without extension equals the trimmed code, so code
    ''' 1045 matches C:\data\1045.jpg; with no match it returns Nothing, which is False for a
    ''' Boolean.
    ''' </summary>
    Private Function PostoiSlika(ByVal Dir As String, ByVal Files() As String, ByVal Sifra As String, ByRef File As String) As Boolean
        Dim i As Int32
        For i = 0 To Files.Length - 1


            If Sifra.Trim() = System.IO.Path.GetFileNameWithoutExtension(Files(i).Trim()) Then
                File = Files(i).Trim()
                Return True
            End If
        Next

        Return Nothing

    End Function

    Private Sub ZapisiVoGrid(ByVal wImport() As StructExcel)


        Try


            Dim Celi As Integer = 0
            Dim Gr As Integer
            Dim i As Int32

            ' UBound is -1 for the empty array left by a failed or empty read, which returns here
            ' before the folder is listed.
            Gr = UBound(wImport, 1)
            If Gr < 0 Then
                Return
            End If
            ' Pictures are looked for in the workbook's own folder; its file list is read once and
            ' reused for every row.
            Dim Dir As String = System.IO.Path.GetDirectoryName(txtPatekaExcel.Text.Trim()) + "\"
            Dim Files() As String = System.IO.Directory.GetFiles(Dir, "*.*")
            Dim File As String


            For i = 0 To Gr


                Dim wArt As New BazaArtikl
                wArt.Odnovo()
                wArt.DigniSlikaDali = True
                Dim Gres As Greski = Nothing
                ' Only articles that already exist are updated; codes that fail to load are
                ' skipped and not counted.
                If wArt.Podigni(Konv.ObjVoStr(wImport(i).SifraArt), PodigniOpcii.Postoecki, Gres) Then
                    wArt.DeklArt = Konv.ObjVoStr(wImport(i).Opis)
                    If PostoiSlika(Dir, Files, wImport(i).SifraArt, File) Then
                        ZacuvajSlika(File, wArt)
                    End If
                    ' Celi counts only successful saves, so the final figure can be lower than the
                    ' number of rows read.
                    If wArt.Zacuvaj(Gres) Then
                        Celi += 1
                    End If

                End If

                ' Shows the zero-based row index; DoEvents lets the label repaint during the loop.
                lbltxtBrojac.Text = Konv.ObjVoStr(i)
                System.Windows.Forms.Application.DoEvents()

            Next

            lbltxtBrojac.Text = modPrv.resTek.GetStrRob("vneseni-stavki") & ": " & Konv.ObjVoStr(Celi)

        Catch ex As Exception
            MsgBox(ex.ToString())

        End Try





    End Sub


    ''' <summary>
    ''' Reads through Excel automation into acImp and the table of dsTabela; the Finally block
    ''' closes the workbook unsaved, quits Excel, releases each COM object and restores the culture
    ''' even when reading fails.
    ''' </summary>
    Private Function ProtrcajZapameti(ByVal wImeFile As String, ByVal dsTabela As DataSet, ByRef acImp() As StructExcel) As Boolean
        Dim wKoePole As Integer
        Dim wBrZap As Integer

        Dim wCi As Integer
        Dim EndLineWorks As Integer
        Dim wLastPole As Integer
        Dim wInicTer As Integer = 0

        Dim Ci As System.Globalization.CultureInfo
        Dim r As Excel.Range
        Dim w As Excel.Workbook
        Dim s As Excel.Worksheet
        Dim x As Excel.Application

        x = New Excel.ApplicationClass

        Dim RealImport() As StructExcel
        Dim StrCurSifra As String
        Dim BrColumni As Integer
        Dim PocetnaInst As Integer
        Dim DaliNaMater As Boolean


        Dim Reserv As Integer = 1000
        wCi = -1
        ' Starts with 1001 slots, indices 0 to 1000, and grows by 1000 when wCi passes the
        ' reserve; wCi counts filled rows from -1.
        ReDim acImp(Reserv)
        BrColumni = 1
        PocetnaInst = 3

        wTabela = dsTabela.Tables(0)

        Ci = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Excel calls run under en-US; the previous culture kept in Ci is put back in Finally.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")


        Try
            w = x.Workbooks.Open(wImeFile)
            s = CType(w.Worksheets.Item(1), Excel.Worksheet)

            EndLineWorks = s.Rows.Count
            wLastPole = s.Columns.Count
            wKoePole = 2

            Dim wSifra As String = ""
            Dim wNaziv As String = ""

            Dim NextTab As Int32 = 1
            Dim MaxTab As Int32 = 50
            Dim temp(MaxTab) As StructExcel

            ' Row 1 is skipped as a header and reading stops after row 300, so at most 299 rows
            ' are taken. It stops earlier at the first blank first cell, or at one whose first
            ' character is not a digit: a code of A12 ends the import there.
            For wBrZap = 2 To EndLineWorks
                If (wBrZap > 300) Then
                    Exit For
                End If
                r = CType(s.Cells(wBrZap, 1), Excel.Range)
                StrCurSifra = Konv.ObjVoStr(r.Value).Trim()


                If (StrCurSifra = "") Then
                    Exit For
                End If

                If Not Char.IsDigit(Convert.ToChar(StrCurSifra.Substring(0, 1))) Then
                    Exit For
                End If

                wCi += 1
                If wCi > Reserv Then
                    Reserv += 1000
                    ReDim Preserve acImp(Reserv)
                End If

                ' Every column of the sheet is visited, but DodajPoleVoAc_Tip2 keeps only columns
                ' 1 and 2.
                For wKoePole = 1 To wLastPole

                    With s
                        r = CType(.Cells(wBrZap, wKoePole), Excel.Range)
                        DodajPoleVoAc_Tip2(acImp(wCi), wKoePole, r.Value)

                    End With

                Next wKoePole

                Dim NovRed As DataRow = wTabela.NewRow()
                With NovRed
                    .Item("SifraArt") = acImp(wCi).SifraArt
                    .Item("Opis") = acImp(wCi).Opis
                End With

                wTabela.Rows.Add(NovRed)
                Application.DoEvents()

SledZapis:

                lbltxtBrojac.Text = Konv.ObjVoStr(wBrZap)
                Application.DoEvents()
            Next wBrZap


            ' Trims the array to the rows read; with none, wCi is still -1 and the array becomes
            ' empty.
            ReDim Preserve acImp(wCi)

        Catch s2 As Exception

            ' Any failure discards every row read so far, so ZapisiVoGrid saves nothing.
            ReDim acImp(-1)
            MessageBox.Show(s2.Message)

        Finally

            If r IsNot Nothing Then NAR(r)
            If s IsNot Nothing Then NAR(s)
            If w IsNot Nothing Then
                w.Close(False)
                NAR(w)
            End If

            x.Quit()

            NAR(x)
            ' Collecting and then waiting for finalizers lets the runtime release remaining COM
            ' wrappers before the method returns.
            GC.Collect()
            GC.WaitForPendingFinalizers()

            System.Threading.Thread.CurrentThread.CurrentCulture = Ci

        End Try

    End Function


    ''' <summary>
    ''' Calls ReleaseComObject until the reference count reaches zero; any exception, such as one
    ''' for a non-COM object, is swallowed.
    ''' </summary>
    Private Sub NAR(ByVal o As Object)
        Try
            While (System.Runtime.InteropServices.Marshal.ReleaseComObject(o) > 0)
            End While
        Catch
        Finally
            o = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Returns through the ByRef parameter a new DataSet holding one table, named by wImeTabela,
    ''' with string columns SifraArt and Opis.
    ''' </summary>
    Private Sub FormirajSporedbenaTabela(ByVal wImeTabela As String, ByRef dsTekTabela As DataSet)


        dsTekTabela = New DataSet
        Dim dcDod As DataColumn


        Dim tDostTabela As New DataTable(wImeTabela)
        dsTekTabela.Tables.Add(tDostTabela)

        dcDod = New DataColumn("SifraArt", Type.GetType("System.String"))
        tDostTabela.Columns.Add(dcDod)

        dcDod = New DataColumn("Opis", Type.GetType("System.String"))
        tDostTabela.Columns.Add(dcDod)




    End Sub

    ''' <summary>
    ''' Column 1 maps to SifraArt and column 2 to Opis; any other column number leaves the row
    ''' unchanged.
    ''' </summary>
    Private Function DodajPoleVoAc_Tip2(ByRef wImpArt As StructExcel, ByVal wKoePole As Integer, ByVal wVredn As Object) As Boolean

        If wKoePole = 1 Then
            wImpArt.SifraArt = Konv.ObjVoStr(wVredn)
        ElseIf wKoePole = 2 Then
            wImpArt.Opis = Konv.ObjVoStr(wVredn)
        End If


    End Function

    ''' <summary>
    ''' Reads the file into a byte array sized from its length and stores it as the article's
    ''' picture. Any exception, including a length too large for Int32, returns False before Slika
    ''' is set.
    ''' </summary>
    Private Function ZacuvajSlika(ByVal FileName As String, ByRef MojArtikl As BazaArtikl) As Boolean
        Try
            Dim blob As Byte()
            Dim imgfile As FileStream = Nothing
            imgfile = New FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Dim f As New System.IO.FileInfo(FileName)
            Dim longjno As Long = f.Length
            Dim thisnumber As Integer

            thisnumber = Convert.ToInt32(longjno)
            ReDim blob(thisnumber - 1)
            imgfile.Read(blob, 0, thisnumber)
            imgfile.Close()
            MojArtikl.Slika = blob

        Catch ex As IO.IOException
            Return False
        Catch ex As Exception
            Return False

        End Try
        Return True



    End Function

End Class
