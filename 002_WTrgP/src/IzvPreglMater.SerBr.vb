' Passes report options chosen by the user into the inherited Crystal Reports document oRpt before
' it is exported, printed or sent to Excel. Each public method serves one report layout: it wraps
' its arguments in ParameterDiscreteValue objects and applies them to parameters named in that
' report. Every method acts only when the inherited sOutput is "E", "P" or "XLS", except that
' Opis3456 also handles "G" by writing text into a grid. The inherited pvCollection is shared
' state: each method adds to it and applies the whole collection to a parameter, and only some
' methods clear it first, so what a parameter receives can depend on earlier calls. ZalSoSerBr and
' PodrSortDir also change the report's record selection formula and first sort field.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient
Imports System.Drawing.Printing


Partial Public Class IzvPreglMater
    Inherits IzvPreglOpst

    ''' <summary>
    ''' Sends up to four description texts either into report parameters Opis3 to Opis6 or, for grid
    ''' output, into the grid through DodajOpisVoGrid. Each text is trimmed before use, so a Nothing
    ''' argument raises a NullReferenceException on both paths. For any other sOutput the method
    ''' does nothing.
    ''' </summary>
    Public Sub Opis3456(ByVal Opis3 As String, ByVal Opis4 As String, ByVal Opis5 As String, ByVal Opis6 As String)
        ' pvCollection is not cleared here, so each ApplyCurrentValues call receives the
        ' collection with every value added before it, both earlier in this method and by earlier
        ' calls.
        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then
            Dim PVOpis3 As New ParameterDiscreteValue
            Dim PVOpis4 As New ParameterDiscreteValue
            Dim PVOpis5 As New ParameterDiscreteValue
            Dim PVOpis6 As New ParameterDiscreteValue

            PVOpis3.Value = Opis3.Trim
            pvCollection.Add(PVOpis3)
            Me.oRpt.DataDefinition.ParameterFields("Opis3").ApplyCurrentValues(pvCollection)

            PVOpis4.Value = Opis4.Trim
            pvCollection.Add(PVOpis4)
            Me.oRpt.DataDefinition.ParameterFields("Opis4").ApplyCurrentValues(pvCollection)

            PVOpis5.Value = Opis5.Trim
            pvCollection.Add(PVOpis5)
            Me.oRpt.DataDefinition.ParameterFields("Opis5").ApplyCurrentValues(pvCollection)

            PVOpis6.Value = Opis6.Trim
            pvCollection.Add(PVOpis6)
            Me.oRpt.DataDefinition.ParameterFields("Opis6").ApplyCurrentValues(pvCollection)

        ElseIf (sOutput = "G") Then
            ' On the grid path, texts that are empty or only whitespace are skipped. Other texts
            ' are split on vbNewLine, so "a" & vbNewLine & "b" becomes two entries. Opis3 and
            ' Opis4 are passed with "K", and Opis5 and Opis6 with "A".
            If (Opis3.Trim <> "") Then
                DodajOpisVoGrid(Split(Opis3.Trim, vbNewLine), "K", DaNe.Ne)
            End If

            If (Opis4.Trim <> "") Then
                DodajOpisVoGrid(Split(Opis4.Trim, vbNewLine), "K", DaNe.Ne)
            End If

            If (Opis5.Trim <> "") Then
                DodajOpisVoGrid(Split(Opis5.Trim, vbNewLine), "A", DaNe.Ne)
            End If

            If (Opis6.Trim <> "") Then
                DodajOpisVoGrid(Split(Opis6.Trim, vbNewLine), "A", DaNe.Ne)
            End If

        End If
    End Sub

    Public Sub ZalSoSerBr(ByVal Stavki As String, ByVal Danok As String, ByVal sPrikLok As String, ByVal sKojaCena As String, ByVal DalieSoDanok As String, ByVal KolicOd As String, ByVal KolicDo As String, ByVal Podred As String)
        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then
            Dim PVSoStavki As New ParameterDiscreteValue
            Dim PVSoDanok As ParameterDiscreteValue
            Dim PVPrikLok As ParameterDiscreteValue
            Dim PVKojaCena As ParameterDiscreteValue
            Dim PVDalieSoDanok As ParameterDiscreteValue
            Dim PVPodred As ParameterDiscreteValue

            PVSoDanok = New ParameterDiscreteValue
            PVPrikLok = New ParameterDiscreteValue
            PVKojaCena = New ParameterDiscreteValue
            PVDalieSoDanok = New ParameterDiscreteValue
            PVPodred = New ParameterDiscreteValue

            ' Only an exactly empty bound is widened. With KolicOd "" and KolicDo "50", the range
            ' becomes -9999999999999999999.99 to 50, so a filter with one side open still works. A
            ' bound made of spaces is not replaced and goes into the formula as it is.
            If (KolicOd = "") Then KolicOd = "-9999999999999999999.99"
            If (KolicDo = "") Then KolicDo = "9999999999999999999.99"

            PVSoDanok.Value = Danok
            pvCollection.Add(PVSoDanok)
            oRpt.DataDefinition.ParameterFields("SoDanok").ApplyCurrentValues(pvCollection)

            ' Stavki is added to pvCollection after SoDanok, so the order of these blocks decides
            ' which values are already in the collection at each apply.
            PVSoStavki.Value = Stavki
            pvCollection.Add(PVSoStavki)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)

            PVPrikLok.Value = sPrikLok
            pvCollection.Add(PVPrikLok)
            oRpt.DataDefinition.ParameterFields("PrikLok").ApplyCurrentValues(pvCollection)

            PVKojaCena.Value = sKojaCena
            pvCollection.Add(PVKojaCena)
            oRpt.DataDefinition.ParameterFields("KojaCena").ApplyCurrentValues(pvCollection)

            PVDalieSoDanok.Value = DalieSoDanok
            pvCollection.Add(PVDalieSoDanok)
            oRpt.DataDefinition.ParameterFields("DalieSoDanok").ApplyCurrentValues(pvCollection)

            PVPodred.Value = Podred
            pvCollection.Add(PVPodred)
            Me.oRpt.DataDefinition.ParameterFields("Podred").ApplyCurrentValues(pvCollection)

            ' The bounds are joined into the formula text. For example, KolicOd "10" with an empty
            ' KolicDo gives "{@Vl-Iz}>=10 and {@Vl-Iz}<=9999999999999999999.99". Each bound must
            ' therefore read as a Crystal numeric literal.
            Dim sVlIzFilter As String = ""
            sVlIzFilter = "{@Vl-Iz}>=" & KolicOd & " and {@Vl-Iz}<=" & KolicDo

            ' Assigning the formula replaces any record selection formula the report already had,
            ' rather than adding to it.
            Me.oRpt.DataDefinition.RecordSelectionFormula = sVlIzFilter
        End If
    End Sub

    ''' <summary>
    ''' Applies the item flag to parameter Stavki and the ordering value to Podred. For grid output
    ''' or any other non-report output, nothing happens.
    ''' </summary>
    Public Sub PromArtSerBr(Podred As String, ByVal SoStavki As String)
        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then
            Dim PVSoStavki As New ParameterDiscreteValue
            Dim PVPodred As ParameterDiscreteValue

            PVPodred = New ParameterDiscreteValue

            PVSoStavki.Value = SoStavki
            pvCollection.Add(PVSoStavki)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)

            PVPodred.Value = Podred
            pvCollection.Add(PVPodred)
            Me.oRpt.DataDefinition.ParameterFields("Podred").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Takes the same two values as PromArtSerBr, but in the opposite argument order. The ordering
    ''' value goes to the parameter named Podr rather than Podred, so the target report must define
    ''' Podr.
    ''' </summary>
    Public Sub OdjavaSerBr(ByVal SoStavki As String, ByVal Podred As String)

        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then
            Dim PVSoStavki As New ParameterDiscreteValue
            Dim PVPodred As ParameterDiscreteValue

            PVPodred = New ParameterDiscreteValue

            PVSoStavki.Value = SoStavki
            pvCollection.Add(PVSoStavki)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)

            PVPodred.Value = Podred
            pvCollection.Add(PVPodred)
            Me.oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Sets only the Stavki parameter. Several other methods in this class set the same parameter
    ''' alongside their own options.
    ''' </summary>
    Public Sub Stavki(ByVal SoStavki As String)
        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then
            Dim PVSoStavki As New ParameterDiscreteValue

            PVSoStavki.Value = SoStavki
            pvCollection.Add(PVSoStavki)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Applies six option values to the report. Not every argument matches its parameter name:
    ''' PrikRazlCena goes to PrikRazlC and PrikaziLot goes to PrikPoLotovi. The report must define
    ''' all six parameter names used here.
    ''' </summary>
    Public Sub PRNal(ByVal PrikRazlCena As String, ByVal RokKontr As String, ByVal SkriVoRep As String, ByVal PrikDatZatv As String, ByVal PrikaziLot As String, ByVal OrgEdZaKalo As String)
        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then
            Dim PVPrikRazlCena As New ParameterDiscreteValue
            Dim PVPrikDatZatv As ParameterDiscreteValue
            Dim PVRokKontr As New ParameterDiscreteValue
            Dim PVSkriVoRep As New ParameterDiscreteValue
            Dim PVPrikaziLot As ParameterDiscreteValue
            Dim pvOrgEdZaKalo As ParameterDiscreteValue
            PVPrikDatZatv = New ParameterDiscreteValue
            PVPrikaziLot = New ParameterDiscreteValue
            pvOrgEdZaKalo = New ParameterDiscreteValue

            PVPrikRazlCena.Value = PrikRazlCena
            pvCollection.Add(PVPrikRazlCena)
            oRpt.DataDefinition.ParameterFields("PrikRazlC").ApplyCurrentValues(pvCollection)

            PVPrikDatZatv.Value = PrikDatZatv
            pvCollection.Add(PVPrikDatZatv)
            oRpt.DataDefinition.ParameterFields("PrikDatZatv").ApplyCurrentValues(pvCollection)

            PVRokKontr.Value = RokKontr
            pvCollection.Add(PVRokKontr)
            oRpt.DataDefinition.ParameterFields("RokKontr").ApplyCurrentValues(pvCollection)

            PVSkriVoRep.Value = SkriVoRep
            pvCollection.Add(PVSkriVoRep)
            oRpt.DataDefinition.ParameterFields("SkriVoRep").ApplyCurrentValues(pvCollection)

            PVPrikaziLot.Value = PrikaziLot
            pvCollection.Add(PVPrikaziLot)
            oRpt.DataDefinition.ParameterFields("PrikPoLotovi").ApplyCurrentValues(pvCollection)

            pvOrgEdZaKalo.Value = OrgEdZaKalo
            pvCollection.Add(pvOrgEdZaKalo)
            oRpt.DataDefinition.ParameterFields("OrgEdZaKalo").ApplyCurrentValues(pvCollection)

        End If
    End Sub


    ''' <summary>
    ''' Sets the quantity display flag and the ordering value. The ordering value goes to the
    ''' parameter named Podr, as in OdjavaSerBr and Podreduvanje.
    ''' </summary>
    Public Sub PPSofMag(ByVal PrikKolic As String, ByVal Podr As String)
        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then
            Dim PVPrikKolic As New ParameterDiscreteValue
            Dim PVPodr As ParameterDiscreteValue

            PVPodr = New ParameterDiscreteValue

            PVPrikKolic.Value = PrikKolic
            pvCollection.Add(PVPrikKolic)
            oRpt.DataDefinition.ParameterFields("PrikKolic").ApplyCurrentValues(pvCollection)

            PVPodr.Value = Podr
            pvCollection.Add(PVPodr)
            Me.oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Single-parameter setter for PrikKolic; PPSofMag applies the same parameter together with
    ''' Podr.
    ''' </summary>
    Public Sub PrikKolic(ByVal PrikKolic As String)
        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then
            Dim PVPrikKolic As New ParameterDiscreteValue

            PVPrikKolic.Value = PrikKolic
            pvCollection.Add(PVPrikKolic)
            oRpt.DataDefinition.ParameterFields("PrikKolic").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Sets only PrikCena, for reports whose sole option is the price display choice.
    ''' </summary>
    Public Sub PrikCena(ByVal PrikCena As String)
        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then
            Dim PVPrikCena As New ParameterDiscreteValue

            PVPrikCena.Value = PrikCena
            pvCollection.Add(PVPrikCena)
            oRpt.DataDefinition.ParameterFields("PrikCena").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Sets only the ordering parameter Podr. It does not change the report's sort fields;
    ''' PodrSortDir does that.
    ''' </summary>
    Public Sub Podreduvanje(ByVal Podr As String)
        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then
            Dim PVPodr As New ParameterDiscreteValue

            PVPodr.Value = Podr
            pvCollection.Add(PVPodr)
            oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Changes only the first sort field of the report, so the report must already have at least
    ''' one sort field. "A" sorts ascending by the ImeArt column of the first database table. "K"
    ''' and "V" sort descending by the formula fields VkKolic and VkVredn, so the largest totals
    ''' come first. Any other code leaves the sort as designed. pvCollection is not touched here.
    ''' </summary>
    Public Sub PodrSortDir(Podr As String)
        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then
            Dim FD As FieldDefinition
            If Podr = "A" Then
                FD = oRpt.Database.Tables(0).Fields("ImeArt")
                oRpt.DataDefinition.SortFields(0).Field = FD
                oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.AscendingOrder
            ElseIf Podr = "K" Then
                FD = oRpt.DataDefinition.FormulaFields("VkKolic")
                oRpt.DataDefinition.SortFields(0).Field = FD
                oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.DescendingOrder
            ElseIf Podr = "V" Then
                FD = oRpt.DataDefinition.FormulaFields("VkVredn")
                oRpt.DataDefinition.SortFields(0).Field = FD
                oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.DescendingOrder
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets ordering, grouping, stock selection, two price choices and their display names for the
    ''' price-and-stock report. Grouping goes to the parameter GrpBy here, while the GrpBy method
    ''' writes to a parameter named GroupBy.
    ''' </summary>
    Public Sub CenSoZal(ByVal Podr As String, ByVal sGrpBy As String, ByVal KojaZal As String, ByVal Cena1 As String, ByVal Cena2 As String, ByVal ImeCeni As String)
        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then
            Dim PVPodr As New ParameterDiscreteValue
            Dim PVGrpBy As ParameterDiscreteValue
            Dim PVKojaZal As ParameterDiscreteValue
            Dim PVCena1 As ParameterDiscreteValue
            Dim PVCena2 As ParameterDiscreteValue
            Dim PVImeCeni As ParameterDiscreteValue

            PVGrpBy = New ParameterDiscreteValue
            PVKojaZal = New ParameterDiscreteValue
            PVCena1 = New ParameterDiscreteValue
            PVCena2 = New ParameterDiscreteValue
            PVImeCeni = New ParameterDiscreteValue

            PVPodr.Value = Podr
            pvCollection.Add(PVPodr)
            Me.oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)

            PVGrpBy.Value = sGrpBy
            pvCollection.Add(PVGrpBy)
            Me.oRpt.DataDefinition.ParameterFields("GrpBy").ApplyCurrentValues(pvCollection)

            PVKojaZal.Value = KojaZal
            pvCollection.Add(PVKojaZal)
            oRpt.DataDefinition.ParameterFields("KojaZal").ApplyCurrentValues(pvCollection)

            PVCena1.Value = Cena1
            pvCollection.Add(PVCena1)
            oRpt.DataDefinition.ParameterFields("Cena1").ApplyCurrentValues(pvCollection)

            PVCena2.Value = Cena2
            pvCollection.Add(PVCena2)
            oRpt.DataDefinition.ParameterFields("Cena2").ApplyCurrentValues(pvCollection)

            PVImeCeni.Value = ImeCeni
            pvCollection.Add(PVImeCeni)
            oRpt.DataDefinition.ParameterFields("ImeCeni").ApplyCurrentValues(pvCollection)

        End If
    End Sub

    ''' <summary>
    ''' Applies the two summing options: sStPoOrgEd to StPoOrgEd and sZbPoArt to ZbPoArt.
    ''' </summary>
    Public Sub NeispArtNar(ByVal sStPoOrgEd As String, ByVal sZbPoArt As String)
        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then
            Dim PVStPoOrgEd As New ParameterDiscreteValue
            Dim PVZbPoArt As New ParameterDiscreteValue

            PVStPoOrgEd.Value = sStPoOrgEd
            pvCollection.Add(PVStPoOrgEd)
            oRpt.DataDefinition.ParameterFields("StPoOrgEd").ApplyCurrentValues(pvCollection)

            PVZbPoArt.Value = sZbPoArt
            pvCollection.Add(PVZbPoArt)
            Me.oRpt.DataDefinition.ParameterFields("ZbPoArt").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Applies eight options to the stock control report. The item flag goes to a parameter named
    ''' SoStavki here rather than Stavki. sPocSo goes to SoGrPodg. ImeCena is accepted but not used
    ''' in this method.
    ''' </summary>
    Public Sub ZalKontrSer(ByVal SoStavki As String, ByVal sPrikPakuv As String, ByVal sPrikTezina As String, ByVal ImeCena As String, ByVal Podred As String, ByVal PrikUL As String, ByVal PrikVredn As String, ByVal sPrikLok As String, ByVal sPocSo As String)
        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then
            Dim PVSoStavki As New ParameterDiscreteValue
            Dim PVPrikPakuv As ParameterDiscreteValue
            Dim PVPrikTezina As ParameterDiscreteValue
            Dim PVPodred As ParameterDiscreteValue
            Dim PVPrikUL As ParameterDiscreteValue
            Dim PVPrikVredn As ParameterDiscreteValue
            Dim PVPrikLok As ParameterDiscreteValue
            Dim PVSoGrPodg As ParameterDiscreteValue

            PVPrikPakuv = New ParameterDiscreteValue
            PVPrikTezina = New ParameterDiscreteValue
            PVPodred = New ParameterDiscreteValue
            PVPrikUL = New ParameterDiscreteValue
            PVPrikVredn = New ParameterDiscreteValue
            PVPrikLok = New ParameterDiscreteValue
            PVSoGrPodg = New ParameterDiscreteValue

            PVSoStavki.Value = SoStavki
            pvCollection.Add(PVSoStavki)
            Me.oRpt.DataDefinition.ParameterFields("SoStavki").ApplyCurrentValues(pvCollection)

            PVPrikPakuv.Value = sPrikPakuv
            pvCollection.Add(PVPrikPakuv)
            Me.oRpt.DataDefinition.ParameterFields("PrikPakuv").ApplyCurrentValues(pvCollection)

            PVPrikTezina.Value = sPrikTezina
            pvCollection.Add(PVPrikTezina)
            Me.oRpt.DataDefinition.ParameterFields("PrikTezina").ApplyCurrentValues(pvCollection)

            PVPodred.Value = Podred
            pvCollection.Add(PVPodred)
            Me.oRpt.DataDefinition.ParameterFields("Podred").ApplyCurrentValues(pvCollection)

            PVPrikUL.Value = PrikUL
            pvCollection.Add(PVPrikUL)
            Me.oRpt.DataDefinition.ParameterFields("PrikUL").ApplyCurrentValues(pvCollection)

            PVPrikVredn.Value = PrikVredn
            pvCollection.Add(PVPrikVredn)
            Me.oRpt.DataDefinition.ParameterFields("PrikVredn").ApplyCurrentValues(pvCollection)

            PVPrikLok.Value = sPrikLok
            pvCollection.Add(PVPrikLok)
            Me.oRpt.DataDefinition.ParameterFields("PrikLok").ApplyCurrentValues(pvCollection)

            PVSoGrPodg.Value = sPocSo
            pvCollection.Add(PVSoGrPodg)
            Me.oRpt.DataDefinition.ParameterFields("SoGrPodg").ApplyCurrentValues(pvCollection)

        End If
    End Sub

    ''' <summary>
    ''' Takes Decimal amounts and stores them as numbers, not text.
    ''' </summary>
    Public Sub KartGAmbalaza(ByVal PrethZadolz As Decimal, ByVal PrethRazdolz As Decimal, ByVal VoGAmb As Decimal)
        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then
            Dim PVPrethZadolz As New ParameterDiscreteValue
            Dim PVPrethRazdolz As ParameterDiscreteValue
            Dim PVVoGAmb As ParameterDiscreteValue

            PVPrethRazdolz = New ParameterDiscreteValue
            PVVoGAmb = New ParameterDiscreteValue
            ' Clearing first drops entries left by earlier calls. Later Adds in this method still
            ' build on the collection, so each apply passes the values added so far in this
            ' method.
            pvCollection.Clear()


            PVPrethZadolz.Value = PrethZadolz
            pvCollection.Add(PVPrethZadolz)
            oRpt.DataDefinition.ParameterFields("PrethZadolz").ApplyCurrentValues(pvCollection)

            PVPrethRazdolz.Value = PrethRazdolz
            pvCollection.Add(PVPrethRazdolz)
            oRpt.DataDefinition.ParameterFields("PrethRazdolz").ApplyCurrentValues(pvCollection)

            PVVoGAmb.Value = VoGAmb
            pvCollection.Add(PVVoGAmb)
            oRpt.DataDefinition.ParameterFields("VoGAmb").ApplyCurrentValues(pvCollection)

        End If
    End Sub


    ''' <summary>
    ''' Applies four Decimal totals, quantities and values, to the consignment card report. The
    ''' collection is cleared first, as in KartGAmbalaza, so values from earlier calls are not
    ''' carried in.
    ''' </summary>
    Public Sub KartKonsignacija(ByVal KolVl As Decimal, ByVal KolIzl As Decimal, ByVal VredVl As Decimal, ByVal VredIzl As Decimal)
        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then
            Dim PVKolVl As New ParameterDiscreteValue
            Dim PVKolIzl As ParameterDiscreteValue
            Dim PVVredVl As ParameterDiscreteValue
            Dim PVVredIzl As ParameterDiscreteValue

            PVKolIzl = New ParameterDiscreteValue
            PVVredVl = New ParameterDiscreteValue
            PVVredIzl = New ParameterDiscreteValue
            pvCollection.Clear()


            PVKolVl.Value = KolVl
            pvCollection.Add(PVKolVl)
            oRpt.DataDefinition.ParameterFields("KolVl").ApplyCurrentValues(pvCollection)

            PVKolIzl.Value = KolIzl
            pvCollection.Add(PVKolIzl)
            oRpt.DataDefinition.ParameterFields("KolIzl").ApplyCurrentValues(pvCollection)

            PVVredVl.Value = VredVl
            pvCollection.Add(PVVredVl)
            oRpt.DataDefinition.ParameterFields("VredVl").ApplyCurrentValues(pvCollection)

            PVVredIzl.Value = VredIzl
            pvCollection.Add(PVVredIzl)
            oRpt.DataDefinition.ParameterFields("VredIzl").ApplyCurrentValues(pvCollection)

        End If
    End Sub


    ''' <summary>
    ''' Clears pvCollection and then sets KojaAmb, so this parameter receives only the value passed
    ''' here.
    ''' </summary>
    Public Sub SostGAmbalaza(ByVal KojaAmb As String)
        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then
            Dim PVKojaAmbalaza As New ParameterDiscreteValue
            pvCollection.Clear()

            PVKojaAmbalaza.Value = KojaAmb
            pvCollection.Add(PVKojaAmbalaza)
            Me.oRpt.DataDefinition.ParameterFields("KojaAmb").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Sets the parameter named GroupBy after clearing the collection. CenSoZal uses a parameter
    ''' named GrpBy instead, so the two suit different report files.
    ''' </summary>
    Public Sub GrpBy(ByVal GrpBy As String)
        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then
            Dim PVGroupBy As New ParameterDiscreteValue
            pvCollection.Clear()

            PVGroupBy.Value = GrpBy
            pvCollection.Add(PVGroupBy)
            oRpt.DataDefinition.ParameterFields("GroupBy").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Clears the collection and sets PrikVredn alone. ZalKontrSer sets the same parameter without
    ''' clearing.
    ''' </summary>
    Public Sub PrikVredn(ByVal sPrikVredn As String)
        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then
            Dim PVPrikVredn As New ParameterDiscreteValue
            pvCollection.Clear()

            PVPrikVredn.Value = sPrikVredn
            pvCollection.Add(PVPrikVredn)
            Me.oRpt.DataDefinition.ParameterFields("PrikVredn").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Clears the collection, then sets PrikDob from sPrikDob.
    ''' </summary>
    Public Sub PrikDob(ByVal sPrikDob As String)
        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then
            Dim PVPrikDob As New ParameterDiscreteValue
            pvCollection.Clear()

            PVPrikDob.Value = sPrikDob
            pvCollection.Add(PVPrikDob)
            Me.oRpt.DataDefinition.ParameterFields("PrikDob").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Clears the collection and passes MKVal to the parameter of the same name.
    ''' </summary>
    Public Sub SifValMK(ByVal MKVal As String)
        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then
            Dim PVMKVal As New ParameterDiscreteValue
            pvCollection.Clear()

            PVMKVal.Value = MKVal
            pvCollection.Add(PVMKVal)
            Me.oRpt.DataDefinition.ParameterFields("MKVal").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Clears the collection and sets PoPresm for the daily stock and sales report.
    ''' </summary>
    Public Sub DnevnaZalProd(ByVal PoPresm As String)
        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then
            Dim PVPoPresm As New ParameterDiscreteValue
            pvCollection.Clear()

            PVPoPresm.Value = PoPresm
            pvCollection.Add(PVPoPresm)
            Me.oRpt.DataDefinition.ParameterFields("PoPresm").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Applies the two Integer percentages and the Decimal rate as numbers. VoDenari is passed as a
    ''' string.
    ''' </summary>
    Public Sub KonsDokProc(ByVal ProcV As Integer, ByVal ProcI As Integer, ByVal Kurs As Decimal, ByVal VoDenari As String)
        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then
            Dim PVKurs As New ParameterDiscreteValue
            Dim PVProcV As ParameterDiscreteValue
            Dim PVProcI As ParameterDiscreteValue
            Dim PVVoDenari As New ParameterDiscreteValue

            PVProcV = New ParameterDiscreteValue
            PVProcI = New ParameterDiscreteValue

            ' VoDenari is applied before any clear, so it receives whatever earlier calls left in
            ' pvCollection, plus its own value.
            PVVoDenari.Value = VoDenari
            pvCollection.Add(PVVoDenari)
            oRpt.DataDefinition.ParameterFields("VoDenari").ApplyCurrentValues(pvCollection)


            ' This clear separates VoDenari from the numeric parameters. ProcV then starts from a
            ' single entry, and ProcI and Kurs build on it.
            pvCollection.Clear()

            PVProcV.Value = ProcV
            pvCollection.Add(PVProcV)
            oRpt.DataDefinition.ParameterFields("ProcV").ApplyCurrentValues(pvCollection)

            PVProcI.Value = ProcI
            pvCollection.Add(PVProcI)
            oRpt.DataDefinition.ParameterFields("ProcI").ApplyCurrentValues(pvCollection)

            PVKurs.Value = Kurs
            pvCollection.Add(PVKurs)
            oRpt.DataDefinition.ParameterFields("Kurs").ApplyCurrentValues(pvCollection)
        End If
    End Sub

End Class
