' Builds the entry screen of MaskDGen: a header group, two free-text boxes, an item grid and a
' button. The constructor reads settings from TekParam and creates every control. It then calls
' DefMasgDGen to fill DGen for AktMoznost, and hands DGen to LokObj. NacrtajEkran reads DGen's
' flags to decide which header fields to add, then calls OtvoriLista to build the grid inside
' pnlStavki and PostaviNumParam to set number formats. Because the controls exist only after the
' constructor has run, NacrtajEkran and OtvoriLista must run after it.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Printing
Imports ADODB
Partial Public Class MaskDGen
	Inherits MaskOpst

    ''' <summary>
    ''' These editors are declared WithEvents so their events can be bound with Handles clauses; all
    ''' of them are created in the constructor and placed in the grid by OtvoriLista.
    ''' </summary>
    Private WithEvents txtPloviTekSost As OpstTextBox
    Private WithEvents txtSifArt As TugaSifra
    Private WithEvents txtSifTar As OpstTextBox
    Private WithEvents txtCena As NumTextBox
    Private WithEvents txtPCena As NumTextBox
    Private WithEvents txtPakuv As NumTextBox
    Private WithEvents txtIspratnica As OpstTextBox
    Private WithEvents txtUces As NumTextBox

    Dim txtPakuvSifra As NumTextBox

    ''' <summary>
    ''' Releases the designer components container only when disposing is True, then always calls
    ''' the base Dispose so the base class can release its own resources.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskDGen"

    End Sub

    ''' <summary>
    ''' The steps run in order: read settings, create every control, let DefMasgDGen fill DGen, pass
    ''' DGen to LokObj, then run InitializeComponent. NacrtajEkran later uses both the controls and
    ''' DGen, so neither may be moved after it.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaDGen, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)
        bZalZbirenMag = TekParam.ZemiStr("dgen_zal_zbirenmag")
        bLadnoShift = TekParam.ZemiInt("ladno_shift")
        PakuvMaska = TekParam.ZemiStr("pakuv_maska")
        LikvidMag = TekParam.ZemiStr("likvid_mag")
        DepozAmbDali = TekParam.ZemiStr("DepozAmb_Dali")
        NeProvDozvOrgTipSkrDok = TekParam.ZemiStr("NeProvDozvOrgTipSkrDok")
        ' These three settings are trimmed so that trailing spaces do not defeat later exact
        ' comparisons, such as bMozePrenKomDGen = "D" in NacrtajEkran.
        bMozePrenKomDGen = TekParam.ZemiStr("moze_pren_kom_dgen").Trim
        bOstaviDuplArt = TekParam.ZemiStr("dgen_ostavi_dupl_art").Trim
        bPodigniDGenSite = TekParam.ZemiStr("podigni_dgen_site").Trim
        ' The rounding and factor values are fixed here rather than read from TekParam.
        bZaokrSumaDok = 2
        bZaokrSumaDokDen = 0
        bZaokrStavkaDok = 2
        ' KonfSirPakuv becomes the width of the pakuv grid column, but only when PakuvMaska is
        ' "D".
        KonfSirPakuv = 50
        bTekFaktor = 0.00#
        bTekSmatUsl = "M"
        resMat = ResNasi.ResMatDaj
        SlobTekst = New OpstTextMultBox("D")
        SlobTekstG = New OpstTextMultBox("G")
        bGridAktiven = False
        ' This one ErrorProvider is shared by most TugaSifra fields and txtIdentif_Br;
        ' NacrtajEkran binds it to the form before any field is laid out.
        GreskaProv = New System.Windows.Forms.ErrorProvider

        lblSifOETros = New System.Windows.Forms.Label
        lblImeOrgTros = New System.Windows.Forms.Label
        ' Each TugaSifra is built with the label that DodPoleOpis later pairs with it, so a new
        ' code field needs matching label and constructor arguments.
        txtSifOETros = New TugaSifra("OrgEd", 3, lblImeOrgTros, GreskaProv)

        lblSifOEProiz = New System.Windows.Forms.Label
        lblImeOrgProiz = New System.Windows.Forms.Label
        txtSifOEProiz = New TugaSifra("OrgEd", 3, lblImeOrgProiz, GreskaProv)

        lblSifDokTros = New System.Windows.Forms.Label
        lblImeDokTros = New System.Windows.Forms.Label
        txtSifDokTros = New TugaSifra("TipDok", 3, lblImeDokTros, GreskaProv)

        lblSifDokProiz = New System.Windows.Forms.Label
        lblImeDokProiz = New System.Windows.Forms.Label
        txtSifDokProiz = New TugaSifra("TipDok", 3, lblImeDokProiz, GreskaProv)

        lblBrDokDokr = New System.Windows.Forms.Label
        txtBrDokDokr = New NumTextBox(True)

        lblSifPrimTros = New System.Windows.Forms.Label
        lblImePrimTros = New System.Windows.Forms.Label
        txtSifPrimTros = New TugaSifra("OrgEd", 3, lblImePrimTros, GreskaProv)

        lblSifPrimProiz = New System.Windows.Forms.Label
        lblImePrimProiz = New System.Windows.Forms.Label
        txtSifPrimProiz = New TugaSifra("OrgEd", 3, lblImePrimProiz, GreskaProv)

        lblImeKup = New System.Windows.Forms.Label
        lblSifra_kup = New System.Windows.Forms.Label
        lblSifra_Obj = New System.Windows.Forms.Label
        txtSifra_kup = New TugaSifra("Komint", 6, lblImeKup, GreskaProv)
        lstObj = New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)

        lblIdentif_Br = New System.Windows.Forms.Label
        txtIdentif_Br = New StrTextBox(40, "", True, GreskaProv)

        lblIspratnica = New System.Windows.Forms.Label
        txtIspratnica = New OpstTextBox

        lblOpis = New System.Windows.Forms.Label
        txtOpis = New OpstTextBox

        lblDatDok = New System.Windows.Forms.Label
        txtDatDok = New DatumTextBox

        lblRok = New System.Windows.Forms.Label
        txtRok = New NumTextBox

        lblDatum_dosp = New System.Windows.Forms.Label
        txtDatum_dosp = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

        lblSifPrev = New System.Windows.Forms.Label
        lblImePrev = New System.Windows.Forms.Label
        ' Unlike the fields above, txtSifPrev and txtSifra_Kor get Nothing in place of the shared
        ' GreskaProv.
        txtSifPrev = New TugaSifra("Prevoznik", 6, lblImePrev, Nothing, True)

        lblSifra_kor = New System.Windows.Forms.Label
        lblImeKor = New System.Windows.Forms.Label
        txtSifra_Kor = New TugaSifra("KartKor", 8, lblImeKor, Nothing)

        grboxOsn = New System.Windows.Forms.GroupBox
        cmdPoSostav = New System.Windows.Forms.Button
        txtImeArt = New OpstTextBox
        ' txtSifArt is given txtImeArt, the grid's imeart editor, in place of a label.
        txtSifArt = New TugaSifra("KatArt", 6, txtImeArt, Nothing)
        txtKatBr = New OpstTextBox
        txtAltKolic = New NumTextBox
        txtPakuv = New NumTextBox("+0")
        txtKolic = New NumTextBox
        txtDrgKolic = New NumTextBox
        txtEdM = New OpstTextBox
        txtCena = New NumTextBox
        txtPCena = New NumTextBox
        txtPloviKontrSer = New OpstTextBox
        txtPloviKontrSer1 = New OpstTextBox
        txtUces = New NumTextBox
        txtSifTar = New OpstTextBox
        txtPOsn = New NumTextBox
        txtPloviTekSost = New OpstTextBox
        txtPloviTekCena = New OpstTextBox
        txtPloviTros = New OpstTextBox
        txtPloviOpisEdmera = New OpstTextBox

        grboxDodStavki = New System.Windows.Forms.GroupBox
        lblSifTar = New System.Windows.Forms.Label
        lblImeTar = New System.Windows.Forms.Label
        txtDSifTar = New TugaSifra("Tarifi", 3, lblImeTar, Nothing)
        lblDDvProc = New System.Windows.Forms.Label
        lblDPOsn = New System.Windows.Forms.Label
        lblpDokVr = New System.Windows.Forms.Label
        lblDokVr = New System.Windows.Forms.Label
        lblpMagVr = New System.Windows.Forms.Label
        lblMagVr = New System.Windows.Forms.Label
        lblpRazlVr = New System.Windows.Forms.Label
        lblRazlVr = New System.Windows.Forms.Label
        lblpTekSost = New System.Windows.Forms.Label
        lblTekSost = New System.Windows.Forms.Label
        lblpTekCena = New System.Windows.Forms.Label
        lblTekCena = New System.Windows.Forms.Label
        pnlStavki = New System.Windows.Forms.Panel

        ' This False is overwritten by the result of DefMasgDGen below; that value decides whether
        ' NacrtajEkran adds the brdok field.
        bBeseKolic = 0.0#
        bBeseAltKolic = 0.0#
        bMozeDaSeRaboti = False

        cmdOdProfra = New Button

        bTekRokKontrDali = ""
        ZemiSamoPrvKontr = TekParam.ZemiStr("ZemiSamoPrvKontr")

        bFixOe = ""
        ' DefMasgDGen must run before PostaviTip and before NacrtajEkran, both of which depend on
        ' the DGen it fills.
        bMozeDaSeRaboti = DefMasgDGen(DGen, AktMoznost)
        LokObj.PostaviTip(DGen)
        ' bFixOe stays empty unless OgraniciSamoNaOrgedVns is non-blank after trimming; the
        ' trimmed value is stored.
        If Zemi.OgraniciSamoNaOrgedVns.Trim <> "" Then bFixOe = Zemi.OgraniciSamoNaOrgedVns.Trim
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        MojIspr = LokObj
    End Sub

    ''' <summary>
    ''' Header fields are added in order between NovGroup and ZavrsiGroup, so they all go into
    ''' grboxOsn. Each is added only when its DGen flag allows it. After the group come the two
    ''' free-text boxes, the item panel and the button.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim TT As New ToolTip

        Dim NslPrimkod, NslOrgEdkod As String

        ' GreskaProv is bound to the form before any field that reports through it is added.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-ispr-vnes", VisinaForma, TekProm.fontTekNum, 9, SirinaForma)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)

        ' The trosok org field is skipped only when DaliOrgEd1 is TocnoEden. Its caption key is
        ' DGen.NslOrgedKod, or "m-SifOE" when that is empty.
        If DGen.DaliOrgEd1 <> MaskDGen.DGenOgranic.TocnoEden Then
            If DGen.NslOrgedKod <> "" Then
                NslOrgEdkod = DGen.NslOrgedKod
            Else
                NslOrgEdkod = "m-SifOE"
            End If
            DodPoleOpis(NslOrgEdkod, 3, lblSifOETros, txtSifOETros, lblImeOrgTros, 30)
            txtSifOETros.DelOdKluc = True
            SetDefControl(txtSifOETros, True)
        End If

        If DGen.DaliTipDok1 <> MaskDGen.DGenOgranic.TocnoEden Then
            DodPoleOpis("m-SifDok", 3, lblSifDokTros, txtSifDokTros, lblImeDokTros, 30)
            txtSifDokTros.DelOdKluc = True
            SetDefControl(txtSifDokTros, True)
        End If

        ' The document number field appears only when DefMasgDGen returned True in the
        ' constructor.
        If bMozeDaSeRaboti = True Then
            DodPole("m-brdok", 6, lblBrDokDokr, txtBrDokDokr)
            txtBrDokDokr.DelOdKluc = True
            SetDefControl(txtBrDokDokr, True)
        End If

        ' For a prenosnica, the customer fields need both bMozePrenKomDGen = "D" and DaliKom "D"
        ' or "F", and txtSifra_kup is not given SetDefControl. Otherwise DaliKom alone decides,
        ' and SetDefControl is applied. For example, DaliPrenosnica False with DaliKom "F" adds
        ' both customer fields.
        If DGen.DaliPrenosnica = True Then
            If DGen.DaliPrima1 <> MaskDGen.DGenOgranic.TocnoEden Then
                If DGen.NslPrimaKod <> "" Then
                    NslPrimkod = DGen.NslPrimaKod
                Else
                    NslPrimkod = "p-prima"
                End If
                DodPoleOpis(NslPrimkod, 3, lblSifPrimTros, txtSifPrimTros, lblImePrimTros, 30)
            End If

            If bMozePrenKomDGen = "D" Then
                If DGen.DaliKom = "D" Or DGen.DaliKom = "F" Then
                    DodPoleOpis("mp-Sifra_kup", 6, lblSifra_kup, txtSifra_kup, lblImeKup, 30)
                    DodPole("m-obj", 30, lblSifra_Obj, lstObj)
                End If
            End If

        ElseIf DGen.DaliKom = "D" Or DGen.DaliKom = "F" Then
            DodPoleOpis("mp-Sifra_kup", 6, lblSifra_kup, txtSifra_kup, lblImeKup, 30)
            DodPole("m-obj", 30, lblSifra_Obj, lstObj)
            SetDefControl(txtSifra_kup, False)
        End If

        If DGen.DaliKor = "D" Then
            DodPoleOpis("m-sifkor", 8, lblSifra_kor, txtSifra_Kor, lblImeKor, 20)
        End If
        ' txtIdentif_Br is always added; only its caption key changes with PoFaktura.
        If DGen.PoFaktura = "D" Then
            DodPole("mp-Identif_br", 13, lblIdentif_Br, txtIdentif_Br)
        Else
            DodPole("m-opis", 13, lblIdentif_Br, txtIdentif_Br)
        End If
        SetDefControl(txtIdentif_Br, False)

        If DGen.DaliIspr = "D" Then
            DodPoleDesno("mp-Ispratnica", 13, lblIspratnica, txtIspratnica)
        End If

        If DGen.DaliOpis = "D" Then
            DodPole("mp-vozilo", 40, lblOpis, txtOpis)
        End If

        NadoluTekMe(0.1F)

        If DGen.DaliDat = "D" Then
            DodPole("m-datdok", 8, lblDatDok, txtDatDok)
        End If
        If DGen.Dali_Prev = "D" Then
            DodPoleDesnoOpis("prevoznik", 5, lblSifPrev, txtSifPrev, lblImePrev, 15)
        End If
        ' The due-term and due-date fields need both a non-prenosnica document and DaliRok "D".
        If DGen.DaliPrenosnica = False Then
            If DGen.DaliRok = "D" Then
                DodPole("mp-Rok", 4, lblRok, txtRok)
                DodPoleDesno("mp-Datum_dosp", 8, lblDatum_dosp, txtDatum_dosp)
                NadoluTekMe(0.1F)
            End If
        End If

        ZavrsiGroup(624)

        ' Each free-text box is placed by its Lok routine before it is added to the form's
        ' Controls.
        SlobTekstLok(False)
        Me.Controls.Add(SlobTekst)

        SlobTekstLokG(False)
        Me.Controls.Add(SlobTekstG)

        ' OtvoriLista fills and sizes pnlStavki before the panel is added to the form.
        Call OtvoriLista(pnlStavki)
        Me.Controls.Add(pnlStavki)

        ' The button has a fixed position, and with TabStop False, keyboard tabbing never reaches
        ' it.
        cmdOdProfra.Location = New System.Drawing.Point(650, 120)
        cmdOdProfra.Size = New System.Drawing.Size(120, 35)
        cmdOdProfra.Text = resTek.GetStrRob("cmd-od-profra")
        cmdOdProfra.TabStop = False
        cmdOdProfra.BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
        cmdOdProfra.FlatStyle = Windows.Forms.FlatStyle.Popup
        cmdOdProfra.TextAlign = ContentAlignment.MiddleCenter
        Me.Controls.Add(cmdOdProfra)

        ' Number formats are applied last, after OtvoriLista has created the grid editors they
        ' target.
        PostaviNumParam()
    End Sub
    ''' <summary>
    ''' Builds the item grid lstStavki, one DodajKolona call per column. Column widths and the
    ''' static flag come from DGen and TekParam. The grid and every column editor then go into
    ''' VoPanel, followed by the extra item area from NacrtajDodStavki.
    ''' </summary>
    Private Sub OtvoriLista(ByVal VoPanel As Panel)
        Const KurTekVel As Integer = 12
        Dim fontTElem As New System.Drawing.Font(TekProm.fontTek, KurTekVel)
        Dim fontEElem As New System.Drawing.Font(TekProm.fontTek, KurTekVel)
        Dim fontENum As New System.Drawing.Font(TekProm.fontTekNum, KurTekVel)
        Dim fontENumVelStatus As New System.Drawing.Font(TekProm.fontTekNum, 9)
        Dim BrK As integer
        Dim KurTekVelKol as integer
        Dim NovStvariIme As String
        Dim KolSirOpis As integer
        Dim bStaticni As Boolean
        Dim kontrseries() as Control

        With VoPanel
            .Location = New System.Drawing.Point(0, 225)
            .Size = New System.Drawing.Size(890, 317)
        End With

        txtSifArt.Font = fontENum
        txtImeArt.Font = fontEElem
        txtEdM.Font = fontEElem

        txtKatBr.Font = fontENum
        txtAltKolic.Font = fontENum
        txtKolic.Font = fontENum
        txtDrgKolic.Font = fontENum
        txtCena.Font = fontENum
        txtPCena.Font = fontENum
        txtPakuv.Font = fontENum
        txtPloviKontrSer.Font = fontENum
        txtPloviTros.Font = fontENum
        txtPloviOpisEdmera.Font = fontEElem
        ' When P_KirLatImeArt is "L", the name editor switches to the numeric font family but
        ' keeps its size of 12.
        If TekParam.P_KirLatImeArt = "L" Then
            txtImeArt.Font = New System.Drawing.Font(TekProm.fontTekNum, txtImeArt.Font.Size)
        End If

        lstStavki = New NasLstEd(resTek.GetStrRob("meni-art"), 2, 35, 735, 230, Nothing, True, fontTElem, fontEElem)
        lstStavki.MozeBrisenjeRed = True

        With lstStavki
            .PocniCrtanje()
            .SpecFontKoloni = True

            ' The first matching test sets the article code column width. With ArtSir 12 it is
            ' 120. With ArtSir 5 and AlfaKatNad8 "D" it is 105. With ArtSir 5, AlfaKatNad8 not "D"
            ' and AlfaKatartPoc "68" it is 90.
            If TekParam.ArtSir > 14 Then
                KurTekVelKol = 150
            ElseIf TekParam.ArtSir > 10 Then
                KurTekVelKol = 120
            ElseIf TekParam.AlfaKatNad8 = "D" Then
                KurTekVelKol = 105
            ElseIf TekParam.ArtSir > 7 OrElse TekParam.AlfaKatartPoc = "68" Then
                KurTekVelKol = 90
            ElseIf TekParam.ArtSir > 6 Then
                KurTekVelKol = 80
            Else
                KurTekVelKol = 70
            End If

            .DodajKolona("sifra_art", resMat.GetStrRob("mt-sifra_art"), txtSifArt, KurTekVelKol, False, AddressOf txtSifArt_Izlez)
            BrK = 0
            bStaticni = True
            ' The kontrser column has width 0 unless RokKontrSer is "E", when it gets 120; in both
            ' cases it is static.
            If DGen.RokKontrSer = "E" Then
                BrK = 120
                bStaticni = True
            End If
            .DodajKolona("kontrser", resMat.GetStrRob("mt-recept"), txtPloviKontrSer, BrK, bStaticni, Nothing)
            .DodajKolona("imeart", resMat.GetStrRob("mt-imeart"), txtImeArt, 340, True, Nothing)

            ' The katbr column always exists; its width is 120 only when KatalBrSys is "D", and 0
            ' otherwise.
            If TekParam.KatalBrSys = "D" Then
                .DodajKolona("katbr", "Kat.br", txtKatBr, 120, True, Nothing)
            Else
                .DodajKolona("katbr", resTek.GetStrRob("katbr"), txtKatBr, 0, True, Nothing)
            End If

            .DodajKolona("edm", resMat.GetStrRob("mt-edmera"), txtEdM, 52, True, Nothing)

            BrK = 0
            bStaticni = True
            ' BrK and bStaticni are reset before each optional column, so a value from an earlier
            ' column cannot carry over.
            If DGen.ZemiAltKolic = "D" Then
                BrK = 90
                bStaticni = False
            End If
            .DodajKolona("altkolic", resMat.GetStrRob("mt-broevi"), txtAltKolic, BrK, bStaticni, AddressOf txtAltKolic_Izlez, AddressOf txtAltKolic_Vlez)

            If PakuvMaska = "D" Then
                KolSirOpis = KonfSirPakuv
                bStaticni = False
            Else
                KolSirOpis = 0
                bStaticni = True
            End If
            .DodajKolona("pakuv", resMat.GetStrRob("mt-pakuv"), txtPakuv, KolSirOpis, bStaticni, Nothing)

            ' A caption from DGen overrides the resource caption when it is non-empty; the same
            ' rule applies to the drgkolic caption below.
            If DGen.NslKolic1Tocen <> "" Then
                NovStvariIme = DGen.NslKolic1Tocen
            Else
                NovStvariIme = resMat.GetStrRob("mt-kolic")
            End If
            .DodajKolona("kolic", NovStvariIme, txtKolic, 85, False, AddressOf txtKolic_Izlez, AddressOf txtKolic_Vlez)
            ' drgkolic gets width 85 and becomes editable only when DaliDvaDok is True.
            If DGen.DaliDvaDok Then
                KolSirOpis = 85
                bStaticni = False
            Else
                KolSirOpis = 0
                bStaticni = True
            End If
            If DGen.NslKolic2Tocen <> "" Then
                NovStvariIme = DGen.NslKolic2Tocen
            Else
                NovStvariIme = resMat.GetStrRob("mt-vrat")
            End If
            .DodajKolona("drgkolic", NovStvariIme, txtDrgKolic, KolSirOpis, bStaticni, AddressOf txtKolic2_Izlez)
            ' "D" gives an editable price column of width 85, and "P" a static one of the same
            ' width. Any other value gives width 0.
            If DGen.DaliDokCena = "D" Then
                KolSirOpis = 85
                bStaticni = False
            ElseIf DGen.DaliDokCena = "P" Then
                KolSirOpis = 85
                bStaticni = True
            Else
                KolSirOpis = 0
                bStaticni = True
            End If
            .DodajKolona("cena", resMat.GetStrRob("mt-cena"), txtCena, KolSirOpis, bStaticni, AddressOf txtCena_Izlez)

            If DGen.DaliMagCena = "D" Then
                KolSirOpis = 85
                bStaticni = False
            ElseIf DGen.DaliMagCena = "P" Then
                KolSirOpis = 85
                bStaticni = True
            Else
                KolSirOpis = 0
                bStaticni = True
            End If
            .DodajKolona("pcena", resMat.GetStrRob("mt-pcena"), txtPCena, KolSirOpis, bStaticni, Nothing)
            ' These four columns have empty captions and width 0, but their editors still get grid
            ' column names.
            .DodajKolona("ptar", "", txtSifTar, 0, True, Nothing)
            .DodajKolona("posn", "", txtPOsn, 0, True, Nothing)
            .DodajKolona("zaliha", "", txtPloviTekSost, 0, True, Nothing)
            .DodajKolona("tekcena", "", txtPloviTekCena, 0, True, Nothing)
            If DGen.ZemiFaktKolic = "D" Then
                KolSirOpis = 120
                bStaticni = False
            Else
                KolSirOpis = 0
                bStaticni = True
            End If
            .DodajKolona("tros", resMat.GetStrRob("mt-nafakt"), txtPloviTros, KolSirOpis, bStaticni, Nothing)
            If DGen.ZemiOpisEdMera = "D" Then
                KolSirOpis = 100
                bStaticni = False
            Else
                KolSirOpis = 0
                bStaticni = True
            End If
            .DodajKolona("opisedm", resMat.GetStrRob("mt-opis-edmera"), txtPloviOpisEdmera, KolSirOpis, bStaticni, Nothing)
            ' The rabat column gets width 60 for "D" or "K", yet it is static either way.
            If DGen.DaliRabat = "D" OrElse DGen.DaliRabat = "K" Then
                KolSirOpis = 60
            Else
                KolSirOpis = 0
            End If
            .DodajKolona("uces", resMat.GetStrRob("mt-rabat"), txtUces, KolSirOpis, True, Nothing)

            .DodajKolona("kontrser1", "", txtPloviKontrSer1, 0, True, Nothing)

            ' The calls after the last column go in this order: add the row, end drawing, set the
            ' row callback, attach handlers, then start.
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleriGlavni()
            .Pocni()
        End With

        ' ReDim 19 gives 20 slots, one for the grid and one per column editor. A new column editor
        ' must also get a slot here, or it is never added to the panel.
        ReDim kontrseries(19)
        kontrseries(0) = lstStavki
        kontrseries(1) = txtSifArt
        kontrseries(2) = txtPloviKontrSer
        kontrseries(3) = txtImeArt
        kontrseries(4) = txtKatBr
        kontrseries(5) = txtEdM
        kontrseries(6) = txtAltKolic
        kontrseries(7) = txtPakuv
        kontrseries(8) = txtKolic
        kontrseries(9) = txtDrgKolic
        kontrseries(10) = txtCena
        kontrseries(11) = txtPCena
        kontrseries(12) = txtSifTar
        kontrseries(13) = txtPOsn
        kontrseries(14) = txtPloviTros
        kontrseries(15) = txtPloviOpisEdmera
        kontrseries(16) = txtUces
        kontrseries(17) = txtPloviKontrSer1
        kontrseries(18) = txtPloviTekSost
        kontrseries(19) = txtPloviTekCena
        ' The grid and all column editors become children of VoPanel in one call, in the order of
        ' the array.
        VoPanel.Controls.AddRange(kontrseries)

        ' NacrtajDodStavki is called last, after the grid and its editors are already in VoPanel.
        NacrtajDodStavki(VoPanel)
    End Sub
    ''' <summary>
    ''' Sets the display format of the quantity and pakuv editors and the shared format values. It
    ''' needs the editors created in the constructor.
    ''' </summary>
    Private Sub PostaviNumParam()
        ' NTB is a local NumTextBox that is never added to any control collection; only its
        ' PostaviFormat call with bPCenaFormat is used.
        Dim NTB As New NumTextBox

        NTB.PostaviFormat(2, 5, 100000, bPCenaFormat)
        txtPakuv.PostaviFormat(0, 1, 9999999, bPakuvFormat)
        txtKolic.PostaviFormat(0, 3, 9999999, bKolicFormat)
        txtDrgKolic.PostaviFormat(0, 3, 9999999, Nothing)
        txtAltKolic.PostaviFormat(0, 3, 9999999, Nothing)
        ' bSumaFormat comes from NumTextBox.NajdiFormat(2, 2) rather than from an editor.
        bSumaFormat = NumTextBox.NajdiFormat(2, 2)
        bGranDanok = 12

    End Sub
End Class
