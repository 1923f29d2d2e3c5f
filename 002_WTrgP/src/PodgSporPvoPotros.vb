''' <summary>
''' A parameter form gathers a unit and a document type for the consumption side and for the
''' production side, a document-number range, a date range and two check boxes, and then hands them
''' to IzvProizvodstvo.SporProizvPotros. The base class drives its lifecycle: NacrtajEkran lays out
''' the fields, DrugoLoad seeds the defaults and IzvrsiPrikaz runs the report. The unit and type
''' defaults come from TekParam when the form's fields initialize, and DrugoLoad copies them into
''' the text boxes. Editing either date clears chSite.
''' </summary>
Public Class PodgSporPvoPotros

    ''' <summary>
    ''' These four defaults are read once per form instance, during field initialization and so
    ''' before the constructor body runs.
    ''' </summary>
    Private DefProizOrgTrosok As Integer = TekParam.ZemiInt("proiz_org_trosok")
    Private DefProizOrgProizv As Integer = TekParam.ZemiInt("proiz_org_proizv")
    Private DefProizTipdTrosok As Integer = TekParam.ZemiInt("proiz_tipd_trosok")
    Private DefProizTipdProizv As Integer = TekParam.ZemiInt("proiz_tipd_proizv")

    ''' <summary>
    ''' The value is trimmed, so surrounding spaces cannot defeat the exact comparison in DrugoLoad.
    ''' </summary>
    Private KojaFirma As String = TekParam.ZemiStr("KojaFirma").Trim

    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub
    
    Protected Overrides Function ImeInterno() As String
        ' Prefixing with ImeNaUserot gives each user a distinct internal name for this form.
        Return ImeNaUserot + "PodgSporPvoPotros"
    End Function
    Protected Overrides Function ImeIzvestaj() As String
        Return "SPOREDBA POTRO[ENO / PROIZVEDENO"
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-art", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)   'najgore
        DodPoleOpisMe("p-orged_tros", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-orged_proiz", 6, lblOrgEdPvo, txtOrgEdPvo, lblImeOrgEdPvo, 10)
        DodPoleOpisMe("p-TD_tros", 6, lblTipDokTros, txtTipDokTros, lblImeTipDokTros, 10)
        DodPoleOpisMe("p-TD_pvo", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
        DodPoleMe("p-br_rabnal", 5, lblBrDok, txtBrDok)
        ' The upper bound is placed beside the lower bound and shares lblBrDok, so each range
        ' shows as one labelled row.
        DodPoleMeDesnoTxt(1, 5, lblBrDok, txtBrDokDo)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 9, lblch, chSite)
        DodPoleMe("prazen", 18, lblSamoVod, chSamoVod)

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        txtOrgEd.Text = DefProizOrgTrosok.ToString
        txtOrgEdPvo.Text = DefProizOrgProizv.ToString
        txtTipDok.Text = DefProizTipdProizv.ToString
        txtTipDokTros.Text = DefProizTipdTrosok.ToString
        Me.ActiveControl = txtOrgEd
        ' Only the start date gets a default here, the value of DatVre.PrvDatumGod for the current
        ' time, and txtDo keeps whatever the control starts with.
        txtOd.Value = DatVre.PrvDatumGod(Now)
        ' chSite is checked after txtOd is set, because setting txtOd fires txtOd_ValueChanged,
        ' and that handler would otherwise clear the default.
        chSite.Checked = True
        chSite.Text = resTek.GetStrRob("p-check")
        chSamoVod.Text = resTek.GetStrRob("tros_samo_vodart")
        ' The comparison is exact and case-sensitive, so chSamoVod starts checked only for that
        ' one setting value.
        If KojaFirma = "LANRAVAN" Then
            chSamoVod.Checked = True
        End If
        ' IminjataPostavi runs last and gives the listed controls fixed short names, while chSite
        ' and the date fields keep their designer names.
        IminjataPostavi()
    End Sub

    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtOrgEdPvo.Name = "tOrgEdPvo"

        txtBrDok.Name = "tBrDok"
        txtBrDokDo.Name = "tBrDokDo"
        txtTipDok.Name = "tTipDok"
        txtTipDokTros.Name = "tTipDokTros"
        chSamoVod.Name = "cSamoVod"

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub NaknPoPotv()
        ' After confirmation, focus returns to the first field, as it does on load.
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        ' LocSoTros is always True, so the test below reduces to whether chSamoVod is checked.
        Dim LocSoTros As Boolean = True
        Dim SamoVod As DaNe
        Dim DatOdLoc As String = ""
        Dim DatDoLoc As String = ""

        SamoVod = DaNe.Ne

        DatOdLoc = Konv.ObjVoStr(txtOd.Value)
        DatDoLoc = Konv.ObjVoStr(txtDo.Value)


        If chSamoVod.Checked = LocSoTros Then
            SamoVod = DaNe.Da
        End If

        ' The arguments go in this order: consumption unit, production unit, dates, number range,
        ' consumption type, production type and the flag; the text fields are passed without
        ' checks here.
        IzvProizvodstvo.SporProizvPotros(KadeIzv, txtOrgEd.Text, txtOrgEdPvo.Text, DatOdLoc, DatDoLoc, _
               txtBrDok.Text, txtBrDokDo.Text, txtTipDokTros.Text, txtTipDok.Text, SamoVod)
    End Sub

    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        ' One handler serves both date controls, so any date change, including the one set in
        ' DrugoLoad, unchecks chSite.
        chSite.Checked = False
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-proiz", "a-otv-rabnal", "a-treb-proiz", _
                             "a-priem-proiz", "a-anal_rabnal", "a-pec_rabnal", _
                             "a-sostav", "a-pr_sostav", "a-semi_fix", "a-plan_pvosur", _
                             "a-potr_repro", "a-pvopo_rabnal", "a-pregl_fixtros", _
                             "a-potr_norm", "a-potr_sur", "a-proizv_votek"}
    End Function
End Class
