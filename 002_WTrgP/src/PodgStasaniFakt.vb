''' <summary>
''' A report-parameter form that builds one of two screen layouts from the KojIzv value and passes
''' the entered filters to one of two IzvFin report routines. NacrtajEkran, ImeIzvestaj and
''' ImeInterno all branch on that value, so it has to hold its final value before they run.
''' DrugoLoad fills default values and the two check lists. IzvrsiPrikaz then reads the controls and
''' calls IzvZaDolg only for "DOLG"; any other value calls StasaniFakt.
''' </summary>
Public Class PodgStasaniFakt
    Inherits PodgOpst
    ''' <summary>
    ''' Report selector compared against "FIN" and "DOLG". An unset or other value gets the
    ''' non-"FIN" layout without the division field, and IzvrsiPrikaz sends it to StasaniFakt.
    ''' </summary>
    Private sKojIzv As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overloads Overrides Function ImeIzvestaj() As String
        If sKojIzv = "FIN" Then
            Return "FINANSISKA SOSTOJBA NA KUPUVA^I"
        Else
            Return "IZVE[TAJ ZA DOLGUVAWA"
        End If
    End Function

    Protected Overloads Overrides Function ImeInterno() As String
        ' The internal name joins the user name, the selector and a fixed suffix, so each user and
        ' each variant gets its own name. For example, the selector "DOLG" gives the user name
        ' followed by "DOLGPodgStasFakt".
        Return ImeNaUserot & sKojIzv & "PodgStasFakt"
    End Function

    Protected Overloads Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        Dim font_txtgbr As New System.Drawing.Font(fontTekNum, 10)
        Dim font_lbl As New System.Drawing.Font(fontTek, 10)
        OpstiPodatociForma("meni-art", 550, fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleMe("meni-komint", 6, lblKomint, txtKomintOd)
        DodPoleMeDesnoTxt(1, 6, lblKomint, txtKomintDo)
        DodPoleMe("prazen", 30, lblImeKomintOd, lblImeKomintOd)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 9, lblch, chSite)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        ' The debt date and the two day fields exist only when the selector is not "FIN".
        ' IzvrsiPrikaz reads them only on the "DOLG" path.
        If sKojIzv <> "FIN" Then
            DodPoleMe("p-dat_dolg", 8, lblDatDolg, txtDatDolg)
            DodPoleMe("p-den_zaprosek", 4, lblDen1, txtDen1)
            DodPoleMe("prazen", 4, lblDen2, txtDen2)
        End If
        ZavrsiNovBezGroup()
        'Group Box
        If sKojIzv <> "FIN" Then
            NovGroupRadio(grboxGrp, pnlLev, "p-grp_po")
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-komerc"), optPoPatnik)
            DodPoleRadio("komint", optPoKomint)
            ZavrsiGroupRadio(190)
        End If

        ' The konto field is added to the left container after the optional radio group, so it
        ' sits last in the left panel.
        If sKojIzv = "FIN" Then
            DodPoleOpisMe("m-kto", 4, lblKonto, txtKonto, lblImeKonto, 10)
        End If

        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.01)
        ' This requires exactly "DOLG", not merely non-"FIN". A third selector value therefore
        ' gets neither the konto field nor the division field.
        If sKojIzv = "DOLG" Then
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
        End If
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
        DodPoleOpisMe("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("m-patnik"), 6, lblPatnik, txtPat, lblImePat, 10)
        DodPoleOpisMe("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)
        DodPoleOpisMe("m-nivo", 4, lblNivo, txtNivo, lblImeNivo, 10)
        DodPoleMe("m-aktiven", 2, lblAktKom, txtAktKom, lblDodAktKom, "m-dod-dane")
        DodPoleMe("mp-moze-ispor", 2, lblMozeIspor, txtMozeIspor, lblDodMozeIspor, "m-dod-dane")
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
        NadoluTekMe(1.2)
        DodPoleMe("m-region", 12, lblReg, lstReg)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overloads Overrides Sub DrugoLoad()
        Me.ActiveControl = txtKomintOd
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")
        ' Setting this value raises ValueChanged, and txtOd_ValueChanged then unchecks chSite.
        txtOd.Value = DatVre.PrvDatumGod(Now)
        chSite.Text = resTek.GetStrRob("p-check")
        lstGradovi.Height = 60
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")
        lstReg.Height = 60
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")
        txtAktKom.Text = "D"
        txtMozeIspor.Text = "D"
        txtIstTek.Text = "T"
        ' This default is set even in "FIN" mode, where the radio group is never drawn.
        ' StasaniFakt does not receive the grouping, so it has no effect there.
        optPoPatnik.Checked = True
        txtDen1.Text = "10"
        txtDen2.Text = "30"
        IminjataPostavi()
    End Sub

    ''' <summary>
    ''' Assigns fixed Name values to the filter controls. Changing any of these strings changes the
    ''' Name that other code sees for that control.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtTipKup.Name = "tTipKup"
        txtSifraTip.Name = "tSifraTip"
        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"
        txtKomintOd.Name = "tKomintOd"
        txtKomintDo.Name = "tKomintDo"
        txtNivo.Name = "tNivo"
        txtPat.Name = "tPat"
        txtIstTek.Name = "tIstTek"
        txtAktKom.Name = "tAktKom"
        txtMozeIspor.Name = "tMozeIspor"
        optPoPatnik.Name = "oPoPatnik"
        optPoKomint.Name = "oPoKomint"
        txtDen1.Name = "tDen1"
        txtDen2.Name = "tDen2"
        txtDivizija.Name = "tDivizija"
    End Sub

    Protected Overloads Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtKomintOd
    End Sub

    Protected Overloads Overrides Function TocnaVisina() As Integer
        ' The form height comes from the base helper ZgolemenaVisina with the factor 2.9.
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overloads Overrides Sub IzvrsiPrikaz()
        Dim kCent As Boolean = True
        Dim tip_upl_do As String
        Dim tip_upl_od As String = ""
        tip_upl_do = ""
        Dim sZacitGradovi As String = lstGradovi.DajCekiraniPoNovo()
        Dim po_kasa As GrupirajPo
        Dim sZacitRegioni As String = lstReg.DajCekiraniPoNovo()
        po_kasa = GrupirajPo.PoKomint
        ' When chSite is checked, both date bounds stay empty strings, so the report gets no date
        ' range. When it is unchecked, both DateTime values are converted to strings.
        If chSite.Checked = False Then
            tip_upl_od = Convert.ToString(txtOd.Value)
            tip_upl_do = Convert.ToString(txtDo.Value)
        End If
        ' kCent is always True, so this only tests whether the salesperson option is checked.
        ' Grouping defaults to PoKomint and switches to PoKasa here.
        If (optPoPatnik.Checked = kCent) Then
            po_kasa = GrupirajPo.PoKasa
        End If
        If sKojIzv = "DOLG" Then
            ' The debt report receives the text fields untrimmed. It also gets the debt date, the
            ' grouping, both day counts (defaults "10" and "30") and the division.
            IzvFin.IzvZaDolg(KadeIzv, tip_upl_od, tip_upl_do, txtKomintOd.Text, txtKomintDo.Text, txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, sZacitRegioni, sZacitGradovi, txtSifraTip.Text, txtTipKup.Text, txtPat.Text, txtIstTek.Text, txtNivo.Text, txtAktKom.Text, txtMozeIspor.Text, txtDatDolg.Value.ToString(), po_kasa, txtDen1.Text, txtDen2.Text, txtDivizija.Text)
        Else
            ' This path trims the client range and the first two division fields. It passes the
            ' konto instead of grouping, days or division.
            IzvFin.StasaniFakt(KadeIzv, tip_upl_od, tip_upl_do, txtKomintOd.Text.Trim(), txtKomintDo.Text.Trim(), txtPod1.Text.Trim(), txtPod2.Text.Trim(), txtPod3.Text, txtPod4.Text, txtPod5.Text, sZacitRegioni, sZacitGradovi, txtSifraTip.Text, txtTipKup.Text, txtPat.Text, txtIstTek.Text, txtNivo.Text, txtAktKom.Text, txtMozeIspor.Text, txtKonto.Text)
        End If
    End Sub

    ''' <summary>
    ''' Editing either date unchecks chSite, so IzvrsiPrikaz then uses the edited range.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' Selects the report variant. The value is stored as given, with no validation.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property
End Class
