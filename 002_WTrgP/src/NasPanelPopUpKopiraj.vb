''' <summary>
''' Izbor na finansiska tabela (sifrovnik FiTabela) od koja se kopira izvestajot. Aktiviraj ja
''' otvora listata; po izbor se krenuva VratiPodatoci so izbranata sifra.
''' </summary>
Public Class NasPanelPopUpKopiraj

    Public Event VratiPodatoci(ByVal Sifra As String)

    Public Sub New(ByVal xKoor As Integer, ByVal yKoor As Integer, Optional ByVal VoForma As Form = Nothing, _
                   Optional ByVal VoPole As Control = Nothing, Optional ByVal MozePrazno As Boolean = True, _
                   Optional ByVal KojIzvestaj As String = "M")
    End Sub

    Public Sub Aktiviraj()
        Dim wSifra As String = ""
        Dim wIme As String = ""
        If TugaSifra.ListajSifri("FiTabela", wSifra, wIme) Then
            RaiseEvent VratiPodatoci(wSifra.Trim)
        End If
    End Sub

End Class
