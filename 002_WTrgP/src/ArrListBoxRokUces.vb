''' <summary>
''' List entry for a payment term in days and its percentage. The display text is built once: 30 and
''' 2.5 give "30 dena ----&gt; 2.5%", with the decimal separator following the current culture. The
''' setters do not change it.
''' </summary>
Public Class ArrListBoxRokUces
    Inherits ArrListBox

    Private bRok_Dosp As Integer
    Private bUces As Decimal

    Public Sub New(ByVal wKod As String, ByVal wRok_Dosp As Integer, ByVal wUces As Decimal)
        MyBase.New(wRok_Dosp.ToString & " dena ----> " & wUces.ToString & "%", wKod)
        bRok_Dosp = wRok_Dosp
        bUces = wUces
    End Sub

    Public Property Rok_Dosp As Integer
        Get
            Return bRok_Dosp
        End Get
        Set(ByVal value As Integer)
            bRok_Dosp = value
        End Set
    End Property
    Public Property Uces As Decimal
        Get
            Return bUces
        End Get
        Set(ByVal value As Decimal)
            bUces = value
        End Set
    End Property
End Class
