''' <summary>
''' Izbor na grupa komintenti/objekti (sifrovnik GrKup) za filter na izvestaj. Aktiviraj ja otvora
''' listata na sifrovnikot; po izbor GrKup ja cuva sifrata i se krenuva VratiPodatoci.
''' </summary>
Public Class NasPanelPopUpGrKomObj

    Public Event VratiPodatoci(ByVal GrKup As String)

    Private bGrKup As String = ""

    Public Sub New(ByVal xKoor As Integer, ByVal yKoor As Integer, Optional ByVal VoForma As Form = Nothing, _
                   Optional ByVal VoPole As Control = Nothing, Optional ByVal MozePrazno As Boolean = True, _
                   Optional ByVal KojIzvestaj As String = "M")
    End Sub

    Public Sub Aktiviraj()
        Dim wSifra As String = bGrKup
        Dim wIme As String = ""
        If TugaSifra.ListajSifri("GrKup", wSifra, wIme) Then
            bGrKup = wSifra.Trim
            RaiseEvent VratiPodatoci(bGrKup)
        End If
    End Sub

    Public ReadOnly Property GrKup() As String
        Get
            Return bGrKup
        End Get
    End Property

End Class
