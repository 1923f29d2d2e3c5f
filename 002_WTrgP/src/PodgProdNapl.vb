' Builds the filter screen for the report named by ImeIzvestaj and turns the entered filters into
' one call to ProdNaplPoKomint. NacrtajEkran lays out the controls on two tabs and a right-hand
' panel, and DrugoLoad fills in the defaults and the lists. IzvrsiPrikaz reads the controls back
' and works out the organisational unit, date range, sort order and archive flag. Customer-group
' and article-group choices arrive through popup events and are held in form fields until the
' report runs.
Imports WTrgP.IzvKomerc
Imports WTrgP.PodgKomerc

Partial Public Class PodgProdNapl

    Inherits PodgOpst

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' AktMoznost goes to the base class and is later passed to PrivFilt.RazresiPrivil when the
    ''' privilege filters are resolved.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    Protected Overrides Function ImeIzvestaj() As String
        Return "PRODA@BA I NAPLATA PO KOMINTENTI"
    End Function
    ''' <summary>
    ''' Declared before txtIstTek so that this field initializer has already run when the StrTextBox
    ''' is built with it; field initializers run in declaration order.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider
    Dim WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Dim WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)

#Region " Incijalizacija "

    ''' <summary>
    ''' Controls are placed in call order: each Nov... call opens a container or group and the
    ''' matching Zavrsi... call closes it. The indentation mirrors that nesting, and DefContainer
    ''' ends the layout.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma((TekProm.TipoviMaski.Gusta))
        NovContainer(pnlLev)
        ' The first tab holds the customer range, customer type, dates, the five subdivision
        ' codes, salesperson and the current/historic flag. The second tab holds only the
        ' document-type checklist.
        NovTabCelAnchorGore(MojTabCel, 390)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
            NovContainer(MojTabOsnoven)
                NovBezGroup()
                    DodPoleMe("meni-komint", 6, lblSifra, txtSifraOd)
                    DodPoleMeDesnoTxt(1, 6, lblSifra, txtSifraDo)
                    DodPoleMe("prazen", 30, lblImeSifraOd, lblImeSifraOd)
                    DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
                    DodPoleMe("datum", 8, lblOd, txtOd)
                    DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
                    DodPoleMe("prazen", 9, lblch, chSite)
                    DodPoleMeDesnoTxt(1, 9, lblch, chDatVnes)
                ZavrsiNovBezGroup()
                NovGroup(grboxPodKom, MojTabOsnoven, "p-pod_kom")
                    DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
                    DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
                    DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
                    DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
                    DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
                ZavrsiGroup(390)
                NovBezGroup()
                    DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)
                    DodPoleOpisMe("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)
                ZavrsiNovBezGroup()

        NovTabEden("meni-TD", MojTabPrv, MojTabCel)
            NovContainer(MojTabPrv)
            NovBezGroup()
            DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
            ZavrsiNovBezGroup()
        DodajPanelGrKupArt()

        ' The right panel holds the organisational unit, unit group and unit checklist, then the
        ' city, region, customer type, sort order and record limit.
        NovContainer(pnlDesen)
            NovGroup(grboxOrgEd, pnlDesen, "prazen")
                DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
                DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

                DodPole("p-po_izbor", 10, lblLstOE, lstOrgEd)
                NadoluTekMe(1.2)
            ZavrsiGroup(390)

            NovBezGroup()
                DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
                NadoluTekMe(2.5)

                DodPoleMe("m-region", 12, lblReg, lstReg)
                NadoluTekMe(2.5)

                DodPoleOpisMe("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)

                DodPoleMe("p-podr", 10, lblPodr, lstPodr)

                DodPoleMe("p-zapisi", 5, lblKolku, txtKolku)

            ZavrsiNovBezGroup()

        DefContainer()

    End Sub

    ''' <summary>
    ''' The group buttons and their panel go on the form only when the PrikgrKup parameter, trimmed,
    ''' equals "D". Otherwise the popups can still be opened in code, but the user has no button to
    ''' reach them.
    ''' </summary>
    Private Sub DodajPanelGrKupArt()
        If (PrikGrKup = "D") Then '-------- 27.2.2018 -------

            With btnGrKup
                .Size = New Size(35, 20)
                .Location = New Point(4, 5)
            End With
            With btnGrArt
                .Size = New Size(35, 20)
                .Location = New Point(4, 47)
            End With

            With pnlGrArtKup
                .Size = New Size(130, 90)
                .Location = New Point(210, 440)
                .Controls.AddRange(New Control() _
                {btnGrKup, btnGrArt})
                .BackColor = Color.FromArgb(214, 214, 231)
            End With

            Controls.AddRange(New Control() _
                {pnlGrArtKup})
        End If

    End Sub

#End Region

#Region " Drugo LOAD "

    ''' <summary>
    ''' When Zemi.OgraniciSamoNaOrgedIzv is set, the unit is fixed and both unit fields are
    ''' read-only. IzvrsiPrikaz then always takes its single-unit branch, and the group field and
    ''' checklist have no effect. Otherwise the default unit is filled in, which has the same effect
    ''' until the user clears it.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd '30.8.2018
        If Zemi.OgraniciSamoNaOrgedIzv <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = True
            txtGOrgEd.ReadOnly = True
        Else
            txtOrgEd.Text = Konv.ObjVoStr(TekParam.DefOrg)
        End If

        chSite.Text = resTek.GetStrRob("p-check")
        ' The start date comes from DatVre.PrvDatumGod applied to the current time; the end date
        ' keeps the control's own default.
        txtOd.Value = DatVre.PrvDatumGod(Now)

        lstOrgEd.Height = 60 : lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("OrgEd")
        lstGradovi.Height = 80 : lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")
        lstReg.Height = 80 : lstReg.Width = 200
        lstReg.PopolniLista("Gregion")

        lstTipDokProd.Height = 140 : lstTipDokProd.Width = 200
        ' The document types come from the stored procedure sp_PodigniMatTipDok, called with
        ' "sifra_za" and "1". The checked codes become the strBazaNaIzv argument of the report.
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")

        lblImeSifraOd.Left = lblSifra.Left

        chDatVnes.Left = txtDo.Left

        chDatVnes.Text = resTek.GetStrRob("p-po_datvnes")
        ' Defaults the current/historic field to "I"; StrTextBox limits it to one character.
        txtIstTek.Text = "I"
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")
        PopolniListi()
        ' Runs after the lists are filled, so the privilege filters are set up once all controls
        ' exist.
        PostaviPrivFilt()

        ' Whichever of this block and DodajPanelGrKupArt runs last decides the button sizes and
        ' the panel colour.
        btnGrKup.Text = resTek.GetStrRob("p-gr_Diviz")
        btnGrKup.Height = 40
        btnGrKup.Width = 110

        btnGrArt.Text = resTek.GetStrRob("m-grart")
        btnGrArt.Height = 40
        btnGrArt.Width = 110

        pnlGrArtKup.BackColor = Color.FromArgb(204, 232, 214)
    End Sub

    ''' <summary>
    ''' The order of these entries sets the sort order in IzvrsiPrikaz: index 0 keeps PoVrednost,
    ''' index 1 gives PoSifra, and index 2 gives PoIme. Reordering them changes the sort each index
    ''' means.
    ''' </summary>
    Private Sub PopolniListi()
        Dim lst As New ArrayList
        lstPodr.Font = New Font(TekProm.fontTekNum, 9)
        With lst
            .Add(New ArrListBox(resTek.GetStrRob("sto"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-azbucen"), ""))
        End With
        With lstPodr
            .DataSource = lst
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifraOd
    End Sub

#End Region

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

#Region " Prikaz "

    ''' <summary>
    ''' Collects every filter as text and passes it on; empty fields are passed on as empty strings.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim pocet As Integer
        Dim Podred As PodreduvanjeKomerc = PodreduvanjeKomerc.PoVrednost

        Dim OrgEd As String = "", NizaOrgEd As String = ""
        Dim gradovi As String = lstGradovi.DajCekiraniPoNovo
        Dim regioni As String = lstReg.DajCekiraniPoNovo
        Dim arhiva As String = "D"
        Dim strBazaNaIzv As String = lstTipDokProd.DajCekiraniPoNovo

        ' Filters are tried in order of priority: a single unit code, then a unit group expanded
        ' by BazaGrOrg, then the checked units in the list. If the group code cannot be loaded,
        ' NizaOrgEd stays empty.
        If txtOrgEd.Text.Trim <> "" Then
            OrgEd = txtOrgEd.Text.Trim
            NizaOrgEd = ""
        ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
            '====================Kod za obrabotka na nizataOE na osnov OrgED================================
            Dim KodGrOrg As New BazaGrOrg
            With KodGrOrg
                If .Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki) = True Then
                    NizaOrgEd = .DajNizaOrgEd
                End If
            End With
            OrgEd = ""
        Else
            OrgEd = ""
            NizaOrgEd = lstOrgEd.DajCekirani
        End If

        Dim OdVo As String
        Dim DoVo As String
        ' With chSite checked, both dates are sent as empty strings instead of the picker values.
        If chSite.Checked = False Then
            OdVo = Konv.ObjVoStr(txtOd.Value)
            DoVo = Konv.ObjVoStr(txtDo.Value)
        Else
            OdVo = ""
            DoVo = ""
        End If

        ' The sort option is read from TopIndex, and that row is marked selected. For example,
        ' TopIndex 2 gives PoIme; any value other than 1 or 2 keeps PoVrednost.
        pocet = lstPodr.TopIndex
        lstPodr.SetSelected(pocet, True)
        If lstPodr.TopIndex = 1 Then
            Podred = PodreduvanjeKomerc.PoSifra
        ElseIf lstPodr.TopIndex = 2 Then
            Podred = PodreduvanjeKomerc.PoIme
        End If
        ' The archive flag is "D" by default and "V" when the date-of-entry checkbox is ticked.
        If chDatVnes.Checked = True Then
            arhiva = "V"
        End If

        ' GrKupObj and GrArt are still Nothing here unless the matching popup has returned data.
        ProdNaplPoKomint(KadeIzv, OrgEd, NizaOrgEd, OdVo, DoVo, txtSifraOd.Text, txtSifraDo.Text, gradovi, txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtSifraTip.Text, txtTipKup.Text, arhiva, regioni, txtPat.Text, Podred, strBazaNaIzv, txtKolku.Text, txtIstTek.Text, GrKupObj, GrArt)
    End Sub

#End Region

#Region " Prik & Pomosni "

    Dim cPrivFilt As PrivFilt


    ''' <summary>
    ''' The privilege names are set on the five subdivision fields before RazresiPrivil receives the
    ''' form, so that those names are in place when it runs.
    ''' </summary>
    Private Sub PostaviPrivFilt()
        txtPod1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup1
        txtPod2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup2
        txtPod3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup3
        txtPod4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup4
        txtPod5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup5
        cPrivFilt = New PrivFilt
        cPrivFilt.RazresiPrivil(Me, AktMoznost)

    End Sub


    Dim sTipDokProd() As String = Split(TekParam.TipDokProd, ",")


    Dim GrKupObj As String

    Private Sub btnGrKup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGrKup.Click

        wPopUpKomint.Aktiviraj()

    End Sub

    ''' <summary>
    ''' Reads the group from the popup's GrKup property rather than from the event argument. The
    ''' value is kept until the popup returns again.
    ''' </summary>
    Private Sub wPopUpKomint_VratiPodatoci(ByVal Grkup As String) Handles wPopUpKomint.VratiPodatoci
        GrKupObj = wPopUpKomint.GrKup
    End Sub

    Dim GrArt As String

    Private Sub btnGrArt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGrArt.Click

        wPopUpArt.Aktiviraj()

    End Sub

    ''' <summary>
    ''' Same pattern as the customer popup: the popup's GrArt property is stored for the next report
    ''' run.
    ''' </summary>
    Private Sub wPopUpArt_VratiPodatoci(ByVal Grkup As String) Handles wPopUpArt.VratiPodatoci
        GrArt = wPopUpArt.GrArt
    End Sub

#End Region

#Region " One-time componente "

    Dim lblTipDokProd As New Label
    Dim lstTipDokProd As New OpstChkListBox
    Dim lblOrgEd, lblImeOrgEd As New Label
    ''' <summary>
    ''' Each TugaSifra takes a lookup name, a code length and the label that shows the looked-up
    ''' name. For example, txtOrgEd looks up "OrgEd" codes of length 6 and writes the name into
    ''' lblImeOrgEd.
    ''' </summary>
    Dim WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing, True)
    Dim lblGOrgEd, lblGImeOrgEd As New Label
    Dim WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing, True)
    Dim lblLstOE As New Label
    Dim lstOrgEd As New OpstChkListBox
    Dim lblSifra, lblImeSifra, lblImeSifraOd As New Label
    Dim WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeSifraOd, Nothing)
    Dim WithEvents txtSifraDo As New TugaSifra("Komint", 6, lblImeSifra, Nothing)
    Dim lblGradovi As New Label
    Dim lstGradovi As New OpstChkListBox
    Dim lblReg As New Label
    Dim lstReg As New OpstChkListBox
    Dim lblOd As New Label, lblDo As New Label
    Dim WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite As New OpstCheckBox
    Dim lblch As New Label
    Dim chDatVnes As New OpstCheckBox
    Dim lblPod1 As New Label, lblImePod1 As New Label
    Dim WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Dim lblPod2 As New Label, lblImePod2 As New Label
    Dim WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Dim lblPod3 As New Label, lblImePod3 As New Label
    Dim WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Dim lblPod4 As New Label, lblImePod4 As New Label
    Dim WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Dim lblPod5 As New Label, lblImePod5 As New Label
    Dim WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    Dim lblTipKup, lblImeKup As New Label
    Dim WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)
    Dim lblSifraTip, lblImeSifraTip As New Label
    Dim WithEvents txtSifraTip As New TugaSifra("TipKomint", 3, lblImeSifraTip, True, Nothing)
    Dim lblPatnik, lblImePat As New Label
    Dim WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
    Dim lblPodr As New Label
    Dim WithEvents lstPodr As New OpstListBox
    Dim lblKolku As New Label
    ''' <summary>
    ''' A zero value is shown as blank, so an untouched record-limit field is passed on as empty
    ''' text.
    ''' </summary>
    Dim txtKolku As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Dim lblIstTek As New Label
    Dim WithEvents txtIstTek As New StrTextBox(1, "TI", False, GreskaProv)
    Dim lblOpisIstTek As New Label
    Dim grboxOrgEd As New GroupBox
    Dim grboxGrad As New GroupBox
    Dim grboxPodKom As New GroupBox

    ''' <summary>
    ''' Read once when the form is constructed; DodajPanelGrKupArt compares it with "D".
    ''' </summary>
    Dim PrikGrKup As String = TekParam.ZemiStr("PrikgrKup").Trim()
    Dim lblGrKup As New System.Windows.Forms.Label
    WithEvents btnGrKup As New System.Windows.Forms.Button
    ''' <summary>
    ''' Both popups are fields with WithEvents, so their VratiPodatoci events reach the handlers
    ''' above.
    ''' </summary>
    WithEvents wPopUpKomint As New NasPanelPopUpGrKomObj(5, 100, Nothing, Nothing, True, "M")

    Dim lblGrArt As New System.Windows.Forms.Label
    WithEvents btnGrArt As New System.Windows.Forms.Button
    WithEvents wPopUpArt As New NasPanelPopUpGrArt(5, 100, Nothing, Nothing, True)
    Dim pnlGrArtKup As New System.Windows.Forms.Panel

#End Region

End Class
