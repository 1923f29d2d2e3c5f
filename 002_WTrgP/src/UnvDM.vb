' Shared helpers that check a record against expected values, bound a date's year, and call stored
' procedures over the shared connection cn. AsortDobCel and AsortDob4 follow one pattern. A blank
' Sifra_Kup yields an empty array and False. Otherwise they run a procedure, copy each reader row
' into a preallocated array, then trim the array to the rows read. Failures are shown in a message
' box and reported as a False result rather than thrown, so callers must check the Boolean.
Imports System.Data.SqlClient
Public Class UnvDM
    ''' <summary>
    ''' Returns False only when a record is found for wSifPat and its Dali_Man or Kade_Rab differs
    ''' from the value passed in. An empty code, a code for which Podigni reports failure, or a full
    ''' match all return True.
    ''' </summary>
    Public Shared Function OdgovaraPat(ByVal wSifPat As String, ByVal wRefMan As String, ByVal wKadeRaboti As String) As Boolean
        If wSifPat = "" Then Return True

        Dim gk As Greski
        Dim RaboteciChk As New BazaPatnici
        If RaboteciChk.Podigni(wSifPat, PodigniOpcii.Postoecki, gk) Then
            If RaboteciChk.Dali_Man <> wRefMan Then Return False
            If RaboteciChk.Kade_Rab <> wKadeRaboti Then Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Accepts a date only when its year lies in the inclusive range 2012 to 2050: a year of 2011
    ''' gives False, 2050 gives True.
    ''' </summary>
    Public Shared Function MinMaxGodinaVaznost(ByVal wDatum As Date) As Boolean
        Dim wGodina As Integer = wDatum.Year
        If wGodina < 2012 OrElse wGodina > 2050 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Runs SP_Art_Obezb_Art for wSifArt and passes back, through wSifArtNov, the trimmed value of
    ''' its output parameter. Returns True once the call completes. On any exception the message is
    ''' shown, False is returned and wSifArtNov keeps the value it came in with.
    ''' </summary>
    Public Shared Function ObezbediSifraArt(ByVal wSifArt As String, ByRef wSifArtNov As String) As Boolean
        Dim Procedura As SqlCommand
        Dim SQL As String
        Dim AkoBaraj As Boolean = False
        Dim Borg As Exception

        Try
            Procedura = New SqlCommand
            SQL = "SP_Art_Obezb_Art"

            With Procedura
                .CommandType = CommandType.StoredProcedure
                .CommandText = SQL
                .Connection = cn

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
                ' SqlClient needs a size on a variable-length output parameter, so 20 is declared
                ' here to receive the returned string.
                .Parameters.Add(New SqlParameter("@Sifra_Art_Nov", SqlDbType.VarChar, 20))
                .Parameters("@Sifra_Art_Nov").Direction = ParameterDirection.Output
                .ExecuteNonQuery()

                wSifArtNov = Konv.ObjVoStr(Procedura.Parameters("@Sifra_Art_Nov").Value).Trim
            End With

            AkoBaraj = True
        Catch Borg
            MsgBox(Borg.Message)
        End Try

        Return AkoBaraj
    End Function

    ''' <summary>
    ''' Fills acStaNarac with one StaNaracki per row of sp_sm_asort_dob, copying each named reader
    ''' column into its ST field.
    ''' </summary>
    Public Shared Function AsortDobCel(ByVal Sifra_Kup As String, ByVal Sifra_Oe As String, ByVal Sifra_Nar As String, ByRef acStaNarac() As StaNaracki) As Boolean
        Dim wSig As SqlDataReader
        Dim Procedura As New SqlCommand
        Dim I, NMax As Integer

        ReDim acStaNarac(-1)
        If Sifra_Kup.Trim = "" Then Return False

        ' Preallocates indexes 0 to 10000 so rows are written by index without a resize per row.
        NMax = 10000
        ReDim acStaNarac(NMax)
        I = -1

        Try
            With Procedura

                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_sm_asort_dob"
                .Connection = cn

                .Parameters.Clear()
                ' Empty strings are sent as DBNull rather than as an empty value.
                .Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(Sifra_Kup = "", DBNull.Value, Sifra_Kup)))
                .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(Sifra_Oe = "", DBNull.Value, Sifra_Oe)))
                .Parameters.Add(New SqlParameter("@Sifra_Nar", IIf(Sifra_Nar = "", DBNull.Value, Sifra_Nar)))
                wSig = .ExecuteReader

                Do While wSig.Read

                    I = I + 1
                    acStaNarac(I).STSifra_Art = Konv.ObjVoStr(wSig.Item("sifra_art"))
                    acStaNarac(I).STImeArt = Konv.ObjVoStr(wSig.Item("imeart"))
                    acStaNarac(I).STSEdmera = Konv.ObjVoStr(wSig.Item("edmera"))
                    acStaNarac(I).STBarKod = Konv.ObjVoStr(wSig.Item("nom"))
                    acStaNarac(I).STNekojPodat = Konv.ObjVoStr(wSig.Item("alt_sifra"))
                    acStaNarac(I).STPOsn = Konv.ObjVoDec(wSig.Item("posn"))
                    acStaNarac(I).STPTar = Konv.ObjVoStr(wSig.Item("ptar"))
                    acStaNarac(I).STDokCena = Konv.ObjVoDec(wSig.Item("Fakturna"))
                    acStaNarac(I).STUces = Konv.ObjVoDec(wSig.Item("RabatEff"))
                    acStaNarac(I).STMagCena = Konv.ObjVoDec(wSig.Item("ProdCena"))
                    acStaNarac(I).STNedela1 = Konv.ObjVoDec(wSig.Item("Nedela1"))
                    acStaNarac(I).STNedela2 = Konv.ObjVoDec(wSig.Item("Nedela2"))
                    acStaNarac(I).STNedela3 = Konv.ObjVoDec(wSig.Item("Nedela3"))
                    acStaNarac(I).STNedela4 = Konv.ObjVoDec(wSig.Item("Nedela4"))
                Loop
                wSig.Close()
            End With
            ReDim Preserve acStaNarac(I)
            Return True
        Catch ex As Exception
            ' The inner Try absorbs a failure from Close, for example when the error came before
            ' wSig was assigned. On this path the array keeps its full preallocated size with only
            ' the rows read so far filled in.
            Try
                wSig.Close()
            Catch ex1 As Exception
            End Try
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow as AsortDobCel but against sp_sm_asort_prod4, keeping only the article code and
    ''' the four Nedela columns of each row.
    ''' </summary>
    Public Shared Function AsortDob4(ByVal Sifra_Kup As String, ByVal Sifra_Oe As String, ByVal Sifra_Nar As String, ByRef wacNedelnaProd() As NedelnaProd) As Boolean
        Dim wSig As SqlDataReader
        Dim Procedura As New SqlCommand
        Dim I, NMax As Integer

        ReDim wacNedelnaProd(-1)
        If Sifra_Kup.Trim = "" Then Return False

        NMax = 10000
        ReDim wacNedelnaProd(NMax)
        I = -1

        Try
            With Procedura

                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_sm_asort_prod4"
                .Connection = cn

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(Sifra_Kup = "", DBNull.Value, Sifra_Kup)))
                .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(Sifra_Oe = "", DBNull.Value, Sifra_Oe)))
                .Parameters.Add(New SqlParameter("@Sifra_Nar", IIf(Sifra_Nar = "", DBNull.Value, Sifra_Nar)))
                wSig = .ExecuteReader

                Do While wSig.Read

                    I = I + 1
                    wacNedelnaProd(I).Sifra_Art = Konv.ObjVoStr(wSig.Item("Sifra_Art"))
                    wacNedelnaProd(I).Nedela1 = Konv.ObjVoDec(wSig.Item("Nedela1"))
                    wacNedelnaProd(I).Nedela2 = Konv.ObjVoDec(wSig.Item("Nedela2"))
                    wacNedelnaProd(I).Nedela3 = Konv.ObjVoDec(wSig.Item("Nedela3"))
                    wacNedelnaProd(I).Nedela4 = Konv.ObjVoDec(wSig.Item("Nedela4"))
                Loop
                wSig.Close()
            End With
            ReDim Preserve wacNedelnaProd(I)
            Return True
        Catch ex As Exception
            Try
                wSig.Close()
            Catch ex1 As Exception
            End Try
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Row shape filled by AsortDob4, one per reader row.
    ''' </summary>
    Public Structure NedelnaProd
        Dim Sifra_Art As String
        Dim Nedela1 As Decimal
        Dim Nedela2 As Decimal
        Dim Nedela3 As Decimal
        Dim Nedela4 As Decimal
    End Structure
End Class
