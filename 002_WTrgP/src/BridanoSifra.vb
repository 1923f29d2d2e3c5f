''' <summary>
''' Pole za sifra od sifrovnik (TugaSifra) pod imeto sto go koristat formite na Bridano
''' (i kako UI.BridanoSifra).
''' </summary>
Public Class BridanoSifra
    Inherits TugaSifra

    ''' <summary>
    ''' Each constructor passes its arguments unchanged to the TugaSifra constructor with the same
    ''' parameter list. BridanoSifra adds no behaviour of its own.
    ''' </summary>
    Public Sub New(ByVal KojSifr As String, ByVal opstoIme As System.Windows.Forms.Control, ByVal errProv As System.Windows.Forms.ErrorProvider, ByVal MozePrazna As Boolean)
        MyBase.New(KojSifr, opstoIme, errProv, MozePrazna)
    End Sub

    Public Sub New(ByVal KojSifr As String, ByVal Dolz As Integer, ByVal opstoIme As System.Windows.Forms.Control, ByVal errProv As System.Windows.Forms.ErrorProvider)
        MyBase.New(KojSifr, Dolz, opstoIme, errProv)
    End Sub

    Public Sub New(ByVal KojSifr As String, ByVal Dolz As Integer, ByVal opstoIme As System.Windows.Forms.Control, ByVal errProv As System.Windows.Forms.ErrorProvider, ByVal MozePrazna As Boolean)
        MyBase.New(KojSifr, Dolz, opstoIme, errProv, MozePrazna)
    End Sub

    ''' <summary>
    ''' Here DaliAlfaSifra comes before errProv, in the order the base constructor expects.
    ''' </summary>
    Public Sub New(ByVal KojSifr As String, ByVal Dolz As Integer, ByVal opstoIme As System.Windows.Forms.Control, ByVal DaliAlfaSifra As Boolean, ByVal errProv As System.Windows.Forms.ErrorProvider)
        MyBase.New(KojSifr, Dolz, opstoIme, DaliAlfaSifra, errProv)
    End Sub

End Class
