''' <summary>
''' Holds a structure of four Boolean flags, all False by default.
''' </summary>
Public Class VkluciIzvOpc

    Structure VkluciIzvStru

        Dim SifraGrupa As Boolean
        Dim ImeGrupa As Boolean
        Dim ImePodgrupa As Boolean
        Dim ImePodel1 As Boolean

    End Structure
End Class
