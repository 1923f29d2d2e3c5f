' Checks a pair of codes against the database by calling the stored procedure
' SP_Dali_Ima_SifKupArt and reading back two single-character flags. The function returns True
' only when the procedure's return code is zero and its @ImaArt flag is "D". The ByRef argument is
' set separately, from the @ImaKup flag.
Imports System.Data.SqlClient
Imports System.Windows.Forms


Public Class UnvKomArt

    Public Shared Function MozeArtKom(ByVal wSifraKup As String, ByVal wSifArt As String, ByRef ImaBaremEdenArtZaKomint As Boolean) As Boolean
        Dim s_ImaArt As String = ""
        Dim s_ImaKup As String = ""
        Dim Uspeshno As Boolean

        ' This is reset before the blank-input check, so blank input also leaves it False.
        ImaBaremEdenArtZaKomint = False

        If wSifraKup.Trim = "" OrElse wSifArt.Trim = "" Then Return False

        Dim cmdPodigni As New SqlCommand
        Dim SQLstr As String = "SP_Dali_Ima_SifKupArt"

        'Kreiraj SQL Command
        Try
            With cmdPodigni
                .CommandType = CommandType.StoredProcedure
                .CommandText = SQLstr
                .Connection = cn

                .Parameters.Clear()

                'Dodadi parametri
                .Parameters.Add(New SqlParameter("@Sifra_Kup", wSifraKup))
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))

                ' Both output flags are compared only with "D", so any other value, including an
                ' empty one, counts as no.
                .Parameters.Add(New SqlParameter("@ImaArt", SqlDbType.Char, 1))
                .Parameters("@ImaArt").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlParameter("@ImaKup", SqlDbType.Char, 1))
                .Parameters("@ImaKup").Direction = ParameterDirection.Output


                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                ' A zero return code means success; any other value leaves both flags unread.
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()


                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    Uspeshno = True
                Else
                    Uspeshno = False
                End If

                If Uspeshno = True Then
                    s_ImaArt = ObjVoStr(cmdPodigni.Parameters("@ImaArt").Value)
                    s_ImaKup = ObjVoStr(cmdPodigni.Parameters("@ImaKup").Value)

                    If s_ImaKup = "D" Then ImaBaremEdenArtZaKomint = True
                End If

            End With

        Catch SQXcp As Exception

            'GREŠKA VO KOMUNIKACIJA SO SQL SERVER
            Uspeshno = False
            ' The error is shown to the user instead of being rethrown, so the caller only sees a
            ' False result.
            MessageBox.Show(SQXcp.GetBaseException.ToString & " " & SQXcp.Message)

        End Try

        ' After an error or a non-zero return code, s_ImaArt stays "", so the result is False.
        If s_ImaArt = "D" Then
            Return True
        Else
            Return False
        End If

    End Function

End Class
