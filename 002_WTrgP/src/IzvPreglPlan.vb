''' <summary>
''' Sets Crystal Reports parameters and sort order for a family of planning reports built on
''' IzvPreglOpst. Each parameter method wraps one value in a ParameterDiscreteValue, puts it alone
''' in the shared pvCollection and applies that to the named parameter of oRpt, so oRpt must already
''' hold the loaded report. The report methods act only when sOutput is "E", "P" or "XLS"; for any
''' other output they do nothing. PecNed changes only the sort order, and PlanBudget sets the grid
''' font instead of touching the report.
''' </summary>
Public Class IzvPreglPlan
    Inherits IzvPreglOpst
    Public sDatNal As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal ImeReport As String, ByVal ImeNaStoredProc As String, ByVal ReportNaslov As String, ByVal Komentar As String, ByVal Avtor As String)
        MyBase.New(ImeReport, ImeNaStoredProc, ReportNaslov, Komentar, Avtor)
    End Sub
    ''' <summary>
    ''' Sets the report parameter Podr; the name must match a parameter defined in the loaded
    ''' report.
    ''' </summary>
    Public Sub PlanRealiz(ByVal Podr As String)
        Dim pv1 As New CrystalDecisions.Shared.ParameterDiscreteValue
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pv1.Value = Podr
            ' Clearing first keeps values left in the shared pvCollection by earlier calls from
            ' being applied to this parameter.
            pvCollection.Clear()
            pvCollection.Add(pv1)
            oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)
        End If

    End Sub
    Public Sub PlanReal(ByVal Podr As String, ByVal BrPeriodi As String)
        Dim pv1 As New CrystalDecisions.Shared.ParameterDiscreteValue
        Dim pv2 As New CrystalDecisions.Shared.ParameterDiscreteValue

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pv1.Value = Podr
            pvCollection.Clear()
            pvCollection.Add(pv1)
            oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)
            ' Cleared again so that BrPeriodi receives only its own value and not Podr as well.
            pvCollection.Clear()
            pv2.Value = BrPeriodi
            pvCollection.Add(pv2)
            oRpt.DataDefinition.ParameterFields("BrPeriodi").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    Public Sub NalogProizv(ByVal Podr As String, ByVal Vreme1 As String, ByVal Vreme2 As String)
        Dim pv1 As New CrystalDecisions.Shared.ParameterDiscreteValue
        Dim pv2 As New CrystalDecisions.Shared.ParameterDiscreteValue
        Dim pv3 As New CrystalDecisions.Shared.ParameterDiscreteValue
        Dim fldSortred As CrystalDecisions.CrystalReports.Engine.FieldDefinition

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            ' Vreme1 goes to the parameter named Vreme, and Vreme2 goes to Vreme2.
            pv1.Value = Vreme1
            pvCollection.Clear()
            pvCollection.Add(pv1)
            oRpt.DataDefinition.ParameterFields("Vreme").ApplyCurrentValues(pvCollection)

            pvCollection.Clear()
            pv2.Value = Vreme2
            pvCollection.Add(pv2)
            oRpt.DataDefinition.ParameterFields("Vreme2").ApplyCurrentValues(pvCollection)

            pvCollection.Clear()
            pv3.Value = Podr
            pvCollection.Add(pv3)
            oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)

            ' Only when Podr is "A" is the first sort field re-pointed to the ImeArt column of the
            ' first table, so rows are ordered by that column. Other values keep the report's
            ' designed sort, and the report needs at least one sort field.
            If Podr = "A" Then
                fldSortred = oRpt.Database.Tables(0).Fields("ImeArt")
                oRpt.DataDefinition.SortFields(0).Field = fldSortred
            End If

        End If
    End Sub
    Public Sub PlanIspor(ByVal Podr As String, ByVal KojIzv As String)
        Dim pv1 As New CrystalDecisions.Shared.ParameterDiscreteValue
        Dim pv2 As New CrystalDecisions.Shared.ParameterDiscreteValue

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pv1.Value = Podr
            pvCollection.Clear()
            pvCollection.Add(pv1)
            oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)
            pv2.Value = KojIzv
            pvCollection.Clear()
            pvCollection.Add(pv2)
            oRpt.DataDefinition.ParameterFields("KojIzv").ApplyCurrentValues(pvCollection)
        End If

    End Sub
    ''' <summary>
    ''' Sets no parameters; it applies only the ImeArt sort override for Podr "A", the same as
    ''' NalogProizv.
    ''' </summary>
    Public Sub PecNed(ByVal Podr As String)
        Dim fldSortred As CrystalDecisions.CrystalReports.Engine.FieldDefinition

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            If Podr = "A" Then
                fldSortred = oRpt.Database.Tables(0).Fields("ImeArt")
                oRpt.DataDefinition.SortFields(0).Field = fldSortred
            End If
        End If
    End Sub
    Public Sub Prikazi(ByVal Prik As String)
        Dim pv1 As New CrystalDecisions.Shared.ParameterDiscreteValue

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pv1.Value = Prik
            pvCollection.Clear()
            pvCollection.Add(pv1)
            oRpt.DataDefinition.ParameterFields("Prik").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Applies 10-point Arial to dgIzv through FontPostavi, whatever sOutput is.
    ''' </summary>
    Public Sub PlanBudget()
        Dim Font As NasDataGrid.FontGrid

        Font.ImaFont = True
        Font.ImeFont = "Arial"
        Font.GoleminaFont = 10
        dgIzv.FontPostavi(Font)
    End Sub
End Class
