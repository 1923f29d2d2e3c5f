''' <summary>
''' A toolbar button that carries an option code, set by the constructor and read or replaced
''' through KodOpcija.
''' </summary>
Public Class MeniToolOpcija
    Inherits ToolBarButton

    Private bKodOpcija As String

    Public Sub New(ByVal kodopcija As String)
        bKodOpcija = kodopcija
    End Sub

    Public Property KodOpcija() As String
        Get
            Return bKodOpcija
        End Get
        Set(ByVal value As String)
            bKodOpcija = value
        End Set
    End Property
End Class
