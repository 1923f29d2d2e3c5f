' Shared helpers for UnvMater, each of which runs one stored procedure on the shared connection cn
' (named directly or as modPrv.cn) and copies its output parameters into ByRef arguments. Each
' call builds a fresh SqlCommand, sends the inputs by name, declares the outputs with type, size
' or scale, and converts the returned values through the Konv helpers. Every function reports
' success as a Boolean. On an exception it shows the message and returns False, except
' ImaLiArtikl, where a failure looks the same as a missing article. The connection must already be
' open before any call, because ExecuteNonQuery throws on a closed connection, and that error
' lands in the same Catch.
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic

Partial Public Class UnvMater

    Public Shared Function ZalihaDat_1_Art(ByVal SifOrgEd As String, ByVal SifArt As String, ByVal DatumZal As Date, ByRef wZaliha As Decimal) As Boolean
        ' Uspesno becomes True only after the subtraction has been assigned. On any exception
        ' wZaliha keeps whatever value the caller passed in, so callers must check the return
        ' value before using it.
        Dim Uspesno As Boolean = False
        Dim cmd As New SqlCommand
        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_Zaliha_Datum_1_Art"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe", SifOrgEd))
                .Parameters.Add(New SqlParameter("@Sifra_Art", SifArt))
                .Parameters.Add(New SqlParameter("@Datum_Zal", DatumZal))
                ' Both outputs are Decimal with Scale 4, so each is read back with four decimal
                ' places before the subtraction.
                .Parameters.Add(New SqlParameter("@Vlez", SqlDbType.Decimal))
                .Parameters("@Vlez").Direction = ParameterDirection.Output
                .Parameters("@Vlez").Scale = 4
                .Parameters.Add(New SqlParameter("@Izlez", SqlDbType.Decimal))
                .Parameters("@Izlez").Direction = ParameterDirection.Output
                .Parameters("@Izlez").Scale = 4
                .ExecuteNonQuery()
                wZaliha = Konv.ObjVoDec(cmd.Parameters("@Vlez").Value) - Konv.ObjVoDec(cmd.Parameters("@Izlez").Value)
                Uspesno = True
            End With
        Catch ex As System.Exception
            MsgBox(ex.Message)
        End Try
        Return Uspesno
    End Function


    ''' <summary>
    ''' Reads four decimal values for an article in a unit and hands them back through the ByRef
    ''' arguments. Unlike most helpers here, it returns directly from inside the Try: True after the
    ''' reads, False from the Catch.
    ''' </summary>
    Public Shared Function NajdiSoaDokCeni(ByVal wSifOE As String, ByVal wSifArt As String, ByRef wDokCena As Decimal, ByRef wDokUces As Decimal, ByRef wNabCena As Decimal, ByRef wNNabCena As Decimal) As Boolean
        Dim cmd As New SqlCommand
        Dim SQLst As String = "SP_lanvenex_opsiren_spec"
        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = SQLst
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
                ' The unit code goes through Konv.TxtVoInt16 and is sent as a number, while the
                ' other helpers send it as the raw string.
                .Parameters.Add(New SqlParameter("@sifra_oe", Konv.TxtVoInt16(wSifOE)))
                .Parameters.Add(New SqlParameter("@imeart", SqlDbType.Char, 40))
                .Parameters("@imeart").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@edmera", SqlDbType.Char, 5))
                .Parameters("@edmera").Direction = ParameterDirection.Output
                ' The three price outputs use Scale 6, while @SoaUces below uses Scale 2. Each
                ' value is therefore rounded to that many decimals when read back.
                .Parameters.Add(New SqlParameter("@SoaNabCena", SqlDbType.Decimal))
                .Parameters("@SoaNabCena").Direction = ParameterDirection.Output
                .Parameters("@SoaNabCena").Scale = 6
                .Parameters.Add(New SqlParameter("@SoaNNabCena", SqlDbType.Decimal))
                .Parameters("@SoaNNabCena").Direction = ParameterDirection.Output
                .Parameters("@SoaNNabCena").Scale = 6
                .Parameters.Add(New SqlParameter("@SoaDokCena", SqlDbType.Decimal))
                .Parameters("@SoaDokCena").Direction = ParameterDirection.Output
                .Parameters("@SoaDokCena").Scale = 6

                .Parameters.Add(New SqlParameter("@SoaUces", SqlDbType.Decimal))
                .Parameters("@SoaUces").Direction = ParameterDirection.Output
                .Parameters("@SoaUces").Scale = 2

                .ExecuteNonQuery()
                wDokCena = Konv.ObjVoDec(cmd.Parameters("@SoaDokCena").Value)
                wDokUces = Konv.ObjVoDec(cmd.Parameters("@SoaUces").Value)
                wNabCena = Konv.ObjVoDec(cmd.Parameters("@SoaNabCena").Value)
                wNNabCena = Konv.ObjVoDec(cmd.Parameters("@SoaNNabCena").Value)
                Return True
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Asks the database for a one-character type code for the article and maps it onto the
    ''' KolicRabatTip enum. wKolicRabatTip is written only when the call succeeds.
    ''' </summary>
    Public Shared Function KolicRabatTipDaj(ByVal wSifArt As String, ByRef wKolicRabatTip As KolicRabatTip) As Boolean
        Dim Uspesno As Boolean = False
        Try
            Dim cmd As New SqlCommand
            Dim SQLst As String = "SP_DajKolicRabTip"
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = SQLst
                .Connection = modPrv.cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
                .Parameters.Add(New SqlParameter("@KolicRabTip", SqlDbType.Char, 1))
                .Parameters("@KolicRabTip").Direction = ParameterDirection.Output

                .ExecuteNonQuery()
                Dim RabTip As String = Konv.ObjVoStr(cmd.Parameters("@KolicRabTip").Value)
                ' Only "K" and "B" are recognised. Any other value, including an empty or NULL
                ' output as converted by Konv.ObjVoStr, falls to NormalenArtikl, so an unknown
                ' article is treated as a normal one rather than as an error.
                If RabTip = "K" Then
                    wKolicRabatTip = KolicRabatTip.Artikl_Koj_E_KolicRabat
                ElseIf RabTip = "B" Then
                    wKolicRabatTip = KolicRabatTip.Arikl_Zabranet_KolicRabat
                Else
                    wKolicRabatTip = KolicRabatTip.NormalenArtikl

                End If
                Uspesno = True
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return Uspesno
    End Function

    ''' <summary>
    ''' Gets extra data for an order line: a bar code, a second text value and the available stock
    ''' for the article in the given unit. The two strings come back trimmed.
    ''' </summary>
    Public Shared Function NarStavDodParam(ByVal wSifOe As String, ByVal wSifArt As String, ByRef wBarKod As String, ByRef wNekojPodat As String, ByRef wDispoZal As Decimal) As Boolean
        Dim Uspesno As Boolean = False
        Try
            Dim cmd As New SqlCommand
            Dim SQLst As String = "SP_Daj_Param_NarStv"
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = SQLst
                .Connection = modPrv.cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@sifra_oe", wSifOe))
                .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
                ' The NVarChar outputs are sized at 50. The size tells the provider how much of
                ' each returned string to pass back.
                .Parameters.Add(New SqlParameter("@BarKod", SqlDbType.NVarChar, 50))
                .Parameters("@BarKod").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@NekojPodat", SqlDbType.NVarChar, 50))
                .Parameters("@NekojPodat").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@DispoZal", SqlDbType.Decimal))
                .Parameters("@DispoZal").Direction = ParameterDirection.Output
                .Parameters("@DispoZal").Scale = 4

                .ExecuteNonQuery()
                wBarKod = Konv.ObjVoStr(cmd.Parameters("@BarKod").Value).Trim
                wNekojPodat = Konv.ObjVoStr(cmd.Parameters("@NekojPodat").Value).Trim
                wDispoZal = Konv.ObjVoDec(cmd.Parameters("@DispoZal").Value)
                cmd = Nothing
                Uspesno = True
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return Uspesno
    End Function

    ''' <summary>
    ''' Reads a single stock figure for an article, narrowed by unit, location, lot, status code and
    ''' an optional SSCC label. Only wSost is written, and only on success.
    ''' </summary>
    Public Shared Function NajdiSostWMS(ByVal wSifOe As String, ByVal wSifArt As String, ByVal wLokac As String, ByVal wLotBr As String, ByVal wSifKatSts As String, ByRef wSost As Decimal, ByVal wSSCC As String) As Boolean
        Dim cmd As New SqlCommand
        Dim Uspesno As Boolean = False
        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajWhmSost"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@sifra_oe", wSifOe))
                .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
                .Parameters.Add(New SqlParameter("@LotBr", wLotBr))
                .Parameters.Add(New SqlParameter("@Lokac_ID", wLokac))
                .Parameters.Add(New SqlParameter("@Sifra_KatStatus", wSifKatSts))
                ' A blank or whitespace-only wSSCC is sent as SQL NULL, so the filter is left to
                ' the procedure. Any other value is sent untrimmed: "   " becomes NULL, while "
                ' ABC " is sent as " ABC ". If wSSCC is Nothing, Trim throws, and the Catch turns
                ' that into a message and a False result.
                .Parameters.Add(New SqlParameter("@SSCC_Oznaka", IIf(wSSCC.Trim = "", DBNull.Value, wSSCC)))
                .Parameters.Add(New SqlParameter("@Sostojba", SqlDbType.Decimal))
                .Parameters("@Sostojba").Direction = ParameterDirection.Output
                .Parameters("@Sostojba").Scale = 4
                .ExecuteNonQuery()
                wSost = Konv.ObjVoDec(cmd.Parameters("@Sostojba").Value)
                cmd = Nothing
                Uspesno = True
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return Uspesno
    End Function

    Public Shared Function DajEdmKatBr(ByVal wSifArt As String, ByRef wEdMera As String, ByRef wKatBr As String, ByRef wProcOsn As Decimal) As Boolean
        Dim cmd As New SqlCommand
        Dim SQLst As String = "SP_NajdiEdMKatBr"
        Dim Uspesno As Boolean
        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = SQLst
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
                .Parameters.Add(New SqlParameter("@edmera", SqlDbType.Char, 5))
                .Parameters("@edmera").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@alt_ime2", SqlDbType.Char, 40))
                .Parameters("@alt_ime2").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@procosn", SqlDbType.Decimal))
                .Parameters("@procosn").Direction = ParameterDirection.Output
                .Parameters("@procosn").Scale = 4
                .ExecuteNonQuery()
                ' Both string outputs are trimmed because they are declared as fixed-length Char,
                ' which pads them with spaces up to 40 and 5 characters.
                wKatBr = Konv.ObjVoStr(cmd.Parameters("@Alt_Ime2").Value).Trim
                wEdMera = Konv.ObjVoStr(cmd.Parameters("@EdMera").Value).Trim
                wProcOsn = Konv.ObjVoDec(cmd.Parameters("@ProcOsn").Value)
                Uspesno = True
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return Uspesno
    End Function

    ''' <summary>
    ''' Returns one decimal value for an article. wPOsn is reset to 0 before the Try, so a failed
    ''' call leaves 0 rather than the caller's old value.
    ''' </summary>
    Public Shared Function NajdiPOsnZaArt(ByVal wSifArt As String, ByRef wPOsn As Decimal) As Boolean
        Dim cmd As New SqlCommand
        wPOsn = 0
        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajPosnZaArt"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
                .Parameters.Add(New SqlParameter("@POsn", SqlDbType.Decimal))
                .Parameters("@POsn").Direction = ParameterDirection.Output
                ' Scale 2 means the value comes back rounded to two decimal places.
                .Parameters("@POsn").Scale = 2
                .ExecuteNonQuery()
                wPOsn = Konv.ObjVoDec(cmd.Parameters("@POsn").Value)
                cmd = Nothing
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try
        Return True
    End Function

    Public Shared Function NajdiZalihaSerBr(ByVal wSifOe As String, ByVal wSifArt As String, ByVal wSerBr As String, ByRef wKolic As Decimal) As Boolean
        Dim cmd As New SqlCommand
        wKolic = 0
        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajZalihaZoMagSerBr"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe", wSifOe))
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlParameter("@LotBr", wSerBr))
                .Parameters.Add(New SqlParameter("@Sostojba", SqlDbType.Decimal))
                .Parameters("@Sostojba").Direction = ParameterDirection.Output
                .Parameters("@Sostojba").Scale = 4
                .ExecuteNonQuery()
                wKolic = Konv.ObjVoDec(cmd.Parameters("@Sostojba").Value)
                cmd = Nothing
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Returns two available-stock figures and a class number for an article in an order group. All
    ''' three outputs are zeroed up front so that a failure leaves them at 0.
    ''' </summary>
    Public Shared Function NajdiDispoZalihaKlas(ByVal wSifOe As String, ByVal wSifOe2 As String, ByVal wSifArt As String, ByVal wGrNar As String, ByRef wDispoZal As Decimal, ByRef wDispoZal2 As Decimal, ByRef wKlasaArt As Int32) As Boolean
        Dim cmd As New SqlCommand
        wDispoZal = 0
        wDispoZal2 = 0
        wKlasaArt = 0
        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Daj_Dispo_Klas"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe", wSifOe))
                ' @Sifra_Oe2 is added only when a second unit code is given, and the procedure
                ' then falls back to its own default for that parameter. VB string comparison
                ' treats Nothing as "", so Nothing also leaves the parameter out.
                If wSifOe2 <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Oe2", wSifOe2))
                End If
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlParameter("@Sifra_GrNar", wGrNar))
                .Parameters.Add(New SqlParameter("@DispoZal", SqlDbType.Decimal))
                .Parameters("@DispoZal").Direction = ParameterDirection.Output
                .Parameters("@DispoZal").Scale = 4

                .Parameters.Add(New SqlParameter("@DispoZal2", SqlDbType.Decimal))
                .Parameters("@DispoZal2").Direction = ParameterDirection.Output
                .Parameters("@DispoZal2").Scale = 4

                ' @KlasaArt is a plain Int output, so no scale is set. It is converted with
                ' Konv.ObjVoInt.
                .Parameters.Add(New SqlParameter("@KlasaArt", SqlDbType.Int))
                .Parameters("@KlasaArt").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                wDispoZal = Konv.ObjVoDec(cmd.Parameters("@DispoZal").Value)
                wDispoZal2 = Konv.ObjVoDec(cmd.Parameters("@DispoZal2").Value)
                wKlasaArt = Konv.ObjVoInt(cmd.Parameters("@KlasaArt").Value)
                cmd = Nothing
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Takes no inputs. It overwrites wSifArt with the article code the procedure returns, and on
    ''' failure the caller's value stays unchanged.
    ''' </summary>
    Public Shared Function DajPoslCepnatArt(ByRef wSifArt As String) As Boolean
        Dim cmd As New SqlCommand
        Dim Uspesno As Boolean
        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Daj_Posl_Cepnat_Art"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Art", SqlDbType.NVarChar, 20))
                .Parameters("@Sifra_Art").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                ' Unlike the other string reads in this class, this result is not trimmed.
                wSifArt = Konv.ObjVoStr(cmd.Parameters("@Sifra_Art").Value)
                Uspesno = True
                cmd = Nothing
            End With
        Catch ex As Exception
            Uspesno = False
            ' The message shows the base exception's full text, including its stack trace,
            ' followed by the outer message.
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try
        Return Uspesno
    End Function
    ''' <summary>
    ''' Stores a formatted receipt number on a document. A zero or negative wBrojSmetka skips the
    ''' database call and still counts as success, so callers can pass 0 when there is nothing to
    ''' record.
    ''' </summary>
    Public Shared Function StaviFiskSmetkaBroj(ByVal wOe As String, ByVal wSifDok As String, ByVal wBrojDok As String, ByVal VoSqlTrans As SqlClient.SqlTransaction, ByVal wBrojSmetka As Integer, ByVal wOrigSmetka As Integer) As Boolean
        Dim Uspesno As Boolean = False
        If wBrojSmetka <= 0 Then
            Return True
        End If
        Dim wStrBrojFiscSmetka As String
        ' The number is zero-padded to nine digits, so 1234 becomes "000001234". PadLeft never
        ' cuts longer numbers, so a ten-digit value stays ten digits.
        wStrBrojFiscSmetka = wBrojSmetka.ToString("0").PadLeft(9, "0"c)
        ' A positive wOrigSmetka is appended in parentheses, padded the same way. For example,
        ' 1234 with 56 gives "000001234 (000000056)".
        If wOrigSmetka > 0 Then
            wStrBrojFiscSmetka = wStrBrojFiscSmetka & " (" & wOrigSmetka.ToString("0").PadLeft(9, "0"c) & ")"
        End If
        Dim cmd As New SqlCommand
        Dim sqlSt As String = "SP_Stavi_Fisc_Smetka_Broj"
        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = sqlSt
                .Connection = cn
                ' The timeout is 50 seconds, longer than the SqlCommand default of 30.
                .CommandTimeout = 50
                ' The command joins the caller's transaction when one is given. SqlClient refuses
                ' a command on a connection with a pending local transaction unless that
                ' transaction is set, so callers inside a transaction must pass it.
                If VoSqlTrans IsNot Nothing Then
                    .Transaction = VoSqlTrans
                End If
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@sifra_oe", wOe))
                .Parameters.Add(New SqlParameter("@sifra_dok", wSifDok))
                .Parameters.Add(New SqlParameter("@broj_dok", wBrojDok))
                .Parameters.Add(New SqlParameter("@Broj_Fisk_Str", wStrBrojFiscSmetka))
                .ExecuteNonQuery()
                Uspesno = True
            End With
        Catch ex As System.Exception
            MsgBox(ex.Message)
        End Try
        Return Uspesno
    End Function
