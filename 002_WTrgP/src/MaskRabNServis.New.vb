' Builds the MaskRabNServis form on top of WTrgP.MaskOpst. The constructor passes the BazaRabN
' object to the base form and reads a batch of TekParam settings into fields. It then creates the
' form's buttons, labels, text boxes, radio buttons, check boxes, panels and group boxes, runs
' InitializeComponent, and only then binds the BazaRabN object to the WithEvents field MojRabNal.
' Controls that display a looked-up name or report errors are constructed after the label, text
' box or ErrorProvider they receive, so the order of creation matters. Dispose releases the
' designer container before handing off to the base class.
Option Strict Off
Option Explicit On

Partial Public Class MaskRabNServis
    Inherits WTrgP.MaskOpst

    ''' <summary>
    ''' WithEvents lets handlers elsewhere in the partial class attach to this list with Handles
    ''' clauses; nothing in this file assigns it.
    ''' </summary>
    Private WithEvents lstRabCasovi As WTrgP.NasLstEd
    ''' <summary>
    ''' Assigning this WithEvents field hooks any Handles-bound handlers, so events raised by the
    ''' BazaRabN object are not handled until the constructor sets it near its end.
    ''' </summary>
    Public WithEvents MojRabNal As WTrgP.BazaRabN

    ''' <summary>
    ''' Standard dispose pattern: managed resources are released only when disposing is True, while
    ''' the base Dispose runs on both paths.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' The Nothing check is needed because InitializeComponent in this file never creates a
            ' components container.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' Called unconditionally so the base form's own cleanup also happens on the finalizer
        ' path.
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskRabNServis
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskRabNServis"

    End Sub

    ''' <summary>
    ''' LokObj is stored twice: once by the base constructor and once in MojRabNal. wKojaPodMaska
    ''' and wSistemAlt are simply kept in fields.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaRabN, ByVal AktMoznost As String, ByVal wKojaPodMaska As String, ByVal wSistemAlt As String)
        ' The base form receives the same object that is later put into MojRabNal, with True and
        ' AktMoznost passed through unchanged.
        MyBase.New(LokObj, True, AktMoznost)

        ' These size fields are set before InitializeComponent, which afterwards writes its own
        ' ClientSize of 656 by 365.
        SirinaForma = 880
        VisinaForma = 632

        ' Default values are read once from TekParam here; later changes to the parameters do not
        ' reach an already open form.
        DefProizOrgTrosok = TekParam.ZemiInt("proiz_org_trosok")
        DefProizOrgProizv = TekParam.ZemiInt("proiz_org_proizv")
        RN_DolgaZabel = TekParam.ZemiStr("RN_DolgaZabel")
        CenaGarOdDefOrgTros = False

        KorVoRabnServis = TekParam.ZemiStr("Kor_Vo_Rabn_Servis")
        bServisKlima = TekParam.ZemiStr("Servis_Klima")
        ' The trimmed value is stored, so later comparisons see no leading or trailing spaces; the
        ' two values read just above are kept untrimmed.
        bRabnKoiCeniTros = TekParam.ZemiStr("Rabn_KoiCeni_Tros").Trim
        RabN_Vreminja = TekParam.ZemiStr("rabn_vreminja").Trim
        ' Stored here but forwarded to MojRabNal only when positive. For example, a parameter
        ' value of 0 leaves MojRabNal.DoBrojSleden at whatever it already held.
        bDoBrojSleden = TekParam.ZemiInt("OgrBrojRabNServ")
        bZabelVisokRabN = TekParam.ZemiStr("zabel_visok_rabn").Trim

        bRabNUcesIma = TekParam.ZemiStr("rabnal_ucesima").Trim

        ' Buttons are created before InitializeComponent so they already exist when it runs.
        btnArt = New System.Windows.Forms.Button()
        btnKom = New System.Windows.Forms.Button()

        btnDogPotv = New System.Windows.Forms.Button()
        btnTrosPotv = New System.Windows.Forms.Button()
        btnRabCasoviPotv = New System.Windows.Forms.Button()
        btnFaktPotv = New System.Windows.Forms.Button()

        KonfSirPakuv = 50
        bTekFaktor = 0

        ' Must be created before txtSifOETros, txtGarancija, txtSifRab and txtSifDokTros, which
        ' all receive GreskaProv in their constructors. Moving it later would hand them whatever
        ' the field held at that point.
        GreskaProv = New System.Windows.Forms.ErrorProvider()

        ' The grid and invoice flags all start False on every new form instance.
        bGridAktiven = False
        bGridAktivenDog = False
        bGridAktRabCasovi = False

        ' Defaults to False; the end of the constructor switches it on only when TekParam.Zemjod
        ' equals "D".
        OdServis = False

        bFaktAktiven = False

        resMat = ResNasi.ResMatDaj

        ' The labels come first because several TugaSifra controls below take one of them as their
        ' name display, for example lblImeOrgTros for txtSifOETros.
        lblSifOETros = New System.Windows.Forms.Label()
        lblSifOEProiz = New System.Windows.Forms.Label()
        lblImeOrgTros = New System.Windows.Forms.Label()
        lblImeOrgProiz = New System.Windows.Forms.Label()
        lblBrRabNal = New System.Windows.Forms.Label()
        lblSifArt = New System.Windows.Forms.Label()
        lblImeArt = New System.Windows.Forms.Label()
        lblSerBr = New System.Windows.Forms.Label()
        lblDatDok = New System.Windows.Forms.Label()
        lblDatZatv = New System.Windows.Forms.Label()
        lblOpis = New System.Windows.Forms.Label()
        lblDatOcekZatv = New System.Windows.Forms.Label()
        lblSifKup = New System.Windows.Forms.Label()
        lblImeKup = New System.Windows.Forms.Label()
        lblImeKlient = New System.Windows.Forms.Label()
        lblDogovor = New System.Windows.Forms.Label()
        lblPonuda = New System.Windows.Forms.Label()
        lblRabotnik = New System.Windows.Forms.Label()
        lblRabotnik2 = New System.Windows.Forms.Label()
        lblImeRab = New System.Windows.Forms.Label()
        lblImeRab2 = New System.Windows.Forms.Label()
        lblZabel = New System.Windows.Forms.Label()
        lblOpis_RabN = New System.Windows.Forms.Label()
        lblDatOtv = New System.Windows.Forms.Label()
        lblGarancija = New System.Windows.Forms.Label()
        lblDodGaranc = New System.Windows.Forms.Label()
        lblPomKm = New System.Windows.Forms.Label()
        lblZaNaplata = New System.Windows.Forms.Label()
        lblProcRabat = New System.Windows.Forms.Label()
        lblDatumGar = New System.Windows.Forms.Label()
        txtDatumGar = New WTrgP.DatumTextBox()
        ' TugaSifra takes a lookup source name, a number, the control that shows the looked-up
        ' name, and an optional error provider. Here the name goes to lblImeOrgTros and errors go
        ' to GreskaProv.
        txtSifOETros = New WTrgP.TugaSifra("OrgEd", 3, lblImeOrgTros, GreskaProv)
        txtBrRabNal = New WTrgP.NumTextBox(True)
        ' This control and txtSifArt below use the same "KatArt" source but show the name in
        ' different controls: a label here, and txtImeArtVrzan there.
        txtSifProiz = New WTrgP.TugaSifra("KatArt", 6, lblImeArt, Nothing)
        txtSerBr = New WTrgP.OpstTextBox()
        txtSerBr1 = New WTrgP.OpstTextBox()
        btnTrosoci = New System.Windows.Forms.Button()
        btnRabCasovi = New System.Windows.Forms.Button()
        btnStavkiDog = New System.Windows.Forms.Button()
        btnFaktura = New System.Windows.Forms.Button()
        txtDatOtv = New WTrgP.DatumTextBox()
        txtDatZatv = New WTrgP.DatumTextBox()
        txtSifKup = New WTrgP.TugaSifra("Komint", 6, lblImeKup, Nothing)
        txtImeKlient = New WTrgP.OpstTextBox()
        txtDogovor = New WTrgP.OpstTextBox()
        txtPonuda = New WTrgP.OpstTextBox()
        txtZaNaplata = New WTrgP.NumTextBox()
        txtProcRabat = New WTrgP.NumTextBox()
        lblDatPocServ = New System.Windows.Forms.Label()
        lblDatKrServ = New System.Windows.Forms.Label()
        lblDatIzdav = New System.Windows.Forms.Label()
        ' These three date boxes share the same constructor arguments, unlike the parameterless
        ' DatumTextBox instances created above.
        txtDatPocServ = New WTrgP.DatumTextBox(WTrgP.DatumTextBox.OgranicuvanjaDatum.Nema, True)
        txtDatKrServ = New WTrgP.DatumTextBox(WTrgP.DatumTextBox.OgranicuvanjaDatum.Nema, True)
        txtDatIzdav = New WTrgP.DatumTextBox(WTrgP.DatumTextBox.OgranicuvanjaDatum.Nema, True)
        lblPocMin = New System.Windows.Forms.Label()
        lblKrMin = New System.Windows.Forms.Label()
        lblDolzMin = New System.Windows.Forms.Label()
        txtPocMin = New WTrgP.OpstTextBox()
        txtKrMin = New WTrgP.OpstTextBox()
        txtDolzMin = New WTrgP.OpstTextBox()
        optServis = New WTrgP.OpstRadioButton()
        optKlima = New WTrgP.OpstRadioButton()
        optVoPogon = New WTrgP.OpstRadioButton()
        grboxOpt = New System.Windows.Forms.GroupBox()
        grboxFakt = New System.Windows.Forms.GroupBox()
        optAltServis = New WTrgP.OpstRadioButton()
        optAltMont = New WTrgP.OpstRadioButton()
        optAltDeMont = New WTrgP.OpstRadioButton()
        grboxAltOpt = New System.Windows.Forms.GroupBox()
        grboxOsn = New System.Windows.Forms.GroupBox()
        grboxDrugo = New System.Windows.Forms.GroupBox()
        grboxDokTros = New System.Windows.Forms.GroupBox()
        grboxDrugo1 = New System.Windows.Forms.GroupBox()
        grBoxAuto1 = New System.Windows.Forms.GroupBox()
        lblRNPole1 = New System.Windows.Forms.Label()
        lblRNPole2 = New System.Windows.Forms.Label()
        lblRNPole3 = New System.Windows.Forms.Label()
        lblRNPole4 = New System.Windows.Forms.Label()
        lblRNPole5 = New System.Windows.Forms.Label()
        lblRNPole6 = New System.Windows.Forms.Label()
        lblRNPole7 = New System.Windows.Forms.Label()
        lblRNPole8 = New System.Windows.Forms.Label()
        lblRNPole9 = New System.Windows.Forms.Label()
        chRNPole1 = New WTrgP.OpstCheckBox(True)
        chRNPole2 = New WTrgP.OpstCheckBox(True)
        chRNPole3 = New WTrgP.OpstCheckBox(True)
        chRNPole4 = New WTrgP.OpstCheckBox(True)
        chRNPole5 = New WTrgP.OpstCheckBox(True)
        chRNPole6 = New WTrgP.OpstCheckBox(True)
        chRNPole7 = New WTrgP.OpstCheckBox(True)
        chRNPole8 = New WTrgP.OpstCheckBox(True)
        chRNPole9 = New WTrgP.OpstCheckBox(True)
        lblRNPole11 = New System.Windows.Forms.Label()
        lblRNPole12 = New System.Windows.Forms.Label()
        lblRNPole13 = New System.Windows.Forms.Label()
        lblRNPole14 = New System.Windows.Forms.Label()
        lblRNPole15 = New System.Windows.Forms.Label()
        lblRNPole16 = New System.Windows.Forms.Label()
        lblRNPole17 = New System.Windows.Forms.Label()
        lblRNPole18 = New System.Windows.Forms.Label()
        lblRNPole19 = New System.Windows.Forms.Label()
        lblRNPole20 = New System.Windows.Forms.Label()
        txtRNPole11 = New WTrgP.OpstTextBox()
        txtRNPole12 = New WTrgP.OpstTextBox()
        txtRNPole13 = New WTrgP.OpstTextBox()
        txtRNPole14 = New WTrgP.OpstTextBox()
        txtRNPole15 = New WTrgP.OpstTextBox()
        txtRNPole16 = New WTrgP.OpstTextBox()
        txtRNPole17 = New WTrgP.OpstTextBox()
        txtRNPole18 = New WTrgP.OpstTextBox()
        txtRNPole19 = New WTrgP.OpstTextBox()
        txtRNPole20 = New WTrgP.OpstTextBox()
        ' This is the only StrTextBox on the form, and it shares GreskaProv with the code lookups.
        txtGarancija = New WTrgP.StrTextBox(1, "DN", False, GreskaProv)
        txtOpis = New WTrgP.OpstTextBox()
        ' Both worker lookups use the "Rabotnik" source, each showing its name in its own label
        ' created earlier.
        txtRabotnik = New WTrgP.TugaSifra("Rabotnik", 6, lblImeRab, Nothing)
        txtRabotnik2 = New WTrgP.TugaSifra("Rabotnik", 6, lblImeRab2, Nothing)
        txtZabel = New WTrgP.OpstTextMultBox("")
        txtOpis_RabN = New WTrgP.OpstTextMultBox("")
        txtPomKm = New WTrgP.NumTextBox()
        txtPloviTekSost = New WTrgP.OpstTextBox()
        txtPloviTekCena = New WTrgP.OpstTextBox()
        txtImeArt = New WTrgP.OpstTextBox()
        txtImeArtVrzan = New WTrgP.OpstTextBox()
        ' txtImeArtVrzan is created on the line above so that a live control exists to receive
        ' this lookup's name.
        txtSifArt = New WTrgP.TugaSifra("KatArt", 6, txtImeArtVrzan, Nothing)
        txtPakuv = New WTrgP.NumTextBox("+0")
        txtKolic = New WTrgP.NumTextBox()
        txtEdM = New WTrgP.OpstTextBox()
        txtCena = New WTrgP.NumTextBox()
        txtCenaN = New WTrgP.NumTextBox()
        txtCenaR = New WTrgP.NumTextBox()
        txtRabTros = New WTrgP.NumTextBox()
        txtCenPoRab = New WTrgP.NumTextBox()
        txtKrVredn = New WTrgP.NumTextBox()
        txtOpisDog = New WTrgP.OpstTextBox()
        txtImeDog = New WTrgP.OpstTextBox()
        ' txtImeDog is created just before this line for the same reason.
        txtPozDog = New WTrgP.TugaSifra("KatArt", 6, txtImeDog, Nothing)
        txtKolDog = New WTrgP.NumTextBox()
        grboxDodStavki = New System.Windows.Forms.GroupBox()
        lblpBrutoKolic = New System.Windows.Forms.Label()
        lblBrutoKolic = New System.Windows.Forms.Label()
        pnlStavki = New System.Windows.Forms.Panel()
        pnlRabCasovi = New System.Windows.Forms.Panel()
        pnlStavDog = New System.Windows.Forms.Panel()
        pnlFaktura = New System.Windows.Forms.Panel()
        lblTelefon = New System.Windows.Forms.Label()
        lbltxtTelefon = New System.Windows.Forms.Label()
        lblSifra_kor = New System.Windows.Forms.Label()
        lblImeKor = New System.Windows.Forms.Label()
        ' This lookup passes 8 where most others pass 6 or 3, and it has no error provider.
        txtSifra_Kor = New WTrgP.TugaSifra("KartKor", 8, lblImeKor, Nothing)
        lblpDokVr2 = New System.Windows.Forms.Label()
        lblDokVr2 = New System.Windows.Forms.Label()
        lblpTekSost = New System.Windows.Forms.Label()
        lblTekSost = New System.Windows.Forms.Label()
        lblPlatenDDV = New System.Windows.Forms.Label()
        chkPlatenDDV = New WTrgP.OpstCheckBox()
        ' SlobTekst gets "D" while txtZabel and txtOpis_RabN get an empty string, so it is
        ' constructed differently from the other multiline boxes.
        SlobTekst = New WTrgP.OpstTextMultBox("D")
        bTekSmatUsl = "M"
        txtImeRab = New WTrgP.OpstTextBox()
        ' txtImeRab is created on the line before, and GreskaProv is already available.
        txtSifRab = New WTrgP.TugaSifra("Rabotnik", 6, txtImeRab, GreskaProv)
        txtDatum = New WTrgP.OpstTextDatum()
        txtOperacija = New WTrgP.OpstTextBox()
        txtRabCasovi = New WTrgP.NumTextBox()
        txtCenaCas = New WTrgP.NumTextBox()
        lblSifDok = New System.Windows.Forms.Label()
        lblImeDok = New System.Windows.Forms.Label()
        ' lblImeDok is created on the line before so this lookup has its display target.
        txtSifDokTros = New WTrgP.TugaSifra("TipDok", 3, lblImeDok, GreskaProv)

        ' Runs only after all controls exist. It sets the scale base size, ClientSize and Name,
        ' and adds no controls of its own.
        Me.InitializeComponent()

        ' The handlers bound to MojRabNal events start receiving events from this point on.
        Me.MojRabNal = LokObj
        Me.bKojaPodMaska = wKojaPodMaska
        Me.bSistemAlt = wSistemAlt

        ' The check keeps a zero or negative parameter from overwriting the object's own
        ' DoBrojSleden.
        If bDoBrojSleden > 0 Then
            MojRabNal.DoBrojSleden = bDoBrojSleden
        End If

        ' Any value other than "D" leaves OdServis at the False set earlier.
        If TekParam.Zemjod = "D" Then
            OdServis = True
        End If
    End Sub

End Class
