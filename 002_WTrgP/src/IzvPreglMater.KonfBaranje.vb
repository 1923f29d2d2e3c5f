' Fills in the parameters and formula fields of the Crystal Reports document held in oRpt, and in
' one method adds generated rows to a table in dsTek before binding that dataset to the report.
' Every parameter setter acts only when sOutput is "E", "P" or "XLS" and otherwise does nothing.
' Each setter wraps the value in a new ParameterDiscreteValue, adds it to the shared pvCollection
' and passes that collection to ApplyCurrentValues on a parameter looked up by name. The
' collection is cleared only in KonfBaranje before its numeric parameters and at the start of
' Deca. The report's parameter and formula names must match the strings used here.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource

Partial Public Class IzvPreglMater
    Inherits WTrgP.IzvPreglOpst

#Region " Deklaracii "


#End Region


#Region " KonfBaranje "

    ''' <summary>
    ''' Pushes the document header values into the report. The document number, tariff, currency,
    ''' package and weight fields, party name, address, account, bank, tax number, phone and e-mail
    ''' go into named parameters. The locality gets a language marker. Tekst2 to Tekst7 are written
    ''' as formula text. Finally the collection is cleared and the two numeric parameters are set.
    ''' </summary>
    Public Sub KonfBaranje(ByVal BrojDok As String, ByVal sTar As String, ByVal Podred As String, ByVal ImeVal As String,
                           ByVal ImePret As String, ByVal Adresa As String, ByVal Mesto As String, _
                           ByVal Smetka As String, ByVal Banka As String, ByVal DDVBroj As String, _
                           ByVal Telefon As String, ByVal EMail As String, ByVal SlobTekst As String,
                           ByVal Tekst2 As String, ByVal Tekst3 As String, ByVal Tekst4 As String,
                           ByVal Tekst5 As String, ByVal Tekst6 As String, ByVal Koleti As String,
                           ByVal Bruto As String, ByVal Neto As String, ByVal Swift As String, ByVal Vozilo As String, ByVal sIznosSoBukvi As String, ByVal Paleti As String, ByVal Tekst7 As String, ByVal TekstPred As String, ByVal dDevIznos As Decimal, ByVal PrikBarKod As String, ByVal Parity As String, ByVal AltKolic As String, ByVal Brdena As Integer)

        ' Each value gets its own ParameterDiscreteValue object because the collection keeps the
        ' object that was added. Reusing one object and changing its Value would also change the
        ' entries already in the collection.
        Dim pv As New ParameterDiscreteValue
        Dim pv1 As New ParameterDiscreteValue
        Dim pv2 As New ParameterDiscreteValue
        Dim pv3 As New ParameterDiscreteValue
        Dim pv4 As New ParameterDiscreteValue
        Dim pv5 As New ParameterDiscreteValue
        Dim pv6 As New ParameterDiscreteValue
        Dim pv8 As New ParameterDiscreteValue
        Dim pv10 As New ParameterDiscreteValue
        Dim pv11 As New ParameterDiscreteValue
        Dim pv12 As New ParameterDiscreteValue
        Dim pv13 As New ParameterDiscreteValue
        Dim pv14 As New ParameterDiscreteValue
        Dim pv15 As New ParameterDiscreteValue
        Dim pv16 As New ParameterDiscreteValue
        Dim pv17 As New ParameterDiscreteValue
        Dim pv18 As New ParameterDiscreteValue
        Dim pv19 As New ParameterDiscreteValue
        Dim pv20 As New ParameterDiscreteValue
        Dim pv21 As New ParameterDiscreteValue
        Dim pv23 As New ParameterDiscreteValue
        Dim pv27 As New ParameterDiscreteValue
        Dim pv28 As New ParameterDiscreteValue
        Dim pf As FormulaFieldDefinitions
        Dim fd As FormulaFieldDefinition

        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then
            Dim Izraz As String = TekParam.ZemiStr("CijaDevFakt").Trim
            pv.Value = BrojDok
            ' pvCollection is not cleared between these blocks. Each ApplyCurrentValues call
            ' therefore receives every value added since the last Clear, with the current one
            ' added last.
            pvCollection.Add(pv)
            oRpt.DataDefinition.ParameterFields("OrgEd").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела

            pv1.Value = sTar
            pvCollection.Add(pv1)
            oRpt.DataDefinition.ParameterFields("TAR1").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела

            pv5.Value = ImeVal
            pvCollection.Add(pv5)
            oRpt.DataDefinition.ParameterFields("ImeVal").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела

            pv8.Value = Koleti
            pvCollection.Add(pv8)
            oRpt.DataDefinition.ParameterFields("Koleti").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела

            pv10.Value = Bruto
            pvCollection.Add(pv10)
            oRpt.DataDefinition.ParameterFields("Bruto").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела

            pv11.Value = Neto
            pvCollection.Add(pv11)
            oRpt.DataDefinition.ParameterFields("Neto").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела

            pv17.Value = Swift
            pvCollection.Add(pv17)
            oRpt.DataDefinition.ParameterFields("Swift").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела

            pv18.Value = Vozilo
            pvCollection.Add(pv18)
            oRpt.DataDefinition.ParameterFields("Vozilo").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела

            pv20.Value = sIznosSoBukvi
            pvCollection.Add(pv20)
            oRpt.DataDefinition.ParameterFields("IznosSoBukvi").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела

            pv21.Value = Paleti
            pvCollection.Add(pv21)
            oRpt.DataDefinition.ParameterFields("Paleti").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела

            pv27.Value = PrikBarKod
            pvCollection.Add(pv27)
            oRpt.DataDefinition.ParameterFields("PrikBarKod").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела

            pv28.Value = Parity
            pvCollection.Add(pv28)
            oRpt.DataDefinition.ParameterFields("Parity").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела

            pv6.Value = AltKolic
            pvCollection.Add(pv6)
            oRpt.DataDefinition.ParameterFields("AltKolic").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела



            pv3.Value = ImePret
            pvCollection.Add(pv3)
            oRpt.DataDefinition.ParameterFields("ImePret").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела

            pv2.Value = Adresa
            pvCollection.Add(pv2)
            oRpt.DataDefinition.ParameterFields("Adresa").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела

            ' The language suffix is appended only for report languages other than "MK". For
            ' example, a language code "EN" and Mesto "X" produce "X(*EN*)", while "MK" leaves
            ' Mesto unchanged.
            Dim Jaz As String = Zemi.JazikIzv
            If Jaz = "MK" Then
                Jaz = ""
            Else
                Jaz = "(*" + Jaz + "*)"
            End If
            pv4.Value = Mesto + Jaz
            pvCollection.Add(pv4)
            oRpt.DataDefinition.ParameterFields("SMesto").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела

            pv15.Value = Smetka
            pvCollection.Add(pv15)
            oRpt.DataDefinition.ParameterFields("Smetka").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела

            pv12.Value = Banka
            pvCollection.Add(pv12)
            oRpt.DataDefinition.ParameterFields("Banka").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела

            pv13.Value = DDVBroj
            pvCollection.Add(pv13)
            oRpt.DataDefinition.ParameterFields("DDVBroj").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела

            pv23.Value = Telefon
            pvCollection.Add(pv23)
            oRpt.DataDefinition.ParameterFields("Telefon").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела

            pv14.Value = EMail
            pvCollection.Add(pv14)
            oRpt.DataDefinition.ParameterFields("EMail").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела

            'SLOBODEN TEXT
            pf = oRpt.DataDefinition.FormulaFields

            ' Formula text must be a valid Crystal string literal. The value is wrapped in single
            ' quotes and each embedded quote is doubled, so the input O'Neil becomes the formula
            ' 'O''Neil' and is not cut off at the apostrophe.
            fd = pf("Tekst2")
            fd.Text = "'" & Replace(Tekst2, "'", "''") & "'"
            fd = pf("Tekst3")
            fd.Text = "'" & Replace(Tekst3, "'", "''") & "'"
            fd = pf("Tekst4")
            fd.Text = "'" & Replace(Tekst4, "'", "''") & "'"
            fd = pf("Tekst5")
            fd.Text = "'" & Replace(Tekst5, "'", "''") & "'"
            fd = pf("Tekst6")
            fd.Text = "'" & Replace(Tekst6, "'", "''") & "'"
            fd = pf("Tekst7")
            fd.Text = "'" & Replace(Tekst7, "'", "''") & "'"

            ' Clearing here means DevIznos and BrDena are not handed any of the string values
            ' collected above. DevIznos receives a Decimal and BrDena an Integer.
            pvCollection.Clear()

            pv16.Value = dDevIznos
            pvCollection.Add(pv16)
            oRpt.DataDefinition.ParameterFields("DevIznos").ApplyCurrentValues(pvCollection)

            pv19.Value = Brdena
            pvCollection.Add(pv19)
            oRpt.DataDefinition.ParameterFields("BrDena").ApplyCurrentValues(pvCollection)
        End If

    End Sub
