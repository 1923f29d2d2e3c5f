' Stand-in for SQL Server: one client connection. It answers what System.Data.SqlClient sends
' over TDS: pre-login (no encryption), login (checked against the Korisnici table), SQL batches,
' RPC requests (procedures, and sp_executesql for parameterized text), transaction manager
' requests (begin, commit, rollback) and attention. SQL text runs in SQLite as it is sent.

Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Mono.Data.Sqlite

' A parameter of an RPC request.
Friend Class Parametar
    Public Ime As String
    Public Izlezen As Boolean
    Public Tip As TipInfo
    Public Vrednost As Object = DBNull.Value
    ' The value bytes as sent; an output parameter that nothing sets goes back unchanged, as
    ' from a procedure that does not assign it.
    Public Surova As Byte()
    Public Postaven As Boolean
End Class

Friend Class Sesija
    Private ReadOnly Klient As TcpClient
    Private ReadOnly Tok As NetworkStream
    Private ReadOnly Spid As Integer
    Private GolPaket As Integer = 4096
    Private BrPaket As Integer
    Private Vrska As SqliteConnection
    ' Descriptor of the open transaction, 0 when there is none.
    Private Transakcija As Long
    Private Shared SledTransakcija As Long
    ' Where the status of the last DONE written by Izvrsi sits, so a batch can mark it final.
    Private PoslednoDone As Integer
    ' The login of this connection; procedures read it as @suser_sname (SUSER_SNAME()).
    Private Login As String

    Private Const DONE As Integer = &HFD, DONEPROC As Integer = &HFE, DONEINPROC As Integer = &HFF
    Private Const DONE_MORE As Integer = 1, DONE_ERROR As Integer = 2, DONE_COUNT As Integer = &H10, DONE_ATTN As Integer = &H20

    Public Sub New(ByVal k As TcpClient, ByVal s As Integer)
        Klient = k
        Klient.NoDelay = True
        Tok = k.GetStream()
        Spid = s
    End Sub

    ' A message as it came: packet type, status of its first packet, payload.
    Private Class Poraka
        Public Tip, Status As Integer
        Public Podatoci As Byte()
    End Class

    Private ReadOnly Dojdeni As New BlockingCollection(Of Poraka)
    ' Set when an attention arrives, until it is answered: the request it cancels sends nothing.
    Private Prekinato As Boolean
    Private TekovnaKomanda As SqliteCommand

    Public Sub Rabota()
        Dim Citanje As New Thread(AddressOf Citaj)
        Citanje.IsBackground = True
        Citanje.Start()
        Try
            Do
                Dim p As Poraka = Dojdeni.Take()
                If p.Podatoci Is Nothing Then Exit Do
                ' A pooled connection taken again starts with a reset: an open transaction ends.
                If (p.Status And &H8) <> 0 AndAlso Transakcija <> 0 Then
                    Try
                        SqliteIzvrsi("ROLLBACK")
                    Catch ex As SqliteException
                    End Try
                    Transakcija = 0
                End If
                If Vrska Is Nothing AndAlso p.Tip <> &H12 AndAlso p.Tip <> &H10 Then Exit Do
                Select Case p.Tip
                    Case &H12 : PreLogin()
                    Case &H10 : If Not Najava(p.Podatoci) Then Exit Do
                    Case 1 : Batch(p.Podatoci)
                    Case 3 : Rpc(p.Podatoci)
                    Case 14 : TranBaranje(p.Podatoci)
                    Case 6
                        Zapisi(Spid, "ATTENTION")
                        Prekinato = False
                        Dim o As New Pisuvac
                        o.Done(DONE, DONE_ATTN, 0, 0)
                        Isprati(o)
                    Case Else : Exit Do
                End Select
            Loop
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine("[" & Spid & "] " & ex.ToString())
        Finally
            If Vrska IsNot Nothing Then Vrska.Close()
            Klient.Close()
        End Try
    End Sub

    ' Reads messages as they come, so that an attention stops the statement that is running.
    Private Sub Citaj()
        Try
            Do
                Dim p As New Poraka
                p.Podatoci = CitajPoraka(p.Tip, p.Status)
                If p.Podatoci Is Nothing Then Exit Do
                If p.Tip = 6 Then
                    Prekinato = True
                    If TekovnaKomanda IsNot Nothing Then PrekiniSqlite()
                End If
                Dojdeni.Add(p)
            Loop
        Catch ex As Exception
        End Try
        Dojdeni.Add(New Poraka)
    End Sub

    ' Stops the statement running on this session's SQLite connection (sqlite3_interrupt).
    ' SqliteCommand.Cancel only reaches a statement whose reader is already open, and the
    ' connection's own Cancel is internal to Mono.Data.Sqlite.
    Private Sub PrekiniSqlite()
        Dim Sql As Object = GetType(SqliteConnection).GetField("_sql", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Vrska)
        Sql.GetType().GetMethod("Cancel", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Sql, Nothing)
    End Sub

    '------------------------------------------------------------------ packets
    Private Function CitajTocno(ByVal n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Dim Procitani As Integer = 0
        While Procitani < n
            Dim k As Integer = Tok.Read(b, Procitani, n - Procitani)
            If k <= 0 Then Return Nothing
            Procitani += k
        End While
        Return b
    End Function

    ' One message: packets up to the one with end-of-message set.
    Private Function CitajPoraka(ByRef Tip As Integer, ByRef Status As Integer) As Byte()
        Dim m As New MemoryStream
        Dim Prv As Boolean = True
        Do
            Dim z As Byte() = CitajTocno(8)
            If z Is Nothing Then Return Nothing
            If Prv Then
                Tip = z(0) : Status = z(1) : Prv = False
            End If
            Dim Telo As Byte() = CitajTocno(((CInt(z(2)) << 8) Or z(3)) - 8)
            If Telo Is Nothing Then Return Nothing
            m.Write(Telo, 0, Telo.Length)
            If (z(1) And 1) <> 0 Then Exit Do
        Loop
        Return m.ToArray()
    End Function

    ' Sends a response as tabular-result packets no larger than the agreed packet size.
    Private Sub Isprati(ByVal o As Pisuvac)
        If Prekinato Then Exit Sub
        Dim b As Byte() = o.m.ToArray()
        Dim Poz As Integer = 0
        Do
            Dim n As Integer = Math.Min(GolPaket - 8, b.Length - Poz)
            Dim Posleden As Boolean = Poz + n >= b.Length
            Dim z As Byte() = {4, CByte(If(Posleden, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And &HFF),
                               CByte(Spid >> 8), CByte(Spid And &HFF), CByte(BrPaket And &HFF), 0}
            BrPaket += 1
            Tok.Write(z, 0, 8)
            Tok.Write(b, Poz, n)
            Poz += n
            If Posleden Then Exit Do
        Loop
        Tok.Flush()
    End Sub

    '------------------------------------------------------------------ pre-login and login
    Private Sub PreLogin()
        ' VERSION (11.0.2100), ENCRYPTION = not supported, INSTOPT = ok, MARS = off.
        Dim o As New Pisuvac
        Dim Opcii As Integer() = {0, 6, 1, 1, 2, 1, 4, 1}
        Dim Off As Integer = 4 * 5 + 1
        For i As Integer = 0 To Opcii.Length - 1 Step 2
            o.Bajt(Opcii(i))
            o.Bajt(Off >> 8) : o.Bajt(Off)
            o.Bajt(0) : o.Bajt(Opcii(i + 1))
            Off += Opcii(i + 1)
        Next
        o.Bajt(&HFF)
        o.Bajti(New Byte() {11, 0, &H8, &H34, 0, 0})
        o.Bajt(2)
        o.Bajt(0)
        o.Bajt(0)
        Isprati(o)
    End Sub

    Private Function Najava(ByVal p As Byte()) As Boolean
        Dim Pole = Function(Off As Integer) Encoding.Unicode.GetString(p, BitConverter.ToUInt16(p, Off), BitConverter.ToUInt16(p, Off + 2) * 2)
        Dim Korisnik As String = Pole(40)
        Dim Baza As String = Pole(68)
        ' The password travels with each byte's halves swapped and XORed with 0xA5.
        Dim Lb As Byte() = New Byte(BitConverter.ToUInt16(p, 46) * 2 - 1) {}
        Array.Copy(p, BitConverter.ToUInt16(p, 44), Lb, 0, Lb.Length)
        For i As Integer = 0 To Lb.Length - 1
            Dim x As Integer = Lb(i) Xor &HA5
            Lb(i) = CByte(((x << 4) And &HF0) Or (x >> 4))
        Next
        Dim Lozinka As String = Encoding.Unicode.GetString(Lb)
        Dim Paket As Integer = BitConverter.ToInt32(p, 8)
        If Paket >= 512 AndAlso Paket <= 32767 Then GolPaket = Paket

        Dim o As New Pisuvac
        If Baza <> "" AndAlso Not String.Equals(Baza, ImeBaza, StringComparison.OrdinalIgnoreCase) Then
            Zapisi(Spid, "LOGIN " & Korisnik & " database " & Baza & ": no such database")
            o.Greska(4060, 11, "Cannot open database """ & Baza & """ requested by the login. The login failed.")
            o.Greska(18456, 14, "Login failed for user '" & Korisnik & "'.")
            o.Done(DONE, DONE_ERROR, 0, 0)
            Isprati(o)
            Return False
        End If
        Vrska = New SqliteConnection(VrskaString)
        Vrska.Open()
        Dim Vistinska As Object
        Using k As SqliteCommand = Vrska.CreateCommand()
            k.CommandText = "SELECT Lozinka FROM Korisnici WHERE Ime_Kor = @ime"
            k.Parameters.Add(New SqliteParameter("@ime", Korisnik))
            Vistinska = k.ExecuteScalar()
        End Using
        If Vistinska Is Nothing OrElse TypeOf Vistinska Is DBNull OrElse CStr(Vistinska) <> Lozinka Then
            Zapisi(Spid, "LOGIN " & Korisnik & " database " & ImeBaza & ": login failed")
            o.Greska(18456, 14, "Login failed for user '" & Korisnik & "'.")
            o.Done(DONE, DONE_ERROR, 0, 0)
            Isprati(o)
            Return False
        End If
        Zapisi(Spid, "LOGIN " & Korisnik & " database " & ImeBaza)
        Login = Korisnik
        o.EnvChange(1, ImeBaza, "master")
        o.EnvChangeBajti(7, TipInfo.KolacijaBaza, New Byte() {})
        o.EnvChange(2, "us_english", "")
        o.EnvChange(4, GolPaket.ToString(), "4096")
        ' LOGINACK: T-SQL, TDS 7.4, server version 11.0.2100.
        Dim t As New Pisuvac
        t.Bajt(1)
        t.Bajti(New Byte() {&H74, 0, 0, 4})
        t.BVarchar("Microsoft SQL Server")
        t.Bajti(New Byte() {11, 0, &H8, &H34})
        o.SoDolzina(&HAD, t)
        o.Done(DONE, 0, 0, 0)
        Isprati(o)
        Return True
    End Function

    '------------------------------------------------------------------ requests
    Private Sub Batch(ByVal p As Byte())
        Dim c As New Citac(p)
        c.PreskokniZaglavja()
        Dim Sql As String = c.Unicode(c.Ostanuva \ 2)
        Zapisi(Spid, "SQL: " & Sql)
        Dim o As New Pisuvac
        PoslednoDone = -1
        Izvrsi(Sql, New List(Of Parametar), o, DONE, Nothing, "")
        If PoslednoDone < 0 Then
            o.Done(DONE, 0, 0, 0)
        Else
            o.m.GetBuffer()(PoslednoDone) = CByte(o.m.GetBuffer()(PoslednoDone) And Not DONE_MORE)
        End If
        Isprati(o)
    End Sub

    Private Sub Rpc(ByVal p As Byte())
        Dim c As New Citac(p)
        c.PreskokniZaglavja()
        Dim o As New Pisuvac
        Try
            Do While c.Ostanuva > 0
                Dim Ime As String
                Dim n As Integer = c.Kratok()
                If n = &HFFFF Then
                    Dim Id As Integer = c.Kratok()
                    Ime = If(Id = 10, "sp_executesql", "procedure id " & Id)
                Else
                    Ime = c.Unicode(n)
                End If
                c.Kratok()
                Dim Params As New List(Of Parametar)
                Do While c.Ostanuva > 0 AndAlso c.Vidi() <> &H80 AndAlso c.Vidi() < &HFE
                    Dim pr As New Parametar
                    pr.Ime = c.BVarchar()
                    pr.Izlezen = (c.Bajt() And 1) <> 0
                    pr.Tip = TipInfo.Citaj(c)
                    Dim Od As Integer = c.Poz
                    pr.Vrednost = pr.Tip.CitajVrednost(c)
                    pr.Surova = c.Del(Od)
                    Params.Add(pr)
                Loop
                IzvrsiRpc(Ime, Params, o)
                If c.Ostanuva > 0 Then c.Bajt()
            Loop
        Catch ex As NotSupportedException
            Zapisi(Spid, "RPC not understood: " & ex.Message)
            o.Greska(8016, 16, ex.Message)
            o.Done(DONEPROC, DONE_ERROR, 0, 0)
        End Try
        Isprati(o)
    End Sub

    Private Sub IzvrsiRpc(ByVal Ime As String, ByVal Params As List(Of Parametar), ByVal o As Pisuvac)
        Dim Kratko As String = Ime.Split("."c).Last().Trim("["c, "]"c).ToLowerInvariant()
        Dim Izlezni As List(Of Parametar) = Params.Where(Function(x) x.Izlezen).ToList()
        ' A result column RETURN_VALUE sets the procedure's return status, as its RETURN would.
        Dim Vrateno As New Parametar With {.Ime = "@RETURN_VALUE", .Vrednost = 0}
        Izlezni.Add(Vrateno)
        Dim Uspeh As Boolean
        If Kratko = "sp_executesql" AndAlso Params.Count > 0 Then
            Dim Sql As String = Convert.ToString(Params(0).Vrednost)
            Dim Ostanati As List(Of Parametar) = Params.Skip(2).ToList()
            Zapisi(Spid, "SQL: " & Sql & If(Ostanati.Count > 0, " -- " & Prikaz(Ostanati), ""))
            Uspeh = Izvrsi(Sql, Ostanati, o, DONEINPROC, Nothing, "")
        ElseIf NajdiProcedura(Kratko) IsNot Nothing Then
            Zapisi(Spid, "EXEC " & Ime & " " & Prikaz(Params))
            Dim Tekst As String = File.ReadAllText(NajdiProcedura(Kratko))
            ' [x{@Tabela}] names a table or view by a parameter's value, as dynamic SQL would.
            Tekst = Regex.Replace(Tekst, "\{(@\w+)\}", Function(m) Convert.ToString(Params.Find(Function(x) String.Equals(x.Ime, m.Groups(1).Value, StringComparison.OrdinalIgnoreCase))?.Vrednost).Trim().Replace("]", "]]"))
            ' A parameter the caller leaves out is NULL, as a T-SQL parameter with default NULL.
            Dim Site As New List(Of Parametar)(Params)
            For Each Ime2 As String In ImenaVo(Tekst)
                If Not Site.Exists(Function(x) String.Equals(x.Ime, Ime2, StringComparison.OrdinalIgnoreCase)) Then
                    ' @trancount is the connection's open transactions (@@TRANCOUNT).
                    Site.Add(New Parametar With {.Ime = Ime2, .Vrednost = If(String.Equals(Ime2, "@suser_sname", StringComparison.OrdinalIgnoreCase), CObj(Login),
                                                 If(String.Equals(Ime2, "@trancount", StringComparison.OrdinalIgnoreCase), CObj(If(Transakcija <> 0, 1, 0)), DBNull.Value))})
                End If
            Next
            Uspeh = Izvrsi(Tekst, Site, o, DONEINPROC, Izlezni, Ime)
        Else
            ' A procedure the stand-in does not have fails as on SQL Server: error 2812.
            Zapisi(Spid, "EXEC " & Ime & " " & Prikaz(Params) & " -- no such procedure in the stand-in, error 2812")
            o.Greska(2812, 16, "Could not find stored procedure '" & Ime & "'.")
            Uspeh = False
        End If
        If Not Uspeh Then
            o.Done(DONEPROC, DONE_ERROR, 0, 0)
            Exit Sub
        End If
        ' RETURNSTATUS (0 unless RETURN_VALUE set it), then a RETURNVALUE for each output parameter.
        Dim t As New Pisuvac
        t.Bajt(&H79) : t.Cel(If(TypeOf Vrateno.Vrednost Is DBNull, 0, Convert.ToInt32(Vrateno.Vrednost)))
        Try
            For i As Integer = 0 To Params.Count - 1
                Dim pr As Parametar = Params(i)
                If Not pr.Izlezen Then Continue For
                t.Bajt(&HAC)
                t.Kratok(i)
                t.BVarchar(pr.Ime)
                t.Bajt(1)
                t.Cel(0) : t.Kratok(0)
                pr.Tip.PisiInfo(t)
                If pr.Postaven Then pr.Tip.PisiVrednost(t, pr.Vrednost) Else t.Bajti(pr.Surova)
            Next
        Catch ex As Exception
            Dim Broj As Integer
            Dim Poraka As String = Prevedi(ex, Broj)
            o.Greska(Broj, 16, Poraka, Ime)
            o.Done(DONEPROC, DONE_ERROR, 0, 0)
            Exit Sub
        End Try
        o.Bajti(t.m.ToArray())
        o.Done(DONEPROC, 0, 0, 0)
    End Sub

    ' The file of a procedure; the per-table code lookups SP_lkpSleden_<T> and SP_lkpSleden_Ime_<T>
    ' that have no file of their own run the generic SP_lkpSleden / SP_lkpSleden_Ime with @Tabela.
    Private Shared Function NajdiProcedura(ByVal Kratko As String) As String
        For Each k As String In {Kratko, If(Kratko.StartsWith("sp_lkpsleden_ime_"), "sp_lkpsleden_ime", ""), If(Kratko.StartsWith("sp_lkpsleden_"), "sp_lkpsleden", "")}
            If Proceduri.ContainsKey(k) Then Return Proceduri(k)
        Next
        Return Nothing
    End Function

    Private Sub TranBaranje(ByVal p As Byte())
        Dim c As New Citac(p)
        c.PreskokniZaglavja()
        Dim Vid As Integer = c.Kratok()
        Dim o As New Pisuvac
        Try
            Select Case Vid
                Case 5
                    Zapisi(Spid, "BEGIN TRANSACTION")
                    SqliteIzvrsi("BEGIN")
                    Transakcija = Interlocked.Increment(SledTransakcija)
                    o.EnvChangeBajti(8, BitConverter.GetBytes(Transakcija), New Byte() {})
                Case 7, 8
                    Zapisi(Spid, If(Vid = 7, "COMMIT", "ROLLBACK") & " TRANSACTION")
                    If Transakcija <> 0 Then
                        Try
                            SqliteIzvrsi(If(Vid = 7, "COMMIT", "ROLLBACK"))
                        Catch ex As SqliteException When Vid = 8
                            ' SQLite has already rolled back a transaction whose statement was interrupted.
                        End Try
                    End If
                    o.EnvChangeBajti(If(Vid = 7, 9, 10), New Byte() {}, BitConverter.GetBytes(Transakcija))
                    Transakcija = 0
                Case Else
                    Zapisi(Spid, "TRANSACTION REQUEST " & Vid)
                    o.Greska(8016, 16, "The stand-in does not take transaction manager request " & Vid & ".")
                    o.Done(DONE, DONE_ERROR, 0, 0)
                    Isprati(o)
                    Exit Sub
            End Select
            o.Done(DONE, 0, 0, 0)
        Catch ex As Exception
            Dim Broj As Integer
            o.Greska(Broj, 16, Prevedi(ex, Broj))
            o.Done(DONE, DONE_ERROR, 0, 0)
        End Try
        Isprati(o)
    End Sub

    '------------------------------------------------------------------ running SQL in SQLite
    Private Sub SqliteIzvrsi(ByVal Sql As String)
        Using k As SqliteCommand = Vrska.CreateCommand()
            k.CommandText = Sql
            k.ExecuteNonQuery()
        End Using
    End Sub

    ' Runs each statement of Sql with the parameters bound by name; writes its result set or
    ' its count. A result column named like an output parameter sets it (from the last row); a
    ' result set made only of such columns is not sent. Stops at the first error, which goes
    ' back as SQL Server's error. False after an error.
    Private Function Izvrsi(ByVal Sql As String, ByVal Params As List(Of Parametar), ByVal o As Pisuvac,
                            ByVal DoneToken As Integer, ByVal Izlezni As List(Of Parametar), ByVal Proc As String) As Boolean
        For Each Izraz As String In RazdeliIzrazi(Sql)
            If Prekinato Then Return False
            ' T-SQL's SELECT TOP n ... is SQLite's SELECT ... LIMIT n (the lookup lists send it).
            Dim Top As Match = Regex.Match(Izraz, "^SELECT\s+TOP\s+(\d+)\s+(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If Top.Success Then Izraz = "SELECT " & Top.Groups(2).Value & " LIMIT " & Top.Groups(1).Value
            ' T-SQL's UPDATE t SET ... FROM a, t x WHERE ...: the t of FROM is the row updated, as in
            ' SQLite's UPDATE t AS x SET ... FROM a WHERE ... (SQLite would join another t).
            Dim Upd As Match = Regex.Match(Izraz, "^UPDATE\s+(\w+)\s+(SET\s.*?\sFROM\s+)(.*?)(\s+WHERE\s.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim Od As List(Of String) = Upd.Groups(3).Value.Split(","c).ToList()
            Dim Ist As Match = Od.Select(Function(x) Regex.Match(x.Trim(), "^" & Upd.Groups(1).Value & "(?:\s+(?:AS\s+)?(\w+))?$", RegexOptions.IgnoreCase)).FirstOrDefault(Function(x) x.Success)
            If Upd.Success AndAlso Od.Count > 1 AndAlso Ist IsNot Nothing Then Izraz = "UPDATE " & Upd.Groups(1).Value & If(Ist.Groups(1).Success, " AS " & Ist.Groups(1).Value, "") & " " & Upd.Groups(2).Value & String.Join(",", Od.Where(Function(x) x.Trim() <> Ist.Value)) & Upd.Groups(4).Value
            ' T-SQL's temporary tables #t and ##t are SQLite names only in brackets: [##t].
            Izraz = Regex.Replace(Izraz, "'(?:[^']|'')*'|\[[^\]]*\]|(#{1,2}[A-Za-z_]\w*)", Function(m) If(m.Groups(1).Success, "[" & m.Value & "]", m.Value))
            ' The table hint WITH(NOLOCK) means nothing to SQLite: dropped.
            Izraz = Regex.Replace(Izraz, "\s+WITH\s*\(\s*NOLOCK\s*\)", " ", RegexOptions.IgnoreCase)
            Try
                Dim Iminja As New List(Of String), Deklarirani As New List(Of String), Redovi As New List(Of Object())
                Dim Zafateni As Integer
                Using k As SqliteCommand = Vrska.CreateCommand()
                    k.CommandText = BezGolemiMaliVrednosti(BezGolemiMaliKoloni(Bulk(Backup(Izraz, Params), Params)))
                    For Each pr As Parametar In Params
                        k.Parameters.Add(New SqliteParameter(pr.Ime, ZaSqlite(pr.Vrednost)))
                    Next
                    TekovnaKomanda = k
                    Using r As SqliteDataReader = k.ExecuteReader()
                        For i As Integer = 0 To r.FieldCount - 1
                            ' A column without an alias is named by its text as it was sent, without
                            ' the COLLATE NOCASE that BezGolemiMaliVrednosti added.
                            Iminja.Add(r.GetName(i).Replace(" COLLATE NOCASE", ""))
                            Deklarirani.Add(r.GetDataTypeName(i))
                        Next
                        While r.Read()
                            Dim Red(r.FieldCount - 1) As Object
                            For i As Integer = 0 To r.FieldCount - 1
                                Red(i) = r.GetValue(i)
                            Next
                            Redovi.Add(Red)
                        End While
                        Zafateni = r.RecordsAffected
                    End Using
                    TekovnaKomanda = Nothing
                End Using
                If Iminja.Count = 0 Then
                    Dim Kom As Integer = Komanda(Izraz)
                    PoslednoDone = o.Dolzina + 1
                    o.Done(DoneToken, DONE_MORE Or If(Kom <> 0, DONE_COUNT, 0), Kom, Math.Max(Zafateni, 0))
                    Continue For
                End If
                Dim SamoIzlezni As Boolean = Izlezni IsNot Nothing
                For i As Integer = 0 To Iminja.Count - 1
                    Dim Ime As String = "@" & Iminja(i)
                    Dim pr As Parametar = If(Izlezni Is Nothing, Nothing, Izlezni.Find(Function(x) String.Equals(x.Ime, Ime, StringComparison.OrdinalIgnoreCase)))
                    If pr Is Nothing Then
                        SamoIzlezni = False
                    ElseIf Redovi.Count > 0 Then
                        pr.Vrednost = Redovi(Redovi.Count - 1)(i)
                        pr.Postaven = True
                    End If
                Next
                If SamoIzlezni Then Continue For
                Dim Tipovi As New List(Of TipInfo)
                For i As Integer = 0 To Iminja.Count - 1
                    Tipovi.Add(TipInfo.ZaKolona(Deklarirani(i), Redovi, i))
                Next
                Dim t As New Pisuvac
                t.Rezultat(Iminja, Tipovi, Redovi)
                o.Bajti(t.m.ToArray())
                PoslednoDone = o.Dolzina + 1
                o.Done(DoneToken, DONE_MORE Or DONE_COUNT, &HC1, Redovi.Count)
            Catch ex As Exception
                TekovnaKomanda = Nothing
                If Prekinato Then
                    Zapisi(Spid, "  cancelled by attention")
                    Return False
                End If
                Dim Broj As Integer
                Dim Poraka As String = Prevedi(ex, Broj)
                Zapisi(Spid, "  error " & Broj & ": " & Poraka)
                o.Greska(Broj, 16, Poraka, Proc)
                PoslednoDone = o.Dolzina + 1
                o.Done(DoneToken, DONE_MORE Or DONE_ERROR, 0, 0)
                Return False
            End Try
        Next
        Return True
    End Function

    ' BACKUP DATABASE <db> TO DISK = <file>: a copy of the SQLite database into the file (VACUUM
    ' INTO), overwriting it (WITH INIT). The path is on the server's side: backslashes become
    ' folders and "c:" a folder name, under the stand-in's working folder; the folder is made
    ' when missing, as the program makes it on its side (Mono names it with the backslashes).
    Private Function Backup(ByVal Izraz As String, ByVal Params As List(Of Parametar)) As String
        Dim g As Match = Regex.Match(Izraz, "^BACKUP\s+DATABASE\s+(\S+)\s+TO\s+DISK\s*=\s*(@\w+|N?'(?:[^']|'')*')", RegexOptions.IgnoreCase)
        If Not g.Success Then Return Izraz
        Dim Vrednost = Function(x As String) If(x.StartsWith("@"), Convert.ToString(Params.Find(Function(p) String.Equals(p.Ime, x, StringComparison.OrdinalIgnoreCase))?.Vrednost), x.TrimStart("N"c).Trim("'"c).Replace("''", "'"))
        Dim Baza As String = Vrednost(g.Groups(1).Value).Trim("["c, "]"c)
        Dim Fajl As String = Vrednost(g.Groups(2).Value).Replace("\"c, "/"c)
        Zapisi(Spid, "  backup of " & Baza & " to " & Path.GetFullPath(Fajl))
        If Not String.Equals(Baza, ImeBaza, StringComparison.OrdinalIgnoreCase) Then Throw New IOException("Database '" & Baza & "' does not exist. Make sure that the name is entered correctly.")
        Try
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(Fajl)))
        Catch ex As Exception
            Throw New IOException("Cannot open backup device '" & Vrednost(g.Groups(2).Value) & "'. Operating system error 5(" & ex.Message & ").")
        End Try
        File.Delete(Fajl)
        Params.Add(New Parametar With {.Ime = "@_backup_fajl", .Vrednost = Path.GetFullPath(Fajl)})
        Return "VACUUM INTO @_backup_fajl"
    End Function

    ' BULK INSERT <table> FROM <file> [WITH (FIELDTERMINATOR = x, ROWTERMINATOR = y)]: the rows
    ' of the file (on the server's side, as BACKUP's) into the table, the fields in the table's
    ' column order, an empty field NULL; \n, \t and \r in a terminator are those characters, and a
    ' row ended by \n may end in \r\n too (the defaults are \t and \n, as SQL Server's). The file
    ' and the terminators may be parameters, as a procedure's dynamic SQL would put them. A path
    ' without a root (c:\izvestai\…, which Mono takes as the folder c:/izvestai/ of the working
    ' folder) is the client's, as the program wrote it: it is read from the client's working folder.
    Private Function Bulk(ByVal Izraz As String, ByVal Params As List(Of Parametar)) As String
        Dim g As Match = Regex.Match(Izraz, "^BULK\s+INSERT\s+(\S+)\s+FROM\s+(@\w+|N?'(?:[^']|'')*')(?:\s+WITH\s*\((.*)\))?$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If Not g.Success Then Return Izraz
        Dim Tekst = Function(x As String) If(x.StartsWith("@"), Convert.ToString(Params.Find(Function(p) String.Equals(p.Ime, x, StringComparison.OrdinalIgnoreCase))?.Vrednost), x.TrimStart("N"c).Trim("'"c).Replace("''", "'"))
        Dim Opcija = Function(Ime As String, Osnovna As String) Tekst(Regex.Match(g.Groups(3).Value & " " & Ime & "='" & Osnovna & "'", Ime & "\s*=\s*(@\w+|N?'(?:[^']|'')*')", RegexOptions.IgnoreCase).Groups(1).Value).Replace("\n", vbLf).Replace("\t", vbTab).Replace("\r", vbCr)
        Dim Fajl As String = Tekst(g.Groups(2).Value).Replace("\"c, "/"c)
        If Not Path.IsPathRooted(Fajl) Then Fajl = If(KlientPapka(), "") & Fajl
        Zapisi(Spid, "  bulk insert into " & g.Groups(1).Value & " from " & Path.GetFullPath(Fajl))
        If Not File.Exists(Fajl) Then Throw New IOException("Cannot bulk load. The file """ & Tekst(g.Groups(2).Value) & """ does not exist.")
        Dim Redovi As New List(Of String)
        For Each Red As String In File.ReadAllText(Fajl).Split({Opcija("ROWTERMINATOR", "\n")}, StringSplitOptions.RemoveEmptyEntries)
            If Opcija("ROWTERMINATOR", "\n") = vbLf Then Red = Red.TrimEnd(vbCr(0))
            If Red <> "" Then Redovi.Add("(" & String.Join(", ", Red.Split({Opcija("FIELDTERMINATOR", "\t")}, StringSplitOptions.None).Select(Function(v) If(v = "", "NULL", "'" & v.Replace("'", "''") & "'"))) & ")")
        Next
        Return "INSERT INTO " & g.Groups(1).Value & If(Redovi.Count = 0, " SELECT * FROM " & g.Groups(1).Value & " WHERE 0", " VALUES " & String.Join(", ", Redovi))
    End Function

    ' The working folder of the client's process (the stand-in serves this machine only): the one
    ' that holds the socket of this connection's other end (its inode in /proc/net/tcp, then in a
    ' process's /proc/<pid>/fdinfo). Nothing where /proc does not tell it.
    Private Function KlientPapka() As String
        Dim Kraj = Function(e As Net.EndPoint) ":" & CType(e, Net.IPEndPoint).Port.ToString("X4")
        Dim Inode As String = If(File.Exists("/proc/net/tcp"), File.ReadLines("/proc/net/tcp").Select(Function(r) r.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)).
            FirstOrDefault(Function(c) c(1).EndsWith(Kraj(Klient.Client.RemoteEndPoint)) AndAlso c(2).EndsWith(Kraj(Klient.Client.LocalEndPoint)))?(9), Nothing)
        If Inode Is Nothing Then Return Nothing
        For Each Proc As String In Directory.GetDirectories("/proc").Where(Function(d) Path.GetFileName(d).All(AddressOf Char.IsDigit))
            Try
                If Directory.GetFiles(Proc & "/fdinfo").Any(Function(f) File.ReadAllText(f).Contains("ino:" & vbTab & Inode & vbLf)) Then Return Proc & "/cwd/"
            Catch ex As IOException
            Catch ex As UnauthorizedAccessException
            End Try
        Next
        Return Nothing
    End Function

    ' TDS current-command codes SqlClient counts rows for.
    Private Shared Function Komanda(ByVal Izraz As String) As Integer
        Select Case Izraz.TrimStart().Split(" "c, vbTab(0), vbCr(0), vbLf(0))(0).ToUpperInvariant()
            Case "INSERT" : Return &HC3
            Case "DELETE" : Return &HC4
            Case "UPDATE" : Return &HC5
            Case Else : Return 0
        End Select
    End Function

    ' A request value as SQLite takes it: dates as text in the form of the seed data.
    Private Shared Function ZaSqlite(ByVal v As Object) As Object
        If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
        If TypeOf v Is Decimal Then Return CDbl(v)
        If TypeOf v Is Date Then
            Dim d As Date = CDate(v)
            Return d.ToString(If(d.Millisecond = 0, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.fff"), Globalization.CultureInfo.InvariantCulture)
        End If
        If TypeOf v Is DateTimeOffset OrElse TypeOf v Is TimeSpan OrElse TypeOf v Is Guid Then Return v.ToString()
        Return v
    End Function

    ' SQL Server's number and text for an error from SQLite or from a conversion.
    Private Shared Function Prevedi(ByVal ex As Exception, ByRef Broj As Integer) As String
        Dim m As String = ex.Message.Split(ChrW(10)).Last().Trim()
        Dim g As Match
        If TypeOf ex Is SqliteException Then
            g = Regex.Match(m, "no such table: (?:\w+\.)?(.+)")
            If g.Success Then Broj = 208 : Return "Invalid object name '" & g.Groups(1).Value & "'."
            g = Regex.Match(m, "no such column: (.+)")
            If g.Success Then Broj = 207 : Return "Invalid column name '" & g.Groups(1).Value & "'."
            g = Regex.Match(m, "near ""(.*)"": syntax error")
            If g.Success Then Broj = 102 : Return "Incorrect syntax near '" & g.Groups(1).Value & "'."
            g = Regex.Match(m, "no such function: (.+)")
            If g.Success Then Broj = 195 : Return "'" & g.Groups(1).Value & "' is not a recognized built-in function name."
            If m.StartsWith("Insufficient parameters") Then Broj = 137 : Return "Must declare the scalar variable."
            g = Regex.Match(m, "NOT NULL constraint failed: (\w+)\.(\w+)")
            If g.Success Then Broj = 515 : Return "Cannot insert the value NULL into column '" & g.Groups(2).Value & "', table '" & g.Groups(1).Value & "'; column does not allow nulls."
            If m.Contains("UNIQUE constraint failed") Then Broj = 2627 : Return "Violation of PRIMARY KEY constraint. Cannot insert duplicate key (" & m & ")."
            Broj = 50000
            Return m
        End If
        If TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException Then
            Broj = 245 : Return "Conversion failed: " & m
        End If
        Broj = 50000
        Return m
    End Function

    ' Splits SQL text at the semicolons between statements; comments are dropped.
    Friend Shared Function RazdeliIzrazi(ByVal Sql As String) As List(Of String)
        Dim Lista As New List(Of String)
        Dim sb As New StringBuilder
        Dim i As Integer = 0
        While i < Sql.Length
            Dim ch As Char = Sql(i)
            If ch = "'"c OrElse ch = """"c OrElse ch = "["c OrElse ch = "`"c Then
                Dim Kraj As Char = If(ch = "["c, "]"c, ch)
                sb.Append(ch)
                i += 1
                While i < Sql.Length
                    sb.Append(Sql(i))
                    If Sql(i) = Kraj Then
                        If i + 1 < Sql.Length AndAlso Sql(i + 1) = Kraj Then
                            sb.Append(Kraj)
                            i += 1
                        Else
                            Exit While
                        End If
                    End If
                    i += 1
                End While
            ElseIf ch = "-"c AndAlso i + 1 < Sql.Length AndAlso Sql(i + 1) = "-"c Then
                While i < Sql.Length AndAlso Sql(i) <> vbLf(0)
                    i += 1
                End While
                sb.Append(" "c)
            ElseIf ch = "/"c AndAlso i + 1 < Sql.Length AndAlso Sql(i + 1) = "*"c Then
                Dim k As Integer = Sql.IndexOf("*/", i + 2)
                i = If(k < 0, Sql.Length, k + 1)
                sb.Append(" "c)
            ElseIf ch = ";"c Then
                If sb.ToString().Trim() <> "" Then Lista.Add(sb.ToString().Trim())
                sb.Clear()
            Else
                sb.Append(ch)
            End If
            i += 1
        End While
        If sb.ToString().Trim() <> "" Then Lista.Add(sb.ToString().Trim())
        Return Lista
    End Function

    ' The @names a procedure file uses, outside strings, quoted names and comments.
    Private Shared Function ImenaVo(ByVal Tekst As String) As IEnumerable(Of String)
        Dim Imenata As New List(Of String)
        For Each g As Match In Regex.Matches(Tekst, "'(?:[^']|'')*'|""(?:[^""]|"""")*""|\[[^\]]*\]|--[^\n]*|/\*.*?\*/|(@[A-Za-z_#$][\w#$@]*)", RegexOptions.Singleline)
            If g.Groups(1).Success AndAlso Not Imenata.Contains(g.Groups(1).Value, StringComparer.OrdinalIgnoreCase) Then Imenata.Add(g.Groups(1).Value)
        Next
        Return Imenata
    End Function

    ' Parameters for the log: @a='x', @b=NULL OUTPUT.
    Private Shared Function Prikaz(ByVal Params As List(Of Parametar)) As String
        Return String.Join(", ", Params.Select(Function(x) x.Ime & "=" & Prikaz(x.Vrednost) & If(x.Izlezen, " OUTPUT", "")))
    End Function

    Private Shared Function Prikaz(ByVal v As Object) As String
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return "NULL"
        If TypeOf v Is String Then Return "'" & CStr(v).Replace("'", "''") & "'"
        If TypeOf v Is Date Then Return "'" & CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture) & "'"
        If TypeOf v Is Byte() Then Return "0x" & BitConverter.ToString(CType(v, Byte())).Replace("-", "")
        Return Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)
    End Function

End Class
