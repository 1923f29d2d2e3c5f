' Stand-in for PrnDraft (DraftPrn / DraftPrnClass), the maker's driver for dot-matrix ("draft")
' printers. It lays out the lines it is given on pages (positions in millimetres from the top
' left of the form, the form's size in twips from PostaviPrinter) and, on ZavrsiPrinter, prints
' them through System.Drawing.Printing on the named printer. When the environment variable
' PRNDRAFT_FILE names a file, the pages are appended to that file as plain text instead
' (one form feed between pages).

Namespace Global.PrnDraft

    Public Class DraftPrn

        ' Line height of the draft fonts: 6 lines per inch.
        Private Const DraftRed As Single = 25.4F / 6
        Private Const MmVoPt As Single = 72 / 25.4F

        Private Class Stavka
            Public X, Y As Single
            Public Tekst As String
            Public Pismo As Font
            Public Slika As Image
        End Class

        Private bPrinter As String = ""
        Private bVisina As Integer = 16838   ' twips, A4 until PostaviPrinter
        Private bSirina As Integer = 11906
        Private ReadOnly bStrani As New List(Of List(Of Stavka)) From {New List(Of Stavka)}
        Private bY As Single = 0
        Private bPismo As Font = DraftFont("Normal")
        Private bDraft As Boolean = True

        ''' <summary>Printer name (the default printer when blank) and the form's height and width in twips.</summary>
        Public Sub PostaviPrinter(ByVal ImePrinter As String, ByVal Visina As Short, ByVal Sirina As Short)
            bPrinter = If(ImePrinter, "").Trim
            If Visina > 0 Then bVisina = Visina
            If Sirina > 0 Then bSirina = Sirina
        End Sub

        ''' <summary>Draft fonts: Normal (10 cpi), Elt (12 cpi), Cond15 (15 cpi), Condensed (17 cpi),
        ''' Cond20 (20 cpi), Zdebeleni (bold 10 cpi). Another name keeps the current font.</summary>
        Public Sub PostaviFont(ByVal ImeFont As String)
            Dim f As Font = DraftFont(ImeFont)
            If f IsNot Nothing Then
                bPismo = f
                bDraft = True
            End If
        End Sub

        ''' <summary>A printer (graphic) font by name and size in points, for titles.</summary>
        Public Sub PostaviNeDraftFont(ByVal ImeFont As String, ByVal Golemina As Single)
            bPismo = New Font(ImeFont, Golemina)
            bDraft = False
        End Sub

        Private Shared Function DraftFont(ByVal ime As String) As Font
            ' A monospaced character is 0.6 em wide, so n cpi is 120 / n points.
            Select Case If(ime, "").Trim.ToLower
                Case "normal" : Return New Font(FontFamily.GenericMonospace, 12.0F)
                Case "elt" : Return New Font(FontFamily.GenericMonospace, 10.0F)
                Case "cond15" : Return New Font(FontFamily.GenericMonospace, 8.0F)
                Case "condensed" : Return New Font(FontFamily.GenericMonospace, 7.06F)
                Case "cond20" : Return New Font(FontFamily.GenericMonospace, 6.0F)
                Case "zdebeleni" : Return New Font(FontFamily.GenericMonospace, 12.0F, FontStyle.Bold)
            End Select
            Return Nothing
        End Function

        Private Function VisRed() As Single
            If bDraft Then Return DraftRed
            Return bPismo.GetHeight(25.4F)
        End Function

        ''' <summary>Prints the text at X mm on the current line and moves to the next line.</summary>
        Public Sub PecatiRed(ByVal X As Single, ByVal Tekst As String)
            bStrani(bStrani.Count - 1).Add(New Stavka With {.X = X, .Y = bY, .Tekst = If(Tekst, ""), .Pismo = bPismo})
            bY += VisRed()
        End Sub

        ''' <summary>Prints the text at X, Y mm; the current line stays where it is.</summary>
        Public Sub PecXY0(ByVal X As Single, ByVal Y As Single, ByVal Tekst As String)
            bStrani(bStrani.Count - 1).Add(New Stavka With {.X = X, .Y = Y, .Tekst = If(Tekst, ""), .Pismo = bPismo})
        End Sub

        Public Sub SkokniRed()
            bY += VisRed()
        End Sub

        ''' <summary>Moves the current line down by Mm millimetres.</summary>
        Public Sub DodajProred(ByVal Mm As Single)
            bY += Mm
        End Sub

        Public Sub PostaviY(ByVal Y As Single)
            bY = Y
        End Sub

        ''' <summary>Gives the current line's position from the top of the form, in mm.</summary>
        Public Sub PozicijaPoY(ByRef Y As Single)
            Y = bY
        End Sub

        Public Sub NovaStrana()
            bStrani.Add(New List(Of Stavka))
            bY = 0
        End Sub

        ''' <summary>The picture file at X, Y mm, at its own size.</summary>
        Public Sub PecatiLogo(ByVal Pateka As String, ByVal X As Single, ByVal Y As Single)
            bStrani(bStrani.Count - 1).Add(New Stavka With {.X = X, .Y = Y, .Slika = Image.FromFile(Pateka)})
        End Sub

        ''' <summary>Sends the pages out and starts afresh. The callers pass 0 and "": the two
        ''' arguments change nothing here.</summary>
        Public Sub ZavrsiPrinter(ByVal Param1 As Integer, ByVal Param2 As String)
            Dim dat As String = Environment.GetEnvironmentVariable("PRNDRAFT_FILE")
            If Not String.IsNullOrEmpty(dat) Then
                VoDatoteka(dat)
            Else
                Pecati()
            End If
            bStrani.Clear()
            bStrani.Add(New List(Of Stavka))
            bY = 0
        End Sub

        Private Sub Pecati()
            Using pd As New System.Drawing.Printing.PrintDocument
                pd.DocumentName = "Draft"
                If bPrinter <> "" Then pd.PrinterSettings.PrinterName = bPrinter
                ' Twips to hundredths of an inch.
                pd.DefaultPageSettings.PaperSize = New System.Drawing.Printing.PaperSize("Draft", CInt(bSirina / 14.4), CInt(bVisina / 14.4))
                pd.DefaultPageSettings.Margins = New System.Drawing.Printing.Margins(0, 0, 0, 0)
                Dim str As Integer = 0
                AddHandler pd.BeginPrint, Sub(s, e) str = 0
                AddHandler pd.PrintPage,
                    Sub(s As Object, e As System.Drawing.Printing.PrintPageEventArgs)
                        ' Drawing in points (Mono places text in points whatever the page unit).
                        e.Graphics.PageUnit = GraphicsUnit.Point
                        For Each st As Stavka In bStrani(str)
                            If st.Slika IsNot Nothing Then
                                e.Graphics.DrawImage(st.Slika, st.X * MmVoPt, st.Y * MmVoPt)
                            Else
                                e.Graphics.DrawString(st.Tekst, st.Pismo, Brushes.Black, st.X * MmVoPt, st.Y * MmVoPt)
                            End If
                        Next
                        str += 1
                        e.HasMorePages = str < bStrani.Count
                    End Sub
                pd.Print()
            End Using
        End Sub

        ' Each line of text sits at its row (6 per inch) and its column (10 per inch); pictures are left out.
        Private Sub VoDatoteka(ByVal dat As String)
            Dim sb As New System.Text.StringBuilder
            For s As Integer = 0 To bStrani.Count - 1
                If s > 0 Then sb.Append(vbFormFeed)
                Dim redovi As New SortedDictionary(Of Integer, System.Text.StringBuilder)
                For Each st As Stavka In bStrani(s)
                    If st.Slika IsNot Nothing Then Continue For
                    Dim r As Integer = CInt(Math.Round(st.Y / DraftRed))
                    Dim k As Integer = Math.Max(0, CInt(Math.Round(st.X / 2.54)))
                    If Not redovi.ContainsKey(r) Then redovi(r) = New System.Text.StringBuilder
                    Dim red As System.Text.StringBuilder = redovi(r)
                    If red.Length < k Then red.Append(" "c, k - red.Length)
                    If red.Length > k Then red.Remove(k, Math.Min(st.Tekst.Length, red.Length - k))
                    red.Insert(k, st.Tekst)
                Next
                Dim tek As Integer = 0
                For Each r As KeyValuePair(Of Integer, System.Text.StringBuilder) In redovi
                    Do While tek < r.Key
                        sb.AppendLine()
                        tek += 1
                    Loop
                    sb.AppendLine(r.Value.ToString.TrimEnd)
                    tek = r.Key + 1
                Next
            Next
            File.AppendAllText(dat, sb.ToString)
        End Sub
    End Class

    ''' <summary>The name the callers create (New DraftPrnClass), the same driver.</summary>
    Public Class DraftPrnClass
        Inherits DraftPrn
    End Class

End Namespace