#End Region

#Region "DodajSifraZa"
    ''' <summary>
    ''' Appends two generated rows per customer to the given table. The first row has Sifra_Za 1 and
    ''' the second has Sifra_Za 2, and both copy the code, name, address, place, postcode and phone
    ''' from the customer's first row. Kto and the account name are empty and Saldo is 0 in both.
    ''' The existing rows stay in the table, and the whole dataset is then bound to the report.
    ''' </summary>
    Public Sub DodajSifraZa(ByVal Tabela As String)

        '--- 1 - da ja zema Adresa
        '--- 2 - da ja zema Adresa

        Dim Adresa As String
        Dim SMesto As String
        Dim Posta As String
        Dim dr As DataRow

        ' J is the last filled index of Konf, and -1 means nothing is filled yet. The single slot
        ' created by Konf(0) is overwritten by the first customer's type-1 entry.
        Dim J As Integer = -1

        Dim ImeKup As String
        Dim Sifra_Kup As String
        ' PSifra_Kup holds the previous row's customer code and starts as Nothing. VB string
        ' comparison treats Nothing as an empty string, so a first row whose code is empty does
        ' not start a new customer.
        Dim PSifra_Kup As String

        Dim Konf(0) As Konfirmacija

        Dim dra As DataRow
        Dim I1 As Integer
        Dim Telefon As String

        For Each dr In dsTek.Tables(Tabela).Rows
            Sifra_Kup = Konv.ObjVoStr(dr.Item("Sifra_Kup"))
            ImeKup = Konv.ObjVoStr(dr.Item("ImeKup"))
            Adresa = Konv.ObjVoStr(dr.Item("Adresa"))
            SMesto = Konv.ObjVoStr(dr.Item("SMesto"))
            Posta = Konv.ObjVoStr(dr.Item("Posta"))
            Telefon = Konv.ObjVoStr(dr.Item("Telefon"))
            'Ako promeni klient
            If PSifra_Kup <> Sifra_Kup Then
                ' A new run starts whenever the code differs from the row just before. Rows for
                ' one customer must be adjacent to get one pair. A customer whose rows are split
                ' into several runs gets a pair for each run.
                J += 1
                ReDim Preserve Konf(J)
                '--- 1- budat Adresa
                With Konf(J)
                    .Sifra_Za = 1
                    .Sifra_Kup = Sifra_Kup
                    .ImeKup = ImeKup
                    .Kto = ""
                    .Imekto = ""
                    .Saldo = 0
                    .Adresa = Adresa
                    .SMesto = SMesto
                    .Posta = Posta
                    .Telefon = Telefon

                End With


                ' The second entry repeats the same data but with Sifra_Za 2. Consumers can then
                ' tell the two copies apart only by that field.
                J += 1
                ReDim Preserve Konf(J)

                '--- 2- budat Adresa
                With Konf(J)
                    .Sifra_Za = 2
                    .Sifra_Kup = Sifra_Kup
                    .ImeKup = ImeKup
                    .Kto = ""
                    .Imekto = ""
                    .Saldo = 0
                    .Adresa = Adresa
                    .SMesto = SMesto
                    .Posta = Posta
                    .Telefon = Telefon

                End With
            End If
            ' This is updated after every row, not only on a change. The comparison above
            ' therefore always looks at the immediately preceding row.
            PSifra_Kup = Sifra_Kup
        Next

        '--- Pravenje na slogovi
        If J >= 0 Then
            ' Here UBound(Konf) equals J. For example, table rows with codes A, A, B give entries
            ' A/1, A/2, B/1, B/2, so J ends at 3 and four rows are appended.
            I1 = UBound(Konf)
            For J = 0 To I1
                ' Rows are added only after the For Each has finished. Adding to the Rows
                ' collection while it is being enumerated would end that enumeration with an
                ' exception.
                dra = dsTek.Tables(Tabela).NewRow
                ' DataRow column lookup by name ignores case when the name is unambiguous.
                ' "Sifra_kup" and "Imekup" therefore reach the same columns that the loop above
                ' read as "Sifra_Kup" and "ImeKup".
                dra.Item("Sifra_kup") = Konf(J).Sifra_Kup
                dra.Item("Imekup") = Konf(J).ImeKup
                dra.Item("Adresa") = Konf(J).Adresa
                dra.Item("SMesto") = Konf(J).SMesto
                dra.Item("Posta") = Konf(J).Posta
                dra.Item("Telefon") = Konf(J).Telefon
                dra.Item("Kto") = Konf(J).Kto
                ' The structure's Imekto value is stored in the ImeAnal column. The table has no
                ' column named Imekto.
                dra.Item("ImeAnal") = Konf(J).Imekto
                dra.Item("Saldo") = Konf(J).Saldo
                dra.Item("Sifra_Za") = Konf(J).Sifra_Za
                dsTek.Tables(Tabela).Rows.Add(dra)
            Next
        End If
        ' SetDataSource runs even when the table had no rows. In that case the report is still
        ' bound to dsTek, just without added rows.
        oRpt.SetDataSource(dsTek)

    End Sub
