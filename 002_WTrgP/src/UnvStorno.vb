' Records and queries reversal links between documents identified by integer IDs, using stored
' procedures on the shared connection cn. DodajDokrStorno writes an original/reversal pair inside
' a transaction the caller owns, while ProveriDokrStorno reads two flags for one document and
' folds them into StornoDokr. Both show exceptions in a message box and treat a nonzero procedure
' return as failure.
Option Strict On
Option Explicit On 

Imports System.Data
Imports System.Data.SqlClient

Public Class UnvStorno

  Public Shared Function DodajDokrStorno(ByVal wDokrOrigID As Integer, ByVal wDokrStornoID As Integer, ByVal trZacuvaj As SqlClient.SqlTransaction) As Boolean

    Dim lDobro As Boolean = False

    Dim cmd As New SqlClient.SqlCommand

    Try
      With cmd
        .CommandType = CommandType.StoredProcedure
        .CommandText = "SP_ZacuvajDokrStorno"
        .Connection = cn
        ' The command joins the caller's transaction, so nothing here commits or rolls back.
        ' ADO.NET requires trZacuvaj to belong to cn, otherwise execution throws and False is
        ' returned.
        .Transaction = trZacuvaj

        .Parameters.Clear()
        .Parameters.Add(New SqlClient.SqlParameter("@Dokr_ID_Orig", wDokrOrigID))
        .Parameters.Add(New SqlClient.SqlParameter("@Dokr_ID_Storno", wDokrStornoID))

        .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
        .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
        .ExecuteNonQuery()
        If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
          lDobro = True
        End If

      End With
    Catch ex As Exception
      lDobro = False
      MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
    End Try

    Return lDobro
  End Function

  Enum StornoDokr
    Nejasno
    Ne_E_Vo_Storno_Vrska
    Storniran
    StornoNaDrugDok
    Storniran_i_StornoNaDrugDok
  End Enum
  Public Shared Function ProveriDokrStorno(ByVal wDokrID As Integer) As StornoDokr

    Dim lDobro As Boolean = False

    Dim wVratiStorno As StornoDokr = StornoDokr.Nejasno
    Dim wDaliEStorniran As String
    Dim wDaliEStorno As String

    Dim cmd As New SqlClient.SqlCommand

    Try
      With cmd
        .CommandType = CommandType.StoredProcedure
        .CommandText = "SP_Proveri_DokrStorno"
        .Connection = cn

        .Parameters.Clear()

        .Parameters.Add(New SqlClient.SqlParameter("@DokrID", wDokrID))
        ' Output parameters need a declared type and size, and Char(1) holds one flag letter,
        ' compared only against "D" below.
        .Parameters.Add(New SqlClient.SqlParameter("@DaliEStorniran", SqlDbType.Char, 1))
        .Parameters("@DaliEStorniran").Direction = ParameterDirection.Output
        .Parameters.Add(New SqlClient.SqlParameter("@DaliEStorno", SqlDbType.Char, 1))
        .Parameters("@DaliEStorno").Direction = ParameterDirection.Output

        .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
        .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
        .ExecuteNonQuery()
        If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
          lDobro = True
          wDaliEStorniran = Konv.ObjVoStr(cmd.Parameters("@DaliEStorniran").Value)
          wDaliEStorno = Konv.ObjVoStr(cmd.Parameters("@DaliEStorno").Value)
          If wDaliEStorniran = "D" And wDaliEStorno = "D" Then
            wVratiStorno = StornoDokr.Storniran_i_StornoNaDrugDok
          ElseIf wDaliEStorniran = "D" Then
            wVratiStorno = StornoDokr.Storniran
          ElseIf wDaliEStorno = "D" Then
            wVratiStorno = StornoDokr.StornoNaDrugDok
          Else
            wVratiStorno = StornoDokr.Ne_E_Vo_Storno_Vrska
          End If
        End If
      End With
    Catch ex As Exception
      lDobro = False
      MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
    End Try

    Return wVratiStorno
  End Function

End Class
