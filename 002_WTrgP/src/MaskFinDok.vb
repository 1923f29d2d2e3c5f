''' <summary>
''' Edits one financial document held in a BazaFinDok object. Each header field's Validated handler
''' writes its value into that object, and the object's DodeliOdObj event pushes a loaded or new
''' document back into all the fields. Besides the amount and two tax amounts, the form shows a grid
''' built from the object's StavkiZatv array, where parts of the amount are entered per item. The
''' grid and the array are kept in step by skipping entries with an empty Sifra_OE in both
''' directions. The document type's sign decides how grid amounts are totalled, and a real change of
''' party, account, currency, sign or the one-OE option reloads the items. On save, DrugoProveriAkc
''' checks that bases, taxes and the untaxed part add up to the amount and that the grid total stays
''' within it, then hands the edited array back to the object.
''' </summary>
Public Class MaskFinDok

    ''' <summary>
    ''' Declared WithEvents so MojFinDok_DodeliOdObj receives the object's DodeliOdObj event; every
    ''' Validated handler writes into this same object.
    ''' </summary>
    Private WithEvents MojFinDok As BazaFinDok
    ''' <summary>
    ''' Read once when the form is created; when "D" (and StaviPatVoDokKup is not), validating the
    ''' party copies the party record's Sifra_pat into the rep field.
    ''' </summary>
    Public KomercOdKom As String = TekParam.ZemiStr("komerc_od_kom")
    ''' <summary>
    ''' When "D", validating the party on a new document copies the OE code into the rep field
    ''' instead of reading the party record.
    ''' </summary>
    Dim StaviPatVoDokKup As String = TekParam.ZemiStr("StaviPatVoDokKup")
    ''' <summary>
    ''' When "D", the division field is laid out and the external number field is narrowed from 25
    ''' to 13 to make room beside it.
    ''' </summary>
    Dim bDaliDivizii As String = TekParam.ZemiStr("dalidivizii")
    ''' <summary>
    ''' Comma-separated list that DrugoLoad splits into bTDPodr and passes to the object as
    ''' TDPodrZatvPoDatDok; an empty value passes Nothing.
    ''' </summary>
    Dim bTDPodrPoDatDok As String = TekParam.ZemiStr("TDZatvPodrDat")
    Dim bTDPodr() As String ' array od podredruvanje sto se k-na
    ''' <summary>
    ''' When "D", currency, rate and converted amount are laid out after the tax fields and the tax
    ''' inputs stay visible in the foreign layout; otherwise rate and converted amount sit right of
    ''' the amount.
    ''' </summary>
    Dim bDevFinDokDDV As String = TekParam.ZemiStr("Dev_FinDok_DDV")
    ''' <summary>
    ''' True while focus is in one of the two editable grid cells (set by Pole_Enter1, cleared by
    ''' Pole_Enter); F6, Alt+T/Alt+D and MozePreviewNavig branch on it.
    ''' </summary>
    Dim bGridAktiven As Boolean = False

    ''' <summary>
    ''' Set only by SlobTekstLok; tells the Alt+T/Alt+D handler whether the free-text box is
    ''' currently enlarged.
    ''' </summary>
    Public SlobTekstRasiren As Boolean

    Private sPoraka As String = ""
    ''' <summary>
    ''' 1 or -1 from the document type's bTDPlusMinus; with -1 the amount and tax fields are forced
    ''' negative on validation. OdPocetok resets it to 1.
    ''' </summary>
    Private iZnak As Integer = 1
    ''' <summary>
    ''' Broj_Nal remembered when the document type is validated; shown in txtBrNal when a document
    ''' arrives with Broj_Nal 0.
    ''' </summary>
    Private iBrNal As Integer

    ''' <summary>
    ''' Local copy of the object's StavkiZatv, filled by DodeliStavki and handed back by
    ''' ProveriStavki once the grid amounts have been read into it.
    ''' </summary>
    Private MojStavkiZatv() As FinZatv
    ''' <summary>
    ''' Signed grid total as last computed by PresmZbirSt; compared with the document amount by the
    ''' grid key handler, the save check and txtExtBrDok_Validated.
    ''' </summary>
    Private decVkIznStav As Decimal
    ''' <summary>
    ''' Total taken right after the grid was last rebuilt; PresVkIznStav adds one amount to it.
    ''' </summary>
    Private decPrethSost As Decimal
    ''' <summary>
    ''' Amount at the moment txtIznos got focus, so txtIznos_Validated can detect and undo a sign
    ''' change and decide whether to reload items.
    ''' </summary>
    Private PrethIznDok As Decimal

    Private bGledajStavki As Boolean = False
    Private bBeseIznos As Decimal

    ''' <summary>
    ''' StKom, StKto and StVal hold the value at Enter so Validated reloads items only on a real
    ''' change; StOE holds the last validated OE, refilled into an empty field on Enter.
    ''' </summary>
    Dim StKto, StVal, StKom, StOE As String
    ''' <summary>
    ''' Last validated document type; refilled into an empty txtSifDok on Enter and at the end of
    ''' OdPocetok.
    ''' </summary>
    Dim StTipDok As String
    ''' <summary>
    ''' Key of the last header field validated; F6 pressed from the grid uses it to return to that
    ''' field.
    ''' </summary>
    Dim TekCtrl As String
    ''' <summary>
    ''' Set by F6 and cleared when txtIznos gets focus, so txtIznos_Validated does not push focus to
    ''' the account after an F6 jump.
    ''' </summary>
    Dim bSoF6 As Boolean

    Public Sub New(ByVal LokObj As BazaFinDok, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Assigning the WithEvents field after InitializeComponent attaches MojFinDok_DodeliOdObj
        ' to the same object the base form was given.
        MojFinDok = LokObj

    End Sub

#Region "Setuvanje na Forma"

    ''' <summary>
    ''' Builds the layout through the base helpers in call order, so moving a call moves the field;
    ''' which optional fields appear depends on bDaliDivizii, bDevFinDokDDV and ZatvFinEdnaOE.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        Dim toolTrg As New System.Windows.Forms.ToolTip
        Dim fntNumT1 As New Font(TekProm.fontTekNum, 10)
        Dim fntT1 As New Font(TekProm.fontTek, 10)
        GreskaProv.ContainerControl = Me
        Dim pomDiviz As Integer = 25
        ' With divisions on, the external number field shrinks so the division code fits on the
        ' same row.
        If bDaliDivizii = "D" Then pomDiviz = 13

        Call OpstiPodatociForma("meni-findok", 590, TekProm.fontTekNum, 9, 848)
        Call SetirajParamForma(TekProm.TipoviMaski.Gusta)

        Call NovGroup(grboxOsn)
        Call DodPoleOpis("m-SifOE", 3, lblSifOE, txtSifOE, lblImeOrg, 30)
        Call DodPoleOpis("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 30)
        Call DodPole("m-brdok", 6, lblBrDok, txtBrDok)
        Call DodPoleDesno("m-brnal", 6, lblBrNal, txtBrNal)
        toolTrg.SetToolTip(txtBrNal, "F11 za vnes na nov nalog")
        Call DodPoleDesnoTxt(1, 3, lblBrNal, lblTipN)
        Call DodPoleDesnoTxt(2, 3, lblBrNal, lblTipNal)
        Call ZavrsiGroup(600)

        Call NovGroup(grboxDrPod)
        Call DodPoleOpis("komint", 6, lblSifKom, txtSifKom, lblImeKom, 30)
        Call DodPole("m-extbrdok", pomDiviz, lblExtBrDok, txtExtBrDok)
        If bDaliDivizii = "D" Then
            Call DodPoleDesnoOpis(AltIm.NajdiOpcImeMaska("p-divizija"), 2, lblSifDiv, txtSifraDiv, lblImeDiv, 8)
        End If
        Call DodPole("m-datdok", 10, lblDatDok, txtDatDok)
        Call DodPoleDesnoOpis(AltIm.NajdiOpcImeMaska("p-komerc"), 3, lblPatnik, txtSifPat, lblImePatnik, 10)

        Call DodPole("m-rok", 3, lblRok, txtRok)

        Call DodPoleDesno("m-datdosp", 10, lblDatDosp, txtDatDosp)

        Call ZavrsiGroup(600)
        Call NovBezGroup()

        Call NadoluTekMe(0.1)
        Call DodPoleMe("m-iznos", 7, lblIznos, txtIznos)

        ' Without the foreign-tax option, rate and converted amount go right of the amount, before
        ' the tax fields.
        If bDevFinDokDDV <> "D" Then
            Call DodPoleMeDesno("m-kurs", 7, lblKurs, txtKurs)
            Call DodPoleMeDesno("m-iznos", 7, lblIznDen, txtIznDenZaDevDok)
        End If

        Call DodPoleMeDesnoTxt2Lbl(1, 8, lblIznos, txtDDV1, lblDDV1, "m-danok1", lblOsn1)
        Call DodPoleMeDesnoTxt2Lbl(2, 8, lblIznos, txtDDV2, lblDDV2, "m-danok2", lblOsn2)
        Call DodPoleMeDesnoTxt2Lbl(3, 8, lblIznos, txtBezDanok, lblNeodanocen, "m-bezdanok", lblND)
        lblOsn1.TextAlign = ContentAlignment.TopRight
        lblOsn2.TextAlign = ContentAlignment.TopRight
        lblND.TextAlign = ContentAlignment.TopRight

        ' With the option, rate and converted amount follow the currency field after the tax
        ' fields; the currency field itself is added in both branches.
        If bDevFinDokDDV = "D" Then
            Call DodPoleOpisMe("m-val", 3, lblSifVal, txtSifVal, lblImeVal, 10)
            Call DodPoleMeDesno("m-kurs", 7, lblKurs, txtKurs)
            Call DodPoleMeDesno("m-iznos", 7, lblIznDen, txtIznDenZaDevDok)
        Else
            Call DodPoleOpisMe("m-val", 3, lblSifVal, txtSifVal, lblImeVal, 10)
        End If

        Call NadoluTekMe(-1.0)
        Call DodLabelaMe("m-osnovica", lblOsnovica)

        Call DodPoleOpisMe("m-kto", 7, lblKto, txtKto, lblImeKto, 30)
        Call DodPoleMeDesnoTxt(1, 14, lblKto, lblNeZatvZb)

        Call DodPoleMe("m-opis", 30, lblOpis, txtOpis)
        Call DodPoleMeDesnoTxt(1, 8, lblOpis, lblNeZatvIzn)

        ' Free text starts in its small position and is added to Controls directly, outside the
        ' layout helpers.
        Call SlobTekstLok(False)
        Me.Controls.Add(SlobTekst)

        'ova e za da ne se dozvoluva prazno OE ili dok null pole ne go smeni nesto xD 29.12.06
        txtSifOE.DelOdKluc = True
        txtSifDok.DelOdKluc = True
        txtBrDok.DelOdKluc = True

        ' Grid placed 30 below the description field; its columns use the in-place controls added
        ' to Controls further down.
        lstStavki = New NasLstEd(resTek.GetStrRob("m-stavzazatv"), 5, txtOpis.Top + 30, 670, 114, Nothing, True, fntNumT1, fntT1)

        'Grid init
        With lstStavki

            .PocniCrtanje()

            ' Only ok and iznzazatv are added with False here; they are the same two cells made
            ' writable in DrugoLoad and hooked to Pole_Enter1.
            .DodajKolona("ok", "", CtrlOk, 20, False, Nothing)
            .DodajKolona("brdok", resTek.GetStrRob("m-brdok"), BrDok, 160, True, Nothing)
            .DodajKolona("datum", resTek.GetStrRob("datum"), DatDok, 70, True, Nothing)
            .DodajKolona("dosp", resTek.GetStrRob("m-datdosp"), DatDosp, 70, True, Nothing)
            .DodajKolona("izndok", resTek.GetStrRob("m-iznos"), IznDok, 90, True, Nothing)
            .DodajKolona("nezatv", resTek.GetStrRob("m-nezatvizn"), IznNeZatv, 100, True, Nothing)
            ' IznZaZatvProv is the check attached to this column; it rejects an opposite sign or
            ' an amount above the row's unclosed amount.
            .DodajKolona("iznzazatv", resTek.GetStrRob("m-iznzazatv"), IznZaZatv, 100, False, _
             New NasLstEd.IzlezOdPole(AddressOf IznZaZatvProv))

            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed recomputes the grid total whenever the grid changes row.
            .PostaviCallBackRutini(New NasLstEd.PromenaNaRed(AddressOf OdiVoNovRed))
            DodajHandleri()
            .Pocni()

        End With

        ' The ok cell holds one mark character, "+" or a space, as set by CtrlOk_KeyPress and
        ' DodeliStavki.
        CtrlOk.MaxLength = 1

        Me.Controls.AddRange(New Control() {lstStavki, CtrlOk, BrDok, DatDok, _
                                             IznDok, IznNeZatv, IznZaZatv})

        ' The checkbox exists only when this parameter is "D"; DrugoLoad then starts it checked
        ' and sets the object's flag to match.
        If TekParam.ZatvFinEdnaOE = "D" Then
            With chkZatvEdnaOE
                .Location = New System.Drawing.Point(625, 50)
                .Size = New System.Drawing.Size(180, 35) 'width,height
                .TabStop = False
                .Text = resTek.GetStrRob("m-zatvednaoe")
            End With
            Me.Controls.Add(chkZatvEdnaOE)
        End If
        Me.EscapeZatvoriForma = False
    End Sub

    ''' <summary>
    ''' Every header field sends Enter to Pole_Enter and the two editable grid cells to Pole_Enter1,
    ''' so bGridAktiven follows which side last took focus.
    ''' </summary>
    Private Sub DodajHandleri()

        ' 22.11.05; sega ova minava preko Pole_Enter
        AddHandler txtSifOE.Enter, AddressOf Pole_Enter
        AddHandler txtSifDok.Enter, AddressOf Pole_Enter
        AddHandler txtBrDok.Enter, AddressOf Pole_Enter
        AddHandler txtBrNal.Enter, AddressOf Pole_Enter
        AddHandler txtSifKom.Enter, AddressOf Pole_Enter
        AddHandler txtExtBrDok.Enter, AddressOf Pole_Enter
        AddHandler txtDatDok.Enter, AddressOf Pole_Enter
        AddHandler txtRok.Enter, AddressOf Pole_Enter
        AddHandler txtDatDosp.Enter, AddressOf Pole_Enter
        AddHandler txtIznos.Enter, AddressOf Pole_Enter
        AddHandler txtDDV1.Enter, AddressOf Pole_Enter
        AddHandler txtDDV2.Enter, AddressOf Pole_Enter
        AddHandler txtBezDanok.Enter, AddressOf Pole_Enter
        AddHandler txtKto.Enter, AddressOf Pole_Enter
        AddHandler txtOpis.Enter, AddressOf Pole_Enter
        AddHandler txtKurs.Enter, AddressOf Pole_Enter
        AddHandler txtIznDenZaDevDok.Enter, AddressOf Pole_Enter
        AddHandler txtSifVal.Enter, AddressOf Pole_Enter
        AddHandler SlobTekst.Enter, AddressOf Pole_Enter

        AddHandler CtrlOk.Enter, AddressOf Pole_Enter1
        AddHandler IznZaZatv.Enter, AddressOf Pole_Enter1

    End Sub

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Returns False while the grid has focus.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven = True Then
            Return False
        End If
        Return True
    End Function

#End Region

    Private Sub Pole_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    'Vo slucaj da se prefrla na nov red vo gridot da se kalkulira zbirot na stavkite
    Private Function OdiVoNovRed(ByVal OdRed As Int32) As Boolean
        Call PresmZbirSt()
        Return True
    End Function

    ' 24.8.09
    Private Sub PresmZbirSt()

        ' Amounts whose sign opposes the document amount are added with the sign flipped, so the
        ' total carries the document's sign. Example: amount 1000, rows 300 and -200 give 300 +
        ' 200 = 500, and lblNeZatvIzn shows 1000 - 500 = 500. With an amount of zero nothing is
        ' flipped.
        Dim iRed As Integer
        Dim decIznDok As Decimal = Konv.TxtVoDec(txtIznos.Text)

        Dim iBrrRed As Int32 = lstStavki.BrojNaRedici
        Dim decIznDol As Decimal, decZbir As Decimal = Decimal.Zero

        For iRed = 1 To iBrrRed

            decIznDol = Konv.TxtVoDec(lstStavki.Pole("iznzazatv", iRed))

            If (decIznDol < Decimal.Zero And decIznDok > Decimal.Zero) Or _
               (decIznDol > Decimal.Zero And decIznDok < Decimal.Zero) Then
                decZbir += (decIznDol * Decimal.MinusOne)
            Else
                decZbir += decIznDol
            End If
        Next
        decVkIznStav = decZbir

        lblNeZatvIzn.Text = (decIznDok - decVkIznStav).ToString()

    End Sub

#Region "Setiranje na objektot"

    ''' <summary>
    ''' Runs after the layout is built: shifts and resizes controls placed by NacrtajEkran, hides
    ''' the rate fields until PostDevizni shows them, and passes the closing options to the object.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtSifOE

        txtBrNal.Left -= 10
        txtBrNal.BringToFront()
        With lblTipN
            .Text = resTek.GetStrRob("m-tip")
            .Left = txtBrNal.Left + txtBrNal.Width + 5
            lblTipNal.Left = .Left + .Width + 1
        End With

        ' Both labels sit right of the description field: the caption on the account row, the
        ' running difference on the description row.
        lblNeZatvZb.Left = txtOpis.Left + txtOpis.Width + 15
        lblNeZatvZb.Text = resTek.GetStrRob("m-iznzazatv")

        lblNeZatvIzn.Left = txtOpis.Left + txtOpis.Width + 15

        lblNeZatvIzn.Font = New Font(TekProm.fontTekNum, 9)

        ' Makes the two editable grid cells writable; the other columns are left as added.
        CtrlOk.MozeReadOnly = False
        IznZaZatv.MozeReadOnly = False

        SrediDesnoMeniKomint()

        ' Rate and converted-amount fields start hidden; PostDevizni(True) shows them for a
        ' foreign document.
        lblKurs.Visible = False
        txtKurs.Visible = False

        lblKurs.Width = 40
        lblKurs.Left -= 60
        txtKurs.Left -= 140
        txtIznDenZaDevDok.Visible = False
        lblIznDen.Visible = False

        txtIznDenZaDevDok.Left += 10
        txtIznDenZaDevDok.Width += 20
        lblIznDen.Left += 75
        lblIznDen.Width -= 60

        StOE = ""
        StTipDok = ""

        ' The object's flag is set only in the "D" case; CheckedChanged later flips it rather than
        ' copying Checked.
        If TekParam.ZatvFinEdnaOE = "D" Then
            chkZatvEdnaOE.Checked = True
            MojFinDok.ZatvFinEdnaOE = "D"
        Else
            chkZatvEdnaOE.Checked = False
        End If

        ' Example: "1,3" gives {"1", "3"}; an empty parameter passes Nothing to the object.
        If bTDPodrPoDatDok <> "" Then
            bTDPodr = bTDPodrPoDatDok.Split(","c)
        Else
            bTDPodr = Nothing
        End If

        MojFinDok.TDPodrZatvPoDatDok = bTDPodr
    End Sub

#End Region

    ''' <summary>
    ''' One context menu serves the party and external number fields; each entry runs a report for
    ''' the party code in txtSifKom.
    ''' </summary>
    Private Sub SrediDesnoMeniKomint()
        With MeniKomint.MenuItems
            .Add(New MenuItem(resTek.GetStrRob("p-ios") & " " & resTek.GetStrRob("m-kupuvac"), _
                              New EventHandler(AddressOf IosKup)))
            .Add(New MenuItem(resTek.GetStrRob("p-ios") & " " & resTek.GetStrRob("m-dobavuvac"), _
                              New EventHandler(AddressOf IosDob)))
            .Add(New MenuItem(resTek.GetStrRob("p-kart") & " " & resTek.GetStrRob("m-kupuvac"), _
                              New EventHandler(AddressOf KartKup)))
            .Add(New MenuItem(resTek.GetStrRob("p-kart") & " " & resTek.GetStrRob("m-dobavuvac"), _
                              New EventHandler(AddressOf KartDob)))
        End With
        txtSifKom.ContextMenu = MeniKomint
        txtExtBrDok.ContextMenu = MeniKomint
    End Sub

    ''' <summary>
    ''' The four report handlers differ only in the fifth argument (DaNe.Da for IosKup and IosDob,
    ''' DaNe.Ne for KartKup and KartDob) and in the KupuvacDobavuvac value; all other arguments are
    ''' the same.
    ''' </summary>
    Private Sub IosKup(ByVal sender As System.Object, ByVal e As System.EventArgs)
        IzvFin.KartIOS("G", txtSifKom.Text.Trim(), "", "", DaNe.Da, KupuvacDobavuvac.Kupuvac, "", "", "", "", DaNe.Ne, "", Podreduvanje.PoDatDok, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", DaNe.Ne, GrupirajPo.PoNisto, DaNe.Ne)
    End Sub
    Private Sub IosDob(ByVal sender As System.Object, ByVal e As System.EventArgs)
        IzvFin.KartIOS("G", txtSifKom.Text.Trim(), "", "", DaNe.Da, KupuvacDobavuvac.Dobavuvac, "", "", "", "", DaNe.Ne, "", Podreduvanje.PoDatDok, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", DaNe.Ne, GrupirajPo.PoNisto, DaNe.Ne)
    End Sub
    Private Sub KartKup(ByVal sender As System.Object, ByVal e As System.EventArgs)
        IzvFin.KartIOS("G", txtSifKom.Text.Trim(), "", "", DaNe.Ne, KupuvacDobavuvac.Kupuvac, "", "", "", "", DaNe.Ne, "", Podreduvanje.PoDatDok, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", DaNe.Ne, GrupirajPo.PoNisto, DaNe.Ne)
    End Sub
    Private Sub KartDob(ByVal sender As System.Object, ByVal e As System.EventArgs)
        IzvFin.KartIOS("G", txtSifKom.Text.Trim(), "", "", DaNe.Ne, KupuvacDobavuvac.Dobavuvac, "", "", "", "", DaNe.Ne, "", Podreduvanje.PoDatDok, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", DaNe.Ne, GrupirajPo.PoNisto, DaNe.Ne)
    End Sub

    ''' <summary>
    ''' Resets the object, then, if the three key fields are still filled, runs the event handler
    ''' directly to refill the fields from it. After that it restores the per-document state: sign,
    ''' difference label, order type, previous amount and last field.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojFinDok.Odnovo()
        ' The handler uses only the document, party and account names from these arguments,
        ' writing them back to their labels.
        If txtSifOE.Text <> "" And txtSifDok.Text <> "" And txtBrDok.Text <> "" Then
            Call MojFinDok_DodeliOdObj(lblImeOrg.Text, lblImeDok.Text, lblImeKom.Text, lblImeKto.Text, "", "")
        End If

        If txtSifOE.Visible = True And txtSifOE.Enabled = True Then
            Me.ActiveControl = txtSifOE
        End If

        iZnak = 1
        lblNeZatvIzn.Text = ""
        lblTipNal.Text = ""
        PrethIznDok = Decimal.Zero

        TekCtrl = ""
        If txtSifDok.Text = "" Then txtSifDok.Text = StTipDok

    End Sub

    ''' <summary>
    ''' Fills every field from the object, rebuilds the grid, then decides whether editing may go on
    ''' for a document read from the database.
    ''' </summary>
    Private Sub MojFinDok_DodeliOdObj(ByVal ImeOrg As String, ByVal ImeDok As String, ByVal ImeKom As String, ByVal ImeKto As String, ByVal ImeVal As String, ByVal ImePat As String) Handles MojFinDok.DodeliOdObj

        ' ja dodeluva vrednosta od objektot
        With MojFinDok
            txtSifOE.Text = Convert.ToString(.Sifra_OE)
            txtSifDok.Text = Convert.ToString(.Sifra_Dok)
            txtBrDok.Text = Convert.ToString(.Broj_dok)
            txtKto.Text = .Kto
            txtKtoKontra.Text = .Kto_Kontra
            txtSifKom.Text = .Sifra_Kup
            lblTipNal.Text = .Sifra_Nal
            ' Broj_Nal 0 falls back to iBrNal, the order number remembered when the document type
            ' was validated.
            Dim iLokBrNal As Integer = .Broj_Nal
            If iLokBrNal = 0 Then
                txtBrNal.Text = Convert.ToString(iBrNal)
            Else
                txtBrNal.Text = Convert.ToString(iLokBrNal)
            End If
            txtExtBrDok.Text = Convert.ToString(.Brojdok)
            txtRok.Text = Convert.ToString(.Rok)
            txtDatDok.Value = .Datum_Dok
            ' The due date is recomputed from the document date plus Rok days rather than read
            ' from the object.
            PresmDospevanje(True)

            txtDDV1.Text = Convert.ToString(.Danok1)
            txtDDV2.Text = Convert.ToString(.Danok2)
            txtOpis.Text = .Opis
            txtKurs.Text = Convert.ToString(.Kurs)
            txtSifVal.Text = .KojaVal
            txtSifPat.Text = .Sifra_pat
            SlobTekst.Text = .SlobText
            txtSifraDiv.Text = .Sifra_Div

            Dim decDolzi As Decimal = .Dolzi, decPobaruva As Decimal = .Pobaruva
            Dim decDevDolzi As Decimal = .Dev_Dolzi, decDevPobar As Decimal = .Dev_Pobaruva

            ' Domestic: the amount is Dolzi when non-zero, else Pobaruva, followed by the base
            ' calculation. Foreign: the amount is the foreign-currency side picked the same way,
            ' and the local amount shown is Dolzi + Pobaruva.
            If MojFinDok.bTDDev <> "D" Then
                If decDolzi <> Decimal.Zero Then
                    txtIznos.Text = Convert.ToString(decDolzi)
                Else
                    txtIznos.Text = Convert.ToString(decPobaruva)
                End If
                Call PresmOsnovici()
                PostDevizni(False)

            Else
                If decDevDolzi <> Decimal.Zero Then
                    txtIznos.Text = Convert.ToString(decDevDolzi)
                Else
                    txtIznos.Text = Convert.ToString(decDevPobar)
                End If
                txtIznDenZaDevDok.Text = Convert.ToString(decDolzi + decPobaruva)
                PostDevizni(True)
            End If
            ' A new document takes the first account of its type and, when the type has fixed
            ' text, the default free text, which SlobTekst_Validated then stores in the object.
            If .SostObj = SostDataObj.DefiniranNov Then
                txtKto.Text = BazaTipDok.PrvoKonto(.Sifra_Dok)
                .Kto = txtKto.Text
                If .FixTekstKoi.Trim() <> "" Then
                    SlobTekst.DefTekst(txtSifDok.Text)
                    SlobTekst_Validated(Nothing, Nothing)
                End If
            End If

            lblImeDok.Text = ImeDok
            lblImeKom.Text = ImeKom
            lblImeKto.Text = ImeKto
        End With
        ' The grid is rebuilt only after txtIznos and txtExtBrDok are filled, because DodeliStavki
        ' reads both.
        DodeliStavki()

        If MojFinDok.SostObj = SostDataObj.DefiniranOdBaza Then
            If TekParam.IzmFinPredupredi Then
                If Not DaliDaProdolziSoIzm() Then Ponisti_Akc(True)
            End If

            If MojFinDok.Odnadvor = "F" Then
                Call Msg.Por("fin-doagaodglk", MojFinDok.Sifra_Nal & "/" & MojFinDok.Broj_Nal)
                Call Ponisti_Akc(True)
            ElseIf MojFinDok.Odnadvor = "I" Then
                Call Msg.Por("fin-doagaoddevfra")
                Call Ponisti_Akc(True)
            ElseIf MojFinDok.Odnadvor = "D" Then
                Call Msg.Por("fin-doagaoddevkalk")
                Call Ponisti_Akc(True)
            End If
        End If

        ' The configuration check runs for any document except an undefined one.
        If MojFinDok.SostObj <> SostDataObj.Nedefiniran Then Call MozeVoOvojObjProv()

    End Sub

    ''' <summary>
    ''' Returns True at once when ImeOvojObj is blank, and without checking when OE or type is
    ''' empty. Otherwise it looks up the configuration for ANFINDOK with this OE and type. A failed
    ''' lookup, an empty Izvor or an Izvor other than ImeOvojObj shows a message, calls
    ''' PostaviCepnatKogaVekeMoras(False) and cancels.
    ''' </summary>
    Private Function MozeVoOvojObjProv() As Boolean

        If TekParam.ImeOvojObj.Trim() = "" Then Return True

        Dim bRes As Boolean = True, pomKonf As SrvKonfObj.NasKonfDokObj
        If txtSifOE.Text.Trim() <> "" AndAlso txtSifDok.Text.Trim() <> "" Then
            bRes = SrvKonfObj.NajdiOdKonfObj("ANFINDOK", Konv.TxtVoInt(txtSifOE.Text), Konv.TxtVoInt(txtSifDok.Text), 0, pomKonf)
            If bRes Then
                If pomKonf.Izvor.Trim() = "" Then
                    bRes = False
                Else
                    If pomKonf.Izvor <> TekParam.ImeOvojObj Then bRes = False
                End If
            End If

            If bRes = False Then
                Msg.Kazi("nedozv-ovoj-obj")
                Application.DoEvents()
                MojFinDok.PostaviCepnatKogaVekeMoras(False)
                Ponisti_Akc(True)
            End If

        End If

        Return bRes
    End Function

    ''' <summary>
    ''' Rebuilds the grid from a copy of the object's StavkiZatv. Entries with an empty Sifra_OE get
    ''' no row, so grid row n is the n-th entry that has one; ProveriStavki relies on this order
    ''' when reading amounts back.
    ''' </summary>
    Private Sub DodeliStavki()

        ' Set once any entry already has an amount to close; then the cursor is not moved to the
        ' row matching the external number.
        Dim bDodNajnov As Boolean = False
        Dim indZatvDok As Integer = 0, RbStavZ As Int32
        decVkIznStav = Decimal.Zero

        If MojFinDok.StavkiZatv Is Nothing Then
            MojStavkiZatv = Nothing
            RbStavZ = -1
        Else
            ' UBound gives the last index, so RbStavZ + 1 entries are copied; with no items
            ' RbStavZ is -1 and the loop below does not run.
            RbStavZ = UBound(MojFinDok.StavkiZatv)
            ReDim MojStavkiZatv(RbStavZ)
            Array.Copy(MojFinDok.StavkiZatv, MojStavkiZatv, RbStavZ + 1)
        End If

        Dim i As Integer, sOznaka, sBrojDok As String

        ' 28.8.09
        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()

        For i = 0 To RbStavZ
            If MojStavkiZatv(i).Sifra_OE <> "" Then
                If MojStavkiZatv(i).IznZaZatv <> Decimal.Zero Then
                    ' "+" marks rows that already have a non-zero amount to close, the same mark
                    ' CtrlOk_KeyPress sets.
                    sOznaka = "+"
                    bDodNajnov = True
                Else
                    sOznaka = " "
                End If

                Dim sXlp As Int32 = i
                ' Remembers the first item whose document number equals the external number typed
                ' on the form. Its grid row is the next one to be added, as skipped items have none.
                If indZatvDok = 0 AndAlso txtExtBrDok.Text.Trim() = MojStavkiZatv(sXlp).Broj_Dok Then
                    indZatvDok = lstStavki.BrojNaRedici + 1
                End If

                ' The number column is the external number followed by the formatted
                ' OE/type/number in parentheses; txtExtBrDok_Validated searches this text.
                sBrojDok = MojStavkiZatv(sXlp).EkstBrDok & "   (" & _
                           UnvFormat.OeDokBroj(MojStavkiZatv(sXlp).Sifra_OE, MojStavkiZatv(sXlp).Sifra_Dok, _
                                               MojStavkiZatv(sXlp).Broj_Dok.ToString()) & ")"

                ' 28.8.09
                Dim saZaPrenos() As String = _
                      {sOznaka, _
                       sBrojDok.Trim(), _
                       Format(MojStavkiZatv(i).Datum, "dd/MM/yy").ToString(), _
                       Format(DateAdd(DateInterval.Day, MojStavkiZatv(i).Rok, MojStavkiZatv(i).Datum), _
                              "dd/MM/yy").ToString(), _
                       MojStavkiZatv(i).IznDok.ToString(), _
                       MojStavkiZatv(i).NezatvIzn.ToString(), _
                       MojStavkiZatv(i).IznZaZatv.ToString()}

                ' Values follow the column order from NacrtajEkran: mark, number text, date, due
                ' date (date plus Rok days, both dd/MM/yy), document amount, unclosed amount,
                ' amount to close.
                lstStavki.DodajRedica(saZaPrenos)

            End If
        Next i
        ' A trailing empty row follows the items, as when the grid is first drawn.
        lstStavki.DodajRedica()

        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()

        ' This uses decVkIznStav as reset to zero above; PresmZbirSt then overwrites the label
        ' from the real grid values.
        lblNeZatvIzn.Text = (Konv.TxtVoDec(txtIznos.Text) - decVkIznStav).ToString()
        PresmZbirSt()
        ' The freshly loaded total becomes the base that PresVkIznStav adds to.
        decPrethSost = decVkIznStav

        ' Jumps to the row matching the external number only when no entry has an amount yet.
        If indZatvDok > 0 And bDodNajnov = False Then
            lstStavki.OdiNaRedicaKolona(indZatvDok, "ok")
        End If

    End Sub

    ''' <summary>
    ''' True switches to the foreign layout: base and tax labels hidden, rate, converted amount and
    ''' currency shown, amount caption changed; the tax inputs stay visible when bDevFinDokDDV is
    ''' "D". False restores the domestic layout.
    ''' </summary>
    Private Sub PostDevizni(ByVal DaliDev As Boolean)

        If DaliDev Then

            lblOsnovica.Visible = False
            lblOsn1.Visible = False
            lblOsn2.Visible = False
            lblND.Visible = False
            lblDDV1.Visible = False
            lblDDV2.Visible = False
            lblNeodanocen.Visible = False

            If bDevFinDokDDV <> "D" Then
                txtDDV1.Visible = False
                txtDDV2.Visible = False
                txtBezDanok.Visible = False
            End If

            lblKurs.Visible = True
            txtKurs.Visible = True
            txtIznDenZaDevDok.Visible = True
            lblIznDen.Visible = True

            lblIznos.Text = resTek.GetStrRob("m-dev-iznos")

            lblSifVal.Visible = True
            txtSifVal.Visible = True

            lblImeVal.Visible = True
        Else

            lblOsnovica.Visible = True
            lblOsn1.Visible = True
            lblOsn2.Visible = True
            lblND.Visible = True
            lblDDV1.Visible = True
            lblDDV2.Visible = True
            lblNeodanocen.Visible = True

            txtDDV1.Visible = True
            txtDDV2.Visible = True
            txtBezDanok.Visible = True
            lblKurs.Visible = False
            txtKurs.Visible = False
            txtIznDenZaDevDok.Visible = False
            lblIznDen.Visible = False

            lblIznos.Text = resTek.GetStrRob("m-iznos")

            lblSifVal.Visible = False

            txtSifVal.Visible = False

            lblImeVal.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Rates start at 18 and 5 and may be replaced by VazeckiStapkiZaDatum for the document date.
    ''' Each tax is turned back into its base (tax divided by rate/100), and the untaxed part is
    ''' what the amount leaves after both bases and taxes. Example at 18 and 5: amount 1180, tax1
    ''' 180, tax2 0 gives base1 1000 and untaxed 1180 - 1000 - 0 - 180 - 0 = 0.
    ''' </summary>
    Private Sub PresmOsnovici()

        Dim decBezDDV As Decimal
        Dim DDV1, DDV2, Osn1, osn2, decIznos As Decimal
        Dim stapka1 As Decimal = 18
        Dim stapka2 As Decimal = 5

        Call BazaDDVStapki.VazeckiStapkiZaDatum(txtDatDok.Value, stapka1, stapka2)

        If txtDDV1.Text.Trim() <> "" Then DDV1 = Convert.ToDecimal(txtDDV1.Text)
        If txtDDV2.Text.Trim() <> "" Then DDV2 = Convert.ToDecimal(txtDDV2.Text)
        If txtIznos.Text.Trim() <> "" Then decIznos = Convert.ToDecimal(txtIznos.Text)

        ' A second rate of zero leaves its base out here and sets it to 0 below.
        If stapka2 > Decimal.Zero Then
            decBezDDV = decIznos - (DDV1 / (stapka1 / 100) + (DDV2 / (stapka2 / 100))) - DDV1 - DDV2
        Else
            decBezDDV = decIznos - (DDV1 / (stapka1 / 100)) - DDV1 - DDV2
        End If

        ' Remainders under 10 either way become 0; a remainder of 3.40 is not shown as an untaxed
        ' part.
        If Math.Abs(decBezDDV) < 10 Then decBezDDV = Decimal.Zero
        decBezDDV = Math.Round(decBezDDV, 2)
        txtBezDanok.Text = Convert.ToString(decBezDDV)

        Osn1 = Math.Round(DDV1 / (stapka1 / 100), 2)
        If stapka2 > Decimal.Zero Then
            osn2 = Math.Round(DDV2 / (stapka2 / 100), 2)
        Else
            osn2 = 0
        End If
        lblOsn1.Text = Convert.ToString(Osn1)
        lblOsn2.Text = Convert.ToString(osn2)
        ' The total label rebuilds the amount from its parts, so it differs from the entered
        ' amount by any remainder cleared above.
        decIznos = DDV1 + DDV2 + Osn1 + osn2 + decBezDDV
        lblND.Text = resTek.GetStrRob("vkupno") & " " & decIznos.ToString()

    End Sub

    ''' <summary>
    ''' True: due date = document date + Rok days (Rok 30 from 1 March gives 31 March). False: Rok =
    ''' days from document date to due date, used when the due date is typed.
    ''' </summary>
    Private Sub PresmDospevanje(ByVal PresmDatum As Boolean)

        If PresmDatum Then
            txtDatDosp.Value = DateAdd(DateInterval.Day, Konv.TxtVoDouble(txtRok.Text), txtDatDok.Value)
        Else
            txtRok.Text = Convert.ToString(DateDiff(DateInterval.Day, txtDatDok.Value, txtDatDosp.Value))
        End If
    End Sub

    ''' <summary>
    ''' Runs on save. The sum check applies only while the currency field is hidden (domestic
    ''' layout) and converts the shown texts with Convert.ToDecimal; the result always comes from
    ''' ProveriStavki unless the user chooses to correct.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean

        If txtSifVal.Visible = False Then
            Dim decIznos, decDDV1, decDDV2, decOsnovica1, decOsnovica2, decDDZ As Decimal

            decIznos = Convert.ToDecimal(txtIznos.Text)
            decDDV1 = Convert.ToDecimal(txtDDV1.Text)
            decDDV2 = Convert.ToDecimal(txtDDV2.Text)
            decOsnovica1 = Convert.ToDecimal(lblOsn1.Text)
            decOsnovica2 = Convert.ToDecimal(lblOsn2.Text)
            decDDZ = Convert.ToDecimal(txtBezDanok.Text)

            ' Same tolerance of 10 as PresmOsnovici: amount 1180 against parts totalling 1175
            ' passes, 1165 asks.
            If Math.Abs(decIznos - (decOsnovica1 + decDDV1 + decOsnovica2 + decDDV2 + decDDZ)) > 10 Then
                ' Answering Yes stops the save and puts focus on the amount; No goes on to the
                ' open-item check.
                If MessageBox.Show("VKUPNIOT IZNOS NE E EDNAKOV NA ZBIROT OD" & Chr(13) & _
                    "OSNOVICITE, DANOCITE I NEODANOCENIOT DEL" & Chr(13) & _
                    "       DALI SAKATE DA KOREGIRATE        ", "PAZI", _
                    System.Windows.Forms.MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                    Me.ActiveControl = txtIznos
                    Return False
                End If
            End If
        End If
        Return ProveriStavki()
    End Function

    ''' <summary>
    ''' Copies each grid amount back into MojStavkiZatv, advancing the grid row only for entries
    ''' with a Sifra_OE, the same skip DodeliStavki uses. A total above the amount in absolute value
    ''' (1200 against 1000) is refused and the object keeps its old items; otherwise the array goes
    ''' to the object. With no items it returns True.
    ''' </summary>
    Private Function ProveriStavki() As Boolean

        Dim iVk As Integer, iRedGrid As Integer = 0
        If MojStavkiZatv Is Nothing Then Return True
        For iVk = 0 To UBound(MojStavkiZatv)
            If MojStavkiZatv(iVk).Sifra_OE <> "" Then
                iRedGrid += 1
                MojStavkiZatv(iVk).IznZaZatv = Konv.TxtVoDec(lstStavki.Pole("iznzazatv", iRedGrid))
            End If
        Next

        Call PresmZbirSt()
        If Math.Abs(decVkIznStav) > Math.Abs(Convert.ToDecimal(txtIznos.Text)) Then
            oForm.staPrv.Panels(0).Text = resTek.GetStrRob("neokiznzatv")
            Return False
        End If

        MojFinDok.StavkiZatv = MojStavkiZatv
        Return True
    End Function

#Region "Validated Eventi za postavuvanje polinja na objekt"

#Region "Validated na podatoci "

    ' 22.11.05
    Private Sub txtBrDok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Enter
        ' Proposes a number only for an empty field: from DajSledenBroj when SledenBrFinDokDo is
        ' positive, otherwise from the object.
        If txtBrDok.Text = "" Then
            If TekParam.SledenBrFinDokDo > 0 Then
                txtBrDok.Text = DajSledenBroj()
            Else
                txtBrDok.Text = MojFinDok.SledenBroj()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Next number = highest Broj_Dok below SledenBrFinDokDo for this OE and type, plus 1. Example:
    ''' limit 5000 with existing 12 and 7000 gives 13. No such row gives 1, and an empty OE or type
    ''' gives an empty string.
    ''' </summary>
    Private Function DajSledenBroj() As String

        If txtSifOE.Text = "" Or txtSifDok.Text = "" Then Return ""

        Dim iSlBroj As Integer = 0, wReader As SqlClient.SqlDataReader, wCmd As SqlClient.SqlCommand
        wCmd = New SqlClient.SqlCommand
        With wCmd
            .Connection = cn
            .CommandType = CommandType.Text
            .CommandText = "SELECT MAX(Broj_Dok) FROM AnFinDok WHERE Sifra_OE = " & Konv.TxtVoInt(txtSifOE.Text) & _
                " AND Sifra_Dok = " & Konv.TxtVoInt(txtSifDok.Text) & " AND Broj_Dok < " & TekParam.SledenBrFinDokDo
            wReader = .ExecuteReader()
        End With
        ' MAX over no rows returns DBNull, which leaves iSlBroj at 0 and becomes 1 below.
        If wReader.Read AndAlso wReader.Item(0) IsNot DBNull.Value Then iSlBroj = Convert.ToInt32(wReader.Item(0)) + 1
        wReader.Close()
        If iSlBroj = 0 Then iSlBroj = 1
        Return iSlBroj.ToString()

    End Function

    ''' <summary>
    ''' After the number is set on the object, the configuration check runs for this OE and type.
    ''' </summary>
    Private Sub txtBrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Validated
        MojFinDok.Broj_dok = txtBrDok.Text
        Call MozeVoOvojObjProv()
    End Sub

    Private Sub txtSifKom_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifKom.Enter
        StKom = txtSifKom.Text
    End Sub
    ''' <summary>
    ''' Sets party and current account on the object, then fills the rep code: from the OE code for
    ''' a new document when StaviPatVoDokKup is "D", otherwise with KomercOdKom "D" from the party
    ''' record when the document is new or the party changed. A non-empty party reloads the grid
    ''' items.
    ''' </summary>
    Private Sub txtSifKom_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifKom.Validated
        MojFinDok.Sifra_Kup = txtSifKom.Text
        MojFinDok.Kto = txtKto.Text
        If StaviPatVoDokKup = "D" Then
            If MojFinDok.SostObj = SostDataObj.DefiniranNov Then
                txtSifPat.Text = txtSifOE.Text
                ' Called directly because assigning Text in code does not raise Validated.
                Call txtSifPat_Validated(Nothing, Nothing)
            End If
        Else
            If KomercOdKom = "D" Then
                Dim SlBazaKomint As New BazaKomint
                Dim Greski11 As Greski
                If SlBazaKomint.Podigni(txtSifKom.Text, PodigniOpcii.Postoecki, Greski11) Then
                    If (MojFinDok.SostObj = SostDataObj.DefiniranNov) OrElse (StKom <> txtSifKom.Text) Then
                        txtSifPat.Text = SlBazaKomint.Sifra_pat.Trim()
                        Call txtSifPat_Validated(Nothing, Nothing)
                    End If
                End If
            End If
        End If
        If txtSifKom.Text <> "" Then DajStavki()
        TekCtrl = "komint"

    End Sub

    Private Sub txtKto_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKto.Enter
        StKto = txtKto.Text
    End Sub
    ''' <summary>
    ''' Items are reloaded only when the account differs from the one at Enter.
    ''' </summary>
    Private Sub txtKto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKto.Validated

        MojFinDok.Kto = txtKto.Text
        If StKto <> txtKto.Text Then DajStavki()
        TekCtrl = "konto"
    End Sub

    ''' <summary>
    ''' A foreign document reloads only once a currency is entered; a domestic one always does. The
    ''' object loads the items and DodeliStavki rebuilds the grid from them.
    ''' </summary>
    Private Sub DajStavki()
        If MojFinDok.bTDDev <> "D" Or txtSifVal.Text <> "" Then
            MojFinDok.PodigniOtvStavki(cn)
            Call DodeliStavki()
        End If
    End Sub

    ''' <summary>
    ''' Zero or non-numeric input becomes "0" with an error mark. A valid order on a document not
    ''' read from the database takes the order's date, unless PredlDatNaDok is "N".
    ''' </summary>
    Private Sub txtBrNal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrNal.Validated

        MojFinDok.Broj_Nal = Konv.TxtVoInt(txtBrNal.Text)

        If MojFinDok.Broj_Nal = 0 Then
            txtBrNal.Text = "0"
            Call GreskaProv.SetError(txtBrNal, resTek.GetStrRob("otvorinal"))
        Else
            GreskaProv.SetError(txtBrNal, "")
            If MojFinDok.SostObj <> SostDataObj.DefiniranOdBaza AndAlso MojFinDok.PredlDatNaDok <> "N" Then
                txtDatDok.Value = MojFinDok.Datum_Nal
                MojFinDok.Datum_Dok = txtDatDok.Value
            End If
        End If

    End Sub

    ''' <summary>
    ''' Moves the grid cursor to the first row whose number text contains the typed external number,
    ''' but only while nothing is allocated and items exist. The first pass looks for the number
    ''' followed by ")", i.e. inside the parenthesised part; IndexOf &gt; 0 ignores a match at
    ''' position 0.
    ''' </summary>
    Private Sub txtExtBrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtExtBrDok.Validated

        Dim iRed, iBrRed As Integer, bNajdovPoklop As Boolean = False
        iBrRed = lstStavki.BrojNaRedici

        MojFinDok.Brojdok = txtExtBrDok.Text
        If txtExtBrDok.Text <> "" AndAlso decVkIznStav = Decimal.Zero AndAlso Not MojStavkiZatv Is Nothing Then

            Dim sBrojDok As String

            ' Prvin se bara ako ima potpolno vo proglednoto polce
            For iRed = 1 To iBrRed
                sBrojDok = lstStavki.Pole("brdok", iRed)

                If sBrojDok.IndexOf(txtExtBrDok.Text & ")") > 0 Then   'Ke gi najde vo oguknatiot del
                    lstStavki.OdiNaRedicaKolona(iRed, "ok", False)
                    bNajdovPoklop = True
                    Exit For
                End If
            Next

            ' Ako ne e naideno so samata zagrada Then  Barame so pocetok razmak i toboze ekstbrdok

            If bNajdovPoklop = False Then
                ' The second pass prepends a space, so a match at the very start of the text, the
                ' external number part, gives index 1 and counts.
                For iRed = 1 To iBrRed

                    sBrojDok = " " & lstStavki.Pole("brdok", iRed)

                    If sBrojDok.IndexOf(txtExtBrDok.Text) > 0 Then   'Ke gi najde vo oguknatiot del
                        lstStavki.OdiNaRedicaKolona(iRed, "ok", False)
                        bNajdovPoklop = True
                        Exit For
                    End If
                Next
            End If

        End If
        TekCtrl = "ekstbr"

    End Sub
    Private Sub txtSifraDiv_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraDiv.Validated
        MojFinDok.Sifra_Div = txtSifraDiv.Text
        TekCtrl = "div"

    End Sub

    ''' <summary>
    ''' Changing Rok recomputes the due date before the object receives the new Rok.
    ''' </summary>
    Private Sub txtRok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRok.Validated

        PresmDospevanje(True)
        MojFinDok.Rok = Konv.TxtVoInt(txtRok.Text)
        TekCtrl = "rok"
    End Sub

    ''' <summary>
    ''' Changing the date keeps Rok and moves the due date with it.
    ''' </summary>
    Private Sub txtDatDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDok.Validated
        PresmDospevanje(True)
        MojFinDok.Datum_Dok = txtDatDok.Value
        TekCtrl = "dat"
    End Sub

    ''' <summary>
    ''' Remembers the amount before editing and clears the F6 flag.
    ''' </summary>
    Private Sub txtIznos_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIznos.Enter
        PrethIznDok = Konv.TxtVoDec(txtIznos.Text)
        bSoF6 = False
    End Sub
    ''' <summary>
    ''' For a database document with paid amounts (foreign or local, depending on whether the rate
    ''' is visible), a sign change is refused and the old amount restored. With iZnak -1 the amount
    ''' is forced negative: 250 becomes -250. Converted amount, bases and grid total are then
    ''' recomputed.
    ''' </summary>
    Private Sub txtIznos_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIznos.Validated
        Dim decPom, decProv As Decimal

        decPom = Konv.TxtVoDec(txtIznos.Text)

        If MojFinDok.SostObj = SostDataObj.DefiniranOdBaza Then

            If txtKurs.Visible Then
                decProv = MojFinDok.Dev_Plat_Pob + MojFinDok.Dev_Plat_Dol
            Else
                decProv = MojFinDok.PlatDolzi + MojFinDok.PlatPobar
            End If

            If decProv <> Decimal.Zero Then
                If (decPom > Decimal.Zero AndAlso PrethIznDok < Decimal.Zero) OrElse _
                   (decPom < Decimal.Zero AndAlso PrethIznDok > Decimal.Zero) Then
                    Call Msg.Por("NeMozeDrStr")
                    txtIznos.Text = PrethIznDok.ToString()
                    Exit Sub
                End If
            End If

        End If

        If iZnak < 0 Then
            decPom = System.Math.Abs(decPom) * iZnak
            txtIznos.Text = Convert.ToString(decPom)
        End If

        If txtKurs.Visible Then
            txtIznDenZaDevDok.Text = Convert.ToString(Math.Round(decPom * Konv.TxtVoDec(txtKurs.Text), 2))
            MojFinDok.DenIznosOdDev = Konv.TxtVoDec(txtIznDenZaDevDok.Text)
        End If
        Call PresmOsnovici()

        MojFinDok.IznosPoNovo = decPom
        PresmZbirSt()

        ' Reloads items when the sign changed since Enter: 100 to -100 reloads, 0 to -50 reloads
        ' because 0 counts as non-negative. Minus-type documents skip this.
        If iZnak > 0 AndAlso ((decPom < Decimal.Zero And PrethIznDok >= Decimal.Zero) _
        Or (decPom > Decimal.Zero And PrethIznDok < Decimal.Zero)) Then
            DajStavki()
        End If

        TekCtrl = "izn"
        ' For type "2" domestic documents, focus goes straight to the account unless F6 was used.
        If MojFinDok.bTDTipDok = "2" And bSoF6 = False And txtKurs.Visible = False Then

            Me.ActiveControl = txtKto
        End If

    End Sub

    ''' <summary>
    ''' A minus-type document gets a negative tax; the object receives it after the bases are
    ''' recalculated.
    ''' </summary>
    Private Sub txtDDV1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDDV1.Validated
        If iZnak < 0 Then txtDDV1.Text = Convert.ToString(System.Math.Abs(Convert.ToDecimal(txtDDV1.Text)) * iZnak)
        Call PresmOsnovici()
        MojFinDok.Danok1 = Convert.ToDecimal(txtDDV1.Text)
        TekCtrl = "ddv1"
    End Sub
    Private Sub txtDDV2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDDV2.Validated
        If iZnak < 0 Then txtDDV2.Text = Convert.ToString(System.Math.Abs(Convert.ToDecimal(txtDDV2.Text)) * iZnak)
        Call PresmOsnovici()
        MojFinDok.Danok2 = Convert.ToDecimal(txtDDV2.Text)
        TekCtrl = "ddv2"
    End Sub

    Private Sub txtOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpis.Validated
        MojFinDok.Opis = txtOpis.Text
        TekCtrl = "opis"
    End Sub

    ''' <summary>
    ''' A typed due date turns into Rok as a day count.
    ''' </summary>
    Private Sub txtDatDosp_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDosp.Validated
        Call PresmDospevanje(False)
        MojFinDok.Rok = Konv.TxtVoInt(txtRok.Text)
        TekCtrl = "dosp"
    End Sub

    Private Sub txtBezDanok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBezDanok.Validated
        Call PresmOsnovici()
        TekCtrl = "bezddv"

    End Sub

#End Region

    ''' <summary>
    ''' Setting the type on the object supplies the type properties used here: the party label, the
    ''' sign, the proposed number and order, and the domestic or foreign layout. A type with
    ''' bTDDaliMater "D" is refused with a message, and both field and object are cleared.
    ''' </summary>
    Private Sub txtSifDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Validated

        txtSifDok.Text = txtSifDok.Text.Trim()
        StTipDok = txtSifDok.Text

        MojFinDok.Sifra_Dok = txtSifDok.Text
        If MojFinDok.bTDDaliMater <> "D" Then
            If MojFinDok.bTDSifZa = "1" Then ' Kupuvac/Dobavuvac
                lblSifKom.Text = resTek.GetStrRob("m-kupuvac")
            Else
                lblSifKom.Text = resTek.GetStrRob("m-dobavuvac")
            End If

            If MojFinDok.bTDPlusMinus = "-" Then
                iZnak = -1
            Else
                iZnak = 1
            End If

            txtBrDok.Text = MojFinDok.Broj_dok
            iBrNal = Convert.ToInt32(MojFinDok.Broj_Nal)
            lblTipNal.Text = MojFinDok.Sifra_Nal

            If MojFinDok.bTDDev = "D" Then
                PostDevizni(True)
            Else
                PostDevizni(False)
            End If
        Else
            MsgBox(resTek.GetStrRob("nematerdok"))
            txtSifDok.Text = ""
            MojFinDok.Sifra_Dok = ""
        End If

    End Sub

#End Region

    ''' <summary>
    ''' F11 opens a new order form as an MDI child without waiting for it.
    ''' </summary>
    Private Sub txtBrNal_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBrNal.KeyDown
        If e.KeyCode = Keys.F11 Then
            Dim BNov As New BazaNalozi
            Dim MNov As New MaskNalozi(BNov, "a-vnesnal")
            MNov.MdiParent = oForm
            MNov.Show()
        End If
    End Sub

#Region "Keypress Eventi za grid"

    ''' <summary>
    ''' "+", "." or space marks the row and proposes the rest of the amount when it fits the row's
    ''' unclosed amount, else the full unclosed amount. Example: amount 1000, allocated 400,
    ''' unclosed 800 gives 600; unclosed 500 gives 500. The rest is negated when the row's document
    ''' amount has the opposite sign, so -600. Nothing left only beeps; "-" clears the mark to 0.
    ''' Moving rows runs OdiVoNovRed.
    ''' </summary>
    Private Sub CtrlOk_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CtrlOk.KeyPress
        Dim sTmp As String
        sTmp = e.KeyChar
        Dim iZakani As Integer = 1
        Dim decCelIznStav As Decimal
        Dim decIznDok, DecIzn As Decimal
        decCelIznStav = Konv.TxtVoDec(txtIznos.Text)
        If (sTmp = "+" Or sTmp = "." Or sTmp = " ") Then
            If decCelIznStav - decVkIznStav = Decimal.Zero Then
                Beep()
                e.Handled = True
            Else
                CtrlOk.Text = "+"
                DecIzn = Konv.TxtVoDec(IznNeZatv.Text)
                decIznDok = Konv.TxtVoDec(IznDok.Text)
                If (decCelIznStav > Decimal.Zero And decIznDok < Decimal.Zero) Or _
                    (decCelIznStav < Decimal.Zero And decIznDok > Decimal.Zero) Then
                    iZakani = -1
                End If
                If (Math.Abs(decCelIznStav) - Math.Abs(decVkIznStav)) > Math.Abs(DecIzn) Then
                    IznZaZatv.Text = Convert.ToString(DecIzn)
                Else
                    IznZaZatv.Text = Convert.ToString((Convert.ToDecimal(txtIznos.Text) - decVkIznStav) * iZakani)
                End If
                e.Handled = True
                lstStavki.OdiVoNarednaRedica()
            End If
        ElseIf sTmp = "-" Then
            CtrlOk.Text = " "
            IznZaZatv.Text = "0"
            e.Handled = True
            lstStavki.OdiVoNarednaRedica()
        End If

    End Sub

#End Region

#Region "Validate Eventi za grid "

    ''' <summary>
    ''' Rejects an amount whose sign opposes the row's document amount, or whose absolute value
    ''' exceeds the row's unclosed amount (600 against 500), writing a message to the status bar;
    ''' zero passes both tests.
    ''' </summary>
    Private Function IznZaZatvProv() As Boolean
        Dim decChd, DecNei, decIznos As Decimal

        decChd = Konv.TxtVoDec(IznDok.Text)
        decIznos = Konv.TxtVoDec(IznZaZatv.Text)
        If (decChd < Decimal.Zero AndAlso decIznos > Decimal.Zero) OrElse _
           (decChd > Decimal.Zero AndAlso decIznos < Decimal.Zero) Then
            oForm.staPrv.Panels(0).Text = resTek.GetStrRob("neokznak")
            Return False
        End If
        DecNei = Konv.TxtVoDec(lstStavki.Pole("nezatv"))

        If Math.Abs(decIznos) > Math.Abs(DecNei) Then
            oForm.staPrv.Panels(0).Text = resTek.GetStrRob("nemozepov")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Total = total at the last rebuild plus one amount.
    ''' </summary>
    Private Sub PresVkIznStav(ByVal decIzn As Decimal)
        decVkIznStav = decPrethSost + decIzn

    End Sub
#End Region

    Private Sub txtSifOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOE.Validated
        txtSifOE.Text = txtSifOE.Text.Trim()
        StOE = txtSifOE.Text
        MojFinDok.Sifra_OE = txtSifOE.Text
    End Sub

#Region "Override Funkcii"

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-nalogotv", "a-zatvnal", "", "a-komint", "a-pregkomint", _
                             "a-kartkup", "a-kartdob", "a-specifkup", "a-specifdob"}
    End Function

#End Region

    ''' <summary>
    ''' Converted amount = rate × amount rounded to 2 places (61.5 × 100 = 6150.00); rate and
    ''' converted amount both go to the object.
    ''' </summary>
    Private Sub txtKurs_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKurs.Validated
        Dim decKurs, decPomIznos As Decimal

        decKurs = Konv.TxtVoDec(txtKurs.Text)
        decPomIznos = Math.Round(decKurs * Konv.TxtVoDec(txtIznos.Text), 2)

        txtIznDenZaDevDok.Text = Convert.ToString(decPomIznos) 'Vo denari
        MojFinDok.KursPoNovo = decKurs

        MojFinDok.DenIznosOdDev = decPomIznos
    End Sub

    Private Sub txtSifVal_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifVal.Enter
        StVal = txtSifVal.Text
    End Sub
    ''' <summary>
    ''' Currency is stored on the object; items reload only when it differs from the value at Enter.
    ''' </summary>
    Private Sub txtSifVal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifVal.Validated

        MojFinDok.KojaVal = txtSifVal.Text
        If StVal <> txtSifVal.Text Then DajStavki()
        TekCtrl = "val"
    End Sub
    '19.6.06
    Private Sub MaskFinDok_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F6 Then
            bSoF6 = True
            If bGridAktiven = False Then
                Me.ActiveControl = CtrlOk
            ElseIf TekCtrl = "komint" Then
                Me.ActiveControl = txtSifKom
            ElseIf TekCtrl = "konto" Then
                Me.ActiveControl = txtKto
            ElseIf TekCtrl = "ekstbr" Then
                Me.ActiveControl = txtExtBrDok
            ElseIf TekCtrl = "rok" Then
                Me.ActiveControl = txtRok
            ElseIf TekCtrl = "dat" Then
                Me.ActiveControl = txtDatDok
            ElseIf TekCtrl = "izn" Then
                Me.ActiveControl = txtIznos
            ElseIf TekCtrl = "ddv1" Then
                Me.ActiveControl = txtDDV1
            ElseIf TekCtrl = "ddv2" Then
                Me.ActiveControl = txtDDV2
            ElseIf TekCtrl = "bezddv" Then
                Me.ActiveControl = txtBezDanok
            ElseIf TekCtrl = "dosp" Then
                Me.ActiveControl = txtDatDosp
            ElseIf TekCtrl = "val" Then
                Me.ActiveControl = txtSifVal
            ElseIf TekCtrl = "pat" Then
                Me.ActiveControl = txtSifPat
            ElseIf TekCtrl = "div" Then
                Me.ActiveControl = txtSifraDiv
            ElseIf TekCtrl = "opis" Then
                Me.ActiveControl = txtOpis
            End If
        ElseIf e.KeyCode = Keys.F9 Then
            If txtBrNal.Text <> "" And lblTipNal.Text <> "" Then
                IzvNal.NalogFin("G", lblTipNal.Text, txtBrNal.Text, "", Podreduvanje.PoKomintent, DaNe.Ne, Today.ToString(), "")
            End If
        ElseIf e.KeyCode = Keys.PageDown AndAlso Me.ActiveControl Is txtDDV1 Then
            ' PageDown in a tax field fills in the tax contained in the gross amount at fixed 18
            ' or 5, not the date-dependent rates: 1180 / 1.18 × 0.18 = 180.
            txtDDV1.Text = Math.Round(Konv.TxtVoDec(txtIznos.Text) / (1 + (18 / 100)) * (18 / 100), 2).ToString()
        ElseIf e.KeyCode = Keys.PageDown AndAlso Me.ActiveControl Is txtDDV2 Then
            txtDDV2.Text = Math.Round(Konv.TxtVoDec(txtIznos.Text) / (1 + (5 / 100)) * (5 / 100), 2).ToString()
        ElseIf (e.KeyCode = Keys.T And e.Alt) OrElse (e.KeyCode = Keys.D And e.Alt) Then
            If SlobTekstRasiren Then
                Call ToggleDefKontrola()
            Else
                Call OdiVoSlobTekst(Nothing, Nothing)
            End If
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Does nothing while the grid has focus.
    ''' </summary>
    Private Sub OdiVoSlobTekst(ByVal sender As Object, ByVal e As System.EventArgs)
        If bGridAktiven = False Then
            Me.ActiveControl = SlobTekst
        End If
    End Sub

    ''' <summary>
    ''' Does nothing while the grid has focus; the free-text Leave handler then shrinks the box.
    ''' </summary>
    Private Sub ToggleDefKontrola()

        If bGridAktiven = False Then
            Me.ActiveControl = txtDatDok
        End If

    End Sub

    Private Sub txtSifPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifPat.Validated

        MojFinDok.Sifra_pat = txtSifPat.Text
        TekCtrl = "pat"

    End Sub

    Private Sub txtSifOE_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOE.Enter
        If txtSifOE.Text = "" Then txtSifOE.Text = StOE

    End Sub

    Private Sub txtSifDok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Enter
        If txtSifDok.Text = "" Then txtSifDok.Text = StTipDok
    End Sub

    Private Sub txtIznDenZaDevDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIznDenZaDevDok.Validated
        Dim decDenIzn, decKurs, decIzn As Decimal

        decDenIzn = Konv.TxtVoDec(txtIznDenZaDevDok.Text)
        decIzn = Konv.TxtVoDec(txtIznos.Text)
        decKurs = Decimal.Zero
        If decIzn <> Decimal.Zero Then decKurs = Math.Round(decDenIzn / decIzn, 4)
        txtKurs.Text = Convert.ToString(decKurs)
        MojFinDok.DenIznosOdDev = decDenIzn
        MojFinDok.KursPoNovo = decKurs
    End Sub

    ''' <summary>
    ''' Flips the object's flag between "D" and "N" on every change, any value other than "D"
    ''' becoming "D", then reloads the items.
    ''' </summary>
    Private Sub chkZatvEdnaOE_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkZatvEdnaOE.CheckedChanged
        Select Case MojFinDok.ZatvFinEdnaOE
            Case "D"
                MojFinDok.ZatvFinEdnaOE = "N"
            Case Else
                MojFinDok.ZatvFinEdnaOE = "D"
        End Select
        Call DajStavki()
    End Sub

    ''' <summary>
    ''' "P" when SifZa and TipDok are "1"/"2" or "2"/"1"; "I" for any other pair, including empty
    ''' values.
    ''' </summary>
    Private Shared Function StranaKP(ByVal wSifZa As String, ByVal wTipDok As String) As String

        If (wSifZa = "1" AndAlso wTipDok = "2") OrElse (wSifZa = "2" AndAlso wTipDok = "1") Then
            Return "P"
        Else
            Return "I"
        End If

    End Function

    ''' <summary>
    ''' With OdmaKP &gt; 0, prints the chosen number of copies one at a time, with the side from
    ''' StranaKP; an ArithmeticException retries that copy once, and any other error shows a message
    ''' and stops. Otherwise it prints once, passing the chosen count, with the same retry.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        Dim iLp, iBrKP As Integer

        Dim sPozStr As String

        If MojFinDok.OdmaKP > 0 Then
            iBrKP = 1
            If Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", iBrKP) Then
                sPozStr = StranaKP(MojFinDok.SifraZa, MojFinDok.TipDok)
                Application.DoEvents()
                For iLp = 1 To iBrKP
                    Try
                        IzvFin.KasaPrimi("P", MojFinDok.Sifra_Dok, MojFinDok.Broj_dok, MojFinDok.Broj_dok, sPozStr, _
                                            DaNe.Da, MojFinDok.Sifra_OE, 1, "")
                    Catch exc As ArithmeticException
                        IzvFin.KasaPrimi("P", MojFinDok.Sifra_Dok, MojFinDok.Broj_dok, MojFinDok.Broj_dok, sPozStr, _
                                            DaNe.Da, MojFinDok.Sifra_OE, 1, "")
                    Catch exc As Exception
                        MsgBox(exc.Message, MsgBoxStyle.Information, "Greska pri pecatenje-izlez")
                        Exit For
                    End Try
                Next
            End If
        Else
            iBrKP = 1
            If iBrKP <> 0 AndAlso Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", iBrKP) Then
                Application.DoEvents()

                Try
                    IzvMater.Odobrenie("P", txtSifOE.Text, txtSifDok.Text, MojFinDok.Broj_dok, TipObrazec.Odobrenie, _
                                   False, iBrKP)
                Catch exc As ArithmeticException
                    IzvMater.Odobrenie("P", txtSifOE.Text, txtSifDok.Text, MojFinDok.Broj_dok, TipObrazec.Odobrenie, _
                                   False, iBrKP)
                Catch exc As Exception
                    MsgBox(exc.Message, MsgBoxStyle.Information, "Greska pri pecatenje-vlez")
                End Try

            End If
        End If

    End Sub

    Private Sub SlobTekst_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Enter
        Call SlobTekstLok(True)
    End Sub
    Private Sub SlobTekst_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Leave
        Call SlobTekstLok(False)
    End Sub

    ''' <summary>
    ''' Enlarged: a large box over the form, in front. Collapsed: a small box at the top right,
    ''' behind other controls. Enter and Leave switch between the two.
    ''' </summary>
    Private Sub SlobTekstLok(ByVal Rasiren As Boolean)
        If Rasiren Then
            SlobTekst.Location = New Point(16, 100)
            SlobTekst.Size = New Size(765, 205)
            SlobTekst.BringToFront()
            SlobTekst.SelectionLength = 0
            SlobTekstRasiren = True
        Else
            SlobTekst.Location = New Point(628, 85)
            SlobTekst.Size = New Size(210, 45)
            SlobTekst.SendToBack()
            SlobTekstRasiren = False
        End If
    End Sub

    Private Sub SlobTekst_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Validated
        MojFinDok.SlobText = SlobTekst.Text
    End Sub

    ''' <summary>
    ''' Alt with the numeric-keypad plus passes the trimmed document type to SledenLista and clears
    ''' the selection.
    ''' </summary>
    Private Sub SlobTekst_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SlobTekst.KeyDown
        If (e.KeyCode = Keys.Add AndAlso e.Alt) Then
            Call SlobTekst.SledenLista(txtSifDok.Text.Trim())
            SlobTekst.SelectionLength = 0
        End If
    End Sub

    ' 23.8.09
    Private Sub txtKtoKontra_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKtoKontra.Validated
        MojFinDok.Kto_Kontra = txtKtoKontra.Text
    End Sub

End Class
