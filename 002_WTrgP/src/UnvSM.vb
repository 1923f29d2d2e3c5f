' Looks up article data through SQL Server stored procedures and hands it back to callers through
' ByRef arguments, with a Boolean result that reports whether the call finished without an
' exception. NajdiArtPodat and NajdiArtPodatEf fill an SMArtPodat from output parameters, and
' NajdiArtiklUnv reads the first row of a result set into a long list of ByRef values. The short
' NajdiArtiklUnv overload forwards to the long one and keeps only the error code and the two
' ordering quantities. NajdiKodGreska turns that error code into a message key. Every command runs
' on the shared cn, and exceptions go to a MsgBox rather than to the caller.
Option Strict Off
Option Explicit On 
Imports System.Data.SqlClient
Public Class UnvSM

    ''' <summary>
    ''' Holds one article's data as returned by SP_SM_PodatArt or SP_SM_PodatArt_Ef. Because it is a
    ''' Structure, callers receive it filled only through the ByRef argument of those functions.
    ''' </summary>
    Public Structure SMArtPodat
        Dim Sifra_Art As String
        Dim ImeArt As String
        Dim Sifra_Tar As String
        Dim ProcOsn As Decimal
        Dim EdMera As String

        ''' <summary>
        ''' The decimal fields below come from output parameters declared with scale 6, except
        ''' CarProcKata, which uses scale 2 like ProcOsn.
        ''' </summary>
        Dim NabCenaNeto As Decimal
        Dim ProdCenaBruto As Decimal
        Dim AkcCenaBruto As Decimal
        Dim SpeCena As Decimal
        Dim ZalihaCela As Decimal
        Dim CarProcKata As Decimal
    End Structure

    ''' <summary>
    ''' Calls SP_SM_PodatArt for one article in one org unit and copies every output parameter into
    ''' wSmArtPodat. It returns True only when the procedure and all the conversions finished. If it
    ''' returns False, the fields may be unchanged or only partly set.
    ''' </summary>
    Public Shared Function NajdiArtPodat(ByVal wSifOE As String, ByVal wSifArt As String, ByRef wSmArtPodat As SMArtPodat) As Boolean
        Dim cmd As New SqlCommand, cmdText As String
        ' False stays the result on every exception path, because the Catch shows a message and
        ' does not set it again.
        NajdiArtPodat = False

        cmdText = "SP_SM_PodatArt"

        Try

            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = cmdText
                .Connection = cn
                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
                ' The org unit arrives as text and is converted by Konv.TxtVoInt16 before it is
                ' bound. The article code is bound as the string it is.
                .Parameters.Add(New SqlParameter("@sifra_oe", Konv.TxtVoInt16(wSifOE)))
                ' The NChar and Char sizes (40, 5, 3) set how many characters the output values
                ' can carry back.
                .Parameters.Add(New SqlParameter("@imeart", SqlDbType.NChar, 40))
                .Parameters("@imeart").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@edmera", SqlDbType.NChar, 5))
                .Parameters("@edmera").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@sifra_tar", SqlDbType.Char, 3))
                .Parameters("@sifra_tar").Direction = ParameterDirection.Output
                ' Decimal output parameters need an explicit Scale, or their fractional digits
                ' could be lost. Prices and stock use 6 digits, and the two percentages use 2.
                .Parameters.Add(New SqlParameter("@NabCena", SqlDbType.Decimal))
                .Parameters("@NabCena").Direction = ParameterDirection.Output
                .Parameters("@NabCena").Scale = 6
                .Parameters.Add(New SqlParameter("@RedovnaProd", SqlDbType.Decimal))
                .Parameters("@RedovnaProd").Direction = ParameterDirection.Output
                .Parameters("@RedovnaProd").Scale = 6
                .Parameters.Add(New SqlParameter("@AkcCena", SqlDbType.Decimal))
                .Parameters("@AkcCena").Direction = ParameterDirection.Output
                .Parameters("@AkcCena").Scale = 6
                .Parameters.Add(New SqlParameter("@SpeCena", SqlDbType.Decimal))
                .Parameters("@SpeCena").Direction = ParameterDirection.Output
                .Parameters("@SpeCena").Scale = 6
                .Parameters.Add(New SqlParameter("@ProcOsn", SqlDbType.Decimal))
                .Parameters("@ProcOsn").Direction = ParameterDirection.Output
                .Parameters("@ProcOsn").Scale = 2
                .Parameters.Add(New SqlParameter("@ZalihaCela", SqlDbType.Decimal))
                .Parameters("@ZalihaCela").Direction = ParameterDirection.Output
                .Parameters("@ZalihaCela").Scale = 6
                .Parameters.Add(New SqlParameter("@CarProcKata", SqlDbType.Decimal))
                .Parameters("@CarProcKata").Direction = ParameterDirection.Output
                .Parameters("@CarProcKata").Scale = 2

                ' The procedure returns nothing as rows. Its results exist only in the output
                ' parameters, so they can be read only after this call.
                .ExecuteNonQuery()

                ' wSmArtPodat is written field by field, so an exception in one of the conversions
                ' below leaves the earlier fields already assigned.
                With wSmArtPodat
                    ' Sifra_Art is copied from the input rather than read back from the procedure.
                    .Sifra_Art = wSifArt
                    ' The names here differ in case from the declared ones (for example @Sifra_Tar
                    ' and @sifra_tar). The lookup still resolves them, because the parameter
                    ' collection matches names without regard to case when there is no exact
                    ' match.
                    .Sifra_Tar = Konv.ObjVoStr(cmd.Parameters("@Sifra_Tar").Value)
                    .ImeArt = Konv.ObjVoStr(cmd.Parameters("@ImeArt").Value)
                    .EdMera = Konv.ObjVoStr(cmd.Parameters("@EdMera").Value)
                    .ProcOsn = Konv.ObjVoDec(cmd.Parameters("@ProcOsn").Value)
                    .NabCenaNeto = Konv.ObjVoDec(cmd.Parameters("@NabCena").Value)
                    .ProdCenaBruto = Konv.ObjVoDec(cmd.Parameters("@RedovnaProd").Value)
                    .AkcCenaBruto = Konv.ObjVoDec(cmd.Parameters("@AkcCena").Value)
                    .SpeCena = Konv.ObjVoDec(cmd.Parameters("@SpeCena").Value)
                    .ZalihaCela = Konv.ObjVoDec(cmd.Parameters("@ZalihaCela").Value)
                    .CarProcKata = Konv.ObjVoDec(cmd.Parameters("@CarProcKata").Value)
                End With
                NajdiArtPodat = True
            End With
        Catch e As Exception
            ' The error goes only to the user, so the caller sees nothing but False.
            MsgBox(e.Message)
        End Try
    End Function


    ''' <summary>
    ''' Works like NajdiArtPodat but calls SP_SM_PodatArt_Ef and sends only the article code, with
    ''' no org unit. The output parameters, their scales and how they are copied into wSmArtPodat
    ''' are the same.
    ''' </summary>
    Public Shared Function NajdiArtPodatEf(ByVal wSifArt As String, ByRef wSmArtPodat As SMArtPodat) As Boolean
        Dim cmd As New SqlCommand, cmdText As String
        NajdiArtPodatEf = False

        cmdText = "SP_SM_PodatArt_Ef"

        Try

            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = cmdText
                .Connection = cn
                .Parameters.Clear()

                ' @sifra_art is the only input here. Everything else is output.
                .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
                .Parameters.Add(New SqlParameter("@imeart", SqlDbType.NChar, 40))
                .Parameters("@imeart").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@edmera", SqlDbType.NChar, 5))
                .Parameters("@edmera").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@sifra_tar", SqlDbType.Char, 3))
                .Parameters("@sifra_tar").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@NabCena", SqlDbType.Decimal))
                .Parameters("@NabCena").Direction = ParameterDirection.Output
                .Parameters("@NabCena").Scale = 6
                .Parameters.Add(New SqlParameter("@RedovnaProd", SqlDbType.Decimal))
                .Parameters("@RedovnaProd").Direction = ParameterDirection.Output
                .Parameters("@RedovnaProd").Scale = 6
                .Parameters.Add(New SqlParameter("@AkcCena", SqlDbType.Decimal))
                .Parameters("@AkcCena").Direction = ParameterDirection.Output
                .Parameters("@AkcCena").Scale = 6
                .Parameters.Add(New SqlParameter("@SpeCena", SqlDbType.Decimal))
                .Parameters("@SpeCena").Direction = ParameterDirection.Output
                .Parameters("@SpeCena").Scale = 6
                .Parameters.Add(New SqlParameter("@ProcOsn", SqlDbType.Decimal))
                .Parameters("@ProcOsn").Direction = ParameterDirection.Output
                .Parameters("@ProcOsn").Scale = 2
                .Parameters.Add(New SqlParameter("@ZalihaCela", SqlDbType.Decimal))
                .Parameters("@ZalihaCela").Direction = ParameterDirection.Output
                .Parameters("@ZalihaCela").Scale = 6
                .Parameters.Add(New SqlParameter("@CarProcKata", SqlDbType.Decimal))
                .Parameters("@CarProcKata").Direction = ParameterDirection.Output
                .Parameters("@CarProcKata").Scale = 2

                ' The outputs are read only after this call, as in NajdiArtPodat.
                .ExecuteNonQuery()

                With wSmArtPodat
                    .Sifra_Art = wSifArt
                    .Sifra_Tar = Konv.ObjVoStr(cmd.Parameters("@Sifra_Tar").Value)
                    .ImeArt = Konv.ObjVoStr(cmd.Parameters("@ImeArt").Value)
                    .EdMera = Konv.ObjVoStr(cmd.Parameters("@EdMera").Value)
                    .ProcOsn = Konv.ObjVoDec(cmd.Parameters("@ProcOsn").Value)
                    .NabCenaNeto = Konv.ObjVoDec(cmd.Parameters("@NabCena").Value)
                    .ProdCenaBruto = Konv.ObjVoDec(cmd.Parameters("@RedovnaProd").Value)
                    .AkcCenaBruto = Konv.ObjVoDec(cmd.Parameters("@AkcCena").Value)
                    .SpeCena = Konv.ObjVoDec(cmd.Parameters("@SpeCena").Value)
                    .ZalihaCela = Konv.ObjVoDec(cmd.Parameters("@ZalihaCela").Value)
                    .CarProcKata = Konv.ObjVoDec(cmd.Parameters("@CarProcKata").Value)
                End With
                ' This is set only after every field has been assigned, so True means the whole
                ' structure was filled.
                NajdiArtPodatEf = True
            End With
        Catch e As Exception
            MsgBox(e.Message)
        End Try
    End Function


    ''' <summary>
    ''' Short form of the lookup. It creates throwaway locals for every other output, passes an
    ''' empty supplier code, and returns only wKodGreska, wKolicZaNar and wMinKolicNar to the
    ''' caller.
    ''' </summary>
    Public Shared Function NajdiArtiklUnv(ByVal wSifra_nar As Integer, ByVal wSifOe As String, ByVal wNom As String, ByVal wSifArt As String, ByVal wDaliPriem As String, _
     ByRef wKodGreska As Integer, ByRef wKolicZaNar As Decimal, ByRef wMinKolicNar As Decimal) As Boolean
        Dim Sifra_Dob As String = ""
        Dim wImeArt As String = ""
        Dim wPorakaGreska As String = ""
        Dim wUces As Decimal = 0, wDokCena As Decimal = 0, wMagCena As Decimal = 0, wImaKomerc As Decimal = 0, wProcOsn As Decimal = 0
        Dim Sifra_Tar As String = "", wEdMera As String = "", wDozvArt As String = "", wSifra_Dob As String = ""
        Dim wZaliha As Decimal = 0, wKolicProdStavr As Decimal = 0, wKolicProdPromet As Decimal = 0, wSMin_Sost As Decimal = 0
        Dim wSOpt_Sost As Decimal = 0, wSMax_Sost As Decimal = 0, wKto As String = "", wImeDob As String = ""

        ' Sifra_Dob is empty, so the long overload sends @Sifra_Dob as DBNull.
        NajdiArtiklUnv = NajdiArtiklUnv(wSifra_nar, wSifOe, wNom, wSifArt, Sifra_Dob, wImeArt, wPorakaGreska, wUces, wDokCena, wMagCena, _
    wImaKomerc, wProcOsn, Sifra_Tar, wEdMera, wDozvArt, wSifra_Dob, wZaliha, wKolicProdStavr, wKolicProdPromet, wSMin_Sost, _
    wSOpt_Sost, wSMax_Sost, wKto, wImeDob, wKodGreska, wDaliPriem, wKolicZaNar, wMinKolicNar)
    End Function

    ''' <summary>
    ''' Finds an article by barcode text (wNom) or by code (wSifArt) in org unit wSifOe through
    ''' SP_ArtKod_Detali_I_Cen. It copies the first result row into the ByRef arguments. wSifArt is
    ''' ByRef, so a lookup by wNom alone returns the article code that was found. True means the
    ''' query ran, not that a row came back.
    ''' </summary>
    Public Shared Function NajdiArtiklUnv(ByVal wSifra_Nar As Integer, ByVal wSifOe As String, ByVal wNom As String, ByRef wSifArt As String, ByVal Sifra_Dob As String, _
    ByRef wImeArt As String, ByRef wPorakaGreska As String, ByRef wUces As Decimal, ByRef wDokCena As Decimal, ByRef wMagCena As Decimal, _
    ByRef wImaKomerc As Decimal, ByRef wProcOsn As Decimal, ByRef Sifra_Tar As String, ByRef wEdMera As String, ByRef wDozvArt As String, ByRef wSifra_Dob As String, _
    ByRef wZaliha As Decimal, ByRef wKolicProdStavr As Decimal, ByRef wKolicProdPromet As Decimal, ByRef wSMin_Sost As Decimal, _
    ByRef wSOpt_Sost As Decimal, ByRef wSMax_Sost As Decimal, ByRef wKto As String, ByRef wImeDob As String, ByRef wKodGreska As Integer, ByVal wDaliPriem As String, _
    ByRef wKolicZaNar As Decimal, ByRef wMinKolicNar As Decimal) As Boolean
        Dim dt As SqlClient.SqlDataReader = Nothing

        NajdiArtiklUnv = False

        ' With neither key there is nothing to search for, so it returns False without touching
        ' the database. wKodGreska keeps the caller's value in that case.
        If wNom.Trim = "" AndAlso wSifArt.Trim = "" Then
            NajdiArtiklUnv = False
            Exit Function
        End If

        ' -1 marks "no row read". If the reader returns no row, this value survives, True is still
        ' returned, and NajdiKodGreska maps it to its default key.
        wKodGreska = -1

        Dim iVratiIntelPromet As Boolean = False
        Dim cmd As New SqlCommand

        With cmd
            Try
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_ArtKod_Detali_I_Cen"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe", wSifOe))
                ' A blank key is sent as DBNull so the procedure can tell which key to use. For
                ' example, wNom "  " with wSifArt "A1" gives @Nom = DBNull and @Sifra_Art = "A1".
                .Parameters.Add(New SqlParameter("@Nom", IIf(wNom.Trim = "", DBNull.Value, wNom)))
                .Parameters.Add(New SqlParameter("@Sifra_Art", IIf(wSifArt.Trim = "", DBNull.Value, wSifArt)))
                ' Unlike the two keys above, the supplier code is not trimmed, so a value of " "
                ' is sent as " " and not as DBNull.
                .Parameters.Add(New SqlParameter("@Sifra_Dob", IIf(Sifra_Dob = "", DBNull.Value, Sifra_Dob)))
                .Parameters.Add(New SqlParameter("@VratiDokCena", "N"))
                .Parameters.Add(New SqlParameter("@DaliPriem", wDaliPriem))
                ' @Sifra_Nar is added only when it is non-zero. With 0, the procedure uses
                ' whatever default it has for that parameter.
                If wSifra_Nar <> 0 Then
                    .Parameters.Add(New SqlParameter("@Sifra_Nar", wSifra_Nar))
                End If
                If iVratiIntelPromet Then
                    .Parameters.Add(New SqlParameter("@VratiIntelPromet", "D"))
                End If
                ' The procedure's return value is bound to @Greska. The code read below comes from
                ' the KodGreska column instead.
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                dt = .ExecuteReader
                ' Only the first row is used, and any further rows are ignored.
                If dt.Read Then
                    wSifArt = Convert.ToString(dt("sifra_art"))
                    wImeArt = Convert.ToString(dt("imeart"))
                    Sifra_Tar = Convert.ToString(dt("Sifra_Tar"))
                    ' Each numeric column is first turned into a string and then into a decimal or
                    ' integer by Konv. How those two helpers handle DBNull decides what a missing
                    ' value becomes.
                    wImaKomerc = Konv.ObjVoDec(Konv.ObjVoStr(dt("ImaKomerc")))
                    wUces = Konv.ObjVoDec(Konv.ObjVoStr(dt("Uces")))
                    wDokCena = Konv.ObjVoDec(Konv.ObjVoStr(dt("Nabavna")))
                    wMagCena = Konv.ObjVoDec(Konv.ObjVoStr(dt("DokCena")))
                    wProcOsn = Konv.ObjVoDec(Konv.ObjVoStr(dt("ProcOsn")))
                    wEdMera = Convert.ToString(dt("EdMera"))
                    wDozvArt = Konv.ObjVoStr(dt("DozvArt"))
                    wSifra_Dob = Konv.ObjVoStr(dt("Sifra_Dob"))
                    wZaliha = Konv.ObjVoDec(Konv.ObjVoStr(dt("Zaliha")))
                    wKolicProdStavr = Konv.ObjVoDec(Konv.ObjVoStr(dt("KolicStavr")))
                    wKolicProdPromet = Konv.ObjVoDec(Konv.ObjVoStr(dt("KolicPromet")))
                    wSMin_Sost = Konv.ObjVoDec(Konv.ObjVoStr(dt("SMin_Sost")))
                    wSOpt_Sost = Konv.ObjVoDec(Konv.ObjVoStr(dt("SOpt_Sost")))
                    wSMax_Sost = Konv.ObjVoDec(Konv.ObjVoStr(dt("SMax_Sost")))
                    wKto = Konv.ObjVoStr(dt("Kto"))
                    wImeDob = Konv.ObjVoStr(dt("ImeDob"))
                    wKolicZaNar = Konv.ObjVoDec(Konv.ObjVoStr(dt("KolicZaNar")))
                    wMinKolicNar = Konv.ObjVoDec(Konv.ObjVoStr(dt("MinKolicNar")))
                    wKodGreska = Konv.ObjVoInt(Konv.ObjVoStr(dt("KodGreska")))
                End If
                ' The reader has to be closed before cn can run another command, so this comes
                ' before the function returns.
                dt.Close()

                ' This is reached whether or not a row was read.
                NajdiArtiklUnv = True
            Catch ex As Exception
                ' The message is appended to wPorakaGreska, so the caller can read it after False
                ' is returned, in addition to the MsgBox.
                Dim s As String = ex.Message
                wPorakaGreska = wPorakaGreska & s
                MsgBox(s & "---" & vbCrLf & ex.Message, 16, "Greska -- NajdiArtikl")
                Try
                    ' Closes the reader if the exception came after ExecuteReader. Any error from
                    ' Close itself is ignored so that the False result still gets returned.
                    If Not dt Is Nothing Then dt.Close()
                Catch ex2 As Exception
                End Try
                Return False
            End Try
        End With

    End Function

    ''' <summary>
    ''' Maps an error code from NajdiArtiklUnv to a message key. Several codes share a key in pairs
    ''' (11/12, 21/22, 31/32, 1001/1002). Any code not listed, including the -1 for no row, falls to
    ''' the final default. For example, 22 gives "art-ne-moze-nar" and 1011 gives
    ''' "kom-ne-moze-sorab".
    ''' </summary>
    Public Shared Function NajdiKodGreska(ByVal iKodGreska As Integer) As String
        If iKodGreska = 11 Or iKodGreska = 12 Then
            NajdiKodGreska = "art-ne-e-ulistan"
        ElseIf iKodGreska = 21 Or iKodGreska = 22 Then
            NajdiKodGreska = "art-ne-moze-nar"
        ElseIf iKodGreska = 31 Or iKodGreska = 32 Then
            NajdiKodGreska = "art-ne-moze-priem"
        ElseIf iKodGreska = 1001 Or iKodGreska = 1002 Then
            NajdiKodGreska = "kom-ne-moze-ispor"
        ElseIf iKodGreska = 1011 Then
            NajdiKodGreska = "kom-ne-moze-sorab"
        ElseIf iKodGreska = 41 Then
            NajdiKodGreska = "art-ne-moze-izlistan"
        ElseIf iKodGreska = 42 Then
            NajdiKodGreska = "art-ne-moze-promotiven"
        ElseIf iKodGreska = 43 Then
            NajdiKodGreska = "art-ne-moze-sezonski"
        ElseIf iKodGreska = 2112 Then
            NajdiKodGreska = "art-treba-centr-nab"
        ElseIf iKodGreska = 2111 Then
            NajdiKodGreska = "art-treba-decentr-nab"
        Else
            ' This is reached for any code not matched above, for example 0, -1 or 13.
            NajdiKodGreska = "art-ne-moze-greska"
        End If
    End Function

    Public Shared Function DajDenoviIzm(ByVal wSifOE As String, ByVal wSifDok As String, ByVal wBrDok As String, ByRef wDenoviIzm As Integer) As Boolean
        Dim cmd As New SqlCommand, cmdText As String
        DajDenoviIzm = False

        cmdText = "SP_SM_DenoviIzm"

        Try

            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = cmdText
                .Connection = cn
                .Parameters.Clear()

                ' All three identifiers arrive as text and are converted by Konv. The document
                ' number goes through TxtVoInt rather than TxtVoInt16.
                .Parameters.Add(New SqlParameter("@Sifra_oe", Konv.TxtVoInt16(wSifOE)))
                .Parameters.Add(New SqlParameter("@Sifra_dok", Konv.TxtVoInt16(wSifDok)))
                .Parameters.Add(New SqlParameter("@Broj_dok", Konv.TxtVoInt(wBrDok)))
                .Parameters.Add(New SqlParameter("@Denovi", SqlDbType.Int))
                .Parameters("@Denovi").Direction = ParameterDirection.Output

                .ExecuteNonQuery()

                ' Like the other lookups, the output is read only after ExecuteNonQuery has
                ' finished.
                wDenoviIzm = Konv.ObjVoInt(cmd.Parameters("@Denovi").Value)
                DajDenoviIzm = True
            End With
        Catch e As Exception
            ' Errors are shown to the user and end with False returned, with no other report to
            ' the caller.
            MsgBox(e.Message)
        End Try
    End Function

End Class
