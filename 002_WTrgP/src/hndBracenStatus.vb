''' <summary>
''' Builds a fixed list of three codes, B, N and 3. The constructor pairs each code with a text
''' fetched through resTek.GetStrRob, so the descriptions reflect the resources at that moment.
''' NapolniLista passes every pair to the combo box's Dodaj in array order. It never clears the box,
''' so calling it twice adds the entries twice.
''' </summary>
Public Class hndBracenStatus

    Private Structure BracenStatus
        Dim KodStatus As String
        Dim OpisStatus As String
    End Structure

    Private acBracenStatus() As BracenStatus
    Private bNacinKlasifikacija As String

    Sub New(ByVal wNacinKlasifikacija As String)
        bNacinKlasifikacija = wNacinKlasifikacija
        InicStatusi()
    End Sub

    Private Sub InicStatusi()
        ReDim acBracenStatus(2)
        Dodaj_1_Status(acBracenStatus(0), "B", resTek.GetStrRob("vo-brak"))
        Dodaj_1_Status(acBracenStatus(1), "N", resTek.GetStrRob("ne-vo-brak"))
        Dodaj_1_Status(acBracenStatus(2), "3", resTek.GetStrRob("p-drugo"))
    End Sub

    Private Sub Dodaj_1_Status(ByRef cBracenStatus As BracenStatus, ByVal wKod As String, ByVal wOpis As String)
        cBracenStatus.KodStatus = wKod
        cBracenStatus.OpisStatus = wOpis
    End Sub

    Public Sub NapolniLista(ByVal lstLista As WTrgP.OpstSifComboBox)
        Dim i, j As Integer
        For i = 0 To UBound(acBracenStatus)
            j = i
            lstLista.Dodaj(acBracenStatus(j).KodStatus, acBracenStatus(j).OpisStatus)
        Next
    End Sub

End Class