#End Region


#Region " MesecIzvReal "

    ''' <summary>
    ''' Passes the grouping choice into the report's GroupBy parameter, adding the value to whatever
    ''' pvCollection already holds.
    ''' </summary>
    Public Sub MesecIzvReal(ByVal sGrpBy As String)

        Dim pv29 As ParameterDiscreteValue

        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then
            pv29 = New ParameterDiscreteValue
            pv29.Value = sGrpBy
            pvCollection.Add(pv29)
            oRpt.DataDefinition.ParameterFields("GroupBy").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела
        End If

    End Sub

#End Region

#Region " Kumul "

    ''' <summary>
    ''' Passes the Kumul flag string into the report parameter of the same name.
    ''' </summary>
    Public Sub Kumul(ByVal Kumul As String)

        Dim pv25 As ParameterDiscreteValue


        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then

            pv25 = New ParameterDiscreteValue
            pv25.Value = Kumul
            pvCollection.Add(pv25)
            oRpt.DataDefinition.ParameterFields("Kumul").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела


        End If

    End Sub

#End Region

#Region " PrikAkciza "

    ''' <summary>
    ''' Sends the Decimal amount to the parameter named AlkAkciza, which is a different parameter
    ''' from the "Akciza" set by PrikAkcizaZIK.
    ''' </summary>
    Public Sub PrikAkciza(ByVal Akciza As Decimal)

        Dim pv30 As ParameterDiscreteValue


        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then

            pv30 = New ParameterDiscreteValue
            pv30.Value = Akciza
            pvCollection.Add(pv30)
            oRpt.DataDefinition.ParameterFields("AlkAkciza").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела


        End If

    End Sub

#End Region

    ''' <summary>
    ''' Sends the Decimal amount to the report parameter named "Akciza".
    ''' </summary>
    Public Sub PrikAkcizaZIK(ByVal Akciza As Decimal)
        'Resource Dali prikazuvame AkcizaZIK
        Dim pv30 As ParameterDiscreteValue


        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then

            pv30 = New ParameterDiscreteValue
            pv30.Value = Akciza
            pvCollection.Add(pv30)
            oRpt.DataDefinition.ParameterFields("Akciza").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела


        End If

    End Sub

    ''' <summary>
    ''' Passes the price-with-tax setting as a string into the CenaSoDanok parameter.
    ''' </summary>
    Public Sub PrikCenaSoDanok(ByVal CenaSoDanok As String)

        Dim pv31 As ParameterDiscreteValue


        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then

            pv31 = New ParameterDiscreteValue
            pv31.Value = CenaSoDanok
            pvCollection.Add(pv31)
            oRpt.DataDefinition.ParameterFields("CenaSoDanok").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела


        End If

    End Sub

#Region " PrikPodatKomint "

    ''' <summary>
    ''' Sets two parameters in order, first SMestoKomint and then Sifra_Kup. Both values are added
    ''' to the shared collection before their respective ApplyCurrentValues calls.
    ''' </summary>
    Public Sub PrikPodatKomint(ByVal SMestoKomint As String, ByVal Sifra_Kup As String)

        Dim pv1 As ParameterDiscreteValue
        Dim pv2 As ParameterDiscreteValue


        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then

            pv1 = New ParameterDiscreteValue
            pv2 = New ParameterDiscreteValue
            pv1.Value = SMestoKomint
            pvCollection.Add(pv1)
            oRpt.DataDefinition.ParameterFields("SMestoKomint").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела

            pv2.Value = Sifra_Kup
            pvCollection.Add(pv2)
            oRpt.DataDefinition.ParameterFields("Sifra_Kup").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела

        End If

    End Sub

#End Region


#Region " PoFazi "

    ''' <summary>
    ''' Passes the PoFazi string into the report parameter of the same name.
    ''' </summary>
    Public Sub PoFazi(ByVal PoFazi As String)

        Dim pv31 As ParameterDiscreteValue


        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then

            pv31 = New ParameterDiscreteValue
            pv31.Value = PoFazi
            pvCollection.Add(pv31)
            oRpt.DataDefinition.ParameterFields("PoFazi").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела


        End If

    End Sub

