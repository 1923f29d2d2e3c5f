' Shows a form where the user enters a column number and picks an .xls file. The form then reads
' that column from the workbook's first worksheet through Excel automation and collects the cells
' that hold valid numeric codes. It turns them into a comma-separated list of quoted codes, which
' callers read through ListaArtVrati. IzvrsiObrabotka must set bKolonaSoSifrata before
' ProtrcajZapameti runs, because the reader takes its column from that field. On a non-empty
' result the form pauses briefly and closes; otherwise focus returns to the column box.
Option Explicit On
Option Strict Off
Imports System.Threading

Public Class ObrImpExcelKolona
    Inherits ObrOpst

#Region " Windows Form Designer generated code "
    Public Sub New(ByVal AktMoznost As String, wTipImport As String)
        MyBase.New("", AktMoznost)

        bTipImport = wTipImport

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#End Region

#Region " Definirani promenlivi"
    ''' <summary>
    ''' Fallback column used by IzvrsiObrabotka when the entered column converts to zero or less.
    ''' </summary>
    Private DEF_KOLONA As String = "2"

    Private GreskaProv As New System.Windows.Forms.ErrorProvider

    Private PatekaZaFajlovi As String


    Private dirBrowser As New OpenFileDialog

    Private grboxOpc As New GroupBox
    Private lblNestoGledaj As New Label
    Private lbltxtNestoGledaj As New Label
    Private lblBrojac As New Label
    Private lbltxtBrojac As New Label

    Private lblKolona As New Label
    Private lblPateka As New Label

    Private bTipImport As String

    ''' <summary>
    ''' 1-based worksheet column read by ProtrcajZapameti; set from txtKolona at the start of each
    ''' run.
    ''' </summary>
    Private bKolonaSoSifrata As Integer

    ''' <summary>
    ''' Result text, rebuilt from empty on every FormirajListaArtVrati call, e.g.
    ''' "'123456','000017'".
    ''' </summary>
    Private bListaArtVrati As String = ""

    Private resNorrelor As ResN = ResNasi.ResNorrelorDaj()

#End Region

#Region "STRUCTURE KOJA PRIMA"
    ''' <summary>
    ''' One element per accepted cell, in worksheet row order.
    ''' </summary>
    Structure StructureArt
        Dim SifraArt As String
    End Structure

