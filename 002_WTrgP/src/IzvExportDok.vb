' Exports an order document through the stored procedure sp_Exp_Nar and includes Excel interop
' helpers. ExpNar passes the org-unit, document code and number to the procedure and shows the
' result in an IzvPreglAfter form. That form is set to go straight to Excel, save silently, and
' keep the report view hidden. StaviKolicNar runs the same procedure into a DataSet and only
' displays the row count. ProtrcajMultiSheetExcel opens a workbook under the en-US culture and
' then closes it. It releases the workbook and Excel through Osl_COM_Obj and restores the caller's
' culture.
Option Strict Off
Imports System.Globalization
Imports System.Threading
Imports System.Data.SqlClient
Public Class IzvExportDok
    Public Shared Sub ExpNar(ByVal Sifra_OE As String, ByVal wSifrA_Dok As String, ByVal wBroj_Dok As String)
        Dim ImePP As String
        Dim DatumOp As String
        Dim stdoc As String
        Dim smat As String
        Dim opis As String
        Dim izPrikaz As IzvPreglAfter
        Dim cm As SqlCommand
        Dim ofn As WTrgP.OfficeExcel.ExcelGenerator.ExcelParamStru
        ' These are the same settings IzvExpSema produces when its configuration flags are "D":
        ' output goes to Excel only and the report view stays hidden.
        ofn.SamoVoExcel = "D"
        ofn.SkrijRepDali = True
        ofn.ZacuvajVoTisina = True
        ' The export folder comes from the excel_exppath parameter, defaults to c:\ExpExcel, and
        ' always ends in a backslash, so "d:\out" gives "d:\out\OrderG".
        Dim wFexpexcel As String = TekParam.ZemiStr("excel_exppath").Trim
        If wFexpexcel = "" Then wFexpexcel = "c:\ExpExcel"
        If Not wFexpexcel.EndsWith("\") Then wFexpexcel = wFexpexcel & "\"
        cm = New SqlCommand
        stdoc = "crNemaTakov"
        smat = "sp_Exp_Nar"
        opis = "OrderG"
        ImePP = ""
        DatumOp = ""
        ofn.ImeSheet = opis
        ofn.AutoSaveAsFileName = wFexpexcel & opis
        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = smat
            ' The document code and number map to the procedure's @Sifra_Nar and @BroJ_Nar order
            ' parameters.
            .Parameters.Add(New SqlParameter("@Sifra_OE", Sifra_OE))
            .Parameters.Add(New SqlParameter("@Sifra_Nar", wSifrA_Dok))
            .Parameters.Add(New SqlParameter("@BroJ_Nar", wBroj_Dok))
        End With
        izPrikaz = New IzvPreglAfter(stdoc, smat, opis, ImePP, DatumOp)
        izPrikaz.Text = opis
        izPrikaz.OutPutNa = "G"
        izPrikaz.PostTekRep(cm)
        izPrikaz.ExcelParamOpc = ofn
        izPrikaz.Startuvaj()
        izPrikaz.Show()
    End Sub

    Public Shared Sub StaviKolicNar(ByVal Sifra_OE As String, ByVal wSifrA_Dok As String, ByVal wBroj_Dok As String)
        Dim cm As SqlCommand
        Dim sqlprocm As String
        Dim sopis As String
        Dim wFexpexcel As String = TekParam.ZemiStr("excel_exppath").Trim
        If wFexpexcel = "" Then wFexpexcel = "c:\ExpExcel"
        If Not wFexpexcel.EndsWith("\") Then wFexpexcel = wFexpexcel & "\"
        cm = New SqlCommand
        sqlprocm = "sp_Exp_Nar"
        sopis = "OrderGForm"
        Dim Ime As String = wFexpexcel & sopis
        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = sqlprocm
            .Parameters.Add(New SqlParameter("@Sifra_OE", Sifra_OE))
            .Parameters.Add(New SqlParameter("@Sifra_Nar", wSifrA_Dok))
            .Parameters.Add(New SqlParameter("@Broj_Nar", wBroj_Dok))
            Dim dta1 As New SqlClient.SqlDataAdapter
            Dim dts1 As New DataSet
            dta1.SelectCommand = cm
            ' The filled table is named after the procedure. If the procedure returns no result
            ' set, Tables(0) throws.
            dta1.Fill(dts1, sqlprocm)

            MsgBox(dts1.Tables(0).Rows.Count)
        End With

        Exit Sub
    End Sub

    Private Function ProtrcajMultiSheetExcel(ByVal wImeFile As String, ByVal cTabela As DataTable, ByRef wUspehDok As Boolean) As Boolean
        Dim theWorkbook As Excel.Workbook
        Dim B As Boolean = False
        Dim CurCul As String
        ' The culture name is saved so it can be restored afterwards, and B records whether a
        ' switch to en-US happened. That way the culture is restored only when it was changed.
        CurCul = System.Threading.Thread.CurrentThread.CurrentCulture.ToString()
        If System.Threading.Thread.CurrentThread.CurrentCulture.LCID <> New System.Globalization.CultureInfo("en-US").LCID Then
            Dim culi As New CultureInfo("en-US")
            Thread.CurrentThread.CurrentCulture = culi
            B = True
        End If

        ' The function returns True unless one of the Catch blocks below sets it to False.
        ProtrcajMultiSheetExcel = True

        Try
            Dim appEXL As New Excel.Application

            Try
                wImeFile = wImeFile.Trim
                theWorkbook = appEXL.Workbooks.Open(wImeFile)
                For Each wSheet As Excel.Worksheet In theWorkbook.Sheets
                Next

            Catch ex As Exception
                MsgBox(ex.Message)
                ProtrcajMultiSheetExcel = False
            Finally

                ' Each cleanup step has its own Try. If Open failed and theWorkbook was never
                ' assigned, the failing Close cannot stop Excel from being quit.
                Try
                    theWorkbook.Close(False)
                    Osl_COM_Obj(theWorkbook)
                Catch
                End Try

                Try
                    appEXL.Quit()
                    Osl_COM_Obj(appEXL)
                Catch
                End Try

                ' Collecting and waiting for finalizers lets the released COM wrappers be
                ' finalized so the Excel process can end.
                GC.Collect()
                GC.WaitForPendingFinalizers()

            End Try
        Catch ex As Exception
            MsgBox(ex.Message)
            ProtrcajMultiSheetExcel = False
        End Try

        If B = True Then
            Dim culi As New CultureInfo(CurCul)
            Thread.CurrentThread.CurrentCulture = culi
        End If

    End Function
    Private Sub Osl_COM_Obj(ByVal o As Object)
        Try
            ' ReleaseComObject returns the remaining reference count, so the loop repeats until
            ' the wrapper's count reaches zero. Any exception, such as one from a Nothing
            ' argument, is swallowed.
            Do
            Loop While System.Runtime.InteropServices.Marshal.ReleaseComObject(o) > 0
        Catch
        Finally
            o = Nothing
        End Try
    End Sub

End Class
