' Windows Forms screen that edits one document held in MojDokr: a header (org unit, document type,
' number, partner, object, date, discount), a grid of article lines, and per-line net, tax-rate
' and gross amounts. NacrtajEkran builds the controls, DrugoLoad sets the defaults, and
' MojDokr_DodeliOdObj copies the document into the controls. The Validated and CheckedChanged
' handlers write values back into MojDokr and rerun the line calculation. CistoPresmParamRed is
' the one formula that the current-row, single-row and whole-grid recalculations all use, and
' PrikSumi totals the gross column. Lines can also be pulled from another document (PrevzOdDok) or
' from a stored-procedure article list (ZemiListaArtikliZaPrikaz); both rewrite
' MojDokr.StavkiOdobr and then call MojDokr_DodeliOdObj to refill the grid. DrugoProveriAkc runs
' before saving and packs the grid back into the document.
Partial Public Class MaskDokrOdobr
    Inherits MaskOpst

    ''' <summary>
    ''' Fixed pixel width of the form, passed to OpstiPodatociForma together with VisinaForma.
    ''' </summary>
    Const SirinaForma As Integer = 1110
    Const VisinaForma As Integer = 630

    ''' <summary>
    ''' Read once when the form is created; "D" makes DrugoProveriAkc require every grid article to
    ''' belong to one division.
    ''' </summary>
    Dim DaliDivizii As String = TekParam.ZemiStr("dalidivizii").Trim
    ''' <summary>
    ''' "D" shows the chPredlProdC check box and starts it checked, which lets SpecDodPolinja
    ''' suggest a price via OdrSmestiCena when a new article is entered.
    ''' </summary>
    Dim OdobrDefProdC As String = TekParam.ZemiStr("odobrdefprodc").Trim
    Dim bZaokrSumaDok As Integer = 2
    Dim bSumaFormat As String
    Dim bKolicFormat As String
    Dim bPakuvFormat As String
    Dim KonfSirPakuv As Integer = 50
    Dim bTekFaktor As Decimal = 0
    Dim resMat As ResN = ResNasi.ResMatDaj
    ''' <summary>
    ''' Tracks whether the free-text box is in its enlarged position; Alt+T reads it to decide
    ''' between collapsing and opening the box.
    ''' </summary>
    Public SlobTekstRasiren As Boolean
    Public TekstPredRasiren As Boolean
    ''' <summary>
    ''' True while focus is in a grid editor (set by Pole_Enter2) and False in a header field
    ''' (Pole_Enter); it gates F4/F7, MozePreviewNavig and the F6 toggle.
    ''' </summary>
    Dim bGridAktiven As Boolean
    Dim GreskaProv As New ErrorProvider

    'KOPCINJA
    Private lblSifOe As New Label
    Private lblImeOe As New Label
    Private lblSifDok As New Label
    Private lblImeDok As New Label

    Private lblRabat As New Label
    Private lblSum As New Label
    Private lblImeSum As New Label
    Private lblOpis As New Label

    Private lblImeArtOd As New Label
    Private lblImeArtDo As New Label
    Private lblArtOd As New Label
    Private lblArtDo As New Label
    Private lblBrDok As New Label
    ''' <summary>
    ''' Assigned in the constructor; being WithEvents, that assignment also connects
    ''' MojDokr_DodeliOdObj to the object's DodeliOdObj event.
    ''' </summary>
    Public WithEvents MojDokr As BazaDokrOdobr

    ''' <summary>
    ''' Code lookup boxes: the number is the field length, and the label passed in is the one that
    ''' receives the looked-up name.
    ''' </summary>
    Private WithEvents txtSifOe As New TugaSifra("OrgEd", 3, lblImeOe, GreskaProv)
    Private WithEvents txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
    Private WithEvents txtBrDok As New NumTextBox(True)
    Private WithEvents txtProcentRabat As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula, "+")
    Private WithEvents txtOpis As New OpstTextBox

    Private lblDatDok As Label = New Label
    Private WithEvents txtDatDok As New DatumTextBox

    Private lblSifra_kup As Label = New Label
    Private lblImeKup As Label = New Label
    Public WithEvents txtSifra_kup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv)


    Private lblZadolzDali As New Label
    Private lblTxtZadolzDali As New Label
    Private lblNacinPresm As New Label
    Private WithEvents lbltxtNacinPresm As New Label
    Private grboxOsn As New GroupBox
    Private grboxDrugo As New GroupBox
    Private grboxZadolz As New GroupBox
    Private grboxNacinPresm As New GroupBox
    Private grboxFilterArtikli As New GroupBox
    Private grboxKopcinjaPrevz As New GroupBox
    Private WithEvents optZadolz As New OpstRadioButton
    Private WithEvents optOdobr As New OpstRadioButton
    Private WithEvents optKBO As New OpstRadioButton
    Private WithEvents optKE As New OpstRadioButton
    Private WithEvents optI As New OpstRadioButton

    ''' <summary>
    ''' Filled by SoberiRadioBtn so that AktivirajDeaktivirajRadioBtn can lock or unlock all five
    ''' mode buttons in one loop.
    ''' </summary>
    Private listaOpstRB As New ArrayList
    Private txtImeArt As New OpstTextBox
    ''' <summary>
    ''' Grid editor for the article code; its name goes into txtImeArt, which is itself the grid's
    ''' name column editor.
    ''' </summary>
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)

    Private WithEvents txtPakuv As New NumTextBox("+0")
    Private WithEvents txtKolic As New NumTextBox("+0")

    Private WithEvents txtEdM As New OpstTextBox
    Private WithEvents txtPOsnOdArt As New NumTextBox
    Private WithEvents txtBaznaCena As New NumTextBox
    Private WithEvents txtProcOz As New NumTextBox
    Private WithEvents txtEdOdobr As New NumTextBox
    Private WithEvents txtOdobrNeto As New NumTextBox
    Private WithEvents txtPOsn As New NumTextBox
    Private WithEvents txtOdobrBruto As New NumTextBox
    Public WithEvents SlobTekst As New OpstTextMultBox("D")
    Public WithEvents txtTekstPred As New OpstTextMultBox("D")

    Private grboxDodStavki As New GroupBox
    Private pnlStavki As New Panel
    Private WithEvents cmdPrevz As New Button
    ''' <summary>
    ''' "D" would show the package column and enable package/quantity conversion; NacrtajEkran sets
    ''' it to "N" before OtvoriLista reads it.
    ''' </summary>
    Private PakuvMaska As String
    Private WithEvents lstStavki As NasLstEd
    ''' <summary>
    ''' Row-change event of the grid: looks up the new row's article, refreshes the package count
    ''' and the total, then recalculates that row from its stored cells.
    ''' </summary>
    Private Sub lstStavki_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstStavki.VoNovaRedica
        NajdiDodPolinja(lstStavki.Pole("sifart"), False)
        PrikDodPolinja()
        PresmPakuv()
        PrikSumi()
        PresmParamRed(KojaRedica)
    End Sub

    Private lblDanNacinPresm As New Label
    Private WithEvents chDanNacinPresm As New OpstCheckBox
    Private lblImaDanok As New Label
    Private WithEvents chImaDanok As New OpstCheckBox
    Private lblPredlProdC As New Label
    Private WithEvents chPredlProdC As New OpstCheckBox

    Private lblSifra_Obj As Label = New Label
    Private WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.ImePaSifra)
    Private lblOd As Label = New Label
    Private lblDo As Label = New Label

    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private lblGr As New Label
    Private lblImeGr As Label = New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New Label
    Private lblImePodg As Label = New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblBrend As New Label
    Private lblImeBrend As Label = New Label
    Private WithEvents txtBrend As New TugaSifra("DrgPodel", 4, lblImeBrend, Nothing, True)
    Private lblDivizija As New Label
    Private lblImeDivizija As Label = New Label
    Private WithEvents txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)
    Private WithEvents cmdPrevzArtikli As New Button
    Private resPor As ResN = ResNasi.ResPorDaj

    'FILTER GROUPBOX
    Private WithEvents txtSifArtOd As New TugaSifra("KatArt", 6, lblImeArtOd, Nothing)
    Private WithEvents txtSifArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private WithEvents chBoxZbirno As New OpstCheckBox
    Private lblZbirnoInfo As New Label
    ''' <summary>
    ''' Running totals for the "zbirno" (summed) pick, in which a whole subgroup is collapsed into
    ''' one quantity and one price; reset by resetirajZbirnoKolicCena.
    ''' </summary>
    Private zbKolic As Decimal = 0
    Private zbCena As Decimal = 0


    ''' <summary>
    ''' The base constructor receives the document first, so MojDokr is only set after
    ''' InitializeComponent; field initializers have already run by then.
    ''' </summary>
    Sub New(ByVal LokObj As BazaDokrOdobr, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)
        InitializeComponent()
        MojDokr = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()

        ' Must be set before any TugaSifra validates, because they all report errors through this
        ' shared provider.
        GreskaProv.ContainerControl = Me

        MyBase.OpstiPodatociForma("", VisinaForma, TekProm.fontTekNum, 9, SirinaForma)
        MyBase.SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPoleOpis("m-oe", 3, lblSifOe, txtSifOe, lblImeOe, 30)
        DodPoleOpis("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 30)

        DodPoleDesnoBezLbl(15, cmdPrevz, New Label, 35)
        cmdPrevz.Size = New Size(130, 35)
        cmdPrevz.Text = resTek.GetStrRob("cmd-prevz")
        cmdPrevz.TextAlign = ContentAlignment.MiddleLeft
        cmdPrevz.TabStop = False
        cmdPrevz.BringToFront()
        DodPole("m-brdok", 6, lblBrDok, txtBrDok)
        ZavrsiGroup(550)

        NovGroup(grboxDrugo)
        DodPoleOpis("mp-Sifra_dob", 6, lblSifra_kup, txtSifra_kup, lblImeKup, 30)
        DodPole("m-obj", 30, lblSifra_Obj, lstObj)
        DodPole("m-opis", 15, lblOpis, txtOpis)
        DodPole("m-datdok", 8, lblDatDok, txtDatDok)
        txtProcentRabat.TextAlign = HorizontalAlignment.Right
        DodPoleDesno("mp-Uces", 6, lblRabat, txtProcentRabat)
        ZavrsiGroup(550)

        NovGroupRadio(grboxZadolz, Me, "prazen")
        DodPoleRadio("zadolz-dali", optZadolz)
        DodPoleRadio("p-odobrenie", optOdobr)
        ZavrsiGroupRadio(190)
        ' Moves the group up 10 pixels; the calculation-mode group below takes its Top from this
        ' one, so this line must run first.
        grboxZadolz.Location = New Point(grboxZadolz.Location.X, grboxZadolz.Location.Y - 10)

        NovGroupRadio(grboxNacinPresm, Me, "prazen")
        DodPoleRadio("oz-kbo", optKBO)
        DodPoleRadio("oz-ke", optKE)
        DodPoleRadio("oz-i", optI)
        ZavrsiGroupRadio(290)
        optKBO.Width = optKBO.Width + 50
        optKE.Width = optKE.Width + 50
        optI.Width = optI.Width + 50
        grboxNacinPresm.Location = New Point(grboxZadolz.Left + grboxZadolz.Width + 10, grboxZadolz.Top)

        'CHEKB
        NovBezGroup()
        DodPoleMe("prazen", 19, lblDanNacinPresm, chDanNacinPresm)
        ' The check boxes are placed to the right of the calculation-mode group and stacked
        ' downward; each one's position depends on the one above it.
        chDanNacinPresm.Location = New Point(grboxNacinPresm.Left + grboxNacinPresm.Width + 10, grboxNacinPresm.Top + grboxNacinPresm.Height - 80)
        chDanNacinPresm.Width = chDanNacinPresm.Width + 70
        chDanNacinPresm.Text = resTek.GetStrRob("vnes-cena-e-so-danok")
        lblDanNacinPresm.Visible = False

        DodPoleMe("prazen", 19, lblImaDanok, chImaDanok)
        chImaDanok.Location = New Point(chDanNacinPresm.Left, chDanNacinPresm.Top + chDanNacinPresm.Height + 5)
        chImaDanok.Width = chImaDanok.Width + 70
        chImaDanok.Text = resTek.GetStrRob("dokumentot-ima-ddv")
        lblImaDanok.Visible = False

        DodPoleMe("prazen", 19, lblPredlProdC, chPredlProdC)

        With chPredlProdC
            .Location = New Point(chDanNacinPresm.Left, chImaDanok.Top + chImaDanok.Height + 5)
            .Width = .Width + 70
            .Text = resTek.GetStrRob("predlozi-prod-c")
            ' With the parameter off, the box stays unchecked and hidden, so the price-suggestion
            ' branch in SpecDodPolinja can never run.
            If OdobrDefProdC = "D" Then
                .Checked = True
            Else
                .Visible = False
            End If
        End With
        lblPredlProdC.Visible = False


        ' Both text boxes start collapsed at the lower right; entering one enlarges it over the
        ' grid area (see SlobTekstLok and TekstPredLok).
        SlobTekstLok(False)
        Controls.Add(SlobTekst)
        TekstPredLok(False)
        Controls.Add(txtTekstPred)

        If optKE.Checked OrElse optI.Checked Then
            'ova sto ne treba ne go napravi
        Else
            NovGroup(grboxFilterArtikli)
            DodPole("datum", 8, lblOd, txtOd)
            DodPoleDesnoBezLbl(8, txtDo, lblDo, 23)
            DodPole("m-art_oddo", 6, lblArtOd, txtSifArtOd)
            DodPoleDesnoBezLbl(6, txtSifArtDo, lblImeArtDo, 22)
            DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
            DodPoleOpis("Podgrupa", 6, lblPodg, txtPodg, lblImePodg, 10)
            DodPoleOpis("brend", 6, lblBrend, txtBrend, lblImeBrend, 10)
            DodPoleOpis("p-divizija", 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
            NadoluTek(0.5)
            DodPoleCheckBox("p-zbirno", chBoxZbirno)
            DodPoleDesnoBezLbl(12, cmdPrevzArtikli, New Label, 7)
            DodPoleDesnoBezLbl(16, lblZbirnoInfo, New Label, 19)
            cmdPrevzArtikli.BringToFront()
            cmdPrevzArtikli.Text = resTek.GetStrRob("p-prik_art")
            ' Filter fields start out of the tab order so that tabbing skips the group; entering
            ' any of them restores tab stops (ControlsPrikDobijaFokus).
            ControlsPrikTabStop(False)
            NadoluTek(0.5)
            ZavrsiGroup(330)

        End If
        ' These three header fields together identify the document (OE, type, number).
        txtSifOe.DelOdKluc = True
        txtSifDok.DelOdKluc = True
        txtBrDok.DelOdKluc = True
        lblImeDok.AutoSize = False
        ' Must stay before OtvoriLista, which chooses the package column's width and visibility
        ' from this value.
        PakuvMaska = "N"

        OtvoriLista(pnlStavki)
        Controls.Add(pnlStavki)

        ' Applies the number formats to the package and quantity editors and prepares bSumaFormat.
        PostaviNumParam()
        txtDatDok.Value = Date.Today
        txtDatDok.ForsEnabled = True
        EscapeZatvoriForma = False

        ' Called last, after every radio button exists, so the list holds all five.
        SoberiRadioBtn()
    End Sub

    ''' <summary>
    ''' Turns tab stops on or off for every control directly inside the filter group.
    ''' </summary>
    Private Sub ControlsPrikTabStop(ByVal DaliTabStop As Boolean)
        Dim str As Control
        For Each str In grboxFilterArtikli.Controls
            str.TabStop = DaliTabStop
        Next
    End Sub
    Private Sub ControlsPrikDobijaFokus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.Enter, txtOd.Enter, txtBrend.Enter, txtPodg.Enter, txtGr.Enter, txtDivizija.Enter, txtSifArtOd.Enter, txtSifArtDo.Enter
        ControlsPrikTabStop(True)
    End Sub

    Private Sub SoberiRadioBtn()
        listaOpstRB.Add(optOdobr)
        listaOpstRB.Add(optZadolz)
        listaOpstRB.Add(optKBO)
        listaOpstRB.Add(optKE)
        listaOpstRB.Add(optI)
    End Sub
    ''' <summary>
    ''' With sto False, every unchecked button is disabled and checked ones stay as they are, which
    ''' locks the current mode choices; with sto True, all five are enabled.
    ''' </summary>
    Private Sub AktivirajDeaktivirajRadioBtn(ByVal sto As Boolean)
        If listaOpstRB.Count > 0 Then
            Dim i As Integer = 0
            Dim objOR As OpstRadioButton
            For i = 0 To listaOpstRB.Count - 1
                objOR = CType(listaOpstRB(i), OpstRadioButton)
                If Not objOR.Checked And Not sto Then
                    objOR.Enabled = False
                ElseIf sto Then
                    objOR.Enabled = True
                End If

            Next
        End If
    End Sub


    ''' <summary>
    ''' Builds the item grid and its editor controls. The DodajKolona order fixes the column order
    ''' that DodeliMat's row arrays must follow: sifart, imeart, edm, posnodart, pakuv, kolic,
    ''' baznac, procoz, edodobr, odobrneto, posn, odobrbruto.
    ''' </summary>
    Private Sub OtvoriLista(ByVal VoPanel As Panel)
        Dim fontGolemina As Integer = 11

        Dim fDefButons As New Font(TekProm.fontTek, fontGolemina)
        Dim fMaliSlova As New Font(TekProm.fontTek, fontGolemina)
        Dim fNumeric As New Font(TekProm.fontTekNum, fontGolemina)

        VoPanel.Location = New Point(0, 275)
        VoPanel.Size = New Size(1000, 280)

        '
        txtSifArt.Font = fNumeric
        txtImeArt.Font = fMaliSlova
        txtEdM.Font = fMaliSlova
        txtKolic.Font = fNumeric
        txtPakuv.Font = fNumeric
        txtBaznaCena.Font = fNumeric
        txtProcOz.Font = fNumeric
        txtEdOdobr.Font = fNumeric
        txtOdobrNeto.Font = fNumeric
        txtOdobrBruto.Font = fNumeric

        ' When article names are shown in Latin script, the name editor uses the numeric font.
        If TekParam.P_KirLatImeArt = "L" Then
            txtImeArt.Font = New Font(TekProm.fontTekNum, txtImeArt.Font.Size)
        End If

        lstStavki = New NasLstEd(resTek.GetStrRob("meni-art"), 2, 50, 1000, 200, Nothing, True, fDefButons, fMaliSlova)
        lstStavki.MozeBrisenjeRed = True
        With lstStavki
            .PocniCrtanje()
            .SpecFontKoloni = True
            .DodajKolona("sifart", resMat.GetStrRob("mt-sifra_art"), txtSifArt, 90, False, AddressOf txtSifArt_Izlez)
            .DodajKolona("imeart", resMat.GetStrRob("mt-imeart"), txtImeArt, 300, True, Nothing)
            .DodajKolona("edm", resMat.GetStrRob("mt-edmera"), txtEdM, 52, True, Nothing)
            ' Hidden column (width 0) that holds the article's own tax rate from SpecDodPolinja;
            ' PresmParamRed reads it as the rate to apply.
            .DodajKolona("posnodart", "", txtPOsnOdArt, 0, True, Nothing)
            Dim tmour As Integer
            Dim PakuvVidl As Boolean
            ' With PakuvMaska "N" (set in NacrtajEkran) the package column has width 0.
            If PakuvMaska = "D" Then
                tmour = KonfSirPakuv
                PakuvVidl = False
            Else
                tmour = 0
                PakuvVidl = True
            End If
            .DodajKolona("pakuv", resMat.GetStrRob("mt-pakuv"), txtPakuv, tmour, PakuvVidl, AddressOf txtPakuv_Izlez)
            .DodajKolona("kolic", resMat.GetStrRob("mt-kolic"), txtKolic, 90, False, AddressOf txtKolic_Izlez)
            .DodajKolona("baznac", resMat.GetStrRob("mt-baznac"), txtBaznaCena, 90, False, AddressOf txtBaznaCena_Izlez)
            .DodajKolona("procoz", resMat.GetStrRob("mt-procoz"), txtProcOz, 50, False, AddressOf txtProcOz_Izlez)
            .DodajKolona("edodobr", resMat.GetStrRob("mt-edodobr"), txtEdOdobr, 90, False, AddressOf txtEdOdobr_Izlez)
            .DodajKolona("odobrneto", resMat.GetStrRob("mt-odobrneto"), txtOdobrNeto, 100, False, Nothing)
            ' Hidden column that receives the rate actually applied to the row; it is 0 when the
            ' document has no tax (see CistoPresmParamRed).
            .DodajKolona("posn", "", txtPOsn, 0, True, Nothing)
            .DodajKolona("odobrbruto", resMat.GetStrRob("mt-odobrbruto"), txtOdobrBruto, 100, False, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed runs when the grid moves to a new row; it ends summed mode.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            ' Handlers are attached before Pocni starts the grid, so the first focus already
            ' updates bGridAktiven.
            DodajHandleri()
            .Pocni()
        End With
        VoPanel.Controls.AddRange(New Control() {lstStavki, txtSifArt, txtImeArt, txtEdM, txtPOsnOdArt, txtPakuv, _
             txtKolic, txtBaznaCena, txtProcOz, txtEdOdobr, txtOdobrNeto, txtPOsn, txtOdobrBruto})

        NacrtajDodStavki(VoPanel)
    End Sub

    ''' <summary>
    ''' The quantity editor gets 3 decimals and the package editor 1, each with a range of 0 to
    ''' 9999999; bPakuvFormat and bKolicFormat are also the formats used with ToString in PresmPakuv
    ''' and txtPakuv_Izlez.
    ''' </summary>
    Private Sub PostaviNumParam()
        Dim Novo As New NumTextBox
        txtPakuv.PostaviFormat(0, 1, 9999999, bPakuvFormat)
        txtKolic.PostaviFormat(0, 3, 9999999, bKolicFormat)
        bSumaFormat = NumTextBox.NajdiFormat(2, 2)
    End Sub

    ''' <summary>
    ''' Places the total bar directly under the grid. The offsets are relative to the labels'
    ''' default position inside the group.
    ''' </summary>
    Private Sub NacrtajDodStavki(ByVal VoPanel As Panel)

        Dim fDefButons As New Font(TekProm.fontTek, 10)
        Dim fMaliSlova As New Font(TekProm.fontTekNum, 9)

        With grboxDodStavki
            .Location = New Point(5, lstStavki.Top + lstStavki.Height + 1)
            .Size = New Size(780, 30)
        End With

        With lblImeSum
            .Text = resTek.GetStrRob("m-vkupno")
            .Font = fMaliSlova
            .Top = .Top + 13
            .Left = .Left + 450
            .AutoSize = True
        End With
        With lblSum
            .Text = ""
            .Top = .Top + 7
            .Left = .Left + 500
            .BorderStyle = BorderStyle.FixedSingle
        End With

        grboxDodStavki.Controls.AddRange(New Control() {lblImeSum, lblSum})
        VoPanel.Controls.AddRange(New Control() {grboxDodStavki})

        ' Stays disabled until a document type is validated (txtSifDok_Validated) so the article
        ' list always has a document context.
        cmdPrevzArtikli.Enabled = False


    End Sub
    ''' <summary>
    ''' Adds the gross column over rows 1..BrojNaRedici; empty cells convert through TxtVoDec. The
    ''' label gets the raw decimal text, which DrugoProveriAkc and ProveriStavki parse back and
    ''' round.
    ''' </summary>
    Private Sub PrikSumi()
        Dim PoslRed As Integer = lstStavki.BrojNaRedici
        Dim i As Integer
        Dim Suma As Decimal = 0
        For i = 1 To PoslRed
            Suma += Konv.TxtVoDec(lstStavki.Pole("odobrbruto", i))
        Next
        lblSum.Text = Suma.ToString
    End Sub

    Private Sub PrikDodPolinja()
    End Sub

    ''' <summary>
    ''' Header and filter fields clear bGridAktiven on Enter; grid editors set it and reapply the
    ''' column layout for the current mode. Escape in a grid editor leaves the grid (Pole_KeyDown2).
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtSifOe.Enter, AddressOf Pole_Enter
        AddHandler txtBrDok.Enter, AddressOf Pole_Enter
        AddHandler txtDatDok.Enter, AddressOf Pole_Enter
        AddHandler txtSifra_kup.Enter, AddressOf Pole_Enter
        AddHandler txtDatDok.Enter, AddressOf Pole_Enter
        AddHandler txtProcentRabat.Enter, AddressOf Pole_Enter
        AddHandler txtOd.Enter, AddressOf Pole_Enter
        AddHandler txtDo.Enter, AddressOf Pole_Enter
        AddHandler txtSifArtOd.Enter, AddressOf Pole_Enter
        AddHandler txtSifArtDo.Enter, AddressOf Pole_Enter
        AddHandler txtGr.Enter, AddressOf Pole_Enter
        AddHandler txtPodg.Enter, AddressOf Pole_Enter
        AddHandler txtBrend.Enter, AddressOf Pole_Enter
        AddHandler txtDivizija.Enter, AddressOf Pole_Enter

        AddHandler txtSifArt.Enter, AddressOf Pole_Enter2
        AddHandler txtKolic.Enter, AddressOf Pole_Enter2
        AddHandler txtPakuv.Enter, AddressOf Pole_Enter2
        AddHandler txtBaznaCena.Enter, AddressOf Pole_Enter2
        AddHandler txtProcOz.Enter, AddressOf Pole_Enter2
        AddHandler txtEdOdobr.Enter, AddressOf Pole_Enter2
        AddHandler txtOdobrNeto.Enter, AddressOf Pole_Enter2
        AddHandler txtOdobrBruto.Enter, AddressOf Pole_Enter2

        AddHandler txtSifArt.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtKolic.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtPakuv.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtBaznaCena.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtProcOz.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtEdOdobr.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtOdobrNeto.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtOdobrBruto.KeyDown, AddressOf Pole_KeyDown2

    End Sub

