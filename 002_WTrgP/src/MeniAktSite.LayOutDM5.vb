' Opens the program's child windows: each private shared sub takes the caller's AktMoznost string
' and builds one form from it. It makes that form an MDI child of the shared oForm, shows it
' without waiting, and stores it in the shared PoslForm, so PoslForm ends up holding the form
' opened most recently through these subs. Two shapes recur: a fresh Baza object passed with
' AktMoznost into a Mask form, or a single Podg or Obr form built from AktMoznost alone. Several
' openers set KojIzv, SM_SM, SM_NAB or FraKalk before Show, letting one form class serve several
' menu entries, and SMCenArtProd picks between two form classes from TekParam.DM5.
Partial Public Class MeniAktSite

    ''' <summary>
    ''' Template for the single-form openers: construct from AktMoznost, attach to oForm, Show, then
    ''' record in PoslForm. Show returns at once because the window is modeless, so PoslForm is
    ''' assigned while the form is already visible, and the next opener that runs replaces it.
    ''' </summary>
    Private Shared Sub ObrPovratOdFaktura(ByVal AktMoznost As String)
        Dim oForma As New ObrPovratOdFakt(AktMoznost)
        ' MdiParent is assigned before Show so the window first appears inside oForm rather than
        ' as a separate top-level window; WinForms rejects this assignment if oForm is not an MDI
        ' container.
        oForma.MdiParent = oForm
        oForma.Show()
        ' PoslForm is written only after construction and Show succeed, so if either throws,
        ' PoslForm still refers to the previously opened form.
        PoslForm = oForma
    End Sub

    ''' <summary>
    ''' Template for the data-entry openers: every call builds a new BazaAsortiman and hands it,
    ''' with AktMoznost, to the MaskAsortiman constructor, so each opened mask receives its own Baza
    ''' object instead of one held by this class.
    ''' </summary>
    Private Shared Sub Asortiman(ByVal AktMoznost As String)
        Dim oBaza As New BazaAsortiman
        Dim oMask As New MaskAsortiman(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub
    Private Shared Sub KPI(ByVal AktMoznost As String)
        Dim ofg As New PodgKPI(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub Oblast(ByVal AktMoznost As String)
        Dim oBaza As New BazaOblast
        Dim oMask As New MaskOblast(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub
    Private Shared Sub PodOblast(ByVal AktMoznost As String)
        Dim oBaza As New BazaPodOblast
        Dim oMask As New MaskPodOblast(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub
    ''' <summary>
    ''' Unlike Asortiman, this opener creates no Baza object; PodgAsortiman is built from AktMoznost
    ''' alone, as are the other Pregl openers below.
    ''' </summary>
    Private Shared Sub PreglAsortimani(ByVal AktMoznost As String)
        Dim ofg As New PodgAsortiman(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub PreglOblasti(ByVal AktMoznost As String)
        Dim ofg As New PodgOblast(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub PreglPodOblasti(ByVal AktMoznost As String)
        Dim ofg As New PodgPodOblast(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub

    ''' <summary>
    ''' KojIzv = "KONF" is set after MdiParent but before Show, so the value is already in place
    ''' when the form loads and is first drawn; leaving the line out would leave KojIzv at whatever
    ''' default PodgPlakKomp gives it.
    ''' </summary>
    Private Shared Sub BaranjeKonf(ByVal AktMoznost As String)
        Dim ofg As New PodgPlakKomp(AktMoznost)
        ofg.MdiParent = oForm
        ofg.KojIzv = "KONF"
        ofg.Show()
        PoslForm = ofg
    End Sub

    Private Shared Sub ZalihaDveBazi(ByVal AktMoznost As String)
        Dim ofg As New PodgZalihaDveBazi(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub ExportZaVaga(ByVal AktMoznost As String)
        Dim ofg As New PodgExpVaga(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub TipArtZal(ByVal AktMoznost As String)
        Dim oBaza As New BazaTipArtZal
        Dim oMask As New MaskTipArtZal(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub
    ''' <summary>
    ''' LayOutUnit, LayOut, LayOutElem and LokOrg repeat the Baza/Mask shape, each with its own Baza
    ''' and Mask classes; the Pregl openers further down show the matching Podg forms without a
    ''' Baza.
    ''' </summary>
    Private Shared Sub LayOutUnit(ByVal AktMoznost As String)
        Dim oBaza As New BazaLayOutUnit
        Dim oMask As New MaskLayOutUnit(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub
    Private Shared Sub LayOut(ByVal AktMoznost As String)
        Dim oBaza As New BazaLayOut
        Dim oMask As New MaskLayOut(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub
    Private Shared Sub LayOutElem(ByVal AktMoznost As String)
        Dim oBaza As New BazaLayOutElem
        Dim oMask As New MaskLayOutElem(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub
    Private Shared Sub LokOrg(ByVal AktMoznost As String)
        Dim oBaza As New BazaLokOrg
        Dim oMask As New MaskLokOrg(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub
    Private Shared Sub PreglTipArtZal(ByVal AktMoznost As String)
        Dim ofg As New PodgTipArtZal(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub PreglLayOutUnit(ByVal AktMoznost As String)
        Dim ofg As New PodgLayOutUnit(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub PreglLayOut(ByVal AktMoznost As String)
        Dim ofg As New PodgLayOut(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub PreglLayOutElem(ByVal AktMoznost As String)
        Dim ofg As New PodgLayOutElem(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub PreglLokOrg(ByVal AktMoznost As String)
        Dim ofg As New PodgLokOrg(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub CeniGrOrg_Art_Sema(ByVal AktMoznost As String)
        Dim ofg As New ObrCenArtSema(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub


    ''' <summary>
    ''' PromPerAktArt and PromPerAkcija set the same KojIzv value, "PROMAKTART", but on different
    ''' form classes, PodgPreglOrc and PodgPreglAkcija, so the two entries differ by form class, not
    ''' by KojIzv.
    ''' </summary>
    Private Shared Sub PromPerAktArt(ByVal AktMoznost As String)
        Dim ofg As New PodgPreglOrc(AktMoznost)
        ofg.MdiParent = oForm
        ofg.KojIzv = "PROMAKTART"
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub PromPerAkcija(ByVal AktMoznost As String)
        Dim ofg As New PodgPreglAkcija(AktMoznost)
        ofg.MdiParent = oForm
        ofg.KojIzv = "PROMAKTART"
        ofg.Show()
        PoslForm = ofg
    End Sub


    Private Shared Sub PresmGrupi(ByVal AktMoznost As String)
        Dim oBaza As New BazaPresmGrupi
        Dim oMask As New MaskPresmGrupi(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub
    Private Shared Sub PreglPresmGrupi(ByVal AktMoznost As String)
        Dim ofg As New PodgPresmGrupi(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    ''' <summary>
    ''' SM_AMD and SM_AnalNar set no option properties, unlike SM_KarticaArtikl and SM_TekZal, which
    ''' set both KojIzv and SM_SM before Show.
    ''' </summary>
    Private Shared Sub SM_AMD(ByVal AktMoznost As String)
        Dim ofg As New Podg_SM_AMD(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub SM_AnalNar(ByVal AktMoznost As String)
        Dim ofg As New Podg_SM_AnalNar(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub

    ''' <summary>
    ''' This opener alone sets FraKalk, here to "L", and it does so even before MdiParent; it still
    ''' precedes Show, like every KojIzv assignment in this class.
    ''' </summary>
    Private Shared Sub SM_PLT(ByVal AktMoznost As String)
        Dim ofg As New PodgFraKalk(AktMoznost)
        ofg.FraKalk = "L"
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    ''' <summary>
    ''' SM_KarticaArtikl and SM_KarticaArtiklNab both open PodgKartArt with KojIzv = "K"; they
    ''' differ only in the flag they raise, SM_SM here and SM_NAB there, and neither touches the
    ''' other flag, so it keeps the form's own default.
    ''' </summary>
    Private Shared Sub SM_KarticaArtikl(ByVal AktMoznost As String)
        Dim ofg As New PodgKartArt(AktMoznost)
        ofg.MdiParent = oForm
        ofg.KojIzv = "K"
        ofg.SM_SM = True
        ofg.Show()
        PoslForm = ofg
    End Sub


    ''' <summary>
    ''' Same pairing as the Kartica openers: PodgZalPoOE gets KojIzv = "TekZal" with SM_SM here,
    ''' while SM_TekZalNab uses the same form and KojIzv but sets SM_NAB.
    ''' </summary>
    Private Shared Sub SM_TekZal(ByVal AktMoznost As String)
        Dim ofg As New PodgZalPoOE(AktMoznost)
        ofg.MdiParent = oForm
        ofg.KojIzv = "TekZal"
        ofg.SM_SM = True
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub NovaVerzija(ByVal AktMoznost As String)
        Dim ofg As New ObrNovaVerzija(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub ImportTalraTix(ByVal AktMoznost As String)
        Dim ofg As New ObrImportTalraTix(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub

    ''' <summary>
    ''' The method name differs from the classes it uses: GrupiKonta builds the BazaGrAnalPlan and
    ''' MaskGrAnalPlan pair.
    ''' </summary>
    Private Shared Sub GrupiKonta(ByVal AktMoznost As String)
        Dim oBaza As New BazaGrAnalPlan
        Dim oMask As New MaskGrAnalPlan(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub
    ''' <summary>
    ''' ObrSMCenDob takes a second string argument, passed here as ""; SMCenArtNab and both branches
    ''' of SMCenArtProd pass it the same way.
    ''' </summary>
    Private Shared Sub SMCenDob(ByVal AktMoznost As String)
        Dim ofg As New ObrSMCenDob(AktMoznost, "")
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub

    Private Shared Sub SMLikv(ByVal AktMoznost As String)
        Dim ofg As New ObrSMLikv(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub

    Private Shared Sub LayoutunitPoDob(ByVal AktMoznost As String)
        Dim ofg As New PodgLayoutiPoDob(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub NovolistArt(ByVal AktMoznost As String)
        Dim ofg As New PodgNoviListArt(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub MaticArtDM5(ByVal AktMoznost As String)
        Dim ofg As New PodgMaticArtDM5(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub MaticOrgDM5(ByVal AktMoznost As String)
        Dim ofg As New PodgMaticOrgDM5(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub

    Private Shared Sub PecKratkiSmetki(ByVal AktMoznost As String)
        Dim ofg As New PodgPecSkiPoReg(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub SMCenArtNab(ByVal AktMoznost As String)
        Dim ofg As New ObrSMCenArtNab(AktMoznost, "")
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    ''' <summary>
    ''' PodgPrometDM5 backs a run of openers that differ only in the KojIzv string set before Show:
    ''' "" here, then "PROD", "PRODART", "UCDOB", "PRARTLST", "UCDOBSINT" and "ZALDOM". Changing one
    ''' of these strings changes only that menu entry.
    ''' </summary>
    Private Shared Sub NabPoDobDM5(ByVal AktMoznost As String)
        Dim ofg As New PodgPrometDM5(AktMoznost)
        ofg.MdiParent = oForm
        ofg.KojIzv = ""
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub ProdPoDobDM5(ByVal AktMoznost As String)
        Dim ofg As New PodgPrometDM5(AktMoznost)
        ofg.MdiParent = oForm
        ofg.KojIzv = "PROD"
        ofg.Show()
        PoslForm = ofg
    End Sub

    Private Shared Sub ProdPoArtDM5(ByVal AktMoznost As String)
        Dim ofg As New PodgPrometDM5(AktMoznost)
        ofg.MdiParent = oForm
        ofg.KojIzv = "PRODART"
        ofg.Show()
        PoslForm = ofg
    End Sub
    ''' <summary>
    ''' UcesProdDobDM5List and UcesProdDobDM5 have the same effect: both open PodgPrometDM5 with
    ''' KojIzv = "UCDOB".
    ''' </summary>
    Private Shared Sub UcesProdDobDM5List(ByVal AktMoznost As String)
        Dim ofg As New PodgPrometDM5(AktMoznost)
        ofg.MdiParent = oForm
        ofg.KojIzv = "UCDOB"
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub ProdArtLstDM5(ByVal AktMoznost As String)
        Dim ofg As New PodgPrometDM5(AktMoznost)
        ofg.MdiParent = oForm
        ofg.KojIzv = "PRARTLST"
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub UcesProdDobDM5(ByVal AktMoznost As String)
        Dim ofg As New PodgPrometDM5(AktMoznost)
        ofg.MdiParent = oForm
        ofg.KojIzv = "UCDOB"
        ofg.Show()
        PoslForm = ofg
    End Sub
    ''' <summary>
    ''' UcesProdDobPoLayOut_Sint and UcesDobLayDM5 likewise both open PodgPrometDM5 with KojIzv =
    ''' "UCDOBSINT".
    ''' </summary>
    Private Shared Sub UcesProdDobPoLayOut_Sint(ByVal AktMoznost As String)
        Dim ofg As New PodgPrometDM5(AktMoznost)
        ofg.MdiParent = oForm
        ofg.KojIzv = "UCDOBSINT"
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub ZalihaDometDM5(ByVal AktMoznost As String)
        Dim ofg As New PodgPrometDM5(AktMoznost)
        ofg.MdiParent = oForm
        ofg.KojIzv = "ZALDOM"
        ofg.Show()
        PoslForm = ofg
    End Sub
    ''' <summary>
    ''' PodgPromet_DM5, with an underscore, is a different class from the PodgPrometDM5 used by the
    ''' neighbouring openers; here its KojIzv is set to "".
    ''' </summary>
    Private Shared Sub ProdPoSatiDM5(ByVal AktMoznost As String)
        Dim ofg As New PodgPromet_DM5(AktMoznost)
        ofg.MdiParent = oForm
        ofg.KojIzv = ""
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub UcesDobLayDM5(ByVal AktMoznost As String)
        Dim ofg As New PodgPrometDM5(AktMoznost)
        ofg.MdiParent = oForm
        ofg.KojIzv = "UCDOBSINT"
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub ExpPodatociDM(ByVal AktMoznost As String)
        Dim ofg As New ObrExpPodatociDM(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub DnInfoDM(ByVal AktMoznost As String)
        Dim ofg As New PodgDnInfo_DM5(AktMoznost)
        ofg.MdiParent = oForm
        ofg.KojIzv = ""
        ofg.Show()
        PoslForm = ofg
    End Sub
    ''' <summary>
    ''' The form class is chosen from TekParam.DM5: a value equal to "D" opens ObrSMCenArtProdTab,
    ''' and any other value opens ObrSMCenArtProdGen. Each branch declares its own ofg because the
    ''' two forms have different types, and each branch still records its form in PoslForm.
    ''' </summary>
    Private Shared Sub SMCenArtProd(ByVal AktMoznost As String)
        If TekParam.DM5 = "D" Then
            Dim ofg As New ObrSMCenArtProdTab(AktMoznost, "")
            ofg.MdiParent = oForm
            ofg.Show()
            PoslForm = ofg
        Else
            Dim ofg As New ObrSMCenArtProdGen(AktMoznost, "")
            ofg.MdiParent = oForm
            ofg.Show()
            PoslForm = ofg
        End If
    End Sub
    Private Shared Sub NabCeniPoArt(ByVal AktMoznost As String)
        Dim oBaza As New BazaCenNabPoArt
        Dim oMask As New MaskCenNabPoArt(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub
    Private Shared Sub PlanPatGrProiz(ByVal AktMoznost As String)
        Dim oBaza As New BazaPlanPatGrProiz
        Dim oMask As New MaskPlanPatGrProiz(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub
    Private Shared Sub PreglCenNabPoArt(ByVal AktMoznost As String)
        Dim ofg As New PodgCenNabPoArt(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    ''' <summary>
    ''' MesecIzvReal and SporednaPlanOstv share PodgMesecIzvReal and differ only in KojIzv: "M"
    ''' here, "S" in the next opener.
    ''' </summary>
    Private Shared Sub MesecIzvReal(ByVal AktMoznost As String)
        Dim ofg As New PodgMesecIzvReal(AktMoznost)
        ofg.MdiParent = oForm
        ofg.KojIzv = "M"
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub SporednaPlanOstv(ByVal AktMoznost As String)
        Dim ofg As New PodgMesecIzvReal(AktMoznost)
        ofg.MdiParent = oForm
        ofg.KojIzv = "S"
        ofg.Show()
        PoslForm = ofg
    End Sub

    Private Shared Sub SMKonsolNar(ByVal AktMoznost As String)
        Dim ofg As New ObrSMKonsolNar(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    ''' <summary>
    ''' The method name differs from the form it shows: PecDeklArtPoSifr opens PodgEtikArt.
    ''' </summary>
    Private Shared Sub PecDeklArtPoSifr(ByVal AktMoznost As String)
        Dim ofg As New PodgEtikArt(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub KorekcijaZaliha(ByVal AktMoznost As String)
        Dim ofg As New PodgKorekcijaZal(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub AnalNarPrepis(ByVal AktMoznost As String)
        Dim ofg As New PodgAnalNarPrepis(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub

    Private Shared Sub Edmeri(ByVal AktMoznost As String)
        Dim oBaza As New BazaEdmeri
        Dim oMask As New MaskEdmeri(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub

    Private Shared Sub MaticArtKontrVnesDM5(ByVal AktMoznost As String)
        Dim ofg As New PodgMaticArtKontrVnesDM5(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub PromCenaPgr(ByVal AktMoznost As String)
        Dim ofg As New ObrPromCenaPgr(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    ''' <summary>
    ''' KojIzv is set to "SPOR_LANVENEX_MAGSTAVR" before Show; this is the only opener here that
    ''' uses PodgWHM.
    ''' </summary>
    Private Shared Sub SporedbaLanveNexMagStavr(ByVal AktMoznost As String)
        Dim ofg As New PodgWHM(AktMoznost)
        ofg.MdiParent = oForm
        ofg.KojIzv = "SPOR_LANVENEX_MAGSTAVR"
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub ObemProiz(ByVal AktMoznost As String)
        Dim ofg As New PodgObemProiz(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub ObrabSMNabDog(ByVal AktMoznost As String)
        Dim ofg As New ObrSMNabDog(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub PovratOdob(ByVal AktMoznost As String)
        Dim ofg As New ObrPovratOdob(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    ''' <summary>
    ''' ImpPredPriem and ImpDodeluvanje open the same ObrImpExcelDMPredPriem class and differ only
    ''' in its second constructor argument, "F" here and "D" below. Because the mode goes through
    ''' the constructor rather than a property, it is fixed before MdiParent is even assigned.
    ''' </summary>
    Private Shared Sub ImpPredPriem(ByVal AktMoznost As String)
        Dim ofg As New ObrImpExcelDMPredPriem(AktMoznost, "F")
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub ImpDodeluvanje(ByVal AktMoznost As String)
        Dim ofg As New ObrImpExcelDMPredPriem(AktMoznost, "D")
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub VirtMagKC(ByVal AktMoznost As String)
        Dim ofg As New ObrVirtMagKC(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    ''' <summary>
    ''' ProdVradProdZL and ProdVradProdZLOH share PodgProdVratProdZL and pass "S" or "O" as the
    ''' second constructor argument.
    ''' </summary>
    Private Shared Sub ProdVradProdZL(ByVal AktMoznost As String)
        Dim ofg As New PodgProdVratProdZL(AktMoznost, "S")
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub ProdVradProdZLOH(ByVal AktMoznost As String)
        Dim ofg As New PodgProdVratProdZL(AktMoznost, "O")
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub LogObrabPopis(ByVal AktMoznost As String)
        Dim ofg As New PodgLogPopis(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub
    ''' <summary>
    ''' The Baza class is BazaDoznaki, without the TX suffix that the mask class MaskDoznakiTX
    ''' carries.
    ''' </summary>
    Private Shared Sub VnesDoznakiTX(ByVal AktMoznost As String)
        Dim oBaza As New BazaDoznaki
        Dim oMask As New MaskDoznakiTX(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub
    Private Shared Sub PreglDokKlient(ByVal AktMoznost As String)
        Dim ofg As New PodgDokKlient(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub

    ''' <summary>
    ''' Differs from SM_TekZal only in setting SM_NAB instead of SM_SM, so a change to one TekZal
    ''' opener usually needs the same change in the other.
    ''' </summary>
    Private Shared Sub SM_TekZalNab(ByVal AktMoznost As String)
        Dim ofg As New PodgZalPoOE(AktMoznost)
        ofg.MdiParent = oForm
        ofg.KojIzv = "TekZal"
        ofg.SM_NAB = True
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub SM_KarticaArtiklNab(ByVal AktMoznost As String)
        Dim ofg As New PodgKartArt(AktMoznost)
        ofg.MdiParent = oForm
        ofg.KojIzv = "K"
        ofg.SM_NAB = True
        ofg.Show()
        PoslForm = ofg
    End Sub
    Private Shared Sub OtvPovRabNal(ByVal AktMoznost As String)
        Dim ofg As New ObrOtvPovRabNal(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub

    ''' <summary>
    ''' MaskPodZStoka takes a third constructor argument, passed as ""; every other mask opened here
    ''' receives only its Baza object and AktMoznost.
    ''' </summary>
    Private Shared Sub VnesStoka(ByVal AktMoznost As String)
        Dim oBaza As New BazaPodZStoka
        Dim oMask As New MaskPodZStoka(oBaza, AktMoznost, "")
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub
    Private Shared Sub ProdPoKupBtNtOdobr(ByVal AktMoznost As String)
        Dim ofg As New PodgProdBtNtOdobr(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub

    Private Shared Sub ObrMarkEDINarac(ByVal AktMoznost As String)
        Dim ofg As New ObrMarkEDINarac(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub

    ''' <summary>
    ''' The method name differs from the form it shows: RazlCPoNacPlak opens PodgProdKPromet.
    ''' </summary>
    Private Shared Sub RazlCPoNacPlak(ByVal AktMoznost As String)
        Dim ofg As New PodgProdKPromet(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub

    Private Shared Sub PromLokacStsVaga(ByVal AktMoznost As String)
        Dim ofg As New ObrPromLokacStsVaga(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub

    Private Shared Sub PrenosNalog(ByVal AktMoznost As String)
        Dim ofg As New ObrPrenosNalog(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub

    Private Shared Sub RutiPlanDob(ByVal AktMoznost As String)
        Dim oBaza As New BazaRutiPlanDob
        Dim oMask As New MaskRutiPlanDob(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub

    Private Shared Sub PromDenOrgNac(ByVal AktMoznost As String)
        Dim ofg As New PodgPromDenOrgNacPlak(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub

    Private Shared Sub SpecKomintPoZemji(ByVal AktMoznost As String)
        Dim ofg As New PodgSpecKom_SYVETO(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub

    Private Shared Sub FormIsprKons(ByVal AktMoznost As String)
        Dim ofg As New ObrFormIsprKons(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub

    Private Shared Sub SuperRabat(ByVal AktMoznost As String)
        Dim ofg As New ObrSuperRabat(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub

    Private Shared Sub ZalPoPerCen(ByVal AktMoznost As String)
        Dim ofg As New PodgZalihaPoPerC(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub

    Private Shared Sub ZalOptMinMaks(ByVal AktMoznost As String)
        Dim ofg As New PodgZalOptMinMaks(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub

    ''' <summary>
    ''' GrpProdRazlCBrSmetki opens PodgGrpProdRazlC with AktMoznost alone and sets no option
    ''' property before Show.
    ''' </summary>
    Private Shared Sub GrpProdRazlCBrSmetki(ByVal AktMoznost As String)
        Dim ofg As New PodgGrpProdRazlC(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg
    End Sub

    ''' <summary>
    ''' Like every opener above, it leaves PoslForm pointing at the form it has just shown inside
    ''' oForm.
    ''' </summary>
    Private Shared Sub CenaCinenjeArt(ByVal AktMoznost As String)
        Dim ofg As New PodgCenaCinenjeArt(AktMoznost)
        ofg.MdiParent = oForm
        ofg.Show()
        PoslForm = ofg

    End Sub
End Class
