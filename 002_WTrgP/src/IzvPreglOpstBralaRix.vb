Imports WTrgP
Namespace Global.BralaRix
''' <summary>
''' IzvPreglOpst za izvestaite vo BralaRix (IzvPreglWHM): istiot opst pregled na izvestai od WTrgP,
''' so dvata konstruktori sto gi povikuvaat izvedenite formi.
''' </summary>
Public Class IzvPreglOpst
    Inherits Global.WTrgP.IzvPreglOpst

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal ImeReport As String, ByVal ImeNaStoredProc As String, ByVal ReportNaslov As String, ByVal Komentar As String, ByVal Avtor As String)
        MyBase.New(ImeReport, ImeNaStoredProc, ReportNaslov, Komentar, Avtor)
    End Sub
End Class
End Namespace