#Region "NajdiDog_Stavki"
    Public Shared Function NajdiDog_Stavki(ByVal wSifOe As String, _
                                            ByVal wSifDok As String, _
                                            ByVal wBrDok As String, _
                                            ByRef wDogBr As String, _
                                            ByRef wDatumDog As Date, _
                                            ByRef wBrStavki As Int32) As Boolean
        Dim cmd As New SqlCommand
        wDogBr = ""
        wDatumDog = Konv.DefDatum
        wBrStavki = 0
        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Podg_Dog_Dat_BrStv"
                .Connection = modPrv.cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe", wSifOe))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", wSifDok))
                .Parameters.Add(New SqlParameter("@Broj_Dok", wBrDok))
                .Parameters.Add(New SqlParameter("@BrojStavki", SqlDbType.Int))
                .Parameters("@BrojStavki").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@DogBr", SqlDbType.NVarChar, 20))
                .Parameters("@DogBr").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Datum_Dog", SqlDbType.DateTime))
                .Parameters("@Datum_Dog").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                ' The @DogBr text is trimmed before it is returned.
                wDogBr = Konv.ObjVoStr(cmd.Parameters("@DogBr").Value).Trim
                wDatumDog = Konv.ObjVoDate(cmd.Parameters("@Datum_Dog").Value)
                wBrStavki = Konv.ObjVoInt(cmd.Parameters("@BrojStavki").Value)
                cmd = Nothing
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try
        Return True
    End Function
