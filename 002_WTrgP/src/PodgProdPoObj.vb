' Builds and runs a parameter form for a sales report that has two modes, picked by KojIzv: "Obj"
' and any other value. NacrtajEkran lays out the controls and DrugoLoad fills in defaults; both
' branch on sKojIzv, so KojIzv has to be set before either runs. IzvrsiPrikaz turns the form's
' selections into strings, flags and a KojaCena value. It then passes them to ProdPoObj in "Obj"
' mode or to ProdPoObjBrojn otherwise.
Option Strict Off
Option Explicit On

Partial Public Class PodgProdPoObj
    Inherits WTrgP.PodgOpst

	''' <summary>
	''' Both values are read from TekParam once, when the instance is created. PoNetoCeni = "D"
	''' makes the net-price radio the default choice.
	''' </summary>
	Private KojaFirma As String = TekParam.KojaFirma
	Private PoNetoCeni As String = TekParam.PoNetoCeni

    ''' <summary>
    ''' Mode switch backing KojIzv; only the exact value "Obj" selects the first mode.
    ''' </summary>
    Private sKojIzv As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

#Region " Var i Prop "
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property
#End Region
#Region " Metodi "
    Protected Overrides Function ImeIzvestaj() As String
        Return "PRODA@BA PO OBJEKTI"
    End Function

    ''' <summary>
    ''' Controls are added in the order they appear, and each NovGroup/NovGroupRadio/NovBezGroup is
    ''' closed by its matching Zavrsi call before the next group opens.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.1F)
        DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleMe("datum", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 9, lblch, chSite)
        DodPoleMeDesnoTxt(1, 9, lblch, chDatVnes)
        ZavrsiNovBezGroup()
        NovGroup(grboxArtikl, "p-art")
        DodPoleOpis("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
        DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)

        DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrand, txtBrandOd, lblImeBrand, 10)
        ZavrsiGroup(390)
        NovGroupRadio(grboxKoiCeni, pnlLev, "meni-cena")
        DodPoleRadio("mp-So_danok", optSoDDV)
        DodPoleRadio("p-bez_ddv", optBezDDV)
        DodPoleRadio("p-bez_rab", optBezRab)
        DodPoleRadio("p-nps", optNPS)
        ZavrsiGroupRadio(190)
        ' This default matches the fallback in IzvrsiPrikaz, where an unchecked optBezDDV leaves
        ' KC at Krajna.
        If PoNetoCeni = "D" Then
            optBezDDV.Checked = True
        Else
            optSoDDV.Checked = True
        End If
        ' "Obj" mode offers tezina and kolicina; the other mode offers kolicina and sto, which
        ' IzvrsiPrikaz reads as bKolVred.
        If sKojIzv = "Obj" Then
            NovGroupRadio(grboxPrikazi, pnlLev, "p-prik")
            DodPoleRadio("tezina", optTezina)
            DodPoleRadio("p-kolicina", optKolicVredn)
            ZavrsiGroupRadio(190)
        Else
            NovGroupRadio(grboxPrikazi, pnlLev, "p-prik")
            DodPoleRadio("p-kolicina", optKolicVredn)
            DodPoleRadio("sto", optVredn)
            ZavrsiGroupRadio(190)
        End If
        NovContainer(pnlDesen)
        NovGroup(grboxOrgEd, "prazen")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPole("p-po_izbor", 10, lblLstOE, lstOrgEd)
        NadoluTekMe(1)
        ZavrsiGroup(390)
        NovGroup(grboxPodArt, pnlDesen, "p-pod_art")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        ZavrsiGroup(390)
        ' This group only appears outside "Obj" mode, which matches ProdPoObjBrojn being the only
        ' call that receives the txtPod values.
        If sKojIzv <> "Obj" Then
            NovGroup(grboxPodKom, pnlDesen, "p-pod_kom")
            DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
            ZavrsiGroup(390)
        End If
        NovBezGroup()
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleMe("prazen", 15, lblRazbij, chRazbij)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
        ZavrsiNovBezGroup()


        DefContainer()
    End Sub

    ''' <summary>
    ''' Runs after the layout is built and sets defaults that depend on KojaFirma, sKojIzv and
    ''' resource strings.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtKom
        chSite.Text = resTek.GetStrRob("p-check")
        ' Only the start date gets a default, taken from PrvDatumGod(Now); txtDo keeps its initial
        ' value.
        txtOd.Value = PrvDatumGod(Now)
        lstOrgEd.Height = 60 : lstOrgEd.Width = 200 : lstOrgEd.PopolniLista("OrgEd")
        lstGradovi.Height = 60 : lstGradovi.Width = 200 : lstGradovi.PopolniLista("Grad")
        ' Only this one KojaFirma value starts with chRazbij checked; all others keep the designer
        ' state.
        If KojaFirma = "WELBEVIO" Then chRazbij.CheckState = CheckState.Checked
        chRazbij.Text = resTek.GetStrRob("p-razbij")
        chDatVnes.Left = txtDo.Left
        chDatVnes.Text = resTek.GetStrRob("p-po_datvnes")
        PostaviDefSifBrand(txtBrandOd)
        ' In "Obj" mode the kolicina label gets "/" plus the "sto" text, and tezina is
        ' preselected, so bVredn stays Da unless the user switches.
        If sKojIzv = "Obj" Then
            optKolicVredn.Text &= "/" & resTek.GetStrRob("sto")
            optTezina.Checked = True
        Else
            optKolicVredn.Checked = True
        End If
        ' Places the display group 10 px to the right of the price group, on the same top edge.
        grboxPrikazi.Top = grboxKoiCeni.Top
        grboxPrikazi.Left = grboxKoiCeni.Left + grboxKoiCeni.Width + 10

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtKom
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9F)
    End Function
    ''' <summary>
    ''' The initial values below are what gets sent when no matching control is checked: KC Krajna,
    ''' bVredn Da, bKolVred "A", sDatVoPod "D".
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim PredNum As Boolean = True
        Dim sDoDat As String
        Dim sOdDat As String
        Dim sGrOrgEd As String = ""
        Dim sOrgEd As String = ""
        Dim sNizaOrgEd As String
        Dim sGradovi As String
        Dim sDatVoPod As String
        Dim bVredn As DaNe
        Dim bRazbij As DaNe = DaNe.Da
        Dim KC As KojaCena
        Dim bKolVred As String

        sNizaOrgEd = ""
        sGradovi = ""
        sDatVoPod = "D"
        bVredn = DaNe.Da
        KC = KojaCena.Krajna
        bKolVred = "A"

        ' Price choice maps as optBezDDV→SoRabat, optBezRab→Osnovna, optNPS→DeviznaNPS, and
        ' optSoDDV or nothing→Krajna.
        If optBezDDV.Checked = PredNum Then
            KC = KojaCena.SoRabat
        ElseIf optBezRab.Checked = PredNum Then
            KC = KojaCena.Osnovna
        ElseIf optNPS.Checked = PredNum Then
            KC = KojaCena.DeviznaNPS
        End If
        If optKolicVredn.Checked = PredNum Then bVredn = DaNe.Ne
        ' Org-unit filter precedence: a single txtOrgEd wins; otherwise a group code is expanded
        ' through BazaGrOrg; otherwise the checked items of lstOrgEd are used.
        If txtOrgEd.Text.Trim <> "" Then
            sOrgEd = txtOrgEd.Text.Trim : sNizaOrgEd = ""
        ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
            Dim p As New BazaGrOrg
            With p
                ' If Podigni does not succeed, sNizaOrgEd stays "" but sGrOrgEd is still filled
                ' below.
                If .Podigni(txtGOrgEd.Text) = PredNum Then
                    sNizaOrgEd = .DajNizaOrgEd
                End If
            End With
            ' Code and name are joined with a space, e.g. "05" and "Centar" give "05 Centar".
            sGrOrgEd = txtGOrgEd.Text.Trim & " " & lblGImeOrgEd.Text.Trim
            sOrgEd = ""
        Else
            sOrgEd = "" : sNizaOrgEd = lstOrgEd.DajCekirani()
        End If
        ' With chSite checked, both dates go out as empty strings instead of the txtOd/txtDo
        ' range.
        If chSite.Checked = False Then
            sOdDat = Konv.ObjVoStr(txtOd.Value)
            sDoDat = Konv.ObjVoStr(txtDo.Value)

        Else
            sOdDat = "" : sDoDat = ""
        End If
        sGradovi = lstGradovi.DajCekirani()
        ' Only a fully unchecked box sets Ne; an indeterminate state still counts as Da.
        If chRazbij.CheckState = CheckState.Unchecked Then bRazbij = DaNe.Ne
        If chDatVnes.Checked = PredNum Then sDatVoPod = "V"
        If optVredn.Checked = PredNum Then bKolVred = "V"
        ' Only "Obj" mode requires a komint; with it blank, a message is shown and nothing is run.
        If sKojIzv = "Obj" Then
            If txtKom.Text.Trim = "" Then
                Msg.Por("VnKomint") : Exit Sub
            End If
            ' This call takes sGrOrgEd and bVredn, while ProdPoObjBrojn instead takes txtTipKup,
            ' the five txtPod filters and bKolVred.
            ProdPoObj(KadeIzv, sOrgEd, sGrOrgEd, sNizaOrgEd, sOdDat, sDoDat, txtArtOd.Text, txtArtDo.Text, txtBrandOd.Text, txtKom.Text, txtGr.Text, txtPodg.Text, _
           txtLok.Text, bRazbij, sGradovi, sDatVoPod, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, bVredn, KC)
        Else
            ProdPoObjBrojn(KadeIzv, sOrgEd, sNizaOrgEd, sOdDat, sDoDat, txtArtOd.Text, txtArtDo.Text, txtBrandOd.Text, txtKom.Text, txtGr.Text, txtPodg.Text, _
            txtLok.Text, bRazbij, sGradovi, sDatVoPod, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtTipKup.Text, _
            txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, KC, bKolVred)
        End If

    End Sub

#End Region
End Class
