' A Windows form that runs loyalty-point transactions for the current document by passing them to
' an external console program through XML files. On load it checks that the organisational unit
' read from the local config file is in the OrgEdMargento parameter list, then loads the latest
' document record for that unit and a money amount through stored procedures. The collect, reverse
' and redeem actions each go through ProcesirajKomanda. It writes the command file, deletes any
' old result file, runs the console program and waits for it, then reads the result file into the
' b-prefixed fields. The code in bUspeh then picks the message shown, and a successful redeem
' raises VratiNaplateno before closing.
Imports System.Data.SqlClient

Public Class ObrMargento

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()


    End Sub
    Public Sub New(ByVal wSifra_Dok As String, ByVal wBroj_Dok As String, ByVal IznosDok As Decimal, ByVal Naplata As String)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The unit code Sifra_Oe is not taken from the caller but read afterwards from
        ' KonfigMargento.xml, so that file must exist at this fixed path before the form loads.
        Sifra_Dok = ObjVoInt(wSifra_Dok)
        Broj_Dok = ObjVoInt(wBroj_Dok)
        KM.CitajXML("C:\ib\Margento\KonfigMargento.xml")
        Sifra_Oe = ObjVoInt(KM.NajdiVrednost("Sifra_OE"))

        ' The decimal document amount goes through ObjVoInt and later prefills the redeem box in
        ' PostaviRes.
        wIznosDok = ObjVoInt(IznosDok)
        wNaplata = Naplata
    End Sub

    ''' <summary>
    ''' Raised only from Iskoristi after the console reports success, carrying the money value of
    ''' the redeemed points as text.
    ''' </summary>
    Public Event VratiNaplateno(ByVal Vrednost As String)

    Private Sub ObrMargento_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The parameter is split on commas only, with no trimming, so the unit code must match an
        ' entry exactly; with "12,15" unit 15 passes, while "12, 15" would not match it.
        If Array.IndexOf(bOrgEdMargento.Split(","c), ObjVoStr(Sifra_Oe)) < 0 Then
            MsgBox("Ne moze polnenje poeni za ovaa Org.Ed")
            Me.Close()
        End If

        ' Must run before PostaviRes, because DokrID filled here feeds PresmPari, and its result
        ' is what PostaviRes puts into txtSoberi.
        DajPosledenDokr(Sifra_Oe, Sekundi, Vrednost, Iskoristena, DokrID)
        wPresmPari = ObjVoInt(PresmPari(DokrID))
        PostaviRes()
    End Sub

#Region "Variabli ... "
    Private Sifra_Dok As Integer = 0
    Private Broj_Dok As Integer = 0
    Private Sifra_Oe As Integer = 0
    Private KM As New KonfigManager
    Private bOrgEdMargento As String = TekParam.ZemiStr("OrgEdMargento")
    Private SecLimit As Integer = TekParam.ZemiInt("MargentSecLimit")
    ''' <summary>
    ''' Filled by DajPosledenDokr and compared with SecLimit before a collect is allowed.
    ''' </summary>
    Private Sekundi As Integer = 0
    Private Vrednost As Integer = 0
    ''' <summary>
    ''' "D" marks the latest document as already used for collecting; DajPosledenDokr sets "N" when
    ''' no usable row exists.
    ''' </summary>
    Private Iskoristena As String
    ''' <summary>
    ''' Starts at -1 and is replaced on load by the record id, or by 0 when no row or a null Sekundi
    ''' is found.
    ''' </summary>
    Private DokrID As Integer = -1
    ''' <summary>
    ''' Multiplier from the money amount to points in Sobiraj; the divisor in KolkuPariSePoenive is
    ''' a separate literal 5.
    ''' </summary>
    Private FaktorPoeni As Integer = 5
    Private wPresmPari As Integer = 0
    ''' <summary>
    ''' Folder holding the config file, the command and result XML files and the console program; it
    ''' is also the console's working directory.
    ''' </summary>
    Private Pateka As String = "C:\ib\Margento\"
    Private wIznosDok As Integer = 0
    ''' <summary>
    ''' Any non-blank value blocks redeeming in Iskoristi.
    ''' </summary>
    Private wNaplata As String = ""
