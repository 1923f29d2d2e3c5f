' Builds and runs a parameter form for a sales report through the PodgOpst base class.
' NacrtajEkran lays out a left panel with report-layout radio buttons, organisational-unit fields,
' a date range and an as-of date, and a right panel with article range, group and subgroup
' filters. DrugoLoad sets the defaults. IzvrsiPrikaz turns the choices into flags and filter
' strings and hands them to IzvCD.ProdVozila. Validation handlers keep the single unit and the
' unit group mutually exclusive.
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms

Public Class PodgProdVozilaCD : Inherits PodgOpst

  Sub New(ByVal AktMoznost As String)
    ' The base constructor runs before InitializeComponent, as VB requires when calling MyBase.New
    ' explicitly.
    MyBase.New("", AktMoznost, True)
    InitializeComponent()
  End Sub

#Region "Dizajn"
  Protected Overrides Function ImeInterno() As String
    Return modPrv.ImeNaUserot & "ProdVozilaCD"
  End Function
  Protected Overrides Function ImeIzvestaj() As String
    Return ""
  End Function
  Protected Overrides Function PregledKadeDef() As String
    Return "G"
  End Function
  Protected Overrides Sub NacrtajEkran()
#Region "Osnovna nastava"
    GreskaProv.ContainerControl = Me
    ' The numeric arguments set the form's layout metrics in the base class.
    OpstiPodatociForma("meni-prom_art", 550, TekProm.fontTekNum, 9, 880)

    SetirajParamForma(TekProm.TipoviMaski.Gusta)

#End Region
#Region "leva kontrolna tabela"
    NovContainer(pnlLev)

    NovGroupRadio(grboxIzv, pnlLev, "p-prik")
    DodPoleRadio("p-zb_poart", optSumaren)
    DodPoleRadio("naporeden-pregled-org", optOrgPoKoloni)
    DodPoleRadio("detorg", optDetalnoOrg)
    DodPoleRadio("p-prod_pograd", optPoGradovi)
    ' 190 closes the radio group; the four options added above belong to it.
    ZavrsiGroupRadio(190)

    NovBezGroup()
    DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
    DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
    ' Adds extra vertical space between the unit fields and the date fields.
    NadoluTekMe(0.5F)
    DodPoleMe("m-datdok", 8, lblOd, txtOd)
    DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
    DodPoleMe("prazen", 10, lblch, chSite)
    DodPoleMe("datum", 8, lblNaDat, txtNaDat)
    ZavrsiNovBezGroup()

#End Region
#Region "desna kontrolna tabela"
    NovContainer(pnlDesen)
    NovBezGroup()
    NadoluTekMe(0.01F)
    DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
    DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
    DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Grupa"), 6, lblGr, txtGr, lblImeGr, 10)
    DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
    ZavrsiNovBezGroup()
#End Region
    DefContainer()
  End Sub
#End Region

#Region "Override Rutini"

  Protected Overrides Sub DrugoLoad()
    Me.ActiveControl = optSumaren
    ' The unit group field starts with a default so the report covers that group unless the user
    ' changes it.
    txtGOrgEd.Text = "M+P+K"
    chSite.Text = resTek.GetStrRob("p-check")
    chSoDanok.Text = resTek.GetStrRob("mp-So_danok")
    chSoDanok.Checked = True
    txtOd.Value = DatVre.PrvDatumGod(Today)
    optSumaren.Checked = True
    ' Called last so control visibility matches the default option checked just above.
    IntelliCheck()
  End Sub

  Protected Overrides Sub NaknPoPotv()
  End Sub

  Protected Overrides Function TocnaVisina() As Integer
    Return ZgolemenaVisina(2.9)
  End Function

  Protected Overrides Sub IzvrsiPrikaz()
    Dim FC As String = ""
    Dim OrgEd As String
    Dim KoiOE As String
    Dim KoiDet As DaNe = DaNe.Da
    Dim wSoDanok As Boolean

    ' Resolves the unit filter before the call below, which needs both OrgEd and KoiOE.
    VidiKoiOE(OrgEd, KoiOE)
    ' The second argument to ProdVozila comes from chSite, not from chSoDanok.
    wSoDanok = chSite.Checked

    Dim OrgPoKoloni As Boolean = False
    Dim Sumaren As Boolean = False
    Dim PoGradovi As Boolean = False

    ' At most one flag is set. When optDetalnoOrg is chosen, all three stay False, so that layout
    ' is the case with no flag.
    If optOrgPoKoloni.Checked Then
      OrgPoKoloni = True
    ElseIf optSumaren.Checked Then
      Sumaren = True
    ElseIf optPoGradovi.Checked Then
      PoGradovi = True
    End If

    IzvCD.ProdVozila("G", wSoDanok, txtOd.Value, txtDo.Value, OrgEd, KoiOE, OrgPoKoloni, Sumaren, txtArtOd.Text, txtArtDo.Text, txtKom.Text, txtGr.Text, txtPodg.Text, "", PoGradovi)

  End Sub

  Private Sub VidiKoiOE(ByRef OrgEd As String, ByRef KoiOe As String)
    Dim GrOrg As BazaGrOrg
    Dim GGrOrg As String
    Dim greska As Greski
    OrgEd = ""
    KoiOe = ""
    ' A single unit takes precedence. A group is used only when the unit field is empty. If the
    ' group cannot be loaded, both outputs stay empty.
    If txtOrgEd.Text.Trim <> "" Then
      OrgEd = txtOrgEd.Text.Trim
      KoiOe = ""
    ElseIf txtGOrgEd.Text.Trim <> "" Then
      GrOrg = New BazaGrOrg
      If GrOrg.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, greska) Then
        KoiOe = GrOrg.DajNizaOrgEd
      End If
      GrOrg = Nothing
      OrgEd = ""
    End If
  End Sub

  Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
    ' Editing either date clears chSite, so any date change switches that option off.
    chSite.Checked = False
  End Sub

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

  Private Sub txtArtOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtArtOd.Validated
    ' A lone start article becomes a one-item range, for example start 100 with an empty end gives
    ' 100 to 100.
    If txtArtDo.Text = "" Then txtArtDo.Text = txtArtOd.Text
  End Sub

  Private Sub opt_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optOrgPoKoloni.CheckedChanged, optSumaren.CheckedChanged, optDetalnoOrg.CheckedChanged, optPoGradovi.CheckedChanged
    IntelliCheck()
  End Sub

  Private Sub IntelliCheck()
    'pokazi kontroli spored izvestaj
    If optSumaren.Checked Then
      GrupaDatVisible(True)

      ZalDatVisible(False)

    Else
      GrupaDatVisible(True)

      ZalDatVisible(False)
    End If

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

#End Region

End Class
