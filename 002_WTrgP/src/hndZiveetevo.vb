''' <summary>
''' Defines four fixed codes, S, KG, BG and SG, so the codes are one or two characters long. Each
''' code is paired with a resTek.GetStrRob text obtained in the constructor. NapolniLista passes all
''' four pairs to the combo box's Dodaj in array order, from index 0 to 3, without clearing the box
''' first.
''' </summary>
Public Class hndZiveetevo

    Private Structure Ziveetevo
        Dim KodZivee As String
        Dim OpisZivee As String
    End Structure

    Private acZiveetevo() As Ziveetevo
    Private bNacinKlasifikacija As String

    Sub New(ByVal wNacinKlasifikacija As String)
        bNacinKlasifikacija = wNacinKlasifikacija
        InicStatusi()
    End Sub

    Private Sub InicStatusi()
        ReDim acZiveetevo(3)
        Dodaj_1_Status(acZiveetevo(0), "S", resTek.GetStrRob("m-stan"))
        Dodaj_1_Status(acZiveetevo(1), "KG", resTek.GetStrRob("m-kukagradina"))
        Dodaj_1_Status(acZiveetevo(2), "BG", resTek.GetStrRob("m-kukabezgradina"))
        Dodaj_1_Status(acZiveetevo(3), "SG", resTek.GetStrRob("m-stangradina"))
    End Sub

    Private Sub Dodaj_1_Status(ByRef cZiveetevo As Ziveetevo, ByVal wKod As String, ByVal wOpis As String)
        cZiveetevo.KodZivee = wKod
        cZiveetevo.OpisZivee = wOpis
    End Sub

    Public Sub NapolniLista(ByVal lstLista As WTrgP.OpstSifComboBox)
        Dim i, j As Integer
        For i = 0 To UBound(acZiveetevo)
            j = i
            lstLista.Dodaj(acZiveetevo(j).KodZivee, acZiveetevo(j).OpisZivee)
        Next
    End Sub

End Class
