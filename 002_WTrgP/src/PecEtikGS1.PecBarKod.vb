' Draws linear barcodes onto a Graphics surface for labels: Code 128 with Chr(29) separators from
' per-symbol bar tables, EAN-13 from module patterns, Code 128 B from a binary string, and a
' font-based variant built as a glyph string. Small helpers turn one-letter codes into fonts,
' styles and text alignments. PecBarKod splits the input into symbols and passes each to
' PecElement, which draws three bars, moves the caller's x cursor and adds to the weighted
' checksum through ByRef arguments. Bar height and module width come from the shared VisinaBar and
' SirinaBar fields.
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Drawing.Drawing2D

Imports System
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports stdole

Partial Public Class PecEtikGS1
    Inherits System.Windows.Forms.Form


    Private Function DajFont(ByVal ImeFont As String, ByVal GolFont As Integer, ByVal FontSt As String) As Font
        Dim xFont As Font
        Dim GStil As FontStyle
        ' When bKirilica is "N", the requested face is ignored and Tahoma is always used.
        If (bKirilica = "N") Then
            ImeFont = "Tahoma"
        End If
        Try
            GStil = DajStyle(FontSt)
            xFont = New Font(ImeFont, GolFont, GStil)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            xFont = New Font(TekProm.fontTek, 10, FontStyle.Regular)
        End Try
        DajFont = xFont
    End Function

    Private Function DajStyle(ByVal FontSt As String) As FontStyle
        'Bold,Italic,Regular,Strikeout,Underline
        Dim yFont As FontStyle
        yFont = New FontStyle
        ' Only a single letter is recognised, so combinations such as "bi" fall through to
        ' Regular.
        FontSt = LCase(FontSt)
        If FontSt = "b" Then
            yFont = FontStyle.Bold
        ElseIf FontSt = "i" Then
            yFont = FontStyle.Italic
        ElseIf FontSt = "s" Then
            yFont = FontStyle.Strikeout
        ElseIf FontSt = "u" Then
            yFont = FontStyle.Underline
        Else
            yFont = FontStyle.Regular
        End If
        DajStyle = yFont
    End Function

    Private Function DajRect(ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Single) As RectangleF
        DajRect = New RectangleF(x, y, w, h)
    End Function

    Private Function DajAlligne(ByVal ha As String, ByVal va As String) As StringFormat
        Dim xalligne As New StringFormat
        If ha.ToLower = "r" Then
            xalligne.Alignment = StringAlignment.Far
        ElseIf ha.ToLower = "c" Then
            xalligne.Alignment = StringAlignment.Center
        Else
            xalligne.Alignment = StringAlignment.Near
        End If
        ' The vertical code uses "f" for Far, while the horizontal code uses "r"; any other value
        ' gives Near.
        If va.ToLower = "f" Then
            xalligne.LineAlignment = StringAlignment.Far
        ElseIf va.ToLower = "c" Then
            xalligne.LineAlignment = StringAlignment.Center
        Else
            xalligne.LineAlignment = StringAlignment.Near
        End If
        DajAlligne = xalligne
    End Function


    Private Function PecBarKod(ByVal gr As Graphics, ByVal Kodot As String, ByVal x As Single, ByVal y As Single, ByVal BarKodPrik As String, Optional ByVal DaliSSCC As String = "N") As Boolean

        'CodeC = 99
        'CodeB = 100
        'CodeA = 101
        Dim CodeSe As Boolean = True
        Dim aKod() As Integer
        Dim xx, Entir As String
        Dim CheckSum As Integer
        Dim Redosled As Integer = 0
        Dim Entirnum As Integer
        Dim DaliE As Boolean
        'na baranje mora barkodot da ima samo iznosi take se
        If Not (SamoAscii_32_127(Kodot)) Then
            PecBarKod = False
            Exit Function
        End If
        If BarKodPrik.Trim = "" Then
            BarKodPrik = Kodot
        End If
        Dim xPoz As Single = x
        Dim yPoz As Single = y
        ' The start symbol is passed a zero running sum, so PecElement adds nothing for it; its
        ' value is seeded into CheckSum as 105 on the next line.
        PecElement(gr, xPoz, yPoz, aStartC, Redosled, 0)
        CheckSum = 105
        ' CodeSe tracks whether code set C (digit pairs) is active, and the symbol begins in C.
        CodeSe = True
        xx = Kodot
        While xx.Trim <> ""
            DaliE = False
            If xx.StartsWith(Chr(29)) Then
                DaliE = True
                Entir = xx.Substring(0, 1)
                xx = xx.Substring(1)
            ElseIf xx.Length > 1 Then
                If xx.Substring(1, 1) = Chr(29) Then
                    Entir = xx.Substring(0, 1) ' vo slucaj na sledno dodeluvanje na "Chr(29)" ako prethodniot e 4 bukvi
                    xx = xx.Substring(1)
                Else
                    If Not (CifraE(xx.Substring(0, 1)) AndAlso CifraE(xx.Substring(1, 1))) Then
                        Entir = xx.Substring(0, 1)
                        xx = xx.Substring(1)
                    Else
                        If Not CodeSe Then
                            'Smeni od C vo B
                            Entir = xx.Substring(0, 1)    'Pecati eden znak od B
                            xx = xx.Substring(1)
                        Else
                            Entir = xx.Substring(0, 2)    'Pecati dva znaci od C
                            xx = xx.Substring(2)
                        End If
                    End If
                End If
            Else
                Entir = xx.Substring(0, 1)
                xx = ""
            End If
            ' Chr(29) is drawn as the symbol with value 102, and a switch back to C is made if at
            ' least four digits follow.
            If DaliE Then
                aKod = OdrediOdNiza(102)
                If Not (aKod Is Nothing) Then
                    PecElement(gr, xPoz, yPoz, aKod, CheckSum, Redosled)
                End If
                If Not (CodeSe) AndAlso SeIsplakaVoCodeC(xx) Then
                    PecElement(gr, xPoz, yPoz, aShiftC, CheckSum, Redosled)
                    CodeSe = True
                End If
            ElseIf Entir.Length = 1 Then
                ' A single character seen while in C, such as "5" before a Chr(29), first needs
                ' the switch symbol to B.
                If (CodeSe) Then
                    PecElement(gr, xPoz, yPoz, aShiftB, CheckSum, Redosled)
                End If
                ' The code B value is the ASCII code minus 32, for example "A" (65) gives 33.
                aKod = OdrediOdNiza(Convert.ToByte(Convert.ToChar(Entir)) - 32)
                If Not (aKod Is Nothing) Then
                    PecElement(gr, xPoz, yPoz, aKod, CheckSum, Redosled)
                End If
                ' After a B character, the code returns to C only when at least four digits
                ' follow, since shorter digit runs are not worth a switch symbol.
                If SeIsplakaVoCodeC(xx) Then
                    PecElement(gr, xPoz, yPoz, aShiftC, CheckSum, Redosled)
                    CodeSe = True
                Else
                    CodeSe = False
                End If
            Else
                ' A digit pair is its own C value, for example "07" gives 7.
                Entirnum = Convert.ToInt32(Entir)
                aKod = OdrediOdNiza(Entirnum)
                If Not (aKod Is Nothing) Then
                    PecElement(gr, xPoz, yPoz, aKod, CheckSum, Redosled)
                End If
            End If
        End While
        ' The check value is the weighted sum mod 103, for example "1234" gives 105 + 12×1 + 34×2
        ' = 185, and 185 mod 103 = 82. Passing zero sums keeps the check, stop and termination
        ' symbols out of the sum.
        aKod = OdrediOdNiza(CheckSum Mod 103)
        PecElement(gr, xPoz, yPoz, aKod, 0, 0)
        PecElement(gr, xPoz, yPoz, aStop, 0, 0)
        PecElement(gr, xPoz, yPoz, aTerm, 0, 0)
        Dim xfont As Font
        ' The text below the bars is sized with GFontSSCC only when the caller marks an SSCC code
        ' and SSCCBroj is "d"; otherwise BarKodBroj decides whether any text is drawn.
        If DaliSSCC = "D" AndAlso SSCCBroj.ToLower = "d" Then
            xfont = New System.Drawing.Font("Tahoma", GFontSSCC, FontStyle.Regular)
            gr.DrawString(BarKodPrik, xfont, Brushes.Black, x, y + VisinaBar + 2)
            xfont.Dispose()
        ElseIf BarKodBroj.ToLower = "d" Then
            xfont = New System.Drawing.Font("Tahoma", GFontBarKod, FontStyle.Regular)
            gr.DrawString(BarKodPrik, xfont, Brushes.Black, x, y + VisinaBar + 2)
            xfont.Dispose()
        End If

        PecBarKod = True
    End Function

    ''' <summary>
    ''' Returns True only when the string starts with at least four digits, the point at which
    ''' PecBarKod switches to digit pairs.
    ''' </summary>
    Private Function SeIsplakaVoCodeC(ByVal wString As String) As Boolean

        Dim i, wL As Integer
        wL = wString.Length
        If wL < 4 Then
            SeIsplakaVoCodeC = False
            Exit Function
        End If
        For i = 0 To 3
            If Not CifraE(wString.Substring(i, 1)) Then
                SeIsplakaVoCodeC = False
                Exit Function
            End If
        Next
        SeIsplakaVoCodeC = True
    End Function

    Private Shared Function CifraE(ByVal wChar As String) As Boolean
        ' The length test is needed because a string comparison alone would also accept
        ' multi-character strings such as "12".
        If wChar >= "0" AndAlso wChar <= "9" AndAlso wChar.Length = 1 Then
            CifraE = True
            Exit Function
        End If
        CifraE = False
    End Function

    ''' <summary>
    ''' acElem holds the symbol value at index 0, then three pairs of 1-based start module and width
    ''' in modules for the three bars. For example, a start of 3 and a width of 2 draws a bar
    ''' beginning 2 modules in and 2 modules wide.
    ''' </summary>
    Private Sub PecElement(ByVal gr As Graphics, ByRef x As Single, ByVal y As Single, ByVal acElem() As Integer, ByRef Suma As Integer, ByRef Reden As Integer)   'noviot elem=11mm
        Dim xx, yy As Single
        xx = (acElem(1) - 1) * SirinaBar
        yy = (acElem(2) * SirinaBar)
        PecLentaSing(gr, x + xx, y, yy, VisinaBar)
        xx = (acElem(3) - 1) * SirinaBar
        yy = (acElem(4) * SirinaBar)
        PecLentaSing(gr, x + xx, y, yy, VisinaBar)
        xx = (acElem(5) - 1) * SirinaBar
        yy = (acElem(6) * SirinaBar)
        PecLentaSing(gr, x + xx, y, yy, VisinaBar)
        ' Every element takes 11 modules, and the ByRef x leaves the caller's cursor at the next
        ' symbol.
        x += (11 * SirinaBar)
        ' A positive Suma adds the value times its 1-based position, counted through Reden; a zero
        ' Suma leaves both untouched.
        If Suma > 0 Then
            Reden += 1
            Suma += acElem(0) * Reden
        End If
    End Sub

    Private Sub PecLenta(ByVal gr As Graphics, ByVal x As Single, ByVal y As Single, ByVal Sirina As Integer, ByVal Visina As Integer)
        If Sirina > 0 Then
            gr.FillRectangle(Brushes.Black, x, y, Sirina, Visina)
        End If
    End Sub

    ''' <summary>
    ''' Linear search of aSiteCode for the first table whose element 0 equals the value; returns
    ''' Nothing when there is none.
    ''' </summary>
    Private Function OdrediOdNiza(ByVal wCode As Integer) As Integer()
        Dim n As Integer
        Dim aKod() As Integer
        For n = 0 To UBound(aSiteCode)
            aKod = aSiteCode(n)
            If aKod(0) = wCode Then
                OdrediOdNiza = aKod
                Exit Function
            End If
        Next
        OdrediOdNiza = Nothing
    End Function

    ''' <summary>
    ''' Accepts digits and Chr(29) only; an empty string passes.
    ''' </summary>
    Private Function SamoNumerici(ByVal Kodot As String) As Boolean
        Dim i As Integer
        Dim xx As String
        For i = 0 To Kodot.Length - 1
            xx = Kodot.Substring(i, 1)
            If (xx < "0" OrElse xx > "9") Then
                If xx <> Chr(29) Then
                    Return False
                End If
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' An empty string passes, so PecBarKod then draws only start, check (105 mod 103 = 2) and
    ''' stop.
    ''' </summary>
    Private Function SamoAscii_32_127(ByVal Kodot As String) As Boolean
        Dim i As Integer
        Dim xx As String
        For i = 0 To Kodot.Length - 1
            xx = Kodot.Substring(i, 1)
            If (xx < "!" OrElse xx > "~") Then
                If xx <> Chr(29) Then
                    Return False
                End If
            End If
        Next
        Return True
    End Function

    Private Sub KreirajEAN13(ByVal gr As Graphics, ByVal xstr As String, ByVal x As Single, ByVal y As Single)
        Dim Xcode, CheckSum, i As Integer
        Dim strParity As String = ""
        Dim Entir As String
        Dim Xoffset As Single
        Dim midx As Single
        Dim myFont As String
        Dim fontFrb As Font

        CheckSum = 0
        Xcode = 0
        Entir = xstr
        ' Only 12 data digits are accepted; the 13th, the check digit, is computed below.
        If Len(xstr) <> 12 Then Exit Sub
        ' The first digit is not drawn as bars; it selects the E/odd pattern for digits 2–7 and is
        ' printed as text left of the start guard.
        strParity = Parity(CInt(Mid(xstr, 1, 1)))

        fontFrb = New Font("Tahoma", 7, FontStyle.Bold)
        gr.DrawString(Mid(Entir, 1, 1), fontFrb, Brushes.Black, x, y + VisinaBar)
        x += 10
        PecatiEAN("101", gr, x, y, True)
        midx = x
        For i = 1 To Len(xstr)
            ' Counting from the right, weights alternate 1 and 3, so odd positions get 1 and even
            ' positions get 3. For example, 590123412345 gives 17 + 22×3 = 83, and the check digit
            ' is 10 − 3 = 7.
            If (Len(xstr) + 1 - i) Mod 2 = 0 Then
                CheckSum += Convert.ToInt32(Mid(xstr, i, 1))
            Else
                CheckSum += Convert.ToInt32(Mid(xstr, i, 1)) * 3
            End If
            ' The centre guard is drawn before the 8th digit, and its end is kept as the start of
            ' the right-hand text.
            If i = 8 Then
                PecatiEAN("01010", gr, x, y, True)
                Xoffset = x
            End If
            Xcode = CInt(Mid(xstr, i, 1))
            If i > 1 And i < 8 Then
                myFont = IIf(Mid(strParity, (i - 1), 1) = "E", LeftHand_Even(Xcode), LeftHand_Odd(Xcode))
                PecatiEAN(myFont, gr, x, y, False)
            ElseIf i > 1 And i >= 8 Then
                myFont = Right_Hand(Xcode)
                PecatiEAN(myFont, gr, x, y, False)
            End If
        Next
        Xcode = CheckSum Mod 10
        Dim Snafka As Integer = 0
        If Xcode <> 0 Then Snafka = 10 - Xcode
        Entir = Entir & Snafka
        myFont = Right_Hand(Snafka)
        PecatiEAN(myFont, gr, x, y, False)

        PecatiEAN("101", gr, x, y, True)
        If BarKodBroj.ToLower = "d" Then
            ' Digits 2–7 are printed under the left half and digits 8–13 under the right half, the
            ' latter including the computed check digit.
            gr.DrawString(Mid(Entir, 2, 6), fontFrb, Brushes.Black, midx, y + VisinaBar)
            gr.DrawString(Mid(Entir, 8, 6), fontFrb, Brushes.Black, Xoffset, y + VisinaBar)
        End If
        fontFrb.Dispose()

    End Sub

    Private Sub KreirajEAN8(ByVal gr As Graphics, ByVal xstr As String, ByVal x As Integer, ByVal y As Integer, ByVal Sirina As Integer, ByVal Visina As Integer)

    End Sub

    ''' <summary>
    ''' Each "1" in the pattern draws one module-wide bar and each character advances the caller's x
    ''' by SirinaBar; guard patterns are drawn 10 units taller.
    ''' </summary>
    Private Sub PecatiEAN(ByVal strBarKod As String, ByVal gr As Graphics, ByRef x As Single, ByRef y As Single, ByVal DodajVisina As Boolean)
        Dim i As Integer
        Dim cX As Single
        Dim cY As Single

        cY = VisinaBar
        If strBarKod.Trim = "" Then
            Exit Sub
        End If
        If DodajVisina = True Then
            cY = VisinaBar + 10
        End If
        For i = 1 To Len(strBarKod)
            If Mid(strBarKod, i, 1) = "1" Then
                PecLentaSing(gr, x, y, SirinaBar, cY)
            End If
            x += SirinaBar
        Next
    End Sub

    Private Sub Kreiraj128B(ByVal gr As Graphics, ByVal xstr As String, ByVal x As Single, ByVal y As Single, ByVal Sirina As Single, ByVal Visina As Single)
        Dim i, Pozic As Integer
        Dim CheckSum As Integer
        Dim Checksumchar As String
        Dim Entir As String
        Dim bin As String
        ' Each character's value is its 0-based position in sKarakteri, and the checksum is 104
        ' plus the value times its 1-based position, mod 103.
        If Len(xstr) = 0 Then Exit Sub
        CheckSum = 104
        For i = 1 To Len(xstr)
            Entir = Mid(xstr, i, 1)
            Pozic = InStr(sKarakteri, Entir)
            bin += Code_B(Pozic - 1)
            CheckSum += i * (Pozic - 1)
        Next
        CheckSum = CheckSum Mod 103
        Checksumchar = Code_B(CheckSum)
        ' The Code 128 start B and stop patterns are wrapped around the data and check patterns.
        bin = "11010010000" + bin + Checksumchar + "1100011101011"
        Pecati128B(bin, gr, x, y, Sirina, Visina, xstr)

    End Sub

    Private Sub Pecati128B(ByVal strBarKod As String, ByVal gr As Graphics, ByVal x As Single, ByVal y As Single, ByVal Sirina As Single, ByVal Visina As Single, ByVal BarKodot As String)
        Dim i As Integer
        Dim Xoffset As Single

        Xoffset = x
        If strBarKod.Trim = "" Then
            Exit Sub
        End If
        For i = 1 To Len(strBarKod)
            If Mid(strBarKod, i, 1) = "1" Then
                PecLentaSing(gr, x, y, Sirina, Visina)
            End If
            x = x + Sirina
        Next
    End Sub

    Private Sub PecLentaSing(ByVal gr As Graphics, ByVal x As Single, ByVal y As Single, ByVal Sirina As Single, ByVal Visina As Single)
        If Sirina > 0 Then
            gr.FillRectangle(Brushes.Black, x, y, (Sirina), (Visina))
        End If
    End Sub

    Private Sub KreirajEAN128(ByVal gr As Graphics, ByVal xstr As String, ByVal x As Single, ByVal y As Single, ByVal xstrZagr As String)
        Dim CheckSum As Integer
        Dim secRezultat As String
        Dim i As Integer
        Dim wBarKod As String
        Dim fontFrb As System.Drawing.Font


        ' The input renders as glyphs of the "Code 128" font, so bar widths come from the font,
        ' not from SirinaBar.
        wBarKod = Chr(202)

        fontFrb = New System.Drawing.Font("Code 128", GFontBarKod, FontStyle.Regular)

        secRezultat = ""

        If xstr.Trim = "" Then
            fontFrb.Dispose()
            Exit Sub
        End If
        ' Each character at index i carries weight i + 1, because the leading Chr(202) stands at
        ' position 1.
        CheckSum = 206
        Dim secSimboli As String = " !""#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~" + Chr(0) + Chr(1) + Chr(2) + Chr(3) + Chr(4) + Chr(5) + Chr(6) + Chr(7) + Chr(8) + Chr(9) + Chr(10) + Chr(255)
        If Len(xstr) > 0 Then
            ' Chr(29) separators become Chr(202), which is counted with value 102, the same value
            ' PecBarKod uses for Chr(29).
            xstr = Replace(xstr, Chr(29), Chr(202))
            For i = 1 To Len(xstr)
                If Mid(xstr, i, 1) = Chr(202) Then
                    CheckSum += (i + 1) * 102
                Else
                    ' Other values are the 0-based position in secSimboli, for example "A" gives
                    ' 33, and "A" alone gives 206 + 2×33 = 272, and 272 mod 103 = 66.
                    CheckSum += (i + 1) * (InStr(1, secSimboli, Mid(xstr, i, 1), 0) - 1)
                End If
            Next
            CheckSum = CheckSum Mod 103
            ' A check value below 95 becomes the character value + 32, for example 66 gives "b";
            ' higher values are shifted by 100.
            Dim iCheckSum As Integer = Konv.ObjVoInt(IIf(CheckSum < 95, CheckSum + 32, CheckSum + 100)) 'mora del codeC!
            secRezultat = Chr(204) + Chr(202) + xstr + Chr(iCheckSum) + Chr(206)

            gr.DrawString(secRezultat, fontFrb, Brushes.Black, x, y)
            ' The measured glyph height places the human-readable text just below the bars, where
            ' it is always drawn.
            Dim Xzm As SizeF = gr.MeasureString(secRezultat, fontFrb)
            Dim Yval As Single = Xzm.Height
            Using fontZagr As New Font("Tahoma", 7, FontStyle.Bold)
                gr.DrawString(xstrZagr, fontZagr, Brushes.Black, x + 10, y + Yval + 1)
            End Using

        End If
        fontFrb.Dispose()
    End Sub


End Class
