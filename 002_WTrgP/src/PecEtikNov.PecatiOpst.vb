' Sends a label print job with a chosen number of copies. Layout coordinates are loaded from a
' file when it exists, otherwise defaults are set; then a PrintDocument is given its printer,
' orientation and copy count and printed.
Imports System
Imports System.IO
imports adodb
Imports System.Data.OleDb
Imports system.Drawing.Printing
Imports System.Drawing
Imports CrystalDecisions.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Security.Permissions
Imports Microsoft.Win32
Imports FiscProj

Partial Public Class PecEtikNov
    Inherits System.Windows.Forms.Form

#Region "FIELDS"

#End Region

    Private Sub PecatiOpst(ByVal iBrEtik As Integer)
        Dim pcController As New StandardPrintController()

        ' A zero or negative count is raised to one, so at least one copy is requested.
        If iBrEtik < 1 Then iBrEtik = 1

        ' A new document on each call keeps settings from an earlier print from carrying over.
        pd = New PrintDocument()


        If File.Exists(bImeFajl) = True Then
            Call Koordinati(bImeFajl)
        Else
            Call EtikDefaultKoord()
        End If

        Try
            ' StandardPrintController prints without the progress dialog that the default
            ' controller shows.
            pd.PrintController = pcController

            ' An empty bImePrinter falls back to sPrinter.
            If bImePrinter <> "" Then
                pd.PrinterSettings.PrinterName = bImePrinter
            Else
                pd.PrinterSettings.PrinterName = sPrinter
            End If

            ' Only "L" switches to landscape; any other value keeps the printer's default
            ' orientation.
            If sOrientation = "L" Then
                pd.DefaultPageSettings.Landscape = True
            End If

            ' Convert.ToInt16 throws above 32767 copies; the Catch below reports that as a message.
            pd.PrinterSettings.Copies = Convert.ToInt16(iBrEtik)

            ' IsValid is false when the named printer is not installed, so a message is shown and
            ' nothing prints.
            If pd.PrinterSettings.IsValid Then
                pd.Print()
            Else
                MessageBox.Show("Printer is invalid.")
            End If

        Catch ex As Exception
            ' Any error during setup or printing is shown to the user rather than rethrown.
            MessageBox.Show(ex.Message, "Greska vo pecatenje")
        End Try

    End Sub

End Class
