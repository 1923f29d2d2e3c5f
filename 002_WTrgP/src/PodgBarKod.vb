' Collects label-printing settings and a grid of barcode values on a PodgOpst-based form, then
' hands them to PecEtik for printing. NacrtajEkran builds the numeric fields, the printer list and
' the one-column grid lstBarKod. DrugoLoad fills default values and the list of installed
' printers. IzvrsiPrikaz first calls PolniStruktura to expand the grid rows into the shared
' BarKodovi array, then checks the settings, and only then constructs PecEtik. The Enter handlers
' keep bGridAktiven current, and MozePreviewNavig reads it.
Imports System.Drawing.Printing

Public Class PodgBarKod
    Inherits PodgOpst
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    ''' <summary>
    ''' True after focus last entered the grid editor txtBarKod, and False after it entered any of
    ''' the nine numeric fields; no other control changes it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private lblLMarg As New System.Windows.Forms.Label
    Private WithEvents txtLMarg As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblTMarg As New System.Windows.Forms.Label
    Private WithEvents txtTMarg As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblSirina As New System.Windows.Forms.Label
    Private WithEvents txtSirina As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblVisina As New System.Windows.Forms.Label
    Private WithEvents txtVisina As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblBrKopii As New System.Windows.Forms.Label
    Private WithEvents txtBrKopii As New NumTextBox("+0")
    Private lblBrEtikHor As New System.Windows.Forms.Label
    Private WithEvents txtBrEtikHor As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblBrEtikVert As New System.Windows.Forms.Label
    Private WithEvents txtBrEtikVert As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblEtikHorOff As New System.Windows.Forms.Label
    Private WithEvents txtEtikHorOff As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblEtikVertOff As New System.Windows.Forms.Label
    Private WithEvents txtEtikVertOff As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblPrinteri As New System.Windows.Forms.Label
    ''' <summary>
    ''' Filled in DrugoLoad with the names of the installed printers; the trimmed selected item is
    ''' the printer name that IzvrsiPrikaz requires and passes on.
    ''' </summary>
    Public lstPrinteri As New System.Windows.Forms.ListBox
    ''' <summary>
    ''' Editor control of the grid's only column "BarKod"; it is also added to pnlLev next to the
    ''' grid.
    ''' </summary>
    Private txtBarKod As New OpstTextBox
    Private WithEvents lstBarKod As NasLstEd
    ''' <summary>
    ''' Rebuilt by PolniStruktura on each IzvrsiPrikaz call, holding every non-blank grid value
    ''' repeated by the copy count.
    ''' </summary>
    Private BarKodovi() As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "PE^ATEWE NA ETIKETI"
    End Function
    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "PodgBarKod"
    End Function
    Protected Overrides Function DaliMozePrekin() As Boolean
        Return True
    End Function
    Protected Overrides Function DaliSamoPrinter() As Boolean
        Return True
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        Dim FontTabela As New System.Drawing.Font(TekProm.fontTekNum, 10)
        Dim FontTabTekst As New System.Drawing.Font(TekProm.fontTek, 10)
        OpstiPodatociForma("meni-zal_po_oe", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovBezGroup()
        NadoluTekMe(6)

        DodPoleMe("p-koordinati", 4, lblLMarg, txtLMarg)
        DodPoleMeDesnoTxt(1, 4, lblLMarg, txtTMarg)

        DodPoleMe("p-sirina_bar", 4, lblSirina, txtSirina)
        DodPoleMe("p-visina_bar", 4, lblVisina, txtVisina)
        NadoluTekMe(0.5)
        DodPoleMe("p-bretik_hor", 4, lblBrEtikHor, txtBrEtikHor)
        DodPoleMe("p-etik_horoff", 4, lblEtikHorOff, txtEtikHorOff)
        NadoluTekMe(0.5)
        DodPoleMe("p-bretik_vert", 4, lblBrEtikVert, txtBrEtikVert)
        DodPoleMe("p-etik_vertoff", 4, lblEtikVertOff, txtEtikVertOff)
        NadoluTekMe(1.2)
        DodPoleMe("p-br_kopii", 5, lblBrKopii, txtBrKopii)
        DodPoleMe("p-etik_printer", 12, lblPrinteri, lstPrinteri)
        ZavrsiNovBezGroup()

        ' Created here rather than at the declaration, so the WithEvents hookup takes effect when
        ' the grid is assigned.
        lstBarKod = New NasLstEd("lpop", 30, 30, 220, 150, Nothing, True, FontTabela, New System.Drawing.Font(TekProm.fontTekLat, 9))
        With lstBarKod
            .PocniCrtanje()
            .DodajKolona("BarKod", resTek.GetStrRob("meni-bark"), txtBarKod, 200, False, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(New NasLstEd.PromenaNaRed(AddressOf OdiVoNovRed))
            ' Called inside the With block, before .Pocni, so the Enter handlers are attached
            ' while the grid is still being set up.
            DodajHandleri()

            .Pocni()
        End With
        lstBarKod.MozeBrisenjeRed = True
        pnlLev.Controls.AddRange(New System.Windows.Forms.Control() {lstBarKod, txtBarKod})

        NovContainer(pnlDesen)
        DefContainer()

    End Sub
    ''' <summary>
    ''' The nine numeric fields share Pole_Enter and only txtBarKod uses Pole_Enter1; lstPrinteri
    ''' has no handler, so entering it leaves bGridAktiven as it was.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtBarKod.Enter, AddressOf Pole_Enter1
        AddHandler txtLMarg.Enter, AddressOf Pole_Enter
        AddHandler txtTMarg.Enter, AddressOf Pole_Enter
        AddHandler txtSirina.Enter, AddressOf Pole_Enter
        AddHandler txtVisina.Enter, AddressOf Pole_Enter
        AddHandler txtBrEtikHor.Enter, AddressOf Pole_Enter
        AddHandler txtBrEtikVert.Enter, AddressOf Pole_Enter
        AddHandler txtEtikHorOff.Enter, AddressOf Pole_Enter
        AddHandler txtEtikVertOff.Enter, AddressOf Pole_Enter
        AddHandler txtBrKopii.Enter, AddressOf Pole_Enter
    End Sub
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = True
    End Sub


    ''' <summary>
    ''' Returns the opposite of bGridAktiven, so it reports False while the grid editor was the last
    ''' tracked control entered.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns True for every row and does not use OdRed.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Defaults are 1 copy, zero margins, width 1, height 20, a 1 by 1 label layout and zero
    ''' offsets; with both counts at 1, the offset checks in IzvrsiPrikaz pass without further
    ''' input.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Dim i As Integer
        Dim ePryOpis As String
        Me.ActiveControl = txtLMarg
        txtBrKopii.Text = "1"
        txtLMarg.Text = "0"
        txtTMarg.Text = "0"
        txtSirina.Text = "1"
        txtVisina.Text = "20"
        txtBrEtikHor.Text = "1"
        txtBrEtikVert.Text = "1"
        txtEtikHorOff.Text = "0"
        txtEtikVertOff.Text = "0"

        ' Image.FromFile throws if printers2.ico is not found under PatekaExe.
        cmdPrikazi.Image = Image.FromFile(PatekaExe & "printers2.ico")
        cmdPrikazi.Text = resTek.GetStrRob("p-pecati")

        ' Every output-target button is hidden, leaving cmdPrikazi, relabelled for printing, as
        ' the way to run IzvrsiPrikaz.
        btnEkran.Visible = False
        btnPreview.Visible = False
        btnPrint.Visible = False
        btnTxt.Visible = False
        btnXLS.Visible = False


        cmdUserPref.Top += 60
        grpKadePrikazi.Text = ""
        lstPrinteri.Width = 230
        lstPrinteri.Height = 25
        lstPrinteri.Font = New System.Drawing.Font(TekProm.fontTekNum, 10)
        Dim Printeri As New PrintDocument
        i = 0
        ePryOpis = ""
        ' Adds each installed printer name in the order InstalledPrinters returns it; with no
        ' printers installed the list stays empty, and IzvrsiPrikaz then stops at the printer
        ' check.
        For i = 0 To PrinterSettings.InstalledPrinters.Count - 1
            ePryOpis = PrinterSettings.InstalledPrinters.Item(i)
            lstPrinteri.Items.Add(ePryOpis)
        Next
        Printeri = Nothing
        IminjataPostavi()

    End Sub

    ''' <summary>
    ''' Gives the numeric fields fixed Name values; lstPrinteri and txtBarKod are not named here.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtLMarg.Name = "tLMarg"
        txtTMarg.Name = "tTMarg"
        txtSirina.Name = "tSirina"
        txtVisina.Name = "tVisina"
        txtBrEtikHor.Name = "tBrEtikHor"
        txtBrEtikVert.Name = "tBrEtikVert"
        txtEtikHorOff.Name = "tEtikHorOff"
        txtEtikVertOff.Name = "tEtikVertOff"
        txtBrKopii.Name = "tBrKopii"
    End Sub


    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtLMarg
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.8)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        PolniStruktura()

        ' PolniStruktura has already run, so BarKodovi is filled even when this check or the next
        ' ones stop the print.
        If Konv.ObjVoStr(lstPrinteri.SelectedItem).Trim = "" Then
            Msg.Por("OdbPec")
            Exit Sub
        End If
        ' Several labels across need a horizontal offset of at least 1; for example 3 across with
        ' offset 0 shows VnHorRast and stops.
        If Konv.ObjVoInt(txtBrEtikHor.Text) > 1 AndAlso Konv.ObjVoInt(txtEtikHorOff.Text) < 1 Then
            Msg.Por("VnHorRast")
            Exit Sub
        End If
        If Konv.ObjVoInt(txtBrEtikVert.Text) > 1 AndAlso Konv.ObjVoInt(txtEtikVertOff.Text) < 1 Then
            Msg.Por("VnVertRast")
            Exit Sub
        End If
        ' Margins and counts are passed as integers, while sizes and offsets are passed as Single;
        ' BarKodovi may be empty when no row has a value.
        Dim PecEtikNabav As New PecEtik(Me, Konv.ObjVoInt(txtLMarg.Text), Konv.ObjVoInt(txtTMarg.Text), Konv.TxtVoSingle(txtSirina.Text), Konv.TxtVoSingle(txtVisina.Text), BarKodovi, Konv.ObjVoStr(lstPrinteri.SelectedItem).Trim, Konv.ObjVoInt(txtBrEtikHor.Text), Konv.ObjVoInt(txtBrEtikVert.Text), Konv.TxtVoSingle(txtEtikHorOff.Text), Konv.TxtVoSingle(txtEtikVertOff.Text))

    End Sub

    Private Function PolniStruktura() As Boolean
        Dim BrKoli As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim sGreska As String = ""
        Dim bImaGreska As Boolean

        BrKoli = Konv.ObjVoInt(txtBrKopii.Text)

        ' Starting from an empty array keeps values from an earlier run out of the result; the
        ' early exit leaves it empty when the grid has no rows.
        ReDim BarKodovi(-1)
        If lstBarKod.BrojNaRedici - 1 < 0 Then
            Exit Function
        End If
        ' k is the index of the last filled slot, so -1 means nothing has been stored yet.
        k = -1
        For i = 0 To lstBarKod.BrojNaRedici - 1
            ' Pole takes a 1-based row number, so the 0-based loop index is shifted by one; blank
            ' rows are skipped.
            If lstBarKod.Pole("BarKod", i + 1).Trim = "" Then
                GoTo Nastavi
            End If

            ' Rows "A", "" and "B" with 2 copies give A, A, B, B; with a copy count of 0 or less
            ' the inner loop never runs and the array stays empty.
            For j = 1 To BrKoli
                k += 1
                ' The array grows by one slot per stored value and keeps its earlier entries.
                ReDim Preserve BarKodovi(k)
                BarKodovi(k) = lstBarKod.Pole("BarKod", i + 1).Trim
            Next
Nastavi:
        Next

        Return bImaGreska
    End Function
End Class
