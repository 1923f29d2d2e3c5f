' Builds and opens export and report views, each backed by a stored procedure. The five Exp*
' methods share one pattern. Each builds a date-range condition string and a header of the chosen
' filter codes with their looked-up names. It then builds a SqlCommand that carries only the
' non-empty filters. Finally it hands everything to an IzvPreglDM5 form set to output "G" in
' landscape. The two informator methods use the same flow, but the caller chooses the output
' target and can ask for a "ctab" column layout. In every method the command is built on the
' shared connection cn with TekOpc.TimeOutGolem, passed in with PostTekRep, and then Startuvaj
' runs before any Show.
Imports System.Data.SqlClient

Partial Public Class IzvDM5


    ''' <summary>
    ''' Runs sp_ExpPodatociPriemi over DatOd..DatDo, optionally narrowed by org unit, org group,
    ''' order type and document type. All string arguments must be non-Nothing, because each one is
    ''' trimmed further down and Trim on Nothing throws.
    ''' </summary>
    Public Shared Sub ExpPodatociPriemi(ByVal wExcelParam As WTrgP.OfficeExcel.ExcelGenerator.ExcelParamStru, ByVal OrgEd As String, ByVal DatOd As Date, ByVal DatDo As Date, ByVal wSifDok As String, ByVal wSifNal As String, ByVal wGrOrgEd As String)
        Dim wKomanda As New SqlCommand
        Dim wImeRptKojStoGoNema = IzvPreglOpst.ImeRptKojStoGoNema
        Dim wStoredProcedure As String = "sp_ExpPodatociPriemi"
        Dim wNaslov As String = "PRIEMI"
        Dim wUslov As String = ""
        Dim wNaslovTabela As String = ""


        ' wUslov starts empty, so this leaves a leading space, which the Trim at the form
        ' constructor removes. The short date format follows the current culture.
        wUslov = wUslov & " od " & DatOd.ToShortDateString & " do " & DatDo.ToShortDateString

        ' The header check compares the raw value, while the parameter check below compares the
        ' trimmed value. So a code made only of spaces adds a header line but sends no parameter.
        If OrgEd <> "" Then
            ' Each header line begins with vbCrLf, so the text starts with a line break.
            ' String.Trim removes that break before the text reaches the form.
            wNaslovTabela = wNaslovTabela & vbCrLf & "Org.ed: " & OrgEd & " " & BazaOrgEd.ImeDaj(OrgEd)
        End If

        If wGrOrgEd <> "" Then
            wNaslovTabela = wNaslovTabela & vbCrLf & "Grupa org.ed: " & wGrOrgEd & " " & BazaGrOrg.ImeDaj(wGrOrgEd)
        End If

        If wSifNal <> "" Then
            ' Order types are looked up with BazaTipNal.DajIme, while org units and groups use
            ' ImeDaj on their own tables.
            wNaslovTabela = wNaslovTabela & vbCrLf & "Tip nal.: " & wSifNal & " " & BazaTipNal.DajIme(wSifNal)
        End If

        If wSifDok <> "" Then
            wNaslovTabela = wNaslovTabela & vbCrLf & "Tip dok.: " & wSifDok & " " & BazaTipDok.DajIme(wSifDok)
        End If

        ' The command is only configured here and is not executed. Execution is left to the report
        ' form once it receives the command through PostTekRep.
        With wKomanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = wStoredProcedure

            ' Empty filters are left out of the command entirely rather than sent as NULL. For an
            ' omitted parameter SQL Server falls back to the procedure's declared default, or
            ' raises an error if it has none.
            If OrgEd.Trim <> "" Then .Parameters.Add(New SqlParameter("@Sifra_OE", OrgEd.Trim))
            .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
            ' Document type is sent as @Sifra_Dok and order type as @Sifra_Nal. The header lists
            ' them in the opposite order, but parameter order does not matter because they are
            ' bound by name.
            If wSifDok.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Dok", wSifDok.Trim))
            End If

            If wSifNal.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nal", wSifNal.Trim))
            End If

            If wGrOrgEd.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@Sif_GrOrg", wGrOrgEd.Trim))
            End If
        End With
        ' Both the condition and the header are trimmed here, which removes the leading space and
        ' line break built up above.
        Dim Izv As New IzvPreglDM5(wImeRptKojStoGoNema, wStoredProcedure, _
                 wNaslov, wUslov.Trim, wNaslovTabela.Trim)
        Izv.Text = wNaslov
        Izv.OutPutNa = "G"
        Izv.Orientacija = "L"
        ' The SamoVoExcel flag is converted to a string before it is passed to PostTekRep. The
        ' same conversion decides below whether the form is shown.
        Izv.PostTekRep(wKomanda, Konv.ObjVoStr(wExcelParam.SamoVoExcel))
        Izv.ExcelParamOpc = wExcelParam
        ' Startuvaj runs only after both the command and the Excel parameters have been assigned.
        Izv.Startuvaj()
        ' The window is shown for any SamoVoExcel value except "D", including an empty value. With
        ' "D" the form is started but never displayed.
        If Konv.ObjVoStr(wExcelParam.SamoVoExcel) <> "D" Then Izv.Show()
    End Sub


    ''' <summary>
    ''' Same flow as ExpPodatociPriemi against sp_ExpPodatociNivel. The only optional filters are
    ''' org unit and org group, so no order-type or document-type parameters are ever added.
    ''' </summary>
    Public Shared Sub ExpPodatociNivel(ByVal wExcelParam As WTrgP.OfficeExcel.ExcelGenerator.ExcelParamStru, ByVal OrgEd As String, ByVal DatOd As Date, ByVal DatDo As Date, ByVal wGrOrgEd As String)
        Dim wKomanda As New SqlCommand
        Dim wImeRptKojStoGoNema = IzvPreglOpst.ImeRptKojStoGoNema
        Dim wStoredProcedure As String = "sp_ExpPodatociNivel"
        Dim wNaslov As String = "NIVELACII"
        Dim wUslov As String = ""
        Dim wNaslovTabela As String = ""


        wUslov = wUslov & " od " & DatOd.ToShortDateString & " do " & DatDo.ToShortDateString

        If OrgEd <> "" Then
            wNaslovTabela = wNaslovTabela & vbCrLf & "Org.ed: " & OrgEd & " " & BazaOrgEd.ImeDaj(OrgEd)
        End If

        If wGrOrgEd <> "" Then
            wNaslovTabela = wNaslovTabela & vbCrLf & "Grupa org.ed: " & wGrOrgEd & " " & BazaGrOrg.ImeDaj(wGrOrgEd)
        End If

        With wKomanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = wStoredProcedure

            ' @Sifra_OE is omitted when empty, while both dates are always sent.
            If OrgEd.Trim <> "" Then .Parameters.Add(New SqlParameter("@Sifra_OE", OrgEd.Trim))
            .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))

            If wGrOrgEd.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@Sif_GrOrg", wGrOrgEd.Trim))
            End If
        End With
        Dim Izv As New IzvPreglDM5(wImeRptKojStoGoNema, wStoredProcedure, _
                 wNaslov, wUslov.Trim, wNaslovTabela.Trim)
        Izv.Text = wNaslov
        Izv.OutPutNa = "G"
        Izv.Orientacija = "L"
        Izv.PostTekRep(wKomanda, Konv.ObjVoStr(wExcelParam.SamoVoExcel))
        Izv.ExcelParamOpc = wExcelParam
        Izv.Startuvaj()
        If Konv.ObjVoStr(wExcelParam.SamoVoExcel) <> "D" Then Izv.Show()
    End Sub


    Public Shared Sub ExpPrenosnici(ByVal wExcelParam As WTrgP.OfficeExcel.ExcelGenerator.ExcelParamStru, ByVal OrgEd As String, ByVal DatOd As Date, ByVal DatDo As Date, ByVal wSifDok As String, ByVal wSifNal As String, ByVal wGrOrgEd As String, ByVal wSifPrim As String)
        Dim wKomanda As New SqlCommand
        Dim wImeRptKojStoGoNema = IzvPreglOpst.ImeRptKojStoGoNema
        Dim wStoredProcedure As String = "sp_ExpPrenosnici"
        Dim wNaslov As String = "PRENOSNICI"
        Dim wUslov As String = ""
        Dim wNaslovTabela As String = ""


        wUslov = wUslov & " od " & DatOd.ToShortDateString & " do " & DatDo.ToShortDateString

        If OrgEd <> "" Then
            wNaslovTabela = wNaslovTabela & vbCrLf & "Org.ed: " & OrgEd & " " & BazaOrgEd.ImeDaj(OrgEd)
        End If

        ' The receiving org unit line comes right after the sending org unit line. The full header
        ' order is org unit, receiving unit, group, order type, document type.
        If wSifPrim <> "" Then
            wNaslovTabela = wNaslovTabela & vbCrLf & "Prima org.ed: " & wSifPrim & " " & BazaOrgEd.ImeDaj(wSifPrim)
        End If

        If wGrOrgEd <> "" Then
            wNaslovTabela = wNaslovTabela & vbCrLf & "Grupa org.ed: " & wGrOrgEd & " " & BazaGrOrg.ImeDaj(wGrOrgEd)
        End If

        If wSifNal <> "" Then
            wNaslovTabela = wNaslovTabela & vbCrLf & "Tip nal.: " & wSifNal & " " & BazaTipNal.DajIme(wSifNal)
        End If

        If wSifDok <> "" Then
            wNaslovTabela = wNaslovTabela & vbCrLf & "Tip dok.: " & wSifDok & " " & BazaTipDok.DajIme(wSifDok)
        End If

        With wKomanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = wStoredProcedure

            ' All five optional codes are trimmed before they are bound. For example, a wSifPrim
            ' of " 12 " is sent as "12", while the header shows it untrimmed.
            If OrgEd.Trim <> "" Then .Parameters.Add(New SqlParameter("@Sifra_OE", OrgEd.Trim))
            .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
            If wSifDok.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Dok", wSifDok.Trim))
            End If
            If wSifNal.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nal", wSifNal.Trim))
            End If
            If wGrOrgEd.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@Sif_GrOrg", wGrOrgEd.Trim))
            End If
            ' @Sifra_Prim is added last. With all filters filled in, the command carries eight
            ' parameters.
            If wSifPrim.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Prim", wSifPrim.Trim))
            End If
        End With
        Dim Izv As New IzvPreglDM5(wImeRptKojStoGoNema, wStoredProcedure, _
                 wNaslov, wUslov.Trim, wNaslovTabela.Trim)
        Izv.Text = wNaslov
        Izv.OutPutNa = "G"
        Izv.Orientacija = "L"
        Izv.PostTekRep(wKomanda, Konv.ObjVoStr(wExcelParam.SamoVoExcel))
        Izv.ExcelParamOpc = wExcelParam
        Izv.Startuvaj()
        If Konv.ObjVoStr(wExcelParam.SamoVoExcel) <> "D" Then Izv.Show()
    End Sub


    ''' <summary>
    ''' Same filters and parameter set as ExpPodatociPriemi, run against sp_ExpDevKalk with the
    ''' title "DEVIZNE KALKULACIJE".
    ''' </summary>
    Public Shared Sub ExpDevKalk(ByVal wExcelParam As WTrgP.OfficeExcel.ExcelGenerator.ExcelParamStru, ByVal OrgEd As String, ByVal DatOd As Date, ByVal DatDo As Date, ByVal wSifDok As String, ByVal wSifNal As String, ByVal wGrOrgEd As String)
        Dim wKomanda As New SqlCommand
        Dim wImeRptKojStoGoNema = IzvPreglOpst.ImeRptKojStoGoNema
        Dim wStoredProcedure As String = "sp_ExpDevKalk"
        Dim wNaslov As String = "DEVIZNE KALKULACIJE"
        Dim wUslov As String = ""
        Dim wNaslovTabela As String = ""


        wUslov = wUslov & " od " & DatOd.ToShortDateString & " do " & DatDo.ToShortDateString

        If OrgEd <> "" Then
            wNaslovTabela = wNaslovTabela & vbCrLf & "Org.ed: " & OrgEd & " " & BazaOrgEd.ImeDaj(OrgEd)
        End If

        If wGrOrgEd <> "" Then
            wNaslovTabela = wNaslovTabela & vbCrLf & "Grupa org.ed: " & wGrOrgEd & " " & BazaGrOrg.ImeDaj(wGrOrgEd)
        End If

        If wSifNal <> "" Then
            wNaslovTabela = wNaslovTabela & vbCrLf & "Tip nal.: " & wSifNal & " " & BazaTipNal.DajIme(wSifNal)
        End If

        If wSifDok <> "" Then
            wNaslovTabela = wNaslovTabela & vbCrLf & "Tip dok.: " & wSifDok & " " & BazaTipDok.DajIme(wSifDok)
        End If

        With wKomanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = wStoredProcedure

            ' Dates are always bound, while the four codes are each bound only when non-empty
            ' after trimming.
            If OrgEd.Trim <> "" Then .Parameters.Add(New SqlParameter("@Sifra_OE", OrgEd.Trim))
            .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
            If wSifDok.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Dok", wSifDok.Trim))
            End If

            If wSifNal.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nal", wSifNal.Trim))
            End If

            If wGrOrgEd.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@Sif_GrOrg", wGrOrgEd.Trim))
            End If
        End With
        Dim Izv As New IzvPreglDM5(wImeRptKojStoGoNema, wStoredProcedure, _
                 wNaslov, wUslov.Trim, wNaslovTabela.Trim)
        Izv.Text = wNaslov
        Izv.OutPutNa = "G"
        Izv.Orientacija = "L"
        Izv.PostTekRep(wKomanda, Konv.ObjVoStr(wExcelParam.SamoVoExcel))
        Izv.ExcelParamOpc = wExcelParam
        Izv.Startuvaj()
        If Konv.ObjVoStr(wExcelParam.SamoVoExcel) <> "D" Then Izv.Show()
    End Sub


    ''' <summary>
    ''' Same filters and parameter set as ExpPrenosnici, including the receiving org unit, run
    ''' against sp_ExpRazno with the title "RAZNO".
    ''' </summary>
    Public Shared Sub ExpRazno(ByVal wExcelParam As WTrgP.OfficeExcel.ExcelGenerator.ExcelParamStru, ByVal OrgEd As String, ByVal DatOd As Date, ByVal DatDo As Date, ByVal wSifDok As String, ByVal wSifNal As String, ByVal wGrOrgEd As String, ByVal wSifPrim As String)
        Dim wKomanda As New SqlCommand
        Dim wImeRptKojStoGoNema = IzvPreglOpst.ImeRptKojStoGoNema
        Dim wStoredProcedure As String = "sp_ExpRazno"
        Dim wNaslov As String = "RAZNO"
        Dim wUslov As String = ""
        Dim wNaslovTabela As String = ""


        wUslov = wUslov & " od " & DatOd.ToShortDateString & " do " & DatDo.ToShortDateString

        If OrgEd <> "" Then
            wNaslovTabela = wNaslovTabela & vbCrLf & "Org.ed: " & OrgEd & " " & BazaOrgEd.ImeDaj(OrgEd)
        End If

        If wSifPrim <> "" Then
            wNaslovTabela = wNaslovTabela & vbCrLf & "Prima org.ed: " & wSifPrim & " " & BazaOrgEd.ImeDaj(wSifPrim)
        End If

        If wGrOrgEd <> "" Then
            wNaslovTabela = wNaslovTabela & vbCrLf & "Grupa org.ed: " & wGrOrgEd & " " & BazaGrOrg.ImeDaj(wGrOrgEd)
        End If

        If wSifNal <> "" Then
            wNaslovTabela = wNaslovTabela & vbCrLf & "Tip nal.: " & wSifNal & " " & BazaTipNal.DajIme(wSifNal)
        End If

        If wSifDok <> "" Then
            wNaslovTabela = wNaslovTabela & vbCrLf & "Tip dok.: " & wSifDok & " " & BazaTipDok.DajIme(wSifDok)
        End If

        With wKomanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = wStoredProcedure

            If OrgEd.Trim <> "" Then .Parameters.Add(New SqlParameter("@Sifra_OE", OrgEd.Trim))
            .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
            If wSifDok.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Dok", wSifDok.Trim))
            End If
            If wSifNal.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nal", wSifNal.Trim))
            End If
            If wGrOrgEd.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@Sif_GrOrg", wGrOrgEd.Trim))
            End If
            ' As in ExpPrenosnici, @Sifra_Prim is sent only when wSifPrim trims to a non-empty
            ' value.
            If wSifPrim.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Prim", wSifPrim.Trim))
            End If
        End With
        Dim Izv As New IzvPreglDM5(wImeRptKojStoGoNema, wStoredProcedure, _
                 wNaslov, wUslov.Trim, wNaslovTabela.Trim)
        Izv.Text = wNaslov
        Izv.OutPutNa = "G"
        Izv.Orientacija = "L"
        Izv.PostTekRep(wKomanda, Konv.ObjVoStr(wExcelParam.SamoVoExcel))
        Izv.ExcelParamOpc = wExcelParam
        Izv.Startuvaj()
        If Konv.ObjVoStr(wExcelParam.SamoVoExcel) <> "D" Then Izv.Show()
    End Sub


#Region "Nedelen dnevni informator"
    ''' <summary>
    ''' Runs sp_sm_PrometNedelenOrig. The caller's EkranPrinter value becomes the form's output
    ''' target, and SiteDat set to True drops both the date parameters and the date text.
    ''' </summary>
    Public Shared Sub NedelenDnevenInfo(ByVal EkranPrinter As String, ByVal DatOd As Date, ByVal DatDo As Date, ByVal SiteDat As Boolean _
                                        , ByVal OrgEd As String, ByVal PoOrgEd As Boolean, ByVal SifGrOrg As String _
                                        , ByVal OrgKoloniDali As Boolean)
        Dim wKomanda As New SqlCommand
        Dim wStoredProcedure As String = "sp_sm_PrometNedelenOrig"
        ' The title comes from the resource string "rt-dnevniinfo_dm" and is uppercased.
        ' DnevenInfo uses the same default title.
        Dim wNaslov As String = modPrv.resOpisi.GetStrRob("rt-dnevniinfo_dm").ToUpper
        Dim wImeTakov As String = "crNemaTakov"
        Dim wUslov As String = ""
        Dim wNaslovTabela As String = ""

        ' When SiteDat is True, wUslov stays empty at this point. It is then filled only by any
        ' org unit or group lines added below.
        If Not SiteDat Then
            wUslov = wUslov & modPrv.resOpisi.GetStrRob("p-od") & DatOd.ToShortDateString & modPrv.resOpisi.GetStrRob("p-do") & DatDo.ToShortDateString
        End If



        ' Unlike the Exp* methods, the filter lines go into the condition text and not the table
        ' header, with no label in front. wNaslovTabela stays empty in this method.
        If OrgEd <> "" Then
            wUslov = wUslov & vbCrLf & OrgEd & " " & BazaOrgEd.ImeDaj(OrgEd)
        End If
        If SifGrOrg <> "" Then
            wUslov = wUslov & vbCrLf & SifGrOrg & " " & BazaGrOrg.ImeDaj(SifGrOrg)
        End If

        With wKomanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = wStoredProcedure

            If Not SiteDat Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
                .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
            End If
            ' @Sifra_Oe is always bound, as DBNull.Value when no unit is chosen, and it is not
            ' trimmed. @Sif_GrOrg, by contrast, is omitted when empty.
            If OrgEd <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Oe", OrgEd))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Oe", DBNull.Value))
            End If
            If SifGrOrg <> "" Then
                .Parameters.Add(New SqlParameter("@Sif_GrOrg", SifGrOrg))
            End If
            ' The Boolean is passed as the character "D" for True and "N" for False.
            If PoOrgEd Then
                .Parameters.Add(New SqlParameter("@PoOrgEd", "D"))
            Else
                .Parameters.Add(New SqlParameter("@PoOrgEd", "N"))
            End If

        End With
        ' The form gets the fixed report name "crNemaTakov" instead of the IzvPreglOpst name used
        ' by the Exp* methods.
        Dim Izv As New IzvPreglDM5(wImeTakov, wStoredProcedure, wNaslov, wUslov.Trim, wNaslovTabela.Trim)
        Izv.Text = wNaslov
        Izv.OutPutNa = EkranPrinter
        ' Only the command is passed to PostTekRep, with no Excel flag, and ExcelParamOpc is never
        ' set in this method.
        Izv.PostTekRep(wKomanda)

        Dim wOrg As String = ""
        ' When OrgKoloniDali is True, "ctab" is passed to Startuvaj. Otherwise an empty string is
        ' passed.
        If OrgKoloniDali Then wOrg = "ctab"

        Izv.Startuvaj(wOrg)
        ' The form is shown only for targets "E" and "G". Any other EkranPrinter value starts the
        ' report without opening the window.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Izv.Show()
    End Sub
#End Region

#Region "Dnevni informator"
    ''' <summary>
    ''' Same flow as NedelenDnevenInfo, except that PoMes chooses between the weekly procedure
    ''' sp_sm_PrometPoNedeli and the monthly procedure sp_sm_PrometPoMeseci.
    ''' </summary>
    Public Shared Sub DnevenInfo(ByVal EkranPrinter As String, ByVal DatOd As Date, ByVal DatDo As Date, ByVal SiteDat As Boolean _
                                        , ByVal OrgEd As String, ByVal PoMes As DaNe, ByVal PoOrgEd As Boolean, ByVal SifGrOrg As String _
                                        , ByVal OrgKoloniDali As Boolean)
        Dim wKomanda As New SqlCommand
        Dim wStoredProcedure As String = "sp_sm_PrometPoNedeli"
        Dim wNaslov As String = modPrv.resOpisi.GetStrRob("rt-dnevniinfo_dm").ToUpper
        Dim wImeTakov As String = "crNemaTakov"
        Dim wUslov As String = ""
        Dim wNaslovTabela As String = ""

        ' Only DaNe.Da switches the procedure and the title. Any other PoMes value keeps the
        ' weekly procedure and the daily-informator title.
        If PoMes = DaNe.Da Then
            wStoredProcedure = "sp_sm_PrometPoMeseci"
            wNaslov = modPrv.resOpisi.GetStrRob("rt-hit-lista").ToUpper 'Hit lista
        End If


        ' When a range is given, the condition reads as the "p-od" resource, the start date, the
        ' "p-do" resource, then the end date. No spaces are added here between the parts.
        If Not SiteDat Then
            wUslov = wUslov & modPrv.resOpisi.GetStrRob("p-od") & DatOd.ToShortDateString & modPrv.resOpisi.GetStrRob("p-do") & DatDo.ToShortDateString
        End If

        If OrgEd <> "" Then
            wUslov = wUslov & vbCrLf & OrgEd & " " & BazaOrgEd.ImeDaj(OrgEd)
        End If
        If SifGrOrg <> "" Then
            wUslov = wUslov & vbCrLf & SifGrOrg & " " & BazaGrOrg.ImeDaj(SifGrOrg)
        End If

        With wKomanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = wStoredProcedure

            If Not SiteDat Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
                .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
            End If
            ' As in the weekly method, @Sifra_Oe is always sent, either the untrimmed code or
            ' DBNull.Value. The group code and the date range are optional.
            If OrgEd <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Oe", OrgEd))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Oe", DBNull.Value))
            End If
            If SifGrOrg <> "" Then
                .Parameters.Add(New SqlParameter("@Sif_GrOrg", SifGrOrg))
            End If
            If PoOrgEd Then
                .Parameters.Add(New SqlParameter("@PoOrgEd", "D"))
            Else
                .Parameters.Add(New SqlParameter("@PoOrgEd", "N"))
            End If

        End With
        ' wNaslovTabela is never filled in this method, so the form receives an empty table
        ' header.
        Dim Izv As New IzvPreglDM5(wImeTakov, wStoredProcedure, wNaslov, wUslov.Trim, wNaslovTabela.Trim)
        Izv.Text = wNaslov
        Izv.OutPutNa = EkranPrinter
        Izv.PostTekRep(wKomanda)

        Dim wOrg As String = ""
        If OrgKoloniDali Then wOrg = "ctab"

        ' Startuvaj receives "ctab" or an empty string depending on OrgKoloniDali, as in
        ' NedelenDnevenInfo.
        Izv.Startuvaj(wOrg)
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Izv.Show()
    End Sub
#End Region

End Class
