''' <summary>
''' Holds one list-box entry: a display name (Ime), a code (Kod) and a checked flag. Name and code
''' are fixed at construction and only Cekiran can change. The two-argument constructor leaves
''' Cekiran False.
''' </summary>
Public Class ArrListBox

    Private sIme As String
    Private sKod As String
    Private sCekiran As Boolean


    Public Sub New(ByVal Ime As String, ByVal Kod As String)
        Me.sIme = Ime
        Me.sKod = Kod
    End Sub
    Public Sub New(ByVal Ime As String, ByVal Kod As String, ByVal Cekiran As Boolean)
        Me.sIme = Ime
        Me.sKod = Kod
        Me.sCekiran = Cekiran
    End Sub
    Public ReadOnly Property getIme() As String
        Get
            Return Me.sIme
        End Get
    End Property
    Public ReadOnly Property getKod() As String
        Get
            Return Me.sKod
        End Get
    End Property

    Public Property Cekiran() As Boolean
        Get
            Return Me.sCekiran
        End Get
        Set(ByVal value As Boolean)
            Me.sCekiran = value
        End Set
    End Property


End Class
