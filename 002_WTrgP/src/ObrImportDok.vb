''' <summary>
''' Imports documents and their item lines from a table in a chosen SQL Server database and saves
''' them as local documents. IzvrsiObrabotka resolves the server, database and table.
''' PrevzemiDok_Dokr_Online then opens a connection, runs the stored procedure sp_ImpGen_DajStavki
''' for that table, copies every returned row into an ImpGen array and closes the connection before
''' anything is saved. Cisto_Prevzemi_Dok walks that array and builds one BazaDokr header for each
''' run of consecutive rows that share unit, type and number. NajdiStavr turns that run's rows into
''' item lines and advances the shared index. Messages, the current document and good/bad counters
''' for documents and lines are shown on the form as the import runs.
''' </summary>
Public Class ObrImportDok

    Private Structure Ceni
        Dim DokCena As Decimal
        Dim MagCena As Decimal
        Dim NabCena As Decimal
    End Structure
    Private Structure Dokumenti
        Dim Sifra_OE As String
        Dim Sifra_Dok As String
        Dim Broj_Dok As String
    End Structure
    ''' <summary>
    ''' One row of the source result: the header fields (unit, type, number, date, customer, flags)
    ''' repeat on every item row of the same document, and the item fields describe a single line.
    ''' </summary>
    Private Structure ImpGen
        Dim Sifra_Oe As Integer
        Dim Sifra_Dok As Integer
        Dim Broj_Dok As Integer
        Dim Datum_dok As Date
        Dim Rok_Dosp As Integer
        Dim Sifra_Kup As String
        Dim Identif_Br As String
        Dim Sifra_Prim As Integer
        Dim Sifra_Art As String
        Dim Kolic As Decimal
        Dim DokCena As Decimal
        Dim MagCena As Decimal
        Dim POsn As Decimal
        Dim PTar As String
        Dim Uces As Decimal
        Dim DanDokCena As String
        Dim DanMagCena As String
        Dim Rbr As Integer
    End Structure

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Lays out the server, database and table boxes, the good/bad counters and the
    ''' current-document label, then a target-document group and a source-choice group that are
    ''' built but hidden.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        Me.OpstiPodatociForma("cmd-podat", Me.TocnaVisina(), TekProm.fontTekNum, 9, 780)
        Me.SetirajParamForma(TekProm.TipoviMaski.Mala)

        Me.NovContainer(Me.pnlLev)

        'Osnovni podatoci
        Me.NovGroup(Me.grboxOsn)
        Me.DodPole(EkranOpst.PrefixNeKod & "Tabela", 25, Me.lblTabela, Me.txtTabela)
        Me.DodPole(EkranOpst.PrefixNeKod & "Baza", 25, Me.lblBaza, Me.txtBaza)
        Me.DodPole(EkranOpst.PrefixNeKod & "Server", 25, Me.lblServer, Me.txtServer)
        Dim f1 As Font = New Font(TekProm.fontTekLat, 11, FontStyle.Regular)
        Me.txtTabela.Font = f1
        Me.txtBaza.Font = f1
        Me.txtServer.Font = f1
        Me.ZavrsiGroup(624)

        'Prikaz na status
        Me.NovBezGroup()
        Me.DodPoleOpisMe(EkranOpst.PrefixNeKod & "Prevzemeni dok/stv", 10, Me.lblBrojacDobri, Me.lblBrojacDobriDok, Me.lblBrojacDobriStav, 10)
        Me.DodPoleOpisMe(EkranOpst.PrefixNeKod & "Neprevzemeni dok/stv", 10, Me.lblBrojacLosi, Me.lblBrojacLosiDok, Me.lblBrojacLosiStav, 10)
        Me.DodLabelaMe(EkranOpst.PrefixNeKod & "", Me.lblTekDok)
        Me.ZavrsiNovBezGroup()
        'Opcii za dokument vo koj ke se prenesuvaat stavkite od DokrPon:
        Me.NovGroup(Me.grboxDok)
        grboxDok.Text = resTek.GetStrRob("dok-vocen")
        Me.DodPole("m-oe", 3, Me.lblSifOe, Me.txtSifOE)
        Me.DodPoleDesno("m-TipDok", 3, Me.lblSifDok, Me.txtSifDok)
        Me.DodPole("broj", 6, Me.lblBrDok, Me.txtBrDok)
        Me.ZavrsiGroup(624)

        Me.grboxDok.Visible = False

        Me.NovGroup(Me.grboxOpcii)
        Me.DodPoleRadio("od-file", Me.btnOdDat)
        Me.DodPoleRadio("on-line", Me.btnOnLine)
        ' Online is preselected and the file option is hidden; IzvrsiObrabotka does not read these
        ' buttons and always goes through the on-line import.
        Me.btnOnLine.Checked = True

        Me.btnOdDat.Visible = False
        Me.ZavrsiGroup(624)

        Me.grboxOpcii.Visible = False
        'Prikaz za kone panel za ostanati kop
        Me.NovContainer(Me.pnlDesen)

        Me.DefContainer()

    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.Width = Me.Width + 50
        ' The final form width follows the main group box plus a 30 pixel margin, and the message
        ' area is placed below the counters.
        Me.Width = Me.grboxOsn.Width + 30
        Me.ActiveControl = Me.txtTabela
        Me.TekstPoraki.Location = New Drawing.Point(Me.TekstPoraki.Location.X, 150)
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 531
    End Function
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = Me.cmdKraj
    End Sub

    ''' <summary>
    ''' Starts the run. A blank server or database falls back to the defaults in modPrv, while a
    ''' blank table name stops the run with a prompt. The button stays disabled during the import
    ''' because the DoEvents calls inside would otherwise let a second click start another run, and
    ''' it is re-enabled whatever the import returns.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim ImeBaza, ImeServer, ImeTabela As String
        Me.cmdObrabotka.Enabled = False
        Me.BlankirajPor()
        ' Lets the cleared labels repaint before the long import begins.
        Application.DoEvents()

        If Me.txtServer.Text.Trim <> "" Then
            ImeServer = Me.txtServer.Text.Trim
        Else
            ImeServer = modPrv.ImeNaSQLServerot
        End If

        If Me.txtBaza.Text.Trim <> "" Then
            ImeBaza = Me.txtBaza.Text.Trim
        Else
            ImeBaza = modPrv.ImeNaBazata
        End If

        If Me.txtTabela.Text.Trim <> "" Then
            ImeTabela = Me.txtTabela.Text.Trim
        Else
            MsgBox("Vnesi IME NA TABELA")
            Me.cmdObrabotka.Enabled = True
            Exit Sub
        End If

        ' The Boolean result is not checked here; failures are already reported through messages
        ' and counters.
        Call PrevzemiDok_Dokr_Online(ImeTabela, ImeBaza, ImeServer)


        Me.cmdObrabotka.Enabled = True
        Me.ActiveControl = Me.cmdKraj
    End Sub

    'Na super server sp_ImpGen_DajStavki 

    Private Function PrevzemiDok_Dokr_Online(ByVal ImeTabelaCentrala As String, ByVal ImeBazaCentrala As String, ByVal ImeServerCentrala As String) As Boolean
        ' Connect, read, close, then save: the whole result set is copied into memory and the
        ' connection is closed before any document is saved. Returns False on any connect or read
        ' failure, otherwise the result of Cisto_Prevzemi_Dok.
        Dim cnCen As SqlClient.SqlConnection
        Dim Citac As SqlClient.SqlDataReader
        Dim acImpGen As ImpGen()

        If (Me.NapraviKonekcijaCen(cnCen, ImeServerCentrala, ImeBazaCentrala)) = True Then
            Me.PrikPor("Uspe{na konekcija")
            Application.DoEvents()
        Else
            Me.PrikPor("Serverot/Bazata ne se dostapni")
            Application.DoEvents()
            Return False
        End If

        'Ako ne uspee da zeme slogovi od DOKUMENTI odma trgni
        If Me.ZemiDokOdCen(cnCen, Citac, ImeTabelaCentrala) = False Then
            ' The connection is closed on every exit after a successful open, including read
            ' failures.
            cnCen.Close()
            Return False
        End If


        'Dodadeno 17.12.2009 za da moze da ja zatvori konekcijata kako stavka1 treba
        If Me.SmestiVoPole(Citac, acImpGen) = False Then
            cnCen.Close()
            Return False
        End If
        cnCen.Close()

        PrevzemiDok_Dokr_Online = Me.Cisto_Prevzemi_Dok(acImpGen)


    End Function
    ''' <summary>
    ''' Each document is counted as bad when its unit, type or number is not positive, when a
    ''' document with that key already exists, or when saving fails. A save exception is shown and
    ''' the loop continues, while any other exception ends the whole run and returns False. Rows
    ''' must arrive grouped by key: a key that reappears after a different key starts a new
    ''' document, which is refused as already existing if the first one was saved.
    ''' </summary>
    Private Function Cisto_Prevzemi_Dok(ByRef acImpGen As ImpGen()) As Boolean
        Dim wDatum_Dok As Date
        Dim IsprDok As Boolean
        Dim i As Integer = 0
        Dim CeloIme As String
        Dim KolPat As Integer
        Dim wSifVrPr, wIdentif_Br As String
        Dim wSifkup As String
        Dim StavkiDobri As Stavr()
        Dim wGreska As Greski
        Dim wStav As Boolean
        Dim MyDokr As New BazaDokr
        Dim LastWTek As Integer
        Dim tSifra_Oe, tSifra_dok, tBroj_dok, tDanDokCena, tDanMagCena As String
        Dim LenAcImpGen As Integer

        LastWTek = 0
        ' Stays True even when documents are rejected; only an exception outside the per-document
        ' save makes it False.
        Cisto_Prevzemi_Dok = True
        Dim RedIzmeneti As Integer
        LenAcImpGen = acImpGen.Length
        Try
            While LastWTek < LenAcImpGen
                IsprDok = True
                tSifra_Oe = acImpGen(LastWTek).Sifra_Oe.ToString
                tSifra_dok = acImpGen(LastWTek).Sifra_Dok.ToString
                tBroj_dok = acImpGen(LastWTek).Broj_Dok.ToString
                RedIzmeneti = LastWTek
                CeloIme = UnvFormat.OeDokBroj(tSifra_Oe, tSifra_dok, tBroj_dok)
                Me.PrikTekDok(CeloIme)

                wSifkup = acImpGen(LastWTek).Sifra_Kup
                wDatum_Dok = acImpGen(LastWTek).Datum_dok
                wIdentif_Br = acImpGen(LastWTek).Identif_Br
                KolPat = acImpGen(LastWTek).Rok_Dosp
                wSifVrPr = acImpGen(LastWTek).Sifra_Prim.ToString
                ' A Sifra_Prim of 0 is stored as empty, which in turn leaves Imadodatna empty.
                If wSifVrPr = "0" Then
                    wSifVrPr = ""
                End If

                tDanDokCena = acImpGen(LastWTek).DanDokCena
                ' Any flag other than exactly "N", including an empty one, becomes "D", and with
                ' "D" PresmNabCenaNeto divides the line price by the rate in POsn.
                If tDanDokCena <> "N" Then
                    tDanDokCena = "D"
                End If

                tDanMagCena = acImpGen(LastWTek).DanMagCena
                If tDanMagCena <> "N" Then
                    tDanMagCena = "D"
                End If

                ' Zero or negative codes mark the document bad, but its rows are still consumed by
                ' NajdiStavr below.
                If Konv.TxtVoInt(tSifra_Oe) <= 0 OrElse _
                    Konv.TxtVoInt(tSifra_dok) <= 0 OrElse _
                    Konv.TxtVoInt(tBroj_dok) <= 0 Then
                    IsprDok = False
                End If
                'Glava dokrPon
                If IsprDok = True Then
                    With MyDokr
                        ' The same object is reused for every document, so Odnovo resets it before
                        ' the key is set; once the key is assigned, SostObj shows whether that
                        ' document is already in the database.
                        .Odnovo()
                        .Sifra_oe = tSifra_Oe
                        .Sifra_dok = tSifra_dok
                        .Broj_dok = tBroj_dok
                        .Sifra_prim = wSifVrPr
                        If .Sifra_prim <> "" Then
                            .Imadodatna = "D"
                        Else
                            .Imadodatna = ""
                        End If
                        If .SostObj = SostDataObj.DefiniranOdBaza Then
                            Me.PrikPor("Veke postoi " & CeloIme)
                            IsprDok = False
                        End If
                    End With
                End If
                'Glava dokrPon
                'REVIZIJA
                If IsprDok = True Then
                    With MyDokr
                        .Sifra_Kup = wSifkup

                        .Identif_Br = wIdentif_Br
                        .Ispratnica = ""
                        .Opis = ""
                        .Sifra_Obj = ""
                        .Datum_dok = wDatum_Dok
                        .Rok = KolPat
                        .Uces = 0
                        .Kasa = 0
                        .KasaPoDDV = 0
                        .Sifra_Pat = ""
                        .SerBr = ""
                        ' The account is the first one defined for the document type.
                        .Kto = BazaTipDok.PrvoKonto(tSifra_dok)
                        .Broj_nal = 0
                        .Kurs = 1
                        .KojaVal = ""
                        .DanDokCena = tDanDokCena
                        .DanMagCena = tDanMagCena
                        .CenaIznos = ""
                        .TekstPosle = ""
                        .TekstPred = ""
                        .Kod_Danok = ""
                        .Marza = 0
                        .Magvr = 0
                        .MagVrDan = 0
                        .Danok1 = 0
                        .Danok2 = 0
                        .Pdanok1 = 0
                        .Pdanok2 = 0
                        .PTrosok = 0
                        .ProcMarza = 0

                    End With
                End If
                'Stavki
                'REVIZIJA
                wStav = Me.NajdiStavr(MyDokr, StavkiDobri, acImpGen, LastWTek, LenAcImpGen)
                If wStav = False Then
                    IsprDok = False
                End If
                MyDokr.Kod_Danok = ""
                If IsprDok = True Then
                    MyDokr.Stavki = StavkiDobri
                    ' Totals are computed only after Stavki is assigned, using the same D/N flags
                    ' that were copied onto the lines.
                    MyDokr.NajdiSmestiZbirovi(tDanDokCena, tDanMagCena, "")
                End If

                Dim Usp As Boolean = False
                If IsprDok = True Then
                    ' A save exception is caught here so that one bad document does not stop the
                    ' rest of the import.
                    Try
                        If MyDokr.Zacuvaj(wGreska) = True Then
                            Usp = True
                            ' i counts only saved documents for the final message; the
                            ' bad-document label counts the rest.
                            i = i + 1
                        End If
                    Catch ex As Exception
                        MessageBox.Show("dok: " & CeloIme & " " & ex.Message)
                    End Try

                End If

                If Usp = True Then
                    Me.ZgolemiUspesniDok()

                Else
                    Me.ZgolemiNeUspesniDok()
                End If

                Application.DoEvents()

            End While
            Me.PrikPor("Prevzemeni dokumenti: " & i.ToString)
            Application.DoEvents()

        Catch ex As Exception
            Me.PrikPor(ex.Message)
            Cisto_Prevzemi_Dok = False
        End Try
    End Function
    ''' <summary>
    ''' Collects the item lines of the document that starts at wTek. It stops at the first row whose
    ''' unit, type or number differs, or at the end of the array, and leaves wTek on that row. Rows
    ''' whose article cannot be loaded are counted as bad lines and left out, but the document is
    ''' still accepted, because the function returns True in every case. STRBr numbers only the
    ''' accepted lines: if the second of three rows has an unknown article, the other two get 1 and
    ''' 2.
    ''' </summary>
    Private Function NajdiStavr(ByVal MojDokr As BazaDokr, ByRef Stavkite As Stavr(), ByVal acImpGen As ImpGen(), ByRef wTek As Integer, ByVal wKolkuZapisi As Integer) As Boolean
        Dim MojArtikl As New BazaArtikl
        Dim MojTarifi As New BazaTarifi
        Dim wGreska As Greski
        Dim tSifra_oe, tSifra_dok, tBroj_dok As String
        Dim tProcRabat, tKolic, tDokCena, tMagCena As Decimal
        Dim tPTar, tSifra_Art As String
        Dim tUces As Decimal
        Dim IsprDat As Boolean
        Dim wBrStav As Integer

        ' Starts from an empty array so lines from the previous document are not carried over; it
        ' grows by one slot per accepted line.
        ReDim Stavkite(-1)

        Dim wNeDodadeni(-1) As String
        Dim RedDodad As Integer = -1
        wBrStav = -1

        Dim tSosOff As String
        tSifra_oe = acImpGen(wTek).Sifra_Oe.ToString
        tSifra_dok = acImpGen(wTek).Sifra_Dok.ToString
        tBroj_dok = acImpGen(wTek).Broj_Dok.ToString

        ' The first row always matches the key taken from itself, so each call consumes at least
        ' one row and the caller's loop always advances.
        Do Until wTek >= wKolkuZapisi
            tSosOff = acImpGen(wTek).Sifra_Oe.ToString
            If tSosOff = tSifra_oe AndAlso _
                acImpGen(wTek).Sifra_Dok.ToString = tSifra_dok AndAlso _
                acImpGen(wTek).Broj_Dok.ToString = tBroj_dok Then
            Else
                Exit Do
            End If

            tSifra_Art = acImpGen(wTek).Sifra_Art

            IsprDat = True
            If MojArtikl.Podigni(tSifra_Art, PodigniOpcii.Postoecki, wGreska) = False Then
                RedDodad += 1
                ReDim Preserve wNeDodadeni(RedDodad)
                wNeDodadeni(RedDodad) = tSifra_Art
                IsprDat = False
                Me.PrikPor("Ne postoi artiklot " & tSifra_Art)
            End If

            If IsprDat = True Then
                tPTar = acImpGen(wTek).PTar
                tProcRabat = acImpGen(wTek).POsn
                tUces = acImpGen(wTek).Uces
                tKolic = acImpGen(wTek).Kolic
                tDokCena = acImpGen(wTek).DokCena
                tMagCena = acImpGen(wTek).MagCena

                wBrStav = wBrStav + 1
                ReDim Preserve Stavkite(wBrStav)
                With Stavkite(wBrStav)


                    .STRBr = wBrStav + 1
                    .STSifra_Art = tSifra_Art
                    .STPTar = tPTar
                    .STPOsn = tProcRabat
                    .STPOsnPren = tProcRabat
                    .STKolic = tKolic
                    ' Direction and price flags come from the header, so the header must be filled
                    ' before this call.
                    .STVlIzl = MojDokr.VlIzl
                    .STDokCena = tDokCena
                    .STMagCena = tMagCena
                    .STDanDokCena = MojDokr.DanDokCena
                    .STDanMagCena = MojDokr.DanMagCena
                    .STUces = tUces
                    ' Uces is passed as the discount percent, POsn as the rate to divide out, and
                    ' the cash percent as 0.
                    .STNabCena = Me.PresmNabCenaNeto(.STDokCena, .STUces, .STDanDokCena, .STPOsnPren, 0)
                    .STCenaIznos = "N"
                    .STKod_Danok = "D"
                    .STTros = ""
                    .STKontrSer = ""
                    .STImeMat = ""
                    .STEdMera = ""
                    .STDobav = ""

                End With
                Me.ZgolemiUspesniStav()
            Else
                Me.ZgolemiNeUspesniStav()
            End If


            wTek = wTek + 1
        Loop

        Return True

    End Function

    ''' <summary>
    ''' Builds the connection string from the given server and database plus the user and password
    ''' held in modPrv. cnCen is assigned before Open, so the caller receives the object even when
    ''' opening fails; on failure the exception message is shown and False is returned.
    ''' </summary>
    Private Function NapraviKonekcijaCen(ByRef cnCen As SqlClient.SqlConnection, ByVal ImeServer As String, ByVal ImeBaza As String) As Boolean
        Try
            cnCen = New SqlClient.SqlConnection
            cnCen.ConnectionString = "server=" & ImeServer & ";database=" & ImeBaza & ";" & _
                              "user ID=" & modPrv.ImeNaUserot & ";password=" & modPrv.Passwordot
            cnCen.Open()

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            NapraviKonekcijaCen = False
            Exit Function
        End Try
        Return True
    End Function
    Private Function ZemiDokOdCen(ByVal cnCen As SqlClient.SqlConnection, ByRef Citac As SqlClient.SqlDataReader, ByVal wImeTabela As String) As Boolean
        Dim cmd As New SqlClient.SqlCommand
        Try
            With cmd
                .Connection = cnCen
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ImpGen_DajStavki"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@ImeTabela", wImeTabela))

                Citac = .ExecuteReader
            End With
        Catch ex As Exception
            Try
                ' Citac may be Nothing if ExecuteReader failed, and the empty Catch absorbs the
                ' resulting error.
                Citac.Close()
            Catch

            End Try
            MessageBox.Show(ex.Message)
            Return False
        End Try


        Return True

    End Function
    ''' <summary>
    ''' Copies every reader row into acImpGen column by column through the Konv conversions, closes
    ''' the reader and trims the array to exactly the rows read. Any read or conversion error closes
    ''' the reader and returns False.
    ''' </summary>
    Private Function SmestiVoPole(ByVal Citac As SqlClient.SqlDataReader, ByRef acImpGen As ImpGen()) As Boolean

        Dim limit As Integer = 10000
        Dim i As Integer
        Dim PrvoSostoj As Boolean


        ' ReDim with limit gives indices 0 through 10000; when i passes limit the capacity
        ' doubles, so the 10002nd row (i = 10001) grows the array to 0 through 20000.
        ReDim acImpGen(limit)
        i = -1

        PrvoSostoj = False
        Me.PrikPor("Citam od baza...")
        Try
            While Citac.Read()
                i = i + 1
                If i > limit Then
                    limit = limit * 2
                    ReDim Preserve acImpGen(limit)
                End If
                acImpGen(i).Sifra_Oe = Konv.ObjVoInt(Citac("Sifra_Oe"))
                acImpGen(i).Sifra_Dok = Konv.ObjVoInt(Citac("Sifra_Dok"))
                acImpGen(i).Broj_Dok = Konv.ObjVoInt(Citac("Broj_Dok"))
                acImpGen(i).Datum_dok = Konv.ObjVoDate(Citac("Datum_Dok"))
                acImpGen(i).Rok_Dosp = Konv.ObjVoInt(Citac("Rok"))
                acImpGen(i).Sifra_Kup = Konv.ObjVoStr(Citac("Sifra_Kup"))
                acImpGen(i).Sifra_Prim = Konv.ObjVoInt(Citac("Sifra_Prim"))
                acImpGen(i).Identif_Br = Konv.ObjVoStr(Citac("Identif_Br"))
                acImpGen(i).Sifra_Art = Konv.ObjVoStr(Citac("Sifra_Art"))
                acImpGen(i).Rbr = Konv.ObjVoInt(Citac("Rbr"))
                acImpGen(i).Kolic = Konv.ObjVoDec(Citac("Kolic"))
                acImpGen(i).DokCena = Konv.ObjVoDec(Citac("DokCena"))
                acImpGen(i).MagCena = Konv.ObjVoDec(Citac("MagCena"))
                acImpGen(i).Uces = Konv.ObjVoDec(Citac("Uces"))
                acImpGen(i).DanDokCena = Konv.ObjVoStr(Citac("DanDokCena"))
                acImpGen(i).DanMagCena = Konv.ObjVoStr(Citac("DanMagCena"))
                acImpGen(i).POsn = Konv.ObjVoDec(Citac("POsn"))
                acImpGen(i).PTar = Konv.ObjVoStr(Citac("PTar"))
            End While

            Citac.Close()
            ' Trims the array to i; with no rows i is -1 and the array becomes empty, so
            ' Cisto_Prevzemi_Dok's loop never runs and it reports 0 documents.
            ReDim Preserve acImpGen(i)
            Me.PrikPor("Procitav " & (i + 1))
            PrvoSostoj = True
        Catch ex As Exception
            Try
                Citac.Close()
            Catch
            End Try
        End Try
        Return PrvoSostoj

    End Function

    ''' <summary>
    ''' Appends a line to the message box, inserting CRLF only when the box already holds text.
    ''' </summary>
    Private Sub PrikPor(ByVal wText As String)
        If Me.TekstPoraki.Text <> "" Then
            Me.TekstPoraki.Text += vbCrLf
        End If
        Me.TekstPoraki.Text += wText
    End Sub
    ''' <summary>
    ''' Clears the messages, the current-document label and all four counters at the start of each
    ''' run.
    ''' </summary>
    Private Sub BlankirajPor()
        Me.TekstPoraki.Text = ""
        Me.lblTekDok.Text = ""
        Me.lblBrojacDobriDok.Text = ""
        Me.lblBrojacDobriStav.Text = ""
        Me.lblBrojacLosiDok.Text = ""
        Me.lblBrojacLosiStav.Text = ""
    End Sub
    Private Sub PrikTekDok(ByVal wTekDok As String)
        Me.lblTekDok.Text = wTekDok
    End Sub
    ''' <summary>
    ''' The counters live only in label text: each increment parses the current text and writes back
    ''' that value plus one.
    ''' </summary>
    Private Sub ZgolemiUspesniDok()
        Me.lblBrojacDobriDok.Text = (Konv.TxtVoInt(Me.lblBrojacDobriDok.Text) + 1).ToString
    End Sub
    Private Sub ZgolemiUspesniStav()
        Me.lblBrojacDobriStav.Text = (Konv.TxtVoInt(Me.lblBrojacDobriStav.Text) + 1).ToString
    End Sub
    Private Sub ZgolemiNeUspesniDok()
        Me.lblBrojacLosiDok.Text = (Konv.TxtVoInt(Me.lblBrojacLosiDok.Text) + 1).ToString
    End Sub
    Private Sub ZgolemiNeUspesniStav()
        Me.lblBrojacLosiStav.Text = (Konv.TxtVoInt(Me.lblBrojacLosiStav.Text) + 1).ToString
    End Sub
    ''' <summary>
    ''' Net price: wDokCena is reduced by wProcRabat percent, then by wProcKasa percent, and when
    ''' wDanDokCena is "D" it is further divided by 1 + wPosnPren/100. Example: 118, 10, "D", 18, 0
    ''' gives 118 × 0.9 = 106.2, then 106.2 / 1.18 = 90; with "N" the result stays 106.2 and
    ''' wPosnPren is not used.
    ''' </summary>
    Private Function PresmNabCenaNeto(ByVal wDokCena As Decimal, ByVal wProcRabat As Decimal, ByVal wDanDokCena As String, ByVal wPosnPren As Decimal, ByVal wProcKasa As Decimal) As Decimal
        PresmNabCenaNeto = (wDokCena * (1 - wProcRabat / 100)) * (1 - wProcKasa / 100)

        If wDanDokCena = "D" Then
            PresmNabCenaNeto = PresmNabCenaNeto / (1 + wPosnPren / 100)
        End If
    End Function

End Class
