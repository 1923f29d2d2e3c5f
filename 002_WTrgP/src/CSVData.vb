''' <summary>
''' Podatoci za izvoz vo CSV datoteka: DataSet-ot so tabelite i znakot za razdeluvanje na
''' kolonite.
''' </summary>
Public Class CSVData

    Private bCSVDataSet As DataSet
    Private bSeparator As String = ","

    Public Property CSVDataSet() As DataSet
        Get
            Return bCSVDataSet
        End Get
        Set(ByVal Value As DataSet)
            bCSVDataSet = Value
        End Set
    End Property

    Public Property Separator() As String
        Get
            Return bSeparator
        End Get
        Set(ByVal Value As String)
            bSeparator = Value
        End Set
    End Property

End Class
