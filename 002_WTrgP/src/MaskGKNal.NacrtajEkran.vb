Imports WTrgP.Konv

''' <summary>
''' Ekranot na nalogot za glavna kniga: glava (vid, broj i datum na nalogot), lista na stavki
''' (konto, datum i broj na dokument, org. edinica, divizija, komintent, komercijalist, rok,
''' dolzi/pobaruva, opis i skrieni koloni za devizi, danoci, id-a i oznaki) i, pod nea, lista za
''' zatvoranje na otvorenite dokumenti na komintentot. Sekoja stavka se zapisuva koga se napusta
''' redot (SrvGlk.AzStavka); nalogot se kreira so prvata zapisana stavka.
''' </summary>
Partial Public Class MaskGKNal
    Inherits MaskOpst

#Region " Parametri "

    ''' <summary>
    ''' Parametrite na nalogot za glavna kniga; se citaat pred crtanjeto, bidejki sirinite na
    ''' kolonite zavisat od nih.
    ''' </summary>
    Private Sub ZemiParametri()
        MojDefOe = TekParam.ZemiStr("glk_def_oe_anf")
        GlkNalogF11 = TekParam.ZemiStr("glk_nalog_f11")
        GlkDanMaska = TekParam.ZemiStr("GlkDanMaska")
        GlkPopolniRed = TekParam.ZemiStr("GlkPopolniRed")
        GlkDevKoloni = TekParam.ZemiStr("GlkDevKoloni")
        GlkPreduprMesGod = TekParam.ZemiStr("GlkPreduprMesGod")
        GlkSekogasBrDok = TekParam.ZemiStr("GlkSekogasBrDok")
        bGlkDaliPat = TekParam.ZemiStr("GlkDaliPat")
        bGlkOdmaKupKontr = TekParam.ZemiStr("GlkOdmaKupKontr")
        bProvBrojDokGLK = TekParam.ZemiStr("ProvBrojDokGLK")
        bGLKPredlKurs = TekParam.ZemiStr("GLKPredlKurs")
        bFiscOdKtoPobar = TekParam.ZemiStr("FiscOdKtoPobar").Trim
        bDivizSpecGrid = TekParam.ZemiStr("DivizSpecGrid")
        StaviPatVoDokKup = TekParam.ZemiStr("StaviPatVoDokKup")
        bDaliDivizii = TekParam.ZemiStr("dalidivizii")
        bZaokrDevVoDen = TekParam.ZemiInt("zaokr_dev_vo_den")
        bProcOdobr = Convert.ToDecimal(TekParam.ZemiDouble("ProcOdob"))
        ' Kontata za koi zatvoranjeto e vo edna org. edinica koga ZatvFinEdnaOE e "S".
        bAnalZatvFinEdnaOE = TekParam.ZemiStr("AnalZatvFinEdnaOE").Split(","c)
        ' Site divizii, za raspredelbata na iznosot po divizii (DivizSpec "D" ili "T").
        If TekParam.DivizSpec = "D" OrElse TekParam.DivizSpec = "T" Then bacSiteDiv = BazaDivizii.PodigniSiteDivizii()
        If bacSiteDiv Is Nothing Then ReDim bacSiteDiv(-1)
    End Sub

#End Region

#Region " NacrtajEkran "

    Protected Overrides Sub NacrtajEkran()
        ZemiParametri()

        Dim fNum As New Font(TekProm.fontTekNum, 10)
        Dim fTek As New Font(TekProm.fontTek, 10)
        Dim fMal As New Font(TekProm.fontTekNum, 9)

        NapraviKontroli()

        ' Deviznite koloni se vidlivi samo so GlkDevKoloni "D"; formata se siri za nivnata sirina.
        If GlkDevKoloni = "D" Then ZgolSirDev = 270 Else ZgolSirDev = 0
        SirinaForma = 1010 + ZgolSirDev

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-gk", VisinaForma, TekProm.fontTekNum, 9, SirinaForma)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        ' ---- glava na nalogot
        NovGroup(grboxOsn)
        DodPoleOpis("m-SifNal", 3, lblSifNal, txtSifNal, lblImeNal, 25)
        DodPole("m-brnal", 6, lblBrNal, txtBrNal)
        DodPoleDesno("datum", 10, lblDatum, txtDatum)
        ZavrsiGroup(520)

        txtDolzi.PostaviFormat(2, 2, 1000000000, bIznosFormat)
        txtPobar.PostaviFormat(2, 2, 1000000000, bIznosFormat)
        txtDolziDev.PostaviFormat(2, 2, 1000000000)
        txtPobarDev.PostaviFormat(2, 2, 1000000000)
        txtDanok1.PostaviFormat(2, 2, 1000000000)
        txtDanok2.PostaviFormat(2, 2, 1000000000)
        txtDanokNeOdb.PostaviFormat(2, 2, 1000000000)
        txtRok.PostaviFormat(0, 0, 9999, bRokFormat)
        txtKurs.PostaviFormat(4, 6, 1000000000, bKursFormat)

        NacrtajDodStavki(fMal)
        NacrtajKopcinja(fMal)

        ' ---- stavki na nalogot
        For Each Pole As Control In New Control() {txtKto, txtSifraOE, txtSifraDiv, txtSifraKup, txtSifPat, txtRok, txtBrDok, _
                                                   txtDolzi, txtPobar, txtKojaVal, txtKurs, txtDolziDev, txtPobarDev}
            Pole.Font = fNum
        Next
        txtImeKup.Font = fTek
        txtOpis.Font = fTek

        Dim SirDiv As Integer = 0, SirPat As Integer = 0, SirDev As Integer = 0
        If bDaliDivizii = "D" Then SirDiv = 35
        If bGlkDaliPat = "D" Then SirPat = 35
        If GlkDevKoloni = "D" Then SirDev = 1

        lstStavki = New NasLstEd("gstav", 5, grboxOsn.Top + grboxOsn.Height + grboxDodStavki.Height + 10, SirinaForma - 30, 250, Nothing, True, fNum, fTek)
        With lstStavki
            .PocniCrtanje()
            .SpecFontKoloni = True
            .DodajKolona("kto", resTek.GetStrRob("m-kto"), txtKto, 70, False, AddressOf ProvKto_Izlez)
            .DodajKolona("datdok", resTek.GetStrRob("m-datdok"), txtDatDok, 80, False, AddressOf ProvDatDok)
            .DodajKolona("sifoe", resTek.GetStrRob("m-oe"), txtSifraOE, 35, False, AddressOf ProvOE)
            .DodajKolona("div", ImeKolona("p-divizija"), txtSifraDiv, SirDiv, SirDiv = 0, AddressOf ProvDiv)
            .DodajKolona("sifkup", resTek.GetStrRob("komint"), txtSifraKup, 60, False, AddressOf ProvKup)
            .DodajKolona("imekup", resTek.GetStrRob("m-ime"), txtImeKup, 130, True, Nothing)
            .DodajKolona("pat", ImeKolona("p-komerc"), txtSifPat, SirPat, SirPat = 0, AddressOf ProvPat)
            .DodajKolona("rok", resTek.GetStrRob("m-rok"), txtRok, 35, False, AddressOf ProvRok)
            .DodajKolona("brdok", resTek.GetStrRob("m-brdok"), txtBrDok, 90, False, AddressOf ProvBrDok)
            .DodajKolona("dolzi", resTek.GetStrRob("m-dolzi"), txtDolzi, 95, False, AddressOf ProvDolzi)
            .DodajKolona("pobar", resTek.GetStrRob("m-pobar"), txtPobar, 95, False, AddressOf ProvPobar)
            .DodajKolona("opis", resTek.GetStrRob("m-opis"), txtOpis, 170, False, AddressOf ProvOpis)
            .DodajKolona("kojaval", resTek.GetStrRob("m-val"), txtKojaVal, 40 * SirDev, SirDev = 0, AddressOf KojaVal_Izlez)
            .DodajKolona("kurs", resTek.GetStrRob("m-kurs"), txtKurs, 60 * SirDev, SirDev = 0, AddressOf Kurs_Izlez)
            .DodajKolona("dolzidev", resTek.GetStrRob("m-dolzi-dev"), txtDolziDev, 85 * SirDev, SirDev = 0, AddressOf DolziDev_Izlez)
            .DodajKolona("pobardev", resTek.GetStrRob("m-pobar-dev"), txtPobarDev, 85 * SirDev, SirDev = 0, AddressOf PobarDev_Izlez)
            ' Danocite se vnesuvaat vo danocnata maska (F7); ostanatite skrieni koloni gi nosat
            ' id-ata na stavkata, oznakata za promena i serijaliziranite raspredelbi.
            .DodajKolona("danok1", resTek.GetStrRob("m-danok1"), txtDanok1, 0, True, AddressOf ProvDanok1)
            .DodajKolona("danok2", resTek.GetStrRob("m-danok2"), txtDanok2, 0, True, AddressOf ProvDanok2)
            .DodajKolona("danneodb", resTek.GetStrRob("m-danneodb"), txtDanokNeOdb, 0, True, AddressOf ProvDanokNeOdb)
            .DodajKolona("gstid", "", txtGStID, 0, True, Nothing)
            .DodajKolona("anid", "", txtAnID, 0, True, Nothing)
            .DodajKolona("sost", "", txtSostSt, 0, True, Nothing)
            .DodajKolona("odavt", "", txtOdAvt, 0, True, Nothing)
            .DodajKolona("divb", "", txtDivB, 0, True, Nothing)
            .DodajKolona("finelem", "", txtFinElem, 0, True, Nothing)
            .DodajKolona("finkluc", "", txtFinKluc, 0, True, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            .Pocni()
        End With
        Me.Controls.AddRange(New Control() {lstStavki, txtKto, txtDatDok, txtDatDok.DatumBox, txtSifraOE, txtSifraDiv, txtSifraKup, txtImeKup, _
                                            txtSifPat, txtRok, txtBrDok, txtDolzi, txtPobar, txtOpis, txtKojaVal, txtKurs, txtDolziDev, _
                                            txtPobarDev, txtDanok1, txtDanok2, txtDanokNeOdb, txtGStID, txtAnID, txtSostSt, txtOdAvt, _
                                            txtDivB, txtFinElem, txtFinKluc})

        NacrtajZbirovi(fMal)

        ' ---- zatvoranje na otvorenite stavki (DodajHandleriGlavni se povikuva odtamu)
        NacrtajZatvStavki()
        DodajHandleriOstanati()

        txtSifNal.DelOdKluc = True
        txtBrNal.DelOdKluc = True
    End Sub

    ''' <summary>
    ''' Gi pravi site kontroli na ekranot; poleto za ime sto TugaSifra go polni mora da postoi pred
    ''' nea.
    ''' </summary>
    Private Sub NapraviKontroli()
        GreskaProv = New ErrorProvider
        grboxOsn = New GroupBox
        grboxDodStavki = New GroupBox
        lblSifNal = New Label : lblImeNal = New Label : lblBrNal = New Label : lblDatum = New Label
        txtSifNal = New TugaSifra("TipNal", 3, lblImeNal, GreskaProv)
        txtBrNal = New NumTextBox(True)
        txtDatum = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

        txtImeKto = New Label : txtImeOE = New Label : lblImeDiv = New Label : lblImePat = New Label
        lblImeKto = New Label : lblImeOE = New Label : lblImeKup = New Label : lbltxtImeKup = New Label
        lblImeDivGore = New Label : lblDevIznos = New Label : lbltxtDevIznos = New Label
        txtImeKup = New OpstTextBox

        txtKto = New TugaSifra("Anal", 10, txtImeKto, Nothing)
        txtDatDok = New OpstTextDatum(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtSifraOE = New TugaSifra("OrgEd", 3, txtImeOE, Nothing)
        txtSifraDiv = New TugaSifra("Divizii", lblImeDiv, Nothing, True)
        txtSifraKup = New TugaSifra("Komint", 6, txtImeKup, Nothing)
        txtSifPat = New TugaSifra("Patnici", lblImePat, Nothing, True)
        txtRok = New NumTextBox(True)
        txtBrDok = New OpstTextBox
        txtDolzi = New NumTextBox(HorizontalAlignment.Right, "+-")
        txtPobar = New NumTextBox(HorizontalAlignment.Right, "+-")
        txtOpis = New OpstTextBox
        txtKojaVal = New OpstTextBox
        txtKurs = New NumTextBox(HorizontalAlignment.Right, "0+")
        txtDolziDev = New NumTextBox(HorizontalAlignment.Right, "+-")
        txtPobarDev = New NumTextBox(HorizontalAlignment.Right, "+-")
        txtDanok1 = New NumTextBox(HorizontalAlignment.Right, "+-")
        txtDanok2 = New NumTextBox(HorizontalAlignment.Right, "+-")
        txtDanokNeOdb = New NumTextBox(HorizontalAlignment.Right, "+-")
        txtGStID = New OpstTextBox : txtAnID = New OpstTextBox : txtSostSt = New OpstTextBox : txtOdAvt = New OpstTextBox
        txtDivB = New OpstTextBox : txtFinElem = New OpstTextBox : txtFinKluc = New OpstTextBox

        lblDolzi = New Label : lblPobar = New Label : lblZDolzi = New Label : lblZPobar = New Label
        lblImeSaldoD = New Label : lblImeSaldoP = New Label : lblSaldoD = New Label : lblSaldoP = New Label
        lblZbirStavki = New Label

        cmdVmetniRed = New Button : cmdPocNalog = New Button : cmdKrNalog = New Button
        lblOdiNaRed = New Label : txtOdiNaRed = New NumTextBox(True)
        lblPrikCelNalog = New LinkLabel : lblPrikSintNalog = New LinkLabel : lblPrikAnalNalog = New LinkLabel
        lblPrikKartica = New LinkLabel : lblPrikIOS = New LinkLabel : lblPrikSaldoZaKonto = New LinkLabel
        lblPecFisc = New LinkLabel : lblPecFisc2 = New LinkLabel

        ' Listata za zatvoranje (NacrtajZatvStavki).
        CtrlOk = New OpstTextBox : BrDok = New OpstTextBox : txtSifDivZatv = New OpstTextBox : DatDok = New OpstTextBox
        DatDosp = New OpstTextBox : IznDok = New OpstTextBox : IznNeZatv = New OpstTextBox
        IznZaZatv = New NumTextBox(HorizontalAlignment.Right, "+-")
        lblONeZatvIzn = New Label : lblNeZatvIzn = New Label

        PorakaCekajLokalna = New JaviPor(JaviPor.OpasNivo.Pregled, Me, JaviPor.JaviDodOpc.Nisto)
        IznZaZatv.PostaviFormat(2, 2, 1000000000)
    End Sub

    ''' <summary>
    ''' Desno od glavata: imeto na kontoto, org. edinicata, divizijata i komintentot na tekovnata
    ''' stavka i deviznot iznos.
    ''' </summary>
    Private Sub NacrtajDodStavki(ByVal fMal As Font)
        With grboxDodStavki
            .Location = New Point(grboxOsn.Left, grboxOsn.Top + grboxOsn.Height)
            .Size = New Size(SirinaForma - 30, 62)
            .Font = fMal
        End With
        StaviLabela(lblImeKto, resTek.GetStrRob("m-kto"), 8, 14, 60)
        StaviLabela(txtImeKto, "", 70, 14, 260)
        StaviLabela(lblImeOE, resTek.GetStrRob("m-oe"), 340, 14, 60)
        StaviLabela(txtImeOE, "", 400, 14, 200)
        StaviLabela(lblImeDivGore, ImeKolona("p-divizija"), 610, 14, 80)
        StaviLabela(lblImeDiv, "", 690, 14, 200)
        StaviLabela(lblImeKup, resTek.GetStrRob("komint"), 8, 36, 60)
        StaviLabela(lbltxtImeKup, "", 70, 36, 260)
        StaviLabela(lblImePat, "", 340, 36, 260)
        StaviLabela(lblDevIznos, resTek.GetStrRob("m-val"), 610, 36, 80)
        StaviLabela(lbltxtDevIznos, "", 690, 36, 200)
        Me.Controls.Add(grboxDodStavki)
    End Sub

    ''' <summary>
    ''' Naslov za kolona ili labela: drugoto ime od AltIm koga go ima (oznaceno so "#nekod#", kako vo
    ''' NacrtajZatvStavki), inaku tekstot od resursite.
    ''' </summary>
    Private Function ImeKolona(ByVal Kluc As String) As String
        Dim pom As String = AltIm.NajdiOpcImeMaska(Kluc)
        If InStr(pom, "#nekod#") > 0 Then Return Replace(pom, "#nekod#", "")
        Return resTek.GetStrRob(Kluc)
    End Function

    Private Sub StaviLabela(ByVal lbl As Label, ByVal Tekst As String, ByVal x As Integer, ByVal y As Integer, ByVal Sirina As Integer)
        lbl.Location = New Point(x, y)
        lbl.Size = New Size(Sirina, 18)
        lbl.Text = Tekst
        grboxDodStavki.Controls.Add(lbl)
    End Sub

    ''' <summary>
    ''' Kopcinjata za dvizenje niz nalogot i vrskite kon izvestaite, desno od glavata.
    ''' </summary>
    Private Sub NacrtajKopcinja(ByVal fMal As Font)
        Dim x As Integer = grboxOsn.Left + grboxOsn.Width + 10
        Dim y As Integer = grboxOsn.Top + 8

        StaviKopce(cmdPocNalog, "|<", x, y)
        StaviKopce(cmdKrNalog, ">|", x + 45, y)
        StaviKopce(cmdVmetniRed, resTek.GetStrRob("cmd-vmetni-red"), x + 90, y)
        cmdVmetniRed.Width = 90
        lblOdiNaRed.Location = New Point(x, y + 32)
        lblOdiNaRed.Size = New Size(80, 18)
        lblOdiNaRed.Text = resTek.GetStrRob("odi-na-stavka")
        txtOdiNaRed.Location = New Point(x + 85, y + 30)
        txtOdiNaRed.Size = New Size(50, 20)
        Me.Controls.AddRange(New Control() {lblOdiNaRed, txtOdiNaRed})

        x = x + 200
        StaviVrska(lblPrikCelNalog, "F11 " & resTek.GetStrRob("nalog"), x, y, fMal)
        StaviVrska(lblPrikSintNalog, "F4 " & resTek.GetStrRob("m-sint"), x, y + 18, fMal)
        StaviVrska(lblPrikAnalNalog, "F9 " & resTek.GetStrRob("p-nalog"), x, y + 36, fMal)
        StaviVrska(lblPrikKartica, "F5 " & resTek.GetStrRob("p-kart"), x + 130, y, fMal)
        StaviVrska(lblPrikIOS, "F10 " & resTek.GetStrRob("p-ios"), x + 130, y + 18, fMal)
        StaviVrska(lblPrikSaldoZaKonto, resTek.GetStrRob("m-prik_saldo"), x + 130, y + 36, fMal)
    End Sub

    Private Sub StaviKopce(ByVal cmd As Button, ByVal Tekst As String, ByVal x As Integer, ByVal y As Integer)
        cmd.Location = New Point(x, y)
        cmd.Size = New Size(40, 24)
        cmd.Text = Tekst
        cmd.TabStop = False
        Me.Controls.Add(cmd)
    End Sub

    Private Sub StaviVrska(ByVal lbl As LinkLabel, ByVal Tekst As String, ByVal x As Integer, ByVal y As Integer, ByVal fMal As Font)
        lbl.Location = New Point(x, y)
        lbl.AutoSize = True
        lbl.Text = Tekst
        lbl.Font = fMal
        lbl.TabStop = False
        Me.Controls.Add(lbl)
    End Sub

    ''' <summary>
    ''' Zbirot na dolzi i pobaruva na nalogot, saldoto i brojot na stavki, pod listata.
    ''' </summary>
    Private Sub NacrtajZbirovi(ByVal fMal As Font)
        Dim y As Integer = lstStavki.Top + lstStavki.Height + 8
        Dim x As Integer = lstStavki.Left
        Dim i As Integer = 0
        For Each lbl As Label In New Label() {lblZbirStavki, lblDolzi, lblZDolzi, lblPobar, lblZPobar, lblImeSaldoD, lblSaldoD, lblImeSaldoP, lblSaldoP}
            lbl.Location = New Point(x + i * 105, y)
            lbl.Size = New Size(100, 18)
            lbl.Font = fMal
            i += 1
        Next
        lblDolzi.Text = resTek.GetStrRob("m-dolzi")
        lblPobar.Text = resTek.GetStrRob("m-pobar")
        lblImeSaldoD.Text = resTek.GetStrRob("p-saldo") & " " & resTek.GetStrRob("m-dolzi")
        lblImeSaldoP.Text = resTek.GetStrRob("p-saldo") & " " & resTek.GetStrRob("m-pobar")
        For Each lbl As Label In New Label() {lblZDolzi, lblZPobar, lblSaldoD, lblSaldoP}
            lbl.TextAlign = ContentAlignment.MiddleRight
            lbl.BorderStyle = BorderStyle.FixedSingle
        Next
        Me.Controls.AddRange(New Control() {lblZbirStavki, lblDolzi, lblZDolzi, lblPobar, lblZPobar, lblImeSaldoD, lblSaldoD, lblImeSaldoP, lblSaldoP})
    End Sub

    ''' <summary>
    ''' Nastanite na kontrolite sto nemaat Handles (kontrolite se pravat tuka, a ne vo dizajnerot).
    ''' </summary>
    Private Sub DodajHandleriOstanati()
        AddHandler txtBrNal.Enter, AddressOf txtBrNal_Enter
        AddHandler txtBrNal.Validated, AddressOf txtBrNal_Validated
        AddHandler txtSifraOE.Enter, AddressOf txtSifraOE_Enter
        AddHandler txtSifraKup.ImamPrivrVrednost, AddressOf txtSifraKup_ImamVrednost
        AddHandler lblPrikSaldoZaKonto.Click, AddressOf lblPrikPrikSaldoZaKonto_Click
        AddHandler Me.KeyDown, AddressOf MaskGKNal_KeyDown
        AddHandler Me.Enter, AddressOf MaskGKNal_Enter
        AddHandler txtKojaVal.Enter, AddressOf Pole_Enter1
        AddHandler txtKurs.Enter, AddressOf Pole_Enter1
        AddHandler txtDolziDev.Enter, AddressOf Pole_Enter1
        AddHandler txtPobarDev.Enter, AddressOf Pole_Enter1
    End Sub

