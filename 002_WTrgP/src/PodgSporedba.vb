''' <summary>
''' Parameter form for a report that compares current prices with fixed prices. It builds a left
''' panel with an organizational-unit field and two check boxes, and presets both check boxes to on
''' when the form loads. When the report runs, it passes KadeIzv, the trimmed unit code and both
''' check-box states to IzvFin.SporedbaTekCenaCenCena. The private ZemiSostOdObj can also copy one
''' unit's stock and prices from its market's own database into TmpLanveNexMark on the main
''' connection cn. It first resolves the unit through BazaOrgEd and the market through BazaMarketi,
''' then opens a second connection to read the data.
''' </summary>
Public Class PodgSporedba

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "SPOREDBA NA CENI SO FIKSNI CENI"
    End Function

    Protected Overrides Sub NacrtajEkran()
        ' Binding the error provider to this form lets validation marks show against its controls.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-ios", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Mala)

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'LEVIOT PANEL
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        NovContainer(pnlLev)

        NovBezGroup()
        NadoluTekMe(0.1)
        ' The unit code entered here is what both the report call and ZemiSostOdObj work on; its
        ' description appears in lblImeOrgEd.
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        DodPoleMe("p-samo_sozal", 6, lblSamoSoZal, chSamoSoZal)
        DodPoleMe("p-samo_razl", 6, lblSamoRazliki, chSamoRazliki)
        ZavrsiNovBezGroup()

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'DESEN PANEL
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        NovContainer(pnlDesen)

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' Focus starts on the unit field, since every other value on the form has a default.
        Me.ActiveControl = txtOrgEd

        ' ZemiSostOdObj reads optSamoSoZal, while IzvrsiPrikaz reads chSamoSoZal and
        ' chSamoRazliki, so both sets are switched on here.
        optSamoSoZal.Checked = True
        optSamoRazliki.Checked = True


        lblPoraka1.Height = 50
        lblPoraka1.Font = New Font(fontTekNum, 9, FontStyle.Bold)
        lblPoraka1.Text = resTek.GetStrRob("p-pred")
        lblPoraka1.Left = 10

        ' Moving lblPoraka up by 50 and lblPoraka1 down by 20 makes room for the taller, bold
        ' second message holding the p-pred text.
        lblPoraka.Top = lblPoraka.Top - 50
        lblPoraka1.Top = lblPoraka1.Top + 20

        btnEkran.Checked = True

        chSamoSoZal.Checked = True
        chSamoRazliki.Checked = True

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' Copies the stock and prices of the chosen unit from its market's own database into
    ''' TmpLanveNexMark on the main connection. Returns False if the unit or market can't be loaded,
    ''' has no market code or server, or the connection fails.
    ''' </summary>
    Private Function ZemiSostOdObj() As Boolean
        Dim Gr As Greski
        Dim drLanveNex As SqlClient.SqlDataReader
        Dim sComm, sComm1 As SqlClient.SqlCommand, sCn As SqlClient.SqlConnection, strSQL As String
        Dim bazaN As String = "WTRG", serverN As String, SifM As String

        Dim IME_orgE As String
        Dim par As String
        Dim plOrgEd As String = "1"

        Dim bOrgEd As New BazaOrgEd

        ' The unit must load and carry a market code. Its code inside the market database defaults
        ' to "1" unless OrgEdVoMark is set, in which case that value is used.
        If bOrgEd.Podigni(txtOrgEd.Text, PodigniOpcii.Postoecki, Gr) Then
            SifM = bOrgEd.SifMark
            If SifM = "" Then
                Msg.Por("NevalOrgEd")
                Return False
            End If

            If bOrgEd.OrgEdVoMark <> "" Then
                plOrgEd = bOrgEd.OrgEdVoMark
            End If
        Else
            Return False
        End If
        Dim bMark As New BazaMarketi

        ' The market record supplies the server name and, when set, the database name; otherwise
        ' the database stays WTRG.
        If bMark.Podigni(SifM, PodigniOpcii.Postoecki, Gr) Then
            serverN = bMark.ID_Server
            If bMark.Ime_Baza <> "" Then
                bazaN = bMark.Ime_Baza
            End If
        Else
            Return False
        End If

        If serverN = "" Then
            Msg.Por("NepoznIPObj")
            Return False
        End If

        ' The staging table is dropped and recreated on cn before the remote connection is
        ' attempted, so a failed remote connect still leaves an empty TmpLanveNexMark behind.
        strSQL = ""
        sComm = New SqlClient.SqlCommand
        With sComm
            .Connection = cn
            .CommandType = CommandType.Text
            strSQL = "If Exists " & _
                    "(select * from dbo.sysobjects where id = object_id(N'[TmpLanveNexMark]') " & _
                     " and OBJECTPROPERTY(id, N'IsTable') = 1)" & _
                     " Drop Table TmpLanveNexMark"

            .CommandText = strSQL
            .ExecuteNonQuery()

            strSQL = "CREATE Table TmpLanveNexMark (" & _
                    "Sifra_Art varchar(12), " & _
                    "Kolicina decimal(18,6), " & _
                    "Cena decimal(18,6))"
            .CommandText = strSQL
            .ExecuteNonQuery()


        End With

        IME_orgE = "operater"
        par = "<PASSWORD>"
        Try
            sCn = New SqlClient.SqlConnection
            sCn.ConnectionString = "server=" & serverN & ";" _
                    & "database=" & bazaN & ";" _
                    & "user ID=" & IME_orgE & ";" _
                    & "password=" & par

            sCn.Open()
        Catch sqlEx As SqlClient.SqlException
            MsgBox("Server:       " & sqlEx.Server & vbCr & _
                   "Greska Broj:  " & sqlEx.Number & vbCr & _
                   "Greska Tekst: " & sqlEx.Message)
            Return False
        End Try

        ' Kolicina is Vlez minus Izlez. With optSamoSoZal checked, a row with Vlez 10 and Izlez 10
        ' gives 0 and is left out.
        strSQL = "SELECT Sifra_Art, Vlez-Izlez as Kolicina, Cena" & _
                " FROM LanveNex WHERE Sifra_OE = @Sifra_OE"
        If optSamoSoZal.Checked = True Then
            strSQL = strSQL & " AND Vlez-Izlez <> 0"
        End If

        Try
        sComm1 = New SqlClient.SqlCommand
        With sComm1
            .Connection = sCn
            .CommandType = CommandType.Text
            .CommandText = strSQL
            .Parameters.AddWithValue("@Sifra_OE", plOrgEd)

            drLanveNex = .ExecuteReader()
        End With

        ' Each remote row is inserted on its own through sComm on cn. Its parameters are cleared
        ' on every pass so each insert binds only the current row's three values.
        With drLanveNex
            Do While .Read()
                sComm.CommandText = "INSERT INTO TmpLanveNexMark (Sifra_Art, Kolicina, Cena)" & _
                        " VALUES (@Sifra_Art, @Kolicina, @Cena)"
                sComm.Parameters.Clear()
                sComm.Parameters.AddWithValue("@Sifra_Art", ObjVoStr(drLanveNex("Sifra_Art")))
                sComm.Parameters.AddWithValue("@Kolicina", drLanveNex("Kolicina"))
                sComm.Parameters.AddWithValue("@Cena", drLanveNex("cena"))
                sComm.ExecuteNonQuery()
            Loop
        End With

        Finally
            ' The reader and the remote connection are closed whether or not the copy finishes,
            ' but an exception from reading or inserting still reaches the caller.
            If drLanveNex IsNot Nothing Then drLanveNex.Close()
            sCn.Close()
        End Try

        Return True
    End Function


    Private Sub txtorged_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtOrgEd.Validating
        ' Trimming on validation keeps surrounding spaces out of the code that later lookups use.
        txtOrgEd.Text = Trim(txtOrgEd.Text)
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()

        Dim vrPod As Boolean = True
        Dim vrRaz As DaNe = DaNe.Ne


        If optSamoRazliki.Checked = vrPod Then vrRaz = DaNe.Da


        ' Only KadeIzv, the trimmed unit code and the two check-box states reach the report; the
        ' option buttons are not passed.
        IzvFin.SporedbaTekCenaCenCena(KadeIzv, txtOrgEd.Text.Trim, chSamoSoZal.Checked, chSamoRazliki.Checked)

    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' Four entries with the first left empty; the other three are menu keys returned to the
        ' base form.
        Dim deflevo(3) As String

        deflevo(0) = ""
        deflevo(1) = "a-CenGrOrg"
        deflevo(2) = "a-ceni_po_grorged"
        deflevo(3) = "a-sporedba"

        Return deflevo

    End Function


End Class
