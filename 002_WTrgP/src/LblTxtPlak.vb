' A Label that stores a BazaNacPlak value in NacPlakBaza and adds no other behaviour.
Option Strict Off
Option Explicit On 

Public Class LblTxtPlak
    Inherits Label
    Private bNacPlakBaza As BazaNacPlak

    Public Property NacPlakBaza() As BazaNacPlak
        Get
            Return bNacPlakBaza
        End Get
        Set(ByVal Value As BazaNacPlak)
            bNacPlakBaza = Value
        End Set
    End Property

End Class
