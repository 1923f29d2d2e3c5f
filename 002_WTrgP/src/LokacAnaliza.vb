' Recognizes location barcodes and extracts the location: a code is a location only when it starts
' with "LK" and contains an underscore, and the location is the text after the first underscore.
Imports WTrgp.modPrv
Public Class LokacAnaliza

    Public Shared Function LokacijaE(ByVal wSifOe As String, ByVal wBarKod As String, ByRef wPostoiVoBaza As Boolean) As Boolean
        If wBarKod.StartsWith("LK") AndAlso wBarKod.IndexOf("_"c) >= 0 Then
            Dim sifAgent As String
            sifAgent = CistaLokac(wBarKod)
            Return True
        Else
            ' Only a non-matching code clears the ByRef flag; on a match it keeps whatever value
            ' the caller passed in.
            wPostoiVoBaza = False
            Return False
        End If
    End Function

    Public Shared Function CistaLokac(ByVal wBarKod As String) As String
        Dim indexPoc As Integer = wBarKod.IndexOf("_"c)
        If indexPoc < 0 Then Return ""
        ' Everything after the first underscore is returned, so "LK12_A3" gives "A3".
        Return (wBarKod.Substring(indexPoc + 1))
    End Function

    Public Shared Function CistaLokacFlex(ByVal wBarKod As String) As String
        Return wBarKod
    End Function
End Class
