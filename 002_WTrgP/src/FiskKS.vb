''' <summary>
''' Drives a fiscal cash register by writing semicolon-delimited command text into ".inp" files in a
''' temp folder, then running the external program at PathKomanda with the port, baud rate and file
''' path as arguments. Success of each run is judged only by whether the program left an error file
''' behind, so the old error file is deleted before each run. PecatiEdenDok builds a receipt as one
''' K line, one S line per item, an optional C percentage line and a T line, writes it to a
''' timestamped file, runs it and marks the document as printed. X and Z reports, bill copies and
''' PLU deletion instead copy prepared templates from PathSpremniTemplates before running. All
''' settings are shared fields, mostly filled by CitajKonf from an XML file.
''' </summary>
Public Class FiskKS

            '*** Konstanti ***
    
    Private Const MyCrLf = vbCrLF 'Chr(13) + Chr(10)

    '***

    Public Enum TipFiskPecatenje
        ''' <summary>
        ''' Set by CitajKonf: NeFisk when no FiscPrn value is configured, Kombinirano when
        ''' NonFiscPrn_Y_N is "Y", otherwise SamoFisk.
        ''' </summary>
        NeFisk = 0
        SamoFisk = 1
        Kombinirano = 2
    End Enum

    ''' <summary>
    ''' Chooses how item discounts reach the receipt in PecatiEdenDok. NoDiscount prints the already
    ''' discounted price, EachLine adds the percent to each discounted S line, and TotalLine prints
    ''' full prices and leaves the discount to one closing C line.
    ''' </summary>
    Public Enum TipDiscountShow
        NoDiscount = 0
        EachLine = 1
        TotalLine = 2
    End Enum

    ''' <summary>
    ''' CitajKonf picks FP60 when FiscPrn is "B"; in this class the model only changes which Z
    ''' report template ZReport copies.
    ''' </summary>
    Public Enum FiscPrinteriPoddrzani
        FP550 = 0
        FP60 = 1
    End Enum

    Public Shared TekTipFiscPrinter As FiscPrinteriPoddrzani
    ''' <summary>
    ''' File names are appended to this folder directly, so the value must end with a backslash.
    ''' </summary>
    Public Shared PathSpremniTemplates As String = "c:\ib\flink\"
    Public Shared FiskPecatenje As TipFiskPecatenje = TipFiskPecatenje.NeFisk

    '***

    Public Shared PathKomanda As String = "C:\Program Files\ENTERNET\PGM-KS\FLink.exe"

    ''' <summary>
    ''' Port text passed to the external program; when empty, OdrKomPort falls back to
    ''' TekParam.FiscComPort and then to "1".
    ''' </summary>
    Public Shared ComPec As String = ""
    Public Shared BrzinaPec As String = "115200"
    ''' <summary>
    ''' Cache for PathTempKomandiAdj: once filled, TekParam.FiscIbTempFolder is not read again, and
    ''' the value must end with a separator because names are appended directly.
    ''' </summary>
    Public Shared PathTempKomandiDef As String = ""

    ''' <summary>
    ''' Both names are resolved inside the temp command folder; the error file existing after a run
    ''' is the only failure signal the class reads.
    ''' </summary>
    Public Shared ImeFileZaGreska As String = "FLink.err"
    Public Shared ImeFileZaLogOvaaKomanda As String = "FLink.log"

    ''' <summary>
    ''' Set by CitajKonf; AdjustTotalWithDiscount lets the closing C line be added even in
    ''' NoDiscount and EachLine modes.
    ''' </summary>
    Public Shared DiscountShow As TipDiscountShow = TipDiscountShow.NoDiscount
    Public Shared AdjustTotalWithDiscount As Boolean = True


