''' <summary>
''' Collects the parameters for an order analysis report and, on display, passes them to
''' IzvMater.AnalNarackiPrepis. NacrtajEkran builds two panels of fields. DrugoLoad then fills in
''' defaults, loads the order-type list and renames the controls. Validated handlers keep three
''' pairs of fields mutually exclusive: org unit and org-unit group, sales rep and rep group, and
''' typed order type and the checked order-type list. They also reload the object list when the
''' client code changes, so IzvrsiPrikaz reads one consistent value from each pair.
''' </summary>
Public Class PodgAnalNarPrepis
    Inherits PodgOpst

    ''' <summary>
    ''' Trimmed client code for which lstObj was last filled. It starts as Nothing, which VB string
    ''' comparison treats as "", so validating an empty client field first does not clear the list.
    ''' </summary>
    Private bBeseKom As String

    Public Sub New(ByVal AktMoznost As String)
        ' Only the base form is set up here; the fields are created later in NacrtajEkran.
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub
    Protected Overrides Function ImeIzvestaj() As String
        ImeIzvestaj = Nothing
    End Function
    Protected Overrides Function ImeInterno() As String
        ImeInterno = ImeNaUserot & "AnalNarPrepis"
    End Function
    ''' <summary>
    ''' GreskaProv gets its container before any field is added. The left and right panels are then
    ''' built in turn, and DefContainer closes the layout.
    ''' </summary>
    Protected Overloads Overrides Sub NacrtajEkran()
        'Ova treba update-va mora posle kreiranje na komponentite
        GreskaProv.ContainerControl = Me
        'Zemanje na osnovni postavki za forma

        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        '--- OVA FORMA NA SITE IZVESTAI KE TREBA SE INICIJALIZIRA NA TOJ NACIN --- KOGA KE IMA 3 POLINJA I DONEKADE 4 ---
        '---> Ova treba da vrakjja max moznosti za polinja vo centralniot panel,toj panel kade sto se eliminiraat labelite vo sekojni iteracii
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        '--- Levi
        NovContainer(pnlLev)

        ' Five mutually exclusive display options, plus tax and per-article checkboxes. The
        ' defaults are optSite and chSoDanok checked.
        NovGroupRadio(grboxOPT, pnlLev, "p-prik")
        DodPoleRadio("site", optSite)
        DodPoleRadio("p-realiz", optRealiz)
        DodPoleRadio("p-ne_realiz", optNeRealiz)
        DodPoleRadio("celo-nerealiz", optCelaNeRealiz)
        DodPoleRadio("prepis", optPrepis)
        DodPoleCheckBox("mp-So_danok", chSoDanok)
        DodPoleCheckBox("p-samo_poart", chZbPoArt)
        optSite.Checked = True
        chSoDanok.Checked = True
        ZavrsiGroupRadio(190)

        ' Org unit, order type (typed code or checked list) and date range, with chSite beside the
        ' dates.
        NovGroup(Me.grboxNaracka, Me.pnlLev, "prazen") 'prikaz na grupa vo podpanel
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        NadoluTekMe(0.1)
        DodPoleOpis("p-tipnar", 6, lblTipNar, txtTipNar, lblImeTipNar, 10)
        DodPole("prazen", 10, lblLstTipNar, lstTipNar)

        NadoluTekMe(3.3)
        DodPole("datum", 8, lblOd, txtOd)
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)
        DodPole("prazen", 12, lblch, chSite)
        ZavrsiGroup(390)

        '************************************************************************************

        '--- Desen
        NovContainer(pnlDesen)
        ' The right panel adds its fields without a surrounding group box.
        NovBezGroup()

        NadoluTekMe(0.01)

        'Primer da se napravi inicijalizacija za pole kade sto ima maska na povekje cifri
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleOpisMe("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
        DodPoleMe("m-obj", 18, lblSifra_Obj, lstObj)
        ' The caption keys for the rep group, rep and subgroup fields go through
        ' AltIm.NajdiOpcImeMaska, unlike the other captions.
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("m-grkomerc"), 6, lblGPat, txtGPat, lblImeGPat, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)
        DodPoleOpisMe("p-art_od", 6, lblArtOd, txtArtOd, lblImeArtOd, 15)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        ZavrsiNovBezGroup()

        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        'Dodeli fokus
        Me.ActiveControl = txtOrgEd
        'Incijalizira check box na nekoj stil
        chSite.Text = resTek.GetStrRob("p-check")

        ' Shift both left groups up after layout.
        grboxOPT.Top = grboxOPT.Top - 15
        grboxNaracka.Top = grboxNaracka.Top - 25
        ' Precedence: a forced org-unit restriction fills txtOrgEd and locks both org fields.
        ' Otherwise the default org unit is used, then the default org group, and "1" if neither
        ' is set.
        If Zemi.OgraniciSamoNaOrgedIzv <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = True
            txtGOrgEd.ReadOnly = True
        ElseIf TekParam.DefOrg <> "" Then
            txtOrgEd.Text = TekParam.DefOrg
        ElseIf TekParam.DefGrOrg <> "" Then
            txtGOrgEd.Text = TekParam.DefGrOrg
        Else
            txtOrgEd.Text = "1"
        End If
        lstTipNar.Height = 120
        lstTipNar.Width = 200
        lstTipNar.PopolniListaOdTabelaUslov("TipNarac", "VlIzl", "I")
        ' Runs last, so the renamed controls already hold their loaded values.
        IminjataPostavi()
    End Sub
    ''' <summary>
    ''' Gives each control a fixed short Name. txtGr and txtPodg receive the same name twice.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        optSite.Name = "oSite"
        optRealiz.Name = "oRealiz"
        optNeRealiz.Name = "oNeRealiz"
        optCelaNeRealiz.Name = "oCenaneRealiz"
        optPrepis.Name = "oPrepis"

        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtPodg.Name = "tPodg"
        txtGr.Name = "tGr"
        txtGPat.Name = "tGPAt"
        txtPat.Name = "tPat"
        txtLok.Name = "tLok"
        txtOd.Name = "tOd"
        txtDo.Name = "tDo"
        chSite.Name = "cSite"
        lstObj.Name = "olbObj"
        txtGr.Name = "tGr"
        txtPodg.Name = "tPodg"
        lstTipNar.Name = "chkTipNar"
        chSoDanok.Name = "cSoDanok"
        chZbPoArt.Name = "cZbPoArt"
    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' Form height comes from ZgolemenaVisina with factor 2.8.
        Return ZgolemenaVisina(2.8)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        ' Always True. The checks below compare against it, so each test amounts to "is True".
        Dim PrvIVtori As Boolean = True

        Dim DoVred As String
        Dim OdVred As String
        Dim Zabel As String = ""
        Dim GrOrgEd As String
        Dim ImeGrOrgEd As String
        Dim OrgEd As String
        Dim Sostoj As Sostojba = Sostojba.Site
        Dim So_Danok As DaNe = DaNe.Ne
        Dim SamoPoArt As DaNe = DaNe.Ne
        Dim Objekt As String = ""

        ' Both "" and "0" from the object list mean no object filter.
        If lstObj.SelektiranaSifra() <> "" AndAlso lstObj.SelektiranaSifra() <> "0" Then
            Objekt = lstObj.SelektiranaSifra()
        End If
        ' Dates are read only while chSite is unchecked. Otherwise OdVred and DoVred stay Nothing
        ' when passed on.
        If chSite.CheckState = CheckState.Unchecked Then
            OdVred = Convert.ToString(txtOd.Value)
            DoVred = Convert.ToString(txtDo.Value)
        End If
        ' A non-empty org unit wins and clears the group values. The group branch loads BazaGrOrg
        ' and takes its DajNizaOrgEd only when Podigni returns True.
        If txtOrgEd.Text.Trim <> "" Then
            OrgEd = txtOrgEd.Text.Trim
            GrOrgEd = ""
            ImeGrOrgEd = ""
        ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then

            Dim TekuvaGO As New BazaGrOrg
            If TekuvaGO.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Nothing) = PrvIVtori Then
                GrOrgEd = TekuvaGO.DajNizaOrgEd
            End If
            ' Code and label joined by a space: code "4" with label "Name" gives "4 Name".
            ImeGrOrgEd = txtGOrgEd.Text.Trim & " " & lblGImeOrgEd.Text.Trim
            OrgEd = ""
        End If

        ' A typed order type overrides the list, which is used only when the text box is empty.
        If txtTipNar.Text = "" Then
            Zabel = lstTipNar.DajCekiraniPoNovo
        Else
            Zabel = txtTipNar.Text
        End If

        ' The first checked option sets Sostoj; optSite leaves the default Sostojba.Site.
        If optRealiz.Checked = PrvIVtori Then
            Sostoj = Sostojba.Realizirani

        ElseIf optNeRealiz.Checked = PrvIVtori Then
            Sostoj = Sostojba.Nerealizirani

        ElseIf optCelaNeRealiz.Checked = PrvIVtori Then
            Sostoj = Sostojba.CelosnoNerealizirani

        ElseIf optPrepis.Checked = PrvIVtori Then
            Sostoj = Sostojba.Isporacani

        End If
        If chSoDanok.Checked = PrvIVtori Then
            So_Danok = DaNe.Da
        End If
        If chZbPoArt.Checked = PrvIVtori Then
            SamoPoArt = DaNe.Da
        End If
        ' The final argument is always 0.
        IzvMater.AnalNarackiPrepis(KadeIzv, Zabel, OrgEd, OdVred, DoVred, txtKomint.Text, GrOrgEd, ImeGrOrgEd, txtPat.Text, Sostoj, txtArtOd.Text, txtArtDo.Text, txtGr.Text, txtPodg.Text, Objekt, txtGPat.Text, So_Danok, SamoPoArt, 0)

    End Sub

    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        ' Picking either date unchecks chSite, so the entered range is applied.
        chSite.CheckState = CheckState.Unchecked
    End Sub
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        ' A group entry clears the single org unit, and the handler below does the reverse.
        If txtGOrgEd.Text.Trim <> "" Then txtOrgEd.Text = ""
    End Sub
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then txtGOrgEd.Text = ""
    End Sub
    Private Sub txtKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKomint.Validated
        Dim iKomint As String = txtKomint.Text.Trim

        ' The site list is cleared and reloaded only when the client code changes. An empty code
        ' just clears the list.
        If bBeseKom <> iKomint Then
            lstObj.BrisiCelaLista()
            bBeseKom = iKomint

            If iKomint <> "" Then
                ' KomObjZemi fills lstObj with the objects for this client.
                UnvKomObj.KomObjZemi(iKomint, lstObj)
                bBeseKom = txtKomint.Text.Trim
            End If
        End If

    End Sub
    Private Sub txtPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPat.Validated
        ' A rep entry clears the rep group; txtGPat_Validated clears the rep in turn.
        If txtPat.Text <> "" Then txtGPat.Text = ""
    End Sub

    Private Sub txtGPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGPat.Validated
        If txtGPat.Text <> "" Then
            txtPat.Text = ""
        End If
    End Sub
    Private Sub txtTipNar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipNar.Validated
        If txtTipNar.Text <> "" Then
            ' A typed order type unchecks every list entry.
            lstTipNar.Decekiraj()
        End If

    End Sub
    Private Sub lstTipNar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTipNar.Validated
        Dim PrvIVtori As Boolean = True
        ' Checking any list entry clears the typed order type.
        If lstTipNar.DaliECekirano = PrvIVtori Then txtTipNar.Text = ""

    End Sub
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        ' Each repaint re-applies the remembered check state of lstTipNar.
        lstTipNar.CekirajPoZapameteno()
    End Sub


End Class
