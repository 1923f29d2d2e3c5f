' Collects filters for a service review report and hands them to IzvProizvodstvo.ServisPreglRN_ZIK
' when the base form calls IzvrsiPrikaz. NacrtajEkran lays out the org unit, machine and worker
' code fields, the open-date range, an all-dates checkbox, chStavki and a three-way radio group on
' the left panel. DrugoLoad then fills the texts from resTek, ticks the all-dates box and
' positions the radio group. Changing either date unticks the all-dates box. IzvrsiPrikaz turns
' the checkbox and radio states into the single-letter codes and the blank-or-text dates that the
' report call receives.
Imports System.Data.SqlClient

Public Class PodgPreglServisZIK
	Inherits PodgOpst
    Private GreskaProv As New ErrorProvider
    Private RabN_Vreminja As String = TekParam.ZemiStr("rabn_vreminja").Trim
    Private DefProizOrgTrosok As Integer = TekParam.ZemiInt("proiz_org_trosok")
    Private DefProizOrgProizv As Integer = TekParam.ZemiInt("proiz_org_proizv")
    Private DefProizTipdTrosok As Integer = TekParam.ZemiInt("proiz_tipd_trosok")
    Private DefProizTipdProizv As Integer = TekParam.ZemiInt("proiz_tipd_proizv")
    Private DefProizTipdProizv2 As Integer = TekParam.ZemiInt("proiz_tipd_proizv2")
    Private bServisKlima As String = TekParam.ZemiStr("Servis_Klima")

    Private WithEvents optAltSite As New OpstRadioButton
    Private WithEvents optAltServis As New OpstRadioButton
    Private WithEvents optAltMont As New OpstRadioButton
    Private WithEvents optAltDeMont As New OpstRadioButton

    Private grboxAltOpt As New GroupBox
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)

    Private lblOrgEdPvo As New Label
    Private lblImeOrgEdPvo As New Label
    Private WithEvents txtOrgEdPvo As New TugaSifra("OrgEd", 6, lblImeOrgEdPvo, Nothing)

    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private chSite As New OpstCheckBox
    Private lblch As New Label

    Private lblKomint As New Label
    Private lblImeKomint As New Label
    Private WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKomint, Nothing)

    Private lblMasina As New Label
    Private lblImeMasina As New Label
    Private WithEvents txtMasina As New TugaSifra("Masini", 15, lblImeMasina, Nothing)

    Private lblRab As New Label
    Private lblImeRab As New Label
    Private WithEvents txtRab As New TugaSifra("Rabotnik", 6, lblImeRab, Nothing)

    Private lblOtvoreni As New Label
    Private WithEvents chOtvoreni As New OpstCheckBox
    Private lblZatvoreni As New Label
    Private WithEvents chZatvoreni As New OpstCheckBox
    Private lblZavrseniNezatv As New Label
    Private WithEvents chZavrseniNezatv As New OpstCheckBox
    Private lblStavki As New Label
    Private WithEvents chStavki As New OpstCheckBox


    Private sKojIzv As String = ""
    Private grboxLev As New GroupBox
    Private grboxOrg As New GroupBox
    Private grboxOtvZatv As New GroupBox
    Private optSite As New OpstRadioButton
    Private optOtv As New OpstRadioButton
    Private optZatv As New OpstRadioButton
