Imports System.Drawing.Printing
Imports CrystalDecisions.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient

Partial Public Class PecEtikNov
    Inherits System.Windows.Forms.Form
    Dim pkInstalledPrinters As String
    ''' <summary>
    ''' PrinterResolution is a class, so this field is Nothing until a resolution is assigned.
    ''' </summary>
    Dim pkResolution As Drawing.Printing.PrinterResolution
    ''' <summary>
    ''' This instance is Shared, so it is created once, on first use of the class, and every
    ''' PecEtikNov form uses the same object; any state it keeps carries over from one form to the
    ''' next.
    ''' </summary>
    Private Shared ProcitajXML As New UnvFunkcii
    '----------- Menuvanje za Printer Paint-----------------
    Private KojTekstEtiketa() As TekstEtiketa
    Private bVoForm As EkranOpst
    Private bImeFajl As String
    '-------- Promenlivi za Konfiguracija od XML-------------
    '-------- Promenlivi za Konfiguracija Pecatenje-------------
End Class
