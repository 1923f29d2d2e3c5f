''' <summary>
''' Collects filters for one of two financial reports and runs it, with the choice made by the
''' string stored through KojIzv: "IP" selects the IzvFin.IzvNaplata report, and any other value,
''' Nothing included, selects IzvFin.PregDokTros. NacrtajEkran lays out a left and a right container
''' whose fields depend on that choice, so KojIzv has to be set before the screen is drawn.
''' DrugoLoad fills in captions and defaults. The Validated handlers keep the three ways of choosing
''' organisational units mutually exclusive and show a code's checkbox only while that code is
''' filled. IzvrsiPrikaz reads every control, turns checkboxes and radio buttons into DaNe and
''' GrupirajPo values, and passes them to the chosen IzvFin method.
''' </summary>
Public Class PodgIzvNaplata

    ''' <summary>
    ''' Bound to the form in NacrtajEkran and handed only to txtDivizija's lookup, so only that
    ''' field reports errors through it.
    ''' </summary>
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblDatOd As New Label
    Private lblDatDo As New Label
    ''' <summary>
    ''' Editing either date raises txtDatOd_ValueChanged, which clears chSite. Otherwise a date the
    ''' user had just typed would be ignored, because IzvrsiPrikaz sends empty dates whenever chSite
    ''' is checked.
    ''' </summary>
    Private WithEvents txtDatOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblch As New Label
    Private chSite As New OpstCheckBox
    Private lblProc As New Label
    Private WithEvents txtProc As New NumTextBox("+0")
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    ''' <summary>
    ''' txtOrgEd, txtGOrgEd and lstOrgEd are alternative org-unit filters. The Validated handlers
    ''' clear the other two when one is filled, and IzvrsiPrikaz gives them precedence in that
    ''' order.
    ''' </summary>
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing, True)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblLstOE As New Label
    Private lstOrgEd As New OpstChkListBox
    Private grboxOrgEd As New GroupBox
    Private lblDivizija As New Label
    Private lblImeDivizija As New Label
    Private WithEvents txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)

    ''' <summary>
    ''' Every layout and dispatch branch compares this with "IP". If it is unset, the form behaves
    ''' as the PregDokTros screen.
    ''' </summary>
    Private sKojIzv As String
    Private lblPod1 As New Label
    Private lblImePod1 As New Label
    ''' <summary>
    ''' Each of the seven code fields txtPod1–txtPod7 pairs with chPod1–chPod7 of the same number.
    ''' Proveri shows a checkbox only while its code is non-blank.
    ''' </summary>
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Private lblPod2 As New Label
    Private lblImePod2 As New Label
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Private lblPod3 As New Label
    Private lblImePod3 As New Label
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Private lblPod4 As New Label
    Private lblImePod4 As New Label
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Private lblPod5 As New Label
    Private lblImePod5 As New Label
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    Private lblPod6 As New Label
    Private lblImePod6 As New Label
    Private WithEvents txtPod6 As New TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)
    Private lblPod7 As New Label
    Private lblImePod7 As New Label
    Private WithEvents txtPod7 As New TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)
    Private lblChPod1 As New Label
    Private WithEvents chPod1 As New OpstCheckBox
    Private lblChPod2 As New Label
    Private WithEvents chPod2 As New OpstCheckBox
    Private lblChPod3 As New Label
    Private WithEvents chPod3 As New OpstCheckBox
    Private lblChPod4 As New Label
    Private WithEvents chPod4 As New OpstCheckBox
    Private lblChPod5 As New Label
    Private WithEvents chPod5 As New OpstCheckBox
    Private lblChPod6 As New Label
    Private WithEvents chPod6 As New OpstCheckBox
    Private lblChPod7 As New Label
    Private WithEvents chPod7 As New OpstCheckBox
    ''' <summary>
    ''' Read once, when the form object is built. Only the value "D" adds the group buttons panel in
    ''' DodajPanelGrKupArt.
    ''' </summary>
    Private PrikGrKup As String = TekParam.ZemiStr("PrikgrKup").Trim
    Private lblGrKup As New Label
    Private WithEvents btnGrKup As New Button
    ''' <summary>
    ''' Its VratiPodatoci result is stored in GrKupObj, which is passed only to IzvNaplata.
    ''' </summary>
    Private WithEvents wPopUpKomint As New NasPanelPopUpGrKomObj(5, 100, Nothing, Nothing, True, "M")
    Private GrKupObj As String
    Private lblGrArt As New Label
    Private WithEvents btnGrArt As New Button
    Private WithEvents wPopUpArt As New NasPanelPopUpGrArt(5, 100, Nothing, Nothing, True)
    ''' <summary>
    ''' Filled from wPopUpArt.GrArt when that popup returns. Like GrKupObj it stays Nothing until
    ''' the popup reports back, and it reaches only IzvNaplata.
    ''' </summary>
    Private GrArt As String
    Private pnlGrArtKup As New Panel
    Private lblOpis As New Label
    Private lblOpis1 As New Label
    Private lblOpis2 As New Label
    ''' <summary>
    ''' Shown and used only on the non-"IP" screen, where its text goes to PregDokTros.
    ''' </summary>
    Private txtOpis As New StrTextBox(1, "7654321 ", True, Nothing)
    ''' <summary>
    ''' The grouping choice for PregDokTros. Its group box grboxGrp is visible only while a group of
    ''' org units is entered.
    ''' </summary>
    Private WithEvents optPoDatum As New OpstRadioButton
    Private WithEvents optPoOrgEd As New OpstRadioButton
    Private grboxGrp As New GroupBox

