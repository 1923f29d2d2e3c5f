''' <summary>
''' A parameter form that lays out filter fields in two panels, seeds default values on load, and on
''' display turns the user's choices into short codes. It passes those codes, along with the raw
''' text of the filter boxes, to IzvMater.SledNaracki. NacrtajEkran builds the controls, DrugoLoad
''' fills them, and IzvrsiPrikaz reads them back. Two handlers keep the state consistent: changing
''' either date clears chSite, and choosing optSled clears both amount checkboxes.
''' </summary>
Public Class PodgSledNaracki
    Inherits PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()


    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Function ImeInterno() As String
        ' The result depends on ImeNaUserot; for example, "X" gives "XSledNaracki".
        Return ImeNaUserot & "SledNaracki"
    End Function

    Protected Overrides Function PregledKadeDef() As String
        Return "G"
    End Function


    Protected Overrides Sub NacrtajEkran()
        Me.GreskaProv.ContainerControl = Me
        Call OpstiPodatociForma("meni-anal_mat_dok", 550, fontTekNum, 9, 880)
        Call SetirajParamForma(TipoviMaski.Gusta)

        Call NovContainer(pnlLev)
        Call NovBezGroup()

        Call NadoluTekMe(0.01)
        Call DodPoleMe("p-dat_naracka", 8, lblOd, txtOd)
        Call DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        Call DodPoleMe("prazen", 12, lblch, chSite)

        Call DodPoleOpisMe("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
        Call DodPoleOpisMe("m-grnar", 4, lblGrNar, txtGrNar, lblImeGrNar, 10)
        Call DodPoleMe("p-podr", 10, lblPodr, lstPodr)

        Call ZavrsiNovBezGroup()

        Call NovGroupCheckBox(grboxCh, Me.pnlLev, "m-naracki")
        Call DodPoleCheckBox("p-dev", chDev)
        Call DodPoleCheckBox("p-dom", chDom)
        Call ZavrsiGroupCheckBox(190)

        ' chKol and chVred sit inside the radio group between optNe and optSled, so they only make
        ' sense with optNe; see optSled_CheckedChanged.
        Call NovGroupRadio(grboxPrik, Me.pnlLev, "p-prik")
        Call DodPoleRadio("m-naracki", optNe)
        Call DodPoleCheckBox("p-kolicinski", chKol)
        Call DodPoleCheckBox("p-vrednosno", chVred)
        Call DodPoleRadio("p-sled_real", optSled)

        Call ZavrsiGroupRadio(190)
        Call NovContainer(pnlDesen)
        Call NovBezGroup()

        Call NadoluTekMe(0.01)
        Call DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        Call DodPoleOpisMe("p-tipnar", 6, lblTipNar, txtTipNar, lblImeTipNar, 10)
        Call DodPoleMe("p-br_naracka", 8, lblBrNar, txtBrNar)
        Call NadoluTekMe(0.5)

        Call DodPoleOpisMe("p-art_od", 6, lblArtOd, txtArtOd, lblImeArtOd, 15)
        Call DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)

        Call ZavrsiNovBezGroup()

        Call DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOd
        ' Setting txtOd fires txtOd_ValueChanged, which unchecks chSite, so chSite must be checked
        ' after this line or it would start unchecked.
        txtOd.Value = PrvDatumGod(Now)
        chSite.Text = resTek.GetStrRob("p-check")
        chSite.Checked = True
        optNe.Checked = True
        ' Moves both checkboxes 15 pixels right, setting them off from the radio buttons in the
        ' same group.
        chKol.Left += 15
        chVred.Left += 15
        chKol.Checked = True
        txtGrNar.Text = "1"

        PopolniListi()


        lstPodr.Height += 5

        IminjataPostavi()
    End Sub

    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtKomint.Name = "tKomint"
        lstPodr.Name = "lPodr"
        chDev.Name = "cDev"
        chDom.Name = "cDom"
        optNe.Name = "oNe"
        chKol.Name = "cKol"
        chVred.Name = "cVred"
        optSled.Name = "oSled"
        txtTipNar.Name = "tTipNar"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        btnEkran.Name = "bEkran"
        btnPreview.Name = "bPreview"
        btnPrint.Name = "bPrint"
        txtGrNar.Name = "tGrNar"
    End Sub

    Private Sub PopolniListi()
        Dim arr As New ArrayList
        lstPodr.Font = New System.Drawing.Font(fontTekNum, 9)
        With arr
            ' Item order matters: IzvrsiPrikaz treats index 1, the second item, as ordering by
            ' name.
            .Add(New ArrListBox(resTek.GetStrRob("p-art"), "artikli"))
            .Add(New ArrListBox(resTek.GetStrRob("Podgrupa"), "podgrupi"))
        End With

        With lstPodr
            .DataSource = arr
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        ' SoDati is always True, so each "= SoDati" test below just checks whether the control is
        ' checked.
        Dim SoDati As Boolean = True
        Dim vo As String
        Dim doo As String
        Dim por As Podreduvanje = Podreduvanje.PoSifra
        Dim DevDom As String = "S"
        Dim KolVre As String = "KV"
        Dim Sled As DaNe = DaNe.Ne

        If lstPodr.SelectedIndex = 1 Then
            por = Podreduvanje.PoIme
        End If

        ' When chSite is checked, vo and doo stay Nothing, so no date range is sent.
        If chSite.CheckState = CheckState.Unchecked Then
            vo = Convert.ToString(txtOd.Value)
            doo = Convert.ToString(txtDo.Value)
        End If

        ' Only chDom gives "D" and only chDev gives "E"; both or neither keep "S".
        If Me.chDom.Checked = SoDati AndAlso Not Me.chDev.Checked Then
            DevDom = "D"
        ElseIf Me.chDev.Checked = SoDati AndAlso Not Me.chDom.Checked Then
            DevDom = "E"
        End If

        ' The same scheme: only chKol gives "K", only chVred gives "V", otherwise "KV". After
        ' optSled clears both, this stays "KV" unless one is checked again.
        If Me.chKol.Checked = SoDati AndAlso Not Me.chVred.Checked Then
            KolVre = "K"
        ElseIf Me.chVred.Checked = SoDati AndAlso Not Me.chKol.Checked Then
            KolVre = "V"
        End If

        If Me.optSled.Checked = SoDati Then
            Sled = DaNe.Da
        End If

        ' The text boxes are passed exactly as typed, with no validation here.
        Call IzvMater.SledNaracki(Me.KadeIzv, txtTipNar.Text, txtOrgEd.Text, txtBrNar.Text, vo, doo, txtKomint.Text, txtArtOd.Text, txtArtDo.Text, por, DevDom, KolVre, Sled, txtGrNar.Text)

    End Sub

    ''' <summary>
    ''' Any edit to either date unchecks chSite, so the chosen range is applied in IzvrsiPrikaz.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' Picking optSled unchecks both amount boxes; picking optNe again does not re-check them.
    ''' </summary>
    Private Sub optSled_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optSled.CheckedChanged
        Dim SoDati As Boolean = True
        If Me.optSled.Checked = SoDati Then
            Me.chKol.Checked = False
            Me.chVred.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' A new array is built on every call, and its first entry is an empty string.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", _
                 "a-anal_naracki", _
                 "a-analmatdok", _
                  "-", _
                 "a-profak", _
                 "a-devnar"}
    End Function
End Class
