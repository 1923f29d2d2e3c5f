' Turns the first table of a DataSet into a sales report sheet: a template workbook is opened,
' header labels are written, and adjacent rows sharing Sifra_KHier2 (and within them Sifra_KHier3)
' become item rows, Sifra_KHier3 subtotal rows, Sifra_KHier2 group rows and one grand total. The
' workbook is then saved under another name and opened. ExportToExcel sets the fields the Prik*
' helpers read (sheet, table, month indexes, font, name choice), so the helpers work only inside
' its run. Two identical walks advance the same row counter: the first records where subtotals and
' the grand total will land, so the second can write formulas pointing forward to them.
Option Strict Off

Public Class STTExcel

    ''' <summary>
    ''' Set in ExportToExcel and used by every Prik* helper; workbook and application are released
    ''' before the saved report is opened.
    ''' </summary>
    Private excelApplication As Excel.Application
    Private excelWorkbook As Excel.Workbook
    Private excelSheet As Excel.Worksheet
    Private SourceDS As DataSet
    ''' <summary>
    ''' First table of the DataSet, read by row index; only adjacent rows with equal codes fall into
    ''' one run, because each row is compared with the row where the current run began.
    ''' </summary>
    Private tblSTT As DataTable
    Private meseci As String()
    Private Year As Int32
    ''' <summary>
    ''' Month may be moved back by one in ExportToExcel and then drives the three-month average and
    ''' the previous-month ratios, while mesec keeps the requested month for the Sales To Trade
    ''' column.
    ''' </summary>
    Private Month As Int32
    Private Day As Int32
    Private wData As Date
    Private mesec As Int32
    Private STTCat As String()
    ''' <summary>
    ''' Font applied to every name cell; the standard name columns get the font from TekProm, the
    ''' Alt_* columns get Arial.
    ''' </summary>
    Private ImeFont As String
    ''' <summary>
    ''' Da selects the Alt_Ime, Alt_ImeKHier2 and Alt_ImeKHier3 columns instead of ImeArt,
    ''' Ime_KHier2 and Ime_KHier3.
    ''' </summary>
    Private bAltIme As DaNe

    ''' <summary>
    ''' RabDen goes to AO7 as total working days and PomRabDen to AO6 as days passed; sPrik only
    ''' chooses the unit text shown in the headers.
    ''' </summary>
    Public Sub ExportToExcel(ByVal DS As DataSet, ByVal Datum As DateTime, ByVal sPrik As String, ByVal AltIme As DaNe, ByVal RabDen As Int32, ByVal PomRabDen As Int32)
        bAltIme = AltIme
        If AltIme = DaNe.Ne Then
            ImeFont = TekProm.fontTekLatYU
        Else
            ImeFont = "Arial"
        End If
        ' An empty table gets one row with 0 in its first column, so Rows(0), which both walks use
        ' as the first comparison row, exists; that row is then written as an ordinary item.
        If DS.Tables(0).Rows.Count = 0 Then
            DS.Tables(0).Rows.Add(0)
        End If
        ReDim STTCat(20)
        SourceDS = DS
        tblSTT = SourceDS.Tables(0)
        wData = Datum
        Year = Konv.ObjVoInt(Datum.Year)
        Month = Konv.ObjVoInt(Datum.Month)
        Day = Konv.ObjVoInt(Datum.Day)
        Dim bUsaF As Boolean = False
        Dim stUsaF As String
        ' Unless excel_kako_us is "N", the thread runs under en-US while Excel is driven. The
        ' previous culture is restored at the end, also when a step fails, and only if it was
        ' changed here.
        If TekParam.ZemiStr("excel_kako_us") <> "N" Then
            stUsaF = Konv.ObjVoStr(System.Threading.Thread.CurrentThread.CurrentCulture)
            If System.Threading.Thread.CurrentThread.CurrentCulture.LCID <> (New System.Globalization.CultureInfo("en-US")).LCID Then
                System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
                bUsaF = True
            End If
        End If
        Try
        Dim meseci1(44) As String
        Dim Zbir1 As String
        Dim PrevGodina As Int32
        Dim TekMesec, i As Int32
        i = 0
        ' End date for the previous-year cumulative label, built as "31.12." plus the year before
        ' Datum; after that label is used it is replaced by Datum's day, month and year for the
        ' current-year cumulative label.
        Zbir1 = 31 & "." & 12 & "." & Datum.Year - 1
        PrevGodina = Year - 1

        Dim sEd As String
        ' Any value other than K, P, V or L falls through to Kg.
        If sPrik = "K" Then
            sEd = "Pcs"
        ElseIf sPrik = "P" Then
            sEd = "Cart"
        ElseIf sPrik = "V" Then
            sEd = "Den"
        ElseIf sPrik = "L" Then
            sEd = "L"
        Else
            sEd = "Kg"
        End If

        ' Trace: TekMesec 12 to 23 get "1/<Y-1> (unit)" to "12/<Y-1> (unit)", 24 gets the
        ' previous-year cumulative label, 25 to 36 get months 1 to 12 of Datum's year, and 37 gets
        ' the cumulative label up to Datum.
        TekMesec = 12
        Do
            If i < 12 Then
                i += 1
                meseci1(TekMesec) = i & "/" & PrevGodina & " (" & sEd & ")"
            Else
                meseci1(TekMesec) = "01.01-" & Zbir1 & " Cumulative (" & sEd & ")"
                Zbir1 = Datum.Day & "." & Datum.Month & "." & Datum.Year
                PrevGodina = Year
                i = 0
            End If
            TekMesec += 1
        Loop While TekMesec <= 37

        ' The report is built on the fixed template C:\IB\temp.xls; its first sheet must already
        ' hold the formulas in X7 and AK7 that are copied down later.
        excelApplication = New Excel.ApplicationClass
        excelWorkbook = excelApplication.Workbooks.Open("C:\IB\temp.xls")
        excelSheet = excelWorkbook.Sheets(1)


        ' Row 8, columns L to AK: X (24) and AK (37) hold the cumulative labels, the other columns
        ' hold month labels.
        For TekMesec = 12 To 37
            excelSheet.Cells(8, TekMesec).Value2 = meseci1(TekMesec)
        Next
        excelSheet.Cells(8, 40).Value2 = "Inventory  (" & sEd & ")"
        excelSheet.Range("AM8").Value = "LAST 3 MONTHS' AVG (" & sEd & ")"
        excelSheet.Range("AQ8").Value = "Sales To Trade   (" & sEd & ")"

        mesec = Month
        ' Only the month number is compared with today, so when the requested month is the running
        ' one the averages and ratios end at the month before it; January then gives 0, which
        ' still indexes meseci correctly.
        If Month = Konv.ObjVoInt(Date.Now.Month) Then
            Month -= 1
        End If

        ' Month number to column letter: indexes 1 to 12 are L to W (previous year), 13 to 24 are
        ' Y to AJ (current year), so X, the cumulative column, is skipped. Example: Month 1 gives
        ' meseci(11) = V, meseci(12) = W, meseci(13) = Y.
        meseci = New String() {"", "L", "M", "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "Y", "Z", "AA", "AB", "AC", "AD", "AE", "AF", "AG", "AH", "AI", "AJ"}

        ' rb is the 0-based report row, written at sheet row rb + 9 directly under the header row;
        ' StRb is the first row after the latest subtotal or group row.
        Dim rb, StRb, GSum As Int32
        rb = 0
        StRb = 0
        GSum = 0
        ' Capacity of Sume.RedKatSum; it is raised by 20 whenever the index reaches StRaz - 1.
        Dim StRaz As Int32 = 3

        Dim KSuma, GrandSum, Sume As ZbirniPodatoci
        ' The arrays must exist before NulirajZbirniPodatoci reads their length. Indexes 1 to 24
        ' hold month sums and 25 holds the Buduc value.
        ReDim KSuma.Prodazba(26)
        ReDim GrandSum.Prodazba(26)
        ReDim Sume.RedKatSum(StRaz)

        Dim IndKat As Int32 = 0
        Dim BrojKat1 As Int32 = 0
        Dim BrojKat2 As Int32 = 0
        ' stP is the table row being examined; it is stepped separately from i so one row can be
        ' examined more than once.
        Dim stP As Int32 = -1

        NulirajZbirniPodatoci(KSuma)
        NulirajZbirniPodatoci(GrandSum)

        ' First walk: writes nothing and only advances rb exactly as the second walk will. The two
        ' iterations past the last row exist only to emit the final group row and the final
        ' subtotal.
        For i = 0 To (tblSTT.Rows.Count + 1)
            ' stP stops at the last row, so the extra iterations re-examine it.
            If stP < (tblSTT.Rows.Count - 1) Then stP += 1

            ' BrojKat1 is the row where the current Sifra_KHier2 run began; BrojKat2 plays the
            ' same role for Sifra_KHier3.
            If Konv.ObjVoStr(tblSTT.Rows(stP).Item("Sifra_KHier2")) = Konv.ObjVoStr(tblSTT.Rows(BrojKat1).Item("Sifra_KHier2")) Then
                ' stP = i holds on ordinary steps. At i = Count, stP is i - 1, so neither test
                ' holds and the final group row is emitted. At i = Count + 1, stP is i - 2 and the
                ' inner test fails on stP = i, so the final subtotal is emitted.
                If stP = i OrElse stP = i - 2 Then  ' ne e posledna kategorija 
                    If Konv.ObjVoStr(tblSTT.Rows(stP).Item("Sifra_KHier3")) = Konv.ObjVoStr(tblSTT.Rows(BrojKat2).Item("Sifra_KHier3")) And stP = i Then
                        rb += 1
                        GoTo EndLoopi
                    Else
                        ' Records the row where the second walk will write this subtotal, so group
                        ' rows can point forward to it.
                        Sume.RedKatSum(IndKat) = rb
                        If IndKat = StRaz - 1 Then ' zgolemi go nizot za sumi 
                            StRaz += 20
                            ReDim Preserve Sume.RedKatSum(StRaz)
                        End If
                        IndKat += 1
                        BrojKat2 = stP
                        rb += 1
                        StRb = rb
                        ' Stepping both stP and i back makes the next iteration re-examine the row
                        ' that broke the run, now against the new start row. Trace: group change
                        ' at row 3 gives the group row, then the subtotal, then row 3 as an item.
                        If stP = i Then
                            stP -= 1
                            i -= 1
                        End If
                        GoTo EndLoopi

                    End If
                End If
            End If
            BrojKat1 = stP
            rb += 1
            StRb = rb
            If stP = i Then
                stP -= 1
                i -= 1
            End If
EndLoopi:
        Next i

        ' GSum ends as the grand total row; the second walk reaches the same rb before calling
        ' PrikGrandSuma.
        rb += 1
        GSum = rb
        rb += 1

        rb = 0
        StRb = 0
        Dim rbg As Int32 = 0
        BrojKat1 = 0
        BrojKat2 = 0
        stP = -1

        NulirajZbirniPodatoci(KSuma)
        NulirajZbirniPodatoci(GrandSum)
        IndKat = 0

        ' Working days passed and total fill AO6 and AO7, the cells every AS formula divides.
        excelSheet.Range("AN6").Value = "WORKING DAYS PASSED :"
        excelSheet.Range("AN7").Value = "TOTAL WORKING DAYS :"
        excelSheet.Range("AO7").Value = RabDen
        excelSheet.Range("AO6").Value = PomRabDen


        ' Second walk: follows the same branches as the first, so rb, IndKat and the row numbers
        ' in Sume.RedKatSum stay in step.
        For i = 0 To (tblSTT.Rows.Count + 1)
            If stP < (tblSTT.Rows.Count - 1) Then stP += 1

            If Konv.ObjVoStr(tblSTT.Rows(stP).Item("Sifra_KHier2")) = Konv.ObjVoStr(tblSTT.Rows(BrojKat1).Item("Sifra_KHier2")) Then
                If stP = i OrElse stP = i - 2 Then  ' ne e posledna kategorija
                    If Konv.ObjVoStr(tblSTT.Rows(stP).Item("Sifra_KHier3")) = Konv.ObjVoStr(tblSTT.Rows(BrojKat2).Item("Sifra_KHier3")) And stP = i Then
                        ' Prikazi artikal...
                        PrikArtikli(stP, rb, KSuma)
                        ' Each item's values were added into KSuma by PrikArtikli.
                        rb += 1
                        GoTo EndLoop
                    Else                    ' nova kategorija 3
                        ' prikazi go zbirot vo kategorija tro za posledniot artikal 
                        PrikKategorija(BrojKat2, rb, KSuma, GSum)
                        ' prikazi go grandzbirot vo kategorija 3
                        DodajGrandSuma(KSuma, GrandSum)
                        ' KSuma is added into GrandSum before being zeroed, so the grand total is
                        ' the sum of all subtotals.
                        NulirajZbirniPodatoci(KSuma)
                        IndKat += 1
                        BrojKat2 = stP
                        rb += 1
                        StRb = rb
                        If stP = i Then
                            stP -= 1
                            i -= 1
                        End If
                        GoTo EndLoop

                    End If

                End If

            End If
            ' nova kategorija 2
            PrikGrupa(BrojKat1, rb, StRb, Sume.RedKatSum(IndKat))
            ' IndKat counts the subtotals already written, so Sume.RedKatSum(IndKat) is the row of
            ' the next subtotal.
            BrojKat1 = stP
            rb += 1
            StRb = rb
            If stP = i Then
                stP -= 1
                i -= 1
            End If
EndLoop:
        Next i
        ' Same step as before GSum in the first walk, so the grand total lands on row GSum.
        rb += 1
        'prikazi go grandzbirot
        PrikGrandSuma(rb, GrandSum)
        rb += 1

        ' Any previous report file is removed before the workbook is saved under that name.
        If System.IO.File.Exists("C:\IB\rptTemp.xls") Then System.IO.File.Delete("C:\IB\rptTemp.xls")
        ' Closing with SaveChanges True and a file name writes the filled sheet to rptTemp.xls;
        ' the template file itself is left unchanged.
        excelWorkbook.Close(True, "C:\IB\rptTemp.xls", Nothing)
        If System.Runtime.InteropServices.Marshal.IsComObject(excelWorkbook) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(excelWorkbook)
        If System.Runtime.InteropServices.Marshal.IsComObject(excelApplication) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(excelApplication)
        excelWorkbook = Nothing
        excelApplication = Nothing

        ' Opens the saved file through the program the system associates with .xls.
        Dim proc As System.Diagnostics.Process
        proc = New System.Diagnostics.Process
        proc.StartInfo.FileName = "C:\IB\rptTemp.xls"
        proc.Start()
        Finally
        ' The culture is restored only when it was switched above; stUsaF then holds the previous
        ' culture's name.
        If bUsaF Then
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo(stUsaF)
        End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes one item at sheet row rex + 9 and adds its month values, Buduc value and stock into
    ''' KatSuma, which PrikKategorija later prints and DodajGrandSuma carries into the grand total.
    ''' </summary>
    Private Sub PrikArtikli(ByVal RedBr As Int32, ByVal rex As Int32, ByRef KatSuma As ZbirniPodatoci)
        Dim StRow As DataRow = tblSTT.Rows(RedBr)
        Dim Buduc As Decimal
        Dim GrandSumaPoRed, Zaliha, ZalihaNadz As Int32
        Dim i As Int32

        excelSheet.Cells(rex + 9, 5).value = Konv.ObjVoStr(StRow.Item("Sifra_KHier2"))
        excelSheet.Cells(rex + 9, 6).value = Konv.ObjVoStr(StRow.Item("Sifra_KHier"))
        excelSheet.Cells(rex + 9, 7).value = Konv.ObjVoStr(StRow.Item("Sifra_Art"))
        If bAltIme = DaNe.Da Then
            excelSheet.Cells(rex + 9, 8).value = Konv.ObjVoStr(StRow.Item("Alt_Ime"))
        Else
            excelSheet.Cells(rex + 9, 8).value = Konv.ObjVoStr(StRow.Item("ImeArt"))
        End If
        excelSheet.Range("H" & (rex + 9)).Font.Name = ImeFont
        excelSheet.Cells(rex + 9, 9).value = Konv.ObjVoStr(StRow.Item("Tezina"))
        excelSheet.Cells(rex + 9, 10).value = Konv.ObjVoStr(StRow.Item("ImaKomerc"))
        excelSheet.Cells(rex + 9, 11).value = Konv.ObjVoStr(StRow.Item("ImaPaleta"))

        ' Buduc is Zalihakol divided by ImaKomerc and then by ImaPaleta, taken as an integer; for
        ' example 1200 / 12 / 10 gives 10. Either divisor being 0 gives 0.
        If Konv.ObjVoInt(StRow.Item("ImaKomerc")) <> 0 AndAlso Konv.ObjVoInt(StRow.Item("ImaPaleta")) <> 0 Then
            Buduc = Konv.ObjVoInt(Konv.ObjVoDec(StRow.Item("Zalihakol")) / Konv.ObjVoInt(StRow.Item("ImaKomerc")) / Konv.ObjVoDec(StRow.Item("ImaPaleta")))
        Else
            Buduc = "0"
        End If

        ' A1 to A12 go to L to W and B1 to B12 to Y to AJ, leaving X for the cumulative formula.
        For i = 1 To 12
            GrandSumaPoRed = Konv.ObjVoInt(StRow.Item("A" & Konv.ObjVoStr(i)))
            excelSheet.Cells(rex + 9, 12 + (i - 1)).value = GrandSumaPoRed
            KatSuma.Prodazba(i) += GrandSumaPoRed
        Next

        For i = 13 To 24
            GrandSumaPoRed = Konv.ObjVoInt(StRow.Item("B" & Konv.ObjVoStr(i - 12)))
            excelSheet.Cells(rex + 9, 25 + (i - 13)).value = GrandSumaPoRed
            KatSuma.Prodazba(i) += GrandSumaPoRed
        Next
        ' ubuduc 
        GrandSumaPoRed = Konv.ObjVoInt(Buduc)
        excelSheet.Cells(rex + 9, 51).value = Buduc
        KatSuma.Prodazba(i) += GrandSumaPoRed

        ZalihaNadz = Konv.ObjVoInt(StRow.Item("ZalihaNadz"))
        Zaliha = Konv.ObjVoInt(StRow.Item("Zaliha"))
        excelSheet.Cells(rex + 9, 40).value = Zaliha
        excelSheet.Cells(rex + 9, 41).value = ZalihaNadz
        KatSuma.Zaliha += Zaliha
        KatSuma.ZalihaNadz += ZalihaNadz

        ' X7's formula is copied into X9 down to this row; PrikGrandSuma copies it again over the
        ' whole block.
        excelSheet.Range("X9:X" & rex + 9).Formula = excelSheet.Range("X7").Formula

        ' Average of the three months ending at Month; for Month 3 and rex 1 this is
        ' AVERAGE(Y10,Z10,AA10).
        excelSheet.Range("AM" & (rex + 9)).Formula = "=AVERAGE(" & meseci(10 + Month) & (rex + 9) & "," & meseci(11 + Month) & (rex + 9) & "," & meseci(12 + Month) & (rex + 9) & ")"
        ' Stock (AN) relative to the three-month average (AM), scaled by 30.
        excelSheet.Range("AP" & (rex + 9)).Formula = "=IF(ISERROR(31*AN" & (rex + 9) & "/AM" & (rex + 9) & "),0,(30*AN" & (rex + 9) & "/AM" & (rex + 9) & "))"
        ' Sales To Trade is the current-year column of the requested month mesec, not of Month.
        excelSheet.Range("AQ" & (rex + 9)).Formula = "=" & meseci(12 + mesec) & (rex + 9)
        ' AS is the share of working days passed (AO6/AO7); AT divides the requested month's sales
        ' by it.
        excelSheet.Range("AS" & (rex + 9)).Formula = "=AO6/AO7"

        excelSheet.Range("AT" & (rex + 9)).Formula = "=IF(ISERROR(AQ" & (rex + 9) & "/AS" & (rex + 9) & "),0,(AQ" & (rex + 9) & "/AS" & (rex + 9) & "))"
        ' Each ratio falls back to 0 when Excel reports an error such as division by zero.
        excelSheet.Range("AU" & (rex + 9)).Formula = "=IF(ISERROR(AT" & (rex + 9) & "/AM" & (rex + 9) & "),0,(AT" & (rex + 9) & "/AM" & (rex + 9) & "))"
        excelSheet.Range("AV" & (rex + 9)).Formula = "=IF(ISERROR(AT" & (rex + 9) & "/" & meseci(12 + Month) & (rex + 9) & "),0,(AT" & (rex + 9) & "/" & meseci(12 + Month) & (rex + 9) & "))"
        excelSheet.Range("AW" & (rex + 9)).Formula = "=IF(ISERROR(AQ" & (rex + 9) & "/AM" & (rex + 9) & "),0,(AQ" & (rex + 9) & "/AM" & (rex + 9) & "))"
        excelSheet.Range("AX" & (rex + 9)).Formula = "=IF(ISERROR(AQ" & (rex + 9) & "/" & meseci(12 + Month) & (rex + 9) & "),0,(AQ" & (rex + 9) & "/" & meseci(12 + Month) & (rex + 9) & "))"
        excelSheet.Range("BA" & (rex + 9)).Formula = "=IF(ISERROR(AP" & (rex + 9) & "/7*6),0,(AP" & (rex + 9) & "/7*6))"
    End Sub

    ''' <summary>
    ''' Writes a Sifra_KHier3 subtotal from the values KatSuma gathered since the previous subtotal;
    ''' GrandSum here is the grand total row number, not an accumulator.
    ''' </summary>
    Private Sub PrikKategorija(ByVal RedKat As Int32, ByVal rex As Int32, ByRef KatSuma As ZbirniPodatoci, ByVal GrandSum As Int32)
        Dim i As Int32
        If bAltIme = DaNe.Da Then
            excelSheet.Cells(rex + 9, 4).value = Konv.ObjVoStr(tblSTT.Rows(RedKat).Item("Alt_ImeKHier3"))
        Else
            excelSheet.Cells(rex + 9, 4).value = Konv.ObjVoStr(tblSTT.Rows(RedKat).Item("Ime_KHier3"))
        End If
        excelSheet.Cells(rex + 9, 3).value = Konv.ObjVoStr(tblSTT.Rows(RedKat).Item("Sifra_KHier3"))
        excelSheet.Range("D" & (rex + 9)).Font.Name = ImeFont

        For i = 1 To 12
            excelSheet.Cells(rex + 9, 12 + (i - 1)).value = KatSuma.Prodazba(i)
        Next

        For i = 13 To 24
            excelSheet.Cells(rex + 9, 25 + (i - 13)).value = KatSuma.Prodazba(i)
        Next
        excelSheet.Cells(rex + 9, 51).value = KatSuma.Prodazba(i)

        excelSheet.Cells(rex + 9, 40).value = KatSuma.Zaliha
        excelSheet.Cells(rex + 9, 41).value = KatSuma.ZalihaNadz

        excelSheet.Range("AM" & (rex + 9)).Formula = "=AVERAGE(" & meseci(10 + Month) & (rex + 9) & "," & meseci(11 + Month) & (rex + 9) & "," & meseci(12 + Month) & (rex + 9) & ")"
        excelSheet.Range("AP" & (rex + 9)).Formula = "=IF(ISERROR(31*AN" & (rex + 9) & "/AM" & (rex + 9) & "),0,(30*AN" & (rex + 9) & "/AM" & (rex + 9) & "))"
        excelSheet.Range("AQ" & (rex + 9)).Formula = "=" & meseci(12 + mesec) & (rex + 9)
        ' Shares in AL, AR and AZ are taken against the grand total row, whose position the first
        ' walk fixed.
        excelSheet.Range("AL" & (rex + 9)).Formula = "=IF(ISERROR(AK" & (rex + 9) & "/AK" & (GrandSum + 9) & "),0,(AK" & (rex + 9) & "/AK" & (GrandSum + 9) & "))"
        excelSheet.Range("AR" & (rex + 9)).Formula = "=IF(ISERROR(AQ" & (rex + 9) & "/AQ" & (GrandSum + 9) & "),0,(AQ" & (rex + 9) & "/AQ" & (GrandSum + 9) & "))"
        excelSheet.Range("AZ" & (rex + 9)).Formula = "=IF(ISERROR(AY" & (rex + 9) & "/AY" & (GrandSum + 9) & "),0,(AY" & (rex + 9) & "/AY" & (GrandSum + 9) & "))"
        excelSheet.Range("AS" & (rex + 9)).Formula = "=AO6/AO7"
        excelSheet.Range("AT" & (rex + 9)).Formula = "=IF(ISERROR(AQ" & (rex + 9) & "/AS" & (rex + 9) & "),0,(AQ" & (rex + 9) & "/AS" & (rex + 9) & "))"
        excelSheet.Range("AU" & (rex + 9)).Formula = "=IF(ISERROR(AT" & (rex + 9) & "/AM" & (rex + 9) & "),0,(AT" & (rex + 9) & "/AM" & (rex + 9) & "))"
        excelSheet.Range("AV" & (rex + 9)).Formula = "=IF(ISERROR(AT" & (rex + 9) & "/" & meseci(12 + Month) & (rex + 9) & "),0,(AT" & (rex + 9) & "/" & meseci(12 + Month) & (rex + 9) & "))"
        excelSheet.Range("AW" & (rex + 9)).Formula = "=IF(ISERROR(AQ" & (rex + 9) & "/AM" & (rex + 9) & "),0,(AQ" & (rex + 9) & "/AM" & (rex + 9) & "))"
        excelSheet.Range("AX" & (rex + 9)).Formula = "=IF(ISERROR(AQ" & (rex + 9) & "/" & meseci(12 + Month) & (rex + 9) & "),0,(AQ" & (rex + 9) & "/" & meseci(12 + Month) & (rex + 9) & "))"
        excelSheet.Range("BA" & (rex + 9)).Formula = "=IF(ISERROR(AP" & (rex + 9) & "/7*6),0,(AP" & (rex + 9) & "/7*6))"
        ' Subtotal rows get fill 35 and bold text, which sets them apart from group (36) and grand
        ' total (20) rows.
        excelSheet.Range("C" & (rex + 9) & ":BC" & (rex + 9)).Interior.ColorIndex = 35
        excelSheet.Range("C" & (rex + 9) & ":BC" & (rex + 9)).Font.Bold = True

    End Sub

    ''' <summary>
    ''' Adds every Prodazba element and both stock fields; KatSuma is passed by value but only read.
    ''' </summary>
    Private Sub DodajGrandSuma(ByVal KatSuma As ZbirniPodatoci, ByRef KatGrandSuma As ZbirniPodatoci)
        Dim i As Int32
        For i = 0 To KatSuma.Prodazba.Length - 1
            KatGrandSuma.Prodazba(i) += KatSuma.Prodazba(i)
        Next
        KatGrandSuma.Zaliha += KatSuma.Zaliha
        KatGrandSuma.ZalihaNadz += KatSuma.ZalihaNadz
    End Sub

    ''' <summary>
    ''' Accumulator for subtotals and the grand total; RedKatSum is used only on the instance that
    ''' stores subtotal row numbers.
    ''' </summary>
    Private Structure ZbirniPodatoci
        Dim Prodazba() As Int32
        Dim Zaliha, ZalihaNadz As Int32
        Dim RedKatSum() As Int32
    End Structure

    ''' <summary>
    ''' Zeroes the sums in place; RedKatSum is left untouched.
    ''' </summary>
    Private Sub NulirajZbirniPodatoci(ByRef KatSuma As ZbirniPodatoci)
        Dim i As Int32
        For i = 0 To KatSuma.Prodazba.Length - 1
            KatSuma.Prodazba(i) = 0
        Next
        KatSuma.Zaliha = 0
        KatSuma.ZalihaNadz = 0
    End Sub

    ''' <summary>
    ''' Writes a Sifra_KHier2 group row whose totals are worksheet SUM formulas over rows poc to rex
    ''' - 1, and points each of those rows' shares at this group row.
    ''' </summary>
    Private Sub PrikGrupa(ByVal RedGrupa As Int32, ByVal rex As Int32, ByVal poc As Int32, ByVal KSum As Int32)
        excelSheet.Cells(rex + 9, 4).Value = Konv.ObjVoStr(tblSTT.Rows(RedGrupa).Item("Sifra_KHier2"))
        If bAltIme = DaNe.Da Then
            excelSheet.Cells(rex + 9, 5).Value = Konv.ObjVoStr(tblSTT.Rows(RedGrupa).Item("Alt_ImeKHier2"))
        Else
            excelSheet.Cells(rex + 9, 5).Value = Konv.ObjVoStr(tblSTT.Rows(RedGrupa).Item("Ime_KHier2"))
        End If
        excelSheet.Range("E" & rex + 9).Font.Name = ImeFont
        ' A single formula is written to L through AK on the group row; Excel shifts the relative
        ' column reference across, so each column sums its own cells.
        excelSheet.Range(excelSheet.Cells(rex + 9, 12), excelSheet.Cells(rex + 9, 37)).Formula = "=SUM(L" & poc + 9 & " :L" & (rex + 8) & ")"

        Dim i As Int32 = 0
        ' Every row from poc to the row above gets AL, AR and AZ as its share of this group row.
        For i = poc To (rex - 1)
            excelSheet.Range("AL" & (i + 9)).Formula = "=IF(ISERROR(AK" & (i + 9) & "/AK" & (rex + 9) & "),0,(AK" & (i + 9) & "/AK" & (rex + 9) & "))"
            excelSheet.Range("AR" & (i + 9)).Formula = "=IF(ISERROR(AQ" & (i + 9) & "/AQ" & (rex + 9) & "),0,(AQ" & (i + 9) & "/AQ" & (rex + 9) & "))"
            excelSheet.Range("AZ" & (i + 9)).Formula = "=IF(ISERROR(AY" & (i + 9) & "/AY" & (rex + 9) & "),0,(AY" & (i + 9) & "/AY" & (rex + 9) & "))"
        Next
        ' KSum is the row where the next subtotal will be written, recorded in the first walk.
        excelSheet.Range("AL" & (rex + 9)).Formula = "=IF(ISERROR(AK" & (rex + 9) & "/AK" & (KSum + 9) & "),0,(AK" & (rex + 9) & "/AK" & (KSum + 9) & "))"
        excelSheet.Range("AR" & (rex + 9)).Formula = "=IF(ISERROR(AQ" & (rex + 9) & "/AQ" & (KSum + 9) & "),0,(AQ" & (rex + 9) & "/AQ" & (KSum + 9) & "))"
        excelSheet.Range("AZ" & (rex + 9)).Formula = "=IF(ISERROR(AY" & (rex + 9) & "/AY" & (KSum + 9) & "),0,(AY" & (rex + 9) & "/AY" & (KSum + 9) & "))"

        ' Stock columns AN and AO and the Buduc column AY are summed over the same row span as the
        ' month columns.
        excelSheet.Cells(rex + 9, 40).Formula = "=SUM(AN" & poc + 9 & " :AN" & (rex + 8) & ")"
        excelSheet.Cells(rex + 9, 41).Formula = "=SUM(AO" & poc + 9 & " :AO" & (rex + 8) & ")"
        excelSheet.Cells(rex + 9, 51).Formula = "=SUM(AY" & poc + 9 & " :AY" & (rex + 8) & ")"
        excelSheet.Range("AM" & (rex + 9)).Formula = "=AVERAGE(" & meseci(10 + Month) & (rex + 9) & "," & meseci(11 + Month) & (rex + 9) & "," & meseci(12 + Month) & (rex + 9) & ")"
        excelSheet.Range("AP" & (rex + 9)).Formula = "=IF(ISERROR(31*AN" & (rex + 9) & "/AM" & (rex + 9) & "),0,(30*AN" & (rex + 9) & "/AM" & (rex + 9) & "))"
        excelSheet.Range("AQ" & (rex + 9)).Formula = "=" & meseci(12 + mesec) & (rex + 9)
        excelSheet.Range("AS" & (rex + 9)).Formula = "=AO6/AO7"
        excelSheet.Range("AT" & (rex + 9)).Formula = "=IF(ISERROR(AQ" & (rex + 9) & "/AS" & (rex + 9) & "),0,(AQ" & (rex + 9) & "/AS" & (rex + 9) & "))"
        excelSheet.Range("AU" & (rex + 9)).Formula = "=IF(ISERROR(AT" & (rex + 9) & "/AM" & (rex + 9) & "),0,(AT" & (rex + 9) & "/AM" & (rex + 9) & "))"
        excelSheet.Range("AV" & (rex + 9)).Formula = "=IF(ISERROR(AT" & (rex + 9) & "/" & meseci(12 + Month) & (rex + 9) & "),0,(AT" & (rex + 9) & "/" & meseci(12 + Month) & (rex + 9) & "))"
        excelSheet.Range("AW" & (rex + 9)).Formula = "=IF(ISERROR(AQ" & (rex + 9) & "/AM" & (rex + 9) & "),0,(AQ" & (rex + 9) & "/AM" & (rex + 9) & "))"
        excelSheet.Range("AX" & (rex + 9)).Formula = "=IF(ISERROR(AQ" & (rex + 9) & "/" & meseci(12 + Month) & (rex + 9) & "),0,(AQ" & (rex + 9) & "/" & meseci(12 + Month) & (rex + 9) & "))"
        excelSheet.Range("BA" & (rex + 9)).Formula = "=IF(ISERROR(AP" & (rex + 9) & "/7*6),0,(AP" & (rex + 9) & "/7*6))"
        excelSheet.Range("D" & (rex + 9) & ":BC" & (rex + 9)).Interior.ColorIndex = 36
        excelSheet.Range("D" & (rex + 9) & ":BC" & (rex + 9)).Font.Bold = True

    End Sub

    ''' <summary>
    ''' Writes the grand total from GrandSum, which only DodajGrandSuma fills, and reapplies the X
    ''' and AK template formulas over every row from 9 to this one.
    ''' </summary>
    Private Sub PrikGrandSuma(ByVal Rex As Int32, ByVal KatSuma As ZbirniPodatoci)
        Dim i As Int32
        excelSheet.Cells(Rex + 9, 3).Value = ""
        excelSheet.Cells(Rex + 9, 4).Value = "Grand Total"

        For i = 1 To 12
            excelSheet.Cells(Rex + 9, 12 + (i - 1)).Value = KatSuma.Prodazba(i)
        Next

        For i = 13 To 24
            excelSheet.Cells(Rex + 9, 25 + (i - 13)).Value = KatSuma.Prodazba(i)
        Next
        excelSheet.Cells(Rex + 9, 51).Value = KatSuma.Prodazba(i)
        excelSheet.Cells(Rex + 9, 40).Value = KatSuma.Zaliha
        excelSheet.Cells(Rex + 9, 41).Value = KatSuma.ZalihaNadz

        excelSheet.Range("AM" & (Rex + 9)).Formula = "=AVERAGE(" & meseci(10 + Month) & (Rex + 9) & "," & meseci(11 + Month) & (Rex + 9) & "," & meseci(12 + Month) & (Rex + 9) & ")"
        excelSheet.Range("AP" & (Rex + 9)).Formula = "=IF(ISERROR(31*AN" & (Rex + 9) & "/AM" & (Rex + 9) & "),0,(30*AN" & (Rex + 9) & "/AM" & (Rex + 9) & "))"
        excelSheet.Range("AQ" & (Rex + 9)).Formula = "=" & meseci(12 + mesec) & (Rex + 9)
        excelSheet.Range("X9:X" & Rex + 9).Formula = excelSheet.Range("X7").Formula
        ' AK7's formula is copied only here, once the last row is known.
        excelSheet.Range("AK9:AK" & Rex + 9).Formula = excelSheet.Range("AK7").Formula
        excelSheet.Range("AS" & (Rex + 9)).Formula = "=AO6/AO7"
        excelSheet.Range("AT" & (Rex + 9)).Formula = "=IF(ISERROR(AQ" & (Rex + 9) & "/AS" & (Rex + 9) & "),0,(AQ" & (Rex + 9) & "/AS" & (Rex + 9) & "))"
        excelSheet.Range("AU" & (Rex + 9)).Formula = "=IF(ISERROR(AT" & (Rex + 9) & "/AM" & (Rex + 9) & "),0,(AT" & (Rex + 9) & "/AM" & (Rex + 9) & "))"
        excelSheet.Range("AV" & (Rex + 9)).Formula = "=IF(ISERROR(AT" & (Rex + 9) & "/" & meseci(12 + Month) & (Rex + 9) & "),0,(AT" & (Rex + 9) & "/" & meseci(12 + Month) & (Rex + 9) & "))"
        excelSheet.Range("AW" & (Rex + 9)).Formula = "=IF(ISERROR(AQ" & (Rex + 9) & "/AM" & (Rex + 9) & "),0,(AQ" & (Rex + 9) & "/AM" & (Rex + 9) & "))"
        excelSheet.Range("AX" & (Rex + 9)).Formula = "=IF(ISERROR(AQ" & (Rex + 9) & "/" & meseci(12 + Month) & (Rex + 9) & "),0,(AQ" & (Rex + 9) & "/" & meseci(12 + Month) & (Rex + 9) & "))"
        excelSheet.Range("BA" & (Rex + 9)).Formula = "=IF(ISERROR(AP" & (Rex + 9) & "/7*6),0,(AP" & (Rex + 9) & "/7*6))"
        excelSheet.Range("C" & (Rex + 9) & ":BC" & (Rex + 9)).Interior.ColorIndex = 20
        excelSheet.Range("C" & (Rex + 9) & ":BC" & (Rex + 9)).Font.Bold = True
    End Sub

End Class
