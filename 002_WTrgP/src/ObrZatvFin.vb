' Shows the open items of one komintent and account in an editable grid, lets the user mark rows
' and amounts, and saves the marked rows as StavkiZatv entries through BazaFinDok. SpremiIOS fills
' the grid from a stored procedure and PrikSumi totals it. The user marks rows by hand, with
' PredloziZatv or with cmdOznDoDat, and each marked row keeps its amount in dolzi or pobaruva.
' IzvrsiObrabotka then calls VnesiZatv repeatedly, and each call saves one group led by its first
' marked row. The grid is then reloaded. The bSt* fields and the Validated handlers clear the grid
' when a filter field changes, so rows loaded under one filter are not saved under another.
Imports System.Data.SqlClient

''' <summary>
''' Form built on ObrOpst, which calls the overrides below: NacrtajEkran lays out the controls,
''' DrugoLoad finishes the layout, and IzvrsiObrabotka runs the save.
''' </summary>
Public Class ObrZatvFin
    Inherits ObrOpst
    ''' <summary>
    ''' Set True when SpremiIOS starts and set back to False only after it finishes loading rows.
    ''' IzvrsiObrabotka refuses to run while it is True, so a failed or cancelled load blocks
    ''' saving.
    ''' </summary>
    Private bZatvoreno As Boolean = False
    ''' <summary>
    ''' True while a control inside pnlStavki has focus, False while a control in grboxOsn has
    ''' focus. MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' Each field holds the trimmed text of a filter field as it was on Enter. The matching
    ''' Validated handler compares it with the new text.
    ''' </summary>
    Private bStKom As String, bStKto As String, bStKD As String
    Private bStVal As String, bStPat As String, bStDiv As String
    ''' <summary>
    ''' Number format string used for every amount shown in the grid and in the total labels.
    ''' </summary>
    Private bIznosFormat As String
    ''' <summary>
    ''' Percentage read from TekParam "ProcOdob". When it is above zero, the "/" and "*" keys in
    ''' txtPlus use it to reduce the amount.
    ''' </summary>
    Private bProcOdobr As Decimal = TekParam.ZemiDouble("ProcOdob")
    Private bDevZatvDen As String = "N"
    ''' <summary>
    ''' "D" shows chPrikDenarski. When it is also checked, SpremiIOS uses the non-Dev procedure and
    ''' VnesiZatv saves through ZacuvajSamoAnZatvDenarski.
    ''' </summary>
    Private bDenZatvDevDozvoli As String = TekParam.ZemiStr("DenZatv_Dev_Dozvoli").Trim

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub
    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        ' Sets the form's base parameters: height from TocnaVisina, the numeric font, 9 and 880.
        OpstiPodatociForma("prazen", TocnaVisina, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        DodPoleOpis("mp-Sifra_komint", 6, lblSifra_kup, Me.txtSifra_kup, Me.lblImeKup, 30)
        DodLabelaDesno(1, 5, lblTolDen, "", 38)
        DodPoleOpis("m-kto", 8, lblKto, txtKto, lblImeKto, 30)
        DodPoleDesnoTxt(1, 15, lblKto, chPrikDenarski) : chPrikDenarski.Left = 590
        ' The checkbox only appears when the TekParam switch is "D". Otherwise it stays hidden and
        ' unchecked, so the denarski branches in SpremiIOS and VnesiZatv are never taken.
        If bDenZatvDevDozvoli = "D" Then
            chPrikDenarski.Text = resTek.GetStrRob("dom-valuta")
            chPrikDenarski.Top -= 3
        Else
            chPrikDenarski.Visible = False
        End If
        DodPole("p-kup_dob", 2, lblKupDob, txtKupDob)
        DodPoleDesnoOpis("m-oe", 3, lblSifOe, txtSifOE, lblImeOrg, 30)
        DodPoleOpis("m-val", 3, lblSifVal, txtKojaVal, lblImeVal, 20)
        DodPoleDesnoOpis("p-gr_orged", 6, lblSifGOe, txtSifGOe, lblImeGOrg, 30)
        DodPoleOpis("m-patnik", 3, lblPatnik, txtSifra_Pat, lblImePatnik, 20)
        DodPoleDesnoOpis("p-divizija", 3, lblDivizija, txtSifra_Div, lblImeDiv, 20)
        ' Cut-off date, passed to the stored procedure as @Datum_Dok_Do.
        DodPole("mp-zaklucno-so", 8, lblDatumDo, Me.txtDatumDo)
        DodPoleDesnoBezLbl(9, cmdRaspr, lblDatumDo, 23)
        cmdRaspr.Text = resTek.GetStrRob("cmd-predlozi")
        DodPoleDesnoBezLbl(14, cmdOznDoDat, lblDatumDo, 35)
        cmdOznDoDat.Text = resTek.GetStrRob("m-markdodat")
        DodPoleDesnoBezLbl(8, txtOznDoDat, lblDatumDo, 50)
        cmdKart.Text = resTek.GetStrRob("p-kart")
        DodPoleDesnoBezLbl(8, cmdKart, lblDatumDo, 60)
        ' ZavrsiGroup closes the group at 624. The group is then widened by 220 to leave room for
        ' the sort panel.
        ZavrsiGroup(624)
        grboxOsn.Width += 220
        DodajPanelPodredi()
        NovBezGroup()
        Dim FontMoj, FontPobar, FontHeader, FontHeaderBrojki As Font
        FontMoj = New Font(TekProm.fontTek, 10)
        FontPobar = New Font(TekProm.fontTekNum, 10)
        FontHeader = New Font(TekProm.fontTekNum, 10)
        FontHeaderBrojki = New Font(TekProm.fontTekNum, 9)
        ' Fixed pixel layout: the grid sits at the top of pnlStavki, and pnlDodPod, holding the
        ' total labels, sits under it.
        pnlStavki.Location = New Point(5, 190)
        pnlStavki.Size = New Size(900, 328)
        pnlDodPod.Location = New Point(16, 273)
        pnlDodPod.Size = New Size(760, 56)
        lblpSaldo.Location = New Point(2, 14) : lblpSaldo.Size = New Size(95, 17) : lblpSaldo.Text = resTek.GetStrRob("p-saldo")
        lblSaldo.Location = New Point(100, 14) : lblSaldo.Size = New Size(120, 17) : lblSaldo.BorderStyle = BorderStyle.FixedSingle
        lblpDolzi.Location = New Point(242, 14) : lblpDolzi.Size = New Size(95, 17) : lblpDolzi.Text = resTek.GetStrRob("m-dolzi")
        lblDolzi.Location = New Point(340, 14) : lblDolzi.Size = New Size(120, 17) : lblDolzi.BorderStyle = BorderStyle.FixedSingle
        lblpPobaruva.Location = New Point(482, 14) : lblpPobaruva.Size = New Size(95, 17) : lblpPobaruva.Text = resTek.GetStrRob("m-pobar")
        lblPobaruva.Location = New Point(580, 14) : lblPobaruva.Size = New Size(120, 17) : lblPobaruva.BorderStyle = BorderStyle.FixedSingle

        lblssSaldo.Location = New Point(2, 35) : lblssSaldo.Size = New Size(95, 17) : lblssSaldo.Text = resTek.GetStrRob("m-select")
        lblsSaldo.Location = New Point(100, 35) : lblsSaldo.Size = New Size(120, 17) : lblsSaldo.BorderStyle = BorderStyle.FixedSingle
        lblsDolzi.Location = New Point(340, 35) : lblsDolzi.Size = New Size(120, 17) : lblsDolzi.BorderStyle = BorderStyle.FixedSingle
        lblsPobaruva.Location = New Point(580, 35) : lblsPobaruva.Size = New Size(120, 17) : lblsPobaruva.BorderStyle = BorderStyle.FixedSingle
        ' The top row of labels shows the totals of every non-zero row. The second row shows the
        ' totals of the "+" rows only. PrikSumi fills both.
        pnlDodPod.Controls.AddRange(New Control() {lblpSaldo, lblSaldo, lblpDolzi, lblDolzi, lblpPobaruva, lblPobaruva, lblssSaldo, _
        lblsSaldo, lblsDolzi, lblsPobaruva})
        txtBrojDok.Font = FontPobar : txtOeDokBroj.Font = FontPobar
        txtDatum.Font = FontPobar : txtDatDosp.Font = FontPobar
        txtOtvIznos.Font = FontPobar : txtPlus.Font = FontPobar
        txtDolzi.Font = FontPobar : txtPobaruva.Font = FontPobar

        ' The editing textboxes below act as the cell editors of the grid's columns. Their fonts
        ' are set before the columns are added.
        MojList = New NasLstEd("Mojlist", 2, 5, 900, 270, Nothing, True, FontHeader, FontMoj)

        ' PocniCrtanje and ZavrsiCrtanje bracket the column definitions. DodajKolona binds each
        ' column key to its editor textbox and width.
        MojList.TabIndex = 0 : MojList.MozeBrisenjeRed = True
        MojList.PocniCrtanje() : MojList.SpecFontKoloni = True
        ' The column order here must match the 17-element array that SpremiIOS passes to
        ' DodajRedica, position by position.
        MojList.DodajKolona("plus", "", txtPlus, 20, False, Nothing) : MojList.DodajKolona("brojdok", resTek.GetStrRob("m-brdok"), txtBrojDok, 120, False, Nothing)
        MojList.DodajKolona("oedokbroj", resTek.GetStrRob("m-intbr"), txtOeDokBroj, 100, True, Nothing) : MojList.DodajKolona("izndok", resTek.GetStrRob("m-cel_iznos"), Me.txtCelIznDok, 80, True, Nothing)
        MojList.DodajKolona("otviznos", resTek.GetStrRob("m-nezatvizn"), txtOtvIznos, 95, True, Nothing)
        MojList.DodajKolona("proc", "%", txtProcent, 40, True, Nothing)
        MojList.DodajKolona("datum", resTek.GetStrRob("datum"), txtDatum, 100, False, Nothing)
        MojList.DodajKolona("datdosp", resTek.GetStrRob("m-datdosp"), txtDatDosp, 100, False, Nothing)
        ' DolziZaZatvProv and PobarZaZatvProv are passed as the check callbacks for the two
        ' editable amount columns. A False result rejects the typed value.
        MojList.DodajKolona("dolzi", resTek.GetStrRob("m-dolzi"), txtDolzi, 80, False, AddressOf Me.DolziZaZatvProv)
        MojList.DodajKolona("pobaruva", resTek.GetStrRob("m-pobar"), txtPobaruva, 80, False, AddressOf Me.PobarZaZatvProv)
        ' Zero-width columns carry data for VnesiZatv that the user never sees: dp, sifoe, sifdok,
        ' brdok, anid, kurs and sakazatv.
        MojList.DodajKolona("dp", "", txtDP, 0, True, Nothing) : MojList.DodajKolona("sifoe", "", txtOe, 0, True, Nothing) : MojList.DodajKolona("sifdok", "", txtDok, 0, True, Nothing)
        MojList.DodajKolona("brdok", "", txtBroj, 0, True, Nothing) : MojList.DodajKolona("anid", "", txtAnID, 0, True, Nothing) : MojList.DodajKolona("kurs", "", txtKurs, 0, True, Nothing)
        MojList.DodajKolona("sakazatv", "", txtSakamIznZatv, 0, True, Nothing)
        ' Starts the grid with one empty row, before any data is loaded.
        MojList.DodajRedica() : MojList.ZavrsiCrtanje()
        ' OdiVoNovRed is the row-change callback. It only resets the row colour.
        MojList.PostaviCallBackRutini(AddressOf Me.OdiVoNovRed)
        pnlStavki.Controls.AddRange(New Control() {MojList, txtPlus, txtBrojDok, txtOeDokBroj, _
                                txtCelIznDok, txtOtvIznos, txtProcent, txtDatum, txtDatum.DatumBox, txtDatDosp, txtDatDosp.DatumBox, _
                                txtDolzi, txtPobaruva, txtOe, txtDok, txtBroj, txtAnID, txtKurs, txtSakamIznZatv, _
                                pnlDodPod})
        Me.Controls.AddRange(New Control() {pnlStavki})
        ZavrsiNovBezGroup()
        ' DodajHandleri walks the controls that are children at this point, so it has to run after
        ' every control has been added to grboxOsn and pnlStavki.
        DodajHandleri()
        MojList.Pocni()
        ' txtPlus holds a single marker character: "+" or a space. Its KeyPress handler fills it.
        txtPlus.MaxLength = 1
    End Sub
    ''' <summary>
    ''' Runs after the base load. It widens the form, sets captions, selects rDatumDok as the
    ''' default sort and adds the komintent context menu.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        ForsirajNajlevo()
        pnlStavki.BackColor = pnlLev.BackColor
        Me.Width += 480
        TekstPoraki.Visible = False
        ' The currency field stays disabled until txtKto_Validated loads an account whose DaliDev
        ' is "D".
        Me.ActiveControl = txtSifra_kup : txtKojaVal.Enabled = False
        SrediDesnoMeniKomint()
        lblTolDen.Left = 610
        lblDatDok.Text = resTek.GetStrRob("m-datdok")
        lblDatDosp.Text = resTek.GetStrRob("p-datdosp")
        grboxPodr.Text = resTek.GetStrRob("p-podr_podatum")
        rDatumDok.Checked = True

    End Sub
    Private Sub DodajPanelPodredi()
        rDatumDok.Size = New Size(20, 15) : lblDatDok.Size = New Size(140, 15) : rDatumDok.Location = New Point(5, 30)
        lblDatDok.Location = New Point(25, 30)
        rDatumDosp.Size = New Size(20, 15) : lblDatDosp.Size = New Size(140, 15)
        rDatumDosp.Location = New Point(5, 5) : lblDatDosp.Location = New Point(24, 5)
        With pnlPodredi
            .Size = New Size(170, 70)
            .Location = New Point(580, 50)
            .Controls.AddRange(New Control() {rDatumDok, lblDatDok, rDatumDosp, lblDatDosp})
        End With
        grboxOsn.Controls.AddRange(New Control() {pnlPodredi})
    End Sub

    ''' <summary>
    ''' Fixed form height, passed to OpstiPodatociForma in NacrtajEkran.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function
    ''' <summary>
    ''' Adds two context-menu entries to txtSifra_kup. They open the komintent card as Kupuvac or as
    ''' Dobavuvac.
    ''' </summary>
    Private Sub SrediDesnoMeniKomint()
        With MeniKomint.MenuItems
            .Add(New MenuItem(resTek.GetStrRob("p-kart") + " " + resTek.GetStrRob("m-kupuvac"), AddressOf KartKup))
            .Add(New MenuItem(resTek.GetStrRob("p-kart") + " " + resTek.GetStrRob("m-dobavuvac"), AddressOf KartDob))

        End With

        txtSifra_kup.ContextMenu = MeniKomint
    End Sub
    ''' <summary>
    ''' Opens IzvFin.KartIOS for the komintent as Kupuvac with an empty account argument.
    ''' cmdKart_Click passes the account as well.
    ''' </summary>
    Private Sub KartKup(ByVal sender As Object, ByVal e As System.EventArgs)
        IzvFin.KartIOS("E", txtSifra_kup.Text.Trim, "", "", DaNe.Ne, KupuvacDobavuvac.Kupuvac, "", "", "", "", DaNe.Ne, "", Podreduvanje.PoDatDok, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", DaNe.Ne, GrupirajPo.PoNisto, DaNe.Ne)
    End Sub
    Private Sub KartDob(ByVal sender As Object, ByVal e As System.EventArgs)
        IzvFin.KartIOS("E", txtSifra_kup.Text.Trim, "", "", DaNe.Ne, KupuvacDobavuvac.Dobavuvac, "", "", "", "", DaNe.Ne, "", Podreduvanje.PoDatDok, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", DaNe.Ne, GrupirajPo.PoNisto, DaNe.Ne)
    End Sub
    ''' <summary>
    ''' Grid-panel editors set bGridAktiven True on Enter, and header fields set it False. Only
    ''' OpstTextBox children get a handler.
    ''' </summary>
    Private Sub DodajHandleri()
        DodajHandleriBlok(grboxOsn)

        Dim MojControl As Control
        For Each MojControl In pnlStavki.Controls
            If TypeOf MojControl Is OpstTextBox Then
                AddHandler MojControl.Enter, AddressOf Me.Pole_Enter1
            End If
        Next
    End Sub
    Private Sub DodajHandleriBlok(ByVal MojBlok As Control)
        Dim MojControl As Control
        For Each MojControl In MojBlok.Controls
            If TypeOf MojControl Is OpstTextBox Then
                AddHandler MojControl.Enter, AddressOf Me.Pole_Enter
            End If
        Next
    End Sub
    Private Sub Pole_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub
    ''' <summary>
    ''' Returns False while focus is on a grid editor, so the base form does not apply its preview
    ''' navigation while rows are being edited.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function
    Private Sub MojList_VoNovaRedica(ByVal Kojaredica As Integer) Handles MojList.VoNovaRedica
        PrikSumi(False)
    End Sub
    ''' <summary>
    ''' Adds up the rows where dolzi or pobaruva is non-zero. With SoVkupno it writes the totals of
    ''' all such rows, and it always writes the totals of the "+" rows. Example: row A has dolzi 100
    ''' and "+", row B has pobaruva 40 and no mark. The totals are 100, 40 and saldo 60. The
    ''' selected totals are 100, 0 and saldo 100.
    ''' </summary>
    Private Sub PrikSumi(ByVal SoVkupno As Boolean)
        Dim i As Integer, VkDolzi As Decimal = 0, VkPobar As Decimal = 0
        Dim SuDolzi As Decimal = 0, SuPobar As Decimal = 0
        For i = 1 To MojList.BrojNaRedici
            ' Skips rows with both amounts at zero, including the empty trailing row the grid
            ' keeps.
            If TxtVoDec(MojList.Pole("dolzi", i)) <> 0 OrElse TxtVoDec(MojList.Pole("pobaruva", i)) <> 0 Then
                If SoVkupno Then
                    VkDolzi += MojList.Pole("dolzi", i)
                    VkPobar += MojList.Pole("pobaruva", i)
                End If
                If MojList.Pole("plus", i) = "+" Then
                    SuDolzi += MojList.Pole("dolzi", i)
                    SuPobar += MojList.Pole("pobaruva", i)
                End If
            End If
        Next
        ' With SoVkupno False the top labels keep their old values. PredloziZatv reads those
        ' labels.
        If SoVkupno Then
            lblDolzi.Text = VkDolzi.ToString(bIznosFormat)
            lblPobaruva.Text = VkPobar.ToString(bIznosFormat)
            lblSaldo.Text = (VkDolzi - VkPobar).ToString(bIznosFormat)
        End If
        lblsDolzi.Text = SuDolzi.ToString(bIznosFormat)
        lblsPobaruva.Text = SuPobar.ToString(bIznosFormat)
        lblsSaldo.Text = (SuDolzi - SuPobar).ToString(bIznosFormat)
    End Sub
    ''' <summary>
    ''' Sets the number format of the two amount editors using bIznosFormat, with 2 and 2 and an
    ''' upper bound of 1000000000.
    ''' </summary>
    Private Sub PostaviNumParam()
        txtDolzi.PostaviFormat(2, 2, 1000000000, bIznosFormat)
        txtPobaruva.PostaviFormat(2, 2, 1000000000, bIznosFormat)
    End Sub
    ''' <summary>
    ''' Row-change callback from the grid. It always sets colour 0 and allows the move.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Dim MojaC As Integer = 0
        MojList.PostaviBoja(MojaC)
        Return True
    End Function
    ''' <summary>
    ''' Loads the open items for the komintent and account into the grid through a stored procedure.
    ''' The procedure is sp_KartIOS_Komint, or sp_KartIOS_Komint_Dev when the account is Dev and the
    ''' denarski checkbox is not in use. Each row's open amount is the amount minus the amount
    ''' already paid. A missing komintent or account stops the load before any query runs.
    ''' </summary>
    Private Sub SpremiIOS()
        Dim dr As SqlDataReader, mK As New SqlCommand
        Dim S1 As String = "sp_KartIOS_Komint", S2 As String = "N", KoiKurs As Decimal = 0
        Dim MZatv As String, Vaz_Datum_Do As String, KoiFri As String
        ' Blocks IzvrsiObrabotka until the load completes. Every early exit below leaves this flag
        ' True.
        bZatvoreno = True
        If txtSifra_kup.Text = "" Then Msg.Por("VnKomint") : Exit Sub
        If txtKto.Text = "" Then Msg.Por("VnKto") : Exit Sub
        ' When the denarski switch is on and the checkbox is checked, S1 and S2 keep their
        ' defaults and the non-Dev procedure runs even for a Dev account.
        If bDenZatvDevDozvoli = "D" AndAlso chPrikDenarski.Checked Then

        Else
            ' txtKojaVal is enabled only for an account with DaliDev "D", so its Enabled state
            ' decides between the two procedures.
            If txtKojaVal.Enabled Then
                If txtKojaVal.Text = "" AndAlso bDevZatvDen <> "D" Then Msg.Por("VnValuta") : Exit Sub
                S2 = "D"
                S1 = "sp_KartIOS_Komint_Dev"
            End If
        End If
        ' Always "N". It is sent as @KoiFri.
        Vaz_Datum_Do = "N"
        ' Any value other than "K" in txtKupDob sends "2" as @Sifra_Za.
        If txtKupDob.Text = "K" Then
            KoiFri = "1"
        Else
            KoiFri = "2"
        End If
        ' @Podred is "N" for sorting by document date (rDatumDok) and "D" for sorting by due date.
        If rDatumDok.Checked Then MZatv = "N" Else MZatv = "D"
        Try
            With mK
                .Connection = cn
                .CommandTimeout = 100
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                .CommandText = S1
                ' The parameter list depends on S2. @Koi_OE is only sent to the non-Dev procedure,
                ' and @KojaVal only to the Dev one when bDevZatvDen is not "D".
                .Parameters.Add(New SqlParameter("@Sifra_Za", KoiFri))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", txtSifra_kup.Text))
                .Parameters.Add(New SqlParameter("@KoiFri", Vaz_Datum_Do))
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", txtDatumDo.Value))
                .Parameters.Add(New SqlParameter("@Datum_Nal_Od", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@Datum_Nal_Do", System.DBNull.Value))
                ' An empty filter textbox is sent as DBNull.
                .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(txtSifOE.Text = "", System.DBNull.Value, txtSifOE.Text)))
                If S2 <> "D" Then .Parameters.Add(New SqlParameter("@Koi_OE", IIf(txtSifGOe.Text = "", System.DBNull.Value, txtSifGOe.Text)))
                If txtKto.Text = "" Then
                    .Parameters.Add(New SqlParameter("@Kto", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Kto", txtKto.Text))
                End If
                ' When bDevZatvDen is "D", the Dev procedure runs without a currency, and the rows
                ' are read from the non-Dev columns below.
                If S2 = "D" AndAlso bDevZatvDen <> "D" Then .Parameters.Add(New SqlParameter("@KojaVal", txtKojaVal.Text))
                .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(txtSifra_Pat.Text = "", System.DBNull.Value, txtSifra_Pat.Text)))
                .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(txtSifra_Div.Text = "", System.DBNull.Value, txtSifra_Div.Text)))
                .Parameters.Add(New SqlParameter("@Podred", MZatv))
                dr = .ExecuteReader()
            End With
            ' Enabled before reading and disabled at the first row read. The checkbox therefore
            ' stays locked while rows are loaded, until IzvrsiPonistuvanje re-enables it.
            chPrikDenarski.Enabled = True
            ' Clears the old rows inside a PocniCrtanje/ZavrsiCrtanjeBezFokus pair so the grid is
            ' redrawn once.
            MojList.PocniCrtanje() : MojList.BrisiLista()
            Dim MojDolzi, MojPobaruva, Iznos, Rata As Decimal
            Dim DatumDok As Date, MDOE, MSifdok, BD, DP As String
            Do While (dr.Read())
                chPrikDenarski.Enabled = False
                ' The Dev columns are read under exactly the same condition under which @KojaVal
                ' was sent.
                If S2 = "D" AndAlso bDevZatvDen <> "D" Then
                    MojDolzi = ObjVoDec(dr.Item("Dev_Dolzi")) - ObjVoDec(dr.Item("Dev_Plat_Dolzi"))
                    MojPobaruva = ObjVoDec(dr.Item("Dev_Pobaruva")) - ObjVoDec(dr.Item("Dev_Plat_Pobar"))
                    Iznos = ObjVoDec(dr.Item("Dev_Dolzi")) + ObjVoDec(dr.Item("Dev_Pobaruva"))
                Else
                    MojDolzi = ObjVoDec(dr.Item("Dolzi")) - ObjVoDec(dr.Item("Plateno_Dolzi"))
                    MojPobaruva = ObjVoDec(dr.Item("Pobaruva")) - ObjVoDec(dr.Item("Plateno_Pobar"))
                    Iznos = ObjVoDec(dr.Item("Dolzi")) + ObjVoDec(dr.Item("Pobaruva"))
                End If

                ' Percentage of the document still open, rounded to a whole number. Example: Dolzi
                ' 1000 and Plateno_Dolzi 250 give 750 / 1000 * 100 = 75.
                Rata = Math.Round(((MojDolzi + MojPobaruva) / (Iznos)) * 100, 0)

                DatumDok = ObjVoDate(dr.Item("Datum_Dok"))
                MDOE = ObjVoStr(dr.Item("Sifra_oe"))
                MSifdok = ObjVoStr(dr.Item("Sifra_Dok"))
                BD = ObjVoStr(dr.Item("Broj_Dok"))
                KoiKurs = ObjVoDec(dr.Item("Kurs"))

                ' A row counts as "D" when its open dolzi is non-zero, and as "P" otherwise.
                ' VnesiZatv and the check callbacks use dp to choose which amount column applies.
                If MojDolzi <> 0 Then
                    DP = "D"
                Else
                    DP = "P"
                End If
                ' The element order follows the DodajKolona order. Due date is Datum_Dok plus rok
                ' days. The open amount goes into otviznos and sakazatv, and the open amount on
                ' each side prefills dolzi and pobaruva.
                MojList.DodajRedica(New String() {" ", ObjVoStr(dr.Item("BrojDok")), UnvFormat.OeDokBroj(MDOE, MSifdok, BD), Iznos.ToString(bIznosFormat) _
                , (MojPobaruva + MojDolzi).ToString(bIznosFormat), Format(Rata, "#"), Format(DatumDok, "dd/MM/yyyy").ToString() _
                , Format(DateAdd(DateInterval.Day, ObjVoInt(dr.Item("rok")), DatumDok), "dd/MM/yyyy").ToString _
                , MojDolzi.ToString(bIznosFormat), MojPobaruva.ToString(bIznosFormat), DP, MDOE, MSifdok, BD, _
                ObjVoStr(dr.Item("AnID")), KoiKurs.ToString(), (MojDolzi + MojPobaruva).ToString()})
            Loop
            dr.Close()
            ' Adds an empty trailing row after the data. The loops elsewhere skip it because its
            ' amounts are zero.
            MojList.DodajRedica()
            ' Clears bZatvoreno only here, after every row has loaded.
            MojList.ZavrsiCrtanjeBezFokus() : MojList.PocniBezFokus() : bZatvoreno = False
        Catch objEx As Exception
            Try
                dr.Close()
            Catch

            End Try
            MessageBox.Show(objEx.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Marks rows so that the smaller of the two totals is matched by rows on the other side. It
    ''' reads lblDolzi and lblPobaruva, so PrikSumi(True) has to have run first.
    ''' </summary>
    Public Sub PredloziZatv()
        Dim i As Integer, MD As Decimal, MP As Decimal, SoKojStrana As String, PrvIznos As Decimal, VkupIznos As Decimal = 0
        ' Example: totals dolzi 1000 and pobaruva 600. The result is SoKojStrana "P" and PrvIznos
        ' 600, so dolzi rows are filled up to 600. When the totals are equal, the pobaruva side is
        ' used ("D").
        If TxtVoDec(lblDolzi.Text) > TxtVoDec(lblPobaruva.Text) Then SoKojStrana = "P" : PrvIznos = TxtVoDec(lblPobaruva.Text) Else SoKojStrana = "D" : PrvIznos = TxtVoDec(lblDolzi.Text)
        For i = 1 To MojList.BrojNaRedici
            MD = TxtVoDec(MojList.Pole("dolzi", i)) : MP = TxtVoDec(MojList.Pole("pobaruva", i))
            With MojList
                ' Rows on the filled side are taken in grid order. Example with PrvIznos 600 and
                ' dolzi rows 400, 300, 200: the first row is marked whole (running sum 400). The
                ' second is cut to 200 and marked (running sum 600). The third is set to 0 and
                ' left unmarked.
                If SoKojStrana = "D" AndAlso MP <> 0 Then
                    If VkupIznos >= PrvIznos Then
                        .Stavi("pobaruva", i, 0.ToString(bIznosFormat))
                    ElseIf VkupIznos + MP <= PrvIznos Then
                        VkupIznos += MP
                        .Stavi("plus", i, "+")
                    Else
                        .Stavi("pobaruva", i, (PrvIznos - VkupIznos).ToString(bIznosFormat))
                        .Stavi("plus", i, "+")
                        VkupIznos = PrvIznos
                    End If
                ElseIf SoKojStrana = "P" AndAlso MD <> 0 Then
                    If VkupIznos >= PrvIznos Then
                        .Stavi("dolzi", i, 0.ToString(bIznosFormat))
                    ElseIf VkupIznos + MD <= PrvIznos Then
                        VkupIznos += MD
                        .Stavi("plus", i, "+")
                    Else
                        .Stavi("dolzi", i, (PrvIznos - VkupIznos).ToString(bIznosFormat))
                        .Stavi("plus", i, "+")
                        VkupIznos = PrvIznos
                    End If
                ElseIf (SoKojStrana = "P" And MP <> 0) OrElse (SoKojStrana = "D" AndAlso MD <> 0) Then
                    ' Every row with an amount on the smaller total's own side is marked whole.
                    .Stavi("plus", i, "+")
                End If
            End With
        Next
        ' Pushes the edited values back into the grid and puts the cursor in the marker column.
        MojList.OsveziOdLista() : Me.ActiveControl = txtPlus : txtPlus.SelectAll()
    End Sub

    ''' <summary>
    ''' Rejects a non-zero dolzi on a "P" row, then applies the sign and size checks in IznZaProv.
    ''' </summary>
    Private Function DolziZaZatvProv() As Boolean
        If txtDP.Text = "P" AndAlso TxtVoDec(txtDolzi.Text) <> 0 Then Return False
        Dim OtvIznos As Decimal = TxtVoDec(txtOtvIznos.Text), TekIznos As Decimal = TxtVoDec(txtDolzi.Text)
        Return IznZaProv(OtvIznos, TekIznos)
    End Function
    Private Function PobarZaZatvProv() As Boolean
        If txtDP.Text = "D" AndAlso TxtVoDec(txtPobaruva.Text) <> 0 Then Return False
        Dim OtvIznos As Decimal = TxtVoDec(txtOtvIznos.Text), TekIznos As Decimal = TxtVoDec(txtPobaruva.Text)
        Return IznZaProv(OtvIznos, TekIznos)
    End Function
    ''' <summary>
    ''' Accepts TekIzn only if it has the same sign as the open amount and is not larger in absolute
    ''' value. Example: open 500 rejects -100 (sign) and 600 (size) and accepts 300. On success it
    ''' marks the row "+" and copies the row's amount on its dp side into sakazatv.
    ''' </summary>
    Private Function IznZaProv(ByVal OtvIznos As Decimal, ByVal TekIzn As Decimal) As Boolean

        If (OtvIznos < 0 AndAlso TekIzn > 0) OrElse (OtvIznos > 0 AndAlso TekIzn < 0) Then
            ' The rejection reason is shown in the first status panel of oForm.
            oForm.staPrv.Panels(0).Text = resTek.GetStrRob("neokznak") : Return False
        End If
        If Math.Abs(TekIzn) > Math.Abs(OtvIznos) Then oForm.staPrv.Panels(0).Text = resTek.GetStrRob("nemozepov") : Return False
        txtPlus.Text = "+"
        ' sakazatv holds the amount the user wants to apply. After a save, VnesiZatv uses it to
        ' work out what remains.
        If txtDP.Text = "D" Then txtSakamIznZatv.Text = txtDolzi.Text Else txtSakamIznZatv.Text = txtPobaruva.Text
        Return True
    End Function
    ''' <summary>
    ''' Keys typed in the marker column. "/" only shows the reduced amount. "+", ".", space, "*" and
    ''' digits mark the row and may fill the amount. "-" unmarks the row. Marking and unmarking both
    ''' move to the next row.
    ''' </summary>
    Private Sub txtPlus_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPlus.KeyPress

        Dim P1 As String = ""
        P1 = e.KeyChar

        If P1 = "/" AndAlso bProcOdobr > 0 Then
            ' Reduced amount = whole amount * (1 - percent/100) minus the part already paid.
            ' Example: whole 1000, open 600, percent 2 gives round(980 - 400) = 580.
            Dim IznOdob As Decimal = Math.Round(TxtVoDec(txtCelIznDok.Text) * (1 - bProcOdobr / 100) - (TxtVoDec(txtCelIznDok.Text) - TxtVoDec(txtOtvIznos.Text)), 0)
            MessageBox.Show("Dovolen iznos za zatvaranje: " + IznOdob.ToString())
            e.Handled = True
            Exit Sub
        ElseIf P1 = "+" Or P1 = "." Or P1 = " " OrElse P1 = "*" OrElse IsNumeric(P1) Then
            ' A digit key also marks the row. IsNumeric is tested for every key other than "/" and
            ' "-".
            txtPlus.Text = "+"
            ' "*" applies the ProcOdob percentage to the row's dp side and zeroes the other side.
            ' With ProcOdob at 0 the key only marks the row.
            If P1 = "*" AndAlso bProcOdobr > 0 Then
                Dim OtvIzn As Decimal = TxtVoDec(txtOtvIznos.Text), CeloIzn, IznZatv As Decimal
                CeloIzn = TxtVoDec(txtCelIznDok.Text)
                IznZatv = Math.Round(CeloIzn * (1 - bProcOdobr / 100) - (CeloIzn - OtvIzn), 0)
                If txtDP.Text = "D" Then

                    txtDolzi.Text = IznZatv.ToString(bIznosFormat) : txtPobaruva.Text = 0.ToString(bIznosFormat) : txtSakamIznZatv.Text = txtDolzi.Text


                Else
                    txtDolzi.Text = 0.ToString(bIznosFormat) : txtPobaruva.Text = IznZatv.ToString(bIznosFormat) : txtSakamIznZatv.Text = txtPobaruva.Text
                End If
            ElseIf IsNumeric(P1) Then
                ' A digit is used as the percentage. Example: key 5, whole 1000, open 600 gives
                ' 1000 * 0.95 - 400 = 550. The other side is left untouched.
                Dim OtvIzn As Decimal = TxtVoDec(txtOtvIznos.Text), CeloIzn, Proc, IznZatv As Decimal
                CeloIzn = TxtVoDec(txtCelIznDok.Text) : Proc = TxtVoDec(P1)
                IznZatv = Math.Round(CeloIzn * (1 - Proc / 100) - (CeloIzn - OtvIzn), 0)
                If txtDP.Text = "D" Then

                    txtDolzi.Text = IznZatv.ToString(bIznosFormat) : txtSakamIznZatv.Text = txtDolzi.Text
                Else
                    txtPobaruva.Text = IznZatv.ToString(bIznosFormat) : txtSakamIznZatv.Text = txtPobaruva.Text
                End If
            Else
                ' "+", "." and space fill the row's dp side with the full open amount, but only if
                ' both amounts are still zero, so an amount already typed is kept.
                Dim MD As Decimal = TxtVoDec(txtDolzi.Text), MP As Decimal = TxtVoDec(txtPobaruva.Text)
                If MD = 0 And MP = 0 Then
                    If txtDP.Text = "D" Then
                        txtDolzi.Text = txtOtvIznos.Text
                        txtSakamIznZatv.Text = txtDolzi.Text
                    Else
                        txtPobaruva.Text = txtOtvIznos.Text
                        txtSakamIznZatv.Text = txtPobaruva.Text
                    End If

                End If
            End If
            e.Handled = True
            MojList.OdiVoNarednaRedica()
        ElseIf P1 = "-" Then
            ' Unmarks the row and sets sakazatv to "0". The amounts already in the row are left as
            ' they are.
            txtPlus.Text = " "
            txtSakamIznZatv.Text = "0"
            e.Handled = True
            MojList.OdiVoNarednaRedica()
        End If

    End Sub
    ''' <summary>
    ''' Four entries for the left-hand menu.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim SysMenuLst(3) As String
        SysMenuLst(0) = "a-komint" : SysMenuLst(1) = "a-kartkup" : SysMenuLst(2) = "a-kartdob"
        SysMenuLst(3) = "a-analfindok"
        Return SysMenuLst
    End Function
    ''' <summary>
    ''' Reloads the rows and recomputes both total rows, then moves focus to the marker column.
    ''' </summary>
    Private Sub cmdRaspr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRaspr.Click
        SpremiIOS() : PrikSumi(True) : Me.ActiveControl = txtPlus
    End Sub
    ''' <summary>
    ''' Needs the komintent, the kupuvac/dobavuvac field and the account. Only "K" opens the card as
    ''' Kupuvac; any other value opens it as Dobavuvac.
    ''' </summary>
    Private Sub cmdKart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKart.Click
        Dim ZK_KD, ZK_Konto, ZK_Komint As String
        ZK_Komint = txtSifra_kup.Text.Trim() : ZK_KD = txtKupDob.Text.Trim() : ZK_Konto = txtKto.Text
        If ZK_Komint = "" Then MsgBox("Vnesete kupuvac") : Exit Sub
        If ZK_KD = "" Then MsgBox("Vnesete dali kup/dob") : Exit Sub
        If ZK_Konto = "" Then MsgBox("Vnesete konto") : Exit Sub
        If ZK_KD = "K" Then
            IzvFin.KartIOS("E", ZK_Komint, "", ZK_Konto, DaNe.Ne, KupuvacDobavuvac.Kupuvac, "", "", "", "", DaNe.Ne, "", Podreduvanje.PoDatDok, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", DaNe.Ne, GrupirajPo.PoNisto, DaNe.Ne)
        Else
            IzvFin.KartIOS("E", ZK_Komint, "", ZK_Konto, DaNe.Ne, KupuvacDobavuvac.Dobavuvac, "", "", "", "", DaNe.Ne, "", Podreduvanje.PoDatDok, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", DaNe.Ne, GrupirajPo.PoNisto, DaNe.Ne)
        End If
    End Sub
    ''' <summary>
    ''' Saves one group per VnesiZatv call. Each call returns the row index of its leading row, and
    ''' the loop continues from the row after it. The rows are then reloaded so the grid shows the
    ''' amounts left after saving.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()

        ' bZatvoreno is True until a SpremiIOS load finishes, so a failed or incomplete load
        ' cannot be saved.
        If bZatvoreno Then MsgBox("Prvo odberi nov komintent za zatvoranje") : Exit Sub
        Dim i As Integer = 1
        ' A row still marked "+" after a call is picked up by a later call, where it can lead a
        ' new group.
        Do While i < MojList.BrojNaRedici : i = VnesiZatv(i) : i += 1 : Loop
        txtPlus.Text = "" : SpremiIOS() : PrikSumi(True) : Me.ActiveControl = txtPlus

    End Sub
    ''' <summary>
    ''' Saves one group of rows, starting at PocRed. The first marked row with a non-zero amount
    ''' becomes the model, whose amount is IznModel. Later marked rows join the group only if their
    ''' sign offsets the model's, and the joined amounts add up to at most the model's amount. The
    ''' joined rows are appended to the model document's StavkiZatv and saved. Returns the model
    ''' row's index.
    ''' </summary>
    Private Function VnesiZatv(ByVal PocRed As Integer) As Integer
        Dim i, VredDodaen, brojac As Integer, IznosDodaen, MojoDolzi, MojoPobar As Decimal
        Dim DP As String = Nothing, IznModel As Decimal = Nothing, DP1 As String, OtvIznOK As Boolean = True
        Dim ZatvIzn, OtvIzn As Decimal, FinZatvi() As FinZatv, FinZatvObed() As FinZatv
        Dim VR As Integer = PocRed, Gr As Greski, FinZatvBr, BrStavObed As Integer
        Dim MojDolzi, MojPobar, MojOE As Decimal
        ' OtvIznOK is True while no model row has been picked yet. Phase two reuses it as a "first
        ' ok row" flag.
        VredDodaen = 0 : OtvIznOK = True : Dim MojaQ As Integer
        With MojList
            For i = PocRed To .BrojNaRedici
                MojoDolzi = TxtVoDec(.Pole("dolzi", i)) : MojoPobar = TxtVoDec(.Pole("pobaruva", i)) : OtvIzn = TxtVoDec(.Pole("otviznos", i))
                ' Rows joined to the group are re-marked "ok". Marked rows that do not qualify
                ' keep "+".
                If .Pole("plus", i) = "+" Then
                    If MojoDolzi <> 0 OrElse MojoPobar <> 0 Then
                        If OtvIznOK Then
                            ' The model amount is taken from the row's dp side. DP1 set here is
                            ' not used before it is overwritten on the next joined row.
                            If .Pole("dp", i) = "D" Then DP = "D" : IznModel = MojoDolzi Else DP = "P" : IznModel = MojoPobar
                            If OtvIzn < 0 Then DP1 = "-" Else DP1 = "+"
                            IznosDodaen = 0 : OtvIznOK = False
                            .Stavi("plus", i, "ok")
                            VR = i
                        Else
                            DP1 = .Pole("dp", i)
                            ' A row joins when its side and open-amount sign offset the model.
                            ' Example: a "D" model with IznModel 1000 accepts a "P" row with open
                            ' 300, or a "D" row with open -200. It rejects a "D" row with open
                            ' +200.
                            If DP = "D" AndAlso IznModel > 0 AndAlso ((DP1 = "D" AndAlso OtvIzn < 0) OrElse (DP1 = "P" AndAlso OtvIzn > 0)) OrElse _
                            (DP = "P" AndAlso IznModel > 0 AndAlso ((DP1 = "P" AndAlso OtvIzn < 0) OrElse (DP1 = "D" AndAlso OtvIzn > 0))) OrElse _
                            (DP = "D" AndAlso IznModel < 0 AndAlso ((DP1 = "D" AndAlso OtvIzn > 0) OrElse (DP1 = "P" AndAlso OtvIzn < 0))) OrElse _
                            (DP = "P" AndAlso IznModel < 0 AndAlso ((DP1 = "P" AndAlso OtvIzn > 0) OrElse (DP1 = "D" AndAlso OtvIzn < 0))) Then
                                VredDodaen += 1
                                ' MojaQ is -1 when the model amount and the row's open amount
                                ' differ in sign. It flips the row amount so that every joined
                                ' amount adds to IznosDodaen with the model's sign. Example: a "D"
                                ' row with dolzi -200 adds +200.
                                .Stavi("plus", i, "ok") : MojaQ = 1 : If (IznModel > 0 And OtvIzn < 0) Or (IznModel < 0 And OtvIzn > 0) Then MojaQ = -1

                                ZatvIzn = (MojoDolzi + MojoPobar) * MojaQ
                                ' When a row would push the sum past the model, that row is cut to
                                ' the remainder and the scan stops. Example: model 1000, sum so
                                ' far 800, next row 300 gives a row amount of 200.
                                If Math.Abs(IznosDodaen + ZatvIzn) > Math.Abs(IznModel) Then
                                    If DP1 = "D" Then
                                        .Stavi("dolzi", i, ((IznModel - IznosDodaen) * MojaQ).ToString(bIznosFormat))
                                    Else
                                        .Stavi("pobaruva", i, ((IznModel - IznosDodaen) * MojaQ).ToString(bIznosFormat))
                                    End If

                                    IznosDodaen = IznModel : Exit For
                                Else
                                    IznosDodaen += ZatvIzn
                                End If

                            End If
                        End If
                    End If

                End If
            Next i


            ' Nothing is saved unless at least one row joined the model.
            If VredDodaen > 0 Then
                OtvIznOK = True
                ' The second pass walks the same rows. The first "ok" row loads the model's
                ' BazaFinDok, and every later "ok" row fills one new StavkiZatv entry.
                Dim blFinDok As New BazaFinDok
                Dim ZosDev As Boolean = False
                ' ZosDev mirrors each new entry into FinZatvObed, which ZacuvajSamoAnZatvDenarski
                ' saves instead of Zacuvaj.
                If bDenZatvDevDozvoli = "D" AndAlso chPrikDenarski.Checked Then ZosDev = True
                brojac = 0
                For i = PocRed To .BrojNaRedici
                    If .Pole("plus", i) = "ok" Then
                        If OtvIznOK Then
                            ' When the joined rows add up to less than the model, the model's
                            ' amount is lowered to their sum. Example: model 1000 and joined rows
                            ' of 300 and 400 give 700.
                            If Math.Abs(IznModel) > Math.Abs(IznosDodaen) Then
                                If .Pole("dp", i) = "D" Then
                                    .Stavi("dolzi", i, IznosDodaen.ToString(bIznosFormat))
                                Else
                                    .Stavi("pobaruva", i, IznosDodaen.ToString(bIznosFormat))
                                End If
                            End If
                            ' The model's document is located by sifoe, sifdok and brdok. If it
                            ' does not end up in the DefiniranOdBaza state, the loop ends before
                            ' any entry is filled.
                            blFinDok.PodgniSamoZatvStav = "D"
                            blFinDok.Sifra_OE = .Pole("sifoe", i) : blFinDok.Sifra_Dok = .Pole("sifdok", i)
                            blFinDok.DevZatvDen = bDevZatvDen
                            blFinDok.Broj_dok = .Pole("brdok", i)
                            blFinDok.bOKTipDok = True
                            If blFinDok.SostObj <> SostDataObj.DefiniranOdBaza Then Exit For
                            ' Existing StavkiZatv are kept, and the array grows by VredDodaen.
                            ' FinZatvBr is -1 when there were none, so the new entries start at
                            ' index 0.
                            FinZatvi = blFinDok.StavkiZatv
                            If FinZatvi Is Nothing Then FinZatvBr = -1 Else FinZatvBr = UBound(FinZatvi)
                            ReDim Preserve FinZatvi(FinZatvBr + VredDodaen)
                            If ZosDev Then
                                If Not (FinZatvObed Is Nothing) Then BrStavObed = UBound(FinZatvObed) Else BrStavObed = -1
                                ReDim Preserve FinZatvObed(BrStavObed + VredDodaen)
                            End If
                            OtvIznOK = False
                        Else
                            ' brojac starts at 1, so the joined rows fill indexes FinZatvBr+1
                            ' through FinZatvBr+VredDodaen, in grid order. In FinZatvObed they
                            ' fill indexes 0 through VredDodaen-1.
                            brojac += 1
                            MojoDolzi = TxtVoDec(.Pole("dolzi", i)) : MojoPobar = TxtVoDec(.Pole("pobaruva", i))
                            ' Each entry takes its AnID and Kurs from the hidden columns and its
                            ' amount from the row's dp side.
                            FinZatvi(FinZatvBr + brojac).AnID = Convert.ToInt32(.Pole("anid", i))
                            If .Pole("dp", i) = "D" Then FinZatvi(FinZatvBr + brojac).IznZaZatv = MojoDolzi Else FinZatvi(FinZatvBr + brojac).IznZaZatv = MojoPobar
                            FinZatvi(FinZatvBr + brojac).Kurs = TxtVoDec(.Pole("kurs", i))
                            If ZosDev Then FinZatvObed(BrStavObed + brojac) = FinZatvi(FinZatvBr + brojac)
                        End If
                    End If
                Next i
                ' The full StavkiZatv array, old entries plus new, is assigned back to the
                ' document before saving.
                blFinDok.ProveriGLK = False : blFinDok.IzmeniSkrateno = "D"
                blFinDok.StavkiZatv = FinZatvi
                Dim uspesno As Boolean = False

                If bDenZatvDevDozvoli = "D" AndAlso chPrikDenarski.Checked Then
                    uspesno = BazaFinDok.ZacuvajSamoAnZatvDenarski(blFinDok.AnID, FinZatvObed)
                Else
                    uspesno = blFinDok.Zacuvaj(Gr)
                End If

                ' The grid is updated only after a successful save, so a failed save leaves the
                ' "ok" marks in place.
                If uspesno Then

                    For i = PocRed To .BrojNaRedici
                        If .Pole("plus", i) = "ok" Then
                            MojDolzi = TxtVoDec(.Pole("dolzi", i)) : MojPobar = TxtVoDec(.Pole("pobaruva", i))
                            OtvIzn = TxtVoDec(.Pole("otviznos", i)) : MojOE = TxtVoDec(.Pole("sakazatv", i))
                            .Stavi("plus", i, "")
                            ' A row applied in full gets otviznos, its amount and sakazatv all set
                            ' to 0, and stays unmarked. A partly applied row has its amount taken
                            ' off otviznos and off sakazatv, and is re-marked "+" so the next call
                            ' can take it up. Example: open 1000 and sakazatv 1000, applied 700,
                            ' leaves 300 in otviznos, sakazatv and dolzi.
                            If .Pole("dp", i) = "D" Then
                                If OtvIzn = MojDolzi Then
                                    .Stavi("otviznos", i, 0.ToString(bIznosFormat)) : .Stavi("dolzi", i, 0.ToString(bIznosFormat)) : .Stavi("sakazatv", i, "0")
                                Else
                                    .Stavi("otviznos", i, (OtvIzn - MojDolzi).ToString(bIznosFormat)) : .Stavi("sakazatv", i, (MojOE - MojDolzi).ToString())
                                    .Stavi("dolzi", i, (MojOE - MojDolzi).ToString(bIznosFormat)) : .Stavi("plus", i, "+")
                                End If
                            Else
                                If OtvIzn = MojPobar Then
                                    .Stavi("otviznos", i, 0.ToString(bIznosFormat)) : .Stavi("pobaruva", i, 0.ToString(bIznosFormat)) : .Stavi("sakazatv", i, "0")
                                Else
                                    .Stavi("otviznos", i, (OtvIzn - MojPobar).ToString(bIznosFormat)) : .Stavi("sakazatv", i, (MojOE - MojPobar).ToString())
                                    .Stavi("pobaruva", i, (MojOE - MojPobar).ToString(bIznosFormat)) : .Stavi("plus", i, "+")
                                End If

                            End If
                        End If
                    Next

                End If
            End If
        End With

        ' The caller continues from the row after the model row.
        VnesiZatv = VR
    End Function

    ''' <summary>
    ''' The Enter handlers below record each filter's value before editing. The Validated handlers
    ''' compare it with the new value.
    ''' </summary>
    Private Sub txtSifra_kup_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_kup.Enter
        bStKom = txtSifra_kup.Text.Trim
    End Sub
    Private Sub txtKto_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKto.Enter
        bStKto = txtKto.Text.Trim
    End Sub
    Private Sub txtKupDob_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKupDob.Enter
        bStKD = txtKupDob.Text.Trim
    End Sub
    ''' <summary>
    ''' Clears the grid when a non-empty komintent code is changed. It then loads the komintent and
    ''' shows its TolerDenaDosp in lblTolDen when that is above zero.
    ''' </summary>
    Private Sub txtSifra_kup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_kup.Validated
        ' A field that was empty on Enter never clears the grid.
        If bStKom <> "" And bStKom <> txtSifra_kup.Text Then MojList.BrisiLista()

        Dim mKomint As New BazaKomint, GrKomint As Greski
        If txtSifra_kup.Text.Trim <> "" Then
            mKomint.Podigni(txtSifra_kup.Text.Trim, PodigniOpcii.Postoecki, GrKomint)
            If mKomint.TolerDenaDosp > 0 Then
                lblTolDen.Text = resTek.GetStrRob("m-T_D") & " " & mKomint.TolerDenaDosp.ToString()
            Else : lblTolDen.Text = ""
            End If
        End If
    End Sub
    ''' <summary>
    ''' Loads the account. It copies DaliKupuv into txtKupDob, and for a Dev account enables the
    ''' currency field and moves focus to it.
    ''' </summary>
    Private Sub txtKto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKto.Validated

        ' Changing a non-empty account clears the grid before the new account is loaded.
        If bStKto <> "" And bStKto <> txtKto.Text Then MojList.BrisiLista()

        Dim BA As New BazaAnal, Gr As Greski
        ' Reset on every validation, so a previous account's DevZatvDen never carries over.
        bDevZatvDen = ""
        With BA
            If .Podigni(txtKto.Text, PodigniOpcii.Postoecki, Gr) Then
                txtKupDob.Text = .DaliKupuv
                If .DaliDev = "D" Then
                    ' The account's DevZatvDen is used only when TekParam.ImaDenZatvNaDevKonta is
                    ' "D".
                    If TekParam.ImaDenZatvNaDevKonta = "D" Then bDevZatvDen = .DevZatvDen
                    txtKojaVal.Enabled = True : Me.ActiveControl = txtKojaVal
                Else : txtKojaVal.Enabled = False
                End If

            End If
        End With
    End Sub

    ''' <summary>
    ''' Changing a non-empty kupuvac/dobavuvac value clears the grid.
    ''' </summary>
    Private Sub txtKupDob_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKupDob.Validated

        If bStKD <> "" And bStKD <> txtKupDob.Text Then MojList.BrisiLista()

    End Sub

    Private Sub txtKojaVal_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKojaVal.Enter
        bStVal = txtKojaVal.Text.Trim
    End Sub
    ''' <summary>
    ''' Changing a non-empty currency clears the grid.
    ''' </summary>
    Private Sub txtKojaVal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKojaVal.Validated
        If bStVal <> "" AndAlso bStVal <> txtKojaVal.Text Then MojList.BrisiLista()
    End Sub

    ''' <summary>
    ''' txtSifOE and txtSifGOe exclude each other: filling one empties the other. SpremiIOS sends
    ''' the empty one as DBNull.
    ''' </summary>
    Private Sub txtSifOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOE.Validated
        If txtSifOE.Text <> "" Then txtSifGOe.Text = ""
    End Sub
    Private Sub txtSifGOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifGOe.Validated
        If txtSifGOe.Text <> "" Then txtSifOE.Text = ""
    End Sub

    ''' <summary>
    ''' Changing a non-empty patnik code clears the grid.
    ''' </summary>
    Private Sub txtSifra_Pat_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Pat.Enter
        bStPat = txtSifra_Pat.Text.Trim
    End Sub
    Private Sub txtSifra_Pat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Pat.Validated
        If bStPat <> "" And bStPat <> txtSifra_Pat.Text Then MojList.BrisiLista()
    End Sub
    ''' <summary>
    ''' Changing a non-empty divizija code clears the grid.
    ''' </summary>
    Private Sub txtSifra_Div_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Div.Enter
        bStDiv = txtSifra_Div.Text.Trim
    End Sub
    Private Sub txtSifra_Div_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Div.Validated
        If bStDiv <> "" And bStDiv <> txtSifra_Div.Text Then MojList.BrisiLista()
    End Sub

    ''' <summary>
    ''' Marks every data row dated on or before txtOznDoDat. A marked row whose amounts are both
    ''' zero gets its full open amount on its dp side.
    ''' </summary>
    Private Sub cmdOznDoDat_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOznDoDat.Click
        Dim i As Integer, MD As Date, MDolzi, MPobar As Decimal
        For i = 1 To MojList.BrojNaRedici
            ' Rows with an empty oedokbroj, such as the empty trailing row, are skipped.
            If Not MojList.Pole("oedokbroj", i).Trim = "" Then
                MD = TxtVoDate(MojList.Pole("datum", i))
                ' Stops at the first row dated after the cut-off, so later rows are not marked
                ' even if their dates are earlier.
                If MD > Me.txtOznDoDat.Value Then Exit For
                MojList.Stavi("plus", i, "+")
                MDolzi = TxtVoDec(MojList.Pole("dolzi", i)) : MPobar = TxtVoDec(MojList.Pole("pobaruva", i))
                If MDolzi = 0 And MPobar = 0 Then
                    If MojList.Pole("dp", i) = "D" Then MojList.Stavi("dolzi", i, MojList.Pole("otviznos", i)) Else MojList.Stavi("pobaruva", i, MojList.Pole("otviznos", i))

                End If

            End If
        Next i
        ' Pushes the changes into the grid and refreshes only the selected totals.
        MojList.OsveziOdLista() : PrikSumi(False)
    End Sub
    ''' <summary>
    ''' Re-enables the checkbox that SpremiIOS locked when it loaded rows.
    ''' </summary>
    Protected Overrides Sub IzvrsiPonistuvanje()
        chPrikDenarski.Enabled = True
    End Sub
End Class
