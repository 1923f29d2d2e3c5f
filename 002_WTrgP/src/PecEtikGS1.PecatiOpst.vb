' Prints labels through a new PrintDocument stored in pd: layout coordinates come from the
' bImeFajl file if it exists or from defaults, then the job goes to bImePrinter, else sPrinter,
' with iBrEtik copies.
Option Strict Off
Option Explicit On 
Imports System.Drawing.Printing
Partial Public Class PecEtikGS1
    Inherits System.Windows.Forms.Form

    Private Sub PecatiOpst(ByVal iBrEtik As Integer)
        Dim pdp As New StandardPrintController
        ' Counts of zero or below still print one copy.
        If iBrEtik < 1 Then iBrEtik = 1
        pd = New PrintDocument
        If System.IO.File.Exists(bImeFajl) Then
            Call Koordinati(bImeFajl)
        Else
            Call EtikDefaultKoord()
        End If
        Try
            ' StandardPrintController sends the job without a progress dialog.
            pd.PrintController = pdp
            If bImePrinter <> "" Then
                pd.PrinterSettings.PrinterName = bImePrinter
            Else
                pd.PrinterSettings.PrinterName = sPrinter
            End If
            If sOrientation = "L" Then
                pd.DefaultPageSettings.Landscape = True
            End If
            ' An unknown printer name makes IsValid False, so nothing prints.
            If pd.PrinterSettings.IsValid Then
                pd.PrinterSettings.Copies = CShort(iBrEtik)
                pd.Print()
            Else
                MessageBox.Show("Printer is invalid.")
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Greska vo pecatenje")
        End Try
    End Sub
End Class
