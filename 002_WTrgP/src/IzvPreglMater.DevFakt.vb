' Fills the parameter fields and some formula fields of the Crystal Reports document held in oRpt
' for invoice, proforma, loading and tax-return printouts, and can override the invoices' first
' sort field. Each method works only when sOutput is "E", "P" or "XLS"; otherwise it returns
' without touching the report. All of them share pvCollection: every value is appended to it and
' the whole collection is passed to ApplyCurrentValues for the next named parameter. Among these
' methods, only DevFakt and DevProFakt clear it, and only just before the amount, so what a method
' passes depends on what earlier calls left behind. oRpt must already reference a report whose
' fields carry these exact names, and a few values are read from settings through TekParam.ZemiStr
' rather than taken from arguments.
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class IzvPreglMater
    Inherits WTrgP.IzvPreglOpst

    ''' <summary>
    ''' Fills the foreign-currency invoice report in oRpt from the caller's values. It does nothing
    ''' unless sOutput is "E", "P" or "XLS", so any other output leaves the report's parameters and
    ''' sort order exactly as loaded. Compared with DevProFakt it also sets Parity and AltKolic, and
    ''' it skips the sort when CijaDevFakt is "FENRALOR".
    ''' </summary>
    Public Sub DevFakt(ByVal BrojDok As String, ByVal sTar As String, ByVal Podred As String, ByVal ImeVal As String, _
                       ByVal ImePret As String, _
                       ByVal Adresa As String, ByVal Mesto As String, ByVal Smetka As String, ByVal Banka As String, _
                       ByVal DDVBroj As String, ByVal Telefon As String, ByVal EMail As String, ByVal SlobTekst As String, _
                       ByVal Tekst2 As String, ByVal Tekst3 As String, _
                       ByVal Tekst4 As String, ByVal Tekst5 As String, ByVal Tekst6 As String, _
                       ByVal Koleti As String, ByVal Bruto As String, ByVal Neto As String, ByVal Swift As String, _
                       ByVal Vozilo As String, ByVal sIznosSoBukvi As String, ByVal Paleti As String, ByVal Tekst7 As String, _
                       ByVal TekstPred As String, ByVal dDevIznos As Decimal, ByVal PrikBarKod As String, _
                       ByVal Parity As String, ByVal AltKolic As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            ' Trimmed so that spaces around the stored setting do not stop the "FENRALOR" match
            ' further down.
            Dim SModul As String = TekParam.ZemiStr("CijaDevFakt").Trim
            Dim pvImeFirma As New ParameterDiscreteValue()
            Dim pvAdresa As New ParameterDiscreteValue()
            Dim pvMesto As New ParameterDiscreteValue()
            Dim pvSmetka As New ParameterDiscreteValue()
            Dim pvBanka As New ParameterDiscreteValue()
            Dim pvBroj As New ParameterDiscreteValue()
            Dim pvDDVBroj As New ParameterDiscreteValue()
            Dim pvTelefon As New ParameterDiscreteValue()
            Dim pvEMail As New ParameterDiscreteValue()
            Dim pvTekst2 As New ParameterDiscreteValue()
            Dim pvTar As New ParameterDiscreteValue()
            Dim pvTekst3 As New ParameterDiscreteValue()
            Dim pvTekst4 As New ParameterDiscreteValue()
            Dim pvNazMestKup As New ParameterDiscreteValue()
            Dim pvSlobodenTekst As New ParameterDiscreteValue()
            Dim pvTekst5 As New ParameterDiscreteValue()
            Dim pvTekst6 As New ParameterDiscreteValue()
            Dim pvDevIznos As New ParameterDiscreteValue()

            ' pvCollection is not cleared at the start, so OrgEd receives whatever earlier calls
            ' left in it, followed by BrojDok. From here to the Clear before DevIznos, each
            ' ApplyCurrentValues call passes every value appended so far, newest last. TAR1 gets
            ' the leftovers, BrojDok and sTar; ImeVal gets those plus ImeVal; and so on.
            pvBroj.Value = BrojDok
            pvCollection.Add(pvBroj)
            oRpt.DataDefinition.ParameterFields("OrgEd").ApplyCurrentValues(pvCollection)

            pvTar.Value = sTar
            pvCollection.Add(pvTar)
            oRpt.DataDefinition.ParameterFields("TAR1").ApplyCurrentValues(pvCollection)

            pvNazMestKup.Value = ImeVal
            pvCollection.Add(pvNazMestKup)
            oRpt.DataDefinition.ParameterFields("ImeVal").ApplyCurrentValues(pvCollection)

            ' Koleti through PrikBarKod are plain pass-throughs. Each string goes to the report
            ' exactly as given, and an empty string is passed as is, not skipped.
            Dim pvKoleti As New ParameterDiscreteValue()
            pvKoleti.Value = Koleti
            pvCollection.Add(pvKoleti)
            oRpt.DataDefinition.ParameterFields("Koleti").ApplyCurrentValues(pvCollection)

            Dim pvBruto As New ParameterDiscreteValue()
            pvBruto.Value = Bruto
            pvCollection.Add(pvBruto)
            oRpt.DataDefinition.ParameterFields("Bruto").ApplyCurrentValues(pvCollection)

            Dim pvNeto As New ParameterDiscreteValue()
            pvNeto.Value = Neto
            pvCollection.Add(pvNeto)
            oRpt.DataDefinition.ParameterFields("Neto").ApplyCurrentValues(pvCollection)

            Dim pvSwift As New ParameterDiscreteValue()
            pvSwift.Value = Swift
            pvCollection.Add(pvSwift)
            oRpt.DataDefinition.ParameterFields("Swift").ApplyCurrentValues(pvCollection)

            Dim pvVozilo As New ParameterDiscreteValue()
            pvVozilo.Value = Vozilo
            pvCollection.Add(pvVozilo)
            oRpt.DataDefinition.ParameterFields("Vozilo").ApplyCurrentValues(pvCollection)

            Dim pvIznosSoBukvi As New ParameterDiscreteValue()
            pvIznosSoBukvi.Value = sIznosSoBukvi
            pvCollection.Add(pvIznosSoBukvi)
            oRpt.DataDefinition.ParameterFields("IznosSoBukvi").ApplyCurrentValues(pvCollection)

            Dim pvPaleti As New ParameterDiscreteValue()
            pvPaleti.Value = Paleti
            pvCollection.Add(pvPaleti)
            oRpt.DataDefinition.ParameterFields("Paleti").ApplyCurrentValues(pvCollection)

            Dim pvPrikBarKod As New ParameterDiscreteValue()
            pvPrikBarKod.Value = PrikBarKod
            pvCollection.Add(pvPrikBarKod)
            oRpt.DataDefinition.ParameterFields("PrikBarKod").ApplyCurrentValues(pvCollection)

            ' These two lookups mean a report filled by DevFakt must define parameters named
            ' Parity and AltKolic. DevProFakt never looks these names up.
            Dim pvParity As New ParameterDiscreteValue()
            pvParity.Value = Parity
            pvCollection.Add(pvParity)
            oRpt.DataDefinition.ParameterFields("Parity").ApplyCurrentValues(pvCollection)

            Dim pvAltKolic As New ParameterDiscreteValue()
            pvAltKolic.Value = AltKolic
            pvCollection.Add(pvAltKolic)
            oRpt.DataDefinition.ParameterFields("AltKolic").ApplyCurrentValues(pvCollection)

            pvImeFirma.Value = ImePret
            pvCollection.Add(pvImeFirma)
            oRpt.DataDefinition.ParameterFields("ImePret").ApplyCurrentValues(pvCollection)
            pvAdresa.Value = Adresa
            pvCollection.Add(pvAdresa)
            oRpt.DataDefinition.ParameterFields("Adresa").ApplyCurrentValues(pvCollection)
            pvMesto.Value = Mesto
            pvCollection.Add(pvMesto)
            ' The Mesto argument is applied to the parameter named "SMesto", not "Mesto", so the
            ' lookup depends on that report name.
            oRpt.DataDefinition.ParameterFields("SMesto").ApplyCurrentValues(pvCollection)
            pvSmetka.Value = Smetka
            pvCollection.Add(pvSmetka)
            oRpt.DataDefinition.ParameterFields("Smetka").ApplyCurrentValues(pvCollection)
            pvBanka.Value = Banka
            pvCollection.Add(pvBanka)
            oRpt.DataDefinition.ParameterFields("Banka").ApplyCurrentValues(pvCollection)
            pvDDVBroj.Value = DDVBroj
            pvCollection.Add(pvDDVBroj)
            oRpt.DataDefinition.ParameterFields("DDVBroj").ApplyCurrentValues(pvCollection)
            pvTelefon.Value = Telefon
            pvCollection.Add(pvTelefon)
            oRpt.DataDefinition.ParameterFields("Telefon").ApplyCurrentValues(pvCollection)
            pvEMail.Value = EMail
            pvCollection.Add(pvEMail)
            oRpt.DataDefinition.ParameterFields("EMail").ApplyCurrentValues(pvCollection)

            ' Both lengths are measured after Trim, but the cuts below use Mid on the untrimmed
            ' strings. Surrounding spaces therefore count inside each half but not toward the 250
            ' limit. Tekst2 and Tekst3 must not be Nothing, because Trim is called on them.
            Dim LTekst2 As Integer = Len(Tekst2.Trim)
            Dim LTekst3 As Integer = Len(Tekst3.Trim)
            Dim Pol1 As Integer
            Dim Pol2 As Integer
            Dim Tekst2_1 As String = ""
            Dim Tekst2_2 As String = ""
            Dim Tekst3_1 As String = ""
            Dim Tekst3_2 As String = ""
            ' Text longer than 250 characters after trimming is split between the Tekst2 and
            ' Tekst2a parameters. Shorter text goes whole into Tekst2, and Tekst2a gets an empty
            ' string. For example, 240 characters plus 20 trailing spaces counts as 240, so the
            ' full 260-character string goes to Tekst2 unchanged.
            If LTekst2 > 250 Then
                ' The cut point is half the trimmed length, rounded by Math.Round, which rounds an
                ' exact half to the even number. 251 gives 125.5, rounded to 126; 253 gives 126.5,
                ' also rounded to 126; 300 gives 150. The result passes through Konv.ObjVoInt into
                ' the Integer Pol1.
                Pol1 = Konv.ObjVoInt(Math.Round(LTekst2 / 2))
                ' Mid counts from 1. With Pol1 = 150 on a 300-character text, this takes
                ' characters 1 to 150 and the next line takes 151 to the end, so no character is
                ' lost or repeated.
                Tekst2_1 = Mid(Tekst2, 1, Pol1)
                Tekst2_2 = Mid(Tekst2, Pol1 + 1)
            Else
                Tekst2_1 = Tekst2
                Tekst2_2 = ""
            End If
            ' Tekst3 follows the same rule on its own length and feeds Tekst3 and Tekst3a. One
            ' text can be split while the other is not.
            If LTekst3 > 250 Then
                Pol2 = Konv.ObjVoInt(Math.Round(LTekst3 / 2))
                Tekst3_1 = Mid(Tekst3, 1, Pol2)
                Tekst3_2 = Mid(Tekst3, Pol2 + 1)
            Else
                Tekst3_1 = Tekst3
                Tekst3_2 = ""
            End If
            Dim Pom1 As String = ""

            ' The free text and the text before the items go into formula fields, not parameters.
            ' They bypass pvCollection, so they neither add to it nor depend on what it holds.
            Dim oFormulaFields As FormulaFieldDefinitions
            Dim oFormulaField As FormulaFieldDefinition
            oFormulaFields = oRpt.DataDefinition.FormulaFields
            oFormulaField = oFormulaFields("SlobodenTekst")
            ' Assigning Text replaces the formula the report was designed with by whatever
            ' UnvFunkcii.KreirajRTF returns for SlobTekst. TekstPred is handled the same way next.
            oFormulaField.Text = UnvFunkcii.KreirajRTF(SlobTekst)
            oFormulaField = oFormulaFields("TekstPred")
            oFormulaField.Text = UnvFunkcii.KreirajRTF(TekstPred)


            ' Tekst2 and Tekst2a are applied back to back, so Tekst2a receives everything Tekst2
            ' did plus the second half. When there was no split, that last value is an empty
            ' string.
            pvTekst2.Value = Tekst2_1
            pvCollection.Add(pvTekst2)
            oRpt.DataDefinition.ParameterFields("Tekst2").ApplyCurrentValues(pvCollection)
            Dim pvTekst2a As New ParameterDiscreteValue()
            pvTekst2a.Value = Tekst2_2
            pvCollection.Add(pvTekst2a)
            oRpt.DataDefinition.ParameterFields("Tekst2a").ApplyCurrentValues(pvCollection)
            pvTekst3.Value = Tekst3_1
            pvCollection.Add(pvTekst3)
            oRpt.DataDefinition.ParameterFields("Tekst3").ApplyCurrentValues(pvCollection)
            Dim pvTekst3a As New ParameterDiscreteValue()
            pvTekst3a.Value = Tekst3_2
            pvCollection.Add(pvTekst3a)
            oRpt.DataDefinition.ParameterFields("Tekst3a").ApplyCurrentValues(pvCollection)
            pvTekst4.Value = Tekst4
            pvCollection.Add(pvTekst4)
            oRpt.DataDefinition.ParameterFields("Tekst4").ApplyCurrentValues(pvCollection)
            pvTekst5.Value = Tekst5
            pvCollection.Add(pvTekst5)
            oRpt.DataDefinition.ParameterFields("Tekst5").ApplyCurrentValues(pvCollection)
            pvTekst6.Value = Tekst6
            pvCollection.Add(pvTekst6)
            oRpt.DataDefinition.ParameterFields("Tekst6").ApplyCurrentValues(pvCollection)
            Dim pvTekst7 As New ParameterDiscreteValue()
            pvTekst7.Value = Tekst7
            pvCollection.Add(pvTekst7)
            oRpt.DataDefinition.ParameterFields("Tekst7").ApplyCurrentValues(pvCollection)

            ' The collection is emptied here, so DevIznos receives only dDevIznos, a Decimal
            ' rather than a string like the others. After the method returns, pvCollection still
            ' holds that amount, so a later method that appends to it, such as DevFakt2, passes
            ' the amount ahead of its own value.
            pvCollection.Clear()
            pvDevIznos.Value = dDevIznos
            pvCollection.Add(pvDevIznos)
            oRpt.DataDefinition.ParameterFields("DevIznos").ApplyCurrentValues(pvCollection)

            ' When CijaDevFakt is "FENRALOR", the report keeps the sort order it was designed with
            ' and Podred is ignored.
            If SModul = "FENRALOR" Then
            Else
                ' Podred picks the first sort field: "A" sorts ascending by imeart and "S"
                ' ascending by sifra_art. Any other value, including an empty one or " A" with a
                ' space, leaves the report's own sort unchanged.
                If Podred = "A" Then
                    Dim obIme As FieldDefinition
                    ' The field is looked up in the table at index 1 of oRpt.Database.Tables, so
                    ' that table must have an imeart column. The report must also already define
                    ' at least one sort field for SortFields(0) to exist.
                    obIme = CType(oRpt.Database.Tables(1).Fields("imeart"), FieldDefinition)
                    ' Only the field and direction of sort field 0 are replaced; any further sort
                    ' fields keep their design-time settings.
                    oRpt.DataDefinition.SortFields(0).Field = obIme
                    oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.AscendingOrder
                ElseIf Podred = "S" Then
                    Dim obSif As FieldDefinition
                    obSif = CType(oRpt.Database.Tables(1).Fields("sifra_art"), FieldDefinition)
                    oRpt.DataDefinition.SortFields(0).Field = obSif
                    oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.AscendingOrder
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sets the single extra parameter IzrazenaCena under the same output check. It does not clear
    ''' pvCollection first, so right after DevFakt the collection still holds dDevIznos, which is
    ''' passed before CenaIzrazena.
    ''' </summary>
    Public Sub DevFakt2(ByVal CenaIzrazena As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pvCenaIzrazena As New ParameterDiscreteValue()
            pvCenaIzrazena.Value = CenaIzrazena
            pvCollection.Add(pvCenaIzrazena)
            oRpt.DataDefinition.ParameterFields("IzrazenaCena").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Fills the loading details in a fixed order: the pallet weight from the TezPaleta setting,
    ''' then the labelled loading date, the driver and the closing text, all without clearing
    ''' pvCollection.
    ''' </summary>
    Public Sub DevFaktPRILENO_NT(ByVal LoadingDate As String, ByVal Driver As String, ByVal TekstPosle As String)
        Dim pvTezPaleta As New ParameterDiscreteValue()
        ' VB gives each name declared with As New its own instance, so these are three separate
        ' objects. They, and pvTezPaleta above, are created even when the output check below
        ' fails.
        Dim pvLoadingDate, pvDriver, pvTekstPosle As New ParameterDiscreteValue()

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            ' The pallet weight is read as a string from the TezPaleta setting on every call
            ' rather than passed in, so a change to that setting reaches the report without any
            ' argument changing.
            pvTezPaleta.Value = TekParam.ZemiStr("TezPaleta")
            pvCollection.Add(pvTezPaleta)
            oRpt.DataDefinition.ParameterFields("TezPaleta").ApplyCurrentValues(pvCollection)

            ' The English label is always prefixed. An empty LoadingDate still yields "Truck
            ' loading date: " with nothing after it, and the result goes to the parameter named
            ' DatumTov.
            pvLoadingDate.Value = "Truck loading date: " & LoadingDate
            pvCollection.Add(pvLoadingDate)
            oRpt.DataDefinition.ParameterFields("DatumTov").ApplyCurrentValues(pvCollection)

            pvDriver.Value = Driver
            pvCollection.Add(pvDriver)
            oRpt.DataDefinition.ParameterFields("Driver").ApplyCurrentValues(pvCollection)

            pvTekstPosle.Value = TekstPosle
            pvCollection.Add(pvTekstPosle)
            oRpt.DataDefinition.ParameterFields("TekstPosle").ApplyCurrentValues(pvCollection)

        End If
    End Sub
    ''' <summary>
    ''' Fills the tax-return report with the period bounds, a period code and the CijaPDVPrij
    ''' setting. The dates are not checked against each other, so a DatumOd later than DatumDo is
    ''' passed as given.
    ''' </summary>
    Public Sub PDVPrijava(ByVal DatumOd As DateTime, ByVal DatumDo As DateTime)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pvDatumOd As New ParameterDiscreteValue()
            ' Dates are sent as text: a two-digit day, two-digit month and four-digit year
            ' separated by dots. The dots in this custom format are literal characters, so the
            ' current culture does not change them.
            pvDatumOd.Value = DatumOd.ToString("dd.MM.yyyy")
            pvCollection.Add(pvDatumOd)
            oRpt.DataDefinition.ParameterFields("DatumOd").ApplyCurrentValues(pvCollection)
            Dim pvDatumDo As New ParameterDiscreteValue()
            pvDatumDo.Value = DatumDo.ToString("dd.MM.yyyy")
            pvCollection.Add(pvDatumDo)
            oRpt.DataDefinition.ParameterFields("DatumDo").ApplyCurrentValues(pvCollection)
            Dim pvPeriod As New ParameterDiscreteValue()
            ' The period code is the two-digit year followed by the two-digit month of DatumOd
            ' only. A range spanning several months still gets the start month's code, and DatumDo
            ' plays no part.
            pvPeriod.Value = DatumOd.ToString("yyMM")
            pvCollection.Add(pvPeriod)
            oRpt.DataDefinition.ParameterFields("Period").ApplyCurrentValues(pvCollection)

            Dim pvCijaProd As New ParameterDiscreteValue()
            ' The CijaPDVPrij setting is read at call time and passed unchanged to the report
            ' parameter of the same name.
            pvCijaProd.Value = TekParam.ZemiStr("CijaPDVPrij")
            pvCollection.Add(pvCijaProd)
            oRpt.DataDefinition.ParameterFields("CijaPDVPrij").ApplyCurrentValues(pvCollection)


        End If
    End Sub

    ''' <summary>
    ''' Passes the language and the document code to the Jazik and SifraDok parameters, in that
    ''' order. Like the other helpers, it appends to pvCollection without clearing it, so SifraDok
    ''' also receives Jazik and any leftovers.
    ''' </summary>
    Public Sub DevFra_OBBEVIA(ByVal Jazik As String, ByVal SifraDok As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pvJazik As New ParameterDiscreteValue()
            Dim pvSifDok As New ParameterDiscreteValue()
            pvJazik.Value = Jazik
            pvCollection.Add(pvJazik)
            oRpt.DataDefinition.ParameterFields("Jazik").ApplyCurrentValues(pvCollection)
            pvSifDok.Value = SifraDok
            pvCollection.Add(pvSifDok)
            oRpt.DataDefinition.ParameterFields("SifraDok").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' The report parameter name follows the argument's spelling, PrikNerealizArt, not the method's
    ''' name.
    ''' </summary>
    Public Sub PrikNeralizArt(ByVal PrikNerealizArt As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pvPrikNerealizArt As New ParameterDiscreteValue()
            pvPrikNerealizArt.Value = PrikNerealizArt
            pvCollection.Add(pvPrikNerealizArt)
            oRpt.DataDefinition.ParameterFields("PrikNerealizArt").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Same as DevFaktPRILENO_NT, with one more parameter, PrikKontrBr. The pallet weight again
    ''' comes from the TezPaleta setting.
    ''' </summary>
    Public Sub DevPLSWL_NT(ByVal LoadingDate As String, ByVal Driver As String, ByVal TekstPosle As String, _
                           ByVal PrikKontrBr As String)
        Dim pvTezPaleta As New ParameterDiscreteValue()
        ' As in DevFaktPRILENO_NT, each of these four names gets its own new instance.
        Dim pvLoadingDate, pvDriver, pvPrikKontrBr, pvTekstPosle As New ParameterDiscreteValue()

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            ' The applying order differs from the argument order: TezPaleta, DatumTov, Driver,
            ' TekstPosle and finally PrikKontrBr. PrikKontrBr therefore receives the most values
            ' from the uncleared collection.
            pvTezPaleta.Value = TekParam.ZemiStr("TezPaleta")
            pvCollection.Add(pvTezPaleta)
            oRpt.DataDefinition.ParameterFields("TezPaleta").ApplyCurrentValues(pvCollection)

            ' As in DevFaktPRILENO_NT, the label is added even when LoadingDate is empty.
            pvLoadingDate.Value = "Truck loading date: " & LoadingDate
            pvCollection.Add(pvLoadingDate)
            oRpt.DataDefinition.ParameterFields("DatumTov").ApplyCurrentValues(pvCollection)

            pvDriver.Value = Driver
            pvCollection.Add(pvDriver)
            oRpt.DataDefinition.ParameterFields("Driver").ApplyCurrentValues(pvCollection)

            pvTekstPosle.Value = TekstPosle
            pvCollection.Add(pvTekstPosle)
            oRpt.DataDefinition.ParameterFields("TekstPosle").ApplyCurrentValues(pvCollection)

            pvPrikKontrBr.Value = PrikKontrBr
            pvCollection.Add(pvPrikKontrBr)
            oRpt.DataDefinition.ParameterFields("PrikKontrBr").ApplyCurrentValues(pvCollection)
        End If
    End Sub


    ''' <summary>
    ''' Fills the proforma invoice report. It takes the same arguments as DevFakt except Parity and
    ''' AltKolic, which this report does not receive. As in DevFakt, Tekst2 and Tekst3 receive only
    ''' their first halves; unlike DevFakt, the sort order is applied whatever CijaDevFakt holds.
    ''' </summary>
    Public Sub DevProFakt(ByVal BrojDok As String, ByVal sTar As String, ByVal Podred As String, ByVal ImeVal As String, _
                          ByVal ImePret As String, _
                          ByVal Adresa As String, ByVal Mesto As String, ByVal Smetka As String, ByVal Banka As String, _
                          ByVal DDVBroj As String, ByVal Telefon As String, ByVal EMail As String, ByVal SlobTekst As String, _
                          ByVal Tekst2 As String, ByVal Tekst3 As String, _
                          ByVal Tekst4 As String, ByVal Tekst5 As String, ByVal Tekst6 As String, _
                          ByVal Koleti As String, ByVal Bruto As String, ByVal Neto As String, ByVal Swift As String, _
                          ByVal Vozilo As String, ByVal sIznosSoBukvi As String, ByVal Paleti As String, ByVal Tekst7 As String, _
                          ByVal TekstPred As String, ByVal dDevIznos As Decimal, ByVal PrikBarKod As String)
        ' The body repeats DevFakt step for step but as a separate copy, so an edit to either
        ' method's parameter sequence does not carry over to the other.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pvImeFirma As New ParameterDiscreteValue()
            Dim pvAdresa As New ParameterDiscreteValue()
            Dim pvMesto As New ParameterDiscreteValue()
            Dim pvSmetka As New ParameterDiscreteValue()
            Dim pvBanka As New ParameterDiscreteValue()
            Dim pvBroj As New ParameterDiscreteValue()
            Dim pvDDVBroj As New ParameterDiscreteValue()
            Dim pvTelefon As New ParameterDiscreteValue()
            Dim pvEMail As New ParameterDiscreteValue()
            Dim pvTekst2 As New ParameterDiscreteValue()
            Dim pvTar As New ParameterDiscreteValue()
            Dim pvTekst3 As New ParameterDiscreteValue()
            Dim pvTekst4 As New ParameterDiscreteValue()
            Dim pvNazMestKup As New ParameterDiscreteValue()
            Dim pvSlobodenTekst As New ParameterDiscreteValue()
            Dim pvTekst5 As New ParameterDiscreteValue()
            Dim pvTekst6 As New ParameterDiscreteValue()
            Dim pvDevIznos As New ParameterDiscreteValue()

            ' As in DevFakt, pvCollection is not cleared first, so OrgEd gets any leftover values
            ' plus BrojDok.
            pvBroj.Value = BrojDok
            pvCollection.Add(pvBroj)
            oRpt.DataDefinition.ParameterFields("OrgEd").ApplyCurrentValues(pvCollection)

            pvTar.Value = sTar
            pvCollection.Add(pvTar)
            oRpt.DataDefinition.ParameterFields("TAR1").ApplyCurrentValues(pvCollection)

            pvNazMestKup.Value = ImeVal
            pvCollection.Add(pvNazMestKup)
            oRpt.DataDefinition.ParameterFields("ImeVal").ApplyCurrentValues(pvCollection)

            Dim pvKoleti As New ParameterDiscreteValue()
            pvKoleti.Value = Koleti
            pvCollection.Add(pvKoleti)
            oRpt.DataDefinition.ParameterFields("Koleti").ApplyCurrentValues(pvCollection)

            Dim pvBruto As New ParameterDiscreteValue()
            pvBruto.Value = Bruto
            pvCollection.Add(pvBruto)
            oRpt.DataDefinition.ParameterFields("Bruto").ApplyCurrentValues(pvCollection)

            Dim pvNeto As New ParameterDiscreteValue()
            pvNeto.Value = Neto
            pvCollection.Add(pvNeto)
            oRpt.DataDefinition.ParameterFields("Neto").ApplyCurrentValues(pvCollection)

            Dim pvSwift As New ParameterDiscreteValue()
            pvSwift.Value = Swift
            pvCollection.Add(pvSwift)
            oRpt.DataDefinition.ParameterFields("Swift").ApplyCurrentValues(pvCollection)

            Dim pvVozilo As New ParameterDiscreteValue()
            pvVozilo.Value = Vozilo
            pvCollection.Add(pvVozilo)
            oRpt.DataDefinition.ParameterFields("Vozilo").ApplyCurrentValues(pvCollection)

            Dim pvIznosSoBukvi As New ParameterDiscreteValue()
            pvIznosSoBukvi.Value = sIznosSoBukvi
            pvCollection.Add(pvIznosSoBukvi)
            oRpt.DataDefinition.ParameterFields("IznosSoBukvi").ApplyCurrentValues(pvCollection)

            Dim pvPaleti As New ParameterDiscreteValue()
            pvPaleti.Value = Paleti
            pvCollection.Add(pvPaleti)
            oRpt.DataDefinition.ParameterFields("Paleti").ApplyCurrentValues(pvCollection)

            Dim pvPrikBarKod As New ParameterDiscreteValue()
            pvPrikBarKod.Value = PrikBarKod
            pvCollection.Add(pvPrikBarKod)
            oRpt.DataDefinition.ParameterFields("PrikBarKod").ApplyCurrentValues(pvCollection)

            pvImeFirma.Value = ImePret
            pvCollection.Add(pvImeFirma)
            oRpt.DataDefinition.ParameterFields("ImePret").ApplyCurrentValues(pvCollection)
            pvAdresa.Value = Adresa
            pvCollection.Add(pvAdresa)
            oRpt.DataDefinition.ParameterFields("Adresa").ApplyCurrentValues(pvCollection)
            pvMesto.Value = Mesto
            pvCollection.Add(pvMesto)
            oRpt.DataDefinition.ParameterFields("SMesto").ApplyCurrentValues(pvCollection)
            pvSmetka.Value = Smetka
            pvCollection.Add(pvSmetka)
            oRpt.DataDefinition.ParameterFields("Smetka").ApplyCurrentValues(pvCollection)
            pvBanka.Value = Banka
            pvCollection.Add(pvBanka)
            oRpt.DataDefinition.ParameterFields("Banka").ApplyCurrentValues(pvCollection)
            pvDDVBroj.Value = DDVBroj
            pvCollection.Add(pvDDVBroj)
            oRpt.DataDefinition.ParameterFields("DDVBroj").ApplyCurrentValues(pvCollection)
            pvTelefon.Value = Telefon
            pvCollection.Add(pvTelefon)
            oRpt.DataDefinition.ParameterFields("Telefon").ApplyCurrentValues(pvCollection)
            pvEMail.Value = EMail
            pvCollection.Add(pvEMail)
            oRpt.DataDefinition.ParameterFields("EMail").ApplyCurrentValues(pvCollection)

            ' Same 250-character split as in DevFakt. For a 401-character text with no surrounding
            ' spaces, half is 200.5, which rounds to the even 200, so Tekst2 gets characters 1 to
            ' 200 and Tekst2a gets 201 onward.
            Dim LTekst2 As Integer = Len(Tekst2.Trim)
            Dim LTekst3 As Integer = Len(Tekst3.Trim)
            Dim Pol1 As Integer
            Dim Pol2 As Integer
            Dim Tekst2_1 As String = ""
            Dim Tekst2_2 As String = ""
            Dim Tekst3_1 As String = ""
            Dim Tekst3_2 As String = ""
            If LTekst2 > 250 Then
                Pol1 = Konv.ObjVoInt(Math.Round(LTekst2 / 2))
                Tekst2_1 = Mid(Tekst2, 1, Pol1)
                Tekst2_2 = Mid(Tekst2, Pol1 + 1)
            Else
                Tekst2_1 = Tekst2
                Tekst2_2 = ""
            End If
            If LTekst3 > 250 Then
                Pol2 = Konv.ObjVoInt(Math.Round(LTekst3 / 2))
                Tekst3_1 = Mid(Tekst3, 1, Pol2)
                Tekst3_2 = Mid(Tekst3, Pol2 + 1)
            Else
                Tekst3_1 = Tekst3
                Tekst3_2 = ""
            End If
            Dim Pom1 As String = ""

            Dim oFormulaFields As FormulaFieldDefinitions
            Dim oFormulaField As FormulaFieldDefinition
            oFormulaFields = oRpt.DataDefinition.FormulaFields
            ' The two formula fields are set directly, so the proforma report must define formula
            ' fields named SlobodenTekst and TekstPred for this lookup to succeed.
            oFormulaField = oFormulaFields("SlobodenTekst")
            oFormulaField.Text = UnvFunkcii.KreirajRTF(SlobTekst)
            oFormulaField = oFormulaFields("TekstPred")
            oFormulaField.Text = UnvFunkcii.KreirajRTF(TekstPred)


            pvTekst2.Value = Tekst2_1
            pvCollection.Add(pvTekst2)
            oRpt.DataDefinition.ParameterFields("Tekst2").ApplyCurrentValues(pvCollection)
            Dim pvTekst2a As New ParameterDiscreteValue()
            pvTekst2a.Value = Tekst2_2
            pvCollection.Add(pvTekst2a)
            oRpt.DataDefinition.ParameterFields("Tekst2a").ApplyCurrentValues(pvCollection)
            pvTekst3.Value = Tekst3_1
            pvCollection.Add(pvTekst3)
            oRpt.DataDefinition.ParameterFields("Tekst3").ApplyCurrentValues(pvCollection)
            Dim pvTekst3a As New ParameterDiscreteValue()
            pvTekst3a.Value = Tekst3_2
            pvCollection.Add(pvTekst3a)
            oRpt.DataDefinition.ParameterFields("Tekst3a").ApplyCurrentValues(pvCollection)
            pvTekst4.Value = Tekst4
            pvCollection.Add(pvTekst4)
            oRpt.DataDefinition.ParameterFields("Tekst4").ApplyCurrentValues(pvCollection)
            pvTekst5.Value = Tekst5
            pvCollection.Add(pvTekst5)
            oRpt.DataDefinition.ParameterFields("Tekst5").ApplyCurrentValues(pvCollection)
            pvTekst6.Value = Tekst6
            pvCollection.Add(pvTekst6)
            oRpt.DataDefinition.ParameterFields("Tekst6").ApplyCurrentValues(pvCollection)
            Dim pvTekst7 As New ParameterDiscreteValue()
            pvTekst7.Value = Tekst7
            pvCollection.Add(pvTekst7)
            oRpt.DataDefinition.ParameterFields("Tekst7").ApplyCurrentValues(pvCollection)

            ' The collection is cleared only here, just before the amount, so DevIznos gets
            ' dDevIznos alone. That Decimal then stays in pvCollection for whatever appends next,
            ' such as DevProFakt2.
            pvCollection.Clear()
            pvDevIznos.Value = dDevIznos
            pvCollection.Add(pvDevIznos)
            oRpt.DataDefinition.ParameterFields("DevIznos").ApplyCurrentValues(pvCollection)

            ' There is no "FENRALOR" exception here. Podred "A" or "S" always replaces the first
            ' sort field, and the report must define at least one.
            If Podred = "A" Then
                ' Uses the same table index 1 and the same column names, imeart and sifra_art, as
                ' DevFakt, written out separately here.
                Dim obIme As FieldDefinition
                obIme = CType(oRpt.Database.Tables(1).Fields("imeart"), FieldDefinition)
                oRpt.DataDefinition.SortFields(0).Field = obIme
                oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.AscendingOrder
            ElseIf Podred = "S" Then
                Dim obSif As FieldDefinition
                obSif = CType(oRpt.Database.Tables(1).Fields("sifra_art"), FieldDefinition)
                oRpt.DataDefinition.SortFields(0).Field = obSif
                oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.AscendingOrder
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the parity and payment-terms parameters for the proforma report under the same output
    ''' check, appending to whatever pvCollection already holds.
    ''' </summary>
    Public Sub DevProFakt2(ByVal Paritet As String, ByVal UslPlakj As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pvParit As New ParameterDiscreteValue()
            Dim pvUslPlakj As New ParameterDiscreteValue()
            pvParit.Value = Paritet
            pvCollection.Add(pvParit)
            ' Paritet goes to a parameter named "Paritet", a different name from the "Parity" used
            ' by DevFakt, and UslPlakj goes to one named "UslPlak".
            oRpt.DataDefinition.ParameterFields("Paritet").ApplyCurrentValues(pvCollection)
            pvUslPlakj.Value = UslPlakj
            pvCollection.Add(pvUslPlakj)
            ' UslPlak receives the uncleared collection. Right after DevProFakt, that means
            ' dDevIznos, then Paritet, then UslPlakj.
            oRpt.DataDefinition.ParameterFields("UslPlak").ApplyCurrentValues(pvCollection)
        End If
    End Sub
End Class
