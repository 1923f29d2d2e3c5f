' Builds a monthly sales workbook by running the stored procedure sp_Prod_PoOE with the caller's
' filters and handing the first result table to ExcelGenerator. Each optional filter arrives as a
' string. An empty string is sent as DBNull, so the procedure receives no value for it. A
' non-empty string is converted to Int16, Integer or DateTime, or passed as text. A few flag
' parameters are always sent as constants. The result is reshaped by SrediTblZaKPI into a fresh
' DataSet, and CreateExcelDrug then writes the workbook from it, using DatDo and the two
' working-day counts.
Imports WTrgP.FuncBaza
Imports WTrgP.Varijable

Partial Public Class IzvKomerc

    ''' <summary>
    ''' All filters are strings where an empty value means no filter. RabDenMes and RabDenPer are
    ''' not sent to the database. They go straight to CreateExcelDrug at the end.
    ''' </summary>
    Public Shared Sub MesizvNes(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOrgEd As String, ByVal DatOd As String, ByVal DatDo As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal KupOd As String, ByVal KupDo As String, ByVal Konto As String, ByVal Grupa As String, ByVal Podgr As String, ByVal Lokac As String, ByVal TipKup As String, ByVal Brand As String, ByVal Pod1 As String, ByVal Pod2 As String, ByVal TipDokProd As String, ByVal KoiPat As String, ByVal KoiGradovi As String, ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, ByVal SifTip As String, ByVal Regioni As String, ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, ByVal RabDenMes As Integer, ByVal RabDenPer As Integer, ByVal brPlan As String)

        Dim KomanduSql As New SqlClient.SqlCommand
        Dim SqlDSezNesIzl As DataSet
        Dim SqlDSezNesIzlSred As DataSet
        Dim SqlDSaIzrazi As DataSet
        Dim SqlDAdapter As SqlClient.SqlDataAdapter
        Dim ImeReporta As String
        Dim Gr, Dv As String
        Dim ProcName As String
        Dim RepName As String
        Dim SrceTip As String
        Dim exG As OfficeExcel.ExcelGenerator

        ImeReporta = "crMesIzvNes"
        ProcName = "sp_Prod_PoOE"
        RepName = "MonthlyRep"
        SrceTip = "L"
        Gr = ""
        Dv = ""

        Gr = DatOd

        ' The command runs on the shared connection cn. SqlDataAdapter.Fill opens a closed
        ' connection for the duration of the call and leaves an already open one open.
        With KomanduSql
            .Connection = cn
            ' The timeout comes from the TekOpc options instead of the ADO.NET default of 30
            ' seconds. A query that runs longer raises a SqlException out of Fill.
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            ' The command is new, so this only guarantees the parameter list holds exactly what is
            ' added below.
            .Parameters.Clear()
            .CommandText = ProcName
            ' Sent as the constant "D" whatever the caller passes.
            .Parameters.Add(New SqlClient.SqlParameter("@SoFinSaldo", "D"))

            ' Unlike the other filters, the unit code is tested by its numeric value rather than
            ' for emptiness. Whenever Konv.TxtVoInt yields 0, for example for "0", the parameter
            ' becomes null; otherwise the text is converted to Int16.
            If Konv.TxtVoInt(SifOrgEd) = 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            End If
            If KoiOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOrgEd))
            End If
            ' Pod1 to Pod5 follow one pattern: empty becomes null, anything else goes through
            ' Konv.TxtVoInt16, so the procedure receives a 16-bit integer.
            If Pod1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod1", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod1", Konv.TxtVoInt16(Pod1)))
            End If
            If Pod2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod2", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod2", Konv.TxtVoInt16(Pod2)))
            End If
            If Pod3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod3", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod3", Konv.TxtVoInt16(Pod3)))
            End If
            If Pod4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod4", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod4", Konv.TxtVoInt16(Pod4)))
            End If
            If Pod5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod5", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod5", Konv.TxtVoInt16(Pod5)))
            End If
            ' Drugo1 to Drugo5 differ from the Pod filters: they are converted with Konv.ObjVoInt
            ' and sent as full Integer values.
            If Drugo1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
            End If

            If Drugo2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
            End If

            If Drugo3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
            End If

            If Drugo4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
            End If


            If Drugo5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
            End If

            If SifTip = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", Konv.TxtVoInt16(SifTip)))
            End If
            ' Convert.ToDateTime parses with the current culture, so the date text must match it.
            ' Text that cannot be parsed throws FormatException before any query runs.
            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If
            ' Article, customer, account, group, subgroup and location bounds are passed as text
            ' exactly as given, without trimming or conversion.
            If ArtOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
            End If

            If ArtDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtDo))
            End If
            If KupOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", KupOd))
            End If
            If KupDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", KupDo))
            End If
            If Konto = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Konto))
            End If
            If Grupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podgr = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgr))
            End If
            If Lokac = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lokac))
            End If

            If TipKup = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Tipkup", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Tipkup", TipKup))
            End If
            ' The brand is the only one of these code filters converted to Int16.
            If Brand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", Konv.TxtVoInt16(Brand)))
            End If
            ' Sent as the constant "N"; the caller cannot change it.
            .Parameters.Add(New SqlClient.SqlParameter("@RazbijSostav", "N"))
            If TipDokProd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", TipDokProd))
            End If
            ' Sent as the fixed value "P", alongside the optional KoiPat list that follows.
            .Parameters.Add(New SqlClient.SqlParameter("@PoOEPat", "P"))
            If KoiPat = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiPat", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiPat", KoiPat))
            End If
            ' Sent as the constant "I" on every call.
            .Parameters.Add(New SqlClient.SqlParameter("@KomercKako", "I"))
            If KoiGradovi = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If
            If Regioni = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", Regioni))
            End If

            ' The plan number is converted with Konv.ObjVoInt, so it reaches the procedure as an
            ' Integer when given.
            If brPlan = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Plan", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Plan", Konv.ObjVoInt(brPlan)))
            End If

        End With

        ' Fill names the first result table after CommandText, "sp_Prod_PoOE", but the code below
        ' reads it by index 0. If the procedure returns several result sets, only the first is
        ' used.
        SqlDSezNesIzl = New DataSet
        SqlDAdapter = New SqlClient.SqlDataAdapter
        SqlDAdapter.SelectCommand = KomanduSql
        SqlDAdapter.Fill(SqlDSezNesIzl, KomanduSql.CommandText)
        ' One generator instance both reshapes the table and writes the workbook.
        exG = New OfficeExcel.ExcelGenerator

        SqlDSaIzrazi = New DataSet
        SqlDSezNesIzlSred = New DataSet
        ' SrediTblZaKPI takes the raw first table and returns a table that is placed alone in a
        ' new DataSet, which is the form CreateExcelDrug expects. If the procedure returned no
        ' result set, Tables(0) throws IndexOutOfRangeException here.
        SqlDSezNesIzlSred.Tables.Add(exG.SrediTblZaKPI(SqlDSezNesIzl.Tables(0)))

        ' The end date is converted again here with Konv.ObjVoDate rather than Convert.ToDateTime.
        ' The two working-day counts and the literal "C7" are passed through unchanged.
        exG.CreateExcelDrug(SqlDSezNesIzlSred, Konv.ObjVoDate(DatDo), RabDenMes, RabDenPer, "C7")
    End Sub


End Class
