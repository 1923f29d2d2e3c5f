' Each private shared method in this part of MeniAktSite opens one window for a menu option and
' returns without waiting for it to close. Most follow one sequence: build a form and pass the
' AktMoznost string through unchanged, set MdiParent to the shared oForm, call the non-modal Show,
' and store the window in the shared PoslForm. Each call overwrites PoslForm, so it holds the
' window opened most recently from here. Several form classes are reused for different views, and
' a KojIzv or KojPreg string set before Show chooses the view. Editing screens (the Mask classes)
' get a newly created Baza object, and Malopr alone may show a modal login dialog first and then
' open nothing.
Imports Wtrg

Partial Public Class MeniAktSite

    ''' <summary>
    ''' DetPreglAkcii, PreglProdAkcii and KontrPregAkcii all build PodgProdPoAkcii and differ only
    ''' in KojIzv ("DET", "PROD", "KONT"). KojIzv is assigned before Show, so the value is already
    ''' set when the form is first displayed.
    ''' </summary>
    Private Shared Sub DetPreglAkcii(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgProdPoAkcii(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.KojIzv = "DET"
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' Same form as DetPreglAkcii; only the "PROD" selector differs. Changing that string changes
    ''' which view opens.
    ''' </summary>
    Private Shared Sub PreglProdAkcii(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgProdPoAkcii(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.KojIzv = "PROD"
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' Third PodgProdPoAkcii variant. Its selector is "KONT", not the "KON" used by KontrPoboiGol,
    ''' because each form class has its own set of selector strings.
    ''' </summary>
    Private Shared Sub KontrPregAkcii(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgProdPoAkcii(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.KojIzv = "KONT"
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' PodgPreglNalog is opened here with the "DTN" selector. No other method in this part opens
    ''' that form.
    ''' </summary>
    Private Shared Sub PreglGLK(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgPreglNalog(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.KojIzv = "DTN"
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' Some forms take no selector, and AktMoznost is their only input. This method and the similar
    ''' ones below differ only in the class they construct.
    ''' </summary>
    Private Shared Sub AnalQualerexListi(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgAKListi(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub ProdNabPeriod(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgProdNabPeriod(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub Anal1450(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgAnal1450(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub KontrIsprVSFakt(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgIsprVSFakt(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub ZatvDenIsp(ByVal AktMoznost As String)
        Dim oPoslForm As New ObrZatvDenIsp(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub VlezPoRandeman(ByVal AktMoznost As String)
        Dim oPoslForm As New ObrVlezPoRandeman(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub OtvZbFra(ByVal AktMoznost As String)
        Dim oPoslForm As New ObrOtvZbFra(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub StornoDok(ByVal AktMoznost As String)
        Dim oPoslForm As New ObrStorno(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' Mask screens get their own Baza instance from the caller. A new BazaPlanPat is created on
    ''' every call, so two open plan windows never share one data object.
    ''' </summary>
    Private Shared Sub PlanSoPat(ByVal AktMoznost As String)
        Dim oBaza As New BazaPlanPat
        Dim oMask As New MaskPlanPat(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub

    Private Shared Sub KnizRazlCeni(ByVal AktMoznost As String)
        Dim oPoslForm As New ObrKnizRazlC(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub KnizDnevenPromet(ByVal AktMoznost As String)
        Dim oPoslForm As New ObrKnizDP(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' ProdPoboiGol, KontrPoboiGol and NaracPoboiGol share PodgEvidF, with KojIzv set to "PROD",
    ''' "KON" and "NAR". "PROD" is also used above for PodgProdPoAkcii, but the strings are read by
    ''' different classes and do not depend on each other.
    ''' </summary>
    Private Shared Sub ProdPoboiGol(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgEvidF(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.KojIzv = "PROD"
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' "KON" is the selector here. Do not align it with the "KONT" of KontrPregAkcii, since it goes
    ''' to a different form class.
    ''' </summary>
    Private Shared Sub KontrPoboiGol(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgEvidF(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.KojIzv = "KON"
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' Third PodgEvidF variant, with the "NAR" selector.
    ''' </summary>
    Private Shared Sub NaracPoboiGol(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgEvidF(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.KojIzv = "NAR"
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub TekZalTez(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgZalTezina(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub IzvSlaganje(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgSlaganje(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub PregSledNaracki(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgSledNaracki(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub PreglNarOdlIspor(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgNaracOdloz(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub SpecKomPoKta(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgSpecKompoKta(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' ServisPreglRN and ServisKartRN both build PodgPreglServis with False as the second
    ''' constructor argument. They differ only in KojIzv, "PREGL" versus "KART".
    ''' </summary>
    Private Shared Sub ServisPreglRN(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgPreglServis(AktMoznost, False)
        oPoslForm.MdiParent = oForm
        oPoslForm.KojIzv = "PREGL"
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' "KART" is the PodgPreglServis selector here. MagKartArt uses the same string for PodgWHM,
    ''' which is a separate form.
    ''' </summary>
    Private Shared Sub ServisKartRN(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgPreglServis(AktMoznost, False)
        oPoslForm.MdiParent = oForm
        oPoslForm.KojIzv = "KART"
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub KarticaNaLot(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgKartLot(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub KartKupSoOdobr(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgKartKupOdobr(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub PreglIsporSoPren(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgIsporSoPren(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' Same Baza-plus-Mask construction as PlanSoPat, this time for BazaGrpMarza and MaskGrpMarza.
    ''' </summary>
    Private Shared Sub GrpMarzi(ByVal AktMoznost As String)
        Dim oBaza As New BazaGrpMarza
        Dim oMask As New MaskGrpMarza(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub

    ''' <summary>
    ''' PriemServisRabNal and ZatvServisRabNal open the same MaskRabNServis over a new BazaRabN.
    ''' Only the third argument differs, "P" here and "Z" in ZatvServisRabNal. wSistemAlt is the one
    ''' extra parameter and is passed on unchanged.
    ''' </summary>
    Private Shared Sub PriemServisRabNal(ByVal AktMoznost As String, ByVal wSistemAlt As String)
        Dim oBaza As New BazaRabN
        Dim oMask As New MaskRabNServis(oBaza, AktMoznost, "P", wSistemAlt)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub

    Private Shared Sub VnesRabotnik(ByVal AktMoznost As String)
        Dim oBaza As New BazaRabotnik
        Dim oMask As New MaskRabotnik(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub

    ''' <summary>
    ''' Inside a method of the same name, New ObrNaracKup still means the form class, because New
    ''' needs a type. The same holds in ObrPromKartKor and PodgNaracZalMMO.
    ''' </summary>
    Private Shared Sub ObrNaracKup(ByVal AktMoznost As String)
        Dim oPoslForm As New ObrNaracKup(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' BazaMagStavr is also the data class for MagStatus. Each call still makes its own instance.
    ''' </summary>
    Private Shared Sub MagStavrVnes(ByVal AktMoznost As String)
        Dim oBaza As New BazaMagStavr
        Dim oMask As New MaskMagStavr(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub

    Private Shared Sub MagZapPrerab(ByVal AktMoznost As String)
    End Sub

    Private Shared Sub GrupiWeb(ByVal AktMoznost As String)
        Dim oBaza As New BazaGrupaWeb
        Dim oMask As New MaskGrupaWeb(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub

    Private Shared Sub PodgrupiWeb(ByVal AktMoznost As String)
        Dim oBaza As New BazaPodgrWeb
        Dim oMask As New MaskPodgrWeb(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub

    ''' <summary>
    ''' Same screen as PriemServisRabNal, but the mode argument is "Z". Passing the wrong letter
    ''' would open the screen in the other mode.
    ''' </summary>
    Private Shared Sub ZatvServisRabNal(ByVal AktMoznost As String, ByVal wSistemAlt As String)
        Dim oBaza As New BazaRabN
        Dim oMask As New MaskRabNServis(oBaza, AktMoznost, "Z", wSistemAlt)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub

    Private Shared Sub TruncateLog(ByVal AktMoznost As String)
        Dim oPoslForm As New ObrTruncateLog(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub VnesFaktZaKom(ByVal AktMoznost As String)
        Dim oPoslForm As New ObrVnesFaktZaKom(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub PromCenaNaFiksna(ByVal AktMoznost As String)
        Dim oPoslForm As New ObrPromCenaNaFiksna(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub FaktMobi(ByVal AktMoznost As String)
        Dim oPoslForm As New ObrFaktMobi(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub BlagDnevSta(ByVal AktMoznost As String)
        Dim oBaza As New BazaKasStav1
        Dim oMask As New MaskKasStav1(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub

    Private Shared Sub BackupBaza(ByVal AktMoznost As String)
        Dim oPoslForm As New ObrBackupBaza(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub GrPat(ByVal AktMoznost As String)
        Dim oBaza As New BazaGrPat
        Dim oMask As New MaskGrPat(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub

    ''' <summary>
    ''' PrGrPat sets KojPreg, not KojIzv, to "GPAT" on PodgPrGrOrgEd. It also sets it before
    ''' MdiParent, unlike most methods here, but still before Show.
    ''' </summary>
    Private Shared Sub PrGrPat(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgPrGrOrgEd(AktMoznost)
        oPoslForm.KojPreg = "GPAT"
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub SporProizvPotros(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgSporPvoPotros(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub PregNaplPoDiv(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgNaplPoDiv(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub CRRKPI(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgCRRKPI(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub ProdNaplPoDistr(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgProdNaplPoDistr(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' Podelba6 and Podelba7 use separate data and mask classes (BazaKDrugo6/MaskKDrugo6 and
    ''' BazaKDrugo7/MaskKDrugo7). PodelArt6/PodelArt7 instead share one pair of classes and pass a
    ''' digit.
    ''' </summary>
    Private Shared Sub Podelba6(ByVal AktMoznost As String)
        Dim oBaza As New BazaKDrugo6
        Dim oMask As New MaskKDrugo6(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub

    Private Shared Sub Podelba7(ByVal AktMoznost As String)
        Dim oBaza As New BazaKDrugo7
        Dim oMask As New MaskKDrugo7(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub

    ''' <summary>
    ''' One MaskDrugoX class serves both variants, and the third argument "6" or "7" tells them
    ''' apart. Each call makes a new BazaDrugoX.
    ''' </summary>
    Private Shared Sub PodelArt6(ByVal AktMoznost As String)
        Dim oBaza As New BazaDrugoX
        Dim oMask As New MaskDrugoX(oBaza, AktMoznost, "6")
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub

    ''' <summary>
    ''' The "7" counterpart of PodelArt6. The only difference is the digit passed as the third
    ''' argument.
    ''' </summary>
    Private Shared Sub PodelArt7(ByVal AktMoznost As String)
        Dim oBaza As New BazaDrugoX
        Dim oMask As New MaskDrugoX(oBaza, AktMoznost, "7")
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub

    ''' <summary>
    ''' PodKom6, PodKom7, PodArt6 and PodArt7 open PodgBezParam. A fixed name ("KDrugo6", "KDrugo7",
    ''' "Drugo6", "Drugo7") comes first and AktMoznost second. The four names match the data
    ''' variants opened by Podelba6/7 and PodelArt6/7.
    ''' </summary>
    Private Shared Sub PodKom6(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgBezParam("KDrugo6", AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' Same form as PodKom6 with the name "KDrugo7".
    ''' </summary>
    Private Shared Sub PodKom7(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgBezParam("KDrugo7", AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' The name "Drugo6" is passed here, without the K prefix used by PodKom6.
    ''' </summary>
    Private Shared Sub PodArt6(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgBezParam("Drugo6", AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' The name "Drugo7" completes the four PodgBezParam variants.
    ''' </summary>
    Private Shared Sub PodArt7(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgBezParam("Drugo7", AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub PrenNarVoDrugaBaza(ByVal AktMoznost As String)
        Dim oPoslForm As New ObrPratiNarVoDrBaza(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub ZemiArtOdDobav(ByVal AktMoznost As String)
        Dim oPoslForm As New ObrPrevzArtSkr(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' The form class and this method share the name ObrPromKartKor. The New expression creates the
    ''' form.
    ''' </summary>
    Private Shared Sub ObrPromKartKor(ByVal AktMoznost As String)
        Dim oPoslForm As New ObrPromKartKor(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub ExpVaga(ByVal AktMoznost As String)
        Dim oPoslForm As New ObrExpVaga(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' A new BazaAvtKontArtMap is created for each MaskAvtKontArtMap window, the same as the other
    ''' Mask screens.
    ''' </summary>
    Private Shared Sub AvtKontArtMap(ByVal AktMoznost As String)
        Dim oBaza As New BazaAvtKontArtMap
        Dim oMask As New MaskAvtKontArtMap(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub

    Private Shared Sub NacPlak(ByVal AktMoznost As String)
        Dim oBaza As New BazaNacPlak
        Dim oMask As New MaskNacPlak(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub

    ''' <summary>
    ''' Opens the retail sale window. At every company except SOLROZO, an operator must log in
    ''' first. If the login dialog is closed without validation, or the operator lookup fails,
    ''' nothing opens.
    ''' </summary>
    Private Shared Sub Malopr(ByVal AktMoznost As String)
        ' BazaDokr is created before any login check, and both branches give this one instance to
        ' MaskProd.
        Dim oBaza As New BazaDokr
        ' These starting values are what MaskProd receives unless the operator lookup replaces
        ' them. In the SOLROZO branch they are always used as they stand, with operator "1" and
        ' wSif "xxx".
        Dim wOper As String = "1"
        Dim wSup As String = ""
        Dim wSif As String = "xxx"
        Dim wPopMax As Decimal = 0

        ' The KojaFirma check is the only company-dependent branch in this part of the class.
        If TekParam.KojaFirma <> "SOLROZO" Then

            Dim oKorNajavi As New KorNajavi
            ' ShowDialog blocks until the login dialog closes, so the code below reads its results
            ' only after the user finishes.
            oKorNajavi.ShowDialog()

            If oKorNajavi.KorValidiran = True Then
                ' Name and password are trimmed before the lookup, so surrounding spaces typed in
                ' the dialog do not affect the match.
                Dim wLoginIme As String = oKorNajavi.LoginImeSega.Trim
                Dim wLoginPassword As String = oKorNajavi.PasswordSega.Trim
                Dim oBazaOper As New BazaOperatori
                ' The lookup gets the four working variables. The window opens only when the
                ' lookup returns True and wSif is then non-empty. Because wSif starts as "xxx", it
                ' can be empty here only if the lookup changed it.
                If BazaOperatori.NajdiOperPoLogin(wLoginIme, wLoginPassword, wOper, wSif, wSup, wPopMax) = True Then
                    If wSif <> "" Then
                        Dim oMaskRab As New MaskProd(oBaza, AktMoznost, wOper, wSif, wPopMax, "N")
                        oMaskRab.MdiParent = oForm
                        oMaskRab.Show()
                        PoslForm = oMaskRab
                    End If
                End If
            End If
            ' Dispose runs on every path through this branch, whether or not a window opened. A
            ' form shown with ShowDialog is not disposed automatically when it closes.
            oKorNajavi.Dispose()
        Else
            Dim oBO As New BazaOperatori
            Dim oGreski As Greski = Nothing
            ' This branch loads operator wOper ("1") with PodigniOpcii.Postoecki. If loading
            ' succeeds, wPopMax takes MaxPopust. If it fails, wPopMax stays 0, oGreski is not
            ' examined, and the window still opens.
            If oBO.Podigni(wOper, PodigniOpcii.Postoecki, oGreski) = True Then
                wPopMax = oBO.MaxPopust
            End If
            ' Both branches construct MaskProd with the same argument order and the trailing "N".
            ' Only the operator values differ.
            Dim oMaskRab As New MaskProd(oBaza, AktMoznost, wOper, wSif, wPopMax, "N")
            oMaskRab.MdiParent = oForm
            oMaskRab.Show()
            PoslForm = oMaskRab
        End If
    End Sub

    Private Shared Sub DnIzvMaloprod(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgMaloProd(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' PodgPecKonsig gets the mixed-case selector "PakLista". The other selectors in this part are
    ''' all upper case, so match the case exactly when changing this value.
    ''' </summary>
    Private Shared Sub PecPakLista(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgPecKonsig(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.KojIzv = "PakLista"
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' PecEtikDokSerbr and PecEtikMag are identical: both open PodgRabNalog with "ETIK", so two
    ''' menu entries lead to the same view.
    ''' </summary>
    Private Shared Sub PecEtikDokSerbr(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgRabNalog(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.KojIzv = "ETIK"
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' PodgWHM serves six menu entries, each with its own selector: "SOST" here, and "MAG", "PROM",
    ''' "ASCL", "KART" and "SPOR" below.
    ''' </summary>
    Private Shared Sub PreglMagSost(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgWHM(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.KojIzv = "SOST"
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' PodgWHM with the "MAG" selector.
    ''' </summary>
    Private Shared Sub PreglMatDok(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgWHM(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.KojIzv = "MAG"
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' PodgWHM with the "PROM" selector.
    ''' </summary>
    Private Shared Sub PreglPromLokStatus(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgWHM(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.KojIzv = "PROM"
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' PodgWHM with the "ASCL" selector.
    ''' </summary>
    Private Shared Sub AnalSkanLista(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgWHM(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.KojIzv = "ASCL"
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' Same as PecEtikDokSerbr: PodgRabNalog with "ETIK".
    ''' </summary>
    Private Shared Sub PecEtikMag(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgRabNalog(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.KojIzv = "ETIK"
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' PodgWHM with the "KART" selector. The blank line before Show has no effect.
    ''' </summary>
    Private Shared Sub MagKartArt(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgWHM(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.KojIzv = "KART"

        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' Last PodgWHM variant, with the "SPOR" selector.
    ''' </summary>
    Private Shared Sub MagSporedba(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgWHM(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.KojIzv = "SPOR"
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub PecSlobBarKod(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgBarKod(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub KatStatus(ByVal AktMoznost As String)
        Dim oBaza As New BazaKatStatus
        Dim oMask As New MaskKatStatus(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub

    Private Shared Sub KatPakuv(ByVal AktMoznost As String)
        Dim oBaza As New BazaKatPakuv
        Dim oMask As New MaskKatPakuv(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub

    Private Shared Sub TipPakuv(ByVal AktMoznost As String)
        Dim oBaza As New BazaTipKatPakuv
        Dim oMask As New MaskTipKatPakuv(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub

    ''' <summary>
    ''' MagStatus uses the BazaMagStavr class from MagStavrVnes but shows it through MaskMagStatus,
    ''' so the same kind of record gets a different editing screen.
    ''' </summary>
    Private Shared Sub MagStatus(ByVal AktMoznost As String)
        Dim oBaza As New BazaMagStavr
        Dim oMask As New MaskMagStatus(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub

    ''' <summary>
    ''' StatusLok is optional and defaults to "S", so callers that pass only AktMoznost get "S". The
    ''' value goes straight to the ObrPromStatusWHM constructor.
    ''' </summary>
    Private Shared Sub MagPromStatus(ByVal AktMoznost As String, Optional ByVal StatusLok As String = "S")
        Dim oMaskPS As New ObrPromStatusWHM(AktMoznost, StatusLok)
        oMaskPS.MdiParent = oForm
        oMaskPS.Show()
        PoslForm = oMaskPS
    End Sub

    Private Shared Sub PreglAnPr(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgAnPr(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub OdobrPresmAkcPaket(ByVal AktMoznost As String)
        Dim oPoslForm As New ObrPresmAkcRabat(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub AvtKasa100(ByVal AktMoznost As String)
        Dim oPoslForm As New ObrAvtKas100(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub PopisWHM(ByVal AktMoznost As String)
        Dim oPoslForm As New ObrPopisWHM(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' PregKomintKor and PregFaktKor share PodgKorisnici with selectors "PK" and "PF". Here KojIzv
    ''' is set before MdiParent, which is still before Show.
    ''' </summary>
    Private Shared Sub PregKomintKor(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgKorisnici(AktMoznost)
        oPoslForm.KojIzv = "PK"
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' The PodgKorisnici variant with the "PF" selector.
    ''' </summary>
    Private Shared Sub PregFaktKor(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgKorisnici(AktMoznost)
        oPoslForm.KojIzv = "PF"
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub PodgNaracZalMMO(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgNaracZalMMO(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' CenKomPodgr and CenKomPodgr3Rab both use BazaCenPodgrKat but different masks,
    ''' MaskCenPodgrKat and MaskCenPodgr3Rab.
    ''' </summary>
    Private Shared Sub CenKomPodgr(ByVal AktMoznost As String)
        Dim oBaza As New BazaCenPodgrKat
        Dim oMask As New MaskCenPodgrKat(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub

    Private Shared Sub PregCenKomPodgr(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgPreglKomUsl(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' PodgSalesToTrade is opened only here in this part, with the "STTKB" selector.
    ''' </summary>
    Private Shared Sub STTKupBrend(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgSalesToTrade(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.KojIzv = "STTKB"
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' Same data class as CenKomPodgr, shown through MaskCenPodgr3Rab. Each call creates a new
    ''' BazaCenPodgrKat.
    ''' </summary>
    Private Shared Sub CenKomPodgr3Rab(ByVal AktMoznost As String)
        Dim oBaza As New BazaCenPodgrKat
        Dim oMask As New MaskCenPodgr3Rab(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub

    Private Shared Sub FormDNP(ByVal AktMoznost As String)
        Dim oPoslForm As New ObrFormDNP(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    Private Shared Sub SpecKom2Dat(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgSpecKom2Dat(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' BBSubAnal and PrKontaPoVidKniz both open PodgRaspKonta. This one sets KojIzv to "BB".
    ''' </summary>
    Private Shared Sub BBSubAnal(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgRaspKonta(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.KojIzv = "BB"
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

    ''' <summary>
    ''' No KojIzv is assigned here, so PodgRaspKonta runs with whatever value the class sets itself.
    ''' That is the only difference from BBSubAnal.
    ''' </summary>
    Private Shared Sub PrKontaPoVidKniz(ByVal AktMoznost As String)
        Dim oPoslForm As New PodgRaspKonta(AktMoznost)
        oPoslForm.MdiParent = oForm
        oPoslForm.Show()
        PoslForm = oPoslForm
    End Sub

End Class
