''' <summary>
''' Builds a parameter form for a sales-over-time report and hands the chosen filters to
''' IzvKomerc.PreglPrometPoVreme. The constructor creates every input control, NacrtajEkran places
''' most of them in a left panel (org unit, dates, cash register, options) and a right panel
''' (partners, article range, name prefix, classification lists), and DrugoLoad fills defaults and
''' captions. IzvrsiPrikaz then reads the same controls, turns a few into the shapes the report call
''' expects, and passes them positionally. Output goes to the screen only, because DrugoLoad hides
''' the preview, print and XLS buttons.
''' </summary>
Public Class PodgPromPoSmetki
    Inherits WTrgP.PodgOpst

    Private sKojIzv As String

    ''' <summary>
    ''' Controls are created before InitializeComponent. txtOrgEd, txtArt and txtArtDo share
    ''' GreskaProv, while txtKom and txtDob are given Nothing for it. Each TugaSifra is tied to the
    ''' label that shows the looked-up name.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        GreskaProv = New ErrorProvider
        lblOrgEd = New System.Windows.Forms.Label
        lblImeOrgEd = New System.Windows.Forms.Label
        txtOrgEd = New WTrgP.TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
        lblOd = New System.Windows.Forms.Label
        lblDo = New System.Windows.Forms.Label
        txtOd = New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDo = New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        chSite = New WTrgP.OpstCheckBox
        lblch = New System.Windows.Forms.Label
        lblKom = New System.Windows.Forms.Label
        lblImeKom = New System.Windows.Forms.Label
        txtKom = New WTrgP.TugaSifra("Komint", 6, lblImeKom, Nothing)
        lblBrKasa = New System.Windows.Forms.Label
        txtBrKasa = New WTrgP.NumTextBox(WTrgP.NumTextBox.FormatirackiOpcii.NulaKakoBlank)
        lblTipSka = New System.Windows.Forms.Label
        lblImeTipSka = New System.Windows.Forms.Label
        ' txtTipSka and chPoArtikal are never placed by NacrtajEkran, yet IzvrsiPrikaz still reads
        ' them. The values passed are therefore the empty text set in DrugoLoad and the checkbox's
        ' default state.
        txtTipSka = New WTrgP.StrTextBox(1, "PS ", True, Nothing)
        lblNaPolaSat = New System.Windows.Forms.Label
        chNaPolaSat = New WTrgP.OpstCheckBox
        lblPoArtikal = New System.Windows.Forms.Label
        chPoArtikal = New WTrgP.OpstCheckBox
        lblGrupa = New System.Windows.Forms.Label
        lstGrupa = New WTrgP.OpstTugaComboBox("Grupi", True, WTrgP.OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
        lblPodg = New System.Windows.Forms.Label
        lstPodg = New WTrgP.OpstTugaComboBox("Podgrupi", True, WTrgP.OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
        lblBrand = New System.Windows.Forms.Label
        lstBrand = New WTrgP.OpstTugaComboBox("DrgPodel", True, WTrgP.OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
        lblZBrand = New System.Windows.Forms.Label
        lstZBrand = New WTrgP.OpstTugaComboBox("DrgPodel1", True, WTrgP.OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
        lblADrugo1 = New System.Windows.Forms.Label
        lstADrugo1 = New WTrgP.OpstTugaComboBox("Drugo1", True, WTrgP.OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
        lblADrugo2 = New System.Windows.Forms.Label
        lstADrugo2 = New WTrgP.OpstTugaComboBox("Drugo2", True, WTrgP.OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
        lblADrugo3 = New System.Windows.Forms.Label
        lstADrugo3 = New WTrgP.OpstTugaComboBox("Drugo3", True, WTrgP.OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
        lblADrugo4 = New System.Windows.Forms.Label
        lstADrugo4 = New WTrgP.OpstTugaComboBox("Drugo4", True, WTrgP.OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
        lblADrugo5 = New System.Windows.Forms.Label
        lstADrugo5 = New WTrgP.OpstTugaComboBox("Drugo5", True, WTrgP.OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
        lblADrugo6 = New System.Windows.Forms.Label
        lstADrugo6 = New WTrgP.OpstTugaComboBox("Drugo6", True, WTrgP.OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
        lblADrugo7 = New System.Windows.Forms.Label
        lstADrugo7 = New WTrgP.OpstTugaComboBox("Drugo7", True, WTrgP.OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
        lblDob = New System.Windows.Forms.Label
        lblImeDob = New System.Windows.Forms.Label
        txtDob = New WTrgP.TugaSifra("Komint", 6, lblImeDob, Nothing)
        lblArt = New System.Windows.Forms.Label
        lblImeArt = New System.Windows.Forms.Label
        txtArt = New WTrgP.TugaSifra("KatArt", 6, lblImeArt, GreskaProv)
        lblArtDo = New System.Windows.Forms.Label
        lblImeArtDo = New System.Windows.Forms.Label
        txtArtDo = New WTrgP.TugaSifra("KatArt", 6, lblImeArtDo, GreskaProv)
        lblImeArtDel = New System.Windows.Forms.Label
        txtImeArtDel = New OpstTextBox
        lblZbZaPeriod = New System.Windows.Forms.Label
        chZbZaPeriod = New WTrgP.OpstCheckBox

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Sub NacrtajEkran()
        ' The error provider is attached to this form here, before fields that report to it are
        ' laid out.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("-", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' The end date reuses lblOd as its label, so lblDo is never placed and a single caption
        ' covers the whole date range.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)
        DodPoleMe("p-br_kasa", 6, lblBrKasa, txtBrKasa)
        NadoluTekMe(0.5)
        DodPoleMe("prazen", 15, lblNaPolaSat, chNaPolaSat)
        DodPoleMe("prazen", 15, lblZbZaPeriod, chZbZaPeriod)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.01)
        ' Right-panel captions are resolved through AltIm.NajdiOpcImeMaska, while the left panel
        ' passes its resource keys directly.
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("komint"), 6, lblKom, txtKom, lblImeKom, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("m-dobavuvac"), 6, lblDob, txtDob, lblImeDob, 15)
        NadoluTekMe(0.5)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-art_od"), 6, lblArt, txtArt, lblImeArt, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-art_do"), 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
        DodPoleMe("p-pocnuva_so", 8, lblImeArtDel, txtImeArtDel)
        NadoluTekMe(0.3)
        ' Subgroup is shown above group, but IzvrsiPrikaz passes group first. Keep the argument
        ' order of the report call, not the screen order.
        DodPoleMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 20, lblPodg, lstPodg)
        DodPoleMe(AltIm.NajdiOpcImeMaska("Grupa"), 20, lblGrupa, lstGrupa)
        DodPoleMe(AltIm.NajdiOpcImeMaska("brand"), 20, lblBrand, lstBrand)
        DodPoleMe(AltIm.NajdiOpcImeMaska("zbbrand"), 20, lblZBrand, lstZBrand)
        NadoluTekMe(0.3)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-pod_art1"), 20, lblADrugo1, lstADrugo1)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-pod_art2"), 20, lblADrugo2, lstADrugo2)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-pod_art3"), 20, lblADrugo3, lstADrugo3)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-pod_art4"), 20, lblADrugo4, lstADrugo4)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-pod_art5"), 20, lblADrugo5, lstADrugo5)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-pod_art6"), 20, lblADrugo6, lstADrugo6)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-pod_art7"), 20, lblADrugo7, lstADrugo7)
        ZavrsiNovBezGroup()

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd

        ' The org unit is chosen by priority: a report restriction wins and locks the field as
        ' read-only. Otherwise the default org from parameters is used, and failing both it is
        ' "1".
        If Zemi.OgraniciSamoNaOrgedIzv <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = True
        ElseIf TekParam.DefOrg <> "" Then
            txtOrgEd.Text = TekParam.DefOrg
        Else
            txtOrgEd.Text = "1"
        End If

        ' Both dates start as today, so the default range covers a single day.
        txtOd.Value = Date.Today
        txtDo.Value = Date.Today

        chSite.Text = resTek.GetStrRob("p-check")
        lblImeTipSka.Text = resTek.GetStrRob("p-P_S")
        txtTipSka.Text = ""
        chNaPolaSat.Text = resTek.GetStrRob("na-pola-sat")
        chPoArtikal.Text = resTek.GetStrRob("p-poart")
        chZbZaPeriod.Text = resTek.GetStrRob("zbirno-za-period")
        ' Checked by default, so IzvrsiPrikaz sends DaNe.Da unless the user clears it.
        chZbZaPeriod.Checked = True

        ' Output is fixed to the screen; the other output buttons are hidden, so the user cannot
        ' switch.
        btnEkran.Checked = True
        btnPreview.Visible = False
        btnPrint.Visible = False
        btnXLS.Visible = False

    End Sub

    ''' <summary>
    ''' Fixed form height for this layout. Add to it if NacrtajEkran gains rows.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function

    Protected Overrides Sub NaknPoPotv()
        ' After a confirm, focus returns to the org-unit field, ready for the next run.
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Dim sImeArtDel As String
        Dim PoPeriod As DaNe

        ' Only the first "*" is replaced, because Start is 1 and Count is 1. For example, "AB*"
        ' becomes "AB%", while "*A*" becomes "%A*". The input is trimmed first.
        sImeArtDel = Replace(txtImeArtDel.Text.Trim, "*", "%", 1, 1)

        ' Maps the checkbox Boolean onto the DaNe enum the report call takes: checked gives Da,
        ' unchecked gives Ne.
        PoPeriod = DaNe.Da
        If Not chZbZaPeriod.Checked Then
            PoPeriod = DaNe.Ne
        End If

        ' Arguments are positional, so their order must match PreglPrometPoVreme exactly. Combo
        ' codes are trimmed, so padded codes arrive without spaces. The dates go as Value, not
        ' text, and the register number and partner codes go as raw text.
        IzvKomerc.PreglPrometPoVreme(KadeIzv, txtOrgEd.Text, chSite.Checked, txtOd.Value, txtDo.Value, txtKom.Text, txtBrKasa.Text, txtTipSka.Text, chNaPolaSat.Checked, _
                                      txtArt.Text, txtArtDo.Text, sImeArtDel, _
                                      lstGrupa.SelektiranaSifra.Trim, lstPodg.SelektiranaSifra.Trim, lstBrand.SelektiranaSifra.Trim, lstZBrand.SelektiranaSifra.Trim, _
                                      lstADrugo1.SelektiranaSifra.Trim, lstADrugo2.SelektiranaSifra.Trim, lstADrugo3.SelektiranaSifra.Trim, lstADrugo4.SelektiranaSifra.Trim, _
                                      lstADrugo5.SelektiranaSifra.Trim, lstADrugo6.SelektiranaSifra.Trim, lstADrugo7.SelektiranaSifra.Trim, txtDob.Text, chPoArtikal.Checked, PoPeriod)
    End Sub

    ''' <summary>
    ''' Only stores and returns sKojIzv; no other member of this class reads it.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the menu keys for the left-hand menu. MeniDef(19) allocates indexes 0 through 19, so
    ''' adding an entry requires raising that bound, or the new assignment goes out of range.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim MeniDef(19) As String
        MeniDef(0) = "a-vnes_kor"
        MeniDef(1) = "a-tipkartkor"
        MeniDef(2) = "a-nivocenikartkor"
        MeniDef(3) = "a-cenkartkor"
        MeniDef(4) = "a-pregl_kor"
        MeniDef(5) = "a-dnizv_kor"
        MeniDef(6) = "a-spec_kor"
        MeniDef(7) = "a-kart_kor"
        MeniDef(8) = "a-speckomint_kor"
        MeniDef(9) = "a-kartprom"
        MeniDef(10) = "a-kartupl"
        MeniDef(11) = "a-kartupl_kom"
        MeniDef(12) = "a-promkomintska_grupno"
        MeniDef(13) = "a-grpuplkor"
        MeniDef(14) = "a-prom_kartkor"
        MeniDef(15) = "a-vnes_fakt_za_kom"
        MeniDef(16) = "a-kart_preglfakt"
        MeniDef(17) = "a-kart_preglkomint"
        MeniDef(18) = "a-top_poart_kartkor"
        MeniDef(19) = "a-prod_povreme"
        Return MeniDef
    End Function

End Class
