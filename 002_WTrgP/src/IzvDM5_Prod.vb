' Contains three POS and sales reports that share one pattern: build header descriptions, fill a
' stored procedure command on cn, then hand it to an IzvPreglDM5 and start it. PrometPoSati
' reports turnover by time and can go to any output target. The two Excel exports fix the output
' to "G" in landscape orientation and pass the Excel options on to the report. They show the form
' only when SamoVoExcel is not "D". Unit, group, operator, cashier and document names are looked
' up before the command is built, so they appear only in the header text.
Imports System.Data.SqlClient
Imports WTrgP.ModRMaster
Imports WTrgP.Konv
Imports WTrgP.CustomFmt
Imports WTrgP.LimitedStr
Imports WTrgP.StrUtil
Imports WTrgP.GlavnoMisc
Imports WTrgP.DataUtil
Imports WTrgP.ModTipDokReg
Imports WTrgP.ModMatReg
Imports WTrgP.TrgPrefix
Imports WTrgP.Tips
Imports WTrgP.Duri
Imports WTrgP.AppEvents
Imports WTrgP.WTrgMisEvents
Imports WTrgP.ModPaPr
Imports WTrgP.ModPrv
Imports WTrgP.ModRepBro
Imports WTrgP.ModC
Imports WTrgP.WTrg
Imports WTrgP.Opc
Imports WTrgP.ModMaster
Imports WTrgP.OfficeExcel


Partial Public Class IzvDM5
#Region "Prodazba  POS"

    ''' <summary>
    ''' Dates come in as strings and are converted with ObjVoDate; an empty DatOd removes the date
    ''' line from the header and sends NULL for the start date.
    ''' </summary>
    Public Shared Sub PrometPoSati(ByVal EkranPrinter As String, ByVal DatOd As String, ByVal DatDo As String, ByVal OrgEd As String, _
                                        ByVal PatMan As String, ByVal ZaCas As String, ByVal Oper As String, ByVal BrKasa As String)

        Dim SelCmd As New SqlCommand
        Dim crRpt As IzvPreglDM5
        Dim iErr As Greski
        Dim StrSql As String = "Sp_SMD_PrometPoVreme"
        Dim NazivReport As String = resOpisi.GetStrRob("rt-prod-posati-dm5").ToUpper

        Dim Opis1 As String = ""
        Dim Opis2 As String = ""
        Dim ImeRptKojStoGoNema As String = "crNemaTakov"

        ' The header date line depends only on DatOd; DatDo is converted here too and must hold a
        ' convertible value whenever DatOd is set.
        If DatOd <> "" Then Opis2 = resOpisi.GetStrRob("p-od") & ObjVoDate(DatOd) & resOpisi.GetStrRob("p-do") & ObjVoDate(DatDo)

        If OrgEd <> "" Then
            Dim boe As New BazaOrgEd
            ' Each Podigni lookup adds a header line only when the code is found; an unknown code
            ' still reaches the procedure as a parameter.
            If boe.Podigni(OrgEd, PodigniOpcii.Postoecki, iErr) Then Opis2 += vbNewLine & OrgEd & " " & boe.ImeOE
        End If

        If PatMan <> "" Then
            Dim bpman As New BazaPatnici
            If bpman.Podigni(PatMan, PodigniOpcii.Postoecki, iErr) Then Opis2 += vbNewLine & PatMan & " " & bpman.Ime
        End If

        If Oper <> "" Then
            Dim boper As New BazaOperatori
            ' This is the first text added to Opis1, so it has no leading line break, while the
            ' time and cash register lines below each start on a new line.
            If boper.Podigni(Oper, PodigniOpcii.Postoecki, iErr) Then Opis1 += Oper & " " & boper.Ime_Oper
        End If

        If ZaCas <> "" Then Opis1 += vbNewLine & resOpisi.GetStrRob("p-za-cas") & ZaCas
        If BrKasa <> "" Then Opis1 += vbNewLine & resOpisi.GetStrRob("brkasa") & BrKasa

        With SelCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = StrSql

            ' Unlike the other report methods, all seven parameters are always added, with
            ' DBNull.Value for empty inputs and numeric codes converted through ObjVoInt.
            .Parameters.Add(New SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, ObjVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, ObjVoDate(DatDo))))
            .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@Sifra_Org_Man", IIf(PatMan = "", DBNull.Value, ObjVoInt(PatMan))))
            .Parameters.Add(New SqlParameter("@Sifra_Oper", IIf(Oper = "", DBNull.Value, ObjVoInt(Oper))))
            .Parameters.Add(New SqlParameter("@BrKasa", IIf(BrKasa = "", DBNull.Value, ObjVoInt(BrKasa))))
            .Parameters.Add(New SqlParameter("@ZaCas", IIf(ZaCas = "", DBNull.Value, ZaCas)))
        End With


        crRpt = New IzvPreglDM5(ImeRptKojStoGoNema, StrSql, NazivReport, Opis2.Trim, Opis1.Trim)
        crRpt.Text = NazivReport
        crRpt.OutPutNa = EkranPrinter
        crRpt.PostTekRep(SelCmd)
        ' Called with no alias, unlike the layout, list and stock reports.
        crRpt.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then crRpt.Show()
    End Sub
#End Region

