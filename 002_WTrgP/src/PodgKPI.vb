' Builds a KPI report filter form and passes the entered criteria to one of two report routines.
' NacrtajEkran lays out the tabs through base-class helpers: org unit and date range, seven
' optional code fields with hidden companion checkboxes, document types, further article and
' partner filters, and groups and subgroups. DrugoLoad then fills the lists, sets defaults, hides
' the checkboxes and renames the controls. IzvrsiPrikaz reads every control and calls
' IzvKomerc.KPI or IzvKomerc.KPIKasa, depending on the selected radio button. The Validated
' handlers keep a typed group or subgroup code and a checked list from applying together, and show
' each checkbox only while its code field has text.
Option Strict Off
Option Explicit On 

Imports System.Windows.Forms
Imports System.Drawing

Public Class PodgKPI
    Inherits PodgOpst

    ''' <summary>
    ''' The comma-separated TekParam.TipDokProd list is split once when the form is created, and
    ''' DrugoLoad uses it to pre-check those document types.
    ''' </summary>
    Private sTipDokProd() As String = Split(TekParam.TipDokProd, ",")
    Private PocnuvaSo As String = TekParam.ZemiStr("PodgPocnuvaSo").Trim
    Private PrikVredn As String = Zemi.PrikVredn
    ''' <summary>
    ''' When this equals "L", DrugoLoad switches the group and subgroup lists to the fontTekNum font
    ''' at size 9.
    ''' </summary>
    Private KirLatGrPodg As String = TekParam.P_KirLatGrupi

    ''' <summary>
    ''' The base constructor runs before InitializeComponent, so designer controls are created after
    ''' the base form has been set up.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String

    End Function

    ''' <summary>
    ''' The internal name is the user name followed by "KPI".
    ''' </summary>
    Protected Overrides Function ImeInterno() As String

        Return ImeNaUserot & "KPI"

    End Function

    ''' <summary>
    ''' Each DodPole call places its field in the tab or container opened most recently before it,
    ''' up to the matching Zavrsi call. Moving a call therefore moves its field to another tab.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        'iscrtaj ekran za da moze da se napravi mapiranje za imiwata
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-toplist", 550, fontTekNum, 9, 880)

        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovTabCelFixSir(MojTabCel, 410, 421, 0)

        NovTabEden("osn-tab", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)
        NovGroup(grboxSelect, MojTabOsnoven, "prazen")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPole("m-datdok", 8, lblOd, txtOd)
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)
        NadoluTek(1)
        ZavrsiGroup(390)

        'tab sifrarnici

        NovTabEden("p-pod_art", MojTabPodArt, MojTabCel)
        NovContainer(MojTabPodArt)
        NovBezGroup()

        ' Each code field is followed by its own checkbox. The labels come from NajdiOpcImeMaska
        ' lookups, and the checkboxes stay hidden until Proveri finds text in the paired field.
        DodPoleOpisMe(NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleMe("prazen", 15, lblAPod1, chAPod1)
        DodPoleOpisMe(NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleMe("prazen", 15, lblAPod2, chAPod2)
        DodPoleOpisMe(NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleMe("prazen", 15, lblAPod3, chAPod3)
        DodPoleOpisMe(NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleMe("prazen", 15, lblAPod4, chAPod4)
        DodPoleOpisMe(NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        DodPoleMe("prazen", 15, lblAPod5, chAPod5)
        DodPoleOpisMe(NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
        DodPoleMe("prazen", 15, lblAPod6, chAPod6)
        DodPoleOpisMe(NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)
        DodPoleMe("prazen", 15, lblAPod7, chAPod7)

        ZavrsiNovBezGroup()

        'tab tret

        NovTabEden("m-tipdokskr", MojTabTret, MojTabCel)
        NovContainer(MojTabTret)
        NovBezGroup()
        ' This checklist is empty at layout time; DrugoLoad fills it from a stored procedure.
        DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
        ZavrsiNovBezGroup()

        'tabvtor

        NovTabEden("p-dr_filtri", MojTabVtor, MojTabCel)
        NovContainer(MojTabVtor)
        NovBezGroup()

        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        ' The text entered here is a name-prefix filter, and IzvrsiPrikaz turns any '*' in it into
        ' '%'.
        DodPoleMe("p-pocnuva_so", 8, lblImeArtDel, txtImeArtDel)
        DodPoleOpisMe(NajdiOpcImeMaska("p-komint_kto"), 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleOpisMe(NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        DodPoleOpisMe(NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)

        ZavrsiNovBezGroup()

        NovTabEden(NajdiOpcImeMaska("p-gr_podg"), MojTabGrPodg, MojTabCel)
        NovContainer(MojTabGrPodg)
        NovBezGroup()

        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        ' The half-step and three-step gaps leave room between each code field and its taller
        ' checklist.
        NadoluTekMe(0.5)
        DodPoleMe("prazen", 17, lblGrupa, lstGrupa)
        NadoluTekMe(3)
        DodPoleOpisMe(NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        NadoluTekMe(0.5)
        DodPoleMe("prazen", 17, lblPodg1, lstPodg)
        NadoluTekMe(3)

        ZavrsiNovBezGroup()

        'Fieldset
        NovContainer(pnlDesen)

        ' The choice made here decides which report IzvrsiPrikaz runs, with optKpi checked by
        ' default.
        NovGroupRadio(grBoxKojKpi, pnlDesen, "p-prik")
        DodPoleRadio("m-kpi", optKpi)
        DodPoleRadio("m-kpikasa", optKpiKasa)
        optKpi.Checked = True

        ZavrsiGroupRadio(190)


        DefContainer()


    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtOrgEd

        ' The start date is set from PrvDatumGod applied to the current time, while the end date
        ' keeps its control default.
        txtOd.Value = PrvDatumGod(Now)

        ' The list must be filled before CekirajOdLista runs, since checking can only match items
        ' that already exist.
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokProd.CekirajOdLista(sTipDokProd)


        lstTipDokProd.Height = 150
        lstTipDokProd.Width = 200

        grboxPrikazi.Top = 5
        grboxPrikazi.Left = 220

        ' The group and subgroup lists are filled from their named sources so they can be
        ' multi-selected as an alternative to the single-code fields.
        lstGrupa.PopolniLista("Grupi")
        lstPodg.PopolniLista("Podgrupi")

        lstGrupa.Height = 100
        lstPodg.Height = 100

        If KirLatGrPodg = "L" Then
            lstPodg.Font = New System.Drawing.Font(fontTekNum, 9, FontStyle.Regular)
            lstGrupa.Font = New System.Drawing.Font(fontTekNum, 9, FontStyle.Regular)
        End If


        ' All seven checkboxes share one caption and start hidden. Proveri reveals each one when
        ' its code field gets text.
        chAPod1.Text = resTek.GetStrRob("p-kontra")
        chAPod2.Text = resTek.GetStrRob("p-kontra")
        chAPod3.Text = resTek.GetStrRob("p-kontra")
        chAPod4.Text = resTek.GetStrRob("p-kontra")
        chAPod5.Text = resTek.GetStrRob("p-kontra")
        chAPod6.Text = resTek.GetStrRob("p-kontra")
        chAPod7.Text = resTek.GetStrRob("p-kontra")

        chAPod1.Visible = False
        chAPod2.Visible = False
        chAPod3.Visible = False
        chAPod4.Visible = False
        chAPod5.Visible = False
        chAPod6.Visible = False
        chAPod7.Visible = False

        ' Renaming comes last, after the layout and every setting above have used the original
        ' control references.
        IminjataPostavi()

    End Sub

    ''' <summary>
    ''' Gives the filter controls and buttons fixed Name strings. Changing a string here changes the
    ''' name any name-based lookup sees for that control.
    ''' </summary>
    Private Sub IminjataPostavi()

        txtOrgEd.Name = "tOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtPodg.Name = "tPodg"
        txtGr.Name = "tGr"
        txtKom.Name = "tKom"
        txtLok.Name = "tLok"
        txtBrandOd.Name = "tBrandOd"
        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        txtDrugo6.Name = "tDrugo6"
        txtDrugo7.Name = "tDrugo7"
        btnEkran.Name = "bEkran"
        btnPreview.Name = "bPreview"
        btnPrint.Name = "bPrint"
        txtOd.Name = "dtOd"
        txtDo.Name = "dtDo"
        txtDivizija.Name = "tDivizija"

    End Sub

    ''' <summary>
    ''' Puts the user's default brand code into the brand field through UnvFunkcii.
    ''' </summary>
    Protected Overrides Sub DrugoLoadPoUserPref()

        UnvFunkcii.PostaviDefSifBrand(txtBrandOd)

    End Sub

    ''' <summary>
    ''' The form height is derived from ZgolemenaVisina with the factor 2.9.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer

        TocnaVisina = ZgolemenaVisina(2.9)

    End Function
    Protected Overrides Sub NaknPoPotv()
        'pri otvaranje, incijaliziranje i vo nova potvrda
        Me.ActiveControl = txtOrgEd

    End Sub

    ''' <summary>
    ''' Gathers all filters as strings and DaNe flags, then hands them to the selected report
    ''' routine. The checked document types, groups and subgroups arrive as strings built by
    ''' DajCekiraniPoNovo.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()

        Dim Chek As Boolean = True

        Dim OrgEd, pBrand1, pBrand2, DatOd, DatDo, TipDok As String
        Dim Grupa As String
        Dim PocnuvaSo As String
        Dim aGr1, aPg1 As String

        Dim Kontra, Drugo1a, Drugo2a, Drugo3a, Drugo4a, Drugo5a, Drugo6a As DaNe

        Dim KakovRep As KakovReport = KakovReport.Standarden

        TipDok = lstTipDokProd.DajCekiraniPoNovo()

        Grupa = ""

        aGr1 = lstGrupa.DajCekiraniPoNovo()
        aPg1 = lstPodg.DajCekiraniPoNovo()

        Kontra = DaNe.Ne
        Drugo1a = DaNe.Ne
        Drugo2a = DaNe.Ne
        Drugo3a = DaNe.Ne
        Drugo4a = DaNe.Ne
        Drugo5a = DaNe.Ne
        Drugo6a = DaNe.Ne

        'zimi go PocnuvaSo
        PocnuvaSo = Replace(txtImeArtDel.Text.Trim, "*", "%")

        'Org edinica
        If txtOrgEd.Text.Trim <> "" Then OrgEd = txtOrgEd.Text.Trim

        'napolni datum
        DatOd = Convert.ToString(txtOd.Value)
        DatDo = Convert.ToString(txtDo.Value)

        'brand
        If txtBrandOd.Text.Trim <> "" Then
            pBrand1 = txtBrandOd.Text.Trim
            pBrand2 = txtBrandOd.Text.Trim
        Else
            pBrand1 = ""
            pBrand2 = ""
        End If

        ' The checkboxes map to the flags shifted by one: chAPod1 sets Kontra, chAPod2 sets
        ' Drugo1a, and so on up to chAPod7, which sets Drugo6a.
        If chAPod1.Checked = Chek Then Kontra = DaNe.Da
        If chAPod2.Checked = Chek Then Drugo1a = DaNe.Da
        If chAPod3.Checked = Chek Then Drugo2a = DaNe.Da
        If chAPod4.Checked = Chek Then Drugo3a = DaNe.Da
        If chAPod5.Checked = Chek Then Drugo4a = DaNe.Da
        If chAPod6.Checked = Chek Then Drugo5a = DaNe.Da
        If chAPod7.Checked = Chek Then Drugo6a = DaNe.Da


        ' Both routines take the same argument list. If neither radio button is checked, no report
        ' runs.
        If optKpi.Checked = True Then
        IzvKomerc.KPI(KadeIzv, OrgEd, DatOd, DatDo, txtArtOd.Text.Trim, _
                            txtArtDo.Text.Trim, txtGr.Text.Trim, _
                            txtPodg.Text.Trim, txtLok.Text.Trim, pBrand1, TipDok, Grupa, _
                            txtDrugo1.Text.Trim, txtDrugo2.Text.Trim, txtDrugo3.Text.Trim, _
                            txtDrugo4.Text.Trim, txtDrugo5.Text.Trim, _
                            txtDrugo6.Text, txtDrugo7.Text, aPg1, aGr1, _
                            PocnuvaSo, Kontra, Drugo1a, Drugo2a, Drugo3a, Drugo4a, Drugo5a, Drugo6a, txtDivizija.Text.Trim)
        ElseIf optKpiKasa.Checked = True Then
        IzvKomerc.KPIKasa(KadeIzv, OrgEd, DatOd, DatDo, txtArtOd.Text.Trim, _
                            txtArtDo.Text.Trim, txtGr.Text.Trim, _
                            txtPodg.Text.Trim, txtLok.Text.Trim, pBrand1, TipDok, Grupa, _
                            txtDrugo1.Text.Trim, txtDrugo2.Text.Trim, txtDrugo3.Text.Trim, _
                            txtDrugo4.Text.Trim, txtDrugo5.Text.Trim, _
                            txtDrugo6.Text, txtDrugo7.Text, aPg1, aGr1, _
                            PocnuvaSo, Kontra, Drugo1a, Drugo2a, Drugo3a, Drugo4a, Drugo5a, Drugo6a, txtDivizija.Text.Trim)
        End If
    End Sub

    ''' <summary>
    ''' Entering a subgroup code clears the subgroup checklist, so only one of the two subgroup
    ''' filters is active at a time.
    ''' </summary>
    Private Sub txtPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPodg.Validated

        If txtPodg.Text <> "" Then lstPodg.Decekiraj()

    End Sub

    Private Sub txtGr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGr.Validated

        If txtGr.Text <> "" Then lstGrupa.Decekiraj()

    End Sub

    ''' <summary>
    ''' Checking any group in the list clears the typed group code, which mirrors txtGr_Validated.
    ''' </summary>
    Private Sub lstGrupa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstGrupa.Validated

        If lstGrupa.DaliECekirano = True Then
            txtGr.Text = ""
        End If

    End Sub

    Private Sub lstPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPodg.Validated

        If lstPodg.DaliECekirano = True Then
            txtPodg.Text = ""
        End If

    End Sub

    Private Sub txtDrugo1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDrugo1.Validated
        Proveri(txtDrugo1, chAPod1)
    End Sub

    Private Sub txtDrugo2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDrugo2.Validated
        Proveri(txtDrugo2, chAPod2)
    End Sub

    Private Sub txtDrugo3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDrugo3.Validated
        Proveri(txtDrugo3, chAPod3)
    End Sub

    Private Sub txtDrugo4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDrugo4.Validated
        Proveri(txtDrugo4, chAPod4)
    End Sub

    Private Sub txtDrugo5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDrugo5.Validated
        Proveri(txtDrugo5, chAPod5)
    End Sub

    Private Sub txtDrugo6_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDrugo6.Validated
        Proveri(txtDrugo6, chAPod6)
    End Sub

    Private Sub txtDrugo7_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDrugo7.Validated
        Proveri(txtDrugo7, chAPod7)
    End Sub

    ''' <summary>
    ''' Shows the checkbox while its code field has non-blank text. When the field is blank, the box
    ''' is unchecked before it is hidden, so a hidden box cannot still set its flag to Da in
    ''' IzvrsiPrikaz.
    ''' </summary>
    Private Function Proveri(ByVal txt As System.Windows.Forms.TextBox, ByVal ch As OpstCheckBox) As String

        If txt.Text.Trim <> "" Then
            ch.Visible = True
        Else
            ch.CheckState = CheckState.Unchecked
            ch.Visible = False
        End If

    End Function

End Class