#End Region

#Region " Load, OdPocetok, DodeliOdObj "

    Protected Overrides Sub DrugoLoad()
        ' Stapkite na DDV vazecki na denesniot datum; promenata na datumot na nalogot gi menuva.
        BazaDDVStapki.VazeckiStapkiZaDatum(Today, ProcDDV1, ProcDDV2)
        txtDatum.Enabled = False
        Me.ActiveControl = txtSifNal
    End Sub

    Protected Overrides Sub OdPocetok()
        OslobTekNalogAkoIma()
        MojGKNal.Odnovo()
        MojGKNal_DodeliOdObj()
        If txtSifNal.Visible And txtSifNal.Enabled Then Me.ActiveControl = txtSifNal
    End Sub

    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven OrElse bGridZAktiven Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Glavata i stavkite na nalogot od objektot. Postoecki nalog vekje e kreiran, pa promenata na
    ''' datumot odi vo bazata (txtDatum_Validated).
    ''' </summary>
    Private Sub MojGKNal_DodeliOdObj() Handles MojGKNal.DodeliOdObj
        Dim i, MaxStav As Integer
        Dim wFinElem As String = ""

        txtSifNal.Text = MojGKNal.Sifra_Nal
        txtBrNal.Text = MojGKNal.Broj_Nal
        txtDatum.Value = MojGKNal.Datum_Nal
        bKreiranNalogot = (MojGKNal.SostObj = SostDataObj.DefiniranOdBaza)
        If MojGKNal.SostObj <> SostDataObj.Nedefiniran Then BazaDDVStapki.VazeckiStapkiZaDatum(MojGKNal.Datum_Nal, ProcDDV1, ProcDDV2)

        MojGstavUI = MojGKNal.StavkiUI
        MaxStav = -1
        If Not MojGstavUI Is Nothing Then MaxStav = UBound(MojGstavUI)

        bGledajStavki = False
        With lstStavki
            .PocniCrtanje()
            .BrisiLista()
            For i = 0 To MaxStav
                With MojGstavUI(i)
                    SerijalizirajFinElem(MojGstavUI(i), wFinElem)
                    lstStavki.DodajRedica(New String() {.sKto_Anal, .sDatum_Dok.ToShortDateString, .sSifra_OE, .sSifra_Div, .sSifra_Kup, _
                                                        .sImeKup, .sSifra_Pat, IntVoStr(.sRok), .sBrojDok, .sDolzi.ToString(bIznosFormat), _
                                                        .sPobaruva.ToString(bIznosFormat), .sOpis, .sKojaVal, .sKurs.ToString(bKursFormat), _
                                                        .sDev_Dolzi.ToString(bIznosFormat), .sDev_Pobaruva.ToString(bIznosFormat), _
                                                        .sDanok1.ToString(bIznosFormat), .sDanok2.ToString(bIznosFormat), _
                                                        .sDanokNeOdb.ToString(bIznosFormat), .sGStID.ToString, .sAnID.ToString, "", _
                                                        .sAvtKont, "", wFinElem, ""})
                End With
            Next
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            ' PocniBezFokus javuva VoNovaRedica za prviot red, pa toj gi podiga i negovite
            ' otvoreni stavki.
            bGledajStavki = True
            .PocniBezFokus()
        End With

        PresmZbirovi()
    End Sub

    ''' <summary>
    ''' Vo nov red urednicite ja nosat negovata sodrzina: se pamtat vrednostite sto Prov* gi
    ''' sporeduvaat, se citaat parametrite na kontoto i otvorenite stavki na stavkata.
    ''' </summary>
    Private Sub lstStavki_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstStavki.VoNovaRedica
        If Not bGledajStavki Then Exit Sub

        bBeseKto = txtKto.Text.Trim
        bBeseDatDok = txtDatDok.DatumBox.Value
        bBeseRok = TxtVoDec(txtRok.Text)
        bBeseBrDok = txtBrDok.Text.Trim
        bBeseOe = txtSifraOE.Text.Trim
        bBeseDiv = txtSifraDiv.Text.Trim
        bBeseKup = txtSifraKup.Text.Trim
        bBesePat = txtSifPat.Text
        bBeseDolzi = TxtVoDec(txtDolzi.Text)
        bBesePobar = TxtVoDec(txtPobar.Text)
        bBeseOpis = txtOpis.Text.Trim
        bBeseKojaVal = txtKojaVal.Text.Trim
        bBeseKurs = TxtVoDec(txtKurs.Text)
        bBeseDolziDev = TxtVoDec(txtDolziDev.Text)
        bBesePobarDev = TxtVoDec(txtPobarDev.Text)
        bBeseDanok1 = TxtVoDec(txtDanok1.Text)
        bBeseDanok2 = TxtVoDec(txtDanok2.Text)
        bBeseDanokNeOdb = TxtVoDec(txtDanokNeOdb.Text)

        ParamKto()
        StoMozeDaSeEditira()
        lbltxtImeKup.Text = txtImeKup.Text
        PrikDevIznos(txtDolziDev.Text, txtPobarDev.Text, txtKojaVal.Text)

        ' Nov red: so GlkPopolniRed "D" go dobiva opisot od poslednata stavka.
        If bBeseKto = "" AndAlso TxtVoInt(txtGStID.Text) < 1 AndAlso GlkPopolniRed = "D" AndAlso txtOpis.Text.Trim = "" Then
            txtOpis.Text = bPoslOpis
        End If

        StaviGstAnDivUslovno()
        StaviGstFinKlucUslovno()
        DajStavkiZatvPoNovo(False)
    End Sub

    ''' <summary>
    ''' Zbirot na dolzi i pobaruva po site redovi, saldoto na edna strana i brojot na stavki.
    ''' </summary>
    Private Sub PresmZbirovi()
        Dim i, BrStav As Integer
        bSumaDolzi = 0 : bSumaPobar = 0 : BrStav = 0
        For i = 1 To lstStavki.BrojNaRedici
            If lstStavki.Pole("kto", i).Trim <> "" Then
                BrStav += 1
                bSumaDolzi += TxtVoDec(lstStavki.Pole("dolzi", i))
                bSumaPobar += TxtVoDec(lstStavki.Pole("pobar", i))
            End If
        Next
        bImaseIznos = (bSumaDolzi <> 0 OrElse bSumaPobar <> 0)
        lblZbirStavki.Text = resTek.GetStrRob("m-stavki") & ": " & BrStav.ToString
        lblZDolzi.Text = bSumaDolzi.ToString(bIznosFormat)
        lblZPobar.Text = bSumaPobar.ToString(bIznosFormat)
        If bSumaDolzi >= bSumaPobar Then
            lblSaldoD.Text = (bSumaDolzi - bSumaPobar).ToString(bIznosFormat)
            lblSaldoP.Text = ""
        Else
            lblSaldoD.Text = ""
            lblSaldoP.Text = (bSumaPobar - bSumaDolzi).ToString(bIznosFormat)
        End If
        ' Nalog so iznosi sto ne e vo ramnoteza se oboeuva.
        If bImaseIznos AndAlso bSumaDolzi <> bSumaPobar Then
            lblSaldoD.BackColor = Color.Pink : lblSaldoP.BackColor = Color.Pink
        Else
            lblSaldoD.BackColor = SystemColors.Control : lblSaldoP.BackColor = SystemColors.Control
        End If
    End Sub

#End Region

#Region " OdiVoNovRed "

    ''' <summary>
    ''' Napustanje na red (OdRed, od 1): promenetata stavka (oznaka "P") se zapisuva vo nalogot
    ''' preku SrvGlk.AzStavka so zatvoranjata od dolnata lista; nalogot se kreira so prvata
    ''' zapisana stavka. Vrakja False, i redot ne se napusta, koga stavkata ne e vo red ili ne se
    ''' zapisala.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        If txtSostSt.Text <> "P" Then Return True

        Dim Dolzi As Decimal = TxtVoDec(txtDolzi.Text)
        Dim Pobar As Decimal = TxtVoDec(txtPobar.Text)

        If txtKto.Text.Trim <> "" Then
            ' Vidot na nalogot bara komintent na kupuvackite i dobavuvackite konta.
            If MojGKNal.MoraSubAn = "D" AndAlso (bDaliKupuv = "D" OrElse bDaliKupuv = "K") AndAlso txtSifraKup.Text.Trim = "" Then
                Msg.Por("VnKomint")
                Return False
            End If
            If ImaSubAnDiviz() AndAlso txtDivB.Text.Trim <> "" AndAlso Not ProvVrednPoDiviz(txtDivB.Text, Dolzi, Pobar) Then
                Msg.Por("razl-iznos-diviz")
                Return False
            End If
            If bDaliDivizii = "D" AndAlso Not bPoNovoZatv Is Nothing Then ProvRazlDivizii()
            ' Danocnata maska se otvora sama za stavka so komintent bez vneseni danoci, koga toa go
            ' bara parametarot, kontoto i vidot na nalogot.
            If GlkDanMaska = "D" AndAlso bDanMaskKto = "D" AndAlso (bDaliKupuv = "D" OrElse bDaliKupuv = "K") _
               AndAlso (MojGKNal.NorrelorDanok = "D" OrElse (bDaliDev = "D" AndAlso MojGKNal.NorrelorDanokDev = "D")) _
               AndAlso TxtVoDec(txtDanok1.Text) = 0 AndAlso TxtVoDec(txtDanok2.Text) = 0 Then
                DanocnaMaska()
                Dolzi = TxtVoDec(txtDolzi.Text)
                Pobar = TxtVoDec(txtPobar.Text)
            End If
            If bProvBrojDokGLK = "D" AndAlso txtBrDok.Text.Trim <> "" AndAlso txtSifraKup.Text.Trim <> "" Then
                Dim wZaFakt As String = "D"
                If Pobar <> 0 Then wZaFakt = "P"
                UnvPreglBrDok.ProveriBrojDok("F", txtBrDok.Text, txtKto.Text.Trim, wZaFakt, txtSifraKup.Text)
            End If
        End If

        If Not bKreiranNalogot Then
            If SrvGlk.KreirajNalog(txtSifNal.Text.Trim, txtBrNal.Text.Trim, txtDatum.Value, False) <> SrvGlk.RezAzStavkaGlk.Zacuvano Then
                Return False
            End If
            bKreiranNalogot = True
        End If

        Dim wF1, wF2, wF3, wF4, wF5, wGrOrg, wK1, wK2, wK3, wK4, wK5, wGrK As String
        OdrediFinIzvElem(txtFinElem.Text, wF1, wF2, wF3, wF4, wF5, wGrOrg, wK1, wK2, wK3, wK4, wK5, wGrK)

        Dim wGstId As Integer = TxtVoInt(txtGStID.Text)
        Dim wAnId As Integer = TxtVoInt(txtAnID.Text)
        Dim Rez As SrvGlk.RezAzStavkaGlk
        Rez = SrvGlk.AzStavka(txtSifNal.Text.Trim, txtBrNal.Text.Trim, txtDatum.Value, OdRed, txtKto.Text, txtDatDok.DatumBox.Value, _
                              txtRok.Text, txtBrDok.Text, txtSifraOE.Text, txtSifraKup.Text, txtDolzi.Text, txtPobar.Text, txtOpis.Text, _
                              txtSostSt.Text, txtOdAvt.Text, wGstId, wAnId, txtDanok1.Text, txtDanok2.Text, txtKojaVal.Text, txtKurs.Text, _
                              txtDolziDev.Text, txtPobarDev.Text, bPoNovoZatv, StaviPatVoDokKup, txtSifraDiv.Text, txtDivB.Text, _
                              txtSifPat.Text, bDevZatvDen, txtDanokNeOdb.Text, wF1, wF2, wF3, wF4, wF5, wGrOrg, wK1, wK2, wK3, wK4, wK5, wGrK, _
                              txtFinKluc.Text)

        If Rez = SrvGlk.RezAzStavkaGlk.NeEZacuvanoGreska OrElse Rez = SrvGlk.RezAzStavkaGlk.NeEZacuvano Then
            Msg.Por("GrZap")
            Return False
        End If

        ' Id-ata sto gi vratil zapisot i izbrisanata oznaka za promena odat vo redot.
        txtGStID.Text = wGstId.ToString
        txtAnID.Text = wAnId.ToString
        txtSostSt.Text = ""
        lstStavki.Stavi("gstid", OdRed, txtGStID.Text)
        lstStavki.Stavi("anid", OdRed, txtAnID.Text)
        lstStavki.Stavi("sost", OdRed, "")
        bPoNovoZatv = Nothing
        PresmZbirovi()
        Return True
    End Function

    ''' <summary>
    ''' Tab vo kelija na stavkite ne odi na slednata kontrola (toa bi go napustilo redot), tuku do
    ''' kelijata, koja go zema kako Enter: kon slednata kelija na redot.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        If keyData = Keys.Tab AndAlso bGridAktiven Then Return False
        Return MyBase.ProcessDialogKey(keyData)
    End Function

#End Region

#Region " Danocna maska "

    ''' <summary>
    ''' F7 (ili sama pri zapisot na stavka): dijalog za brojot na dokumentot, org. edinicata,
    ''' divizijata, komintentot, devizite, iznosite i danocite na tekovnata stavka (NorrelorGst).
    ''' Po potvrdata vrednostite se vrakjaat vo stavkata i taa se oznacuva kako promeneta.
    ''' </summary>
    Private Sub DanocnaMaska()
        If txtKto.Text.Trim = "" Then Exit Sub

        Dim wN As New NorrelorGst(AktMoznost, MojGKNal.NorrelorDanokDev, bDaliDivizii, bGlkDaliPat, ProcDDV1, ProcDDV2, bGLKPredlKurs, txtDatDok.DatumBox.Value)
        With wN
            .ZaokrDevVoDen = bZaokrDevVoDen
            .DaliDev = bDaliDev
            .DaliKup = bDaliKupuv
            .DaliOrg = bDaliOrg
            .ptxtBrojDok.Text = txtBrDok.Text
            .ptxtOrgEd.Text = txtSifraOE.Text
            .ptxtDiv.Text = txtSifraDiv.Text
            .ptxtSifKup.Text = txtSifraKup.Text
            .ptxtSifPat.Text = txtSifPat.Text
            .ptxtKojaVal.Text = txtKojaVal.Text
            .ptxtKurs.Text = txtKurs.Text
            .ptxtDolziDev.Text = txtDolziDev.Text
            .ptxtPobarDev.Text = txtPobarDev.Text
            .ptxtDolzi.Text = txtDolzi.Text
            .ptxtPobar.Text = txtPobar.Text
            .ptxtDanok1.Text = txtDanok1.Text
            .ptxtDanok2.Text = txtDanok2.Text
            .ptxtDanokNeOdb.Text = txtDanokNeOdb.Text
            .ShowDialog()
            If Not .Izbra Then Exit Sub

            txtBrDok.Text = .ptxtBrojDok.Text
            txtSifraOE.Text = .ptxtOrgEd.Text
            txtSifraDiv.Text = .ptxtDiv.Text
            txtSifraKup.Text = .ptxtSifKup.Text
            txtSifPat.Text = .ptxtSifPat.Text
            txtKojaVal.Text = .ptxtKojaVal.Text
            txtKurs.Text = .ptxtKurs.Text
            txtDolziDev.Text = .ptxtDolziDev.Text
            txtPobarDev.Text = .ptxtPobarDev.Text
            txtDolzi.Text = .ptxtDolzi.Text
            txtPobar.Text = .ptxtPobar.Text
            txtDanok1.Text = .ptxtDanok1.Text
            txtDanok2.Text = .ptxtDanok2.Text
            txtDanokNeOdb.Text = .ptxtDanokNeOdb.Text
        End With

        ' Istite proverki kako pri izlez od polinjata: gi oznacuvaat promenite i, za promenet
        ' komintent ili iznos, odnovo gi podigaat otvorenite stavki.
        ProvBrDok() : ProvOE() : ProvDiv() : ProvKup(False) : ProvPat()
        ProvKojaVal() : ProvKurs() : ProvDolziDev() : ProvPobarDev()
        ProvDolzi() : ProvDanok1() : ProvDanok2() : ProvDanokNeOdb()
        Dim wPobar As Decimal = TxtVoDec(txtPobar.Text)
        If wPobar <> bBesePobar Then MarkImaPromena() : bBesePobar = wPobar : DajStavkiZatvPoNovo(True)
        PrikDevIznos(txtDolziDev.Text, txtPobarDev.Text, txtKojaVal.Text)
        lstStavki.SmestiVoKeliiTekovenRed()
    End Sub