#End Region

#Region " SZalKto "

    ''' <summary>
    ''' Passes the account string into the report's ZalKto parameter.
    ''' </summary>
    Public Sub SZalKto(ByVal ZalKto As String)

        Dim pv32 As ParameterDiscreteValue


        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then

            pv32 = New ParameterDiscreteValue
            pv32.Value = ZalKto
            pvCollection.Add(pv32)
            oRpt.DataDefinition.ParameterFields("ZalKto").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела


        End If

    End Sub

#End Region

#Region " Masina "

    ''' <summary>
    ''' Sends the value to the parameter named "Mas", not "Masina".
    ''' </summary>
    Public Sub Masina(ByVal Masina As String)

        Dim pv32 As ParameterDiscreteValue


        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then

            pv32 = New ParameterDiscreteValue
            pv32.Value = Masina
            pvCollection.Add(pv32)
            oRpt.DataDefinition.ParameterFields("Mas").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела


        End If

    End Sub

#End Region

#Region " Deca "

    ''' <summary>
    ''' This is the only small setter that clears pvCollection first. Pogolemi therefore gets only
    ''' its own value, and Pomali gets the values added after the Clear. Both parameters receive
    ''' Integer values.
    ''' </summary>
    Public Sub Deca(ByVal Pogolemi As Integer, ByVal Pomali As Integer)

        Dim pv1 As ParameterDiscreteValue
        Dim pv2 As ParameterDiscreteValue

        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then

            pv1 = New ParameterDiscreteValue
            pv2 = New ParameterDiscreteValue

            pvCollection.Clear()

            pv1.Value = Pogolemi
            pvCollection.Add(pv1)
            oRpt.DataDefinition.ParameterFields("Pogolemi").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела

            pv2.Value = Pomali
            pvCollection.Add(pv2)
            oRpt.DataDefinition.ParameterFields("Pomali").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела

        End If

    End Sub

#End Region


#Region " SooBrDat "

    ''' <summary>
    ''' Sets the Broj and Dat parameters. The date is passed as a string in whatever format the
    ''' caller already produced.
    ''' </summary>
    Public Sub SooBrDat(ByVal Broj As String, ByVal Dat As String)

        Dim pv1 As ParameterDiscreteValue
        Dim pv2 As ParameterDiscreteValue

        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then
            pv1 = New ParameterDiscreteValue
            pv2 = New ParameterDiscreteValue

            pv1.Value = Broj
            pvCollection.Add(pv1)
            oRpt.DataDefinition.ParameterFields("Broj").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела

            pv2.Value = Dat
            pvCollection.Add(pv2)
            oRpt.DataDefinition.ParameterFields("Dat").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела
        End If

    End Sub

#End Region


#Region " Opis3 "

    ''' <summary>
    ''' Passes the description text into the report's Opis3 parameter.
    ''' </summary>
    Public Sub Opis3(ByVal Opis3 As String)

        Dim pv31 As ParameterDiscreteValue


        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then

            pv31 = New ParameterDiscreteValue
            pv31.Value = Opis3

            pvCollection.Add(pv31)
            oRpt.DataDefinition.ParameterFields("Opis3").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела


        End If

    End Sub

