Option Strict Off
Option Explicit On

Imports System.Globalization

''' <summary>
''' Date and time helpers. A module, so the screens call the members with or without the DatVre.
''' prefix. Dates written as text follow the program's day/month/year order (see
''' UnvStr.DatumVoStrDMY) and are read with the invariant culture, whatever the regional settings.
''' </summary>
Public Module DatVre

    ''' <summary>
    ''' How a report period filters its date column (FLXG definitions): None means the period has no
    ''' date, Range uses both dates, the others compare with the start date only.
    ''' </summary>
    Public Enum TipDatOpseg
        None
        Equal
        GreaterEqual
        LessEqual
        GreaterThan
        LessThan
        Range
    End Enum

#Region " Pocetok i kraj na period "

    ''' <summary>
    ''' 1 January of the year of Datum.
    ''' </summary>
    Public Function PrvDatumGod(ByVal Datum As Date) As Date
        Return New Date(Datum.Year, 1, 1)
    End Function

    ''' <summary>
    ''' 31 December of the year of Datum.
    ''' </summary>
    Public Function PosledenDenVoGodinata(ByVal Datum As Date) As Date
        Return New Date(Datum.Year, 12, 31)
    End Function

    ''' <summary>
    ''' The first day of the month of Datum.
    ''' </summary>
    Public Function PrvDatumMesec(ByVal Datum As Date) As Date
        Return New Date(Datum.Year, Datum.Month, 1)
    End Function

    ''' <summary>
    ''' The first day of month Mesec ("1".."12") in the year of Datum.
    ''' </summary>
    Public Function PrvDatumNekojMesec(ByVal Mesec As String, ByVal Datum As Date) As Date
        Return New Date(Datum.Year, CInt(Mesec), 1)
    End Function

    ''' <summary>
    ''' The last day of the month of Datum, e.g. 29 February in a leap year.
    ''' </summary>
    Public Function PosledenDatumMesec(ByVal Datum As Date) As Date
        Return PrvDatumMesec(Datum).AddMonths(1).AddDays(-1)
    End Function

    Public Function PosledenDatVoMesec(ByVal Datum As Date) As Date
        Return PosledenDatumMesec(Datum)
    End Function

    ''' <summary>
    ''' The given day (as text, e.g. "15") of the month of Datum.
    ''' </summary>
    Public Function NekojDatVoMesec(ByVal Den As String, ByVal Datum As Date) As Date
        Return New Date(Datum.Year, Datum.Month, Convert.ToInt32(Den))
    End Function

    ''' <summary>
    ''' 23:59:59 of the day of Datum, so a range that ends here takes in the whole day.
    ''' </summary>
    Public Function PoslednaSekundaVoDatumot(ByVal Datum As Date) As Date
        Return Datum.Date.AddDays(1).AddSeconds(-1)
    End Function

    ''' <summary>
    ''' The ledger (GLK) reports need both dates in one year. When the start date is moved into
    ''' another year, the end date becomes the last day of that year; otherwise it stays as it is.
    ''' </summary>
    Public Function DatumDoIntelGLK(ByVal DatumOd As Date, ByVal DatumDo As Date) As Date
        If DatumOd.Year <> DatumDo.Year Then Return PosledenDenVoGodinata(DatumOd)
        Return DatumDo
    End Function

#End Region