#End Region

    '============================================================================================================================
#Region "Events..."
#Region "Buttons Events ... "
    Private Sub btnSobiraj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSobiraj.Click
        ' Collecting is refused and the form closed once Sekundi reaches SecLimit; with a limit of
        ' 60, a value of 75 is refused and 59 passes.
        If Sekundi >= SecLimit Then
            Msg.Por("vrem-poeni-istece")
            Me.Close()
            Return
        End If

        ' ToUpper makes the check case-insensitive, so "d" also blocks a second collect.
        If ObjVoStr(Iskoristena).ToUpper = "D" Then
            Msg.Por("iskoristeni-poeni")
            Me.Close()
            Return
        End If


        Sobiraj()
    End Sub
    Private Sub btnStorno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStorno.Click
        Storno()
    End Sub
    Private Sub btnIskoristi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIskoristi.Click
        Iskoristi()
    End Sub
#End Region

    Private Sub PostaviRes()
        btnSobiraj.Text = resTek.GetStrRob("cmd-sobiranje-poeni")
        btnIskoristi.Text = resTek.GetStrRob("iskoristi-poeni")
        btnStorno.Text = resTek.GetStrRob("p-storno")
        lblStorno.Text = resTek.GetStrRob("ref-broj")
        lblIskoristi.Text = resTek.GetStrRob("sto")
        lblSoberi.Text = resTek.GetStrRob("sto")
        ' Both text boxes stay editable; Iskoristi reads the redeem box at click time, while
        ' Sobiraj recomputes from wPresmPari.
        txtIskoristi.Text = ObjVoStr(wIznosDok)
        txtSoberi.Text = ObjVoStr(wPresmPari)
        GroupBox1.Text = resTek.GetStrRob("sobiranje-poeni")
        GroupBox2.Text = resTek.GetStrRob("p-naplata")
        GroupBox3.Text = resTek.GetStrRob("Storniranje")
        Me.BackColor = Color.FromArgb(214, 214, 231)
    End Sub

#Region "Key Events ..."
    'F3 = SOBIRANJE
    'F4 = STORNO
    'F5 = ISKORISTI
    Private Sub frmAbout_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown, txtSoberi.KeyDown, txtStorno.KeyDown, txtIskoristi.KeyDown
        ' The handler is attached to the form and all three text boxes. F3 goes through the click
        ' handler so the time and used checks still apply, while F4 and F5 call the actions
        ' directly as their buttons do.
        If e.KeyCode = Keys.F3 Then
            btnSobiraj_Click(btnSobiraj, EventArgs.Empty)
        ElseIf e.KeyCode = Keys.F4 Then
            Storno()
        ElseIf e.KeyCode = Keys.F5 Then
            Iskoristi()
        End If
    End Sub
#End Region
#End Region
    '=============================================================================================================================
#Region "Executing Transaction... "
#Region "VARIABLES:"
    'KORISNIK
    'OPERATOR
    'SIFROR_NA_TERMINALOT
    '---TIP_ID
    '---Vrsta na butonot
    '---   - Sobiranje = 2
    '---   - Storno = 3
    '--VREDNOST 
    '--DODATNI POENI 
    '--SIFRA NA BORNO KARTICA 
    '--TRANSAKCIONO BROJ
    '==========================================================================================================
    'TipNaTransakcija
    'TransakcionoBroj
    'Vrednost
    'DodatniPoeni
    'PresmetaniPoeni
    'Grp_Kasa
    'TransStatus
    'Ref_Broj
    'Kartica
    '==========================================================================================================
