' Builds a parameter screen for printing currency invoices in one of two modes chosen by FraKalk,
' "F" or "PF", and then prints a range of document numbers. Settings read from TekParam when the
' form is created decide which option groups NacrtajEkran adds, and DrugoLoad sets their defaults
' and positions. IzvrsiPrikaz turns the selected options into codes and calls IzvMater.DevFra or
' DevProFakt once per copy of each number. Both the layout and the title branch on FraKalk, so it
' must hold "F" or "PF" before they run.
Imports System.Timers
Partial Public Class PodgDevFra

    Inherits PodgOpst

    Private WithEvents MojKomintent As New BazaKomint

    ''' <summary>
    ''' Mode flag behind FraKalk: "F" or "PF". With any other value, ImeIzvestaj returns Nothing and
    ''' neither mode-specific branch applies.
    ''' </summary>
    Dim sFraKalk As String

    ''' <summary>
    ''' These settings are read once, when the form is constructed, and each one gates part of the
    ''' layout.
    ''' </summary>
    Dim CijaDevFakt As String = TekParam.ZemiStr("cijadevfakt")
    Dim KojaFirma As String = TekParam.KojaFirma.Trim
    Dim AltJazik As String = TekParam.ZemiStr("devfra_altjazik")
    Dim ProcitajKonfig As New Zemi

    Dim AltJazikNarac As String = TekParam.ZemiStr("devnarac_altjazik").Trim
    ''' <summary>
    ''' Each letter adds one extra document option on the "F" form, so "PI" adds optPakLCarBr and
    ''' optIzjava. Options whose letter is missing are never added and stay unchecked.
    ''' </summary>
    Dim DopDokDevFakt As String = TekParam.ZemiStr("dopdok_devfakt").Trim
    Dim bFakt_Stil As String = TekParam.ZemiStr("Fakt_Stil")

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' Always True. IzvrsiPrikaz polls SakaPrekin after each document number.
    ''' </summary>
    Protected Overrides Function DaliMozePrekin() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Modes other than "F" and "PF" match no branch, so the function returns Nothing.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String
        If sFraKalk = "F" Then
            Return "DEVIZNA FAKTURA"
        ElseIf sFraKalk = "PF" Then
            Return "DEVIZNA PROFAKTURA"
        End If
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("p-pr_dev_kalk", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Mala)

        NovContainer(pnlLev)

        If sFraKalk = "F" Then
            NovGroupRadio(grboxOpt, pnlLev, "p-prik")

            DodPoleRadio("p-faktura", optFakt)
            DodPoleRadio("p-packlist", optPakL)

            If sFraKalk = "F" Then
                If DopDokDevFakt <> "" Then
                    If DopDokDevFakt.IndexOf("P") > -1 Then DodPoleRadio("pakl-carbr", optPakLCarBr)
                    If DopDokDevFakt.IndexOf("I") > -1 Then DodPoleRadio("p-izjava", optIzjava)
                    If DopDokDevFakt.IndexOf("Q") > -1 Then DodPoleRadio("prazen", optQualCert)
                    If DopDokDevFakt.IndexOf("C") > -1 Then DodPoleRadio("prazen", optConfStat)
                    If DopDokDevFakt.IndexOf("D") > -1 Then DodPoleRadio("p-dekl", optDekl)
                    If DopDokDevFakt.IndexOf("S") > -1 Then DodPoleRadio("p-specif", optSpecif)
                End If

            End If
            ZavrsiGroupCheckBox(190)
        End If

        NovBezGroup()

        ' The fields are shifted down unless the firm is VINC on the "F" form.
        If KojaFirma <> "VINC" OrElse sFraKalk = "PF" Then NadoluTekMe(0.01)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        If sFraKalk = "F" Then
            DodPoleOpisMe("m-SifDok", 6, lblSifraDok, txtSifraDok, lblImeDok, 10)
        Else
            DodPoleOpisMe("m-SifNar", 6, lblSifraNar, txtSifraNar, lblImeNar, 10)
        End If

        DodPoleMe("m-brdok", 6, lblBrDok, txtBrDok)
        DodPoleMeDesnoTxt(1, 6, lblBrDok, txtBrDokDo)

        DodPoleMe("p-br_kopii", 3, lblBrKopii, txtBrKopii)
        ' chPrikVredn is added only on the "PF" form. txtSifraNar_Validated sets it from the order
        ' type, and IzvrsiPrikaz reads it to pick KakoIspratnica.
        If sFraKalk = "PF" Then
            DodPoleMe("prazen", 14, lblPrikVredn, chPrikVredn)
        End If


        ZavrsiNovBezGroup()

        ' Only the first matching branch adds a language group, and each one checks English by
        ' default. Language buttons that are not added stay unchecked, so IzvrsiPrikaz falls back
        ' to "E".
        If AltJazik <> "" AndAlso sFraKalk = "F" Then

            NovGroupRadio(grboxJazik, pnlLev, "prazen")

            DodPoleRadio("p-eng", optEng)
            DodPoleRadio("p-rus", optRus)
            DodPoleRadio("p-srpski", optSrp)

            optEng.Checked = True

            ZavrsiGroupRadio(190)

        ElseIf CijaDevFakt = "PROK" Then

            NovGroupRadio(grboxJazik, pnlLev, "prazen")

            DodPoleRadio("p-eng", optEng)
            DodPoleRadio("p-makedonski", optMak)

            optEng.Checked = True

            ZavrsiGroupRadio(190)

        ElseIf AltJazikNarac <> "" AndAlso sFraKalk = "PF" Then

            NovGroupRadio(grboxJazik, pnlLev, "prazen")

            DodPoleRadio("p-eng", optEng)
            If AltJazikNarac.IndexOf("M") > -1 Then DodPoleRadio("p-makedonski", optMak)
            If AltJazikNarac.IndexOf("S") > -1 Then DodPoleRadio("p-srpski", optSrp)

            optEng.Checked = True

            ZavrsiGroupRadio(190)
        End If

        ' The price-basis group appears only on the "F" form and not for VINC. Otherwise
        ' optKolicina's default applies.
        If KojaFirma <> "VINC" AndAlso sFraKalk = "F" Then

            NovGroupRadio(grboxCeniZa, pnlLev, "p-cena-preku")

            DodPoleRadio("p-kolicina", optKolicina)
            DodPoleRadio("mp-bruto", optBTezina)
            DodPoleRadio("mp-neto", optNTezina)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("komercijalno"), optKomPak)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("transportno"), optTransPak)

            ZavrsiGroupCheckBox(190)
        End If

        NovContainer(pnlDesen)

        If sFraKalk = "F" Then
            NovBezGroup()
            DodPoleMe("prazen", 12, lblPecDat, chPecDat)
            DodPoleMe("m-datdok", 8, lblDat, txtDat)
            ZavrsiNovBezGroup()
        End If

        ' For SWL, the loading date and the control-number checkbox are added. DrugoLoad hides the
        ' checkbox until optPakL is selected.
        If TekParam.FirmaRPT = "SWL" Then
            DodPoleMe("m-loading-date", 8, lblLoadingDate, txtLoadingDate)
            DodPoleMe("p-prik_kontrbr", 12, lblKontrBr, chKontrBr)
        End If


        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        ' The copy count starts from TekParam.F3FriFri.
        txtBrKopii.Text = Konv.ObjVoStr(TekParam.F3FriFri)
        chPecDat.Text = resTek.GetStrRob("p-prik_so")

        chPecDat.Top += 12
        optFakt.Checked = True
        ' VINC never shows the language group, even when one was built.
        If KojaFirma = "VINC" Then grboxJazik.Visible = False

        optQualCert.Text = "Quality certificate"
        optConfStat.Text = "Conformity statement"
        optKolicina.Checked = True

        ' Places the price-basis group 15 pixels above grboxOpt and 10 pixels to its right. It
        ' then places the language group beside grpKadePrikazi.
        grboxCeniZa.Top = grboxOpt.Top - 15
        grboxCeniZa.Left = grboxOpt.Left + grboxOpt.Width + 10

        grboxJazik.Top = grpKadePrikazi.Top
        grboxJazik.Left = grpKadePrikazi.Left + grpKadePrikazi.Width + 10

        chPrikVredn.Text = resTek.GetStrRob("p-prik_vredn")

        ' SWL defaults the price basis to net weight instead of quantity.
        If TekParam.FirmaRPT = "SWL" Then

            optNTezina.Checked = True

        End If

        ' Hidden at load. optPakL_CheckedChanged shows these again for SWL.
        lblKontrBr.Visible = False
        chKontrBr.Visible = False
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(1.5)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()

        ' A True constant compared against each Checked property below.
        Dim aj As Boolean = True

        Dim KopiiDok As Integer = Konv.ObjVoInt(txtBrKopii.Text.Trim)
        Dim sDatumKalk As String = ""
        Dim sBrDok As String, Vkupno As Integer, KojJazik As String = "E"
        Dim sTipDokDevFra As TipObrazec = TipObrazec.Faktura
        Dim PrikKolicOVred As PrikaziSto = PrikaziSto.Kolicina, GrupPo As GrupirajPo = GrupirajPo.PoNisto
        Dim LoadingDate As String = ""
        Dim sKontrBr As String = "N"
        If chKontrBr.Checked Then sKontrBr = "D"

        If TekParam.FirmaRPT = "SWL" Then LoadingDate = txtLoadingDate.Value.ToString("dd.MM.yyyy")

        ' Output to "E" always produces a single copy, whatever copy count was entered.
        If KadeIzv = "E" Then KopiiDok = 1

        ' Counts the range inclusively: 100 to 104 gives 5, and an empty "to" field gives 1. If
        ' "to" is below "from", Vkupno is zero or less and the loop below prints nothing.
        If txtBrDokDo.Text.Trim = "" Then Vkupno = 1 Else Vkupno = Konv.TxtVoInt(txtBrDokDo.Text.Trim) - Konv.TxtVoInt(txtBrDok.Text.Trim) + 1

        Dim DaliPointpekaKonvStavka As Boolean
        ' Passed to both print calls; it is True only when more than one number is printed.
        If Vkupno > 1 Then DaliPointpekaKonvStavka = True Else DaliPointpekaKonvStavka = False

        Dim PrasajZaBr As Boolean = True
        ' From 50 documents up (for example 100 to 149), the user must confirm, with No as the
        ' default answer. Declining skips the whole print.
        If Vkupno >= 50 Then PrasajZaBr = Msg.Norrelor("p-brdok", DaNe.Ne)

        ' Language codes: "E" by default, "R", "S" or "M" for the other buttons.
        If optRus.Checked = aj Then
            KojJazik = "R"

        ElseIf optSrp.Checked = aj Then
            KojJazik = "S"

        ElseIf optMak.Checked = aj Then
            KojJazik = "M"
        End If

        ' The date goes out only when chPecDat is checked. Otherwise an empty string is passed.
        If chPecDat.Checked = aj Then
            sDatumKalk = Konv.DateTimeVoDat(txtDat.Value.ToString)
        End If

        ' The first checked option wins. optFakt matches no branch here, so it keeps the Faktura
        ' default. The customs-number packing list prints a packing list grouped by customs
        ' number.
        If optIzjava.Checked = aj Then
            sTipDokDevFra = TipObrazec.Izjava
        ElseIf optPakL.Checked = aj Then
            sTipDokDevFra = TipObrazec.PakingLista
        ElseIf optPakLCarBr.Checked = aj Then
            sTipDokDevFra = TipObrazec.PakingLista
            GrupPo = GrupirajPo.PoCarinskiBroj
        ElseIf optQualCert.Checked = aj Then
            sTipDokDevFra = TipObrazec.QualCertif
        ElseIf optConfStat.Checked = aj Then
            sTipDokDevFra = TipObrazec.ConfirmStatement
        ElseIf optDekl.Checked = aj Then
            sTipDokDevFra = TipObrazec.Deklaracija
        ElseIf optSpecif.Checked = aj Then
            sTipDokDevFra = TipObrazec.Specifikacija
        End If

        ' The price basis defaults to quantity. This covers optKolicina, and also the "PF" form,
        ' where none of these buttons exist.
        If optBTezina.Checked = aj Then
            PrikKolicOVred = PrikaziSto.BTezina
        ElseIf optNTezina.Checked = aj Then
            PrikKolicOVred = PrikaziSto.NTezina
        ElseIf optKomPak.Checked = aj Then
            PrikKolicOVred = PrikaziSto.KomPakuv
        ElseIf optTransPak.Checked = aj Then
            PrikKolicOVred = PrikaziSto.TranspPakuv
        End If

        ' Used only on the "PF" path. With the value box unchecked, the pro-forma prints as
        ' IspratnicaBezVrednost.
        Dim KakoIspratnica As TipObrazec = TipObrazec.Faktura
        If sFraKalk = "PF" AndAlso chPrikVredn.Checked = False Then
            KakoIspratnica = TipObrazec.IspratnicaBezVrednost
        End If
        Dim iDaliStil As DaNe = DaNe.Ne
        ' The style question is asked only when the Fakt_Stil setting is "D". Otherwise Ne is
        ' passed.
        If bFakt_Stil = "D" Then iDaliStil = PrasajDaliPoStilovi()

        If PrasajZaBr Then

            For i As Integer = 0 To Vkupno - 1

                ' The number is computed from the "from" field plus the offset and converted
                ' implicitly to a string for the print calls.
                sBrDok = Konv.TxtVoInt(txtBrDok.Text.Trim) + i

                If sFraKalk = "F" Then
                    ' Each copy is a separate call that passes 1 as its own count, so KopiiDok 3
                    ' prints the same number three times. A count of 0 prints nothing.
                    For ii As Integer = 0 To KopiiDok - 1
                        Call IzvMater.DevFra(KadeIzv, txtOrgEd.Text.Trim, sBrDok, sTipDokDevFra, DaliPointpekaKonvStavka, 1, KojJazik, txtSifraDok.Text, sDatumKalk, PrikKolicOVred, GrupPo, iDaliStil, LoadingDate, sKontrBr)
                    Next
                Else
                    For ii As Integer = 0 To KopiiDok - 1
                        Call IzvMater.DevProFakt(KadeIzv, txtOrgEd.Text.Trim, sBrDok, KakoIspratnica, DaliPointpekaKonvStavka, 1, KojJazik, txtSifraNar.Text, iDaliStil)
                    Next
                End If

                ' Interruption is checked only after all copies of a number are done, so a run
                ' stops between numbers, never between copies.
                If SakaPrekin() Then Exit For

            Next

        End If

    End Sub

    ''' <summary>
    ''' F12 fills the "from" number with a lookup. This needs the org unit plus the document code
    ''' ("F") or order code ("PF"); otherwise nothing happens.
    ''' </summary>
    Private Sub txtBrDok_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBrDok.KeyDown
        If e.KeyCode = Keys.F12 Then
            If txtOrgEd.Text.Trim <> "" Then
                If sFraKalk = "F" AndAlso txtSifraDok.Text.Trim <> "" Then
                    txtBrDok.Text = UnvPreglBrDok.PreglBrDok(txtOrgEd.Text, txtSifraDok.Text)
                ElseIf sFraKalk = "PF" AndAlso txtSifraNar.Text.Trim <> "" Then
                    txtBrDok.Text = UnvPreglBrDok.PreglBrNar(txtOrgEd.Text, txtSifraNar.Text)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same F12 lookup as txtBrDok_KeyDown, but it fills the "to" field of the range.
    ''' </summary>
    Private Sub txtBrDokDo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBrDokDo.KeyDown
        If e.KeyCode = Keys.F12 Then
            If txtOrgEd.Text.Trim <> "" Then
                If sFraKalk = "F" AndAlso txtSifraDok.Text.Trim <> "" Then
                    txtBrDokDo.Text = UnvPreglBrDok.PreglBrDok(txtOrgEd.Text, txtSifraDok.Text)
                ElseIf sFraKalk = "PF" AndAlso txtSifraNar.Text.Trim <> "" Then
                    txtBrDokDo.Text = UnvPreglBrDok.PreglBrNar(txtOrgEd.Text, txtSifraNar.Text)
                End If
            End If
        End If


    End Sub


    ''' <summary>
    ''' Loads the order type and checks chPrikVredn unless its DaliVredn is "N". If the code is
    ''' empty or not found, the checkbox keeps its current state.
    ''' </summary>
    Private Sub txtSifraNar_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtSifraNar.Validated
        Dim MasterTipN As BazaTipNar
        If txtSifraNar.Text <> "" Then
            MasterTipN = New BazaTipNar
            If MasterTipN.Podigni(txtSifraNar.Text, PodigniOpcii.Postoecki) Then
                If MasterTipN.DaliVredn = "N" Then chPrikVredn.Checked = False Else chPrikVredn.Checked = True
            End If
        End If
    End Sub

    Public Property FraKalk() As String
        Get
            Return sFraKalk
        End Get
        Set(ByVal Value As String)
            sFraKalk = Value
        End Set
    End Property

    ''' <summary>
    ''' Menu keys passed to the base form for the left-hand menu.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-pregart", "a-pregkomint", "a-kartart", "a-kartkup", "a-analmatdok"}
    End Function

    ''' <summary>
    ''' Only for SWL: the control-number checkbox is visible while the plain packing list is
    ''' selected and hidden for any other document option.
    ''' </summary>
    Private Sub optPakL_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optPakL.CheckedChanged
        If TekParam.FirmaRPT = "SWL" Then
            If optPakL.Checked = True Then
                lblKontrBr.Visible = True
                chKontrBr.Visible = True
            Else
                lblKontrBr.Visible = False
                chKontrBr.Visible = False
            End If
        End If
    End Sub
End Class
