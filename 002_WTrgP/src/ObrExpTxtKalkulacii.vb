' Exports sales rows to a text file whose layout comes from a definition table in the database.
' The export button first runs a stored procedure that generates rows under a new token stamp,
' then builds the file name. The list button instead lets the user pick an existing token from a
' selection dialog. Both paths end in ProtrcajZapisiFile, which loads the column definitions and
' the token's rows and writes one line per row, either tab-separated or fixed-width. All database
' calls share the connection cn, and the output folder comes from the path text box.
Imports System.Data.SqlClient
Partial Public Class ObrExpTxtKalk

    ''' <summary>
    ''' Passes an empty string and the given option to the base form before the designer controls
    ''' are created.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Dim GreskaProv As New ErrorProvider
    Dim grboxOpc As New System.Windows.Forms.GroupBox
    Dim grboxPateka As New System.Windows.Forms.GroupBox

    Dim lblNestoGledaj As New Label
    Dim lbltxtNestoGledaj As New Label
    ''' <summary>
    ''' Read once when the form is constructed; DajImeImp falls back to "sales" when this is empty.
    ''' </summary>
    Dim ImeExpToken As String = TekParam.ZemiStr("ImeExpToken").Trim
    Dim lblBrojac As New Label
    Dim lbltxtBrojac As New Label
    Dim lblPateka As New Label
    Private WithEvents txtPatekaExcel As New OpstTextBox
    Dim dirBrowser As New OpenFileDialog
    Private WithEvents cmdBrowFile As New Button

    Private WithEvents rbProdazba As New OpstRadioButton
    Dim lblDatum As New Label
    Private WithEvents txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblParam1 As New Label
    Private WithEvents txtParam1 As New OpstTextBox

    Private WithEvents cmdExport As New System.Windows.Forms.Button
    Private WithEvents cmdOdLista As New System.Windows.Forms.Button
    ''' <summary>
    ''' File names are appended directly to this folder text, so it has to end in a backslash.
    ''' </summary>
    Dim PatekaZaFajlovi As String

    Protected Overrides Function ImeObrabotka() As String
        ImeObrabotka = ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        ImaDodOpc = False
    End Function

    Protected Overrides Function DaliMozePak() As Boolean
        DaliMozePak = True
    End Function
    ''' <summary>
    ''' Builds the layout in order: each group is opened, filled, then closed with its width. The
    ''' Param label and box are placed after adding so they sit just right of the date box.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-rasknkasa", 380, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovGroupRadio(grboxOpc, pnlLev, "")
        DodPoleRadio("p-prodazba", rbProdazba)
        ZavrsiGroupRadio(390)

        NovGroup(grboxPateka)
        DodPole("za-dat", 8, lblDatum, txtDatum)
        txtDatum.Value = Date.Today
        DodPoleDesno(PrefixNeKod + "Param:", 5, lblParam1, txtParam1)
        lblParam1.Left = txtDatum.Left + txtDatum.Width + 4
        lblParam1.Width = 60
        txtParam1.Left = lblParam1.Left + lblParam1.Width + 1
        DodPole(PrefixNeKod + "File", 22, lblPateka, txtPatekaExcel)
        lblPateka.AutoSize = True
        PatekaZaFajlovi = "c:\ExpTxt\"
        txtPatekaExcel.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)
        txtPatekaExcel.Text = PatekaZaFajlovi

        DodPoleDesnoBezLbl(6, cmdBrowFile, lblPateka, 30)
        With cmdBrowFile
            .Text = "..."
            .BackColor = Color.LightGray
            .TabStop = False
        End With

        DodButton("eksport-podgotovka", 15, cmdExport)
        cmdExport.BackColor = Color.LightPink
        With cmdExport
            .Height *= 2
        End With
        DodButton("izbor-od-lista", 15, cmdOdLista)
        cmdOdLista.BackColor = Color.LightYellow
        With cmdOdLista
            .Height *= 2
        End With
        ' Puts the list button on the same row as the export button, directly to its right.
        cmdOdLista.Left = cmdExport.Left + cmdExport.Width
        cmdOdLista.Top = cmdExport.Top
        ZavrsiGroup(430)

        NovBezGroup()
        DodLabelaMe("prazen", lbltxtNestoGledaj)
        DodPoleMe(PrefixNeKod + "#", 10, lblBrojac, lbltxtBrojac)
        ZavrsiNovBezGroup()

        DefContainer()

    End Sub
''' <summary>
''' Widens the form and left panel by 300 and hides the base processing button. IzvrsiObrabotka only
''' reports that the function is not supported, so exporting is driven by the two buttons.
''' </summary>
Protected Overrides Sub DrugoLoad()
    TekstPoraki.Font = New System.Drawing.Font(TekProm.fontTekNum, 10)
    Me.Width += 300
    pnlLev.Width += 300
    Me.cmdObrabotka.Visible = False
    DefKontrola()