#Region " Windows Form Designer generated code "

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, False)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub
#End Region
    Protected Overrides Function ImeInterno() As String
        ' Joins ImeNaUserot, KojIzv and a fixed suffix. With ImeNaUserot "A" and KojIzv left at
        ' "", the result is "APreglServis", so a caller that sets KojIzv gets a separate internal
        ' name for each value.
        Return ImeNaUserot & sKojIzv & "PreglServis"
    End Function
    Protected Overrides Function ImeIzvestaj() As String

    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-art", 550, fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-mas", 7, lblMasina, txtMasina, lblImeMasina, 15)
        DodPoleOpisMe("rabotnik", 7, lblRab, txtRab, lblImeRab, 15)
        DodPoleMe("m-dat-otv", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        DodPoleMe("prazen", 9, lblch, chSite)
        DodPoleMe("prazen", 15, lblStavki, chStavki)

        NovGroupRadio(grboxOtvZatv, pnlLev, "prazen")
        DodPoleRadio("prazen", optSite)
        DodPoleRadio("prazen", optOtv)
        DodPoleRadio("prazen", optZatv)
        ' Starting on optSite leaves sOtvZatv empty in IzvrsiPrikaz unless the user picks open or
        ' closed.
        optSite.Checked = True
        ZavrsiGroupRadio(190)

        ZavrsiNovBezGroup()
        DefContainer()

    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        btnPreview.Checked = True

        chSite.Checked = True
        chSite.Text = resTek.GetStrRob("p-check")
        chStavki.Text = resTek.GetStrRob("p-stavki")
        optSite.Text = resTek.GetStrRob("site")
        optOtv.Text = resTek.GetStrRob("p-otvoreni")
        optZatv.Text = resTek.GetStrRob("p-zatv")
        ' The radio group is placed relative to chStavki's laid-out position, 30 pixels below it.
        grboxOtvZatv.Top = chStavki.Top + 30

        txtOd.Value = PrvDatumGod(Now)

        txtMasina.VoForma = Me

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 580
    End Function

    Protected Overrides Sub NaknPoPotv()

        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Dim sOd As String = ""
        Dim sDo As String = ""
        ' The flags default to "N" and an empty open/closed code, which matches optSite and an
        ' unticked chStavki.
        Dim sZatv As String = "N"
        Dim sOtvZatv As String = ""

        If chStavki.Checked Then sZatv = "D"

        ' Dates travel as strings and stay empty while chSite is ticked, so the report then
        ' receives empty strings rather than the typed dates. If chSite is unticked, both dates go
        ' through Konv.ObjVoStr.
        If Not chSite.Checked Then
            sOd = Konv.ObjVoStr(txtOd.Value)
            sDo = Konv.ObjVoStr(txtDo.Value)
        End If
        If optOtv.Checked Then
            sOtvZatv = "O"
        ElseIf optZatv.Checked Then
            sOtvZatv = "Z"
        End If

        ' Code fields are passed as typed, without trimming, and the fifth argument is always an
        ' empty string. Example: with optZatv picked, chStavki ticked and chSite ticked, the call
        ' gets "Z", "D" and two empty dates.
        IzvProizvodstvo.ServisPreglRN_ZIK(KadeIzv, txtOrgEd.Text, sOd, sDo, "", txtMasina.Text, txtRab.Text, sOtvZatv, sZatv)

    End Sub

    ''' <summary>
    ''' One handler serves both date boxes: editing either one unticks chSite, so IzvrsiPrikaz sends
    ''' the typed range.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    Public Property KojIzv() As String
        Get
            KojIzv = sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    Protected Overrides Function DefMeniLevo() As String()
        ' Seven slots, indexes 0 to 6. Slot 0 is left empty and the rest hold menu keys.
        Dim LevList(6) As String
        LevList(0) = ""
        LevList(1) = "a-servis_rn_priem"
        LevList(2) = "a-servis_rn_zatv"
        LevList(3) = "a-servis_rn_pecat"
        LevList(4) = "a-servis_rn_pregl"
        LevList(5) = "a-servis_rn_kartica"
        LevList(6) = "a-potr-servis"

        Return LevList
    End Function
    ''' <summary>
    ''' chOtvoreni and chZatvoreni are visible only while chZavrseniNezatv is unticked.
    ''' </summary>
    Private Sub chZavrseniNezatv_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chZavrseniNezatv.CheckedChanged
        chZatvoreni.Visible = Not (chZavrseniNezatv.Checked)
        chOtvoreni.Visible = Not (chZavrseniNezatv.Checked)

    End Sub
End Class
