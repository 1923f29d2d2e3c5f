' Passes the options chosen for stock and material-document reports into a loaded Crystal Reports
' document, both as discrete parameter values and as record or group selection formulas. Every
' public method acts only when the inherited sOutput is "E", "P" or "XLS"; for any other output it
' returns without touching the report. Each option is wrapped in a ParameterDiscreteValue, added
' to the inherited pvCollection and applied through oRpt.DataDefinition to the parameter field of
' the quoted name, so oRpt must already hold a report that defines those fields. Quantity and
' amount bounds arrive as strings and are spliced into formula text, and the private FormSelectFla
' builds the amount condition used by AnalMatDok.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class IzvPreglMater : Inherits IzvPreglOpst

    Public Sub TekZal(ByVal Stavki As String, ByVal Danok As String, ByVal sPrikPakuv As String, _
    ByVal sPrikTezina As String, ByVal sKojaCena As String, ByVal DalieSoDanok As String, ByVal sPrikVredn As String, ByVal PrikPoEdMera As String, _
    ByVal PrikUL As String, ByVal PrikLok As String, ByVal PrikImeArt2 As String, ByVal sGrpBy As String, ByVal KolicOd As String, ByVal KolicDo As String, ByVal PrikAltSifra As String)
        ' Popolnuvanje na glavnite parametri
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            ' tekovni parametri
            Dim PSoDanok As New ParameterDiscreteValue
            Dim PStavki As New ParameterDiscreteValue
            Dim PPrikPakuv As New ParameterDiscreteValue
            Dim PPrikTezina As New ParameterDiscreteValue
            Dim Pcena As New ParameterDiscreteValue
            Dim PprikVredn As New ParameterDiscreteValue
            Dim PPrikPoEdMera As New ParameterDiscreteValue
            Dim PPrikUL As New ParameterDiscreteValue
            Dim PprikImeArt2 As New ParameterDiscreteValue
            Dim PprikLok As New ParameterDiscreteValue
            Dim pDalieSoDanok As New ParameterDiscreteValue
            Dim pGrpBy As New ParameterDiscreteValue
            Dim PPrikAltSifra As New ParameterDiscreteValue

            ' An empty bound is replaced by a very large negative or positive literal, so the
            ' formula below is always a closed range; for example KolicOd "5" and KolicDo "" give
            ' "{@Vl-Iz}>=5 and {@Vl-Iz}<=9999999999999999999.99". Non-empty bounds are inserted as
            ' they are, so they must be numeric literals that the Crystal formula language
            ' accepts.
            If KolicOd = "" Then KolicOd = "-9999999999999999999.99"
            If KolicDo = "" Then KolicDo = "9999999999999999999.99"


            ' Every option below follows the same three steps: set the discrete value, add it to
            ' pvCollection, then apply the collection to the field named in quotes, which has to
            ' exist in the loaded report.
            PSoDanok.Value = Danok
            pvCollection.Add(PSoDanok)
            oRpt.DataDefinition.ParameterFields("SoDanok").ApplyCurrentValues(pvCollection)

            PStavki.Value = Stavki
            pvCollection.Add(PStavki)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)

            PPrikPakuv.Value = sPrikPakuv
            pvCollection.Add(PPrikPakuv)
            oRpt.DataDefinition.ParameterFields("PrikPakuv").ApplyCurrentValues(pvCollection)

            PPrikTezina.Value = sPrikTezina
            pvCollection.Add(PPrikTezina)
            oRpt.DataDefinition.ParameterFields("PrikTezina").ApplyCurrentValues(pvCollection)

            Pcena.Value = sKojaCena
            pvCollection.Add(Pcena)
            oRpt.DataDefinition.ParameterFields("KojaCena").ApplyCurrentValues(pvCollection)

            pDalieSoDanok.Value = DalieSoDanok
            pvCollection.Add(pDalieSoDanok)
            oRpt.DataDefinition.ParameterFields("DalieSoDanok").ApplyCurrentValues(pvCollection)

            PprikVredn.Value = sPrikVredn
            pvCollection.Add(PprikVredn)
            oRpt.DataDefinition.ParameterFields("PrikVredn").ApplyCurrentValues(pvCollection)

            PPrikPoEdMera.Value = PrikPoEdMera
            pvCollection.Add(PPrikPoEdMera)
            oRpt.DataDefinition.ParameterFields("PrikPoEdMera").ApplyCurrentValues(pvCollection)

            PPrikUL.Value = PrikUL
            pvCollection.Add(PPrikUL)
            oRpt.DataDefinition.ParameterFields("PrikUL").ApplyCurrentValues(pvCollection)

            PprikLok.Value = PrikLok
            pvCollection.Add(PprikLok)
            oRpt.DataDefinition.ParameterFields("PrikLok").ApplyCurrentValues(pvCollection)

            PprikImeArt2.Value = PrikImeArt2
            pvCollection.Add(PprikImeArt2)
            oRpt.DataDefinition.ParameterFields("PrikImeArt2").ApplyCurrentValues(pvCollection)

            pGrpBy.Value = sGrpBy
            pvCollection.Add(pGrpBy)
            oRpt.DataDefinition.ParameterFields("GrpBy").ApplyCurrentValues(pvCollection)

            PPrikAltSifra.Value = PrikAltSifra
            pvCollection.Add(PPrikAltSifra)
            oRpt.DataDefinition.ParameterFields("PrikAltSifra").ApplyCurrentValues(pvCollection)

            ' This test runs after the empty-string defaults, so an empty KolicOd still produces a
            ' full-range filter; only the literal "ne" leaves the report's current
            ' RecordSelectionFormula as it was.
            If KolicOd <> "ne" Then
                Dim sFla As String = ""
                sFla = "{@Vl-Iz}>=" & KolicOd & " and {@Vl-Iz}<=" & KolicDo
                oRpt.DataDefinition.RecordSelectionFormula = sFla
            End If

        End If
    End Sub

    ''' <summary>
    ''' Stock-on-date variant: fills thirteen parameters, putting the items flag under "SoStavki"
    ''' rather than "Stavki" and adding Podred and PrikVredProm, then chooses the kind of quantity
    ''' filter from the report name passed in sImeRep.
    ''' </summary>
    Public Sub ZalDat(ByVal SoStavki As String, ByVal sPrikPakuv As String, ByVal sPrikTezina As String, ByVal sKojaCena As String, _
    ByVal DalieSoDanok As String, ByVal SoDanok As String, ByVal Podred As String, _
    ByVal PrikPoEdMera As String, ByVal PrikUL As String, ByVal PrikVredn As String, _
    ByVal sPrikLok As String, ByVal PrikImeArt2 As String, ByVal KolicOd As String, ByVal KolicDo As String, ByVal sImeRep As String, ByVal PrikVredProm As String)
        ' Popolnuvanje na glavnite parametri
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            ' tekovni parametri
            Dim PSoDanok As New ParameterDiscreteValue
            Dim PStavki As New ParameterDiscreteValue
            Dim PPrikPakuv As New ParameterDiscreteValue
            Dim PPrikTezina As New ParameterDiscreteValue
            Dim Pcena As New ParameterDiscreteValue
            Dim PprikVredn As New ParameterDiscreteValue
            Dim PPrikPoEdMera As New ParameterDiscreteValue
            Dim PPrikUL As New ParameterDiscreteValue
            Dim PprikImeArt2 As New ParameterDiscreteValue
            Dim PprikLok As New ParameterDiscreteValue
            Dim pDalieSoDanok As New ParameterDiscreteValue
            Dim pPodred As New ParameterDiscreteValue
            Dim pPrVredPr As New ParameterDiscreteValue

            ' Same open-bound defaults as in TekZal, but there is no "ne" escape here, so a range
            ' filter is built whenever sImeRep names one of the three reports handled below.
            If KolicOd = "" Then KolicOd = "-9999999999999999999.99"
            If KolicDo = "" Then KolicDo = "9999999999999999999.99"


            ' The SoDanok argument, not DalieSoDanok, feeds the "SoDanok" field; DalieSoDanok gets
            ' its own field further down.
            PSoDanok.Value = SoDanok
            pvCollection.Add(PSoDanok)
            oRpt.DataDefinition.ParameterFields("SoDanok").ApplyCurrentValues(pvCollection)

            PStavki.Value = SoStavki
            pvCollection.Add(PStavki)
            oRpt.DataDefinition.ParameterFields("SoStavki").ApplyCurrentValues(pvCollection)

            PPrikPakuv.Value = sPrikPakuv
            pvCollection.Add(PPrikPakuv)
            oRpt.DataDefinition.ParameterFields("PrikPakuv").ApplyCurrentValues(pvCollection)

            PPrikTezina.Value = sPrikTezina
            pvCollection.Add(PPrikTezina)
            oRpt.DataDefinition.ParameterFields("PrikTezina").ApplyCurrentValues(pvCollection)

            Pcena.Value = sKojaCena
            pvCollection.Add(Pcena)
            oRpt.DataDefinition.ParameterFields("KojaCena").ApplyCurrentValues(pvCollection)

            pDalieSoDanok.Value = DalieSoDanok
            pvCollection.Add(pDalieSoDanok)
            oRpt.DataDefinition.ParameterFields("DalieSoDanok").ApplyCurrentValues(pvCollection)

            pPodred.Value = Podred
            pvCollection.Add(pPodred)
            oRpt.DataDefinition.ParameterFields("Podred").ApplyCurrentValues(pvCollection)

            PPrikPoEdMera.Value = PrikPoEdMera
            pvCollection.Add(PPrikPoEdMera)
            oRpt.DataDefinition.ParameterFields("PrikPoEdMera").ApplyCurrentValues(pvCollection)

            PPrikUL.Value = PrikUL
            pvCollection.Add(PPrikUL)
            oRpt.DataDefinition.ParameterFields("PrikUL").ApplyCurrentValues(pvCollection)

            PprikVredn.Value = PrikVredn
            pvCollection.Add(PprikVredn)
            oRpt.DataDefinition.ParameterFields("PrikVredn").ApplyCurrentValues(pvCollection)

            pPrVredPr.Value = PrikVredProm
            pvCollection.Add(pPrVredPr)
            oRpt.DataDefinition.ParameterFields("PrikVredProm").ApplyCurrentValues(pvCollection)

            PprikLok.Value = sPrikLok
            pvCollection.Add(PprikLok)
            oRpt.DataDefinition.ParameterFields("PrikLok").ApplyCurrentValues(pvCollection)

            PprikImeArt2.Value = PrikImeArt2
            pvCollection.Add(PprikImeArt2)
            oRpt.DataDefinition.ParameterFields("PrikImeArt2").ApplyCurrentValues(pvCollection)

            ' sImeRep must equal one of the three report names exactly; any other name sets
            ' neither selection formula, so the report keeps whatever filtering it already had.
            Dim sFla As String = ""
            If sImeRep = "crZalNaDatum" Then
                ' For crZalNaDatum the range tests group totals: a {@Podred} group is kept when
                ' the sum of {@Vl-Iz} over it lies in the bounds, so with bounds 0 and 100 a group
                ' whose records total 150 is dropped even if each record is below 100.
                sFla = "Sum ({@Vl-Iz}, {@Podred})>=" & KolicOd & " and Sum ({@Vl-Iz}, {@Podred})<=" & KolicDo
                oRpt.DataDefinition.GroupSelectionFormula = sFla
            ElseIf sImeRep = "crZalNaDatumBezVredn" Then
                ' For crZalNaDatumBezVredn the same bounds test each record's {@Vl-Iz} directly,
                ' as in TekZal, rather than a group sum.
                sFla = "{@Vl-Iz}>=" & KolicOd & " and {@Vl-Iz}<=" & KolicDo
                oRpt.DataDefinition.RecordSelectionFormula = sFla
            ElseIf sImeRep = "crZalNaDatumPoArt" Then
                ' For crZalNaDatumPoArt the total is taken over the {@GroupBy} group instead of
                ' {@Podred}, with the same inclusive bounds.
                sFla = "Sum ({@Vl-Iz}, {@GroupBy})>=" & KolicOd & " and Sum ({@Vl-Iz}, {@GroupBy})<=" & KolicDo
                oRpt.DataDefinition.GroupSelectionFormula = sFla
            End If
        End If

    End Sub

    Public Sub ZalDveBazi(ByVal SoStavki As String, ByVal sPrikPakuv As String, ByVal sPrikTezina As String, ByVal sKojaCena As String, _
    ByVal DalieSoDanok As String, ByVal SoDanok As String, ByVal Podred As String, _
    ByVal PrikPoEdMera As String, ByVal PrikUL As String, ByVal PrikVredn As String, _
    ByVal sPrikLok As String, ByVal PrikImeArt2 As String, ByVal KolicOd As String, ByVal KolicDo As String, ByVal sImeRep As String, _
    ByVal sPocSo As String, ByVal sPrikZaedno As String, ByVal KojaZal As String)
        ' Popolnuvanje na glavnite parametri
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            ' tekovni parametri
            Dim PSoDanok As New ParameterDiscreteValue
            Dim PStavki As New ParameterDiscreteValue
            Dim PPrikPakuv As New ParameterDiscreteValue
            Dim PPrikTezina As New ParameterDiscreteValue
            Dim Pcena As New ParameterDiscreteValue
            Dim PprikVredn As New ParameterDiscreteValue
            Dim PPrikPoEdMera As New ParameterDiscreteValue
            Dim PPrikUL As New ParameterDiscreteValue
            Dim PprikImeArt2 As New ParameterDiscreteValue
            Dim PprikLok As New ParameterDiscreteValue
            Dim pDalieSoDanok As New ParameterDiscreteValue
            Dim pPodred As New ParameterDiscreteValue
            Dim pPocSo As New ParameterDiscreteValue
            Dim pPrikZaedno As New ParameterDiscreteValue
            ' Comparison used when KojaZal is not empty but is none of "S", "N" or "P": only
            ' groups whose total is exactly zero are kept.
            Dim sZnak As String = "=0"

            ' The three tests compare against distinct letters, so at most one of them replaces
            ' the default: "S" keeps non-zero totals, "N" negative ones and "P" positive ones.
            If KojaZal = "S" Then sZnak = "<>0"
            If KojaZal = "N" Then sZnak = "<0"
            If KojaZal = "P" Then sZnak = ">0"

            PSoDanok.Value = SoDanok
            pvCollection.Add(PSoDanok)
            oRpt.DataDefinition.ParameterFields("SoDanok").ApplyCurrentValues(pvCollection)

            PStavki.Value = SoStavki
            pvCollection.Add(PStavki)
            oRpt.DataDefinition.ParameterFields("SoStavki").ApplyCurrentValues(pvCollection)

            PPrikPakuv.Value = sPrikPakuv
            pvCollection.Add(PPrikPakuv)
            oRpt.DataDefinition.ParameterFields("PrikPakuv").ApplyCurrentValues(pvCollection)

            PPrikTezina.Value = sPrikTezina
            pvCollection.Add(PPrikTezina)
            oRpt.DataDefinition.ParameterFields("PrikTezina").ApplyCurrentValues(pvCollection)

            Pcena.Value = sKojaCena
            pvCollection.Add(Pcena)
            oRpt.DataDefinition.ParameterFields("KojaCena").ApplyCurrentValues(pvCollection)

            pDalieSoDanok.Value = DalieSoDanok
            pvCollection.Add(pDalieSoDanok)
            oRpt.DataDefinition.ParameterFields("DalieSoDanok").ApplyCurrentValues(pvCollection)

            pPodred.Value = Podred
            pvCollection.Add(pPodred)
            oRpt.DataDefinition.ParameterFields("Podred").ApplyCurrentValues(pvCollection)

            PPrikPoEdMera.Value = PrikPoEdMera
            pvCollection.Add(PPrikPoEdMera)
            oRpt.DataDefinition.ParameterFields("PrikPoEdMera").ApplyCurrentValues(pvCollection)

            PPrikUL.Value = PrikUL
            pvCollection.Add(PPrikUL)
            oRpt.DataDefinition.ParameterFields("PrikUL").ApplyCurrentValues(pvCollection)

            PprikVredn.Value = PrikVredn
            pvCollection.Add(PprikVredn)
            oRpt.DataDefinition.ParameterFields("PrikVredn").ApplyCurrentValues(pvCollection)

            PprikLok.Value = sPrikLok
            pvCollection.Add(PprikLok)
            oRpt.DataDefinition.ParameterFields("PrikLok").ApplyCurrentValues(pvCollection)

            PprikImeArt2.Value = PrikImeArt2
            pvCollection.Add(PprikImeArt2)
            oRpt.DataDefinition.ParameterFields("PrikImeArt2").ApplyCurrentValues(pvCollection)

            ' The sPocSo argument is applied to the field named "SoGrPodg", not to a field named
            ' after the argument.
            pPocSo.Value = sPocSo
            pvCollection.Add(pPocSo)
            oRpt.DataDefinition.ParameterFields("SoGrPodg").ApplyCurrentValues(pvCollection)

            pPrikZaedno.Value = sPrikZaedno
            pvCollection.Add(pPrikZaedno)
            oRpt.DataDefinition.ParameterFields("PrikZaedno").ApplyCurrentValues(pvCollection)


            ' Example: KojaZal "N" gives the group formula "Sum ({@Vl-Iz}, {@Artikal})<0"; an
            ' empty KojaZal sets no group formula at all, leaving the report's existing one in
            ' place.
            If KojaZal <> "" Then
                Dim sFla As String = ""
                sFla = "Sum ({@Vl-Iz}, {@Artikal})" & sZnak
                oRpt.DataDefinition.GroupSelectionFormula = sFla
            End If

        End If
    End Sub

    ''' <summary>
    ''' Sets the "SoDanok" and "Stavki" parameters of a single report, taking the value for "Stavki"
    ''' from the Cena argument.
    ''' </summary>
    Public Sub BlanpopLst(ByVal Cena As String, ByVal Danok As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pStavki As New ParameterDiscreteValue
            Dim PSoDanok As New ParameterDiscreteValue

            PSoDanok.Value = Danok
            pvCollection.Add(PSoDanok)
            oRpt.DataDefinition.ParameterFields("SoDanok").ApplyCurrentValues(pvCollection)

            ' Cena is applied after the tax flag, in the same add-then-apply pattern as the other
            ' setters.
            pStavki.Value = Cena
            pvCollection.Add(pStavki)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)

        End If
    End Sub

    ''' <summary>
    ''' Copies the two texts unchanged into the "TekstLevo" and "TekstDesno" parameters; nothing is
    ''' checked or trimmed on the way.
    ''' </summary>
    Public Sub TekstLevoDesno(ByVal TekstLevo As String, ByVal TekstDesno As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pTekstLevo As New ParameterDiscreteValue
            Dim pTekstDesno As New ParameterDiscreteValue
            pTekstLevo.Value = TekstLevo
            pvCollection.Add(pTekstLevo)
            oRpt.DataDefinition.ParameterFields("TekstLevo").ApplyCurrentValues(pvCollection)

            pTekstDesno.Value = TekstDesno
            pvCollection.Add(pTekstDesno)
            oRpt.DataDefinition.ParameterFields("TekstDesno").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Sets only the "ImaOrgEd" parameter from the given string.
    ''' </summary>
    Public Sub SpAmb(ByVal ImaOrgEd As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then

            Dim pimaOrgEd As New ParameterDiscreteValue

            pimaOrgEd.Value = ImaOrgEd
            pvCollection.Add(pimaOrgEd)
            oRpt.DataDefinition.ParameterFields("ImaOrgEd").ApplyCurrentValues(pvCollection)

        End If

    End Sub

    ''' <summary>
    ''' Sets only the "IminjaPod" parameter from the given string.
    ''' </summary>
    Public Sub OpstiUslovi(ByVal IminjaPod As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pIminjaPod As New ParameterDiscreteValue

            pIminjaPod.Value = IminjaPod
            pvCollection.Add(pIminjaPod)
            oRpt.DataDefinition.ParameterFields("IminjaPod").ApplyCurrentValues(pvCollection)
        End If

    End Sub

    ''' <summary>
    ''' Sets only the "PrikOpis" parameter from the given string.
    ''' </summary>
    Public Sub PrikOpis(ByVal PrikOp As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim PPrikOpis As New ParameterDiscreteValue

            PPrikOpis.Value = PrikOp
            pvCollection.Add(PPrikOpis)
            oRpt.DataDefinition.ParameterFields("PrikOpis").ApplyCurrentValues(pvCollection)
        End If

    End Sub

    ''' <summary>
    ''' Sets "KojaCena" from Cena first, then "Stavki" from Stavki, for reports that need just those
    ''' two options.
    ''' </summary>
    Public Sub BrandZal(ByVal Stavki As String, ByVal Cena As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pStavki As New ParameterDiscreteValue
            Dim PCena As New ParameterDiscreteValue

            PCena.Value = Cena
            pvCollection.Add(PCena)
            oRpt.DataDefinition.ParameterFields("KojaCena").ApplyCurrentValues(pvCollection)

            pStavki.Value = Stavki
            pvCollection.Add(pStavki)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)

        End If


    End Sub

    ''' <summary>
    ''' Sets only the "Stavki" parameter.
    ''' </summary>
    Public Sub SamoStavki(ByVal Stavki As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pStavki As New ParameterDiscreteValue

            pStavki.Value = Stavki
            pvCollection.Add(pStavki)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)

        End If


    End Sub

    ''' <summary>
    ''' Writes the tax flag to a field named "Danok", whereas the other methods here use "SoDanok"
    ''' and AnalMatDok uses "danok", so this setter suits only reports that define a "Danok" field.
    ''' </summary>
    Public Sub Danok(ByVal SoDanok As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim PSoDanok As New ParameterDiscreteValue

            PSoDanok.Value = SoDanok
            pvCollection.Add(PSoDanok)
            oRpt.DataDefinition.ParameterFields("Danok").ApplyCurrentValues(pvCollection)

        End If

    End Sub

    ''' <summary>
    ''' Sets only the "BezOdbRabat" parameter from the given string.
    ''' </summary>
    Public Sub AMDBezOdbRabat(ByVal sBezOdbRabat As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pBezOdbRabat As New ParameterDiscreteValue

            pBezOdbRabat.Value = sBezOdbRabat
            pvCollection.Add(pBezOdbRabat)
            oRpt.DataDefinition.ParameterFields("BezOdbRabat").ApplyCurrentValues(pvCollection)

        End If
    End Sub

    ''' <summary>
    ''' Fills ten parameters of the material-document analysis report and, for every report kind
    ''' except KakovReport.Zbiren, sets a record selection formula that limits an amount formula
    ''' field to the IznosOd to Iznosdo range.
    ''' </summary>
    Public Sub AnalMatDok(ByVal Danok As String, ByVal Stavki As String, ByVal OrgEd As String, ByVal BrNal As String, ByVal PrikPoPodg As String, ByVal PrikDatDosp As String, _
        ByVal AMDStavr As String, ByVal GroupBy As String, ByVal sKakovRep As KakovReport, ByVal IznosOd As String, ByVal Iznosdo As String, ByVal PoToc200 As DaNe, ByVal SamoFisc As String, ByVal Podr As String, ByVal sFinRazl As String)
        'Popolnuvanje vo crystal raportot
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            'Na crystal raportot mu se dava vrednost
            Dim pDanok As New ParameterDiscreteValue
            Dim PStavki As New ParameterDiscreteValue
            Dim POrgEd As New ParameterDiscreteValue
            Dim PBrNal As New ParameterDiscreteValue
            Dim PPrikPoPodg As New ParameterDiscreteValue
            Dim PPrikDatDosp As New ParameterDiscreteValue
            Dim PGroupBy As New ParameterDiscreteValue
            Dim pSamoFisc As New ParameterDiscreteValue
            Dim pPodr As New ParameterDiscreteValue
            Dim pPrikFinRazl As New ParameterDiscreteValue

            ' The tax flag goes to the field spelled "danok" here.
            pDanok.Value = Danok
            pvCollection.Add(pDanok)
            oRpt.DataDefinition.ParameterFields("danok").ApplyCurrentValues(pvCollection)

            PStavki.Value = Stavki
            pvCollection.Add(PStavki)
            ' The Stavki argument is applied to the field named "DaliSub".
            oRpt.DataDefinition.ParameterFields("DaliSub").ApplyCurrentValues(pvCollection)

            POrgEd.Value = OrgEd
            pvCollection.Add(POrgEd)
            oRpt.DataDefinition.ParameterFields("OrgEd").ApplyCurrentValues(pvCollection)

            PBrNal.Value = BrNal
            pvCollection.Add(PBrNal)
            oRpt.DataDefinition.ParameterFields("BrNal").ApplyCurrentValues(pvCollection)

            PPrikPoPodg.Value = PrikPoPodg
            pvCollection.Add(PPrikPoPodg)
            oRpt.DataDefinition.ParameterFields("PrikPoPodg").ApplyCurrentValues(pvCollection)

            PPrikDatDosp.Value = PrikDatDosp
            pvCollection.Add(PPrikDatDosp)
            oRpt.DataDefinition.ParameterFields("PrikDatDosp").ApplyCurrentValues(pvCollection)

            PGroupBy.Value = GroupBy
            pvCollection.Add(PGroupBy)
            oRpt.DataDefinition.ParameterFields("GroupBy").ApplyCurrentValues(pvCollection)

            pSamoFisc.Value = SamoFisc
            pvCollection.Add(pSamoFisc)
            oRpt.DataDefinition.ParameterFields("SamoFisc").ApplyCurrentValues(pvCollection)

            pPodr.Value = Podr
            pvCollection.Add(pPodr)
            oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)

            pPrikFinRazl.Value = sFinRazl
            pvCollection.Add(pPrikFinRazl)
            oRpt.DataDefinition.ParameterFields("PrikFinRazl").ApplyCurrentValues(pvCollection)

            ' Zbiren reports get no record selection formula from this method, so the amount
            ' bounds have no effect on them.
            If sKakovRep <> KakovReport.Zbiren Then
                Dim sFla As String = ""
                Dim PoKupDolzi As String = "{@KupDolzi}"
                Dim PoDokCena As String = "{@PoDokCena}"
                ' PoToc200 equal to DaNe.Da filters on the {@KupDolzi} formula; any other value
                ' filters on {@PoDokCena}.
                If PoToc200 = DaNe.Da Then
                    sFla = FormSelectFla(sFla, IznosOd, Iznosdo, PoKupDolzi)
                Else
                    sFla = FormSelectFla(sFla, IznosOd, Iznosdo, PoDokCena)
                End If
                ' FormSelectFla is always given an empty starting formula, so when both amounts
                ' are empty it returns an empty string, and that empty string is what gets
                ' assigned here.
                oRpt.DataDefinition.RecordSelectionFormula = sFla
            End If
        End If
    End Sub

    Private Function FormSelectFla(ByVal Fla As String, ByVal IznOd As String, _
       ByVal IznDo As String, ByVal ImePole As String) As String
        ' funkcija za formiranje na florma za soodvetiot iznos
        If IznOd = "" And IznDo = "" Then
            ' With neither bound given there is nothing to add, so Fla comes back unchanged.
            FormSelectFla = Fla
        Else
            ' When Fla is empty the return value is still Nothing at this point; VB string
            ' concatenation treats Nothing as an empty string, so the += below yields just the
            ' condition.
            If Fla <> "" Then
                FormSelectFla = Fla & " and "
            End If
            If IznOd <> "" Or IznDo <> "" Then
                If IznOd = "" And IznDo <> "" Then
                    ' Only an upper bound was given: a single inclusive comparison, written with a
                    ' space after "<=", for example "{@KupDolzi}<= 500".
                    FormSelectFla += ImePole & "<= " & IznDo
                Else
                    If IznOd <> "" And IznDo = "" Then
                        ' Only a lower bound was given: a single inclusive comparison, with a
                        ' space after ">=".
                        FormSelectFla += ImePole & ">= " & IznOd
                    Else
                        ' Both bounds were given: an inclusive range on the same field, with no
                        ' spaces around the operators.
                        FormSelectFla += ImePole & ">=" & IznOd & _
                        " and " & ImePole & "<=" & IznDo
                    End If
                End If
            End If
        End If
    End Function

End Class
