' Opens an Excel export window for a report that is described by one configuration row. It reads
' the stored procedure name, the title, the target folder, subfolder, file and sheet, and several
' "N"/"D" flags from wRowMaster into an ExcelParamStru. Then it sets up a stored-procedure command
' on the connection cn and hands the command and those options to an IzvPreglExpSema form. The
' form receives the command, then the Excel options, then is started and shown, in that order. The
' date range only feeds a caption string and is not sent as a SQL parameter.
Option Strict Off
Imports System.Data.SqlClient
Public Class IzvExpSema
    Private Shared DefFolder As String = "c:\ExpGen"
    Public Shared Sub ExpGen(ByVal wRowMaster As DataRow, ByVal datumOd As Date, ByVal datumDo As Date)
        Dim DatumOp As String
        Dim cm As New SqlClient.SqlCommand
        Dim iz As IzvPreglExpSema
        Dim smat As String
        Dim opis As String
        Dim sqlprocm As String
        Dim rpt_path As String
        Dim sServer As String
        rpt_path = "crNemaTakov"
        sqlprocm = ""
        opis = ""
        smat = ""
        DatumOp = ""
        ' Both dates use the dd.MM.yyyy format, so the caption reads "Date: " followed by the two
        ' dates joined by " to ".
        DatumOp = "Date: " & datumOd.ToString("dd.MM.yyyy") & " to " & datumDo.ToString("dd.MM.yyyy")
        Dim ExPar As WTrgP.OfficeExcel.ExcelGenerator.ExcelParamStru
        With wRowMaster
            sServer = Konv.ObjVoStr(.Item("OznImpF")).Trim
            opis = Konv.ObjVoStr(.Item("Title_Rpt_Opc")).Trim
            sqlprocm = Konv.ObjVoStr(.Item("StoredProc")).Trim
            Dim wImeFolder As String = Konv.ObjVoStr(.Item("Ime_Folder")).Trim
            Dim wImeSubFolder As String = Konv.ObjVoStr(.Item("Ime_SubFolder")).Trim
            Dim wImeFile As String = Konv.ObjVoStr(.Item("Ime_File")).Trim
            Dim wSheet As String = Konv.ObjVoStr(.Item("Ime_Sheet")).Trim
            ' Only an exact "N" after trimming hides the element, and any other value, including
            ' an empty one, leaves it shown.
            If Konv.ObjVoStr(wRowMaster.Item("NslKol_Dali")).Trim = "N" Then
                ExPar.SkrijNslKolDali = True
            Else
                ExPar.SkrijNslKolDali = False
            End If
            If Konv.ObjVoStr(wRowMaster.Item("NslRep_Dali")).Trim = "N" Then
                ExPar.SkrijNslRepDali = True
            Else
                ExPar.SkrijNslRepDali = False
            End If
            ' SamoVoExcel gets a "D" or "V" code instead of a Boolean, and anything other than "D"
            ' falls back to "V".
            If Konv.ObjVoStr(wRowMaster.Item("Skrij_UI_Rpt")).Trim = "D" Then
                ExPar.SamoVoExcel = "D"
            Else
                ExPar.SamoVoExcel = "V"
            End If
            If Konv.ObjVoStr(wRowMaster.Item("Skrij_UI_Excel")).Trim = "D" Then
                ExPar.SkrijRepDali = True
            Else
                ExPar.SkrijRepDali = False
            End If
            ExPar.ZacuvajVoTisina = True
            ' Example: with Ime_Folder empty, Ime_SubFolder "Sales", Ime_File empty and OznImpF
            ' "R1", AutoSaveAsFileName becomes "c:\ExpGen\Sales\R1". No extension is appended
            ' here.
            If wImeFolder = "" Then wImeFolder = DefFolder.Trim
            If Not wImeFolder.EndsWith("\") Then wImeFolder = wImeFolder & "\"
            If Not wImeSubFolder = "" Then
                If Not wImeSubFolder.EndsWith("\") Then wImeSubFolder = wImeSubFolder & "\"
                wImeFolder = wImeFolder & wImeSubFolder
            End If
            If wImeFile = "" Then wImeFile = sServer.Trim
            ExPar.AutoSaveAsFileName = wImeFolder & wImeFile
            ' An empty sheet name falls back to the trimmed OznImpF value, the same fallback used
            ' for the file name.
            If wSheet = "" Then wSheet = sServer
            ExPar.ImeSheet = wSheet
        End With
        With cm
            .Connection = cn
            ' Uses the TimeOutGolem timeout, whereas the order exports use TimeOutStd.
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = sqlprocm
        End With
        iz = New IzvPreglExpSema(sqlprocm, opis, smat, DatumOp)
        iz.Text = opis
        iz.OutPutNa = "G"
        iz.PostTekRep(cm)
        iz.ExcelParamOpc = ExPar
        iz.Startuvaj()
        iz.Show()
    End Sub
    End Class