#Region "Dneven pregled na promet - po nacin na plakanje excel"
    ''' <summary>
    ''' Exports the daily turnover split by payment method; the date range is mandatory and always
    ''' sent.
    ''' </summary>
    Public Shared Sub ExpPodatociDnNacPlak(ByVal wExcelParam As OfficeExcel.ExcelGenerator.ExcelParamStru, ByVal OrgEd As String, _
                               ByVal DatOd As Date, ByVal DatDo As Date, ByVal wGrOrgEd As String)

        Dim SelCmd As New SqlCommand
        Dim crRpt As IzvPreglDM5
        Dim StrSql As String = "sp_ExpPodatociDnProm"
        Dim NazivReport As String = "DNEVEN PROMET PO NACINI NA PLAKANJE"

        Dim Opis1 As String = ""
        Dim Opis2 As String = ""

        ' Takes the placeholder report name from IzvPreglOpst instead of the "crNemaTakov" literal
        ' used by the other methods.
        Dim ImeRptKojStoGoNema As String = IzvPreglOpst.ImeRptKojStoGoNema

        ' Here the date range goes into Opis1 and is passed first to the constructor, so it lands
        ' in the same slot that Opis2 fills in the other methods.
        Opis1 += "od " & DatOd.ToShortDateString & " do " & DatDo.ToShortDateString

        If OrgEd <> "" Then Opis2 += vbNewLine & "Org.ed: " & OrgEd & " " & BazaOrgEd.ImeDaj(OrgEd)

        If wGrOrgEd <> "" Then _
            Opis2 += vbNewLine & "Grupa org.ed: " & wGrOrgEd & " " & BazaGrOrg.ImeDaj(wGrOrgEd)


        With SelCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = StrSql

            ' Parameters use the trimmed codes, so a whitespace-only unit or group code adds no
            ' parameter, although the header check above still adds a line for it.
            If OrgEd.Trim <> "" Then .Parameters.Add(New SqlParameter("@Sifra_OE", OrgEd.Trim))

            .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))

            If wGrOrgEd.Trim <> "" Then .Parameters.Add(New SqlParameter("@Sif_GrOrg", wGrOrgEd.Trim))
        End With


        crRpt = New IzvPreglDM5(ImeRptKojStoGoNema, StrSql, NazivReport, Opis1.Trim, Opis2.Trim)
        crRpt.Text = NazivReport
        crRpt.OutPutNa = "G"
        crRpt.Orientacija = "L"
        ' SamoVoExcel is converted to a string and passed with the command; ExcelParamOpc is
        ' assigned afterwards, but before Startuvaj.
        crRpt.PostTekRep(SelCmd, ObjVoStr(wExcelParam.SamoVoExcel))
        crRpt.ExcelParamOpc = wExcelParam
        crRpt.Startuvaj()

        ' Example: SamoVoExcel "D" runs the report without showing the form, while any other
        ' value, including empty, shows it.
        If ObjVoStr(wExcelParam.SamoVoExcel) <> "D" Then
            crRpt.Show()
        End If
    End Sub
#End Region

#Region "Prodazba i drugi izlezi - excel"
    ''' <summary>
    ''' Exports sales and other outgoing documents, with optional document type and order type
    ''' filters on top of the unit and group filters.
    ''' </summary>
    Public Shared Sub ExpPodatociProd(ByVal wExcelParam As OfficeExcel.ExcelGenerator.ExcelParamStru, ByVal OrgEd As String, _
                               ByVal DatOd As Date, ByVal DatDo As Date, ByVal wSifDok As String, ByVal wSifNal As String, _
                               ByVal wGrOrgEd As String)

        Dim SelCmd As New SqlCommand
        Dim crRpt As IzvPreglDM5
        Dim StrSql As String = "sp_ExpPodatociProd"
        Dim NazivReport As String = "PRODAZBA I DRUGI IZLEZI"

        Dim Opis1 As String = ""
        Dim Opis2 As String = ""

        Dim ImeRptKojStoGoNema As String = ModRepBro.IzvPreglOpst.ImeRptKojStoGoNema

        Opis1 += "od " & DatOd.ToShortDateString & " do " & DatDo.ToShortDateString

        If OrgEd <> "" Then Opis2 += vbNewLine & "Org.ed: " & OrgEd & " " & BazaOrgEd.ImeDaj(OrgEd)
        If wGrOrgEd <> "" Then Opis2 += vbNewLine & "Grupa org.ed: " & wGrOrgEd & " " & BazaGrOrg.ImeDaj(wGrOrgEd)
        ' The order type name comes from BazaTipNal.DajIme and the document type name from
        ' BazaTipDok.DajIme, and both appear only in the header.
        If wSifNal <> "" Then Opis2 += vbNewLine & "Tip nal.: " & wSifNal & " " & BazaTipNal.DajIme(wSifNal)
        If wSifDok <> "" Then Opis2 += vbNewLine & "Tip dok.: " & wSifDok & " " & BazaTipDok.DajIme(wSifDok)

        With SelCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = StrSql

            If OrgEd.Trim <> "" Then .Parameters.Add(New SqlParameter("@Sifra_OE", OrgEd.Trim))

            .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))

            ' Each optional code is trimmed and omitted when blank; only the two dates are always
            ' present.
            If wSifDok.Trim <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Dok", wSifDok.Trim))
            If wSifNal.Trim <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Nal", wSifNal.Trim))
            If wGrOrgEd.Trim <> "" Then .Parameters.Add(New SqlParameter("@Sif_GrOrg", wGrOrgEd.Trim))
        End With


        crRpt = New IzvPreglDM5(ImeRptKojStoGoNema, StrSql, NazivReport, Opis1.Trim, Opis2.Trim)
        crRpt.Text = NazivReport
        crRpt.OutPutNa = "G"
        crRpt.Orientacija = "L"
        crRpt.PostTekRep(SelCmd, ObjVoStr(wExcelParam.SamoVoExcel))
        crRpt.ExcelParamOpc = wExcelParam
        crRpt.Startuvaj()

        If ObjVoStr(wExcelParam.SamoVoExcel) <> "D" Then
            crRpt.Show()
        End If
    End Sub
#End Region



End Class
