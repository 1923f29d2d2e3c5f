' Collects the inputs for PecEtikNov: article, partner, group, subgroup and brand codes, two
' optional date ranges, a price kind, a printer, a label count and the path of the chosen XML
' layout. Each .xml file in PatekaXML gets a radio button. Checking one sets ImeXML and loads that
' file into a DataSet shown in grd_Data on the second tab, where cmdXML writes grid edits back to
' the same file and reloads it. NacrtajEkran creates the layout, DrugoLoad then sets text,
' positions and defaults, and IzvrsiPrikaz reads the values. cmdTest runs IzvrsiPrikaz with
' PecEtik.bTestEtiketa set to Da, and IzvrsiPrikaz sets it back to Ne.
Imports WTrgP.TekProm
Imports WTrgP.Proc
Imports WTrgP.Katalog

Partial Public Class PodgEtikArt
    Inherits PodgOpst

    ''' <summary>
    ''' Given only to txtKomint. NacrtajEkran makes this form its container control.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider

    ''' <summary>
    ''' The folder is Shared; the chosen layout file name belongs to each instance of the form.
    ''' ImeXML stays empty until a layout button is checked.
    ''' </summary>
    Private Shared PatekaXML As String = "C:\ib\wtrg\Etiketi\"
    ''' <summary>
    ''' Joined with PatekaXML both for the grid's file and for the layout path given to PecEtikNov,
    ''' so both use the same file.
    ''' </summary>
    Private ImeXML As String = ""

    ''' <summary>
    ''' Loop variables of the folder scan in NacrtajEkran, kept as fields.
    ''' </summary>
    Private file As String
    Private FI As System.IO.FileInfo

    ''' <summary>
    ''' DataSet behind grd_Data. It is Nothing before a layout is loaded, after a failed read, and
    ''' after a successful save until PodigniXML rebuilds it.
    ''' </summary>
    Private oDS As DataSet

    ''' <summary>
    ''' Controls are only created here. NacrtajEkran places them and DrugoLoad gives them text,
    ''' positions and defaults. txtArtOd and txtArtDo both use the KatArt table so they can bound
    ''' one range.
    ''' </summary>
    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        lblKomint = New Label
        lblImeKomint = New Label
        txtKomint = New TugaSifra("Komint", 6, lblImeKomint, GreskaProv)

        lblArt = New Label
        lblImeArt = New Label
        txtArtOd = New TugaSifra("KatArt", 6, lblImeArt)

        lblArtDo = New Label
        lblImeArtDo = New Label
        txtArtDo = New TugaSifra("KatArt", 6, lblImeArtDo)

        lblKom = New Label
        lblImeKom = New Label
        txtKom = New TugaSifra("Komint", 6, lblImeKom, True)


        lblGr = New Label
        lblImeGr = New Label
        txtGr = New TugaSifra("Grupi", 3, lblImeGr)

        lblPodg = New Label
        lblImePodg = New Label
        txtPodg = New TugaSifra("Podgrupi", 6, lblImePodg)

        lblBrands = New Label
        lblImeBrand = New Label
        txtBrandOd = New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)

        lblImeTar = New Label
        lblTar = New Label
        txtTar = New TugaSifra("Tarifi", 3, lblImeTar, Nothing, True)

        lblLok = New Label
        txtLok = New OpstTextBox

        lblDatDodOd = New Label
        lblDatDodDo = New Label
        txtDatDodOd = New DatumTextBox()
        txtDatDodDo = New DatumTextBox()

        chSite = New OpstCheckBox
        lblch = New Label
        lblDatIzmOd = New Label
        lblDatIzmDo = New Label
        txtDatIzmOd = New DatumTextBox()
        txtDatIzmDo = New DatumTextBox()

        chSite1 = New OpstCheckBox
        lblch1 = New Label

        grboxDatumi = New GroupBox
        lblBrEtik = New Label
        txtBrEtik = New NumTextBox("+0")

        rbKatal = New OpstRadioButton
        rbNPSCena = New OpstRadioButton
        rbCenaNsl1 = New OpstRadioButton
        rbCenaNsl2 = New OpstRadioButton
        rbCenaNsl3 = New OpstRadioButton
        rbCenaSpe = New OpstRadioButton
        rbCenaKasa = New OpstRadioButton

        grboxKojaCena = New GroupBox
        grboxKojaEtiketa = New GroupBox

        cboPrinteri = New ComboBox()
        MojTabOsnoven = New OpstEdenTabPage("", TipoviEkrani.Podg)
        MojTabProba = New OpstEdenTabPage("", TipoviEkrani.Podg)


        cmdXML = New Button
        grd_Data = New DataGrid
        cmdTest = New Button
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Lays out two containers. pnlLev holds the layout radio group and the count field. pnlDesen
    ''' holds a tab control: its first tab has the filters and the price group, and its second has
    ''' the grid and save button. The Nov and Zavrsi calls are used in matching pairs around the
    ''' fields they enclose, so their order must be kept.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-art", 550, fontTekNum, 9, 880)

        SetirajParamForma(TipoviMaski.Gusta)

        KonfPrvGoreY = 1

        ' These two controls sit directly on the form, outside both panels. DrugoLoad places them
        ' next to cmdPrikazi and cmdKraj.
        Controls.AddRange(New Control() {cboPrinteri, cmdTest})


        NovContainer(pnlLev)

        NovGroupRadio(grboxKojaEtiketa, pnlLev, "p-pecati")
        Dim icount As Integer = -1
        ' Each .xml file in the layout folder becomes one radio button. The extension test
        ' ignores case, so a file ending in ".XML" gets a button too. With no matching files, or
        ' no folder, ImeXML stays empty.
        If System.IO.Directory.Exists(PatekaXML) Then
        For Each file In System.IO.Directory.GetFiles(PatekaXML)
            FI = New System.IO.FileInfo(file)
            If String.Equals(FI.Extension, ".xml", StringComparison.OrdinalIgnoreCase) Then
                icount = icount + 1
                opt = New OpstRadioButton()
                DodPoleRadio("prazen", opt)
                ' CompareMethod.Text strips the extension in any case. OPT_CheckedChanged later
                ' appends a lower-case ".xml", so a file "A.XML" is read as "A.xml", which Windows
                ' matches without regard to case.
                opt.Text = Replace(FI.Name, ".xml", "", 1, -1, CompareMethod.Text)
                opt.Name = opt.Text
                AddHandler opt.CheckedChanged, AddressOf OPT_CheckedChanged
                ' The handler is attached before this line, so checking the first button fires
                ' OPT_CheckedChanged at once and loads the first file into the grid while the form
                ' is being built.
                If icount = 0 Then opt.Checked = True
            End If
        Next
        End If
        ZavrsiGroupRadio(200)

        NovBezGroup()
        DodPoleMe("p-br_lab", 5, lblBrEtik, txtBrEtik)
        ZavrsiNovBezGroup()


        NovContainer(pnlDesen)
        NovTabCelAnchorGore(MojTabCel, 570)


        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)

        NovBezGroup()


        NadoluTekMe(0.01)
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)

        DodPoleOpisMe("p-komint_dob", 6, lblKomint, txtKomint, lblImeKomint, 10)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)

        NadoluTekMe(1)
        DodPoleMe("p-dat_vnes", 8, lblDatDodOd, txtDatDodOd)
        DodPoleMeDesnoTxt(1, 8, lblDatDodOd, txtDatDodDo)

        DodPoleMe("prazen", 10, lblch, chSite)

        DodPoleMe("dat_izm", 8, lblDatIzmOd, txtDatIzmOd)
        DodPoleMeDesnoTxt(1, 8, lblDatIzmOd, txtDatIzmDo)
        DodPoleMe("prazen", 10, lblch1, chSite1)

        ZavrsiNovBezGroup()
        NovGroupRadio(grboxKojaCena, pnlDesen, "meni-cena")
        DodPoleRadio("p-po_dok", rbKatal)
        ' A price button is placed only if its title in TekParam is not blank. A button left off
        ' the form is never checked, so IzvrsiPrikaz cannot pick its price kind.
        If TekParam.CenaNaslov1.ToString.Trim <> "" Then
            DodPoleRadio("prazen", rbCenaNsl1)
        End If
        If TekParam.CenaNaslov2.ToString.Trim <> "" Then
            DodPoleRadio("prazen", rbCenaNsl2)
        End If
        If TekParam.CenaNaslov3.ToString.Trim <> "" Then
            DodPoleRadio("prazen", rbCenaNsl3)
        End If
        If TekParam.CenaNaslovSpe.ToString.Trim <> "" Then
            DodPoleRadio("prazen", rbCenaSpe)
        End If
        DodPoleRadio("p-ceni_kasa", rbCenaKasa)
        ZavrsiGroupRadio(190)
        NovTabEden("p-koordinati", MojTabProba, MojTabCel)
        NovContainer(MojTabProba)
        MojTabProba.Controls.AddRange(New Control() {cmdXML, grd_Data})
        DefContainer()
    End Sub


    ''' <summary>
    ''' Runs after NacrtajEkran, so cmdTest, cmdXML and cboPrinteri can be placed relative to
    ''' controls that are already laid out.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtArtOd

        ' Both "from" dates default to the first date of the current year from DatVre.PrvDatumGod.
        ' The "to" dates are left unset.
        txtDatDodOd.Value = DatVre.PrvDatumGod(Now)

        txtDatIzmOd.Value = DatVre.PrvDatumGod(Now)

        chSite.Text = resTek.GetStrRob("p-check")
        chSite1.Text = resTek.GetStrRob("p-check")

        ' Set after the date values, so any ValueChanged raised by those assignments cannot clear
        ' the boxes. A checked box makes IzvrsiPrikaz skip that date range.
        chSite.CheckState = 1

        chSite1.CheckState = 1

        With cmdTest
            .Text = resTek.GetStrRob("p-test_etik")
            .TabStop = False
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Flat
            .Image = Image.FromFile(PatekaExe & "58.ico")
            .Top = cmdKraj.Top
            .Left = cmdKraj.Left + cmdKraj.Width + 40
            .Height = 40
            .Width = 80
            .ImageAlign = ContentAlignment.BottomRight
            .TextAlign = ContentAlignment.BottomLeft
            .Anchor = AnchorStyles.Left Or AnchorStyles.Bottom
        End With

        With grd_Data
            .Width = 420
            .Height = 200
        End With


        With cmdXML
            .Text = resTek.GetStrRob("p-zap_koord")
            .TabIndex = 102
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Flat
            .Image = Image.FromFile(PatekaExe & "67.ico")
            ' Placed 20 pixels below the grid, so the grid's size has to be set first.
            .Top = grd_Data.Top + grd_Data.Height + 20
            .Left = grd_Data.Left + 20
            .Height = 40
            .Width = 80
            .ImageAlign = ContentAlignment.BottomRight
            .TextAlign = ContentAlignment.BottomLeft
            .Anchor = AnchorStyles.Left Or AnchorStyles.Bottom
        End With


        With cboPrinteri
            ' Sits 30 pixels above cmdPrikazi, on its left edge.
            .Left = cmdPrikazi.Left
            .Top = cmdPrikazi.Top - 30
            .Width = 250
            .Height = 25
            .Font = New Font(fontTekNum, 10)
        End With


        PopolniPrinteri()


        txtBrEtik.Text = "1"


        rbKatal.Font = New Font(fontTek, 10)
        rbKatal.Checked = True

        rbCenaNsl1.Font = New Font(fontTek, 10)
        rbCenaNsl1.Text = TekParam.CenaNaslov1
        rbCenaNsl2.Font = New Font(fontTek, 10)
        rbCenaNsl2.Text = TekParam.CenaNaslov2
        rbCenaNsl3.Font = New Font(fontTek, 10)
        rbCenaNsl3.Text = TekParam.CenaNaslov3
        rbCenaSpe.Font = New Font(fontTek, 10)
        rbCenaSpe.Text = TekParam.CenaNaslovSpe

        grpKadePrikazi.Visible = False

    End Sub

    ''' <summary>
    ''' Fills cboPrinteri with an empty first entry, then every name in
    ''' PrinterSettings.InstalledPrinters in the order given. If the empty entry stays selected,
    ''' IzvrsiPrikaz passes an empty KojPrinter to PecEtikNov.
    ''' </summary>
    Private Sub PopolniPrinteri()
        Dim i As Integer
        Dim PacPrinter As New System.Drawing.Printing.PrintDocument
        Dim PrinterName As String
        i = 0

        PrinterName = ""
        cboPrinteri.Items.Add(PrinterName)
        For i = 0 To System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
            PrinterName = System.Drawing.Printing.PrinterSettings.InstalledPrinters.Item(i)
            cboPrinteri.Items.Add(PrinterName)
        Next
        PacPrinter = Nothing
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtArtOd
    End Sub

    ''' <summary>
    ''' Gathers the form's values and constructs PecEtikNov with this form as its first argument.
    ''' The object is not kept afterwards.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim Obraboten As Boolean = True
        Dim StrDatDodOd As String
        Dim StrDatDodDo As String
        Dim StrDatIzmOd As String
        Dim StrDatIzmDo As String
        Dim KojPrinter As String
        ' Osnovna is kept when none of the four titled price buttons is checked.
        Dim KojaCena As KojaCena = KojaCena.Osnovna
        Dim BrEt As Integer
        KojPrinter = cboPrinteri.Text.Trim

        ' A date range is passed only when its check box is cleared. Otherwise both strings stay
        ' Nothing.
        If Not chSite.Checked Then
            StrDatDodOd = ObjVoStr(txtDatDodOd.Value)
            StrDatDodDo = ObjVoStr(txtDatDodDo.Value)
        End If

        If Not chSite1.Checked Then
            StrDatIzmOd = ObjVoStr(txtDatIzmOd.Value)
            StrDatIzmDo = ObjVoStr(txtDatIzmDo.Value)
        End If

        If rbCenaNsl1.Checked = Obraboten Then
            KojaCena = KojaCena.DogCena
        ElseIf rbCenaNsl2.Checked = Obraboten Then
            KojaCena = KojaCena.MalCena
        ElseIf rbCenaNsl3.Checked = Obraboten Then
            KojaCena = KojaCena.GotCena
        ElseIf rbCenaSpe.Checked = Obraboten Then
            KojaCena = KojaCena.SpeCena
        End If

        ' ObjVoInt converts the count text. DrugoLoad starts it at "1".
        BrEt = ObjVoInt(txtBrEtik.Text)

        Dim Pec As New PecEtikNov(Me, BrEt, txtArtOd.Text, txtArtDo.Text, _
        txtKomint.Text, txtGr.Text, txtPodg.Text, _
        txtBrandOd.Text, txtTar.Text, StrDatDodOd, StrDatDodDo, _
        StrDatIzmOd, StrDatIzmDo, KojaCena, PatekaXML & ImeXML, KojPrinter, _
        "", "")
        ' Cleared only after PecEtikNov is constructed, so the Da set by cmdTest is in place
        ' during that call, and the next call starts with Ne.
        PecEtik.bTestEtiketa = DaNe.Ne

    End Sub

    ''' <summary>
    ''' Editing either added-date bound clears chSite, so the range is used without the user having
    ''' to untick the box.
    ''' </summary>
    Private Sub txtDatDodOd_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtDatDodOd.ValueChanged, txtDatDodDo.ValueChanged
        chSite.CheckState = 0
    End Sub

    ''' <summary>
    ''' Same rule for the changed-date range and chSite1.
    ''' </summary>
    Private Sub txtDatIzmOd_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtDatIzmOd.ValueChanged, txtDatIzmDo.ValueChanged
        chSite1.CheckState = 0
    End Sub

    Private Sub cmdXML_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdXML.Click
        ' After a successful save PromeniXML disposes the DataSet and clears oDS, so PodigniXML
        ' must follow to rebuild the grid from the saved file.
        PromeniXML()
        If IsNothing(oDS) Then PodigniXML()
    End Sub

    ''' <summary>
    ''' Fires both for the button losing the check and the one gaining it. Only the one gaining it
    ''' reloads, so each switch reads one file.
    ''' </summary>
    Private Sub OPT_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim Obraboten As Boolean = True
        Dim tekOPT As OpstRadioButton
        tekOPT = CType(sender, OpstRadioButton)
        If tekOPT.Checked = Obraboten Then
            ImeXML = tekOPT.Text.Trim & ".xml"
            PodigniXML()
        End If
    End Sub


    ''' <summary>
    ''' Replaces oDS with a new DataSet read from the chosen file and rebinds grd_Data. With no
    ''' layout chosen, it returns before touching oDS or the grid.
    ''' </summary>
    Private Sub PodigniXML()
        If ImeXML = "" Then Exit Sub
        If IsNothing(oDS) Then
            oDS = New DataSet
        Else
            oDS.Dispose()
            oDS = Nothing
            oDS = New DataSet
        End If

        Try
            ' On a read error a message is shown and no DataSet is kept, so nothing can be saved
            ' over the file.
            oDS.ReadXml((PatekaXML & ImeXML))
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            oDS.Dispose()
            oDS = Nothing
        End Try

        ' After a failed read oDS is Nothing, so the grid is left empty rather than showing the
        ' previous layout. Clearing the source first makes the grid drop its old bindings before
        ' it takes the new set.
        If IsNothing(grd_Data.DataSource) Then
            grd_Data.DataSource = oDS
        Else
            grd_Data.DataSource = Nothing
            grd_Data.DataSource = oDS
        End If

    End Sub


    ''' <summary>
    ''' Commits pending grid edits with AcceptChanges, then writes the whole DataSet back over the
    ''' file it was read from. It does nothing while oDS is Nothing.
    ''' </summary>
    Private Sub PromeniXML()
        If IsNothing(oDS) Then Exit Sub
        oDS.AcceptChanges()
        Try
            ' On a write error a message is shown and the DataSet is kept, so the edits stay in
            ' the grid.
            oDS.WriteXml((PatekaXML & ImeXML))
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Exit Sub
        End Try
        oDS.Dispose()
        oDS = Nothing
    End Sub


    ''' <summary>
    ''' Sets the test flag and runs the normal print path. IzvrsiPrikaz resets the flag once
    ''' PecEtikNov is constructed.
    ''' </summary>
    Private Sub cmdTest_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdTest.Click
        PecEtik.bTestEtiketa = DaNe.Da
        IzvrsiPrikaz()
    End Sub
End Class
