' Screen for assigning a Sifra_Prev code to documents in bulk. The header filters (txtSifOe or
' txtSifGrOe, type codes or a txtGrNar group, a date range, region, city and locations) go as
' parameters to sp_Pregl_Dokr_Prev_Narac, and its rows fill the MojList grid. The user marks rows
' through the plus cell, optionally copying the code from txtSifraPrevStavi. IzvrsiObrabotka then
' writes each marked row back through one of two stored procedures. The first mark locks the
' header through OvozmoziKontroli until save or cancel unlocks it, and while it is locked
' Raspredelba refuses to reload. Grid cells are read back by column name, so the row array built
' in ZemiFakturi must follow the column order set in NacrtajEkran.
Imports System.Data.SqlClient

Public Class ObrZbMarkPrevNarac

    ''' <summary>
    ''' SifOeMag and SifDokPren are the Sifra_oe and Sifra_dok given to the document that
    ''' cmdNapraviDok_Click builds; SifDokPren is also the type whose KoeKto supplies that
    ''' document's Kto.
    ''' </summary>
    Private SifOeMag As String = "1"
    Private SifDokPren As String = "4"
    ''' <summary>
    ''' These settings are read once, when the form object is created. The flags among them are
    ''' compared with exact values such as "D", "X" or "Z". Some are trimmed here and some are not,
    ''' so a padded value of an untrimmed one fails those comparisons.
    ''' </summary>
    Private wMarkPrevZaGrOe As String = TekParam.ZemiStr("MarkPrevZaGrOe").Trim
    Private wMarkPrevZaGrNar As String = TekParam.ZemiStr("MarkPrevZaGrNar").Trim
    Private wDatIsporPoRuti As String = TekParam.ZemiStr("DatIsporPoRuti")
    Private wPrikBtnNapraviDok As String = TekParam.ZemiStr("PrikBtnNapraviDok").Trim
    Private LimitPoDiv As String = TekParam.ZemiStr("LimitPoDiv")
    ''' <summary>
    ''' Only the value "Z" matters, in DozvLimit: it makes an exceeded limit a refusal instead of a
    ''' yes/no question to the user.
    ''' </summary>
    Private bVednasLimit As String = TekParam.ZemiStr("komint_vednas_limit")
    Private MarkPrevOdmaPecDok As String = TekParam.ZemiStr("MarkPrevOdmaPecDok").Trim
    Private MarkPrevDefGrDok As String = TekParam.ZemiStr("MarkPrevDefGrDok")
    Private MarkNarGrpTov As String = TekParam.ZemiStr("MarkNarGrpTov").Trim
    Private DodOpisNarIspor As String = TekParam.ZemiStr("DodOpisNarIspor").Trim
    Private bDefGrOrgIspor As String = TekParam.ZemiStr("DefGrOrgIsporaka")
    ''' <summary>
    ''' Any non-empty value adds cmdAvtPodelNar and a sixth entry in CistoRazniOpcii; the value
    ''' itself goes to UnvNarForm.DajAvtPodelNarPoSto to pick the split mode.
    ''' </summary>
    Private bAvtPodelNarPoSto As String = TekParam.ZemiStr("AvtPodelNarPoSto").Trim
    ''' <summary>
    ''' When "D", the lokac column gets a width, ZemiFakturi reads VredStav and Lokacija instead of
    ''' Toc200, and IzvrsiObrabotka writes through PostaviPrevoznikPoLokac keyed by DokrId.
    ''' </summary>
    Private NarPoLokacPrevoz As String = TekParam.ZemiStr("NarPoLokacPrevoz")

    ''' <summary>
    ''' True while focus is in a grid cell (set by Pole_Enter1) and False once a header control gets
    ''' focus (set by Pole_Enter); MozePreviewNavig answers from it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' The three message objects are created in DrugoLoad; each handler that calls Javi or Brisi on
    ''' them relies on that having run first.
    ''' </summary>
    Protected PorakaCekajTemp As JaviPor
    Protected PorakaCekajPredl As JaviPor
    Protected PorakaPregled As JaviPor
    ''' <summary>
    ''' Format strings passed to PostaviFormat in PostaviNumParam; ZemiFakturi and PresmZbirovi also
    ''' use them with ToString for Iznos, Tezina and Paketi values.
    ''' </summary>
    Private bIznosFormat, bTezinaFormat, bPaketiFormat As String

    Private bPoslKopce As String = "S"
    Private resMeniTek As ResN = ResNasi.ResMeniDaj


    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function


    Protected Overrides Function ImaDodOpc() As Boolean
        ImaDodOpc = False
    End Function

    Protected Overrides Function ImaPonisti() As Boolean
        ImaPonisti = True
    End Function

    ''' <summary>
    ''' Builds the header group and the grid. The Dod* helpers place the controls, and fixed pixel
    ''' offsets then shift them, so the later Left and Top assignments depend on the positions those
    ''' helpers produced. MarkNarGrpTov chooses between a group pair (txtGrNar with
    ''' txtSifGrOeIsporaka) and four separate type fields, txtSifNarac to txtSifNarac4.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim MultFont As System.Drawing.Font
        Dim NumFont As System.Drawing.Font
        Dim NumFont2 As System.Drawing.Font
        Dim NumFont3 As System.Drawing.Font
        GreskaProv.ContainerControl = Me

        ' The width of 1280 here matches Me.Width in DrugoLoad, and pnlStavki is widened there to
        ' 1220 to match MojList.
        OpstiPodatociForma("prazen", TocnaVisina, TekProm.fontTekNum, 9, 1280)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)

        lblMarkiraniOpis.Text = resTek.GetString("m-dod-dane")

        DodPoleOpis("m-nar-org", 3, lblSifOe, txtSifOe, lblImeOe, 8)
        DodPoleDesnoOpis("p-gr_orged", 6, lblSifGrOe, txtSifGrOe, lblImeGrOe, 15)

        lblImeOe.SendToBack()

        ' The split button is created only when bAvtPodelNarPoSto has a value.
        If bAvtPodelNarPoSto <> "" Then
            DodPoleDesnoBezLbl(15, cmdAvtPodelNar, lblLista, 50)
            cmdAvtPodelNar.Text = resTek.GetStrRob("k-AvtPodelNar")
            cmdAvtPodelNar.TabStop = False
        End If

        If MarkNarGrpTov = "D" Then
            DodPoleOpis("m-grnar", 5, lblGrNar, txtGrNar, lblImeGrNar, 20)
            DodPoleDesnoOpis("m-grOrg-ispor", 6, lblSifGrOeIsporaka, txtSifGrOeIsporaka, lblImeGrOeIsporaka, 15)
            lblImeGrOeIsporaka.SendToBack()

        Else
            DodPoleOpis("m-SifNar", 3, lblSifDok, txtSifNarac, lblImeDok, 9)
            DodPoleDesnoOpis("prazen", 3, lblSifDok2, txtSifNarac2, lblImeDok2, 9)
            DodPoleDesnoBezLbl(3, txtSifNarac3, lblSifDok, 20)
            DodPoleDesnoBezLbl(12, lblImeDok3, lblSifDok, 25)
            DodPoleDesnoBezLbl(3, txtSifNarac4, lblSifDok, 30)
            DodPoleDesnoBezLbl(12, lblImeDok4, lblSifDok, 35)


        End If

        DodPoleOpis("p-komerc", 3, lblSifKomerc, txtSifKomerc, lblImeKomerc, 15)

        DodPoleDesno("tezina", 7, lblTezOp, lblTezina)
        DodPoleDesno("paketi", 7, lblPakOp, lblPaketi)
        DodPoleDesno("p-volumen", 7, lblVolOp, lblVolumen)

        lblVolOp.Left += 220
        lblVolOp.Width -= 50
        lblVolumen.Left += 170
        lblVolumen.BackColor = Color.Beige

        lblPakOp.Left += 370
        lblPakOp.Width -= 50
        lblPakOp.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        lblPaketi.Left += 330
        lblPaketi.BackColor = Color.Beige
        lblTezina.BackColor = Color.Beige
        lblTezOp.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        ' In the four-field mode the second to fourth type fields are pulled left beside each
        ' other. The label before txtSifNarac2 shrinks to 1 pixel, txtSifNarac3 takes the X of
        ' txtSifGrOe, and each following box starts 5 pixels after the previous name label.
        If MarkNarGrpTov <> "D" Then
            lblSifDok2.Width = 1
            txtSifNarac2.Left = lblSifGrOe.Left
            lblImeDok2.Left = txtSifNarac2.Left + txtSifNarac2.Width + 5
            txtSifNarac3.Location = New System.Drawing.Point(txtSifGrOe.Location.X, txtSifNarac3.Location.Y)
            txtSifNarac3.BringToFront()
            lblImeDok3.Left = txtSifNarac3.Left + txtSifNarac3.Width + 5
            txtSifNarac4.Left = txtSifNarac3.Left + txtSifNarac3.Width + 5 + lblImeDok3.Width
            lblImeDok4.Left = txtSifNarac4.Left + txtSifNarac4.Width + 5
        End If

        lblImeDok.AutoSize = False
        lblImeDok2.AutoSize = False
        lblImeDok3.AutoSize = False
        lblImeDok4.AutoSize = False

        ' With wDatIsporPoRuti "D" the range is labelled as a delivery date and the upper bound
        ' starts at tomorrow; ZemiFakturi then always sends @KojDatum "I".
        If wDatIsporPoRuti = "D" Then
            DodPole("m-dat-ispor", 8, lblDatumPrev, txtDatumPrev)
            lblDatumPrev.Font = New System.Drawing.Font(lblDatumPrev.Font.Name, lblDatumPrev.Font.Size - 1, System.Drawing.FontStyle.Regular)
            txtDatPrevDo.Value = Date.Today.AddDays(1)
        Else
            DodPole("datum", 8, lblDatumPrev, txtDatumPrev)
        End If
        DodPoleDesnoBezLbl(8, txtDatPrevDo, lblDatumPrev, 23)
        lblDatumPrev.Text = lblDatumPrev.Text.Trim & " " & resTek.GetStrRob("p-od_do")
        DodPoleOpis("od-prevoznik", 6, lblSifraPrevFilter, txtSifraPrevFilter, lblImePrevFilter, 30)
        DodPoleDesnoOpis(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)

        DodPoleDesno("neisporacani", 5, lblSamoRealiz, chSamoRealiz)
        DodPoleOpis("m-region", 6, lblReg, txtReg, lblImeReg, 30)
        DodPoleDesnoOpis("p-grad", 6, lblGrad, txtGrad, lblImeGrad, 30)
        DodPoleDesno("pec-mat-dok", 5, lblOdmaPecNar, chkOdmaPecNar)
        ' MarkPrevOdmaPecDok only sets the starting state; the user can still clear chkOdmaPecNar,
        ' which IzvrsiObrabotka checks before printing each row.
        If MarkPrevOdmaPecDok = "D" Then
            chkOdmaPecNar.Checked = True
        End If


        ' The three load buttons call Raspredelba with "N", "S" and "D"; F4 does the same as
        ' cmdRaspr but does not clear txtSifraPrevFilter.
        DodPole("prazen", 15, lblRaspr, cmdRaspr)

        cmdRaspr.Text = resTek.GetStrRob("site-nemarkir") + " (F4)"

        DodPoleDesnoBezLbl(15, cmdSiteIsprat, lblRaspr, 30)
        cmdSiteIsprat.Text = resTek.GetStrRob("site-ispratnici")

        DodPoleDesnoBezLbl(15, cmdSiteMarkirani, lblRaspr, 46)
        cmdSiteMarkirani.Text = resTek.GetStrRob("site-markirani")


        ' PopolniListi fills this list with four entries, and ZemiFakturi maps them by index to
        ' the @Podred codes G, P, D and V.
        DodPoleDesno("p-podr", 9, lblPodr, lstPodr)
        lblPodr.Width -= 70
        lblPodr.Height -= 8
        lblPodr.Left = lblSifraPrevFilter.Left
        lstPodr.Left = lblPodr.Left + lblPodr.Width + 5
        lblPodr.BringToFront()
        lstPodr.BringToFront()

        DodPoleDesno("m-kojdatum", 5, lblKojDatum, chKojDatum)
        lblKojDatum.Left = cmdSiteMarkirani.Left + cmdSiteMarkirani.Width + 10
        chKojDatum.Left = lblKojDatum.Left + lblKojDatum.Width + 5
        lblKojDatum.BringToFront()
        chKojDatum.BringToFront()
        lblOdmaPecNar.Left = lblKojDatum.Left
        chkOdmaPecNar.Left = chKojDatum.Left
        lblOdmaPecNar.BringToFront()
        chkOdmaPecNar.BringToFront()

        lblSamoRealiz.Left = lblKojDatum.Left
        chSamoRealiz.Left = chKojDatum.Left
        lblSamoRealiz.Top = txtPod1.Top
        chSamoRealiz.Top = txtPod1.Top
        lblSamoRealiz.BringToFront()
        chSamoRealiz.BringToFront()

        chSamoRealiz.Checked = False

        DodPoleOpis("stavi-prevoznik", 6, lblSifraPrevStavi, txtSifraPrevStavi, lblImePrevStavi, 30)

        DodPoleDesno("p-isp_broj", 6, lblIsporaka, txtIsporaka)
        DodPoleDesnoOpis("m-dobavuvac", 6, lblSifra_Kup, txtSifra_Kup, lblImeKup, 15)
        lblSifra_Kup.Left += 220
        txtSifra_Kup.Left += 230
        lblImeKup.Left += 240

        DodPole("prazen", 15, lblLista, cmdLista)
        cmdLista.Text = resTek.GetStrRob("pregled-nemarkirani")
        cmdLista.TabStop = False

        DodPoleDesnoBezLbl(15, cmdListaSite, lblLista, 30)
        cmdListaSite.Text = resTek.GetStrRob("pregled-site")
        cmdListaSite.TabStop = False

        DodPoleDesnoBezLbl(15, cmdListaMarkirani, lblLista, 46)
        cmdListaMarkirani.Text = resTek.GetStrRob("pregled-markirani")
        cmdListaMarkirani.TabStop = False


        DodPoleDesnoBezLbl(15, cmdTovarenList, lblLista, 60)
        cmdTovarenList.Text = resTek.GetStrRob("tovarenlist")
        cmdTovarenList.TabStop = False

        ' cmdNapraviDok is only placed on the form when wPrikBtnNapraviDok is "D".
        If wPrikBtnNapraviDok = "D" Then
            DodPoleDesnoBezLbl(13, cmdNapraviDok, lblLista, 30)
            cmdNapraviDok.Text = resTek.GetStrRob("naprdok")
            cmdNapraviDok.TabStop = False
            cmdNapraviDok.Left = lblSifraPrevStavi.Left
            cmdNapraviDok.BringToFront()
        End If

        ' SlobTekst shows the opis of the current row; it is only added when DodOpisNarIspor is
        ' "D", and each other use of it sits behind the same test.
        If DodOpisNarIspor.Trim = "D" Then
            DodPoleDesnoBezLbl(60, SlobTekst, lblLista, 46)
        End If


        DodLabela("prazen", lblLegenda)
        lblLegenda.Text = "(*) Pregled nara~ka (/) Drugi opcii"

        lblLegenda.Font = lblImeKomerc.Font
        lblLegenda.AutoSize = False
        lblLegenda.Width = 160
        lblLegenda.Height = 60

        ZavrsiGroup(1180)

        NovBezGroup()

        MultFont = New System.Drawing.Font(TekProm.fontTek, 10)
        NumFont = New System.Drawing.Font(TekProm.fontTekNum, 10)
        NumFont2 = New System.Drawing.Font(TekProm.fontTekNum, 10)
        NumFont3 = New System.Drawing.Font(TekProm.fontTekNum, 9)

        pnlStavki.Location = New System.Drawing.Point(5, 277)
        txtSifPrev.Font = NumFont
        txtOeDokBroj.Font = NumFont
        txtDatum.Font = NumFont
        txtPlus.Font = NumFont
        txtIznos.Font = NumFont
        txtOpis.Font = MultFont
        txtDev.Font = MultFont


        pnlStavki.Size = New System.Drawing.Size(1200, 250)


        ' Column order is positional. ZemiFakturi fills a 23-element array in exactly this
        ' sequence, with plus at index 0 and dev at 22, and cells are later read back by these
        ' names. Adding, removing or moving a column needs the same change in that array.
        MojList = New NasLstEd("MojListZbPrev", 1, 22, 1220, 230, Nothing, True, NumFont2, MultFont)
        With MojList
            .TabIndex = 0
            .MozeBrisenjeRed = True
            .PocniCrtanje()
            .SpecFontKoloni = True

            ' The plus cell holds the row mark: a space for none, "+" for a changed Sifra_Prev,
            ' "." to take the header code at save, and "1" for AvtomatskaPodelba.
            .DodajKolona("plus", "", txtPlus, 18)
            ' txtSifPrev_Izlez runs when the user leaves this cell. It compares the cell with
            ' besesifprev, which keeps the value loaded from the database.
            .DodajKolona("sifprev", resTek.GetStrRob("prevoznik"), txtSifPrev, 60, , AddressOf txtSifPrev_Izlez)
            .DodajKolona("besesifprev", "", txtSifPrevStar, 0, True)

            ' Both branches add imeprev and lokac so that the column count stays at 23; only the
            ' widths differ, and lokac gets width 0 when NarPoLokacPrevoz is not "D".
            If NarPoLokacPrevoz = "D" Then
                .DodajKolona("imeprev", resTek.GetStrRob("m-imeprev"), txtImePrev, 90, True)

                .DodajKolona("lokac", resTek.GetStrRob("Lokacija"), txtLokacSt, 30, True)
            Else
                .DodajKolona("imeprev", resTek.GetStrRob("m-imeprev"), txtImePrev, 120, True)

                .DodajKolona("lokac", resTek.GetStrRob("Lokacija"), txtLokacSt, 0, True)

            End If


            .DodajKolona("oedokbroj", resTek.GetStrRob("m-naracki"), txtOeDokBroj, 90, True)
            .DodajKolona("datum", resTek.GetStrRob("datum"), txtDatum, 90, True)
            .DodajKolona("iznos", resTek.GetStrRob("m-iznos"), txtIznos, 75, True)
            .DodajKolona("sifkup", "", txtSifKup, 0, True)
            .DodajKolona("sifobj", "", txtSifObj, 0, True)
            .DodajKolona("imekup", resTek.GetStrRob("m-komint"), txtImeKup, 320, True)
            .DodajKolona("adresa", resTek.GetStrRob("m-adresa"), txtAdresa, 75, True)
            .DodajKolona("imegrad", resTek.GetStrRob("p-grad"), txtImeGrad, 80, True)
            .DodajKolona("patnik", resTek.GetStrRob("p-komerc"), txtPatnik, 30, True)



            .DodajKolona("sifoe", "", txtOe, 0, True)
            .DodajKolona("sifdok", "", txtDok, 0, True)
            .DodajKolona("brdok", "", txtBroj, 0, True)

            .DodajKolona("dokrid", "", txtDokrID, 0, True)

            .DodajKolona("tezina", resTek.GetStrRob("tezina"), txtTezina, 60, True)
            .DodajKolona("paketi", resTek.GetStrRob("paketi"), txtPaketi, 60, True)
            .DodajKolona("volumen", "", txtVolumen, 0, True)

            .DodajKolona("opis", resTek.GetStrRob("m-opis"), txtOpis, 60, True)
            .DodajKolona("dev", "", txtDev, 0, True)


            .DodajRedica()
            .ZavrsiCrtanje()

            ' OdiVoNovRed is registered as the grid's row-change callback.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)


        End With


        ' DodajHandleri later walks pnlStavki.Controls to attach Pole_Enter1, so a text box left
        ' out of this list is not reached by it.
        pnlStavki.Controls.AddRange(New System.Windows.Forms.Control() {MojList, txtPlus, txtSifPrev, txtImePrev, txtLokacSt, txtOeDokBroj, txtDatum, txtDatum.DatumBox, txtIznos, txtImeKup, txtAdresa, txtImeGrad, txtOe, txtDok, txtBroj, txtDokrID, txtTezina, txtPaketi, txtVolumen, txtOpis, txtDev})


        Me.Controls.AddRange(New System.Windows.Forms.Control() {pnlStavki})
        ZavrsiNovBezGroup()

        ' Handlers are attached only to controls that already exist at this point, so this call
        ' has to come after both the header group and pnlStavki are filled.
        DodajHandleri()



        MojList.Pocni()

        ' One character keeps the mark a single code, which matches the exact comparisons in
        ' PresmZbirovi, IzvrsiObrabotka and AvtomatskaPodelba.
        txtPlus.MaxLength = 1


    End Sub


    Protected Overrides Function BojaPozadinaAktuelna() As System.Drawing.Color
        BojaPozadinaAktuelna = PodgOpst.BojaPozadinaPodg
    End Function

    ''' <summary>
    ''' Sets the header defaults, creates the message objects and places the location box. For each
    ''' default, a non-empty ZemiKonfig value wins over the TekParam one. For txtGrNar, a non-empty
    ''' MarkPrevDefGrDok overrides both because it is applied last.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        txtSifOe.Text = ""
        txtSifOe.Enabled = True
        txtSifGrOe.Enabled = True

        Dim wSifOEDef As String

        wSifOEDef = TekParam.ZemiStr("mark_fors_oe").Trim
        If wSifOEDef = "N" Then            'N-nulllll , "" default, BROJ SIFRA
            txtSifOe.Text = ""
        ElseIf wSifOEDef <> "" Then
            txtSifOe.Text = wSifOEDef
        End If

        'KOi default pat
        If Zemi.ZemiKonfig("MarkPrevZaGrOe").Trim <> "" Then
            txtSifGrOe.Text = Zemi.ZemiKonfig("MarkPrevZaGrOe").Trim
            txtSifOe.Enabled = True
        ElseIf wMarkPrevZaGrOe <> "" Then
            txtSifGrOe.Text = wMarkPrevZaGrOe
            txtSifOe.Enabled = True
        End If

        'KOja grupa default
        If Zemi.ZemiKonfig("DefGrOrgIsporaka").Trim <> "" Then
            txtSifGrOeIsporaka.Text = Zemi.ZemiKonfig("DefGrOrgIsporaka").Trim
        ElseIf bDefGrOrgIspor <> "" Then
            txtSifGrOeIsporaka.Text = bDefGrOrgIspor.Trim

        End If

        'default grupa nar
        If Zemi.ZemiKonfig("MarkPrevZaGrNar").Trim <> "" Then
            txtGrNar.Text = Zemi.ZemiKonfig("MarkPrevZaGrNar").Trim
            txtGrNar.Enabled = True
        ElseIf wMarkPrevZaGrNar <> "" Then
            txtGrNar.Text = wMarkPrevZaGrNar
            txtGrNar.Enabled = True
        End If

        If MarkPrevDefGrDok <> "" Then
            txtGrNar.Text = MarkPrevDefGrDok.Trim

        End If

        If DodOpisNarIspor.Trim = "D" Then
            SlobTekst.Location = New System.Drawing.Point(880, 30)
            SlobTekst.Size = New System.Drawing.Size(300, 160)
            SlobTekst.BringToFront()
            SlobTekst.Enabled = False
            ' Pole_Enter1 finds the description cell by this Name, so the name must be set before
            ' the grid is entered.
            txtOpis.Name = "txtOpis"

        End If


        PorakaCekajTemp = New JaviPor(JaviPor.OpasNivo.Pecatenje, Me, JaviPor.JaviDodOpc.Nisto)
        PorakaCekajPredl = New JaviPor(JaviPor.OpasNivo.Opasno, Me, JaviPor.JaviDodOpc.Nisto)
        PorakaPregled = New JaviPor(JaviPor.OpasNivo.Pregled, Me, JaviPor.JaviDodOpc.Prekin)

        ForsirajNajlevo()
        pnlStavki.BackColor = pnlLev.BackColor


        pnlStavki.Width = 1220
        Me.Width = 1280

        grboxOsn.Size = New System.Drawing.Size(grboxOsn.Size.Width, grboxOsn.Size.Height - 22)

        lblLegenda.Top = cmdLista.Top
        lblLegenda.BringToFront()

        ' Only "X" leaves chKojDatum unchecked. With "D" or "I", ZemiFakturi ignores the checkbox
        ' and sends @KojDatum "I".
        If wDatIsporPoRuti = "X" Then
            chKojDatum.Checked = False
        Else
            chKojDatum.Checked = True
        End If

        TekstPoraki.Visible = False

        DefKontrola(True)
        PopolniListi()
        lblPodr.BringToFront()

        lblGrad.BringToFront()
        txtGrad.BringToFront()

        ' txtIsporaka starts at "1". Its text goes as @Smena to PostaviPrevoznik and is also
        ' passed to the previews.
        txtIsporaka.Text = "1"

        lblSifGrOeIsporaka.BringToFront()

        ' txtLokacija takes a comma-separated location list, which ZemiFakturi turns into
        ' single-quoted items for @Lokacii.
        txtLokacija.Left = cmdTovarenList.Left + cmdTovarenList.Width + 5
        txtLokacija.Height = cmdTovarenList.Height
        txtLokacija.Top = cmdTovarenList.Top
        txtLokacija.Width = 80
        grboxOsn.Controls.Add(txtLokacija)

        lblLokacija.Left = txtLokacija.Left
        lblLokacija.Top = txtLokacija.Top - txtLokacija.Height
        lblLokacija.Text = resTek.GetStrRob("Lokacija")
        grboxOsn.Controls.Add(lblLokacija)

        PostaviNumParam()
    End Sub

    ''' <summary>
    ''' Fills lstPodr with four ordering choices whose codes are empty. ZemiFakturi works from the
    ''' list index instead, so the order of these Add calls must stay in step with the G/P/D/V
    ''' mapping there.
    ''' </summary>
    Private Sub PopolniListi()
        Dim izvorSub As New ArrayList


        lstPodr.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)

        Dim wLst As OpstListBox

        With izvorSub

            .Add(New ArrListBox(resTek.GetStrRob("p-po_grad"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-komerc"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("m-brdok"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-po_datvnes"), ""))

        End With


        wLst = lstPodr
        With wLst
            .DataSource = izvorSub
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With

    End Sub

    Private Sub DefKontrola(ByVal wGore As Boolean)

        Me.ActiveControl = txtSifOe

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 620

    End Function

    ''' <summary>
    ''' Header text, date and button controls get Pole_Enter, and grid-panel text boxes get
    ''' Pole_Enter1. Together the two handlers keep bGridAktiven matching where focus is.
    ''' </summary>
    Private Sub DodajHandleri()

        DodajHandleriBlok(grboxOsn)

        Dim ctrl As Control
        For Each ctrl In pnlStavki.Controls
            If TypeOf ctrl Is OpstTextBox Then

                AddHandler ctrl.Enter, AddressOf Pole_Enter1
            End If
        Next
    End Sub


    Private Sub DodajHandleriBlok(ByVal MojBlok As Control)

        Dim ctrl As Control
        For Each ctrl In MojBlok.Controls
            If TypeOf ctrl Is OpstTextBox OrElse TypeOf ctrl Is DatumTextBox OrElse TypeOf ctrl Is Button Then

                AddHandler ctrl.Enter, AddressOf Pole_Enter
            End If
        Next
    End Sub

    Private Sub Pole_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)

        bGridAktiven = False

    End Sub

    ''' <summary>
    ''' When descriptions are enabled, entering the txtOpis cell copies its text into SlobTekst. The
    ''' box is enabled only for the assignment and then disabled again, so the user can only read
    ''' it.
    ''' </summary>
    Private Sub Pole_Enter1(ByVal sender As System.Object, ByVal e As System.EventArgs)

        bGridAktiven = True

        If DodOpisNarIspor.Trim = "D" Then

            Dim wTxtBox As OpstTextBox

            wTxtBox = sender
            If Not wTxtBox Is Nothing AndAlso wTxtBox.Name = "txtOpis" Then
                SlobTekst.Enabled = True
                SlobTekst.Text = wTxtBox.Text
                SlobTekst.Enabled = False
            End If

        End If

    End Sub

    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            MozePreviewNavig = False
        Else
            MozePreviewNavig = True
        End If

    End Function


    ''' <summary>
    ''' Pole expects a row number one higher than the index this event passes, hence Kojaredica + 1.
    ''' A negative index leaves SlobTekst as it was, and a row without opis clears it.
    ''' </summary>
    Private Sub MojList_VoNovaRedica(ByVal Kojaredica As Integer) Handles MojList.VoNovaRedica
        Dim cntRedica As Integer

        PrikSumi(False)

        cntRedica = Kojaredica

        If cntRedica >= 0 Then

            If DodOpisNarIspor.Trim = "D" Then
                If MojList.Pole("opis", Kojaredica + 1) Is Nothing = False Then
                    SlobTekst.Enabled = True
                    SlobTekst.Text = Konv.ObjVoStr(MojList.Pole("opis", Kojaredica + 1))
                    SlobTekst.Enabled = False
                Else
                    SlobTekst.Enabled = True
                    SlobTekst.Text = ""
                    SlobTekst.Enabled = False
                End If

            End If
        End If

    End Sub
    Private Sub PrikSumi(ByVal SoVkupno As Boolean)

    End Sub

    ''' <summary>
    ''' Sets decimals and a maximum of 1000000000 on the Iznos, Tezina and Paketi editors, passing
    ''' the same format fields that are later used for display.
    ''' </summary>
    Private Sub PostaviNumParam()
        txtIznos.PostaviFormat(2, 2, 1000000000, bIznosFormat)
        txtTezina.PostaviFormat(3, 3, 1000000000, bTezinaFormat)
        txtPaketi.PostaviFormat(2, 2, 1000000000, bPaketiFormat)
    End Sub


    ''' <summary>
    ''' Called on each row change. It resets the colour with 0 and always returns True.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean

        Dim lBoja As Int32
        lBoja = 0
        MojList.PostaviBoja(lBoja)

        Return True
    End Function

    Public Sub ZemiFakturi(ByVal wKoiMark As String)  ' vo list box da okaze i broj na faktura
        Dim rsZbNarac As SqlDataReader = Nothing
        Dim SqlZbNarac As SqlCommand
        Dim wLever, wPat As String
        Dim SpisokSubIndex As Integer

        Dim wBrDok As String
        Dim wTezinaVk, wPaketiVk, wVolumenVk As Decimal
        Dim wOpis As String


        Dim wImeKup, wAdresa, wImeObj, wSifKup, wSifObj As String

        Dim wImeGrad As String
        Dim wLokacija As String
        wPat = "G"
        SqlZbNarac = New SqlCommand
        wLever = "sp_Pregl_Dokr_Prev_Narac"

        ' At least one of txtSifOe and txtSifGrOe is required, and both are sent when both are
        ' filled.
        If txtSifOe.Text = "" And txtSifGrOe.Text = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If

        ' Up to four type codes are collected here; wIni is the index of the last filled slot, -1
        ' when none is filled.
        Dim wListaTipNar(3) As String
        wListaTipNar(0) = ""
        wListaTipNar(1) = ""
        wListaTipNar(2) = ""
        wListaTipNar(3) = ""
        Dim wIni As Integer = -1

        ' In group mode DodajTipNarOdGrupa replaces the array with one sized from the group.
        ' Otherwise the four boxes are read in order and blanks are skipped, so filling only the
        ' third box still lands in slot 0.
        If MarkNarGrpTov = "D" Then
            DodajTipNarOdGrupa(wListaTipNar, wIni)
        Else
            DodajTipd(txtSifNarac.Text, wListaTipNar, wIni)
            DodajTipd(txtSifNarac2.Text, wListaTipNar, wIni)
            DodajTipd(txtSifNarac3.Text, wListaTipNar, wIni)
            DodajTipd(txtSifNarac4.Text, wListaTipNar, wIni)
        End If
        ' An empty first slot means no type was found, which also happens when the group lookup
        ' fails and leaves the array untouched.
        If wListaTipNar(0) = "" Then
            Msg.Por("VnTipDok")
            Exit Sub
        End If
        ' The list's TopIndex is taken as the chosen ordering, and that entry is selected. Index 0
        ' keeps the default "G", and indexes 1, 2 and 3 give "P", "D" and "V".
        SpisokSubIndex = lstPodr.TopIndex()
        lstPodr.SetSelected(SpisokSubIndex, True)
        If lstPodr.TopIndex = 1 Then
            wPat = "P"
        ElseIf lstPodr.TopIndex = 2 Then
            wPat = "D"
        ElseIf lstPodr.TopIndex = 3 Then
            wPat = "V"
        End If

        lblTezina.Text = ""
        lblPaketi.Text = ""
        lblVolumen.Text = ""


        wTezinaVk = 0
        wPaketiVk = 0
        wVolumenVk = 0

        Try
            With SqlZbNarac
                .Connection = cn
                .CommandTimeout = 500
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                .CommandText = wLever
                If txtSifOe.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Oe", txtSifOe.Text))
                End If
                If txtSifGrOe.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@KoiOe", txtSifGrOe.Text))
                End If
                ' A non-empty txtGrNar sends @SifGrDok and none of the @Sifra_Dok parameters.
                ' Otherwise each slot whose Konv.TxtVoInt value is 0 or less goes as NULL.
                ' Example: slots "12", "15", "", "" give @Sifra_Dok=12, @Sifra_Dok2=15 and NULL
                ' for the third and fourth.
                If txtGrNar.Text.Trim.ToUpper <> "" Then
                    .Parameters.Add(New SqlParameter("@SifGrDok", txtGrNar.Text.Trim.ToUpper))
                Else
                    If Konv.TxtVoInt(wListaTipNar(0)) <= 0 Then
                        .Parameters.Add(New SqlParameter("@Sifra_Dok", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.TxtVoInt(wListaTipNar(0))))
                    End If
                    If Konv.TxtVoInt(wListaTipNar(1)) <= 0 Then
                        .Parameters.Add(New SqlParameter("@Sifra_Dok2", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Dok2", Konv.TxtVoInt(wListaTipNar(1))))
                    End If
                    If Konv.TxtVoInt(wListaTipNar(2)) <= 0 Then
                        .Parameters.Add(New SqlParameter("@Sifra_Dok3", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Dok3", Konv.TxtVoInt(wListaTipNar(2))))
                    End If
                    If Konv.TxtVoInt(wListaTipNar(3)) <= 0 Then
                        .Parameters.Add(New SqlParameter("@Sifra_Dok4", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Dok4", Konv.TxtVoInt(wListaTipNar(3))))
                    End If
                End If
                .Parameters.Add(New SqlParameter("@Datum_Od", txtDatumPrev.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatPrevDo.Value))
                Dim wFilterPrev As String = txtSifraPrevFilter.Text.Trim
                If wKoiMark = "D" OrElse wKoiMark = "S" OrElse wKoiMark = "U" Then
                    If wFilterPrev <> "" Then
                        .Parameters.Add(New SqlParameter("@Sifra_Prev", txtSifraPrevFilter.Text.Trim))
                    End If

                End If
                If wKoiMark = "N" Then ' Samo site nerealizirani
                    .Parameters.Add(New SqlParameter("@BezPrevoznik", "D"))
                ElseIf wKoiMark = "D" OrElse wKoiMark = "U" Then
                    .Parameters.Add(New SqlParameter("@BezPrevoznik", "N"))
                Else
                    .Parameters.Add(New SqlParameter("@BezPrevoznik", "S"))
                End If
                If wKoiMark = "U" Then    ' neodkasirani ispraceni
                    .Parameters.Add(New SqlParameter("@BezKasiP", "D"))
                End If
                If txtSifKomerc.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Pat", txtSifKomerc.Text))
                End If
                If txtPod1.Text = "" Then
                    .Parameters.Add(New SqlParameter("@KDrugo1", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KDrugo1", Konv.TxtVoInt(txtPod1.Text)))
                End If
                If wPat = "" Then
                    .Parameters.Add(New SqlParameter("@Podred", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Podred", wPat))
                End If
                ' @KojDatum is "I" whenever wDatIsporPoRuti is "D" or "I". Otherwise it is "D"
                ' when the checkbox is ticked and is not sent at all when it is not.
                If wDatIsporPoRuti = "D" OrElse wDatIsporPoRuti = "I" Then
                    .Parameters.Add(New SqlParameter("@KojDatum", "I"))
                Else
                    If chKojDatum.Checked Then
                        .Parameters.Add(New SqlParameter("@KojDatum", "D"))
                    End If
                End If
                ' In location mode @ZaProverka goes as an empty string together with
                ' @NarPoLokacPrevoz "D".
                If NarPoLokacPrevoz = "D" Then
                    .Parameters.Add(New SqlParameter("@ZaProverka", ""))
                    .Parameters.Add(New SqlParameter("@NarPoLokacPrevoz", "D"))
                End If

                If txtReg.Text = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_reg", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Reg", Konv.TxtVoInt(txtReg.Text)))
                End If
                If txtGrad.Text = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Grad", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Grad", Konv.TxtVoInt(txtGrad.Text)))
                End If

                If DodOpisNarIspor = "D" Then
                    .Parameters.Add(New SqlParameter("@DodOpisIspor", "D"))
                End If

                If txtSifGrOeIsporaka.Text.Trim <> "" Then
                    .Parameters.Add(New SqlParameter("@SifGrOrgIsporaka", txtSifGrOeIsporaka.Text.Trim))
                End If

                If chSamoRealiz.Checked Then
                    .Parameters.Add(New SqlParameter("@SamoNeRealizirani", "D"))
                End If

                ' Each comma-separated location becomes a single-quoted item with embedded quotes
                ' doubled; for example A1,B'2 becomes 'A1','B''2'. The pieces are not trimmed, so
                ' a space typed after a comma stays inside the quotes.
                Dim wTekLokacii As String
                wTekLokacii = txtLokacija.Text.Trim
                If wTekLokacii <> String.Empty Then
                    Dim wTek As String = String.Empty
                    Dim wNizaLok() As String
                    Dim wNavodniLok As String = String.Empty
                    wNizaLok = wTekLokacii.Split(","c)
                    For Each wTek In wNizaLok
                        If wNavodniLok <> String.Empty Then wNavodniLok &= ","
                        wNavodniLok &= "'" & wTek.Replace("'", "''") & "'"
                    Next
                    wTekLokacii = wNavodniLok

                    .Parameters.Add(New SqlParameter("@Lokacii", wTekLokacii))
                Else
                    .Parameters.Add(New SqlParameter("@Lokacii", DBNull.Value))
                End If

                rsZbNarac = .ExecuteReader
            End With

            ' wLokacija starts empty and is reassigned only in location mode, so in the other mode
            ' the lokac cell stays empty for every row.
            wLokacija = ""

            ' Clearing and refilling follow the same PocniCrtanje, BrisiLista, DodajRedica,
            ' ZavrsiCrtanjeBezFokus and PocniBezFokus sequence used in IzvrsiPonistuvanje.
            MojList.PocniCrtanje()
            MojList.BrisiLista()

            Dim wDatum As Date
            Dim wSifNar As String
            Dim wSifOE As String
            Dim wBrDokOtp As String
            Dim wPrev, wSifPat As String
            Dim wPaketi, wTezina, wVolum, wVredStav As Decimal
            Dim wDokrId As Integer
            Dim wSifDokPrev As String
            Dim wDevNar As String
            While rsZbNarac.Read
                ' The iznos column shows Toc200 unless location mode swaps in VredStav.
                wVredStav = Konv.ObjVoDec(rsZbNarac("Toc200"))
                If NarPoLokacPrevoz = "D" Then
                    wVredStav = Konv.ObjVoDec(rsZbNarac("VredStav"))
                    wLokacija = Konv.ObjVoStr(rsZbNarac("Lokacija"))

                End If

                wDatum = Konv.ObjVoDate(rsZbNarac("Datum_Dok"))
                wSifOE = Konv.ObjVoStr(rsZbNarac("Sifra_oe"))
                wSifNar = Konv.ObjVoStr(rsZbNarac("Sifra_Dok"))
                wBrDok = Konv.ObjVoStr(rsZbNarac("Broj_Dok"))
                wBrDokOtp = UnvFormat.OeDokBroj(wSifOE, wSifNar, wBrDok)
                wDokrId = Konv.ObjVoInt(rsZbNarac("DokrId"))
                wSifKup = Konv.ObjVoStr(rsZbNarac("Sifra_Kup"))
                wSifObj = Konv.ObjVoStr(rsZbNarac("Sifra_Obj"))
                wImeKup = Konv.ObjVoStr(rsZbNarac("ImeKup"))
                wImeObj = Konv.ObjVoStr(rsZbNarac("ImeObj"))
                ' The name and object name are joined with one space and trimmed, so an empty
                ' ImeObj leaves just the trimmed name. The city gets Ime_1K appended after a
                ' space, without trimming.
                wImeKup = (wImeKup.Trim & " " & wImeObj).Trim
                wImeGrad = Konv.ObjVoStr(rsZbNarac("ImeGrad"))
                wSifPat = Konv.ObjVoStr(rsZbNarac("Sifra_Pat"))
                wAdresa = Konv.ObjVoStr(rsZbNarac("Adresa"))
                wImeGrad = wImeGrad & " " & Konv.ObjVoStr(rsZbNarac("Ime_1K"))
                wSifDokPrev = Konv.ObjVoStr(rsZbNarac("Sifra_Prev"))
                wPrev = Konv.ObjVoStr(rsZbNarac("ImePrev"))
                ' Tezina is divided by 1000 before it is shown and summed, so 2500 from the
                ' database shows as 2.5; PresmZbirovi later sums this divided value.
                wTezina = Konv.ObjVoDec(rsZbNarac("Tezina")) / 1000
                wPaketi = Konv.ObjVoDec(rsZbNarac("Paketi"))
                wVolum = Konv.ObjVoDec(rsZbNarac("Volumen"))

                wOpis = Konv.ObjVoStr(rsZbNarac("Opis"))

                wDevNar = Konv.ObjVoStr(rsZbNarac("DaliDev"))
                ' Running totals are kept only for the "D" load.
                If wKoiMark = "D" Then
                    wTezinaVk += wTezina
                    wVolumenVk += wVolum
                    wPaketiVk += wPaketi
                End If


                ' Positions 1 and 2 both receive Sifra_Prev. sifprev is editable, while
                ' besesifprev keeps the loaded value for the change test in MarkUslovno.
                Dim wListaRed(22) As String
                wListaRed(0) = " "
                wListaRed(1) = wSifDokPrev
                wListaRed(2) = wSifDokPrev
                wListaRed(3) = wPrev
                wListaRed(4) = wLokacija
                wListaRed(5) = wBrDokOtp
                wListaRed(6) = Format(wDatum, "dd/MM/yyyy").ToString()
                wListaRed(7) = wVredStav.ToString(bIznosFormat)
                wListaRed(8) = wSifKup
                wListaRed(9) = wSifObj
                wListaRed(10) = wImeKup
                wListaRed(11) = wAdresa
                wListaRed(12) = wImeGrad
                wListaRed(13) = wSifPat
                wListaRed(14) = wSifOE
                wListaRed(15) = wSifNar
                wListaRed(16) = wBrDok
                wListaRed(17) = wDokrId.ToString
                wListaRed(18) = wTezina.ToString
                wListaRed(19) = wPaketi.ToString
                wListaRed(20) = wVolum.ToString
                wListaRed(21) = wOpis.ToString
                wListaRed(22) = wDevNar

                MojList.DodajRedica(wListaRed)


            End While

            rsZbNarac.Close()
            ' As in NacrtajEkran and IzvrsiPonistuvanje, an argument-less DodajRedica follows the
            ' loaded rows.
            MojList.DodajRedica()

            MojList.ZavrsiCrtanjeBezFokus()
            MojList.PocniBezFokus()


            If wKoiMark = "D" Then

                ' The totals are rounded to 3 decimals; Volumen uses the default ToString because
                ' there is no format field for it.
                lblTezina.Text = Math.Round(wTezinaVk, 3).ToString(bTezinaFormat)
                lblPaketi.Text = Math.Round(wPaketiVk, 3).ToString(bPaketiFormat)
                lblVolumen.Text = Math.Round(wVolumenVk, 3).ToString()
            End If

        Catch ex As Exception
            ' The reader is still Nothing when ExecuteReader itself failed, so Close gets its own
            ' Try with the error swallowed, and only the original message is shown.
            Try
                rsZbNarac.Close()
            Catch

            End Try
            MessageBox.Show(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Appends wSifDok after the last used slot wKolku, skipping blank codes and anything past the
    ''' array's upper bound. The blank test trims, but the untrimmed text is what gets stored.
    ''' Example: with a 4-slot array and wKolku at 3, a fifth code is dropped and wKolku stays 3.
    ''' </summary>
    Public Shared Sub DodajTipd(ByVal wSifDok As String, ByRef acTipd() As String, ByRef wKolku As Integer)
        Dim PomosString As String

        PomosString = wSifDok.Trim()
        If PomosString = "" Then Exit Sub

        If wKolku < UBound(acTipd) Then
            wKolku = wKolku + 1
            acTipd(wKolku) = wSifDok
        End If
    End Sub

    ''' <summary>
    ''' F4 reloads the "N" set and leaves txtSifraPrevFilter as it is, which "N" does not send
    ''' anyway. While cmdRaspr is disabled, Raspredelba ignores the key.
    ''' </summary>
    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = System.Windows.Forms.Keys.F4 Then
            Raspredelba("N")
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' In these three cells, "*" opens the current row's document through IzvMater.Naracka in "E"
    ''' mode using txtOe, txtDok and txtBroj, and "/" opens the CistoRazniOpcii menu. Both keys are
    ''' swallowed.
    ''' </summary>
    Private Sub txtDrg_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtImePrev.KeyPress, txtSifPrev.KeyPress, txtOeDokBroj.KeyPress
        Dim wStr As String

        wStr = e.KeyChar
        If wStr = "*" Then
            e.Handled = True
            PorakaCekajPredl.Javi()
            ' DoEvents lets the wait message paint before the blocking call.
            Application.DoEvents()
            IzvMater.Naracka("E", txtOe.Text, txtDok.Text, txtBroj.Text, False, "", DaNe.Da, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)

            PorakaCekajPredl.Brisi()
        ElseIf wStr = "/" Then
            e.Handled = True
            CistoRazniOpcii()
        End If

    End Sub

    ''' <summary>
    ''' Handles the row-mark keys. "+" or a space copies txtSifraPrevStavi and its name into the row
    ''' and marks it unconditionally, but only for a row with DokrID above 0 and a code to copy;
    ''' either way the cursor moves on. "-" clears the mark, and "." marks the row without touching
    ''' Sifra_Prev. Other keys, such as the "1" that AvtomatskaPodelba looks for, are left to the
    ''' text box.
    ''' </summary>
    Private Sub txtPlus_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPlus.KeyPress
        Dim wStr As String

        wStr = e.KeyChar
        If wStr = "+" Or wStr = " " Then
            e.Handled = True
            If Konv.TxtVoInt(txtDokrID.Text) > 0 AndAlso txtSifraPrevStavi.Text.Trim <> "" Then
                txtSifPrev.Text = txtSifraPrevStavi.Text
                txtImePrev.Text = lblImePrevStavi.Text
                MarkUslovno(txtDokrID.Text, txtSifPrevStar.Text.Trim, txtSifPrev.Text.Trim, True)
            End If

            MojList.OdiVoNarednaRedica()

        ElseIf wStr = "-" Then
            txtPlus.Text = " "
            e.Handled = True
            MojList.OdiVoNarednaRedica()

        ElseIf wStr = "*" Then
            e.Handled = True

            IzvMater.Naracka("E", txtOe.Text, txtDok.Text, txtBroj.Text, False, "", DaNe.Da, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)

        ElseIf wStr = "/" Then
            e.Handled = True
            CistoRazniOpcii()

        ElseIf wStr = "." Then
            e.Handled = True
            txtPlus.Text = wStr
            MojList.OdiVoNarednaRedica()

        End If

        ' The totals are recomputed after every key, including keys that changed nothing.
        PresmZbirovi()
    End Sub


    ''' <summary>
    ''' Sums Tezina, Paketi and Volumen over rows marked "+" or "."; rows marked "1" or left
    ''' unmarked are not counted. Example: two "+" rows with 2.5 and 1.25 give 3.75 in lblTezina.
    ''' </summary>
    Private Sub PresmZbirovi()
        Dim wBrRed As Integer
        Dim wSumaTezina, wSumaPaketi, wSumaVolumen As Decimal
        wSumaTezina = 0
        wSumaPaketi = 0
        wSumaVolumen = 0

        For wBrRed = 1 To MojList.BrojNaRedici()
            If MojList.Pole("plus", wBrRed) = "+" OrElse MojList.Pole("plus", wBrRed) = "." Then

                wSumaTezina += Konv.TxtVoDec(MojList.Pole("tezina", wBrRed))
                wSumaPaketi += Konv.TxtVoDec(MojList.Pole("paketi", wBrRed))
                wSumaVolumen += Konv.TxtVoDec(MojList.Pole("volumen", wBrRed))
            End If
        Next
        lblTezina.Text = wSumaTezina.ToString(bTezinaFormat)
        lblPaketi.Text = wSumaPaketi.ToString(bPaketiFormat)
        lblVolumen.Text = Math.Round(wSumaVolumen, 3).ToString()

    End Sub


    ''' <summary>
    ''' Exit callback for the sifprev cell. It passes the loaded and current codes to MarkUslovno
    ''' without forcing, so a row whose code is typed back to its original value loses its mark.
    ''' </summary>
    Private Function txtSifPrev_Izlez() As Boolean
        Dim wBesenaPrev As String
        Dim wPrev As String
        Dim wTekDokr As String

        wBesenaPrev = txtSifPrevStar.Text.Trim
        wPrev = txtSifPrev.Text.Trim
        wTekDokr = txtDokrID.Text.Trim

        MarkUslovno(wTekDokr, wBesenaPrev, wPrev, False)

        Return True

    End Function

    ''' <summary>
    ''' Only rows with DokrId above 0 are touched. A forced call or a changed code sets "+" and
    ''' locks the header through Cepnato. An unchanged code resets the mark to a space, even if it
    ''' had been "." or "1".
    ''' </summary>
    Private Sub MarkUslovno(ByVal wDokrId As String, ByVal wBesePrev As String, ByVal wSegaPrev As String, ByVal BezUslovno As Boolean)

        If Konv.TxtVoInt(wDokrId) > 0 Then
            If BezUslovno OrElse wBesePrev <> wSegaPrev Then
                txtPlus.Text = "+"
                Cepnato()
            Else
                txtPlus.Text = " "
            End If
        End If
    End Sub

    ''' <summary>
    ''' Locking the header is what holds a marked batch in place: with cmdRaspr disabled,
    ''' Raspredelba cannot reload the grid and discard the marks.
    ''' </summary>
    Private Sub Cepnato()
        OvozmoziKontroli(False)
    End Sub

    ''' <summary>
    ''' Nothing happens unless txtSifraPrevStavi.Enabled differs from the request, so that box's
    ''' state serves as the lock flag and repeated calls are harmless. The four type fields are
    ''' toggled only in four-field mode, and txtGrNar and the group fields are not toggled here.
    ''' </summary>
    Private Sub OvozmoziKontroli(ByVal Ovozm As Boolean)

        If txtSifraPrevStavi.Enabled <> Ovozm Then
            txtSifraPrevStavi.Enabled = Ovozm
            If MarkNarGrpTov <> "D" Then
                txtSifNarac.Enabled = Ovozm
                txtSifNarac2.Enabled = Ovozm
                txtSifNarac3.Enabled = Ovozm
                txtSifNarac4.Enabled = Ovozm
            End If

            txtLokacija.Enabled = Ovozm
            txtDatumPrev.Enabled = Ovozm
            txtDatPrevDo.Enabled = Ovozm

            cmdRaspr.Enabled = Ovozm
            cmdSiteIsprat.Enabled = Ovozm
            cmdSiteMarkirani.Enabled = Ovozm
        End If

    End Sub

    ''' <summary>
    ''' Turns the preview buttons off while CistPregled runs and back on afterwards.
    ''' </summary>
    Private Sub OvozmPregl(ByVal Ovozm As Boolean)

        cmdLista.Enabled = Ovozm
        cmdListaMarkirani.Enabled = Ovozm
        cmdListaSite.Enabled = Ovozm
        cmdTovarenList.Enabled = Ovozm
        cmdPecTranspNal.Enabled = Ovozm

    End Sub

    ''' <summary>
    ''' Returns the action keys for the left menu. One PosebniMaski setting gets a list of three;
    ''' otherwise there are nine entries, with "-" entries separating the groups.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim rgstr1() As String
        Dim rgstr0() As String

        If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
            ReDim rgstr1(2)

            rgstr1(0) = "a-zb-mark-prev"
            rgstr1(1) = "a-pregl-obicdokr"
            rgstr1(2) = "a-zatv-den-isp"

            DefMeniLevo = rgstr1
            Exit Function

        End If
        ReDim rgstr0(8)
        rgstr0(0) = "a-zb-mark-prev"
        rgstr0(1) = "a-zb-prev-form"
        rgstr0(2) = "-"
        rgstr0(3) = "a-pregl-zbdok"
        rgstr0(4) = "a-pregl-obicdokr"
        rgstr0(5) = "a-KontrZbDok"
        rgstr0(6) = "a-zatv-den-isp"
        rgstr0(7) = "-"
        rgstr0(8) = "a-otvzbfra"
        DefMeniLevo = rgstr0
    End Function

    ''' <summary>
    ''' The cleared filter also affects later previews and cmdNapraviDok_Click, both of which read
    ''' txtSifraPrevFilter.
    ''' </summary>
    Private Sub cmdRaspr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRaspr.Click

        txtSifraPrevFilter.Text = ""
        Raspredelba("N")

    End Sub

    Private Sub cmdSiteIsprat_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSiteIsprat.Click

        Raspredelba("S")

    End Sub

    Private Sub cmdSiteMarkirani_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSiteMarkirani.Click

        Raspredelba("D")

    End Sub

    Private Sub cmdAvtPodelNar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAvtPodelNar.Click

        AvtomatskaPodelba()
    End Sub

    ''' <summary>
    ''' cmdRaspr doubles as a busy flag. A call arriving while it is disabled, either during a load
    ''' or because OvozmoziKontroli has locked the header after a mark, returns at once. After
    ''' loading, focus goes to txtSifraPrevStavi for the next assignment.
    ''' </summary>
    Private Sub Raspredelba(ByVal wKoiMark As String)

        If cmdRaspr.Enabled = False Then Exit Sub

        cmdRaspr.Enabled = False


        PorakaCekajPredl.Javi()
        Application.DoEvents()

        ZemiFakturi(wKoiMark)
        PrikSumi(True)
        PorakaCekajPredl.Brisi()
        cmdRaspr.Enabled = True
        Me.ActiveControl = txtSifraPrevStavi


    End Sub


    ''' <summary>
    ''' Cancel path. It drops all marks by clearing the grid to one empty row, blanks both code
    ''' fields and the totals, and unlocks the header so Raspredelba can run again; nothing is
    ''' written.
    ''' </summary>
    Protected Overrides Sub IzvrsiPonistuvanje()

        txtSifraPrevFilter.Text = ""
        txtSifraPrevStavi.Text = ""
        lblTezina.Text = ""
        lblPaketi.Text = ""
        lblVolumen.Text = ""
        MojList.PocniCrtanje()
        MojList.BrisiLista()
        MojList.DodajRedica()
        MojList.ZavrsiCrtanjeBezFokus()
        MojList.PocniBezFokus()
        OvozmoziKontroli(True)
        DefKontrola(True)

    End Sub

    ''' <summary>
    ''' Writes marked rows one at a time, with no shared transaction, and a failed row does not stop
    ''' the loop. Afterwards the header is unlocked before Raspredelba("N"), because while it is
    ''' locked Raspredelba returns without loading. The assigned code then moves into the filter
    ''' field.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim wBroj As Integer
        Dim wBesenaPrev, wSegaPrev, wPlus, wSifOe, wSifNar, wBrojDok, wOpis As String
        Dim wDokrId As Integer
        Dim wUspesno As Boolean
        Dim wProdolzi As Boolean
        OvozmoziKontroli(False)
        DefKontrola(True)


        For wBroj = 1 To MojList.BrojNaRedici
            wBesenaPrev = MojList.Pole("besesifprev", wBroj)
            wSegaPrev = MojList.Pole("sifprev", wBroj).Trim
            wDokrId = Konv.TxtVoInt(MojList.Pole("dokrid", wBroj))
            wPlus = MojList.Pole("plus", wBroj)

            ' A row is taken when it is marked "+" with DokrId above 0, or marked "." while
            ' txtSifraPrevStavi has text. Example: a "." row with an empty sifprev and a header
            ' code of 7 is written with 7, while the same row with an empty header is skipped.
            If (wPlus = "+" AndAlso wDokrId > 0) OrElse (wPlus = "." AndAlso txtSifraPrevStavi.Text <> "") Then
                wSifOe = Konv.ObjVoStr(MojList.Pole("sifoe", wBroj))
                wSifNar = Konv.ObjVoStr(MojList.Pole("sifdok", wBroj))
                wBrojDok = Konv.ObjVoStr(MojList.Pole("brdok", wBroj))
                wOpis = Konv.ObjVoStr(MojList.Pole("opis", wBroj))

                If wPlus = "." AndAlso wSegaPrev = "" Then
                    wSegaPrev = txtSifraPrevStavi.Text
                End If

                wProdolzi = True

                If wProdolzi Then
                    If NarPoLokacPrevoz = "D" Then
                        wUspesno = PostaviPrevoznikPoLokac(wDokrId, wSegaPrev, Konv.ObjVoStr(MojList.Pole("lokac", wBroj)))
                    Else
                        wUspesno = PostaviPrevoznik(wSifOe, wSifNar, wBrojDok, wSegaPrev, wOpis, txtIsporaka.Text)
                    End If

                    ' Printing needs a successful write, the ticked checkbox and all four values
                    ' non-empty, so a "+" row whose code was cleared is written but not printed.
                    If wUspesno AndAlso chkOdmaPecNar.Checked AndAlso wSifOe <> "" AndAlso wSifNar <> "" AndAlso wBrojDok <> "" AndAlso wSegaPrev <> "" Then
                        IzvMater.Naracka("P", wSifOe, wSifNar, wBrojDok, False, "", DaNe.Da, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
                    End If

                End If

            End If

        Next


        OvozmoziKontroli(True)

        Raspredelba("N")
        ' Putting the code into the filter means the next "S" or "D" load, and the previews, pick
        ' it up.
        txtSifraPrevFilter.Text = txtSifraPrevStavi.Text
        txtSifraPrevStavi.Text = ""

    End Sub

    ''' <summary>
    ''' Decides whether amount wIznos may be added for customer wSifKup on the given document. An
    ''' empty customer passes. A division id from UnvFin.ImaLimitPoDiv selects the per-division
    ''' rules. Otherwise LimitDolzi from BazaKomint applies, and a limit of 0 or less, or a failed
    ''' load, means no check and a result of True.
    ''' </summary>
    Private Function DozvLimit(ByVal wSifKup As String, ByVal wIznos As Decimal, ByVal wSifOE As String, ByVal wSifNar As String, ByVal wBrNar As String) As Boolean


        If wSifKup = "" Then
            Return True
        End If


        Dim wGreskaK As Greski
        Dim wPoDiv As Boolean
        Dim wValid As Boolean = True
        Dim wBazaKomint As New BazaKomint

        Dim wSaldo, wSaldoDiv, wLimit As Decimal
        Dim wDivID As Integer = 0
        wLimit = 0
        UnvFin.ImaLimitPoDiv(wSifKup, wDivID) ' 0 - zatvorena,  nema limit
        If wDivID > 0 Then
            wPoDiv = True
        Else
            wPoDiv = False
            If wBazaKomint.Podigni(wSifKup, PodigniOpcii.Postoecki, wGreskaK) Then
                wLimit = wBazaKomint.LimitDolzi
            End If

        End If

        If wLimit > 0 OrElse wPoDiv Then

            Dim ListaDivizii() As String
            Dim SifraDiv As String
            Dim LimitDoDiv As Decimal
            If wPoDiv Then
                UnvFin.SaldoKup(wSifKup, False, wSaldoDiv, wSaldo, -1)
                ' In division mode, any wSaldo above 0.9 from the SaldoKup call with -1 refuses
                ' outright, before the division is looked up.
                If wSaldo > 0.9 Then
                    Msg.Por("imadospdol", "Komint: " & wSifKup)
                    Return False
                End If
                ' The document must map to exactly one non-empty division. OpredeliDivizija leaves
                ' one empty slot when there are no rows (message imaartbezdiv) and more than one
                ' slot when several divisions come back (message artrazldiv).
                OpredeliDivizija(ListaDivizii, wSifOE, wSifNar, wBrNar)
                If UBound(ListaDivizii) > 0 Then
                    Msg.Por("artrazldiv", "Komint: " & wSifKup)
                    Return False
                End If
                If ListaDivizii(0) = "" Then
                    Msg.Por("imaartbezdiv", "Komint: " & wSifKup)
                    Return False
                End If
                SifraDiv = ListaDivizii(0)
                LimitDoDiv = 0
                UnvFin.DajLimitZaDivizija(wSifKup, Konv.TxtVoInt(SifraDiv), LimitDoDiv, wSaldoDiv)
                ' Example: a saldo of 9,500 plus an amount of 600 against a limit of 10,000 is 100
                ' over, so it is refused; anything up to 1 over passes.
                If wSaldoDiv + wIznos - LimitDoDiv > 1 Then ' malenku dozvoluva za zaokruzuvanje vo surovo Win Dez-Bin
                    Msg.Por("nadminat-limit", "(limit=" & LimitDoDiv.ToString & ") za " & (wSaldoDiv + wIznos - LimitDoDiv).ToString & " Komint: " & wSifKup)
                    Return False
                End If
            Else
                UnvFin.SaldoKup(wSifKup, False, wSaldoDiv, wSaldo)
                Dim WResDoDiv As Decimal = wSaldoDiv + wIznos - wLimit
                ' The tolerance here is 0.9. Example: limit 5,000, saldo 4,800 and amount 200.95
                ' give 0.95 over. With bVednasLimit "Z" that refuses; otherwise the user is asked
                ' with No as the default, and answering No refuses.
                If WResDoDiv > 0.9 Then ' malenku dozvoluva za zaokruzuvanje vo surovo Win Dez-Bin
                    If bVednasLimit = "Z" Then
                        Msg.Por("nadminat-limit", "(limit=" & wLimit.ToString & ") za " & WResDoDiv.ToString & " Komint: " & wSifKup)
                        Return False
                    Else
                        If Not Msg.Norrelor("nadminat-limit", " Komint: " & wSifKup & "(limit=" & wLimit.ToString & ") za " & WResDoDiv.ToString & " den", DaNe.Ne, True) Then
                            Return False
                        End If

                    End If

                End If
            End If

        End If

        Return wValid

    End Function

    ''' <summary>
    ''' Collects each Sifra_Div row from sp_DajDivzaNaracka into wSifDiv. The array starts as one
    ''' empty element, so zero rows leave UBound 0 holding "", and the first row overwrites that
    ''' slot. On an error, the rows read so far are kept and the message is shown.
    ''' </summary>
    Private Sub OpredeliDivizija(ByRef wSifDiv() As String, ByVal wSifOE As String, ByVal wSifNar As String, ByVal wBrNar As String)
        Dim wIndeks As Integer = -1
        Dim SqlNar As SqlCommand
        Dim rsDiv As SqlDataReader = Nothing
        SqlNar = New SqlCommand
        ReDim wSifDiv(0)
        Try
            With SqlNar
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajDivzaNaracka"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", wSifOE))
                .Parameters.Add(New SqlParameter("@Sifra_Nar", wSifNar))
                .Parameters.Add(New SqlParameter("@Broj_Nar", wBrNar))
                rsDiv = .ExecuteReader
            End With

            While rsDiv.Read
                wIndeks += 1
                ReDim Preserve wSifDiv(wIndeks)
                wSifDiv(wIndeks) = Konv.ObjVoStr(rsDiv("Sifra_Div"))
            End While

            rsDiv.Close()

        Catch ex As Exception
            If rsDiv IsNot Nothing AndAlso Not rsDiv.IsClosed Then rsDiv.Close()
            MessageBox.Show(ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Writes Sifra_Prev, Opis and Smena for one document through SP_ZapisiPrevoznikVoNarac on the
    ''' shared connection cn, joining GolTrans when one is given. It returns False without touching
    ''' the database if Sifra_Oe is blank after trimming or if the document code or number is empty.
    ''' A blank Sifra_Prev is sent as NULL. A return value of 0 means success, and an exception is
    ''' shown in a message box and also yields False.
    ''' </summary>
    Public Shared Function PostaviPrevoznik(ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrojDok As String, ByVal wNovaSifraPrev As String, ByVal wopis As String, ByVal wSmena As String, Optional ByVal GolTrans As SqlTransaction = Nothing) As Boolean
        Dim wRezultat As Boolean
        If wSifOe.Trim = "" OrElse wSifDok = "" OrElse wBrojDok = "" Then
            Return False
        End If

        Dim PrevoznikCommand As SqlCommand = New SqlCommand
        Dim SPPostaviPrev As String = "SP_ZapisiPrevoznikVoNarac"

        Try
            With PrevoznikCommand
                .CommandType = CommandType.StoredProcedure
                .CommandText = SPPostaviPrev
                .Connection = cn
                If Not GolTrans Is Nothing Then
                    .Transaction = GolTrans
                End If
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe", wSifOe))
                .Parameters.Add(New SqlParameter("@Sifra_Nar", wSifDok))
                .Parameters.Add(New SqlParameter("@Broj_Nar", wBrojDok))
                .Parameters.Add(New SqlParameter("@Opis", wopis))
                .Parameters.Add(New SqlParameter("@Sifra_Prev", IIf(wNovaSifraPrev.Trim = "", DBNull.Value, wNovaSifraPrev)))
                .Parameters.Add(New SqlParameter("@Smena", wSmena))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    wRezultat = True
                Else
                    wRezultat = False
                End If
            End With

        Catch ex As Exception
            wRezultat = False
            MessageBox.Show(ex.GetBaseException().ToString() + " " + ex.Message)
        End Try
        Return wRezultat

    End Function

    ''' <summary>
    ''' Location variant keyed by NarID. An id of 0 or less returns False before any database call,
    ''' and an empty location or code is sent as NULL. It follows the same return-value and
    ''' exception rules as PostaviPrevoznik.
    ''' </summary>
    Public Shared Function PostaviPrevoznikPoLokac(ByVal wNarID As Integer, ByVal wNovaSifraPrev As String, ByVal wLokacii As String, Optional ByVal GolTrans As SqlTransaction = Nothing) As Boolean
        Dim wRezultat As Boolean


        Dim PrevLokCommand As SqlCommand = New SqlCommand
        Dim SPPostaviPrev As String = "SP_ZapisiPrevoznikVoNarPoLok"

        If wNarID <= 0 Then
            Return False
        End If

        Try
            With PrevLokCommand
                .CommandType = CommandType.StoredProcedure
                .CommandText = SPPostaviPrev
                .Connection = cn
                If Not GolTrans Is Nothing Then
                    .Transaction = GolTrans
                End If
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@NarID", wNarID))
                .Parameters.Add(New SqlParameter("@Lokacija", IIf(wLokacii = "", DBNull.Value, wLokacii)))
                .Parameters.Add(New SqlParameter("@Sifra_Prev", IIf(wNovaSifraPrev.Trim = "", DBNull.Value, wNovaSifraPrev)))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()

                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    wRezultat = True
                Else
                    wRezultat = False
                End If

            End With
        Catch ex As Exception
            wRezultat = False
            MessageBox.Show(ex.GetBaseException().ToString() + " " + ex.Message)

        End Try

        Return wRezultat


    End Function


    Private Sub cmdLista_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdLista.Click
        CistPregled("N")
    End Sub

    Private Sub cmdTovarenList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdTovarenList.Click
        CistPregled("T")
    End Sub

    Private Sub cmdListaMarkirani_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdListaMarkirani.Click
        CistPregled("D")
    End Sub

    Private Sub cmdLista_Site(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdListaSite.Click
        CistPregled("S")
    End Sub

    ''' <summary>
    ''' Runs the IzvMater.PregZbNarac preview. The filter code is kept only for modes "D", "S" and
    ''' "T", and "T" also switches the order argument to "T". The sort is "D" when chKojDatum is
    ''' ticked and "N" otherwise. The type list always comes from the txtGrNar group through
    ''' FormListaNar, whatever the MarkNarGrpTov mode. An exception is shown in a message box.
    ''' </summary>
    Private Sub CistPregled(ByVal wKoiMark As String)
        Dim wListaNar As String
        Dim wSifPrev As String
        Dim wSorti As String
        Dim wPregRedosled As String


        OvozmPregl(False)

        wSifPrev = txtSifraPrevFilter.Text.Trim

        If (wKoiMark <> "D" AndAlso wKoiMark <> "S" AndAlso wKoiMark <> "T") OrElse wSifPrev = "" Then
            wSifPrev = ""
        End If

        FormListaNar(wListaNar)
        wPregRedosled = "D"
        If wKoiMark = "T" Then
            wPregRedosled = "T"
        End If


        If chKojDatum.Checked Then
            wSorti = "D"
        Else
            wSorti = "N"
        End If

        PorakaCekajTemp.Javi()
        Application.DoEvents()
        Try

            Call IzvMater.PregZbNarac("E", txtSifOe.Text, txtDatumPrev.Value, txtDatPrevDo.Value, "", "", wListaNar, wSifPrev, wKoiMark, wPregRedosled, DaNe.Da, DaNe.Da, "", "", "", Podreduvanje.Nema, txtSifKomerc.Text, "", DaNe.Ne, "", "", "", txtSifra_Kup.Text, wSorti, txtIsporaka.Text, NarPoLokacPrevoz)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        PorakaCekajTemp.Brisi()

        OvozmPregl(True)
        DefKontrola(False)

    End Sub

    ''' <summary>
    ''' Builds and saves a new document of type SifDokPren in unit SifOeMag from the rows that
    ''' sp_Pregl_ZbNaracTovList returns for documents marked with the code in txtSifraPrevFilter.
    ''' That code must load an existing record with a Sifra_OE, which becomes Sifra_prim; otherwise
    ''' a message is shown and nothing is built.
    ''' </summary>
    Private Sub cmdNapraviDok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNapraviDok.Click

        Dim SqlNar As SqlCommand
        Dim rsDokr As SqlDataReader
        Dim wListaNar As String
        Dim wGreski As Greski
        Dim wBrStavki As Integer
        Dim BazaD As BazaDokr
        Dim BazaPrev As BazaPrevoznik
        Dim BazaTD As BazaTipDok
        Dim wSifDob As String
        Dim wNiza() As String
        Dim ZaglDokr(-1) As Stavr

        Try
            BazaPrev = New BazaPrevoznik
            With BazaPrev
                If .Podigni(txtSifraPrevFilter.Text, PodigniOpcii.Postoecki, wGreski) Then
                    If .Sifra_OE = "" Then
                        MessageBox.Show("Vnesete vo koja org.ed. e prevoznikot")
                        Exit Sub
                    End If
                    wSifDob = .Sifra_OE
                Else
                    MessageBox.Show("Vnesete vo koja org.ed. e prevoznikot")
                    Exit Sub
                End If
            End With


            Call FormListaNar(wListaNar)

            SqlNar = New SqlCommand


            With SqlNar
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutStd()
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                .CommandText = "sp_Pregl_ZbNaracTovList"

                ' @Sifra_OE goes as NULL when blank and as an integer otherwise; the type list,
                ' Sifra_Pat and Sifra_Kup are also sent as NULL when empty.
                .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(txtSifOe.Text = "", DBNull.Value, Konv.ObjVoInt(txtSifOe.Text))))

                .Parameters.Add(New SqlParameter("@Datum_Od", txtDatumPrev.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatPrevDo.Value))
                .Parameters.Add(New SqlParameter("@Broj_Dok_Od", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Broj_Dok_Do", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", IIf(wListaNar = "", DBNull.Value, wListaNar)))
                .Parameters.Add(New SqlParameter("@KojIzv", "S"))

                .Parameters.Add(New SqlParameter("@Markiran", "D"))


                .Parameters.Add(New SqlParameter("@Sifra_Prev", txtSifraPrevFilter.Text))
                .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(txtSifKomerc.Text = "", DBNull.Value, txtSifKomerc.Text)))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(txtSifra_Kup.Text = "", DBNull.Value, txtSifra_Kup.Text)))
                If chKojDatum.Checked Then
                    .Parameters.Add(New SqlParameter("@KojDatum", "D"))
                End If

                rsDokr = .ExecuteReader()
            End With

            wBrStavki = -1
            With rsDokr
                While .Read

                    ' Items are numbered from 1 in read order; the mag price copies the document
                    ' price, and the base percent is copied into STPOsnPren.
                    wBrStavki += 1
                    ReDim Preserve ZaglDokr(wBrStavki)


                    ZaglDokr(wBrStavki).STRBr = wBrStavki + 1

                    ZaglDokr(wBrStavki).STSifra_Art = Convert.ToString(rsDokr("Sifra_Art"))

                    ZaglDokr(wBrStavki).STKolic = Konv.ObjVoDec(rsDokr("Kolic"))
                    ZaglDokr(wBrStavki).STDokCena = Konv.ObjVoDec(rsDokr("DogCena"))

                    ZaglDokr(wBrStavki).STPOsn = Konv.ObjVoDec(rsDokr("ProcOsn"))

                    ZaglDokr(wBrStavki).STPTar = Konv.ObjVoStr(rsDokr("Sifra_Tar"))

                    ZaglDokr(wBrStavki).STMagCena = ZaglDokr(wBrStavki).STDokCena
                    ZaglDokr(wBrStavki).STNabCena = 0

                    ZaglDokr(wBrStavki).STVlIzl = "I"

                    ZaglDokr(wBrStavki).STPOsnPren = ZaglDokr(wBrStavki).STPOsn


                    ZaglDokr(wBrStavki).STDobav = ""
                    ZaglDokr(wBrStavki).STDanDokCena = TekParam.Cena1SoDanok
                    ZaglDokr(wBrStavki).STDanMagCena = TekParam.Cena1SoDanok
                    ZaglDokr(wBrStavki).STCenaIznos = "N"
                    ZaglDokr(wBrStavki).STKod_Danok = "D"
                    ZaglDokr(wBrStavki).STKontrSer = ""
                    ZaglDokr(wBrStavki).STTros = ""
                    ZaglDokr(wBrStavki).STImeMat = ""
                    ZaglDokr(wBrStavki).STEdMera = ""
                    ZaglDokr(wBrStavki).STUces = 0

                End While

                .Close()

            End With

            BazaD = New BazaDokr
            BazaTD = New BazaTipDok
            ' Kto takes the first whitespace-separated word of KoeKto for SifDokPren, or an empty
            ' string when that type cannot be loaded.
            If BazaTD.Podigni(SifDokPren, PodigniOpcii.Postoecki, wGreski) Then
                wNiza = BazaTD.KoeKto.Trim.Split
            Else
                ReDim wNiza(1)
                wNiza(0) = ""
                wNiza(1) = ""
            End If

            With BazaD
                .Odnovo()
                .ForsNov = True
                .Sifra_oe = SifOeMag
                .Sifra_dok = SifDokPren

                .Broj_dok = .SledenBroj
                .Sifra_prim = wSifDob
                .Imadodatna = "D"
                .Broj_nal = 0
                .Identif_Br = ""

                .Ispratnica = ""
                .Opis = ""
                .Sifra_Kup = ""
                .Sifra_Obj = ""
                .Datum_dok = Date.Today
                .Uces = 0
                .Kasa = 0
                .KasaPoDDV = 0
                .Rok = 0
                .Sifra_Pat = ""
                .SerBr = ""
                .Kurs = 1
                .KojaVal = ""
                .Marza = 0
                .Magvr = 0
                .MagVrDan = 0
                .Danok1 = 0
                .Danok2 = 0
                .Pdanok1 = 0
                .Pdanok2 = 0
                .PTrosok = 0
                .DanDokCena = TekParam.Cena1SoDanok
                .DanMagCena = TekParam.Cena1SoDanok
                .CenaIznos = ""
                .ProcMarza = 0
                .TekstPosle = ""
                .TekstPred = ""
                .Kto = wNiza(0)
                .Kod_Danok = ""
            End With

            BazaD.Stavki = ZaglDokr

            BazaD.NajdiSmestiZbirovi("D", "D", "")

            ' Printing follows only a successful save. The user chooses how many copies of the
            ' invoice to print, and when transp_nal_odmapec is "D", TovarenList runs once for each
            ' requested transport copy.
            If BazaD.Zacuvaj(wGreski) Then
                Dim wBroj As Integer = 1
                If Izbor.Opcii("pec-dokumenti", "kolku-izlezni", wBroj) Then
                    IzvMater.FakturaKalkulacija("P", BazaD.Sifra_oe.ToString(), BazaD.Sifra_dok.ToString(), BazaD.Broj_dok.ToString(), wSifDob, TipObrazec.IspratnicaSoVrednost, False, DaNe.Ne, wBroj, KojaCena.DogCena, KojaCena.DogCena, "D", DaNe.Ne, DaNe.Da, DaNe.Ne)
                End If

                If TekParam.ZemiStr("transp_nal_odmapec") = "D" Then
                    Dim wBrojTransp As Integer = 0
                    If Izbor.Opcii("pec-dokumenti", "kolku-transportni", wBrojTransp) Then
                        Application.DoEvents()
                        For wBrTransp As Integer = 1 To wBrojTransp
                            IzvMater.TovarenList("P", BazaD.Sifra_oe, BazaD.Sifra_dok, BazaD.Broj_dok, "", False, 1, DaNe.Ne, DaNe.Da)
                        Next
                    End If
                End If

            End If


        Catch ex As Exception
            MessageBox.Show(ex.Message)


        End Try


    End Sub

    ''' <summary>
    ''' Normalises the group code to trimmed upper case and shows its name. A code that DajGrDok
    ''' does not know is cleared together with the name.
    ''' </summary>
    Private Sub txtGrNar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrNar.Validated
        Dim wSifGrDok As String
        Dim wImeDok As String

        wSifGrDok = txtGrNar.Text.Trim.ToUpper
        txtGrNar.Text = wSifGrDok
        If wSifGrDok = "" Then
            lblImeGrNar.Text = ""
        Else
            If BazaTenokGrDok.DajGrDok(wSifGrDok, wImeDok) Then
                lblImeGrNar.Text = wImeDok
            Else
                txtGrNar.Text = ""
                lblImeGrNar.Text = ""
            End If
        End If

    End Sub

    ''' <summary>
    ''' Fills acTipd with the codes of group members whose Dok_Ili_Nar is "N". The array is
    ''' re-dimensioned to one slot more than the member count, discarding the caller's contents, but
    ''' only when the lookup succeeds; otherwise the array and wKolkuTipd stay as they were.
    ''' Example: three members, two of kind "N", give a 4-slot array with wKolkuTipd at 1.
    ''' </summary>
    Private Sub DodajTipNarOdGrupa(ByRef acTipd() As String, ByRef wKolkuTipd As Integer)
        Dim wSifGrDok As String
        Dim wNizaGrupa As BazaTenokGrDok.GrDokStru()
        Dim ii As Integer
        wSifGrDok = txtGrNar.Text.Trim.ToUpper
        ReDim wNizaGrupa(-1)
        If Not BazaTenokGrDok.DajSGrDok(wSifGrDok, wNizaGrupa) Then
            Exit Sub
        End If
        If wNizaGrupa Is Nothing Then
            Exit Sub
        End If
        Dim uBraStav As Integer
        uBraStav = wNizaGrupa.Length
        ReDim acTipd(uBraStav)
        For ii = 0 To uBraStav - 1
            If wNizaGrupa(ii).Dok_Ili_Nar = "N" Then
                DodajTipd(wNizaGrupa(ii).Sifra_DokNar.ToString(), acTipd, wKolkuTipd)

            End If
        Next


    End Sub

    ''' <summary>
    ''' Joins the group's type codes with commas, so "12" and "15" give "12,15". No codes give an
    ''' empty string, which cmdNapraviDok_Click sends as NULL.
    ''' </summary>
    Private Sub FormListaNar(ByRef wListaNar As String)
        Dim wListaTipNar(3) As String
        Dim II As Integer
        Dim wIni As Integer

        'Selektiraj tipovi naracki
        wListaTipNar(0) = ""
        wListaTipNar(1) = ""
        wListaTipNar(2) = ""
        wListaTipNar(3) = ""

        wIni = -1

        Call DodajTipNarOdGrupa(wListaTipNar, wIni)

        wListaNar = ""

        For II = 0 To wIni
            If wListaNar <> "" Then wListaNar = wListaNar & ","

            wListaNar = wListaNar & wListaTipNar(II)

        Next II


    End Sub

    ''' <summary>
    ''' Refuses anything that UnvNarForm does not report as an original document. Otherwise it looks
    ''' up the main document ids, using 0 when none is found. It clones the document under wGlavnaID
    ''' without its items and saves the clone, recomputing totals first for the DaNe.Ne kind. The
    ''' new record is then opened with action "a-profak", or "a-devnar" for DaNe.Da. The grid
    ''' reloads with "N" only when every step succeeded.
    ''' </summary>
    Private Sub DopolniNaracka(ByVal Sifra_oe As String, ByVal Sifra_nar As String, ByVal Broj_nar As String, ByVal DaliDevizna As DaNe)

        If Not UnvNarForm.DaliEOriginalnaNaracka(Sifra_oe, Sifra_nar, Broj_nar, DaliDevizna) Then
            Msg.Por("nar-orig-ne")
            Exit Sub
        End If

        Dim wSifOe As String = Sifra_oe
        Dim wSifNar As String = Sifra_nar
        Dim wBroj_Nar As String = Broj_nar
        Dim wBroj_Dok As String = ""


        Dim wDokrId As Integer, wGlavnaID As Integer
        Dim wPomID As Integer = 0

        If Not UnvNarForm.NajdiParametriGlavnaNarOdPodNar(wSifOe, wSifNar, wBroj_Nar, wBroj_Dok, wDokrId, wGlavnaID, wPomID) Then
            wDokrId = 0
            wGlavnaID = 0
        End If


        If DaliDevizna = DaNe.Ne Then

            Dim baznNar As BazaNaracki
            Dim baznNar1 As BazaNaracki
            Dim wGreski As Greski

            baznNar = New BazaNaracki
            baznNar1 = New BazaNaracki
            If Not baznNar.Podigni(Sifra_oe, Sifra_nar, Broj_nar, PodigniOpcii.Postoecki, wGreski) Then
                Exit Sub
            End If
            UnvNarForm.KlonirajNaracka(baznNar1, baznNar, wGlavnaID.ToString)
            baznNar1.Stavki = Nothing
            baznNar1.NajdiSmestiZbirovi(baznNar.DanDokCena, baznNar.DanMagCena, "")
            If Not baznNar1.Zacuvaj(wGreski) Then Exit Sub


            MeniAktSite.MeniAkt("a-profak", baznNar1.Sifra_oe & "," & baznNar1.Sifra_Nar & "," & baznNar1.Broj_Nar, baznNar.NarID.ToString, "NADV", Me)
        Else

            Dim baznNar As BazaDevNar
            Dim baznNar1 As BazaDevNar
            Dim wGreski As Greski

            baznNar = New BazaDevNar
            baznNar1 = New BazaDevNar
            If Not baznNar.Podigni(Sifra_oe, Sifra_nar, Broj_nar, PodigniOpcii.Postoecki, wGreski) Then
                Exit Sub
            End If
            UnvNarForm.KlonirajDevNar(baznNar1, baznNar, wGlavnaID.ToString)
            baznNar1.MatDevNarStavki = Nothing
            If Not baznNar1.Zacuvaj(wGreski) Then Exit Sub


            MeniAktSite.MeniAkt("a-devnar", baznNar1.Sifra_oe & "," & baznNar1.Sifra_Nar & "," & baznNar1.Broj_DevN, baznNar.DevNarID.ToString, "NADV", Me)

        End If
        ZemiFakturi("N")

    End Sub

    ''' <summary>
    ''' Options menu for the current row. wOpcija is 1-based and follows the order of MozniOpc, and
    ''' the sixth entry exists only when bAvtPodelNarPoSto is set. Every option works from txtOe,
    ''' txtDok, txtBroj and txtDev of the current row.
    ''' </summary>
    Private Sub CistoRazniOpcii()
        Dim wOpcija As Integer = 1
        Dim MozniOpc() As String
        Dim wDefBr As Integer

        ReDim MozniOpc(4)

        MozniOpc(0) = resTek.GetStrRob("dopolninar")
        MozniOpc(1) = resMeniTek.GetStrRob("a-podelnar")
        MozniOpc(2) = resTek.GetStrRob("preglDodNar")
        MozniOpc(3) = resTek.GetStrRob("otvRealNar")
        MozniOpc(4) = resTek.GetStrRob("m-podelNar-Fakt")

        If bAvtPodelNarPoSto <> "" Then
            wDefBr = UBound(MozniOpc)
            ReDim Preserve MozniOpc(wDefBr + 1)
            MozniOpc(wDefBr + 1) = resTek.GetStrRob("m-AvtPodelNar")
        End If

        If Izbor.OpciiGrp("prazen", MozniOpc, wOpcija) Then

            If wOpcija = 1 Then
                PorakaPregled.Javi()
                Application.DoEvents()
                Dim wDaliDev As DaNe = DaNe.Ne
                If txtDev.Text.Trim = "D" Then wDaliDev = DaNe.Da
                Call DopolniNaracka(txtOe.Text, txtDok.Text, txtBroj.Text, wDaliDev)
                PorakaPregled.Brisi()
            ElseIf wOpcija = 2 Then
                Application.DoEvents()
                Dim wDaliDev As DaNe = DaNe.Ne
                If txtDev.Text.Trim = "D" Then wDaliDev = DaNe.Da
                ' Option 2 reloads the grid right after Show returns; option 5 does not reload.
                Dim frmPodelNar = New ObrPodelNar("a-podelnar", txtOe.Text, txtDok.Text, txtBroj.Text, Me, "N")
                frmPodelNar.Show()
                ZemiFakturi("N")

            ElseIf wOpcija = 3 Then
                Dim wDokrId As Integer
                Dim wGlavnaID As Integer
                Dim wPomID As Integer = 0
                ' When no main document is found, the row's own DokrId is used instead.
                If Not UnvNarForm.NajdiParametriGlavnaNarOdPodNar(txtOe.Text, txtDok.Text, txtBroj.Text, "", wDokrId, wGlavnaID, wPomID) Then
                    wDokrId = Konv.TxtVoInt(txtDokrID.Text)
                End If
                UnvNarForm.PrikaziPodNaracki(wDokrId, txtDev.Text)


            ElseIf wOpcija = 4 Then
                Dim ListaNar() As Integer
                UnvNarForm.PrikPodNaracki(txtOe.Text, txtDok.Text, txtBroj.Text, 0, txtDev.Text.Trim, True, "D", "", True, ListaNar)
                ' The documents are opened only when the list holds at least two entries, that is,
                ' an upper bound above 0.
                If Not ListaNar Is Nothing AndAlso UBound(ListaNar) > 0 Then
                    UnvNarForm.OvotriNaracki(ListaNar)
                End If

            ElseIf wOpcija = 5 Then
                Application.DoEvents()
                Dim wDaliDev As DaNe = DaNe.Ne
                If txtDev.Text.Trim = "D" Then wDaliDev = DaNe.Da
                Dim frmPodelNar = New ObrPodelNar("a-podelnar", txtOe.Text, txtDok.Text, txtBroj.Text, Me, "D")
                frmPodelNar.Show()


            ElseIf wOpcija = 6 Then

                Application.DoEvents()
                Dim wDaliDev As DaNe = DaNe.Ne
                If txtDev.Text.Trim = "D" Then wDaliDev = DaNe.Da
                Dim uspeh As Boolean

                Dim wPorAvtP As String = ""

                Dim wSifOEWHM As String = ""

                Dim AvtPodelNarWHM As WHM_AvtPodelNar = UnvNarForm.DajAvtPodelNarPoSto(bAvtPodelNarPoSto)
                ' The picking-zone mode needs a unit. It takes modPrv.Koj_WHM_Magacin_Sum first,
                ' then a dialog when WHM_Def_Org is empty or "S", and otherwise WHM_Def_Org
                ' itself; an empty result stops with a message.
                If AvtPodelNarWHM = WHM_AvtPodelNar.ZalihaPickingZona Then
                    If modPrv.Koj_WHM_Magacin_Sum.Trim <> "" Then
                        wSifOEWHM = modPrv.Koj_WHM_Magacin_Sum.Trim
                    ElseIf TekParam.WHM_Def_Org = "" OrElse TekParam.WHM_Def_Org = "S" Then
                        Dim frmOE As New NorrelorOrg("a-qwe", "", "Org.Ed.  WMS:")
                        frmOE.ShowDialog()
                        wSifOEWHM = frmOE.txtSifOe.Text.Trim

                    Else
                        wSifOEWHM = TekParam.WHM_Def_Org
                    End If
                    If wSifOEWHM.Trim = "" Then
                        Msg.Por("AvtPodelNar-NemaOEWHM")
                        Exit Sub
                    End If
                End If

                uspeh = UnvNarForm.AvtPodelNarSporedTip(Konv.ObjVoInt(txtOe.Text), Konv.ObjVoInt(txtDok.Text), Konv.ObjVoInt(txtBroj.Text), wDaliDev, AvtPodelNarWHM, wPorAvtP, wSifOEWHM)
                If uspeh Then
                    Msg.Por("AvtPodelNarUspeh")
                Else
                    MsgBox(txtOe.Text & "-" & txtDok.Text & "/" & txtBroj.Text & " " & wPorAvtP)
                End If
                ZemiFakturi("N")


            End If

        End If

    End Sub

    ''' <summary>
    ''' Splits each row marked "1" with DokrID above 0, using the same unit selection as option 6 of
    ''' CistoRazniOpcii. Each failure is shown with its key and counted without stopping the loop.
    ''' The header is unlocked before Raspredelba("N") so that the reload is not skipped.
    ''' </summary>
    Private Sub AvtomatskaPodelba()
        Dim wPlus, wPod, wSifOEWHM, wDev As String
        Dim wDokrID, wBrStav, wOe, wDok, wBrDok As Integer
        Dim wBrredica As Integer
        Dim wDaliDev As DaNe
        Dim wUspesnaPod As Boolean
        Dim wBrGres As Integer


        OvozmoziKontroli(False)
        DefKontrola(True)
        cmdAvtPodelNar.Enabled = False

        PorakaCekajPredl.Javi()
        Application.DoEvents()

        wBrStav = MojList.BrojNaRedici
        wUspesnaPod = False


        wSifOEWHM = ""
        Dim AvtPodelNarWHM As WHM_AvtPodelNar = UnvNarForm.DajAvtPodelNarPoSto(bAvtPodelNarPoSto)
        If AvtPodelNarWHM = WHM_AvtPodelNar.ZalihaPickingZona Then
            If modPrv.Koj_WHM_Magacin_Sum.Trim <> "" Then
                wSifOEWHM = modPrv.Koj_WHM_Magacin_Sum.Trim
            ElseIf TekParam.WHM_Def_Org = "" OrElse TekParam.WHM_Def_Org = "S" Then
                Dim frmOE As New NorrelorOrg("a-qwe", "", "Org.Ed.  WMS:")
                frmOE.ShowDialog()
                wSifOEWHM = frmOE.txtSifOe.Text.Trim

            Else
                wSifOEWHM = TekParam.WHM_Def_Org
            End If
            ' This early exit restores the lock, the button and the wait message that were set at
            ' the start.
            If wSifOEWHM.Trim = "" Then
                Msg.Por("AvtPodelNar-NemaOEWHM")
                OvozmoziKontroli(True)
                cmdAvtPodelNar.Enabled = True
                PorakaCekajPredl.Brisi()
                Exit Sub
            End If
        End If


        wBrGres = 0
        wDaliDev = DaNe.Ne
        For wBrredica = 1 To wBrStav
            wDokrID = Konv.TxtVoInt(MojList.Pole("dokrid", wBrredica))
            wPod = ""
            wPlus = Konv.ObjVoStr(MojList.Pole("plus", wBrredica)).Trim
            If wPlus = "1" AndAlso wDokrID > 0 Then  ' Lista na naracki treba da ima oznaka dokrid

                wOe = Konv.ObjVoInt(MojList.Pole("sifoe", wBrredica))
                wDok = Konv.ObjVoInt(MojList.Pole("sifdok", wBrredica))
                wBrDok = Konv.ObjVoInt(MojList.Pole("brdok", wBrredica))
                ' The dev cell gives DaNe.Da only for "D" after trimming and upper-casing, and
                ' wDaliDev is set again for every processed row.
                wDev = Konv.ObjVoStr(MojList.Pole("dev", wBrredica)).Trim.ToUpper
                If wDev = "D" Then
                    wDaliDev = DaNe.Da
                Else
                    wDaliDev = DaNe.Ne
                End If
                wUspesnaPod = UnvNarForm.AvtPodelNarSporedTip(wOe, wDok, wBrDok, wDaliDev, AvtPodelNarWHM, wPod, wSifOEWHM)

                If Not wUspesnaPod Then
                    MsgBox(Konv.ObjVoStr(wOe) & "-" & Konv.ObjVoStr(wDok) & "/" & Konv.ObjVoStr(wBrDok) & " " & wPod)
                    wBrGres = wBrGres + 1
                End If


            End If

        Next
        OvozmoziKontroli(True)
        Raspredelba("N")
        cmdAvtPodelNar.Enabled = True

        PorakaCekajPredl.Brisi()
        Application.DoEvents()

        ' wUspesnaPod holds the result of the last attempted row and starts False, so no rows
        ' marked "1" means no success message. For example, three rows that all split give the
        ' message, while one failure among them suppresses it.
        If wBrGres <= 0 AndAlso wUspesnaPod Then
            Msg.Por("AvtPodelNarackiUspeh")

        End If


    End Sub
End Class
