''' <summary>
''' Collects filters and a sort order for a customer card report and hands them to
''' IzvFin.KartKupSoOdobr. The constructor creates the code lookup boxes, date boxes, check boxes
''' and radio buttons before InitializeComponent, NacrtajEkran lays them out in a left and a right
''' panel, and DrugoLoad fills in defaults. Each of the three date ranges has a check box: when it
''' is checked the range is not passed, and editing either date of the range clears it. The org unit
''' and org unit group fields exclude each other through their Validated handlers, and IzvrsiPrikaz
''' turns the final state into report arguments.
''' </summary>
Public Class PodgKartKupOdobr

    Private WithEvents MojKomintent As BazaKomint = New BazaKomint

    Private DefKonto As String

    Public Sub New(ByVal AktMoznost As String)


        MyBase.New("", AktMoznost)
        ' 2004.01.30
        txtKomint = New WTrgP.TugaSifra("Komint", 6, lblImeKomint, GreskaProv)
        txtKto = New WTrgP.TugaSifra("Anal", 10, lblImeKto)
        txtOrgEd = New WTrgP.TugaSifra("OrgEd", 6, lblImeOrgEd)
        txtGOrgEd = New WTrgP.TugaSifra("GrOrg", 6, lblGImeOrgEd, True)
        txtVal = New WTrgP.TugaSifra("KrsLista", 3, lblImeVal)
        txtPat = New WTrgP.TugaSifra("Patnici", 4, lblImePat, , True)
        txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        chSite = New OpstCheckBox()
        txtDatNalOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDatNalDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        chSite1 = New OpstCheckBox()
        txtDatDospOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDatDospDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        chSite2 = New OpstCheckBox()
        optSite = New OpstRadioButton()
        optPlateni = New OpstRadioButton()
        optNeplat = New OpstRadioButton()
        optPoDatDok = New OpstRadioButton()
        optPoDatDosp = New OpstRadioButton()
        optPoDatNal = New OpstRadioButton()
        txtTipNal = New WTrgP.TugaSifra("TipNal", 6, lblImeTipNal, , True)
        txtDivizija = New WTrgP.TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)

        ' The default account is read once, at construction, and only written into txtKto later in
        ' DrugoLoad.
        DefKonto = TekParam.ZemiStr("DefKonto")

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "KartKupOdobr"
    End Function
    Protected Overrides Function ImeIzvestaj() As String
        Return "KARTICA NA KUPUVA^"
    End Function
    Protected Overrides Function PregledKadeDef() As String
        Return "G"
    End Function
    ''' <summary>
    ''' The left panel holds the paid-status radio group, customer, account, document date range,
    ''' org unit and group; the right panel holds the sort radio group, currency, order type,
    ''' posting and due date ranges, salesperson and division.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-ios", 550, fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovGroupRadio(grboxKoiFri, pnlLev, "p-koi_fakt")
        DodPoleRadio("site", optSite)
        DodPoleRadio("p-celplat", optPlateni)
        DodPoleRadio("p-neplateni", optNeplat)


        ZavrsiGroupRadio(190)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
        DodPoleOpisMe("m-kto", 8, lblKto, txtKto, lblImeKto, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)


        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)

        NovGroupRadio(grboxPoSto, pnlDesen, "p-sortiraj")
        DodPoleRadio("p-po_datdok", optPoDatDok)
        DodPoleRadio("p-po_datdosp", optPoDatDosp)
        ZavrsiGroupRadio(190)

        NovBezGroup()

        DodPoleOpisMe("m-val", 6, lblVal, txtVal, lblImeVal, 10)

        DodPoleOpisMe("p-TN", 6, lblTipNal, txtTipNal, lblImeTipNal, 10)

        DodPoleMe("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        DodPoleMeDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
        DodPoleMe("prazen", 10, lblch1, chSite1)

        DodPoleMe("p-datdosp", 8, lblDatDospOd, txtDatDospOd)

        DodPoleMeDesnoTxt(1, 8, lblDatDospOd, txtDatDospDo)
        DodPoleMe("prazen", 10, lblch1, chSite2)


        ' The captions for these two fields come from AltIm.NajdiOpcImeMaska instead of fixed
        ' resource keys.
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 4, lblPatnik, txtPat, lblImePat, 10)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)


        ZavrsiNovBezGroup()
        DefContainer()
    End Sub
    ''' <summary>
    ''' The due date and posting date check boxes are checked after their dates are assigned, so
    ''' they stay checked even if assigning a value raises ValueChanged, whose handlers clear them.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = optSite
        chSite.Text = resTek.GetStrRob("p-check")
        lblch.Top = chSite.Top
        chSite1.Text = resTek.GetStrRob("p-check")
        lblch1.Top = chSite1.Top
        txtDatNalOd.Value = DatVre.PrvDatumGod(Now)
        txtDatDospOd.Value = DatVre.PrvDatumGod("01.01.2000")
        chSite2.Text = resTek.GetStrRob("p-check")
        chSite2.Checked = True
        txtOd.Value = DatVre.PrvDatumGod(Now)
        chSite1.CheckState = CheckState.Checked
        lblVal.Visible = False
        txtVal.Visible = False
        optPoDatDok.Checked = True
        txtKto.Text = DefKonto
        ' When the user's account privilege trims to "N", the default account stays in the box but
        ' cannot be edited.
        If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.IzborKonto).Trim = "N" Then
            txtKto.ReadOnly = True
        End If
        optSite.Checked = True
        IminjataPostavi()
    End Sub

    ''' <summary>
    ''' Runs last in DrugoLoad and gives fixed Name values to the controls and buttons.
    ''' </summary>
    Private Sub IminjataPostavi()
        '2004.01.27
        txtKomint.Name = "tKomint"
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtKto.Name = "tKto"
        txtVal.Name = "tVal"
        optPoDatDok.Name = "oPopDatDok"
        optPoDatDosp.Name = "oPopDatDosp"
        optPoDatNal.Name = "oPopDatNal"

        grboxPoSto.Name = "gPoSto"

        btnEkran.Name = "bEkran"
        btnPreview.Name = "bPreview"
        btnPrint.Name = "bPrint"

        optPlateni.Name = "oPlateni"
        optNeplat.Name = "oNeplat"
        optSite.Name = "oSite"

        txtPat.Name = "tPat"
        txtTipNal.Name = "tTipNal"
        txtDivizija.Name = "tDivizija"

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtKomint
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function
    ''' <summary>
    ''' For example, with optNeplat selected, chSite checked and chSite1 unchecked, the status is
    ''' "N", DatOd and DatDo stay Nothing, and only the posting date range is passed as strings.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim cit As Boolean = True
        Dim DatOd, DatDo, DatNalOd, DatNalDo As String
        Dim DatDospOd, DatDospDo As String
        Dim sortiraj As Podreduvanje
        Dim SelStatus As String

        ' Document date order and status "S" are the defaults when neither alternative option is
        ' selected.
        sortiraj = Podreduvanje.PoDatDok
        SelStatus = "S"

        If optPlateni.Checked = cit Then
            SelStatus = "P"
        ElseIf optNeplat.Checked = cit Then
            SelStatus = "N"
        End If

        ' A checked box leaves both ends of its range as Nothing, which is what the report
        ' receives for an unfiltered range.
        If Not chSite.Checked = True Then
            DatOd = Convert.ToString(txtOd.Value)
            DatDo = Convert.ToString(txtDo.Value)
        End If
        If Not chSite1.Checked = True Then
            DatNalOd = Convert.ToString(txtDatNalOd.Value)
            DatNalDo = Convert.ToString(txtDatNalDo.Value)
        End If

        ' When both the document date range and the posting date range are active, Por is called
        ' with this key, and the report still runs afterwards.
        If chSite.Checked = False And chSite1.Checked = False Then
            Por("NeDatNalDatDok")
        End If

        If Not chSite2.Checked = True Then
            DatDospOd = Convert.ToString(txtDatDospOd.Value)
            DatDospDo = Convert.ToString(txtDatDospDo.Value)
        End If
        ' Only the due date option changes the sort; any other selection keeps document date
        ' order.
        If optPoDatDosp.Checked = cit Then
            sortiraj = Podreduvanje.PoDatum
        End If

        ' The text boxes are passed as typed, so a blank code reaches the report as an empty
        ' string.
        IzvFin.KartKupSoOdobr(KadeIzv, txtKomint.Text, txtOrgEd.Text, _
        txtKto.Text, DatOd, DatDo, DatNalOd, DatNalDo, txtGOrgEd.Text, sortiraj, _
        DatDospOd, DatDospDo, txtPat.Text, txtTipNal.Text, _
        txtDivizija.Text, SelStatus)
    End Sub

    ''' <summary>
    ''' Editing either end of a range clears its check box, so the dates just entered are the ones
    ''' applied.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalOd.ValueChanged, txtDatNalDo.ValueChanged
        chSite1.Checked = False
    End Sub

    Private Sub txtDatDospOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDospOd.ValueChanged, txtDatDospDo.ValueChanged
        chSite2.Checked = False
    End Sub

    ''' <summary>
    ''' Only a non-blank org unit clears the group, so leaving the field empty keeps a group already
    ''' entered.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' The mirror of the org unit handler: a non-blank group clears the org unit, so at most one of
    ''' the two is filled after validation.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Supplies the entries of the left menu, starting with an empty string and followed by
    ''' resource keys.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()

        Dim myStringArray() As String = {"", _
                    "a-kartdob", "a-specifkup", "a-specifdob", _
                "a-analfindok", "a-pregkomint", "a-ispfakt", "a-kalk", _
                "h-F8p", "h-F11", "h-F12"}
        Return myStringArray

    End Function

End Class
