Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Web.Mail
Imports System.Drawing.Printing

''' <summary>
''' Report window with no row handlers. ImaUslov is never set to True, so every pick shows "Nema
''' nareden izvestaj".
''' </summary>
Public Class IzvPreglBat

    ' Tekovna sostojba na zadadeni filter
    Public gFiltTab As IzvPreglOpst.FilterTabela = Nothing

    Public gSifraOe As String = ""
    Public gGrupaOe As String = ""

    Public gKupuvacDobavuvac As KupuvacDobavuvac

    ' Pokazuvac za tekst za vnes pri formiranje/stornirnaje nadokna
    Public gKto As String = ""

    ' Procent za provizija koj se koristi za predvnesuvanje vo fakturi
    Public PrProm As Decimal

    ' Pomosni promenlivi
    Public sSifNal, sBrNal, sDatNal As String

    Public sDatDokOd, sDatDokDo As String


    Public SifZa As String = ""

    Public Sub New(ByVal ImeReport As String, _
                   ByVal ImeNaStoredProc As String, _
                   ByVal ReportNaslov As String, _
                   ByVal Komentar As String, _
                   ByVal Avtor As String)

        MyBase.New(ImeReport, ImeNaStoredProc, ReportNaslov, Komentar, Avtor)

    End Sub

    ''' <summary>
    ''' Any handler placed in the Try must set ImaUslov to True, or the "Nema nareden izvestaj"
    ''' message still appears after it.
    ''' </summary>
    Protected Overrides Sub SprovediOdNestoStoIzbra(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String)

        ' Za ovoj slucaj izvr{uvanjeto go prevzemame tuka

        Dim sp, pole As String
        sp = sImeStProc.ToLower.Trim
        pole = ImeNaPoleto.ToLower.Trim

        Dim ImaUslov As Boolean = False

        Try

        Catch exc As Exception

        End Try

        If Not ImaUslov Then
            MsgBox("Nema nareden izvestaj")
        End If

    End Sub

End Class
