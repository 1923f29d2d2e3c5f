' Maps articles to PLU codes and names for a fiscal cash register through stored procedures on the
' shared connection cn, and reads or clears the register's code data. Names are first cleaned by
' ImeArtSredenoZaFisc. Najdi_PLU_Ime does a plain lookup. Najdi_Alt_PLU_Ime tries altered name
' variants through TransfKodRadiCena and DajKodArkaFiskFix until it gets a code whose price in the
' caller's Hashtable agrees, so that table keeps one price per code. Each database method catches
' its own exception, shows it in a message box and reports failure through its return value:
' False, or an empty counter.
Imports System.Text
Imports System.Data.SqlClient


Public Class ArkaFisk

    ''' <summary>
    ''' Cleans the name in place, then passes the code and the cleaned name as inputs and the same
    ''' two variables as outputs. On success both are overwritten with the PLU code and name from
    ''' the database. The ByVal inputs are copied at the call, so filling the outputs does not alter
    ''' the query.
    ''' </summary>
    Public Shared Function Najdi_PLU_Ime(ByRef wSifArt As String, ByRef wImeArt As String) As Boolean

        wImeArt = ImeArtSredenoZaFisc(wImeArt)

        Return DajKodArkaFisk(wSifArt, wImeArt, wSifArt, wImeArt)

    End Function

    ''' <summary>
    ''' Returns True whenever the procedure runs without an exception, even if it leaves the outputs
    ''' empty; DajKodArkaFiskFix differs by also requiring a non-empty code. After an exception the
    ''' ByRef outputs keep whatever the caller held.
    ''' </summary>
    Public Shared Function DajKodArkaFisk(ByVal Sifra_Art As String, ByVal ImeArt As String, ByRef Plu_Sifra As String, ByRef Plu_Ime As String) As Boolean
        Dim cmd As New SqlClient.SqlCommand
        Dim rv As Boolean = False
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "rk_DajKod_ArkaFisk"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", Sifra_Art))
                .Parameters.Add(New SqlClient.SqlParameter("@ImeArt", ImeArt))
                ' The output widths are set here: 15 characters for the code and 50 for the name.
                .Parameters.Add(New SqlClient.SqlParameter("@Plu_Sifra", SqlDbType.VarChar, 15))
                .Parameters("@Plu_Sifra").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Plu_Ime", SqlDbType.VarChar, 50))
                .Parameters("@Plu_Ime").Direction = ParameterDirection.Output

                .ExecuteNonQuery()
                Plu_Sifra = Konv.ObjVoStr(.Parameters("@Plu_Sifra").Value)
                Plu_Ime = Konv.ObjVoStr(.Parameters("@Plu_Ime").Value)
                rv = True
            End With


        Catch ex As Exception
            MsgBox("ArkaFisk: " & ex.Message)
        End Try
        Return rv
    End Function


    ''' <summary>
    ''' Wider outputs (20 and 100) than DajKodArkaFisk. Returns True only when the trimmed PLU code
    ''' is non-empty, so an empty answer counts as no match for TransfKodRadiCena.
    ''' </summary>
    Public Shared Function DajKodArkaFiskFix(ByVal Sifra_Art As String, ByVal ImeArt As String, ByRef Plu_Sifra As String, ByRef Plu_Ime As String) As Boolean
        Dim cmd As New SqlClient.SqlCommand
        Dim rv As Boolean = False
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "rk_DajKod_ArkaFisk_Fix"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", Sifra_Art))
                .Parameters.Add(New SqlClient.SqlParameter("@ImeArt", ImeArt))
                .Parameters.Add(New SqlClient.SqlParameter("@PLU_Sifra", SqlDbType.VarChar, 20))
                .Parameters("@PLU_Sifra").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@PLU_Ime", SqlDbType.VarChar, 100))
                .Parameters("@PLU_Ime").Direction = ParameterDirection.Output

                .ExecuteNonQuery()
                Plu_Sifra = Konv.ObjVoStr(.Parameters("@Plu_Sifra").Value).Trim
                If Plu_Sifra <> "" Then
                    rv = True
                End If
                ' The name is still returned when the code is empty and rv stays False.
                Plu_Ime = Konv.ObjVoStr(.Parameters("@Plu_Ime").Value).Trim
            End With


        Catch ex As Exception
            MsgBox("ArkaFisk: " & ex.Message)
        End Try
        Return rv
    End Function

    ''' <summary>
    ''' Runs the clearing procedure with no parameters; True means only that no exception was
    ''' raised.
    ''' </summary>
    Public Shared Function BrisiArkaFisk() As Boolean
        Dim cmd As New SqlClient.SqlCommand
        Dim rv As Boolean = False
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "rk_Brisi_ArkaFisk"
                .Parameters.Clear()
                .ExecuteNonQuery()
            End With
            rv = True
        Catch ex As Exception
            MsgBox("ArkaFisk: " & ex.Message)
        End Try
        Return rv
    End Function

    ''' <summary>
    ''' Reads the counter from an output parameter of size 10. An empty string means the call
    ''' failed.
    ''' </summary>
    Public Shared Function BrojacArkaFisk() As String


        Dim cmd As New SqlClient.SqlCommand
        Dim wBroj As String
        wBroj = ""
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Brojac_ArkaFisk"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Brojac", wBroj))
                .Parameters("@Brojac").Direction = ParameterDirection.Output
                .Parameters("@Brojac").Size = 10
                .ExecuteNonQuery()
                wBroj = Konv.ObjVoStr(.Parameters("@Brojac").Value)


            End With
        Catch ex As Exception
            MsgBox("ArkaFisk " & ex.Message)
        End Try
        Return wBroj
    End Function


    ''' <summary>
    ''' Replaces commas and semicolons with spaces, trims, and collapses each run of spaces to one.
    ''' For example "Mleko,; 1l " becomes "Mleko   1l" after Replace and Trim, then "Mleko 1l".
    ''' wImeArt must not be Nothing, because Replace is called on it directly.
    ''' </summary>
    Public Shared Function ImeArtSredenoZaFisc(ByVal wImeArt As String) As String
        Dim i As Integer
        Dim PrevVal As Boolean
        Dim sb As System.Text.StringBuilder
        Dim bNedozvolArray As String = wImeArt.Replace(",", " ").Replace(";", " ").Trim()
        Dim Usage1Plus As Boolean = False
        Dim C As Char
        Dim len As Integer = bNedozvolArray.Length
        If len = 0 Then Return ""
        sb = New StringBuilder(len)
        For i = 0 To len - 1
            PrevVal = Usage1Plus
            C = bNedozvolArray(i)
            ' A space is never appended on its own; it is written only before the next non-space
            ' character. A run of spaces therefore becomes one, no trailing space is kept, and
            ' leading spaces were already trimmed.
            If C = " "c Then Usage1Plus = True Else Usage1Plus = False
            If Usage1Plus = False Then
                If PrevVal Then sb.Append(" "c)
                sb.Append(C)
            End If
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Tries name variants 1 to 4, then variant 5 with prefixes (90000) to (99999), stopping at the
    ''' first PLU code that ProveriMapirajArtCena accepts. Each try is one stored-procedure call, so
    ''' the last stage can make up to 10,000 calls. On success wSifArt and wImeArt become the found
    ''' code and name; on failure wImeArt keeps the cleaned name.
    ''' </summary>
    Public Shared Function Najdi_Alt_PLU_Ime(ByVal MapArt As Hashtable, ByRef wSifArt As String, ByRef wImeArt As String, ByVal sCena As String) As Boolean

        wImeArt = ImeArtSredenoZaFisc(wImeArt)
        Dim rv As Boolean = False
        Dim wPLU_Sifra As String, wPLU_Ime As String
        ' wPLU_Sifra and wPLU_Ime are filled through ByRef and are read only after
        ' TransfKodRadiCena returns True.
        If TransfKodRadiCena("1", wSifArt, wImeArt, wPLU_Sifra, wPLU_Ime, "") Then
            rv = ProveriMapirajArtCena(MapArt, wPLU_Sifra, sCena)
        End If
        If Not rv Then
            If TransfKodRadiCena("2", wSifArt, wImeArt, wPLU_Sifra, wPLU_Ime, "") Then
                rv = ProveriMapirajArtCena(MapArt, wPLU_Sifra, sCena)
            End If
        End If
        If Not rv Then
            If TransfKodRadiCena("3", wSifArt, wImeArt, wPLU_Sifra, wPLU_Ime, "") Then
                rv = ProveriMapirajArtCena(MapArt, wPLU_Sifra, sCena)
            End If
        End If
        If Not rv Then
            If TransfKodRadiCena("4", wSifArt, wImeArt, wPLU_Sifra, wPLU_Ime, "") Then
                rv = ProveriMapirajArtCena(MapArt, wPLU_Sifra, sCena)
            End If
        End If
        If Not rv Then
            Dim BrojOd As Integer = 90000

            Dim wExtraKluc As String
            For i As Integer = 0 To 9999
                ' i = 0 gives "(90000)" and i = 9999 gives "(99999)".
                wExtraKluc = "(" & (BrojOd + i).ToString & ")"
                If TransfKodRadiCena("5", wSifArt, wImeArt, wPLU_Sifra, wPLU_Ime, wExtraKluc) Then
                    rv = ProveriMapirajArtCena(MapArt, wPLU_Sifra, sCena)
                    If rv Then Exit For
                End If

            Next
        End If

        If rv Then
            wSifArt = wPLU_Sifra
            wImeArt = wPLU_Ime
        End If
        Return rv
    End Function

    ''' <summary>
    ''' An unseen code is claimed: sCena is stored under it and True is returned, so later calls
    ''' with another price for that code fail. An existing entry passes only if its text equals
    ''' sCena exactly, so "10" and "10.00" count as different prices.
    ''' </summary>
    Private Shared Function ProveriMapirajArtCena(ByVal MapArt As Hashtable, ByVal wPLU_Sifra As String, ByVal sCena As String) As Boolean
        ProveriMapirajArtCena = False
        Dim rValue As Object = MapArt(wPLU_Sifra)
        If rValue Is Nothing Then
            MapArt(wPLU_Sifra) = sCena
            Return True
        Else
            Dim PostCena As String = CStr(rValue)
            If PostCena = sCena Then Return True

        End If
    End Function

    ''' <summary>
    ''' Builds one altered name per method number, cleans it, and asks DajKodArkaFiskFix for a code.
    ''' An unknown method number, or a variant equal to the input name, returns False without a
    ''' database call.
    ''' </summary>
    Private Shared Function TransfKodRadiCena(ByVal wKojMetod As String, ByVal wSifArt As String, ByVal wImeArt As String, ByRef wPLU_Sifra As String, ByRef wPLU_Ime As String, ByVal wExtraKluc As String) As Boolean
        Dim wNovoIme As String
        ' Names of up to 30 characters get " ." appended. Longer names are cut to 31 characters
        ' and given a dot, so a 40-character name becomes its first 31 characters plus ".", 32 in
        ' all.
        If wKojMetod = "1" AndAlso wImeArt.Length <= 30 Then
            wNovoIme = ImeArtSredenoZaFisc(wImeArt & " .")
        ElseIf wKojMetod = "1" Then
            wNovoIme = ImeArtSredenoZaFisc(wImeArt.PadRight(31, " "c).Substring(0, 31) & "."c)
        ElseIf wKojMetod = "2" Then
            wNovoIme = ImeArtSredenoZaFisc(wImeArt & " ..")
        ElseIf wKojMetod = "3" Then
            wNovoIme = ImeArtSredenoZaFisc("." & wImeArt)
        ElseIf wKojMetod = "4" Then
            wNovoIme = ImeArtSredenoZaFisc(".." & wImeArt)
        ElseIf wKojMetod = "5" Then
            wNovoIme = ImeArtSredenoZaFisc(wExtraKluc & " " & wImeArt)
        Else
            Return False
        End If

        If wNovoIme = wImeArt Then
            Return False
        End If
        Return DajKodArkaFiskFix(wSifArt, wNovoIme, wPLU_Sifra, wPLU_Ime)

    End Function


End Class
