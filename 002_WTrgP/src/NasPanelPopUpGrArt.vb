''' <summary>
''' Izbor na grupa artikli (sifrovnik GrArt) za filter na izvestaj. Aktiviraj ja otvora listata na
''' sifrovnikot; po izbor GrArt ja cuva sifrata i se krenuva VratiPodatoci.
''' </summary>
Public Class NasPanelPopUpGrArt

    Public Event VratiPodatoci(ByVal GrArt As String)

    Private bGrArt As String = ""

    Public Sub New(ByVal xKoor As Integer, ByVal yKoor As Integer, Optional ByVal VoForma As Form = Nothing, _
                   Optional ByVal VoPole As Control = Nothing, Optional ByVal MozePrazno As Boolean = True)
    End Sub

    Public Sub Aktiviraj()
        Dim wSifra As String = bGrArt
        Dim wIme As String = ""
        If TugaSifra.ListajSifri("GrArt", wSifra, wIme) Then
            bGrArt = wSifra.Trim
            RaiseEvent VratiPodatoci(bGrArt)
        End If
    End Sub

    Public ReadOnly Property GrArt() As String
        Get
            Return bGrArt
        End Get
    End Property

End Class
