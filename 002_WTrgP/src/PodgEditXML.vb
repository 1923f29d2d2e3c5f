' A form for opening an XML file and editing it either in a data grid or as raw text, built on a
' base form whose overrides lay out the screen and run the save. The open-button handler stores
' the chosen path in ImeXML and loads that file into both the grid and the text box through
' FileStuff. IzvrsiPrikaz later writes back to the same path. It uses the grid when the grid tab
' is selected and the text otherwise. The add-column button passes a typed name and the grid to
' FileStuff, and only works on whatever the grid currently holds.
Partial Class PodgEditXML

    ''' <summary>
    ''' Path of the file last picked in the open dialog. It stays empty until a file is opened, and
    ''' IzvrsiPrikaz passes it unchanged, so a save before opening uses an empty path.
    ''' </summary>
    Private ImeXML As String = ""

    Public Sub New(ByVal AktMoznost As String)


        MyBase.New("", AktMoznost, True)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        
    End Sub

    Protected Overrides Function ImeIzvestaj() As String

        Return ""
    End Function
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        Dim MojaFont As New Font(TekProm.fontTekNum, 10)

        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        ' The two extra buttons are added here, and DrugoLoad positions them later relative to the
        ' base form's buttons.
        Me.Controls.AddRange(New Control() {Me.cmdOpenXML, Me.cmdInsertXML})

        NovContainer(Me.pnlLev)
        ' The first tab holds the grid and the second holds the text box. IzvrsiPrikaz tells the
        ' two editing modes apart by which of these tabs is selected.
        NovTabCelAnchorGore(Me.MojTabCel, 500)
        NovTabEden("prazen", Me.MojTabProba, Me.MojTabCel)

        NovContainer(Me.MojTabProba)
        Me.MojTabProba.Controls.Add(Me.grd_Data)
        NovTabEden("prazen", Me.MojTabVtor, Me.MojTabCel)
        NovContainer(Me.MojTabVtor)
        Me.MojTabVtor.Controls.Add(Me.txtXML)

        NovContainer(Me.pnlDesen)

        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.pnlLev.Width += 425
        ' The form width follows the widened panel plus a 15-pixel margin.
        Me.Width = Me.pnlLev.Width + 15

        ' Image.FromFile throws if the icon file is missing under PatekaExe, so the form fails to
        ' load without these files.
        Me.cmdPrikazi.Image = System.Drawing.Image.FromFile(PatekaExe + "save.ico")

        Me.cmdDodatni.Visible = False
        Me.cmdPrikazi.Text = resTek.GetStrRob("priv-vnes")

        Me.MojTabProba.Font = New Font(TekProm.fontTekNum, 12, FontStyle.Bold)
        With Me.grd_Data
            .Width = 830
            .Height = 450
            .AlternatingBackColor = System.Drawing.Color.White
            .BackColor = System.Drawing.Color.White
            .BackgroundColor = System.Drawing.Color.FromArgb(204, 232, 214)
            .BorderStyle = System.Windows.Forms.BorderStyle.None
            .CaptionBackColor = System.Drawing.Color.FromArgb(204, 232, 214)
            .CaptionFont = New Font(TekProm.fontTekNum, 10, FontStyle.Bold)
            .CaptionForeColor = System.Drawing.Color.Black
            .Font = New System.Drawing.Font(TekProm.fontTekNum, 9)
            .ForeColor = System.Drawing.Color.FromArgb(0, 128, 128)
            .GridLineColor = System.Drawing.Color.FromArgb(0, 128, 128)
            .HeaderBackColor = System.Drawing.Color.FromArgb(147, 207, 168)
            .HeaderFont = New Font(TekProm.fontTekNum, 9, FontStyle.Bold)
            .HeaderForeColor = System.Drawing.Color.Black
            .ParentRowsBackColor = System.Drawing.Color.FromArgb(204, 232, 214)
            .ParentRowsForeColor = System.Drawing.Color.MidnightBlue
            .SelectionBackColor = System.Drawing.Color.Teal
            .SelectionForeColor = System.Drawing.Color.PaleGreen
        End With

        With Me.txtXML
            .Width = 830
            .Height = 450
            .Font = New Font(TekProm.fontTekNum, 10, FontStyle.Regular)
        End With

        With Me.cmdOpenXML
            .Text = resTek.GetStrRob("p-otvori")

            .TabIndex = 102
            .BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
            .FlatStyle = System.Windows.Forms.FlatStyle.Popup
            .Image = System.Drawing.Image.FromFile(PatekaExe + "59.ico")
            .Top = Me.cmdKraj.Top
            ' This reads cmdPrikazi.Left before it is moved to the hidden cmdDodatni's slot, so
            ' the open button takes the save button's original place.
            .Left = Me.cmdPrikazi.Left
            .Height = 40
            .Width = 80
            .ImageAlign = System.Drawing.ContentAlignment.BottomRight
            .TextAlign = System.Drawing.ContentAlignment.BottomLeft
            .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        End With
        Me.cmdPrikazi.Left = Me.cmdDodatni.Left

        With Me.cmdInsertXML
            .Text = resTek.GetStrRob("p-dodaj_kol")
            .TabIndex = 102
            .BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
            .FlatStyle = System.Windows.Forms.FlatStyle.Popup
            .Image = System.Drawing.Image.FromFile(PatekaExe + "20.ico")
            .Top = Me.cmdKraj.Top
            ' Buttons chain left to right with 15-pixel gaps. If cmdPrikazi ends up at Left 100
            ' with Width 80, this button sits at 195 and cmdKraj at 195+80+15 = 290.
            .Left = Me.cmdPrikazi.Left + Me.cmdPrikazi.Width + 15
            .Height = 40
            .Width = 80
            .ImageAlign = System.Drawing.ContentAlignment.BottomRight
            .TextAlign = System.Drawing.ContentAlignment.BottomLeft
            .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        End With

        Me.cmdKraj.Left = Me.cmdInsertXML.Left + Me.cmdInsertXML.Width + 15
    End Sub
    Protected Overrides Function TocnaVisina() As Integer

        TocnaVisina = ZgolemenaVisina(2.9)

    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        ' When the grid tab is the selected tab, the grid is saved; otherwise the raw text is
        ' written.
        If Me.MojTabCel.SelectedTab Is Me.MojTabProba Then
            FileStuff.PromeniXML(Me.ImeXML)
        Else
            ' Blank or whitespace-only text is never written, so clearing the box cannot empty the
            ' file.
            If Me.txtXML.Text.Trim <> "" Then
                FileStuff.ZapisiTxtFile(Me.ImeXML, Me.txtXML.Text)
            End If
        End If


    End Sub

    Private Sub cmdInsertXML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdInsertXML.Click
        ' InputBox returns an empty string on Cancel, so the trim test below ignores both a cancel
        ' and a blank name.
        Dim BrNovKol As String = InputBox(resTek.GetStrRob("p-vn_ime"), resTek.GetStrRob("p-nova_kol"), "").ToString
        If BrNovKol.Trim <> "" Then
            FileStuff.DodKolDSet(BrNovKol, Me.grd_Data)
        End If
    End Sub

    Private Sub cmdopenXML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOpenXML.Click
        With Me.OFD
            .InitialDirectory = "C:\ib\wtrg\"
            .Filter = "XML|*.xml"
            .FilterIndex = 1
        End With
        If Me.OFD.ShowDialog = DialogResult.OK Then

            ' The path is stored before loading, so later saves target this file. On Cancel, the
            ' path, grid and text are all left unchanged.
            ImeXML = Me.OFD.FileName
            Me.MojTabProba.Text = ImeXML
            FileStuff.PodigniXML(ImeXML, Me.grd_Data)
            Me.txtXML.Text = FileStuff.ProcitajTxtFile(ImeXML)
        End If

    End Sub
End Class
