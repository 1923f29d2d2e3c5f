' Builds and runs the parameter screen for the report titled by ImeIzvestaj. NacrtajEkran lays out
' the controls, DrugoLoad fills the lists and sets defaults, and IzvrsiPrikaz reads every control
' into arguments for IzvKomerc.AnalNab. The Validated handlers show or hide the "p-kontra" check
' box beside each filter, depending on whether that filter has a value. The Enter and Validated
' handlers on txtKomint share bBeseKom so that lstObj is reloaded only when the buyer code
' actually changes.
Imports WTrgP.IzvestajVo
Public Class PodgAnalNab
    Inherits PodgOpst

    ''' <summary>
    ''' Its container is set to this form at the start of NacrtajEkran.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Read once when the form is created; the value "L" makes DrugoLoad switch the group and
    ''' subgroup lists to the numeric font.
    ''' </summary>
    Private KirLatGrPodg As String = TekParam.P_KirLatGrupi


    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub


    Protected Overrides Function ImeIzvestaj() As String
        Return "ANALIZA NA NABAVKA"
    End Function

    ''' <summary>
    ''' The layout is built in call order. The left panel holds a tab control with five tabs, and
    ''' each tab's fields go into the container opened by NovContainer/NovBezGroup and closed by
    ''' ZavrsiNovBezGroup. The right panel then gets the radio group and the extra fields, and
    ''' DefContainer finishes the layout.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovTabCelAnchorGore(MojTabCel, 380)

        NovTabEden("m-oe", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)
        NovBezGroup()
        DodPoleMe("p-orged_prom", 17, lblOrged, lstOrgEd)
        NadoluTekMe(3S)
        ' This "prazen" check box becomes the exclude option for the list above it; DrugoLoad
        ' hides it and Proveri shows it.
        DodPoleMe("prazen", 15, lblChOrgEd, chOrged)
        DodPoleMe("p-orged_zal", 17, lblOrgedZal, lstOrgEdZal)
        NadoluTekMe(3S)
        DodPoleMe("p-dat_vkprom", 8, lblDatOd, txtDatOd)
        NadoluTekMe(0.5)
        DodPoleMe("p-dat_3mes", 8, lblDatDo, txtDatDo)
        ZavrsiNovBezGroup()

        NovTabEden("meni-TD", MojTabTipDok, MojTabCel)
        NovContainer(MojTabTipDok)
        NovBezGroup()
        DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
        ZavrsiNovBezGroup()

        NovTabEden("Grupa", MojTabProba, MojTabCel)
        NovContainer(MojTabProba)
        NovBezGroup()
        DodPoleMe("Grupa", 17, lblGrupa, lstGrupa)
        NadoluTekMe(3S)
        DodPoleMe("prazen", 15, lblChGrupa, chGrupa)
        DodPoleMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 17, lblPGrupa, lstPGrupa)
        NadoluTekMe(3S)
        DodPoleMe("prazen", 15, lblChPGrupa, chPGrupa)
        ZavrsiNovBezGroup()

        NovTabEden("komint", MojTabVtor, MojTabCel)
        NovContainer(MojTabVtor)
        NovBezGroup()
        DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleMe("prazen", 15, lblChKto, chKto)
        DodPoleMe(AltIm.NajdiOpcImeMaska("brand"), 17, lblBrand, lstBrand)
        NadoluTekMe(3S)
        DodPoleMe("prazen", 15, lblChBrand, chBrand)
        ZavrsiNovBezGroup()

        NovTabEden("Lokacija", MojTabTret, MojTabCel)
        NovContainer(MojTabTret)
        NovBezGroup()
        DodPoleMe("Lokacija", 17, lblLok, txtLok)
        DodPoleMe("prazen", 15, lblChLok, chLok)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        NovGroupRadio(grboxOpt, pnlDesen, "cmd-prik")
        DodPoleRadio("site", optSite)
        DodPoleRadio("p-pozit", optPoz)
        DodPoleRadio("p-negat", optNeg)
        ' Site is the default, so KojSK in IzvrsiPrikaz stays Sostojba.Site unless another option
        ' is chosen.
        optSite.Checked = True
        ZavrsiGroupCheckBox(190S)

        NovBezGroup()
        NadoluTekMe(0.01)

        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtdo, lblImeArtDo, 15)
        DodPoleOpisMe("m-kupuvac", 6, lblKomint, txtKomint, lblImeKomint, 10)
        DodPoleMe("m-obj", 20, lblSifra_Obj, lstObj)
        DodPoleMe("prazen", 10, lblChSoDanok, chSoDanok)
        DodPoleMe("prazen", 14, lblRazbijSostav, chRazbijSostav)

        ZavrsiNovBezGroup()

        DefContainer()

    End Sub

#Region "Pravi Lista"
    ''' <summary>
    ''' Holds the trimmed buyer code as it was when txtKomint gained focus.
    ''' </summary>
    Private bBeseKom As String
    ''' <summary>
    ''' Comma-separated document type codes from the parameters, used to pre-check lstTipDokProd.
    ''' </summary>
    Private sTipDokProd() As String = Split(TekParam.TipDokProd, ",")
    Private KojaFirma As String = TekParam.KojaFirma
#End Region
    Dim sKojIzv As String
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = lstOrgEd

        ' Lifts chSite by 10 pixels and aligns lblch with it.
        chSite.Top = chSite.Top - 10
        chSite.Text = resTek.GetStrRob("p-check")
        lblch.Top = chSite.Top

        ' Setting the start date fires txtDatOd_ValueChanged, which clears chSite. chSite is
        ' checked only on the next line, so it ends up checked; reversing these two steps would
        ' leave it unchecked.
        txtDatOd.Value = (DatVre.PrvDatumGod(Now))
        chSite.CheckState = CheckState.Checked

        lstOrgEd.PopolniLista("OrgEd")
        lstOrgEdZal.PopolniLista("OrgEd")

        ' If PodrComboPoIme contains "G", groups are listed name first, then code; "P" does the
        ' same for subgroups below.
        If TekParam.PodrComboPoIme.IndexOf("G") >= 0 Then
            lstGrupa.PopolniLista("Grupi", OpstSifrovnik.KakovSifrovnikString.ImePaSifra)
        Else
            lstGrupa.PopolniLista("Grupi")
        End If
        If TekParam.PodrComboPoIme.IndexOf("P") >= 0 Then
            lstPGrupa.PopolniLista("Podgrupi", OpstSifrovnik.KakovSifrovnikString.ImePaSifra)
        Else
            lstPGrupa.PopolniLista("Podgrupi")
        End If
        lstBrand.PopolniLista("DrgPodel")
        lstKto.PopolniLista("Anal")

        lstOrgEd.Height = 100
        lstOrgEdZal.Height = 100
        ' The first stock org unit is pre-checked, so this filter is never empty on first open.
        lstOrgEdZal.SetItemCheckState(0, CheckState.Checked)
        lstGrupa.Height = 100
        lstPGrupa.Height = 100
        lstBrand.Height = 100
        lstKto.Height = 100

        chOrged.Text = resTek.GetStrRob("p-kontra")
        chOrged.Visible = False
        chSoDanok.CheckState = CheckState.Checked
        chSoDanok.Text = resTek.GetStrRob("p-cena_so_danok")
        chGrupa.Text = resTek.GetStrRob("p-kontra")
        chPGrupa.Text = resTek.GetStrRob("p-kontra")
        chGrupa.Visible = False
        chPGrupa.Visible = False
        chBrand.Visible = False
        chKto.Visible = False
        chKto.Text = resTek.GetStrRob("p-kontra")
        chBrand.Text = resTek.GetStrRob("p-kontra")
        chLok.Visible = False
        chLok.Text = resTek.GetStrRob("p-kontra")
        chRazbijSostav.Text = resTek.GetStrRob("p-razbij")
        ' The break-down option defaults to checked only for one KojaFirma value.
        If KojaFirma = "WELBEVIO" Then chRazbijSostav.Checked = True


        ' Loads document types from the stored procedure with argument "1", then checks the codes
        ' taken from TekParam.TipDokProd.
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "Sifra_Za", "1")
        Call lstTipDokProd.CekirajOdLista(sTipDokProd)

        lstTipDokProd.Height = 150
        lstTipDokProd.Width = 200
        lstObj.Height = 400

        lstObj.Visible = True

        If KirLatGrPodg = "L" Then
            lstPGrupa.Font = New Font(TekProm.fontTekNum, 9, System.Drawing.FontStyle.Regular)
            lstGrupa.Font = New Font(TekProm.fontTekNum, 9, System.Drawing.FontStyle.Regular)
        End If
    End Sub

    ''' <summary>
    ''' After confirmation, focus returns to the start date.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtDatOd

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9!)
    End Function

    ''' <summary>
    ''' Each DaNe flag starts at Ne and becomes Da only when its exclude box is checked. Soso is the
    ''' opposite: it starts at Da and becomes Ne only when chSoDanok is unchecked.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim bTocno As Boolean = True

        Dim sDatod As String, sDatdo As String
        Dim sOrgEd As String
        Dim KonkOO As DaNe = DaNe.Ne
        Dim KonkOOZal As String
        Dim KonkGrup As DaNe = DaNe.Ne
        Dim grup As String
        Dim KonkPGrup As DaNe = DaNe.Ne
        Dim Pgrup As String
        Dim Komint As String
        Dim KontraBase As DaNe = DaNe.Ne
        Dim KonkBrand As DaNe = DaNe.Ne
        Dim Brands As String

        Dim KonkLok As DaNe = DaNe.Ne
        Dim Soso As DaNe = DaNe.Da
        Dim Razbij As DaNe = DaNe.Ne

        Dim selTipDokProd As String = lstTipDokProd.DajCekirani

        Dim KojSK As Sostojba = Sostojba.Site
        Dim sFiltObj As String = ""
        ' A selected code of "" or "0" means no object filter; for example, selecting "0" leaves
        ' sFiltObj as "".
        If Me.lstObj.SelektiranaSifra() <> "" AndAlso Me.lstObj.SelektiranaSifra() <> "0" Then
            sFiltObj = Me.lstObj.SelektiranaSifra()
        End If

        ' Convert.ToString formats the dates by the current culture.
        sDatod = Convert.ToString(txtDatOd.Value)
        sDatdo = Convert.ToString(txtDatDo.Value)
        sOrgEd = lstOrgEd.DajCekiraniPoNovo
        If chOrged.CheckState = CheckState.Checked Then KonkOO = DaNe.Da
        KonkOOZal = lstOrgEdZal.DajCekiraniPoNovo
        grup = lstGrupa.DajCekiraniSoNavodnici
        If chGrupa.CheckState = CheckState.Checked Then KonkGrup = DaNe.Da
        Pgrup = lstPGrupa.DajCekiraniSoNavodnici
        If chPGrupa.CheckState = CheckState.Checked Then KonkPGrup = DaNe.Da
        ' Komint stays Nothing when txtKom is blank.
        If txtKom.Text.Trim <> "" Then Komint = txtKom.Text.Trim
        If chKto.CheckState = CheckState.Checked Then KontraBase = DaNe.Da
        'kontra bazirana - Analitsko konto
        Brands = lstBrand.DajCekirani
        If chBrand.CheckState = CheckState.Checked Then KonkBrand = DaNe.Da
        If chLok.CheckState = CheckState.Checked Then KonkLok = DaNe.Da
        If chSoDanok.CheckState = CheckState.Unchecked Then Soso = DaNe.Ne
        If chRazbijSostav.CheckState = CheckState.Checked Then Razbij = DaNe.Da


        ' Neither positive nor negative means KojSK keeps Sostojba.Site.
        If optPoz.Checked = bTocno Then
            KojSK = Sostojba.Pozitivni
        ElseIf optNeg.Checked = bTocno Then
            KojSK = Sostojba.Negativni
        End If

        ' Arguments are positional, so their order must match AnalNab's parameter list. The
        ' location and article/buyer texts are passed trimmed, straight from the controls.
        IzvKomerc.AnalNab(KadeIzv, sOrgEd, KonkOO, _
            KonkOOZal, sDatod, sDatdo, Pgrup, KonkPGrup, _
            grup, KonkGrup, Komint, KontraBase, _
            Brands, KonkBrand, txtLok.Text.Trim, KonkLok, _
            Soso, Razbij, selTipDokProd, _
            txtArtOd.Text.Trim, txtArtdo.Text.Trim, txtKomint.Text.Trim, sFiltObj, _
            KojSK)


    End Sub

