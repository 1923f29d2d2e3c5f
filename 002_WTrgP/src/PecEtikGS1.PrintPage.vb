' Draws one printed page of labels from the records in KojTekstEtiketa, starting at the record
' index held in iBrojacDosegaVkupno and placing each label in a grid cell picked by iBrEtikHor and
' iBrEtikVert. For each record, the record's own template path is first handed to Koordinati when
' that file exists, then ProveriPromenliviParametri runs, and then each field whose flag is "d" is
' drawn as text, a framed box, a barcode or a logo. The counters iBrojac, iBrEtikHor, iBrEtikVert
' and iBrojacDosegaVkupno are form state that lasts across PrintPage calls. A page ends after
' bBrojacEtik labels, and HasMorePages then asks the print job to call this handler again for the
' remaining records.
Option Strict Off
Option Explicit On

Imports WTrgP.WKKlinx2Tab
Imports System.Drawing.Printing
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.IO

Partial Public Class PecEtikGS1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per physical page of the pd print job. Every field position is the page margin
    ''' plus the field's offset inside a label plus the cell index times the label pitch: x =
    ''' LeftMarg + fieldX + iBrEtikHor * EtikHorOff and y = TopMarg + fieldY + iBrEtikVert *
    ''' EtikVertOff. Every flag is compared through ToLower, so "d" and "D" both switch a field on
    ''' and any other value switches it off. A flag that is Nothing would throw on ToLower, so all
    ''' of them must hold a string before printing starts.
    ''' </summary>
    Private Sub pd_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) _
    Handles pd.PrintPage
        ' afont, textRectangle and stringFormat are reused by every field block below, and each
        ' block sets them again before drawing, so no field inherits another field's font or box.
        Dim afont As Font
        Dim NarGraf As Graphics = e.Graphics
        Dim i As Integer
        Dim UB As Integer
        Dim textRectangle As RectangleF
        ' Starts as an empty rectangle and is filled only when a count has a unit of measure; the
        ' unit is drawn into it only under that same check.
        Dim alignRectangle As RectangleF = New RectangleF()
        Dim stringFormat As StringFormat

        ' Becomes e.HasMorePages at the end. It turns True only when a full page has been printed
        ' and records are still left; in every other case the job stops after this page.
        Dim NeMaEtikBrisi As Boolean = False
        Dim Tekst As String
        '---------------------------------

        UB = UBound(KojTekstEtiketa)
        ' Counts the labels put on this page. It is compared with bBrojacEtik to decide when the
        ' page is full.
        iBrojac = 0
        ' Resumes where the previous page stopped. Example with 10 records (UB = 9) and
        ' bBrojacEtik = 4: page one draws 0..3, page two draws 4..7, and page three draws 8..9 and
        ' ends the job. An empty KojTekstEtiketa gives UB = -1, so the loop body never runs and
        ' nothing is drawn.
        For i = iBrojacDosegaVkupno To UB
            'ova zosto ako ima ista ponovi go prva na ist stampanje i zatoa mora da go napolni i ovja prazen
            If KojTekstEtiketa(i).TipEtiketaFile IsNot Nothing Then
                ' Checking for Nothing first keeps Trim from being called on a missing path.
                If KojTekstEtiketa(i).TipEtiketaFile.Trim <> "" Then
                    'ova zosto za sekoj zapis moze da ima razlicna templejta na etiketa i zatoa vo sekoj zapis
                    '	e zacuvana patekata kade do templejtata na taa etiketa
                    If System.IO.File.Exists(KojTekstEtiketa(i).TipEtiketaFile) Then
                        ' Runs only for an existing file. When the path is Nothing, blank or
                        ' points to no file, Koordinati is not called, and whatever layout values
                        ' are already in the form's fields are used for this record.
                        Koordinati(KojTekstEtiketa(i).TipEtiketaFile)
                    End If
                End If
            End If

            'ja napolnuvam promenlivata sto ja sodrzi zapisot od listata
            ProveriPromenliviParametri(KojTekstEtiketa(i))

            ' The label outline is anchored at the name field's offset (ImeX, ImeY), moved 3 units
            ' up and left, not at the cell origin. Its size equals the pitch EtikHorOff by
            ' EtikVertOff, so outlines of neighbouring cells touch.
            If EtikRamka.ToLower = "d" Then
                ' Example: LeftMarg 10, ImeX 5, iBrEtikHor 1 and EtikHorOff 70 give a left edge of
                ' 10 + 5 + 70 - 3 = 82.
                e.Graphics.DrawRectangle(Pens.Black, LeftMarg + ImeX + iBrEtikHor * EtikHorOff - 3, TopMarg + ImeY +
                                              iBrEtikVert * EtikVertOff - 3, EtikHorOff, EtikVertOff)
            End If

            'firmata
            If FirmaPec.ToLower = "d" Then
                ' Only the trimmed value is printed, and a value made only of spaces is skipped
                ' like a missing one.
                If KojTekstEtiketa(i).bFirma IsNot Nothing Then
                    If KojTekstEtiketa(i).bFirma.Trim <> "" Then
                        afont = DajFont(FirmaFont, FirmaGFont, FirmaSFont)
                        ' The company name is drawn at a point, not into a rectangle, so it is
                        ' neither wrapped nor aligned, and it has no optional frame of its own.
                        e.Graphics.DrawString(KojTekstEtiketa(i).bFirma.Trim, afont, Brushes.Black, LeftMarg +
                                              FirmaX + iBrEtikHor * EtikHorOff, TopMarg + FirmaY +
                                              iBrEtikVert * EtikVertOff)

                    End If
                End If
            End If
            'imeto
            If ImePec.ToLower = "d" Then
                If KojTekstEtiketa(i).bIme IsNot Nothing Then
                    If KojTekstEtiketa(i).bIme.Trim <> "" Then
                        ' DajRect turns the name's offset and its ImeRectW by ImeRectH size into
                        ' the box the text is laid out in.
                        textRectangle = DajRect(LeftMarg + ImeX + iBrEtikHor * EtikHorOff, TopMarg + ImeY +
                                                iBrEtikVert * EtikVertOff, ImeRectW, ImeRectH)
                        ' The frame uses the same origin and size as the text box, so it outlines
                        ' exactly the area the text can take.
                        If ImePecRamka.ToLower = "d" Then
                            e.Graphics.DrawRectangle(Pens.Black, LeftMarg + ImeX + iBrEtikHor * EtikHorOff, TopMarg +
                                                     ImeY + iBrEtikVert * EtikVertOff, ImeRectW, ImeRectH)
                        End If
                        ' The alignment from DajAlligne places the text inside textRectangle;
                        ' DrawString wraps text that does not fit the box width.
                        stringFormat = DajAlligne(ImeAlligneH, ImeAlligneV)
                        afont = DajFont(ImeFont, ImeGFont, ImeSFont)
                        e.Graphics.DrawString(KojTekstEtiketa(i).bIme.Trim, afont, Brushes.Black, textRectangle,
                                              stringFormat)
                    End If
                End If
            End If
            'ja stavav logotpot
            If LogoPec.ToLower = "d" Then
                ' The logo path is built from the folder of the file named in bImeFajl joined with
                ' LogoFile by a backslash, not from the label template's folder.
                Dim KomandenFajl As New FileInfo(bImeFajl)
                If System.IO.File.Exists(KomandenFajl.DirectoryName & "\" & LogoFile) Then
                    ' The PictureBox size of 20 by 20 does not affect the printed logo, because
                    ' DrawImage below sets the size itself.
                    Dim LogoPictureBox1 As New PictureBox
                    LogoPictureBox1.Size = New System.Drawing.Size(20, 20)
                    ' The logo file is loaded again for every label that shows it.
                    LogoPictureBox1.Image = Image.FromFile(KomandenFajl.DirectoryName & "\" & LogoFile)
                    ' The image is stretched to LogoSir by LogoVis at the label's logo offset,
                    ' whatever its own pixel size is.
                    e.Graphics.DrawImage(LogoPictureBox1.Image, LeftMarg + LogoX +
                                         iBrEtikHor * EtikHorOff, TopMarg + LogoY +
                                         iBrEtikVert * EtikVertOff, LogoSir, LogoVis)
                    ' Releasing the image right after drawing stops the logo file from staying
                    ' locked by Image.FromFile between labels and pages.
                    LogoPictureBox1.Image.Dispose()
                    LogoPictureBox1.Dispose()
                End If
            End If

            'barcodot
            If BarKodPec.ToLower = "d" Then
                If KojTekstEtiketa(i).bBarkod IsNot Nothing Then
                    If KojTekstEtiketa(i).bBarkod.Trim <> "" Then
                        ' PecBarKod draws the record's barcode text directly onto the page
                        ' graphics and returns False when it cannot. bBarkodPrik is passed along
                        ' with it, and the last argument is always "N" here.
                        If Not PecBarKod(NarGraf, KojTekstEtiketa(i).bBarkod.Trim, LeftMarg + BarKodX + iBrEtikHor *
                                       EtikHorOff,
                                       TopMarg + BarKodY + iBrEtikVert *
                                       EtikVertOff, KojTekstEtiketa(i).bBarkodPrik, "N") Then
                            ' A failed barcode is reported through Msg.Por with the
                            ' "gr-pec-ean128" key; the rest of the label is still printed.
                            Msg.Por("gr-pec-ean128")
                        End If
                    End If
                End If
            End If
            'sifrata
            If SifraPec.ToLower = "d" Then
                If KojTekstEtiketa(i).bSifra IsNot Nothing Then
                    If KojTekstEtiketa(i).bSifra.Trim <> "" Then
                        ' Same layout rule as the name: offset plus cell position, with the code's
                        ' own box size and its optional frame.
                        textRectangle = DajRect(LeftMarg + SifraX + iBrEtikHor * EtikHorOff, TopMarg + SifraY +
                                                iBrEtikVert * EtikVertOff, SifraRectW, SifraRectH)
                        If SifraPecRamka.ToLower = "d" Then
                            e.Graphics.DrawRectangle(Pens.Black, LeftMarg + SifraX + iBrEtikHor * EtikHorOff, TopMarg +
                                                     SifraY + iBrEtikVert * EtikVertOff, SifraRectW, SifraRectH)
                        End If
                        stringFormat = DajAlligne(SifraAlligneH, SifraAlligneV)
                        afont = DajFont(SifraFont, SifraGFont, SifraSFont)
                        e.Graphics.DrawString(KojTekstEtiketa(i).bSifra.Trim, afont, Brushes.Black, textRectangle,
                                              stringFormat)
                    End If
                End If
            End If
            'contentot
            If ContentPec.ToLower = "d" Then
                ' Same pattern as the name and code fields, using the Content settings.
                If KojTekstEtiketa(i).bContent IsNot Nothing Then
                    If KojTekstEtiketa(i).bContent.Trim <> "" Then
                        textRectangle = DajRect(LeftMarg + ContentX + iBrEtikHor * EtikHorOff, TopMarg + ContentY +
                                                iBrEtikVert * EtikVertOff, ContentRectW, ContentRectH)
                        If ContentPecRamka.ToLower = "d" Then
                            e.Graphics.DrawRectangle(Pens.Black, LeftMarg + ContentX + iBrEtikHor * EtikHorOff, TopMarg +
                                                     ContentY + iBrEtikVert * EtikVertOff, ContentRectW, ContentRectH)
                        End If
                        stringFormat = DajAlligne(ContentAlligneH, ContentAlligneV)
                        afont = DajFont(ContentFont, ContentGFont, ContentSFont)
                        e.Graphics.DrawString(KojTekstEtiketa(i).bContent.Trim, afont, Brushes.Black, textRectangle,
                                              stringFormat)
                    End If
                End If
            End If
            'count - kolkavo ima vo rgh
            If CountPec.ToLower = "d" Then
                ' The count needs a non-empty bCount. Whether bCountUnitMeasure holds text decides
                ' whether the count box is split in two.
                If KojTekstEtiketa(i).bCount IsNot Nothing Then
                    If KojTekstEtiketa(i).bCount.Trim <> "" Then
                        If KojTekstEtiketa(i).bCountUnitMeasure IsNot Nothing Then
                            If KojTekstEtiketa(i).bCountUnitMeasure.Trim <> "" Then
                                ' With a unit, the count and the unit each get half of CountRectW.
                                ' Example: CountRectW 60 gives a 30-wide count box at CountX and a
                                ' 30-wide unit box starting at CountLineX1, both CountRectH high.
                                textRectangle = DajRect(LeftMarg + CountX + iBrEtikHor * EtikHorOff, TopMarg + CountY +
                                         iBrEtikVert * EtikVertOff, CountRectW / 2, CountRectH)
                                alignRectangle = DajRect(LeftMarg + CountLineX1 + iBrEtikHor * EtikHorOff, TopMarg + CountY +
                                         iBrEtikVert * EtikVertOff, CountRectW / 2, CountRectH)

                            Else
                                ' A blank unit jumps to the no-unit branch, so a unit of only
                                ' spaces is handled the same as a missing one and the count keeps
                                ' its full width.
                                GoTo countEL
                            End If
                        Else
countEL:
                            ' Without a unit the count gets the full CountRectW width.
                            textRectangle = DajRect(LeftMarg + CountX + iBrEtikHor * EtikHorOff, TopMarg + CountY +
                                                    iBrEtikVert * EtikVertOff, CountRectW, CountRectH)
                        End If
                        ' The frame always covers the full count box, even when the box is split.
                        If CountPecRamka.ToLower = "d" Then
                            e.Graphics.DrawRectangle(Pens.Black, LeftMarg + CountX + iBrEtikHor * EtikHorOff, TopMarg +
                                                     CountY + iBrEtikVert * EtikVertOff, CountRectW, CountRectH)
                            If KojTekstEtiketa(i).bCountUnitMeasure IsNot Nothing Then
                                If KojTekstEtiketa(i).bCountUnitMeasure.Trim <> "" Then
                                    ' The divider between count and unit is drawn only together
                                    ' with the frame and only when a unit exists; its ends come
                                    ' from CountLineX1/Y1 and CountLineX2/Y2 moved by the cell
                                    ' offset.
                                    e.Graphics.DrawLine(Pens.Black, LeftMarg + CountLineX1 + iBrEtikHor * EtikHorOff,
                                                        TopMarg + CountLineY1 + iBrEtikVert * EtikVertOff,
                                                        LeftMarg + CountLineX2 + iBrEtikHor * EtikHorOff,
                                                        TopMarg + CountLineY2 + iBrEtikVert * EtikVertOff)
                                End If
                            End If
                        End If
                        stringFormat = DajAlligne(CountAlligneH, CountAlligneV)
                        afont = DajFont(CountFont, CountGFont, CountSFont)
                        ' A fixed prefix from the layout goes in front of the value with one
                        ' space. Example: CountTekst "Qty" and bCount " 12 " print "Qty 12"; an
                        ' empty prefix prints just "12".
                        Tekst = CountTekst
                        If Tekst = "" Then
                            Tekst = KojTekstEtiketa(i).bCount.Trim
                        Else
                            Tekst += " " & KojTekstEtiketa(i).bCount.Trim
                        End If
                        e.Graphics.DrawString(Tekst, afont, Brushes.Black, textRectangle, stringFormat)

                        If KojTekstEtiketa(i).bCountUnitMeasure IsNot Nothing Then
                            If KojTekstEtiketa(i).bCountUnitMeasure.Trim <> "" Then
                                ' The unit uses the same font and alignment as the count, inside
                                ' its own half-width box.
                                e.Graphics.DrawString(KojTekstEtiketa(i).bCountUnitMeasure.Trim, afont, Brushes.Black, alignRectangle, stringFormat)
                            End If
                        End If
                    End If
                End If
            End If
            'batch
            If BatchPec.ToLower = "d" Then
                ' Same prefix rule as the count: prefix plus space plus trimmed value, or only the
                ' trimmed value when BatchTekst is empty.
                If KojTekstEtiketa(i).bBatch IsNot Nothing Then
                    If KojTekstEtiketa(i).bBatch.Trim <> "" Then
                        textRectangle = DajRect(LeftMarg + BatchX + iBrEtikHor * EtikHorOff, TopMarg + BatchY +
                                                iBrEtikVert * EtikVertOff, BatchRectW, BatchRectH)
                        If BatchPecRamka.ToLower = "d" Then
                            e.Graphics.DrawRectangle(Pens.Black, LeftMarg + BatchX + iBrEtikHor * EtikHorOff, TopMarg +
                                                     BatchY + iBrEtikVert * EtikVertOff, BatchRectW, BatchRectH)
                        End If
                        stringFormat = DajAlligne(BatchAlligneH, BatchAlligneV)
                        afont = DajFont(BatchFont, BatchGFont, BatchSFont)
                        Tekst = BatchTekst
                        If Tekst = "" Then
                            Tekst = KojTekstEtiketa(i).bBatch.Trim
                        Else
                            Tekst += " " & KojTekstEtiketa(i).bBatch.Trim
                        End If
                        e.Graphics.DrawString(Tekst, afont, Brushes.Black, textRectangle, stringFormat)
                    End If
                End If
            End If
            'KjeSeUpotrebi
            If BBeforePec.ToLower = "d" Then
                ' Best-before is handled as stored text, not as a date, so it is printed exactly
                ' as the record holds it after trimming.
                If KojTekstEtiketa(i).bBestBefore IsNot Nothing Then
                    If KojTekstEtiketa(i).bBestBefore.Trim <> "" Then
                        textRectangle = DajRect(LeftMarg + BBeforeX + iBrEtikHor * EtikHorOff, TopMarg + BBeforeY +
                                                iBrEtikVert * EtikVertOff, BBeforeRectW, BBeforeRectH)
                        If BBeforePecRamka.ToLower = "d" Then
                            e.Graphics.DrawRectangle(Pens.Black, LeftMarg + BBeforeX + iBrEtikHor * EtikHorOff, TopMarg +
                                                     BBeforeY + iBrEtikVert * EtikVertOff, BBeforeRectW, BBeforeRectH)
                        End If
                        stringFormat = DajAlligne(BBeforeAlligneH, BBeforeAlligneV)
                        afont = DajFont(BBeforeFont, BBeforeGFont, BBeforeSFont)
                        Tekst = BBeforeTekst
                        If Tekst = "" Then
                            Tekst = KojTekstEtiketa(i).bBestBefore.Trim
                        Else
                            Tekst += " " & KojTekstEtiketa(i).bBestBefore.Trim
                        End If
                        e.Graphics.DrawString(Tekst, afont, Brushes.Black, textRectangle, stringFormat)
                    End If
                End If
            End If
            'Roneno vo
            If RodenoVoPec.ToLower = "d" Then
                ' The RodenoVo, OdgledanoVo and ZaklanoVo blocks below all follow the prefix rule
                ' and print nothing when the record value is missing or blank.
                If KojTekstEtiketa(i).bRodenoVo IsNot Nothing Then
                    If KojTekstEtiketa(i).bRodenoVo.Trim <> "" Then
                        textRectangle = DajRect(LeftMarg + RodenoVoX + iBrEtikHor * EtikHorOff, TopMarg +
                                                RodenoVoY + iBrEtikVert * EtikVertOff, RodenoVoRectW,
                                                RodenoVoRectH)
                        If RodenoVoPecRamka.ToLower = "d" Then
                            e.Graphics.DrawRectangle(Pens.Black, LeftMarg + RodenoVoX + iBrEtikHor *
                                                     EtikHorOff,
                                                     TopMarg + RodenoVoY + iBrEtikVert * EtikVertOff, RodenoVoRectW,
                                                     RodenoVoRectH)
                        End If
                        stringFormat = DajAlligne(RodenoVoAlligneH, RodenoVoAlligneV)
                        afont = DajFont(RodenoVoFont, RodenoVoGFont, RodenoVoSFont)
                        Tekst = RodenoVoTekst
                        If Tekst = "" Then
                            Tekst = KojTekstEtiketa(i).bRodenoVo.Trim
                        Else
                            Tekst += " " & KojTekstEtiketa(i).bRodenoVo.Trim
                        End If
                        e.Graphics.DrawString(Tekst, afont, Brushes.Black, textRectangle,
                                              stringFormat)
                    End If
                End If
            End If
            'OdgledanoVo
            If OdgledanoVoPec.ToLower = "d" Then
                If KojTekstEtiketa(i).bOdgledanoVo IsNot Nothing Then
                    If KojTekstEtiketa(i).bOdgledanoVo.Trim <> "" Then
                        textRectangle = DajRect(LeftMarg + OdgledanoVoX + iBrEtikHor * EtikHorOff, TopMarg +
                                                OdgledanoVoY + iBrEtikVert * EtikVertOff, OdgledanoVoRectW,
                                                OdgledanoVoRectH)
                        If OdgledanoVoPecRamka.ToLower = "d" Then
                            e.Graphics.DrawRectangle(Pens.Black, LeftMarg + OdgledanoVoX + iBrEtikHor *
                                                     EtikHorOff,
                                                     TopMarg + OdgledanoVoY + iBrEtikVert * EtikVertOff,
                                                     OdgledanoVoRectW, OdgledanoVoRectH)
                        End If
                        stringFormat = DajAlligne(OdgledanoVoAlligneH, OdgledanoVoAlligneV)
                        afont = DajFont(OdgledanoVoFont, OdgledanoVoGFont, OdgledanoVoSFont)
                        Tekst = OdgledanoVoTekst
                        If Tekst = "" Then
                            Tekst = KojTekstEtiketa(i).bOdgledanoVo.Trim
                        Else
                            Tekst += " " & KojTekstEtiketa(i).bOdgledanoVo.Trim
                        End If
                        e.Graphics.DrawString(Tekst, afont, Brushes.Black, textRectangle,
                                              stringFormat)
                    End If
                End If
            End If
            'ZaklanoVo
            If ZaklanoVoPec.ToLower = "d" Then
                If KojTekstEtiketa(i).bZaklanoVo IsNot Nothing Then
                    If KojTekstEtiketa(i).bZaklanoVo.Trim <> "" Then
                        textRectangle = DajRect(LeftMarg + ZaklanoVoX + iBrEtikHor * EtikHorOff, TopMarg +
                                                ZaklanoVoY + iBrEtikVert * EtikVertOff, ZaklanoVoRectW, ZaklanoVoRectH)
                        If ZaklanoVoPecRamka.ToLower = "d" Then
                            e.Graphics.DrawRectangle(Pens.Black, LeftMarg + ZaklanoVoX + iBrEtikHor *
                                                     EtikHorOff,
                                                     TopMarg + ZaklanoVoY + iBrEtikVert * EtikVertOff,
                                                     ZaklanoVoRectW, ZaklanoVoRectH)
                        End If
                        stringFormat = DajAlligne(ZaklanoVoAlligneH, ZaklanoVoAlligneV)
                        afont = DajFont(ZaklanoVoFont, ZaklanoVoGFont, ZaklanoVoSFont)
                        Tekst = ZaklanoVoTekst
                        If Tekst = "" Then
                            Tekst = KojTekstEtiketa(i).bZaklanoVo.Trim
                        Else
                            Tekst += " " & KojTekstEtiketa(i).bZaklanoVo.Trim
                        End If
                        e.Graphics.DrawString(Tekst, afont, Brushes.Black, textRectangle,
                                              stringFormat)
                    End If
                End If
            End If
            'DatKolenje
            If DatKolenjePec.ToLower = "d" Then
                If KojTekstEtiketa(i).bDatKolenje.ToString.Trim <> "" Then
                    ' The date is printed only when it is later than Konv.DefDatum, so a record
                    ' holding that value or an earlier one gets no date and no frame.
                    If KojTekstEtiketa(i).bDatKolenje > Konv.DefDatum Then
                        textRectangle = DajRect(LeftMarg + DatKolenjeX + iBrEtikHor * EtikHorOff, TopMarg +
                                                DatKolenjeY + iBrEtikVert * EtikVertOff, DatKolenjeRectW,
                                                DatKolenjeRectH)
                        If DatKolenjePecRamka.ToLower = "d" Then
                            e.Graphics.DrawRectangle(Pens.Black, LeftMarg + DatKolenjeX + iBrEtikHor *
                                                     EtikHorOff,
                                                     TopMarg + DatKolenjeY + iBrEtikVert * EtikVertOff,
                                                     DatKolenjeRectW, DatKolenjeRectH)
                        End If
                        stringFormat = DajAlligne(DatKolenjeAlligneH, DatKolenjeAlligneV)
                        afont = DajFont(DatKolenjeFont, DatKolenjeGFont, DatKolenjeSFont)
                        Tekst = DatKolenjeTekst
                        If Tekst = "" Then
                            ' Shown as a two-digit day, two-digit month and four-digit year joined
                            ' by dots, whatever the machine's culture settings are.
                            Tekst = KojTekstEtiketa(i).bDatKolenje.ToString("dd.MM.yyyy").Trim
                        Else
                            Tekst += " " & KojTekstEtiketa(i).bDatKolenje.ToString("dd.MM.yyyy").Trim
                        End If
                        e.Graphics.DrawString(Tekst, afont, Brushes.Black, textRectangle, stringFormat)
                    End If
                End If
            End If
            'DaSeCuvaDo
            If DaSeCuvaDoPec.ToLower = "d" Then
                ' Same text-with-prefix handling as the other string fields.
                If KojTekstEtiketa(i).bDaSeCuvaDo IsNot Nothing Then
                    If KojTekstEtiketa(i).bDaSeCuvaDo.Trim <> "" Then
                        textRectangle = DajRect(LeftMarg + DaSeCuvaDoX + iBrEtikHor * EtikHorOff, TopMarg +
                                                DaSeCuvaDoY + iBrEtikVert * EtikVertOff, DaSeCuvaDoRectW,
                                                DaSeCuvaDoRectH)
                        If DaSeCuvaDoPecRamka.ToLower = "d" Then
                            e.Graphics.DrawRectangle(Pens.Black, LeftMarg + DaSeCuvaDoX + iBrEtikHor *
                                                     EtikHorOff,
                                                     TopMarg + DaSeCuvaDoY + iBrEtikVert * EtikVertOff,
                                                     DaSeCuvaDoRectW, DaSeCuvaDoRectH)
                        End If
                        stringFormat = DajAlligne(DaSeCuvaDoAlligneH, DaSeCuvaDoAlligneV)
                        afont = DajFont(DaSeCuvaDoFont, DaSeCuvaDoGFont, DaSeCuvaDoSFont)
                        Tekst = DaSeCuvaDoTekst
                        If Tekst = "" Then
                            Tekst = KojTekstEtiketa(i).bDaSeCuvaDo.Trim
                        Else
                            Tekst += " " & KojTekstEtiketa(i).bDaSeCuvaDo.Trim
                        End If
                        e.Graphics.DrawString(Tekst, afont, Brushes.Black, textRectangle,
                                              stringFormat)
                    End If
                End If
            End If
            'Rascenovo
            If RasecenoVoPec.ToLower = "d" Then
                ' Same text-with-prefix handling as the other string fields.
                If KojTekstEtiketa(i).bRasecenoVo IsNot Nothing Then
                    If KojTekstEtiketa(i).bRasecenoVo.Trim <> "" Then
                        textRectangle = DajRect(LeftMarg + RasecenoVoX + iBrEtikHor * EtikHorOff, TopMarg +
                                                RasecenoVoY + iBrEtikVert * EtikVertOff, RasecenoVoRectW,
                                                RasecenoVoRectH)
                        If RasecenoVoPecRamka.ToLower = "d" Then
                            e.Graphics.DrawRectangle(Pens.Black, LeftMarg + RasecenoVoX + iBrEtikHor *
                                                     EtikHorOff,
                                                     TopMarg + RasecenoVoY + iBrEtikVert * EtikVertOff,
                                                     RasecenoVoRectW, RasecenoVoRectH)
                        End If
                        stringFormat = DajAlligne(RasecenoVoAlligneH, RasecenoVoAlligneV)
                        afont = DajFont(RasecenoVoFont, RasecenoVoGFont, RasecenoVoSFont)
                        Tekst = RasecenoVoTekst
                        If Tekst = "" Then
                            Tekst = KojTekstEtiketa(i).bRasecenoVo.Trim
                        Else
                            Tekst += " " & KojTekstEtiketa(i).bRasecenoVo.Trim
                        End If
                        e.Graphics.DrawString(Tekst, afont, Brushes.Black, textRectangle,
                                              stringFormat)
                    End If
                End If
            End If
            'DatRasekuv
            If DatRasekuvPec.ToLower = "d" Then
                If KojTekstEtiketa(i).bDatRasekuv.ToString.Trim <> "" Then
                    ' Same Konv.DefDatum cutoff and dd.MM.yyyy format as the date block above.
                    If KojTekstEtiketa(i).bDatRasekuv > Konv.DefDatum Then
                        textRectangle = DajRect(LeftMarg + DatRasekuvX + iBrEtikHor * EtikHorOff, TopMarg +
                                                DatRasekuvY + iBrEtikVert * EtikVertOff, DatRasekuvRectW,
                                                DatRasekuvRectH)
                        If DatRasekuvPecRamka.ToLower = "d" Then
                            e.Graphics.DrawRectangle(Pens.Black, LeftMarg + DatRasekuvX + iBrEtikHor *
                                                     EtikHorOff,
                                                     TopMarg + DatRasekuvY + iBrEtikVert * EtikVertOff,
                                                     DatRasekuvRectW, DatRasekuvRectH)
                        End If
                        stringFormat = DajAlligne(DatRasekuvAlligneH, DatRasekuvAlligneV)
                        afont = DajFont(DatRasekuvFont, DatRasekuvGFont, DatRasekuvSFont)
                        Tekst = DatRasekuvTekst
                        If Tekst = "" Then
                            Tekst = KojTekstEtiketa(i).bDatRasekuv.ToString("dd.MM.yyyy").Trim
                        Else
                            Tekst += " " & KojTekstEtiketa(i).bDatRasekuv.ToString("dd.MM.yyyy").Trim
                        End If
                        e.Graphics.DrawString(Tekst, afont, Brushes.Black, textRectangle, stringFormat)
                    End If
                End If
            End If
            'uvoznik
            If UvoznikPec.ToLower = "d" Then
                ' Same text-with-prefix handling as the other string fields.
                If KojTekstEtiketa(i).bUvoznik IsNot Nothing Then
                    If KojTekstEtiketa(i).bUvoznik.Trim <> "" Then
                        textRectangle = DajRect(LeftMarg + UvoznikX + iBrEtikHor * EtikHorOff, TopMarg +
                                                UvoznikY + iBrEtikVert * EtikVertOff, UvoznikRectW,
                                                UvoznikRectH)
                        If UvoznikPecRamka.ToLower = "d" Then
                            e.Graphics.DrawRectangle(Pens.Black, LeftMarg + UvoznikX + iBrEtikHor *
                                                     EtikHorOff,
                                                     TopMarg + UvoznikY + iBrEtikVert * EtikVertOff, UvoznikRectW,
                                                     UvoznikRectH)
                        End If
                        stringFormat = DajAlligne(UvoznikAlligneH, UvoznikAlligneV)
                        afont = DajFont(UvoznikFont, UvoznikGFont, UvoznikSFont)
                        Tekst = UvoznikTekst
                        If Tekst = "" Then
                            Tekst = KojTekstEtiketa(i).bUvoznik.Trim
                        Else
                            Tekst += " " & KojTekstEtiketa(i).bUvoznik.Trim
                        End If
                        e.Graphics.DrawString(Tekst, afont, Brushes.Black, textRectangle,
                                              stringFormat)
                    End If
                End If
            End If
            'ProizPakuv
            If ProizPakuvPec.ToLower = "d" Then
                ' AndAlso binds tighter than OrElse, so this reads as (value present and not
                ' blank) OrElse (prefix not blank). The field, and its frame, is printed when
                ' either the record has a value or the layout has a fixed ProizPakuvTekst, so a
                ' prefix alone still prints.
                If KojTekstEtiketa(i).bProizPakuv IsNot Nothing AndAlso KojTekstEtiketa(i).bProizPakuv.Trim <> "" OrElse
                    ProizPakuvTekst.Trim <> "" Then
                    textRectangle = DajRect(LeftMarg + ProizPakuvX + iBrEtikHor * EtikHorOff, TopMarg +
                                            ProizPakuvY + iBrEtikVert * EtikVertOff, ProizPakuvRectW,
                                            ProizPakuvRectH)
                    If ProizPakuvPecRamka.ToLower = "d" Then
                        e.Graphics.DrawRectangle(Pens.Black, LeftMarg + ProizPakuvX + iBrEtikHor *
                                                 EtikHorOff,
                                                 TopMarg + ProizPakuvY + iBrEtikVert * EtikVertOff, ProizPakuvRectW,
                                                 ProizPakuvRectH)
                    End If
                    stringFormat = DajAlligne(ProizPakuvAlligneH, ProizPakuvAlligneV)
                    afont = DajFont(ProizPakuvFont, ProizPakuvGFont, ProizPakuvSFont)
                    Tekst = ProizPakuvTekst
                    ' x stays "" when the record value is Nothing, so the string joins below never
                    ' see Nothing.
                    Dim x As String = ""
                    If KojTekstEtiketa(i).bProizPakuv IsNot Nothing Then x = KojTekstEtiketa(i).bProizPakuv
                    ' Example: prefix "Made by" and value " ABC " give "Made by ABC"; an empty
                    ' prefix gives the value exactly as stored, spaces included.
                    If Tekst.Trim = "" Then Tekst = x Else Tekst += " " & x.Trim
                    ' This block draws Tekst without a final Trim, so with an empty prefix any
                    ' leading or trailing spaces of the record value reach the page; the blocks
                    ' that follow trim the whole string before drawing.
                    e.Graphics.DrawString(Tekst, afont, Brushes.Black, textRectangle,
                                          stringFormat)
                End If
            End If
            'MegOznaka
            If MegOznakaPec.ToLower = "d" Then
                ' Same either-value-or-prefix rule as ProizPakuv: the fixed MegOznakaTekst alone
                ' is enough to print the field.
                If KojTekstEtiketa(i).bMegOznaka IsNot Nothing AndAlso KojTekstEtiketa(i).bMegOznaka.Trim <> "" OrElse
                    MegOznakaTekst.Trim <> "" Then
                    textRectangle = DajRect(LeftMarg + MegOznakaX + iBrEtikHor * EtikHorOff, TopMarg +
                                            MegOznakaY + iBrEtikVert * EtikVertOff, MegOznakaRectW,
                                            MegOznakaRectH)
                    If MegOznakaPecRamka.ToLower = "d" Then
                        e.Graphics.DrawRectangle(Pens.Black, LeftMarg + MegOznakaX + iBrEtikHor *
                                                 EtikHorOff,
                                                 TopMarg + MegOznakaY + iBrEtikVert * EtikVertOff, MegOznakaRectW,
                                                 MegOznakaRectH)
                    End If
                    stringFormat = DajAlligne(MegOznakaAlligneH, MegOznakaAlligneV)
                    afont = DajFont(MegOznakaFont, MegOznakaGFont, MegOznakaSFont)
                    Tekst = MegOznakaTekst
                    Dim x As String = ""
                    If KojTekstEtiketa(i).bMegOznaka IsNot Nothing Then x = KojTekstEtiketa(i).bMegOznaka
                    If Tekst.Trim = "" Then Tekst = x Else Tekst += " " & x.Trim
                    ' Trimming the joined string also removes a trailing space left when the
                    ' record value is empty and only the prefix is set.
                    e.Graphics.DrawString(Tekst.Trim, afont, Brushes.Black, textRectangle,
                                          stringFormat)
                End If
            End If
            'DatPecatenje
            If DatPecatenjePec.ToLower = "d" Then
                ' Not tied to the record: when switched on, it is printed on every label, with no
                ' check for data.
                textRectangle = DajRect(LeftMarg + DatPecatenjeX + iBrEtikHor * EtikHorOff, TopMarg +
                                        DatPecatenjeY + iBrEtikVert * EtikVertOff, DatPecatenjeRectW,
                                        DatPecatenjeRectH)
                If DatPecatenjePecRamka.ToLower = "d" Then
                    e.Graphics.DrawRectangle(Pens.Black, LeftMarg + DatPecatenjeX + iBrEtikHor *
                                             EtikHorOff,
                                             TopMarg + DatPecatenjeY + iBrEtikVert * EtikVertOff, DatPecatenjeRectW,
                                             DatPecatenjeRectH)
                End If
                stringFormat = DajAlligne(DatPecatenjeAlligneH, DatPecatenjeAlligneV)
                afont = DajFont(DatPecatenjeFont, DatPecatenjeGFont, DatPecatenjeSFont)
                Tekst = DatPecatenjeTekst
                If Tekst = "" Then
                    ' The date is taken from the clock when each label is drawn, so labels printed
                    ' around midnight can show different days.
                    Tekst = Date.Now.ToString("dd.MM.yyyy").Trim
                Else
                    Tekst += " " & Date.Now.ToString("dd.MM.yyyy").Trim
                End If
                e.Graphics.DrawString(Tekst, afont, Brushes.Black, textRectangle, stringFormat)
            End If
            'DatRagjanje
            If DatRagjanjePec.ToLower = "d" Then
                If KojTekstEtiketa(i).bDatRagjanje.ToString.Trim <> "" Then
                    ' Same Konv.DefDatum cutoff as the other date fields.
                    If KojTekstEtiketa(i).bDatRagjanje > Konv.DefDatum Then
                        textRectangle = DajRect(LeftMarg + DatRagjanjeX + iBrEtikHor * EtikHorOff, TopMarg +
                                                DatRagjanjeY + iBrEtikVert * EtikVertOff, DatRagjanjeRectW,
                                                DatRagjanjeRectH)
                        If DatRagjanjePecRamka.ToLower = "d" Then
                            e.Graphics.DrawRectangle(Pens.Black, LeftMarg + DatRagjanjeX + iBrEtikHor *
                                                     EtikHorOff,
                                                     TopMarg + DatRagjanjeY + iBrEtikVert * EtikVertOff,
                                                     DatRagjanjeRectW, DatRagjanjeRectH)
                        End If
                        stringFormat = DajAlligne(DatRagjanjeAlligneH, DatRagjanjeAlligneV)
                        afont = DajFont(DatRagjanjeFont, DatRagjanjeGFont, DatRagjanjeSFont)
                        Tekst = DatRagjanjeTekst
                        If Tekst = "" Then
                            Tekst = KojTekstEtiketa(i).bDatRagjanje.ToString("dd.MM.yyyy").Trim
                        Else
                            Tekst += " " & KojTekstEtiketa(i).bDatRagjanje.ToString("dd.MM.yyyy").Trim
                        End If
                        e.Graphics.DrawString(Tekst, afont, Brushes.Black, textRectangle, stringFormat)
                    End If
                End If
            End If
            'RasaPec
            If RasaPec.ToLower = "d" Then
                ' Same either-value-or-prefix rule, with RasaTekst as the fixed prefix.
                If KojTekstEtiketa(i).bRasa IsNot Nothing AndAlso KojTekstEtiketa(i).bRasa.Trim <> "" OrElse
                    RasaTekst.Trim <> "" Then
                    textRectangle = DajRect(LeftMarg + RasaX + iBrEtikHor * EtikHorOff, TopMarg +
                                            RasaY + iBrEtikVert * EtikVertOff, RasaRectW,
                                            RasaRectH)
                    If RasaPecRamka.ToLower = "d" Then
                        e.Graphics.DrawRectangle(Pens.Black, LeftMarg + RasaX + iBrEtikHor *
                                                 EtikHorOff,
                                                 TopMarg + RasaY + iBrEtikVert * EtikVertOff, RasaRectW,
                                                 RasaRectH)
                    End If
                    stringFormat = DajAlligne(RasaAlligneH, RasaAlligneV)
                    afont = DajFont(RasaFont, RasaGFont, RasaSFont)
                    Tekst = RasaTekst
                    Dim x As String = ""
                    If KojTekstEtiketa(i).bRasa IsNot Nothing Then x = KojTekstEtiketa(i).bRasa
                    If Tekst.Trim = "" Then Tekst = x Else Tekst += " " & x.Trim
                    e.Graphics.DrawString(Tekst.Trim, afont, Brushes.Black, textRectangle,
                                          stringFormat)
                End If
            End If
            'BrMark
            If BrMarkPec.ToLower = "d" Then
                ' Same either-value-or-prefix rule, with BrMarkTekst as the fixed prefix.
                If KojTekstEtiketa(i).bBrMark IsNot Nothing AndAlso KojTekstEtiketa(i).bBrMark.Trim <> "" OrElse
                    BrMarkTekst.Trim <> "" Then
                    textRectangle = DajRect(LeftMarg + BrMarkX + iBrEtikHor * EtikHorOff, TopMarg +
                                            BrMarkY + iBrEtikVert * EtikVertOff, BrMarkRectW,
                                            BrMarkRectH)
                    If BrMarkPecRamka.ToLower = "d" Then
                        e.Graphics.DrawRectangle(Pens.Black, LeftMarg + BrMarkX + iBrEtikHor *
                                                 EtikHorOff,
                                                 TopMarg + BrMarkY + iBrEtikVert * EtikVertOff, BrMarkRectW,
                                                 BrMarkRectH)
                    End If
                    stringFormat = DajAlligne(BrMarkAlligneH, BrMarkAlligneV)
                    afont = DajFont(BrMarkFont, BrMarkGFont, BrMarkSFont)
                    Tekst = BrMarkTekst
                    Dim x As String = ""
                    If KojTekstEtiketa(i).bBrMark IsNot Nothing Then x = KojTekstEtiketa(i).bBrMark
                    If Tekst.Trim = "" Then Tekst = x Else Tekst += " " & x.Trim
                    e.Graphics.DrawString(Tekst.Trim, afont, Brushes.Black, textRectangle,
                                          stringFormat)
                End If
            End If
            'BrZdrSert
            If BrZdrSertPec.ToLower = "d" Then
                ' Same either-value-or-prefix rule, with BrZdrSertTekst as the fixed prefix.
                If KojTekstEtiketa(i).bBrZdrSert IsNot Nothing AndAlso KojTekstEtiketa(i).bBrZdrSert.Trim <> "" OrElse
                    BrZdrSertTekst.Trim <> "" Then
                    textRectangle = DajRect(LeftMarg + BrZdrSertX + iBrEtikHor * EtikHorOff, TopMarg +
                                            BrZdrSertY + iBrEtikVert * EtikVertOff, BrZdrSertRectW,
                                            BrZdrSertRectH)
                    If BrZdrSertPecRamka.ToLower = "d" Then
                        e.Graphics.DrawRectangle(Pens.Black, LeftMarg + BrZdrSertX + iBrEtikHor *
                                                 EtikHorOff,
                                                 TopMarg + BrZdrSertY + iBrEtikVert * EtikVertOff, BrZdrSertRectW,
                                                 BrZdrSertRectH)
                    End If
                    stringFormat = DajAlligne(BrZdrSertAlligneH, BrZdrSertAlligneV)
                    afont = DajFont(BrZdrSertFont, BrZdrSertGFont, BrZdrSertSFont)
                    Tekst = BrZdrSertTekst
                    Dim x As String = ""
                    If KojTekstEtiketa(i).bBrZdrSert IsNot Nothing Then x = KojTekstEtiketa(i).bBrZdrSert
                    If Tekst.Trim = "" Then Tekst = x Else Tekst += " " & x.Trim
                    e.Graphics.DrawString(Tekst.Trim, afont, Brushes.Black, textRectangle,
                                          stringFormat)
                End If
            End If
            'Lot
            If LotPec.ToLower = "d" Then
                ' Same either-value-or-prefix rule, with LotTekst as the fixed prefix.
                If KojTekstEtiketa(i).bLot IsNot Nothing AndAlso KojTekstEtiketa(i).bLot.Trim <> "" OrElse
                    LotTekst.Trim <> "" Then
                    textRectangle = DajRect(LeftMarg + LotX + iBrEtikHor * EtikHorOff, TopMarg +
                                            LotY + iBrEtikVert * EtikVertOff, LotRectW,
                                            LotRectH)
                    If LotPecRamka.ToLower = "d" Then
                        e.Graphics.DrawRectangle(Pens.Black, LeftMarg + LotX + iBrEtikHor *
                                                 EtikHorOff,
                                                 TopMarg + LotY + iBrEtikVert * EtikVertOff, LotRectW,
                                                 LotRectH)
                    End If
                    stringFormat = DajAlligne(LotAlligneH, LotAlligneV)
                    afont = DajFont(LotFont, LotGFont, LotSFont)
                    Tekst = LotTekst
                    Dim x As String = ""
                    If KojTekstEtiketa(i).bLot IsNot Nothing Then x = KojTekstEtiketa(i).bLot
                    If Tekst.Trim = "" Then Tekst = x Else Tekst += " " & x.Trim
                    e.Graphics.DrawString(Tekst.Trim, afont, Brushes.Black, textRectangle,
                                          stringFormat)
                End If
            End If
            'SSCCoznaka
            If SSCCOznPec.ToLower = "d" Then
                ' The readable SSCC text is a separate field from the SSCC barcode below, with its
                ' own position, flag and prefix.
                If KojTekstEtiketa(i).bSSCCOznaka IsNot Nothing Then
                    If KojTekstEtiketa(i).bSSCCOznaka.Trim <> "" Then
                        textRectangle = DajRect(LeftMarg + SSCCOznX + iBrEtikHor * EtikHorOff, TopMarg +
                                                SSCCOznY + iBrEtikVert * EtikVertOff, SSCCOznRectW,
                                                SSCCOznRectH)
                        If SSCCOznPecRamka.ToLower = "d" Then
                            e.Graphics.DrawRectangle(Pens.Black, LeftMarg + SSCCOznX + iBrEtikHor *
                                                     EtikHorOff,
                                                     TopMarg + SSCCOznY + iBrEtikVert * EtikVertOff,
                                                     SSCCOznRectW, SSCCOznRectH)
                        End If
                        stringFormat = DajAlligne(SSCCOznAlligneH, SSCCOznAlligneV)
                        afont = DajFont(SSCCOznFont, SSCCOznGFont, SSCCOznSFont)
                        Tekst = SSCCOznTekst
                        If Tekst = "" Then
                            Tekst = KojTekstEtiketa(i).bSSCCOznaka.Trim
                        Else
                            Tekst += " " & KojTekstEtiketa(i).bSSCCOznaka.Trim
                        End If
                        e.Graphics.DrawString(Tekst, afont, Brushes.Black, textRectangle, stringFormat)
                    End If
                End If
            End If
            'SSCCprik
            If SSCCPec.ToLower = "d" Then
                ' The SSCC barcode is drawn only when the record holds a non-blank bSSCCKod.
                If KojTekstEtiketa(i).bSSCCKod IsNot Nothing Then
                    If KojTekstEtiketa(i).bSSCCKod.Trim <> "" Then
                        ' PecBarKod is called without a size, so the SSCC width and height are
                        ' placed in SirinaBar and VisinaBar first, and the layout's values are put back
                        ' afterwards, so the next label's GS1 barcode keeps its own size.
                        Dim SirinaBarPrethodna = SirinaBar
                        Dim VisinaBarPrethodna = VisinaBar
                        SirinaBar = SirinaSSCC
                        VisinaBar = VisinaSSCC
                        ' Drawn by the same PecBarKod routine as the GS1 barcode, at the SSCC
                        ' offset, with bSSCCKodPrik passed for this code.
                        If Not PecBarKod(NarGraf, KojTekstEtiketa(i).bSSCCKod.Trim,
                                                   LeftMarg + SSCCX + iBrEtikHor *
                                                   EtikHorOff,
                                                   TopMarg + SSCCY + iBrEtikVert *
                                                   EtikVertOff, KojTekstEtiketa(i).bSSCCKodPrik, "N") Then
                            ' Reported with its own message key, so a failed SSCC can be told
                            ' apart from a failed GS1 barcode.
                            Msg.Por("gr-pec-sscc")
                        End If
                        ' The size is restored whether or not drawing succeeded.
                        SirinaBar = SirinaBarPrethodna
                        VisinaBar = VisinaBarPrethodna
                    End If
                End If
            End If
            ' The next label moves one column right, and past the last column it returns to the
            ' first column of the next row. Example with BrEtikHor = 3: columns go 0, 1, 2, then
            ' back to 0 with iBrEtikVert raised by one. Rows are not limited here; only the
            ' page-full check below resets them.
            iBrojac += 1
            If iBrEtikHor >= (BrEtikHor - 1) Then
                iBrEtikHor = 0
                iBrEtikVert += 1
            Else
                iBrEtikHor += 1
            End If
            ' A full page adds its labels to the running total, and the grid goes back to the
            ' top-left cell for the next page.
            If iBrojac = bBrojacEtik Then
                iBrojacDosegaVkupno += iBrojac
                iBrEtikHor = 0
                iBrEtikVert = 0
                ' Example: 8 records and 4 labels per page; after page two the total is 8 and 8 >=
                ' UB + 1 = 8, so no further page is asked for.
                If iBrojacDosegaVkupno >= UB + 1 Then
                    NeMaEtikBrisi = False
                Else
                    NeMaEtikBrisi = True
                End If
                ' Leaving here keeps the remaining records for the next PrintPage call, which
                ' starts at the updated iBrojacDosegaVkupno.
                Exit For
            End If

        Next
        ' Lets the form handle pending window messages between pages, so the interface keeps
        ' responding during a long print job.
        System.Windows.Forms.Application.DoEvents()
        ' True makes the print job raise PrintPage again for the next page. When the records run
        ' out before the page is full, the value is still False and the job ends after this page.
        e.HasMorePages = NeMaEtikBrisi
    End Sub
End Class
