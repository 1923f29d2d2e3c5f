' Serves as a report preview for a stored procedure and reacts when a row of its result grid is
' chosen. The constructor forwards report name, procedure name, title, comment and author to the
' base class, and the public fields hold filter and document values that callers set on the
' object.
Imports System.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports WpfTrg

Public Class IzvPreglPOS

    Sub New(ByVal ImeReport As String, ByVal ImeNaStoredProc As String, ByVal ReportNaslov As String, ByVal Komentar As String, ByVal Avtor As String)
        MyBase.New(ImeReport, ImeNaStoredProc, ReportNaslov, Komentar, Avtor)
    End Sub

    Public gSifraOe As String = ""
    Public gGrupaOe As String = ""
    Public gKupuvacDobavuvac As KupuvacDobavuvac
    Public gKto As String = ""
    Public gFiltTab As IzvPreglOpst.FilterTabela = Nothing
    Public PrProm As Decimal
    Public sSifNal, sBrNal, sDatNal, sDatDokOd, sDatDokDo As String  'Kopirani zastaperi vo reportot
    Public SifZa As String = ""
    ''' <summary>
    ''' Trims and lowercases the procedure and field names for comparison; with fPostoi left False,
    ''' every choice here ends in the "Nema nareden izvestaj" message.
    ''' </summary>
    Protected Overrides Sub SprovediOdNestoStoIzbra(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String)
        Dim fPostoi As Boolean
        Dim sNazPoleStProc As String
        Dim sNazPole As String

        sNazPoleStProc = Me.sImeStProc.ToLower.Trim
        sNazPole = ImeNaPoleto.ToLower.Trim
        fPostoi = False

        Try

        Catch ex As Exception

        End Try

        If Not fPostoi Then MsgBox("Nema nareden izvestaj")
    End Sub

End Class
