''' <summary>
''' Holds two fixed codes, S and I, each paired with a text from resTek.GetStrRob; the lookup runs
''' once, in the constructor. NapolniLista then passes both pairs, S first, to the combo box's
''' Dodaj, adding them after any items the box already contains.
''' </summary>
Public Class hndSopstvenik

    Private Structure Sopstvenik
        Dim KodSopstvenik As String
        Dim OpisSopstvenik As String
    End Structure

    Private acSopstvenik() As Sopstvenik
    Private bNacinKlasifikacija As String

    Sub New(ByVal wNacinKlasifikacija As String)
        bNacinKlasifikacija = wNacinKlasifikacija
        InicStatusi()
    End Sub

    Private Sub InicStatusi()
        ReDim acSopstvenik(1)
        Dodaj_1_Status(acSopstvenik(0), "S", resTek.GetStrRob("m-sopstv1"))
        Dodaj_1_Status(acSopstvenik(1), "I", resTek.GetStrRob("m-Iznajmitel"))
    End Sub

    Private Sub Dodaj_1_Status(ByRef cSopstvenik As Sopstvenik, ByVal wKod As String, ByVal wOpis As String)
        cSopstvenik.KodSopstvenik = wKod
        cSopstvenik.OpisSopstvenik = wOpis
    End Sub

    Public Sub NapolniLista(ByVal lstLista As WTrgP.OpstSifComboBox)
        Dim i, j As Integer
        For i = 0 To UBound(acSopstvenik)
            j = i
            lstLista.Dodaj(acSopstvenik(j).KodSopstvenik, acSopstvenik(j).OpisSopstvenik)
        Next
    End Sub

End Class
