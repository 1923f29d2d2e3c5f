''' <summary>
''' Two parameter forms built on ObrOpst; each overrides the base hooks for layout (NacrtajEkran),
''' load-time setup (DrugoLoad) and running the job (IzvrsiObrabotka). ObrPocNalGLK checks that an
''' existing order with code 999 belongs to the entered year and has no entries yet. It then reads
''' per-account rows from sp_NapraviPocNalGLK for the previous year, nets debit against credit, and
''' saves each non-zero row into that order through SrvGlk.AzStavka. ObrPlanRabPoOperVoReal runs
''' sp_PrenosPlanRabPoOperVoReal for one unit and date inside a transaction. It then passes the
''' returned document number to MeniAktSite.MeniAkt.
''' </summary>
Public Class ObrPocNalGLK
    Inherits ObrOpst
    ''' <summary>
    ''' One row returned by sp_NapraviPocNalGLK, in local (Dolzi/Pobaruva) and Dev_ amounts;
    ''' Sifra_Div stays empty unless the divisions flag is "D".
    ''' </summary>
    Private Structure GStavki
        Dim Sifra_OE As String
        Dim Kto_Anal As String
        Dim KojaVal As String
        Dim Dolzi As Decimal
        Dim Pobaruva As Decimal
        Dim Dev_Dolzi As Decimal
        Dim Dev_Pobaruva As Decimal
        Dim Sifra_Div As String
    End Structure

    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Both values are read from TekParam once, when the form is constructed; bDaliDivizii is only
    ''' ever compared with "D".
    ''' </summary>
    Private MojDefOe As String = TekParam.ZemiStr("glk_def_oe_anf")
    Private bDaliDivizii As String = TekParam.ZemiStr("dalidivizii")

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        txtSifNal = New TugaSifra("TipNal", 3, lblImeNal, GreskaProv)
        txtBrNal = New NumTextBox("0+")
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return "PO^ETEN NALOG - GLK"
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-genpocnalglk", TocnaVisina, TekProm.fontTekNum, 9, 680)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)

        NovGroup(grboxOsn)
        DodPole("m-godina", 8, lblZaGod, txtZaGod)
        DodPoleOpis("m-knizivonal", 3, lblSifNal, txtSifNal, lblImeNal, 8)
        DodPoleDesno("prazen", 6, lblBrNal, txtBrNal)

        ZavrsiGroup(624)

        NovContainer(pnlDesen)

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        lblZaGod.Text = resTek.GetStrRob("m-za") & " " & lblZaGod.Text
        txtZaGod.Text = Date.Today.Year.ToString
        lblBrNal.Text = "/"
        ' The order code is fixed to 999 and locked, matching the literal "999" that VnesiNalog
        ' passes to SrvGlk.AzStavka, so the user only picks the order number.
        txtSifNal.Text = "999"
        txtSifNal.Enabled = False
        lblBrNal.Left = lblBrNal.Left - 80
        lblBrNal.Width = lblBrNal.Width - 70
        txtBrNal.Left = txtBrNal.Left - 150
        grboxOsn.Width = grboxOsn.Width - 190
        ActiveControl = txtBrNal
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 580
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        ' The button is disabled while the checks and posting run and re-enabled afterwards,
        ' whatever the outcome.
        cmdObrabotka.Enabled = False
        Dim DatNal As Date
        ' Proverki fills DatNal with the date of the existing order; every posted entry uses that
        ' date.
        If Proverki(DatNal) Then
            TekstPoraki.Text = ""
            VnesiNalog(DatNal)
        Else
            TekstPoraki.BackColor = Color.Red
        End If
        cmdObrabotka.Enabled = True
        ActiveControl = cmdKraj
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ActiveControl = cmdKraj
    End Sub

    Private Sub VnesiNalog(ByVal DatNal As Date)
        Dim Pr As SqlClient.SqlCommand
        Dim RamDolzi, RamPobar, DevRamDolzi, DevRamPobar As Decimal
        Dim brgreski, brvnestav, redbr As Integer
        ' Stav starts with 201 slots (indexes 0 to 200) and grows in steps of 100 while rows are
        ' read.
        Dim MaxBrStav As Integer = 200
        Dim Citac As SqlClient.SqlDataReader = Nothing
        Dim Stav(MaxBrStav) As GStavki
        Dim ex As Exception, vnesen As SrvGlk.RezAzStavkaGlk

        TekstPoraki.Text = ""
        TekstPoraki.BackColor = Color.White
        Pr = New SqlClient.SqlCommand
        Try
            With Pr
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_NapraviPocNalGLK"
                .Parameters.Clear()
                ' The procedure is asked for the year before the entered one, e.g. 2024 sends
                ' 2023; a non-numeric year makes Convert.ToInt16 throw, which the Catch below
                ' reports as a calculation error.
                .Parameters.Add(New SqlClient.SqlParameter("@Godina", Convert.ToInt16(txtZaGod.Text) - 1))
                ' Without the flag the parameter is not sent at all, so the procedure uses its own
                ' handling for a missing @DaliDivizii.
                If bDaliDivizii = "D" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@DaliDivizii", "D"))
                End If

                Citac = Pr.ExecuteReader
                ' Starting at -1 makes the first row land in index 0 and leaves redbr equal to the
                ' last used index after the loop.
                redbr = -1
                While Citac.Read
                    redbr = redbr + 1
                    ' Example: the 202nd row gives redbr 201 > 200, so the array is resized to 300
                    ' while keeping the 201 rows already read.
                    If redbr > MaxBrStav Then
                        MaxBrStav = MaxBrStav + 100
                        ReDim Preserve Stav(MaxBrStav)
                    End If
                    Stav(redbr).Kto_Anal = ObjVoStr(Citac("Kto_Anal"))
                    Stav(redbr).Sifra_OE = ObjVoStr(Citac("Sifra_OE"))
                    Stav(redbr).KojaVal = ObjVoStr(Citac("KojaVal"))
                    Stav(redbr).Dolzi = ObjVoDec(Citac("Dolzi"))
                    Stav(redbr).Pobaruva = ObjVoDec(Citac("Pobaruva"))
                    Stav(redbr).Dev_Dolzi = ObjVoDec(Citac("Dev_Dolzi"))
                    Stav(redbr).Dev_Pobaruva = ObjVoDec(Citac("Dev_Pobaruva"))
                    If bDaliDivizii = "D" Then
                        Stav(redbr).Sifra_Div = ObjVoStr(Citac("Sifra_Div"))
                    Else
                        Stav(redbr).Sifra_Div = ""
                    End If
                End While
                Citac.Close()
            End With
        Catch ex
            If Citac IsNot Nothing AndAlso Not Citac.IsClosed Then Citac.Close()
            TekstPoraki.Text = "Greska vo presmetka na poc.nal."
            TekstPoraki.BackColor = Color.Red
            Exit Sub
        End Try
        ' The array is trimmed to the rows actually read; with no rows redbr is still -1, the
        ' array becomes empty and the loop below posts nothing, yet the summary reports 0 entries
        ' as success.
        MaxBrStav = redbr
        ReDim Preserve Stav(MaxBrStav)

        Try
            For redbr = 0 To MaxBrStav
                ' The side is chosen by the local amounts only; e.g. Dolzi 500 and Pobaruva 200
                ' give RamDolzi 300 and RamPobar 0. The foreign amounts are netted on that same
                ' side, so they can come out negative. Equal local amounts fall to the credit
                ' branch with RamPobar 0.
                If Stav(redbr).Dolzi > Stav(redbr).Pobaruva Then
                    RamDolzi = Stav(redbr).Dolzi - Stav(redbr).Pobaruva
                    RamPobar = 0
                    DevRamDolzi = Stav(redbr).Dev_Dolzi - Stav(redbr).Dev_Pobaruva
                    DevRamPobar = 0
                Else
                    RamDolzi = 0
                    RamPobar = Stav(redbr).Pobaruva - Stav(redbr).Dolzi
                    DevRamDolzi = 0
                    DevRamPobar = Stav(redbr).Dev_Pobaruva - Stav(redbr).Dev_Dolzi
                End If
                ' Rows whose four netted amounts are all zero are skipped, but redbr is still
                ' passed as the item number, so saved item numbers can have gaps.
                If (RamDolzi <> 0) Or (RamPobar <> 0) Or (DevRamDolzi <> 0) Or (DevRamPobar <> 0) Then
                    vnesen = SrvGlk.AzStavka("999", txtBrNal.Text, DatNal, redbr, Stav(redbr).Kto_Anal, DatNal, "0", _
                               "", Stav(redbr).Sifra_OE, "", RamDolzi.ToString, RamPobar.ToString, "po~. sost.", "P", "N", _
                               0, 0, "", "", Stav(redbr).KojaVal, "0", DevRamDolzi.ToString, DevRamPobar.ToString, Nothing, "", Stav(redbr).Sifra_Div, "", "")
                    ' Each failed row is counted and named by account in the message box, and the
                    ' loop continues with the next row.
                    If vnesen = SrvGlk.RezAzStavkaGlk.Zacuvano Then
                        brvnestav = brvnestav + 1
                    Else
                        brgreski = brgreski + 1
                        TekstPoraki.BackColor = Color.LightPink
                        TekstPoraki.Text = TekstPoraki.Text & "NE E VNESEN STAV ZA KONTO " & Stav(redbr).Kto_Anal & _
                                            vbNewLine
                    End If
                End If
            Next
            ' The summary counts only rows SrvGlk.AzStavka reported as Zacuvano; skipped zero rows
            ' are in neither count.
            TekstPoraki.Text = TekstPoraki.Text & "VNESENI SE " & brvnestav.ToString & " STAVKI " & _
                                vbNewLine
            If brgreski > 0 Then
                TekstPoraki.Text = TekstPoraki.Text & "POSTAPKATA ZAVRSI SO PROBLEMI"
            Else
                TekstPoraki.Text = TekstPoraki.Text & resTek.GetStrRob("uspesno")
            End If
        Catch ex
            TekstPoraki.Text = resTek.GetStrRob("neuspesno")
            TekstPoraki.BackColor = Color.Red
            TekstPoraki.ForeColor = Color.Black
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the order exists, its date falls in the entered year, and GStav has
    ''' no rows for it; the order date is handed back through Datum_Nal.
    ''' </summary>
    Private Function DajPodZaNalog(ByRef Datum_Nal As Date) As Boolean
        Dim Rezultat As Greski
        Dim pbdoc As BazaNalozi
        Dim prnal As SqlClient.SqlCommand
        Dim vnesen As Boolean
        Dim citac As SqlClient.SqlDataReader
        Dim ZaGod As Short

        pbdoc = New BazaNalozi
        With pbdoc
            .Sifra_Nal = txtSifNal.Text
            .Broj_Nal = TxtVoInt(txtBrNal.Text)
            If .Podigni(True, PodigniOpcii.Postoecki, Rezultat) = False Then
                TekstPoraki.Text = "NE POSTOI NALOGOT " & txtSifNal.Text & "/" & txtBrNal.Text
                Return False
            Else
                Datum_Nal = .Datum_Nal
            End If
        End With

        ' A year that does not parse as Short also fails here, with the same message as a year
        ' mismatch.
        If Not Short.TryParse(txtZaGod.Text, ZaGod) OrElse Datum_Nal.Year <> ZaGod Then
            TekstPoraki.Text = "NALOGOT " & txtSifNal.Text & "/" & txtBrNal.Text & " NE E ZA " & _
                               txtZaGod.Text
            Return False
        End If

        vnesen = False
        prnal = New SqlClient.SqlCommand
        With prnal
            .Connection = cn
            .CommandType = CommandType.Text
            ' Both keys are converted with TxtVoInt, so this count targets the same code/number
            ' pair that BazaNalozi was loaded with.
            .CommandText = "SELECT Count(*) FROM GStav WHERE Sifra_Nal=@Sifra_Nal AND Broj_Nal=@Broj_Nal"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", TxtVoInt(txtSifNal.Text)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal", TxtVoInt(txtBrNal.Text)))
            citac = .ExecuteReader
        End With
        If citac.Read Then
            If ObjVoInt(citac(0)) > 0 Then vnesen = True
        End If
        citac.Close()
        If vnesen Then
            TekstPoraki.Text = "NALOGOT " & txtSifNal.Text & "/" & txtBrNal.Text & " VEKE IMA KNIZENJA" _
                                & " - PROBAJTE VO DRUG NALOG"

            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The checks run in this order: the order number and year must be filled in before
    ''' DajPodZaNalog queries the database.
    ''' </summary>
    Private Function Proverki(ByRef DatNal As Date) As Boolean
        If txtBrNal.Text = "" Then
            TekstPoraki.Text = "VNESETE BROJ NA NALOG"
            Return False
        End If
        If txtZaGod.Text = "" Then
            TekstPoraki.Text = "VNESETE ZA KOJA GODINA PRAVIME POCETNA SOSTOJBA"
            Return False
        End If

        If Not DajPodZaNalog(DatNal) Then
            Return False
        End If

        Return True
    End Function

End Class

''' <summary>
''' Form that asks for a unit and a date, runs the transfer procedure in one transaction and closes
''' itself once the document is created.
''' </summary>
Public Class ObrPlanRabPoOperVoReal
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        txtOrgEd = New TugaSifra("OrgEd", 4, lblImeOrgEd, GreskaProv, True)
        txtDat = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        InitializeComponent()
    End Sub
    Protected Overrides Function ImeObrabotka() As String
        Return "PRENOS NA PLAN VO REALIZACIJA"
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function
    Protected Overrides Function DaliMozePak() As Boolean
        Return True
    End Function
    Protected Overrides Sub NacrtajEkran()
        OpstiPodatociForma("meni-rpopis", 430, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.8)
        DodPoleOpisMe("p-OE", 4, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe("datum", 8, lblDat, txtDat)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        ' The form is positioned manually at the top-left corner of the screen.
        StartPosition = FormStartPosition.Manual
        Location = New Point(0, 0)

        ActiveControl = txtOrgEd
        Dim kursiven As New Font(TekProm.fontTekNum, 10)
        TekstPoraki.Font = kursiven

    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 510
    End Function
    Protected Overrides Sub IzvrsiObrabotka()
        ' The form is disposed only on success; on failure it stays open with the error text
        ' shown.
        If CistoPrezemi() Then
            Me.Dispose()
        End If
    End Sub

    Private Function CistoPrezemi() As Boolean
        Dim BrDokVka As Integer
        Dim Pr As New SqlClient.SqlCommand
        Dim tranSql As SqlClient.SqlTransaction = Nothing

        BrDokVka = 0
        Try
            ' The transaction is begun on the shared connection cn, and the command is attached to
            ' it through .Transaction, which SqlClient requires while a transaction is open on
            ' that connection.
            tranSql = cn.BeginTransaction
            With Pr
                .Connection = cn
                .CommandType = CommandType.Text
                .CommandType = CommandType.StoredProcedure
                .Transaction = tranSql
                .CommandText = "sp_PrenosPlanRabPoOperVoReal"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", txtOrgEd.Text.Trim))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum", ObjVoDate(txtDat.Value)))
                ' @Broj_Dok is an output parameter that the procedure fills with the number of the
                ' created document.
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", SqlDbType.Int))
                .Parameters("@Broj_Dok").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
            End With
            tranSql.Commit()

            ' The output value is read after ExecuteNonQuery has completed; it is only available
            ' once the command has run.
            BrDokVka = ObjVoInt(Pr.Parameters("@Broj_Dok").Value)

            TekstPoraki.Text = resTek.GetStrRob("m-vnesendok") & ":  " & txtOrgEd.Text & "/" _
                                  & ObjVoStr(BrDokVka)

            ' The trimmed unit code and the new document number are passed to MeniAktSite.MeniAkt
            ' under the key "a-rab-oper-real2".
            MeniAktSite.MeniAkt("a-rab-oper-real2", txtOrgEd.Text.Trim, ObjVoStr(BrDokVka), Nothing, Nothing)

            CistoPrezemi = True
        Catch ex As Exception
            ' After Commit the transaction no longer has a Connection, so an exception raised
            ' after commit, e.g. inside MeniAkt, skips the rollback; the saved document remains,
            ' yet the function returns False.
            If tranSql IsNot Nothing AndAlso tranSql.Connection IsNot Nothing Then tranSql.Rollback()
            TekstPoraki.Text = resTek.GetStrRob("gresvnes") & vbNewLine & ObjVoStr(ex)
            CistoPrezemi = False
        End Try
    End Function

End Class
