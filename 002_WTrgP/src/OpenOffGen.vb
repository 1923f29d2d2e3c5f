' Writes an XML spreadsheet workbook to a file by appending indented lines to a StringBuilder and
' writing that buffer out through a StreamWriter from time to time. Callers drive it in document
' order: PocniPostapka opens the file and writes the Workbook header, followed by document
' properties, styles, worksheets with tables, columns, rows and cells, and worksheet options.
' ZavrsiFormiranje and then ZavrsiFile end it; ZavrsiFile writes the remaining text and closes the
' file. Every emitter goes through DdjLin, DodajPoleSoTagLin or DodajPrazenTagLin, which share the
' buffer and the four-space indent unit. Opening a row or a non-default style checks the buffer
' size and flushes it once it passes a threshold, so the whole document need not stay in memory.
' The style array given to DodajStilovi is kept and later used to resolve column style ids by
' position.
Option Explicit On
Option Strict On


Imports Utils.Konv
Imports Utils.TekstFile
Imports Utils.Dat
Imports Utils.Bukvi
Imports System.IO
Imports System.Text


Public Class OpenOffGen

    ''' <summary>
    ''' Describes one cell style. The string fields go verbatim into attribute values. A blank
    ''' alignment, border or number-format field leaves the matching element out for every style
    ''' except the one at index 0.
    ''' </summary>
    Public Structure StyleCell
        ''' <summary>
        ''' Becomes the ss:ID that cells and columns refer to. It is ignored for the first style in
        ''' the array, which is always written with the ID Default.
        ''' </summary>
        Public IdSubStyle As String

        Public FontName As String
        Public CharSet As String
        Public Family As String
        Public Size As String
        ''' <summary>
        ''' Font color. MapColor turns it into a hex string, so a member with no mapping there comes
        ''' out as #000000.
        ''' </summary>
        Public Color As OpenOffGen.Boi
        ''' <summary>
        ''' Background fill. Def means no color attribute is written on the Interior element.
        ''' </summary>
        Public InteriorColor As OpenOffGen.Boi
        Public InteriorPattern As String

        Public NumberFormat As String

        ''' <summary>
        ''' Border weight text written into ss:Weight. A blank value means that side gets no Border
        ''' element.
        ''' </summary>
        Public TopDebel As String
        Public BottomDebel As String
        Public LeftDebel As String
        Public RightDebel As String

        Public HorAlign As String
        Public VertAlign As String
    End Structure

    ''' <summary>
    ''' Color choices for styles. MapColor gives hex values for only some members, and
    ''' MapBoiExcelVoOO maps integer codes onto them.
    ''' </summary>
    Public Enum Boi
        Def
        Green
        LGreen
        Yellow
        LYellow
        Pink
        LPink
        GYellow
        Coral
        LCoral
        Cyan
        LCyan
        Salmon
        LSalmon
        GoldenRod
        LGoldenRod
        Blue
        LBlue
        SlateGray
        LSlateGray
        GrayLight
        GrayNaslov
    End Enum



    ''' <summary>
    ''' Number of spaces per indent level, so level 3 becomes 12 leading spaces.
    ''' </summary>
    Private bIdentUnit As Integer = 4
    Private bImeFile As String
    Private bfile_stream As System.IO.FileStream
    Private bstream_writer As System.IO.StreamWriter

    ''' <summary>
    ''' Style array from the last DodajStilovi call. DodajKolona and IdStyleZaIndex look styles up
    ''' in it by position, so it must be set before any column is added.
    ''' </summary>
    Private bacStyles() As StyleCell

    Private bCrLf As String = vbCrLf

    ''' <summary>
    ''' Only used as the initial StringBuilder capacity; the builder still grows past it.
    ''' </summary>
    Private bMaxLen As Int32 = 50000
    ''' <summary>
    ''' Buffer length in characters above which VoFileOpp writes the buffered text to the file and
    ''' empties the buffer.
    ''' </summary>
    Private bKriticLen As Int32 = 30000
    ''' <summary>
    ''' Holds the text not yet written to the file. It is created in PocniPostapka, so every emitter
    ''' needs that call first.
    ''' </summary>
    Private bTekStr As StringBuilder


    ''' <summary>
    ''' Double-quote character placed around attribute values.
    ''' </summary>
    Private Shared bNav As String = Chr(34)

    ''' <summary>
    ''' Writes a string cell at indent level 4, inside an open row. The content is XML-escaped, and
    ''' an empty style id leaves out ss:StyleID. Always returns True.
    ''' </summary>
    Public Function DodajCell_Text(ByVal wSodrzina As String, ByVal wSpecStyleId As String) As Boolean
        If (wSpecStyleId = "") Then
            DdjLin("<Cell>" & "<Data ss:Type=" & Chr(34) & "String" & Chr(34) & ">" & System.Security.SecurityElement.Escape(wSodrzina) & "</Data></Cell>", 4)
        Else
            DdjLin("<Cell ss:StyleID=" & bNav & wSpecStyleId & bNav & ">" & "<Data ss:Type=" & Chr(34) & "String" & Chr(34) & ">" & System.Security.SecurityElement.Escape(wSodrzina) & "</Data></Cell>", 4)

        End If
        Return True
    End Function

    ''' <summary>
    ''' Formats the value with wFormatStr in the current culture, then VoUS reduces it to digits
    ''' with a period as decimal mark, so the Number data does not depend on local separators.
    ''' </summary>
    Public Function DodajCell_Number(ByVal wSodrzina As Decimal, ByVal wFormatStr As String, ByVal wSpecStyleId As String) As Boolean
        If (wSpecStyleId = "") Then
            DdjLin("<Cell>" & "<Data ss:Type=" & Chr(34) & "Number" & Chr(34) & ">" & VoUS(wSodrzina.ToString(wFormatStr)) & "</Data></Cell>", 4)
        Else
            DdjLin("<Cell ss:StyleID=" & bNav & wSpecStyleId & bNav & ">" & "<Data ss:Type=" & Chr(34) & "Number" & Chr(34) & ">" & VoUS(wSodrzina.ToString(wFormatStr)) & "</Data></Cell>", 4)

        End If
        Return True
    End Function

    ''' <summary>
    ''' The date text is the value formatted with the caller's format string as is, with no escaping
    ''' and no culture adjustment, so the format must produce text the reader accepts as a date.
    ''' </summary>
    Public Function DodajCell_Date(ByVal wSodrzina As DateTime, ByVal wFormatStr As String, ByVal wSpecStyleId As String) As Boolean

        If (wSpecStyleId = "") Then
            DdjLin("<Cell>" & "<Data ss:Type=" & Chr(34) & "Date" & Chr(34) & ">" & wSodrzina.ToString(wFormatStr) & "</Data></Cell>", 4)
        Else
            DdjLin("<Cell ss:StyleID=" & bNav & wSpecStyleId & bNav & ">" & "<Data ss:Type=" & Chr(34) & "Date" & Chr(34) & ">" & wSodrzina.ToString(wFormatStr) & "</Data></Cell>", 4)

        End If
        Return True
    End Function

    ''' <summary>
    ''' Like DodajCell_Text, but also writes wMergeKelli verbatim into ss:MergeAcross, the count of
    ''' further columns the cell spans.
    ''' </summary>
    Public Function DodajCell_Text_Merge(ByVal wSodrzina As String, ByVal wMergeKelli As String, ByVal wSpecStyleId As String) As Boolean
        If (wSpecStyleId = "") Then
            DdjLin("<Cell ss:MergeAcross=" & bNav & wMergeKelli & bNav & ">" & "<Data ss:Type=" & Chr(34) & "String" & Chr(34) & ">" & System.Security.SecurityElement.Escape(wSodrzina) & "</Data></Cell>", 4)
        Else
            DdjLin("<Cell ss:MergeAcross=" & bNav & wMergeKelli & bNav & " ss:StyleID=" & bNav & wSpecStyleId & bNav & ">" & "<Data ss:Type=" & Chr(34) & "String" & Chr(34) & ">" & System.Security.SecurityElement.Escape(wSodrzina) & "</Data></Cell>", 4)
        End If
        Return True
    End Function


    ''' <summary>
    ''' Opens a row at level 3 after VoFileOpp has had the chance to flush the buffer. False means
    ''' that flush failed and the file is already closed.
    ''' </summary>
    Public Function DodajNovRed() As Boolean
        If (Not VoFileOpp()) Then
            Return False
        End If
        DdjLin("<Row>", 3)
        Return True
    End Function

    ''' <summary>
    ''' Same as DodajNovRed but fixes the row height: AutoFitHeight is set to 0 and ss:Height gets
    ''' wVisina as given.
    ''' </summary>
    Public Function DodajNovRed_Visina(ByVal wVisina As String) As Boolean
        If (Not VoFileOpp()) Then
            Return False
        End If

        DdjLin("<Row ss:AutoFitHeight=" & bNav & "0" & bNav & " ss:Height=" & bNav & wVisina & bNav & ">", 3)
        Return True
    End Function

    ''' <summary>
    ''' Closes the row opened by DodajNovRed or DodajNovRed_Visina; each opening call needs one of
    ''' these.
    ''' </summary>
    Public Sub ZatvoriTekRed()
        DdjLin("</Row>", 3)
    End Sub

    ''' <summary>
    ''' Opens a table with a default row height. Only wVisinaRedica is written into the markup.
    ''' </summary>
    Public Sub NovTable(ByVal wKolkuKoloni As String, ByVal wKolkuRedici As String, ByVal wVisinaRedica As String)
        DdjLin("<Table ss:DefaultRowHeight=" & bNav & wVisinaRedica & bNav & ">", 2)

    End Sub

    Public Sub ZatvoriTekTable()
        DdjLin("</Table>", 2)
    End Sub

    ''' <summary>
    ''' Writes a column of width wSirina with auto-fit off. wKojStil indexes the array from
    ''' DodajStilovi, so that call must come first and the index must be in range. A style with a
    ''' blank id gives a column without ss:StyleID.
    ''' </summary>
    Public Sub DodajKolona(ByVal wSirina As String, ByVal wKojStil As Integer)
        Dim vIdStyle As String

        vIdStyle = bacStyles(wKojStil).IdSubStyle

        If (vIdStyle = "") Then
            DdjLin("<Column ss:AutoFitWidth=" & bNav & "0" & bNav & " ss:Width=" & bNav & wSirina & bNav & "/>", 3)
        Else
            DdjLin("<Column ss:StyleID=" & bNav & vIdStyle & bNav & " ss:AutoFitWidth=" & bNav & "0" & bNav & " ss:Width=" & bNav & wSirina & bNav & "/>", 3)
        End If
    End Sub


    ''' <summary>
    ''' Returns only the text still in the buffer, which is everything since the last flush to the
    ''' file, not necessarily the whole document.
    ''' </summary>
    Public Function Rezultat() As String
        Return bTekStr.ToString
    End Function

    ''' <summary>
    ''' Creates the output file and passes the name actually used back through wImeFile, since that
    ''' name changes when the first create fails. Then it makes a fresh buffer and writes the XML
    ''' declaration, the Excel.Sheet processing instruction and the opening Workbook tag with its
    ''' namespaces. Returns False if the file could not be created.
    ''' </summary>
    Public Function PocniPostapka(ByRef wImeFile As String) As Boolean
        bImeFile = wImeFile
        If (Not KreirajFile()) Then
            Return False
        End If
        wImeFile = bImeFile
        bTekStr = New StringBuilder(bMaxLen - 1)

        DdjLin("<?xml version=" & Chr(34) & "1.0" & Chr(34) & "?>", 0)
        DdjLin("<?mso-application progid=" & Chr(34) & "Excel.Sheet" & Chr(34) & "?>", 0)
        ' The Workbook start tag spans five lines and its closing bracket comes after the last
        ' namespace. ZavrsiFormiranje writes the matching end tag.
        DdjLin("<Workbook xmlns=" & Chr(34) & "urn:schemas-microsoft-com:office:spreadsheet" & Chr(34), 0)
        DdjLin("xmlns:o=" & Chr(34) & "urn:schemas-microsoft-com:office:office" & Chr(34), 1)
        DdjLin("xmlns:x=" & Chr(34) & "urn:schemas-microsoft-com:office:excel" & Chr(34), 1)
        DdjLin("xmlns:ss=" & Chr(34) & "urn:schemas-microsoft-com:office:spreadsheet" & Chr(34), 1)
        DdjLin("xmlns:html=" & Chr(34) & "http://www.w3.org/TR/REC-html40" & Chr(34) & ">", 1)
        Return True
    End Function


    ''' <summary>
    ''' Only puts the end tag into the buffer; ZavrsiFile must follow to write it to the file and
    ''' close it.
    ''' </summary>
    Public Sub ZavrsiFormiranje()
        DdjLin("</Workbook>", 0)
    End Sub

    ''' <summary>
    ''' Writes wAvtor as both author fields, and the same current UTC timestamp as both the created
    ''' and the last-saved time.
    ''' </summary>
    Public Sub DocProperties(ByVal wAvtor As String)
        DdjLin("<DocumentProperties xmlns=" & Chr(34) & "urn:schemas-microsoft-com:office:office" & Chr(34) & ">", 1)

        DodajPoleSoTagLin("Author", wAvtor, 2)
        DodajPoleSoTagLin("LastAuthor", wAvtor, 2)


        Dim vDatum As DateTime
        Dim vDatumStr As String

        vDatum = DateTime.Now
        '* 2009-10-16T13:25:27Z
        vDatumStr = FormDatumVremeStr(vDatum)

        DodajPoleSoTagLin("Created", vDatumStr, 2)
        DodajPoleSoTagLin("LastSaved", vDatumStr, 2)

        DodajPoleSoTagLin("Version", "12.00", 2)


        DdjLin("</DocumentProperties>", 1)
    End Sub


    ''' <summary>
    ''' Writes fixed window size and position values and turns off structure and window protection.
    ''' </summary>
    Public Sub DefWorkbook()
        Dim vWindowHeight As String = "7230"
        Dim vWindowWidth As String = "19155"
        Dim vWindowTopX As String = "120"
        Dim vWindowTopY As String = "150"

        DdjLin("<ExcelWorkbook xmlns=" & Chr(34) & "urn:schemas-microsoft-com:office:excel" & Chr(34) & ">", 1)
        DodajPoleSoTagLin("WindowHeight", vWindowHeight, 2)
        DodajPoleSoTagLin("WindowWidth", vWindowWidth, 2)
        DodajPoleSoTagLin("WindowTopX", vWindowTopX, 2)
        DodajPoleSoTagLin("WindowTopY", vWindowTopY, 2)

        DodajPoleSoTagLin("ProtectStructure", "False", 2)
        DodajPoleSoTagLin("ProtectWindows", "False", 2)


        DdjLin("</ExcelWorkbook>", 1)
    End Sub

    ''' <summary>
    ''' Builds a single style with only font settings and hands it to DodajStilovi. The output then
    ''' has just the Default style, and later DodajKolona calls can only use index 0.
    ''' </summary>
    Public Sub DodajDefStil()
        Dim vacStyles(0) As OpenOffGen.StyleCell
        Dim vI As Integer

        vI = 0
        vacStyles(vI).IdSubStyle = ""
        vacStyles(vI).FontName = "Calibri"
        vacStyles(vI).CharSet = "204"
        vacStyles(vI).Family = "Swiss"
        vacStyles(vI).Size = "11"
        vacStyles(vI).Color = OpenOffGen.Boi.Def

        vacStyles(vI).InteriorColor = OpenOffGen.Boi.Def
        vacStyles(vI).InteriorPattern = ""

        vacStyles(vI).NumberFormat = ""

        DodajStilovi(vacStyles)
    End Sub


    ''' <summary>
    ''' Returns the id of the style at that position. If the lookup throws, for example because no
    ''' styles were set or the index is out of range, it returns an empty string.
    ''' </summary>
    Public Function IdStyleZaIndex(ByVal wIndexStyle As Integer) As String
        Try

            Return bacStyles(wIndexStyle).IdSubStyle
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Stores the array for later lookups and writes the Styles block: element 0 becomes the
    ''' Default style and each further element a style of its own. A Nothing array still writes an
    ''' empty Styles element but leaves bacStyles as Nothing.
    ''' </summary>
    Public Sub DodajStilovi(ByVal acStilovi() As StyleCell)

        bacStyles = acStilovi
        DdjLin("<Styles>", 1)

        Dim vI As Integer

        If (Not acStilovi Is Nothing) Then

            For vI = 0 To acStilovi.Length - 1
                If (vI = 0) Then
                    Dodaj_1_Default_Stil(acStilovi(vI))
                Else
                    Dodaj_1_Stil(acStilovi(vI), vI)
                End If
            Next

        End If

        DdjLin("</Styles>", 1)
    End Sub

    ''' <summary>
    ''' Passing index 0 to the helpers makes them write placeholders whenever the style leaves that
    ''' part unset: Alignment with bottom vertical alignment, and empty Borders, Interior and
    ''' NumberFormat.
    ''' </summary>
    Private Sub Dodaj_1_Default_Stil(ByVal wStil As StyleCell)
        DdjLin("<Style ss:ID=" & Chr(34) & "Default" & Chr(34) & " ss:Name=" & Chr(34) & "Normal" & Chr(34) & ">", 2)

        DodajAlign(wStil, 0, 3)
        DodajBorders(wStil, 0, 3)

        Dim vFonts As String

        vFonts = "Font ss:FontName=" & bNav & wStil.FontName & bNav & " x:CharSet=" & bNav & wStil.CharSet & bNav & " x:Family=" & bNav & wStil.Family & bNav & " ss:" & "Size=" & bNav & wStil.Size & bNav & " ss:" & "Color=" & bNav & MapColor(wStil.Color) & bNav


        DdjLin("<" & vFonts & "/>", 3)

        DodajInterior(wStil, 0, 3)
        DodajNumberFormat(wStil, 0, 3)

        ' Only the Default style gets the empty Protection element.
        DodajPrazenTagLin("Protection", 3)

        DdjLin("</Style>", 2)
    End Sub

    ''' <summary>
    ''' Lets VoFileOpp flush a large buffer first, and writes nothing if that flush fails. Unset
    ''' parts are left out entirely, because wKojPoRed is non-zero for every style after the first.
    ''' </summary>
    Private Sub Dodaj_1_Stil(ByVal wStil As StyleCell, ByVal wKojPoRed As Integer)
        If (Not VoFileOpp()) Then
            Return
        End If

        DdjLin("<Style ss:ID=" & bNav & wStil.IdSubStyle & bNav & ">", 2)

        DodajAlign(wStil, wKojPoRed, 3)
        DodajBorders(wStil, wKojPoRed, 3)


        Dim vFonts As String

        vFonts = "Font ss:FontName=" & bNav & wStil.FontName & bNav & " x:CharSet=" & bNav & wStil.CharSet & bNav & " x:Family=" & bNav & wStil.Family & bNav & " ss:" & "Size=" & bNav & wStil.Size & bNav & " ss:" & "Color=" & bNav & MapColor(wStil.Color) & bNav

        DdjLin("<" & vFonts & "/>", 3)

        DodajInterior(wStil, wKojPoRed, 3)
        DodajNumberFormat(wStil, wKojPoRed, 3)


        DdjLin("</Style>", 2)


    End Sub


    ''' <summary>
    ''' Adds a horizontal and/or vertical attribute for each value that is non-blank after trimming;
    ''' the attribute itself carries the field as stored. With both blank, only style 0 gets the
    ''' bottom placeholder, which is always at level 3.
    ''' </summary>
    Private Sub DodajAlign(ByVal wStil As StyleCell, ByVal wKojPoRed As Integer, ByVal wIdentLevel As Integer)
        If ((ObjVoStr(wStil.HorAlign).Trim <> "") OrElse (ObjVoStr(wStil.VertAlign).Trim <> "")) Then
            Dim vHor As String
            Dim vVert As String
            Dim vTag As String

            vHor = ""
            vVert = ""
            If (ObjVoStr(wStil.HorAlign).Trim <> "") Then
                vHor = ObjVoStr(wStil.HorAlign).Trim
            End If
            If (ObjVoStr(wStil.VertAlign).Trim <> "") Then
                vVert = ObjVoStr(wStil.VertAlign).Trim
            End If

            vTag = "<Alignment"

            If (vHor <> "") Then
                vTag = vTag & " ss:Horizontal=" & bNav & wStil.HorAlign & bNav
            End If
            If (vVert <> "") Then
                vTag = vTag & " ss:Vertical=" & bNav & wStil.VertAlign & bNav
            End If
            vTag = vTag & "/>"

            DdjLin(vTag, wIdentLevel)
        Else
            If (wKojPoRed = 0) Then
                DdjLin("<Alignment ss:Vertical=" & Chr(34) & "Bottom" & Chr(34) & "/>", 3)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes one continuous Border per non-blank trimmed weight, in the order Bottom, Left, Right,
    ''' Top. With every side blank, only style 0 gets an empty Borders element.
    ''' </summary>
    Private Sub DodajBorders(ByVal wStil As StyleCell, ByVal wKojPoRed As Integer, ByVal wIdentLevel As Integer)
        If ((ObjVoStr(wStil.TopDebel).Trim <> "") OrElse (ObjVoStr(wStil.BottomDebel).Trim <> "") OrElse (ObjVoStr(wStil.LeftDebel).Trim <> "") OrElse (ObjVoStr(wStil.RightDebel).Trim <> "")) Then
            Dim vTop, vBottom, vLeft, vRight As String

            vTop = ""
            vBottom = ""
            vLeft = ""
            vRight = ""


            If (ObjVoStr(wStil.TopDebel).Trim <> "") Then
                vTop = ObjVoStr(wStil.TopDebel).Trim
            End If
            If (ObjVoStr(wStil.BottomDebel).Trim <> "") Then
                vBottom = ObjVoStr(wStil.BottomDebel).Trim
            End If

            If (ObjVoStr(wStil.LeftDebel).Trim <> "") Then
                vLeft = ObjVoStr(wStil.LeftDebel).Trim
            End If
            If (ObjVoStr(wStil.RightDebel).Trim <> "") Then
                vRight = ObjVoStr(wStil.RightDebel).Trim
            End If

            DdjLin("<Borders>", wIdentLevel)


            If (vBottom <> "") Then
                DdjLin("<Border ss:Position=" & bNav & "Bottom" & bNav & " ss:LineStyle=" & bNav & "Continuous" & bNav & " ss:Weight=" & bNav & vBottom & bNav & "/>", wIdentLevel + 1)

            End If


            If (vLeft <> "") Then
                DdjLin("<Border ss:Position=" & bNav & "Left" & bNav & " ss:LineStyle=" & bNav & "Continuous" & bNav & " ss:Weight=" & bNav & vLeft & bNav & "/>", wIdentLevel + 1)

            End If


            If (vRight <> "") Then
                DdjLin("<Border ss:Position=" & bNav & "Right" & bNav & " ss:LineStyle=" & bNav & "Continuous" & bNav & " ss:Weight=" & bNav & vRight & bNav & "/>", wIdentLevel + 1)
            End If

            If (vTop <> "") Then
                DdjLin("<Border ss:Position=" & bNav & "Top" & bNav & " ss:LineStyle=" & bNav & "Continuous" & bNav & " ss:Weight=" & bNav & vTop & bNav & "/>", wIdentLevel + 1)

            End If

            DdjLin("</Borders>", wIdentLevel)
        Else
            If (wKojPoRed = 0) Then
                DodajPrazenTagLin("Borders", 3)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Adds a mapped color when the color is not Def, and a pattern when the pattern is not empty;
    ''' the pattern is compared without trimming. If neither applies, only style 0 gets an empty
    ''' Interior.
    ''' </summary>
    Private Sub DodajInterior(ByVal wStil As StyleCell, ByVal wKojPoRed As Integer, ByVal wIdentLevel As Integer)
        If ((wStil.InteriorColor <> OpenOffGen.Boi.Def) OrElse (wStil.InteriorPattern <> "")) Then
            Dim vTag As String
            vTag = "<Interior"
            If (wStil.InteriorColor <> OpenOffGen.Boi.Def) Then
                vTag = vTag & " ss:Color=" & bNav & MapColor(wStil.InteriorColor) & bNav
            End If

            If (wStil.InteriorPattern <> "") Then
                vTag = vTag & " ss:Pattern=" & bNav & wStil.InteriorPattern & bNav
            End If

            vTag = vTag & "/>"

            DdjLin(vTag, wIdentLevel)
        Else
            If (wKojPoRed = 0) Then
                DodajPrazenTagLin("Interior", 3)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Writes the format verbatim when it is non-blank after trimming. Otherwise only style 0 gets
    ''' an empty NumberFormat.
    ''' </summary>
    Private Sub DodajNumberFormat(ByVal wStil As StyleCell, ByVal wKojPoRed As Integer, ByVal wIdentLevel As Integer)
        If (ObjVoStr(wStil.NumberFormat).Trim <> "") Then
            DdjLin("<NumberFormat ss:Format=" & bNav & wStil.NumberFormat & bNav & "/>", wIdentLevel)
        Else
            If (wKojPoRed = 0) Then
                DodajPrazenTagLin("NumberFormat", wIdentLevel)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Opens a worksheet at level 1 with an XML-escaped name; ZatvoriTekSheet closes it.
    ''' </summary>
    Public Sub NovTekSheet(ByVal wImeSheet As String)
        DdjLin("<Worksheet ss:Name=" & bNav & System.Security.SecurityElement.Escape(wImeSheet) & bNav & ">", 1)
    End Sub

    Public Sub ZatvoriTekSheet()
        DdjLin("</Worksheet>", 1)
    End Sub


    ''' <summary>
    ''' The Selected, protection, page and pane helpers write at level 3 and belong between this
    ''' call and ZatvoriTekWorkSheetOpcii.
    ''' </summary>
    Public Sub NovWorkSheetOpcii()
        DdjLin("<WorksheetOptions xmlns=" & Chr(34) & "urn:schemas-microsoft-com:office:excel" & Chr(34) & ">", 2)
    End Sub
    Public Sub ZatvoriTekWorkSheetOpcii()
        DdjLin("</WorksheetOptions>", 2)
    End Sub


    Public Sub DodajDefSelected()
        DodajPrazenTagLin("Selected", 3)

    End Sub

    Public Sub DodajDefProtectObject()
        DodajPoleSoTagLin("ProtectObjects", "False", 3)
    End Sub

    Public Sub DodajDefProtectScenarios()
        DodajPoleSoTagLin("ProtectScenarios", "False", 3)
    End Sub


    Public Sub PageSetupDef()
        Dim xHeader As String = "0.3"
        Dim xFooter As String = "0.3"
        Dim xBottom As String = "0.75"
        Dim xLeft As String = "0.7"
        Dim xRight As String = "0.7"
        Dim xTop As String = "0.75"
        PageSetup(xHeader, xFooter, xBottom, xLeft, xRight, xTop)
    End Sub
    ''' <summary>
    ''' Margin strings go straight into attributes without conversion, so a value such as 0,7 would
    ''' be written with its comma.
    ''' </summary>
    Public Sub PageSetup(ByVal xHeader As String, ByVal xFooter As String, ByVal xBottom As String, ByVal xLeft As String, ByVal xRight As String, ByVal xTop As String)
        DdjLin("<PageSetup>", 3)
        DdjLin("<Header x:Margin=" & bNav & xHeader & bNav & "/>", 4)
        DdjLin("<Footer x:Margin=" & bNav & xFooter & bNav & "/>", 4)


        DdjLin("<PageMargins x:Bottom=" & bNav & xBottom & bNav & " x:Left=" & bNav & xLeft & bNav & " x:Right=" & bNav & xRight & bNav & " x:Top=" & bNav & xTop & bNav & "/>", 4)

        DdjLin("</PageSetup>", 3)
    End Sub

    ''' <summary>
    ''' Writes a pane with a fixed number and active row and column 0 through PaneSetup.
    ''' </summary>
    Public Sub PaneSetupDef()
        Dim wNumber As String = "3"
        Dim wActiveRow As String = "0"
        Dim wActiveCol As String = "0"
        PaneSetup(wNumber, wActiveRow, wActiveCol)
    End Sub

    Public Sub PaneSetup(ByVal wNumber As String, ByVal wActiveRow As String, ByVal wActiveCol As String)
        DdjLin("<Panes>", 3)
        DdjLin("<Pane>", 4)


        DodajPoleSoTagLin("Number", wNumber, 5)
        DodajPoleSoTagLin("ActiveRow", wActiveRow, 5)
        DodajPoleSoTagLin("ActiveCol", wActiveCol, 5)

        DdjLin("</Pane>", 4)
        DdjLin("</Panes>", 3)
    End Sub


    ''' <summary>
    ''' Appends one indented line holding wPole between an opening and a closing wTag. wPole is not
    ''' escaped, so it must not contain markup characters. For example, Author, X and level 2 give 8
    ''' spaces, then &lt;Author&gt;X&lt;/Author&gt; and CRLF.
    ''' </summary>
    Public Sub DodajPoleSoTagLin(ByVal wTag As String, ByVal wPole As String, ByVal wIdentLevel As Integer)
        Dim vZ2 As String

        vZ2 = "".PadRight(wIdentLevel * bIdentUnit)
        bTekStr.Append(vZ2)

        bTekStr.Append("<")
        bTekStr.Append(wTag)
        bTekStr.Append(">")
        bTekStr.Append(wPole)
        bTekStr.Append("</")
        bTekStr.Append(wTag)
        bTekStr.Append(">")
        bTekStr.Append(bCrLf)

    End Sub

    ''' <summary>
    ''' Appends an indented self-closing element; wTag Selected at level 3 gives 12 spaces followed
    ''' by &lt;Selected/&gt;.
    ''' </summary>
    Public Sub DodajPrazenTagLin(ByVal wTag As String, ByVal wIdentLevel As Integer)
        Dim vZ2 As String

        vZ2 = "".PadRight(wIdentLevel * bIdentUnit)
        bTekStr.Append(vZ2)

        bTekStr.Append("<")
        bTekStr.Append(wTag)
        bTekStr.Append("/>")
        bTekStr.Append(bCrLf)

    End Sub

    ''' <summary>
    ''' Same as DdjLin but without a line break after the text.
    ''' </summary>
    Private Sub Ddj(ByVal wTekst As String, ByVal wIdentLevel As Integer)
        Dim vZ2 As String

        vZ2 = "".PadRight(wIdentLevel * bIdentUnit)
        bTekStr.Append(vZ2)
        bTekStr.Append(wTekst)
    End Sub

    ''' <summary>
    ''' Core line writer: wIdentLevel times four spaces, then the text, then CRLF. It never checks
    ''' the buffer size; only VoFileOpp does.
    ''' </summary>
    Private Sub DdjLin(ByVal wTekst As String, ByVal wIdentLevel As Integer)
        Dim vZ2 As String

        vZ2 = "".PadRight(wIdentLevel * bIdentUnit)
        bTekStr.Append(vZ2)
        bTekStr.Append(wTekst)
        bTekStr.Append(bCrLf)
    End Sub

    ''' <summary>
    ''' Once the buffer holds more than bKriticLen characters, writes all of it through the
    ''' StreamWriter. If writing fails, it closes the file and returns False, and the buffer is
    ''' kept.
    ''' </summary>
    Private Function VoFileOpp() As Boolean
        Dim vPrevLen As Integer

        vPrevLen = bTekStr.Length
        If (vPrevLen > bKriticLen) Then

            If (Not ZapisiVoFile()) Then
                Me.IscistiResursi()
                Return False
            End If

            ' Removes exactly the characters just written, so the next flush does not repeat them.
            bTekStr.Remove(0, vPrevLen)

        End If
        Return True
    End Function


    ''' <summary>
    ''' Creates or truncates the file and its writer. If that throws, ".xml" in the name is replaced
    ''' by a suffix: an underscore, the unpadded day, month and year, another underscore, the
    ''' unpadded hour, minute and second, then .xml. Creation is then tried once more, and a name
    ''' without .xml is retried unchanged. A second failure closes what exists, shows the message
    ''' and returns False.
    ''' </summary>
    Private Function KreirajFile() As Boolean
        Try
            Dim vUspeh As Boolean
            vUspeh = False
            Try
                bfile_stream = New System.IO.FileStream(bImeFile, FileMode.Create)
                bstream_writer = New System.IO.StreamWriter(bfile_stream)
                vUspeh = True


            Catch ex As Exception
                Dim vDat1 As DateTime
                Dim vTajmStr As String

                vDat1 = DateTime.Now
                vTajmStr = "_"
                vTajmStr = vTajmStr & vDat1.Day.ToString & vDat1.Month.ToString & vDat1.Year.ToString & "_"
                vTajmStr = vTajmStr & vDat1.Hour.ToString & vDat1.Minute.ToString & vDat1.Second.ToString

                vTajmStr = vTajmStr & ".xml"

                bImeFile = bImeFile.Replace(".xml", vTajmStr)
                vUspeh = False

            End Try

            If (Not vUspeh) Then ' Dr.ex. vMkdDoobroj.opf e otvoreno vo Excel, pa File.Create ne useva
                bfile_stream = New System.IO.FileStream(bImeFile, FileMode.Create)
                bstream_writer = New System.IO.StreamWriter(bfile_stream)
            End If


        Catch ex As Exception
            Call IscistiResursi()
            MsgBox(ex.Message)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Writes the whole current buffer but does not clear it; callers decide when to do that. Shows
    ''' the error and returns False on failure.
    ''' </summary>
    Private Function ZapisiVoFile() As Boolean
        Try
            bstream_writer.Write(bTekStr.ToString)
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Last step: writes whatever is still buffered, then flushes and closes the writer and stream.
    ''' Returns False, with the file closed, if writing fails.
    ''' </summary>
    Public Function ZavrsiFile() As Boolean
        Try
            If (Not ZapisiVoFile()) Then
                Call IscistiResursi()
                Return False
            End If
            Call IscistiResursi()
        Catch ex As Exception
            Call IscistiResursi()
            MsgBox(ex.Message)
            Return False
        End Try
        Return True

    End Function

    ''' <summary>
    ''' Flushes and closes the writer, closes the stream and drops both references. Any exception,
    ''' such as one from a writer that was never created, is caught so that error paths can still
    ''' return their result.
    ''' </summary>
    Private Sub IscistiResursi()
        Try
            bstream_writer.Flush()
            bstream_writer.Close()
            bstream_writer = Nothing
            bfile_stream.Close()
            bfile_stream = Nothing
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Converts to UTC and formats the result as year-month-day, a T, hours:minutes:seconds and a
    ''' trailing Z.
    ''' </summary>
    Private Shared Function FormDatumVremeStr(ByVal wDatumVreme As DateTime) As String

        Dim vDatumStr As String

        vDatumStr = wDatumVreme.ToUniversalTime().ToString("yyyy-MM-ddTHH:mm:ssZ")

        '----------
        ' ZA PROVERKA:
        '----------
        ' 2009-10-16T13:25:27Z
        ' 2009-10-16T15:18:33Z

        Return vDatumStr
    End Function


    ''' <summary>
    ''' Returns a hex color for eight members; every other member, Def included, falls through to
    ''' #000000.
    ''' </summary>
    Public Shared Function MapColor(ByVal wBoja As OpenOffGen.Boi) As String
        If (wBoja = OpenOffGen.Boi.Pink) Then
            Return ("#FF0000")
        ElseIf (wBoja = OpenOffGen.Boi.Green) Then
            Return ("#9BBB59")
        ElseIf (wBoja = OpenOffGen.Boi.LBlue) Then
            Return ("#99CCFF")
        ElseIf (wBoja = OpenOffGen.Boi.LPink) Then
            Return ("#FF99CC")
        ElseIf (wBoja = OpenOffGen.Boi.LGreen) Then
            Return ("#CCFFCC")
        ElseIf (wBoja = OpenOffGen.Boi.LCoral) Then
            Return ("#CC99FF")
        ElseIf (wBoja = OpenOffGen.Boi.GrayNaslov) Then
            Return ("#D8D8D8")
        ElseIf (wBoja = OpenOffGen.Boi.GrayLight) Then
            Return ("#BFBFBF")
        End If
        Return ("#000000")
    End Function


    ''' <summary>
    ''' Checks run from top to bottom, so the first equal code decides the result, and any unlisted
    ''' code gives Def.
    ''' </summary>
    Public Shared Function MapBoiExcelVoOO(ByVal iBojaExcel As Integer) As OpenOffGen.Boi
        If (iBojaExcel = 43) Then Return OpenOffGen.Boi.Green
        If (iBojaExcel = 35) Then Return OpenOffGen.Boi.LGreen
        If (iBojaExcel = 6) Then Return OpenOffGen.Boi.Yellow
        If (iBojaExcel = 36) Then Return OpenOffGen.Boi.LYellow
        If (iBojaExcel = 7) Then Return OpenOffGen.Boi.Pink
        If (iBojaExcel = 38) Then Return OpenOffGen.Boi.LPink
        If (iBojaExcel = 10) Then Return OpenOffGen.Boi.GYellow
        If (iBojaExcel = 22) Then Return OpenOffGen.Boi.Coral
        If (iBojaExcel = 39) Then Return OpenOffGen.Boi.LCoral
        If (iBojaExcel = 8) Then Return OpenOffGen.Boi.Cyan
        If (iBojaExcel = 34) Then Return OpenOffGen.Boi.LCyan
        If (iBojaExcel = 45) Then Return OpenOffGen.Boi.Salmon
        If (iBojaExcel = 22) Then Return OpenOffGen.Boi.LSalmon
        If (iBojaExcel = 44) Then Return OpenOffGen.Boi.GoldenRod
        If (iBojaExcel = 40) Then Return OpenOffGen.Boi.LGoldenRod
        If (iBojaExcel = 41) Then Return OpenOffGen.Boi.Blue
        If (iBojaExcel = 37) Then Return OpenOffGen.Boi.LBlue
        If (iBojaExcel = 16) Then Return OpenOffGen.Boi.SlateGray
        If (iBojaExcel = 48) Then Return OpenOffGen.Boi.LSlateGray

        Return OpenOffGen.Boi.Def

    End Function

    ''' <summary>
    ''' Strips the current culture's group separator, then replaces its decimal separator with a
    ''' period. Order matters: with group "." and decimal ",", "1.234,50" becomes "1234,50" and then
    ''' "1234.50", while replacing first would give "123450". With group "," and decimal ".",
    ''' "1,234.50" becomes "1234.50".
    ''' </summary>
    Private Function VoUS(ByVal wOldStr As String) As String
        Return wOldStr.Replace(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator, "").Replace(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator, ".")
    End Function
End Class
