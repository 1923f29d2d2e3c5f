' Reads the parameter rows defined for a name from sp_Daj_UDFStavki into a DodParamIzv array, then
' turns that array into SqlCommand parameters. DajUDFParam fills the array and the title;
' DodParamUDF then adds one parameter per entry to the caller's command. DodParamUDF skips a
' Nothing array, which is what DajUDFParam leaves after a failed or empty lookup.
Imports System.Data.SqlClient

Public Class UnvUDFFunk

  Public Shared Function DajUDFParam(ByRef KojXML As String, ByRef acUDF() As DodParamIzv, ByRef NaslovIzv As String) As Boolean
    KojXML = KojXML.Trim
    ' A blank name returns True before acUDF is reset, so the caller's array and NaslovIzv stay as
    ' they were.
    If KojXML = "" Then
      Return True
    End If
    Dim Kx As Integer

    '********************************************
    '*vo TuriPodatoci ubav vo def. na xml-ot
    '********************************************

    Dim cmd As New SqlCommand
    Dim dr As SqlDataReader
    Dim Rezult As Boolean = False
    KojXML = "udf_" & KojXML 'vo TuriPodatoci ne slage so _ zatoa negirava kako udf-

    ReDim acUDF(-1)
    Kx = -1

    Try

      With cmd
        .Connection = cn
        .CommandType = CommandType.StoredProcedure
        .CommandText = "sp_Daj_UDFStavki"
        .Parameters.Clear()
        ' Replace strips every udf_ occurrence, so the procedure gets the bare name while the
        ' stored entries keep the prefix.
        .Parameters.Add(New SqlParameter("@XML", Replace(KojXML, "udf_", "")))
      End With

      dr = cmd.ExecuteReader
      Dim Pp As Integer, Prekini As Boolean
      Prekini = False
      While dr.Read
        Kx = Kx + 1  'dolgina na s-saka

        ReDim Preserve acUDF(Kx)

        Pp = Kx  'procedura
        acUDF(Pp).XML = KojXML
        acUDF(Pp).Procedura = Konv.ObjVoStr(dr.Item("Procedura")).Trim
        acUDF(Pp).Param = Konv.ObjVoStr(dr.Item("Param")).Trim
        acUDF(Pp).VrednParam = Konv.ObjVoStr(dr.Item("VrednParam")).Trim
        acUDF(Pp).TipParam = Konv.ObjVoStr(dr.Item("TipParam")).Trim
        acUDF(Pp).Naslov = Konv.ObjVoStr(dr.Item("Naslov")).Trim

        ' This is overwritten on each row, so the title comes from the last row read.
        NaslovIzv = acUDF(Pp).Naslov

        Rezult = True
      End While
      dr.Close()
    Catch ex As Exception
      Try
        dr.Close()
      Catch
      End Try
      MsgBox(ex.Message)

    End Try

    ' Rows read before a later error are kept, and the result stays True.
    If Rezult = False Then
      acUDF = Nothing
    End If

    Return Rezult

  End Function

  Public Shared Sub DodParamUDF(ByVal cmd As SqlCommand, ByVal acUDF() As DodParamIzv)
    If Not acUDF Is Nothing Then
      Dim rr As Integer, Kx As Integer

      Dim BrIzv As Integer
      BrIzv = UBound(acUDF)
      For rr = 0 To BrIzv
        Kx = rr

        ' IN, DE and DA convert through Konv to integer, decimal and date, and other codes pass
        ' the text as it is. An empty value becomes DBNull, but IIf still evaluates the
        ' conversion.
        If acUDF(Kx).TipParam = "IN" Then
          cmd.Parameters.Add(New SqlParameter("@" & acUDF(Kx).Param, IIf(acUDF(Kx).VrednParam = "", _
                             System.DBNull.Value, Konv.ObjVoInt(acUDF(Kx).VrednParam))))
        ElseIf acUDF(Kx).TipParam = "DE" Then
          cmd.Parameters.Add(New SqlParameter("@" & acUDF(Kx).Param, IIf(acUDF(Kx).VrednParam = "", _
                             System.DBNull.Value, Konv.ObjVoDec(acUDF(Kx).VrednParam))))
        ElseIf acUDF(Kx).TipParam = "DA" Then
          cmd.Parameters.Add(New SqlParameter("@" & acUDF(Kx).Param, IIf(acUDF(Kx).VrednParam = "", _
                             System.DBNull.Value, Konv.ObjVoDate(acUDF(Kx).VrednParam))))
        Else
          cmd.Parameters.Add(New SqlParameter("@" & acUDF(Kx).Param, IIf(acUDF(Kx).VrednParam = "", _
                             System.DBNull.Value, acUDF(Kx).VrednParam)))
        End If
      Next
    End If
  End Sub

End Class
