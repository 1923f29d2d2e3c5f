' Text box that holds one extra string, set by the constructor and exposed read-write as
' TipOpcija.
Option Strict On
Option Explicit On

Public Class MeniOpcija
    Inherits System.Windows.Forms.TextBox

    Private bVoPodMeni As String


    Sub New(ByVal VoPodMeni As String)
        MyBase.New()
        bVoPodMeni = VoPodMeni
    End Sub

    Property TipOpcija() As String
        Get
            Return bVoPodMeni
        End Get
        Set(ByVal Value As String)
            bVoPodMeni = Value
        End Set
    End Property

End Class
