''' <summary>
''' Builds and runs a sales report form whose layout and report depend on the KojIzv mode string:
''' "ObjPoMes" (sales by object per month), "AktKlienti" (active clients) or "ProdPoMes" (sales per
''' month). NacrtajEkran lays out the filter fields, partly by mode. DrugoLoad fills captions,
''' defaults and lists, and IzvrsiPrikaz reads every control into one call to IzvKomerc.ProdObjMes.
''' Event handlers keep pairs of options mutually exclusive and, in the two client modes, switch the
''' mode between AktKlienti and ProdPoMes as the radio buttons change. The mode must be set through
''' KojIzv before the layout is drawn. Customer and article groups come back from two popups, and
''' checked parallel-database positions are kept in KoiPrik between leaving and repainting their
''' tab.
''' </summary>
Public Class PodgProdObjPoMes

    ''' <summary>
    ''' Created in PostaviPrivFilt and applied to the whole form there.
    ''' </summary>
    Private cPrivFilt As PrivFilt

    ''' <summary>
    ''' Read once when the form is built; DrugoLoad compares it with one firm name to pre-check
    ''' chRazbij.
    ''' </summary>
    Private KojaFirma As String = TekParam.KojaFirma

    ''' <summary>
    ''' Report mode. Only the three strings in ImeIzvestaj are recognised; any other value draws the
    ''' object-per-month left panel but is treated as a client mode by every "&lt;&gt; ObjPoMes"
    ''' test.
    ''' </summary>
    Private sKojIzv As String
    ''' <summary>
    ''' When "D", DodajPanelGrKupArt adds the panel holding the customer-group and article-group
    ''' buttons.
    ''' </summary>
    Private PrikGrKup As String = TekParam.ZemiStr("PrikgrKup").Trim
    ''' <summary>
    ''' Filled only by the popup VratiPodatoci handlers; until a popup returns they stay Nothing and
    ''' are passed to ProdObjMes as they are.
    ''' </summary>
    Private GrKupObj As String
    Private GrArt As String

    ''' <summary>
    ''' Four arrays filled together by UnvFunkcii.DajFirParal and read by the same index; BaziParal
    ''' left as Nothing means there are no parallel databases.
    ''' </summary>
    Private BaziParal() As String
    Private FirmiParal() As String
    Private DaliKup() As String
    Private DaliArt() As String
    ''' <summary>
    ''' Comma-separated list positions saved when the parallel-database tab is left, for example
    ''' "0,2"; empty when nothing needs restoring.
    ''' </summary>
    Private KoiPrik As String = ""
    ''' <summary>
    ''' The previous-database checkbox is drawn only when this parameter is non-empty.
    ''' </summary>
    Private ImeParBaza As String = TekParam.ZemiStr("PrethBaza").Trim

    ''' <summary>
    ''' AktMoznost goes to the base class and is used again by PostaviPrivFilt when privileges are
    ''' applied.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub ' New

    ''' <summary>
    ''' Title for each mode; an unrecognised mode gives Nothing.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String
        If sKojIzv = "ObjPoMes" Then Return "PRODA@BA PO OBJEKTI PO MESECI"
        If sKojIzv = "AktKlienti" Then Return "AKTIVNI KLIENTI"
        If sKojIzv = "ProdPoMes" Then Return "PRODA@BA PO MESECI"
        Return Nothing
    End Function

    ''' <summary>
    ''' Layout runs as bracketed blocks: NovContainer, NovBezGroup or NovGroup/NovGroupRadio opens a
    ''' block, and the matching Zavrsi call closes it. New fields must go inside the right pair.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.1)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' Places txtDo to the right of txtOd on the same date label; DrugoLoad later aligns
        ' chDatVnes with it.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 9, lblch, chSite)
        DodPoleMeDesnoTxt(1, 9, lblch, chDatVnes)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrand, txtBrandOd, lblImeBrand, 10)
        ZavrsiNovBezGroup()

        'OVA za AKTIVNI KLIENTI se javuva DODATOK - group za izbor tip - podelba 
        If sKojIzv = "AktKlienti" Or sKojIzv = "ProdPoMes" Then
            ' Client modes get a grouping choice (customer type or customer division 1–5) and the
            ' rbVred/rbKomint pair. DrugoLoad replaces the "qwe" captions of optTipKup, rbVred and
            ' rbKomint.
            NovGroupRadio(grboxSelect, pnlLev, "p-prik")
            DodPoleRadio("qwe", optTipKup)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("meni-kdr1"), optPod1)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("meni-kdr2"), optPod2)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("meni-kdr3"), optPod3)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("podelba4"), optPod4)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("podelba5"), optPod5)
            ZavrsiGroupRadio(200)

            NovGroupRadio(grboxLevo, pnlLev, "prazen")
            DodPoleRadio("qwe", rbVred)
            DodPoleRadio("qwe", rbKomint)
            ZavrsiGroupRadio(200)
        Else  'za OBJEKTI PO MESEC
            ' Object mode gets the town and client-side checkboxes, the ordering list and a
            ' quantity/brand option group.
            NovBezGroup()
            DodPoleMe("prazen", 16, lblPrikGrad, chPrikGrad)
            DodPoleMe("prazen", 20, lblKomStr, chKomStr)
            DodPoleMe("p-podr", 11, lblPodr, lstPodr)
            ZavrsiNovBezGroup()

            ' DrugoLoad moves this group up 180 and hides it; it is shown only while chPrikGrad is
            ' checked.
            NovGroupRadio(grboxOpt, pnlLev, "p-prik")
            DodPoleRadio("p-kolicina", optKolic)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("brand"), optBKolic)
            ZavrsiGroupRadio(190)

        End If

        DodajPanelGrKupArt()

        NovContainer(pnlDesen)
        NovTabCelAnchorGore(MojTabCel, 550)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)


        NovContainer(MojTabOsnoven)
        NovBezGroup()

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
        DodPoleOpisMe("p-kom_od", 6, lblSifra, txtSifraOd, lblImeSifra, 15)
        DodPoleOpisMe("p-kom_do", 6, lblKomDo, txtKomDo, lblImeKomDo, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblKom, txtKom, lblImeKom, 10)

        ' The article range is drawn only in object mode, but txtArtOd and txtArtDo are passed to
        ' ProdObjMes in every mode.
        If sKojIzv = "ObjPoMes" Then
            DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
            DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        End If
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)
        DodPoleOpisMe("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)

        ' The diagram checkbox appears in client modes and the split checkbox in object mode; both
        ' are read in IzvrsiPrikaz regardless.
        If sKojIzv <> "ObjPoMes" Then DodPoleMe("prazen", 15, lblDijagram, chDijagram)

        If sKojIzv = "ObjPoMes" Then DodPoleMe("prazen", 15, lblRazbij, chRazbij)

        DodPoleMe("p-OE", 10, lblLstOE, lstOrgEd)
        ' The town list is drawn only in client modes; its checked items are read only in those
        ' modes.
        If sKojIzv <> "ObjPoMes" Then
            NadoluTekMe(1.5)
            DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
        End If
        ZavrsiNovBezGroup()

        ' Price-basis choice. Its captions are set in DrugoLoad, and the rbVred/rbKomint handlers
        ' hide it for ProdPoMes.
        NovGroupRadio(grboxKoiCeni, pnlDesen, "meni-cena")
        DodPoleRadio("qwe", optSoDDV)
        DodPoleRadio("qwe", optBezDDV)
        DodPoleRadio("qwe", optBezRab)
        DodPoleRadio("qwe", optNPS)
        ZavrsiGroupRadio(220)
        optSoDDV.Checked = True

        ' Seven customer-division and seven article-division filters; all fourteen text boxes are
        ' passed to ProdObjMes.
        NovTabEden("podelba", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)
        NovGroup(grboxPodKom, MojTabPodelba, "p-pod_kom")

        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)
        ZavrsiGroup(390)

        NovGroup(grboxPodArt, MojTabPodelba, "p-pod_art")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)
        ZavrsiGroup(390)

        'paralelni bazi
        NovTabEden("p-par_baza", MojTabParalBaza, MojTabCel)
        NovContainer(MojTabParalBaza)
        NovBezGroup()
        ' Without a previous-database name, only the list of parallel firms is offered.
        If ImeParBaza <> "" Then DodPoleMe("prazen", 15, lblchPrethBaza, chPrethBaza)

        DodPoleMe("p-par_baza", 15, lblFirParal, lstFirParal)
        ZavrsiNovBezGroup()

        DefContainer()

    End Sub

    ''' <summary>
    ''' Adds the two group buttons on their own panel, only when PrikGrKup is "D".
    ''' </summary>
    Private Sub DodajPanelGrKupArt()
        If PrikGrKup = "D" Then

            btnGrArt.Size = New Size(35, 20)
            btnGrArt.Location = New Point(5, 48)
            btnGrKup.Size = New Size(35, 20)
            btnGrKup.Location = New Point(4, 5)

            With pnlGrArtKup
                .Size = New Size(130, 90)
                .Location = New Point(210, 440)
                .Controls.AddRange(New System.Windows.Forms.Control() {btnGrArt, btnGrKup})
                ' DrugoLoad later replaces this colour and resizes both buttons to 110 by 40.
                .BackColor = Color.FromArgb((CType(214, Byte)), (CType(214, Byte)), (CType(231, Byte)))
            End With
            Me.Controls.AddRange(New System.Windows.Forms.Control() {pnlGrArtKup})
        End If

    End Sub


    ''' <summary>
    ''' Runs after the layout is built: locks or defaults the org unit, sets captions and defaults,
    ''' fills the lists, applies privileges and builds the parallel-database list.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtOrgEd
        ' A non-empty restriction forces the org unit and makes the org-unit and org-unit-group
        ' fields read-only.
        If Zemi.OgraniciSamoNaOrgedIzv <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = True
            txtGOrgEd.ReadOnly = True
        Else
            txtOrgEd.Text = Konv.ObjVoStr(TekParam.DefOrg)
        End If
        optSoDDV.Text = resTek.GetStrRob("mp-So_danok")
        optBezDDV.Text = resTek.GetStrRob("p-bez_ddv")
        optBezRab.Text = resTek.GetStrRob("p-bez_rab")
        optNPS.Text = resTek.GetStrRob("p-nps")
        chSite.Text = resTek.GetStrRob("p-check")
        ' txtOd starts at the first date of the current year; txtDo keeps its own default.
        txtOd.Value = DatVre.PrvDatumGod(Now)
        rbVred.Checked = True
        optSoDDV.Checked = True
        rbVred.Text = resTek.GetStrRob("sto")
        rbKomint.Text = resTek.GetStrRob("komint")
        lstOrgEd.Height = 60
        lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("OrgEd")
        lstGradovi.Height = 60
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")
        optTipKup.Text = resTek.GetStrRob("p-tip_kup")
        optTipKup.Checked = True
        chDijagram.Text = resTek.GetStrRob("p-dijagram")
        ' Split is pre-checked only for one configured firm.
        If KojaFirma = "WELBEVIO" Then
            chRazbij.CheckState = CheckState.Checked
        End If
        chRazbij.Text = resTek.GetStrRob("p-razbij")
        chDatVnes.Left = txtDo.Left - 0
        chDatVnes.Text = resTek.GetStrRob("p-po_datvnes")

        UnvFunkcii.PostaviDefSifBrand(txtBrandOd)
        txtIstTek.Text = "I"
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")

        chPrikGrad.Text = resTek.GetStrRob("p-prik") & " " & resTek.GetStrRob("p-grad")
        ' The quantity/brand group starts hidden and 180 higher; chPrikGrad_CheckedChanged shows
        ' it.
        grboxOpt.Top -= 180
        optKolic.Checked = True
        grboxOpt.Visible = False
        chKomStr.Text = resTek.GetStrRob("p-komint_strana")
        ' Checking chKomStr fires its handler, which clears chPrikGrad, so the form starts with
        ' client side on and town display off.
        chKomStr.Checked = True
        lstPodr.Height += 5

        ' Both calls need the fields created by NacrtajEkran. PostaviPrivFilt must run before the
        ' report can be shown, so privilege filters are in place.
        PopolniListi()
        PostaviPrivFilt()
        btnGrKup.Text = resTek.GetStrRob("p-gr_Diviz")
        btnGrKup.Height = 40
        btnGrKup.Width = 110

        btnGrArt.Text = resTek.GetStrRob("m-grart")
        btnGrArt.Height = 40
        btnGrArt.Width = 110

        pnlGrArtKup.BackColor = Color.FromArgb((CType(204, Byte)), (CType(232, Byte)), (CType(214, Byte)))


        chPrethBaza.Text = resTek.GetStrRob("p-preth_baza")
        ' Fills the four arrays; when BaziParal stays Nothing, the whole parallel-database setup
        ' below is skipped.
        UnvFunkcii.DajFirParal(BaziParal, FirmiParal, DaliKup, DaliArt)


        Dim k As Integer        'Brojac
        Dim ima_bbaza As Boolean

        Dim imabazi As Boolean = ((BaziParal Is Nothing) = False)
        If imabazi Then
            ima_bbaza = False

            MojTabParalBaza.Visible = True

            lstFirParal.Height = 80
            Dim Arr As New System.Collections.ArrayList
            lstFirParal.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)

            ' Only entries where both flags are "D" are listed. For example, DaliKup {"D","D"} and
            ' DaliArt {"D","N"} list only FirmiParal(0), with BaziParal(0) as its code.
            For k = 0 To UBound(BaziParal)
                With Arr
                    If DaliKup(k) = "D" AndAlso DaliArt(k) = "D" Then
                        .Add(New ArrListBox(FirmiParal(k), BaziParal(k)))
                        ima_bbaza = True
                    End If

                End With
            Next

            ' The list is bound only when at least one entry qualified; otherwise it is left
            ' unbound.
            If ima_bbaza = True Then
                With lstFirParal
                    .DataSource = Arr
                    .DisplayMember = "getIme"
                    .ValueMember = "getKod"
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both rows carry empty codes; IzvrsiPrikaz reads only SelectedIndex, where 0 means by code
    ''' and 1 means by name.
    ''' </summary>
    Private Sub PopolniListi()

        Dim LIPodr As New System.Collections.ArrayList
        lstPodr.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)

        With LIPodr
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-azbucen"), ""))
        End With
        With lstPodr
            .DataSource = LIPodr
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    ''' <summary>
    ''' Returns focus to the org-unit field after confirmation.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    ''' <summary>
    ''' Turns every control into the arguments of ProdObjMes. Unset options keep the defaults
    ''' declared below: Da for client side and quantity, Ne for town display and previous database,
    ''' "D" for split mode and ordering by code.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim DatOd As String
        Dim DatDo As String
        Dim GrupaOd As String
        Dim GrupaDo As String
        Dim KojiData As String
        Dim OrgEd As String
        Dim GrupaOrgEd As String
        Dim KojaCena As KojaCena
        Dim NazivFirma, KojiPoraka As String

        Dim PrikazCeniGrad As String = ""
        Dim RarzbijPoDatVnes As String = "D"


        Dim Komstr As DaNe = DaNe.Da
        Dim Razbij As DaNe
        Dim Akoendata As DaNe = DaNe.Ne
        Dim ParBaza As DaNe = DaNe.Ne


        Dim RedPodr As PodreduvanjeKomerc = PodreduvanjeKomerc.PoSifra
        ' Checked parallel databases with quotes stripped. For example, a returned 'A','B' becomes
        ' A,B here and A,B, after the comma is added below.
        Dim ParBazi As String = Konv.ObjVoStr(Replace(lstFirParal.DajCekiraniSoNavodnici, "'", "", 1))
        Dim Manj As DaNe = DaNe.Da
        Dim GrOrgObj As BazaGrOrg

        Dim GreskiZaPostapkata2 As Greski

        ' Precedence: a single org unit first, then an org-unit group resolved through BazaGrOrg,
        ' then the items checked in lstOrgEd.
        If txtOrgEd.Text.Trim <> "" Then
            OrgEd = txtOrgEd.Text.Trim
            GrupaOrgEd = ""
        ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then


            GrOrgObj = New BazaGrOrg
            ' GrupaOrgEd takes the group's org units only when Podigni returns True; NazivFirma is
            ' built only in this branch.
            If GrOrgObj.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, GreskiZaPostapkata2) = True Then
                GrupaOrgEd = GrOrgObj.DajNizaOrgEd
            End If
            NazivFirma = txtGOrgEd.Text.Trim & " " & lblGImeOrgEd.Text.Trim
            OrgEd = ""
        Else
            OrgEd = ""
            GrupaOrgEd = lstOrgEd.DajCekirani
        End If



        ' With tax maps to Krajna, without tax to SoRabat, without discount to Osnovna, and NPS to
        ' DeviznaNPS.
        If optSoDDV.Checked = True Then
            KojaCena = KojaCena.Krajna
        ElseIf optBezDDV.Checked = True Then
            KojaCena = KojaCena.SoRabat
        ElseIf optBezRab.Checked = True Then
            KojaCena = KojaCena.Osnovna
        ElseIf optNPS.Checked = True Then
            KojaCena = KojaCena.DeviznaNPS
        End If


        ' With chSite checked, both dates go as empty strings instead of the picker values.
        If Not chSite.Checked Then
            DatOd = Convert.ToString(txtOd.Value)
            DatDo = Convert.ToString(txtDo.Value)
        Else
            DatOd = ""
            DatDo = ""
        End If

        ' The radios re-decide the client mode here as the handlers do, so the report follows the
        ' current choice.
        If sKojIzv <> "ObjPoMes" Then
            If rbKomint.Checked = True Then
                sKojIzv = "ProdPoMes"
            ElseIf rbVred.Checked = True Then
                sKojIzv = "AktKlienti"
            End If
            PrikazCeniGrad = lstGradovi.DajCekirani()
        End If


        ' The single brand field becomes both bounds; "12" gives GrupaOd = GrupaDo = "12".
        If txtBrandOd.Text.Trim <> "" Then
            GrupaOd = txtBrandOd.Text.Trim
            GrupaDo = txtBrandOd.Text.Trim
        Else
            GrupaOd = ""
            GrupaDo = ""
        End If

        ' optTipKup is checked in DrugoLoad, so in object mode, where these radios are not drawn,
        ' KojiData is "Gtipkup".
        If optTipKup.Checked = True Then
            KojiData = "Gtipkup"
        ElseIf optPod1.Checked Then
            KojiData = "KDrugo1"
        ElseIf optPod2.Checked = True Then
            KojiData = "KDrugo2"
        ElseIf optPod3.Checked = True Then
            KojiData = "KDrugo3"
        ElseIf optPod4.Checked = True Then
            KojiData = "KDrugo4"

        ElseIf optPod5.Checked = True Then
            KojiData = "KDrugo5"
        End If

        If chDijagram.CheckState = CheckState.Checked Then
            KojiPoraka = "D"
        Else
            KojiPoraka = "N"
        End If

        If chRazbij.CheckState = CheckState.Checked Then
            Razbij = DaNe.Da
        Else
            Razbij = DaNe.Ne
        End If

        ' Split mode defaults to "D" and becomes "V" when entry-date splitting is checked.
        If chDatVnes.Checked = True Then
            RarzbijPoDatVnes = "V"
        End If

        If chPrikGrad.Checked Then
            Akoendata = DaNe.Da
        End If

        ' Manj becomes Ne only when the brand option is chosen instead of quantity.
        If optBKolic.Checked Then
            Manj = DaNe.Ne
        End If

        If Not chKomStr.Checked Then
            Komstr = DaNe.Ne
        End If
        ' Index 1 is the second row added in PopolniListi, ordering by name.
        If lstPodr.SelectedIndex = 1 Then
            RedPodr = PodreduvanjeKomerc.PoIme
        End If

        ' A non-empty list gets a trailing comma, as shown in the ParBazi example above.
        If ParBazi.Trim <> "" Then ParBazi = ParBazi & ","

        If chPrethBaza.Checked = True Then
            ParBaza = DaNe.Da
        End If
        ' Arguments are positional, so their order must match ProdObjMes exactly.
        IzvKomerc.ProdObjMes(KadeIzv, OrgEd, GrupaOrgEd, DatOd, DatDo, GrupaOd, GrupaDo, txtSifraOd.Text, txtKomDo.Text, KojaCena, txtKom.Text, txtGr.Text, txtPodg.Text, txtLok.Text.Trim, sKojIzv, txtPod1.Text, txtPod2.Text, txtTipKup.Text, KojiData, KojiPoraka, NazivFirma, Razbij, PrikazCeniGrad, RarzbijPoDatVnes, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtPat.Text, txtIstTek.Text, txtArtOd.Text, txtArtDo.Text, Akoendata, Manj, Komstr, RedPodr, txtPod6.Text, txtPod7.Text, txtDrugo6.Text, txtDrugo7.Text, GrKupObj, GrArt, ParBaza, ParBazi)
    End Sub

    ''' <summary>
    ''' This handler and rbKomint_CheckedChanged both fire on a switch and reach the same result;
    ''' the price group is visible only in AktKlienti.
    ''' </summary>
    Private Sub rbVred_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbVred.CheckedChanged
        If sKojIzv <> "ObjPoMes" Then
            If rbVred.Checked = True Then
                sKojIzv = "AktKlienti"
                grboxKoiCeni.Visible = True
            Else
                sKojIzv = "ProdPoMes"
                grboxKoiCeni.Visible = False
            End If
        End If
    End Sub

    Private Sub rbKomint_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbKomint.CheckedChanged
        If sKojIzv <> "ObjPoMes" Then
            If rbKomint.Checked = True Then
                sKojIzv = "ProdPoMes"
                grboxKoiCeni.Visible = False
            Else
                sKojIzv = "AktKlienti"
                grboxKoiCeni.Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Town display and client side exclude each other: checking town shows the quantity/brand
    ''' group, clears chKomStr and hides the ordering list.
    ''' </summary>
    Private Sub chPrikGrad_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikGrad.CheckedChanged
        If chPrikGrad.Checked = True Then
            grboxOpt.Visible = True
            chKomStr.Checked = False
            lblPodr.Visible = False
            lstPodr.Visible = False

        Else
            grboxOpt.Visible = False
            lblPodr.Visible = True
            lstPodr.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' The converse of chPrikGrad_CheckedChanged; unchecking leaves chPrikGrad as it is.
    ''' </summary>
    Private Sub chKomStr_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chKomStr.CheckedChanged
        If chKomStr.Checked = True Then
            chPrikGrad.Checked = False

        End If
    End Sub

    ''' <summary>
    ''' Names the privilege filter of each division and account field first, so RazresiPrivil sees
    ''' them when it processes the form.
    ''' </summary>
    Private Sub PostaviPrivFilt()  'Akcii so PRIVILEGII

        'Priv. Items
        txtDrugo1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt1
        txtDrugo2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt2
        txtDrugo3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt3
        txtDrugo4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt4
        txtDrugo5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt5
        txtDrugo6.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt6
        txtDrugo7.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt7

        txtPod1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup1
        txtPod2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup2
        txtPod3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup3
        txtPod4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup4
        txtPod5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup5
        txtPod6.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup6
        txtPod7.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup7
        txtKom.PrivFiltIme = PrivFilt.IminjaPrivil.Kto

        cPrivFilt = New PrivFilt
        cPrivFilt.RazresiPrivil(Me, AktMoznost)

    End Sub

    ''' <summary>
    ''' Must be set before NacrtajEkran runs, since the layout branches read it; rbVred, rbKomint
    ''' and IzvrsiPrikaz may change it afterwards in client modes.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property


    Private Sub btnGrKup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGrKup.Click
        wPopUpKomint.Aktiviraj()
    End Sub

    ''' <summary>
    ''' Takes the popup's GrKup property, not the event argument.
    ''' </summary>
    Private Sub wPopUpKomint_VratiPodatoci(ByVal Grkup As String) Handles wPopUpKomint.VratiPodatoci
        GrKupObj = wPopUpKomint.GrKup
    End Sub

    Private Sub btnGrArt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGrArt.Click
        wPopUpArt.Aktiviraj()
    End Sub

    Private Sub wPopUpArt_VratiPodatoci(ByVal Grkup As String) Handles wPopUpArt.VratiPodatoci
        GrArt = wPopUpArt.GrArt
    End Sub

    ''' <summary>
    ''' Previous database and parallel firms exclude each other: checking this clears and hides the
    ''' list.
    ''' </summary>
    Private Sub chPrethBaza_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrethBaza.CheckedChanged
        If chPrethBaza.Checked = True Then
            lstFirParal.Decekiraj()
            lblFirParal.Visible = False
            lstFirParal.Visible = False

        Else
            lblFirParal.Visible = True
            lstFirParal.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Once any firm is checked, the previous-database box is cleared and hidden; it reappears when
    ''' none is checked.
    ''' </summary>
    Private Sub lstFirParal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstFirParal.Validated
        If lstFirParal.DaliECekirano Then
            chPrethBaza.Checked = False
            chPrethBaza.Visible = False
        Else
            chPrethBaza.Visible = True
        End If

    End Sub


    ''' <summary>
    ''' Saves the checked positions so MojTabParalBaza_Paint can re-check them on return.
    ''' </summary>
    Private Sub MojTabParalBaza_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MojTabParalBaza.Leave
        Dim Brojach As Integer
        Brojach = lstFirParal.KolkuImaCekirani()
        KoiPrik = ""
        If Brojach > 0 Then
            KoiPrik = Konv.ObjVoStr(DajCekirani2Bazi(lstFirParal))


        End If
    End Sub
    ''' <summary>
    ''' Called only when at least one item is checked, so Rezultat always has a trailing comma to
    ''' strip.
    ''' </summary>
    Private Shared Function DajCekirani2Bazi(ByVal lst As OpstChkListBox) As String
        Dim Proverka As Boolean
        Dim Pomx As Integer
        Dim Rezultat As String
        Rezultat = ""
        For Pomx = 0 To lst.Items.Count - 1
            Proverka = lst.GetItemChecked(Pomx)

            If Proverka = True Then
                ' Selecting the item makes SelectedIndex report a position, and leaves the last
                ' checked item selected.
                lst.SetSelected(Pomx, True)
                Rezultat = Rezultat & Convert.ToString(lst.SelectedIndex) & ","
            End If
        Next Pomx
        ' Removes the trailing comma: "0,2," becomes "0,2".
        Return Mid$(Rezultat, 1, Len(Rezultat) - 1)
    End Function


    Private Sub MojTabParalBaza_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MojTabParalBaza.Paint
        Dim Poz As Integer
        Dim Kolk As Integer
        ' Re-checks, on the first repaint after returning, the positions saved at the last Leave of the tab. The saved
        ' values are list positions, so they only match while lstFirParal keeps the same items in
        ' the same order.
        If KoiPrik.Trim <> "" Then
            Dim Lista() As String = Split(KoiPrik, ",")
            Kolk = UBound(Lista)
            For Poz = 0 To Kolk
                lstFirParal.SetItemChecked(Konv.ObjVoInt(Lista(Poz)), True)
            Next
            ' Clearing stops later repaints from re-checking items the user has since unchecked.
            KoiPrik = ""
        End If

    End Sub

End Class
