' Builds the pieces of a price label on a Graphics surface: the expiry text, fonts, styles,
' rectangles and alignments resolved from one-letter codes, barcodes, the default layout values
' and the article name. Barcodes come in four forms: numeric Code 128 built from a symbol table,
' EAN-13 and Code 128 B built from strings of 0/1 modules, and EAN-128 rendered as characters of a
' "Code 128" font. Every bar drawn here goes through PecLentaSing. Bar widths come from the shared
' form fields SirinaBar and VisinaBar, which EtikDefaultKoord seeds with 1 and 20. The
' table-driven and pattern-driven routines move along the label by passing the x coordinate ByRef,
' so each drawn element advances the next one's position.
Imports System.Drawing.Drawing2D

Partial Public Class PecEtikNov
    Inherits System.Windows.Forms.Form

    ''--------------------------
    ''Parametri za etiketa
    'site drugi goleminni varijabli odozgora
    'Za deklaracija
    ''================================================================
    Private Function OdrTekstRok(ByVal wRokTraDen As Int32, ByVal wVoPDA As String) As String
        ' Returns an empty string for zero or negative days. When wVoPDA is "D" it returns the raw
        ' number between the two Rok texts. A value of 999 or more gives RokNeogr. Any other value
        ' is counted in months from today, so 6 prints the prefix plus today's date six months on,
        ' as dd.MM.yy.
        Dim wStrRet As String
        Dim wDatIst As Date
        If wRokTraDen <= 0 Then
            Return ""
        End If
        If wVoPDA = "D" Then
            wStrRet = RokSpecTekstPred + wRokTraDen.ToString("0") + RokSpecTekstPo
            Return wStrRet
        End If
        If wRokTraDen >= 999 Then
            wStrRet = RokNeogr
            Return wStrRet
        End If
        wDatIst = Date.Today.AddMonths(wRokTraDen)
        wStrRet = RokSpecTekstPred + wDatIst.ToString("dd.MM.yy")
        Return wStrRet
    End Function
    Private Function DajFont(ByVal ImeFont As String, ByVal GolFont As Int32, ByVal FontSt As String) As Font
        ' Exists in an Int32 and a Single size overload with identical bodies. If the font cannot
        ' be built, the error is shown and a 10-point regular TekProm.fontTek is returned, so the
        ' caller always gets a Font.
        Dim f As Font
        Dim style As System.Drawing.FontStyle
        Try
            style = DajStyle(FontSt)
            f = New Font(ImeFont, GolFont, style)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            f = New Font(TekProm.fontTek, 10, FontStyle.Regular)
        End Try
        Return f
    End Function
    Private Function DajFont(ByVal ImeFont As String, ByVal GolFont As Single, ByVal FontSt As String) As Font
        Dim f As Font
        Dim style As System.Drawing.FontStyle
        Try
            style = DajStyle(FontSt)
            f = New Font(ImeFont, GolFont, style)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            f = New Font(TekProm.fontTek, 10, FontStyle.Regular)
        End Try
        Return f
    End Function
    Private Function DajStyle(ByVal FontSt As String) As System.Drawing.FontStyle
        ' Reads only the single letters b, i, s or u, in either case, and gives exactly one style.
        ' Anything else, including combinations such as "bi" or an empty string, gives Regular.
        Dim style As System.Drawing.FontStyle
        style = New System.Drawing.FontStyle
        FontSt = LCase(FontSt)
        If FontSt = "b" Then
            style = FontStyle.Bold
        ElseIf FontSt = "i" Then
            style = FontStyle.Italic
        ElseIf FontSt = "s" Then
            style = FontStyle.Strikeout
        ElseIf FontSt = "u" Then
            style = FontStyle.Underline
        Else
            style = FontStyle.Regular
        End If
        Return style
    End Function
    Private Function DajRect(ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Single) As RectangleF
        Dim rt As System.Drawing.RectangleF
        rt = New RectangleF(x, y, w, h) 'x,y,w,h
        Return rt
    End Function
    Private Function DajAlligne(ByVal ha As String, ByVal va As String) As StringFormat
        ' Horizontal "r" gives Far and "c" gives Center; vertical "f" gives Far and "c" gives
        ' Center. Every other letter, in any case, falls back to Near.
        Dim pStrF As New StringFormat
        If ha.ToLower = "r" Then
            pStrF.Alignment = StringAlignment.Far
        ElseIf ha.ToLower = "c" Then
            pStrF.Alignment = StringAlignment.Center
        Else
            pStrF.Alignment = StringAlignment.Near
        End If
        If va.ToLower = "f" Then
            pStrF.LineAlignment = StringAlignment.Far
        ElseIf va.ToLower = "c" Then
            pStrF.LineAlignment = StringAlignment.Center
        Else
            pStrF.LineAlignment = StringAlignment.Near
        End If
        Return pStrF
    End Function
    Private Sub PecBarKod(ByVal gr As Graphics, ByVal Kodot As String, ByVal x As Single, ByVal y As Single)
        Dim acElement() As Int32
        Dim strPom As String
        Dim strPom1 As String
        Dim aSuma As Int32
        Dim aReden As Int32
        Dim aSo1 As Single
        Dim aSo2 As Single
        Dim aRet As Int32
        aRet = 0
        ' Only digits are encoded. An empty string still passes this check and prints just start,
        ' check, stop and terminator, with a check value of 105 Mod 103 = 2.
        If Not SamoNumerici(Kodot) Then
            Exit Sub
        End If
        aSo1 = x
        aSo2 = y
        ' The start element is passed zeros, so it draws and advances x but stays out of the
        ' checksum. aReden is then seeded with 105 as the sum's starting value.
        PecElement(gr, aSo1, aSo2, aStartC, 0, 0)
        ' aReden is passed as PecElement's Suma and accumulates the weighted checksum. aRet is
        ' passed as its Reden and counts the position. For "1234": 105 + 12*1 + 34*2 = 185, and
        ' 185 Mod 103 = 82 becomes the check symbol.
        aReden = 105
        strPom = Kodot
        Do While strPom.Trim <> ""
            If strPom.Length > 1 Then
                strPom1 = strPom.Substring(0, 2)
                strPom = strPom.Substring(2)
            Else
                strPom1 = strPom.Substring(0, 1)
                strPom = ""
            End If
            ' An odd trailing digit cannot form a pair, so a shift element is drawn and weighted
            ' first. The digit is then looked up as 16 plus its value, e.g. "3" becomes symbol 19.
            If strPom1.Length = 1 Then
                PecElement(gr, aSo1, aSo2, aShiftB, aReden, aRet)
                acElement = OdrediOdNiza(16 + Convert.ToInt32(strPom1))
                If Not acElement Is Nothing Then
                    PecElement(gr, aSo1, aSo2, acElement, aReden, aRet)
                End If
            Else
                acElement = OdrediOdNiza(Convert.ToInt32(strPom1))
                If Not acElement Is Nothing Then
                    PecElement(gr, aSo1, aSo2, acElement, aReden, aRet)
                End If
            End If
        Loop
        aSuma = aReden Mod 103
        acElement = OdrediOdNiza(aSuma)
        ' Check, stop and terminator are passed literal zeros so they add nothing to the sum.
        PecElement(gr, aSo1, aSo2, acElement, 0, 0)
        PecElement(gr, aSo1, aSo2, aStop, 0, 0)
        PecElement(gr, aSo1, aSo2, aTerm, 0, 0)
        If Me.BarKodBroj.ToLower = "d" Then
            Using cFont As New Font("Tahoma", GFontBarKod, FontStyle.Regular)
                gr.DrawString(Kodot, cFont, Brushes.Black, x, y + VisinaBar + 2)
            End Using
        End If
    End Sub
    Private Sub PecElement(ByVal gr As Graphics, ByRef x As Single, ByVal y As Single, ByVal acElem() As Int32, ByRef Suma As Int32, ByRef Reden As Int32)
        Dim aPomSo1 As Single
        Dim aPomSo2 As Single
        ' acElem(0) is the symbol value. Pairs 1-2, 3-4 and 5-6 give each bar's 1-based start
        ' module and width in modules. So (1,2) draws a two-module bar at x, and a zero width
        ' draws nothing because PecLentaSing skips it.
        aPomSo1 = (acElem(1) - 1) * SirinaBar
        aPomSo2 = acElem(2) * SirinaBar
        PecLentaSing(gr, x + aPomSo1, y, aPomSo2, VisinaBar)
        aPomSo1 = (acElem(3) - 1) * SirinaBar
        aPomSo2 = acElem(4) * SirinaBar
        PecLentaSing(gr, x + aPomSo1, y, aPomSo2, VisinaBar)
        aPomSo1 = (acElem(5) - 1) * SirinaBar
        aPomSo2 = acElem(6) * SirinaBar
        PecLentaSing(gr, x + aPomSo1, y, aPomSo2, VisinaBar)
        ' Every element advances x by 11 modules, whatever its bars cover.
        x = x + 11 * SirinaBar
        ' Weighting happens only when the running sum is positive, which lets callers pass 0 to
        ' draw an element without counting it.
        If Suma > 0 Then
            Reden = Reden + 1
            Suma = Suma + acElem(0) * Reden
        End If
    End Sub
    Private Sub PecLenta(ByVal gr As Graphics, ByVal x As Single, ByVal y As Single, ByVal Sirina As Int32, ByVal Visina As Int32)
        If Sirina <= 0 Then
            Exit Sub
        End If
        gr.FillRectangle(Brushes.Black, x, y, Sirina, Visina)
    End Sub
    Private Function OdrediOdNiza(ByVal wCode As Int32) As Int32()
        ' Linear search of aSiteCode for the first entry whose element 0 equals wCode. Returns
        ' Nothing if no entry matches, and callers skip drawing in that case.
        Dim aPom() As Int32
        For x As Int32 = 0 To UBound(aSiteCode, 1)
            aPom = aSiteCode(x)
            If aPom(0) = wCode Then
                Return aPom
            End If
        Next
        Return Nothing
    End Function
    Private Function SamoNumerici(ByVal Kodot As String) As Boolean
        Dim xChar As String
        For xInt As Int32 = 0 To Kodot.Length - 1
            xChar = Kodot.Substring(xInt, 1)
            ' Compares one-character strings, so anything outside "0".."9" fails.
            If xChar < "0" OrElse xChar > "9" Then
                Return False
            End If
        Next
        Return True
    End Function
    'Ova kreiranje moze PECATI EAN-13 ili UPCA
    Private Sub KreirajEAN13(ByVal gr As Graphics, ByVal xstr As String, ByVal x As Single, ByVal y As Single)
        Dim p8 As Int32 = 0
        Dim rn As Int32 = 0
        Dim n As Int32 = 0
        Dim Q As Int32 = 0
        Dim xDolu As String = ""
        Dim aPomCo1 As Single
        Dim aPomCo2 As Single
        Dim sKodot As String
        Dim sParity As String
        Dim cFont As Font
        sKodot = xstr
        ' Takes exactly 12 digits; the 13th, the check digit, is computed below. The first digit
        ' is printed as text only and picks the parity pattern used for digits 2 to 7.
        If Len(xstr) <> 12 Then
            Exit Sub
        End If
        cFont = New Font("Tahoma", 7, FontStyle.Bold)
        sParity = Parity(Mid(xstr, 1, 1)) 'iz tabelata o.k. imame po prviot br. parnost.
        gr.DrawString(Mid(sKodot, 1, 1), cFont, Brushes.Black, x, y + VisinaBar)
        ' x is a ByVal copy here, so this 10-unit gap for the leading digit does not move the
        ' caller's position.
        x = x + 10
        PecatiEAN("101", gr, x, y, True) 'startni za levata strana.
        aPomCo1 = x
        For xint As Int32 = 1 To Len(xstr)
            ' With 12 digits, odd positions get weight 1 and even positions weight 3. For
            ' 400638133393: 4+0+3+1+3+9 = 20 and 3*(0+6+8+3+3+3) = 69, total 89, so the check
            ' digit is 10 - 9 = 1.
            If ((Len(xstr) + 1 - xint) Mod 2) = 0 Then
                p8 = p8 + Convert.ToInt32(Mid(xstr, xint, 1))
            Else
                p8 = p8 + (Convert.ToInt32(Mid(xstr, xint, 1)) * 3)
            End If
            ' The centre guard is drawn just before digit 8, and its end is remembered so the
            ' right-half text lines up under the right-hand bars.
            If xint = 8 Then 'centralen za sredinata
                PecatiEAN("01010", gr, x, y, True)
                aPomCo2 = x
            End If
            ' Implicit conversion of the one-character string to Int32 relies on late binding.
            Q = Mid(xstr, xint, 1)
            If xint > 1 And xint < 8 Then
                xDolu = IIf(Mid(sParity, xint - 1, 1) = "E", LeftHand_Even(Q), LeftHand_Odd(Q))
                PecatiEAN(xDolu, gr, x, y, False)
            ElseIf xint > 1 And xint >= 8 Then
                xDolu = Right_Hand(Q)
                PecatiEAN(xDolu, gr, x, y, False)
            End If
        Next
        rn = p8 Mod 10
        ' A remainder of 0 leaves n at 0 instead of 10.
        If rn <> 0 Then
            n = 10 - rn
        End If
        sKodot = sKodot & n
        xDolu = Right_Hand(n)
        PecatiEAN(xDolu, gr, x, y, False)
        PecatiEAN("101", gr, x, y, True) 'Zavresen za nogata.
        If Me.BarKodBroj.ToLower = "d" Then
            cFont.Dispose()
            cFont = New Font("Tahoma", 7, FontStyle.Bold)
            ' Digits 2-7 go under the left half and 8-13, now including the check digit, under the
            ' right half.
            gr.DrawString(Mid(sKodot, 2, 6), cFont, Brushes.Black, aPomCo1, y + VisinaBar)
            gr.DrawString(Mid(sKodot, 8, 6), cFont, Brushes.Black, aPomCo2, y + VisinaBar)
        End If
        cFont.Dispose()
    End Sub
    Private Sub KreirajEAN8(ByVal gr As Graphics, ByVal xstr As String, ByVal x As Int32, ByVal y As Int32, ByVal Sirina As Int32, ByVal Visina As Int32)
    End Sub
    Private Sub PecatiEAN(ByVal strBarKod As String, ByVal gr As Graphics, ByRef x As Single, ByRef y As Single, ByVal DodajVisina As Boolean)
        Dim odDolu As Boolean
        Dim XSirina As Single
        odDolu = True
        ' Each character of the pattern is one module of SirinaBar, and only "1" draws a bar. x is
        ' advanced ByRef, so consecutive calls chain guard and digit patterns; a blank pattern
        ' leaves x unchanged.
        If strBarKod.Trim = "" Then
            Exit Sub
        End If
        XSirina = VisinaBar
        ' Guard patterns pass True and get bars 10 units taller, reaching below the digit bars and
        ' into the text line.
        If DodajVisina = odDolu Then 'Nemilosrdno barKodot e so producena visina
            XSirina = VisinaBar + 10
        End If

        For xInt As Int32 = 1 To Len(strBarKod)
            If Mid(strBarKod, xInt, 1) = "1" Then
                PecLentaSing(gr, x, y, SirinaBar, XSirina)
            End If
            x = x + SirinaBar
        Next
        Return
    End Sub

    'Ova kreiranje moze PECATI Code 128 format B
    Private Sub Kreiraj128B(ByVal gr As Graphics, ByVal xstr As String, ByVal x As Single, ByVal y As Single, ByVal Sirina As Single, ByVal Visina As Single)
        Dim xPos As Int32
        Dim Index As Int32
        Dim strDok As String = ""
        Dim xStrB As String
        Dim xStrBN As Int32
        Dim xKontrola As String
        Dim xBarovi As String
        If Len(xstr) = 0 Then
            Exit Sub
        End If
        xPos = 104
        For Index = 1 To Len(xstr)
            xStrB = Mid(xstr, Index, 1)
            ' InStr is 1-based, so subtracting one gives the Code 128 value used both to index
            ' Code_B and in the checksum. Every character must appear in sKarakteri.
            xStrBN = InStr(sKarakteri, xStrB) 'Najdi index na tekovniot karakter vo stringot
            strDok = strDok & Code_B(xStrBN - 1)
            ' The sum starts from the Start B value 104 and weights each value by position. Values
            ' 33 and 34 give 104 + 33 + 68 = 205, and 205 Mod 103 = 102.
            xPos += Index * (xStrBN - 1)
        Next
        xPos = xPos Mod 103  'Presmetaj ja kontrolnata cifra
        xKontrola = Code_B(xPos) 'kontolnata cifra vo formatot sto skenerot go prifakja
        ' Start B and stop module strings are fixed literals around the data and check patterns,
        ' so Pecati128B receives one continuous 0/1 string.
        xBarovi = "11010010000" & strDok & xKontrola & "1100011101011"
        Pecati128B(xBarovi, gr, x, y, Sirina, Visina, xstr)
    End Sub
    Private Sub Pecati128B(ByVal strBarKod As String, ByVal gr As Graphics, ByVal x As Single, ByVal y As Single, ByVal Sirina As Single, ByVal Visina As Single, BarKodot As String)
        Dim MermaX As Single
        ' The starting x is kept so the readable text starts under the first bar, while x itself
        ' advances one Sirina per module.
        MermaX = x
        If strBarKod.Trim = "" Then
            Exit Sub
        End If
        For xInt As Int32 = 1 To Len(strBarKod)
            If Mid(strBarKod, xInt, 1) = "1" Then
                PecLentaSing(gr, x, y, Sirina, Visina)
            End If
            x += Sirina
        Next
        Using bFont As New Font(SifArtFont, GFontBarKod, FontStyle.Bold)
            gr.DrawString(BarKodot, bFont, Brushes.Black, MermaX, y + Visina)
        End Using
        Return
    End Sub

    ''' <summary>
    ''' Every bar in this file ends here. Zero or negative widths are ignored, which is how elements
    ''' with fewer bars draw nothing for their empty slots.
    ''' </summary>
    Private Sub PecLentaSing(ByVal gr As Graphics, ByVal x As Single, ByVal y As Single, ByVal Sirina As Single, ByVal Visina As Single)
        If Sirina <= 0 Then
            Exit Sub
        End If
        gr.FillRectangle(Brushes.Black, x, y, Sirina, Visina)
    End Sub

    'Ova kreiranje moze PECATI Code 128 format A ili B
    Private Sub KreirajEAN128(ByVal gr As Graphics, ByVal xstr As String, ByVal x As Single, ByVal y As Single, ByVal xstrZagr As String)
        Dim xstrBC As String
        Dim Index As Int32
        Dim nCode As Int32
        Dim xStrB128 As String
        Dim xStart As String
        'Default e za format B
        xStart = Chr(202)
        xstrBC = ""
        Dim cFont As New Font("Code 128", GFontBarKod, FontStyle.Regular)
        If xstr.Trim = "" Then
            cFont.Dispose()
            Exit Sub
        End If
        nCode = 206
        ' Values are a character's 1-based position in this table minus one, so space is 0 and "A"
        ' is 33.
        xStrB128 = " !""#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~" & Chr(0) & Chr(1) & Chr(2) & Chr(3) & Chr(4) & Chr(5) & Chr(6) & Chr(7) & Chr(8) & Chr(9) & Chr(10) & Chr(255)
        If Len(xstr) > 0 Then
            ' Chr(29) separators in the data are turned into Chr(202), which the sum weights as
            ' value 102.
            xstr = Replace(xstr, Chr(29), Chr(202), 1)
            For Index = 1 To Len(xstr)
                If Mid(xstr, Index, 1) = Chr(202) Then
                    ' Positions are weighted by Index + 1 on top of the starting 206. A single "A"
                    ' gives 206 + 2*33 = 272, 272 Mod 103 = 66, drawn as Chr(98).
                    nCode += (Index + 1) * 102
                Else
                    nCode += (Index + 1) * (InStr(1, xStrB128, Mid(xstr, Index, 1)) - 1)
                End If
            Next
            nCode = nCode Mod 103
            ' Values below 95 map to the character 32 higher and the rest to 100 higher, so the
            ' check value becomes a glyph of the barcode font.
            Dim nCodeA As Int32 = Konv.ObjVoInt(IIf(nCode < 95, nCode + 32, nCode + 100))  'filter za B i C
            xstrBC = Chr(204) + xStart + xstr + Chr(nCodeA) + Chr(206) 'Kreira se EAN128
            'barKodot
            gr.DrawString(xstrBC, cFont, Brushes.Black, x, y)
            Dim sizeSS As SizeF
            Dim heightSS As Single
            ' The barcode's measured height places the readable xstrZagr line one unit below it.
            sizeSS = gr.MeasureString(xstrBC, cFont)
            heightSS = sizeSS.Height
            'Citliva do skener vnesena informacija
            Using zFont As New Font("Tahoma", 7, FontStyle.Bold)
                gr.DrawString(xstrZagr, zFont, Brushes.Black, x + 10, y + heightSS + 1)
            End Using
        End If
        cFont.Dispose()
    End Sub
    Private Sub EtikDefaultKoord()
        'Parametri od PEC_LJ
        Me.sPrinter = "ET" 'ova ke se dostvuva vo tekot na izvedba
        Me.sOrientation = "P" 'default = Portrait
        Me.TopMarg = 0
        Me.LeftMarg = 0
        Me.BrEtikHor = 1
        Me.BrEtikVert = 1
        ' Must follow BrEtikHor and BrEtikVert, since the label count is their product, here 1.
        bBrojacEtik = BrEtikHor * BrEtikVert
        Me.EtikHorOff = 0
        Me.EtikVertOff = 0
        ' Flags use "D" and "N". The alignment letters are read by DajAlligne and the font style
        ' letters by DajStyle.
        Me.LogoPec = "N"
        Me.EtikRamka = "N"
        Me.LogoFile = ""
        Me.LogoX = 0
        Me.LogoY = 0
        Me.LogoSir = 24
        Me.LogoVis = 24
        Me.ImePec = "D"
        Me.ImeX = 1
        Me.ImeY = 1
        Me.ImeRectW = 240
        Me.ImeRectH = 40
        Me.ImePecRamka = "N"
        Me.ImeAlligneH = "L"
        Me.ImeAlligneV = "T"
        Me.ImeFont = "Mac C Swiss"
        Me.ImeSFont = "R"
        Me.ImeGFont = 9
        Me.CenaPec = "D"
        Me.CenaValuta = "den."
        Me.CenaDecimali = 2
        Me.DenariX = 2
        Me.DenariY = 24
        Me.DenariRectW = 200
        Me.DenariRectH = 40
        Me.DenariAlligneH = "R"
        Me.DenariAlligneV = "T"
        Me.DenariFont = "Tahoma"
        Me.DenariSFont = "B"
        Me.DenariGFont = 24
        Me.PariX = 200
        Me.PariY = 20
        Me.PariRectW = 60
        Me.PariRectH = 40
        Me.PariAlligneH = "L"
        Me.PariAlligneV = "T"
        Me.PariFont = "Tahoma"
        Me.PariSFont = "B"
        Me.PariGFont = 12

        Me.StCenaPec = "D"
        Me.StCenaX = 6
        Me.StCenaY = 48
        Me.StCenaRectW = 80
        Me.StCenaRectH = 20
        Me.StCenaPecRamka = "N"
        Me.StCenaAlligneH = "L"
        Me.StCenaAlligneV = "T"
        Me.StCenaFont = "Tahoma"
        Me.StCenaSFont = "S"
        Me.StCenaGFont = 11
        Me.StCenaFormat = "###,###,###0.00"

        Me.DeklPec = "N"
        Me.DeklX = 10
        Me.DeklY = 10
        Me.DeklRectW = 210
        Me.DeklRectH = 40
        Me.DeklPecRamka = "N"
        Me.DeklAlligneH = "L"
        Me.DeklAlligneV = "B"
        Me.DeklFont = "Mac C Swiss"
        Me.DeklSFont = "R"
        Me.DeklGFont = 7
        Me.SifArtPec = "D"
        Me.SifArtX = 200
        Me.SifArtY = 90
        Me.SifArtFont = "Tahoma"
        Me.SifArtSFont = "R"
        Me.SifArtGFont = 7

        Me.BarKodPec = "D"
        Me.BarKodX = 8
        Me.BarKodY = 68
        Me.GFontBarKod = 7
        Me.BarKodTip = ""
        ' SirinaBar is the module width and VisinaBar the bar height used by every barcode routine
        ' in this file.
        Me.SirinaBar = 1
        Me.VisinaBar = 20
        Me.BarKodBroj = "D"

        'Novo za podolg format na etiketa, za tezina i stereo dekadna cena
        Me.TezinaPec = "N"
        Me.TezinaX = 6
        Me.TezinaY = 48
        Me.TezinaRectW = 80
        Me.TezinaRectH = 20
        Me.TezinaPecRamka = "N"
        Me.TezinaAlligneH = "L"
        Me.TezinaAlligneV = "T"
        Me.TezinaFont = "Tahoma"
        Me.TezinaSFont = "S"
        Me.TezinaGFont = 11
        Me.TezinaFormat = "###,###,###0.000"
    End Sub
    ''' <summary>
    ''' Returns wImeArt unchanged unless TekParam.TextilImeEtikIzvedi is "A" and the DajEdmKatBr
    ''' lookup returns True with a non-blank name.
    ''' </summary>
    Private Shared Function KondicImeArt(ByVal wSifArt As String, ByVal wImeArt As String) As String
        'ImeArtKatBr
        Dim aPomImeArt As String = ""
        Dim aPomKatBr As String = "" 'se koristi privremeno
        Dim aPomCe As Decimal = 0 'se koristi privremeno
        If TekParam.TextilImeEtikIzvedi <> "A" Then
            Return wImeArt
        End If
        If UnvMater.DajEdmKatBr(wSifArt, aPomKatBr, aPomImeArt, aPomCe) = True Then
            If aPomImeArt.Trim <> "" Then
                aPomImeArt = aPomImeArt.Trim
                ' A trimmed name over 21 characters keeps the article code on the same line after
                ' two spaces. Shorter names put the code on a new line, so a 25-character name
                ' prints as one line.
                If aPomImeArt.Length > 21 Then
                    Return aPomImeArt.Trim & "  " & wSifArt '20 + wSifArt na kraj
                Else
                    Return aPomImeArt.Trim & vbNewLine & wSifArt '10+10
                End If
            End If
        End If
        Return wImeArt
    End Function
End Class
