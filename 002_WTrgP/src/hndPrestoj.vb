''' <summary>
''' Prepares two fixed codes, S and V, each paired with a resTek.GetStrRob text when the object is
''' constructed. NapolniLista walks the array from index 0 to UBound and passes every code with its
''' text to the combo box's Dodaj, appending to the box's current contents.
''' </summary>
Public Class hndPrestoj

    Private Structure Prestoj
        Dim KogPrestoj As String
        Dim OpisPrestoj As String
    End Structure

    Private acPrestoj() As Prestoj
    Private bNacinKlasifikacija As String

    Sub New(ByVal wNacinKlasifikacija As String)
        bNacinKlasifikacija = wNacinKlasifikacija
        InicStatusi()
    End Sub

    Private Sub InicStatusi()
        ReDim acPrestoj(1)
        Dodaj_1_Status(acPrestoj(0), "S", resTek.GetStrRob("m-stalen"))
        Dodaj_1_Status(acPrestoj(1), "V", resTek.GetStrRob("m-vremen"))
    End Sub

    Private Sub Dodaj_1_Status(ByRef cPrestoj As Prestoj, ByVal wKod As String, ByVal wOpis As String)
        cPrestoj.KogPrestoj = wKod
        cPrestoj.OpisPrestoj = wOpis
    End Sub

    Public Sub NapolniLista(ByVal lstLista As WTrgP.OpstSifComboBox)
        Dim i, j As Integer
        For i = 0 To UBound(acPrestoj)
            j = i
            lstLista.Dodaj(acPrestoj(j).KogPrestoj, acPrestoj(j).OpisPrestoj)
        Next
    End Sub

End Class
