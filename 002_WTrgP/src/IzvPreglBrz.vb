' Provides a report-view form whose constructors only forward their arguments to the base class.
' Selecting any row, for any stored procedure or field, leads to the same message and opens no
' follow-up report. PredPriem records which report is current in a private field.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Web.Mail
Imports System.Drawing.Printing

Public Class IzvPreglBrz

    Private bIzvestajTekoven As IzvestaiMozni

    Public bSifOe, bSifDok, bBrojDok As String

    Public Enum IzvestaiMozni
        PredPriem = 0
    End Enum

    Public Sub New()

        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal ImeNaStoredProc As String, _
                   ByVal ReportNaslov As String, _
                   ByVal Komentar As String, _
                   ByVal Avtor As String)

        MyBase.New(ImeNaStoredProc, ReportNaslov, Komentar, Avtor)

    End Sub

    Public Sub New(ByVal ImeNaStoredProc As String, _
                   ByVal ReportNaslov As String, _
                   ByVal Komentar As String, _
                   ByVal Avtor As String, _
                   ByVal wSirina As Integer)

        MyBase.New(ImeNaStoredProc, ReportNaslov, Komentar, Avtor, wSirina)

    End Sub

    Protected Overrides Sub SprovediOdNestoStoIzbra(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String)

        Dim sp, pole As String
        sp = sImeStProc.ToLower.Trim
        pole = ImeNaPoleto.ToLower.Trim

        ' This is the only outcome of a row selection, because nothing above it branches.
        Msg.Kazi("nema-nar-izv")

    End Sub

    Public Sub PredPriem()

        bIzvestajTekoven = IzvestaiMozni.PredPriem

    End Sub

End Class
