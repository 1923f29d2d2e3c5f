''' <summary>
''' Holds two fixed entries, Z followed by M, each described by a resTek.GetStrRob text looked up
''' when the constructor runs. NapolniLista adds both pairs to the combo box through Dodaj, always Z
''' first, and does not clear earlier items.
''' </summary>
Public Class hndPol

    Private Structure Pol
        Dim KodPol As String
        Dim OpisPol As String
    End Structure

    Private acPol() As Pol
    Private bNacinKlasifikacija As String

    Sub New(ByVal wNacinKlasifikacija As String)
        bNacinKlasifikacija = wNacinKlasifikacija
        InicStatusi()
    End Sub

    Private Sub InicStatusi()
        ReDim acPol(1)
        Dodaj_1_Status(acPol(0), "Z", resTek.GetStrRob("pol-zenski"))
        Dodaj_1_Status(acPol(1), "M", resTek.GetStrRob("pol-maski"))
    End Sub

    Private Sub Dodaj_1_Status(ByRef cPol As Pol, ByVal wKod As String, ByVal wOpis As String)
        cPol.KodPol = wKod
        cPol.OpisPol = wOpis
    End Sub

    Public Sub NapolniLista(ByVal lstLista As WTrgP.OpstSifComboBox)
        Dim i, j As Integer
        For i = 0 To UBound(acPol)
            j = i
            lstLista.Dodaj(acPol(j).KodPol, acPol(j).OpisPol)
        Next
    End Sub

End Class
