' Shows customer orders in an editable grid so the user can mark them and give each one an issuing
' document type, an issuing unit, a receiving unit, an operator and a delivery date, and then
' writes those settings back to the database. Raspredelba drives ZemiFakturi, which fills the grid
' from sp_Pregl_Dokr_Prev_Narac. Each grid cell is a shared column editor whose hidden "bese" twin
' holds the loaded value, so any change marks the row and Cepnato locks the filter controls.
' IzvrsiObrabotka then checks each marked row for division consistency, credit limit and earlier
' realization, calls PostaviNalog (SP_Postavi_Nalog_Ispor) and reloads the unmarked orders.
' Cancelling clears the grid and unlocks the filters.
Imports System.Data.SqlClient
Imports WTrgP.modPrv
Imports WTrgP.MaskNarStavki
Imports WTrgP.EkranOpst
Imports WTrgP.UnvFormat
Imports WTrgP.UnvNarForm
Imports WTrgP.Konv

''' <summary>
''' Screen for marking orders for delivery. The layout is built in NacrtajEkran, defaults are
''' applied in DrugoLoad, and the base class calls IzvrsiObrabotka and IzvrsiPonistuvanje for the
''' process and cancel actions.
''' </summary>
Public Class ObrZbMarkPrevNalog
    Inherits ObrOpst

    ''' <summary>
    ''' The menu option is passed to the base class with an empty form name. InitializeComponent
    ''' must run before anything touches the designer controls.
    ''' </summary>
    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)  ' Ovoj konstruktor go zema kako birana moznost imeto od forma-ta sto go povikuva.
        InitializeComponent()

        ' The left menu is turned off for as long as this screen is open.
        MeniLevo.DeaktLevo()

    End Sub

    ''' <summary>
    ''' An empty processing name, no extra options and an enabled cancel action tell the base class
    ''' which standard buttons to show.
    ''' </summary>
    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Function ImaPonisti() As Boolean
        Return True
    End Function

    ' ==============================================================================
    ' Nacrtaj go ekranot pri dizanje.
    ' ==============================================================================
    Protected Overrides Sub NacrtajEkran()
        ' Validation errors are reported against this form, so later layout calls can point at its
        ' fields.
        GreskaProv.ContainerControl = Me

        ' The fixed height comes from TocnaVisina (620) and the width is 1280, matching the widths
        ' forced again in DrugoLoad.
        OpstiPodatociForma("prazen", TocnaVisina(), TekProm.fontTekNum, 9, 1280)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        lblMarkiraniOpis.Text = resTek.GetString("m-dod-dane")

        ' ******** vo levo *********
        DodPoleOpis("m-oe", 3, lblSifOe, txtSifOe, lblImeOe, 8)
        DodPoleDesnoOpis("p-gr_orged", 6, lblSifGrOe, txtSifGrOe, lblImeGrOe, 15)

        ' The unit name label can stretch under the neighbouring group field, so it is pushed
        ' behind it.
        lblImeOe.SendToBack()

        DodPoleOpis("m-grnar", 5, lblGrNar, txtGrNar, lblImeGrNar, 20)

        DodPoleOpis("p-komerc", 3, lblSifKomerc, txtSifKomerc, lblImeKomerc, 15)
        DodPoleDesno("neisporacani", 5, lblSamoRealiz, chSamoRealiz)

        ' Fixed-size document labels keep long document names from resizing the layout.
        lblImeDok.AutoSize = False
        lblImeDok2.AutoSize = False
        lblImeDok3.AutoSize = False
        lblImeDok4.AutoSize = False

        DodPole("p-dat_naracka", 8, lblDatumPrev, txtDatumPrev)
        DodPoleDesnoBezLbl(8, txtDatPrevDo, lblDatumPrev, 23)
        ' One label serves both date boxes; the second box is placed without its own label, so the
        ' shared caption gets an "from - to" suffix.
        lblDatumPrev.Text = lblDatumPrev.Text.Trim + " " + resTek.GetStrRob("p-od_do")

        ' The route-plan checkbox shares the date row. Its initial checked state here is
        ' overwritten in DrugoLoad from the DatIsporPoRuti parameter.
        DodPoleDesnoBezLbl(20, chPoRutPlan, lblDatumPrev, 35)
        chPoRutPlan.Text = resTek.GetStrRob("ispor-po-rut-plan")
        chPoRutPlan.Checked = True

        ' The "only undelivered" checkbox is moved under the route-plan checkbox, on the same row
        ' as the sales representative code, and brought to front so it stays clickable over that
        ' row.
        lblSamoRealiz.Left = chPoRutPlan.Left + 10
        chSamoRealiz.Left = chPoRutPlan.Left
        lblSamoRealiz.Top = txtSifKomerc.Top
        chSamoRealiz.Top = txtSifKomerc.Top
        chSamoRealiz.BringToFront()
        lblSamoRealiz.BringToFront()
        chSamoRealiz.Checked = False

        ' The operator filter row exists only when operator assignment is enabled. The same flag
        ' pushes the grid panel down 30 pixels and adds the operator columns to the grid.
        If MarkOperDodeli.Trim() = "D" Then
            DodPoleOpis("p-operator", 6, lblSifra_Oper_Oper, txtSifraOper_OperFilter, lblImeOper_Oper, 30)
        End If

        ' Three load buttons, for unmarked, all and marked orders, call Raspredelba with "N", "S"
        ' and "D". Only the first one also has the F4 key.
        DodPole("prazen", 15, lblRaspr, cmdRaspr)
        cmdRaspr.Text = resTek.GetStrRob("site-nemarkir") + " (F4)"

        DodPoleDesnoBezLbl(15, cmdSiteIsprat, lblRaspr, 30)
        cmdSiteIsprat.Text = resTek.GetStrRob("site-narac")

        DodPoleDesnoBezLbl(15, cmdSiteMarkirani, lblRaspr, 46)
        cmdSiteMarkirani.Text = resTek.GetStrRob("site-markirani")


        ' The ordering list is shrunk and moved to the column of the filter label, then placed to
        ' the right of its own caption.
        DodPoleDesno("p-podr", 9, lblPodr, lstPodr)
        lblPodr.Width -= 70
        lblPodr.Height -= 8
        lblPodr.Left = lblSifraPrevFilter.Left
        lstPodr.Left = lblPodr.Left + lblPodr.Width + 5
        lblPodr.BringToFront()
        lstPodr.BringToFront()

        DodPole("prazen", 15, lblLista, cmdLista)
        cmdLista.Text = resTek.GetStrRob("pregled-nemarkirani")
        cmdLista.TabStop = False

        DodPoleDesnoBezLbl(15, cmdListaSite, lblLista, 30)
        cmdListaSite.Text = resTek.GetStrRob("pregled-site")
        cmdListaSite.TabStop = False

        DodPoleDesnoBezLbl(15, cmdListaMarkirani, lblLista, 46)
        cmdListaMarkirani.Text = resTek.GetStrRob("pregled-markirani")
        cmdListaMarkirani.TabStop = False

        DodPoleDesnoBezLbl(15, cmdNarArtikli, lblLista, 46)
        cmdNarArtikli.Text = resTek.GetStrRob("naracani-art")
        cmdNarArtikli.TabStop = False

        cmdLista.Visible = False
        cmdListaSite.Visible = False
        cmdListaMarkirani.Visible = False

        ' The large free-text box for the order description is laid out only when extended
        ' delivery descriptions are enabled. DrugoLoad then moves it to its final place.
        If DodOpisNarIspor.Trim = "D" Then
            DodPoleDesnoBezLbl(60, SlobTekst, lblLista, 46)

        End If

        ' The legend reuses the font of the sales representative name label so it matches the
        ' filter area.
        DodLabela("prazen", lblLegenda)
        lblLegenda.Text = resTek.GetStrRob("vlez_naracka_dropcii")
        lblLegenda.Font = lblImeKomerc.Font

        ' Closes the filter group at 1200 pixels wide. The grid below is built outside any group.
        ZavrsiGroup(1200)

        NovBezGroup()

        ' Row editors use size 10 text and the grid column headers use size 9 in the numeric font.
        Dim fontPoleNari As New Drawing.Font(TekProm.fontTek, 10)
        Dim fontPoleNum As New Drawing.Font(TekProm.fontTekNum, 10)
        Dim FontKolona As New Drawing.Font(TekProm.fontTekNum, 10)
        Dim FontKolonaNum As New Drawing.Font(TekProm.fontTekNum, 9)

        ' Panel do kopcinjata levo i helpText-ot
        pnlStavki.Location = New Drawing.Point(5, 214)
        ' Keeps the grid below the extra operator filter row when it is shown.
        If MarkOperDodeli.Trim = "D" Then
            pnlStavki.Top += 30
        End If

        ' Goleam fontot
        txtSifFakt.Font = fontPoleNum
        txtOeDokBroj.Font = fontPoleNum
        txtDatum.Font = fontPoleNum
        txtPlus.Font = fontPoleNum
        txtIznos.Font = fontPoleNum
        txtFaktOE.Font = fontPoleNum
        txtDatIsp.Font = fontPoleNum
        txtFaktPrim.Font = fontPoleNum
        txtDDokr.Font = fontPoleNum
        txtOpis.Font = fontPoleNari
        SlobTekst.Font = fontPoleNari
        txtOperOper.Font = fontPoleNum
        ' =====================================================================================================================================
        pnlStavki.Size = New System.Drawing.Size(1275, 315)
        ' Creates the grid with its own name and size. Each DodajKolona below binds a column to a
        ' shared editor control that is moved onto the current row, and the column order here must
        ' match the value order in ZemiFakturi.
        MojList = New NasLstEd("MojListZbPrev", 1, 5, 1255, 310, Nothing, True, FontKolona, fontPoleNari)
        With MojList

            .TabIndex = 0
            ' Rows may be deleted. The order of PocniCrtanje, the column definitions, DodajRedica
            ' and ZavrsiCrtanje brackets the setup.
            .MozeBrisenjeRed = True
            .PocniCrtanje()

            .SpecFontKoloni = True
            ' Definiraj gi Kolonite vo list-avte

            .DodajKolona("plus", "", txtPlus, 22, False, Nothing)

            ' The issuing-unit column becomes read-only when a warehouse unit is configured and
            ' the fixed-unit option is "D". The mark handler then writes that warehouse unit in
            ' its place.
            Dim ImaDefiniranPatnSerPlat As Boolean = False

            If Koj_WHM_Magacin_Sum <> "" AndAlso FixMarkOeIsporaka = "D" Then
                ImaDefiniranPatnSerPlat = True
            End If


            ' Each editable target column has a zero-width "bese" twin that keeps the last saved
            ' value. Its exit handler compares the two to decide whether the row becomes marked.
            .DodajKolona("faktoe", resTek.GetStrRob("m-oe"), txtFaktOE, 45, ImaDefiniranPatnSerPlat, AddressOf txtFaktOe_Izlez)
            .DodajKolona("besefaktoe", "", txtFaktOeStar, 0, True, Nothing)

            .DodajKolona("siffakt", resTek.GetStrRob("m-tipdokskr"), txtSifFakt, 45, False, AddressOf txtSifFakt_Izlez)
            .DodajKolona("besesiffakt", "", txtSifFaktStar, 0, True, Nothing)
            ' The document name column gets no value from the database. ZemiFakturi fills it
            ' afterwards from the document type code.
            .DodajKolona("imefakt", resTek.GetStrRob("m-ImeDok"), txtImeFakt, 70, True, Nothing)

            .DodajKolona("primaoe", resTek.GetStrRob("krt-prima"), txtFaktPrim, 55, False, AddressOf txtFaktPrim_Izlez)
            .DodajKolona("beseprimaoe", "", txtFaktPrimStar, 0, True, Nothing)

            ' With operator assignment off, the operator columns are still created at width 0 and
            ' read-only, so column positions and the value order in ZemiFakturi stay the same.
            If MarkOperDodeli = "D" Then
                .DodajKolona("operoper", resTek.GetStrRob("p-operator"), txtOperOper, 40, False, AddressOf txtOperOper_Izlez)
                .DodajKolona("imeoperoper", resTek.GetStrRob("Ime"), txtImeOperOper, 60, False, Nothing)
            Else
                .DodajKolona("operoper", "", txtOperOper, 0, True, Nothing)
                .DodajKolona("imeoperoper", "", txtImeOperOper, 0, True, Nothing)
            End If
            .DodajKolona("beseoper", "", txtOperOperStar, 0, True, Nothing)
            ' Order number, order date, identification and amount are read-only. The delivery date
            ' stays editable.
            .DodajKolona("oedokbroj", resTek.GetStrRob("m-naracki"), txtOeDokBroj, 90, True, Nothing)
            .DodajKolona("datum", resTek.GetStrRob("dat-nar"), txtDatum, 90, True, Nothing)
            .DodajKolona("datisp", resTek.GetStrRob("dat-ispor"), txtDatIsp, 90, False, Nothing)
            .DodajKolona("ddokr", resTek.GetStrRob("mp-Identif_br"), txtDDokr, 125, True, Nothing)
            .DodajKolona("iznos", resTek.GetStrRob("m-iznos"), txtIznos, 75, True, Nothing)

            ' Zero-width columns carry keys that later steps need (customer, object, order unit,
            ' type, number, row id, target defaults), read back through MojList.Pole.
            .DodajKolona("sifkup", "", txtSifKup, 0, True, Nothing)
            .DodajKolona("sifobj", "", txtSifObj, 0, True, Nothing)
            .DodajKolona("imekup", resTek.GetStrRob("m-komint"), txtImeKup, 150, True, Nothing)
            .DodajKolona("adresa", resTek.GetStrRob("m-adresa"), txtAdresa, 75, True, Nothing)
            .DodajKolona("imegrad", resTek.GetStrRob("p-grad"), txtImeGrad, 80, True, Nothing)
            .DodajKolona("patnik", resTek.GetStrRob("p-komerc"), txtPatnik, 30, True, Nothing)
            .DodajKolona("sifoe", "", txtOe, 0, True, Nothing)
            .DodajKolona("sifdok", "", txtDok, 0, True, Nothing)
            .DodajKolona("brdok", "", txtBroj, 0, True, Nothing)
            .DodajKolona("dokrid", "", txtDokrID, 0, True, Nothing)
            ' Weight and volume are hidden but summed by PresmZbirovi for marked rows.
            .DodajKolona("tezina", resTek.GetStrRob("tezina"), txtTezina, 0, True, Nothing)
            .DodajKolona("volumen", "", txtVolumen, 0, True, Nothing)
            .DodajKolona("opis", resTek.GetStrRob("m-opis"), txtOpis, 130, False, Nothing)
            .DodajKolona("odivosifdok", "", txtOdiVoSifDok, 0, True, Nothing)
            .DodajKolona("odivosifoe", "", txtOdiVoSifOe, 0, True, Nothing)
            .DodajKolona("sifraza", "", txtSifraZa, 0, True, Nothing)
            .DodajKolona("dev", "", txtDev, 0, True, Nothing)

            ' Starts the grid with one empty row until a load fills it.
            .DodajRedica()
            .ZavrsiCrtanje()

            ' Postavi call-back rutina na listata za da znae kad stiga do 
            ' OnKeyPres odnosno call back rutini od predek ovde i obrnuto.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)

        End With

        ' Dodavanje na Naslov na Stavki
        '
        pnlStavki.Controls.AddRange(New System.Windows.Forms.Control() {MojList, txtPlus, txtFaktOE, txtSifFakt, txtImeFakt, txtFaktPrim, txtOperOper, txtImeOperOper, txtOeDokBroj, txtDatIsp, txtDatIsp.DatumBox, txtDatum, txtDatum.DatumBox, txtDDokr, txtIznos, _
            txtImeKup, txtAdresa, txtImeGrad, txtOe, _
            txtDok, txtBroj, txtDokrID, txtTezina, txtVolumen, txtOpis, txtOdiVoSifDok, txtOdiVoSifOe, txtSifraZa, txtDev})

        ' The grid panel, with all the row editors added to it just above, is placed on the form.
        Me.Controls.AddRange(New System.Windows.Forms.Control() {pnlStavki})

        ZavrsiNovBezGroup()

        ' Must run after the panel holds the editors, because DodajHandleri attaches Enter
        ' handlers by walking the panel's controls.
        DodajHandleri()

        ' The mark column holds a single character: "+", a space or empty.
        MojList.Pocni()
        txtPlus.MaxLength = 1
    End Sub

    ''' <summary>
    ''' Light yellow marks this screen's background.
    ''' </summary>
    Protected Overrides Function BojaPozadinaAktuelna() As Color
        Return Color.LightYellow
    End Function

    ''' <summary>
    ''' The parameters below are read once when the form is created. Later edits of the parameters
    ''' do not reach an open screen, except DefOEIsporaka, which DrugoLoad can replace from local
    ''' config.
    ''' </summary>
    Private SifOeMag As String = "1"
    Private SifDokPren As String = "4"
    ''' <summary>
    ''' The group defaults for units and order groups exist in a general and a "_Nalog" variant.
    ''' DrugoLoad prefers local config, then the "_Nalog" value, then the general one.
    ''' </summary>
    Private wMarkPrevZaGrOe As String = TekParam.ZemiStr("MarkPrevZaGrOe").Trim
    Private wMarkPrevZaGrNar As String = TekParam.ZemiStr("MarkPrevZaGrNar").Trim
    Private wMarkPrevZaGrOe_Nalog As String = TekParam.ZemiStr("MarkPrevZaGrOe_Nalog").Trim
    Private wMarkPrevZaGrNar_Nalog As String = TekParam.ZemiStr("MarkPrevZaGrNar_Nalog").Trim

    ''' <summary>
    ''' Compared untrimmed with "I" and "D" in DrugoLoad to decide whether the route-plan checkbox
    ''' starts checked.
    ''' </summary>
    Private wDatIsporPoRuti As String = TekParam.ZemiStr("DatIsporPoRuti")
    Private LimitPoDiv As String = TekParam.ZemiStr("LimitPoDiv")
    ''' <summary>
    ''' When this is "Z", going over a customer's total limit rejects the row outright. Otherwise
    ''' the user is asked and can accept the order anyway.
    ''' </summary>
    Private bVednasLimit As String = TekParam.ZemiStr("komint_vednas_limit")
    ''' <summary>
    ''' Fallback issuing unit for rows whose target unit from the database is blank. It also goes to
    ''' the ordered-items report.
    ''' </summary>
    Private bDefOEIspor As String = TekParam.ZemiStr("DefOEIsporaka")
    Private DodOpisNarIspor As String = TekParam.ZemiStr("DodOpisNarIspor")
    Private MarkOperDodeli As String = TekParam.ZemiStr("mark_oper_dodeli")
    ''' <summary>
    ''' Together with a configured warehouse unit, "D" forces that unit as the issuing unit of every
    ''' marked row.
    ''' </summary>
    Private FixMarkOeIsporaka As String = TekParam.ZemiStr("FixMarkOeIsporaka").Trim
    Private DaliDivizii As String = TekParam.ZemiStr("DaliDivizii").Trim

    ''' <summary>
    ''' True while focus is in a grid editor and false while it is in the filter area. It steers
    ''' MozePreviewNavig and the entry and exit of the free-text box.
    ''' </summary>
    Private bGridAktiven As Boolean = False

    ''' <summary>
    ''' Two waiting notices: the print-level one is shown around previews, the warning-level one
    ''' around loading the grid.
    ''' </summary>
    Protected PorakaCekajTemp As JaviPor
    ' Moj JaviPor
    Protected PorakaCekajPredl As JaviPor

    Private bIznosFormat As String
    Private bTezinaFormat As String

    Private bPoslKopce As String = "S"


    ' =============================================================
    ' Napolni gi listite 
    ' =============================================================
    Protected Overrides Sub DrugoLoad()
        txtSifOe.Text = ""
        txtSifOe.Enabled = True
        txtSifGrOe.Enabled = True

        ' The parameter "N" leaves the unit field empty. Any other non-empty value is preset as
        ' the unit.
        Dim wMarkPrevOe = TekParam.ZemiStr("mark_fors_oe").Trim
        If wMarkPrevOe = "N" Then
            txtSifOe.Text = ""
        ElseIf wMarkPrevOe <> "" Then
            txtSifOe.Text = wMarkPrevOe
        End If
        ' =======================================================================================

        If Zemi.ZemiKonfig("MarkPrevZaGrOe").Trim <> "" Then
            txtSifGrOe.Text = Zemi.ZemiKonfig("MarkPrevZaGrOe").Trim
            txtSifOe.Enabled = True
        ElseIf wMarkPrevZaGrOe_Nalog <> "" Then
            txtSifGrOe.Text = wMarkPrevZaGrOe_Nalog
            txtSifOe.Enabled = True
        ElseIf wMarkPrevZaGrOe <> "" Then
            txtSifGrOe.Text = wMarkPrevZaGrOe
            txtSifOe.Enabled = True
        End If

        ' A local config value replaces the parameter's default issuing unit for this session.
        ' ZemiFakturi uses it for blank target units.
        If Zemi.ZemiKonfig("DefOEIsporaka").Trim <> "" Then
            bDefOEIspor = Zemi.ZemiKonfig("DefOEIsporaka").Trim
        End If

        ' Same order for the order group: local config, then the "_Nalog" parameter, then the
        ' general parameter.
        If Zemi.ZemiKonfig("MarkPrevZaGrNar").Trim <> "" Then
            txtGrNar.Text = Zemi.ZemiKonfig("MarkPrevZaGrNar").Trim
            txtGrNar.Enabled = True
        ElseIf wMarkPrevZaGrNar_Nalog <> "" Then
            txtGrNar.Text = wMarkPrevZaGrNar_Nalog
            txtGrNar.Enabled = True
        ElseIf wMarkPrevZaGrNar <> "" Then
            txtGrNar.Text = wMarkPrevZaGrNar
            txtGrNar.Enabled = True
        End If


        ' Inicijaliziraj go JaviPor za brzo prikazuvanje.
        PorakaCekajTemp = New JaviPor(JaviPor.OpasNivo.Pecatenje, Me, JaviPor.JaviDodOpc.Nisto)
        ' Both notices are created here because Raspredelba and CistPregled call Javi and Brisi on
        ' them and expect them to exist.
        PorakaCekajPredl = New JaviPor(JaviPor.OpasNivo.Opasno, Me, JaviPor.JaviDodOpc.Nisto)

        ' Widths are forced again after the base layout, and the grid is narrowed when the
        ' operator columns take space.
        ForsirajNajlevo()
        pnlStavki.BackColor = pnlLev.BackColor ' Boja
        pnlStavki.Width = 1260
        MojList.Width = 1240
        Me.Width = 1280
        If MarkOperDodeli.Trim = "D" Then
            pnlStavki.Height -= 50
            MojList.Width -= 50
        End If

        ' The free-text box sits over the right side of the filter area and stays disabled until a
        ' description cell is entered.
        If DodOpisNarIspor.Trim = "D" Then

            SlobTekst.Location = New Drawing.Point(720, 30)
            SlobTekst.Size = New Drawing.Size(470, 160)
            SlobTekst.BringToFront()
            SlobTekst.Enabled = False
            ' The description editor gets its name set explicitly because Pole_Enter1 recognizes
            ' it only by the name "txtOpis".
            txtOpis.Name = "txtOpis"

        End If

        ' The route-plan option starts checked only for "I" or "D". When checked, marking asks
        ' SP_OdrediDatIsporakaPoRuti1Nar_SamoKazi for the delivery date.
        If wDatIsporPoRuti = "I" OrElse wDatIsporPoRuti = "D" Then ' "I" - ima definirano datum na isporaka spored ruta-plan
            chPoRutPlan.Checked = True
        Else
            chPoRutPlan.Checked = False
        End If
        ' For one specific company code the route-plan option always starts unchecked, whatever
        ' the parameter says.
        If TekParam.KojaFirma = "OBBEVIA" Then
            chPoRutPlan.Checked = False
        End If


        ' =========================================================================
        txtImeOperOper.ReadOnly = True
        ' The operator name column is display-only, and the message area is hidden on this screen.
        TekstPoraki.Visible = False

        ' Focus starts in the unit field. The ordering list is then filled and its label kept on
        ' top.
        DefKontrola(True)
        PopolniListi()
        lblPodr.BringToFront()

    End Sub


    ''' <summary>
    ''' Fills the ordering list with four choices coded G, K, D and V. ZemiFakturi reads the list by
    ''' position, not by these codes.
    ''' </summary>
    Private Sub PopolniListi()
        Dim wListi As New ArrayList

        lstPodr.Font = New Drawing.Font(TekProm.fontTekNum, 9)
        With wListi
            .Add(New ArrListBox(resTek.GetStrRob("p-po_grad"), "G"))
            .Add(New ArrListBox(resTek.GetStrRob("p-komerc"), "K"))
            .Add(New ArrListBox(resTek.GetStrRob("m-brdok"), "D"))
            .Add(New ArrListBox(resTek.GetStrRob("p-po_datvnes"), "V"))
        End With
        With lstPodr
            .DataSource = wListi
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    ''' <summary>
    ''' Always puts focus on the unit field; the argument has no effect.
    ''' </summary>
    Private Sub DefKontrola(ByVal wGore As Boolean)
        Me.ActiveControl = txtSifOe
    End Sub

    ' ===========================================================================
    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function

    ' =================================================================================
    ' Dodadeni se kontrolite kade treba da prajme nesto da se smeni
    ' =================================================================================
    Private Sub DodajHandleri()
        ' Prvo od blokovite   

        DodajHandleriBlok(grboxOsn)
        ' Site stavki
        Dim wKont As System.Windows.Forms.Control
        ' Every grid editor that is a plain text box sets bGridAktiven on Enter, and the
        ' description editor also opens the free-text box.
        For Each wKont In pnlStavki.Controls
            If TypeOf wKont Is OpstTextBox Then
                AddHandler wKont.Enter, AddressOf Pole_Enter1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Text boxes, date boxes and buttons of the filter group clear bGridAktiven on Enter, so
    ''' leaving the grid is noticed.
    ''' </summary>
    Private Sub DodajHandleriBlok(ByVal MojBlok As System.Windows.Forms.Control)
        Dim wKont As System.Windows.Forms.Control

        For Each wKont In MojBlok.Controls
            If TypeOf wKont Is OpstTextBox OrElse TypeOf wKont Is DatumTextBox _
                OrElse TypeOf wKont Is System.Windows.Forms.Button Then
                AddHandler wKont.Enter, AddressOf Pole_Enter
            End If
        Next
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    ''' <summary>
    ''' When extended descriptions are on, entering the description cell copies its text into the
    ''' large box and moves focus there. SlobTekst_Leave later writes the edited text back.
    ''' </summary>
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
        If DodOpisNarIspor.Trim = "D" Then
            Dim wTBox As OpstTextBox = CType(sender, OpstTextBox)

            If Not wTBox Is Nothing Then
                If wTBox.Name = "txtOpis" Then
                    SlobTekst.Enabled = True
                    SlobTekst.Text = wTBox.Text
                    SlobTekst.Focus()
                End If
            End If
        End If
    End Sub

    ' ============================================================================
    Protected Overrides Function MozePreviewNavig() As Boolean
        ' The base screen's own preview navigation is blocked while a grid editor has focus, so
        ' its keys stay with the grid.
        If bGridAktiven Then Return False
        Return True
    End Function

    Private Sub MojList_VoNovaRedica(ByVal Kojaredica As Integer) Handles MojList.VoNovaRedica
        PrikSumi(False)
        If DodOpisNarIspor.Trim = "D" Then
            ' Runs for Kojaredica of 0 or more. Kojaredica counts from 0 and Pole from 1, so the
            ' text is read from row Kojaredica + 1, the current one.
            If Kojaredica >= 0 Then
                If Not MojList.Pole("opis", Kojaredica + 1) Is Nothing Then
                    SlobTekst.Text = ObjVoStr(MojList.Pole("opis", Kojaredica + 1))
                Else
                    SlobTekst.Text = ""
                End If
            End If
        End If
    End Sub

    Private Sub PrikSumi(ByVal SoVkupno As Boolean)
    End Sub

    Private Sub PostaviNumParam()
        'Diapazoni
        txtIznos.PostaviFormat(2, 2, 1000000000, bIznosFormat)
        txtTezina.PostaviFormat(3, 3, 1000000000, bTezinaFormat)

    End Sub


    ' ========================================================================================
    ' Pri Enter vo nov red...
    ' ========================================================================================
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean

        Dim iRed As Integer

        ' Called by the grid when Enter moves into a new row. It always colours row 0 and returns
        ' True, whatever row is reached.
        iRed = 0
        MojList.PostaviBoja(iRed)

        Return True
    End Function

    ''' <summary>
    ''' Loads the grid from sp_Pregl_Dokr_Prev_Narac. wKoiMark "N", "D" or anything else picks
    ''' unmarked, marked or all orders. An existing mark is lost on reload, so IzvrsiObrabotka must
    ''' run first.
    ''' </summary>
    Private Sub ZemiFakturi(ByVal wKoiMark As String)
        Dim Reader As SqlClient.SqlDataReader
        Dim SelCmd As New SqlClient.SqlCommand
        Dim cSelCmd As String = "sp_Pregl_Dokr_Prev_Narac"

        Dim wKojData As String = "N"

        ' At least a unit or a group of units must be given. Otherwise a message is shown and the
        ' grid is left as it was.
        If txtSifOe.Text = "" AndAlso txtSifGrOe.Text = "" Then
            Msg.Por("VnOrgEd")
            Return
        End If

        Dim SifrenIznos As Decimal

        Dim wReadStr() As String
        Dim Razred As String

        Dim wSifDok(3) As String

        wSifDok(0) = ""
        wSifDok(1) = ""
        wSifDok(2) = ""
        wSifDok(3) = ""

        Dim wKolkuTipd As Integer = -1


        ' The order types of the selected order group are collected only to check that the group
        ' yields at least one order type. The procedure receives the group code itself through
        ' @SifGrDok.
        DodajTipNarOdGrupa(wSifDok, wKolkuTipd)
        If wSifDok(0) = "" Then
            Msg.Por("VnTipDok")
            Return
        End If

        ' The item at the top of the ordering list is selected, and its position decides the
        ' order: 0 gives "G", 1 "P", 2 "D" and 3 "V". wPodReded is never empty here, so @Podred
        ' always gets a code.
        Dim MojIndex As Integer = lstPodr.TopIndex

        lstPodr.SetSelected(MojIndex, True)

        Dim wPodReded As String = "G"
        If lstPodr.TopIndex = 1 Then
            wPodReded = "P"
        ElseIf lstPodr.TopIndex = 2 Then
            wPodReded = "D"
        ElseIf lstPodr.TopIndex = 3 Then
            wPodReded = "V"
        End If

        lblTezina.Text = ""
        lblVolumen.Text = ""

        Dim SumaTezina As Decimal = 0.0
        Dim SumaVolumen As Decimal = 0.0

        ' Any failure from here on shows the exception text and returns, leaving the grid in
        ' whatever state it reached.
        Try
            With SelCmd
                .Connection = cn
                ' The timeout is 500 seconds, because the overview procedure can run long over
                ' wide date ranges.
                .CommandTimeout = 500
                .CommandType = CommandType.StoredProcedure

                .Parameters.Clear()

                .CommandText = cSelCmd

                If txtSifOe.Text <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", txtSifOe.Text))
                End If
                If txtSifGrOe.Text <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@KoiOe", txtSifGrOe.Text))
                End If
                If txtGrNar.Text.Trim.ToUpper() <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@SifGrDok", txtGrNar.Text.Trim.ToUpper()))
                End If

                ' The from and to dates are always sent. Unit, group of units, order group and
                ' sales representative are sent only when filled, so a blank filter simply omits
                ' the parameter.
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", txtDatumPrev.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", txtDatPrevDo.Value))

                Razred = txtSifraPrevFilter.Text.Trim

                If txtSifKomerc.Text <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", txtSifKomerc.Text))
                End If

                ' An empty extra filter is sent as NULL; otherwise its text is converted to an
                ' integer.
                If txtPod1.Text = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@KDrugo1", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@KDrugo1", TxtVoInt(txtPod1.Text)))
                End If

                If wPodReded = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Podred", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Podred", wPodReded))
                End If
                ' Dates are always taken with the "P" option of @KojDatum.
                .Parameters.Add(New SqlClient.SqlParameter("@KojDatum", "P"))

                ' Maps the load mode to @ZaProverka: "N" (F4, unmarked) sends "D", "D" (marked)
                ' sends "P", and "S" or anything else sends "S".
                If wKoiMark = "N" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@ZaProverka", "D")) ' Ja zema vrednosta samo od ovoj parametar.
                ElseIf wKoiMark = "D" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@ZaProverka", "P")) ' Ja zema vrednosta samo od ovoj parametar.
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@ZaProverka", "S")) ' Ja zema vrednosta samo od ovoj parametar.
                End If

                ' With extended descriptions on, the procedure is asked for them. The operator
                ' filter is added only when operator assignment is on and a code is typed.
                If DodOpisNarIspor = "D" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@DodOpisIspor", "D"))
                End If

                If MarkOperDodeli.Trim = "D" AndAlso txtSifraOper_OperFilter.Text.Trim <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oper_Oper", txtSifraOper_OperFilter.Text.Trim))
                End If

                ' The "only undelivered" checkbox adds @SamoNeRealizirani "D"; unchecked, the
                ' parameter is left out.
                If chSamoRealiz.Checked Then
                    .Parameters.Add(New SqlClient.SqlParameter("@SamoNeRealizirani", "D"))
                End If


                Reader = .ExecuteReader()

            End With

            ' Drawing is suspended and the old rows are cleared before reading, so the grid is
            ' rebuilt from scratch on each load.
            MojList.PocniCrtanje()

            ' Od bazata momentalno kazuva za povekevo lista. Ispolni ja so nea.
            MojList.BrisiLista()

            While Reader.Read
                ' The amount is read from column Toc200 and formatted with bIznosFormat into the
                ' amount column.
                SifrenIznos = ObjVoDec(Reader.Item("Toc200"))

                Dim LastDokDate As Date = ObjVoDate(Reader.Item("Datum_Dok"))
                Dim OpomenaDatumIsporaka As Date = ObjVoDate(Reader.Item("Dat_Isporaka"))

                Dim OeReal As String = ObjVoStr(Reader.Item("Sifra_oe"))

                Dim SifDok As String = ObjVoStr(Reader.Item("Sifra_Dok"))
                Dim BrDok As String = ObjVoStr(Reader.Item("Broj_Dok"))
                Dim StrOeDokBr As String = UnvFormat.OeDokBroj(OeReal, SifDok, BrDok)

                Dim ProtokolId As Integer = ObjVoInt(Reader.Item("DokrId"))

                Dim mSifKomit As String = ObjVoStr(Reader.Item("Sifra_Kup"))
                Dim mSifObj As String = ObjVoStr(Reader.Item("Sifra_Obj"))

                Dim OpisObjekt As String = ObjVoStr(Reader.Item("ImeKup"))
                Dim OpisObjekt2 As String = ObjVoStr(Reader.Item("ImeObj"))
                ' Customer and object names are joined with a space and trimmed, so "Customer"
                ' with an empty object name becomes "Customer" without a trailing space.
                OpisObjekt = (OpisObjekt.Trim() & " " & OpisObjekt2).Trim()

                Dim mImeGrad As String = ObjVoStr(Reader.Item("ImeGrad"))
                Dim mSifPatnik As String = ObjVoStr(Reader.Item("Sifra_Pat"))
                Dim mAdresa As String = ObjVoStr(Reader.Item("Adresa"))

                ' The city column shows the city name followed by a space and the Ime_1K value.
                mImeGrad = mImeGrad & " " & ObjVoStr(Reader.Item("Ime_1K"))


                Dim mSifPrev As String = ObjVoStr(Reader.Item("Sifra_Prev"))
                Dim ImePrev As String = ObjVoStr(Reader.Item("ImePrev"))

                ' Weight is divided by 1000 before display and summing, so a stored 2500 shows as
                ' 2.5. Volume is used as stored.
                Dim mTezina As Decimal = ObjVoDec(Reader.Item("Tezina")) / 1000
                Dim mVolumen As Decimal = ObjVoDec(Reader.Item("Volumen"))

                Dim mOpisNar As String = ObjVoStr(Reader.Item("Opis"))

                Dim SifraZa As String = ObjVoStr(Reader.Item("Sifra_Za_Dok"))
                Dim mDev As String = ""

                Dim mOE_OrgEd As String = ObjVoStr(Reader.Item("Sifra_Za_Org"))
                Dim mOE_Prim As String = ObjVoStr(Reader.Item("Sifra_Za_Prim"))

                Dim mOdiVo_SifDok As String = ObjVoStr(Reader.Item("OdiVo_Sifra_Dok"))
                Dim mOdiVo_SifOe As String = ObjVoStr(Reader.Item("OdiVo_Sifra_Oe"))
                ' A blank target unit from the database falls back to the default issuing unit.
                ' The mark handler copies this column into the issuing unit.
                If mOdiVo_SifOe.Trim = "" Then mOdiVo_SifOe = bDefOEIspor

                ' Unlike the other columns, this value is read through TekParam.ZemiStrOdReader.
                ' It fills the sifraza column that the mark handler compares with "3".
                Dim wSifraZa As String = TekParam.ZemiStrOdReader("Sifra_Za", Reader)

                ' Totals are summed while reading only when marked orders are loaded. For other
                ' modes the labels stay blank until the next mark keystroke runs PresmZbirovi.
                If wKoiMark = "D" Then
                    SumaTezina += mTezina
                    SumaVolumen += mVolumen
                End If

                ' The realization text is built only when a linked document unit is present:
                ' DReal, a space, then the formatted unit, type and number. Otherwise the column
                ' stays empty.
                Dim wDSifOe As String = ObjVoStr(Reader.Item("DSifra_Oe")).Trim
                Dim mDReal As String
                If wDSifOe <> "" Then
                    mDReal = ObjVoStr(Reader.Item("DReal")).Trim & " " & UnvFormat.OeDokBroj(wDSifOe, ObjVoStr(Reader.Item("DSifra_Dok")), ObjVoStr(Reader.Item("DBroj_Dok")).Trim)
                Else
                    mDReal = ""
                End If

                Dim strSifOperOper As String = ObjVoStr(Reader.Item("Sifra_Oper_Oper"))

                Dim strImeOperOper As String = ObjVoStr(Reader.Item("Ime_Oper"))

                Dim mDaliDev As String = ObjVoStr(Reader.Item("DaliDev"))

                Dim OE_OSB As String = ObjVoStr(Reader.Item("OE_OSB")).Trim
                ' A non-empty OE_OSB replaces the issuing unit read from Sifra_Za_Org.
                If OE_OSB <> "" Then mOE_OrgEd = OE_OSB

                ' Values are positional and match the DodajKolona order one to one. Each target
                ' value appears twice, visible and hidden "bese", so the exit handlers start with
                ' equal values and nothing is marked on load. The document name slot gets the
                ' empty mDev.
                wReadStr = New String() {
                    " ", mOE_OrgEd, mOE_OrgEd, SifraZa, SifraZa, mDev, mOE_Prim, mOE_Prim, strSifOperOper, strImeOperOper, strSifOperOper, StrOeDokBr, LastDokDate.Date.ToString, OpomenaDatumIsporaka.Date.ToString(), mDReal, SifrenIznos.ToString(bIznosFormat), _
                    mSifKomit, mSifObj, OpisObjekt, mAdresa, mImeGrad, mSifPatnik, _
                    OeReal, SifDok, BrDok, ProtokolId.ToString(), mTezina.ToString(), mVolumen.ToString(), mOpisNar.ToString(), _
                    mOdiVo_SifDok, mOdiVo_SifOe, wSifraZa, mDaliDev _
                    }

                ' Each database row becomes one grid row. A trailing empty row is added after the
                ' loop.
                MojList.DodajRedica(wReadStr)

            End While
            Reader.Close()


            ' The grid is shown without taking focus; Raspredelba moves focus to the mark column
            ' afterwards.
            MojList.DodajRedica()
            MojList.ZavrsiCrtanjeBezFokus()

            MojList.PocniBezFokus()

            Dim wSifFakt As String
            ' Grid rows count from 1. Each row with a document type code gets its name from
            ' BazaTipDok, filling the column left empty during the load.
            For im1 As Integer = 1 To MojList.BrojNaRedici()
                wSifFakt = MojList.Pole("siffakt", im1).Trim
                If wSifFakt <> "" Then MojList.Stavi("imefakt", im1, BazaTipDok.DajIme(wSifFakt))
            Next

            ' Rounds to three decimals. For example, weights of 1.2345 and 0.5 give 1.7345, shown
            ' as 1.735 before the format is applied.
            If wKoiMark = "D" Then
                lblTezina.Text = Math.Round(SumaTezina, 3).ToString(bTezinaFormat)
                lblVolumen.Text = Math.Round(SumaVolumen, 3).ToString()
            End If

        Catch ex As System.Exception
            ' The inner Try swallows a failure of Close, which also covers a reader that was never
            ' opened because ExecuteReader itself threw.
            Try
                Reader.Close()
            Catch
            End Try

            MessageBox.Show(ex.Message)
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Appends a non-blank code to acTipd after wKolku, the last index used, and leaves wKolku at
    ''' the new index. Once wKolku reaches the array's upper bound, further codes are dropped, so it
    ''' never writes past the end.
    ''' </summary>
    Public Overloads Shared Sub DodajTipd(ByVal wSifDok As String, ByRef acTipd() As String, ByRef wKolku As Integer)
        Dim wSegaDok = wSifDok.Trim
        If wSegaDok = "" Then Return
        ' With an upper bound of 3 and wKolku starting at -1, codes go to indexes 0 to 3 and a
        ' fifth code is ignored.
        If wKolku < UBound(acTipd) Then
            wKolku = wKolku + 1
            acTipd(wKolku) = wSifDok
        End If
    End Sub


    ''' <summary>
    ''' F4 loads unmarked orders from anywhere on the form. Raspredelba does nothing while the
    ''' filters are locked after a change.
    ''' </summary>
    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Select Case e.KeyCode
            Case Keys.F4
                Raspredelba("N")
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' In the target columns "*" opens the order and "/" opens the options menu. Both keys are
    ''' consumed, so they never reach the cell text.
    ''' </summary>
    Private Sub txtDrg_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtOperOper.KeyPress, txtFaktPrim.KeyPress, txtSifFakt.KeyPress, txtFaktOE.KeyPress
        Dim MK As String
        MK = e.KeyChar

        If MK = "*" Then
            e.Handled = True
            CistoVleziVoNar()
        ElseIf MK = "/" Then
            e.Handled = True
            CistoRazniOpcii()
        End If
    End Sub


    ' ========================================================================================
    ' Obrabotka na tastaturata vo kolonata za markiranje.
    ' ========================================================================================
    Private Sub txtPlus_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPlus.KeyPress
        Dim MK As String
        MK = e.KeyChar

        ' "+" marks the row only for a real order (row id above 0) and only after the division
        ' checks pass. The key is consumed, so the cell text changes only through the code below.
        If MK = "+" Then
            e.Handled = True

            If TxtVoInt(txtDokrID.Text) > 0 Then
                Dim wPoraka As Greski
                Dim wSifDiv As String = ""
                Dim wSifraDiv As String = ""
                Dim wBroj As Integer = 0

                ' With divisions enabled, the order is loaded and IstaDivizija must find a single
                ' division among its items. Otherwise the mark is cleared and nothing else
                ' happens.
                If DaliDivizii = "D" Then
                    Dim wOeDokNar As String
                    Dim wBrNar As String
                    Dim wOENar As String
                    Dim wNar As BazaNaracki
                    Dim wOE As BazaOrgEd
                    wOeDokNar = txtOe.Text
                    wOENar = txtDok.Text
                    wBrNar = txtBroj.Text

                    wNar = New BazaNaracki
                    wOE = New BazaOrgEd

                    If wNar.Podigni(wOeDokNar, wOENar, wBrNar, PodigniOpcii.Postoecki, wPoraka) Then

                        If Not IstaDivizija(wNar.Stavki, wSifDiv, wBroj) Then
                            txtPlus.Text = ""

                            Exit Sub
                        End If

                    End If

                    ' The division of the target unit is compared with the order's division. For
                    ' example, an order in division 2 going to a unit of division 3 is refused
                    ' with a message naming division 3.
                    If wOE.Podigni(txtOdiVoSifOe.Text, PodigniOpcii.Postoecki, wPoraka) Then
                        wSifraDiv = wOE.Sifra_Div
                    End If

                    If wBroj > 0 AndAlso wSifraDiv <> "" AndAlso wSifDiv <> wSifraDiv Then
                        Msg.Por("org-div", wSifraDiv)
                        txtPlus.Text = ""
                        Exit Sub
                    End If

                End If

                Dim wPovtQ As Boolean
                Dim wDatIspor As Date
                ' Defaults are applied only when a target unit exists or a warehouse unit is
                ' fixed; otherwise "+" leaves the row as it is.
                If txtOdiVoSifOe.Text.Trim <> "" OrElse (Koj_WHM_Magacin_Sum <> "" AndAlso FixMarkOeIsporaka = "D") Then

                    wPovtQ = False
                    ' The mark is set only when the delivery date was still empty. A row that
                    ' already has a date gets its blank targets filled but is not marked by this
                    ' keystroke.
                    If txtDatIsp.DatumBox.Value = DefDatum Then

                        ' With the route-plan option checked and a date returned by the procedure,
                        ' that date is used; otherwise today.
                        If chPoRutPlan.Checked AndAlso OdrediDatIsporSporedRutPlan(ObjVoInt(txtDokrID.Text), wDatIspor) Then
                            txtDatIsp.DatumBox.Value = wDatIspor
                        Else
                            txtDatIsp.DatumBox.Value = Date.Today
                        End If

                        wPovtQ = True
                    End If


                    ' Blank targets take the order's defaults. The hidden "bese" twins are updated
                    ' too, so leaving the cell does not mark the row a second time through
                    ' MarkUslovno.
                    If txtFaktOE.Text = "" Then
                        txtFaktOE.Text = txtOdiVoSifOe.Text.Trim
                        txtFaktOeStar.Text = txtFaktOE.Text
                    End If

                    If txtSifFakt.Text = "" Then

                        txtSifFakt.Text = txtOdiVoSifDok.Text
                        txtSifFaktStar.Text = txtSifFakt.Text
                    End If

                    ' For rows whose sifraza is "3", the receiving unit is set to the order's own
                    ' unit.
                    If txtSifraZa.Text.Trim = "3" Then
                        txtFaktPrim.Text = txtOe.Text.Trim
                        txtFaktPrimStar.Text = txtFaktPrim.Text
                    End If

                    ' A fixed warehouse unit overrides whatever issuing unit was filled above.
                    If FixMarkOeIsporaka = "D" AndAlso Koj_WHM_Magacin_Sum <> "" Then
                        txtFaktOE.Text = Koj_WHM_Magacin_Sum.Trim
                        txtFaktOeStar.Text = txtFaktOE.Text
                    End If

                    ' After marking, the filter controls are locked and the cursor moves to the
                    ' next row for fast marking.
                    If wPovtQ Then
                        txtPlus.Text = "+"
                        Cepnato()

                        MojList.OdiVoNarednaRedica()

                    End If

                End If
            End If

        ElseIf MK = "*" Then
            e.Handled = True
            CistoVleziVoNar()

        ElseIf MK = "/" Then
            e.Handled = True
            CistoRazniOpcii()

        ElseIf MK = "-" Then
            ' "-" clears the mark to a space and moves to the next row. The row's target values
            ' stay as they were.
            txtPlus.Text = " "
            e.Handled = True
            MojList.OdiVoNarednaRedica()

        End If

        ' Totals are recalculated after every key press in the mark column, including keys that
        ' change nothing.
        PresmZbirovi()
    End Sub

    ''' <summary>
    ''' Sums hidden weight and volume over rows marked "+" and shows them. Weight uses the weight
    ''' format and volume is rounded to three decimals.
    ''' </summary>
    Private Sub PresmZbirovi()
        Dim SumaMTezina As Decimal = 0
        Dim SumaMVolumen As Decimal = 0

        For im1 As Integer = 1 To MojList.BrojNaRedici
            If MojList.Pole("plus", im1) = "+" Then
                SumaMTezina += TxtVoDec(MojList.Pole("tezina", im1))
                SumaMVolumen += TxtVoDec(MojList.Pole("volumen", im1))
            End If
        Next
        lblTezina.Text = SumaMTezina.ToString(bTezinaFormat)
        lblVolumen.Text = Math.Round(SumaMVolumen, 3).ToString()

    End Sub

    ''' <summary>
    ''' Runs when the document type cell is left. A change from the saved value marks the row, and
    ''' then the saved value is updated so a second exit without change does nothing.
    ''' </summary>
    Private Function txtSifFakt_Izlez() As Boolean

        Dim wBesePrev As String = txtSifFaktStar.Text.Trim
        Dim wSegaPrev As String = txtSifFakt.Text.Trim
        Dim wDokrId As String = txtDokrID.Text.Trim

        ' The same compare-then-save pattern is used by the unit, receiving unit and operator
        ' columns.
        MarkUslovno(wDokrId, wBesePrev, wSegaPrev)

        txtSifFaktStar.Text = txtSifFakt.Text
        Return True

    End Function


    Private Function txtFaktOe_Izlez() As Boolean

        Dim wBesePrev As String = txtFaktOeStar.Text.Trim
        Dim wSegaPrev As String = txtFaktOE.Text.Trim
        Dim wDokrId As String = txtDokrID.Text.Trim

        MarkUslovno(wDokrId, wBesePrev, wSegaPrev)

        txtFaktOeStar.Text = txtFaktOE.Text
        Return True

    End Function


    Private Function txtFaktPrim_Izlez() As Boolean

        Dim wBesePrev As String = txtFaktPrimStar.Text.Trim
        Dim wSegaPrev As String = txtFaktPrim.Text.Trim
        Dim wDokrId As String = txtDokrID.Text.Trim

        MarkUslovno(wDokrId, wBesePrev, wSegaPrev)

        txtFaktPrimStar.Text = txtFaktPrim.Text
        Return True
    End Function

    Private Function txtOperOper_Izlez() As Boolean

        Dim wBesePrev As String = txtOperOperStar.Text.Trim
        Dim wSegaPrev As String = txtOperOper.Text.Trim
        Dim wDokrId As String = txtDokrID.Text.Trim

        MarkUslovnoOper(wDokrId, wBesePrev, wSegaPrev)

        txtOperOperStar.Text = txtOperOper.Text
        Return True

    End Function

    ''' <summary>
    ''' Marks the row when the value changed for a real order. Unlike "+", this always overwrites
    ''' the delivery date.
    ''' </summary>
    Private Sub MarkUslovno(ByVal wDokrId As String, ByVal wBesePrev As String, ByVal wSegaPrev As String)
        Dim wDatIspor As Date

        If TxtVoInt(wDokrId) > 0 AndAlso wBesePrev <> wSegaPrev Then
            txtPlus.Text = "+"

            If chPoRutPlan.Checked AndAlso OdrediDatIsporSporedRutPlan(ObjVoInt(wDokrId), wDatIspor) Then
                txtDatIsp.DatumBox.Value = wDatIspor
            Else
                ' Without a route-plan date, a changed target gives tomorrow as the delivery date,
                ' while "+" with an empty date gives today.
                txtDatIsp.DatumBox.Value = Date.Today.AddDays(1)
            End If

            Cepnato()
        End If

    End Sub

    ''' <summary>
    ''' Like MarkUslovno, but an operator change keeps the delivery date as it is.
    ''' </summary>
    Private Sub MarkUslovnoOper(ByVal wDokrId As String, ByVal wBeseOper As String, ByVal wSegaOper As String)
        If TxtVoInt(wDokrId) > 0 AndAlso wBeseOper <> wSegaOper Then
            txtPlus.Text = "+"
            Cepnato()
        End If

    End Sub

    ' ===========================================================================================
    ' Onevozmozi gi kontrolite za filter po promena vo listata.
    ' ================================================================================
    Private Sub Cepnato()
        OvozmoziKontroli(False)


    End Sub


    ''' <summary>
    ''' Filter field, date range and the three load buttons switch together. The filter-apply
    ''' field's current state decides whether anything changes, so repeated calls are cheap.
    ''' </summary>
    Private Sub OvozmoziKontroli(ByVal Ovozm As Boolean)
        If txtSifraPrevStavi.Enabled <> Ovozm Then
            txtSifraPrevStavi.Enabled = Ovozm

            txtDatumPrev.Enabled = Ovozm
            txtDatPrevDo.Enabled = Ovozm

            cmdRaspr.Enabled = Ovozm
            cmdSiteIsprat.Enabled = Ovozm
            cmdSiteMarkirani.Enabled = Ovozm

        End If
    End Sub

    ''' <summary>
    ''' Enables or disables all preview buttons together while a report is being built.
    ''' </summary>
    Private Sub OvozmPregl(ByVal Ovozm As Boolean)
        cmdLista.Enabled = Ovozm
        cmdListaMarkirani.Enabled = Ovozm
        cmdListaSite.Enabled = Ovozm
        cmdPecTranspNal.Enabled = Ovozm
        cmdNarArtikli.Enabled = Ovozm
    End Sub

    Private Sub cmdRaspr_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRaspr.Click
        txtSifraPrevFilter.Text = ""
        Raspredelba("N")
    End Sub

    Private Sub cmdSiteIsprat_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSiteIsprat.Click
        Raspredelba("S")
    End Sub

    Private Sub cmdSiteMarkirani_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSiteMarkirani.Click
        Raspredelba("D")
    End Sub

    ''' <summary>
    ''' Shared path of F4 and the three load buttons. The guard on cmdRaspr prevents reloading while
    ''' a load runs and while the filters are locked by unsaved marks.
    ''' </summary>
    Private Sub Raspredelba(ByVal wKoiMark As String)
        If Not cmdRaspr.Enabled Then Exit Sub

        cmdRaspr.Enabled = False
        PorakaCekajPredl.Javi()
        ' DoEvents lets the waiting notice paint before the possibly long query blocks the
        ' interface.
        System.Windows.Forms.Application.DoEvents()

        ZemiFakturi(wKoiMark)

        PrikSumi(True)

        PorakaCekajPredl.Brisi()
        cmdRaspr.Enabled = True

        ' After loading, focus goes to the mark column so the user can start marking right away.
        Me.ActiveControl = txtPlus
    End Sub

    ''' <summary>
    ''' Cancel drops every mark and edit by rebuilding the grid with one empty row, clears totals
    ''' and filters, and unlocks the filter controls.
    ''' </summary>
    Protected Overrides Sub IzvrsiPonistuvanje()
        txtSifraPrevFilter.Text = ""
        txtSifraPrevStavi.Text = ""
        lblTezina.Text = ""
        lblVolumen.Text = ""

        MojList.PocniCrtanje()

        ' Od bazata momentalno kazuva za povekevo lista. Ispolni ja so nea.
        MojList.BrisiLista()
        MojList.DodajRedica()
        MojList.ZavrsiCrtanjeBezFokus()
        MojList.PocniBezFokus()


        OvozmoziKontroli(True)
        DefKontrola(True)

    End Sub

    ''' <summary>
    ''' Processes marked rows in grid order. Each row is checked on its own, and a row that fails
    ''' only shows a message without stopping the others.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        OvozmoziKontroli(False)
        DefKontrola(True)

        Dim wExistNar As Boolean
        Dim wFNal As Boolean

        Dim wStavSifDokO1 As String
        Dim wStavSifFaktO1 As String
        Dim wStavFaktOe As String
        Dim wPrimProtokolID As Integer
        Dim DatumDokO1 As Date
        Dim wStavPrimaOe As String
        Dim wStavOperOper As String

        Dim wStavStatus As String
        Dim wSifNar As String
        Dim wBroj As String
        Dim wSifOe As String
        Dim wBrojNar As String

        Dim wNar As BazaNaracki
        Dim wOE As BazaOrgEd
        Dim wBrojDiv As Integer
        Dim wSifDiv As String
        Dim wOve As String
        Dim wPoraka As Greski

        Dim wDokrID As Integer
        Dim wGreskaTxt As String

        ' Values are read for every row, but only rows marked "+" with a row id above 0 are acted
        ' on. The trailing empty row is skipped this way.
        For MojInd As Integer = 1 To MojList.BrojNaRedici()
            wStavSifFaktO1 = MojList.Pole("besesiffakt", MojInd)
            wStavSifDokO1 = MojList.Pole("siffakt", MojInd)
            wStavFaktOe = MojList.Pole("faktoe", MojInd)
            wDokrID = TxtVoInt(MojList.Pole("dokrid", MojInd))
            DatumDokO1 = ObjVoDate(MojList.Pole("datisp", MojInd))

            wStavPrimaOe = MojList.Pole("primaoe", MojInd)
            wStavOperOper = MojList.Pole("operoper", MojInd)

            wStavStatus = MojList.Pole("plus", MojInd)

            If wStavStatus = "+" AndAlso wDokrID > 0 Then
                ' The order key is read from the unit, type and number columns in that order and
                ' passed in the same order to PostaviNalog. The description column goes as its
                ' text.
                wSifNar = ObjVoStr(MojList.Pole("sifoe", MojInd))
                wBroj = ObjVoStr(MojList.Pole("sifdok", MojInd))
                wSifOe = ObjVoStr(MojList.Pole("brdok", MojInd))
                wBrojNar = ObjVoStr(MojList.Pole("opis", MojInd))

                wExistNar = True

                ' Same division checks as the "+" key, now against the row's issuing unit. A
                ' failure skips the row.
                If DaliDivizii = "D" Then
                    wOve = ""
                    wSifDiv = ""
                    wBrojDiv = 0
                    wNar = New BazaNaracki
                    wOE = New BazaOrgEd

                    If wNar.Podigni(wSifNar, wBroj, wSifOe, PodigniOpcii.Postoecki, wPoraka) Then

                        If Not IstaDivizija(wNar.Stavki, wOve, wBrojDiv) Then
                            wExistNar = False

                        End If

                    End If

                    If wExistNar AndAlso wOE.Podigni(wStavFaktOe, PodigniOpcii.Postoecki, wPoraka) Then
                        wSifDiv = wOE.Sifra_Div
                    End If

                    If wExistNar AndAlso wBrojDiv > 0 AndAlso wSifDiv <> "" AndAlso wOve <> wSifDiv Then
                        Msg.Por("org-div", wSifDiv)
                        wExistNar = False

                    End If
                End If


                ' =================================================================================
                ' Provera na Limiti-
                If wExistNar AndAlso LimitPoDiv = "D" Then
                    ' The limit check runs only when both targets are set, the order type is not
                    ' "88", the amount is not negative and the document type does not lead to a
                    ' transfer note.
                    Dim mSifraKup As String = MojList.Pole("sifkup", MojInd).Trim
                    Dim mSifraOe As String = MojList.Pole("sifoe", MojInd).Trim
                    Dim mSifDok As String = MojList.Pole("sifdok", MojInd).Trim
                    Dim mBrdok As String = MojList.Pole("brdok", MojInd).Trim
                    Dim mIznos As Decimal = TxtVoDec(MojList.Pole("iznos", MojInd))


                    If wStavSifDokO1 <> "" AndAlso wStavFaktOe <> "" AndAlso mSifDok <> "88" AndAlso mIznos >= 0 AndAlso Not PrenosnicaE(wStavSifDokO1) Then
                        wExistNar = DozvLimit(mSifraKup, ObjVoDec(MojList.Pole("iznos", MojInd)), mSifraOe, mSifDok, mBrdok)

                    End If
                End If

                ' An order that already has a realization is not changed. Its number and the
                ' returned reason are shown instead.
                If wExistNar Then
                    wExistNar = Not DaliRealiziranNarID(wDokrID, wPrimProtokolID, wGreskaTxt)

                    If wExistNar Then

                        wFNal = True
                        ' The nalog is written when both type and issuing unit are set or both are
                        ' blank. With only one of them set, nothing is written and no message is
                        ' shown.
                        If wStavSifDokO1 <> "" AndAlso wStavFaktOe <> "" Then
                            wFNal = PostaviNalog(wSifNar, wBroj, wSifOe, wStavSifDokO1, wStavFaktOe, DatumDokO1, wBrojNar, wStavPrimaOe, DodOpisNarIspor, wStavOperOper, Nothing, Nothing)
                        ElseIf wStavSifDokO1 = "" AndAlso wStavFaktOe = "" Then
                            wFNal = PostaviNalog(wSifNar, wBroj, wSifOe, wStavSifDokO1, wStavFaktOe, DatumDokO1, wBrojNar, wStavPrimaOe, DodOpisNarIspor, wStavOperOper, Nothing, Nothing)
                        End If
                        ' A failed write shows the order number after the error prefix.
                        If Not wFNal Then Msg.Kazi(PrefixNeKod & ObjVoStr(MojList.Pole("oedokbroj", MojInd)))
                    Else
                        Dim wPor As String
                        wPor = resTek.GetStrRob("nar-pocnat-dokr").Replace("__", ObjVoStr(MojList.Pole("oedokbroj", MojInd)))
                        wPor = wPor & " " & wGreskaTxt

                        Msg.Kazi(PrefixNeKod & wPor)
                    End If
                End If

            End If
        Next

        OvozmoziKontroli(True)

        ' Reloads unmarked orders so processed rows drop off, then moves the applied filter value
        ' into the filter field.
        Raspredelba("N")
        txtSifraPrevFilter.Text = txtSifraPrevStavi.Text
        txtSifraPrevStavi.Text = ""
    End Sub

    ''' <summary>
    ''' Returns False when the row would break the customer's credit limit. A blank customer, or one
    ''' without division limits and with a zero limit, always passes.
    ''' </summary>
    Private Function DozvLimit(ByVal wSifKup As String, ByVal wIznos As Decimal, ByVal wSifOE As String, ByVal wSifNar As String, ByVal wBrNar As String) As Boolean
        Dim wPoraka As Greski
        Dim wKomit As BazaKomint
        Dim wKojaP As Boolean
        Dim wLimit As Decimal
        Dim wDaliImaPoDiv As Integer
        Dim wOdg1 As Boolean = True

        If wSifKup = "" Then Return True

        wKomit = New BazaKomint()

        wDaliImaPoDiv = 0
        wLimit = 0

        ' Any division limit for the customer switches the check to the division path; otherwise
        ' the customer's own debt limit is loaded.
        UnvFin.ImaLimitPoDiv(wSifKup, wDaliImaPoDiv)

        If wDaliImaPoDiv > 0 Then
            wKojaP = True ' Limit po divizija
        Else
            wKojaP = False
            If wKomit.Podigni(wSifKup, PodigniOpcii.Postoecki, wPoraka) Then
                wLimit = wKomit.LimitDolzi
            End If
        End If

        Dim wGlavniSaldi As Decimal
        Dim wAvansni As Decimal
        Dim wIznosCelosen As Decimal
        Dim wLimitRasp As Decimal
        Dim wSifDiv As String
        Dim wSifDiviz() As String

        If wLimit > 0 OrElse wKojaP Then


            If wKojaP Then
                UnvFin.SaldoKup(wSifKup, False, wGlavniSaldi, wAvansni, -1)

                ' On the division path, open advances above 0.9 reject the row with a message.
                If wAvansni > 0.9 Then
                    Msg.Por("imadospdol", "Komint: " & wSifKup)
                    Return False
                End If

                OpredeliDivizija(wSifDiviz, wSifOE, wSifNar, wBrNar)

                ' Two or more division rows reject the order; with one, the first entry
                ' is used. An empty first entry means no row was returned, or an item has no
                ' division.
                If UBound(wSifDiviz) > 0 Then
                    Msg.Por("artrazldiv", "Komint: " & wSifKup)

                    Return False
                ElseIf wSifDiviz(0) = "" Then
                    Msg.Por("imaartbezdiv", "Komint: " & wSifKup)

                    Return False
                Else
                    wSifDiv = wSifDiviz(0)
                    wLimitRasp = 0
                    UnvFin.DajLimitZaDivizija(wSifKup, TxtVoInt(wSifDiv), wLimitRasp, wGlavniSaldi)

                    ' The debt after this order minus the division limit must not exceed 1. With
                    ' balance 900, order 200 and limit 1000 the excess is 100, so the row is
                    ' rejected.
                    If wGlavniSaldi + wIznos - wLimitRasp > 1 Then
                        Msg.Por("nadminat-limit", "(limit=" & wLimitRasp.ToString & ") za " & (wGlavniSaldi + wIznos - wLimitRasp).ToString & " Komint: " & wSifKup)
                        Return False
                    End If
                End If
            Else
                ' Without divisions: with balance 900, order 150 and limit 1000 the excess is 50.
                ' Any excess above 0.9 triggers the limit handling.
                UnvFin.SaldoKup(wSifKup, False, wGlavniSaldi, wAvansni)

                wIznosCelosen = wGlavniSaldi + wIznos - wLimit
                If wIznosCelosen > 0.9 Then

                    ' "Z" rejects at once. Otherwise the user is asked with No as the default, and
                    ' only a Yes lets the row pass.
                    If bVednasLimit = "Z" Then
                        Msg.Por("nadminat-limit", "(limit=" & wLimit.ToString & ") za " & wIznosCelosen.ToString & " Komint: " & wSifKup)
                        Return False
                    End If

                    If Not Msg.Norrelor("nadminat-limit", " Komint: " & wSifKup & "(limit=" & wLimit.ToString & ") za " & wIznosCelosen.ToString & " den", DaNe.Ne, True) Then
                        Return False
                    End If
                End If
            End If
            ' ===============================================================================
            ' Limiti
            ' ================================================================================

        End If

        ' Reached only when no check above rejected the row.
        Return wOdg1

    End Function

    ''' <summary>
    ''' Collects one division code per row returned by sp_DajDivzaNaracka. The array is reset to a
    ''' single empty slot first, so no rows leave index 0 empty, and two rows give an upper bound of
    ''' 1.
    ''' </summary>
    Private Sub OpredeliDivizija(ByRef wSifDiv() As String, ByVal wSifOE As String, ByVal wSifNar As String, ByVal wBrNar As String)
        Dim Reader As SqlClient.SqlDataReader = Nothing
        Dim SelCmd As New SqlClient.SqlCommand
        ' wBroj is the last filled index; each row grows the array by one.
        Dim wBroj As Integer = -1
        ReDim wSifDiv(0)

        Try
            With SelCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajDivzaNaracka"

                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", wSifOE))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", wSifNar))

                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", wBrNar))

                Reader = .ExecuteReader()
            End With

            While Reader.Read
                wBroj = wBroj + 1
                ReDim Preserve wSifDiv(wBroj)
                wSifDiv(wBroj) = ObjVoStr(Reader.Item("Sifra_Div"))
            End While
            Reader.Close()

        Catch ex As Exception
            ' On error the rows read so far are kept and the message is shown. The caller then
            ' decides on that partial list.
            If Reader IsNot Nothing AndAlso Not Reader.IsClosed Then Reader.Close()
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the delivery targets for one order through SP_Postavi_Nalog_Ispor. It can join a
    ''' caller's transaction, and it returns True only when the procedure's return value is 0.
    ''' </summary>
    Public Shared Function PostaviNalog(ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrojDok As String, ByVal wNovaSifraFakt As String, ByVal wNovaSifraOrg _
        As String, ByVal wDatIspor As Date, ByVal wOpis As String, ByVal wNovaSifraPrim As String, ByVal wDodOpisNarIspor As String, ByVal wSifraOperOper As String, ByVal sqlTrans As SqlClient.SqlTransaction, ByRef wPoraka As String) As Boolean
        Dim wOdgovor As Boolean

        ' A missing unit, type or number returns False without touching the database.
        If wSifOe.Trim = "" OrElse wSifDok = "" OrElse wBrojDok = "" Then
            Return False
        End If

        Dim SelCmd As New SqlClient.SqlCommand
        Dim cSelCmd As String = "SP_Postavi_Nalog_Ispor"

        Try
            With SelCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = cSelCmd
                .Connection = cn

                If Not sqlTrans Is Nothing Then .Transaction = sqlTrans

                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", wSifOe))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", wSifDok))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", wBrojDok))
                ' Blank target codes are sent as NULL. The operator code is sent as NULL only when
                ' it is exactly empty, without trimming.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za_Dok", IIf(wNovaSifraFakt.Trim = "", DBNull.Value, wNovaSifraFakt)))

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za_Org", IIf(wNovaSifraOrg.Trim = "", DBNull.Value, wNovaSifraOrg)))

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za_Prim", IIf(wNovaSifraPrim.Trim = "", DBNull.Value, wNovaSifraPrim)))

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oper_Oper", IIf(wSifraOperOper = "", DBNull.Value, wSifraOperOper)))

                ' The description is sent only when extended descriptions are on, and the date
                ' only when it differs from DefDatum, so the procedure gets no date for empty
                ' cells.
                If wDodOpisNarIspor.Trim = "D" Then .Parameters.Add(New SqlClient.SqlParameter("@Opis", wOpis.Trim))
                If wDatIspor <> DefDatum Then .Parameters.Add(New SqlClient.SqlParameter("@Dat_Za_Ispor", wDatIspor))

                ' The procedure's return value is read through this parameter; 0 means success.
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                If CInt(.Parameters("@Greska").Value) = 0 Then
                    wOdgovor = True
                Else
                    wOdgovor = False
                End If

            End With

        Catch Ex As System.Exception
            wOdgovor = False
            ' The error text goes back to the caller only when it passed a non-Nothing message
            ' string. The exception is shown in a message box in either case.
            If Not wPoraka Is Nothing Then wPoraka = Ex.GetBaseException.ToString()
            MessageBox.Show(Ex.GetBaseException.ToString() & " " & Ex.Message)
            Return wOdgovor
        End Try
        Return wOdgovor

    End Function

    Private Sub cmdLista_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdLista.Click
        CistPregled("N")
    End Sub

    Private Sub cmdListaMarkirani_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdListaMarkirani.Click
        CistPregled("D")
    End Sub

    Private Sub cmdLista_Site(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdListaSite.Click
        CistPregled("S")
    End Sub

    Private Sub cmdNarArtikli_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNarArtikli.Click
        CistPregled("A")
    End Sub

    ''' <summary>
    ''' Opens a report: "A" gives the ordered-items quantities for the order group, and the other
    ''' codes give the order overview for unit, date range, order types and sales representative.
    ''' </summary>
    Private Sub CistPregled(ByVal wKoiMark As String)
        Dim Podred As String
        Dim wListaNar As String
        Dim SoRealizirani As String

        OvozmPregl(False)

        Dim wRazred As String = txtSifraPrevFilter.Text.Trim
        ' AndAlso binds tighter than OrElse, so the filter value is kept only for "D", "S" or "T"
        ' with a non-empty filter; every other case sends it empty.
        If wKoiMark <> "D" AndAlso wKoiMark <> "S" AndAlso wKoiMark <> "T" OrElse wRazred = "" Then
            wRazred = ""
        End If

        ' The order types of the selected group are passed to the report as a comma-separated
        ' list.
        FormListaNar(wListaNar)

        SoRealizirani = "D"
        If wKoiMark = "T" Then SoRealizirani = "T"

        ' The date checkbox sends "D" when checked and "N" otherwise as the report's ordering
        ' option.
        If chKojDatum.Checked Then
            Podred = "D"
        Else
            Podred = "N"
        End If

        PorakaCekajTemp.Javi()
        System.Windows.Forms.Application.DoEvents()

        ' Report errors are shown in a message box. The waiting notice is cleared and the buttons
        ' are re-enabled either way.
        If wKoiMark = "A" Then
            Try
                IzvMater.KolicNArZal("G", txtGrNar.Text, txtSifGrOe.Text, txtDatumPrev.Value, txtDatPrevDo.Value, "", "", bDefOEIspor)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

            PorakaCekajTemp.Brisi()
        Else
            Try
                IzvMater.PregZbNarac("E", txtSifOe.Text,
                    txtDatumPrev.Value, txtDatPrevDo.Value, "", "",
                    wListaNar, wRazred, wKoiMark, SoRealizirani, DaNe.Da, DaNe.Da, "", "",
                    "", Podreduvanje.Nema, txtSifKomerc.Text, "", DaNe.Ne, "", "", "", txtSifra_Kup.Text,
                    Podred, "", "")

            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

            PorakaCekajTemp.Brisi()
        End If
        OvozmPregl(True)
        DefKontrola(False)

    End Sub

    ''' <summary>
    ''' Normalizes the order group code to trimmed upper case. An unknown code clears both the field
    ''' and its name, so filters never carry an invalid group.
    ''' </summary>
    Private Sub txtGrNar_Validated(sender As Object, e As EventArgs) Handles txtGrNar.Validated
        Dim wSifra As String = txtGrNar.Text.Trim.ToUpper()
        txtGrNar.Text = wSifra
        If wSifra = "" Then
            lblImeGrNar.Text = ""
            Exit Sub
        End If

        Dim wIme As String
        If BazaTenokGrDok.DajGrDok(wSifra, wIme) Then
            lblImeGrNar.Text = wIme
        Else
            txtGrNar.Text = ""
            lblImeGrNar.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Replaces acTipd with an array one slot larger than the group's entry list and adds the codes
    ''' of entries marked "N" (order types). An unknown group or an empty code leaves the caller's
    ''' array as it was.
    ''' </summary>
    Private Sub DodajTipNarOdGrupa(ByRef acTipd() As String, ByRef wKolkuTipd As Integer)
        Dim wSif As String = txtGrNar.Text.Trim.ToUpper()

        Dim Niza() As BazaTenokGrDok.GrDokStru = {}
        Dim wOK As Boolean = BazaTenokGrDok.DajSGrDok(wSif, Niza)
        If Not wOK Then Return

        If Niza Is Nothing Then Exit Sub
        Dim wDolzNiza As Integer = Niza.Length

        ' Sizing to the entry count gives UBound equal to that count, so DodajTipd has room for
        ' every order-type entry.
        ReDim acTipd(wDolzNiza)
        For WBr As Integer = 0 To wDolzNiza - 1
            If Niza(WBr).Dok_Ili_Nar = "N" Then DodajTipd(Niza(WBr).Sifra_DokNar.ToString(), acTipd, wKolkuTipd)
        Next

    End Sub

    ' ============================================================================
    ' ============================================================================
    Private Sub FormListaNar(ByRef wListaNar As String)
        ' The array starts with four empty slots, which DodajTipNarOdGrupa replaces when the group
        ' is found.
        Dim ListaTD(3) As String
        Dim wBroj As Integer

        ListaTD(0) = ""
        ListaTD(1) = ""
        ListaTD(2) = ""
        ListaTD(3) = ""

        Dim brojdok As Integer = -1
        DodajTipNarOdGrupa(ListaTD, brojdok)

        ' Smesti vo string zarezovano.
        wListaNar = ""

        ' Joins used slots 0..brojdok with commas; codes X and Y give "X,Y". With no types,
        ' brojdok stays -1 and the list is empty.
        For wBroj = 0 To brojdok
            If wListaNar <> "" Then wListaNar = wListaNar & ","
            wListaNar = wListaNar & ListaTD(wBroj)
        Next
    End Sub

    ''' <summary>
    ''' True only when the document type loads and its Sifra_Za is "3". A blank or unknown type
    ''' gives False.
    ''' </summary>
    Private Function PrenosnicaE(ByVal wSegaFakt As String) As Boolean
        Dim wPoraka As Greski
        If wSegaFakt.Trim = "" Then Return False

        Dim wZBaza As New BazaTipDok

        If wZBaza.Podigni(wSegaFakt, PodigniOpcii.Postoecki, wPoraka) AndAlso wZBaza.Sifra_Za = "3" Then
            Return True

        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Opens the order of the current row in the order entry screen, passing its unit, type and
    ''' number.
    ''' </summary>
    Private Sub CistoVleziVoNar()
        MeniAktSite.MeniAkt("a-profak", "DirNal" & txtOe.Text, txtDok.Text, txtBroj.Text, Me)
    End Sub

    ' ===============================================================================
    Private Sub CistoRazniOpcii()
        ' Options menu for the current row. The position chosen (1 to 8) picks one of the actions
        ' below, and a cancelled choice does nothing.
        Dim wOpcija As Integer = 1
        Dim Opciiuvam As String() = {resTek.GetStrRob("pregled-nar-whm"), resTek.GetStrRob("vlez-vo-nar-whm"), _
            resTek.GetStrRob("oslobodi-nar-whm"), resTek.GetStrRob("brisi-dok-whm"), _
            resTek.GetStrRob("p-saldo"), resTek.GetStrRob("m-podelNar-Fakt"), resTek.GetStrRob("preglDodNar"), resTek.GetStrRob("otvRealNar")}
        If Izbor.OpciiGrp("prazen", Opciiuvam, wOpcija) Then
            If wOpcija = 1 Then
                IzvMater.Naracka("E", txtOe.Text, txtDok.Text, txtBroj.Text, False, "", DaNe.Da, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)

            ElseIf wOpcija = 2 Then
                CistoVleziVoNar()

            ElseIf wOpcija = 3 Then 'Oslobodi Nalog
                Dim wRezultat As String = ""
                OslobodiNalog(TxtVoInt(txtDokrID.Text), wRezultat)
                ' A successful release removes the "D " prefix from the identification cell of the
                ' current row.
                If wRezultat = "D" Then
                    txtDDokr.Text = txtDDokr.Text.Replace("D ", "")
                End If

            ElseIf wOpcija = 4 Then 'Brisi Dokument

                ' Deletes the linked document of the current row's order; BrisiDok reports the
                ' outcome itself.
                BrisiDok(TxtVoInt(txtDokrID.Text))

            ElseIf wOpcija = 5 Then
                Dim wSifKup As String = txtSifKup.Text.Trim
                Dim seSDokumenti As Boolean = True
                Dim wEvidSaldo As Decimal = Decimal.Zero
                Dim wAvans As Decimal = Decimal.Zero
                ' Shows the customer's balance with documents. The returned amounts are not used
                ' here.
                UnvFin.SaldoKup(wSifKup, seSDokumenti, wEvidSaldo, wAvans)

            ElseIf wOpcija = 6 Then
                System.Windows.Forms.Application.DoEvents()

                Dim wDaliPregDev As DaNe = DaNe.Ne
                If txtDev.Text.Trim = "D" Then wDaliPregDev = DaNe.Da

                ' Opens the order-split screen for the current order as a separate window.
                Dim ListaNar As New ObrPodelNar("a-podelnar", txtOe.Text, txtDok.Text, txtBroj.Text, Me, "D")
                ListaNar.Show()


            ElseIf wOpcija = 7 Then

                Dim wParam1 As String = txtOe.Text
                Dim wParam2 As String = txtDok.Text
                Dim wParam3 As String = txtBroj.Text
                Dim wParam4 As String = ""
                Dim wParam5 As Integer = 0

                Dim glNarID As Integer
                Dim glNarOe As Integer

                ' Uses the main order when the current one is a sub-order; otherwise the current
                ' row id is used as the main order id.
                If Not NajdiParametriGlavnaNarOdPodNar(wParam1, wParam2, wParam3, wParam4, glNarID, glNarOe, wParam5) Then
                    glNarID = txtDokrID.Text
                End If
                PrikaziPodNaracki(glNarID, txtDev.Text)

            ElseIf wOpcija = 8 Then
                Dim wGlavniNaracki() As Integer
                PrikPodNaracki(txtOe.Text, txtDok.Text, txtBroj.Text, 0, txtDev.Text.Trim, True, "D", "", True, wGlavniNaracki)
                ' The main orders are opened only when the returned array has at least two
                ' entries.
                If Not wGlavniNaracki Is Nothing AndAlso UBound(wGlavniNaracki) > 0 Then
                    OvotriNaracki(wGlavniNaracki)
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Calls SP_WHM_Oslobodi_Naracka and reports the one-letter result. True means the call ran,
    ''' not that the order was released; the caller checks wRezultat "D" for that.
    ''' </summary>
    Private Function OslobodiNalog(ByVal wNarID As Integer, ByRef wRezultat As String) As Boolean
        Dim SelCmd As SqlClient.SqlCommand
        Dim cSelCmd As String
        OslobodiNalog = False
        ' A missing or non-positive order id returns False without calling the database.
        If wNarID <= 0 Then Return False
        SelCmd = New SqlClient.SqlCommand
        cSelCmd = "SP_WHM_Oslobodi_Naracka"

        Try
            With SelCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = cSelCmd
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@NarId", wNarID))

                .Parameters.Add(New SqlClient.SqlParameter("@Rezultat", SqlDbType.Char, 1))
                .Parameters("@Rezultat").Direction = ParameterDirection.Output

                .ExecuteNonQuery()

                ' Result codes: "D" released, "N" not linked, "V" linked but already free, "S" a
                ' document already has items. Any other value shows nothing.
                wRezultat = ObjVoStr(SelCmd.Parameters("@Rezultat").Value)
                If wRezultat = "D" Then
                    MsgBox("Narackata e oslobodena")
                ElseIf wRezultat = "N" Then
                    MsgBox("Narackata ne bese vrzana so faktura i e slobodna za rabota")
                ElseIf wRezultat = "V" Then
                    MsgBox("Narackata e vrzana so faktura ama veke bese slobodna za rabota")
                ElseIf wRezultat = "S" Then
                    MsgBox("Veke ima formirano faktura. Prvo izbrisi gi stavkite na fakturata za da moze da se oslobodi narackata")
                End If

            End With

            OslobodiNalog = True

        Catch Ex As Exception
            OslobodiNalog = False
            MessageBox.Show(Ex.GetBaseException.ToString() & " " & Ex.Message)
        End Try

    End Function

    ' ===============================================================================
    Private Function BrisiDok(ByVal wNarID As Integer) As Boolean
        ' Calls SP_WHM_BrisiDok for the order id and reports the result. True means only that the
        ' call ran without an exception.
        Dim SelCmd As SqlClient.SqlCommand
        Dim cSelCmd As String
        BrisiDok = False
        If wNarID <= 0 Then Return False
        SelCmd = New SqlClient.SqlCommand
        cSelCmd = "SP_WHM_BrisiDok"

        Try
            With SelCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = cSelCmd
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@NarId", wNarID))

                .Parameters.Add(New SqlClient.SqlParameter("@Rezultat", SqlDbType.Char, 1))
                .Parameters("@Rezultat").Direction = ParameterDirection.Output

                .ExecuteNonQuery()

                ' "D" deleted (the identification cell is then cleared), "N" nothing linked, "S"
                ' the document has items, "M" warehouse items exist.
                Dim wRezultat As String = ObjVoStr(SelCmd.Parameters("@Rezultat").Value)
                If wRezultat = "D" Then
                    MsgBox("Fakturata e izbrisana")
                    txtDDokr.Text = ""
                ElseIf wRezultat = "N" Then
                    MsgBox("Narackata ne bese vrzana so faktura i e slobodna za rabota ili brisenje")
                ElseIf wRezultat = "S" Then
                    MsgBox("Veke ima formirano faktura. Prvo izbrisi gi stavkite na fakturata za da moze da se izbrise fakturata")
                ElseIf wRezultat = "M" Then
                    MsgBox("Veke ima WMS stavki. Prvo izbrisi gi VMS stavkite za da moze da se izbrise fakturata")
                End If

            End With

            BrisiDok = True

        Catch Ex As Exception
            BrisiDok = False
            MessageBox.Show(Ex.GetBaseException.ToString() & " " & Ex.Message)
        End Try

    End Function


    ' ============================================================
    ' Go zema datumot da se isporaci spored ruta plan
    ' ============================================================
    Private Function OdrediDatIsporSporedRutPlan(ByVal wNarID As Integer, ByRef wDatIsporaka As Date) As Boolean
        ' Asks the route-plan procedure for a delivery date without changing data. Returns True
        ' and sets wDatIsporaka only for a date other than DefDatum; otherwise the caller's
        ' variable is left as it was.
        Dim SelCmd As SqlClient.SqlCommand
        Dim cSelCmd As String

        OdrediDatIsporSporedRutPlan = False

        ' A non-positive order id returns False at once. A database error shows a message and also
        ' gives False.
        If wNarID <= 0 Then Return False
        SelCmd = New SqlClient.SqlCommand
        cSelCmd = "SP_OdrediDatIsporakaPoRuti1Nar_SamoKazi"

        Try
            With SelCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = cSelCmd
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@NarId", wNarID))

                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Isporaka", SqlDbType.SmallDateTime))
                .Parameters("@Dat_Isporaka").Direction = ParameterDirection.Output

                .ExecuteNonQuery()

                Dim wDatIsporakaTek As Date = ObjVoDate(SelCmd.Parameters("@Dat_Isporaka").Value)
                ' An empty date from the procedure arrives as DefDatum after conversion and counts
                ' as "no route-plan date".
                If wDatIsporakaTek <> DefDatum Then
                    wDatIsporaka = wDatIsporakaTek
                    OdrediDatIsporSporedRutPlan = True
                End If

            End With

        Catch Ex As Exception
            MessageBox.Show(Ex.GetBaseException.ToString() & " " & Ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The free-text box may be entered only from the description cell, which sets bGridAktiven
    ''' first. Reaching it any other way sends focus back to the unit field.
    ''' </summary>
    Private Sub SlobTekst_Enter(sender As Object, e As EventArgs) Handles SlobTekst.Enter
        If bGridAktiven = True Then
            bGridAktiven = False
            SlobTekst.Enabled = True

        Else
            txtSifOe.Focus()
        End If
    End Sub

    ''' <summary>
    ''' On leaving, focus is treated as back in the grid and the box is disabled again until the
    ''' next description cell is entered.
    ''' </summary>
    Private Sub SlobTekst_Leave(sender As Object, e As EventArgs) Handles SlobTekst.Leave
        bGridAktiven = True
        SlobTekst.Enabled = False
        ' The trimmed text is written into the current row's description cell and the grid is
        ' refreshed. With no current row (index below 0) the text is dropped.
        If MojList.TekRed >= 0 Then
            MojList.Stavi("opis", SlobTekst.Text.Trim)
            MojList.OsveziOdLista()
        End If

    End Sub

End Class
