' Sets up a screen for a stock listing over an org unit or group, date, colour, size, article
' range and subgroup, which either runs a report or prints labels. NacrtajEkran lays out the
' controls and adds one radio button for each XML template in PatekaXML. DrugoLoad then fills in
' the defaults. Whichever template button is checked, OPT_CheckedChanged copies its name into
' ImeXML. IzvrsiPrikaz reads the options and, depending on chPecEtik, either builds PecEtik2 with
' that template name or calls IzvMater.ZalArtPelveLin.
Partial Public Class PodgZalPoPelveLin

    ''' <summary>
    ''' Shared by every instance of the screen, and read only while drawing the template group; if
    ''' the folder is missing, no template buttons are created.
    ''' </summary>
    Dim Shared PatekaXML As String = "C:\ib\Etiketi\"
    ''' <summary>
    ''' This belongs to each instance of the screen and holds the chosen label template name
    ''' without its extension. It stays empty while the folder has no template.
    ''' </summary>
    Dim ImeXML As String = ""

    ''' <summary>
    ''' file and FI are class fields, but they serve only as loop variables in NacrtajEkran, so
    ''' after drawing they hold the last file scanned.
    ''' </summary>
    Dim file As String
    Dim FI As System.IO.FileInfo

    ''' <summary>
    ''' AktMoznost goes to the base constructor together with an empty string and True, and only
    ''' then are the designer controls created.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub
    ''' <summary>
    ''' The result is modPrv.ImeNaUserot with "ZalPoPelveLin" appended, so a value of "X" gives
    ''' "XZalPoPelveLin".
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        Return modPrv.ImeNaUserot + "ZalPoPelveLin"
    End Function