#End Region


#Region " AnalDokStocar "

    ''' <summary>
    ''' The value object is created even when the output type is not matched. It is used only inside
    ''' the condition, where it goes into the PrikPo parameter.
    ''' </summary>
    Public Sub AnalDokStocar(ByVal PrikPo As String)
        Dim pv31 As New ParameterDiscreteValue

        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") Then

            pv31.Value = PrikPo
            pvCollection.Add(pv31)
            oRpt.DataDefinition.ParameterFields("PrikPo").ApplyCurrentValues(pvCollection)    'дефинирање на параметарт за 1-та табела


        End If

    End Sub

#End Region

    ''' <summary>
    ''' Holds one generated entry for DodajSifraZa. As a structure it is a value type, and With
    ''' Konf(J) works on the array element itself, so the assignments land in the array and not in a
    ''' copy.
    ''' </summary>
    Private Structure Konfirmacija
        Public Sifra_Za As Integer      '1-Dostavuvac,2-Primac
        Public Sifra_Kup As String
        Public ImeKup As String
        Public Kto As String
        Public Imekto As String
        Public SMesto As String
        Public Adresa As String
        Public Telefon As String
        Public Posta As String
        Public Saldo As Decimal
    End Structure

    ''' <summary>
    ''' Public value type nested in the class and reached from outside as
    ''' IzvPreglMater.StavkiAnFinDok. It has three fields: an integer ID, a Decimal amount and a
    ''' type string.
    ''' </summary>
    Public Structure StavkiAnFinDok
        Dim AnID As Integer
        Dim Prij_Iznos As Decimal
        Dim TipDevKalk As String
    End Structure

End Class
