' Edits, for one organisational unit, the stock limits of articles: a filter group picks articles,
' sp_PodigniMMOZalPoOrgEd fills the grid lstOptZalOE, and the save override writes each row back
' by deleting its record and then re-inserting it. Each grid row holds an article, an optional
' colour and size, an allowed flag, and minimum, maximum, optimal and must-stock quantities. The
' shared flag Cepnat is set by per-column leave callbacks when a value differs from the snapshot
' taken on entering the row. While Cepnat is set, a new load is refused; a load, a completed save
' and a cancel each clear it. The unit code in txtOrgEd is the @Sifra_Oe parameter of every stored
' procedure call here, and an empty unit stops loading, saving and deleting.
Imports System.Data.SqlClient

Public Class ObrMMOZalPoOrg
    Inherits ObrOpst

    Private Structure MMOZal
        Dim Sifra_Art As String
        Dim ImeArt As String
        Dim Minimalna As Decimal
        Dim Maximalna As Decimal
        Dim Optimalna As Decimal
        Dim Dozvoleno As String
    End Structure
    Dim Stavki() As MMOZal

    ''' <summary>
    ''' True while a grid cell editor has focus and False while a filter field has focus;
    ''' MozePreviewNavig returns the opposite value.
    ''' </summary>
    Dim bGridAktiven As Boolean = False
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)
    Private lblSifPodgr As New System.Windows.Forms.Label
    Private lblImePodgr As New System.Windows.Forms.Label
    Private WithEvents txtSifPodgr As New TugaSifra("Podgrupi", 6, lblImePodgr, Nothing)
    Private lblSifra_Kup As New System.Windows.Forms.Label
    Private lblImeKup As New System.Windows.Forms.Label
    Private WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKup, Nothing)

    Private lblImeArtDel As New System.Windows.Forms.Label
    Private WithEvents txtImeArtDel As New OpstTextBox
    Private lblSifArtDel As New System.Windows.Forms.Label
    Private WithEvents txtSifArtDel As New OpstTextBox
    Private lblSifArtTocen As New System.Windows.Forms.Label
    Private lblImeArtTocen As New System.Windows.Forms.Label
    Private WithEvents txtSifArtTocen As New TugaSifra("KatArt", 6, lblImeArtTocen, Nothing, True)

    'ne treba readonly vo ova:
    Private txtImeArt As New OpstTextBox
    ''' <summary>
    ''' txtSifArt and the editors declared after it are single shared controls that lstOptZalOE
    ''' hosts as its column editors, so one instance serves every row.
    ''' </summary>
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    Private txtMaxZal As New NumTextBox
    Private txtMinZal As New NumTextBox
    Private txtOptZal As New NumTextBox
    Private txtMustStock As New NumTextBox
    ''' <summary>
    ''' Editor of the "dozv" column; a value of "N" in a row is enough for IzvrsiObrabotka to insert
    ''' that row's record even when every quantity is zero.
    ''' </summary>
    Private txtDozvoleno As New StrTextBox(1, "DN ", True, Nothing)

    Private txtImeBoja As New OpstTextBox
    Private txtImeVel As New OpstTextBox
    Private WithEvents txtSifBoja As New TugaSifra("Boja", 4, txtImeBoja, Nothing)
    Private WithEvents txtSifVel As New TugaSifra("Velicina", 4, txtImeVel, Nothing)

    Private resMat As ResN = ResNasi.ResMatDaj()

    Private lblPrik2 As New Label
    Private WithEvents cmdPrik2 As New System.Windows.Forms.Button

    Private WithEvents lstOptZalOE As NasLstEd

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function
    'True ako forma ima poseben button za dodavanje opcija. 
    'Inaku se smeta deka opciite se dodavaat vo
    'pocetniot meni kade listata so site maticni zapisi
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function
    'True ako forma ima poseben button za brisenje
    Protected Overrides Function ImaBrisi() As Boolean
        Return True
    End Function
    Protected Overrides Function ImaPonisti() As Boolean
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()
        ' Both fonts are passed to the grid constructor; when AptFondIntegr is set, Font10 is
        ' replaced so both use the numeric font face.
        Dim FontNum10 As New Font(TekProm.fontTekNum, 10)
        Dim Font10 As New Font(TekProm.fontTek, 10)
        If TekParam.AptFondIntegr Then
            Font10 = New Drawing.Font(TekProm.fontTekNum, 10)
        End If

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-otvkniz", TocnaVisina, TekProm.fontTekNum, 9, 1280)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovGroup(grboxOsn)
        ' The filter group, top to bottom: unit, subgroup, supplier, part of the article name and
        ' exact article.
        DodPoleOpis("m-oe", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("Podgrupa", 6, lblSifPodgr, txtSifPodgr, lblImePodgr, 20)
        DodPoleOpis("m-dobavuvac", 6, lblSifra_Kup, txtKomint, lblImeKup, 20)
        DodPole("art-ime-del", 10, lblImeArtDel, txtImeArtDel)
        txtImeArtDel.Font = New Drawing.Font(TekProm.fontTekLat, txtImeArtDel.Font.Size, FontStyle.Regular)
        DodPoleOpis("p-art", 10, lblSifArtTocen, txtSifArtTocen, lblImeArtTocen, 20)
        txtSifArtTocen.Font = New Drawing.Font(TekProm.fontTekLat, txtSifArtTocen.Font.Size, FontStyle.Regular)


        ZavrsiGroup(600)

        Dim wPano As Integer
        wPano = 750
        ' The right panel is 20 wider than the 750 passed to the grid, and DrugoLoad later sizes
        ' the form to the grid width plus 60.
        pnlDesen.Width = wPano + 20


        lstOptZalOE = New NasLstEd("OptZalOE", 30, 180, wPano, 300, Nothing, True, FontNum10, Font10)

        With lstOptZalOE
            .PocniCrtanje()
            ' The column keys given here ("art", "boja", "vel", "dozv", "min", "max", "opt",
            ' "mst") are the keys read back through Pole(key, row) when saving and deleting. Each
            ' editable column registers an _Izlez callback that compares the cell with the row
            ' snapshot.
            .DodajKolona("art", modPrv.resTek.GetStrRob("p-art"), txtSifArt, 70, False, AddressOf txtSifArt_Izlez)
            txtSifArt.MozePageUpDown = False
            .DodajKolona("ime", modPrv.resTek.GetStrRob("m-imeart"), txtImeArt, 300, True, Nothing)

            Dim NemaBo As Boolean = False
            ' With DaliPelveLin = "D" the colour and size columns get real widths. Otherwise
            ' they get width 0 and the same True flag as the read-only name columns.
            If TekParam.DaliPelveLin = "D" Then NemaBo = True

            ' Worked case: with DaliPelveLin "D", "boja" is 55 wide and gets False like the other
            ' editable columns; with any other value it is 0 wide and gets True.
            .DodajKolona("boja", modPrv.resTek.GetStrRob("boja"), txtSifBoja, Konv.ObjVoInt(IIf(NemaBo, 55, 0)), Not NemaBo, AddressOf txtSifBoja_Izlez)
            .DodajKolona("imeboja", modPrv.resTek.GetStrRob("m-ime"), txtImeBoja, Konv.ObjVoInt(IIf(NemaBo, 75, 0)), True, Nothing)

            .DodajKolona("vel", modPrv.resTek.GetStrRob("m-velicina"), txtSifVel, Konv.ObjVoInt(IIf(NemaBo, 55, 0)), Not NemaBo, AddressOf txtSifVel_Izlez)
            .DodajKolona("imevel", modPrv.resTek.GetStrRob("m-ime"), txtImeVel, Konv.ObjVoInt(IIf(NemaBo, 35, 0)), True, Nothing)

            ' From here the column order must match the Vr array built in CistoPredlozi, which
            ' fills index 6 with dozv through index 10 with mst.
            .DodajKolona("dozv", modPrv.resTek.GetStrRob("m-dozv"), txtDozvoleno, 60, False, AddressOf txtDozv_Izlez)
            .DodajKolona("min", modPrv.resTek.GetStrRob("p-min"), txtMinZal, 80, False, AddressOf txtMinZal_Izlez)
            .DodajKolona("max", modPrv.resTek.GetStrRob("p-max"), txtMaxZal, 90, False, AddressOf txtMaxZal_Izlez)
            .DodajKolona("opt", modPrv.resTek.GetStrRob("p-opt"), txtOptZal, 80, False, AddressOf txtOptZal_Izlez)
            .DodajKolona("mst", modPrv.resTek.GetStrRob("p-zadolzitelna"), txtMustStock, 80, False, AddressOf txtMstZal_Izlez)

            ' With no arguments this adds one empty row, in which a new article can be entered.
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed always returns True, so moving between rows is never refused.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)

            DodajHandleri()

            .MozeBrisenjeRed = False
            .Pocni()
        End With

        ' The column editors are put on the form itself so that the grid can position them over
        ' its cells.
        Controls.AddRange(New Control() {lstOptZalOE, txtSifArt, txtImeArt _
            , txtSifBoja, txtImeBoja, txtSifVel, txtImeVel _
            , txtDozvoleno, txtMinZal, txtMaxZal, txtOptZal, txtMustStock})

        NovContainer(pnlDesen)
        DefContainer()

        DodajHandleri()
        ' The form starts with no changes marked.
        Cepnat = False
    End Sub
    ''' <summary>
    ''' Marks edits that have not been saved. Only the _Izlez callbacks set it to True.
    ''' CistoPredlozi, IzvrsiPonistuvanje and the success path of IzvrsiObrabotka set it to False.
    ''' </summary>
    Dim Cepnat As Boolean
    ''' <summary>
    ''' Snapshot of the current row's values, taken when the grid enters a row and compared by the
    ''' _Izlez callbacks.
    ''' </summary>
    Private bBeseSifArt As String
    Private bBeseSifVel As String
    Private bBeseSifBoja As String
    Private bBeseDozv As String
    Private bBeseMinZ As Decimal
    Private bBeseMaxZ As Decimal
    Private bBeseOptZ As Decimal
    Private bBeseMstZ As Decimal
    ''' <summary>
    ''' Runs on each row entry, so the snapshot always belongs to the row being edited. The
    ''' quantities are stored as decimals from Konv.TxtVoDec, so the callbacks compare converted
    ''' numbers rather than raw text.
    ''' </summary>
    Private Sub lstOptZalOE_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstOptZalOE.VoNovaRedica

        bBeseSifArt = txtSifArt.Text.Trim
        bBeseSifVel = txtSifVel.Text.Trim
        bBeseSifBoja = txtSifBoja.Text.Trim
        bBeseDozv = txtDozvoleno.Text.Trim
        bBeseMinZ = Konv.TxtVoDec(txtMinZal.Text)
        bBeseMaxZ = Konv.TxtVoDec(txtMaxZal.Text)
        bBeseOptZ = Konv.TxtVoDec(txtOptZal.Text)
        bBeseMstZ = Konv.TxtVoDec(txtMustStock.Text)

    End Sub

    Protected Overrides Sub DrugoLoad()
        ' A non-empty restriction fixes the unit and locks the field; otherwise the user's own
        ' unit is only a default that can be changed.
        If Zemi.OgraniciSamoNaOrgedVns <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedVns
            txtOrgEd.ReadOnly = True
        Else
            txtOrgEd.Text = Zemi.MojaOrgEd
        End If

        ' The form's width follows the grid's width plus 60, and the filter group is aligned with
        ' the grid's left edge.
        Width = lstOptZalOE.Width + 60
        grboxOsn.Left = lstOptZalOE.Left
        TekstPoraki.Visible = False
        cmdPrik2.Size = New Size(100, 40)
        cmdPrik2.Text = modPrv.resTek.GetStrRob("p-prik")
        cmdPrik2.BackColor = Color.FromArgb(189, 189, 214)
        cmdPrik2.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        cmdPrik2.TextAlign = ContentAlignment.MiddleCenter
        ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 600
    End Function
    ''' <summary>
    ''' Handler for the filter fields and the show button: it tells MozePreviewNavig that the grid
    ''' is not active.
    ''' </summary>
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    ''' <summary>
    ''' Handler for the grid's column editors: it marks the grid as active.
    ''' </summary>
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Navigation of the base form is allowed only while focus is outside the grid editors.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven = True Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Connects the Enter events of the filter controls to Pole_Enter and those of the grid editors
    ''' to Pole_Enter1, which keeps bGridAktiven in step with focus.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtOrgEd.Enter, AddressOf Pole_Enter
        AddHandler txtImeArtDel.Enter, AddressOf Pole_Enter
        AddHandler txtSifArtDel.Enter, AddressOf Pole_Enter
        AddHandler cmdPrik2.Enter, AddressOf Pole_Enter
        AddHandler txtSifArtTocen.Enter, AddressOf Pole_Enter
        AddHandler txtSifPodgr.Enter, AddressOf Pole_Enter
        AddHandler txtKomint.Enter, AddressOf Pole_Enter
        AddHandler txtSifArt.Enter, AddressOf Pole_Enter1
        AddHandler txtDozvoleno.Enter, AddressOf Pole_Enter1
        AddHandler txtMinZal.Enter, AddressOf Pole_Enter1
        AddHandler txtMaxZal.Enter, AddressOf Pole_Enter1
        AddHandler txtOptZal.Enter, AddressOf Pole_Enter1
        AddHandler txtSifBoja.Enter, AddressOf Pole_Enter1
        AddHandler txtSifVel.Enter, AddressOf Pole_Enter1
    End Sub

    ''' <summary>
    ''' Loads the rows, then puts the caret in the article editor of the grid.
    ''' </summary>
    Private Sub cmdPrik2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrik2.Click
        CistoPredlozi()
        txtSifArt.Focus()
    End Sub
    ''' <summary>
    ''' Loads the grid for the unit and filters. The checks run in this order: marked edits block
    ''' the load with a message, at least one filter must be filled, and an empty unit ends the load
    ''' without a message. Only after these checks is the grid cleared.
    ''' </summary>
    Private Sub CistoPredlozi()
        If Cepnat = True Then
            MsgBox("Prvo potvrdi ili otkazi tekovna lista")
            Exit Sub
        End If

        If txtImeArtDel.Text.Trim = "" _
            AndAlso txtSifArtDel.Text.Trim = "" _
            AndAlso txtSifArtTocen.Text.Trim = "" _
            AndAlso txtSifPodgr.Text.Trim = "" _
            AndAlso txtKomint.Text.Trim = "" _
         Then
            MsgBox("Mora da se odbere kriterium:podgrupa, dobavuvac,  del od ime ili sifra")
            Exit Sub
        End If
        If txtOrgEd.Text.Trim = "" Then Exit Sub
        lstOptZalOE.PocniCrtanje()
        lstOptZalOE.BrisiLista()

        Dim reader As SqlDataReader = Nothing
        Dim cmd As New SqlCommand

        Dim Redz As Integer
        Dim pVr() As String
        Try
            With cmd
                .Connection = cn
                ' The timeout is 20 × 60 = 1200 seconds, so a large result can run for up to
                ' twenty minutes before the command fails.
                .CommandTimeout = 20 * 60
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniMMOZalPoOrgEd"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe", Konv.ObjVoInt(txtOrgEd.Text)))
                ' A filter is sent as a parameter only when its trimmed text is not empty; blank
                ' filters are not sent at all.
                If txtImeArtDel.Text.Trim <> "" Then .Parameters.Add(New SqlParameter("@ImeArtDel", txtImeArtDel.Text.Trim))
                If txtSifArtDel.Text.Trim <> "" Then .Parameters.Add(New SqlParameter("@SifArtDel", txtSifArtDel.Text.Trim))
                If txtSifArtTocen.Text.Trim <> "" Then .Parameters.Add(New SqlParameter("@SifArtTocen", txtSifArtTocen.Text.Trim))
                If txtSifPodgr.Text.Trim <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Podg", txtSifPodgr.Text.Trim))
                If txtKomint.Text.Trim <> "" Then .Parameters.Add(New SqlParameter("@Kto", txtKomint.Text.Trim))

                reader = .ExecuteReader()
            End With

            With reader
                While .Read
                    Redz = Redz + 1
                    ' Vr(10) has eleven slots, 0 to 10, one per grid column in DodajKolona order,
                    ' e.g. slot 7 is "min" and slot 10 is "mst".
                    Dim Vr(10) As String
                    Vr(0) = reader("Sifra_art").ToString.Trim
                    Vr(1) = reader("ImeArt").ToString.Trim
                    Vr(2) = reader("Sifra_Boja").ToString.Trim
                    Vr(3) = reader("ImeBoja").ToString.Trim
                    Vr(4) = reader("Sifra_Velic").ToString.Trim
                    Vr(5) = reader("ImeVelic").ToString.Trim
                    Vr(6) = reader("Dozvoleno").ToString.Trim
                    Vr(7) = reader("MinZal").ToString.Trim
                    Vr(8) = reader("MaxZal").ToString.Trim
                    Vr(9) = reader("OptZal").ToString.Trim
                    Vr(10) = Konv.ObjVoStr(reader("MustStock"))

                    pVr = Vr
                    lstOptZalOE.DodajRedica(pVr)
                End While
                .Close()
            End With
        Catch ex As System.Exception
            If reader IsNot Nothing AndAlso Not reader.IsClosed Then reader.Close()
            MsgBox(ex.Message)
        End Try
        ' A blank row is appended after the loaded rows and the grid is redrawn without taking
        ' focus. Cepnat is cleared even when the load failed.
        lstOptZalOE.DodajRedica()
        lstOptZalOE.ZavrsiCrtanjeBezFokus()
        lstOptZalOE.PocniBezFokus()
        Cepnat = False

    End Sub


    ''' <summary>
    ''' Saves the grid row by row, each row in its own transaction: the old record is deleted and a
    ''' new one is inserted if the row still holds limits. A failure rolls back only the current row
    ''' and stops; for example, an error on row 4 leaves rows 1 to 3 committed. The processing
    ''' button is disabled during the run and is enabled again on every exit after that point.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        If txtOrgEd.Text.Trim = "" Then Exit Sub
        cmdObrabotka.Enabled = False


        Dim cmd As SqlCommand
        Dim Trans As SqlTransaction
        Dim bBroj As Integer

        bBroj = lstOptZalOE.BrojNaRedici
        cmd = New SqlCommand
        Dim i As Integer
        Dim vDozv As String
        Dim vMinZ As Decimal
        Dim vMaxZ As Decimal
        Dim vOptZ As Decimal
        Dim vMstZ As Decimal
        Dim sInd As String
        Dim VrBoja As String
        Dim VrVel As String

        ' Grid rows are read with 1-based indexes, from 1 to BrojNaRedici.
        For i = 1 To bBroj
            sInd = Konv.ObjVoStr(lstOptZalOE.Pole("art", i))
            vMinZ = Konv.ObjVoDec(lstOptZalOE.Pole("min", i))
            vMaxZ = Konv.ObjVoDec(lstOptZalOE.Pole("max", i))
            vOptZ = Konv.ObjVoDec(lstOptZalOE.Pole("opt", i))
            vDozv = Konv.ObjVoStr(lstOptZalOE.Pole("dozv", i).Trim)
            vMstZ = Konv.ObjVoDec(lstOptZalOE.Pole("mst", i))
            If TekParam.DaliPelveLin = "D" Then
                VrBoja = lstOptZalOE.Pole("boja", i)
                VrVel = lstOptZalOE.Pole("vel", i)
            End If

            ' Rows without an article code, such as the trailing blank row, are skipped and touch
            ' no data.
            If sInd <> "" Then
                Try
                    ' The single cmd object is reused for every row; its Transaction is set again
                    ' inside each row's transaction before the delete.
                    Trans = cn.BeginTransaction

                    Try
                        With cmd
                            .Transaction = Trans
                            .Connection = cn
                            .CommandType = CommandType.StoredProcedure
                            .CommandText = "sp_BrisiMMOZalZaOrgEd"
                            .Parameters.Clear()
                            .Parameters.Add(New SqlParameter("@Sifra_Oe", Konv.ObjVoInt(txtOrgEd.Text)))
                            .Parameters.Add(New SqlParameter("@Sifra_Art", sInd))
                            If TekParam.DaliPelveLin = "D" Then
                                ' Empty colour or size codes go to the procedure as DBNull.
                                ' These parameters are added only when DaliPelveLin is "D", the
                                ' same condition under which VrBoja and VrVel are read.
                                .Parameters.Add(New SqlParameter("@Sifra_Boja", IIf(VrBoja = "", DBNull.Value, VrBoja)))
                                .Parameters.Add(New SqlParameter("@Sifra_Velic", IIf(VrVel = "", DBNull.Value, VrVel)))
                            End If
                            .ExecuteNonQuery()
                        End With
                    Catch exx As Exception
                        Try
                            Trans.Rollback()
                        Catch

                        End Try
                        MsgBox(exx.Message)
                        cmdObrabotka.Enabled = True
                        Exit Sub
                    End Try

                    ' Worked case: with dozv "D" and min, max and opt all 0, the row is only
                    ' deleted, even when mst is 5. With dozv "N", or with any of min, max or opt
                    ' above zero, it is re-inserted.
                    If vDozv = "N" _
                    OrElse vMinZ > 0 OrElse vMaxZ > 0 OrElse vOptZ > 0 Then
                        Try
                            With cmd
                                ' The command keeps the connection, transaction and
                                ' stored-procedure type set for the delete; only the text and
                                ' parameters change.
                                .CommandText = "sp_ZacuvajMMOZalZaOrgEd"
                                .Parameters.Clear()
                                .Parameters.Add(New SqlParameter("@Sifra_Oe", Konv.ObjVoInt(txtOrgEd.Text)))
                                .Parameters.Add(New SqlParameter("@Sifra_Art", sInd))
                                ' Empty flags and quantities that are zero or negative are sent as
                                ' DBNull; for example, a min of -3 is stored as NULL rather than
                                ' -3.
                                .Parameters.Add(New SqlParameter("@Dozvoleno", IIf(vDozv = "", DBNull.Value, vDozv)))
                                .Parameters.Add(New SqlParameter("@MinZal", IIf(vMinZ <= 0, DBNull.Value, vMinZ)))
                                .Parameters.Add(New SqlParameter("@MaxZal", IIf(vMaxZ <= 0, DBNull.Value, vMaxZ)))
                                .Parameters.Add(New SqlParameter("@OptZal", IIf(vOptZ <= 0, DBNull.Value, vOptZ)))
                                .Parameters.Add(New SqlParameter("@MustStock", IIf(vMstZ <= 0, DBNull.Value, vMstZ)))
                                If TekParam.DaliPelveLin = "D" Then
                                    .Parameters.Add(New SqlParameter("@Sifra_Boja", IIf(VrBoja = "", DBNull.Value, VrBoja)))
                                    .Parameters.Add(New SqlParameter("@Sifra_Velic", IIf(VrVel = "", DBNull.Value, VrVel)))
                                End If
                                .ExecuteNonQuery()
                            End With

                        Catch exx As Exception
                            Try
                                Trans.Rollback()
                            Catch

                            End Try
                            MsgBox(exx.Message)
                            cmdObrabotka.Enabled = True
                            Exit Sub
                        End Try
                    End If
                    ' The commit runs only after the delete, and the insert when it applies, both
                    ' succeed, so one row's delete and insert commit together or not at all.
                    Trans.Commit()
                Catch ex As Exception
                    Try
                        Trans.Rollback()
                    Catch exx As Exception
                    End Try
                    MsgBox(ex.Message)
                    cmdObrabotka.Enabled = True
                    Exit Sub
                End Try
            End If
        Next

        cmdObrabotka.Enabled = True
        ' After a full save, the grid and filters are reset while the unit is kept.
        BlanPolinja()
        Cepnat = False
        ActiveControl = txtOrgEd
    End Sub
    ''' <summary>
    ''' Deletes the stored limits of every listed article, with colour and size when DaliPelveLin is
    ''' "D", using the same procedure as the save. There is no transaction or error handler here, so
    ''' each delete stands alone.
    ''' </summary>
    Protected Overrides Sub IzvrsiBrisenje()
        If txtOrgEd.Text = "" Then Exit Sub

        Dim bBroj As Integer
        bBroj = lstOptZalOE.BrojNaRedici
        Dim cmd As New SqlCommand

        Dim i As Integer
        Dim sInd As String
        Dim VrBoja, VrVel As String
        For i = 1 To bBroj
            sInd = Konv.ObjVoStr(lstOptZalOE.Pole("art", i))
            If TekParam.DaliPelveLin = "D" Then
                VrBoja = lstOptZalOE.Pole("boja", i)
                VrVel = lstOptZalOE.Pole("vel", i)
            End If
            If sInd <> "" Then
                With cmd
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_BrisiMMOZalZaOrgEd"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_Oe", Konv.ObjVoInt(txtOrgEd.Text)))
                    .Parameters.Add(New SqlParameter("@Sifra_Art", sInd))
                    If TekParam.DaliPelveLin = "D" Then
                        .Parameters.Add(New SqlParameter("@Sifra_Boja", IIf(VrBoja = "", DBNull.Value, VrBoja)))
                        .Parameters.Add(New SqlParameter("@Sifra_Velic", IIf(VrVel = "", DBNull.Value, VrVel)))
                    End If
                    .ExecuteNonQuery()
                End With
            End If
        Next
        BlanPolinja()
    End Sub
    ''' <summary>
    ''' Cancel throws away the grid contents and the marked edits.
    ''' </summary>
    Protected Overrides Sub IzvrsiPonistuvanje()
        BlanPolinja()
        Cepnat = False
    End Sub
    ''' <summary>
    ''' Resets the grid and the filter fields but leaves txtOrgEd, so the next load uses the same
    ''' unit.
    ''' </summary>
    Private Sub BlanPolinja()
        ListaOdnovo()
        txtImeArtDel.Text = ""
        txtSifArtDel.Text = ""
        txtSifPodgr.Text = ""
        txtKomint.Text = ""
        txtSifArtTocen.Text = ""
        lblImeArtTocen.Text = ""

        ActiveControl = txtOrgEd
    End Sub
    ''' <summary>
    ''' The same redraw sequence that ends CistoPredlozi, run on an emptied list: the result is a
    ''' single blank row and no focus change.
    ''' </summary>
    Private Sub ListaOdnovo()
        lstOptZalOE.PocniCrtanje()
        lstOptZalOE.BrisiLista()
        lstOptZalOE.DodajRedica()
        lstOptZalOE.ZavrsiCrtanjeBezFokus()
        lstOptZalOE.PocniBezFokus()
    End Sub

    ''' <summary>
    ''' After confirmation, focus returns to the unit field.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' Leaving a filter field that has a value loads at once; leaving it blank does nothing. The
    ''' subgroup handler below is the only one of these that does not move focus into the grid
    ''' afterwards.
    ''' </summary>
    Private Sub txtImeArtDel_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImeArtDel.Validated
        If txtImeArtDel.Text.Trim = "" Then Exit Sub
        CistoPredlozi()
        txtSifArt.Focus()
    End Sub

    Private Sub txtSifPodgr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifPodgr.Validated
        If txtSifPodgr.Text.Trim = "" Then Exit Sub
        CistoPredlozi()
    End Sub

    Private Sub txtKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKomint.Validated
        If txtKomint.Text.Trim = "" Then Exit Sub
        CistoPredlozi()
        txtSifArt.Focus()
    End Sub

    Private Sub txtSifArtTocen_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifArtTocen.Validated
        If txtSifArtTocen.Text.Trim = "" Then Exit Sub
        CistoPredlozi()
        txtSifArt.Focus()
    End Sub


    ''' <summary>
    ''' Each _Izlez callback only marks Cepnat when the value differs from the row snapshot and
    ''' always returns True, so leaving a cell is never refused. Worked case: the snapshot is "A1"
    ''' and the user types "A2", so Cepnat becomes True and stays True even if "A1" is typed back
    ''' later.
    ''' </summary>
    Private Function txtSifArt_Izlez() As Boolean
        If txtSifArt.Text.Trim <> bBeseSifArt Then Cepnat = True
        Return True
    End Function

    Private Function txtSifBoja_Izlez() As Boolean
        If txtSifBoja.Text.Trim <> bBeseSifBoja Then Cepnat = True
        Return True
    End Function
    Private Function txtSifVel_Izlez() As Boolean
        If txtSifVel.Text.Trim <> bBeseSifVel Then Cepnat = True
        Return True
    End Function

    Private Function txtDozv_Izlez() As Boolean
        If txtDozvoleno.Text.Trim <> bBeseDozv Then Cepnat = True
        Return True
    End Function
    ''' <summary>
    ''' The comparison is numeric: the snapshot was taken with the same Konv.TxtVoDec conversion.
    ''' </summary>
    Private Function txtMinZal_Izlez() As Boolean
        If Konv.TxtVoDec(txtMinZal.Text) <> bBeseMinZ Then Cepnat = True
        Return True
    End Function

    Private Function txtMaxZal_Izlez() As Boolean
        If Konv.TxtVoDec(txtMaxZal.Text) <> bBeseMaxZ Then Cepnat = True
        Return True
    End Function
    Private Function txtOptZal_Izlez() As Boolean
        If Konv.TxtVoDec(txtOptZal.Text) <> bBeseOptZ Then Cepnat = True
        Return True
    End Function
    ''' <summary>
    ''' The must-stock column is compared the same way, against bBeseMstZ.
    ''' </summary>
    Private Function txtMstZal_Izlez() As Boolean
        If Konv.TxtVoDec(txtMustStock.Text) <> bBeseMstZ Then Cepnat = True
        Return True
    End Function
End Class