#End Region

#Region " Devizni koloni "

    ''' <summary>
    ''' Izlez od valutata: so GLKPredlKurs "D" se predlaga kursot za datumot na dokumentot koga
    ''' kursot e 0 ili 1.
    ''' </summary>
    Private Function KojaVal_Izlez() As Boolean
        ProvKojaVal()
        If bGLKPredlKurs = "D" AndAlso txtKojaVal.Text.Trim <> "" Then
            Dim Kurs As Decimal = TxtVoDec(txtKurs.Text)
            If Kurs = 0 OrElse Kurs = 1 Then
                Kurs = BazaKrsVaznost.DajKursZaDatum(txtKojaVal.Text.Trim, txtDatDok.DatumBox.Value, 0, 0, 0)
                If Kurs <> 0 Then txtKurs.Text = Kurs.ToString(bKursFormat) : PresmDenOdDev()
            End If
        End If
        PrikDevIznos(txtDolziDev.Text, txtPobarDev.Text, txtKojaVal.Text)
        Return True
    End Function

    Private Function Kurs_Izlez() As Boolean
        ProvKurs()
        PresmDenOdDev()
        Return True
    End Function

    Private Function DolziDev_Izlez() As Boolean
        If Not ProvDolziDev() Then Return False
        PresmDenOdDev()
        PrikDevIznos(txtDolziDev.Text, txtPobarDev.Text, txtKojaVal.Text)
        Return True
    End Function

    Private Function PobarDev_Izlez() As Boolean
        If Not ProvPobarDev() Then Return False
        PresmDenOdDev()
        PrikDevIznos(txtDolziDev.Text, txtPobarDev.Text, txtKojaVal.Text)
        Return True
    End Function

    ''' <summary>
    ''' Na deviznite konta denarskite iznosi (tamu zaklucheni za vnes) se devizniot iznos pati
    ''' kursot, zaokruzen na zaokr_dev_vo_den decimali.
    ''' </summary>
    Private Sub PresmDenOdDev()
        If bDaliDev <> "D" Then Exit Sub
        Dim Kurs As Decimal = TxtVoDec(txtKurs.Text)
        txtDolzi.Text = UnvZaokr.Zaokr(TxtVoDec(txtDolziDev.Text) * Kurs, bZaokrDevVoDen).ToString(bIznosFormat)
        txtPobar.Text = UnvZaokr.Zaokr(TxtVoDec(txtPobarDev.Text) * Kurs, bZaokrDevVoDen).ToString(bIznosFormat)
        ProvDolzi()
        bBesePobar = TxtVoDec(txtPobar.Text)
    End Sub

#End Region

End Class
