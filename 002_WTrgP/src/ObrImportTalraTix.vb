' Imports documents for a chosen date range from a web service and saves each one, with its line
' items, as a new BazaDokr record. IzvrsiObrabotka calls CistoRasknizi, which first calls
' ZemiOdDataSet. That method creates a temporary table through KreirajTmp, fetches one dataset per
' day and writes its rows through ZacuvajTmp inside a single transaction. It then reads the stored
' headers back through ZemiOdTmp and keeps only documents whose buyer and object exist and which
' are not yet stored. CistoRasknizi then loads each kept document's rows, builds Stavr items,
' fills the header through SmestiVoBazaDokr and saves. Progress goes to TekstPoraki, and
' JaviPrekinPredupr colours it red or pink.
Option Explicit On

Imports System.Data.SqlClient


Partial Public Class ObrImportTalraTix
    Inherits ObrOpst

#Region "Definicii"
    ''' <summary>
    ''' Sticky failure flag: once JaviPrekinPredupr sets it, later calls keep the message box red
    ''' even when they only report a warning.
    ''' </summary>
    Private bImaGreska As Boolean = False
    ''' <summary>
    ''' Shared command reused for every document in CistoRasknizi. Its parameters are cleared before
    ''' each document is loaded.
    ''' </summary>
    Private cmdOdDB As New SqlCommand
    ''' <summary>
    ''' Set in ZemiOdDataSet and covers every temporary-table insert for the whole date range. A
    ''' failure on any day rolls back all days.
    ''' </summary>
    Private sqlTrans As SqlTransaction

    Private tekReader As SqlDataReader
    Private iGreska As Integer
    Private sCmdAzur As String
    ''' <summary>
    ''' Used only to check that the document type exists before its first account is read through
    ''' BazaTipDok.PrvoKonto.
    ''' </summary>
    Dim MojTipDok100 As New BazaTipDok
    Dim MojTipDok101 As New BazaTipDok
    Dim MojOrgEd As New BazaOrgEd
    ''' <summary>
    ''' Reused for every imported document. Odnovo resets it before each new document is filled.
    ''' </summary>
    Dim MojDokr As New BazaDokr
    Dim MojArt As New BazaArtikl
    Dim iSifMark(), iSifOE() As String
    ''' <summary>
    ''' Receives the web service dataset for each day in turn through the ByRef parameter of
    ''' ZemiOdDataSet.
    ''' </summary>
    Dim dsDok As New DataSet
    Dim Greska As Greski = Nothing
    ''' <summary>
    ''' Organisational unit code written on every saved document. It is also the first key of the
    ''' duplicate check.
    ''' </summary>
    Private Const kSifra_Oe As String = "51"

    ''' <summary>
    ''' Incoming document type codes from the service. ZacuvajTmp maps them to local codes before
    ''' they are stored.
    ''' </summary>
    Private Const kSifra_Dok_Kup As String = "210"
    Private Const kSifra_Dok_Kup_Storno As String = "211"
    Private Const kSifra_Dok_Prod As String = "4"
    Private Const kSifra_Dok_Prod_Storno As String = "5"

    ''' <summary>
    ''' Compared with the WelnenixFirma_ID of each incoming row to choose which pair of local
    ''' document codes a purchase and its storno become.
    ''' </summary>
    Private Const kSifra_Kup As String = "2852"

#End Region

    Public Structure FaktStavki
        Dim Broj_Dok As String
        Dim Rbr As Integer
        Dim Sifra_Art As String
        Dim Kolic As Decimal
        Dim DokCena As Decimal
        Dim MagCena As Decimal
        Dim NabCena As Decimal
        Dim DatumDok As Date
    End Structure

    ''' <summary>
    ''' Passes an empty first argument and the given AktMoznost to the base form, then builds the
    ''' designer controls.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return "TalraTix"
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Function DaliMozePak() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Builds the parameter screen: one container with one group holding the from and to date
    ''' fields, closed with ZavrsiGroup(300) before DefContainer finishes the layout.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-rasknkasa", 380, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovGroup(grboxOsn)

        DodPole("m-datod", 10, lblDatumOd, txtDatumOd)
        DodPole("m-datdo", 10, lblDatumDo, txtDatumDo)

        ZavrsiGroup(300)

        DefContainer()

    End Sub

    ''' <summary>
    ''' Makes the message box 200 taller by moving its top up 200, and widens the form by 100 so
    ''' longer import messages fit.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        With TekstPoraki
            .Top = .Top - 200
            .Height = .Height + 200
            .Width = .Width + 10
            .Font = New Font(fontTek, 10)
        End With

        Me.Width = Me.Width + 100

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 590
    End Function

    ''' <summary>
    ''' Runs the whole import synchronously, then moves focus to the close button.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()

        CistoRasknizi()

        ActiveControl = cmdKraj

    End Sub

    ''' <summary>
    ''' Builds and saves one BazaDokr per document returned by ZemiOdDataSet, in list order. Header
    ''' values such as buyer, object and date are overwritten by every row, so the values from a
    ''' document's last row go into SmestiVoBazaDokr. Each row becomes one Stavr item. Any exception
    ''' stops the loop and turns the message box red.
    ''' </summary>
    Private Sub CistoRasknizi()

        Dim i4 As Integer

        Dim wSifKup As String
        Dim wSifObj As String
        Dim wDatDok As Date
        Dim wOpis As String
        Dim wIsprat As String
        Dim wSifPat As String
        Dim wRokOtp As Integer
        Dim wCena1, wVkMagCena As Decimal
        Dim wSifArt As String
        Dim wImaDodatna As String
        Dim wSifPrimKup As String

        Dim sqlDA As SqlDataAdapter
        Dim wKolic As Decimal
        Dim i, iSt As Integer
        Dim nRabProc As Decimal
        Dim WMagCena As Decimal
        Dim nVkupno As Decimal
        Dim WBaraj As Integer
        Dim wTipStavOsn As Integer
        Dim wSifPatPrvoKonto As String
        Dim sSifDok, sBrDok As String
        Dim KodTar As String

        sqlDA = New SqlDataAdapter
        ' The processing button is disabled here and is not re-enabled anywhere in this class.
        cmdObrabotka.Enabled = False
        modPrv.oForm.staPrv.Panels(0).Text = ""

        Dim Stavki() As Stavr
        Dim DosMaxStavki, DosiegStavki As Integer

        Try

            Dim tbl As New ArrayList
            Dim tblBrDok As New ArrayList
            ' tblBrDok receives the document type codes and tbl the document numbers, at matching
            ' indexes. On failure nothing is imported and the status turns red.
            If Not ZemiOdDataSet(dsDok, tblBrDok, tbl) Then
                TekstPoraki.Text = TekstPoraki.Text & vbCrLf & "POSTAPKATA NE ZAVR[I"
                Call JaviPrekinPredupr(True)
                Exit Sub
            End If

            Dim maxBroj, brojac As Integer
            maxBroj = tblBrDok.Count

            Dim bImaDok As Boolean
            For i = 0 To tblBrDok.Count - 1

                Dim dsTemp2 As New DataSet


                MojDokr.Odnovo()
                ' DosiegStavki is the last used item index, so -1 means no items yet. ReDim
                ' Stavki(100) gives 101 slots, indexes 0 to 100.
                DosiegStavki = -1
                DosMaxStavki = 100
                ReDim Stavki(DosMaxStavki)
                iSt = 0

                sSifDok = tblBrDok.Item(i).ToString
                sBrDok = tbl.Item(i).ToString

                cmdOdDB.Connection = cn
                cmdOdDB.CommandTimeout = TekOpc.TimeOutOgromen
                cmdOdDB.CommandType = CommandType.StoredProcedure
                ' The stored procedure returns the temporary-table rows for this type and number.
                ' Fill reads them into dsTemp2.Tables(0).
                cmdOdDB.CommandText = "sp_DajStavkiOdTmpImportZL"

                cmdOdDB.Parameters.Clear()
                cmdOdDB.Parameters.Add(New SqlParameter("@Sifra_Dok", sSifDok))
                cmdOdDB.Parameters.Add(New SqlParameter("@Broj_Dok", sBrDok))

                cmdOdDB.ExecuteNonQuery()

                sqlDA.SelectCommand = cmdOdDB
                sqlDA.Fill(dsTemp2)

                brojac = dsTemp2.Tables(0).Rows.Count

                For i4 = 0 To dsTemp2.Tables(0).Rows.Count - 1
                    With dsTemp2
                        iSt = iSt + 1

                        wCena1 = Decimal.Zero
                        ' Reads the buyer's UcesKom into wCena1, which is stored on the item as
                        ' STUces. Any lookup error is swallowed, leaving zero.
                        wSifKup = Konv.ObjVoStr(.Tables(0).Rows(i4)("Sifra_Kup"))
                        Try
                            Dim komBT As New BazaKomint
                            If komBT.Podigni(wSifKup, PodigniOpcii.Postoecki, Greska) Then
                                wCena1 = komBT.UcesKom
                            End If
                        Catch
                        End Try

                        wSifObj = Konv.ObjVoStr(.Tables(0).Rows(i4)("Sifra_Obj"))
                        ' An object code of "0" means no object.
                        If wSifObj = "0" Then wSifObj = ""
                        wSifPrimKup = ""
                        wImaDodatna = ""
                        wSifArt = Konv.ObjVoStr(.Tables(0).Rows(i4)("Sifra_Art"))
                        ' The local codes "4" and "9" are the ones ZacuvajTmp produces when the
                        ' Welnenix firm matches kSifra_Kup. For them the buyer is cleared, the
                        ' object moves into Sifra_prim, Imadodatna becomes "D" and the price comes
                        ' from UnvMater.NajdiCenaSoa for that object and article. Every other code
                        ' takes the article's Malcena, or zero if the article is not found.
                        If sSifDok = "4" OrElse sSifDok = "9" Then

                            wSifKup = ""
                            wSifPrimKup = wSifObj

                            wVkMagCena = UnvMater.NajdiCenaSoa(wSifObj, wSifArt, Decimal.Zero, "", Decimal.Zero)

                            wSifObj = ""
                            wImaDodatna = "D"
                        Else

                            If Me.MojArt.Podigni(wSifArt, PodigniOpcii.Postoecki, Greska) Then
                                wVkMagCena = MojArt.Malcena
                            Else
                                wVkMagCena = Decimal.Zero

                            End If

                        End If

                        wDatDok = Convert.ToDateTime(.Tables(0).Rows(i4)("Datum_Dok"))
                        wIsprat = ""
                        wOpis = ""
                        wRokOtp = 0

                        wSifPat = ""


                        KodTar = "002"

                        wSifPatPrvoKonto = ""
                        ' The account stays empty when the document type cannot be loaded.
                        If MojTipDok100.Podigni(sSifDok, PodigniOpcii.Postoecki, Greska) Then
                            wSifPatPrvoKonto = BazaTipDok.PrvoKonto(sSifDok)
                        End If
                        ' The row counter iSt starts at 1 for each document, so items are numbered
                        ' 1, 2, 3 in row order.
                        wTipStavOsn = iSt

                        wKolic = Convert.ToDecimal(.Tables(0).Rows(i4)("Kolicina"))

                        nRabProc = 5

                        WMagCena = wVkMagCena
                    End With

                    DosiegStavki = DosiegStavki + 1


                    ' Grows the array by 100 slots when the next index passes the bound. For
                    ' example, index 101 raises the bound from 100 to 200.
                    If DosiegStavki > DosMaxStavki Then
                        DosMaxStavki = DosMaxStavki + 100
                        ReDim Preserve Stavki(DosMaxStavki)
                    End If

                    ' Each line value is rounded to 2 places before it is added. For example, 2 ×
                    ' 10.555 adds 21.11.
                    nVkupno = nVkupno + System.Math.Round(wKolic * wVkMagCena, 2)

                    With Stavki(DosiegStavki)
                        .STRBr = wTipStavOsn
                        .STSifra_Art = wSifArt
                        .STKolic = wKolic
                        .STDokCena = wVkMagCena
                        .STMagCena = WMagCena
                        .STDanDokCena = "D"
                        .STDanMagCena = "D"
                        ' Purchase price is the warehouse price divided by 1 plus nRabProc
                        ' percent, rounded to 4 places. With nRabProc 5, a price of 105 gives
                        ' 100.0000.
                        .STNabCena = Decimal.Round(WMagCena / (1 + nRabProc / 100), 4)
                        .STVlIzl = "I"
                        .STPTar = KodTar
                        .STPOsn = nRabProc
                        .STPOsnPren = nRabProc
                        .STDobav = ""
                        .STCenaIznos = "N"
                        .STKod_Danok = "D"
                        .STKontrSer = ""
                        .STTros = ""
                        .STImeMat = ""
                        .STEdMera = ""
                        .STUces = wCena1
                    End With

                Next i4
                ' Trims the array to the items actually filled. With no rows, the bound of -1
                ' leaves an empty array.
                ReDim Preserve Stavki(DosiegStavki)

                ' A document whose stored procedure returned no rows is neither saved nor counted.
                If DosiegStavki >= 0 Then

                    ' The header is filled first, then the items are attached, then
                    ' NajdiSmestiZbirovi runs, and Zacuvaj saves last.
                    SmestiVoBazaDokr(MojDokr, sSifDok, sBrDok, wSifPatPrvoKonto, wDatDok, wRokOtp, wSifKup, wSifObj, wOpis, wIsprat, wSifPat, nVkupno, "D", "D", wSifPrimKup, wImaDodatna)


                    MojDokr.Stavki = Stavki

                    MojDokr.NajdiSmestiZbirovi("D", "D", "")

                    ' A failed save is logged with its document number and the loop moves on. Only
                    ' successful saves are counted in WBaraj.
                    If Not MojDokr.Zacuvaj(Greska) Then
                        Me.TekstPoraki.Text = Me.TekstPoraki.Text & "Ne e vnesen dok.za presm. " & tbl.Item(i).ToString & vbCrLf
                        System.Windows.Forms.Application.DoEvents()
                    Else
                        WBaraj = WBaraj + 1

                    End If

                    bImaDok = True
                End If
            Next

            Me.TekstPoraki.Text = Me.TekstPoraki.Text & " Vneseni se " & WBaraj.ToString & " dokumenti" & vbCrLf
            ' When no document had rows, the box turns pink, or stays red if an earlier failure
            ' set bImaGreska.
            If Not bImaDok Then
                TekstPoraki.Text = TekstPoraki.Text & "Ne e formiran nieden dokument" & vbCrLf
                JaviPrekinPredupr(False)
            End If

            TekstPoraki.Text = TekstPoraki.Text & vbCrLf & "ZAVR[ENA E POSTAPKATA NA PREVZEMAWE DOKUMENTI."

        Catch ex As Exception
            ' Close errors are ignored, so the original exception message is still reported below.
            Try
                tekReader.Close()

            Catch exe As Exception
            End Try
            JaviPrekinPredupr(True)
            TekstPoraki.Text = TekstPoraki.Text & "POSTAPKATA NE ZAVRSI" & vbCrLf & "Greska " & iGreska.ToString & ": " & ex.Message

        End Try

    End Sub

    ''' <summary>
    ''' Copies the given values onto the document header and zeroes or blanks every amount and text
    ''' the import does not supply. ForsNov forces the record to be treated as new. Opis becomes
    ''' eight spaces, "p." and wSifPat. With the empty wSifPat used here, that is eight spaces
    ''' followed by "p.".
    ''' </summary>
    Private Sub SmestiVoBazaDokr(ByVal KojDokr As BazaDokr, ByVal wSifDok As String, ByVal wBrDok As String, ByVal wKonto As String, ByVal wDatDok As Date, ByVal wRok As Integer, ByVal wSifKup As String, ByVal wSifObj As String, ByVal wOpis As String, ByVal wIsprat As String, ByVal wSifPat As String, ByVal Iznos As Decimal, ByVal wDanMagCena As String, ByVal wDanDokCena As String, ByVal wSifPrim As String, Optional ByVal wImaDodatna As String = "")

        With KojDokr
            .ForsNov = True
            .Sifra_oe = kSifra_Oe
            .Sifra_dok = wSifDok
            .Broj_dok = wBrDok
            .Sifra_prim = wSifPrim
            .Imadodatna = wImaDodatna
            .Broj_nal = 0
            .Ispratnica = wIsprat

            .Identif_Br = wOpis
            .Opis = Space(8) & "p." & wSifPat
            .Sifra_Kup = wSifKup
            .Sifra_Obj = wSifObj

            .Datum_dok = wDatDok
            .Uces = Decimal.Zero
            .Kasa = Decimal.Zero
            .KasaPoDDV = Decimal.Zero

            .Rok = wRok
            .Sifra_Pat = wSifPat


            .SerBr = ""

            .Kto = wKonto
            .Kurs = 1
            .KojaVal = ""
            .Marza = Decimal.Zero
            .Magvr = Decimal.Zero
            .MagVrDan = Decimal.Zero
            .Danok1 = Decimal.Zero
            .Danok2 = Decimal.Zero
            .Pdanok1 = Decimal.Zero
            .Pdanok2 = Decimal.Zero
            .PTrosok = Decimal.Zero

            .DanDokCena = wDanDokCena
            .DanMagCena = wDanMagCena
            .CenaIznos = ""
            .ProcMarza = Decimal.Zero
            .TekstPosle = ""
            .TekstPred = ""


            .Kod_Danok = ""
            .Sifra_Div = ""


        End With


    End Sub
    ''' <summary>
    ''' Fills the temporary table for every day from txtDatumOd to txtDatumDo inclusive, then reads
    ''' its headers back. It appends to arrSifDok and arrBrDok, at the same index, each document
    ''' that passes the buyer, object and duplicate checks. Returns False when table creation, any
    ''' day's insert or any other step throws.
    ''' </summary>
    Private Function ZemiOdDataSet(ByRef dsDok As DataSet, ByRef arrSifDok As ArrayList, ByRef arrBrDok As ArrayList) As Boolean

        Dim citacTmp As SqlClient.SqlDataReader

        Dim svc As New WTrgP.WebImportZL.Service()

        Dim arrSite, arrSiteBrDok, arrSiteKup, arrSiteObj As New ArrayList
        Dim tmpDatum As String
        Dim tmpSifDok, tmpSifKup, tmpBrDok, tmpSifObj As String

        Dim proverenaSifraKup As Boolean

        Dim komintKup As New BazaKomint
        Dim kObjekt As New BazaKObj
        Dim brojac, p As Integer
        Dim tmpDokr As BazaDokr
        Dim datumOd, datumDo As Date
        Try:

            ' KreirajTmp receives sqlTrans as it stands at that moment, before the transaction is
            ' begun a few lines below.
            If KreirajTmp(sqlTrans) Then
                datumOd = txtDatumOd.Value
                datumDo = txtDatumDo.Value

                sqlTrans = cn.BeginTransaction

                While datumOd <= datumDo

                    ' The web service is queried once per day, with the day formatted as yyyyMMdd.
                    tmpDatum = datumOd.ToString("yyyyMMdd")

                    dsDok = svc.loadKontroliraniDokumentiTalraTixNaDatum(tmpDatum)

                    If Not (ZacuvajTmp(sqlTrans, dsDok, arrSite, arrSiteBrDok, arrSiteKup, arrSiteObj)) Then
                        sqlTrans.Rollback()
                        Return False
                    End If

                    datumOd = datumOd.AddDays(1)

                End While
                ' Committing before ZemiOdTmp lets the read-back command run outside the
                ' transaction.
                sqlTrans.Commit()
            Else
                If sqlTrans IsNot Nothing AndAlso sqlTrans.Connection IsNot Nothing Then sqlTrans.Rollback()
                Return False
            End If

            ZemiOdTmp(citacTmp)

            p = 0
            ' All rows are copied into the four parallel lists and the reader is closed before any
            ' buyer, object or document lookup runs.
            While citacTmp.Read

                tmpSifDok = Konv.ObjVoStr(citacTmp("Sifra_Dok"))
                tmpBrDok = Konv.ObjVoStr(citacTmp("Broj_Dok"))
                tmpSifKup = Konv.ObjVoStr(citacTmp("Sifra_Kup")).Trim
                tmpSifObj = Konv.ObjVoStr(citacTmp("Sifra_Obj")).Trim

                arrSite.Add(tmpSifDok)
                arrSiteBrDok.Add(tmpBrDok)
                arrSiteKup.Add(tmpSifKup)
                arrSiteObj.Add(tmpSifObj)
                p = p + 1


            End While
            citacTmp.Close()
            citacTmp = Nothing


            tmpDokr = New BazaDokr

            For brojac = 0 To arrSite.Count - 1
                tmpSifDok = arrSite.Item(brojac).ToString
                tmpBrDok = arrSiteBrDok.Item(brojac).ToString
                tmpSifKup = arrSiteKup.Item(brojac).ToString
                tmpSifObj = arrSiteObj.Item(brojac).ToString
                If tmpSifObj = "0" Then
                    tmpSifObj = ""
                End If
                proverenaSifraKup = True
                ' Buyer code "1" skips the buyer check. With "1" and no object, the document is
                ' dropped without a message. With "1" and an object, it is kept without an object
                ' check.
                If tmpSifKup <> "1" Then
                    If Not komintKup.Podigni(tmpSifKup, PodigniOpcii.Postoecki, Greska) Then
                        TekstPoraki.Text = TekstPoraki.Text & "Ne postoi kupuva~ " & tmpSifKup & vbCrLf
                        System.Windows.Forms.Application.DoEvents()
                        proverenaSifraKup = False
                    End If
                End If


                If proverenaSifraKup Then
                    If tmpSifObj <> "" AndAlso tmpSifKup <> "1" Then
                        If Not kObjekt.Podigni(tmpSifKup, tmpSifObj, PodigniOpcii.Postoecki, Greska) Then
                            TekstPoraki.Text = TekstPoraki.Text & "Ne postoi objekt " & tmpSifKup & "/" & tmpSifObj & vbCrLf
                            System.Windows.Forms.Application.DoEvents()
                            proverenaSifraKup = False
                        End If
                    ElseIf proverenaSifraKup AndAlso tmpSifKup = "1" AndAlso tmpSifObj = "" Then
                        System.Windows.Forms.Application.DoEvents()
                        proverenaSifraKup = False
                    End If
                End If

                If proverenaSifraKup Then
                    ' A document already stored under kSifra_Oe with the same type and number is
                    ' reported and skipped.
                    If tmpDokr.Podigni(kSifra_Oe, tmpSifDok, tmpBrDok) Then
                        TekstPoraki.Text = TekstPoraki.Text & "Ve}e postoi dokumentot : " & kSifra_Oe & "/" & tmpSifDok & "-" & tmpBrDok & vbCrLf
                        System.Windows.Forms.Application.DoEvents()
                    Else
                        arrBrDok.Add((arrSiteBrDok(brojac)))
                        arrSifDok.Add((arrSite(brojac)))
                    End If
                End If

            Next
            Return True

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            ' After Commit or Rollback the transaction's Connection is Nothing, so only a
            ' transaction still open is rolled back here.
            If sqlTrans IsNot Nothing AndAlso sqlTrans.Connection IsNot Nothing Then sqlTrans.Rollback()

            Return False
        End Try

    End Function

    ''' <summary>
    ''' Runs the procedure that creates the temporary import table. Any error is shown in a message
    ''' box and reported as False.
    ''' </summary>
    Private Function KreirajTmp(ByVal sqlTrans As SqlTransaction) As Boolean
        Dim cmd As New SqlCommand
        Try
            With cmd
                .Connection = cn
                .Transaction = sqlTrans
                .CommandTimeout = TekOpc.TimeOutOgromen
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_create_TmpImportZL"
                .Parameters.Clear()

                .ExecuteNonQuery()
            End With

            Return True

        Catch ex As Exception
            Dim poraka As String
            poraka = ex.ToString
            MessageBox.Show(ex.Message)

            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes one temporary-table row per dataset row after remapping the document code,
    ''' left-padding the article code and skipping rows dated on or before a fixed cutoff. The four
    ''' ByRef lists are not touched here. The first exception stops the loop and returns False,
    ''' which makes the caller roll back.
    ''' </summary>
    Private Function ZacuvajTmp(ByVal sqlTrans As SqlTransaction, ByVal dsDok As DataSet, ByRef arrSiteSifDok As ArrayList, ByRef arrSiteBrDok As ArrayList, ByRef arrSiteKup As ArrayList, ByRef arrSiteObj As ArrayList) As Boolean
        Dim cmd As New SqlCommand
        Dim i As Integer


        ' Fixed cutoff date: only rows with a later document date are stored (see the check on
        ' wDatDok below).
        Dim datum As Date = Konv.TxtVoDate("15.12.2011")
        Try
            Dim sDatum, wBrDok, wSifDok, wSifKup, wSifKriKup, wSifObj, wSifArt, wSifKriObj As String
            Dim wDatDok As Date
            Dim wDuzArt As Integer
            For i = 0 To dsDok.Tables(0).Rows.Count - 1
                wSifDok = Konv.ObjVoStr(dsDok.Tables(0).Rows(i)("VD"))
                wBrDok = Konv.ObjVoStr(dsDok.Tables(0).Rows(i)("BrDok"))
                wSifKup = Konv.ObjVoStr(dsDok.Tables(0).Rows(i)("FirmaTalraTix_ID"))

                wSifObj = Konv.ObjVoStr(dsDok.Tables(0).Rows(i)("LokacijaTalraTix_ID"))
                If wSifObj = "0" Then
                    wSifObj = ""
                End If

                sDatum = Konv.ObjVoStr(dsDok.Tables(0).Rows(i)("DatDok"))
                ' DatDok is read as yyyyMMdd and rearranged into dd.MM.yyyy for Konv.TxtVoDate. A
                ' string shorter than 8 characters throws, and the method then returns False.
                wDatDok = Konv.TxtVoDate(sDatum.Substring(6, 2) & "." & sDatum.Substring(4, 2) & "." & sDatum.Substring(0, 4))
                wSifKriKup = Konv.ObjVoStr(dsDok.Tables(0).Rows(i)("WelnenixFirma_ID"))
                wSifKriObj = Konv.ObjVoStr(dsDok.Tables(0).Rows(i)("WelnenixLokacija_ID"))
                wSifArt = Konv.ObjVoStr(dsDok.Tables(0).Rows(i)("ArtikalTalraTix_ID"))


                ' Purchase 210 becomes "4" and its storno 211 becomes "9" when the Welnenix firm
                ' equals kSifra_Kup; otherwise they become "1" and "3". Every other code passes
                ' through unchanged.
                If wSifKriKup = kSifra_Kup Then
                    If wSifDok = kSifra_Dok_Kup Then
                        wSifDok = kSifra_Dok_Prod
                    ElseIf wSifDok = kSifra_Dok_Kup_Storno Then
                        wSifDok = "9"
                    End If
                Else
                    If wSifDok = kSifra_Dok_Kup Then
                        wSifDok = "1"
                    ElseIf wSifDok = kSifra_Dok_Kup_Storno Then
                        wSifDok = "3"
                    End If
                End If


                ' Article codes are left-padded with zeros to six characters, so "123" becomes
                ' "000123". Empty codes and codes of six or more characters stay as they are.
                If wSifArt <> "" Then
                    wDuzArt = wSifArt.Length
                    If wDuzArt < 6 Then
                        While wDuzArt < 6
                            wSifArt = "0" & wSifArt
                            wDuzArt = wDuzArt + 1
                        End While
                    End If
                End If

                If wDatDok > datum Then

                    With cmd
                        .Connection = cn
                        .Transaction = sqlTrans
                        .CommandTimeout = TekOpc.TimeOutOgromen
                        .CommandType = CommandType.StoredProcedure
                        .CommandText = "sp_ZacuvajTmpImportZL"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@Sifra_Dok", wSifDok))
                        .Parameters.Add(New SqlParameter("@Broj_Dok", wBrDok))
                        .Parameters.Add(New SqlParameter("@Datum_Dok", wDatDok))
                        .Parameters.Add(New SqlParameter("@Sifra_Kup", wSifKup))
                        ' An empty object code is sent as a database null instead of an empty
                        ' string.
                        .Parameters.Add(New SqlParameter("@Sifra_Obj", IIf(wSifObj = "", DBNull.Value, wSifObj)))
                        .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
                        .Parameters.Add(New SqlParameter("@Kolicina", Konv.ObjVoDec(dsDok.Tables(0).Rows(i)("Kolicina"))))
                        .Parameters.Add(New SqlParameter("@SifKupKri", wSifKriKup))
                        .Parameters.Add(New SqlParameter("@SifObjKri", wSifKriObj))

                        .ExecuteNonQuery()
                    End With

                End If

            Next
            Return True

        Catch ex As Exception

            Dim poraka As String
            poraka = ex.ToString
            MessageBox.Show(ex.Message)

            Return False
        End Try

    End Function

    ''' <summary>
    ''' Opens a reader over the temporary table's headers on the shared connection. The caller must
    ''' read it and close it.
    ''' </summary>
    Private Sub ZemiOdTmp(ByRef citac As SqlClient.SqlDataReader)
        Dim cmd As New SqlCommand
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ZemiTmpImportZL"
            .Parameters.Clear()

            citac = .ExecuteReader()

        End With

    End Sub

    ''' <summary>
    ''' True marks a hard failure: the box turns red and the sticky flag is set. False gives pink
    ''' only if no failure happened earlier.
    ''' </summary>
    Private Sub JaviPrekinPredupr(ByVal DaliPrekin As Boolean)
        If DaliPrekin OrElse bImaGreska Then
            bImaGreska = True
            TekstPoraki.BackColor = Color.Red
        Else
            TekstPoraki.BackColor = Color.Pink
        End If
        TekstPoraki.ForeColor = Color.Black
    End Sub
#Region "   Events"

    ''' <summary>
    ''' Keeps the range ordered: a from date later than the to date pulls the to date forward to
    ''' match.
    ''' </summary>
    Private Sub txtDatumOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumOd.Validated

        If txtDatumDo.Value < txtDatumOd.Value Then
            txtDatumDo.Value = txtDatumOd.Value

        End If


    End Sub

    ''' <summary>
    ''' The mirror case: a to date earlier than the from date pulls the from date back to match.
    ''' </summary>
    Private Sub txtDatumDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumDo.Validated

        If txtDatumDo.Value < txtDatumOd.Value Then
            txtDatumOd.Value = txtDatumDo.Value
        End If

    End Sub

#End Region



End Class
