' Builds and runs a parameter screen for an analysis of approvals by article: it lays out the
' filter fields on a left panel and on three tabs, fills defaults and check lists when loaded, and
' on run gathers every field into one IzvMater.AAnalOdobr call. The inherited base class drives
' the order, calling NacrtajEkran to build the layout, DrugoLoad to fill it and IzvrsiPrikaz to
' run the query. txtKomint_Validated keeps the object list in step with the chosen customer by
' caching the last code in bBeseKom. The check box and date boxes interact: editing either date
' clears chSite, and a cleared chSite is what makes the date range get passed.
Option Strict On
Option Explicit On 

Imports WTrgP.ModSistem

Imports WTrgP.ModPodgotovki
Public Class PodgAnalOdobrArt
    Inherits PodgOpst


    ''' <summary>
    ''' Shared by txtVlIz, txtIstTek and txtDrugo1 to txtDrugo7 to show input errors; NacrtajEkran
    ''' binds it to this form through ContainerControl.
    ''' </summary>
    Private GreskaProv As New ErrorProvider

    ''' <summary>
    ''' Tab pages hosted in MojTabCel; NovTabEden in NacrtajEkran attaches the ones it receives and
    ''' gives them captions.
    ''' </summary>
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabIznos As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabRabat As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabKDrugo As New OpstEdenTabPage("", TipoviEkrani.Podg)

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    ''' <summary>
    ''' Code box bound to the "OrgEd" list with width 6, which writes the looked-up name into
    ''' lblImeOrgEd; the other TugaSifra fields follow the same pattern with their own list and
    ''' label.
    ''' </summary>
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)

    Private lblOd, lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private chSite As New OpstCheckBox
    Private chZb As New OpstCheckBox

    Private lblTipDok As New Label
    Private lblImeTipDok As New Label
    Private WithEvents txtTipDok As New TugaSifra("TipDok", 6, lblImeTipDok, Nothing)

    Private lblVlIz As New Label
    Private lblOpisVlIz As New Label
    ''' <summary>
    ''' One-character entry; IzvrsiPrikaz maps "V", "I" and "S" to VlezIzlez values, and DrugoLoad
    ''' sets "S" as the default.
    ''' </summary>
    Private WithEvents txtVlIz As New StrTextBox(1,  "IVS", False, GreskaProv)

    Private lblKomint As New Label
    Private lblImeKomint As New Label
    Private WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKomint, Nothing)


    ''' <summary>
    ''' Filled only from txtKomint_Validated with the objects of the current customer; its selected
    ''' code goes to the query unless it is empty or "0".
    ''' </summary>
    Private WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblSifra_Obj As New Label
    ''' <summary>
    ''' Last customer code for which lstObj was filled, so the list is reloaded only when the code
    ''' really changes; starts as Nothing.
    ''' </summary>
    Private bBeseKom As String

    Private lblch As New Label
    Private lblZb As New Label
    Private optN As New OpstRadioButton
    Private optZb As New OpstRadioButton
    Private optZbA As New OpstRadioButton

    Private optZbKup As New OpstRadioButton
    Private optZbKupObjArt As New OpstRadioButton

    Private grboxZbirno As New GroupBox

    Private lblPatnik As New Label
    Private lblImePat As New Label
    ''' <summary>
    ''' Caption comes from AltIm.NajdiOpcImeMaska("m-patnik") in NacrtajEkran, and IzvrsiPrikaz
    ''' trims its text before passing it on.
    ''' </summary>
    Private WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
    Private lblIstTek As New Label
    Private WithEvents txtIstTek As New StrTextBox(1, "TI", False, GreskaProv)

    Private lblOpisIstTek As New Label
    Private lblArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)

    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private lblImeGrp As New Label
    Private lblGrpOrg As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private WithEvents txtGrupa_GrOrg As New TugaSifra("GrOrg", 6, lblImeGrp, Nothing)

    Private lblImeDr1 As New Label, lblImeDr2 As New Label, lblImeDr3 As New Label, lblImeDr4 As New Label
    Private lblImeDr5 As New Label, lblImeDr6 As New Label, lblImeDr7 As New Label
    Private lblDr1 As New Label, lblDr2 As New Label, lblDr3 As New Label, lblDr4 As New Label
    Private lblDr5 As New Label, lblDr6 As New Label, lblDr7 As New Label
    ''' <summary>
    ''' The seven Drugo fields are sent to the query in order as separate arguments, so their order
    ''' in the AAnalOdobr call must match the parameter order.
    ''' </summary>
    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Private WithEvents txtDrugo6 As New TugaSifra("Drugo6", 4, lblImeDr6, GreskaProv, True)
    Private WithEvents txtDrugo7 As New TugaSifra("Drugo7", 4, lblImeDr7, GreskaProv, True)


    Private lblGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)

    Private lblPodg As New Label
    Private lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblRegion As New Label
    Private lblImeRegion As New Label
    Private WithEvents txtRegion As New TugaSifra("Gregion", 4, lblImeRegion, Nothing, True)
    Private grboxDesno As New GroupBox
    Private grboxPoArtikli As New GroupBox
    Private grboxPodArt As New GroupBox
    Private grboxPodKom As New GroupBox
    Private lblLstOE As New Label
    Private WithEvents lstOrgEd As New OpstChkListBox

    Private lblGradovi As New Label
    Private WithEvents lstGradovi As New OpstChkListBox
    Private lblTipKup1 As New Label
    ''' <summary>
    ''' Unlike the other check lists, this one is created with True; DrugoLoad fills it from
    ''' "Gtipkup".
    ''' </summary>
    Private WithEvents lstTipKup As New OpstChkListBox(True)
    Private lblReg As New Label
    Private WithEvents lstReg As New OpstChkListBox
    Private lblBrands As New Label
    Private lblImeBrand As New Label
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblTipDokProd As New Label
    Private lstTipDokProd As New OpstChkListBox

    Private lblPod1 As New Label
    Private lblImePod1 As New Label
    ''' <summary>
    ''' The seven KDrugo fields sit on MojTabKDrugo and are passed last, in order, to AAnalOdobr.
    ''' </summary>
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Private lblPod2 As New Label
    Private lblImePod2 As New Label
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Private lblPod3 As New Label
    Private lblImePod3 As New Label
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Private lblPod4 As New Label
    Private lblImePod4 As New Label
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Private lblPod5 As New Label
    Private lblImePod5 As New Label
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    Private lblPod6 As New Label
    Private lblImePod6 As New Label
    Private WithEvents txtPod6 As New TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)
    Private lblPod7 As New Label
    Private lblImePod7 As New Label
    Private WithEvents txtPod7 As New TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)

    ''' <summary>
    ''' AktMoznost is forwarded to the base class with an empty first argument before the designer
    ''' components are initialised.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        ' Returns Nothing, so the base class receives no report name from this screen.
        ImeIzvestaj = Nothing
    End Function

    Protected Overrides Function ImeInterno() As String
        ' Prefixes the fixed suffix with the current user name, e.g. a user "U1" gives
        ' "U1AnalOdobrArt", so each user gets a separate internal name.
        Return (ImeNaUserot & "AnalOdobrArt")
    End Function

    Protected Overrides Function PregledKadeDef() As String
        ' Fixed default "G" handed to the base class; IzvrsiPrikaz passes the chosen target as
        ' KadeIzv.
        PregledKadeDef = "G"
    End Function

    Protected Overrides Sub NacrtajEkran()
        ' Must be set before any field is added, because the error icons attach to the container
        ' given here.
        GreskaProv.ContainerControl = Me

        ' Form-wide settings are applied first, followed by the mask density, so that every field
        ' added after them uses these values.
        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        '--------------------------------------
        ' Leva kontrola i vo nea grupni panelcinja
        NovContainer(pnlLev)
        ' Fields added between NovBezGroup and ZavrsiNovBezGroup form one ungrouped segment of
        ' pnlLev.
        NovBezGroup()                           'Razdvojuvanje na kontroli vo segmenti
        NadoluTekMe(0.01F)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGrpOrg, txtGrupa_GrOrg, lblImeGrp, 10)

        DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)

        DodPoleMe("m-datdok", 8, lblOd, txtOd)                            'Date
        ' Places the end date to the right of the start date and reuses lblOd as its label, so one
        ' caption covers both dates.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        ' chSite sits under the dates; while it is checked the date range is not sent (see
        ' IzvrsiPrikaz).
        DodPoleMe("prazen", 9, lblch, chSite)
        DodPoleOpisMe("p-VlIz", 2, lblVlIz, txtVlIz, lblOpisVlIz, 15)
        ZavrsiNovBezGroup()


        ' Radio group that decides the summary mode; IzvrsiPrikaz reads the checked option into
        ' aZbir.
        NovGroupRadio(grboxZbirno, pnlLev, "prazen")
        DodPoleRadio("qwe", optN)
        DodPoleRadio("qwe", optZb)
        DodPoleRadio("qwe", optZbA)
        DodPoleRadio("p-prod_kup", optZbKup)
        DodPoleRadio("p-po_obj", optZbKupObjArt)
        ZavrsiGroupRadio(190)


        '---------------------------------------------
        'Dodavanje na desno
        NovContainer(pnlDesen)

        '----------------------------------------------------------------------------------------------
        'Dodavanje na tabcel
        NovTabCelAnchorGore(MojTabCel, 570)
        ' First tab of MojTabCel; the base fields go in grboxDesno and the check lists follow
        ' outside any group.
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)                    'tab-osnovni podatoci
        NovContainer(MojTabOsnoven)


        ' Each NovGroup is closed by ZavrsiGroup before the next group or segment starts, and the
        ' number passed to ZavrsiGroup is that group's layout value.
        NovGroup(grboxDesno, MojTabOsnoven, "tab_osn")

        DodPoleOpis("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
        DodPole("m-obj", 18, lblSifra_Obj, lstObj)

        ' Several captions go through AltIm.NajdiOpcImeMaska instead of a fixed key, so their text
        ' can be replaced per installation.
        DodPoleOpis(AltIm.NajdiOpcImeMaska("m-patnik"), 6, lblPatnik, txtPat, lblImePat, 10)

        DodPoleOpis("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)

        DodPoleOpis("m-region", 4, lblRegion, txtRegion, lblImeRegion, 10)

        ZavrsiGroup(400)

        NovBezGroup()
        ' Check list filled in DrugoLoad by a stored procedure; its checked items go to the query
        ' through DajCekiraniPoNovo.
        DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
        NadoluTekMe(1.2F)
        DodPoleMe("p-OE", 10, lblLstOE, lstOrgEd)
        NadoluTekMe(1.2F)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
        NadoluTekMe(1.2F)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 10, lblTipKup1, lstTipKup)
        NadoluTekMe(1.2F)
        DodPoleMe("m-region", 12, lblReg, lstReg)
        NadoluTekMe(1.2F)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblKom, txtKom, lblImeKom, 10)

        ' Second tab: article range, group, subgroup and brand in one group, then the seven
        ' article Drugo fields in another.
        NovTabEden("meni-art", MojTabPodelba, MojTabCel)      'tab-podelba
        NovContainer(MojTabPodelba)
        NovGroup(grboxPoArtikli, MojTabPodelba, "prazen")
        DodPoleOpis("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
        DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
        DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        ZavrsiGroup(400)

        NovGroup(grboxPodArt, MojTabPodelba, "p-pod_art")
        DodPoleOpis("p-pod_art1", 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis("p-pod_art2", 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis("p-pod_art3", 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis("p-pod_art4", 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis("p-pod_art5", 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        DodPoleOpis("p-pod_art6", 4, lblDr6, txtDrugo6, lblImeDr6, 15)
        DodPoleOpis("p-pod_art7", 4, lblDr7, txtDrugo7, lblImeDr7, 15)

        ZavrsiGroup(390)

        ' Third tab holds only the seven KDrugo fields.
        NovTabEden("meni-komint", MojTabKDrugo, MojTabCel)      'tab-kontigenciona
        NovContainer(MojTabKDrugo)

        NovGroup(grboxPodKom, MojTabKDrugo, "p-pod_kom")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 15)

        ZavrsiGroup(390)

        ' Called once after every tab and group is built, to complete the container layout.
        DefContainer()

    End Sub


    ''' <summary>
    ''' Runs after NacrtajEkran, so every control already exists when its caption, default value and
    ''' list contents are set here.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        optN.Text = resTek.GetStrRob("opst")
        optZb.Text = resTek.GetStrRob("zbirno")
        optZbA.Text = resTek.GetStrRob("p-poart")
        ' Default summary mode; with optN checked IzvrsiPrikaz leaves aZbir empty.
        optN.Checked = True
        ActiveControl = txtOrgEd

        chSite.Text = resTek.GetStrRob("p-check")
        lblOpisVlIz.Text = resTek.GetStrRob("p-lblvliz")

        ' Start date defaults to the first day of the current year, and the end date is left as it
        ' is.
        txtOd.Value = DatVre.PrvDatumGod(Now)
        txtVlIz.Text = "S"

        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")
        txtIstTek.Text = "I"


        btnEkran.Checked = True
        ' Names are assigned after the default values are set.
        IminjataPostavi()

        lstOrgEd.Height = 60 : lstOrgEd.Width = 200
        ' Each check list gets a fixed 60 by 200 size and is filled from its own source.
        lstOrgEd.PopolniLista("OrgEd")

        lstGradovi.Height = 60 : lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")

        lstTipKup.Height = 60 : lstTipKup.Width = 200

        lstTipKup.PopolniLista("Gtipkup")

        lstReg.Height = 60 : lstReg.Width = 200
        lstReg.PopolniLista("Gregion")

        ' Filled by the stored procedure sp_PodigniTipDokOdobr with the arguments "" and "-1"; its
        ' size is set after filling, unlike the other lists.
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniTipDokOdobr", "", "-1")
        lstTipDokProd.Height = 60 : lstTipDokProd.Width = 200


    End Sub

    ''' <summary>
    ''' Gives the input controls fixed Name values, each built from the field name with a t or dt
    ''' prefix.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtTipDok.Name = "tTipDok"
        txtVlIz.Name = "tVlIz"
        txtKomint.Name = "tKomint"
        txtPat.Name = "tPat"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        txtGr.Name = "tGr"
        txtPodg.Name = "tPodg"
        txtOd.Name = "dtOd"
        txtDo.Name = "dtDo"
        txtRegion.Name = "tRegion"
        txtIstTek.Name = "tIstTek"
        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"
        txtPod6.Name = "tPod6"
        txtPod7.Name = "tPod7"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ' After confirmation, focus returns to the first field, the same one focused on load.
        ActiveControl = txtOrgEd

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' Height is whatever ZgolemenaVisina returns for the factor 2.9.
        TocnaVisina = ZgolemenaVisina(2.9F)
    End Function

    Protected Overrides Function ImaCrystal() As Boolean
        ' Always False, so this screen reports to the base class that it has no Crystal report.
        Return False
    End Function


    ' Moja procedura za izvrsuvanje na izgotvenite prasanja

    Protected Overrides Sub IzvrsiPrikaz()

        ' Constant True, so the comparisons below are the same as testing Checked alone.
        Dim bSeZbirnoDokum As Boolean = True
        Dim BbToSi As String, BbOdSi As String
        Dim AVlezIzlez As VlezIzlez = VlezIzlez.Izlez
        Dim AObj As String, aZbir As String
        aZbir = ""
        AObj = ""

        ' "0" counts as no selection, the same as empty, so AObj stays "".
        If lstObj.SelektiranaSifra <> "" AndAlso lstObj.SelektiranaSifra <> "0" Then
            AObj = lstObj.SelektiranaSifra
        End If

        If txtVlIz.Text = "V" Then
            AVlezIzlez = VlezIzlez.Vlez
        ElseIf txtVlIz.Text = "I" Then
            AVlezIzlez = VlezIzlez.Izlez
        ElseIf txtVlIz.Text = "S" Then
            AVlezIzlez = VlezIzlez.Site
        End If

        ' CheckState 0 is Unchecked; when chSite is checked both date strings stay Nothing, so no
        ' date range is passed.
        If chSite.CheckState = 0 Then
            BbOdSi = Convert.ToString(txtOd.Value)
            BbToSi = Convert.ToString(txtDo.Value)
        End If

        ' Checked in order, and the first checked option wins: optZb gives "D", optZbA "A",
        ' optZbKup "K", optZbKupObjArt "O", and optN leaves "".
        If optZb.Checked = bSeZbirnoDokum Then
            aZbir = "D"
        ElseIf optZbA.Checked = bSeZbirnoDokum Then
            aZbir = "A"
        ElseIf optZbKup.Checked Then
            aZbir = "K"
        ElseIf optZbKupObjArt.Checked Then
            aZbir = "O"
        End If


        ' All filters go to AAnalOdobr as positional arguments, with text boxes passed as typed,
        ' except that txtTipDok and txtPat are trimmed. Check lists are sent through
        ' DajCekiraniPoNovo, so adding a filter means changing this call and the parameter order
        ' together.
        IzvMater.AAnalOdobr( _
        KadeIzv, txtTipDok.Text.Trim, _
              txtOrgEd.Text, txtGrupa_GrOrg.Text, _
              BbOdSi, BbToSi, _
              txtKomint.Text, AVlezIzlez, _
              txtArtOd.Text, _
              txtArtDo.Text, txtGr.Text, txtPodg.Text, _
              txtPat.Text.Trim, txtIstTek.Text, _
              txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, _
              txtDrugo6.Text, txtDrugo7.Text, _
              AObj, _
              txtRegion.Text, _
              txtBrandOd.Text, lstTipDokProd.DajCekiraniPoNovo, lstGradovi.DajCekiraniPoNovo, lstReg.DajCekiraniPoNovo, lstOrgEd.DajCekiraniPoNovo, lstTipKup.DajCekiraniPoNovo, txtKom.Text, aZbir, _
              txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtPod6.Text, txtPod7.Text)

    End Sub

    ''' <summary>
    ''' Handles both date boxes. Any date change clears chSite, which makes IzvrsiPrikaz send the
    ''' range; this also fires when DrugoLoad sets the start date.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub


    Private Sub txtKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKomint.Validated
        Dim ANewKom As String
        ANewKom = txtKomint.Text.Trim
        ' VB string comparison treats Nothing as "", so a first validation with an empty box
        ' matches the initial bBeseKom and leaves the list alone.
        If bBeseKom <> ANewKom Then
            ' The old objects are cleared whenever the code changes, even when the new code is
            ' blank, so lstObj never shows another customer's objects.
            lstObj.BrisiCelaLista()
            If ANewKom <> "" Then
                ' Fills lstObj with the objects of the new customer through UnvKomObj.KomObjZemi.
                UnvKomObj.KomObjZemi(ANewKom, lstObj)
            End If
            bBeseKom = ANewKom

        End If
    End Sub

    ''' <summary>
    ''' Returns twelve menu keys (indices 0 to 11) for the left menu, with empty strings between
    ''' some of them.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim meni(11) As String

        meni(0) = ""
        meni(1) = "a-ispfakt"
        meni(2) = "a-kalk"
        meni(3) = ""

        meni(4) = "a-anal_devfakt"
        meni(5) = "a-anal_devkalk"
        meni(6) = "a-anal_naracki"
        meni(7) = ""

        meni(8) = "a-kartart"


        meni(9) = "h-F8p"
        meni(10) = "h-F11"
        meni(11) = "h-F12"
        Return meni

    End Function

End Class