#Region " Konstruktor na PodgIzvNaplata "
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'Constructor na parent klasata 
        InitializeComponent()
    End Sub
#End Region

#Region "Naslov na izvestaj"
    Protected Overrides Function ImeIzvestaj() As String
        If sKojIzv = "IP" Then
            ImeIzvestaj = "IZVE[TAJ ZA NAPLATA"
        Else
            ImeIzvestaj = "PE^ATEWE NA DOKUMENT ZA TRO[OCI"
        End If

    End Function
#End Region


#Region "Definicija na Rabotilnica - Mana"
    ''' <summary>
    ''' Draws the left column and then the right column. On the left, "IP" puts the single unit,
    ''' group and check list in one group box and adds division, all-dates and percent fields. Any
    ''' other value swaps in the grouping radio box, puts the unit and group fields outside it, and
    ''' adds the description field. The right column always holds the seven code/checkbox pairs.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-spec_nal", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)

        If sKojIzv = "IP" Then
            NovGroup(grboxOrgEd, "p-OE")
            DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
            DodPole("p-po_izbor", 10, lblLstOE, lstOrgEd)
            NadoluTekMe(3)
            ZavrsiGroup(390)
        Else
            NovGroupRadio(grboxGrp, pnlLev, "p-grp_po")
            DodPoleRadio("p-OE", optPoOrgEd)
            DodPoleRadio("datum", optPoDatum)
            ZavrsiGroupRadio(190)
        End If

        NovBezGroup()

        If sKojIzv <> "IP" Then
            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        Else
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
        End If

        DodPoleMe("datum", 8, lblDatOd, txtDatOd)
        ' The second date sits to the right of the first on the same row and reuses lblDatOd as
        ' its label.
        DodPoleMeDesnoTxt(1, 8, lblDatOd, txtDatDo)

        If sKojIzv = "IP" Then
            DodPoleMe("prazen", 20, lblch, chSite)
            DodPoleMe("prazen", 4, lblProc, txtProc)
        End If

        ' KojIzv returns sKojIzv, so this test agrees with the other branches.
        If KojIzv <> "IP" Then
            DodPoleMe("", 3, lblOpis, txtOpis)
            DodLabelaMe("kodsiftros", lblOpis2)
            DodLabelaMe("kodsiftros1", lblOpis1)
        End If

        ZavrsiNovBezGroup()


        ' Called between the two containers. The panel is added straight to the form at a fixed
        ' point, not to pnlLev.
        DodajPanelGrKupArt()

        NovContainer(pnlDesen)

        NovBezGroup()

        DodPoleOpisMe("meni-kdr1", 6, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleMe("prazen", 15, lblChPod1, chPod1)
        NadoluTekMe(0.5)

        DodPoleOpisMe("meni-kdr2", 6, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleMe("prazen", 15, lblChPod2, chPod2)
        NadoluTekMe(0.5)

        DodPoleOpisMe("meni-kdr3", 6, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleMe("prazen", 15, lblChPod3, chPod3)
        NadoluTekMe(0.5)

        DodPoleOpisMe("podelba4", 6, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleMe("prazen", 15, lblChPod4, chPod4)
        NadoluTekMe(0.5)

        DodPoleOpisMe("podelba5", 6, lblPod5, txtPod5, lblImePod5, 10)
        DodPoleMe("prazen", 15, lblChPod5, chPod5)
        NadoluTekMe(0.5)

        DodPoleOpisMe("podelba6", 6, lblPod6, txtPod6, lblImePod6, 10)
        DodPoleMe("prazen", 15, lblChPod6, chPod6)
        NadoluTekMe(0.5)

        DodPoleOpisMe("podelba7", 6, lblPod7, txtPod7, lblImePod7, 10)
        DodPoleMe("prazen", 15, lblChPod7, chPod7)
        ZavrsiNovBezGroup()

        DefContainer()
    End Sub
#End Region

    ''' <summary>
    ''' Builds the panel holding btnGrKup and btnGrArt only when PrikGrKup is "D". Otherwise neither
    ''' button is added to the form, so GrKupObj and GrArt stay unset.
    ''' </summary>
    Private Sub DodajPanelGrKupArt()
        If PrikGrKup = "D" Then
            With btnGrArt
                .Size = New Size(35, 20)
                .Location = New Point(5, 48)
            End With

            With btnGrKup
                .Size = New Size(35, 20)
                .Location = New Point(4, 5)
            End With


            With pnlGrArtKup
                .Size = New Size(130, 90)
                .Location = New Point(210, 440)
                .Controls.AddRange(New Control() {btnGrKup, btnGrArt})
                .BackColor = System.Drawing.Color.FromArgb(214, 214, 231)
            End With

            Me.Controls.AddRange(New Control() {pnlGrArtKup})
        End If

    End Sub

#Region "Inicijalizacija na polinja - Mana"
    ''' <summary>
    ''' Sets captions and defaults: focus on txtOrgEd, the start date computed from Now by
    ''' DatVre.PrvDatumGod, the org-unit list filled, and every code checkbox hidden until Proveri
    ''' shows it.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        chSite.Text = modPrv.resTek.GetStrRob("p-check")
        txtDatOd.Value = DatVre.PrvDatumGod(Now)
        lstOrgEd.Height = 100
        lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("OrgEd")
        lblProc.Text = "%"
        chPod1.Text = modPrv.resTek.GetStrRob("p-kontra")
        chPod2.Text = modPrv.resTek.GetStrRob("p-kontra")
        chPod3.Text = modPrv.resTek.GetStrRob("p-kontra")
        chPod4.Text = modPrv.resTek.GetStrRob("p-kontra")
        chPod5.Text = modPrv.resTek.GetStrRob("p-kontra")
        chPod6.Text = modPrv.resTek.GetStrRob("p-kontra")
        chPod7.Text = modPrv.resTek.GetStrRob("p-kontra")
        chPod1.Visible = False
        chPod2.Visible = False
        chPod3.Visible = False
        chPod4.Visible = False
        chPod5.Visible = False
        chPod6.Visible = False
        chPod7.Visible = False
        btnGrKup.Text = modPrv.resTek.GetStrRob("p-gr_Diviz")
        ' These sizes and the panel colour below replace those assigned in DodajPanelGrKupArt.
        ' Whichever runs last decides what is shown.
        btnGrKup.Height = 40
        btnGrKup.Width = 110
        btnGrArt.Text = modPrv.resTek.GetStrRob("m-grart")
        btnGrArt.Height = 40
        btnGrArt.Width = 110
        pnlGrArtKup.BackColor = Color.FromArgb(204, 232, 214)
        ' Hidden until a group of org units is validated. Grouping by unit is the default, so
        ' PoKoj becomes PoLokacija unless the user picks the date option.
        grboxGrp.Visible = False
        optPoOrgEd.Checked = True

    End Sub
#End Region

#Region "Akcii pri vlez vo kontrola - Mana"
    ''' <summary>
    ''' After confirmation, focus returns to the first org-unit field, ready for the next run.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub
#End Region


    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = ZgolemenaVisina(2.9F)
    End Function


#Region "Definicija na izgled vo RPT - Mana"
    ''' <summary>
    ''' Gathers the filters and starts the report. PoKoj starts as PoDatum and changes only when
    ''' optPoOrgEd is checked.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim bDatum As Boolean = True, DatOd As String = "", DatDo As String = "", OrgED As String
        Dim PoKoj As GrupirajPo
        Dim Pod1 As DaNe = DaNe.Ne
        Dim Pod2 As DaNe = DaNe.Ne
        Dim Pod3 As DaNe = DaNe.Ne
        Dim Pod4 As DaNe = DaNe.Ne
        Dim Pod5 As DaNe = DaNe.Ne
        Dim Pod6 As DaNe = DaNe.Ne
        Dim Pod7 As DaNe = DaNe.Ne

        PoKoj = GrupirajPo.PoDatum


        ' Proveri unchecks a box when its code is cleared, so Da reaches the report only for a
        ' code that was filled at its last validation.
        If chPod1.CheckState = CheckState.Checked Then Pod1 = DaNe.Da
        If chPod2.CheckState = CheckState.Checked Then Pod2 = DaNe.Da
        If chPod3.CheckState = CheckState.Checked Then Pod3 = DaNe.Da
        If chPod4.CheckState = CheckState.Checked Then Pod4 = DaNe.Da
        If chPod5.CheckState = CheckState.Checked Then Pod5 = DaNe.Da
        If chPod6.CheckState = CheckState.Checked Then Pod6 = DaNe.Da
        If chPod7.CheckState = CheckState.Checked Then Pod7 = DaNe.Da

        If optPoOrgEd.Checked = True Then
            PoKoj = GrupirajPo.PoLokacija
        End If


        Dim OrgEdinica As String
        Dim Postoi As Boolean
        Dim Gr As Greski
        ' Precedence runs single unit, then group, then check list. For example, with txtOrgEd
        ' set, OrgEdinica carries that code and OrgED is "". With only a group, the group is
        ' loaded through BazaGrOrg and, if it exists, OrgED gets its unit string from
        ' DajNizaOrgEd. With neither, OrgED comes from the checked list items.
        If txtOrgEd.Text <> "" Then
            OrgEdinica = txtOrgEd.Text
            OrgED = ""
        ElseIf Not txtGOrgEd.Text = "" And txtOrgEd.Text = "" Then ' 01.10 Za Grupa ORG
            Dim GrOrg As New BazaGrOrg
            Postoi = GrOrg.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Gr)
            If Postoi = True Then
                OrgED = GrOrg.DajNizaOrgEd
            End If

            OrgEdinica = ""
        Else
            OrgEdinica = ""
            OrgED = lstOrgEd.DajCekiraniPoNovo()
        End If

        ' A checked chSite leaves DatOd and DatDo as "", which is how an unbounded period is
        ' passed on.
        If chSite.Checked = False Then
            DatOd = Convert.ToString(txtDatOd.Value)
            DatDo = Convert.ToString(txtDatDo.Value)
        End If

        ' Only IzvNaplata gets the expanded unit string, percent, division, code/flag pairs and
        ' popup groups. PregDokTros gets the single unit, the description and the raw group code
        ' instead.
        If sKojIzv = "IP" Then
            IzvFin.IzvNaplata(KadeIzv, OrgEdinica, OrgED, DatOd, DatDo, txtProc.Text, txtDivizija.Text, txtPod1.Text, Pod1, txtPod2.Text, _
                      Pod2, txtPod3.Text, Pod3, txtPod4.Text, Pod4, txtPod5.Text, Pod5, txtPod6.Text, Pod6, txtPod7.Text, Pod7, GrKupObj, GrArt)
        Else
            IzvFin.PregDokTros(KadeIzv, OrgEdinica, DatOd, DatDo, txtOpis.Text, txtGOrgEd.Text, PoKoj) 'vo txtgorged ja prakam grupata
        End If
    End Sub
