''' <summary>
''' List entry whose display name is the number and the start date joined by a space. Changing
''' BrojDog later does not update that display name.
''' </summary>
Public Class ArrListBoxCenDog

    Inherits ArrListBox

    Private bBrojDog As String

    Private bcPocDatum As String
    Public Sub New(ByVal wKod As String, ByVal wBrojDog As String, ByVal wcPocDatum As String)
        MyBase.New(wBrojDog & " " & wcPocDatum, wKod)
        bBrojDog = wBrojDog
        bcPocDatum = wcPocDatum

    End Sub


    Public Property BrojDog As String
        Get
            Return bBrojDog
        End Get
        Set(ByVal value As String)
            bBrojDog = value
        End Set
    End Property

End Class
