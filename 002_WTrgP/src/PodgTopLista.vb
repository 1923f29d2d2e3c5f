Imports Microsoft.Office.Core
Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports WTrgP.Funkcii
Imports WTrgP.Tabeli

Partial Public Class PodgTopLista
    Inherits WTrgP.PodgOpst
End Class