#End Region

    '==========================================================================================================
    '==========================================================================================================
    '==========================================================================================================
    '==========================================================================================================
    Private Sub Sobiraj()
        Dim wPresmPoeni As Integer = ObjVoInt(txtSoberi.Text.Trim())
        ' Points are money times FaktorPoeni; a money amount of 40 gives 40 × 5 = 200 points, and
        ' 0 is refused below.
        Dim PresmPari As Integer = ObjVoInt(wPresmPari * FaktorPoeni)

        If PresmPari = 0 Then
            Msg.Por("nemoze-nadopl-poeni")
            Return
        End If

        ' Command code "2" collects: the money amount goes as Vrednost, extra points as "0", and
        ' today's month and day as Grp_Kasa (the 7th of March gives "0307").
        ProcesirajKomanda("2", ObjVoStr(wPresmPari), "0", ObjVoStr(Broj_Dok), Date.Today.ToString("MMdd"), ObjVoStr(PresmPari), "")

        ' On code "1" the record is marked used in the database and in memory; PrikaziStatus then
        ' reports the code and closes the form whatever it is.
        If bUspeh.Trim = "1" Then
            ZapisiIskoristena()
            Iskoristena = "D"
        End If
        PrikaziStatus(bUspeh)
    End Sub

    Private Sub Storno()
        ' A blank reference number does nothing and leaves the form open.
        If txtStorno.Text.Trim = "" Then
            Return
        End If

        ' Command code "3" reverses; the reference number travels in the Smetka slot and the value
        ' fields are empty.
        ProcesirajKomanda("3", "", "", ObjVoStr(Broj_Dok), Date.Today.ToString("MMdd"), "", txtStorno.Text.Trim)
        PrikaziStatus(bUspeh)

    End Sub
    Private Sub Iskoristi()
        ' Redeeming is refused when the document already carries a payment value from the
        ' constructor.
        If wNaplata.Trim <> "" Then
            Msg.Por("za-dok-ima-naplata")
            Return
        End If

        If txtIskoristi.Text.Trim = "" Then Return

        ' Zero, negative or non-numeric input, as far as ObjVoInt yields 0 or less for it, returns
        ' without a message.
        If ObjVoInt(txtIskoristi.Text.Trim) <= 0 Then
            Return
        End If

        ' Command code "1" redeems the amount typed in the box, which defaults to the document
        ' amount.
        ProcesirajKomanda("1", txtIskoristi.Text.Trim(), "", ObjVoStr(Broj_Dok), Date.Today.ToString("MMdd"), "", "")

        If bUspeh.Trim = "1" Then
            ' The points the console reports are turned back into money, so 200 points give 40,
            ' and that value is shown and sent with VratiNaplateno.
            Dim wPoeni As Decimal = ObjVoDec(bRedeemPoints)
            Dim wVrednost As Decimal = KolkuPariSePoenive(Convert.ToDouble(wPoeni))
            Msg.Por("uspesna-trans", vbCrLf & resTek.GetStrRob("naplatena-vrednost") & ObjVoStr(wVrednost) & " " & resTek.GetStrRob("p-den"))

            RaiseEvent VratiNaplateno(ObjVoStr(wVrednost))

            Me.Close()
        Else
            ' A failed redeem goes through the shared status messages, which also close the form.
            PrikaziStatus(bUspeh)
        End If

    End Sub
    ''' <summary>
    ''' Maps the console code to a message: "1" success, "2" failure, "505" terminal busy, "404" no
    ''' connection, and anything else, blank included, a failure marked "Greska: 1001".
    ''' </summary>
    Private Sub PrikaziStatus(ByVal Uspeh As String, Optional ByVal Dodatno As String = "")
        If Uspeh.Trim = "1" Then
            Msg.Por("uspesna-trans")
        ElseIf Uspeh.Trim = "2" Then
            Msg.Por("neuspesna-trans")
        ElseIf Uspeh.Trim = "505" Then
            Msg.Por("terminal-zafaten")
        ElseIf Uspeh.Trim = "404" Then
            Msg.Por("nema-konekcija")
        Else
            Msg.Por("neuspesna-trans", "Greska: 1001")
        End If
        Me.Close()
    End Sub
    '=============================================================================================================================
