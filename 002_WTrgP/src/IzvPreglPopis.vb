' Passes user choices into a loaded Crystal Reports document as parameter values. Each public
' method acts only when sOutput is "E", "P" or "XLS" and does nothing for any other output.
' Inside, each value goes into its own ParameterDiscreteValue, is appended to the inherited
' pvCollection, and that collection is applied to one named parameter field of oRpt. oRpt must
' therefore already hold a report whose parameter names match the strings used here. The methods
' do not call one another, so a caller uses only those that match the parameters its report
' defines.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports WpfTrg
Imports CrystalDecisions.Shared

Public Class IzvPreglPopis

    Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub
    ''' <summary>
    ''' Does not call InitializeComponent itself, unlike the parameterless constructor; it only
    ''' hands the five report settings to the base constructor.
    ''' </summary>
    Sub New(ByVal ImeReport As String, ByVal ImeNaStoredProc As String, ByVal ReportNaslov As String, ByVal Komentar As String, ByVal Avtor As String)
        MyBase.New(ImeReport, ImeNaStoredProc, ReportNaslov, Komentar, Avtor)
    End Sub
    ''' <summary>
    ''' Sets the single "Cena" parameter from the given string; outside the three output modes the
    ''' call has no effect.
    ''' </summary>
    Public Sub Art(ByVal Cena As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim p As New CrystalDecisions.Shared.ParameterDiscreteValue
            p.Value = Cena
            pvCollection.Add(p)
            oRpt.DataDefinition.ParameterFields("Cena").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Fills Cena, CenaSoDanok, PrikStavki and GrpBy in that order; Stavki is the argument that
    ''' feeds PrikStavki.
    ''' </summary>
    Public Sub Zaliha(ByVal Cena As String, ByVal SoDanok As String, ByVal Stavki As String, ByVal GrpBy As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then 'Ova mi treba bidejki inaku za site demek excel, bi zelbalo pak so mapiranje
            ' In VB.NET a Dim with several names and As New gives each name its own instance, so
            ' p, p1 and p2 are separate values rather than one shared object.
            Dim p, p1, p2 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pq As New CrystalDecisions.Shared.ParameterDiscreteValue

            p.Value = Cena
            pvCollection.Add(p)
            oRpt.DataDefinition.ParameterFields("Cena").ApplyCurrentValues(pvCollection)

            p1.Value = SoDanok
            pvCollection.Add(p1)
            oRpt.DataDefinition.ParameterFields("CenaSoDanok").ApplyCurrentValues(pvCollection)

            p2.Value = Stavki
            pvCollection.Add(p2)
            oRpt.DataDefinition.ParameterFields("PrikStavki").ApplyCurrentValues(pvCollection)

            pq.Value = GrpBy
            pvCollection.Add(pq)
            oRpt.DataDefinition.ParameterFields("GrpBy").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Field order follows the body, not the argument list: Podred, the second argument, is applied
    ''' as "Podredi" just before "GrpPoArt", and sPrikIznosi feeds "PrikIznosi".
    ''' </summary>
    Public Sub KusVis(ByVal Cena As String, ByVal Podred As String, ByVal SoDanok As String, ByVal sPrikIznosi As String, ByVal PrikZBrand As String, ByVal sGrpPoArt As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then 'Ova mi treba bidejki inaku za site demek excel, bi zelbalo pak so mapiranje
            Dim p, p1, p2, p3, p4 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pq As New CrystalDecisions.Shared.ParameterDiscreteValue

            p.Value = Cena
            pvCollection.Add(p)
            oRpt.DataDefinition.ParameterFields("Cena").ApplyCurrentValues(pvCollection)

            p1.Value = SoDanok
            pvCollection.Add(p1)
            oRpt.DataDefinition.ParameterFields("CenaSoDanok").ApplyCurrentValues(pvCollection)

            p2.Value = sPrikIznosi
            pvCollection.Add(p2)
            oRpt.DataDefinition.ParameterFields("PrikIznosi").ApplyCurrentValues(pvCollection)

            p3.Value = PrikZBrand
            pvCollection.Add(p3)
            oRpt.DataDefinition.ParameterFields("PrikZBrand").ApplyCurrentValues(pvCollection)

            p4.Value = Podred
            pvCollection.Add(p4)
            oRpt.DataDefinition.ParameterFields("Podredi").ApplyCurrentValues(pvCollection)

            pq.Value = sGrpPoArt
            pvCollection.Add(pq)
            oRpt.DataDefinition.ParameterFields("GrpPoArt").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Unlike the other methods this one passes Decimal values, so the report fields Popis, Zaliha,
    ''' Kusok and Visok must accept numbers; a 0 argument still sets the field to 0 rather than
    ''' being skipped.
    ''' </summary>
    Public Sub ArtBezSt(ByVal Popis As Decimal, ByVal Zaliha As Decimal, ByVal Kusok As Decimal, ByVal Visok As Decimal)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then 'Ova mi treba bidejki inaku za site demek excel, bi zelbalo pak so mapiranje
            Dim p, p1, p2, p3 As New CrystalDecisions.Shared.ParameterDiscreteValue

            p.Value = Popis
            pvCollection.Add(p)
            oRpt.DataDefinition.ParameterFields("Popis").ApplyCurrentValues(pvCollection)

            p1.Value = Zaliha
            pvCollection.Add(p1)
            oRpt.DataDefinition.ParameterFields("Zaliha").ApplyCurrentValues(pvCollection)

            p2.Value = Kusok
            pvCollection.Add(p2)
            oRpt.DataDefinition.ParameterFields("Kusok").ApplyCurrentValues(pvCollection)

            p3.Value = Visok
            pvCollection.Add(p3)
            oRpt.DataDefinition.ParameterFields("Visok").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Sets TekstDolu1 and TekstDolu2 from the two strings; an empty string is passed on as an
    ''' empty value, not skipped.
    ''' </summary>
    Public Sub TekstDolu12(ByVal Tekst1 As String, ByVal Tekst2 As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim p1 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p2 As New CrystalDecisions.Shared.ParameterDiscreteValue
            p1.Value = Tekst1
            pvCollection.Add(p1)
            oRpt.DataDefinition.ParameterFields("TekstDolu1").ApplyCurrentValues(pvCollection)
            p2.Value = Tekst2
            pvCollection.Add(p2)
            oRpt.DataDefinition.ParameterFields("TekstDolu2").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' The argument shares the method's name; inside the body VB resolves KadeIzv to the argument,
    ''' whose value goes to the report field "KadeIzv".
    ''' </summary>
    Public Sub KadeIzv(ByVal KadeIzv As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim p As New CrystalDecisions.Shared.ParameterDiscreteValue
            p.Value = KadeIzv
            pvCollection.Add(p)
            oRpt.DataDefinition.ParameterFields("KadeIzv").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Same single-value pattern as KadeIzv, applied to the "Prikazi" field.
    ''' </summary>
    Public Sub Prikazi(ByVal Prikazi As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim p As New CrystalDecisions.Shared.ParameterDiscreteValue
            p.Value = Prikazi
            pvCollection.Add(p)
            oRpt.DataDefinition.ParameterFields("Prikazi").ApplyCurrentValues(pvCollection)
        End If
    End Sub

End Class