#End Region


    Protected Overrides Function ImeObrabotka() As String
        ImeObrabotka = ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        ImaDodOpc = False
    End Function


    Protected Overrides Function DaliMozePak() As Boolean
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("a-import-kolona-excel", 380, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovBezGroup()

        KonfPrvGoreY = 15

        NovGroup(grboxOpc)


        DodPole(EkranOpst.PrefixNeKod + resNorrelor.GetStrRob("kolona-od-excel"), 5, lblKolona, txtKolona)
        txtKolona.Text = DEF_KOLONA

        DodPole(EkranOpst.PrefixNeKod + "File", 22, lblPateka, txtPatekaExcel)
        lblPateka.AutoSize = True

        ' Starting folder shown in the path box; the browse dialog also opens here, since it takes
        ' its initial directory from the box.
        PatekaZaFajlovi = "c:\dmimp\"
        txtPatekaExcel.Font = New Font(TekProm.fontTekNum, 9)
        txtPatekaExcel.Text = PatekaZaFajlovi
        txtPatekaExcel.Location = New Point((txtPatekaExcel.Location.X - 100), txtPatekaExcel.Location.Y)
        txtPatekaExcel.Height = txtPatekaExcel.Height + 15


        ' The browse button sits to the right of the file label; its click handler both picks the
        ' file and starts processing.
        DodPoleDesnoBezLbl(6, cmdBrowFile, lblPateka, 30)
        With cmdBrowFile
            .Text = "..."
            .BackColor = Color.LightGray
            .TabStop = False
        End With

        NadoluTek(1 / 2)

        ZavrsiGroup(430)

        DodPoleMe("prazen", 20, lblNestoGledaj, lbltxtNestoGledaj)
        lbltxtNestoGledaj.Font = New Font(TekProm.fontTekNum, 12, FontStyle.Regular)

        DodPoleMe(EkranOpst.PrefixNeKod + "#", 10, lblBrojac, lbltxtBrojac)
        lbltxtBrojac.Font = lbltxtNestoGledaj.Font


        ZavrsiNovBezGroup()


        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 10)
        TekstPoraki.Height = TekstPoraki.Height - 50
        DefKontrola()
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = 470
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        Dim WImport() As StructureArt
        lbltxtBrojac.Text = ""

        With lblNestoGledaj
            .Text = resNorrelor.GetStrRob("citanje-vo-tek")
            .BackColor = Color.LightPink
        End With

        ' Lets the pink "reading" label repaint before the Excel work blocks the UI thread.
        System.Windows.Forms.Application.DoEvents()

        ' Values of zero or less, e.g. "0" or "-3", are replaced by the default column 2 and
        ' written back to the box.
        bKolonaSoSifrata = Konv.ObjVoInt(txtKolona.Text)
        If bKolonaSoSifrata <= 0 Then
            txtKolona.Text = DEF_KOLONA
            bKolonaSoSifrata = Konv.ObjVoInt(txtKolona.Text)
        End If

        ' WImport is filled by reference. If Excel fails, the array keeps its pre-sized slots with
        ' whatever rows were read, and the empty slots are skipped when the list is built.
        ProtrcajZapameti(txtPatekaExcel.Text.Trim, WImport)


        With lblNestoGledaj
            .BackColor = lbltxtBrojac.BackColor
            .Text = ""
        End With
        System.Windows.Forms.Application.DoEvents()

        ' A non-empty list closes the form after a half-second pause so the last code stays
        ' visible; an empty list leaves the form open for another try.
        If FormirajListaArtVrati(WImport) Then
            PocekajZaDaVidiNesto()
            ZavrsiForma()
        Else
            DefKontrola()
        End If
    End Sub

    Private Sub DefKontrola()
        Me.ActiveControl = txtKolona
    End Sub

    ''' <summary>
    ''' Processing runs right after a file is chosen; cancelling the dialog changes nothing.
    ''' </summary>
    Private Sub cmdBrowFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowFile.Click
        With dirBrowser
            .RestoreDirectory = True
            .InitialDirectory = txtPatekaExcel.Text
            .FileName = ""
            .Filter = "Excel files (*.xls)|*.xls"

            If .ShowDialog() = DialogResult.OK Then
                txtPatekaExcel.Text = .FileName
                IzvrsiObrabotka()
            End If

        End With
    End Sub

    Private Function ProtrcajZapameti(ByVal wImeFile As String, ByRef acImp() As StructureArt) As Boolean

        Dim AplikacExcel As New Excel.ApplicationClass
        Dim XlBook As Excel.Workbook
        Dim xlSheet As Excel.Worksheet
        Dim ColExcel As Excel.Range

        Dim WImportVred As String
        Dim wTwips As Integer
        Dim IM As Integer
        Dim PropCultureInfo As System.Globalization.CultureInfo
        Dim wMaxLinii As Integer
        Dim BrojPrazni As Integer


        ' Starts with 5001 slots (indexes 0 to 5000) and grows by 1000 whenever the next index
        ' passes the top.
        wMaxLinii = 5000
        IM = -1
        ReDim acImp(wMaxLinii)
        BrojPrazni = 0

        ' Switches the thread to en-US for the Excel calls and keeps the old culture, which is
        ' restored on both the normal and the error path.
        PropCultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Try

            XlBook = AplikacExcel.Workbooks.Open(wImeFile)  'Odi kaj file
            xlSheet = XlBook.Worksheets(1)
            ' Rows.Count is the sheet's full row count, so the loop actually ends at the 10000-row
            ' cap or at the blank-run stop.
            Dim redovi As Integer = xlSheet.Rows.Count
            Dim kolona As Integer = xlSheet.Columns.Count


            ' Row 1 is skipped, so the first row is treated as a header.
            For wTwips = 2 To redovi
                If wTwips > 10000 Then Exit For

                ColExcel = xlSheet.Cells(wTwips, bKolonaSoSifrata)
                WImportVred = Konv.ObjVoStr(ColExcel.Value).Trim
                ' Cells holding unacceptable codes, e.g. "abc" or a 5-digit code when six are
                ' required, count toward the blank run just like empty cells.
                If Not PrifatlivaSifra(WImportVred) Then
                    WImportVred = ""
                End If

                If WImportVred = "" Then
                    BrojPrazni = BrojPrazni + 1
                    ' Blank runs reset on any accepted code; the sixth consecutive blank (count 6
                    ' > 5) ends the scan.
                    If BrojPrazni > 5 Then Exit For
                    GoTo WTI_II
                Else
                    BrojPrazni = 0
                End If

                IM = IM + 1
                ' At IM = 5001 the array grows to 6000 as its top index, keeping earlier entries.
                If IM > wMaxLinii Then
                    wMaxLinii = wMaxLinii + 1000
                    ReDim Preserve acImp(wMaxLinii)
                End If

                Me.DodajPoleVoAc_Tip2(acImp(IM), WImportVred)

                lbltxtBrojac.Text = (IM + 1).ToString
                lbltxtNestoGledaj.Text = acImp(IM).SifraArt

WTI_II:
                System.Windows.Forms.Application.DoEvents()

            Next

            ' Trims the array to IM + 1 elements; with nothing accepted IM is -1, giving a
            ' zero-length array that FormirajListaArtVrati turns into an empty list.
            ReDim Preserve acImp(IM)

            ' False closes the workbook without saving.
            XlBook.Close(False)
            XlBook = Nothing
            AplikacExcel.Quit()
            AplikacExcel = Nothing

            System.Threading.Thread.CurrentThread.CurrentCulture = PropCultureInfo

            System.Windows.Forms.Application.DoEvents()

        Catch ex As Exception
            ' Culture is restored before the message box so the rest of the UI runs under the
            ' user's settings.
            System.Threading.Thread.CurrentThread.CurrentCulture = PropCultureInfo

            MessageBox.Show(ex.Message)

            ' Close and Quit are tried separately so a failure closing the workbook still lets
            ' Excel be quit.
            Try
                XlBook.Close()
            Catch excT As Exception
            End Try

            Try
                AplikacExcel.Quit()
            Catch excQ As Exception
            End Try

        Finally

            XlBook = Nothing
            AplikacExcel = Nothing
        End Try

    End Function
    ''' <summary>
    ''' ByRef is needed because the structure is a value type; it makes the array element itself
    ''' take the code.
    ''' </summary>
    Private Function DodajPoleVoAc_Tip2(ByRef wImpArt As StructureArt, ByVal wVredn As String) As Boolean
        With wImpArt
            .SifraArt = wVredn
        End With
    End Function

    Private Sub ZavrsiForma()
        Me.Close()
    End Sub

    ''' <summary>
    ''' When leaving the box, values of zero or less become 1, unlike the default of 2 used when
    ''' processing starts.
    ''' </summary>
    Private Sub txtKolona_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtKolona.Validated
        Dim BrojKolona As Integer = Konv.TxtVoInt(txtKolona.Text)
        If BrojKolona <= 0 Then BrojKolona = 1
        txtKolona.Text = BrojKolona.ToString("0")

    End Sub

    ''' <summary>
    ''' Re-checks every element, skipping empty or invalid codes, and wraps each in single quotes
    ''' with commas between, e.g. "123" and "456" give "'123','456'". Returns True only when at
    ''' least one code was added.
    ''' </summary>
    Private Function FormirajListaArtVrati(ByVal wacImport() As StructureArt) As Boolean
        Dim Z As Integer

        bListaArtVrati = ""

        If wacImport Is Nothing Then Return False

        Dim WBr As Integer = 0
        Dim WApos As String = "'"


        Dim DoBr As Integer
        DoBr = wacImport.Length

        For Z = 0 To (DoBr - 1)
            With wacImport(Z)

                Dim SifraPomosni As String = .SifraArt


                If SifraPomosni = "" Then GoTo FLAR_I
                If Not Me.PrifatlivaSifra(SifraPomosni) Then GoTo FLAR_I

                If bListaArtVrati <> "" Then
                    bListaArtVrati = bListaArtVrati + "," + WApos + SifraPomosni + WApos
                    WBr = WBr + 1
                Else
                    bListaArtVrati = bListaArtVrati + WApos + SifraPomosni + WApos
                    WBr = WBr + 1
                End If

