' Drives a fiscal printer by writing text command files named ib_*.inp into
' FiskDriv.PathTempKomandi and handing each one to a modal FiskDrivMon dialog. Fixed commands such
' as the X and Z reports are copied from template files. Receipts, deposits and copies are built
' as strings of semicolon-separated lines (K header, Q footer, S item, C discount, T payment, G,
' I, D), each starting with LogickiBroj and ServisnoPole and ending in CR LF. Every run follows
' the same order: delete FLink.err, run the dialog, then treat the file's absence as success and
' show its text if present. After a receipt, the printed copy under Printed\ is searched for the
' fiscal receipt or refund number.
Imports System.IO
Public Class FiskDrivFlinkME

    ''' <summary>
    ''' Line terminator for every command line; ProveriPrikaziLastRcpt relies on the CR (ChrW(13))
    ''' to cut a value off at the end of its line.
    ''' </summary>
    Private Const MyCrLf As String = ChrW(13) + ChrW(10)
    Private Shared bTekCount_DSP As Integer
    Public Shared PathKomanda As String = ""
    ''' <summary>
    ''' File in PathTempKomandi whose existence after a command counts as failure; its text is what
    ''' gets shown to the user.
    ''' </summary>
    Public Shared ImeFileZaGreska As String = "FLink.err"
    ''' <summary>
    ''' Log file in the same folder, read only by DajPorakaOdLogAkoIma.
    ''' </summary>
    Public Shared ImeFileZaLogOvaaKomanda As String = "FLink.log"
    ''' <summary>
    ''' Inserted between the folder and "ib_" to find the printed copy of a command file.
    ''' </summary>
    Private Shared SufixPathPrinted As String = "Printed\"

    Public Shared MaxKoloniDisplay As Integer = 20

    ''' <summary>
    ''' The comparison is exact and case-sensitive: only "X" gives the X report, and anything else,
    ''' including "x" or an empty string, runs the Z report.
    ''' </summary>
    Public Shared Function XZReport(ByVal wXZ As String) As Boolean
        If wXZ = "X" Then
            Return XReport()
        End If
        Return ZReport()
    End Function

    Public Shared Function ZReport() As Boolean
        Dim wImeFileKomanda As String = "ib_ZRep.inp"

        ' Here either "D" or "Z" clears pending ib_*.inp files before the report, while the
        ' receipt and deposit writers clear only on "D".
        If TekParam.BrisiInp = "D" OrElse TekParam.BrisiInp = "Z" Then BrisiINP_Files()

        If Not IzvrsiKomanda(wImeFileKomanda) Then Return False
        ' The PLU table and ArkaFisk data are cleared only after the Z report command has run
        ' without an error. The result then comes from BrisiArkaFisk alone.
        Delete_all_PLU()

        Return ArkaFisk.BrisiArkaFisk()
    End Function

    ''' <summary>
    ''' Returns True whatever IzvrsiKomanda reports, so callers cannot detect a printer error from
    ''' the result.
    ''' </summary>
    Public Shared Function XReport() As Boolean
        Dim wImeFileKomanda As String = "ib_XRep.inp"

        IzvrsiKomanda(wImeFileKomanda)

        Return True
    End Function
    ''' <summary>
    ''' Like XReport, the result ignores whether the command failed.
    ''' </summary>
    Public Shared Function LastRcpt() As Boolean
        Dim wImeFileKomanda As String = "ib_LastRcpt.inp"

        IzvrsiKomanda(wImeFileKomanda)

        Return True
    End Function

    ''' <summary>
    ''' Also called by ZReport after a successful report, where its result is not checked.
    ''' </summary>
    Public Shared Function Delete_all_PLU() As Boolean
        Dim wImeFileKomanda As String = "ib_Delete_all_PLU.inp"

        IzvrsiKomanda(wImeFileKomanda)

        Return True
    End Function

    ''' <summary>
    ''' Runs a template command without changing it and returns True only if no error file exists
    ''' once the monitor dialog closes. The copy gets a timestamped name, so earlier runs of the
    ''' same template are not overwritten unless they share the timestamp.
    ''' </summary>
    Private Shared Function IzvrsiKomanda(ByVal wImeFile As String) As Boolean

        ' Clears any error left by an earlier command so it is not counted against this one.
        BrisiFileZaGreska()

        Dim wPathSpremen As String = FiskDriv.PathSpremniTemplates + wImeFile
        Dim wDatVre As String
        Dim wZaFileSufiks As String
        Dim wImeKomandenFile As String


        ' For "ib_ZRep.inp" this gives "ib_ZRep_" + the timestamp string + ".inp".
        wZaFileSufiks = Iscisti_Inp_Sufiks(wImeFile) + "_" + DatVre.DatVreStringZaImeFile + ".inp"
        wImeKomandenFile = FiskDriv.PathTempKomandi + wZaFileSufiks
        ' The True argument lets the copy replace an existing file with the same timestamped name
        ' instead of throwing.
        File.Copy(wPathSpremen, wImeKomandenFile, True)
        wDatVre = ""

        Dim bTrebaPotvrda As Boolean = False
        FiskMon(wDatVre, wImeKomandenFile)

        ' The result is taken before ProveriPrikaziGreska runs, and that method only reads and
        ' shows the file.
        Dim bBezGreska As Boolean = Not File.Exists(FiskDriv.PathTempKomandi + ImeFileZaGreska)
        ProveriPrikaziGreska()

        Return bBezGreska
    End Function

    ''' <summary>
    ''' Always False; the till number is not used.
    ''' </summary>
    Public Shared Function PotvorenObidPoslednaFiskalnaSmetka(ByVal wBrKasa As Integer) As Boolean
        Return False
    End Function

    Public Shared Function PrepecatiSmetka() As Boolean
        Dim wImeFileKomanda As String = "ib_CopyBill.inp"
        IzvrsiKomanda(wImeFileKomanda)
        Return True
    End Function

    ''' <summary>
    ''' Runs a receipt or deposit file the caller has already written. The returned success depends
    ''' only on the error file, so it can be True even when no fiscal number was found and
    ''' wVratiBrojFisc stays 0.
    ''' </summary>
    Private Shared Function IzvrsiPecatenjeSmetka(ByVal wImeKomandenFile As String, ByRef wVratiBrojFisc As Integer, ByVal wPozSmetka As Boolean) As Boolean


        BrisiFileZaGreska()


        Dim wDatVre As String = ""

        Dim bTrebaPotvrda As Boolean = False
        FiskMon(wDatVre, wImeKomandenFile)

        Dim bBezGreska As Boolean = Not File.Exists(FiskDriv.PathTempKomandi + ImeFileZaGreska)
        ProveriPrikaziGreska()

        ' wPozSmetka chooses whether the receipt number or the refund number is looked up in the
        ' printed copy.
        ProveriPrikaziLastRcpt(wImeKomandenFile, wVratiBrojFisc, wPozSmetka)

        Return bBezGreska
    End Function

    ''' <summary>
    ''' Any failure to delete, such as a locked file, is swallowed, and the result is always True.
    ''' </summary>
    Public Shared Function BrisiFileZaGreska() As Boolean
        Dim wImeKomandenFile As String = FiskDriv.PathTempKomandi + ImeFileZaGreska
        Try
            File.Delete(wImeKomandenFile)
        Catch ex As Exception

        End Try

        Return True

    End Function

    ''' <summary>
    ''' Shows the error text in an IzborSlobPor dialog and waits for it to close; the file is left
    ''' in place, so it is cleared by the next BrisiFileZaGreska call.
    ''' </summary>
    Public Shared Function ProveriPrikaziGreska() As Boolean
        Dim wImeKomandenFile As String = FiskDriv.PathTempKomandi + ImeFileZaGreska

        If File.Exists(wImeKomandenFile) Then
            Dim IzvrsiPrg As IzborSlobPor
            Dim wZemiTekst As String = CitajCelFile(wImeKomandenFile)
            IzvrsiPrg = New IzborSlobPor(wZemiTekst, False)

            IzvrsiPrg.ShowDialog()
        End If

        Return True
    End Function


    Private Shared Function ProveriPrikaziLastRcpt(ByVal wImeKomandenFile As String, ByRef wLastRcpt As Integer, ByVal wPozSmetka As Boolean) As Boolean

        Dim wImeKomandenFileZaLastRcpt As String
        ' Maps "...\ib_X_t.inp" to "...\Printed\ib_X_t.in$". Replace acts on every occurrence, so
        ' this depends on "\ib_" and ".inp" appearing only in the file name part.
        wImeKomandenFileZaLastRcpt = wImeKomandenFile.Replace("\ib_", "\" + SufixPathPrinted + "ib_").Replace(".inp", ".in$")

        ' Reset first so that a missing file, a missing marker or an error all leave 0 in the
        ' caller's variable.
        wLastRcpt = 0

        Try
            If File.Exists(wImeKomandenFileZaLastRcpt) Then
                Dim wSodrzina As String = CitajCelFile(wImeKomandenFileZaLastRcpt)

                Dim wPodString As String = ""
                Dim wPrvIndex As Integer
                Dim wFiskBroj As String
                Dim wIndexKraj As Integer

' Retry point: when a marker is followed directly by the end of the line, the search starts again
' in the text after it and ends at KRAJ once no marker is left.
REAGAIN:
                If wPozSmetka Then
                    wPodString = ",OK;LASTRECEIPTNUMBER;"

                Else
                    wPodString = ",OK;LASTREFUNDNUMBER;"

                End If



                ' The content is upper-cased for the search, so the marker matches in any letter
                ' case.
                wPrvIndex = wSodrzina.ToUpper.IndexOf(wPodString)
                If wPrvIndex < 0 Then
                    GoTo KRAJ
                End If

                ' For "...,OK;LASTRECEIPTNUMBER;123" followed by CR LF, the text after the marker
                ' is cut at the CR and yields "123".
                wFiskBroj = wSodrzina.Substring(wPrvIndex + wPodString.Length)

                wIndexKraj = wFiskBroj.IndexOf(ChrW(13))
                If wIndexKraj >= 0 Then wFiskBroj = wFiskBroj.Substring(0, wIndexKraj)

                ' Drops everything up to the end of this marker, so the next IndexOf finds a later
                ' occurrence and the loop cannot find the same one twice.
                If wFiskBroj = "" Then
                    wSodrzina = wSodrzina.Substring(wPrvIndex + wPodString.Length)

                    GoTo REAGAIN
                End If

                wLastRcpt = Konv.ObjVoInt(wFiskBroj)

                ' For refunds a positive number is raised by one, so a read value of 45 is
                ' returned as 46; 0 stays 0.
                If wPozSmetka = False Then
                    If wLastRcpt > 0 Then
                        wLastRcpt = wLastRcpt + 1
                    End If
                End If

                Return True

            End If

        Catch ex As Exception
            ' After showing the message, control falls through to KRAJ and the method returns
            ' False.
            MsgBox(ex.Message)

        End Try



KRAJ:
        Return False

    End Function

    ''' <summary>
    ''' Behaves the same as ProveriPrikaziGreska, showing the error file if one exists.
    ''' </summary>
    Public Shared Function ProveriPrikazi() As Boolean
        Dim wImeKomandenFile As String = FiskDriv.PathTempKomandi + ImeFileZaGreska

        If File.Exists(wImeKomandenFile) Then
            Dim IzvrsiPrg As IzborSlobPor
            Dim wZemiTekst As String = CitajCelFile(wImeKomandenFile)
            IzvrsiPrg = New IzborSlobPor(wZemiTekst, False)

            IzvrsiPrg.ShowDialog()
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns the trimmed error text, or "" when there is no file. CitajCelFile already catches
    ''' read errors, shows them and returns "", so the Catch here is a second layer.
    ''' </summary>
    Public Shared Function DajGreskaAkoJaIma() As String
        Dim wImeKomandenFile As String = FiskDriv.PathTempKomandi + ImeFileZaGreska
        Dim wVratiGreska As String

        If File.Exists(wImeKomandenFile) Then
            Try
                wVratiGreska = Konv.ObjVoStr(CitajCelFile(wImeKomandenFile)).Trim

            Catch ex As Exception
                wVratiGreska = ""

            End Try

        Else
            Return ""

        End If

        Return wVratiGreska

    End Function

    ''' <summary>
    ''' Same pattern as DajGreskaAkoJaIma, applied to the log file.
    ''' </summary>
    Public Shared Function DajPorakaOdLogAkoIma() As String
        Dim wImeKomandenFile As String = FiskDriv.PathTempKomandi + ImeFileZaLogOvaaKomanda
        Dim wVratiPoraka As String

        If File.Exists(wImeKomandenFile) Then
            Try
                wVratiPoraka = Konv.ObjVoStr(CitajCelFile(wImeKomandenFile)).Trim

            Catch ex As Exception
                wVratiPoraka = ""

            End Try

        Else
            Return ""

        End If

        Return wVratiPoraka
    End Function

    ''' <summary>
    ''' Prints one stored document as a fiscal receipt. It refuses documents already marked as
    ''' printed, takes the sign from the document type and loads the customer. It then builds
    ''' header, item, discount and payment lines into wFormPec, writes them to a file, runs it, and
    ''' marks the document printed only on success. The receipt number comes back through
    ''' wVratiBrojFisc.
    ''' </summary>
    Public Shared Function PecatiEdenDok(ByVal StornoPoSmetka As Integer, ByVal OrgEd As Integer, ByVal SifDok As Integer, ByVal BrDok As Integer, ByVal acStavr() As Stavr, ByRef wVratiBrojFisc As Integer) As Boolean
        Dim bRez As Boolean = True

        Dim ai As Integer
        Dim aj As Integer
        Dim wStavka As Greski
        Dim wGreskaKup As Greski
        Dim wCena As Decimal
        Dim wCenaShow As Decimal
        Dim MapArt As Hashtable
        Dim wTipDok As BazaTipDok
        Dim wFormPec As String
        Dim Zbir_Popust As Decimal
        Dim Zbir_Bez_Popust As Decimal
        Dim bStorno As Boolean
        Dim wZnak As Integer
        Dim wBrKup As String
        Dim wImeKup As String
        Dim wAdresa As String
        Dim wGrad As String
        Dim wIBK As String

        Dim wImeKomandenFile As String
        Dim wProvIspecatena As Integer = 0
        Dim wDanDokCena As String

        Dim BazaKomint As BazaKomint
        Dim wZbirPopustEva As Decimal
        Dim wZbirVkupnoEva As Decimal

        Dim wToc200 As Decimal = 0

        ' A failed check returns False at once; a positive count means the document was already
        ' sent to the printer, so it is not printed again.
        If UnvFiscBaza.ProveriIspecatenoNaFisc(OrgEd.ToString, SifDok.ToString, BrDok.ToString, wProvIspecatena) = False Then Return False
        If wProvIspecatena > 0 Then
            MsgBox(resTek.GetStrRob("ne-moze-prepec-fisk"))
            Return False
        End If

        ' bStorno is True for ordinary sales and becomes False for "-" document types; it is later
        ' passed as wPozSmetka to pick the receipt or refund marker.
        bStorno = True

        wZnak = 1
        wTipDok = New BazaTipDok
        With wTipDok
            ' If the document type cannot be loaded, the document is treated as a sale with sign
            ' +1.
            If .Podigni(SifDok.ToString, PodigniOpcii.Postoecki, wStavka) Then
                If wTipDok.Plus_Minus = "-" Then
                    bStorno = False
                    wZnak = -1
                End If
            End If
        End With

        Dim wBazaDokr As New BazaDokr

        wBrKup = ""
        wImeKup = ""
        wAdresa = ""
        wGrad = ""
        wIBK = ""
        wDanDokCena = ""

        ' The three keys identify the document header; the customer code, the price-mode flag and
        ' Toc200 are then read from the same object.
        With wBazaDokr
            .Sifra_oe = OrgEd.ToString
            .Sifra_dok = SifDok.ToString
            .Broj_dok = BrDok.ToString


            wBrKup = Konv.ObjVoStr(.Sifra_Kup)
            wDanDokCena = .DanDokCena

            wToc200 = .Toc200

        End With

        ' The customer is looked up only when a code exists; if the lookup fails, the name,
        ' address, city and tax id stay empty.
        If wBrKup <> "" Then
            BazaKomint = New BazaKomint
            With BazaKomint
                If .Podigni(wBrKup, PodigniOpcii.Postoecki, wGreskaKup) Then
                    wImeKup = .ImeKup
                    wAdresa = .Adresa
                    wGrad = .SMesto
                    wIBK = .MatBr

                End If
            End With
        End If

        aj = UBound(acStavr)

        ' Quantities are made positive on the caller's array, so a return prints with positive
        ' lines and the refund comes from wZnak and the document type.
        For ai = 0 To aj
            acStavr(ai).STKolic = Math.Abs(acStavr(ai).STKolic)

        Next

        Dim wZbirnoInfo As String = ""
        Dim wZbirnoFooter As String = ""
        Dim wFiskDoluMask As String = ""

        ' Summary mode uses "Po fakturi" when no description is set, and reads the footer mask
        ' only when there is footer text. Lines are collapsed per tax rate only when
        ' FiskDriv.FiscSumOnly is set, and a configured FiscFooter replaces the footer text.
        If (TekParam.ZemiStr("fisc_zbirnopotar") = "D") Then
            wZbirnoInfo = TekParam.ZemiStr("fisc_zbirno_opis").Trim
            If wZbirnoInfo = "" Then wZbirnoInfo = "Po fakturi"

            wZbirnoFooter = TekParam.ZemiStr("fisc_dolu_opis").Trim
            If wZbirnoFooter <> "" Then
                wFiskDoluMask = TekParam.ZemiStr("fisc_dolu_mask").Trim
            End If

            If FiskDriv.FiscSumOnly Then
                PodgZbirnoPoTar(acStavr, wZbirnoInfo, wToc200, wDanDokCena)
            End If

            If FiskDriv.FiscFooter <> "" Then wZbirnoFooter = FiskDriv.FiscFooter

        End If

        Dim bPecatam As Boolean = False

        bRez = True
        Zbir_Popust = 0
        Zbir_Bez_Popust = 0
        wFormPec = ""

        MapArt = New Hashtable

        wZbirPopustEva = 0
        wZbirVkupnoEva = 0

        For ai = 0 To UBound(acStavr)

            wCena = acStavr(ai).STDokCena

            ' With "N" the stored price is grossed up by the line's tax rate, so 100 at 18 becomes
            ' 118.00.
            If wDanDokCena = "N" Then
                wCena = Math.Round(wCena * (1 + (acStavr(ai).STPOsnPren / 100)), 2)

            End If

            ' In NoDiscount mode the line discount is folded into the shown price (118 with STUces
            ' 10 gives 106.20); other modes show the undiscounted price and apply the discount
            ' later.
            If FiskDriv.DiscountShow = FiskDriv.TipDiscountShow.NoDiscount Then
                wCenaShow = Math.Round(wCena * (1 - (acStavr(ai).STUces / 100)), 2)
            Else
                wCenaShow = Math.Round(wCena, 2)
            End If

            ' Lines with zero quantity or a shown price of zero or less are skipped entirely and
            ' add nothing to any total.
            If (acStavr(ai).STKolic <> 0 AndAlso wCenaShow > 0) Then

                ' The header (PocniFiscSmetka) is written once, just before the first printable
                ' line.
                If bPecatam = False Then
                    If bRez = True Then
                        bPecatam = True

                        PocniFiscSmetka(wFormPec, StornoPoSmetka, wZnak, wBrKup, wImeKup, wAdresa, wGrad, wIBK, wZbirnoFooter, wFiskDoluMask, OrgEd, SifDok, BrDok)

                    End If
                End If

                Zbir_Bez_Popust = Zbir_Bez_Popust + Math.Round(acStavr(ai).STKolic * wCenaShow, 2)
                ' Adds the tax contained in a gross amount: 118 at STPOsn 18 adds 118 / 1.18 *
                ' 0.18 = 18.
                Zbir_Popust = Zbir_Popust + ((acStavr(ai).STKolic * wCenaShow / (1 + (acStavr(ai).STPOsn / 100))) * (acStavr(ai).STPOsn / 100))

                aj = ai
                ' A plain item line is used when discounts are not shown per line, when the line
                ' has no discount, or in TotalLine mode; otherwise the item line carries its own
                ' discount percent.
                If FiskDriv.DiscountShow = FiskDriv.TipDiscountShow.NoDiscount OrElse acStavr(aj).STUces = 0 OrElse FiskDriv.DiscountShow = FiskDriv.TipDiscountShow.TotalLine Then
                    bRez = PecatiEdenRedFiscSmetka(wFormPec, MapArt, acStavr(aj).STSifra_Art, acStavr(aj).STImeArt, acStavr(aj).STKolic, wCenaShow, acStavr(aj).STPOsn)

                    ' Adds the gap between the discounted amount and the printed amount. In
                    ' TotalLine mode, 2 x 50 at 10% prints 100 against 90, adding -10; in
                    ' NoDiscount mode only rounding differences remain.
                    wZbirPopustEva = wZbirPopustEva + ((acStavr(aj).STKolic * wCena) * (1 - (acStavr(aj).STUces / 100)) - Math.Round(acStavr(aj).STKolic * wCenaShow, 2))
                    wZbirVkupnoEva = wZbirVkupnoEva + Math.Round(acStavr(aj).STKolic * wCenaShow, 2)

                Else
                    bRez = PecatiEdenRedFiscSmetka_Popust(wFormPec, MapArt, acStavr(aj).STSifra_Art, acStavr(aj).STImeArt, acStavr(aj).STKolic, wCenaShow, acStavr(aj).STPOsn, acStavr(aj).STUces)

                    ' Here the printer applies the line discount, so only the gap between the
                    ' unrounded and rounded discounted amount is added.
                    wZbirPopustEva = wZbirPopustEva + ((acStavr(aj).STKolic * wCena) * (1 - (acStavr(aj).STUces / 100)) - Math.Round((acStavr(aj).STKolic * wCenaShow) * (1 - (acStavr(aj).STUces / 100)), 2))
                    wZbirVkupnoEva = wZbirVkupnoEva + Math.Round((acStavr(aj).STKolic * wCenaShow) * (1 - (acStavr(aj).STUces / 100)), 2)

                End If

                ' Stops at the first line that could not get a unique PLU for its price, and the
                ' rest of the receipt is not built.
                If bRez = False Then Exit For

            End If
        Next


        Dim wProcPopust As Decimal

        ' The gap becomes a whole-receipt percent: -10 against 100 printed gives -10, which is
        ' sent as a 10.00 decrease. It is applied only when it is nonzero, within 99.99, and
        ' either the discount mode is neither EachLine nor NoDiscount or AdjustTotalWithDiscount
        ' is set.
        If bRez AndAlso wZbirVkupnoEva > 0 AndAlso wZbirPopustEva <> 0 Then

            wProcPopust = (wZbirPopustEva * 100) / wZbirVkupnoEva

            If Math.Abs(wProcPopust) <= 99.99 AndAlso wProcPopust <> 0 Then

                If (FiskDriv.DiscountShow <> FiskDriv.TipDiscountShow.EachLine AndAlso FiskDriv.DiscountShow <> FiskDriv.TipDiscountShow.NoDiscount) OrElse FiskDriv.AdjustTotalWithDiscount Then

                    If wProcPopust > 0 Then
                        PopustVoProcentiCelaSmetka(wFormPec, wProcPopust, False)
                    Else
                        PopustVoProcentiCelaSmetka(wFormPec, -wProcPopust, True)
                    End If

                End If
            End If
        End If


        ' The payment line is added only when a header was started and every item line succeeded.
        If bPecatam Then
            If bRez = True Then
                PlakanjeGenerickoFiscSmetka(wFormPec, wZnak)
            End If
        End If


        If bRez Then
            ' ZapisiSmetkaVoFile fills wImeKomandenFile, and that name is the one sent to the
            ' printer run.
            bRez = ZapisiSmetkaVoFile(wFormPec, OrgEd, SifDok, BrDok, wImeKomandenFile)
            If bRez Then bRez = IzvrsiPecatenjeSmetka(wImeKomandenFile, wVratiBrojFisc, bStorno)
        End If

        ' Marking depends only on the absence of an error file, so a receipt whose number was not
        ' found is still marked as printed.
        If bRez Then
            UnvFiscBaza.MarkirajIspecatenoNaFisc(OrgEd.ToString, SifDok.ToString, BrDok.ToString)
        End If

        Return bRez

    End Function


    ''' <summary>
    ''' Collapses the lines in place to one per distinct STPOsnPren, each reusing the next free slot
    ''' from the front. Its price is the sum of qty * price * (1 - discount), rounded per line, with
    ''' quantity 1, discount 0, code "90" followed by the rate times 100, and name wOpisIme. Writing
    ''' at or before the read index never overwrites a line that has not been read yet.
    ''' </summary>
    Public Shared Function PodgZbirnoPoTar(ByRef acStavr() As Stavr, ByVal wOpisIme As String, ByVal wToc200 As Decimal, ByRef wDanDokCena As String) As Boolean
        Dim ai As Integer
        Dim aj As Integer

        Dim wPostoiRedovi As Integer = -1
        Dim ak As Integer
        Dim al As Integer
        Dim wDDV As Decimal
        Dim bPostoi As Boolean

        Dim aw As Integer
        aw = UBound(acStavr)


        For ai = 0 To aw
            wDDV = acStavr(ai).STPOsnPren

            bPostoi = False
            For ak = 0 To wPostoiRedovi
                If acStavr(ak).STPOsnPren = wDDV Then
                    bPostoi = True
                    aj = ak
                    ' Adds this line's discounted amount to the summary row already made for the
                    ' same rate.
                    acStavr(aj).STDokCena = acStavr(aj).STDokCena + Math.Round((acStavr(ai).STKolic * acStavr(ai).STDokCena) * (1 - (acStavr(ai).STUces / 100)), 2)

                    Exit For

                End If
            Next ak

            If bPostoi = False Then
                wPostoiRedovi = wPostoiRedovi + 1
                al = wPostoiRedovi


                ' The right side is evaluated before the assignment, so this is correct even when
                ' al equals ai and the row overwrites its own source.
                acStavr(al).STDokCena = Math.Round((acStavr(ai).STKolic * acStavr(ai).STDokCena) * (1 - (acStavr(ai).STUces / 100)), 2)
                acStavr(al).STPOsn = acStavr(ai).STPOsn
                acStavr(al).STPOsnPren = wDDV
                acStavr(al).STUces = 0
                acStavr(al).STKolic = 1
                acStavr(al).STSifra_Art = "90" + (acStavr(al).STPOsnPren * 100).ToString
                acStavr(al).STImeArt = wOpisIme

            End If

        Next ai

        ' Trims the array to the summary rows; the caller sees the shorter array because acStavr
        ' is ByRef.
        ReDim Preserve acStavr(wPostoiRedovi)

        ' With a single tax rate and a positive Toc200, that total replaces the summed price and
        ' the price mode is set to "D", so PecatiEdenDok does not add tax a second time.
        If wPostoiRedovi = 0 AndAlso wToc200 > 0 Then
            acStavr(0).STDokCena = wToc200
            acStavr(0).STKolic = 1
            wDanDokCena = "D"
        End If

    End Function

    ''' <summary>
    ''' Appends a C line where flag "1" is a decrease and "0" an increase; 10 as a decrease gives
    ''' "C,1,______,_,__;1;10.00;".
    ''' </summary>
    Private Shared Sub PopustVoProcentiCelaSmetka(ByRef wFormPec As String, ByVal wProcPopust As Decimal, ByVal wDaliNamaluvanje As Boolean)
        If wProcPopust = 0 Then Exit Sub
        Dim wProcPopustStr As String = Format(wProcPopust, "###0.00")
        Dim wDaliNamaluv As String = "1"
        If wDaliNamaluvanje = False Then wDaliNamaluv = "0"

        wFormPec = wFormPec + "C," + LogickiBroj() + ServisnoPole() + wDaliNamaluv + ";" + wProcPopustStr + ";" + MyCrLf
    End Sub

    ''' <summary>
    ''' Names the file "ib_" + the document number from OeDokBroj_Under + "_" + timestamp. Old
    ''' ib_*.inp files are deleted before the new file is written, so the new one survives; on an
    ''' exception the message is shown and False is returned.
    ''' </summary>
    Private Shared Function ZapisiSmetkaVoFile(ByVal wFormPec As String, ByVal OrgEd As Integer, ByVal SifDok As Integer, ByVal BrDok As Integer, ByRef wImeKomandenFile As String) As Boolean
        Dim bRet As Boolean = False

        Try

            Dim wOznaka As String

            wOznaka = "ib_" + UnvFormat.OeDokBroj_Under(OrgEd.ToString, SifDok.ToString, BrDok.ToString) + "_" + DatVre.DatVreStringZaImeFile
            wImeKomandenFile = FiskDriv.PathTempKomandi + wOznaka + ".inp"
            If TekParam.BrisiInp = "D" Then BrisiINP_Files()
            bRet = ZapisiCelFile(wImeKomandenFile, wFormPec)
        Catch ex As Exception
            MsgBox(ex.Message)

        End Try

        Return bRet

    End Function


    ''' <summary>
    ''' Appends the T payment line, which ends without a trailing semicolon. For returns it first
    ''' asks for the last refund number (G line) unless UseG is "N", and the payment method comes
    ''' from configuration or defaults to "0" for returns and "3" for sales.
    ''' </summary>
    Private Shared Sub PlakanjeGenerickoFiscSmetka(ByRef wFormPec As String, ByVal wZnak As Integer)
        Dim wKoeFactPriliv As String

        If wZnak < 0 Then
            If FiskDriv.UseG <> "N" Then
                PobarajBrojStorno(wFormPec)
            End If

            If FiskDriv.PaymentMethodReturn <> "" Then
                wKoeFactPriliv = FiskDriv.PaymentMethodReturn
            Else
                wKoeFactPriliv = "0"
            End If
        Else
            If FiskDriv.PaymentMethodSale <> "" Then
                wKoeFactPriliv = FiskDriv.PaymentMethodSale
            Else
                wKoeFactPriliv = "3"

            End If
        End If

        wFormPec = wFormPec + "T," + LogickiBroj() + ServisnoPole() + wKoeFactPriliv + MyCrLf

    End Sub

    Private Shared Sub PocniFiscSmetka(ByRef wFormPec As String, ByVal StornoPoSmetka As Integer, ByVal wZnak As Integer, ByVal wSifKup As String, ByVal wImeKup As String, ByVal wAdresa As String, ByVal wGrad As String, ByVal wIBK As String, ByVal wOpisDolu As String, ByVal wFiskDoluMask As String, ByVal OrgEd As Integer, ByVal SifDok As Integer, ByVal BrDok As Integer)


        ' Without a positive customer code and a storno reference, neither the footer nor the K
        ' header is written.
        If Konv.ObjVoInt(wSifKup) <= 0 AndAlso StornoPoSmetka < 1 Then Exit Sub
        Dim wPoraka As String

        Dim wPoraka2 As String
        Dim wDDV_Stan As String = ""
        Dim wBrClenPrazno As String = ""
        Dim wBrRegistracion As String
        Dim wTekstUslovIsp As String


        wBrRegistracion = ""
        If StornoPoSmetka > 0 Then wBrRegistracion = StornoPoSmetka.ToString("0")


        wPoraka2 = ""
        wBrClenPrazno = ""
        wTekstUslovIsp = ""

        ' FiscFooter takes priority: "***" adds no Q line, "---" adds an empty one, and any other
        ' text is printed as is. Without it, wOpisDolu is printed followed by the document number.
        If FiskDriv.FiscFooter <> "" Then
            If FiskDriv.FiscFooter = "***" Then

            ElseIf FiskDriv.FiscFooter = "---" Then
                wFormPec = wFormPec + "Q," + LogickiBroj() + ServisnoPole() + "1" + ";" + MyCrLf
            Else
                wFormPec = wFormPec + "Q," + LogickiBroj() + ServisnoPole() + "1" + ";" + FiskDriv.FiscFooter + MyCrLf

            End If

        ElseIf wOpisDolu <> "" Then
            wTekstUslovIsp = UnvFormat.OeDokBroj(OrgEd.ToString, SifDok.ToString, BrDok.ToString)

            ' Mask "D" replaces dashes and slashes in the document number with spaces.
            If wFiskDoluMask = "D" Then
                wTekstUslovIsp = wTekstUslovIsp.Replace("-", " ").Replace("/", " ")
            End If

            If wOpisDolu = "---" Then
                wFormPec = wFormPec + "Q," + LogickiBroj() + ServisnoPole() + "1" + ";" + MyCrLf
            Else
                wFormPec = wFormPec + "Q," + LogickiBroj() + ServisnoPole() + "1" + ";" + wOpisDolu + " " + wTekstUslovIsp + MyCrLf
            End If
        End If

        ' The K line carries the storno reference, the tax id, and the name, address and city,
        ' each passed through UnvStr.DesnoPopolni with width 21 and then trimmed.
        wFormPec = wFormPec + "K," + LogickiBroj() + ServisnoPole() + wBrRegistracion + ";" + wPoraka2 + ";" + wDDV_Stan + ";" + wIBK + ";" + _
                UnvStr.DesnoPopolni(wImeKup, 21, " "c).Trim + ";" + wBrClenPrazno + ";" + _
                UnvStr.DesnoPopolni(wAdresa, 21, " "c).Trim + ";" + UnvStr.DesnoPopolni(wGrad, 21, " "c).Trim + ";" + MyCrLf

    End Sub

    ''' <summary>
    ''' Appends an S line with name, price (2 decimals), quantity (3 decimals), 1, 1, tax group (2,
    ''' or 4 at rate 0), 0 and the PLU code. MapArt remembers the first price per code; a later line
    ''' with the same code but a different price needs an alternative code from Najdi_Alt_PLU_Ime,
    ''' or the receipt is aborted.
    ''' </summary>
    Private Shared Function PecatiEdenRedFiscSmetka(ByRef wFormPec As String, ByVal MapArt As Hashtable, ByVal wSifArt As String, ByVal wImeArt As String, ByVal wKolic As Decimal, ByVal wCena As Decimal, ByVal wProcDDV As Decimal) As Boolean

        Dim wPLU As String = ""
        Dim wSep As String
        Dim wKolicStr As String
        Dim wCenaStr As String
        Dim wDepartment As String
        Dim wTIP_DDD As String

        wKolicStr = Format(wKolic, "######0.000")
        wCenaStr = Format(wCena, "######0.00")

        Dim wStpPred As String = "1"
        Dim wSetPred As String = "1"
        Dim wTIP_DDDNeto As String = "2"
        If wProcDDV = 0 Then wTIP_DDDNeto = "4"


        Dim wSifArtE As String = wSifArt
        Dim wImeArtE As String = wImeArt
        Dim bRet As Boolean

        ' Code and name pass through the PLU lookup before the map check, so MapArt is keyed by
        ' whatever this lookup leaves in wSifArtE.
        ArkaFisk.Najdi_PLU_Ime(wSifArtE, wImeArtE)
        Dim wZapisMapArt As Object = MapArt(wSifArtE)
        If wZapisMapArt Is Nothing Then
            MapArt(wSifArtE) = wCenaStr
        Else
            Dim wCenaStrAlt As String = CStr(wZapisMapArt)
            If wCenaStrAlt <> wCenaStr Then

                bRet = ArkaFisk.Najdi_Alt_PLU_Ime(MapArt, wSifArtE, wImeArtE, wCenaStr)
                If bRet = False Then
                    MsgBox("Nema unikatna cena")
                    Return False
                End If
            End If
        End If

        wSep = ";"

        wFormPec = wFormPec + "S," + LogickiBroj() + ServisnoPole() + wImeArtE + wSep + wCenaStr + wSep + wKolicStr + wSep + wStpPred + wSep + wSetPred + wSep + wTIP_DDDNeto + wSep + "0" + wSep + wSifArtE + wSep
        wFormPec = wFormPec + MyCrLf

        Return True

    End Function

    ''' <summary>
    ''' Same as PecatiEdenRedFiscSmetka, with the line discount percent appended as one more field.
    ''' </summary>
    Private Shared Function PecatiEdenRedFiscSmetka_Popust(ByRef wFormPec As String, ByVal MapArt As Hashtable, ByVal wSifArt As String, ByVal wImeArt As String, ByVal wKolic As Decimal, ByVal wCena As Decimal, ByVal wProcDDV As Decimal, ByVal wProcPopust As Decimal) As Boolean
        'S,TITKA PISTOL,2300,1,1,2,0;
        'Q,1,_____,_,__;3;
        'S,BOZ PIT,100,1,1,4,0;
        'Q,1,_____,_,__;3;
        'T,1,_____,_,__;0;

        Dim wPLU As String = ""
        Dim wSepPoraka As String
        Dim wKolicStr As String
        Dim wCenaStr As String
        Dim wTIP_DDD As String
        Dim wProcPopustStr As String

        wKolicStr = Format(wKolic, "######0.000")
        wCenaStr = Format(wCena, "######0.00")
        wProcPopustStr = Format(wProcPopust, "###0.00")

        Dim wStpPred As String = "1"
        Dim wSetPred As String = "1"
        Dim wTIP_DDDNeto As String = "2"
        If wProcDDV = 0 Then wTIP_DDDNeto = "4"

        Dim wSifArtE As String = wSifArt
        Dim wImeArtE As String = wImeArt
        Dim bRet As Boolean


        ArkaFisk.Najdi_PLU_Ime(wSifArtE, wImeArtE)
        Dim wZapisMapArt As Object = MapArt(wSifArtE)
        If wZapisMapArt Is Nothing Then
            MapArt(wSifArtE) = wCenaStr
        Else
            Dim wCenaStrAlt As String = CStr(wZapisMapArt)
            If wCenaStrAlt <> wCenaStr Then

                bRet = ArkaFisk.Najdi_Alt_PLU_Ime(MapArt, wSifArtE, wImeArtE, wCenaStr)
                If bRet = False Then
                    MsgBox("Nema unikatna cena")
                    Return False
                End If
            End If
        End If

        wSepPoraka = ";"

        wFormPec = wFormPec + "S," + LogickiBroj() + ServisnoPole() + wImeArtE + wSepPoraka + wCenaStr + wSepPoraka + wKolicStr + wSepPoraka + wStpPred + wSepPoraka + wSetPred + wSepPoraka + wTIP_DDDNeto + wSepPoraka + "0" + wSepPoraka + wSifArtE + wSepPoraka + wProcPopustStr + wSepPoraka
        wFormPec = wFormPec + MyCrLf

        Return True

    End Function

    ''' <summary>
    ''' Fixed service field placed after the logical number on every command line.
    ''' </summary>
    Private Shared Function ServisnoPole() As String
        Dim wPoraka3 As Char = "_"c

        Return "______,_,__;"
    End Function

    Private Shared Function LogickiBroj() As String
        Return "1,"
    End Function

    ''' <summary>
    ''' Deletes every ib_*.inp in the temp folder; the first exception shows a message, stops the
    ''' loop and makes the result False.
    ''' </summary>
    Private Shared Function BrisiINP_Files() As Boolean

        Try
            Dim wImeFile As String

            For Each wImeFile In Directory.GetFiles(FiskDriv.PathTempKomandi, "ib_*.inp")
                File.Delete(wImeFile)

            Next

            Return True

        Catch ex As Exception
            MsgBox(ex.Message)

        End Try

        Return False


    End Function

    Public Shared Function PecCashIn(ByVal CashIn As Boolean, ByVal wSuma As Decimal, ByVal OrgEd As Integer) As Boolean
        Dim wFormStr As String = ""
        Dim wSepPoraka As String = ";"

        If CashIn = False Then wSuma = -wSuma
        Dim wNaracanoStr As String = Format(wSuma, "#########0.00")

        Dim wImeFileKomanda As String
        Dim wTipEjournal As String
        If CashIn Then
            wTipEjournal = "0"
        Else
            wTipEjournal = "1"
        End If

        Dim bRet As Boolean
        Dim wVratiBrojFisc As Integer

        wFormStr = wFormStr + "I," + LogickiBroj() + ServisnoPole() + wTipEjournal + wSepPoraka + wNaracanoStr + wSepPoraka + wSepPoraka + wSepPoraka + wSepPoraka + MyCrLf

        bRet = ZapisiDepozitVoFile(wFormStr, OrgEd, wImeFileKomanda)
        If bRet Then
            wVratiBrojFisc = 0
            bRet = IzvrsiPecatenjeSmetka(wImeFileKomanda, wVratiBrojFisc, True)
        End If

        ' Returns False when the file could not be written or the printer reported an error.
        Return bRet

    End Function

    Private Shared Function ZapisiDepozitVoFile(ByVal wFormPec As String, ByVal OrgEd As Integer, ByRef wImeKomandenFile As String) As Boolean
        Dim bRet As Boolean = False

        Try

            Dim wOznaka As String

            ' The file name is "ib_D_" + the org unit from Oe_Under + "_" + timestamp + ".inp".
            wOznaka = "ib_D_" + UnvFormat.Oe_Under(OrgEd.ToString) + "_" + DatVre.DatVreStringZaImeFile
            wImeKomandenFile = FiskDriv.PathTempKomandi + wOznaka + ".inp"
            If TekParam.BrisiInp = "D" Then BrisiINP_Files()
            bRet = ZapisiCelFile(wImeKomandenFile, wFormPec)
        Catch ex As Exception
            MsgBox(ex.Message)

        End Try

        Return bRet

    End Function

    Private Shared Sub FiskMon(ByVal wKomanda As String, ByVal wImeFile As String)
        ' Lets pending window messages run before the modal monitor opens; every caller shown
        ' passes "" as wKomanda.
        Application.DoEvents()
        Dim IzvrsiPrg As FiskDrivMon
        IzvrsiPrg = New FiskDrivMon(wKomanda, wImeFile)
        IzvrsiPrg.ShowDialog()
    End Sub

    ''' <summary>
    ''' Returns the whole file text, or shows the error and returns "" when it cannot be read.
    ''' </summary>
    Private Shared Function CitajCelFile(ByVal wImeFile As String) As String

        Dim StreamRead As StreamReader

        Try

            StreamRead = New StreamReader(wImeFile)

            Dim wSodrzina As String = StreamRead.ReadToEnd

            StreamRead.Close()

            Return wSodrzina

        Catch ex As Exception
            MsgBox(ex.Message)

        End Try

        Return ""

    End Function

    Private Shared Function Iscisti_Inp_Sufiks(ByVal wTekst As String) As String
        ' Removes every ".inp" in the text, not only a final one.
        Return wTekst.Replace(".inp", "")
    End Function


    Private Shared Function ZapisiCelFile(ByVal wImeFile As String, ByVal wZapisiText As String) As Boolean

        Dim StreamWrite As StreamWriter

        Try

            ' The False argument overwrites any existing file instead of appending to it.
            StreamWrite = New StreamWriter(wImeFile, False)

            StreamWrite.Write(wZapisiText)

            StreamWrite.Close()

            Return True

        Catch ex As Exception
            MsgBox(ex.Message)

        End Try

        Return False

    End Function

    ''' <summary>
    ''' Copy type 1 in the D line.
    ''' </summary>
    Public Shared Function KopijaSmetka(ByVal wBrojSmetka As Integer) As Boolean
        Return KopijaGeneralna(wBrojSmetka, 1, "KopijaRacun")
    End Function

    ''' <summary>
    ''' Copy type 2.
    ''' </summary>
    Public Shared Function KopijaStornoSmetka(ByVal wBrojStornoSmetka As Integer) As Boolean
        Return KopijaGeneralna(wBrojStornoSmetka, 2, "KopijaRekl")
    End Function

    ''' <summary>
    ''' Copy type 4.
    ''' </summary>
    Public Shared Function KopijaZRep(ByVal wBrojZRep As Integer) As Boolean
        Return KopijaGeneralna(wBrojZRep, 4, "KopijaZRep")
    End Function

    Private Shared Function KopijaGeneralna(ByVal wBrojReferenca As Integer, ByVal wTipKomanda As Integer, ByVal wOznaka As String) As Boolean

        Dim wFormStr As String = ""
        Dim wSepPoraka As String = ";"
        ' KopijaSmetka(57) gives "D,1,______,_,__;1;1;57;".
        wFormStr = wFormStr + "D," + LogickiBroj() + ServisnoPole() + "1" + wSepPoraka + wTipKomanda.ToString("0") + wSepPoraka + wBrojReferenca.ToString("0") + wSepPoraka
        wFormStr = wFormStr + MyCrLf
        Return IzvrsiPecatenjeString(wFormStr, wOznaka)


    End Function

    ''' <summary>
    ''' Returns True once the file is written and the dialog has run, even if the printer left an
    ''' error file; that error is only shown.
    ''' </summary>
    Private Shared Function IzvrsiPecatenjeString(ByVal wFormStr As String, ByVal wOznaka As String) As Boolean

        BrisiFileZaGreska()
        Dim wImeFileKomanda As String
        Dim wImeKomandenFile As String
        Dim wDatVre As String
        Dim bTrebaPotvrda As Boolean

        wImeFileKomanda = "ib_" + wOznaka + "_" + DatVre.DatVreStringZaImeFile + ".inp"
        wImeKomandenFile = FiskDriv.PathTempKomandi + wImeFileKomanda

        Try
            If ZapisiCelFile(wImeKomandenFile, wFormStr) = False Then Return False

            wDatVre = ""
            bTrebaPotvrda = False
            FiskMon(wDatVre, wImeKomandenFile)
            ProveriPrikaziGreska()

            Return True
        Catch ex As Exception
            MsgBox(ex.Message)

        End Try

        Return False

    End Function

    Private Shared Sub PobarajBrojStorno(ByRef wFormPec As String)
        ' Asks for the last refund number, which ProveriPrikaziLastRcpt later finds in the printed
        ' copy under the LASTREFUNDNUMBER marker.
        wFormPec = wFormPec + "G," + LogickiBroj() + ServisnoPole() + "LastRefundNumber" + MyCrLf

    End Sub

End Class
