' Shows a report grid that, for sp_PregledVirmani, opens nothing itself. Instead it passes the
' picked row's VirID back through the delegate given to the constructor. It can also set a Datum
' report parameter, but only when the output is StXLS.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient

Public Class IzvPreglExcel

    Public Delegate Sub VirIdVrati(ByVal VirmId As Integer)

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private bProcVirId As VirIdVrati

    Public Sub New(ByVal ImeReport As String, _
               ByVal ImeNaStoredProc As String, _
               ByVal ReportNaslov As String, _
               ByVal Komentar As String, _
               ByVal Avtor As String, _
               ByVal ProcVirId As VirIdVrati)
        MyBase.New(ImeReport, ImeNaStoredProc, ReportNaslov, Komentar, Avtor)
        bProcVirId = ProcVirId
    End Sub

    ' O P E R A T I V A
    Public StampacVirm As String
    Public Sub Inventor(ByVal Datum As String)
        If sOutput = "StXLS" Then
            Dim pv As New CrystalDecisions.Shared.ParameterDiscreteValue
            pv.Value = Datum
            pvCollection.Add(pv)
            oRpt.DataDefinition.ParameterFields("Datum").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    Protected Overrides Sub SprovediOdNestoStoIzbra(ByVal TekRedNulaBaziran As Integer, _
                                                    ByVal ImeNaPoleto As String)
        Dim go As String = sImeStProc.ToLower.Trim
        Dim ime As String = ImeNaPoleto.ToLower.Trim
        Dim vo As New KojVirman
        ' The comparison uses the raw name with its exact case, not the lower-cased go.
        If sImeStProc = "sp_PregledVirmani" Then

            bZatvGridKogaIzbraNesto = True

            ' VirID is converted to Integer and passed to the delegate that was stored at
            ' construction.
            bProcVirId.Invoke(Konv.ObjVoInt(gTabelata.Rows(TekRedNulaBaziran)("VirID")))


        Else
            MsgBox("Nema nareden izvestaj")
        End If
    End Sub


End Class
