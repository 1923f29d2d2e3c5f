' Collects the filters for a daily distributor report and hands them to IzvKomerc.DnIzvDistr.
' NacrtajEkran lays out three tabs and a right-hand panel of checked lists. DrugoLoad then sets
' captions, default dates and list contents, repositioning controls that NacrtajEkran created, so
' it depends on drawing having run first. IzvrsiPrikaz reads every control into strings and passes
' them all in one positional call. The three Validated handlers keep the organisational-unit
' choice exclusive: a single unit code, a group code, or checked list entries.
Option Explicit On 
Option Strict On

Imports VB = Microsoft.VisualBasic

Partial Public Class PodgDnIzvDistrib
    Inherits PodgOpst

#Region " Windows Form Designer generated code "

    'This call is required by the Windows Form Designer.
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub

#End Region

    ''' <summary>
    ''' Both values are read from TekParam once, when the form is constructed, so later changes to
    ''' TekParam are not seen by this instance.
    ''' </summary>
    Private StoricMaxSifArt As String = TekParam.StoricMaxSifArt.Trim
    Private KojaFirma As String = TekParam.KojaFirma.Trim

    Protected Overrides Function ImeIzvestaj() As String
        Return "DNEVEN IZVE[TAJ ZA DISTRIBUTERI"
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovTabCelAnchorGore(MojTabCel, 410)

        '-----------------------------------------------------------------------------
        '                         OSNOVEN      TAB
        '-----------------------------------------------------------------------------
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)

        ' The basic tab stacks two groups of equal width 390 above a narrower radio group.
        NovContainer(MojTabOsnoven)
        NovGroup(grboxOrgEd, MojTabOsnoven, "prazen")
        ' These are the three alternative ways to pick organisational units; the Validated
        ' handlers below clear the other two whenever one is filled in.
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPole("p-OE", 10, lblLstOE, lstOrgEd)
        NadoluTekMe(1)
        ZavrsiGroup(390)

        NovGroup(grboxSelect, MojTabOsnoven, "prazen")
        DodPole("m-datdok", 8, lblOd, txtOd)
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)
        DodPole("prazen", 9, lblch, chSite)
        DodPoleDesnoTxt(1, 9, lblch, chDatVnes)

        DodPole("meni-komint", 6, lblSifra, txtSifraOd)
        DodPoleDesnoTxt(1, 6, lblSifra, txtSifraDo)

        DodPole("prazen", 30, lblImeSifraOd, lblImeSifraOd)

        ZavrsiGroup(390)
        ' optKup starts checked; IzvrsiPrikaz maps optObj to KomintObjekt.Objekt and anything else
        ' to KomintObjekt.Komintent.
        NovGroupRadio(grboxKupObj, MojTabOsnoven, "prazen")
        DodPoleRadio("qwe", optKup)
        DodPoleRadio("qwe", optObj)
        optKup.Checked = True
        ZavrsiGroupRadio(190)

        '-----------------------------------------------------------------------------
        '                         PODELBA      TAB
        '-----------------------------------------------------------------------------
        NovTabEden("podelba", MojTabPodelba, MojTabCel)

        NovContainer(MojTabPodelba)
        NovGroup(grboxPodKom, MojTabPodelba, "p-pod_kom")
        ' Captions come from AltIm.NajdiOpcImeMaska instead of fixed keys; the five boxes become
        ' the txtPod1 to txtPod5 arguments of DnIzvDistr, in this order.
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

        '-----------------------------------------------------------------------------
        '                         DRUG FILTER       TAB
        '-----------------------------------------------------------------------------
        NovTabEden("p-dr_filtri", MojTabVtor, MojTabCel)

        NovContainer(MojTabVtor)
        NovBezGroup()

        DodPoleMe("p-sif_art", 6, lblArt, txtArtOd)
        DodPoleMeDesnoTxt(1, 6, lblArt, txtArtDo)
        DodPoleMe("prazen", 30, lblImeArt, lblImeArt)

        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        DodPoleMe("Lokacija", 10, lblLok, txtLok)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
        DodPoleOpisMe("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)

        ZavrsiNovBezGroup()

        ' The right panel holds three checked lists whose selections IzvrsiPrikaz reads with
        ' DajCekiraniPoNovo.
        NovContainer(pnlDesen)
        NovBezGroup()

        NadoluTekMe(0.01)
        DodPoleMe("meni-TD", 10, lblTipDok, lstTipDok)
        NadoluTekMe(1.2)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
        NadoluTekMe(1.2)
        DodPoleMe("m-region", 12, lblReg, lstReg)
        NadoluTekMe(1.2)
        ZavrsiNovBezGroup()
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtOrgEd

        optKup.Text = resTek.GetStrRob("m-kupuvac")
        optObj.Text = resTek.GetStrRob("m-obj")
        chSite.Text = resTek.GetStrRob("p-check")

        ' Every other firm gets a start date computed from Now. The one listed firm keeps txtOd as
        ' is and instead starts in entry-date mode, which IzvrsiPrikaz turns into IzborDat "V".
        If KojaFirma <> "CALNOREL" Then
            txtOd.Value = DatVre.PrvDatumGod(Now)
        Else
            chDatVnes.Checked = True
        End If

        ' The name labels are aligned under their code labels so each description sits beneath the
        ' code it belongs to.
        lblImeArt.Left = lblArt.Left
        lstOrgEd.Height = 60
        lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("OrgEd")

        lstGradovi.Height = 60
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")

        lblImeSifraOd.Left = lblSifra.Left

        ' A non-empty stored maximum becomes the default upper article bound; an empty one leaves
        ' txtArtDo untouched.
        If StoricMaxSifArt <> "" Then
            txtArtDo.Text = StoricMaxSifArt
        End If

        lstReg.Height = 60
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")

        ' The entry-date checkbox is placed under the upper date field, beside chSite.
        chDatVnes.Left = txtDo.Left
        chDatVnes.Text = resTek.GetStrRob("p-po_datvnes")

        lstTipDok.Height = 60
        lstTipDok.Width = 200
        lstTipDok.PopolniLista("TipDok")

        UnvFunkcii.PostaviDefSifBrand(txtBrandOd)
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' Builds a two-entry list bound through getIme for display and getKod for value; both entries
    ''' carry an empty code.
    ''' </summary>
    Private Sub PopolniListi()
        Dim Podr As New ArrayList

        lstPodr.Font = New Font(TekProm.fontTekNum, 9)

        With Podr
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-azbucen"), ""))
        End With

        With lstPodr
            .DataSource = Podr
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With

    End Sub

    ''' <summary>
    ''' Gathers all filter values and makes one report call. Unfilled optional strings stay Nothing
    ''' or "" depending on how they were declared.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()

        Dim DrBrand As String
        Dim DatVnesOd As String = "", DatVnesDo As String = "", Opis As String
        Dim OrgEdStr, GrOrgStrr As String
        Dim Objekt As KomintObjekt
        Dim GrSor As String
        ' Ordering is fixed here at PoSifra; no control on the form changes it.
        Dim PorParam As PodreduvanjeKomerc = PodreduvanjeKomerc.PoSifra
        Dim PodredGradovi As String
        Dim Tip As String = txtTipKup.Text.Trim
        Dim PodRegioni As String
        Dim IzborDat As String
        Dim TipDok As String
        Dim Greska As Greski

        PodredGradovi = lstGradovi.DajCekiraniPoNovo

        PodRegioni = lstReg.DajCekiraniPoNovo
        TipDok = lstTipDok.DajCekiraniPoNovo
        ' "D" is the default date mode; it switches to "V" only when chDatVnes is checked.
        IzborDat = "D"

        ' Precedence: a single unit code wins, then a group code, then checked list entries.
        ' Example: txtOrgEd "12" gives OrgEdStr "12" and GrOrgStrr "". Only a group code "5" gives
        ' OrgEdStr "" and GrOrgStrr from the loaded group's unit list.
        If txtOrgEd.Text.Trim <> "" Then
            OrgEdStr = txtOrgEd.Text.Trim
            GrOrgStrr = ""
        ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
            Dim proc As New BazaGrOrg

            ' If Podigni returns False, GrOrgStrr is never assigned and stays Nothing.
            If proc.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Greska) Then
                GrOrgStrr = proc.DajNizaOrgEd
            End If

            Opis = txtGOrgEd.Text.Trim & " " & lblGOrgEd.Text.Trim
            OrgEdStr = ""
        Else
            OrgEdStr = ""
            GrOrgStrr = lstOrgEd.DajCekiraniPoNovo
        End If

        If txtGOrgEd.Text.Trim <> "" Then
            DrBrand = (txtGOrgEd.Text.Trim)
        End If

        If optObj.Checked Then
            Objekt = KomintObjekt.Objekt
        Else
            Objekt = KomintObjekt.Komintent
        End If
        ' With chSite checked, both date strings stay "", so no date range is passed. Otherwise
        ' the DateTimePicker values are converted to strings.
        If chSite.Checked = False Then
            DatVnesOd = Convert.ToString(txtOd.Value)
            DatVnesDo = Convert.ToString(txtDo.Value)
        End If

        ' An empty brand box leaves GrSor as Nothing rather than "".
        If txtBrandOd.Text.Trim <> "" Then
            GrSor = txtBrandOd.Text.Trim
        End If

        If chDatVnes.Checked = True Then
            IzborDat = "V"
        End If

        ' Every argument is positional, so its order must match the DnIzvDistr parameter list
        ' exactly. KadeIzv is inherited and tells the call where to send the output.
        IzvKomerc.DnIzvDistr(KadeIzv, OrgEdStr, GrOrgStrr, DatVnesOd, DatVnesDo, txtArtOd.Text.Trim, _
                            txtArtDo.Text.Trim, txtSifraOd.Text.Trim, txtSifraDo.Text.Trim, PorParam, _
                            txtGr.Text.Trim, txtPodg.Text.Trim, txtLok.Text.Trim, Tip, Objekt, GrSor, _
                            txtPod1.Text.Trim, txtPod2.Text.Trim, txtPod3.Text, txtPod4.Text, txtPod5.Text, _
                            PodredGradovi, txtSifraTip.Text, PodRegioni, IzborDat, _
                            txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, TipDok)

    End Sub

    ''' <summary>
    ''' Typing a unit code clears the group code and unchecks the list, so IzvrsiPrikaz sees only
    ''' one source.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub

    ''' <summary>
    ''' A group code likewise clears the single unit code and the list checks.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If

    End Sub

    ''' <summary>
    ''' Checking any list entry clears both text boxes, so IzvrsiPrikaz falls through to the list
    ''' branch.
    ''' </summary>
    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        If lstOrgEd.DaliECekirano() = True Then
            txtOrgEd.Text = ""
            txtGOrgEd.Text = ""
        End If
    End Sub


End Class
