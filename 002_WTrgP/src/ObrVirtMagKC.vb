''' <summary>
''' Builds a parameter screen for order documents and, when run, either checks the commission
''' records of one document or lists orders through a report call. NacrtajEkran lays out the
''' controls, chaining each position off controls placed before it, and DrugoLoad then sets the
''' font, the width and the focus. IzvrsiObrabotka hands control to CistoKnizi, which picks the
''' action from the selected radio button. The commission check needs only the document number. The
''' listing gathers the checked order-type codes, the date range, the per-article choice and the
''' partner code into one call to IzvSMR.SMAnalNaracki.
''' </summary>
Public Class ObrVirtMagKC

    Private GreskaProv As New ErrorProvider 'vo sluchaj da ima error nekade, da ja narakja

    ''' <summary>
    ''' Read once per instance from the "vm_def_nanazad" parameter and used only as the number of
    ''' days back for the default start date.
    ''' </summary>
    Dim bDefNanazad As Integer = TekParam.ZemiInt("vm_def_nanazad")

    Dim lblDatDokOd As New Label
    ''' <summary>
    ''' These two fields are the document date range passed to the listing report; the start date's
    ''' default comes from bDefNanazad.
    ''' </summary>
    Dim txtDatDokOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblDatDokDo As New Label
    Dim txtDatDokDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Dim lblArtikli As New Label
    Dim WithEvents chArtikli As New OpstCheckBox

    Dim lblBrDok As New Label
    Dim WithEvents txtBrDok As New NumTextBox(True)
    Dim lblDatOd As New Label
    Dim WithEvents txtDatOd As New DatumTextBox

    Dim WithEvents txtDatDo As New DatumTextBox

    Dim lblKomint As New Label
    Dim lblImeKomint As New Label
    ''' <summary>
    ''' Its trimmed text is passed as the partner filter to the listing; lblImeKomint is handed to
    ''' it and placed to its right.
    ''' </summary>
    Dim WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKomint, Nothing)

    Dim grboxTek As New GroupBox
    ''' <summary>
    ''' Mutually exclusive choice of action read by CistoKnizi; the document list option is checked
    ''' by default in NacrtajEkran.
    ''' </summary>
    Dim WithEvents optKontrKomis As New OpstRadioButton
    Dim WithEvents optKontrListaDok As New OpstRadioButton
    Dim WithEvents optKontrAdmin As New OpstRadioButton

    Dim grboxTipoviNar As New GroupBox
    ''' <summary>
    ''' Each checked box adds its order code to the comma-separated list built by NapraviNizaTipNar.
    ''' </summary>
    Dim WithEvents optOrigNar As New OpstCheckBox
    Dim WithEvents optDopolna As New OpstCheckBox
    Dim WithEvents optKonsVirtMag As New OpstCheckBox
    Dim WithEvents optKonsFiliala As New OpstCheckBox
    Dim WithEvents optKonsPredPriem As New OpstCheckBox
    Dim WithEvents optKomisioniranje As New OpstCheckBox

    Dim WithEvents btnIzberiPredmet As New Button

    ''' <summary>
    ''' Used only to pick the code shown in each checkbox label; NapraviNizaTipNar repeats the same
    ''' codes as literals, so a code changed in DajSifraNar must also be changed there.
    ''' </summary>
    Private Enum VM_TipoviOperac
        OriginalnaNaracka
        Dopolna
        KonsolidiranoVirtMagacin
        KonsolidiranoFilijala
        PredPriem
        Komisioniranje
    End Enum

    ''' <summary>
    ''' Passes an empty string, the given option key and True to the base form before the designer
    ''' builds its controls.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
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
        OpstiPodatociForma("meni-rpopis", 430, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        DodPoleMe("broj-konsol-nar", 8, lblBrDok, txtBrDok)
        ' Appends a fixed text to the label and makes it 15 pixels taller so the longer caption
        ' fits.
        lblBrDok.Text &= " 101/22/" : lblBrDok.Height += 15
        NadoluTekMe(1) : ZavrsiNovBezGroup()

        Dim iSirPoleOpt As Integer = 260

        'grupa kontr-komis, kontr-po-dokum, kontr-admin
        NovGroupRadio(grboxTek, Me, "prazen")
        DodPoleRadio("kontr-komis", optKontrKomis) : optKontrKomis.Width = 200
        DodPoleRadio("kontr-po-dokum", optKontrListaDok) : optKontrListaDok.Checked = True : optKontrListaDok.Width = 200
        DodPoleRadio("kontr-admin", optKontrAdmin) : optKontrAdmin.Width = 200
        ZavrsiGroup(250)

        'grupa tipovi naracki
        NovGroupRadio(grboxTipoviNar, Me, "prazen")
        ' Reads grboxTek's bounds, so it must run after that group is finished; the type group
        ' sits 20 pixels to its right at the same top.
        grboxTipoviNar.Location = New Drawing.Point(grboxTek.Left + grboxTek.Width + 20, grboxTek.Top)

        ' AdjZ adds the code in brackets, so this label ends in "  (21)".
        DodPoleCheckBox("vm-orignar", optOrigNar) : optOrigNar.Width = iSirPoleOpt : optOrigNar.Text &= AdjZ(VM_TipoviOperac.OriginalnaNaracka)
        DodPoleCheckBox("vm-dopolna", optDopolna) : optDopolna.Text &= AdjZ(VM_TipoviOperac.Dopolna) : optDopolna.Width = iSirPoleOpt

        DodPoleCheckBox("vm-kons-virt", optKonsVirtMag) : optKonsVirtMag.Text &= AdjZ(VM_TipoviOperac.KonsolidiranoVirtMagacin) : optKonsVirtMag.Width = iSirPoleOpt
        DodPoleCheckBox("vm-kons-fil", optKonsFiliala) : optKonsFiliala.Text &= AdjZ(VM_TipoviOperac.KonsolidiranoFilijala) : optKonsFiliala.Width = iSirPoleOpt
        DodPoleCheckBox("vm-predpriem", optKonsPredPriem) : optKonsPredPriem.Text &= AdjZ(VM_TipoviOperac.PredPriem) : optKonsPredPriem.Width = iSirPoleOpt
        DodPoleCheckBox("vm-komisioniranje", optKomisioniranje) : optKomisioniranje.Text &= AdjZ(VM_TipoviOperac.Komisioniranje) : optKomisioniranje.Width = iSirPoleOpt

        ZavrsiGroup(300)

        NovBezGroup()
        DodPoleMe("m-datdok", 8, lblDatDokOd, txtDatDokOd)
        lblDatDokOd.Location = New Drawing.Point(grboxTipoviNar.Left + grboxTipoviNar.Width + 10, grboxTipoviNar.Top)
        txtDatDokOd.Location = New Drawing.Point(lblDatDokOd.Left + lblDatDokOd.Width + 2, lblDatDokOd.Top)
        ' With the parameter at 30, the start date is today minus 30 days; zero or a negative
        ' value falls back to today minus 45 days.
        If bDefNanazad > 0 Then
            txtDatDokOd.Value = Date.Today.AddDays(-bDefNanazad)
        Else
            txtDatDokOd.Value = Date.Today.AddDays(-45)
        End If

        DodPoleMe("prazen", 8, lblDatDokDo, txtDatDokDo) : lblDatDokDo.Location = New Drawing.Point(lblDatDokOd.Left, lblDatDokOd.Top + lblDatDokOd.Height + 3)
        ' The end date defaults to today and sits 3 pixels below the start date, aligned to the
        ' same left edge.
        txtDatDokDo.Location = New Drawing.Point(lblDatDokDo.Left + lblDatDokDo.Width + 2, lblDatDokDo.Top) : txtDatDokDo.Value = Date.Today

        DodPoleMe("p-po_art", 10, lblArtikli, chArtikli)
        lblArtikli.Location = New Drawing.Point(lblDatDokOd.Left, lblDatDokDo.Top + lblDatDokDo.Height + 3)
        chArtikli.Location = New Drawing.Point(lblArtikli.Left + lblArtikli.Width + 2, lblArtikli.Top)

        DodPoleOpisMe("m-dobavuvac", 6, lblKomint, txtKomint, lblImeKomint, 10)
        ' Stacked under the per-article checkbox, with the name label placed right after the code
        ' box.
        lblKomint.Location = New Drawing.Point(lblDatDokOd.Left, chArtikli.Top + chArtikli.Height + 3)
        txtKomint.Location = New Drawing.Point(lblKomint.Left + lblKomint.Width + 2, lblKomint.Top)
        lblImeKomint.Location = New Drawing.Point(txtKomint.Left + txtKomint.Width + 2, lblKomint.Top)

        NadoluTekMe(0.5) : ZavrsiNovBezGroup()

        DefContainer()
    End Sub

    ''' <summary>
    ''' Runs after the screen is drawn: it sets the message font, widens the form to 1100 and puts
    ''' the cursor on the document number.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Drawing.Font(TekProm.fontTekNum, 9)
        Me.Width = 1100
        txtDatOd.Value = DatVre.PrvDatumGod(Date.Today)

        Me.ActiveControl = txtBrDok
    End Sub

    Private Sub txtBrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Validated
        If Konv.TxtVoInt(txtBrDok.Text) < 1 Then
        End If
    End Sub

    ''' <summary>
    ''' Fixed form height for this screen.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 570

    End Function

    ''' <summary>
    ''' After the chosen action runs, focus returns to the document number so the next entry can be
    ''' typed at once.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()

        CistoKnizi()

        Me.ActiveControl = txtBrDok
    End Sub


    ''' <summary>
    ''' Messages are cleared before each run. Because the radio buttons are exclusive, only one
    ''' branch runs, and the admin flag is just whether the admin option is the selected one.
    ''' </summary>
    Private Sub CistoKnizi()
        TekstPoraki.Text = ""

        If optKontrKomis.Checked Then KontrKomisPoArt() : Exit Sub


        If optKontrListaDok.Checked OrElse optKontrAdmin.Checked Then PrikNaracki(optKontrAdmin.Checked) : Exit Sub
    End Sub

    ''' <summary>
    ''' Example: Dopolna gives "  (20)"; a value with no code would give "  ()".
    ''' </summary>
    Private Function AdjZ(ByVal wVMTipOperac As VM_TipoviOperac) As String
        Return "  (" & DajSifraNar(wVMTipOperac) & ")"
    End Function

    ''' <summary>
    ''' Maps each operation type to its order code; any value not listed returns an empty string.
    ''' </summary>
    Private Function DajSifraNar(ByVal wVMTipOperac As VM_TipoviOperac) As String
        If wVMTipOperac = VM_TipoviOperac.OriginalnaNaracka Then
            Return "21"
        End If
        If wVMTipOperac = VM_TipoviOperac.Dopolna Then
            Return "20"
        End If
        If wVMTipOperac = VM_TipoviOperac.KonsolidiranoVirtMagacin Then
            Return "22"
        End If
        If wVMTipOperac = VM_TipoviOperac.KonsolidiranoFilijala Then
            Return "23"
        End If
        If wVMTipOperac = VM_TipoviOperac.PredPriem Then
            Return "24"
        End If
        If wVMTipOperac = VM_TipoviOperac.Komisioniranje Then
            Return "26"
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Example: with the original order and commissioning boxes checked, the result is "21,26";
    ''' with none checked it is an empty string.
    ''' </summary>
    Private Function NapraviNizaTipNar() As String
        Dim sTekNar As String = ""
        If optOrigNar.Checked Then Dodaj1Nar("21", sTekNar)
        If optDopolna.Checked Then Dodaj1Nar("20", sTekNar)

        If optKonsVirtMag.Checked Then Dodaj1Nar("22", sTekNar)
        If optKonsFiliala.Checked Then Dodaj1Nar("23", sTekNar)
        If optKonsPredPriem.Checked Then Dodaj1Nar("24", sTekNar)
        If optKomisioniranje.Checked Then Dodaj1Nar("26", sTekNar)
        Return sTekNar
    End Function

    ''' <summary>
    ''' The number is taken as trimmed text; a value that converts to zero or less shows the
    ''' "VnBrDok" message and stops, and otherwise the text itself is passed on.
    ''' </summary>
    Private Sub KontrKomisPoArt()
        Dim sBrNar As String = txtBrDok.Text.Trim
        If Konv.ObjVoInt(sBrNar) <= 0 Then Msg.Por("VnBrDok") : Exit Sub
        IzvDM5.KontrKomis("G", sBrNar)
    End Sub

    ''' <summary>
    ''' Gathers the user's filters. Most other arguments of the report call are fixed values, and
    ''' wAdminOpc goes in as the last argument.
    ''' </summary>
    Private Sub PrikNaracki(ByVal wAdminOpc As Boolean)
        Dim sTekNar As String = NapraviNizaTipNar()

        Dim sPorUcesnik As String = ""
        Dim sUcesn As String = ""
        Dim sOperat As String = ""

        Dim dDatOd As Date = txtDatDokOd.Value
        Dim dDatDo As Date = txtDatDokDo.Value

        ' The per-article checkbox switches the report kind from the standard layout to the
        ' per-article one.
        Dim krRep As KakovReport = KakovReport.Standarden
        If chArtikli.Checked = True Then
            krRep = KakovReport.PoArtikl
        End If

        ' lista dokumenti

        IzvSMR.SMAnalNaracki("G", sTekNar, sPorUcesnik, sOperat, sUcesn, False, dDatOd, dDatDo, txtKomint.Text.Trim, VlezIzlez.Site, "", "", krRep, DaNe.Da, "", "", _
            Sostojba.Site, "", "", "", "", MaterUsl.Site, KakovReport.Standarden, "", "", DaNe.Ne, "", DaNe.Ne, Podreduvanje.Nema, True, Date.Today, Date.Today, "", "", "", "", "", "", "", "", _
            "", True, Date.Today, Date.Today, DaNe.Ne, DaNe.Ne, "", Sostojba.Site, "", wAdminOpc)

        Exit Sub
    End Sub


    ''' <summary>
    ''' Adds a comma only when the list already holds a code, so the list never starts with a
    ''' separator.
    ''' </summary>
    Private Sub Dodaj1Nar(ByVal wSifNar As String, ByRef wListaNar As String)
        If wListaNar <> "" Then wListaNar &= ","
        wListaNar &= wSifNar
    End Sub

End Class