#Region " Public Javni Funkcii "


    ''' <summary>
    ''' Only an exact "X" gives an X report; any other value, including "x" or an empty string, runs
    ''' a Z report.
    ''' </summary>
    Public Shared Function XZReport(ByVal wXZ As String) As Boolean
        If wXZ = "X" Then
            Return XReport()
        Else
            Return ZReport()
        End If

    End Function

    Public Shared Function ZReport() As Boolean

        Dim wImeIbKomandaInput As String
        ' Picks the template for the configured printer model.
        If TekTipFiscPrinter = FiscPrinteriPoddrzani.FP60 Then
            wImeIbKomandaInput = "ib_ZRep_FP60.inp"
        Else
            wImeIbKomandaInput = "ib_ZRep.inp"
        End If

        ' Old ib_*.inp files are removed before the template is copied in, so the fresh copy is
        ' not deleted; receipt writers clear files only for "D".
        If TekParam.BrisiInp = "D" Or TekParam.BrisiInp = "Z" Then
            'prvo da izbrisi inp files
            BrisiINP_Files()
        End If

        ' When the printer reports an error, the PLU table and ArkaFisk are left as they were.
        If Not IzvrsiKomanda(wImeIbKomandaInput) Then Return False

        ' After a successful Z report the PLU table is emptied and ArkaFisk is cleared. The result
        ' then comes from BrisiArkaFisk alone.
        Delete_all_PLU()

        Return ArkaFisk.BrisiArkaFisk()
    End Function

    Public Shared Function XReport() As Boolean
        Dim wImeIbKomandaInput As String = "ib_XRep.inp"
        ' The caller gets True whatever the run's outcome; any error text has already been shown
        ' by ProveriPrikaziGreska.
        IzvrsiKomanda(wImeIbKomandaInput)
        Return True
    End Function

    Public Shared Function Delete_all_PLU() As Boolean
        Dim wImeIbKomandaInput As String = "ib_Delete_all_PLU.inp"
        IzvrsiKomanda(wImeIbKomandaInput)
        Return True
    End Function


    ''' <summary>
    ''' Copies the named template into the temp folder, overwriting an earlier copy, runs it and
    ''' returns False when an error file appears; a failed copy throws to the caller, since nothing
    ''' here catches it.
    ''' </summary>
    Private Shared Function IzvrsiKomanda(ByVal wImeFile As String) As Boolean

        ' ProveriPrikaziGreska treats any existing error file as a failure of this run, so a
        ' leftover one must be removed first.
        BrisiFileZaGreska()

        Dim wOk As Boolean
        Dim wPatekaSp = PathSpremniTemplates & wImeFile
        Dim wPatekaTemp = PathTempKomandiAdj() & wImeFile


        'File copy
        System.IO.File.Copy(wPatekaSp, wPatekaTemp, True)

        'Proces 
        Dim wProcCom As String
        ' Only the program path is quoted; the result looks like "C:\Program
        ' Files\ENTERNET\PGM-KS\FLink.exe" 1 115200 c:\temp\ib_XRep.inp.
        Dim wCudVo = """"
        wProcCom = wCudVo & PathKomanda & wCudVo & " " & OdrKomPort() & " " & BrzinaPec & " " & wPatekaTemp

        wOk = False

        FiskMon(wProcCom, wPatekaTemp)

        'ako ima greska da ni patneme poraka za toa
        Return ProveriPrikaziGreska()

    End Function

    ''' <summary>
    ''' Runs the ib_CopyBill.inp template through IzvrsiKomanda and returns True whatever the
    ''' outcome.
    ''' </summary>
    Public Shared Function PrepecatiSmetka() As Boolean

        Dim wImeIbKomandaInput As String = "ib_CopyBill.inp"
        IzvrsiKomanda(wImeIbKomandaInput)
        Return True

    End Function


    ''' <summary>
    ''' Same run as IzvrsiKomanda, but the argument is the full path of a command file already
    ''' written to disk, so no template is copied.
    ''' </summary>
    Private Shared Function IzvrsiPecatenjeSmetka(ByVal wImeKomandenFile As String) As Boolean

        BrisiFileZaGreska()

        Dim wOk As Boolean
        Dim wProcCom As String
        Dim wCudVo = """"

        wProcCom = wCudVo & PathKomanda & wCudVo & " " & OdrKomPort() & " " & BrzinaPec & " " & wImeKomandenFile

        wOk = False

        FiskMon(wProcCom, wImeKomandenFile)

        'ako ima greska da ni patneme poraka za toa
        Return ProveriPrikaziGreska()

    End Function

    ''' <summary>
    ''' File.Delete does not throw for a missing file, so the catch only swallows errors such as a
    ''' locked file or bad path; the result is always True.
    ''' </summary>
    Public Shared Function BrisiFileZaGreska() As Boolean

        Dim wPatekaTemp = PathTempKomandiAdj() & ImeFileZaGreska

        Try
            System.IO.File.Delete(wPatekaTemp)
        Catch ex As Exception
            'greska, ne lazi
        End Try
        Return True

    End Function

    ''' <summary>
    ''' The error text is shown in a modal IzborSlobPor dialog; the file is not deleted here and
    ''' stays until the next BrisiFileZaGreska.
    ''' </summary>
    Public Shared Function ProveriPrikaziGreska() As Boolean
        'treba da vrati false ako ima greska, true ako ne ima greska. 

        Dim wPatekaTemp = PathTempKomandiAdj() & ImeFileZaGreska
        If System.IO.File.Exists(wPatekaTemp) Then

            Dim wGreska As String = CitajCelFile(wPatekaTemp)

            'neka go iscita greska taka sto ke go prikана и пр.
            Dim wRe As New IzborSlobPor(wGreska, False)
            wRe.ShowDialog()

            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Returns the trimmed error text, or "" when there is no file; CitajCelFile already turns read
    ''' errors into a message box and an empty string.
    ''' </summary>
    Public Shared Function DajGreskaAkoJaIma() As String

        Dim wPatekaTemp = PathTempKomandiAdj() & ImeFileZaGreska
        Dim wGreska As String
        If System.IO.File.Exists(wPatekaTemp) Then
            Try
                wGreska = Konv.ObjVoStr(CitajCelFile(wPatekaTemp)).Trim

            Catch ex As Exception
                wGreska = ""
            End Try

        Else
            Return ""
        End If

        Return wGreska

    End Function

    ''' <summary>
    ''' Same pattern as DajGreskaAkoJaIma, applied to the log file; the log is neither deleted nor
    ''' cleared here.
    ''' </summary>
    Public Shared Function DajPorakaOdLogAkoIma() As String

        Dim wPatekaTemp = PathTempKomandiAdj() & ImeFileZaLogOvaaKomanda
        Dim wPorakaOdLog As String
        If System.IO.File.Exists(wPatekaTemp) Then
            Try
                wPorakaOdLog = Konv.ObjVoStr(CitajCelFile(wPatekaTemp)).Trim

            Catch ex As Exception
                wPorakaOdLog = ""
            End Try

        Else
            Return ""
        End If

        Return wPorakaOdLog

    End Function


    ''' <summary>
    ''' Refuses documents already marked as printed, optionally switches the document's customer,
    ''' builds the receipt text item by item, writes and runs it, and marks the document printed
    ''' only when every step succeeded.
    ''' </summary>
    Public Shared Function PecatiEdenDok(ByVal OrgEd As Integer, ByVal SifDok As Integer, ByVal BrDok As Integer, ByVal acStavr() As Stavr) As Boolean

        Dim wGreski As Greski
        Dim i As Integer
        Dim MapArt As Hashtable

        Dim cnt As Integer = 0
        ' A failed lookup stops printing; cnt above zero means the document was already printed
        ' fiscally and may not be printed again.
        If Not UnvFiscBaza.ProveriIspecatenoNaFisc(OrgEd.ToString, SifDok.ToString, BrDok.ToString, cnt) Then
            Return False
        End If
        If cnt > 0 Then
            MsgBox(resTek.GetStrRob("ne-moze-prepec-fisk"))
            Return False
        End If


        Dim BazaDok As BazaTipDok
        Dim wCena As Decimal
        Dim wImeKomandenFile As String
        Dim wRet As Boolean
        Dim wPatekaKomanden As String

        'Stavi kupec
        '-------------------------

        If Not TekParam.Sifra_Kup_Fisc.Trim = "" Then
            ' With a configured fiscal customer code and the user's confirmation, the customer
            ' change is allowed only when sp_Prov_Moze_Promena_Kup answers "D"; otherwise the
            ' whole print is abandoned.
            If Msg.Norrelor("stavi-got-kup", DaNe.Da, True) Then
                'Can Have Uplati Kup_f On Dok
                Dim MozePromenaKupDok As String = ""
                If Not MozeLiPromenaKupDok(OrgEd, SifDok, BrDok, MozePromenaKupDok) OrElse Not MozePromenaKupDok = "D" Then
                    Msg.Kazi("promena-kup-ne-ima-uplata")
                    Return False
                End If
                'Stavi kup_f na dok
                If Not PostaviKupDok(OrgEd, SifDok, BrDok, TekParam.Sifra_Kup_Fisc) Then
                    Return False
                End If
            End If
        End If

        Dim PretznakPlus As Boolean = True
        Dim wznak As Integer = 1
        BazaDok = New BazaTipDok


        ' A document type with sign "-" makes the receipt negative; if the type cannot be loaded,
        ' the document is treated as positive.
        If BazaDok.Podigni(SifDok.ToString, PodigniOpcii.Postoecki, wGreski) Then
            If BazaDok.Plus_Minus = "-" Then
                PretznakPlus = False
                wznak = -1
            End If
        End If

        ' The negation writes into the caller's own array, so the caller sees negative quantities
        ' after the call.
        If wznak = -1 Then
            For i = 0 To acStavr.Length - 1
                acStavr(i).STKolic = -acStavr(i).STKolic
            Next
        End If

        Dim Otvorena As Boolean = False

        wRet = True

        Dim VkSuma As Decimal = 0
        Dim VkDDV As Decimal = 0


        wImeKomandenFile = ""

        MapArt = New Hashtable

        Dim SuCenaAfter_popust As Decimal = 0
        Dim SuMoment_popust As Decimal = 0

        For i = 0 To UBound(acStavr)
            If DiscountShow = TipDiscountShow.NoDiscount Then
                ' Example: STDokCena 100 with STUces 15 prints 85.00 in NoDiscount mode; the other
                ' modes print 100.00 and show the discount separately.
                wCena = Math.Round(acStavr(i).STDokCena * (1 - (acStavr(i).STUces / 100)), 2)
            Else
                wCena = Math.Round(acStavr(i).STDokCena, 2)
            End If

            'ne pecati gratis
            If Not acStavr(i).STKolic = 0 AndAlso wCena > 0 Then

                ' The K line is added only once, just before the first printable item.
                If Not Otvorena Then
                    If wRet Then
                        Otvorena = True
                        PocniFiscSmetka(wImeKomandenFile, wznak)
                    End If
                End If

                VkSuma += Math.Round(acStavr(i).STKolic * wCena, 2)
                VkDDV += ((acStavr(i).STKolic * wCena) / (1 + (acStavr(i).STPOsn / 100))) * (acStavr(i).STPOsn / 100)

                Dim wIndex As Integer = i

                ' A plain S line is used in NoDiscount mode, for items without a discount, and in
                ' TotalLine mode; only EachLine with a discount uses the variant that carries the
                ' percent.
                If (DiscountShow = TipDiscountShow.NoDiscount OrElse acStavr(wIndex).STUces = 0) OrElse DiscountShow = TipDiscountShow.TotalLine Then
                    wRet = PecatiEdenRedFiscSmetka(wImeKomandenFile, MapArt, acStavr(wIndex).STSifra_Art, acStavr(wIndex).STImeArt, acStavr(wIndex).STKolic, wCena, acStavr(wIndex).STPOsn)
                    ' SuMoment_popust gathers discounted value minus printed value. Example in
                    ' TotalLine: quantity 2, price 100, 10% gives 180 − 200 = −20, while
                    ' SuCenaAfter_popust grows by 200.
                    SuMoment_popust += acStavr(wIndex).STKolic * acStavr(wIndex).STDokCena * (1 - acStavr(wIndex).STUces / 100) - Math.Round(acStavr(wIndex).STKolic * wCena, 2)
                    SuCenaAfter_popust += Math.Round(acStavr(wIndex).STKolic * wCena, 2)
                Else
                    wRet = PecatiEdenRedFiscSmetka_Popust(wImeKomandenFile, MapArt, acStavr(wIndex).STSifra_Art, acStavr(wIndex).STImeArt, acStavr(wIndex).STKolic, wCena, acStavr(wIndex).STPOsn, acStavr(wIndex).STUces)
                    ' The printed value here is already discounted, so the difference is only
                    ' rounding residue.
                    SuMoment_popust += acStavr(wIndex).STKolic * acStavr(wIndex).STDokCena * (1 - acStavr(wIndex).STUces / 100) - Math.Round(acStavr(wIndex).STKolic * wCena * (1 - acStavr(wIndex).STUces / 100), 2)
                    SuCenaAfter_popust += Math.Round(acStavr(wIndex).STKolic * wCena * (1 - acStavr(wIndex).STUces / 100), 2)
                End If

                ' The first failing line stops the loop, and the false wRet skips the C and T
                ' lines, the file write, the run and the marking.
                If Not wRet Then Exit For
            End If

        Next

        'Uk popust
        If wRet AndAlso SuCenaAfter_popust > 0 AndAlso SuMoment_popust <> 0 Then

            ' Percentage of the printed total: −20 on 200 gives c = −10, sent as a 10.00 decrease.
            ' A positive c is sent as an increase, and values beyond ±99.99 are dropped.
            Dim c As Decimal = 100 * SuMoment_popust / SuCenaAfter_popust
            If Math.Abs(c) > 99.99 Then c = 0

            If c <> 0 Then
                ' TotalLine mode always gets the C line; NoDiscount and EachLine modes get it only
                ' when AdjustTotalWithDiscount is set.
                If (DiscountShow <> TipDiscountShow.EachLine AndAlso DiscountShow <> TipDiscountShow.NoDiscount) OrElse AdjustTotalWithDiscount Then
                    If c > 0 Then
                        PopustVoProcentiCelaSmetka(wImeKomandenFile, c, False)
                    Else
                        PopustVoProcentiCelaSmetka(wImeKomandenFile, -c, True)
                    End If
                End If

            End If
        End If

        ' The T line closes only a receipt that was opened and built without error.
        If Otvorena Then
            If wRet Then
                PlakanjeGenerickoFiscSmetka(wImeKomandenFile, wznak)
            End If
        End If


        'Zapisi vо inp file
        If wRet Then
            ' The written file's full path comes back through wPatekaKomanden and is then passed
            ' to the run.
            wRet = ZapisiSmetkaVoFile(wImeKomandenFile, OrgEd, SifDok, BrDok, wPatekaKomanden)

            If wRet Then
                wRet = IzvrsiPecatenjeSmetka(wPatekaKomanden)
            End If
        End If

        If wRet Then
            ' Marking happens only after a run without an error file; the marking call's own
            ' result is ignored.
            Call UnvFiscBaza.MarkirajIspecatenoNaFisc(OrgEd.ToString, SifDok.ToString, BrDok.ToString)
        End If

        Return wRet

    End Function

    ''' <summary>
    ''' Names the file "ib_" plus the document key and a timestamp, so BrisiINP_Files can later
    ''' match it. Returns True only when the write succeeded; an exception while building the name
    ''' shows a message and yields False.
    ''' </summary>
    Private Shared Function ZapisiSmetkaVoFile(ByVal wFormPec As String, ByVal OrgEd As Integer, ByVal SifDok As Integer, ByVal BrDok As Integer, ByRef wImeKomandenFile As String) As Boolean

        Dim wMerajaNeUspeh As Boolean = False
        Try
            Dim wImeInputFile As String = "ib_" & UnvFormat.OeDokBroj_Under(OrgEd.ToString, SifDok.ToString, BrDok.ToString) & "_" & DatVre.DatVreStringZaImeFile
            wImeKomandenFile = PathTempKomandiAdj() & wImeInputFile & ".inp"

            If TekParam.BrisiInp = "D" Then BrisiINP_Files()
            wMerajaNeUspeh = ZapisiCelFile(wImeKomandenFile, wFormPec)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Return wMerajaNeUspeh

    End Function

    Private Shared Sub PocniFiscSmetka(ByRef wFormPec As String, ByVal wZnak As Integer)
        ' Produces "K,1,______,_,__;1;0000;;;;;;1" followed by CR LF.
        wFormPec &= "K," & LogickiBroj() & ServisnoPole() & ";1;0000;;;;;;1" & MyCrLf
    End Sub

    ''' <summary>
    ''' Example: a 10 percent decrease gives "C,1,______,_,__;1;10.00;"; type "0" means an increase,
    ''' and a zero percent adds nothing.
    ''' </summary>
    Private Shared Sub PopustVoProcentiCelaSmetka(ByRef wFormPec As String, ByVal wProcPopust As Decimal, ByVal wDaliNamaluvanje As Boolean)
        If wProcPopust = 0 Then Return

        Dim wPro As String = Format(wProcPopust, "###0.00")
        Dim wKojiTip As String = "1"
        If wDaliNamaluvanje = False Then wKojiTip = "0"

        wFormPec &= "C," & LogickiBroj() & ServisnoPole() & wKojiTip & ";" & wPro & ";" & MyCrLf
    End Sub

    Private Shared Sub PlakanjeGenerickoFiscSmetka(ByRef wFormPec As String, ByVal wZnak As Integer)
        ' Produces "T,1,______,_,__;" with no payment fields.
        wFormPec &= "T," & LogickiBroj() & ServisnoPole() & MyCrLf
    End Sub

    ''' <summary>
    ''' Adds "S,1,______,_,__;name;price;qty;1;1;group;0;code;". Quantity has three decimals, VAT
    ''' group is "1" for a zero rate and "2" otherwise, and Format follows the current culture's
    ''' decimal separator.
    ''' </summary>
    Private Shared Function PecatiEdenRedFiscSmetka(ByRef wFormPec As String, ByVal MapArt As Hashtable, ByVal wSifArt As String, ByVal wImeArt As String, ByVal wKolic As Decimal, ByVal wCena As Decimal, ByVal wProcDDV As Decimal) As Boolean
        Dim wKolicStr As String = Format(wKolic, "######0.000")
        Dim wCenaStr As String = Format(wCena, "######0.00")
        Dim wCenaUnikatStr As String

        Dim wPoglavje As String = "1"
        Dim wVidSubUgo As String = "1"
        Dim wDDVGroup As String = "2"
        If wProcDDV = 0 Then wDDVGroup = "1"

        ArkaFisk.Najdi_PLU_Ime(wSifArt, wImeArt)

        ' MapArt keeps the first formatted price per article code for this receipt. A second,
        ' different price for the same code needs ArkaFisk.Najdi_Alt_PLU_Ime to succeed, or the
        ' whole receipt is abandoned; comparing formatted strings makes 85 and 85.00 equal.
        Dim ve = MapArt(wSifArt)
        If ve Is Nothing Then
            'Prv vnes
            MapArt(wSifArt) = wCenaStr
        Else
            wCenaUnikatStr = CType(ve, String)
            If wCenaUnikatStr <> wCenaStr Then
                'Dopolnitelna ne-unikatna artikalna cena
                'Ako ima slobodna ima slobodna cena
                If Not ArkaFisk.Najdi_Alt_PLU_Ime(MapArt, wSifArt, wImeArt, wCenaStr) Then
                    MsgBox("Nema unikatna cena")
                    Return False
                End If
            End If
        End If


        Dim wDel As String = ";"

        wFormPec &= "S," & LogickiBroj() & ServisnoPole() & wImeArt & wDel & wCenaStr & wDel & wKolicStr & wDel & wPoglavje & wDel & wVidSubUgo & wDel & wDDVGroup & wDel & "0" & wDel & wSifArt & wDel
        wFormPec &= MyCrLf
        Return True
    End Function

    ''' <summary>
    ''' Same checks and fields as PecatiEdenRedFiscSmetka, with the discount percent (two decimals)
    ''' appended as a final field.
    ''' </summary>
    Private Shared Function PecatiEdenRedFiscSmetka_Popust(ByRef wFormPec As String, ByVal MapArt As Hashtable, ByVal wSifArt As String, ByVal wImeArt As String, ByVal wKolic As Decimal, ByVal wCena As Decimal, ByVal wProcDDV As Decimal, ByVal wProcPopust As Decimal) As Boolean
        Dim wKolicStr As String = Format(wKolic, "######0.000")
        Dim wCenaStr As String = Format(wCena, "######0.00")
        Dim wProcPopustStr As String = Format(wProcPopust, "###0.00")

        'Artikalna cena za korisnikot (Prv vnes) ako ne sovpаѓа dopolnitelna Artikalna ne ja sobira 
        Dim wCenaUnikatStr As String

        Dim wPoglavje As String = "1"
        Dim wVidSubUgo As String = "1"
        Dim wDDVGroup As String = "2"

        If wProcDDV = 0 Then wDDVGroup = "1"

        ArkaFisk.Najdi_PLU_Ime(wSifArt, wImeArt)

        Dim ve = MapArt(wSifArt)
        If ve Is Nothing Then
            'Prv vnes
            MapArt(wSifArt) = wCenaStr
        Else
            wCenaUnikatStr = CType(ve, String)
            If wCenaUnikatStr <> wCenaStr Then
                'Dopolnitelna ne-unikatna artikalna cena
                'Ako ima slobodna ima slobodna cena
                If Not ArkaFisk.Najdi_Alt_PLU_Ime(MapArt, wSifArt, wImeArt, wCenaStr) Then
                    MsgBox("Nema unikatna cena")
                    Return False
                End If
            End If
        End If


        Dim wDel As String = ";"

        wFormPec &= "S," & LogickiBroj() & ServisnoPole() & wImeArt & wDel & wCenaStr & wDel & wKolicStr & wDel & wPoglavje & wDel & wVidSubUgo & wDel & wDDVGroup & wDel & "0" & wDel & wSifArt & wDel & wProcPopustStr & wDel
        wFormPec &= MyCrLf

        Return True

    End Function

    Private Shared Function ServisnoPole() As String
        Dim c As Char = "_"
        ' Fixed placeholder field inserted after the logical number in every command line.
        Return "______,_,__;"
    End Function

    ''' <summary>
    ''' Every command line uses logical number 1.
    ''' </summary>
    Private Shared Function LogickiBroj() As String
        Return "1" & ","

    End Function

    ''' <summary>
    ''' Deletes every ib_*.inp in the temp folder. On the first error it shows a message and returns
    ''' False, and files already deleted stay deleted.
    ''' </summary>
    Private Shared Function BrisiINP_Files() As Boolean

        Try
            ' Only get files that begin with the letter "ib".
            Dim dirs As String() = System.IO.Directory.GetFiles(PathTempKomandiAdj(), "ib_*.inp")
            Dim dir As String
            For Each dir In dirs
                System.IO.File.Delete(dir)
            Next dir

            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Cash out negates the amount and uses status "1": withdrawing 500 gives
    ''' "I,1,______,_,__;1;-500.00;;;;". The line is written to an ib_D_ file and run like a
    ''' receipt.
    ''' </summary>
    Public Shared Function PecCashIn(ByVal CashIn As Boolean, ByVal wSuma As Decimal, ByVal OrgEd As Integer) As Boolean

        Dim wFormPec As String = ""

        Dim wDel As String = ";"

        If CashIn = False Then
            wSuma = -wSuma
        End If

        Dim wSumaStr As String = Format(wSuma, "#########0.00")

        Dim wCashStatus As String
        If CashIn Then
            wCashStatus = "0"
        Else
            wCashStatus = "1"
        End If

        wFormPec &= "I," & LogickiBroj() & ServisnoPole() & wCashStatus & wDel & wSumaStr & wDel & wDel & wDel & wDel & MyCrLf

        Dim wImeFileKomanden As String
        Dim wOk As Boolean
        wOk = ZapisiDepozitVoFile(wFormPec, OrgEd, wImeFileKomanden)

        If wOk Then
            wOk = IzvrsiPecatenjeSmetka(wImeFileKomanden)
        End If

        Return wOk

    End Function

    ''' <summary>
    ''' Names the file "ib_D_" plus the org unit and a timestamp; it returns True only when the
    ''' write succeeded.
    ''' </summary>
    Private Shared Function ZapisiDepozitVoFile(ByVal wFormPec As String, ByVal OrgEd As Integer, ByRef wImeKomandenFile As String) As Boolean

        Dim wMerajaNeUspeh As Boolean = False
        Try

            Dim wImeInputFile As String = "ib_D_" & UnvFormat.Oe_Under(OrgEd.ToString) & "_" & DatVre.DatVreStringZaImeFile
            wImeKomandenFile = PathTempKomandiAdj() & wImeInputFile & ".inp"

            If TekParam.BrisiInp = "D" Then BrisiINP_Files()
            wMerajaNeUspeh = ZapisiCelFile(wImeKomandenFile, wFormPec)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Return wMerajaNeUspeh

    End Function

