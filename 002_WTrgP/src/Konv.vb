Option Strict Off
Option Explicit On

''' <summary>
''' Converts text and database values to numbers, dates and strings. Invalid input becomes 0, "" or
''' DefDatum instead of raising an error. Numbers are read and written with a dot as the decimal
''' point, whatever the regional settings, as in KonvDosBr. The same file is compiled into WTrgP and
''' into wFiscP, so it uses no WinForms types.
''' </summary>
Public Module Konv
    ' ====================================================================
    '
    '  Opis: Konverzija na tekst i objekti (polinja od baza) vo broevi,
    '        datumi i tekst
    '
    ' ====================================================================

    ''' <summary>
    ''' The date that stands for "no date": ObjVoDate and TxtVoDate return it for DBNull, empty or
    ''' unreadable input, and callers send it to the database as NULL.
    ''' </summary>
    Public Const DefDatum As Date = #1/1/1900#

#Region " Broevi "

    ' ====================================================================
    Private Function NumFormat() As Globalization.NumberFormatInfo
        ' ====================================================================

        ' Opis:   Formatot za konverzija na broevite: tocka za decimalite,
        '         zapirka za iljadite ("1,500.00" kako sto go pisuva programata)

        ' ====================================================================

        Dim wNumFormat As Globalization.NumberFormatInfo
        ' CurrentInfo is read-only, so the settings are changed on a clone.
        wNumFormat = CType(Globalization.NumberFormatInfo.CurrentInfo.Clone(), Globalization.NumberFormatInfo)
        wNumFormat.NumberGroupSeparator = ","
        wNumFormat.NumberDecimalSeparator = "."
        Return wNumFormat
    End Function

    ''' <summary>
    ''' "" or Nothing gives 0, and so does any text that is not a whole number, such as "abc" or
    ''' "1.5".
    ''' </summary>
    Public Function TxtVoInt(ByVal Txt As String) As Integer
        Try
            If Txt = "" Then Return 0
            Return Convert.ToInt32(Txt, NumFormat())
        Catch
            Return 0
        End Try
    End Function

    Public Function TxtVoInt16(ByVal Txt As String) As Short
        Try
            If Txt = "" Then Return 0
            Return Convert.ToInt16(Txt, NumFormat())
        Catch
            Return 0
        End Try
    End Function

    Public Function TxtVoLong(ByVal Txt As String) As Long
        Try
            If Txt = "" Then Return 0
            Return Convert.ToInt64(Txt, NumFormat())
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' "3.50" gives 3.5. Empty or unreadable text gives 0.
    ''' </summary>
    Public Function TxtVoDec(ByVal Txt As String) As Decimal
        Try
            If Txt = "" Then Return 0
            Return Convert.ToDecimal(Txt, NumFormat())
        Catch
            Return 0
        End Try
    End Function

    Public Function TxtVoSingle(ByVal Txt As String) As Single
        Try
            If Txt = "" Then Return 0
            Return Convert.ToSingle(Txt, NumFormat())
        Catch
            Return 0
        End Try
    End Function

    Public Function TxtVoDouble(ByVal Txt As String) As Double
        Try
            If Txt = "" Then Return 0
            Return Convert.ToDouble(Txt, NumFormat())
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' DBNull, Nothing and values that do not convert give 0. Text is read like TxtVoInt; a Decimal
    ''' or Double is rounded to the nearest whole number.
    ''' </summary>
    Public Function ObjVoInt(ByVal Obj As Object) As Integer
        Try
            If Obj Is DBNull.Value Then Return 0
            Return Convert.ToInt32(Obj, NumFormat())
        Catch
            Return 0
        End Try
    End Function

    Public Function ObjVoInt64(ByVal Obj As Object) As Long
        Try
            If Obj Is DBNull.Value Then Return 0
            Return Convert.ToInt64(Obj, NumFormat())
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Values outside 0..255 also give 0.
    ''' </summary>
    Public Function ObjVoByte(ByVal Obj As Object) As Byte
        Try
            If Obj Is DBNull.Value Then Return 0
            Return Convert.ToByte(Obj, NumFormat())
        Catch
            Return 0
        End Try
    End Function

    Public Function ObjVoDec(ByVal Obj As Object) As Decimal
        Try
            If Obj Is DBNull.Value Then Return 0
            Return Convert.ToDecimal(Obj, NumFormat())
        Catch
            Return 0
        End Try
    End Function

    Public Function ObjVoSingle(ByVal Obj As Object) As Single
        Try
            If Obj Is DBNull.Value Then Return 0
            Return Convert.ToSingle(Obj, NumFormat())
        Catch
            Return 0
        End Try
    End Function

    Public Function ObjVoDouble(ByVal Obj As Object) As Double
        Try
            If Obj Is DBNull.Value Then Return 0
            Return Convert.ToDouble(Obj, NumFormat())
        Catch
            Return 0
        End Try
    End Function

#End Region

