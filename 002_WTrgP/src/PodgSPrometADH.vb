' Two report-parameter forms built on a shared base form, each laying out its fields in
' NacrtajEkran, setting defaults in DrugoLoad and reading the controls back in IzvrsiPrikaz. The
' first collects filters for a turnover report. Its sKojIzv value "AdhCela" switches which fields
' are drawn, which control gets focus, how the checked key is read and whether
' IzvMater.PreglSPrometAdh or IzvMater.PreglSPrometAdhCela is called. KojIzv has to hold its value
' by the time NacrtajEkran runs, or the drawn layout and the later report call disagree. The
' second form collects an account and a cut-off date for IzvFin.SpcOtvStv.
Partial Public Class PodgSPrometADH

    ''' <summary>
    ''' Empty by default, which selects the non-"AdhCela" layout and report; it is also part of the
    ''' internal name.
    ''' </summary>
    Dim sKojIzv As String = ""

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        InitializeComponent()
    End Sub

    Protected Overrides Function ImeInterno() As String
        ' Joining sKojIzv into the name keeps the two variants apart, e.g. "AdhCela" gives
        ' ImeNaUserot & "AdhCelaPodgSPrometAdh", while the default gives ImeNaUserot &
        ' "PodgSPrometAdh".
        Return ImeNaUserot & sKojIzv & "PodgSPrometAdh"
    End Function


    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        Call OpstiPodatociForma("-", 550, fontTekNum, 9, 880)

        Call SetirajParamForma(TekProm.TipoviMaski.Gusta)
        Call NovContainer(pnlLev)

        'promena
        If sKojIzv <> "AdhCela" Then
            ' In the default variant a top-list checkbox heads the left panel; its handler
            ' chTopLista_CheckedChanged shows or hides the supplier and ordering fields.
            NovBezGroup()
            NadoluTekMe(1 / 100)
            DodPoleMe("prazen", 15, lblTopLista, chTopLista)
            NadoluTekMe(1 / 2)
        Else
            ' Only the "AdhCela" variant offers grouping; IzvrsiPrikaz reads just optPoArt from
            ' this group.
            NovGroupRadio(grboxOpt, pnlLev, "p-group_by")
                DodPoleRadio("p-korisnik", optPoKor)
                DodPoleRadio("meni-art", optPoArt)
            ZavrsiGroupRadio(190)
            NovBezGroup()
        End If

        DodPoleMe(NajdiOpcImeMaska("p-OE"), 20, lblOrgEd, lstOrgEd)
        DodPoleMe("p-br_kasa", 6, lblBrKasa, txtBrKasa)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)
        DodPoleOpisMe(NajdiOpcImeMaska("p-operator"), 4, lblOper, txtOper, lblImeOper, 15)

        If sKojIzv <> "AdhCela" Then
            DodPoleMe("prazen", 15, lblStavki, chStavki)           'site stavki
            DodPoleMe("p-podr", 15, lblPodr, lstPodr)
        Else
            DodPoleOpisMe("p-tip_kartkor", 3, lblTipKor, txtTipKor, lblImeTipKor, 10)
            DodPoleOpisMe("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
        End If

        DodPoleMe("", 5, lblKlucSodrz, lstKlucSodrz)

        ZavrsiNovBezGroup()

        Call NovContainer(pnlDesen)
        NovBezGroup()

        NadoluTekMe(1 / 100)
        DodPoleOpisMe("m-dobavuvac", 6, lblDob, txtDob, lblImeDob, 10)
        ZavrsiNovBezGroup()
        Call DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        If sKojIzv <> "AdhCela" Then
            Me.ActiveControl = lstOrgEd
        Else
            Me.ActiveControl = optPoKor
        End If
        ' Both period bounds start at today.
        txtOd.Value = Date.Today
        txtDo.Value = Date.Today

        chSite.Text = resTek.GetStrRob("p-check")

        lstKlucSodrz.Width = 205
        lstKlucSodrz.Height = 100
        grboxKlucSodrz.Height = 120
        lstKlucSodrz.PopolniLista("KLUCSODRZ")

        chStavki.Text = resTek.GetStrRob("p-stavki")
        chTopLista.Text = resTek.GetStrRob("p-topN_art")
        ' Hidden until chTopLista is checked, since the ordering only matters for a top list.
        lstPodr.Visible = False
        lstPodr.Height += 10


        optPoKor.Name = "oKor"
        ' With this default, grouping stays GrupirajPo.PoKomint unless the user picks optPoArt.
        optPoKor.Checked = True

        Call PopolniListi()
        IminjataPostavi()
    End Sub

    Private Sub IminjataPostavi()
        txtOd.Name = "dOd"
        txtDo.Name = "dDo"
        chSite.Name = "cSite"
        chStavki.Name = "cStavki"
        chTopLista.Name = "cTopLista"
        lstPodr.Name = "olbPodr"
        optPoKor.Name = "oPoKor"
        optPoArt.Name = "oPoArt"
        txtKomint.Name = "tKomint"
        txtTipKor.Name = "tTipKor"

    End Sub
    ''' <summary>
    ''' The four entries carry empty codes, so IzvrsiPrikaz maps them by position only: 0 quantity,
    ''' 1 value, 2 quantity with discount, 3 value with discount. Reordering these Adds changes the
    ''' ordering sent to the report.
    ''' </summary>
    Private Sub PopolniListi()
        Dim aL As New ArrayList
        lstPodr.Font = New Font(fontTekNum, 9)

        With aL
            .Add(New ArrListBox(resTek.GetStrRob("p-kolicina"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-vrednosti"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-kolic-so-pop"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-vred-so-pop"), ""))
        End With

        With lstPodr
            .DataSource = aL
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With

    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOd
    End Sub
    Protected Overrides Sub IzvrsiPrikaz()
        Dim btemp As Boolean = True
        ' The quoted list of checked keys is the default; it is replaced by DajCekiraniPoNovo for
        ' a top list or for the "AdhCela" variant.
        Dim stKlucSodrzCekir As String = lstKlucSodrz.DajCekiraniSoNavodnici
        Dim intKakoGrupiraj As GrupirajPo
        Dim intKolkuImaCekir As Integer
        Dim intKakoPodred As PodreduvanjeKomerc
        Dim intDaliEStavki As DaNe = DaNe.Ne
        Dim intDaliEToplista As DaNe = DaNe.Ne
        intKolkuImaCekir = lstKlucSodrz.KolkuImaCekirani
        intKakoPodred = PodreduvanjeKomerc.PoKolic
        intKakoGrupiraj = GrupirajPo.PoKomint

        ' Exactly one key must be checked; zero or two shows a message and no report runs.
        If intKolkuImaCekir <> 1 Then
            Call Msg.Por("OdbEdenPodatok")
            Exit Sub
        End If

        If chStavki.Checked = btemp Then
            intDaliEStavki = DaNe.Da
        End If


        'pazi
        If sKojIzv <> "AdhCela" Then
            If chTopLista.Checked = btemp Then
                intDaliEToplista = DaNe.Da
                stKlucSodrzCekir = lstKlucSodrz.DajCekiraniPoNovo
            End If
        Else
            stKlucSodrzCekir = lstKlucSodrz.DajCekiraniPoNovo
        End If

        ' Index 1 gives PoVrednost, 2 PoBrIzlezi, 3 PoBrKomint; any other index, including 0 or no
        ' selection (-1), keeps PoKolic.
        If lstPodr.SelectedIndex = 1 Then
            intKakoPodred = PodreduvanjeKomerc.PoVrednost
        ElseIf lstPodr.SelectedIndex = 2 Then
            intKakoPodred = PodreduvanjeKomerc.PoBrIzlezi
        ElseIf lstPodr.SelectedIndex = 3 Then
            intKakoPodred = PodreduvanjeKomerc.PoBrKomint
        End If

        If optPoArt.Checked = btemp Then
            intKakoGrupiraj = GrupirajPo.PoArtkl
        End If


        If sKojIzv <> "AdhCela" Then
            ' The default variant sends item, top-list and ordering flags but no grouping, card
            ' type or customer; the "AdhCela" call below does the reverse.
            Call IzvMater.PreglSPrometAdh _
                (KadeIzv, lstOrgEd.SelektiranaSifra().Trim, chSite.Checked, txtOd.Value, txtDo.Value, txtOper.Text, _
                txtBrKasa.Text, stKlucSodrzCekir, intDaliEStavki, intDaliEToplista, txtDob.Text, intKakoPodred)
        Else
            Call IzvMater.PreglSPrometAdhCela(KadeIzv, lstOrgEd.SelektiranaSifra().Trim, chSite.Checked, txtOd.Value, _
                txtDo.Value, txtOper.Text, txtBrKasa.Text, stKlucSodrzCekir, txtDob.Text, _
                intKakoGrupiraj, txtTipKor.Text, txtKomint.Text)

        End If

	End Sub

	''' <summary>
	''' Changing either date clears chSite, so a newly chosen period is not overridden by that
	''' checkbox.
	''' </summary>
	Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
		chSite.Checked = False
	End Sub

	Public Property KojIzv() As String
		Get
			Return sKojIzv
		End Get
		Set(ByVal value As String)
			sKojIzv = value
		End Set
	End Property

	''' <summary>
	''' Hiding chStavki does not uncheck it, and IzvrsiPrikaz still reads chStavki.Checked.
	''' </summary>
	Private Sub chTopLista_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chTopLista.CheckedChanged
		chStavki.Visible = Not (chTopLista.Checked)
		lblDob.Visible = chTopLista.Checked
		txtDob.Visible = chTopLista.Checked
		lblImeDob.Visible = chTopLista.Checked
		lstPodr.Visible = chTopLista.Checked
		lblPodr.Visible = chTopLista.Checked
	End Sub
End Class


Partial Public Class PodgSpOtv

	Sub New(ByVal AktMoznost As String)
		MyBase.New("", AktMoznost)

		InitializeComponent()
	End Sub

	Protected Overrides Function ImeInterno() As String
		Return ImeNaUserot & "Slaganje"
	End Function
	Protected Overrides Function ImeIzvestaj() As String
		' The title string is returned exactly as stored.
		Return "IZVE[TAJ ZA SLO@UVAWE"
	End Function

	Protected Overrides Sub NacrtajEkran()

		GreskaProv.ContainerControl = Me

		Call OpstiPodatociForma("prazen", 550, fontTekNum, 9, 880)

		Call SetirajParamForma(TekProm.TipoviMaski.Gusta)
		Call NovContainer(pnlLev)

		NovBezGroup()

		NadoluTekMe(1)
        DodPoleOpisMe("m-kto_anal", 8, lblKto, txtKto, lblImeKto, 10)
		NadoluTekMe(1)
		DodPoleMe("datum", 8, lblDatDo, txtDatDo)
		ZavrsiNovBezGroup()

		Call NovContainer(pnlDesen)

		Call DefContainer()
	End Sub

	Protected Overrides Sub DrugoLoad()
		Me.ActiveControl = txtKto
		' The cut-off date starts at today; no other default is set.
		txtDatDo.Value = Date.Today
	End Sub
	Protected Overrides Sub NaknPoPotv()
		Me.ActiveControl = txtDatDo
	End Sub
	Protected Overrides Function TocnaVisina() As Integer
		Return 400
	End Function
	Protected Overrides Sub IzvrsiPrikaz()

		' Only the account is validated; a blank or whitespace-only value shows a message and
		' stops before the report call.
		If txtKto.Text.Trim() = "" Then
			Call Msg.Por("VnKto")
			Exit Sub
		End If

		' Passes the output target, the cut-off date and the account text as typed, untrimmed.
		Call IzvFin.SpcOtvStv(KadeIzv, txtDatDo.Value, txtKto.Text)

	End Sub
End Class
