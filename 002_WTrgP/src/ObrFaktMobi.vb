' Builds documents of type 91 in org unit 1 from the tab-separated file IfcArt.txt under
' PatekaRaskn. IzvrsiObrabotka runs CistoRasknizi. That first checks that the document type
' exists, then calls ZemiVoTmp. ZemiVoTmp loads the file through sp_Citaj_BulkMobi and keeps only
' the document numbers whose customer and sales point exist and that are not already stored. It
' then fails the whole run if TmpMobi has article codes missing from KatArt. For each kept number,
' sp_DajStavkiOdTmpMobi returns the lines, which are collected into a Stavr array, given a header
' by SmestiVoBazaDokr and saved. ZemiVoTmp must run first because it sets the connection and
' transaction on the shared cmdOdDB. Every message goes to TekstPoraki, which JaviPrekinPredupr
' colours.
Imports System.Data.SqlClient

Partial Public Class ObrFaktMobi
    Inherits WTrgP.ObrOpst

    Public Structure FaktStavki
        Dim Broj_Dok As String
        Dim Rbr As Integer
        Dim Sifra_Art As String
        Dim Kolic As Decimal
        Dim DokCena As Decimal
        Dim MagCena As Decimal
        Dim NabCena As Decimal
        Dim DatumDok As DateTime
    End Structure
    Private GreskaProv As New ErrorProvider()
    ''' <summary>
    ''' Sticky flag. Once JaviPrekinPredupr has set it, later calls keep the message box red.
    ''' </summary>
    Dim bImaGreska As Boolean = False

    ''' <summary>
    ''' Shared between ZemiVoTmp, which sets Connection and Transaction, and CistoRasknizi, which
    ''' reuses it without setting them again.
    ''' </summary>
    Private cmdOdDB As New SqlClient.SqlCommand
    Private sqlTrans As SqlClient.SqlTransaction

    ''' <summary>
    ''' Field rather than local, so the Catch in CistoRasknizi can close whichever reader was open
    ''' when the error happened.
    ''' </summary>
    Private tekReader As SqlClient.SqlDataReader
    Private iGreska As Integer
    Private sCmdAzur As String

    Private MojTipDok100 As New BazaTipDok
    Private MojTipDok101 As New BazaTipDok
    Private MojOrgEd As New BazaOrgEd
    Private MojDokr As New BazaDokr

    Private iSifMark() As String
    Private iSifOE() As String
    Private Greska As Greski = Nothing
    ''' <summary>
    ''' Used for the document-type check, the duplicate lookup and every saved header.
    ''' </summary>
    Private Const kSifra_Oe = "1"
    Private Const kSifra_Dok = "91"

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return "T-Mobile"
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function
    Protected Overrides Function DaliMozePak() As Boolean
        Return False
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-rasknkasa", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        With TekstPoraki
            .Top = .Top - 200
            .Height = .Height + 200
            .Width = .Width + 10
            .Font = New Font(TekProm.fontTekNum, 10)
        End With

        Me.Width = Me.Width + 100
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 590
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        Call CistoRasknizi()
        ' Focus moves to the close button after each run, whether it succeeded or not.
        Me.ActiveControl = MyBase.cmdKraj
    End Sub

    Private Sub CistoRasknizi()
        Dim DokBroj As String
        Dim KolkuStavki, Rbr As Integer
        Dim Kolic, Rabat, MagCena, DogCena, ProcOsn, NNabCena As Decimal
        Dim ZbirDDV As Decimal = 0
        ' The button is disabled before any work starts and is not re-enabled in this method.
        Me.cmdObrabotka.Enabled = False
        oForm.staPrv.Panels(0).Text = ""
        Dim arrBrojDokZaBrisenje As ArrayList
        Dim bImaZapisi As Boolean = False
        Dim Godina, Opis, Sifra_Kup, ProdMest, Sifra_Pat, Sifra_Tar, Sifra_Art As String
        Dim RokDosp As Integer
        Dim Datum_Dok As DateTime
        Dim trbr As Integer
        Try
            ' If type 91 is missing, the run stops before anything is read. The message goes to
            ' both the status bar and the text box.
            If Not MojTipDok100.Podigni(kSifra_Dok, PodigniOpcii.Postoecki, Greska) Then
                oForm.staPrv.Panels(0).Text = resTek.GetStrRob("nepostoi") & " " & _
                          resTek.GetStrRob("m-TipDok") & " " & _
                          kSifra_Dok

                With TekstPoraki
                    .Text = .Text & resTek.GetStrRob("nepostoi") & " " & _
                          resTek.GetStrRob("m-TipDok") & " " & _
                          kSifra_Dok & vbNewLine
                End With
                Exit Sub
            End If
            ' The first account of the document type becomes the header account (Kto) of every
            ' document.
            Dim sKontoOsn As String = BazaTipDok.PrvoKonto(kSifra_Dok)

            arrBrojDokZaBrisenje = New ArrayList

            ' On False (missing article codes) nothing is saved and the box turns red.
            If Not ZemiVoTmp(arrBrojDokZaBrisenje) Then
                With TekstPoraki
                    .Text &= vbNewLine & "POSTAPKATA NE ZAVR[I"
                End With
                JaviPrekinPredupr(True)
                Exit Sub
            End If
            Dim iBrojac As Integer = 0
            For i As Integer = 0 To arrBrojDokZaBrisenje.Count - 1 Step +1
                ' One BazaDokr object is reused for every document, and Odnovo is called on it
                ' before each one is filled.
                MojDokr.Odnovo()
                ' KolkuStavki is the index of the last filled line, so -1 means none. trbr is the
                ' array's upper bound, so the array starts with 101 slots, 0 to 100.
                KolkuStavki = -1
                trbr = 100
                Dim StavkiDokr(trbr) As Stavr
                '-------------------------------------------
                '+                                         +
                '+ DDDD   EEEEE  TTTTTTT   AAA   LL        +
                '+ D   D  E         T     A   A  LL        +
                '+ D   D  EEEE      T     AAAAA  LL        +
                '+ D   D  E         T     A   A  LL        +
                '+ DDDD   EEEEE     T     A   A  LLLLL     +
                '+                                         +
                '-------------------------------------------
                cmdOdDB.CommandTimeout = TekOpc.TimeOutOgromen
                cmdOdDB.CommandType = CommandType.StoredProcedure
                cmdOdDB.CommandText = "sp_DajStavkiOdTmpMobi"
                cmdOdDB.Parameters.Clear()
                cmdOdDB.Parameters.Add(New SqlClient.SqlParameter("@BrSaldo", arrBrojDokZaBrisenje(i)))
                tekReader = cmdOdDB.ExecuteReader
                While tekReader.Read
                    With tekReader
                        ' These header values are overwritten on every row, so the header is built
                        ' from the last row read for the document.
                        Godina = Convert.ToString(tekReader("Godina"))
                        Opis = Konv.ObjVoStr(tekReader("Opis"))
                        Sifra_Kup = Konv.ObjVoStr(tekReader("Sifra_Kup"))
                        ProdMest = Konv.ObjVoStr(tekReader("ProdMest")).Trim
                        ' A sales point of "0" is treated as none, matching the rule in ZemiVoTmp.
                        If ProdMest = "0" Then ProdMest = ""
                        Sifra_Pat = Konv.ObjVoStr(tekReader("Sifra_Pat"))
                        Sifra_Tar = Konv.ObjVoStr(tekReader("Sifra_Tar"))
                        Sifra_Art = Konv.ObjVoStr(tekReader("Sifra_Art"))
                        RokDosp = Convert.ToInt32(tekReader("RokDosp"))
                        Datum_Dok = Convert.ToDateTime(tekReader("Datum_Dok"))
                        Rbr = Convert.ToInt32(tekReader("Rbr"))
                        Kolic = Convert.ToDecimal(tekReader("Kolic"))
                        Rabat = Convert.ToDecimal(tekReader("Rabat"))
                        DogCena = Convert.ToDecimal(tekReader("DogCena"))
                        ProcOsn = Convert.ToDecimal(tekReader("ProcOsn"))

                        NNabCena = Konv.ObjVoDec(tekReader("NNabCena"))
                        ' MagCena is NNabCena plus the ProcOsn percentage, rounded to 4 places.
                        ' Example: 100 with ProcOsn 18 gives 118.0000.
                        MagCena = Math.Round(NNabCena * (1 + ProcOsn / 100), 4)
                    End With
                    KolkuStavki = KolkuStavki + 1
                    ' The array grows in steps of 100. The 102nd line (index 101) raises trbr to
                    ' 200.
                    If KolkuStavki > trbr Then
                        trbr = trbr + 100
                        ReDim Preserve StavkiDokr(trbr)
                    End If

                    ' Each line's quantity times price is rounded to 2 places before it is added.
                    ' Example: 2 × 10.50 adds 21.00.
                    ZbirDDV = ZbirDDV + Math.Round(Kolic * DogCena, 2)

                    StavkiDokr(KolkuStavki).STRBr = Rbr
                    StavkiDokr(KolkuStavki).STSifra_Art = Sifra_Art
                    StavkiDokr(KolkuStavki).STKolic = Kolic
                    StavkiDokr(KolkuStavki).STDokCena = DogCena
                    StavkiDokr(KolkuStavki).STMagCena = MagCena
                    StavkiDokr(KolkuStavki).STDanDokCena = "D"
                    StavkiDokr(KolkuStavki).STDanMagCena = "D"
                    ' Reverses the markup. 118 / 1.18 gives back 100.0000, so NabCena equals
                    ' NNabCena up to rounding.
                    StavkiDokr(KolkuStavki).STNabCena = Math.Round(MagCena / (1 + ProcOsn / 100), 4)
                    StavkiDokr(KolkuStavki).STVlIzl = "I"
                    StavkiDokr(KolkuStavki).STPTar = Sifra_Tar
                    StavkiDokr(KolkuStavki).STPOsn = ProcOsn
                    StavkiDokr(KolkuStavki).STPOsnPren = ProcOsn
                    StavkiDokr(KolkuStavki).STDobav = ""
                    StavkiDokr(KolkuStavki).STCenaIznos = "N"
                    StavkiDokr(KolkuStavki).STKod_Danok = "D"
                    StavkiDokr(KolkuStavki).STKontrSer = ""
                    StavkiDokr(KolkuStavki).STTros = ""
                    StavkiDokr(KolkuStavki).STImeMat = ""
                    StavkiDokr(KolkuStavki).STEdMera = ""
                    StavkiDokr(KolkuStavki).STUces = 0
                End While
                tekReader.Close()

                ' Shrinks the array to exactly the lines read. With no rows, KolkuStavki stays -1
                ' and the array becomes empty.
                ReDim Preserve StavkiDokr(KolkuStavki)
                If KolkuStavki >= 0 Then
                    ' The year column goes to Ispratnica, and the document number is the BrSaldo
                    ' value.
                    Call SmestiVoBazaDokr(MojDokr, arrBrojDokZaBrisenje.Item(i).ToString, sKontoOsn, Datum_Dok, RokDosp, _
                                            Sifra_Kup, ProdMest, Opis, Godina, Sifra_Pat, _
                                            ZbirDDV, "D", "D")
                    MojDokr.Stavki = StavkiDokr
                    ' Called after Stavki is assigned, so the totals are computed from this
                    ' document's lines.
                    MojDokr.NajdiSmestiZbirovi("D", "D", "")
                    ' A missing Sifra_Pat is only reported. The document is still saved.
                    If Sifra_Pat = "" Then
                        With TekstPoraki
                            .Text = .Text & "Nema patnik vo f-ra so broj " & MojDokr.Broj_dok & vbNewLine
                        End With
                    End If
                    ' A failed save is logged and the loop moves on. iBrojac counts only
                    ' successful saves, while bImaZapisi is set either way.
                    If Not MojDokr.Zacuvaj(Greska) Then
                        With TekstPoraki
                            .Text = .Text & "Ne e vnesen dok.za presm." & arrBrojDokZaBrisenje.Item(i).ToString & vbNewLine
                            System.Windows.Forms.Application.DoEvents()
                        End With
                    Else
                        iBrojac = iBrojac + 1
                    End If
                    bImaZapisi = True
                End If
            Next
            '-------------------Insert in DB----------------------
            '-----------------------------------------------------
            With TekstPoraki
                .Text = .Text & " Vneseni se " & iBrojac.ToString & " dokumenti"
            End With
            ' If no document had any lines, the box turns pink, unless an earlier abort already
            ' made it red.
            If Not bImaZapisi Then
                With TekstPoraki
                    .Text = .Text & "Ne e formiran nieden dokument" & vbNewLine
                End With
                JaviPrekinPredupr(False)
            End If
            With TekstPoraki
                .Text = .Text & vbNewLine & "ZAVRSENA E POSTAPKATA NA FAKTURIRANJE."
            End With

        Catch ex As Exception
            ' Closing is wrapped in its own Try because the reader may be Nothing or already
            ' closed. Any second error is swallowed.
            Try
                tekReader.Close()
            Catch ex2 As Exception
            End Try
            JaviPrekinPredupr(True)
            With TekstPoraki
                .Text &= "POSTAPKATA NE ZAVRSI" & vbNewLine & _
                        "Greska " & iGreska.ToString & ": " & ex.Message
            End With
            Exit Sub
        End Try
        '-------------------------------------------
        '+                                         +
        '+ EEEEE NN  N DDDD   OOO  BBBB    OOO      +
        '+ E     N N N D   D O   O B   B  O   O     +
        '+ EEEE  N  NN D   D O   O BBBB   O   O     +
        '+ E     N   N D   D O   O B   B  O   O     +
        '+ EEEEE N   N DDDD   OOO  BBBB    OOO      +
        '+                                         +
        '-------------------------------------------
    End Sub

    ''' <summary>
    ''' Copies the header values onto the document and zeroes the tax, margin and cash fields.
    ''' ForsNov is set to True, and the division is fixed to "3".
    ''' </summary>
    Private Sub SmestiVoBazaDokr(ByVal KojDokr As BazaDokr, _
            ByVal wBrDok As String, ByVal wKonto As String, _
            ByVal wDatDok As DateTime, _
            ByVal wRok As Integer, _
            ByVal wSifKup As String, ByVal wSifObj As String, _
            ByVal wOpis As String, ByVal wIsprat As String, ByVal wSifPat As String, _
            ByVal Iznos As Decimal, _
            ByVal wDanMagCena As String, ByVal wDanDokCena As String)
        With KojDokr
            .ForsNov = True
            .Sifra_oe = kSifra_Oe
            .Sifra_dok = kSifra_Dok
            .Broj_dok = wBrDok
            .Sifra_prim = ""
            .Imadodatna = ""
            .Broj_nal = 0
            .Ispratnica = wIsprat
            ' Identif_Br holds at most 25 characters. A 30-character Opis keeps only its first 25.
            If wOpis.Trim <> "" AndAlso wOpis.Length > 25 Then
                .Identif_Br = wOpis.Substring(0, 25)
            Else
                .Identif_Br = wOpis
            End If

            ' Example: Sifra_Pat "12" gives Opis "        p.12", with eight leading spaces.
            .Opis = Space(8) & "p." & wSifPat
            .Sifra_Kup = wSifKup
            .Sifra_Obj = wSifObj
            .Datum_dok = wDatDok
            .Uces = 0
            .Kasa = 0
            .KasaPoDDV = 0
            .Rok = wRok
            .Sifra_Pat = wSifPat
            .SerBr = ""
            .Kto = wKonto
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
            .Sifra_Div = "3"
        End With
    End Sub

    Private Function ZemiVoTmp(ByRef arrBrDok As ArrayList) As Boolean
        Dim bMoze As Boolean = True
        Dim dr As SqlDataReader
        Dim arrBrSaldo, arrSifKup, arrProdMesto As ArrayList
        arrBrSaldo = New ArrayList
        arrSifKup = New ArrayList
        arrProdMesto = New ArrayList
        Dim KomintM As New BazaKomint
        Dim KObjM As New BazaKObj

        '''''''''''----------
        ''''''''''----------VlezenFajl IfcArt
        ''''''''''----------
        Dim sIme As String = PatekaRaskn & "IfcArt.txt"
        Dim ff As String                                  'Fajlot od Export folder
        ff = Dir(sIme)
        Dim iSifraKup As String
        Dim iProdMesto As String

        Dim cmd As SqlCommand = cmdOdDB
        With cmd
            ' cmd is the same object as cmdOdDB, so this connection and transaction stay in place
            ' for CistoRasknizi.
            .Connection = cn
            .Transaction = sqlTrans
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_Citaj_BulkMobi"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@BulkFile", sIme))
            ' VB has no escape sequences, so "\t" and "\n" reach the stored procedure as
            ' two-character strings that the procedure itself interprets.
            .Parameters.Add(New SqlClient.SqlParameter("@BulkFieldTerminator", "\t"))
            .Parameters.Add(New SqlClient.SqlParameter("@BulkRowTerminator", "\n"))
            dr = .ExecuteReader
            With TekstPoraki
                .Text &= "Zemeni podatoci za prodazba vo TMP. od " & sIme & vbNewLine
            End With
            System.Windows.Forms.Application.DoEvents()
            With dr
                ' Three parallel lists are filled at the same index for each returned row.
                While .Read
                    iSifraKup = Konv.ObjVoStr(dr("Sifra_Kup"))
                    iProdMesto = Konv.ObjVoStr(dr("ProdMest")).Trim
                    If iProdMesto = "0" Then iProdMesto = ""
                    arrBrSaldo.Add(dr("BrSaldo"))
                    arrSifKup.Add(iSifraKup)
                    arrProdMesto.Add(iProdMesto)
                End While
                .Close()
            End With

        End With
        Dim OKObjekt As Boolean
        Dim MojDokr As New BazaDokr
        Dim GreskaUmesto As Greski
        For i As Integer = 0 To arrBrSaldo.Count - 1 Step +1
            OKObjekt = True
            ' A missing customer excludes the document. Checking continues for the rest, so every
            ' problem is listed.
            If Not KomintM.Podigni(arrSifKup(i).ToString, PodigniOpcii.Postoecki, Greska) Then
                With TekstPoraki
                    .Text &= "Ne postoi kupuvac " & arrSifKup(i).ToString & vbNewLine
                    System.Windows.Forms.Application.DoEvents()
                End With
                OKObjekt = False
            End If
            iProdMesto = arrProdMesto(i).ToString
            ' The sales point is checked only when the customer exists and a sales point was
            ' given.
            If OKObjekt AndAlso iProdMesto <> "" Then
                If Not KObjM.Podigni(arrSifKup(i).ToString, iProdMesto, PodigniOpcii.Postoecki, Greska) Then
                    'Ne postoi Objekt
                    With TekstPoraki
                        .Text &= "Ne postoi objekt " & arrSifKup(i).ToString & "/" & iProdMesto & vbNewLine
                        System.Windows.Forms.Application.DoEvents()
                    End With
                    OKObjekt = False
                End If
            End If

            If OKObjekt Then
                ' A number that already exists as a document is skipped, so rerunning on the same
                ' file does not create duplicates. Only new numbers are added to arrBrDok.
                If MojDokr.Podigni(kSifra_Oe, kSifra_Dok, Konv.ObjVoStr(arrBrSaldo(i)), "", "", PodigniOpcii.Postoecki, GreskaUmesto) Then
                    With TekstPoraki
                        .Text &= "Veke Postoi Dokumentot : " & Konv.ObjVoStr(arrBrSaldo(i)) & vbNewLine
                        System.Windows.Forms.Application.DoEvents()
                    End With
                Else
                    arrBrDok.Add(arrBrSaldo(i))
                End If
            End If
        Next
        '====== IZLUSTEN PART

        Dim MissART As New SqlCommand
        With MissART
            .Connection = cn
            .CommandType = CommandType.Text
            ' This check covers the whole TmpMobi table, not just the accepted numbers. Any
            ' unknown article code fails the run, even for documents that passed every other
            ' check.
            .CommandText = _
                "SELECT DISTINCT T.SIFRA_ART FROM TmpMobi T LEFT OUTER JOIN KatArt A ON T.Sifra_art=A.Sifra_art WHERE A.Sifra_Art IS NULL"
            tekReader = .ExecuteReader
        End With
        With tekReader
            While .Read
                ' bMoze also acts as a first-item flag. The first missing code prints the heading
                ' and later ones are preceded by ", ", so codes A and B print " NE POSTOJAT
                ' ARTIKLITE A, B".
                If bMoze Then
                    With TekstPoraki
                        .Text &= vbNewLine & " NE POSTOJAT ARTIKLITE "
                    End With
                Else
                    With TekstPoraki
                        .Text = .Text & ", "
                    End With
                End If
                bMoze = False
                With TekstPoraki
                    .Text = .Text & Convert.ToString(tekReader(0))
                End With
            End While
            .Close()
        End With

        If Not bMoze Then Return False

        cmd = Nothing
        Return True
    End Function

    Private Sub JaviPrekinPredupr(ByVal DaliPrekin As Boolean)
        ' Red is used for an abort, or after any earlier abort; pink is used for a plain warning.
        ' Once red, the box stays red.
        If DaliPrekin OrElse bImaGreska Then
            bImaGreska = True
            TekstPoraki.BackColor = System.Drawing.Color.Red
        Else
            TekstPoraki.BackColor = System.Drawing.Color.Pink
        End If
        TekstPoraki.ForeColor = System.Drawing.Color.Black
    End Sub
End Class
