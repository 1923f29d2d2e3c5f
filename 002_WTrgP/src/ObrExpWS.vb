' Lets the user choose a folder and export an Excel workbook to it; the generic processing path is
' not used. NacrtajEkran builds the screen: a path box filled from the WS_ExpPath setting (or
' "c:\WS\"), a browse button and an export button. Clicking export builds the target file name
' from the path box and the WS_ExpFile setting, and hands it to IzvAfter.WS_ArtZal. The sheet name
' comes from ImeExpToken, and the exp_excel_tivko setting is passed through with it. Focus returns
' to the path box after load, after confirmation and after each export.
Imports WTrgP.OfficeExcel.ExcelGenerator

Partial Public Class ObrExpWS
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider()

    Private PatekaZaFajlovi As String

    Private WithEvents txtPatekaExcel As New OpstTextBox

    Private grboxOpc As New GroupBox, grboxPateka As New GroupBox
    Private lblNestoGledaj As New System.Windows.Forms.Label
    Private lbltxtNestoGledaj As New System.Windows.Forms.Label

    ''' <summary>
    ''' These settings are read and trimmed when the form object is built, so later changes to
    ''' TekParam do not affect an open form. A blank path or file setting falls back to the defaults
    ''' used in NacrtajEkran and CistoExport_ZavisnoOdFirma.
    ''' </summary>
    Private ImeExpToken As String = TekParam.ZemiStr("ImeExpToken").Trim
    Private ExpPath As String = TekParam.ZemiStr("WS_ExpPath").Trim
    Private ExpFile As String = TekParam.ZemiStr("WS_ExpFile").Trim
    Private ExpExcelTivko As String = TekParam.ZemiStr("exp_excel_tivko").Trim

    Private lblBrojac As New System.Windows.Forms.Label
    Private lbltxtBrojac As New System.Windows.Forms.Label


    Private lblPateka As New System.Windows.Forms.Label
    Private dirBrowser As New System.Windows.Forms.OpenFileDialog
    Private WithEvents cmdBrowFile As New System.Windows.Forms.Button
    '--------------------------------------
    Private lblDatum As New System.Windows.Forms.Label
    Private WithEvents txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents cmdExport As New System.Windows.Forms.Button

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub


    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function
    Protected Overrides Function DaliMozePak() As Boolean
        Return True
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-rasknkasa", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        Call NovContainer(pnlLev)
        Call NovGroup(grboxPateka)
        Call DodPole(EkranOpst.PrefixNeKod & "File", 22, lblPateka, txtPatekaExcel)
        lblPateka.AutoSize = True

        ' The text box holds only a folder. The file name is added later, at export time.
        PatekaZaFajlovi = "c:\WS\"
        If ExpPath <> "" Then PatekaZaFajlovi = ExpPath
        txtPatekaExcel.Font = New Font(TekProm.fontTekNum, 9)
        txtPatekaExcel.Text = PatekaZaFajlovi
        Call DodPoleDesnoBezLbl(6, cmdBrowFile, lblPateka, 30)
        With cmdBrowFile
            .Text = "..."
            .BackColor = Color.LightGray
            .TabStop = False
            ' Left is set after DodPoleDesnoBezLbl has placed the button, so it always ends up 5
            ' pixels to the right of the text box's current right edge.
            .Left = txtPatekaExcel.Left + txtPatekaExcel.Width + 5

        End With
        Call DodButton("eksport-podgotovka", 15, cmdExport)
        cmdExport.BackColor = Color.LightPink
        With cmdExport
            ' Doubles the height that DodButton gave the export button.
            .Height = .Height * 2
        End With

        NadoluTekMe(2)
        ZavrsiGroup(630)
        NovBezGroup()
        DodLabelaMe("prazen", lbltxtNestoGledaj)
        DodPoleMe(EkranOpst.PrefixNeKod & "#", 10, lblBrojac, lbltxtBrojac)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 10)
        ' The panel is widened by the same 300 pixels as the form, so the wider path box still
        ' fits.
        Me.Width = Me.Width + 300

        pnlLev.Width = pnlLev.Width + 300

        ' The inherited processing button is hidden, so export is reached only through cmdExport.
        ' If IzvrsiObrabotka is reached anyway, it just shows a message.
        cmdObrabotka.Visible = False
        DefKontrola()
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 600
    End Function
    Protected Overrides Sub NaknPoPotv()
        DefKontrola()
    End Sub
    Protected Overrides Sub IzvrsiObrabotka()
        MsgBox("Function not supported")
        DefKontrola()
    End Sub
    Private Sub DefKontrola()
        Me.ActiveControl = txtPatekaExcel
    End Sub
    '---------------------- Execel ----------------------
    ' + Butoni za trazenje na tekst datoteka
    Private Sub cmdBrowFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowFile.Click
        With dirBrowser
            ' RestoreDirectory puts the process's current directory back after the dialog closes,
            ' so browsing does not change it for other file operations.
            .RestoreDirectory = True
            .InitialDirectory = txtPatekaExcel.Text
            .FileName = ""
            .Filter = "All files (*.*)|*.*"
            ' The folder of the chosen file goes into the text box. The export then appends a
            ' backslash and ExpFile to whatever text is there.
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                ' GetDirectoryName drops both the file name and the trailing backslash. For
                ' example, "c:\WS\a.xls" becomes "c:\WS".
                txtPatekaExcel.Text = System.IO.Path.GetDirectoryName(.FileName)
            End If
        End With

    End Sub

    '----------------------------------------------------------
    Private Sub cmdExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExport.Click
        ' The boolean result is ignored here.
        Call CistoExport_ZavisnoOdFirma(ImeExpToken)
        DefKontrola()
    End Sub

    Private Function CistoExport_ZavisnoOdFirma(ByVal wImeImp As String) As Boolean
        Dim pat As String
        Dim aa As ExcelParamStru

        pat = txtPatekaExcel.Text
        ' Example: a path box of "c:\WS" with ExpFile "art.xls" gives "c:\WS\art.xls". With a
        ' blank ExpFile it gives "c:\WS\prazno".
        If Not pat.EndsWith("\") Then pat = pat & "\"
        If ExpFile <> "" Then
            pat = pat & ExpFile
        Else
            pat = pat & "prazno"
        End If

        ' Only these fields of aa are set. The sheet takes its name from the token, and the built
        ' path is the save target.
        With aa
            .SamoVoExcel = "D"
            .SkrijNslKolDali = False
            .SkrijNslRepDali = True
            .SkrijRepDali = True
            .ZacuvajVoTisina = True
            .ImeSheet = wImeImp
            .AutoSaveAsFileName = pat
        End With

        IzvAfter.WS_ArtZal(ExpExcelTivko, aa)
        ' The result is True whatever WS_ArtZal did.
        Return True
    End Function
End Class
