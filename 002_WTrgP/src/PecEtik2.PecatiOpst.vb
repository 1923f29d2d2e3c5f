' Prints product labels in a grid on each sheet through a PrintDocument, drawing text fields, a
' logo and barcodes from the KojTekstEtiketa array. PecatiOpst sets up the document and printer
' and calls Print, which raises PrintPage once per sheet. pd_PrintPage resumes at
' iBrojacDosegaVkupno and keeps the grid cell in iBrEtikHor and iBrEtikVert, form fields that
' carry over between pages. DajFont, DajStyle, DajAlligne and DajRect turn layout settings into
' drawing objects. The barcode routines share a ByRef x cursor that moves by the module width
' SirinaBar, and they draw bars VisinaBar high.
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Drawing.Printing.PageSettings
Imports System.Drawing.Design
Imports System.IO

Partial Public Class PecEtik2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds a fresh PrintDocument and starts printing. The Handles clause attaches pd_PrintPage
    ''' to whatever instance is assigned to pd, so the new document still reaches it. Koordinati
    ''' gets the label folder and bImeFajl plus .xml before any printer setting is made. Any
    ''' exception raised inside the Try block is shown in a message box instead of being thrown
    ''' further.
    ''' </summary>
    Private Sub PecatiOpst(ByVal iBrEtik As Integer)
        ' StandardPrintController prints without the progress dialog that Windows Forms shows by
        ' default.
        Dim PrintControl As New System.Drawing.Printing.StandardPrintController
        If iBrEtik < 1 Then iBrEtik = 1
        pd = New PrintDocument
        Koordinati("C:\ib\Etiketi\", bImeFajl & ".xml")
        Try
            pd.PrintController = PrintControl
            ' A non-blank combo selection overrides the printer; otherwise sPrinter keeps whatever
            ' value it already had.
            If bStampacCombo.Trim <> "" Then sPrinter = bStampacCombo.Trim
            ' Izbor na printer
            pd.PrinterSettings.PrinterName = sPrinter

            ' The comparison is case-sensitive, so only an uppercase L switches to landscape; any
            ' other value keeps the printer's default orientation.
            If sOrientation = "L" Then
                pd.DefaultPageSettings.Landscape = True
            End If

            ' IsValid is false when PrinterName does not match an installed printer, so Print is
            ' called only for a known device.
            If (pd.PrinterSettings.IsValid) Then
                pd.Print()
            Else
                MessageBox.Show("Printer is invalid.")
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Greska vo pecatenje")
        End Try
    End Sub

    ''' <summary>
    ''' Runs once per sheet. Each label from the resume index is drawn into the current grid cell,
    ''' and the loop stops when bBrojacEtik labels fill the page. Example: BrEtikHor 3, bBrojacEtik
    ''' 6, 8 labels. Page one draws indexes 0 to 5 in cells (0,0) to (2,1) and requests another
    ''' page. Page two draws 6 and 7, the loop ends early and printing stops.
    ''' </summary>
    Private Sub pd_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles pd.PrintPage
        Dim KojFont As Font, DaImaPages As Boolean = False, i, iBrojKol As Integer
        Dim gr As Graphics = e.Graphics, KojRect As RectangleF
        Dim KojAllignment As StringFormat

        ' UBound gives the last index, so the array holds iBrojKol + 1 labels; iBrojac counts only
        ' the labels placed on this page.
        iBrojKol = UBound(KojTekstEtiketa, 1)
        iBrojac = 0
        For i = iBrojacDosegaVkupno To iBrojKol


            ' Dodadi go imeto
            If ImePec.ToLower = "d" Then
                ' Every element is placed at margin + element offset + cell index times label
                ' pitch. For example, LeftMarg 10, ImeX 5, column 2 and EtikHorOff 60 give x =
                ' 135.
                KojRect = DajRect(LeftMarg + ImeX + iBrEtikHor * EtikHorOff, TopMarg + ImeY + iBrEtikVert * EtikVertOff, ImeRectW, ImeRectH)
                If ImePecRamka.ToLower = "d" Then e.Graphics.DrawRectangle(Pens.Black, LeftMarg + ImeX + iBrEtikHor * EtikHorOff, TopMarg + ImeY + iBrEtikVert * EtikVertOff, ImeRectW, ImeRectH)
                KojAllignment = DajAlligne(ImeAlligneH, ImeAlligneV)
                KojFont = DajFont(ImeFont, ImeGFont, ImeSFont)
                e.Graphics.DrawString(KojTekstEtiketa(i).bImeart.Trim, KojFont, Brushes.Black, KojRect, KojAllignment)
            End If

            ' Dodadi ja i deklaracija na cena

            If DeklPec.ToLower = "d" Then
                ' A blank declaration draws neither its text nor its frame.
                If KojTekstEtiketa(i).bDeklArt.Trim <> "" Then
                    KojRect = DajRect(LeftMarg + DeklX + iBrEtikHor * EtikHorOff, TopMarg + DeklY + iBrEtikVert * EtikVertOff, DeklRectW, DeklRectH)
                    If DeklPecRamka.ToLower = "d" Then e.Graphics.DrawRectangle(Pens.Black, LeftMarg + DeklX + iBrEtikHor * EtikHorOff, TopMarg + DeklY + iBrEtikVert * EtikVertOff, DeklRectW, DeklRectH)
                    KojAllignment = DajAlligne(DeklAlligneH, DeklAlligneV)
                    KojFont = DajFont(DeklFont, DeklGFont, DeklSFont)
                    e.Graphics.DrawString(KojTekstEtiketa(i).bDeklArt.Trim, KojFont, Brushes.Black, KojRect, KojAllignment)
                End If
            End If

            ' Cena
            If CenaPec.ToLower = "d" Then
                ' Price is normally skipped when zero, but ean128 labels always enter this branch
                ' because the box may carry only the date.
                If KojTekstEtiketa(i).bCena <> 0 OrElse bKojaEtiketa = "ean128" Then
                    KojRect = DajRect(LeftMarg + CenaX + iBrEtikHor * EtikHorOff, TopMarg + CenaY + iBrEtikVert * EtikVertOff, CenaRectW, CenaRectH)
                    If CenaPecRamka.ToLower = "d" Then e.Graphics.DrawRectangle(Pens.Black, LeftMarg + CenaX + iBrEtikHor * EtikHorOff, TopMarg + CenaY + iBrEtikVert * EtikVertOff, CenaRectW, CenaRectH)
                    KojAllignment = DajAlligne(CenaAlligneH, CenaAlligneV)
                    KojFont = DajFont(CenaFont, CenaGFont, CenaSFont)
                    If bKojaEtiketa = "ean128" Then
                        Dim VrednostCena As String = ""
                        If KojTekstEtiketa(i).bCena <> 0 Then
                            VrednostCena = VrednostCena & Format(KojTekstEtiketa(i).bCena, CenaFormat)
                        End If
                        ' Price 12 and a date give price, CRLF, CRLF, date, which leaves an empty
                        ' line between them. A zero price gives CRLF then the date, so the date
                        ' drops one line.
                        If VrednostCena <> "" AndAlso KojTekstEtiketa(i).bDatRok <> "" Then VrednostCena = VrednostCena & vbCrLf
                        If KojTekstEtiketa(i).bDatRok <> "" Then VrednostCena = VrednostCena & vbCrLf & KojTekstEtiketa(i).bDatRok
                        e.Graphics.DrawString(VrednostCena, KojFont, Brushes.Black, KojRect, KojAllignment)
                    Else
                        e.Graphics.DrawString(Format(KojTekstEtiketa(i).bCena, CenaFormat), KojFont, Brushes.Black, KojRect, KojAllignment)
                    End If
                End If
            End If


            ' Pecati bar kod
            If BarKodPec.ToLower = "d" OrElse BarKodPec.ToLower = "l" Then
                ' Flag l draws the bars and also the location text below; d draws only the bars.
                If KojTekstEtiketa(i).bSif_bar.Trim <> "" Then
                    If BarKodTip.ToLower = "e13" Then
                        'Za EAN13 
                        KreirajEAN13(gr, KojTekstEtiketa(i).bSif_bar.Trim, LeftMarg + BarKodX + iBrEtikHor * EtikHorOff, TopMarg + BarKodY + iBrEtikVert * EtikVertOff)

                    ElseIf BarKodTip.ToLower = "e128" Then
                        ' PecBarKod returns False only when the code holds characters other than
                        ' digits and Chr(29). In that case nothing is drawn and the message key is
                        ' reported.
                        If Not PecBarKod(gr, KojTekstEtiketa(i).bSif_bar.Trim, LeftMarg + BarKodX + iBrEtikHor * EtikHorOff, TopMarg + BarKodY + iBrEtikVert * EtikVertOff, KojTekstEtiketa(i).bImePodg.Trim) Then
                            Msg.Por("gr-pec-ean128")
                        End If
                    ElseIf BarKodTip.ToLower = "b128" Then
                        Kreiraj128B(gr, KojTekstEtiketa(i).bSif_bar.Trim, LeftMarg + BarKodX + iBrEtikHor * EtikHorOff, TopMarg + BarKodY + iBrEtikVert * EtikVertOff, SirinaBar, VisinaBar)
                    Else
                        ' Unknown types fall back to the Code 128 routine with no caption, and the
                        ' result is not checked.
                        PecBarKod(gr, KojTekstEtiketa(i).bSif_bar.Trim, LeftMarg + BarKodX + iBrEtikHor * EtikHorOff, TopMarg + BarKodY + iBrEtikVert * EtikVertOff, "")
                    End If
                    If BarKodPec.ToLower = "l" Then
                        Dim s1, s2 As String, Fnt2 As Font, sirl, sirk, visk, visl As Single
                        ' With LK_ removed, s2 is the first character and s1 the rest. For
                        ' example, LK_A12 gives s2 A and s1 12.
                        s1 = Mid(Replace(KojTekstEtiketa(i).bSif_bar, "LK_", ""), 2)
                        s2 = Mid(Replace(KojTekstEtiketa(i).bSif_bar, "LK_", ""), 1, 1)


                        KojFont = DajFont(ImeFont, ImeGFont, ImeSFont)
                        ' The leading character uses the name font 30 points larger than s1.
                        Fnt2 = DajFont(ImeFont, ImeGFont + 30, ImeSFont)
                        sirl = gr.MeasureString(s1, KojFont).Width
                        visl = gr.MeasureString(s1, KojFont).Height
                        sirk = gr.MeasureString(s2, Fnt2).Width
                        visk = gr.MeasureString(s2, Fnt2).Height
                        ' This check and PecZWOddelno below compare with uppercase D exactly,
                        ' unlike the other flags, which are lowercased.
                        If PecBarKod1Kar = "D" Then
                            ' Pecati 1 karakter gore
                            e.Graphics.DrawString(s2, Fnt2, Brushes.Black, LeftMarg + BarKod1KarX + iBrEtikHor * EtikHorOff, TopMarg + BarKod1KarY + iBrEtikVert * EtikVertOff)
                            ' s1 goes two units below the bars at the barcode's left edge.
                            e.Graphics.DrawString(s1, KojFont, Brushes.Black, LeftMarg + BarKodX + iBrEtikHor * EtikHorOff, TopMarg + BarKodY + VisinaBar + 2 + iBrEtikVert * EtikVertOff)
                        Else
                            If PecZWOddelno = "D" Then
                                Dim Fnt3, Fnt4 As Font
                                Dim arrs As String()
                                Dim s11, s12, s13 As String
                                ' Expects the cleaned code to contain at least two hyphens; the
                                ' three parts are drawn at their own XY, Z and W positions.
                                arrs = Replace(KojTekstEtiketa(i).bSif_bar, "LK_", "").Split("-"c)
                                s11 = arrs(0)
                                s12 = arrs(1)
                                s13 = arrs(2)
                                Fnt3 = DajFont(ImeFont, GFontLokacXY, ImeSFont)
                                Fnt4 = DajFont(ImeFont, GFontLokacZW, ImeSFont)
                                e.Graphics.DrawString(s11, Fnt3, Brushes.Black, LeftMarg + LokacXYX + iBrEtikHor * EtikHorOff, TopMarg + LokacXYY + iBrEtikVert * EtikVertOff)
                                e.Graphics.DrawString(s12, Fnt4, Brushes.Black, LeftMarg + LokacZX + iBrEtikHor * EtikHorOff, TopMarg + LokacZY + iBrEtikVert * EtikVertOff)
                                e.Graphics.DrawString(s13, Fnt4, Brushes.Black, LeftMarg + LokacWX + iBrEtikHor * EtikHorOff, TopMarg + LokacWY + iBrEtikVert * EtikVertOff)
                            Else
                                ' Pecati go karakterot na kraj, odnosno zad kodot.
                                e.Graphics.DrawString(s2, Fnt2, Brushes.Black, LeftMarg + BarKodX - sirl - sirk + iBrEtikHor * EtikHorOff, TopMarg + BarKodY + VisinaBar / 2 + iBrEtikVert * EtikVertOff)
                                e.Graphics.DrawString(s1, KojFont, Brushes.Black, LeftMarg + BarKodX - sirl + iBrEtikHor * EtikHorOff, TopMarg + BarKodY + VisinaBar / 2 + iBrEtikVert * EtikVertOff + visk - visl * 2)
                            End If
                        End If
                    End If
                End If
            End If

            ' Pecati go EAN13 i ostani kodovi KOI IMAAT pogolem kapacitet
            If BarKod13Pec.ToLower = "d" Then
                If KojTekstEtiketa(i).bSif_bar2.Trim <> "" Then
                    'Za EAN13 
                    KreirajEAN13(gr, KojTekstEtiketa(i).bSif_bar2.Trim, LeftMarg + BarKod13X + iBrEtikHor * EtikHorOff, TopMarg + BarKod13Y + iBrEtikVert * EtikVertOff)
                End If
            End If

            ' Sifra na artiklot
            If SifArtPec.ToLower = "d" Then
                KojFont = DajFont(SifArtFont, SifArtGFont, SifArtSFont)
                e.Graphics.DrawString(KojTekstEtiketa(i).bSif_art.Trim, KojFont, Brushes.Black, LeftMarg + SifArtX + iBrEtikHor * EtikHorOff, TopMarg + SifArtY + iBrEtikVert * EtikVertOff)
            End If


            ' Logo
            If LogoPec.ToLower = "d" Then
                If File.Exists(LogoFile) = True Then
                    ' The PictureBox only holds the image; its 20 by 20 size does not matter
                    ' because DrawImage scales to LogoSir by LogoVis.
                    Dim LogoPB As New PictureBox
                    LogoPB.Size = New Size(20, 20)

                    LogoPB.Image = Image.FromFile(LogoFile)
                    e.Graphics.DrawImage(LogoPB.Image, LeftMarg + LogoX + iBrEtikHor * EtikHorOff, TopMarg + LogoY + iBrEtikVert * EtikVertOff, LogoSir, LogoVis)
                    ' Image.FromFile keeps the logo file locked until the image is disposed, and
                    ' the file is loaded again for every label.
                    LogoPB.Image.Dispose()
                    LogoPB.Dispose()
                End If
            End If

            ' Druga deklaracija
            If Dekl2Pec.ToLower = "d" Then
                If KojTekstEtiketa(i).bDekl2.Trim <> "" Then
                    KojRect = DajRect(LeftMarg + Dekl2X + iBrEtikHor * EtikHorOff, TopMarg + Dekl2Y + iBrEtikVert * EtikVertOff, Dekl2RectW, Dekl2RectH)
                    If Dekl2PecRamka.ToLower = "d" Then e.Graphics.DrawRectangle(Pens.Black, LeftMarg + Dekl2X + iBrEtikHor * EtikHorOff, TopMarg + Dekl2Y + iBrEtikVert * EtikVertOff, Dekl2RectW, Dekl2RectH)
                    KojAllignment = DajAlligne(Dekl2AlligneH, Dekl2AlligneV)
                    ' The second declaration takes its font name from DeklFont, with its own size
                    ' and style.
                    KojFont = DajFont(DeklFont, Dekl2GFont, Dekl2SFont)
                    e.Graphics.DrawString(KojTekstEtiketa(i).bDekl2.Trim, KojFont, Brushes.Black, KojRect, KojAllignment)
                End If
            End If

            ' Golemina
            If GoleminaPec.ToLower = "d" Then
                If KojTekstEtiketa(i).bGolemina.Trim <> "" Then
                    KojRect = DajRect(LeftMarg + GoleminaX + iBrEtikHor * EtikHorOff, TopMarg + GoleminaY + iBrEtikVert * EtikVertOff, GoleminaRectW, GoleminaRectH)
                    KojAllignment = DajAlligne(GoleminaAlligneH, GoleminaAlligneV)
                    KojFont = DajFont(GoleminaFont, GoleminaGFont, GoleminaSFont)
                    e.Graphics.DrawString(KojTekstEtiketa(i).bGolemina.Trim, KojFont, Brushes.Black, KojRect, KojAllignment)
                End If
            End If


            iBrojac += 1

            ' After the last column the cursor moves to column 0 of the next row; with BrEtikHor 1
            ' or less, every label starts a new row.
            If iBrEtikHor >= BrEtikHor - 1 Then
                iBrEtikHor = 0
                iBrEtikVert += 1
            Else
                iBrEtikHor += 1
            End If

            ' Page full: the running total is advanced, the grid is reset for the next sheet, and
            ' another page is requested only if labels remain.
            If iBrojac = bBrojacEtik Then
                iBrojacDosegaVkupno += iBrojac
                iBrEtikHor = 0
                iBrEtikVert = 0
                If iBrojacDosegaVkupno >= iBrojKol + 1 Then
                    DaImaPages = False
                Else
                    DaImaPages = True
                End If
                Exit For
            End If

        Next

        Application.DoEvents()

        ' If the loop runs out of labels before the page fills, DaImaPages stays False and this is
        ' the last page.
        e.HasMorePages = DaImaPages

    End Sub

    ''' <summary>
    ''' Builds a font from a name, size and one-letter style. Any constructor failure, such as an
    ''' unknown name or a non-positive size, shows the error and returns TekProm.fontTek at 10
    ''' points regular.
    ''' </summary>
    Private Function DajFont(ByVal ImeFont As String, ByVal GolFont As Integer, ByVal FontSt As String) As Font
        Dim KojStyle As FontStyle
        Try
            KojStyle = DajStyle(FontSt)
            DajFont = New Font(ImeFont, GolFont, KojStyle)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            DajFont = New Font(TekProm.fontTek, 10, FontStyle.Regular)
        End Try

    End Function

    ''' <summary>
    ''' Maps one letter, case-insensitively, to a single style. Combinations are not parsed, so bi
    ''' yields Regular, like any unknown value.
    ''' </summary>
    Private Function DajStyle(ByVal FontSt As String) As FontStyle
        Dim KojStyle As New FontStyle
        FontSt = LCase(FontSt)
        If FontSt = "b" Then ' Bold
            KojStyle = FontStyle.Bold
        ElseIf FontSt = "i" Then ' Italic
            KojStyle = FontStyle.Italic
        ElseIf FontSt = "s" Then ' StrikeOut
            KojStyle = FontStyle.Strikeout
        ElseIf FontSt = "u" Then ' Underline
            KojStyle = FontStyle.Underline
        Else
            KojStyle = FontStyle.Regular
        End If
        DajStyle = KojStyle

    End Function

    Private Function DajRect(ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Single) As RectangleF
        Dim KojRect = New RectangleF(x, y, w, h)
        DajRect = KojRect
    End Function

    ''' <summary>
    ''' Horizontal r means right (Far) and c means center; vertical f means bottom (Far) and c means
    ''' center. Anything else, including blank, means Near.
    ''' </summary>
    Private Function DajAlligne(ByVal ha As String, ByVal va As String) As StringFormat
        Dim KojAllignment = New StringFormat

        If ha.ToLower = "r" Then
            KojAllignment.Alignment = System.Drawing.StringAlignment.Far
        ElseIf ha.ToLower = "c" Then
            KojAllignment.Alignment = System.Drawing.StringAlignment.Center
        Else
            KojAllignment.Alignment = System.Drawing.StringAlignment.Near
        End If

        If va.ToLower = "f" Then
            KojAllignment.LineAlignment = System.Drawing.StringAlignment.Far
        ElseIf va.ToLower = "c" Then
            KojAllignment.LineAlignment = System.Drawing.StringAlignment.Center
        Else
            KojAllignment.LineAlignment = System.Drawing.StringAlignment.Near
        End If

        DajAlligne = KojAllignment
    End Function

    ''' <summary>
    ''' Draws a Code 128 barcode in set C: digit pairs become one symbol each, and Chr(29) becomes
    ''' value 102. A lone digit is routed through a set-B switch. The routine ends with a weighted
    ''' check symbol, a stop and a terminating element, then an optional caption. It returns False
    ''' before drawing anything if the input holds other characters.
    ''' </summary>
    Private Function PecBarKod(ByVal gr As Graphics, ByVal Kodot As String, ByVal x As Single, ByVal y As Single, ByVal OpisKod As String) As Boolean
        Dim pc As Integer() = Nothing
        Dim xstr, KojaVrednost As String
        Dim DaEShift, DaECshift As Boolean
        Dim wTmp As Single
        Dim wSiteSUM, wFirstCStart, TezinskaVreden As Integer
        Dim Fnt As Font

        ' testiraj dali site se karakteri se brojki
        If Not SamoNumerici(Kodot) Then Return False

        wTmp = x
        PecElement(gr, wTmp, y, aStartC)

        ' The checksum starts with the start symbol's value, 105, with weight 1.
        wSiteSUM = 105        ' find check sum
        xstr = Kodot

        Do While Not xstr.Trim = ""
            DaEShift = False
            DaECshift = False
            ' A leading Chr(29) is consumed alone and encoded as 102.
            If xstr.StartsWith(Chr(29)) Then
                DaEShift = True
                KojaVrednost = xstr.Substring(0, 1)
                xstr = xstr.Substring(1)
            ElseIf xstr.Length > 1 Then
                ' A digit directly followed by Chr(29) cannot form a pair, so it is encoded alone.
                ' The separator stays in xstr for the next pass.
                If xstr.Substring(1, 1) = Chr(29) Then
                    KojaVrednost = xstr.Substring(0, 1)
                    xstr = xstr.Substring(1)
                    DaECshift = True
                Else
                    ' Two digits form one set-C value, for example 47 for "47".
                    KojaVrednost = xstr.Substring(0, 2)
                    xstr = xstr.Substring(2)
                End If
            Else
                KojaVrednost = xstr.Substring(0, 1)
                xstr = ""
            End If


            If DaEShift Then
                pc = OdrediOdNiza(102)
                If Not pc Is Nothing Then
                    PecElement(gr, wTmp, y, pc, wSiteSUM, TezinskaVreden)
                End If
            Else
                If KojaVrednost.Length = 1 Then
                    ' A single digit is encoded through aShiftB as value 16 plus the digit, which
                    ' is the character's code minus 32, then aShiftC follows only if a Chr(29)
                    ' comes next.
                    PecElement(gr, wTmp, y, aShiftB, wSiteSUM, TezinskaVreden)
                    pc = OdrediOdNiza(16 + Convert.ToInt32(KojaVrednost))
                    If Not pc Is Nothing Then
                        PecElement(gr, wTmp, y, pc, wSiteSUM, TezinskaVreden)
                    End If
                    If DaECshift Then PecElement(gr, wTmp, y, aShiftC, wSiteSUM, TezinskaVreden)
                Else
                    pc = OdrediOdNiza(Convert.ToInt32(KojaVrednost))
                    If Not pc Is Nothing Then
                        PecElement(gr, wTmp, y, pc, wSiteSUM, TezinskaVreden)
                    End If
                End If
            End If
        Loop

        ' Example "1234": 105 + 12×1 + 34×2 = 185, and 185 mod 103 = 82, so symbol 82 is drawn as
        ' the check.
        wFirstCStart = wSiteSUM Mod 103         ' read current character value

        pc = OdrediOdNiza(wFirstCStart)
        ' The check, stop and terminating elements omit the sum arguments, so they never change
        ' the checksum.
        PecElement(gr, wTmp, y, pc)

        ' print stop bar
        PecElement(gr, wTmp, y, aStop)

        ' print terminate bar
        PecElement(gr, wTmp, y, aTerm)

        ' Print Human Readable
        If BarKodBroj.ToLower = "d" Then
            Fnt = New Font("Tahoma", 9)
            If OpisKod.Trim <> "" Then
                ' The caption goes two units under the bars; OpisKod is preferred over the raw
                ' code.
                gr.DrawString(OpisKod.Trim, Fnt, Brushes.Black, x, y + VisinaBar + 2)
            Else
                gr.DrawString(Kodot, Fnt, Brushes.Black, x, y + VisinaBar + 2)
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Draws one symbol from its array: index 0 is the symbol value, and pairs 1/2, 3/4 and 5/6
    ''' give each bar's 1-based start module and width in modules. Example: SirinaBar 2 with a start
    ''' of 3 and a width of 2 draws a bar at x+4 that is 4 wide.
    ''' </summary>
    Private Sub PecElement(ByVal gr As Graphics, ByRef x As Single, ByVal y As Single, ByVal acElem As Integer(), Optional ByRef Suma As Integer = 0, Optional ByRef Reden As Integer = 0)
        Dim pomx, Sir As Single
        pomx = (acElem(1) - 1) * SirinaBar
        Sir = acElem(2) * SirinaBar
        PecLentaSing(gr, x + pomx, y, Sir, VisinaBar)
        pomx = (acElem(3) - 1) * SirinaBar
        Sir = acElem(4) * SirinaBar
        PecLentaSing(gr, x + pomx, y, Sir, VisinaBar)
        pomx = (acElem(5) - 1) * SirinaBar
        Sir = acElem(6) * SirinaBar
        PecLentaSing(gr, x + pomx, y, Sir, VisinaBar)
        ' Each symbol occupies 11 modules, and x is ByRef, so successive calls lay symbols side by
        ' side.
        x = x + 11 * SirinaBar
        ' Weighting happens only when a sum is passed; each counted symbol raises the weight by
        ' one, so the first data symbol gets weight 1.
        If Suma > 0 Then
            Reden = Reden + 1
            Suma = Suma + acElem(0) * Reden
        End If


    End Sub

    ''' <summary>
    ''' A zero or negative width draws nothing.
    ''' </summary>
    Private Sub PecLenta(ByVal gr As Graphics, ByVal x As Single, ByVal y As Single, ByVal Sirina As Integer, ByVal Visina As Integer)
        If Sirina > 0 Then gr.FillRectangle(Brushes.Black, x, y, Sirina, Visina)
    End Sub

    ''' <summary>
    ''' Linear search over aSiteCode for the entry whose first element equals the symbol value;
    ''' returns Nothing when none matches.
    ''' </summary>
    Private Function OdrediOdNiza(ByVal wCode As Integer) As Integer()
        Dim i As Integer, acNext As Integer()
        For i = 0 To UBound(aSiteCode)
            acNext = aSiteCode(i)
            If acNext(0) = wCode Then
                Return acNext
            End If
        Next i
        Return Nothing
    End Function


    ''' <summary>
    ''' Accepts only the characters 0 to 9 and Chr(29); an empty string passes.
    ''' </summary>
    Private Function SamoNumerici(ByVal Kodot As String) As Boolean
        Dim j As Integer
        Dim Karakter As String

        For j = 0 To Kodot.Length - 1
            Karakter = Kodot.Substring(j, 1)
            If Karakter < "0" OrElse Karakter > "9" Then
                If Not Karakter = Chr(29) Then Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Draws an EAN-13 from 12 or 13 numeric characters; any other length or non-numeric input
    ''' draws nothing. A supplied 13th digit must equal the computed check digit, otherwise a
    ''' message is shown and the routine returns before drawing the check digit and end guard.
    ''' </summary>
    Private Sub KreirajEAN13(ByVal gr As Graphics, ByVal xstr As String, ByVal x As Single, ByVal y As Single)
        Dim i, KontrolenBroj, KodKartaR, MasterVal As Integer
        Dim ean As String = ""
        Dim pomEAN, pomEAN1 As String
        Dim pomx, i10 As Single
        Dim ParitetKod As String


        KontrolenBroj = 0
        pomEAN = xstr
        pomEAN1 = ""
        ' Ova e za broevi pogolemi od 12 i 13
        If Not IsNumeric(xstr) Then Return
        If Len(xstr) = 12 OrElse Len(xstr) = 13 Then
            If Len(xstr) = 13 Then
                pomEAN1 = Mid(xstr, 13, 1)
                xstr = Mid(xstr, 1, 12)
            End If
            If Len(xstr) <> 12 Then Return
            ' The first digit is not drawn as bars: its parity pattern decides whether digits 2 to
            ' 7 use odd or even left-hand codes.
            ParitetKod = Parity(CType(Mid(xstr, 1, 1), Integer))
            ' Pecati go i prviot karakter
            gr.DrawString(Mid(pomEAN, 1, 1), New Font("Tahoma", CType(7, Single), FontStyle.Bold), Brushes.Black, x, y + VisinaBar)
            ' The first digit is printed as text, and the bars start 10 units to its right.
            x = x + 10
            ' Pecati go start zapisot
            PecatiEAN("101", gr, x, y, True)

            ' pomx and i10 record where each half begins, so the readable digits can be aligned
            ' under the bars later.
            pomx = x

            For i = 1 To Len(xstr)
                ' Odd positions weigh 1 and even positions 3. Example: 123456789012 gives 26 +
                ' 22×3 = 92; 92 mod 10 = 2, so the check digit is 8.
                If (Len(xstr) + 1 - i) Mod 2 = 0 Then
                    MasterVal = MasterVal + Convert.ToInt32(Mid(xstr, i, 1))
                Else
                    MasterVal = MasterVal + Convert.ToInt32(Mid(xstr, i, 1)) * 3
                End If
                ' The middle guard goes before digit 8, between the left six-digit group and the
                ' right group.
                If i = 8 Then
                    ' Ja pecati sredniot seperator
                    PecatiEAN("01010", gr, x, y, True)
                    ' Zemanje na x za human readable
                    i10 = x
                End If

                ' Check character ,karakter vo broj

                KodKartaR = Mid(xstr, i, 1)

                ' Digits 2 to 7 use left-hand codes chosen by parity; digits 8 to 12 use
                ' right-hand codes.
                If i > 1 And i < 8 Then
                    ean = IIf(Mid(ParitetKod, i - 1, 1) = "E", LeftHand_Even(KodKartaR), LeftHand_Odd(KodKartaR))
                    PecatiEAN(ean, gr, x, y, False)
                Else
                    If i > 1 And i >= 8 Then
                        ean = Right_Hand(KodKartaR)
                        PecatiEAN(ean, gr, x, y, False)
                    End If
                End If

            Next

            ' Bara Checdksum
            KodKartaR = MasterVal Mod 10
            ' A remainder of 0 leaves KontrolenBroj at 0 instead of 10.
            If KodKartaR <> 0 Then KontrolenBroj = 10 - KodKartaR
            pomEAN = pomEAN & KontrolenBroj
            If pomEAN1 <> "" AndAlso pomEAN1 <> CType(KontrolenBroj, String) Then
                MessageBox.Show("Nevaliden kontrolen broj vo barkodot")
                Return
            End If
            ean = Right_Hand(KontrolenBroj)
            PecatiEAN(ean, gr, x, y, False)

            ' Pecati go end zapisot
            PecatiEAN("101", gr, x, y, True)
            If BarKodBroj.ToLower = "d" Then
                ' Digits 2 to 7 and 8 to 13 are printed under their halves; pomEAN now ends with
                ' the check digit.
                gr.DrawString(Mid(pomEAN, 2, 6), New Font("Tahoma", GFontBarKod, FontStyle.Bold), Brushes.Black, pomx, y + VisinaBar) 'Prvi delovi
                gr.DrawString(Mid(pomEAN, 8, 6), New Font("Tahoma", GFontBarKod, FontStyle.Bold), Brushes.Black, i10, y + VisinaBar) 'Vtori delovi
            End If
        End If


    End Sub

    Private Sub KreirajEAN8(ByVal gr As Graphics, ByVal xstr As String, ByVal x As Integer, ByVal y As Integer, ByVal Sirina As Integer, ByVal Visina As Integer)
    End Sub

    ''' <summary>
    ''' Draws a module string: each 1 is a bar one SirinaBar wide and each 0 a gap, and x advances
    ''' one module per character. Guards drawn with DodajVisina extend 10 units lower. Example:
    ''' "101" draws two bars and moves x by 3 modules.
    ''' </summary>
    Private Sub PecatiEAN(ByVal strBarKod As String, ByVal gr As Graphics, ByRef x As Single, ByRef y As Single, ByVal DodajVisina As Boolean)
        Dim i, LenBarKod As Integer, VisinaPom As Single = VisinaBar

        If strBarKod.Trim = "" Then Exit Sub
        If DodajVisina = True Then VisinaPom = VisinaBar + 10
        LenBarKod = Len(strBarKod)
        For i = 1 To LenBarKod
            If Mid(strBarKod, i, 1) = "1" Then PecLentaSing(gr, CType(x, Single), CType(y, Single), CType(SirinaBar, Single), CType(VisinaPom, Single))
            x = x + SirinaBar
        Next

    End Sub

End Class
