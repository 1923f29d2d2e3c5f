''' <summary>
''' A filter form for an article report, covering an article range, group, subgroup, location,
''' division and seven further article attributes, passed to IzvMatic.PreglABarPak. The range and
''' grouping fields go in the left panel and the rest in the right. Unlike Podg2DokZaedno, the base
''' constructor receives an extra True argument and the form height is fixed.
''' </summary>
Public Class PodgABarPak
  Inherits PodgOpst

  Sub New(ByVal AktMoznost As String)
    MyBase.New("", AktMoznost, True)
    'PodgABarPak
    InitializeComponent()
  End Sub
  Protected Overrides Sub NacrtajEkran()
    Me.GreskaProv.ContainerControl = Me
    OpstiPodatociForma("meni-art", 550, TekProm.fontTekNum, 9, 880)
    SetirajParamForma(TekProm.TipoviMaski.Gusta)

    NovContainer(pnlLev)
    NovBezGroup()

    NadoluTekMe(1.0F)
    DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
    DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
    ' The larger gap visually separates the article range from the group fields.
    NadoluTekMe(2.0F)

    DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
    DodPoleOpisMe(NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)

    ZavrsiNovBezGroup()

    NovContainer(pnlDesen)
    NovBezGroup()
    NadoluTekMe(1.0F)

    DodPoleMe("Lokacija", 10, lblLok, txtLok)
    ' The captions for these fields come from NajdiOpcImeMaska, while Lokacija uses its literal
    ' key.
    DodPoleOpisMe(NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
    DodPoleOpisMe(NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
    DodPoleOpisMe(NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
    DodPoleOpisMe(NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
    DodPoleOpisMe(NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
    DodPoleOpisMe(NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
    DodPoleOpisMe(NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
    DodPoleOpisMe(NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)

    ZavrsiNovBezGroup()
    DefContainer()

  End Sub

  Protected Overrides Sub DrugoLoad()
    Me.ActiveControl = Me.txtArtOd
    ' The output choice group is hidden because IzvrsiPrikaz passes the literal "G" as its first
    ' argument instead of KadeIzv.
    Me.grpKadePrikazi.Visible = False
  End Sub
  Protected Overrides Function TocnaVisina() As Integer
    ' A constant height replaces the ZgolemenaVisina calculation, since the right panel holds nine
    ' rows.
    Return 500
  End Function

  Protected Overrides Sub NaknPoPotv()
    Me.ActiveControl = Me.txtArtOd
  End Sub
  Protected Overrides Sub IzvrsiPrikaz()
    ' Only txtLok is trimmed, so every other field is passed exactly as typed, including any
    ' surrounding spaces.
    IzvMatic.PreglABarPak("G", txtArtOd.Text, txtArtDo.Text, txtGr.Text, txtPodg.Text, txtDivizija.Text, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtDrugo6.Text, txtDrugo7.Text, txtLok.Text.Trim)
  End Sub


End Class
