' Exports rows from two stored procedures into text files in a folder chosen on the form. The
' screen collects a date range, a checkbox and a target folder. IzvrsiObrabotka calls ExportVoTxt,
' which gets a DataTable from VratiPodatociOdProc using both dates and hands it to NapraviTXT to
' write through DatExportTXT. The GIZ_POED export runs first, and the GIZ_SUMAR export follows
' only when the checkbox is ticked. The folder is read from txtPatekaExcel at write time, so a
' typed path and a browsed path feed the export the same way.
#Region "Imports"
Imports System.Data.SqlClient
Imports System.IO
#End Region
Public Class ObrExpGIZOZP
    Inherits WTrgP.ObrOpst

#Region "Declarations"
    Private GreskaProv As New ErrorProvider
    Private lblDatumOd, lblDatumDo As New Label
    Private txtDatumOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private txtDatumDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chkGIZ_SUMAR As New OpstCheckBox
    Private dirBrowser As New OpenFileDialog
    Private lblPateka As New Label 
    Private WithEvents txtPatekaExcel As New OpstTextBox
    Private WithEvents cmdBrowFile As New System.Windows.Forms.Button
    Private PatekaZaFajlovi As String
    Private grpBox As New GroupBox
    ''' <summary>
    ''' Read once when the form is constructed, trimmed, from the TekParam setting store.
    ''' </summary>
    Private ExpExcelTivko As String = TekParam.ZemiStr("exp_excel_tivko").Trim
    Private sKojIzv As String = ""
#End Region 'Declarations

#Region "Base"
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-art", 550, fontTekNum, 9, 880)

        SetirajParamForma(TipoviMaski.Mala)

        NovContainer(pnlLev)
        NadoluTekMe(0.01)

        NovGroup(grpBox)
        DodPole("m-datod", 8, lblDatumOd, txtDatumOd)
        DodPole("m-datdo", 8, lblDatumDo, txtDatumDo)
        NadoluTekMe(0.5)
        DodPoleCheckBox("m-GIZ_SUMAR", chkGIZ_SUMAR)
        NadoluTekMe(0.1)
        DodPole("izbor-folder", 22, lblPateka, txtPatekaExcel)
        lblPateka.AutoSize = True
        PatekaZaFajlovi = "c:\ExpSema\"
        txtPatekaExcel.Font = New Font(fontTekNum, 9)
        txtPatekaExcel.Text = PatekaZaFajlovi

        With txtPatekaExcel
            ' Moves the path box 100 pixels left of where DodPole placed it and makes it 15 pixels
            ' taller.
            .Location = New Point(.Location.X - 100, .Location.Y)
            .Height = .Height + 15
        End With

        DodPoleDesnoBezLbl(3, cmdBrowFile, lblPateka, 30)
        With cmdBrowFile
            .Text = "..."
            .BackColor = Color.LightGray
            .TabStop = False
        End With
        ZavrsiGroup(400)
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        DefKontrola()
        TekstPoraki.Visible = False
        TekstPoraki.Height = 30
        chkGIZ_SUMAR.Checked = True
        txtDatumOd.Value = DatVre.PrvDatumGod(Today.Date)
        txtDatumDo.Value = DatVre.PosledenDenVoGodinata(Today.Date)
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 600
    End Function

    Private Sub DefKontrola()
        Me.ActiveControl = txtDatumOd
    End Sub
    Protected Overrides Sub NaknPoPotv()
        DefKontrola()
    End Sub

    Protected Overrides Sub IzvrsiObrabotka()
        Dim bGlSucc As Boolean = True
        Dim imeProcedura As String
        Dim bGlSucc1 As Boolean = True
        imeProcedura = "sp_ExportGIZOZP"

        ' PostoiFolder runs outside the Try below, so anything it throws is not turned into the
        ' Neuspesno message.
        If Not PostoiFolder(txtPatekaExcel.Text.Trim) Then
            bGlSucc1 = False
        End If

        ' Both exports share one Try. If the first throws, the summary export is skipped and only
        ' Neuspesno is shown; Uspesno appears only when every attempted export finished without an
        ' exception.
        Try
            ExportVoTxt(imeProcedura, "GIZ_POED")
            If chkGIZ_SUMAR.Checked = True Then
                ExportVoTxt("sp_ExportGIZ_SUMAR", "GIZ_SUMAR")
            End If

            Msg.Por("Uspesno")
        Catch ex As Exception
            Msg.Por("Neuspesno")
        End Try
    End Sub

    Public Sub ExportVoTxt(ByVal imeProc As String, ByVal imeInv As String)
        ' The procedure name picks the data source and, in NapraviTXT, the line layout; imeInv
        ' becomes the output file name.
        NapraviTXT(VratiPodatociOdProc(imeProc), imeProc, imeInv)
    End Sub
    Public Function VratiPodatociOdProc(ByVal ImeNaProc As String) As DataTable
        Dim da As New SqlDataAdapter
        Dim Cmd As New SqlCommand
        Dim imeInv As String
        Dim tabela As New DataTable

        imeInv = String.Empty

        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeNaProc
            .Parameters.Add(New SqlParameter("@Datum_Od", txtDatumOd.Value))
            .Parameters.Add(New SqlParameter("@Datum_Do", txtDatumDo.Value))
        End With

        da.SelectCommand = Cmd
        da.Fill(tabela)

        Return tabela
    End Function
    Public Sub NapraviTXT(ByVal tabela As DataTable, ByVal ImeNaProc As String, ByVal imeInv As String)
        Dim lin As String
        Dim objRow As Object
        Dim dtr As DataRow
        Dim dtr1 As String
        Dim strm As New DatExportTXT

        Dim strX As String = imeInv
        Dim sPateka As String = txtPatekaExcel.Text
        ' Adds a separator so the file name is not glued to the folder name: "c:\ExpSema" becomes
        ' "c:\ExpSema\". An empty path is passed on unchanged.
        If sPateka <> "" AndAlso Not sPateka.EndsWith("\") Then sPateka &= "\"
        strm.PocniFile(sPateka, strX)

        ' For the summary procedure, each column value goes on its own line, so a row ("A", 12)
        ' gives the two lines "A" and "12". Every other procedure joins a row's values with no
        ' separator into the single line "A12". Values are converted with Konv.ObjVoStr first.
        If ImeNaProc = "sp_ExportGIZ_SUMAR" Then
            For Each dtr In tabela.Rows
                For Each objRow In dtr.ItemArray
                    lin = Konv.ObjVoStr(objRow)
                    strm.ZapisiRedica(lin)
                Next
                lin = String.Empty
            Next
        Else
            For Each dtr In tabela.Rows
                For Each objRow In dtr.ItemArray
                    dtr1 = Konv.ObjVoStr(objRow)
                    lin += dtr1
                Next
                strm.ZapisiRedica(lin)
                lin = String.Empty
            Next
        End If
        ' Ends the file begun by PocniFile once the last row is written.
        strm.GotovoFile()
    End Sub

#End Region 'Base

#Region "Prebaruvanje"
    ''' <summary>
    ''' Uses an OpenFileDialog as a folder picker. The dummy file name and the disabled existence
    ''' checks let any folder be accepted, and only the part before the last backslash is kept.
    ''' Picking D:\Izvoz leaves the name D:\Izvoz\default, which gives "D:\Izvoz\" in the path box.
    ''' </summary>
    Private Sub cmdBrowFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBrowFile.Click
        With dirBrowser
            .RestoreDirectory = True
            .InitialDirectory = txtPatekaExcel.Text
            .FileName = "default"
            .Filter = "folders|*.folder"
            .CheckFileExists = False
            .CheckPathExists = False
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                txtPatekaExcel.Text = .FileName.Remove(.FileName.LastIndexOf("\"), .FileName.Length - .FileName.LastIndexOf("\"))
                txtPatekaExcel.Text += "\"
            End If
        End With
    End Sub
#End Region 'Prebaruvanje

#Region "Privatni Funkcii"
    ''' <summary>
    ''' True only for a Sunday-to-Saturday week: datumOd is a Sunday, datumDo is a Saturday, and
    ''' datumDo is exactly six days later. Date.Compare also compares the time of day, so differing
    ''' times give False.
    ''' </summary>
    Private Function ProveriValidnaNedela(ByVal datumOd As Date, ByVal datumDo As Date) As Boolean
        If datumOd.DayOfWeek <> DayOfWeek.Sunday OrElse datumDo.DayOfWeek <> DayOfWeek.Saturday Then Return False
        If Date.Compare(datumOd.AddDays(6), datumDo) <> 0 Then Return False
        Return True
    End Function
    ''' <summary>
    ''' DirectoryInfo throws on an empty path, so callers need a non-empty string.
    ''' </summary>
    Private Function PostoiFolder(ByVal Pateka As String) As Boolean
        Dim di As New IO.DirectoryInfo(Pateka)
        If di.Exists Then
            Return True
        End If
        Return False
    End Function
#End Region 'Privatni Funkcii

#Region "Laboratoriski Izveduvanja"
#End Region 'Laboratoriski Izveduvanja

#Region "Properties"
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property
#End Region 'Properties
End Class
