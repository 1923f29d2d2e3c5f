' Builds a filter form for reviewing documents tied to a project code and opens dialogs that
' create new documents from it. NacrtajEkran lays out two panels: view mode, project, date range
' and action buttons on the left; org units, article range, group filters and one checkbox per
' document type on the right. DrugoLoad fills defaults, and IzvrsiPrikaz collects every filter
' into one IzvProekt.PreglDokProekt call. The document-type checkboxes carry their GrDokStru in
' Tag, which TekSelektiranaOpcija reads back to build comma-separated code lists. Both buttons
' show a modal dialog, read its fields after it closes, then pass them to
' IzvPreglProekt.VikniNadvRutina.
Imports WTrgP.modPrv
Imports WTrgP.VoBaza
Imports WTrgP.DatVre
Imports WTrgP.Ekran
Imports WTrgP.UnvMakKodnaStr
Imports WTrgP.BazaTenokGrDok

Partial Class PodgSledProekt

    ''' <summary>
    ''' Calls the base constructor before InitializeComponent, so base setup runs before the
    ''' designer controls exist.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        InitializeComponent()

    End Sub

    Protected Overrides Function ImeInterno() As String
        ' The internal name joins the current ImeNaUserot value with a fixed suffix, so each
        ' ImeNaUserot value gets its own name.
        Return ImeNaUserot & "ProdVozilaCD"
    End Function
    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function
    Protected Overrides Function PregledKadeDef() As String
        Return "G"
    End Function

    Protected Overrides Sub NacrtajEkran()
        ' Sets the error provider's container to this form before any field is added.
        GreskaProv.ContainerControl = Me

        ' Everything from here to DefContainer is order-dependent: each DodPole call places its
        ' control below the previous one in the container or group currently open.
        OpstiPodatociForma("meni-prom_art", 550, fontTekNum, 9, 880)

        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovGroupRadio(grboxIzv, pnlLev, "p-prik")

        DodPoleRadio("m-dok", optPoDokumenti)
        DodPoleRadio("meni-art", optPoArtikli)
        ZavrsiGroupRadio(190)

        NovBezGroup()

        DodPoleOpisMe("proekt", 7, lblBrProekt, txtProekt, lblImeBrProekt, 15)

        NadoluTekMe(0.5)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        DodPoleMe("prazen", 10, lblch, chSite)

        DodPoleMe("datum", 8, lblNaDat, txtNaDat)

        NadoluTekMe(2)
        DodButtonMe("prazen", 20, btnNov)
        btnNov.BackColor = ObrOpst.BojaPozadinaObr
        btnNov.Height = btnNov.Height * 2
        btnNov.Text = resTek.GetStrRob("nov-dokument")

        ' The second button is added only when ProektPoz is "D"; otherwise btnSituacija is never
        ' placed by this layout.
        If ProektPoz = "D" Then
            NadoluTekMe(2)
            DodButtonMe("prazen", 20, btnSituacija)
            btnSituacija.BackColor = ObrOpst.BojaPozadinaObr
            btnSituacija.Height = btnSituacija.Height * 2
            btnSituacija.Text = resTek.GetStrRob("form-situacija")
        End If

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)

        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        NadoluTekMe(1)
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)

        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)

        DodPoleOpisMe(NajdiOpcImeMaska("Grupa"), 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)

        ZavrsiNovBezGroup()

        NovGroupCheckBox(grboxOsn, pnlDesen, "m-dok")
        ' The document checkboxes must be added before ZavrsiGroupCheckBox so they belong to
        ' grboxOsn, whose Controls collection DokumentiVidlivi and TekSelektiranaOpcija walk.
        NacrtajMozniDokumenti("Proekti")

        ZavrsiGroupCheckBox(360)

        DefContainer()

    End Sub
    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = optPoDokumenti

        ' Default group code for org units; VidiKoiOE uses it only while txtOrgEd is empty.
        txtGOrgEd.Text = "M+P+K"

        chSite.Text = resTek.GetStrRob("p-check")
        chSoDanok.Text = resTek.GetStrRob("mp-So_danok")
        chSoDanok.Checked = True

        ' Start date becomes the first day of today's year; if this changes the value,
        ' txtOd_ValueChanged also unchecks chSite.
        txtOd.Value = PrvDatumGod(System.DateTime.Today)

        optPoDokumenti.Checked = True

        ' Applies visibility after the default option is set, matching what opt_CheckedChanged
        ' does on later changes.
        IntelliCheck()

    End Sub

    Protected Overrides Sub NaknPoPotv()

    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function
    Protected Overrides Sub IzvrsiPrikaz()

        Dim ImeIzv As String = ""
        Dim PoGrupiSif As DaNe = DaNe.Da

        Dim OrgEd As String
        Dim KoiOe As String

        ' Fills OrgEd or KoiOe, never both, from the two org-unit fields.
        VidiKoiOE(OrgEd, KoiOe)

        Dim SiteP As Boolean = chSite.Checked
        Dim PoPromWsoUlaz As Boolean
        Dim PoDok As Boolean = False
        Dim PoArtikal As Boolean = False

        ' These two filters are fixed here: PoPromWsoUlaz is always False and RekomandNAbav always
        ' empty.
        PoPromWsoUlaz = False

        Dim RekomandNAbav As String = ""

        If optPoDokumenti.Checked Then
            PoDok = True
        ElseIf optPoArtikli.Checked Then
            PoArtikal = True
        End If

        Dim ListaDok As String = ""
        Dim ListaNar As String = ""
        ' With optSiteDok checked, both lists stay empty strings; otherwise StiklDok returns lists
        ' that start with "-999".
        If Not optSiteDok.Checked Then
            StiklDok(ListaDok, ListaNar)
        End If

        IzvProekt.PreglDokProekt("G", SiteP, txtOd.Value, txtDo.Value, OrgEd, KoiOe, txtProekt.Text.Trim, PoPromWsoUlaz, PoDok, PoArtikal, txtArtOd.Text, txtArtDo.Text, txtKom.Text, txtGr.Text, txtPodg.Text, RekomandNAbav, ListaDok, ListaNar)


    End Sub
    ''' <summary>
    ''' A single org unit in txtOrgEd takes priority; only when it is empty is the group in
    ''' txtGOrgEd loaded through BazaGrOrg, and KoiOe gets its unit list. If the group fails to load
    ''' or both fields are empty, both outputs stay empty.
    ''' </summary>
    Private Sub VidiKoiOE(ByRef OrgEd As String, ByRef KoiOe As String)

        OrgEd = ""
        KoiOe = ""
        Dim wErr As Greski

        If txtOrgEd.Text.Trim <> "" Then
            OrgEd = txtOrgEd.Text.Trim
            KoiOe = ""
        ElseIf txtGOrgEd.Text.Trim <> "" Then
            Dim GrOe As New BazaGrOrg
            With GrOe
                If .Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, wErr) Then
                    KoiOe = .DajNizaOrgEd
                End If
            End With
            OrgEd = ""
        End If

    End Sub
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        ' Editing either date unchecks chSite, so the dates typed are the ones applied.
        chSite.Checked = False
    End Sub
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated

        ' txtOrgEd and txtGOrgEd are kept mutually exclusive: filling one clears the other and its
        ' label.
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            lblGImeOrgEd.Text = ""
        End If

    End Sub
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated

        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
            lblImeOrgEd.Text = ""
        End If

    End Sub

    Private Sub txtArtOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtArtOd.Validated
        ' Fills an empty end article from the start, e.g. start "100" with an empty end gives the
        ' range 100 to 100.
        If txtArtDo.Text = "" Then
            txtArtDo.Text = txtArtOd.Text
        End If
    End Sub

    Private Sub opt_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPoArtikli.CheckedChanged, optPoDokumenti.CheckedChanged
        IntelliCheck()
    End Sub
    ''' <summary>
    ''' Both view options currently show the date group; the option chosen does not change
    ''' visibility.
    ''' </summary>
    Private Sub IntelliCheck()

        GrupaDatVisible(True)

    End Sub
    Private Sub ZalDatVisible(ByVal wVisible As Boolean)
        lblNaDat.Visible = wVisible
        txtNaDat.Visible = wVisible
    End Sub
    Private Sub GrupaDatVisible(ByVal wVisible As Boolean)
        lblOd.Visible = wVisible
        txtOd.Visible = wVisible
        txtDo.Visible = wVisible
        lblch.Visible = wVisible
        chSite.Visible = wVisible
    End Sub
    Private Sub btnNov_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNov.Click
        NovDokument()
    End Sub
    Private Sub NovDokument()

        ' ShowDialog blocks, so every field read below reflects what was entered when the dialog
        ' closed.
        Dim Prasupat As New NorrelorProektPodatoci("a-qwe", Me.txtProekt.Text.Trim, "1", modPrv.resTek.GetStrRob("vnes-na-nov-dok"))
        Prasupat.ShowDialog()

        Dim VnesProekt As String = Prasupat.txtProekt.Text.Trim
        ' An empty project aborts after disposing the dialog; an empty org unit below only warns
        ' and continues.
        If VnesProekt = "" Then
            MsgBox("Ne e vnesen proekt")
            Prasupat.Dispose()
            Exit Sub
        End If

        Dim VnesOEd As String = Prasupat.txtSifOe.Text.Trim
        If VnesOEd = "" Then
            MsgBox("Ne e vnesena org.edinica")
        End If

        Dim VnesKup As String = BazaProekt.Sifra_Kup_Daj(VnesProekt)

        If Prasupat.Izbra Then

            Dim DokNar As GrDokStru = Prasupat.DokNarIzbran
            Dim KoiSifVid As String = "1"
            Dim VrstaDokument As String = "N" 'ne e dok
            Dim tt As String = ""

            ' Without ImaPodatok nothing is created. Otherwise the selected type supplies the
            ' code, and Dok_Ili_Nar "D" maps to "F", anything else to "N", before the call with
            ' today's date.
            If DokNar.ImaPodatok Then
                KoiSifVid = DokNar.Sifra_DokNar.ToString
                If DokNar.Dok_Ili_Nar = "D" Then
                    VrstaDokument = "F"
                Else
                    VrstaDokument = "N"
                End If

                tt = DokNar.VidDokStr

                IzvPreglProekt.VikniNadvRutina("NovDok", VnesOEd, KoiSifVid, "", VrstaDokument, VnesProekt, VnesKup, tt, Date.Today, True)
            Else
                MsgBox("Nepoznata opcija")
            End If


        End If

        ' Disposes the dialog on every path that reaches here; the early exit disposes it
        ' separately.
        Prasupat.Dispose()

    End Sub
    Private Sub NacrtajMozniDokumenti(ByVal wGrDok As String)

        ' The "all" checkbox is added first, and every loop over grboxOsn skips it by reference.
        DodPoleCheckBox("site", optSiteDok)

        Dim DokNar() As GrDokStru
        Dim Sifra As String

        ' No type checkboxes are added if DajSGrDok returns False or yields Nothing.
        If DajSGrDok(wGrDok, DokNar) Then
            If Not DokNar Is Nothing Then

                Dim MaxI As Integer = UBound(DokNar)
                Dim i As Integer

                For i = 0 To MaxI
                    With DokNar(i)
                        Dim chk As New OpstCheckBox
                        ' Each caption key is PrefixNeKod plus the cleaned title, and Tag keeps
                        ' the whole GrDokStru for TekSelektiranaOpcija.
                        Sifra = CistoKonv(DokNar(i).NaslovDokNar)
                        DodPoleCheckBox(PrefixNeKod & Sifra, chk)
                        chk.Tag = DokNar(i)
                        chk.Checked = True
                    End With
                Next

            End If
        End If

        ' Checking "all" at the end fires optSiteDok_CheckedChanged if the state changes, which
        ' disables the type checkboxes and keeps them checked.
        optSiteDok.Checked = True

    End Sub
    Private Sub optSiteDok_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optSiteDok.CheckedChanged
        DokumentiVidlivi(Not optSiteDok.Checked)
    End Sub
    Private Sub DokumentiVidlivi(ByVal wVidliv As Boolean)

        Dim ctrl As Control
        ' Every type checkbox is enabled only while "all" is unchecked and is re-checked either
        ' way, so switching "all" off starts with every type selected.
        For Each ctrl In grboxOsn.Controls
            If Not ctrl Is optSiteDok Then
                If TypeOf ctrl Is OpstCheckBox Then
                    CType(ctrl, OpstCheckBox).Enabled = wVidliv
                    CType(ctrl, OpstCheckBox).Checked = True
                End If
            End If
        Next

    End Sub
    Private Sub StiklDok(ByRef wListaDok As String, ByRef wListaNar As String)

        ' Seeding with "-999" keeps each list non-empty. With types 5 and 7 checked as "D" and
        ' none otherwise, ListaDok becomes "-999,5,7" and ListaNar stays "-999".
        wListaDok = "-999"
        wListaNar = "-999"

        TekSelektiranaOpcija(wListaDok, wListaNar)

    End Sub
    Private Sub TekSelektiranaOpcija(ByRef wListaDok As String, ByRef wListaNar As String)

        Dim ctrl As Control
        Dim GrDok As GrDokStru

        For Each ctrl In grboxOsn.Controls
            If TypeOf ctrl Is OpstCheckBox Then
                With CType(ctrl, OpstCheckBox)
                    If Not ctrl Is optSiteDok Then
                        If .Checked Then
                            GrDok = CType(.Tag, GrDokStru)
                            ' The GrDokStru from Tag decides the list: Dok_Ili_Nar "D" goes to
                            ' wListaDok, any other value to wListaNar.
                            If GrDok.Dok_Ili_Nar = "D" Then
                                DodajVoNiza(wListaDok, GrDok.Sifra_DokNar.ToString)
                            Else
                                DodajVoNiza(wListaNar, GrDok.Sifra_DokNar.ToString)
                            End If
                        End If
                    End If
                End With
            End If
        Next

    End Sub
    ''' <summary>
    ''' Adds a comma only when the list already has content, e.g. "" plus "3" gives "3", then plus
    ''' "8" gives "3,8".
    ''' </summary>
    Private Sub DodajVoNiza(ByRef wLista As String, ByVal wToken As String)
        If wLista <> "" Then
            wLista = wLista & ","
        End If
        wLista = wLista & wToken
    End Sub

    Private Sub btnSituacija_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSituacija.Click
        FormSituacija()
    End Sub
    Private Sub FormSituacija()
        ' Follows the same dialog flow as NovDokument, but the type code and calculation kind are
        ' fixed, and the end date and chSite flag come from the dialog.
        Dim Prasupat As New NorrelorProektSituacija("a-qwe", Me.txtProekt.Text.Trim, "1", modPrv.resTek.GetStrRob("form-situacija"))
        Prasupat.ShowDialog()

        Dim VnesProekt As String = Prasupat.txtProekt.Text.Trim
        If VnesProekt = "" Then
            MsgBox("Ne e vnesen proekt")
            Prasupat.Dispose()
            Exit Sub
        End If

        Dim VnesOEd As String = Prasupat.txtSifOe.Text.Trim
        If VnesOEd = "" Then
            MsgBox("Ne e vnesena org.edinica")
        End If

        Dim VnesKup As String = BazaProekt.Sifra_Kup_Daj(VnesProekt)

        ' Read before the Izbra check, but used only when Izbra is True.
        Dim DoDat As System.DateTime = Prasupat.txtDo.Value
        Dim PoSite As Boolean = Prasupat.chSite.Checked

        If Prasupat.Izbra Then

            Dim KoiSifVid As String = "230"
            Dim VrstaDokument As String = "N" 'ne e dok
            Dim TipKalk As String = "S"

            IzvPreglProekt.VikniNadvRutina("FormSit", VnesOEd, KoiSifVid, "", VrstaDokument, VnesProekt, VnesKup, TipKalk, DoDat, PoSite)
        Else
            MsgBox("Nepoznata opcija")
        End If

        Prasupat.Dispose()

    End Sub


End Class
