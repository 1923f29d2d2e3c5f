''' <summary>
''' Turns scanned article lines into BazaNaracki documents. A fixed batch file is run first, then
''' the lines are read either from the "primi" table over an ADODB connection or from the SiteZapisi
''' array of a ScanpalRut or ScanRut dialog, as the scanpal_xp parameter chooses. Each accepted line
''' is split into an article code of TekParam.ArtSir characters and a quantity, lines with unknown
''' articles are dropped, and repeated codes are summed into one item. SrediStavki then fills prices
''' and tax before an order is saved and printed, or opened in a MaskNar form. With scan_dokbr set
''' to "D", items also carry a document number and one order is saved per number through
''' ZapisiNizaNaracki, while the shared PrevzGeneralno functions reuse the same reading path to
''' return plain code and quantity arrays.
''' </summary>
Public Class ObrDokOdScanpal

    ''' <summary>
    ''' Outcome of one table read: IzvTabela holds the table name, Uspeh tells whether it opened,
    ''' VkZapisi is its record count, and PrevZapisi is raised by DajDokument when an order is
    ''' saved.
    ''' </summary>
    Private Structure UvozRezult
        Friend IzvTabela As String
        Friend KrTabela As String
        Friend Uspeh As Boolean
        Friend VkZapisi As Integer
        Friend PrevZapisi As Integer
    End Structure

    Private Structure Ceni
        Friend DokCena As Decimal
        Friend MagCena As Decimal
        Friend NabCena As Decimal
    End Structure

    ''' <summary>
    ''' Item built by the shared reading path: article code, summed quantity and, in the scan_dokbr
    ''' "D" line format, the document number parsed from the line. PrevzGeneralno and
    ''' PrevzGeneralnoNar copy only the code and quantity out of it.
    ''' </summary>
    Private Structure StavKratok
        Dim STSifra_art As String
        Dim STKolic As Decimal
        Dim STBrojDokOpc As Integer
    End Structure

    ''' <summary>
    ''' Copy of an item that carries a sort key, so Array.Sort in ZapisiNizaNaracki can group items
    ''' by document number; STPodred is built there.
    ''' </summary>
    Private Structure StavKratokSpecSort
        Implements IComparable
        Dim STSifra_art As String
        Dim STKolic As Decimal
        Dim STBrojDokOpc As Integer
        Dim STPodred As String

        ''' <summary>
        ''' Compares STPodred strings. Both parts of the key are zero-padded to a fixed width, so
        ''' for non-negative numbers this gives document-number order first and original position
        ''' second.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
            CompareTo = STPodred.CompareTo(CType(obj, StavKratokSpecSort).STPodred)
        End Function
    End Structure

    ''' <summary>
    ''' Read once when the form is created. The value "D" hides the customer field, makes "2" the
    ''' default unit and makes DajDokumentXP save one order per scanned document number.
    ''' </summary>
    Private ScanDokBrGlob As String = TekParam.ZemiStr("scan_dokbr")

    ''' <summary>
    ''' Reset to 0 and raised once per run of ZemiOdScan.
    ''' </summary>
    Private KolkuTabeli As Integer
    ''' <summary>
    ''' Set at the end of ZemiOdScan from its Uspeh flag.
    ''' </summary>
    Private UspesnoZavrseno As Boolean = False

    Private MojPopis As New BazaPopis
    Private IDPopis As Integer

    Private GreskaProv As New ErrorProvider()
    Private lblSifOE As New Label
    Private lblImeOE As New Label
    ''' <summary>
    ''' Its trimmed text becomes Sifra_oe of every order created here and is the unit passed to
    ''' pricing and to the permission check.
    ''' </summary>
    Private WithEvents txtSifOE As TugaSifra = New TugaSifra("OrgEd", 3, lblImeOE, GreskaProv)

    Private lblDatum As New Label
    Private WithEvents txtDatum As DatumTextBox = New DatumTextBox

    Dim lblSifra_kup As New Label

    Dim lblImeKup As New Label
    ''' <summary>
    ''' Copied into Sifra_Kup in the single-order path. In the scan_dokbr "D" path the field is not
    ''' on the screen, and ZacuvajEdnaNaracka leaves the customer empty.
    ''' </summary>
    Public WithEvents txtSifra_kup As TugaSifra = New TugaSifra("Komint", 6, lblImeKup, GreskaProv)
    ''' <summary>
    ''' Order type written into Sifra_Nar of every order this screen creates; together with the unit
    ''' it decides which SledenBroj sequence supplies the order number.
    ''' </summary>
    Dim bFixTipNar As String = "951"

    Dim lblNovSistem As New Label
    ''' <summary>
    ''' When checked, ZemiOdScan runs the batch file with the extra " XP" argument.
    ''' </summary>
    Private WithEvents chNovSistem As WTrgP.OpstCheckBox = New OpstCheckBox()


    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub


    Protected Overrides Function ImeObrabotka() As String
        ImeObrabotka = ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        ImaDodOpc = False
    End Function


    Protected Overrides Function DaliMozePak() As Boolean
        DaliMozePak = False
    End Function


    ''' <summary>
    ''' Lays out the left panel: unit, the optional customer, date and checkbox. GreskaProv gets the
    ''' form as its container before the lookup fields that report through it are added.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-odscanpal", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)

        DodPoleOpisMe("p-OE", 3, lblSifOE, txtSifOE, lblImeOE, 30)
        ' The customer field is added only outside scan_dokbr "D" mode, which matches that mode
        ' saving orders without a customer.
        If ScanDokBrGlob <> "D" Then
            DodPoleOpisMe("mp-Sifra_komint", 6, lblSifra_kup, Me.txtSifra_kup, lblImeKup, 30)
        End If

        DodPoleMe("m-datdok", 8, lblDatum, txtDatum)
        NadoluTekMe(0.3)

        DodPoleMe("prazen", 20, lblNovSistem, chNovSistem)

        NovContainer(pnlDesen)

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Dim MPo As ZaglPopis

        MPo = BazaPopis.NajdiPoslPopis(cn)
        ' A non-empty unit restriction fixes the unit and locks the field. Otherwise a default
        ' that depends on scan_dokbr is filled in and stays editable.
        If Zemi.OgraniciSamoNaOrgedVns <> "" Then
            Me.txtSifOE.Text = Zemi.OgraniciSamoNaOrgedVns
            Me.txtSifOE.ReadOnly = True
        Else
            If ScanDokBrGlob = "D" Then
                Me.txtSifOE.Text = "2"
            Else
                Me.txtSifOE.Text = "1"
            End If

        End If

        chNovSistem.Text = resTek.GetStrRob("alt-nacin")

        ' Today's date is the default and becomes Datum_dok of every order created by the run.
        Me.txtDatum.Value = Date.Today

        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)


        Me.ActiveControl = txtSifOE
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = 420
    End Function

    ''' <summary>
    ''' Runs the whole import, then moves focus to the close button so the user can leave after
    ''' reading the messages.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        ZemiOdScan()
        Me.ActiveControl = cmdKraj
    End Sub

    ''' <summary>
    ''' Builds the connection but does not open it, so callers open it and handle the failure. Both
    ''' placeholders are replaced with the same fixed folder, used as DBQ and DefaultDir, where the
    ''' driver looks for the "primi" table.
    ''' </summary>
    Private Shared Sub SetKonString(ByRef DbfCn As ADODB.Connection)
        Dim Con As String

        Con = "Provider=MSDASQL.1;Persist Security Info=False;Extended Properties=""DSN=dBASE Files;DBQ=#####;DefaultDir=?????;DriverId=533;MaxBufferSize=2048;PageTimeout=5;"""

        DbfCn = New ADODB.Connection
        Con = Replace(Con, "#####", "C:\Scanpal\")
        Con = Replace(Con, "?????", "C:\Scanpal\")

        DbfCn.ConnectionString = Con
    End Sub

    ''' <summary>
    ''' Run order matters: the batch file exports the data first, then a connection is opened (or
    ''' skipped for the dialog modes), then one document is read. A DBF connection that fails to
    ''' open stops the run with a message.
    ''' </summary>
    Private Sub ZemiOdScan()
        Dim DbfCn As ADODB.Connection
        Dim SoDosString As String = TekParam.ZemiStr("scanpal_xp")
        Dim Uspeh As Boolean

        ' OdDosZemiScanPal waits for the batch file to finish, so the exported data exists before
        ' reading starts. It returns True in every shown path, so this exit is not taken.
        If OdDosZemiScanPal(chNovSistem.Checked) = False Then
            Exit Sub
        End If

        ' SetKonString is called in every mode, but the connection is opened only in the file mode
        ' below.
        SetKonString(DbfCn)
        Uspeh = False

        ' The values "D" and "X" read lines through a dialog, so the file connection stays closed
        ' and reading is allowed straight away.
        If SoDosString = "D" OrElse SoDosString = "X" Then
            Uspeh = True
        Else
            ' A failed Open leaves Uspeh False, so reading is skipped and UspesnoZavrseno ends up
            ' False.
            Try
                DbfCn.Open()
                TekstPoraki.Text = "Se povrzav so (Dbf) podatocite"
                Uspeh = True
                Application.DoEvents()
            Catch ex As Exception
                TekstPoraki.Text = "Izvornata (Dbf) Baza e nedostapna"
                MsgBox("Izvornata (Dbf) Baza e nedostapna")
            End Try
        End If

        KolkuTabeli = 0

        If Uspeh = True Then
            Dim vreme As Date
            Dim TekVreme As Date
            Dim VrTabela As String
            Dim PrevzOk As Boolean
            Try
                vreme = Now
                KolkuTabeli = KolkuTabeli + 1
                ' In the dialog path Uspeh takes the read result. In the file path Uspeh keeps the
                ' connection result, and only PrevzOk reflects whether the import worked.
                If SoDosString = "D" OrElse SoDosString = "X" Then
                    Uspeh = DajDokumentXP(SoDosString).Uspeh
                    PrevzOk = Uspeh
                Else
                    PrevzOk = DajDokument(DbfCn).Uspeh
                End If
                If PrevzOk Then
                    TekstPoraki.Text += vbCrLf & resTek.GetStrRob("uspesno")
                Else
                    TekstPoraki.Text += vbCrLf & resTek.GetStrRob("neuspesno")
                End If

            Catch ex As Exception
                ' Exceptions from the reading functions are appended to the message box text
                ' instead of stopping the form.
                TekstPoraki.Text += vbCrLf & resTek.GetStrRob("neuspesno") _
                    & vbCrLf & ex.Message
            Finally

            End Try
        End If

        ' Only an opened connection is closed; in the dialog modes it was never opened.
        If DbfCn IsNot Nothing AndAlso DbfCn.State <> ADODB.ObjectStateEnum.adStateClosed Then
            DbfCn.Close()
        End If
        DbfCn = Nothing

        UspesnoZavrseno = Uspeh
    End Sub


    ''' <summary>
    ''' Reads the "primi" rows into items merged by article code and builds one order. It saves the
    ''' order directly or opens it in MaskNar, depending on scanpal_prik. The order number is taken
    ''' before reading, from a separate BazaNaracki.
    ''' </summary>
    Private Function DajDokument(ByVal dbfCn As ADODB.connection) As UvozRezult
        Dim Rezult As UvozRezult
        Dim QuantityDbf As Decimal
        Dim SifArt As String
        Dim MojArt As BazaArtikl
        Dim NarBr As String
        Dim MaNar As BazaNaracki
        Dim AddNar As MaskNar
        Dim ImeArt As String
        Dim Prikazi As Boolean

        Dim cmd As New ADODB.Command()
        Dim rs As New ADODB.Recordset()
        Dim Pom As Boolean = True
        Dim Greski As Greski
        Dim vreme As Date
        Dim i As Integer
        Dim j As Integer
        Dim Nastan As Boolean
        Dim Vkupno As Integer
        Dim MsgStr As String
        Dim TekAlfa As String
        Dim Stavkite() As StaNaracki
        Dim StPom As StaNaracki
        Dim Pozicija As Integer
        Dim MaticnaNar As BazaNaracki
        Dim PomNar As BazaNaracki

        vreme = Now
        MaticnaNar = New BazaNaracki
        PomNar = New BazaNaracki

        ' Any value other than "N" opens the order in a form instead of saving it directly.
        If TekParam.ZemiStr("scanpal_prik") = "N" Then
            Prikazi = False
        Else
            Prikazi = True
        End If


        ' PomNar exists only to get the next number for this unit and order type; MaticnaNar
        ' receives that number later.
        PomNar.Sifra_oe = txtSifOE.Text.Trim
        PomNar.Sifra_Nar = bFixTipNar
        NarBr = PomNar.SledenBroj

        ' Opens the table with a client-side static cursor. Rezult.Uspeh tells whether it opened,
        ' and the else branch reports a failure.
        PostaviParametri("primi", "ne-e-vazno", Rezult, cmd, rs, dbfCn)

        Try
            If Rezult.Uspeh Then
                TekstPoraki.Text = ("Prevzemam Tabela " & Rezult.IzvTabela _
                    & " so " & rs.RecordCount.ToString & " zapisi.")
                ' i is the index of the last filled item, and -1 means none. ReDim takes an upper
                ' bound, so the array starts with RecordCount + 1 slots.
                i = -1
                Vkupno = rs.RecordCount
                ReDim Stavkite(Vkupno)
                If rs.RecordCount > 0 Then rs.MoveFirst()

                Do While Not rs.EOF()
                    Pom = True
                    ' A row is skipped when its zapis field is null, when it is empty or starts
                    ' with "qkqk" after trimming, or when it is shorter than ArtSir while
                    ' AlfaKatart is "N".
                    If rs.Fields("zapis").Value Is DBNull.Value Then
                        Pom = False
                    End If

                    If Pom = True Then
                        TekAlfa = Convert.ToString(rs.Fields("zapis").Value).Trim
                        If TekAlfa = "" OrElse TekAlfa.StartsWith("qkqk") Then
                            Pom = False
                        End If
                    End If

                    If Pom = True AndAlso TekAlfa.Length < TekParam.ArtSir AndAlso TekParam.AlfaKatart = "N" Then
                        Pom = False
                    End If

                    If (Pom = True) Then
                        ' Split example with ArtSir 6: "12345610" gives code "123456" and quantity
                        ' text "10". A line of ArtSir characters or fewer gets quantity 0, and a
                        ' shorter one becomes the whole code.
                        If TekAlfa.Length < TekParam.ArtSir Then
                            SifArt = TekAlfa
                        Else
                            SifArt = TekAlfa.Substring(0, TekParam.ArtSir)
                        End If

                        If TekAlfa.Length <= TekParam.ArtSir Then
                            QuantityDbf = 0
                        Else
                            QuantityDbf = Konv.TxtVoDec(TekAlfa.Substring(TekParam.ArtSir))
                        End If

                        ' The article must already exist. Otherwise a message appears and the line
                        ' is dropped; a code repeated on many lines shows the message once per
                        ' line.
                        If ImaSifraArt(SifArt) = False Then
                            MsgBox("Ne postoi artiklot " & SifArt & " (nema da se vnese)")
                            Pom = False
                        End If
                    End If

                    ' Linear search over the items filled so far, by code only. For example
                    ' "12345610" followed by "1234565" gives one item 123456 with quantity 15.
                    Nastan = True

                    If Pom = True Then
                        For j = 0 To i
                            If Stavkite(j).STSifra_Art = SifArt Then
                                Nastan = False
                                Pozicija = j
                                Exit For
                            End If
                        Next
                    End If

                    If (Pom = True) Then
                        If Nastan Then
                            i = i + 1
                            ' When the buffer is full it grows by 50 slots and keeps its contents.
                            If i > Vkupno Then
                                Vkupno += 50
                                ReDim Preserve Stavkite(Vkupno)
                            End If

                            With Stavkite(i)
                                .STSifra_Art = SifArt
                                .STKolic = QuantityDbf
                            End With
                        Else
                            With Stavkite(Pozicija)
                                .STKolic += QuantityDbf
                            End With
                        End If
                    End If

                    rs.MoveNext()
                    Application.DoEvents()
                Loop

                ' The MaskNar form is created with MaticnaNar before the header and items below
                ' are filled in.
                If Prikazi Then
                    AddNar = New MaskNar(MaticnaNar, "a-profak", "D")
                    AddNar.Ednokraten = True
                    AddNar.MdiParent = oForm
                    AddNar.Show()
                    AddNar.NeutralizirajPozicija()
                End If

                With MaticnaNar
                    .Odnovo()
                    .ForsNov = True
                    .Sifra_oe = txtSifOE.Text.Trim
                    .Sifra_Nar = bFixTipNar
                    .Broj_Nar = NarBr

                    .Datum_dok = txtDatum.Value
                    .Identif_Br = ""
                    .Sifra_Kup = Me.txtSifra_kup.Text.Trim
                    .Sifra_Obj = ""
                    .Uces = 0
                    .Rok = 0
                    .Sifra_Pat = ""
                    ' The same "D" flags go to every item in SrediStavki and to
                    ' NajdiSmestiZbirovi, so header and items agree on which prices are given.
                    .DanDokCena = "D"
                    .DanMagCena = "D"
                    .CenaIznos = ""

                    ' Trims the array to the accepted items. With none accepted the array is
                    ' empty, and SrediStavki returns True without doing anything.
                    ReDim Preserve Stavkite(i)
                    ' If pricing fails for any article, the order is neither saved nor handed to
                    ' the form.
                    If SrediStavki(Stavkite, .Sifra_oe) Then
                        .Stavki = Stavkite
                        .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")


                        ' Direct save: on success the saved count is raised, the document number
                        ' is shown and printing is offered.
                        If Prikazi = False Then

                            If .Zacuvaj(Greski) Then
                                Rezult.PrevZapisi = Rezult.PrevZapisi + 1
                                TekstPoraki.Text = "Prevzemeno vo dokument " & UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_Nar, .Broj_Nar)
                                ProbajPecati(.Sifra_oe, .Sifra_Nar, .Broj_Nar)
                            End If
                        Else
                            ' Display mode does not call Zacuvaj. The customer and date go to the
                            ' form, the order is marked DefiniranNov, and articles are checked for
                            ' permission when ProvOptDozv is "D" or "Z".
                            AddNar.DodeliAdhOdScanpal(Me.txtSifra_kup.Text, Me.txtDatum.Value)
                            MaticnaNar.PostaviSostojbaICepnatKogaVekeMoras(SostDataObj.DefiniranNov, True)
                            If (TekParam.ProvOptDozv = "D") OrElse (TekParam.ProvOptDozv = "Z") Then
                                Me.ProveriOptDozv(MaticnaNar)
                            End If

                        End If
                    End If
                End With
            Else
                TekstPoraki.Text = "Ne uspeav da ja otvoram tabelata " & Rezult.IzvTabela
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
            ' Any exception marks the read as failed after it is shown; Finally still closes the
            ' recordset.
            Rezult.Uspeh = False
        Finally
            ' Closes only if PostaviParametri managed to open it.
            If rs.State <> ADODB.ObjectStateEnum.adStateClosed Then
                rs.Close()
            End If
            rs = Nothing
            cmd = Nothing
        End Try

        DajDokument = Rezult
    End Function

    ''' <summary>
    ''' Does the same job as DajDokument, but the lines come from a scanner dialog. In scan_dokbr
    ''' "D" format each line also carries a document number, and one order is saved per number.
    ''' Uspeh is False when the dialog returns nothing.
    ''' </summary>
    Private Function DajDokumentXP(ByVal ScanpalXP As String) As UvozRezult
        Dim Rezult As UvozRezult
        Dim QuantityDbf As Decimal
        Dim SifArt As String
        Dim MojArt As BazaArtikl
        Dim NarBr As String
        Dim MaNar As BazaNaracki
        Dim AddNar As MaskNar
        Dim ImeArt As String
        Dim Prikazi As Boolean

        Dim VremArt As String
        Dim J As Integer
        Dim K As Integer

        Dim Pom As Boolean = True
        Dim Greski As Greski
        Dim vreme As Date
        Dim I As Integer
        Dim Nastan As Boolean
        Dim Vkupno As Integer
        Dim MsgStr As String
        Dim TekAlfa As String
        Dim Stavkite() As StaNaracki
        Dim StPom As StaNaracki
        Dim Pozicija As Integer
        Dim MaticnaNar As BazaNaracki
        Dim PomNar As BazaNaracki
        Dim BrDokOpc As Integer
        Dim ScanDokBr As String
        Dim NizaZapisi() As String
        Dim wPortScanp As Integer

        vreme = Now
        MaticnaNar = New BazaNaracki
        PomNar = New BazaNaracki

        If TekParam.ZemiStr("scanpal_prik") = "N" Then
            Prikazi = False
        Else
            Prikazi = True
        End If

        wPortScanp = TekParam.ZemiInt("Port_Scanp")
        ScanDokBr = TekParam.ZemiStr("scan_dokbr")

        PomNar.Sifra_oe = txtSifOE.Text.Trim
        PomNar.Sifra_Nar = bFixTipNar
        NarBr = PomNar.SledenBroj

        ' "D" shows ScanpalRut. Any other value passed here, which from ZemiOdScan is "X", shows
        ' ScanRut with "ZEMI" and the Port_Scanp port. ShowDialog blocks until the dialog closes.
        If ScanpalXP = "D" Then
            Dim Scan As ScanpalRut
            Scan = New ScanpalRut()
            Scan.ShowDialog()
            NizaZapisi = Scan.SiteZapisi
        Else
            Dim ScanRut As ScanRut
            ScanRut = New ScanRut("ZEMI", wPortScanp)
            ScanRut.ShowDialog()
            NizaZapisi = ScanRut.SiteZapisi

        End If

        ' No array or an empty array ends the run as failed before any order is built.
        If NizaZapisi Is Nothing Then

            Rezult.Uspeh = False
            Return Rezult
        Else
            If NizaZapisi.Length <= 0 Then
                Rezult.Uspeh = False
                Return Rezult
            End If
        End If

        Try
            I = -1
            Vkupno = NizaZapisi.Length()

            ReDim Stavkite(Vkupno)
            For J = 0 To NizaZapisi.Length - 1
                Pom = True

                If Pom = True Then
                    TekAlfa = NizaZapisi(J).Trim
                    If TekAlfa = "" OrElse TekAlfa.StartsWith("qkqk") Then
                        Pom = False
                    End If
                End If

                If Pom = True AndAlso TekAlfa.Length < TekParam.ArtSir AndAlso TekParam.AlfaKatart = "N" Then
                    Pom = False
                End If
                If (Pom = True) Then

                    If TekAlfa.Length < TekParam.ArtSir Then
                        SifArt = TekAlfa
                    Else
                        SifArt = TekAlfa.Substring(0, TekParam.ArtSir)
                    End If

                    BrDokOpc = 0
                    ' Document-number layout, for example with ArtSir 6 and "123456000000012 42":
                    ' code is characters 0-5, quantity is the nine characters "000000012", one
                    ' character is skipped, and the number is "42". Lines of ArtSir + 10
                    ' characters or fewer get quantity 0 and number 0.
                    If ScanDokBr = "D" Then
                        If TekAlfa.Length <= TekParam.ArtSir + 10 Then
                            QuantityDbf = 0
                        Else
                            QuantityDbf = Konv.TxtVoDec(TekAlfa.Substring(TekParam.ArtSir, 9))
                            BrDokOpc = Konv.TxtVoInt(TekAlfa.Substring(TekParam.ArtSir + 10))
                        End If
                    Else


                        If TekAlfa.Length <= TekParam.ArtSir Then
                            QuantityDbf = 0
                        Else
                            QuantityDbf = Konv.TxtVoDec(TekAlfa.Substring(TekParam.ArtSir))
                        End If
                    End If

                    If ImaSifraArt(SifArt) = False Then
                        MsgBox("Ne postoi artiklot " & SifArt & " (nema da se vnese)")
                        Pom = False
                    End If
                End If

                Nastan = True

                If Pom = True Then
                    For K = 0 To I
                        ' Items merge only when both code and document number match, so one
                        ' article scanned under two numbers stays two items.
                        If Stavkite(K).STSifra_art = SifArt AndAlso Stavkite(K).STBrojDokOpc = BrDokOpc Then
                            Nastan = False
                            Pozicija = K
                            Exit For
                        End If
                    Next
                End If

                If (Pom = True) Then
                    If Nastan Then
                        I = I + 1
                        If I > Vkupno Then
                            Vkupno += 50
                            ReDim Preserve Stavkite(Vkupno)
                        End If

                        With Stavkite(I)
                            .STSifra_art = SifArt
                            .STKolic = QuantityDbf
                            .STBrojDokOpc = BrDokOpc
                        End With
                    Else
                        With Stavkite(Pozicija)
                            .STKolic += QuantityDbf
                        End With
                    End If
                End If
            Next

            ' In this mode the items are trimmed and split into one saved order per document
            ' number. Prikazi, the customer field and the reserved NarBr are not used.
            If ScanDokBrGlob = "D" Then
                ReDim Preserve Stavkite(I)
                Rezult.Uspeh = ZapisiNizaNaracki(Stavkite)

                Return Rezult
            End If
            If Prikazi Then
                AddNar = New MaskNar(MaticnaNar, "a-profak", "D")
                AddNar.Ednokraten = True
                AddNar.MdiParent = oForm
                AddNar.Show()
                AddNar.NeutralizirajPozicija()
            End If

            With MaticnaNar
                .Odnovo()
                .ForsNov = True
                .Sifra_oe = txtSifOE.Text.Trim
                .Sifra_Nar = bFixTipNar
                .Broj_Nar = NarBr

                .Datum_dok = txtDatum.Value
                .Identif_Br = ""
                .Sifra_Kup = Me.txtSifra_kup.Text.Trim
                .Sifra_Obj = ""
                .Uces = 0
                .Rok = 0
                .Sifra_Pat = ""
                .DanDokCena = "D"
                .DanMagCena = "D"
                .CenaIznos = ""

                ' Same single-order build as DajDokument.
                ReDim Preserve Stavkite(I)
                If SrediStavki(Stavkite, .Sifra_oe) Then
                    .Stavki = Stavkite
                    .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")


                    If Prikazi = False Then

                        If .Zacuvaj(Greski) Then
                            Rezult.PrevZapisi = Rezult.PrevZapisi + 1
                            TekstPoraki.Text = "Prevzemeno vo dokument " & UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_Nar, .Broj_Nar)
                            ProbajPecati(.Sifra_oe, .Sifra_Nar, .Broj_Nar)
                        End If
                    Else
                        AddNar.DodeliAdhOdScanpal(Me.txtSifra_kup.Text, Me.txtDatum.Value)
                        MaticnaNar.PostaviSostojbaICepnatKogaVekeMoras(SostDataObj.DefiniranNov, True)

                        If (TekParam.ProvOptDozv = "D") OrElse (TekParam.ProvOptDozv = "Z") Then
                            Me.ProveriOptDozv(MaticnaNar)
                        End If

                    End If
                End If

                ' This is set once the block is reached, whether or not SrediStavki or Zacuvaj
                ' succeeded.
                Rezult.Uspeh = True
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
            Rezult.Uspeh = False
        Finally
        End Try

        DajDokumentXP = Rezult
    End Function

    ''' <summary>
    ''' Public entry that returns scanned items as Stavr, filling only the code and quantity. The
    ''' caller's array is replaced only on success.
    ''' </summary>
    Public Shared Function PrevzGeneralno(ByRef Stavkite() As WTrgP.Stavr) As Boolean
        Dim Stavki() As StavKratok
        Dim GornaGr As Integer
        Dim i As Integer
        Dim Pom As Boolean

        Pom = PrevzKratok(Stavki)

        If Pom = False Then
            Return False
        Else
            GornaGr = UBound(Stavki)
            ' UBound of an empty array is -1, so an empty result gives an empty Stavkite.
            ReDim Stavkite(GornaGr)

            For i = 0 To GornaGr
                Stavkite(i).STSifra_Art = Stavki(i).STSifra_art
                Stavkite(i).STKolic = Stavki(i).STKolic
            Next

            Return True
        End If
    End Function

    ''' <summary>
    ''' Same as PrevzGeneralno but fills StaNaracki items.
    ''' </summary>
    Public Shared Function PrevzGeneralnoNar(ByRef Stavkite() As StaNaracki) As Boolean
        Dim Stavki() As StavKratok
        Dim GornaGr As Integer
        Dim i As Integer
        Dim Pom As Boolean

        Pom = PrevzKratok(Stavki)

        If Pom = False Then
            Return False
        Else
            GornaGr = UBound(Stavki)
            ReDim Stavkite(GornaGr)

            For i = 0 To GornaGr
                Stavkite(i).STSifra_Art = Stavki(i).STSifra_art
                Stavkite(i).STKolic = Stavki(i).STKolic
            Next

            Return True
        End If

    End Function

    ''' <summary>
    ''' Shared reading path without an order: it runs the batch file without " XP", then reads by
    ''' dialog or by file. The connection is created only in the file mode, so DbfCn may be Nothing
    ''' when the closing check runs.
    ''' </summary>
    Private Shared Function PrevzKratok(ByRef Stavkite() As StavKratok) As Boolean
        Dim DbfCn As ADODB.Connection
        Dim SoDosString As String = TekParam.ZemiStr("scanpal_xp")
        Dim Uspeh As Boolean

        If OdDosZemiScanPal(False) = False Then
            Return False
        End If

        Uspeh = False

        If SoDosString = "D" OrElse SoDosString = "X" Then
            Uspeh = True
        Else
            SetKonString(DbfCn)

            Try
                DbfCn.Open()
                Uspeh = True
                Application.DoEvents()
            Catch ex As Exception
                MsgBox("Izvornata (Dbf) Baza e nedostapna")
            End Try
        End If


        If Uspeh = True Then
            Try
                If SoDosString = "D" OrElse SoDosString = "X" Then
                    Uspeh = CistoPrevzGeneralnoXP(Stavkite, SoDosString)
                Else
                    Uspeh = CistoPrevzGeneralno(DbfCn, Stavkite)
                End If
            Catch ex As Exception
                Uspeh = False
                MsgBox(ex.Message)
            End Try
        End If

        If DbfCn IsNot Nothing AndAlso DbfCn.State <> ADODB.ObjectStateEnum.adStateClosed Then
            DbfCn.Close()
        End If
        DbfCn = Nothing

        Return Uspeh
    End Function

    ''' <summary>
    ''' Parses and merges "primi" rows exactly as DajDokument does, but returns the items instead of
    ''' building an order. True means the table was read to the end, even when no line was accepted.
    ''' </summary>
    Private Shared Function CistoPrevzGeneralno(ByVal dbfCn As ADODB.connection, ByRef Stavki() As StavKratok) As Boolean
        Dim Rezult As UvozRezult
        Dim QuantityDbf As Decimal
        Dim SifArt As String
        Dim MojArt As BazaArtikl
        Dim NarBr As String
        Dim MaNar As BazaNaracki
        Dim AddNar As MaskNar
        Dim ImeArt As String

        Dim cmd As New ADODB.Command()
        Dim rs As New ADODB.Recordset()
        Dim Pom As Boolean = True
        Dim Greski As Greski
        Dim vreme As Date
        Dim i As Integer
        Dim j As Integer
        Dim Nastan As Boolean
        Dim Vkupno As Integer
        Dim MsgStr As String
        Dim TekAlfa As String
        Dim StPom As StavKratok
        Dim Pozicija As Integer
        Dim MaticnaNar As BazaNaracki
        Dim PomNar As BazaNaracki
        Dim Uspeh As Boolean

        Uspeh = False

        PostaviParametri("primi", "ne-e-vazno", Rezult, cmd, rs, dbfCn)

        Try
            If Rezult.Uspeh Then
                i = -1
                Vkupno = rs.RecordCount
                ReDim Stavki(Vkupno)
                If rs.RecordCount > 0 Then rs.MoveFirst()

                Do While Not rs.EOF()
                    Pom = True
                    If rs.Fields("zapis").Value Is DBNull.Value Then
                        Pom = False
                    End If

                    If Pom = True Then
                        TekAlfa = Convert.ToString(rs.Fields("zapis").Value).Trim
                        If TekAlfa = "" OrElse TekAlfa.StartsWith("qkqk") Then
                            Pom = False
                        End If
                    End If

                    If Pom = True AndAlso TekAlfa.Length < TekParam.ArtSir AndAlso TekParam.AlfaKatart = "N" Then
                        Pom = False
                    End If

                    If (Pom = True) Then
                        If TekAlfa.Length < TekParam.ArtSir Then
                            SifArt = TekAlfa
                        Else
                            SifArt = TekAlfa.Substring(0, TekParam.ArtSir)
                        End If

                        If TekAlfa.Length <= TekParam.ArtSir Then
                            QuantityDbf = 0
                        Else
                            QuantityDbf = Konv.TxtVoDec(TekAlfa.Substring(TekParam.ArtSir))
                        End If

                        If ImaSifraArt(SifArt) = False Then
                            MsgBox("Ne postoi artiklot " & SifArt & " (nema da se vnese)")
                            Pom = False
                        End If
                    End If

                    Nastan = True

                    If Pom = True Then
                        For j = 0 To i
                            If Stavki(j).STSifra_art = SifArt Then
                                Nastan = False
                                Pozicija = j
                                Exit For
                            End If
                        Next
                    End If

                    If (Pom = True) Then
                        If Nastan Then
                            i = i + 1
                            If i > Vkupno Then
                                Vkupno += 50
                                ReDim Preserve Stavki(Vkupno)
                            End If

                            With Stavki(i)
                                .STSifra_art = SifArt
                                .STKolic = QuantityDbf
                            End With
                        Else
                            With Stavki(Pozicija)
                                .STKolic += QuantityDbf
                            End With
                        End If
                    End If

                    rs.MoveNext()
                    Application.DoEvents()
                Loop

                Uspeh = True

                ' Trims to the accepted items. With none accepted this leaves an empty array.
                ReDim Preserve Stavki(i)
            Else
                MsgBox("Ne uspeav da ja otvoram tabelata " & Rezult.IzvTabela)
            End If


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
        Finally
            If rs.State <> ADODB.ObjectStateEnum.adStateClosed Then
                rs.Close()
            End If
            rs = Nothing
            cmd = Nothing
        End Try

        CistoPrevzGeneralno = Uspeh
    End Function

    ''' <summary>
    ''' Dialog counterpart of CistoPrevzGeneralno, with the same line formats and merging rules as
    ''' DajDokumentXP. Here J holds the parsed document number.
    ''' </summary>
    Private Shared Function CistoPrevzGeneralnoXP(ByRef Stavki() As StavKratok, ByVal ScanpalXP As String) As Boolean
        Dim Rezult As UvozRezult
        Dim QuantityDbf As Decimal
        Dim SifArt As String
        Dim MojArt As BazaArtikl
        Dim NarBr As String
        Dim MaNar As BazaNaracki
        Dim AddNar As MaskNar
        Dim ImeArt As String

        Dim Pom As Boolean = True
        Dim Greski As Greski
        Dim vreme As Date
        Dim i As Integer
        Dim Nastan As Boolean
        Dim Vkupno As Integer
        Dim MsgStr As String
        Dim TekAlfa As String
        Dim StPom As StavKratok
        Dim Pozicija As Integer
        Dim MaticnaNar As BazaNaracki
        Dim PomNar As BazaNaracki
        Dim Uspeh As Boolean

        Dim wNizaZapisi() As String
        Dim wPortScanp As Integer
        Dim ScanDokBr As String

        wPortScanp = TekParam.ZemiInt("Port_Scanp")
        ScanDokBr = TekParam.ZemiStr("scan_dokbr")
        If ScanpalXP = "D" Then
            Dim Scan As ScanpalRut
            Scan = New ScanpalRut()
            Scan.ShowDialog()
            wNizaZapisi = Scan.SiteZapisi
        Else
            Dim ScanRut As ScanRut
            ScanRut = New ScanRut("ZEMI", wPortScanp)
            ScanRut.ShowDialog()
            wNizaZapisi = ScanRut.SiteZapisi

        End If

        ' A missing array skips reading and ends with a message and False; an empty array gives
        ' True and an empty result.
        If wNizaZapisi Is Nothing Then
            Rezult.Uspeh = False
        Else
            Rezult.Uspeh = True
        End If

        Uspeh = False
        Dim Iz As Integer
        Dim J As Integer
        Dim K As Integer

        Try
            If Rezult.Uspeh Then
                i = -1
                Vkupno = wNizaZapisi.Length()
                ReDim Stavki(Vkupno)
                For Iz = 0 To wNizaZapisi.Length - 1
                    Pom = True
                    If Pom = True Then
                        TekAlfa = wNizaZapisi(Iz).Trim
                        If TekAlfa = "" OrElse TekAlfa.StartsWith("qkqk") Then
                            Pom = False
                        End If
                    End If

                    If Pom = True AndAlso TekAlfa.Length < TekParam.ArtSir AndAlso TekParam.AlfaKatart = "N" Then
                        Pom = False
                    End If

                    If (Pom = True) Then
                        If TekAlfa.Length < TekParam.ArtSir Then
                            SifArt = TekAlfa
                        Else
                            SifArt = TekAlfa.Substring(0, TekParam.ArtSir)
                        End If

                        J = 0
                        ' Same fixed layout as in DajDokumentXP: quantity in the nine characters
                        ' after the code, one character skipped, document number after it.
                        If ScanDokBr = "D" Then
                            If TekAlfa.Length <= TekParam.ArtSir + 10 Then
                                QuantityDbf = 0
                            Else
                                QuantityDbf = Konv.TxtVoDec(TekAlfa.Substring(TekParam.ArtSir, 9))
                                J = Konv.TxtVoInt(TekAlfa.Substring(TekParam.ArtSir + 10))
                            End If
                        Else


                            If TekAlfa.Length <= TekParam.ArtSir Then
                                QuantityDbf = 0
                            Else
                                QuantityDbf = Konv.TxtVoDec(TekAlfa.Substring(TekParam.ArtSir))
                            End If
                        End If

                        If ImaSifraArt(SifArt) = False Then
                            MsgBox("Ne postoi artiklot " & SifArt & " (nema da se vnese)")
                            Pom = False
                        End If
                    End If

                    Nastan = True

                    If Pom = True Then
                        For K = 0 To i
                            If Stavki(K).STSifra_art = SifArt AndAlso Stavki(K).STBrojDokOpc = J Then
                                Nastan = False
                                Pozicija = K
                                Exit For
                            End If
                        Next
                    End If

                    If (Pom = True) Then
                        If Nastan Then
                            i = i + 1
                            If i > Vkupno Then
                                Vkupno += 50
                                ReDim Preserve Stavki(Vkupno)
                            End If

                            With Stavki(i)
                                .STSifra_art = SifArt
                                .STKolic = QuantityDbf
                                .STBrojDokOpc = J
                            End With
                        Else
                            With Stavki(Pozicija)
                                .STKolic += QuantityDbf
                            End With
                        End If
                    End If

                    Application.DoEvents()
                Next

                Uspeh = True

                ReDim Preserve Stavki(i)
            Else
                MsgBox("Ne uspeav da procitam nisto " & Rezult.IzvTabela)
            End If


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
        Finally
        End Try

        CistoPrevzGeneralnoXP = Uspeh
    End Function


    ''' <summary>
    ''' Arrays are reference types, so the changes made here reach the caller's items even though
    ''' the array is passed ByVal. The loop stops at the first article NajdiCeniITar cannot price
    ''' and returns False, with earlier items already filled. An empty array returns True.
    ''' </summary>
    Private Shared Function SrediStavki(ByVal Stavki() As StaNaracki, ByVal wSifOe As String) As Boolean
        Dim i As Integer
        Dim DCena As Decimal
        Dim ECena As String
        Dim ImeArt As String
        Dim PoCena As Decimal
        Dim RokUp As String
        Dim TarStopa As String
        Dim Uspeh As Boolean

        Uspeh = True
        For i = 0 To UBound(Stavki)
            Uspeh = UnvMater.NajdiCeniITar(wSifOe, Stavki(i).STSifra_Art, DCena, TarStopa, PoCena, ImeArt, ECena, "")
            If Uspeh = False Then
                Exit For
            End If

            Stavki(i).STImeArt = ImeArt
            Stavki(i).STSEdmera = ECena
            ' Line numbers are 1-based in array order.
            Stavki(i).STRBr = i + 1
            Stavki(i).STPTar = TarStopa
            Stavki(i).STPOsn = PoCena
            Stavki(i).STPOsnPren = Stavki(i).STPOsn
            Stavki(i).STDokCena = DCena
            ' Both the document price and the warehouse price take the DCena found for the
            ' article.
            Stavki(i).STMagCena = DCena
            Stavki(i).STUces = 0
            Stavki(i).STDanDokCena = "D"
            Stavki(i).STDanMagCena = "D"
            Stavki(i).STCenaIznos = "N"
            Stavki(i).STImeMat = ""
            Stavki(i).STEdMera = ""
            Stavki(i).STNarIdOdNar = 0
            Stavki(i).STKutijaBr = ""
            Stavki(i).STLokacija = ""
            Stavki(i).STKontrSer = ""
            Stavki(i).STPaketi = 0
        Next

        SrediStavki = Uspeh
    End Function

    ''' <summary>
    ''' True when Podigni, run with the Postoecki option, loads the article.
    ''' </summary>
    Private Shared Function ImaSifraArt(ByVal wSifra_art As String) As Boolean
        Dim MojArt As BazaArtikl
        Dim Greski As Greski

        MojArt = New BazaArtikl
        ImaSifraArt = MojArt.Podigni(wSifra_art, PodigniOpcii.Postoecki, Greski)
    End Function

    ''' <summary>
    ''' Opens the table named by ImeIzvTbl as a table command with a 60-second timeout. The
    ''' client-side static cursor makes RecordCount known before the rows are walked. If Open fails,
    ''' a message is shown and Rez reports failure with zero counts.
    ''' </summary>
    Private Shared Sub PostaviParametri(ByVal ImeIzvTbl As String, ByVal Ime_Proc As String, _
        ByRef Rez As UvozRezult, _
        ByRef cmd As ADODB.Command, ByRef rs As ADODB.Recordset, ByVal dbfCn As ADODB.connection)


        Rez.IzvTabela = ImeIzvTbl
        Rez.Uspeh = False
        Rez.VkZapisi = 0
        Rez.PrevZapisi = 0

        With cmd
            .ActiveConnection = dbfCn
            .CommandType = ADODB.CommandTypeEnum.adCmdTable
            .CommandText = Rez.IzvTabela

            .CommandTimeout = 60
        End With

        With rs
            .Source = cmd
            .CursorLocation = ADODB.CursorLocationEnum.adUseClient
            .CursorType = ADODB.CursorTypeEnum.adOpenStatic

            Try
                .Open()
                Rez.Uspeh = True
                Rez.VkZapisi = .RecordCount
            Catch ex As Exception
                MsgBox("Ja nema datotekata " & Rez.IzvTabela)
                Rez.VkZapisi = 0
                Rez.Uspeh = False
            Finally
                Rez.PrevZapisi = 0
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Shell with Wait set to True blocks until the batch file exits, so the export is complete
    ''' before any reading. " XP" is appended when the alternate mode is chosen, and the result is
    ''' True in all shown paths.
    ''' </summary>
    Private Shared Function OdDosZemiScanPal(ByVal wDaliNovSistem As Boolean) As Boolean
        Dim s As String
        Dim Uspeh As Boolean

        s = "c:\scanpal\wzemi.bat"
        If wDaliNovSistem Then
            s += " XP"
        End If
        Shell(s, AppWinStyle.MaximizedFocus, True)

        OdDosZemiScanPal = True
    End Function

    Private Sub txtSifOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOE.Validated
        txtSifOE.Text = txtSifOE.Text.Trim
    End Sub

    ''' <summary>
    ''' The copy count starts at TekParam.F3FriFri and can be changed in Izbor.Opcii. If the choice
    ''' is cancelled nothing prints; otherwise the document is printed that many times.
    ''' </summary>
    Private Sub ProbajPecati(ByVal wSifOe As String, ByVal wSifNar As String, ByVal wBrojNar As String)
        Dim PecatiKolku As Integer
        Dim i As Integer

        PecatiKolku = TekParam.F3FriFri
        If Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", PecatiKolku) = False Then
            Exit Sub
        End If

        Application.DoEvents()
        For i = 1 To PecatiKolku
            IzvMater.Naracka("P", wSifOe, wSifNar, wBrojNar, False, "", DaNe.Da, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
        Next
    End Sub

    ''' <summary>
    ''' Calls the stored-procedure check once per item; the per-item results are not used. An order
    ''' without items is skipped.
    ''' </summary>
    Private Sub ProveriOptDozv(ByVal MojNar As BazaNaracki)
        Dim i As Integer
        Dim VkStavki As Integer
        Dim Stavki() As StaNaracki

        If MojNar.Stavki Is Nothing Then Exit Sub

        VkStavki = UBound(MojNar.Stavki)

        For i = 0 To VkStavki
            With MojNar.Stavki(i)
                ProvEdenOeArtDozv(MojNar.Sifra_oe, .STSifra_Art, .STImeArt)
            End With
        Next
    End Sub

    ''' <summary>
    ''' Asks SP_OptZal_Dozv whether the article is allowed in the unit. A blank code or unit returns
    ''' True without a query. True also requires a return value of 0 from the procedure, and only
    ''' then is the output flag read.
    ''' </summary>
    Private Function ProvEdenOeArtDozv(ByVal wSifOe As String, ByVal wSifArt As String, ByVal wImeArt As String) As Boolean
        Dim cmd As System.Data.SqlClient.SqlCommand
        Dim CmdText As String
        Dim Uspeh As Boolean
        Dim StatusDozvola As String
        Dim OptStatus As Decimal = 0
        Dim Pom As Decimal


        If wSifArt.Trim = "" OrElse wSifOe.Trim = "" Then
            Return True
        End If

        cmd = New System.Data.SqlClient.SqlCommand()

        CmdText = "SP_OptZal_Dozv"

        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = CmdText

                .Connection = cn
                .Parameters.Clear()

                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Oe", wSifOe))
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@OptDozvoleno", SqlDbType.Char, 1))
                .Parameters.Item("@OptDozvoleno").Direction = ParameterDirection.Output

                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters.Item("@Greska").Direction = ParameterDirection.ReturnValue


                .ExecuteNonQuery()

                ' Any nonzero return value counts as failure, and the permission flag is then
                ' ignored.
                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    Uspeh = True
                Else
                    Uspeh = False
                End If

                If Uspeh Then
                    StatusDozvola = Konv.ObjVoStr(cmd.Parameters("@OptDozvoleno").Value)
                    If StatusDozvola = "N" Then
                        ' Repeats the warning until Msg.Norrelor returns True, so the user can only
                        ' continue by giving that answer.
                        Do
                        Loop Until Msg.Norrelor("art-opt-nedozv", "Art:" & wSifArt & "-" & wImeArt, DaNe.Ne, True)
                    End If
                End If
            End With

        Catch ex As Exception
            ' A database error is shown and reported as False; no warning about the article is
            ' given.
            Uspeh = False
            MessageBox.Show(ex.GetBaseException().ToString() & " " & ex.Message)
        Finally
        End Try

        Return Uspeh

    End Function
    ''' <summary>
    ''' Saves one order per document number. Items get a key of the number padded to 9 digits plus
    ''' their index padded to 5, are sorted by it, and are cut into runs of equal numbers. Saving
    ''' stops at the first failing run. The result is the last run's result, and False when there
    ''' are no items.
    ''' </summary>
    Private Function ZapisiNizaNaracki(ByVal Stavki() As StaNaracki) As Boolean
        Dim i As Integer
        Dim SortNiza() As StavKratokSpecSort
        Dim j As Integer
        Dim VoOvojBroj As Integer
        Dim Maxim As Integer
        Dim Uspeh As Boolean
        Dim MipStavki() As StaNaracki
        Dim MojpI As Integer

        Uspeh = False
        If Stavki Is Nothing Then
            Return Uspeh
        End If

        Maxim = Stavki.Length()
        ReDim SortNiza(Maxim - 1)
        For i = 0 To Maxim - 1
            SortNiza(i).STSifra_art = Stavki(i).STSifra_Art
            SortNiza(i).STKolic = Stavki(i).STKolic
            SortNiza(i).STBrojDokOpc = Stavki(i).STBrojDokOpc
            ' Example: document 42 at index 3 gives "00000004200003", so equal numbers sort
            ' together and keep their scan order.
            SortNiza(i).STPodred = Stavki(i).STBrojDokOpc.ToString.PadLeft(9, "0"c) & i.ToString.PadLeft(5, "0"c)
        Next

        Array.Sort(SortNiza)

        j = 0

        Do While j < Maxim
            MojpI = -1
            ' Each run gets a buffer with one more slot than there are items, and it is trimmed to
            ' the run's length after the inner loop.
            ReDim MipStavki(Maxim)



            VoOvojBroj = SortNiza(j).STBrojDokOpc

            Do While j < Maxim AndAlso SortNiza(j).STBrojDokOpc = VoOvojBroj

                MojpI += 1
                With MipStavki(MojpI)
                    .STSifra_Art = SortNiza(j).STSifra_art
                    .STKolic = SortNiza(j).STKolic
                    .STBrojDokOpc = SortNiza(j).STBrojDokOpc
                End With

                j += 1
            Loop

            ReDim Preserve MipStavki(MojpI)

            Uspeh = ZacuvajEdnaNaracka(MipStavki, txtSifOE.Text.Trim)
            If Uspeh = False Then
                Exit Do
            End If
        Loop

        Return Uspeh
    End Function

    ''' <summary>
    ''' Builds and saves one order with no customer, taking its own next number from SledenBroj on
    ''' each call. Nothing is saved when pricing fails, and the result is Zacuvaj's.
    ''' </summary>
    Private Function ZacuvajEdnaNaracka(ByVal NoviStavki() As StaNaracki, ByVal wSifOe As String) As Boolean
        Dim MaticnaNar As BazaNaracki
        Dim Uspeh As Boolean
        Dim Greski As Greski

        MaticnaNar = New BazaNaracki
        Uspeh = False

        With MaticnaNar
            .ForsNov = True

            .Sifra_oe = wSifOe
            .Sifra_Nar = bFixTipNar

            .Broj_Nar = .SledenBroj
            .Datum_dok = Me.txtDatum.Value

            Try
                ' All items in a run share one document number, so the first item gives the
                ' identifier. An empty array throws, and the identifier is then left empty.
                .Identif_Br = "SC:" & NoviStavki(0).STBrojDokOpc.ToString
            Catch ex As Exception
                .Identif_Br = ""
            End Try

            .Sifra_Kup = ""
            .Sifra_Obj = ""
            .Uces = 0
            .Rok = 0
            .Sifra_Pat = ""
            .DanDokCena = "D"
            .DanMagCena = "D"
            .CenaIznos = ""

            If SrediStavki(NoviStavki, .Sifra_oe) Then
                .Stavki = NoviStavki
                .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")

                Uspeh = .Zacuvaj(Greski)
            End If
        End With

        Return Uspeh
    End Function
End Class