#End Region



    ''' <summary>
    ''' A non-blank single unit clears the group and the list selection. On the PregDokTros screen
    ''' it also hides the grouping choice, which applies only to groups.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim() <> "" Then
            txtGOrgEd.Text = ""
            lstOrgEd.Decekiraj()
            If sKojIzv <> "IP" Then
                grboxGrp.Visible = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' A non-blank group clears the single unit and the list. On the PregDokTros screen it shows
    ''' the grouping radio box, and blanking the group hides it again.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim() <> "" Then
            txtOrgEd.Text = ""
            lstOrgEd.Decekiraj()
            If sKojIzv <> "IP" Then
                grboxGrp.Visible = True
            End If
        Else
            If sKojIzv <> "IP" Then
                grboxGrp.Visible = False
            End If
        End If
    End Sub


    ''' <summary>
    ''' Shared by both date fields, so changing either one ends the all-dates mode.
    ''' </summary>
    Private Sub txtDatOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatOd.ValueChanged, txtDatDo.ValueChanged
        chSite.Checked = False
    End Sub


    ''' <summary>
    ''' Each report's side menu offers the other report, plus the same two other entries.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        If sKojIzv = "IP" Then
            DefMeniLevo = New String() {"", "a-trospatn", "a-preg_doktros"}
        Else
            DefMeniLevo = New String() {"", "a-trospatn", "a-izv_zanaplata"}
        End If
    End Function

    ''' <summary>
    ''' Must be set before the screen is built, because NacrtajEkran, ImeIzvestaj, DefMeniLevo and
    ''' IzvrsiPrikaz all branch on it.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            KojIzv = sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    ''' <summary>
    ''' The seven code-field handlers differ only in which text/checkbox pair they pass to Proveri.
    ''' </summary>
    Private Sub txtPod1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod1.Validated
        Proveri(txtPod1, chPod1)
    End Sub

    Private Sub txtPod2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod2.Validated
        Proveri(txtPod2, chPod2)
    End Sub

    Private Sub txtPod3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod3.Validated
        Proveri(txtPod3, chPod3)
    End Sub

    Private Sub txtPod4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod4.Validated
        Proveri(txtPod4, chPod4)
    End Sub

    Private Sub txtPod5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod5.Validated
        Proveri(txtPod5, chPod5)
    End Sub

    Private Sub txtPod6_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod6.Validated
        Proveri(txtPod6, chPod6)
    End Sub

    Private Sub txtPod7_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod7.Validated
        Proveri(txtPod7, chPod7)
    End Sub

    ''' <summary>
    ''' Shows the checkbox while the code is non-blank. When the code is blank it unchecks the box
    ''' before hiding it, so a hidden box can never send Da to the report.
    ''' </summary>
    Private Function Proveri(ByVal txt As System.Windows.Forms.TextBox, ByVal ch As OpstCheckBox) As String
        If txt.Text.Trim() <> "" Then
            ch.Visible = True
        Else
            ch.CheckState = CheckState.Unchecked
            ch.Visible = False
        End If
    End Function

    ''' <summary>
    ''' Opens the group popup. Its choice arrives later through VratiPodatoci.
    ''' </summary>
    Private Sub btnGrKup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrKup.Click
        wPopUpKomint.Aktiviraj()
    End Sub


    ''' <summary>
    ''' Stores the popup's GrKup property rather than the event argument. A new choice overwrites
    ''' the earlier one.
    ''' </summary>
    Private Sub wPopUpKomint_VratiPodatoci(ByVal Grkup As String) Handles wPopUpKomint.VratiPodatoci
        GrKupObj = wPopUpKomint.GrKup
    End Sub

    Private Sub btnGrArt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrArt.Click
        wPopUpArt.Aktiviraj()
    End Sub

    ''' <summary>
    ''' Same pattern for article groups: the latest popup selection replaces GrArt.
    ''' </summary>
    Private Sub wPopUpArt_VratiPodatoci(ByVal Grkup As String) Handles wPopUpArt.VratiPodatoci
        GrArt = wPopUpArt.GrArt
    End Sub
End Class
