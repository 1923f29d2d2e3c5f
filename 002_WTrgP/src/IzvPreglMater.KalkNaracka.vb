' Configures a loaded Crystal Reports document, oRpt, for several printed forms. It also builds
' one combined data table and draws a barcode for each packing-list row. Kalk, Naracka, NarPList,
' PromTar and CenovnikAvto each push single discrete values into named report parameters through
' the shared pvCollection. Kalk and Naracka also write RTF free text into formula fields and may
' replace the report's first sort field. These five methods act only when sOutput is "E", "P" or
' "XLS". oRpt must already hold a report that defines every parameter and formula name they use.
' FormirajTabela and BarKodPakLista ignore sOutput. They work on tables in dsTek, and
' FormirajTabela rebinds oRpt to that dataset once the new table is filled.
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports System.Runtime.InteropServices


Partial Public Class IzvPreglMater
    Inherits IzvPreglOpst
#Region "Kalk"
    ''' <summary>
    ''' Fills the calculation report's parameters, free-text formula and sort order. Nothing is set
    ''' unless sOutput is "E", "P" or "XLS". Each ApplyCurrentValues passes every value added to
    ''' pvCollection since its last Clear, so the collection is cleared before each value.
    ''' </summary>
    Overloads Sub Kalk(ByVal BrojDok As String, ByVal sMarza As String, ByVal dToc200 As Decimal, _
                       ByVal sTar As String, ByVal Podred As String, ByVal Kasa As Decimal, _
                       ByVal DaliIspr As String, ByVal KojObrazec As TipObrazec, _
                       ByVal SlobTekst As String, ByVal KasaPoDDV As Decimal, _
                       ByVal sImeCena1 As String, ByVal sDalieSoDanok1 As String, ByVal sImeCena2 As String, ByVal sDalieSoDanok2 As String, _
                       ByVal DaliPrenosnica As String, ByVal OrgEdPoNabavni As String, _
                       ByVal PrikPodg As String, ByVal TrebCenaSoDanok As String, _
                       ByVal DDVBroj As String, ByVal PrikPakuvKalk As String)
        Dim dscr As FormulaFieldDefinitions
        Dim crFormula As FormulaFieldDefinition
        Dim crParam As ParameterDiscreteValue
        Dim crPara As ParameterDiscreteValue
        Dim SortField As CrystalDecisions.CrystalReports.Engine.FieldDefinition

        ' Or evaluates all three comparisons with no short-circuit. Any other sOutput value,
        ' including an empty string, skips every step below, so the report keeps whatever
        ' parameter values, formula text and sort order it already had.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then

            crParam = New ParameterDiscreteValue
            crPara = New ParameterDiscreteValue
            crParam = New ParameterDiscreteValue

            ' Each report parameter gets its own ParameterDiscreteValue. The object is placed
            ' alone in pvCollection just before ApplyCurrentValues for that one name.
            Dim crImeCena1 As New ParameterDiscreteValue
            Dim crDaliSoDanok1 As New ParameterDiscreteValue
            Dim crImeCena2 As New ParameterDiscreteValue
            Dim crDaliSoDanok2 As New ParameterDiscreteValue
            Dim crTar As New ParameterDiscreteValue
            Dim crKasaPoDDV As New ParameterDiscreteValue
            Dim crDPren As New ParameterDiscreteValue
            Dim crKasa As New ParameterDiscreteValue
            Dim crDaliIsp As New ParameterDiscreteValue
            Dim crPrikPodg As New ParameterDiscreteValue
            Dim crDDVBroj As New ParameterDiscreteValue
            Dim crTermTrs As New ParameterDiscreteValue
            Dim crPakuv As New ParameterDiscreteValue

            With pvCollection
                crImeCena1.Value = sImeCena1
                ' The collection is emptied before each value, so each parameter gets only its own.
                .Clear()
                .Add(crImeCena1)
                ' The quoted names must match the parameter names defined in the loaded report
                ' exactly. Argument names and parameter names often differ, so the pairing shown
                ' in each block is the only mapping.
                oRpt.DataDefinition.ParameterFields("ImeCena1").ApplyCurrentValues(pvCollection)

                crImeCena2.Value = sImeCena2
                .Clear()
                .Add(crImeCena2)
                oRpt.DataDefinition.ParameterFields("ImeCena2").ApplyCurrentValues(pvCollection)

                crDaliSoDanok1.Value = sDalieSoDanok1
                .Clear()
                .Add(crDaliSoDanok1)
                oRpt.DataDefinition.ParameterFields("DanokCena1").ApplyCurrentValues(pvCollection)

                crDaliSoDanok2.Value = sDalieSoDanok2
                .Clear()
                .Add(crDaliSoDanok2)
                oRpt.DataDefinition.ParameterFields("DanokCena2").ApplyCurrentValues(pvCollection)

                ' BrojDok fills the "OrgEd" parameter and sMarza fills "BrNal". The argument names
                ' do not match the parameter names, so a change to either side must follow these
                ' pairs.
                crParam.Value = BrojDok
                .Clear()
                .Add(crParam)
                oRpt.DataDefinition.ParameterFields("OrgEd").ApplyCurrentValues(pvCollection)

                crPara.Value = sMarza
                .Clear()
                .Add(crPara)
                oRpt.DataDefinition.ParameterFields("BrNal").ApplyCurrentValues(pvCollection)

                crTar.Value = sTar
                .Clear()
                .Add(crTar)
                oRpt.DataDefinition.ParameterFields("TAR1").ApplyCurrentValues(pvCollection)

                crDaliIsp.Value = DaliIspr
                .Clear()
                .Add(crDaliIsp)
                oRpt.DataDefinition.ParameterFields("DaliIspr").ApplyCurrentValues(pvCollection)

                crDPren.Value = OrgEdPoNabavni
                .Clear()
                .Add(crDPren)
                oRpt.DataDefinition.ParameterFields("OrgEdPoNabavni").ApplyCurrentValues(pvCollection)

                ' Only the listed form types get one extra parameter each. For any other
                ' KojObrazec, the PrikPodg, TrebCenaSoDanok, DDVBroj and PrikPakuvKalk arguments
                ' are ignored. For example, TipObrazec.PLT sets only "DDVBroj", and
                ' TipObrazec.Kalkulacija sets only "PrikPakuv".
                Select Case KojObrazec
                    Case TipObrazec.Priemnica, TipObrazec.Trebuvanje, TipObrazec.TrebuvanjeKolic
                        crPrikPodg.Value = PrikPodg
                        .Clear()
                        .Add(crPrikPodg)
                        oRpt.DataDefinition.ParameterFields("PrikPodg").ApplyCurrentValues(pvCollection)

                        Dim crTrSoDanok As New ParameterDiscreteValue
                        crTrSoDanok.Value = TrebCenaSoDanok
                        .Clear()
                        .Add(crTrSoDanok)
                        oRpt.DataDefinition.ParameterFields("TrebCenaSoDanok").ApplyCurrentValues(pvCollection)

                    Case TipObrazec.PLT
                        crDDVBroj.Value = DDVBroj
                        .Clear()
                        .Add(crDDVBroj)
                        oRpt.DataDefinition.ParameterFields("DDVBroj").ApplyCurrentValues(pvCollection)

                    Case TipObrazec.Kalkulacija, TipObrazec.PList
                        crPakuv.Value = PrikPakuvKalk
                        .Clear()
                        .Add(crPakuv)
                        oRpt.DataDefinition.ParameterFields("PrikPakuv").ApplyCurrentValues(pvCollection)
                End Select

                Dim imeDest As String = ""

                'Slobodni tekstovi
                dscr = oRpt.DataDefinition.FormulaFields
                ' The formula field "SlobodenTekst" has its whole text replaced by the RTF that
                ' UnvFunkcii.KreirajRTF builds from SlobTekst. This is a formula change, not a
                ' parameter, so pvCollection is not involved.
                crFormula = dscr("SlobodenTekst")
                crFormula.Text = UnvFunkcii.KreirajRTF(SlobTekst)

                crTermTrs.Value = DaliPrenosnica
                .Clear()
                .Add(crTermTrs)
                oRpt.DataDefinition.ParameterFields("DaliPrenosnica").ApplyCurrentValues(pvCollection)

                ' Clear comes before the value is set here, unlike the other blocks. The result is
                ' the same because the collection holds only crKasa when ApplyCurrentValues runs.
                .Clear()
                crKasa.Value = Kasa
                .Add(crKasa)
                oRpt.DataDefinition.ParameterFields("Kasa").ApplyCurrentValues(pvCollection)

                Dim crKasaP As New ParameterDiscreteValue
                crKasaP.Value = KasaPoDDV
                .Clear()
                .Add(crKasaP)
                oRpt.DataDefinition.ParameterFields("KasaPoDDV").ApplyCurrentValues(pvCollection)

                ' A new object is created for Toc200 rather than changing the Value of the object
                ' already applied to "BrNal".
                crPara = New ParameterDiscreteValue
                crPara.Value = dToc200
                .Clear()
                .Add(crPara)
                oRpt.DataDefinition.ParameterFields("Toc200").ApplyCurrentValues(pvCollection)

                ' Advanced Sorting

                If Podred = "A" Then
                    ' Sorting changes only when Podred is "A". The first sort field is then
                    ' pointed at "imeart" in the first database table (index 0) and set to
                    ' ascending. The report must already define at least one sort field. Any other
                    ' Podred leaves the report's own sort order in place.
                    SortField = oRpt.Database.Tables(0).Fields("imeart")
                    oRpt.DataDefinition.SortFields(0).Field = SortField
                    oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.AscendingOrder
                End If
            End With
        End If
    End Sub
#End Region

#Region "Naracka"
    ''' <summary>
    ''' Fills the order form: parameters, two free-text formulas and the sort order, again only for
    ''' outputs "E", "P" and "XLS". pvCollection is emptied before each value.
    ''' </summary>
    Overloads Sub Naracka(ByVal BrojDok As String, ByVal sMarza As String, ByVal dToc200 As Decimal, _
                          ByVal sTar As String, ByVal Podred As String, _
                          ByVal Kasa As Decimal, ByVal DaliIspr As String, ByVal KojObrazec As TipObrazec, ByVal ImePret As String, _
                          ByVal Adresa As String, ByVal Mesto As String, ByVal Smetka As String, ByVal Banka As String, _
                          ByVal DDVBroj As String, ByVal Telefon As String, ByVal EMail As String, ByVal SlobTekst As String, _
                          ByVal Tekst2 As String, ByVal Tekst3 As String, ByVal Tekst4 As String, ByVal Tekst5 As String, ByVal Tekst6 As String, _
                          ByVal KasaPoDDV As Decimal, ByVal sIznosSoBukvi As String, ByVal Patnik As String, ByVal Tekst7 As String, _
                          ByVal Opis3 As String, ByVal Opis4 As String, ByVal PrikPodg As String, ByVal TekstPred As String, ByVal Razdrobi As String, ByVal PrikBarKod As String)
        Dim SortField As CrystalDecisions.CrystalReports.Engine.FieldDefinition
        ' LargeStr1 and LargeStr2 hold the trimmed lengths of Tekst2 and Tekst3. LargeStr3 and
        ' LargeStr4 hold the split points used when those texts are long.
        Dim LargeStr1, LargeStr2, LargeStr3, LargeStr4 As Integer
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            'OrgEd
            Dim crParam As New ParameterDiscreteValue
            Dim crPara As New ParameterDiscreteValue
            Dim crPocToc200 As New ParameterDiscreteValue
            crParam.Value = BrojDok
            pvCollection.Clear()
            pvCollection.Add(crParam)
            oRpt.DataDefinition.ParameterFields("OrgEd").ApplyCurrentValues(pvCollection)

            'BrNal
            crPara.Value = sMarza
            pvCollection.Clear()
            pvCollection.Add(crPara)
            oRpt.DataDefinition.ParameterFields("BrNal").ApplyCurrentValues(pvCollection)

            'TAR1
            Dim crTar As New ParameterDiscreteValue
            crTar.Value = sTar
            pvCollection.Clear()
            pvCollection.Add(crTar)
            oRpt.DataDefinition.ParameterFields("TAR1").ApplyCurrentValues(pvCollection)

            Dim crPatnik As New ParameterDiscreteValue
            crPatnik.Value = Patnik
            pvCollection.Clear()
            pvCollection.Add(crPatnik)
            oRpt.DataDefinition.ParameterFields("Patnik").ApplyCurrentValues(pvCollection)

            Dim crOpis3 As New ParameterDiscreteValue
            crOpis3.Value = Opis3
            pvCollection.Clear()
            pvCollection.Add(crOpis3)
            oRpt.DataDefinition.ParameterFields("Opis3").ApplyCurrentValues(pvCollection)

            Dim crOpis4 As New ParameterDiscreteValue
            crOpis4.Value = Opis4
            pvCollection.Clear()
            pvCollection.Add(crOpis4)
            oRpt.DataDefinition.ParameterFields("Opis4").ApplyCurrentValues(pvCollection)

            Dim crPrikPodg As New ParameterDiscreteValue
            crPrikPodg.Value = PrikPodg
            pvCollection.Clear()
            pvCollection.Add(crPrikPodg)
            oRpt.DataDefinition.ParameterFields("PrikPodg").ApplyCurrentValues(pvCollection)

            Dim crPrikBarKod As New ParameterDiscreteValue
            crPrikBarKod.Value = PrikBarKod
            pvCollection.Clear()
            pvCollection.Add(crPrikBarKod)
            oRpt.DataDefinition.ParameterFields("PrikBarKod").ApplyCurrentValues(pvCollection)

            Dim crImePret As New ParameterDiscreteValue
            Dim crAdresa As New ParameterDiscreteValue
            Dim crMesto As New ParameterDiscreteValue
            Dim crSmetka As New ParameterDiscreteValue
            Dim crBanka As New ParameterDiscreteValue
            Dim crDDVBroj As New ParameterDiscreteValue
            Dim crTelefon As New ParameterDiscreteValue
            Dim crEMail As New ParameterDiscreteValue
            Dim crTekst2 As New ParameterDiscreteValue
            Dim crTekst2a As New ParameterDiscreteValue
            Dim crTekst3 As New ParameterDiscreteValue
            Dim crTekst3a As New ParameterDiscreteValue
            Dim crTekst4 As New ParameterDiscreteValue
            Dim crTekst5 As New ParameterDiscreteValue
            Dim crTekst6 As New ParameterDiscreteValue
            Dim crTekst7 As New ParameterDiscreteValue
            Dim crKasaPoDDV As New ParameterDiscreteValue
            Dim crRazdrobi As New ParameterDiscreteValue

            ' Texts longer than 250 trimmed characters are cut into two halves sent as separate
            ' parameters. Math.Round on a Double uses round-half-to-even. A length of 301 gives
            ' 150.5, which rounds to 150, so Mid takes characters 1 to 150 and the rest from 151.
            ' A length of 303 gives 151.5, which rounds to 152.
            LargeStr1 = Len(Tekst2.Trim)
            LargeStr2 = Len(Tekst3.Trim)
            Dim Tekst2a, Tekst2b, Tekst3a, Tekst3b As String
            Tekst2a = ""
            Tekst2b = ""
            Tekst3a = ""
            Tekst3b = ""
            If LargeStr1 > 250 Then
                LargeStr3 = Konv.ObjVoInt(Math.Round(LargeStr1 / 2))
                Tekst2a = Mid(Tekst2, 1, LargeStr3)
                Tekst2b = Mid(Tekst2, LargeStr3 + 1)
            Else
                Tekst2a = Tekst2
                Tekst2b = ""
            End If
            If LargeStr2 > 250 Then
                LargeStr4 = Konv.ObjVoInt(Math.Round(LargeStr2 / 2))
                Tekst3a = Mid(Tekst3, 1, LargeStr4)
                Tekst3b = Mid(Tekst3, LargeStr4 + 1)
            Else
                Tekst3a = Tekst3
                Tekst3b = ""
            End If

            ' For TipObrazec.Odobrenie, the two free-text formulas are left untouched, and so is
            ' sorting further down. All the parameters below are still set for every form type.
            If KojObrazec <> TipObrazec.Odobrenie Then
                Dim dscr As FormulaFieldDefinitions
                Dim crFormula As FormulaFieldDefinition

                Dim imeDest As String = ""

                'Slobodni tekstovi
                dscr = oRpt.DataDefinition.FormulaFields
                crFormula = dscr("SlobodenTekst")
                crFormula.Text = UnvFunkcii.KreirajRTF(SlobTekst)

                ' "TekstPred" gets the same RTF conversion as "SlobodenTekst". Both formula fields
                ' must exist in every report used with a non-Odobrenie form.
                crFormula = dscr("TekstPred")
                crFormula.Text = UnvFunkcii.KreirajRTF(TekstPred)
            End If

            crImePret.Value = ImePret
            pvCollection.Clear()
            pvCollection.Add(crImePret)
            oRpt.DataDefinition.ParameterFields("ImePret").ApplyCurrentValues(pvCollection)

            crAdresa.Value = Adresa
            pvCollection.Clear()
            pvCollection.Add(crAdresa)
            oRpt.DataDefinition.ParameterFields("Adresa").ApplyCurrentValues(pvCollection)

            ' Zemi.JazikIzv decides a suffix on the place text. "MK" adds nothing. Any other code
            ' is wrapped as "(*code*)", so Mesto "X" with code "EN" becomes "X(*EN*)". The result
            ' goes to the parameter "SMesto", not "Mesto".
            Dim sM As String
            sM = Zemi.JazikIzv
            If sM = "MK" Then
                sM = ""
            Else
                sM = "(*" & sM & "*)"
            End If
            crMesto.Value = Mesto & sM
            pvCollection.Clear()
            pvCollection.Add(crMesto)
            oRpt.DataDefinition.ParameterFields("SMesto").ApplyCurrentValues(pvCollection)

            crSmetka.Value = Smetka
            pvCollection.Clear()
            pvCollection.Add(crSmetka)
            oRpt.DataDefinition.ParameterFields("Smetka").ApplyCurrentValues(pvCollection)

            crBanka.Value = Banka
            pvCollection.Clear()
            pvCollection.Add(crBanka)
            oRpt.DataDefinition.ParameterFields("Banka").ApplyCurrentValues(pvCollection)

            crDDVBroj.Value = DDVBroj
            pvCollection.Clear()
            pvCollection.Add(crDDVBroj)
            oRpt.DataDefinition.ParameterFields("DDVBroj").ApplyCurrentValues(pvCollection)

            crTelefon.Value = Telefon
            pvCollection.Clear()
            pvCollection.Add(crTelefon)
            oRpt.DataDefinition.ParameterFields("Telefon").ApplyCurrentValues(pvCollection)

            crEMail.Value = EMail
            pvCollection.Clear()
            pvCollection.Add(crEMail)
            oRpt.DataDefinition.ParameterFields("EMail").ApplyCurrentValues(pvCollection)

            ' The "Tekst2" parameter gets the first half (Tekst2a), and the "Tekst2a" parameter
            ' gets the second half held in the local Tekst2b. The same shift applies to Tekst3 and
            ' Tekst3a.
            crTekst2.Value = Tekst2a
            pvCollection.Clear()
            pvCollection.Add(crTekst2)
            oRpt.DataDefinition.ParameterFields("Tekst2").ApplyCurrentValues(pvCollection)

            crTekst2a.Value = Tekst2b
            pvCollection.Clear()
            pvCollection.Add(crTekst2a)
            oRpt.DataDefinition.ParameterFields("Tekst2a").ApplyCurrentValues(pvCollection)

            crTekst3.Value = Tekst3a
            pvCollection.Clear()
            pvCollection.Add(crTekst3)
            oRpt.DataDefinition.ParameterFields("Tekst3").ApplyCurrentValues(pvCollection)

            crTekst3a.Value = Tekst3b
            pvCollection.Clear()
            pvCollection.Add(crTekst3a)
            oRpt.DataDefinition.ParameterFields("Tekst3a").ApplyCurrentValues(pvCollection)

            crTekst4.Value = Tekst4
            pvCollection.Clear()
            pvCollection.Add(crTekst4)
            oRpt.DataDefinition.ParameterFields("Tekst4").ApplyCurrentValues(pvCollection)

            crTekst5.Value = Tekst5
            pvCollection.Clear()
            pvCollection.Add(crTekst5)
            oRpt.DataDefinition.ParameterFields("Tekst5").ApplyCurrentValues(pvCollection)

            crTekst6.Value = Tekst6
            pvCollection.Clear()
            pvCollection.Add(crTekst6)
            oRpt.DataDefinition.ParameterFields("Tekst6").ApplyCurrentValues(pvCollection)

            crTekst7.Value = Tekst7
            pvCollection.Clear()
            pvCollection.Add(crTekst7)
            oRpt.DataDefinition.ParameterFields("Tekst7").ApplyCurrentValues(pvCollection)

            ' The object named crKasaPoDDV carries the text sIznosSoBukvi to "IznosSoBukvi". The
            ' decimal KasaPoDDV goes separately through crKasaP to "KasaPoDDV" further down.
            crKasaPoDDV.Value = sIznosSoBukvi
            pvCollection.Clear()
            pvCollection.Add(crKasaPoDDV)
            oRpt.DataDefinition.ParameterFields("IznosSoBukvi").ApplyCurrentValues(pvCollection)

            crRazdrobi.Value = Razdrobi
            pvCollection.Clear()
            pvCollection.Add(crRazdrobi)
            oRpt.DataDefinition.ParameterFields("Razdrobi").ApplyCurrentValues(pvCollection)


            ' For a String, "= Nothing" is also true for an empty string. Either way DaliIspr
            ' becomes "", so the report never gets a null for "DaliIspr".
            If DaliIspr = Nothing Then DaliIspr = ""
            Dim crDaliIsp As New ParameterDiscreteValue
            crDaliIsp.Value = DaliIspr
            pvCollection.Clear()
            pvCollection.Add(crDaliIsp)
            oRpt.DataDefinition.ParameterFields("DaliIspr").ApplyCurrentValues(pvCollection)
            ' The collection is emptied here because the Kasa block below adds its value without
            ' its own Clear.
            pvCollection.Clear()

            Dim crKasa As New ParameterDiscreteValue
            crKasa.Value = Kasa
            pvCollection.Add(crKasa)
            oRpt.DataDefinition.ParameterFields("Kasa").ApplyCurrentValues(pvCollection)

            Dim crKasaP As New ParameterDiscreteValue
            crKasaP.Value = KasaPoDDV
            pvCollection.Clear()
            pvCollection.Add(crKasaP)
            oRpt.DataDefinition.ParameterFields("KasaPoDDV").ApplyCurrentValues(pvCollection)

            crPocToc200.Value = dToc200
            pvCollection.Clear()
            pvCollection.Add(crPocToc200)
            oRpt.DataDefinition.ParameterFields("Toc200").ApplyCurrentValues(pvCollection)


            ' Advanced Sorting
            If KojObrazec <> TipObrazec.Odobrenie Then
                If Podred = "A" Then
                    SortField = oRpt.Database.Tables(1).Fields("imeart")
                    oRpt.DataDefinition.SortFields(0).Field = SortField
                    oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.AscendingOrder
                ElseIf Podred = "S" Then
                    SortField = oRpt.Database.Tables(1).Fields("sifra_art")
                    oRpt.DataDefinition.SortFields(0).Field = SortField
                    oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.AscendingOrder
                ElseIf Podred = "K" Then
                    SortField = oRpt.Database.Tables(1).Fields("Kto")
                    oRpt.DataDefinition.SortFields(0).Field = SortField
                    oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.AscendingOrder
                ElseIf Podred = "L" Then
                    SortField = oRpt.Database.Tables(1).Fields("KatLokacija")
                    oRpt.DataDefinition.SortFields(0).Field = SortField
                    oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.AscendingOrder
                ElseIf Podred = "P" Then
                    SortField = oRpt.Database.Tables(1).Fields("Sifra_Podg")
                    oRpt.DataDefinition.SortFields(0).Field = SortField
                    oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.AscendingOrder
                ElseIf Podred = "B" Then
                    SortField = oRpt.Database.Tables(1).Fields("Sifra_Drg")
                    oRpt.DataDefinition.SortFields(0).Field = SortField
                    oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.AscendingOrder
                End If
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Fills the packing-list order report. Here SlobTekst is a plain parameter, not RTF formula
    ''' text, and BrNar fills OrgEd. pvCollection is emptied before each value, so no earlier
    ''' values travel with SlobTekst and BrNar.
    ''' </summary>
    Overloads Sub NarPList(ByVal BrNar As String, ByVal SlobTekst As String, _
                           ByVal Kasa As Decimal, ByVal KasaPoDDv As Decimal)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim crSlobTekst As New ParameterDiscreteValue
            Dim crBrNar As New ParameterDiscreteValue
            Dim crKasa As New ParameterDiscreteValue
            Dim crKasaPoDDV As New ParameterDiscreteValue

            crSlobTekst.Value = SlobTekst
            pvCollection.Clear()
            pvCollection.Add(crSlobTekst)
            oRpt.DataDefinition.ParameterFields("SlobTekst").ApplyCurrentValues(pvCollection)

            ' OrgEd here carries BrNar. Kalk and Naracka fill the same parameter name from their
            ' BrojDok argument.
            crBrNar.Value = BrNar
            pvCollection.Clear()
            pvCollection.Add(crBrNar)
            oRpt.DataDefinition.ParameterFields("OrgEd").ApplyCurrentValues(pvCollection)

            pvCollection.Clear()
            crKasa.Value = Kasa
            pvCollection.Add(crKasa)
            oRpt.DataDefinition.ParameterFields("Kasa").ApplyCurrentValues(pvCollection)

            crKasaPoDDV.Value = KasaPoDDv
            pvCollection.Clear()
            pvCollection.Add(crKasaPoDDV)
            oRpt.DataDefinition.ParameterFields("KasaPoDDV").ApplyCurrentValues(pvCollection)

        End If
    End Sub

    ''' <summary>
    ''' Builds a table named "Zbirna" in dsTek that stacks two sources and then makes dsTek the
    ''' report's data source. Rows from ImeTabela2 come first and carry only POsn (also copied into
    ''' POsnPren), PTar, KrVred and PocVred, with every amount column set to zero. Rows from
    ''' ImeTabela1 follow with their amounts, and KrVred and PocVred are set to zero. Summing any
    ''' column over Zbirna therefore adds the two sources without counting a value twice. The method
    ''' can run only once per dsTek, because adding a second table with the name "Zbirna" throws
    ''' DuplicateNameException.
    ''' </summary>
    Sub FormirajTabela(ByVal ImeTabela1 As String, ByVal ImeTabela2 As String)
        Dim dr As DataRow
        Dim drNew As DataRow
        Dim dt As New DataTable("Zbirna")
        Dim dtPrv As New DataTable
        Dim dtVtor As New DataTable

        ' Only the name of dt is used. A new, separate table is created inside dsTek, and every
        ' column and row below goes into that dataset table while dt stays empty.
        dsTek.Tables.Add(dt.TableName)

        With dsTek.Tables(dt.TableName).Columns
            .Add("Danok1", GetType(Decimal))
            .Add("Danok2", GetType(Decimal))
            .Add("PDanok1", GetType(Decimal))
            .Add("PDanok2", GetType(Decimal))
            .Add("PTar", GetType(String))
            .Add("POsn", GetType(Decimal))
            .Add("POsnPren", GetType(Decimal))
            .Add("MagIznos", GetType(Decimal))
            .Add("MagIznosDan", GetType(Decimal))
            .Add("NabIznos", GetType(Decimal))
            .Add("NabVr", GetType(Decimal))
            .Add("Rabat", GetType(Decimal))
            .Add("KrVred", GetType(Decimal))
            .Add("PocVred", GetType(Decimal))
        End With

        ' Copy takes both structure and rows, so the loops read snapshots and never touch the
        ' source tables in dsTek.
        dtPrv = dsTek.Tables(ImeTabela1).Copy
        dtVtor = dsTek.Tables(ImeTabela2).Copy
        For Each dr In dtVtor.Rows
            drNew = dsTek.Tables(dt.TableName).NewRow
            drNew("Danok1") = 0
            drNew("Danok2") = 0
            drNew("MagIznos") = 0
            drNew("MagIznosDan") = 0
            drNew("NabIznos") = 0
            drNew("NabVr") = 0
            drNew("PDanok1") = 0
            drNew("PDanok2") = 0
            ' These rows have no separate carried-over base, so POsn is written into both POsn and
            ' POsnPren.
            drNew("POsn") = dr("POsn")
            drNew("POsnPren") = dr("POsn")
            drNew("Rabat") = 0

            drNew("PTar") = dr("PTar")
            drNew("KrVred") = dr("KrVred")
            drNew("PocVred") = dr("PocVred")

            dsTek.Tables(dt.TableName).Rows.Add(drNew)
        Next

        ' Each column named on the right must exist in ImeTabela1. Reading a missing column name
        ' from a DataRow throws ArgumentException, which stops the build partway with Zbirna
        ' already added to dsTek.
        For Each dr In dtPrv.Rows
            drNew = dsTek.Tables(dt.TableName).NewRow
            drNew("Danok1") = dr("Danok1")
            drNew("Danok2") = dr("Danok2")
            drNew("MagIznos") = dr("MagIznos")
            drNew("MagIznosDan") = dr("MagIznosDan")
            drNew("NabIznos") = dr("NabIznos")
            drNew("NabVr") = dr("NabVr")
            drNew("PDanok1") = dr("PDanok1")
            drNew("PDanok2") = dr("PDanok2")
            drNew("POsn") = dr("POsn")
            drNew("POsnPren") = dr("POsnPren")
            drNew("Rabat") = dr("Rabat")
            drNew("PTar") = dr("PTar")
            drNew("KrVred") = 0
            drNew("PocVred") = 0

            dsTek.Tables(dt.TableName).Rows.Add(drNew)
        Next

        ' SetDataSource runs after Zbirna is filled, so the report gets the whole dataset,
        ' including the new table.
        oRpt.SetDataSource(dsTek)
    End Sub

    ''' <summary>
    ''' For each row of the named table, builds a barcode text and draws it. There is no sOutput
    ''' check and no return value, so the result exists only in whatever SlikaBarKod.NaslikajBarKod
    ''' produces.
    ''' </summary>
    Sub BarKodPakLista(ByVal ImeTabela As String)
        Dim dr As DataRow
        Dim sCode As String
        For Each dr In dsTek.Tables(ImeTabela).Rows
            ' The code is "2020", then Sifra_Art as text, then Kolicina with three decimals and
            ' the separator removed, passed through TekProm.SrediSifra with 7. For example,
            ' Kolicina 12.5 formats as "12.500" and becomes "12500" before SrediSifra.
            sCode = "2020" & Konv.ObjVoStr(dr("Sifra_Art")) & TekProm.SrediSifra(Replace(Format(dr("Kolicina"), "############0.000"), ".", ""), 7)
            SlikaBarKod.NaslikajBarKod(sCode, 1, 40)
        Next dr
    End Sub

    ''' <summary>
    ''' Fills the tariff change report's three parameters for outputs "E", "P" and "XLS".
    ''' pvCollection is emptied before each value, so no values from earlier calls go along.
    ''' </summary>
    Overloads Sub PromTar(ByVal Danok As String, ByVal Razliki As String, ByVal PrikPod1 As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then

            Dim crSoDanok As New ParameterDiscreteValue
            Dim crSoRazliki As New ParameterDiscreteValue
            Dim crPrikPod1 As New ParameterDiscreteValue

            ' Danok fills "SoDanok", Razliki fills "SoRazliki" and PrikPod1 fills "PrikPod1". No
            ' other report state changes.
            crSoDanok.Value = Danok
            pvCollection.Clear()
            pvCollection.Add(crSoDanok)
            oRpt.DataDefinition.ParameterFields("SoDanok").ApplyCurrentValues(pvCollection)

            crSoRazliki.Value = Razliki
            pvCollection.Clear()
            pvCollection.Add(crSoRazliki)
            oRpt.DataDefinition.ParameterFields("SoRazliki").ApplyCurrentValues(pvCollection)

            crPrikPod1.Value = PrikPod1
            pvCollection.Clear()
            pvCollection.Add(crPrikPod1)
            oRpt.DataDefinition.ParameterFields("PrikPod1").ApplyCurrentValues(pvCollection)

        End If
    End Sub

    ''' <summary>
    ''' Sets the four parameters of the price-list report for outputs "E", "P" and "XLS", emptying
    ''' pvCollection before each value. The local names cross over: crSoDanok carries Danok to
    ''' "PrikSoDanok", while crDanok carries DalieSoDanok to "DalieSoDanok".
    ''' </summary>
    Overloads Sub CenovnikAvto(ByVal Danok As String, ByVal sKojaCena As String, ByVal DalieSoDanok As String, ByVal sGrpBy As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then

            Dim crSoDanok As New ParameterDiscreteValue
            Dim crKojaCena As New ParameterDiscreteValue
            Dim crDanok As New ParameterDiscreteValue
            Dim crGrupA As New ParameterDiscreteValue

            crSoDanok.Value = Danok
            pvCollection.Clear()
            pvCollection.Add(crSoDanok)
            oRpt.DataDefinition.ParameterFields("PrikSoDanok").ApplyCurrentValues(pvCollection)

            crKojaCena.Value = sKojaCena
            pvCollection.Clear()
            pvCollection.Add(crKojaCena)
            oRpt.DataDefinition.ParameterFields("KojaCena").ApplyCurrentValues(pvCollection)

            crDanok.Value = DalieSoDanok
            pvCollection.Clear()
            pvCollection.Add(crDanok)
            oRpt.DataDefinition.ParameterFields("DalieSoDanok").ApplyCurrentValues(pvCollection)

            ' sGrpBy fills the parameter "GroupBy". crGrupA, unlike the other local names here,
            ' matches neither the argument name nor the parameter name.
            crGrupA.Value = sGrpBy

            pvCollection.Clear()
            pvCollection.Add(crGrupA)
            oRpt.DataDefinition.ParameterFields("GroupBy").ApplyCurrentValues(pvCollection)

        End If
    End Sub
End Class
