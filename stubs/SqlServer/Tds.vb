' Stand-in for SQL Server: reading and writing the TDS 7.4 byte stream (MS-TDS) that
' System.Data.SqlClient speaks - a reader over one request, a writer of response tokens, and
' TipInfo, the TYPE_INFO of a parameter or result column with its value encoding.

Imports System.Data.SqlTypes
Imports System.Globalization
Imports System.IO
Imports System.Text

' Reads a request message (little-endian, as TDS carries it).
Friend Class Citac
    Private ReadOnly b As Byte()
    Public Poz As Integer

    Public Sub New(ByVal Podatoci As Byte())
        b = Podatoci
    End Sub

    Public ReadOnly Property Ostanuva As Integer
        Get
            Return b.Length - Poz
        End Get
    End Property

    Public Function Vidi() As Byte
        Return b(Poz)
    End Function

    Public Function Bajt() As Byte
        Poz += 1
        Return b(Poz - 1)
    End Function

    Public Function Kratok() As Integer
        Poz += 2
        Return BitConverter.ToUInt16(b, Poz - 2)
    End Function

    Public Function Cel() As Integer
        Poz += 4
        Return BitConverter.ToInt32(b, Poz - 4)
    End Function

    Public Function Bajti(ByVal n As Integer) As Byte()
        Dim r(n - 1) As Byte
        Array.Copy(b, Poz, r, 0, n)
        Poz += n
        Return r
    End Function

    Public Function Del(ByVal Od As Integer) As Byte()
        Dim r(Poz - Od - 1) As Byte
        Array.Copy(b, Od, r, 0, Poz - Od)
        Return r
    End Function

    Public Function Unicode(ByVal Znaci As Integer) As String
        Return Encoding.Unicode.GetString(Bajti(Znaci * 2))
    End Function

    ' B_VARCHAR: a byte count of characters, then UTF-16.
    Public Function BVarchar() As String
        Return Unicode(Bajt())
    End Function

    ' Skips ALL_HEADERS, which starts SQL batch, RPC and transaction requests.
    Public Sub PreskokniZaglavja()
        ' Only the total length of ALL_HEADERS is read and the headers themselves are skipped, so
        ' a transaction descriptor in them has no effect here, whereas SQL Server uses it to run
        ' the request inside the client's transaction.
        Dim Vkupno As Integer = BitConverter.ToInt32(b, Poz)
        Poz += Vkupno
    End Sub
End Class

