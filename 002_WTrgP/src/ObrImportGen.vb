' Opens an ObrImpTxtKalk dialog modally for the given import name in Excel_F format, and passes
' its DataSet back through dsNar only when it holds a table.
Imports System
Imports System.Data
Imports WTrgP.ObrImpTxtKalk

Public Class ObrImportGen
    Public Shared Function ImpNar(ByVal wTekImeImp As String, _
    ByRef dsNar As DataSet) As Boolean

        Dim wTipTxtNabImp As ImportFormati = ImportFormati.Excel_F
        Dim wTokenStamp As Long
        Dim wdsNar As DataSet

        Dim wobrImpTxtKalk As ObrImpTxtKalk = New ObrImpTxtKalk("a-qwe", _
            wTekImeImp, wTipTxtNabImp)


        wobrImpTxtKalk.ShowDialog() ' modal


        wTokenStamp = wobrImpTxtKalk.PoslTokenStamp
        wdsNar = wobrImpTxtKalk.VratiData
        ' Results are read before Dispose.
        wobrImpTxtKalk.Dispose()

        ' vidi da li je nesto vraceno
        If wdsNar Is Nothing = False AndAlso wdsNar.Tables.Count >= 1 Then
            dsNar = wdsNar
            Return True
        Else
            ' Nothing or zero tables leaves dsNar unchanged.
            Return False
        End If


    End Function

End Class