#Region "Process Of Transaction ... "
    Private KonfKomanda As New KonfigManager
    Private KonfRezultat As New KonfigManager
    Private bSmetka As String = ""
    Private bRedeemPoints As String = ""
    Private bToken As String = ""
    ''' <summary>
    ''' Holds the outcome code from the last result file read; it starts empty and keeps its old
    ''' value when no new result is read.
    ''' </summary>
    Private bUspeh As String = ""


#Region "New Solution 4.2"

    Private Sub ProcesirajKomanda(ByVal TipTransakcija As String, ByVal Vrednost As String, ByVal DodatniPoeni As String, ByVal Broj_Ska As String, ByVal Grp_Kasa As String, ByVal PresmPoeni As String, ByVal Smetka As String)
        ' All seven keys are set on every call, with empty strings for slots an action does not
        ' use.
        KonfKomanda.DodajVrednost("TipTransakcija", TipTransakcija)
        KonfKomanda.DodajVrednost("Vrednost", Vrednost)
        KonfKomanda.DodajVrednost("DodatniPoeni", DodatniPoeni)
        KonfKomanda.DodajVrednost("Broj_Ska", Broj_Ska)
        KonfKomanda.DodajVrednost("Grp_Kasa", Grp_Kasa)
        KonfKomanda.DodajVrednost("PresmPoeni", PresmPoeni)
        KonfKomanda.DodajVrednost("Smetka", Smetka)
        KonfKomanda.SnimiXML(Pateka & "MargentoKomanda.xml")

        ' The old result file is removed first so that an earlier run's outcome is not read as
        ' this one. If that fails the console is not started and bUspeh keeps its previous value.
        If IzbrisiRezultat() Then
            Startuvaj()
        Else
            MsgBox("Ne mozam da go izbrisam MargentoRezultat.xml")
        End If

    End Sub

    ''' <summary>
    ''' Copies the four result keys into fields, converting each through ObjVoStr; Iskoristi reads
    ''' bRedeemPoints and every caller reads bUspeh.
    ''' </summary>
    Private Sub ProcitajRezultati()
        KonfRezultat.CitajXML(Pateka & "MargentoRezultat.xml")
        bUspeh = ObjVoStr(KonfRezultat.NajdiVrednost("rUspeh"))
        bSmetka = ObjVoStr(KonfRezultat.NajdiVrednost("rSmetka"))
        bRedeemPoints = ObjVoStr(KonfRezultat.NajdiVrednost("rRedeemPoints"))
        bToken = ObjVoStr(KonfRezultat.NajdiVrednost("rToken"))
    End Sub

    Private Function IzbrisiRezultat() As Boolean
        ' A missing file counts as already deleted.
        If Not System.IO.File.Exists(Pateka & "MargentoRezultat.xml") Then
            Return True
        End If

        Try
            System.IO.File.Delete(Pateka & "MargentoRezultat.xml")
        Catch exp As Exception
            MsgBox(exp.ToString)
            Return False
        End Try

        ' Success is judged by the file really being gone, not only by Delete returning without an
        ' exception.
        Return Not System.IO.File.Exists(Pateka & "MargentoRezultat.xml")
    End Function

    Private Function Startuvaj() As Boolean
        Try
            ' The processing notice is shown and DoEvents lets it paint before WaitForExit blocks
            ' the UI thread.
            Dim Javi As New JaviPor(JaviPor.OpasNivo.ProcesiranjeVoTek, Me, JaviPor.JaviDodOpc.Nisto)
            Javi.Javi()
            System.Windows.Forms.Application.DoEvents()

            Dim p As New System.Diagnostics.Process()
            p.StartInfo.FileName = Pateka & "wMargentoConsole.exe"
            p.StartInfo.WorkingDirectory = Pateka
            p.StartInfo.UseShellExecute = False
            p.StartInfo.CreateNoWindow = True
            p.Start()
            ' The form is frozen until the console program exits; the result is only read
            ' afterwards.
            p.WaitForExit()
            p.Close()

            ProcitajRezultati()

            Javi.Brisi()
        Catch exp As Exception
            MsgBox(exp.Message)

        End Try
    End Function
#End Region

#End Region
    '=============================================================================================================================
