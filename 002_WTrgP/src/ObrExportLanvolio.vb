' Builds a parameter screen for exporting company data to pipe-delimited text files, then runs the
' exports the user selected. On load, the date fields and all thirteen export checkboxes get
' default values. When processing runs, IzvrsiObrabotka walks the checkboxes in a fixed order and,
' for each checked one, calls ExportVoTxt with a stored procedure name and a TipProc value.
' VratiPodatociOdProc runs that procedure on the connection cn with @Kod plus the parameters
' TipProc selects, and NapraviTXT writes the returned rows to one file in the chosen folder and
' closes the reader.
Imports System.Data.SqlClient
Imports System.Web
Imports System.Security.Principal
Public Class ObrExportLanvolio

    ''' <summary>
    ''' One error provider is shared by both code fields, and NacrtajEkran ties it to this form.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider
    Dim lblDatum As New Label
    Dim lblDatumOd As New Label
    Dim lblDatumDo As New Label
    ''' <summary>
    ''' From and to dates feed the DatumOdDo exports; the single date feeds only the DatumGrOrg
    ''' export together with the group code.
    ''' </summary>
    Dim txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim txtDatumOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim txtDatumDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblGrOrged As New Label
    Dim lblImeGrOrged As New Label
    Dim txtGrOrged As New TugaSifra("GrOrg", 6, lblImeGrOrged, True, GreskaProv)
    Dim chkPOS As New OpstCheckBox()
    Dim chkBOM As New OpstCheckBox()
    Dim chkCUSTOMER As New OpstCheckBox()
    Dim chkFIRST_IN As New OpstCheckBox()
    Dim chkPRINCIPAL As New OpstCheckBox()
    Dim chkINV_SNAPSHOT As New OpstCheckBox()
    Dim chkINVOICE_PAYMENT As New OpstCheckBox()
    Dim chkGENERAL_LEDGER As New OpstCheckBox()
    Dim chkINVOICE_LINE As New OpstCheckBox()
    Dim chkINVOICE_HEADER As New OpstCheckBox()
    Dim chkCOST_CENTER As New OpstCheckBox()
    Dim chkCMEMO_HEADER As New OpstCheckBox()
    Dim chkCMEMO_LINE As New OpstCheckBox()
    Dim dirBrowser As New OpenFileDialog
    Dim lblPateka As New Label
    Private WithEvents txtPatekaExcel As New WTrgP.OpstTextBox
    Private WithEvents cmdBrowFile As New System.Windows.Forms.Button
    ''' <summary>
    ''' Holds only the default folder shown in the path box; the exports read the box itself, so a
    ''' typed or browsed folder wins.
    ''' </summary>
    Dim PatekaZaFajlovi As String
    Dim grpBox As New GroupBox
    Dim lblOrged As New Label
    Dim lblImeOrged As New Label
    Dim txtOrged As New TugaSifra("OrgEd", 3, lblImeOrged, GreskaProv)
    Dim ExpExcelTivko As String = TekParam.ZemiStr("exp_excel_tivko").Trim()
    Dim kod As String = TekParam.ZemiStr("company_code").Trim()

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-art", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        '
        NovContainer(pnlLev)
        NadoluTekMe(0.01)
        '
        NovGroup(grpBox)
        DodPole("m-datod", 8, lblDatumOd, txtDatumOd)
        DodPole("m-datdo", 8, lblDatumDo, txtDatumDo)
        DodPole("datum", 8, lblDatum, txtDatum)
        DodPoleOpis("p-gr_orged", 6, lblGrOrged, txtGrOrged, lblImeGrOrged, 10)
        NadoluTekMe(0.1)
        '
        DodPoleCheckBox("p-pos", chkPOS)
        DodPoleCheckBox("p-bom", chkBOM)
        DodPoleCheckBox("p-cust", chkCUSTOMER)
        DodPoleCheckBox("p-prv-vlez", chkFIRST_IN)
        DodPoleCheckBox("p-princ", chkPRINCIPAL)
        DodPoleCheckBox("p-inv-snap", chkINV_SNAPSHOT)
        DodPoleCheckBox("p-plakanje", chkINVOICE_PAYMENT)
        DodPoleCheckBox("p-naslov-fra", chkINVOICE_HEADER)
        DodPoleCheckBox("p-plk", chkGENERAL_LEDGER)
        DodPoleCheckBox("p-grp-invoice", chkINVOICE_LINE)
        DodPoleCheckBox("p-cost-center", chkCOST_CENTER)
        DodPoleCheckBox("p-memo-header", chkCMEMO_HEADER)
        DodPoleCheckBox("p-cmemo-line", chkCMEMO_LINE)

        NadoluTekMe(0.1)
        '
        DodPole("izbor-folder", 22, lblPateka, txtPatekaExcel)
        lblPateka.AutoSize = True
        ' The default folder ends in a backslash, as the browse handler also guarantees, so file
        ' names can be appended directly.
        PatekaZaFajlovi = "c:\ExpSema\"
        txtPatekaExcel.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)
        txtPatekaExcel.Text = PatekaZaFajlovi
        ' Moves the path box 100 pixels left and makes it 15 pixels taller, so the long path and
        ' the browse button fit in the group.
        txtPatekaExcel.Location = New Point(txtPatekaExcel.Location.X - 100, txtPatekaExcel.Location.Y)
        txtPatekaExcel.Height += 15
        DodPoleDesnoBezLbl(3, cmdBrowFile, lblPateka, 30)
        With cmdBrowFile
            .Text = "..."
            .BackColor = System.Drawing.Color.LightGray
            .TabStop = False
        End With

        ZavrsiGroup(400)
        '
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        DefKontrola()
        '
        txtDatumOd.Value = ZemiPrvDen(Date.Today)
        txtDatumDo.Value = Date.Today
        txtDatum.Value = Date.Today
        TekstPoraki.Visible = False
        TekstPoraki.Height = 30
        ' Every export starts checked, so pressing run without changes produces all thirteen
        ' files.
        chkPOS.Checked = True
        chkBOM.Checked = True
        chkCUSTOMER.Checked = True
        chkFIRST_IN.Checked = True
        chkPRINCIPAL.Checked = True
        chkINV_SNAPSHOT.Checked = True
        chkINVOICE_PAYMENT.Checked = True
        chkINVOICE_HEADER.Checked = True
        chkGENERAL_LEDGER.Checked = True
        chkINVOICE_LINE.Checked = True
        chkCOST_CENTER.Checked = True
        chkCMEMO_HEADER.Checked = True
        chkCMEMO_LINE.Checked = True

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' Fixed form height in pixels.
        Return 600
    End Function

    Private Sub DefKontrola()
        Me.ActiveControl = txtDatumOd
    End Sub

    Protected Overrides Sub NaknPoPotv()
        DefKontrola()
    End Sub
    Protected Overrides Sub IzvrsiObrabotka()
        ' Always True, so each test below is simply whether that box is checked.
        Dim bPotrebenExpExcelBezHeder As Boolean = True
        '
        Dim ImeNaproc As String = "sp_ExportLanvolio_"
        Dim bRezult As Boolean = True
        ' The folder check only sets bRezult, and bRezult is not read afterwards, so the exports
        ' below run whether or not the folder exists.
        If (PostoiFolder(txtPatekaExcel.Text.Trim()) = False) Then bRezult = False
        ' Exports run in this order, which differs from the screen order (INVOICE_HEADER runs
        ' after INVOICE_LINE). Nothing here catches exceptions, so a failure in one export stops
        ' all those after it.
        If (chkPOS.Checked = bPotrebenExpExcelBezHeder) Then
            ExportVoTxt(ImeNaproc & "POS", TipProc.BezParam, "POS")
        End If
        If (chkBOM.Checked = bPotrebenExpExcelBezHeder) Then
            ExportVoTxt(ImeNaproc & "BOM", TipProc.BezParam, "BOM")
        End If
        If (chkCUSTOMER.Checked = bPotrebenExpExcelBezHeder) Then
            ExportVoTxt(ImeNaproc & "CUSTOMER", TipProc.BezParam, "CUSTOMER")
        End If
        If (chkFIRST_IN.Checked = bPotrebenExpExcelBezHeder) Then
            ExportVoTxt(ImeNaproc & "FIRST_IN", TipProc.BezParam, "FIRST_IN")
        End If
        If (chkPRINCIPAL.Checked = bPotrebenExpExcelBezHeder) Then
            ExportVoTxt(ImeNaproc & "PRINCIPAL", TipProc.BezParam, "PRINCIPAL")
        End If
        If (chkINV_SNAPSHOT.Checked = bPotrebenExpExcelBezHeder) Then
            ' INV_SNAPSHOT is the only export that takes the single date and the group code.
            ExportVoTxt(ImeNaproc & "INV_SNAPSHOT", TipProc.DatumGrOrg, "INV_SNAPSHOT")
        End If
        If (chkINVOICE_PAYMENT.Checked = bPotrebenExpExcelBezHeder) Then
            ExportVoTxt(ImeNaproc & "INVOICE_PAYMENT", TipProc.DatumOdDo, "INVOICE_PAYMENT")
        End If
        If (chkGENERAL_LEDGER.Checked = bPotrebenExpExcelBezHeder) Then
            ExportVoTxt(ImeNaproc & "GENERAL_LEDGER", TipProc.DatumOdDo, "GENERAL_LEDGER")
        End If
        If (chkINVOICE_LINE.Checked = bPotrebenExpExcelBezHeder) Then
            ExportVoTxt(ImeNaproc & "INVOICE_LINE", TipProc.DatumOdDo, "INVOICE_LINE")
        End If
        If (chkINVOICE_HEADER.Checked = bPotrebenExpExcelBezHeder) Then
            ExportVoTxt(ImeNaproc & "INVOICE_HEADER", TipProc.DatumOdDo, "INVOICE_HEADER")
        End If
        If (chkCOST_CENTER.Checked = bPotrebenExpExcelBezHeder) Then
            ExportVoTxt(ImeNaproc & "COST_CENTER", TipProc.BezParam, "COST_CENTER")
        End If
        If (chkCMEMO_HEADER.Checked = bPotrebenExpExcelBezHeder) Then
            ExportVoTxt(ImeNaproc & "CMEMO_HEADER", TipProc.DatumOdDo, "CMEMO_HEADER")
        End If
        If (chkCMEMO_LINE.Checked = bPotrebenExpExcelBezHeder) Then
            ExportVoTxt(ImeNaproc & "CMEMO_LINE", TipProc.DatumOdDo, "CMEMO_LINE")
        End If
    End Sub


    Public Sub ExportVoTxt(ByVal imeProc As String, ByVal tip As TipProc, ByVal imeInv As String)
        ' The reader is created first and handed to NapraviTXT, which owns it from then on and
        ' closes it.
        NapraviTXT(VratiPodatociOdProc(imeProc, tip), imeProc, imeInv)
    End Sub
    Dim sKojIzv As String = ""
    Public Enum TipProc
        BezParam = 0
        DatumOdDo = 1
        DatumGrOrg = 2
    End Enum

    Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property
    Public Function VratiPodatociOdProc(ByVal ImeNaProc As String, ByVal tip As TipProc) As SqlDataReader
        Dim sqlcmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim citac As SqlDataReader
        '
        Dim kod As String = ""
        kod = Me.kod
        ' The transaction is committed before ExecuteReader runs, so the procedure itself runs
        ' after the commit.
        Dim trans As SqlTransaction = cn.BeginTransaction
        With sqlcmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeNaProc
            .Transaction = trans
            '              
            .Parameters.Add(New SqlParameter("@Kod", kod))
            If (tip = TipProc.DatumOdDo) Then
                .Parameters.Add(New SqlParameter("@DatumOd", txtDatumOd.Value))
                .Parameters.Add(New SqlParameter("@DatumDo", txtDatumDo.Value))
            End If

            If (tip = TipProc.DatumGrOrg) Then
                .Parameters.Add(New SqlParameter("@Datum", txtDatum.Value))
                ' The group code is sent as the raw text of the field.
                .Parameters.Add(New SqlParameter("@GrOrg", txtGrOrged.Text))
            End If
            '
        End With
        trans.Commit()
        ' The reader is returned still open. Unless multiple active result sets are enabled, cn
        ' cannot run the next export until NapraviTXT closes this reader.
        citac = sqlcmd.ExecuteReader()
        '
        Return citac
        '
    End Function
    '
    Public Sub NapraviTXT(ByRef citac As SqlDataReader, ByVal ImeNaProc As String, ByVal imeInv As String)
        Dim fajl As New DatExportTXT
        Dim vo_redica As String
        Dim imeFajl As String
        Dim txt As String
        '
        imeFajl = imeInv & "_" & Now.ToString("yyyyMMdd") & "_" & kod
        Try
        Dim sPateka As String = txtPatekaExcel.Text
        ' Adds a missing trailing backslash to a non-empty path; an empty path is passed to
        ' PocniFile unchanged.
        If sPateka <> "" AndAlso Not sPateka.EndsWith("\") Then sPateka &= "\"
        fajl.PocniFile(sPateka, imeFajl)
        While (citac.Read())
            ' Sized FieldCount - 1 as the upper bound, so it holds exactly one slot per column and
            ' is reallocated for every row.
            Dim vrednost(citac.FieldCount - 1) As Object
            citac.GetValues(vrednost)
            For Each vrednost1 As Object In vrednost
                Dim val As Object = vrednost1
                txt = Konv.ObjVoStr(val)
                Try
                    ' Decimals get four decimal places, so 12.5 becomes 12.5000, and the next line
                    ' makes it 12,5000. The replace runs on every value, not only decimals, so any
                    ' text containing a dot also gets commas.
                    If (val.GetType.ToString() = "System.Decimal") Then txt = String.Format("{0:##0.0000}", val)
                    txt = Replace(txt, ".", ",")
                Catch
                End Try
                vo_redica = vo_redica & txt & "|"
            Next
            ' Only the pipe after the last value is removed, so empty values at the end of a row
            ' keep their separators and every row has the same number of fields.
            vo_redica = vo_redica.Remove(vo_redica.Length - 1)
            fajl.ZapisiRedica(vo_redica)
            ' Resets the row buffer so the next row does not start with this row's text.
            vo_redica = String.Empty
        End While
        Finally
        ' Runs even when PocniFile or a read fails, so the file is finished and the reader closed
        ' before the exception moves on to the caller.
        fajl.GotovoFile()
        citac.Close()
        End Try

    End Sub
    '
    Public Function ZemiPrvDen(ByRef Dt As Date) As Date
        ' DayOfWeek counts from Sunday = 0. For a Wednesday (3), the code subtracts 3 + 7 = 10
        ' days and lands on the Sunday of the previous week.
        Return Dt.AddDays(-(Dt.DayOfWeek) - 7)
    End Function

    Public Function ZemiPosledenDen(ByRef Dt As Date) As Date
        ' For a Wednesday, the code subtracts 3 + 1 = 4 days and lands on the Saturday just before
        ' this week's Sunday. Paired with ZemiPrvDen, this gives a Sunday-to-Saturday span.
        Return Dt.AddDays(-(Dt.DayOfWeek) - 1)
    End Function
    Private Sub cmdBrowFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowFile.Click

        With dirBrowser                                  'With Statement
            .RestoreDirectory = True
            .InitialDirectory = txtPatekaExcel.Text
            ' OpenFileDialog is used as a folder picker: a dummy file name and a filter that
            ' matches nothing, with both existence checks off, let the user confirm a folder
            ' without picking a real file.
            .FileName = "default"
            .Filter = "folders|*.folder"
            .CheckFileExists = False
            .CheckPathExists = False
            If dirBrowser.ShowDialog() = System.Windows.Forms.DialogResult.OK Then 'Shows Dialog and performs following code if OK button is pressed.
                ' Cuts from the last backslash onward, so C:\Exp\default becomes C:\Exp, and the
                ' next line appends the backslash back.
                txtPatekaExcel.Text = .FileName.Remove(.FileName.LastIndexOf("\"), .FileName.Length - .FileName.LastIndexOf("\"))
                txtPatekaExcel.Text += "\"
            End If
        End With

    End Sub
    '
    Private Function ProveriValidnaNedela(ByVal datumOd As DateTime, ByVal datumDo As DateTime) As Boolean
        ' A valid week must start on Sunday, end on Saturday and span exactly six days.
        If (datumOd.DayOfWeek <> DayOfWeek.Sunday OrElse datumDo.DayOfWeek <> DayOfWeek.Saturday) Then Return False
        If (datumOd.AddDays(6) <> datumDo) Then Return False
        Return True
    End Function
    '
    Private Function PostoiFolder(ByVal Pateka As String) As Boolean
        Dim dir As New System.IO.DirectoryInfo(Pateka)
        ' True only when the directory exists at the moment of the check.
        If dir.Exists Then Return True
        Return False
    End Function
End Class