End Sub

Protected Overrides Function TocnaVisina() As Integer
    TocnaVisina = 600
End Function
Protected Overrides Sub NaknPoPotv()
    DefKontrola()
End Sub

Protected Overrides Sub IzvrsiObrabotka()


    MsgBox("Function not supported")
    DefKontrola()

End Sub
''' <summary>
''' Loads the definition rows for wImeImp and the rows stamped with wToken, then writes one output
''' line per row. Within a line, fields follow the order of the definition rows. Returns False if
''' either load fails, if there are no definitions, or if writing throws.
''' </summary>
Private Function ProtrcajZapisiFile(ByVal wImeFile As String, ByVal wImeImp As String, ByVal wToken As Long) As Boolean
    Dim tabelaSales As System.Data.DataTable
    Dim tabelaDef As System.Data.DataTable
    Dim RbrPole As Integer
    Dim lDatum As New System.DateTime
    Dim lDec As Decimal
    Dim lStr As String
    Dim StrDec As String
    Dim DaliNoviKod As Boolean = False

    If Not NajdiTabelaDef(wImeImp, tabelaDef) Then
        Return False
    End If
    If Not ZemiStavkiSporedImportIToken(wImeImp, wToken, tabelaSales) Then
        Return False
    End If

    Dim v_exp As New DatExport()
    Dim vRed As String = String.Empty
    Dim brojac As Integer

    ' NajdiTabelaDef succeeds even when it returns no rows, so an empty definition ends here
    ' without a message.
    If tabelaDef Is Nothing OrElse tabelaDef.Rows.Count < 1 Then
        Return False
    End If
    ' The first definition row alone decides the mode for the whole file: "D" gives tab-separated
    ' fields, anything else gives fixed-width fields.
    Dim DaliTabTab As String = ObjVoStr(tabelaDef.Rows(0)("DaliTabDel")).Trim
    If DaliTabTab = "D" Then
        DaliNoviKod = True
    End If
    Dim TabSeparator As Char = vbTab
    Try
        v_exp.PocniFile(wImeFile)
        Dim lKrIndex As Integer
        Dim lFormat As String
        Dim StrDecFormat As String

        brojac = 1
        For Each red As DataRow In tabelaSales.Rows
            For Each rr As DataRow In tabelaDef.Rows
                RbrPole = ObjVoInt(rr("RbrPole"))
                Dim TipPole As String = ObjVoStr(rr("TipPole")).Trim
                ' Field width is inclusive of both ends, e.g. PocIndex 5 and KrIndex 12 give 8. A
                ' KrIndex below PocIndex gives a width that is zero or negative. A negative width
                ' makes the clip helpers throw on an over-long value, which is caught below.
                lKrIndex = ObjVoInt(rr("KrIndex")) - ObjVoInt(rr("PocIndex")) + 1
                If TipPole = "D" Then
                    lFormat = ObjVoStr(rr("FormatDatum")).Trim
                    ' The source column name combines the field number and a type suffix, e.g.
                    ' RbrPole 3 of type D reads column Pole3D.
                    lDatum = ObjVoDate(red("Pole" + RbrPole.ToString + "D"))
                    If DaliNoviKod Then
                        ' Dates are formatted with the en-US culture, so the output does not
                        ' depend on the machine's regional settings.
                        vRed += lDatum.ToString(lFormat, System.Globalization.CultureInfo.CreateSpecificCulture("en-US")) + TabSeparator
                    Else
                        vRed += ClipToDolzString(lDatum.ToString(lFormat, System.Globalization.CultureInfo.CreateSpecificCulture("en-US")), lKrIndex)
                    End If
                ElseIf TipPole = "N" Then
                    lFormat = ObjVoStr(rr("FormatNum")).Trim
                    StrDecFormat = ObjVoStr(rr("FormatDec")).Trim
                    lDec = ObjVoDec(red("Pole" + RbrPole.ToString + "N"))
                    ' "Z" swaps a dot for a comma, e.g. 12.5 with format "0.00" gives "12.50" and
                    ' then "12,50". The number itself is formatted with the current culture.
                    If StrDecFormat = "Z" Then
                        StrDec = lDec.ToString(lFormat).Replace(".", ",")
                    Else
                        StrDec = lDec.ToString(lFormat)
                    End If
                    If DaliNoviKod Then
                        vRed += StrDec + TabSeparator
                    Else
                        ' In fixed-width mode numbers are right-aligned, while dates and text are
                        ' left-aligned.
                        vRed += ClipToDolzBroj(StrDec, lKrIndex)
                    End If
                Else
                    lStr = ObjVoStr(red.Item("Pole" + RbrPole.ToString + "C"))
                    If DaliNoviKod Then
                        ' In tab mode every field, including the last, is followed by a tab.
                        vRed += ObjVoStr(lStr) + TabSeparator
                    Else
                        vRed += ClipToDolzString(ObjVoStr(lStr), lKrIndex)
                    End If
                End If
            Next
            ' After each line is written, the label and counter show it, and DoEvents lets the
            ' form repaint during a long loop.
            v_exp.ZapisiRedica(vRed)
            lbltxtNestoGledaj.Text = vRed
            lbltxtBrojac.Text = brojac.ToString
            Application.DoEvents()
            vRed = String.Empty
            brojac += 1
        Next
        v_exp.GotovoFile()
        MsgBox("Zapisano vo " + wImeFile)
    Catch ex As Exception
        Try
            v_exp.GotovoFile()
        Catch exp As Exception

        End Try
        MsgBox(ex.Message)
        Return False
    End Try
    Return True
End Function


''' <summary>
''' Fills a fresh table with the definition rows returned by the stored procedure for the import
''' name. The ByRef table is replaced even when the call fails, and a failure shows a message and
''' returns False.
''' </summary>
Private Function NajdiTabelaDef(ByVal wImeImp As String, ByRef tabelaDef As System.Data.DataTable) As Boolean
    Dim cmd As New SqlCommand
    Dim da As New SqlDataAdapter

    tabelaDef = New DataTable

    Try
        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_podigni_importDef"
            .Parameters.Add(New SqlParameter("@ImeImp", wImeImp))
        End With
        da.SelectCommand = cmd
        da.Fill(tabelaDef)
    Catch ex As Exception
        MsgBox(ex.Message)
        Return False
    End Try
    Return True
