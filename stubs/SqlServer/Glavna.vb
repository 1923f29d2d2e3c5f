' Stand-in for SQL Server: the program's database server. It listens on 127.0.0.1 at the port
' given on the command line and answers System.Data.SqlClient over TDS (Sesija.vb). The data
' live in SQLite (Mono.Data.Sqlite): the file is made anew at every start from wtrg.sql, the
' schema and seed of the "wtrg" database, and the parts of the seed in seed/ (built once a day
' into a template in the temp folder while they stay the same, and copied). Procedures are
' files of SQLite statements in procs/. Every request is appended to the log file.
'
'   mono SqlServer.exe <port> <logfile> [dbfile]
'
' dbfile is where SQLite keeps the data for this run (default: wtrg-<port>.sqlite in the temp
' folder); it is overwritten at start.

Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Mono.Data.Sqlite

Module Glavna

    ' The one database this server has; its schema and seed are in <ImeBaza>.sql.
    Public Const ImeBaza As String = "wtrg"
    Public VrskaString As String
    ' Procedure name in lower case -> its file of SQLite statements.
    Public Proceduri As New Dictionary(Of String, String)
    Private Dnevnik As StreamWriter
    Private ReadOnly DnevnikZakl As New Object

    Function Main(ByVal args() As String) As Integer
        Dim Port As Integer
        If args.Length < 2 OrElse Not Integer.TryParse(args(0), Port) Then
            Console.Error.WriteLine("usage: mono SqlServer.exe <port> <logfile> [dbfile]")
            Return 2
        End If
        Dim Papka As String = AppDomain.CurrentDomain.BaseDirectory
        Dim PatekaBaza As String = If(args.Length > 2, args(2), Path.Combine(Path.GetTempPath(), ImeBaza & "-" & Port & ".sqlite"))

        Dnevnik = New StreamWriter(args(1), True) With {.AutoFlush = True}
        SqliteFunction.RegisterFunction(GetType(GetDate))
        SqliteFunction.RegisterFunction(GetType(UserName))
        SqliteFunction.RegisterFunction(GetType(Mesec))
        SqliteFunction.RegisterFunction(GetType(Godina))
        KreirajBaza(PatekaBaza, Path.Combine(Papka, ImeBaza & ".sql"))
        For Each f As String In Directory.GetFiles(Path.Combine(Papka, "procs"), "*.sql")
            Proceduri(Path.GetFileNameWithoutExtension(f).ToLowerInvariant()) = f
        Next

        Dim Slusa As New TcpListener(IPAddress.Loopback, Port)
        Slusa.Start()
        Console.WriteLine("SqlServer stand-in: database " & ImeBaza & " (" & PatekaBaza & "), listening on 127.0.0.1," & Port)
        Dim Spid As Integer = 50
        Do
            Dim Klient As TcpClient = Slusa.AcceptTcpClient()
            Spid += 1
            Dim s As New Sesija(Klient, Spid)
            Dim t As New Thread(AddressOf s.Rabota)
            t.IsBackground = True
            t.Start()
        Loop
    End Function

    ' Makes the SQLite file anew from the schema and seed file. The database they give is built once
    ' (a template in the temp folder whose name carries a hash of this program, the schema, the
    ' seed and today's date, as the seed's dates are reckoned from today) and copied for each start.
    Private Sub KreirajBaza(ByVal PatekaBaza As String, ByVal PatekaSema As String)
        For Each f As String In {PatekaBaza, PatekaBaza & "-wal", PatekaBaza & "-shm", PatekaBaza & "-journal"}
            If File.Exists(f) Then File.Delete(f)
        Next
        ' The schema, then each part of the seed in seed/, in the order of their names.
        Dim Seme As String = Path.Combine(Path.GetDirectoryName(PatekaSema), "seed")
        Dim Datoteki As String() = {PatekaSema}.Concat(If(Directory.Exists(Seme), Directory.GetFiles(Seme, "*.sql"), {}).OrderBy(Function(x) x, StringComparer.Ordinal)).ToArray()
        Dim Otpecatok As String
        Using h As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
            For Each f As String In {GetType(Glavna).Assembly.Location}.Concat(Datoteki)
                Dim b As Byte() = Text.Encoding.UTF8.GetBytes(Path.GetFileName(f) & vbLf)
                h.TransformBlock(b, 0, b.Length, Nothing, 0)
                b = File.ReadAllBytes(f)
                h.TransformBlock(b, 0, b.Length, Nothing, 0)
            Next
            h.TransformFinalBlock(New Byte() {}, 0, 0)
            Otpecatok = Date.Now.ToString("yyyyMMdd") & Date.UtcNow.ToString("yyyyMMdd") & "-" & BitConverter.ToString(h.Hash, 0, 12).Replace("-", "")
        End Using
        Dim Osnova As String = Path.Combine(Path.GetTempPath(), ImeBaza & "-osnova-" & Otpecatok & ".sqlite")
        If Not File.Exists(Osnova) Then
            ' Built under a name of its own, then renamed: a stand-in starting meanwhile builds its own.
            Dim Nova As String = Osnova & "." & Process.GetCurrentProcess().Id & ".tmp"
            Using v As New SqliteConnection("Data Source=" & Nova & ";Version=3")
                v.Open()
                Using k As SqliteCommand = v.CreateCommand()
                    For Each f As String In Datoteki
                        k.CommandText = String.Join(";" & vbLf, Sesija.RazdeliIzrazi(File.ReadAllText(f)).Select(AddressOf BezGolemiMaliKoloni))
                        k.ExecuteNonQuery()
                    Next
                End Using
            End Using
            SqliteConnection.ClearAllPools()
            Try
                File.Move(Nova, Osnova)
            Catch ex As IOException
                File.Delete(Nova)
            End Try
            ' Templates of other days are no longer used.
            For Each f As String In Directory.GetFiles(Path.GetTempPath(), ImeBaza & "-osnova-*.sqlite")
                If Not Path.GetFileName(f).StartsWith(ImeBaza & "-osnova-" & Otpecatok.Substring(0, 16)) Then File.Delete(f)
            Next
        End If
        File.Copy(Osnova, PatekaBaza)
        VrskaString = "Data Source=" & PatekaBaza & ";Version=3"
        Using v As New SqliteConnection(VrskaString)
            v.Open()
            Using k As SqliteCommand = v.CreateCommand()
                ' WAL lets one session read while another holds a transaction open.
                k.CommandText = "PRAGMA journal_mode=WAL"
                k.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' SQL Server compares text by the database's collation, which ignores case; SQLite compares by
    ' BINARY unless a column or an operand names another collation. Every column of a table made
    ' here (CREATE TABLE's column list, ALTER TABLE ... ADD) gets SQLite's NOCASE unless it names
    ' its own, so comparisons with a column, ORDER BY, GROUP BY, DISTINCT, keys and indexes ignore
    ' case. The statement comes as RazdeliIzrazi gives it (without comments).
    Public Function BezGolemiMaliKoloni(ByVal Izraz As String) As String
        Dim Nocase = Function(Kolona As String) If(Regex.IsMatch(Regex.Replace(Kolona, "'(?:[^']|'')*'", "''"), "^\s*(?:CONSTRAINT|PRIMARY|UNIQUE|CHECK|FOREIGN)\b|\bCOLLATE\b", RegexOptions.IgnoreCase), Kolona, Kolona & " COLLATE NOCASE")
        If Regex.IsMatch(Izraz, "^ALTER\s+TABLE\s+\S+\s+ADD\s", RegexOptions.IgnoreCase) Then Return Nocase(Izraz)
        Dim g As Match = Regex.Match(Izraz, "^CREATE\s+(?:TEMP(?:ORARY)?\s+)?TABLE\s+(?:IF\s+NOT\s+EXISTS\s+)?(?:\[[^\]]*\]|""[^""]*""|[\w.]+)\s*\(", RegexOptions.IgnoreCase)
        If Not g.Success Then Return Izraz
        ' The column list, cut at its commas outside parentheses and quotes, up to its closing parenthesis.
        Dim Koloni As New List(Of String)
        Dim Pocetok As Integer = g.Length, Dlabocina As Integer = 0
        For i As Integer = g.Length To Izraz.Length - 1
            Dim ch As Char = Izraz(i)
            If ch = "'"c OrElse ch = """"c OrElse ch = "["c Then
                i = Izraz.IndexOf(If(ch = "["c, "]"c, ch), i + 1)
                If i < 0 Then Return Izraz
            ElseIf ch = "("c Then
                Dlabocina += 1
            ElseIf ch = ")"c AndAlso Dlabocina > 0 Then
                Dlabocina -= 1
            ElseIf ch = ","c AndAlso Dlabocina = 0 OrElse ch = ")"c Then
                Koloni.Add(Nocase(Izraz.Substring(Pocetok, i - Pocetok)))
                Pocetok = i + 1
                If ch = ")"c Then Return Izraz.Substring(0, g.Length) & String.Join(",", Koloni) & Izraz.Substring(i)
            End If
        Next
        Return Izraz
    End Function

    ' The values a statement compares: each parameter, and each text literal where it stands for a
    ' value, gets COLLATE NOCASE, so that a parameter compared with a literal (SP_lkpSleden's
    ' @Nacin = 'Sleden' when 'SLEDEN' is sent), or either compared with an expression over a column
    ' (COALESCE(Sts_Kniz, 'N') <> 'D'), ignores case as in SQL Server. A literal that names
    ' something (an alias after AS or after a value, a column's DEFAULT), the statements that make
    ' a table's columns and PRAGMAs are left as they are.
    Public Function BezGolemiMaliVrednosti(ByVal Izraz As String) As String
        If Regex.IsMatch(Izraz, "^(?:PRAGMA|ALTER)\b", RegexOptions.IgnoreCase) OrElse BezGolemiMaliKoloni(Izraz) <> Izraz Then Return Izraz
        Return Regex.Replace(Izraz, "'(?:[^']|'')*'|""(?:[^""]|"""")*""|\[[^\]]*\]|(?<![\w@$#])@[A-Za-z_#$][\w#$@]*",
            Function(m As Match)
                If m.Value.StartsWith("@") Then Return m.Value & " COLLATE NOCASE"
                If Not m.Value.StartsWith("'") Then Return m.Value
                ' What stands before the literal: a word other than these, a value or a name ends an
                ' expression, so the literal is an alias.
                Dim Pred As Match = Regex.Match(Izraz.Substring(0, m.Index), "(\w+|\S)\s*$")
                If Not Pred.Success Then Return m.Value
                Dim p As String = Pred.Groups(1).Value.ToUpperInvariant()
                If p = ")" OrElse p = "]" OrElse p = """" OrElse p = "'" Then Return m.Value
                If (Char.IsLetterOrDigit(p(0)) OrElse p(0) = "_"c) AndAlso
                   Not {"SELECT", "WHERE", "AND", "OR", "NOT", "WHEN", "THEN", "ELSE", "CASE", "IN", "LIKE", "GLOB", "IS", "BETWEEN", "ON",
                        "SET", "VALUES", "HAVING", "BY", "ESCAPE", "DISTINCT", "ALL", "LIMIT", "OFFSET", "EXISTS"}.Contains(p) Then Return m.Value
                Return m.Value & " COLLATE NOCASE"
            End Function)
    End Function

    ' Appends one request to the log, on one line.
    Public Sub Zapisi(ByVal Spid As Integer, ByVal Tekst As String)
        SyncLock DnevnikZakl
            Dnevnik.WriteLine(Date.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & " [" & Spid & "] " & Tekst.Replace(vbCrLf, " ").Replace(vbLf, " ").Replace(vbCr, " "))
        End SyncLock
    End Sub

End Module

' T-SQL's GETDATE() in SQL text the program sends: the server's local time, as dates are stored.
<SqliteFunction(Name:="getdate", Arguments:=0, FuncType:=FunctionType.Scalar)>
Public Class GetDate
    Inherits SqliteFunction

    Public Overrides Function Invoke(ByVal args() As Object) As Object
        Return Date.Now.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
    End Function
End Class

' T-SQL's USER_NAME() in SQL text the program sends (ObrPromKartKor stamps IzmenetOd): the database
' user, which for the logins the program makes is the owner, dbo.
<SqliteFunction(Name:="user_name", Arguments:=0, FuncType:=FunctionType.Scalar)>
Public Class UserName
    Inherits SqliteFunction

    Public Overrides Function Invoke(ByVal args() As Object) As Object
        Return "dbo"
    End Function
End Class

' T-SQL's MONTH(date) and YEAR(date) in SQL text the program sends (a-matkonobj's card balances):
' the month and year of a stored date, NULL for NULL.
<SqliteFunction(Name:="month", Arguments:=1, FuncType:=FunctionType.Scalar)>
Public Class Mesec
    Inherits SqliteFunction

    Public Overrides Function Invoke(ByVal args() As Object) As Object
        If args(0) Is Nothing OrElse IsDBNull(args(0)) Then Return DBNull.Value
        Return Convert.ToDateTime(args(0), Globalization.CultureInfo.InvariantCulture).Month
    End Function
End Class

<SqliteFunction(Name:="year", Arguments:=1, FuncType:=FunctionType.Scalar)>
Public Class Godina
    Inherits SqliteFunction

    Public Overrides Function Invoke(ByVal args() As Object) As Object
        If args(0) Is Nothing OrElse IsDBNull(args(0)) Then Return DBNull.Value
        Return Convert.ToDateTime(args(0), Globalization.CultureInfo.InvariantCulture).Year
    End Function
End Class
