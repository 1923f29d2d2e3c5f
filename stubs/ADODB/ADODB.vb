' Stand-in for ADO (ADODB: Connection, Command, Parameters, Recordset, Fields and the enums used)
' over the ODBC "dBASE Files" driver, through which 002_WTrgP reads the dBASE files that hand
' scanners and other programs leave in a folder. The connection string's DBQ names the folder;
' each table is the file <table>.dbf there (the name's case does not matter). The files are read
' here directly (dBASE III: character, numeric, float, date and logical fields; deleted records
' are skipped; as the driver gives them, character values lose their trailing blanks and blank
' fields are DBNull; numbers are Double). The queries
' the program sends are run on them:
'    <table>                                (a Command of type adCmdTable)
'    SELECT [DISTINCT] * | column, ... FROM <table> [WHERE condition AND condition ...]
' where a condition is  column | Day(column) | Month(column) | Year(column)  then  = <> < > <= >=
' then  'text' | number | ?  (the ? take the Command's parameters in order). Names and text compare
' without regard to case. Everything is read into memory when the recordset opens, as the
' client-side static cursor the program asks for does.
Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace ADODB

    Public Enum CommandTypeEnum
        adCmdText = 1
        adCmdTable = 2
    End Enum

    Public Enum CursorLocationEnum
        adUseClient = 3
        adUseClientBatch = 3
    End Enum

    Public Enum CursorTypeEnum
        adOpenUnspecified = -1
        adOpenStatic = 3
    End Enum

    Public Enum LockTypeEnum
        adLockUnspecified = -1
    End Enum

    Public Enum DataTypeEnum
        adVarChar = 200
    End Enum

    Public Enum ParameterDirectionEnum
        adParamInput = 1
    End Enum

    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    Public Class Connection

        Public Property ConnectionString As String = ""
        Friend Papka As String

        ''' <summary>Finds the folder named by DBQ; it must exist.</summary>
        Public Sub Open()
            ' Only DBQ is read here. The rest of the connection string is ignored, no ODBC driver
            ' is loaded, and opening an already open connection raises no error, unlike ADO.
            Dim i As Integer = ConnectionString.IndexOf("DBQ=", StringComparison.OrdinalIgnoreCase)
            If i < 0 Then Throw New InvalidOperationException("[ODBC dBASE Driver] DBQ is missing from the connection string.")
            Dim Ostatok As String = ConnectionString.Substring(i + 4)
            Dim Kraj As Integer = Ostatok.IndexOfAny(New Char() {";"c, """"c})
            Dim Folder As String = If(Kraj < 0, Ostatok, Ostatok.Substring(0, Kraj)).Trim
            ' A Windows folder (C:\Scanpal\) not there under that name: its backslashes as folders, as
            ' Mono's file calls (MONO_IOMAP) take them, so the shipped C:/Scanpal/.
            If Not Directory.Exists(Folder) Then Folder = Folder.Replace("\"c, "/"c)
            If Not Directory.Exists(Folder) Then Throw New DirectoryNotFoundException("[ODBC dBASE Driver] '" & Folder & "' is not a valid path.")
            Papka = Folder
        End Sub

        Public ReadOnly Property State As ObjectStateEnum
            Get
                Return If(Papka Is Nothing, ObjectStateEnum.adStateClosed, ObjectStateEnum.adStateOpen)
            End Get
        End Property

        ''' <summary>
        ''' Closing an already closed connection is silent here, where ADO raises an error for an
        ''' operation on a closed object.
        ''' </summary>
        Public Sub Close()
            Papka = Nothing
        End Sub

    End Class

    Public Class Command

        Public Property ActiveConnection As Connection
        Public Property CommandType As CommandTypeEnum = CommandTypeEnum.adCmdText
        Public Property CommandText As String = ""
        ''' <summary>
        ''' CommandTimeout is stored but nothing reads it, so this stub never times out a query.
        ''' </summary>
        Public Property CommandTimeout As Integer = 30
        Public ReadOnly Property Parameters As New Parameters

        Public Function CreateParameter(Optional ByVal Name As String = "", Optional ByVal Type As DataTypeEnum = DataTypeEnum.adVarChar, _
                                        Optional ByVal Direction As ParameterDirectionEnum = ParameterDirectionEnum.adParamInput, _
                                        Optional ByVal Size As Integer = 0, Optional ByVal Value As Object = Nothing) As Parameter
            Return New Parameter With {.Name = Name, .Type = Type, .Direction = Direction, .Size = Size, .Value = Value}
        End Function

    End Class

    Public Class Parameter
        Public Property Name As String
        Public Property Type As DataTypeEnum
        Public Property Direction As ParameterDirectionEnum
        Public Property Size As Integer
        Public Property Value As Object
    End Class

    Public Class Parameters
        Friend ReadOnly Lista As New List(Of Parameter)

        Public Sub Append(ByVal Obj As Object)
            Lista.Add(CType(Obj, Parameter))
        End Sub
    End Class

    Public Class Recordset

        Public Property Source As Object
        Public Property CursorLocation As CursorLocationEnum
        Public Property CursorType As CursorTypeEnum

        Private Iminja As New List(Of String)
        Private Redovi As New List(Of Object())
        Private Pozicija As Integer

        ''' <summary>Runs the Source (a Command, or SQL text on ActiveConnection) and reads all its rows.</summary>
        Public Sub Open(Optional ByVal Source As Object = Nothing, Optional ByVal ActiveConnection As Object = Nothing, _
                        Optional ByVal CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified, _
                        Optional ByVal LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified, Optional ByVal Options As Integer = -1)
            ' LockType, Options and the CursorType argument are ignored, and every row is read at
            ' once, so the cursor is always a read-only static one. Opening a recordset that is
            ' already open reloads it here instead of raising ADO's error.
            If Source Is Nothing Then Source = Me.Source
            Dim Sql As String, Vrska As Connection, Param As New List(Of Parameter)
            If TypeOf Source Is Command Then
                Dim Cmd As Command = CType(Source, Command)
                Sql = If(Cmd.CommandType = CommandTypeEnum.adCmdTable, "SELECT * FROM " & Cmd.CommandText, Cmd.CommandText)
                Vrska = Cmd.ActiveConnection
                Param = Cmd.Parameters.Lista
            Else
                Sql = CStr(Source)
                Vrska = CType(ActiveConnection, Connection)
            End If
            If Vrska Is Nothing OrElse Vrska.Papka Is Nothing Then Throw New InvalidOperationException("The connection is not open.")
            Dim Upit As New Prasanje(Sql, Param)
            Upit.Izvrsi(Vrska.Papka, Iminja, Redovi)
            Pozicija = 0
            State = ObjectStateEnum.adStateOpen
        End Sub

        ''' <summary>
        ''' State can be set from outside in this stub, while ADO's Recordset.State is read-only.
        ''' </summary>
        Public Property State As ObjectStateEnum = ObjectStateEnum.adStateClosed

        ''' <summary>
        ''' Close keeps the rows and the position, so RecordCount, EOF and Fields still answer after
        ''' it. ADO raises an error when a closed recordset is used.
        ''' </summary>
        Public Sub Close()
            State = ObjectStateEnum.adStateClosed
        End Sub

        Public ReadOnly Property RecordCount As Integer
            Get
                Return Redovi.Count
            End Get
        End Property

        ''' <summary>True before the first record; with no MovePrevious that is only an empty recordset.</summary>
        Public ReadOnly Property BOF As Boolean
            Get
                Return Redovi.Count = 0
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return Pozicija >= Redovi.Count
            End Get
        End Property

        ''' <summary>The current record's number, from 1; -3 (adPosEOF) past the last one.</summary>
        Public ReadOnly Property AbsolutePosition As Integer
            Get
                If EOF Then Return -3
                Return Pozicija + 1
            End Get
        End Property

        Public Sub MoveFirst()
            If Redovi.Count = 0 Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
            Pozicija = 0
        End Sub

        Public Sub MoveNext()
            If EOF Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
            Pozicija += 1
        End Sub

        Public ReadOnly Property Fields As Fields
            Get
                Return New Fields(Me)
            End Get
        End Property

        Friend Function Indeks(ByVal Index As Object) As Integer
            If TypeOf Index Is String Then
                For i As Integer = 0 To Iminja.Count - 1
                    If String.Equals(Iminja(i), CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return i
                Next
                Throw New IndexOutOfRangeException("Item cannot be found in the collection corresponding to the requested name or ordinal: " & CStr(Index))
            End If
            ' An ordinal is not range-checked here. One past the last field fails only when the
            ' field's Name or Value is read, with a list or array index error rather than ADO's
            ' item-not-found error.
            Return CInt(Index)
        End Function

        Friend Function Ime(ByVal i As Integer) As String
            Return Iminja(i)
        End Function

        Friend Function Vrednost(ByVal i As Integer) As Object
            If EOF Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
            Return Redovi(Pozicija)(i)
        End Function

    End Class

    Public Class Fields

        Private ReadOnly wRs As Recordset

        Friend Sub New(ByVal Rs As Recordset)
            wRs = Rs
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Object) As Field
            Get
                Return New Field(wRs, wRs.Indeks(Index))
            End Get
        End Property

    End Class

    Public Class Field

        Private ReadOnly wRs As Recordset
        Private ReadOnly wI As Integer

        Friend Sub New(ByVal Rs As Recordset, ByVal i As Integer)
            wRs = Rs
            wI = i
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return wRs.Ime(wI)
            End Get
        End Property

        ''' <summary>The current record's value; an empty dBASE field gives DBNull.</summary>
        Public ReadOnly Property Value As Object
            Get
                ' Value has no setter in this stub, unlike ADO's Field.Value, which can be
                ' assigned.
                Return wRs.Vrednost(wI)
            End Get
        End Property

    End Class

    ''' <summary>One SELECT: parsed from its text, then run on a .dbf file.</summary>
    Friend Class Prasanje

        Private ReadOnly Zborovi As New List(Of String)
        Private Poz As Integer
        Private ReadOnly Param As List(Of Parameter)
        Private SledenParam As Integer

        Private Distinct As Boolean
        Private Koloni As List(Of String)      ' Nothing for *
        Private Tabela As String
        Private ReadOnly Uslovi As New List(Of Uslov)

        Private Class Uslov
            Friend Funkcija As String           ' "", DAY, MONTH or YEAR
            Friend Kolona As String
            Friend Oper As String
            Friend Vrednost As Object
        End Class

        ''' <summary>
        ''' Only the SELECT form in the file's header is understood. OR, ORDER BY, GROUP BY, joins
        ''' and functions other than DAY, MONTH and YEAR raise NotSupportedException, where the
        ''' dBASE driver runs them.
        ''' </summary>
        Friend Sub New(ByVal Sql As String, ByVal Parametri As List(Of Parameter))
            Param = Parametri
            Razdeli(Sql)
            Ocekuvaj("SELECT")
            If Sleden().ToUpperInvariant = "DISTINCT" Then Distinct = True : Poz += 1
            If Sleden() = "*" Then
                Poz += 1
            Else
                Koloni = New List(Of String)
                Do
                    Koloni.Add(Zemi())
                    If Sleden() <> "," Then Exit Do
                    Poz += 1
                Loop
            End If
            Ocekuvaj("FROM")
            Tabela = Zemi()
            If Sleden().ToUpperInvariant = "WHERE" Then
                Poz += 1
                Do
                    Uslovi.Add(CitajUslov())
                    If Sleden().ToUpperInvariant <> "AND" Then Exit Do
                    Poz += 1
                Loop
            End If
            If Poz < Zborovi.Count Then Throw New NotSupportedException("Syntax error in query: " & Sql)
        End Sub

        Private Function CitajUslov() As Uslov
            Dim U As New Uslov
            Dim Ime As String = Zemi()
            If Sleden() = "(" Then
                U.Funkcija = Ime.ToUpperInvariant
                If U.Funkcija <> "DAY" AndAlso U.Funkcija <> "MONTH" AndAlso U.Funkcija <> "YEAR" Then Throw New NotSupportedException("Undefined function '" & Ime & "' in expression.")
                Poz += 1
                U.Kolona = Zemi()
                Ocekuvaj(")")
            Else
                U.Funkcija = ""
                U.Kolona = Ime
            End If
            U.Oper = Zemi()
            If Array.IndexOf(New String() {"=", "<>", "<", ">", "<=", ">="}, U.Oper) < 0 Then Throw New NotSupportedException("Syntax error near " & U.Oper)
            Dim V As String = Zemi()
            If V = "?" Then
                If SledenParam >= Param.Count Then Throw New InvalidOperationException("Too few parameters.")
                U.Vrednost = Param(SledenParam).Value
                SledenParam += 1
            ElseIf V.StartsWith("'") Then
                U.Vrednost = V.Substring(1, V.Length - 2).Replace("''", "'")
            Else
                U.Vrednost = Double.Parse(V, CultureInfo.InvariantCulture)
            End If
            Return U
        End Function

        Private Sub Razdeli(ByVal Sql As String)
            Dim i As Integer = 0
            While i < Sql.Length
                Dim Z As Char = Sql(i)
                If Char.IsWhiteSpace(Z) Then
                    i += 1
                ElseIf Z = "'"c Then
                    Dim j As Integer = i + 1
                    While j < Sql.Length
                        If Sql(j) = "'"c Then
                            If j + 1 < Sql.Length AndAlso Sql(j + 1) = "'"c Then j += 2 : Continue While
                            Exit While
                        End If
                        j += 1
                    End While
                    Zborovi.Add(Sql.Substring(i, Math.Min(j, Sql.Length - 1) - i + 1))
                    i = j + 1
                ElseIf Char.IsLetterOrDigit(Z) OrElse Z = "_"c OrElse Z = "."c OrElse Z = "-"c Then
                    Dim j As Integer = i + 1
                    While j < Sql.Length AndAlso (Char.IsLetterOrDigit(Sql(j)) OrElse Sql(j) = "_"c OrElse Sql(j) = "."c)
                        j += 1
                    End While
                    Zborovi.Add(Sql.Substring(i, j - i))
                    i = j
                ElseIf (Z = "<"c OrElse Z = ">"c) AndAlso i + 1 < Sql.Length AndAlso (Sql(i + 1) = "="c OrElse Sql(i + 1) = ">"c) Then
                    Zborovi.Add(Sql.Substring(i, 2))
                    i += 2
                Else
                    Zborovi.Add(Z.ToString)
                    i += 1
                End If
            End While
        End Sub

        Private Function Sleden() As String
            If Poz < Zborovi.Count Then Return Zborovi(Poz)
            Return ""
        End Function

        Private Function Zemi() As String
            If Poz >= Zborovi.Count Then Throw New NotSupportedException("Unexpected end of query.")
            Poz += 1
            Return Zborovi(Poz - 1)
        End Function

        Private Sub Ocekuvaj(ByVal Zbor As String)
            If Not String.Equals(Zemi(), Zbor, StringComparison.OrdinalIgnoreCase) Then Throw New NotSupportedException("Syntax error: " & Zbor & " expected.")
        End Sub

        ''' <summary>Reads the table and keeps the rows that meet every condition, with the columns asked for.</summary>
        Friend Sub Izvrsi(ByVal Papka As String, ByVal Iminja As List(Of String), ByVal Redovi As List(Of Object()))
            Dim Dbf As New DbfTabela(NajdiFajl(Papka))
            Dim Izbor As New List(Of Integer)
            If Koloni Is Nothing Then
                For i As Integer = 0 To Dbf.Iminja.Count - 1
                    Izbor.Add(i)
                Next
            Else
                For Each K As String In Koloni
                    Izbor.Add(Dbf.Indeks(K))
                Next
            End If
            Dim UsloviI As New List(Of Integer)
            For Each U As Uslov In Uslovi
                UsloviI.Add(Dbf.Indeks(U.Kolona))
            Next
            Iminja.Clear()
            Redovi.Clear()
            For Each i As Integer In Izbor
                Iminja.Add(Dbf.Iminja(i))
            Next
            Dim Videni As New HashSet(Of String)
            For Each Zapis As Object() In Dbf.Zapisi
                Dim Vazi As Boolean = True
                For k As Integer = 0 To Uslovi.Count - 1
                    If Not Ispolnet(Uslovi(k), Zapis(UsloviI(k))) Then Vazi = False : Exit For
                Next
                If Not Vazi Then Continue For
                Dim Red(Izbor.Count - 1) As Object
                For k As Integer = 0 To Izbor.Count - 1
                    Red(k) = Zapis(Izbor(k))
                Next
                If Distinct Then
                    Dim Kluc As New StringBuilder
                    For Each V As Object In Red
                        Kluc.Append(If(IsDBNull(V), ChrW(0), Convert.ToString(V, CultureInfo.InvariantCulture).ToUpperInvariant)).Append(ChrW(1))
                    Next
                    If Not Videni.Add(Kluc.ToString) Then Continue For
                End If
                Redovi.Add(Red)
            Next
        End Sub

        Private Function NajdiFajl(ByVal Papka As String) As String
            Dim Ime As String = Tabela
            If Not Ime.EndsWith(".dbf", StringComparison.OrdinalIgnoreCase) Then Ime &= ".dbf"
            For Each F As String In Directory.GetFiles(Papka)
                If String.Equals(Path.GetFileName(F), Ime, StringComparison.OrdinalIgnoreCase) Then Return F
            Next
            Throw New FileNotFoundException("[ODBC dBASE Driver] Could not find the object '" & Tabela & "'.", Path.Combine(Papka, Ime))
        End Function

        Private Shared Function Ispolnet(ByVal U As Uslov, ByVal V As Object) As Boolean
            If IsDBNull(V) OrElse U.Vrednost Is Nothing OrElse IsDBNull(U.Vrednost) Then Return False
            If U.Funkcija <> "" Then
                If Not TypeOf V Is Date Then Return False
                Dim D As Date = CDate(V)
                V = CDbl(If(U.Funkcija = "DAY", D.Day, If(U.Funkcija = "MONTH", D.Month, D.Year)))
            End If
            Dim Razlika As Integer
            Dim B1, B2 As Double
            If Not TypeOf V Is String AndAlso Not TypeOf V Is Date AndAlso _
                   Double.TryParse(Convert.ToString(V, CultureInfo.InvariantCulture), NumberStyles.Float, CultureInfo.InvariantCulture, B1) AndAlso _
                   Double.TryParse(Convert.ToString(U.Vrednost, CultureInfo.InvariantCulture).Trim, NumberStyles.Float, CultureInfo.InvariantCulture, B2) Then
                Razlika = B1.CompareTo(B2)
            Else
                Razlika = String.Compare(Convert.ToString(V, CultureInfo.InvariantCulture).TrimEnd, _
                                         Convert.ToString(U.Vrednost, CultureInfo.InvariantCulture).TrimEnd, StringComparison.OrdinalIgnoreCase)
            End If
            Select Case U.Oper
                Case "=" : Return Razlika = 0
                Case "<>" : Return Razlika <> 0
                Case "<" : Return Razlika < 0
                Case ">" : Return Razlika > 0
                Case "<=" : Return Razlika <= 0
                Case Else : Return Razlika >= 0
            End Select
        End Function

    End Class

    ''' <summary>A dBASE III table file: its field names and its records (deleted ones left out).</summary>
    Friend Class DbfTabela

        Friend ReadOnly Iminja As New List(Of String)
        Friend ReadOnly Zapisi As New List(Of Object())

        Friend Sub New(ByVal Fajl As String)
            Dim B As Byte() = File.ReadAllBytes(Fajl)
            Dim BrZapisi As Integer = BitConverter.ToInt32(B, 4)
            Dim DolzGlava As Integer = BitConverter.ToInt16(B, 8)
            Dim DolzZapis As Integer = BitConverter.ToInt16(B, 10)
            Dim Kod As Encoding = Kodiranje(B(29))
            Dim Tipovi As New List(Of Char), Dolzini As New List(Of Integer), Decimali As New List(Of Integer)
            Dim p As Integer = 32
            While p + 32 <= DolzGlava AndAlso B(p) <> &HD
                Dim Ime As String = Encoding.ASCII.GetString(B, p, 11)
                Dim Nula As Integer = Ime.IndexOf(ChrW(0))
                Iminja.Add(If(Nula >= 0, Ime.Substring(0, Nula), Ime).Trim)
                Tipovi.Add(ChrW(B(p + 11)))
                Dolzini.Add(B(p + 16))
                Decimali.Add(B(p + 17))
                p += 32
            End While
            For z As Integer = 0 To BrZapisi - 1
                Dim Pocetok As Integer = DolzGlava + z * DolzZapis
                If Pocetok + DolzZapis > B.Length Then Exit For
                If B(Pocetok) = AscW("*"c) Then Continue For
                Dim Zapis(Iminja.Count - 1) As Object
                Dim q As Integer = Pocetok + 1
                For k As Integer = 0 To Iminja.Count - 1
                    Zapis(k) = Pole(Tipovi(k), Kod.GetString(B, q, Dolzini(k)))
                    q += Dolzini(k)
                Next
                Zapisi.Add(Zapis)
            Next
        End Sub

        Private Shared Function Kodiranje(ByVal Jazik As Byte) As Encoding
            Select Case Jazik
                Case &H1 : Return Encoding.GetEncoding(437)
                Case &H2 : Return Encoding.GetEncoding(850)
                Case &HC9 : Return Encoding.GetEncoding(1251)
                Case Else : Return Encoding.GetEncoding(1252)
            End Select
        End Function

        Private Shared Function Pole(ByVal Tip As Char, ByVal Tekst As String) As Object
            Select Case Char.ToUpperInvariant(Tip)
                Case "C"c
                    Tekst = Tekst.TrimEnd(" "c, ChrW(0))
                    If Tekst = "" Then Return DBNull.Value
                    Return Tekst
                Case "N"c, "F"c
                    Dim Broj As Double
                    If Double.TryParse(Tekst.Trim, NumberStyles.Float, CultureInfo.InvariantCulture, Broj) Then Return Broj
                    Return DBNull.Value
                Case "D"c
                    Dim Datum As Date
                    If Date.TryParseExact(Tekst.Trim, "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, Datum) Then Return Datum
                    Return DBNull.Value
                Case "L"c
                    Select Case Tekst.Trim.ToUpperInvariant
                        Case "T", "Y" : Return True
                        Case "F", "N" : Return False
                        Case Else : Return DBNull.Value
                    End Select
                ' Any other field type, such as a memo, gives its raw trimmed text. A dBASE III
                ' memo therefore yields the block number stored in the record, not the text the
                ' driver reads from the memo file.
                Case Else
                    Return Tekst.Trim
            End Select
        End Function

        Friend Function Indeks(ByVal Ime As String) As Integer
            For i As Integer = 0 To Iminja.Count - 1
                If String.Equals(Iminja(i), Ime, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Throw New InvalidOperationException("[ODBC dBASE Driver] Too few parameters. Expected 1. (no field " & Ime & ")")
        End Function

    End Class

End Namespace