#End Region

#Region "Private Pomosni IO File funkcii "

    Private Shared Sub FiskMon(ByVal wKomanda As String, ByVal wImeFile As String)
        ' Pending UI messages are processed before the modal dialog; ShowDialog blocks until
        ' FiskKSMon closes, so callers check the error file only after it ends.
        Application.DoEvents()
        Dim wFiskMon As New FiskKSMon(wKomanda, wImeFile)
        wFiskMon.ShowDialog()
    End Sub

    ''' <summary>
    ''' Any read error is shown in a message box, and "" is returned in its place.
    ''' </summary>
    Private Shared Function CitajCelFile(ByVal wImeFile As String) As String

        Try

            Dim wFile As New System.IO.StreamReader(wImeFile)
            Dim str As String = wFile.ReadToEnd()
            wFile.Close()

            Return str

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Return ""

    End Function

    ''' <summary>
    ''' Overwrites any existing file; returns True on success, or False after showing the error.
    ''' </summary>
    Private Shared Function ZapisiCelFile(ByVal wImeFile As String, ByVal wZapisiText As String) As Boolean

        Try

            Dim wFile As New System.IO.StreamWriter(wImeFile, False)
            wFile.Write(wZapisiText)
            wFile.Close()

            Return True

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Return False

    End Function

