Public Structure Greski
    Public Poraka As String
End Structure
