' Edits one BazaVozila record on a two-tab MaskOpst form. NacrtajEkran chooses which fields appear
' from TekParam settings: VozilaSkratiDetali "D", "Z" or any other value, AutoAuto, MatDokSoSerBr,
' DrzavaE and the "vozila_ceni" flag. Data moves in two directions. MojVozila_DodeliOdObj copies
' every object property into the controls, and each control's Validated handler writes its value
' back into MojVozila. Before a save, DrugoProveriAkc fills fallback values and runs the AutoAuto
' checks. The second constructor types an external key into the key field through a one-shot
' timer, and CistoPrevzemi (button or F4) copies another stored record into the current one.
Imports BaznaKlasa
Imports SqlBaznaKlasa

''' <summary>
''' Passes the record object, True and AktMoznost to MaskOpst, then supplies the layout, loading and
''' checking steps through the Protected Overrides hooks below.
''' </summary>
Public Class MaskVozila
	Inherits WTrgP.MaskOpst

    ''' <summary>
    ''' WithEvents lets MojVozila_DodeliOdObj run when the object raises DodeliOdObj. Every
    ''' Validated handler writes into this same instance, and CistNov assigns it before any handler
    ''' can fire.
    ''' </summary>
    Public WithEvents MojVozila As BazaVozila
    ''' <summary>
    ''' Created in CistNov rather than here, because its constructor needs MojVozila and the base
    ''' form's four navigation buttons.
    ''' </summary>
    Private WithEvents txtSifra_Art As Kluc
    ''' <summary>
    ''' Key supplied to the second constructor, which bTimer_Tick types into txtSifra_Art after the
    ''' form has started.
    ''' </summary>
    Private bOdnadvorSifArt As String
    ''' <summary>
    ''' Form passed to the second constructor; it stays Nothing when the first constructor is used.
    ''' </summary>
    Private bPovikanOdForm As System.Windows.Forms.Form
    ''' <summary>
    ''' Only the second constructor creates this timer, so with the first constructor it stays
    ''' Nothing and bTimer_Tick never runs.
    ''' </summary>
    Private WithEvents bTimer As System.Windows.Forms.Timer

    Private bDefEdMera As String = "Br."
    ''' <summary>
    ''' Tariff code that DefTarifa puts on a newly defined record, but only if BazaTarifi.ImeDaj
    ''' returns a non-empty name for it.
    ''' </summary>
    Private bDefTarifa As String = "001"
    ''' <summary>
    ''' Subgroup code that DefPodgrupa puts on a newly defined record, under the same rule as the
    ''' tariff: a non-empty name must be found for it.
    ''' </summary>
    Private bDefPodgrupa As String = "000008"
    ''' <summary>
    ''' Shared by txtSopstvenik, txtAdresa, txtTel and txtRokKontrDali. NacrtajEkran binds it to
    ''' this form as its container.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Read once when the form is built. Only the exact value "D" (after Trim) adds the three price
    ''' fields in NacrtajEkran.
    ''' </summary>
    Private VozilaCeni As String = TekParam.ZemiStr("vozila_ceni").Trim

    Private lblImeArt As New Label
    Private lblImeKomint As New Label
    Private lblA As New Label
    Private lblSifra_Art As New Label
    Private lblVid As New Label
    Private lblMarka As New Label
    Private lblKomOznaka As New Label
    Private lblBrSasija As New Label
    Private lblBrMotor As New Label
    Private lblGodProiz As New Label
    Private lblSilaMotor As New Label
    Private lblKubiciMotor As New Label
    Private lblMasaKgr As New Label
    Private lblNosivost As New Label
    Private lblMestaSedenje As New Label
    Private lblMestaStoenje As New Label
    Private lblMestaLifraezenje As New Label
    Private lblFormaKaroser As New Label
    Private lblBojaKaroser As New Label
    Private lblBrojOskiPrikl As New Label
    Private lblTehnOznaka As New Label
    Private lblVarijanta As New Label
    Private lblKateg_ESE As New Label
    Private lblKateg_MKS As New Label
    Private lblProizvoditel As New Label
    Private lblGodMOdel As New Label
    Private lblPogonGorivo As New Label
    Private lblDolzina As New Label
    Private lblRastoj_Oski As New Label
    Private lblOptovar_Oski1 As New Label
    Private lblOptovar_oski2 As New Label
    Private lblMaxMasaPrikl1 As New Label
    Private lblMaxMasaPrikl2 As New Label
    Private lblDozvPnevm1 As New Label
    Private lblDozvPnevm2 As New Label
    Private lblMaxBrzina As New Label
    Private lblRegistracija As New Label
    Private lblTar As New Label
    Private lblPodg As New Label
    Private lblMatUsl As New Label
    Private lblimePodg As New Label
    Private lblBrojVrati As New Label
    Private lblPocKM As New Label
    ''' <summary>
    ''' This field and txtPoteklo below are laid out only when TekParam.DrzavaE is Kosovo, but their
    ''' Validated handlers still write to MojVozila.
    ''' </summary>
    Private WithEvents txtPocKM As New WTrgP.OpstTextBox
    Private lblPoteklo As New Label
    Private WithEvents txtPoteklo As New WTrgP.OpstTextBox

    ''' <summary>
    ''' Each OpstTugaComboBox is built from the named source ("Drugo1" here). Its SelektiranaSifra
    ''' goes to the matching MojVozila property on Validated, and NajdiPrikazi shows the stored code
    ''' and name on load.
    ''' </summary>
    Private WithEvents lstVid As New OpstTugaComboBox("Drugo1", False, OpstSifrovnik.KakovSifrovnikString.SamoIme, False)
    Private WithEvents lstMarka As New OpstTugaComboBox("DrgPodel", False, OpstSifrovnik.KakovSifrovnikString.SamoIme, False)
    Private WithEvents txtKomOznaka As New StrTextBox(40, "", True, Nothing)
    Private WithEvents txtBrSasija As New StrTextBox(30, "", True, Nothing)
    Private WithEvents txtBrMotor As New WTrgP.StrTextBox(30, "", True, Nothing)
    Private WithEvents txtGodProiz As New NumTextBox
    Private WithEvents txtSilaMotor As New NumTextBox
    Private WithEvents txtKubiciMotor As New NumTextBox
    Private WithEvents txtMasaKgr As New NumTextBox
    Private WithEvents txtNosivost As New NumTextBox
    Private WithEvents txtMestaSedenje As New NumTextBox
    Private WithEvents txtMestaStoenje As New NumTextBox
    Private WithEvents txtMestaLezenje As New WTrgP.NumTextBox
    Private WithEvents lstFormaKaroser As New OpstTugaComboBox("Drugo2", False, OpstSifrovnik.KakovSifrovnikString.SamoIme, False)
    Private WithEvents lstBojaKaroser As New OpstTugaComboBox("Drugo3", False, OpstSifrovnik.KakovSifrovnikString.SamoIme, False)
    Private WithEvents txtBrojOskiPrikl As New NumTextBox
    Private WithEvents txtTehnOznaka As New StrTextBox(40, "", True, Nothing)
    Private WithEvents txtVarijanta As New StrTextBox(40, "", True, Nothing)
    Private WithEvents txtKateg_ESE As New StrTextBox(40, "", True, Nothing)
    Private WithEvents txtKateg_MKS As New StrTextBox(40, "", True, Nothing)
    ''' <summary>
    ''' The producer code box shows the looked-up name in lblImeKomint. MojVozila_DodeliOdObj also
    ''' sets that label directly from ImeDobav.
    ''' </summary>
    Private WithEvents txtProizvoditel As New WTrgP.TugaSifra("Komint", 6, lblImeKomint, Nothing, True)
    Private WithEvents txtGodModel As New NumTextBox
    Private WithEvents txtImeArt As New WTrgP.StrTextBox(40, "", True, Nothing)
    Private WithEvents lstPogonGorivo As New OpstTugaComboBox("Drugo4", False, OpstSifrovnik.KakovSifrovnikString.SamoIme, False)
    Private WithEvents txtDolzina As New WTrgP.NumTextBox
    Private WithEvents txtSirina As New WTrgP.NumTextBox
    Private WithEvents txtVisina As New WTrgP.NumTextBox
    Private WithEvents txtRastoj_Oski As New NumTextBox
    Private WithEvents txtOptovar_Oski1 As New NumTextBox
    Private WithEvents txtOptovar_Oski2 As New NumTextBox
    Private WithEvents txtMaxMasaPrikl1 As New NumTextBox
    Private WithEvents txtMaxMasaPrikl2 As New NumTextBox
    Private WithEvents txtDozvPnevm1 As New NumTextBox
    Private WithEvents txtDozvPnevm2 As New NumTextBox
    Private WithEvents txtMaxBrzina As New NumTextBox
    Private WithEvents txtRegistracija As New WTrgP.StrTextBox(10, "", True, Nothing)

    Private grboxOsn As New GroupBox
    Private grboxOsn1 As New GroupBox

    Private WithEvents txtBrojVrati As New NumTextBox
    Private WithEvents MojTabOsnPod As New OpstEdenTabPage("")
    Private WithEvents MojTabVtor As New WTrgP.OpstEdenTabPage("")
    Private WithEvents lstSifTar As New WTrgP.OpstTugaComboBox("Tarifi", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    ''' <summary>
    ''' IIf returns Object, so CType turns it back into the enum. With TekParam.AlfaPodgrupa = "D"
    ''' the list shows name then code; any other value shows code then name.
    ''' </summary>
    Private WithEvents lstSifPodg As New OpstTugaComboBox("Podgrupi", True, _
            CType(IIf(TekParam.AlfaPodgrupa = "D", OpstSifrovnik.KakovSifrovnikString.ImePaSifra, _
                      OpstSifrovnik.KakovSifrovnikString.SifraPaIme), OpstSifrovnik.KakovSifrovnikString), False)

    Private lblSopstvenik As New Label
    Private WithEvents txtSopstvenik As New StrTextBox(40, "", True, GreskaProv)
    Private lblAdresa As New Label
    Private WithEvents txtAdresa As New StrTextBox(40, "", True, GreskaProv)
    Private lblTel As New Label
    Private WithEvents txtTel As New StrTextBox(20, "", True, GreskaProv)
    Private lblSifKup As New Label
    Private lblImeKup As New Label
    ''' <summary>
    ''' Buyer code lookup. SitePodatKup fills the lblImeKup, lbltxtAdresaKup and lbltxtTelKup labels
    ''' for the chosen code.
    ''' </summary>
    Private WithEvents txtSifKup As New TugaSifra("Komint", 6, lblImeKup, Nothing)
    Private lblAdresaKup As New Label
    ''' <summary>
    ''' Read-only display filled by SitePodatKup. It has no Validated handler, so nothing here is
    ''' written back to MojVozila.
    ''' </summary>
    Private WithEvents lbltxtAdresaKup As New Label
    Private lblTelKup As New Label
    Private WithEvents lbltxtTelKup As New Label

    Private WithEvents cmdPrevzPreth As New Button
    Private lblDatGar As New Label

    Private WithEvents txtDatum_Garanc As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblRokKontrDali As New Label
    Private lblDodRokKontrDali As New Label
    ''' <summary>
    ''' One character long. When MatDokSoSerBr = "D", the stored value "S" is shown as "D" and
    ''' written back as "S"; see MojVozila_DodeliOdObj and txtRokKontrDali_Validated.
    ''' </summary>
    Private WithEvents txtRokKontrDali As New WTrgP.StrTextBox(1, "DN", True, GreskaProv)
    Private lblDogcena As New Label
    Private lblMalcena As New Label
    Private lblGotCena As New Label
    Private WithEvents txtDogcena As New NumTextBox("+0")
    Private WithEvents txtMalcena As New NumTextBox("+0")
    Private WithEvents txtGotCena As New NumTextBox("+0")
    Private lblOznakaOdobr As New Label
    Private lblPotvrdaSoobr As New Label
    Private lblDozvPnevm As New Label
    Private lblTipMotor As New Label
    Private lblVrteziMin As New Label
    Private lblVrteziBucava As New Label
    Private lblBucava As New Label
    Private lblSila_Masa As New Label
    Private lblCO2 As New Label
    Private WithEvents txtOznakaOdobr As New WTrgP.OpstTextBox
    Private WithEvents txtPotvrdaSoobr As New WTrgP.OpstTextBox
    Private WithEvents txtDozvPnevm As New WTrgP.OpstTextBox
    Private WithEvents txtTipMotor As New WTrgP.OpstTextBox
    Private WithEvents txtVrteziMin As New WTrgP.NumTextBox
    Private WithEvents txtVrteziBucava As New WTrgP.NumTextBox
    Private WithEvents txtBucava As New WTrgP.NumTextBox
    Private WithEvents txtSila_Masa As New WTrgP.NumTextBox
    Private WithEvents txtCO2 As New WTrgP.NumTextBox

    ''' <summary>
    ''' The order matters: base constructor, then InitializeComponent, then CistNov. CistNov needs
    ''' the navigation buttons that exist only after the designer code has run.
    ''' </summary>
    Sub New(ByVal LokObj As BazaVozila, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        CistNov(LokObj)
    End Sub

    ''' <summary>
    ''' Opens the form already pointed at record wSifArt. The key cannot be typed in here because
    ''' the form is not shown yet, so a timer does it once the message loop is running.
    ''' </summary>
    Sub New(ByVal LokObj As BazaVozila, ByVal AktMoznost As String, _
                ByVal wSifArt As String, ByVal wPovikanOdForm As Form)
        MyBase.New(LokObj, True, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        CistNov(LokObj)
        bOdnadvorSifArt = wSifArt
        bPovikanOdForm = wPovikanOdForm
        ' A Windows Forms timer ticks on the UI thread. The first tick comes about 300 ms after
        ' the message loop starts, which gives DrugoLoad time to focus the key field.
        bTimer = New System.Windows.Forms.Timer()
        bTimer.Interval = 300
        bTimer.Enabled = True
    End Sub

    Private Sub CistNov(ByVal LokObj As BazaVozila)
        MojVozila = LokObj
        ' LokVoz in CistoPrevzemi gets the same setting, so both objects load a record in the same
        ' way.
        MojVozila.ImeTugaSifra = True
        ' Passes the navigation buttons so that the Kluc key field and the base form's
        ' previous/next/first/last buttons work on the same MojVozila.
        txtSifra_Art = New Kluc("Vozila", TekParam.ArtSir, MojVozila, _
                                                  Me.cmdNazad, Me.cmdNapred, Me.cmdPrv, Me.cmdPosleden)
    End Sub

    ''' <summary>
    ''' Runs once: the timer is disabled first so later ticks cannot repeat it. The key is then
    ''' written into txtSifra_Art and Enter is sent to the focused control, as if the user had typed
    ''' the key. Any exception is swallowed, so a failed pre-fill leaves an empty, usable form.
    ''' </summary>
    Private Sub bTimer_Tick(ByVal sender As Object, _
                            ByVal e As System.EventArgs) Handles bTimer.Tick
        bTimer.Enabled = False
        Try
            txtSifra_Art.Text = bOdnadvorSifArt
            SendKeys.Send(vbCr)
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds both tab pages in the order fields should appear. Each TekParam branch adds a control
    ''' at most once. For example, lstPogonGorivo goes on the first tab when AutoAuto is set and the
    ''' mode is not "Z"; in every other case it goes on the second tab. lstSifPodg goes on the first
    ''' tab with AutoAuto and on the second tab otherwise.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim ToolTip1 As New ToolTip
        ' Binds the shared ErrorProvider to this form so its error icons can appear beside the
        ' text boxes that were given it.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("qwe", TocnaVisina, _
              TekProm.fontTekNum, 9, 750)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        ' Uses the same condition as TocnaVisina. When it holds, the tab area is 480 high and the
        ' form is 610; otherwise they are 520 and 640.
        If TekParam.VozilaSkratiDetali = "D" OrElse _
                TekParam.VozilaSkratiDetali = "Z" OrElse _
                TekParam.DrzavaE = RegSet.Drzavi.Kosovo Then
            NovTabCelAnchorGore(MojTabCel, 480)
        Else
            NovTabCelAnchorGore(MojTabCel, 520)
        End If

        NovTabEden("m-osnpod", MojTabOsnPod, MojTabCel)
        NovContainer(MojTabOsnPod)

        KonfPrvGoreY = 5
        PosirokiLabeliDesno(15)

        NovGroup(grboxOsn)

        ' In AutoAuto mode the key field takes the "m-brsasia" caption. That caption is used for
        ' txtBrSasija otherwise, and DefSasija copies the key into BrSasija for new records in
        ' this mode.
        If TekParam.AutoAuto Then
            DodPole("m-brsasia", 16, lblSifra_Art, txtSifra_Art)
        Else
            DodPole("Sifra", 16, lblSifra_Art, txtSifra_Art)
        End If

        DodPole("m-komoznaka", 18, lblKomOznaka, txtKomOznaka)
        ' Puts the copy button beside the commercial-mark row. TabStop is False so keyboard entry
        ' skips it; F4 reaches the same action through Me_KeyDown.
        DodPoleDesnoBezLbl(20, cmdPrevzPreth, lblKomOznaka, 35)
        cmdPrevzPreth.Text = resTek.GetStrRob("cmd-prevz-vozilo") + " (F4)"
        cmdPrevzPreth.TabStop = False

        DodPole("m-vid", 12, lblVid, lstVid)
        DodPole("m-marka", 12, lblMarka, lstMarka)
        ' With AutoAuto, registration is on the first tab. Without it, registration appears on the
        ' second tab only when the mode is neither "D" nor "Z", so in those two modes it is not
        ' shown at all.
        If TekParam.AutoAuto Then
            DodPoleDesno("regist", 12, lblRegistracija, txtRegistracija)
        End If
        DodPole("m-imeart", 30, lblA, txtImeArt)
        If TekParam.MatDokSoSerBr = "D" Then
            DodPole("evid-ser-br", 2, lblRokKontrDali, _
                 txtRokKontrDali, lblDodRokKontrDali, "m-dod-dane")
        End If

        ' Mode "Z" replaces the chassis-number and motor-number rows with motor type and the
        ' DozvPnevm text field.
        If TekParam.VozilaSkratiDetali = "Z" Then
            DodPole("tip-motor", 12, lblTipMotor, txtTipMotor)
            DodPoleDesno("dozv-pnevm", 20, lblDozvPnevm, txtDozvPnevm)
        Else
            DodPole("m-brsasia", 18, lblBrSasija, txtBrSasija)
            DodPole("m-brmotor", 18, lblBrMotor, txtBrMotor)
        End If

        DodPole("m-godproiz", 5, lblGodProiz, txtGodProiz)
        If TekParam.AutoAuto Then
            DodPoleDesno(AltIm.NajdiOpcImeMaska("Podgrupa"), 15, lblPodg, lstSifPodg)
        End If

        ' The guarantee date appears only in the full mode, neither "D" nor "Z". "D" keeps the
        ' motor-power row, and "Z" drops both.
        If TekParam.VozilaSkratiDetali <> "Z" Then
            If TekParam.VozilaSkratiDetali = "D" Then
                DodPole("m-silamotor", 5, lblSilaMotor, txtSilaMotor)
            Else
                DodPole("dat_gar", 8, lblDatGar, txtDatum_Garanc)
                DodPoleDesno("m-silamotor", 5, lblSilaMotor, txtSilaMotor)
            End If
        End If

        DodPole("m-kubicimotor", 5, lblKubiciMotor, txtKubiciMotor)
        If TekParam.VozilaSkratiDetali <> "Z" Then
            DodPoleDesno("m-masakgr", 5, lblMasaKgr, txtMasaKgr)
        End If

        If TekParam.VozilaSkratiDetali <> "Z" Then
            DodPole("m-nosivost", 5, lblNosivost, txtNosivost)
            DodPoleDesno("m-brvrati", 4, lblBrojVrati, txtBrojVrati)
        End If

        If TekParam.DrzavaE = RegSet.Drzavi.Kosovo Then
            DodPole("poc-km", 10, lblPocKM, txtPocKM)
            DodPoleDesno("poteklo", 15, lblPoteklo, txtPoteklo)
        End If

        DodPole("m-sed", 2, lblMestaSedenje, txtMestaSedenje)
        If TekParam.VozilaSkratiDetali <> "Z" Then
            ' Places three seat counts on one row. Lezenje's Left repeats the spacing between the
            ' first two. For example, Sedenje at 200 and Stoenje at 260 put Lezenje at 320.
            DodPoleDesnoBezLbl(2, txtMestaStoenje, lblMestaSedenje, 18)
            DodPoleDesnoBezLbl(2, txtMestaLezenje, lblMestaSedenje, 24)
            txtMestaLezenje.Left = txtMestaStoenje.Left + (txtMestaStoenje.Left - txtMestaSedenje.Left)
            If TekParam.AutoAuto Then
                DodPoleDesno("m-poggor", 10, lblPogonGorivo, lstPogonGorivo)
            End If
        End If

        NadoluTek(0.2F)
        DodPole("m-karoser", 11, lblFormaKaroser, lstFormaKaroser)
        DodPoleDesno("m-bojakaroser", 11, lblBojaKaroser, lstBojaKaroser)
        ' The axle count is left out in Kosovo. FokusirajPrvTabPoslednoPole still targets this
        ' box.
        If TekParam.DrzavaE <> RegSet.Drzavi.Kosovo Then
            DodPole("m-broski", 2, lblBrojOskiPrikl, txtBrojOskiPrikl)
        End If

        If TekParam.VozilaSkratiDetali = "Z" Then
            DodPole("ozn-odobr", 12, lblOznakaOdobr, txtOznakaOdobr)
            DodPoleDesno("potv-sos", 15, lblPotvrdaSoobr, txtPotvrdaSoobr)
        End If

        ' The owner or buyer block appears only in the full mode. AutoAuto uses a buyer code with
        ' read-only address and phone labels; otherwise the owner, address and phone are free
        ' text.
        If TekParam.VozilaSkratiDetali <> "D" AndAlso _
                TekParam.VozilaSkratiDetali <> "Z" Then
            NadoluTek(0.2F)
            If TekParam.AutoAuto Then
                DodPoleOpis("m-kupuvac", 6, lblSifKup, txtSifKup, lblImeKup, 10)
                DodPole("m-adresa", 25, lblAdresaKup, lbltxtAdresaKup)
                DodPole("m-tel", 15, lblTelKup, lbltxtTelKup)
            Else
                DodPole("m-sopstv", 25, lblSopstvenik, txtSopstvenik)
                DodPole("m-adresa", 25, lblAdresa, txtAdresa)
                DodPole("m-tel", 15, lblTel, txtTel)
            End If
        End If

        ' Captions come from TekParam.CenaNaslov1 to CenaNaslov3 with PrefixNeKod in front. Each
        ' caption is one point larger than KonfDefTockiFont.
        If VozilaCeni = "D" Then
            DodPole(PrefixNeKod + TekParam.CenaNaslov1, 7, lblDogcena, txtDogcena)
            lblDogcena.Font = New Font(TekProm.fontTek, KonfDefTockiFont + 1)
            DodPoleDesno(PrefixNeKod + TekParam.CenaNaslov2, 7, lblMalcena, txtMalcena)
            lblMalcena.Font = New Font(TekProm.fontTek, KonfDefTockiFont + 1)
            DodPole(PrefixNeKod + TekParam.CenaNaslov3, 7, lblGotCena, txtGotCena)
            lblGotCena.Font = New Font(TekProm.fontTek, KonfDefTockiFont + 1)
        End If

        ZavrsiGroup(700)
        MojTabOsnPod.Text = resTek.GetStrRob("p-osn_pod")

        NovTabEden("m-dodatno", MojTabVtor, MojTabCel)
        NovContainer(MojTabVtor)
        NovGroup(grboxOsn1)

        DodPole("m-tehozn", 20, lblTehnOznaka, txtTehnOznaka)
        DodPole("m-var", 20, lblVarijanta, txtVarijanta)
        DodPole("m-kategese", 10, lblKateg_ESE, txtKateg_ESE)
        ' The MKS category is left out in mode "Z" and in Kosovo. Its label is made 8 taller, in
        ' the same way as lblOptovar_oski2 below.
        If TekParam.VozilaSkratiDetali <> "Z" AndAlso _
                TekParam.DrzavaE <> RegSet.Drzavi.Kosovo Then
            DodPoleDesno("m-kategmks", 10, lblKateg_MKS, txtKateg_MKS)
            lblKateg_MKS.Height += 8
        End If

        DodPoleOpis("p-proizv", 7, lblProizvoditel, txtProizvoditel, lblImeKomint, 10)
        If TekParam.VozilaSkratiDetali = "Z" Then
            DodPole("m-poggor", 10, lblPogonGorivo, lstPogonGorivo)
        Else
            DodPole("m-godmodel", 4, lblGodMOdel, txtGodModel)
            If Not TekParam.AutoAuto Then
                DodPoleDesno("m-poggor", 10, lblPogonGorivo, lstPogonGorivo)
            End If
        End If

        ' Length, width and height share one row. Visina's Left is set the same way as the seat
        ' counts, repeating the spacing between Dolzina and Sirina.
        DodPole("m-dolz-sir-vis", 5, lblDolzina, txtDolzina)
        DodPoleDesnoBezLbl(5, txtSirina, lblDolzina, 21)
        DodPoleDesnoBezLbl(5, txtVisina, lblDolzina, 27)
        txtVisina.Left = txtSirina.Left + (txtSirina.Left - txtDolzina.Left)

        NadoluTek(0.2F)
        If TekParam.VozilaSkratiDetali <> "Z" AndAlso _
                TekParam.DrzavaE <> RegSet.Drzavi.Kosovo Then
            DodPole("m-rast", 5, lblRastoj_Oski, txtRastoj_Oski)
            DodPole("m-optovar1", 5, lblOptovar_Oski1, txtOptovar_Oski1)
            DodPoleDesno("m-optovar2", 5, lblOptovar_oski2, txtOptovar_Oski2)
            lblOptovar_oski2.Height += 8
        End If

        If TekParam.VozilaSkratiDetali <> "Z" AndAlso _
                TekParam.DrzavaE <> RegSet.Drzavi.Kosovo Then
            DodPole("m-masa1", 5, lblMaxMasaPrikl1, txtMaxMasaPrikl1)
            DodPoleDesno("m-masa2", 5, lblMaxMasaPrikl2, txtMaxMasaPrikl2)
            DodPole("m-pnev1", 2, lblDozvPnevm1, txtDozvPnevm1)
            DodPoleDesno("m-pnev2", 2, lblDozvPnevm2, txtDozvPnevm2)
        End If

        DodPole("brzina", 5, lblMaxBrzina, txtMaxBrzina)
        ' Fields that only mode "Z" shows: revolutions, power-to-mass, noise and CO2.
        If TekParam.VozilaSkratiDetali = "Z" Then
            DodPoleDesno("vrtezi-min", 7, lblVrteziMin, txtVrteziMin)
            DodPole("odnos-silina-masa", 7, lblSila_Masa, txtSila_Masa)
            DodPole("stac-bucava", 7, lblBucava, txtBucava)
            DodPoleDesno("pri-vrtezi", 7, lblVrteziBucava, txtVrteziBucava)
            DodPole("CO2", 7, lblCO2, txtCO2)
        End If

        If TekParam.VozilaSkratiDetali <> "D" AndAlso _
                TekParam.VozilaSkratiDetali <> "Z" AndAlso _
                Not TekParam.AutoAuto Then
            DodPole("regist", 8, lblRegistracija, txtRegistracija)
        End If

        DodPole("tarifa", 15, lblTar, lstSifTar)
        If Not TekParam.AutoAuto Then
            DodPole(AltIm.NajdiOpcImeMaska("Podgrupa"), 15, lblPodg, lstSifPodg)
        End If

        ZavrsiGroup(700)
    End Sub

    ''' <summary>
    ''' Returning True turns on the base form's navigation buttons; the two overrides below do the
    ''' same for the overview and preview features.
    ''' </summary>
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Must match the tab height chosen in NacrtajEkran: the same condition gives 610 for a 480 tab
    ''' area and 640 for a 520 one.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        If TekParam.VozilaSkratiDetali = "D" OrElse _
        TekParam.VozilaSkratiDetali = "Z" OrElse _
        TekParam.DrzavaE = RegSet.Drzavi.Kosovo Then
            Return 610
        End If
        Return 640
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function
    Protected Overrides Function MozePreviewNavig() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Opens on the first tab with focus on the key field, which bTimer_Tick relies on when it
    ''' sends Enter. The code and text fields get a size-10 fontTekLat font. VoForma gives the key
    ''' field a reference to this form.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        MojTabCel.SelectedTab = MojTabOsnPod
        SendKeys.Send(vbTab)
        txtSifra_Art.Focus()
        Dim tbFont As Font = New Font(TekProm.fontTekLat, 10)
        txtBrMotor.Font = tbFont
        txtBrSasija.Font = tbFont
        txtRegistracija.Font = tbFont
        txtKomOznaka.Font = tbFont
        txtTehnOznaka.Font = tbFont
        txtVarijanta.Font = tbFont
        txtImeArt.Font = tbFont
        lstMarka.Font = tbFont
        txtSifra_Art.VoForma = Me
    End Sub

    ''' <summary>
    ''' Resets the object with Odnovo, then calls MojVozila_DodeliOdObj directly so the controls
    ''' show the reset values. Focus goes back to the key field only if it is enabled.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojVozila.Odnovo()
        MojVozila_DodeliOdObj()

        If txtSifra_Art.Enabled Then
            Me.MojTabCel.SelectedTab = MojTabOsnPod
            Me.ActiveControl = txtSifra_Art
        End If
    End Sub

    ''' <summary>
    ''' Copies every MojVozila property into its control. After that, it applies the new-record
    ''' defaults and the AutoAuto chassis lock. It runs on the DodeliOdObj event and is also called
    ''' directly by OdPocetok and CistoPrevzemi.
    ''' </summary>
    Private Sub MojVozila_DodeliOdObj() Handles MojVozila.DodeliOdObj
        With MojVozila
            txtImeArt.Text = .ImeArt
            lstVid.NajdiPrikazi(.Drugo1, .ImeDrugo1)
            lstMarka.NajdiPrikazi(.DrgPodel, .ImeBrand)
            txtKomOznaka.Text = .KomOznaka
            txtBrSasija.Text = .BrSasija
            txtBrMotor.Text = .BrMotor
            txtGodProiz.Text = .GodProiz.ToString
            txtSilaMotor.Text = .SilaMotor.ToString
            txtKubiciMotor.Text = .KubiciMotor.ToString
            txtMasaKgr.Text = .MasaKgr.ToString
            txtNosivost.Text = .Nosivost.ToString
            txtMestaSedenje.Text = .MestaSedenje.ToString
            txtMestaLezenje.Text = .MestaLezenje.ToString
            txtMestaStoenje.Text = .MestaStoenje.ToString
            txtBrojOskiPrikl.Text = .BrojOskiPrikl.ToString
            lstSifTar.NajdiPrikazi(.Sifra_Tar, .ImeTarifa)
            lstSifPodg.NajdiPrikazi(.Sifra_podg, .ImePodgrupa)
            txtVarijanta.Text = .VarijIzvedba
            txtKateg_ESE.Text = .Kateg_ESE
            txtKateg_MKS.Text = .Kateg_MKS

            ' The producer code and name are set separately; the name comes from ImeDobav, not
            ' from a fresh lookup.
            txtProizvoditel.Text = .Kto
            lblImeKomint.Text = .ImeDobav
            txtGodModel.Text = .GodModel.ToString
            lstPogonGorivo.NajdiPrikazi(.Drugo4, .ImeDrugo4)
            txtDolzina.Text = .Dolzina.ToString
            txtSirina.Text = .Sirina.ToString
            txtVisina.Text = .Visina.ToString
            txtRastoj_Oski.Text = .Rastoj_Oski.ToString
            txtOptovar_Oski1.Text = .Optovar_Oski1.ToString
            txtOptovar_Oski2.Text = .Optovar_Oski2.ToString
            txtMaxMasaPrikl1.Text = .MaxMasaPrikl1.ToString
            txtMaxMasaPrikl2.Text = .MaxMasaPrikl2.ToString
            txtDozvPnevm1.Text = .DozvPnevm1.ToString
            txtDozvPnevm2.Text = .DozvPnevm2.ToString
            txtMaxBrzina.Text = .MaxBrzina.ToString
            txtRegistracija.Text = .Registracija
            lstFormaKaroser.NajdiPrikazi(.Drugo2, .ImeDrugo2)
            lstBojaKaroser.NajdiPrikazi(.Drugo3, .ImeDrugo3)
            txtTehnOznaka.Text = .TehnOznaka
            txtBrojVrati.Text = .BrojVrati.ToString
            txtSopstvenik.Text = .Sopstvenik.ToString
            txtAdresa.Text = .Adresa.ToString
            txtTel.Text = .Telefon.ToString
            txtDatum_Garanc.Value = .Datum_Garanc

            txtDogcena.Text = .Dogcena.ToString
            txtMalcena.Text = .Malcena.ToString
            txtGotCena.Text = .Gotcena.ToString
            txtOznakaOdobr.Text = .OznakaOdobr
            txtPotvrdaSoobr.Text = .PotvrdaSoobr
            txtDozvPnevm.Text = .DozvPnevm
            txtTipMotor.Text = .TipMotor
            txtVrteziMin.Text = .VrteziMin.ToString
            txtVrteziBucava.Text = .VrteziBucava.ToString
            txtBucava.Text = .Bucava.ToString
            txtSila_Masa.Text = .Sila_Masa.ToString
            txtCO2.Text = .CO2.ToString
            ' Display mapping, reversed in txtRokKontrDali_Validated. With MatDokSoSerBr = "D", a
            ' stored "S" is shown as "D". With any other setting, the stored value is shown
            ' unchanged.
            If TekParam.MatDokSoSerBr = "D" AndAlso .RokKontrDali = "S" Then
                txtRokKontrDali.Text = "D"
            Else
                txtRokKontrDali.Text = .RokKontrDali
            End If
            txtPocKM.Text = .Poc_KM
            txtPoteklo.Text = .Poteklo
            txtSifKup.Text = .Sifra_Kup
            ' Refreshes the buyer name, address and phone labels for the code just shown, or
            ' clears them if the code does not load.
            SitePodatKup(.Sifra_Kup)

            ' Applies only to a record newly defined under the entered key. It sets the default
            ' tariff and subgroup, and in AutoAuto mode it also copies the key into BrSasija.
            If .SostObj = SostDataObj.DefiniranNov Then
                DefTarifa()
                DefPodgrupa()
                If TekParam.AutoAuto Then
                    DefSasija()
                End If

                .PostaviCepnatKogaVekeMoras(False)

                ' When PrefixForsSer is set and PrefixForsSerNapustiv is not "D",
                ' Kluc.DozvKakoSifraNaVozilo must accept the key. If it does not, a message is
                ' shown, the action is cancelled, and Return skips the chassis lock below.
                If TekParam.PrefixForsSer <> "" AndAlso _
                    TekParam.PrefixForsSerNapustiv <> "D" AndAlso _
                    Not Kluc.DozvKakoSifraNaVozilo(txtSifra_Art.Text) Then
                    Msg.Kazi("nedozv-sifra-vozilo")
                    Ponisti_Akc(True)
                    Return
                End If

            End If

            ' In AutoAuto mode the chassis box is disabled for both new and loaded records, since
            ' DefSasija derives it from the key. CistoPrevzemi reads this Enabled state to decide
            ' where to put focus.
            If .SostObj = SostDataObj.DefiniranNov OrElse _
                .SostObj = SostDataObj.DefiniranOdBaza Then
                If TekParam.AutoAuto Then
                    txtBrSasija.Enabled = False
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Runs before saving and returns False to stop the save. The fixed SMatUsl, EdM and Karakt
    ''' values and the KomOznaka fallbacks are written first, so they remain on the object even when
    ''' an AutoAuto check fails afterwards.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        With MojVozila
            .SMatUsl = "M"
            .EdM = "Br."
            .Karakt = Nothing

            ' Blank or whitespace-only values take KomOznaka. For example, TehnOznaka "  " with
            ' KomOznaka "A1" becomes "A1". The Enter handlers for both fields offer the same
            ' default.
            If .TehnOznaka.Trim = "" Then
                .TehnOznaka = .KomOznaka
            End If

            If .VarijIzvedba.Trim = "" Then
                .VarijIzvedba = .KomOznaka
            End If

            ' True when BazaVozila.GoImaLi does not find the current key, so it tells the save
            ' whether the key is already stored.
            .Fors_SP_Zacuvaj = Not BazaVozila.GoImaLi(.Sifra_Art)

            ' AutoAuto requires both a registration and a buyer code. The message shown is the
            ' resource text of the missing field's caption.
            If TekParam.AutoAuto Then
                If .Registracija.Trim = "" Then
                    MessageBox.Show(resTek.GetStrRob("regist"))
                    Return False
                End If

                If .Sifra_Kup.Trim = "" Then
                    MessageBox.Show(resTek.GetStrRob("m-kupuvac"))
                    Return False
                End If
            End If

        End With

        Return True
    End Function

    ''' <summary>
    ''' From here on, each Validated handler copies one control back into MojVozila. A value
    ''' therefore reaches the object only after its control has been left and validated. Text goes
    ''' in as typed or trimmed, and numbers go through Konv conversions.
    ''' </summary>
    Private Sub txtImeArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtImeArt.Validated
        MojVozila.ImeArt = txtImeArt.Text.ToString
    End Sub

    Private Sub lstVid_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles lstVid.Validated
        MojVozila.Drugo1 = lstVid.SelektiranaSifra.Trim
    End Sub

    Private Sub lstMarka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles lstMarka.Validated
        MojVozila.DrgPodel = lstMarka.SelektiranaSifra.Trim
    End Sub

    Private Sub txtProizvoditel_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtProizvoditel.Validated
        MojVozila.Kto = txtProizvoditel.Text
    End Sub

    Private Sub lstSifPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles lstSifPodg.Validated
        MojVozila.Sifra_podg = lstSifPodg.SelektiranaSifra
    End Sub

    Private Sub txtDogcena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtDogcena.Validated
        ' The price is parsed with Konv.TxtVoDec and then shown again from the object, so the box
        ' displays the stored decimal and not the raw text. The other two prices work the same
        ' way.
        MojVozila.Dogcena = Konv.TxtVoDec(txtDogcena.Text)
        txtDogcena.Text = MojVozila.Dogcena.ToString
    End Sub
    Private Sub txtMalcena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles txtMalcena.Validated
        MojVozila.Malcena = Konv.TxtVoDec(txtMalcena.Text)
        txtMalcena.Text = MojVozila.Malcena.ToString
    End Sub

    Private Sub txtGotcena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtGotCena.Validated
        MojVozila.Gotcena = Konv.TxtVoDec(txtGotCena.Text)
        txtGotCena.Text = MojVozila.Gotcena.ToString
    End Sub

    Private Sub lstPogonGorivo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles lstPogonGorivo.Validated
        MojVozila.Drugo4 = lstPogonGorivo.SelektiranaSifra.Trim
    End Sub

    Private Sub lstFormaKaroser_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles lstFormaKaroser.Validated
        MojVozila.Drugo2 = lstFormaKaroser.SelektiranaSifra.Trim
    End Sub

    Private Sub lstBojaKaroser_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles lstBojaKaroser.Validated
        MojVozila.Drugo3 = lstBojaKaroser.SelektiranaSifra.Trim
    End Sub

    Private Sub txtKomOznaka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtKomOznaka.Validated
        MojVozila.KomOznaka = txtKomOznaka.Text
    End Sub

    Private Sub txtTehnOznaka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtTehnOznaka.Validated
        MojVozila.TehnOznaka = txtTehnOznaka.Text
    End Sub

    Private Sub txtVarijanta_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtVarijanta.Validated
        MojVozila.VarijIzvedba = txtVarijanta.Text
    End Sub
    Private Sub txtKAteg_ESE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtKateg_ESE.Validated
        MojVozila.Kateg_ESE = txtKateg_ESE.Text
    End Sub
    Private Sub txtKAteg_MKS_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtKateg_MKS.Validated
        MojVozila.Kateg_MKS = txtKateg_MKS.Text
    End Sub

    Private Sub txtBrSasija_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtBrSasija.Validated
        MojVozila.BrSasija = txtBrSasija.Text
    End Sub

    Private Sub txtBrMOtor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtBrMotor.Validated
        MojVozila.BrMotor = txtBrMotor.Text

    End Sub

    Private Sub txtGodProiz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtGodProiz.Validated
        ' Whole-number fields use Konv.ObjVoInt. KubiciMotor uses Konv.ObjVoDec, and CO2 and
        ' Sila_Masa use TxtVoDec.
        MojVozila.GodProiz = Konv.ObjVoInt(txtGodProiz.Text)
    End Sub

    Private Sub txtGodmodel_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles txtGodModel.Validated
        MojVozila.GodModel = Konv.ObjVoInt(txtGodModel.Text)
    End Sub

    Private Sub txtSilaMotor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtSilaMotor.Validated
        MojVozila.SilaMotor = Konv.ObjVoInt(txtSilaMotor.Text)
    End Sub

    Private Sub txtKubiciMOtor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtKubiciMotor.Validated
        MojVozila.KubiciMotor = Konv.ObjVoDec(txtKubiciMotor.Text)
    End Sub

    Private Sub txtNosivost_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtNosivost.Validated
        MojVozila.Nosivost = Konv.ObjVoInt(txtNosivost.Text)
    End Sub

    Private Sub txtMasaKgr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtMasaKgr.Validated
        MojVozila.MasaKgr = Konv.ObjVoInt(txtMasaKgr.Text)
    End Sub

    Private Sub txtDolzina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtDolzina.Validated
        MojVozila.Dolzina = Konv.ObjVoInt(txtDolzina.Text)
    End Sub

    Private Sub txtSirina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtSirina.Validated
        MojVozila.Sirina = Konv.ObjVoInt(txtSirina.Text)
    End Sub

    Private Sub txtVisina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtVisina.Validated
        MojVozila.Visina = Konv.ObjVoInt(txtVisina.Text)
    End Sub

    Private Sub txtRastoj_oski_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtRastoj_Oski.Validated
        MojVozila.Rastoj_Oski = Konv.ObjVoInt(txtRastoj_Oski.Text)
    End Sub

    Private Sub txtOptpvar_Oski1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtOptovar_Oski1.Validated
        MojVozila.Optovar_Oski1 = Konv.ObjVoInt(txtOptovar_Oski1.Text)
    End Sub

    Private Sub txtOptpvar_Oski2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtOptovar_Oski2.Validated
        MojVozila.Optovar_Oski2 = Konv.ObjVoInt(txtOptovar_Oski2.Text)
    End Sub

    Private Sub txtBrojOskiPrikl_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtBrojOskiPrikl.Validated
        MojVozila.BrojOskiPrikl = Konv.ObjVoInt(txtBrojOskiPrikl.Text)
    End Sub

    Private Sub txtMaxMasaPrikl1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtMaxMasaPrikl1.Validated
        MojVozila.MaxMasaPrikl1 = Konv.ObjVoInt(txtMaxMasaPrikl1.Text)
    End Sub

    Private Sub txtMaxMasaPrikl2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtMaxMasaPrikl2.Validated
        MojVozila.MaxMasaPrikl2 = Konv.ObjVoInt(txtMaxMasaPrikl2.Text)
    End Sub

    Private Sub txtDozvPnevm1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtDozvPnevm1.Validated
        MojVozila.DozvPnevm1 = Konv.ObjVoInt(txtDozvPnevm1.Text)
    End Sub

    Private Sub txtDozvPnevm2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtDozvPnevm2.Validated
        MojVozila.DozvPnevm2 = Konv.ObjVoInt(txtDozvPnevm2.Text)
    End Sub

    Private Sub txtMestaSedenje_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtMestaSedenje.Validated
        MojVozila.MestaSedenje = Konv.ObjVoInt(txtMestaSedenje.Text)
    End Sub
    Private Sub txtPocKM_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtPocKM.Validated
        MojVozila.Poc_KM = txtPocKM.Text
    End Sub

    Private Sub txtPoteklo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtPoteklo.Validated
        MojVozila.Poteklo = txtPoteklo.Text
    End Sub


    Private Sub txtMestaStoenje_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtMestaStoenje.Validated
        MojVozila.MestaStoenje = Konv.ObjVoInt(txtMestaStoenje.Text)
    End Sub

    Private Sub txtMaxBrzina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtMaxBrzina.Validated
        MojVozila.MaxBrzina = Konv.ObjVoInt(txtMaxBrzina.Text)
    End Sub

    Private Sub txtRegistracija_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtRegistracija.Validated
        MojVozila.Registracija = Konv.ObjVoStr(txtRegistracija.Text)
    End Sub
    Private Sub txtMestaLezenje_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtMestaLezenje.Validated
        MojVozila.MestaLezenje = Konv.ObjVoInt(txtMestaLezenje.Text)
    End Sub

    ''' <summary>
    ''' Offers a name only when the field is blank. It joins the selected make name and KomOznaka
    ''' with a space and trims the result: "ABC" and "Q5" give "ABC Q5", and an empty make gives
    ''' just "Q5".
    ''' </summary>
    Private Sub txtImeArt_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles txtImeArt.Enter
        If txtImeArt.Text.Trim = "" Then
            txtImeArt.Text = (lstMarka.SelektiranoIme.Trim + " " + txtKomOznaka.Text).Trim
        End If
    End Sub
    ''' <summary>
    ''' Fills only a truly empty field: unlike txtImeArt_Enter, spaces are not trimmed first. The
    ''' value is copied from KomOznaka.
    ''' </summary>
    Private Sub txtVarijanta_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles txtVarijanta.Enter
        If txtVarijanta.Text = "" Then
            txtVarijanta.Text = txtKomOznaka.Text.ToString
        End If
    End Sub

    Private Sub txtBrojVrati_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                    Handles txtBrojVrati.Validated
        MojVozila.BrojVrati = Konv.ObjVoInt(txtBrojVrati.Text)
    End Sub

    Private Sub txtSopstvenik_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                    Handles txtSopstvenik.Validated
        MojVozila.Sopstvenik = txtSopstvenik.Text.Trim
    End Sub

    ''' <summary>
    ''' Stores the trimmed buyer code and refreshes the three buyer labels at once, so the screen
    ''' always matches the code now in MojVozila.
    ''' </summary>
    Private Sub txtSifKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtSifKup.Validated
        MojVozila.Sifra_Kup = txtSifKup.Text.Trim
        SitePodatKup(MojVozila.Sifra_Kup)
    End Sub
    Private Sub txtAdresa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtAdresa.Validated
        MojVozila.Adresa = txtAdresa.Text.Trim
    End Sub

    Private Sub txtTel_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtTel.Validated
        MojVozila.Telefon = txtTel.Text.Trim
    End Sub

    ''' <summary>
    ''' Same default as txtVarijanta_Enter: an empty field takes KomOznaka when entered.
    ''' </summary>
    Private Sub txtTehnOznaka_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles txtTehnOznaka.Enter
        If txtTehnOznaka.Text = "" Then
            txtTehnOznaka.Text = txtKomOznaka.Text.ToString
        End If
    End Sub

    Private Sub txtDatum_Garanc_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtDatum_Garanc.Validated
        MojVozila.Datum_Garanc = txtDatum_Garanc.Value
    End Sub
    Private Sub txtCO2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtCO2.Validated
        MojVozila.CO2 = Konv.TxtVoDec(txtCO2.Text)
    End Sub

    Private Sub txtOznakaOdobr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles txtOznakaOdobr.Validated
        MojVozila.OznakaOdobr = txtOznakaOdobr.Text.Trim
    End Sub

    Private Sub txtPotvrdaSoobr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles txtPotvrdaSoobr.Validated
        MojVozila.PotvrdaSoobr = txtPotvrdaSoobr.Text.Trim
    End Sub
    Private Sub txtDozvPnevm_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles txtDozvPnevm.Validated
        MojVozila.DozvPnevm = txtDozvPnevm.Text.Trim
    End Sub
    Private Sub txtTipMotor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles txtTipMotor.Validated
        MojVozila.TipMotor = txtTipMotor.Text.Trim
    End Sub

    ''' <summary>
    ''' These counts use Konv.TxtVoInt, while the other whole-number fields use ObjVoInt.
    ''' </summary>
    Private Sub txtVrteziMin_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles txtVrteziMin.Validated
        MojVozila.VrteziMin = Konv.TxtVoInt(txtVrteziMin.Text)
    End Sub
    Private Sub txtVrteziBucava_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles txtVrteziBucava.Validated
        MojVozila.VrteziBucava = Konv.TxtVoInt(txtVrteziBucava.Text)
    End Sub
    Private Sub txtBucava_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles txtBucava.Validated
        MojVozila.Bucava = Konv.TxtVoInt(txtBucava.Text)
    End Sub
    Private Sub txtSila_Masa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles txtSila_Masa.Validated
        MojVozila.Sila_Masa = Konv.TxtVoDec(txtSila_Masa.Text)
    End Sub

    ''' <summary>
    ''' Opens the overview through IzvEdnost.PregVozila with the argument "G".
    ''' </summary>
    Protected Overrides Sub CistPregled()
        IzvEdnost.PregVozila("G")
    End Sub
    ''' <summary>
    ''' The default copy count comes from the "F3VozIzjava" parameter, and zero or a negative value
    ''' becomes 1. Izbor.Opcii asks the user before printing, and if it returns False nothing is
    ''' printed. Each loop pass prints one document for the key in txtSifra_Art.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        Dim KolkuDoc As Integer
        KolkuDoc = TekParam.ZemiInt("F3VozIzjava")
        If KolkuDoc <= 0 Then
            KolkuDoc = 1
        End If
        If KolkuDoc = 0 OrElse Not Izbor.Opcii( _
                 "pec-dokumenti", _
                 "kolku-dokumenti", _
                 KolkuDoc) Then
            Exit Sub
        End If

        Dim LokNapravi As Integer

        ' Lets pending window messages run, such as repainting after the dialog closes, before the
        ' print calls take over the UI thread.
        System.Windows.Forms.Application.DoEvents()

        For LokNapravi = 1 To KolkuDoc
            IzvMater.PecatiIzjava("E", txtSifra_Art.Text, True, 1, "")
        Next

    End Sub

    ''' <summary>
    ''' Enter in the phone box jumps to the first field of the second tab. The phone box is only
    ''' laid out in the full mode without AutoAuto.
    ''' </summary>
    Private Sub txtTel_KeyDown(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.KeyEventArgs) _
            Handles txtTel.KeyDown
        If e.KeyCode = Keys.Enter Then
            FokusirajVtorTabPrvoPole()
        End If
    End Sub

    ''' <summary>
    ''' Up arrow in the second tab's first field goes back to the first tab.
    ''' </summary>
    Private Sub txtTehnOznaka_KeyDown(ByVal sender As Object, _
                    ByVal e As System.Windows.Forms.KeyEventArgs) _
                    Handles txtTehnOznaka.KeyDown
        If e.KeyCode = Keys.Up Then
            FokusirajPrvTabPoslednoPole()
        End If
    End Sub

    ''' <summary>
    ''' The tab is selected before Focus, because a control on a hidden tab page is not visible and
    ''' cannot take focus.
    ''' </summary>
    Private Sub FokusirajVtorTabPrvoPole()
        MojTabCel.SelectedTab = MojTabVtor

        txtTehnOznaka.Focus()

    End Sub

    ''' <summary>
    ''' Switches to the first tab before focusing the axle-count box, for the same reason as
    ''' FokusirajVtorTabPrvoPole.
    ''' </summary>
    Private Sub FokusirajPrvTabPoslednoPole()
        MojTabCel.SelectedTab = MojTabOsnPod
        txtBrojOskiPrikl.Focus()
    End Sub


    Private Sub lstSifTar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles lstSifTar.Validated
        MojVozila.Sifra_Tar = lstSifTar.SelektiranaSifra.Trim
    End Sub

    ''' <summary>
    ''' Shows the default tariff only if BazaTarifi.ImeDaj returns a non-empty name for its code.
    ''' Calling the Validated handler with Nothing pushes the code into MojVozila, which works
    ''' because the handler ignores both arguments.
    ''' </summary>
    Private Sub DefTarifa()
        Dim locImeTar As String

        locImeTar = BazaTarifi.ImeDaj(bDefTarifa)
        If locImeTar <> "" Then
            lstSifTar.NajdiPrikazi(bDefTarifa, locImeTar)
            lstSifTar_Validated(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as DefTarifa, for the default subgroup through BazaPodgrupi.ImeDaj.
    ''' </summary>
    Private Sub DefPodgrupa()
        Dim locImepodg As String


        locImepodg = BazaPodgrupi.ImeDaj(bDefPodgrupa)

        If locImepodg <> "" Then
            lstSifPodg.NajdiPrikazi(bDefPodgrupa, locImepodg)
            lstSifPodg_Validated(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Makes BrSasija equal to the key in both the object and the box. MojVozila_DodeliOdObj then
    ''' disables the box in AutoAuto mode.
    ''' </summary>
    Private Sub DefSasija()
        MojVozila.BrSasija = MojVozila.Sifra_Art
        txtBrSasija.Text = MojVozila.BrSasija
    End Sub

    Private Sub cmdPrevzPreth_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrevzPreth.Click
        CistoPrevzemi()
    End Sub

    ''' <summary>
    ''' F4 anywhere the form receives the key runs the copy action. Handled stops the key from being
    ''' processed further.
    ''' </summary>
    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F4 Then
            CistoPrevzemi()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Copying needs a current record (new or loaded) to receive the data. The source key comes
    ''' from a NorrelorKojArt dialog, and an empty key does nothing. The source is loaded into a
    ''' separate BazaVozila and copied in with KopirajOdDrugObjekt. The controls are then refreshed
    ''' directly through MojVozila_DodeliOdObj.
    ''' </summary>
    Private Sub CistoPrevzemi()
        Dim LokForma As NorrelorKojArt
        Dim LokGr As Greski

        If MojVozila.SostObj = SostDataObj.DefiniranNov OrElse _
                MojVozila.SostObj = SostDataObj.DefiniranOdBaza Then

            LokForma = New NorrelorKojArt("a-qwe")
            LokForma.ShowDialog()
            Dim LokArtikl As String
            ' The key is read before Dispose, because disposing the dialog also disposes its
            ' txtArt control.
            LokArtikl = LokForma.txtArt.Text.Trim
            LokForma.Dispose()
            If LokArtikl = "" Then
                Return
            End If

            Dim LokVoz As BazaVozila
            LokVoz = New BazaVozila
            LokVoz.ImeTugaSifra = True

            ' If the source key does not load, MojVozila and the controls stay as they were, but
            ' the focus step below still runs.
            If LokVoz.Podigni(LokArtikl, PodigniOpcii.Postoecki, LokGr) Then
                MojVozila.KopirajOdDrugObjekt(LokVoz)
                MojVozila_DodeliOdObj()
            End If
            If txtBrSasija.Enabled Then
                Me.ActiveControl = txtKomOznaka
            End If

        Else

            MsgBox("Prvo vnesi ja sifrata na voziloto vo koe ke se kopira")
            ' Without a current record, the user sees the message and is sent back to the key
            ' field if it is enabled.
            If txtSifra_Art.Enabled Then
                Me.ActiveControl = txtSifra_Art
            End If

        End If

    End Sub


    ''' <summary>
    ''' Reverses the display mapping from MojVozila_DodeliOdObj: with MatDokSoSerBr = "D", an
    ''' entered "D" is stored as "S". Any other entry, or any other setting, is stored as typed.
    ''' </summary>
    Private Sub txtRokKontrDali_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRokKontrDali.Validated
        If TekParam.MatDokSoSerBr = "D" AndAlso txtRokKontrDali.Text = "D" Then
            MojVozila.RokKontrDali = "S"
        Else
            MojVozila.RokKontrDali = txtRokKontrDali.Text
        End If
    End Sub

    ''' <summary>
    ''' Loads the buyer with this code into a fresh BazaKomint on every call. On success it shows
    ''' the name, the address with the trimmed place after a space, and both phone numbers joined by
    ''' a space. If the load fails, all three labels are cleared so a previous buyer's data does not
    ''' stay on screen.
    ''' </summary>
    Private Sub SitePodatKup(ByVal wSifKup As String)
        Dim LokGr As Greski

        Dim LokKup As New BazaKomint
        If LokKup.Podigni(wSifKup, PodigniOpcii.Postoecki, LokGr) Then
            lblImeKup.Text = LokKup.ImeKup
            lbltxtAdresaKup.Text = LokKup.Adresa + " " + LokKup.SMesto.Trim
            lbltxtTelKup.Text = LokKup.Telefon + " " + LokKup.Telefon1
        Else
            lblImeKup.Text = ""
            lbltxtAdresaKup.Text = ""
            lbltxtTelKup.Text = ""
        End If

    End Sub
End Class
