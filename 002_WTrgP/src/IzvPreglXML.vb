' These shared helpers track group breaks while rows are walked: an array of the last seen group
' values is cleared, filled from a row, compared with a row, or written back into a row. Every
' loop runs from 0 to nGrupi inclusive, so acGrupi and acBeseGroup need at least nGrupi + 1
' elements. StaviPocSost looks up a value by name in a flat name/value array.
Imports WTrgP
Imports System.Xml.XPath
Namespace Global.WTrgP
Public Class IzvPreglXML
    Public Shared Sub InicGrupa(ByVal nGrupi As Integer, ByVal acBeseGroup() As String)
        Dim i As Integer
        For i = 0 To nGrupi
            acBeseGroup(i) = ""
        Next i
    End Sub
    Public Shared Sub PamtiNovaGrupa(ByVal nGrupi As Integer, ByVal acBeseGroup() As String, ByVal acGrupi() As String, ByVal TekRedica As DataRow)
        Dim i As Integer
        For i = 0 To nGrupi
            acBeseGroup(i) = TekRedica(acGrupi(i)).ToString.Trim
        Next i
    End Sub
    Public Shared Sub PrikaziGrupa(ByVal nGrupi As Integer, ByVal acBeseGroup() As String, ByVal acGrupi() As String, ByVal TekRedica As DataRow)
        Dim i As Integer
        For i = 0 To nGrupi
            TekRedica(acGrupi(i)) = acBeseGroup(i)
        Next i
    End Sub
    Public Shared Function IstaEGrupata(ByVal nGrupi As Integer, ByVal acBeseGroup() As String, ByVal acGrupi() As String, ByVal TekRedica As DataRow) As Boolean
        Dim i As Integer
        Dim sPomTek As String
        For i = 0 To nGrupi
            ' The row value is trimmed, just as PamtiNovaGrupa trimmed it when storing, so
            ' trailing spaces never count as a new group.
            sPomTek = TekRedica(acGrupi(i)).ToString.Trim
            If sPomTek <> acBeseGroup(i) Then
                Return False
            End If
        Next i
        Return True
    End Function
    Public Shared Sub StaviPocSost(ByVal wImePole As String, ByVal acSpremniVrednosti() As Object, ByVal NovRed As DataRow, ByVal wVoImeStavi As String)
        Dim i As Integer
        Dim nMax As Integer = 0
        nMax = UBound(acSpremniVrednosti)
        Dim sPom As String = wImePole.ToLower
        ' Even slots hold names and odd slots hold values. Stopping at nMax - 1 keeps i + 1 in
        ' range: with 4 elements UBound is 3, so i takes 0 and 2. The name match ignores case and
        ' the first match wins, while no match leaves the column unchanged.
        For i = 0 To nMax - 1 Step 2
            If acSpremniVrednosti(i).ToString.ToLower = sPom Then
                NovRed.Item(wVoImeStavi) = Konv.ObjVoDec(acSpremniVrednosti(i + 1))
                Exit For
            End If
        Next
    End Sub
End Class
End Namespace
