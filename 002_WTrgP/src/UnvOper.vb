' Fills an OpstSifComboBox with operator codes that a stored procedure returns for a date range,
' using the shared connection modPrv.cn. Each routine clears the list, puts a blank entry at index
' 0 and adds one lowercased code per row at indices 1, 2, 3 and so on. It then reads the
' procedure's return value, and any non-zero result puts the list back to the lone blank entry.
' Errors are shown in a message box, and the reader is closed so the shared connection can be used
' again.
Option Strict On
Option Explicit On 

Imports System.Data.SqlClient

Public Class UnvOper

Public Shared Sub OperDokZemi ( ByVal lstOper as OpstSifComboBox, PocDatum As Date , KrDatum As Date , VlIzl As String )

  Dim WOper As String
  Dim I As Integer = 0
  lstOper.BrisiCelaLista()
  ' Index 0 always holds a blank entry, so the user can choose no operator; it is also all that is
  ' left when the procedure reports an error.
  lstOper.Dodaj(I,"")
  Dim cn As SqlDataReader
  Dim sSqlAna As New SqlCommand
  Dim Postoi as Boolean
  Try
    With sSqlAna
      .CommandType = CommandType.StoredProcedure
      .CommandText = "SP_Anal_MatDok_Oper_Dok"
      .Connection = modPrv.cn
      .Parameters.Clear
      .Parameters.Add(new SqlParameter("@Datum_Dok_Od", PocDatum))
      .Parameters.Add(new SqlParameter("@Datum_Dok_Do", KrDatum))
      ' An empty VlIzl is sent as database NULL, and any other text is passed unchanged.
      .Parameters.Add(new SqlParameter("@VlIzl", Iif (VlIzl = "", dbnull.value, VlIzl)))
      .Parameters.Add(new SqlParameter("@Greska", SqlDbType.Int))
      ' The ReturnValue direction captures the procedure's RETURN status, which the check after
      ' the loop reads.
      .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
      ' CommandBehavior.Default leaves modPrv.cn open when the reader closes, so later commands
      ' can reuse it.
      cn = .ExecuteReader(CommandBehavior.Default)
      While (cn.Read)
        WOper = Konv.ObjVoStr(cn.Item("Sifra_Oper"))
        I=I+1
        lstOper.Dodaj(I, WOper.ToLower)
      End While
      cn.Close
      ' The return value is set only after the reader is closed; the list keeps its rows only when it is 0.
      If (CType(.Parameters("@Greska").Value, Integer) = 0) Then
        Postoi = True
      Else
        Postoi = False
        ' A non-zero status throws away rows that were already added, leaving only the blank
        ' entry.
        lstOper.BrisiCelaLista()
        lstOper.Dodaj(0,"")
      End If
    End With
  Catch ex As Exception
    Postoi = False
    ' Shows the innermost exception's full text, followed by the outer exception's message.
    MessageBox.Show(ex.GetBaseException.ToString + " " + ex.Message)
    ' A failure during reading can leave the reader open, and it has to be closed to free the
    ' shared connection.
    If (Not cn Is Nothing) Then
      If (Not cn.IsClosed) Then cn.Close
    End If
  End Try

End Sub

''' <summary>
''' Works like OperDokZemi, but calls SP_Anal_MatDok_Oper_Plat and takes each code from the
''' Plat_Oper column.
''' </summary>
Public Shared Sub OperPlatZemi(ByVal lstOper as OpstSifComboBox, PocDatum As Date , KrDatum As Date , VlIzl As String )

  Dim WOper As String
  Dim I As Integer = 0
  lstOper.BrisiCelaLista()
  lstOper.Dodaj(I,"")
  Dim cn As SqlDataReader
  Dim sSqlAna As New SqlCommand
  Dim Postoi as Boolean
  Try
    With sSqlAna
      .CommandType = CommandType.StoredProcedure
      .CommandText = "SP_Anal_MatDok_Oper_Plat"
      .Connection = modPrv.cn
      .Parameters.Clear
      .Parameters.Add(new SqlParameter("@Datum_Dok_Od", PocDatum))
      .Parameters.Add(new SqlParameter("@Datum_Dok_Do", KrDatum))
      .Parameters.Add(new SqlParameter("@VlIzl", Iif (VlIzl = "", dbnull.value, VlIzl)))
      .Parameters.Add(new SqlParameter("@Greska", SqlDbType.Int))
      .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
      cn = .ExecuteReader(CommandBehavior.Default)
      While (cn.Read)
        WOper = Konv.ObjVoStr(cn.Item("Plat_Oper"))
        I = I + 1
        lstOper.Dodaj(I, WOper.ToLower)
      End While
      cn.Close
      ' The return value is set only after the reader is closed.
      If (CType(.Parameters("@Greska").Value, Integer) = 0) Then
        Postoi = True
      Else
        Postoi = False
        lstOper.BrisiCelaLista()
        lstOper.Dodaj(0,"")
      End If
    End With
  Catch ex As Exception
    Postoi = False
    MessageBox.Show(ex.GetBaseException.ToString + " " + ex.Message)
    If (Not cn Is Nothing) Then
      If (Not cn.IsClosed) Then cn.Close
    End If
  End Try

End Sub

''' <summary>
''' Works like OperDokZemi, but the procedure gets only the two dates and no VlIzl parameter.
''' </summary>
Public Shared Sub OperRazlCeniZemi ( ByVal lstOper as OpstSifComboBox, PocDatum As Date , KrDatum As Date )

  Dim WOper As String
  Dim I As Integer = 0
  lstOper.BrisiCelaLista()
  lstOper.Dodaj(I,"")
  Dim cn As SqlDataReader
  Dim sSqlAna As New SqlCommand
  Dim Postoi as Boolean
  Try
    With sSqlAna
      .CommandType = CommandType.StoredProcedure
      .CommandText = "sp_Anal_RazlCeni_Oper"
      .Connection = modPrv.cn
      .Parameters.Clear
      .Parameters.Add(new SqlParameter("@Datum_Dok_Od", PocDatum))
      .Parameters.Add(new SqlParameter("@Datum_Dok_Do", KrDatum))
      .Parameters.Add(new SqlParameter("@Greska", SqlDbType.Int))
      .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
      cn = .ExecuteReader(CommandBehavior.Default)
      While (cn.Read)
        WOper = Konv.ObjVoStr(cn.Item("Sifra_Oper"))
        I = I + 1
        lstOper.Dodaj(I, WOper.ToLower)
      End While
      cn.Close
      ' The return value is set only after the reader is closed.
      If (CType(.Parameters("@Greska").Value, Integer) = 0) Then
        Postoi = True
      Else
        Postoi = False
        lstOper.BrisiCelaLista()
        lstOper.Dodaj(0,"")
      End If
    End With
  Catch ex As Exception
    Postoi = False
    MessageBox.Show(ex.GetBaseException.ToString + " " + ex.Message)
    If (Not cn Is Nothing) Then
      If (Not cn.IsClosed) Then cn.Close
    End If
  End Try

End Sub

End Class