#Region "ZaPromenaNaLevelManiInstanci"
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Preview navigation is allowed only while focus is outside the grid.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False
    End Sub
    ''' <summary>
    ''' Reapplies column widths and read-only flags each time a grid editor gets focus, so a change
    ''' of calculation mode appears on the next entry into the grid.
    ''' </summary>
    Private Sub Pole_Enter2(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = True
        SrediGridPolinjaAktivni()

    End Sub
    ''' <summary>
    ''' Grid callback on a row change; always returns True so the move is never blocked. Leaving a
    ''' row ends summed mode and clears the subgroup, so the summed totals are used for one row
    ''' only.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        If chBoxZbirno.Checked Then
            chBoxZbirno.Checked = False
            resetirajZbirnoKolicCena()
            txtPodg.Text = ""
        End If
        Return True
    End Function

    Private Sub NajdiDodPolinja(ByVal wSifArt As String, Optional ByVal DrugArtiklPaZatoaForsiraj As Boolean = False)
        SpecDodPolinja(wSifArt, DrugArtiklPaZatoaForsiraj)
    End Sub
    ''' <summary>
    ''' Calls SP_lanvenex_opsiren with the article and the org unit, then uses only the return code
    ''' and the packaging factor, unit, and tax-rate outputs. A blank code returns at once, and a
    ''' nonzero return code leaves every editor unchanged. The other output parameters are declared
    ''' so that the procedure's signature matches.
    ''' </summary>
    Private Sub SpecDodPolinja(ByVal wSifArt As String, Optional ByVal DrugArtiklPaZatoaForsiraj As Boolean = False)
        wSifArt = wSifArt.Trim()
        If wSifArt = "" Then Return
        Dim cmd As New SqlClient.SqlCommand
        Dim cmdText As String = "SP_lanvenex_opsiren"
        With cmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = cmdText
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_art", wSifArt))
            ' The org unit is converted to Int16; an empty or non-numeric box gives whatever
            ' TxtVoInt16 returns for it.
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_oe", Konv.TxtVoInt16(txtSifOe.Text)))
            .Parameters.Add(New SqlClient.SqlParameter("@imeart", SqlDbType.Char, 40))
            .Parameters("@imeart").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@imeart2", SqlDbType.Char, 40))
            .Parameters("@imeart2").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", SqlDbType.Char, 10))
            .Parameters("@Lokacija").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@edmera", SqlDbType.Char, 5))
            .Parameters("@edmera").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@alt_ime", SqlDbType.Char, 40))
            .Parameters("@alt_ime").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@alt_ime2", SqlDbType.Char, 40))
            .Parameters("@alt_ime2").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@alt_edmera", SqlDbType.Char, 5))
            .Parameters("@alt_edmera").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@kto", SqlDbType.Char, 6))
            .Parameters("@kto").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@proc_marza", SqlDbType.Decimal))
            .Parameters("@proc_marza").Direction = ParameterDirection.Output
            .Parameters("@proc_marza").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@smatusl", SqlDbType.Char, 1))
            .Parameters("@smatusl").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@procosn", SqlDbType.Decimal))
            .Parameters("@procosn").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@vlez", SqlDbType.Decimal))
            .Parameters("@vlez").Direction = ParameterDirection.Output
            .Parameters("@vlez").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@izlez", SqlDbType.Decimal))
            .Parameters("@izlez").Direction = ParameterDirection.Output
            .Parameters("@izlez").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@cena", SqlDbType.Decimal))
            .Parameters("@cena").Direction = ParameterDirection.Output
            .Parameters("@cena").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@dogcena", SqlDbType.Decimal))
            .Parameters("@dogcena").Direction = ParameterDirection.Output
            .Parameters("@dogcena").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@malcena", SqlDbType.Decimal))
            .Parameters("@malcena").Direction = ParameterDirection.Output
            .Parameters("@malcena").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@gotcena", SqlDbType.Decimal))
            .Parameters("@gotcena").Direction = ParameterDirection.Output
            .Parameters("@gotcena").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@specena", SqlDbType.Decimal))
            .Parameters("@specena").Direction = ParameterDirection.Output
            .Parameters("@specena").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@fakturna", SqlDbType.Decimal))
            .Parameters("@fakturna").Direction = ParameterDirection.Output
            .Parameters("@fakturna").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@nabavna", SqlDbType.Decimal))
            .Parameters("@nabavna").Direction = ParameterDirection.Output
            .Parameters("@nabavna").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@nnabcena", SqlDbType.Decimal))
            .Parameters("@nnabcena").Direction = ParameterDirection.Output
            .Parameters("@nnabcena").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_tar", SqlDbType.Char, 3))
            .Parameters("@sifra_tar").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@dancena", SqlDbType.Char, 1))
            .Parameters("@dancena").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@popusmar", SqlDbType.Char, 1))
            .Parameters("@popusmar").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_podg", SqlDbType.Char, 6))
            .Parameters("@sifra_podg").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@imakomerc", SqlDbType.Int))
            .Parameters("@imakomerc").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@tezina", SqlDbType.Float))
            .Parameters("@tezina").Direction = ParameterDirection.Output
            .Parameters("@tezina").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@SpecRabat", SqlDbType.Decimal))
            .Parameters("@SpecRabat").Direction = ParameterDirection.Output
            .Parameters("@SpecRabat").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@SpecRabatOd", SqlDbType.SmallDateTime))
            .Parameters("@SpecRabatOd").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@SpecRabatDo", SqlDbType.SmallDateTime))
            .Parameters("@SpecRabatDo").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@RokKontrDali", SqlDbType.Char, 1))
            .Parameters("@RokKontrDali").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
            ' Declared as ReturnValue, so it carries the procedure's RETURN status; 0 means the
            ' article was found.
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            .ExecuteNonQuery()
            If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                Dim Found As Boolean = True
                Dim wEdM As String
                Dim wPOsnodArt As Decimal
                bTekFaktor = Konv.ObjVoDec(cmd.Parameters("@imakomerc").Value)
                wEdM = Konv.ObjVoStr(cmd.Parameters("@edmera").Value).Trim
                wPOsnodArt = Konv.ObjVoDec(cmd.Parameters("@procOsn").Value)
                With lstStavki
                    ' In summed mode with a subgroup set, the accumulated quantity and last price
                    ' from ZemiListaArtikliZaPrikaz overwrite the row's editors.
                    If chBoxZbirno.Checked Then
                        If Not txtPodg.Text.Trim = "" Then
                            txtKolic.Text = zbKolic.ToString
                            txtBaznaCena.Text = zbCena.ToString
                        End If
                    End If
                    ' A price is suggested only when the caller says the article changed, the
                    ' parameter allows it and the box is checked; this keeps a reload of an
                    ' existing row from replacing its price.
                    If DrugArtiklPaZatoaForsiraj AndAlso OdobrDefProdC = "D" AndAlso chPredlProdC.Checked Then
                        OdrSmestiCena()
                    End If

                    txtEdM.Text = wEdM
                    txtPOsnOdArt.Text = wPOsnodArt.ToString
                    ' The header discount, when filled, becomes the row's percentage; an empty
                    ' header leaves the row's value unchanged.
                    If Not txtProcentRabat.Text = "" Then txtProcOz.Text = txtProcentRabat.Text
                End With
            Else
                Dim Found As Boolean = False
            End If

        End With
    End Sub


    ''' <summary>
    ''' Default setup after load: mode KBO and debit ("D") are set first, and then the
    ''' OdobrPoDefault parameter may switch to approval. The filter group is given its final
    ''' position here because NacrtajEkran does not position it.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        ForsirajNajlevo()
        Me.ActiveControl = txtSifOe
        txtSifArt.MozeReadOnly = False
        txtKolic.MozeReadOnly = False
        txtPakuv.MozeReadOnly = False
        txtBaznaCena.MozeReadOnly = False
        txtProcOz.MozeReadOnly = False
        txtEdOdobr.MozeReadOnly = False
        txtOdobrNeto.MozeReadOnly = False
        txtOdobrBruto.MozeReadOnly = False

        optKBO.Checked = True
        optZadolz.Checked = True
        optKE.Enabled = True
        optI.Enabled = True

        SlobTekst.Font = New Font(TekProm.fontTekNum, 10)
        SlobTekst.BringToFront()
        txtTekstPred.Font = New Font(TekProm.fontTekNum, 10)
        txtTekstPred.BringToFront()

        FilterArtikliLok()
        KopcinjaPrevz()


        Dim DefOdobrPoDefault As String = TekParam.ZemiStr("OdobrPoDefault").Trim
        If DefOdobrPoDefault = "D" Then
            optOdobr.Checked = True
        Else
            optZadolz.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Resets the document, refills every control from the blank object and returns focus to the
    ''' org-unit field when it can receive it.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojDokr.Odnovo()
        MojDokr_DodeliOdObj()
        'cmdPrevzArtikli se enabla sekoga koga ke se prevzeme od dok.
        cmdPrevzArtikli.Enabled = False

        If txtSifOe.Visible = True And txtSifOe.Enabled = True Then
            Me.ActiveControl = txtSifOe
        End If

    End Sub

    ''' <summary>
    ''' Pushes the whole document into the form: header fields, radio buttons (through the hidden
    ''' labels and Stikl* methods), tax check boxes, texts and grid lines; it then recalculates
    ''' every row. It ends with state checks: a posted document (Broj_nal &lt;&gt; 0) is cancelled;
    ''' an existing one may ask for confirmation and then locks the mode buttons; a new one unlocks
    ''' them.
    ''' </summary>
    Private Sub MojDokr_DodeliOdObj() Handles MojDokr.DodeliOdObj
        With MojDokr
            txtSifOe.Text = .Sifra_oe
            txtSifDok.Text = .Sifra_dok
            txtBrDok.Text = .Broj_dok
            txtOpis.Text = .Identif_Br

            lblImeOe.Text = ""
            lblImeDok.Text = ""
            txtDatDok.Value = .Datum_dok
            txtSifra_kup.Text = .Sifra_Kup
            lblImeKup.Text = UnvKomObj.KomDajIme(.Sifra_Kup)
            ' Clears the object list and reloads it only for a non-empty partner, so that objects
            ' of a previous partner never remain.
            lstObj.BrisiCelaLista()
            If Not .Sifra_Kup.Trim = "" Then ZemiListaObjIDrugo(.Sifra_Kup, .Sifra_Obj, False)
            lbltxtNacinPresm.Text = .NacinPresm.Trim
            ' Setting the radio buttons fires their CheckedChanged handlers, which write the mode
            ' back into MojDokr and recalculate.
            StiklNacinPresm()
            lblTxtZadolzDali.Text = .ZadolzDali.Trim
            StiklZadolzDali()
            If .DanNacinPresm = "N" Then
                chDanNacinPresm.Checked = False
            Else
                chDanNacinPresm.Checked = True
            End If
            If .ImaDanok = "N" Then
                chImaDanok.Checked = False
            Else
                chImaDanok.Checked = True
            End If
            SlobTekst.Text = .TekstPosle

            ' For a new document the mode is written back from the buttons, so NacinPresm is never
            ' left empty (StiklNacinPresm falls back to KBO).
            If .SostObj = SostDataObj.DefiniranNov Then NajdiPrikNacinPresm()
            txtTekstPred.Text = .TekstPred
        End With

        DodeliMat(lstStavki, MojDokr.StavkiOdobr)
        PresmCelGrid()

        If MojDokr.Broj_nal <> 0 Then
            MsgBox(resPor.GetStrRob("prokdoknemen"))
            Ponisti_Akc()
        End If

        If MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
            If TekParam.IzmMatPredupredi Then
                ' If the user declines, Ponisti_Akc(True) cancels the action and the mode buttons
                ' are not locked.
                If Not DaliDaProdolziSoIzm() Then
                    Ponisti_Akc(True)
                    Exit Sub
                Else
                    AktivirajDeaktivirajRadioBtn(False)
                End If
            End If
        Else
            AktivirajDeaktivirajRadioBtn(True)
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the grid from the document lines, skipping lines with an empty article code, and
    ''' always appends one empty row for new entry. A Nothing array gives PoslRB = -1, so only the
    ''' empty row is added. The package cell is always "0" because packages are not stored.
    ''' </summary>
    Private Sub DodeliMat(ByVal lstOpst As NasLstEd, ByVal MatStavki() As BazaDokrOdobr.StaOdobr)
        Dim i, PoslRB As Integer
        Dim Niza() As String
        Dim s As String = ""

        If MatStavki Is Nothing Then
            PoslRB = -1
        Else
            PoslRB = UBound(MatStavki)
        End If

        lstOpst.PocniCrtanje()
        lstOpst.BrisiLista()

        For i = 0 To PoslRB
            With MatStavki(i)
                If .Sifra_Art <> "" Then
                    ' Twelve values in column order; posnodart is given the line's article rate so
                    ' that later recalculation uses it.
                    Niza = New String() {.Sifra_Art, .ImeArt, .EdMera, Konv.ObjVoDec(.POsnOdArt).ToString, _
                                                "0", .Kolic.ToString, .BaznaCena.ToString, .ProcOz.ToString, _
                                                .EdOdobrNeto.ToString, .OdobrNeto.ToString, .POsn.ToString, .OdobrBruto.ToString}

                    lstOpst.DodajRedica(Niza)
                End If
            End With
        Next
        lstOpst.DodajRedica()

        lstOpst.ZavrsiCrtanjeBezFokus()
        lstOpst.PocniBezFokus()
    End Sub

    Private Sub SlobTekst_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Validated
        MojDokr.TekstPosle = SlobTekst.Text
    End Sub
    Private Sub txtTekstPred_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTekstPred.Validated
        MojDokr.TekstPred = txtTekstPred.Text
    End Sub
    ''' <summary>
    ''' Pre-save check. New documents take their price-tax flags from the org unit and get an empty
    ''' tax code. Divisions are checked when enabled; mode and tax flags are re-derived from the
    ''' controls; the grid is recalculated; and only then are the lines packed, so that the stored
    ''' values match the grid.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        With MojDokr
            If .SostObj = SostDataObj.DefiniranNov Then
                .DanDokCena = .OEDanCena
                .DanMagCena = .OEDanCena
                .Kod_Danok = ""
            End If
        End With


        Dim wDivizOut As String
        If DaliDivizii = "D" Then
            If Not IstaDivizija(wDivizOut) Then Return False
            MojDokr.Sifra_Div = wDivizOut
            ' An org unit bound to a division accepts only articles of that division; an unbound
            ' org unit (empty Sifra_Div_OE) accepts any single division.
            If Not MojDokr.Sifra_Div_OE = "" AndAlso Not wDivizOut = MojDokr.Sifra_Div_OE Then
                Msg.Por("org-div", MojDokr.Sifra_Div_OE)
                Return False
            End If
        End If


        NajdiPrikNacinPresm()
        NajdiPrikZadolzDali()
        NajdiImaDanok()
        MojDokr.Imadodatna = BazaDokrOdobr.DefOznImaDodatna
        PresmCelGrid()
        If Not ProveriStavki(lstStavki) Then Return False

        ' Stored total is the rounded absolute value signed by MojDokr.Znak, e.g. a grid sum of
        ' 117.996 with ZaokrFra 2 gives 118.00 * Znak.
        MojDokr.Toc200 = Math.Abs(Math.Round(Konv.TxtVoDec(lblSum.Text), TekParam.ZaokrFra)) * MojDokr.Znak

        Return True
    End Function


    ''' <summary>
    ''' Packs the non-empty grid rows into a new StaOdobr array numbered 1..n in grid order, looks
    ''' up each article's tariff code, and splits tax into two buckets. The array is sized for every
    ''' row and then trimmed to j; with no filled rows it ends up empty. The method always returns
    ''' True.
    ''' </summary>
    Private Function ProveriStavki(ByVal lstOpst As NasLstEd) As Boolean
        Dim PoslRed As Integer = lstOpst.BrojNaRedici()
        Dim i, j As Integer
        Dim Prazni As Boolean = True
        Dim NovaStavka() As BazaDokrOdobr.StaOdobr = New BazaDokrOdobr.StaOdobr() {}
        Dim BazaArt As New BazaArtikl
        Dim Danok1, Danok2 As Decimal
        Danok1 = 0
        Danok2 = 0
        If PoslRed > 0 Then
            ReDim NovaStavka(PoslRed)
            j = -1
            Dim wStr As String
            For i = 0 To PoslRed - 1
                wStr = lstOpst.Pole("sifart", i + 1)
                wStr = wStr.Trim
                If wStr = "" Then
                Else
                    j += 1
                    With NovaStavka(j)
                        .STRbr = j + 1
                        .Sifra_Art = lstOpst.Pole("sifart", i + 1).Trim

                        .Kolic = Konv.TxtVoDec(lstOpst.Pole("kolic", i + 1))
                        .ImeMat = ""
                        .BaznaCena = Konv.TxtVoDec(lstOpst.Pole("baznac", i + 1))
                        .ProcOz = Konv.TxtVoDec(lstOpst.Pole("procoz", i + 1))
                        .EdOdobrNeto = Konv.TxtVoDec(lstOpst.Pole("edodobr", i + 1))
                        .OdobrNeto = Konv.TxtVoDec(lstOpst.Pole("odobrneto", i + 1))
                        .POsn = Konv.TxtVoDec(lstOpst.Pole("posn", i + 1))
                        If BazaArt.Podigni(.Sifra_Art, PodigniOpcii.Postoecki) Then
                            .Sifra_Tar = BazaArt.Sifra_Tar
                        End If
                        .OdobrBruto = Konv.TxtVoDec(lstOpst.Pole("odobrbruto", i + 1))
                        ' Tax is bucketed by rate: a row with bruto 118, neto 100 and rate 18 adds
                        ' 18 to Danok1; a row at rate 5 goes to Danok2.
                        If .POsn > 15 Then
                            Danok1 += .OdobrBruto - .OdobrNeto
                        Else
                            Danok2 += .OdobrBruto - .OdobrNeto
                        End If

                    End With
                End If
            Next
            ReDim Preserve NovaStavka(j)
        End If
        MojDokr.StavkiOdobr = NovaStavka
        MojDokr.Toc200 = Math.Abs(Math.Round(Konv.TxtVoDec(lblSum.Text), TekParam.ZaokrFra)) * MojDokr.Znak
        ' Both tax totals keep 4 decimals and are signed the same way as the document total.
        MojDokr.Danok1 = Math.Abs(Math.Round(Danok1, 4)) * MojDokr.Znak
        MojDokr.Danok2 = Math.Abs(Math.Round(Danok2, 4)) * MojDokr.Znak

        Return True
    End Function


    Private Sub txtDatDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDok.Validated
        MojDokr.Datum_dok = txtDatDok.Value
    End Sub
    ''' <summary>
    ''' Escape inside the grid moves the grid back to the article cell and sends focus to the date
    ''' field in the header.
    ''' </summary>
    Private Sub Pole_KeyDown2(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyValue = Keys.Escape Then
            lstStavki.VratiSeVoKelija("sifra_art")
            Me.ActiveControl = txtDatDok
        End If
    End Sub


    Private Sub txtSifOe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOe.Validated
        With MojDokr
            .Sifra_oe = txtSifOe.Text
        End With
    End Sub

    Private Sub txtOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpis.Validated
        MojDokr.Identif_Br = txtOpis.Text
    End Sub

    ''' <summary>
    ''' In debit mode, numbers above 9999 show a message and focus returns to the field; the value
    ''' has already been stored in MojDokr.
    ''' </summary>
    Private Sub txtBrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Validated
        MojDokr.Broj_dok = txtBrDok.Text.Trim()
        If optZadolz.Checked AndAlso Konv.ObjVoInt(txtBrDok.Text) > 9999 Then
            Msg.Por("BrDokOdobr")
            txtBrDok.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Validates the document type. In debit mode the code must lie between 40 and 99. A type
    ''' marked as material-bearing (DaliMater other than "N") cancels the action and clears the
    ''' type. On success the partner label switches between supplier and customer text according to
    ''' VlIzl, and the article-pick button is enabled.
    ''' </summary>
    Private Sub txtSifDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Validated
        Dim Greska As Greski
        Dim wSifDok As String = txtSifDok.Text.Trim
        If wSifDok = "" Then Exit Sub
        If optZadolz.Checked Then
            If Konv.ObjVoInt(wSifDok) < 40 OrElse Konv.ObjVoInt(wSifDok) > 99 Then
                Msg.Por("SifDokOdobr")
                wSifDok = ""
                txtSifDok.Focus()
                Exit Sub
            End If
        End If
        Dim TipDokTek As New BazaTipDok
        If wSifDok <> "" Then
            If TipDokTek.Podigni(wSifDok, PodigniOpcii.Postoecki, Greska) Then
                If TipDokTek.DaliMater <> "N" Then
                    MsgBox(resPor.GetStrRob("tipdok-nemater"))
                    Ponisti_Akc(True)
                    wSifDok = ""
                    MojDokr.Sifra_dok = wSifDok
                    Exit Sub
                End If
            End If
        End If

        MojDokr.Sifra_dok = wSifDok
        MojDokr.Imadodatna = BazaDokrOdobr.DefOznImaDodatna
        If MojDokr.VlIzl = "V" Then
            lblSifra_kup.Text = " " & resTek.GetStrRob("mp-Sifra_dob")
        Else
            lblSifra_kup.Text = " " & resTek.GetStrRob("mp-Sifra_kup")
        End If

        cmdPrevzArtikli.Enabled = True
    End Sub


    ''' <summary>
    ''' Suggests the next free number when entering an empty or zero number field, but only once org
    ''' unit and type are known, because SledenBroj depends on them.
    ''' </summary>
    Private Sub txtBrDok_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles txtBrDok.Enter
        If Konv.TxtVoInt(txtBrDok.Text) < 1 Then
            If Not txtSifOe.Text = "" AndAlso Not txtSifDok.Text = "" Then
                txtBrDok.Text = MojDokr.SledenBroj()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Exit routine of the article cell: looks up the article (forcing the price suggestion only
    ''' when the code changed), refreshes packages and recalculates the current row.
    ''' </summary>
    Private Function txtSifArt_Izlez() As Boolean
        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena)
        PrikDodPolinja()
        PresmPakuv()
        PresmParamTekRed()
        Return True
    End Function
    ''' <summary>
    ''' Same lookup when the code box reports an interim value, without the package update.
    ''' </summary>
    Private Sub txtSifArt_ImamVrednost() Handles txtSifArt.ImamPrivrVrednost
        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena)
        PrikDodPolinja()
        PresmParamTekRed()
    End Sub

    ''' <summary>
    ''' Asks how many copies to print (default 1) and runs the print report once per copy for this
    ''' document's key.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        Dim pp As Integer = 1
        Dim i As Integer
        Dim DDV As DaNe = DaNe.Da
        If MojDokr.ImaDanok = "N" Then DDV = DaNe.Ne
        If Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", pp) Then
            For i = 1 To pp
                IzvMater.OdobZadolPoArt("P", MojDokr.Sifra_oe, MojDokr.Sifra_dok, MojDokr.Broj_dok, DaNe.Nisto)
            Next
        End If

    End Sub
#End Region


    ''' <summary>
    ''' Form-level key handler. Alt+F7 is tested before plain F7, because the plain F7 test would
    ''' also match Alt+F7. F4 and F7 act only while the grid is active, but the key is marked
    ''' handled either way.
    ''' </summary>
    Private Sub lstStavki_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F4 AndAlso Not e.Alt Then
            If bGridAktiven Then PrikKartica(txtSifOe.Text.Trim, txtSifArt.Text.Trim)
            e.Handled = True
        ElseIf e.KeyCode = Keys.F7 AndAlso e.Alt Then
            PrikZaliha(Nothing, Nothing)
            e.Handled = True
        ElseIf e.KeyCode = Keys.F7 Then
            If bGridAktiven Then PrikSiteOeZaliha(txtSifArt.Text.Trim, txtImeArt.Text.Trim)
            e.Handled = True
        ElseIf e.KeyCode = Keys.F6 And Not e.Alt Then
            ToggleDefKontrola(True)
            e.Handled = True
        ElseIf e.KeyCode = Keys.T And e.Alt Then
            If SlobTekstRasiren Then
                ToggleDefKontrola(False)
            Else
                ' With the free text collapsed, Alt+T focuses it, which enlarges it through
                ' SlobTekst_Enter; when it is already enlarged, focus returns to the grid or the
                ' header.
                OdiVoSlobTekst(Nothing, Nothing)
            End If
            e.Handled = True
        End If
    End Sub

    Private Sub PrikKartica(ByVal OeSega As String, ByVal ArtSega As String)
        ' Asks for the org unit (pre-filled with the current one) and shows the article card in
        ' descending order; EkranDef "D" selects output "G", anything else "E".
        If Not Izbor.Opcii("KartArt", "OrgEd", OeSega, "OrgEd", 3) Then Exit Sub
        Dim wIzlez As String
        If TekParam.EkranDef = "D" Then
            wIzlez = "G"
        Else
            wIzlez = "E"
        End If
        IzvMater.KarticaArt(wIzlez, OeSega, ArtSega, "", "", "", RastiOpagja.Opagjacki, "", DaNe.Ne, "", DaNe.Ne)
    End Sub

    ''' <summary>
    ''' Beeps and does nothing when no article is in the current row.
    ''' </summary>
    Private Sub PrikSiteOeZaliha(ByVal wSifArt As String, ByVal wImeArt As String)
        If wSifArt = "" Then
            Beep()
            Exit Sub
        End If
        Dim frm As New PrikZalSiteOe(wSifArt, wImeArt)
        frm.ShowDialog()

    End Sub

    Private Sub SlobTekst_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Enter
        SlobTekstLok(True)
    End Sub
    Private Sub SlobTekst_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Leave
        SlobTekstLok(False)
    End Sub

    Private Sub txtTekstPred_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTekstPred.Enter
        TekstPredLok(True)
    End Sub
    Private Sub txtTekstPred_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTekstPred.Leave
        TekstPredLok(False)
    End Sub
    ''' <summary>
    ''' Enlarged, the box covers the middle of the form at 765x205; collapsed, it is a 170x70 box at
    ''' x 755, next to the pre-text box at x 930.
    ''' </summary>
    Private Sub SlobTekstLok(ByVal Rasiren As Boolean)
        If Rasiren Then
            SlobTekst.Location = New Point(16, 100)
            SlobTekst.Size = New Size(765, 205)
            SlobTekst.BringToFront()
            SlobTekst.SelectionLength = 0
            SlobTekstRasiren = True
        Else
            SlobTekst.Location = New Point(755, 230)
            SlobTekst.Size = New Size(170, 70)
            SlobTekst.BringToFront()
            SlobTekstRasiren = False
        End If
    End Sub

    Private Sub TekstPredLok(ByVal Rasiren As Boolean)
        If Rasiren Then
            txtTekstPred.Location = New Point(16, 100)
            txtTekstPred.Size = New Size(765, 205)
            txtTekstPred.BringToFront()
            txtTekstPred.SelectionLength = 0
            TekstPredRasiren = True
        Else
            txtTekstPred.Location = New Point(930, 230)
            txtTekstPred.Size = New Size(170, 70)
            txtTekstPred.BringToFront()
            TekstPredRasiren = False
        End If
    End Sub
    Private Sub FilterArtikliLok()
        grboxFilterArtikli.Location = New Point(570, 20)
        grboxFilterArtikli.Size = New Size(400, 200)
    End Sub

    Private Sub KopcinjaPrevz()
        grboxKopcinjaPrevz.Location = New Point(570, 20)
        grboxKopcinjaPrevz.Size = New Size(200, 100)
    End Sub

    Private Sub OdiVoSlobTekst(ByVal sender As Object, ByVal e As EventArgs)
        Me.ActiveControl = SlobTekst
    End Sub

    ''' <summary>
    ''' Chooses where focus goes. F6 passes True and switches to the other area: grid to header
    ''' (date) or header to grid (article). Alt+T passes False and returns to the area in use.
    ''' bGridAktiven is cleared first and set again only when focus goes to the grid.
    ''' </summary>
    Private Sub ToggleDefKontrola(ByVal DaliToggle As Boolean)
        Dim ViszionMod As Integer
        If DaliToggle Then
            If bGridAktiven Then
                ViszionMod = 0
            Else
                ViszionMod = 1
            End If
        Else
            If bGridAktiven Then
                ViszionMod = 1
            Else
                ViszionMod = 0
            End If
        End If

        bGridAktiven = False

        If ViszionMod = 1 Then
            Me.ActiveControl = txtSifArt
            bGridAktiven = True
        ElseIf ViszionMod = 0 Then
            Me.ActiveControl = txtDatDok
        End If
    End Sub

    ''' <summary>
    ''' Quantity, base price, percentage and unit approval exits recalculate the current row only
    ''' when it has an article; they always return True so the cell can be left.
    ''' </summary>
    Private Function txtKolic_Izlez() As Boolean
        Dim wSifArt As String = txtSifArt.Text.Trim
        If wSifArt = "" Then Return True

        PresmPakuv()
        PresmParamTekRed()
        Return True
    End Function
    Private Function txtBaznaCena_Izlez() As Boolean
        Dim wSifArt As String = txtSifArt.Text.Trim
        If wSifArt = "" Then Return True
        PresmParamTekRed()
        Return True
    End Function


    Private Function txtProcOz_Izlez() As Boolean
        Dim wSifArt As String = txtSifArt.Text.Trim
        If wSifArt = "" Then Return True
        PresmParamTekRed()
        Return True
    End Function

    Private Function txtEdOdobr_Izlez() As Boolean
        Dim wSifArt As String = txtSifArt.Text.Trim
        If wSifArt = "" Then Return True
        PresmParamTekRed()
        Return True
    End Function

    ''' <summary>
    ''' Converts quantity to packages when the package mask is on and the factor is known, e.g.
    ''' quantity 24 with factor 6 shows 4 packages.
    ''' </summary>
    Private Sub PresmPakuv()
        If PakuvMaska = "D" Then
            If bTekFaktor > 0 Then
                Dim PakTemp As Decimal
                Dim PTek As Decimal
                PakTemp = Konv.TxtVoDec(txtKolic.Text)
                PTek = PakTemp / bTekFaktor
                txtPakuv.Text = PTek.ToString(bPakuvFormat)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reverse conversion: 3 packages with factor 6 sets quantity 18 and recalculates. No article,
    ''' no factor, or a package count of zero or below leaves the quantity alone.
    ''' </summary>
    Private Function txtPakuv_Izlez() As Boolean
        If txtSifArt.Text.Trim = "" Then Return True
        If bTekFaktor <= 0 Then Return True

        Dim PakTemp As Decimal
        Dim KolicTemp As Decimal = Konv.TxtVoDec(txtPakuv.Text)
        If KolicTemp <= 0 Then Return True
        PakTemp = KolicTemp * bTekFaktor
        txtKolic.Text = PakTemp.ToString(bKolicFormat)
        PresmParamTekRed()
        Return True
    End Function

    ''' <summary>
    ''' Opens the stock report for the current org unit with fixed options: non-zero stock, sorted
    ''' by code, base price.
    ''' </summary>
    Private Sub PrikZaliha(ByVal sender As Object, ByVal e As EventArgs)
        Dim ZalZem As DaNe = DaNe.Ne
        IzvMater.ZalihaTek("E", txtSifOe.Text.Trim, "", "", "", "", "", "", Podreduvanje.PoSifra, KojaZaliha.NeNula, DaNe.Da, ZalZem, _
            "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, KojaCena.Osnovna, DaNe.Ne, DaNe.Da, DaNe.Ne, "6", DaNe.Da, _
            "", "", "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, GrupirajPo.PoNisto, _
            "", "", "", "", "", "", "", DaNe.Ne, "", "", "", "", "")
    End Sub


#Region "AkciiZaPrenosNaStavki"

    ''' <summary>
    ''' Taking lines from another document is allowed only for a new, defined document; existing or
    ''' undefined documents get a message. Afterwards focus goes to the grid on success and to the
    ''' org unit on failure.
    ''' </summary>
    Private Sub cmdPrevz_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPrevz.Click
        If MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
            Msg.Por("prevznovdok")
        ElseIf MojDokr.SostObj = SostDataObj.Nedefiniran Then
            Msg.Por("zapnovdok")
        ElseIf PrevzOdDok(False) Then
            Me.ActiveControl = txtSifArt
        Else
            Me.ActiveControl = txtSifOe
        End If
    End Sub

#End Region

    Private Sub SrediGridPolinjaAktivni()

        If optKBO.Checked Then
            lstStavki.PoleSetSirina("kolic", 90)
            lstStavki.PoleSetReadOnly("kolic", False)
            lstStavki.PoleSetSirina("baznac", 90)
            lstStavki.PoleSetReadOnly("baznac", False)
            lstStavki.PoleSetSirina("procoz", 50)
            lstStavki.PoleSetReadOnly("procoz", False)
            lstStavki.PoleSetSirina("edodobr", 0)
            lstStavki.PoleSetReadOnly("edodobr", True)
            lstStavki.PoleSetSirina("odobrneto", 100)
            lstStavki.PoleSetReadOnly("odobrneto", True)
            lstStavki.PoleSetSirina("odobrbruto", 100)
            lstStavki.PoleSetReadOnly("odobrbruto", True)
        ElseIf optKE.Checked Then
            lstStavki.PoleSetSirina("kolic", 100)
            lstStavki.PoleSetReadOnly("kolic", False)
            lstStavki.PoleSetSirina("baznac", 0)
            lstStavki.PoleSetReadOnly("baznac", True)
            lstStavki.PoleSetSirina("procoz", 0)
            lstStavki.PoleSetReadOnly("procoz", True)
            lstStavki.PoleSetSirina("edodobr", 90)
            lstStavki.PoleSetReadOnly("edodobr", False)
            lstStavki.PoleSetSirina("odobrneto", 100)
            lstStavki.PoleSetReadOnly("odobrneto", True)
            lstStavki.PoleSetSirina("odobrbruto", 100)
            lstStavki.PoleSetReadOnly("odobrbruto", True)
        ElseIf optI.Checked Then
            lstStavki.PoleSetSirina("kolic", 0)
            lstStavki.PoleSetReadOnly("kolic", True)
            lstStavki.PoleSetSirina("baznac", 0)
            lstStavki.PoleSetReadOnly("baznac", True)
            lstStavki.PoleSetSirina("procoz", 0)
            lstStavki.PoleSetReadOnly("procoz", True)
            lstStavki.PoleSetSirina("edodobr", 100)
            lstStavki.PoleSetReadOnly("edodobr", False)
            lstStavki.PoleSetSirina("odobrneto", 100)
            lstStavki.PoleSetReadOnly("odobrneto", True)
            lstStavki.PoleSetSirina("odobrbruto", 100)
            lstStavki.PoleSetReadOnly("odobrbruto", True)
        End If

    End Sub

    ''' <summary>
    ''' Maps the stored mode text to a button; an empty or unknown value selects KBO.
    ''' </summary>
    Private Sub StiklNacinPresm()
        Dim wNacinPresm As String = lbltxtNacinPresm.Text.Trim
        If wNacinPresm = "KBO" Then
            optKBO.Checked = True
        ElseIf wNacinPresm = "KE" Then
            optKE.Checked = True
        ElseIf wNacinPresm = "I" Then
            optI.Checked = True
        Else
            optKBO.Checked = True
        End If
    End Sub

    Private Sub opt_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optKBO.CheckedChanged, optKE.CheckedChanged, optI.CheckedChanged
        If optI.Checked = True Or optKE.Checked = True Then
            grboxFilterArtikli.Hide()
            txtProcentRabat.Enabled = False
            IscisitBaznaCenaOdGrid()
            IscisitProcentOdGrid()
        Else
            grboxFilterArtikli.Show()
            txtProcentRabat.Enabled = True
        End If

        If optI.Checked = True Then IscisitKolicinaOdGrid()
        NajdiPrikNacinPresm()
    End Sub
    Private Sub NajdiPrikNacinPresm()

        Dim wnacinPresm As String = ""
        If optKBO.Checked Then
            wnacinPresm = "KBO"
        ElseIf optKE.Checked Then
            wnacinPresm = "KE"
        ElseIf optI.Checked Then
            wnacinPresm = "I"
            IscisitKolicinaOdGrid()
        End If
        lbltxtNacinPresm.Text = wnacinPresm
        MojDokr.NacinPresm = wnacinPresm
        PresmCelGrid()
    End Sub


    ''' <summary>
    ''' Any stored value other than "D" selects approval.
    ''' </summary>
    Private Sub StiklZadolzDali()

        Dim wZadolzDali As String = lblTxtZadolzDali.Text.Trim
        If wZadolzDali = "D" Then optZadolz.Checked = True Else optOdobr.Checked = True
    End Sub

    Private Sub optZO_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optZadolz.CheckedChanged, optOdobr.CheckedChanged
        NajdiPrikZadolzDali()
    End Sub
    ''' <summary>
    ''' Approval is stored as "O" and debit as "D"; every change recalculates the grid.
    ''' </summary>
    Private Sub NajdiPrikZadolzDali()
        Dim wZadolzDali As String = ""
        If optZadolz.Checked Then
            wZadolzDali = "D"
        Else
            wZadolzDali = "O"
        End If
        lblTxtZadolzDali.Text = wZadolzDali
        MojDokr.ZadolzDali = wZadolzDali
        PresmCelGrid()
    End Sub


    ''' <summary>
    ''' "D" means entered prices already include tax, "N" means they are net; CistoPresmParamRed
    ''' splits the amount accordingly.
    ''' </summary>
    Private Sub chDanNacinPresm_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chDanNacinPresm.CheckedChanged
        Dim wDanNacPres As String = "D"
        If chDanNacinPresm.Checked = False Then wDanNacPres = "N"

        MojDokr.DanNacinPresm = wDanNacPres
        PresmCelGrid()
    End Sub
    Private Sub chImaDanok_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chImaDanok.CheckedChanged
        NajdiImaDanok()
    End Sub
    Private Sub NajdiImaDanok()
        Dim ImaDanok As String = "D"
        If chImaDanok.Checked = False Then ImaDanok = "N"

        MojDokr.ImaDanok = ImaDanok
        PresmCelGrid()
    End Sub

    ''' <summary>
    ''' Recalculates rows 1..BrojNaRedici from their cells, then refreshes the grid display and the
    ''' total. An empty grid returns before the refresh.
    ''' </summary>
    Private Sub PresmCelGrid()
        Dim PoslRed As Integer = lstStavki.BrojNaRedici()
        If PoslRed <= 0 Then Exit Sub
        Dim i As Integer
        For i = 1 To PoslRed
            PresmParamRed(i)
        Next
        lstStavki.OsveziOdLista()
        PrikSumi()
    End Sub

    ''' <summary>
    ''' Recalculates the row being edited from the editor controls instead of the grid cells, so it
    ''' sees values that are not yet committed.
    ''' </summary>
    Private Sub PresmParamTekRed()
        Dim SifTekArt As String = txtSifArt.Text.Trim
        If SifTekArt = "" Then Exit Sub
        Dim wKolic As Decimal = Konv.TxtVoDec(txtKolic.Text)
        Dim wBaznaCena As Decimal = Konv.TxtVoDec(txtBaznaCena.Text)
        Dim wProcentOd As Decimal = Konv.TxtVoDec(txtProcOz.Text)
        Dim wEdOdobr As Decimal = Konv.TxtVoDec(txtEdOdobr.Text)
        Dim wPOsn As Decimal = Konv.TxtVoDec(txtPOsnOdArt.Text)
        Dim wOdobrNeto, wOdobrPOsn, wOdobrBruto As Decimal

        CistoPresmParamRed(wKolic, wBaznaCena, wProcentOd, wEdOdobr, wPOsn, _
                    wOdobrNeto, wOdobrPOsn, wOdobrBruto)
        txtOdobrNeto.Text = wOdobrNeto.ToString
        txtPOsn.Text = wOdobrPOsn.ToString
        txtOdobrBruto.Text = wOdobrBruto.ToString
    End Sub

    ''' <summary>
    ''' Recalculates one stored row. Reading a row outside the grid's range throws and is treated
    ''' like an empty row. It uses the hidden article-rate column posnodart, not posn, so switching
    ''' tax on restores the article's rate.
    ''' </summary>
    Private Sub PresmParamRed(ByVal wRed As Integer)
        Dim SifTekArt As String
        Try
            SifTekArt = lstStavki.Pole("sifart", wRed)
            SifTekArt = SifTekArt.Trim
            If SifTekArt = "" Then Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try
        Dim wKolic As Decimal = Konv.TxtVoDec(lstStavki.Pole("kolic", wRed))
        Dim wBaznaCena As Decimal = Konv.TxtVoDec(lstStavki.Pole("baznac", wRed))
        Dim wProcentOd As Decimal = Konv.TxtVoDec(lstStavki.Pole("procoz", wRed))
        Dim wEdOdobr As Decimal = Konv.TxtVoDec(lstStavki.Pole("edodobr", wRed))
        Dim wPOsn As Decimal = Konv.TxtVoDec(lstStavki.Pole("posnodart", wRed))
        Dim wOdobrNeto, wOdobrPOsn, wOdobrBruto As Decimal

        CistoPresmParamRed(wKolic, wBaznaCena, wProcentOd, wEdOdobr, wPOsn, _
                    wOdobrNeto, wOdobrPOsn, wOdobrBruto)
        With lstStavki
            .Stavi("odobrneto", wRed, wOdobrNeto.ToString)
            .Stavi("posn", wRed, wOdobrPOsn.ToString)
            .Stavi("odobrbruto", wRed, wOdobrBruto.ToString)
        End With


    End Sub
    Private Sub CistoPresmParamRed(ByVal wKolic As Decimal, ByVal wBaznaCena As Decimal, _
             ByVal wProcOZ As Decimal, ByVal wEdODobr As Decimal, ByVal wPOsnOdArt As Decimal, _
             ByRef wOdobrNeto As Decimal, ByRef wOdobrPOsn As Decimal, ByRef wOdobrBruto As Decimal)

        Dim wNacinPresm As String = MojDokr.NacinPresm.Trim
        Dim wVK As Decimal = 0
        If wNacinPresm = "KBO" Then
            wVK = wKolic * wBaznaCena * wProcOZ / 100
        ElseIf wNacinPresm = "KE" Then
            wVK = wKolic * wEdODobr
        ElseIf wNacinPresm = "I" Then
            wVK = wEdODobr
        End If
        wVK = (Math.Abs(wVK)) * MojDokr.Znak

        Dim tmo1, tmo2 As Decimal
        If MojDokr.DanNacinPresm = "N" Then
            tmo1 = wVK
            tmo2 = wVK * (1 + wPOsnOdArt / 100)
        Else
            ' Prices that include tax are split backwards: 118 at rate 18 gives net 100 and gross
            ' 118.
            tmo1 = wVK / (1 + wPOsnOdArt / 100)
            tmo2 = wVK
        End If

        tmo1 = Math.Round(tmo1, 4)
        tmo2 = Math.Round(tmo2, 4)

        ' Without tax, the applied rate is 0 and gross equals net, even when prices were entered
        ' with tax.
        If MojDokr.ImaDanok = "N" Then
            wOdobrNeto = tmo1
            wOdobrPOsn = 0
            wOdobrBruto = tmo1
        Else
            wOdobrNeto = tmo1
            wOdobrPOsn = wPOsnOdArt
            wOdobrBruto = tmo2
        End If
    End Sub

    ''' <summary>
    ''' Fills the object combo for a partner whose ImaObj is "D" from SP_PregledKObjekti; code "0"
    ''' entries are listed but not counted. A nonzero return code or an exception empties the list.
    ''' Without counted objects, the document object is cleared and the combo is hidden; if it has
    ''' focus, a Tab is sent first so that focus does not stay on a hidden control.
    ''' </summary>
    Private Sub ZemiListaObjIDrugo(ByVal SifKup As String, ByVal SifObj As String, Optional ByVal DrugKomint As Boolean = True)
        Dim komin As New BazaKomint
        Dim wIzmGreska As Greski = Nothing
        Dim imaObjekti As Int32 = 0
        Dim wImaObjekt As String

        lstObj.BrisiCelaLista()
        If komin.Podigni(SifKup, PodigniOpcii.Postoecki, wIzmGreska) Then
            With komin
                wImaObjekt = .ImaObj
            End With
        Else
            wImaObjekt = "N"
        End If

        If wImaObjekt = "D" Then
            Dim KodObjekt As String
            Dim ImeObj As String
            Dim cmdObjekt As New SqlClient.SqlCommand
            Dim cmdTextObjekt As String = "SP_PregledKObjekti"
            Dim DrRobnOtp As SqlClient.SqlDataReader = Nothing

            Dim PopGreska As Boolean
            Try
                With cmdObjekt
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = cmdTextObjekt
                    .Connection = cn
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", SifKup))
                    .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                    .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                    DrRobnOtp = .ExecuteReader
                    Do While DrRobnOtp.Read
                        KodObjekt = DrRobnOtp.Item("Sifra_Obj").ToString
                        ImeObj = DrRobnOtp.Item("ImeObj").ToString
                        lstObj.Dodaj(KodObjekt, ImeObj)
                        If KodObjekt <> "0" Then imaObjekti += 1
                    Loop
                    DrRobnOtp.Close()
                    ' The return value is set only after the reader is closed.
                    If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                        PopGreska = True
                    Else
                        PopGreska = False
                    End If
                    If PopGreska Then
                        ' The document's current object is selected again when it is present in
                        ' the newly loaded list.
                        lstObj.OdberiZapis(SifObj, False)
                    Else
                        lstObj.BrisiCelaLista()
                        imaObjekti = 0
                    End If
                End With
            Catch ex As Exception
                PopGreska = False
                System.Windows.Forms.MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
                If Not DrRobnOtp Is Nothing AndAlso Not DrRobnOtp.IsClosed Then DrRobnOtp.Close()
            End Try

        End If

        If imaObjekti > 0 Then
            MojDokr.Sifra_Obj = lstObj.SelektiranaSifra()
            lstObj.Visible = True
            lblSifra_Obj.Visible = True
        Else

            MojDokr.Sifra_Obj = ""
            If Me.ActiveControl Is lstObj Then SendKeys.Send(vbTab)
            lstObj.Visible = False
            lblSifra_Obj.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Loads articles moved for the partner (and object, subgroup, group, brand and article range)
    ''' between the two dates. Each row with a positive quantity is either added to the summed
    ''' totals or appended as a new line. The lines reach the grid by storing them in MojDokr and
    ''' calling MojDokr_DodeliOdObj; if the procedure returns an error, the original lines are
    ''' restored.
    ''' </summary>
    Private Sub ZemiListaArtikliZaPrikaz()
        Dim cmdTekDrPat As New SqlClient.SqlCommand
        Dim DrRobnOtp As SqlClient.SqlDataReader = Nothing
        Dim StaroStavki() As BazaDokrOdobr.StaOdobr

        StaroStavki = MojDokr.StavkiOdobr
        resetirajZbirnoKolicCena()
        Dim NazSP_Art As String = ""
        ' Sifra_Za "2" uses the purchase variant, which also filters by org unit and reads
        ' ProcOsn/TekNabC; every other value uses sp_Art_TopLista with no org-unit filter.
        If MojDokr.Sifra_Za = "2" Then   ' za nabavki
            NazSP_Art = "sp_Art_TopLista_Nabavki"
        ElseIf MojDokr.Sifra_Za = "1" Then
            NazSP_Art = "sp_Art_TopLista"
        Else
            NazSP_Art = "sp_Art_TopLista"
        End If
        Dim Greska As Boolean

        Try
            With cmdTekDrPat
                .CommandType = CommandType.StoredProcedure
                .CommandText = NazSP_Art
                .Connection = cn
                .Parameters.Clear()
                If MojDokr.Sifra_Za = "2" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", txtSifOe.Text))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", System.DBNull.Value))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", IIf(txtSifra_kup.Text = "", DBNull.Value, txtSifra_kup.Text)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", IIf(txtSifra_kup.Text = "", DBNull.Value, txtSifra_kup.Text)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", IIf(Konv.ObjVoInt(lstObj.SelektiranaSifra) = 0, DBNull.Value, Konv.TxtVoInt(lstObj.SelektiranaSifra))))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", txtOd.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", txtDo.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", IIf(txtPodg.Text = "", DBNull.Value, txtPodg.Text)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", IIf(txtGr.Text = "", DBNull.Value, txtGr.Text)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", IIf(txtBrend.Text = "", DBNull.Value, Konv.ObjVoInt(txtBrend.Text))))
                .Parameters.Add(New SqlClient.SqlParameter("@RazbijSostav", "N"))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", IIf((Not txtSifArtOd.Text.Trim = ""), txtSifArtOd.Text, DBNull.Value)))
                ' A single "from" article without a "to" article searches that one code: from 100
                ' and an empty to gives 100..100; both empty pass DBNull.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", IIf((Not txtSifArtOd.Text.Trim = "") And txtSifArtDo.Text = "", txtSifArtOd.Text, IIf(Not txtSifArtDo.Text = "", txtSifArtDo.Text, DBNull.Value))))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                DrRobnOtp = .ExecuteReader
                ' The return value is set only after the reader is closed, so it is checked there.
                Greska = True


                Dim PoslTransId As Int32 = 0
                Dim Kolicina As Decimal
                Dim CenaSoRab As Decimal
                Dim StaraDol As Integer = 0
                If StaroStavki Is Nothing Then
                    StaraDol = 0
                Else
                    StaraDol = StaroStavki.Length
                End If
                ' The header discount is copied to the current row's percentage editor; new lines
                ' take it through ProcOz below.
                If txtProcentRabat.Text.Trim <> "" Then txtProcOz.Text = txtProcentRabat.Text
                If Greska Then
                    Do While DrRobnOtp.Read
                        Kolicina = Konv.ObjVoDec(DrRobnOtp("Kolicina"))
                        If Kolicina > 0 Then
                            PoslTransId += 1
                            If chBoxZbirno.Checked AndAlso Not txtPodg.Text.Trim = "" Then
                                ' Summed mode adds up quantities, but each row replaces the price,
                                ' so zbCena ends as the per-unit price of the last row read.
                                ' Example: 590 over 5 units gives 118 when prices include tax, or
                                ' 100 after dividing by 1.18 at rate 18.
                                zbKolic += Konv.ObjVoDec(DrRobnOtp("Kolicina"))
                                CenaSoRab = Konv.ObjVoDec(DrRobnOtp("Vr_SoRabat"))

                                If chDanNacinPresm.Checked Then
                                    CenaSoRab = Math.Round(CenaSoRab / Konv.ObjVoDec(DrRobnOtp("Kolicina")), 2)
                                Else
                                    CenaSoRab = Math.Round(CenaSoRab / Konv.ObjVoDec(DrRobnOtp("Kolicina")) / (1 + Konv.ObjVoDec(DrRobnOtp("Proc_Osn")) / 100), 2)
                                End If

                                zbCena = CenaSoRab
                            Else
                                ' New lines are placed after the existing ones at index StaraDol +
                                ' PoslTransId, and the array grows by one for each row accepted.
                                ReDim Preserve StaroStavki(StaraDol + PoslTransId)
                                With StaroStavki(StaraDol + PoslTransId)
                                    .STRbr = StaraDol + PoslTransId
                                    .Sifra_Art = Konv.ObjVoStr(DrRobnOtp("Sifra_Art"))
                                    .ImeArt = Konv.ObjVoStr(DrRobnOtp("ImeArt"))
                                    .EdMera = Konv.ObjVoStr(DrRobnOtp("EdMera"))
                                    .Kolic = Konv.ObjVoDec(DrRobnOtp("Kolicina"))
                                    If Not MojDokr.Sifra_Za = "2" Then
                                        ' za servisni
                                        .POsn = Konv.ObjVoDec(DrRobnOtp("Proc_Osn"))
                                        .POsnOdArt = Konv.ObjVoDec(DrRobnOtp("Proc_Osn"))
                                        CenaSoRab = Konv.ObjVoDec(DrRobnOtp("Vr_SoRabat"))
                                        If chDanNacinPresm.Checked Then
                                            ' With tax-inclusive prices, the unit price gets tax
                                            ' added: 500 over 5 units at rate 18 gives 118.00;
                                            ' otherwise it is 100.00.
                                            CenaSoRab = Math.Round((CenaSoRab / .Kolic * (1 + .POsn / 100)), 2)
                                        Else
                                            CenaSoRab = Math.Round((CenaSoRab / .Kolic), 2)
                                        End If
                                        .BaznaCena = CenaSoRab
                                        .Sifra_Tar = Konv.ObjVoStr(DrRobnOtp("Sifra_Tar"))
                                    Else
                                        .POsn = Konv.ObjVoDec(DrRobnOtp("ProcOsn"))
                                        .POsnOdArt = Konv.ObjVoDec(DrRobnOtp("ProcOsn"))
                                        If chDanNacinPresm.Checked Then
                                            .BaznaCena = Konv.ObjVoDec(DrRobnOtp("TekNabC"))
                                        Else
                                            ' In purchase mode the current purchase price is used
                                            ' directly with tax-inclusive prices, or reduced by
                                            ' the rate otherwise (118 at 18% gives 100.00).
                                            .BaznaCena = Math.Round(Konv.ObjVoDec(DrRobnOtp("TekNabC")) / (1 + .POsn / 100), 2)
                                        End If
                                        .Sifra_Tar = ""
                                    End If
                                    .ProcOz = Konv.TxtVoDec(txtProcentRabat.Text)
                                End With
                            End If
                        End If
                    Loop

                    DrRobnOtp.Close()
                    If Convert.ToInt32(.Parameters("@Greska").Value) <> 0 Then
                        Greska = False
                        StaroStavki = MojDokr.StavkiOdobr
                        resetirajZbirnoKolicCena()
                    End If
                End If
            End With
            ' Summed mode does not change the document's lines; it only shows the totals, which
            ' SpecDodPolinja later copies into a row.
            If chBoxZbirno.Checked = False Then
                MojDokr.StavkiOdobr = StaroStavki
                MojDokr_DodeliOdObj()
            Else
                lblZbirnoInfo.Text = "Kol:" & zbKolic & " Cen:" & zbCena
            End If

        Catch ex As Exception
            Greska = False
            System.Windows.Forms.MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
            If Not DrRobnOtp Is Nothing AndAlso Not DrRobnOtp.IsClosed Then DrRobnOtp.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Runs the article pick only once org unit and type are set, then hides the filter from
    ''' tabbing and moves focus to the grid.
    ''' </summary>
    Private Sub cmdPrevzArtikli_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPrevzArtikli.Click
        If Not txtSifOe.Text.Trim = "" AndAlso Not txtSifDok.Text.Trim = "" Then
            ZemiListaArtikliZaPrikaz()
            ControlsPrikTabStop(False)
            Me.ActiveControl = txtSifArt
        End If
    End Sub
    ''' <summary>
    ''' Walks the filled rows and stops at the first article whose division differs from the
    ''' previous one, naming both articles in the message. Example: divisions 3, 3, 5 fail at the
    ''' third row. A final division of 0 or less, or a grid with no articles, outputs an empty
    ''' division.
    ''' </summary>
    Private Function IstaDivizija(ByRef wDivizOut As String) As Boolean
        Dim wSifArt, PrevoAr As String
        Dim PrevaDiv, TekDiv As Integer
        PrevaDiv = -1
        Dim i As Integer
        With lstStavki
            For i = 1 To .BrojNaRedici
                wSifArt = .Pole("sifart", i).Trim
                If wSifArt <> "" Then
                    TekDiv = UnvMater.DivizArt(wSifArt)
                    If PrevaDiv <> -1 AndAlso TekDiv <> PrevaDiv Then
                        Msg.Por("artrazldiv", PrevoAr & ", " & wSifArt)
                        Return False
                    End If
                    PrevoAr = wSifArt
                    PrevaDiv = TekDiv
                End If
            Next
        End With
        If PrevaDiv <= 0 Then wDivizOut = "" Else wDivizOut = PrevaDiv.ToString
        Return True
    End Function

    ''' <summary>
    ''' Reloads the object list after any non-empty partner entry; DrKomint is False when the code
    ''' is the same as on entry (bBeseSifraKup).
    ''' </summary>
    Private Sub txtSifra_kup_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtSifra_kup.Validated
        MojDokr.Sifra_Kup = txtSifra_kup.Text
        Dim SifraKU As String = MojDokr.Sifra_Kup.Trim
        If SifraKU <> "" Then
            Dim DrKomint As Boolean = True
            If SifraKU = bBeseSifraKup Then DrKomint = False
            ZemiListaObjIDrugo(txtSifra_kup.Text, MojDokr.Sifra_Obj, DrKomint)
        End If

    End Sub

    ''' <summary>
    ''' Selected code 0 (or a non-numeric code) is stored as no object.
    ''' </summary>
    Private Sub lstObj_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles lstObj.Validated
        If Konv.TxtVoInt(lstObj.SelektiranaSifra) <> 0 Then
            MojDokr.Sifra_Obj = lstObj.SelektiranaSifra()
        Else
            MojDokr.Sifra_Obj = ""
        End If
    End Sub

#Region "PrevemiOdDrugDok"
    ''' <summary>
    ''' Asks for org unit, type and number, all of which must be positive. The type's Dali_Accru
    ''' flag chooses between a summed document (BazaDokrZb) and an ordinary one (BazaDokr). The
    ''' header is copied into MojDokr, and its lines are converted into approval lines only while
    ''' MojDokr is new; MojDokr.Stavki is cleared afterwards.
    ''' </summary>
    Private Function PrevzOdDok(ByVal OdDrugaBaza As Boolean) As Boolean
        Dim Sif_Oe, Sif_Dok, Brojka As String
        Dim Greska As Greski
        Dim DokTek As New BazaDokr
        Dim ZbirenTek As New BazaDokrZb

        If Not Izbor.Opcii("prevz-dok", "OrgEd", Sif_Oe, "OrgEd", 3, "tipdok", Sif_Dok, "TipDok", 3, "prevz-dok-broj", Brojka, 8) Then
            Msg.Por("neizbra")
            Return False
        ElseIf Konv.TxtVoInt(Brojka) <= 0 OrElse Konv.TxtVoInt(Sif_Oe) <= 0 OrElse Konv.TxtVoInt(Sif_Dok) <= 0 Then
            Msg.Por("neispbrdok")
            Return False
        End If

        Dim JaNajdoTip As Boolean = False
        Dim GreskaTip As Greski
        Dim TipDokTek As BazaTipDok
        Dim Stavki() As Stavr

        ' With OdDrugaBaza True neither source document is loaded, so JaNajdoTip stays False and
        ' the copy uses an empty BazaDokr.
        If Not OdDrugaBaza Then
            TipDokTek = New BazaTipDok
            With TipDokTek
                If TipDokTek.Podigni(Sif_Dok, PodigniOpcii.Postoecki, GreskaTip) Then
                    If .Dali_Accru = "D" Then JaNajdoTip = True
                End If
            End With

            If JaNajdoTip Then
                If Not ZbirenTek.Podigni(Sif_Oe, Sif_Dok, Brojka, PodigniOpcii.Postoecki, Greska) Then
                    Msg.Por(resPor.GetStrRob("zbirdoknepostoi"), UnvFormat.OeDokBroj(Sif_Oe, Sif_Dok, Brojka))
                    Return False
                End If
            Else
                If Not DokTek.Podigni(Sif_Oe, Sif_Dok, Brojka, "", "", PodigniOpcii.Postoecki, Greska) Then
                    Msg.Por(resPor.GetStrRob("doknepost"), UnvFormat.OeDokBroj(Sif_Oe, Sif_Dok, Brojka))
                    Return False
                End If
            End If
        End If
        If JaNajdoTip Then
            With MojDokr
                .Identif_Br = ZbirenTek.Identif_Br
                .Sifra_Kup = ZbirenTek.Sifra_Kup
                .Toc200 = 0
                .Kto = ZbirenTek.Kto
                .Sifra_Pat = ZbirenTek.Sifra_Pat
                .Kasa = 0
                ' The summed document's lines are loaded separately into Stavki and passed through
                ' MojDokr.Stavki for conversion below.
                BazaDokrZb.PodigniStavkiStavr(ZbirenTek.Sifra_oe, ZbirenTek.Sifra_dok, ZbirenTek.Broj_Dok, Stavki)
                MojDokr.Stavki = Stavki

            End With
        Else
            MojDokr.KopirajOdDrugObj(DokTek, True, True, True, False, False, False, "D", True, False)
        End If
        ' The document date is set to today's date whichever source was used.
        MojDokr.DenesenDatumStavi()
        If MojDokr.SostObj = SostDataObj.DefiniranNov Then
            KopirajStavkiVoStavkiOdbr(MojDokr.Stavki)
        End If

        MojDokr.Stavki = Nothing
        txtSifra_kup.Text = MojDokr.Sifra_Kup
        Me.ActiveControl = txtSifArt
        Return True
    End Function
#End Region
    ''' <summary>
    ''' Converts ordinary document lines into approval lines. The base price is the document price
    ''' less its discount, e.g. 200 with 10% gives 180. It is then moved to the form's price basis:
    ''' tax is added (180 at 18% gives 212.40) or removed when the source line's tax flag differs
    ''' from chDanNacinPresm. Finally the grid is refilled.
    ''' </summary>
    Private Sub KopirajStavkiVoStavkiOdbr(ByVal stavki() As Stavr)
        Dim i, StaraDol As Integer
        Dim wDokCena As Decimal
        Dim StaroStavki() As BazaDokrOdobr.StaOdobr
        StaroStavki = MojDokr.StavkiOdobr

        For i = 0 To stavki.Length - 1
            ' Line i is written to index StaraDol + i of the array taken from StavkiOdobr, which
            ' grows with ReDim Preserve.
            ReDim Preserve StaroStavki(StaraDol + i)
            With StaroStavki(StaraDol + i)
                .STRbr = StaraDol + i
                .Sifra_Art = stavki(i).STSifra_Art
                .ImeArt = stavki(i).STImeArt
                .EdMera = stavki(i).STEdMera
                .Kolic = stavki(i).STKolic
                .POsn = stavki(i).STPOsn
                .POsnOdArt = stavki(i).STPOsn
                wDokCena = stavki(i).STDokCena * (1 - stavki(i).STUces / 100)
                If chDanNacinPresm.Checked AndAlso stavki(i).STDanDokCena = "N" Then
                    wDokCena = Math.Round(wDokCena * (1 + stavki(i).STPOsn / 100), 2)
                ElseIf Not chDanNacinPresm.Checked AndAlso stavki(i).STDanDokCena = "D" Then
                    wDokCena = Math.Round(wDokCena / (1 + stavki(i).STPOsn / 100), 2)
                End If
                .BaznaCena = wDokCena
                .ProcOz = Konv.TxtVoDec(txtProcentRabat.Text)
                .Sifra_Tar = stavki(i).STPTar
            End With
        Next
        MojDokr.StavkiOdobr = StaroStavki
        MojDokr_DodeliOdObj()

    End Sub

    Private Sub txtSifOe_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOe.Enter
    End Sub
    ''' <summary>
    ''' The three Iscisit* helpers write "0" into one column of every row without recalculating;
    ''' their callers recalculate afterwards through NajdiPrikNacinPresm.
    ''' </summary>
    Private Sub IscisitKolicinaOdGrid()
        Dim PoslRed As Integer = lstStavki.BrojNaRedici()
        Dim i As Integer
        For i = 1 To PoslRed
            lstStavki.Stavi("kolic", i, "0")
        Next
    End Sub
    Private Sub IscisitBaznaCenaOdGrid()
        Dim PoslRed As Integer = lstStavki.BrojNaRedici()
        Dim i As Integer
        For i = 1 To PoslRed
            lstStavki.Stavi("baznac", i, "0")
        Next
    End Sub
    Private Sub IscisitProcentOdGrid()
        Dim PoslRed As Integer = lstStavki.BrojNaRedici()
        Dim i As Integer
        For i = 1 To PoslRed
            lstStavki.Stavi("procoz", i, "0")
        Next
    End Sub
    ''' <summary>
    ''' Summed mode requires a subgroup; checking it without one shows a prompt and unchecks the
    ''' box. That raises this handler again, and the second run resets the totals and the info
    ''' label.
    ''' </summary>
    Private Sub chBoxZbirno_Checked(ByVal sender As Object, ByVal e As EventArgs) Handles chBoxZbirno.CheckedChanged
        Dim check As Boolean = True
        If txtPodg.Text.Trim = "" AndAlso chBoxZbirno.Checked = check Then
            Msg.Por("", resTek.GetStrRob("vnesi") + " " + resTek.GetStrRob("Podgrupa"))
            chBoxZbirno.Checked = False

        End If
        If chBoxZbirno.Checked Then
            lblZbirnoInfo.BackColor = Color.Orange
        Else
            lblZbirnoInfo.BackColor = System.Drawing.Color.FromArgb(214, 214, 231)
            lblZbirnoInfo.Text = ""
            resetirajZbirnoKolicCena()
        End If
    End Sub
    Private Sub resetirajZbirnoKolicCena()
        zbKolic = 0
        zbCena = 0
        lblZbirnoInfo.Text = ""
    End Sub
    ''' <summary>
    ''' Partner code captured when the field is entered, so txtSifra_kup_Validated can tell whether
    ''' it changed.
    ''' </summary>
    Private bBeseSifraKup As String
    Private Sub txtSifra_kup_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles txtSifra_kup.Enter
        bBeseSifraKup = txtSifra_kup.Text
    End Sub
    Private Function OdrSmestiCena() As Boolean
        Dim RabatProc, FaktVr, AdaosProc As Decimal
        Dim FaktVal As String
        Dim JaNajdoCena As Boolean = False
        If Not UKPresm.CenaNajdi(txtSifArt.Text, txtSifra_kup.Text, txtDatDok.Value, FaktVr, RabatProc, FaktVal, AdaosProc) Then
            If optKE.Checked Then
                txtEdOdobr.Text = "0"
            ElseIf optKBO.Checked Then
                txtBaznaCena.Text = "0"
            End If
            JaNajdoCena = False


        Else
            Dim ncen As Decimal

            If FaktVal = "N" Then ncen = FaktVr * (1 + AdaosProc / 100) Else ncen = FaktVr
            ncen = Math.Round(ncen * (1 - RabatProc / 100), 4)
            If optKE.Checked Then
                txtEdOdobr.Text = ncen.ToString
            ElseIf optKBO.Checked Then
                txtBaznaCena.Text = ncen.ToString
            End If
            JaNajdoCena = True
        End If
        Return JaNajdoCena
    End Function
End Class
