' Shows an ObrImpExcelKolona dialog modally and, once it closes, returns its ListaArtVrati before
' the Using block disposes the form.
Imports Excel
Imports System.Data.SqlClient
Imports System.Windows.Forms

Public Class ImpKolonaExcel

    Public Shared Function DajListaArt() As String
        Using frmO As New ObrImpExcelKolona("a-imp-kolona-excel", "A")
            frmO.ShowDialog()
            Return frmO.ListaArtVrati
        End Using
    End Function 'DajListaArt

End Class
