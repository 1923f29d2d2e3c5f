' Lets the user enter a code in txtOrged, a date range and an output folder, then has IzvAfter
' write Excel reports into that folder. KojIzv switches between two modes: with "SPEC_PROM" only a
' start date is shown, it defaults to today and only SpecPromPoArt runs; otherwise start and end
' dates default to the previous Sunday-to-Saturday week and four reports run in turn. KojIzv has
' to be set before NacrtajEkran runs, since the end-date field is added to the form only at that
' point. The base class calls the overridden NacrtajEkran, DrugoLoad and IzvrsiPrikaz. ExportVoTxt
' is a second path: it runs four stored procedures with the same three inputs and writes each
' result as a tab-separated text file.
Imports System.IO
Imports System.Data.SqlClient

Public Class PodgExcelAfter
    Inherits PodgOpst

    Dim GreskaProv As New ErrorProvider
    Dim lblDatumOd As New Label
    Dim lblDatumDo As New Label
    Shadows txtDatumOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Shadows txtDatumDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim dirBrowser As New System.Windows.Forms.OpenFileDialog
    Dim lblPateka As New Label
    Private WithEvents txtPatekaExcel As New OpstTextBox
    Dim WithEvents cmdBrowFile As New Button
    Private PatekaZaFajlovi As String

    Dim grpBox As New Windows.Forms.GroupBox
    Dim lblOrged As New Label
    Dim lblImeOrged As New Label
    Dim txtOrged As New TugaSifra("OrgEd", 3, lblImeOrged, GreskaProv)

    ''' <summary>
    ''' Read once when the form is created; every report call receives this value unchanged.
    ''' </summary>
    Dim ExpExcelTivko As String = TekParam.ZemiStr("exp_excel_tivko").Trim
    ''' <summary>
    ''' Mode switch read by NacrtajEkran, DrugoLoad and IzvrsiPrikaz. Only the exact value
    ''' "SPEC_PROM" changes behaviour; any other value, including the empty default, selects the
    ''' four-report mode.
    ''' </summary>
    Dim sKojIzv As String = ""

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

        NovContainer(pnlLev)

        NadoluTekMe(0.01)

        NovGroup(grpBox)
        DodPoleOpis("p-OE", 3, lblOrged, txtOrged, lblImeOrged, 10)

        DodPole("m-datod", 8, lblDatumOd, txtDatumOd)
        ' In SPEC_PROM mode the end-date field is never placed on the form, yet DrugoLoad still
        ' sets its value and ExportVoTxt still reads it.
        If sKojIzv <> "SPEC_PROM" Then
            DodPole("m-datdo", 8, lblDatumDo, txtDatumDo)
        End If
        DodPole("izbor-folder", 22, lblPateka, txtPatekaExcel)
        lblPateka.AutoSize = True

        ' Default folder shown in the path box; IzvrsiPrikaz will not run the reports unless this
        ' folder exists.
        PatekaZaFajlovi = "c:\ExpSema\"

        txtPatekaExcel.Font = New Font(fontTekNum, 9)
        txtPatekaExcel.Text = PatekaZaFajlovi
        ' Shifts the box 100 pixels left and then makes it 15 pixels taller; the browse button is
        ' positioned afterwards relative to lblPateka.
        txtPatekaExcel.Location = New Point(txtPatekaExcel.Location.X - 100, txtPatekaExcel.Location.Y)

        txtPatekaExcel.Height += 15

        DodPoleDesnoBezLbl(3, cmdBrowFile, lblPateka, 30)

        With cmdBrowFile
            .Text = "..."
            .BackColor = Color.LightGray
            .TabStop = False
        End With

        ZavrsiGroup(400) 'velicina za txtPatekaExcel
        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        grpKadePrikazi.Visible = False
        DefKontrola()
        If sKojIzv = "SPEC_PROM" Then
            txtDatumOd.Value = System.DateTime.Today
            txtDatumDo.Value = System.DateTime.Today
        Else
            ' On a Wednesday (DayOfWeek 3) these give today minus 10 days, the previous Sunday,
            ' and today minus 4 days, the Saturday after it, which is exactly the range
            ' ProveriValidnaNedela accepts.
            txtDatumOd.Value = ZemiPrvDen(System.DateTime.Today)
            txtDatumDo.Value = ZemiPosledenDen(System.DateTime.Today)
        End If
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 400
    End Function


    Private Sub DefKontrola()
        Me.ActiveControl = txtDatumOd
    End Sub

    Protected Overrides Sub NaknPoPotv()
        DefKontrola()
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()

        Dim Pocetok As Boolean = True

        If sKojIzv <> "SPEC_PROM" Then
            ' A range that is not one Sunday-to-Saturday week is not rejected outright: the
            ' Boolean returned by Msg.Norrelor becomes Pocetok and decides whether to continue.
            If Not ProveriValidnaNedela(txtDatumOd.Value, txtDatumDo.Value) Then
                Pocetok = Msg.Norrelor("nevalidna-nedela", DaNe.Ne)
            End If
        End If

        ' Checked even after the week test, and a missing or empty folder forces Pocetok to False
        ' whatever Msg.Norrelor returned.
        If Not PostoiFolder(txtPatekaExcel.Text.Trim) Then
            Pocetok = False
            Msg.Por("ne-postoi-folder")
        End If

        ' One structure is filled here and passed unchanged to every report call below.
        Dim ExcelParametar As OfficeExcel.ExcelGenerator.ExcelParamStru
        With ExcelParametar
            .SamoVoExcel = "D"
            .SkrijRepDali = True
            .ZacuvajVoTisina = True
        End With

        Dim tmpPateka As String = txtPatekaExcel.Text.Trim
        If Pocetok Then
            If sKojIzv = "SPEC_PROM" Then
                IzvAfter.SpecPromPoArt(ExpExcelTivko, ExcelParametar, tmpPateka, txtDatumOd.Value)
            Else
                ' The four reports run one after another with identical inputs; nothing between
                ' the calls checks a result, so each one runs unless an exception leaves the
                ' method.
                IzvAfter.AFSTOP20(ExpExcelTivko, ExcelParametar, tmpPateka, txtDatumOd.Value, txtDatumDo.Value, txtOrged.Text.Trim)
                IzvAfter.SalesReturn31(ExpExcelTivko, ExcelParametar, tmpPateka, txtDatumOd.Value, txtDatumDo.Value, txtOrged.Text.Trim)
                IzvAfter.CategoryWiseSales(ExpExcelTivko, ExcelParametar, tmpPateka, txtDatumOd.Value, txtDatumDo.Value, txtOrged.Text.Trim)
                IzvAfter.WeeklySalesReport(ExpExcelTivko, ExcelParametar, tmpPateka, txtDatumOd.Value, txtDatumDo.Value, txtOrged.Text.Trim)
            End If
        End If
    End Sub