#Region " Glavna Nacrtaj Ekran "

    ''' <summary>
    ''' Controls are placed in the order they are added, between paired Nov.../Zavrsi... calls, so
    ''' moving a line changes its position on the screen.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-zal_po_oe", 750, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleMe("prazen", 17, lblNaDatum, chNaDatum)
        DodPoleMe("datum", 10, lblDatum, txtDatum)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        NadoluTekMe(1)
        DodPoleOpisMe("boja", 5, lblSifBoja, txtSifBoja, lblImeBoja, 30)
        DodPoleOpisMe("m-velicina", 5, lblSifVel, txtSifVel, lblImeVel, 30)

        ZavrsiNovBezGroup()

        NovGroupRadio(grboxKoiArt, pnlLev, "prazen")
        DodPoleRadio("m-za_site", optSite)
        DodPoleRadio("p-nenula", optNeNula)
        DodPoleRadio("p-basnula", optNula)
        DodPoleRadio("p-poz", optPoz)
        DodPoleRadio("p-neg", optNeg)
        ZavrsiGroupRadio(190)

        NovContainer(pnlDesen)
        NovGroupRadio(grboxKojaEtiketa, pnlDesen, "p-pecati")
        ' Redica starts at -1, so the first XML file found brings it to 0, and only that button is
        ' checked.
        Dim Redica As Integer = -1
        If System.IO.Directory.Exists(PatekaXML) Then
        For Each file In System.IO.Directory.GetFiles(PatekaXML)
            FI = New System.IO.FileInfo(file)
            ' The extension check ignores case, so a file ending in ".XML" also gets a button.
            If String.Equals(FI.Extension, ".xml", StringComparison.OrdinalIgnoreCase) Then
                Redica = Redica + 1
                opt = New OpstRadioButton
                DodPoleRadio("prazen", opt)
                ' Every ".xml" in the name is removed regardless of case, so "Cena.XML" becomes
                ' "Cena"; the result serves as both the caption and the control Name.
                opt.Text = Replace(FI.Name, ".xml", "", 1, -1, CompareMethod.Text)
                opt.Name = opt.Text
                AddHandler opt.CheckedChanged, AddressOf OPT_CheckedChanged
                If Redica = 0 Then
                    opt.Checked = True
                End If
            End If
        Next
        End If
        ZavrsiGroupRadio(190)

        NovBezGroup()
        NadoluTekMe(1)
        DodPoleMe("prazen", 17, lblPecEtik, chPecEtik)
        DodPoleMe("prazen", 17, lblKolicPoZaliha, chKolicPoZaliha)

        DodPoleMe("p-br_lab", 5, lblBrEtik, txtBrEtik)

        NadoluTekMe(1)
        DodPoleOpisMe("p-art_od", 10, lblArtOd, txtArtOd, lblImeArtOd, 10)
        DodPoleOpisMe("p-art_do", 10, lblArtDo, txtArtDo, lblImeArtdo, 10)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)

        ZavrsiNovBezGroup()

        DefContainer()

    End Sub

#End Region


    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtOrgEd

        ' A forced org unit is written in, and both org fields are locked. Otherwise the first
        ' non-empty value among DefOrg and DefGrOrg is used, and "1" is the last fallback.
        If Zemi.OgraniciSamoNaOrgedIzv <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = True
            txtGOrgEd.ReadOnly = True
        Else
            If TekParam.DefOrg <> "" Then
                txtOrgEd.Text = TekParam.DefOrg
            ElseIf TekParam.DefGrOrg <> "" Then
                txtGOrgEd.Text = TekParam.DefGrOrg
            Else
                txtOrgEd.Text = "1"
            End If
        End If
        optNeNula.Checked = True
        chDanok.Checked = True
        chDanok.Text = resTek.GetStrRob("mp-So_danok")
        chNaDatum.Text = resTek.GetStrRob("p-ceni_na_datum")
        ' The date controls start hidden and appear only through chNaDatum_CheckStateChanged.
        txtDatum.Visible = False
        lblDatum.Visible = False

        rbKatal.Font = New Font(Tekprom.fontTek, 10)
        rbKatal.Checked = True

        rbCenaNsl1.Font = New Font(Tekprom.fontTek, 10)
        rbCenaNsl1.Text = TekParam.CenaNaslov1
        rbCenaNsl2.Font = New Font(Tekprom.fontTek, 10)
        rbCenaNsl2.Text = TekParam.CenaNaslov2
        rbCenaNsl3.Font = New Font(Tekprom.fontTek, 10)
        rbCenaNsl3.Text = TekParam.CenaNaslov3
        rbCenaSpe.Font = New Font(Tekprom.fontTek, 10)
        rbCenaSpe.Text = TekParam.CenaNaslovSpe

        chPecEtik.Text = resTek.GetStrRob("p-pec_etik")
        chKolicPoZaliha.Text = resTek.GetStrRob("p-etik_pozal")
        txtBrEtik.Text = "1"

        ' Gives the fixed controls short Name values. The template buttons keep the names they
        ' received in NacrtajEkran.
        IminjataPostavi()

        'Ako ne smee da gleda nabavni ceni sokrij ja opcijata
        '-------------------
        If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
            rbNabCena.Checked = False
            rbNabCena.Visible = False
        End If
    End Sub

    Protected Overrides Sub DrugoLoadPoUserPref()
    End Sub

    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        chDanok.Name = "cDanok"
        optSite.Name = "oSite"
        optNeNula.Name = "oNeNula"
        optNula.Name = "oNula"
        optPoz.Name = "oPoz"
        optNeg.Name = "oNeg"

        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtPodg.Name = "tPodg"

        chNaDatum.Name = "cNaDatum"

        rbKatal.Name = "oKatal"
        rbNPSCena.Name = "oNPSCena"
        rbNabCena.Name = "oNabCena"
        rbPoslNab.Name = "oPoslNab"
        rbCenaNsl1.Name = "oCenaNsl1"
        rbCenaNsl2.Name = "oCenaNsl2"
        rbCenaNsl3.Name = "oCenaNsl3"
        rbCenaSpe.Name = "oCenaSpe"
        grboxKojaCena.Name = "gKojaCena"

        txtSifBoja.Name = "tSifBoja"
        txtSifVel.Name = "tSifVel"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtGOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()

        ' fal is True, so every "= fal" test below means "is checked".
        Dim fal As Boolean = True
        Dim NaDatum As String = ""
        Dim KojaCena As KojaCena = KojaCena.Osnovna
        Dim KojaZal As KojaZaliha
        Dim KolicPoZal As DaNe = DaNe.Ne
        Dim pprim As String = "Katalo{ka"
        Dim VoErp As String = "N"
        Dim LoPp As String = "D"
        Dim SoPp As String = "D"
        Dim VoExc2k As String = "D"
        Dim Rang As String = "D"
        Dim Danok As DaNe = DaNe.Da

        If chDanok.CheckState = CheckState.Unchecked Then
            Danok = DaNe.Ne
        End If
        ' The first checked button wins, in this order; when none of the first four is checked,
        ' Negativni is used.
        If optSite.Checked = fal Then
            KojaZal = KojaZaliha.Site
        ElseIf optNeNula.Checked = fal Then
            KojaZal = KojaZaliha.NeNula
        ElseIf optPoz.Checked = fal Then
            KojaZal = KojaZaliha.Pozitivni
        ElseIf optNula.Checked = fal Then
            KojaZal = KojaZaliha.Nula
        Else
            KojaZal = KojaZaliha.Negativni
        End If

        If rbNabCena.Checked = fal Then
            KojaCena = KojaCena.NNabCena
        ElseIf rbPoslNab.Checked = fal Then
            KojaCena = KojaCena.NabCena
        ElseIf rbCenaNsl1.Checked = fal Then
            KojaCena = KojaCena.DogCena
        ElseIf rbCenaNsl2.Checked = fal Then
            KojaCena = KojaCena.MalCena
        ElseIf rbCenaNsl3.Checked = fal Then
            KojaCena = KojaCena.GotCena
        ElseIf rbCenaSpe.Checked = fal Then
            KojaCena = KojaCena.SpeCena
        End If

        ' NaDatum stays an empty string unless a date is requested, and then it holds the date's
        ' ToString text.
        If chNaDatum.Checked = fal Then
            NaDatum = txtDatum.Value.ToString
        End If

        If chKolicPoZaliha.Checked = fal Then
            KolicPoZal = DaNe.Da
        End If

        ' Building PecEtik2 is the whole label action here. It receives the template chosen in
        ' ImeXML, the stock filter and the label count, which Konv.ObjVoInt converts from
        ' txtBrEtik.
        If chPecEtik.Checked = fal Then
            Dim Etiketi As New PecEtik2(Me, KolicPoZal, _
                ImeXML, txtOrgEd.Text, txtGOrgEd.Text, NaDatum, txtArtOd.Text, txtArtDo.Text, txtPodg.Text, KojaZal, _
                txtSifBoja.Text, txtSifVel.Text, Konv.ObjVoInt(txtBrEtik.Text))
        Else
            ' Without label printing, the same filters go to IzvMater.ZalArtPelveLin along with
            ' KadeIzv.
            IzvMater.ZalArtPelveLin(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, NaDatum, txtArtOd.Text, txtArtDo.Text, txtPodg.Text, _
                KojaZal, txtSifBoja.Text, txtSifVel.Text)
        End If

    End Sub
    ''' <summary>
    ''' This handler and the next keep the org unit and the org group mutually exclusive, so
    ''' whichever field was validated last clears the other. Here the text is trimmed first, so
    ''' spaces alone do not clear the group; the group check below does not trim.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim() <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Checking the box also shows grboxKojaCena, but unchecking hides only the date controls and
    ''' leaves that group visible.
    ''' </summary>
    Private Sub chNaDatum_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chNaDatum.CheckStateChanged
        If chNaDatum.CheckState = CheckState.Checked Then
            txtDatum.Visible = True
            lblDatum.Visible = True
            grboxKojaCena.Visible = True
        Else
            txtDatum.Visible = False
            lblDatum.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' CheckedChanged is raised for the button losing the check as well as the one gaining it, so
    ''' only a checked sender updates ImeXML, with its caption trimmed.
    ''' </summary>
    Private Sub OPT_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim fal As Boolean = True
        Dim rbTmp As OpstRadioButton = CType(sender, OpstRadioButton)
        If rbTmp.Checked = fal Then
            ImeXML = rbTmp.Text.Trim
        End If
    End Sub

#Region " Meni "
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-pregorg", "a-pregart", "a-kartart", "a-pregtipdok", "a-analmatdok", "a-ispfakt", "a-kalk", _
                             "h-F8p", "h-F11", "h-F12"}
    End Function

#End Region

End Class
