' Passes caller-supplied string options into the parameter fields of the Crystal Reports document
' held in oRpt, with one public method for each report layout. Each method acts only when sOutput
' is "E", "P" or "XLS", and otherwise returns without touching the report. For every option, it
' wraps the string in a ParameterDiscreteValue, adds it to the shared pvCollection, and applies
' that collection to one field looked up by name. oRpt must already hold the report whose fields
' carry these exact names before any of these methods is called.
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports WTrgP.Module1

Partial Public Class IzvPreglMater
    Inherits WTrgP.IzvPreglOpst

#Region "Odjavi 3 izveshtai vo periodot"
    ''' <summary>
    ''' Sets nine parameters for the period report. Field names do not always match argument names:
    ''' sPrikVredVlez goes to "PrikVlez" and Podred goes to "Podr". Renaming a report field
    ''' therefore means changing the matching string here, not the argument.
    ''' </summary>
    Public Sub Odjava(ByVal Podred As String, ByVal SoVredSaldo As String, _
    ByVal SoStavki As String, ByVal sOpis1 As String, _
    ByVal sOpis2 As String, ByVal sPoOrgEd As String, _
    ByVal sPrikVredVlez As String, ByVal sVklPren As String, _
    ByVal PrikRazl As DaNe, ByVal sVklDokPop As String)


        ' With any other output code, the report keeps whatever parameter values it already had.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pvSoVredSaldo As New ParameterDiscreteValue
            Dim pvSoStavki As New ParameterDiscreteValue
            Dim pvPodred As New ParameterDiscreteValue
            Dim pvOpis1 As New ParameterDiscreteValue
            Dim pvOpis2 As New ParameterDiscreteValue
            Dim pvPoOrgEd As New ParameterDiscreteValue
            Dim pvVklPren As New ParameterDiscreteValue
            Dim pvPrikVredVlez As New ParameterDiscreteValue
            Dim pvVklDokPop As New ParameterDiscreteValue

            ' Each block repeats the same three steps: set the value, add it to pvCollection, then
            ' apply the collection to one named field.
            pvSoVredSaldo.Value = SoVredSaldo
            pvCollection.Add(pvSoVredSaldo)
            oRpt.DataDefinition.ParameterFields("SoVredSaldo").ApplyCurrentValues(pvCollection)

            pvPoOrgEd.Value = sPoOrgEd
            pvCollection.Add(pvPoOrgEd)
            oRpt.DataDefinition.ParameterFields("PoOrgEd").ApplyCurrentValues(pvCollection)

            pvSoStavki.Value = SoStavki
            pvCollection.Add(pvSoStavki)
            oRpt.DataDefinition.ParameterFields("SoStavki").ApplyCurrentValues(pvCollection)

            pvOpis1.Value = sOpis1
            pvCollection.Add(pvOpis1)
            oRpt.DataDefinition.ParameterFields("Opis1").ApplyCurrentValues(pvCollection)

            pvOpis2.Value = sOpis2
            pvCollection.Add(pvOpis2)
            oRpt.DataDefinition.ParameterFields("Opis2").ApplyCurrentValues(pvCollection)

            pvPrikVredVlez.Value = sPrikVredVlez
            pvCollection.Add(pvPrikVredVlez)
            oRpt.DataDefinition.ParameterFields("PrikVlez").ApplyCurrentValues(pvCollection)

            pvVklPren.Value = sVklPren
            pvCollection.Add(pvVklPren)
            oRpt.DataDefinition.ParameterFields("VklPren").ApplyCurrentValues(pvCollection)

            pvPodred.Value = Podred
            pvCollection.Add(pvPodred)
            oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)

            pvVklDokPop.Value = sVklDokPop
            pvCollection.Add(pvVklDokPop)
            oRpt.DataDefinition.ParameterFields("VklDokPop").ApplyCurrentValues(pvCollection)


        End If
    End Sub
#End Region

#Region "Odjavi 3 Izvestaj po razliki"
    ''' <summary>
    ''' Sets the two parameters of the differences report: the difference selector "KojaRazl" and
    ''' the same "Podr" field that Odjava fills.
    ''' </summary>
    Public Sub OdjavaR(ByVal sKojaRazl As String, ByVal Podred As String)


        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pvSoVredSaldo As New ParameterDiscreteValue
            Dim pvPodred As New ParameterDiscreteValue

            ' Although the variable is named pvSoVredSaldo, it carries sKojaRazl here. Only the
            ' field name "KojaRazl" decides where the value lands.
            pvSoVredSaldo.Value = sKojaRazl
            pvCollection.Add(pvSoVredSaldo)
            oRpt.DataDefinition.ParameterFields("KojaRazl").ApplyCurrentValues(pvCollection)

            pvPodred.Value = Podred
            pvCollection.Add(pvPodred)
            oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)

        End If
    End Sub
#End Region

#Region "Odjavi 3 PreglORC"
    ''' <summary>
    ''' Fills "NaGolemo" and "ProcRazl" for the PreglORC layout, under the same output-code check as
    ''' the other two methods.
    ''' </summary>
    Public Sub PreglORC(ByVal NaGolemo As String, ByVal sProcRazl As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pvNaGolemo As New ParameterDiscreteValue
            Dim pvProcRazl As New ParameterDiscreteValue

            pvNaGolemo.Value = NaGolemo
            pvCollection.Add(pvNaGolemo)
            oRpt.DataDefinition.ParameterFields("NaGolemo").ApplyCurrentValues(pvCollection)

            pvProcRazl.Value = sProcRazl
            pvCollection.Add(pvProcRazl)
            oRpt.DataDefinition.ParameterFields("ProcRazl").ApplyCurrentValues(pvCollection)

        End If
    End Sub
#End Region

End Class
