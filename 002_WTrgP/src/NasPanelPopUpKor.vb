''' <summary>
''' Brzo prebaruvanje na korisnik na karticka (sifrovnik KartKor).
''' </summary>
Public Class NasPanelPopUpKor
    Inherits NasPanelPopUpBrzPrebar

    Public Sub New(ByVal VoForma As Form, ByVal xKoor As Integer, ByVal yKoor As Integer, ByVal Pole As Control, ByVal OpisPole As Control, ByVal PrikaziSaldo As Boolean)
        MyBase.New(VoForma, Pole, OpisPole)
    End Sub

    Protected Overrides Function KojSifrovnik() As String
        Return "KartKor"
    End Function

End Class
