' Adds summary rows to a report DataTable and drives the grid, printing, search and trend-merge
' behaviour of the report form. Each row's kind is tracked in the "xxxsum12" column: Dodaj_1_Rekap
' skips marked rows, groups the rest and appends rows marked "U". DodajSubTotal and
' DodajSubPrazenRed insert rows marked "P" at a caller-owned index that they advance by reference.
' Grid events funnel into Refreshiraj, which acts only while sOutput is "G". TrendMerge does a
' sorted merge-join of the trend table into the current table through DodajMerge and SporediKluc,
' after SrediTabelaTrend has added the "old_" columns.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports CrystalDecisions.Windows.Forms
Imports System.IO
Imports System.Data.OleDb
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing

Imports WTrgP.OfficeXMLGeneratorExcel
Imports WTrgP.OfficeExcel.ExcelGenerator
Imports WTrgP.Exports

Partial Public Class IzvPreglOpst
    Inherits System.Windows.Forms.Form
#Region "INIT"

#End Region
    ''' <summary>
    ''' Groups the first wKolkuRediciTabela rows by the key columns and adds up the sum columns for
    ''' each group. It then appends two blank rows, one "U" row per group and a final grand-total
    ''' row. Groups live in a Hashtable keyed by the joined key text; each value is a string array
    ''' holding the key values, the running sums and a row count.
    ''' </summary>
    Private Sub Dodaj_1_Rekap(ByVal Tabela As DataTable, ByVal Rekap As DataGridIfc.RekapIzv, ByVal wKolkuRediciTabela As Integer, ByVal DetalniRediciGrupa As String)
        Dim Key As String = Rekap.RekapKluc
        Dim aKey() As String
        Dim VoPoleKluc() As String
        Dim Ostatok() As String
        Dim VoPoleOstatok() As String
        Dim CountPole As String
        Dim KluceKravI As Object
        Dim KlucePomHash As Hashtable
        Dim i, j As Integer
        Dim iNewRow As DataRow
        Dim iCount As Integer
        Dim TekZnak As String
        Dim TekVrednostT As Decimal
        Dim TekVrednost As String
        Dim kolkuKluc, kolkuSum As Integer
        Dim DaliImaVred As Boolean
        Dim PomZbir As String
        Dim NizaKey() As String
        Dim Nizata1 As String()
        Dim Kontrolast2 As DataRow
        Dim OstatokniRekapi() As Decimal
        Dim TotCount As Integer
        Dim bIndexsuper As Object

        ' Every list is split on single spaces, so each key column must pair by position with its
        ' target column in RekapVoPoleKluc. Likewise each source sum column pairs with its target
        ' in RekapVoPoleOstatok.
        aKey = Key.Split(" ")
        VoPoleKluc = Rekap.RekapVoPoleKluc.Split(" ")
        Ostatok = Rekap.RekapOstatok.Split(" ")
        VoPoleOstatok = Rekap.RekapVoPoleOstatok.Split(" ")

        CountPole = Rekap.RekapCount
        ' A length mismatch would make the paired indexes below go out of range, so the method
        ' stops before touching the table.
        If aKey.Length <> VoPoleKluc.Length Then
            MsgBox("Err-key")
            Exit Sub
        End If
        If Ostatok.Length <> VoPoleOstatok.Length Then
            MsgBox("Err-sum")
            Exit Sub
        End If
        kolkuKluc = aKey.Length
        kolkuSum = Ostatok.Length

        KlucePomHash = New Hashtable

        ' Only the rows present on entry are scanned, so the rows appended further down are never
        ' grouped into themselves.
        For j = 0 To wKolkuRediciTabela - 1
            Kontrolast2 = Tabela.Rows.Item(j)
            TekZnak = Konv.ObjVoStr(Kontrolast2.Item("xxxsum12"))

            ' Rows marked S, I, E or T are never grouped. Rows marked P are skipped only when
            ' DetalniRediciGrupa is "D"; otherwise they count like data rows.
            If (TekZnak <> "S") AndAlso (TekZnak <> "I") AndAlso (TekZnak <> "E") AndAlso (TekZnak <> "T") Then
                If (TekZnak <> "P") OrElse (DetalniRediciGrupa <> "D") Then
                    PomZbir = ""
                    DaliImaVred = True
                    ' DaliImaVred stays True only while every key value is blank; later it also
                    ' needs every sum to be zero. The composite key puts "##" before each value,
                    ' so keys "A B" with values 1 and x give "##1##x".
                    For i = 0 To kolkuKluc - 1 'za da go napolnime hashtable
                        TekVrednost = Kontrolast2.Item(aKey(i)).ToString.Trim
                        If TekVrednost <> "" Then DaliImaVred = False
                        PomZbir = PomZbir & "##" & TekVrednost
                    Next

                    ' Only the first row of a group tests the sums for zero. A later all-empty row
                    ' with the same blank key still joins an existing group.
                    KluceKravI = KlucePomHash(PomZbir)
                    If KluceKravI Is Nothing Then 'ne postoi takov kluc
                        ' The upper bound is kolkuKluc + kolkuSum, one slot past the sums, and
                        ' that last slot holds the row count. With 2 keys and 1 sum the layout is
                        ' key0, key1, sum0, count.
                        ReDim NizaKey(kolkuKluc + kolkuSum - 1 + 1)
                        For i = 0 To kolkuKluc - 1
                            NizaKey(i) = Kontrolast2.Item(aKey(i)).ToString.Trim
                        Next
                        For i = 0 To kolkuSum - 1
                            TekVrednostT = Konv.ObjVoDec(Kontrolast2.Item(Ostatok(i)))
                            If TekVrednostT <> 0 Then DaliImaVred = False
                            NizaKey(kolkuKluc + i) = TekVrednostT.ToString
                        Next
                        NizaKey(kolkuKluc + kolkuSum) = "1"
                        ' A group whose keys are all blank and whose sums are all zero is not
                        ' stored. A later such row therefore starts over here.
                        If Not DaliImaVred Then
                            KlucePomHash(PomZbir) = NizaKey
                        End If
                    Else
                        ' The array is a reference, so updating Nizata1 changes the stored entry
                        ' directly. For example, an existing "15" plus a row value 5 becomes "20",
                        ' and the count "2" becomes "3".
                        Nizata1 = KluceKravI
                        For i = 0 To kolkuSum - 1
                            Nizata1(kolkuKluc + i) = (Konv.ObjVoDec(Nizata1(kolkuKluc + i)) + Konv.ObjVoDec(Kontrolast2.Item(Ostatok(i)))).ToString
                        Next
                        Nizata1(kolkuKluc + kolkuSum) = (Konv.ObjVoInt(Nizata1(kolkuKluc + kolkuSum)) + 1).ToString
                        KlucePomHash(PomZbir) = Nizata1
                    End If
                End If
            End If
            Kontrolast2 = Nothing
        Next j


        ' The two empty rows added before the groups separate the summary block from the detail
        ' rows above it.
        iNewRow = Tabela.NewRow
        Tabela.Rows.Add(iNewRow)
        iNewRow = Tabela.NewRow
        Tabela.Rows.Add(iNewRow)

        ReDim OstatokniRekapi(kolkuSum)
        TotCount = 0

        ' Groups come out in Hashtable enumeration order, which need not match the order in which
        ' keys first appeared.
        For Each bIndexsuper In KlucePomHash.Keys
            NizaKey = KlucePomHash(bIndexsuper)

            iNewRow = Tabela.NewRow
            Tabela.Rows.Add(iNewRow)
            ' The "U" marker lets later passes tell summary rows apart from detail rows.
            iNewRow.Item("xxxsum12") = "U"

            For i = 0 To kolkuKluc - 1
                iNewRow.Item(VoPoleKluc(i)) = NizaKey(i)
            Next
            For i = 0 To kolkuSum - 1
                ' Sums were kept as text between rows and are turned back into decimals here. They
                ' are also added to OstatokniRekapi, which holds the grand total for each sum
                ' column.
                TekVrednostT = Konv.TxtVoDec(NizaKey(kolkuKluc + i))
                iNewRow.Item(VoPoleOstatok(i)) = TekVrednostT
                OstatokniRekapi(i) = OstatokniRekapi(i) + TekVrednostT
            Next
            ' When RekapCount is empty, no count column is written, neither per group nor in the
            ' total row.
            If CountPole <> "" Then
                iCount = Konv.TxtVoInt(NizaKey(kolkuKluc + kolkuSum))
                iNewRow.Item(CountPole) = iCount
                TotCount = TotCount + iCount
            End If

        Next

        ' The final row carries only the grand totals; its key columns and "xxxsum12" marker are
        ' left unset.
        iNewRow = Tabela.NewRow
        Tabela.Rows.Add(iNewRow)
        'sumi za rekapitulacija
        For i = 0 To kolkuSum - 1
            iNewRow.Item(VoPoleOstatok(i)) = OstatokniRekapi(i)
        Next
        If CountPole <> "" Then
            iNewRow.Item(CountPole) = TotCount
        End If
    End Sub

    ''' <summary>
    ''' Builds one subtotal row marked "P" from the running sums in TekSumaSub and inserts it into
    ''' the table. It then advances the caller's wIndex and wKolku so the caller keeps pointing past
    ''' the rows added.
    ''' </summary>
    Private Sub DodajSubTotal(ByVal nGrupi As Integer, ByVal Tabela As DataTable, ByVal acBeseGroup() As String, ByVal acGrupi() As String, ByVal NasRasporedKoloni As DataGridTableStyle, _
                              ByVal IdSumi() As String, ByVal TekSumaSub() As Decimal, ByRef wIndex As Integer, ByRef wKolku As Integer, _
                              ByVal DaliPrazenRed As Boolean, ByVal KolkuVoGrupata As Integer, ByVal DetalniRediciGrupa As String, ByVal wPocIndexGrupa As Integer, ByVal wSumaPredPodatoci As String)
        Dim iNewRow As DataRow
        Dim StupKolona As DataGridMojColumnStyle
        Dim ImeKolona As String
        Dim kolkuSumi As Integer
        Dim TekSum As Decimal
        Dim bbIndex As Integer

        iNewRow = Tabela.NewRow
        iNewRow.Item("xxxsum12") = "P"

        ' The new row and the group arrays are handed to IzvPreglXML.PrikaziGrupa before any
        ' column is filled.
        IzvPreglXML.PrikaziGrupa(nGrupi, acBeseGroup, acGrupi, iNewRow)

        ' UBound of Nothing would fail, so -1 is used instead and the matching loop below then
        ' does not run.
        If IdSumi Is Nothing Then
            kolkuSumi = -1
        Else
            kolkuSumi = UBound(IdSumi) 'UBound returns the largest available subscript for the indicated array dimension
        End If

        For Each StupKolona In NasRasporedKoloni.GridColumnStyles
            ImeKolona = StupKolona.ImeId

            ' For a summed column, the sum is found by matching the column's ImeId in IdSumi, and
            ' TekSumaSub is read at the same index. Type "P" turns the sum into an average: 90
            ' over a group of 3 gives 30, and an empty group keeps 90.
            If (StupKolona.DaliSuma = "D") OrElse (StupKolona.DaliSuma = "P") OrElse (StupKolona.RTotal = "D") Then
                For bbIndex = 0 To kolkuSumi
                    If IdSumi(bbIndex) = ImeKolona Then
                        TekSum = TekSumaSub(bbIndex)
                        If StupKolona.DaliSuma = "P" Then
                            If KolkuVoGrupata > 0 Then TekSum = TekSum / KolkuVoGrupata
                        End If
                        ' A column with a formula does not get the value itself. Only a "D" column
                        ' stores its sum, in the companion column "sg__" plus the column name.
                        If StupKolona.FormulaTek = "" Then
                            iNewRow.Item(ImeKolona) = TekSum
                        Else
                            If StupKolona.DaliSuma = "D" Then
                                iNewRow.Item("sg__" & ImeKolona) = TekSum
                            End If
                        End If
                        Exit For
                    End If
                Next bbIndex
            Else
                If StupKolona.KojTipPodatoci = "N" Then
                    ' A group counter column shows the number of rows in the group, but only when
                    ' detail rows are not shown ("N").
                    If (StupKolona.DaliBrojac = "G") AndAlso (DetalniRediciGrupa = "N") Then
                        iNewRow.Item(ImeKolona) = KolkuVoGrupata
                    Else
                        If (bSpecKolonaCR = DataGridIfc.SpecKolonaCTAB.OdnosPosledniDveKoloni) Then
                            ResiOdnosPoslDveKoloni(Tabela, iNewRow)
                        Else
                            iNewRow.Item(ImeKolona) = DBNull.Value
                        End If
                    End If
                ElseIf StupKolona.KojTipPodatoci = "D" Then
                    iNewRow.Item(ImeKolona) = DBNull.Value
                End If
            End If

            'sum i za ZBIRNA KOLONA
            If (StupKolona.VoZbirnaKolona <> "") Then
                If (Konv.ObjVoStr(iNewRow.Item(ImeKolona)).Trim() <> "") Then iNewRow.Item(StupKolona.VoZbirnaKolona) = Konv.ObjVoStr(iNewRow.Item(ImeKolona))
            End If
        Next

        ' With sums placed before the data, the row goes at the start of the group. Inserting
        ' there shifts the current row down by one, so incrementing wIndex below still keeps it on
        ' the same row.
        If (wSumaPredPodatoci = "D") AndAlso (wPocIndexGrupa >= 0) Then
            Tabela.Rows.InsertAt(iNewRow, wPocIndexGrupa)
        Else
            Tabela.Rows.InsertAt(iNewRow, wIndex)
        End If
        wKolku = wKolku + 1
        wIndex = wIndex + 1
        If DaliPrazenRed Then DodajSubPrazenRed(Tabela, wIndex, wKolku)
    End Sub
    ''' <summary>
    ''' Inserts an empty row marked "P" at wIndex and advances both counters. The caller's next
    ''' insert then lands after it.
    ''' </summary>
    Private Shared Sub DodajSubPrazenRed(ByVal Tabela As DataTable, ByRef wIndex As Integer, ByRef wKolku As Integer)
        Dim iNewRow As DataRow
        iNewRow = Tabela.NewRow
        'pravi Prazen red
        iNewRow.Item("xxxsum12") = "P"

        Tabela.Rows.InsertAt(iNewRow, wIndex)
        wKolku = wKolku + 1
        wIndex = wIndex + 1
    End Sub


    ''' <summary>
    ''' Zeroes every element in place; Nothing is accepted and leaves nothing to do.
    ''' </summary>
    Public Shared Sub NulSum(ByVal acSuma() As Decimal)
        Dim kolkuSumi As Integer
        Dim bIndex As Integer
        If acSuma Is Nothing Then
            kolkuSumi = -1
        Else
            kolkuSumi = UBound(acSuma) 'UBound returns the largest available subscript for the indicated array dimension
        End If

        For bIndex = 0 To kolkuSumi
            acSuma(bIndex) = 0
        Next
    End Sub
    ''' <summary>
    ''' Zeroes the inner array at index wKojaSuma of a jagged array. The outer array may be Nothing,
    ''' but if it is not, that index must exist and hold an array.
    ''' </summary>
    Public Shared Sub SubSubNulSum(ByVal acSuma()() As Decimal, ByVal wKojaSuma As Integer)
        Dim kolkuSumi As Integer
        Dim bIndex As Integer
        If acSuma Is Nothing Then
            kolkuSumi = -1
        Else
            kolkuSumi = UBound(acSuma(wKojaSuma), 1) 'UBound returns the largest available subscript for the indicated array dimension
        End If

        For bIndex = 0 To kolkuSumi
            acSuma(wKojaSuma)(bIndex) = 0
        Next
    End Sub
    Private Sub dgIzv_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgIzv.Scroll
        Refreshiraj()
        ForsPaint(False)
    End Sub
    Private Sub dgIzv_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgIzv.VisibleChanged
        Refreshiraj()
    End Sub
    Private Sub dgIzv_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgIzv.Resize
        Refreshiraj()
        ' The resize timer is enabled on each resize. Its tick refreshes the grid only after
        ' bTimer has marked the form as stabilised.
        If bTimerResize IsNot Nothing Then bTimerResize.Enabled = True
    End Sub
    Private Sub TojResizeKolona(ByVal KojaKolona As Integer)
        Refreshiraj()
    End Sub
    Private Sub dgIzv_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgIzv.Click
        ' Unlike the other handlers, a click resets the grid's stability mode and header font
        ' whatever sOutput is.
        PocetnoRefreshiraj()
        ForsPaint(False)
    End Sub

    Private Sub IzvPreglOpst_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Refreshiraj()
    End Sub
    Private Sub PocetnoRefreshiraj()
        dgIzv.StabilnoPostavi(NasDataGrid.GridStabilnosti.Nestabilen)
        dgIzv.HeaderFont = Me.Font
    End Sub
    ''' <summary>
    ''' Refreshes only for output "G". DoEvents lets the invalidated grid repaint before the handler
    ''' returns.
    ''' </summary>
    Private Sub Refreshiraj()
        If sOutput = "G" Then
            PocetnoRefreshiraj()
            dgIzv.Invalidate()
            Application.DoEvents()
        End If
    End Sub

    Property KolkuKopii() As Integer
        Get
            Return bKolkuKopii
        End Get
        Set(ByVal Value As Integer)
            bKolkuKopii = Value
        End Set

    End Property

    Property FixniColVoExcel() As Boolean
        Get
            Return FixniColXLS
        End Get
        Set(ByVal Value As Boolean)
            FixniColXLS = Value
        End Set
    End Property
    Property PraznaTabela() As Boolean
        Get
            Return PrzTabela
        End Get
        Set(ByVal Value As Boolean)
            PrzTabela = Value
        End Set
    End Property
    Property IzlezPriPrazen() As Boolean
        Get
            Return bIzlezPriPrazen
        End Get
        Set(ByVal Value As Boolean)
            bIzlezPriPrazen = Value
        End Set
    End Property
    Property FixSirKolExcel() As Integer
        Get
            Return bFixSirKolExcel
        End Get
        Set(ByVal Value As Integer)
            bFixSirKolExcel = Value
        End Set
    End Property
    ''' <summary>
    ''' Read by DodajSubTotal, where OdnosPosledniDveKoloni makes non-summed numeric columns go
    ''' through ResiOdnosPoslDveKoloni.
    ''' </summary>
    WriteOnly Property SpecKolonaCR() As DataGridIfc.SpecKolonaCTAB
        Set(ByVal Value As DataGridIfc.SpecKolonaCTAB)
            bSpecKolonaCR = Value
        End Set
    End Property
    WriteOnly Property SpecKolonaImeCR() As String
        Set(ByVal Value As String)
            ' Stored upper-cased, so later comparisons with this name do not depend on how the
            ' caller cased it.
            bSpecKolonaImeCR = Value.ToUpper
        End Set
    End Property
    WriteOnly Property ZatvGridKogaIzbraNesto() As Boolean
        Set(ByVal Value As Boolean)
            bZatvGridKogaIzbraNesto = Value
        End Set
    End Property
    Property ImaFlaOpisi() As Boolean
        Get
            Return ImaOpisi
        End Get
        Set(ByVal Value As Boolean)
            ImaOpisi = Value
        End Set
    End Property
    Property FlaOpisi() As String()
        Get
            Return Opisi
        End Get
        Set(ByVal Value As String())
            Opisi = Value
        End Set
    End Property
    ''' <summary>
    ''' Writes each description into the report formula field "Opis" plus its 1-based position, so
    ''' Opisi(0) goes to "Opis1". The loop stops at UBound minus one, so the element at the upper
    ''' bound is not written. Because ProveriOpis takes its argument ByRef, each visited Opisi
    ''' element is also trimmed and shortened in place.
    ''' </summary>
    Private Function PopolFlaOpisi() As Boolean

        Dim objReportDef As FormulaFieldDefinitions
        Dim myFieldDefinition As FormulaFieldDefinition
        Dim bBrKod As Integer

        objReportDef = oRpt.DataDefinition.FormulaFields

        For bBrKod = 0 To UBound(Opisi, 1) - 1
            myFieldDefinition = objReportDef("Opis" & (bBrKod + 1).ToString)
            myFieldDefinition.Text = ProveriOpis(Opisi(bBrKod))
        Next
    End Function

    ''' <summary>
    ''' Trims the text and removes a trailing "+Chr(13)+" (9 characters), but only when its last
    ''' occurrence ends the string. For a 13-character text with the marker at position 5, 5 + 8 =
    ''' 13, so the last 9 characters are cut.
    ''' </summary>
    Private Shared Function ProveriOpis(ByRef Opis As String) As String
        '"xxxx"+Chr(13)+"xxx"..-->"xxx
        Opis = Opis.Trim
        Dim i1, i2 As Integer
        i1 = InStrRev(Opis, "+Chr(13)+", , vbBinaryCompare)
        i2 = Len(Opis)
        If Opis <> "" Then
            If i1 > 0 AndAlso (i1 + 8 = i2) Then Opis = Mid(Opis, 1, Len(Opis) - 9)
        End If
        ProveriOpis = Opis
    End Function

    ''' <summary>
    ''' Disabling the timer first makes the tick run once. Mode "D" exports to Excel and closes the
    ''' form. Mode "V" exports, then moves the grid focus with keystrokes. Any other mode only sends
    ''' the keystrokes. Both of the last two then mark the form as stabilised for the resize timer.
    ''' </summary>
    Private Sub bTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        bTimer.Enabled = False
        Dim StaSoPrv As String

        StaSoPrv = Konv.ObjVoStr(bExcelParam.SamoVoExcel)
        If StaSoPrv = "D" Then
            dgIzv.Visible = False
            BezbedenExportExcelOdGrid(False)
            Me.Close()
        ElseIf StaSoPrv = "V" Then
            BezbedenExportExcelOdGrid(False)
            ' SendKeys goes to whichever control has focus, so these keystrokes act on the grid
            ' only while it is focused.
            SendKeys.SendWait("{Down}")
            SendKeys.SendWait(vbTab)
            SendKeys.SendWait("{Left}")
            bStabiliziran = True
        Else
            SendKeys.SendWait("{Down}")
            SendKeys.SendWait(vbTab)
            SendKeys.SendWait("{Left}")
            bStabiliziran = True
        End If
    End Sub
    Private Sub bTimerResize_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimerResize.Tick
        bTimerResize.Enabled = False

        If dgIzv Is Nothing Then Exit Sub
        If Not bStabiliziran Then Exit Sub
        Refreshiraj()
    End Sub
    ''' <summary>
    ''' Switches sImeXml, which has no extension, to the name with "_" and wJazikIzv appended, but
    ''' only if that ".xml" file exists. For example "izv" becomes "izv_EN" when "izv_EN.xml"
    ''' exists. The path is checked as given, so a relative name resolves against the current
    ''' directory.
    ''' </summary>
    Private Sub ProbajDrugoImeJAZIK(ByVal wJazikIzv As String, ByRef sImeXml As String)
        Dim wImeEdnKlasen As String
        wImeEdnKlasen = sImeXml & "_" & wJazikIzv
        If System.IO.File.Exists(wImeEdnKlasen & ".xml") Then
            sImeXml = wImeEdnKlasen
        End If
    End Sub
    Private Sub ProbajDrugoImeFirma(ByVal wFirmaXML As String, ByRef sImeXml As String)
        Dim wImeEdnKlasen As String
        ' A blank value is skipped, so the base name is never changed to one ending in a bare "_".
        If (wFirmaXML.Trim = "") Then Exit Sub
        wImeEdnKlasen = sImeXml & "_" & wFirmaXML.Trim
        If System.IO.File.Exists(wImeEdnKlasen & ".xml") Then
            sImeXml = wImeEdnKlasen
        End If
    End Sub


    ''' <summary>
    ''' Same lookup for ".rpt" files, but the chosen name is returned instead of being written back,
    ''' and the input name is the fallback.
    ''' </summary>
    Private Function ProbajDrugoImeFirma_RPT(ByVal wImeRpt As String, ByVal wFirmaRPT As String) As String
        Dim wImeEdnKlasen As String
        If (wFirmaRPT.Trim = "") Then Return wImeRpt
        wImeEdnKlasen = wImeRpt & "_" & wFirmaRPT.Trim
        If System.IO.File.Exists(wImeEdnKlasen & ".rpt") Then
            Return wImeEdnKlasen
        End If

        Return wImeRpt

    End Function

    ''' <summary>
    ''' Replaces the characters Excel rejects in worksheet names, so "A/B[1]:x" becomes "A-BS1K x".
    ''' </summary>
    Public Shared Function IscistiCharExcelStoNeGiSaka(ByVal NslRepLW As String) As String
        Return NslRepLW.Replace("\", "-").Replace("/", "-").Replace("?", " ").Replace("*", " ").Replace("[", "S").Replace("]", "K").Replace(":", " ")
    End Function

    ''' <summary>
    ''' Returns 0 when no printer is available or no paper name matches. The match ignores case, and
    ''' the first match wins.
    ''' </summary>
    Private Shared Function DajPaperID(ByVal ImePrn As String, ByVal ImePaperKind As String) As Integer
        Dim i As Integer
        Dim printDoc As System.Drawing.Printing.PrintDocument

        DajPaperID = 0
        If ImePrn = "" Then ImePrn = DajDefaultPrinter()
        If ImePrn = "" Then Exit Function
        printDoc = New PrintDocument
        printDoc.PrinterSettings.PrinterName = ImePrn
        For i = 0 To printDoc.PrinterSettings.PaperSizes.Count - 1
            If (printDoc.PrinterSettings.PaperSizes.Item(i).PaperName.ToLower = ImePaperKind.ToLower) Then
                ' RawKind gives the paper's own number, also where Kind would say Custom.
                DajPaperID = printDoc.PrinterSettings.PaperSizes.Item(i).RawKind

                Exit Function
            End If
        Next i
    End Function
    ''' <summary>
    ''' A new PrintDocument starts on the system default printer; an invalid printer or any
    ''' exception gives an empty name.
    ''' </summary>
    Private Shared Function DajDefaultPrinter() As String
        Dim pd As New PrintDocument()
        Try
            Dim sdefault As String = pd.PrinterSettings.PrinterName
            If Not pd.PrinterSettings.IsValid Then
                DajDefaultPrinter = ""
            Else
                DajDefaultPrinter = sdefault
            End If
        Catch generatedExceptionName As System.Exception
            DajDefaultPrinter = ""
        End Try
    End Function

    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        CistoPrebaraj()
    End Sub
    ''' <summary>
    ''' Searches every column of every row, ignoring case, starting just after the last hit and
    ''' wrapping round to the top. Repeated clicks therefore walk through the matches. With
    ''' bPoslRedSearch 4 and 10 rows, rows 5 to 9 are scanned, then 0 to 4.
    ''' </summary>
    Private Sub CistoPrebaraj()
        Dim sBaraj As String
        Dim Tabelata As DataTable
        Dim iRedovi, iKoloni As Integer
        Dim iTekRed, iTekKol, iPogodok As Integer
        Dim iStartRed As Integer
        Dim WrapR As DataRow

        sBaraj = txtSearch.Text.Trim.ToUpper
        Tabelata = gTabelata

        iPogodok = -1
        If (Tabelata Is Nothing) Then Exit Sub
        iRedovi = Tabelata.Rows.Count
        iKoloni = Tabelata.Columns.Count
        iStartRed = bPoslRedSearch + 1

        For iTekRed = iStartRed To iRedovi - 1
            WrapR = Tabelata.Rows(iTekRed)
            For iTekKol = 0 To iKoloni - 1
                ' IndexOf with an empty search text returns 0, so empty input matches the first
                ' row scanned.
                If Konv.ObjVoStr(WrapR(iTekKol)).ToUpper.IndexOf(sBaraj) >= 0 Then
                    iPogodok = iTekRed
                    Exit For
                End If
            Next iTekKol
            If iPogodok >= 0 Then Exit For
            WrapR = Nothing
        Next iTekRed
        ' The wrap pass includes the row of the previous hit, so a single match is found again
        ' instead of reporting nothing.
        If (iPogodok < 0) AndAlso (iStartRed > 0) Then
            For iTekRed = 0 To iStartRed - 1
                WrapR = Tabelata.Rows(iTekRed)
                For iTekKol = 0 To iKoloni - 1
                    If Konv.ObjVoStr(WrapR(iTekKol)).ToUpper.IndexOf(sBaraj) >= 0 Then
                        iPogodok = iTekRed
                        Exit For
                    End If
                Next iTekKol
                If iPogodok >= 0 Then Exit For
                WrapR = Nothing
            Next iTekRed
        End If

        ' Errors from moving the grid's current row are ignored, and the grid is refreshed either
        ' way.
        Try
            If (iPogodok >= 0) Then
                bPoslRedSearch = iPogodok
                dgIzv.CurrentRowIndex = iPogodok
                dgIzv.Focus()
            Else
                MsgBox("No items found")
            End If
        Catch
        End Try
        Refreshiraj()
        dgIzv.Invalidate()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds an "old_" copy of each non-key column among the first wKolkuKoloni trend columns to the
    ''' current table, keeping its data type. Key names from wTrendMerge match ignoring case. This
    ''' must run once before TrendMerge; a second call would add columns whose names already exist,
    ''' which DataColumnCollection rejects.
    ''' </summary>
    Private Sub SrediTabelaTrend(ByVal wTrendMerge As String, ByVal wKolkuKoloni As Integer)
        Dim iTekKol As Integer
        Dim Tabela As DataTable
        Dim writeTable As DataTable
        Dim acPripadniMerge() As String
        Dim Vrednost As String
        Dim ImeNovaKol As String
        Dim NovaKol As DataColumn
        Dim NovaVrednost As String

        Tabela = dsTek.Tables(sImeStProc)
        writeTable = dsTrend.Tables(sImeStProc)

        'dodadi koloni
        acPripadniMerge = wTrendMerge.ToUpper().Split(" ")
        NovaVrednost = "old_"
        For iTekKol = 0 To wKolkuKoloni - 1
            Vrednost = writeTable.Columns(iTekKol).ColumnName
            If Array.IndexOf(acPripadniMerge, Vrednost.ToUpper) < 0 Then
                ImeNovaKol = NovaVrednost & writeTable.Columns(iTekKol).ColumnName
                NovaKol = New DataColumn(ImeNovaKol, writeTable.Columns(iTekKol).DataType)
                Tabela.Columns.Add(NovaKol)
            End If
        Next iTekKol
    End Sub
    ''' <summary>
    ''' Merge-joins the trend table into the current table by the key columns listed in wTrendMerge,
    ''' with both sides sorted by those keys. The first wKolkuKoloni trend columns are split into
    ''' key positions and the rest, which are the values to carry across.
    ''' </summary>
    Private Sub TrendMerge(ByVal wTrendMerge As String, ByVal wTrendOpstiPolinja As String, ByVal wKolkuKoloni As Integer)
        Dim iTekKol, iTekVo, iTekOd As Integer
        Dim acPripadniMerge() As String
        Dim KolkuPripadniMerge As Integer
        Dim KlucVoString As String
        Dim VoTabela, OdTabela As DataTable
        Dim aVoSortirani() As DataRow
        Dim aOdSortirani() As DataRow
        Dim Vrednost As String
        Dim aNormalColumns() As String
        Dim NovaTabela As DataTable
        Dim aTrendKlucInt() As Integer
        Dim KolkuKluc As Integer
        Dim aTrendOpstiPolinja() As String
        Dim KolkuTrendOpstiPolinja As Integer
        Dim NoviRows() As DataRow
        Dim wKolkuNoviRows As Integer
        Dim wKolkuNormalColumns As Integer
        Dim wPrefix As String
        Dim VoRowsl As Integer
        Dim KrajenVoRows, krajenOdRows As Integer

        acPripadniMerge = wTrendMerge.ToUpper().Split(" ")
        KolkuPripadniMerge = acPripadniMerge.Length

        NovaTabela = dsTek.Tables(sImeStProc)

        ReDim aNormalColumns(wKolkuKoloni - 1)
        wKolkuNormalColumns = 0

        OdTabela = dsTrend.Tables(sImeStProc)
        aTrendOpstiPolinja = wTrendOpstiPolinja.ToUpper.Split(" ")
        KolkuTrendOpstiPolinja = aTrendOpstiPolinja.Length
        wPrefix = "old_"

        ReDim aTrendKlucInt(KolkuPripadniMerge - 1)
        KolkuKluc = 0
        For iTekKol = 0 To wKolkuKoloni - 1
            Vrednost = OdTabela.Columns(iTekKol).ColumnName
            If Array.IndexOf(acPripadniMerge, Vrednost.ToUpper) < 0 Then
                aNormalColumns(wKolkuNormalColumns) = Vrednost
                wKolkuNormalColumns = wKolkuNormalColumns + 1
            Else
                ' Key positions are capped at the number of names given, so a column listed twice
                ' in the table cannot overflow aTrendKlucInt.
                If KolkuKluc < KolkuPripadniMerge Then
                    aTrendKlucInt(KolkuKluc) = iTekKol
                    KolkuKluc = KolkuKluc + 1
                End If
            End If
        Next iTekKol

        ' Shrinking to the counts actually found leaves zero-length arrays when nothing matched,
        ' and the check below then stops the merge.
        ReDim Preserve aNormalColumns(wKolkuNormalColumns - 1)
        ReDim Preserve aTrendKlucInt(KolkuKluc - 1)
        If KolkuKluc <= 0 Then
            MsgBox("No trend columns have been recognized by the sistem")
            Exit Sub
        Else
            KolkuPripadniMerge = KolkuKluc
        End If

        KlucVoString = ""
        For iTekVo = 0 To KolkuPripadniMerge - 1
            If KlucVoString <> "" Then KlucVoString = KlucVoString & ","
            KlucVoString = KlucVoString & OdTabela.Columns(aTrendKlucInt(iTekVo)).ColumnName
        Next

        ' "1=1" selects every current row, and both arrays are sorted by the same comma-separated
        ' key list. DodajMerge's single forward walk depends on that ascending order.
        aVoSortirani = NovaTabela.Select("1=1", KlucVoString, DataViewRowState.CurrentRows)
        aOdSortirani = OdTabela.Select("1=1", KlucVoString, DataViewRowState.CurrentRows)
        wKolkuNoviRows = 0
        ' An upper bound of -1 makes NoviRows an empty array that DodajNovRow can grow.
        ReDim NoviRows(wKolkuNoviRows - 1)
        KrajenVoRows = aVoSortirani.Length
        krajenOdRows = aOdSortirani.Length
        iTekVo = 0
        iTekOd = 0
        VoTabela = NovaTabela
        With VoTabela
            ' Each DodajMerge call advances at least one pointer, so the loop ends once both
            ' sorted arrays are used up.
            While (iTekVo < KrajenVoRows) OrElse (iTekOd < krajenOdRows)
                DodajMerge(VoTabela, iTekVo, iTekOd, KrajenVoRows, krajenOdRows, wKolkuNoviRows, _
                           aVoSortirani, aOdSortirani, NoviRows, aTrendKlucInt, KolkuKluc, wPrefix, _
                           wKolkuKoloni, aNormalColumns, wKolkuNormalColumns, aTrendOpstiPolinja, KolkuTrendOpstiPolinja)
            End While
            'dodadi mergnata tabela
            For VoRowsl = 0 To wKolkuNoviRows - 1
                ' New rows are added to the table only after the walk over the sorted arrays has
                ' finished.
                .Rows.Add(NoviRows(VoRowsl))
            Next

            .AcceptChanges()
        End With

    End Sub
    ''' <summary>
    ''' Takes one step of the merge. When the current row's key is greater, the trend row has no
    ''' partner among the current rows, so it is added as a new row. When the key is smaller, the
    ''' current row has no trend partner and is passed over. Equal keys pair the two rows and
    ''' advance both. For current keys 1,3 and trend keys 1,2, the steps are: pair 1; add trend 2;
    ''' skip current 3 once the trend rows run out. Duplicate keys pair one-to-one in order, and
    ''' extras on either side are treated as unmatched.
    ''' </summary>
    Private Sub DodajMerge(ByVal NovaTab As DataTable, ByRef iTekVo As Integer, ByRef iTekOd As Integer, _
                           ByVal wKolkuVoRows As Integer, ByVal wKolkuOdRows As Integer, ByRef wKolkuNoviRows As Integer, _
                           ByVal VoRows() As DataRow, ByVal OdRows() As DataRow, ByRef NoviRows() As DataRow, _
                           ByVal wacTrendKlucInt() As Integer, ByVal wTrendKlucKolku As Integer, ByVal wPrefix As String, _
                           ByVal wKolkuKoloni As Integer, ByVal wacNormalColumns() As String, ByVal wKolkuNormalColumns As Integer, _
                           ByVal wacTrendOpstiPolinja() As String, ByVal wTrendOpstiPolinjaKolku As Integer)
        Dim i As Integer
        Dim TekStatus, VoVred, OdVred As String
        Dim iRazlika As Integer

        'proveri
        If (iTekVo >= wKolkuVoRows) Then
            DodajNovRow(NovaTab, iTekOd, OdRows, wKolkuNoviRows, NoviRows, _
                         wacTrendKlucInt, wTrendKlucKolku, wPrefix, wKolkuKoloni, wacNormalColumns, wKolkuNormalColumns, _
                         wacTrendOpstiPolinja, wTrendOpstiPolinjaKolku)
            iTekOd = iTekOd + 1
            Exit Sub
        ElseIf (iTekOd >= wKolkuOdRows) Then
            iTekVo = iTekVo + 1
            Exit Sub
        End If
        TekStatus = "="
        For i = 0 To wTrendKlucKolku - 1
            ' Keys are read by column position in both tables and compared by typed value, or as
            ' text for strings, so the key columns must sit at the same positions in the current
            ' and trend tables.
            iRazlika = SporediKluc(VoRows(iTekVo).Item(wacTrendKlucInt(i)), OdRows(iTekOd).Item(wacTrendKlucInt(i)))
            ' The first key column that differs decides the order; later key columns are compared
            ' only while earlier ones are equal.
            If iRazlika > 0 Then
                TekStatus = ">"
                Exit For
            ElseIf iRazlika < 0 Then
                TekStatus = "<"
                Exit For
            End If
        Next

        If TekStatus = ">" Then
            DodajNovRow(NovaTab, iTekOd, OdRows, wKolkuNoviRows, NoviRows, _
                         wacTrendKlucInt, wTrendKlucKolku, wPrefix, wKolkuKoloni, wacNormalColumns, wKolkuNormalColumns, _
                         wacTrendOpstiPolinja, wTrendOpstiPolinjaKolku)
            iTekOd = iTekOd + 1
        ElseIf TekStatus = "<" Then
            iTekVo = iTekVo + 1
        Else
            ZalepiEdnoDoDrugoRow(iTekVo, iTekOd, VoRows, OdRows, wPrefix, wacNormalColumns, wKolkuNormalColumns)
            iTekOd = iTekOd + 1
            iTekVo = iTekVo + 1
        End If

    End Sub
    ''' <summary>
    ''' Only the sign of the result is used. Typed comparison applies only when both values are
    ''' non-null and non-string, the first is not DBNull, both have the same runtime type and the
    ''' type is comparable. So 10 and 9 compare as numbers and give 1.
    ''' </summary>
    Private Shared Function SporediKluc(ByVal VoObj As Object, ByVal OdObj As Object) As Integer
        If (VoObj IsNot Nothing) AndAlso (OdObj IsNot Nothing) AndAlso (Not TypeOf VoObj Is String) _
           AndAlso (Not IsDBNull(VoObj)) AndAlso (VoObj.GetType Is OdObj.GetType) AndAlso (TypeOf VoObj Is IComparable) Then
            Return CType(VoObj, IComparable).CompareTo(OdObj)
        End If
        ' Everything else is compared as text, where "10" sorts before "9".
        Dim VoVred As String = Konv.ObjVoStr(VoObj)
        Dim OdVred As String = Konv.ObjVoStr(OdObj)
        If VoVred > OdVred Then Return 1
        If VoVred < OdVred Then Return -1
        Return 0
    End Function
End Class