#End Region

    ''' <summary>
    ''' Builds the next code by reading the current one, adding 1 and formatting the result through
    ''' TekProm.SrediSifra with length 7. On failure wSlednaAltSifra keeps the caller's value.
    ''' </summary>
    Public Shared Function NajdiSlednaAltSifra(ByRef wSlednaAltSifra As String) As Boolean
        Dim cmd As New SqlCommand
        Dim wAltSifra As Integer
        Dim wSt As String
        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Daj_Sledna_Alt_Sifra"
                .Connection = modPrv.cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Alt_Sifra", SqlDbType.NVarChar, 15))
                .Parameters("@Alt_Sifra").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                wSt = Konv.ObjVoStr(cmd.Parameters("@Alt_Sifra").Value).Trim
                ' The code comes back as text and is parsed with Konv.TxtVoInt. A zero or negative
                ' result is clamped to 0, so the first code issued is built from 1.
                wAltSifra = Konv.TxtVoInt(wSt)
                If wAltSifra <= 0 Then
                    wAltSifra = 0
                End If
                ' For example, a returned "0000041" parses to 41, becomes 42, and "42" is then
                ' passed to SrediSifra with length 7.
                wAltSifra = wAltSifra + 1
                wSlednaAltSifra = TekProm.SrediSifra(wAltSifra.ToString, 7)
                cmd = Nothing
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Reports whether an article exists by asking the procedure for a count. The result depends
    ''' only on whether that count is positive.
    ''' </summary>
    Public Shared Function ImaLiArtikl(ByVal wSifArt As String) As Boolean
        Dim cmd As New SqlCommand
        Dim wKolkuGiIma As Integer = 0
        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_Ima_Li_Artikl"
                .Connection = modPrv.cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlParameter("@KolkuGiIma", SqlDbType.Int))
                .Parameters("@KolkuGiIma").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                wKolkuGiIma = Konv.ObjVoInt(cmd.Parameters("@KolkuGiIma").Value)
                cmd = Nothing
            End With
        Catch ex As Exception
            ImaLiArtikl = False
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try
        ' A count of 3 returns True, while 0 or a negative count returns False. If the call
        ' throws, wKolkuGiIma is still 0, so the function also returns False. A caller therefore
        ' cannot tell a database error from an article that is not there, apart from the message
        ' box.
        If wKolkuGiIma <= 0 Then
            Return False
        End If
        Return True
    End Function


End Class