#Region " Tekst "

    ''' <summary>
    ''' A DBNull field gives "". Other values go through Convert.ToString, so numbers and dates are
    ''' written in the regional format.
    ''' </summary>
    Public Function ObjVoStr(ByVal Obj As Object) As String
        If Obj Is DBNull.Value Then Return ""
        Return Convert.ToString(Obj)
    End Function

    ''' <summary>
    ''' Like ObjVoStr, but a number is written with a dot as the decimal point: 2.5 gives "2.5" on
    ''' any machine, as report formulas need.
    ''' </summary>
    Public Function ObjVoStrSoTocka(ByVal Obj As Object) As String
        If Obj Is DBNull.Value Then Return ""
        Return Convert.ToString(Obj, NumFormat())
    End Function

    ''' <summary>
    ''' 0 means no number yet and gives "", so an empty box can be filled with the next number.
    ''' </summary>
    Public Function IntVoStr(ByVal Broj As Integer) As String
        If Broj = 0 Then Return ""
        Return Broj.ToString()
    End Function

    ''' <summary>
    ''' A Long as text, as IntVoStr: 0 gives "".
    ''' </summary>
    Public Function LongVoStr(ByVal Broj As Long) As String
        If Broj = 0 Then Return ""
        Return Broj.ToString()
    End Function

    ''' <summary>
    ''' The Excel column name of a 1-based column number: 1 gives "A", 26 "Z", 27 "AA", 53 "BA".
    ''' 0 or less gives "".
    ''' </summary>
    Public Function ConvertToAlpha(ByVal liInt As Integer) As String
        Dim Rez As String = ""
        Do While liInt > 0
            liInt -= 1
            Rez = Chr(65 + (liInt Mod 26)) & Rez
            liInt \= 26
        Loop
        Return Rez
    End Function

#End Region

#Region " Datumi "

    ''' <summary>
    ''' Day-first forms the program writes, tried after the regional formats: "dd.MM.yyyy" (also
    ''' with "/" or "-" and with a two-digit year), optionally followed by a time.
    ''' </summary>
    Private ReadOnly FormatiDatum() As String = { _
        "d.M.yyyy", "d.M.yy", "d.M.yyyy H:mm:ss", "d.M.yyyy H:mm", "d.M.yy H:mm:ss", "d.M.yy H:mm", _
        "d/M/yyyy", "d/M/yy", "d/M/yyyy H:mm:ss", "d/M/yyyy H:mm", "d/M/yy H:mm:ss", "d/M/yy H:mm", _
        "d-M-yyyy", "d-M-yy", "d-M-yyyy H:mm:ss", "d-M-yyyy H:mm", "d-M-yy H:mm:ss", "d-M-yy H:mm"}

    ''' <summary>
    ''' Reads first what the regional settings write (ToShortDateString, ToString), then
    ''' "25.03.2024", "25/03/2024 14:30:00" and other day-first forms, then anything the regional
    ''' settings read. "" and unreadable text give DefDatum.
    ''' </summary>
    Public Function TxtVoDate(ByVal Txt As String) As Date
        Dim wDatum As Date
        If Txt = "" Then Return DefDatum
        Txt = Txt.Trim()
        If Date.TryParseExact(Txt, Globalization.DateTimeFormatInfo.CurrentInfo.GetAllDateTimePatterns(), Globalization.CultureInfo.CurrentCulture, _
                              Globalization.DateTimeStyles.None, wDatum) Then Return wDatum
        If Date.TryParseExact(Txt, FormatiDatum, Globalization.CultureInfo.InvariantCulture, _
                              Globalization.DateTimeStyles.None, wDatum) Then Return wDatum
        If Date.TryParse(Txt, wDatum) Then Return wDatum
        Return DefDatum
    End Function

    ''' <summary>
    ''' A Date is returned as it is, text is read by TxtVoDate, and DBNull, Nothing or anything that
    ''' is not a date gives DefDatum.
    ''' </summary>
    Public Function ObjVoDate(ByVal Obj As Object) As Date
        If Obj Is Nothing OrElse Obj Is DBNull.Value Then Return DefDatum
        If TypeOf Obj Is Date Then Return CDate(Obj)
        If TypeOf Obj Is String Then Return TxtVoDate(CStr(Obj))
        Try
            Return Convert.ToDateTime(Obj)
        Catch
            Return DefDatum
        End Try
    End Function

    ''' <summary>
    ''' The date part of a date or date-and-time text, as "dd.MM.yyyy" for report headers:
    ''' "25.03.2024 14:30:00" gives "25.03.2024". "" and unreadable text give "".
    ''' </summary>
    Public Function DateTimeVoDat(ByVal Txt As String) As String
        Dim wDatum As Date = TxtVoDate(Txt)
        If wDatum = DefDatum Then Return ""
        Return wDatum.ToString("dd.MM.yyyy", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' A date as "MM/dd/yyyy" text for SQL statements: 5 March 2024 gives "03/05/2024".
    ''' </summary>
    Public Function VoSqlDat(ByVal dDatum As Date) As String
        Return dDatum.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture)
    End Function

#End Region

End Module