#End Region

    '=============================================================================================================================
    Private Function PresmPari(ByVal wDokrID As Integer) As Decimal
        ' Calls the stored procedure with the record id and reads the decimal output @Pari through
        ' ObjVoInt. On any error it shows the exception and returns 0, which later makes Sobiraj
        ' refuse to collect.
        Dim Cmd As New SqlClient.SqlCommand
        Dim wPari As Decimal = 0
        Try
            With Cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PresmMargentPoeniAgenc"
                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@DokrID", wDokrID))
                .Parameters.Add(New SqlClient.SqlParameter("@Pari", SqlDbType.Decimal))
                .Parameters("@Pari").Direction = ParameterDirection.Output

                .ExecuteNonQuery()
            End With
            wPari = ObjVoInt(Cmd.Parameters("@Pari").Value)
        Catch exp As Exception
            wPari = 0
            MsgBox(exp.ToString)

        End Try
        Return wPari
    End Function

    ''' <summary>
    ''' Fills the four ByRef outputs from the first row the procedure returns. When there is no row,
    ''' or Sekundi is null, they fall back to 0, 0, "N" and 0, which lets a collect go ahead.
    ''' </summary>
    Private Sub DajPosledenDokr(ByVal Sifra_OE As Integer, ByRef Sekundi As Integer, ByRef Vrednost As Integer, ByRef Iskoristena As String, ByRef DokrID As Integer)
        Dim Cmd As New SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader = Nothing
        Try
            With Cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajPosledenDokrMargento"
                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Sifra_OE))

                dr = .ExecuteReader

            End With

            If dr.Read Then
                If dr.Item("Sekundi") IsNot System.DBNull.Value Then
                    Sekundi = ObjVoInt(dr.Item("Sekundi"))
                    Vrednost = ObjVoInt(dr.Item("Vrednost"))
                    DokrID = ObjVoInt(dr.Item("DokrId"))
                    Iskoristena = ObjVoStr(dr.Item("Iskoristena"))

                Else
                    Sekundi = 0
                    Vrednost = 0
                    Iskoristena = "N"
                    DokrID = 0
                End If
            Else
                Vrednost = 0
                Sekundi = 0
                Iskoristena = "N"
                DokrID = 0
            End If
            ' Closed on both paths so the shared connection cn is not left with an open reader.
            dr.Close()
        Catch exp As Exception
            MsgBox(exp.ToString)
            Try
                dr.Close()

            Catch exp1 As Exception

            End Try

        End Try

    End Sub

    ''' <summary>
    ''' Five points make one money unit, so 200 points give 40 and 7 points give 1.4.
    ''' </summary>
    Public Shared Function KolkuPariSePoenive(ByVal wPoeni As Double) As Decimal
        Return ObjVoDec(wPoeni) / 5
    End Function

    ''' <summary>
    ''' Errors are shown here, but the caller's local flag is set even if the database write fails.
    ''' </summary>
    Private Sub ZapisiIskoristena()
        Dim Cmd As New SqlClient.SqlCommand

        Try
            With Cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_zapisiIskorDokrMargento"

                ' Marks the record found on load as used, so DajPosledenDokr returns it with the
                ' used flag on later loads.
                .Parameters.Add(New SqlClient.SqlParameter("@DokrID", DokrID))
                .ExecuteNonQuery()

            End With

        Catch exp As Exception
            MsgBox(exp.ToString)

        End Try
    End Sub
    ''' <summary>
    ''' Sends the record id and an amount to the stored procedure; any exception is ignored without
    ''' a message.
    ''' </summary>
    Private Sub ZapisiNaplata(ByVal wVrednost As Integer)
        Dim Cmd As New SqlClient.SqlCommand

        Try
            With Cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_zapisiIznosDokrMargento"

                .Parameters.Add(New SqlClient.SqlParameter("@DokrID", DokrID))
                .Parameters.Add(New SqlClient.SqlParameter("@Vrednost", wVrednost))
                .ExecuteNonQuery()

            End With

        Catch exp As Exception

        End Try
    End Sub

End Class
