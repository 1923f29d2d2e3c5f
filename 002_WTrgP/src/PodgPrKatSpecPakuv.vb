''' <summary>
''' Builds a two-panel filter screen for the specification packaging catalogue report and sends
''' every filter to IzvMatic.PregKatSpecPakuv. NacrtajEkran registers the labelled text boxes.
''' DrugoLoad and NaknPoPotv put focus on the first article field. IzvrsiPrikaz passes the text box
''' contents by position. DefMeniLevo supplies the keys for the side menu.
''' </summary>
Public Class PodgPrKatSpecPakuv

#Region "Deklaracii"
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub
#End Region

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", 550, fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        ' The left panel holds the article range, material type and komintent fields. The right
        ' panel, opened at 135, holds the grouping, brand, division, location and the seven extra
        ' article attributes.
        NovContainer(pnlLev)
            NovBezGroup()
                NadoluTekMe(0.1)
                DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
                DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
                DodPoleOpisMe("vid-mat", 4, lblTipMat, txtTipMat, lblImeTipMat, 10)
                DodPoleOpisMe("p-komint_dob", 6, lblKom, txtKom, lblImeKom, 10)
                ZavrsiNovBezGroup()
            NovContainer(pnlDesen)
                NovBezGroup()
                    NadoluTekMe(0.01)
                DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
                ' The label key comes from AltIm.NajdiOpcImeMaska rather than a fixed string. The
                ' fields built with fixed keys, such as Grupa and zbbrand, do not go through that
                ' lookup.
                DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
                DodPoleOpisMe("zbbrand", 6, lblZBrand, txtZBrand, lblImeZBrand, 10)
                DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
                DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
                DodPoleMe("Lokacija", 8, lblLok, txtLok)
                ' This adds a larger vertical gap that separates the seven p-pod_art fields from
                ' the fields above them.
                NadoluTekMe(0.5)
                DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
                DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
                DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
                DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
                DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
                DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
                DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)
            ZavrsiNovBezGroup()
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtArtOd
    End Sub
    ''' <summary>
    ''' Like DrugoLoad, this puts focus back on txtArtOd, so the next entry starts at the article
    ''' range.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtArtOd
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.8F)
    End Function
    Protected Overrides Sub IzvrsiPrikaz()
        ' The arguments are positional and their order differs from the screen layout: group and
        ' subgroup come before komintent, and tip-mat and location come last. Only txtLok is
        ' trimmed; the other values are passed exactly as typed.
        IzvMatic.PregKatSpecPakuv(KadeIzv, txtArtOd.Text, txtArtDo.Text, txtGr.Text, txtPodg.Text, _
        txtKom.Text, txtBrandOd.Text, txtZBrand.Text, txtDivizija.Text, txtDrugo1.Text, txtDrugo2.Text, _
         txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtDrugo6.Text, txtDrugo7.Text, txtTipMat.Text, txtLok.Text.Trim)
    End Sub

    Private sKojIzv As String
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property
    ''' <summary>
    ''' This returns the menu keys in display order. The blank strings are kept as given, between
    ''' the other keys.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim arrMenza() As String = _
        {" ", "a-vid-mat-pak", "a-def-mat-pak", " ", "a-proizv_spec_pak", "a-mes_evid_pak", "a-god_evid_pak", "h-F8p", "h-F11", "h-F12"}
        Return arrMenza
    End Function
End Class
