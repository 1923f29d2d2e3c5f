''' <summary>
''' Collects filter criteria for a report and runs it. NacrtajEkran lays out the input fields across
''' the left and right panels, DrugoLoad sets the starting focus and values, and IzvrsiPrikaz reads
''' every field and passes them all in a single call to IzvEdnost.SpecifPromKorPoKomint. Two event
''' handlers turn off the check box paired with each date range whenever either end of that range is
''' edited.
''' </summary>
Public Class PodgSpecPromKorPoKomint

#Region " OPSTI PC OBJEKTI ZA OVOJ IZVESTAJ "

    ''' <summary>
    ''' Passes an empty first argument and True to the base constructor along with AktMoznost, whose
    ''' meaning is defined by the base class.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me 'Sega error provaider ke mi prikaze so tipkanje
        OpstiPodatociForma("-", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        ' Fields added after NovContainer go into pnlLev until the next container is opened at
        ' pnlDesen further down.
        NovContainer(Me.pnlLev)

        NovBezGroup()
        NadoluTekMe(0.5)
        DodPoleMe("p-korisnik", TekParam.KartKor_Dolz_Sifra - 2, lblKart, txtKart)
        DodPoleOpisMe("p-tip_kartkor", 3, lblTipKor, txtTipKor, lblImeTipKor, 10)

        DodPoleMe("nacin-plak", 20, lblSifra_Nac, lstSifra_Nac)

        NadoluTekMe(0.5)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' Places txtDo to the right of txtOd on the same labelled row, forming the first date
        ' range.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)

        ' The labels for these fields come from AltIm.NajdiOpcImeMaska rather than from fixed
        ' keys.
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-operator"), 4, lblOper, txtOper, lblImeOper, 15)
        DodPoleMe("p-br_kasa", 6, lblBrKasa, txtBrKasa)

        NadoluTekMe(0.5)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-art_od"), 6, lblArt, txtArt, lblImeArt, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-art_do"), 6, lblArtDo, txtArtDo, lblImeArtDo, 10)

        ZavrsiNovBezGroup()

        NovContainer(Me.pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.5)

        DodPoleMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 19, lblPodg, lstPodg)
        DodPoleMe(AltIm.NajdiOpcImeMaska("Grupa"), 19, lblGrupa, lstGrupa)
        DodPoleMe(AltIm.NajdiOpcImeMaska("brand"), 19, lblBrend, lstBrend)
        DodPoleMe(AltIm.NajdiOpcImeMaska("zbbrand"), 19, lblZBrand, lstZBrand)

        NadoluTekMe(0.5)

        DodPoleMe(AltIm.NajdiOpcImeMaska("p-pod_art1"), 19, lblADrugo1, lstADrugo1)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-pod_art2"), 19, lblADrugo2, lstADrugo2)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-pod_art3"), 19, lblADrugo3, lstADrugo3)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-pod_art4"), 19, lblADrugo4, lstADrugo4)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-pod_art5"), 19, lblADrugo5, lstADrugo5)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-pod_art6"), 19, lblADrugo6, lstADrugo6)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-pod_art7"), 19, lblADrugo7, lstADrugo7)

        DodPoleMe("dat-aktiv", 8, lblDatAkt, txtDatAkt)
        ' Places txtDatAktDo beside txtDatAkt, forming the second date range, which chSiteAkt
        ' pairs with.
        DodPoleMeDesnoTxt(1, 8, lblDatAkt, txtDatAktDo)
        DodPoleMe("prazen", 10, lblchAkt, chSiteAkt)

        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtKart

        ' chSite is left unchecked here, and the handler on txtOd would clear it anyway if this
        ' assignment raises ValueChanged.
        txtOd.Value = PrvDatumGod(Today)
        chSite.Text = resTek.GetStrRob("p-check")
        chSiteAkt.Text = resTek.GetStrRob("p-check")


        txtDatAkt.Value = PrvDatumGod(Today)
        ' Checked is set after txtDatAkt is assigned, because a ValueChanged raised by that
        ' assignment would run the handler below and clear the check box.
        chSiteAkt.Checked = True

        Me.grpKadePrikazi.Visible = False

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtKart
    End Sub

    ''' <summary>
    ''' The form's height is fixed at 620.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function

    ''' <summary>
    ''' Each list's selected code is trimmed of surrounding spaces before it is passed, dates go as
    ''' their Value, and the remaining fields go as raw Text.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Call IzvEdnost.SpecifPromKorPoKomint("G", txtOrgEd.Text, chSite.Checked, txtOd.Value, txtDo.Value, txtArt.Text, txtArtDo.Text, _
                                        lstGrupa.SelektiranaSifra.Trim, lstPodg.SelektiranaSifra.Trim, lstBrend.SelektiranaSifra.Trim, lstZBrand.SelektiranaSifra.Trim, _
                                        lstADrugo1.SelektiranaSifra.Trim, lstADrugo2.SelektiranaSifra.Trim, lstADrugo3.SelektiranaSifra.Trim, lstADrugo4.SelektiranaSifra.Trim, _
                                        lstADrugo5.SelektiranaSifra.Trim, lstADrugo6.SelektiranaSifra.Trim, lstADrugo7.SelektiranaSifra.Trim, _
                                        txtOper.Text, txtGrp_Kasa.Text, txtBrKasa.Text, lstSifra_Nac.SelektiranaSifra.Trim(), txtKart.Text, DaNe.Da, chSiteAkt.Checked, txtDatAkt.Value, txtDatAktDo.Value, txtTipKor.Text)
    End Sub

    ''' <summary>
    ''' Handles both ends of the first range, so changing either date clears chSite.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    ''' <summary>
    ''' Same rule for the second range: changing either date clears chSiteAkt.
    ''' </summary>
    Private Sub txtDatAkt_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatAkt.ValueChanged, txtDatAktDo.ValueChanged
        chSiteAkt.Checked = False
    End Sub

#End Region

End Class
