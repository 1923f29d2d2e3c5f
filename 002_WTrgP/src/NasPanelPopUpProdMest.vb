''' <summary>
''' Brzo prebaruvanje na prodazno mesto. So PrikaziSaldo se pokazuva saldoto na komintentot na
''' izbranoto prodazno mesto.
''' </summary>
Public Class NasPanelPopUpProdMest
    Inherits NasPanelPopUpBrzPrebar

    ''' <summary>
    ''' Set once from PrikaziSaldo; it decides whether PoIzbor looks up a balance.
    ''' </summary>
    Private bPrikaziSaldo As Boolean

    Public Sub New(ByVal VoForma As Form, ByVal xKoor As Integer, ByVal yKoor As Integer, ByVal Pole As Control, ByVal OpisPole As Control, ByVal PrikaziSaldo As Boolean)
        MyBase.New(VoForma, Pole, OpisPole)
        bPrikaziSaldo = PrikaziSaldo
    End Sub

    Protected Overrides Function KojSifrovnik() As String
        Return "ProdMest"
    End Function

    Protected Overrides Sub PoIzbor(ByVal Sifra As String, ByVal Ime As String)
        ' Goes on only when saldo display was asked for and the trimmed chosen code is not empty.
        If Not bPrikaziSaldo OrElse Sifra = "" Then Return
        Dim ProdMest As New BazaProdMest
        Dim NasaGreska As Greski
        ' The sales point is loaded as an existing record. The balance belongs to its customer, so
        ' it is asked for only when loading succeeds and Sifra_Kup is filled.
        If ProdMest.Podigni(Sifra, PodigniOpcii.Postoecki, NasaGreska) AndAlso ProdMest.Sifra_Kup <> "" Then
            Dim wSaldo, wSaldoDosp As Decimal
            UnvFin.SaldoKup(ProdMest.Sifra_Kup, True, wSaldo, wSaldoDosp)
        End If
    End Sub

End Class
