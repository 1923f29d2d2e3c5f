''' <summary>
''' Lets the user load a set of articles for one organisational group, revise their purchase and
''' sale prices in a grid, and save the new sale prices. CistoPredlozi fills the grid from a stored
''' procedure. It uses the group code plus at least one filter and puts each article's current
''' purchase and sale price into both the old and the new columns, with the margin derived by
''' PresmMarza. The Vlez/Izlez callbacks record a cell's value on entry and, when it has changed on
''' exit, recompute the linked cells: increase percent and new purchase price drive each other, and
''' margin and new sale price drive each other. The two Postavi buttons apply one increase percent
''' or one margin to every filled row at once. Saving writes each row's new sale price through a
''' second stored procedure, one transaction per row, and clears the grid and filters on success.
''' </summary>
Public Class ObrCenArtSema
    Inherits ObrOpst

    Dim Stavki() As MMOZal
    ''' <summary>
    ''' True while focus is in one of the grid's editor boxes and false while it is in a filter
    ''' field or the load button; MozePreviewNavig refuses preview navigation while it is True.
    ''' </summary>
    Dim bGridAktiven As Boolean = False
    ''' <summary>
    ''' Set by CistaObrab when a row fails to save; IzvrsiObrabotka then keeps the grid as it is
    ''' instead of clearing it.
    ''' </summary>
    Dim bGreskaZacuvuvanje As Boolean = False
    Dim GreskaProv As New System.Windows.Forms.ErrorProvider()

    Private grboxOsn As New GroupBox
    Private lblSifGrOrg As New System.Windows.Forms.Label
    Private lblImeGrOrg As New System.Windows.Forms.Label
    Private WithEvents txtSifGrOrg As New TugaSifra("GrOrg", 6, lblImeGrOrg, True, Nothing)
    Private lblImeArtDel As New Label
    Private WithEvents txtImeArtDel As New OpstTextBox
    Private lblSifArtTocen As New Label
    Private lblImeArtTocen As New Label
    Private WithEvents txtSifArtTocen As New TugaSifra("KatArt", 6, lblImeArtTocen, Nothing, True)
    Private lblSifPodg As New Label
    Private WithEvents lstSifPodg As New OpstTugaComboBox("Podgrupi", True, IIf(TekParam.AlfaPodgrupa = "D", OpstSifrovnik.KakovSifrovnikString.ImePaSifra, OpstSifrovnik.KakovSifrovnikString.SifraPaIme), False)
    Private lblSetZgol As New Label
    Private txtSetZgol As New NumTextBox
    Private WithEvents cmdSetZgol As New System.Windows.Forms.Button
    Private lblSetMarza As New Label
    Private txtSetMarza As New NumTextBox
    Private WithEvents cmdSetMarza As New System.Windows.Forms.Button


    ''' <summary>
    ''' Rows are numbered from 1 to BrojNaRedici, and cells are addressed by the column keys given
    ''' to DodajKolona, such as "art", "novanabc" and "cenar".
    ''' </summary>
    Private WithEvents lstCenGrOrg As NasLstEd
    Private txtImeArt As New OpstTextBox
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)


    ''' <summary>
    ''' The grid edits each column through the box passed to DodajKolona, and the Izlez callbacks
    ''' read these boxes as the values of the row being edited.
    ''' </summary>
    Private WithEvents txtCena As NumTextBox = New NumTextBox(HorizontalAlignment.Right, "0+")
    Private WithEvents txtCenaR As New NumTextBox(HorizontalAlignment.Right, "0+")
    Private WithEvents txtMarza As New NumTextBox
    Private WithEvents txtZaliha As New NumTextBox
    Private WithEvents txtMarzaSt As New NumTextBox
    Private WithEvents txtNabSt As New NumTextBox(HorizontalAlignment.Right, "0+")
    Private WithEvents txtZgolProc As New NumTextBox
    Private WithEvents txtNabR As New NumTextBox(HorizontalAlignment.Right, "0+")
    Private WithEvents cmdPrik2 As New Button


    ''' <summary>
    ''' Value of each editable cell captured on entry and compared on exit, so a cell left unchanged
    ''' triggers no recalculation.
    ''' </summary>
    Private bBeseZgolProc, bBeseNabR, bBeseMarza, bBeseCenaR As Decimal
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
        Dim fontTekNum10 As New Font(TekProm.fontTekNum, 10)
        Dim fontNum As New Font(TekProm.fontTekNum, 10)
        Dim fontTek As New Font(TekProm.fontTek, 10)
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-otvkniz", TocnaVisina, TekProm.fontTekNum, 9, 1280)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovGroup(grboxOsn)
        DodPoleOpis("p-gr_orged", 6, Me.lblSifGrOrg, txtSifGrOrg, lblImeGrOrg, 30)
        ' The group code field starts with a preset value, so a load can run without typing one.
        txtSifGrOrg.Text = "RED1"

        DodPole("art-ime-del", 10, lblImeArtDel, txtImeArtDel)
        txtImeArtDel.Font = New Font(TekProm.fontTekLat, txtImeArtDel.Font.Size, FontStyle.Regular)

        DodPoleOpis("p-art", 10, lblSifArtTocen, txtSifArtTocen, lblImeArtTocen, 20)
        txtSifArtTocen.Font = New Font(TekProm.fontTekLat, txtSifArtTocen.Font.Size, FontStyle.Regular)

        DodPole(AltIm.NajdiOpcImeMaska("Podgrupa"), 22, Me.lblSifPodg, lstSifPodg)
        DodPoleDesnoBezLbl(12, Me.cmdPrik2, lblSifPodg, 42)
        cmdPrik2.Text = resTek.GetStrRob("p-prik")

        DodPole("set-zgol-nab", 5, lblSetZgol, txtSetZgol)
        DodPoleDesnoBezLbl(7, Me.cmdSetZgol, lblSetZgol, 21)
        cmdSetZgol.Text = resTek.GetStrRob("postavi")

        DodPoleDesno("set-marza", 5, lblSetMarza, txtSetMarza)
        ' The margin label and box are moved 20 pixels right of where DodPoleDesno places them,
        ' and the button beside them is positioned against the moved label.
        lblSetMarza.Left += 20
        txtSetMarza.Left += 20

        DodPoleDesnoBezLbl(7, Me.cmdSetMarza, lblSetMarza, 47)
        cmdSetMarza.Text = resTek.GetStrRob("postavi")

        ZavrsiGroup(800)

        ' The right panel is sized to the grid width plus 20.
        Dim ForWidth As Integer = 750
        pnlDesen.Width = ForWidth + 20
        lstCenGrOrg = New NasLstEd("cengr", 30, 180, ForWidth, 340, Nothing, True, fontNum, fontTek)

        txtSifArt.Font = fontNum
        txtCena.Font = fontNum
        txtMarza.Font = fontNum
        txtZaliha.Font = fontNum
        txtCenaR.Font = fontNum
        txtMarzaSt.Font = fontNum
        txtNabSt.Font = fontNum
        txtNabR.Font = fontNum
        txtZgolProc.Font = fontNum

        With lstCenGrOrg
            .PocniCrtanje()
            ' Column order matters: CistoPredlozi fills each row with a ten-element array in this
            ' same order, index 0 for art through 9 for cenar.
            .DodajKolona("art", resTek.GetStrRob("p-art"), txtSifArt, 60, True, Nothing)
            .DodajKolona("ime", resTek.GetStrRob("m-imeart"), txtImeArt, 280, True, Nothing)
            .SpecFontKoloni = True
            txtSifArt.MozePageUpDown = False
            .DodajKolona("zaliha", resTek.GetStrRob("p-zaliha"), txtZaliha, 80, True, Nothing)
            .DodajKolona("teknabc", resTek.GetStrRob("tek-nabcena"), txtNabSt, 80, True, Nothing)
            ' Only these four columns get entry and exit callbacks, so they are the cells where an
            ' edit recalculates the others.
            .DodajKolona("zgolproc", resTek.GetStrRob("p-zgolproc"), txtZgolProc, 80, False, AddressOf txtZgolProc_Izlez, AddressOf txtZgolProc_Vlez)
            .DodajKolona("novanabc", resTek.GetStrRob("nova-nabcena"), txtNabR, 80, False, AddressOf txtNabR_Izlez, AddressOf txtNabR_Vlez)
            .DodajKolona("marzast", resTek.GetStrRob("m-prethmarza"), txtMarzaSt, 90, True, Nothing)
            .DodajKolona("cena", resTek.GetStrRob("tek-prodcena"), txtCena, 80, True, Nothing)
            .DodajKolona("marza", resTek.GetStrRob("marza"), txtMarza, 90, False, AddressOf txtMarza_Izlez, AddressOf txtMarza_Vlez)
            .DodajKolona("cenar", resTek.GetStrRob("nova-prodcena"), txtCenaR, 90, False, AddressOf txtCenaR_Izlez, AddressOf txtCenaR_Vlez)
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            ' Handlers are attached only after the columns exist, so the focus flag follows both
            ' the filter fields and the grid editors.
            DodajHandleri()
            .MozeBrisenjeRed = False
            .Pocni()
        End With

        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstCenGrOrg, txtSifArt, txtImeArt, txtCena, txtMarza, txtZaliha, txtCenaR, txtMarzaSt, _
            txtNabSt, txtZgolProc, txtNabR})

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' The form width follows the grid, whose width is set to 750 above, plus 60.
        Me.Width = lstCenGrOrg.Width + 60
        grboxOsn.Left = lstCenGrOrg.Left
        TekstPoraki.Visible = False
        Me.ActiveControl = txtSifGrOrg

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 600
    End Function

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub
    ''' <summary>
    ''' Row-change callback for the grid; it accepts every row.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function

    Private Sub DodajHandleri()
        AddHandler txtImeArtDel.Enter, AddressOf Pole_Enter
        AddHandler cmdPrik2.Enter, AddressOf Pole_Enter
        AddHandler txtSifArtTocen.Enter, AddressOf Pole_Enter
        AddHandler lstSifPodg.Enter, AddressOf Pole_Enter
        AddHandler txtSifGrOrg.Enter, AddressOf Pole_Enter
        AddHandler txtSifArt.Enter, AddressOf Pole_Enter1
        AddHandler txtCena.Enter, AddressOf Pole_Enter1
        AddHandler txtMarza.Enter, AddressOf Pole_Enter1
        AddHandler txtZaliha.Enter, AddressOf Pole_Enter1
        AddHandler txtCenaR.Enter, AddressOf Pole_Enter1
        AddHandler txtMarzaSt.Enter, AddressOf Pole_Enter1
        AddHandler txtNabSt.Enter, AddressOf Pole_Enter1
        AddHandler txtNabR.Enter, AddressOf Pole_Enter1
        AddHandler txtZgolProc.Enter, AddressOf Pole_Enter1
    End Sub
    Private Sub cmdPrik2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrik2.Click
        CistoPredlozi()

    End Sub
    ''' <summary>
    ''' Loads the articles matching the filters into the grid. A non-empty article code in row 1
    ''' means a loaded list is still pending, so loading is refused until it is saved or cancelled.
    ''' At least one of name part, exact code or subgroup must be given, and a group code is
    ''' required.
    ''' </summary>
    Private Sub CistoPredlozi()
        Dim BrojSta As Integer
        Dim IzlezNiza() As String
        Dim CenaNab, ZalAkt, CenaProd, fMarza As Decimal
        If lstCenGrOrg.Pole("art", 1).Trim <> "" Then
            MsgBox("Prvo potvrdi ili otkazi tekovna lista")
            Exit Sub
        End If
        If txtImeArtDel.Text.Trim = "" AndAlso txtSifArtTocen.Text.Trim = "" AndAlso lstSifPodg.SelektiranaSifra.Trim = "" Then
            MsgBox("Mora da se odbere kriterium del od ime i/ili sifra")
            Exit Sub
        End If
        If txtSifGrOrg.Text.Trim = "" Then
            MsgBox("Vnesi Grupa org.ed")
            Exit Sub
        End If
        ' The button stays disabled for the whole load and is re-enabled at the end, also after an
        ' error.
        cmdPrik2.Enabled = False

        With lstCenGrOrg
            .PocniCrtanje()
            .BrisiLista()
        End With
        Dim Dr1 As SqlClient.SqlDataReader
        Dim SqlKom As New SqlClient.SqlCommand
        Try
            With SqlKom
                .Connection = cn
                .CommandTimeout = 300
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Podigni_CenGrOrg_Art"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", txtSifGrOrg.Text))
                ' Empty filters are left out of the parameter list entirely rather than sent as
                ' empty strings.
                If txtImeArtDel.Text.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@ImeArtDel", txtImeArtDel.Text.Trim))
                If txtSifArtTocen.Text.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@SifArtTocen", txtSifArtTocen.Text.Trim))
                If lstSifPodg.SelektiranaSifra.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", lstSifPodg.SelektiranaSifra.Trim))
                Dr1 = .ExecuteReader()
            End With
            With Dr1
                Do While .Read
                    BrojSta += 1
                    ZalAkt = Konv.ObjVoDec(Dr1("zaliha"))
                    CenaNab = Konv.ObjVoDec(Dr1("nabavna"))
                    CenaProd = Konv.ObjVoDec(Dr1("cena"))
                    ' Example: purchase 80 and sale 100 give a margin of 25.00, which is shown
                    ' both as the previous margin and as the starting new margin.
                    Call PresmMarza(CenaNab, CenaProd, fMarza)
                    ' A fresh array with indices 0 to 9 is made for each row. The increase percent
                    ' starts blank and the new prices start equal to the current ones, so an
                    ' untouched row still carries its current sale price when saved.
                    ReDim IzlezNiza(9)
                    IzlezNiza(0) = Konv.ObjVoStr(Dr1("Sifra_art")).Trim
                    IzlezNiza(1) = Konv.ObjVoStr(Dr1("ImeArt")).Trim
                    IzlezNiza(2) = ZalAkt.ToString("0.###")
                    IzlezNiza(3) = CenaNab.ToString("0.###")
                    IzlezNiza(4) = ""
                    IzlezNiza(5) = CenaNab.ToString("0.##")
                    IzlezNiza(6) = fMarza.ToString("0.00")
                    IzlezNiza(7) = CenaProd.ToString("0.##")
                    IzlezNiza(8) = fMarza.ToString("0.00")
                    IzlezNiza(9) = CenaProd.ToString("0.##")
                    lstCenGrOrg.DodajRedica(IzlezNiza)
                Loop
                .Close()
            End With
        Catch Ex As Exception
            ' If the failure came before ExecuteReader, Dr1 is Nothing; the inner Try absorbs that
            ' as well as a failed close.
            Try
                Dr1.Close()
            Catch ex1 As Exception

            End Try
            MsgBox(Ex.Message)
        End Try
        ' Whether or not the load succeeded, a blank trailing row is added and the grid is
        ' redrawn; rows read before an error stay in the list.
        With lstCenGrOrg
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
        txtSifArt.Focus()
        cmdPrik2.Enabled = True
    End Sub

    Protected Overrides Sub IzvrsiObrabotka()
        ' Nothing is saved without a group code, and no message is shown in that case.
        If txtSifGrOrg.Text.Trim = "" Then
            Exit Sub
        End If
        cmdObrabotka.Enabled = False
        CistaObrab()
        cmdObrabotka.Enabled = True
        If bGreskaZacuvuvanje Then Exit Sub
        ' After a successful save, the grid and filters are cleared but the group code is kept, so another
        ' selection for the same group can follow at once.
        BlanPolinja()
        Me.ActiveControl = txtSifGrOrg
    End Sub

    ''' <summary>
    ''' Walks every grid row and saves only rows with an article code and a new sale price above
    ''' zero, so the blank trailing row is skipped. Only the group code, article code and new sale
    ''' price are sent; the new purchase price is not.
    ''' </summary>
    Private Sub CistaObrab()
        Dim BrojR, Rd As Integer, SifraArtTr As String, NovaProdCena As Decimal
        Dim sqlTr As SqlClient.SqlTransaction
        Dim sqlKom As New SqlClient.SqlCommand
        bGreskaZacuvuvanje = False
        BrojR = lstCenGrOrg.BrojNaRedici
        For Rd = 1 To BrojR
            With lstCenGrOrg
                SifraArtTr = Konv.ObjVoStr(.Pole("art", Rd)).Trim
                NovaProdCena = Konv.ObjVoDec(.Pole("cenar", Rd))
            End With
            If SifraArtTr <> "" AndAlso NovaProdCena > 0 Then
                Try
                    ' Each row gets its own transaction on the shared connection cn, so a failure
                    ' rolls back only that row while rows committed earlier stay saved.
                    sqlTr = cn.BeginTransaction
                    With sqlKom
                        .Transaction = sqlTr
                        .Connection = cn
                        .CommandType = CommandType.StoredProcedure
                        .CommandText = "sp_Zacuvaj_CenGrOrg_Art"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", txtSifGrOrg.Text))
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", SifraArtTr))
                        .Parameters.Add(New SqlClient.SqlParameter("@Cena", NovaProdCena))
                        .ExecuteNonQuery()

                        sqlTr.Commit()
                    End With

                Catch Ex As Exception
                    Try
                        sqlTr.Rollback()
                    Catch ex_r As Exception

                    End Try
                    bGreskaZacuvuvanje = True
                    MsgBox(Ex.Message)
                    ' The first failure stops the loop, and rows after it are not attempted.
                    Exit For
                End Try
            End If
        Next Rd
    End Sub
    Protected Overrides Sub IzvrsiPonistuvanje()
        BlanPolinja()
    End Sub
    ''' <summary>
    ''' Used both by cancel and after a successful save; the subgroup selection is cleared through
    ''' NajdiPrikazi with an empty code and name.
    ''' </summary>
    Private Sub BlanPolinja()
        ListaOdnovo()
        txtImeArtDel.Text = "" : txtSifArtTocen.Text = ""
        lblImeArtTocen.Text = ""
        Call lstSifPodg.NajdiPrikazi("", "")
        Me.ActiveControl = txtSifGrOrg

    End Sub
    ''' <summary>
    ''' Empties the grid and leaves one blank row, the same state CistoPredlozi ends in when nothing
    ''' matches.
    ''' </summary>
    Private Sub ListaOdnovo()
        With lstCenGrOrg
            .PocniCrtanje()
            .BrisiLista()
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With

    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifGrOrg
    End Sub

    ''' <summary>
    ''' Each Vlez stores the cell value on entry. Each Izlez returns True in every case and
    ''' recalculates only when the row has an article code and the value differs from the stored
    ''' one.
    ''' </summary>
    Private Function txtZgolProc_Vlez() As Boolean
        bBeseZgolProc = Konv.TxtVoDec(txtZgolProc.Text)
        Return True
    End Function
    Private Function txtZgolProc_Izlez() As Boolean
        If txtSifArt.Text.Trim <> "" Then
            Dim ZgolProc, NovaNabCena As Decimal

            ZgolProc = Konv.TxtVoDec(txtZgolProc.Text)
            If ZgolProc = bBeseZgolProc Then Return True
            ' Example: current purchase 80 and 10 percent give 88.00; the margin is then
            ' recomputed from 88 and the row's new sale price.
            NovaNabCena = System.Math.Round(Konv.TxtVoDec(txtNabSt.Text) * (1 + (ZgolProc / 100)), 2)
            txtNabR.Text = NovaNabCena.ToString("0.##")
            PresmPrikaziNovaProdMarza()

        End If
        Return True
    End Function
    Private Function txtNabR_Vlez() As Boolean
        bBeseNabR = Konv.TxtVoDec(txtNabR.Text)
        Return True
    End Function
    ''' <summary>
    ''' A typed new purchase price is turned back into a percent: 80 to 88 gives 10.00. The margin
    ''' against the unchanged new sale price is then recomputed.
    ''' </summary>
    Private Function txtNabR_Izlez() As Boolean
        If txtSifArt.Text.Trim <> "" Then
            Dim BaseNabCena, GolemaNabCena, ZgolprocNovo As Decimal
            Dim NovaNabCena As Decimal


            NovaNabCena = Konv.TxtVoDec(txtNabR.Text)
            If NovaNabCena = bBeseNabR Then Return True
            BaseNabCena = Konv.TxtVoDec(txtNabSt.Text)
            GolemaNabCena = Konv.TxtVoDec(txtNabR.Text)
            Call PresmZgolNabC(BaseNabCena, GolemaNabCena, ZgolprocNovo)

            txtZgolProc.Text = ZgolprocNovo.ToString("0.00")
            PresmPrikaziNovaProdMarza()
            Return True

        End If
        Return True
    End Function
    Private Function txtMarza_Vlez() As Boolean
        bBeseMarza = Konv.TxtVoDec(txtMarza.Text)
        Return True
    End Function
    ''' <summary>
    ''' A changed margin keeps the new purchase price and recomputes the sale price from it.
    ''' </summary>
    Private Function txtMarza_Izlez() As Boolean
        If txtSifArt.Text.Trim <> "" Then
            Dim MarzaNova As Decimal
            MarzaNova = Konv.TxtVoDec(txtMarza.Text)
            If MarzaNova = bBeseMarza Then Return True
            PresmPrikaziNovaProdCena()
        End If
        Return True
    End Function
    Private Function txtCenaR_Vlez() As Boolean
        bBeseCenaR = Konv.TxtVoDec(txtCenaR.Text)
        Return True
    End Function
    ''' <summary>
    ''' A changed sale price keeps the new purchase price and recomputes the margin.
    ''' </summary>
    Private Function txtCenaR_Izlez() As Boolean
        If txtSifArt.Text.Trim <> "" Then
            Dim NovaProdCena As Decimal
            NovaProdCena = Konv.TxtVoDec(txtCenaR.Text)
            If NovaProdCena = bBeseCenaR Then Return True
            PresmPrikaziNovaProdMarza()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Margin as a percent over purchase price, (sale / purchase - 1) * 100; for example, 88 and
    ''' 110 give 25. A purchase price of zero or below yields 0 instead of dividing by zero.
    ''' </summary>
    Private Shared Sub PresmMarza(ByVal wTekNabCena As Decimal, ByVal wTekProdCena As Decimal, _
            ByRef wSegaMarza As Decimal)
        If wTekNabCena <= 0 Then
            wSegaMarza = 0
            Exit Sub
        End If
        wSegaMarza = (wTekProdCena / wTekNabCena - 1) * 100
    End Sub
    ''' <summary>
    ''' Same formula applied to the old and new purchase price, giving the increase percent; it is
    ''' also 0 when the old price is not positive.
    ''' </summary>
    Private Shared Sub PresmZgolNabC(ByVal wTekNabCena As Decimal, ByVal wNovaNabCena As Decimal, ByRef wZgolProc As Decimal)
        If wTekNabCena <= 0 Then
            wZgolProc = 0
            Exit Sub
        End If
        wZgolProc = (wNovaNabCena / wTekNabCena - 1) * 100
    End Sub
    Private Sub PresmPrikaziNovaProdMarza()
        Dim NovaNabCena, NovaProdCena, NovaMarza As Decimal
        NovaNabCena = Konv.TxtVoDec(txtNabR.Text) : NovaProdCena = Konv.TxtVoDec(txtCenaR.Text)
        PresmMarza(NovaNabCena, NovaProdCena, NovaMarza)
        txtMarza.Text = NovaMarza.ToString("0.00")
    End Sub
    Private Sub PresmPrikaziNovaProdCena()
        Dim NovaNabCena, NovaMarza, NovaProdCena As Decimal
        NovaNabCena = Konv.TxtVoDec(txtNabR.Text) : NovaMarza = Konv.TxtVoDec(txtMarza.Text)
        ' The product is not rounded; only the 0.## format limits the shown price to two decimals.
        ' Example: 88 at 25 percent gives 110.
        NovaProdCena = NovaNabCena * (1 + (NovaMarza / 100))
        txtCenaR.Text = NovaProdCena.ToString("0.##")
    End Sub

    Private Sub cmdSetZgol_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSetZgol.Click
        CistoSetZgol_Site()
    End Sub
    Private Sub cmdSetMarza_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSetMarza.Click
        CistoSetMarza_Site()
    End Sub

    ''' <summary>
    ''' Applies the percent in txtSetZgol to every row with an article code and a current purchase
    ''' price above zero. A value below -100 would make the new price negative, so it is ignored
    ''' without a message.
    ''' </summary>
    Private Sub CistoSetZgol_Site()
        Dim SetVrZgolProc As Decimal
        SetVrZgolProc = Konv.TxtVoDec(txtSetZgol.Text)
        If SetVrZgolProc < -100 Then Exit Sub
        Dim BrojR, Rd As Integer, SifraArtTr As String, TekNabCena, TekProdCena, NovaNabCena, NovaMarza As Decimal
        BrojR = lstCenGrOrg.BrojNaRedici
        For Rd = 1 To BrojR
            With lstCenGrOrg
                SifraArtTr = Konv.ObjVoStr(.Pole("art", Rd)).Trim
                TekNabCena = Konv.ObjVoDec(.Pole("teknabc", Rd))
                TekProdCena = Konv.ObjVoDec(.Pole("cenar", Rd))


                If SifraArtTr <> "" AndAlso TekNabCena > 0 Then
                    .Stavi("zgolproc", Rd, SetVrZgolProc.ToString("0.00"))
                    NovaNabCena = System.Math.Round(TekNabCena * (1 + (SetVrZgolProc / 100)), 2)
                    .Stavi("novanabc", Rd, NovaNabCena.ToString("0.##"))
                    ' The margin is recomputed against the row's new sale price, which itself is
                    ' left unchanged.
                    PresmMarza(NovaNabCena, TekProdCena, NovaMarza)
                    .Stavi("marza", Rd, NovaMarza.ToString("0.00"))


                End If
            End With

        Next Rd
        lstCenGrOrg.OsveziOdLista()


    End Sub
    ''' <summary>
    ''' Applies the margin in txtSetMarza to every row with an article code and a new purchase price
    ''' above zero, rounding the sale price to two decimals. Because it reads the new purchase
    ''' column, running the increase button first makes the prices follow the raised purchase
    ''' prices.
    ''' </summary>
    Private Sub CistoSetMarza_Site()
        Dim SetVrMarza As Decimal
        SetVrMarza = Konv.TxtVoDec(txtSetMarza.Text)
        If SetVrMarza < -100 Then Exit Sub
        Dim BrojR, Rd As Integer, SifraArtTr As String, NovaNabCena, NovaProdCena As Decimal
        BrojR = lstCenGrOrg.BrojNaRedici
        For Rd = 1 To BrojR
            With lstCenGrOrg
                SifraArtTr = Konv.ObjVoStr(.Pole("art", Rd)).Trim
                NovaNabCena = Konv.ObjVoDec(.Pole("novanabc", Rd))

                If SifraArtTr <> "" AndAlso NovaNabCena > 0 Then
                    .Stavi("marza", Rd, SetVrMarza.ToString("0.00"))
                    NovaProdCena = System.Math.Round(NovaNabCena * (1 + (SetVrMarza / 100)), 2)
                    .Stavi("cenar", Rd, NovaProdCena.ToString("0.##"))

                End If
            End With

        Next Rd
        lstCenGrOrg.OsveziOdLista()
    End Sub

    Private Structure MMOZal
        Dim Sifra_Art, ImeArt As String
        Dim Minimalna, Maximalna, Optimalna As Decimal
        Dim Dozvoleno As String
    End Structure

End Class
