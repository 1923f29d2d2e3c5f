' Edits one BazaRabN document in a MaskOpst-based form. The upper part holds header fields: OrgEd
' codes, the document number, dates, lot and fixed-cost settings. Below them is an editable grid
' of article lines. Data goes from the object to the screen through MojRabNal_DodeliOdObj and
' DodeliMatStavki, and each header control writes its value back to MojRabNal in its Validated
' handler. Grid lines reach the object only when DrugoProveriAkc calls ProveriStavki, which
' rebuilds MatStavki (and StavPelveLin when TekParam.DaliPelveLin is D) from the grid. Many fields
' and columns appear only when a TekParam setting is D, and the same settings shift the layout in
' NacrtajEkran, OtvoriLista and NacrtajDodStavki. Lines can also be copied from an existing
' BazaNaracki order, and bGridAktiven decides whether grid-only keys and preview navigation apply.
Partial Public Class MaskRabN
    Inherits MaskOpst

    ''' <summary>
    ''' The item grid. Its columns are declared in OtvoriLista, and every string array passed to
    ''' DodajRedica must list its 17 values in that same column order: sifart, imeart, edmera, boja,
    ''' imeboja, vel, imevel, pakuv, kolic, altkolic, ozn_dekl, cena, zaliha, tekcena, kontrser,
    ''' sarzi, opis.
    ''' </summary>
    Private WithEvents lstStavki As NasLstEd
    ''' <summary>
    ''' Base width of 840. The constructors add 200 in DaliPelveLin mode before the screen is drawn,
    ''' so OtvoriLista sizes the grid (SirinaForma - 25) and the panel (SirinaForma - 20) from the
    ''' widened value.
    ''' </summary>
    Private SirinaForma As Integer = 840
    Private Const VisinaForma As Integer = 620
    ''' <summary>
    ''' The field initializers below read their TekParam settings once, when the form instance is
    ''' created. A form that is already open keeps the values it read at that point.
    ''' </summary>
    Private DefProizOrgTrosok As Integer = TekParam.ZemiInt("proiz_org_trosok")
    Private DefProizOrgProizv As Integer = TekParam.ZemiInt("proiz_org_proizv")
    Private DefProizOrgPolu As Integer = TekParam.ZemiInt("proiz_org_polu")
    Private DefProizTipdTrosok As Integer = TekParam.ZemiInt("proiz_tipd_trosok")
    Private DefProizTipdProizv As Integer = TekParam.ZemiInt("proiz_tipd_proizv")
    ''' <summary>
    ''' DefSemaFix and DefSemaSG are the scheme values that StaviDefSema puts in while the scheme
    ''' field still converts to 0.
    ''' </summary>
    Private DefSemaFix As Integer = TekParam.ZemiInt("def_sema_fix")
    Private DefSemaSG As String = TekParam.ZemiStr("def_sema_sg")
    ''' <summary>
    ''' When this is D, the price column is editable; otherwise it is read-only.
    ''' </summary>
    Private RabNalSlobCena As String = TekParam.ZemiStr("rabn_slob_cena")
    ''' <summary>
    ''' A value of P is turned into D in NacrtajEkran before OtvoriLista runs, so both P and D show
    ''' the editable package column and enable the package/quantity conversion.
    ''' </summary>
    Public PakuvMaska As String = TekParam.ZemiStr("pakuv_proizv")
    ''' <summary>
    ''' Passed on to the object in CistNov only when it is greater than 0; zero or a negative value
    ''' leaves the object's own DoBrojSleden untouched.
    ''' </summary>
    Private bDoBrojSleden As Integer = TekParam.ZemiInt("OgrBrojRabN")
    ''' <summary>
    ''' Any value other than N shows the fixed-cost fields. N hides them and gives the grid and
    ''' panel 70 more pixels of height.
    ''' </summary>
    Private bFixTrosRabN As String = TekParam.ZemiStr("FixTrosRabN").Trim
    Private bKomintRabN As String = TekParam.ZemiStr("KomintRabN").Trim
    ''' <summary>
    ''' When this is D, CistoPrevzOdNar passes the current production OrgEd to KopirajOdDrugNar;
    ''' otherwise it passes an empty string.
    ''' </summary>
    Private bPrevzRNNarLokac As String = TekParam.ZemiStr("PrevzRNNarLokac")
    Private DefinLotVoRabN As String = TekParam.ZemiStr("DefinLotVoRabN")
    ''' <summary>
    ''' A comma-separated list of OrgEd codes. Entries are compared exactly after Split with no
    ''' trimming, so "10,20" matches code 20 but "10, 20" does not. It controls whether the lot or
    ''' the raw-article field is editable, and whether a lot is required on acceptance.
    ''' </summary>
    Private RabNOELotNeVlezi As String = TekParam.ZemiStr("RabNOELotNeVlezi")
    ''' <summary>
    ''' Another comma-separated OrgEd list. For codes in this list, the lot is forced to the
    ''' document number and locked. It is checked only when the code is not in RabNOELotNeVlezi.
    ''' </summary>
    Private LotOdBrojRabNal As String = TekParam.ZemiStr("LotOdBrojRabNal")
    ''' <summary>
    ''' When this is D, ProveriStavki allows a single line whose article has a Sifra_div. It also
    ''' refuses to change the article of a stored document when sp_PodigniDokRabNal returns a row.
    ''' </summary>
    Private RabNSamo1Art As String = TekParam.ZemiStr("RabNSamo1Art")
    Private PrikLinijaBrivalin As String = TekParam.ZemiStr("PrikLinijaBrivalin")
    ''' <summary>
    ''' When this is D, the kontrser and sarzi columns are shown and editable. DodeliMatStavki then
    ''' computes the batch count for each line.
    ''' </summary>
    Private KontrSerPotrSur As String = TekParam.ZemiStr("KontrSer_PotrSur").Trim
    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' True while focus is in a grid editor (Pole_Enter1) and False in a header field (Pole_Enter).
    ''' F4, F7 and MozePreviewNavig depend on it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private resMat As ResN = ResNasi.ResMatDaj
    Private bPakuvFormat As String
    ''' <summary>
    ''' Width of the package column when PakuvMaska is D; otherwise the column gets width 1 and is
    ''' read-only.
    ''' </summary>
    Private KonfSirPakuv As Integer = 50
    ''' <summary>
    ''' Units per package for the current article. The NajdiCeniITar call in NajdiDodPolinja is the
    ''' only place in this class that can change it. While it is 0 or less, no package/quantity
    ''' conversion is done.
    ''' </summary>
    Private bTekFaktor2 As Decimal = 0
    Private lblSifOETros As Label = New Label
    Private lblSifOEProiz As Label = New Label
    Private lblSifOePolu As Label = New Label
    Private lblImeOrgTros As Label = New Label
    Private lblImeOrgProiz As Label = New Label
    Private lblImeOrgPolu As Label = New Label
    Private lblBrRabNal As Label = New Label
    Private lblLot As Label = New Label
    Private lblDatDok As Label = New Label
    Private lblDatZatv As Label = New Label
    Private lblOpis As Label = New Label
    Private lblZabel As Label = New Label
    Private lblDatOcekZatv As Label = New Label
    Private lblDatRok As Label = New Label
    Private lblSemaFix As Label = New Label
    Private lblSemaSurovGotov As Label = New Label
    Private lblSemaSurovGotovOpis As Label = New Label
    Private WithEvents txtSifOETros As New TugaSifra("OrgEd", 3, lblImeOrgTros, GreskaProv)
    Private WithEvents txtSifOEProiz As New TugaSifra("OrgEd", 3, lblImeOrgProiz, GreskaProv)
    Private WithEvents txtSifOEPolu As New TugaSifra("OrgEd", 3, lblImeOrgPolu, Nothing)
    ''' <summary>
    ''' The document number. Together with txtSifOETros it is marked DelOdKluc in NacrtajEkran, and
    ''' bTimer_Tick fills both when the form is opened for a given document.
    ''' </summary>
    Private WithEvents txtBrRabNal As New NumTextBox(True)
    Private lblSifra_Kup As Label = New Label
    Private lblImeKup As Label = New Label
    Private WithEvents txtSifra_Kup As New TugaSifra("Komint", 6, lblImeKup, Nothing)
    Private lblSifra_Prj As Label = New Label
    Private lblImePrj As Label = New Label
    Private WithEvents txtSifra_Prj As New TugaSifra("Proekt", 6, lblImePrj, Nothing)
    Private lblSifArtSur As Label = New Label
    Private lblImeArtSur As Label = New Label
    Private WithEvents txtSifArtSur As New TugaSifra("KatArt", 6, lblImeArtSur, Nothing)
    Private WithEvents txtDatDok As New DatumTextBox
    Private WithEvents txtDatZatv As New DatumTextBox
    Private WithEvents txtOpis As New OpstTextBox
    Private WithEvents txtZabel As New OpstTextBox
    Private WithEvents txtLot As New OpstTextBox
    Private WithEvents txtDatOcekZatv As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatRok As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtSemaFix As New NumTextBox
    Private WithEvents txtSemaSurovGotov As New StrTextBox(1, "SG", False, GreskaProv)
    Private lblZatvoren As Label = New Label
    Private WithEvents chkZatvoren As New OpstCheckBox
    Private grboxOsn As GroupBox = New GroupBox
    Private grboxDrugo As GroupBox = New GroupBox
    Private txtImeArt As New OpstTextBox
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    Private WithEvents txtEdMera As New OpstTextBox
    Private WithEvents txtKolic As New NumTextBox
    Private WithEvents txtAltKolic As New NumTextBox
    Private WithEvents txtCena As New NumTextBox
    Private WithEvents txtStOpis As New OpstTextBox
    Private WithEvents txtPakuv2 As New NumTextBox("+0")
    Private WithEvents txtOzn_Dekl As New OpstTextBox
    Private WithEvents txtPloviTekSost As New OpstTextBox
    Private WithEvents txtPloviTekCena As New OpstTextBox
    Private lblImeBoja As New OpstTextBox
    Private lblImeVel As New OpstTextBox
    Private WithEvents txtSifBoja As New TugaSifra("Boja", 4, lblImeBoja, Nothing)
    Private WithEvents txtSifVel As New TugaSifra("Velicina", 4, lblImeVel, Nothing)
    Private WithEvents txtKontrSer As New OpstTextBox
    Private WithEvents txtBrSarzi As New NumTextBox
    Private grboxDodStavki As GroupBox = New GroupBox
    Private lblpTekSost As Label = New Label
    Private lblTekSost As Label = New Label
    Private lblpTekCena As Label = New Label
    Private lblTekCena As Label = New Label
    Private lblpZbirKolic As Label = New Label
    Private lblZbirKolic As Label = New Label
    Private lblpZbirVredn As Label = New Label
    Private lblZbirVredn As Label = New Label
    Private lblFixTrosoci As Label = New Label
    Private WithEvents txtFixTrosoci As New NumTextBox
    ''' <summary>
    ''' bOdnadvorOe and bOdnadvorBroj are set only by the second constructor. A non-empty
    ''' bOdnadvorOe makes StuffKeys_AkoTreba start the timer that enters this document
    ''' automatically.
    ''' </summary>
    Private bOdnadvorOe As String
    Private bOdnadvorBroj As String
    Private bPovikanOdForm As Form
    ''' <summary>
    ''' The document being edited. Its DodeliOdObj event triggers a full reload of the header and
    ''' grid.
    ''' </summary>
    Public WithEvents MojRabNal As BazaRabN
    ''' <summary>
    ''' Working copies for the grid. DodeliMatStavki copies them from the object, and ProveriStavki
    ''' rebuilds them from the grid and assigns them back. Until then, the object keeps the lines it
    ''' had.
    ''' </summary>
    Private MatStavki() As BazaRabN.RabNStavki
    Private StavPelveLin() As BazaRabN.RabNalStavPelveLin
    Private pnlStavki As Panel = New Panel
    Private WithEvents cmdPrevzNar As New Button
    Private WithEvents cmdPrikNar As New Button
    ''' <summary>
    ''' bSifOeNar, bSifNar and bBrNar record which order the lines were taken from.
    ''' cmdPrevzNar_Click clears them and CistoPrevzOdNar sets them.
    ''' </summary>
    Private bSifOeNar As String
    Private bSifNar As String
    Private bBrNar As String
    ''' <summary>
    ''' bBeseLot is the lot as loaded from the object, and ProvPromLot compares against it.
    ''' bBeseSifArtSur is the raw-article code on entering that field, used to detect a change.
    ''' </summary>
    Private bBeseLot As String = ""
    Private bBeseSifArtSur As String = ""
    Private lblImePProces As Label = New Label
    Private lblSifra_PProces As Label = New Label
    Private WithEvents txtSifra_PProces As New TugaSifra("ProizProces", 6, lblImePProces, Nothing)
    Private lblSifra_Linija As Label = New Label
    Private lblImeLinija As Label = New Label
    Private WithEvents txtSifra_Linija As New TugaSifra("Linii", 15, lblImeLinija, True, Nothing)
    Private lblPlanBrivalinLinija As Label = New Label
    Private WithEvents txtPlanBrivalinLinija As New NumTextBox("0+")


    ''' <summary>
    ''' Constructor for normal use. The width change happens after InitializeComponent and CistNov,
    ''' so it must stay before the screen is drawn for OtvoriLista to see it.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaRabN, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)
        InitializeComponent()
        CistNov(LokObj)
        If TekParam.DaliPelveLin = "D" Then
            SirinaForma += 200
        Else
            SirinaForma += 90
        End If
    End Sub

    ''' <summary>
    ''' Constructor used when another form opens a specific document. The OrgEd code and number are
    ''' stored for the timer in StuffKeys_AkoTreba. In this constructor the width grows only in
    ''' DaliPelveLin mode.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaRabN, ByVal AktMoznost As String, ByVal wSifOeRabN As String, ByVal wBrojRabN As String, ByVal wPovikanOdForm As Form)
        MyBase.New(LokObj, True, AktMoznost)
        InitializeComponent()
        IgnResServicePack = True
        CistNov(LokObj)
        bOdnadvorOe = wSifOeRabN
        bOdnadvorBroj = wBrojRabN
        bPovikanOdForm = wPovikanOdForm
        If TekParam.DaliPelveLin = "D" Then
            SirinaForma += 200
        End If
    End Sub

    ''' <summary>
    ''' Binds the form to the object. The next-number limit is passed on only when the parameter is
    ''' set (greater than 0).
    ''' </summary>
    Private Sub CistNov(ByVal LokObj As BazaRabN)
        MojRabNal = LokObj
        If bDoBrojSleden > 0 Then
            MojRabNal.DoBrojSleden = bDoBrojSleden
        End If
    End Sub

    ''' <summary>
    ''' Runs only when a document was passed from outside. The 300 ms delay lets the form become
    ''' active first, because SendKeys types into the active window.
    ''' </summary>
    Protected Overrides Sub StuffKeys_AkoTreba()
        If Konv.ObjVoStr(bOdnadvorOe) <> "" Then
            bTimer = New Timer
            bTimer.Interval = 300
            bTimer.Enabled = True
        End If
    End Sub

    Private WithEvents bTimer As Timer
    ''' <summary>
    ''' Fires once and disables itself first. It puts the passed OrgEd code and number into the key
    ''' fields, then sends two Enter keys so the form handles them as typed input, as if a user had
    ''' entered the key.
    ''' </summary>
    Private Sub bTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        bTimer.Enabled = False
        Try
            txtSifOETros.Text = bOdnadvorOe
            txtBrRabNal.Text = bOdnadvorBroj
            SendKeys.Send(vbCr & vbCr)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds the header in two group boxes. DodPole/DodPoleDesno place controls one after another,
    ''' so the order of calls is the on-screen and tab order. Optional fields appear only when their
    ''' TekParam setting is D (or, for fixed costs, not N).
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim tltp As New ToolTip

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("qwe", VisinaForma, TekProm.fontTekNum, 9, SirinaForma)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'formiranje na osnovniot DopolnitelenGroupBox
        NovGroup(grboxOsn)
        DodPoleOpis("p-orged_tros", 3, lblSifOETros, txtSifOETros, lblImeOrgTros, 30)
        DodPole("m-brnal", 6, lblBrRabNal, txtBrRabNal)
        If TekParam.RN_SoPProces = "D" Then
            DodPoleDesnoOpis("p-proces", 6, lblSifra_PProces, txtSifra_PProces, lblImePProces, 10)
        End If
        NadoluTekMe(0.1)
        DodPoleOpis("p-orged_proiz", 3, lblSifOEProiz, txtSifOEProiz, lblImeOrgProiz, 30)
        If TekParam.RabnalSoPolupr = "D" Then
            DodPoleOpis("orged_polu", 3, lblSifOePolu, txtSifOEPolu, lblImeOrgPolu, 30)
        End If
        NadoluTekMe(0.1)
        ZavrsiGroup(700)

        'формирање на овој DopolnitelenGroupBox
        NovGroup(grboxDrugo)
        DodPole("m-dat-otv", 8, lblDatDok, txtDatDok)
        If bKomintRabN = "D" Then
            DodPoleOpis("mp-Sifra_kup", 6, lblSifra_Kup, txtSifra_Kup, lblImeKup, 30)
        End If
        If TekParam.ProektRabN = "D" Then
            DodPoleOpis("proekt", 6, lblSifra_Prj, txtSifra_Prj, lblImePrj, 30)
        End If
        If DefinLotVoRabN = "D" Then

            DodPoleOpis("m-odsurovina", 6, lblSifArtSur, txtSifArtSur, lblImeArtSur, 10)

            DodPoleDesno("p-lot", 10, lblLot, txtLot)
        End If
        DodPole("m-opis", 30, lblOpis, txtOpis)
        DodPole("m-dat-ocek-zatv", 8, lblDatOcekZatv, txtDatOcekZatv)
        DodPoleDesno("m-dat-ispor", 8, lblDatRok, txtDatRok)
        DodPole("m-dat-zatv", 8, lblDatZatv, txtDatZatv)
        DodPoleDesno("m-zatvoren", 2, lblZatvoren, chkZatvoren)
        DodPole("p-zabel", 30, lblZabel, txtZabel)
        If bFixTrosRabN <> "N" Then
            DodPole("p-fixtros_posema", 4, lblSemaFix, txtSemaFix)
            DodPoleDesno("m-trosok", 7, lblFixTrosoci, txtFixTrosoci)
            DodPole("osnov-fix-tros", 2, lblSemaSurovGotov, txtSemaSurovGotov, lblSemaSurovGotovOpis, "got-sur")
        End If
        If PrikLinijaBrivalin = "D" Then
            DodPoleOpis("p-linija", 12, lblSifra_Linija, txtSifra_Linija, lblImeLinija, 15)
            DodPoleDesno("plan_brivalin_linija", 7, lblPlanBrivalinLinija, txtPlanBrivalinLinija)
        End If
        ZavrsiGroup(700)

        ' Must run before OtvoriLista, which reads PakuvMaska to decide the package column width
        ' and whether it is editable.
        If PakuvMaska = "P" Then PakuvMaska = "D"

        OtvoriLista(pnlStavki)
        Me.Controls.Add(pnlStavki)

        ' These two fields are marked as parts of the document key, and bTimer_Tick fills exactly
        ' these two.
        txtSifOETros.DelOdKluc = True
        txtBrRabNal.DelOdKluc = True

        txtDatDok.ForsEnabled = True
        txtDatZatv.ForsEnabled = True
        txtDatOcekZatv.ForsEnabled = True
        txtDatRok.ForsEnabled = True

        ' Both order buttons use absolute positions near the right edge and TabStop False, so they
        ' are reached only with the mouse.
        With cmdPrevzNar
            .Location = New Point(750, 130)
            .Size = New Size(120, 35)
            .Text = resTek.GetStrRob("cmd-od-profra")
            .TabStop = False
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = Windows.Forms.FlatStyle.Flat
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        Me.Controls.Add(cmdPrevzNar)

        With cmdPrikNar
            .Location = New Point(751 + 127, 130)
            .Size = New Size(25, 20)
            .Text = "..."
            .TabStop = False
        End With
        Me.Controls.Add(cmdPrikNar)

    End Sub

    ''' <summary>
    ''' Places the summary box (current price, stock, total quantity, total value) below the grid.
    ''' The +70 and -20 adjustments match those applied to the grid height in OtvoriLista, which
    ''' keeps the box directly under the grid in every combination.
    ''' </summary>
    Private Sub NacrtajDodStavki(ByVal VoPanel As Panel)
        Dim fontTekst = New Font(TekProm.fontTek, 10)
        Dim fontGolemBroj = New Font(TekProm.fontTekNum, 9)

        Dim wGornaPoz As Integer
        wGornaPoz = lstStavki.Top + 115
        If bFixTrosRabN = "N" Then wGornaPoz += 70
        If TekParam.ProektRabN = "D" Then wGornaPoz = wGornaPoz - 20
        With grboxDodStavki
            .Location = New Point(17, wGornaPoz)
            .Size = New Size(630, 40)
        End With

        lblpTekCena.Text = resMat.GetStrRob("md-tekcena")
        lblpTekCena.Location = New Point(50, 13)
        lblpTekCena.AutoSize = True
        lblpTekCena.Font = fontGolemBroj
        lblTekCena.Location = New Point(100, 12)
        lblTekCena.Size = New Size(70, 18)
        lblTekCena.BorderStyle = BorderStyle.FixedSingle
        lblTekCena.Font = fontGolemBroj

        lblpTekSost.Text = resMat.GetStrRob("md-teksost")
        lblpTekSost.Location = New Point(177, 13)
        lblpTekSost.AutoSize = True
        lblpTekSost.Font = fontGolemBroj
        lblTekSost.Location = New Point(230, 12)
        lblTekSost.Size = New Size(80, 17)
        lblTekSost.BorderStyle = BorderStyle.FixedSingle
        lblTekSost.Font = fontGolemBroj

        lblpZbirKolic.Text = resTek.GetStrRob("p-kolicina")
        lblpZbirKolic.Location = New Point(315, 13)
        lblpZbirKolic.Size = New Size(75, 18)
        lblpZbirKolic.Font = fontGolemBroj
        lblZbirKolic.Location = New Point(390, 12)
        lblZbirKolic.Size = New Size(70, 17)
        lblZbirKolic.BorderStyle = BorderStyle.FixedSingle
        lblZbirKolic.Font = fontGolemBroj

        lblpZbirVredn.Text = resTek.GetStrRob("m-vkupno")
        lblpZbirVredn.Location = New Point(475, 13)
        lblpZbirVredn.Size = New Size(65, 18)
        lblpZbirVredn.Font = fontGolemBroj
        lblZbirVredn.Location = New Point(540, 12)
        lblZbirVredn.Size = New Size(70, 17)
        lblZbirVredn.BorderStyle = BorderStyle.FixedSingle
        lblZbirVredn.Font = fontGolemBroj

        grboxDodStavki.Controls.AddRange(New Control() {lblpTekSost, lblTekSost, lblpTekCena, lblTekCena, lblpZbirKolic, lblZbirKolic, lblpZbirVredn, lblZbirVredn})
        VoPanel.Controls.AddRange(New Control() {grboxDodStavki})

    End Sub

    ''' <summary>
    ''' Shows the stock and current price stored in the hidden zaliha and tekcena columns. Callers
    ''' run NajdiDodPolinja first to fill them.
    ''' </summary>
    Private Sub PrikDodPolinja()
        With lstStavki
            lblTekSost.Text = .Pole("zaliha")
            lblTekCena.Text = .Pole("tekcena")
        End With
    End Sub

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Runs after layout. The brivalin fields are moved 150 pixels further right than DodPoleDesno
    ''' put them.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifOETros
        lblPlanBrivalinLinija.Left += 150
        txtPlanBrivalinLinija.Left += 150
    End Sub

    ''' <summary>
    ''' Resets the object and reloads every control from it. Focus goes to the cost OrgEd field only
    ''' if it can accept focus.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojRabNal.Odnovo()
        MojRabNal_DodeliOdObj()
        If txtSifOETros.Visible And txtSifOETros.Enabled Then
            Me.ActiveControl = txtSifOETros
        End If
    End Sub
    ''' <summary>
    ''' Copies every header property to its control. An OrgEd code with its name, the customer and
    ''' the project are looked up again here, and the customer and project only when their fields
    ''' are shown. bBeseLot is captured here so that ProvPromLot can later tell whether the lot
    ''' changed since loading.
    ''' </summary>
    Private Sub MojRabNal_DodeliOdObj() Handles MojRabNal.DodeliOdObj
        With MojRabNal
            txtSifOETros.Text = .Sifra_OeTros
            lblImeOrgTros.Text = BazaOrgEd.ImeDaj(.Sifra_OeTros)
            txtBrRabNal.Text = .BrojRabN
            txtSifra_PProces.Text = .Sifra_PProces

            txtSifOEProiz.Text = .Sifra_OeProiz
            lblImeOrgProiz.Text = BazaOrgEd.ImeDaj(.Sifra_OeProiz)
            txtSifOEPolu.Text = .Sifra_OePolu
            lblImeOrgPolu.Text = BazaOrgEd.ImeDaj(.Sifra_OePolu)

            txtDatDok.Value = .Datum_Otv
            txtDatZatv.Value = .Datum_Zatv
            If .DaliZatvoren = "D" Then
                chkZatvoren.Checked = True
            Else
                chkZatvoren.Checked = False
            End If
            txtDatOcekZatv.Value = .Dat_Ocek_Zatv
            txtDatRok.Value = .Datum_Rok
            txtOpis.Text = .Opis
            txtZabel.Text = .Zabel
            txtSemaFix.Text = .SemaFix.ToString
            txtSemaSurovGotov.Text = .SemaSurovGotov
            txtFixTrosoci.Text = .FixTrosoci.ToString

            If bKomintRabN = "D" Then
                txtSifra_Kup.Text = .Sifra_Kup
                lblImeKup.Text = UnvKomObj.KomDajIme(.Sifra_Kup)
            End If

            If TekParam.ProektRabN = "D" Then
                txtSifra_Prj.Text = .Sifra_Prj
                lblImePrj.Text = BazaProekt.ImeDaj(.Sifra_Prj)
            End If


            txtSifArtSur.Text = .Sifra_Art_Sur
            txtLot.Text = .Lot
            bBeseLot = txtLot.Text
            txtSifra_Linija.Text = .Sifra_Linija
            txtPlanBrivalinLinija.Text = Konv.ObjVoStr(.PlanBrivalinLinija)

            ' A newly defined document gets the default fixed-cost scheme at once; StaviDefSema
            ' changes nothing if a scheme is already set.
            If .SostObj = SostDataObj.DefiniranNov Then StaviDefSema()

        End With

        ' Example: RabNOELotNeVlezi "10,20" with cost OrgEd 20 locks the lot and opens the
        ' raw-article field. With code 30 the lot is editable and the raw-article field is locked.
        ' If LotOdBrojRabNal also lists 30, the lot becomes the document number and is locked too.
        If RabNOELotNeVlezi <> "" Then
            Dim delovi() As String
            delovi = RabNOELotNeVlezi.Split(CChar(","))
            If Array.IndexOf(delovi, txtSifOETros.Text) >= 0 Then
                txtLot.Enabled = False
                txtSifArtSur.Enabled = True
            Else
                txtLot.Enabled = True
                txtSifArtSur.Enabled = False
                If LotOdBrojRabNal <> "" Then
                    Dim delovi1() As String
                    delovi1 = LotOdBrojRabNal.Split(CChar(","))
                    If Array.IndexOf(delovi1, txtSifOETros.Text) >= 0 Then
                        txtLot.Text = MojRabNal.BrojRabN
                        txtLot.Enabled = False
                        ' The object is told directly that its lot follows the document number, so
                        ' its Lot matches the locked field without going through txtLot_Validated.
                        MojRabNal.LotOdBrojRabNal = True
                        MojRabNal.Lot = MojRabNal.BrojRabN
                    End If
                End If
            End If

        End If


        ' The grid is reloaded last, after the header, because it needs the object's current line
        ' arrays.
        DodeliMatStavki()
    End Sub

    ''' <summary>
    ''' Fills the grid from copies of the object's arrays. In DaliPelveLin mode it fills from
    ''' StavPelveLin and its colour/size columns; otherwise it fills from MatStavki. Entries with an
    ''' empty article code are skipped. A trailing empty row is always added for new input.
    ''' </summary>
    Private Sub DodeliMatStavki()
        Dim ArtSt As String = ""
        Dim ZbirPolinja() As String

        Dim i As Integer
        Dim OrdBroj As Integer
        Dim kolic As Decimal
        Dim Noblaska As String 'string vo koj se stava kolichinata na noblaska zatoa sto potesko se formatira numtextbox
        Dim MaxRedPelveLin As Integer
        Dim Ubound1 As Integer
        With MojRabNal
            ' The grid works on MatStavki and StavPelveLin. The object keeps its own arrays until
            ' ProveriStavki assigns MatStavki back.
            Ubound1 = UBound(.RabNStav, 1)
            ReDim MatStavki(Ubound1)
            Array.Copy(.RabNStav, MatStavki, Ubound1 + 1)
        End With
        ' The colour/size copy exists only in DaliPelveLin mode. In the other mode StavPelveLin
        ' keeps whatever it held before.
        If TekParam.DaliPelveLin = "D" Then
            MaxRedPelveLin = UBound(MojRabNal.RabNStavPelveLin)
            ReDim StavPelveLin(MaxRedPelveLin)
            Array.Copy(MojRabNal.RabNStavPelveLin, StavPelveLin, MaxRedPelveLin + 1)
        End If

        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()

        If TekParam.DaliPelveLin = "D" Then
            For i = 0 To MaxRedPelveLin
                With StavPelveLin(i)
                    If .StSifra_Art <> "" Then
                        ZbirPolinja = {.StSifra_Art, .StImeArt, .StEdMera, .StSifBoja, .StImeBoja, .StSifVel, .stImeVel, "", .StKolic.ToString, "", "", .StCena.ToString, "", "", "", "", .StOpis_StaRab}
                        lstStavki.DodajRedica(ZbirPolinja)
                    End If
                End With
            Next i
        Else
            For OrdBroj = 0 To Ubound1
                With MatStavki(OrdBroj)
                    If .StSifra_Art <> "" Then
                        Noblaska = ""

                        ' The batch count is computed only for display in the sarzi column. For
                        ' example, quantity 250 with Za_Kolku 100 gives "2.50". If the composition
                        ' for this article and kontrser code is not found, the column stays empty.
                        If KontrSerPotrSur = "D" Then
                            Dim oBMK As BazaSostavKontr
                            oBMK = New BazaSostavKontr
                            Dim gr As Greski
                            If oBMK.Podigni(.StSifra_Art, .StKontrSer, PodigniOpcii.Postoecki, gr) Then
                                kolic = .StKolic / oBMK.Za_Kolku
                                Noblaska = kolic.ToString("#.00")
                            End If
                        End If

                        ' Column 8 (pakuv) gets ArtSt, which stays empty in this method. Noblaska
                        ' goes into the sarzi column.
                        ZbirPolinja = {.StSifra_Art, .StImeArt, .StEdMera, "", "", "", "", ArtSt, .StKolic.ToString, .StAltKolic.ToString, .StOzn_Dekl, .StCena.ToString, "", "", .StKontrSer, Noblaska, .StOpis_StaRab}
                        lstStavki.DodajRedica(ZbirPolinja)
                    End If
                End With
            Next OrdBroj
        End If


        lstStavki.DodajRedica()
        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()
    End Sub
    ''' <summary>
    ''' From here on, each Validated handler copies one control's value to the matching property of
    ''' MojRabNal. This is how header edits reach the object before acceptance.
    ''' </summary>
    Private Sub txtDatDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDok.Validated
        MojRabNal.Datum_Otv = txtDatDok.Value
    End Sub

    Private Sub txtDatZatv_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatZatv.Validated
        MojRabNal.Datum_Zatv = txtDatZatv.Value
    End Sub
    Private Sub txtDatOcekZatv_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatOcekZatv.Validated
        MojRabNal.Dat_Ocek_Zatv = txtDatOcekZatv.Value
    End Sub
    Private Sub txtDatRok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatRok.Validated
        MojRabNal.Datum_Rok = txtDatRok.Value
    End Sub

    Private Sub txtOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpis.Validated
        MojRabNal.Opis = txtOpis.Text
    End Sub

    Private Sub txtSifra_Kup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Kup.Validated
        MojRabNal.Sifra_Kup = txtSifra_Kup.Text
    End Sub

    Private Sub txtSifra_Prj_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Prj.Validated
        MojRabNal.Sifra_Prj = txtSifra_Prj.Text
    End Sub

    ''' <summary>
    ''' The check box is stored as D or N in DaliZatvoren, the same values MojRabNal_DodeliOdObj
    ''' reads back.
    ''' </summary>
    Private Sub chkZatvoren_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkZatvoren.Validated
        If chkZatvoren.Checked Then
            MojRabNal.DaliZatvoren = "D"
        Else
            MojRabNal.DaliZatvoren = "N"
        End If
    End Sub

    Private Sub txtZabel_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZabel.Validated
        MojRabNal.Zabel = txtZabel.Text
    End Sub
    Private Sub txtSifOETros_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOETros.Validated
        MojRabNal.Sifra_OeTros = txtSifOETros.Text
    End Sub
    Private Sub txtSifra_PProces_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_PProces.Validated
        MojRabNal.Sifra_PProces = txtSifra_PProces.Text
    End Sub
    Private Sub txtSifOEProiz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOEProiz.Validated
        MojRabNal.Sifra_OeProiz = txtSifOEProiz.Text
    End Sub
    Private Sub txtSifOEPolu_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOEPolu.Validated
        MojRabNal.Sifra_OePolu = txtSifOEPolu.Text
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return {"a-otv-rabnal", "a-zpand", "a-treb-proiz", "a-priem-proiz", "a-anal_rabnal", "a-pec_rabnal", "a-potr_sur", _
                "-", "a-sostav", "a-pr_sostav", "a-semi_fix", "a-proizv_votek", _
                "h-F12", "h-MF7", "h-MF6", "h-MF4"}
    End Function


    ''' <summary>
    ''' The number is trimmed before it is stored on the object.
    ''' </summary>
    Private Sub txtBrRabNal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrRabNal.Validated
        MojRabNal.BrojRabN = txtBrRabNal.Text.Trim
    End Sub

    ''' <summary>
    ''' Proposes the next number when the field is empty or below 1 and a cost OrgEd is already
    ''' chosen. SledenBroj is given the open connection and N.
    ''' </summary>
    Private Sub txtBrRabNal_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrRabNal.Enter
        If Konv.TxtVoInt(txtBrRabNal.Text) < 1 And txtSifOETros.Text <> "" Then
            txtBrRabNal.Text = MojRabNal.SledenBroj(cn, "N")
        End If
    End Sub

    ''' <summary>
    ''' Offers two prints, and each asks how many copies. Within a copy, an ArithmeticException
    ''' triggers one more attempt of the same call. Any other exception is shown in a message box,
    ''' and the loop moves on to the next copy.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        Dim kolkupat As Integer = 1
        Dim kolkuPatPelveLin As Integer = 0
        Dim Zatvoreno As String

        Zatvoreno = MojRabNal.DaliZatvoren

        If Izbor.Opcii("pec-dokumenti", "pec-nalizr", kolkupat) Then
            Application.DoEvents()
            For i As Integer = 1 To kolkupat
                Try

                    IzvMater.PecRabNalOdStaRabNal("E", Me.txtSifOETros.Text, MojRabNal.BrojRabN, "", MojRabNal.DaliZatvoren)

                Catch ex1 As ArithmeticException
                    IzvMater.PecRabNalOdStaRabNal("E", Me.txtSifOETros.Text, MojRabNal.BrojRabN, "", MojRabNal.DaliZatvoren)

                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Information, "Greska pri pecatenje-izlez")
                End Try
            Next i
        End If

        If Izbor.Opcii("pec-dokumenti", "pec-izvreal", kolkuPatPelveLin) Then
            Application.DoEvents()
            For i As Integer = 1 To kolkuPatPelveLin
                Try
                    IzvMater.PecRabNal("E", Me.txtSifOETros.Text, MojRabNal.BrojRabN, "", DaNe.Ne, "D", TipObrazec.Faktura, "", "N", False)

                Catch ex1 As ArithmeticException
                    IzvMater.PecRabNal("E", Me.txtSifOETros.Text, MojRabNal.BrojRabN, "", DaNe.Ne, "D", TipObrazec.Faktura, "", "N", False)

                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Information, "Greska pri pecatenje-izlez")
                End Try
            Next i
        End If

    End Sub


    ''' <summary>
    ''' An empty code is replaced by the default from the settings when the field gets focus, so the
    ''' user can accept it with Enter.
    ''' </summary>
    Private Sub txtSifOETros_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOETros.Enter
        If txtSifOETros.Text.Trim = "" Then
            txtSifOETros.Text = DefProizOrgTrosok.ToString
        End If
    End Sub

    Private Sub txtSifOEProiz_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOEProiz.Enter
        If txtSifOEProiz.Text.Trim = "" Then
            txtSifOEProiz.Text = DefProizOrgProizv.ToString
        End If
        Me.txtSifOEProiz.SelectAll()
    End Sub

    Private Sub txtSifOEPolu_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOEPolu.Enter
        If txtSifOEPolu.Text.Trim = "" Then
            txtSifOEPolu.Text = DefProizOrgPolu.ToString
        End If
        Me.txtSifOEPolu.SelectAll()
    End Sub
    ''' <summary>
    ''' Entering the scheme field fills in the defaults if the scheme is still 0.
    ''' </summary>
    Private Sub txtSemaFix_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSemaFix.Enter
        StaviDefSema()
    End Sub

    ''' <summary>
    ''' Text that does not convert to a number is stored through Konv.TxtVoInt.
    ''' </summary>
    Private Sub txtSemaFix_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSemaFix.Validated
        MojRabNal.SemaFix = Konv.TxtVoInt(txtSemaFix.Text)
    End Sub

    Private Sub txtSemaSurovGotov_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSemaSurovGotov.Validated
        MojRabNal.SemaSurovGotov = txtSemaSurovGotov.Text
    End Sub

    Private Sub txtFixTrosoci_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFixTrosoci.Validated
        MojRabNal.FixTrosoci = Konv.TxtVoDec(txtFixTrosoci.Text)
    End Sub

    Private Sub txtSifra_Linija_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Linija.Validated
        MojRabNal.Sifra_Linija = txtSifra_Linija.Text
    End Sub

    Private Sub txtPlanBrivalinLinijas_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPlanBrivalinLinija.Validated
        MojRabNal.PlanBrivalinLinija = Konv.TxtVoDec(txtPlanBrivalinLinija.Text)
    End Sub