End Function
''' <summary>
''' Fetches the data rows for an import name and token stamp. It follows the same pattern as
''' NajdiTabelaDef: a new table, a message on error, and False on failure.
''' </summary>
Private Function ZemiStavkiSporedImportIToken(ByVal wImeImp As String, ByVal TokenStamp As Long, ByRef DataTableImportIToken As DataTable) As Boolean
    Dim cmd As New SqlCommand
    Dim da As New SqlDataAdapter

    DataTableImportIToken = New DataTable

    Try
        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_zemiSporedIme_i_Token"
            .Parameters.Add(New SqlParameter("@ImeImp", wImeImp))
            .Parameters.Add(New SqlParameter("@TokenStamp", TokenStamp))
        End With
        da.SelectCommand = cmd
        da.Fill(DataTableImportIToken)
    Catch ex As Exception
        MsgBox(ex.Message)
        Return False
    End Try
    Return True
End Function
Private Sub DefKontrola()
    Me.ActiveControl = rbProdazba
End Sub

''' <summary>
''' Only truncates to the maximum length; shorter strings are returned unpadded.
''' </summary>
Private Shared Function ClipToDolz(ByVal wStr As String, ByVal wMaxDolz As Integer) As String
    Dim KolkuDolz As Integer = wStr.Length
    If KolkuDolz > wMaxDolz Then
        Return wStr.Substring(0, wMaxDolz)
    Else
        Return wStr
    End If
End Function
''' <summary>
''' Pads on the left to right-align, e.g. "12,50" at width 8 becomes three spaces then "12,50".
''' Longer values keep their leading characters.
''' </summary>
Private Shared Function ClipToDolzBroj(ByVal wStr As String, ByVal wMaxDolz As Integer) As String
    Dim KolkuDolz As Integer = wStr.Length
    If KolkuDolz > wMaxDolz Then
        Return wStr.Substring(0, wMaxDolz)
    Else
        Return wStr.PadLeft(wMaxDolz, " "c)
    End If
End Function
''' <summary>
''' Pads on the right to left-align; longer values keep their first wMaxDolz characters.
''' </summary>
Private Shared Function ClipToDolzString(ByVal wStr As String, ByVal wMaxDolz As Integer) As String
    Dim KolkuDolz As Integer = wStr.Length
    If KolkuDolz > wMaxDolz Then
        Return wStr.Substring(0, wMaxDolz)
    Else
        Return wStr.PadRight(wMaxDolz, " "c)
    End If
End Function

''' <summary>
''' Appends a midnight time and parses with a copy of the current format info whose short date
''' pattern is replaced by cFormat.
''' </summary>
Private Shared Function NapraviDatumVreme(ByVal cDatum As String, ByVal cFormat As String) As DateTime
    Dim [cStr] As String
    Dim cPr As New System.Globalization.DateTimeFormatInfo
    [cStr] = cDatum + " 00:00:00"
    cPr = CType(System.Globalization.DateTimeFormatInfo.CurrentInfo.Clone, System.Globalization.DateTimeFormatInfo)
    cPr.ShortDatePattern = cFormat
    cPr.LongTimePattern = "HH:mm:ss"
    NapraviDatumVreme = DateTime.Parse([cStr], cPr)
