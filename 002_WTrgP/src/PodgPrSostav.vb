''' <summary>
''' A report-parameter form whose fields, defaults, checks and final report call all depend on the
''' kind string in sKojIzv. The kinds handled by name are "S", "PFT", "NormGOrgEd" and "Z"; other
''' values fall into the else branches. NacrtajEkran lays out fields for the kind, DrugoLoad sets
''' captions, defaults and offsets, and DrugoLoadPoUserPref hides both price-source checkboxes when
''' the user lacks the NabavniCeni privilege. IzvrsiPrikaz turns control states into DaNe and enum
''' flags and calls one IzvMatic or IzvMater routine. Event handlers keep the org-unit and
''' org-unit-group fields exclusive, and the two price-source checkboxes exclusive.
''' </summary>
Public Class PodgPrSostav

    ''' <summary>
    ''' Kind selector, empty until KojIzv is assigned; an empty or unknown value gets the
    ''' optimal-stock title and report call but no left menu.
    ''' </summary>
    Dim sKojIzv As String = ""
    ''' <summary>
    ''' Read once when the form is created and trimmed; compared with one firm code to drop the
    ''' second price checkbox and to pass the fixed-cost code to the composition report.
    ''' </summary>
    Private KojaFirma As String = TekParam.KojaFirma.Trim()

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeInterno() As String
        ' Joins user name, kind and a fixed suffix, so each user and kind get a distinct name,
        ' e.g. kind "PFT" gives ImeNaUserot followed by "PFTPrSostav".
        Return ImeNaUserot & sKojIzv & "PrSostav"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        ' "Z", empty and any unlisted kind all take the optimal-stock title.
        If sKojIzv = "S" Then
            Return "PREGLED NA SOSTAVNICI"
        ElseIf sKojIzv = "NormGOrgEd" Then
            Return "PREGLED NA NORMATIVI PO GRUPI NA ORG. EDINICI"
        ElseIf sKojIzv = "PFT" Then
            Return "PREGLED NA FIKSNI TRO[OCI ZA PERIOD"
        Else
            Return "PREGLED NA OPTIMALNA ZALIHA PO ORG. EDINICI"
        End If
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-art", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        ' "S" and "NormGOrgEd" put the org fields in a group box, and "NormGOrgEd" places the
        ' group field before the org unit.
        If sKojIzv = "S" OrElse sKojIzv = "NormGOrgEd" Then
            NovGroup(grboxOrg, pnlLev, "prazen")
            If sKojIzv = "S" Then
                DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            Else
                DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
                DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            End If
            ZavrsiGroup(400)
        Else
            ' Other kinds get both org fields ungrouped; "PFT" adds document-number and date
            ' ranges plus the all-dates checkbox, the rest a supplier field.
            NovBezGroup()
            NadoluTekMe(0.01)
            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
            If sKojIzv = "PFT" Then
                DodPoleMe("m-brdok", 5, lblBrDok, txtBrDok)
                DodPoleMeDesnoTxt(1, 5, lblBrDok, txtBrDokDo)
                DodPoleMe("m-datdok", 8, lblOd, txtOd)
                DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
                DodPoleMe("prazen", 9, lblch, chSite)
            Else
                DodPoleOpisMe("m-dobavuvac", 6, lblDob, txtDob, lblImeDob, 10)
            End If
            ZavrsiNovBezGroup()
        End If

        NovGroup(grboxLev, pnlLev, "prazen")
        DodPoleOpis("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
        DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
        ' The raw-material range is offered only for the two kinds whose reports take it.
        If sKojIzv = "S" OrElse sKojIzv = "NormGOrgEd" Then
            DodPoleOpis("p-surov_od", 6, lblSur, txtSurOd, lblImeSur, 10)
            DodPoleOpis("p-surov_do", 6, lblSurDo, txtSurDo, lblImeSurDo, 10)
        End If
        ZavrsiGroup(400)

        NovBezGroup()
        ' "S", "PFT" and unknown kinds get the fixed-cost code field; "Z" and "NormGOrgEd" get the
        ' sort list, and "NormGOrgEd" also gets the raw-material and price checkboxes.
        If sKojIzv <> "Z" AndAlso sKojIzv <> "NormGOrgEd" Then
            DodPoleMe("p-fixtros_posema", 5, lblFixTros, txtFixTros)
            If sKojIzv = "S" Then
                DodPoleMe("prazen", 15, lblPrikCeni, chPrikCeni)
                DodPoleMe("prazen", 15, lblNabC, chNabCeni)
                ' For this one firm code the second price-source checkbox is never placed.
                If KojaFirma <> "CALNOREL" Then
                    DodPoleMe("prazen", 15, lblNNabC, chNNabCeni)
                End If
                DodPoleMe("prazen", 15, lblSoDanok, chSoDanok)
            End If
        Else
            If sKojIzv = "NormGOrgEd" Then
                DodPoleMe("prazen", 15, lblPrikSur, chPrikSur)
                DodPoleMe("prazen", 15, lblPrikCeni, chPrikCeni)
            End If
            DodPoleMe("p-podr", 10, lblPodr, lstPodr)
        End If
        ZavrsiNovBezGroup()

        ' Radio groups exist only for "PFT" and "Z"; other kinds keep the radios' defaults unseen.
        If sKojIzv = "PFT" Then
            NovGroupRadio(grboxOpt, pnlLev, "p-prikaz_po")
            DodPoleRadio("p-art", optpoArt)
            DodPoleRadio("p-rabnal", optPoRabNal)
            DodPoleCheckBox("p-stavki", chStavki)
            ZavrsiGroupRadio(190)
        ElseIf sKojIzv = "Z" Then
            NovGroupRadio(grboxKojaZal, pnlLev, "p-prikaz_po")
            DodPoleRadio("p-katart", optKatArt)
            DodPoleRadio("p-optzaloe", optOptZalOe)
            DodPoleRadio("p-dozv", optCrossTab)
            DodPoleCheckBox("vkl-art-so-zal", chArtOdSifr)
            DodPoleRadio("p-samo_nedozv", optSamoNedoz)
            ZavrsiGroupRadio(190)
        End If

        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    ''' <summary>
    ''' Sets captions and defaults on every control whatever the kind, so IzvrsiPrikaz always reads
    ''' defined states even for controls not placed.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        If sKojIzv <> "NormGOrgEd" Then
            Me.ActiveControl = txtOrgEd
        Else
            ' For "NormGOrgEd" prices start unchecked, so the org-unit field starts hidden;
            ' chPrikCeni_CheckedChanged shows it again only when prices are wanted.
            Me.ActiveControl = txtGOrgEd
            lblOrgEd.Visible = False
            txtOrgEd.Visible = False
        End If
        chNabCeni.Text = resTek.GetStrRob("tekcena")
        ' Checking this fires chNabCeni_CheckedChanged, which unchecks the other price source, so
        ' the default price is Kataloska.
        chNabCeni.Checked = True
        chNNabCeni.Text = resTek.GetStrRob("p-pros_nab")

        'pomestuvanje na separatnite prikazi na lagerot za pomesno
        With chNabCeni
            .Left = .Left + 15
        End With
        With chNNabCeni
            .Left = .Left + 15
        End With
        chPrikCeni.Text = resTek.GetStrRob("p-prik_cena")
        ' For "NormGOrgEd" prices stay off, matching the hidden org-unit field above; for other
        ' kinds the checked default makes PokCena Da.
        If sKojIzv = "NormGOrgEd" Then
            chPrikCeni.Checked = False
        Else
            chPrikCeni.Checked = True
        End If

        chSoDanok.Text = resTek.GetStrRob("mp-So_danok")
        chSoDanok.Checked = True
        With chSoDanok
            .Left = .Left + 15
        End With

        chSite.Checked = True
        chSite.Text = resTek.GetStrRob("p-check")
        ' "PFT" defaults to grouping by article, leaving PrikBrOst at Da.
        optpoArt.Checked = True
        With optCrossTab
            Dim s As String = LCase(resTek.GetStrRob("meni-art"))
            .Text &= " " & s
        End With
        With grboxOpt
            .Top = .Top - 230
        End With
        ' txtOd_ValueChanged unchecks chSite, and chSite was checked a few lines above; it is
        ' checked again after this assignment so the all-dates default is kept.
        txtOd.Value = DatVre.PrvDatumGod(Now)
        chSite.Checked = True
        chStavki.Checked = True
        ' Default option, which IzvrsiPrikaz maps to OptZal Ne.
        optOptZalOe.Checked = True

        With lstPodr '1 separator
            .Height = (.Height + 5)
        End With

        With grboxKojaZal
            .Top = .Top - 150
        End With

        chPrikSur.Text = resTek.GetStrRob("p-prik_sur")
        chPrikSur.Checked = True
        ' Starts hidden; the org-unit and cross-tab handlers reveal it only when cross-tab is
        ' chosen and an org unit is entered.
        chArtOdSifr.Visible = False
        With chArtOdSifr
            .Left = .Left + 10
        End With

        ' Fills the sort list before controls receive their fixed names.
        PopolniListi()
        IminjataPostavi()

        ' For one PosebniMaski setting, the composition report preselects screen output.
        If TekParam.PosebniMaski = PosebniMaskiMozni.Selviria AndAlso sKojIzv = "S" Then
            btnEkran.Checked = True
        End If
    End Sub

    Protected Overrides Sub DrugoLoadPoUserPref()
        ' Unchecking as well as hiding matters: IzvrsiPrikaz reads Checked regardless of
        ' visibility, so with both off Cena stays Osnovna.
        If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
            chNabCeni.Checked = False
            chNabCeni.Visible = False
            chNNabCeni.Checked = False
            chNNabCeni.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Gives each listed parameter control a fixed short Name independent of its designer field
    ''' name.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtBrDok.Name = "tBrDok"
        txtBrDokDo.Name = "tBrDokDo"
        txtFixTros.Name = "tFixTros"
        optpoArt.Name = "oPoArt"
        optPoRabNal.Name = "oPoRabnal"
        chNabCeni.Name = "cNabCeni"
        chStavki.Name = "cStavki"
        lstPodr.Name = "olbPodr"
        optKatArt.Name = "oKatArt"
        optOptZalOe.Name = "oOptZalOe"
        optCrossTab.Name = "oCrossTab"
        optSamoNedoz.Name = "oSamoNedoz"
        chPrikCeni.Name = "cPrikCeni"
        chSoDanok.Name = "cSoDAnok"
        chPrikSur.Name = "cPrikSur"
        txtDob.Name = "tDob"
        chNNabCeni.Name = "cNNabCeni"
    End Sub
    Private Sub PopolniListi()
        ' Index 0 is by code and index 1 by name; IzvrsiPrikaz maps position 1 to PoIme.
        Dim al As New ArrayList

        lstPodr.Font = New Font(TekProm.fontTekNum, 9)
        With al
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), "artikli"))
            .Add(New ArrListBox(resTek.GetStrRob("Ime"), "ime"))
        End With

        With lstPodr
            .DataSource = al
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub
    'overaided me se tia tobozna statici
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.8)
    End Function
    Protected Overrides Sub NaknPoPotv()
        ' After a confirmation, focus returns to the same first field DrugoLoad chose for the
        ' kind.
        If sKojIzv <> "NormGOrgEd" Then
            Me.ActiveControl = txtOrgEd
        Else
            Me.ActiveControl = txtGOrgEd
        End If
    End Sub
    Protected Overrides Sub IzvrsiPrikaz()
        ' Ima is always True, so each "= Ima" test is a plain checked test.
        Dim Ima As Boolean = True
        Dim Cena As KojaCena = KojaCena.Osnovna
        Dim PokCena As DaNe = DaNe.Ne
        Dim PrikBrOst As DaNe = DaNe.Da
        Dim FixTros As String = ""
        Dim PrikOd As String = ""
        Dim PrikDo As String = ""
        Dim prikSoDanok As DaNe = DaNe.Da
        Dim artPoIme As PodreduvanjeArtikli = PodreduvanjeArtikli.PoSifra
        Dim OptZal As DaNe = DaNe.Da
        Dim PrikNeopStav As DaNe = DaNe.Da
        Dim bCrossTab As DaNe = DaNe.Ne
        Dim bSamoNedoz As DaNe = DaNe.Ne
        Dim PrikSur As DaNe = DaNe.Da
        Dim prikaziArt As DaNe = DaNe.Ne
        ' FixTros feeds only the composition report, and is filled only for this firm code;
        ' elsewhere it stays empty.
        If KojaFirma = "CALNOREL" Then
            FixTros = txtFixTros.Text.Trim()
        End If
        ' If both price checkboxes were set, the first would win; with neither set, Cena stays
        ' Osnovna.
        If chNabCeni.Checked = Ima Then
            Cena = KojaCena.Kataloska
        ElseIf chNNabCeni.Checked = Ima Then
            Cena = KojaCena.NNabCena
        End If
        If chPrikCeni.Checked = Ima Then
            PokCena = DaNe.Da
        End If
        ' Grouping by work order sends PrikBrOst Ne; grouping by article keeps Da.
        If optPoRabNal.Checked = Ima Then
            PrikBrOst = DaNe.Ne
        End If
        If optCrossTab.Checked = Ima Then
            bCrossTab = DaNe.Da
        End If

        If optSamoNedoz.Checked = Ima Then bSamoNedoz = DaNe.Da
        If chSoDanok.Checked = False Then
            prikSoDanok = DaNe.Ne
        End If
        If chStavki.Checked = False Then
            PrikNeopStav = DaNe.Ne
        End If

        ' With all dates checked, PrikOd and PrikDo stay empty, so the report receives no date
        ' bounds.
        If chSite.Checked = False Then
            PrikOd = Konv.ObjVoStr(txtOd.Value)
            PrikDo = Konv.ObjVoStr(txtDo.Value)
        End If
        If lstPodr.TopIndex = 1 Then
            artPoIme = PodreduvanjeArtikli.PoIme
        End If
        ' Inverted mapping: choosing per-org-unit optimal stock sends Ne, any other option leaves
        ' Da.
        If optOptZalOe.Checked = Ima Then
            OptZal = DaNe.Ne
        End If

        If chPrikSur.Checked = False Then
            PrikSur = DaNe.Ne
        End If

        If chArtOdSifr.Checked = Ima Then prikaziArt = DaNe.Da

        If sKojIzv = "S" Then
            IzvMatic.Sostav(KadeIzv, txtArtOd.Text, txtArtDo.Text, txtOrgEd.Text, Cena, FixTros, PokCena, prikSoDanok, txtSurOd.Text, txtSurDo.Text)
        ElseIf sKojIzv = "PFT" Then
            ' "PFT" refuses to run without a fixed-cost code, showing a message and returning
            ' before any report call.
            If txtFixTros.Text = "" Then
                Msg.Por("VnSifTros")
                Return
            Else
                IzvMater.PregFixTros(KadeIzv, txtArtOd.Text, txtArtDo.Text, txtOrgEd.Text, txtGOrgEd.Text, txtFixTros.Text.Trim(), PrikOd, PrikDo, txtBrDok.Text, txtBrDokDo.Text, PrikBrOst, PrikNeopStav)
            End If
        ElseIf sKojIzv = "NormGOrgEd" Then
            ' Prices for "NormGOrgEd" need an org unit; without one a message is shown and nothing
            ' runs.
            If chPrikCeni.Checked = Ima Then
                If txtOrgEd.Text = "" Then
                    Msg.Por("VnOrgEd")
                    Return
                End If
            End If
            IzvMatic.PreglNormGOrgEd(KadeIzv, txtGOrgEd.Text, txtArtOd.Text, txtArtDo.Text, txtSurOd.Text, txtSurDo.Text, PrikSur, txtOrgEd.Text)
        Else
            ' Reached by "Z" and by empty or unknown kinds.
            IzvMatic.PregOptZalOE(KadeIzv, txtArtOd.Text, txtArtDo.Text, txtOrgEd.Text, artPoIme, OptZal, bCrossTab, txtGOrgEd.Text, txtDob.Text, bSamoNedoz, prikaziArt)
        End If
    End Sub

    'ArtOd ako e nesamostojno prazno, ArtDo da go preklope inputot
    Private Sub txtArtOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtArtOd.Validated
        ' For "S", a non-empty start article is copied into the end field, so typing one code
        ' selects that single article unless the end is then changed.
        If sKojIzv = "S" AndAlso txtArtOd.Text <> "" Then
            txtArtDo.Text = txtArtOd.Text
        End If
    End Sub


    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        Dim Ima As Boolean = True
        ' Entering an org unit clears the group, keeping the two filters exclusive; the extra
        ' checkbox appears only for kind "Z" with cross-tab chosen.
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            If sKojIzv = "Z" AndAlso optCrossTab.Checked = Ima And txtOrgEd.Text <> "" Then
                chArtOdSifr.Visible = True
            Else
                chArtOdSifr.Checked = False
                chArtOdSifr.Visible = False
            End If
        Else
            ' Clearing the org unit under "Z" hides and unchecks the checkbox so a hidden state
            ' cannot reach prikaziArt.
            If sKojIzv = "Z" Then
                chArtOdSifr.Checked = False
                chArtOdSifr.Visible = False
            End If
        End If
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        ' Mirror of the org-unit handler: a group entry clears the org unit.
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        ' Any date edit switches off all-dates, so the chosen range is sent.
        chSite.Checked = False
    End Sub

    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    Private Sub optKatArt_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optKatArt.CheckedChanged
        Dim Ima As Boolean = True
        ' The catalog view clears and hides both org fields, so no org filter is passed; other
        ' options show them again.
        If optKatArt.Checked = Ima Then
            lblOrgEd.Visible = False
            txtOrgEd.Text = ""
            txtOrgEd.Visible = False
            lblImeOrgEd.Visible = False
            lblGOrgEd.Visible = False
            txtGOrgEd.Text = ""
            txtGOrgEd.Visible = False
            lblGImeOrgEd.Visible = False
        Else
            lblOrgEd.Visible = True
            txtOrgEd.Visible = True
            lblImeOrgEd.Visible = True
            lblGOrgEd.Visible = True
            txtGOrgEd.Visible = True
            lblGImeOrgEd.Visible = True
        End If
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' "S" and "PFT" share one menu; an unknown kind gets Nothing.
        If sKojIzv = "S" Then
            Return New String() {"a-otv-rabnal", "a-treb-proiz", "a-priem-proiz", _
                "a-anal_rabnal", "a-pec_rabnal", "a-sostav", "a-pr_sostav", "a-semi_fix"}
        ElseIf sKojIzv = "PFT" Then
            Return New String() {"a-otv-rabnal", "a-treb-proiz", "a-priem-proiz", _
                "a-anal_rabnal", "a-pec_rabnal", "a-sostav", "a-pr_sostav", "a-semi_fix"}
        ElseIf sKojIzv = "Z" Then
            Return New String() {"a-optzal_oe", "a-zal_mmo", "a-katart", "a-pregart", "a-orged", "h-F8p", "h-F11", "h-F12"}
        ElseIf sKojIzv = "NormGOrgEd" Then
            Return New String() {"a-cengrorg1", "a-gotovsurovorg", "a-sostav", "a-gsostav", "a-raskn-norm", "a-raskn-norm-prom", "a-ceni_po_grorged", _
                                 "a-pr_sostav", "a-art_beznorm", "a-pregl_norm_gorged", "a-nerask_stavki", "h-F8p", "h-F11", "h-F12"}
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' NacrtajEkran and DrugoLoad read sKojIzv, and the constructor leaves it empty, so it must be
    ''' set before the screen is built.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    Private Sub chPrikCeni_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikCeni.CheckedChanged
        Dim Ima As Boolean = True
        ' Only "NormGOrgEd" reacts: prices need a single org unit, so the visible field swaps and
        ' the hidden one is cleared.
        If sKojIzv = "NormGOrgEd" Then
            If chPrikCeni.Checked = Ima Then
                lblOrgEd.Visible = True
                txtOrgEd.Visible = True
                txtGOrgEd.Text = ""
                txtGOrgEd.Visible = False
                lblGOrgEd.Visible = False
                lblGImeOrgEd.Visible = False
            Else
                lblImeOrgEd.Text = ""
                lblOrgEd.Visible = False
                txtOrgEd.Text = ""
                txtOrgEd.Visible = False
                txtGOrgEd.Visible = True
                lblGOrgEd.Visible = True
                lblGImeOrgEd.Visible = True
            End If
        End If
    End Sub

    Private Sub optCrossTab_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optCrossTab.CheckedChanged
        Dim Ima As Boolean = True
        ' The article checkbox applies only to a cross-tab for one org unit; otherwise it is
        ' hidden and unchecked.
        If optCrossTab.Checked = Ima And txtOrgEd.Text <> "" Then
            chArtOdSifr.Visible = True
        Else
            chArtOdSifr.Checked = False
            chArtOdSifr.Visible = False
        End If
    End Sub

    Private Sub chNabCeni_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chNabCeni.CheckedChanged
        Dim Ima As Boolean = True
        ' Checking one price source unchecks the other; unchecking never checks the other, so both
        ' off means Osnovna.
        If chNabCeni.Checked = Ima Then
            chNNabCeni.Checked = False
        End If


    End Sub

    Private Sub chNNabCeni_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chNNabCeni.CheckedChanged
        Dim Ima As Boolean = True
        ' Counterpart of chNabCeni_CheckedChanged; the nested events stop once the other box is
        ' already unchecked.
        If chNNabCeni.Checked = Ima Then
            chNabCeni.Checked = False
        End If
    End Sub
End Class
