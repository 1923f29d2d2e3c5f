''' <summary>
''' Lists cash-desk payment rows from the financial-document query and lets the user mark some of
''' them so that those rows can be deleted from KasStav. The filter group at the top collects an
''' organisational unit or unit group, a date range, a document type and an order code and number.
''' The cmdRaspr button runs SpremiPodatoci, which fills the MojList grid with every row marked "+".
''' The user toggles marks through the txtPlus key handler, and PrikSumi recomputes the total of the
''' marked rows whenever the grid moves to another row. IzvrsiObrabotka, entered through the base
''' form, first validates the order with Proverki and then deletes the marked AnID rows inside one
''' transaction. bGridAktiven records whether focus is in the grid or in the filter fields, and
''' MozePreviewNavig reads it.
''' </summary>
Public Class ObrIzvadiUplOdKasa
    ''' <summary>
    ''' Set to True when a load begins and back to False only after the grid has been filled without
    ''' an exception.
    ''' </summary>
    Private bZatvoreno As Boolean = False
    ''' <summary>
    ''' True while focus is in one of the grid editor boxes and False while it is in the filter
    ''' group. The Enter handlers attached in DodajHandleri keep it current.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' Handed to txtIznos.PostaviFormat in PostaviNumParam and then used as the format string
    ''' whenever an amount is turned into text for the grid or the total label.
    ''' </summary>
    Private bIznosFormat As String
    ''' <summary>
    ''' Copied from the document type record only when that record exists and its TipDok is "2".
    ''' </summary>
    Private Sifra_Za As String
    ''' <summary>
    ''' One marked grid row read back out of the list in IzvrsiObrabotka. Of its fields, only AnID
    ''' is used by the delete that follows.
    ''' </summary>
    Private Structure FinDokumenti
        Dim AnID As Integer
        Dim Sifra_OE As String
        Dim Sifra_Dok As String
        Dim Broj_Dok As String
        Dim Datum_Dok As Date
        Dim Konto As String
        Dim Iznos As Decimal
        Dim Sifra_Kup As String
    End Structure
#Region " Windows Form Designer generated code "
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub
    Protected Overrides Function ImeObrabotka() As String
        Return ("IZVADI UPLATI OD BLAGAJNA")
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function
    ''' <summary>
    ''' Builds the filter group first and then the grid panel. Grid column names are the keys later
    ''' passed to MojList.Pole, so renaming a column breaks PrikSumi and IzvrsiObrabotka. The Redica
    ''' array in SpremiPodatoci must list its values in this same column order.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", TocnaVisina(), TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)


        DodPoleOpis("m-oe", 3, lblSifOe, txtSifOE, lblImeOrg, 30)
        DodPoleOpis("p-gr_orged", 6, lblSifGOe, txtSifGOe, lblImeGOrg, 30)

        DodPole("m-datod", 8, lblDatumOd, txtDatumOd)
        DodPoleDesno("m-datdo", 8, lblDatumDo, txtDatumDo)

        DodPoleOpis("p-TD", 3, lblSifDok, txtSifDok, lblImeDok, 10)

        DodPoleOpis("m-SifNal", 6, lblSifNal, txtSifNal, lblImeNal, 10)
        DodPoleDesno("m-brnal", 6, lblBrNal, txtBrNal)


        DodPoleDesnoBezLbl(9, cmdRaspr, lblBrNal, 47)
        cmdRaspr.Text = resTek.GetStrRob("p-prik")

        ZavrsiGroup(624)

        NovBezGroup()
        Dim fontFokus As New Font(TekProm.fontTek, 10)
        Dim fontNeFokus As New Font(TekProm.fontTekNum, 10)
        Dim fontPaint As New Font(TekProm.fontTekNum, 10)
        Dim fontBoldPaint As New Font(TekProm.fontTekNum, 9)

        pnlStavki.Location = New System.Drawing.Point(5, 160)
        pnlStavki.Size = New System.Drawing.Size(830, 358)


        pnlDodPod.Location = New System.Drawing.Point(16, 303)
        pnlDodPod.Size = New System.Drawing.Size(760, 56)
        lblVkupno.Location = New System.Drawing.Point(500, 14)
        lblVkupno.Size = New System.Drawing.Size(95, 17)
        lblVkupno.Text = resTek.GetStrRob("m-vkupno")

        lblVkIznos.Location = New System.Drawing.Point(602, 14)
        lblVkIznos.Size = New System.Drawing.Size(120, 17)
        lblVkIznos.BorderStyle = BorderStyle.FixedSingle

        pnlDodPod.Controls.AddRange(New System.Windows.Forms.Control() {lblVkupno, lblVkIznos})

        txtOeDok.Font = fontNeFokus
        txtTipDok.Font = fontNeFokus
        txtBrDok.Font = fontNeFokus
        txtDatum.Font = fontNeFokus
        txtIznos.Font = fontNeFokus
        txtSifKup.Font = fontNeFokus
        txtSifNalDok.Font = fontNeFokus
        txtBrNalDok.Font = fontNeFokus
        PostaviNumParam()
        MojList = New NasLstEd("Mojlist", 2, 5, 720, 300, Nothing, True, fontPaint, fontFokus)
        MojList.TabIndex = 0
        MojList.MozeBrisenjeRed = True
        MojList.PocniCrtanje()
        MojList.SpecFontKoloni = True
        ' The "plus" cell marks a row as selected only when it holds exactly "+". Both PrikSumi
        ' and IzvrsiObrabotka test for that value.
        MojList.DodajKolona("plus", "", txtPlus, 20, False, Nothing)
        MojList.DodajKolona("oedok", resTek.GetStrRob("m-oe"), txtOeDok, 45, True, Nothing)
        MojList.DodajKolona("tipdok", resTek.GetStrRob("m-TipDok"), txtTipDok, 50, True, Nothing)
        MojList.DodajKolona("brdok", resTek.GetStrRob("m-brdok-glk"), txtBrDok, 65, True, Nothing)
        MojList.DodajKolona("sifnal", resTek.GetStrRob("m-tipnal-skr"), txtSifNalDok, 60, True, Nothing)
        MojList.DodajKolona("brnal", resTek.GetStrRob("m-brnal-skr"), txtBrNalDok, 65, True, Nothing)
        MojList.DodajKolona("datum", resTek.GetStrRob("datum"), txtDatum, 100, True, Nothing)
        MojList.DodajKolona("sifkup", resTek.GetStrRob("m-kupuvac"), txtSifKup, 65, True, Nothing)
        MojList.DodajKolona("imekup", resTek.GetStrRob("p-ime_kom"), txtImeKup, 150, True, Nothing)
        MojList.DodajKolona("iznos", resTek.GetStrRob("m-iznos"), txtIznos, 90, True, Nothing)
        ' The anid and konto columns are zero width, so they carry each row's key and account
        ' without showing them.
        MojList.DodajKolona("anid", "", txtAnID, 0, True, Nothing)
        MojList.DodajKolona("konto", "", txtKonto, 0, True, Nothing)
        ' Adds an empty row so the grid has an input line before any data is loaded.
        MojList.DodajRedica()
        MojList.ZavrsiCrtanje()
        ' On each move to a new row, the callback resets the row colour and returns True so the
        ' move is allowed.
        MojList.PostaviCallBackRutini(AddressOf OdiVoNovRed)

        pnlStavki.Controls.AddRange(New System.Windows.Forms.Control() {MojList, txtPlus, txtOeDok, txtTipDok, txtBrDok, txtSifNalDok, txtBrNalDok, txtDatum, txtDatum.DatumBox, txtSifKup, txtImeKup, txtIznos, txtAnID, txtKonto, pnlDodPod})
        Me.Controls.AddRange(New System.Windows.Forms.Control() {pnlStavki})


        ZavrsiNovBezGroup()
        ' Has to run after the AddRange calls, because it attaches handlers by walking
        ' pnlStavki.Controls and the filter group's controls.
        DodajHandleri()
        MojList.Pocni()

    End Sub

    ''' <summary>
    ''' Runs after the form is built. It widens the form and the group and prefills the document
    ''' type with "380" as the default.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        ForsirajNajlevo()
        grboxOsn.Width = grboxOsn.Width + 50
        pnlStavki.BackColor = pnlLev.BackColor
        txtSifDok.Text = "380"
        ' Limits the mark cell to one character, because the key handler writes either "+" or a
        ' space into it.
        txtPlus.MaxLength = 1
        Me.Width = Me.Width + 380
        TekstPoraki.Visible = False
        ActiveControl = txtSifOE
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function
    ''' <summary>
    ''' Attaches different Enter handlers to text boxes in the filter group and in the grid panel,
    ''' and this is what lets bGridAktiven follow the focus.
    ''' </summary>
    Private Sub DodajHandleri()
        DodajHandleriBlok(grboxOsn)
        For Each item As Control In pnlStavki.Controls
            If TypeOf item Is OpstTextBox Then
                AddHandler item.Enter, AddressOf Pole_Enter1
            End If
        Next
    End Sub
    Private Sub DodajHandleriBlok(ByVal MojBlok As Control)
        For Each item As Control In MojBlok.Controls
            If TypeOf item Is OpstTextBox Then
                AddHandler item.Enter, AddressOf Pole_Enter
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
    ''' Preview navigation is allowed only while focus is in the filter fields and not in the grid.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        End If
        Return True
    End Function
    Private Sub MojList_VoNovaRedica(ByVal Kojaredica As Integer) Handles MojList.VoNovaRedica
        PrikSumi(False)
    End Sub
    ''' <summary>
    ''' Adds up the iznos cell of every row marked "+". For example, rows holding 100.00 "+", 50.00
    ''' unmarked and 25.50 "+" give 125.50. The SoVkupno argument is not read.
    ''' </summary>
    Private Sub PrikSumi(ByVal SoVkupno As Boolean)
        Dim i As Integer
        Dim WkIznos As Decimal
        WkIznos = 0
        For i = 1 To MojList.BrojNaRedici
            If MojList.Pole("plus", i) = "+" Then
                WkIznos = WkIznos + Convert.ToDecimal(MojList.Pole("iznos", i))
            End If
        Next
        lblVkIznos.Text = WkIznos.ToString(bIznosFormat)
    End Sub
    Private Sub PostaviNumParam()
        txtIznos.PostaviFormat(2, 2, 1000000000, bIznosFormat)

    End Sub

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojList.PostaviBoja(0)
        Return True
    End Function
    ''' <summary>
    ''' Validates the document type, turns an optional unit group into a unit list, calls
    ''' sp_Anal_FinDok and replaces the grid contents with the returned rows.
    ''' </summary>
    Private Sub SpremiPodatoci()
        Dim MyReader As SqlClient.SqlDataReader
        Dim MyCommand As New SqlClient.SqlCommand
        Dim greska As Greski
        Dim qr As String = "sp_Anal_FinDok"
        Dim KoiOE As String
        bZatvoreno = True
        ' An empty document type stops the load before any database work is done.
        If txtSifDok.Text = "" Then
            Msg.Por("VnTipDok")
            Return
        End If
        Dim TipDokBr As Integer = Konv.TxtVoInt(txtSifDok.Text)
        ' Type numbers from 801 through 814 inclusive are refused. For example, 805 stops the
        ' load, while 800 and 815 go on.
        If TipDokBr >= 801 AndAlso TipDokBr <= 814 Then
            Msg.Por("NeDozvTipDok")
            Return
        End If
        Dim BazaTD As New BazaTipDok
        ' When the type record is found, it must have TipDok "2". When the record is not found,
        ' this check is skipped and the load continues.
        If BazaTD.Podigni(txtSifDok.Text, PodigniOpcii.Postoecki, greska) Then
            If BazaTD.TipDok <> "2" Then
                Msg.Por("VnUplKup")
                Return
            Else
                Sifra_Za = BazaTD.Sifra_Za
            End If
        End If
        KoiOE = ""
        ' A unit group code expands to the text from DajNizaOrgEd. If the group is empty or not
        ' found, KoiOE stays "" and is sent as DBNull.
        If txtSifGOe.Text <> "" Then
            Dim BazaGOe As New BazaGrOrg
            If BazaGOe.Podigni(txtSifGOe.Text, PodigniOpcii.Postoecki, greska) Then
                KoiOE = BazaGOe.DajNizaOrgEd

            End If
        End If

        Try
            With MyCommand
                .Connection = cn
                .CommandTimeout = 100
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                .CommandText = qr
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", CObj(txtSifNal.Text)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", CObj(txtSifDok.Text)))
                ' An empty unit code is sent as DBNull instead of an empty string.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", CObj(IIf(txtSifOE.Text = "", System.DBNull.Value, txtSifOE.Text))))
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", CObj(IIf(KoiOE = "", System.DBNull.Value, KoiOE))))
                ' The same txtBrNal text is used for both bounds, so the range covers a single
                ' order number. An empty box is sent as an empty string, not as DBNull.
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal_Od", CObj(txtBrNal.Text)))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal_Do", CObj(txtBrNal.Text)))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok_Od", CObj(DBNull.Value)))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok_Do", CObj(DBNull.Value)))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", CObj(txtDatumOd.Value)))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", CObj(txtDatumDo.Value)))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", CObj(DBNull.Value)))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", CObj(DBNull.Value)))
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", CObj(DBNull.Value)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", CObj(DBNull.Value)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", CObj(DBNull.Value)))
                .Parameters.Add(New SqlClient.SqlParameter("@Ime_Kup_Od", CObj(DBNull.Value)))
                .Parameters.Add(New SqlClient.SqlParameter("@Ime_Kup_Do", CObj(DBNull.Value)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", CObj(DBNull.Value)))
                .Parameters.Add(New SqlClient.SqlParameter("@TipKup", CObj(DBNull.Value)))
                .Parameters.Add(New SqlClient.SqlParameter("@Pod1", CObj(DBNull.Value)))
                .Parameters.Add(New SqlClient.SqlParameter("@Pod2", CObj(DBNull.Value)))
                .Parameters.Add(New SqlClient.SqlParameter("@KFSifra_Kup", CObj(DBNull.Value)))
                .Parameters.Add(New SqlClient.SqlParameter("@KFTipKup", CObj(DBNull.Value)))
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod1", CObj(DBNull.Value)))
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod2", CObj(DBNull.Value)))
                .Parameters.Add(New SqlClient.SqlParameter("@SamoBezExtBr", CObj(DBNull.Value)))
                ' Apart from the filter fields, @NeVoKasStav is the only parameter given a fixed
                ' value; every other one is DBNull.
                .Parameters.Add(New SqlClient.SqlParameter("@NeVoKasStav", CObj("N")))
                MyReader = .ExecuteReader
            End With


            Dim Sifra_Nal, Broj_Nal, Broj_Dok As String
            Dim Datum As Date
            Dim IznosVoValuta As Decimal
            Dim OE, SifDok As String
            Dim Iznos As Decimal
            Dim SumaVkupno As Decimal = 0

            Dim Redica() As String
            ' PocniCrtanje, BrisiLista and then ZavrsiCrtanjeBezFokus bracket the refill, so the
            ' old rows are cleared before the new ones are added.
            MojList.PocniCrtanje()
            MojList.BrisiLista()
            While MyReader.Read
                ' The shown amount is Dolzi plus Pobaruva. For example, Dolzi 0 and Pobaruva 1200
                ' give a cell of 1200 formatted with bIznosFormat.
                Iznos = Konv.ObjVoDec(MyReader("Dolzi"))
                IznosVoValuta = Konv.ObjVoDec(MyReader("Pobaruva"))
                Datum = Konv.ObjVoDate(MyReader("Datum_Dok"))
                OE = Konv.ObjVoStr(MyReader("Sifra_oe"))
                SifDok = Konv.ObjVoStr(MyReader("Sifra_Dok"))
                Broj_Dok = Konv.ObjVoStr(MyReader("Broj_Dok"))
                Sifra_Nal = Konv.ObjVoStr(MyReader("Sifra_Nal"))
                Broj_Nal = Konv.ObjVoStr(MyReader("Broj_Nal"))
                ' Every loaded row starts marked "+", and the values are listed in the grid's
                ' column order.
                Redica = New String() {"+", _
                    OE, _
                    SifDok, _
                    Broj_Dok, _
                    Sifra_Nal, _
                    Broj_Nal, _
                    Format(Datum, "dd/MM/yyyy").ToString, _
                    Konv.ObjVoStr(MyReader("Sifra_Kup")), _
                    Konv.ObjVoStr(MyReader("ImeKup")), _
                    (IznosVoValuta + Iznos).ToString(bIznosFormat), _
                    Konv.ObjVoStr(MyReader("AnID")), _
                    Konv.ObjVoStr(MyReader("Kto"))}
                MojList.DodajRedica(Redica)
                SumaVkupno = SumaVkupno + Iznos + IznosVoValuta
            End While
            MyReader.Close()
            ' Adds a trailing empty row after the data, the same way the grid is set up in
            ' NacrtajEkran.
            MojList.DodajRedica()
            MojList.ZavrsiCrtanjeBezFokus()
            MojList.PocniBezFokus()
            ' Because every row starts marked, this sum of all rows matches in value what PrikSumi
            ' computes right after a load.
            lblVkIznos.Text = SumaVkupno.ToString

            bZatvoreno = False

        Catch ex As Exception
            ' The inner Try swallows any error from Close, for example when ExecuteReader failed
            ' and no reader was ever opened.
            Try
                MyReader.Close()
            Catch

            End Try
            MessageBox.Show(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' "+", "." and space mark the current row, and "-" unmarks it by writing a space. Each of
    ''' these keys also moves to the next row. Any other key is left to normal text editing.
    ''' </summary>
    Private Sub txtPlus_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPlus.KeyPress
        Dim KeyAsc As String
        KeyAsc = e.KeyChar
        If KeyAsc = "+" Or KeyAsc = "." Or KeyAsc = " " Then
            txtPlus.Text = "+"
            e.Handled = True
            MojList.OdiVoNarednaRedica()
        ElseIf KeyAsc = "-" Then
            txtPlus.Text = " "
            e.Handled = True
            MojList.OdiVoNarednaRedica()
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Keys for the entries shown in the base form's left menu.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim Def() As String = {"a-komint", "a-kartkup", "a-kartdob", "a-analfindok"}
        Return Def
    End Function

    ''' <summary>
    ''' Loads the grid and then puts focus on the mark column so the user can toggle rows straight
    ''' away.
    ''' </summary>
    Private Sub cmdRaspr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRaspr.Click
        SpremiPodatoci()
        ActiveControl = txtPlus

    End Sub

    ''' <summary>
    ''' Proverki must pass first. The method then collects the marked rows and deletes each one from
    ''' KasStav by AnID inside one transaction.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        If Not Proverki() Then
            Return
        End If
        Dim ListaID As String = ""
        Dim broj As Integer = MojList.BrojNaRedici
        ' In VB, Stavki(broj) has broj+1 slots, indexed 0 to broj. Because iCount starts at -1,
        ' the first marked row goes into slot 0.
        Dim Stavki(broj) As FinDokumenti
        Dim Komanda As New SqlClient.SqlCommand
        Dim iCount As Integer = -1
        For i As Integer = 1 To broj
            If MojList.Pole("plus", i) = "+" Then
                iCount += 1
                Stavki(iCount).AnID = Konv.TxtVoInt(MojList.Pole("anid", i))
                Stavki(iCount).Sifra_OE = MojList.Pole("oedok", i)
                Stavki(iCount).Sifra_Dok = MojList.Pole("tipdok", i)
                Stavki(iCount).Broj_Dok = MojList.Pole("brdok", i)
                Stavki(iCount).Datum_Dok = Konv.ObjVoDate(MojList.Pole("datum", i))
                Stavki(iCount).Konto = MojList.Pole("konto", i)
                Stavki(iCount).Iznos = Konv.TxtVoDec(MojList.Pole("iznos", i))
                Stavki(iCount).Sifra_Kup = MojList.Pole("sifkup", i)
                ' ListaID is a comma-joined list of the marked AnIDs. It is only used to detect
                ' that nothing was marked.
                If ListaID <> "" Then ListaID &= ", "
                ListaID &= Stavki(iCount).AnID.ToString
            End If
        Next
        ' Shrinks the array to the marked rows. For example, three marked rows leave iCount at 2
        ' and keep slots 0 to 2. With none marked, the message below returns before the delete
        ' loop runs.
        broj = iCount
        ReDim Preserve Stavki(broj)
        If ListaID = "" Then
            Msg.Por("NemaDok")
            Return
        End If
        Dim MyTransaction As SqlClient.SqlTransaction
        Try
            ' All deletes share one transaction, so a failure on any row rolls back the whole
            ' batch.
            MyTransaction = cn.BeginTransaction()
            With Komanda
                .Connection = cn
                .CommandType = CommandType.Text
                .Transaction = MyTransaction
            End With
            For iCount = 0 To broj
                Komanda.CommandText = "DELETE FROM KasStav WHERE AnID=" & Stavki(iCount).AnID
                Komanda.ExecuteNonQuery()
            Next


            MyTransaction.Commit()
            ' broj+1 is the number of marked rows that were deleted.
            MessageBox.Show("Izvadeni se " & (broj + 1).ToString & " uplati od blagajna")
            ' After a commit the grid is reset to one empty row, so the deleted rows cannot be
            ' sent a second time.
            MojList.PocniCrtanje()
            MojList.BrisiLista()
            MojList.DodajRedica()
            MojList.ZavrsiCrtanjeBezFokus()
            MojList.PocniBezFokus()
        Catch ex As Exception
            Try
                ' Any error from Rollback is swallowed, for example when BeginTransaction itself
                ' failed.
                MyTransaction.Rollback()
            Catch

            End Try
            MessageBox.Show(ex.Message)
        End Try
        ActiveControl = txtSifOE
    End Sub
    ''' <summary>
    ''' Requires both the order code and the order number, and requires that the order exists and
    ''' its Sts_kniz is not "D". Each failed check shows its message and returns False.
    ''' </summary>
    Private Function Proverki() As Boolean
        Dim greska As Greski
        Dim baznal As New BazaNalozi
        If txtSifNal.Text = "" OrElse txtBrNal.Text = "" Then
            Msg.Por("VnBrNal")
            Return False
        End If
        If baznal.Podigni(txtSifNal.Text, Convert.ToInt32(txtBrNal.Text), PodigniOpcii.Postoecki, greska) Then
            If baznal.Sts_kniz = "D" Then
                Msg.Por("ZatvNal")
                Return False
            End If
        Else
            Msg.Por("NemaNal", " " & txtSifNal.Text & "/" & txtBrNal.Text)
            Return False
        End If
        Return True
    End Function
End Class
