' Passes the user's chosen options into a Crystal Reports document as parameter values, with one
' public method for each material, order or article report variant. Each method does nothing
' unless sOutput is "E", "P" or "XLS". Otherwise it wraps each argument in a
' ParameterDiscreteValue, appends it to the shared pvCollection and applies that whole collection
' to a named parameter of oRpt. pvCollection is emptied in this file only by GrOrgEd, ZalihaMMO
' and PromArt4, so the values a parameter receives depend on what earlier steps and calls left in
' the collection. GrOrgEd can also set a group selection formula and PromArtTez can replace a sort
' field, so oRpt must hold the loaded report before any of these methods runs.
Imports System.Data.SqlClient
Partial Public Class IzvPreglMater
    Inherits WTrgP.IzvPreglOpst

    ''' <summary>
    ''' Sets the parameters of the orders analysis report from the caller's flags. Several arguments
    ''' go to parameters with different names: Stavki goes to "DaliSub", PoEdMera to "PrikPoEdMera"
    ''' and sPodr to "Podr". "PodrPoReg" is only set for the per-article layout, while "GrpBy" is
    ''' always set last.
    ''' </summary>
    Public Sub AnalNaracki(ByVal Danok As String, ByVal Stavki As String, _
                           ByVal OrgEd As String, ByVal BrNal As String, _
                           ByVal PrikPoPodg As String, ByVal PrikKolic As String, _
                           ByVal PrikZbPoArt As String, ByVal KojRep As KakovReport, _
                           ByVal PodrPoReg As DaNe, ByVal PoEdMera As String, _
                           ByVal sPodr As String, ByVal sGrpBy As String)

        ' Parameters are pushed only for the "E", "P" and "XLS" output codes; for any other
        ' sOutput value the method returns without touching oRpt.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then

            Dim p0 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p1 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p2 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p3 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p4 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p5 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p6 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p7 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p8 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p9 As New CrystalDecisions.Shared.ParameterDiscreteValue

            ' pvCollection is not cleared here, so each ApplyCurrentValues call below receives
            ' every value added so far. Starting from an empty collection, "danok" gets [Danok],
            ' "DaliSub" gets [Danok, Stavki], "OrgEd" gets [Danok, Stavki, OrgEd], and so on, with
            ' anything left from an earlier call placed in front.
            p1.Value = Danok
            pvCollection.Add(p1)
            oRpt.DataDefinition.ParameterFields("danok").ApplyCurrentValues(pvCollection)

            ' The Stavki argument is stored under the report parameter "DaliSub", not "Stavki".
            p0.Value = Stavki
            pvCollection.Add(p0)
            oRpt.DataDefinition.ParameterFields("DaliSub").ApplyCurrentValues(pvCollection)

            p2.Value = OrgEd
            pvCollection.Add(p2)
            oRpt.DataDefinition.ParameterFields("OrgEd").ApplyCurrentValues(pvCollection)

            p3.Value = BrNal
            pvCollection.Add(p3)
            oRpt.DataDefinition.ParameterFields("BrNal").ApplyCurrentValues(pvCollection)

            p4.Value = PrikPoPodg
            pvCollection.Add(p4)
            oRpt.DataDefinition.ParameterFields("PrikPoPodg").ApplyCurrentValues(pvCollection)

            p5.Value = PrikKolic
            pvCollection.Add(p5)
            oRpt.DataDefinition.ParameterFields("PrikKolic").ApplyCurrentValues(pvCollection)

            p6.Value = PrikZbPoArt
            pvCollection.Add(p6)
            oRpt.DataDefinition.ParameterFields("PrikZbPoArt").ApplyCurrentValues(pvCollection)

            ' p7 is skipped here because it is reserved for the conditional "PodrPoReg" value
            ' below. PoEdMera is stored under "PrikPoEdMera".
            p8.Value = PoEdMera
            pvCollection.Add(p8)
            oRpt.DataDefinition.ParameterFields("PrikPoEdMera").ApplyCurrentValues(pvCollection)

            ' The report parameter name here is "Podr", which PromArtTez2 and PromArt2 also fill
            ' from their own arguments.
            p9.Value = sPodr
            pvCollection.Add(p9)
            oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)

            ' "PodrPoReg" is only given a value when KojRep is KakovReport.PoArtikl; the other
            ' layouts leave it as the report holds it. DaNe.Da maps to "R" and any other DaNe
            ' value maps to "O". For example, PoArtikl with PodrPoReg = DaNe.Ne sends "O".
            If KojRep = KakovReport.PoArtikl Then
                If PodrPoReg = DaNe.Da Then
                    p7.Value = "R"
                    pvCollection.Add(p7)
                    oRpt.DataDefinition.ParameterFields("PodrPoReg").ApplyCurrentValues(pvCollection)
                Else
                    p7.Value = "O"
                    pvCollection.Add(p7)
                    oRpt.DataDefinition.ParameterFields("PodrPoReg").ApplyCurrentValues(pvCollection)
                End If
            End If


            ' "GrpBy" is applied whichever layout KojRep selects, after the optional "PodrPoReg"
            ' step, so its collection also holds p7 when that branch ran.
            Dim p10 As New CrystalDecisions.Shared.ParameterDiscreteValue
            p10.Value = sGrpBy
            pvCollection.Add(p10)
            oRpt.DataDefinition.ParameterFields("GrpBy").ApplyCurrentValues(pvCollection)
        End If

    End Sub

    ''' <summary>
    ''' Fills the seven parameters of the material document analysis report, one per argument, in
    ''' declaration order. The collection keeps growing across the steps, so the last parameter,
    ''' "PrikVredn", is applied with all seven values added in this call.
    ''' </summary>
    Public Sub AAnalMatDok(ByVal Danok As String, ByVal Stavki As String, _
                           ByVal OrgEd As String, ByVal BrNal As String, _
                           ByVal PrikPoPodg As String, ByVal PrikSubRep As String, _
                           ByVal PrikVredn As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim p0 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p1 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p2 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p3 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p4 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p5 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p6 As New CrystalDecisions.Shared.ParameterDiscreteValue

            ' As in AnalNaracki, Danok goes to the lower-case "danok" and Stavki goes to
            ' "DaliSub". Parameter names are matched against the report loaded in oRpt, so that
            ' report must define each of them.
            p1.Value = Danok
            pvCollection.Add(p1)
            oRpt.DataDefinition.ParameterFields("danok").ApplyCurrentValues(pvCollection)

            p0.Value = Stavki
            pvCollection.Add(p0)
            oRpt.DataDefinition.ParameterFields("DaliSub").ApplyCurrentValues(pvCollection)

            p2.Value = OrgEd
            pvCollection.Add(p2)
            oRpt.DataDefinition.ParameterFields("OrgEd").ApplyCurrentValues(pvCollection)

            p3.Value = BrNal
            pvCollection.Add(p3)
            oRpt.DataDefinition.ParameterFields("BrNal").ApplyCurrentValues(pvCollection)

            p4.Value = PrikPoPodg
            pvCollection.Add(p4)
            oRpt.DataDefinition.ParameterFields("PrikPoPodg").ApplyCurrentValues(pvCollection)

            p5.Value = PrikSubRep
            pvCollection.Add(p5)
            oRpt.DataDefinition.ParameterFields("PrikSubRep").ApplyCurrentValues(pvCollection)

            p6.Value = PrikVredn
            pvCollection.Add(p6)
            oRpt.DataDefinition.ParameterFields("PrikVredn").ApplyCurrentValues(pvCollection)

        End If

    End Sub

    ''' <summary>
    ''' Fills the detailed material document report's parameters for discount, line items, purchase
    ''' and store values, tax-inclusive prices, ordering and account display. Each argument goes to
    ''' a parameter of the same name, with no conversion or defaults applied.
    ''' </summary>
    Public Sub DetMatDok(ByVal SoRabat As String, ByVal SoStavki As String, _
                         ByVal SoNabVred As String, ByVal SoMagVred As String, _
                         ByVal CeniSoDanok As String, ByVal Podr As String, _
                         ByVal KontoVoKata As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim p0 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p1 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p2 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p3 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p4 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p5 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p6 As New CrystalDecisions.Shared.ParameterDiscreteValue


            p0.Value = SoRabat
            pvCollection.Add(p0)
            oRpt.DataDefinition.ParameterFields("SoRabat").ApplyCurrentValues(pvCollection)

            p1.Value = SoStavki
            pvCollection.Add(p1)
            oRpt.DataDefinition.ParameterFields("SoStavki").ApplyCurrentValues(pvCollection)

            p2.Value = SoNabVred
            pvCollection.Add(p2)
            oRpt.DataDefinition.ParameterFields("SoNabVred").ApplyCurrentValues(pvCollection)

            p3.Value = SoMagVred
            pvCollection.Add(p3)
            oRpt.DataDefinition.ParameterFields("SoMagVred").ApplyCurrentValues(pvCollection)

            p4.Value = CeniSoDanok
            pvCollection.Add(p4)
            oRpt.DataDefinition.ParameterFields("CeniSoDanok").ApplyCurrentValues(pvCollection)

            p5.Value = Podr
            pvCollection.Add(p5)
            oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)


            p6.Value = KontoVoKata
            pvCollection.Add(p6)
            oRpt.DataDefinition.ParameterFields("KontoVoKata").ApplyCurrentValues(pvCollection)
        End If

    End Sub

    ''' <summary>
    ''' Passes the single "SoStavki" flag. Because pvCollection is not cleared first, the applied
    ''' collection also holds whatever values were left in it before this call.
    ''' </summary>
    Public Sub OrcPoDok(ByVal SoStavki As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim p9 As New CrystalDecisions.Shared.ParameterDiscreteValue
            p9.Value = SoStavki
            pvCollection.Add(p9)
            oRpt.DataDefinition.ParameterFields("SoStavki").ApplyCurrentValues(pvCollection)

        End If
    End Sub

    ''' <summary>
    ''' Fills the parameters of the organisational unit stock report. When VoCrossTab is DaNe.Ne it
    ''' also restricts groups to those whose summed quantity lies between KolicOd and KolicDo.
    ''' DecVoKolic is the only Integer parameter, and it is applied last, from a cleared collection.
    ''' Note that p13 is declared early but only used for that final step.
    ''' </summary>
    Public Sub GrOrgEd(ByVal sSoDanok As String, ByVal Stavki As String, ByVal KojaCena As String, ByVal PrikUL As String, ByVal Podreduvanje As String, _
                       ByVal sPrikPakuv As String, ByVal sPrikTezina As String, ByVal sPrikVredn As String, ByVal DecVoKolic As Integer, ByVal PrikPoEdMera As String, _
                       ByVal sPrikLok As String, ByVal PrikImeArt2 As String, ByVal KolicOd As String, ByVal KolicDo As String, ByVal DalieSoDanok As String, _
                       ByVal VoCrossTab As DaNe, ByVal PrikAltSifra As String)


        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then

            Dim p0 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p1 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p2 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p3 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p4 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p5 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p6 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p7 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p8 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p9 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p10 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p13 As New CrystalDecisions.Shared.ParameterDiscreteValue

            ' An empty KolicOd or KolicDo means no bound. VB's string "=" treats Nothing as equal
            ' to "", so a Nothing argument also falls back to the wide defaults. A value of only
            ' spaces does not, and is placed in the formula unchanged.
            If KolicOd = "" Then
                KolicOd = "-9999999999999999999.99"
            End If

            If KolicDo = "" Then
                KolicDo = "9999999999999999999.99"
            End If

            p0.Value = sSoDanok
            pvCollection.Add(p0)
            oRpt.DataDefinition.ParameterFields("SoDanok").ApplyCurrentValues(pvCollection)

            p1.Value = Stavki
            pvCollection.Add(p1)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)

            p2.Value = KojaCena
            pvCollection.Add(p2)
            oRpt.DataDefinition.ParameterFields("KojaCena").ApplyCurrentValues(pvCollection)

            ' The PrikUL argument goes to the parameter spelled "PrikUl", and Podreduvanje on the
            ' next step goes to "Podred". The p-variables are used out of numeric order, which has
            ' no effect because each is a separate object.
            p5.Value = PrikUL
            pvCollection.Add(p5)
            oRpt.DataDefinition.ParameterFields("PrikUl").ApplyCurrentValues(pvCollection)

            p3.Value = Podreduvanje
            pvCollection.Add(p3)
            oRpt.DataDefinition.ParameterFields("Podred").ApplyCurrentValues(pvCollection)

            p4.Value = sPrikPakuv
            pvCollection.Add(p4)
            oRpt.DataDefinition.ParameterFields("PrikPakuv").ApplyCurrentValues(pvCollection)

            p6.Value = sPrikTezina
            pvCollection.Add(p6)
            oRpt.DataDefinition.ParameterFields("PrikTezina").ApplyCurrentValues(pvCollection)

            p7.Value = sPrikVredn
            pvCollection.Add(p7)
            oRpt.DataDefinition.ParameterFields("PrikVredn").ApplyCurrentValues(pvCollection)

            p8.Value = sPrikLok
            pvCollection.Add(p8)
            oRpt.DataDefinition.ParameterFields("PrikLok").ApplyCurrentValues(pvCollection)

            p9.Value = PrikPoEdMera
            pvCollection.Add(p9)
            oRpt.DataDefinition.ParameterFields("PrikPoEdMera").ApplyCurrentValues(pvCollection)

            p10.Value = PrikImeArt2
            pvCollection.Add(p10)
            oRpt.DataDefinition.ParameterFields("PrikImeArt2").ApplyCurrentValues(pvCollection)


            ' p11 and p12 are declared inline but join the same growing pvCollection as the values
            ' above.
            Dim p11 As New CrystalDecisions.Shared.ParameterDiscreteValue
            p11.Value = DalieSoDanok
            pvCollection.Add(p11)
            oRpt.DataDefinition.ParameterFields("DalieSoDanok").ApplyCurrentValues(pvCollection)


            Dim p12 As New CrystalDecisions.Shared.ParameterDiscreteValue
            p12.Value = PrikAltSifra
            pvCollection.Add(p12)
            oRpt.DataDefinition.ParameterFields("PrikAltSifra").ApplyCurrentValues(pvCollection)

            ' Clearing here means "DecVoKolic" is given only the Integer value, not the string
            ' values added above. After this step the collection holds just that one value, which
            ' the next parameter call on this object will find in front of its own.
            pvCollection.Clear()
            p13.Value = DecVoKolic
            pvCollection.Add(p13)
            oRpt.DataDefinition.ParameterFields("DecVoKolic").ApplyCurrentValues(pvCollection)

            ' The formula is only replaced when VoCrossTab is DaNe.Ne; otherwise the report keeps
            ' whatever group selection formula it already has. The bounds are concatenated as raw
            ' text, so they must be numeric literals the report formula language accepts. For
            ' example, KolicOd "" and KolicDo "100" give "Sum ({@Kolic},
            ' {@Podreduvanje})>=-9999999999999999999.99 and Sum ({@Kolic}, {@Podreduvanje})<=100".
            If VoCrossTab = DaNe.Ne Then
                Dim str As String = ""
                str = "Sum ({@Kolic}, {@Podreduvanje})>=" & KolicOd & " and Sum ({@Kolic}, {@Podreduvanje})<=" & KolicDo
                oRpt.DataDefinition.GroupSelectionFormula = str
            End If
        End If

    End Sub

    ''' <summary>
    ''' Fills the stock report parameters in the same way as GrOrgEd, adding order and source-stock
    ''' selectors ("KojaNarac", "OdKojaZal") and "PrikGrPodg". Unlike GrOrgEd it has no tax flags
    ''' and sets no quantity filter. DecVoKolic is again applied last from a cleared collection.
    ''' </summary>
    Public Sub ZalihaMMO(ByVal Stavki As String, ByVal KojaCena As String, ByVal PrikUL As String, ByVal Podreduvanje As String, ByVal sPrikPakuv As String, _
                         ByVal sPrikTezina As String, ByVal sPrikVredn As String, ByVal DecVoKolic As Integer, ByVal PrikPoEdMera As String, _
                         ByVal sPrikLok As String, ByVal PrikImeArt2 As String, ByVal PrikGrPodg As String, ByVal KojaNarac As String, ByVal OdKojaZal As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then

            Dim p0 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p1 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p2 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p3 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p4 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p5 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p6 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p7 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p8 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p9 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p10 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p11 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p12 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p13 As New CrystalDecisions.Shared.ParameterDiscreteValue

            p0.Value = Stavki
            pvCollection.Add(p0)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)

            p1.Value = KojaCena
            pvCollection.Add(p1)
            oRpt.DataDefinition.ParameterFields("KojaCena").ApplyCurrentValues(pvCollection)

            p4.Value = PrikUL
            pvCollection.Add(p4)
            oRpt.DataDefinition.ParameterFields("PrikUl").ApplyCurrentValues(pvCollection)

            p2.Value = Podreduvanje
            pvCollection.Add(p2)
            oRpt.DataDefinition.ParameterFields("Podred").ApplyCurrentValues(pvCollection)

            p3.Value = sPrikPakuv
            pvCollection.Add(p3)
            oRpt.DataDefinition.ParameterFields("PrikPakuv").ApplyCurrentValues(pvCollection)

            p5.Value = sPrikTezina
            pvCollection.Add(p5)
            oRpt.DataDefinition.ParameterFields("PrikTezina").ApplyCurrentValues(pvCollection)

            p6.Value = sPrikVredn
            pvCollection.Add(p6)
            oRpt.DataDefinition.ParameterFields("PrikVredn").ApplyCurrentValues(pvCollection)

            p7.Value = sPrikLok
            pvCollection.Add(p7)
            oRpt.DataDefinition.ParameterFields("PrikLok").ApplyCurrentValues(pvCollection)

            p8.Value = PrikPoEdMera
            pvCollection.Add(p8)
            oRpt.DataDefinition.ParameterFields("PrikPoEdMera").ApplyCurrentValues(pvCollection)

            p9.Value = PrikImeArt2
            pvCollection.Add(p9)
            oRpt.DataDefinition.ParameterFields("PrikImeArt2").ApplyCurrentValues(pvCollection)

            p10.Value = PrikGrPodg
            pvCollection.Add(p10)
            oRpt.DataDefinition.ParameterFields("PrikGrPodg").ApplyCurrentValues(pvCollection)

            p11.Value = KojaNarac
            pvCollection.Add(p11)
            oRpt.DataDefinition.ParameterFields("KojaNarac").ApplyCurrentValues(pvCollection)

            p12.Value = OdKojaZal
            pvCollection.Add(p12)
            oRpt.DataDefinition.ParameterFields("OdKojaZal").ApplyCurrentValues(pvCollection)

            ' As in GrOrgEd, the collection is emptied so the Integer "DecVoKolic" is applied
            ' alone. It then stays as the only element for any later parameter call.
            pvCollection.Clear()
            p13.Value = DecVoKolic
            pvCollection.Add(p13)
            oRpt.DataDefinition.ParameterFields("DecVoKolic").ApplyCurrentValues(pvCollection)

        End If

    End Sub

    ''' <summary>
    ''' Fills the price difference report's four parameters. The names do not match the arguments
    ''' here: Danok goes to "SoDanok" and IstiDatum goes to "BrDok".
    ''' </summary>
    Public Sub IzvRazlCeni(ByVal Danok As String, ByVal SoKolicina As String, ByVal IstiDatum As String, ByVal sPrikBrFra As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then

            Dim p2 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p0 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p1 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p3 As New CrystalDecisions.Shared.ParameterDiscreteValue

            p2.Value = Danok
            pvCollection.Add(p2)
            oRpt.DataDefinition.ParameterFields("SoDanok").ApplyCurrentValues(pvCollection)

            p0.Value = SoKolicina
            pvCollection.Add(p0)
            oRpt.DataDefinition.ParameterFields("SoKolicina").ApplyCurrentValues(pvCollection)

            ' IstiDatum is stored under "BrDok"; only the parameter name in the report decides how
            ' the value is used.
            p1.Value = IstiDatum
            pvCollection.Add(p1)
            oRpt.DataDefinition.ParameterFields("BrDok").ApplyCurrentValues(pvCollection)

            p3.Value = sPrikBrFra
            pvCollection.Add(p3)
            oRpt.DataDefinition.ParameterFields("PrikBrFra").ApplyCurrentValues(pvCollection)

        End If

    End Sub

    ''' <summary>
    ''' Fills the article movement report's four display parameters. Podred is not sent as a
    ''' parameter; it only affects sorting, and only for the control view (KontrPregl = DaNe.Da).
    ''' </summary>
    Public Sub PromArtTez(ByVal Podred As String, ByVal SoStavki As String, ByVal SoPodzbirovi As String, ByVal sSamoDecProm As String, _
                          ByVal sPrikCena As String, ByVal KontrPregl As DaNe)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim p2 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p0 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p1 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p3 As New CrystalDecisions.Shared.ParameterDiscreteValue

            p2.Value = SoStavki
            pvCollection.Add(p2)
            oRpt.DataDefinition.ParameterFields("SoStavki").ApplyCurrentValues(pvCollection)

            p0.Value = SoPodzbirovi
            pvCollection.Add(p0)
            oRpt.DataDefinition.ParameterFields("SoPodzbirovi").ApplyCurrentValues(pvCollection)

            p1.Value = sSamoDecProm
            pvCollection.Add(p1)
            oRpt.DataDefinition.ParameterFields("SamoDecProm").ApplyCurrentValues(pvCollection)

            p3.Value = sPrikCena
            pvCollection.Add(p3)
            oRpt.DataDefinition.ParameterFields("PrikCena").ApplyCurrentValues(pvCollection)

            ' The sort field is only changed when KontrPregl is DaNe.Da and Podred is exactly "I".
            ' In every other case the report keeps its own first sort field. When the branch runs,
            ' the report's first table must have an "ImeArt" field and at least one sort field
            ' must already be defined, because index 0 is replaced rather than added.
            If KontrPregl = DaNe.Da Then
                If Podred = "I" Then
                    Dim sortField As CrystalDecisions.CrystalReports.Engine.FieldDefinition
                    ' The field is looked up by name on the first table (index 0) of the report's
                    ' database.
                    sortField = oRpt.Database.Tables(0).Fields("ImeArt")
                    oRpt.DataDefinition.SortFields(0).Field = sortField
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Fills the second set of article movement parameters. Podred goes to "Podr", and EdnaOrgEd
    ''' goes to a parameter of the same name. It is a separate method from PromArtTez, so a caller
    ''' that needs both sets of parameters calls both, and the values from the first remain in
    ''' pvCollection for the second.
    ''' </summary>
    Public Sub PromArtTez2(ByVal PrikVoIzv As String, ByVal sPrikGrPodg As String, ByVal Podred As String, ByVal EdnaOrgEd As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim p3 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p0 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p1 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p2 As New CrystalDecisions.Shared.ParameterDiscreteValue

            p3.Value = PrikVoIzv
            pvCollection.Add(p3)
            oRpt.DataDefinition.ParameterFields("PrikVoIzv").ApplyCurrentValues(pvCollection)

            p0.Value = sPrikGrPodg
            pvCollection.Add(p0)
            oRpt.DataDefinition.ParameterFields("PrikGrPodg").ApplyCurrentValues(pvCollection)

            ' Podred is stored under "Podr", the same name AnalNaracki and PromArt2 use.
            p1.Value = Podred
            pvCollection.Add(p1)
            oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)

            p2.Value = EdnaOrgEd
            pvCollection.Add(p2)
            oRpt.DataDefinition.ParameterFields("EdnaOrgEd").ApplyCurrentValues(pvCollection)
        End If

    End Sub

    ''' <summary>
    ''' Applies the single "PrikPoKta" flag on top of whatever values pvCollection already holds. It
    ''' is the same as PromArt3.
    ''' </summary>
    Public Sub PromArtTez3(ByVal PrikPoKta As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then

            Dim p4 As New CrystalDecisions.Shared.ParameterDiscreteValue
            p4.Value = PrikPoKta
            pvCollection.Add(p4)
            oRpt.DataDefinition.ParameterFields("PrikPoKta").ApplyCurrentValues(pvCollection)
        End If

    End Sub

    ''' <summary>
    ''' Applies the same four display parameters as PromArtTez. The Podred argument is accepted but
    ''' not used in this method, and no sort field is changed.
    ''' </summary>
    Public Sub PromArt(ByVal Podred As String, ByVal SoStavki As String, ByVal SoPodzbirovi As String, ByVal sSamoDecProm As String, ByVal sPrikCena As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim p2 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p0 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p1 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p3 As New CrystalDecisions.Shared.ParameterDiscreteValue

            p2.Value = SoStavki
            pvCollection.Add(p2)
            oRpt.DataDefinition.ParameterFields("SoStavki").ApplyCurrentValues(pvCollection)

            p0.Value = SoPodzbirovi
            pvCollection.Add(p0)
            oRpt.DataDefinition.ParameterFields("SoPodzbirovi").ApplyCurrentValues(pvCollection)

            p1.Value = sSamoDecProm
            pvCollection.Add(p1)
            oRpt.DataDefinition.ParameterFields("SamoDecProm").ApplyCurrentValues(pvCollection)

            p3.Value = sPrikCena
            pvCollection.Add(p3)
            oRpt.DataDefinition.ParameterFields("PrikCena").ApplyCurrentValues(pvCollection)
        End If

    End Sub

    ''' <summary>
    ''' Like PromArtTez2, but instead of "EdnaOrgEd" it sets two text parameters, "Opis1" and
    ''' "Opis2", and Podred again goes to "Podr".
    ''' </summary>
    Public Sub PromArt2(ByVal PrikVoIzv As String, ByVal sPrikGrPodg As String, ByVal Podred As String, ByVal Opis1 As String, ByVal Opis2 As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim p3 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p0 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p1 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p2 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p4 As New CrystalDecisions.Shared.ParameterDiscreteValue

            p3.Value = PrikVoIzv
            pvCollection.Add(p3)
            oRpt.DataDefinition.ParameterFields("PrikVoIzv").ApplyCurrentValues(pvCollection)

            p0.Value = sPrikGrPodg
            pvCollection.Add(p0)
            oRpt.DataDefinition.ParameterFields("PrikGrPodg").ApplyCurrentValues(pvCollection)

            p1.Value = Podred
            pvCollection.Add(p1)
            oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)

            p2.Value = Opis1
            pvCollection.Add(p2)
            oRpt.DataDefinition.ParameterFields("Opis1").ApplyCurrentValues(pvCollection)

            p4.Value = Opis2
            pvCollection.Add(p4)
            oRpt.DataDefinition.ParameterFields("Opis2").ApplyCurrentValues(pvCollection)
        End If

    End Sub

    ''' <summary>
    ''' Sets only "PrikPoKta", with the values left in pvCollection before this call still in front
    ''' of the new one.
    ''' </summary>
    Public Sub PromArt3(ByVal PrikPoKta As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then

            Dim p4 As New CrystalDecisions.Shared.ParameterDiscreteValue
            p4.Value = PrikPoKta
            pvCollection.Add(p4)
            oRpt.DataDefinition.ParameterFields("PrikPoKta").ApplyCurrentValues(pvCollection)
        End If

    End Sub

    ''' <summary>
    ''' Applies the Integer EdnoZal as the "EdnoZal" parameter. This is one of the three places in
    ''' this file where pvCollection is emptied first.
    ''' </summary>
    Public Sub PromArt4(ByVal EdnoZal As Integer)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then

            Dim p4 As New CrystalDecisions.Shared.ParameterDiscreteValue


            ' Clearing means the parameter gets exactly one value, for example [5] for EdnoZal =
            ' 5, whatever earlier calls added. That single value then stays in the collection for
            ' any later call.
            pvCollection.Clear()
            p4.Value = EdnoZal
            pvCollection.Add(p4)
            oRpt.DataDefinition.ParameterFields("EdnoZal").ApplyCurrentValues(pvCollection)
        End If

    End Sub

End Class
