' Lists, for one organisational unit or a group of units on a single date, each distributor's
' issued, returned, invoiced and cash-sold amounts, then posts a financial document of type "50"
' for each grid row that has a distributor code and passes the date check. The Show button fills
' the grid through NapolniGrid. The processing action, IzvrsiObrabotka, fetches the shared voucher
' data once through NajdiPodZaVnes. It then walks the rows: for each it gets the next number,
' resolves the party code, checks the date with ProveriDatumDok and saves through ZacuvajFindok
' inside that row's own transaction. Every database call goes through the shared connection cn,
' the two unit fields are kept mutually exclusive by their Validated handlers, and OdPocetok
' clears the form after each run.
Partial Public Class ObrDistributeriZC

    ''' <summary>
    ''' Document type code used for the next-number lookup, the date check, the voucher lookup and
    ''' the saved document itself.
    ''' </summary>
    Private TipDokFakt As String = "50"
    Private Rok As Integer = 10
    Private bBeseCena As Decimal

    Public Sub New(ByVal AktMoznost As String)
        ' The base constructor gets an empty first argument and AktMoznost before
        ' InitializeComponent creates the designer controls that NacrtajEkran lays out.
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeObrabotka() As String
        ImeObrabotka = ""
    End Function

    ''' <summary>
    ''' No additional options are offered on this form.
    ''' </summary>
    Protected Overrides Function ImaDodOpc() As Boolean
        ImaDodOpc = False
    End Function

    ''' <summary>
    ''' Lays out the header group first and the grid second, so the grid can be placed from the
    ''' header's date label.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim FontLst As Font

        Dim FontLstNum As Font = New Font(TekProm.fontTekNum, 10)
        FontLst = New Font(TekProm.fontTek, 10)

        GreskaProv.ContainerControl = Me

        Me.OpstiPodatociForma("meni-findok", 380, TekProm.fontTekNum, 9, 600)
        Me.SetirajParamForma(TekProm.TipoviMaski.Gusta)

        Me.NovContainer(Me.pnlLev)
        Me.NovGroup(grboxOsn)
        Me.DodPoleOpis("m-patnik", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        Me.DodPoleOpis("g-patnici", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        Me.DodPole("datum", 8, lblDatum, txtDatum)
        Me.DodPoleDesnoBezLbl(8, cmdPrik, lblPom, 20)
        Me.DodPoleDesnoTxt(2, 8, lblPom, cmdPregl)
        Me.DodPoleDesnoTxt(3, 10, lblPom, chStavki)
        Me.ZavrsiGroup(820)

        ' The grid's top is measured from the date label so it sits under the header group. The
        ' column keys given next are the names that IzvrsiObrabotka reads back through Pole.
        Me.lstStavki = New WTrgP.NasLstEd("m-stavzazatv", 15, lblDatum.Top + 70, 820, 250, Nothing, True, FontLstNum, FontLst)
        With Me.lstStavki
            .MozeBrisenjeRed = True
            .PocniCrtanje()
            .DodajKolona("sifradist", resTek.GetString("m-sifdist"), Me.txtSifraPat, 80, True, Nothing)
            .DodajKolona("imedist", resTek.GetString("m-ime"), Me.txtImePat, 180, True, Nothing)
            .DodajKolona("zadolzenie", resTek.GetString("m-zadolzenie"), Me.txtZadolzenie, 120, True, Nothing)
            .DodajKolona("vratenomag", resTek.GetString("m-vratvomag"), Me.txtVratenoVoMag, 120, True, Nothing)
            .DodajKolona("prodfra", resTek.GetString("m-prodfakt"), Me.txtProdFra, 120, True, Nothing)
            .DodajKolona("prodgot", resTek.GetString("m-prodgotovo"), Me.txtProdGotovo, 120, True, Nothing)
            ' A zero-width hidden seventh column. NapolniGrid supplies an empty string for it, so
            ' each row array it builds has exactly seven values in this column order.
            .DodajKolona("zz", "", Me.txtZZ, 0, False, Nothing)

            .DodajRedica()
            .ZavrsiCrtanje()
            .Pocni()
        End With
        Controls.AddRange(New System.Windows.Forms.Control() {lstStavki, txtSifraPat, txtImePat, txtZadolzenie, txtVratenoVoMag, txtProdFra, txtProdGotovo})
        Me.NovContainer(pnlDesen)
        Me.DefContainer()
    End Sub

    ''' <summary>
    ''' Calls PostaviBoja with index 0 whatever OdRed is, and returns True in every case.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Dim IInd As Integer = 0
        lstStavki.PostaviBoja(IInd)
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = Me.txtOrgEd
        Me.Width = 1050
        ' This overrides the True set in NacrtajEkran, so rows cannot be deleted once the form has
        ' loaded.
        Me.lstStavki.MozeBrisenjeRed = False

        ' All four amount editors get identical PostaviFormat settings.
        Me.txtZadolzenie.PostaviFormat(2, 2, 999999)
        Me.txtVratenoVoMag.PostaviFormat(2, 2, 999999)
        Me.txtProdFra.PostaviFormat(2, 2, 999999)
        Me.txtProdGotovo.PostaviFormat(2, 2, 999999)

        With Me.TekstPoraki
            .Font = New Font(TekProm.fontTek, 10)
            .Height = .Height - 60
            .Width = 500
            .Left = .Left + 5
        End With
        With Me.cmdPrik
            .Left = .Left + 100
            .Text = resTek.GetString("m-prikazi")
            .BringToFront()
        End With
        With Me.cmdPregl
            .Left = .Left + 200
            .Text = resTek.GetString("m-pregled")
            .BringToFront()
        End With
        With Me.chStavki
            ' Uses cmdPregl's position after it was shifted in the block above, so the checkbox
            ' lands 10 pixels to its right only if these blocks run in this order.
            .Left = cmdPregl.Left + cmdPregl.Width + 10
            .Text = resTek.GetStrRob("p-stavki")
        End With
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 580
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        ' The button is re-enabled only in the missing-unit branch below or by pressing Show, so a
        ' finished run cannot be repeated on the cleared grid.
        Me.cmdObrabotka.Enabled = False
        Me.TekstPoraki.BackColor = Color.White
        Dim SifNal As Integer
        Dim DatNal As Date
        Dim Kto As String
        Dim BrNal, BrDok As Integer
        Dim BrGreska As String
        Dim brojRedVoSql, brojRedNevnesen As Integer
        Dim DatDok As Date
        Dim MaticeBaza As New BazaOrgEd
        Dim Sifra_OrgEd As String
        Dim PatnikSifra As String
        Dim DevBeseCena As Decimal
        Dim MojaTrans As SqlClient.SqlTransaction
        Dim PrIznos As String = ""
        Dim AnId As Integer
        Dim Ja As Integer

        ' brojRedVoSql counts committed documents, and brojRedNevnesen counts rows whose date
        ' check did not return "0".
        brojRedVoSql = 0
        brojRedNevnesen = 0

        ' With neither a unit nor a group entered, nothing is posted and the button is enabled
        ' again; OdPocetok still runs afterwards.
        If txtOrgEd.Text = "" And txtGOrgEd.Text = "" Then
            Me.TekstPoraki.Text = "Vnesi Org.ed."
            cmdObrabotka.Enabled = True
        Else
            Me.TekstPoraki.Text = ""
            ' Runs once before the loop, so every distributor's document gets the same voucher
            ' code, number, date and account. If the lookup throws, a message is shown and the
            ' run stops without posting.
            Try
                Me.NajdiPodZaVnes(SifNal, BrNal, DatNal, Kto)
            Catch exep As Exception
                Return
            End Try
            ' The date is read once and stored on every document. ProveriDatumDok receives the
            ' same picker value.
            DatDok = txtDatum.Value
            ' Grid rows are addressed from 1 to BrojNaRedici. A row whose distributor code trims
            ' to empty, such as a blank trailing row, is skipped.
            For Ja = 1 To lstStavki.BrojNaRedici
                Sifra_OrgEd = lstStavki.Pole("sifradist", Ja).Trim()
                If Sifra_OrgEd <> "" Then
                    Try
                        ' The next number is read before the transaction opens and before the date
                        ' check. A non-zero lookup yields "1"; a failed one skips the row.
                        BrDok = Konv.ObjVoInt(Me.NajdiSledBrDok(Sifra_OrgEd, TipDokFakt))
                        ' The unit's record supplies its customer code as the party. When that
                        ' code is empty, "000001" is used instead.
                        MaticeBaza.Podigni(Sifra_OrgEd, PodigniOpcii.Site, New Greski)
                        PatnikSifra = MaticeBaza.Sifra_Kup
                        If PatnikSifra = "" Then
                            PatnikSifra = "000001"
                        End If
                        BrGreska = Me.ProveriDatumDok(Sifra_OrgEd, TipDokFakt, txtDatum.Value)
                        ' Any result other than "0" adds to brojRedNevnesen without opening a
                        ' transaction or posting.
                        If BrGreska = "0" Then
                            MojaTrans = cn.BeginTransaction
                            ' Only issued and returned are posted. Invoiced and cash-sold are
                            ' shown but never summed. Example: issued 1200.00 and returned 150.00
                            ' post 1050.00.
                            DevBeseCena = Konv.ObjVoDec(lstStavki.Pole("zadolzenie", Ja)) - Konv.ObjVoDec(lstStavki.Pole("vratenomag", Ja))
                            ' ZacuvajFindok catches its own errors and returns False, so the
                            ' rollback for a failed save happens here rather than in the catch
                            ' below.
                            If Me.ZacuvajFindok(Sifra_OrgEd, DevBeseCena, MojaTrans, BrDok, _
                                PatnikSifra, SifNal, BrNal, DatNal, Kto, DatDok, AnId) Then
                                MojaTrans.Commit()
                                ' Counts only committed posts.
                                brojRedVoSql = brojRedVoSql + 1
                            Else
                                MojaTrans.Rollback()
                            End If
                        Else
                            brojRedNevnesen = brojRedNevnesen + 1
                        End If
                    Catch excepVo As Exception
                        Try
                            MojaTrans.Rollback()
                        Catch excepVo1 As Exception

                        End Try
                        MessageBox.Show(excepVo.Message)
                    End Try
                End If
            Next Ja
        End If
        If brojRedVoSql > 0 Then
            ' Appended to the message area text; the count of rows not entered is appended after it.
            Me.TekstPoraki.Text = TekstPoraki.Text & "Vneseni " & brojRedVoSql.ToString() & " dokumenti" & Environment.NewLine
        End If
        If brojRedNevnesen > 0 Then
            ' Example: 3 documents committed and 2 rows skipped give two lines, with the second
            ' one on a red background.
            Me.TekstPoraki.BackColor = Color.Red
            Me.TekstPoraki.Text = TekstPoraki.Text & "Ve}e vneseni " & brojRedNevnesen.ToString() & " dokumenti"
        End If
        ' Runs after every attempt, including the missing-unit branch, so the grid and both unit
        ' fields always start empty for the next run.
        Me.OdPocetok()
        Me.ActiveControl = Me.txtOrgEd
    End Sub

    ''' <summary>
    ''' Reads the voucher code, voucher number, voucher date and account for document type
    ''' TipDokFakt from four output parameters of the procedure, each converted through Konv. On
    ''' failure it shows the message and rethrows, which makes IzvrsiObrabotka return before any row
    ''' is processed.
    ''' </summary>
    Private Sub NajdiPodZaVnes(ByRef SifNal As Integer, ByRef BrNal As Integer, ByRef DatNal As Date, ByRef Kto As String)
        Dim cmd As New SqlClient.SqlCommand
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajPodZaTipDok"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", TipDokFakt))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", SqlDbType.Int))
                .Parameters("@Sifra_Nal").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal", SqlDbType.Int))
                .Parameters("@Broj_Nal").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal", SqlDbType.SmallDateTime))
                .Parameters("@Datum_Nal").Direction = ParameterDirection.Output
                ' A variable-length output parameter needs an explicit size; here the account text
                ' can be up to 10 characters.
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", SqlDbType.VarChar, 10))
                .Parameters("@Kto").Direction = ParameterDirection.Output
                .Parameters("@Kto").Value = ""
                .ExecuteNonQuery()
                SifNal = Konv.ObjVoInt(.Parameters("@Sifra_Nal").Value)
                BrNal = Konv.ObjVoInt(.Parameters("@Broj_Nal").Value)
                DatNal = Konv.ObjVoDate(.Parameters("@Datum_Nal").Value)
                Kto = Konv.ObjVoStr(.Parameters("@Kto").Value)
            End With
        Catch exep As Exception
            MessageBox.Show(exep.Message)
            Throw
        End Try
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ' After confirmation, focus moves to the close button.
        Me.ActiveControl = Me.cmdKraj
    End Sub

    ''' <summary>
    ''' Returns the highest stored number plus one as text. A non-zero return value from the
    ''' procedure gives "1"; an exception is passed on to the caller.
    ''' </summary>
    Private Function NajdiSledBrDok(ByVal Sifra_oe As String, ByVal Sifra_Dok As String) As String
        Dim cmd As New SqlClient.SqlCommand
        Dim GreskaLeg As Integer
        Try
            With cmd
                .CommandText = "sp_PodigniMaxBrDok"
                .CommandType = CommandType.StoredProcedure
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", Sifra_oe))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_dok", Sifra_Dok))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", SqlDbType.Int))
                .Parameters("@Broj_Dok").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                ' The procedure's return code, not an output column, decides between the stored
                ' maximum and the fallback.
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                GreskaLeg = Convert.ToInt32(.Parameters("@Greska").Value)
                If GreskaLeg = 0 Then
                    ' Example: a stored maximum of 41 returns "42", which the caller converts back
                    ' to an integer.
                    NajdiSledBrDok = Konv.ObjVoStr(Konv.ObjVoInt(.Parameters("@Broj_Dok").Value) + 1)
                Else
                    NajdiSledBrDok = "1"
                End If
            End With
        Catch excepVo As Exception
            NajdiSledBrDok = "1"
            Throw
        End Try
    End Function

    Private Function ZacuvajFindok(ByVal Sifra_OE As String, ByVal Iznos As Decimal, ByVal MojaTrans As SqlClient.SqlTransaction, ByVal BrDok As Integer, _
            ByVal SifKup As String, ByVal SifNal As Integer, ByVal BrNal As Integer, ByVal DatNal As Date, ByVal Kto As String, ByVal DatDok As Date, ByRef AnID As Integer) As Boolean
        Dim cmd As New SqlClient.SqlCommand
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_zacuvajAnFindok"
                ' ADO.NET rejects a command on a connection with a pending local transaction
                ' unless the command is enlisted in it, so this line is required for the save to
                ' run.
                .Transaction = MojaTrans
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", Sifra_OE))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_dok", TipDokFakt))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", BrDok))
                ' The descriptive number is the text "za " followed by the date as shown in the
                ' picker, so every document from one run carries the same description.
                .Parameters.Add(New SqlClient.SqlParameter("@BrojDok", "za " & txtDatum.Text))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_nal", SifNal))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_nal", BrNal))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal", DatNal))
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Kto))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", 1))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", SifKup))
                .Parameters.Add(New SqlClient.SqlParameter("@Dolzi", Iznos))
                .Parameters.Add(New SqlClient.SqlParameter("@Pobaruva", Konv.ObjVoDec(0)))
                .Parameters.Add(New SqlClient.SqlParameter("@Plateno_Dolzi", Konv.ObjVoDec(0)))
                .Parameters.Add(New SqlClient.SqlParameter("@Plateno_Pobar", Konv.ObjVoDec(0)))
                .Parameters.Add(New SqlClient.SqlParameter("@Dev_Dolzi", Konv.ObjVoDec(0)))
                .Parameters.Add(New SqlClient.SqlParameter("@Dev_Pobaruva", Konv.ObjVoDec(0)))
                .Parameters.Add(New SqlClient.SqlParameter("@Dev_Plat_Dolzi", Konv.ObjVoDec(0)))
                .Parameters.Add(New SqlClient.SqlParameter("@Dev_Plat_Pobar", Konv.ObjVoDec(0)))
                .Parameters.Add(New SqlClient.SqlParameter("@Kurs", Konv.ObjVoDec(1)))
                .Parameters.Add(New SqlClient.SqlParameter("@KojaVal", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_pat", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok", DatDok))
                .Parameters.Add(New SqlClient.SqlParameter("@Rok", Rok))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oper", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OpIz", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Danok1", Konv.ObjVoDec(0)))
                .Parameters.Add(New SqlClient.SqlParameter("@Danok2", Konv.ObjVoDec(0)))
                .Parameters.Add(New SqlClient.SqlParameter("@Opis", ""))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Kalk", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Odnadvor", ""))
                .Parameters.Add(New SqlClient.SqlParameter("@TipDevKalk", ""))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nivo", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@SlobText", ""))
                .Parameters.Add(New SqlClient.SqlParameter("@Kto_Kontra", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_DokDK", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@NovAnid", SqlDbType.Int))
                .Parameters("@NovAnid").Direction = ParameterDirection.Output
                .Parameters("@NovAnid").Value = 0
                ' @Broj_Dok is switched to input-output after it was added with BrDok as its
                ' value; the value that comes back is not read here.
                .Parameters("@Broj_Dok").Direction = ParameterDirection.Input Or ParameterDirection.Output
                .ExecuteNonQuery()
                ' The new record id is passed back through the ByRef AnID argument.
                AnID = Konv.ObjVoInt(.Parameters("@NovAnid").Value.ToString)
            End With
        Catch excep As Exception
            TekstPoraki.Text = "Neuspesno " & Sifra_OE & vbCrLf
            TekstPoraki.BackColor = Color.Red
            TekstPoraki.ForeColor = Color.Black
            MessageBox.Show(excep.Message)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Clears both unit fields, the grid and every cell editor, then returns focus to the unit
    ''' field ready for a new selection.
    ''' </summary>
    Private Sub OdPocetok()
        txtOrgEd.Text = ""
        txtGOrgEd.Text = ""
        lstStavki.BrisiLista()
        txtSifraPat.Text = ""
        txtImePat.Text = ""
        txtZadolzenie.Text = ""
        txtVratenoVoMag.Text = ""
        txtProdFra.Text = ""
        txtProdGotovo.Text = ""
        ActiveControl = txtOrgEd
    End Sub

    Private Sub cmdPrik_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrik.Click
        ' This is the only place outside the missing-unit branch of IzvrsiObrabotka that
        ' re-enables processing.
        Me.cmdObrabotka.Enabled = True
        If txtOrgEd.Text = "" And txtGOrgEd.Text = "" Then
            TekstPoraki.Text = "Vnesete org. ed. ili gr. org. ed."
        Else
            TekstPoraki.Text = ""
            Call Me.NapolniGrid()
        End If
    End Sub

    ''' <summary>
    ''' Opens the distributor report. A single unit is passed as its code. A group is passed as SQL
    ''' subquery text that selects the group's unit codes, with single quotes doubled so the group
    ''' code stays inside its string literal.
    ''' </summary>
    Private Sub cmdPregl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPregl.Click
        Dim Se As Boolean = True
        Dim SifraOEGdeIme As String
        If txtOrgEd.Text = "" And txtGOrgEd.Text = "" Then
            TekstPoraki.Text = "Vnesete org. ed. ili gr. org. ed."
        Else
            TekstPoraki.Text = ""
            If txtOrgEd.Text.Trim() <> "" Then
                SifraOEGdeIme = txtOrgEd.Text
            End If
            ' When both fields hold text, the group subquery replaces the unit code. The Validated
            ' handlers normally keep only one field filled.
            If txtGOrgEd.Text.Trim() <> "" Then
                SifraOEGdeIme = "(Select S.Sifra_Oe From SGrOrg S Inner Join Orged O on S.Sifra_oe=O.Sifra_Oe Where Sif_GrOrg='" & txtGOrgEd.Text.Replace("'", "''") & "')"
            End If
            Dim Komit As DaNe = DaNe.Ne
            ' A checked box asks the report for item detail, Da; otherwise Ne is passed.
            If Me.chStavki.Checked = Se Then
                Komit = DaNe.Da
            End If
            Call IzvMater.PodgIzvDist("E", Me.txtOrgEd.Text.Trim(), SifraOEGdeIme, txtDatum.Value, Komit)
        End If
    End Sub

    Private Function ProveriDatumDok(ByVal Sifra_OE As String, ByVal Sifra_Dok As String, ByVal Datum_Dok As Date) As String
        Dim cmd As New SqlClient.SqlCommand
        With cmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ProvDatumDok"
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Sifra_OE))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Sifra_Dok))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok", Datum_Dok))
            .Parameters.Add(New SqlClient.SqlParameter("@Postoi", SqlDbType.Char, 1))
            .Parameters("@Postoi").Direction = ParameterDirection.Output
            .ExecuteNonQuery()
            ProveriDatumDok = Konv.ObjVoStr(.Parameters("@Postoi").Value)
        End With
    End Function

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' Entering a unit clears the group field, so the grid and the report are driven by only
        ' one of the two.
        If txtOrgEd.Text.Trim() <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        ' The mirror rule: entering a group clears the single unit field.
        If txtGOrgEd.Text.Trim() <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

    Private Sub NapolniGrid()
        Dim cmd As New SqlClient.SqlCommand
        Dim SifNaz, OrgGdeIme As String
        OrgGdeIme = ""
        Me.lstStavki.PocniCrtanje()
        Me.lstStavki.BrisiLista()
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_IzvZaDistr_DorsaRel"
                .Parameters.Clear()

                ' The unit code is passed as entered, while a group is passed as subquery text in
                ' the same @Koi_Oe parameter, built the same way as in cmdPregl_Click.
                If txtOrgEd.Text.Trim() <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Koi_Oe", txtOrgEd.Text))
                End If
                If txtGOrgEd.Text.Trim() <> "" Then
                    OrgGdeIme = "(Select S.Sifra_Oe From SGrOrg S Inner Join Orged O on S.Sifra_oe=O.Sifra_Oe Where Sif_GrOrg='" & txtGOrgEd.Text.Replace("'", "''") & "')"
                    .Parameters.Add(New SqlClient.SqlParameter("@Koi_Oe", OrgGdeIme))
                End If

                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", txtDatum.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", txtDatum.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@KojIzv", "F"))

                Dim read As SqlClient.SqlDataReader
                read = .ExecuteReader()

                With read
                    Dim Ath() As String

                    Dim sumprimod As Decimal
                    While read.Read
                        ' Priem_OdMag fills the issued column read by IzvrsiObrabotka. Vrateno,
                        ' Prod_Fakt and ProdGotovo follow in column order. Each amount is written
                        ' as text with two decimals; for example, 1200.5 becomes "1200.50".
                        sumprimod = Konv.ObjVoDec(read.Item("Priem_OdMag"))
                        SifNaz = sumprimod.ToString("#0.00")
                        Ath = New String() {Konv.ObjVoStr(read.Item("Sifra_Oe")), Konv.ObjVoStr(read.Item("ImeOrg")), SifNaz, _
                            Konv.ObjVoDec(read.Item("Vrateno")).ToString("#0.00"), Konv.ObjVoDec(read.Item("Prod_Fakt")).ToString("#0.00"), Konv.ObjVoDec(read.Item("ProdGotovo")).ToString("#0.00"), ""}
                        lstStavki.DodajRedica(Ath)
                    End While
                    ' The reader is closed before the grid calls that follow, and while it stays
                    ' open the shared connection cannot run another command.
                    .Close()
                End With
                ' As in NacrtajEkran, a call without values follows the loaded rows. Drawing then
                ' finishes without taking focus, so focus stays on the Show button.
                lstStavki.DodajRedica()
                lstStavki.ZavrsiCrtanjeBezFokus()
                lstStavki.PocniBezFokus()

            End With
        Catch exep As Exception
            ' On failure the grid is left cleared and the error is shown; nothing is rethrown.
            MessageBox.Show(exep.Message)
        End Try

    End Sub
End Class
