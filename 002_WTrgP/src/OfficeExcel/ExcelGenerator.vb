' Holds settings for an Excel report and builds descending lists of data-table column indexes to
' total, one for cumulative and one for non-cumulative layouts; each list stays Nothing until
' SetSumArr fills it.
Imports Microsoft.Office.Interop

Namespace OfficeExcel
    Partial Public Class ExcelGenerator

#Region "Members"
        Private lArrSummaryColumns() As Integer

        Private ArrSumKumul() As Integer
        Private ArrSumNeKumul() As Integer

        Private lsDecimalFormat As String = "0.000"
        ''' <summary>
        ''' Backing field for DaliTrade, false until the property is set.
        ''' </summary>
        Private wDaliTrade As Boolean = False
#End Region

#Region "Public Members"
        Public KojIzvestaj As String
        Private ArrGrSum As New ArrayList

        Public PoSto As String
        Public DatumOd As Date
        Public DatumDo As Date
#End Region

#Region "Public Properties"
        Public Property DaliTrade() As Boolean
            Get
                Return wDaliTrade
            End Get
            Set(ByVal Value As Boolean)
                wDaliTrade = Value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Each call replaces only the array for the chosen mode.
        ''' </summary>
        Public Sub SetSumArr(ByVal dt As DataTable, ByVal kumul As Boolean)
            If kumul = True Then
                Dim ArrSummaries(dt.Columns.Count - 2) As Integer
                Dim i As Integer = 0
                Dim sum As Integer = 0
                ' Counts down to 1, skipping column 0; with 5 columns this stores {4,3,2,1},
                ' exactly filling the Count - 1 slots.
                For i = dt.Columns.Count - 1 To 1 Step -1
                    ArrSummaries(sum) = i
                    sum = sum + 1
                Next
                ArrSumKumul = ArrSummaries
            Else
                Dim ArrSummaries(dt.Columns.Count - 3) As Integer
                Dim i As Integer = 0
                Dim sum As Integer = 0
                ' Stops at 2, skipping columns 0 and 1; with 5 columns this stores {4,3,2}.
                For i = dt.Columns.Count - 1 To 2 Step -1
                    ArrSummaries(sum) = i
                    sum = sum + 1
                Next
                ArrSumNeKumul = ArrSummaries
            End If
        End Sub
    End Class
End Namespace