End Function


''' <summary>
''' Chooses the import name: the configured token name if set, otherwise "sales".
''' </summary>
Private Function DajImeImp() As String
    If ImeExpToken <> "" Then
        Return ImeExpToken
    Else
        Return "sales"
    End If
End Function
''' <summary>
''' The user picks any file, but only its folder is kept, normalised to one trailing backslash, e.g.
''' c:\ExpTxt\a.txt becomes c:\ExpTxt\.
''' </summary>
Private Sub cmdBrowFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowFile.Click
    With dirBrowser
        .RestoreDirectory = True
        .InitialDirectory = txtPatekaExcel.Text
        .FileName = ""
        .Filter = "All files (*.*)|*.*"
        If .ShowDialog = Windows.Forms.DialogResult.OK Then
            txtPatekaExcel.Text = System.IO.Path.GetDirectoryName(.FileName).TrimEnd("\"c) + "\"
        End If
    End With
End Sub
''' <summary>
''' Opens a selection dialog built from a command listing entries for the import name, then reads
''' the chosen token after the dialog closes. A token of 0 means nothing was chosen, so no file is
''' written.
''' </summary>
Private Sub cmdOdLista_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOdLista.Click
    Dim ImeImp As String = DajImeImp()
    Dim wImeFile As String
    Dim cmd As New SqlCommand
    Dim Token As Long = 0
    Dim frmSelect As frmSelectNarac
    Try
        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_zemiSporedImeImp"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@ImeImp", ImeImp))
        End With
        frmSelect = New frmSelectNarac(cmd)
        frmSelect.ShowDialog()
        Token = frmSelect.OdbranToken
        frmSelect.Close()
        frmSelect.Dispose()
    Catch ex As Exception
        MessageBox.Show(ex.Message)
        Exit Sub
    End Try
    ' This path writes to a fixed name with no extension, using the trimmed folder text.
    wImeFile = txtPatekaExcel.Text.Trim + "TestSales"
    If Token <> 0 Then
        ProtrcajZapisiFile(wImeFile, ImeImp, Token)
    End If
End Sub
''' <summary>
''' Generates fresh data for the chosen date and optional parameter, then writes it to a file named
''' from that date.
''' </summary>
Private Sub cmdExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExport.Click
    Dim wDatum As Date = txtDatum.Value
    Dim wImeImp As String
    Dim wImeFile As String
    Dim wParam1 As String = txtParam1.Text.Trim
    Dim wToken As Long

    wImeImp = DajImeImp()
    If CistoExport_ZavisnoOdFirma(wImeImp, wDatum, wToken, wParam1) Then
        If wToken > 0 Then
            ' For ADL the name is SALES_ plus the date as ddMMyyyy, then _ and the parameter if
            ' one is given, then .txt. Other import names get a fixed _001.050.dat suffix.
            If wImeImp.ToUpper = "ADL" Then
                wImeFile = txtPatekaExcel.Text + "SALES_" + wDatum.ToString("ddMMyyyy")
                If wParam1 <> "" Then
                    wImeFile += "_" + wParam1
                End If
                wImeFile += ".txt"

            Else
                wImeFile = txtPatekaExcel.Text + "SALES_" + wDatum.ToString("ddMMyyyy") + "_001.050.dat"
            End If
            If wToken <> 0 Then
                ProtrcajZapisiFile(wImeFile, wImeImp, wToken)
            End If
        End If
    End If
    DefKontrola()

End Sub
''' <summary>
''' The token is taken before the try, so the caller receives it even when the procedure fails.
''' Param1 is sent only when it is not empty.
''' </summary>
Private Function CistoExport_ZavisnoOdFirma(ByVal wImeImp As String, ByVal wDatum As Date, ByRef wToken As Long, ByVal wParam1 As String) As Boolean
    Dim cmd As New SqlCommand
    wToken = ObjVoInt64(UnvTokenStamp.DajTokenStamp())
    Try
        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_Export_Gen_Promet"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@ImeImp", wImeImp))
            .Parameters.Add(New SqlParameter("@Datum", wDatum))
            .Parameters.Add(New SqlParameter("@TokenStamp", wToken))
            If wParam1 <> "" Then
                .Parameters.Add(New SqlParameter("@Param1", wParam1))
            End If

            .ExecuteNonQuery()
        End With
    Catch ex As Exception
        MessageBox.Show(ex.Message)
        Return False
    End Try
    Return True
End Function



End Class
