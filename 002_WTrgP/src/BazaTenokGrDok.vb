''' <summary>
''' Looks up document groups through stored procedures on cn. DajGrDok returns a group's name
''' through an output parameter. DajSGrDok reads the group's entries into GrDokStru values, marking
''' each "D" or "N" depending on whether its Sifra_Dok column is non-zero. Both show errors in a
''' message box and report them as False.
''' </summary>
Public Class BazaTenokGrDok
    Public Structure GrDokStru
        Public ImaPodatok As Boolean
        Public Rbr As Integer
        Public Dok_Ili_Nar As String
        Public Sifra_DokNar As Integer
        Public ImeDokNar As String
        Public NaslovDokNar As String
        Public VidDokStr As String
    End Structure
    Shared Function DajGrDok(ByVal wGrDok As String, ByRef GrDokIme As String) As Boolean
        Dim cmdKom As New SqlClient.SqlCommand
        DajGrDok = False
        Try
            With cmdKom
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Daj_GrDok"
                .Parameters.Add(New SqlClient.SqlParameter("@GrDok", wGrDok))
                .Parameters.Add(New SqlClient.SqlParameter("@ImeGrDok", SqlDbType.VarChar, 50))
                .Parameters("@ImeGrDok").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                ' When the output comes back NULL, the function returns False and leaves GrDokIme
                ' unchanged. False therefore covers both this case and an exception.
                If .Parameters("@ImeGrDok").Value Is DBNull.Value = False Then
                    GrDokIme = ObjVoStr(.Parameters("@ImeGrDok").Value)
                    DajGrDok = True
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    Shared Function DajSGrDok(ByVal wGrDok As String, ByRef SGrDok() As GrDokStru) As Boolean
        Dim cmdKom As New SqlClient.SqlCommand
        Dim sqlread As SqlClient.SqlDataReader
        ' iBroj starts at -1 so the first row lands at index 0. With no rows, SGrDok is never
        ' resized and keeps the caller's contents.
        Dim iBroj As Integer = -1
        Dim wSifra_DokNar As Integer
        Dim wImeDokNar, wImeNar, wNaslovDokNar, wNaslovNar, wPodTipNar As String
        Dim wSifra_NaR As Integer

        DajSGrDok = False
        Try
            With cmdKom
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Daj_SGrDok"
                .Parameters.Add(New SqlClient.SqlParameter("@GrDok", wGrDok))
                sqlread = .ExecuteReader
            End With
            With sqlread
                While .Read
                    iBroj = iBroj + 1
                    ReDim Preserve SGrDok(iBroj)
                    wSifra_DokNar = ObjVoInt(!Sifra_Dok)
                    wSifra_NaR = ObjVoInt(!Sifra_Nar)
                    wImeDokNar = ObjVoStr(!ImeDok)
                    wImeNar = ObjVoStr(!ImeNar)
                    wNaslovDokNar = ObjVoStr(!NaslovDok)
                    wNaslovNar = ObjVoStr(!NaslovNar)
                    wPodTipNar = ObjVoStr(!PodTipNar)
                    SGrDok(iBroj).VidDokStr = wPodTipNar
                    ' ImaPodatok is set on each row read, which marks the entry as filled.
                    SGrDok(iBroj).ImaPodatok = True
                    ' A non-zero Sifra_Dok makes the entry a "D" row built from the Dok columns,
                    ' with VidDokStr cleared. Otherwise the Nar columns fill the same fields and
                    ' VidDokStr keeps PodTipNar. For example, Sifra_Dok 0 with Sifra_Nar 7 gives
                    ' Dok_Ili_Nar "N" and Sifra_DokNar 7.
                    If wSifra_DokNar <> 0 Then
                        SGrDok(iBroj).Dok_Ili_Nar = "D"
                        SGrDok(iBroj).Sifra_DokNar = wSifra_DokNar
                        SGrDok(iBroj).ImeDokNar = wImeDokNar
                        SGrDok(iBroj).NaslovDokNar = wNaslovDokNar
                        SGrDok(iBroj).VidDokStr = ""
                    Else
                        SGrDok(iBroj).Dok_Ili_Nar = "N"
                        SGrDok(iBroj).Sifra_DokNar = wSifra_NaR
                        SGrDok(iBroj).ImeDokNar = wImeNar
                        SGrDok(iBroj).NaslovDokNar = wNaslovNar
                        SGrDok(iBroj).VidDokStr = wPodTipNar
                    End If
                End While
                .Close()
            End With
            DajSGrDok = True
        Catch ex As Exception
            Try
                sqlread.Close()
            Catch
            End Try
            MsgBox(ex.Message)
        End Try
    End Function
End Class
