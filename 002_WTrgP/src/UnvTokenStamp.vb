' Turns the current local time, formatted ddMMyyHHmmssfff, into an Int64 token, returning 0 on
' exceptions or Konv.DefDatum.
Option Explicit On

Public Class UnvTokenStamp
    Public Shared Function DajTokenStamp() As Int64
        Try
            Dim wdat As DateTime = DateTime.Now
            If wdat <> Konv.DefDatum Then
                Return Konv.TxtVoLong(wdat.ToString("ddMMyyHHmmssfff"))
            End If
        Catch ex As Exception
        End Try
        Return 0
    End Function
End Class
