Public Module AltIm
End Module
