''' <summary>
''' Builds a parameter screen for price-list reports in two modes chosen by KojIzv: "PC" gives one
''' price-list overview filtered by article, subgroup, group and komint, and "SP" gives a
''' specification with a choice between plain and per-article output. NacrtajEkran, ImeIzvestaj and
''' IzvrsiPrikaz all branch on sKojIzv, so the property needs its value before the screen is drawn;
''' with any other value only the period-type, date and price-type fields are drawn and IzvrsiPrikaz
''' calls nothing. The per-article radio button shows or hides the article filter group, and
''' IzvrsiPrikaz reads the fields and sends them to one IzvMatic call.
''' </summary>
Public Class PodgPreglPerCen

    Private GreskaProv As New ErrorProvider
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblTipPerCen As New Label
    Private lblImeTipPerCen As New Label
    Private WithEvents txtTipPerCen As New TugaSifra("TipPerCenovnik", 4, lblImeTipPerCen, GreskaProv)
    Private grboxKojIzv As New GroupBox
    Private WithEvents optSpecif As New OpstRadioButton
    Private WithEvents optPoArt As New OpstRadioButton
    Private sKojIzv As String = ""
    Private lblTipCen As New Label
    Private lblOpis As New Label
    Private WithEvents txtTipCen As New StrTextBox(1, "12 ", False, GreskaProv)
    Private lblArt As New Label, lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo As New Label, lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblGr As New Label, lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New Label, lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblKom As New Label, lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private grboxPoArtikli As New GroupBox

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        ' The title follows the mode: "PC" gives the overview title, and every other value,
        ' including "SP" and empty, gives the specification title.
        If sKojIzv = "PC" Then Return "PREGLED NA CENOVNIK"
        Return "SPECIFIKACIJA NA CENOVNICI"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        Call OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        Call SetirajParamForma(TekProm.TipoviMaski.Mala)
        Call NovContainer(pnlLev)
        Call NovBezGroup()
        Call NadoluTekMe(0.01)
        Call DodPoleOpisMe("m-tippercen", 6, lblTipPerCen, txtTipPerCen, lblImeTipPerCen, 15)
        Call DodPoleMe("datum", 8, lblOd, txtOd)
        Call DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        ' The price-type code appears only outside "PC" mode; in "PC" mode the single article
        ' field takes its place.
        If sKojIzv <> "PC" Then Call DodPoleOpisMe("m-sifcen", 2, lblTipCen, txtTipCen, lblOpis, 10)
        If sKojIzv = "PC" Then Call DodPoleOpisMe("p-art", 6, lblArt, txtArtOd, lblImeArt, 10)
        Call ZavrsiNovBezGroup()
        ' The radio choice exists only in "SP" mode; DrugoLoad checks optSpecif, so the plain
        ' specification is the default.
        If sKojIzv = "SP" Then
            Call NovGroupRadio(grboxKojIzv, pnlLev, "prazen")
            Call DodPoleRadio("p-specif", optSpecif)
            Call DodPoleRadio("p-prod_art", optPoArt)
            Call ZavrsiGroupRadio(190)
        End If
        Call NovContainer(pnlDesen)
        If sKojIzv = "PC" Then
            Call NovBezGroup()
            Call DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
            Call DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
            Call DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_dob"), 6, lblKom, txtKom, lblImeKom, 10)
            Call ZavrsiNovBezGroup()
        End If
        ' The same txtArtOd, lblArt and filter controls as in "PC" mode are reused here inside
        ' grboxPoArtikli, which DrugoLoad hides until the per-article option is chosen.
        If sKojIzv = "SP" Then
            Call NovGroup(grboxPoArtikli, pnlDesen, "meni-art")
            Call DodPoleOpis("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
            Call DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
            Call DodPoleOpis(AltIm.NajdiOpcImeMaska("p-komint_dob"), 6, lblKom, txtKom, lblImeKom, 10)
            Call DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
            Call DodPoleOpis(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
            Call ZavrsiGroup(400)
        End If
        Call DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtTipPerCen
        optSpecif.Checked = True
        lblOpis.Text = resTek.GetStrRob("m-opiscen")
        ' Starts hidden to match optSpecif being checked; optPoArt_CheckedChanged toggles it
        ' afterwards.
        grboxPoArtikli.Visible = False
        optSpecif.Text = StrConv(optSpecif.Text, VbStrConv.ProperCase)
        ' Only the start date gets a default, taken from PrvDatumMesec of today; txtDo keeps the
        ' value DatumTextBox gives it.
        txtOd.Value = PrvDatumMesec(Today)
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtTipPerCen
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Dim sDo As String
        ' Both dates travel to the report as text from Convert.ToString, not as Date values.
        Dim sOd As String = Convert.ToString(txtOd.Value)
        sDo = Convert.ToString(txtDo.Value)
        If sKojIzv = "PC" Then
            ' Overview mode passes only txtArtOd as the article filter, with each filter trimmed;
            ' txtArtDo is not used here.
            IzvMatic.PregPerCen(KadeIzv, txtTipPerCen.Text, sOd, sDo, txtArtOd.Text.Trim, txtPodg.Text.Trim, txtGr.Text.Trim, txtKom.Text.Trim)
        ElseIf KojIzv = "SP" Then
            If optSpecif.Checked Then
                IzvMatic.SpecPerCen(KadeIzv, txtTipPerCen.Text, sOd, sDo, txtTipCen.Text.Trim)
            ElseIf optPoArt.Checked Then
                ' Per-article output needs a price type of exactly "1" or "2" after trimming; a
                ' blank entry, for example, shows the TipCen2ili1 message via Por and no report is
                ' run, while the plain specification accepts any value.
                If txtTipCen.Text.Trim = "2" OrElse txtTipCen.Text.Trim = "1" Then
                    IzvMatic.SpecPerCenPoArt(KadeIzv, txtTipPerCen.Text, sOd, sDo, txtTipCen.Text.Trim, txtArtOd.Text, txtArtDo.Text, txtGr.Text, txtPodg.Text, txtKom.Text)
                Else
                    Por("TipCen2ili1")
                    Exit Sub
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps the article filter group visible exactly while the per-article option is checked.
    ''' </summary>
    Private Sub optPoArt_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPoArt.CheckedChanged
        grboxPoArtikli.Visible = optPoArt.Checked
    End Sub

    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", _
        "a-mcengrorg", _
        "a-CenGrOrg", _
        "a-ceni_po_grorged", _
        "a-sporedba", _
        "a-tippercen", _
        "a-percenceni", _
        "a-pregl_tippercen", _
        "a-pregl_percen", _
        "a-spec_percen", _
        "h-F8p", "h-F11", "h-F12" _
        }
    End Function

End Class
