' Saves, updates and loads header rows held in the SMCenProdGrupen structure (name, validity range
' Vazi_Od to Vazi_Do, TipRedAkc and an active flag) by calling stored procedures on the connection
' cn. The save and update methods share ParamOpst for the five common parameters and run inside a
' caller's SqlTransaction. They report failure through wPoraka and a False result. The two load
' methods run without a transaction and show errors in a message box. One reads a single row by ID
' into the structure through Dodeli_1_Stavka, and the other fills a DataSet filtered by a date and
' TipRedAkc.
Imports System.Data.SqlClient

Public Class BazaTenokSmCenProdGrupen

    ''' <summary>
    ''' Carries one header between the screen and the database; in this class ImaPodatok is set True
    ''' only by Dodeli_1_Stavka when a row has been loaded.
    ''' </summary>
    Public Structure SMCenProdGrupen
        Public SmCenArtProdGrupenId As Int32
        Public SmCenProdAkc_Ime As String
        Public Vazi_Od As Date
        Public Vazi_Do As Date
        Public TipRedAkc As String
        Public Aktiven As String
        Public ImaPodatok As Boolean
        Public OdBaza As Boolean
    End Structure

    ''' <summary>
    ''' Inserts a new header and writes the ID returned by the procedure back into cGlavaCen, which
    ''' is why it is passed ByRef. An exception leaves the result False with its message in wPoraka,
    ''' and committing or rolling back sqlTrans stays with the caller.
    ''' </summary>
    Public Shared Function ZacuvajCenProdGlava(ByRef cGlavaCen As BazaTenokSmCenProdGrupen.SMCenProdGrupen, ByVal sqlTrans As SqlTransaction, ByRef wPoraka As String) As Boolean
        Dim cmdAz As New SqlCommand
        Dim WStatus As Boolean = False

        Try
            With cmdAz
                .Transaction = sqlTrans
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_ZacuvajSMCenProdGrupen"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@SMCenArtProdGrupenID", SqlDbType.Int))
                ' The ID is declared as output so the procedure can hand back the key it created;
                ' its value is read only after ExecuteNonQuery has run.
                .Parameters("@SmCenArtProdGrupenID").Direction = ParameterDirection.Output

                ParamOpst(cmdAz, cGlavaCen)
                .ExecuteNonQuery()

                cGlavaCen.SmCenArtProdGrupenId = ObjVoInt(cmdAz.Parameters("@SmCenArtProdGrupenId").Value)

                WStatus = True
            End With

        Catch ex As Exception
            wPoraka = ex.Message
        End Try

        Return WStatus
    End Function

    ''' <summary>
    ''' Updates the header named by SmCenArtProdGrupenId, sending the same five fields as an insert;
    ''' the structure is passed ByVal, so nothing is written back to the caller.
    ''' </summary>
    Public Shared Function IzmeniCenGlava(ByVal cGlavaCen As BazaTenokSmCenProdGrupen.SMCenProdGrupen, ByVal sqlTrans As SqlTransaction, ByRef wPoraka As String) As Boolean
        Dim cmdAz As New SqlCommand
        Dim WStatus As Boolean = False

        Try
            With cmdAz
                .Transaction = sqlTrans
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_IzmeniSMCenProdGrupen"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@SMCenArtProdGrupenID", cGlavaCen.SmCenArtProdGrupenId))

                ParamOpst(cmdAz, cGlavaCen)
                .ExecuteNonQuery()

                WStatus = True
            End With

        Catch ex As Exception
            wPoraka = ex.Message
        End Try

        Return WStatus
    End Function

    ''' <summary>
    ''' Sends only the ID and the two validity dates, so the name, TipRedAkc and Aktiven of the
    ''' header play no part in this call.
    ''' </summary>
    Public Shared Function SetVaznostArtAkcija(ByVal cGlavaCen As BazaTenokSmCenProdGrupen.SMCenProdGrupen, ByVal sqlTrans As SqlTransaction, ByRef wPoraka As String) As Boolean
        Dim cmdAz As New SqlCommand
        Dim WStatus As Boolean = False

        Try
            With cmdAz
                .Transaction = sqlTrans
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_Set_Vaznost_Art_Akcija"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@SMCenArtProdGrupenID", cGlavaCen.SmCenArtProdGrupenId))
                .Parameters.Add(New SqlParameter("@Vazi_Od", cGlavaCen.Vazi_Od))
                .Parameters.Add(New SqlParameter("@Vazi_Do", cGlavaCen.Vazi_Do))

                .ExecuteNonQuery()

                WStatus = True
            End With

        Catch ex As Exception
            wPoraka = ex.Message
        End Try

        Return WStatus
    End Function


    ''' <summary>
    ''' Adds the parameters shared by insert and update, so a field needed by both is added in one
    ''' place; each caller has already added its own ID parameter before calling this.
    ''' </summary>
    Private Shared Sub ParamOpst(ByVal cmdAz As SqlCommand, ByVal cGlavaCen As BazaTenokSmCenProdGrupen.SMCenProdGrupen)
        With cmdAz
            .Parameters.Add(New SqlParameter("@SMCenProdAkc_Ime", cGlavaCen.SmCenProdAkc_Ime))
            .Parameters.Add(New SqlParameter("@Vazi_Od", cGlavaCen.Vazi_Od))
            .Parameters.Add(New SqlParameter("@Vazi_Do", cGlavaCen.Vazi_Do))
            .Parameters.Add(New SqlParameter("@TipRedAkc", cGlavaCen.TipRedAkc))
            .Parameters.Add(New SqlParameter("@Aktiven", cGlavaCen.Aktiven))
        End With
    End Sub

    ''' <summary>
    ''' Loads one header by ID outside any transaction. It returns True only when the procedure
    ''' yields a row, and when there is no row cGlavaCen is left as it was.
    ''' </summary>
    Public Shared Function PodigniCenProdGrupenGlava(ByVal wCenArtProdGrupenID As Int32, _
                                  ByRef cGlavaCen As BazaTenokSmCenProdGrupen.SMCenProdGrupen, _
                                  ByRef wPoraka As String) As Boolean
        Dim dsRead As SqlDataReader
        Dim cmdAz As SqlCommand
        Dim WStatus As Boolean = False
        Dim cmd As String

        Try
            cmdAz = New SqlCommand
            cmd = "SP_SM_Podigni_SMCenProdGrupen"
            With cmdAz
                .CommandType = CommandType.StoredProcedure
                .CommandText = cmd
                .Connection = cn

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@SmCenArtProdGrupenID", wCenArtProdGrupenID))

                dsRead = .ExecuteReader
            End With

            With dsRead
                ' Only the first row is read; any further rows are ignored.
                If .Read Then
                    Dodeli_1_Stavka(cGlavaCen, dsRead)
                    WStatus = True
                End If
                .Close()
            End With

        Catch ex As Exception
            ' Closing is wrapped in its own Try because the reader may never have been opened when
            ' ExecuteReader itself failed.
            Try
                dsRead.Close()
            Catch
            End Try
            ' Errors here go to a message box, and wPoraka is left unchanged.
            MsgBox(ex.Message)
        End Try

        Return WStatus
    End Function

    ''' <summary>
    ''' Copies the current reader row into the structure and trims the text columns. The active flag
    ''' comes from the column SmCenArtProdAktiven rather than one named Aktiven.
    ''' </summary>
    Private Shared Function Dodeli_1_Stavka(ByRef cGlavaCen As SMCenProdGrupen, ByVal sqlRead As SqlDataReader) As Boolean
        With sqlRead
            cGlavaCen.SmCenArtProdGrupenId = ObjVoInt(.Item("SmCenArtProdGrupenId"))
            cGlavaCen.SmCenProdAkc_Ime = ObjVoStr(.Item("SmCenProdAkc_Ime")).Trim()
            cGlavaCen.Vazi_Od = ObjVoDate(.Item("Vazi_Od"))
            cGlavaCen.Vazi_Do = ObjVoDate(.Item("Vazi_Do"))
            cGlavaCen.TipRedAkc = ObjVoStr(.Item("TipRedAkc")).Trim()
            cGlavaCen.Aktiven = ObjVoStr(.Item("SmCenArtProdAktiven")).Trim()
            cGlavaCen.ImaPodatok = True
        End With
    End Function

    ''' <summary>
    ''' Fills dsIdni with the rows for a given TipRedAkc from the date given by
    ''' DatumNaServerot(True). The table inside the DataSet is named after the procedure, so callers
    ''' must look it up by that name.
    ''' </summary>
    Public Shared Function PodigniIdniCenProdGrupen(ByVal wRedAkc As String, _
                                          ByRef dsIdni As DataSet, _
                                          ByRef wPoraka As String) As Boolean
        Dim dsRead As SqlDataAdapter = New SqlDataAdapter
        Dim cmdAz As SqlCommand
        Dim cmd As String
        Dim WStatus As Boolean
        Dim Datum As Date = DatumNaServerot(True)

        Try
            cmdAz = New SqlCommand
            cmd = "SP_SM_Idni_ProdGrupenCenovnici"
            With cmdAz
                .CommandType = CommandType.StoredProcedure
                .CommandText = cmd
                .Connection = cn

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@OdDatum", Datum))
                .Parameters.Add(New SqlParameter("@TipRedAkc", wRedAkc))

                ' A new DataSet replaces whatever the caller passed in, so if Fill fails the
                ' caller is left with an empty DataSet.
                dsIdni = New DataSet
                dsRead.SelectCommand = cmdAz
                dsRead.Fill(dsIdni, cmd)

            End With
        Catch ex As Exception
            MsgBox(ex.Message)
            WStatus = False
            Return WStatus
        End Try

        Return True
    End Function

End Class
