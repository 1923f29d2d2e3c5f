Public Module DatVre
End Module
