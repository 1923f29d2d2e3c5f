' Lists the payment documents of one document type that sit in one source order, lets the user
' mark them, and posts the marked ones into a target order, optionally also creating cash-register
' entries. The user fills the header and clicks the load button, which runs SpremiPodatoci; it
' calls sp_Anal_FinDok and fills MojList with every row pre-marked "+". Typing in the "plus"
' column toggles rows, and PrikSumi keeps the total of marked rows. IzvrsiObrabotka then validates
' the target order through Proverki and refuses documents already present in KasStav via
' ProvImaFinVoKasa. In one transaction it saves a BazaKasStav per document when chVoBlag is
' checked, and rewrites the order fields of each AnFinDok row.
Imports System.Data.SqlClient

Public Class ObrStaviUplVoNal
    Private bZatvoreno As Boolean = False
    ''' <summary>
    ''' True while an editor on the grid panel has focus and false while a header field has focus;
    ''' MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False

    ''' <summary>
    ''' Format string for amounts. It is passed to txtIznos.PostaviFormat and is not assigned
    ''' elsewhere in this class, and it is used when formatting amounts in the load and in PrikSumi.
    ''' </summary>
    Private bIznosFormat As String
    ''' <summary>
    ''' Copied from the document type during loading and later decides the P/I direction of cash
    ''' entries. If a later type lookup fails, it keeps the value from the last successful one.
    ''' </summary>
    Private Sifra_Za As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return "STAVI UPLATI VO NALOG"
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me


        OpstiPodatociForma("prazen", TocnaVisina(), TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(Me.grboxOsn)
        ' Header filters: org unit, group of org units, document date range, document type and a
        ' single source order number.
        DodPoleOpis("m-oe", 3, lblSifOe, txtSifOE, lblImeOrg, 30)
        DodPoleOpis("p-gr_orged", 6, lblSifGOe, txtSifGOe, lblImeGOrg, 30)
        DodPole("m-datod", 8, lblDatumOd, txtDatumOd)
        DodPoleDesno("m-datdo", 8, lblDatumDo, txtDatumDo)
        DodPoleOpis("p-TD", 3, lblSifDok, txtSifDok, lblImeDok, 6)
        ' Only one order number is entered; SpremiPodatoci passes it as both lower and upper
        ' bound, so one source order is loaded.
        DodPoleDesno("m-brnal", 5, lblOdBrNal, txtOdBrNal)
        DodPoleDesnoBezLbl(9, cmdRaspr, lblOdBrNal, 45)
        cmdRaspr.Text = resTek.GetStrRob("p-prik")

        ' Target order code and number, plus the checkbox that decides whether cash entries are
        ' created alongside the order update.
        DodPoleOpis("m-knizivonal", 6, lblSifNal, txtSifNal, lblImeNal, 1)
        DodPoleDesno("/", 6, lblBrNal, txtBrNal)
        DodPoleDesno("m-kniziblag", 1, lblVoBlag, chVoBlag)
        ZavrsiGroup(624)

        NovBezGroup()

        Dim TekFontStavki As New System.Drawing.Font(TekProm.fontTek, 10)
        Dim TekFontNum As New System.Drawing.Font(TekProm.fontTekNum, 10)
        Dim TekFontLista As New System.Drawing.Font(TekProm.fontTekNum, 10)
        Dim SmallFontNum As New System.Drawing.Font(TekProm.fontTekNum, 9)

        With pnlStavki
            .Location = New Point(5, 160)
            .Size = New Size(830, 358)
        End With

        With pnlDodPod
            .Location = New Point(16, 303)
            .Size = New Size(760, 56)
        End With

        With lblVkupno
            .Location = New Point(500, 14)
            .Size = New Size(95, 17)
            .Text = resTek.GetStrRob("m-vkupno")
        End With

        With lblVkIznos
            .Location = New Point(602, 14)
            .Size = New Size(120, 17)
            .BorderStyle = BorderStyle.FixedSingle
        End With

        pnlDodPod.Controls.AddRange(New Control() {lblVkupno, lblVkIznos})

        txtOeDok.Font = TekFontNum
        txtTipDok.Font = TekFontNum
        txtBrDok.Font = TekFontNum
        txtDatum.Font = TekFontNum
        txtIznos.Font = TekFontNum
        txtSifKup.Font = TekFontNum
        txtSifNalDok.Font = TekFontNum
        txtBrNalDok.Font = TekFontNum
        ' Runs before any amount is formatted, so bIznosFormat is in place for the load and for
        ' PrikSumi.
        PostaviNumParam()


        MojList = New NasLstEd("Mojlist", 2, 5, 720, 300, Nothing, True, TekFontLista, TekFontStavki)
        MojList.TabIndex = 0
        MojList.MozeBrisenjeRed = True


        MojList.PocniCrtanje()
        MojList.SpecFontKoloni = True

        With MojList
            ' Column order here must match the order of the Stavki array built in SpremiPodatoci.
            ' The zero-width anid, konto and div columns stay invisible but carry values that
            ' IzvrsiObrabotka reads back by name.
            .DodajKolona("plus", "", txtPlus, 20, False, Nothing)
            .DodajKolona("oedok", resTek.GetStrRob("m-oe"), txtOeDok, 45, True, Nothing)
            .DodajKolona("tipdok", resTek.GetStrRob("m-TipDok"), txtTipDok, 50, True, Nothing)
            .DodajKolona("brdok", resTek.GetStrRob("m-brdok-glk"), txtBrDok, 65, True, Nothing)
            .DodajKolona("sifnal", resTek.GetStrRob("m-tipnal-skr"), txtSifNalDok, 60, True, Nothing)
            .DodajKolona("brnal", resTek.GetStrRob("m-brnal-skr"), txtBrNalDok, 65, True, Nothing)
            .DodajKolona("datum", resTek.GetStrRob("datum"), txtDatum, 100, True, Nothing)
            .DodajKolona("sifkup", resTek.GetStrRob("m-kupuvac"), txtSifKup, 65, True, Nothing)
            .DodajKolona("imekup", resTek.GetStrRob("p-ime_kom"), txtImeKup, 150, True, Nothing)
            .DodajKolona("iznos", resTek.GetStrRob("m-iznos"), txtIznos, 90, True, Nothing)
            .DodajKolona("anid", "", txtAnID, 0, True, Nothing)
            .DodajKolona("konto", "", txtKonto, 0, True, Nothing)
            .DodajKolona("div", "", txtSifraDiv, 0, True, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
        End With

        ' The cell editors must sit in pnlStavki so that DodajHandleri, which walks
        ' pnlStavki.Controls, attaches the grid focus handler to them.
        pnlStavki.Controls.AddRange(New Control() {MojList, txtPlus, txtOeDok, txtTipDok, txtBrDok, txtSifNalDok, _
                txtBrNalDok, txtDatum, txtDatum.DatumBox, txtSifKup, txtImeKup, txtIznos, txtAnID, txtKonto, txtSifraDiv, pnlDodPod})


        Me.Controls.AddRange(New Control() {pnlStavki})

        ZavrsiNovBezGroup()

        ' Must come after the controls are added to pnlStavki and grboxOsn; called earlier, the
        ' loops would find no editors and bGridAktiven would never change.
        DodajHandleri()
        MojList.Pocni()

    End Sub

    Protected Overrides Sub DrugoLoad()
        ForsirajNajlevo()
        Me.grboxOsn.Width += 50

        pnlStavki.BackColor = pnlLev.BackColor
        ' Defaults: post into the cash register, document type 380 and source order 1.
        chVoBlag.Checked = True
        txtSifDok.Text = "380"
        lblBrNal.Width -= 80
        lblBrNal.Left -= 80
        txtBrNal.Left -= 155
        lblBrNal.BackColor = pnlLev.BackColor
        lblImeNal.Visible = False
        txtPlus.MaxLength = 1
        txtOdBrNal.Text = "1"
        lblVoBlag.Left += 50
        chVoBlag.Left += 50
        Me.Width += 380
        TekstPoraki.Visible = False

        Me.ActiveControl = txtSifOE

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function

    Private Sub DodajHandleri()
        DodajHandleriBlok(grboxOsn)
        For Each ctr As Control In pnlStavki.Controls
            If TypeOf ctr Is OpstTextBox Then
                AddHandler ctr.Enter, AddressOf Pole_Enter1
            End If
        Next
    End Sub

    Private Sub DodajHandleriBlok(ByVal MojBlok As Control)
        For Each ctr As Control In MojBlok.Controls
            If TypeOf ctr Is OpstTextBox Then
                AddHandler ctr.Enter, AddressOf Pole_Enter
            End If
        Next ctr
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Preview navigation of the base form is turned off while a grid editor has focus, so keys
    ''' typed in the grid are not taken over by header navigation.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven = True Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub MojList_VoNovaRedica(ByVal Kojaredica As Integer) Handles MojList.VoNovaRedica
        PrikSumi(False)

    End Sub

    ''' <summary>
    ''' Recomputes the total from scratch on each row change, adding only rows whose plus cell is
    ''' "+". For example, rows of 100.00 (+), 50.00 (blank) and 20.50 (+) give 120.50. The empty
    ''' trailing row has no "+" and is skipped.
    ''' </summary>
    Private Sub PrikSumi(ByVal SoVkupno As Boolean)
        Dim i As Integer
        Dim vkIznos As Decimal = 0

        For i = 1 To MojList.BrojNaRedici
            If MojList.Pole("plus", i) = "+" Then
                vkIznos = vkIznos + Convert.ToDecimal(MojList.Pole("iznos", i))
            End If
        Next
        lblVkIznos.Text = vkIznos.ToString(bIznosFormat)
    End Sub
    Private Sub PostaviNumParam()

        txtIznos.PostaviFormat(2, 2, 1000000000D, bIznosFormat)
    End Sub

    ''' <summary>
    ''' Registered as the grid's row-change callback. It always returns True, so moving to another
    ''' row is never refused here.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Dim i As Integer = 0


        MojList.PostaviBoja(i)
        Return True
    End Function

    Private Sub SpremiPodatoci()
        Dim CB As New System.Data.SqlClient.SqlCommand
        Dim MR As SqlDataReader
        Dim Greski As Greski
        Dim GOrgNiza As String
        Dim iTipDok As Integer
        Dim Ddolzi As Decimal
        Dim Dpobaruva As Decimal
        Dim DatumDok As Date
        Dim ovtipdok As String
        Dim ovBrdok As String
        Dim oOE_a As String
        Dim onOE_a As String
        Dim Stavki As String()
        Dim OvoeAgr As String
        Dim BazaTD As BazaTipDok

        ' Set at the start of loading and cleared only after a successful load.
        bZatvoreno = True

        If txtSifDok.Text = "" Then
            Msg.Por("VnTipDok")
            Exit Sub
        Else
            iTipDok = TxtVoInt(txtSifDok.Text)
            ' Document types 801 to 814 are refused before any lookup.
            If iTipDok >= 801 And iTipDok <= 814 Then
                Msg.Por("NeDozvTipDok")
                Exit Sub
            End If

            BazaTD = New BazaTipDok

            With BazaTD
                ' Only when the type is found is it required to be of kind "2". If it is not
                ' found, loading continues without that check.
                If .Podigni(txtSifDok.Text, PodigniOpcii.Postoecki, Greski) Then
                    If BazaTD.TipDok <> "2" Then
                        Msg.Por("VnUplKup")
                        Exit Sub
                    End If
                    Sifra_Za = BazaTD.Sifra_Za
                End If
            End With

        End If

        ' An empty group code, or a group that cannot be loaded, leaves GOrgNiza empty, which is
        ' sent as a null @KoiOE.
        If txtSifGOe.Text = "" Then
            GOrgNiza = ""
        Else
            GOrgNiza = ""
            Dim BazaGO As New BazaGrOrg
            With BazaGO
                If .Podigni(txtSifGOe.Text, PodigniOpcii.Postoecki, Greski) Then
                    GOrgNiza = BazaGO.DajNizaOrgEd

                End If
            End With
        End If

        Try
            With CB
                .Connection = cn
                .CommandTimeout = 100
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()

                .CommandText = "sp_Anal_FinDok"
                .Parameters.Add(New SqlParameter("@Sifra_Nal", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", txtSifDok.Text))
                ' An empty org unit is sent as DBNull rather than an empty string.
                .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(txtSifOE.Text = "", DBNull.Value, txtSifOE.Text)))
                .Parameters.Add(New SqlParameter("@KoiOE", IIf(GOrgNiza = "", DBNull.Value, GOrgNiza)))
                .Parameters.Add(New SqlParameter("@Broj_Nal_Od", txtOdBrNal.Text))
                .Parameters.Add(New SqlParameter("@Broj_Nal_Do", txtOdBrNal.Text))
                .Parameters.Add(New SqlParameter("@Broj_Dok_Od", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Broj_Dok_Do", DBNull.Value))
                ' Only the document date range, type, org filters and source order number restrict
                ' the query; @NeVoKasStav is sent as "D" and the rest are null.
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", txtDatumOd.Value))
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", txtDatumDo.Value))
                .Parameters.Add(New SqlParameter("@Datum_Nal_Od", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Ime_Kup_Od", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Ime_Kup_Do", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Sifra_Za", DBNull.Value))

                .Parameters.Add(New SqlParameter("@TipKup", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Pod1", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Pod2", DBNull.Value))

                .Parameters.Add(New SqlParameter("@KFSifra_Kup", DBNull.Value))
                .Parameters.Add(New SqlParameter("@KFTipKup", DBNull.Value))
                .Parameters.Add(New SqlParameter("@KFPod1", DBNull.Value))
                .Parameters.Add(New SqlParameter("@KFPod2", DBNull.Value))
                .Parameters.Add(New SqlParameter("@SamoBezExtBr", DBNull.Value))
                .Parameters.Add(New SqlParameter("@NeVoKasStav", "D"))

                MR = .ExecuteReader

            End With

            Dim Vkupno As Decimal = 0

            ' The list is cleared inside a drawing block so rows from a previous load never mix
            ' with new ones.
            MojList.PocniCrtanje()
            MojList.BrisiLista()
            While MR.Read

                Ddolzi = ObjVoDec(MR.Item("Dolzi"))
                Dpobaruva = ObjVoDec(MR.Item("Pobaruva"))
                DatumDok = ObjVoDate(MR.Item("Datum_Dok"))
                oOE_a = ObjVoStr(MR.Item("Sifra_oe"))
                ovtipdok = ObjVoStr(MR.Item("Sifra_Dok"))
                ovBrdok = ObjVoStr(MR.Item("Broj_Dok"))
                onOE_a = ObjVoStr(MR.Item("Sifra_Nal"))
                OvoeAgr = ObjVoStr(MR.Item("Broj_Nal"))

                ' Each row starts marked "+". Its amount is Dolzi plus Pobaruva, so a row with 0
                ' debit and 1500 credit shows 1500 in the amount format. The date is stored as
                ' dd/MM/yyyy text and parsed back when posting.
                Stavki = New String() {"+", oOE_a, ovtipdok, ovBrdok, onOE_a, OvoeAgr, Format(DatumDok, "dd/MM/yyyy").ToString(), _
                  ObjVoStr(MR.Item("Sifra_Kup")), ObjVoStr(MR.Item("ImeKup")), (Dpobaruva + Ddolzi).ToString(bIznosFormat), _
                  ObjVoStr(MR.Item("AnID")), ObjVoStr(MR.Item("Kto")), ObjVoStr(MR.Item("Sifra_Div"))}

                MojList.DodajRedica(Stavki)

                Vkupno = Vkupno + (Ddolzi + Dpobaruva)

            End While

            MR.Close()
            ' An empty row is appended after the data rows.
            MojList.DodajRedica()
            MojList.ZavrsiCrtanjeBezFokus()
            MojList.PocniBezFokus()
            ' The initial total is the plain ToString of the sum. Later row changes recompute it
            ' through PrikSumi with bIznosFormat.
            lblVkIznos.Text = Vkupno.ToString

            bZatvoreno = False
        Catch ex As Exception
            ' The reader may never have been opened if the command failed, so closing it is
            ' wrapped in its own Try and any failure is ignored.
            Try
                MR.Close()
            Catch
            End Try
            MessageBox.Show(ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' "+", "." or space marks the current row and "-" clears it; both then move to the next row,
    ''' so a user can run down the list with one key per row. Other keys reach the one-character
    ''' editor normally.
    ''' </summary>
    Private Sub txtPlus_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPlus.KeyPress
        Select Case e.KeyChar

            Case "+", ".", Chr(32)

                txtPlus.Text = "+"
                e.Handled = True
                MojList.OdiVoNarednaRedica()
            Case "-"

                txtPlus.Text = Chr(32)
                e.Handled = True
                MojList.OdiVoNarednaRedica()


        End Select
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-komint", "a-kartkup", "a-kartdob", "a-analfindok"}
    End Function

    ''' <summary>
    ''' After loading, focus goes to the plus editor so rows can be toggled at once.
    ''' </summary>
    Private Sub cmdRaspr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRaspr.Click
        SpremiPodatoci()
        ActiveControl = txtPlus

    End Sub


    ''' <summary>
    ''' Snapshot of one marked grid row, taken before the transaction starts, so posting works from
    ''' fixed values rather than live grid cells.
    ''' </summary>
    Private Structure FinDokumenti
        Public AnID As Integer
        Public Sifra_OE As String
        Public Sifra_Dok As String
        Public Broj_Dok As String
        Public Datum_Dok As Date
        Public Konto As String
        Public Iznos As Decimal
        Public Sifra_Kup As String
        Public Sifra_Div As String
    End Structure

    Protected Overrides Sub IzvrsiObrabotka()
        Dim cm As SqlClient.SqlCommand
        Dim trans As SqlClient.SqlTransaction
        Dim IzvestDatum As Date
        Dim Greski As Greski
        Dim i, j, ln As Integer
        Dim MojFinDok() As FinDokumenti
        Dim MojaKasStav() As BazaKasStav
        Dim StavkiNalog() As String
        Dim BrisiAnalFinDok As String = ""
        Dim bOK As Boolean = True
        Dim BazaN As New BazaNalozi

        ' Proverki loads the target order into BazaN; its Datum_Nal becomes the order date written
        ' to every updated document.
        If Proverki(BazaN) = False Then
            Exit Sub
        Else
            IzvestDatum = BazaN.Datum_Nal
        End If

        ln = MojList.BrojNaRedici

        ' Arrays are sized for every grid row; j tracks the last filled index, and they are
        ' trimmed afterwards. With 5 rows and 3 marked, j ends at 2 and each array keeps 3
        ' elements.
        ReDim MojFinDok(ln)
        ReDim StavkiNalog(ln)
        ReDim MojaKasStav(ln)

        cm = New SqlClient.SqlCommand

        j = -1
        For i = 1 To ln
            If MojList.Pole("plus", i) = "+" Then
                j += 1
                MojFinDok(j).AnID = TxtVoInt(MojList.Pole("anid", i))
                MojFinDok(j).Sifra_OE = MojList.Pole("oedok", i)
                MojFinDok(j).Sifra_Dok = MojList.Pole("tipdok", i)
                MojFinDok(j).Broj_Dok = MojList.Pole("brdok", i)
                MojFinDok(j).Datum_Dok = ObjVoDate(MojList.Pole("datum", i))
                MojFinDok(j).Konto = MojList.Pole("konto", i)
                MojFinDok(j).Iznos = TxtVoDec(MojList.Pole("iznos", i))
                MojFinDok(j).Sifra_Kup = MojList.Pole("sifkup", i)
                MojFinDok(j).Sifra_Div = MojList.Pole("div", i)

                ' The order code and number come from parameters added once to cm, while the order
                ' date is embedded as text through VoSqlDat. AnID is an integer, so it goes
                ' straight into the WHERE clause.
                StavkiNalog(j) = "UPDATE AnFinDok SET Sifra_Nal=@Sifra_Nal, Broj_Nal=@Broj_Nal, Datum_Nal='" _
                & VoSqlDat(IzvestDatum) & "' WHERE AnID=" & MojFinDok(j).AnID

                ' Builds a comma-separated AnID list such as "12, 15, 20" for the KasStav check.
                If BrisiAnalFinDok = "" Then
                    BrisiAnalFinDok = MojFinDok(j).AnID.ToString
                Else
                    BrisiAnalFinDok = BrisiAnalFinDok & ", " & MojFinDok(j).AnID.ToString
                End If

            End If
        Next i

        ln = j

        ReDim Preserve MojFinDok(ln)
        ReDim Preserve StavkiNalog(ln)
        ReDim Preserve MojaKasStav(ln)

        ' No marked rows leaves the list empty, and nothing is posted.
        If BrisiAnalFinDok = "" Then
            Msg.Por("NemaDok")
            Exit Sub
        End If

        ' If any marked document already has a KasStav row, the whole posting is refused, not just
        ' that document.
        If ProvImaFinVoKasa(BrisiAnalFinDok) = False Then
            Exit Sub
        End If
        Dim BrojDok As Integer = 0

        If chVoBlag.Checked = True Then
            For j = 0 To ln
                MojaKasStav(j) = New BazaKasStav
                With MojaKasStav(j)
                    .Odnovo()
                    .ForsNov = True
                    .Sifra_Nal = txtSifNal.Text
                    .Broj_Nal_BezProv = Convert.ToInt32(txtBrNal.Text)

                    ' Sifra_Za "1" gives direction "P"; any other value gives "I".
                    If Sifra_Za = "1" Then
                        .P_I = "P"
                    Else
                        .P_I = "I"
                    End If

                    ' SledenBroj is read only for the first entry, and the others count up from
                    ' it. If it returns 57, three documents get cash numbers 57, 58 and 59.
                    If j = 0 Then
                        BrojDok = TxtVoInt(.SledenBroj)
                    End If

                    .Broj_dok = (BrojDok + j).ToString
                    .ForsNov = True
                    .Broj_Nal_BezProv = Convert.ToInt32(txtBrNal.Text)
                    .Sifra_Oe_Opc = MojFinDok(j).Sifra_OE
                    .Datum_Dok = MojFinDok(j).Datum_Dok
                    .Kto = MojFinDok(j).Konto
                    .Iznos = MojFinDok(j).Iznos
                    .Sifra_Kup = MojFinDok(j).Sifra_Kup
                    .AnIDOdPostFinDok = MojFinDok(j).AnID
                    .Sifra_Div = MojFinDok(j).Sifra_Div
                    .ProveriFinDok = False
                End With

            Next j
        End If

        bOK = True
        Try
            ' The cash entries and the AnFinDok updates share one transaction, so a failure in
            ' either leaves both tables unchanged.
            trans = cn.BeginTransaction

            With cm
                .Connection = cn

                .CommandType = CommandType.Text

                .Transaction = trans

                ' Added once before the loop; each UPDATE only swaps CommandText and reuses these
                ' two parameters.
                .Parameters.AddWithValue("@Sifra_Nal", txtSifNal.Text)
                .Parameters.AddWithValue("@Broj_Nal", Convert.ToInt32(txtBrNal.Text))
            End With

            For j = 0 To ln
                ' AndAlso keeps Zacuvaj from running when the checkbox is off, in which case
                ' MojaKasStav elements were never created. For each document, the cash entry is
                ' saved before its UPDATE runs.
                If chVoBlag.Checked AndAlso MojaKasStav(j).Zacuvaj(Greski, trans) = False Then
                    bOK = False
                    trans.Rollback()
                    MessageBox.Show("Ne moze da se vnese vo blagajna dokumentot " & UnvFormat.OeDokBroj(MojFinDok(j).Sifra_OE, MojFinDok(j).Sifra_Dok, MojFinDok(j).Broj_Dok))
                    Exit For
                End If
                cm.CommandText = StavkiNalog(j)
                cm.ExecuteNonQuery()
            Next

            ' Commit happens only if no cash entry failed; bOK is false after a rollback in the
            ' loop.
            If bOK = True Then
                trans.Commit()
                ' The count is ln + 1 because ln is the last index of the trimmed arrays.
                Dim str As String = "Staveni se " & (ln + 1).ToString & " dokumenti vo nalog"
                If chVoBlag.Checked = True Then
                    str = str & " i vo blagajna"
                End If
                MessageBox.Show(str)
                ' After a successful commit the grid is emptied to a single blank row, so the same
                ' documents cannot be posted twice from the screen.
                MojList.PocniCrtanje()
                MojList.BrisiLista()
                MojList.DodajRedica()
                MojList.ZavrsiCrtanjeBezFokus()
                MojList.PocniBezFokus()

            End If

        Catch ex As Exception
            ' The rollback may fail if the transaction never began or was already rolled back in
            ' the loop, so that failure is ignored.
            Try
                trans.Rollback()
            Catch
            End Try
            MessageBox.Show(ex.Message)
        End Try

        Me.ActiveControl = txtSifOE
    End Sub

    ''' <summary>
    ''' Requires both target order fields. The order must load as an existing one and must not have
    ''' Sts_kniz "D"; on success MojNalog holds the loaded order for the caller.
    ''' </summary>
    Private Function Proverki(ByRef MojNalog As BazaNalozi) As Boolean
        Dim Greski As Greski
        If txtSifNal.Text = "" OrElse txtBrNal.Text = "" Then
            Msg.Por("VnBrNal")
            Return False
        Else
            With MojNalog
                If .Podigni(txtSifNal.Text, Convert.ToInt32(txtBrNal.Text), PodigniOpcii.Postoecki, Greski) Then
                    If .Sts_kniz = "D" Then
                        Msg.Por("ZatvNal")
                        Return False
                    End If

                Else
                    Msg.Por("NemaNal", " " & txtSifNal.Text & "/" & txtBrNal.Text)
                    Return False
                End If

            End With
        End If
        Return True
    End Function

    ''' <summary>
    ''' SiteAnID is built only from integer AnID values in IzvrsiObrabotka. Any count above zero
    ''' shows the FinVoKas message and returns False.
    ''' </summary>
    Private Function ProvImaFinVoKasa(ByVal SiteAnID As String) As Boolean
        Dim cm As New SqlClient.SqlCommand("SELECT Count(*) FROM KasStav WHERE AnID IN (" & SiteAnID & ")", cn)
        Dim Res As Integer
        Res = ObjVoInt(cm.ExecuteScalar)
        If Res > 0 Then
            Msg.Por("FinVoKas")
            Return False
        Else
            Return True
        End If
    End Function

End Class
