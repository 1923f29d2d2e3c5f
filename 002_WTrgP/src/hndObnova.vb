''' <summary>
''' Builds a fixed table of code and description pairs, "I" and "R", with descriptions from
''' resTek.GetStrRob. The constructor fills it, and NapolniLista copies it into a combo box in array
''' order.
''' </summary>
Public Class hndObnova

    Private Structure Obnova
        Dim KodObnova As String
        Dim OpisObnova As String
    End Structure

    Private acObnova() As Obnova
    Private bNacinKlasifikacija As String

    Sub New(ByVal wNacinKlasifikacija As String)
        bNacinKlasifikacija = wNacinKlasifikacija
        InicStatusi()
    End Sub

    Private Sub InicStatusi()
        ' Upper bound 1 gives two entries.
        ReDim acObnova(1)
        Dodaj_1_Status(acObnova(0), "I", resTek.GetStrRob("m-izd"))
        Dodaj_1_Status(acObnova(1), "R", resTek.GetStrRob("m-obn"))
    End Sub

    ''' <summary>
    ''' ByRef is required because Obnova is a structure: passed ByVal, the assignments would change
    ''' only a copy and leave the array element empty.
    ''' </summary>
    Private Sub Dodaj_1_Status(ByRef cObnova As Obnova, ByVal wKod As String, ByVal wOpis As String)
        cObnova.KodObnova = wKod
        cObnova.OpisObnova = wOpis
    End Sub

    Public Sub NapolniLista(ByVal lstLista As WTrgP.OpstSifComboBox)
        Dim i, j As Integer
        ' UBound tracks the array, so entries added in InicStatusi appear here unchanged.
        For i = 0 To UBound(acObnova)
            j = i
            lstLista.Dodaj(acObnova(j).KodObnova, acObnova(j).OpisObnova)
        Next
    End Sub

End Class
