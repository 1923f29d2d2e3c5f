''' <summary>
''' Collects the parameters for an article card report and runs it. NacrtajEkran lays out the unit,
''' unit-group, article and document-date fields on the left panel, and DrugoLoad fills defaults and
''' attaches the privilege filter. IzvrsiPrikaz then sends the article, unit, date range and trimmed
''' group code to IzvMater.KartArtikalDALRENIA, together with the output target. The unit and
''' unit-group fields clear each other when one is filled. sKojIzv, set through KojIzv, chooses the
''' left menu and is part of the internal name.
''' </summary>
Public Class PodgKartArtDalrenia
    Inherits PodgOpst

    Private GreskaProv As New ErrorProvider
    Private cPrivFilt As PrivFilt
    Private KojaFirma As String = TekParam.KojaFirma.Trim

#Region " Kontrole "
    Private lblOrgEd As New Label, lblImeOrgEd As New Label
    ''' <summary>
    ''' Unit code lookup, six characters wide; it shows the found name in lblImeOrgEd and reports
    ''' errors through GreskaProv.
    ''' </summary>
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblGOrgEd As New Label, lblGImeOrgEd As New Label
    ''' <summary>
    ''' Unit-group lookup built with the True/Nothing overload, so it is given no error provider,
    ''' unlike the unit and article fields.
    ''' </summary>
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblArt As New Label, lblImeArt As New Label
    Private WithEvents txtArt As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv)
    Private lblGrNar As New Label, lblImeGrNar As New Label
    Private WithEvents txtGrNar As New TugaSifra("GrNar", 6, lblImeGrNar, Nothing)
    Private lblKomint As New Label, lblImeKomint As New Label
    Private WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKomint, Nothing)

    Private WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblSifra_Obj As New Label
    Private bBeseKom As String
    Private lblOd As New Label, lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblDatNalOd As New Label, lblDatNalDo As New Label
    Private WithEvents txtDatNalOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatNalDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite1 As New OpstCheckBox
    Private WithEvents chDanok As New OpstCheckBox
    Private WithEvents chRazCeni As New OpstCheckBox
    Private WithEvents chDokCena As New OpstCheckBox
    Private rbOpagjacki As New OpstRadioButton
    Private rbRastecki As New OpstRadioButton
    Private lblch As New Label, lblch1 As New Label

    Private lblChDan As New Label
    Private lblRazCeni As New Label
    Private lblChDokCena As New Label
    Private lblNabavna As New Label, lblNabCeni As New Label
    Private WithEvents optStandard As New OpstRadioButton
    Private WithEvents optNabVProdI As New OpstRadioButton
    Private WithEvents optNabCeni As New OpstRadioButton
    Private WithEvents optMagCeni As New OpstRadioButton
    Private WithEvents optMetg As New OpstRadioButton
    Private lblPoFaktNar As New Label
    Private WithEvents chPoFaktNar As New OpstCheckBox
    Private lblPrikZbFakt As New Label
    Private WithEvents chPrikZbFakt As New OpstCheckBox

#Region "za Braletix"
    Private iTopSel As Int32
    Private sKupDob As String

    Private lblSerBr As New Label
    Private WithEvents txtSerBr As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private RokKontr As String = TekParam.RokKontr
    Private lblPrikKontrSer As New Label
    Private WithEvents chPrikKontrSer As New OpstCheckBox
    Private lblKontrSer As New Label
    Private txtKontrSer As New OpstTextBox
    Private lblDatKontr As New Label
    Private WithEvents txtDatKontr As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private KontrSer As String = ""
    Private lblSiteRok As New Label
    Private WithEvents chSiteRok As New OpstCheckBox
    Private WithEvents chVredn As New OpstCheckBox
    Private WithEvents chAltKolic As New OpstCheckBox

    Private lblNePrikPren As New Label
    Private WithEvents chNePrikPren As New OpstCheckBox
#End Region
#End Region

