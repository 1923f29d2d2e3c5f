' Builds a list of exports from the master table returned by sp_impifc_daj_master, with one check
' box per row, and runs IzvExpSema.ExpGen for each box that is checked, over a start and an end
' date. NacrtajEkran fills bTabelaMaster and creates the boxes. IzvrsiPrikaz later reads the boxes
' back, matches each box's KodOpc to the row whose OznImpF holds the same code, and passes that
' row with the two dates. The dates default to the previous Sunday-to-Saturday week; any other
' range goes ahead only if Msg.Norrelor returns True.
Imports System.IO
Imports System.Data.SqlClient

Public Class PodgExportSema
    Inherits PodgOpst

    Dim GreskaProv As New ErrorProvider

    Dim lblDatumOd As New Label
    Dim lblDatumDo As New Label
    Shadows txtDatumOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Shadows txtDatumDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim dirBrowser As New System.Windows.Forms.OpenFileDialog
    Dim lblPateka As New Label
    Dim WithEvents txtPatekaExcel As New OpstTextBox
    Dim WithEvents cmdBrowFile As New Button
    Private PatekaZaFajlovi As String
    Dim ExpExcelTivko As String = TekParam.ZemiStr("exp_excel_tivko").Trim
    ''' <summary>
    ''' Filled once while the screen is drawn and searched again on every run, so the codes on the
    ''' check boxes can only be found while this table stays as it was loaded.
    ''' </summary>
    Dim bTabelaMaster As DataTable
    Shadows lblForsDatumi As New Label
    Dim WithEvents chForsDatumi As New OpstCheckBox

    Dim grboxIzv As New Windows.Forms.GroupBox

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

        NovGroup(grboxIzv)

        ' Places the check boxes inside grboxIzv, which is the only container IzvrsiPrikaz reads
        ' when deciding what to export.
        NacrtajOpcExport()
        ZavrsiGroup(300)

        NovBezGroup()

        DodPoleMe("m-datod", 8, lblDatumOd, txtDatumOd)
        DodPoleMe("m-datdo", 8, lblDatumDo, txtDatumDo)

        DodPoleMe("fors-period", 9, lblForsDatumi, chForsDatumi)

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        grpKadePrikazi.Visible = False
        DefKontrola()
        txtDatumOd.Value = ZemiPrvDen(System.DateTime.Today)
        txtDatumDo.Value = ZemiPosledenDen(System.DateTime.Today)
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


    Protected Overrides Sub IzvrsiPrikaz()

        Dim Pocetok, cKodNaOpc As String
        Dim bPocetok As Boolean = True
        Dim Opc As OpstCheckBox

        ' The Boolean returned by Msg.Norrelor decides whether a range other than one
        ' Sunday-to-Saturday week still goes ahead.
        If Not ProveriValidnaNedela(txtDatumOd.Value, txtDatumDo.Value) Then
            bPocetok = Msg.Norrelor("nevalidna-nedela", DaNe.Ne)
        End If

        If Not bPocetok Then
            Exit Sub
        End If

        ' Only controls whose runtime type name is exactly OpstCheckBox count, so the labels added
        ' beside them are skipped. Checked boxes are exported in the order they appear in the
        ' group's Controls collection.
        For Each kont As Windows.Forms.Control In grboxIzv.Controls
            Pocetok = kont.GetType.Name
            Select Case Pocetok
                Case "OpstCheckBox"
                    Opc = CType(kont, OpstCheckBox)
                    If Opc.Checked Then
                        cKodNaOpc = Opc.KodOpc
                        Prikaz_1(cKodNaOpc)
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Linear search that returns the first row whose trimmed OznImpF equals the code, or Nothing
    ''' when none does. If codes are duplicated, the later rows are never reached.
    ''' </summary>
    Private Function LocirajRowMaster(ByVal wKodOpc As String) As DataRow
        Dim drrow As DataRow
        Dim i, brojRedovi As Integer
        Dim Prik As String

        brojRedovi = bTabelaMaster.Rows.Count
        With bTabelaMaster

            For i = 0 To brojRedovi - 1
                Prik = ObjVoStr(.Rows(i).Item("OznImpF")).Trim
                If Prik = wKodOpc Then
                    drrow = .Rows(i)
                    Return drrow
                End If
            Next

        End With
        Return Nothing
    End Function

    Private Sub Prikaz_1(ByVal wKodOpc As String)

        Dim drRow As DataRow = LocirajRowMaster(wKodOpc)

        ' A code with no matching row is skipped without any message.
        If (drRow Is Nothing) Then Exit Sub

        IzvExpSema.ExpGen(drRow, txtDatumOd.Value, txtDatumDo.Value)

    End Sub

    Private Sub NacrtajOpcExport()
        Dim i As Integer
        Dim brojRedovi As Integer
        Dim Naslov, Def As String
        Dim bCbx As Boolean


        If Not Zemi_Master() Then
            Exit Sub
        End If

        If Not bTabelaMaster Is Nothing Then
            If bTabelaMaster.Rows Is Nothing Then Exit Sub
            brojRedovi = bTabelaMaster.Rows.Count
            Dim Opc As OpstCheckBox
            With bTabelaMaster
                Dim Prik As String
                Dim drrow As DataRow
                Dim lbl As Label
                For i = 0 To brojRedovi - 1
                    drrow = .Rows(i)
                    Naslov = ObjVoStr(drrow("OpisImpF_Mask")).Trim
                    Prik = ObjVoStr(drrow("OznImpF")).Trim
                    Def = ObjVoStr(drrow("Def_Mask")).Trim
                    ' Only the exact value "D" checks the box by default; anything else, including
                    ' an empty value, leaves it unchecked.
                    If Def = "D" Then
                        bCbx = True
                    Else
                        bCbx = False
                    End If

                    Opc = New OpstCheckBox
                    lbl = New Label
                    ' The description from the table is passed with PrefixNeKod in front of it,
                    ' unlike the fixed codes such as "m-datod" used for the date fields.
                    DodPole(PrefixNeKod & Naslov, 9, lbl, Opc)
                    ' The code stored here is the only link from the box back to its master row.
                    Opc.KodOpc = Prik
                    Opc.Checked = bCbx

                Next
            End With

        End If


    End Sub
    ''' <summary>
    ''' Any exception while filling is shown in a message box and returned as False, and
    ''' NacrtajOpcExport then draws no export boxes.
    ''' </summary>
    Private Function Zemi_Master() As Boolean

        Dim cmd As New SqlCommand

        With cmd
            .Connection = modPrv.cn

            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_impifc_daj_master"

        End With

        Try
            bTabelaMaster = New DataTable
            Dim da As New SqlDataAdapter
            da.SelectCommand = cmd
            da.Fill(bTabelaMaster)
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Returns the previous week's Sunday: today minus (weekday number + 7). On a Friday (weekday
    ''' 5) that is 12 days back.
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
    ''' Returns the Saturday before the current week's Sunday: today minus (weekday number + 1). On
    ''' a Friday that is 6 days back, and the result is always six days after what ZemiPrvDen
    ''' returns for the same date.
    ''' </summary>
    Public Function ZemiPosledenDen(ByRef Dt As DateTime) As System.DateTime
        'ovaa funkcija vraka datum koj sto e posledniot den (sabota) od prethodnata nedela
        Dim posl As System.DateTime
        Dim nedela As Integer
        nedela = CType(Dt.DayOfWeek, Integer)

        posl = Dt.AddDays(-nedela - 1)
        Return posl
    End Function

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
    ''' True only for a Sunday start with an end exactly six days later that falls on a Saturday.
    ''' Full DateTime values are compared, so the times of day must match too.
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

    Private Function PostoiFolder(ByVal Pateka As String) As Boolean
        Dim dir As DirectoryInfo
        dir = New DirectoryInfo(Pateka)
        If dir.Exists Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
