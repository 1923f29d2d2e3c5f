' Four shared lookups each run one stored procedure on the connection cn with a single string
' parameter and return its rows as a DataTable for pick lists. Every method builds a new command
' and adapter and lets the adapter's Fill load the table. Any exception is caught and its message
' shown in a message box. The caller therefore always gets a DataTable back, which is empty when
' the failure happens before rows arrive.
Option Strict On
Option Explicit On 
Imports System.Data
Imports System.Data.SqlClient


Public Class UnvStil



  ''' <summary>
  ''' Looks up styles by search text through sp_picklist_stiltxt, and the parameter's SQL type is
  ''' inferred from the String value.
  ''' </summary>
  Public Shared Function StilTXT_Prik(ByVal wPocText As String) As DataTable

    Dim dtPrik As New DataTable
    Dim cmd As New SqlClient.SqlCommand
    Dim da As New SqlClient.SqlDataAdapter
    Try
      With cmd
        .Connection = cn
        .CommandType = CommandType.StoredProcedure
        .CommandText = "sp_picklist_stiltxt"
        ' A Nothing search text leaves the parameter value null, which ADO.NET does not send, so
        ' the procedure's own handling of a missing @Prebaraj applies.
        .Parameters.Add(New SqlClient.SqlParameter("@Prebaraj", wPocText))
      End With

      da.SelectCommand = cmd
      ' Fill opens the connection itself when it is closed and restores its previous state
      ' afterwards.
      da.Fill(dtPrik)
    Catch ex As Exception
      ' The error is only shown, not rethrown, so execution reaches the Return below with whatever
      ' the table holds.
      MsgBox(ex.Message)
    End Try
    Return dtPrik

  End Function

  ''' <summary>
  ''' Same contract as StilTXT_Prik, but searches by style code through sp_picklist_stilsifra.
  ''' </summary>
  Public Shared Function StilSifri_Prik(ByVal wPocText As String) As DataTable

    Dim dtPrik As New DataTable
    Dim cmd As New SqlClient.SqlCommand
    Dim da As New SqlClient.SqlDataAdapter
    Try
      With cmd
        .Connection = cn
        .CommandType = CommandType.StoredProcedure
        .CommandText = "sp_picklist_stilsifra"
        .Parameters.Add(New SqlClient.SqlParameter("@Prebaraj", wPocText))
      End With

      da.SelectCommand = cmd
      da.Fill(dtPrik)
    Catch ex As Exception
      MsgBox(ex.Message)
    End Try
    Return dtPrik

  End Function

  ''' <summary>
  ''' Lists the articles of one style code; errors give an empty table, never an exception.
  ''' </summary>
  Public Shared Function ArtOdStil_Prik(ByVal wSifraStil As String) As DataTable

    Dim dtPrik As New DataTable
    Dim cmd As New SqlClient.SqlCommand
    Dim da As New SqlClient.SqlDataAdapter
    Try
      With cmd
        .Connection = cn
        .CommandType = CommandType.StoredProcedure
        .CommandText = "sp_picklist_artodstil"
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Stil", wSifraStil))
      End With

      da.SelectCommand = cmd
      da.Fill(dtPrik)
    Catch ex As Exception
      MsgBox(ex.Message)
    End Try
    Return dtPrik

  End Function

  Public Shared Function ArtOdStilArt_Prik(ByVal wSifraArt As String) As DataTable

    Dim dtPrik As New DataTable
    Dim cmd As New SqlClient.SqlCommand
    Dim da As New SqlClient.SqlDataAdapter
    Try
      With cmd
        .Connection = cn
        .CommandType = CommandType.StoredProcedure
        .CommandText = "sp_picklist_artodstilart"
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", wSifraArt))
      End With

      da.SelectCommand = cmd
      da.Fill(dtPrik)
    Catch ex As Exception
      MsgBox(ex.Message)
    End Try
    Return dtPrik

  End Function


End Class
