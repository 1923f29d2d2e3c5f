' Form that collects an organisational unit code and a date range, then runs an Excel export
' through IzvEdnost.DnevenExport. The constructor creates every control, NacrtajEkran lays them
' out with base-class helpers, and DrugoLoad then repositions the groups and fills in defaults.
' IzvrsiObrabotka builds an ExcelParamStru from the on-screen options and passes it on, and
' opt_CheckedChanged shows or hides the file options to match the selected radio button.
Partial Class ObrDnevenExport

    ''' <summary>
    ''' Shared by the code text boxes; NacrtajEkran makes the form its container.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' DrugoLoad appends "Art" and "Dok1" to this prefix to get the initial file paths.
    ''' </summary>
    Private DefFolder As String = "c:\export\"

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        ' Every control is created here, so NacrtajEkran and DrugoLoad can reference it.
        lblSifKup = New Label : lblImeKup = New Label
        txtSifKup = New TugaSifra("Komint", 6, lblImeKup, GreskaProv, False)

        lblOrgEd = New Label : lblImeOrgEd = New Label
        txtOrgEd = New TugaSifra("GrOrg", 6, lblImeOrgEd, True, Nothing, True)

        lblSifDok = New Label : lblImeDok = New Label
        txtSifDok = New TugaSifra("TipDok", 3, lblImeDok, GreskaProv, True)

        lblBrDokOd = New Label
        txtBrDokOd = New NumTextBox
        txtBrDokDo = New NumTextBox

        lblDatOd = New Label
        txtDatOd = New DatumTextBox
        txtDatDo = New DatumTextBox

        optXML = New OpstRadioButton
        optDBF = New OpstRadioButton
        chkPrik_i_na_Ekran = New OpstCheckBox

        grboxOpt = New GroupBox

        grboxFile = New GroupBox

        lblExcelArt = New Label
        txtExcelArt = New OpstTextBox
        lblExcelDok = New Label
        txtExcelDok = New OpstTextBox

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-rasknkasa", 380, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        DodPoleOpisMe("p-gr_orged", 8, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        DodPoleMe("datum", 8, lblDatOd, txtDatOd)
        ' The end-date box sits to the right of txtDatOd and shares its label, which DrugoLoad
        ' extends with the od - do text.
        DodPoleMeDesnoTxt(1, 8, lblDatOd, txtDatDo)

        ZavrsiNovBezGroup()

        NovGroupRadio(grboxOpt, Me, "export-vo")
        DodPoleRadio(EkranOpst.PrefixNeKod & "Excel", optXML)
        optXML.Width = 100
        DodPoleCheckBox("i-na-ekran", chkPrik_i_na_Ekran)
        chkPrik_i_na_Ekran.Width = 140
        ZavrsiGroup(170)

        NovGroup(grboxFile, Me, "export-vo")
        grboxFile.Text = "File"
        DodPole("prazen", 15, lblExcelArt, txtExcelArt)
        lblExcelArt.AutoSize = True
        txtExcelArt.Font = New Font(TekProm.fontTekNum, 10, FontStyle.Regular)
        ' Moves the path box 140 pixels left so it lines up under its label.
        txtExcelArt.Left -= 140
        ZavrsiGroup(250)

    End Sub

    Protected Overrides Sub DrugoLoad()
        lblDatOd.Text = lblDatOd.Text & " " & resTek.GetStrRob("od") & " - " & resTek.GetStrRob("do")

        ' Runs after layout, so the heights are final. If txtDatDo has a top of 40 and a height of
        ' 20, the options group starts at 65.
        grboxOpt.Top = txtDatDo.Top + txtDatDo.Height + 5
        TekstPoraki.Height = TekstPoraki.Height - 25

        ' The file group sits 10 pixels to the right of the options group, at the same top.
        grboxFile.Location = New Point(grboxOpt.Left + grboxOpt.Width + 10, grboxOpt.Top)

        txtExcelArt.Text = DefFolder & "Art"
        txtExcelDok.Text = DefFolder & "Dok1"

        ' Setting this raises opt_CheckedChanged, which shows the file group and the checkbox.
        optXML.Checked = True

        ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 480
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        If optXML.Checked Then
            Dim SamoVoExcel As String = "D"
            ' SamoVoExcel is "D" by default and becomes "V" when the on-screen box is ticked.
            If chkPrik_i_na_Ekran.Checked Then SamoVoExcel = "V"

            Dim ExPar As OfficeExcel.ExcelGenerator.ExcelParamStru
            ExPar.SkrijNslKolDali = False
            ExPar.SkrijNslRepDali = True
            ExPar.SkrijRepDali = True
            ExPar.ZacuvajVoTisina = True
            ' The trimmed text of txtExcelArt becomes the save path.
            ExPar.AutoSaveAsFileName = txtExcelArt.Text.Trim
            ExPar.SamoVoExcel = SamoVoExcel
            ExPar.ImeSheet = "Prod"

            IzvEdnost.DnevenExport(ExPar, "E", txtOrgEd.Text, txtDatOd.Value, txtDatDo.Value)
            TekstPoraki.Text = "Eksportiraweto e zavr{eno"
        End If

        ' Focus moves here even when no export branch ran.
        ActiveControl = cmdKraj

    End Sub

    ''' <summary>
    ''' One handler serves both buttons. If neither button is checked, visibility stays as it was.
    ''' </summary>
    Private Sub opt_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optDBF.CheckedChanged, optXML.CheckedChanged
        If optXML.Checked Then
            grboxFile.Visible = True
            chkPrik_i_na_Ekran.Visible = True
        ElseIf optDBF.Checked Then
            grboxFile.Visible = False
            chkPrik_i_na_Ekran.Visible = False
        End If
    End Sub

End Class
