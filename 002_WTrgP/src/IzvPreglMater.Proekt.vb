' Fills a Crystal Reports document held in oRpt with data and parameter values, and writes amounts
' from gTabelata to the database through a stored procedure. DodajRokOdGS1 builds a new table in
' dsTek: each row is copied from another table and gets a RokTraGS1 value decoded from its SpecOzn
' barcode text, and then the whole dataset is bound to the report. Most of the other methods act
' only when sOutput is "E", "P" or "XLS". They all reuse the shared pvCollection and clear it only
' at certain points, so each ApplyCurrentValues call passes every value added since the last
' Clear. That means the order of Add and Clear calls decides what each report parameter receives.
Imports WTrgP.ModConst
Imports WTrgP.modPrv
Imports WTrgP.Zemi


Imports System.Data.SqlClient

Partial Public Class IzvPreglMater
    Inherits WTrgP.IzvPreglOpst


    ''' <summary>
    ''' Appends to dsTek a table named ImeTabela2 with a fixed set of columns, with one row per row
    ''' of table ImeTabela1. Each new row copies 22 columns from its source row and adds RokTraGS1
    ''' from the GS1 decode. The source table must have every copied column, or the Item lookup
    ''' throws. The report source is set only after every row has been added.
    ''' </summary>
    Public Sub DodajRokOdGS1(ByVal ImeTabela1 As String, ByVal ImeTabela2 As String)

        ' dtSoRok is used only for its name, because the columns are defined on the table created
        ' inside dsTek. DataTableCollection.Add throws if dsTek already holds a table with this
        ' name, so the method can run only once per name on the same dataset.
        Dim dtSoRok As New DataTable(ImeTabela2)
        Dim dtSo As New DataTable()
        Dim dtSo2 As New DataTable()
        dsTek.Tables.Add(dtSoRok.TableName)

        With dsTek.Tables(dtSoRok.TableName).Columns
            .Add("Sifra_Oe", GetType(Integer))
            .Add("Sifra_Dok", GetType(Integer))
            .Add("Broj_Dok", GetType(Integer))
            .Add("Datum_Dok", GetType(DateTime))
            .Add("Datum_Vnes", GetType(DateTime))
            .Add("Sifra_Art", GetType(String))
            .Add("ImeArt", GetType(String))
            .Add("EdMera", GetType(String))
            .Add("Kolic", GetType(Decimal))
            .Add("VlIzl", GetType(String))
            .Add("SpecOzn", GetType(String))
            .Add("Sifra_Kup", GetType(String))
            .Add("ImeKup", GetType(String))
            .Add("Sifra_Prim", GetType(Integer))
            .Add("ImePrim", GetType(String))
            .Add("Identif_Br", GetType(String))
            .Add("Paketi", GetType(Decimal))
            .Add("TekstPosle", GetType(String))
            .Add("RokTraDen", GetType(Integer))
            .Add("ImeOrg", GetType(String))
            .Add("LotBr", GetType(String))
            .Add("RokRed", GetType(String))
            .Add("RokTraGS1", GetType(String))
        End With

        Dim vo As BarAnalizaGS1.ZapisGS1, red As DataRow, spec_ozn As String, Greska As String
        Dim rw_nov As DataRow

        ' The loop reads a copy of the source table, so adding rows to dsTek during the loop
        ' cannot disturb the enumeration.
        dtSo = dsTek.Tables(ImeTabela1).Copy()
        dtSo2 = dsTek.Tables(ImeTabela2).Copy()

        For Each red In dtSo.Rows
            rw_nov = dsTek.Tables(dtSoRok.TableName).NewRow

            rw_nov.Item("Sifra_Oe") = red.Item("Sifra_Oe")
            rw_nov.Item("Sifra_Dok") = red.Item("Sifra_Dok")
            rw_nov.Item("Broj_Dok") = red.Item("Broj_Dok")
            rw_nov.Item("Datum_Dok") = red.Item("Datum_Dok")
            rw_nov.Item("Datum_Vnes") = red.Item("Datum_Vnes")
            rw_nov.Item("Sifra_Art") = red.Item("Sifra_Art")
            rw_nov.Item("ImeArt") = red.Item("ImeArt")
            rw_nov.Item("EdMera") = red.Item("EdMera")
            rw_nov.Item("Kolic") = red.Item("Kolic")
            rw_nov.Item("VlIzl") = red.Item("VlIzl")
            rw_nov.Item("SpecOzn") = red.Item("SpecOzn")
            rw_nov.Item("Sifra_Kup") = red.Item("Sifra_Kup")
            rw_nov.Item("ImeKup") = red.Item("ImeKup")
            rw_nov.Item("Sifra_Prim") = red.Item("Sifra_Prim")
            rw_nov.Item("ImePrim") = red.Item("ImePrim")
            rw_nov.Item("Identif_Br") = red.Item("Identif_Br")
            rw_nov.Item("Paketi") = red.Item("Paketi")
            rw_nov.Item("TekstPosle") = red.Item("TekstPosle")
            rw_nov.Item("RokTraDen") = red.Item("RokTraDen")
            rw_nov.Item("ImeOrg") = red.Item("ImeOrg")
            rw_nov.Item("LotBr") = red.Item("LotBr")
            rw_nov.Item("RokRed") = red.Item("RokRed")

            ' SpecOzn is turned into a string before decoding, and Konv.ObjVoStr handles DBNull.
            ' DekodirajBarKod fills vo, and its RokTraenje member becomes the RokTraGS1 column.
            spec_ozn = Konv.ObjVoStr(red.Item("SpecOzn"))
            ' Greska is cleared before each decode but is not read afterwards, so a row is added
            ' for every source row whatever the decode reports.
            Greska = ""
            BarAnalizaGS1.DekodirajBarKod(spec_ozn, vo, Greska)

            rw_nov.Item("RokTraGS1") = vo.RokTraenje

            dsTek.Tables(dtSoRok.TableName).Rows.Add(rw_nov)
        Next
        ' The whole dataset is bound, so the report can reach both the source table and the new
        ' table by name.
        oRpt.SetDataSource(dsTek)

    End Sub

    Public Sub PresmPakuvEko(ByVal Presm As String)
        ' Adds Presm without clearing pvCollection first, so the parameter receives any values
        ' still in the collection from earlier calls as well as this one.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pvValue As New CrystalDecisions.Shared.ParameterDiscreteValue
            pvValue.Value = Presm
            pvCollection.Add(pvValue)
            oRpt.DataDefinition.ParameterFields("Presm").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Applies three numeric report parameters in one pass, but only for outputs "E", "P" and
    ''' "XLS".
    ''' </summary>
    Public Sub SaldoSaldo2(ByVal Saldo As Decimal, ByVal Saldo2 As Decimal, ByVal Vkupno As Decimal)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pvValue As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvValue1 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvValue2 As New CrystalDecisions.Shared.ParameterDiscreteValue
            ' The collection is cleared only once, at the start, and each value is added before
            ' its own ApplyCurrentValues call. Saldo receives one value, Saldo2 receives two and
            ' Vkupno receives three.
            pvCollection.Clear()
            pvValue.Value = Saldo
            pvCollection.Add(pvValue)
            oRpt.DataDefinition.ParameterFields("Saldo").ApplyCurrentValues(pvCollection)
            pvValue1.Value = Saldo2
            pvCollection.Add(pvValue1)
            oRpt.DataDefinition.ParameterFields("Saldo2").ApplyCurrentValues(pvCollection)
            pvValue2.Value = Vkupno
            pvCollection.Add(pvValue2)
            oRpt.DataDefinition.ParameterFields("Vkupno").ApplyCurrentValues(pvCollection)
        End If
    End Sub


    ''' <summary>
    ''' Replaces the text of the report formula StrVoFormula with the argument inside single quotes,
    ''' so the formula yields that text as a string literal. Unlike the parameter setters, this runs
    ''' for every sOutput value.
    ''' </summary>
    Public Sub StrVoFormula(ByVal StrVoFormula As String)
        Dim sLine As String = ""
        Dim aFormulas As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinitions = oRpt.DataDefinition.FormulaFields
        Dim aFormula As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition
        aFormula = aFormulas("StrVoFormula")
        aFormula.Text = "'" & StrVoFormula & "'"
    End Sub


    ''' <summary>
    ''' Sends each qualifying gTabelata row to the stored procedure sp_IzmeniAnFinDokSoANID as an
    ''' AnID and amount pair, then shows how many were sent. The command uses cn as it stands and
    ''' does not open it, so cn must already be open.
    ''' </summary>
    Private Sub VnesiIznosAnFinDok()
        Dim i As Integer
        Dim Brojac As Integer = 0
        Dim cmdNew As New SqlClient.SqlCommand
        ' The array starts with indices 0 to 100 and grows by 100 whenever Brojac passes the last
        ' index. Brojac starts at -1 so that the first accepted row goes to index 0.
        Dim lStavkiAnFinDok As Integer = 100
        Dim UbaviStavkiAnFinDok(lStavkiAnFinDok) As StavkiAnFinDok
        Brojac = -1
        Dim AnID As Integer
        Dim Dolzi As Decimal
        Dim cIznos As Decimal
        ' The loop stops at Count - 2, so the last row of gTabelata is never considered.
        For i = 0 To gTabelata.Rows.Count - 2
            Try
                AnID = Konv.ObjVoInt(gTabelata.Rows(i).Item("AnID"))
                Dolzi = Konv.ObjVoDec(gTabelata.Rows(i).Item("Dolzi"))
                cIznos = Konv.ObjVoDec(gTabelata.Rows(i).Item("cIznos"))
            Catch
            End Try

            ' A row qualifies when its cIznos is positive and, after rounding both values to two
            ' decimals, does not exceed Dolzi. For example, cIznos 10.004 with Dolzi 10.00 rounds
            ' to 10.00 <= 10.00 and is accepted, while cIznos 0 is always rejected.
            If Math.Round(cIznos, 2) <= Math.Round(Dolzi, 2) AndAlso cIznos > 0 Then
                Brojac += 1
                ' When Brojac reaches 101, the array is resized to indices 0 to 200. ReDim
                ' Preserve keeps the entries already filled.
                If Brojac > lStavkiAnFinDok Then
                    lStavkiAnFinDok += 100
                    ReDim Preserve UbaviStavkiAnFinDok(lStavkiAnFinDok)
                End If
                ' TipDevKalk is set here but is not passed to the stored procedure below. Only
                ' AnID and Prij_Iznos are sent.
                With UbaviStavkiAnFinDok(Brojac)
                    .AnID = AnID
                    .Prij_Iznos = cIznos
                    .TipDevKalk = "O"
                End With
            End If
        Next
        ' Trims the array to the entries actually filled. If no row qualified, Brojac is still -1
        ' and the array becomes empty, so the loop below runs zero times.
        ReDim Preserve UbaviStavkiAnFinDok(Brojac)
        Dim brstavki As Integer = 0

        ' Each row is a separate ExecuteNonQuery call with no transaction. If one call throws, the
        ' message is shown and the method exits, and the rows already sent stay changed.
        Try
            With cmdNew
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_IzmeniAnFinDokSoANID"
            End With
            ' Parameters are cleared on each pass so that each call carries only the current row's
            ' two values.
            For Brojac = 0 To UBound(UbaviStavkiAnFinDok)
                With cmdNew
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@AnID", UbaviStavkiAnFinDok(Brojac).AnID))
                    .Parameters.Add(New SqlParameter("@Prij_Iznos", UbaviStavkiAnFinDok(Brojac).Prij_Iznos))
                    .ExecuteNonQuery()
                    brstavki += 1
                End With
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try

        ' After the For loop ends, Brojac is one past the last index, which equals the number of
        ' rows sent. For example, three rows give indices 0 to 2, and Brojac ends at 3.
        MsgBox("Vneseni se " + Brojac.ToString + " stavki")

    End Sub

    ''' <summary>
    ''' Clears pvCollection first, so BrRedici receives only this one value.
    ''' </summary>
    Public Sub BrRedici(ByVal BrRedici As Integer)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pvValue As New CrystalDecisions.Shared.ParameterDiscreteValue
            pvCollection.Clear()
            pvValue.Value = BrRedici
            pvCollection.Add(pvValue)
            oRpt.DataDefinition.ParameterFields("BrRedici").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Like PresmPakuvEko, this adds to pvCollection without clearing it, so DatIspor also receives
    ''' any values left by earlier calls.
    ''' </summary>
    Public Sub DatumIspor(ByVal DatIspor As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pvValue As New CrystalDecisions.Shared.ParameterDiscreteValue
            pvValue.Value = DatIspor
            pvCollection.Add(pvValue)
            oRpt.DataDefinition.ParameterFields("DatIspor").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Sets the report's header, text and amount parameters and two formula fields, but only for
    ''' outputs "E", "P" and "XLS". Values go into pvCollection in three groups separated by Clear
    ''' calls. Within each group, every parameter receives all the values added so far in that
    ''' group.
    ''' </summary>
    Public Sub Proekt(ByVal BrojDok As String, ByVal sMarza As String, ByVal dToc200 As Decimal, _
                                ByVal sTar As String, ByVal Podred As String, _
                                ByVal Kasa As Decimal, ByVal DaliIspr As String, _
                                ByVal ImePret As String, ByVal Adresa As String, ByVal Mesto As String, _
                                ByVal Smetka As String, ByVal Banka As String, _
                                ByVal DDVBroj As String, _
                                ByVal Telefon As String, ByVal EMail As String, _
                                ByVal SlobTekst As String, _
                                ByVal Tekst2 As String, _
                                ByVal Tekst3 As String, _
                                ByVal Tekst4 As String, _
                                ByVal Tekst5 As String, _
                                ByVal Tekst6 As String, _
                                ByVal KasaPoDDV As Decimal, _
                                ByVal sIznosSoBukvi As String, _
                                ByVal Patnik As String, _
                                ByVal Tekst7 As String, _
                                ByVal Opis3 As String, _
                                ByVal Opis4 As String, _
                                ByVal PrikPodg As String, _
                                ByVal TekstPred As String, _
                                ByVal Razdrobi As String, _
                                 ByVal PrikBarKod As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pvValue As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvValue1 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvValue2 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvValue9 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvValue10 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvValue11 As New CrystalDecisions.Shared.ParameterDiscreteValue

            Dim pvValuePatnik As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvValueOpis3 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvValueOpis4 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvValuePrikPodg As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvValuePrikBarKod As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvValueRazdrobi As New CrystalDecisions.Shared.ParameterDiscreteValue


            ' Some arguments feed parameters with different names: BrojDok goes to OrgEd, sMarza
            ' goes to BrNal and sTar goes to TAR1.
            pvValue.Value = BrojDok
            pvCollection.Add(pvValue)
            oRpt.DataDefinition.ParameterFields("OrgEd").ApplyCurrentValues(pvCollection)

            pvValue10.Value = sMarza
            pvCollection.Add(pvValue10)
            oRpt.DataDefinition.ParameterFields("BrNal").ApplyCurrentValues(pvCollection)

            pvValue11.Value = sTar
            pvCollection.Add(pvValue11)
            oRpt.DataDefinition.ParameterFields("TAR1").ApplyCurrentValues(pvCollection)

            pvValuePatnik.Value = Patnik
            pvCollection.Add(pvValuePatnik)
            oRpt.DataDefinition.ParameterFields("Patnik").ApplyCurrentValues(pvCollection)

            pvValueOpis3.Value = Opis3
            pvCollection.Add(pvValueOpis3)
            oRpt.DataDefinition.ParameterFields("Opis3").ApplyCurrentValues(pvCollection)

            pvValueOpis4.Value = Opis4
            pvCollection.Add(pvValueOpis4)
            oRpt.DataDefinition.ParameterFields("Opis4").ApplyCurrentValues(pvCollection)

            pvValuePrikPodg.Value = PrikPodg
            pvCollection.Add(pvValuePrikPodg)
            oRpt.DataDefinition.ParameterFields("PrikPodg").ApplyCurrentValues(pvCollection)

            pvValuePrikBarKod.Value = PrikBarKod
            pvCollection.Add(pvValuePrikBarKod)
            oRpt.DataDefinition.ParameterFields("PrikBarKod").ApplyCurrentValues(pvCollection)

            ' Ends the first group, so ImePret starts a new accumulation in the collection.
            pvCollection.Clear()

            Dim pvValueImePret As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvValue1dodat As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvValueMesto As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvValueSmetka As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvValue2dodat As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvValue3dodat As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvValue4dodat As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvValue5dodat As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvValue6dodat As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvValue7dodat As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvValue8dodat As New CrystalDecisions.Shared.ParameterDiscreteValue

            Dim pvValue9dodat As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvValueKasa As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvValueKasaPoDDV As New CrystalDecisions.Shared.ParameterDiscreteValue

            'ovaa promena gi extendira kolonite na Tekst2 i Tekst3 do 500 karakateri
            Dim ima2 = Len(Tekst2.Trim)
            Dim ima3 = Len(Tekst3.Trim)

            Dim cetiri As String = ""
            Dim pet As String = ""
            Dim sest As String = ""
            Dim sedum As String = ""

            Dim koncen2 As Integer
            Dim koncen3 As Integer
            ' A trimmed text longer than 250 characters is split in two with Mid. The first part
            ' goes to Tekst2 or Tekst3, and the rest goes to Tekst2a or Tekst3a. Text of 250
            ' characters or fewer goes whole to the first parameter, and the second gets an empty
            ' string.
            If ima2 > 250 Then

                ' Math.Round uses banker's rounding here. A 500-character text splits 250 and 250,
                ' and a 301-character text gives 150.5, which rounds to 150, so the parts are 150
                ' and 151 characters. The length comes from the trimmed text, but Mid cuts the
                ' untrimmed text.
                koncen2 = Konv.ObjVoInt(Math.Round(ima2 / 2))
                cetiri = Mid(Tekst2, 1, koncen2)
                pet = Mid(Tekst2, koncen2 + 1)
            Else
                cetiri = Tekst2
                pet = ""
            End If
            If ima3 > 250 Then
                koncen3 = Konv.ObjVoInt(Math.Round(ima3 / 2))
                sest = Mid(Tekst3, 1, koncen3)
                sedum = Mid(Tekst3, koncen3 + 1)
            Else
                sest = Tekst3
                sedum = ""
            End If

            Dim prom As String = ""

            Dim aFormulas As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinitions = oRpt.DataDefinition.FormulaFields
            Dim aFormula As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition
            ' Both formula fields receive the RTF text that UnvFunkcii.KreirajRTF builds from the
            ' argument.
            aFormula = aFormulas("SlobodenTekst")
            aFormula.Text = UnvFunkcii.KreirajRTF(SlobTekst)
            aFormula = aFormulas("TekstPred")
            aFormula.Text = UnvFunkcii.KreirajRTF(TekstPred)

            pvValueImePret.Value = ImePret
            pvCollection.Add(pvValueImePret)
            oRpt.DataDefinition.ParameterFields("ImePret").ApplyCurrentValues(pvCollection)

            pvValue1dodat.Value = Adresa
            pvCollection.Add(pvValue1dodat)
            oRpt.DataDefinition.ParameterFields("Adresa").ApplyCurrentValues(pvCollection)

            Dim strIzvMesto As String = JazikIzv
            ' The value of JazikIzv is appended to Mesto unless it is "MK". For example, Mesto
            ' "City" with JazikIzv "EN" gives "City(*EN*)", while "MK" leaves "City" unchanged.
            If strIzvMesto = "MK" Then strIzvMesto = "" Else strIzvMesto = "(*" & strIzvMesto & "*)"
            pvValueMesto.Value = Mesto + strIzvMesto
            pvCollection.Add(pvValueMesto)
            oRpt.DataDefinition.ParameterFields("SMesto").ApplyCurrentValues(pvCollection)

            pvValueSmetka.Value = Smetka
            pvCollection.Add(pvValueSmetka)
            oRpt.DataDefinition.ParameterFields("Smetka").ApplyCurrentValues(pvCollection)

            pvValue2dodat.Value = Banka
            pvCollection.Add(pvValue2dodat)
            oRpt.DataDefinition.ParameterFields("Banka").ApplyCurrentValues(pvCollection)

            pvValue3dodat.Value = DDVBroj
            pvCollection.Add(pvValue3dodat)
            oRpt.DataDefinition.ParameterFields("DDVBroj").ApplyCurrentValues(pvCollection)

            pvValue4dodat.Value = Telefon
            pvCollection.Add(pvValue4dodat)
            oRpt.DataDefinition.ParameterFields("Telefon").ApplyCurrentValues(pvCollection)

            pvValue5dodat.Value = EMail
            pvCollection.Add(pvValue5dodat)
            oRpt.DataDefinition.ParameterFields("EMail").ApplyCurrentValues(pvCollection)

            pvValue6dodat.Value = cetiri
            pvCollection.Add(pvValue6dodat)
            oRpt.DataDefinition.ParameterFields("Tekst2").ApplyCurrentValues(pvCollection)

            pvValue7dodat.Value = pet
            pvCollection.Add(pvValue7dodat)
            oRpt.DataDefinition.ParameterFields("Tekst2a").ApplyCurrentValues(pvCollection)

            pvValue8dodat.Value = sest
            pvCollection.Add(pvValue8dodat)
            oRpt.DataDefinition.ParameterFields("Tekst3").ApplyCurrentValues(pvCollection)

            pvValue9dodat.Value = sedum
            pvCollection.Add(pvValue9dodat)
            oRpt.DataDefinition.ParameterFields("Tekst3a").ApplyCurrentValues(pvCollection)

            Dim pvValue11dodat As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvValue12dodat As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvValue13dodat As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvValue14dodat As New CrystalDecisions.Shared.ParameterDiscreteValue

            pvValue11dodat.Value = Tekst4
            pvCollection.Add(pvValue11dodat)
            oRpt.DataDefinition.ParameterFields("Tekst4").ApplyCurrentValues(pvCollection)

            pvValue12dodat.Value = Tekst5
            pvCollection.Add(pvValue12dodat)
            oRpt.DataDefinition.ParameterFields("Tekst5").ApplyCurrentValues(pvCollection)

            pvValue13dodat.Value = Tekst6
            pvCollection.Add(pvValue13dodat)
            oRpt.DataDefinition.ParameterFields("Tekst6").ApplyCurrentValues(pvCollection)

            pvValue14dodat.Value = Tekst7
            pvCollection.Add(pvValue14dodat)
            oRpt.DataDefinition.ParameterFields("Tekst7").ApplyCurrentValues(pvCollection)

            pvValue2.Value = sIznosSoBukvi
            pvCollection.Add(pvValue2)
            oRpt.DataDefinition.ParameterFields("IznosSoBukvi").ApplyCurrentValues(pvCollection)


            pvValueRazdrobi.Value = Razdrobi
            pvCollection.Add(pvValueRazdrobi)
            oRpt.DataDefinition.ParameterFields("Razdrobi").ApplyCurrentValues(pvCollection)


            pvValue1.Value = DaliIspr
            pvCollection.Add(pvValue1)
            oRpt.DataDefinition.ParameterFields("DaliIspr").ApplyCurrentValues(pvCollection)

            ' Starts the third group, so the numeric parameters Kasa, KasaPoDDV and Toc200 do not
            ' receive any of the string values added above.
            pvCollection.Clear()

            pvValueKasa.Value = Kasa
            pvCollection.Add(pvValueKasa)
            oRpt.DataDefinition.ParameterFields("Kasa").ApplyCurrentValues(pvCollection)

            pvValueKasaPoDDV.Value = KasaPoDDV
            pvCollection.Add(pvValueKasaPoDDV)
            oRpt.DataDefinition.ParameterFields("KasaPoDDV").ApplyCurrentValues(pvCollection)

            pvValue9.Value = dToc200
            pvCollection.Add(pvValue9)
            oRpt.DataDefinition.ParameterFields("Toc200").ApplyCurrentValues(pvCollection)
        End If

    End Sub

    ''' <summary>
    ''' Clears the collection and then applies the two DDV values in order, so ProcDDV1 receives one
    ''' value and ProcDDV2 receives both.
    ''' </summary>
    Public Sub ProcDDV(ByVal ProcDDV1 As Decimal, ByVal ProcDDV2 As Decimal)
        '05082011
        '18082011
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pvValue As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvValue2 As New CrystalDecisions.Shared.ParameterDiscreteValue

            pvCollection.Clear()
            pvValue.Value = ProcDDV1
            pvCollection.Add(pvValue)
            oRpt.DataDefinition.ParameterFields("ProcDDV1").ApplyCurrentValues(pvCollection)

            pvValue2.Value = ProcDDV2
            pvCollection.Add(pvValue2)
            oRpt.DataDefinition.ParameterFields("ProcDDV2").ApplyCurrentValues(pvCollection)
        End If
    End Sub


End Class
