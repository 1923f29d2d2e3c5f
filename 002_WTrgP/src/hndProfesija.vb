''' <summary>
''' Sets up seven fixed codes, S, P, Z, M, C, N and D; ReDim to 6 allocates exactly seven slots,
''' indexed 0 to 6. Each code is paired with a resTek.GetStrRob text fetched in the constructor.
''' NapolniLista adds all seven pairs to the combo box through Dodaj in that order. Adding a code
''' means enlarging the ReDim bound as well, or the new index is out of range.
''' </summary>
Public Class hndProfesija

    Private Structure Profesija
        Dim KodProfesija As String
        Dim OpisProfesija As String
    End Structure

    Private acProfesija() As Profesija
    Private bNacinKlasifikacija As String

    Sub New(ByVal wNacinKlasifikacija As String)
        bNacinKlasifikacija = wNacinKlasifikacija
        InicStatusi()
    End Sub

    Private Sub InicStatusi()
        ReDim acProfesija(6)
        Dodaj_1_Status(acProfesija(0), "S", resTek.GetStrRob("m-sluzbenik"))
        Dodaj_1_Status(acProfesija(1), "P", resTek.GetStrRob("m-soppri"))
        Dodaj_1_Status(acProfesija(2), "Z", resTek.GetStrRob("m-zanaet"))
        Dodaj_1_Status(acProfesija(3), "M", resTek.GetStrRob("m-sampriv"))
        Dodaj_1_Status(acProfesija(4), "C", resTek.GetStrRob("m-zemjodelec"))
        Dodaj_1_Status(acProfesija(5), "N", resTek.GetStrRob("m-penzioner"))
        Dodaj_1_Status(acProfesija(6), "D", resTek.GetStrRob("m-drugo"))
    End Sub

    Private Sub Dodaj_1_Status(ByRef cProfesija As Profesija, ByVal wKod As String, ByVal wOpis As String)
        cProfesija.KodProfesija = wKod
        cProfesija.OpisProfesija = wOpis
    End Sub

    Public Sub NapolniLista(ByVal lstLista As WTrgP.OpstSifComboBox)
        Dim i, j As Integer
        For i = 0 To UBound(acProfesija)
            j = i
            lstLista.Dodaj(acProfesija(j).KodProfesija, acProfesija(j).OpisProfesija)
        Next
    End Sub

End Class