#Region "Zemi podatoci od proceduri"

    ''' <summary>
    ''' Runs the procedures in array order, and each one writes its own file, named after the
    ''' procedure, into the folder in txtPatekaExcel.
    ''' </summary>
    Public Sub ExportVoTxt()
        Dim DataTabels(3) As String
        DataTabels(0) = "sp_SalesReturn31"
        DataTabels(1) = "sp_CategoryWiseSales"
        DataTabels(2) = "sp_syrinex_wsr"
        DataTabels(3) = "sp_SYRINEX_Top20"

        For Each imeNaProc As String In DataTabels
            Dim DatTab As DataTable = VratiPodatociOdProc(imeNaProc)
            NapraviTXT(DatTab, imeNaProc)
        Next

    End Sub

    ''' <summary>
    ''' Uses the shared connection modPrv.cn and the standard timeout. The three parameters come
    ''' from the form, so whichever procedure is named gets the same code, start date and end date.
    ''' SqlDataAdapter.Fill opens a closed connection itself and closes it again.
    ''' </summary>
    Public Function VratiPodatociOdProc(ByVal ImeNaProc As String) As DataTable

        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim DatTab As New DataTable

        With cmd
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeNaProc

            .Parameters.Add(New SqlParameter("@Sifra_OE", txtOrged.Text.Trim))
            .Parameters.Add(New SqlParameter("@Datum_Od", CType(txtDatumOd.Value, Date)))
            .Parameters.Add(New SqlParameter("@Datum_Do", CType(txtDatumDo.Value, Date)))

        End With

        da.SelectCommand = cmd
        da.Fill(DatTab)
        Return DatTab

    End Function


    ''' <summary>
    ''' Writes one line per row: each field is converted with ObjVoStr, fields that are empty or
    ''' only whitespace are written as NULL, and fields are joined by tabs. For example, fields
    ''' converting to "A", " " and "5" produce A, tab, NULL, tab, 5.
    ''' </summary>
    Public Sub NapraviTXT(ByVal tabela As DataTable, ByVal ImeNaProc As String)

        Dim DatExpTXT As New DatExportTXT
        DatExpTXT.PocniFile(txtPatekaExcel.Text.Trim, ImeNaProc)

        Dim row As DataRow
        Dim field As Object
        Dim ForPrint As String
        Dim sRedica As String

        'i kolona i red.
        For Each row In tabela.Rows

            For Each field In row.ItemArray
                ForPrint = ObjVoStr(field)

                If ForPrint.Trim = String.Empty Then
                    ForPrint = "NULL"
                End If

                sRedica &= ForPrint & vbTab
            Next
            ' Every field was followed by a tab, so the trailing one is removed here.
            sRedica = sRedica.TrimEnd(vbTab)

            DatExpTXT.ZapisiRedica(sRedica)
            ' Cleared so the next row starts empty instead of being appended to this one.
            sRedica = String.Empty
        Next

        ' Reached even when the table has no rows, in which case the file begun by PocniFile
        ' receives no lines from this method.
        DatExpTXT.GotovoFile()

    End Sub

