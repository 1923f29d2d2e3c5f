' Prints iBrEtik copies on the printer named by Stampac, turning the page to landscape from the
' stored orientation flags.
Option Strict Off
Option Explicit On

Partial Public Class PecEtik
    Inherits System.Windows.Forms.Form

    Private Sub PecatiOpst(ByVal iBrEtik As Integer)

        Dim sc As New System.Drawing.Printing.StandardPrintController()

        ' Zero or negative counts still print one copy.
        If iBrEtik < 1 Then iBrEtik = 1
        pd = New System.Drawing.Printing.PrintDocument
        Try
            pd.PrintController = sc
            pd.PrinterSettings.PrinterName = Stampac
            ' Counts above 32767 make Convert.ToInt16 throw, and the Catch shows the error
            ' message.
            pd.PrinterSettings.Copies = Convert.ToInt16(iBrEtik)

            If APaperOrient = "L" Or BAPaperOrient = "L" Or POrientB = "L" Or (OrientF = "L" And bKojaEtiketa = "gap") Then
                pd.DefaultPageSettings.Landscape = True
            End If

            ' An unknown printer name gets a message box instead of a print.
            If pd.PrinterSettings.IsValid Then
                pd.Print()
            Else
                MessageBox.Show("Printer is invalid.")
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Greska vo pecatenje")
        End Try
    End Sub
End Class
