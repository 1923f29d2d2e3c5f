' Draws barcodes for the label form onto a Graphics surface. PecBarKod encodes a digit string as
' symbols from aSiteCode drawn by PecElement, closed by a weighted mod-103 check symbol.
' KreirajEAN13 and KreirajEAN8 draw LeftHand_Odd, LeftHand_Even and Right_Hand patterns through
' PecatiEAN and append a computed check digit. Kreiraj128B and KreirajGS1 build one string of 1/0
' modules from Code_B and pass it to Pecati128B. PecElement and PecatiEAN move the caller's x by
' reference, so each pattern starts where the previous one ended.
Partial Public Class PecEtik
    Inherits System.Windows.Forms.Form

    '-- LeftHand_Odd contains the barcode data -
    '-- for the LEFT hand codes
    '-- LeftHand_Even contains the barcode data -
    '-- for the LEFT hand codes
    '-- Right_Hand contains the barcode data -
    '-- for the Right hand codes

    '-- Parity contains the parity for the EAN/UPC-A code, which   
    '-- encodes which method (odd/even) is used to encode the left-
    '-- hand side, for each value of the first digit.

    Private Sub PecBarKod(ByVal gr As Graphics, ByVal Kodot As String, ByVal x As Integer, ByVal y As Integer)
        Dim ac() As Integer
        Dim s, zd As String
        Dim wSuma, w As Integer
        Dim DaliZajakajNaPocetok, DaliZajakajNaSredina As Boolean
        Dim wChar As Integer

        wChar = 0
        ' Any character other than a digit or Chr(29) makes the method draw nothing at all.
        If Not SamoNumerici(Kodot) Then
            Return
        End If

        Dim fx As Single = x
        Dim fy As Single = y
        ' wSuma starts at 105 and wChar at 0. Start, check, stop and terminator are drawn with
        ' Suma 0, which keeps them out of the sum. Data symbols get weights 1, 2, 3… because
        ' PecElement increments wChar before using it.
        PecElement(gr, fx, fy, aStartC, 0, 0)

        wSuma = 105
        s = Kodot
        ' Each pass consumes one token: a leading Chr(29), a single digit followed by Chr(29), or
        ' otherwise two digits (or the last digit alone when only one is left). Example: "12345"
        ' gives "12", "34", "5".
        Do While s.Trim() <> ""
            DaliZajakajNaPocetok = False
            DaliZajakajNaSredina = False
            If s.StartsWith(Chr(29)) Then
                DaliZajakajNaPocetok = True
                zd = s.Substring(0, 1)
                s = s.Substring(1)
            Else
                If s.Length > 1 Then
                    ' The Chr(29) stays in s, so the next pass handles it as a leading separator,
                    ' drawn as value 102.
                    If s.Substring(1, 1) = Chr(29) Then
                        zd = s.Substring(0, 1)
                        s = s.Substring(1)
                        DaliZajakajNaSredina = True
                    Else
                        zd = s.Substring(0, 2)
                        s = s.Substring(2)
                    End If
                Else
                    zd = s.Substring(0, 1)
                    s = ""
                End If
            End If

            If DaliZajakajNaPocetok Then
                ac = OdrediOdNiza(102)
                If ac IsNot Nothing Then
                    PecElement(gr, fx, fy, ac, wSuma, wChar)
                End If
            ElseIf zd.Length = 1 Then
                ' A lone digit is drawn as aShiftB followed by the value 16 plus the digit; 7
                ' becomes 23. aShiftC follows only when a separator comes next.
                PecElement(gr, fx, fy, aShiftB, wSuma, wChar)
                ac = OdrediOdNiza(16 + Convert.ToInt32(zd))
                If ac IsNot Nothing Then
                    PecElement(gr, fx, fy, ac, wSuma, wChar)
                End If
                If DaliZajakajNaSredina Then
                    PecElement(gr, fx, fy, aShiftC, wSuma, wChar)
                End If
            Else
                ' Two digits become one symbol whose value is the pair read as a number, 00 to 99.
                ac = OdrediOdNiza(Convert.ToInt32(zd))
                If ac IsNot Nothing Then
                    PecElement(gr, fx, fy, ac, wSuma, wChar)
                End If
            End If
        Loop

        ' Example for "1234": 105 + 12×1 + 34×2 = 185, and 185 Mod 103 = 82 selects the check
        ' symbol. Shift symbols and separators are weighted and summed the same way.
        w = wSuma Mod 103
        ac = OdrediOdNiza(w)
        PecElement(gr, fx, fy, ac, 0, 0)
        PecElement(gr, fx, fy, aStop, 0, 0)
        PecElement(gr, fx, fy, aTerm, 0, 0)

        Dim FFont As System.Drawing.Font
        ' The readable line sits under the bars, at the bar height in use plus bOffYPredCovecki,
        ' in a font two points smaller than bGoleminaFont. Any Chr(29) in Kodot is passed to
        ' DrawString unchanged.
        If bDaliCoveckiZnaci Then
            FFont = New Font(bImeFont, bGoleminaFont - 2)
            If iVisBar > 0 Then
                gr.DrawString(Kodot, FFont, Brushes.Black, x, y + iVisBar + bOffYPredCovecki)
            Else
                gr.DrawString(Kodot, FFont, Brushes.Black, x, y + bVisinaLenta + bOffYPredCovecki)
            End If
            FFont.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' acElem(0) is the element's value, which is the search key in aSiteCode. Indexes 1–6 hold
    ''' three bars as (start module counted from 1, width in modules) pairs. Every element advances
    ''' x by bFixKolkuElem modules, whatever its bars cover.
    ''' </summary>
    Private Sub PecElement(ByVal gr As Graphics, ByRef x As Single, ByVal y As Single, ByVal acElem() As Integer, ByRef Suma As Integer, ByRef Reden As Integer)
        Dim wPom As Single
        Dim fSirina, fVisina, wPom2 As Single

        fSirina = bSirinaElem
        If iSirBar > 0 Then fSirina = iSirBar

        fVisina = bVisinaLenta
        If iVisBar > 0 Then fVisina = iVisBar

        ' Example: with fSirina 2, the pair (3, 2) draws a bar starting at x + 4 that is 4 wide. A
        ' width of 0 draws nothing, because PecLenta skips it.
        wPom2 = (acElem(1) - 1) * fSirina
        wPom = acElem(2) * fSirina
        PecLenta(gr, x + wPom2, y, wPom, fVisina)

        wPom2 = (acElem(3) - 1) * fSirina
        wPom = acElem(4) * fSirina
        PecLenta(gr, x + wPom2, y, wPom, fVisina)

        wPom2 = (acElem(5) - 1) * fSirina
        wPom = acElem(6) * fSirina
        PecLenta(gr, x + wPom2, y, wPom, fVisina)

        x = x + (bFixKolkuElem * fSirina)
        ' Only a positive Suma is updated: the position counter goes up first, then value ×
        ' position is added.
        If Suma > 0 Then
            Reden = Reden + 1
            Suma = Suma + (acElem(0) * Reden)
        End If
    End Sub

    Private Sub PecLenta(ByVal gr As Graphics, ByVal x As Single, ByVal y As Single, ByVal Sirina As Single, ByVal Visina As Single)
        If Sirina > 0 Then
            gr.FillRectangle(Brushes.Black, x, y, Sirina, Visina)
        End If
    End Sub

    ''' <summary>
    ''' Linear search on element 0 of each aSiteCode row. A value with no matching row returns
    ''' Nothing.
    ''' </summary>
    Private Function OdrediOdNiza(ByVal wCode As Integer) As Integer()
        Dim i As Integer

        For i = 0 To UBound(aSiteCode)
            If aSiteCode(i)(0) = wCode Then
                Return aSiteCode(i)
            End If
        Next

        Return Nothing
    End Function

    Private Function SamoNumerici(ByVal Kodot As String) As Boolean
        Dim s As String
        Dim i As Integer
        For i = 0 To Kodot.Length - 1
            s = Kodot.Substring(i, 1)
            If s < "0" OrElse s > "9" Then
                If s <> Chr(29) Then
                    Return False
                End If
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Accepts 12 digits, or 13 where the last is a given check digit to verify. Any other length,
    ''' or a non-numeric string, draws nothing.
    ''' </summary>
    Private Sub KreirajEAN13(ByVal gr As Graphics, ByVal xstr As String, ByVal x As Integer, ByVal y As Integer _
          , ByVal Sirina As Integer, ByVal Visina As Integer, ByVal SifArt As String)
        Dim OddCar As Boolean
        Dim s As String = ""
        Dim Weight, checksum, V, wKont As Integer
        Dim KontDigit, KontDigitDat As String
        Dim DigitRedosled, xPoc As Integer
        Dim TrebaDigitRedosled As Integer
        Dim wISBN As String
        OddCar = False
        V = 0
        Weight = 0
        checksum = 0

        KontDigit = xstr
        KontDigitDat = ""

        If IsNumeric(xstr) = False Then Exit Sub

        'Len=12 ->Ako stigne 12 digiti, izracunaj kontrolen digit
        'Len=13 ->Ako stigne 13 digiti, presmetaj kontr digit i proveri go
        '        dali e validen.

        If Len(xstr) = 12 OrElse Len(xstr) = 13 Then
            If Len(xstr) = 13 Then
                'ako ima kontr digit, presmetaj go kontr digit i sporedi go so dadeniot
                KontDigitDat = Mid(xstr, 13, 1)
                xstr = Mid(xstr, 1, 12)
            End If

            If Len(xstr) <> 12 Then Exit Sub

            ' The first digit is never drawn as bars. Parity gives a letter for each of digits
            ' 2–7: "E" selects LeftHand_Even and anything else selects LeftHand_Odd.
            wISBN = Parity(Mid(xstr, 1, 1))
            Using fPrva As New Font("Tahoma", 7, FontStyle.Bold)
                gr.DrawString(Mid(KontDigit, 1, 1), fPrva, Brushes.Black _
              , x, y + Visina)
            End Using

            'Print prvo quiet zone, pa leftside guard.
            x = x + 10
            PecatiEAN("101", gr, x, y, Sirina, Visina, True)
            xPoc = x
            ' Digits are weighted from the right: the 12th gets 3, the 11th gets 1, and so on
            ' alternately. Example: "123456789012" sums 26 + 3 × 22 = 92, and 92 Mod 10 = 2, so
            ' the check digit is 8.
            For V = 1 To Len(xstr)
                TrebaDigitRedosled = Len(xstr) + 1 - V
                If (TrebaDigitRedosled Mod 2) = 0 Then
                    checksum = checksum + Convert.ToInt32(Mid(xstr, V, 1))
                Else
                    checksum = checksum + (Convert.ToInt32(Mid(xstr, V, 1)) * 3)
                End If


                ' The centre guard goes in before digit 8. The x after it is kept so the
                ' right-hand digit text lines up under its bars.
                If V = 8 Then
                    PecatiEAN("01010", gr, x, y, Sirina, Visina, True)
                    DigitRedosled = x
                End If

                wKont = CInt(Mid(xstr, V, 1))
                ' Digits 2–7 use the parity-chosen left patterns and digits 8–12 use Right_Hand.
                ' Digit 1 only selects the parity.
                If (V > 1) And (V < 8) Then
                    s = IIf(Mid(wISBN, V - 1, 1) = "E", LeftHand_Even(wKont), LeftHand_Odd(wKont))
                    PecatiEAN(s, gr, x, y, Sirina, Visina, False)
                ElseIf V > 1 And V >= 8 Then
                    s = Right_Hand(wKont)
                    PecatiEAN(s, gr, x, y, Sirina, Visina, False)
                End If
            Next

            wKont = (checksum Mod 10)
            If wKont <> 0 Then Weight = 10 - wKont
            KontDigit = KontDigit & Weight
            ' A mismatched given check digit shows a message and skips the check digit, the right
            ' guard and the digit text. Bars already drawn stay on the surface.
            If KontDigitDat <> "" AndAlso KontDigitDat <> CStr(Weight) Then
                MessageBox.Show("Nevaliden kontrolen broj vo barkodot za artikal: " + SifArt)
            Else
                s = Right_Hand(Weight)
                PecatiEAN(s, gr, x, y, Sirina, Visina, False)

                'print the rightside guard
                PecatiEAN("101", gr, x, y, Sirina, Visina, True)

                Using fTekst As New Font("Tahoma", 7, FontStyle.Bold)
                    gr.DrawString(Mid(KontDigit, 2, 6), fTekst, Brushes.Black _
                   , xPoc, y + Visina)

                    gr.DrawString(Mid(KontDigit, 8, 6), fTekst, Brushes.Black _
                   , DigitRedosled, y + Visina)
                End Using

            End If
        End If
    End Sub

    ''' <summary>
    ''' Needs exactly 7 digits and appends the computed eighth. No quiet-zone offset or leading
    ''' digit text is drawn here.
    ''' </summary>
    Private Sub KreirajEAN8(ByVal gr As Graphics, ByVal xstr As String, ByVal x As Integer, ByVal y As Integer, ByVal Sirina As Integer, ByVal Visina As Integer)
        Dim OddCar As Boolean
        Dim s As String = ""
        Dim Weight, checksum, V, wKont As Integer
        Dim KontDigit As String
        Dim DigitRedosled, xPoc As Integer
        Dim TrebaDigitRedosled As Integer
        Dim wISBN As String
        OddCar = False
        V = 0
        Weight = 0
        checksum = 0

        KontDigit = xstr
        If Len(xstr) <> 7 Then Exit Sub

        wISBN = Parity(Mid(xstr, 1, 1))
        PecatiEAN("101", gr, x, y, Sirina, Visina, True)
        xPoc = x
        ' Weights run from the right: for 7 digits, positions 1, 3, 5 and 7 get 3, and positions
        ' 2, 4 and 6 get 1. Example: "1234567" gives 3 × 16 + 12 = 60, remainder 0, so the check
        ' digit is 0.
        For V = 1 To Len(xstr)
            TrebaDigitRedosled = Len(xstr) + 1 - V
            If (TrebaDigitRedosled Mod 2) = 0 Then
                checksum = checksum + Convert.ToInt32(Mid(xstr, V, 1))
            Else
                checksum = checksum + (Convert.ToInt32(Mid(xstr, V, 1)) * 3)
            End If

            ' The centre guard goes in before digit 5. Digits 1–4 always use LeftHand_Odd and
            ' digits 5–7 use Right_Hand.
            If V = 5 Then
                PecatiEAN("01010", gr, x, y, Sirina, Visina, True)
                DigitRedosled = x
            End If

            wKont = CInt(Mid(xstr, V, 1))
            If (V < 5) Then
                s = LeftHand_Odd(wKont)
                PecatiEAN(s, gr, x, y, Sirina, Visina, False)
            ElseIf V >= 5 Then
                s = Right_Hand(wKont)
                PecatiEAN(s, gr, x, y, Sirina, Visina, False)
            End If

        Next

        wKont = (checksum Mod 10)
        If wKont <> 0 Then Weight = 10 - wKont
        KontDigit = KontDigit & Weight
        s = Right_Hand(Weight)
        PecatiEAN(s, gr, x, y, Sirina, Visina, False)

        'print the rightside guard
        PecatiEAN("101", gr, x, y, Sirina, Visina, True)

        Using fTekst As New Font("Tahoma", 7, FontStyle.Bold)
            ' Digits 1–4 are printed under the left half, and digits 5–8, including the check
            ' digit, under the right half.
            gr.DrawString(Mid(KontDigit, 1, 4), fTekst, Brushes.Black _
           , xPoc, y + Visina)

            gr.DrawString(Mid(KontDigit, 5, 4), fTekst, Brushes.Black _
           , DigitRedosled, y + Visina)
        End Using
    End Sub

    ''' <summary>
    ''' Draws one bar per "1", each Sirina wide, and moves the caller's x by Sirina for every
    ''' character, so "101" advances 3 × Sirina. A blank pattern draws nothing and leaves x
    ''' unchanged. Guards are drawn 10 units taller.
    ''' </summary>
    Private Sub PecatiEAN(ByVal strBarKod As String, ByVal gr As Graphics, ByRef x As Integer, ByRef y As Integer _
      , ByVal Sirina As Integer, ByVal Visina As Integer, ByVal DodajVisina As Boolean)
        Dim i, wVisina As Integer
        wVisina = Visina

        If strBarKod.Trim() = "" Then Exit Sub

        If DodajVisina = True Then
            wVisina = Visina + 10
        End If

        For i = 1 To Len(strBarKod)
            If (Mid(strBarKod, i, 1) = "1") Then
                PecLenta(gr, x, y, Sirina, wVisina)
            End If
            x = x + Sirina
        Next

    End Sub

    ''' <summary>
    ''' Works like Kreiraj128B, with three differences: the sum starts at 206, data weights start at
    ''' 2 instead of 1, and a "|" is written as the same 11-module pattern that follows the start
    ''' pattern, with value 102.
    ''' </summary>
    Private Sub KreirajGS1(ByVal gr As Graphics, ByVal xstr As String, ByVal x As Single, ByVal y As Single _
     , ByVal Sirina As Single, ByVal Visina As Single)
        Dim i, j As Integer
        Dim wChar, wBarKod, wKont As String
        Dim Checksum As Integer
        Dim wsSegment As String
        If Len(xstr) = 0 Then Exit Sub

        'Cekor 1 : Start B Encoding -> Start B
        checksum = 206

        'Cekor 2 : Data Encoding -> Code 128 Severnoamerikanski set
        For i = 1 To Len(xstr)
            wBarKod = Mid(xstr, i, 1)

            If wBarKod = "|" Then
                wsSegment &= "11110101110"
                ' Example: a "|" at position 3 adds 4 × 102 = 408.
                checksum += ((i + 1) * 102)
            Else

                ' Any other character's value is its zero-based position in sKarakteri, weighted
                ' by its position plus one.
                j = InStr(sKarakteri, wBarKod)
                wsSegment &= Code_B(j - 1)
                checksum += ((i + 1) * (j - 1))
            End If

        Next

        'Cekor 4 : Kontrolen digit
        checksum = checksum Mod 103
        wKont = Code_B(checksum)

        '' Pecatenje:
        wBarKod = "1101001000011110101110" & wsSegment & wKont & _
          "1100011101011"

        Pecati128B(wBarKod, gr, x, y, Sirina, Visina, xstr)
    End Sub

    Private Sub Kreiraj128B(ByVal gr As Graphics, ByVal xstr As String, ByVal x As Single, ByVal y As Single _
       , ByVal Sirina As Single, ByVal Visina As Single)
        Dim i, j As Integer
        Dim wChar, wBarKod, wKont As String
        Dim Checksum As Integer
        Dim wsSegment As String
        If Len(xstr) = 0 Then Exit Sub

        'Cekor 1 : Start B Encoding -> Start B
        checksum = 104

        'Cekor 2 : Data Encoding -> Code 128 Severnoamerikanski set
        For i = 1 To Len(xstr)
            wBarKod = Mid(xstr, i, 1)
            ' Each character's value is its zero-based position in sKarakteri, weighted by its
            ' 1-based position in xstr. Example: values 33 and 34 give 104 + 33 + 68 = 205, and
            ' 205 Mod 103 = 102 picks the check pattern from Code_B.
            j = InStr(sKarakteri, wBarKod)
            wsSegment &= Code_B(j - 1)
            checksum += (i * (j - 1))
        Next

        'Cekor 4 : Kontrolen digit
        checksum = checksum Mod 103
        wKont = Code_B(checksum)

        '' Pecatenje:
        wBarKod = "11010010000" & wsSegment & wKont & "1100011101011"

        Pecati128B(wBarKod, gr, x, y, Sirina, Visina, xstr)
    End Sub

    ''' <summary>
    ''' Each "1" becomes a bar Sirina wide, and every character moves x by Sirina. x is a local copy
    ''' here, so the caller's position is unchanged.
    ''' </summary>
    Private Sub Pecati128B(ByVal strBarKod As String, ByVal gr As Graphics, ByVal x As Single, ByVal y As Single, ByVal Sirina As Single, ByVal Visina As Single, ByVal BarKodot As String)
        Dim i As Integer
        Dim FFont As System.Drawing.Font
        FFont = New Font(bImeFont, bGoleminaFont)
        Dim xPoc As Single = x

        If strBarKod.Trim() = "" Then FFont.Dispose() : Exit Sub

        For i = 1 To Len(strBarKod)
            If (Mid(strBarKod, i, 1) = "1") Then
                PecLentaSing(gr, x, y, Sirina, Visina)
            End If
            x = x + Sirina
        Next

        ' A positive iSirBar selects the bImeFont/bGoleminaFont text; otherwise Tahoma 9 is used.
        If iSirBar > 0 Then
            gr.DrawString(BarKodot, FFont, Brushes.Black, xPoc, y + Visina)
        Else
            Using fTahoma As New Font("Tahoma", 9, FontStyle.Regular)
                gr.DrawString(BarKodot, fTahoma, Brushes.Black, xPoc, y + Visina)
            End Using
        End If
        FFont.Dispose()
    End Sub

    Private Sub PecLentaSing(ByVal gr As Graphics, ByVal x As Single, ByVal y As Single, ByVal Sirina As Single, ByVal Visina As Single)
        If Sirina > 0 Then
            gr.FillRectangle(Brushes.Black, x, y, Sirina, Visina)
        End If
    End Sub

    ''' <summary>
    ''' One entry per printed label. Copies of the same article are separate entries holding the
    ''' same values.
    ''' One element per printed label, not per article; an article asked for twice appears as two
    ''' equal elements.
    ''' </summary>
    Private Structure TekstEtiketa
        Public bSif_art As String
        Public bImeart As String
        Public bImeArt2 As String
        Public bAltImeArt As String
        Public bSif_bar As String
        Public bSif_bar2 As String
        Public bImeObj As String
        Public bCena As Double
        Public bCena2 As Double
        Public bCenaBezDDV As Double
        Public bCenaSoDDV As Double
        Public bCenaPak As Double
        Public bImaKomerc As Double
        Public bImaBroevi As Double
        Public bDDVProc As Double
        Public bDogCena As Double
        Public bMalCena As Double
        Public bGotCena As Double
        Public bSpeCena As Double
        Public bDatRok As String
        Public bDeklArt As String
        Public bEdMera As String
        Public bImePodg As String
        Public bStaraCena As Double
        Public bStaraCenaBezDDV As Double
        Public bStaraCenaSoDDV As Double
        Public bStaraCenaPak As Double
        Public bStaraMalCena As Double
        Public bStaraDogCena As Double
        Public bCenaSoDDVA As Double
        Public bCenaVal As Double
    End Structure
End Class
