''' <summary>
''' Holds a DatumTextBox next to the inherited text box behaviour. It is built with default settings
''' or from the given OgranicuvanjaDatum restrictions, and can be replaced through DatumBox.
''' </summary>
Public Class OpstTextDatum
    Inherits OpstTextBox

    Private bDatumBox As New DatumTextBox

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal OgraniciDatum As DatumTextBox.OgranicuvanjaDatum)
        MyBase.New()
        bDatumBox = New DatumTextBox(OgraniciDatum)
    End Sub

    Public Property DatumBox() As DatumTextBox
        Get
            Return bDatumBox
        End Get
        Set(ByVal Value As DatumTextBox)
            bDatumBox = Value
        End Set
    End Property

End Class
