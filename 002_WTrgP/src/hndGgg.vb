''' <summary>
''' Fills three fixed slots with codes M, Z and C, each paired with a resTek.GetStrRob text when the
''' object is constructed. NapolniLista hands each code and its text to the combo box's Dodaj in
''' that order, adding to whatever the box already holds.
''' </summary>
Public Class hndGgg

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
        ReDim acPol(2)
        Dodaj_1_Status(acPol(0), "M", resTek.GetStrRob("m-gdin"))
        Dodaj_1_Status(acPol(1), "Z", resTek.GetStrRob("m-gga"))
        Dodaj_1_Status(acPol(2), "C", resTek.GetStrRob("m-gca"))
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
