''' <summary>
''' Brzo prebaruvanje na komintent. So PrikaziSaldo se pokazuva saldoto na izbraniot komintent.
''' </summary>
Public Class NasPanelPopUpKomint
    Inherits NasPanelPopUpBrzPrebar

    ''' <summary>
    ''' Set once in the constructor from PrikaziSaldo; it decides whether PoIzbor goes on to the
    ''' balance lookup.
    ''' </summary>
    Private bPrikaziSaldo As Boolean

    Public Sub New(ByVal VoForma As Form, ByVal xKoor As Integer, ByVal yKoor As Integer, ByVal Pole As Control, ByVal OpisPole As Control, ByVal PrikaziSaldo As Boolean)
        MyBase.New(VoForma, Pole, OpisPole)
        bPrikaziSaldo = PrikaziSaldo
    End Sub

    ''' <summary>
    ''' The base Aktiviraj opens the "Komint" code list, starting from the text already in the
    ''' field.
    ''' </summary>
    Protected Overrides Function KojSifrovnik() As String
        Return "Komint"
    End Function

    Protected Overrides Sub PoIzbor(ByVal Sifra As String, ByVal Ime As String)
        ' Goes on only when saldo display was asked for and the chosen code, already trimmed by
        ' Aktiviraj, is not empty.
        If Not bPrikaziSaldo OrElse Sifra = "" Then Return
        Dim wSaldo, wSaldoDosp As Decimal
        UnvFin.SaldoKup(Sifra, True, wSaldo, wSaldoDosp)
    End Sub

End Class