#End Region

#Region "Path funkcii  "

    ''' <summary>
    ''' Priority order: ComPec if set, then a non-zero TekParam.FiscComPort, then port "1".
    ''' </summary>
    Public Shared Function OdrKomPort() As String

        If ComPec <> "" Then
            Return ComPec
        Else
            If TekParam.FiscComPort <> 0 Then
                Return TekParam.FiscComPort.ToString("0")
            Else
                Return "1"
            End If
        End If

    End Function

    Private Shared Function PathTempKomandiAdj() As String
        ' On first use the folder is taken from TekParam.FiscIbTempFolder, or "c:\temp\" when that
        ' is empty, and then cached.
        If PathTempKomandiDef = "" Then
            If TekParam.FiscIbTempFolder = "" Then
                PathTempKomandiDef = "c:\temp\"
            Else
                PathTempKomandiDef = TekParam.FiscIbTempFolder
            End If
        End If
        Return PathTempKomandiDef


    End Function

    ''' <summary>
    ''' Reads the fixed XML file. When FiscPrn is empty, only FiskPecatenje changes to NeFisk and
    ''' port, model and discount settings keep their values. Example: Discount_Show "T" selects
    ''' TotalLine, and any Adjust_Total_With_Discount other than "N" leaves the adjustment on. The
    ''' result is always True.
    ''' </summary>
    Public Shared Function CitajKonf() As Boolean

        Dim MK As New KonfigManager
        MK.CitajXML("C:\ib\ApKonfig\FiscPrn.xml")

        Dim VrFiscPrn As String = MK.NajdiVrednost("FiscPrn")
        Dim VrFiscPort As String = MK.NajdiVrednost("FiscPort")
        Dim NonFiscPrn_Y_N As String = MK.NajdiVrednost("NonFiscPrn_Y_N")
        Dim Discount_Show As String = MK.NajdiVrednost("Discount_Show")
        Dim Adjust_Total_With_Discount As String = MK.NajdiVrednost("Adjust_Total_With_Discount")

        If VrFiscPrn <> "" Then
            If NonFiscPrn_Y_N = "Y" Then
                FiskPecatenje = TipFiskPecatenje.Kombinirano
            Else
                FiskPecatenje = TipFiskPecatenje.SamoFisk
            End If

            If VrFiscPrn = "B" Then
                TekTipFiscPrinter = FiscPrinteriPoddrzani.FP60 'Novo!!!
            Else
                TekTipFiscPrinter = FiscPrinteriPoddrzani.FP550 'glavno se koristi
            End If

            If VrFiscPort = "" Then
                ComPec = "1"
            Else
                ComPec = VrFiscPort
            End If

            If Discount_Show = "Y" Then
                DiscountShow = TipDiscountShow.EachLine
            ElseIf Discount_Show = "T" Then
                DiscountShow = TipDiscountShow.TotalLine
            Else
                DiscountShow = TipDiscountShow.NoDiscount
            End If

            If Adjust_Total_With_Discount = "N" Then
                AdjustTotalWithDiscount = False
            Else
                AdjustTotalWithDiscount = True
            End If


        Else
            FiskPecatenje = TipFiskPecatenje.NeFisk
        End If

        Return True

    End Function


#End Region


    ''' <summary>
    ''' Runs sp_Promeni_Kup_Dok on the shared connection cn inside a transaction. True comes back
    ''' only after the commit; on error, rollback failures are swallowed so the original message is
    ''' the one shown.
    ''' </summary>
    Public Shared Function PostaviKupDok(ByVal OrgEd As Integer, ByVal SifDok As Integer, ByVal BrDok As Integer, ByVal wSifKup As String) As Boolean

        Dim cmd As New SqlClient.SqlCommand()
        Dim tran As SqlClient.SqlTransaction


        Dim wRet As Boolean = False

        Try

            tran = cn.BeginTransaction()

            'Here transaction is used
            With cmd
                .Connection = cn
                .Transaction = tran
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Promeni_Kup_Dok"

                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", OrgEd))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", SifDok))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_DOk", BrDok))
                .Parameters.Add(New SqlClient.SqlParameter("@Postavi_Sifra_Kup", wSifKup))
                .ExecuteNonQuery()

                tran.Commit()
                wRet = True

            End With

        Catch ex As Exception

            Try
                tran.Rollback()
            Catch ex2 As Exception
            End Try

            MsgBox(ex.Message)
        End Try

        Return wRet

    End Function

    ''' <summary>
    ''' True means only that sp_Prov_Moze_Promena_Kup ran; the one-character answer comes back
    ''' trimmed in wMozePromena, and PecatiEdenDok requires it to be "D".
    ''' </summary>
    Public Shared Function MozeLiPromenaKupDok(ByVal OrgEd As Integer, ByVal SifDok As Integer, ByVal BrDok As Integer, ByRef wMozePromena As String) As Boolean

        Dim cmd As New SqlClient.SqlCommand()

        Dim wRet As Boolean = False

        Try

            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Prov_Moze_Promena_Kup"

                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", OrgEd))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", SifDok))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_DOk", BrDok))

                .Parameters.Add(New SqlClient.SqlParameter("@MozePromena", SqlDbType.Char, 1))
                .Parameters("@MozePromena").Direction = ParameterDirection.Output

                .ExecuteNonQuery()
                wMozePromena = Konv.ObjVoStr(.Parameters("@MozePromena").Value).Trim

                wRet = True

            End With

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Return wRet

    End Function


End Class
