''' <summary>
''' Returns False when the upper-cased text contains DELETE, DROP, UPDATE, INSERT or TRUNCATE
''' anywhere, even inside a longer word such as UPDATED; otherwise returns True. A Nothing argument
''' throws on ToUpper.
''' </summary>
Public Class gSqlKom


    Public Shared Function DozvolenTextLista(ByVal wListaStr As String) As Boolean
        Dim cWListaStr As String = wListaStr.ToUpper

        If cWListaStr.IndexOf("DELETE") >= 0 Then Return False

        If cWListaStr.IndexOf("DROP") >= 0 Then Return False

        If cWListaStr.IndexOf("UPDATE") >= 0 Then Return False

        If cWListaStr.IndexOf("INSERT") >= 0 Then Return False

        If cWListaStr.IndexOf("TRUNCATE") >= 0 Then Return False

        Return True
    End Function

End Class
