' Imports a fixed-width text file of bank POS transactions into the database from a Windows form.
' The user types a file path or picks one with the browse button. IzvrsiObrabotka then calls
' ProtrcajZapameti, which first has ProcitajOdFajl parse the header line into a StavkaSum and each
' later line into a StavkaTrans kept in the shared stavki list. Only if parsing succeeds are the
' summary, every item and the file name written through three stored procedures on the inherited
' connection cn, all inside one SQL transaction, so a failure in any call rolls back all of them.
' The outcome is shown in TekstPoraki.
Imports WTrgP.Konverzija
Imports System.Data.SqlClient
Imports System.String
Imports System.Math
Imports System.IO
Public Class ObrImpTransakcii

    ''' <summary>
    ''' Passes an empty first argument and the menu option to the base form before the designer
    ''' builds the controls.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.new("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Parsed StavkaTrans items from the last read; it is cleared at the start of each import so
    ''' items from an earlier file are not saved again.
    ''' </summary>
    Private stavki As New ArrayList
    Dim GreskaProv As New System.Windows.Forms.ErrorProvider

    Private tokenStamp As New UnvTokenStamp
    Private wTabela As New DataTable
    Private PatekaZaFajlovi As String

    Private dirBrowser As New System.Windows.Forms.OpenFileDialog


    ''' <summary>
    ''' Values from the file's first (header) line; DatObr is stamped with the current time when the
    ''' file is read rather than taken from the file.
    ''' </summary>
    Public Structure StavkaSum
        Dim DatumTrans As Date
        Dim BrTrans As Integer
        Dim SumBruto As Decimal
        Dim SumNeto As Decimal
        Dim SumProv As Decimal
        Dim DatObr As Date
    End Structure

    ''' <summary>
    ''' One detail line of the file; DatumSum is copied from the header date so each item is saved
    ''' against its summary.
    ''' </summary>
    Public Structure StavkaTrans
        Dim DatumTrans As Date
        Dim DatumSum As Date
        Dim BrKarticka As String
        Dim ApprCode As String
        Dim Bruto As Decimal
        Dim Neto As Decimal
        Dim Provizija As Decimal
        Dim TerminalID As String
        Dim TipKartica As String
        Dim OpisProdMes As String
    End Structure

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return True
    End Function


    Protected Overrides Function DaliMozePak() As Boolean
        DaliMozePak = True
    End Function

    ''' <summary>
    ''' Lays out the option group with the file path box and a browse button to its right, then the
    ''' status label and item counter below it; the path starts at C:\ and the box is moved 100
    ''' pixels left and made 15 pixels taller.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-rasknkasa", 380, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        KonfPrvGoreY = 30

        NovGroup(grboxOpc)
        NadoluTek(0.2)

        DodPole(PrefixNeKod & "File", 22, lblPateka, txtPatekaExcel)
        lblPateka.AutoSize = True

        PatekaZaFajlovi = "C:\"
        txtPatekaExcel.Font = New Font(fontTekNum, 9)

        txtPatekaExcel.Text = PatekaZaFajlovi
        txtPatekaExcel.Location = New Point(txtPatekaExcel.Location.X - 100, txtPatekaExcel.Location.Y)
        txtPatekaExcel.Height = txtPatekaExcel.Height + 15
        DodPoleDesnoBezLbl(6, cmdBrowFile, lblPateka, 30)
        With cmdBrowFile
            .Text = "..."
            .BackColor = Color.LightGray
            .TabStop = False
        End With

        NadoluTek(0.5)

        ZavrsiGroup(430)

        NadoluTekMe(1)

        DodLabelaMe("prazen", lbltxtNestoGledaj)
        DodPoleMe(PrefixNeKod & "#", 10, lblBrojac, lbltxtBrojac)

        ZavrsiNovBezGroup()


        DefContainer()
    End Sub

    ''' <summary>
    ''' Sets the message and name fonts and puts focus on the path box when the form loads.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        TekstPoraki.Font = New Font(fontTekNum, 10)

        txtImeImp.Font = New Font(fontTekNum, 10)
        Me.ActiveControl = txtPatekaExcel
        DefKontrola()

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 500
    End Function

    ''' <summary>
    ''' The import button is disabled before the work starts; any exception that escapes the import,
    ''' for example from BeginTransaction, ends here as the failure message.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()

        cmdObrabotka.Enabled = False

        Try
            lbltxtBrojac.Text = ""
            lbltxtNestoGledaj.Text = ""

            ProtrcajZapameti(txtPatekaExcel.Text.Trim)
        Catch ex As Exception
            TekstPoraki.Text = resTek.GetStrRob("neuspesno")
        End Try

    End Sub


    Private Function ProtrcajZapameti(ByVal wImeFile As String) As Boolean

        ' Uppercasing affects only the file name sent to sp_ZacuvajPOSDatoteki; the file itself is
        ' read from the trimmed text box value in dat.
        wImeFile = wImeFile.ToUpper
        Dim wImeFileBezPath As String = OcistiPath(wImeFile)
        Dim wSqlComm As SqlCommand
        Dim dat As String
        Dim broj As Integer
        Dim StSuma As New StavkaSum()

        broj = 0
        Dim i As Integer = 1

        Dim trans As SqlTransaction
        Dim rezultat As Boolean = True

        dat = txtPatekaExcel.Text.Trim
        stavki.Clear()
        ' Nothing is written to the database if reading or parsing fails; ProcitajOdFajl has
        ' already set the message.
        If Not ProcitajOdFajl(dat, StSuma, stavki) Then
            Return False
        End If

        '---------------------------------------------------------------------
        wSqlComm = New SqlCommand
        With wSqlComm
            .Connection = cn
            .CommandText = "sp_ZacuvajPOSBankaSUM"
            .CommandType = CommandType.StoredProcedure
        End With
        '---------------------------------------------------------------------

        '-------------------------BEGIN TRANSACTION---------------------------
        trans = cn.BeginTransaction("Transakcija")
        wSqlComm.Transaction = trans

        Try

            With wSqlComm
                .Parameters.Add(New SqlParameter("@DatumTrans", StSuma.DatumTrans))
                .Parameters.Add(New SqlParameter("@BrTrans", StSuma.BrTrans))
                .Parameters.Add(New SqlParameter("@SumBruto", StSuma.SumBruto))
                .Parameters.Add(New SqlParameter("@SumNeto", StSuma.SumNeto))
                .Parameters.Add(New SqlParameter("@SumProv", StSuma.SumProv))
                .Parameters.Add(New SqlParameter("@DatObr", StSuma.DatObr))
                .ExecuteNonQuery()
            End With

            ' The same command object is reused, so each later call clears the parameters before
            ' adding its own, which are matched to the procedure by name.
            wSqlComm.CommandText = "sp_ZacuvajPOSBanka"
            Dim temp As StavkaTrans

            For Each temp In stavki
                With wSqlComm
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@DatumTrans", temp.DatumTrans))
                    .Parameters.Add(New SqlParameter("@DatumSUM", temp.DatumSum))
                    .Parameters.Add(New SqlParameter("@BrKarticka", temp.BrKarticka))
                    .Parameters.Add(New SqlParameter("@ApprCode", temp.ApprCode))
                    .Parameters.Add(New SqlParameter("@Bruto", temp.Bruto))
                    .Parameters.Add(New SqlParameter("@Neto", temp.Neto))
                    .Parameters.Add(New SqlParameter("@Provizija", temp.Provizija))
                    .Parameters.Add(New SqlParameter("@TerminalID", temp.TerminalID))
                    .Parameters.Add(New SqlParameter("@TipKartica", temp.TipKartica))
                    .Parameters.Add(New SqlParameter("@OpisProdMes", temp.OpisProdMes))
                    .ExecuteNonQuery()
                End With
            Next


            wSqlComm.CommandText = "sp_ZacuvajPOSDatoteki"
            With wSqlComm
                Dim ime As String
                .Parameters.Clear()
                ' GetFileName keeps only the part after the last separator, so an input of
                ' C:\data\pos.txt, already uppercased, is stored as POS.TXT.
                ime = System.IO.Path.GetFileName(wImeFile)

                .Parameters.Add(New SqlParameter("@Ime", ime))
                .ExecuteNonQuery()
            End With

            trans.Commit()
            TekstPoraki.Text = resTek.GetStrRob("uspesno")
        Catch ex As Exception
            ' Rolling back also discards the summary row and any items inserted before the failing
            ' call.
            trans.Rollback()
            rezultat = False
            TekstPoraki.Text = resTek.GetStrRob("neuspesno")
        End Try
        '--------------------------------------------------
        Return rezultat

    End Function

    ''' <summary>
    ''' Parses the file by fixed character columns, filling StSuma by reference and appending items
    ''' to list; it returns False with a message if the file cannot be opened or any line is too
    ''' short or cannot be parsed.
    ''' </summary>
    Private Function ProcitajOdFajl(ByVal FILE_NAME As String, ByRef StSuma As StavkaSum, ByVal list As ArrayList) As Boolean


        Dim brojac As Integer
        Dim rezultat As Boolean = True
        brojac = 0
        Dim prvaLinija, linija As String
        prvaLinija = String.Empty
        linija = String.Empty

        Dim sr As StreamReader
        Try
            sr = New StreamReader(FILE_NAME)
        Catch
            TekstPoraki.Text = "Datotekata za obrabotka ne moze da se otvori"
            Return False
        End Try


        Try
            'ja zema prvata linija od dokumentot i dobiva informacii za prometot
            prvaLinija = sr.ReadLine()
            ' Header columns are date 0-9, count 10-19, gross 20-31, net 32-43 and commission
            ' 44-55, so the line needs at least 56 characters or Substring throws and the whole
            ' read fails; an empty file gives Nothing here and fails the same way.
            StSuma.DatumTrans = Konv.ObjVoDate(prvaLinija.Substring(0, 10))
            StSuma.BrTrans = Konv.ObjVoInt(prvaLinija.Substring(10, 10))
            ' Amounts are parsed with the current UI culture's number format, so the decimal
            ' separator in the file has to match that culture.
            StSuma.SumBruto = Convert.ToDecimal(prvaLinija.Substring(20, 12), System.Threading.Thread.CurrentThread.CurrentUICulture.NumberFormat)
            StSuma.SumNeto = Convert.ToDecimal(prvaLinija.Substring(32, 12), System.Threading.Thread.CurrentThread.CurrentUICulture.NumberFormat)
            StSuma.SumProv = Convert.ToDecimal(prvaLinija.Substring(44, 12), System.Threading.Thread.CurrentThread.CurrentUICulture.NumberFormat)
            StSuma.DatObr = Konv.ObjVoDate(Date.Now)

            'vo linija se zema okt zapisot
            linija = sr.ReadLine()

            While linija IsNot Nothing
                ' A blank line ends reading as a success; any lines after it are ignored.
                If linija.Trim = "" Then
                    Exit Try
                End If
                Dim st As New StavkaTrans
                ' Detail columns are date-time 0-18, card 19-25, approval code 26-44, gross 45-58,
                ' net 59-68, commission 69-78, terminal 79-86, card type 87-91 and the description
                ' from 92 to the end, so each line needs at least 92 characters.
                st.DatumTrans = Konv.ObjVoDate(linija.Substring(0, 19))
                st.DatumSum = StSuma.DatumTrans
                st.BrKarticka = Konv.ObjVoStr(linija.Substring(19, 7)).Trim
                st.ApprCode = Konv.ObjVoStr(linija.Substring(26, 19)).Trim
                st.Bruto = Convert.ToDecimal(linija.Substring(45, 14), System.Threading.Thread.CurrentThread.CurrentUICulture.NumberFormat)
                st.Neto = Convert.ToDecimal(linija.Substring(59, 10), System.Threading.Thread.CurrentThread.CurrentUICulture.NumberFormat)
                st.Provizija = Convert.ToDecimal(linija.Substring(69, 10), System.Threading.Thread.CurrentThread.CurrentUICulture.NumberFormat)
                st.TerminalID = Konv.ObjVoStr(linija.Substring(79, 8)).Trim
                st.TipKartica = Konv.ObjVoStr(linija.Substring(87, 5)).Trim
                st.OpisProdMes = Konv.ObjVoStr(linija.Substring(92, linija.Length - 92)).Trim
                ' The description is cut to at most 100 characters.
                st.OpisProdMes = ClipToDolz(st.OpisProdMes, 100).Trim


                list.Add(st)
                linija = sr.ReadLine()

                brojac += +1
                lbltxtBrojac.Text = brojac.ToString
                ' DoEvents lets the counter label repaint while a long file is being read.
                Application.DoEvents()

            End While
        Catch ex As Exception
            ' Items already added stay in the list, but the caller does not save them because
            ' False is returned; the full exception text is shown to the user.
            rezultat = False
            TekstPoraki.Text = ex.ToString
        End Try


        ' Close runs after both a successful read and a caught error.
        sr.Close()

        Return rezultat

    End Function


    Private Sub DefKontrola()
        Me.ActiveControl = txtPatekaExcel
    End Sub

    ''' <summary>
    ''' Opens the file picker in the folder given by the path box; RestoreDirectory puts the
    ''' process's current directory back after the dialog closes. On OK, the chosen full path
    ''' replaces the box text and cmdImportNew is hidden.
    ''' </summary>
    Private Sub cmdBrowFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBrowFile.Click
        With dirBrowser
            .RestoreDirectory = True
            .InitialDirectory = txtPatekaExcel.Text
            .FileName = ""
            .Filter = "All files (*.*)|*.*"
            If .ShowDialog = Windows.Forms.DialogResult.OK Then

                txtPatekaExcel.Text = .FileName
                cmdImportNew.Visible = False
            End If
        End With
    End Sub


    ''' <summary>
    ''' Returns at most wMaxDolz leading characters, so ("abcdef", 4) gives "abcd"; shorter strings
    ''' come back unchanged.
    ''' </summary>
    Private Shared Function ClipToDolz(ByVal wStr As String, ByVal wMaxDolz As Integer) As String
        Dim wLen As Integer
        wLen = wStr.Length
        If wLen > wMaxDolz Then
            ClipToDolz = wStr.Substring(0, wMaxDolz)
        Else
            ClipToDolz = wStr
        End If

    End Function

    ''' <summary>
    ''' Parses a date-only string as midnight using the given short date pattern; CurrentInfo is
    ''' read-only, so a clone is changed instead, and with cFormat dd.MM.yyyy the text is read day
    ''' first.
    ''' </summary>
    Private Shared Function NapraviDatumVreme(ByVal cDatum As String, ByVal cFormat As String) As Date

        Dim wDatumVreme As String
        Dim wFormatInfo As New System.Globalization.DateTimeFormatInfo
        wDatumVreme = cDatum & " 00:00:00"

        wFormatInfo = System.Globalization.DateTimeFormatInfo.CurrentInfo.Clone()
        wFormatInfo.ShortDatePattern = cFormat
        wFormatInfo.LongTimePattern = "HH:mm:ss"
        NapraviDatumVreme = Date.Parse(wDatumVreme, wFormatInfo)
    End Function

    ''' <summary>
    ''' Returns the text after the last backslash, so C:\DIR\A.TXT gives A.TXT; with no backslash
    ''' the input is returned as is.
    ''' </summary>
    Private Shared Function OcistiPath(ByVal wImeFileSoPath As String) As String
        Dim P, LenSoPath As Integer
        Dim PosZadSlash As Integer = -1
        LenSoPath = wImeFileSoPath.Length
        For P = 0 To LenSoPath - 1
            If wImeFileSoPath.Substring(P, 1) = "\" Then
                PosZadSlash = P
            End If
        Next P
        If PosZadSlash >= 0 Then
            OcistiPath = wImeFileSoPath.Substring(PosZadSlash + 1)
        Else
            OcistiPath = wImeFileSoPath
        End If
    End Function

End Class
