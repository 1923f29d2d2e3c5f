' Reports whether a string holds only codes 32 to 127. Each non-ASCII character encodes to UTF-8
' bytes above 127, and tab or newline fall below 32.
Imports System.Text


Public Class UnvUnicode

  Public Shared Function CistAsciiE(ByVal wStr As String) As Boolean

    Try
      Dim Kol As Integer = 0, xi As Integer
      Dim byJazici As New UTF8Encoding()
      'Convert text to UTF8 byte-array
      Dim bytesUTF8 As Byte() = byJazici.GetBytes(wStr)
      Kol = bytesUTF8.Length
      For xi = 0 To Kol - 1
        Dim b As Byte = bytesUTF8(xi)
        If b < 32 OrElse b > 127 Then
          Return False
        End If
      Next
    Catch ex As Exception
      MsgBox(ex.Message)
    End Try
    Return True
  End Function
End Class
