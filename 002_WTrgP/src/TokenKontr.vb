' Builds 21-character token strings. DajNov joins the 12-digit local timestamp from DatumKakoStr
' (two-digit year, month, day, hour, minute, second) with nine digits cut from a cryptographic
' random number. That number comes from GenRandom, which creates its shared generator on first
' use.
Imports System.Security.Cryptography
Imports System.IO.Path
Imports System.Text
 

Public Class TokenKontr

    Private Shared StaticRandom As RandomNumberGenerator
    Private StaticBrojac As Integer = 0


    Public Shared Function DajNov() As String
        ' The sign-masked value has at most 10 digits; padding to 10 and dropping the first keeps
        ' the last nine, so 42 becomes 0000000042 and then 000000042.
        Dim sSluc As String = GenRandom().ToString.PadLeft(10, "0").Substring(1, 9)
        Return (DatumKakoStr() & sSluc)

    End Function

    Private Shared Function GenRandom() As Integer
        If StaticRandom Is Nothing Then
            StaticRandom = RandomNumberGenerator.Create()

        End If
        Dim bBajti(3) As Byte
        StaticRandom.GetBytes(bBajti)
        Dim i As Integer = BitConverter.ToInt32(bBajti, 0) And &H7FFFFFFF
        Return i
    End Function


    Private Shared Function DatumKakoStr() As String

        Dim dNow As Date = Date.Now
        Dim dColl(5) As String
        dColl(0) = (dNow.Year - 2000).ToString.PadLeft(2, "0")
        dColl(1) = dNow.Month.ToString.PadLeft(2, "0")
        dColl(2) = dNow.Day.ToString.PadLeft(2, "0")

        dColl(3) = dNow.Hour.ToString.PadLeft(2, "0")
        dColl(4) = dNow.Minute.ToString.PadLeft(2, "0")
        dColl(5) = dNow.Second.ToString.PadLeft(2, "0")

        Return String.Concat(dColl)

    End Function
End Class
