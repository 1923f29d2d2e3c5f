''' <summary>
''' Imports scanned item records from a Scanpal handheld into a new sheet of the count picked by
''' organisational unit and date. IzvrsiObrabotka calls ZemiOdScan, which resolves IDPopis and runs
''' c:\scanpal\wzemi.bat, waiting for it to finish. It then reads records either from the dBASE
''' table "primi" in C:\Scanpal\ over ODBC (DajKatart) or from a scanner dialog (DajKatartXP),
''' depending on the scanpal_xp parameter. Both readers split each record into an article code of
''' TekParam.ArtSir characters plus a quantity, drop unknown articles, save all rows as one
''' BazaLPopis sheet and offer printing. DbfCn and IDPopis are set by ZemiOdScan before a reader
''' runs, and the reader's UvozRezult is passed to DodajVoStatus.
''' </summary>
Public Class ObrOdScanpal
    Private DbfCn As ADODB.Connection
    Private KolkuTabeli As Integer   'Kolku tabeli gi zema celokupno od baza
    Private UspesnoZavrseno As Boolean = False  'Dali celokupniot prenos e vo red
    Private MojPopis As New BazaPopis   'Popis kade se vnesuvaat stavkite
    Private IDPopis As Integer  'Pokazuva na koj popis stavkite ke odat
    ''' <summary>
    ''' "D" makes DajKatartXP use the ScanpalRut dialog and "X" makes it use ScanRut on a port. Any
    ''' other value selects the ODBC dBASE path through DajKatart.
    ''' </summary>
    Dim ScanpalXP As String = TekParam.ZemiStr("scanpal_xp")

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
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

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-odscanpal", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)

        DodPoleOpisMe("p-OE", 3, lblSifOE, txtSifOE, lblImeOE, 30)
        DodPoleMe("m-datpopis", 8, lblDatum, txtDatum)
        NadoluTekMe(0.3)
        DodPoleMe("prazen", 20, lblNovSistem, chNovSistem)

        NovContainer(pnlDesen)
        DefContainer()
    End Sub


    Private Structure Ceni
        Friend DokCena As Decimal
        Friend MagCena As Decimal
        Friend NabCena As Decimal
    End Structure
    ''' <summary>
    ''' One import outcome. The fields appear in this order as the sub-items of the status row built
    ''' by DodajVoStatus.
    ''' </summary>
    Private Structure UvozRezult
        Friend IzvTabela As String
        Friend KrTabela As String
        Friend Uspeh As Boolean
        Friend VkZapisi As Integer
        Friend PrevZapisi As Integer
        Friend Vreme As TimeSpan
    End Structure
    Protected Overrides Sub DrugoLoad()
        ' The last count prefills the unit and date, so the user normally confirms the latest
        ' count rather than typing it.
        Dim ZaglPopis As ZaglPopis = BazaPopis.NajdiPoslPopis(cn)


        ' When the user is limited to one unit, that unit is forced and the field is locked,
        ' ignoring the unit of the last count.
        If OgraniciSamoNaOrgedVns <> "" Then
            txtSifOE.Text = OgraniciSamoNaOrgedVns
            txtSifOE.ReadOnly = True
        Else
            txtSifOE.Text = ZaglPopis.Sifra_OE
        End If
        txtDatum.Value = ZaglPopis.Datum
        chNovSistem.Text = resTek.GetStrRob("alt-nacin")
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        Me.ActiveControl = txtSifOE
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function
    Protected Overrides Sub IzvrsiObrabotka()
        ZemiOdScan()
        Me.ActiveControl = cmdKraj
    End Sub
    Private Sub ZemiOdScan()
        ' IDPopis is read only after Datum and Sifra_OE are set on MojPopis. A value below 1 stops
        ' the import before the batch file runs or any connection is made.
        With MojPopis
            .Datum = txtDatum.Value
            .Sifra_OE = txtSifOE.Text
            IDPopis = .IDPopis
        End With
        If IDPopis < 1 Then
            TekstPoraki.Text = resTek.GetStrRob("nemapopis")
            Return
        End If

        ' The batch file runs before any source is read, so the dBASE table or scanner data it
        ' prepares is in place first.
        If Not OdDosZemiScanPal() Then Return

        Dim UspehTabela As Boolean
        Dim SqlStr_Konekcija As String

        ' The connection is built only for the dBASE path. On the dialog path DbfCn stays Nothing,
        ' which the close check below relies on.
        If ScanpalXP <> "D" And ScanpalXP <> "X" Then
            SqlStr_Konekcija = "Provider=MSDASQL.1;Persist Security Info=False;Extended Properties=""DSN=dBASE Files;DBQ=#####;DefaultDir=?????;DriverId=533;MaxBufferSize=2048;PageTimeout=5;"""
            DbfCn = New ADODB.Connection
            ' Both placeholders in the template become the same folder, so DBQ and DefaultDir both
            ' point at C:\Scanpal\.
            SqlStr_Konekcija = Replace(SqlStr_Konekcija, "#####", "C:\Scanpal\")
            SqlStr_Konekcija = Replace(SqlStr_Konekcija, "?????", "C:\Scanpal\")
            DbfCn.ConnectionString = SqlStr_Konekcija
        End If

        UspehTabela = False
        Try
            If ScanpalXP <> "D" And ScanpalXP <> "X" Then
                DbfCn.Open()
                TekstPoraki.Text = "Se povrzav so (Dbf) podatocite"
            End If
            ' On the dialog path nothing is opened here, so UspehTabela becomes True without any
            ' connection.
            UspehTabela = True
            System.Windows.Forms.Application.DoEvents()
        Catch exp As Exception
            TekstPoraki.Text = "Izvornata (Dbf) Baza e nedostapna"
            MsgBox("Izvornata (Dbf) Baza e nedostapna")
        End Try
        KolkuTabeli = 0
        If UspehTabela Then
            Try
                Dim ZasTime As DateTime = Now

                KolkuTabeli += 1

                ' Exactly one reader runs, and KolkuTabeli is therefore 1 whenever the source step
                ' succeeded.
                If ScanpalXP = "D" Or ScanpalXP = "X" Then
                    DodajVoStatus(DajKatartXP())
                Else
                    DodajVoStatus(DajKatart())
                End If
            Catch exp As Exception
                With TekstPoraki
                    .Text += vbCrLf & resTek.GetStrRob("neuspesno") & vbCrLf & exp.Message
                End With
            End Try
        End If
        ' Closing only an open connection avoids an error on the dialog path or after a failed
        ' Open. Setting DbfCn to Nothing afterwards means the next run always builds a fresh one.
        If DbfCn IsNot Nothing AndAlso DbfCn.State = CInt(ADODB.ObjectStateEnum.adStateOpen) Then
            DbfCn.Close()
        End If
        DbfCn = Nothing
        ' This records only whether the source was reached. A reader that fails inside the second
        ' Try still leaves it True.
        UspesnoZavrseno = UspehTabela
    End Sub
    Private Function DajKatart() As UvozRezult
        Dim CmdObj As New ADODB.Command  'Zapis komanda
        Dim Rez As UvozRezult
        Dim i As Integer
        Dim BrDokPolSta As Integer
        Dim VoKat As BazaLPopis
        Dim rs As New ADODB.Recordset
        Dim TimeDodadeno As TimeSpan

        Dim TimeZas As DateTime = Now
        Dim Greski As Greski

        VoKat = New BazaLPopis
        BrDokPolSta = 0
        ' The new sheet number is fetched before the user is asked to continue, so it is taken
        ' even if the import is then cancelled.
        BrDokPolSta = BazaLPopis.SledenBroj(IDPopis, cn, True)
        ' Opens the table "primi" on DbfCn. The second argument is not used by PostaviParametri.
        PostaviParametri("primi", "ne-e-vazno", Rez, CmdObj, rs)
        Try
            If Rez.Uspeh Then

                TekstPoraki.Text = "Prevzemam Tabela " & Rez.IzvTabela & " so " & rs.RecordCount.ToString & " zapisi."
                ' Declining returns the default UvozRezult (Uspeh False, counts 0, empty names),
                ' which DodajVoStatus shows as a failed row. The Finally block still closes the
                ' recordset.
                If Not Msg.Norrelor("dali-da-prodolzi", DaNe.Da) Then
                    Return Nothing
                End If

                Dim BrStavki As Integer = -1
                Dim KapekMatrica As Integer = rs.RecordCount
                ' A VB bound of RecordCount gives RecordCount+1 slots, which is enough for every
                ' record to become a row.
                Dim LPopisMatr(KapekMatrica) As LPopis
                Dim ImaStavka As Boolean
                If rs.RecordCount > 0 Then
                    rs.MoveFirst()
                End If
                Dim Kolicina As Decimal
                Dim PomArt As String
                Dim Zap As String

                While Not rs.EOF
                    ImaStavka = True

                    If rs.Fields("zapis").Value Is System.DBNull.Value Then
                        ImaStavka = False
                    End If

                    If ImaStavka Then
                        Zap = Convert.ToString(rs.Fields("zapis").Value).Trim
                        If Zap = "" Or Zap.StartsWith("qkqk") Then
                            ImaStavka = False
                        End If
                    End If


                    If ImaStavka Then
                        ' When AlfaKatart is "N", a record shorter than the code width is dropped.
                        ' Otherwise the whole short record becomes the code with quantity 0.
                        If Zap.Length < TekParam.ArtSir And TekParam.AlfaKatart = "N" Then
                            ImaStavka = False
                        End If
                    End If

                    If ImaStavka Then
                        ' Example with ArtSir 6: "1234562.5" gives code "123456" and
                        ' Konv.TxtVoDec("2.5"). "123456" alone gives quantity 0.
                        If Zap.Length < TekParam.ArtSir Then
                            PomArt = Zap
                        Else
                            PomArt = Zap.Substring(0, TekParam.ArtSir)
                        End If

                        If Zap.Length <= TekParam.ArtSir Then
                            Kolicina = 0
                        Else
                            Kolicina = Konv.TxtVoDec(Zap.Substring(TekParam.ArtSir))
                        End If
                        ' Each code is checked against the article table one record at a time. A
                        ' missing article shows a message per record and is skipped, not fatal.
                        If Not ImaSifraArt(PomArt) Then
                            MsgBox("Ne postoi artiklot " & PomArt & " (nema da se vnese)")
                            ImaStavka = False
                        End If
                    End If


                    If ImaStavka Then

                        BrStavki += 1

                        ' Grows the array by 50 slots whenever the next index passes the current
                        ' bound, keeping the rows already stored.
                        If BrStavki > KapekMatrica Then
                            KapekMatrica += 50
                            ReDim Preserve LPopisMatr(KapekMatrica)
                        End If
                        With LPopisMatr(BrStavki)
                            .Sifra_Art = PomArt
                            .Kolicina = Kolicina

                        End With

                    End If

                    rs.MoveNext()
                    System.Windows.Forms.Application.DoEvents()
                End While
                With VoKat
                    ' All collected rows are saved in one Zacuvaj call as a single new sheet.
                    ' PrevZapisi therefore counts saved sheets and is 1 on success, not the number
                    ' of rows.
                    .Odnovo()
                    .ForsNov = True
                    .Sifra_OE = txtSifOE.Text
                    .Datum = txtDatum.Value
                    .BrojLista = BrDokPolSta

                    .OdScanpal = True
                    .StavkiLPopis = LPopisMatr
                    If .Zacuvaj(Greski) Then
                        Rez.PrevZapisi += 1
                    Else
                        ' A sheet not saved (a closed count, or a new number refused) is neither
                        ' announced nor printed.
                        Rez.Uspeh = False
                        TekstPoraki.Text &= vbCrLf & resTek.GetStrRob("neuspesno") & vbCrLf & Greski.Poraka
                        Return Rez
                    End If
                End With
                Msg.Kazi("vnesen-popis", " " & Str(VoKat.BrojLista))

                Dim BrKol As Integer = 1
                Dim PecatiCeni As String = "D"
                ' Printing happens only when the options dialog returns True. BrKol copies are
                ' printed, and a BrKol of 0 prints none; PecatiCeni "N" prints without values,
                ' anything else with values.
                If Izbor.Opcii("pec-dokumenti", "kolku-primeroci", BrKol, "vredn-da-ne", PecatiCeni) Then
                    Dim PecatiVrednosti As DaNe
                    If PecatiCeni = "N" Then
                        PecatiVrednosti = DaNe.Ne
                    Else
                        PecatiVrednosti = DaNe.Da
                    End If
                    For i = 1 To BrKol
                        IzvPopis.Art("P", VoKat.Sifra_OE, VoKat.Datum, VoKat.BrojLista.ToString, PecatiVrednosti, "", "", DaNe.Ne)
                    Next
                End If

            Else
                TekstPoraki.Text = "Ne uspeav da ja otvoram tabelata " & Rez.IzvTabela
            End If
        Catch exp As Exception
            MessageBox.Show(exp.Message)
            Rez.Uspeh = False
        Finally
            ' Runs on every exit from the Try, including the early Return Nothing and Return Rez,
            ' so the recordset is always closed when open.
            If rs.State = CInt(ADODB.ObjectStateEnum.adStateOpen) Then
                rs.Close()
            End If
            rs = Nothing
            CmdObj = Nothing
        End Try

        ' The elapsed time starts before the sheet number lookup, so it includes time spent in
        ' prompts and print dialogs.
        Dim TimeSledno As DateTime = Now
        TimeDodadeno = TimeSledno.Subtract(TimeZas)
        Rez.Vreme = TimeDodadeno

        With TekstPoraki
            If Rez.Uspeh Then
                .Text &= vbCrLf & resTek.GetStrRob("uspesno")
            End If
        End With

        Return Rez
    End Function

    Private Function DajKatartXP() As UvozRezult
        Dim i As Integer

        Dim Rez As UvozRezult
        Dim k As Integer
        Dim PomKol As Decimal
        Dim OpcDok As Integer

        Dim TimeDodadeno As TimeSpan

        Dim TimeZas As DateTime = Now
        Dim Greski As Greski


        Dim BrDokPolSta As Integer
        Dim VoKat As BazaLPopis

        VoKat = New BazaLPopis
        BrDokPolSta = 0
        BrDokPolSta = BazaLPopis.SledenBroj(IDPopis, cn, True)

        ' When "D", each scanner record carries a document number after the quantity, and it is
        ' stored as BrojDokOpc.
        Dim ZemiKolic As String = TekParam.ZemiStr("scan_dokbr")

        Dim SiteZapisi() As String
        Dim ScanPort As Integer = TekParam.ZemiInt("Port_Scanp")

        ' Both dialogs hand back the raw records as a string array. Nothing means no data was
        ' received, and the import is marked failed without any prompt.
        If ScanpalXP = "D" Then
            Dim frm As New ScanpalRut
            frm.ShowDialog()
            SiteZapisi = frm.SiteZapisi
        Else
            Dim frmS As New ScanRut("ZEMI", ScanPort)
            frmS.ShowDialog()
            SiteZapisi = frmS.SiteZapisi
        End If
        If SiteZapisi Is Nothing Then
            Rez.Uspeh = False
        Else
            Rez.Uspeh = True
            Rez.VkZapisi = SiteZapisi.Length
        End If
        Try
            If Rez.Uspeh Then
                TekstPoraki.Text = "Prevzemam Tabela " & Rez.IzvTabela & " so " & SiteZapisi.Length.ToString & " zapisi."

                If Not Msg.Norrelor("dali-da-prodolzi", DaNe.Da) Then
                    Return Nothing
                End If

                Dim Navleze As Integer
                Dim VkLPopis As Integer
                Dim ImaStavka As Boolean
                Dim Zap As String
                Dim Artikl_TA As String

                VkLPopis = -1
                Navleze = SiteZapisi.Length
                ' Sized like the dBASE reader: one slot more than the number of received records.
                Dim LPopisM(Navleze) As LPopis
                For k = 0 To Navleze - 1

                    ImaStavka = True

                    If ImaStavka Then
                        Zap = SiteZapisi(k).Trim
                        If Zap = "" Or Zap.StartsWith("qkqk") Then
                            ImaStavka = False
                        End If
                    End If


                    If ImaStavka Then
                        If Zap.Length < TekParam.ArtSir And TekParam.AlfaKatart = "N" Then
                            ImaStavka = False
                        End If
                    End If

                    If ImaStavka Then
                        If Zap.Length < TekParam.ArtSir Then
                            Artikl_TA = Zap
                        Else
                            Artikl_TA = Zap.Substring(0, TekParam.ArtSir)
                        End If
                        ' Example with ArtSir 6 and scan_dokbr "D": "123456000001500 42" has
                        ' length 18, which is over 16. The quantity comes from the 9 characters
                        ' "000001500" and the document number from "42", with the character
                        ' between them skipped. A record of 16 or fewer characters gets quantity
                        ' and document number 0.
                        If ZemiKolic = "D" Then
                            If Zap.Length <= TekParam.ArtSir + 10 Then
                                PomKol = 0
                                OpcDok = 0
                            Else
                                PomKol = Konv.TxtVoDec(Zap.Substring(TekParam.ArtSir, 9))
                                OpcDok = Konv.TxtVoInt(Zap.Substring(TekParam.ArtSir + 10))
                            End If
                        Else
                            ' Without the document-number layout, everything after the code is the
                            ' quantity, as in DajKatart, and OpcDok stays 0 because it is never
                            ' assigned.
                            If Zap.Length <= TekParam.ArtSir Then
                                PomKol = 0
                            Else
                                PomKol = Konv.TxtVoDec(Zap.Substring(TekParam.ArtSir))
                            End If
                        End If
                        If Not ImaSifraArt(Artikl_TA) Then
                            MsgBox("Ne postoi artiklot " & Artikl_TA & " (nema da se vnese)")
                            ImaStavka = False
                        End If
                    End If


                    If ImaStavka Then
                        VkLPopis += 1

                        ' Same growth rule as DajKatart: 50 more slots whenever the index passes
                        ' the bound.
                        If VkLPopis > Navleze Then
                            Navleze += 50
                            ReDim Preserve LPopisM(Navleze)
                        End If
                        With LPopisM(VkLPopis)
                            .Sifra_Art = Artikl_TA
                            .Kolicina = PomKol
                            .BrojDokOpc = OpcDok

                        End With

                    End If

                    System.Windows.Forms.Application.DoEvents()
                Next k

                With VoKat
                    .Odnovo()
                    .ForsNov = True
                    .Sifra_OE = txtSifOE.Text
                    .Datum = txtDatum.Value
                    .BrojLista = BrDokPolSta

                    .OdScanpal = True
                    .StavkiLPopis = LPopisM
                    ' As in DajKatart, a save failure appends Greski.Poraka and returns at once,
                    ' so nothing is announced or printed.
                    If .Zacuvaj(Greski) Then
                        Rez.PrevZapisi += 1
                    Else
                        Rez.Uspeh = False
                        TekstPoraki.Text &= vbCrLf & resTek.GetStrRob("neuspesno") & vbCrLf & Greski.Poraka
                        Return Rez
                    End If
                End With
                Msg.Kazi("vnesen-popis", " " & Str(BrDokPolSta))

                Dim BrKol As Integer = 1
                Dim PecatiCeni As String = "D"
                If Izbor.Opcii("pec-dokumenti", "kolku-primeroci", BrKol, "vredn-da-ne", PecatiCeni) Then
                    Dim PecatiVrednosti As DaNe
                    If PecatiCeni = "N" Then
                        PecatiVrednosti = DaNe.Ne
                    Else
                        PecatiVrednosti = DaNe.Da
                    End If
                    For i = 1 To BrKol
                        IzvPopis.Art("P", VoKat.Sifra_OE, VoKat.Datum, VoKat.BrojLista.ToString, PecatiVrednosti, "", "", DaNe.Ne)
                    Next
                End If

            Else
                TekstPoraki.Text = "Ne uspeav da dobijam nieden podatok " & Rez.IzvTabela
            End If
        Catch exp As Exception
            MessageBox.Show(exp.Message)
            Rez.Uspeh = False
        End Try

        Dim TimeSledno As DateTime = Now
        TimeDodadeno = TimeSledno.Subtract(TimeZas)
        Rez.Vreme = TimeDodadeno

        With TekstPoraki
            If Rez.Uspeh Then
                .Text &= vbCrLf & resTek.GetStrRob("uspesno")
            End If
        End With

        Return Rez
    End Function
    Private Function ImaSifraArt(ByVal wSifra_art As String) As Boolean
        Dim sArt As New BazaArtikl
        Dim Greski As Greski
        ' True only when Podigni finds an existing article with this code. Any error details in
        ' Greski are discarded.
        Return sArt.Podigni(wSifra_art, PodigniOpcii.Postoecki, Greski)
    End Function

    ''' <summary>
    ''' Fills Rez and opens rs as a table read on DbfCn. DbfCn must already be open, which
    ''' ZemiOdScan ensures before DajKatart runs.
    ''' </summary>
    Private Sub PostaviParametri(ByVal ImeIzvTbl As String, ByVal Ime_Proc As String, ByRef Rez As UvozRezult, ByRef cmd As ADODB.Command, ByRef rs As ADODB.Recordset)
        Rez.IzvTabela = ImeIzvTbl
        Rez.Uspeh = False
        Rez.VkZapisi = 0
        Rez.PrevZapisi = 0

        'zapisi vo komandata
        With cmd
            .ActiveConnection = DbfCn
            .CommandType = ADODB.CommandTypeEnum.adCmdTable
            .CommandText = Rez.IzvTabela
            .CommandTimeout = 60
        End With
        'zapisi vo setot recordset
        With rs
            .Source = cmd
            ' A client-side static cursor lets RecordCount return the real row count, which
            ' DajKatart uses for the message and the array size.
            .CursorLocation = ADODB.CursorLocationEnum.adUseClient
            .CursorType = ADODB.CursorTypeEnum.adOpenStatic
            Try
                .Open()
                Rez.Uspeh = True
                Rez.VkZapisi = .RecordCount
            Catch exp As Exception
                ' A missing or unreadable table only shows a message. Uspeh stays False, so
                ' DajKatart skips the import and reports that the table could not be opened.
                MsgBox("Ja nema datotekata " & Rez.IzvTabela)
                Rez.VkZapisi = 0
                Rez.Uspeh = False
            Finally
                Rez.PrevZapisi = 0
            End Try

        End With
    End Sub
    Private u As Integer
    ''' <summary>
    ''' Builds one status row from an UvozRezult: the number column is always "1", followed by
    ''' source, target, outcome text, total records, transferred count and elapsed time. The row is
    ''' coloured AntiqueWhite on success and red on failure.
    ''' </summary>
    Private Sub DodajVoStatus(ByVal Rez As UvozRezult)
        u = 1
        Dim NovIt As New ListViewItem(u.ToString)
        With NovIt
            .SubItems.Add(Rez.IzvTabela)
            .SubItems.Add(Rez.KrTabela)
            .SubItems.Add(CStr(IIf(Rez.Uspeh, "Uspeh", "Neuspeh")))
            .SubItems.Add(Rez.VkZapisi.ToString)
            .SubItems.Add(Rez.PrevZapisi.ToString)
            .SubItems.Add(Rez.Vreme.ToString)
            If Rez.Uspeh Then
                .BackColor = System.Drawing.Color.AntiqueWhite
            Else
                .BackColor = System.Drawing.Color.Red
            End If
        End With
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Private Function OdDosZemiScanPal() As Boolean
        Dim StrBat As String
        Dim Pat As String = " "

        ' Checked, the command becomes "c:\scanpal\wzemi.bat XP". Unchecked, it is
        ' "c:\scanpal\wzemi.bat " with a trailing space and no argument.
        If chNovSistem.Checked Then
            Pat &= "XP"

        End If

        StrBat = "c:\scanpal\wzemi.bat" & Pat

        ' Waits for the batch to finish before returning. The result is always True, so ZemiOdScan
        ' never stops at this step.
        Shell(StrBat, AppWinStyle.MaximizedFocus, True)
        Return True
    End Function

    Private Sub txtSifOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOE.Validated
        Dim wSif_OE As String = txtSifOE.Text.Trim
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        ' The empty first entry is kept as the first element of the left menu list.
        Dim MeniLevo() As String = {"", "a-lpopis", "a-od-scanpal", "a-art_popis", "a-art_vo_popis", "a-lista_popis", "a-sostart", "a-tekzal", "a-kartart"}
        Return MeniLevo
    End Function

End Class
