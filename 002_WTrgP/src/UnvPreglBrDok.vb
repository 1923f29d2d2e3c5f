' Lets the user pick a document or an order in a frmMatic browse dialog, then fetches the number
' for that record ID through a stored procedure. ProveriBrojDok looks up an external document
' number. It either reports the first hit or lists the orders whose account and side match.
Option Strict On
Option Explicit On 

Imports System.Data.SqlClient
Imports WTrgP.SpecifiPrasanja

Public Class UnvPreglBrDok

Public Shared function PreglBrDok ( OrgEd as String , TipDok As String ) as String

' Stays empty when the user selects nothing or the lookup returns no row.
Dim NBrDok as String = ""
Dim sSql As New SqlCommand
With sSql
  .Connection = cn
  .CommandType = CommandType.StoredProcedure
  .CommandText = "sp_PreglDokKratok"
  .Parameters.Clear
  .Parameters.Add(new SqlParameter("@Sifra_OE", OrgEd))
  .Parameters.Add(new SqlParameter("@Sifra_Dok", TipDok))
End With
' frmMatic receives the prepared command, and the selected value is read from its Sifra after
' ShowDialog returns.
Dim TekForm As New frmMatic ( "DOKUMENTI", sSql )
TekForm.ShowDialog()
' When the dialog sets NarednaForma, that control becomes oForm's active control.
If (Not (TekForm.NarednaForma Is Nothing)) Then _
  oForm.ActiveControl = TekForm.NarednaForma
' Sifra is read before Close is called.
Dim VrNarSel As String = TekForm.Sifra
TekForm.Close
If (VrNarSel <> "") Then
  ' The selected value is treated as a numeric record ID.
  Dim VrSelNar As Integer = Konv.TxtVoInt(VrNarSel)
  Dim sSqlMas As New SqlCommand
  Dim cm As SqlDataReader
  Try
    With sSqlMas
      .Connection = cn
      .CommandType = CommandType.StoredProcedure
      .CommandText = "sp_PodigniDokumentiSkrSoID"
      .Parameters.Clear
      .Parameters.Add(new SqlParameter("@DokrID", VrSelNar))
      cm = .ExecuteReader
      ' Only the first row is used.
      If (cm.Read) Then
        Dim TipNar As String = Konv.ObjVoStr( cm.Item("Sifra_OE"))
        Dim Sif_Oe As String = Konv.ObjVoStr( cm.Item("Sifra_Dok"))
        NBrDok = Konv.ObjVoStr( cm.Item("Broj_Dok"))
      End If
      cm.Close
    End With
  Catch ex As Exception
    ' The inner Try ignores a failure while closing, so the original error message is still shown.
    Try
      cm.Close
    Catch exc As Exception
    End Try
    MessageBox.Show(ex.Message)
  End Try
  Return NBrDok
End If
Return NBrDok
End Function

Public Shared function PreglBrNar ( OrgEd as String , TipNar As String ) as String
Dim NBrNarackOl As String = ""
Dim sSql As New SqlCommand
With sSql
  .Connection = cn
  .CommandType = CommandType.StoredProcedure
  .CommandText = "sp_PreglNarKratokF12"
  .Parameters.Clear
  .Parameters.Add(new SqlParameter("@Sifra_OE", OrgEd))
  .Parameters.Add(new SqlParameter("@Sifra_nar", TipNar))
End With

Dim sfrm As New frmMatic ( "DOKUMENTI", sSql )
sfrm.ShowDialog()
If (Not (sfrm.NarednaForma Is Nothing)) Then _
  oForm.ActiveControl = sfrm.NarednaForma
Dim VrNarackaSel As String = sfrm.Sifra
sfrm.Close
If (VrNarackaSel <> "") Then
  Dim VrSelNarack As Integer = Konv.TxtVoInt(VrNarackaSel)
  Dim sSqlNara As New SqlCommand
  Dim cn As SqlDataReader
  Try
    With sSqlNara
      ' Inside this block a local reader named cn hides the other cn, so the connection is taken
      ' explicitly from modPrv.cn.
      .Connection = modPrv.cn
      .CommandType = CommandType.StoredProcedure
      .CommandText = "sp_PodigniNarackiSkrSoID"
      .Parameters.Clear
      .Parameters.Add(new SqlParameter("@NarID", VrSelNarack))
      cn = .ExecuteReader
      Dim BrNar As String
      If (cn.Read) Then
        Dim Sif_Oe As String = Konv.ObjVoStr( cn.Item("Sifra_OE"))
        Dim TipNarL As String = Konv.ObjVoStr( cn.Item("Sifra_Nar"))
        BrNar = Konv.ObjVoStr( cn.Item("Broj_Nar"))
      End If
      NBrNarackOl = BrNar
      cn.Close
    End With
  Catch ex As Exception
    Try
      cn.Close
    Catch exc As Exception
    End Try
    MessageBox.Show(ex.Message)
  End Try