#Region "formiranje na nasliv"
    ''' <summary>
    ''' Creates the grid and its editor controls. A column with width 0 is hidden. Colour and size
    ''' columns are 55/75 wide and editable only in DaliPelveLin mode. The price is editable only
    ''' when RabNalSlobCena is D, and kontrser/sarzi are 60 wide and editable only when
    ''' KontrSerPotrSur is D. The summary box is added after the grid, and the panel is then
    ''' positioned.
    ''' </summary>
    Private Sub OtvoriLista(ByVal VoPanel As Panel)
        Dim velicina As Integer = 12
        Dim fontGolem As Font
        Dim fontTekst As Font
        Dim fontNumerik As Font
        Dim Sirina As Integer
        Dim selektor As Integer
        Dim selektorRO As Boolean

        fontGolem = New Font(TekProm.fontTekNum, velicina)
        fontTekst = New Font(TekProm.fontTek, velicina)
        fontNumerik = New Font(TekProm.fontTekNum, velicina)

        txtSifArt.VoForma = Me
        txtSifArt.Font = fontNumerik
        txtImeArt.Font = fontTekst
        txtEdMera.Font = fontTekst
        txtKolic.Font = fontNumerik
        txtAltKolic.Font = fontNumerik
        txtCena.Font = fontNumerik
        txtStOpis.Font = fontTekst
        txtPakuv2.Font = fontNumerik
        txtSifBoja.Font = fontNumerik
        lblImeBoja.Font = fontTekst
        txtSifVel.Font = fontNumerik
        lblImeVel.Font = fontNumerik
        txtOzn_Dekl.Font = fontTekst
        txtKontrSer.Font = fontNumerik
        txtBrSarzi.Font = fontNumerik
        If TekParam.P_KirLatImeArt = "L" Then
            txtImeArt.Font = New Font(TekProm.fontTekNum, txtImeArt.Font.Size)
        End If


        'Formiranje na LstOpsten
        Dim Visina As Integer = 110
        If bFixTrosRabN = "N" Then Visina = Visina + 70
        If TekParam.ProektRabN = "D" Then Visina = Visina - 20
        lstStavki = New NasLstEd(resTek.GetStrRob("meni-art"), 0, 0, SirinaForma - 25, Visina, Nothing, True, fontGolem, fontTekst)
        lstStavki.MozeBrisenjeRed = True

        With lstStavki
            .PocniCrtanje()
            .SpecFontKoloni = True

            ' Leaving the article cell calls txtSifArt_Izlez, which refreshes price and stock and
            ' warns about duplicates.
            .DodajKolona("sifart", resTek.GetStrRob("m-sifart"), txtSifArt, 70, False, AddressOf txtSifArt_Izlez)

            .DodajKolona("imeart", resTek.GetStrRob("m-imeart"), txtImeArt, 290, True, Nothing)
            .DodajKolona("edmera", resTek.GetStrRob("m-edmskr"), txtEdMera, 60, True, Nothing)

            'pakuvanje i kolicina
            If PakuvMaska = "D" Then
                selektor = KonfSirPakuv
                selektorRO = False
            Else
                selektor = 1
                selektorRO = True
            End If

            Dim DaliPelveLin As Boolean = False
            If TekParam.DaliPelveLin = "D" Then
                DaliPelveLin = True
            End If


            ' Leaving the colour cell runs txtSifBoja_Izlez, which can spread one article over
            ' rows for each size of its size scale.
            .DodajKolona("boja", resTek.GetStrRob("boja"), txtSifBoja, Konv.ObjVoInt(IIf(DaliPelveLin, 55, 0)), Not DaliPelveLin, AddressOf txtSifBoja_Izlez)
            .DodajKolona("imeboja", resTek.GetStrRob("m-ime"), lblImeBoja, Konv.ObjVoInt(IIf(DaliPelveLin, 75, 0)), True, Nothing)

            .DodajKolona("vel", resTek.GetStrRob("m-velicina"), txtSifVel, Konv.ObjVoInt(IIf(DaliPelveLin, 55, 0)), Not DaliPelveLin, Nothing)
            .DodajKolona("imevel", resTek.GetStrRob("m-ime"), lblImeVel, Konv.ObjVoInt(IIf(DaliPelveLin, 75, 0)), True, Nothing)

            .DodajKolona("pakuv", resTek.GetStrRob("p-pak"), txtPakuv2, selektor, selektorRO, AddressOf txtPakuv2_Izlez)

            .DodajKolona("kolic", resTek.GetStrRob("p-kolicina"), txtKolic, 100, False, AddressOf txtKolic_Izlez)
            .DodajKolona("altkolic", resTek.GetStrRob("p-broevi"), txtAltKolic, 0, True, Nothing)

            Dim selektor2 As Boolean = False
            If TekParam.DaliDeklArt = "D" Then selektor2 = True
            .DodajKolona("ozn_dekl", resTek.GetStrRob("p-ozndekl"), txtOzn_Dekl, Konv.ObjVoInt(IIf(selektor2, 90, 0)), True, Nothing)

            selektorRO = True
            If RabNalSlobCena = "D" Then selektorRO = False
            .DodajKolona("cena", resTek.GetStrRob("m-cena"), txtCena, 100, selektorRO, Nothing)

            ' zaliha and tekcena are hidden columns that carry stock and current price per row for
            ' PrikDodPolinja.
            .DodajKolona("zaliha", "", txtPloviTekSost, 0, True, Nothing)
            .DodajKolona("tekcena", "", txtPloviTekCena, 0, True, Nothing)

            Dim sirinaKontr As Integer = 0
            selektorRO = True
            If KontrSerPotrSur = "D" Then
                sirinaKontr = 60
                selektorRO = False
            End If
            .DodajKolona("kontrser", resTek.GetStrRob("m-receptura"), txtKontrSer, sirinaKontr, selektorRO, AddressOf txtKontrSer_Izlez)
            .DodajKolona("sarzi", resTek.GetStrRob("br_sarzi"), txtBrSarzi, sirinaKontr, selektorRO, AddressOf txtBrSarzi_Izlez)

            .DodajKolona("opis", resTek.GetStrRob("m-opis"), txtStOpis, 150, False, Nothing)

            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed always returns True, so moving to a new row is never blocked.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)

            ' Enter and KeyDown handlers are attached here, after the grid editors exist, instead
            ' of through Handles clauses.
            DodajHandleriGlavni()

            .Pocni()

        End With

        VoPanel.Controls.AddRange(New Control() {lstStavki, txtSifArt, txtImeArt, txtEdMera, txtSifBoja, lblImeBoja, _
                                                 txtSifVel, lblImeVel, txtPakuv2, txtKolic, txtAltKolic, _
                                                 txtOzn_Dekl, txtCena, txtKontrSer, txtBrSarzi, txtStOpis})

        NacrtajDodStavki(VoPanel)

        'Vertikalno pomestuvanje
        Sirina = 370
        ' The variable Sirina holds the panel's top position. Defaults are top 370 and height 160.
        ' For example, fixed costs shown plus project and half-product fields enabled give top 420
        ' and height 110, so the panel moves down by the room the extra header fields take.
        Visina = 160
        If bFixTrosRabN = "N" Then
            Sirina -= 70
            Visina += 70
        End If
        If TekParam.ProektRabN = "D" Then
            Sirina += 20
            Visina -= 20
        End If
        If TekParam.RabnalSoPolupr = "D" Then
            Sirina += 30
            Visina -= 30
        End If
        VoPanel.Location = New Point(0, Sirina)
        VoPanel.Size = New Size(SirinaForma - 20, Visina)

        txtPakuv2.PostaviFormat(0, 1, 9999999, bPakuvFormat)

    End Sub

    ''' <summary>
    ''' Runs after a colour is entered. If another row already has the same article and colour,
    ''' nothing more is done. Otherwise the current row gets the first size of the article's size
    ''' scale.
    ''' </summary>
    Private Function txtSifBoja_Izlez() As Boolean
        Dim oGr As Greski
        Dim i, j As Integer

        Dim NasliArt As BazaArtikl
        Dim VelVr As BazaVelicSkala
        Dim VelSkStav() As BazaVelicSkala.StVelicSkalaStav

        Dim SifArt As String = txtSifArt.Text
        Dim SifBoja As String = txtSifBoja.Text

        Dim prviSlob As Boolean = True
        With lstStavki
            For i = 1 To .BrojNaRedici
                If .TekovnaRedica <> i Then
                    If .Pole("sifart", i).Trim <> "" Then
                        If .Pole("sifart", i).Trim = SifArt Then
                            If .Pole("boja", i) = SifBoja Then
                                prviSlob = False
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next i
        End With
        If Not prviSlob Then
            Return True
        End If

        NasliArt = New BazaArtikl
        If NasliArt.Podigni(SifArt, PodigniOpcii.Postoecki, oGr) Then
            If NasliArt.Sifra_VelSkala <> "" Then
                VelVr = New BazaVelicSkala
                If VelVr.Podigni(NasliArt.Sifra_VelSkala, PodigniOpcii.Postoecki, oGr) Then
                    VelSkStav = VelVr.StavkiVelicSkala
                End If
                ' If the current row is the last one, only an empty row is added. Only when the
                ' next row is empty are the remaining sizes written into the following rows: with
                ' a scale of S, M, L on row 4, row 4 gets S and rows 5 and 6 get M and L.
                If (Not VelSkStav Is Nothing) Then
                    txtSifVel.Text = VelSkStav(0).Sfra_Velic.ToString
                    lblImeVel.Text = VelSkStav(0).ImeVelic

                    If lstStavki.TekovnaRedica = lstStavki.BrojNaRedici Then
                        lstStavki.DodajRedica()
                    ElseIf lstStavki.Pole("sifart", lstStavki.TekovnaRedica + 1).Trim = "" Then

                        For j = 1 To UBound(VelSkStav)
                            lstStavki.Stavi("sifart", lstStavki.TekovnaRedica + j, SifArt)
                            lstStavki.Stavi("imeart", lstStavki.TekovnaRedica + j, txtImeArt.Text)
                            lstStavki.Stavi("edmera", lstStavki.TekovnaRedica + j, txtEdMera.Text)
                            lstStavki.Stavi("boja", lstStavki.TekovnaRedica + j, SifBoja)
                            lstStavki.Stavi("imeboja", lstStavki.TekovnaRedica + j, lblImeBoja.Text)
                            lstStavki.Stavi("vel", lstStavki.TekovnaRedica + j, VelSkStav(j).Sfra_Velic.ToString)
                            lstStavki.Stavi("imevel", lstStavki.TekovnaRedica + j, VelSkStav(j).ImeVelic)
                            lstStavki.Stavi("cena", lstStavki.TekovnaRedica + j, txtCena.Text)
                            lstStavki.Stavi("tekcena", lstStavki.TekovnaRedica + j, txtPloviTekCena.Text)
                            lstStavki.Stavi("zaliha", lstStavki.TekovnaRedica + j, txtPloviTekSost.Text)
                            lstStavki.Stavi("opis", lstStavki.TekovnaRedica + j, txtOpis.Text)
                            lstStavki.DodajRedica()
                        Next j

                    End If
                End If
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Always returns True, so a duplicate article only produces a warning and never blocks leaving
    ''' the cell. In DaliPelveLin mode a row counts as a duplicate only when article, colour and
    ''' size all match.
    ''' </summary>
    Private Function txtSifArt_Izlez() As Boolean

        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena)
        PrikDodPolinja()

        Dim kade As Integer
        If TekParam.DaliPelveLin = "D" Then
            If ProvIstiArtPelveLin(txtSifArt.Text.Trim, txtSifBoja.Text, txtSifVel.Text, lstStavki.TekovnaRedica, kade, 1) Then
                MsgBox("Artiklot go ima na poveke stavki: " & txtSifArt.Text & ": Linija " & kade.ToString)
            End If
        Else
            If ProvIstiArt(txtSifArt.Text.Trim, lstStavki.TekovnaRedica, kade, 1) Then
                MsgBox("Artiklot go ima na poveke stavki: " & txtSifArt.Text & ": Linija " & kade.ToString)
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns True for the first other row, from PocniOdRedica on, that has the same article code.
    ''' The row being edited is skipped. For example, article in rows 2 and 5 while editing row 5
    ''' gives KadeDupla 2. An empty code never counts as a duplicate.
    ''' </summary>
    Private Function ProvIstiArt(ByVal wSifArt As String, ByVal NaKojaRedica As Integer, ByRef KadeDupla As Integer, Optional ByVal PocniOdRedica As Integer = 1) As Boolean
        Dim i As Integer
        Dim pom As String

        If wSifArt = "" Then
            Return False
        End If

        With lstStavki
            For i = PocniOdRedica To .BrojNaRedici
                pom = .Pole("sifart", i)
                If pom = wSifArt Then
                    If i <> NaKojaRedica Then
                        KadeDupla = i
                        Return True
                    End If
                End If
            Next i
        End With
        Return False
    End Function

    ''' <summary>
    ''' Same search as ProvIstiArt, but a row matches only if its colour and size cells also equal
    ''' the given values.
    ''' </summary>
    Private Function ProvIstiArtPelveLin(ByVal wSifArt As String, ByVal wBoja As String, ByVal wVel As String, _
                                       ByVal NaKojaRedica As Integer, ByRef KadeDupla As Integer, _
                                       Optional ByVal PocniOdRedica As Integer = 1) As Boolean
        Dim i As Integer
        Dim pomArt As String
        Dim pomBoja As String
        Dim pomVel As String

        If wSifArt = "" Then
            Return False
        End If

        With lstStavki
            For i = PocniOdRedica To .BrojNaRedici
                pomArt = .Pole("sifart", i)
                pomBoja = .Pole("boja", i)
                pomVel = .Pole("vel", i)
                If pomArt = wSifArt Then
                    If i <> NaKojaRedica Then
                        If wBoja = pomBoja Then
                            If wVel = pomVel Then
                                KadeDupla = i
                                Return True
                            End If
                        End If
                    End If
                End If
            Next i
        End With
        Return False
    End Function

    ''' <summary>
    ''' Refreshes price and stock while the article code is being picked.
    ''' </summary>
    Private Sub txtSifArt_ImamVrednost() Handles txtSifArt.ImamPrivrVrednost
        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena)
        PrikDodPolinja()
    End Sub

    Private Function txtKontrSer_Izlez() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Sets quantity from batches: for example, Za_Kolku 100 and 2.5 batches give quantity 250, the
    ''' reverse of the division in DodeliMatStavki. Any exception leaves the quantity unchanged.
    ''' </summary>
    Private Function txtBrSarzi_Izlez() As Boolean
        Dim oGr As Greski
        Dim mbk As BazaSostavKontr
        Dim kolic As Decimal

        mbk = New BazaSostavKontr
        Try
            If mbk.Podigni(txtSifArt.Text, txtKontrSer.Text, PodigniOpcii.Postoecki, oGr) Then
                kolic = mbk.Za_Kolku
                txtKolic.Text = Konv.ObjVoStr(kolic * Konv.ObjVoDec(txtBrSarzi.Text))
            End If

        Catch ex As Exception

        End Try
        Return True
    End Function

    ''' <summary>
    ''' When the cursor reaches another row, that row's article data is refreshed without
    ''' overwriting the price box. Then the package field and the totals are recomputed.
    ''' </summary>
    Private Sub lstStavki_VoNovaRedica(ByVal kojaredica As Integer) Handles lstStavki.VoNovaRedica
        NajdiDodPolinja(lstStavki.Pole("sifart"), False)
        PrikDodPolinja()
        PresmPakuv2()
        PrikSumi()
    End Sub

    ''' <summary>
    ''' Package count from quantity: with factor 12, quantity 60 shows 5 packages. Nothing happens
    ''' when packages are not used or the factor is 0.
    ''' </summary>
    Private Sub PresmPakuv2()
        If PakuvMaska = "D" AndAlso bTekFaktor2 > 0 Then
            Dim t As Decimal = Konv.TxtVoDec(txtKolic.Text)
            txtPakuv2.Text = (t / bTekFaktor2).ToString(bPakuvFormat)
        End If
    End Sub

    ''' <summary>
    ''' Quantity from package count: 5 packages at factor 12 set the quantity to 60. Zero or
    ''' negative package counts leave the quantity untouched.
    ''' </summary>
    Private Function txtPakuv2_Izlez() As Boolean
        If txtSifArt.Text.Trim = "" Then
            Return True
        End If
        If bTekFaktor2 <= 0 Then
            Return True
        End If
        Dim t As Decimal = Konv.TxtVoDec(txtPakuv2.Text)
        If t > 0 Then
            txtKolic.Text = (t * bTekFaktor2).ToString
        End If
        Return True
    End Function

    Private Function txtKolic_Izlez() As Boolean
        Dim SifArt As String
        SifArt = txtSifArt.Text.Trim
        If SifArt = "" Then
            Return True
        End If
        PresmPakuv2()
        Return True
    End Function

    ''' <summary>
    ''' Sums quantity and quantity times price over every grid row. For example, rows (2 at 10.5)
    ''' and (3 at 4) give quantity 5 and value 33. Empty rows convert to 0 and add nothing.
    ''' </summary>
    Private Sub PrikSumi()
        Dim NB As Integer
        Dim wKolic, wIznos As Decimal
        Dim tr As Decimal = 0
        Dim vr As Decimal = 0

        NB = lstStavki.BrojNaRedici
        For i As Integer = 1 To NB
            IznosRed(i, wKolic, wIznos)
            tr += wKolic
            vr += wIznos
        Next i

        lblZbirKolic.Text = tr.ToString
        lblZbirVredn.Text = vr.ToString
    End Sub

    Private Sub IznosRed(ByVal KojRed As Integer, ByRef wKolic As Decimal, ByRef wIznos As Decimal)
        wKolic = Konv.TxtVoDec(lstStavki.Pole("kolic", KojRed))
        wIznos = wKolic * Konv.TxtVoDec(lstStavki.Pole("cena", KojRed))
    End Sub

    ''' <summary>
    ''' Handles keys on the form. Alt+F7 must be checked before the plain F7 branch, because plain
    ''' F7 matches any F7. F4 and plain F7 work only while a grid editor has focus, but the key is
    ''' marked handled either way.
    ''' </summary>
    Private Sub lstStavki_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F4 AndAlso Not e.Alt Then
            If bGridAktiven Then
                PrikKartica(sender, Nothing)
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.F5 Then
            OdiNaStavka(Nothing, Nothing)
            e.Handled = True
        ElseIf e.KeyCode = Keys.F7 AndAlso e.Alt Then
            PrikZaliha(Nothing, Nothing)
            e.Handled = True
        ElseIf e.KeyCode = Keys.F7 Then
            If bGridAktiven Then
                PrikSiteOeZaliha(sender, Nothing)
            End If
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Walks back from the last row to find the last filled one, so the prompt shows the range 1 to
    ''' that row (0 if none). The number entered is then checked against all rows, including the
    ''' trailing empty ones. Optionally a row is inserted at that position first.
    ''' </summary>
    Private Sub OdiNaStavka(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim i As Integer

        With lstStavki
            For i = .BrojNaRedici To 1 Step -1
                If .Pole("sifra_art", i).Trim <> "" Then Exit For
            Next i
            Dim ZadadenRed As Integer
            Dim VmetniRedica As String = "N"
            If Izbor.Opcii("prebaraj", "odi-na-stavka", ZadadenRed, "(1 - " & i.ToString & ")", "cmd-vmetni-red", VmetniRedica) Then
                If ZadadenRed >= 1 AndAlso ZadadenRed <= .BrojNaRedici Then
                    If VmetniRedica.ToUpper = "D" Then
                        .InsertRedica(ZadadenRed)
                        .OsveziOdLista()
                    End If
                    .OdiNaRedicaKolona(ZadadenRed, "sifra_art")
                Else
                    MsgBox("Nepostoecki reden broj")
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Opens the article card for the current grid article. The OrgEd defaults to the production
    ''' one, and an empty answer falls back to it again. The output target is G or E depending on
    ''' EkranDef.
    ''' </summary>
    Private Sub PrikKartica(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim wOrgEd As String
        wOrgEd = txtSifOEProiz.Text.Trim
        If Izbor.Opcii("KartArt", "OrgEd", wOrgEd, "OrgEd", 3) Then
            If wOrgEd.Trim = "" Then
                wOrgEd = txtSifOEProiz.Text.Trim
            End If
            Dim VoEvid As String
            If TekParam.EkranDef = "D" Then
                VoEvid = "G"
            Else
                VoEvid = "E"
            End If
            IzvMater.KarticaArt(VoEvid, wOrgEd, txtSifArt.Text.Trim(), "", "", "", RastiOpagja.Opagjacki, "", DaNe.Ne, "", DaNe.Ne)
        End If
    End Sub

    ''' <summary>
    ''' Shows stock across all OrgEd codes for the current article. It beeps instead if the grid
    ''' article is empty.
    ''' </summary>
    Private Sub PrikSiteOeZaliha(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim SifArt As String
        Dim ImeArt As String

        SifArt = txtSifArt.Text.Trim
        If SifArt = "" Then
            Beep()
            Exit Sub
        End If
        ImeArt = txtImeArt.Text.Trim

        Dim frm As PrikZalSiteOe
        frm = New PrikZalSiteOe(SifArt, ImeArt)
        frm.ShowDialog()
    End Sub

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    Private Sub DodajHandleriGlavni()
        AddHandler txtSifOETros.Enter, AddressOf Pole_Enter
        AddHandler txtBrRabNal.Enter, AddressOf Pole_Enter
        AddHandler txtSifOEProiz.Enter, AddressOf Pole_Enter
        AddHandler txtSifOEPolu.Enter, AddressOf Pole_Enter
        AddHandler txtDatDok.Enter, AddressOf Pole_Enter
        AddHandler txtDatZatv.Enter, AddressOf Pole_Enter
        AddHandler txtOpis.Enter, AddressOf Pole_Enter
        AddHandler txtZabel.Enter, AddressOf Pole_Enter
        AddHandler txtDatOcekZatv.Enter, AddressOf Pole_Enter
        AddHandler txtDatRok.Enter, AddressOf Pole_Enter
        AddHandler txtSemaFix.Enter, AddressOf Pole_Enter
        AddHandler txtSemaSurovGotov.Enter, AddressOf Pole_Enter
        AddHandler txtFixTrosoci.Enter, AddressOf Pole_Enter
        AddHandler txtSifra_Kup.Enter, AddressOf Pole_Enter
        AddHandler txtSifra_Prj.Enter, AddressOf Pole_Enter
        AddHandler txtSifArtSur.Enter, AddressOf Pole_Enter
        AddHandler txtLot.Enter, AddressOf Pole_Enter
        AddHandler txtSifra_PProces.Enter, AddressOf Pole_Enter

        'овие од мрежата
        AddHandler txtSifArt.Enter, AddressOf Pole_Enter1
        AddHandler txtImeArt.Enter, AddressOf Pole_Enter1
        AddHandler txtEdMera.Enter, AddressOf Pole_Enter1
        AddHandler txtKolic.Enter, AddressOf Pole_Enter1
        AddHandler txtStOpis.Enter, AddressOf Pole_Enter1
        AddHandler txtCena.Enter, AddressOf Pole_Enter1
        AddHandler txtPakuv2.Enter, AddressOf Pole_Enter1
        AddHandler txtSifBoja.Enter, AddressOf Pole_Enter1
        AddHandler txtSifVel.Enter, AddressOf Pole_Enter1
        AddHandler txtAltKolic.Enter, AddressOf Pole_Enter1
        AddHandler txtKontrSer.Enter, AddressOf Pole_Enter1
        AddHandler txtBrSarzi.Enter, AddressOf Pole_Enter1

        'Escape vo lista
        AddHandler txtSifArt.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtImeArt.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtEdMera.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtKolic.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtCena.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPakuv2.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtSifBoja.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtSifVel.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtLot.KeyDown, AddressOf Pole_KeyDown

    End Sub

    ''' <summary>
    ''' Escape in a grid editor returns the grid to its cell and moves focus to the opening date,
    ''' outside the grid.
    ''' </summary>
    Private Sub Pole_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyValue = Keys.Escape Then
            lstStavki.VratiSeVoKelija("sifra_art")
            Me.ActiveControl = txtDatDok
        End If
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    ''' <summary>
    ''' Entering any grid editor marks the grid as active. It also updates the altkolic column,
    ''' because AltKolicDali can differ per document.
    ''' </summary>
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
        NapredStavki()
    End Sub

    ''' <summary>
    ''' F12 opens the composition picker for the current article. If the selection has a space after
    ''' its first character, only the second space-separated part is kept ("12 ABC" gives "ABC").
    ''' Enter is then sent to leave the cell.
    ''' </summary>
    Private Sub txtKontrSer_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtKontrSer.KeyDown
        If e.KeyCode = Keys.F12 Then
            Dim frm As frmMatic
            frm = New frmMatic("SOSTAVKONTR", txtSifArt.Text, "S")
            frm.ShowDialog()
            Dim OdSelekt As String
            OdSelekt = frm.Odbrano
            If OdSelekt <> "" Then
                Dim Slednova As Integer = OdSelekt.IndexOf(" ")
                If Slednova > 0 Then
                    OdSelekt = OdSelekt.Split(CChar(" "))(1)
                End If
                txtKontrSer.Text = OdSelekt.Trim
                SendKeys.Send(vbCr)
            End If
        End If
    End Sub

    ''' <summary>
    ''' When alternative quantity is used, the altkolic column gets 50 pixels and the name column
    ''' narrows from 290 to 255.
    ''' </summary>
    Private Sub NapredStavki()
        If MojRabNal.AltKolicDali = "D" Then
            lstStavki.PoleSetSirina("altkolic", 50)
            lstStavki.PoleSetReadOnly("altkolic", False)
            lstStavki.PoleSetSirina("imeart", 255)
        Else
            lstStavki.PoleSetSirina("altkolic", 0)
            lstStavki.PoleSetReadOnly("altkolic", True)
            lstStavki.PoleSetSirina("imeart", 290)
        End If
    End Sub
#End Region


    ''' <summary>
    ''' Looks up price, production unit, stock and package factor for the article in the production
    ''' OrgEd. The results go into the grid's edmera, cena, zaliha and tekcena cells and the unit
    ''' box. The price box itself changes only when the second argument is True: txtSifArt passes
    ''' ImaPromena, and row moves pass False. An empty code or a failed lookup changes nothing.
    ''' </summary>
    Private Sub NajdiDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean)

        wSifArt = wSifArt.Trim
        If wSifArt = "" Then
            Exit Sub
        End If

        Dim wSifOEProiz As String
        Dim wCena As Decimal
        Dim wEdMera, wMtEdProiz, wMtEd As String
        Dim wMagac, wSostojba As Decimal
        Dim FaktCenaVal As String
        Dim wEvid_Ser As String = ""

        wSifOEProiz = txtSifOEProiz.Text

        If UnvMater.NajdiCeniITar(wSifOEProiz, wSifArt, wCena, FaktCenaVal, _
                                  wMagac, wMtEd, wMtEdProiz, wEdMera, _
                                  wSostojba, wEvid_Ser, bTekFaktor2) Then
            lstStavki.Stavi("edmera", wMtEdProiz)
            lstStavki.Stavi("cena", wCena.ToString)
            lstStavki.Stavi("zaliha", wSostojba.ToString)
            lstStavki.Stavi("tekcena", wCena.ToString)
            txtEdMera.Text = wMtEdProiz

            If DrugArtiklPaZatoaForsiraj Then
                txtCena.Text = wCena.ToString

            End If
        End If
    End Sub

    ''' <summary>
    ''' Acceptance check, run in this order: a required lot, then a lot change on a stored document,
    ''' then the lines. A lot is required when it is empty and either the cost or the production
    ''' OrgEd is in RabNOELotNeVlezi. Only when every check passes do the grid lines reach the
    ''' object.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        If RabNOELotNeVlezi <> "" Then
            If txtLot.Text = "" Then
                Dim delovi() As String
                delovi = RabNOELotNeVlezi.Split(CChar(","))
                If Array.IndexOf(delovi, txtSifOETros.Text) >= 0 OrElse _
                    Array.IndexOf(delovi, txtSifOEProiz.Text) >= 0 Then
                    Msg.Por("mora-lot")
                    Return False
                End If
            End If
        End If

        If DefinLotVoRabN = "D" Then
            If Not ProvPromLot() Then Return False
        End If

        Return ProveriStavki()
    End Function

    ''' <summary>
    ''' Rebuilds the line arrays from the grid and assigns them to the object. It returns False only
    ''' in the single-article mode checks. Rows without an article are dropped. In the plain mode, a
    ''' row is also dropped when its quantity is 0 and its alternative quantity is not above 0.
    ''' </summary>
    Private Function ProveriStavki() As Boolean

        Dim bVrati As Boolean = True

        Dim NB As Integer = lstStavki.BrojNaRedici
        Dim uk As Integer
        Dim sTekArtBrGl As String
        Dim sTekArtBr As String = ""
        Dim StPreb As Boolean = False
        Dim RR_Ostanat As Integer
        Dim RR_Stavki As Integer
        Dim RR_Tek As Integer
        Dim Cena, Kolic As Decimal
        Dim Opis As String
        Dim Ozn_Dekl As String

        ' In DaliPelveLin mode, nothing is rebuilt when the grid has no rows, and MatStavki keeps
        ' its previous content.
        If TekParam.DaliPelveLin = "D" Then
            Dim prviSlob As Boolean = False
            If NB > 0 Then
                ReDim StavPelveLin(NB)
                ReDim MatStavki(NB)
                RR_Ostanat = -1
                RR_Tek = -1
                ' With colours and sizes, every grid row that has an article and a non-zero
                ' quantity becomes its own StavPelveLin entry. MatStavki gets one entry per article,
                ' with the quantities of all that article's rows added up. For example, article A
                ' in two rows with 5 and 3 gives one MatStavki entry of 8. Price and description
                ' come from the first row of that article.
                For uk = 0 To NB - 1
                    ' Grid rows are numbered from 1 and the arrays from 0, hence uk + 1.
                    sTekArtBrGl = lstStavki.Pole("sifart", uk + 1).Trim
                    Kolic = Konv.TxtVoDec(lstStavki.Pole("kolic", uk + 1))
                    Cena = Konv.TxtVoDec(lstStavki.Pole("cena", uk + 1))
                    Opis = Konv.ObjVoStr(lstStavki.Pole("opis", uk + 1)).Trim
                    If sTekArtBrGl = "" Then GoTo Sled_Red_PelveLin
                    If Kolic = 0 Then GoTo Sled_Red_PelveLin

                    RR_Tek += 1
                    StavPelveLin(RR_Tek).StSifra_Art = sTekArtBrGl
                    StavPelveLin(RR_Tek).StKolic = Kolic
                    StavPelveLin(RR_Tek).StCena = Cena
                    StavPelveLin(RR_Tek).StOpis_StaRab = Opis
                    StavPelveLin(RR_Tek).StSifBoja = lstStavki.Pole("boja", uk + 1)
                    StavPelveLin(RR_Tek).StSifVel = lstStavki.Pole("vel", uk + 1)

                    prviSlob = False
                    For RR_Stavki = 0 To NB
                        ' After Exit For, RR_Stavki points at the existing entry for this article.
                        ' If none is found, it is set to the new entry just below, so the quantity
                        ' is always added to the right entry.
                        If MatStavki(RR_Stavki).StSifra_Art = sTekArtBrGl Then
                            prviSlob = True
                            Exit For
                        End If
                    Next RR_Stavki
                    If Not prviSlob Then
                        RR_Ostanat += 1
                        RR_Stavki = RR_Ostanat
                        MatStavki(RR_Ostanat).StSifra_Art = sTekArtBrGl
                        MatStavki(RR_Ostanat).StCena = Cena
                        MatStavki(RR_Ostanat).StKolic = 0
                        MatStavki(RR_Ostanat).StOpis_StaRab = Opis
                    End If
                    MatStavki(RR_Stavki).StKolic = MatStavki(RR_Stavki).StKolic + Kolic
Sled_Red_PelveLin:
                Next uk
                ' ReDim Preserve to the last used index trims the unused slots. When no row
                ' qualifies, RR_Ostanat is -1 and the arrays become empty.
                ReDim Preserve MatStavki(RR_Ostanat)
                ReDim Preserve StavPelveLin(RR_Tek)
                MojRabNal.RabNStavPelveLin = StavPelveLin
            End If
        Else

            ReDim MatStavki(-1)
            If NB > 0 Then
                ReDim MatStavki(NB)
                RR_Ostanat = -1
                For uk = 0 To NB - 1
                    sTekArtBrGl = lstStavki.Pole("sifart", uk + 1).Trim
                    ' sTekArtBr is the first non-empty article in the grid, even if its row has
                    ' quantity 0 and is not kept. The single-article checks use it.
                    If sTekArtBrGl <> "" AndAlso sTekArtBr = "" Then
                        sTekArtBr = sTekArtBrGl
                    End If
                    Kolic = Konv.TxtVoDec(lstStavki.Pole("kolic", uk + 1))
                    Cena = Konv.TxtVoDec(lstStavki.Pole("cena", uk + 1))
                    Opis = Konv.ObjVoStr(lstStavki.Pole("opis", uk + 1)).Trim
                    Ozn_Dekl = Konv.ObjVoStr(lstStavki.Pole("ozn_dekl", uk + 1)).Trim

                    If sTekArtBrGl <> "" Then
                        If Kolic <> 0 OrElse Konv.ObjVoDec(lstStavki.Pole("altkolic", uk + 1)) > 0 Then
                            RR_Ostanat += 1
                            MatStavki(RR_Ostanat).StSifra_Art = sTekArtBrGl
                            MatStavki(RR_Ostanat).StKolic = Kolic
                            MatStavki(RR_Ostanat).StCena = Cena
                            MatStavki(RR_Ostanat).StOpis_StaRab = Opis
                            MatStavki(RR_Ostanat).StOzn_Dekl = Ozn_Dekl
                            MatStavki(RR_Ostanat).StAltKolic = Konv.ObjVoDec(lstStavki.Pole("altkolic", uk + 1))
                            MatStavki(RR_Ostanat).StKontrSer = lstStavki.Pole("kontrser", uk + 1).Trim
                        End If
                    End If
                Next uk

                ReDim Preserve MatStavki(RR_Ostanat)

                ' bVrati is always True at this point, so StPreb = bVrati means ProveriDiv found
                ' no Sifra_div (or no article). Such a document is refused. With a division, more
                ' than one kept line (RR_Ostanat > 0) is refused.
                If RabNSamo1Art = "D" Then
                    StPreb = ProveriDiv(sTekArtBr)
                    If StPreb = bVrati Then
                        Msg.Por("nedefdivizija", sTekArtBr)
                        Return False
                    End If

                    If Not StPreb AndAlso RR_Ostanat > 0 Then
                        Msg.Por("dozv-vnes-samo-1-stavka")
                        Return False
                    End If

                    ' For a stored document whose first article is changing, the stored procedure
                    ' is asked about the document. Any returned row refuses the change. The reader
                    ' is closed on both paths.
                    If MojRabNal.SostObj = SostDataObj.DefiniranOdBaza Then
                        If Not MojRabNal.RabNStav Is Nothing Then
                            If sTekArtBr <> MojRabNal.RabNStav(0).StSifra_Art Then
                                Dim sqlc As New SqlClient.SqlCommand
                                Dim sred As SqlClient.SqlDataReader
                                With sqlc
                                    .Connection = cn
                                    .CommandType = CommandType.StoredProcedure
                                    .CommandText = "sp_PodigniDokRabNal"
                                    .Parameters.Clear()
                                    .Parameters.Add(New SqlClient.SqlParameter("@RabNalID", MojRabNal.RabNalId))
                                    sred = .ExecuteReader
                                End With
                                If sred.Read Then
                                    sred.Close()
                                    Msg.Por("nemozeizmartvorn")
                                    Return False
                                End If
                                sred.Close()
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' The only place where grid lines are written back to the object.
        MojRabNal.RabNStav = MatStavki
        PrikSumi()
        Return True
    End Function

    ''' <summary>
    ''' Returns False only when the article exists and has a non-empty Sifra_div. An empty code or
    ''' an article that is not found returns True.
    ''' </summary>
    Private Function ProveriDiv(ByVal ArtOd As String) As Boolean
        Dim PreBar As Boolean = True
        Dim ArtikliJazDB As BazaArtikl
        Dim oGr As Greski
        If ArtOd = "" Then
            Return PreBar
        End If
        ArtikliJazDB = New BazaArtikl
        If ArtikliJazDB.Podigni(ArtOd, PodigniOpcii.Postoecki, oGr) Then
            If ArtikliJazDB.Sifra_div <> "" Then
                PreBar = False
            End If
        End If
        Return PreBar
    End Function

    ''' <summary>
    ''' Preview navigation is refused while a grid editor has focus, so the navigation keys stay
    ''' with the grid.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Prints current non-zero stock for the cost OrgEd, ordered by code, without project.
    ''' </summary>
    Private Sub PrikZaliha(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim wSoProekt As DaNe

        wSoProekt = DaNe.Ne

        IzvMater.ZalihaTek("E", txtSifOETros.Text.Trim, "", "", "", "", "", "", Podreduvanje.PoSifra, KojaZaliha.NeNula, DaNe.Da, wSoProekt, "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, KojaCena.Osnovna, DaNe.Ne, DaNe.Da, DaNe.Ne, "6", DaNe.Da, "", "", "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, GrupirajPo.PoNisto, "", "", "", "", "", "", "", DaNe.Ne, "", "", "", "", "")

    End Sub
    ''' <summary>
    ''' Fills both scheme fields only while the numeric scheme is 0. The Validated handlers are
    ''' called directly so the object gets the defaults even though the fields never lost focus.
    ''' </summary>
    Private Sub StaviDefSema()

        If Konv.TxtVoInt(txtSemaFix.Text) = 0 Then
            txtSemaFix.Text = DefSemaFix.ToString
            txtSemaFix_Validated(Nothing, Nothing)
            txtSemaSurovGotov.Text = DefSemaSG
            txtSemaSurovGotov_Validated(Nothing, Nothing)
        End If
    End Sub


    ''' <summary>
    ''' Taking lines from an order is allowed only in a new document. A stored document is refused
    ''' once any grid row has an article, and an undefined document is refused outright. OrgEd, type
    ''' and number must all convert to positive numbers.
    ''' </summary>
    Private Sub cmdPrevzNar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrevzNar.Click

        If MojRabNal.SostObj = SostDataObj.DefiniranOdBaza Then
            Dim wGotovaRabota As Boolean = False
            For i As Integer = 1 To lstStavki.BrojNaRedici
                If lstStavki.Pole("sifart", i).Trim <> "" Then
                    wGotovaRabota = True
                    Exit For
                End If
            Next
            If wGotovaRabota Then
                MsgBox("Moze da se prevzema samo vo NOV dokument")
                Exit Sub
            End If
        ElseIf MojRabNal.SostObj = SostDataObj.Nedefiniran Then
            MsgBox("Prvo zapocni NOV dokument")
            Exit Sub
        End If

        Dim wSifOrgEd As String
        Dim wTipNaracka As String
        Dim wBrojNor As String
        Dim ZealfaNar As Boolean
        Dim DaSeGasnelokac As Boolean

        bSifOeNar = ""
        bSifNar = ""
        bBrNar = ""

        wSifOrgEd = TekParam.ZemiStr("prof_prevz_oe")
        wTipNaracka = TekParam.ZemiStr("prof_prevz_dok")
        ZealfaNar = False
        DaSeGasnelokac = False

        If Not Izbor.Opcii("prevz-dok", "OrgEd", wSifOrgEd, "OrgEd", 3, "tipdok", wTipNaracka, "TipNarac", 3, "prevz-dok-broj", wBrojNor, 8) Then
            MsgBox("Ne izbra nisto")
            Exit Sub
        End If

        If Konv.TxtVoInt(wBrojNor) <= 0 OrElse _
            Konv.TxtVoInt(wSifOrgEd) <= 0 OrElse Konv.TxtVoInt(wTipNaracka) <= 0 Then
            MsgBox("Neispraven broj na dokument")
            Exit Sub
        End If
        wSifOrgEd = wSifOrgEd.Trim
        wTipNaracka = wTipNaracka.Trim
        wBrojNor = wBrojNor.Trim

        CistoPrevzOdNar(wSifOrgEd, wTipNaracka, wBrojNor)

    End Sub

    ''' <summary>
    ''' Loads the order and refuses it if it does not exist, is not in status N (when StatDokFors is
    ''' D), or is already realized. It then copies the customer and the lines into the object and
    ''' rebuilds the grid from the object's new RabNStav. MatStavki is not updated here;
    ''' ProveriStavki rebuilds it from the grid on acceptance.
    ''' </summary>
    Private Sub CistoPrevzOdNar(ByVal OdOrgEd As String, ByVal OdTipNar As String, ByVal OdBrojDok As String)
        Dim i As Integer
        Dim oGr As Greski
        Dim zapaliFromRnaracka() As String

        Dim OldBazaNaracki As BazaNaracki
        OldBazaNaracki = New BazaNaracki

        Dim NacinZatv As String 'se pamti za da se prosledi vo KopirajOdDrugNar

        If Not OldBazaNaracki.Podigni(OdOrgEd, OdTipNar, OdBrojDok, PodigniOpcii.Postoecki, oGr) Then
            MsgBox("Prof-ra/Naracka " & UnvFormat.OeDokBroj(OdOrgEd, OdTipNar, OdBrojDok) & " ne postoi")
            Exit Sub
        End If
        If TekParam.StatDokFors = "D" Then
            If OldBazaNaracki.StatDokNar <> "N" Then
                MsgBox("Narackata ne e nalozena")
                Exit Sub
            End If
        End If
        NacinZatv = OldBazaNaracki.NacinZatv

        If UnvMater.NarCelaRealDali(OldBazaNaracki.Realiziran, NacinZatv) Then
            MsgBox("Prof-ra/Naracka " & UnvFormat.OeDokBroj(OdOrgEd, OdTipNar, OdBrojDok) & " e veke realizirana")
            Exit Sub
        End If

        ' The customer goes straight to both the control and the object, because no Validated
        ' event fires when the text is set in code.
        txtSifra_Kup.Text = OldBazaNaracki.Sifra_Kup
        MojRabNal.Sifra_Kup = OldBazaNaracki.Sifra_Kup


        Dim vlezeRed As Boolean
        Dim p As Boolean = False
        vlezeRed = True

        bSifOeNar = OdOrgEd
        bSifNar = OdTipNar
        bBrNar = OdBrojDok

        Dim SifOETek As String = ""
        If bPrevzRNNarLokac = "D" Then
            SifOETek = txtSifOEProiz.Text
        End If
        MojRabNal.KopirajOdDrugNar(OldBazaNaracki, True, NacinZatv, SifOETek)
        txtOpis.Text = MojRabNal.Opis
        txtZabel.Text = MojRabNal.Zabel

        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()

        ' Only article, name, unit, quantity, declaration mark and price are shown. Stock, current
        ' price and description stay empty until a row is revisited.
        For i = 0 To UBound(MojRabNal.RabNStav)
            zapaliFromRnaracka = {MojRabNal.RabNStav(i).StSifra_Art, MojRabNal.RabNStav(i).StImeArt, MojRabNal.RabNStav(i).StEdMera, _
                                  "", "", "", "", "", MojRabNal.RabNStav(i).StKolic.ToString, _
                                  "", MojRabNal.RabNStav(i).StOzn_Dekl, MojRabNal.RabNStav(i).StCena.ToString, _
                                  "", "", "", "", ""}
            lstStavki.DodajRedica(zapaliFromRnaracka)
        Next i

        lstStavki.DodajRedica()
        lstStavki.ZavrsiCrtanje()
        lstStavki.Pocni()
    End Sub

    ''' <summary>
    ''' Lists orders from the last 20 days up to today, filtered by the default OrgEd and order type
    ''' from the settings. A blank setting is sent as DBNull. Like cmdPrevzNar, it works only in a
    ''' new document.
    ''' </summary>
    Private Sub cmdPrikNar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrikNar.Click
        If MojRabNal.SostObj = SostDataObj.DefiniranOdBaza Then
            Msg.Por("prevznovdok")
            Exit Sub
        End If


        If MojRabNal.SostObj = SostDataObj.Nedefiniran Then
            Msg.Por("prvozapnovdok")
            Exit Sub
        End If
        Dim koi_tipnar, koj_oe As String
        koi_tipnar = TekParam.ZemiStr("DefNarZaRabNal")
        koj_oe = TekParam.ZemiStr("DefOeGotProiz")


        Dim SqlCRed As New SqlClient.SqlCommand
        With SqlCRed
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PreglNarKratok"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(koj_oe.Trim = "", DBNull.Value, koj_oe)))
            .Parameters.Add(New SqlClient.SqlParameter("@Koi_TipNar", IIf(koi_tipnar.Trim = "", DBNull.Value, koi_tipnar)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DateTime.Today.AddDays(-20)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DateTime.Today))
        End With

        Dim frmMat As frmMatic
        Dim wSif As String
        frmMat = New frmMatic("NARACKI", SqlCRed)
        frmMat.ShowDialog()
        If frmMat.NarednaForma IsNot Nothing Then
            oForm.ActiveControl = frmMat.NarednaForma
        End If
        wSif = frmMat.Sifra
        frmMat.Close()

        ' The picker returns the order ID, and the stored procedure turns it into OrgEd, type and
        ' number for CistoPrevzOdNar. On an error the reader is closed if possible, the message is
        ' shown and nothing is imported.
        If wSif <> "" Then
            Dim NarID As Integer
            NarID = Konv.TxtVoInt(wSif)
            Dim sred As SqlClient.SqlDataReader
            Dim SqlC As New SqlClient.SqlCommand
            Dim SifOE_Nar, Sif_Nar, Broj_Nar As String
            Try
                With SqlC
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_PodigniNarackiSkrSoID"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@NarID", NarID))
                    sred = .ExecuteReader
                End With
                If sred.Read Then
                    SifOE_Nar = Konv.ObjVoStr(sred.Item("Sifra_OE"))
                    Sif_Nar = Konv.ObjVoStr(sred.Item("Sifra_Nar"))
                    Broj_Nar = Konv.ObjVoStr(sred.Item("Broj_Nar"))
                End If
                sred.Close()
            Catch ex As Exception

                Try
                    sred.Close()
                Catch exi As Exception
                End Try


                MessageBox.Show(ex.Message)
                Exit Sub
            End Try
            CistoPrevzOdNar(SifOE_Nar, Sif_Nar, Broj_Nar)
        End If

    End Sub

    ''' <summary>
    ''' Changing the raw article clears the lot. txtLot_Validated is called directly so the cleared
    ''' lot goes through the same checks and reaches the object. With WHMNov10 on and an article
    ''' set, the lot picker opens next.
    ''' </summary>
    Private Sub txtSifArtSur_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifArtSur.Validated
        MojRabNal.Sifra_Art_Sur = txtSifArtSur.Text
        If bBeseSifArtSur <> txtSifArtSur.Text Then
            txtLot.Text = ""
            txtLot_Validated(Nothing, Nothing)
        End If

        If TekParam.WHMNov10 = True AndAlso txtSifArtSur.Text <> "" Then
            PrikWHMSostojbiPoLotovi()
        End If

    End Sub

    ''' <summary>
    ''' A lot that differs from the object's lot is kept only if ProvPromLot allows it. Otherwise
    ''' the text reverts to the object's lot.
    ''' </summary>
    Private Sub txtLot_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLot.Validated
        If txtLot.Text.Trim <> MojRabNal.Lot.Trim Then
            If Not ProvPromLot() Then
                txtLot.Text = MojRabNal.Lot
                Exit Sub
            End If
        End If
        MojRabNal.Lot = txtLot.Text
    End Sub

    ''' <summary>
    ''' Applies only to documents loaded from the database whose lot differs from the value captured
    ''' at load. VidiProknDok may return a message describing related documents, and a non-empty
    ''' message blocks the change. New documents always pass.
    ''' </summary>
    Private Function ProvPromLot() As Boolean
        Dim wPoraka As String
        If MojRabNal.SostObj = SostDataObj.DefiniranOdBaza Then
            If bBeseLot <> MojRabNal.Lot Then
                If BazaRabN.VidiProknDok(MojRabNal.RabNalId, wPoraka, "D") Then
                    If wPoraka <> "" Then
                        Msg.Por("NeMozeIzmLotRN", wPoraka)
                        Return False
                    End If
                End If

            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Chooses the OrgEd for the lot query. The document's cost OrgEd is used when WHM_Def_Org is S
    ''' or blank, otherwise WHM_Def_Org, and a positive Sifra_Oe_Whm_Tros on the object overrides
    ''' both. For example, WHM_Def_Org 5 gives 5, but Sifra_Oe_Whm_Tros 7 gives 7.
    ''' </summary>
    Private Sub PrikWHMSostojbiPoLotovi()
        Dim SqlC As New SqlClient.SqlCommand
        Dim OciglenoPromenataSifra As Boolean = False
        Dim DST_Lot As Decimal = 0.01D
        Dim fSelekcijaZaPrenosNaLotKolic As frmSelektWHMLot
        Dim Izbr As String
        Dim TekSifOrg As Integer

        Try

            With SqlC
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_zal_art_od_WhmSost"
                .Parameters.Clear()
                TekSifOrg = 0
                If TekParam.WHM_Def_Org.Trim = "S" Or TekParam.WHM_Def_Org.Trim = "" Then
                    TekSifOrg = Konv.ObjVoInt(MojRabNal.Sifra_OeTros)
                Else
                    TekSifOrg = Konv.ObjVoInt(TekParam.WHM_Def_Org)
                End If
                If MojRabNal.Sifra_Oe_Whm_Tros > 0 Then
                    TekSifOrg = MojRabNal.Sifra_Oe_Whm_Tros
                End If

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", TekSifOrg))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", txtSifArtSur.Text))
                .Parameters.Add(New SqlClient.SqlParameter("@SamoDozvIsporaka", "D"))
            End With
            fSelekcijaZaPrenosNaLotKolic = New frmSelektWHMLot(SqlC, txtLot.Text, "1", "", SostDataObj.DefiniranNov, DST_Lot, "D", "I", 1)
            fSelekcijaZaPrenosNaLotKolic.ShowDialog()
            Izbr = fSelekcijaZaPrenosNaLotKolic.OdbranLotBr
            ' A chosen lot goes straight to the object without the txtLot_Validated check. On
            ' acceptance, DrugoProveriAkc runs ProvPromLot when DefinLotVoRabN is D. An empty
            ' choice keeps the current lot.
            If Izbr <> "" Then
                txtLot.Text = Izbr
                MojRabNal.Lot = txtLot.Text
            End If
            fSelekcijaZaPrenosNaLotKolic.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Records the raw-article code on entry, so txtSifArtSur_Validated clears the lot only when
    ''' the code actually changed.
    ''' </summary>
    Private Sub txtSifArtSur_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifArtSur.Enter
        bBeseSifArtSur = txtSifArtSur.Text.Trim
    End Sub

End Class
