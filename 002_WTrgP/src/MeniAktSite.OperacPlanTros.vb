' Opens one window per call. Each private shared handler builds a form, passes it the AktMoznost
' string, makes it an MDI child of the shared [oForm], shows it, and stores it in the shared
' PoslForm. Some forms also receive a data object that the handler has just created, and some
' receive a fixed property or constructor value before Show. Every handler overwrites PoslForm, so
' that field holds only the window opened most recently by any handler in the class. Because the
' handlers are Private, only code inside MeniAktSite, including its other partial parts, can call
' them. VnesMultiscan is the exception: it shows its window modally and disposes it before
' recording it.
Partial Public Class MeniAktSite
    ''' <summary>
    ''' The handler name and the class it opens (PodgAnalAkt) differ. A search for the class name
    ''' will not lead to this handler.
    ''' </summary>
    Private Shared Sub PregledAnalAkt(ByVal AktMoznost As String)
        Dim FPregAnAkt As New PodgAnalAkt(AktMoznost)
        ' MdiParent is assigned before Show, so the window first appears inside [oForm] rather
        ' than as a separate top-level window.
        FPregAnAkt.MdiParent = [oForm]
        ' Show is non-modal and returns at once. The caller therefore goes on without waiting, and
        ' PoslForm is set while the window is still open.
        FPregAnAkt.Show()
        ' Overwrites the shared PoslForm. Replacing the reference does not close the window
        ' recorded before; that window stays open but is no longer reachable through this field.
        PoslForm = FPregAnAkt
    End Sub
    Private Shared Sub EksportCALNORELCydelix(ByVal AktMoznost As String)
        Dim FEksportCALNORELCydelix As New ObrExportCALNORELCydelix(AktMoznost)

        ' Follows the same order as every non-modal handler here: construct with AktMoznost, set
        ' MdiParent, Show, then record in PoslForm.
        FEksportCALNORELCydelix.MdiParent = [oForm]
        FEksportCALNORELCydelix.Show()
        PoslForm = FEksportCALNORELCydelix
    End Sub
    Private Shared Sub PodgNeskeniraniFriz(ByVal AktMoznost As String)
        Dim FPodgNeskeniraniFriz As New PodgNeskeniraniFriz(AktMoznost)

        FPodgNeskeniraniFriz.MdiParent = [oForm]
        FPodgNeskeniraniFriz.Show()
        PoslForm = FPodgNeskeniraniFriz
    End Sub
    Private Shared Sub ZatvKursRazl(ByVal AktMoznost As String)
        Dim FZatvKursRazl As New ObrZatvKursRazl(AktMoznost)

        FZatvKursRazl.MdiParent = [oForm]
        FZatvKursRazl.Show()
        PoslForm = FZatvKursRazl
    End Sub
    Private Shared Sub EksportPellaria(ByVal AktMoznost As String)
        Dim FEksportPellaria As New ObrExportPellaria(AktMoznost)

        FEksportPellaria.MdiParent = [oForm]
        FEksportPellaria.Show()
        PoslForm = FEksportPellaria
    End Sub
    Private Shared Sub ObrImpArtExcelWeld(ByVal AktMoznost As String)
        Dim FImpArtWeld As New ObrImpArtExcelWeld(AktMoznost)

        FImpArtWeld.MdiParent = [oForm]
        FImpArtWeld.Show()
        PoslForm = FImpArtWeld
    End Sub
    Private Shared Sub PodgIzvMargentTrans(ByVal AktMoznost As String)
        Dim FIzvMargTrans As New PodgIzvMargentTrans(AktMoznost)

        FIzvMargTrans.MdiParent = [oForm]
        FIzvMargTrans.Show()
        PoslForm = FIzvMargTrans
    End Sub
    Private Shared Sub PreglAPFKomerc(ByVal AktMoznost As String)
        Dim FPregAPFK As New PodgAPFKomerc(AktMoznost)

        FPregAPFK.MdiParent = [oForm]
        FPregAPFK.Show()
        PoslForm = FPregAPFK
    End Sub
    Private Shared Sub VnesDrQualerexStapki(ByVal AktMoznost As String)
        Dim FVnesDrQualerexStapki As MaskKStapki1
        ' The data object is created here, one per call, and handed to the form's constructor
        ' along with AktMoznost. Two windows opened by two calls therefore never receive the same
        ' object from this handler.
        Dim BazaDrQualerexStapki As New BazaKStapki1

        FVnesDrQualerexStapki = New MaskKStapki1(BazaDrQualerexStapki, AktMoznost)

        FVnesDrQualerexStapki.MdiParent = [oForm]
        FVnesDrQualerexStapki.Show()
        PoslForm = FVnesDrQualerexStapki
    End Sub
    Private Shared Sub PodgZalAltKolic(ByVal AktMoznost As String)
        Dim FPodgZALT As New PodgZalAltKolic(AktMoznost)

        FPodgZALT.MdiParent = [oForm]
        FPodgZALT.Show()
        PoslForm = FPodgZALT
    End Sub
    Private Shared Sub PromenaFaktBroj(ByVal AktMoznost As String)
        ' The handler is named for its purpose, but it opens the ObrPromKnizDok class.
        Dim FPromFaktBroj As New ObrPromKnizDok(AktMoznost)

        FPromFaktBroj.MdiParent = [oForm]
        ' KojIzv is set before Show, so its value is already in place when the form's Load event
        ' runs during the first Show. This handler always opens ObrPromKnizDok with "P".
        FPromFaktBroj.KojIzv = "P"
        FPromFaktBroj.Show()
        PoslForm = FPromFaktBroj
    End Sub
    Private Shared Sub DM5EKSS(ByVal AktMoznost As String)
        Dim FDM5EKSS As New PodgPrometDM5(AktMoznost)

        FDM5EKSS.MdiParent = [oForm]
        ' Same pattern with KojIzv set to "EKSS" before Show. Another handler opening
        ' PodgPrometDM5 differently would differ only in this string.
        FDM5EKSS.KojIzv = "EKSS"
        FDM5EKSS.Show()
        PoslForm = FDM5EKSS
    End Sub
    Private Shared Sub ObrProvSostCena(ByVal AktMoznost As String)
        Dim FObrProvSostCena As New ObrProvSostCena(AktMoznost)

        FObrProvSostCena.MdiParent = [oForm]
        FObrProvSostCena.Show()
        PoslForm = FObrProvSostCena
    End Sub
    Private Shared Sub MaskNormPresmTros(ByVal AktMoznost As String)
        Dim FVnesNormPresmTros As MaskNormPresmTros
        ' Entry handlers pair a Mask form with a Baza object created on the spot. Both the form
        ' and the object are new on every call.
        Dim BazaNormPresmTros As New BazaNormPresmTros

        FVnesNormPresmTros = New MaskNormPresmTros(BazaNormPresmTros, AktMoznost)

        FVnesNormPresmTros.MdiParent = [oForm]
        FVnesNormPresmTros.Show()
        PoslForm = FVnesNormPresmTros
    End Sub
    Private Shared Sub MaskGrDiviz(ByVal AktMoznost As String)
        Dim FVnesGrDiviz As MaskGrDiviz
        Dim BazaGrDiviz As New BazaGrDiviz

        FVnesGrDiviz = New MaskGrDiviz(BazaGrDiviz, AktMoznost)

        FVnesGrDiviz.MdiParent = [oForm]
        FVnesGrDiviz.Show()
        PoslForm = FVnesGrDiviz
    End Sub
    Private Shared Sub MaskMasinaVid(ByVal AktMoznost As String)
        Dim FVnesMasinaVid As MaskMasinaVid
        Dim BazaMasinaVid As New BazaMasinaVid

        FVnesMasinaVid = New MaskMasinaVid(BazaMasinaVid, AktMoznost)

        FVnesMasinaVid.MdiParent = [oForm]
        FVnesMasinaVid.Show()
        PoslForm = FVnesMasinaVid
    End Sub
    Private Shared Sub VnesElekLabeli(ByVal AktMoznost As String)
        Dim FVnesElekLabeli As MaskElekLabeli
        Dim BazaElekLabeli As New BazaElekLabeli

        FVnesElekLabeli = New MaskElekLabeli(BazaElekLabeli, AktMoznost)

        FVnesElekLabeli.MdiParent = [oForm]
        FVnesElekLabeli.Show()
        PoslForm = FVnesElekLabeli
    End Sub
    Private Shared Sub ElekLabeliZal(ByVal AktMoznost As String)
        Dim FPodgZBarC As New PodgElekLabeli(AktMoznost)

        ' ElekLabeliZal and ElekLabeliRazl open the same PodgElekLabeli class and differ only in
        ' Etik: "Zal" here and "Razl" below. Etik is assigned before Show so the form has it when
        ' it loads.
        FPodgZBarC.Etik = "Zal"
        FPodgZBarC.MdiParent = [oForm]
        FPodgZBarC.Show()
        PoslForm = FPodgZBarC
    End Sub
    Private Shared Sub ElekLabeliRazl(ByVal AktMoznost As String)
        Dim FPodgZBarC As New PodgElekLabeli(AktMoznost)

        ' The only difference from ElekLabeliZal is this value. Everything else, including the
        ' local name FPodgZBarC, is the same.
        FPodgZBarC.Etik = "Razl"
        FPodgZBarC.MdiParent = [oForm]
        FPodgZBarC.Show()
        PoslForm = FPodgZBarC
    End Sub
    Private Shared Sub MaskPlanTrosM(ByVal AktMoznost As String)
        Dim FVnesPlTrosM As MaskPlanTrosM
        Dim BazaPlanTrosM As New BazaPlanTrosM

        FVnesPlTrosM = New MaskPlanTrosM(BazaPlanTrosM, AktMoznost)

        FVnesPlTrosM.MdiParent = [oForm]
        FVnesPlTrosM.Show()
        PoslForm = FVnesPlTrosM
    End Sub
    Private Shared Sub VnesOperacGr(ByVal AktMoznost As String)
        Dim FVnesOperGr As MaskOperacGr
        Dim BazaOperacGr As New BazaOperacGr

        FVnesOperGr = New MaskOperacGr(BazaOperacGr, AktMoznost)

        FVnesOperGr.MdiParent = [oForm]
        FVnesOperGr.Show()
        PoslForm = FVnesOperGr
    End Sub
    Private Shared Sub VnesOperac(ByVal AktMoznost As String)
        Dim FVnesOper As MaskOperac
        Dim BazaOperac As New BazaOperac

        FVnesOper = New MaskOperac(BazaOperac, AktMoznost)

        FVnesOper.MdiParent = [oForm]
        FVnesOper.Show()
        PoslForm = FVnesOper
    End Sub
    Private Shared Sub VnesPlanRabPoOper(ByVal AktMoznost As String)
        Dim FVnesRabPoOper As MaskPlanRabPoOper
        Dim BazaRabPoOper As New BazaPlanRabPoOper

        FVnesRabPoOper = New MaskPlanRabPoOper(BazaRabPoOper, AktMoznost)

        FVnesRabPoOper.MdiParent = [oForm]
        ' This is the only handler in the class that calls MeniLevo.DeaktLevo. The call comes
        ' after MdiParent is set and before Show, so it runs before the new window appears.
        MeniLevo.DeaktLevo()
        FVnesRabPoOper.Show()
        PoslForm = FVnesRabPoOper
    End Sub
    Private Shared Sub PodgIzvPoVrstiNaTrosok(ByVal AktMoznost As String)
        Dim FPodgIzvPoVrstiNaTrosok As New PodgIzvPoVrstiNaTrosok(AktMoznost)

        FPodgIzvPoVrstiNaTrosok.MdiParent = [oForm]
        FPodgIzvPoVrstiNaTrosok.Show()
        PoslForm = FPodgIzvPoVrstiNaTrosok
    End Sub
    Private Shared Sub PodgPlanRabPoOper(ByVal AktMoznost As String)
        Dim FPodgPlanRabPoOper As New PodgRabPoOper(AktMoznost)

        ' PodgPlanRabPoOper and PodgRabPoOper both open the PodgRabPoOper form. KojIzv, "plan"
        ' here and "rab" below, is the only thing that separates them.
        FPodgPlanRabPoOper.KojIzv = "plan"
        FPodgPlanRabPoOper.MdiParent = [oForm]
        FPodgPlanRabPoOper.Show()
        PoslForm = FPodgPlanRabPoOper
    End Sub
    Private Shared Sub PodgRabPoOper(ByVal AktMoznost As String)
        Dim FPodgRabPoOper As New PodgRabPoOper(AktMoznost)

        FPodgRabPoOper.KojIzv = "rab"
        FPodgRabPoOper.MdiParent = [oForm]
        FPodgRabPoOper.Show()
        PoslForm = FPodgRabPoOper
    End Sub
    ''' <summary>
    ''' Unlike most handlers, this one takes TipMask and two identifiers supplied as strings. The
    ''' caller provides all three, and the strings are converted to integers here, not by the
    ''' caller.
    ''' </summary>
    Private Shared Sub MaskRabPoOperReal(ByVal AktMoznost As String, ByVal TipMask As Integer, ByVal wSifra_OE As String, ByVal wBroj_Dok As String)
        Dim FVnesRabPoOperReal As MaskRabPoOperReal
        Dim BazaRabPoOperReal As New BazaRabPoOperReal

        ' Konv.ObjVoInt turns wSifra_OE and wBroj_Dok into integers before they reach the
        ' constructor. The arguments go in positional order: data object, AktMoznost, TipMask,
        ' wSifra_OE, then wBroj_Dok.
        FVnesRabPoOperReal = New MaskRabPoOperReal(BazaRabPoOperReal, AktMoznost, TipMask, Konv.ObjVoInt(wSifra_OE), Konv.ObjVoInt(wBroj_Dok))

        FVnesRabPoOperReal.MdiParent = [oForm]
        FVnesRabPoOperReal.Show()
        PoslForm = FVnesRabPoOperReal
    End Sub
    Private Shared Sub ObrKnizPromet(ByVal AktMoznost As String)
        ' Opens ObrKnizPromet with only AktMoznost. No extra property is set before Show.
        Dim FObrKnizP As New ObrKnizPromet(AktMoznost)

        FObrKnizP.MdiParent = [oForm]
        FObrKnizP.Show()
        PoslForm = FObrKnizP
    End Sub
    Private Shared Sub ProdSporedbaAkcArt(ByVal AktMoznost As String)
        Dim FPodgSpProdAA As New PodgProdSporedbaAkcArt(AktMoznost)

        FPodgSpProdAA.MdiParent = [oForm]
        FPodgSpProdAA.Show()
        PoslForm = FPodgSpProdAA
    End Sub
    Private Shared Sub SifrStilovi(ByVal AktMoznost As String)
        Dim FSifrStilovi As MaskStilovi
        Dim BazaStilovi As New BazaStilovi

        FSifrStilovi = New MaskStilovi(BazaStilovi, AktMoznost)

        FSifrStilovi.MdiParent = [oForm]
        FSifrStilovi.Show()
        PoslForm = FSifrStilovi
    End Sub
    Private Shared Sub SmeniBrNal(ByVal AktMoznost As String)
        ' The handler name and the class (ObrSmeniBrNal) differ, as they do for many handlers
        ' here.
        Dim FSmBrNal As New ObrSmeniBrNal(AktMoznost)

        FSmBrNal.MdiParent = [oForm]
        FSmBrNal.Show()
        PoslForm = FSmBrNal
    End Sub
    Private Shared Sub PodgIzvGratisi(ByVal AktMoznost As String)
        Dim FIzvGratisi As New PodgIzvGratisi(AktMoznost)

        FIzvGratisi.MdiParent = [oForm]
        FIzvGratisi.Show()
        PoslForm = FIzvGratisi
    End Sub
    Private Shared Sub PreglPDVPrijava(ByVal AktMoznost As String)
        Dim FPreglPDVPr As New PodgPDVPrijava(AktMoznost)

        FPreglPDVPr.MdiParent = [oForm]
        FPreglPDVPr.Show()
        PoslForm = FPreglPDVPr
    End Sub
    Private Shared Sub PreglPlanOstvZIK(ByVal AktMoznost As String)
        Dim FPreglPlanObZIK As New PodgPlanOstvZIK(AktMoznost)

        FPreglPlanObZIK.MdiParent = [oForm]
        FPreglPlanObZIK.Show()
        PoslForm = FPreglPlanObZIK
    End Sub
    Private Shared Sub MaskPlanTrosMTabela(ByVal AktMoznost As String)
        Dim FVnesPlTrosMTabela As MaskPlanTrosMTabela
        Dim BazaPlanTrosMTabela As New BazaPlanTrosMTabela

        FVnesPlTrosMTabela = New MaskPlanTrosMTabela(BazaPlanTrosMTabela, AktMoznost)

        FVnesPlTrosMTabela.MdiParent = [oForm]
        FVnesPlTrosMTabela.Show()
        PoslForm = FVnesPlTrosMTabela
    End Sub
    Private Shared Sub PodgPreglNeraspKont(ByVal AktMoznost As String)
        Dim FPodgPreglNer As New PodgPreglNeraspKont(AktMoznost)

        FPodgPreglNer.MdiParent = [oForm]
        FPodgPreglNer.Show()
        PoslForm = FPodgPreglNer
    End Sub
    Private Shared Sub FKluc(ByVal AktMoznost As String)
        Dim FVnesFKluc As MaskFKluc
        Dim BazaFKluc As New BazaFKluc

        FVnesFKluc = New MaskFKluc(BazaFKluc, AktMoznost)

        FVnesFKluc.MdiParent = [oForm]
        FVnesFKluc.Show()
        PoslForm = FVnesFKluc
    End Sub
    Private Shared Sub ObrPlanRabPoOperVoReal(ByVal AktMoznost As String)
        Dim FObrPlanRabPoOperVoReal As New ObrPlanRabPoOperVoReal(AktMoznost)

        FObrPlanRabPoOperVoReal.MdiParent = [oForm]
        FObrPlanRabPoOperVoReal.Show()
        PoslForm = FObrPlanRabPoOperVoReal
    End Sub
    ''' <summary>
    ''' The handler name and the window class (PodgLorreRenIzvestai) differ. Callers find this by
    ''' the handler name, so renaming either one does not affect the other.
    ''' </summary>
    Private Shared Sub IzvestaiLorreto(ByVal AktMoznost As String)
        Dim FPodgIzvLorreRen As New PodgLorreRenIzvestai(AktMoznost)

        FPodgIzvLorreRen.MdiParent = [oForm]
        FPodgIzvLorreRen.Show()
        PoslForm = FPodgIzvLorreRen
    End Sub
    Private Shared Sub MaskTrosVCeni(ByVal AktMoznost As String)
        Dim FVnesTrosVCeni As MaskTrosVCeni
        Dim BazaTrosVCeni As New BazaTrosVCeni

        FVnesTrosVCeni = New MaskTrosVCeni(BazaTrosVCeni, AktMoznost)

        FVnesTrosVCeni.MdiParent = [oForm]
        FVnesTrosVCeni.Show()
        PoslForm = FVnesTrosVCeni
    End Sub
    Private Shared Sub MaskArtTrosVid(ByVal AktMoznost As String)
        Dim FVnesArtTrosVid As MaskArtTrosVid
        Dim BazaArtTrosVid As New BazaArtTrosVid

        FVnesArtTrosVid = New MaskArtTrosVid(BazaArtTrosVid, AktMoznost)

        FVnesArtTrosVid.MdiParent = [oForm]
        FVnesArtTrosVid.Show()
        PoslForm = FVnesArtTrosVid
    End Sub
    Private Shared Sub ObrPresmNabCenGotProiz(ByVal AktMoznost As String)
        Dim FObrPresmNabCenGotProiz As New ObrPresmNabCenGotProiz(AktMoznost)

        FObrPresmNabCenGotProiz.MdiParent = [oForm]
        FObrPresmNabCenGotProiz.Show()
        PoslForm = FObrPresmNabCenGotProiz
    End Sub
    Private Shared Sub ObrGenerOdobrZaArtPoDob(ByVal AktMoznost As String)
        ' Opens ObrGenerOdobrArt, whose name is shorter than the handler's. The constructor still
        ' receives only AktMoznost.
        Dim FObrGenerOdobrZaArtPoDob As New ObrGenerOdobrArt(AktMoznost)

        FObrGenerOdobrZaArtPoDob.MdiParent = [oForm]
        FObrGenerOdobrZaArtPoDob.Show()
        PoslForm = FObrGenerOdobrZaArtPoDob
    End Sub
    Private Shared Sub PodgPreglNabCenaGotProiz(ByVal AktMoznost As String)
        Dim FPodgNabCenGotPr As New PodgPreglNabCenaGotProiz(AktMoznost)

        FPodgNabCenGotPr.MdiParent = [oForm]
        FPodgNabCenGotPr.Show()
        PoslForm = FPodgNabCenGotPr
    End Sub
    Private Shared Sub PodgProvPriem(ByVal AktMoznost As String)
        Dim FPodgProvPriem As New PodgProvPriem(AktMoznost)

        FPodgProvPriem.MdiParent = [oForm]
        FPodgProvPriem.Show()
        PoslForm = FPodgProvPriem
    End Sub
    Private Shared Sub ObrImpArtExcelBelnotra(ByVal AktMoznost As String)
        Dim FImpArtBelnotra As New ObrImpArtExcelBelnotra(AktMoznost)

        FImpArtBelnotra.MdiParent = [oForm]
        FImpArtBelnotra.Show()
        PoslForm = FImpArtBelnotra
    End Sub
    Private Shared Sub PreglIzvKrs(ByVal AktMoznost As String)
        Dim FPodgIzvKrs As New PodgIzvKrs(AktMoznost)

        FPodgIzvKrs.MdiParent = [oForm]
        FPodgIzvKrs.Show()
        PoslForm = FPodgIzvKrs
    End Sub
    Private Shared Sub PreglRabNalServZIK(ByVal AktMoznost As String)
        Dim FPodgPregRNalSZIK As New PodgPreglServisZIK(AktMoznost)

        FPodgPregRNalSZIK.MdiParent = [oForm]
        FPodgPregRNalSZIK.Show()
        PoslForm = FPodgPregRNalSZIK
    End Sub
    Private Shared Sub PodOperac(ByVal AktMoznost As String)
        Dim FVnesPodOper As MaskPodOperac
        Dim BazaPodOperac As New BazaPodOperac

        FVnesPodOper = New MaskPodOperac(BazaPodOperac, AktMoznost)

        FVnesPodOper.MdiParent = [oForm]
        FVnesPodOper.Show()
        PoslForm = FVnesPodOper
    End Sub
    Private Shared Sub PromCenaPoStilLanvenex(ByVal AktMoznost As String)
        Dim FPromCenaPoStilLanvenex As New ObrPromCenaStilLanvenex(AktMoznost)

        FPromCenaPoStilLanvenex.MdiParent = [oForm]
        FPromCenaPoStilLanvenex.Show()
        PoslForm = FPromCenaPoStilLanvenex
    End Sub
    Private Shared Sub PreglPlanTrosMesto(ByVal AktMoznost As String)
        Dim FPlanTrosMesto As New PodgPlanTrosMesto(AktMoznost)

        FPlanTrosMesto.MdiParent = [oForm]
        FPlanTrosMesto.Show()
        PoslForm = FPlanTrosMesto
    End Sub
    Private Shared Sub ObrabKnizRazlFin(ByVal AktMoznost As String)
        Dim FObrabKnizRazlFin As New ObrKnizRazlFin(AktMoznost)

        FObrabKnizRazlFin.MdiParent = [oForm]
        FObrabKnizRazlFin.Show()
        PoslForm = FObrabKnizRazlFin
    End Sub
    Private Shared Sub PriemServisRabNal_ZIK(ByVal AktMoznost As String, ByVal wSistemAlt As String)
        Dim FRabNServis As MaskRabNServis
        Dim BazaRabNalServ As New BazaRabN

        ' Passes a fixed "P" as the third constructor argument and forwards wSistemAlt unchanged
        ' as the fourth. The data object type is BazaRabN, whose name does not match the form
        ' class name as it does in the other entry handlers.
        FRabNServis = New MaskRabNServis(BazaRabNalServ, AktMoznost, "P", wSistemAlt)

        FRabNServis.MdiParent = [oForm]
        FRabNServis.Show()
        PoslForm = FRabNServis
    End Sub
    Private Shared Sub PreglParcSrab(ByVal AktMoznost As String)
        Dim FPregSRab As New PodgIzvParcSrab(AktMoznost)

        FPregSRab.MdiParent = [oForm]
        FPregSRab.Show()
        PoslForm = FPregSRab
    End Sub
    Private Shared Sub PreglRabSrab(ByVal AktMoznost As String)
        ' Reuses the local name FPregSRab from PreglParcSrab but opens a different class,
        ' PodgIzvRabSrab. The two handlers share nothing except [oForm] and PoslForm.
        Dim FPregSRab As New PodgIzvRabSrab(AktMoznost)

        FPregSRab.MdiParent = [oForm]
        FPregSRab.Show()
        PoslForm = FPregSRab
    End Sub
    Private Shared Sub SifrarnikRasa(ByVal AktMoznost As String)
        Dim FSifrRasa As MaskRasa
        Dim BazaRasa As New BazaRasa

        FSifrRasa = New MaskRasa(BazaRasa, AktMoznost)

        FSifrRasa.MdiParent = [oForm]
        FSifrRasa.Show()
        PoslForm = FSifrRasa
    End Sub
    Private Shared Sub VnesKDrugo11(ByVal AktMoznost As String)
        Dim FVnesKD As MaskKDrugoX
        ' The same value, 11, goes to both BazaKDrugoX and MaskKDrugoX. VnesKDrugo12 repeats this
        ' with 12, so each variant passes one value to both constructors.
        Dim BazaKDrugoX As New BazaKDrugoX(11)

        FVnesKD = New MaskKDrugoX(BazaKDrugoX, AktMoznost, 11)

        FVnesKD.MdiParent = [oForm]
        FVnesKD.Show()
        PoslForm = FVnesKD
    End Sub
    Private Shared Sub VnesKDrugo12(ByVal AktMoznost As String)
        Dim FVnesKD As MaskKDrugoX
        ' Must stay in step with the MaskKDrugoX call two lines below, which receives the same 12.
        Dim BazaKDrugoX As New BazaKDrugoX(12)

        FVnesKD = New MaskKDrugoX(BazaKDrugoX, AktMoznost, 12)

        FVnesKD.MdiParent = [oForm]
        FVnesKD.Show()
        PoslForm = FVnesKD
    End Sub
    Private Shared Sub AMSmeniKupDob(ByVal AktMoznost As String)
        ' The handler name and the class (ObrSmeniBilans) differ, so searching for either name
        ' will not find the other.
        Dim FAMSmeniKupDob As New ObrSmeniBilans(AktMoznost)

        FAMSmeniKupDob.MdiParent = [oForm]
        FAMSmeniKupDob.Show()
        PoslForm = FAMSmeniKupDob
    End Sub
    Private Shared Sub DiviziiSoOpcija(ByVal AktMoznost As String, ByVal Opcija As String)
        Dim FDivizii As MaskDivizii
        Dim BazaDivizii As New BazaDivizii
        ' Opcija is passed through unchanged as the third constructor argument. This handler fixes
        ' no value of its own, so each caller decides it.
        FDivizii = New MaskDivizii(BazaDivizii, AktMoznost, Opcija)
        FDivizii.MdiParent = [oForm]
        FDivizii.Show()
        PoslForm = FDivizii
    End Sub
    Private Shared Sub PodgNabCenaGotProizTrosok(ByVal AktMoznost As String)
        Dim FPodgNabCTRosok As New PodgNabCenaGotProizTrosok(AktMoznost)

        FPodgNabCTRosok.MdiParent = [oForm]
        FPodgNabCTRosok.Show()
        PoslForm = FPodgNabCTRosok
    End Sub
    Private Shared Sub VnesDokrStocar(ByVal AktMoznost As String)
        Dim FVnesDokrStocar As MaskDokrStocar
        Dim BazaDokrStocar As New BazaDokrStocar

        FVnesDokrStocar = New MaskDokrStocar(BazaDokrStocar, AktMoznost)

        FVnesDokrStocar.MdiParent = [oForm]
        FVnesDokrStocar.Show()
        PoslForm = FVnesDokrStocar
    End Sub
    Private Shared Sub PreglAnalDokStocar(ByVal AktMoznost As String)
        Dim FPodgAnalDokStocar As New PodgAnalDokStocar(AktMoznost)

        FPodgAnalDokStocar.MdiParent = [oForm]
        FPodgAnalDokStocar.Show()
        PoslForm = FPodgAnalDokStocar
    End Sub
    Private Shared Sub VnesMultiscan(ByVal AktMoznost As String)
        ' No MdiParent is set. WinForms does not allow a form that is an MDI child to be shown
        ' with ShowDialog and raises an exception if it is tried.
        Dim FMaskMultiScan As New MaskMultiscan(AktMoznost)
        ' ShowDialog blocks until the window is closed. As a result, PoslForm is assigned only
        ' afterwards and then refers to a window that is no longer on screen and has been
        ' disposed.
        FMaskMultiScan.ShowDialog()
        ' A form shown with ShowDialog is not disposed automatically when it closes, so the
        ' handler disposes it after ShowDialog returns.
        FMaskMultiScan.Dispose()
        PoslForm = FMaskMultiScan
    End Sub
    Private Shared Sub PreglPrevzNeprevzDok(ByVal AktMoznost As String)
        ' Returns to the usual non-modal pattern after the modal handler above: construct, set
        ' MdiParent, Show, record in PoslForm.
        Dim FPodgPNAcc As New PodgPrevzNeprevzDok(AktMoznost)

        FPodgPNAcc.MdiParent = [oForm]
        FPodgPNAcc.Show()
        PoslForm = FPodgPNAcc
    End Sub
    ''' <summary>
    ''' A public delegate type nested in MeniAktSite that takes no parameters and returns nothing.
    ''' Any method with that shape can be attached to an event declared with this type.
    ''' </summary>
    Public Delegate Sub KrajEventHandler()
End Class