End If
return nbrnarackol
End Function

''' <summary>
''' For MatFin "M", the first matching document is reported through Msg.Por and the routine stops.
''' Otherwise the rows for account Kto on side DP are collected into one message.
''' </summary>
public shared sub ProveriBrojDok ( MatFin as String , ExtBrojDok as String , Kto as String , DP as String , Sifra_Kup as String )
Dim sSql As New SqlCommand
Dim Cn As SqlDataReader
Dim Dolzi As Decimal
Dim DP1 As String
Dim kt As String
Dim VoOdnos As String
Try
  With sSql
    .Connection = modPrv.cn
    .CommandType = CommandType.StoredProcedure
    .CommandText = "sp_BarajDok"
    .Parameters.Clear
    .Parameters.Add(new SqlParameter("@Mat_Fin", MatFin))
    .Parameters.Add(new SqlParameter("@ExtBr", ExtBrojDok))
    .Parameters.Add(new SqlParameter("@DelExtBr", dbnull.Value))
    .Parameters.Add(new SqlParameter("@Broj_Dok", dbnull.Value))
    .Parameters.Add(new SqlParameter("@Iznos_Od", dbnull.Value))
    .Parameters.Add(new SqlParameter("@Iznos_Do", dbnull.Value))
    .Parameters.Add(new SqlParameter("@Ispratnica", dbnull.Value))
    ' The customer parameter is left out entirely when Sifra_Kup is empty.
    If (Sifra_Kup <> "") Then
      .Parameters.Add(new SqlParameter("@Sifra_Kup", Sifra_Kup))
    End If
    Cn = .ExecuteReader
  End With
  VoOdnos = ""
  While (Cn.Read)
    If ( MatFin = "M" ) Then
      Msg.Por ( "VnExtBrDok" , UnvFormat.OeDokBroj ( CType ( Cn.Item("Sifra_oe") , String ) , CType ( Cn.Item("Sifra_Dok") , String ) , CType ( Cn.Item("Broj_Dok") , String ) ) )
      ' The reader is closed here because Exit Sub skips the close after the loop.
      Cn.Close
      Exit Sub
    End If
    kt = Konv.ObjVoStr ( Cn.Item("Kto") )
    Dolzi = Konv.ObjVoDec( Cn.Item("Dolzi") )
    ' A non-zero Dolzi marks the row as side "D", so a row with Dolzi 0 counts only when DP is
    ' "P".
    If (Dolzi <> 0) Then
      DP1 = "D"
    Else
      DP1 = "P"
    End If
    ' Only the row's account is trimmed before it is compared with Kto.
    If (kt.Trim = Kto) Then
      If (DP1 = DP) Then
        ' The first match starts with a header line, and each later match adds a line in the form
        ' "n.<Nalog> kom. <ImeKup>".
        If (VoOdnos <> "") Then
          VoOdnos = VoOdnos & vbCrLf & "n." & Konv.ObjVoStr( Cn.Item("Nalog") ) & " kom. " & Konv.ObjVoStr( Cn.Item("ImeKup") )
        Else
          VoOdnos = "Vakov broj dok. ima vo nalozi:" & vbCrLf & "n." & Konv.ObjVoStr( Cn.Item("Nalog") ) & " kom. " & Konv.ObjVoStr( Cn.Item("ImeKup") )
        End If
      End If
    End If
  End While
  Cn.Close
  If (VoOdnos <> "") Then
    MessageBox.Show( VoOdnos )
  End If
catch ex as exception
  ' Closing is wrapped in its own Try so that a failure to close does not hide the original
  ' message.
  Try
    Cn.Close
  Catch
  End Try
  Msgbox ( ex.Message )
  Exit Sub
End Try
end sub

End Class
