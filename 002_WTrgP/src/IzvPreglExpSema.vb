' Declares a report grid whose report name always comes from IzvPreglOpst.ImeRptKojStoGoNema
' instead of being passed in. It also holds public document key fields and a one-member enum for
' the current report.
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared

Public Class IzvPreglExpSema

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private bIzvestajTekoven As IzvestaiMozni

    Public bSifOe As String
    Public bSifDok As String
    Public bBrojDok As String

    Public Enum IzvestaiMozni
        PredPriem = 0
    End Enum

    Public Sub New(ByVal ImeNaStoredProc As String, _
           ByVal ReportNaslov As String, _
           ByVal Komentar As String, _
           ByVal Avtor As String)
        MyBase.New(IzvPreglOpst.ImeRptKojStoGoNema(), ImeNaStoredProc, ReportNaslov, Komentar, Avtor)
    End Sub

End Class
