' Works out yield percentages per article for goods delivered on a date and saves them. The user
' loads incoming documents into the upper grid (lstSur) with the show-incoming button, marks rows
' with "+", then presses F4 or the show button to fill the lower grid (MojList) with articles. The
' articles come from a stored procedure and are filtered by the marked document IDs, the unit
' group, the customer and the delivery date. In that grid, the percentage and the live weight are
' kept in step by column exit callbacks, and a running total is recomputed on row change. Saving
' writes each article's percentage in one transaction and then resets the form. The focus-enter
' handlers keep flags that decide whether preview navigation is allowed.
Partial Public Class ObrVlezPoRandeman

    ''' <summary>
    ''' True while focus is in a text box inside pnlStavki (the article grid's editors).
    ''' MozePreviewNavig reads this flag to block preview navigation there.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' True while focus is in the upper grid's mark column (txtOK). It is set and cleared together
    ''' with bGridAktiven, so at most one of the two is True.
    ''' </summary>
    Private bGridSurAkt As Boolean = False

    ''' <summary>
    ''' Unit group code written into txtSifGOe on load. Both loading and saving read whatever
    ''' txtSifGOe holds at that moment.
    ''' </summary>
    Private DefGrOrg As String = "DISTM"
    ''' <summary>
    ''' Document type given to the document that IzvrsiObrabotka_VER1 builds.
    ''' </summary>
    Private DefTipDokVlez As String = "16"
    ''' <summary>
    ''' Comma-separated list of outgoing document types. It is sent to the article procedure as a
    ''' single string parameter, not split here.
    ''' </summary>
    Private DefTipDokIzl As String = "81,82,83,84,85,86,87"
    Private DefOEVlezSur As String = "503"

    Private bIznosFormat As String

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

    Protected Overrides Function ImaPonisti() As Boolean
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()
        Dim fnt As Font = New Font(TekProm.fontTek, 10)
        Dim fntNum As Font = New Font(TekProm.fontTekNum, 10)
        Dim fntListNum As Font = New Font(TekProm.fontTekNum, 10)
        Dim fntLbl As Font = New Font(TekProm.fontTekNum, 9)

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", TocnaVisina, TekProm.fontTekNum, 9, 650)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPoleOpis("p-gr_orged", 6, lblSifGOe, txtSifGOe, lblImeGOrg, 30)
        DodPoleOpis("m-dobavuvac", 6, lblSifKup, txtSifKup, lblImeKup, 30)
        DodPole("p-datvl_oddo", 8, lblDatOdSur, txtDatOdSur)
        DodPoleDesno("", 8, lblDatDoSur, txtDatDoSur)
        DodPoleDesnoBezLbl(12, cmdPrikVlez, lblDatDoSur, 27)
        cmdPrikVlez.Text = resTek.GetStrRob("m-prikvlez")
        DodPole("m-dat-ispor", 8, lblDatum, txtDatum)
        DodPoleDesnoBezLbl(12, cmdPrik, lblDatum, 27)
        cmdPrik.Text = resTek.GetStrRob("p-prik") & " (F4)"
        cmdPrik.Left = cmdPrik.Left + 80
        cmdPrikVlez.Left = cmdPrik.Left
        ZavrsiGroup(624)

        NovBezGroup()
        txtSifOe.Font = fntNum
        txtSifDok.Font = fntNum
        txtBrDok.Font = fntNum
        txtDatDok.Font = fntNum

        ' Upper grid of incoming documents, with seven columns. Their order must match the
        ' seven-value arrays built in cmdPrikVlez_Click. The zero-width "altkol" and "id" columns
        ' hold data without showing it, and "id" supplies the document IDs that Raspredelba
        ' collects. "ok" is the only column passed False here, and it is the one the user marks
        ' through txtOK_KeyPress.
        lstSur = New NasLstEd("sur", 50, 120, 400, 90, Nothing, True, fntListNum, fnt)
        lstSur.MozeBrisenjeRed = True
        lstSur.PocniCrtanje()
        lstSur.SpecFontKoloni = True
        lstSur.DodajKolona("ok", "", txtOK, 30, False)
        lstSur.DodajKolona("sifoe", resTek.GetStrRob("m-oe"), txtSifOe, 60, True)
        lstSur.DodajKolona("sifdok", resTek.GetStrRob("m-tipdokskr"), txtSifDok, 60, True)
        lstSur.DodajKolona("brdok", resTek.GetStrRob("broj"), txtBrDok, 80, True)
        lstSur.DodajKolona("dat", resTek.GetStrRob("datum"), txtDatDok, 90, True)
        lstSur.DodajKolona("altkol", "", txtAltKolic, 0, True)
        lstSur.DodajKolona("id", "", txtDokrID, 0, True)
        lstSur.DodajRedica()
        lstSur.ZavrsiCrtanje()
        Me.Controls.AddRange(New Control() {lstSur, txtOK, txtSifOe, txtSifDok, txtBrDok, txtDatDok, _
        txtAltKolic, txtDokrID})

        NadoluTekMe(1.7)
        DodPoleMe("m-primeno", 6, lblPrimBr, txtPrimBr)
        DodPoleMeDesno("mp-bruto", 8, lblPrimTez, txtPrimTez)
        lblPrimBr.Text = lblPrimBr.Text & " " & resTek.GetStrRob("p-kolicina")
        DodLabelaMe("isporacani", lblIsporacano)
        DodPoleMe("p-kolicina", 6, lblPrimBrSt, txtPrimBrSt)
        DodPoleMeDesno("tezina", 8, lblPrimTezSt, txtPrimTezSt)
        txtPrimBrSt.TextAlign = ContentAlignment.MiddleRight
        txtPrimTezSt.TextAlign = ContentAlignment.MiddleRight
        txtPrimBrSt.Font = fntNum
        txtPrimTezSt.Font = fntNum
        lblIsporacano.Font = fntNum

        pnlStavki.Location = New Point(5, 290)
        pnlStavki.Size = New Size(660, 200)
        txtSifArt.Font = fntNum
        txtIspBr.Font = fntNum
        txtIspTez.Font = fntNum
        txtProcRand.Font = fntNum
        txtTezZiva.Font = fntNum

        ' Lower grid of articles, with eight columns. Their order must match the eight-value
        ' arrays built in Raspredelba. Only "procrand" and "tezziva" are passed False, and each
        ' has an exit callback that recalculates the other. "posn" and "tar" have zero width and
        ' carry per-article values that IzvrsiObrabotka_VER1 reads.
        MojList = New NasLstEd("rand", 2, 5, 660, 200, Nothing, True, fntListNum, fnt)
        MojList.TabIndex = 0
        MojList.MozeBrisenjeRed = True
        MojList.PocniCrtanje()
        MojList.SpecFontKoloni = True
        MojList.DodajKolona("sifart", resTek.GetStrRob("p-art"), txtSifArt, 70, True)
        MojList.DodajKolona("imeart", resTek.GetStrRob("Ime"), txtImeArt, 210, True)
        MojList.DodajKolona("ispbr", resTek.GetStrRob("p-kolicina"), txtIspBr, 70, True)
        MojList.DodajKolona("isptez", resTek.GetStrRob("tezina"), txtIspTez, 90, True)
        MojList.DodajKolona("procrand", "%rand", txtProcRand, 60, False, _
                    AddressOf ProcRand_Izlez)
        MojList.DodajKolona("tezziva", resTek.GetStrRob("m-zivamera"), txtTezZiva, 90, False, _
                    AddressOf TezZiva_Izlez)
        MojList.DodajKolona("posn", "", txtPOsn, 0, True)
        MojList.DodajKolona("tar", "", txtSifTar, 0, True)

        MojList.DodajRedica()
        MojList.ZavrsiCrtanje()
        ' Registers OdiVoNovRed, which recomputes the live-weight total, as the grid's callback.
        MojList.PostaviCallBackRutini(AddressOf OdiVoNovRed)
        pnlStavki.Controls.AddRange(New Control() {MojList, txtSifArt, txtImeArt, txtIspBr, txtIspTez, txtProcRand, _
                    txtTezZiva, txtPOsn, txtSifTar})

        Me.Controls.AddRange(New Control() {pnlStavki})

        ZavrsiNovBezGroup()

        ' This must run after the pnlStavki editors have been added to the panel, because
        ' DodajHandleri walks pnlStavki.Controls. Run earlier, it would find no text boxes and
        ' bGridAktiven would never become True.
        DodajHandleri()
        MojList.Pocni()
    End Sub

    Protected Overrides Sub DrugoLoad()
        txtSifGOe.Text = DefGrOrg
        ' Shifts the header group up 20 pixels and widens the form by 250 below. This is layout
        ' only and does not change behaviour.
        grboxOsn.Top = grboxOsn.Top - 20
        ForsirajNajlevo()

        ' The four totals are outputs only. Raspredelba and OdiVoNovRed fill them, so they start
        ' empty and read-only.
        txtPrimTez.ReadOnly = True
        txtPrimBr.ReadOnly = True
        txtPrimTez.Text = ""
        txtPrimBr.Text = ""
        txtPrimTezSt.Text = ""
        txtPrimBrSt.Text = ""

        ' The "to" date has no label of its own. It is placed 100 pixels right of the "from" date
        ' so both appear on one line.
        lblDatDoSur.Visible = False
        txtDatDoSur.Left = txtDatOdSur.Left + 100

        pnlStavki.BackColor = pnlLev.BackColor

        Me.Width = Me.Width + 250
        TekstPoraki.Visible = False
        Me.ActiveControl = txtSifGOe
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 600
    End Function

    ''' <summary>
    ''' Wires three focus handlers. Header fields clear both grid flags, the article grid's text
    ''' boxes set bGridAktiven, and txtOK sets bGridSurAkt.
    ''' </summary>
    Private Sub DodajHandleri()
        DodajHandleriBlok(grboxOsn)
        Dim MojKontrol As Control

        For Each MojKontrol In pnlStavki.Controls
            If TypeOf MojKontrol Is OpstTextBox Then
                AddHandler MojKontrol.Enter, AddressOf Pole_Enter1
            End If
        Next
        AddHandler txtOK.Enter, AddressOf Pole_Enter2

    End Sub

    Private Sub DodajHandleriBlok(ByVal MojBlok As Control)
        Dim MojKontrol As Control

        For Each MojKontrol In MojBlok.Controls
            ' Only text boxes, date boxes and buttons get the handler. Other header controls, such
            ' as labels, leave the flags unchanged when entered.
            If TypeOf MojKontrol Is OpstTextBox OrElse TypeOf MojKontrol Is DatumTextBox _
                OrElse TypeOf MojKontrol Is Button Then
                AddHandler MojKontrol.Enter, AddressOf Pole_Enter
            End If
        Next

    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
        bGridSurAkt = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
        bGridSurAkt = False
    End Sub

    Private Sub Pole_Enter2(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
        bGridSurAkt = True
    End Sub

    ''' <summary>
    ''' Preview navigation is refused while an article-grid editor has focus, so the navigation keys
    ''' stay with the grid. The flag bGridSurAkt is not checked here.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub MojList_VoNovaRedica(ByVal KojaRedica As Integer) Handles MojList.VoNovaRedica

    End Sub

    Private Sub PostaviNumParam()
        txtIspBr.PostaviFormat(2, 2, 1000000000, bIznosFormat)
        txtIspTez.PostaviFormat(2, 2, 1000000000, bIznosFormat)
    End Sub

    ''' <summary>
    ''' Recomputes the live-weight total by adding the "tezziva" value of every row, from 1 to
    ''' BrojNaRedici. It overwrites the total that Raspredelba wrote, so edited live weights show up
    ''' in txtPrimTezSt. Returning True lets the grid move to the new row.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Dim i As Integer
        Dim p As Integer = 0
        MojList.PostaviBoja(p)
        Dim MaxRed As Integer
        Dim NovaVr As Decimal = 0

        MaxRed = MojList.BrojNaRedici
        For i = 1 To MaxRed
            NovaVr = NovaVr + TxtVoDec(MojList.Pole("tezziva", i))
        Next i
        txtPrimTezSt.Text = NovaVr.ToString
        Return True
    End Function

    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' F4 runs the same distribution as the show button, and e.Handled stops the key from being
        ' processed further.
        If e.KeyCode = Keys.F4 Then
            Raspredelba()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Two entries for the left-hand menu, as resource keys.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim DefM(1) As String
        DefM(0) = "a-analmatdok"
        DefM(1) = "a-sostav"
        Return DefM
    End Function

    Private Sub cmdPrik_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrik.Click
        Raspredelba()
    End Sub

    ''' <summary>
    ''' Fills the article grid for the marked documents and computes the shown totals. Live weight
    ''' per article is IspTez / (ProcRand / 100), rounded to 2 places. For example, IspTez 725 with
    ''' ProcRand 72.5 gives 725 / 0.725 = 1000. A zero percentage gives a live weight of 0 instead
    ''' of dividing by zero.
    ''' </summary>
    Private Sub Raspredelba()
        Dim red As Integer
        Dim dr As System.Data.SqlClient.SqlDataReader
        Dim cmdKol As New SqlClient.SqlCommand
        Dim IspTez As Decimal
        Dim IspTezRaspred As Decimal = 0
        Dim IspBrRasp As Decimal = 0
        Dim KoiDokrID As String = ""
        Dim StavkaNiza() As String
        Dim SifArt As String
        Dim NazivArt As String
        Dim IspBr As Decimal
        Dim ProcRand As Decimal
        Dim ProcRandiTezRaspr As Decimal
        Dim ProcOsn As Decimal
        Dim Sifra_Tar As String

        ' Without a unit group, a message is shown and nothing is loaded.
        If txtSifGOe.Text = "" Then
            Por("VnGOrgEd") : Exit Sub
        End If

        ' Builds a comma-separated ID list from rows whose "ok" cell is "+". For example, marking
        ' rows with IDs 15 and 22 gives "15,22". A comma is added only before the second and later
        ' IDs.
        For red = 1 To lstSur.BrojNaRedici
            If lstSur.Pole("ok", red) = "+" Then
                If KoiDokrID <> "" Then
                    KoiDokrID = KoiDokrID + ","
                End If
                KoiDokrID = KoiDokrID + lstSur.Pole("id", red)
            End If
        Next

        ' If no rows are marked, the list is empty, so a message is shown and the grid stays as it
        ' is.
        If KoiDokrID = "" Then
            Por("NemaDok") : Exit Sub
        End If

        ' The totals are cleared before the call, so a failed query leaves them blank rather than
        ' stale.
        txtPrimTez.Text = ""
        txtPrimBr.Text = ""
        txtPrimTezSt.Text = ""
        txtPrimBrSt.Text = ""

        Try
            With cmdKol
                .Connection = cn
                .CommandTimeout = 500
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                .CommandText = "sp_DajArtZaVlezRand"
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrgI", txtSifGOe.Text))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum", txtDatum.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@TipDok_Izl", DefTipDokIzl))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", txtSifKup.Text))
                .Parameters.Add(New SqlClient.SqlParameter("@KoiDokrID", KoiDokrID))
                ' @PrimBr and @PrimTez are output decimals with 2 decimal places. They are read
                ' only after dr.Close(), because ADO.NET fills output parameters only once the
                ' reader is closed.
                .Parameters.Add(New SqlClient.SqlParameter("@PrimBr", SqlDbType.Decimal))
                .Parameters("@PrimBr").Direction = ParameterDirection.Output
                .Parameters("@PrimBr").Value = 0
                .Parameters("@PrimBr").Scale = 2
                .Parameters.Add(New SqlClient.SqlParameter("@PrimTez", SqlDbType.Decimal))
                .Parameters("@PrimTez").Direction = ParameterDirection.Output
                .Parameters("@PrimTez").Value = 0
                .Parameters("@PrimTez").Scale = 2

                dr = .ExecuteReader
            End With
            MojList.PocniCrtanje()
            MojList.BrisiLista()
            Do While dr.Read
                IspTez = ObjVoDec(dr("IspTez"))
                IspBr = ObjVoDec(dr("IspBr"))
                ProcRand = ObjVoDec(dr("ProcRand"))
                SifArt = ObjVoStr(dr("Sifra_Art"))
                NazivArt = ObjVoStr(dr("ImeArt"))
                ProcOsn = ObjVoDec(dr("ProcOsn"))
                Sifra_Tar = ObjVoStr(dr("Sifra_Tar"))
                ' This must be reset for every row. Otherwise a row with a zero percentage would
                ' keep and add the previous row's live weight.
                ProcRandiTezRaspr = 0
                If ProcRand <> 0 Then
                    ProcRandiTezRaspr = Math.Round(IspTez / (ProcRand / 100), 2)
                End If
                ' Running sums of live weight and delivered count. They become txtPrimTezSt and
                ' txtPrimBrSt after the loop.
                IspTezRaspred = IspTezRaspred + ProcRandiTezRaspr
                IspBrRasp = IspBrRasp + IspBr
                StavkaNiza = New String() {SifArt, NazivArt, IspBr.ToString, IspTez.ToString, _
                                            ProcRand.ToString, ProcRandiTezRaspr.ToString, _
                                            ProcOsn.ToString, Sifra_Tar}
                MojList.DodajRedica(StavkaNiza)
            Loop
            dr.Close()
            ' Adds an empty row after the data, so the grid ends with a blank line.
            MojList.DodajRedica()
            MojList.ZavrsiCrtanjeBezFokus()
            MojList.PocniBezFokus()
            ' The database's received totals go into txtPrimTez/txtPrimBr. The locally summed
            ' values go into txtPrimTezSt/txtPrimBrSt, so the two pairs can be compared.
            txtPrimTez.Text = ObjVoStr(cmdKol.Parameters("@PrimTez").Value)
            txtPrimBr.Text = ObjVoStr(cmdKol.Parameters("@PrimBr").Value)
            txtPrimTezSt.Text = IspTezRaspred.ToString
            txtPrimBrSt.Text = IspBrRasp.ToString
        Catch ex As Exception
            ' The inner Try ignores a failure to close, for example when the reader was never
            ' opened because ExecuteReader threw.
            Try : dr.Close() : Catch : End Try
            MessageBox.Show(ex.Message)
        End Try
        ' Focus goes to the percentage editor whether or not the query succeeded.
        Me.ActiveControl = txtProcRand

    End Sub

    Private Sub Cepnato()
        OvozmoziKontroli(False)
    End Sub

    ''' <summary>
    ''' Enables or disables the unit group, the delivery date and the show button together. It
    ''' changes them only when txtSifGOe differs from the requested state, so txtSifGOe serves as
    ''' the indicator for all three.
    ''' </summary>
    Private Sub OvozmoziKontroli(ByVal Ovozm As Boolean)
        If txtSifGOe.Enabled <> Ovozm Then
            txtSifGOe.Enabled = Ovozm
            txtDatum.Enabled = Ovozm
            cmdPrik.Enabled = Ovozm
        End If
    End Sub

    ''' <summary>
    ''' Empties the article grid back to one blank row, clears all four totals and re-enables the
    ''' header fields.
    ''' </summary>
    Protected Overrides Sub IzvrsiPonistuvanje()
        MojList.PocniCrtanje()
        MojList.BrisiLista()
        MojList.DodajRedica()
        MojList.ZavrsiCrtanjeBezFokus()
        MojList.PocniBezFokus()

        txtPrimTez.Text = ""
        txtPrimBr.Text = ""
        txtPrimTezSt.Text = ""
        txtPrimBrSt.Text = ""
        OvozmoziKontroli(True)
        Me.ActiveControl = txtSifGOe
    End Sub

    ''' <summary>
    ''' Saves each article's percentage for the current unit group and delivery date in one
    ''' transaction. Either every row is written or the whole batch is rolled back.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        OvozmoziKontroli(False)
        Me.ActiveControl = txtSifGOe
        Dim BrRedici As Integer = MojList.BrojNaRedici
        Dim cmdKol As New SqlClient.SqlCommand
        Dim tr As SqlClient.SqlTransaction
        Dim SifraArt As String
        Dim ProcRand As Decimal
        Try
            tr = cn.BeginTransaction()
            With cmdKol
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_IzmeniStavrProcRand"
                .Transaction = tr
            End With

            Dim i As Integer
            ' Rows with an empty article code are skipped, including the trailing blank row.
            For i = 1 To BrRedici
                SifraArt = MojList.Pole("sifart", i).Trim
                ' The percentage is rounded to 2 places and sent multiplied by 100. For example,
                ' 72.456 becomes 72.46 and is sent as 7246.
                ProcRand = Math.Round(TxtVoDec(MojList.Pole("procrand", i)), 2)
                If SifraArt <> "" Then
                    With cmdKol
                        .Parameters.Clear()
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", SifraArt))
                        ' The save uses the unit group in txtSifGOe (the one the rows were loaded
                        ' for) and the delivery date in txtDatum as the key, together with the
                        ' article.
                        .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", txtSifGOe.Text))
                        .Parameters.Add(New SqlClient.SqlParameter("@Datum", txtDatum.Value))
                        .Parameters.Add(New SqlClient.SqlParameter("@Proc_Rand", ProcRand * 100))
                        .ExecuteNonQuery()
                    End With
                End If
            Next
            tr.Commit()
            MessageBox.Show("VNESEN E % RANDEMAN")
        Catch ex As Exception
            ' The inner Try ignores a rollback failure, so the original error message is still
            ' shown.
            Try : tr.Rollback() : Catch e1 As Exception : End Try
            MessageBox.Show("NE E VNESEN % RANDEMAN " & ex.Message)
        End Try

        ' The form is reset after both success and failure, so edits in the grid are cleared
        ' either way.
        OvozmoziKontroli(True)
        IzvrsiPonistuvanje()
    End Sub

    ''' <summary>
    ''' Builds an incoming document from the article grid and stores it in one transaction. The
    ''' document number comes from SledenBroj.
    ''' </summary>
    Private Sub IzvrsiObrabotka_VER1()
        OvozmoziKontroli(False)
        Me.ActiveControl = txtSifGOe
        Dim BrRedici As Integer = MojList.BrojNaRedici
        Dim i As Integer
        Dim bPrasajZaPecatenje As DaNe = DaNe.Ne
        Dim bImaPecatenje As Boolean
        Dim BrKopii As Integer
        BrKopii = 1
        ' The number of print copies comes from the "pec-dokumenti"/"kolku-pri" option. If that
        ' option is off, the count is forced to 0.
        bImaPecatenje = Izbor.Opcii("pec-dokumenti", "kolku-pri", BrKopii)
        If Not bImaPecatenje Then BrKopii = 0

        Dim MojDok As New BazaDokr
        Dim DanZgOsn As String = ""
        Dim DanOsnPom As String = ""
        Dim DatumPom As Date = txtDatum.Value

        Dim BazaD As New BazaDokr

        ' The array is sized for every grid row, and j counts the rows actually filled. ReDim
        ' Preserve later trims it to j. If no row has an article, j stays -1 and the array becomes
        ' empty.
        Dim StavkiDok(BrRedici) As Stavr
        Dim j As Integer = -1
        Dim SifraArt As String
        Dim Iznos, ProcOsn As Decimal

        For i = 1 To BrRedici
            SifraArt = MojList.Pole("sifart", i).Trim
            If SifraArt <> "" Then
                Iznos = 0
                DanZgOsn = "D"
                If DanOsnPom = "" Then DanOsnPom = DanZgOsn.Trim
                ProcOsn = TxtVoDec(MojList.Pole("posn", i))
                j = j + 1
                With StavkiDok(j)
                    .STRBr = j + 1
                    .STVlIzl = "V"
                    .STSifra_Art = SifraArt
                    ' The quantity is the delivered weight ("isptez"). The alternative quantity
                    ' below is the delivered count ("ispbr").
                    .STKolic = TxtVoDec(MojList.Pole("isptez", i))
                    .STDokCena = Iznos
                    .STMagCena = Iznos
                    ' DanZgOsn is set to "D" just above, so the first branch runs. With Iznos at
                    ' 0, the purchase price comes out as 0.
                    If DanZgOsn = "D" Then
                        .STNabCena = Iznos / (1 + (ProcOsn / 100))
                    Else
                        .STNabCena = Iznos
                    End If
                    .STPOsn = ProcOsn
                    .STPTar = MojList.Pole("tar", i)
                    .STUces = 0
                    .STDanDokCena = DanZgOsn
                    .STDanMagCena = DanZgOsn
                    .STCenaIznos = "N"
                    .STKod_Danok = "D"
                    .STTros = ""
                    .STImeMat = ""
                    .STEdMera = ""
                    .STPOsnPren = ProcOsn
                    .STDobav = ""
                    .STKontrSer = ""
                    .STKaloProc = 0
                    .STUcesOsn = 0
                    .STUcesKol = 0
                    .STUcesDod = 0
                    .STAlt_Kolic = TxtVoDec(MojList.Pole("ispbr", i))
                    .STProc_Rand = TxtVoDec(MojList.Pole("procrand", i))
                End With
            End If
        Next

        ReDim Preserve StavkiDok(j)

        If DanOsnPom = "" Then
            DanOsnPom = "D"
        End If

        With BazaD
            .Odnovo()
            .ForsNov = True
            .Sifra_dok = DefTipDokVlez  '"16"
            .Broj_dok = .SledenBroj
            .Sifra_prim = ""
            .Imadodatna = " "
            .Sifra_Kup = ""
            .Broj_nal = 0
            .Identif_Br = ""
            .Ispratnica = ""
            .Opis = ""
            .Sifra_Obj = ""

            .Datum_dok = DatumPom
            .Uces = 0
            .Kasa = 0
            .KasaPoDDV = 0
            .Rok = 0
            .Sifra_Pat = ""
            .SerBr = ""
            .Kto = ""
            .Kurs = 1
            .KojaVal = ""
            .Toc200 = 0
            .Marza = 0
            .Magvr = 0
            .MagVrDan = 0
            .Danok1 = 0
            .Danok2 = 0
            .Pdanok1 = 0
            .Pdanok2 = 0
            .PTrosok = 0
            .DanDokCena = DanOsnPom
            .DanMagCena = DanOsnPom
            .CenaIznos = ""
            .ProcMarza = 0
            .TekstPosle = ""
            .TekstPred = ""
            .Kod_Danok = ""
            .Stavki = StavkiDok
            ' Totals are computed from the assigned items, so Stavki must be set before this call.
            .NajdiSmestiZbirovi(DanZgOsn, DanZgOsn, "D")
        End With

        Dim bSnimi As Boolean
        Dim pBrGreska As Greski
        Dim tr As SqlClient.SqlTransaction

        Try
            tr = cn.BeginTransaction()
            ' An existing stored document is deleted before the new one is saved, in the same
            ' transaction. When nothing is stored, deletion is skipped and saving proceeds.
            If MojDok.SostObj = SostDataObj.DefiniranOdBaza Then
                bSnimi = MojDok.Brisi(pBrGreska, tr)
            Else
                bSnimi = True
            End If
            If bSnimi Then bSnimi = BazaD.Zacuvaj(pBrGreska, tr)
            ' The transaction is committed only if both the delete and the save report success,
            ' and is rolled back otherwise.
            If bSnimi Then
                tr.Commit()
            Else
                tr.Rollback()
            End If
        Catch ex As Exception
            Try : tr.Rollback() : Catch e1 As Exception : End Try
        End Try

        If bSnimi AndAlso BrKopii > 0 Then
            System.Windows.Forms.Application.DoEvents()
            Try
            Catch ex As ArithmeticException
            Catch exep As Exception
                MsgBox(exep.Message, MsgBoxStyle.Information, "Greska pri pecatenje-vlez")
            End Try
        End If

        OvozmoziKontroli(True)
        IzvrsiPonistuvanje()
    End Sub

    ''' <summary>
    ''' Exit callback for the percentage cell. It sets live weight to IspTez / (percentage / 100),
    ''' rounded to 2 places. For example, 725 at 72.5% gives 1000.00. A zero percentage sets live
    ''' weight to "0". It returns True so the cell can be left.
    ''' </summary>
    Private Function ProcRand_Izlez() As Boolean
        Dim Stapka As Decimal = TxtVoDec(txtProcRand.Text)
        Dim IspTez As Decimal = TxtVoDec(txtIspTez.Text)
        If Stapka <> 0 Then
            txtTezZiva.Text = Math.Round(IspTez / (Stapka / 100), 2).ToString
        Else
            txtTezZiva.Text = "0"
        End If
        Return True
    End Function

    ''' <summary>
    ''' Exit callback for the live-weight cell, the reverse of ProcRand_Izlez. The percentage is
    ''' IspTez / live weight × 100, rounded to 2 places. For example, 725 / 1000 × 100 gives 72.50.
    ''' A zero live weight sets the percentage to "0".
    ''' </summary>
    Private Function TezZiva_Izlez() As Boolean
        Dim TezZiva As Decimal = TxtVoDec(txtTezZiva.Text)
        Dim IspTez As Decimal = TxtVoDec(txtIspTez.Text)
        If TezZiva <> 0 Then
            txtProcRand.Text = Math.Round((IspTez / TezZiva) * 100, 2).ToString
        Else
            txtProcRand.Text = "0"
        End If
        Return True
    End Function

    Private Sub txtProcRand_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProcRand.Enter
        txtProcRand.SelectAll()
    End Sub

    Private Sub txtTezZiva_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTezZiva.Enter
        txtTezZiva.SelectAll()
    End Sub

    ''' <summary>
    ''' "+", "." and space mark the document with "+", and "-" clears the mark to a space. In each
    ''' case the key is consumed and the cursor moves to the next row. Any other key is left to
    ''' normal handling.
    ''' </summary>
    Private Sub txtOK_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtOK.KeyPress
        Dim s As String = e.KeyChar
        If s = "+" Or s = "." Or s = " " Then
            txtOK.Text = "+"
            e.Handled = True
            lstSur.OdiVoNarednaRedica()
        ElseIf s = "-" Then
            txtOK.Text = " "
            e.Handled = True
            lstSur.OdiVoNarednaRedica()
        End If
    End Sub

    ''' <summary>
    ''' Lists incoming ("V") documents for the fixed unit in DefOEVlezSur, the date range and the
    ''' customer into the upper grid. All rows start unmarked.
    ''' </summary>
    Private Sub cmdPrikVlez_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrikVlez.Click
        Dim dr As System.Data.SqlClient.SqlDataReader
        Dim cmdKol As New SqlClient.SqlCommand

        ' Without a unit group, a message is shown and the list is not loaded.
        If txtSifGOe.Text = "" Then
            Por("VnGOrgEd")
            Exit Sub
        End If

        Try
            With cmdKol
                .Connection = cn
                .CommandTimeout = 500
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Anal_MatDok_SoVreme"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DefOEVlezSur))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", txtDatOdSur.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", txtDatDoSur.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", txtSifKup.Text))
                .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", "V"))
                dr = .ExecuteReader
            End With
            lstSur.PocniCrtanje()
            lstSur.BrisiLista()
            Do While dr.Read
                Dim StavkaNiza() As String
                Dim Sifra_OE As String
                Dim Sifra_dok As String
                Dim Broj_dok As String
                Dim Datum_dok As String
                Dim DokrID As String

                Sifra_OE = Convert.ToString(dr("Sifra_OE"))
                Sifra_dok = Convert.ToString(dr("Sifra_Dok"))
                Broj_dok = Convert.ToString(dr("Broj_Dok"))
                ' Document dates are shown as day/month/two-digit year.
                Datum_dok = Format(Convert.ToDateTime(dr("Datum_Dok")), "dd/MM/yy")
                DokrID = Convert.ToString(dr("DokrID"))
                ' The seven values follow the grid's column order. The mark and "altkol" columns
                ' are left empty, and the document ID goes to the hidden "id" column.
                StavkaNiza = New String() {"", Sifra_OE, Sifra_dok, Broj_dok, Datum_dok, "", DokrID}
                lstSur.DodajRedica(StavkaNiza)
            Loop
            dr.Close()
            lstSur.DodajRedica()
            lstSur.ZavrsiCrtanjeBezFokus()
            lstSur.PocniBezFokus()
        Catch ex As Exception
            Try : dr.Close() : Catch : End Try
            MessageBox.Show(ex.Message)
        End Try
        ' Focus moves to the mark column so rows can be marked with the keyboard straight away.
        Me.ActiveControl = txtOK
    End Sub

End Class
