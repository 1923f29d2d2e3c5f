''' <summary>
''' Saves, deletes and loads division rows keyed by a GStID and an optional AnID, each holding a
''' division code, Dolzi and Pobaruva amounts and up to three cost codes. The save and delete
''' methods can join a transaction the caller owns and read the procedure's return value as an error
''' code. They put an exception's message in GreskaTekst instead of showing it. PodigniGstAnDiv
''' reads stored rows into BazaDivizii.DivizStr entries, folding Dolzi and Pobaruva into one
''' IznosDiv.
''' </summary>
Public Class BazaTenokGstAnDiv
    Shared Function ZacuvajGstAnDiv(ByVal VoTrans As SqlClient.SqlTransaction, ByVal wGstId As Integer, ByVal wAnId As Integer, ByVal wSifra_Div As String, ByVal wDolzi As Decimal, ByVal wPobaruva As Decimal, ByRef GreskaTekst As String, ByVal wSifra_TrosM As String, ByVal wSifra_TrosV As String, ByVal wSifra_4Tros As String) As Boolean
        Dim cmdKom As SqlClient.SqlCommand
        ZacuvajGstAnDiv = False
        cmdKom = New SqlClient.SqlCommand
        Try
            With cmdKom
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_ZacuvajGstAnDiv"
                .Connection = cn
                ' The command joins VoTrans only when one is passed, so the save commits or rolls
                ' back with the caller's other work. With Nothing, it runs on its own.
                If (Not VoTrans Is Nothing) Then .Transaction = VoTrans
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@GStID", wGstId))
                ' An AnID of zero or less is sent as NULL.
                If wAnId > 0 Then .Parameters.Add(New SqlClient.SqlParameter("@AnID", wAnId)) Else .Parameters.Add(New SqlClient.SqlParameter("@AnID", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Dolzi", wDolzi))
                .Parameters.Add(New SqlClient.SqlParameter("@Pobaruva", wPobaruva))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", wSifra_Div))
                ' Empty cost codes are sent as NULL, not as empty strings.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TrosM", IIf(wSifra_TrosM = "", DBNull.Value, wSifra_TrosM)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TrosV", IIf(wSifra_TrosV = "", DBNull.Value, wSifra_TrosV)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_4Tros", IIf(wSifra_4Tros = "", DBNull.Value, wSifra_4Tros)))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                ' @Greska is bound to the procedure's return value, and only a return of 0 makes
                ' the function True. A non-zero code gives False and leaves GreskaTekst untouched.
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    ZacuvajGstAnDiv = True
                End If
            End With
        Catch ex As Exception
            ' The exception is not shown here. The caller gets False and must display GreskaTekst
            ' itself.
            GreskaTekst = ex.Message
        End Try
    End Function
    Shared Function BrisiGstAnDiv(ByVal VoTrans As SqlClient.SqlTransaction, ByVal wGstId As Integer, ByVal wAnId As Integer, ByRef GreskaTekst As String) As Boolean
        Dim cmdKom As SqlClient.SqlCommand
        BrisiGstAnDiv = False
        cmdKom = New SqlClient.SqlCommand
        Try
            With cmdKom
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_BrisiGstAnDiv"
                .Connection = cn
                If (Not VoTrans Is Nothing) Then .Transaction = VoTrans
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@GStID", wGstId))
                ' AnID follows the same NULL rule as in ZacuvajGstAnDiv.
                If wAnId > 0 Then .Parameters.Add(New SqlClient.SqlParameter("@AnID", wAnId)) Else .Parameters.Add(New SqlClient.SqlParameter("@AnID", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    BrisiGstAnDiv = True
                End If
            End With
        Catch ex As Exception
            GreskaTekst = ex.Message
        End Try
    End Function
    Shared Function PodigniGstAnDiv(ByVal wGstId As Integer, ByVal wAnId As Integer, ByRef GreskaTekst As String, ByRef acStavki() As BazaDivizii.DivizStr) As Boolean
        Dim cmdKom As New SqlClient.SqlCommand
        Dim sqlread As SqlClient.SqlDataReader
        Dim iBroj, iZgolem As Integer
        Dim wDolzi, wPobaruva As Decimal
        PodigniGstAnDiv = False
        iBroj = -1 : iZgolem = 100
        ' The array starts with 101 slots and adds 100 more each time they fill. If an exception
        ' occurs, the caller receives this padded array along with False.
        ReDim acStavki(iZgolem)
        Try
            With cmdKom
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniGstAnDiv"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@GStID", wGstId))
                If wAnId > 0 Then .Parameters.Add(New SqlClient.SqlParameter("@AnID", wAnId)) Else .Parameters.Add(New SqlClient.SqlParameter("@AnID", DBNull.Value))
            End With
            sqlread = cmdKom.ExecuteReader
            With sqlread
                Dim zi As Integer
                While .Read
                    iBroj = iBroj + 1
                    If iBroj > iZgolem Then
                        iZgolem = iZgolem + 100
                        ReDim Preserve acStavki(iZgolem)
                    End If
                    zi = iBroj
                    acStavki(zi).Sifra_Div = ObjVoStr(!Sifra_Div)
                    wDolzi = ObjVoDec(!Dolzi)
                    wPobaruva = ObjVoDec(!Pobaruva)
                    ' IznosDiv takes Dolzi when it is non-zero and Pobaruva otherwise. Dolzi 0
                    ' with Pobaruva 250 gives 250, while Dolzi 120 with Pobaruva 30 gives 120.
                    If wDolzi <> 0 Then
                        acStavki(zi).IznosDiv = wDolzi
                    Else : acStavki(zi).IznosDiv = wPobaruva
                    End If
                    acStavki(zi).Sifra_TrosM = ObjVoStr(!Sifra_TrosM)
                    acStavki(zi).ImeTrosM = ObjVoStr(!ImeTrosM)
                    acStavki(zi).Sifra_TrosV = ObjVoStr(!Sifra_TrosV)
                    acStavki(zi).ImeTrosV = ObjVoStr(!ImeTrosV)
                    ' The Sifra_4Tros and Ime4Tros columns fill the Sifra_Drug and ImeTrosDrug
                    ' fields.
                    acStavki(zi).Sifra_Drug = ObjVoStr(!Sifra_4Tros)
                    acStavki(zi).ImeTrosDrug = ObjVoStr(!Ime4Tros)
                End While
                .Close()
            End With
            ' Trims the array to the rows read. With no rows, it becomes empty.
            ReDim Preserve acStavki(iBroj)
            PodigniGstAnDiv = True
        Catch ex As Exception
            ' Unlike the save and delete methods, a load failure is shown in a message box, and
            ' GreskaTekst is not set.
            MsgBox(ex.Message)
            Try
                sqlread.Close()
            Catch ex1 As Exception
            End Try
        End Try
    End Function
End Class
