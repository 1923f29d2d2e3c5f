' Collects report filters on a tabbed parameter screen and hands them to IzvKomerc.STTPoKomercReg.
' The constructor creates every control, NacrtajEkran places them on four pages of MojTabCel in
' pnlLev plus a column in pnlDesen, and DrugoLoad fills the check lists and sets defaults before
' IzvrsiPrikaz reads the values back. Validated handlers keep txtOrgEd, txtGOrgEd and lstOrgEd
' from being filled together, and do the same for txtPat and lstGrPat. This matches the precedence
' IzvrsiPrikaz applies. DajRabDenovi runs at load and whenever either date changes, keeping the
' two working-day boxes in step with txtDo.
Partial Public Class PodgSTTKomercReg

    ''' <summary>
    ''' Among the TugaSifra lookups, only txtDrugo1 to txtDrugo5 get this provider; txtIstTek gets
    ''' it too. NacrtajEkran binds it to this form through ContainerControl.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    Private sTipDokNab() As String = Split(TekParam.ZemiStr("tipdoknabavka"), ",")
    ''' <summary>
    ''' Split on commas. DrugoLoad checks these codes in lstTipDokProd once the list has been
    ''' filled.
    ''' </summary>
    Private sTipDokProd() As String = Split(TekParam.TipDokProd, ",")

    Private KojaFirma As String = TekParam.KojaFirma.Trim
    ''' <summary>
    ''' Read in DrugoLoad to choose which field gets the initial focus.
    ''' </summary>
    Private MeniPC As String = Zemi.MeniOznPC

    Private bBeseKom As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        ' Every control below is created here because NacrtajEkran, DrugoLoad and IzvrsiPrikaz
        ' reference them. A control left uncreated would be Nothing in those methods.
        MojTabOsnoven = New OpstEdenTabPage("", TipoviEkrani.Podg)
        MojTabVtor = New OpstEdenTabPage("", TipoviEkrani.Podg)
        MojTabTret = New OpstEdenTabPage("", TipoviEkrani.Podg)
        MojTabPodelba = New OpstEdenTabPage("", TipoviEkrani.Podg)

        lblOrgEd = New Label
        lblImeOrgEd = New Label
        txtOrgEd = New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)

        lblGOrgEd = New Label
        lblGImeOrgEd = New Label
        txtGOrgEd = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True)

        lblLstOE = New Label
        lstOrgEd = New OpstChkListBox

        lblGradovi = New Label
        lstGradovi = New OpstChkListBox

        lblTipDokProd = New Label
        lstTipDokProd = New OpstChkListBox

        lblOd = New Label
        lblDo = New Label
        txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

        chSite = New OpstCheckBox

        lblch = New Label
        lblTipKup = New Label
        lblImeKup = New Label
        txtTipKup = New TugaSifra("Gtipkup", 11, lblImeKup, True)

        lblSifraTip = New Label
        lblImeSifraTip = New Label
        txtSifraTip = New TugaSifra("TipKomint", 3, lblImeSifraTip, True)

        lblArt = New Label
        lblImeArt = New Label
        txtArtOd = New TugaSifra("KatArt", 6, lblImeArt)

        lblArtDo = New Label
        lblImeArtDo = New Label
        txtArtDo = New TugaSifra("KatArt", 6, lblImeArtDo)

        lblGr = New Label
        lblImeGr = New Label
        txtGr = New TugaSifra("Grupi", 3, lblImeGr)

        lblPodg = New Label
        lblImePodg = New Label
        txtPodg = New TugaSifra("Podgrupi", 6, lblImePodg)

        lblLok = New Label
        txtLok = New OpstTextBox

        lblSifra = New Label
        lblImeSifra = New Label
        lblImeSifraOd = New Label
        txtSifraOd = New TugaSifra("Komint", 6, lblImeSifraOd)
        txtSifraDo = New TugaSifra("Komint", 6, lblImeSifra)

        lblBrands = New Label
        lblImeBrand = New Label
        txtBrandOd = New TugaSifra("DrgPodel", 4, lblImeBrand, , True)

        lblPod1 = New Label
        lblImePod1 = New Label
        txtPod1 = New TugaSifra("KDrugo1", 4, lblImePod1, , True)

        lblPod2 = New Label
        lblImePod2 = New Label
        txtPod2 = New TugaSifra("KDrugo2", 4, lblImePod2, , True)

        lblPod3 = New Label
        lblImePod3 = New Label
        txtPod3 = New TugaSifra("KDrugo3", 4, lblImePod3, , True)

        lblPod4 = New Label
        lblImePod4 = New Label
        txtPod4 = New TugaSifra("KDrugo4", 4, lblImePod4, , True)

        lblPod5 = New Label
        lblImePod5 = New Label
        txtPod5 = New TugaSifra("KDrugo5", 4, lblImePod5, , True)

        lblImeDr1 = New Label
        lblImeDr2 = New Label
        lblImeDr3 = New Label
        lblImeDr4 = New Label
        lblImeDr5 = New Label
        lblDr1 = New Label
        lblDr2 = New Label
        lblDr3 = New Label
        lblDr4 = New Label
        lblDr5 = New Label
        ' These five pass GreskaProv as the fourth argument, where the other lookups pass Nothing
        ' or True, or omit it.
        txtDrugo1 = New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
        txtDrugo2 = New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
        txtDrugo3 = New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
        txtDrugo4 = New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
        txtDrugo5 = New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)


        lblPatnik = New Label
        lblImePat = New Label
        txtPat = New TugaSifra("Patnici", 4, lblImePat, , True)

        lblIstTek = New Label
        ' DrugoLoad defaults this to "I", and IzvrsiPrikaz passes its text unchanged.
        txtIstTek = New StrTextBox(1, "TI", False, GreskaProv)
        lblOpisIstTek = New Label

        lblReg = New Label
        lstReg = New OpstChkListBox

        lblSifMst = New Label
        lblImeMst = New Label
        txtSifMest = New TugaSifra("ProdMest", 6, lblImeMst, , True)

        lblTipDok = New Label
        lblImeTipDok = New Label
        txtTipDok = New TugaSifra("TipDok", 3, lblImeTipDok)

        lblSifZbiren = New Label
        lblImeSifZbiren = New Label
        txtSifZbiren = New TugaSifra("DrgPodel1", 4, lblImeSifZbiren, , True)

        lblNivo = New Label
        lblImeNivo = New Label
        txtNivo = New TugaSifra("Nivo", 6, lblImeNivo, True)

        grboxSelect = New GroupBox
        grboxNadz = New GroupBox
        grboxPrikazi = New GroupBox
        grboxPodKom = New GroupBox
        grboxPodArt = New GroupBox

        lblSifHier = New Label
        lstSifHier = New OpstTugaComboBox("KatHier", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)

        lblRabDenMes = New Label
        ' Both working-day boxes are written by DajRabDenovi. IzvrsiPrikaz converts their text
        ' with Konv.ObjVoInt.
        txtRabDenMes = New NumTextBox("+0")

        lblRabDenTek = New Label
        txtRabDenTek = New NumTextBox("+0")

        lblPrikTezini = New Label
        chPrikTezini = New OpstCheckBox

        lblLstGrPat = New Label
        lstGrPat = New OpstChkListBox

        lblDob = New Label
        lblImeDob = New Label
        txtDob = New TugaSifra("Komint", 6, lblImeDob, Nothing)

        InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function
    Protected Overrides Function ImeInterno() As String
        ' sKojIzv comes from the KojIzv property. Until that is set, the field is Nothing, and &
        ' treats it as empty, so the name is just the user name followed by "STTKomReg".
        Return modPrv.ImeNaUserot & sKojIzv & "STTKomReg"
    End Function
    Protected Overrides Sub NacrtajEkran()

        ' Binds the shared GreskaProv to this form before any field is laid out.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        ' Each NovTabEden/NovContainer pair below opens one page of this 390-high tab control. The
        ' fields added after a pair land on that page until the next pair.
        NovTabCelAnchorGore(MojTabCel, 390)

        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)

        NovGroup(grboxSelect, MojTabOsnoven, "prazen")

        DodPole("prazen", 16, lblPrikTezini, chPrikTezini)

        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        DodPole("m-datdok", 8, lblOd, txtOd)
        ' txtDo reuses lblOd as its label, so the From and To dates share one caption row. The
        ' same pattern pairs txtSifraOd with txtSifraDo below.
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)

        DodPoleOpis("m-nivo", 6, lblNivo, txtNivo, lblImeNivo, 10)

        DodPole("meni-komint", 6, lblSifra, txtSifraOd)
        DodPoleDesnoTxt(1, 6, lblSifra, txtSifraDo)

        ' lblImeSifraOd gets its own row as both caption and field, and DrugoLoad later aligns its
        ' Left with lblSifra.
        DodPole("prazen", 30, lblImeSifraOd, lblImeSifraOd)

        DodPoleOpis("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)

        ' Caption keys wrapped in AltIm.NajdiOpcImeMaska are resolved through that call, while
        ' plain keys such as "m-datdok" are passed as they are.
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)

        DodPoleOpis("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)

        DodPole("p-rabden_mes", 3, lblRabDenMes, txtRabDenMes)
        DodPole("p-rabden_per", 3, lblRabDenTek, txtRabDenTek)

        ZavrsiGroup(390)


        NovTabEden("podelba", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)

        NovGroup(grboxPodKom, MojTabPodelba, "p-pod_kom")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        ZavrsiGroup(390)

        NovGroup(grboxPodArt, MojTabPodelba, "p-pod_art")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        ZavrsiGroup(390)




        NovTabEden("meni-TD", MojTabTret, MojTabCel)
        NovContainer(MojTabTret)
        NovBezGroup()

        NadoluTekMe(0.1)
        DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
        ZavrsiNovBezGroup()


        NovTabEden("p-dr_filtri", MojTabVtor, MojTabCel)
        NovContainer(MojTabVtor)
        NovBezGroup()


        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleMe("Lokacija", 10, lblLok, txtLok)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        DodPoleOpisMe("zbbrand", 6, lblSifZbiren, txtSifZbiren, lblImeSifZbiren, 10)

        ZavrsiNovBezGroup()

        ' These lists sit in pnlDesen, outside MojTabCel, so they are not bound to any one tab
        ' page.
        NovContainer(pnlDesen)
        NovBezGroup()

        NadoluTekMe(0.01)
        DodPoleMe("m-SifKatHier", 19, lblSifHier, lstSifHier)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-gr_pat"), 10, lblLstGrPat, lstGrPat)

        NadoluTekMe(2.4)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)

        NadoluTekMe(1.2)
        DodPoleMe("m-region", 12, lblReg, lstReg)

        NadoluTekMe(2)
        DodPoleOpisMe("m-dobavuvac", 6, lblDob, txtDob, lblImeDob, 10)
        ZavrsiNovBezGroup()

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()


        ' With an empty menu code or "Nest", focus starts on the org unit. Under the Telnevex mask
        ' that field is also prefilled.
        If MeniPC <> "" AndAlso MeniPC <> "Nest" Then
            Me.ActiveControl = txtOd
            If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
            End If
        Else
            Me.ActiveControl = txtOrgEd
            If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
                txtOrgEd.Text = "5"
            End If
        End If

        ' From starts on the first day of the current month. txtDo is not set here, so
        ' DajRabDenovi below uses txtDo's initial value.
        txtOd.Value = DatVre.PrvDatumMesec(Now)

        chSite.Text = resTek.GetStrRob("p-check")

        lblImeArt.Left = lblArt.Left
        lstOrgEd.Height = 60
        lstOrgEd.Width = 200

        ' lstOrgEd, lstGradovi, lstReg and lstGrPat are filled from named sources, while
        ' lstTipDokProd comes from a stored procedure.
        lstOrgEd.PopolniLista("OrgEd")


        lstTipDokProd.Height = 150
        lstTipDokProd.Width = 200

        lstGradovi.Height = 60
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")

        ' The list is filled first and then the codes from sTipDokProd are checked; checking needs
        ' the items to be present already.
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokProd.CekirajOdLista(sTipDokProd)

        lblImeSifraOd.Left = lblSifra.Left

        grboxPrikazi.Top = 20
        grboxPrikazi.Left = 220
        lstReg.Height = 60
        lstReg.Width = 200

        lstReg.PopolniLista("Gregion")

        txtIstTek.Text = "I"
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")

        Dim chk As OpstCheckBox
        Dim gr As GroupBox

        ' The suffix is appended to the caption already assigned rather than replacing it.
        lblTipDok.Text &= "(" & LCase(resTek.GetStrRob("p-odobrenie")) & ")"
        grboxNadz.Text = UCase(grboxNadz.Text)
        grboxNadz.Text &= " " & UCase(resTek.GetStrRob("p-nadzor"))

        ' Computes the working-day boxes once from the defaulted dates. Later date changes go
        ' through the txtOd and txtDo handlers.
        DajRabDenovi()

        chk = chPrikTezini
        chk.Text &= resTek.GetStrRob("p-prik_tez")

        gr = grboxSelect
        ' Shifts the main group 15 pixels up from where NovGroup placed it.
        gr.Top -= 15

        lstGrPat.Height = 100
        lstGrPat.Width = 200

        lstGrPat.PopolniLista("GrPat")

        IminjataPostavi()

    End Sub


    Protected Overrides Sub DrugoLoadPoUserPref()
        ' Once user preferences are applied, PostaviDefSifBrand sets the default for txtBrandOd.
        PostaviDefSifBrand(txtBrandOd)
    End Sub

    ''' <summary>
    ''' Gives the filter controls fixed Name values. Changing any string here changes the name under
    ''' which that control is found by anything that searches by Name.
    ''' </summary>
    Private Sub IminjataPostavi()

        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtPodg.Name = "tPodg"
        txtGr.Name = "tGr"
        txtLok.Name = "tLok"
        txtBrandOd.Name = "tBrandOd"

        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"

        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"

        txtIstTek.Name = "tIstTek"

        txtSifMest.Name = "tSifMest"
        txtTipKup.Name = "tTipKup"
        txtPat.Name = "tPat"

        chPrikTezini.Name = "cPrikTezini"



    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub NaknPoPotv()

        ' After confirmation, focus returns to txtOrgEd, whichever field DrugoLoad chose at first.
        Me.ActiveControl = txtOrgEd

    End Sub

    Protected Overrides Sub IzvrsiPrikaz()

        ' Always True; it is used only as the value that the checks below compare against.
        Dim ImaKriterium As Boolean = True
        Dim DatOd As String = Convert.ToString(txtOd.Value)
        Dim DatDo As String = Convert.ToString(txtDo.Value)


        Dim KodGradPoTab As String = lstGradovi.DajCekiraniPoNovo()

        Dim Regioni As String

        Dim TipDokProd As String

        Dim sOrgEd As String = ""
        Dim sGOrgEd As String

        Dim SifraTip As String

        Dim PrikRab As DaNe

        Dim Pat As String

        TipDokProd = lstTipDokProd.DajCekiraniPoNovo()

        Regioni = lstReg.DajCekiraniPoNovo()

        SifraTip = lstSifHier.SelektiranaSifra

        PrikRab = DaNe.Ne
        ' lstGrPat is read with DajCekiraniSoNavodnici, while the other lists use
        ' DajCekiraniPoNovo.
        Pat = lstGrPat.DajCekiraniSoNavodnici

        ' PrikRab stays Ne unless chPrikTezini is checked.
        If chPrikTezini.Checked = ImaKriterium Then
            PrikRab = DaNe.Da
        End If

        ' There are three cases. A txtOrgEd value goes out as sGOrgEd with sOrgEd empty. Otherwise
        ' a txtGOrgEd value loads BazaGrOrg and sends DajNizaOrgEd as sOrgEd, or an empty sOrgEd
        ' if Podigni fails, with sGOrgEd empty. With both blank, the checked lstOrgEd items are
        ' sent.
        If txtOrgEd.Text.Trim <> "" Then
            sGOrgEd = txtOrgEd.Text.Trim
            sOrgEd = ""
        Else
            If txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
                Dim BGO As New BazaGrOrg

                If BGO.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki) = ImaKriterium Then
                    sOrgEd = BGO.DajNizaOrgEd
                End If
                sGOrgEd = txtGOrgEd.Text.Trim & " " & lblGOrgEd.Text.Trim
                sGOrgEd = ""
            Else
                sGOrgEd = ""
                sOrgEd = lstOrgEd.DajCekiraniPoNovo
            End If

        End If

        ' Every filter is passed by position, so this order must match STTPoKomercReg's parameters
        ' exactly. Some texts are trimmed here and others passed raw, so trailing spaces reach the
        ' callee only for the raw ones.
        IzvKomerc.STTPoKomercReg(KadeIzv, sGOrgEd, sOrgEd, DatOd, DatDo, txtArtOd.Text, txtArtDo.Text, txtSifraOd.Text, txtSifraDo.Text, txtGr.Text, txtPodg.Text, _
                                    txtLok.Text.Trim, txtTipKup.Text, txtBrandOd.Text, txtSifZbiren.Text, txtPod1.Text.Trim, txtPod2.Text.Trim, KodGradPoTab, txtPat.Text, TipDokProd, txtPod3.Text, txtPod4.Text, _
                                    txtPod5.Text, Regioni, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtIstTek.Text, txtNivo.Text.Trim, SifraTip, _
                                    Konv.ObjVoInt(txtRabDenMes.Text), Konv.ObjVoInt(txtRabDenTek.Text), PrikRab, Pat, txtDob.Text)
    End Sub

    ''' <summary>
    ''' Handles both Validated and ValueChanged, so either event refreshes the working-day counts.
    ''' </summary>
    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.Validated, txtDo.ValueChanged
        DajRabDenovi()
    End Sub

    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.Validated, txtOd.ValueChanged
        DajRabDenovi()
    End Sub

    Private Sub DajRabDenovi()
        Dim sSredinu As String
        Dim dpom As Date

        ' When From is after To, nothing is recomputed and both boxes keep their previous values.
        ' The counts use only txtDo's month; txtOd serves just as this guard.
        If txtOd.Value <= txtDo.Value Then
            ' The month length, for example 30 for a 30-day month, is kept as text and converted
            ' back with CInt to become the day of dpom.
            sSredinu = Konv.ObjVoStr(Date.DaysInMonth(txtDo.Value.Year, txtDo.Value.Month))

            ' The last day of the To month.
            dpom = New Date(txtDo.Value.Year, txtDo.Value.Month, CInt(sSredinu))


            ' Whole month, from day 1 of txtDo's month to dpom. For example, with To on day 12 of
            ' a 30-day month, this box counts days 1–30 and the next counts days 1–12.
            txtRabDenMes.Text = Konv.ObjVoStr(BrRabDenovi(DatVre.PrvDatumMesec(txtDo.Value), dpom, DaNe.Ne))
            ' Month to date, from day 1 through txtDo itself.
            txtRabDenTek.Text = Konv.ObjVoStr(BrRabDenovi(DatVre.PrvDatumMesec(txtDo.Value), txtDo.Value, DaNe.Ne))
        End If
    End Sub


    ''' <summary>
    ''' A txtOrgEd value clears txtGOrgEd and unchecks lstOrgEd, so IzvrsiPrikaz receives only this
    ''' source.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub

    ''' <summary>
    ''' This mirrors txtOrgEd_Validated: a txtGOrgEd value clears txtOrgEd and unchecks lstOrgEd.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub

    ''' <summary>
    ''' A txtPat value unchecks lstGrPat. lstGrPat_Validated does the reverse, so usually only one
    ''' of txtPat and Pat reaches STTPoKomercReg.
    ''' </summary>
    Private Sub txtPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPat.Validated

        If txtPat.Text <> "" Then

            lstGrPat.Decekiraj()

        End If
    End Sub

    Private Sub lstGrPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstGrPat.Validated
        Dim ImaKriterium As Boolean = True
        ' txtPat is cleared only when at least one lstGrPat item is checked.
        If lstGrPat.DaliECekirano() = ImaKriterium Then
            txtPat.Text = ""
        End If
    End Sub

    Private sKojIzv As String

    ''' <summary>
    ''' Feeds ImeInterno. If it is left unset, the internal name carries no report part between the
    ''' user name and "STTKomReg".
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
    ''' Each call returns a new array of fourteen keys: eleven with the "a-" prefix and three with
    ''' "h-".
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()

        Return New String() {"a-SalesToTrade", "a-sttc", "a-mes_kanali", "a-mes_trade", "a-mes_area", "a-mes_izv_nes", "a-sol", "a-outof", "a-CRR_KPI", "a-sttkupbrend", "a-stt_pokomerc", "h-F8p", "h-F11", "h-F12"}

    End Function

End Class