FLAR_I:
            End With
        Next

        If bListaArtVrati = "" Then Return False

        Return True

    End Function

    ''' <summary>
    ''' Read by the caller after the form closes; it is empty if no run produced codes.
    ''' </summary>
    Public ReadOnly Property ListaArtVrati() As String
        Get
            ListaArtVrati = bListaArtVrati
        End Get
    End Property

    ''' <summary>
    ''' A code is acceptable only if every character is a digit 0-9. When TekParam.DM5 is "D" its
    ''' length must also be exactly 6, so "001234" passes and "12345" fails. An empty string passes
    ''' only when no length is required, so callers test for empty separately.
    ''' </summary>
    Private Function PrifatlivaSifra(ByVal wSifArt As String) As Boolean
        Dim I As Integer
        Dim WKarakter As String
        Dim MaxI As Integer

        Dim OvojArtD As Boolean = False
        Dim DefDolz As Integer = 0

        If TekParam.DM5 = "D" Then
            OvojArtD = True
            DefDolz = 6
        End If


        MaxI = wSifArt.Length
        If DefDolz > 0 Then
            If MaxI <> DefDolz Then Return False
        End If

        For I = 0 To (MaxI - 1)
            WKarakter = wSifArt.Substring(I, 1)
            If WKarakter < "0" OrElse WKarakter > "9" Then Return False
        Next

        Return True

    End Function

    ''' <summary>
    ''' Blocks the UI thread for 500 ms so the final counter and code can be seen before the form
    ''' closes.
    ''' </summary>
    Private Sub PocekajZaDaVidiNesto()
        System.Threading.Thread.Sleep(500)
    End Sub
End Class
