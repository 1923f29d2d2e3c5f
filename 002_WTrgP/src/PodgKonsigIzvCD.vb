' Collects the parameters for a set of consignment reports and runs one report routine when the
' base form asks for the preview. The constructor builds every control, NacrtajEkran lays them out
' through the base layout helpers, and DrugoLoad sets defaults before IntelliCheck applies the
' visibility rules for the selected report type. IzvrsiPrikaz reads the controls and resolves the
' consignor or consignor group through VidiKoiOE. It then passes the values to a routine chosen by
' report type and the serial-number option. Event handlers keep pairs of fields mutually
' exclusive: single consignor versus group, and serial numbers versus side-by-side view.
Partial Public Class PodgKonsigIzvCD

    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost, True)
        ' GreskaProv is created first because txtDrugo3 receives it in its constructor further
        ' down; the other lookups get Nothing in that place.
        GreskaProv = New System.Windows.Forms.ErrorProvider
        lblOrgEd = New System.Windows.Forms.Label
        lblImeOrgEd = New System.Windows.Forms.Label
        ' Each TugaSifra lookup receives the label created just before it, and NacrtajEkran pairs
        ' the same two controls again as field and name label.
        txtOrgEd = New WTrgP.TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
        lblGOrgEd = New System.Windows.Forms.Label
        lblGImeOrgEd = New System.Windows.Forms.Label
        txtGOrgEd = New WTrgP.TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
        chCrossTab = New WTrgP.OpstCheckBox
        lblchCrossTab = New System.Windows.Forms.Label
        chSerBr = New WTrgP.OpstCheckBox
        lblchSerBr = New System.Windows.Forms.Label
        chSamoSoSerBr = New WTrgP.OpstCheckBox
        lblchSamoSoSerBr = New System.Windows.Forms.Label
        lblOd = New System.Windows.Forms.Label
        lblDo = New System.Windows.Forms.Label
        txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        chSite = New WTrgP.OpstCheckBox
        lblch = New System.Windows.Forms.Label
        chNaDat = New WTrgP.OpstCheckBox
        lblchNaDat = New System.Windows.Forms.Label
        lblNaDat = New System.Windows.Forms.Label
        txtNaDat = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        lblArt = New System.Windows.Forms.Label
        lblImeArt = New System.Windows.Forms.Label
        txtArtOd = New WTrgP.TugaSifra("KatArt", 6, lblImeArt, Nothing)
        lblArtDo = New System.Windows.Forms.Label
        lblImeArtDo = New System.Windows.Forms.Label
        txtArtDo = New WTrgP.TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
        lblSoDanok = New System.Windows.Forms.Label
        chSoDanok = New WTrgP.OpstCheckBox
        lblKom = New System.Windows.Forms.Label
        lblImeKom = New System.Windows.Forms.Label
        txtKom = New WTrgP.TugaSifra("Komint", 6, lblImeKom, Nothing)
        lblGr = New System.Windows.Forms.Label
        lblImeGr = New System.Windows.Forms.Label
        txtGr = New WTrgP.TugaSifra("Grupi", 3, lblImeGr, Nothing)
        lblPodg = New System.Windows.Forms.Label
        lblImePodg = New System.Windows.Forms.Label
        txtPodg = New WTrgP.TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
        optAnalitika = New WTrgP.OpstRadioButton


        optZaliha = New WTrgP.OpstRadioButton

        optSumaren = New WTrgP.OpstRadioButton

        optPromet = New WTrgP.OpstRadioButton
        optKartica = New WTrgP.OpstRadioButton
        grboxIzv = New System.Windows.Forms.GroupBox
        optNovaZal = New WTrgP.OpstCheckBox
        optOdjaveniNeFakt = New WTrgP.OpstCheckBox
        optOdjaveniFakt = New WTrgP.OpstCheckBox
        optStornirani = New WTrgP.OpstCheckBox
        grboxKoiArt = New System.Windows.Forms.GroupBox
        lblGodina = New System.Windows.Forms.Label
        txtGodina = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        chGod = New OpstCheckBox
        lblImeDr3 = New System.Windows.Forms.Label
        lblDr3 = New System.Windows.Forms.Label
        txtDrugo3 = New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)

        InitializeComponent()

    End Sub

    'Overrides
    Protected Overrides Function ImeInterno() As String
        Return modPrv.ImeNaUserot & "KonsigIzvCD"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Function PregledKadeDef() As String
        Return "G"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-prom_art", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        ' Only the summary, stock and card radio buttons are placed in this group, so those are
        ' the report types offered on screen.
        NovGroupRadio(grboxIzv, pnlLev, "p-prik")
        DodPoleRadio("sumaren-pregled", optSumaren)
        DodPoleRadio("p-zaliha", optZaliha)
        DodPoleRadio("p-kart", optKartica)
        ZavrsiGroupRadio(190)

        NovBezGroup()
        NadoluTekMe(1.0#)
        DodPoleOpisMe("konsignator", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("konsignatori-grp", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        DodPoleMe("prazen", 20, lblchCrossTab, chCrossTab)
        chCrossTab.Text = resTek.GetStrRob("naporeden-pregled-org")

        DodPoleMe("prazen", 20, lblchSerBr, chSerBr)
        chSerBr.Text = resTek.GetStrRob("p-so_serbr")

        NadoluTekMe(0.5)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' The To date sits to the right of the From date and shares lblOd as its label.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)
        DodPoleMe("datum", 8, lblNaDat, txtNaDat)
        ZavrsiNovBezGroup()

        NovGroupRadio(grboxKoiArt, pnlLev, "p-koi_art")
        DodPoleCheckBox("nova-zal", optNovaZal)
        DodPoleCheckBox("odjaveni-nefakt", optOdjaveniNeFakt)
        DodPoleCheckBox("odjaveni-fakt", optOdjaveniFakt)
        DodPoleCheckBox("odjaveni-storn", optStornirani)
        ' All four status boxes are widened by 30 and start checked, so a card run with defaults
        ' gets the code DDDD from IzvrsiPrikaz.
        optNovaZal.Width += 30
        optOdjaveniNeFakt.Width += 30
        optOdjaveniFakt.Width += 30
        optStornirani.Width += 30
        optNovaZal.Checked = True
        optOdjaveniNeFakt.Checked = True
        optOdjaveniFakt.Checked = True
        optStornirani.Checked = True
        ZavrsiGroupRadio(270)

        ' Places the status group to the right of the report-type group, 10 pixels apart and
        ' top-aligned; this runs after both groups are finished, so grboxIzv's width is final.
        grboxKoiArt.Location = New Point(grboxIzv.Left + grboxIzv.Width + 10, grboxIzv.Top)

        NovContainer(pnlDesen)
        NovBezGroup()

        NadoluTekMe(0.01)

        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)

        ' Group, subgroup and third-level captions come from AltIm.NajdiOpcImeMaska instead of
        ' fixed resource keys.
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Grupa"), 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        ' chGod and txtGodina share lblGodina, with the year box right of the checkbox; DrugoLoad
        ' hides them, and they appear only with serial numbers.
        DodPoleMe("prazen", 6, lblGodina, chGod)
        DodPoleMeDesnoTxt(1, 6, lblGodina, txtGodina)
        NadoluTekMe(1.0#)
        DodPoleMe("prazen", 20, lblchSamoSoSerBr, chSamoSoSerBr)
        chSamoSoSerBr.Text = resTek.GetStrRob("samo-so-serbr")
        ZavrsiNovBezGroup()

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()

        ' Defaults: summary report, consignor group KONS, From date from PrvDatumGod(Today), tax
        ' and only-with-serial checked. Setting optSumaren.Checked fires opt_CheckedChanged, and
        ' setting txtOd.Value fires txtOd_ValueChanged, which clears chSite.
        Me.ActiveControl = optSumaren
        txtGOrgEd.Text = "KONS"
        chSite.Text = resTek.GetStrRob("p-check")
        chSoDanok.Text = resTek.GetStrRob("mp-So_danok")
        chSoDanok.Checked = True
        txtOd.Value = PrvDatumGod(Today)
        optSumaren.Checked = True
        chSamoSoSerBr.Checked = True
        ' Turns txtGodina into a year-only spinner; IzvrsiPrikaz passes only its Year to the
        ' serial-number routines.
        txtGodina.Format = DateTimePickerFormat.Custom
        txtGodina.CustomFormat = "yyyy"
        txtGodina.ShowUpDown = True
        txtGodina.Visible = False
        lblGodina.Visible = False
        lblDr3.Visible = False
        lblImeDr3.Visible = False
        txtDrugo3.Visible = False
        chGod.Text = resTek.GetStrRob("skr-godproiz")
        chGod.Visible = False
        chGod.Width += 20
        ' Called explicitly at the end so visibility reflects every default set above, including
        ' those set after the radio event already fired.
        IntelliCheck()
    End Sub


    Protected Overrides Sub NaknPoPotv()
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return Me.ZgolemenaVisina(2.9)
    End Function


    ''' <summary>
    ''' Builds the parameters from the controls and runs one report; every call passes the same "G"
    ''' that PregledKadeDef returns.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim lcVr As DaNe
        Dim lcKrat As String
        Dim lcNacIzv As String
        Dim lcKoiOE As String
        Dim lcOrgEd As String
        Dim llSite As Boolean

        lcVr = DaNe.Da
        lcKrat = "Z"
        If optPromet.Checked = True Then lcKrat = "P"


        ' lcNacIzv is a four-character D/N code filled only for the card, in the order new stock,
        ' invoiced, uninvoiced, cancelled, which differs from the on-screen order. Example: new
        ' stock and uninvoiced checked, the other two cleared, gives DNDN; for any other report
        ' type it stays empty.
        lcNacIzv = ""
        If optKartica.Checked = True Then
            If optNovaZal.Checked = True Then
                lcNacIzv &= "D"
            Else
                lcNacIzv &= "N"
            End If
            If optOdjaveniFakt.Checked = True Then
                lcNacIzv &= "D"
            Else
                lcNacIzv &= "N"
            End If
            If optOdjaveniNeFakt.Checked = True Then
                lcNacIzv &= "D"
            Else
                lcNacIzv &= "N"
            End If
            If optStornirani.Checked = True Then
                lcNacIzv &= "D"
            Else
                lcNacIzv &= "N"
            End If
        End If


        ' Fills lcOrgEd with a single consignor or lcKoiOE with the group's list; at most one of
        ' them comes back non-empty.
        Call VidiKoiOE(lcOrgEd, lcKoiOE)

        ' Only the summary requires a consignor or a group. The other reports run with both empty,
        ' unless a group was entered that did not load.
        If lcOrgEd = "" AndAlso lcKoiOE = "" AndAlso (optSumaren.Checked = True OrElse txtGOrgEd.Text.Trim <> "") Then
            Msg.Por("VnOrgEdGOrgEd")
            Exit Sub
        End If

        ' llSite is a copy of chSite; the analytic call reads chSite directly and gets the same
        ' value.
        llSite = chSite.Checked
        If optAnalitika.Checked Then
            Call AnalKons("G", lcKoiOE, chSite.Checked, _
                                       txtOd.Value, txtDo.Value, _
                                       txtArtOd.Text, txtArtDo.Text, _
                                       txtKom.Text, txtGr.Text, txtPodg.Text)
        ElseIf optKartica.Checked = True Then
            ' With serial numbers the card passes False for the side-by-side flag, since checking
            ' chSerBr clears chCrossTab anyway, and adds the year flag, the year and txtDrugo3.
            If chSerBr.Checked = True Then
                Call KartKonsOrg_SoSerBr("G", llSite, txtOd.Value, txtDo.Value, _
                                   lcOrgEd, lcKoiOE, False, lcNacIzv, _
                                   txtArtOd.Text, txtArtDo.Text, _
                                   txtKom.Text, txtGr.Text, txtPodg.Text, "", chGod.Checked, txtGodina.Value.Year, txtDrugo3.Text)
            Else
                Call KartKonsOrg("G", llSite, txtOd.Value, txtDo.Value, _
                                     lcOrgEd, lcKoiOE, chCrossTab.Checked, lcNacIzv, _
                                     txtArtOd.Text, txtArtDo.Text, _
                                     txtKom.Text, txtGr.Text, txtPodg.Text, "")
            End If
        ElseIf optSumaren.Checked = True Then
            ' The summary uses only the as-of date txtNaDat; IntelliCheck hides the From/To range
            ' for it.
            Call SumarenKonsOrg("G", txtNaDat.Value, lcOrgEd, lcKoiOE, _
                                chCrossTab.Checked, txtArtOd.Text, txtArtDo.Text, _
                                txtKom.Text, txtGr.Text, txtPodg.Text, "")
        ElseIf optZaliha.Checked = True Then
            If chSerBr.Checked = True Then
                Call ZalihaKonsOrg_SoSerBr("G", txtNaDat.Value, lcOrgEd, lcKoiOE, _
                                chCrossTab.Checked, txtArtOd.Text, txtArtDo.Text, _
                                txtKom.Text, txtGr.Text, txtPodg.Text, "", chGod.Checked, txtGodina.Value.Year, txtDrugo3.Text)
            Else
                ' Without serial numbers the stock report also receives chNaDat and the
                ' only-with-serial flag chSamoSoSerBr.
                Call ZalKonsGr("G", chNaDat.Checked, txtNaDat.Value, _
                                lcOrgEd, lcKoiOE, _
                                chCrossTab.Checked, txtArtOd.Text, txtArtDo.Text, _
                                txtKom.Text, txtGr.Text, txtPodg.Text, "", chSamoSoSerBr.Checked)

            End If
        Else
            ' Reached only when none of the other report options is checked; this routine needs a
            ' single consignor, so with only a group the call is skipped and no message is shown.
            If lcOrgEd <> "" Then
                Call SostKonsDok("G", txtNaDat.Value, lcOrgEd, lcNacIzv, _
                                  txtArtOd.Text, txtArtDo.Text, _
                                  txtKom.Text, txtGr.Text, txtPodg.Text, "")


            End If
        End If


    End Sub

    ''' <summary>
    ''' Resolves the consignor selection into two ByRef outputs: a single code takes priority over a
    ''' group, and a group is expanded through BazaGrOrg into DajNizaOrgEd. Both are cleared first,
    ''' so the caller gets "" for whichever does not apply.
    ''' </summary>
    Private Sub VidiKoiOE(ByRef OrgEd As String, ByRef KoiOe As String)
        Dim loGrOrg As BazaGrOrg
        Dim PrSmen As Greski


        OrgEd = ""
        KoiOe = ""

        If txtOrgEd.Text.Trim <> "" Then
            OrgEd = txtOrgEd.Text.Trim
            KoiOe = ""
        ElseIf txtGOrgEd.Text.Trim <> "" Then
            loGrOrg = New BazaGrOrg
            ' When Podigni fails, KoiOe stays empty, and IzvrsiPrikaz then stops with its
            ' missing-consignor message.
            If loGrOrg.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, PrSmen) Then
                KoiOe = loGrOrg.DajNizaOrgEd
            End If

            OrgEd = ""
        End If
    End Sub

    ''' <summary>
    ''' Any change to either bound of the date range clears chSite, so the user must check it again
    ''' after editing the dates.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    ''' <summary>
    ''' Entering a single consignor clears the group code and its name label, so VidiKoiOE never
    ''' sees both; txtGOrgEd_Validated does the reverse.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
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

    ''' <summary>
    ''' When a From article is entered and To is empty, To takes the same code, so a single article
    ''' is selected by default; a To already filled is left alone.
    ''' </summary>
    Private Sub txtArtOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtArtOd.Validated
        If txtArtDo.Text = "" Then txtArtDo.Text = txtArtOd.Text
    End Sub
#Region "Pomosni Rutini"

    ''' <summary>
    ''' Every report-type radio leads to IntelliCheck; a switch fires for both the button being
    ''' cleared and the one being set, so it can run twice, giving the same result since it reads
    ''' only current state.
    ''' </summary>
    Private Sub opt_CheckedChanged(ByVal sender As Object,
                                          ByVal e As System.EventArgs) Handles optZaliha.CheckedChanged,
                                                                                 optSumaren.CheckedChanged,
                                                                                 optAnalitika.CheckedChanged, optPromet.CheckedChanged,
                                                                                 optKartica.CheckedChanged
        IntelliCheck()
    End Sub
    ''' <summary>
    ''' Sets visibility by report type: the summary uses only the as-of date, stock adds the serial
    ''' options, and every other type uses the date range and the status group. The serial-detail
    ''' fields are shown here only when chSerBr is checked; outside the summary branch nothing here
    ''' hides them, which chSerBr_CheckedChanged does.
    ''' </summary>
    Private Sub IntelliCheck()

        ' The summary also clears txtDrugo3 and chGod, so values left from a serial-number run are
        ' not carried over.
        If optSumaren.Checked Then
            Call GrupaDatVisible(False)
            Call ZalDatVisible(True)
            chSerBr.Visible = False
            chCrossTab.Visible = True
            chSamoSoSerBr.Visible = False
            grboxKoiArt.Visible = False
            txtGodina.Visible = False
            lblGodina.Visible = False
            lblDr3.Visible = False
            lblImeDr3.Visible = False
            txtDrugo3.Text = ""
            txtDrugo3.Visible = False
            chGod.Checked = False
            chGod.Visible = False
        ElseIf optZaliha.Checked Then
            Call GrupaDatVisible(False)
            Call ZalDatVisible(True)
            chSerBr.Visible = True
            chCrossTab.Visible = True
            chSamoSoSerBr.Visible = True
            grboxKoiArt.Visible = False
            If chSerBr.Checked = True Then
                txtGodina.Visible = True
                lblGodina.Visible = True
                lblDr3.Visible = True
                lblImeDr3.Visible = True
                txtDrugo3.Visible = True
                chGod.Visible = True
            End If

        Else
            ' Card and the remaining types show the From/To range with chSite and the
            ' article-status group, and hide the as-of date.
            Call GrupaDatVisible(True)
            Call ZalDatVisible(False)
            chSerBr.Visible = True
            chCrossTab.Visible = True
            chSamoSoSerBr.Visible = True
            grboxKoiArt.Visible = True
            If chSerBr.Checked = True Then
                txtGodina.Visible = True
                lblGodina.Visible = True
                lblDr3.Visible = True
                lblImeDr3.Visible = True
                txtDrugo3.Visible = True
                chGod.Visible = True
            End If
        End If

    End Sub

    Private Sub ZalDatVisible(ByVal wVisible As Boolean)
        lblNaDat.Visible = wVisible
        txtNaDat.Visible = wVisible
    End Sub
    ''' <summary>
    ''' Shows or hides the From/To range together with chSite; IntelliCheck always calls
    ''' ZalDatVisible with the opposite value.
    ''' </summary>
    Private Sub GrupaDatVisible(ByVal wVisible As Boolean)
        lblOd.Visible = wVisible
        txtOd.Visible = wVisible
        txtDo.Visible = wVisible
        lblch.Visible = wVisible
        chSite.Visible = wVisible
    End Sub

    ''' <summary>
    ''' Serial numbers and side-by-side view exclude each other: checking chSerBr hides and clears
    ''' chCrossTab and, for stock or card, reveals the serial-detail fields. lcPot is always True,
    ''' so the test means optZaliha or optKartica is checked.
    ''' </summary>
    Private Sub chSerBr_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chSerBr.CheckedChanged
        Dim lcPot As Boolean

        lcPot = True
        If chSerBr.Checked = True Then
            chCrossTab.Visible = False
            chCrossTab.Checked = False
            If optZaliha.Checked = lcPot OrElse optKartica.Checked = lcPot Then
                txtGodina.Visible = True
                lblGodina.Visible = True
                lblDr3.Visible = True
                lblImeDr3.Visible = True
                txtDrugo3.Visible = True
                chGod.Visible = True
            End If
        Else
            ' Clearing chSerBr also empties txtDrugo3 and chGod, so hidden filters do not reach
            ' the next serial-number run.
            chCrossTab.Visible = True
            txtGodina.Visible = False
            lblGodina.Visible = False
            lblDr3.Visible = False
            lblImeDr3.Visible = False
            txtDrugo3.Text = ""
            txtDrugo3.Visible = False
            chGod.Checked = False
            chGod.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The mirror rule: checking chCrossTab hides and clears chSerBr, which fires
    ''' chSerBr_CheckedChanged if it was checked, showing chCrossTab again and hiding the
    ''' serial-detail fields.
    ''' </summary>
    Private Sub chCrossTab_CheckedChanged(ByVal sender As Object,
                                          ByVal e As System.EventArgs) Handles chCrossTab.CheckedChanged
        If chCrossTab.Checked = True Then
            chSerBr.Visible = False
            chSerBr.Checked = False
        Else
            ' Clearing the side-by-side view brings chSerBr back except for the summary, whose
            ' report call has no serial-number variant.
            If optSumaren.Checked = True Then
                chSerBr.Visible = False
                chSerBr.Checked = False
            Else
                chSerBr.Visible = True
            End If
        End If
    End Sub


#End Region


End Class
