' Opens the program's child windows. Apart from TekOpc, LogOffOn and AktLevo, each Shared method
' does the same steps: it builds one form and passes it the AktMoznost string it received, makes
' the form an MDI child of oForm, shows it modelessly and stores it in PoslForm. Several methods
' reuse one form class and differ only in the code they write to a selector property, such as
' KojIzv, KojIzvDistr, KojPregled or KojRep, before Show. Methods that open a Mask form first
' construct a fresh Baza object and hand it to the Mask constructor. PoslForm is overwritten on
' each call, so it refers only to the most recently opened form; earlier windows stay open.
Imports WTrgP.modPrv

Partial Public Class MeniAktSite

    ''' <summary>
    ''' PregPvoPoRabNal and PotrosSur build the same PodgPvoPoRabNal class. Only the KojIzv code,
    ''' "PvoPoRN" here and "PotrSur" in PotrosSur, distinguishes the two windows.
    ''' </summary>
    Private Shared Sub PregPvoPoRabNal(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgPvoPoRabNal(AktMoznost)
        ' MdiParent is assigned before Show, so the window opens inside oForm's client area rather
        ' than as a separate top-level window. Windows Forms throws ArgumentException if oForm is
        ' not an MDI container.
        InstPoslForm.MdiParent = oForm
        ' KojIzv is set before Show, so the value is already in place when the first Show raises
        ' the form's Load event.
        InstPoslForm.KojIzv = "PvoPoRN"
        InstPoslForm.Show()
        ' PoslForm is assigned only after Show returns. If the constructor or Show throws,
        ' PoslForm keeps referring to the previously opened form.
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub PotrosSur(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgPvoPoRabNal(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojIzv = "PotrSur"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    ''' <summary>
    ''' TekOpc is the only modal window here. ShowDialog blocks until PromTekOpcii closes. The form
    ''' is neither an MDI child nor stored in PoslForm, so PoslForm is unchanged afterwards, and it
    ''' takes no AktMoznost.
    ''' </summary>
    Private Shared Sub TekOpc()
        ' Using disposes the dialog once ShowDialog returns, and also if ShowDialog throws.
        Using frm As New PromTekOpcii
            frm.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' ZapisPrerab forwards both strings to MaskZapPrerab. The BazaZapPrerab built first is the
    ''' object the mask is constructed on, and each call makes a new one.
    ''' </summary>
    Private Shared Sub ZapisPrerab(ByVal AktMoznost As String, ByVal Pomosen As String)
        Dim src As New BazaZapPrerab
        Dim frm As New MaskZapPrerab(src, AktMoznost, Pomosen)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub PregKonsig(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgKonsig(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub ArtPromLok(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgPreglLokProm(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    ''' <summary>
    ''' PecKonsig never sets KojIzv, so the form runs with whatever value its own initialisation
    ''' gives it. PregPocNabC opens the same PodgPecKonsig class with KojIzv set to "PocNabC".
    ''' </summary>
    Private Shared Sub PecKonsig(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgPecKonsig(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub PregPocNabC(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgPecKonsig(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojIzv = "PocNabC"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    ''' <summary>
    ''' PodgCenArtKomPer backs three entries: "Art" here, "Ist" in PreglCenovniciIst and "Opst" in
    ''' OpstiUslPoKomint. Each call creates a new instance, so windows opened with different codes
    ''' can be open side by side.
    ''' </summary>
    Private Shared Sub PreglCenovnikArtPer(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgCenArtKomPer(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojIzv = "Art"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub PreglCenovniciIst(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgCenArtKomPer(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojIzv = "Ist"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub OpstiUslPoKomint(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgCenArtKomPer(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojIzv = "Opst"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub CenPoPodg(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgPodgCen(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub PromLok(ByVal AktMoznost As String)
        Dim InstPoslForm As New ObrPromLok(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub AnalNab(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgAnalNab(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    ''' <summary>
    ''' This class's selector is KojIzvDistr, not KojIzv. "O" here and "P" in IzvMagacin pick the
    ''' PodgIzvDistr variant.
    ''' </summary>
    Private Shared Sub IzvDistr(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgIzvDistr(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojIzvDistr = "O"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    ''' <summary>
    ''' The Baza and Mask pair is used here: BazaDGen is created first and passed to MaskDGen.
    ''' MaskDGen is the window that is shown and recorded in PoslForm.
    ''' </summary>
    Private Shared Sub DokGeneralen(ByVal AktMoznost As String)
        Dim src As New BazaDGen
        Dim frm As New MaskDGen(src, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub DvaDokPec(ByVal AktMoznost As String)
        Dim InstPoslForm As New Podg2DokZaedno(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub IzvMagacin(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgIzvDistr(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojIzvDistr = "P"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub DokFinRazl(ByVal AktMoznost As String)
        Dim src As New BazaFinRazl
        Dim frm As New MaskFinRazl(src, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' UprosKart passes wPodTip into the ObrFinRazl constructor instead of setting a property
    ''' afterwards. The variant is therefore fixed when the form is built.
    ''' </summary>
    Private Shared Sub UprosKart(ByVal AktMoznost As String, ByVal wPodTip As String)
        Dim InstPoslForm As New ObrFinRazl(AktMoznost, wPodTip)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    ''' <summary>
    ''' PodgFinRazl's selector is KojPregled: "FR" here and "PCENI" in AnalRazlProd.
    ''' </summary>
    Private Shared Sub AnalFinRazl(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgFinRazl(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojPregled = "FR"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub AnalRazlProd(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgFinRazl(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojPregled = "PCENI"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    ''' <summary>
    ''' PodgProdVrat takes "PV" here and "NAPL" in PreglNapl. ProdVratZito also writes "PV", but to
    ''' a different class, PodgProdVratZito, so the two settings are independent.
    ''' </summary>
    Private Shared Sub ProdVratPoDok(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgProdVrat(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojIzv = "PV"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub PreglNapl(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgProdVrat(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojIzv = "NAPL"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    ''' <summary>
    ''' PodgBlagajna is shared by five entries. BlagIzv, KasaPrimi, PecKListi, ZbKasPregl and
    ''' PakListaPDA write "B", "K", "KL", "ZB" and "PL". Nothing here checks the code, so a new
    ''' entry must use a string the form recognises.
    ''' </summary>
    Private Shared Sub BlagIzv(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgBlagajna(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojIzv = "B"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub KasaPrimi(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgBlagajna(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojIzv = "K"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub PecKListi(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgBlagajna(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojIzv = "KL"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub ZbKasPregl(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgBlagajna(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojIzv = "ZB"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub PakListaPDA(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgBlagajna(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojIzv = "PL"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub AnalKasovi(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgAnalKasovi(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub OcekRealiz(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgOcekRealiz(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub ListaIsporaka(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgListaIsporaka(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    ''' <summary>
    ''' PodgPreglDok takes "PD" here and "DF" in AnalDevFakt.
    ''' </summary>
    Private Shared Sub PreglDok(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgPreglDok(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojIzv = "PD"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub AnalDevFakt(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgPreglDok(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojIzv = "DF"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub ZalPoNar(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgZalPoNar(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub AvtoDetCen(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgCenovnikAvto(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub PreglPlanRabat(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgPlanRabat(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    ''' <summary>
    ''' PodgPlan takes "PPM" here and "PPL" in PrPlanovi.
    ''' </summary>
    Private Shared Sub PreglPlanPoMes(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgPlan(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojIzv = "PPM"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub PrPlanovi(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgPlan(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojIzv = "PPL"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub PlanRealPeriod(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgPlanRealiz(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    ''' <summary>
    ''' PodgProdPoObj takes "Obj" here and "ObjBroj" in ProdPoObjBrojnost.
    ''' </summary>
    Private Shared Sub ProdPoObj(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgProdPoObj(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojIzv = "Obj"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub ProdPoObjBrojnost(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgProdPoObj(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojIzv = "ObjBroj"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    ''' <summary>
    ''' ProdPoGrad passes its second argument, wKojaOpc, straight into the PodgProdPoGrad
    ''' constructor rather than setting a selector property.
    ''' </summary>
    Private Shared Sub ProdPoGrad(ByVal AktMoznost As String, ByVal wKojaOpc As String)
        Dim InstPoslForm As New PodgProdPoGrad(AktMoznost, wKojaOpc)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    ''' <summary>
    ''' PodgProdVratZito takes "PV" here and "PN" in SporPvoNarac.
    ''' </summary>
    Private Shared Sub ProdVratZito(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgProdVratZito(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojIzv = "PV"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub SporPvoNarac(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgProdVratZito(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojIzv = "PN"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    ''' <summary>
    ''' PodgPregProdMest's selector is named KojRep. KartProdMest, PecDokProdMest and PregProdMest
    ''' set it to "K", "PD" and "P".
    ''' </summary>
    Private Shared Sub KartProdMest(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgPregProdMest(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojRep = "K"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub PecDokProdMest(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgPregProdMest(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojRep = "PD"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub PregProdMest(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgPregProdMest(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojRep = "P"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub Zbirnidok(ByVal AktMoznost As String)
        Dim InstPoslForm As New ObrZbirniDok(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub ZatvOtvNalog(ByVal AktMoznost As String)
        Dim InstPoslForm As New ObrZatvNalog(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    ''' <summary>
    ''' GrNar follows the Baza and Mask pattern: BazaGrNar is created first and given to MaskGrNar.
    ''' </summary>
    Private Shared Sub GrNar(ByVal AktMoznost As String)
        Dim src As New BazaGrNar
        Dim frm As New MaskGrNar(src, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub ZatvNar(ByVal AktMoznost As String)
        Dim InstPoslForm As New ObrZatvNar(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub ZatvNarZal(ByVal AktMoznost As String)
        Dim InstPoslForm As New ObrZatvNarZal(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    ''' <summary>
    ''' Podelba4 and Podelba5 each pair a numbered Baza class with the Mask of the same number,
    ''' BazaKDrugo4 with MaskKDrugo4 and BazaKDrugo5 with MaskKDrugo5.
    ''' </summary>
    Private Shared Sub Podelba4(ByVal AktMoznost As String)
        Dim src As New BazaKDrugo4
        Dim frm As New MaskKDrugo4(src, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub Podelba5(ByVal AktMoznost As String)
        Dim src As New BazaKDrugo5
        Dim frm As New MaskKDrugo5(src, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' PlanAz, PlanAzGod and PlanPotrSur all build a BazaPlanAz but give it to three different
    ''' masks: MaskPlanAz, MaskPlanAzGod and MaskPlanPvo. Each call makes its own BazaPlanAz, so
    ''' these windows never share one instance.
    ''' </summary>
    Private Shared Sub PlanAz(ByVal AktMoznost As String)
        Dim src As New BazaPlanAz
        Dim frm As New MaskPlanAz(src, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub PlanAzGod(ByVal AktMoznost As String)
        Dim src As New BazaPlanAz
        Dim frm As New MaskPlanAzGod(src, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub PlanPotrSur(ByVal AktMoznost As String)
        Dim src As New BazaPlanAz
        Dim frm As New MaskPlanPvo(src, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub OtvRabNal(ByVal AktMoznost As String)
        Dim src As New BazaRabN
        Dim frm As New MaskRabN(src, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub KBanki(ByVal AktMoznost As String)
        Dim src As New BazaKBanki
        Dim frm As New MaskKBanki(src, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub Banki(ByVal AktMoznost As String)
        Dim src As New BazaBanki
        Dim frm As New MaskBanki(src, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' TrebProiz forwards TrosIliProiz as the third MaskDokRabNal argument, so the caller's string
    ''' decides the variant.
    ''' </summary>
    Private Shared Sub TrebProiz(ByVal AktMoznost As String, ByVal TrosIliProiz As String)
        Dim src As New BazaDokRabNal
        Dim frm As New MaskDokRabNal(src, AktMoznost, TrosIliProiz, "")
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' LogOffOn ignores AktMoznost, opens no window and leaves PoslForm unchanged. The call is
    ''' qualified with modPrv because an unqualified LogOffOn inside this class resolves to this
    ''' same-named method first.
    ''' </summary>
    Private Shared Sub LogOffOn(ByVal AktMoznost As String)
        modPrv.LogOffOn()
    End Sub

    Private Shared Sub FixTekst(ByVal AktMoznost As String, ByVal PodTip As String)
        Dim src As New BazaFixTekst
        Dim frm As New MaskFixTekst(src, AktMoznost, PodTip)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' PodelArt1 through PodelArt5 differ only in the third MaskDrugoX argument, "1" to "5". Each
    ''' builds its own BazaDrugoX.
    ''' </summary>
    Private Shared Sub PodelArt1(ByVal AktMoznost As String)
        Dim src As New BazaDrugoX
        Dim frm As New MaskDrugoX(src, AktMoznost, "1")
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub PodelArt2(ByVal AktMoznost As String)
        Dim src As New BazaDrugoX
        Dim frm As New MaskDrugoX(src, AktMoznost, "2")
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub PodelArt3(ByVal AktMoznost As String)
        Dim src As New BazaDrugoX
        Dim frm As New MaskDrugoX(src, AktMoznost, "3")
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub PodelArt4(ByVal AktMoznost As String)
        Dim src As New BazaDrugoX
        Dim frm As New MaskDrugoX(src, AktMoznost, "4")
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub PodelArt5(ByVal AktMoznost As String)
        Dim src As New BazaDrugoX
        Dim frm As New MaskDrugoX(src, AktMoznost, "5")
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' AktLevo ignores AktMoznost, opens nothing and leaves PoslForm as it is. It only calls
    ''' MeniLevo.AktDeaktToggle, once per call.
    ''' </summary>
    Private Shared Sub AktLevo(ByVal AktMoznost As String)
        MeniLevo.AktDeaktToggle()
    End Sub

    ''' <summary>
    ''' FixMatDok, FixMatDrgIzl and FixMatVlz share BazaDokr and MaskDokr. The only difference is
    ''' the TipoviMaskaDokr value passed: IzlFriFix, FixDrgFri or VlzFri.
    ''' </summary>
    Private Shared Sub FixMatDok(ByVal AktMoznost As String)
        Dim src As New BazaDokr
        Dim frm As New MaskDokr(src, AktMoznost, MaskDokr.TipoviMaskaDokr.IzlFriFix)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub FixMatDrgIzl(ByVal AktMoznost As String)
        Dim src As New BazaDokr
        Dim frm As New MaskDokr(src, AktMoznost, MaskDokr.TipoviMaskaDokr.FixDrgFri)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub FixMatVlz(ByVal AktMoznost As String)
        Dim src As New BazaDokr
        Dim frm As New MaskDokr(src, AktMoznost, MaskDokr.TipoviMaskaDokr.VlzFri)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' NarSkr and NarSkrM both pass "S" to MaskNar. NarSkrM adds two more string arguments, "506"
    ''' and "10", which NarSkr omits.
    ''' </summary>
    Private Shared Sub NarSkr(ByVal AktMoznost As String)
        Dim src As New BazaNaracki
        Dim frm As New MaskNar(src, AktMoznost, "S")
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub NarSkrM(ByVal AktMoznost As String)
        Dim src As New BazaNaracki
        Dim frm As New MaskNar(src, AktMoznost, "S", "506", "10")
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' PodgCenPoKomint takes "S" here and "P" in PregCenPoKomint.
    ''' </summary>
    Private Shared Sub SpecCenPoKomint(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgCenPoKomint(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojIzv = "S"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub PregCenPoKomint(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgCenPoKomint(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojIzv = "P"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub AnalBlokKom(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgBlokKom(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub AMDVreme(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgAMDVreme(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    ''' <summary>
    ''' KoeNagraduvanje picks the class. "SL" opens PodgNagrPatn2; any other value, including
    ''' Nothing, opens PodgNagrPatn. For example, "SL" gives PodgNagrPatn2 and "S" gives
    ''' PodgNagrPatn. Each branch declares its own InstPoslForm because the two variables have
    ''' different types.
    ''' </summary>
    Private Shared Sub NagrPat(ByVal AktMoznost As String, ByVal KoeNagraduvanje As String)
        If KoeNagraduvanje = "SL" Then
            Dim InstPoslForm As New PodgNagrPatn2(AktMoznost)
            InstPoslForm.MdiParent = oForm
            InstPoslForm.Show()
            PoslForm = InstPoslForm
        Else
            Dim InstPoslForm As New PodgNagrPatn(AktMoznost)
            InstPoslForm.MdiParent = oForm
            InstPoslForm.Show()
            PoslForm = InstPoslForm
        End If
    End Sub

    ''' <summary>
    ''' VnesCenPoKomint builds a BazaCenovnik and passes it to MaskCenovnik.
    ''' </summary>
    Private Shared Sub VnesCenPoKomint(ByVal AktMoznost As String)
        Dim src As New BazaCenovnik
        Dim frm As New MaskCenovnik(src, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub IzramniNalozi(ByVal AktMoznost As String)
        Dim InstPoslForm As New ObrIzrNal(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    ''' <summary>
    ''' PodgKorisnici is opened by six methods with the codes "S", "P", "D", "K", "SK" and "KP".
    ''' These methods set KojIzv before MdiParent, unlike most others, but both assignments still
    ''' come before Show.
    ''' </summary>
    Private Shared Sub SpecKor(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgKorisnici(AktMoznost)
        InstPoslForm.KojIzv = "S"
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub PreglKor(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgKorisnici(AktMoznost)
        InstPoslForm.KojIzv = "P"
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub DnPromKor(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgKorisnici(AktMoznost)
        InstPoslForm.KojIzv = "D"
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub KartKor(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgKorisnici(AktMoznost)
        InstPoslForm.KojIzv = "K"
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub SpecKomKor(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgKorisnici(AktMoznost)
        InstPoslForm.KojIzv = "SK"
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub KontrPreglKor(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgKorisnici(AktMoznost)
        InstPoslForm.KojIzv = "KP"
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    ''' <summary>
    ''' VnesKor reads the "korsooe" value through TekParam.ZemiStr on every call. "D" opens
    ''' MaskKartKor1 over BazaKartKor1; any other value opens MaskKartKor over BazaKartKor.
    ''' </summary>
    Private Shared Sub VnesKor(ByVal AktMoznost As String)
        Dim KorSoOE As String = TekParam.ZemiStr("korsooe")
        If KorSoOE = "D" Then
            Dim src As New BazaKartKor1
            Dim frm As New MaskKartKor1(src, AktMoznost)
            frm.MdiParent = oForm
            frm.Show()
            PoslForm = frm
        Else
            Dim src As New BazaKartKor
            Dim frm As New MaskKartKor(src, AktMoznost)
            frm.MdiParent = oForm
            frm.Show()
            PoslForm = frm
        End If
    End Sub

    Private Shared Sub FiTabela(ByVal AktMoznost As String)
        Dim src As New BazaFiTab
        Dim frm As New MaskFiTab(src, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub DnIzvDistr(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgDnIzvDistrib(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub KumulProd(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgKumulProd(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    ''' <summary>
    ''' PodgSalesToTrade is shared by four entries. SalesTrade, SalesTradeChannel, MesPoKanali and
    ''' MesPoTipKup write "STT", "STTC", "KAN" and "TIP" to KojIzv.
    ''' </summary>
    Private Shared Sub SalesTrade(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgSalesToTrade(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojIzv = "STT"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub SalesTradeChannel(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgSalesToTrade(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojIzv = "STTC"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub MesPoKanali(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgSalesToTrade(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojIzv = "KAN"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

    Private Shared Sub MesPoTipKup(ByVal AktMoznost As String)
        Dim InstPoslForm As New PodgSalesToTrade(AktMoznost)
        InstPoslForm.MdiParent = oForm
        InstPoslForm.KojIzv = "TIP"
        InstPoslForm.Show()
        PoslForm = InstPoslForm
    End Sub

End Class
