''' <summary>
''' A form for editing one document-type record that is held in a BazaTipDok object. The constructor
''' keeps that object and builds the key field txtSifra on it, along with the navigation buttons.
''' NacrtajEkran lays the fields out on two tabs, and some fields depend on the Art_Surov,
''' DaliAmbVoArt, PosebniMaski and Komint_Vednas_Limit settings. The object's DodeliOdObj event and
''' OdPocetok both copy every property into the fields. Each field's Validated handler writes its
''' one value back to the object. Seven classification fields are locked when the record was loaded
''' from the database and ProvImaDokum reports it as in use.
''' </summary>
Public Class MaskTipDok

    ''' <summary>
    ''' One error provider is shared by every StrTextBox and by txtSifra_Nal. It is declared first
    ''' because field initializers run in declaration order, so it must already exist when the text
    ''' boxes below are built. NacrtajEkran points its ContainerControl at this form.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    Private WithEvents txtIme As New StrTextBox(40, "", False, GreskaProv)
    Private WithEvents txtNaslovDok As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtNaslovIspr As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtNaslovPrIme As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtNaslovObicPr As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtDaliMater As New StrTextBox(1, "DN", False, GreskaProv)
    Private WithEvents txtDev As New StrTextBox(1, "DN", False, GreskaProv)
    Private WithEvents txtPlus_Minus As New StrTextBox(1, "-+", False, GreskaProv)
    Private WithEvents txtVl_Izl As New StrTextBox(1, "VIP", False, GreskaProv)
    Private WithEvents txtTipDok As New StrTextBox(1, "124", False, GreskaProv)
    Private WithEvents txtSifra_Za As New StrTextBox(1, "123", False, GreskaProv)
    Private WithEvents txtAnal_Prof As New StrTextBox(1, "DN", False, GreskaProv)
    Private WithEvents txtDaliFin As New StrTextBox(1, "DN", False, GreskaProv)
    Private WithEvents txtDaliMarza As New StrTextBox(1, "DN", False, GreskaProv)
    Private WithEvents txtProTar As New StrTextBox(2, "DDNNDNND", False, GreskaProv)
    Private WithEvents txtVoDDV_Knig As New StrTextBox(1, "DN", False, GreskaProv)
    Private WithEvents txtVoTrg_Knig As New StrTextBox(1, "DN", False, GreskaProv)
    Private WithEvents txtKoeKto As New StrTextBox(100, "", False, GreskaProv)
    Private WithEvents txtAnalKupDob As New StrTextBox(1, "ND", False, GreskaProv)
    Private WithEvents txtSifGrDok As New StrTextBox(3, "", True, GreskaProv)
    Private WithEvents txtDaliFisc As New StrTextBox(1, "VDN", False, GreskaProv)
    Private WithEvents txtFixTekst As New StrTextBox(50, "", True, GreskaProv)

    Private WithEvents txtAmbDali As New StrTextBox(1, "DN", False, GreskaProv)
    Private WithEvents txtRasknKaf As New StrTextBox(1, "DN", False, GreskaProv)
    Private lblRasknKaf As New System.Windows.Forms.Label
    Private lblDodRasknKaf As New System.Windows.Forms.Label
    Private WithEvents txtImaDanok As New StrTextBox(1, "ND", False, GreskaProv)
    Private lblImaDanok As New System.Windows.Forms.Label
    Private lblDodImaDanok As New System.Windows.Forms.Label
    ''' <summary>
    ''' Listing several names with As New gives each name its own Label. Both labels are declared
    ''' before the TugaSifra that takes lblImeSifDokRaskn, so that label is not Nothing when it is
    ''' passed in.
    ''' </summary>
    Private lblSifDokRaskn, lblImeSifDokRaskn As New System.Windows.Forms.Label
    Private WithEvents txtSifDokRaskn As New TugaSifra("TipDok", lblImeSifDokRaskn, Nothing, True)
    Private lblSifDokRasknNeg, lblImeSifDokRasknNeg As New System.Windows.Forms.Label
    Private WithEvents txtSifDokRasknNeg As New TugaSifra("TipDok", lblImeSifDokRasknNeg, Nothing, True)
    Private lblSifraKup, lblImeKup As New System.Windows.Forms.Label
    ''' <summary>
    ''' lblImeKup is declared on the line above, so it exists when it is handed to this TugaSifra.
    ''' DodeliOdObj clears that label rather than filling it.
    ''' </summary>
    Private WithEvents txtSifraKup As New TugaSifra("Komint", 6, lblImeKup, Nothing, True)
    Private lblStorno As New System.Windows.Forms.Label
    Private lblDodStorno As New System.Windows.Forms.Label
    Private WithEvents txtStorno As New StrTextBox(1, "DN", True, GreskaProv)
    Private lblProvLimit, lblProvLimitOpis As New System.Windows.Forms.Label
    Private WithEvents txtProvLimit As New StrTextBox(1, "ND", False, GreskaProv)

    Private lblSifra As New System.Windows.Forms.Label
    Private lblKoeKto As New System.Windows.Forms.Label
    Private lblFixTekst As New System.Windows.Forms.Label

    Private lblIme As New System.Windows.Forms.Label
    Private lblNaslovDok As New System.Windows.Forms.Label
    Private lblNaslovIspr As New System.Windows.Forms.Label
    Private lblNaslovPrIme As New System.Windows.Forms.Label
    Private lblNaslovObicPr As New System.Windows.Forms.Label

    Private lblDaliMater As New System.Windows.Forms.Label
    Private lblDev As New System.Windows.Forms.Label
    Private lblPlus_Minus As New System.Windows.Forms.Label
    Private lblVl_Izl As New System.Windows.Forms.Label
    Private lblTipDok As New System.Windows.Forms.Label
    Private lblSifra_Za As New System.Windows.Forms.Label
    Private lblAnal_Prof As New System.Windows.Forms.Label
    Private lblDaliFin As New System.Windows.Forms.Label
    Private lblDaliMarza As New System.Windows.Forms.Label
    Private lblProTar As New System.Windows.Forms.Label
    Private lblVoDDV_Knig As New System.Windows.Forms.Label
    Private lblVoTrg_Knig As New System.Windows.Forms.Label
    Private lblImeNal As New System.Windows.Forms.Label
    Private lblSifNal As New System.Windows.Forms.Label
    Private lblDod_DaliMater, lblDod_Dev, lblDod_Vl_Izl, lblDod_TipDok, lblDod_Anal_Prof, lblDod_Sifra_Za As New System.Windows.Forms.Label
    Private lblDod_DaliFin, lblDod_DaliMarza, lblDod_VoDDV_Knig, lblDod_VoTRG_Knig As New System.Windows.Forms.Label

    Private lblAnalKupDob As New System.Windows.Forms.Label
    Private lblDodAnKupDob As New System.Windows.Forms.Label
    Private lblSifGrDok As New System.Windows.Forms.Label
    Private lblDaliFisc, lblDod_DaliFisc As New System.Windows.Forms.Label
    Private lblAmbDali, lblDod_AmbDali As New System.Windows.Forms.Label
    ''' <summary>
    ''' Declared after lblImeNal so the label already exists when it is passed in. DodeliOdObj fills
    ''' that label from BazaTipNal.DajIme.
    ''' </summary>
    Private WithEvents txtSifra_Nal As New TugaSifra("TipNal", 3, lblImeNal, GreskaProv)

    Private grboxOsn, grboxDrPod, grboxKraj As New GroupBox

    Private sPoraka As String = ""
    ''' <summary>
    ''' This field has no initializer because it needs the navigation buttons cmdNazad, cmdNapred,
    ''' cmdPrv and cmdPosleden. It is created in the constructor only after InitializeComponent has
    ''' run.
    ''' </summary>
    Private WithEvents txtSifra As Kluc
    ''' <summary>
    ''' Declared WithEvents so that the DodeliOdObj handler below is attached as soon as the
    ''' constructor assigns the object.
    ''' </summary>
    Private WithEvents MoiDokumenti As BazaTipDok
    ''' <summary>
    ''' Read once, when the form is built. The value "D" gives shorter name fields (12 instead of
    ''' 36) and shows the rasknnorm field where storno would go. It also makes DrugoLoad move that
    ''' field's label.
    ''' </summary>
    Private TrebaArtSurov As String = TekParam.ZemiStr("Art_Surov")
    ''' <summary>
    ''' Despite its prefix this is a String. When it is empty, the limit-check field and its
    ''' description are never added to the second tab.
    ''' </summary>
    Private bKomintVednasLimit As String = TekParam.ZemiStr("Komint_Vednas_Limit")

    Private WithEvents MojTabOsn As OpstEdenTabPage = New OpstEdenTabPage("")
    Private WithEvents MojTabDrugo As OpstEdenTabPage = New OpstEdenTabPage("")
    Private grboxDrugoOsn As New GroupBox
    Private WithEvents txtNaslovKList As New OpstTextBox
    Private lblNaslovKList As New System.Windows.Forms.Label
    Private lblOznObr As New System.Windows.Forms.Label
    Private WithEvents txtOznObr As New StrTextBox(40, "", True, GreskaProv)

    ''' <summary>
    ''' The base constructor receives the same object and option, and InitializeComponent runs
    ''' before anything that uses designer controls.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaTipDok, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        InitializeComponent()

        MoiDokumenti = LokObj
        ' OstaviVrednosti is set on the shared object before the key field is attached to it.
        MoiDokumenti.OstaviVrednosti = True

        ' The key field is tied to the "TipDok" table, the data object and the four navigation
        ' buttons. It is also the control that DrugoLoad and OdPocetok give focus to.
        txtSifra = New Kluc("TipDok", 3, MoiDokumenti, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()
        ' Anchors the shared error provider to this form before any field that reports through it
        ' is placed.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-TD", 580, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        ' Both tabs are added to MojTabCel, which is set to 540. TocnaVisina reports 630 for the
        ' whole form.
        NovTabCelAnchorGore(MojTabCel, 540)
        NovTabEden("nisto", MojTabOsn, MojTabCel)
        NovContainer(MojTabOsn)
        NovGroup(grboxOsn)
        ' Each DodPole takes a resource key, a width, the label and the input. The longer
        ' overloads also take a description label and its resource key.
        DodPole("m-SifDok", 4, lblSifra, txtSifra)
        DodPole("m-ImeDok", 36, lblIme, txtIme)
        DodPoleOpis("m-SifNal", 4, lblSifNal, txtSifra_Nal, lblImeNal, 20)
        ' Every group on the first tab is closed with the same width of 624, so the three groups
        ' line up.
        ZavrsiGroup(624)

        NovGroup(grboxDrPod)
        Dim maxImeDelovi As Integer = 36
        ' With Art_Surov equal to "D", the two name fields below are 12 wide instead of 36. Any
        ' other value, including an empty one, keeps 36.
        If TrebaArtSurov = "D" Then maxImeDelovi = 12
        DodPole("m-NaslovDok", 36, lblNaslovDok, txtNaslovDok)
        DodPole("m-NasIspr", 36, lblNaslovIspr, txtNaslovIspr)
        DodPole("m-NasPre", maxImeDelovi, lblNaslovPrIme, txtNaslovPrIme)
        DodPole("m-NasPrL", maxImeDelovi, lblNaslovObicPr, txtNaslovObicPr)

        DodPole("m-DMat", 2, lblDaliMater, txtDaliMater, lblDod_DaliMater, "m-dod-dane")
        DodPoleDesno("m-DDev", 2, lblDev, txtDev, lblDod_Dev, "m-dod-dane")
        DodPole("m-Pl_Min", 2, lblPlus_Minus, txtPlus_Minus)
        DodPoleDesno("m-ankupdob", 2, lblAnalKupDob, txtAnalKupDob, lblDodAnKupDob, "m-dod-dane")

        DodPole("m-Vl_Izl", 2, lblVl_Izl, txtVl_Izl, lblDod_Vl_Izl, "m-dod-Vl_Izl")
        ' Exactly one of rasknnorm and storno is placed in this slot. The other box is still
        ' created and filled by DodeliOdObj, but it is never added to the layout.
        If TrebaArtSurov = "D" Then
            DodPoleDesno("m-rasknnorm", 2, lblRasknKaf, txtRasknKaf, lblDodRasknKaf, "m-dod-dane")
        Else
            DodPoleDesno("m-storno", 2, lblStorno, txtStorno, lblDodStorno, "m-dod-dane")
        End If

        DodPole("m-TipDok", 2, lblTipDok, txtTipDok, lblDod_TipDok, "m-dod-TipDok")
        DodPoleDesno("ImaDanok", 2, lblImaDanok, txtImaDanok, lblDodImaDanok, "m-dod-neda")
        DodPole("m-SifZa", 2, lblSifra_Za, txtSifra_Za, lblDod_Sifra_Za, "m-dod-SifZa")

        DodPoleDesno("m-dalifisc", 2, lblDaliFisc, txtDaliFisc, lblDod_DaliFisc, "m-dod-dalifisc")
        DodPole("m-DMarza", 2, lblDaliMarza, txtDaliMarza, lblDod_DaliMarza, "m-dod-dane")
        DodPoleDesno("m-grdok", 4, lblSifGrDok, txtSifGrDok)
        ZavrsiGroup(624)

        NovGroup(grboxKraj)
        DodPole("m-DFin", 2, lblDaliFin, txtDaliFin, lblDod_DaliFin, "m-dod-dane")
        DodPoleDesno("m-PTar", 3, lblProTar, txtProTar)
        DodPole("m-DDVKn", 2, lblVoDDV_Knig, txtVoDDV_Knig, lblDod_VoDDV_Knig, "m-dod-dane")
        DodPoleDesno("m-TRGKn", 2, lblVoTrg_Knig, txtVoTrg_Knig, lblDod_VoTRG_Knig, "m-dod-dane")
        DodPole("m-KoeKto", 13, lblKoeKto, txtKoeKto)
        DodPoleDesno("m-fixtekst", 13, lblFixTekst, txtFixTekst)
        ZavrsiGroup(624)

        ' The second tab holds the optional packaging and customer fields together with the two
        ' trimmed text fields.
        NovTabEden("p-drugo", MojTabDrugo, MojTabCel)
        NovContainer(MojTabDrugo)
        NovGroup(grboxDrugoOsn)
        ' The packaging field is shown only when DaliAmbVoArt is "D".
        If TekParam.DaliAmbVoArt = "D" Then
            DodPole("m-ambal", 2, lblAmbDali, txtAmbDali, lblDod_AmbDali, "m-dod-dane")
        End If

        ' The Welrefen layout adds a customer code with its name label and puts the limit check on
        ' the right. Every other layout puts the limit check on the left. In both layouts the
        ' limit check appears only when Komint_Vednas_Limit holds a value.
        If TekParam.PosebniMaski = PosebniMaskiMozni.Welrefen Then
            DodPoleOpis("firma", 6, lblSifraKup, txtSifraKup, lblImeKup, 6)
            ' AutoSize is turned off after placement, so the name label keeps the width that
            ' DodPoleOpis gave it.
            lblImeKup.AutoSize = False
            If bKomintVednasLimit <> "" Then
                DodPoleDesnoOpis("m-provlimit", 2, lblProvLimit, txtProvLimit, lblProvLimitOpis, 5)
                ' The description text is set after the field is placed. Both branches use the
                ' same "m-dod-dane" string.
                lblProvLimitOpis.Text = resTek.GetStrRob("m-dod-dane")
            End If
        Else
            If bKomintVednasLimit <> "" Then
                DodPoleOpis("m-provlimit", 2, lblProvLimit, txtProvLimit, lblProvLimitOpis, 5)
                lblProvLimitOpis.Text = resTek.GetStrRob("m-dod-dane")
            End If
        End If

        ' txtNaslovKList is a plain OpstTextBox, not a StrTextBox, so it reports nothing through
        ' GreskaProv.
        DodPole("m-naslovklist", 15, lblNaslovKList, txtNaslovKList)
        DodPole("p-ozn_obr", 25, lblOznObr, txtOznObr)
        ZavrsiGroup(624)
    End Sub

    ''' <summary>
    ''' Runs after the layout exists, so it can adjust positions that NacrtajEkran computed. Focus
    ''' starts on the key field.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
        If TrebaArtSurov = "D" Then
            ' With Art_Surov "D", the rasknnorm label is narrowed by 40 and moved right by 48. For
            ' example, left 100 and width 200 become left 148 and width 160, so its right edge
            ' moves from 300 to 308.
            lblRasknKaf.Width = lblRasknKaf.Width - 40
            lblRasknKaf.Left = lblRasknKaf.Left + 48
        End If

        ' All three first-tab groups move up by 20. grboxDrugoOsn on the second tab is left where
        ' it is.
        With grboxOsn
            .Top = .Top - 20
        End With
        With grboxKraj
            .Top = .Top - 20
        End With
        With grboxDrPod
            .Top = .Top - 20
        End With
    End Sub

    ''' <summary>
    ''' Clears the object with Odnovo, then refreshes the fields directly, because this path does
    ''' not wait for the DodeliOdObj event. Focus goes back to the key only when that key can take
    ''' it.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MoiDokumenti.Odnovo()
        MoiDokumenti_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub

    ''' <summary>
    ''' Copies every property of the object into its field. The Validated handlers do the reverse,
    ''' one field at a time, so any new property needs a line here as well as a handler below.
    ''' </summary>
    Private Sub MoiDokumenti_DodeliOdObj() Handles MoiDokumenti.DodeliOdObj
        ' Always True. It is the value ProvImaDokum must return for the fields to be locked.
        Dim lZafat As Boolean = True
        With MoiDokumenti

            ' The numeric codes are turned into text with Convert.ToString. txtSifra_Nal is turned
            ' back into a number by Konv.TxtVoInt when it is validated.
            txtSifra.Text = Convert.ToString(.Sifra_Dok)
            txtIme.Text = .ImeDok
            txtSifra_Nal.Text = Convert.ToString(.Sifra_Nal)
            txtNaslovDok.Text = .NaslovDok
            txtNaslovIspr.Text = .NaslovIspr
            txtNaslovPrIme.Text = .NaslovPrIme
            txtNaslovObicPr.Text = .NaslovObicPr
            txtDaliMater.Text = .DaliMater
            txtDev.Text = .Dev
            txtPlus_Minus.Text = .Plus_Minus
            txtVl_Izl.Text = .Vl_Izl
            txtTipDok.Text = .TipDok
            txtSifra_Za.Text = .Sifra_Za
            txtDaliFisc.Text = .DaliFisc
            txtAnal_Prof.Text = .Anal_Prof
            txtDaliFin.Text = .DaliFin
            txtDaliMarza.Text = .DaliMarza
            txtProTar.Text = .ProTar
            txtVoDDV_Knig.Text = .VoDDV_Knig
            txtVoTrg_Knig.Text = .VoTRG_Knig
            txtKoeKto.Text = .KoeKto
            txtAnalKupDob.Text = .AnalKupDob
            txtSifGrDok.Text = .Sif_GrDok
            txtFixTekst.Text = .KoiFixText

            txtAmbDali.Text = .AmbDali
            txtRasknKaf.Text = .MozeRasknKaf
            txtImaDanok.Text = .ImaDanok
            txtSifDokRaskn.Text = .Sifra_Dok_Raskn
            txtSifDokRasknNeg.Text = .Sifra_Dok_RasknNeg
            txtProvLimit.Text = .ProvLimit
            txtStorno.Text = .DaliStorno
            txtSifraKup.Text = .Sifra_Kup
            ' Trimmed here and again when validated, so padding stored with the value is not shown
            ' or written back.
            txtNaslovKList.Text = .NaslovKlist.Trim
            txtOznObr.Text = .Oznaka_Obrazec
            lblImeKup.Text = ""
            ' The account-type name is looked up from the code on each load, using the code's text
            ' form.
            lblImeNal.Text = BazaTipNal.DajIme(.Sifra_Nal.ToString)


            ' AndAlso means ProvImaDokum is queried only for records loaded from the database. A
            ' new record therefore never hits that check and keeps all seven fields editable.
            If Me.MoiDokumenti.SostObj = SostDataObj.DefiniranOdBaza AndAlso BazaTipDok.ProvImaDokum(txtSifra.Text) = lZafat Then
                ' Locked: direction, document type, sign, Sifra_Za, Dev, Anal_Prof and DaliMater.
                ' The Else branch re-enables the same seven, so a locked state does not carry over
                ' to the next record.
                txtVl_Izl.Enabled = False
                txtTipDok.Enabled = False
                txtPlus_Minus.Enabled = False
                txtSifra_Za.Enabled = False
                txtDev.Enabled = False
                txtAnal_Prof.Enabled = False
                txtDaliMater.Enabled = False
            Else
                txtVl_Izl.Enabled = True
                txtTipDok.Enabled = True
                txtPlus_Minus.Enabled = True
                txtSifra_Za.Enabled = True
                txtDev.Enabled = True
                txtAnal_Prof.Enabled = True
                txtDaliMater.Enabled = True
            End If
        End With
    End Sub

    ''' <summary>
    ''' Validated fires only after validation succeeds, so the object receives a value only once the
    ''' user leaves a field that passed its checks.
    ''' </summary>
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoiDokumenti.ImeDok = txtIme.Text
    End Sub
    Private Sub txtSifra_Nal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Nal.Validated
        ' The account code is stored as an integer through Konv.TxtVoInt, not as text like most
        ' other fields.
        MoiDokumenti.Sifra_Nal = Konv.TxtVoInt(txtSifra_Nal.Text)
    End Sub
    Private Sub txtNaslovdok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNaslovDok.Validated
        MoiDokumenti.NaslovDok = txtNaslovDok.Text
    End Sub

    Private Sub txtNaslovispr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNaslovIspr.Validated
        MoiDokumenti.NaslovIspr = txtNaslovIspr.Text
    End Sub
    Private Sub txtnaslovprime_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNaslovPrIme.Validated
        MoiDokumenti.NaslovPrIme = txtNaslovPrIme.Text
    End Sub
    Private Sub txtnaslovobicpr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNaslovObicPr.Validated
        MoiDokumenti.NaslovObicPr = txtNaslovObicPr.Text
    End Sub
    Private Sub txtdalimater_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDaliMater.Validated
        MoiDokumenti.DaliMater = txtDaliMater.Text
    End Sub
    Private Sub txtdev_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDev.Validated
        MoiDokumenti.Dev = txtDev.Text
    End Sub
    Private Sub txtPlus_Minus_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPlus_Minus.Validated
        MoiDokumenti.Plus_Minus = txtPlus_Minus.Text
    End Sub
    Private Sub txtStorno_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStorno.Validated
        MoiDokumenti.DaliStorno = txtStorno.Text
    End Sub

    Private Sub txtVl_Izl_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVl_Izl.Validated
        MoiDokumenti.Vl_Izl = txtVl_Izl.Text
    End Sub
    Private Sub txtTipDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipDok.Validated
        MoiDokumenti.TipDok = txtTipDok.Text
    End Sub
    Private Sub txtSifra_Za_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Za.Validated
        MoiDokumenti.Sifra_Za = txtSifra_Za.Text
    End Sub
    Private Sub txtDaliFisc_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDaliFisc.Validated
        MoiDokumenti.DaliFisc = txtDaliFisc.Text
    End Sub
    Private Sub txtAmbDali_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAmbDali.Validated
        MoiDokumenti.AmbDali = txtAmbDali.Text
    End Sub
    Private Sub txtAnal_Prof_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAnal_Prof.Validated
        MoiDokumenti.Anal_Prof = txtAnal_Prof.Text
    End Sub
    Private Sub txtDaliFin_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDaliFin.Validated
        MoiDokumenti.DaliFin = txtDaliFin.Text
    End Sub
    Private Sub txtDaliMarza_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDaliMarza.Validated
        MoiDokumenti.DaliMarza = txtDaliMarza.Text
    End Sub
    Private Sub txtProTar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProTar.Validated
        MoiDokumenti.ProTar = txtProTar.Text
    End Sub
    Private Sub txtvoddv_knig_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVoDDV_Knig.Validated
        MoiDokumenti.VoDDV_Knig = txtVoDDV_Knig.Text
    End Sub
    Private Sub txtVoTrg_Knig_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVoTrg_Knig.Validated
        MoiDokumenti.VoTRG_Knig = txtVoTrg_Knig.Text
    End Sub
    Private Sub txtKoeKto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKoeKto.Validated
        MoiDokumenti.KoeKto = txtKoeKto.Text
    End Sub
    Private Sub txtFixTekst_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFixTekst.Validated
        MoiDokumenti.KoiFixText = txtFixTekst.Text
    End Sub
    ''' <summary>
    ''' Gives the two resource keys used for the form's left-hand menu.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        DefMeniLevo = New String() {"a-pregtipkup", "a-tipnal"}
    End Function
    Private Sub txtAnalKupDob_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAnalKupDob.Validated
        MoiDokumenti.AnalKupDob = txtAnalKupDob.Text
    End Sub
    Private Sub txtSifGrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifGrDok.Validated
        ' The group code is upper-cased in the box before it is stored, so the screen and the
        ' object agree. For example, "abc" is shown and saved as "ABC".
        txtSifGrDok.Text = UCase(txtSifGrDok.Text)
        MoiDokumenti.Sif_GrDok = txtSifGrDok.Text
    End Sub

    Private Sub txtRasknKaf_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRasknKaf.Validated
        MoiDokumenti.MozeRasknKaf = txtRasknKaf.Text
    End Sub

    Private Sub txtImaDanok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImaDanok.Validated
        MoiDokumenti.ImaDanok = txtImaDanok.Text
    End Sub
    Private Sub txtSifDokRaskn_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDokRaskn.Validated
        MoiDokumenti.Sifra_Dok_Raskn = txtSifDokRaskn.Text
    End Sub
    Private Sub txtSifDokRasknNeg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDokRasknNeg.Validated
        MoiDokumenti.Sifra_Dok_RasknNeg = txtSifDokRasknNeg.Text
    End Sub
    Private Sub txtProvLimit_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProvLimit.Validated
        MoiDokumenti.ProvLimit = txtProvLimit.Text
    End Sub

    Private Sub txtSifraKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraKup.Validated
        ' Only Sifra_Kup, NaslovKlist and Oznaka_Obrazec are trimmed before storing. Every other
        ' field is written exactly as typed.
        MoiDokumenti.Sifra_Kup = txtSifraKup.Text.Trim
    End Sub
    Private Sub txtNaslovKList_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNaslovKList.Validated
        MoiDokumenti.NaslovKlist = txtNaslovKList.Text.Trim
    End Sub
    Private Sub txtOznObr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOznObr.Validated
        MoiDokumenti.Oznaka_Obrazec = txtOznObr.Text.Trim
    End Sub
    ''' <summary>
    ''' The form height the base class uses. It is 90 more than the 540 set for the tab control.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 630
    End Function
End Class