#End Region


    ''' <summary>
    ''' Subtracts the weekday number (Sunday 0 to Saturday 6) plus 7 days. On a Sunday it returns
    ''' the date 7 days earlier; on a Saturday, 13 days earlier. Any time of day in Dt is kept.
    ''' </summary>
    Public Function ZemiPrvDen(ByRef Dt As DateTime) As System.DateTime
        'ovaa funkcija vraka datum koj sto e prviot den (nedela) od prethodnata nedela
        Dim prv As System.DateTime
        Dim nedela As Integer
        nedela = CType(Dt.DayOfWeek, Integer)

        prv = Dt.AddDays(-nedela - 7)
        Return prv
    End Function

    ''' <summary>
    ''' Subtracts the weekday number plus 1, landing on the Saturday just before the current week's
    ''' Sunday; on a Sunday that is yesterday. For the same Dt the result is always six days after
    ''' ZemiPrvDen.
    ''' </summary>
    Public Function ZemiPosledenDen(ByRef Dt As DateTime) As System.DateTime
        'ovaa funkcija vraka datum koj sto e posledniot den (sabota) od prethodnata nedela
        Dim posl As System.DateTime
        Dim nedela As Integer
        nedela = CType(Dt.DayOfWeek, Integer)

        posl = Dt.AddDays(-nedela - 1)
        Return posl
    End Function

    ''' <summary>
    ''' An OpenFileDialog serves as a folder picker: the filter matches no ordinary files and the
    ''' existence checks are off, so the user can confirm with the placeholder name "default".
    ''' Everything from the last backslash on is cut off and one backslash is added back, so
    ''' C:\ExpSema\default becomes C:\ExpSema\.
    ''' </summary>
    Private Sub cmdBrowFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowFile.Click
        With dirBrowser
            .RestoreDirectory = True
            .InitialDirectory = txtPatekaExcel.Text
            .FileName = "default"

            .Filter = "folders|*.folder"
            .CheckFileExists = False
            .CheckPathExists = False

            If .ShowDialog() = DialogResult.OK Then
                txtPatekaExcel.Text = .FileName.Remove(.FileName.LastIndexOf("\"), .FileName.Length - .FileName.LastIndexOf("\"))
                txtPatekaExcel.Text &= "\"
            End If
        End With
    End Sub

    ''' <summary>
    ''' Accepts only a Sunday start together with the Saturday exactly six days later; a Sunday
    ''' paired with the Saturday 13 days later fails the third test. Full DateTime values are
    ''' compared, so the times of day must match as well.
    ''' </summary>
    Private Function ProveriValidnaNedela(ByVal datumOd As System.DateTime, ByVal datumDo As System.DateTime) As Boolean

        'ako datumOd ne e nedela
        If datumOd.DayOfWeek <> DayOfWeek.Sunday Then
            Return False
        End If

        'ako datumDo ne e sabota
        If Not datumDo.DayOfWeek = DayOfWeek.Saturday Then
            Return False
        End If

        'ako od datumOd do datumDo ima vkupno 6 dena
        'datumOd + 6 treba da e equal na datumDo
        If datumOd.AddDays(6) <> datumDo Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' A null, empty or whitespace-free path that names no existing directory gives False, as does
    ''' any path DirectoryInfo reports as not existing.
    ''' </summary>
    Private Function PostoiFolder(ByVal Pateka As String) As Boolean
        Dim dir As DirectoryInfo
        If String.IsNullOrEmpty(Pateka) Then
            Return False
        End If
        dir = New DirectoryInfo(Pateka)
        If dir.Exists Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

End Class