#Region "pomosni rutini"

    ''' <summary>
    ''' Each list's Validated handler passes that list and its own exclude box to Proveri.
    ''' </summary>
    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        Proveri(lstOrgEd, chOrged)
    End Sub
    Private Sub lstGrupa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstGrupa.Validated
        Proveri(lstGrupa, chGrupa)
    End Sub
    Private Sub lstPGrupa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPGrupa.Validated
        Proveri(lstPGrupa, chPGrupa)
    End Sub
    Private Sub lstBrand_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstBrand.Validated
        Proveri(lstBrand, chBrand)
    End Sub
    Private Sub lstKto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKto.Validated
        Proveri(lstKto, chKto)
    End Sub

    ''' <summary>
    ''' If the list has any checked item, the exclude box is reset to unchecked and shown, and the
    ''' function returns True. Otherwise the box is hidden and it returns False. The handlers ignore
    ''' the return value.
    ''' </summary>
    Private Function Proveri(ByVal lst As OpstChkListBox, ByVal ch As OpstCheckBox) As Boolean
        Dim BToc As Boolean = True
        Dim Staa As Boolean
        If lst.DaliECekirano = BToc Then
            ch.CheckState = CheckState.Unchecked
            ch.Visible = True
            Staa = True
        Else
            ch.Visible = False
            Staa = False
        End If
        Return Staa
    End Function
    Private Sub txtKom_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKom.Validated
        ' The report takes its account from txtKom, so the exclude box follows that field.
        If txtKom.Text.Trim <> "" Then
            chKto.CheckState = CheckState.Unchecked
            chKto.Visible = True
        Else
            chKto.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Same pattern as txtKom: a non-blank location shows an unchecked exclude box, and a blank one
    ''' hides it.
    ''' </summary>
    Private Sub txtLok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLok.Validated
        If txtLok.Text.Trim <> "" Then
            chLok.CheckState = CheckState.Unchecked
            chLok.Visible = True
        Else
            chLok.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Any change to either date clears chSite.
    ''' </summary>
    Private Sub txtDatOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatOd.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub
    Private Sub txtDatDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub
    ''' <summary>
    ''' Acts only if the trimmed code differs from the one saved on Enter. Then lstObj is cleared,
    ''' and a non-blank code reloads its objects through UnvKomObj.KomObjZemi. For example, changing
    ''' "" to "123" clears and loads; clearing "123" to "" just clears; tabbing through unchanged
    ''' does nothing.
    ''' </summary>
    Private Sub txtKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKomint.Validated
        Dim beseSost As String = txtKomint.Text.Trim
        If bBeseKom <> beseSost Then
            lstObj.BrisiCelaLista()
            If beseSost <> "" Then
                txtKomint.Text = beseSost
                UnvKomObj.KomObjZemi(beseSost, lstObj)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Saves the starting value that txtKomint_Validated compares against.
    ''' </summary>
    Private Sub txtKomint_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKomint.Enter
        bBeseKom = txtKomint.Text.Trim
    End Sub
#End Region


End Class
