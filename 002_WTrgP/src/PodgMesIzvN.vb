' Builds and runs a parameter screen for a monthly report. NacrtajEkran lays out the filter fields
' on four tabs and a right-hand panel of checked lists. DrugoLoad fills those lists, picks the
' focused field and computes the working-day fields. IzvrsiPrikaz reads every filter and passes it
' to MesizvNes. The period runs from the first of the selected date's month to that date, and the
' organisational units come from a single code, a group code or the checked list, with the
' Validated handlers keeping only one of these filled.
Option Strict On
Imports System.Windows.Forms

Public Class PodgMesIzvN
    Inherits PodgOpst

#Region "Declaracii"
    ''' <summary>
    ''' Passed to the five txtDrugo fields. NacrtajEkran sets its ContainerControl to this form
    ''' before any field is laid out.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Split once, at construction, from the comma-separated TekParam.TipDokProd. DrugoLoad uses
    ''' these codes to pre-check the document-type list. For example, a value of "A,B" gives two
    ''' codes to check.
    ''' </summary>
    Private sTipDokProd() As String = Split(TekParam.TipDokProd, ",")
    Private PrikVredn As String = Zemi.PrikVredn

    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabTret As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabBrand As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)

    ''' <summary>
    ''' DrugoLoad branches on this value. The special-mode lock of the unit fields applies only when
    ''' it is non-empty.
    ''' </summary>
    Private MeniPC As String = Zemi.MeniOznPC

    ''' <summary>
    ''' This is the unit written into txtOrgEd when DrugoLoad locks the unit fields in the special
    ''' mode.
    ''' </summary>
    Private POrgEd As String = Zemi.POE_PC
    Private ZOrgEd As String = Zemi.ZOE_PC
    Private NOrgEd As String = Zemi.NOE_PC

    Private lblOrgEd As New Label, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)

    Private lblGOrgEd As New Label, lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

    Private lblLstOE As New Label
    Private WithEvents lstOrgEd As New OpstChkListBox()

    Private lblGradovi As New Label
    Private lstGradovi As New OpstChkListBox

    Private lblPat As New Label
    Private WithEvents lstPat As New OpstChkListBox

    Private lblTipDokProd As New Label
    Private lstTipDokProd As New OpstChkListBox

    Private lblOd As New Label, lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)


    Private lblTipKup As New Label, lblImeKup As New Label
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)

    Private lblSifraTip As New Label, lblImeSifraTip As New Label
    Private WithEvents txtSifraTip As New TugaSifra("TipKomint", 3, lblImeSifraTip, True, Nothing)

    Private lblArt As New Label, lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)

    Private lblArtDo As New Label, lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)

    Private lblKom As New Label, lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)

    Private lblGr As New Label, lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)

    Private lblPodg As New Label, lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)

    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox

    Private lblSifra As New Label, lblImeSifra As New Label, lblImeSifraOd As New Label

    Private WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeSifraOd, Nothing)
    Private WithEvents txtSifraDo As New TugaSifra("Komint", 6, lblImeSifra, Nothing)

    Private lblBrands As New Label, lblImeBrand As New Label
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)


    Private lblBrand As New Label
    Private WithEvents lstBrand As New OpstChkListBox()


    Private lblSifZbiren As New Label
    Private lblImeSifZbiren As New Label
    Private WithEvents txtSifZbiren As New TugaSifra("DrgPodel1", 4, lblImeSifZbiren, Nothing, True)

    Private lblPod1 As New Label, lblImePod1 As New Label
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)

    Private lblPod2 As New Label, lblImePod2 As New Label
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)

    Private lblPod3 As New Label, lblImePod3 As New Label
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)

    Private lblPod4 As New Label, lblImePod4 As New Label
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)

    Private lblPod5 As New Label, lblImePod5 As New Label
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)

    Private lblPatnik As New Label, lblImePat As New Label
    Private WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, Nothing, True)

    Private lblPlan As New Label, lblImePlan As New Label
    Private WithEvents txtPlan As New TugaSifra("TipNarac", 6, lblImePlan, Nothing, True)

    Private lblImeDr1 As New Label, lblImeDr2 As New Label, lblImeDr3 As New Label, _
    lblImeDr4 As New Label, lblImeDr5 As New Label
    Private lblDr1 As New Label, lblDr2 As New Label, lblDr3 As New Label, _
      lblDr4 As New Label, lblDr5 As New Label

    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)

    Private lblReg As New Label
    Private lstReg As New OpstChkListBox

    Private lblRabDenMes As New Label
    Private WithEvents txtRabDenMes As New NumTextBox("+0")
    Private lblRabDenTek As New Label
    Private WithEvents txtRabDenTek As New NumTextBox("+0")

    Private lblDob As New Label, lblImeDob As New Label
    Private WithEvents txtDob As New TugaSifra("Komint", 6, lblImeDob, Nothing)

    Private grboxSelect As New GroupBox, grboxKupObj As New GroupBox, _
        grboxKoiCeni As New GroupBox, grboxTekZal As New GroupBox, _
        grboxDesno As New GroupBox, grboxLevo As New GroupBox, grboxPrikazi As New GroupBox, _
        grboxRabat As New GroupBox, grboxPodKom As New GroupBox, grboxPodArt As New GroupBox

    ''' <summary>
    ''' Has no initial value. VB concatenation treats Nothing as an empty string, so ImeInterno
    ''' still works before KojTopList is set.
    ''' </summary>
    Private sKojTop As String
    ''' <summary>
    ''' Starts empty, so the report call in IzvrsiPrikaz runs unless KojIzv is set to "T10".
    ''' </summary>
    Private sKojIzv As String = ""
#End Region


    ''' <summary>
    ''' Passes AktMoznost to the base form together with an empty first argument and True, then
    ''' builds the designer components.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function
    Protected Overrides Function ImeInterno() As String
        ' The internal name includes the current KojTopList value. Two instances with different
        ' KojTopList values therefore get different names, and the property must be set before the
        ' form relies on this name.
        Return ImeNaUserot & sKojTop & "MesIzvN"
    End Function

    ''' <summary>
    ''' The layout calls work in sequence. NovContainer chooses the panel or tab being filled. Each
    ''' NovGroup or NovBezGroup opens a block that receives the following DodPole calls until its
    ''' matching ZavrsiGroup or ZavrsiNovBezGroup. Moving a call moves the field to a different
    ''' block or position.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        ' The tabs are created in the order of the NovTabEden calls below: basic, divisions,
        ' document types, then other filters.
        NovTabCelAnchorGore(MojTabCel, 390)

        NovTabEden("prazen", MojTabOsnoven, MojTabCel)

        NovContainer(MojTabOsnoven)

        NovGroup(grboxSelect, MojTabOsnoven, "prazen")

        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPole("p-zakl_so", 8, lblOd, txtOd)

        DodPole("meni-komint", 6, lblSifra, txtSifraOd)
        ' Places the "to" customer code on the same row as the "from" code, both under the single
        ' lblSifra caption.
        DodPoleDesnoTxt(1, 6, lblSifra, txtSifraDo)
        ' Adds the "from" customer's name label as a row of its own. DrugoLoad later aligns its
        ' Left with lblSifra.
        DodPole("prazen", 30, lblImeSifraOd, lblImeSifraOd)

        DodPoleOpis("p-br_plan", 5, lblPlan, txtPlan, lblImePlan, 10)

        ZavrsiGroup(390)

        NovBezGroup()

        ' These two numeric fields are refilled by DajRabDenovi whenever the date changes, so
        ' manual edits last only until the next date change.
        DodPoleMe("p-rabden_mes", 3, lblRabDenMes, txtRabDenMes)
        DodPoleMe("p-rabden_per", 3, lblRabDenTek, txtRabDenTek)

        ZavrsiNovBezGroup()

        NovTabEden("podelba", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)

        NovGroup(grboxPodKom, MojTabPodelba, "p-pod_kom")

        ' Some captions are looked up through AltIm.NajdiOpcImeMaska by key, while others, such as
        ' "Grupa" and "Lokacija", are passed directly.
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

        DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)

        ZavrsiNovBezGroup()


        NovTabEden("p-dr_filtri", MojTabVtor, MojTabCel)

        NovContainer(MojTabVtor)

        NovBezGroup()

        DodPoleOpisMe("m-dobavuvac", 6, lblDob, txtDob, lblImeDob, 10)

        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)

        DodPoleMe("Lokacija", 10, lblLok, txtLok)

        DodPoleOpisMe("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)

        DodPoleMe(AltIm.NajdiOpcImeMaska("p-komerc"), 16, lblPat, lstPat)

        ZavrsiNovBezGroup()


        ' The right panel sits outside the tab control, so the unit, region and city lists stay
        ' visible whichever tab is shown.
        NovContainer(pnlDesen)

        NovBezGroup()

        ' The NadoluTekMe values give the vertical placement of each of the three lists on the
        ' right panel.
        NadoluTekMe(0.01)
        DodPoleMe("p-OE", 10, lblLstOE, lstOrgEd)
        NadoluTekMe(1.2)
        DodPoleMe("m-region", 12, lblReg, lstReg)
        NadoluTekMe(2.5)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)

        ZavrsiNovBezGroup()

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()

        ' Only with a non-empty menu PC code and the special mode are the unit fields locked to
        ' POrgEd and focus moved to the date. Every other case starts on the unit code.
        If MeniPC <> "" Then
            If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
                txtOrgEd.Text = POrgEd
                txtOrgEd.Enabled = False
                txtGOrgEd.Enabled = False
                ActiveControl = txtOd
            Else
                ActiveControl = txtOrgEd
            End If
        Else
            ActiveControl = txtOrgEd
        End If

        ' The list sizes are set here, after NacrtajEkran has already placed the controls.
        lstOrgEd.Height = 60
        lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("OrgEd")

        ' lstBrand is filled but hidden together with its caption. Its checks are only ever
        ' cleared, by txtBrandOd_Validated.
        lstBrand.PopolniLista("DrgPodel")
        lstBrand.Height = 50
        lstBrand.Width = 200
        lstBrand.Visible = False
        lblBrand.Visible = False

        lstGradovi.Height = 60
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")

        ' The items must be loaded before CekirajOdLista runs, because the pre-check matches codes
        ' against items already in the list.
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokProd.CekirajOdLista(sTipDokProd)


        lstTipDokProd.Height = 150
        lstTipDokProd.Width = 200

        lstPat.Height = 100
        lstPat.Width = 200
        lstPat.PopolniLista("Patnici")

        lblImeSifraOd.Left = lblSifra.Left

        grboxPrikazi.Top = 5
        grboxPrikazi.Left = 220

        lstReg.Height = 100
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")

        ' In the special mode without a menu PC code txtOrgEd starts as "5"; a unit set to POrgEd
        ' above stays. Setting Text in code does not raise Validated, so the group field and the
        ' list are not cleared here.
        If MeniPC = "" AndAlso TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then txtOrgEd.Text = "5"

        ' Runs once at load so the working-day fields match the initial date before the user
        ' changes anything.
        DajRabDenovi()
        IminjataPostavi()

    End Sub
    Protected Overrides Sub DrugoLoadPoUserPref()
        PostaviDefSifBrand(txtBrandOd)
    End Sub
    ''' <summary>
    ''' Gives the listed input fields and the four output buttons fixed short Name values. Code that
    ''' finds these controls by Name depends on these exact strings.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtPodg.Name = "tPodg"
        txtGr.Name = "tGr"
        txtKom.Name = "tKom"
        txtLok.Name = "tLok"
        txtBrandOd.Name = "tBrandOd"
        txtTipKup.Name = "tTipKup"
        txtSifraTip.Name = "tSifraTip"
        txtSifraOd.Name = "tSifraOd"
        txtSifraDo.Name = "tSifraDo"
        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"
        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"

        btnEkran.Name = "bEkran"
        btnPreview.Name = "bPreview"
        btnPrint.Name = "bPrint"
        btnXLS.Name = "bXLS"
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function
    ''' <summary>
    ''' Puts focus back on the date field.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtOd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()

        Dim mora As Boolean = True

        Dim sDatOd As String
        Dim sDatDo As String
        Dim sGrOrg As String
        Dim celPatCek As String
        Dim sOrgEd As String

        Dim celGradCek As String

        ' Each checked list is read into a single string before the unit logic runs, and all of
        ' them are passed through unchanged.
        Dim celDokCek As String = lstTipDokProd.DajCekiraniPoNovo
        Dim celRegCek As String = lstReg.DajCekiraniPoNovo

        celPatCek = lstPat.DajCekiraniPoNovo
        celGradCek = lstGradovi.DajCekiraniPoNovo

        Dim mg As BazaGrOrg
        Dim derg As Greski
        ' Precedence for the unit filter: a single unit code wins, then a group code, then the
        ' checked list. The group code and the checked list both end up in sGrOrg, while a single
        ' code goes in sOrgEd with sGrOrg empty.
        If txtOrgEd.Text <> "" Then
            sOrgEd = txtOrgEd.Text
            sGrOrg = ""
        ElseIf txtGOrgEd.Text <> "" And txtOrgEd.Text = "" Then
            mg = New BazaGrOrg
            ' The group's units are taken only when Podigni returns True for an existing group.
            If mg.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, derg) = mora Then
                sGrOrg = mg.DajNizaOrgEd
            End If
            mg = Nothing
            sOrgEd = ""
        Else
            sOrgEd = ""
            sGrOrg = lstOrgEd.DajCekiraniPoNovo
        End If
        ' The report period starts on the first day of the selected month and ends on the selected
        ' date itself. For example, a date on the 17th gives the 1st through the 17th.
        ' Convert.ToString formats both dates with the current culture.
        sDatOd = Convert.ToString(DatVre.PrvDatumMesec(txtOd.Value))
        sDatDo = Convert.ToString(txtOd.Value)
        ' When KojIzv is "T10" nothing is produced. Otherwise MesizvNes receives 33 positional
        ' arguments, KadeIzv included. Their order has to match MesizvNes exactly: the three
        ' checked-list strings sit between the division codes 2 and 3. Only location and plan are
        ' trimmed, and the two working-day texts are converted to integers.
        If sKojIzv <> "T10" Then
            Call MesizvNes( _
                      KadeIzv, _
                      sOrgEd, _
                      sGrOrg, _
                      sDatOd, _
                      sDatDo, _
                      txtArtOd.Text, _
                      txtArtDo.Text, _
                      txtSifraOd.Text, _
                      txtSifraDo.Text, _
                      txtDob.Text, _
                      txtGr.Text, _
                      txtPodg.Text, _
                      txtLok.Text.Trim, _
                      txtTipKup.Text, _
                      txtBrandOd.Text, _
                      txtPod1.Text, _
                      txtPod2.Text, _
                      celDokCek, _
                      celPatCek, _
                      celGradCek, _
                      txtPod3.Text, _
                      txtPod4.Text, _
                      txtPod5.Text, _
                      txtSifraTip.Text, _
                      celRegCek, _
                   txtDrugo1.Text, _
                   txtDrugo2.Text, _
                   txtDrugo3.Text, _
                   txtDrugo4.Text, _
                   txtDrugo5.Text, _
                   Konv.ObjVoInt(txtRabDenMes.Text), _
                   Konv.ObjVoInt(txtRabDenTek.Text), _
                   txtPlan.Text.Trim _
                      )
        End If
    End Sub


    ''' <summary>
    ''' Leaving a filled unit code clears the group code and unchecks the list. Leaving it empty
    ''' changes nothing, so an existing group or list selection survives.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text <> "" Then
            txtGOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub

    ''' <summary>
    ''' Clearing txtOrgEd here does not raise its own Validated, so the two handlers do not trigger
    ''' each other.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text <> "" Then
            txtOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub

    ''' <summary>
    ''' If any unit is checked, both text sources are cleared. With nothing checked, the text fields
    ''' are left as they are.
    ''' </summary>
    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        Dim mora As Boolean = True
        If lstOrgEd.DaliECekirano = mora Then
            txtOrgEd.Text = ""
            txtGOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtBrandOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrandOd.Validated
        If txtBrandOd.Text <> "" Then
            lstBrand.Decekiraj()
        End If
    End Sub

    ''' <summary>
    ''' Handles both ValueChanged and Validated of the date, so the working-day counts follow every
    ''' change to it.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.Validated, txtOd.ValueChanged
        DajRabDenovi()
    End Sub

    ''' <summary>
    ''' Builds the month's last day from Date.DaysInMonth; for example, a date in a 30-day month
    ''' gives the 30th. The first count covers the 1st to that last day, and the second covers the
    ''' 1st to the selected date, both through BrRabDenovi with DaNe.Ne.
    ''' </summary>
    Private Sub DajRabDenovi()
        Dim sKrajDatum As String = Konv.ObjVoStr(Date.DaysInMonth(txtOd.Value.Year, txtOd.Value.Month))
        Dim KrajDatum As Date = New Date(txtOd.Value.Year, txtOd.Value.Month, CInt(sKrajDatum))
        txtRabDenMes.Text = Konv.ObjVoStr(BrRabDenovi(DatVre.PrvDatumMesec(txtOd.Value), KrajDatum, DaNe.Ne))
        txtRabDenTek.Text = Konv.ObjVoStr(BrRabDenovi(DatVre.PrvDatumMesec(txtOd.Value), txtOd.Value, DaNe.Ne))
    End Sub

    ''' <summary>
    ''' Only stores the value. Its effect is through ImeInterno, which appends it to the user name.
    ''' </summary>
    Public Property KojTopList() As String
        Get
            Return sKojTop
        End Get
        Set(ByVal Value As String)
            sKojTop = Value
        End Set
    End Property

    ''' <summary>
    ''' Read by IzvrsiPrikaz each time the report runs, so a change applies to the next run.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    Protected Overrides Function DefMeniLevo() As String()
        ' Returns three entries, the first of them empty.
        Dim sss() As String = {"", "a-SalesToTrade", "a-mes_izv_nes"}
        Return sss
    End Function

End Class
