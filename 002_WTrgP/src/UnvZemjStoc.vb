''' <summary>
''' Queries the database through three stored procedures and reduces the first returned row to a
''' single value. Each procedure takes the two codes converted to integers plus the BrMarkica
''' string. ProveriBrMarkica returns a Boolean, DajSostStocarCena a decimal from the Cena column and
''' DajBrGrla an integer from the Broj column. None of them throws: a failure, an empty result or a
''' null column all become False or 0. The reader is closed on both the normal path and the error
''' path.
''' </summary>
Public Class UnvZemjStoc
  Public Shared Function ProveriBrMarkica(ByVal Sifra_OE As String, ByVal Sifra_Div As String, ByVal BrMarkica As String) As Boolean
    Dim rsSet As SqlClient.SqlDataReader
    Dim cmSet As New SqlClient.SqlCommand
    ProveriBrMarkica = False
    Try
      With cmSet
        .Connection = cn
        .CommandType = CommandType.StoredProcedure
        .CommandText = "sp_ProveriBrMarkica"
        .Parameters.Clear()
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(Sifra_OE)))
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", Konv.ObjVoInt(Sifra_Div)))
        .Parameters.Add(New SqlClient.SqlParameter("@BrMarkica", BrMarkica))
        rsSet = .ExecuteReader()
      End With
      ' True only when a row comes back and its first column is not null; an empty result gives
      ' False.
      If rsSet.Read() Then
        If rsSet.Item(0) IsNot System.DBNull.Value Then
          ProveriBrMarkica = True
        Else
          ProveriBrMarkica = False
        End If
      Else
        ProveriBrMarkica = False
      End If
      rsSet.Close()
    Catch ex As Exception
      ' The reader is unassigned if ExecuteReader threw, so closing it has its own Try whose
      ' failure is ignored.
      Try
        rsSet.Close()
      Catch inex As Exception
      End Try
      ProveriBrMarkica = False
    End Try
  End Function

  Public Shared Function DajSostStocarCena(ByVal Sifra_OE As String, ByVal Sifra_Div As String, ByVal BrMarkica As String) As Decimal
    Dim rsSet As SqlClient.SqlDataReader
    Dim cmSet As New SqlClient.SqlCommand
    DajSostStocarCena = 0
    ' If any argument is empty, 0 is returned before the database is touched.
    If Sifra_OE = "" OrElse Sifra_Div = "" OrElse BrMarkica = "" Then Return 0
    Try
      With cmSet
        .Connection = cn
        .CommandType = CommandType.StoredProcedure
        .CommandText = "sp_SostStocarCena"
        .Parameters.Clear()
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(Sifra_OE)))
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", Konv.ObjVoInt(Sifra_Div)))
        .Parameters.Add(New SqlClient.SqlParameter("@BrMarkica", BrMarkica))
        rsSet = .ExecuteReader()
      End With
      If rsSet.Read() Then
        If rsSet.Item(0) IsNot System.DBNull.Value Then
          ' The price is read by column name and converted with Konv.ObjVoDec.
          DajSostStocarCena = Konv.ObjVoDec(rsSet.Item("Cena"))
        Else
          DajSostStocarCena = 0
        End If
      Else
        DajSostStocarCena = 0
      End If
      rsSet.Close()
    Catch ex As Exception
      Try
        rsSet.Close()
      Catch inex As Exception

      End Try
      DajSostStocarCena = 0
    End Try
  End Function

  Public Shared Function DajBrGrla(ByVal Sifra_OE As String, ByVal Sifra_Div As String, ByVal BrMarkica As String) As Integer
    Dim rsSet As SqlClient.SqlDataReader
    Dim cmSet As New SqlClient.SqlCommand
    DajBrGrla = 0
    Try
      With cmSet
        .Connection = cn
        .CommandType = CommandType.StoredProcedure
        .CommandText = "sp_ProveriSostStocar"
        .Parameters.Clear()
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(Sifra_OE)))
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", Konv.ObjVoInt(Sifra_Div)))
        .Parameters.Add(New SqlClient.SqlParameter("@BrMarkica", BrMarkica))
        rsSet = .ExecuteReader()
      End With
      If rsSet.Read() Then
        ' Here the null test and the value both use the Broj column, so a null count gives 0.
        If rsSet.Item("Broj") IsNot System.DBNull.Value Then
          DajBrGrla = Konv.ObjVoInt(rsSet.Item("Broj"))
        Else
          DajBrGrla = 0
        End If
      Else
        DajBrGrla = 0
      End If
      rsSet.Close()
    Catch ex As Exception
      Try
        rsSet.Close()
      Catch inex As Exception
      End Try
      DajBrGrla = 0
    End Try
  End Function
End Class
