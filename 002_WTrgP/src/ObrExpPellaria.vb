' Builds a parameter screen for a data export and runs the export the user picks there. The screen
' takes an organisational unit, a date range, two document types and a rate. Most choices hand
' these values to IzvEdnost methods that write Excel output. TEVA with CSV runs the stored
' procedure sp_ExportPellaria instead and writes its results to a semicolon-separated file.
' ExportirajPodatoci must fill dsCsv before SaveAsCSVIndex reads it.
Imports System.Data.SqlClient
Imports WTrgP.TekProm
Imports WTrgP.EkranOpst
Imports WTrgP.FunkcieOpsti
Imports WTrgP.OfficeExcel.ExcelGenerator

Public Class ObrExpPellaria
    Inherits WTrgP.ObrOpst

    ''' <summary>
    ''' mCSV and dsCsv are shared between ExportirajPodatoci, which fills and configures them, and
    ''' SaveAsCSVIndex, which reads dsCsv to write the file.
    ''' </summary>
    Private mCSV As CSVData = New CSVData()
    Private dsCsv As DataSet = New DataSet()
    ''' <summary>
    ''' Base name of the CSV file, so with the path from DefExportPath the output is
    ''' C:\Export\ExpSkopjeMK.CSV.
    ''' </summary>
    Dim strImeFile As String = "ExpSkopjeMK"
    Dim mseparator As Char = ";"c
    ''' <summary>
    ''' Wraps a value only when that value contains mseparator.
    ''' </summary>
    Dim mTextQualifier As Char = """"c

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Function DaliMozePak() As Boolean
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()

        OpstiPodatociForma("prazen", 380, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovGroupRadio(grboxIzv, Me, "export-za")

        DodPoleRadio(PrefixNeKod + "TEVA", optTeva)
        DodPoleRadio(PrefixNeKod + "SALES", optPord)
        optXML.Checked = True
        ZavrsiGroup(250)
        NovBezGroup()
        DodPoleOpisMe("p-OE", 4, lblOrgEd, txtOrgEd, lblIme, 30)

        DodPoleMe("m-datumod", 8, lblDatum_Od, txtDatum_Od)
        DodPoleMe("m-datdo", 8, lblDatum_Do, txtDatum_Do)

        NadoluTekMe(1.0F)

        DodPoleMe("p-TD-fra", 20, lblTipDokProd, txtTipDokProd)
        DodPoleMe("p-TD-fin", 20, lblTipDokFin, txtTipDokFin)


        NadoluTekMe(1.0F)
        DodPoleMe("m-kurs", 6, lblKurs, txtKurs)


        ZavrsiNovBezGroup()

        NovGroupRadio(grboxOpt, Me, "export-vo")

        DodPoleRadio(PrefixNeKod + "CSV", optCSV)
        DodPoleRadio(PrefixNeKod + "XML/Excel", optXML)
        optXML.Checked = True
        ZavrsiGroup(250)
        DodPoleOpisMe("Podgrupa", 6, lblPodg, txtSifPodg, lblImePodg, 10)
        DodPoleOpisMe("grpart", 5, lblGr, txtSifGr, lblImeGr, 10)
        ' Making TEVA the default raises optTeva_CheckedChanged, which hides the group and
        ' subgroup fields that only the sales export uses.
        optTeva.Checked = True
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        ' Default organisational unit 101 and rate 1. The two document types come from the stored
        ' parameters tipdok_mat_exp and tipdok_fin_exp.
        txtOrgEd.Text = "101"
        txtKurs.Text = "1"
        txtTipDokProd.Text = TekParam.ZemiStr("tipdok_mat_exp")
        txtTipDokFin.Text = TekParam.ZemiStr("tipdok_fin_exp")

        TekstPoraki.Height -= 45
        grboxOpt.Top -= 95
        ' Together with the reduction above, the message area loses 70 pixels to make room for the
        ' options group moved up by 95.
        TekstPoraki.Height -= 25
        lblGr.Visible = False
        lblPodg.Visible = False
        txtSifGr.Visible = False
        txtSifPodg.Visible = False

        ' The group field sits 5 pixels below the options group, and the subgroup field one
        ' text-box height lower, so they stack in two rows.
        lblGr.Top = grboxOpt.Top + grboxOpt.Height + 5
        txtSifGr.Top = grboxOpt.Top + grboxOpt.Height + 5
        lblImeGr.Top = grboxOpt.Top + grboxOpt.Height + 5
        lblPodg.Top = grboxOpt.Top + grboxOpt.Height + txtSifGr.Height + 5
        txtSifPodg.Top = grboxOpt.Top + grboxOpt.Height + txtSifGr.Height + 5
        lblImePodg.Top = grboxOpt.Top + grboxOpt.Height + txtSifGr.Height + 5
    End Sub
    ''' <summary>
    ''' The form height is fixed at 650 regardless of content.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 650
    End Function


    ''' <summary>
    ''' A TEVA export with XML/Excel goes to ExpPellariaTEVA, and with CSV to ExportirajPodatoci. The
    ''' sales export always goes to Excel and ignores the CSV/XML choice, but is the only one that
    ''' passes the subgroup and group filters.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        If optTeva.Checked Then
            If optXML.Checked Then
                IzvEdnost.ExpPellariaTEVA(txtOrgEd.Text, txtDatum_Od.Value, txtDatum_Do.Value, txtTipDokProd.Text.Trim(), txtTipDokFin.Text.Trim(), Konv.ObjVoDec(txtKurs.Text))
            Else
                ExportirajPodatoci()
            End If
        Else
            ' The sales output goes to a sheet named "sales data".
            Dim objParam As OfficeExcel.ExcelGenerator.ExcelParamStru
            objParam.SkrijNslRepDali = True
            objParam.ImeSheet = "sales data"
            IzvEdnost.ExpPellariaProd(objParam, txtOrgEd.Text, txtDatum_Od.Value, txtDatum_Do.Value, txtTipDokProd.Text.Trim(), txtTipDokFin.Text.Trim(), Konv.ObjVoDec(txtKurs.Text), txtSifPodg.Text, txtSifGr.Text)
        End If
        Me.ActiveControl = Me.cmdKraj
    End Sub

    ''' <summary>
    ''' Gives the folder that ExportirajPodatoci creates and writes into. The value is fixed as
    ''' C:\Export.
    ''' </summary>
    Private Function DefExportPath() As String
        Dim loCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand
        Dim rezult As String = ""

        Try

            rezult += "C:\Export"

        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException.ToString() + " " + ex.Message)
        End Try

        Return rezult
    End Function
    Public Sub ExportirajPodatoci()
        Dim loCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand
        Dim loDA As SqlClient.SqlDataAdapter = New SqlDataAdapter
        Dim dt As DataTable = New DataTable()
        Dim dtSub As DataTable = New DataTable()

        Dim strPath As String = DefExportPath()


        ' The folder is created before the rate check, so it exists even when the export is then
        ' refused.
        If Not System.IO.Directory.Exists(strPath) Then
            System.IO.Directory.CreateDirectory(strPath)
        End If

        ' A rate converting to zero or less stops the export before the database is called.
        If Konv.TxtVoDec(txtKurs.Text) <= 0 Then
            MsgBox("Vnesete kurs!")
            Exit Sub
        End If
        Try
            With loCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ExportPellaria"

                ' A blank organisational unit or document type leaves that parameter out of the
                ' call entirely instead of sending an empty string.
                If txtOrgEd.Text.Trim <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", txtOrgEd.Text))
                End If
                .Parameters.Add(New SqlParameter("@Datum_Od", txtDatum_Od.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatum_Do.Value))
                ' The rate goes to the procedure as the raw text, not the converted number checked
                ' above.
                .Parameters.Add(New SqlParameter("@Kurs", txtKurs.Text))
                If txtTipDokProd.Text.Trim <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@TipDok_Mat", txtTipDokProd.Text))
                End If
                If txtTipDokFin.Text.Trim <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@TipDok_Fin", txtTipDokFin.Text))
                End If
            End With

            ' Clearing dsCsv drops the tables of any earlier run, so each file holds only this
            ' run's results.
            dsCsv.Reset()
            loDA.SelectCommand = loCmd
            ' Fill adds one table to dsCsv for each result set the procedure returns.
            loDA.Fill(dsCsv)

        Catch ex As Exception
            ' A failed fill is only reported, and the method carries on.
            MsgBox(ex.Message)
        End Try
        loDA.SelectCommand = loCmd
        ' The procedure runs a second time here, outside any Try, so an error on this call is not
        ' handled in this method.
        loDA.Fill(dt)

        Try
            dsCsv.Tables.Add(dt)
            mCSV.CSVDataSet = dsCsv
            mCSV.Separator = mseparator

            SaveAsCSVIndex(strPath + "\" + strImeFile + ".CSV")
            mCSV.CSVDataSet.Reset()

        Catch ex As Exception
            ' Errors while writing are shown, and the status text below is then not set.
            Application.DoEvents()
            MsgBox(ex.Message)
            Exit Sub

        End Try
        TekstPoraki.Text = "GOTOVO."

    End Sub
#Region "Imex.pas object zacuvaj vo pesok do break point"

    ''' <summary>
    ''' Writes each row of dsCsv as one line, fields joined by mseparator, with a DBNull giving an
    ''' empty field. Values "A", null and "x;y" become A;;"x;y"; while a"b, having no separator, is
    ''' written unchanged with its quote undoubled.
    ''' </summary>
    Sub SaveAsCSVIndex(ByVal sCSVFile As String)
        If dsCsv Is Nothing Then
            Exit Sub
        End If

        Dim n As Integer, k As Integer
        Dim r As DataRow
        Dim csvRow As String
        Dim sw As IO.StreamWriter
        ' This constructor creates the file or overwrites an existing one.
        sw = New IO.StreamWriter(sCSVFile)
        ' The bound stops at Count - 2, so the last table in dsCsv is never written. That is the
        ' dt added just before saving, so only the tables filled from sp_ExportPellaria reach the
        ' file.
        For n = 0 To dsCsv.Tables.Count - 2
            For Each r In dsCsv.Tables(n).Rows
                csvRow = ""

                For k = 0 To dsCsv.Tables(n).Columns.Count - 1
                    If (csvRow.Length > 0) Then
                        csvRow += mseparator
                    End If


                    If IsDBNull(r.Item(k)) <> True Then

                        'Determaning TextQualifyre
                        '----------------------------------------------------------
                        If InStr(r.Item(k).ToString(), mseparator) > 0 Then
                            csvRow = csvRow + mTextQualifier + r.Item(k).ToString().Replace("""", """""") + mTextQualifier
                        Else
                            csvRow = csvRow + r.Item(k).ToString()
                        End If
                    End If
                Next
                ' Every line ends with a separator. A value containing ";" is wrapped in double
                ' quotes on both sides.
                csvRow = csvRow + mseparator
                sw.WriteLine(csvRow)
            Next
        Next
        sw.Flush()
        sw.Close()
        sw = Nothing

    End Sub
#End Region
    ''' <summary>
    ''' The group and subgroup fields and their name labels are shown only while the sales export is
    ''' selected, the only choice that passes them on.
    ''' </summary>
    Private Sub optTeva_CheckedChanged(ByVal sender As System.Object, ByVal e As EventArgs) Handles optTeva.CheckedChanged
        Dim vis As Boolean = Not optTeva.Checked
        lblGr.Visible = vis
        lblPodg.Visible = vis
        txtSifGr.Visible = vis
        txtSifPodg.Visible = vis
        lblImeGr.Visible = vis
        lblImePodg.Visible = vis
    End Sub
End Class
