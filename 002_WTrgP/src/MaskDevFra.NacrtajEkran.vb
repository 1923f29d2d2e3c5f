' Builds the entry screen of MaskDevFra. The field initializers create the header labels and input
' controls, the line-entry controls and a set of settings read through TekParam.ZemiStr, and
' NacrtajEkran then lays them out. The header fields are placed inside grboxOsn between NovGroup
' and ZavrsiGroup. After the group come four buttons at fixed positions, the three OpstTextMultBox
' controls and pnlStavki, which is prepared by NazadStavki and OtvoriLista. The form width and
' wSirPnl grow step by step as settings equal "D" or "2", and every widening is applied before the
' panel is set up.
Imports System.Windows.Forms
Imports WTrgP.Tabeli
Partial Public Class MaskDevFra
    Inherits MaskOpst

    ''' <summary>
    ''' Starts at 930 and grows with the settings. The constructor adds 215 when DaliPelveLin is
    ''' "D", NacrtajEkran adds 140 when DaliVoIzjava is "D", and it adds 70 or 60 when
    ''' PovRabatiVoGrid is "2". With all three on, the value becomes 930 + 215 + 140 + 70 = 1355.
    ''' </summary>
    Private wSirPnl As Int32 = 930

    Private MapArtIma As Boolean = False
    Private bTekSmatUsl As String = "M"
    Private bZaokrSumaDok As Int32 = 2
    Private bZaokrSumaDokDen As Int32 = 0
    Private bZaokrStavkaDok As Int32 = 6

    Private KonfSirPakuv As Int32 = 50

    Private bTekFaktor As decimal = 0
    Private bTekRokKontrDali As String = ""
    Private bTekTezina As Decimal = 0
    Private bTekKomerc As Decimal = 0

    ''' <summary>
    ''' Initializers like this one run once for each form instance, after the base constructor call
    ''' and before the rest of New. Each setting therefore holds the TekParam value from the moment
    ''' the form was created.
    ''' </summary>
    Private PrikTezStavka As String = TekParam.ZemiStr("dok_prik_tez")

    Private KojaFirma As String = TekParam.KojaFirma.Trim
    Private DivOdPatZaAzur As String = ""

    Public CeniKomintTend As String = TekParam.ZemiStr("ceni_komint_dog")
    Public SegaCeniKomintTend As Boolean = False
    Public PakuvMaska As String = TekParam.ZemiStr("pakuv_maska")
    Public bSifraDenar As String = TekParam.ZemiStr("sifradenar")
    Public PakuvDec As String = TekParam.ZemiStr("pakuv_dec")
    Public MnoziPakuvTez As String = TekParam.ZemiStr("mnozipakuvtez")
    Public KomercMnoziNeto As String = TekParam.ZemiStr("komerc_mnozi_neto")
    Private bPredlKojaCena As String = TekParam.ZemiStr("fixc_devizna")

    Private bDaliSwift As String = TekParam.ZemiStr("dev_fra_sfwift")
    Private bDaliPaleti As String = TekParam.ZemiStr("dali_paleti")
    Private PrevzRealNar As String = TekParam.ZemiStr("prevz_real_nar")
    Private PrevzOdRabNVoDF As String = TekParam.ZemiStr("PrevzOdRabNVoDF")

    Private DaliDivizii As String = TekParam.ZemiStr("dalidivizii").Trim
    Public TendCeniTipd As String = TekParam.ZemiStr("tend_ceni_tipd").Trim
    ''' <summary>
    ''' Built from TendCeniTipd by splitting on commas, and it depends on the line above being
    ''' initialized first. A value with no comma gives a one-element array.
    ''' </summary>
    Public acTendCeniTipd() As String = TendCeniTipd.Split(",")
    Private MozeC0Izlez As String = TekParam.ZemiStr("moze_c0_izl")
    Private DopDokDevFakt As String = TekParam.ZemiStr("dopdok_devfakt")
    Private DaliVoIzjava As String = TekParam.ZemiStr("dalivoizjava")

    Private bFakt_Stil As String = TekParam.ZemiStr("Fakt_Stil")

    Private resMat As ResN = ResNasi.ResMatDaj
    Public WithEvents SlobTekst As New OpstTextMultBox("D")
    Public WithEvents SlobTekstG As New OpstTextMultBox("G")
    Public WithEvents SlobTekstUsl As New OpstTextMultBox("U")

    Private bGridAktiven As Boolean = False
    Public bGledajStavki As Boolean = False
    Private GreskaProv As New ErrorProvider
    Private lblSifOE As New Label
    Private lblImeOrg As New Label
    Private lblSifDok As New Label
    Private lblImeDok As New Label
    Private lblBrDok As New Label
    Private lblSifKup As New Label
    Private lblImeKup As New Label
    Private lblBrDevF As New Label
    Private lblBrNal As New Label
    Private lblKto As New Label
    Private lblImeKto As New Label
    Private lblSifKom As New Label
    Private lblDatDok As New Label
    Private lblRok As New Label
    Private lblIznos As New Label
    Private lblDatDosp As New Label
    Private lblStorno As New Label
    Private lblOpis As New Label
    Private lblECD As New Label
    Private lblVozilo As New Label
    Private lblKoleti As New Label
    Private lblPaleti As New Label
    Private lblBruto As New Label
    Private lblNeto As New Label
    Private lblSifVal As New Label
    Private lblImeVal As New Label
    Private lblKurs As New Label
    Private lblSifNal As New Label
    Private lblImeNal As New Label
    Private lblIznPrevoz As New Label
    Private lblSifPat As New Label
    Private lblImePat As New Label
    Private lblIspratnica As New Label
    Private lblKojaSmetka As New Label
    Private lblSwift As New Label

    ''' <summary>
    ''' Field initializers run in declaration order. The description label and GreskaProv passed
    ''' here must therefore be declared above this line, or the TugaSifra would receive Nothing. The
    ''' same holds for every TugaSifra below and the text box or label it is given.
    ''' </summary>
    Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv)
    Private WithEvents txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
    Private WithEvents txtSifNal As New TugaSifra("TipNal", 3, lblImeNal, GreskaProv)
    Private WithEvents txtBrDevF As New NumTextBox(True)
    Private WithEvents txtBrNal As New NumTextBox(True)
    Private WithEvents txtStorno As New StrTextBox(1, "DN", False, GreskaProv)
    Private lblDatum_dosp As New Label
    Private WithEvents txtDatum_dosp As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtSifKup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv)
    Private WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, Nothing)
    Private WithEvents txtRok As New NumTextBox(True)
    Private WithEvents txtDatDok As New DatumTextBox
    Private WithEvents txtDatDosp As New DatumTextBox
    Private WithEvents txtSifVal As New TugaSifra("KrsLista", 3, lblImeVal, GreskaProv)
    Private WithEvents txtKurs As New NumTextBox
    Private WithEvents txtOpis As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtECD As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtVozilo As New OpstTextBox
    Private WithEvents txtKoleti As New NumTextBox
    Private WithEvents txtPaleti As New NumTextBox
    Private WithEvents txtBruto As New NumTextBox
    Private WithEvents txtNeto As New NumTextBox
    Private WithEvents txtIznPrevoz As New NumTextBox
    Private WithEvents txtSifraPat As New TugaSifra("Patnici", lblImePat, Nothing, True)
    Private lblGenUces As New Label
    Private WithEvents txtGenUces As New NumTextBox
    Private WithEvents txtIspratnica As New OpstTextBox
    Private lblKojaSmetkaOpis As New Label
    Public WithEvents txtKojaSmetka As New TugaSifra("BankSmetki", 1, lblKojaSmetkaOpis, True, GreskaProv, True)
    Public WithEvents txtSwift As New OpstTextBox
    Private lblSoDanok As New Label
    Public WithEvents chkSoDanok As New OpstCheckBox
    Private lblDenLogo As New Label
    Public WithEvents chkDenLogo As New OpstCheckBox

    Private grboxOsn As New GroupBox
    Private WithEvents cmdRealNar As New Button
    Private WithEvents cmdPrevzNar As New Button
    Private WithEvents cmdPrevzRabN As New Button
    Private txtImeArt As New OpstTextBox
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    Private WithEvents txtPakuv As New NumTextBox("+0")
    Private WithEvents txtKolic As New NumTextBox
    Private WithEvents txtPaletiSta As New NumTextBox("+0")
    Private WithEvents txtEdM As New OpstTextBox
    Private WithEvents txtDevCena As New NumTextBox
    Private WithEvents txtPCena As New NumTextBox
    Private WithEvents txtUces As New NumTextBox
    Private WithEvents txtSifTar As New OpstTextBox
    Private WithEvents txtPOsn As New NumTextBox
    Private WithEvents txtPloviTekSost As New OpstTextBox
    Private WithEvents txtPloviTekCena As New OpstTextBox
    Private WithEvents txtPloviImeMat As New OpstTextBox
    Private WithEvents txtPloviKontrSer As New OpstTextBox
    Private WithEvents txtPloviTez As New OpstTextBox
    Private WithEvents txtPloviUsl As New OpstTextBox
    Private WithEvents txtAltKolic As New NumTextBox
    Private txtImeDobav As New OpstTextBox
    Private WithEvents txtDobav As New TugaSifra("Komint", 6, txtImeDobav, Nothing)
    Private lblImeBoja As New OpstTextBox
    Private lblImeVel As New OpstTextBox
    Private WithEvents txtSifBoja As New TugaSifra("Boja", 4, lblImeBoja, Nothing)
    Private WithEvents txtSifVel As New TugaSifra("Velicina", 4, lblImeVel, Nothing)
    Private WithEvents txtVoIzjava As New StrTextBox(1, "ND", False, Nothing)

    Private lblParitet As New Label
    Private WithEvents txtParitet As New OpstTextBox
    ''Dodatni stavki

    Private grboxDodStavki As New GroupBox
    Private lblSifTar As New Label
    Private lblImeTar As New Label
    Private WithEvents txtDSifTar As New TugaSifra("Tarifi", 3, lblImeTar, Nothing)
    Private WithEvents lblDDvProc As New Label
    Private WithEvents lblDPOsn As New Label
    Private lblpDevVr As New Label
    Private lblDevVr As New Label
    Private lblpDenarVr As New Label
    Private lblDenarVr As New Label
    Private lblpTekSost As New Label
    Private lblTekSost As New Label
    Private lblpTekCena As New Label
    Private lblTekCena As New Label
    Private lblpTezEd As New Label
    Private lblTezEd As New Label
    Private lblpTezVkupno As New Label
    Private lblTezVkupno As New Label
    Private lblTenderska As New Label
    Private pnlStavki As New System.Windows.Forms.Panel
    Private lblObj As New System.Windows.Forms.Label
    Private WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.ImePaSifra)
    Private WithEvents txtEdmSto As New StrTextBox(1, "BN ", False, Nothing)
    Private WithEvents cmdPrevz As New Button
    ''' <summary>
    ''' The value is trimmed, so a setting of only spaces counts as empty. Any non-empty value adds
    ''' the klient row in NacrtajEkran.
    ''' </summary>
    Private VnesKlientVoDokOdOE As String = TekParam.ZemiStr("VnesKlientVoDokOdOE").Trim
    Private lblSifKlient As New Label
    Private lblImeKlient As New Label
    Private WithEvents txtSifKlient As New TugaSifra("Klienti", 6, lblImeKlient, GreskaProv)
    Private WithEvents txtRabat2 As New NumTextBox(True)
    Private PovRabatiVoGrid As String = ""
    Private rabati3 As String = ""
    Private OrgEd As New BazaOrgEd


    Public Sub New(ByVal LokObj As BazaDevFra, ByVal AktMoznost As String)
        ' MyBase.New has to be the first statement. This class's field initializers run right
        ' after it, so wSirPnl is already 930 when the check below adds to it.
        MyBase.New(LokObj, True, AktMoznost)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Stores the passed object in MojDevFra after InitializeComponent has run.
        MojDevFra = LokObj
        'Add any initialization after the InitializeComponent() call

        If TekParam.DaliPelveLin = "D" Then
            ' Adds 215 to the panel width here, while NacrtajEkran adds 230 to the form width
            ' under the same DaliPelveLin check.
            wSirPnl = wSirPnl + 215
        End If
    End Sub

    ''' <summary>
    ''' Lays out the whole screen in a fixed order: base form setup, size growth, the header group,
    ''' buttons, the free-text boxes, then the lines panel. Controls added later sit above earlier
    ''' ones in Me.Controls.
    ''' </summary>
    Protected Overloads Overrides Sub NacrtajEkran()
        Dim ToolTip1 As New ToolTip()
        Me.GreskaProv.ContainerControl = Me

        ' Runs before the size changes below, which add to whatever Width and Height this base
        ' setup leaves.
        MyBase.OpstiPodatociForma("meni-devkalk", 550, TekProm.fontTekNum, 9)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        ' Width grows in steps: 250 here, 230 when DaliPelveLin is "D", 140 when DaliVoIzjava is
        ' "D", and 70 or 60 when PovRabatiVoGrid is "2". With every option on, the form ends up
        ' 250 + 230 + 140 + 70 = 690 wider than the base setup left it.
        Me.Width = Me.Width + 250
        Me.Height = Me.Height + 70


        If TekParam.DaliPelveLin = "D" Then
            Me.Width = Me.Width + 230
        End If


        If DaliVoIzjava.Trim = "D" Then
            Me.Width = Me.Width + 140
            wSirPnl = wSirPnl + 140
        End If


        ' Every DodPole call from here to ZavrsiGroup(600) places its label and control into
        ' grboxOsn, in the order the calls appear.
        MyBase.NovGroup(grboxOsn)
        MyBase.DodPoleOpis("m-SifOE", 3, lblSifOE, txtSifOE, lblImeOrg, 30)
        MyBase.DodPoleOpis("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 30)
        MyBase.DodPole("m-brdok", 6, lblBrDevF, txtBrDevF)
        MyBase.DodPoleDesno("m-datdok", 8, lblDatDok, txtDatDok)
        MyBase.NadoluTekMe(0.1)

        MyBase.DodPoleOpis("mp-Sifra_kup", 6, lblSifKup, txtSifKup, lblImeKup, 12)
        ' The label grows by 20 and moves up by 10, so it stays centered on its old row. A
        ' TextAlign of 16 is ContentAlignment.MiddleLeft, which keeps a wrapped customer name
        ' vertically centered.
        lblImeKup.Height += 20
        lblImeKup.Location = New System.Drawing.Point(lblImeKup.Location.X, lblImeKup.Location.Y - 10)
        lblImeKup.TextAlign = 16

        MyBase.DodPoleDesnoOpis("m-komercskr", 3, lblSifPat, txtSifraPat, lblImePat, 15)
        MyBase.DodPole("m-obj", 30, lblObj, lstObj)
        ' The klient row is inserted only for a non-empty VnesKlientVoDokOdOE, and VidliviKlient
        ' runs right after it is added.
        If VnesKlientVoDokOdOE <> "" Then
            MyBase.DodPoleOpis("m-klient", 6, lblSifKlient, txtSifKlient, lblImeKlient, 10)
            VidliviKlient()
        End If
        MyBase.DodPoleOpis("m-val", 3, lblSifVal, txtSifVal, lblImeVal, 8)
        lblImeVal.AutoSize = False
        MyBase.DodPoleDesno("m-kurs", 6, lblKurs, txtKurs)
        ' The transport amount is placed here when the swift setting is not "D", and in the swift
        ' block further down when it is. This way it is added exactly once either way. txtGenUces
        ' is placed only in this branch.
        If bDaliSwift <> "D" Then
            MyBase.DodPole("mp-Uces", 5, lblGenUces, txtGenUces)
            MyBase.DodPoleDesno("m-prevoz1", 8, lblIznPrevoz, txtIznPrevoz)
        End If

        ' Unlike lblImeKup, this label grows by 14 but moves up by 10. Its top rises 10 pixels and
        ' its bottom drops only 4.
        MyBase.DodPoleOpis("mp-Kto", 5, lblKto, txtKto, lblImeKto, 13)
        lblImeKto.AutoSize = False
        lblImeKto.Height += 14
        lblImeKto.Location = New System.Drawing.Point(lblImeKto.Location.X, lblImeKto.Location.Y - 10)
        lblImeKto.TextAlign = 16
        MyBase.DodPoleDesno("m-paritet", 11, lblParitet, txtParitet)
        MyBase.DodPole("mp-Rok", 4, lblRok, txtRok)

        MyBase.DodPoleDesno("mp-Datum_dosp", 8, lblDatum_dosp, txtDatum_dosp)

        MyBase.DodPole("mp-vozilo", 13, lblVozilo, txtVozilo)

        MyBase.DodPoleDesno("mp-Ispratnica", 9, lblIspratnica, txtIspratnica)
        MyBase.DodPole("m-opis", 30, lblOpis, txtOpis)
        MyBase.DodPole("m-ecd", 30, lblECD, txtECD)
        MyBase.DodPole("mp-koleti", 8, lblKoleti, txtKoleti)

        MyBase.DodPoleDesno("mp-paleti", 8, lblPaleti, txtPaleti)
        MyBase.DodPole("mp-bruto", 7, lblBruto, txtBruto)
        MyBase.DodPoleDesno("mp-neto", 6, lblNeto, txtNeto)


        MyBase.NadoluTekMe(0.1)

        ' The buttons use fixed coordinates at x 650, at y 180, 230, 350 and 400. They are added
        ' straight to the form, outside grboxOsn. TabStop is False, so tabbing through the header
        ' fields skips them.
        With cmdPrevzNar
            .Location = New System.Drawing.Point(650, 180)
            .Size = New System.Drawing.Size(120, 35)
            .Text = resTek.GetStrRob("cmd_oddevnar")
            .TabStop = False
            .BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            .FlatStyle = System.Windows.Forms.FlatStyle.Flat
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        Me.Controls.Add(cmdPrevzNar)

        With cmdPrevzRabN
            .Location = New System.Drawing.Point(650, 230)
            .Size = New System.Drawing.Size(120, 35)
            .Text = resTek.GetStrRob("cmd-odrabnal")
            .TabStop = False
            .BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            .FlatStyle = System.Windows.Forms.FlatStyle.Flat
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        ' cmdPrevzRabN is always configured but only added to the form when PrevzOdRabNVoDF is
        ' "D". When it is not added, the button stays off the screen.
        If PrevzOdRabNVoDF = "D" Then
            Me.Controls.Add(cmdPrevzRabN)
        End If


        With cmdRealNar
            .Location = New System.Drawing.Point(650, 350)
            .Size = New System.Drawing.Size(120, 35)
            .Text = resTek.GetStrRob("cmd-real-nar") & " (F9)"
            .TabStop = False
            .BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            .FlatStyle = System.Windows.Forms.FlatStyle.Flat
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        ' The same applies to cmdRealNar: its label advertises F9, but the button is only on the
        ' form when PrevzRealNar is "D".
        If PrevzRealNar = "D" Then
            Me.Controls.Add(cmdRealNar)
        End If

        With cmdPrevz
            .Location = New System.Drawing.Point(650, 400)
            .Size = New System.Drawing.Size(120, 35)
            .Text = resTek.GetStrRob("cmd-prevz")
            .TabStop = False
            .BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            .FlatStyle = System.Windows.Forms.FlatStyle.Flat
            .TextAlign = ContentAlignment.MiddleCenter
        End With

        ' cmdPrevz has no condition and is always added.
        Me.Controls.Add(cmdPrevz)


        ' This block runs only on the swift layout. It adds the swift field and the transport
        ' amount, which the earlier branch skipped.
        If bDaliSwift = "D" Then
            MyBase.DodPole("m-swift", 10, lblSwift, txtSwift)
            MyBase.DodPoleDesno("m-prevoz1", 8, lblIznPrevoz, txtIznPrevoz)

        End If

        ' The account-choice field appears when PovekeSmetki is "D" or "K". On the swift layout it
        ' goes to the right, and its description label gets a fixed width of 100 because AutoSize
        ' is turned off.
        If TekParam.PovekeSmetki = "D" OrElse TekParam.PovekeSmetki = "K" Then
            If bDaliSwift = "D" Then
                MyBase.DodPoleDesnoOpis("m-kojasmetka", 2, lblKojaSmetka, txtKojaSmetka, lblKojaSmetkaOpis, 10)
                lblKojaSmetkaOpis.AutoSize = False
                lblKojaSmetkaOpis.Width = 100
            Else
                MyBase.DodPoleOpis("m-kojasmetka", 2, lblKojaSmetka, txtKojaSmetka, lblKojaSmetkaOpis, 10)
            End If
        End If

        MyBase.DodPole("mp-presm-danok", 2, lblSoDanok, chkSoDanok)
        MyBase.DodPoleDesno("m-denlogo", 2, lblDenLogo, chkDenLogo)

        ' This closes grboxOsn. Everything added after this point goes onto the form itself.
        MyBase.ZavrsiGroup(600)

        ' The three free-text boxes are positioned through their Lok helpers with False before
        ' they are added to the form.
        SlobTekstLokG(False)
        SlobTekstLok(False)
        Me.Controls.Add(SlobTekstG)
        Me.Controls.Add(SlobTekst)


        SlobTekstLokUsl(False)
        Me.Controls.Add(SlobTekstUsl)


        ' This is set on the organizational unit, document type and number fields only.
        txtSifOE.DelOdKluc = True
        txtSifDok.DelOdKluc = True
        txtBrDevF.DelOdKluc = True
        lblImeDok.AutoSize = False
        lblImeNal.AutoSize = False

        ' This setting is read when the screen is drawn rather than in a field initializer. Its
        ' width effect is applied just below, before the panel is built.
        PovRabatiVoGrid = TekParam.ZemiStr("PovRabatiVoGrid")

        ' The "2" setting widens the form and wSirPnl by the same amount: 70 when DaliPelveLin is
        ' also "D", otherwise 60.
        If PovRabatiVoGrid = "2" And TekParam.DaliPelveLin = "D" Then
            wSirPnl = wSirPnl + 70
            Me.Width = Me.Width + 70
        ElseIf PovRabatiVoGrid = "2" Then
            wSirPnl = wSirPnl + 60
            Me.Width = Me.Width + 60
        End If

        ' By this point wSirPnl and Me.Width hold their final values for this layout. NazadStavki
        ' and then OtvoriLista run only after every widening above has been applied.
        NazadStavki()

        OtvoriLista(pnlStavki)

        Me.Controls.Add(pnlStavki)


        PostaviNumParam()
        PostaviLatFontovi()
        ' ForsEnabled is set on txtDatDok only after the lines panel and the number and font
        ' settings are in place.
        txtDatDok.ForsEnabled = True

        ' The group is shifted up by 20 pixels only after all its fields are placed, so the rows
        ' inside it keep their relative positions.
        grboxOsn.Top -= 20

        ' EscapeZatvoriForma is set to False as the last step of the layout.
        EscapeZatvoriForma = False
    End Sub

End Class
