' Wraps calls to SQL Server stored procedures through ADO.NET SqlCommand objects, each built fresh
' and run on cn, which none of these methods opens or closes, so it must already be open.
' SrvPomBrojDok clears, adds and looks up rows keyed by a KodObr/KodOperator pair. SrvMonitResUse
' checks and claims a named resource for TekKorisnik, releases it, and asks the user what to do
' when it is held. SrvKonfObj reads configuration rows into the structures it declares and uses
' them to decide what the current object may see. The SrvPomBrojDok and SrvMonitResUse calls
' report database errors with MsgBox, while the SrvKonfObj lookups report failure only through
' their return value.
Imports System.Data.SqlClient
Imports System.IO.File
''' <summary>
''' Each method sends the same KodObr/KodOperator pair, which is what ties its three procedure calls
''' to one set of rows.
''' </summary>
Public Class SrvPomBrojDok
    ''' <summary>
    ''' Runs sp_BrisiPomBrDok for the pair and returns True only when ExecuteNonQuery finishes
    ''' without an exception; any error is shown in a message box and gives False.
    ''' </summary>
    Public Shared Function InicObrab(ByVal wKodObr As String, ByVal wKodOperator As String) As Boolean
        Dim cmd As New SqlCommand
        Dim Ok As Boolean = False
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_BrisiPomBrDok"

                ' The command is new, so Clear removes nothing here; each method builds its full
                ' parameter list from scratch.
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@KodObr", wKodObr))
                .Parameters.Add(New SqlParameter("@KodOperator", wKodOperator))
                .ExecuteNonQuery()

                ' Ok is set only after the procedure returns, so a failure inside it leaves the
                ' result False.
                Ok = True
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Return Ok
    End Function
    ''' <summary>
    ''' All five values are passed as strings, so SqlParameter infers a string type and the server
    ''' converts them to whatever types sp_DodajPomBrDok declares; a value that cannot convert
    ''' surfaces as an exception and a False result.
    ''' </summary>
    Public Shared Function DodajObrab(ByVal wKodObr As String, ByVal wKodOperator As String, ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrojDok As String) As Boolean
        Dim cmd As New SqlCommand
        Dim Ok As Boolean = False
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DodajPomBrDok"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@KodObr", wKodObr))
                .Parameters.Add(New SqlParameter("@KodOperator", wKodOperator))
                .Parameters.Add(New SqlParameter("@Sifra_Oe", wSifOe))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", wSifDok))
                .Parameters.Add(New SqlParameter("@Broj_Dok", wBrojDok))
                .ExecuteNonQuery()

                Ok = True
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Return Ok
    End Function
    ''' <summary>
    ''' Sends the pair, sub-type, article code and date range to sp_Najdi_Dok_Za_Art and hands its
    ''' three output values back through the ByRef strings.
    ''' </summary>
    Public Shared Function NajdiDokVoKojEAriklot(ByVal wKodObr As String, ByVal wKodOperator As String, ByVal wPodTip As String, ByVal wDatum_Dok_Od As DateTime, ByVal wDatum_Dok_Do As DateTime, ByVal wSifArt As String, ByRef wSifOe As String, ByRef wSifDok As String, ByRef wBrojDok As String) As Boolean
        Dim cmd As New SqlCommand
        Dim Ok As Boolean = False
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Najdi_Dok_Za_Art"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@KodObr", wKodObr))
                .Parameters.Add(New SqlParameter("@KodOperator", wKodOperator))
                .Parameters.Add(New SqlParameter("@PodTip", wPodTip))
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", wDatum_Dok_Od))
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", wDatum_Dok_Do))
                ' The outputs are declared as SmallInt and Int with no input value; their results
                ' are converted to strings by Konv.ObjVoStr, so callers receive text such as "12"
                ' rather than numbers.
                .Parameters.Add(New SqlParameter("@Sifra_Oe", SqlDbType.SmallInt))
                .Parameters("@Sifra_Oe").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Sifra_Dok", SqlDbType.SmallInt))
                .Parameters("@Sifra_Dok").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Broj_Dok", SqlDbType.Int))
                .Parameters("@Broj_Dok").Direction = ParameterDirection.Output

                .ExecuteNonQuery()
                wSifOe = Konv.ObjVoStr(cmd.Parameters("@Sifra_Oe").Value)
                wSifDok = Konv.ObjVoStr(cmd.Parameters("@Sifra_Dok").Value)
                wBrojDok = Konv.ObjVoStr(cmd.Parameters("@Broj_Dok").Value)
                ' Only a non-empty Sifra_Oe counts as a hit, yet the three ByRef strings are
                ' overwritten whenever the procedure returns, so callers must check the result
                ' before using them; after an exception they keep their earlier values.
                If wSifOe <> "" Then
                    Ok = True
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Return Ok
    End Function
End Class

Public Class SrvMonitResUse
    ''' <summary>
    ''' Zafaten when the procedure reports the resource held, Sloboden for any other status,
    ''' NeEZadaden for a blank name, Greska when the call throws.
    ''' </summary>
    Public Enum ZafatenResurs
        Zafaten
        Sloboden
        NeEZadaden
        Greska
    End Enum
    Public Structure ZafatiRes
        Public Resurs As String
        Public Zafaten As String
    End Structure
    ''' <summary>
    ''' The check and the claim are a single sp_Res_Chk_I_Zaf call, so no second round trip
    ''' separates them; the result is returned by assigning to the function name, and the holder's
    ''' name and start time come back through the ByRef arguments.
    ''' </summary>
    Public Shared Function Proveri_I_Zafati_Resurs(ByVal wResurs As String, ByRef wKojKorisnikDrzi As String, ByRef OdKoga As Date) As ZafatenResurs
        ' A blank or whitespace-only name returns NeEZadaden without touching the database; a
        ' Nothing name throws here, before the Try.
        If wResurs.Trim() = "" Then Return ZafatenResurs.NeEZadaden
        Dim cmd As New SqlCommand

        Dim wzz As String
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Res_Chk_I_Zaf"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Resurs", wResurs))
                ' The claimant is always TekKorisnik; callers cannot claim on behalf of another
                ' user.
                .Parameters.Add(New SqlParameter("@Korisnik", TekKorisnik))
                .Parameters.Add(New SqlParameter("@StatZafaten", SqlDbType.Char, 1))
                .Parameters("@StatZafaten").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@KorisnikDrzi", SqlDbType.VarChar, 200))
                .Parameters("@KorisnikDrzi").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@OdKoga", SqlDbType.DateTime))
                .Parameters("@OdKoga").Direction = ParameterDirection.Output

                .ExecuteNonQuery()
                ' Only the status "D" maps to Zafaten; any other value, including NULL, which
                ' DBNull.ToString turns into "", maps to Sloboden.
                wzz = .Parameters("@StatZafaten").Value.ToString
                wKojKorisnikDrzi = Konv.ObjVoStr(.Parameters("@KorisnikDrzi").Value)
                ' When the procedure returns NULL for the time, OdKoga keeps whatever value the
                ' caller passed in.
                If Not IsDBNull(.Parameters("@OdKoga").Value) Then
                    OdKoga = CDate(.Parameters("@OdKoga").Value)
                End If
                If wzz = "D" Then
                    Proveri_I_Zafati_Resurs = ZafatenResurs.Zafaten
                Else
                    Proveri_I_Zafati_Resurs = ZafatenResurs.Sloboden
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
            ' Greska tells the caller the status is unknown, as distinct from a free resource.
            Proveri_I_Zafati_Resurs = ZafatenResurs.Greska
        End Try
    End Function
    ''' <summary>
    ''' Only the resource name is sent to sp_Res_Oslobodi, not the current user; a blank name
    ''' returns at once, and errors are shown and swallowed, so the caller gets no signal of
    ''' failure.
    ''' </summary>
    Public Shared Sub Oslobodi_Rresurs(ByVal wResurs As String)
        If wResurs.Trim() = "" Then Exit Sub
        Dim cmd As New SqlCommand
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Res_Oslobodi"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Resurs", wResurs))

                .ExecuteNonQuery()
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Passes the message key and the holder's name to Msg.Norrelor and returns its Boolean answer
    ''' unchanged.
    ''' </summary>
    Public Shared Function Prasaj_Natamu(ByVal wKojKorisnik As String, ByVal wOdKoga As Date) As Boolean
        If Msg.Norrelor("res-se-koristi", wKojKorisnik, DaNe.Ne, True) Then Return True
        Return False
    End Function
End Class
Public Class SrvKonfObj
    ''' <summary>
    ''' NajdiOdKonfObj fills only the fields read from procedure outputs; Tabela, Sifra_OE,
    ''' Sifra_Dok and Sifra_Prim are left as the caller set them.
    ''' </summary>
    Public Structure NasKonfDokObj
        Public Tabela As String
        Public Izvor As String
        Public Sifra_OE As Integer
        Public Sifra_Dok As Integer
        Public Sifra_Prim As Integer
        Public Azur_Izvor As String
        Public Azur_Drug As String
        Public Sinhr_Bris As String
        Public PrenosVoObj As String
        Public Vleci As String
        Public Turni As String
        Public Vo_Sifra_Dok As Integer
    End Structure
    ''' <summary>
    ''' NajdiOdKonfDokPrenos fills Izvor, Sinhr_Bris, PrenosVoObj, Vleci, Turni and the P-prefixed
    ''' fields; Tabela, the I-prefixed fields, IImeBaza and IUrl are not set there.
    ''' </summary>
    Public Structure NasKonfDokPrenDrBaza
        Public Izvor As String
        Public PrenosVoObj As String
        Public Tabela As String
        Public ISifra_Oe As Integer
        Public ISifra_Dok As Integer
        Public ISifra_Kup As String
        Public ISifra_Obj As Integer
        Public PSifra_Oe As Integer
        Public PSifra_Dok As Integer
        Public PGolMal As String
        Public Sinhr_Bris As String
        Public Vleci As String
        Public Turni As String
        Public PSifra_Kup As String
        Public IImeBaza As String
        Public PImeBaza As String
        Public IUrl As String
        Public PUrl As String
    End Structure
    ''' <summary>
    ''' NajdiOdKonfObjMatic fills Izvor, OdmaPrenos, PrenosVoObj, Vleci and Turni; Tabela and the
    ''' Poc and Kr fields are not set there.
    ''' </summary>
    Public Structure NasKonfMaticObj
        Public Tabela As String
        Public Izvor As String
        Public Poc_Char As String
        Public Kr_Char As String
        Public Poc_Int As Integer
        Public Kr_Int As Integer
        Public OdmaPrenos As String
        Public PrenosVoObj As String
        Public Vleci As String
        Public Turni As String
    End Structure
    ''' <summary>
    ''' Ok starts True and becomes False only when an exception is thrown, so a lookup that finds no
    ''' row still returns True, with the fields holding whatever the converters make of the NULL
    ''' outputs.
    ''' </summary>
    Public Shared Function NajdiOdKonfObj(ByVal ImeTabela As String, ByVal Sifra_OE As Integer, ByVal Sifra_Dok As Integer, ByVal Sifra_Prim As Integer, ByRef KonfZaTabela As NasKonfDokObj) As Boolean
        Dim sqlCommand As SqlCommand
        Dim Ok As Boolean = True
        sqlCommand = New SqlCommand()
        Try
            With sqlCommand
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_NajdiKonfNasObjDok"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Tabela", ImeTabela))
                .Parameters.Add(New SqlParameter("@Sifra_dok", Sifra_Dok))
                .Parameters.Add(New SqlParameter("@Sifra_oe", Sifra_OE))
                .Parameters.Add(New SqlParameter("@Sifra_prim", Sifra_Prim))

                .Parameters.Add(New SqlParameter("@Izvor", SqlDbType.Char, 1))
                .Parameters("@Izvor").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Azur_Izvor", SqlDbType.Char, 1))
                .Parameters("@Azur_Izvor").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Azur_Drug", SqlDbType.Char, 1))
                .Parameters("@Azur_Drug").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Sinhr_Bris", SqlDbType.Char, 1))
                .Parameters("@Sinhr_Bris").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@PrenosVoObj", SqlDbType.VarChar, 10))
                .Parameters("@PrenosVoObj").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Vleci", SqlDbType.Char, 1))
                .Parameters("@Vleci").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Turni", SqlDbType.VarChar, 1))
                .Parameters("@Turni").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Vo_Sifra_Dok", SqlDbType.SmallInt))
                .Parameters("@Vo_Sifra_Dok").Direction = ParameterDirection.Output

                .ExecuteNonQuery()
                KonfZaTabela.Izvor = Konv.ObjVoStr(.Parameters("@Izvor").Value)
                KonfZaTabela.Azur_Izvor = Konv.ObjVoStr(.Parameters("@Azur_Izvor").Value)
                KonfZaTabela.Azur_Drug = Konv.ObjVoStr(.Parameters("@Azur_Drug").Value)
                KonfZaTabela.Sinhr_Bris = Konv.ObjVoStr(.Parameters("@Sinhr_Bris").Value)
                KonfZaTabela.PrenosVoObj = Konv.ObjVoStr(.Parameters("@PrenosVoObj").Value)
                KonfZaTabela.Turni = Konv.ObjVoStr(.Parameters("@Turni").Value)
                KonfZaTabela.Vleci = Konv.ObjVoStr(.Parameters("@Vleci").Value)
                ' Vo_Sifra_Dok is the only field read through Konv.ObjVoInt here; the
                ' one-character flags go through Konv.ObjVoStr.
                KonfZaTabela.Vo_Sifra_Dok = Konv.ObjVoInt(.Parameters("@Vo_Sifra_Dok").Value)
            End With
        Catch
            ' The bare Catch shows no message; the caller sees only False, and fields assigned
            ' before the failure keep their new values.
            Ok = False
        End Try
        Return Ok
    End Function
    Public Shared Function NajdiOdKonfObjMatic(ByVal ImeTabela As String, ByVal SifraMaticna As String, ByVal Str_Int As String, ByRef KonfZaTabela As NasKonfMaticObj) As Boolean
        Dim sqlCommand As SqlCommand
        Dim Ok As Boolean = True
        Dim SifraI As Integer = 0
        sqlCommand = New SqlCommand()
        Try
            If Str_Int = "I" Then
                ' A non-numeric code such as "4a" with "I" throws FormatException here, inside the
                ' Try, so the method returns False without calling the procedure.
                SifraI = Convert.ToInt32(SifraMaticna)
            End If
            With sqlCommand
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_NajdiKonfNasObjMatic"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Tabela", ImeTabela))
                ' IIf evaluates both branches and returns Object; DBNull.Value makes the parameter
                ' an SQL NULL rather than a missing one.
                .Parameters.Add(New SqlParameter("@SifraI", IIf(Str_Int = "I", SifraI, DBNull.Value)))
                .Parameters.Add(New SqlParameter("@SifraS", IIf(Str_Int = "S", SifraMaticna, DBNull.Value)))
                .Parameters.Add(New SqlParameter("@Izvor", SqlDbType.Char, 1))
                .Parameters("@Izvor").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@OdmaPrenos", SqlDbType.Char, 1))
                .Parameters("@OdmaPrenos").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@PrenosVoObj", SqlDbType.VarChar, 10))
                .Parameters("@PrenosVoObj").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Vleci", SqlDbType.Char, 1))
                .Parameters("@Vleci").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Turni", SqlDbType.VarChar, 1))
                .Parameters("@Turni").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                KonfZaTabela.Izvor = Konv.ObjVoStr(.Parameters("@Izvor").Value)
                KonfZaTabela.OdmaPrenos = Konv.ObjVoStr(.Parameters("@OdmaPrenos").Value)
                KonfZaTabela.PrenosVoObj = Konv.ObjVoStr(.Parameters("@PrenosVoObj").Value)
                KonfZaTabela.Turni = Konv.ObjVoStr(.Parameters("@Turni").Value)
                KonfZaTabela.Vleci = Konv.ObjVoStr(.Parameters("@Vleci").Value)

            End With
        Catch
            Ok = False
        End Try
        Return Ok
    End Function
    ''' <summary>
    ''' The caller's document keys go in as the I-prefixed parameters and the matching values come
    ''' back as P-prefixed outputs; as in NajdiOdKonfObj, only an exception gives False.
    ''' </summary>
    Public Shared Function NajdiOdKonfDokPrenos(ByVal ImeTabela As String, ByVal Sifra_OE As Integer, ByVal Sifra_Dok As Integer, ByVal Sifra_Kup As String, ByVal Sifra_Obj As Integer, ByRef KonfZaTabela As NasKonfDokPrenDrBaza) As Boolean
        Dim sqlCommand As SqlCommand
        Dim Ok As Boolean = True
        sqlCommand = New SqlCommand()
        Try
            With sqlCommand
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_NajdiKonfDokPrenos"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Tabela", ImeTabela))

                .Parameters.Add(New SqlParameter("@ISifra_dok", Sifra_Dok))
                .Parameters.Add(New SqlParameter("@ISifra_oe", Sifra_OE))
                .Parameters.Add(New SqlParameter("@ISifra_Kup", Sifra_Kup))
                .Parameters.Add(New SqlParameter("@ISifra_Obj", Sifra_Obj))
                .Parameters.Add(New SqlParameter("@Izvor", SqlDbType.Char, 1))
                .Parameters("@Izvor").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Sinhr_Bris", SqlDbType.Char, 1))
                .Parameters("@Sinhr_Bris").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@PrenosVoObj", SqlDbType.VarChar, 10))
                .Parameters("@PrenosVoObj").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Vleci", SqlDbType.Char, 1))
                .Parameters("@Vleci").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Turni", SqlDbType.VarChar, 1))
                .Parameters("@Turni").Direction = ParameterDirection.Output

                ' PSifra_Oe and PSifra_Dok are declared Int here, whereas Vo_Sifra_Dok above is
                ' SmallInt; both paths convert through Konv.ObjVoInt.
                .Parameters.Add(New SqlParameter("@PSifra_Oe", SqlDbType.Int))
                .Parameters("@PSifra_Oe").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@PSifra_Dok", SqlDbType.Int))
                .Parameters("@PSifra_Dok").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@PGolMal", SqlDbType.Char, 1))
                .Parameters("@PGolMal").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@PSifra_Kup", SqlDbType.Char, 6))
                .Parameters("@PSifra_Kup").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@PImeBaza", SqlDbType.VarChar, 20))
                .Parameters("@PImeBaza").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@PUrl", SqlDbType.VarChar, 20))
                .Parameters("@PUrl").Direction = ParameterDirection.Output


                .ExecuteNonQuery()

                KonfZaTabela.Izvor = Konv.ObjVoStr(.Parameters("@Izvor").Value)
                KonfZaTabela.Sinhr_Bris = Konv.ObjVoStr(.Parameters("@Sinhr_Bris").Value)
                KonfZaTabela.PrenosVoObj = Konv.ObjVoStr(.Parameters("@PrenosVoObj").Value)
                KonfZaTabela.Turni = Konv.ObjVoStr(.Parameters("@Turni").Value)
                KonfZaTabela.Vleci = Konv.ObjVoStr(.Parameters("@Vleci").Value)
                KonfZaTabela.PSifra_Oe = Konv.ObjVoInt(.Parameters("@PSifra_Oe").Value)
                KonfZaTabela.PSifra_Dok = Konv.ObjVoInt(.Parameters("@PSifra_Dok").Value)
                KonfZaTabela.PGolMal = Konv.ObjVoStr(.Parameters("@PGolMal").Value)
                KonfZaTabela.PSifra_Kup = Konv.ObjVoStr(.Parameters("@PSifra_Kup").Value)
                KonfZaTabela.PImeBaza = Konv.ObjVoStr(.Parameters("@PImeBaza").Value)
                KonfZaTabela.PUrl = Konv.ObjVoStr(.Parameters("@PUrl").Value)

            End With
        Catch
            Ok = False
        End Try
        Return Ok
    End Function
    ''' <summary>
    ''' Decides whether the current object may see a master row: a blank TekParam.ImeOvojObj or an
    ''' empty code allows it without a lookup; otherwise a failed lookup, a blank Izvor, or an Izvor
    ''' different from ImeOvojObj denies it, so ImeOvojObj "A" with Izvor "A" gives True and Izvor
    ''' "B" gives False.
    ''' </summary>
    Public Shared Function MozeVoOvojObjVidiMatic(ByVal wTabela As String, ByVal wSifra As String, ByVal Str_int As String, ByRef KonfZaTabelaMatic As NasKonfMaticObj) As Boolean
        If TekParam.ImeOvojObj.Trim() = "" Then Return True
        Dim Ok As Boolean = True
        ' With an empty code no lookup runs, the result stays True and KonfZaTabelaMatic is left
        ' unchanged.
        If wSifra <> "" Then
            Ok = SrvKonfObj.NajdiOdKonfObjMatic(wTabela, wSifra, Str_int, KonfZaTabelaMatic)
            If Ok Then
                If KonfZaTabelaMatic.Izvor.Trim() = "" Then
                    Ok = False
                Else
                    ' The blank check trims, but this comparison does not, so a trailing space on
                    ' either side makes the names differ.
                    If KonfZaTabelaMatic.Izvor <> TekParam.ImeOvojObj Then
                        Ok = False
                    End If
                End If
            End If
        End If
        Return Ok
    End Function

    ''' <summary>
    ''' Runs SP_PodigniKonfNasObjOpst for wIzvor, reads only the first row and returns its wImePole
    ''' column as text; it returns "" when there is no row, when the procedure's return value is
    ''' nonzero, or on any exception.
    ''' </summary>
    Public Shared Function KonfOpstZemiPole(ByVal wIzvor As String, ByVal wImePole As String) As String
        Dim cmd As SqlCommand
        Dim reader As SqlDataReader = Nothing
        Dim wSql As String
        Dim ImaZap As Boolean = False
        Dim wRet As String = ""
        Try
            cmd = New SqlCommand
            wSql = "SP_PodigniKonfNasObjOpst"
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = wSql
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Izvor", wIzvor))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                ' @Greska is bound to the procedure's RETURN value, not to an output parameter.
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                reader = .ExecuteReader

                If reader.Read Then
                    ImaZap = True
                    ' The column is looked up by name, so a name missing from the result set
                    ' throws and ends in the Catch with "".
                    wRet = Konv.ObjVoStr(reader(wImePole))
                Else
                    ImaZap = False
                End If
                reader.Close()
                ' The return value is set only after the reader is closed.
                If Convert.ToInt32(.Parameters("@Greska").Value) <> 0 Then
                    ' A nonzero status discards a value already read, so a row giving "X" with a
                    ' return value of 1 still yields "".
                    ImaZap = False
                    wRet = ""
                End If
            End With
        Catch ex As Exception
            ' If ExecuteReader itself threw, reader is still Nothing and Close throws, which the
            ' empty inner Catch absorbs; closing an already closed reader does no harm.
            Try
                reader.Close()
            Catch
            End Try

        End Try
        Return wRet
    End Function
End Class