#Region " Server "

    ''' <summary>
    ''' The current date and time of the SQL server, through sp_SistemskoVreme on the open
    ''' connection modPrv.cn, so every workstation works with the same day. With SamoDatum the time
    ''' is dropped (midnight of the server's day).
    ''' </summary>
    Public Function DatumNaServerot(ByVal SamoDatum As Boolean) As Date
        Dim sqlComm As New SqlClient.SqlCommand
        Dim Vreme As Date
        With sqlComm
            .Connection = modPrv.cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_SistemskoVreme"
            .Parameters.Add(New SqlClient.SqlParameter("@SysVreme", SqlDbType.DateTime))
            .Parameters("@SysVreme").Direction = ParameterDirection.Output
            .ExecuteNonQuery()
            Vreme = Convert.ToDateTime(.Parameters("@SysVreme").Value)
        End With
        If SamoDatum Then Return Vreme.Date
        Return Vreme
    End Function

#End Region

#Region " Od tekst vo datum "

    ''' <summary>
    ''' Joins a day/month/year date ("31/12/2050" or "1/1/2000") and a time ("00:00:00") into one
    ''' value. Text in any other form raises FormatException.
    ''' </summary>
    Public Function NapraviDatumVreme(ByVal Datum As String, ByVal Vreme As String) As Date
        Return Date.ParseExact(Datum.Trim & " " & Vreme.Trim, "d/M/yyyy H:m:s", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Reads a six-digit year-month-day date, as in barcode best-before fields ("100101" is
    ''' 1 January 2010). Returns True and sets Datum only when the text is a valid date; otherwise
    ''' Datum keeps its value.
    ''' </summary>
    Public Function NapraviDatumYMD(ByVal GGMMDD As String, ByRef Datum As Date) As Boolean
        Dim Procitan As Date
        If Not Date.TryParseExact(GGMMDD, "yyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, Procitan) Then Return False
        Datum = Procitan
        Return True
    End Function

    ''' <summary>
    ''' Reads a month/day/year date ("12/31/2023") into Datum. Text in any other form raises
    ''' FormatException and Datum keeps its value.
    ''' </summary>
    Public Sub NapraviDatumMDY(ByVal MDY As String, ByRef Datum As Date)
        Datum = Date.ParseExact(MDY.Trim, "M/d/yyyy", CultureInfo.InvariantCulture)
    End Sub

#End Region

#Region " Od datum vo tekst "

    ''' <summary>
    ''' Time stamp for the name of a generated file, down to the millisecond so files made one after
    ''' another do not collide, e.g. "20240131_142530_075".
    ''' </summary>
    Public Function DatVreStringZaImeFile() As String
        Return Date.Now.ToString("yyyyMMdd_HHmmss_fff", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Version stamp of a saved picture, e.g. "20240131142530".
    ''' </summary>
    Public Function DatVreStringZaImeSlika() As String
        Return Date.Now.ToString("yyyyMMddHHmmss", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' "31.01.2024".
    ''' </summary>
    Public Function DatVreString_dd_MM_yyyy(ByVal Datum As Date) As String
        Return Datum.ToString("dd.MM.yyyy", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Day, month and two-digit year without separators: "310124".
    ''' </summary>
    Public Function DatVreString_DDMMGG(ByVal Datum As Date) As String
        Return Datum.ToString("ddMMyy", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Name of the month 1 to 12. With VoMakKod the name is in the Latin letters that the program's
    ''' Macedonian fonts print as Cyrillic (as the other printed texts, "Rok na traewe"); otherwise
    ''' it is in Cyrillic.
    ''' </summary>
    Public Function VratiMesecIme(ByVal Mesec As Integer, ByVal VoMakKod As Boolean) As String
        If VoMakKod Then
            Return New String() {"januari", "fevruari", "mart", "april", "maj", "juni", "juli", "avgust", _
                                 "septemvri", "oktomvri", "noemvri", "dekemvri"}(Mesec - 1)
        End If
        Return New String() {"јануари", "февруари", "март", "април", "мај", "јуни", "јули", "август", _
                             "септември", "октомври", "ноември", "декември"}(Mesec - 1)
    End Function

#End Region

#Region " Periodi "

    ''' <summary>
    ''' True when the new period selects the same rows as the old one. Only the dates that the type
    ''' uses are compared (both for Range, the start date for the others); times are ignored.
    ''' </summary>
    Public Function IstOpseg(ByVal NovOd As Date, ByVal NovDo As Date, ByVal StarOd As Date, ByVal StarDo As Date, ByVal Tip As TipDatOpseg) As Boolean
        If Tip = TipDatOpseg.None Then Return True
        If Tip = TipDatOpseg.Range Then Return NovOd.Date = StarOd.Date AndAlso NovDo.Date = StarDo.Date
        Return NovOd.Date = StarOd.Date
    End Function

    ''' <summary>
    ''' True when every row of the new period is already in the rows loaded for the old one, so they
    ''' can be filtered in memory instead of read again: a narrower range, a later start for
    ''' GreaterEqual/GreaterThan, an earlier one for LessEqual/LessThan, the same day for Equal.
    ''' </summary>
    Public Function VleguvaVoOpseg(ByVal NovOd As Date, ByVal NovDo As Date, ByVal StarOd As Date, ByVal StarDo As Date, ByVal Tip As TipDatOpseg) As Boolean
        Select Case Tip
            Case TipDatOpseg.None
                Return True
            Case TipDatOpseg.Range
                Return NovOd.Date >= StarOd.Date AndAlso NovDo.Date <= StarDo.Date
            Case TipDatOpseg.GreaterEqual, TipDatOpseg.GreaterThan
                Return NovOd.Date >= StarOd.Date
            Case TipDatOpseg.LessEqual, TipDatOpseg.LessThan
                Return NovOd.Date <= StarOd.Date
            Case Else
                Return NovOd.Date = StarOd.Date
        End Select
    End Function

#End Region

End Module
