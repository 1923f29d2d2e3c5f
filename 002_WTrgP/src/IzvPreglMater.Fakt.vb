' Passes values into the inherited Crystal Reports document oRpt as discrete parameter values and
' formula texts. Every method acts only when sOutput is "E", "P" or "XLS" and otherwise returns
' without touching the report. Every parameter write goes through the shared pvCollection: a value
' is added, then the whole collection is applied to the named parameter. The collection is cleared
' only at a few points, so a parameter receives every value added since the last Clear, including
' values left in it by an earlier call. Fakt also splits long footer texts, sets RTF formula texts
' and picks the item sort field from the form type and the Podred code.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Imports VB = Microsoft.VisualBasic
Partial Public Class IzvPreglMater
	Inherits WTrgP.IzvPreglOpst
    ''' <summary>
    ''' Podr is applied together with anything left in pvCollection, then the collection is cleared.
    ''' After that, PrethVlez receives only KolVl while PrethIzlez receives both KolVl and KolIzl,
    ''' and both values stay in pvCollection after the method returns.
    ''' </summary>
    Sub KarticaArtLot(ByVal KolVl As Decimal, ByVal KolIzl As Decimal, ByVal sPodr As String)
        ' Any other sOutput value makes the whole method a no-op, so no parameter is set.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim PrethVlez As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PrethIzlez As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim Podr As New CrystalDecisions.Shared.ParameterDiscreteValue

            Podr.Value = sPodr
            pvCollection.Add(Podr)
            oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)
            pvCollection.Clear()

            PrethVlez.Value = KolVl
            pvCollection.Add(PrethVlez)
            oRpt.DataDefinition.ParameterFields("PrethVlez").ApplyCurrentValues(pvCollection)
            PrethIzlez.Value = KolIzl
            pvCollection.Add(PrethIzlez)
            oRpt.DataDefinition.ParameterFields("PrethIzlez").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Applies three string values and then six decimals in two groups split by a Clear. Within a
    ''' group, each parameter gets its own value plus every earlier value of that group, and the
    ''' first group also carries whatever pvCollection held on entry.
    ''' </summary>
    Sub TrgKniga(ByVal ProdVredn As Decimal, ByVal VkalkDan As Decimal, _
    ByVal ObvrskaDan As Decimal, ByVal VrednProd As Decimal, ByVal DatPoc As String, _
    ByVal NabVredn As Decimal, ByVal DDVBroj As String, ByVal ETOpis As String, ByVal Uplata_Dr As Decimal)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim PrVred As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim VkDan As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim ObvrDan As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim UplataDr As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim VrProd As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim dtPoc As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim vDDVBroj As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim vETOpis As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim NabVr As New CrystalDecisions.Shared.ParameterDiscreteValue

            dtPoc.Value = DatPoc
            pvCollection.Add(dtPoc)
            oRpt.DataDefinition.ParameterFields("DatPoc").ApplyCurrentValues(pvCollection)
            ' DDVBroj here is the String argument, which shadows the class's DDVBroj method inside
            ' this method.
            vDDVBroj.Value = DDVBroj
            pvCollection.Add(vDDVBroj)
            oRpt.DataDefinition.ParameterFields("DDVBroj").ApplyCurrentValues(pvCollection)
            vETOpis.Value = ETOpis
            pvCollection.Add(vETOpis)
            oRpt.DataDefinition.ParameterFields("ETOpis").ApplyCurrentValues(pvCollection)
            ' Clearing here keeps DatPoc, DDVBroj and ETOpis out of the decimal parameters applied
            ' next.
            pvCollection.Clear()

            NabVr.Value = NabVredn
            pvCollection.Add(NabVr)
            oRpt.DataDefinition.ParameterFields("NabVredn").ApplyCurrentValues(pvCollection)
            PrVred.Value = ProdVredn
            pvCollection.Add(PrVred)
            oRpt.DataDefinition.ParameterFields("ProdVredn").ApplyCurrentValues(pvCollection)
            VkDan.Value = VkalkDan
            pvCollection.Add(VkDan)
            oRpt.DataDefinition.ParameterFields("VkalkDan").ApplyCurrentValues(pvCollection)
            ObvrDan.Value = ObvrskaDan
            pvCollection.Add(ObvrDan)
            oRpt.DataDefinition.ParameterFields("ObvrskaDan").ApplyCurrentValues(pvCollection)
            VrProd.Value = VrednProd
            pvCollection.Add(VrProd)
            oRpt.DataDefinition.ParameterFields("VrednProd").ApplyCurrentValues(pvCollection)
            ' No Clear follows Uplata_Dr, so all six decimals remain in pvCollection when the
            ' method returns.
            UplataDr.Value = Uplata_Dr
            pvCollection.Add(UplataDr)
            oRpt.DataDefinition.ParameterFields("Uplata_Dr").ApplyCurrentValues(pvCollection)
        End If

    End Sub

    ''' <summary>
    ''' Sets only the DDVBroj parameter, which Fakt and TrgKniga also set. Values already in
    ''' pvCollection are applied with it, and it is left in the collection.
    ''' </summary>
    Public Sub DDVBroj(ByVal DDVBroj As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim PDDVBroj As New CrystalDecisions.Shared.ParameterDiscreteValue
            PDDVBroj.Value = DDVBroj
            pvCollection.Add(PDDVBroj)
            oRpt.DataDefinition.ParameterFields("DDVBroj").ApplyCurrentValues(pvCollection)
        End If
    End Sub


    ''' <summary>
    ''' Fills the document report in a fixed order. Header strings are applied first, with the two
    ''' long footer texts split into halves, then formula fields and a Clear. The three decimals
    ''' follow, and last the first sort field is chosen from KojObrazec, Podred and two settings.
    ''' Most parameter names differ from the argument names, so the mapping is read from the
    ''' ParameterFields calls, not the signature.
    ''' </summary>
    Sub Fakt(ByVal BrojDok As String, ByVal sMarza As String, ByVal dToc200 As Decimal, _
                ByVal sTar As String, ByVal Podred As String, ByVal Kasa As Decimal, _
                ByVal DaliIspr As String, ByVal KojObrazec As TipObrazec, _
                ByVal ImePret As String, ByVal Adresa As String, ByVal Mesto As String, _
                ByVal Smetka As String, ByVal Banka As String, ByVal DDVBroj As String, _
                ByVal Telefon As String, ByVal EMail As String, ByVal SlobTekst As String, _
                ByVal Tekst2 As String, ByVal Tekst3 As String, ByVal Tekst4 As String, _
                ByVal Tekst5 As String, ByVal Tekst6 As String, _
                ByVal KasaPoDDV As Decimal, ByVal sIznosSoBukvi As String, _
                ByVal Patnik As String, ByVal Tekst7 As String, ByVal Opis3 As String, _
                ByVal Opis4 As String, ByVal PrikPodg As String, ByVal TekstPred As String, _
                ByVal Razdrobi As String, ByVal PrikBarKod As String, ByVal Opis As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim Dvoen As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim Dvoen2 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim KasaProm As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim ImePr As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim Adr As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim Tel As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim Mst As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim Smetk As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim dBanka As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PDDVB As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PTel As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PEmail As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim Podno1 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim Podno1a As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim Podno2 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim Podno2a As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim Podno3 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim Podno4 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim Podno5 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim Podno6 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim SBUKVI As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim Razdr As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim sNarac As String, sFakt As String

            Dim sLen As Integer, vPol As Integer, vPol3 As Integer, sLen2 As Integer

            ' Both settings are trimmed before comparison; sFakt drives the CALNOREL and QUALEREX
            ' branches below.
            sNarac = TekParam.ZemiStr("CijaNarac").Trim
            sFakt = TekParam.ZemiStr("CijaFakt").Trim

            ' BrojDok is applied to OrgEd, sMarza to BrNal and sTar to TAR1. No Clear precedes
            ' this, so leftovers from earlier calls are applied along with them.
            Dvoen.Value = BrojDok
            pvCollection.Add(Dvoen)
            oRpt.DataDefinition.ParameterFields("OrgEd").ApplyCurrentValues(pvCollection)
            Dvoen2.Value = sMarza
            pvCollection.Add(Dvoen2)
            oRpt.DataDefinition.ParameterFields("BrNal").ApplyCurrentValues(pvCollection)
            Dim TTar As New CrystalDecisions.Shared.ParameterDiscreteValue
            TTar.Value = sTar
            pvCollection.Add(TTar)
            oRpt.DataDefinition.ParameterFields("TAR1").ApplyCurrentValues(pvCollection)
            Dim Pat As New CrystalDecisions.Shared.ParameterDiscreteValue
            Pat.Value = Patnik
            pvCollection.Add(Pat)
            oRpt.DataDefinition.ParameterFields("Patnik").ApplyCurrentValues(pvCollection)

            Dim POp3 As New CrystalDecisions.Shared.ParameterDiscreteValue
            POp3.Value = Opis3
            pvCollection.Add(POp3)
            oRpt.DataDefinition.ParameterFields("Opis3").ApplyCurrentValues(pvCollection)
            Dim POp4 As New CrystalDecisions.Shared.ParameterDiscreteValue
            POp4.Value = Opis4
            pvCollection.Add(POp4)
            oRpt.DataDefinition.ParameterFields("Opis4").ApplyCurrentValues(pvCollection)

            Dim PPrikPodg As New CrystalDecisions.Shared.ParameterDiscreteValue
            PPrikPodg.Value = PrikPodg
            pvCollection.Add(PPrikPodg)
            oRpt.DataDefinition.ParameterFields("PrikPodg").ApplyCurrentValues(pvCollection)

            Dim PrikBK As New CrystalDecisions.Shared.ParameterDiscreteValue
            PrikBK.Value = PrikBarKod
            pvCollection.Add(PrikBK)
            oRpt.DataDefinition.ParameterFields("PrikBarKod").ApplyCurrentValues(pvCollection)

            ' Lengths are measured on the trimmed texts, while the Mid calls below cut the
            ' untrimmed strings.
            sLen = Len(Tekst2.Trim)
            sLen2 = Len(Tekst3.Trim)
            Dim Tekst2a As String = "", Tekst2b As String = "", Tekst3a As String = "", Tekst3b As String = ""
            ' Math.Round rounds half to even. A 301-character text gives 150.5, which rounds to
            ' 150, so the first 150 characters go to Tekst2a and the rest, from character 151, go
            ' to Tekst2b.
            If sLen > 250 Then
                vPol = Konv.ObjVoInt(Math.Round(sLen / 2))
                Tekst2a = Mid(Tekst2, 1, vPol)
                Tekst2b = Mid(Tekst2, vPol + 1)
            Else
                ' Text of 250 characters or fewer stays whole, and the second-half parameter
                ' receives an empty string.
                Tekst2a = Tekst2
                Tekst2b = ""
            End If
            If sLen2 > 250 Then
                ' Same split as for Tekst2. For example, 260 characters gives 130, with characters
                ' 1 to 130 in Tekst3a and 131 onward in Tekst3b.
                vPol3 = Konv.ObjVoInt(Math.Round(sLen2 / 2))
                Tekst3a = Mid(Tekst3, 1, vPol3)
                Tekst3b = Mid(Tekst3, vPol3 + 1)
            Else
                Tekst3a = Tekst3
                Tekst3b = ""
            End If

            ' Odobrenie forms skip both RTF formulas here; DopOdob can set TekstPred for them
            ' separately.
            If KojObrazec <> TipObrazec.Odobrenie Then
                Dim fldDefs As FormulaFieldDefinitions
                Dim fldDef As FormulaFieldDefinition
                fldDefs = oRpt.DataDefinition.FormulaFields
                fldDef = fldDefs("SlobodenTekst")
                ' The formula text is whatever UnvFunkcii.KreirajRTF returns for the free text,
                ' written straight into the formula definition.
                fldDef.Text = UnvFunkcii.KreirajRTF(SlobTekst)
                fldDef = fldDefs("TekstPred")
                fldDef.Text = UnvFunkcii.KreirajRTF(TekstPred)
            End If

            ' sFakt is the trimmed CijaFakt setting. When it is CALNOREL, Faktura and
            ' IspratnicaSoVrednost also get the Opis formula.
            If sFakt = "CALNOREL" Then
                If KojObrazec = TipObrazec.Faktura OrElse KojObrazec = TipObrazec.IspratnicaSoVrednost Then
                    Dim fldDefs As FormulaFieldDefinitions
                    Dim fldDef As FormulaFieldDefinition
                    fldDefs = oRpt.DataDefinition.FormulaFields
                    fldDef = fldDefs("Opis")
                    ' Opis is turned into a quoted formula string literal by doubling embedded
                    ' single quotes. For example, O'Neil becomes 'O''Neil', so the apostrophe does
                    ' not end the literal.
                    fldDef.Text = "'" & Replace(Opis, "'", "''") & "'"
                End If
            End If

            ImePr.Value = ImePret  'PartnNaziv
            pvCollection.Add(ImePr)
            oRpt.DataDefinition.ParameterFields("ImePret").ApplyCurrentValues(pvCollection)
            Adr.Value = Adresa  'PartnAdresa
            pvCollection.Add(Adr)
            oRpt.DataDefinition.ParameterFields("Adresa").ApplyCurrentValues(pvCollection)

            ' For the language "MK" Mesto is passed unchanged; any other code is appended in the
            ' form "(*XX*)". For example, "EN" turns Mesto into Mesto & "(*EN*)".
            Dim jazik_pom As String = Zemi.JazikIzv
            If jazik_pom = "MK" Then
                jazik_pom = ""
            Else
                jazik_pom = "(*" & jazik_pom & "*)"
            End If

            Mst.Value = Mesto & jazik_pom
            pvCollection.Add(Mst)
            oRpt.DataDefinition.ParameterFields("SMesto").ApplyCurrentValues(pvCollection)
            Smetk.Value = Smetka  'PartnSmetka
            pvCollection.Add(Smetk)
            oRpt.DataDefinition.ParameterFields("Smetka").ApplyCurrentValues(pvCollection)
            dBanka.Value = Banka  'FirmaBanka
            pvCollection.Add(dBanka)
            oRpt.DataDefinition.ParameterFields("Banka").ApplyCurrentValues(pvCollection)

            ' DDVBroj here is the String argument, which shadows the class's DDVBroj method within
            ' Fakt.
            PDDVB.Value = DDVBroj
            pvCollection.Add(PDDVB)
            oRpt.DataDefinition.ParameterFields("DDVBroj").ApplyCurrentValues(pvCollection)

            PTel.Value = Telefon
            pvCollection.Add(PTel)
            oRpt.DataDefinition.ParameterFields("Telefon").ApplyCurrentValues(pvCollection)

            PEmail.Value = EMail
            pvCollection.Add(PEmail)
            oRpt.DataDefinition.ParameterFields("EMail").ApplyCurrentValues(pvCollection)

            ' The first half of Tekst2 goes to parameter Tekst2 and the second half to parameter
            ' Tekst2a. Tekst3 is mapped the same way to Tekst3 and Tekst3a.
            Podno1.Value = Tekst2a
            pvCollection.Add(Podno1)
            oRpt.DataDefinition.ParameterFields("Tekst2").ApplyCurrentValues(pvCollection)
            Podno1a.Value = Tekst2b
            pvCollection.Add(Podno1a)
            oRpt.DataDefinition.ParameterFields("Tekst2a").ApplyCurrentValues(pvCollection)

            Podno2.Value = Tekst3a
            pvCollection.Add(Podno2)
            oRpt.DataDefinition.ParameterFields("Tekst3").ApplyCurrentValues(pvCollection)
            Podno2a.Value = Tekst3b
            pvCollection.Add(Podno2a)
            oRpt.DataDefinition.ParameterFields("Tekst3a").ApplyCurrentValues(pvCollection)

            Podno3.Value = Tekst4
            pvCollection.Add(Podno3)
            oRpt.DataDefinition.ParameterFields("Tekst4").ApplyCurrentValues(pvCollection)
            Podno4.Value = Tekst5
            pvCollection.Add(Podno4)
            oRpt.DataDefinition.ParameterFields("Tekst5").ApplyCurrentValues(pvCollection)
            Podno5.Value = Tekst6
            pvCollection.Add(Podno5)
            oRpt.DataDefinition.ParameterFields("Tekst6").ApplyCurrentValues(pvCollection)
            Podno6.Value = Tekst7
            pvCollection.Add(Podno6)
            oRpt.DataDefinition.ParameterFields("Tekst7").ApplyCurrentValues(pvCollection)

            ' sIznosSoBukvi is passed as given to IznosSoBukvi; no conversion of the amount
            ' happens here.
            SBUKVI.Value = sIznosSoBukvi
            pvCollection.Add(SBUKVI)
            oRpt.DataDefinition.ParameterFields("IznosSoBukvi").ApplyCurrentValues(pvCollection)

            Razdr.Value = Razdrobi
            pvCollection.Add(Razdr)
            oRpt.DataDefinition.ParameterFields("Razdrobi").ApplyCurrentValues(pvCollection)

            ' Ends the long string group so that the decimal parameters below do not receive any
            ' of the text values.
            pvCollection.Clear()


            ' Kasa, KasaPoDDV and dToc200 accumulate in that order. Toc200 therefore receives all
            ' three values, and they stay in pvCollection after the method returns.
            KasaProm.Value = Kasa
            pvCollection.Add(KasaProm)
            oRpt.DataDefinition.ParameterFields("Kasa").ApplyCurrentValues(pvCollection)

            Dim KasaP As New CrystalDecisions.Shared.ParameterDiscreteValue
            KasaP.Value = KasaPoDDV
            pvCollection.Add(KasaP)
            oRpt.DataDefinition.ParameterFields("KasaPoDDV").ApplyCurrentValues(pvCollection)

            Dim TTOC As New CrystalDecisions.Shared.ParameterDiscreteValue
            TTOC.Value = dToc200
            pvCollection.Add(TTOC)
            oRpt.DataDefinition.ParameterFields("Toc200").ApplyCurrentValues(pvCollection)


            ' Item lines sort on a field from table 1. Table 2 is used instead for Faktura or
            ' IspratnicaSoVrednost when CijaFakt is QUALEREX, or when the PrikNerealizArt setting is
            ' "D".
            Dim nSubr As Integer
            nSubr = 1
            ' The QUALEREX test is evaluated first. Because And and Or do not short-circuit, every
            ' comparison runs, but the result is the same.
            If sFakt = "QUALEREX" And (KojObrazec = TipObrazec.Faktura Or KojObrazec = TipObrazec.IspratnicaSoVrednost) Then
                nSubr = 2
            ElseIf TekParam.ZemiStr("PrikNerealizArt") = "D" Then
                nSubr = 2
            End If

            Dim OrderField As FieldDefinition

            ' Odobrenie forms keep the report's existing sort; only the codes below change it for
            ' other forms.
            If KojObrazec <> TipObrazec.Odobrenie Then

                ' A sorts by imeart, S by sifra_art, K by Kto and P by Sifra_Podg, all ascending.
                ' Any other code, including an empty one, leaves the sort unchanged.
                If (Podred = "A") Then
                    OrderField = oRpt.Database.Tables(nSubr).Fields("imeart")
                    ' This replaces the field of the report's existing first sort field rather
                    ' than adding a new sort level.
                    oRpt.DataDefinition.SortFields(0).Field = OrderField
                    oRpt.DataDefinition.SortFields(0).SortDirection = CrystalDecisions.Shared.SortDirection.AscendingOrder
                ElseIf (Podred = "S") Then
                    OrderField = oRpt.Database.Tables(nSubr).Fields("sifra_art")
                    oRpt.DataDefinition.SortFields(0).Field = OrderField
                    oRpt.DataDefinition.SortFields(0).SortDirection = CrystalDecisions.Shared.SortDirection.AscendingOrder
                ElseIf (Podred = "K") Then
                    OrderField = oRpt.Database.Tables(nSubr).Fields("Kto")
                    oRpt.DataDefinition.SortFields(0).Field = OrderField
                    oRpt.DataDefinition.SortFields(0).SortDirection = CrystalDecisions.Shared.SortDirection.AscendingOrder
                ElseIf (Podred = "P") Then
                    OrderField = oRpt.Database.Tables(nSubr).Fields("Sifra_Podg")
                    oRpt.DataDefinition.SortFields(0).Field = OrderField
                    oRpt.DataDefinition.SortFields(0).SortDirection = CrystalDecisions.Shared.SortDirection.AscendingOrder
                End If

            End If

            ' Code L is handled only for Faktura and both Ispratnica forms. It sorts on the
            ' PodrPoLokac formula instead of a table field, and it cannot clash with the codes
            ' above because they exclude L.
            If KojObrazec = TipObrazec.Faktura Or KojObrazec = TipObrazec.IspratnicaBezVrednost _
                Or KojObrazec = TipObrazec.IspratnicaSoVrednost Then
                If (Podred = "L") Then
                    OrderField = oRpt.DataDefinition.FormulaFields("PodrPoLokac")
                    oRpt.DataDefinition.SortFields(0).Field = OrderField
                    oRpt.DataDefinition.SortFields(0).SortDirection = CrystalDecisions.Shared.SortDirection.AscendingOrder
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sets only the TekstPred formula, using the same KreirajRTF conversion as Fakt. It applies to
    ''' any form type, including Odobrenie, for which Fakt leaves TekstPred unset.
    ''' </summary>
    Public Sub DopOdob(ByVal TekstPred As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim fldDefs As FormulaFieldDefinitions
            Dim fldDef As FormulaFieldDefinition
            fldDefs = oRpt.DataDefinition.FormulaFields
            fldDef = fldDefs("TekstPred")
            fldDef.Text = UnvFunkcii.KreirajRTF(TekstPred)

        End If

    End Sub

    ''' <summary>
    ''' Applies SpecFormaPec and then SpecFormaTekst without clearing. SpecFormaTekst therefore
    ''' receives both values, plus anything left in pvCollection, and both remain in the collection
    ''' afterwards.
    ''' </summary>
    Public Sub SpecFormaTekst(ByVal SpecFormaPec As String, ByVal SpecFormaTekst As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim p1 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim p2 As New CrystalDecisions.Shared.ParameterDiscreteValue
            p1.Value = SpecFormaPec
            pvCollection.Add(p1)
            oRpt.DataDefinition.ParameterFields("SpecFormaPec").ApplyCurrentValues(pvCollection)
            p2.Value = SpecFormaTekst
            pvCollection.Add(p2)
            oRpt.DataDefinition.ParameterFields("SpecFormaTekst").ApplyCurrentValues(pvCollection)
        End If

    End Sub
End Class
