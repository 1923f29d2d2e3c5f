' Draws one sheet of price labels as the PrintPage handler of pd, with one grid cell per label.
' Each call resumes at the array index held in iBrojacDosegaVkupno and walks KojTekstEtiketa.
' Every enabled field is placed at the page margin plus its own configured offset plus the cell
' offset taken from iBrEtikHor and iBrEtikVert. Those three counters are fields, not locals, so
' their values carry from one page call to the next, and their values at the first call decide
' where printing starts. A page closes after bBrojacEtik labels, and HasMorePages then reports
' whether any labels remain.
Imports WTrgP.TipoviPodataka
Imports WTrgP.PomosniFunkcii
Imports WTrgP.Constant
Imports WTrgP.PecConstant
Imports WTrgP.PromStrukt
Imports WTrgP.FiskalnaSmetka
Imports WTrgP.TCPIP
Imports WTrgP.WCommClass
Imports WTrgP.FNCR5Constant
Imports System.IO
Imports System.IO.Ports
Imports WTrgP.PrFun_dll

Partial Public Class PecEtikNov
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per printed page. Locals start fresh on each call, while the grid position and the
    ''' running total are shared fields. The whole series of calls for one print job therefore makes
    ''' a single pass over the label array.
    ''' </summary>
    Private Sub pd_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles pd.PrintPage
        Dim iBroj_Etiketi As Integer
        Dim iBrojBarKod As Integer
        Dim fnt As Font
        Dim g As Graphics = e.Graphics
        Dim iBr As Integer
        Dim r As RectangleF
        Dim fmt As StringFormat
        Dim Da As Boolean = True
        ' Becomes e.HasMorePages at the end. It stays False unless the page fills up while labels
        ' are still left.
        Dim b_Se_Peka_Na_Dno_Red As Boolean = False
        Dim bIme_Art As String
        Dim Lg As PictureBox
        Dim bFileLogo As String
        Dim bFileDekl As String
        Dim dbCena As Double
        Dim dbDecOznaka As Double
        Dim Lg2 As PictureBox
        Dim bRokTraDen As String 'dodadeno 20.01.2009 vo slucaj da se koristi ovoj datum 16/4/2007

        Dim pozDec, iDuz, pozPar As Integer
        Dim vred As String
        Dim rPar As String
        Dim rVal As String

        Dim pozDecEn, iDuzEn, pozParEn As Integer
        Dim vredEn As String
        Dim rParEn As String
        Dim rValEn As String
        Dim dbDecOznakaEn As Double
        ' UBound gives the last index, so an array of 10 labels yields 9, and the loop below
        ' includes that index.
        iBroj_Etiketi = UBound(KojTekstEtiketa)

        'dodadeno 24.10.2012

        If PecEtik.bTestEtiketa = DaNe.Da Then
            ' A test label limits the loop to index 0. The loop then runs only if
            ' iBrojacDosegaVkupno is still 0; with a larger start value it draws nothing.
            iBroj_Etiketi = 0
        End If


        ' Counts only the labels drawn on this page. It is compared with bBrojacEtik further down
        ' to decide when the page is full.
        iBrojac = 0

        ' Starts where the previous page stopped. Every element inside is placed at LeftMarg or
        ' TopMarg plus its own X or Y plus the cell offset. For example, with EtikHorOff 200 and
        ' iBrEtikHor 2, the label is shifted 400 units to the right.
        For iBr = iBrojacDosegaVkupno To iBroj_Etiketi

            'Ramka
            If EtikRamka.ToLower = "d" Then
                ' The border is anchored to the firm name origin when that is printed, otherwise
                ' to the article name origin. It is moved 3 units up and left and sized to exactly
                ' one cell, EtikHorOff by EtikVertOff.
                If FirmaPec.ToLower = "d" Then
                    e.Graphics.DrawRectangle(Pens.Black, LeftMarg + FirmaX + (iBrEtikHor * EtikHorOff) - 3, TopMarg + FirmaY + (iBrEtikVert * EtikVertOff) - 3, EtikHorOff, EtikVertOff)
                Else
                    e.Graphics.DrawRectangle(Pens.Black, LeftMarg + ImeX + (iBrEtikHor * EtikHorOff) - 3, TopMarg + ImeY + (iBrEtikVert * EtikVertOff) - 3, EtikHorOff, EtikVertOff)
                End If
            End If

            ' Flags such as FirmaPec are compared after ToLower, so both "d" and "D" enable the
            ' element. The firm name is drawn at a point, so it has no wrapping or alignment box.
            If FirmaPec.ToLower = "d" Then
                fnt = DajFont(FirmaFont, FirmaGFont, FirmaSFont)
                e.Graphics.DrawString(bImePret, fnt, Brushes.Black, LeftMarg + FirmaX + (iBrEtikHor * EtikHorOff), TopMarg + FirmaY + (iBrEtikVert * EtikVertOff))
            End If

            ' The name comes from KondicImeArt, given the article code and the raw name. An empty
            ' result suppresses the name box even when ImePec is on.
            bIme_Art = KondicImeArt(KojTekstEtiketa(iBr).bSif_art, KojTekstEtiketa(iBr).bImeart)
            If ImePec.ToLower = "d" Then
                If bIme_Art <> "" Then
                    ' Text drawn into this rectangle wraps and aligns inside ImeRectW by ImeRectH.
                    ' The optional frame uses the same rectangle, without the 3-unit shift applied
                    ' to the label border.
                    r = DajRect(LeftMarg + ImeX + (iBrEtikHor * EtikHorOff), TopMarg + ImeY + (iBrEtikVert * EtikVertOff), ImeRectW, ImeRectH)
                    If ImePecRamka.ToLower = "d" Then
                        e.Graphics.DrawRectangle(Pens.Black, LeftMarg + ImeX + (iBrEtikHor * EtikHorOff), TopMarg + ImeY + (iBrEtikVert * EtikVertOff), ImeRectW, ImeRectH)
                    End If
                    ' DajAlligne and DajFont are called afresh for each element, so every box
                    ' takes its own alignment and font settings rather than those of the previous
                    ' element.
                    fmt = DajAlligne(ImeAlligneH, ImeAlligneV)
                    fnt = DajFont(ImeFont, ImeGFont, ImeSFont)
                    e.Graphics.DrawString(bIme_Art.Trim, fnt, Brushes.Black, r, fmt)
                End If
            End If

            If LogoPec.ToLower = "d" Then
                ' A missing logo file silently skips the logo. The image is loaded from disk again
                ' for every label on the page.
                If File.Exists(LogoFile) = Da Then
                    ' The PictureBox only carries the image. Its 20 by 20 size has no effect,
                    ' because DrawImage scales the image to LogoSir by LogoVis.
                    Lg = New PictureBox
                    Lg.Size = New Size(20, 20)
                    bFileLogo = LogoFile
                    Lg.Image = Image.FromFile(bFileLogo)
                    e.Graphics.DrawImage(Lg.Image, LeftMarg + LogoX + (iBrEtikHor * EtikHorOff), TopMarg + LogoY + (iBrEtikVert * EtikVertOff), LogoSir, LogoVis)
                    ' Disposing right after drawing releases the file handle and image memory that
                    ' Image.FromFile holds until disposal.
                    Lg.Image.Dispose()
                    Lg.Dispose()
                End If
            End If

            'Deklaracija
            If DeklPec.ToLower = "d" Then
                ' A blank declaration field on the label skips this whole block, frame included.
                If KojTekstEtiketa(iBr).bDeklArt.Trim <> "" Then
                    bFileDekl = KojTekstEtiketa(iBr).bDeklArt.Trim
                    ' AdjDekl receives the declaration text and the label's free text. The string
                    ' drawn below is whatever bFileDekl holds after this call.
                    AdjDekl(bFileDekl, KojTekstEtiketa(iBr).bSlobTekstArt)
                    r = DajRect(LeftMarg + DeklX + (iBrEtikHor * EtikHorOff), TopMarg + DeklY + (iBrEtikVert * EtikVertOff), DeklRectW, DeklRectH)
                    If DeklPecRamka.ToLower = "d" Then
                        e.Graphics.DrawRectangle(Pens.Black, LeftMarg + DeklX + (iBrEtikHor * EtikHorOff), TopMarg + DeklY + (iBrEtikVert * EtikVertOff), DeklRectW, DeklRectH)
                    End If
                    fmt = DajAlligne(DeklAlligneH, DeklAlligneV)
                    fnt = DajFont(DeklFont, DeklGFont, DeklSFont)
                    e.Graphics.DrawString(bFileDekl.Trim, fnt, Brushes.Black, r, fmt)
                End If
            End If

            If CenaPec.ToLower = "d" Then
                ' A zero price jumps to PreskokCena, which skips the whole-number part, the
                ' fraction and the currency together.
                If KojTekstEtiketa(iBr).bCena = 0 Then
                    GoTo PreskokCena
                End If
                'Denari
                dbCena = Math.Floor(KojTekstEtiketa(iBr).bCena)
                ' Multiplier for the fraction arithmetic: with CenaDecimali 2 this is 100.
                dbDecOznaka = CDbl(10 ^ CenaDecimali)
                r = DajRect(LeftMarg + DenariX + (iBrEtikHor * EtikHorOff), TopMarg + DenariY + (iBrEtikVert * EtikVertOff), DenariRectW, DenariRectH)
                fmt = DajAlligne(DenariAlligneH, DenariAlligneV)
                fnt = DajFont(DenariFont, DenariGFont, DenariSFont)
                e.Graphics.DrawString(Format(dbCena, "#0"), fnt, Brushes.Black, r, fmt)
                'Pari
                If OdvoiPariVal = "D" Then
                    If PariPrikDali = "D" Then

                        ' For country BH the digits are cut from the text of the full price,
                        ' instead of coming from the remainder arithmetic used elsewhere.
                        If TekParam.Drzava = "BH" Then 'za Bosna ja zema celata cena a ne decimalniot ostatok
                            vred = Konv.ObjVoStr(KojTekstEtiketa(iBr).bCena)
                            ' A comma is searched for first, then a dot, so the separator follows
                            ' whatever format Konv.ObjVoStr produced. pozDec is -1 when neither is
                            ' present.
                            If vred.IndexOf(",") = -1 Then
                                pozDec = vred.IndexOf(".")
                            Else
                                pozDec = vred.IndexOf(",")
                            End If
                            iDuz = vred.Length
                            ' Missing digits are filled with "0".
                            If iDuz - pozDec - 1 < CenaDecimali Then
                                rPar = vred.Substring(pozDec + 1).PadRight(CenaDecimali, "0"c)
                            Else
                                ' When enough digits exist, the first CenaDecimali of them are
                                ' taken without rounding, so "12.345" with two places yields "34".
                                rPar = vred.Substring(pozDec + 1, CenaDecimali)
                            End If
                            ' A price text with no separator ends up as "00" whatever CenaDecimali
                            ' is. The substring taken from position 0 just above is discarded
                            ' here.
                            If pozDec = -1 Then
                                rPar = "00"
                            End If
                        Else
                            ' Outside BH the decimals come from arithmetic. Example with
                            ' CenaDecimali 2 and price 12.34: 1234 Mod 100 = 34, giving "34".
                            ' Format "#0" rounds the remainder, so a floating result such as
                            ' 33.9999 still shows "34". PadLeft adds leading zeros up to
                            ' CenaDecimali.
                            rPar = Format(KojTekstEtiketa(iBr).bCena * dbDecOznaka Mod dbDecOznaka, "#0").PadLeft(CenaDecimali, "0"c)
                        End If

                        ' The position and size of the fraction box come from the Pari settings,
                        ' which the combined layout below also uses.
                        r = DajRect(LeftMarg + PariX + (iBrEtikHor * EtikHorOff), TopMarg + PariY + (iBrEtikVert * EtikVertOff), PariRectW, PariRectH)
                        fmt = DajAlligne(PariAlligneH, PariAlligneV)
                        fnt = DajFont(PariFont, PariGFont, PariSFont)
                        e.Graphics.DrawString(rPar, fnt, Brushes.Black, r, fmt)
                    End If
                    'Valuta
                    If ValutaPrikDali = "D" Then
                        ' The currency text is the fixed CenaValuta setting, the same for every
                        ' label.
                        rVal = CenaValuta
                        r = DajRect(LeftMarg + ValutaX + (iBrEtikHor * EtikHorOff), TopMarg + ValutaY + (iBrEtikVert * EtikVertOff), ValutaRectW, ValutaRectH)
                        fmt = DajAlligne(ValutaAlligneH, ValutaAlligneV)
                        fnt = DajFont(ValutaFont, ValutaGFont, ValutaSFont)
                        e.Graphics.DrawString(rVal, fnt, Brushes.Black, r, fmt)
                    End If
                Else
                    ' Combined layout: the same BH string extraction as above, then the currency
                    ' is appended on a new line so that fraction and currency share one rectangle.
                    If TekParam.Drzava = "BH" Then 'za Bosna ja zema celata cena a ne decimalniot ostatok
                        vred = Konv.ObjVoStr(KojTekstEtiketa(iBr).bCena)
                        If vred.IndexOf(",") = -1 Then
                            pozDec = vred.IndexOf(".")
                        Else
                            pozDec = vred.IndexOf(",")
                        End If
                        iDuz = vred.Length
                        If iDuz - pozDec - 1 < CenaDecimali Then
                            rPar = vred.Substring(pozDec + 1).PadRight(CenaDecimali, "0"c)
                        Else
                            rPar = vred.Substring(pozDec + 1, CenaDecimali)
                        End If
                        If pozDec = -1 Then
                            rPar = "00"
                        End If
                        rPar = rPar & vbNewLine & CenaValuta
                    Else
                        ' Non-BH version of the combined text. Price 12.05 with CenaDecimali 2
                        ' gives remainder 5, padded to "05", then a line break and CenaValuta.
                        rPar = Format(KojTekstEtiketa(iBr).bCena * dbDecOznaka Mod dbDecOznaka, "#0").PadLeft(CenaDecimali, "0"c) & vbNewLine & CenaValuta
                    End If
                    rVal = ""
                    r = DajRect(LeftMarg + PariX + (iBrEtikHor * EtikHorOff), TopMarg + PariY + (iBrEtikVert * EtikVertOff), PariRectW, PariRectH)
                    fmt = DajAlligne(PariAlligneH, PariAlligneV)
                    fnt = DajFont(PariFont, PariGFont, PariSFont)
                    e.Graphics.DrawString(rPar, fnt, Brushes.Black, r, fmt)
                End If
            End If
PreskokCena:

            'Evra dodadeno 21.12.09
            If ECenaPec.ToLower = "d" Then
                ' The second-currency block runs only when ECenaPec is on, the price is non-zero
                ' and Kurs is non-zero. The Kurs check keeps the division below from dividing by
                ' zero.
                If KojTekstEtiketa(iBr).bCena = 0 Then GoTo PreskokECena
                If Kurs = 0 Then GoTo PreskokECena
            Else
                GoTo PreskokECena
            End If
            'Denari
            Dim dbCenaEn As Integer = 0


            ' Converts by dividing by Kurs and rounding to ECenaDecimali places; Math.Round rounds
            ' midpoints to even by default. dbCena is reused here, after the Denari value has
            ' already been drawn. Example: price 100, Kurs 61.5 and two places give 1.626…,
            ' rounded to 1.63.
            dbCena = Math.Round(KojTekstEtiketa(iBr).bCena / CDbl((Kurs)), ECenaDecimali)

            'dodadeno 06.09.11 za prodazba spored evropa- cena so pdv
            dbDecOznakaEn = CDbl(10 ^ ECenaDecimali)

            ' From here on the converted amount is handled as text, the same way as the BH path,
            ' in every country.
            vredEn = Konv.ObjVoStr(dbCena)
            If vredEn.IndexOf(",") = -1 Then
                pozDecEn = vredEn.IndexOf(".")
            Else
                pozDecEn = vredEn.IndexOf(",")
            End If

            ' The whole part is the text before the separator, so "1.63" gives 1. With no
            ' separator the whole string is the whole part, and a separator at position 0 gives 0.
            If pozDecEn > 0 Then
                dbCenaEn = Konv.ObjVoInt(vredEn.Substring(0, pozDecEn))
            Else
                If pozDecEn < 0 Then
                    dbCenaEn = Konv.ObjVoInt(vredEn)
                Else
                    dbCenaEn = 0
                End If
            End If

            r = DajRect(LeftMarg + EDenariX + (iBrEtikHor * EtikHorOff), TopMarg + EDenariY + (iBrEtikVert * EtikVertOff), EDenariRectW, EDenariRectH)
            fmt = DajAlligne(EDenariAlligneH, EDenariAlligneV)
            fnt = DajFont(EDenariFont, EDenariGFont, EDenariSFont)
            ' The whole part is drawn even when the fraction box is turned off.
            e.Graphics.DrawString(Format(dbCenaEn, "#0"), fnt, Brushes.Black, r, fmt)
            If EOdvoiPariVal = "D" Then
                'pomomina napisana cena bez valuta
                If EPariPrikDali = "D" Then
                    '--- dodadeno 03.08.2007 za vkrstuvanje na valutata od podatocite od prodazba

                    If vredEn.IndexOf(",") = -1 Then
                        ' The separator position is found again on the same string, so it matches
                        ' the one used for the whole part.
                        pozDecEn = vredEn.IndexOf(".")
                    Else
                        pozDecEn = vredEn.IndexOf(",")
                    End If
                    iDuzEn = vredEn.Length
                    ' Fraction digits: fewer than ECenaDecimali are padded with zeros and extra
                    ' ones are truncated, so "1.63" with two places gives "63". A text with no
                    ' separator is forced to "00" just below.
                    If iDuzEn - pozDecEn - 1 < ECenaDecimali Then
                        rParEn = vredEn.Substring(pozDecEn + 1).PadRight(ECenaDecimali, "0"c)
                    Else
                        rParEn = vredEn.Substring(pozDecEn + 1, ECenaDecimali)
                    End If
                    If pozDecEn = -1 Then
                        rParEn = "00"
                    End If

                    '********************

                    r = DajRect(LeftMarg + EPariX + (iBrEtikHor * EtikHorOff), TopMarg + EPariY + (iBrEtikVert * EtikVertOff), EPariRectW, EPariRectH)
                    fmt = DajAlligne(EPariAlligneH, EPariAlligneV)
                    fnt = DajFont(EPariFont, EPariGFont, EPariSFont)
                    e.Graphics.DrawString(rParEn, fnt, Brushes.Black, r, fmt)
                End If
                ' The second currency text is the fixed ECenaValuta setting, the same for every
                ' label.
                If EValutaPrikDali = "D" Then
                    rValEn = ECenaValuta
                    r = DajRect(LeftMarg + EValutaX + (iBrEtikHor * EtikHorOff), TopMarg + EValutaY + (iBrEtikVert * EtikVertOff), EValutaRectW, EValutaRectH)
                    fmt = DajAlligne(EValutaAlligneH, EValutaAlligneV)
                    fnt = DajFont(EValutaFont, EValutaGFont, EValutaSFont)
                    e.Graphics.DrawString(rValEn, fnt, Brushes.Black, r, fmt)
                End If
            Else
                ' Combined layout for the second currency: the same extraction, then ECenaValuta
                ' is appended on a new line inside the EPari rectangle.
                If vredEn.IndexOf(",") = -1 Then
                    pozDecEn = vredEn.IndexOf(".")
                Else
                    pozDecEn = vredEn.IndexOf(",")
                End If
                iDuzEn = vredEn.Length
                If iDuzEn - pozDecEn - 1 < ECenaDecimali Then
                    rParEn = vredEn.Substring(pozDecEn + 1).PadRight(ECenaDecimali, "0"c)
                Else
                    rParEn = vredEn.Substring(pozDecEn + 1, ECenaDecimali)
                End If
                If pozDecEn = -1 Then
                    rParEn = "00"
                End If
                rParEn = rParEn & vbNewLine & ECenaValuta
                ' Runs only in the combined layout.
                rValEn = ""
                r = DajRect(LeftMarg + EPariX + (iBrEtikHor * EtikHorOff), TopMarg + EPariY + (iBrEtikVert * EtikVertOff), EPariRectW, EPariRectH)
                fmt = DajAlligne(EPariAlligneH, EPariAlligneV)
                fnt = DajFont(EPariFont, EPariGFont, EPariSFont)
                e.Graphics.DrawString(rParEn, fnt, Brushes.Black, r, fmt)
            End If
PreskokECena:

            'Stara cena
            If StCenaPec.ToLower = "d" Then
                ' The old price appears only when it is non-zero. StCenaFormat formats it, and
                ' CenaValuta, the first currency, is appended with no space between.
                If KojTekstEtiketa(iBr).bStaraCena <> 0 Then
                    r = DajRect(LeftMarg + StCenaX + (iBrEtikHor * EtikHorOff), TopMarg + StCenaY + (iBrEtikVert * EtikVertOff), StCenaRectW, StCenaRectH)
                    If StCenaPecRamka.ToLower = "d" Then
                        e.Graphics.DrawRectangle(Pens.Black, LeftMarg + StCenaX + (iBrEtikHor * EtikHorOff), TopMarg + StCenaY + (iBrEtikVert * EtikVertOff), StCenaRectW, StCenaRectH)
                    End If
                    fmt = DajAlligne(StCenaAlligneH, StCenaAlligneV)
                    fnt = DajFont(StCenaFont, StCenaGFont, StCenaSFont)
                    e.Graphics.DrawString(Format(KojTekstEtiketa(iBr).bStaraCena, StCenaFormat) + CenaValuta, fnt, Brushes.Black, r, fmt)
                End If
            End If

            If BarKodPec.ToLower = "d" Then
                ' A blank barcode skips only the barcode, through the label just before End If,
                ' and the remaining fields still print.
                If KojTekstEtiketa(iBr).bSif_bar.Trim = "" Then
                    GoTo Preskok_Bar_kod
                End If
                'Bar kod
                If BarKodTip.ToLower = "e13" Then
                    ' BarKodTip is matched case-insensitively: "e13", "e128" and "b128" each
                    ' choose their own routine, and any other value falls back to PecBarKod. Every
                    ' routine draws on g, which is the same Graphics as e.Graphics.
                    KreirajEAN13(g, KojTekstEtiketa(iBr).bSif_bar.Trim, LeftMarg + BarKodX + (iBrEtikHor * EtikHorOff), TopMarg + BarKodY + (iBrEtikVert * EtikVertOff)) '20/2/2006
                ElseIf BarKodTip.ToLower = "e128" Then
                    ' This variant also receives the label's trimmed subgroup name.
                    KreirajEAN128(g, KojTekstEtiketa(iBr).bSif_bar.Trim, LeftMarg + BarKodX + (iBrEtikHor * EtikHorOff), TopMarg + BarKodY + (iBrEtikVert * EtikVertOff), KojTekstEtiketa(iBr).bImePodg.Trim)
                ElseIf BarKodTip.ToLower = "b128" Then
                    '------------------------ 28.09.2017
                    Kreiraj128B(g, KojTekstEtiketa(iBr).bSif_bar.Trim, LeftMarg + BarKodX + (iBrEtikHor * EtikHorOff), TopMarg + BarKodY + (iBrEtikVert * EtikVertOff), SirinaBar, VisinaBar)
                    '----------------------
                Else
                    PecBarKod(g, KojTekstEtiketa(iBr).bSif_bar.Trim, LeftMarg + BarKodX + (iBrEtikHor * EtikHorOff), TopMarg + BarKodY + (iBrEtikVert * EtikVertOff))
                End If
Preskok_Bar_kod:
            End If

            'Sifra na artikal
            If SifArtPec.ToLower = "d" Then
                fnt = DajFont(SifArtFont, SifArtGFont, SifArtSFont)
                ' The article code is drawn at a point with no emptiness check, so an empty code
                ' just draws nothing visible.
                e.Graphics.DrawString(KojTekstEtiketa(iBr).bSif_art.Trim, fnt, Brushes.Black, LeftMarg + SifArtX + (iBrEtikHor * EtikHorOff), TopMarg + SifArtY + (iBrEtikVert * EtikVertOff))
            End If

            If PodgPec.ToLower = "d" Then
                ' The check trims, but the draw uses the untrimmed subgroup name, so leading
                ' spaces still shift the text. The same holds for the purchase, firm, gross, net
                ' and box lines below.
                If KojTekstEtiketa(iBr).bImePodg.Trim <> "" Then '17.07.2015 if na podgrupata
                    r = DajRect(LeftMarg + PodgX + (iBrEtikHor * EtikHorOff), TopMarg + PodgY + (iBrEtikVert * EtikVertOff), PodgRectW, PodgRectH)
                    If PodgPecRamka.ToLower = "d" Then
                        e.Graphics.DrawRectangle(Pens.Black, LeftMarg + PodgX + (iBrEtikHor * EtikHorOff), TopMarg + PodgY + (iBrEtikVert * EtikVertOff), PodgRectW, PodgRectH)
                    End If
                    fmt = DajAlligne(PodgAlligneH, PodgAlligneV)
                    fnt = DajFont(PodgFont, PodgGFont, PodgSFont)
                    e.Graphics.DrawString(KojTekstEtiketa(iBr).bImePodg, fnt, Brushes.Black, r, fmt)
                End If
            End If

            'Tekst
            If TekstPec.ToLower = "d" Then
                If KojTekstEtiketa(iBr).bTekst.Trim <> "" Then
                    r = DajRect(LeftMarg + TekstX + (iBrEtikHor * EtikHorOff), TopMarg + TekstY + (iBrEtikVert * EtikVertOff), TekstRectW, TekstRectH)
                    If TekstPecRamka.ToLower = "d" Then
                        e.Graphics.DrawRectangle(Pens.Black, LeftMarg + TekstX + (iBrEtikHor * EtikHorOff), TopMarg + TekstY + (iBrEtikVert * EtikVertOff), TekstRectW, TekstRectH)
                    End If
                    fmt = DajAlligne(TekstAlligneH, TekstAlligneV)
                    fnt = DajFont(TekstFont, TekstGFont, TekstSFont)
                    ' The fixed prefix TekstPred is joined to the label text with two spaces.
                    e.Graphics.DrawString(TekstPred & "  " & KojTekstEtiketa(iBr).bTekst, fnt, Brushes.Black, r, fmt)
                End If
            End If

            'Logo2
            If Logo2Pec.ToLower = "d" Then
                ' The second logo follows the same load, draw and dispose steps as the first, with
                ' its own file, position and size.
                If File.Exists(Logo2File) = Da Then
                    Lg2 = New PictureBox
                    Lg2.Size = New Size(20, 20)
                    Lg2.Image = Image.FromFile(Logo2File)
                    e.Graphics.DrawImage(Lg2.Image, LeftMarg + Logo2X + (iBrEtikHor * EtikHorOff), TopMarg + Logo2Y + (iBrEtikVert * EtikVertOff), Logo2Sir, Logo2Vis)
                    Lg2.Image.Dispose()
                    Lg2.Dispose()
                End If
            End If

            'Podelba3 15/3/2006
            If Podelba3Pec.ToLower = "d" Then
                If KojTekstEtiketa(iBr).bIme_3.Trim <> "" Then
                    r = DajRect(LeftMarg + Podelba3X + (iBrEtikHor * EtikHorOff), TopMarg + Podelba3Y + (iBrEtikVert * EtikVertOff), Podelba3RectW, Podelba3RectH)
                    If Podelba3PecRamka.ToLower = "d" Then
                        e.Graphics.DrawRectangle(Pens.Black, LeftMarg + Podelba3X + (iBrEtikHor * EtikHorOff), TopMarg + Podelba3Y + (iBrEtikVert * EtikVertOff), Podelba3RectW, Podelba3RectH)
                    End If
                    fmt = DajAlligne(Podelba3AlligneH, Podelba3AlligneV)
                    fnt = DajFont(Podelba3Font, Podelba3GFont, Podelba3SFont)
                    ' Prefix and trimmed text are joined with no separator, so any spacing must be
                    ' part of TekstPred3. Podelba4 below does the same with TekstPred4.
                    e.Graphics.DrawString(TekstPred3 & KojTekstEtiketa(iBr).bIme_3.Trim, fnt, Brushes.Black, r, fmt)
                End If
            End If

            'Podelba4 06/11/2019
            If Podelba4Pec.ToLower = "d" Then
                If KojTekstEtiketa(iBr).bIme_4.Trim <> "" Then
                    r = DajRect(LeftMarg + Podelba4X + (iBrEtikHor * EtikHorOff), TopMarg + Podelba4Y + (iBrEtikVert * EtikVertOff), Podelba4RectW, Podelba4RectH)
                    If Podelba4PecRamka.ToLower = "d" Then
                        e.Graphics.DrawRectangle(Pens.Black, LeftMarg + Podelba4X + (iBrEtikHor * EtikHorOff), TopMarg + Podelba4Y + (iBrEtikVert * EtikVertOff), Podelba4RectW, Podelba4RectH)
                    End If
                    fmt = DajAlligne(Podelba4AlligneH, Podelba4AlligneV)
                    fnt = DajFont(Podelba4Font, Podelba4GFont, Podelba4SFont)
                    e.Graphics.DrawString(TekstPred4 & KojTekstEtiketa(iBr).bIme_4.Trim, fnt, Brushes.Black, r, fmt)
                End If
            End If


            If BrDokPec.ToLower = "d" Then
                'Broj na dokument
                fnt = DajFont(BrDokPecFont, BrDokPecGFont, BrDokPecSFont)
                ' Drawn whenever enabled, with no emptiness check. BrDokPecVrednost is the same
                ' for every label and gets the prefix "TK: ".
                e.Graphics.DrawString("TK: " & BrDokPecVrednost, fnt, Brushes.Black, LeftMarg + BrDokPecX + (iBrEtikHor * EtikHorOff), TopMarg + BrDokPecY + (iBrEtikVert * EtikVertOff))
            End If

            'Rok na upotreba - specijalen
            If RokSpecPec.ToLower = "d" Then
                ' OdrTekstRok builds the text from the label's bRokTraDen and bVoPDA values. An
                ' empty result means nothing is drawn.
                bRokTraDen = OdrTekstRok(KojTekstEtiketa(iBr).bRokTraDen, KojTekstEtiketa(iBr).bVoPDA)
                If bRokTraDen <> "" Then
                    r = DajRect(LeftMarg + RokSpecX + (iBrEtikHor * EtikHorOff), TopMarg + RokSpecY + (iBrEtikVert * EtikVertOff), RokSpecRectW, RokSpecRectH)
                    If RokSpecPecRamka.ToLower = "d" Then
                        e.Graphics.DrawRectangle(Pens.Black, LeftMarg + RokSpecX + (iBrEtikHor * EtikHorOff), TopMarg + RokSpecY + (iBrEtikVert * EtikVertOff), RokSpecRectW, RokSpecRectH)
                    End If
                    fmt = DajAlligne(RokSpecAlligneH, RokSpecAlligneV)
                    fnt = DajFont(RokSpecFont, RokSpecGFont, RokSpecSFont)
                    e.Graphics.DrawString(bRokTraDen, fnt, Brushes.Black, r, fmt)
                End If
            End If

            '10.02.2014
            ' NazKupPec.ToLower = "d" HAK za fontovi SifKupPec.ToLower = "d"
            If SifKupPec.ToLower = "d" Then
                ' bSifKup is a single value outside the label array, so every label shows the same
                ' text. It is compared untrimmed, so a value made only of spaces still draws.
                If bSifKup <> "" Then
                    r = DajRect(LeftMarg + SifKupX + (iBrEtikHor * EtikHorOff), TopMarg + SifKupY + (iBrEtikVert * EtikVertOff), SifKupRectW, SifKupRectH)
                    If SifKupPecRamka.ToLower = "d" Then
                        e.Graphics.DrawRectangle(Pens.Black, LeftMarg + SifKupX + (iBrEtikHor * EtikHorOff), TopMarg + SifKupY + (iBrEtikVert * EtikVertOff), SifKupRectW, SifKupRectH)
                    End If
                    fmt = DajAlligne(SifKupAlligneH, SifKupAlligneV)
                    fnt = DajFont(SifKupFont, SifKupGFont, SifKupSFont)
                    e.Graphics.DrawString(bSifKup, fnt, Brushes.Black, r, fmt)
                End If
            End If


            'Linija za kupuvanje1
            If LinKup1Pec.ToLower = "d" Then
                ' The five purchase lines and the five firm lines all follow one pattern. Each has
                ' its own flag, position, optional frame, alignment and font, and is skipped when
                ' its text trims to empty.
                If KojTekstEtiketa(iBr).bLinKup1.Trim <> "" Then
                    r = DajRect(LeftMarg + LinKup1X + (iBrEtikHor * EtikHorOff), TopMarg + LinKup1Y + (iBrEtikVert * EtikVertOff), LinKup1RectW, LinKup1RectH)
                    If LinKup1PecRamka.ToLower = "d" Then
                        e.Graphics.DrawRectangle(Pens.Black, LeftMarg + LinKup1X + (iBrEtikHor * EtikHorOff), TopMarg + LinKup1Y + (iBrEtikVert * EtikVertOff), LinKup1RectW, LinKup1RectH)
                    End If
                    fmt = DajAlligne(LinKup1AlligneH, LinKup1AlligneV)
                    fnt = DajFont(LinKup1Font, LinKup1GFont, LinKup1SFont)
                    e.Graphics.DrawString(KojTekstEtiketa(iBr).bLinKup1, fnt, Brushes.Black, r, fmt)
                End If
            End If

            'Linija za kupuvanje2
            If LinKup2Pec.ToLower = "d" Then
                If KojTekstEtiketa(iBr).bLinKup2.Trim <> "" Then
                    r = DajRect(LeftMarg + LinKup2X + (iBrEtikHor * EtikHorOff), TopMarg + LinKup2Y + (iBrEtikVert * EtikVertOff), LinKup2RectW, LinKup2RectH)
                    If LinKup2PecRamka.ToLower = "d" Then
                        e.Graphics.DrawRectangle(Pens.Black, LeftMarg + LinKup2X + (iBrEtikHor * EtikHorOff), TopMarg + LinKup2Y + (iBrEtikVert * EtikVertOff), LinKup2RectW, LinKup2RectH)
                    End If
                    fmt = DajAlligne(LinKup2AlligneH, LinKup2AlligneV)
                    fnt = DajFont(LinKup2Font, LinKup2GFont, LinKup2SFont)
                    e.Graphics.DrawString(KojTekstEtiketa(iBr).bLinKup2, fnt, Brushes.Black, r, fmt)
                End If
            End If

            'Linija za kupuvanje3
            If LinKup3Pec.ToLower = "d" Then
                If KojTekstEtiketa(iBr).bLinKup3.Trim <> "" Then
                    r = DajRect(LeftMarg + LinKup3X + (iBrEtikHor * EtikHorOff), TopMarg + LinKup3Y + (iBrEtikVert * EtikVertOff), LinKup3RectW, LinKup3RectH)
                    If LinKup3PecRamka.ToLower = "d" Then
                        e.Graphics.DrawRectangle(Pens.Black, LeftMarg + LinKup3X + (iBrEtikHor * EtikHorOff), TopMarg + LinKup3Y + (iBrEtikVert * EtikVertOff), LinKup3RectW, LinKup3RectH)
                    End If
                    fmt = DajAlligne(LinKup3AlligneH, LinKup3AlligneV)
                    fnt = DajFont(LinKup3Font, LinKup3GFont, LinKup3SFont)
                    e.Graphics.DrawString(KojTekstEtiketa(iBr).bLinKup3, fnt, Brushes.Black, r, fmt)
                End If
            End If

            'Linija za kupuvanje4
            If LinKup4Pec.ToLower = "d" Then
                If KojTekstEtiketa(iBr).bLinKup4.Trim <> "" Then
                    r = DajRect(LeftMarg + LinKup4X + (iBrEtikHor * EtikHorOff), TopMarg + LinKup4Y + (iBrEtikVert * EtikVertOff), LinKup4RectW, LinKup4RectH)
                    If LinKup4PecRamka.ToLower = "d" Then
                        e.Graphics.DrawRectangle(Pens.Black, LeftMarg + LinKup4X + (iBrEtikHor * EtikHorOff), TopMarg + LinKup4Y + (iBrEtikVert * EtikVertOff), LinKup4RectW, LinKup4RectH)
                    End If
                    fmt = DajAlligne(LinKup4AlligneH, LinKup4AlligneV)
                    fnt = DajFont(LinKup4Font, LinKup4GFont, LinKup4SFont)
                    e.Graphics.DrawString(KojTekstEtiketa(iBr).bLinKup4, fnt, Brushes.Black, r, fmt)
                End If
            End If

            'Linija za kupuvanje5
            If LinKup5Pec.ToLower = "d" Then
                If KojTekstEtiketa(iBr).bLinKup5.Trim <> "" Then
                    r = DajRect(LeftMarg + LinKup5X + (iBrEtikHor * EtikHorOff), TopMarg + LinKup5Y + (iBrEtikVert * EtikVertOff), LinKup5RectW, LinKup5RectH)
                    If LinKup5PecRamka.ToLower = "d" Then
                        e.Graphics.DrawRectangle(Pens.Black, LeftMarg + LinKup5X + (iBrEtikHor * EtikHorOff), TopMarg + LinKup5Y + (iBrEtikVert * EtikVertOff), LinKup5RectW, LinKup5RectH)
                    End If
                    fmt = DajAlligne(LinKup5AlligneH, LinKup5AlligneV)
                    fnt = DajFont(LinKup5Font, LinKup5GFont, LinKup5SFont)
                    e.Graphics.DrawString(KojTekstEtiketa(iBr).bLinKup5, fnt, Brushes.Black, r, fmt)
                End If
            End If

            'Linija za firma1
            If LinFir1Pec.ToLower = "d" Then
                If KojTekstEtiketa(iBr).bLinFir1.Trim <> "" Then
                    r = DajRect(LeftMarg + LinFir1X + (iBrEtikHor * EtikHorOff), TopMarg + LinFir1Y + (iBrEtikVert * EtikVertOff), LinFir1RectW, LinFir1RectH)
                    If LinFir1PecRamka.ToLower = "d" Then
                        e.Graphics.DrawRectangle(Pens.Black, LeftMarg + LinFir1X + (iBrEtikHor * EtikHorOff), TopMarg + LinFir1Y + (iBrEtikVert * EtikVertOff), LinFir1RectW, LinFir1RectH)
                    End If
                    fmt = DajAlligne(LinFir1AlligneH, LinFir1AlligneV)
                    fnt = DajFont(LinFir1Font, LinFir1GFont, LinFir1SFont)
                    e.Graphics.DrawString(KojTekstEtiketa(iBr).bLinFir1, fnt, Brushes.Black, r, fmt)
                End If
            End If

            'Linija za firma2
            If LinFir2Pec.ToLower = "d" Then
                If KojTekstEtiketa(iBr).bLinFir2.Trim <> "" Then
                    r = DajRect(LeftMarg + LinFir2X + (iBrEtikHor * EtikHorOff), TopMarg + LinFir2Y + (iBrEtikVert * EtikVertOff), LinFir2RectW, LinFir2RectH)
                    If LinFir2PecRamka.ToLower = "d" Then
                        e.Graphics.DrawRectangle(Pens.Black, LeftMarg + LinFir2X + (iBrEtikHor * EtikHorOff), TopMarg + LinFir2Y + (iBrEtikVert * EtikVertOff), LinFir2RectW, LinFir2RectH)
                    End If
                    fmt = DajAlligne(LinFir2AlligneH, LinFir2AlligneV)
                    fnt = DajFont(LinFir2Font, LinFir2GFont, LinFir2SFont)
                    e.Graphics.DrawString(KojTekstEtiketa(iBr).bLinFir2, fnt, Brushes.Black, r, fmt)
                End If
            End If

            'Linija za firma3
            If LinFir3Pec.ToLower = "d" Then
                If KojTekstEtiketa(iBr).bLinFir3.Trim <> "" Then
                    r = DajRect(LeftMarg + LinFir3X + (iBrEtikHor * EtikHorOff), TopMarg + LinFir3Y + (iBrEtikVert * EtikVertOff), LinFir3RectW, LinFir3RectH)
                    If LinFir3PecRamka.ToLower = "d" Then
                        e.Graphics.DrawRectangle(Pens.Black, LeftMarg + LinFir3X + (iBrEtikHor * EtikHorOff), TopMarg + LinFir3Y + (iBrEtikVert * EtikVertOff), LinFir3RectW, LinFir3RectH)
                    End If
                    fmt = DajAlligne(LinFir3AlligneH, LinFir3AlligneV)
                    fnt = DajFont(LinFir3Font, LinFir3GFont, LinFir3SFont)
                    e.Graphics.DrawString(KojTekstEtiketa(iBr).bLinFir3, fnt, Brushes.Black, r, fmt)
                End If
            End If

            'Linija za firma4
            If LinFir4Pec.ToLower = "d" Then
                If KojTekstEtiketa(iBr).bLinFir4.Trim <> "" Then
                    r = DajRect(LeftMarg + LinFir4X + (iBrEtikHor * EtikHorOff), TopMarg + LinFir4Y + (iBrEtikVert * EtikVertOff), LinFir4RectW, LinFir4RectH)
                    If LinFir4PecRamka.ToLower = "d" Then
                        e.Graphics.DrawRectangle(Pens.Black, LeftMarg + LinFir4X + (iBrEtikHor * EtikHorOff), TopMarg + LinFir4Y + (iBrEtikVert * EtikVertOff), LinFir4RectW, LinFir4RectH)
                    End If
                    fmt = DajAlligne(LinFir4AlligneH, LinFir4AlligneV)
                    fnt = DajFont(LinFir4Font, LinFir4GFont, LinFir4SFont)
                    e.Graphics.DrawString(KojTekstEtiketa(iBr).bLinFir4, fnt, Brushes.Black, r, fmt)
                End If
            End If

            'Linija za firma5
            If LinFir5Pec.ToLower = "d" Then
                If KojTekstEtiketa(iBr).bLinFir5.Trim <> "" Then
                    r = DajRect(LeftMarg + LinFir5X + (iBrEtikHor * EtikHorOff), TopMarg + LinFir5Y + (iBrEtikVert * EtikVertOff), LinFir5RectW, LinFir5RectH)
                    If LinFir5PecRamka.ToLower = "d" Then
                        e.Graphics.DrawRectangle(Pens.Black, LeftMarg + LinFir5X + (iBrEtikHor * EtikHorOff), TopMarg + LinFir5Y + (iBrEtikVert * EtikVertOff), LinFir5RectW, LinFir5RectH)
                    End If
                    fmt = DajAlligne(LinFir5AlligneH, LinFir5AlligneV)
                    fnt = DajFont(LinFir5Font, LinFir5GFont, LinFir5SFont)
                    e.Graphics.DrawString(KojTekstEtiketa(iBr).bLinFir5, fnt, Brushes.Black, r, fmt)
                End If
            End If

            'Bruto
            If BrutoPec.ToLower = "d" Then
                ' Gross, net and box number are stored as text and drawn as given, with no number
                ' formatting.
                If KojTekstEtiketa(iBr).bBruto.Trim <> "" Then
                    r = DajRect(LeftMarg + BrutoX + (iBrEtikHor * EtikHorOff), TopMarg + BrutoY + (iBrEtikVert * EtikVertOff), BrutoRectW, BrutoRectH)
                    If BrutoPecRamka.ToLower = "d" Then
                        e.Graphics.DrawRectangle(Pens.Black, LeftMarg + BrutoX + (iBrEtikHor * EtikHorOff), TopMarg + BrutoY + (iBrEtikVert * EtikVertOff), BrutoRectW, BrutoRectH)
                    End If
                    fmt = DajAlligne(BrutoAlligneH, BrutoAlligneV)
                    fnt = DajFont(BrutoFont, BrutoGFont, BrutoSFont)
                    e.Graphics.DrawString(KojTekstEtiketa(iBr).bBruto, fnt, Brushes.Black, r, fmt)
                End If
            End If

            'Neto
            If NetoPec.ToLower = "d" Then
                If KojTekstEtiketa(iBr).bNeto.Trim <> "" Then
                    r = DajRect(LeftMarg + NetoX + (iBrEtikHor * EtikHorOff), TopMarg + NetoY + (iBrEtikVert * EtikVertOff), NetoRectW, NetoRectH)
                    If NetoPecRamka.ToLower = "d" Then
                        e.Graphics.DrawRectangle(Pens.Black, LeftMarg + NetoX + (iBrEtikHor * EtikHorOff), TopMarg + NetoY + (iBrEtikVert * EtikVertOff), NetoRectW, NetoRectH)
                    End If
                    fmt = DajAlligne(NetoAlligneH, NetoAlligneV)
                    fnt = DajFont(NetoFont, NetoGFont, NetoSFont)
                    e.Graphics.DrawString(KojTekstEtiketa(iBr).bNeto, fnt, Brushes.Black, r, fmt)
                End If
            End If

            'Broj na kutija
            If BrKutijaPec.ToLower = "d" Then
                If KojTekstEtiketa(iBr).bBrKutija.Trim <> "" Then
                    r = DajRect(LeftMarg + BrKutijaX + (iBrEtikHor * EtikHorOff), TopMarg + BrKutijaY + (iBrEtikVert * EtikVertOff), BrKutijaRectW, BrKutijaRectH)
                    If BrKutijaPecRamka.ToLower = "d" Then
                        e.Graphics.DrawRectangle(Pens.Black, LeftMarg + BrKutijaX + (iBrEtikHor * EtikHorOff), TopMarg + BrKutijaY + (iBrEtikVert * EtikVertOff), BrKutijaRectW, BrKutijaRectH)
                    End If
                    fmt = DajAlligne(BrKutijaAlligneH, BrKutijaAlligneV)
                    fnt = DajFont(BrKutijaFont, BrKutijaGFont, BrKutijaSFont)
                    e.Graphics.DrawString(KojTekstEtiketa(iBr).bBrKutija, fnt, Brushes.Black, r, fmt)
                End If
            End If

            'Tezina
            Dim sTezina As String
            If TezinaPec.ToLower = "d" Then
                ' Weight is numeric: zero skips it, otherwise TezinaFormat decides which digits
                ' are shown.
                If KojTekstEtiketa(iBr).bTezina <> 0 Then
                    r = DajRect(LeftMarg + TezinaX + (iBrEtikHor * EtikHorOff), TopMarg + TezinaY + (iBrEtikVert * EtikVertOff), TezinaRectW, TezinaRectH)
                    If TezinaPecRamka.ToLower = "d" Then
                        e.Graphics.DrawRectangle(Pens.Black, LeftMarg + TezinaX + (iBrEtikHor * EtikHorOff), TopMarg + TezinaY + (iBrEtikVert * EtikVertOff), TezinaRectW, TezinaRectH)
                    End If
                    fmt = DajAlligne(TezinaAlligneH, TezinaAlligneV)
                    fnt = DajFont(TezinaFont, TezinaGFont, TezinaSFont)
                    ' Format applies Visual Basic pattern rules, so a pattern such as "0.000"
                    ' turns 1.5 into "1.500".
                    sTezina = Format(KojTekstEtiketa(iBr).bTezina, TezinaFormat)
                    e.Graphics.DrawString(sTezina, fnt, Brushes.Black, r, fmt)
                End If
            End If


            '----------- nova verzija da se gleda brojac ---------- 13.10.2006
            iBrojac = iBrojac + 1
            ' Moves to the next cell. The column counter wraps after BrEtikHor cells and the row
            ' moves down; with BrEtikHor 3 the columns run 0, 1, 2 and then back to 0 on the next
            ' row.
            If iBrEtikHor >= BrEtikHor - 1 Then
                iBrEtikHor = 0
                iBrEtikVert = iBrEtikVert + 1
            Else
                iBrEtikHor = iBrEtikHor + 1
            End If

            ' The page is full after bBrojacEtik labels. The running total gains this page's
            ' count, and the grid restarts at the top-left cell for the next page.
            If iBrojac = bBrojacEtik Then
                iBrojacDosegaVkupno = iBrojacDosegaVkupno + iBrojac
                iBrEtikHor = 0
                iBrEtikVert = 0
                ' More pages are needed while the total is below the label count. Example: 10
                ' labels (last index 9) with bBrojacEtik 4 give totals 4 and 8, each with more
                ' pages to come. The third page draws indexes 8 and 9, ends the loop without
                ' filling up, and leaves HasMorePages False.
                If iBrojacDosegaVkupno >= iBroj_Etiketi + 1 Then
                    b_Se_Peka_Na_Dno_Red = False
                Else
                    b_Se_Peka_Na_Dno_Red = True
                End If
                ' Leaving the loop here makes the next PrintPage call start at the updated
                ' iBrojacDosegaVkupno.
                Exit For
            End If

        Next
        ' DoEvents lets the form handle pending messages before the handler returns control to the
        ' print job.
        System.Windows.Forms.Application.DoEvents()
        ' True makes PrintDocument raise PrintPage again, which resumes the label loop; False ends
        ' the print job.
        e.HasMorePages = b_Se_Peka_Na_Dno_Red
    End Sub

End Class