' Builds the tokens of a response.
Friend Class Pisuvac
    Public ReadOnly m As New MemoryStream

    Public Sub Bajt(ByVal v As Integer)
        m.WriteByte(CByte(v And &HFF))
    End Sub

    Public Sub Kratok(ByVal v As Integer)
        Bajt(v) : Bajt(v >> 8)
    End Sub

    Public Sub Cel(ByVal v As Integer)
        Bajti(BitConverter.GetBytes(v))
    End Sub

    Public Sub Dolg(ByVal v As Long)
        Bajti(BitConverter.GetBytes(v))
    End Sub

    Public Sub Bajti(ByVal v As Byte())
        m.Write(v, 0, v.Length)
    End Sub

    Public Sub BVarchar(ByVal s As String)
        Bajt(s.Length)
        Bajti(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub UsVarchar(ByVal s As String)
        Kratok(s.Length)
        Bajti(Encoding.Unicode.GetBytes(s))
    End Sub

    Public ReadOnly Property Dolzina As Integer
        Get
            Return CInt(m.Length)
        End Get
    End Property

    ' A token whose body is preceded by its length in two bytes.
    Public Sub SoDolzina(ByVal Token As Integer, ByVal Telo As Pisuvac)
        Bajt(Token)
        Kratok(Telo.Dolzina)
        Bajti(Telo.m.ToArray())
    End Sub

    Public Sub EnvChange(ByVal Tip As Integer, ByVal Novo As String, ByVal Staro As String)
        Dim t As New Pisuvac
        t.Bajt(Tip) : t.BVarchar(Novo) : t.BVarchar(Staro)
        SoDolzina(&HE3, t)
    End Sub

    Public Sub EnvChangeBajti(ByVal Tip As Integer, ByVal Novo As Byte(), ByVal Staro As Byte())
        Dim t As New Pisuvac
        t.Bajt(Tip)
        t.Bajt(Novo.Length) : t.Bajti(Novo)
        t.Bajt(Staro.Length) : t.Bajti(Staro)
        SoDolzina(&HE3, t)
    End Sub

    ' ERROR (0xAA) with SQL Server's number, state and class.
    Public Sub Greska(ByVal Broj As Integer, ByVal Klasa As Integer, ByVal Poraka As String, Optional ByVal Proc As String = "")
        Dim t As New Pisuvac
        ' The state byte here is always 1, and so is the line number written at the end of the
        ' token, whereas SQL Server sends the real state of the error and the line of the batch or
        ' procedure where it was raised.
        t.Cel(Broj) : t.Bajt(1) : t.Bajt(Klasa)
        t.UsVarchar(Poraka)
        t.BVarchar(Environment.MachineName)
        t.BVarchar(Proc)
        t.Cel(1)
        SoDolzina(&HAA, t)
    End Sub

    ' DONE (0xFD), DONEPROC (0xFE) or DONEINPROC (0xFF).
    Public Sub Done(ByVal Token As Integer, ByVal Status As Integer, ByVal Komanda As Integer, ByVal Redovi As Long)
        Bajt(Token) : Kratok(Status) : Kratok(Komanda) : Dolg(Redovi)
    End Sub

    ' COLMETADATA (0x81) and then one ROW (0xD1) for each row.
    Public Sub Rezultat(ByVal Iminja As List(Of String), ByVal Tipovi As List(Of TipInfo), ByVal Redovi As List(Of Object()))
        Bajt(&H81)
        Kratok(Iminja.Count)
        For i As Integer = 0 To Iminja.Count - 1
            ' Every column gets the same UserType 0 and the same nullable flag, whatever its
            ' source, whereas SQL Server sets these flags per column, for example clearing
            ' nullable for NOT NULL columns and marking identity or computed columns.
            Cel(0)          ' UserType
            Kratok(1)       ' Flags: nullable
            Tipovi(i).PisiInfo(Me)
            BVarchar(Iminja(i))
        Next
        For Each Red As Object() In Redovi
            Bajt(&HD1)
            For i As Integer = 0 To Iminja.Count - 1
                Tipovi(i).PisiVrednost(Me, Red(i))
            Next
        Next
    End Sub
End Class

' TYPE_INFO of a parameter or column, and its value as TDS writes it.
Friend Class TipInfo
    Public Tip As Byte
    Public Dolzina As Integer
    Public Prec As Byte
    Public Skala As Byte
    Public Kolacija As Byte()

    Public Const INTN As Byte = &H26, BITN As Byte = &H68, FLTN As Byte = &H6D, MONEYN As Byte = &H6E
    Public Const DATETIMN As Byte = &H6F, DECIMALN As Byte = &H6A, NUMERICN As Byte = &H6C, GUIDN As Byte = &H24
    Public Const DATEN As Byte = &H28, TIMEN As Byte = &H29, DATETIME2N As Byte = &H2A, DATETIMEOFFSETN As Byte = &H2B
    Public Const BIGVARBIN As Byte = &HA5, BIGBINARY As Byte = &HAD, BIGVARCHR As Byte = &HA7, BIGCHAR As Byte = &HAF
    Public Const NVARCHAR As Byte = &HE7, NCHAR As Byte = &HEF, IMAGE As Byte = &H22, TEXT As Byte = &H23, NTEXT As Byte = &H63

    ' Cyrillic_General_CI_AS: LCID 0x0419, case-insensitive, code page 1251.
    Public Shared ReadOnly KolacijaBaza As Byte() = {&H19, &H4, &HD0, 0, 0}

    Public Sub New(ByVal t As Byte, Optional ByVal d As Integer = 0, Optional ByVal p As Byte = 0, Optional ByVal s As Byte = 0)
        Tip = t : Dolzina = d : Prec = p : Skala = s
        If EZnak() Then Kolacija = KolacijaBaza
    End Sub

    Private Function EZnak() As Boolean
        Return Tip = BIGVARCHR OrElse Tip = BIGCHAR OrElse Tip = NVARCHAR OrElse Tip = NCHAR OrElse Tip = TEXT OrElse Tip = NTEXT
    End Function

    Private Function EKratokDolg() As Boolean
        Return EZnak() AndAlso Tip <> TEXT AndAlso Tip <> NTEXT OrElse Tip = BIGVARBIN OrElse Tip = BIGBINARY
    End Function

    Private Function EPlp() As Boolean
        Return EKratokDolg() AndAlso Dolzina = &HFFFF
    End Function

    Private Function EUnicode() As Boolean
        Return Tip = NVARCHAR OrElse Tip = NCHAR OrElse Tip = NTEXT
    End Function

    ' The code page of a char/varchar/text value comes from its collation.
    Private Function Kodiranje() As Encoding
        If EUnicode() Then Return Encoding.Unicode
        Dim Lcid As Integer = CInt(Kolacija(0)) Or (CInt(Kolacija(1)) << 8) Or ((CInt(Kolacija(2)) And &HF) << 16)
        If Kolacija(4) = 0 Then
            Try
                Return Encoding.GetEncoding(New CultureInfo(Lcid).TextInfo.ANSICodePage)
            Catch
            End Try
        End If
        Return Encoding.GetEncoding(1252)
    End Function

    '------------------------------------------------------------------ reading a request
    Public Shared Function Citaj(ByVal c As Citac) As TipInfo
        Dim t As New TipInfo(c.Bajt())
        Select Case t.Tip
            Case INTN, BITN, FLTN, MONEYN, DATETIMN, GUIDN
                t.Dolzina = c.Bajt()
            Case DECIMALN, NUMERICN
                t.Dolzina = c.Bajt() : t.Prec = c.Bajt() : t.Skala = c.Bajt()
            Case DATEN
            Case TIMEN, DATETIME2N, DATETIMEOFFSETN
                t.Skala = c.Bajt()
            Case BIGVARBIN, BIGBINARY
                t.Dolzina = c.Kratok()
            Case BIGVARCHR, BIGCHAR, NVARCHAR, NCHAR
                t.Dolzina = c.Kratok() : t.Kolacija = c.Bajti(5)
            Case IMAGE
                t.Dolzina = c.Cel()
            Case TEXT, NTEXT
                t.Dolzina = c.Cel() : t.Kolacija = c.Bajti(5)
            Case Else
                ' Parameter types outside these cases throw, whereas SQL Server also accepts other
                ' parameter types, such as xml, sql_variant and table-valued parameters.
                Throw New NotSupportedException("The stand-in does not take parameters of TDS type 0x" & t.Tip.ToString("X2") & ".")
        End Select
        Return t
    End Function

    Public Function CitajVrednost(ByVal c As Citac) As Object
        Dim b As Byte()
        If EPlp() Then
            b = CitajPlp(c)
        ElseIf EKratokDolg() Then
            Dim n As Integer = c.Kratok()
            If n = &HFFFF Then Return DBNull.Value
            b = c.Bajti(n)
        ElseIf Tip = TEXT OrElse Tip = NTEXT OrElse Tip = IMAGE Then
            Dim n As Integer = c.Cel()
            If n = -1 Then Return DBNull.Value
            b = c.Bajti(n)
        Else
            Dim n As Integer = c.Bajt()
            If n = 0 Then Return DBNull.Value
            b = c.Bajti(n)
        End If
        If b Is Nothing Then Return DBNull.Value
        Select Case Tip
            Case INTN
                Select Case b.Length
                    Case 1 : Return b(0)
                    Case 2 : Return BitConverter.ToInt16(b, 0)
                    Case 4 : Return BitConverter.ToInt32(b, 0)
                    Case Else : Return BitConverter.ToInt64(b, 0)
                End Select
            Case BITN
                Return b(0) <> 0
            Case FLTN
                If b.Length = 4 Then Return BitConverter.ToSingle(b, 0)
                Return BitConverter.ToDouble(b, 0)
            Case MONEYN
                If b.Length = 4 Then Return BitConverter.ToInt32(b, 0) / 10000D
                Return ((CLng(BitConverter.ToInt32(b, 0)) << 32) Or BitConverter.ToUInt32(b, 4)) / 10000D
            Case DATETIMN
                If b.Length = 4 Then Return New Date(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                Return New SqlDateTime(BitConverter.ToInt32(b, 0), BitConverter.ToInt32(b, 4)).Value
            Case DECIMALN, NUMERICN
                Dim d(3) As Integer
                For i As Integer = 0 To (b.Length - 1) \ 4 - 1
                    d(i) = BitConverter.ToInt32(b, 1 + i * 4)
                Next
                Return New SqlDecimal(Prec, Skala, b(0) = 1, d).Value
            Case GUIDN
                Return New Guid(b)
            Case DATEN
                Return Datum(b, 0)
            Case TIMEN
                Return New TimeSpan(Vreme(b, b.Length))
            Case DATETIME2N
                Return Datum(b, b.Length - 3).AddTicks(Vreme(b, b.Length - 3))
            Case DATETIMEOFFSETN
                Dim Pomestuvanje As Integer = BitConverter.ToInt16(b, b.Length - 2)
                Dim Utc As Date = Datum(b, b.Length - 5).AddTicks(Vreme(b, b.Length - 5))
                Return New DateTimeOffset(Utc.AddMinutes(Pomestuvanje).Ticks, TimeSpan.FromMinutes(Pomestuvanje))
            Case BIGVARBIN, BIGBINARY, IMAGE
                Return b
            Case Else
                Return Kodiranje().GetString(b)
        End Select
    End Function

    Private Shared Function Datum(ByVal b As Byte(), ByVal Od As Integer) As Date
        Return New Date(1, 1, 1).AddDays(CInt(b(Od)) Or (CInt(b(Od + 1)) << 8) Or (CInt(b(Od + 2)) << 16))
    End Function

    Private Function Vreme(ByVal b As Byte(), ByVal n As Integer) As Long
        Dim v As Long = 0
        For i As Integer = n - 1 To 0 Step -1
            v = (v << 8) Or b(i)
        Next
        Return v * CLng(Math.Pow(10, 7 - Skala))
    End Function

    ' PLP value: total length (all ones for NULL), then chunks each with its length, then 0.
    Private Shared Function CitajPlp(ByVal c As Citac) As Byte()
        Dim Vkupno As Long = BitConverter.ToInt64(c.Bajti(8), 0)
        If Vkupno = -1 Then Return Nothing
        Dim m As New MemoryStream
        Do
            Dim n As Integer = c.Cel()
            If n = 0 Then Exit Do
            m.Write(c.Bajti(n), 0, n)
        Loop
        Return m.ToArray()
    End Function

    '------------------------------------------------------------------ writing a response
    Public Sub PisiInfo(ByVal o As Pisuvac)
        o.Bajt(Tip)
        Select Case Tip
            Case INTN, BITN, FLTN, MONEYN, DATETIMN, GUIDN
                o.Bajt(Dolzina)
            Case DECIMALN, NUMERICN
                o.Bajt(Dolzina) : o.Bajt(Prec) : o.Bajt(Skala)
            Case DATEN
            Case TIMEN, DATETIME2N, DATETIMEOFFSETN
                o.Bajt(Skala)
            Case BIGVARBIN, BIGBINARY
                o.Kratok(Dolzina)
            Case BIGVARCHR, BIGCHAR, NVARCHAR, NCHAR
                o.Kratok(Dolzina) : o.Bajti(Kolacija)
            Case IMAGE
                o.Cel(Dolzina)
            Case TEXT, NTEXT
                o.Cel(Dolzina) : o.Bajti(Kolacija)
        End Select
    End Sub

    ' Writes v (a value from SQLite or from a request) as this type; Nothing/DBNull is NULL.
    Public Sub PisiVrednost(ByVal o As Pisuvac, ByVal v As Object)
        Dim Nul As Boolean = v Is Nothing OrElse TypeOf v Is DBNull
        Dim Ic As IFormatProvider = CultureInfo.InvariantCulture
        If EPlp() Then
            If Nul Then o.Dolg(-1) : Exit Sub
            Dim b As Byte() = Bajti(v)
            o.Dolg(b.Length)
            If b.Length > 0 Then o.Cel(b.Length) : o.Bajti(b)
            o.Cel(0)
            Exit Sub
        End If
        If EKratokDolg() Then
            If Nul Then o.Kratok(&HFFFF) : Exit Sub
            Dim b As Byte() = Bajti(v)
            o.Kratok(b.Length) : o.Bajti(b)
            Exit Sub
        End If
        If Nul Then o.Bajt(0) : Exit Sub
        Select Case Tip
            Case INTN
                o.Bajt(Dolzina)
                Select Case Dolzina
                    Case 1 : o.Bajt(Convert.ToByte(v, Ic))
                    Case 2 : o.Bajti(BitConverter.GetBytes(Convert.ToInt16(v, Ic)))
                    Case 4 : o.Cel(Convert.ToInt32(v, Ic))
                    Case Else : o.Dolg(Convert.ToInt64(v, Ic))
                End Select
            Case BITN
                o.Bajt(1) : o.Bajt(If(Convert.ToInt64(v, Ic) <> 0, 1, 0))
            Case FLTN
                o.Bajt(Dolzina)
                If Dolzina = 4 Then o.Bajti(BitConverter.GetBytes(Convert.ToSingle(v, Ic))) Else o.Bajti(BitConverter.GetBytes(Convert.ToDouble(v, Ic)))
            Case MONEYN
                Dim p As Long = CLng(Math.Round(Convert.ToDecimal(v, Ic) * 10000D))
                o.Bajt(Dolzina)
                If Dolzina = 4 Then o.Cel(CInt(p)) Else o.Cel(CInt(p >> 32)) : o.Cel(CInt(p << 32 >> 32))
            Case DECIMALN, NUMERICN
                Dim d As SqlDecimal = SqlDecimal.ConvertToPrecScale(New SqlDecimal(Convert.ToDecimal(v, Ic)), Prec, Skala)
                o.Bajt(17) : o.Bajt(If(d.IsPositive, 1, 0))
                For Each x As Integer In d.Data
                    o.Cel(x)
                Next
            Case DATETIMN
                Dim d As New SqlDateTime(Convert.ToDateTime(v, Ic))
                o.Bajt(Dolzina)
                If Dolzina = 4 Then
                    o.Kratok(d.DayTicks) : o.Kratok(CInt(Math.Round(d.TimeTicks / 18000.0)))
                Else
                    o.Cel(d.DayTicks) : o.Cel(d.TimeTicks)
                End If
            Case GUIDN
                o.Bajt(16) : o.Bajti(If(TypeOf v Is Guid, CType(v, Guid), New Guid(Convert.ToString(v, Ic))).ToByteArray())
            Case DATEN
                Dim Denovi As Integer = CInt((Convert.ToDateTime(v, Ic).Date - New Date(1, 1, 1)).TotalDays)
                o.Bajt(3) : o.Bajt(Denovi) : o.Bajt(Denovi >> 8) : o.Bajt(Denovi >> 16)
            Case Else
                ' Non-null values of time, datetime2, datetimeoffset, text, ntext and image reach
                ' this branch and throw, whereas SQL Server writes them. A null of those types
                ' does not throw, because the NULL byte is written before this Select.
                Throw New NotSupportedException("The stand-in does not write values of TDS type 0x" & Tip.ToString("X2") & ".")
        End Select
    End Sub

    ' Bytes of a string or binary value; char/nchar are padded with spaces to their length,
    ' varchar/nvarchar cut to it, as SQL Server does.
    Private Function Bajti(ByVal v As Object) As Byte()
        If Tip = BIGVARBIN OrElse Tip = BIGBINARY OrElse Tip = IMAGE Then
            If TypeOf v Is Byte() Then Return CType(v, Byte())
            Return Encoding.UTF8.GetBytes(Convert.ToString(v, CultureInfo.InvariantCulture))
        End If
        Dim s As String
        If TypeOf v Is Date Then
            s = CDate(v).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        Else
            s = Convert.ToString(v, CultureInfo.InvariantCulture)
        End If
        If Not EPlp() Then
            Dim Znaci As Integer = If(EUnicode(), Dolzina \ 2, Dolzina)
            If s.Length > Znaci Then s = s.Substring(0, Znaci)
            If Tip = BIGCHAR OrElse Tip = NCHAR Then s = s.PadRight(Znaci)
        End If
        Return Kodiranje().GetBytes(s)
    End Function

    ' Column type for a result column, from the type SQLite has declared for it (as in the
    ' schema), or from its values when it has none (an expression).
    Public Shared Function ZaKolona(ByVal Deklariran As String, ByVal Redovi As List(Of Object()), ByVal i As Integer) As TipInfo
        Dim d As String = If(Deklariran, "").ToUpperInvariant()
        If d = "" Then
            Dim Najden As TipInfo = Nothing
            For Each Red As Object() In Redovi
                Dim v As Object = Red(i)
                If TypeOf v Is String Then Return NizaZa(Redovi, i)
                If TypeOf v Is Double OrElse TypeOf v Is Single Then
                    Najden = New TipInfo(FLTN, 8)
                ElseIf (TypeOf v Is Long OrElse TypeOf v Is Integer) AndAlso Najden Is Nothing Then
                    Najden = New TipInfo(INTN, 4)
                ElseIf TypeOf v Is Decimal AndAlso Najden Is Nothing Then
                    Najden = New TipInfo(DECIMALN, 17, 38, 10)
                ElseIf TypeOf v Is Boolean AndAlso Najden Is Nothing Then
                    Najden = New TipInfo(BITN, 1)
                ElseIf TypeOf v Is Date AndAlso Najden Is Nothing Then
                    Najden = New TipInfo(DATETIMN, 8)
                ElseIf TypeOf v Is Byte() Then
                    Return New TipInfo(BIGVARBIN, &HFFFF)
                End If
                If TypeOf v Is Long AndAlso (CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue) AndAlso Najden.Tip = INTN Then Najden.Dolzina = 8
            Next
            If Najden IsNot Nothing Then Return Najden
            Return NizaZa(Redovi, i)
        End If
        If d.Contains("DATE") OrElse d.Contains("TIME") Then Return New TipInfo(DATETIMN, 8)
        If d.Contains("BIGINT") Then Return New TipInfo(INTN, 8)
        If d.Contains("INT") Then Return New TipInfo(INTN, 4)
        If d.Contains("BIT") OrElse d.Contains("BOOL") Then Return New TipInfo(BITN, 1)
        If d.StartsWith("DEC") OrElse d.StartsWith("NUMERIC") OrElse d.Contains("MONEY") Then
            Dim p As Byte = If(d.Contains("MONEY"), CByte(19), CByte(18)), s As Byte = 4
            Dim m As RegularExpressions.Match = RegularExpressions.Regex.Match(d, "\(\s*(\d+)\s*(?:,\s*(\d+))?\s*\)")
            If m.Success Then
                p = CByte(m.Groups(1).Value)
                s = If(m.Groups(2).Success, CByte(m.Groups(2).Value), CByte(0))
            End If
            Return New TipInfo(DECIMALN, 17, p, s)
        End If
        If d.Contains("FLOA") OrElse d.Contains("REAL") OrElse d.Contains("DOUB") Then Return New TipInfo(FLTN, 8)
        If d.Contains("BLOB") OrElse d.Contains("BINARY") OrElse d.Contains("IMAGE") Then Return New TipInfo(BIGVARBIN, &HFFFF)
        Return NizaZa(Redovi, i)
    End Function

    ' nvarchar(4000), or nvarchar(max) when a value is longer.
    Private Shared Function NizaZa(ByVal Redovi As List(Of Object()), ByVal i As Integer) As TipInfo
        For Each Red As Object() In Redovi
            If Convert.ToString(Red(i), CultureInfo.InvariantCulture).Length > 4000 Then Return New TipInfo(NVARCHAR, &HFFFF)
        Next
        Return New TipInfo(NVARCHAR, 8000)
    End Function
End Class
