' Builds and runs a parameter screen for price reports by client. Its layout and its report call
' both depend on the mode string sKojIzv, which is "P", "I", "K", "C" or any other value.
' NacrtajEkran places fields in the left and right panels by mode. DrugoLoad then sets defaults
' and hides the date, rate and grid controls, and the CheckedChanged handlers show them again when
' the matching option is chosen. IzvrsiPrikaz reads the fields and options and passes them to one
' of four report calls in IzvEdnost or IzvMater. KojIzv must be set before the screen is drawn,
' because drawing, loading and the menu all branch on sKojIzv.
Imports Microsoft.VisualBasic
Imports System
Imports BaznaKomponenta

Partial Public Class PodgCenPoKomint
    Inherits PodgOpst

    Private GreskaProv As New ErrorProvider()
    ''' <summary>
    ''' Read once, trimmed, when the form is constructed; if it is not empty, DrugoLoad copies it
    ''' into txtArtDo as the default upper article bound.
    ''' </summary>
    Private StoricMaxSifArt As String = TekParam.StoricMaxSifArt.Trim
    Private lblArt As New Label
    Private lblImeArt As New Label
    ''' <summary>
    ''' Each TugaSifra gets a lookup name, a length and the label shown next to it.
    ''' </summary>
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblKomDo As New Label
    Private lblImeKomDo As New Label
    Private WithEvents txtKomDo As New TugaSifra("Komint", 6, lblImeKomDo, Nothing)
    Private lblGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New Label
    Private lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox
    Private grboxSelect As New GroupBox
    Private WithEvents optRedoven As New OpstRadioButton
    Private WithEvents optSpec As New OpstRadioButton
    Private WithEvents optPrikTez As New OpstRadioButton
    Private WithEvents optIzmCenovnici As New OpstRadioButton
    Private grboxOpt As New GroupBox
    Private lblImeTar As New Label
    Private lblTar As New Label
    Private WithEvents txtTar As New TugaSifra("Tarifi", 3, lblImeTar, Nothing, True)
    Private lblBrands As New Label
    Private lblImeBrand As New Label
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
    Private lblSifZbiren As New Label
    Private lblImeSifZbiren As New Label
    Private WithEvents txtSifZbiren As New TugaSifra("DrgPodel1", 4, lblImeSifZbiren, Nothing, True)
    Private lblKojCen As New Label
    Private WithEvents txtKojCen As New OpstTextBox
    Private lblKurs As New Label
    Private WithEvents txtKurs As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox
    Private lblDob As New Label
    Private lblImeDob As New Label
    Private WithEvents txtDob As New TugaSifra("Komint", 6, lblImeDob, Nothing)
    Private WithEvents chPrikBarKod As New OpstCheckBox
    Private lblDatOd As New Label
    Private lblDatDo As New Label
    Private WithEvents txtDatOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblch As New Label
    Private chSite As New OpstCheckBox
    Private grBoxJazik As New GroupBox
    Private WithEvents chMak As New OpstCheckBox
    Private WithEvents chEng As New OpstCheckBox
    Private WithEvents chSrp As New OpstCheckBox
    Private lblSporedba As New Label
    Private WithEvents optSporedba As New OpstRadioButton ' Preglednikot ima izbirano i 2 komintenti
    ''' <summary>
    ''' Comma-separated list of quoted client codes built by PolniKom for the comparison report; it
    ''' is emptied in DrugoLoad and before every other kind of run.
    ''' </summary>
    Private KoiKomint As String = ""
    ''' <summary>
    ''' True once the grid's code editor txtSifKom has been entered; MozePreviewNavig refuses
    ''' preview navigation while it is set, and Pole_Enter clears it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private txtImeKom As New OpstTextBox
    ''' <summary>
    ''' txtSifKom and txtImeKom serve as the cell editors for the two columns of lstKom.
    ''' </summary>
    Private WithEvents txtSifKom As New TugaSifra("Komint", 6, txtImeKom, Nothing)
    Private WithEvents lstKom As NasLstEd
    ''' <summary>
    ''' Besides the values in the comment, "K" and "C" select the combined report, and any other
    ''' value selects the layout with a client range and lstPodr at the top.
    ''' </summary>
    Private sKojIzv As String   'P-..cenovnik, I-vo Izvedeni fakt

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
    End Function

    Protected Overrides Function ImeInterno() As String
        ' The name joins the user name, the mode and a fixed suffix; for user "ab" in mode "P" it
        ' gives "abPCenPoKomint".
        Return modPrv.ImeNaUserot & sKojIzv & "CenPoKomint"
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-zal_po_oe", 750, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        Dim fontTekNum As New System.Drawing.Font(TekProm.fontTekNum, 10)
        Dim fontTek As New System.Drawing.Font(TekProm.fontTek, 10)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
        If sKojIzv <> "P" AndAlso sKojIzv <> "I" AndAlso sKojIzv <> "K" Then
            DodPoleOpisMe("do", 6, lblKomDo, txtKomDo, lblImeKomDo, 10)
        End If
        ' I, K and C skip a row where the other modes place the price-list field txtKojCen.
        If sKojIzv = "I" OrElse sKojIzv = "K" OrElse sKojIzv = "C" Then
            NadoluTekMe(1)
        Else
            DodPoleMe("Cenovnik", 2, lblKojCen, txtKojCen)
        End If

        If sKojIzv <> "P" AndAlso sKojIzv <> "I" AndAlso sKojIzv <> "K" AndAlso sKojIzv <> "C" Then
            DodPoleMe("p-podr", 10, lblPodr, lstPodr)
        ElseIf sKojIzv <> "K" AndAlso sKojIzv <> "C" Then
            DodPoleOpisMe("m-dobavuvac", 6, lblDob, txtDob, lblImeDob, 10)
        End If

        ZavrsiNovBezGroup()

        ' The article filters are placed only in P and I. In K and C their current values,
        ' including the defaults set in DrugoLoad, are still passed to the report.
        If sKojIzv = "P" OrElse sKojIzv = "I" Then
            NovGroup(grboxSelect, pnlLev, "meni-art")
            DodPoleOpis("od", 6, lblArt, txtArtOd, lblImeArt, 10)
            DodPoleOpis("do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
            DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)

            DodPoleOpis(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
            DodPoleOpis("zbbrand", 6, lblSifZbiren, txtSifZbiren, lblImeSifZbiren, 10)
            DodPoleOpis("tarifa", 3, lblTar, txtTar, lblImeTar, 10)

            DodPole("Lokacija", 10, lblLok, txtLok)
            txtLok.Font = New Font(TekProm.fontTekNum, txtLok.Font.Size, FontStyle.Regular)

            ' Mode P places the rate field and the sort list inside the article group instead of
            ' at the top.
            If sKojIzv = "P" Then
                DodPole("m-kurs", 6, lblKurs, txtKurs)
                DodPole("p-podr", 10, lblPodr, lstPodr)
            End If
            ZavrsiGroup(390)
            If sKojIzv = "P" Then
                NovGroupRadio(grboxOpt, pnlLev, "prazen")
                DodPoleRadio("p-standard", optRedoven)
                DodPoleRadio("p-specijalen", optSpec)
                DodPoleRadio("p-prik_tez", optPrikTez)
                DodPoleCheckBox("p-prik_barkod", chPrikBarKod)
                DodPoleRadio("p-izm_cenovnici", optIzmCenovnici)
                DodPoleRadio("p-pregl_sporedba", optSporedba)
                ' Checking optRedoven by default leaves KakovRep at Standarden in IzvrsiPrikaz
                ' unless another option is chosen.
                optRedoven.Checked = True
                ZavrsiGroupCheckBox(190)
            End If
        End If

        NovContainer(pnlDesen)
        NovBezGroup()
        ' The date range and the "all" check box are always created, but DrugoLoad hides them
        ' until optIzmCenovnici is checked.
        DodPoleMe("dat_izm", 8, lblDatOd, txtDatOd)
        DodPoleMeDesnoTxt(1, 8, lblDatOd, txtDatDo)
        DodPoleMe("prazen", 9, lblch, chSite)

        ZavrsiNovBezGroup()


        ' The language boxes are shown only when this parameter is "D"; otherwise none can be
        ' checked and MakEngSrp gets no value in IzvrsiPrikaz.
        If TekParam.CenovnikDomasen = "D" Then
            NovGroupCheckBox(grBoxJazik, pnlDesen, "")
            DodPoleCheckBox("p-makedonski", chMak)
            DodPoleCheckBox("p-eng", chEng)
            DodPoleCheckBox("p-srpski", chSrp)
            ZavrsiGroupCheckBox(190)
        End If

        ' lstKom exists only in mode P, so every later use of it sits behind a mode-P check or
        ' behind optSporedba, which is also placed only in P.
        If sKojIzv = "P" Then   'P-..ima izbirano i 2 komintenti
            lstKom = New NasLstEd("lpop", 10, 320, 385, 200, Nothing, True, fontTekNum, fontTek)
            With lstKom
                .PocniCrtanje()
                .DodajKolona("Sifra", resTek.GetStrRob("Sifra"), txtSifKom, 60, False, Nothing)
                .DodajKolona("Ime", resTek.GetStrRob("Ime"), txtImeKom, 260, True, Nothing)
                .DodajRedica()
                .ZavrsiCrtanje()
                ' OdiVoNovRed always returns True, so moving to a new grid row is never refused.
                .PostaviCallBackRutini(AddressOf OdiVoNovRed)
                DodajHandleri()
                .Pocni()
            End With
            lstKom.MozeBrisenjeRed = True
            ' The editors are added to the panel alongside the grid so that the grid can position
            ' them over its cells.
            pnlDesen.Controls.AddRange(New Control() {lstKom, txtSifKom, txtImeKom})
        End If

        DefContainer()

    End Sub

    Private Sub DodajHandleri()
        AddHandler txtSifKom.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven = True Then
            Return False
        End If
        Return True
    End Function

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Runs after NacrtajEkran, so all controls for the mode already exist. The start date defaults
    ''' to the first day of the current month.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtKom
        chSite.Text = resTek.GetStrRob("p-check")
        txtDatOd.Value = DatVre.PrvDatumMesec(Now)
        lblDatOd.Visible = False
        lblDatDo.Visible = False
        txtDatOd.Visible = False
        txtDatDo.Visible = False
        chSite.Visible = False

        If StoricMaxSifArt <> "" Then
            txtArtDo.Text = StoricMaxSifArt
        End If
        ' The "od" text is added to the client label only in the layout that also has the "do"
        ' field.
        If sKojIzv <> "P" AndAlso sKojIzv <> "I" AndAlso sKojIzv <> "K" Then
            lblKom.Text += Space(17) & resTek.GetStrRob("od")
        End If
        lblKomDo.TextAlign = ContentAlignment.MiddleRight
        txtKojCen.MaxLength = 1
        UnvFunkcii.PostaviDefSifBrand(txtBrandOd)

        ' These offsets and the placement to the right of grpKadePrikazi run in every mode, even
        ' when the groups were not placed.
        grboxSelect.Top = grboxSelect.Top - 15
        grboxOpt.Top = grboxOpt.Top - 35

        grboxOpt.Left = grpKadePrikazi.Left + grpKadePrikazi.Width + 10

        ' A hidden rate of "1" makes Konv.ObjVoDec pass 1 to the report calls unless optPrikTez
        ' shows the field and the user changes it.
        txtKurs.Text = "1"
        lblKurs.Visible = False
        txtKurs.Visible = False

        If sKojIzv = "K" OrElse sKojIzv = "C" Then
            SamoEkran_i_Def()
        End If
        KoiKomint = ""
        If sKojIzv = "P" Then
            ' The comparison grid stays hidden until optSporedba is checked.
            lstKom.Visible = False
        End If
        PopolniListi()
        IminjataPostavi()
    End Sub

    ''' <summary>
    ''' Gives the input controls fixed short names; chSrp and optSporedba are not renamed here.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtKom.Name = "tKom"
        txtKomDo.Name = "tKomDo"
        txtKojCen.Name = "tKojCen"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtGr.Name = "tGr"
        txtPodg.Name = "tPodg"
        txtBrandOd.Name = "tBrandOd"
        txtSifZbiren.Name = "tSifZbiren"
        txtTar.Name = "tTar"
        txtLok.Name = "tLok"
        txtKurs.Name = "tKurs"
        optRedoven.Name = "oRedoven"
        optSpec.Name = "oSpec"
        optPrikTez.Name = "oPrikTez"
        lstPodr.Name = "olbPodr"
        txtDob.Name = "tDob"
        chPrikBarKod.Name = "cPrikBarKod"
        optIzmCenovnici.Name = "oIzmCenovnici"
        chMak.Name = "cMak"
        chEng.Name = "cEng"
    End Sub

    ''' <summary>
    ''' The order of the two entries matters, because IzvrsiPrikaz treats index 1 as sort by name
    ''' and any other index as sort by code.
    ''' </summary>
    Private Sub PopolniListi()
        Dim lstProbeArr As New ArrayList
        lstPodr.Font = New Font(TekProm.fontTekNum, 9)
        With lstProbeArr
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), "artikli"))
            .Add(New ArrListBox(resTek.GetStrRob("Ime"), "ime"))
        End With
        With lstPodr
            .DataSource = lstProbeArr
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With

    End Sub

    ''' <summary>
    ''' After a confirmation, focus returns to the client field, and in mode P the comparison grid
    ''' is reset.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtKom
        If sKojIzv = "P" Then CistiLstKom()
    End Sub

    ''' <summary>
    ''' Clears all grid rows and then adds one blank row so that a new entry can start, without
    ''' moving focus into the grid.
    ''' </summary>
    Private Sub CistiLstKom()
        lstKom.PocniCrtanje()
        lstKom.BrisiLista()
        lstKom.DodajRedica()
        lstKom.ZavrsiCrtanjeBezFokus()

        lstKom.PocniBezFokus()
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' K and C use a fixed height of 450; the other modes use the base class's scaled height.
        If sKojIzv = "K" OrElse sKojIzv = "C" Then
            Return 450
        Else
            Return ZgolemenaVisina(2.9)
        End If
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim KakovRep As KakovReport = KakovReport.Standarden
        Dim Podred As Podreduvanje = Podreduvanje.PoSifra
        Dim Prenesbar As DaNe = DaNe.Ne

        'Makedonsko Ime
        Dim MakEngSrp As String

        If sKojIzv = "I" AndAlso txtKom.Text.Trim = "" Then
            Msg.Por("VnKomint")
            Exit Sub
        End If

        If optSpec.Checked = True Then
            KakovRep = KakovReport.Kontrolen
        ElseIf optPrikTez.Checked = True Then
            KakovRep = KakovReport.Skraten
        ElseIf optSporedba.Checked = True Then
            KakovRep = KakovReport.DinamickiGrupiran
            ' The comparison report forces screen output.
            btnEkran.Checked = True
        End If

        If sKojIzv <> "P" AndAlso sKojIzv <> "I" Then
            KakovRep = KakovReport.PoKomintent
        End If

        ' SelectedIndex 1 (the name entry) sorts by name; 0 or -1 keeps sorting by code.
        If lstPodr.SelectedIndex = 1 Then
            Podred = Podreduvanje.PoIme
        End If

        If chPrikBarKod.Checked = True Then
            Prenesbar = DaNe.Da
        End If

        ' The first checked language wins, and the CheckedChanged handlers keep at most one
        ' checked.
        If chMak.Checked Then
            MakEngSrp = "MK"
        ElseIf chEng.Checked Then
            MakEngSrp = "EN"
        ElseIf chSrp.Checked Then
            MakEngSrp = "SR"
        End If

        ' The mode is tested before the options, so in I, K and C the option buttons never choose
        ' the report.
        If sKojIzv = "I" Then
            IzvEdnost.CenKomintIzveden(KadeIzv, txtArtOd.Text.Trim, txtArtDo.Text.Trim, txtGr.Text.Trim, txtPodg.Text.Trim, txtLok.Text.Trim, txtKom.Text.Trim, txtTar.Text.Trim, txtBrandOd.Text.Trim, txtSifZbiren.Text.Trim, txtDob.Text)
        ElseIf sKojIzv = "K" OrElse sKojIzv = "C" Then
            ' K and C read their split setting from TekParam and pass sKojIzv, so one call serves
            ' both modes.
            Dim KojaPodel As String = TekParam.ZemiStr("CenKomPodgr_KojaPodel").Trim
            IzvEdnost.CenKomintKombiniran(KadeIzv, KojaPodel, txtArtOd.Text.Trim, txtArtDo.Text.Trim, txtGr.Text.Trim, txtPodg.Text.Trim, txtLok.Text.Trim, _
            txtKom.Text.Trim, txtTar.Text.Trim, txtBrandOd.Text.Trim, txtSifZbiren.Text.Trim, txtDob.Text, sKojIzv, txtKomDo.Text.Trim)
        ElseIf optIzmCenovnici.Checked = True Then
            Dim Pocetok As String
            Dim Kraj As String
            ' With "all" checked, both date bounds are passed as empty strings instead of the
            ' entered dates.
            If chSite.CheckState = CheckState.Unchecked Then
                Pocetok = Convert.ToString(txtDatOd.Value)
                Kraj = Convert.ToString(txtDatDo.Value)
            Else
                Pocetok = ""
                Kraj = ""
            End If
            IzvMater.PreglIzmCenovnici(KadeIzv, Pocetok, Kraj, txtArtOd.Text.Trim, _
            txtArtDo.Text.Trim, txtGr.Text.Trim, txtPodg.Text.Trim, txtLok.Text.Trim, txtKom.Text.Trim, txtTar.Text.Trim, txtBrandOd.Text.Trim, txtSifZbiren.Text.Trim, KakovRep, txtKomDo.Text, txtKojCen.Text, Konv.ObjVoDec(txtKurs.Text), txtDob.Text, Prenesbar)
        Else
            ' Only the comparison report gets a client list; any other run clears KoiKomint so
            ' that a list from an earlier run is not reused.
            If optSporedba.Checked = True Then
                Call PolniKom()
            Else
                KoiKomint = ""
            End If

            IzvMater.PrCenPoKomint(KadeIzv, txtArtOd.Text.Trim, txtArtDo.Text.Trim, _
            txtGr.Text.Trim, txtPodg.Text.Trim, txtLok.Text.Trim, txtKom.Text.Trim, txtTar.Text.Trim, _
            txtBrandOd.Text.Trim, txtSifZbiren.Text.Trim, KakovRep, txtKomDo.Text, txtKojCen.Text, Konv.ObjVoDec(txtKurs.Text), Podred, txtDob.Text, Prenesbar, MakEngSrp, KoiKomint)
        End If
    End Sub

    ''' <summary>
    ''' Walks the grid rows through Pole with 1-based row numbers, skips blank codes and doubles
    ''' single quotes. For rows "A1", "" and "O'B" it builds 'A1','O''B'.
    ''' </summary>
    Private Function PolniKom() As Boolean
        Dim MaxRed As Integer = lstKom.BrojNaRedici - 1
        Dim i As Integer
        KoiKomint = ""
        If MaxRed >= 0 Then
            For i = 0 To MaxRed
                Dim stPom As String = lstKom.Pole("Sifra", i + 1).Trim.Replace("'", "''")
                If stPom <> "" AndAlso KoiKomint = "" Then
                    KoiKomint = "'" & stPom & "'"
                ElseIf stPom <> "" AndAlso KoiKomint <> "" Then
                    KoiKomint = KoiKomint & ",'" & stPom & "'"
                End If
            Next i
        End If
    End Function

    ''' <summary>
    ''' A negative rate is reset to 1; zero and positive values are kept.
    ''' </summary>
    Private Sub txtKurs_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKurs.Validated
        Dim pom As Decimal
        pom = Konv.ObjVoDec(txtKurs.Text)
        If pom < 0 Then
            txtKurs.Text = "1"
        End If
    End Sub

    ''' <summary>
    ''' Hiding the rate resets it to 1, so a rate entered for this report does not carry over to the
    ''' others.
    ''' </summary>
    Private Sub optPrikTez_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPrikTez.CheckedChanged
        If optPrikTez.Checked = True Then
            lblKurs.Visible = True
            txtKurs.Visible = True
        Else
            txtKurs.Text = "1"
            lblKurs.Visible = False
            txtKurs.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The date range and "all" box are visible exactly while this option is checked.
    ''' </summary>
    Private Sub optIzmCenovnici_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optIzmCenovnici.CheckedChanged
        If optIzmCenovnici.Checked = True Then
            lblDatOd.Visible = True
            lblDatDo.Visible = True
            txtDatOd.Visible = True
            txtDatDo.Visible = True
            chSite.Visible = True
        Else
            lblDatOd.Visible = False
            lblDatDo.Visible = False
            txtDatOd.Visible = False
            txtDatDo.Visible = False
            chSite.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The three language boxes exclude each other like radio buttons, but all three may be left
    ''' unchecked.
    ''' </summary>
    Private Sub chMak_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chMak.CheckedChanged
        If chMak.Checked = True Then
            chEng.Checked = False
            chSrp.Checked = False
        End If
    End Sub

    Private Sub chEng_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chEng.CheckedChanged
        If chEng.Checked = True Then
            chMak.Checked = False
            chSrp.Checked = False
        End If
    End Sub

    Private Sub chSrp_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chSrp.CheckedChanged
        If chSrp.Checked = True Then
            chMak.Checked = False
            chEng.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' In comparison mode the single-client field is cleared and hidden, so txtKom passes an empty
    ''' code and the grid supplies the clients; leaving the mode clears the grid again.
    ''' </summary>
    Private Sub optSporedba_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optSporedba.CheckedChanged
        If optSporedba.Checked = True Then
            lblKom.Visible = False
            txtKom.Text = ""
            txtKom.Visible = False
            lblImeKom.Text = ""
            lblImeKom.Visible = False
            btnEkran.Checked = True
        Else
            CistiLstKom()
            lblKom.Visible = True
            txtKom.Visible = True
            lblImeKom.Visible = True
        End If
        lstKom.Visible = optSporedba.Checked
    End Sub

    ''' <summary>
    ''' Must be set before the screen is drawn, because NacrtajEkran, DrugoLoad and DefMeniLevo read
    ''' sKojIzv.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    Protected Overrides Function DefMeniLevo() As String()
        Dim Lev() As String = {"", "a-vnes_cenpokomint", "-", "a-preg_cenpokomint", _
                               "a-spec_cenpokomint", "-", "a-katart", "a-pregart", "h-F8p", _
                               "h-F11", "h-F12"}

        ' K and C get an empty left menu; every other mode gets the full list.
        If sKojIzv = "K" OrElse sKojIzv = "C" Then
            Return New String() {}
        Else
            Return Lev
        End If

    End Function

End Class
