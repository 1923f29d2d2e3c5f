''' <summary>
''' Builds a report parameter form whose fields and dispatch depend on the KojIzv string.
''' NacrtajEkran, ImeInterno and IzvrsiPrikaz all read that value when they run. NacrtajEkran lays
''' out the organisational-unit and date-range fields, plus article and group fields for "PROD" and
''' "NAR". DrugoLoad fills in defaults and captions. IzvrsiPrikaz gathers the entered values and
''' calls ProdPoBoi, KontrPoBoi or NaracPoBoi. Event handlers keep the all-dates check box and the
''' two organisational-unit fields consistent.
''' </summary>
Public Class PodgEvidF
    Inherits PodgOpst

    Private sKojIzv As String

    Protected Overrides Function ImeInterno() As String
        ' Appends the KojIzv value so each report kind gets its own internal name; for example,
        ' "KON" yields ImeNaUserot & "KONEvidF".
        Return ImeNaUserot & sKojIzv & "EvidF"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        Return Nothing
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-prom_art", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)

        ' Only "NAR" places txtZOrgEd; any other value, including "KON", "PROD" or Nothing, places
        ' txtGOrgEd instead.
        If sKojIzv = "NAR" Then
            DodPoleOpisMe("p-orged_prom", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            DodPoleOpisMe("p-orged_zal", 6, lblZOrgEd, txtZOrgEd, lblZImeOrgEd, 10)
        Else
            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        End If

        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)
        ' "KON" adds no article or group fields, and IzvrsiPrikaz does not read those boxes for
        ' "KON" either.
        If sKojIzv = "PROD" Then
            DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
            DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
            DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        ElseIf sKojIzv = "NAR" Then
            DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
            DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
            DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
            DodPoleMe("prazen", 15, lblSamosoZal, chSamoSoZal)
            DodPoleMe("prazen", 15, lblBezGolBoi, chPrikGolBoi)
        End If
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtOrgEd
        txtOd.Value = PrvDatumGod(Now)
        chSite.Text = resTek.GetStrRob("p-check")
        chSamoSoZal.Text = resTek.GetStrRob("p-samo_sozal")
        chPrikGolBoi.Text = resTek.GetStrRob("prik-golboi")
        chPrikGolBoi.Width += 15
        IminjataPostavi()

    End Sub

    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtZOrgEd.Name = "tZOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtGr.Name = "tGr"
        txtPodg.Name = "tPodg"
        chSamoSoZal.Name = "cSamoSoZal"
        chPrikGolBoi.Name = "cBezGolBoi"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim sPocDat As String
        Dim sKrajDat As String
        Dim daOd As DaNe = DaNe.Da
        Dim prikGol As DaNe = DaNe.Ne
        ' Dates are passed only when chSite is unchecked; otherwise sPocDat and sKrajDat stay
        ' Nothing, so the report call gets no date bounds.
        If chSite.CheckState = CheckState.Unchecked Then
            sPocDat = Convert.ToString(txtOd.Value)
            sKrajDat = Convert.ToString(txtDo.Value)
        End If
        ' daOd starts as Da and prikGol as Ne, so each ends up mirroring its check box; only the
        ' NaracPoBoi call uses them.
        If Not chSamoSoZal.Checked Then daOd = DaNe.Ne
        If chPrikGolBoi.Checked Then prikGol = DaNe.Da

        If sKojIzv = "PROD" Then
            ' Only txtOrgEd is trimmed; the other text fields are passed exactly as typed.
            ProdPoBoi(KadeIzv, sPocDat, sKrajDat, txtOrgEd.Text.Trim, txtGOrgEd.Text, txtArtOd.Text, txtArtDo.Text, txtGr.Text, txtPodg.Text)
        ElseIf sKojIzv = "KON" Then
            KontrPoBoi(KadeIzv, sPocDat, sKrajDat, txtOrgEd.Text.Trim, txtGOrgEd.Text)
        ElseIf sKojIzv = "NAR" Then
            NaracPoBoi(KadeIzv, sPocDat, sKrajDat, txtOrgEd.Text.Trim, txtZOrgEd.Text, daOd, prikGol, txtArtOd.Text, txtArtDo.Text, txtGr.Text, txtPodg.Text)
        End If

    End Sub

    Private Sub txtOd_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        ' Picking either date unchecks chSite, so the chosen range is actually applied in
        ' IzvrsiPrikaz.
        chSite.Checked = False
    End Sub


    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' Together with txtGOrgEd_Validated, this keeps the two unit filters mutually exclusive: a
        ' nonblank entry in one clears the other once validated.
        If txtOrgEd.Text.Trim <> "" Then txtGOrgEd.Text = ""
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then txtOrgEd.Text = ""
    End Sub

    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' The first menu key is an empty string, followed by three report keys.
        Return New String() {"", "a-prod_poboigol", "a-kontr_pregl_prom", "a-podg_narac_prodzal"}
    End Function

End Class
