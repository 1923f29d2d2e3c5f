' Draws one printed page of labels for the pd print document and picks one of many layouts from
' the value of bKojaEtiketa. Each layout walks the KojTekstEtiketa items, or BarKodovi for "slob",
' starting at the shared running total iBrojacDosegaVkupno. It puts every label in a grid cell
' found by multiplying its column and row counters by that layout's pitch, and passes barcodes to
' PecBarKod, KreirajEAN13 or Kreiraj128B. When the per-page count iBrojac reaches the layout's
' cell count, the running total advances, the grid counters return to zero, and HasMorePages asks
' for another call if items remain. All counters are class-level fields, so the first page starts
' wherever they stand when printing begins.
Option Strict Off
Option Explicit On
Imports System.Drawing.Printing

Partial Public Class PecEtik
    Inherits System.Windows.Forms.Form

    Private Sub pd_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles pd.PrintPage

        ' The later layouts compare IsNumeric results against this, so those tests read as "is
        ' numeric".
        Dim MzE As Boolean = True
        ' Default small font for names and codes. The first three layouts may swap it for each
        ' label, and the "de" layout may replace it for its whole page.
        Dim fMal As Font = New Font(TekProm.fontTek, 10, FontStyle.Regular)
        Dim sKolkip As New StringFormat

        Dim strf As New StringFormat
        Dim US As String
        Dim centi As String
        Dim sLeft As New StringFormat

        Dim sRight As New StringFormat

        ' ImeVal is the suffix drawn after the amounts. A blank value gets a default suffix, but
        ' sokriValuta "D" clears it afterwards, so the second test always wins.
        If ImeVal = "" Then ImeVal = " den."
        If sokriValuta = "D" Then ImeVal = ""

        ' A zero width would leave DenRect no room for text, so 200 is used instead.
        If EtikDenSir = 0 Then EtikDenSir = 200

        ' Becomes e.HasMorePages at the end. It is set only when a page fills up; if the items run
        ' out first it stays False.
        Dim rp As Boolean = False

        ' This is the index of the last item, not a count. The loops run from the running total up
        ' to this index, so an array with no elements (UBound -1) prints nothing and ends the job.
        Dim brEtik As Integer = UBound(KojTekstEtiketa)
        ' In test mode only index 0 is in range, so at most one label prints, and only while the
        ' running total is still 0. The "slob" layout ignores this and recomputes brEtik.
        If bTestEtiketa = DaNe.Da Then brEtik = 0

        ' Per-page label count. It restarts on every call, while iBrojacDosegaVkupno keeps the
        ' total across pages.
        iBrojac = 0
        Dim FontDenG As Font, FontPariG As Font


        Dim k, j As Integer
        ' These three layouts share one block of drawing code and differ only in a few tests on
        ' bKojaEtiketa inside the loop. Their page capacity bBrojacEtik is not computed here, so
        ' it must already hold this layout's cell count.
        If bKojaEtiketa = "1" OrElse bKojaEtiketa = "1a" OrElse bKojaEtiketa = "sos" Then

            ' Starts at the first item that earlier pages did not print.
            For k = iBrojacDosegaVkupno To brEtik

                j = k
                ' These fonts are built only when their names are set. The "1a" price draw falls
                ' back to fLatGol when FontDenG is not built.
                If FontDenGol <> "" Then FontDenG = New System.Drawing.Font(FontDenGol, GFontDenGol, FontStyle.Bold)
                If FontPariGol <> "" Then FontPariG = New System.Drawing.Font(FontPariGol, GFontPariGol, FontStyle.Bold)

                Dim fontCrtka12 As New Font("Arial Narrow", 14, FontStyle.Strikeout)
                ' The previous fMal is disposed before the replacement is built, because this swap
                ' happens once per label.
                If sFKirMal.Trim <> "" AndAlso sGKirMal <> 0 Then fMal.Dispose() : fMal = New Font(sFKirMal, sGKirMal, FontStyle.Regular)


                Dim fInfo As Font

                If FontDekl <> "" Then
                    fInfo = New Font(FontDekl, GFontDekl, FontStyle.Regular)
                Else
                    fInfo = New Font("Mac C Swiss", 7, FontStyle.Regular)
                End If
                ' Takes fMal's style at one point smaller, so it follows any per-label swap made
                ' just above.
                Dim fInfo2 As Font = New Font(TekProm.fontTekNum, fMal.Size - 1, fMal.Style)

                Dim fCena2 As Font
                ' The configured font is used only when the name is non-blank and the size is
                ' non-zero; otherwise a fixed bold fallback at size 14 is used.
                If FontVtoraCena.Trim <> "" AndAlso GFontVtoraCena <> 0 Then
                    fCena2 = New Font(FontVtoraCena, GFontVtoraCena, FontStyle.Regular Or FontStyle.Bold)
                Else
                    fCena2 = New Font("Arial Narrow", 14, FontStyle.Bold)
                End If

                ' Every position is the layout offset, plus column times horizontal pitch
                ' bEtikHorOff, plus row times vertical pitch bEtikVertOff, plus the top margin
                ' iTMarg. For example, an x offset of 10 with pitch 200 in column 2 gives 10 + 2 ×
                ' 200 = 410.
                Dim DenRect As New RectangleF(iDenariX + (iBrEtikHor * bEtikHorOff), iDenariY + iTMarg + (iBrEtikVert * bEtikVertOff), EtikDenSir, 100)
                Dim imeRect As New RectangleF(iImeArtX + (iBrEtikHor * bEtikHorOff), iImeArtY + iTMarg + (iBrEtikVert * bEtikVertOff), 230, 40)
                ' A width of bEtikHorOff - iDeklLMarg makes the box end exactly at the right edge
                ' of the label cell. The height likewise stretches to the cell's bottom edge.
                Dim InfoRect As New RectangleF(iDeklLMarg + (iBrEtikHor * bEtikHorOff), iDeklY + iTMarg + (iBrEtikVert * bEtikVertOff), bEtikHorOff - iDeklLMarg, bEtikVertOff - iDeklY)

                ' The amount is split by character position. 1234.5 formats as "1234.50"; centi
                ' takes all but the last three characters ("1234"), and pari takes the two
                ' characters after the separator ("50"). Because only positions are used, any
                ' one-character decimal separator works.
                US = Format(KojTekstEtiketa(j).bCena, "#####0.00")
                centi = Mid(US, 1, US.Length - 3)
                Dim pari As String = Mid(US, centi.Length + 2, 2)

                ' strf right-aligns the whole part inside DenRect, so the digits end at its right
                ' edge. sKolkip left-aligns the name and text blocks.
                strf.Alignment = StringAlignment.Far
                sKolkip.Alignment = StringAlignment.Near
                If bPecIme = DaNe.Da Then

                    e.Graphics.DrawString(KojTekstEtiketa(j).bImeart, fMal, Brushes.Black, imeRect, sKolkip)
                End If
                If PecAltImeArt = "D" AndAlso KojTekstEtiketa(j).bAltImeArt.Trim <> "" Then
                    ' The height of the name in fMal sets the position of the second name.
                    Dim vo As SizeF = e.Graphics.MeasureString(KojTekstEtiketa(j).bImeart, fMal)
                    Dim ii As Single = vo.Height

                    ' The second name's top lies 2 × height − 7 below the first name's top. A line
                    ' height of 15 puts it 23 units lower, in a box of 130 × 45.
                    Dim imeRect1 As New RectangleF(iImeArtX + (iBrEtikHor * bEtikHorOff), (iImeArtY + iTMarg + 2 * ii - 7) + (iBrEtikVert * bEtikVertOff), 130, 45)
                    e.Graphics.DrawString(KojTekstEtiketa(j).bAltImeArt, fInfo2, Brushes.Black, imeRect1, sKolkip)

                End If

                ' Three switches must agree: the per-job bPecDekl, the PecDekl setting, and a
                ' non-blank text.
                If bPecDekl = DaNe.Da AndAlso PecDekl = "D" AndAlso KojTekstEtiketa(j).bDeklArt.Trim <> "" Then
                    e.Graphics.DrawString(KojTekstEtiketa(j).bDeklArt.Trim, fInfo, Brushes.Black, InfoRect, sKolkip)

                End If


                If bKojaEtiketa = "1a" Then
                    ' This variant prints bCena and bCena2 together, split by "/", each with group
                    ' separators and two decimals. For example, 1234.5 and 99 give
                    ' "1,234.50/99.00" under a culture that uses those separators.
                    e.Graphics.DrawString(Format(KojTekstEtiketa(j).bCena, "#,###,###0.00") & "/" & Format(KojTekstEtiketa(j).bCena2, "#,###,###0.00"), If(FontDenG, fLatGol), Brushes.Black, DenRect, strf)
                Else
                    ' With Option Strict Off the numeric bCena converts to Boolean. A zero value
                    ' skips the whole amount block, including the suffix below.
                    If KojTekstEtiketa(j).bCena Then


                        If FontDenGol <> "" Then
                            e.Graphics.DrawString(centi, FontDenG, Brushes.Black, DenRect, strf)
                            ' FontDenG exists here because this branch runs only when FontDenGol
                            ' is non-blank. The decimal part still falls back to fLatMid when
                            ' FontPariG was not built.
                            If EtikPecPari <> "N" Then e.Graphics.DrawString(pari, If(FontPariG, fLatMid), Brushes.Black, bLMarg + iPariX + (iBrEtikHor * bEtikHorOff), iPariY + iTMarg + (iBrEtikVert * bEtikVertOff))
                        Else
                            ' With no configured font, the size shrinks as the whole part grows:
                            ' 28 above 99999, 32 above 9999, 36 above 999, and the shared fLatGol
                            ' up to 999. For 12345.00 the second test matches and size 32 is used.
                            If KojTekstEtiketa(j).bCena > 99999 Then
                                e.Graphics.DrawString(centi, New Font("Arial Narrow", 28), Brushes.Black, DenRect, strf)
                            ElseIf KojTekstEtiketa(j).bCena > 9999 Then
                                e.Graphics.DrawString(centi, New Font("Arial Narrow", 32), Brushes.Black, DenRect, strf)
                            ElseIf KojTekstEtiketa(j).bCena > 999 Then
                                e.Graphics.DrawString(centi, New Font("Arial Narrow", 36), Brushes.Black, DenRect, strf)
                            Else
                                e.Graphics.DrawString(centi, fLatGol, Brushes.Black, DenRect, strf)
                            End If
                            If EtikPecPari <> "N" Then
                                e.Graphics.DrawString(pari, fLatMid, Brushes.Black, bLMarg + iPariX + (iBrEtikHor * bEtikHorOff), iPariY + iTMarg + (iBrEtikVert * bEtikVertOff))

                            End If


                        End If
                        ' The suffix sits 35 units below the decimal part, at the same x.
                        If EtikPecPari <> "N" Then
                            e.Graphics.DrawString(ImeVal, New Font("Mac C Swiss", 12), Brushes.Black, bLMarg + iPariX + (iBrEtikHor * bEtikHorOff), 35 + iPariY + iTMarg + (iBrEtikVert * bEtikVertOff))
                        End If

                    End If
                End If
                ' bStaraCena is tested as a Boolean, so zero prints nothing. With EtikVtoraCena
                ' "D" it appears with a leading "/" near iVtoraCenaX/Y in fCena2; otherwise it
                ' uses the strikeout font at the barcode position. Both draws sit 20 units above
                ' their anchors.
                If EtikVtoraCena = "D" Then
                    If KojTekstEtiketa(j).bStaraCena Then
                        e.Graphics.DrawString("/" & Format(KojTekstEtiketa(j).bStaraCena, "#####0.00"), fCena2, Brushes.Black, bLMarg + iVtoraCenaX + (iBrEtikHor * bEtikHorOff), iVtoraCenaY + iTMarg + (iBrEtikVert * bEtikVertOff) - 20)
                    End If
                Else
                    If KojTekstEtiketa(j).bStaraCena Then
                        e.Graphics.DrawString(Format(KojTekstEtiketa(j).bStaraCena, "#####0.00"), fontCrtka12, Brushes.Black, bLMarg + iSifBarX + (iBrEtikHor * bEtikHorOff), iSifBarY + iTMarg + (iBrEtikVert * bEtikVertOff) - 20)
                    End If
                End If

                If bPecBarKod = DaNe.Da AndAlso KojTekstEtiketa(j).bSif_bar.Trim <> "" Then


                    ' "sos" prints the barcode digits as plain text instead of bars. Elsewhere
                    ' EAN13 is drawn when PecEAN13 is "D", and PecBarKod handles all other cases.
                    If bKojaEtiketa = "sos" Then
                        e.Graphics.DrawString(KojTekstEtiketa(j).bSif_bar, fMal, Brushes.Black, bLMarg + iSifBarX + (iBrEtikHor * bEtikHorOff), iSifBarY + iTMarg + (iBrEtikVert * bEtikVertOff))
                    ElseIf PecEAN13 = "D" Then
                        KreirajEAN13(e.Graphics, KojTekstEtiketa(j).bSif_bar, bLMarg + iSifBarX + (iBrEtikHor * bEtikHorOff), iSifBarY + iTMarg + (iBrEtikVert * bEtikVertOff), ObjVoInt(bSirinaElem), bVisinaLenta, KojTekstEtiketa(j).bSif_art)
                    Else
                        PecBarKod(e.Graphics, KojTekstEtiketa(j).bSif_bar, bLMarg + iSifBarX + (iBrEtikHor * bEtikHorOff), iSifBarY + iTMarg + (iBrEtikVert * bEtikVertOff))
                    End If
                End If
                ' "1a" prints a fixed caption, a line break and then the code, in a bold 10-point
                ' font. The other two variants print only the code, in fLatMal.
                If bKojaEtiketa = "1" OrElse bKojaEtiketa = "sos" Then
                    e.Graphics.DrawString(KojTekstEtiketa(j).bSif_art, fLatMal, Brushes.Black, bLMarg + iSifArtX + (iBrEtikHor * bEtikHorOff), iSifArtY + iTMarg + (iBrEtikVert * bEtikVertOff))
                Else
                    e.Graphics.DrawString("{ifra" & vbCrLf & KojTekstEtiketa(j).bSif_art, New Font("Mac C Swiss", 10, FontStyle.Bold), Brushes.Black, bLMarg + iSifArtX + (iBrEtikHor * bEtikHorOff), iSifArtY + iTMarg + (iBrEtikVert * bEtikVertOff))
                End If
                ' These per-label fonts are released before the next label builds new ones.
                ' FontDenG and FontPariG keep their references, but each is rebuilt at the top of
                ' the loop whenever its name is set.
                If FontDenG IsNot Nothing Then FontDenG.Dispose()
                If FontPariG IsNot Nothing Then FontPariG.Dispose()
                fontCrtka12.Dispose()
                fInfo.Dispose()
                fInfo2.Dispose()
                fCena2.Dispose()

                iBrojac = iBrojac + 1

                ' Moves to the next cell. Once the column reaches bBrEtikHor - 1 it wraps to 0 and
                ' the row advances. With 3 columns the column runs 0, 1, 2, 0, and the row becomes
                ' 1 on the fourth label.
                If iBrEtikHor >= bBrEtikHor - 1 Then
                    iBrEtikHor = 0 : iBrEtikVert = iBrEtikVert + 1
                Else
                    iBrEtikHor = iBrEtikHor + 1
                End If

                ' A full page ends the loop. Take 12 cells and 30 items (last index 29): page 1
                ' prints 0–11 and ends with total 12 and rp True; page 2 prints 12–23 with total
                ' 24; page 3 prints 24–29, never fills, and leaves rp False. With exactly 24
                ' items, page 2 reaches 24 ≥ 24 and stops the job.
                If iBrojac = bBrojacEtik Then
                    iBrojacDosegaVkupno = iBrojacDosegaVkupno + iBrojac
                    iBrEtikHor = 0
                    iBrEtikVert = 0
                    If iBrojacDosegaVkupno >= brEtik + 1 Then
                        rp = False
                        Exit For
                    Else
                        rp = True
                        Exit For
                    End If

                End If
            Next k

        ElseIf bKojaEtiketa = "4" Then
            ' This layout has its own capacity and its own Friz-suffixed column and row counters,
            ' so its grid does not touch the shared iBrEtikHor/iBrEtikVert.
            bBrojacEtikFriz = bBrEtikHorFriz * bBrEtikVertFriz

            For k = iBrojacDosegaVkupno To brEtik


                ' The name box adds neither bLMarg nor a top margin, unlike the barcode and code
                ' below.
                Dim imeRectF As New RectangleF(iImeFirmaX + (iBrEtikHorFriz * bEtikHorOffFriz), iImeFirmaY + (iBrEtikVertFriz * bEtikVertOffFriz), 140, 50)

                sKolkip.Alignment = StringAlignment.Near
                e.Graphics.DrawString(KojTekstEtiketa(k).bImeart, New Font(FontImeFirma, GolFontImeFirma, FontStyle.Bold), Brushes.Black, imeRectF, sKolkip)
                If KojTekstEtiketa(k).bSif_bar.Trim <> "" Then
                    PecBarKod(e.Graphics, KojTekstEtiketa(k).bSif_bar, bLMarg + iBarKodX + (iBrEtikHorFriz * bEtikHorOffFriz), iBarKodY + (iBrEtikVertFriz * bEtikVertOffFriz))
                End If

                e.Graphics.DrawString(KojTekstEtiketa(k).bSif_art, New Font("Arial Narrow", 6), Brushes.Black, bLMarg + iBarKodX + (iBrEtikHorFriz * bEtikHorOffFriz), iBarKodY + (iBrEtikVertFriz * bEtikVertOffFriz))

                iBrojac = iBrojac + 1

                If iBrEtikHorFriz >= bBrEtikHorFriz - 1 Then
                    iBrEtikHorFriz = 0 : iBrEtikVertFriz = iBrEtikVertFriz + 1
                Else
                    iBrEtikHorFriz = iBrEtikHorFriz + 1
                End If

                If iBrojac = bBrojacEtikFriz Then
                    iBrojacDosegaVkupno = iBrojacDosegaVkupno + iBrojac
                    iBrEtikHorFriz = 0
                    iBrEtikVertFriz = 0
                    If iBrojacDosegaVkupno >= brEtik + 1 Then
                        rp = False
                        Exit For
                    Else
                        rp = True
                        Exit For
                    End If
                End If
            Next k
        ElseIf bKojaEtiketa = "5" Then
            ' Uses the shared counters and bBrojacEtik, which this branch does not compute, so the
            ' capacity must already be set for this layout. The amount prints as one string, e.g.
            ' "1234.50", left-aligned in a 150 × 30 box.
            For k = iBrojacDosegaVkupno To brEtik

                Dim DenRect As New RectangleF(iDenariX + (iBrEtikHor * bEtikHorOff), iDenariY + (iBrEtikVert * bEtikVertOff), 150, 30)
                Dim imeRect As New RectangleF(iImeArtX + (iBrEtikHor * bEtikHorOff), iImeArtY + (iBrEtikVert * bEtikVertOff), 150, 30)

                US = Format(KojTekstEtiketa(k).bCena, "#####0.00")
                centi = Mid(US, 1, US.Length - 3)
                Dim pari As String = Mid(US, centi.Length + 2, 2)

                strf.Alignment = StringAlignment.Near
                sKolkip.Alignment = StringAlignment.Near
                If bPecIme = DaNe.Da Then e.Graphics.DrawString(KojTekstEtiketa(k).bImeart, New Font("Arial", 7), Brushes.Black, imeRect, sKolkip)
                If KojTekstEtiketa(k).bCena Then
                    e.Graphics.DrawString(US, New Font("Arial Narrow", 12, FontStyle.Bold), Brushes.Black, DenRect, strf)

                End If
                If bPecBarKod = DaNe.Da AndAlso KojTekstEtiketa(k).bSif_bar.Trim <> "" Then
                    PecBarKod(e.Graphics, KojTekstEtiketa(k).bSif_bar, bLMarg + iSifBarX + (iBrEtikHor * bEtikHorOff), iSifBarY + (iBrEtikVert * bEtikVertOff))
                End If


                e.Graphics.DrawString(KojTekstEtiketa(k).bSif_art, New Font("Arial", 7), Brushes.Black, bLMarg + iSifArtX + (iBrEtikHor * bEtikHorOff), iSifArtY + (iBrEtikVert * bEtikVertOff))

                iBrojac = iBrojac + 1

                If iBrEtikHor >= bBrEtikHor - 1 Then
                    iBrEtikHor = 0 : iBrEtikVert = iBrEtikVert + 1
                Else
                    iBrEtikHor = iBrEtikHor + 1
                End If

                If iBrojac = bBrojacEtik Then
                    iBrojacDosegaVkupno = iBrojacDosegaVkupno + iBrojac
                    iBrEtikHor = 0
                    iBrEtikVert = 0
                    If iBrojacDosegaVkupno >= brEtik + 1 Then
                        rp = False
                        Exit For
                    Else
                        rp = True
                        Exit For
                    End If
                End If
            Next k

        ElseIf bKojaEtiketa = "k" Then

            ' TopMargK is added once to the name and barcode rows and applies to every label on
            ' the page.
            Dim iImeComY, iSifComY As Integer
            iImeComY = iImeKomY + TopMargK
            iSifComY = iSifKomY + TopMargK
            '*****Start od nekoja etiketa vo ramkata (od dosega odstampana)


            If iOdEtikBr > 0 Then
                ' iOdEtikBr is a 1-based starting cell on the sheet, and the page holds the cells
                ' from there to the end. With 3 columns, 4 rows and a start of 5, the capacity is
                ' 12 − 5 + 1 = 8. Since 5 > 3, vi = 5 Mod 3 = 2 and hor = 1, which gives row 1,
                ' column 1: the fifth cell. A start of 6 gives vi = 0 and so row 1, column 2. A
                ' start of 2 stays in row 0, column 1.
                bBrojacEtikK = (bBrEtikHorK * bBrEtikVertK - iOdEtikBr) + 1
                If iOdEtikBr <= bBrEtikHorK Then
                    iBrEtikHorK = iOdEtikBr - 1
                    iBrEtikVertK = 0
                Else
                    Dim vi As Integer = iOdEtikBr Mod bBrEtikHorK
                    Dim hor As Integer = ObjVoInt(Math.Floor(iOdEtikBr / bBrEtikHorK))
                    If vi <> 0 Then
                        iBrEtikVertK = hor
                        iBrEtikHorK = vi - 1
                    Else
                        iBrEtikVertK = hor - 1
                        iBrEtikHorK = bBrEtikHorK - 1
                    End If

                End If
                ' Cleared so that only the first page starts mid-sheet. Later pages compute the
                ' full capacity in the Else path.
                iOdEtikBr = 0
            Else
                bBrojacEtikK = bBrEtikHorK * bBrEtikVertK
            End If

            '*****End
            For k = iBrojacDosegaVkupno To brEtik

                Dim rRectKom As New RectangleF(iImeKomX + (iBrEtikHorK * bEtikHorOffK), iImeComY + (iBrEtikVertK * bEtikVertOffK), iSirImeKom, iVisImeKom)

                sKolkip.Alignment = StringAlignment.Near
                ' A non-blank bImeObj prints on a second line under bImeart, in the same box and
                ' font.
                If KojTekstEtiketa(k).bImeObj.Trim <> "" Then
                    e.Graphics.DrawString(KojTekstEtiketa(k).bImeart & vbCrLf & KojTekstEtiketa(k).bImeObj, _
                                              New Font(FontImeKom, GolFontImeKom, FontStyle.Bold), _
                                              Brushes.Black, rRectKom, sKolkip)
                Else
                    e.Graphics.DrawString(KojTekstEtiketa(k).bImeart, New Font(FontImeKom, GolFontImeKom, FontStyle.Bold), Brushes.Black, rRectKom, sKolkip)
                End If

                ' The flag is set to True for every label and cleared only when SifKomBrojK is
                ' "N", just before PecBarKod runs. It is a shared field, so its last value remains
                ' after the page.
                bDaliCoveckiZnaci = True
                If SifKomBrojK = "N" Then bDaliCoveckiZnaci = False
                PecBarKod(e.Graphics, KojTekstEtiketa(k).bSif_bar, bLMarg + iSifKomX + (iBrEtikHorK * bEtikHorOffK), iSifComY + (iBrEtikVertK * bEtikVertOffK))
                ' bImeArt2 goes 80 units right of the barcode's x and 5 units below its bar height
                ' bVisinaLenta.
                e.Graphics.DrawString(KojTekstEtiketa(k).bImeArt2, New Font(FontImeKom, GolFontImeKom, FontStyle.Regular), Brushes.Black, bLMarg + 80 + iSifKomX + (iBrEtikHorK * bEtikHorOffK), iSifComY + bVisinaLenta + 5 + (iBrEtikVertK * bEtikVertOffK))

                iBrojac = iBrojac + 1

                If iBrEtikHorK >= bBrEtikHorK - 1 Then
                    iBrEtikHorK = 0 : iBrEtikVertK = iBrEtikVertK + 1
                Else
                    iBrEtikHorK = iBrEtikHorK + 1
                End If

                If iBrojac = bBrojacEtikK Then
                    iBrojacDosegaVkupno = iBrojacDosegaVkupno + iBrojac
                    iBrEtikHorK = 0
                    iBrEtikVertK = 0
                    If iBrojacDosegaVkupno >= brEtik + 1 Then
                        rp = False
                        Exit For
                    Else
                        rp = True
                        Exit For
                    End If
                End If
            Next k
        ElseIf bKojaEtiketa = "d" Then

            ' Capacity comes from the D-suffixed column and row counts. Every element is placed
            ' from the cell origin found with bEtikHorOffD and bEtikVertOffD.
            bBrojacEtik = bBrEtikHorD * bBrEtikVertD


            For k = iBrojacDosegaVkupno To brEtik

                ' The outer frame starts at the cell origin with no margin and measures bR0S ×
                ' bR0V. Each inner box is then drawn as text in a rectangle plus that rectangle's
                ' outline.
                e.Graphics.DrawRectangle(System.Drawing.Pens.Black, iBrEtikHorD * bEtikHorOffD, iBrEtikVertD * bEtikVertOffD, bR0S, bR0V)
                Dim rImeArt As New RectangleF(DImeArtX + (iBrEtikHorD * bEtikHorOffD), DImeArtY + (iBrEtikVertD * bEtikVertOffD), bR1S, bR1V)
                ' sKolkip is one StringFormat whose alignment changes several times per label.
                ' Each block therefore sets both alignments right before it draws, and reordering
                ' the blocks would change how text sits in its box.
                sKolkip.Alignment = StringAlignment.Near
                sKolkip.LineAlignment = StringAlignment.Near
                e.Graphics.DrawString(KojTekstEtiketa(k).bImeart, New Font(FImeArt, GFImeArt, FontStyle.Bold), Brushes.Black, rImeArt, sKolkip)
                e.Graphics.DrawRectangle(System.Drawing.Pens.Black, DImeArtX + (iBrEtikHorD * bEtikHorOffD), DImeArtY + (iBrEtikVertD * bEtikVertOffD), bR1S, bR1V)
                ' Fixed captions are drawn at their own points in the FNaslov font; the values go
                ' into the boxes.
                e.Graphics.DrawString("Cena bez danok", New Font(FNaslov, GFNaslov, FontStyle.Regular), Brushes.Black, NCenaBezX + (iBrEtikHorD * bEtikHorOffD), NCenaBezY + (iBrEtikVertD * bEtikVertOffD))
                e.Graphics.DrawString("Cena so danok", New Font(FNaslov, GFNaslov, FontStyle.Regular), Brushes.Black, NCenaSoX + (iBrEtikHorD * bEtikHorOffD), NCenaSoY + (iBrEtikVertD * bEtikVertOffD))


                Dim rCenaBezDDV As New RectangleF(DCenaBezX + (iBrEtikHorD * bEtikHorOffD), DCenaBezY + (iBrEtikVertD * bEtikVertOffD), bR2S, bR2V)
                sKolkip.Alignment = StringAlignment.Center
                sKolkip.LineAlignment = StringAlignment.Center
                ' The value is formatted with group separators and two decimals, then centred in
                ' its box.
                e.Graphics.DrawString(Format(KojTekstEtiketa(k).bCenaBezDDV, "#,###,###0.00"), New Font(FCenaG, GFCenaG, FontStyle.Bold), Brushes.Black, rCenaBezDDV, sKolkip)
                e.Graphics.DrawRectangle(System.Drawing.Pens.Black, DCenaBezX + (iBrEtikHorD * bEtikHorOffD), DCenaBezY + (iBrEtikVertD * bEtikVertOffD), bR2S, bR2V)

                Dim rCenaSoDDV As New RectangleF(DCenaSoX + (iBrEtikHorD * bEtikHorOffD), DCenaSoY + (iBrEtikVertD * bEtikVertOffD), bR3S, bR3V)
                e.Graphics.DrawString(Format(KojTekstEtiketa(k).bCenaSoDDV, "#,###,###0.00"), New Font(FCenaS, GFCenaS, FontStyle.Bold), Brushes.Black, rCenaSoDDV, sKolkip)
                e.Graphics.DrawRectangle(System.Drawing.Pens.Black, DCenaSoX + (iBrEtikHorD * bEtikHorOffD), DCenaSoY + (iBrEtikVertD * bEtikVertOffD), bR3S, bR3V)

                e.Graphics.DrawString("Par. vo paket", New Font(FNaslov, GFNaslov, FontStyle.Regular), Brushes.Black, NKartonX + (iBrEtikHorD * bEtikHorOffD), NKartonY + (iBrEtikVertD * bEtikVertOffD))

                Dim rDParKart As New RectangleF(DParcPakX + (iBrEtikHorD * bEtikHorOffD), DParcPakY + (iBrEtikVertD * bEtikVertOffD), bR4S, bR4V)
                sKolkip.Alignment = StringAlignment.Far
                sKolkip.LineAlignment = StringAlignment.Center
                ' ObjVoStr turns bImaKomerc into text, drawn right-aligned and vertically centred.
                ' Further down, bDDVProc gets " %" appended in the same way.
                e.Graphics.DrawString(ObjVoStr(KojTekstEtiketa(k).bImaKomerc), New Font(FCenaM, GFCenaM, FontStyle.Bold), Brushes.Black, rDParKart, sKolkip)
                e.Graphics.DrawRectangle(System.Drawing.Pens.Black, DParcPakX + (iBrEtikHorD * bEtikHorOffD), DParcPakY + (iBrEtikVertD * bEtikVertOffD), bR4S, bR4V)

                Dim rDSifArt As New RectangleF(DSifArtX + (iBrEtikHorD * bEtikHorOffD), DSifArtY + (iBrEtikVertD * bEtikVertOffD), bR5S, bR5V)
                sKolkip.Alignment = StringAlignment.Center
                sKolkip.LineAlignment = StringAlignment.Center
                e.Graphics.DrawString(KojTekstEtiketa(k).bSif_art, New Font(FCenaM, GFCenaM, FontStyle.Bold), Brushes.Black, rDSifArt, sKolkip)
                e.Graphics.DrawRectangle(System.Drawing.Pens.Black, DSifArtX + (iBrEtikHorD * bEtikHorOffD), DSifArtY + (iBrEtikVertD * bEtikVertOffD), bR5S, bR5V)

                sKolkip.Alignment = StringAlignment.Far
                sKolkip.LineAlignment = StringAlignment.Center
                Dim rDpDV As New RectangleF(DDDVX + (iBrEtikHorD * bEtikHorOffD), DDDVY + (iBrEtikVertD * bEtikVertOffD), bR6S, bR6V)
                e.Graphics.DrawString(ObjVoStr(KojTekstEtiketa(k).bDDVProc) & " " & "%", New Font(FCenaM, GFCenaM, FontStyle.Bold), Brushes.Black, rDpDV, sKolkip)
                e.Graphics.DrawRectangle(System.Drawing.Pens.Black, DDDVX + (iBrEtikHorD * bEtikHorOffD), DDDVY + (iBrEtikVertD * bEtikVertOffD), bR6S, bR6V)

                e.Graphics.DrawString("Danok", New Font(FNaslov, GFNaslov, FontStyle.Regular), Brushes.Black, NDDVX + (iBrEtikHorD * bEtikHorOffD), NDDVY + (iBrEtikVertD * bEtikVertOffD))

                e.Graphics.DrawString("Cena na paket so danok", New Font(FNaslov, GFNaslov, FontStyle.Regular), Brushes.Black, NCenaPakX + (iBrEtikHorD * bEtikHorOffD), NCenaPakY + (iBrEtikVertD * bEtikVertOffD))
                sKolkip.Alignment = StringAlignment.Center
                sKolkip.LineAlignment = StringAlignment.Center
                Dim rCenaPak As New RectangleF(DCenaPakX + (iBrEtikHorD * bEtikHorOffD), DCenaPakY + (iBrEtikVertD * bEtikVertOffD), bR7S, bR7V)
                e.Graphics.DrawString(Format(KojTekstEtiketa(k).bCenaPak, "#,###,###0.00"), New Font(FCenaS, GFCenaS, FontStyle.Bold), Brushes.Black, rCenaPak, sKolkip)
                e.Graphics.DrawRectangle(System.Drawing.Pens.Black, DCenaPakX + (iBrEtikHorD * bEtikHorOffD), DCenaPakY + (iBrEtikVertD * bEtikVertOffD), bR7S, bR7V)


                ' The barcode position uses only the cell origin plus DSifBarX/Y, without bLMarg.
                PecBarKod(e.Graphics, KojTekstEtiketa(k).bSif_bar, DSifBarX + (iBrEtikHorD * bEtikHorOffD), DSifBarY + (iBrEtikVertD * bEtikVertOffD))

                iBrojac = iBrojac + 1

                If iBrEtikHorD = bBrEtikHorD - 1 Then
                    iBrEtikHorD = 0 : iBrEtikVertD = iBrEtikVertD + 1
                Else
                    iBrEtikHorD = iBrEtikHorD + 1
                End If

                If iBrojac = bBrojacEtik Then
                    iBrojacDosegaVkupno = iBrojacDosegaVkupno + iBrojac
                    iBrEtikHorD = 0
                    iBrEtikVertD = 0
                    If iBrojacDosegaVkupno >= brEtik + 1 Then
                        rp = False
                        Exit For
                    Else
                        rp = True
                        Exit For
                    End If

                End If
            Next k
        ElseIf bKojaEtiketa = "ba" Then

            ' Copies the BA bar height and element width into the shared bVisinaLenta and
            ' bSirinaElem before any label is drawn. They keep these values after the page.
            bBrojacEtik = bBrEtikHorBA * bBrEtikVertBA
            bVisinaLenta = BAVisinaBar
            bSirinaElem = BASirinaBar

            For k = iBrojacDosegaVkupno To brEtik

                Dim rImeArt As New RectangleF(BAImeArtX + (iBrEtikHorBA * bEtikHorOffBA), BAImeArtY + (iBrEtikVertBA * bEtikVertOffBA), RBAS, RBAV)
                sKolkip.Alignment = StringAlignment.Center : sKolkip.LineAlignment = StringAlignment.Near
                ' The name and bCenaSoDDV share the rectangle rImeArt. The name is centred at the
                ' top; then the alignment switches to bottom-right for the value, so both fit in
                ' one outlined box.
                e.Graphics.DrawString(KojTekstEtiketa(k).bImeart, New Font(FImeArtBA, GFImeArtBA, FontStyle.Bold), Brushes.Black, rImeArt, sKolkip)
                sKolkip.Alignment = StringAlignment.Far : sKolkip.LineAlignment = StringAlignment.Far
                e.Graphics.DrawString(Format(KojTekstEtiketa(k).bCenaSoDDV, "#,###,###0.00"), New Font(FCenaBA, GFCenaBA, FontStyle.Bold), Brushes.Black, rImeArt, sKolkip)
                e.Graphics.DrawRectangle(System.Drawing.Pens.Black, BAImeArtX + (iBrEtikHorBA * bEtikHorOffBA), BAImeArtY + (iBrEtikVertBA * bEtikVertOffBA), RBAS, RBAV)

                PecBarKod(e.Graphics, KojTekstEtiketa(k).bSif_bar, BASifBarX + (iBrEtikHorBA * bEtikHorOffBA), BASifBarY + (iBrEtikVertBA * bEtikVertOffBA))

                e.Graphics.DrawString(KojTekstEtiketa(k).bSif_art, New Font(FSifArtBA, GFSifArtBA, FontStyle.Bold), Brushes.Black, BASifArtX + (iBrEtikHorBA * bEtikHorOffBA), BASifArtY + (iBrEtikVertBA * bEtikVertOffBA))

                iBrojac = iBrojac + 1

                If iBrEtikHorBA = bBrEtikHorBA - 1 Then
                    iBrEtikHorBA = 0 : iBrEtikVertBA = iBrEtikVertBA + 1
                Else
                    iBrEtikHorBA = iBrEtikHorBA + 1
                End If

                If iBrojac = bBrojacEtik Then
                    iBrojacDosegaVkupno = iBrojacDosegaVkupno + iBrojac
                    iBrEtikHorBA = 0
                    iBrEtikVertBA = 0
                    If iBrojacDosegaVkupno >= brEtik + 1 Then
                        rp = False
                        Exit For
                    Else
                        rp = True
                        Exit For
                    End If

                End If
            Next k

        ElseIf bKojaEtiketa = "a" Then

            ' Copies the A bar settings into the shared fields, as "ba" does with its own. Every
            ' element here adds ALeftMarg and ATopMarg to the cell origin; apart from that the
            ' boxes mirror the "d" layout.
            bVisinaLenta = AVisinaBar
            bSirinaElem = ASirinaBar
            bBrojacEtik = bBrEtikHorA * bBrEtikVertA

            For k = iBrojacDosegaVkupno To brEtik

                ' Outer frame of size aR0S × aR0V at the margin-shifted cell origin.
                e.Graphics.DrawRectangle(System.Drawing.Pens.Black, ALeftMarg + (iBrEtikHorA * bEtikHorOffA), ATopMarg + (iBrEtikVertA * bEtikVertOffA), aR0S, aR0V)
                Dim rImeArt As New RectangleF(ADImeArtX + ALeftMarg + (iBrEtikHorA * bEtikHorOffA), ADImeArtY + ATopMarg + (iBrEtikVertA * bEtikVertOffA), aR1S, aR1V)
                sKolkip.Alignment = StringAlignment.Near : sKolkip.LineAlignment = StringAlignment.Near
                e.Graphics.DrawString(KojTekstEtiketa(k).bImeart, New Font(AFImeArt, AGFImeArt, FontStyle.Bold), Brushes.Black, rImeArt, sKolkip)
                e.Graphics.DrawRectangle(System.Drawing.Pens.Black, ADImeArtX + ALeftMarg + (iBrEtikHorA * bEtikHorOffA), ADImeArtY + ATopMarg + (iBrEtikVertA * bEtikVertOffA), aR1S, aR1V)

                e.Graphics.DrawString("Cena bez danok", New Font(AFNaslov, AGFNaslov, FontStyle.Regular), Brushes.Black, ANCenaBezX + ALeftMarg + (iBrEtikHorA * bEtikHorOffA), ANCenaBezY + ATopMarg + (iBrEtikVertA * bEtikVertOffA))
                e.Graphics.DrawString("Cena so danok", New Font(AFNaslov, AGFNaslov, FontStyle.Regular), Brushes.Black, ANCenaSoX + ALeftMarg + (iBrEtikHorA * bEtikHorOffA), ANCenaSoY + ATopMarg + (iBrEtikVertA * bEtikVertOffA))

                Dim rCenaBezDDV As New RectangleF(ADCenaBezX + ALeftMarg + (iBrEtikHorA * bEtikHorOffA), ADCenaBezY + ATopMarg + (iBrEtikVertA * bEtikVertOffA), aR2S, aR2V)
                sKolkip.Alignment = StringAlignment.Center : sKolkip.LineAlignment = StringAlignment.Center
                e.Graphics.DrawString(Format(KojTekstEtiketa(k).bCenaBezDDV, "#,###,###0.00"), New Font(AFCenaG, AGFCenaG, FontStyle.Bold), Brushes.Black, rCenaBezDDV, sKolkip)
                e.Graphics.DrawRectangle(System.Drawing.Pens.Black, ADCenaBezX + ALeftMarg + (iBrEtikHorA * bEtikHorOffA), ADCenaBezY + ATopMarg + (iBrEtikVertA * bEtikVertOffA), aR2S, aR2V)

                Dim rCenaSoDDV As New RectangleF(ADCenaSoX + ALeftMarg + (iBrEtikHorA * bEtikHorOffA), ADCenaSoY + ATopMarg + (iBrEtikVertA * bEtikVertOffA), aR3S, aR3V)
                e.Graphics.DrawString(Format(KojTekstEtiketa(k).bCenaSoDDV, "#,###,###0.00"), New Font(AFCenaS, AGFCenaS, FontStyle.Bold), Brushes.Black, rCenaSoDDV, sKolkip)
                e.Graphics.DrawRectangle(System.Drawing.Pens.Black, ADCenaSoX + ALeftMarg + (iBrEtikHorA * bEtikHorOffA), ADCenaSoY + ATopMarg + (iBrEtikVertA * bEtikVertOffA), aR3S, aR3V)

                e.Graphics.DrawString("Par. vo paket", New Font(AFNaslov, AGFNaslov, FontStyle.Regular), Brushes.Black, ANKartonX + ALeftMarg + (iBrEtikHorA * bEtikHorOffA), ANKartonY + ATopMarg + (iBrEtikVertA * bEtikVertOffA))

                Dim rDParKart As New RectangleF(ADParcPakX + ALeftMarg + (iBrEtikHorA * bEtikHorOffA), ADParcPakY + ATopMarg + (iBrEtikVertA * bEtikVertOffA), aR4S, aR4V)
                sKolkip.Alignment = StringAlignment.Far : sKolkip.LineAlignment = StringAlignment.Center
                e.Graphics.DrawString(ObjVoStr(KojTekstEtiketa(k).bImaKomerc), New Font(AFCenaM, AGFCenaM, FontStyle.Bold), Brushes.Black, rDParKart, sKolkip)
                e.Graphics.DrawRectangle(System.Drawing.Pens.Black, ADParcPakX + ALeftMarg + (iBrEtikHorA * bEtikHorOffA), ADParcPakY + ATopMarg + (iBrEtikVertA * bEtikVertOffA), aR4S, aR4V)

                Dim rDSifArt As New RectangleF(ADSifArtX + ALeftMarg + (iBrEtikHorA * bEtikHorOffA), ADSifArtY + ATopMarg + (iBrEtikVertA * bEtikVertOffA), aR5S, aR5V)
                sKolkip.Alignment = StringAlignment.Center : sKolkip.LineAlignment = StringAlignment.Center
                e.Graphics.DrawString(KojTekstEtiketa(k).bSif_art, New Font(AFCenaM, AGFCenaM, FontStyle.Bold), Brushes.Black, rDSifArt, sKolkip)
                e.Graphics.DrawRectangle(System.Drawing.Pens.Black, ADSifArtX + ALeftMarg + (iBrEtikHorA * bEtikHorOffA), ADSifArtY + ATopMarg + (iBrEtikVertA * bEtikVertOffA), aR5S, aR5V)

                sKolkip.Alignment = StringAlignment.Far : sKolkip.LineAlignment = StringAlignment.Center
                Dim rDpDV As New RectangleF(ADDDVX + ALeftMarg + (iBrEtikHorA * bEtikHorOffA), ADDDVY + ATopMarg + (iBrEtikVertA * bEtikVertOffA), aR6S, aR6V)
                e.Graphics.DrawString(ObjVoStr(KojTekstEtiketa(k).bDDVProc) & " " & "%", New Font(AFCenaM, AGFCenaM, FontStyle.Bold), Brushes.Black, rDpDV, sKolkip)
                e.Graphics.DrawRectangle(System.Drawing.Pens.Black, ADDDVX + ALeftMarg + (iBrEtikHorA * bEtikHorOffA), ADDDVY + ATopMarg + (iBrEtikVertA * bEtikVertOffA), aR6S, aR6V)

                e.Graphics.DrawString("Danok", New Font(AFNaslov, AGFNaslov, FontStyle.Regular), Brushes.Black, ANDDVX + ALeftMarg + (iBrEtikHorA * bEtikHorOffA), ANDDVY + ATopMarg + (iBrEtikVertA * bEtikVertOffA))

                e.Graphics.DrawString("Cena na paket so danok", New Font(AFNaslov, AGFNaslov, FontStyle.Regular), Brushes.Black, ANCenaPakX + ALeftMarg + (iBrEtikHorA * bEtikHorOffA), ANCenaPakY + ATopMarg + (iBrEtikVertA * bEtikVertOffA))
                sKolkip.Alignment = StringAlignment.Center : sKolkip.LineAlignment = StringAlignment.Center
                Dim rCenaPak As New RectangleF(ADCenaPakX + ALeftMarg + (iBrEtikHorA * bEtikHorOffA), ADCenaPakY + ATopMarg + (iBrEtikVertA * bEtikVertOffA), aR7S, aR7V)
                e.Graphics.DrawString(Format(KojTekstEtiketa(k).bCenaPak, "#,###,###0.00"), New Font(AFCenaS, AGFCenaS, FontStyle.Bold), Brushes.Black, rCenaPak, sKolkip)
                e.Graphics.DrawRectangle(System.Drawing.Pens.Black, ADCenaPakX + ALeftMarg + (iBrEtikHorA * bEtikHorOffA), ADCenaPakY + ATopMarg + (iBrEtikVertA * bEtikVertOffA), aR7S, aR7V)

                PecBarKod(e.Graphics, KojTekstEtiketa(k).bSif_bar, ADSifBarX + ALeftMarg + (iBrEtikHorA * bEtikHorOffA), ADSifBarY + ATopMarg + (iBrEtikVertA * bEtikVertOffA))

                iBrojac = iBrojac + 1

                If iBrEtikHorA >= bBrEtikHorA - 1 Then
                    iBrEtikHorA = 0 : iBrEtikVertA = iBrEtikVertA + 1
                Else
                    iBrEtikHorA = iBrEtikHorA + 1
                End If

                If iBrojac = bBrojacEtik Then
                    iBrojacDosegaVkupno = iBrojacDosegaVkupno + iBrojac
                    iBrEtikHorA = 0
                    iBrEtikVertA = 0
                    If iBrojacDosegaVkupno >= brEtik + 1 Then
                        rp = False
                        Exit For
                    Else
                        rp = True
                        Exit For
                    End If


                End If
            Next k

        ElseIf bKojaEtiketa = "s" Then

            ' Bar settings come from the S fields, and the S-suffixed counters track the grid.
            bVisinaLenta = SVisinaBar
            bSirinaElem = SSirinaBar
            bBrojacEtik = bBrEtikHorS * bBrEtikVertS
            For k = iBrojacDosegaVkupno To brEtik

                ' The frame comes first. Then come boxes for the code, the two values, bDDVProc,
                ' bImaKomerc and the name, each drawn as text plus outline.
                e.Graphics.DrawRectangle(System.Drawing.Pens.Black, SLeftMarg + (iBrEtikHorS * bEtikHorOffS), STopMarg + (iBrEtikVertS * bEtikVertOffS), S1S, S1V)

                Dim rSifArt As New RectangleF(SSifArtX + SLeftMarg + (iBrEtikHorS * bEtikHorOffS), SSifArtY + STopMarg + (iBrEtikVertS * bEtikVertOffS), S2S, S2V)
                sKolkip.Alignment = StringAlignment.Center : sKolkip.LineAlignment = StringAlignment.Center
                e.Graphics.DrawString(KojTekstEtiketa(k).bSif_art, New Font(FSifArtS, GFSifArtS, FontStyle.Bold), Brushes.Black, rSifArt, sKolkip)
                e.Graphics.DrawRectangle(System.Drawing.Pens.Black, SSifArtX + SLeftMarg + (iBrEtikHorS * bEtikHorOffS), SSifArtY + STopMarg + (iBrEtikVertS * bEtikVertOffS), S2S, S2V)

                PecBarKod(e.Graphics, KojTekstEtiketa(k).bSif_bar, SSifBarX + SLeftMarg + (iBrEtikHorS * bEtikHorOffS), SSifBarY + STopMarg + (iBrEtikVertS * bEtikVertOffS))

                ' ImeMalCena and ImeDogCena are caption strings held in shared fields and are the
                ' same on every label. The values beneath them come from bMalCena and bDogCena.
                e.Graphics.DrawString(ImeMalCena, New Font(FNslS, GFNslS, FontStyle.Regular), Brushes.Black, SCena1NslX + SLeftMarg + (iBrEtikHorS * bEtikHorOffS), SCena1NslY + STopMarg + (iBrEtikVertS * bEtikVertOffS))
                e.Graphics.DrawString(ImeDogCena, New Font(FNslS, GFNslS, FontStyle.Regular), Brushes.Black, SCena2NslX + SLeftMarg + (iBrEtikHorS * bEtikHorOffS), SCena2NslY + STopMarg + (iBrEtikVertS * bEtikVertOffS))

                Dim rSCena1 As New RectangleF(SCena1X + SLeftMarg + (iBrEtikHorS * bEtikHorOffS), SCena1Y + STopMarg + (iBrEtikVertS * bEtikVertOffS), S3S, S3V)
                sKolkip.Alignment = StringAlignment.Center : sKolkip.LineAlignment = StringAlignment.Center
                e.Graphics.DrawString(Format(KojTekstEtiketa(k).bMalCena, "#,###,###0.00"), New Font(FCena2S, GFCena2S, FontStyle.Bold), Brushes.Black, rSCena1, sKolkip)
                e.Graphics.DrawRectangle(System.Drawing.Pens.Black, SCena1X + SLeftMarg + (iBrEtikHorS * bEtikHorOffS), SCena1Y + STopMarg + (iBrEtikVertS * bEtikVertOffS), S3S, S3V)

                Dim rSCena2 As New RectangleF(SCena2X + SLeftMarg + (iBrEtikHorS * bEtikHorOffS), SCena2Y + STopMarg + (iBrEtikVertS * bEtikVertOffS), S4S, S4V)
                e.Graphics.DrawString(Format(KojTekstEtiketa(k).bDogCena, "#,###,###0.00"), New Font(FCena2S, GFCena2S, FontStyle.Bold), Brushes.Black, rSCena2, sKolkip)
                e.Graphics.DrawRectangle(System.Drawing.Pens.Black, SCena2X + SLeftMarg + (iBrEtikHorS * bEtikHorOffS), SCena2Y + STopMarg + (iBrEtikVertS * bEtikVertOffS), S4S, S4V)


                Dim rDDV As New RectangleF(SDDVX + SLeftMarg + (iBrEtikHorS * bEtikHorOffS), SDDVY + STopMarg + (iBrEtikVertS * bEtikVertOffS), S5S, S5V)
                sKolkip.Alignment = StringAlignment.Far : sKolkip.LineAlignment = StringAlignment.Center
                e.Graphics.DrawString(ObjVoStr(KojTekstEtiketa(k).bDDVProc) & " " & "%", New Font(FSifArtS, GFSifArtS, FontStyle.Bold), Brushes.Black, rDDV, sKolkip)
                e.Graphics.DrawRectangle(System.Drawing.Pens.Black, SDDVX + SLeftMarg + (iBrEtikHorS * bEtikHorOffS), SDDVY + STopMarg + (iBrEtikVertS * bEtikVertOffS), S5S, S5V)

                e.Graphics.DrawString("Danok", New Font(FNslS, GFNslS, FontStyle.Regular), Brushes.Black, SDDVNslX + SLeftMarg + (iBrEtikHorS * bEtikHorOffS), SDDVNslY + STopMarg + (iBrEtikVertS * bEtikVertOffS))


                Dim rPar As New RectangleF(SParcX + SLeftMarg + (iBrEtikHorS * bEtikHorOffS), SParcY + STopMarg + (iBrEtikVertS * bEtikVertOffS), S6S, S6V)
                sKolkip.Alignment = StringAlignment.Far : sKolkip.LineAlignment = StringAlignment.Center
                e.Graphics.DrawString(ObjVoStr(KojTekstEtiketa(k).bImaKomerc), New Font(FSifArtS, GFSifArtS, FontStyle.Bold), Brushes.Black, rPar, sKolkip)
                e.Graphics.DrawRectangle(System.Drawing.Pens.Black, SParcX + SLeftMarg + (iBrEtikHorS * bEtikHorOffS), SParcY + STopMarg + (iBrEtikVertS * bEtikVertOffS), S6S, S6V)
                e.Graphics.DrawString("Par. vo paket", New Font(FNslS, GFNslS, FontStyle.Regular), Brushes.Black, SParcNslX + SLeftMarg + (iBrEtikHorS * bEtikHorOffS), SParcNslY + STopMarg + (iBrEtikVertS * bEtikVertOffS))


                Dim ImeArt As New RectangleF(SImeArtX + SLeftMarg + (iBrEtikHorS * bEtikHorOffS), SImeArtY + STopMarg + (iBrEtikVertS * bEtikVertOffS), S7S, S7V)
                sKolkip.Alignment = StringAlignment.Center : sKolkip.LineAlignment = StringAlignment.Center
                ' The name box outline is drawn before its text, the reverse of the other boxes.
                e.Graphics.DrawRectangle(System.Drawing.Pens.Black, SImeArtX + SLeftMarg + (iBrEtikHorS * bEtikHorOffS), SImeArtY + STopMarg + (iBrEtikVertS * bEtikVertOffS), S7S, S7V)

                e.Graphics.DrawString(KojTekstEtiketa(k).bImeart, New Font(FImeArtS, GFImeArtS, FontStyle.Bold), Brushes.Black, ImeArt, sKolkip)

                iBrojac = iBrojac + 1

                If iBrEtikHorS >= bBrEtikHorS - 1 Then
                    iBrEtikHorS = 0 : iBrEtikVertS = iBrEtikVertS + 1
                Else
                    iBrEtikHorS = iBrEtikHorS + 1
                End If

                If iBrojac = bBrojacEtik Then
                    iBrojacDosegaVkupno = iBrojacDosegaVkupno + iBrojac
                    iBrEtikHorS = 0
                    iBrEtikVertS = 0
                    If iBrojacDosegaVkupno >= brEtik + 1 Then
                        rp = False
                        Exit For
                    Else
                        rp = True
                        Exit For
                    End If


                End If
            Next k

        ElseIf bKojaEtiketa = "b" Then

            ' Each of the seven fonts is built once for the whole page. A style setting of "B"
            ' makes that font bold. funst goes back to Regular before each test; otherwise a Bold
            ' chosen for one font would carry into the next.
            Dim funst As FontStyle
            funst = FontStyle.Regular
            If SFImeArtB = "B" Then funst = FontStyle.Bold
            Dim ImeArtBF As New Font(FImeArtB, GFImeArtB, funst)
            funst = FontStyle.Regular
            If SFPaketB = "B" Then funst = FontStyle.Bold
            Dim PaketBF As New Font(FPaketB, GFPaketB, funst)
            funst = FontStyle.Regular
            If SFCenaPakB = "B" Then funst = FontStyle.Bold
            Dim CenaPakBF As New Font(FCenaPakB, GFCenaPakB, funst)
            funst = FontStyle.Regular
            If SFCenaParB = "B" Then funst = FontStyle.Bold
            Dim CenaParBF As New Font(FCenaParB, GFCenaParB, funst)
            funst = FontStyle.Regular
            If SFCenaEdB = "B" Then funst = FontStyle.Bold
            Dim CenaEdBF As New Font(FCenaEdB, GFCenaEdB, funst)
            funst = FontStyle.Regular
            If SFSlTxtB = "B" Then funst = FontStyle.Bold
            Dim SlTxtBF As New Font(FSlTxtB, GFSlTxtB, funst)
            funst = FontStyle.Regular
            If SFNslCenaB = "B" Then funst = FontStyle.Bold
            Dim NslCenaBF As New Font(FNslCenaB, GFNslCenaB, funst)


            bBrojacEtik = bBrEtikHorB * bBrEtikVertB
            sKolkip.Alignment = StringAlignment.Near
            strf.Alignment = StringAlignment.Far
            ' sRight centres the captions both ways, and sLeft centres horizontally only. strf
            ' right-aligns the values.
            sRight.Alignment = StringAlignment.Center : sRight.LineAlignment = StringAlignment.Center
            sLeft.Alignment = StringAlignment.Center
            For k = iBrojacDosegaVkupno To brEtik

                ' The name's text box is a full label pitch in size, while the outline drawn after
                ' it uses BAS × BAV.
                Dim rImeArt As New RectangleF(ImeArtBX + (iBrEtikHorB * bEtikHorOffB), ImeArtBY + (TopMargB) + (iBrEtikVertB * bEtikVertOffB), bEtikHorOffB, bEtikVertOffB)
                e.Graphics.DrawString(KojTekstEtiketa(k).bImeart, ImeArtBF, Brushes.Black, rImeArt, sKolkip)
                e.Graphics.DrawRectangle(System.Drawing.Pens.Black, ImeArtBX + (iBrEtikHorB * bEtikHorOffB), ImeArtBY + (TopMargB) + (iBrEtikVertB * bEtikVertOffB), BAS, BAV)

                If KojTekstEtiketa(k).bImaKomerc Then
                    ' Printed only when bImaKomerc is non-zero. Format with an empty pattern gives
                    ' general formatting, so 6 prints as "paket 6/1".
                    e.Graphics.DrawString("paket " & Format(KojTekstEtiketa(k).bImaKomerc, "") & "/1", PaketBF, Brushes.Black, PaketBX + (iBrEtikHorB * bEtikHorOffB), PaketBY + (TopMargB) + (iBrEtikVertB * bEtikVertOffB))
                End If

                Dim rCenaPak As New RectangleF(CenaPakBX + (iBrEtikHorB * bEtikHorOffB), CenaPakBY + (TopMargB) + (iBrEtikVertB * bEtikVertOffB) - 5, SirCenaB * 2, VisCenaB * 2)
                ' The package value is bImaKomerc × bMalCena and prints only when both are
                ' non-zero; 6 × 2.5 prints "15". Its box is twice the caption box size and starts
                ' 5 units higher.
                If KojTekstEtiketa(k).bMalCena AndAlso KojTekstEtiketa(k).bImaKomerc Then e.Graphics.DrawString(Format(KojTekstEtiketa(k).bImaKomerc * KojTekstEtiketa(k).bMalCena, ""), CenaPakBF, Brushes.Black, rCenaPak, strf)
                Dim rCenaPaket As New RectangleF(CenaPakBX + (iBrEtikHorB * bEtikHorOffB), CenaPakBY + (TopMargB) + (iBrEtikVertB * bEtikVertOffB), SirCenaB, VisCenaB)

                e.Graphics.DrawString("CENA" & vbCrLf & "ZA PAKET", NslCenaBF, Brushes.Black, rCenaPaket, sRight)
                e.Graphics.DrawRectangle(System.Drawing.Pens.Black, CenaPakBX + (iBrEtikHorB * bEtikHorOffB), CenaPakBY + (TopMargB) + (iBrEtikVertB * bEtikVertOffB), SirCenaB, VisCenaB)

                ' The box for bMalCena sits right of the caption box by SirCenaB + 140 and 30
                ' units higher.
                Dim rCenaPar As New RectangleF(CenaParBX + (iBrEtikHorB * bEtikHorOffB) + SirCenaB + 140, CenaParBY + (TopMargB) + (iBrEtikVertB * bEtikVertOffB) - 30, SirCenaB * 2, VisCenaB * 2)
                If KojTekstEtiketa(k).bMalCena Then e.Graphics.DrawString(Format(KojTekstEtiketa(k).bMalCena, ""), CenaParBF, Brushes.Black, rCenaPar, sLeft)

                Dim rCenaParB As New RectangleF(CenaParBX + (iBrEtikHorB * bEtikHorOffB), CenaParBY + (TopMargB) + (iBrEtikVertB * bEtikVertOffB), SirCenaB, VisCenaB)
                e.Graphics.DrawString("CENA ZA PAR^E" & vbCrLf & "OD PAKETOT", NslCenaBF, Brushes.Black, rCenaParB, sRight)
                e.Graphics.DrawRectangle(System.Drawing.Pens.Black, CenaParBX + (iBrEtikHorB * bEtikHorOffB), CenaParBY + (TopMargB) + (iBrEtikVertB * bEtikVertOffB), SirCenaB, VisCenaB)

                Dim rCenaEd As New RectangleF(CenaEdBX + (iBrEtikHorB * bEtikHorOffB), CenaEdBY + (TopMargB) + (iBrEtikVertB * bEtikVertOffB) - 5, SirCenaB * 2, VisCenaB * 2)
                If KojTekstEtiketa(k).bDogCena Then e.Graphics.DrawString(Format(KojTekstEtiketa(k).bDogCena, ""), CenaEdBF, Brushes.Black, rCenaEd, strf)

                Dim rCenaEdB As New RectangleF(CenaEdBX + (iBrEtikHorB * bEtikHorOffB), CenaEdBY + (TopMargB) + (iBrEtikVertB * bEtikVertOffB), SirCenaB, VisCenaB)

                e.Graphics.DrawString("EDINE^NA" & vbCrLf & "CENA", NslCenaBF, Brushes.Black, rCenaEdB, sRight)
                e.Graphics.DrawRectangle(System.Drawing.Pens.Black, CenaEdBX + (iBrEtikHorB * bEtikHorOffB), CenaEdBY + (TopMargB) + (iBrEtikVertB * bEtikVertOffB), SirCenaB, VisCenaB)

                ' The text box is half the outline height, converted by ObjVoInt; with BAV = 100
                ' it is 50 high. bSpecOpis is the same text on every label.
                Dim rSlTxt As New RectangleF(SlTxtBX + (iBrEtikHorB * bEtikHorOffB), SlTxtBY + (TopMargB) + (iBrEtikVertB * bEtikVertOffB), BAS, ObjVoInt(BAV / 2))
                e.Graphics.DrawString(bSpecOpis, SlTxtBF, Brushes.Black, rSlTxt, sLeft)

                iBrojac = iBrojac + 1

                If iBrEtikHorB >= bBrEtikHorB - 1 Then
                    iBrEtikHorB = 0 : iBrEtikVertB = iBrEtikVertB + 1
                Else
                    iBrEtikHorB = iBrEtikHorB + 1
                End If

                If iBrojac = bBrojacEtik Then
                    iBrojacDosegaVkupno = iBrojacDosegaVkupno + iBrojac
                    iBrEtikHorB = 0
                    iBrEtikVertB = 0
                    If iBrojacDosegaVkupno >= brEtik + 1 Then
                        rp = False
                        Exit For
                    Else
                        rp = True
                        Exit For
                    End If

                End If
            Next k

        ElseIf bKojaEtiketa = "de" Then

            ' The replacement fMal is built only when the name is non-blank and the size is
            ' non-zero. It then stays in use for the whole page.
            If FontDek.Trim <> "" AndAlso GFontDek <> 0 Then fMal = New Font(FontDek, GFontDek, FontStyle.Regular)
            bBrojacEtik = bBrEtikHorDek * bBrEtikVertdek

            For k = iBrojacDosegaVkupno To brEtik

                ' The text box is inset 3 units from the cell corner, while the optional frame
                ' below uses the corner itself.
                Dim rDekl As New RectangleF(LMargDek + (iBrEtikHorDe * bEtikHorOffDek) + 3, TMargDek + (iBrEtikVertDe * bEtikVertOffDek) + 3, bEtikHorOffDek, bEtikVertOffDek)
                sKolkip.Alignment = StringAlignment.Near
                e.Graphics.DrawString(KojTekstEtiketa(k).bImeart, fMal, Brushes.Black, rDekl, sKolkip)
                If PecRamkaDekl = "D" Then
                    e.Graphics.DrawRectangle(System.Drawing.Pens.Black, LMargDek + (iBrEtikHorDe * bEtikHorOffDek), TMargDek + (iBrEtikVertDe * bEtikVertOffDek), bEtikHorOffDek, bEtikVertOffDek)
                End If

                If KojTekstEtiketa(k).bSif_bar.Trim <> "" Then
                    ' The barcode is anchored to the bottom of the cell. With a pitch of 150 and a
                    ' bar height of 40, its top lies 150 − 40 − 15 = 95 below the cell top. The
                    ' code is trimmed before it is drawn.
                    PecBarKod(e.Graphics, KojTekstEtiketa(k).bSif_bar.Trim, LMargDek + (iBrEtikHorDe * bEtikHorOffDek) + 5, TMargDek + (iBrEtikVertDe * bEtikVertOffDek) + bEtikVertOffDek - bVisinaLenta - 15)
                End If

                iBrojac = iBrojac + 1

                If iBrEtikHorDe >= bBrEtikHorDek - 1 Then
                    iBrEtikHorDe = 0 : iBrEtikVertDe = iBrEtikVertDe + 1
                Else
                    iBrEtikHorDe = iBrEtikHorDe + 1
                End If

                If iBrojac = bBrojacEtik Then
                    iBrojacDosegaVkupno = iBrojacDosegaVkupno + iBrojac
                    iBrEtikHorDe = 0
                    iBrEtikVertDe = 0
                    If iBrojacDosegaVkupno >= brEtik + 1 Then
                        rp = False
                        Exit For
                    Else
                        rp = True
                        Exit For
                    End If

                End If
            Next k
        ElseIf bKojaEtiketa = "tac" Then

            ' This layout has its own 128B-suffixed grid, margins and fonts. Its barcodes go to
            ' Kreiraj128B with the configured bar width and height.
            bBrojacEtik = bBrEtikHor128B * bBrEtikVert128B

            For k = iBrojacDosegaVkupno To brEtik


                ' The height is reduced by the box's own y offset, so its bottom edge sits
                ' bRectImeVis128B below the top margin whatever iImeAlt128BY is.
                Dim rImeAlt As New RectangleF(iLMarg128B + iImeAlt128BX + (iBrEtikHor128B * bEtikHorOff128B), iTMarg128B + iImeAlt128BY + (iBrEtikVert128B * bEtikVertOff128B), bRectImeSir128B, bRectImeVis128B - iImeAlt128BY)

                Dim rImeArt As New RectangleF(iLMarg128B + iImeArt128BX + (iBrEtikHor128B * bEtikHorOff128B), iTMarg128B + iImeArt128BY + (iBrEtikVert128B * bEtikVertOff128B), bRectImeSir128B, bRectImeVis128B)
                strf.Alignment = StringAlignment.Far
                sKolkip.Alignment = StringAlignment.Near
                If bPecIme = DaNe.Da Then
                    ' Both names print only when bPecIme is set, and the second name is
                    ' right-aligned through strf.
                    e.Graphics.DrawString(KojTekstEtiketa(k).bImeart, New Font(FontImeArt128B, GFontImeArt128B, FontStyle.Regular), Brushes.Black, rImeArt, sKolkip)
                    e.Graphics.DrawString(KojTekstEtiketa(k).bImeArt2, New Font(FontImeAlt128B, GFontImeAlt128B, FontStyle.Regular), Brushes.Black, rImeAlt, strf)
                End If


                ' A zero bCena skips the value. Otherwise it prints with group separators at a
                ' point rather than in a box.
                If KojTekstEtiketa(k).bCena Then
                    e.Graphics.DrawString(Format(KojTekstEtiketa(k).bCena, "#,###,###0.00"), New Font(FontCena128B, GFontCena128B, FontStyle.Regular), Brushes.Black, iLMarg128B + iCena128BX + (iBrEtikHor128B * bEtikHorOff128B), iTMarg128B + iCena128BY + (iBrEtikVert128B * bEtikVertOff128B))
                End If

                If bPecBarKod = DaNe.Da Then
                    Kreiraj128B(e.Graphics, KojTekstEtiketa(k).bSif_bar, iLMarg128B + iBarKod128BX + (iBrEtikHor128B * bEtikHorOff128B), iTMarg128B + iBarKOd128BY + (iBrEtikVert128B * bEtikVertOff128B), iSirBar128B, iVisBar128B)
                End If

                iBrojac = iBrojac + 1

                If iBrEtikHor128B >= bBrEtikHor128B - 1 Then
                    iBrEtikHor128B = 0 : iBrEtikVert128B = iBrEtikVert128B + 1
                Else
                    iBrEtikHor128B = iBrEtikHor128B + 1
                End If

                If iBrojac = bBrojacEtik Then
                    iBrojacDosegaVkupno = iBrojacDosegaVkupno + iBrojac
                    iBrEtikHor128B = 0
                    iBrEtikVert128B = 0
                    If iBrojacDosegaVkupno >= brEtik + 1 Then
                        rp = False
                        Exit For
                    Else
                        rp = True
                        Exit For
                    End If

                End If
            Next k
        ElseIf bKojaEtiketa = "lanravan" Then

            ' Capacity and positions come from this layout's own counters and margins. sKolkip
            ' stays left-aligned for the whole page.
            bBrojacEtik = bBrEtikHorLANRAVAN * bBrEtikVertLANRAVAN
            sKolkip.Alignment = StringAlignment.Near


            For k = iBrojacDosegaVkupno To brEtik

                Dim rDeklImeArt As New RectangleF(iLMargLANRAVAN + iImeArtMIKX + (iBrEtikHorLANRAVAN * bEtikHorOffLANRAVAN), iTMargLANRAVAN + iImeArtMIKY + (iBrEtikVertLANRAVAN * bEtikVertOffLANRAVAN), bRectImeSirLANRAVAN, bRectImeVisLANRAVAN)
                Dim rDekl As New RectangleF(iLMargLANRAVAN + iDeklArtMIKX + (iBrEtikHorLANRAVAN * bEtikHorOffLANRAVAN), iTMargLANRAVAN + iDeklArtMIKY + (iBrEtikVertLANRAVAN * bEtikVertOffLANRAVAN), bRectImeSirLANRAVAN, bRectImeVisLANRAVAN)
                If KojTekstEtiketa(k).bImeart.Trim <> "" Then
                    e.Graphics.DrawString(KojTekstEtiketa(k).bImeart, New Font(FontImeArtLANRAVAN, GFontImeArtLANRAVAN, FontStyle.Regular), Brushes.Black, rDeklImeArt, sKolkip)
                End If
                If KojTekstEtiketa(k).bDeklArt <> "" Then
                    ' The declaration uses the name font family at 4 points smaller, e.g. 8 when
                    ' the name is 12.
                    e.Graphics.DrawString(KojTekstEtiketa(k).bDeklArt, New Font(FontImeArtLANRAVAN, GFontImeArtLANRAVAN - 4, FontStyle.Regular), Brushes.Black, rDekl, sKolkip)
                End If

                ' Both bImeArt2 and the code line below are left out for one specific KojaFirma
                ' value.
                If KojaFirma <> "FINT" AndAlso KojTekstEtiketa(k).bImeArt2.Trim <> "" Then
                    e.Graphics.DrawString(KojTekstEtiketa(k).bImeArt2, New Font(FontKolicLANRAVAN, GFontKolicLANRAVAN, FontStyle.Regular), Brushes.Black, iLMargLANRAVAN + iLotBrMIKX + (iBrEtikHorLANRAVAN * bEtikHorOffLANRAVAN), iTMargLANRAVAN + iLotBrMIKY + (iBrEtikVertLANRAVAN * bEtikVertOffLANRAVAN))
                End If

                ' A code of "0" counts as absent. bEdMera follows the code after a space, and Trim
                ' drops that space when bEdMera is blank.
                If KojaFirma <> "FINT" AndAlso KojTekstEtiketa(k).bSif_art.Trim <> "" AndAlso KojTekstEtiketa(k).bSif_art <> "0" Then
                    e.Graphics.DrawString(Trim(KojTekstEtiketa(k).bSif_art & " " & KojTekstEtiketa(k).bEdMera), New Font(FontKolicLANRAVAN, GFontKolicLANRAVAN, FontStyle.Regular), Brushes.Black, iLMargLANRAVAN + iKolicMIKX + (iBrEtikHorLANRAVAN * bEtikHorOffLANRAVAN), iTMargLANRAVAN + iKolicMIKY + (iBrEtikVertLANRAVAN * bEtikVertOffLANRAVAN))
                End If

                If KojTekstEtiketa(k).bDatRok.Trim <> "" Then e.Graphics.DrawString(KojTekstEtiketa(k).bDatRok, New Font(FontKolicLANRAVAN, GFontKolicLANRAVAN, FontStyle.Regular), Brushes.Black, iLMargLANRAVAN + iRokMIKX + (iBrEtikHorLANRAVAN * bEtikHorOffLANRAVAN), iTMargLANRAVAN + iRokMIKY + (iBrEtikVertLANRAVAN * bEtikVertOffLANRAVAN))

                If KojTekstEtiketa(k).bSif_bar.Trim <> "" Then
                    ' A value that IsNumeric accepts goes to PecBarKod. Anything else, such as a
                    ' value containing letters, goes to Kreiraj128B with this layout's bar size.
                    If IsNumeric(KojTekstEtiketa(k).bSif_bar) = MzE Then
                        PecBarKod(e.Graphics, KojTekstEtiketa(k).bSif_bar, iLMargLANRAVAN + iBarKodMIKX + (iBrEtikHorLANRAVAN * bEtikHorOffLANRAVAN), iTMargLANRAVAN + iBarKOdMIKY + (iBrEtikVertLANRAVAN * bEtikVertOffLANRAVAN))
                    Else
                        Kreiraj128B(e.Graphics, KojTekstEtiketa(k).bSif_bar, iLMargLANRAVAN + iBarKodMIKX + (iBrEtikHorLANRAVAN * bEtikHorOffLANRAVAN), iTMargLANRAVAN + iBarKOdMIKY + (iBrEtikVertLANRAVAN * bEtikVertOffLANRAVAN), iSirBarLANRAVAN, iVisBarLANRAVAN)
                    End If
                End If

                iBrojac = iBrojac + 1

                If iBrEtikHorLANRAVAN >= bBrEtikHorLANRAVAN - 1 Then
                    iBrEtikHorLANRAVAN = 0 : iBrEtikVertLANRAVAN = iBrEtikVertLANRAVAN + 1
                Else
                    iBrEtikHorLANRAVAN = iBrEtikHorLANRAVAN + 1
                End If

                If iBrojac = bBrojacEtik Then
                    iBrojacDosegaVkupno = iBrojacDosegaVkupno + iBrojac
                    iBrEtikHorLANRAVAN = 0
                    iBrEtikVertLANRAVAN = 0
                    If iBrojacDosegaVkupno >= brEtik + 1 Then
                        rp = False
                        Exit For
                    Else
                        rp = True
                        Exit For
                    End If

                End If
            Next k
        ElseIf bKojaEtiketa = "mikdekl" Then

            ' The PictureBox only holds the logo image. The logo is read once per page, and only
            ' if the file exists under PatekaExe; a missing file just leaves the logo out.
            Dim PicLanravan As New PictureBox
            PicLanravan.Size = New System.Drawing.Size(20, 20)
            If System.IO.File.Exists(PatekaExe & "Logo.jpg") = MzE Then PicLanravan.Image = Image.FromFile(PatekaExe & "Logo.jpg")

            ' Built once and used to measure each name. The name itself is drawn with a new font
            ' of the same family, size and style.
            Dim fDekImeArt As New Font(FontImeArtLANRAVAN2, GFontImeArtLANRAVAN2, FontStyle.Bold)

            bBrojacEtik = bBrEtikHorLANRAVAN2 * bBrEtikVertLANRAVAN2
            Dim sKolkipDekl As New StringFormat
            sKolkip.Alignment = StringAlignment.Near
            sKolkipDekl.Alignment = StringAlignment.Near
            sKolkipDekl.LineAlignment = StringAlignment.Far
            Dim sKolkipPret As New StringFormat
            sKolkipPret.Alignment = StringAlignment.Center


            For k = iBrojacDosegaVkupno To brEtik

                ' The name box is 30 units narrower than the configured width.
                Dim rDeklImeArt As New RectangleF(iLMargLANRAVAN2 + iImeArtMIKX2 + (iBrEtikHorLANRAVAN2 * bEtikHorOffLANRAVAN2), iTMargLANRAVAN2 + iImeArtMIKY2 + (iBrEtikVertLANRAVAN2 * bEtikVertOffLANRAVAN2), bRectImeSirLANRAVAN2 - 30, bRectImeVisLANRAVAN2)
                Dim rDekl As New RectangleF(iLMargLANRAVAN2 + iDeklArtMIKX2 + (iBrEtikHorLANRAVAN2 * bEtikHorOffLANRAVAN2), iTMargLANRAVAN2 + iDeklArtMIKY2 + (iBrEtikVertLANRAVAN2 * bEtikVertOffLANRAVAN2), bRectImeSirLANRAVAN2, bRectImeVisLANRAVAN2)
                Dim rImePret As New RectangleF(iLMargLANRAVAN2 + iImePretMIKX2 + (iBrEtikHorLANRAVAN2 * bEtikHorOffLANRAVAN2), iTMargLANRAVAN2 + iImePretMIKY2 + (iBrEtikVertLANRAVAN2 * bEtikVertOffLANRAVAN2), bRectImePretSirLANRAVAN2, bRectImePretVisLANRAVAN2)

                ' The measured height of the name pushes the subtitle box down by that amount, so
                ' the subtitle starts below the name's text.
                Dim vo As SizeF = e.Graphics.MeasureString(KojTekstEtiketa(k).bImeart, fDekImeArt)
                Dim ii As Single = vo.Height
                Dim rImeArtp As New RectangleF(iLMargLANRAVAN2 + iImeArtMIKX2 + (iBrEtikHorLANRAVAN2 * bEtikHorOffLANRAVAN2), (iTMargLANRAVAN2 + iImeArtMIKY2 + (iBrEtikVertLANRAVAN2 * bEtikVertOffLANRAVAN2)) + ii, bRectImeSirLANRAVAN2 - 30, bRectImeVisLANRAVAN2)

                If PicLanravan.Image IsNot Nothing Then
                    ' DrawImage given only a position draws the logo at its own size; the 20 × 20
                    ' PictureBox size does not scale it.
                    e.Graphics.DrawImage(PicLanravan.Image, iLMargLANRAVAN2 + iLogoMIKX2 + (iBrEtikHorLANRAVAN2 * bEtikHorOffLANRAVAN2), iTMargLANRAVAN2 + iLogoMIKY2 + (iBrEtikVertLANRAVAN2 * bEtikVertOffLANRAVAN2))
                End If

                ' The shop name prints when KojaFirma is "LANRAVAN" or when the setting is "D", and it
                ' must be non-blank.
                If KojaFirma = "LANRAVAN" OrElse PecEtikImePretLANRAVAN2 = "D" Then
                    If sImePret.Trim <> "" Then e.Graphics.DrawString(sImePret.Trim, New Font(FontImePretLANRAVAN2, GFontImePretLANRAVAN2, FontStyle.Bold), Brushes.Black, rImePret, sKolkipPret)
                End If
                If KojTekstEtiketa(k).bImeart.Trim <> "" Then
                    e.Graphics.DrawString(KojTekstEtiketa(k).bImeart, New Font(FontImeArtLANRAVAN2, GFontImeArtLANRAVAN2, FontStyle.Bold), Brushes.Black, rDeklImeArt, sKolkip)
                End If
                ' For any KojaFirma other than "LANRAVAN" the subtitle is shown, and the declaration
                ' uses a font 2 pt smaller.
                If KojaFirma <> "LANRAVAN" AndAlso KojTekstEtiketa(k).bImePodg <> "" Then
                    e.Graphics.DrawString(KojTekstEtiketa(k).bImePodg, New Font(FontImeArtLANRAVAN2, GFontImeArtLANRAVAN2 - 2, FontStyle.Regular), Brushes.Black, rImeArtp, sKolkip)
                End If
                If KojTekstEtiketa(k).bDeklArt <> "" Then
                    Dim fontDeklLanravan2 As Single = GFontKolicLANRAVAN2
                    If KojaFirma <> "LANRAVAN" Then fontDeklLanravan2 = GFontKolicLANRAVAN2 - 2

                    ' sKolkipDekl pins the declaration to the bottom of its box.
                    e.Graphics.DrawString(KojTekstEtiketa(k).bDeklArt, New Font(FontImeArtLANRAVAN2, fontDeklLanravan2, FontStyle.Regular), Brushes.Black, rDekl, sKolkipDekl)
                End If
                If KojTekstEtiketa(k).bImeArt2.Trim <> "" Then
                    e.Graphics.DrawString(KojTekstEtiketa(k).bImeArt2.Trim, New Font(FontKolicLANRAVAN2, GFontKolicLANRAVAN2, FontStyle.Bold), Brushes.Black, iLMargLANRAVAN2 + iKolicMIKX2 + (iBrEtikHorLANRAVAN2 * bEtikHorOffLANRAVAN2), iTMargLANRAVAN2 + iKolicMIKY2 + (iBrEtikVertLANRAVAN2 * bEtikVertOffLANRAVAN2))
                End If
                If KojTekstEtiketa(k).bSif_bar.Trim <> "" Then
                    If IsNumeric(KojTekstEtiketa(k).bSif_bar) = MzE Then
                        PecBarKod(e.Graphics, KojTekstEtiketa(k).bSif_bar, iLMargLANRAVAN2 + iBarKodMIKX2 + (iBrEtikHorLANRAVAN2 * bEtikHorOffLANRAVAN2), iTMargLANRAVAN2 + iBarKOdMIKY2 + (iBrEtikVertLANRAVAN2 * bEtikVertOffLANRAVAN2))
                    Else
                        Kreiraj128B(e.Graphics, KojTekstEtiketa(k).bSif_bar, iLMargLANRAVAN2 + iBarKodMIKX2 + (iBrEtikHorLANRAVAN2 * bEtikHorOffLANRAVAN2), iTMargLANRAVAN2 + iBarKOdMIKY2 + (iBrEtikVertLANRAVAN2 * bEtikVertOffLANRAVAN2), iSirBarLANRAVAN2, iVisBarLANRAVAN2)
                    End If

                End If
                ' The second code prints only when PecNomLANRAVAN2 is "D" and bSif_bar2 is
                ' non-blank. PecEAN13LANRAVAN2 then chooses between EAN13, which takes the shared
                ' bar width and height, and PecBarKod.
                If PecNomLANRAVAN2 = "D" AndAlso KojTekstEtiketa(k).bSif_bar2.Trim <> "" Then
                    If PecEAN13LANRAVAN2 = "D" Then
                        KreirajEAN13(e.Graphics, KojTekstEtiketa(k).bSif_bar2, iLMargLANRAVAN2 + iNomMIKX2 + (iBrEtikHorLANRAVAN2 * bEtikHorOffLANRAVAN2), iTMargLANRAVAN2 + iNomMIKY2 + (iBrEtikVertLANRAVAN2 * bEtikVertOffLANRAVAN2), ObjVoInt(bSirinaElem), bVisinaLenta, KojTekstEtiketa(k).bSif_art)
                    Else
                        PecBarKod(e.Graphics, KojTekstEtiketa(k).bSif_bar2, iLMargLANRAVAN2 + iNomMIKX2 + (iBrEtikHorLANRAVAN2 * bEtikHorOffLANRAVAN2), iTMargLANRAVAN2 + iNomMIKY2 + (iBrEtikVertLANRAVAN2 * bEtikVertOffLANRAVAN2))
                    End If

                End If

                iBrojac = iBrojac + 1

                If iBrEtikHorLANRAVAN2 >= bBrEtikHorLANRAVAN2 - 1 Then
                    iBrEtikHorLANRAVAN2 = 0 : iBrEtikVertLANRAVAN2 = iBrEtikVertLANRAVAN2 + 1
                Else
                    iBrEtikHorLANRAVAN2 = iBrEtikHorLANRAVAN2 + 1
                End If

                If iBrojac = bBrojacEtik Then
                    iBrojacDosegaVkupno = iBrojacDosegaVkupno + iBrojac
                    iBrEtikHorLANRAVAN2 = 0
                    iBrEtikVertLANRAVAN2 = 0
                    If iBrojacDosegaVkupno >= brEtik + 1 Then
                        rp = False
                        Exit For
                    Else
                        rp = True
                        Exit For
                    End If

                End If
            Next k
            ' The logo image and its holder are released after the page, and every page loads them
            ' again.
            If PicLanravan.Image IsNot Nothing Then PicLanravan.Image.Dispose()
            PicLanravan.Dispose()

        ElseIf bKojaEtiketa = "kor" Then

            ' Shares its capacity, counters and rectangle settings (the Kor fields) with
            ' "kontrbr".
            bBrojacEtik = bBrEtikHorKor * bBrEtikVertKor
            sKolkip.Alignment = StringAlignment.Near

            ' Writes fixed values into FontImeArt128B and GFontImeArt128B, fields the "tac" layout
            ' reads. They keep these values after this page.
            FontImeArt128B = "Tahoma" : GFontImeArt128B = 9
            For k = iBrojacDosegaVkupno To brEtik

                Dim rDeklImeArt As New RectangleF(iLMargKor + iKorX + (iBrEtikHorKor * bEtikHorOffKor), iTMargKor + iKorY + (iBrEtikVertKor * bEtikVertOffKor), bRectImeSirKor, bRectImeVisKor)
                If KojTekstEtiketa(k).bImeart.Trim <> "" Then e.Graphics.DrawString(KojTekstEtiketa(k).bImeart, New Font(FontKor, GFontKor, FontStyle.Regular), Brushes.Black, rDeklImeArt, sKolkip)

                iBrojac = iBrojac + 1

                If iBrEtikHorKor >= bBrEtikHorKor - 1 Then
                    iBrEtikHorKor = 0 : iBrEtikVertKor = iBrEtikVertKor + 1
                Else
                    iBrEtikHorKor = iBrEtikHorKor + 1
                End If

                If iBrojac = bBrojacEtik Then
                    iBrojacDosegaVkupno = iBrojacDosegaVkupno + iBrojac
                    iBrEtikHorKor = 0
                    iBrEtikVertKor = 0
                    If iBrojacDosegaVkupno >= brEtik + 1 Then
                        rp = False
                        Exit For
                    Else
                        rp = True
                        Exit For
                    End If

                End If
            Next k

        ElseIf bKojaEtiketa = "kontrbr" Then

            ' Uses the same grid and name rectangle as "kor", but adds a code and a barcode under
            ' the name.
            bBrojacEtik = bBrEtikHorKor * bBrEtikVertKor

            For k = iBrojacDosegaVkupno To brEtik

                Dim vistIme As Integer = 0
                Dim rDeklImeArt As New RectangleF(iLMargKor + iKorX + (iBrEtikHorKor * bEtikHorOffKor), iTMargKor + iKorY + (iBrEtikVertKor * bEtikVertOffKor), bRectImeSirKor, bRectImeVisKor)
                If KojTekstEtiketa(k).bImeart.Trim <> "" Then
                    Dim vo As SizeF = e.Graphics.MeasureString(KojTekstEtiketa(k).bImeart, New Font(FontKor, GFontKor, FontStyle.Regular))
                    ' vistIme is the measured name height plus one, e.g. 15 for a height of 14. It
                    ' stays 0 for a blank name, so the barcode then starts at the name box's top.
                    vistIme = ObjVoInt(vo.Height + 1)
                    e.Graphics.DrawString(KojTekstEtiketa(k).bImeart, New Font(FontKor, GFontKor, FontStyle.Regular), Brushes.Black, rDeklImeArt, sKolkip)
                End If

                If KojTekstEtiketa(k).bSif_art <> "" Then
                    ' The code is placed at iRbrKorX/Y plus the cell offset, without iLMargKor or
                    ' iTMargKor.
                    e.Graphics.DrawString(KojTekstEtiketa(k).bSif_art, New Font(FontKor, GFontKor, FontStyle.Regular), Brushes.Black, iRbrKorX + (iBrEtikHorKor * bEtikHorOffKor), iRbrKorY + (iBrEtikVertKor * bEtikVertOffKor))
                End If


                If KojTekstEtiketa(k).bSif_bar.Trim <> "" Then
                    ' The barcode goes at the name box's corner, pushed down by vistIme, and uses
                    ' the shared bSirinaElem and bVisinaLenta.
                    Kreiraj128B(e.Graphics, KojTekstEtiketa(k).bSif_bar, iLMargKor + iKorX + (iBrEtikHorKor * bEtikHorOffKor), iTMargKor + iKorY + (iBrEtikVertKor * bEtikVertOffKor) + vistIme, bSirinaElem, bVisinaLenta)
                End If

                iBrojac = iBrojac + 1

                If iBrEtikHorKor >= bBrEtikHorKor - 1 Then
                    iBrEtikHorKor = 0 : iBrEtikVertKor = iBrEtikVertKor + 1
                Else
                    iBrEtikHorKor = iBrEtikHorKor + 1
                End If

                If iBrojac = bBrojacEtik Then
                    iBrojacDosegaVkupno = iBrojacDosegaVkupno + iBrojac
                    iBrEtikHorKor = 0
                    iBrEtikVertKor = 0
                    If iBrojacDosegaVkupno >= brEtik + 1 Then
                        rp = False
                        Exit For
                    Else
                        rp = True
                        Exit For
                    End If

                End If
            Next k

        ElseIf bKojaEtiketa = "slob" Then

            ' This layout has its own capacity fields, but it moves through the shared
            ' iBrEtikHor/iBrEtikVert counters with pitches iEtikHorOff and iEtikVertOff.
            bBrojacEtik = slobBrEtikHor * slobBrEtikVert
            ' The end index comes from BarKodovi and replaces both the KojTekstEtiketa index and
            ' the test-mode limit. Every page recomputes it the same way.
            brEtik = UBound(BarKodovi)
            Dim BarKdApostr As String

            For k = iBrojacDosegaVkupno To brEtik

                BarKdApostr = BarKodovi(k)

                ' Numeric codes go to PecBarKod at integer coordinates; the rest go to Kreiraj128B
                ' with iSirBar × iVisBar.
                If IsNumeric(BarKodovi(k)) = MzE Then
                    PecBarKod(e.Graphics, BarKodovi(k), ObjVoInt(iSlTekstX + (iBrEtikHor * iEtikHorOff)), ObjVoInt(iSlTekstY + (iBrEtikVert * iEtikVertOff)))
                Else
                    Kreiraj128B(e.Graphics, BarKodovi(k), iSlTekstX + (iBrEtikHor * iEtikHorOff), iSlTekstY + (iBrEtikVert * iEtikVertOff), iSirBar, iVisBar)
                End If

                BarKdApostr = Nothing
                iBrojac = iBrojac + 1

                If iBrEtikHor >= slobBrEtikHor - 1 Then
                    iBrEtikHor = 0 : iBrEtikVert = iBrEtikVert + 1
                Else
                    iBrEtikHor = iBrEtikHor + 1
                End If

                If iBrojac = bBrojacEtik Then
                    iBrojacDosegaVkupno = iBrojacDosegaVkupno + iBrojac
                    iBrEtikHor = 0
                    iBrEtikVert = 0
                    If iBrojacDosegaVkupno >= brEtik + 1 Then
                        rp = False
                        Exit For
                    Else
                        rp = True
                        Exit For
                    End If

                End If
            Next k
        ElseIf bKojaEtiketa = "gap" Then

            ' The picture is loaded from PatekaExe on every page, drawn on every label, and
            ' released after the loop.
            Dim PicGap As New PictureBox
            PicGap.Size = New System.Drawing.Size(20, 20)
            PicGap.Image = Image.FromFile(PatekaExe & "Wash.jpg")

            bBrojacEtik = bBrEtikHorF * bBrEtikVertF

            Dim ImeArtGap As Font
            Dim FontCenaGap As Font
            Dim FontCenaGap12 As Font
            Dim FontCenaGap10 As Font
            Dim FontTekstGap As Font

            ' Fonts are built once per page. A blank name falls back to TekProm.fontTek at 8 for
            ' text, and to a fixed bold set of 14, 11 and 11 for the amounts.
            If FontImeArtF <> "" Then
                ImeArtGap = New Font(FontImeArtF, GFontImeArtF, FontStyle.Regular)
            Else
                ImeArtGap = New Font(TekProm.fontTek, 8, FontStyle.Regular)
            End If

            If FontCenaF <> "" Then
                FontCenaGap = New Font(FontCenaF, GFontCenaF, FontStyle.Regular Or FontStyle.Bold)
                ' The smaller amount fonts are 3 and 4 points below GFontCenaF: with 16 they are
                ' 13 and 12.
                FontCenaGap12 = New Font(FontCenaF, GFontCenaF - 3, FontStyle.Regular Or FontStyle.Bold)
                FontCenaGap10 = New Font(FontCenaF, GFontCenaF - 4, FontStyle.Regular Or FontStyle.Bold)
            Else
                FontCenaGap = New Font("Arial Narrow", 14, FontStyle.Regular Or FontStyle.Bold)
                FontCenaGap12 = New Font("Arial Narrow", 11, FontStyle.Regular Or FontStyle.Bold)
                FontCenaGap10 = New Font("Arial Narrow", 11, FontStyle.Regular Or FontStyle.Bold)
            End If


            If FontTekstF <> "" Then
                FontTekstGap = New Font(FontTekstF, GFontTekstF, FontStyle.Regular)
            Else
                FontTekstGap = New Font(TekProm.fontTek, 8, FontStyle.Regular)
            End If


            For k = iBrojacDosegaVkupno To brEtik

                Dim rImeArtG As New RectangleF(iImeArtXF + (iBrEtikHor * bEtikHorOffF), iImeArtYF + (iBrEtikVert * bEtikVertOffF), iSirImeArtF, iVisImeArtF)
                ' The amount box is a fixed 100 × 100, and the strike line below uses that same
                ' 100-unit width.
                Dim rDenarF As New RectangleF(iDenariXF + (iBrEtikHor * bEtikHorOffF), iDenariYF + (iBrEtikVert * bEtikVertOffF), 100, 100)
                Dim rTekst As New RectangleF(iTekstXF + (iBrEtikHor * bEtikHorOffF), iTekstYF + (iBrEtikVert * bEtikVertOffF), iSirTekstF, iVisTekstF)

                US = Format(KojTekstEtiketa(k).bCena, "#####0.00")
                centi = Mid(US, 1, US.Length - 3)
                Dim pari As String = Mid(US, centi.Length + 2, 2)

                strf.Alignment = StringAlignment.Far : sKolkip.Alignment = StringAlignment.Near
                If bPecIme = DaNe.Da Then
                    e.Graphics.DrawString(KojTekstEtiketa(k).bImeart, ImeArtGap, Brushes.Black, rImeArtG, sKolkip)
                End If

                If KojTekstEtiketa(k).bCena Then

                    ' With Zemi.JazikIzv "BG", the full two-decimal amount prints with the suffix
                    ' from resTek.GetStrRob("drzava_val"), trimmed on the right. Otherwise the
                    ' whole part takes ImeVal and the decimals are drawn separately.
                    If Zemi.JazikIzv = "BG" Then

                        If KojTekstEtiketa(k).bStaraCena Then
                            Dim vo As SizeF = e.Graphics.MeasureString(Format(KojTekstEtiketa(k).bStaraCena, ""), FontCenaGap)
                            ' Half the measured text height plus one; a height of 20 gives 11. The
                            ' line below crosses the old value at this depth.
                            Dim vi As Integer = ObjVoInt(vo.Height / 2 + 1)
                            ' The old price keeps its fraction, so an old price of 12.90 prints
                            ' as 12.90.
                            e.Graphics.DrawString(Format(KojTekstEtiketa(k).bStaraCena, "#####0.00") & RTrim(resTek.GetStrRob("drzava_val")), FontCenaGap, Brushes.Black, rDenarF, strf)
                            ' The line spans the full 100-unit width of rDenarF from its left
                            ' edge.
                            e.Graphics.DrawLine(System.Drawing.Pens.Black, iDenariXF + (iBrEtikHor * bEtikHorOffF), iDenariYF + (iBrEtikVert * bEtikVertOffF) + vi, iDenariXF + (iBrEtikHor * bEtikHorOffF) + 100, iDenariYF + (iBrEtikVert * bEtikVertOffF) + vi)
                            ' The current value goes 10 units below the crossing line.
                            Dim rDenar As New RectangleF(iDenariXF + (iBrEtikHor * bEtikHorOffF), iDenariYF + (iBrEtikVert * bEtikVertOffF) + vi + 10, 100, 100)
                            e.Graphics.DrawString(US & RTrim(resTek.GetStrRob("drzava_val")), FontCenaGap, Brushes.Black, rDenar, strf)
                        Else
                            e.Graphics.DrawString(US & RTrim(resTek.GetStrRob("drzava_val")), FontCenaGap, Brushes.Black, rDenarF, strf)
                        End If

                    Else
                        e.Graphics.DrawString(centi & ImeVal, FontCenaGap, Brushes.Black, rDenarF, strf)
                        ' The decimals are left out when sokriDeni is "D".
                        If sokriDeni <> "D" Then
                            e.Graphics.DrawString(pari, FontCenaGap12, Brushes.Black, iPariXF + (iBrEtikHor * bEtikHorOffF), iPariYF + (iBrEtikVert * bEtikVertOffF))
                        End If
                    End If

                End If
                ' The barcode prints only when bPecBarKod is set and the code is non-blank.
                If bPecBarKod = DaNe.Da AndAlso KojTekstEtiketa(k).bSif_bar.Trim <> "" Then
                    PecBarKod(e.Graphics, KojTekstEtiketa(k).bSif_bar, iSifBarXF + (iBrEtikHor * bEtikHorOffF), iSifBarYF + (iBrEtikVert * bEtikVertOffF))
                End If

                ' Outside "BG", a non-zero bStaraCena also appears under the barcode as its whole
                ' part only, struck through; 12.90 prints "12" plus ImeVal.
                If KojTekstEtiketa(k).bStaraCena Then
                    Dim vo As SizeF = e.Graphics.MeasureString(Format(KojTekstEtiketa(k).bStaraCena, ""), FontCenaGap10)
                    Dim vi As Integer = ObjVoInt(vo.Height / 2 + 1)

                    Dim vo2 As SizeF = e.Graphics.MeasureString(Format(Math.Floor(KojTekstEtiketa(k).bStaraCena), "#0"), FontCenaGap10)
                    ' The line length is the width of the whole-number digits plus one, so it does
                    ' not run under the suffix.
                    Dim sir As Integer = ObjVoInt(vo2.Width) + 1

                    If Zemi.JazikIzv <> "BG" Then
                        ' Placed 10 units below the bar height, measured from the barcode's top.
                        e.Graphics.DrawString(Format(Math.Floor(KojTekstEtiketa(k).bStaraCena), "#0") & ImeVal, FontCenaGap10, Brushes.Black, iSifBarXF + (iBrEtikHor * bEtikHorOffF), iSifBarYF + (iBrEtikVert * bEtikVertOffF) + bVisinaLenta + 10)
                        e.Graphics.DrawLine(System.Drawing.Pens.Black, iSifBarXF + (iBrEtikHor * bEtikHorOffF), iSifBarYF + (iBrEtikVert * bEtikVertOffF) + bVisinaLenta + 10 + vi, iSifBarXF + (iBrEtikHor * bEtikHorOffF) + sir, iSifBarYF + (iBrEtikVert * bEtikVertOffF) + bVisinaLenta + 10 + vi)
                    End If
                End If
                ' The code prints unless PecSifArtF is "N".
                If PecSifArtF <> "N" Then e.Graphics.DrawString(KojTekstEtiketa(k).bSif_art, New Font("Arial Narrow", 8), Brushes.Black, iSifArtXF + (iBrEtikHor * bEtikHorOffF), iSifArtYF + (iBrEtikVert * bEtikVertOffF))

                If bSpecOpis <> "" Then
                    Dim zam_st As String
                    zam_st = bSpecOpis
                    ' Every "*sostav" token in bSpecOpis is replaced with this label's trimmed
                    ' bDeklArt, so one template gives a different text on each label.
                    zam_st = Replace(zam_st, "*sostav", KojTekstEtiketa(k).bDeklArt.Trim)
                    e.Graphics.DrawString(zam_st, FontTekstGap, Brushes.Black, rTekst, sKolkip)
                End If


                ' DrawImage at a point keeps the picture's own size.
                e.Graphics.DrawImage(PicGap.Image, iSlikaXF + (iBrEtikHor * bEtikHorOffF), iSlikaYF + (iBrEtikVert * bEtikVertOffF))

                iBrojac = iBrojac + 1

                If iBrEtikHor >= bBrEtikHorF - 1 Then
                    iBrEtikHor = 0 : iBrEtikVert = iBrEtikVert + 1
                Else
                    iBrEtikHor = iBrEtikHor + 1
                End If

                If iBrojac = bBrojacEtik Then
                    iBrojacDosegaVkupno = iBrojacDosegaVkupno + iBrojac
                    iBrEtikHor = 0
                    iBrEtikVert = 0
                    If iBrojacDosegaVkupno >= brEtik + 1 Then
                        rp = False
                        Exit For
                    Else
                        rp = True
                        Exit For
                    End If

                End If
            Next k
            PicGap.Image.Dispose()
            PicGap.Dispose()

        ElseIf bKojaEtiketa = "gol" Then

            ' Capacity comes from the G fields; the column and row counters are the shared ones.
            bBrojacEtik = bBrEtikHorG * bBrEtikVertG

            For k = iBrojacDosegaVkupno To brEtik

                ' All four fonts are built anew for each label.
                Dim fontArtG As New Font(FontImeArtG, GFontImeArtG, FontStyle.Regular)
                Dim fDenG As New Font(FontDenPariG, GFontDenG, FontStyle.Bold)
                Dim fPariG As New Font(FontDenPariG, GFontPariG, FontStyle.Bold)
                Dim FontKolicG As New Font(FontSifArtPakuvG, GFontSifArtPakuvG, FontStyle.Bold)
                ' The whole part goes right-aligned into rDen, and the name goes left-aligned into
                ' rArt.
                Dim rDen As New RectangleF(iDenariXG + (iBrEtikHor * bEtikHorOffG), iDenariYG + (iBrEtikVert * bEtikVertOffG), bRectDenSirG, bRectDenVisG)
                Dim rArt As New RectangleF(iImeArtXG + (iBrEtikHor * bEtikHorOffG), iImeArtYG + (iBrEtikVert * bEtikVertOffG), bRectImeSirG, bRectImeVisG)

                US = Format(KojTekstEtiketa(k).bCena, "#####0.00")
                centi = Mid(US, 1, US.Length - 3)
                Dim pari As String = Mid(US, centi.Length + 2, 2)

                strf.Alignment = StringAlignment.Far
                sKolkip.Alignment = StringAlignment.Near
                If bPecIme = DaNe.Da Then
                    e.Graphics.DrawString(KojTekstEtiketa(k).bImeart, fontArtG, Brushes.Black, rArt, sKolkip)
                End If
                e.Graphics.DrawString(KojTekstEtiketa(k).bSif_art, FontKolicG, Brushes.Black, iSifArtXG + (iBrEtikHor * bEtikHorOffG), iSifArtYG + (iBrEtikVert * bEtikVertOffG))
                If KojTekstEtiketa(k).bCena Then
                    ' A "." is added after the whole part because centi holds only the digits
                    ' before the separator. pari is drawn separately at iPariXG/YG.
                    e.Graphics.DrawString(centi & ".", fDenG, Brushes.Black, rDen, strf)
                    e.Graphics.DrawString(pari, fPariG, Brushes.Black, iPariXG + (iBrEtikHor * bEtikHorOffG), iPariYG + (iBrEtikVert * bEtikVertOffG))
                End If
                ' bImaKomerc prints in general format, and only when it is non-zero.
                If KojTekstEtiketa(k).bImaKomerc Then e.Graphics.DrawString(Format(KojTekstEtiketa(k).bImaKomerc, ""), FontKolicG, Brushes.Black, iPakuvXG + (iBrEtikHor * bEtikHorOffG), iPakuvYG + (iBrEtikVert * bEtikVertOffG))

                If bPecBarKod = DaNe.Da AndAlso KojTekstEtiketa(k).bSif_bar.Trim <> "" Then
                    PecBarKod(e.Graphics, KojTekstEtiketa(k).bSif_bar, iSifBarXG + (iBrEtikHor * bEtikHorOffG), iSifBarYG + (iBrEtikVert * bEtikVertOffG))
                End If

                iBrojac = iBrojac + 1

                If iBrEtikHor >= bBrEtikHorG - 1 Then
                    iBrEtikHor = 0 : iBrEtikVert = iBrEtikVert + 1
                Else
                    iBrEtikHor = iBrEtikHor + 1
                End If

                If iBrojac = bBrojacEtik Then
                    iBrojacDosegaVkupno = iBrojacDosegaVkupno + iBrojac
                    iBrEtikHor = 0
                    iBrEtikVert = 0
                    If iBrojacDosegaVkupno >= brEtik + 1 Then
                        rp = False
                        Exit For
                    Else
                        rp = True
                        Exit For
                    End If

                End If

            Next k
        Else
            ' Any code not matched above uses this layout, with capacity from the 2-suffixed
            ' fields and the shared counters.
            bBrojacEtik = bBrEtikHor2 * bBrEtikVert2


            Dim ImeArt As Font
            ' A blank FontImeArt2 falls back to TekProm.fontTek at 8, regular rather than bold.
            If FontImeArt2 <> "" Then
                ImeArt = New Font(FontImeArt2, GFontImeArt2, FontStyle.Bold)
            Else
                ImeArt = New Font(TekProm.fontTek, 8, FontStyle.Regular)
            End If

            Dim fCena2 As Font
            Dim fCena22 As Font
            If FontCena2 <> "" Then
                fCena2 = New Font(FontCena2, GFontCena2, FontStyle.Regular Or FontStyle.Bold)
                ' fCena22 is 3 points smaller than fCena2 and carries the decimals and the suffix.
                fCena22 = New Font(FontCena2, GFontCena2 - 3, FontStyle.Regular Or FontStyle.Bold)
            Else
                fCena2 = New Font("Arial Narrow", 14, FontStyle.Regular Or FontStyle.Bold)
                fCena22 = New Font("Arial Narrow", 11, FontStyle.Regular Or FontStyle.Bold)
            End If

            Dim sDekl2 As New StringFormat
            sDekl2.Alignment = StringAlignment.Near
            ' sDekl2 pins the declaration to the bottom of its 120 × 80 box.
            sDekl2.LineAlignment = StringAlignment.Far

            Dim info As Font
            If FontDekl2 <> "" Then
                info = New Font(FontDekl2, GFontDekl2, FontStyle.Regular)
            Else
                info = New Font("Mac C Swiss", 8, FontStyle.Regular)
            End If

            For k = iBrojacDosegaVkupno To brEtik

                Dim DenRect As New RectangleF(iDenariX2 + (iBrEtikHor * bEtikHorOff2), iDenariY2 + (iBrEtikVert * bEtikVertOff2), 100, 50)
                Dim ImeArtRect As New RectangleF(iImeArtX2 + (iBrEtikHor * bEtikHorOff2), iImeArtY2 + (iBrEtikVert * bEtikVertOff2), 130, 50)
                ' The three boxes have fixed sizes; only their positions come from settings.
                Dim InfoRect As New RectangleF(iDeklX2 + (iBrEtikHor * bEtikHorOff2), iDeklY2 + (iBrEtikVert * bEtikVertOff2), 120, 80)

                US = Format(KojTekstEtiketa(k).bCena, "#####0.00")
                centi = Mid(US, 1, US.Length - 3)
                Dim pari As String = Mid(US, centi.Length + 2, 2)

                strf.Alignment = StringAlignment.Far
                sKolkip.Alignment = StringAlignment.Near
                ' With Rect2 "D", the cell outline is drawn at the full pitch from the cell
                ' origin, with no margin.
                If Rect2 = "D" Then
                    e.Graphics.DrawRectangle(System.Drawing.Pens.Black, iBrEtikHor * bEtikHorOff2, iBrEtikVert * bEtikVertOff2, bEtikHorOff2, bEtikVertOff2)
                End If


                If bPecIme = DaNe.Da Then
                    e.Graphics.DrawString(KojTekstEtiketa(k).bImeart, ImeArt, Brushes.Black, ImeArtRect, sKolkip)
                End If
                ' bSpecOpis prints at a fixed point in the name font on every label.
                If bSpecOpis <> "" Then e.Graphics.DrawString(bSpecOpis, ImeArt, Brushes.Black, bLMarg + iSlobTekstX2 + (iBrEtikHor * bEtikHorOff2), iSlobTekstY2 + (iBrEtikVert * bEtikVertOff2))
                If KojTekstEtiketa(k).bCena Then
                    e.Graphics.DrawString(centi, fCena2, Brushes.Black, DenRect, strf)
                    ' The decimals and the trimmed ImeVal share one string, on two lines.
                    e.Graphics.DrawString(pari & vbCrLf & ImeVal.Trim, fCena22, Brushes.Black, bLMarg + iPariX2 + (iBrEtikHor * bEtikHorOff2), iPariY2 + (iBrEtikVert * bEtikVertOff2))
                End If

                If bPecBarKod = DaNe.Da AndAlso KojTekstEtiketa(k).bSif_bar.Trim <> "" Then
                    If PecEAN13 = "D" Then
                        KreirajEAN13(e.Graphics, KojTekstEtiketa(k).bSif_bar, bLMarg + iSifBarX2 + (iBrEtikHor * bEtikHorOff2), iSifBarY2 + (iBrEtikVert * bEtikVertOff2), ObjVoInt(bSirinaElem), bVisinaLenta, KojTekstEtiketa(k).bSif_art)
                    Else
                        PecBarKod(e.Graphics, KojTekstEtiketa(k).bSif_bar, bLMarg + iSifBarX2 + (iBrEtikHor * bEtikHorOff2), iSifBarY2 + (iBrEtikVert * bEtikVertOff2))
                    End If
                End If

                ' The code is always printed in this layout, in a fixed 9-point font.
                e.Graphics.DrawString(KojTekstEtiketa(k).bSif_art, New Font("Arial Narrow", 9), Brushes.Black, bLMarg + iSifArtX2 + (iBrEtikHor * bEtikHorOff2), iSifArtY2 + (iBrEtikVert * bEtikVertOff2))

                If PecDekl2 = "D" Then
                    e.Graphics.DrawString(KojTekstEtiketa(k).bDeklArt, info, Brushes.Black, InfoRect, sDekl2)
                End If

                iBrojac = iBrojac + 1

                If iBrEtikHor >= bBrEtikHor2 - 1 Then
                    iBrEtikHor = 0 : iBrEtikVert = iBrEtikVert + 1
                Else
                    iBrEtikHor = iBrEtikHor + 1
                End If

                If iBrojac = bBrojacEtik Then
                    iBrojacDosegaVkupno = iBrojacDosegaVkupno + iBrojac
                    iBrEtikHor = 0
                    iBrEtikVert = 0
                    If iBrojacDosegaVkupno >= brEtik + 1 Then
                        rp = False
                        Exit For
                    Else
                        rp = True
                        Exit For
                    End If

                End If
            Next k
        End If

        ' Lets the form process pending messages between pages.
        Application.DoEvents()

        ' When True, the print document raises PrintPage again, and the next call resumes at
        ' iBrojacDosegaVkupno with the grid counters already reset.
        e.HasMorePages = rp
    End Sub
End Class
