' Pushes caller-supplied values into the parameters, grouping formula, record filter and sort
' order of the report held in oRpt, so that material overview reports (stock state,
' consolidations, item cards) render with the requested options. Every method acts only when
' sOutput is "E", "P" or "XLS", except that Opis23 also handles "G" by writing lines into a grid.
' Each parameter is set the same way: the shared pvCollection is cleared, one new
' ParameterDiscreteValue is added, and the collection is applied to the named parameter field, so
' after a method returns the collection holds only the last value applied. oRpt must already hold
' a report that defines the named parameters and formulas, and the card methods need at least one
' sort field; nothing here loads, refreshes or exports the report.
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class IzvPreglMater
    Inherits IzvPreglOpst
#Region "Primarni proc"

    ''' <summary>
    ''' Stores the stock-display choice in sPrikSost for any of the three outputs, but applies it to
    ''' the report parameter PrikPrSost only when the job is not a draft print. With sOutput = "P"
    ''' and DraftDali True, the report parameter keeps whatever value it already had.
    ''' </summary>
    Public Sub PerIzvMag(ByVal PrikPrSost As String)
        ' VB's Or evaluates all three comparisons, which is harmless here because they are plain
        ' string tests. Any other sOutput makes the call do nothing at all.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            sPrikSost = PrikPrSost
            ' The Then branch is intentionally empty. A draft print skips the report parameter,
            ' and sPrikSost has already been set on the line above.
            If sOutput = "P" AndAlso DraftDali = True Then
            Else
                'prikazi sostojba
                Dim pValPoMagacin As ParameterDiscreteValue = New ParameterDiscreteValue
                ' pvCollection is shared by every method in this class. Clearing it first keeps
                ' values left over from an earlier call from being applied to this parameter as
                ' well.
                pvCollection.Clear()
                pValPoMagacin.Value = PrikPrSost
                pvCollection.Add(pValPoMagacin)
                oRpt.DataDefinition.ParameterFields("PrikPrSost").ApplyCurrentValues(pvCollection)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sets the two price-column names, their DalieSoDanok flags, the PrikVkDDV and MagCDDV flags
    ''' and two base percentages. The mapping is: sImeCena1 to ImeCena1, DalieSoDanok1 to
    ''' DanokCena1, sImeCena2 to ImeCena2, DalieSoDanok2 to DanokCena2, and OsnovicaProc1/2 to
    ''' OsnProc1/2. The percentages go through as Doubles with no scaling, so a caller passing 18
    ''' gives the report 18, not 0.18.
    ''' </summary>
    Public Sub DevKalk(ByVal sImeCena1 As String, ByVal DalieSoDanok1 As String, ByVal sImeCena2 As String, ByVal DalieSoDanok2 As String, ByVal PrikVkDDV As String, ByVal MagCDDV As String, ByVal OsnovicaProc1 As Double, ByVal OsnovicaProc2 As Double)
        Dim pValImeCena1 As ParameterDiscreteValue
        Dim pValImeCena2 As ParameterDiscreteValue
        Dim pValDanokCena1 As ParameterDiscreteValue
        Dim pValDanokCena2 As ParameterDiscreteValue
        Dim pValMagCDDV As ParameterDiscreteValue
        Dim pValPrikVkDDV As ParameterDiscreteValue
        'OsnProc
        Dim pvOsnProc1 As ParameterDiscreteValue
        Dim pvOsnProc2 As ParameterDiscreteValue
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pValImeCena1 = New ParameterDiscreteValue
            pValImeCena2 = New ParameterDiscreteValue
            pValDanokCena1 = New ParameterDiscreteValue
            pValDanokCena2 = New ParameterDiscreteValue
            pValMagCDDV = New ParameterDiscreteValue
            pValPrikVkDDV = New ParameterDiscreteValue
            pvOsnProc1 = New ParameterDiscreteValue
            pvOsnProc2 = New ParameterDiscreteValue
            pvCollection.Clear()
            pValImeCena1.Value = sImeCena1
            pvCollection.Add(pValImeCena1)
            ' Some steps set the value before Clear and others after it. Either way the collection
            ' holds exactly one value when it is applied, because setting Value does not touch the
            ' collection.
            oRpt.DataDefinition.ParameterFields("ImeCena1").ApplyCurrentValues(pvCollection)
            pValImeCena2.Value = sImeCena2
            pvCollection.Clear()
            pvCollection.Add(pValImeCena2)
            oRpt.DataDefinition.ParameterFields("ImeCena2").ApplyCurrentValues(pvCollection)
            pValDanokCena1.Value = DalieSoDanok1
            pvCollection.Clear()
            pvCollection.Add(pValDanokCena1)
            oRpt.DataDefinition.ParameterFields("DanokCena1").ApplyCurrentValues(pvCollection)
            pValDanokCena2.Value = DalieSoDanok2
            pvCollection.Clear()
            pvCollection.Add(pValDanokCena2)
            oRpt.DataDefinition.ParameterFields("DanokCena2").ApplyCurrentValues(pvCollection)
            pValPrikVkDDV.Value = PrikVkDDV
            pvCollection.Clear()
            pvCollection.Add(pValPrikVkDDV)
            oRpt.DataDefinition.ParameterFields("PrikVkDDV").ApplyCurrentValues(pvCollection)
            pValMagCDDV.Value = MagCDDV
            pvCollection.Clear()
            pvCollection.Add(pValMagCDDV)
            oRpt.DataDefinition.ParameterFields("MagCDDV").ApplyCurrentValues(pvCollection)
            pvCollection.Clear()
            pvOsnProc1.Value = OsnovicaProc1
            pvCollection.Add(pvOsnProc1)
            oRpt.DataDefinition.ParameterFields("OsnProc1").ApplyCurrentValues(pvCollection)
            pvOsnProc2.Value = OsnovicaProc2
            pvCollection.Clear()
            pvCollection.Add(pvOsnProc2)
            oRpt.DataDefinition.ParameterFields("OsnProc2").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Configures the stock-state and consolidation reports: the grouping, the item-list flag, two
    ''' description lines, one parameter chosen by KojIzv, and the record selection formula that
    ''' filters on zero or non-zero stock. sImeProc must match the table name as the report knows
    ''' it, because it is spliced directly into the GroupBy formula text.
    ''' </summary>
    Public Sub SostKons(ByVal sImeProc As String, ByVal GrupPo As GrupirajPo, ByVal KojaSost As KojaZaliha, ByVal Stavki As DaNe, ByVal Opis1 As String, ByVal Opis2 As String, ByVal KojIzv As String, ByVal VlezIzlez As String, ByVal sBTezina As String)

        Dim pvGroupBy As ParameterDiscreteValue
        Dim pStavki As ParameterDiscreteValue
        Dim pOpis1 As ParameterDiscreteValue
        Dim pOpis2 As ParameterDiscreteValue
        Dim rFDef As FormulaFieldDefinitions
        Dim FDef As FormulaFieldDefinition
        Dim VrSostFormula As String
        Dim pVlIzl As ParameterDiscreteValue
        Dim pBTezina As ParameterDiscreteValue
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pvGroupBy = New ParameterDiscreteValue
            pStavki = New ParameterDiscreteValue
            pOpis1 = New ParameterDiscreteValue
            pOpis2 = New ParameterDiscreteValue
            pVlIzl = New ParameterDiscreteValue
            pBTezina = New ParameterDiscreteValue
            rFDef = oRpt.DataDefinition.FormulaFields
            ' With PoArtkl the parameter becomes "A" and the GroupBy formula is rewritten to the
            ' item code field. For example, sImeProc = "Proc1" gives the formula text
            ' "{Proc1.Sifra_Art}".
            If GrupPo = GrupirajPo.PoArtkl Then
                pvGroupBy.Value = "A"
                FDef = rFDef.Item("GroupBy")
                FDef.Text = "{" & sImeProc & ".Sifra_Art}"

            ElseIf GrupPo = GrupirajPo.PoNisto Then
                ' With PoNisto the parameter becomes "C" and the same formula is pointed at the
                ' CarBroj field of that table.
                pvGroupBy.Value = "C"
                FDef = rFDef.Item("GroupBy")
                FDef.Text = "{" & sImeProc & ".CarBroj}"

            Else
                ' Any other grouping sends "E" and leaves the GroupBy formula text as the report
                ' already has it. That text could be one written by an earlier call on the same
                ' oRpt.
                pvGroupBy.Value = "E"

            End If
            pvCollection.Clear()
            pvCollection.Add(pvGroupBy)
            oRpt.DataDefinition.ParameterFields("GroupBy").ApplyCurrentValues(pvCollection)
            ' DaNe.Da maps to "D"; every other value of Stavki maps to "N".
            If Stavki = DaNe.Da Then
                pStavki.Value = "D"
            Else
                pStavki.Value = "N"
            End If
            pvCollection.Clear()
            pvCollection.Add(pStavki)

            oRpt.DataDefinition.ParameterFields("PrikStavki").ApplyCurrentValues(pvCollection)
            pOpis1.Value = Opis1
            pvCollection.Clear()
            pvCollection.Add(pOpis1)
            oRpt.DataDefinition.ParameterFields("Opis1").ApplyCurrentValues(pvCollection)
            pOpis2.Value = Opis2
            pvCollection.Clear()
            pvCollection.Add(pOpis2)
            oRpt.DataDefinition.ParameterFields("Opis2").ApplyCurrentValues(pvCollection)
            ' KojIzv is compared against exact text. "Pecati" fills VlIzl from VlezIzlez and
            ' "Kartica" fills PrikBTezina from sBTezina. Any other value sets neither, so both
            ' parameters keep their previous values.
            If KojIzv = "Pecati" Then
                pVlIzl.Value = VlezIzlez
                pvCollection.Clear()
                pvCollection.Add(pVlIzl)
                oRpt.DataDefinition.ParameterFields("VlIzl").ApplyCurrentValues(pvCollection)
            ElseIf KojIzv = "Kartica" Then
                pBTezina.Value = sBTezina
                pvCollection.Clear()
                pvCollection.Add(pBTezina)
                oRpt.DataDefinition.ParameterFields("PrikBTezina").ApplyCurrentValues(pvCollection)
            End If
            ' Builds the filter from the report's formula fields. The card report tests only
            ' {@VrSost}. The other reports keep a row under Pozitivni if value or quantity is
            ' nonzero, so value 0 with quantity 5 is kept; under Nula that same row is dropped,
            ' because both must be zero.
            If KojaSost = KojaZaliha.Pozitivni Then
                If KojIzv = "Kartica" Then
                    VrSostFormula = "{@VrSost} <> 0"
                Else
                    VrSostFormula = "{@Vrednost} <> 0 or {@Kolicina} <> 0"
                End If
            ElseIf KojaSost = KojaZaliha.Nula Then
                If KojIzv = "Kartica" Then
                    VrSostFormula = "{@VrSost} = 0"
                Else
                    VrSostFormula = "{@Vrednost}= 0 and {@Kolicina} = 0"
                End If
            End If
            ' This replaces any selection formula the report already had. A KojaSost other than
            ' Pozitivni or Nula leaves VrSostFormula unassigned, so Nothing is what gets assigned
            ' here.
            oRpt.DataDefinition.RecordSelectionFormula = VrSostFormula
        End If
    End Sub
    ''' <summary>
    ''' Applies the same item-list flag and description parameters as SostKons, without the
    ''' grouping, the filter or the KojIzv-specific parameters. The report must define PrikStavki,
    ''' Opis1 and Opis2.
    ''' </summary>
    Public Sub KonsIzl(ByVal Stavki As DaNe, ByVal Opis1 As String, ByVal Opis2 As String)

        Dim pStavki As ParameterDiscreteValue
        Dim pOpis1 As ParameterDiscreteValue
        Dim pOpis2 As ParameterDiscreteValue
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pStavki = New ParameterDiscreteValue
            pOpis1 = New ParameterDiscreteValue
            pOpis2 = New ParameterDiscreteValue

            If Stavki = DaNe.Da Then
                pStavki.Value = "D"
            Else
                pStavki.Value = "N"
            End If
            pvCollection.Clear()
            pvCollection.Add(pStavki)

            oRpt.DataDefinition.ParameterFields("PrikStavki").ApplyCurrentValues(pvCollection)
            pOpis1.Value = Opis1
            pvCollection.Clear()
            pvCollection.Add(pOpis1)
            oRpt.DataDefinition.ParameterFields("Opis1").ApplyCurrentValues(pvCollection)
            pOpis2.Value = Opis2
            pvCollection.Clear()
            pvCollection.Add(pOpis2)
            oRpt.DataDefinition.ParameterFields("Opis2").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Passes the opening figures for a follow-on consolidation: PrethSost, Garancija, the integer
    ''' ProcR, the opening inflow and outflow, and the Magacioner text. Each value goes to the
    ''' parameter of the same name with its own .NET type, with no rounding or conversion.
    ''' </summary>
    Public Sub SledKons(ByVal PrethSost As Decimal, ByVal Garancija As Decimal, ByVal ProcR As Integer, ByVal PocVlez As Decimal, ByVal PocIzlez As Decimal, ByVal Magacioner As String)
        Dim pPrethSost As ParameterDiscreteValue
        Dim pGarancija As ParameterDiscreteValue
        Dim pProcR As ParameterDiscreteValue
        Dim pPocVlez As ParameterDiscreteValue
        Dim pPocIzlez As ParameterDiscreteValue
        Dim pMagacioner As ParameterDiscreteValue
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pPrethSost = New ParameterDiscreteValue
            pGarancija = New ParameterDiscreteValue
            pProcR = New ParameterDiscreteValue
            pPocVlez = New ParameterDiscreteValue
            pPocIzlez = New ParameterDiscreteValue
            pMagacioner = New ParameterDiscreteValue
            pvCollection.Clear()
            pPrethSost.Value = PrethSost
            pvCollection.Add(pPrethSost)
            oRpt.DataDefinition.ParameterFields("PrethSost").ApplyCurrentValues(pvCollection)
            pGarancija.Value = Garancija
            pvCollection.Clear()
            pvCollection.Add(pGarancija)
            oRpt.DataDefinition.ParameterFields("Garancija").ApplyCurrentValues(pvCollection)
            pProcR.Value = ProcR
            pvCollection.Clear()
            pvCollection.Add(pProcR)
            oRpt.DataDefinition.ParameterFields("ProcR").ApplyCurrentValues(pvCollection)
            pPocVlez.Value = PocVlez
            pvCollection.Clear()
            pvCollection.Add(pPocVlez)
            oRpt.DataDefinition.ParameterFields("PocVlez").ApplyCurrentValues(pvCollection)
            pPocIzlez.Value = PocIzlez
            pvCollection.Clear()
            pvCollection.Add(pPocIzlez)
            oRpt.DataDefinition.ParameterFields("PocIzlez").ApplyCurrentValues(pvCollection)
            pMagacioner.Value = Magacioner
            pvCollection.Clear()
            pvCollection.Add(pMagacioner)
            oRpt.DataDefinition.ParameterFields("Magacioner").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Sets only the two description parameters. It matches the last two steps of KonsIzl, without
    ''' the PrikStavki flag.
    ''' </summary>
    Public Sub DodOpis(ByVal Opis1 As String, ByVal Opis2 As String)
        Dim pOpis1 As ParameterDiscreteValue
        Dim pOpis2 As ParameterDiscreteValue
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pOpis1 = New ParameterDiscreteValue
            pOpis2 = New ParameterDiscreteValue
            pvCollection.Clear()
            pOpis1.Value = Opis1
            pvCollection.Add(pOpis1)
            oRpt.DataDefinition.ParameterFields("Opis1").ApplyCurrentValues(pvCollection)
            pvCollection.Clear()
            pOpis2.Value = Opis2
            pvCollection.Add(pOpis2)
            oRpt.DataDefinition.ParameterFields("Opis2").ApplyCurrentValues(pvCollection)
        End If

    End Sub
    ''' <summary>
    ''' Sets KojIzv, PrazenKomint, Podr and Kurs. Note that sPodr goes to the parameter named Podr,
    ''' and the Decimal Kurs is passed unchanged.
    ''' </summary>
    Public Sub PrCenpoKom(ByVal KojIzv As String, ByVal PrazenKomint As String, ByVal Kurs As Decimal, ByVal sPodr As String)

        Dim pKojIzv As ParameterDiscreteValue
        Dim pKurs As ParameterDiscreteValue
        Dim pPrazenKomint As ParameterDiscreteValue
        Dim pPodr As ParameterDiscreteValue
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pKojIzv = New ParameterDiscreteValue
            pKurs = New ParameterDiscreteValue
            pPrazenKomint = New ParameterDiscreteValue
            pPodr = New ParameterDiscreteValue
            pKojIzv.Value = KojIzv
            pvCollection.Clear()
            pvCollection.Add(pKojIzv)
            oRpt.DataDefinition.ParameterFields("KojIzv").ApplyCurrentValues(pvCollection)
            pPrazenKomint.Value = PrazenKomint
            pvCollection.Clear()
            pvCollection.Add(pPrazenKomint)
            oRpt.DataDefinition.ParameterFields("PrazenKomint").ApplyCurrentValues(pvCollection)
            pPodr.Value = sPodr
            pvCollection.Clear()
            pvCollection.Add(pPodr)
            oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)
            pvCollection.Clear()
            pKurs.Value = Kurs
            pvCollection.Add(pKurs)
            oRpt.DataDefinition.ParameterFields("Kurs").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Sets only ImaKomint. KArtNabCeni sets a parameter with the same name among its many others.
    ''' </summary>
    Public Sub SostAmb(ByVal ImaKomint As String)
        Dim pmImaKomint As ParameterDiscreteValue
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pmImaKomint = New ParameterDiscreteValue
            pmImaKomint.Value = ImaKomint

            pvCollection.Clear()
            pvCollection.Add(pmImaKomint)
            oRpt.DataDefinition.ParameterFields("ImaKomint").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' sPoArt goes to PoArtikal and sStavki to Stavki, both taken as ready-made strings. This
    ''' differs from SostKons and KonsIzl, which derive PrikStavki from a DaNe value.
    ''' </summary>
    Public Sub PFTros(ByVal sPoArt As String, ByVal sStavki As String)
        Dim pPoArt As ParameterDiscreteValue
        Dim pStavki As ParameterDiscreteValue
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pPoArt = New ParameterDiscreteValue
            pStavki = New ParameterDiscreteValue
            pPoArt.Value = sPoArt
            pvCollection.Clear()
            pvCollection.Add(pPoArt)
            oRpt.DataDefinition.ParameterFields("PoArtikal").ApplyCurrentValues(pvCollection)
            pStavki.Value = sStavki
            pvCollection.Clear()
            pvCollection.Add(pStavki)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' For report outputs it sets the Opis2 and Opis3 parameters. For grid output "G" it passes
    ''' each non-blank text to DodajOpisVoGrid as an array of lines, Opis3 first and then Opis2. Any
    ''' other output does nothing.
    ''' </summary>
    Public Sub Opis23(ByVal Opis2 As String, ByVal Opis3 As String)

        Dim pOpis2 As ParameterDiscreteValue
        Dim pOpis3 As ParameterDiscreteValue
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pOpis2 = New ParameterDiscreteValue
            pOpis3 = New ParameterDiscreteValue
            pOpis2.Value = Opis2
            pvCollection.Clear()
            pvCollection.Add(pOpis2)
            oRpt.DataDefinition.ParameterFields("Opis2").ApplyCurrentValues(pvCollection)
            pOpis3.Value = Opis3
            pvCollection.Clear()
            pvCollection.Add(pOpis3)
            oRpt.DataDefinition.ParameterFields("Opis3").ApplyCurrentValues(pvCollection)
        ElseIf sOutput = "G" Then
            ' Trimming before Split drops leading and trailing blank lines, and whitespace-only
            ' text adds nothing. Splitting is on the CR LF pair, so "a" & vbCrLf & "b" gives two
            ' lines, while a lone CR or LF stays inside a line. Passing Nothing here throws on
            ' .Trim.
            If Opis3.Trim <> "" Then
                DodajOpisVoGrid(Split(Opis3.Trim, ChrW(13) & ChrW(10)), "A", DaNe.Ne)
            End If
            If Opis2.Trim <> "" Then
                DodajOpisVoGrid(Split(Opis2.Trim, ChrW(13) & ChrW(10)), "A", DaNe.Ne)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Does the same as KArt and also sets ImaOrgEd first. KolVl and KolIzl go to Vlez and Izlez,
    ''' VrVl and VrIZl go to Vr_Vlez and Vr_Izlez, and then the first sort field is switched to the
    ''' document date.
    ''' </summary>
    Public Sub KartAmb(ByVal KolVl As Decimal, ByVal KolIzl As Decimal, ByVal VrVl As Decimal, ByVal VrIZl As Decimal, ByVal RO As String, ByVal ImaOrgEd As String)
        Dim pKolVl As ParameterDiscreteValue
        Dim pKolIzl As ParameterDiscreteValue
        Dim VrVlez As ParameterDiscreteValue
        Dim VrIzlez As ParameterDiscreteValue
        Dim sf As CrystalDecisions.CrystalReports.Engine.FieldDefinition
        Dim pvImaOrgEd As ParameterDiscreteValue
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pKolVl = New ParameterDiscreteValue
            pKolIzl = New ParameterDiscreteValue
            VrVlez = New ParameterDiscreteValue
            VrIzlez = New ParameterDiscreteValue
            pvImaOrgEd = New ParameterDiscreteValue
            pvImaOrgEd.Value = ImaOrgEd
            pvCollection.Clear()
            pvCollection.Add(pvImaOrgEd)
            ' This Clear, together with the one before it, leaves the collection empty before Vlez
            ' is added, so the ImaOrgEd value is not applied to Vlez.
            oRpt.DataDefinition.ParameterFields("ImaOrgEd").ApplyCurrentValues(pvCollection)
            pvCollection.Clear()

            pKolVl.Value = KolVl
            pvCollection.Add(pKolVl)
            oRpt.DataDefinition.ParameterFields("Vlez").ApplyCurrentValues(pvCollection)
            pKolIzl.Value = KolIzl
            pvCollection.Clear()
            pvCollection.Add(pKolIzl)
            oRpt.DataDefinition.ParameterFields("Izlez").ApplyCurrentValues(pvCollection)
            VrVlez.Value = VrVl
            pvCollection.Clear()
            pvCollection.Add(VrVlez)
            oRpt.DataDefinition.ParameterFields("Vr_Vlez").ApplyCurrentValues(pvCollection)
            VrIzlez.Value = VrIZl
            pvCollection.Clear()
            pvCollection.Add(VrIzlez)
            oRpt.DataDefinition.ParameterFields("Vr_Izlez").ApplyCurrentValues(pvCollection)
            ' Datum_Dok is looked up in the first table of the report's database, so the report's
            ' data must expose that field in Tables(0). SortFields.Item(0) is overwritten rather
            ' than a new sort field added, so the report needs at least one existing sort field.
            sf = oRpt.Database.Tables(0).Fields("Datum_Dok")


            oRpt.DataDefinition.SortFields.Item(0).Field = sf
            ' RO = "O" sorts by date in descending order. Any other value, including an empty
            ' string, sorts in ascending order.
            If RO = "O" Then
                oRpt.DataDefinition.SortFields.Item(0).SortDirection = SortDirection.DescendingOrder
            Else
                oRpt.DataDefinition.SortFields.Item(0).SortDirection = SortDirection.AscendingOrder
            End If

        End If
    End Sub
    ''' <summary>
    ''' Sets the four card totals (Vlez, Izlez, Vr_Vlez, Vr_Izlez) and the date sort. It is KartAmb
    ''' without the ImaOrgEd parameter.
    ''' </summary>
    Public Sub KArt(ByVal KolVl As Decimal, ByVal KolIzl As Decimal, ByVal VrVl As Decimal, ByVal VrIZl As Decimal, ByVal RO As String)
        Dim pKolVl As ParameterDiscreteValue
        Dim pKolIzl As ParameterDiscreteValue
        Dim VrVlez As ParameterDiscreteValue
        Dim VrIzlez As ParameterDiscreteValue
        Dim sf As CrystalDecisions.CrystalReports.Engine.FieldDefinition
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pKolVl = New ParameterDiscreteValue
            pKolIzl = New ParameterDiscreteValue
            VrVlez = New ParameterDiscreteValue
            VrIzlez = New ParameterDiscreteValue
            ' Clearing once here is enough for Vlez, because the collection is then cleared again
            ' before each later Add.
            pvCollection.Clear()

            pKolVl.Value = KolVl
            pvCollection.Add(pKolVl)
            oRpt.DataDefinition.ParameterFields("Vlez").ApplyCurrentValues(pvCollection)
            pKolIzl.Value = KolIzl
            pvCollection.Clear()
            pvCollection.Add(pKolIzl)
            oRpt.DataDefinition.ParameterFields("Izlez").ApplyCurrentValues(pvCollection)
            VrVlez.Value = VrVl
            pvCollection.Clear()
            pvCollection.Add(VrVlez)
            oRpt.DataDefinition.ParameterFields("Vr_Vlez").ApplyCurrentValues(pvCollection)
            VrIzlez.Value = VrIZl
            pvCollection.Clear()
            pvCollection.Add(VrIzlez)
            oRpt.DataDefinition.ParameterFields("Vr_Izlez").ApplyCurrentValues(pvCollection)
            sf = oRpt.Database.Tables(0).Fields("Datum_Dok")


            oRpt.DataDefinition.SortFields.Item(0).Field = sf
            If RO = "O" Then
                oRpt.DataDefinition.SortFields.Item(0).SortDirection = SortDirection.DescendingOrder
            Else
                oRpt.DataDefinition.SortFields.Item(0).SortDirection = SortDirection.AscendingOrder
            End If

        End If
    End Sub
    ''' <summary>
    ''' Sets only the Datum_Dok sort and its direction from RO, and touches no parameters. Parameter
    ''' values already applied to oRpt stay as they were.
    ''' </summary>
    Public Sub KartArtVar1(ByVal RO As String)      'vo slucaj da se seka
        Dim sf As CrystalDecisions.CrystalReports.Engine.FieldDefinition
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then

            sf = oRpt.Database.Tables(0).Fields("Datum_Dok")


            oRpt.DataDefinition.SortFields.Item(0).Field = sf
            If RO = "O" Then
                oRpt.DataDefinition.SortFields.Item(0).SortDirection = SortDirection.DescendingOrder
            Else
                oRpt.DataDefinition.SortFields.Item(0).SortDirection = SortDirection.AscendingOrder
            End If

        End If
    End Sub
    ''' <summary>
    ''' Sets the card report at purchase prices. Several arguments reach parameters with different
    ''' names: RazlNeto to TAR1, RazlDan to TAR2, sSoDDV to VI, sSoRazlCeni to DaliSub, PrCena to
    ''' ProdCena and PrikMagCeni to PoMagCeni. The rest go to parameters of the same name, and
    ''' renaming either side means updating this mapping.
    ''' </summary>
    Public Sub KArtNabCeni(ByVal KolVl As Decimal, ByVal KolIzl As Decimal, ByVal VrVl As Decimal, ByVal VrIZl As Decimal, ByVal RazlNeto As Decimal, ByVal RazlDan As Decimal, ByVal sSoDDV As String, ByVal sSoRazlCeni As String, ByVal PrCena As String, ByVal RO As String, ByVal PrikMagCeni As String, ByVal ImaKomint As String, ByVal RazlVlez As Decimal, ByVal RazlIzlez As Decimal, ByVal DDVBroj As String, ByVal LanvenexCena As Decimal)
        Dim pKolVl As ParameterDiscreteValue
        Dim pKolIzl As ParameterDiscreteValue
        Dim VrVlez As ParameterDiscreteValue
        Dim VrIzlez As ParameterDiscreteValue
        Dim sf As CrystalDecisions.CrystalReports.Engine.FieldDefinition
        Dim pTAR1 As ParameterDiscreteValue
        Dim pTAR2 As ParameterDiscreteValue
        Dim pVI As ParameterDiscreteValue
        Dim pDaliSub As ParameterDiscreteValue
        Dim pProdCena As ParameterDiscreteValue
        Dim pPoMagCeni As ParameterDiscreteValue
        Dim pImaKomint As ParameterDiscreteValue
        Dim pRazlVlez As ParameterDiscreteValue
        Dim pRazlIzlez As ParameterDiscreteValue
        Dim pDDVBroj As ParameterDiscreteValue
        Dim pLanvenexCena As ParameterDiscreteValue


        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pKolVl = New ParameterDiscreteValue
            pKolIzl = New ParameterDiscreteValue
            VrVlez = New ParameterDiscreteValue
            VrIzlez = New ParameterDiscreteValue
            pTAR1 = New ParameterDiscreteValue
            pTAR2 = New ParameterDiscreteValue
            pVI = New ParameterDiscreteValue
            pDaliSub = New ParameterDiscreteValue
            pProdCena = New ParameterDiscreteValue
            pPoMagCeni = New ParameterDiscreteValue
            pImaKomint = New ParameterDiscreteValue
            pRazlVlez = New ParameterDiscreteValue
            pRazlIzlez = New ParameterDiscreteValue
            pDDVBroj = New ParameterDiscreteValue
            pLanvenexCena = New ParameterDiscreteValue

            ' DDVBroj is applied first. The order does not matter to the report, since each
            ' parameter is applied independently.
            pDDVBroj.Value = DDVBroj
            pvCollection.Clear()
            pvCollection.Add(pDDVBroj)
            oRpt.DataDefinition.ParameterFields("DDVBroj").ApplyCurrentValues(pvCollection)
            pTAR1.Value = RazlNeto
            pvCollection.Clear()
            pvCollection.Add(pTAR1)
            oRpt.DataDefinition.ParameterFields("TAR1").ApplyCurrentValues(pvCollection)
            pTAR2.Value = RazlDan
            pvCollection.Clear()
            pvCollection.Add(pTAR2)
            oRpt.DataDefinition.ParameterFields("TAR2").ApplyCurrentValues(pvCollection)
            pVI.Value = sSoDDV
            pvCollection.Clear()
            pvCollection.Add(pVI)
            oRpt.DataDefinition.ParameterFields("VI").ApplyCurrentValues(pvCollection)
            pDaliSub.Value = sSoRazlCeni
            pvCollection.Clear()
            pvCollection.Add(pDaliSub)
            oRpt.DataDefinition.ParameterFields("DaliSub").ApplyCurrentValues(pvCollection)
            pProdCena.Value = PrCena
            pvCollection.Clear()
            pvCollection.Add(pProdCena)
            oRpt.DataDefinition.ParameterFields("ProdCena").ApplyCurrentValues(pvCollection)
            pPoMagCeni.Value = PrikMagCeni
            pvCollection.Clear()
            pvCollection.Add(pPoMagCeni)
            oRpt.DataDefinition.ParameterFields("PoMagCeni").ApplyCurrentValues(pvCollection)
            pImaKomint.Value = ImaKomint
            pvCollection.Clear()
            pvCollection.Add(pImaKomint)
            oRpt.DataDefinition.ParameterFields("ImaKomint").ApplyCurrentValues(pvCollection)
            ' Empties the collection after ImaKomint so the quantity totals below start from a
            ' single value, just as in KArt.
            pvCollection.Clear()

            pKolVl.Value = KolVl
            pvCollection.Add(pKolVl)
            oRpt.DataDefinition.ParameterFields("Vlez").ApplyCurrentValues(pvCollection)
            pKolIzl.Value = KolIzl
            pvCollection.Clear()
            pvCollection.Add(pKolIzl)
            oRpt.DataDefinition.ParameterFields("Izlez").ApplyCurrentValues(pvCollection)
            VrVlez.Value = VrVl
            pvCollection.Clear()
            pvCollection.Add(VrVlez)
            oRpt.DataDefinition.ParameterFields("Vr_Vlez").ApplyCurrentValues(pvCollection)
            VrIzlez.Value = VrIZl
            pvCollection.Clear()
            pvCollection.Add(VrIzlez)
            oRpt.DataDefinition.ParameterFields("Vr_Izlez").ApplyCurrentValues(pvCollection)
            pRazlVlez.Value = RazlVlez
            pvCollection.Clear()
            pvCollection.Add(pRazlVlez)
            oRpt.DataDefinition.ParameterFields("RazlVlez").ApplyCurrentValues(pvCollection)

            pRazlIzlez.Value = RazlIzlez '05072014
            pvCollection.Clear()
            pvCollection.Add(pRazlIzlez)  '05072014
            oRpt.DataDefinition.ParameterFields("RazlIzlez").ApplyCurrentValues(pvCollection)  '05072014


            ' The last price parameter is a Decimal passed unchanged, like the quantity and value
            ' totals above.
            pLanvenexCena.Value = LanvenexCena
            pvCollection.Clear()
            pvCollection.Add(pLanvenexCena)
            oRpt.DataDefinition.ParameterFields("LanvenexCena").ApplyCurrentValues(pvCollection)

            ' This is the same date sort as in KartAmb, KArt and KartArtVar1. A change to the sort
            ' field or its direction rule has to be repeated in all four methods to keep the card
            ' reports consistent.
            sf = oRpt.Database.Tables(0).Fields("Datum_Dok")


            oRpt.DataDefinition.SortFields.Item(0).Field = sf
            If RO = "O" Then
                oRpt.DataDefinition.SortFields.Item(0).SortDirection = SortDirection.DescendingOrder
            Else
                oRpt.DataDefinition.SortFields.Item(0).SortDirection = SortDirection.AscendingOrder
            End If

        End If
    End Sub


#End Region

End Class
