' Copies customer, customer site, stock movement and financial data from SQL Server queries into a
' Jet database in one long run that reports its progress in the message box. IzvrsiObrabotka runs
' four stages in a fixed order, and each stage fills the shared parallel ArrayLists from a reader
' on cn and then writes them through the OleDb connection. The customer and site stages first load
' the existing key pairs of pivara_komintenti into Dupl, and then choose UPDATE or INSERT for each
' row through PostoiZapis. The stock movement and finance stages delete the chosen date range and
' insert it again. IscistiArr resets the lists between stages, Javi writes timestamped progress
' lines, and SrediText turns each value into a quoted literal for the statements.
Imports System.Data.SqlClient
Imports System.Data.OleDb

''' <summary>
''' A processing form built on the base class. NacrtajEkran lays out the inputs, DrugoLoad fills in
''' the default OE code, and IzvrsiObrabotka does the whole transfer when the user starts it.
''' </summary>
Public Class ObrPiv

    ''' <summary>
    ''' Its container is set to the form in NacrtajEkran.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider()

    Dim lblDatumOd As New Label
    Dim lblDatumDo As New Label
    ''' <summary>
    ''' The start date serves two purposes: it filters customers added or changed on or after it,
    ''' and it opens the date range for the stock movement and finance stages.
    ''' </summary>
    Dim WithEvents txtDatumOd As New DatumTextBox
    Dim WithEvents txtDatumDo As New DatumTextBox
    Dim WithEvents txtTekstPoraki As New OpstTextMultBox("")
    ''' <summary>
    ''' Opened at the start of IzvrsiObrabotka. It is closed when a read stage fails and at the
    ''' normal end of the run.
    ''' </summary>
    Dim oledbkon As OleDbConnection

    ''' <summary>
    ''' These lists run in parallel: index i in every list refers to the same source row. Each stage
    ''' fills only the lists it needs, so all lists that stage reads must get one Add per row.
    ''' </summary>
    Dim aSifra_Kup As New ArrayList
    Dim aImeKup As New ArrayList
    Dim aAdresa As New ArrayList
    Dim aSMesto As New ArrayList
    Dim aTipKup As New ArrayList
    Dim aRok_Dosp As New ArrayList
    Dim aTelefon As New ArrayList
    Dim aSopstvenik As New ArrayList
    Dim aAktiven As New ArrayList
    Dim aSifra_Pat As New ArrayList

    Dim aSifra_Obj As New ArrayList
    Dim aImeObj As New ArrayList

    Dim aAlt_Sifra As New ArrayList
    Dim aDatum_Dok As New ArrayList
    Dim aVlIzl As New ArrayList
    Dim aKolic As New ArrayList
    Dim aSifra_oe As New ArrayList
    Dim aSifra_Dok As New ArrayList
    Dim aBroj_Dok As New ArrayList
    Dim aDatum_Valuta As New ArrayList
    Dim aDolzi As New ArrayList
    Dim aPobaruva As New ArrayList
    Dim aSifra_Mest As New ArrayList
    Dim aOpis As New ArrayList
    Dim aOpis2 As New ArrayList

    Dim lblSifra_Oe As New Label
    Dim lblImeOe As New Label
    Dim WithEvents txtSifra_Oe As New OpstTextBox

    ''' <summary>
    ''' Holds the (Komintent_Sifra, Komintent_Podsifra) pairs already in pivara_komintenti.
    ''' PostoiZapis uses it to choose between UPDATE and INSERT.
    ''' </summary>
    Dim Dupl As New Duplikati

    ''' <summary>
    ''' Passes an empty first argument and the option string to the base form before building the
    ''' designer controls.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Lays out three fields in one ungrouped container on the left panel: the OE code with a
    ''' description label, then the start date and the end date.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        Me.OpstiPodatociForma("prazen", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        Me.NovContainer(Me.pnlLev)
        Me.NovBezGroup()

        Me.NadoluTekMe(0.1F)

        Me.DodPoleOpisMe("m-SifOE", 15, lblSifra_Oe, txtSifra_Oe, lblImeOe, 30)
        Me.DodPoleMe("m-datod", 10, lblDatumOd, txtDatumOd)
        Me.DodPoleMe("m-datdo", 10, lblDatumDo, txtDatumDo)

        Me.ZavrsiNovBezGroup()
        Me.DefContainer()
    End Sub
    Protected Overrides Function ImeObrabotka() As String
        Return "PRENOS NA PODATOCI ZA PIVARA"
    End Function

    ''' <summary>
    ''' Sets up the message box and loads the default OE code list from the OrgZaPrenSkPiv
    ''' parameter.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Height = 250
        Me.ActiveControl = txtDatumOd

        TekstPoraki.Font = New Font("Arial", 10)

        lblSifra_Oe.BorderStyle = BorderStyle.FixedSingle
        lblImeOe.BorderStyle = BorderStyle.FixedSingle

        Try
            txtSifra_Oe.Text = TekParam.ZemiStr("OrgZaPrenSkPiv")

            If txtSifra_Oe.Text <> "" Then
                Me.ActiveControl = txtDatumOd
            End If
        Catch ex As Exception
            Dim a As Exception = ex
            Return
        End Try

    End Sub
#Region " SUBS "
    ''' <summary>
    ''' With Novo True it replaces the whole log with one timestamped line. With Novo False it
    ''' appends the text and a line break with no timestamp. The timestamp parts are not zero
    ''' padded, so 9:05:03 shows as [9:5:3].
    ''' </summary>
    Private Sub Javi(ByVal Sto As String, ByVal Novo As Boolean)
        Dim Vrem As String = "[" & System.DateTime.Now.Hour.ToString & ":" & System.DateTime.Now.Minute.ToString & ":" & System.DateTime.Now.Second.ToString & "] "
        If Novo Then
            TekstPoraki.Text = Vrem & Sto & vbCrLf
        Else
            TekstPoraki.Text &= Sto & vbCrLf
        End If
        ' Moves the caret to the end so the newest line stays in view. DoEvents then repaints the
        ' box while the long loops keep the UI thread busy.
        TekstPoraki.Select(TekstPoraki.Text.Length - 1, 0)

        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Appends a timestamp and the text with no line break. A following Javi(..., False) finishes
    ''' the same line, so "[9:5:3] Se povrzuvam..." becomes "[9:5:3] Se povrzuvam...OK".
    ''' </summary>
    Private Sub Javi(ByVal Sto As String)
        Dim Vrem As String = "[" & System.DateTime.Now.Hour.ToString & ":" & System.DateTime.Now.Minute.ToString & ":" & System.DateTime.Now.Second.ToString & "] "
        TekstPoraki.Text &= Vrem & Sto
        TekstPoraki.Select(TekstPoraki.Text.Length - 1, 0)

        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Empties every parallel list and Dupl. Each stage calls it first, so the row counts and the
    ''' indexes only cover that stage's query.
    ''' </summary>
    Private Sub IscistiArr()
        aSifra_Kup.Clear()
        aImeKup.Clear()
        aAdresa.Clear()
        aSMesto.Clear()
        aTipKup.Clear()
        aRok_Dosp.Clear()
        aTelefon.Clear()
        aSopstvenik.Clear()
        aAktiven.Clear()
        aSifra_Pat.Clear()

        aSifra_Obj.Clear()
        aImeObj.Clear()

        aAlt_Sifra.Clear()
        aDatum_Dok.Clear()
        aVlIzl.Clear()
        aKolic.Clear()
        aSifra_oe.Clear()
        aSifra_Dok.Clear()
        aBroj_Dok.Clear()
        aDatum_Valuta.Clear()
        aDolzi.Clear()
        aPobaruva.Clear()

        aSifra_Mest.Clear()
        aOpis.Clear()
        aOpis2.Clear()

        Dupl.Iscisti()
    End Sub

    ''' <summary>
    ''' Runs the stages in order. A failed read shows a message, closes the Jet connection and
    ''' returns. A failed write transaction only logs the failure, and the run goes on to the next
    ''' stage.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Me.ActiveControl = TekstPoraki

        IscistiArr()

        ' Clears the log for this run and leaves only a timestamp line.
        Javi("", True)
        Javi("Se povrzuvam...")

        Try
            ' Opens the Jet database file at a fixed path. If this fails, the run button is
            ' disabled and nothing else is done.
            oledbkon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=C:\\IB\\Piv\\sfa.mdb")
            oledbkon.Open()
            Javi("OK", False)
        Catch ex As Exception
            Dim a As Exception = ex
            MsgBox("ObrPiv.DrugoLoad(...) -> Povrzuvanje so DBF " & vbCrLf & vbCrLf & a.Message, MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
            Javi("Neuspeshno povrzuvanje!", False)
            Me.cmdObrabotka.Enabled = False
            Return
        End Try

        Javi("Prezemanje na komintenti....")
        Try
            Dim SQLcmKomint As New SqlClient.SqlCommand
            With SQLcmKomint
                .Connection = cn
                ' Selects only customers added or changed on or after the start date. The end date
                ' plays no part in this stage.
                .CommandText = "SELECT Sifra_Kup, ImeKup, Adresa, SMesto, TipKup, Rok_Dosp, Telefon, Sopstvenik, Aktiven, Sifra_Pat FROM Komint " & _
                                "WHERE DodadenNa>='" & VoSqlDat(txtDatumOd.Value) & "' OR IzmenetNa>='" & VoSqlDat(txtDatumOd.Value) & "'"

                .CommandType = CommandType.Text
            End With
            Dim SQLdr As SqlClient.SqlDataReader = SQLcmKomint.ExecuteReader
            With SQLdr
                ' Stores the raw reader values, while the later stages store trimmed strings. The
                ' conversion to a string happens later, inside PostoiZapis and SrediText.
                Do While .Read
                    aSifra_Kup.Add(.Item("Sifra_Kup"))

                    aImeKup.Add(.Item("ImeKup"))
                    aAdresa.Add(.Item("Adresa"))
                    aSMesto.Add(.Item("SMesto"))
                    aTipKup.Add(.Item("TipKup"))
                    aRok_Dosp.Add(.Item("Rok_Dosp"))
                    aTelefon.Add(.Item("Telefon"))
                    aSopstvenik.Add(.Item("Sopstvenik"))
                    aAktiven.Add(.Item("Aktiven"))
                    aSifra_Pat.Add(.Item("Sifra_Pat"))
                Loop
                .Close()
            End With
            ' Appends the number of customers read to the "Prezemanje..." line.
            Javi(Konv.ObjVoStr(aSifra_Kup.Count), False)
        Catch ex As Exception
            Dim a As Exception = ex
            MsgBox("ObrPiv.IzvrsiObrabotka()" & vbCrLf & "Prezemanje od Komint" & vbCrLf & vbCrLf & "Greska: " & a.Message, MsgBoxStyle.OKOnly)
            Javi("Greska pri prezemanje od Komint!", True)
            oledbkon.Close()
            Return
        End Try

        Javi("Prezemanje na postoecki sifri...")
        Try

            Dim Iz As New OleDbCommand
            With Iz
                .Connection = oledbkon
                ' Loads every existing key pair, trimmed, so that PostoiZapis compares against the
                ' stored keys without padding.
                .CommandText = "SELECT Komintent_Sifra, komintent_podsifra FROM pivara_komintenti"
                .CommandType = CommandType.Text
            End With
            Dim idr As OleDbDataReader = Iz.ExecuteReader
            With idr
                Do While .Read
                    Dupl.Dodaj(Konv.ObjVoStr(.Item("Komintent_Sifra")).Trim, Konv.ObjVoStr(.Item("Komintent_Podsifra")).Trim)
                Loop
                .Close()
            End With
        Catch ex As Exception
            Dim a As Exception = ex
            MsgBox("Prezemanje na postoecki shifri" & vbCrLf & "----------------" & vbCrLf & a.Message, MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
            oledbkon.Close()
            Return
        End Try
        Javi(Konv.ObjVoStr(Dupl.BrElem), False)


        'azuriranje ili dodavanje
        Try
            ' Writes every customer in one transaction. A statement that fails shows its message
            ' and SQL, the loop goes on, and the commit keeps the statements that succeeded.
            Dim OleDBtransakcija As OleDbTransaction = oledbkon.BeginTransaction
            Dim OleDBnaredba As OleDbCommand = oledbkon.CreateCommand
            OleDBnaredba.Transaction = OleDBtransakcija
            Dim SQNaredba As String
            Dim SQLred As Integer

            Javi(vbCrLf & "Po`etok na prenosot...", False)
            Javi(vbCrLf & "---------------------------", False)
            Dim Novi, Menuvani As Integer
            Dim i As Integer
            For i = 0 To aSifra_Kup.Count - 1
                ' Customers themselves are stored with sub-code '000'. Example: if the pair
                ' ("125","000") was loaded into Dupl, customer 125 gets an UPDATE; if not, it gets
                ' an INSERT.
                If PostoiZapis(Konv.ObjVoStr(aSifra_Kup(i)), "000") Then
                    'pronajden zapis
                    SQNaredba = "UPDATE pivara_komintenti SET "
                    ' The two-argument SrediText changes ' to ` and cuts the text to the column
                    ' width, so Naziv keeps at most 70 characters.
                    SQNaredba &= "Naziv=" & SrediText(aImeKup(i), 70) & ", "
                    SQNaredba &= "Adresa=" & SrediText(aAdresa(i), 40) & ", "
                    SQNaredba &= "Mesto= " & SrediText(aSMesto(i), 30) & ", "
                    SQNaredba &= "Kanal=" & SrediText(aTipKup(i), 5) & ", "
                    ' The one-argument SrediText doubles quotes and never shortens the text, so
                    ' numeric values also go in quoted, for example '30'.
                    SQNaredba &= "Kreditni_Denovi=" & SrediText(aRok_Dosp(i)) & ", "
                    SQNaredba &= "telefon=" & SrediText(aTelefon(i), 20) & ", "
                    SQNaredba &= "Sopstvenik=" & SrediText(aSopstvenik(i), 70) & ", "
                    SQNaredba &= "Aktiven=" & SrediText(aAktiven(i)) & ", "
                    ' The same Sifra_Pat value goes into all three distributor columns.
                    SQNaredba &= "Sifra_na_distributer_BAP=" & SrediText(aSifra_Pat(i)) & ", "
                    SQNaredba &= "Sifra_na_distributer_PIVO=" & SrediText(aSifra_Pat(i)) & ", "
                    SQNaredba &= "Sifra_na_distributer=" & SrediText(aSifra_Pat(i))
                    SQNaredba &= " WHERE Komintent_Sifra= " & SrediText(aSifra_Kup(i)) & " AND Komintent_Podsifra='000'"
                    ' SQLred counts UPDATEs and Novi counts INSERTs. Both are reported after the
                    ' commit.
                    SQLred += 1
                Else
                    'nov zapis
                    SQNaredba = " INSERT INTO pivara_komintenti (Komintent_Sifra, Komintent_Podsifra, Naziv, Adresa, Mesto, Kanal, Kreditni_Denovi, telefon, Sopstvenik, Aktiven, Sifra_na_distributer_BAP, Sifra_na_distributer_PIVO, Sifra_na_distributer) VALUES (" _
                        & SrediText(aSifra_Kup(i)) & ", '000', " _
                        & SrediText(aImeKup(i), 70) & ", " _
                        & SrediText(aAdresa(i), 40) & ", " _
                        & SrediText(aSMesto(i), 30) & ", " _
                        & SrediText(aTipKup(i), 5) & ", " _
                        & SrediText(aRok_Dosp(i)) & ", " _
                        & SrediText(aTelefon(i), 20) & ", " _
                        & SrediText(aSopstvenik(i), 70) & ", " _
                        & SrediText(aAktiven(i)) & ", " _
                        & SrediText(aSifra_Pat(i)) & ", " _
                        & SrediText(aSifra_Pat(i)) & ", " _
                        & SrediText(aSifra_Pat(i)) & ") "
                    Novi += 1
                End If
                OleDBnaredba.CommandText = SQNaredba
                Try
                    OleDBnaredba.ExecuteNonQuery()
                Catch s As Exception
                    ' Shows the exact statement that failed, so the row can be found. The loop
                    ' then goes on with the next customer.
                    MsgBox(s.Message & vbCrLf & vbCrLf & vbCrLf & SQNaredba)
                End Try
            Next
            OleDBtransakcija.Commit()

            Javi(vbCrLf & "---------------------------", False)
            Javi("Novi zapisi: " & Konv.ObjVoStr(Novi) & vbTab & "Izmeneti: " & Konv.ObjVoStr(SQLred), False)

        Catch ex As OleDbException
            MsgBox(ex.Message)
            TekstPoraki.Text &= vbCrLf & "Povrzuvanjeto NE e uspesno"
            Application.DoEvents()
        End Try

        Javi("Azuriranje na novata sostojba....")
        ' Clears Dupl as well as the lists, then reloads the keys. This lets the site stage see
        ' the customer rows just inserted, without holding duplicate pairs from the first load.
        IscistiArr()
        Try
            Dim Iz As New OleDbCommand
            Dim i As Integer = 0
            With Iz
                .Connection = oledbkon
                .CommandText = "SELECT komintent_sifra, komintent_podsifra FROM pivara_komintenti"
                .CommandType = CommandType.Text
            End With
            Dim idr As OleDbDataReader = Iz.ExecuteReader
            With idr
                Do While .Read
                    Dupl.Dodaj(Konv.ObjVoStr(.Item("komintent_sifra")).Trim, Konv.ObjVoStr(.Item("komintent_podsifra")).Trim)
                    ' Counts the rows read, which gives the new size of the table for the log.
                    i += 1
                Loop
                .Close()
            End With
            Javi("Nova Sostojba:" & Konv.ObjVoStr(i) & " zapisi.", False)
        Catch ex As Exception
            MsgBox("Prezemanje na nova Sostojba" & vbCrLf & "----------------" & vbCrLf & ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
            oledbkon.Close()
            Return
        End Try

        Javi("Prezemanje na objekti....")
        Try
            Dim SQLcmkObjekti As New SqlClient.SqlCommand
            With SQLcmkObjekti
                .Connection = cn
                ' Reads only sites with Sifra_Obj above 0, for customers changed since the start
                ' date. Rok_Dosp and Sifra_Pat come from the owning Komint row through the join.
                .CommandText = "SELECT O.Sifra_Kup, O.Sifra_Obj, O.ImeObj, O.Adresa, O.SMesto, O.TipKup, K.Rok_Dosp, O.Telefon, K.Sifra_Pat " & _
                    "From kobjekti O INNER JOIN Komint K ON O.Sifra_Kup=K.Sifra_Kup Where O.Sifra_Obj > 0 " & _
                    "AND O.Sifra_Kup IN (SELECT Sifra_Kup FROM Komint WHERE DodadenNa>='" & VoSqlDat(txtDatumOd.Value) & "' OR IzmenetNa>='" & VoSqlDat(txtDatumOd.Value) & "')"

                .CommandType = CommandType.Text
            End With
            Dim SQLdr As SqlClient.SqlDataReader = SQLcmkObjekti.ExecuteReader
            With SQLdr
                Do While .Read
                    aSifra_Kup.Add(Konv.ObjVoStr(.Item("Sifra_Kup")).Trim)
                    aSifra_Obj.Add(Konv.ObjVoStr(.Item("Sifra_Obj")).Trim)
                    aImeObj.Add(Konv.ObjVoStr(.Item("ImeObj")).Trim)
                    aAdresa.Add(Konv.ObjVoStr(.Item("Adresa")).Trim)
                    aSMesto.Add(Konv.ObjVoStr(.Item("SMesto")).Trim)
                    aTipKup.Add(Konv.ObjVoStr(.Item("TipKup")).Trim)
                    aRok_Dosp.Add(Konv.ObjVoStr(.Item("Rok_Dosp")).Trim)
                    aTelefon.Add(Konv.ObjVoStr(.Item("Telefon")).Trim)
                    aSifra_Pat.Add(Konv.ObjVoStr(.Item("Sifra_Pat")).Trim)
                Loop
                .Close()
            End With
            Javi(Konv.ObjVoStr(aSifra_Kup.Count), False)
        Catch ex As Exception
            Dim a As Exception = ex
            MsgBox("ObrPiv.IzvrsiObrabotka()" & vbCrLf & "Prezemanje od Objekti" & vbCrLf & vbCrLf & "Greska: " & a.Message, MsgBoxStyle.OKOnly)
            Javi("Greska pri prezemanje od objekti!", True)
            oledbkon.Close()
            Return
        End Try

        Javi("OK", False)

        'azuriranje ili dodavanje
        Try
            Dim OleDBtransakcija As OleDbTransaction = oledbkon.BeginTransaction
            Dim OleDBnaredba As OleDbCommand = oledbkon.CreateCommand
            OleDBnaredba.Transaction = OleDBtransakcija
            Dim SQNaredba As String
            Dim SQLred As Integer

            Javi(vbCrLf & "Po`etok na prenosot...", False)
            Javi(vbCrLf & "---------------------------", False)
            Dim Novi, Menuvani As Integer
            Dim i As Integer
            For i = 0 To aSifra_Kup.Count - 1
                ' Sites share the pivara_komintenti table with customers, and they are told apart
                ' by sub-code. Example: site 3 of customer 125 is updated only if the pair
                ' ("125","3") exists.
                If PostoiZapis(Konv.ObjVoStr(aSifra_Kup(i)), Konv.ObjVoStr(aSifra_Obj(i))) Then
                    'pronajden zapis
                    SQNaredba = "UPDATE pivara_komintenti SET " _
                        & "Komintent_Podsifra=" & SrediText(aSifra_Obj(i), 5) & ", " _
                        & "Naziv=" & SrediText(aImeObj(i), 70) & ", " _
                        & "Adresa=" & SrediText(aAdresa(i), 40) & ", " _
                        & "Mesto= " & SrediText(aSMesto(i), 30) & ", " _
                        & "Kanal=" & SrediText(aTipKup(i), 5) & ", " _
                        & "Kreditni_Denovi=" & SrediText(aRok_Dosp(i)) & ", " _
                        & "telefon=" & SrediText(aTelefon(i), 20) & ", " _
                        & "Sifra_na_distributer_BAP=" & SrediText(aSifra_Pat(i))
                    SQNaredba &= ", Sifra_na_distributer_PIVO=" & SrediText(aSifra_Pat(i))
                    SQNaredba &= " WHERE Komintent_Sifra= " & SrediText(aSifra_Kup(i)) & " AND Komintent_Podsifra=" & SrediText(aSifra_Obj(i))
                    ' Here the UPDATEs are counted in Menuvani, which the report at the end of
                    ' this stage prints.
                    Menuvani += 1
                Else
                    'nov zapis
                    SQNaredba = " INSERT INTO pivara_komintenti (Komintent_Sifra, Komintent_Podsifra, Naziv, Adresa, Mesto, Kanal, Kreditni_Denovi, telefon, Sifra_na_distributer_BAP, Sifra_na_distributer_PIVO) VALUES (" _
                        & SrediText(aSifra_Kup(i)) & ", " _
                        & SrediText(aSifra_Obj(i), 5) & ", " _
                        & SrediText(aImeObj(i), 70) & ", " _
                        & SrediText(aAdresa(i), 40) & ", " _
                        & SrediText(aSMesto(i), 30) & ", " _
                        & SrediText(aTipKup(i), 5) & ", " _
                        & SrediText(aRok_Dosp(i)) & ", " _
                        & SrediText(aTelefon(i), 20) & ", " _
                        & SrediText(aSifra_Pat(i)) & ", " _
                        & SrediText(aSifra_Pat(i)) & ") "
                    Novi += 1
                End If
                OleDBnaredba.CommandText = SQNaredba
                Try
                    OleDBnaredba.ExecuteNonQuery()
                Catch s As Exception
                    MsgBox(s.Message & vbCrLf & vbCrLf & vbCrLf & SQNaredba)
                End Try
            Next
            OleDBtransakcija.Commit()

            Javi(vbCrLf & "---------------------------", False)
            Javi("Novi zapisi: " & Konv.ObjVoStr(Novi) & vbTab & "Izmeneti: " & Konv.ObjVoStr(Menuvani), False)

        Catch ex As OleDbException
            MsgBox(ex.Message)
            TekstPoraki.Text &= vbCrLf & "Povrzuvanjeto NE e uspesno"
            Application.DoEvents()
        End Try


        Javi(vbCrLf & "Tabela Magacinsko....", False)
        ' Shows the first ten characters of each VoSqlDat result. The query below uses the same
        ' shortened values.
        Javi("Prezemanje na podatoci za datum od: " & VoSqlDat(txtDatumOd.Value).Substring(0, 10) & " do: " & VoSqlDat(txtDatumDo.Value).Substring(0, 10) & " ...")

        IscistiArr()
        Try
            Dim SQLcm As New SqlClient.SqlCommand
            With SQLcm
                .Connection = cn
                ' Joins document lines to their headers and to KatArt for Alt_Sifra. It filters on
                ' the header date and on the OE codes. SifriOeParametri adds its parameters to
                ' this same SQLcm while the text is being built, so the placeholders are bound
                ' when the command runs.
                .CommandText = "SELECT d.Sifra_Kup, d.Sifra_Obj, a.Alt_Sifra, s.Datum_Dok,  d.VlIzl, s.Kolic, d.Sifra_Pat " & _
                                "FROM stavr s  INNER JOIN dokr d ON s.DokrID=d.DokrID  INNER JOIN KatArt a ON s.Sifra_Art=a.Sifra_Art  " & _
                                "WHERE d.Datum_Dok >='" & VoSqlDat(txtDatumOd.Value).Substring(0, 10) & "' AND  " & _
                                "d.Datum_Dok <='" & VoSqlDat(txtDatumDo.Value).Substring(0, 10) & "' AND s.Sifra_Oe IN (" & SifriOeParametri(SQLcm) & ")"
                .CommandType = CommandType.Text
            End With
            Dim SQLdr As SqlClient.SqlDataReader = SQLcm.ExecuteReader
            With SQLdr
                Do While .Read
                    aSifra_Kup.Add(Konv.ObjVoStr(.Item("Sifra_Kup")).Trim)
                    aSifra_Obj.Add(Konv.ObjVoStr(.Item("Sifra_Obj")).Trim)
                    aAlt_Sifra.Add(Konv.ObjVoStr(.Item("Alt_Sifra")).Trim)
                    aDatum_Dok.Add(Konv.ObjVoStr(.Item("Datum_Dok")).Trim)
                    aVlIzl.Add(Konv.ObjVoStr(.Item("VlIzl")).Trim)
                    aKolic.Add(Konv.ObjVoStr(.Item("Kolic")).Trim)
                    aSifra_Pat.Add(Konv.ObjVoStr(.Item("Sifra_Pat")).Trim)
                Loop
                .Close()
            End With
            Javi(Konv.ObjVoStr(aSifra_Kup.Count), False)
        Catch ex As Exception
            Dim a As Exception = ex
            MsgBox("ObrPiv.IzvrsiObrabotka()" & vbCrLf & "Tabela Magacinsko" & vbCrLf & vbCrLf & "Greska: " & a.Message, MsgBoxStyle.OKOnly)
            Javi("Greska pri prezemanje od objekti!", True)
            oledbkon.Close()
            Return
        End Try

        ' The table is changed only when the source returned rows. An empty range leaves the
        ' existing pivara_magacinsko rows as they are.
        If aSifra_Kup.Count > 0 Then
            Javi("Brisenje na " & Konv.ObjVoStr(aSifra_Kup.Count) & " zapisi...")
            Try
                Dim OleDBtransakcija As OleDbTransaction = oledbkon.BeginTransaction
                Dim OleDBnaredba As OleDbCommand = oledbkon.CreateCommand
                OleDBnaredba.Transaction = OleDBtransakcija
                Dim SQNaredba As String
                Dim SQLred As Integer

                ' Uses Jet #...# date delimiters with the full VoSqlDat values. The range is
                ' cleared before it is written again, so running the same range twice replaces the
                ' rows instead of doubling them.
                SQNaredba = "DELETE FROM pivara_magacinsko WHERE datum BETWEEN #" & VoSqlDat(txtDatumOd.Value) & "# AND #" & VoSqlDat(txtDatumDo.Value) & "#"

                OleDBnaredba.CommandText = SQNaredba
                Try
                    SQLred = OleDBnaredba.ExecuteNonQuery()
                Catch s As Exception
                    MsgBox(s.Message & vbCrLf & vbCrLf & vbCrLf & SQNaredba)
                End Try
                ' The DELETE is committed in its own transaction, before the insert transaction
                ' starts.
                OleDBtransakcija.Commit()

                Javi("OK (" & Konv.ObjVoStr(SQLred) & " izbrisani)", False)
            Catch ex As OleDbException
                MsgBox(ex.Message)
                TekstPoraki.Text &= vbCrLf & "Povrzuvanjeto NE e uspesno"
                Application.DoEvents()
            End Try

            Try
                Dim OleDBtransakcija As OleDbTransaction = oledbkon.BeginTransaction
                Dim OleDBnaredba As OleDbCommand = oledbkon.CreateCommand
                OleDBnaredba.Transaction = OleDBtransakcija
                Dim SQNaredba As String

                Javi(vbCrLf & "Pocetok na prenosot...", False)
                Javi(vbCrLf & "---------------------------", False)
                Dim Novi, Menuvani As Integer
                Dim i As Integer
                For i = 0 To aSifra_Kup.Count - 1
                    ' Every stock movement row is written with sub-code '000'.
                    SQNaredba = " INSERT INTO pivara_magacinsko (Komintent_Sifra, Komintent_Podsifra, Artikal, Datum, Vlez, Izlez, distributer_magacin) VALUES (" _
                        & SrediText(aSifra_Kup(i)) & ", '000', " _
                        & SrediText(aAlt_Sifra(i)) & ", " _
                        & SrediText(aDatum_Dok(i)) & ", " _
                        & Konv.ObjVoStr(IIf(VlezIzlez(aVlIzl(i)), SrediText(aKolic(i)), "NULL")) & ", " _
                        & Konv.ObjVoStr(IIf(VlezIzlez(aVlIzl(i)), "NULL", SrediText(aKolic(i)))) & ", " _
                        & SrediText(aSifra_Pat(i)) & ") "
                    Novi += 1
                    OleDBnaredba.CommandText = SQNaredba
                    Try
                        OleDBnaredba.ExecuteNonQuery()
                    Catch s As Exception
                        MsgBox(s.Message & vbCrLf & vbCrLf & vbCrLf & SQNaredba)
                    End Try
                Next
                OleDBtransakcija.Commit()

                Javi(vbCrLf & "---------------------------", False)
                ' Menuvani is never incremented in this stage, which only inserts, so "Izmeneti"
                ' shows 0.
                Javi("Novi zapisi: " & Konv.ObjVoStr(Novi) & vbTab & "Izmeneti: " & Konv.ObjVoStr(Menuvani), False)

            Catch ex As OleDbException
                MsgBox(ex.Message)
                TekstPoraki.Text &= vbCrLf & "Povrzuvanjeto NE e uspesno"
                Application.DoEvents()
            End Try
        Else
            Javi("0 Zapisi, skokam...", False)
        End If

        Javi(vbCrLf & "Tabela Finansii....", False)
        Javi("Prezemanje na podatoci za datum od: " & VoSqlDat(txtDatumOd.Value).Substring(0, 10) & " do: " & VoSqlDat(txtDatumDo.Value).Substring(0, 10) & " ...")

        IscistiArr()
        Try
            Dim SQLcm As New SqlClient.SqlCommand
            With SQLcm
                .Connection = cn
                ' Reads anfindok rows with Sifra_Za=1 in the range, using the full VoSqlDat
                ' values. Datum_Valuta is Datum_Dok plus rok days, so a document with rok 30 falls
                ' due 30 days after its date.
                .CommandText = "SELECT Sifra_Kup, Sifra_Oe, Sifra_Dok, Broj_Dok, " & _
                                "Datum_Dok, DateAdd(day, rok,Datum_Dok) Datum_Valuta, " & _
                                "Dolzi, Pobaruva FROM anfindok WHERE Sifra_Za=1 AND Datum_Dok>='" & VoSqlDat(txtDatumOd.Value) & _
                                "' AND Datum_Dok <='" & VoSqlDat(txtDatumDo.Value) & "' AND Sifra_Oe IN (" & SifriOeParametri(SQLcm) & ")"
                .CommandType = CommandType.Text
            End With
            Dim SQLdr As SqlClient.SqlDataReader = SQLcm.ExecuteReader
            With SQLdr
                Do While .Read
                    aSifra_Kup.Add(Konv.ObjVoStr(.Item("Sifra_Kup")).Trim)
                    aSifra_oe.Add(Konv.ObjVoStr(.Item("Sifra_Oe")).Trim)
                    aSifra_Dok.Add(Konv.ObjVoStr(.Item("Sifra_Dok")).Trim)
                    aBroj_Dok.Add(Konv.ObjVoStr(.Item("Broj_Dok")).Trim)
                    aDatum_Dok.Add(Konv.ObjVoStr(.Item("Datum_Dok")).Trim)
                    aDatum_Valuta.Add(Konv.ObjVoStr(.Item("Datum_Valuta")).Trim)
                    aDolzi.Add(Konv.ObjVoStr(.Item("Dolzi")).Trim)
                    aPobaruva.Add(Konv.ObjVoStr(.Item("Pobaruva")).Trim)
                Loop
                .Close()
            End With
            Javi(Konv.ObjVoStr(aSifra_Kup.Count), False)
        Catch ex As Exception
            Dim a As Exception = ex
            MsgBox("ObrPiv.IzvrsiObrabotka()" & vbCrLf & "Tabela Finansiio" & vbCrLf & vbCrLf & "Greska: " & a.Message, MsgBoxStyle.OKOnly)
            Javi("Greska pri prezemanje od AnFinDok!", True)
            oledbkon.Close()
            Return
        End Try

        ' As in the stock stage, pivara_finansii is changed only when the source returned rows for
        ' the range.
        If aSifra_Kup.Count > 0 Then
            Javi("Brisenje na " & Konv.ObjVoStr(aSifra_Kup.Count) & " zapisi...")
            Try
                Dim OleDBtransakcija As OleDbTransaction = oledbkon.BeginTransaction
                Dim OleDBnaredba As OleDbCommand = oledbkon.CreateCommand
                OleDBnaredba.Transaction = OleDBtransakcija
                Dim SQNaredba As String
                Dim SQLred As Integer

                ' Clears the whole date range by datum_dokument, then rewrites it from the rows
                ' just read.
                SQNaredba = "DELETE FROM pivara_finansii WHERE datum_dokument BETWEEN #" & VoSqlDat(txtDatumOd.Value) & "# AND #" & VoSqlDat(txtDatumDo.Value) & "#"

                OleDBnaredba.CommandText = SQNaredba
                Try
                    SQLred = OleDBnaredba.ExecuteNonQuery()
                Catch s As Exception
                    MsgBox(s.Message & vbCrLf & vbCrLf & vbCrLf & SQNaredba)
                End Try
                OleDBtransakcija.Commit()

                Javi("OK (" & Konv.ObjVoStr(SQLred) & " izbrisani)", False)
            Catch ex As OleDbException
                MsgBox(ex.Message)
                TekstPoraki.Text &= vbCrLf & "Povrzuvanjeto NE e uspesno"
                Application.DoEvents()
            End Try

            Try
                Dim OleDBtransakcija As OleDbTransaction = oledbkon.BeginTransaction
                Dim OleDBnaredba As OleDbCommand = oledbkon.CreateCommand
                OleDBnaredba.Transaction = OleDBtransakcija
                Dim SQNaredba As String

                Javi(vbCrLf & "Pocetok na prenosot...", False)
                Javi(vbCrLf & "---------------------------", False)
                Dim Novi, Menuvani As Integer
                Dim i As Integer
                For i = 0 To aSifra_Kup.Count - 1
                    ' Broj_Dokument is built as oe-dok/broj. Each part goes through
                    ' TekProm.SrediSifra with widths 2, 3 and 2, and its quotes are doubled by
                    ' hand because the literal is written inline.
                    SQNaredba = " INSERT INTO pivara_finansii (Komintent_Sifra, Komintent_Podsifra, Broj_Dokument, Datum_dokument, datum_valuta, Iznos_dolzi, iznos_pobaruva) VALUES (" _
                        & SrediText(aSifra_Kup(i)) & ", '000', '" _
                        & TekProm.SrediSifra(Konv.ObjVoStr(aSifra_oe(i)), 2).Replace("'", "''") & "-" _
                        & TekProm.SrediSifra(Konv.ObjVoStr(aSifra_Dok(i)), 3).Replace("'", "''") & "/" _
                        & TekProm.SrediSifra(Konv.ObjVoStr(aBroj_Dok(i)), 2).Replace("'", "''") & "', " _
                        & SrediText(aDatum_Dok(i)) & ", " _
                        & SrediText(aDatum_Valuta(i)) & ", " _
                        & SrediText(aDolzi(i)) & ", " _
                        & SrediText(aPobaruva(i)) & ") "
                    Novi += 1
                    OleDBnaredba.CommandText = SQNaredba
                    Try
                        OleDBnaredba.ExecuteNonQuery()
                    Catch s As Exception
                        MsgBox(s.Message & vbCrLf & vbCrLf & vbCrLf & SQNaredba)
                    End Try
                Next
                OleDBtransakcija.Commit()

                Javi(vbCrLf & "---------------------------", False)
                Javi("Novi zapisi: " & Konv.ObjVoStr(Novi) & vbTab & "Izmeneti: " & Konv.ObjVoStr(Menuvani), False)

            Catch ex As OleDbException
                MsgBox(ex.Message)
                TekstPoraki.Text &= vbCrLf & "Povrzuvanjeto NE e uspesno"
                Application.DoEvents()
            End Try
        Else
            Javi("0 Zapisi, skokam...", False)
        End If

        ' Reached after all four stages, including those whose write transaction reported an
        ' OleDbException.
        Javi("+++++++++++++++ Zavrseno +++++++++++++++", False)
        Javi("Zatvaranje na konekcijata...")
        oledbkon.Close()
        Javi("OK", False)

        Javi(">Kraj", False)

    End Sub

#Region " F cii "

    ' Gi dodava sifrite na OE kako parametri na komandata i vraka lista od iminjata
    Private Function SifriOeParametri(ByVal Komanda As SqlClient.SqlCommand) As String
        ' Splits the OE field on commas and binds each trimmed part as @Sifra_Oe0, @Sifra_Oe1 and
        ' so on. For example, "1, 3" gives the list "@Sifra_Oe0, @Sifra_Oe1" with the values "1"
        ' and "3". An empty field gives one parameter holding "".
        Dim Lista As String = ""
        Dim Delovi() As String = txtSifra_Oe.Text.Split(","c)
        Dim j As Integer
        For j = 0 To Delovi.Length - 1
            Dim Ime As String = "@Sifra_Oe" & j.ToString
            Komanda.Parameters.AddWithValue(Ime, Delovi(j).Trim)
            If Lista <> "" Then Lista &= ", "
            Lista &= Ime
        Next
        Return Lista
    End Function

    ''' <summary>
    ''' The match is exact and case sensitive: only the string "V" returns True. Every other value,
    ''' including "v", returns False.
    ''' </summary>
    Private Function VlezIzlez(ByVal Sto As Object) As Boolean
        Dim Brojka As String = Konv.ObjVoStr(Sto)
        If Brojka = "V" Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' A linear search through Dupl. The cost of each row grows with the number of keys loaded.
    ''' </summary>
    Private Function PostoiZapis(ByVal Sifra_Kup As String, ByVal Sifra_Obj As String) As Boolean
        If Dupl.ImaDuplikat(Sifra_Kup, Sifra_Obj) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Trims the value and, for non-empty text, replaces each ' with ` instead of doubling it. It
    ''' then cuts the text to MaxDolzina and logs both changes. Example: "O'Brien Bar" with a width
    ''' of 5 becomes 'O`Bri'.
    ''' </summary>
    Private Function SrediText(ByVal KojText As Object, ByVal MaxDolzina As Integer) As String
        Dim ObrTxt As String = Konv.ObjVoStr(KojText).Trim
        If ObrTxt Is "" Then Return "NULL"

        Dim Dol As Integer = ObrTxt.Length
        If Dol > 0 Then
            ' Da se ispravi Textot ako ima ' (eden, navodnik) vo nego!
            Try
                ' Each change is logged as a pair of calls: the first Javi writes "Tekstot: ...",
                ' and the second finishes that line with the corrected text.
                If ObrTxt.IndexOf("'"c) >= 0 Then
                    Javi("Tekstot: " & ObrTxt)
                    ObrTxt = ObrTxt.Replace("'"c, "`"c)
                    Javi(" sodr`i nevaliden znak ( ' ), napravena e korekcija -> " & ObrTxt, False)
                End If
            Catch ex As Exception
                Dim a As Exception = ex
            End Try

            ' Da se smale ako e podolg od Moze
            If Dol > MaxDolzina Then
                Javi(vbCrLf & "Tekstot: " & ObrTxt)
                ObrTxt = ObrTxt.Substring(0, MaxDolzina)
                Javi(" e skraten -> " & ObrTxt, False)
            End If
        End If
        ' Returns the text wrapped in single quotes, ready to place inline in the statement.
        Return "'" & ObrTxt & "'"
    End Function

    ''' <summary>
    ''' Unlike the two-argument overload, it keeps quotes by doubling them, so O'Brien becomes
    ''' 'O''Brien'. It never shortens the text.
    ''' </summary>
    Private Function SrediText(ByVal KojText As Object) As String
        If Konv.ObjVoStr(KojText) Is "" Then Return "NULL"
        Return "'" & Konv.ObjVoStr(KojText).Trim.Replace("'", "''") & "'"
    End Function

#End Region
#End Region

    Protected Overrides Sub NaknPoPotv()

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 650
    End Function

    ''' <summary>
    ''' Clears the log when the start date is validated, so messages from an earlier run disappear
    ''' once the date is edited.
    ''' </summary>
    Private Sub txtDatumOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumOd.Validated
        TekstPoraki.Text = ""
    End Sub


    Private Sub txtSifra_Oe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Oe.Validated
    End Sub

    ''' <summary>
    ''' Stores key pairs as two parallel lists; index i in both lists is one pair. Dodaj does not
    ''' check for repeats, so the caller clears the store with Iscisti before each reload.
    ''' </summary>
    Public Class Duplikati
        Dim aDuplSif As New ArrayList
        Dim aDuplObj As New ArrayList

        Public Sub Dodaj(ByVal Sif As String, ByVal Obj As String)
            aDuplSif.Add(Sif)
            aDuplObj.Add(Obj)
        End Sub

        Public Sub Iscisti()
            aDuplSif.Clear()
            aDuplObj.Clear()
        End Sub

        ''' <summary>
        ''' Converts both arguments and compares them with every stored pair. The test is exact and
        ''' case sensitive, with no trimming here. If an exception occurs, it shows a message and
        ''' returns False, which the caller treats as a new record.
        ''' </summary>
        Public Function ImaDuplikat(ByVal Sifra As Object, ByVal Objekt As Object) As Boolean
            Dim SifraS As String
            Dim ObjektS As String
            Try
                ' An empty store returns False at once, so every row is treated as new.
                If BrElem = 0 Then Return False

                SifraS = Konv.ObjVoStr(Sifra)
                ObjektS = Konv.ObjVoStr(Objekt)
                Dim Elem_Sif As String
                Dim Elem_Obj As String
                Dim i As Integer
                For i = 0 To BrElem - 1
                    Elem_Sif = Konv.ObjVoStr(aDuplSif(i))
                    Elem_Obj = Konv.ObjVoStr(aDuplObj(i))
                    If Elem_Sif = SifraS And Elem_Obj = ObjektS Then
                        Return True
                    End If
                Next
            Catch ex As Exception
                MsgBox("Duplikati.ImaDuplikat(" & SifraS & ", " & ObjektS & ")" & vbCrLf & ex.Message, MsgBoxStyle.Critical)
            End Try

            Return False
        End Function

        ''' <summary>
        ''' Counts aDuplSif only. Dodaj always adds to both lists, so the two counts stay the same.
        ''' </summary>
        Public ReadOnly Property BrElem() As Integer
            Get
                Return aDuplSif.Count
            End Get
        End Property
    End Class
End Class
