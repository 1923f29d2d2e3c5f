' Collects the filters for a report run through IzvMater.NesprovPromC: an optional date range, a
' GrOrg code, Podgrupi and Grupi codes, a Komint account, a KatArt from/to range and a GrpMarza
' code. NacrtajEkran spreads these fields over the left and right panels. DrugoLoad sets the
' defaults and hides grpKadePrikazi, and IzvrsiPrikaz reads every field and sends it on with the
' literal "G". The chSite checkbox decides whether the dates take part at all.
Imports WTrgP.PodgOpst

Public Class PodgNesprovC
    Inherits PodgOpst
    Private GreskaProv As New ErrorProvider
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblSifArtOd As New Label
    Private lblImeArtOd As New Label
    Private WithEvents txtSifArtOd As New TugaSifra("KatArt", 6, lblImeArtOd, Nothing)
    Private lblSifArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtSifArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblSifPodgr As New Label
    Private lblImePodgr As New Label
    Private WithEvents txtSifPodgr As New TugaSifra("Podgrupi", 6, lblImePodgr, Nothing)
    Private lblSifGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtSifGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblKto As New Label
    Private lblImeKto As New Label
    Private WithEvents txtKto As New TugaSifra("Komint", 6, lblImeKto, Nothing)
    Private lblGrpMarza As New Label
    Private lblImeGrpMarza As New Label
    ''' <summary>
    ''' Only this lookup is handed GreskaProv; the other lookups get Nothing in that position.
    ''' </summary>
    Private WithEvents txtGrpMarza As New TugaSifra("GrpMarza", 4, lblImeGrpMarza, GreskaProv, True)
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblch As New Label

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overloads Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overloads Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-zal_po_oe", 750, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01)


        DodPoleMe("datum", 8, lblOd, txtOd)
        ' txtDo goes on the same row as txtOd and reuses lblOd, so the start and end dates share
        ' one caption.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        ' chSite has no caption key of its own; its text is set later in DrugoLoad from the
        ' p-check resource.
        DodPoleMe("prazen", 10, lblch, chSite)
        NadoluTekMe(0.5)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        DodPoleOpisMe("Podgrupa", 6, lblSifPodgr, txtSifPodgr, lblImePodgr, 20)
        DodPoleOpisMe("Grupa", 3, lblSifGr, txtSifGr, lblImeGr, 20)

        ZavrsiNovBezGroup()
        ' Second column: the Komint account, the article range and the GrpMarza code are placed in
        ' pnlDesen.
        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("m-dobavuvac", 8, lblKto, txtKto, lblImeKto, 10)


        DodPoleOpisMe("p-art_od", 6, lblSifArtOd, txtSifArtOd, lblImeArtOd, 15)
        DodPoleOpisMe("p-art_do", 6, lblSifArtDo, txtSifArtDo, lblImeArtDo, 15)
        DodPoleOpisMe("m-semamarza", 3, lblGrpMarza, txtGrpMarza, lblImeGrpMarza, 10)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub
    Protected Overloads Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOd
        txtOd.Value = DatVre.PrvDatumGod(Now)
        chSite.Text = resTek.GetStrRob("p-check")

        ' Hides grpKadePrikazi; the report call in IzvrsiPrikaz takes no KadeIzv argument either.
        grpKadePrikazi.Visible = False
    End Sub
    Protected Overloads Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOd
    End Sub
    Protected Overloads Overrides Function TocnaVisina() As Integer

        ' Height comes from ZgolemenaVisina with factor 2.9 instead of a fixed pixel value.
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overloads Overrides Sub IzvrsiPrikaz()
        Dim Od As String = ""
        Dim Do_ As String = ""
        ' When chSite is ticked, both bounds stay empty strings and no dates reach the report.
        ' Otherwise each date Value is turned into text with Convert.ToString.
        If chSite.Checked = False Then
            Od = Convert.ToString(txtOd.Value)
            Do_ = Convert.ToString(txtDo.Value)
        End If
        ' Text fields are passed untrimmed in this order: GrOrg, dates, article range, group,
        ' subgroup, account and GrpMarza. The group comes before the subgroup here, even though
        ' the screen shows the subgroup first.
        IzvMater.NesprovPromC("G", txtGOrgEd.Text, Od, Do_, _
           txtSifArtOd.Text, txtSifArtDo.Text, _
           txtSifGr.Text, txtSifPodgr.Text, txtKto.Text, txtGrpMarza.Text)
    End Sub
    Protected Overloads Overrides Function DefMeniLevo() As String()
        Dim niza() As String = {"", _
         "a-cengrorg1", _
         "a-grppromcenasemamarza", _
         "a-gotovsurovorg", _
         "a-sostav", _
         "a-gsostav", _
         "a-raskn-norm", _
         "a-raskn-norm-prom", _
         "a-raskn-promet", _
         "a-ceni_po_grorged", _
         "a-pr_sostav", _
         "a-art_beznorm", _
         "a-pregl_norm_gorged", _
         "a-nerask_stavki", _
         "a-pregl_nesprovpromC", _
         "a-kontr_art_kaf", _
         "h-F8p", _
         "h-F11", _
         "h-F12"}
        Return niza
    End Function

End Class