#Region " Promenlivi "
    Private grboxDoluGore As New GroupBox
    Private grboxKojIzv As New GroupBox
    Private grboxCh As New GroupBox

    ''' <summary>
    ''' Read from TekParam by key once, when each form instance is created.
    ''' </summary>
    Private DefPrenKartArt As String = TekParam.ZemiStr("Def_Pren_Kart_Art")
    Private SerBrIzv As String = TekParam.ZemiStr("SerBrIzv")
    Private sKojIzv As String


#End Region

#Region " Konstruktori "
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()

    End Sub
#End Region

#Region " Virtuals "
    Protected Overrides Function ImeIzvestaj() As String
    End Function

    ''' <summary>
    ''' Built from the user name, the report kind and a fixed suffix, e.g. user "X" with KojIzv "K"
    ''' gives "XKKartArt"; an unset kind gives just "X" plus "KartArt".
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & sKojIzv & "KartArt"
    End Function
    ''' <summary>
    ''' Default output target code returned to the base form.
    ''' </summary>
    Protected Overrides Function PregledKadeDef() As String
        Return "G"
    End Function
    Protected Overrides Sub NacrtajEkran()
        ' GreskaProv must point at this form so that lookup errors show against its controls.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-kart_art", 380, fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        ' Each container is opened and then closed with ZavrsiNovBezGroup, and DefContainer runs
        ' last. The right panel is opened and closed with nothing added.
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01F)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)


        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        DodPoleOpisMe("p-art", 10, lblArt, txtArt, lblImeArt, 10)

        ' The from and to date boxes share the label lblOd; txtDo sits to the right of txtOd on
        ' the same row.
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        DodPoleMe("prazen", 10, lblch, chSite)

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)


        ZavrsiNovBezGroup()

        DefContainer()
    End Sub

    ''' <summary>
    ''' Runs on load: sets focus, fills defaults, names controls, attaches privileges and preselects
    ''' screen output.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        chSite.Text = resTek.GetStrRob("p-check")
        ' Both start dates take PrvDatumGod of the current time; these assignments can raise
        ' ValueChanged, whose handlers uncheck chSite1 and chSite.
        txtDatNalOd.Value = PrvDatumGod(Now())
        txtOd.Value = PrvDatumGod(Now())
        ' The article lookup is given this form as its owner.
        txtArt.VoForma = Me


        IminjataPostavi()
        PostaviPrivFilt()
        btnEkran.Checked = True
    End Sub

    ''' <summary>
    ''' Gives the input controls and output buttons short fixed names, each starting with t, c, o or
    ''' b.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtKomint.Name = "tKomint"
        txtArt.Name = "tArt"
        txtGrNar.Name = "tGrNar"
        chDanok.Name = "cDanok"
        chRazCeni.Name = "cRazCeni"
        chDokCena.Name = "cDokCena"

        rbOpagjacki.Name = "oOpagjacki"
        rbRastecki.Name = "oRastecki"
        optStandard.Name = "oStandard"
        optNabVProdI.Name = "oNabVProdI"
        optNabCeni.Name = "oNabCeni"
        optMagCeni.Name = "oMagCeni"
        chPoFaktNar.Name = "cPoFaktNar"
        btnEkran.Name = "bEkran"
        btnPreview.Name = "bPreview"
        btnPrint.Name = "bPrint"
        chPrikZbFakt.Name = "cPrikZbFakt"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub
    ''' <summary>
    ''' Fixed form height returned to the base form.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function

    Protected Overrides Sub IzvrsiPrikaz()

        Dim bKalk As DaNe = DaNe.Da
        Dim bPrik As DaNe = DaNe.Da
        Dim bPoPS As DaNe = DaNe.Da

        Dim RastOpag As RastiOpagja = RastiOpagja.Opagjacki

        Dim bSam As DaNe = DaNe.Ne
        Dim bNabVKG As DaNe = DaNe.Ne
        Dim bSiteR As DaNe = DaNe.Ne
        Dim bSamoSrok As DaNe = DaNe.Ne
        Dim bSamoVred As DaNe = DaNe.Ne
        Dim bPrevKol As DaNe = DaNe.Ne
        Dim bPoFakt As DaNe = DaNe.Ne
        Dim bNeprikPren As DaNe = DaNe.Da

        ' Only the article, unit, both dates converted by ObjVoDate, and the unit-group code are
        ' passed; only the group code is trimmed here.
        IzvMater.KartArtikalDALRENIA(KadeIzv, txtArt.Text, txtOrgEd.Text, ObjVoDate(txtOd.Text), ObjVoDate(txtDo.Text), txtGOrgEd.Text.Trim)

    End Sub
    ''' <summary>
    ''' One handler serves both bounds: editing either date clears chSite.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' Same rule for the second date pair and chSite1.
    ''' </summary>
    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalOd.ValueChanged, txtDatNalDo.ValueChanged
        chSite1.CheckState = CheckState.Unchecked
    End Sub
    ''' <summary>
    ''' The unit and unit group exclude each other. A non-blank unit, e.g. "100", wipes the group
    ''' field, while a blank or all-space unit leaves the group untouched.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the unit handler: a non-blank group clears the unit field.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Report kind, used by DefMeniLevo and ImeInterno; it should be set before the menu and name
    ''' are requested.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property
    ''' <summary>
    ''' "K" gives the nine-entry menu beginning with an empty entry. Any other value, including an
    ''' unset one, gives the four-entry packaging menu.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        If sKojIzv = "K" Then
            Return New String() {"", "a-pregorg", "a-pregart", "a-tekzal", "a-sostart", "a-pregtipdok", "a-analmatdok", "a-ispfakt", "a-kalk"}
        Else
            Return New String() {"", "a-sost_ambalaza", "a-kart_ambalaza", "a-spec_sostamb"}
        End If

    End Function


#Region "Privilegii"

    ''' <summary>
    ''' Sets the filter name on the article lookup, then builds a PrivFilt that resolves privileges
    ''' for this form and AktMoznost, and finally hands that filter to the same lookup.
    ''' </summary>
    Private Sub PostaviPrivFilt()
        txtArt.PrivFiltIme = PrivFilt.IminjaPrivil.Artikl
        cPrivFilt = New PrivFilt
        cPrivFilt.RazresiPrivil(Me, AktMoznost)
        txtArt.PrivFiltObjekt = cPrivFilt
    End Sub

#End Region

End Class
