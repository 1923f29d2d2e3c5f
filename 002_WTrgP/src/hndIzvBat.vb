''' <summary>
''' Keeps a growable code list that starts empty, because ReDim to -1 gives zero elements. Each
''' Dodaj_1_Izv call extends it by one, storing the code and the resTek.GetStrRob text with wSufix
''' appended. NapolniLista adds the entries in insertion order; on an empty list UBound is -1 and
''' nothing is added.
''' </summary>
Public Class hndIzvBat

    Private Structure IzvBatStru
        Dim KodIzv As String
        Dim OpisIzv As String
    End Structure

    Private acIzv() As IzvBatStru

    Sub New()
        InicStatusi()
    End Sub

    Private Sub InicStatusi()
        ReDim acIzv(-1)
    End Sub

    Public Sub Dodaj_1_Izv(ByVal wKod As String, ByVal wKodOpis As String, ByVal wSufix As String)
        Dim j As Integer
        j = acIzv.Length + 1
        ReDim Preserve acIzv(j - 1)
        With acIzv(j - 1)
            .KodIzv = wKod
            .OpisIzv = resTek.GetStrRob(wKodOpis) & wSufix
        End With
    End Sub

    Public Sub NapolniLista(ByVal lstLista As WTrgP.OpstSifComboBox)
        Dim i, j As Integer
        For i = 0 To UBound(acIzv)
            j = i
            lstLista.Dodaj(acIzv(j).KodIzv, acIzv(j).OpisIzv)
        Next
    End Sub

End Class
