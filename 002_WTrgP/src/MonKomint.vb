''' <summary>
''' Remembers a customer code, a decimal share and a due-day count, and ProverkaSoMene returns True
''' only when all three equal the stored values. The fields start as an empty code and -1, so
''' comparing against real values reports a difference until the properties are set.
''' </summary>
Public Class MonKomint
    Private bSifraKup As String = ""
    Private bUcesOsn As Decimal = -1
    Private bRokDosp As Integer = -1


    Public Function ProverkaSoMene(ByVal wSifra_Kup As String, ByVal wUcesOsn As Decimal, ByVal wRokDosp As Integer) As Boolean
        ' The incoming code is trimmed to match how the Sifra_Kup setter stores it. The comparison
        ' is case-sensitive.
        If wSifra_Kup.Trim <> bSifraKup OrElse wUcesOsn <> bUcesOsn OrElse wRokDosp <> bRokDosp Then
            Return False
        End If
        Return True

    End Function

    Public Property Sifra_Kup() As String
        Get
            Return bSifraKup
        End Get
        Set(ByVal value As String)
            bSifraKup = value.Trim
        End Set
    End Property

    Public Property UcesOsn() As Decimal
        Get
            Return bUcesOsn
        End Get
        Set(ByVal value As Decimal)
            bUcesOsn = value
        End Set
    End Property

    Public Property RokDosp() As Integer
        Get
            Return bRokDosp
        End Get
        Set(ByVal value As Integer)
            bRokDosp = value
        End Set
    End Property
End Class
