' Changes prices for many articles at once, either for the code in txtOrgEdProm or for every code
' in the OrgEdinici list of the group in txtGOrgEd. F4 or cmdPredlozi runs sp_DajArtICeni with
' only the filled filters and loads the rows it returns into the grid. Entering a new price flags
' the row and recomputes its margin through PromCena, and entering an article code fills its row
' through IzlArt. IzvrsiObrabotka then calls sp_902 once per flagged row and target code, each
' call in its own transaction, and clears the grid. bGridAktiven records whether focus is in the
' grid and decides MozePreviewNavig.
Imports System.Data.SqlClient

Public Class ObrPromCeniGrupno

#Region "Deklaracii"
    ''' <summary>
    ''' True while a text box inside pnlStavki has focus and False after a header field or button
    ''' gets focus. Only MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
#End Region

#Region "Konstruktor i Destructor"
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub
#End Region

#Region "Overrided Funkcii od ObrOpst"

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
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", TocnaVisina(), TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        ' The first group holds the codes whose prices will change. It sits above the filter
        ' group, and IzvrsiObrabotka and IzlArt need one of its two fields filled.
        NovGroup(grbox2)
        DodPoleOpis("p-OE", 4, lblOrgEdProm, txtOrgEdProm, lblImeOrgEdProm, 10)
        DodPoleOpis("p-gr_orged", 7, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        grbox2.Text = resTek.GetStrRob("promena-oe")
        ZavrsiGroup(700)

        NovGroup(grboxOsn)
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 20)
        DodPoleDesno("m-brdok", 5, lblBrDok, txtBrDok)

        ' Moves the document-number label and box 150 to the right. BringToFront keeps the box
        ' above any control it now overlaps.
        lblBrDok.Left += 150
        txtBrDok.BringToFront()

        txtBrDok.Left += 150
        DodPoleOpis("Grupa", 3, lblSifGr, txtSifGr, lblImeGr, 20)
        DodPoleOpis("Podgrupa", 6, lblSifPodgr, txtSifPodgr, lblImePodgr, 20)

        DodPoleOpis("m-dobavuvac", 6, lblDob, txtDob, lblImeDob, 10)
        DodPoleDesnoBezLbl(10, cmdPredlozi, lblPrazno, 27)
        cmdPredlozi.Text = resTek.GetStrRob("cmd-predlozi") & " (F4)"
        cmdPredlozi.Left += 180
        ' Puts the button on the same row as txtDob, so it lines up with the last filter field.
        cmdPredlozi.Location = New Point(cmdPredlozi.Location.X, txtDob.Location.Y)

        ZavrsiGroup(700)

        NovBezGroup()
        Dim btmp As New Drawing.Font(TekProm.fontTek, 10)
        Dim btmpNum As New Font(TekProm.fontTekNum, 10)
        Dim btmpCena As New Font(TekProm.fontTekNum, 10)

        pnlStavki.Location = New Point(5, 230)
        pnlStavki.Size = New Size(1000, 300)

        'fonts
        txtTekCena.Font = btmpNum
        txtTekCenaDDV.Font = btmpNum
        txtNovaCena.Font = btmpNum

        txtSifArt.Font = btmp

        MojList = New NasLstEd("MojListZbFakt", 2, 5, 1000, 270, Nothing, True, btmpCena, btmp)

        MojList.TabIndex = 0
        MojList.MozeBrisenjeRed = True
        MojList.PocniCrtanje()

        MojList.SpecFontKoloni = True
        ' Only sifart and novacena get a callback (IzlArt and PromCena). Those callbacks fill or
        ' recalculate the other cells of the current row from the shared editor text boxes.
        MojList.DodajKolona("sifart", resTek.GetStrRob("p-sif_art"), txtSifArt, 70, False, AddressOf IzlArt)
        MojList.DodajKolona("imeart", resTek.GetStrRob("m-imeart"), txtImeArt, 280, True, Nothing)
        MojList.DodajKolona("edmera", resTek.GetStrRob("edm"), txtEdMera, 110, True, Nothing)
        MojList.DodajKolona("tekcena", resTek.GetStrRob("tekcena"), txtTekCena, 100, True, Nothing)
        MojList.DodajKolona("tekcenaddv", resTek.GetStrRob("p-cena_so_danok"), txtTekCenaDDV, 90, True, Nothing)
        MojList.DodajKolona("novacena", resTek.GetStrRob("novacena"), txtNovaCena, 100, False, AddressOf PromCena)
        ' This zero-width column holds "D" when PromCena finds a real change. IzvrsiObrabotka
        ' saves only rows with that flag.
        MojList.DodajKolona("imaprom", "", txtImaProm, 0, True, Nothing)
        MojList.DodajKolona("nabcena", resTek.GetStrRob("m-nabcena"), txtNabCena, 110, True, Nothing)
        MojList.DodajKolona("procmarza", resTek.GetStrRob("m-procmarza"), txtProcMarza, 80, True, Nothing)
        ' Zero width hides this column too. It carries the tax percent PromCena raises the price by.
        MojList.DodajKolona("posn", "", txtPosn, 0, True, Nothing)
        ' Starts the grid with one empty row so an article code can be typed before any proposal
        ' is loaded.
        MojList.DodajRedica()

        MojList.ZavrsiCrtanje()
        MojList.PostaviCallBackRutini(AddressOf OdiVoNovRed)

        pnlStavki.Controls.AddRange(New System.Windows.Forms.Control() {MojList, txtSifArt, txtImeArt, txtEdMera, txtTekCena, txtTekCenaDDV, txtNovaCena, txtNabCena, txtProcMarza})

        Me.Controls.AddRange(New System.Windows.Forms.Control() {pnlStavki})
        ZavrsiNovBezGroup()

        ' Runs after all controls are added to the groups and the panel, because DodajHandleri
        ' walks their Controls collections.
        DodajHandleri()
        MojList.Pocni()

    End Sub
    ''' <summary>
    ''' Widens the form by 380 and then by 200 in all, and hides TekstPoraki.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        ForsirajNajlevo()

        pnlStavki.BackColor = pnlLev.BackColor
        Me.Width += 380
        Me.TekstPoraki.Visible = False

        ' Raising the group by 20 and growing it by 20, while its six child controls move down 20,
        ' adds empty space at the group's top. The fields stay where they were on the screen.
        grbox2.Top -= 20
        grbox2.Height += 20
        lblOrgEdProm.Top += 20
        txtOrgEdProm.Top += 20
        lblImeOrgEdProm.Top += 20
        lblGOrgEd.Top += 20
        txtGOrgEd.Top += 20
        lblGImeOrgEd.Top += 20

        ' Focus starts in the target-code field, because every later action requires it or the
        ' group field.
        Me.ActiveControl = txtOrgEdProm
        Me.Width += 200

    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function

#End Region

#Region "Private Procedures"

    ''' <summary>
    ''' Grid text boxes set bGridAktiven to True. Text boxes, date boxes and buttons in both header
    ''' groups set it back to False. Only direct children are visited, so nested controls get no
    ''' handler.
    ''' </summary>
    Private Sub DodajHandleri()
        DodajHandleriBlok(grboxOsn)
        DodajHandleriBlok(grbox2)

        Dim ctl As Control

        For Each ctl In pnlStavki.Controls

            If TypeOf ctl Is OpstTextBox Then
                AddHandler ctl.Enter, AddressOf Pole_Enter1
            End If
        Next
    End Sub

    Private Sub DodajHandleriBlok(ByVal MojBlok As Control)

        Dim ctl As Control

        For Each ctl In MojBlok.Controls

            If (TypeOf ctl Is OpstTextBox) OrElse (TypeOf ctl Is Button) OrElse (TypeOf ctl Is DatumTextBox) Then
                AddHandler ctl.Enter, AddressOf Pole_Enter
            End If
        Next

    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub


    ''' <summary>
    ''' Preview navigation is refused while the user is editing in the grid, so navigation keys stay
    ''' with the grid.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Called by the grid when it moves to a new row. It passes colour value 0 to PostaviBoja and
    ''' always allows the move.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean

        Dim boja As Integer = 0

        MojList.PostaviBoja(boja)
        Return True

    End Function

    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown


        ' F4 runs the same proposal as cmdPredlozi.
        If e.KeyCode = Keys.F4 Then

            Me.Predlozi(False)
            e.Handled = True
        End If

    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Dim MeniLevo(1) As String

        MeniLevo(0) = "a-grorg"
        MeniLevo(1) = "a-katart"

        Return MeniLevo

    End Function
    Private Sub cmdPredlozi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPredlozi.Click
        Me.Predlozi(False)
    End Sub
    ''' <summary>
    ''' DaliSpec is not read. Both callers pass False.
    ''' </summary>
    Private Sub Predlozi(ByVal DaliSpec As Boolean)

        Dim dr As SqlDataReader
        Dim cmd As New SqlCommand

        If txtOrgEdProm.Text = "" AndAlso txtGOrgEd.Text = "" Then
            Msg.Por("MoraOrgIliGrOrg")
            Exit Sub
        End If
        ' If txtDob, txtSifGr and txtSifPodgr are all empty, all three document fields must be
        ' filled instead. So at least one of the three filters, or a complete document reference,
        ' always reaches the procedure.
        If Me.txtDob.Text = "" AndAlso Me.txtSifGr.Text = "" AndAlso Me.txtSifPodgr.Text = "" Then

            'treba da ima ili filter po orged ili filter po dok


            If Me.txtOrgEd.Text = "" OrElse Me.txtSifDok.Text = "" OrElse Me.txtBrDok.Text = "" Then
                Msg.Por("MoraBarEdenFilter")
                Exit Sub
            End If
        End If
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajArtICeni"
                .Parameters.Clear()
                ' A parameter is added only for a non-empty field, so each empty field is left to
                ' the procedure's own handling.
                If Me.txtOrgEdProm.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_OECeni", Me.txtOrgEdProm.Text))
                End If
                If Me.txtGOrgEd.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@Sif_GrOrgCeni", Me.txtGOrgEd.Text))
                End If
                If Me.txtDob.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@Kto", Me.txtDob.Text))
                End If
                If Me.txtSifGr.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Gr", Me.txtSifGr.Text))
                End If
                If Me.txtSifPodgr.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Podg", Me.txtSifPodgr.Text))
                End If
                If Me.txtOrgEd.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_OEDok", Me.txtOrgEd.Text))
                End If
                If Me.txtSifDok.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Dok", Me.txtSifDok.Text))
                End If
                If Me.txtBrDok.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@Broj_Dok", Me.txtBrDok.Text))
                End If


                dr = cmd.ExecuteReader
            End With
            Dim DanCena As String
            Dim Nabavna As Decimal
            Dim Posn As Decimal
            Dim ProcMarza As Decimal
            Dim NovaCena As Decimal
            ' The old rows are deleted only after the reader has opened, so a failed call keeps
            ' the previous grid contents.
            MojList.PocniCrtanje()
            MojList.BrisiLista()
            With dr
                While .Read
                    NovaCena = Konv.ObjVoDec(.Item("Cena"))
                    Nabavna = Konv.ObjVoDec(.Item("Nabavna"))
                    DanCena = Konv.ObjVoStr(.Item("DanCena"))
                    Posn = Konv.ObjVoDec(.Item("Posn"))
                    ' A purchase price of zero or below gives a margin of 0 rather than a division
                    ' by zero.
                    If Nabavna > 0 Then
                        If DanCena = "D" Then
                            ProcMarza = Math.Round(((NovaCena / Nabavna - 1) * 100), 2)

                        Else
                            ' Without the "D" flag the price is raised by Posn percent first. For
                            ' example, price 100, Posn 18 and purchase price 100 give (118 / 100 −
                            ' 1) × 100 = 18.00.
                            ProcMarza = Math.Round((((NovaCena * (1 + (Posn / 100))) / Nabavna - 1) * 100), 2)

                        End If
                    Else
                        ProcMarza = 0
                    End If
                    ' Values follow the DodajKolona order: sifart, imeart, edmera, tekcena,
                    ' tekcenaddv (the DanCena flag), novacena, imaprom, nabcena, procmarza, posn.
                    ' The new price and the change flag start empty, so no loaded row is saved
                    ' until a new price is entered.
                    MojList.DodajRedica({.Item("Sifra_Art").ToString, .Item("ImeArt").ToString, .Item("EdMera").ToString, NovaCena.ToString, DanCena, "", "", Nabavna.ToString, ProcMarza.ToString, Posn.ToString})


                End While
                .Close()
            End With
            ' A trailing empty row lets the user add an article by hand after the loaded ones.
            MojList.DodajRedica()
            MojList.ZavrsiCrtanjeBezFokus()
            MojList.Pocni()

        Catch ex As Exception
            ' dr is checked because the failure may happen before ExecuteReader has returned a
            ' reader.
            If dr IsNot Nothing Then
                dr.Close()
            End If
            MsgBox("Greska:Predlozi() Message: " & ex.Message)
        End Try


    End Sub


    Private Sub Cepnato()

        Call OvozmoziKontroli(False)

    End Sub
    Private Sub OvozmoziKontroli(ByVal Ovozm As Boolean)

    End Sub
    ''' <summary>
    ''' Clears the grid back to one empty row and moves focus to the document's OrgEd field, not to
    ''' the target-code field.
    ''' </summary>
    Protected Overrides Sub IzvrsiPonistuvanje()

        Call MojList.PocniCrtanje()
        Call MojList.BrisiLista()
        Call MojList.DodajRedica()
        Call MojList.ZavrsiCrtanjeBezFokus()

        Call MojList.PocniBezFokus()
        Call OvozmoziKontroli(True)
        Me.ActiveControl = Me.txtOrgEd

    End Sub


    ''' <summary>
    ''' Saves the flagged rows. The target codes are resolved once, then each flagged row is sent
    ''' for each target code.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()

        If txtOrgEdProm.Text = "" AndAlso txtGOrgEd.Text = "" Then
            Msg.Por("MoraOrgIliGrOrg")
            Exit Sub
        End If

        Dim tmpcmd As SqlClient.SqlCommand
        Dim i, j As Integer

        Dim nizOrgEd(0) As String
        Dim trans As SqlTransaction

        Dim vkbr, vkbrstav, brstavart As Integer

        Dim art As String
        Dim iznos As Decimal
        Dim StSifOrgEd As String
        Dim Gres As Greski
        Dim TekGO As BazaGrOrg

        ' A single entered code wins over the group. Otherwise the group must load through
        ' BazaGrOrg.Podigni, or processing stops with the same message as an empty target.
        If Me.txtOrgEdProm.Text <> "" Then
            nizOrgEd(0) = txtOrgEdProm.Text
        Else
            TekGO = New BazaGrOrg
            If TekGO.Podigni(Me.txtGOrgEd.Text, PodigniOpcii.Postoecki, Gres) Then
                nizOrgEd = TekGO.OrgEdinici
            Else
                Msg.Por("MoraOrgIliGrOrg")
                Exit Sub
            End If
        End If

        vkbr = 0
        vkbrstav = 0
        art = ""
        StSifOrgEd = ""
        iznos = 0

        ' Rows are read by index from 1 up to BrojNaRedici, so the trailing empty row is also
        ' visited. Its empty flag skips it.
        brstavart = MojList.BrojNaRedici

        tmpcmd = New SqlClient.SqlCommand

        With tmpcmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_902"
        End With

        For i = 1 To brstavart

            If MojList.Pole("imaprom", i) = "D" Then
                vkbrstav += 1
                Try
                    art = MojList.Pole("sifart", i)
                    ' The tekcenaddv column holds the row's DanCena flag, which is passed as
                    ' @DanKrCena.
                    StSifOrgEd = MojList.Pole("tekcenaddv", i)
                    iznos = Konv.TxtVoDec(MojList.Pole("novacena", i))
                    For j = 0 To UBound(nizOrgEd)
                        ' Each target code gets its own transaction and commit. If a later code
                        ' fails, the codes already saved for that article stay committed and only
                        ' the failing call is rolled back. The remaining codes for that article
                        ' are skipped.
                        trans = cn.BeginTransaction
                        With tmpcmd
                            .Transaction = trans
                            .Parameters.Clear()
                            .Parameters.Add(New SqlParameter("@Sifra_oe", nizOrgEd(j)))
                            .Parameters.Add(New SqlParameter("@Sifra_art", art))
                            .Parameters.Add(New SqlParameter("@KrCena", iznos))
                            .Parameters.Add(New SqlParameter("@DanKrCena", StSifOrgEd))
                            .Parameters.Add(New SqlParameter("@Datum_Dok", Today))

                            .Parameters.Add(New SqlParameter("@Akciska_Prod", ""))
                            ' The counter rises before ExecuteNonQuery, so the total shown at the
                            ' end also counts a call that then fails.
                            vkbr += 1
                            .ExecuteNonQuery()

                            trans.Commit()
                        End With
                    Next
                Catch ex As Exception
                    ' A rollback error is swallowed so the per-article messages still appear and
                    ' the loop goes on to the next row.
                    Try
                        trans.Rollback()
                    Catch ex2 As Exception

                    End Try
                    MessageBox.Show("Ne e promenata cenata za art. " & art & vbCrLf)
                    MsgBox(ex.Message)
                End Try

            End If


        Next


        ' vkbr counts sp_902 calls. vkbrstav counts flagged articles, including those that failed.
        ' With 3 articles and a group of 4 codes, a clean run reports 12 and 3.
        MessageBox.Show("Vkupno vneseni promeni " & vkbr.ToString & vbCrLf & "Vkupno promena za " & vkbrstav.ToString & " artikli ")

        ' The grid is cleared after every run, even when some articles failed, so failed prices
        ' must be entered again.
        Call MojList.PocniCrtanje()
        Call MojList.BrisiLista()

        Call MojList.DodajRedica()
        Call MojList.ZavrsiCrtanjeBezFokus()
        MojList.Pocni()
    End Sub
    ''' <summary>
    ''' Reads the shared editor boxes of the current row and always returns True, so the edit is
    ''' always accepted.
    ''' </summary>
    Private Function PromCena() As Boolean

        Dim tekcena, novacena, real As Decimal

        tekcena = Konv.TxtVoDec(txtTekCena.Text)
        novacena = Konv.TxtVoDec(txtNovaCena.Text)

        ' Only a positive price that differs from the current one counts as a change. Clearing the
        ' price or typing the current price back removes the flag.
        If novacena > 0 AndAlso tekcena <> novacena Then
            Me.txtImaProm.Text = "D"
        Else
            Me.txtImaProm.Text = ""
        End If

        real = Konv.ObjVoDec(txtNabCena.Text)
        ' With a zero purchase price the margin cell keeps its previous text. Otherwise the same
        ' rule as in Predlozi: with DanCena "D" the new price is compared with the purchase price
        ' directly (150 / 120 gives 25.00), else it is first raised by the row's tax percent.
        If real <> 0 Then

            If txtTekCenaDDV.Text = "D" Then
                Me.txtProcMarza.Text = Math.Round((novacena / real - 1) * 100, 2).ToString
            Else
                Me.txtProcMarza.Text = Math.Round((((novacena * (1 + (Konv.TxtVoDec(txtPosn.Text) / 100))) / real - 1) * 100), 2).ToString
            End If

        End If


        Return True

    End Function
    ''' <summary>
    ''' Fills the current row for a typed article code from the data UnvMater.NajdiCeniITar returns
    ''' for one code. That code is the entered target code or the first OrgEd of the group.
    ''' </summary>
    Private Function IzlArt() As Boolean

        If Me.txtOrgEdProm.Text <> "" OrElse Me.txtGOrgEd.Text <> "" Then
            If Me.txtSifArt.Text <> "" Then

                Dim CenaSoDDV, danok, DanCena, InterMPKart As String
                Dim DDV, TSD, TSFSP, TSFSR, TSOst, TRD, TRFSP, TRFSR, PosnKredit, real, cena As Decimal
                Dim Gres As Greski

                Dim Eor As String = ""

                If Me.txtOrgEdProm.Text <> "" Then

                    Eor = Me.txtOrgEdProm.Text
                Else

                    Dim GO As New BazaGrOrg
                    Dim nizOrgEd() As String


                    ' If the group fails to load or has no list, Eor stays empty and the lookup
                    ' still runs with it.
                    If GO.Podigni(Me.txtGOrgEd.Text, PodigniOpcii.Postoecki, Gres) Then
                        nizOrgEd = GO.OrgEdinici
                        If nizOrgEd IsNot Nothing Then
                            Eor = nizOrgEd(0)
                        End If
                    End If


                End If

                UnvMater.NajdiCeniITar(Eor, Me.txtSifArt.Text, cena, CenaSoDDV, DDV, danok, InterMPKart, DanCena, real, TSD, TSFSP, TSFSR, TSOst, TRD, TRFSP, TRFSR, PosnKredit)
                txtTekCena.Text = cena.ToString
                txtTekCenaDDV.Text = DanCena
                txtNabCena.Text = real.ToString
                ' The tax percent goes to the hidden posn column, which PromCena later uses for
                ' rows without the "D" flag.
                txtPosn.Text = DDV.ToString


                ' This branch blanks the margin when the purchase price is not positive, whereas
                ' Predlozi writes 0 and PromCena keeps the old text.
                If real > 0 Then


                    If DanCena = "D" Then
                        txtProcMarza.Text = Math.Round((cena / real - 1) * 100, 2).ToString
                    Else
                        txtProcMarza.Text = Math.Round((((cena * (1 + (DDV / 100))) / real - 1) * 100), 2).ToString
                    End If

                Else
                    txtProcMarza.Text = ""
                End If
            End If
        End If
        Return True

    End Function

#End Region


End Class
