' A report filter form that builds its fields in NacrtajEkran, gives them starting values in
' DrugoLoad and hands them to IzvMatic.ArtPromLok in IzvrsiPrikaz. The fields are a date range,
' article, client code, group, subgroup, brand and location. Each is an override of a base-class
' hook, so the base class decides when each runs. The chSite check box decides whether the date
' range is sent at all.
Imports WTrgP.modPrv

Public Class PodgPreglLokProm

    Private bBeseKom As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        ImeIzvestaj = "PREGLED NA PROMENA NA LOKACIJA"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' txtDo is added against lblOd, the label already used by txtOd, so both dates share one
        ' label as a from–to pair.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)

        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)

        DodPoleMe("meni-komint", 6, lblSifra, txtSifraOd)
        DodPoleMeDesnoTxt(1, 6, lblSifra, txtSifraDo)

        ' lblImeSifraOd is passed as both label and field, so this row holds only that label with
        ' a width of 10.
        DodPoleMe("prazen", 30, lblImeSifraOd, lblImeSifraOd)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOd
        chSite.Text = resTek.GetStrRob("p-check")
        ' Checked by default, so unless the user clears it the report gets no date limits even
        ' though txtOd has a value.
        chSite.CheckState = CheckState.Checked
        txtOd.Value = DatVre.PrvDatumGod(Now())
        ' Runs after layout so the name label lines up under the client-code label.
        lblImeSifraOd.Left = lblSifra.Left
        lblArtDo.TextAlign = ContentAlignment.MiddleRight
        PostaviDefSifBrand(txtBrandOd)
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = ZgolemenaVisina(2.3)
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()

        Dim dOd, dDo As Date
        Dim sDOd, sDDO As String
        sDOd = ""
        sDDO = ""
        ' When chSite is checked both dates go out as empty strings. Otherwise Date.ToString
        ' formats them with the current culture, so the receiving method gets culture-dependent
        ' text.
        If Not chSite.Checked Then
            dOd = txtOd.Value
            dDo = txtDo.Value
            sDOd = dOd.ToString
            sDDO = dDo.ToString
        End If
        ' Every filter is trimmed first, so a blank or space-only box reaches ArtPromLok as an
        ' empty string.
        IzvMatic.ArtPromLok(KadeIzv, sDOd, sDDO, txtArtOd.Text.Trim, txtArtDo.Text.Trim, txtSifraOd.Text.Trim, txtSifraDo.Text.Trim, txtGr.Text.Trim, txtPodg.Text.Trim, txtBrandOd.Text.Trim, txtLok.Text.Trim)

    End Sub

End Class
