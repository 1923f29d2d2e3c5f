''' <summary>
''' A Windows form that gathers the parameters for a comparison report and passes them to
''' IzvFin.SporedbaMatFin. NacrtajEkran lays out the fields, DrugoLoad sets their defaults, and
''' IzvrsiPrikaz reads them into arguments. The main and unposted-document date ranges are linked
''' through their change handlers, so editing one range also updates the other and clears the "all
''' dates" checkboxes. The bGridAktiven flag is set by focus handlers and read by MozePreviewNavig.
''' </summary>
Public Class PodgSporMatFin

    ''' <summary>
    ''' True only while the grid editor txtKontoG was the last of the hooked fields to get focus.
    ''' Header fields reset it to False. MozePreviewNavig refuses navigation while it is True.
    ''' </summary>
    Private bGridAktiven As Boolean = False

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeInterno() As String
        ' Appends the fixed suffix "SporMatFin" to ImeNaUserot, so the internal name also depends
        ' on that value.
        Return ImeNaUserot & "SporMatFin"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    ''' <summary>
    ''' Fields are placed in call order. The left panel holds the filters and the price group, and
    ''' the right panel holds the account grid and the unposted-document group.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        Dim fontTekumniKontroli As New Font(TekProm.fontTekNum, 10)
        Dim fontTekLista As New Font(TekProm.fontTek, 10)

        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'izgled i sodrzina na lev panel
        NovContainer(Me.pnlLev)
        NovBezGroup()
        DodPoleOpisMe("m-kto", 6, lblKonto, Me.txtKonto, lblImeKonto, 10)
        DodPoleOpisMe("m-kto", 6, lblKonto2, Me.txtKonto2, lblImeKonto2, 10)
        DodPoleOpisMe("m-kto", 6, lblKonto3, Me.txtKonto3, lblImeKonto3, 10)
        DodPoleOpisMe("m-kto", 6, lblKonto4, Me.txtKonto4, lblImeKonto4, 10)
        DodPoleOpisMe("p-TN", 5, lblSifNal, Me.txtSifNal, lblImeNal, 10)
        DodPoleMe("prazen", 15, lblChOrgEd, Me.chOrged)
        DodPoleMe("m-datnal", 8, Me.lblDatOd, Me.txtDatOd)
        DodPoleMeDesnoTxt(1, 8, Me.lblDatDo, Me.txtDatDo) 'pocetok od desno
        DodPoleMe("prazen", 9, Me.lblch, Me.chSite)
        NadoluTekMe(0.5)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, Me.txtOrgEd, Me.lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, Me.lblGOrgEd, Me.txtGOrgEd, Me.lblGImeOrgEd, 10)
        DodPoleMe("prazen", 10, lblChSoDanok, chSoDanok)
        ZavrsiNovBezGroup()

        NovGroupRadio(grboxKojaCena, pnlLev, "meni-cena")
        DodPoleRadio("p-magv_prodi", optStandard)
        DodPoleRadio("p-po_nabceni", optNabCeni)
        DodPoleRadio("p-planski_ceni", optMagCeni)
        DodPoleCheckBox("o-vklrazl", chPrikRazl)
        ZavrsiGroupRadio(190)

        'tabela na desna strana
        NovContainer(Me.pnlDesen)
        ' An account-code grid with a code column and a name column, edited through txtKontoG and
        ' txtImeKontoG.
        lstKonto = New NasLstEd("lpop", 35, 10, 350, 165, Nothing, True, _
            fontTekumniKontroli, fontTekLista)
        With lstKonto
            .PocniCrtanje()

            .DodajKolona("Sifra", resTek.GetStrRob("m-kto"), txtKontoG, 80)
            .DodajKolona("Ime", resTek.GetStrRob("Ime"), txtImeKontoG, 200, True)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' Handlers are attached here, once per layout pass, after the grid is drawn and before
            ' Pocni.
            DodajHandleri()
            .Pocni()

        End With
        lstKonto.MozeBrisenjeRed = True

        ' The editor textboxes are added to the same panel as the grid, so they share its parent
        ' container.
        Me.pnlDesen.Controls.AddRange(New Control() {lstKonto, txtKontoG, txtImeKontoG})

        ' Crtanje na group 2

        NovBezGroup()
        NadoluTekMe(6)
        DodPoleMe("prazen", 10, Me.lblPoMes, Me.chPoMes)
        ZavrsiNovBezGroup()

        NovGroup(grboxNeazDok, Me.pnlDesen, "prazen")
        DodPole("prazen", 18, Me.lblDokBezNal, Me.chDokBezNal)
        DodPole("m-datdok", 8, Me.lblDatNeaz, Me.txtDatNeazOd)
        DodPoleDesnoTxt(1, 8, Me.lblDatNeaz, txtDatNeazDo) 'pocetok od desno
        DodPole("prazen", 9, Me.lblch1, Me.chSite1)
        ZavrsiGroup(390)

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtKonto
        chSite.Text = resTek.GetStrRob("p-check")
        chSite1.Text = resTek.GetStrRob("p-check")
        ' These assignments fire the ValueChanged handlers, which uncheck chSite. chSite is
        ' therefore checked only afterwards, so dates are ignored by default.
        txtDatOd.Value = DatVre.PrvDatumGod(Now)
        txtDatNeazOd.Value = DatVre.PrvDatumGod(Now)
        chSite.CheckState = CheckState.Checked
        chSoDanok.Text = resTek.GetStrRob("p-cena_so_danok")
        chOrged.Text = resTek.GetStrRob("p-samood_orged")
        chPoMes.Text = resTek.GetStrRob("p-po_meseci")
        chDokBezNal.Text = resTek.GetStrRob("p-dok_beznal")
        chDokBezNal.Checked = True
        chOrged.Checked = True
        ' The four account fields share the "m-kto" caption, and the number tells them apart.
        lblKonto2.Text &= " 2"
        lblKonto3.Text &= " 3"
        lblKonto4.Text &= " 4"

        Me.optStandard.Checked = True

        With Me.grboxKojaCena
            .Top -= 10
        End With

        'iminja se kontrolite
        IminjataPostavi()

    End Sub

    ''' <summary>
    ''' Gives each parameter field and option a fixed Name. The date pickers, "all" checkboxes and
    ''' grid editors are not renamed.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtKonto.Name = "tKonto"
        txtKonto2.Name = "tKonto2"
        txtKonto3.Name = "tKonto3"
        txtKonto4.Name = "tKonto4"
        txtSifNal.Name = "tSifNal"
        chOrged.Name = "cOrgEd"
        chSoDanok.Name = "cSoDanok"
        Me.optStandard.Name = "oStandard"
        Me.optNabCeni.Name = "oNabCeni"
        Me.optMagCeni.Name = "oMagCeni"
        chPoMes.Name = "cPoMes"
        chDokBezNal.Name = "cDokBezNal"
        chPrikRazl.Name = "cPrikRazl"

    End Sub

    Private Sub DodajHandleri()
        AddHandler txtKonto.Enter, AddressOf Pole_Enter
        AddHandler txtKonto2.Enter, AddressOf Pole_Enter
        AddHandler txtKonto3.Enter, AddressOf Pole_Enter
        AddHandler txtKonto4.Enter, AddressOf Pole_Enter
        AddHandler txtSifNal.Enter, AddressOf Pole_Enter

        AddHandler txtOrgEd.Enter, AddressOf Pole_Enter
        AddHandler txtGOrgEd.Enter, AddressOf Pole_Enter

        AddHandler txtKontoG.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Returns False while the grid editor holds focus, and True after any header field was
    ''' entered.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' After confirmation, focus returns to the first account field.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtKonto
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.8)
    End Function

    ''' <summary>
    ''' Turns the form state into report arguments. Each flag starts at a default and is changed
    ''' only by its control.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim da As Boolean = True

        Dim DatumOd As String = ""
        Dim DatumDo As String = ""
        Dim DatOd As String
        Dim DatDo As String
        Dim Sifri As String = ""
        Dim BezDok As DaNe
        Dim i As Integer
        Dim j As Integer
        Dim Kako As KojaCena
        Dim PoMes As DaNe
        Dim SoOrgEd As DaNe
        Dim SoDanok As DaNe = DaNe.Da
        Dim PoPredzn As DaNe
        Dim PrikRazl As DaNe

        SoOrgEd = DaNe.Da
        PoPredzn = DaNe.Da

        ' NabCena is kept when optNabCeni is selected, because only the other two options override
        ' it.
        Kako = KojaCena.NabCena

        PoMes = DaNe.Ne
        BezDok = DaNe.Ne
        PrikRazl = DaNe.Ne

        ' When chSite is checked, DatumOd and DatumDo stay empty strings, so no main date bound is
        ' passed.
        If chSite.Checked = False Then
            DatumOd = Convert.ToString(txtDatOd.Value)
            DatumDo = Convert.ToString(txtDatDo.Value)
        End If

        ' DatOd and DatDo get values only when chDokBezNal is checked and chSite1 is not.
        ' Otherwise they stay Nothing.
        If chDokBezNal.Checked = da Then
            If chSite1.Checked = False Then
                DatOd = Convert.ToString(txtDatNeazOd.Value)
                DatDo = Convert.ToString(txtDatNeazDo.Value)
            End If
        End If

        ' Sifri becomes a comma-separated list of single-quoted codes, with embedded quotes
        ' doubled. For example, "100" here and "O'K" in the grid give "'100','O''K',".
        If txtKonto.Text <> "" Then
            Sifri = "'" & txtKonto.Text.Trim().Replace("'", "''") & "',"
        End If

        If txtKonto2.Text <> "" Then
            Sifri &= "'" & txtKonto2.Text.Trim().Replace("'", "''") & "',"
        End If

        If txtKonto3.Text <> "" Then
            Sifri &= "'" & txtKonto3.Text.Trim().Replace("'", "''") & "',"
        End If

        If txtKonto4.Text <> "" Then
            Sifri &= "'" & txtKonto4.Text.Trim().Replace("'", "''") & "',"
        End If

        ' Pole uses 1-based row numbers, hence i + 1. Rows with a blank code are skipped.
        For i = 0 To (lstKonto.BrojNaRedici - 1)
            If (lstKonto.Pole("Sifra", i + 1).Trim() <> "") Then
                Sifri = Sifri & "'" & lstKonto.Pole("Sifra", i + 1).Trim().Replace("'", "''") & "',"
            End If
        Next

        ' Removes the trailing comma, so "'100','O''K'," becomes "'100','O''K'". With no codes
        ' Sifri stays "".
        If Sifri.EndsWith(",") Then
            j = Sifri.Length
            Sifri = Sifri.Substring(0, (j - 1))
        End If

        If chOrged.Checked = False Then
            SoOrgEd = DaNe.Ne
        End If

        ' Only the Unchecked state turns tax off, so an Indeterminate checkbox still passes Da.
        If chSoDanok.CheckState = CheckState.Unchecked Then
            SoDanok = DaNe.Ne
        End If

        If chPoMes.Checked = da Then
            PoMes = DaNe.Da
        End If

        If chDokBezNal.Checked = da Then
            BezDok = DaNe.Da
        End If

        If chPrikRazl.Checked = da Then
            PrikRazl = DaNe.Da
        End If

        ' optStandard maps to Osnovna and optMagCeni maps to SoRabat.
        If Me.optStandard.Checked = da Then
            Kako = KojaCena.Osnovna
        ElseIf Me.optMagCeni.Checked = da Then
            Kako = KojaCena.SoRabat
        End If

        ' KadeIzv is passed through unchanged, alongside the org unit, group, order code and all
        ' collected flags.
        IzvFin.SporedbaMatFin(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, DatumOd, _
            DatumDo, Sifri, SoOrgEd, Kako, SoDanok, txtSifNal.Text, _
            PoMes, BezDok, DatOd, DatDo, PrikRazl)
    End Sub

    ''' <summary>
    ''' Editing the start date turns off "all dates" and copies the value to the unposted start
    ''' date. That copy in turn fires the handler that clears chSite1.
    ''' </summary>
    Private Sub txtDatOd_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtDatOd.ValueChanged
        chSite.Checked = False
        txtDatNeazOd.Value = txtDatOd.Value
    End Sub

    ''' <summary>
    ''' Same linkage as for the start date, applied to the end of the range.
    ''' </summary>
    Private Sub txtDatDo_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtDatDo.ValueChanged
        chSite.Checked = False
        txtDatNeazDo.Value = txtDatDo.Value
    End Sub

    ''' <summary>
    ''' A single handler for both unposted dates: any change there means a specific range is wanted.
    ''' </summary>
    Private Sub txtDatNeazOd_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtDatNeazDo.ValueChanged, txtDatNeazOd.ValueChanged
        chSite1.Checked = False
    End Sub

    Private Sub chDokBezNal_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chDokBezNal.CheckedChanged
    End Sub

    ''' <summary>
    ''' Keeps the unposted "all" checkbox in step with the main one and resets the unposted range to
    ''' the main range. It also runs when a date handler unchecks chSite.
    ''' </summary>
    Private Sub chSite_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chSite.CheckedChanged
        chSite1.CheckState = chSite.CheckState
        txtDatNeazOd.Value = txtDatOd.Value
        txtDatNeazDo.Value = txtDatDo.Value
    End Sub

    ''' <summary>
    ''' The org unit and the org-unit group are mutually exclusive. Validating a non-empty org unit
    ''' clears the group.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' The reverse of the rule above: a non-empty group clears the single org unit.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

End Class
