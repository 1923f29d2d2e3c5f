' Imports text files exported to the PatekaRaskn folder into SQL Server through bulk-load stored
' procedures, and books PRODAZBA rows whose KOLIC differs from RKOLIC into documents.
' IzvrsiObrabotka drives the run: batch files are launched first, then CistoRasknizi merges the
' WProm files into PRODAZBA through ZemiVoProdazba, maps each market to an org unit through
' OdrediMarketiOE and writes a type 100 or 101 document per market, RDATUM and sign of the pending
' quantity, after which the other Zemi methods import the WPopi, WNara, WFisk, WKart and WGB
' files. These steps share the command cmdOdDB and the reader tekReader, so each sets the command
' type and text it needs and closes the reader after reading. OdrediMarketiOE must run before the
' document loop because it fills the parallel arrays iSifMark and iSifOE that the loop indexes.
' JaviPrekinPredupr keeps a sticky error flag that turns the message box red once any step fails
' and pink for mere warnings.
Option Strict On
Option Explicit On 

Partial Public Class ObrRasknKasa
    Inherits ObrOpst

#Region " Vo obrabotka- raskniziEkran "
#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Validation error provider handed to txtPopis; NacrtajEkran binds it to this form as its
    ''' container control.
    ''' </summary>
    Private GreskaProv As New ErrorProvider()
    ''' <summary>
    ''' Sticky failure flag: once JaviPrekinPredupr sets it, later warning calls still paint the
    ''' message box red instead of pink.
    ''' </summary>
    Private bImaGreska As Boolean = False
    ''' <summary>
    ''' Default file, used by ZemiVoProdazba only when neither RasknKasaPovF nor RasknKasaPovObic is
    ''' "D"; in those modes it is overwritten with each WProm*.txt name found.
    ''' </summary>
    Private sFileDB As String = PatekaRaskn & "WPromet.txt"
    ''' <summary>
    ''' One command object shared by the import steps; each step overwrites CommandType, CommandText
    ''' and often Parameters and Transaction, so a caller must set what it needs itself rather than
    ''' rely on what a previous step left behind.
    ''' </summary>
    Private cmdOdDB As New SqlClient.SqlCommand
    ''' <summary>
    ''' Opened by CistoRasknizi for each document save and committed or rolled back there; the
    ''' import steps copy whatever it currently holds into the Transaction of their command.
    ''' </summary>
    Private sqlTrans As SqlClient.SqlTransaction
    ''' <summary>
    ''' Shared reader; it is closed after each read loop, since an open reader makes further
    ''' commands on the same connection fail unless multiple active result sets are enabled.
    ''' </summary>
    Private tekReader As SqlClient.SqlDataReader
    Private iGreska As Integer
    Private sCmdAzur As String
    ''' <summary>
    ''' Document types "100" and "101", loaded by CistoRasknizi before any booking; 100 receives the
    ''' positive pending quantities and 101 the negative ones.
    ''' </summary>
    Private MojTipDok100 As New BazaTipDok
    Private MojTipDok101 As New BazaTipDok
    Private MojOrgEd As New BazaOrgEd
    Private MojDokr As New BazaDokr
    ''' <summary>
    ''' Market codes, held as strings, that have pending PRODAZBA rows, filled by OdrediMarketiOE;
    ''' index i lines up with iSifOE(i), the org unit those rows are booked under.
    ''' </summary>
    Private iSifMark() As String
    Private iSifOE() As String
    Private Greska As Greski = Nothing

    Private lblPopis As New Label
    Private lblDaNe As New Label
    ''' <summary>
    ''' Created with the arguments 1 and "DN" and defaulted to "N" in DrugoLoad; its trimmed text is
    ''' the second argument OdDosZemi passes to wrkasa.bat.
    ''' </summary>
    Private WithEvents txtPopis As New StrTextBox(1, "DN", False, GreskaProv)
    Private lblPromet As New Label
    ''' <summary>
    ''' Gates CistoRasknizi in IzvrsiObrabotka; chPopisi, chNaracki and chFiskProm gate ZemiPopis,
    ''' ZemiNaracki and ZemiFiskPromet in the same way.
    ''' </summary>
    Private chPromet As New OpstCheckBox
    Private lblPopisi As New Label
    Private chPopisi As New OpstCheckBox
    Private lblNaracki As New Label
    Private chNaracki As New OpstCheckBox
    Private lblFiskProm As New Label
    Private chFiskProm As New OpstCheckBox

    ''' <summary>
    ''' Read once when the form is built; "D" makes ZemiVoProdazba walk every WProm*.txt file and is
    ''' tested before RasknKasaPovF in its repeat logic.
    ''' </summary>
    Private RasknKasaPovObic As String = TekParam.ZemiStr("RasknKasaPovObic").Trim

#End Region

    Public Sub New(ByVal AktMoznost As String)
        ' Definiranje na formata
        MyBase.New("", AktMoznost)
        'Required by the Windows Form Designer
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Function DaliMozePak() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Lays the form out in one of two modes chosen by Zemi.RasknPodgSamo: with "D" only the D/N
    ''' field is placed in the left panel, otherwise four label/checkbox pairs are added alternately
    ''' with DodPoleMe and DodPoleMeDesno. DefContainer closes the layout in both modes.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-rasknkasa", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)

        If Zemi.RasknPodgSamo = "D" Then
            NovContainer(Me.pnlLev)
            DodPoleMe("p-pren-popis", 2, Me.lblPopis, Me.txtPopis, Me.lblDaNe, "m-dod-dane")
        Else
            DodPoleMe("prazen", 12, lblPromet, Me.chPromet)
            DodPoleMeDesno("prazen", 12, lblPopisi, Me.chPopisi)
            DodPoleMe("prazen", 12, lblNaracki, Me.chNaracki)
            DodPoleMeDesno("prazen", 12, lblFiskProm, Me.chFiskProm)
        End If

        DefContainer()

    End Sub

    ''' <summary>
    ''' Runs after layout: enlarges the message box, gives the checkboxes their texts and checks all
    ''' four, then hides three of them when RasknKasaPovF is not "D".
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        With Me.TekstPoraki
            .Top += 80
            ' The extra 80 pixels of height are added only when Zemi.MeniProdDali is not "D".
            If Zemi.MeniProdDali <> "D" Then .Height += 80
            .Width = .Width + 10
        End With

        Me.txtPopis.Text = "N"
        Me.chPromet.Text = " " & resTek.GetStrRob("p-promart")
        ' Each checkbox carries its own text, so its label is shifted by the same amount and
        ' shrunk to zero width, leaving only the checkbox visible.
        Me.chPromet.Left -= 100
        Me.lblPromet.Left -= 100
        Me.lblPromet.Width = 0
        Me.chPromet.Checked = True
        Me.chPopisi.Text = " " & resTek.GetStrRob("p-popisi")
        Me.chPopisi.Left -= 200
        Me.lblPopisi.Left -= 200
        Me.lblPopisi.Width = 0
        Me.chPopisi.Checked = True
        Me.chNaracki.Text = " " & resTek.GetStrRob("m-naracki")
        Me.chNaracki.Left -= 100
        Me.lblNaracki.Left -= 100
        Me.lblNaracki.Width = 0
        Me.chNaracki.Checked = True
        Me.chFiskProm.Text = " " & resTek.GetStrRob("p-fiskprom")
        Me.chFiskProm.Left -= 200
        Me.lblFiskProm.Left -= 200
        Me.lblFiskProm.Width = 0
        Me.chFiskProm.Checked = True

        ' Without RasknKasaPovF = "D" only chPromet remains; the other three are unchecked as well
        ' as hidden, so IzvrsiObrabotka skips their imports.
        If TekParam.RasknKasaPovF <> "D" Then
            Me.chPopisi.Checked = False
            Me.chFiskProm.Checked = False
            Me.chNaracki.Checked = False
            Me.chPopisi.Visible = False
            Me.chFiskProm.Visible = False
            Me.chNaracki.Visible = False
        End If

        ' In prepare-only mode focus starts on the D/N field.
        If Zemi.RasknPodgSamo = "D" Then ActiveControl = Me.txtPopis
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    ''' <summary>
    ''' Order of a run: OdDosZemi, which returns True on both branches, launches wrkasa.bat unless
    ''' file mode is on; in prepare-only mode wrcopy.bat follows and nothing else happens, otherwise
    ''' wrpodg.bat runs, PRODAZBA is booked if chPromet is checked, and the checked imports follow.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        If OdDosZemi Then
            If Zemi.RasknPodgSamo = "D" Then
                OdDosKopiraj()
            Else
                PodgotviAkoTreba()
                If Me.chPromet.Checked Then CistoRasknizi()
            End If
        End If


        ' Prepare-only mode stops before this block. ZemiKartKorProm and ZemiProdKontrSer run on
        ' every normal run, gated by no checkbox, and none of these calls is wrapped in a Try
        ' here.
        If Zemi.RasknPodgSamo <> "D" Then

            If Me.chPopisi.Checked Then ZemiPopis()
            If Me.chNaracki.Checked Then ZemiNaracki()
            If Me.chFiskProm.Checked Then ZemiFiskPromet()

            ZemiKartKorProm()
            ZemiProdKontrSer()

        End If

        ActiveControl = cmdKraj

    End Sub

    ''' <summary>
    ''' Books pending PRODAZBA rows: for every market and every distinct RDATUM with KOLIC &lt;&gt;
    ''' RKOLIC it groups the pending rows by article, tariff and price and writes up to two
    ''' documents, type 100 for rows where KOLIC - RKOLIC &gt; 0 and type 101 for rows below 0. Each
    ''' document is saved together with the UPDATE that sets RKOLIC = KOLIC for the same filter
    ''' inside one transaction, so rows are marked booked only when their document was stored.
    ''' </summary>
    Private Sub CistoRasknizi()
        Dim bPrazen As Boolean 'Pak

        Dim cenaArt As Decimal
        Dim Broi1 As Decimal
        Dim Broi2 As Decimal
        Dim wDanDokCena, wDanMagCena As String

        Dim dDatRaskn() As Date
        Dim rMarket, rI, rBroj, rMax As Integer
        Dim wStavr() As Stavr

        Dim RazlikaIznos As Decimal

        Dim bImaTran As Boolean = False

        Dim wKom As String
        Dim CenaDafMag As Decimal
        Dim wKolic, wRkolic As Decimal

        Me.cmdObrabotka.Enabled = False

        oForm.staPrv.Panels(0).Text = ""

        Try
            Dim wProcOsn As Decimal
            With MojTipDok100
                ' Both document types must exist before anything is imported; a missing one stops
                ' the method with a status-bar message and no data touched.
                If .Podigni("100", PodigniOpcii.Postoecki, Greska) = False Then
                    oForm.staPrv.Panels(0).Text = resTek.GetStrRob("nepostoi") & " " & resTek.GetStrRob("m-TipDok") & " 100"
                    Exit Sub
                End If

            End With

            With MojTipDok101
                If .Podigni("101", PodigniOpcii.Postoecki, Greska) = False Then
                    oForm.staPrv.Panels(0).Text = resTek.GetStrRob("nepostoi") & " " & resTek.GetStrRob("m-TipDok") & " 101"
                    Exit Sub
                End If

            End With
            ' Merges the WProm files into PRODAZBA first, so the pending rows read below include
            ' this run's files.
            If Not ZemiVoProdazba() Then
                Me.TekstPoraki.Text &= vbCrLf & "POSTAPKATA NE ZAVR[I"
                JaviPrekinPredupr(True)
                Exit Sub
            End If
            Dim sMarket As String
            ' Fills iSifMark and iSifOE; a market without an org unit aborts booking for all
            ' markets, and sMarket then names the last such market found.
            If Not OdrediMarketiOE(sMarket) Then
                Me.TekstPoraki.Text &= "Za market " & sMarket & " ne e zadadena org.edinica od koja treba da se raskni`uva."
                JaviPrekinPredupr(True)
                Exit Sub
            End If

            ' UBound is -1 when no market has pending rows, so the loop body is skipped and only
            ' the closing messages are written.
            For rMarket = 0 To UBound(iSifMark)
                ' dDatRaskn starts with 51 slots (0 to 50) and grows by 20: reading the 52nd date
                ' raises rMax to 70.
                rMax = 50
                ReDim dDatRaskn(rMax)
                ' Both price flags are fixed at "D" for every document and line written by this
                ' method.
                wDanDokCena = "D"
                wDanMagCena = "D"
                ' Lists each RDATUM whose rows still differ between KOLIC and RKOLIC for this
                ' market, in whatever order the server returns them.
                sCmdAzur = "SELECT DISTINCT RDATUM FROM PRODAZBA WHERE KOLIC <> RKOLIC AND SIFRA_MARK = " & iSifMark(rMarket)
                cmdOdDB.CommandType = CommandType.Text
                cmdOdDB.CommandText = sCmdAzur
                tekReader = cmdOdDB.ExecuteReader
                rBroj = -1
                While tekReader.Read()
                    rBroj += 1
                    If rBroj > rMax Then
                        rMax += 20
                        ReDim Preserve dDatRaskn(rMax)
                    End If
                    dDatRaskn(rBroj) = Convert.ToDateTime(tekReader(0))
                End While
                tekReader.Close()

                ' Trims to the dates actually read; with none, rBroj is -1, the array becomes
                ' empty and the date loop below does nothing.
                ReDim Preserve dDatRaskn(rBroj)
                TekstPoraki.Text &= "Vo PRODA@BA ima " & Convert.ToString(rBroj + 1) & " razli~ni neraskni`eni datumi za " & iSifMark(rMarket).ToString & vbCrLf
                For rBroj = 0 To UBound(dDatRaskn)
                    RazlikaIznos = 0
                    Broi1 = 0
                    Broi2 = 0
                    Dim iDokTip As Integer
                    ' Pass 1 takes rows with a positive pending quantity for document 100, pass 2
                    ' the negative ones for document 101; rows with KOLIC = RKOLIC are excluded by
                    ' the query in both.
                    For iDokTip = 1 To 2
                        Dim iStrel As String
                        Dim iMaxS As Integer
                        If iDokTip = 1 Then
                            iStrel = ">"
                            iMaxS = 400
                        Else
                            iStrel = "<"
                            iMaxS = 400
                        End If

                        MojDokr.Odnovo()
                        rI = -1
                        ReDim wStavr(iMaxS)

                        ' One result row per article, tariff, tariff percentage, LanveNex prices
                        ' and sale price; the LEFT JOIN to LanveNex uses this market's org unit,
                        ' so its two price columns are NULL when the article has no row there.
                        ' Rows with different BRKASA or DATUM that share RDATUM are summed into
                        ' one line.
                        sCmdAzur = "SELECT P.SIFRA_ART AS SIFRA_ART, A.SIFRA_TAR, T.ProcOsn as POSN, So.Cena as MAGCENA, So.Dancena as DANMAGCENA, P.CENA AS CENA, SUM(P.KOLIC) AS KOLIC, SUM(P.RKOLIC) AS RKOLIC FROM PRODAZBA P INNER JOIN KATART A ON P.SIFRA_ART = A.SIFRA_ART Inner Join Tarifi T On A.Sifra_Tar=T.Sifra_Tar Left Outer Join Lanvenex So On P.Sifra_Art=So.Sifra_Art And So.Sifra_OE='" & iSifOE(rMarket) & "' WHERE P.KOLIC <> P.RKOLIC AND P.KOLIC - P.RKOLIC " & iStrel & " 0 AND P.SIFRA_MARK = " & iSifMark(rMarket) & " AND P.RDATUM = '" & VoSqlDat(dDatRaskn(rBroj)) & "' GROUP BY P.SIFRA_ART, A.SIFRA_TAR, P.CENA, T.ProcOsn, So.Cena, So.Dancena"

                        cmdOdDB.CommandType = CommandType.Text
                        cmdOdDB.CommandText = sCmdAzur
                        ' The grouping can be slow, so the larger timeout setting is applied; it
                        ' stays on cmdOdDB for the commands that follow.
                        cmdOdDB.CommandTimeout = TekOpc.TimeOutGolem
                        tekReader = cmdOdDB.ExecuteReader

                        While tekReader.Read
                            With tekReader
                                wKolic = Convert.ToDecimal(tekReader("KOLIC"))
                                wRkolic = Convert.ToDecimal(tekReader("RKOLIC"))
                                cenaArt = Convert.ToDecimal(tekReader("CENA"))
                                wProcOsn = Convert.ToDecimal(tekReader("POSN"))
                                ' With no LanveNex row for this org unit, the flag counts as "D" and
                                ' the sale price stands in for the stock price.
                                If tekReader("DANMAGCENA") Is DBNull.Value Then
                                    wKom = "D"
                                Else
                                    wKom = Convert.ToString(tekReader("DANMAGCENA"))
                                End If
                                If tekReader("MAGCENA") Is DBNull.Value Then
                                    CenaDafMag = cenaArt
                                Else
                                    CenaDafMag = Convert.ToDecimal(tekReader("MAGCENA"))
                                End If

                                ' The price flag from LanveNex is compared with the document's flag.
                                ' When they differ, the price is rescaled by the tariff percentage
                                ' to 4 decimals.
                                If wKom <> wDanMagCena Then
                                    If wDanMagCena = "D" And wKom = "N" Then
                                        ' Example: a stock price of 100.00 with ProcOsn 18 becomes
                                        ' Round(100 × 1.18, 4) = 118.0000. With wDanMagCena fixed
                                        ' at "D" above, this is the branch taken when the LanveNex
                                        ' flag is "N".
                                        CenaDafMag = Decimal.Round(CenaDafMag * (1 + (wProcOsn / 100)), 4)
                                    ElseIf wDanMagCena = "N" And wKom = "D" Then
                                        CenaDafMag = Decimal.Round(CenaDafMag / (1 + (wProcOsn / 100)), 4)
                                    End If
                                End If
                            End With
                            rI += 1
                            ' wStavr starts at 401 slots and grows by 100, so the 402nd line
                            ' raises iMaxS to 500.
                            If rI > iMaxS Then
                                iMaxS += 100
                                ReDim Preserve wStavr(iMaxS)
                            End If
                            ' Running money total for the date: KOLIC 5, RKOLIC 2 and price 10.555
                            ' add Math.Round(31.665, 2) = 31.66, since Decimal rounding goes to
                            ' the even digit at a midpoint. Rows from the negative pass subtract.
                            RazlikaIznos += Math.Round((wKolic - wRkolic) * cenaArt, 2)

                            With wStavr(rI)
                                .STRBr = rI + 1
                                .STSifra_Art = Convert.ToString(tekReader("Sifra_art")) 'SifArt
                                ' Quantities are stored unsigned and the document type carries the
                                ' sign: KOLIC 2 and RKOLIC 5 give 3 units on a type 101 document.
                                .STKolic = Math.Abs(wKolic - wRkolic)
                                .STDokCena = cenaArt
                                .STMagCena = CenaDafMag
                                If .STDanMagCena = "N" Then
                                    .STNabCena = CenaDafMag
                                Else
                                    .STNabCena = Decimal.Round(CenaDafMag / (1 + (wProcOsn / 100)), 4)
                                End If
                                .STVlIzl = "I"
                                .STPTar = Convert.ToString(tekReader("Sifra_tar"))
                                .STPOsn = wProcOsn
                                .STPOsnPren = wProcOsn
                                .STDobav = ""
                                .STDanDokCena = wDanDokCena
                                .STDanMagCena = wDanMagCena
                                .STCenaIznos = "N"
                                .STKod_Danok = "D"
                                .STKontrSer = ""
                                .STTros = ""
                                .STImeMat = ""
                                .STEdMera = ""
                                .STUces = 0
                            End With
                        End While
                        tekReader.Close()

                        ' Trims to the lines read; rI stays -1 when this pass found nothing, and
                        ' the GoTo then jumps to the Next of the pass loop, so no empty document
                        ' is saved and bPrazen is not set.
                        ReDim Preserve wStavr(rI)
                        If rI < 0 Then GoTo PrproS

                        If iDokTip = 1 Then
                            SmestiVoBazaDokr(MojDokr, MojTipDok100, iSifOE(rMarket), dDatRaskn(rBroj), RazlikaIznos, wDanMagCena, wDanDokCena)
                        Else
                            SmestiVoBazaDokr(MojDokr, MojTipDok101, iSifOE(rMarket), dDatRaskn(rBroj), RazlikaIznos, wDanMagCena, wDanDokCena)
                        End If

                        ' The header is filled before the lines are attached, and the totals are
                        ' then computed from those lines with the same price flags.
                        MojDokr.Stavki = wStavr
                        MojDokr.NajdiSmestiZbirovi(wDanDokCena, wDanMagCena, "")

                        ' The document save and the PRODAZBA update share this transaction, so
                        ' either both persist or neither does.
                        sqlTrans = cn.BeginTransaction
                        bImaTran = True
                        ' A failed save is rolled back; its rows stay pending and are picked up
                        ' again by the next run.
                        If MojDokr.Zacuvaj(Greska, sqlTrans) = False Then

                            Try
                                sqlTrans.Rollback()
                            Catch
                            End Try
                            bImaTran = False
                            TekstPoraki.Text &= "Ne e vneseno."
                        Else

                            ' Uses the same market, date and sign filter as the grouping SELECT,
                            ' so the rows that fed the document are marked booked by copying KOLIC
                            ' into RKOLIC.
                            sCmdAzur = "UPDATE PRODAZBA SET RKOLIC = KOLIC WHERE KOLIC <> RKOLIC AND KOLIC - RKOLIC " & iStrel & " 0 AND SIFRA_MARK = " & iSifMark(rMarket) & " AND RDATUM = '" & VoSqlDat(dDatRaskn(rBroj)) & "'"
                            cmdOdDB.CommandType = CommandType.Text
                            cmdOdDB.CommandText = sCmdAzur
                            cmdOdDB.Transaction = sqlTrans

                            cmdOdDB.ExecuteNonQuery()
                            TekstPoraki.Text &= "Vneseno."

                            sqlTrans.Commit()
                            bImaTran = False

                        End If
                        ' The result line is completed for both success and failure, naming the
                        ' market, the date and the document type.
                        TekstPoraki.Text &= " za market " & iSifMark(rMarket) & ", datum " & Convert.ToString(Format(dDatRaskn(rBroj), "dd/MM/yy")) & " - dokument "
                        If iStrel = "<" Then
                            TekstPoraki.Text &= "101"
                        Else
                            TekstPoraki.Text &= "100"
                        End If
                        TekstPoraki.Text &= vbCrLf

                        ' Records that at least one document was attempted; a pass skipped by the
                        ' GoTo never reaches this line.
                        bPrazen = True
PrproS:
                    Next
                Next
            Next

            ' When no document was attempted for any market or date, the run is flagged as an
            ' error and the box turns red.
            If bPrazen = False Then
                TekstPoraki.Text &= "Ne e formiran nieden dokument" & vbCrLf
                JaviPrekinPredupr(True)
            End If

            TekstPoraki.Text &= vbCrLf & "ZAVR[ENA E POSTAPKATA NA RASKNIZUVANJE."

        Catch exVoTmpProd As Exception
            ' Any exception, including one from ZemiVoProdazba or OdrediMarketiOE, ends the whole
            ' booking; the open transaction is rolled back and the reader closed, each in its own
            ' Try so a second failure cannot replace the message written below.
            If bImaTran Then
                Try
                    sqlTrans.Rollback()
                Catch
                End Try
            End If
            Try
                tekReader.Close()
            Catch excp As Exception
            End Try
            Me.TekstPoraki.Font = New Font(TekProm.fontTekNum, 10)
            JaviPrekinPredupr(True)
            TekstPoraki.Text &= "POSTAPKATA NE ZAVRSI" + vbCrLf + "Greska " & iGreska.ToString & ": " & exVoTmpProd.Message
        End Try

    End Sub

    ''' <summary>
    ''' Fills the header of the reused document object for one market and RDATUM: org unit, document
    ''' type, next number, date, account and price flags, with every other header field set to zero
    ''' or an empty string.
    ''' </summary>
    Private Sub SmestiVoBazaDokr(ByVal KojDokr As BazaDokr, ByVal KojTipDok As BazaTipDok, ByVal SifOE As String, ByVal DatRaskn As Date, ByVal Iznos As Decimal, ByVal wDanMagCena As String, ByVal wDanDokCena As String)

        ' The account is the first whitespace-separated token of the type's KoeKto; for example
        ' "1200 1300" gives "1200".
        Dim arrKoi() As String = KojTipDok.KoeKto.Trim.Split()

        With KojDokr
            .ForsNov = True
            .Sifra_oe = SifOE
            .Sifra_dok = KojTipDok.Sifra_Dok.ToString
            ' SledenBroj is called only after Sifra_oe and Sifra_dok have been set for this
            ' document.
            .Broj_dok = .SledenBroj()
            .Sifra_prim = ""
            .Imadodatna = ""
            .Broj_nal = 0
            ' Every document written by this form carries the fixed identifier "RASKN.KASA".
            .Identif_Br = "RASKN.KASA"
            .Ispratnica = ""
            .Opis = ""
            .Sifra_Kup = ""
            .Sifra_Obj = ""

            .Datum_dok = DatRaskn

            .Uces = 0
            .Kasa = 0
            .KasaPoDDV = 0
            .Rok = 0
            .Sifra_Pat = ""
            .SerBr = ""
            .Kto = arrKoi(0)
            .Kurs = 1
            .KojaVal = ""
            .Marza = 0
            .Magvr = 0
            .MagVrDan = 0
            .Danok1 = 0
            .Danok2 = 0
            .Pdanok1 = 0
            .Pdanok2 = 0
            .PTrosok = 0
            .DanDokCena = wDanDokCena
            .DanMagCena = wDanMagCena
            .CenaIznos = ""
            .ProcMarza = 0
            .TekstPosle = ""
            .TekstPred = ""
            .Kod_Danok = ""
        End With

    End Sub

    ''' <summary>
    ''' Merges export files into PRODAZBA. In file mode (RasknKasaPovF or RasknKasaPovObic equal to
    ''' "D") it walks every WProm*.txt file through the SledenFile label, otherwise it loads sFileDB
    ''' once. Each file is bulk loaded into TmpProd, rejected if TmpProd names articles missing from
    ''' KATART, and otherwise merged by inserting new keys and overwriting KOLIC on existing ones.
    ''' Returns False only when file mode finds no file; a load failure is shown in red but still
    ''' returns True.
    ''' </summary>
    Private Function ZemiVoProdazba() As Boolean
        Dim IsfiDB As String

        Dim Brojac As Integer = -1
        Dim rMax As Integer = 30
        ' Dir returns one name per call and an empty string when exhausted; the names are gathered
        ' into StarDBFile, which starts with 31 slots and grows by 10.
        Dim StarDBFile(rMax) As String

        Dim Proven As Boolean = True
        'Proveri dali postojat terminali sto imaat podatoci za slak vo frmProdaj
        Dim sWFile As String = PatekaRaskn & "WProm*.txt"

        IsfiDB = Dir(sWFile)

        While IsfiDB <> ""
            Brojac += 1
            If Brojac > rMax Then
                rMax += 10
                ReDim Preserve StarDBFile(rMax)
            End If
            StarDBFile(Brojac) = IsfiDB
            IsfiDB = Dir()
        End While
        ' Trims to the names found; with no file Brojac and rMax are both -1, which the file-mode
        ' check below reports.
        rMax = Brojac
        ReDim Preserve StarDBFile(rMax)
        Brojac = -1
SledenFile:
        ' Brojac is advanced before use, so the first pass takes StarDBFile(0) and every jump back
        ' here moves to the next name.
        If TekParam.RasknKasaPovF = "D" OrElse RasknKasaPovObic = "D" Then
            If rMax < 0 Then
                TekstPoraki.Text = "NEMA NI EDNA DATOTEKA"
                Return False
            End If
            Brojac += 1
            sFileDB = PatekaRaskn & StarDBFile(Brojac)
        End If

        Dim LoadOk As Boolean = True

        Try
            With cmdOdDB
                .Connection = cn
                .Transaction = sqlTrans
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Citaj_BulkPromet"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@BulkFile", sFileDB))
                .Parameters.Add(New SqlClient.SqlParameter("@BulkFieldTerminator", ","))
                ' VB strings have no escape sequences, so "\n" reaches the procedure as the two
                ' characters backslash and n.
                .Parameters.Add(New SqlClient.SqlParameter("@BulkRowTerminator", "\n"))
                .ExecuteNonQuery()
            End With
            TekstPoraki.Text &= "Zemeni podatoci od proda`ba vo TMP. od " & sFileDB.Replace(PatekaRaskn, "") & vbCrLf
            Application.DoEvents()
        Catch exVoTmpProd As Exception
            ' A failed load leaves LoadOk False, which skips the check and merge for this file;
            ' the loop still moves on to the next file.
            TekstPoraki.Text &= "Ne se zemeni podatoci od " & sFileDB & vbCrLf
            TekstPoraki.BackColor = Color.Red
            LoadOk = False
        End Try

        If LoadOk Then
            Proven = True
            Dim PrvProver As Boolean = True
            'Proveruvame dali ima slogovi vo promet so nepostoecki artikli
            Dim cmdProverArtNep As New SqlClient.SqlCommand
            With cmdProverArtNep
                .Connection = cn
                .CommandType = CommandType.Text
                ' Checks the freshly loaded TmpProd for article codes absent from KATART; every
                ' one found is appended to a single message line and blocks this file's merge.
                .CommandText = "SELECT SIFRA_ART FROM TmpProd WHERE SIFRA_ART NOT IN (SELECT SIFRA_ART FROM KATART)"
                tekReader = .ExecuteReader
            End With
            With tekReader
                While .Read
                    If PrvProver Then
                        TekstPoraki.Text &= vbCrLf & "Vo file " & sFileDB & " NE POSTOJAT ARTIKLITE "
                        PrvProver = False
                    Else
                        TekstPoraki.Text &= ", "
                    End If
                    Proven = False
                    TekstPoraki.Text &= Convert.ToString(.Item(0))
                End While
                .Close()
            End With
            ' The merge runs only when no unknown article was found in this file.
            If Proven Then
                With cmdOdDB
                    ' Inserts TmpProd rows whose key (market, article, BRKASA, DATUM, price) has
                    ' no PRODAZBA row yet; the IS NULL tests on the LEFT JOIN keep only unmatched
                    ' rows.
                    sCmdAzur = "INSERT INTO PRODAZBA " & _
                    "SELECT N.* FROM TmpProd N LEFT OUTER JOIN PRODAZBA P " & _
                    "ON N.SIFRA_MARK = P.SIFRA_MARK AND N.SIFRA_ART = P.SIFRA_ART AND N.BRKASA = P.BRKASA AND N.DATUM = P.DATUM AND N.CENA = P.CENA " & _
                    "WHERE P.SIFRA_MARK IS NULL AND P.BRKASA IS NULL AND P.SIFRA_ART IS NULL AND P.DATUM IS NULL AND P.CENA IS NULL"
                    .CommandType = CommandType.Text
                    .CommandText = sCmdAzur
                    .ExecuteNonQuery()
                    TekstPoraki.Text &= "Vneseni novi zapisi vo Proda`ba." + vbCrLf
                    Application.DoEvents()
                    ' Existing keys take the file's KOLIC while RKOLIC is kept, so re-sent data
                    ' becomes pending again: a row booked at KOLIC 5 = RKOLIC 5 that arrives as 7
                    ' leaves 2 pending for a type 100 document. Rows inserted just above match too
                    ' and receive the same value.
                    sCmdAzur = "UPDATE PRODAZBA SET KOLIC = T.KOLIC FROM TmpProd T, PRODAZBA P WHERE (T.SIFRA_MARK = P.SIFRA_MARK AND T.BRKASA = P.BRKASA AND T.SIFRA_ART = P.SIFRA_ART AND T.DATUM = P.DATUM AND T.CENA = P.CENA)"
                    .CommandType = CommandType.Text
                    .CommandText = sCmdAzur
                    .ExecuteNonQuery()
                    TekstPoraki.Text &= "Izmeneti stari zapisi vo Proda`ba." + vbCrLf
                    Application.DoEvents()
                End With
            End If

        End If
        ' Repeats for the next file until Brojac reaches the last index; outside file mode nothing
        ' repeats.
        If RasknKasaPovObic = "D" Then
            If Brojac <> rMax Then
                GoTo SledenFile
            End If
        ElseIf TekParam.RasknKasaPovF = "D" Then
            If Brojac <> rMax Then
                GoTo SledenFile
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Collects every market with pending rows into iSifMark and, for each, the SIFRA_OE of the
    ''' first ORGED row with that market into iSifOE. Returns False when any market has no ORGED
    ''' row; ByRef KojMarket then holds the last such market, because the loop keeps checking the
    ''' rest.
    ''' </summary>
    Private Function OdrediMarketiOE(ByRef KojMarket As String) As Boolean
        Dim wI As Integer
        Dim wSifMark As String

        OdrediMarketiOE = False

        With cmdOdDB

            ReDim iSifMark(50)
            ReDim iSifOE(50)
            sCmdAzur = "SELECT DISTINCT SIFRA_MARK FROM PRODAZBA WHERE KOLIC <> RKOLIC"
            .CommandType = CommandType.Text
            .CommandText = sCmdAzur
            .CommandTimeout = TekOpc.TimeOutGolem
            tekReader = .ExecuteReader
            wI = -1
            While tekReader.Read()
                wI += 1
                ' Both arrays grow together to wI + 50 so their indexes stay aligned.
                If wI > UBound(iSifMark) Then
                    ReDim Preserve iSifMark(wI + 50)
                    ReDim Preserve iSifOE(wI + 50)
                End If
                iSifMark(wI) = Convert.ToString(tekReader("Sifra_Mark"))
            End While
            tekReader.Close()

            OdrediMarketiOE = True
            ' With no pending rows wI is -1, both arrays become empty and the function returns
            ' True with nothing to book.
            ReDim Preserve iSifMark(wI)
            ReDim Preserve iSifOE(wI)


            For wI = 0 To UBound(iSifMark)
                wSifMark = iSifMark(wI)
                .CommandText = "SELECT SIFRA_OE FROM ORGED WHERE SIFRA_MARK = " & wSifMark
                .CommandTimeout = TekOpc.TimeOutGolem
                tekReader = .ExecuteReader
                If tekReader.Read() Then
                    iSifOE(wI) = Convert.ToString(tekReader("Sifra_oe"))
                Else
                    ' The market's iSifOE entry is left unset; the False result keeps
                    ' CistoRasknizi from reaching the booking loop.
                    oForm.staPrv.Panels(0).Text = resTek.GetStrRob("nepostoi") & " " _
                                                & resTek.GetStrRob("p-OE") & " za " & wSifMark
                    KojMarket = wSifMark
                    OdrediMarketiOE = False
                End If
                tekReader.Close()
            Next

        End With

    End Function

    ''' <summary>
    ''' Imports every WPopi*.txt file: the bulk procedure fills TmpLPopM, a file naming unknown
    ''' articles is skipped, and the org unit and date of the first TmpLPopM row identify the
    ''' BazaPopis record. Rows reach LPopis only when that record exists and is not closed, and only
    ''' for Broj values it does not already hold, so reading a file twice adds nothing the second
    ''' time.
    ''' </summary>
    Private Sub ZemiPopis()
        Dim Proven As Boolean = True
        Dim dDatPopis As Date
        Dim SemSifOE As Integer
        Dim IDPopis As Integer
        ' proveri dali postojat documenti za veka presmetani koi ne se osknizeni
        Dim TekPopis As New BazaPopis
        Dim Brojac As Integer = -1
        Dim rMax As Integer = 30
        Dim StarDBFile(rMax) As String

        Dim IsfiDB As String
        'Proveri dali postojat terminali sto imaat podatoci za slak vo frmProdaj


        Dim sWFile As String = PatekaRaskn & "WPopi*.txt"

        ' Same Dir collection as ZemiVoProdazba; with no files rMax is -1 and the file loop is
        ' skipped, though the heading line is still written.
        IsfiDB = Dir(sWFile)

        While IsfiDB <> ""
            Brojac += 1
            If Brojac > rMax Then
                rMax += 10
                ReDim Preserve StarDBFile(rMax)
            End If
            StarDBFile(Brojac) = IsfiDB
            IsfiDB = Dir()
        End While
        rMax = Brojac
        ReDim Preserve StarDBFile(rMax)
        Dim rPop As Integer

        Dim VrednostiPopisi() As Integer
        Dim DimenziiPop As Integer

        '- Ovde prevzemi popisi

        TekstPoraki.Text &= vbCrLf & vbCrLf & "PREVZEMAWE NA POPISITE" + vbCrLf

        For Brojac = 0 To rMax

            ' Per-file state is reset so an org unit, IDPopis or check result from the previous
            ' file cannot carry into this one.
            SemSifOE = 0
            IDPopis = 0
            rPop = -1
            Proven = True

            With cmdOdDB
                .Connection = cn
                .Transaction = sqlTrans
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Citaj_BulkPopis"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@BulkFile", PatekaRaskn & StarDBFile(Brojac)))
                .Parameters.Add(New SqlClient.SqlParameter("@BulkFieldTerminator", ","))
                .Parameters.Add(New SqlClient.SqlParameter("@BulkRowTerminator", "\n"))

                .CommandTimeout = TekOpc.TimeOutGolem

                ' There is no fallback loader here as there is for WNara and WKart files, and no
                ' Try, so a load failure leaves ZemiPopis with an exception.
                .ExecuteNonQuery()
                TekstPoraki.Text &= vbCrLf & "Zemeni podatoci od popis vo TMP. od " & StarDBFile(Brojac).Replace(PatekaRaskn, "") & vbCrLf
                Application.DoEvents()
            End With

            'Proveruvame dali ima slogovi vo promet so nepostoecki artikli
            Dim cmdProverArtNep As New SqlClient.SqlCommand
            With cmdProverArtNep
                .Connection = cn
                .CommandType = CommandType.Text
                .CommandText = "SELECT SIFRA_ART FROM TmpLPopM WHERE SIFRA_ART NOT IN (SELECT SIFRA_ART FROM KATART)"
                .CommandTimeout = TekOpc.TimeOutGolem
                tekReader = .ExecuteReader
            End With
            With tekReader
                While .Read
                    ' Proven is reset for each file. Only a file that reports unknown articles is
                    ' skipped.
                    If Proven Then
                        TekstPoraki.Text &= "NE POSTOJAT ARTIKLITE "
                    Else
                        TekstPoraki.Text &= ", "
                    End If
                    Proven = False
                    TekstPoraki.Text &= Convert.ToString(.Item(0))
                End While
                .Close()
            End With

            If Proven = False Then
                TekstPoraki.Text &= vbCrLf

            Else
                With cmdOdDB
                    ' Only the first row is read: the whole file is treated as belonging to one
                    ' org unit and one date.
                    sCmdAzur = "SELECT TOP 1 Sifra_OE, Datum FROM TmpLPopM"
                    .CommandType = CommandType.Text
                    .CommandText = sCmdAzur
                    .CommandTimeout = TekOpc.TimeOutGolem
                    tekReader = .ExecuteReader
                End With

                If tekReader.Read Then
                    SemSifOE = Konv.ObjVoInt(tekReader("Sifra_Oe"))
                    dDatPopis = Konv.ObjVoDate(tekReader("Datum"))
                End If
                tekReader.Close()

                ' SemSifOE stays 0 when TmpLPopM is empty or its org unit converts to 0 or less,
                ' and the file is then passed over with a message.
                If SemSifOE <= 0 Then
                    TekstPoraki.Text &= "Proverka na nov popis (nema)." + vbCrLf
                Else

                    ' The record is looked up by setting Datum and Sifra_OE; only a state of
                    ' DefiniranOdBaza supplies an IDPopis.
                    TekPopis.Odnovo()
                    TekPopis.Datum = dDatPopis
                    TekPopis.Sifra_OE = SemSifOE.ToString

                    If TekPopis.SostObj = SostDataObj.DefiniranOdBaza Then
                        IDPopis = TekPopis.IDPopis
                    End If
                    ' A missing record is only a pink warning, unless an earlier error has already
                    ' turned the box red.
                    If IDPopis = 0 Then
                        TekstPoraki.Text &= "Popisot za org.ed. " & SemSifOE.ToString & " od " & dDatPopis.ToString & " ne e otvoren" + vbCrLf
                        JaviPrekinPredupr(False)
                    End If
                    If IDPopis > 0 Then
                        ' A closed record is reported and IDPopis is reset to 0, which also skips
                        ' the Broj query and the insert below.
                        If TekPopis.Zatvoren = "D" Then
                            TekstPoraki.Text &= "Popisot za org.ed. " & SemSifOE.ToString & " od " & dDatPopis.ToString & " e zatvoren" + vbCrLf
                            JaviPrekinPredupr(False)
                            IDPopis = 0
                        End If
                    End If

                    If IDPopis > 0 Then
                        With cmdOdDB
                            ' Broj values already stored for this IDPopis; they become the
                            ' exclusion list of the insert.
                            sCmdAzur = "SELECT DISTINCT Broj FROM LPopis WHERE IDPopis = " & IDPopis
                            .CommandType = CommandType.Text
                            .CommandText = sCmdAzur
                            tekReader = .ExecuteReader
                        End With

                        rPop = -1
                        DimenziiPop = 20
                        ReDim VrednostiPopisi(DimenziiPop)
                        While tekReader.Read
                            rPop += 1
                            ' Grows by 10 once rPop reaches the bound: with DimenziiPop 20, the
                            ' value at index 20 raises it to 30.
                            If rPop >= DimenziiPop Then
                                DimenziiPop += 10
                                ReDim Preserve VrednostiPopisi(DimenziiPop)
                            End If
                            VrednostiPopisi(rPop) = Konv.ObjVoInt(tekReader(0))
                        End While
                        tekReader.Close()
                        ' Trims to the values read; with none rPop is -1 and the insert below gets
                        ' no WHERE clause.
                        DimenziiPop = rPop
                        ReDim Preserve VrednostiPopisi(DimenziiPop)

                    End If

                End If

                If IDPopis > 0 Then
                    sCmdAzur = "INSERT INTO LPopis (IDPopis, Broj, Sifra_Art, Popis) SELECT " & IDPopis & _
                        " AS IDPopiS, Broj, Sifra_Art, KOlic as Popis FROM TmpLPopM "
                    If rPop > -1 Then
                        Dim DodPop As String = ""
                        For rPop = 0 To DimenziiPop
                            If DodPop <> "" Then DodPop &= ", "
                            DodPop &= VrednostiPopisi(rPop).ToString
                        Next
                        ' Example: stored Broj values 1 and 3 give WHERE Broj NOT IN (1, 3), so
                        ' only the file's other Broj values are inserted, each with KOlic written
                        ' into the Popis column.
                        sCmdAzur &= "WHERE Broj NOT IN (" & DodPop & ")"
                    End If
                    With cmdOdDB
                        .CommandType = CommandType.Text
                        .CommandText = sCmdAzur
                        .ExecuteNonQuery()
                        TekstPoraki.Text &= "Vneseni novi zapisi vo popisni listi." + vbCrLf
                        Application.DoEvents()
                    End With
                End If

            End If
        Next

    End Sub

    ''' <summary>
    ''' Drops the global temp table used by the WNara loaders; any error, such as the table not
    ''' existing, is swallowed so it can be called before every load.
    ''' </summary>
    Private Sub BrisiTmpNar()
        Try
            With cmdOdDB
                sCmdAzur = "DROP TABLE ##TmpNarac"
                .CommandType = CommandType.Text
                .CommandText = sCmdAzur
                .ExecuteNonQuery()
            End With
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Prepares cmdNekoj for a WNara loader: stored-procedure type plus file path and terminator
    ''' parameters. The caller sets CommandText afterwards to choose which procedure runs.
    ''' </summary>
    Private Sub NapolniParamNar(ByVal sIme As String, ByVal cmdNekoj As SqlClient.SqlCommand)

        With cmdNekoj
            .Connection = cn
            .Transaction = sqlTrans
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@BulkFile", PatekaRaskn & sIme))
            .Parameters.Add(New SqlClient.SqlParameter("@BulkFieldTerminator", ","))
            .Parameters.Add(New SqlClient.SqlParameter("@BulkRowTerminator", "\n"))
        End With

    End Sub


    ''' <summary>
    ''' Imports every WNara*.txt file into ##TmpNarac, skips a file whose rows name articles missing
    ''' from KATART, then builds and saves one BazaNaracki per distinct (Sifra_OE, Broj_Nar) pair
    ''' with its lines priced from LanveNex. A record the database already holds with a Realiziran
    ''' value other than blank or "N" is reported and not saved.
    ''' </summary>
    Private Sub ZemiNaracki()

        Dim Proven As Boolean = True
        Dim MnogoZborovi As Boolean
        Dim rdNaracki As SqlClient.SqlDataReader
        Dim IsfiDB As String
        Dim datNar As Date

        ' proveri dali postojat documenti za veka presmetani koi ne se osknizeni
        Dim Brojac As Integer = -1
        Dim rPrginv As Integer
        Dim redStav As Integer
        Dim rMax As Integer = 30
        Dim StarDBFile(rMax) As String
        Dim Greska As Greski

        Dim sWFile As String = PatekaRaskn & "WNara*.txt"

        IsfiDB = Dir(sWFile)

        'Proveri dali postojat terminali sto imaat podatoci za slak vo "WNaracki.TxT"
        While IsfiDB <> ""
            Brojac += 1
            If Brojac > rMax Then
                rMax += 10
                ReDim Preserve StarDBFile(rMax)
            End If
            StarDBFile(Brojac) = IsfiDB
            IsfiDB = Dir()
        End While

        rMax = Brojac
        ReDim Preserve StarDBFile(rMax)

        ' With no files nothing is written, not even the heading.
        If rMax < 0 Then Exit Sub

        Dim lNarac() As Narac
        Dim tPopust As String
        Dim tCena As Decimal

        TekstPoraki.Text &= vbCrLf & vbCrLf & "PREVZEMAWE NA NARA^KI" + vbCrLf
        Dim ImPoleOpis As Boolean = False

        ' Each file starts by dropping ##TmpNarac so that no rows from the previous file remain.
        For Brojac = 0 To rMax
            ' Ova pole Opis1, vo slucaj doka ne postoi vo tabelata TmpNarac podole

            BrisiTmpNar()
            Proven = True

            With cmdOdDB
                ImPoleOpis = True
                ' The first loader expects an Opis1 column; on any exception the table is dropped
                ' and the loader without it runs, with ImPoleOpis False so the lines get an empty
                ' STImeMat. An exception from the second loader is not caught here.
                Try
                    NapolniParamNar(StarDBFile(Brojac), cmdOdDB)
                    .CommandText = "sp_Citaj_BulkNaracki"
                    .ExecuteNonQuery()
                Catch
                    BrisiTmpNar()
                    NapolniParamNar(StarDBFile(Brojac), cmdOdDB)
                    .CommandText = "sp_Citaj_BulkNaracki_BezOpis"
                    .ExecuteNonQuery()
                    ImPoleOpis = False
                End Try
                TekstPoraki.Text &= vbCrLf & "Zemeni podatoci od nara~ka vo TMP. od " & StarDBFile(Brojac).Replace(PatekaRaskn, "") & vbCrLf
                Application.DoEvents()
            End With

            'Proveruvame dali ima slogovi vo promet so nepostoeĉki artikli
            Dim cmdProverArtNep As New SqlClient.SqlCommand
            With cmdProverArtNep
                .Connection = cn
                .CommandType = CommandType.Text
                ' DISTINCT lists each unknown article once even when several lines use it.
                .CommandText = "SELECT DISTINCT SIFRA_ART FROM ##TmpNarac WHERE SIFRA_ART NOT IN (SELECT SIFRA_ART FROM KATART)"
                tekReader = .ExecuteReader
            End With
            With tekReader
                While .Read
                    ' Proven is reset for each file. Only a file that reports unknown articles is
                    ' skipped.
                    If Proven Then
                        TekstPoraki.Text &= "NE POSTOJAT ARTIKLITE "
                    Else
                        TekstPoraki.Text &= ", "
                    End If
                    Proven = False
                    TekstPoraki.Text &= Convert.ToString(.Item(0))
                End While
                .Close()
            End With

            If Proven = False Then
                TekstPoraki.Text &= vbCrLf
            Else

                'Proveri dali ima vo Vezni zapisi za slucaj doka Vezni zap > 2
                rPrginv = -1
                Dim RedOE As Integer = 10
                ReDim lNarac(RedOE)
                With cmdOdDB
                    ' Each distinct org unit and Broj_Nar becomes one BazaNaracki; lNarac starts
                    ' with 11 slots and grows by 10.
                    sCmdAzur = "SELECT DISTINCT Sifra_OE, Broj_Nar FROM ##TmpNarac"
                    .CommandType = CommandType.Text
                    .CommandText = sCmdAzur
                    tekReader = .ExecuteReader
                End With

                While tekReader.Read

                    rPrginv += 1
                    If rPrginv > RedOE Then
                        RedOE += 10
                        ReDim Preserve lNarac(RedOE)
                    End If
                    lNarac(rPrginv).Sifra_OE = Konv.ObjVoStr(tekReader("Sifra_Oe"))
                    lNarac(rPrginv).Broj_Nar = Konv.ObjVoStr(tekReader("Broj_Nar"))
                End While
                tekReader.Close()
                RedOE = rPrginv
                ReDim Preserve lNarac(RedOE)
                ' An empty ##TmpNarac leaves rPrginv at -1 and produces only a message.
                If rPrginv < 0 Then
                    TekstPoraki.Text &= "Proverka na nova nara~ka (nema)." + vbCrLf
                Else
                    'Sega vgraduvame vrednosti vo Dokrab, vo eden tekst dok samo trgovski, bez Naracki
                    Dim MojaBNar As New BazaNaracki
                    ' MnogoZborovi stays True, so datNar is overwritten by every line read and
                    ' each record takes the Datum_Nar of its last line.
                    MnogoZborovi = True
                    For rPrginv = 0 To RedOE

                        redStav = -1
                        Dim maksRedStav As Integer = 60
                        Dim iStavr(maksRedStav) As StaNaracki

                        With cmdOdDB
                            .CommandType = CommandType.Text
                            ' The two parameters limit the lines to one pair; the INNER JOINs to
                            ' KatArt and Tarifi drop lines whose article or tariff is missing,
                            ' while LanveNex is optional.
                            .CommandText = "SELECT N.*, S.Cena, S.DanCena, T.Sifra_Tar, T.ProcOsn FROM ##TmpNarac N " & _
                            "LEFT OUTER JOIN LanveNex S ON N.Sifra_Art=S.Sifra_Art AND N.Sifra_OE=S.Sifra_OE INNER JOIN KatArt A ON N.Sifra_Art=A.Sifra_Art INNER JOIN Tarifi T ON A.Sifra_Tar = T.Sifra_Tar " & _
                            "WHERE N.Sifra_OE = @SifOE AND N.Broj_Nar = @BrojNar"
                            .Parameters.Clear()
                            .Parameters.AddWithValue("@SifOE", lNarac(rPrginv).Sifra_OE)
                            .Parameters.AddWithValue("@BrojNar", lNarac(rPrginv).Broj_Nar)
                            rdNaracki = .ExecuteReader()
                        End With

                        With rdNaracki
                            While .Read
                                If MnogoZborovi Then datNar = Convert.ToDateTime(.Item("Datum_Nar"))

                                redStav = redStav + 1
                                If redStav > maksRedStav Then
                                    maksRedStav += 20
                                    ReDim Preserve iStavr(maksRedStav)
                                End If

                                tPopust = Konv.ObjVoStr(.Item("DanCena"))
                                tCena = Konv.ObjVoDec(.Item("Cena"))

                                iStavr(redStav).STSifra_Art = Convert.ToString(.Item("Sifra_Art"))
                                iStavr(redStav).STDanDokCena = "D"
                                iStavr(redStav).STDanMagCena = "D"
                                iStavr(redStav).STDokCena = tCena
                                ' The LanveNex price serves as both document and stock price, with
                                ' both price flags fixed at "D".
                                iStavr(redStav).STMagCena = tCena
                                iStavr(redStav).STKolic = Konv.ObjVoDec(.Item("Kolic"))
                                iStavr(redStav).STRBr = redStav + 1
                                iStavr(redStav).STPTar = Convert.ToString(.Item("Sifra_Tar"))
                                iStavr(redStav).STPOsn = Convert.ToDecimal(.Item("ProcOsn"))
                                iStavr(redStav).STPOsnPren = Convert.ToDecimal(.Item("ProcOsn"))
                                iStavr(redStav).STCenaIznos = "N"
                                iStavr(redStav).STImeArt = ""
                                ' Opis1 is read only when the first loader succeeded, because only
                                ' then does ##TmpNarac carry that column.
                                If ImPoleOpis Then iStavr(redStav).STImeMat = Konv.ObjVoStr(.Item("Opis1")) Else iStavr(redStav).STImeMat = ""
                                iStavr(redStav).STCarProc = 0
                                iStavr(redStav).STDrugiTros = 0
                                iStavr(redStav).STTekNabC = 0
                                iStavr(redStav).STDokNabC = 0
                                iStavr(redStav).STEdMera = ""
                                iStavr(redStav).STKutijaBr = ""
                                iStavr(redStav).STLokacija = ""
                                iStavr(redStav).STKontrSer = ""
                                iStavr(redStav).STMarzaGol = 0
                                iStavr(redStav).STMarzaMal = 0
                                iStavr(redStav).STSEdmera = ""
                                iStavr(redStav).STKatDogCena = 0
                            End While
                            .Close()
                        End With

                        ' Trims the lines; a pair whose lines were all dropped by the joins ends
                        ' with an empty Stavki array.
                        maksRedStav = redStav
                        ReDim Preserve iStavr(maksRedStav)
                        MojaBNar.Sifra_oe = lNarac(rPrginv).Sifra_OE
                        ' The record type comes from DefTipNarRaskn when it is positive, otherwise
                        ' from the fixed "940".
                        If TekParam.DefTipNarRaskn > 0 Then
                            MojaBNar.Sifra_Nar = TekParam.DefTipNarRaskn.ToString
                        Else
                            MojaBNar.Sifra_Nar = "940"
                        End If

                        MojaBNar.Broj_Nar = lNarac(rPrginv).Broj_Nar
                        MojaBNar.Datum_dok = datNar
                        MojaBNar.DanDokCena = "D"
                        MojaBNar.DanMagCena = "D"
                        MojaBNar.CenaIznos = "N"
                        MojaBNar.Stavki = iStavr

                        ' Nothing is saved while the object reports Nedefiniran; one loaded from
                        ' the database with a Realiziran value other than blank or "N" is reported
                        ' and left untouched.
                        If MojaBNar.SostObj <> SostDataObj.Nedefiniran Then
                            If MojaBNar.SostObj = SostDataObj.DefiniranOdBaza AndAlso MojaBNar.Realiziran.Trim <> "" AndAlso MojaBNar.Realiziran <> "N" Then
                                TekstPoraki.Text &= "Ne e vnesena naracka (realiz) " & lNarac(rPrginv).Sifra_OE & "/" & lNarac(rPrginv).Broj_Nar & vbCrLf
                            ElseIf MojaBNar.Zacuvaj(Greska) Then
                                TekstPoraki.Text &= "Vnesena naracka " & lNarac(rPrginv).Sifra_OE & "/" & lNarac(rPrginv).Broj_Nar & vbCrLf
                            Else
                                TekstPoraki.Text &= "Ne e vnesena naracka " & lNarac(rPrginv).Sifra_OE & "/" & lNarac(rPrginv).Broj_Nar & vbCrLf
                            End If
                        End If
                        Application.DoEvents()
                    Next rPrginv
                End If

            End If

            ' The temp table is dropped again after each file, with errors swallowed.
            Try
                With cmdOdDB
                    sCmdAzur = "DROP TABLE ##TmpNarac"
                    .CommandType = CommandType.Text
                    .CommandText = sCmdAzur
                    .ExecuteNonQuery()
                End With
            Catch

            End Try

        Next

    End Sub

    ''' <summary>
    ''' Imports every WFisk*.txt file into ##TmpFisk and saves one BazaFiskProm per row that has a
    ''' non-blank Sifra_OE. The KojaFirma parameter picks between two loader procedures and, for its
    ''' one special value, seven extra columns that are read and saved.
    ''' </summary>
    Private Sub ZemiFiskPromet()


        ' proveri dali postojat documenti za veka presmetani koi ne se osknizeni
        Dim rdFisk As SqlClient.SqlDataReader
        Dim Brojac As Integer = -1
        Dim rPrginv As Integer
        Dim rMax As Integer = 30
        Dim RedOE As Integer
        Dim sSpecFirms As String = TekParam.ZemiStr("KojaFirma").Trim

        Dim IsfiDB As String
        Dim sWFile As String = PatekaRaskn & "WFisk*.txt"
        Dim Greska As Greski
        Dim StarDBFile(rMax) As String

        IsfiDB = Dir(sWFile)

        'Proveri dali postojat terminali sto imaat podatoci za slak vo "WNaracki.TxT"
        While IsfiDB <> ""
            Brojac += 1
            If Brojac > rMax Then
                rMax += 10
                ReDim Preserve StarDBFile(rMax)
            End If
            StarDBFile(Brojac) = IsfiDB
            IsfiDB = Dir()
        End While

        rMax = Brojac
        ReDim Preserve StarDBFile(rMax)

        ' With no files nothing is written, not even the heading.
        If rMax < 0 Then Exit Sub

        Dim lFiskal() As FiskPromet
        Dim SemSifOE As String

        TekstPoraki.Text &= vbCrLf & vbCrLf & "PREVZEMAWE NA PROMET OD FISK.PRINTER" + vbCrLf

        For Brojac = 0 To rMax

            With cmdOdDB
                .Connection = cn
                .Transaction = sqlTrans
                .CommandType = CommandType.StoredProcedure
                ' The special KojaFirma value has its own loader because its rows carry the extra
                ' columns Danok1 to DrugIzlez read below.
                If sSpecFirms = "VIOLA" Then
                    .CommandText = "sp_Citaj_BulkFisk_Vio"
                Else
                    .CommandText = "sp_Citaj_BulkFisk"
                End If
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@BulkFile", PatekaRaskn & StarDBFile(Brojac)))
                .Parameters.Add(New SqlClient.SqlParameter("@BulkFieldTerminator", ","))
                .Parameters.Add(New SqlClient.SqlParameter("@BulkRowTerminator", "\n"))
                .ExecuteNonQuery()
                TekstPoraki.Text &= vbCrLf & "Zemeni podatoci od Fisk. vo TMP. od " & StarDBFile(Brojac).Replace(PatekaRaskn, "") & vbCrLf
                Application.DoEvents()
            End With

            '- Ovde SmestiVoBaza
            rPrginv = -1
            ' All rows are buffered into lFiskal (31 slots, growing by 10) before any save, so the
            ' reader is closed before BazaFiskProm touches the database.
            RedOE = 30
            ReDim lFiskal(RedOE)
            With cmdOdDB
                .CommandType = CommandType.Text
                .CommandText = "SELECT * FROM ##TmpFisk "
                rdFisk = .ExecuteReader
            End With

            With rdFisk
                While .Read

                    SemSifOE = Konv.ObjVoStr(.Item("Sifra_OE")).Trim
                    ' Rows with a blank org unit are skipped and take no slot.
                    If SemSifOE <> "" Then
                        rPrginv += 1
                        If rPrginv > RedOE Then
                            RedOE += 10
                            ReDim Preserve lFiskal(RedOE)
                        End If
                        lFiskal(rPrginv).Datum = Konv.ObjVoDate(.Item("Datum_Dok"))
                        lFiskal(rPrginv).SifOE = SemSifOE
                        lFiskal(rPrginv).BrKasa = Konv.ObjVoInt(.Item("BrKasa"))
                        lFiskal(rPrginv).Tar1 = Konv.ObjVoDec(.Item("Tar1"))
                        lFiskal(rPrginv).Tar2 = Konv.ObjVoDec(.Item("Tar2"))
                        lFiskal(rPrginv).Tar0 = Konv.ObjVoDec(.Item("Tar0"))
                        lFiskal(rPrginv).Gotovina = Konv.ObjVoDec(.Item("Gotovina"))
                        lFiskal(rPrginv).Cek = Konv.ObjVoDec(.Item("Cek"))
                        lFiskal(rPrginv).Kredit = Konv.ObjVoDec(.Item("Kredit"))
                        If sSpecFirms = "VIOLA" Then
                            lFiskal(rPrginv).Danok1 = Konv.ObjVoDec(.Item("Danok1"))
                            lFiskal(rPrginv).Danok2 = Konv.ObjVoDec(.Item("Danok2"))
                            lFiskal(rPrginv).Promet = Konv.ObjVoDec(.Item("Promet"))
                            lFiskal(rPrginv).Predadeno = Konv.ObjVoDec(.Item("Predadeno"))
                            lFiskal(rPrginv).Pocetno = Konv.ObjVoDec(.Item("Pocetno"))
                            lFiskal(rPrginv).Ostaveno = Konv.ObjVoDec(.Item("Ostaveno"))
                            lFiskal(rPrginv).DrugIzlez = Konv.ObjVoDec(.Item("DrugIzlez"))
                        End If
                        lFiskal(rPrginv).Br_Smetki = Konv.ObjVoInt(.Item("Br_Smetki"))
                        lFiskal(rPrginv).Linii = Konv.ObjVoInt(.Item("Linii"))
                    End If
                End While
                .Close()
            End With
            ' Trims to the rows kept; with none, RedOE is -1 and the save loop is skipped.
            RedOE = rPrginv
            ReDim Preserve lFiskal(RedOE)

            'Sega vgraduvame vrednosti vo Dokrab, vo eden tekst dok samo trgovski, bez Fiskalnii
            For rPrginv = 0 To RedOE

                ' A new object per row, so no values carry over from one row to the next.
                Dim MojBFisk As New BazaFiskProm
                With MojBFisk
                    .Datum = lFiskal(rPrginv).Datum
                    .Sifra_OE = lFiskal(rPrginv).SifOE
                    .BrKasa = lFiskal(rPrginv).BrKasa
                    .Tar1 = lFiskal(rPrginv).Tar1
                    .Tar2 = lFiskal(rPrginv).Tar2
                    .Tar0 = lFiskal(rPrginv).Tar0
                    .Gotovina = lFiskal(rPrginv).Gotovina
                    .Cek = lFiskal(rPrginv).Cek
                    .Kredit = lFiskal(rPrginv).Kredit
                    ' POsn1 and POsn2 are fixed at 18 and 5 for every row rather than read from
                    ' the file.
                    .POsn1 = 18
                    .POsn2 = 5
                    .Br_Smetki = lFiskal(rPrginv).Br_Smetki
                    .Linii = lFiskal(rPrginv).Linii
                    If sSpecFirms = "VIOLA" Then
                        .Danok1 = lFiskal(rPrginv).Danok1
                        .Danok2 = lFiskal(rPrginv).Danok2
                        .Promet = lFiskal(rPrginv).Promet
                        .Predadeno = lFiskal(rPrginv).Predadeno
                        .Pocetno = lFiskal(rPrginv).Pocetno
                        .OstVoKasa = lFiskal(rPrginv).Ostaveno
                        .Dr_Izlezi = lFiskal(rPrginv).DrugIzlez
                    End If

                    ' Saved only when the object is not Nedefiniran after its fields are set; each
                    ' result line names the org unit and the date.
                    If Not .SostObj = SostDataObj.Nedefiniran Then
                        If .Zacuvaj(Greska) Then
                            TekstPoraki.Text &= "Vnesen fiskalen promet "
                        Else
                            TekstPoraki.Text &= "Ne e vnesen fiskalen promet "
                        End If
                        TekstPoraki.Text &= lFiskal(rPrginv).SifOE & "-" & lFiskal(rPrginv).Datum & vbCrLf
                    End If
                End With
            Next rPrginv

            ' Drops ##TmpFisk after each file, with errors swallowed.
            Try
                With cmdOdDB
                    sCmdAzur = "DROP TABLE ##TmpFisk"
                    .CommandType = CommandType.Text
                    .CommandText = sCmdAzur
                    .ExecuteNonQuery()
                End With
            Catch

            End Try

            Application.DoEvents()
        Next

    End Sub

    ''' <summary>
    ''' Imports every WKart*.txt file into ##TmpKartKorProm and appends its rows to KartProm. Each
    ''' row takes Sifra_Kup from the KartKor row with the same Sifra_Kor, and rows whose key already
    ''' exists in KartProm are left out, so a file can be read again without duplicating entries.
    ''' </summary>
    Private Sub ZemiKartKorProm()
        ' proveri dali postojat documenti za veka presmetani koi ne se osknizeni
        Dim Brojac As Integer = -1
        Dim imaKlubDolzi As Boolean
        Dim rMax As Integer = 30
        ' With korsooe "D" the KartKor match also requires the same Sifra_OE.
        Dim sSifOE As String = TekParam.ZemiStr("korsooe")

        Dim IsfiDB As String
        Dim sWFile As String = PatekaRaskn & "WKart*.txt"
        Dim StarDBFile(rMax) As String

        IsfiDB = Dir(sWFile)

        'Proveri dali postojat terminali sto imaat podatoci za slak vo "WNaracki.TxT"
        While IsfiDB <> ""
            Brojac += 1
            If Brojac > rMax Then
                rMax += 10
                ReDim Preserve StarDBFile(rMax)
            End If
            StarDBFile(Brojac) = IsfiDB
            IsfiDB = Dir()
        End While

        rMax = Brojac
        ReDim Preserve StarDBFile(rMax)

        If rMax < 0 Then Exit Sub

        Dim pronaso As Boolean

        TekstPoraki.Text &= vbCrLf & vbCrLf & "PREVZEMAWE NA PROMET ZA KORISNICI" + vbCrLf

        For Brojac = 0 To rMax

            BrisiTmpKartProm()

            pronaso = True

            With cmdOdDB
                imaKlubDolzi = True
                ' The first loader expects a KlubDolzi column; on any exception the temp table is
                ' dropped and the loader without it runs, and imaKlubDolzi False then leaves
                ' KlubDolzi out of the insert.
                Try
                    NapolniParamKartProm(StarDBFile(Brojac), cmdOdDB)
                    .CommandText = "sp_Citaj_BulkKartKor"
                    .ExecuteNonQuery()
                Catch
                    BrisiTmpKartProm()
                    NapolniParamKartProm(StarDBFile(Brojac), cmdOdDB)
                    .CommandText = "sp_Citaj_BulkKartKor_BezKlubDolzi"
                    .ExecuteNonQuery()
                    imaKlubDolzi = False
                End Try
                TekstPoraki.Text &= vbCrLf & "Zemeni podatoci od Kartici vo TMP. od " & StarDBFile(Brojac).Replace(PatekaRaskn, "") & vbCrLf
                Application.DoEvents()
            End With

            If pronaso Then

                With cmdOdDB
                    ' The column list and the SELECT list are built in parallel, so KlubDolzi
                    ' lands in both or in neither.
                    sCmdAzur = "INSERT INTO KartProm (Sifra_Mark, Sifra_OE, Broj_Ska, Sifra_Kor, Sifra_Nac, Datum_Ska, Dolzi, Pobaruva, FraUpl, Sifra_Kup"
                    If imaKlubDolzi Then sCmdAzur &= ", KlubDolzi"
                    sCmdAzur &= ") SELECT T.Sifra_Mark, T.Sifra_OE, T.Broj_Ska, T.Sifra_Kor, T.Sifra_Nac, T.Datum_Ska, T.Dolzi, T.Pobaruva, T.FraUpl, KK.Sifra_Kup"
                    If imaKlubDolzi Then sCmdAzur &= ", T.KlubDolzi"
                    sCmdAzur &= " FROM ##TmpKartKorProm T INNER JOIN KartKor KK ON T.Sifra_Kor=KK.Sifra_Kor"
                    If sSifOE = "D" Then sCmdAzur &= " AND T.Sifra_OE=KK.Sifra_OE "
                    ' A row is kept only if no KartProm row matches it on Sifra_OE, Sifra_Mark,
                    ' Broj_Ska, Sifra_Kor, Sifra_Nac and Datum_Ska; rows with no matching KartKor
                    ' are already dropped by the INNER JOIN.
                    sCmdAzur &= " LEFT OUTER JOIN KartProm K ON T.Sifra_OE=K.Sifra_OE " & _
                    "AND T.Sifra_Mark=K.Sifra_Mark AND T.Broj_Ska=K.Broj_Ska AND T.Sifra_Kor=K.Sifra_Kor AND T.Sifra_Nac=K.Sifra_Nac AND T.Datum_Ska=K.Datum_Ska " & _
                    "WHERE K.Sifra_OE IS NULL AND K.Sifra_Mark IS NULL AND K.Broj_Ska IS NULL AND K.Sifra_Kor IS NULL AND K.Sifra_Nac IS NULL AND K.Datum_Ska IS NULL "
                    .CommandType = CommandType.Text
                    .CommandText = sCmdAzur
                    .ExecuteNonQuery()
                    TekstPoraki.Text &= "Vneseni novi zapisi vo Kartici." + vbCrLf
                    Application.DoEvents()
                End With

            End If
            Application.DoEvents()
        Next

    End Sub
    ''' <summary>
    ''' Same parameter setup as NapolniParamNar, used for the WKart loaders; the caller sets
    ''' CommandText afterwards.
    ''' </summary>
    Private Sub NapolniParamKartProm(ByVal sIme As String, ByVal cmdNekoj As SqlClient.SqlCommand)

        With cmdNekoj
            .Connection = cn
            .Transaction = sqlTrans
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@BulkFile", PatekaRaskn & sIme))
            .Parameters.Add(New SqlClient.SqlParameter("@BulkFieldTerminator", ","))
            .Parameters.Add(New SqlClient.SqlParameter("@BulkRowTerminator", "\n"))
        End With

    End Sub

    ''' <summary>
    ''' Drops ##TmpKartKorProm, ignoring errors such as the table not existing, so it can run before
    ''' every load.
    ''' </summary>
    Private Sub BrisiTmpKartProm()
        Try
            With cmdOdDB
                sCmdAzur = "DROP TABLE ##TmpKartKorProm"
                .CommandType = CommandType.Text
                .CommandText = sCmdAzur
                .ExecuteNonQuery()
            End With
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Imports every WGB*.txt file into TmpProdKontrSer and replaces matching ProdKontrSer rows:
    ''' for the market of the first temp row, every stored row on a date present in the file is
    ''' deleted, then all temp rows are inserted. Reloading the same file therefore replaces its
    ''' rows instead of doubling them.
    ''' </summary>
    Private Sub ZemiProdKontrSer()


        ' proveri dali postojat documenti za veka presmetani koi ne se osknizeni
        Dim Brojac As Integer = -1
        Dim rMax As Integer = 30
        Dim IsfiDB As String
        Dim sWFile As String = PatekaRaskn & "WGB*.txt"
        Dim StarDBFile(rMax) As String
        Dim SemMarket As Integer

        IsfiDB = Dir(sWFile)

        'Proveri dali postojat terminali sto imaat podatoci za slak vo "WPromKon.TxT"
        While IsfiDB <> ""
            Brojac += 1
            If Brojac > rMax Then
                rMax += 10
                ReDim Preserve StarDBFile(rMax)
            End If
            StarDBFile(Brojac) = IsfiDB
            IsfiDB = Dir()
        End While

        rMax = Brojac
        ReDim Preserve StarDBFile(rMax)

        ' With no files nothing is written.
        If rMax < 0 Then Exit Sub

        TekstPoraki.Text &= vbCrLf & vbCrLf & "PREVZEMAWE NA PRODAZBA SO BROEVI" + vbCrLf

        For Brojac = 0 To rMax

            With cmdOdDB
                .Connection = cn
                .Transaction = sqlTrans
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Citaj_BulkProdSoKontr"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@BulkFile", PatekaRaskn & StarDBFile(Brojac)))
                .Parameters.Add(New SqlClient.SqlParameter("@BulkFieldTerminator", ","))
                .Parameters.Add(New SqlClient.SqlParameter("@BulkRowTerminator", "\n"))
                .ExecuteNonQuery()
                TekstPoraki.Text &= vbCrLf & "Zemeni podatoci za Kontr.ser. vo TMP. od " & StarDBFile(Brojac).Replace(PatekaRaskn, "") & vbCrLf
                Application.DoEvents()
            End With

            'Proveri dali ima Market ...
            Dim cmdZaMarket As New SqlClient.SqlCommand("SELECT TOP 1 Sifra_Mark FROM TmpProdKontrSer", cn)
            ' The market comes from the first temp row only; the delete below covers only that
            ' market, while the insert takes every row of the file.
            SemMarket = Konv.ObjVoInt(cmdZaMarket.ExecuteScalar)

            With cmdOdDB
                .CommandType = CommandType.Text
                ' Example: a file for market 7 covering two dates deletes every stored market 7
                ' row on those two dates, including rows the file no longer contains.
                .CommandText = "DELETE FROM ProdKontrSer WHERE Sifra_Mark=" & SemMarket.ToString & " AND Datum IN (SELECT DISTINCT Datum FROM TmpProdKontrSer)"
                .ExecuteNonQuery()

                sCmdAzur = "INSERT INTO ProdKontrSer (Sifra_Mark, Datum, Sifra_Art, KontrSer1, KontrSer2, Cena, Kolic) " & _
                "SELECT Sifra_Mark, Datum, Sifra_Art, KontrSer1, KontrSer2, Cena, Kolic FROM TmpProdKontrSer"
                .CommandType = CommandType.Text
                .CommandText = sCmdAzur
                .ExecuteNonQuery()
                TekstPoraki.Text &= "Vneseni novi zapisi vo ProdKontrSer." + vbCrLf
                Application.DoEvents()
            End With
            Application.DoEvents()
        Next

    End Sub

    ''' <summary>
    ''' Releasing the numeric-keypad minus key opens the market and date prompt of ZemiDatum.
    ''' </summary>
    Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)

        Select Case e.KeyCode
            Case Keys.Subtract 'Minus
                ZemiDatum()
        End Select

    End Sub


    ''' <summary>
    ''' Asks for a market and a date, defaulting to yesterday, through Izbor.Opcii and, when that
    ''' returns True, zeroes KOLIC for that market and date.
    ''' </summary>
    Private Sub ZemiDatum()
        Dim DatOd As Date
        Dim SifMarket As Integer

        DatOd = Date.Today.AddDays(-1)
        If Izbor.Opcii("poni-rask", "market", SifMarket, "datum", DatOd) Then
            Application.DoEvents()
            SvediKolicNa0(SifMarket, DatOd)
        End If

    End Sub

    ''' <summary>
    ''' Sets KOLIC to 0 for one market and DATUM while leaving RKOLIC: rows booked at KOLIC = RKOLIC
    ''' = 5 become pending at -5, so the next booking run writes their 5 units onto a type 101
    ''' document. It uses its own command, leaving cmdOdDB as it was.
    ''' </summary>
    Private Sub SvediKolicNa0(ByVal SifMarket As Integer, ByVal Datum As Date)

        With New SqlClient.SqlCommand
            sCmdAzur = "UPDATE PRODAZBA SET KOLIC = 0 WHERE SIFRA_MARK = " & SifMarket & " AND DATUM = '" & VoSqlDat(Datum) & "'"
            .Connection = cn
            .CommandType = CommandType.Text
            .CommandText = sCmdAzur
            .ExecuteNonQuery()
            TekstPoraki.Text = "  GOTOVO - MARKET " & Convert.ToString(SifMarket) & " Datum " & Convert.ToString(Datum)
        End With

    End Sub

    Private Sub PrimerZaOtvDbaseFile()
    End Sub

    ''' <summary>
    ''' One WFisk row buffered by ZemiFiskPromet between reading ##TmpFisk and saving BazaFiskProm;
    ''' the seven fields Danok1 to DrugIzlez are filled only for the special KojaFirma value.
    ''' </summary>
    Public Structure FiskPromet
        Dim SifOE As String
        Dim Datum As Date
        Dim BrKasa As Integer
        Dim Tar1 As Decimal
        Dim Tar2 As Decimal
        Dim Tar0 As Decimal
        Dim Gotovina As Decimal
        Dim Cek As Decimal
        Dim Kredit As Decimal
        Dim POsn1 As Decimal
        Dim POsn2 As Decimal
        Dim Danok1 As Decimal
        Dim Danok2 As Decimal
        Dim Promet As Decimal
        Dim Predadeno As Decimal
        Dim Pocetno As Decimal
        Dim Ostaveno As Decimal
        Dim DrugIzlez As Decimal
        Dim Br_Smetki As Integer
        Dim Linii As Integer
    End Structure

    Public Structure KartKorProm
        Dim Sifra_OE As String
    End Structure

    ''' <summary>
    ''' Key of one BazaNaracki record collected from ##TmpNarac: its Sifra_OE and Broj_Nar pair.
    ''' </summary>
    Public Structure Narac
        Dim Sifra_OE As String
        Dim Broj_Nar As String
    End Structure

    ''' <summary>
    ''' Returns True on both branches. When RasknKasaPovF is "D" outside prepare-only mode nothing
    ''' is launched; otherwise wrkasa.bat runs with the org unit and the D/N field, and Shell waits
    ''' for it to exit before returning.
    ''' </summary>
    Private Function OdDosZemi() As Boolean

        If TekParam.RasknKasaPovF = "D" AndAlso Zemi.RasknPodgSamo <> "D" Then
            Return True
        Else

            Dim sShell As String
            sShell = PatekaIzv & "wrkasa.bat " & Zemi.MojaOrgEd & " " & Me.txtPopis.Text.Trim()
            Shell(sShell, AppWinStyle.MaximizedFocus, True)
            Return True
        End If


    End Function

    ''' <summary>
    ''' Prepare-only step: runs wrcopy.bat for the org unit, waits for it to exit and reports
    ''' completion; a Shell failure is not caught here.
    ''' </summary>
    Private Function OdDosKopiraj() As Boolean

        ' a potoa da kopira
        Dim sShell As String
        sShell = PatekaIzv & "wrcopy.bat " & Zemi.MojaOrgEd
        Shell(sShell, AppWinStyle.MaximizedFocus, True)
        TekstPoraki.Text &= vbCrLf & "ZAVR[ENA E POSTAPKATA."

        Return True

    End Function

    ''' <summary>
    ''' Red marks an error and pink a warning; because bImaGreska stays set, a warning after an
    ''' error keeps the box red.
    ''' </summary>
    Private Sub JaviPrekinPredupr(ByVal DaliPrekin As Boolean)
        If DaliPrekin OrElse bImaGreska Then
            bImaGreska = True
            Me.TekstPoraki.BackColor = Color.Red
        Else
            Me.TekstPoraki.BackColor = Color.Pink
        End If
        Me.TekstPoraki.ForeColor = Color.Black
    End Sub
    ''' <summary>
    ''' Runs wrpodg.bat for the org unit and waits for it; a Shell failure is swallowed and True is
    ''' returned either way, so booking continues with whatever files are present.
    ''' </summary>
    Private Function PodgotviAkoTreba() As Boolean
        ' a potoa da kopira
        Dim sShell As String
        sShell = PatekaIzv & "wrpodg.bat " & Zemi.MojaOrgEd
        Try
            Shell(sShell, AppWinStyle.MaximizedFocus, True)
        Catch

        End Try

        Return True

    End Function

#End Region

End Class
