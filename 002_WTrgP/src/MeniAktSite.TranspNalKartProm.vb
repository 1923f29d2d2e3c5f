' Opens one MDI child window per action code: each private shared sub builds one form with the
' code AktMoznost in its constructor, sets MdiParent to modPrv.oForm, calls Show and stores the
' form in PoslForm. Forms whose class name starts with Mask are built with a newly created Baza
' object as their first argument. Others get only the code, sometimes with a second string.
' Several subs reuse one form class and tell their variants apart either by a string written to
' KojIzv before Show or by an extra constructor argument. DozvOrgArt can refuse to open anything,
' and UslKomercPer builds a DefUslKomerc value from the code before opening its form.
Partial Public Class MeniAktSite

    ''' <summary>
    ''' Every sub here follows the same order. MdiParent is set before Show so the window opens
    ''' inside modPrv.oForm and not as a separate top-level window. PoslForm is written after Show
    ''' and replaces whatever form it held, so it always refers to the last window opened. Show is
    ''' non-modal: the sub returns while the form stays open, and each call opens a new, independent
    ''' instance, even when a window from the same sub is already open.
    ''' </summary>
    Private Shared Sub PreglTranspNal(ByVal AktMoznost As String)
        Dim PregTranspNal As New PodgTranspNal(AktMoznost)
        PregTranspNal.MdiParent = modPrv.oForm
        PregTranspNal.Show()
        PoslForm = PregTranspNal
    End Sub

    Private Shared Sub KomBezProd(ByVal AktMoznost As String)
        Dim KomBezProd As New PodgKomBezProd(AktMoznost)
        KomBezProd.MdiParent = modPrv.oForm
        KomBezProd.Show()
        PoslForm = KomBezProd
    End Sub

    Private Shared Sub SpecKomRok(ByVal AktMoznost As String)
        Dim SpecKomRok As New PodgSpecKomRok(AktMoznost)
        SpecKomRok.MdiParent = modPrv.oForm
        SpecKomRok.Show()
        PoslForm = SpecKomRok
    End Sub

    Private Shared Sub PreglArtBezNorm(ByVal AktMoznost As String)
        Dim PreglArtBezNorm As New PodgArtGrOrg(AktMoznost)
        PreglArtBezNorm.MdiParent = modPrv.oForm
        PreglArtBezNorm.Show()
        PoslForm = PreglArtBezNorm
    End Sub

    Private Shared Sub CenovnikZaliha(ByVal AktMoznost As String)
        Dim CenovnikZaliha As New PodgCenSoZal(AktMoznost)
        CenovnikZaliha.MdiParent = modPrv.oForm
        CenovnikZaliha.Show()
        PoslForm = CenovnikZaliha
    End Sub

    Private Shared Sub ProdPoGrPodg(ByVal AktMoznost As String)
        Dim ProdPoGrPodg As New PodgProdPoGrPodg(AktMoznost)
        ProdPoGrPodg.MdiParent = modPrv.oForm
        ProdPoGrPodg.Show()
        PoslForm = ProdPoGrPodg
    End Sub

    ''' <summary>
    ''' Uses PodgProdGrpBy, a class other than the PodgProdPoGrPodg opened by ProdPoGrPodg just
    ''' above. The two subs share no object or state.
    ''' </summary>
    Private Shared Sub ProdGrpBy(ByVal AktMoznost As String)
        Dim ProdPoGrPodgBy As New PodgProdGrpBy(AktMoznost)
        ProdPoGrPodgBy.MdiParent = modPrv.oForm
        ProdPoGrPodgBy.Show()
        PoslForm = ProdPoGrPodgBy
    End Sub

    Private Shared Sub SostCenOE(ByVal AktMoznost As String)
        Dim SostCenOE As New PodgSostCenOe(AktMoznost)
        SostCenOE.MdiParent = modPrv.oForm
        SostCenOE.Show()
        PoslForm = SostCenOE
    End Sub

    ''' <summary>
    ''' PecOdob and AnalFinOdob both open PodgFinOZ and differ only in KojIzv: "PecFinOdob" here,
    ''' "AnalOdob" there. KojIzv is assigned before Show, so its value is already in place when Show
    ''' raises the form's Load event. Setting it after Show would leave it unset during loading.
    ''' </summary>
    Private Shared Sub PecOdob(ByVal AktMoznost As String)
        Dim PecOdob As New PodgFinOZ(AktMoznost)
        PecOdob.MdiParent = modPrv.oForm
        PecOdob.KojIzv = "PecFinOdob"
        PecOdob.Show()
        PoslForm = PecOdob
    End Sub

    ''' <summary>
    ''' Same construction as PecOdob. Only the KojIzv value "AnalOdob" sets this variant apart.
    ''' </summary>
    Private Shared Sub AnalFinOdob(ByVal AktMoznost As String)
        Dim AnalFinOdob As New PodgFinOZ(AktMoznost)
        AnalFinOdob.MdiParent = modPrv.oForm
        AnalFinOdob.KojIzv = "AnalOdob"
        AnalFinOdob.Show()
        PoslForm = AnalFinOdob
    End Sub

    ''' <summary>
    ''' SalesToTrade, TopCustRep and CallSheet all open PodgManRep and set KojIzv to "STT", "TCR"
    ''' and "CS" respectively. The form class used here is PodgManRep, not the PodgSalesToTrade that
    ''' SoldDistr opens.
    ''' </summary>
    Private Shared Sub SalesToTrade(ByVal AktMoznost As String)
        Dim SalesToTrade As New PodgManRep(AktMoznost)
        SalesToTrade.MdiParent = modPrv.oForm
        SalesToTrade.KojIzv = "STT"
        SalesToTrade.Show()
        PoslForm = SalesToTrade
    End Sub

    ''' <summary>
    ''' Second PodgManRep variant. Only the KojIzv value "TCR" distinguishes it from SalesToTrade
    ''' and CallSheet.
    ''' </summary>
    Private Shared Sub TopCustRep(ByVal AktMoznost As String)
        Dim CustRep As New PodgManRep(AktMoznost)
        CustRep.MdiParent = modPrv.oForm
        CustRep.KojIzv = "TCR"
        CustRep.Show()
        PoslForm = CustRep
    End Sub

    ''' <summary>
    ''' Third PodgManRep variant, with KojIzv "CS". As in the other two, it is assigned before Show.
    ''' </summary>
    Private Shared Sub CallSheet(ByVal AktMoznost As String)
        Dim CallSheet As New PodgManRep(AktMoznost)
        CallSheet.MdiParent = modPrv.oForm
        CallSheet.KojIzv = "CS"
        CallSheet.Show()
        PoslForm = CallSheet
    End Sub

    Private Shared Sub TekZalSoRezZal(ByVal AktMoznost As String)
        Dim TekZalSoRezZal As New PodgZalRezZal(AktMoznost)
        TekZalSoRezZal.MdiParent = modPrv.oForm
        TekZalSoRezZal.Show()
        PoslForm = TekZalSoRezZal
    End Sub

    Private Shared Sub PecRNalPeriod(ByVal AktMoznost As String)
        Dim PecRNalPeriod As New PodgPecRNalPeriod(AktMoznost)
        PecRNalPeriod.MdiParent = modPrv.oForm
        PecRNalPeriod.Show()
        PoslForm = PecRNalPeriod
    End Sub

    ''' <summary>
    ''' KartArtKontrBr and ZalArtKontrBr share PodgEvKontrBr and differ only in KojIzv: "KartArt"
    ''' here, "TekZal" in ZalArtKontrBr.
    ''' </summary>
    Private Shared Sub KartArtKontrBr(ByVal AktMoznost As String)
        Dim KartArtKontrBr As New PodgEvKontrBr(AktMoznost)
        KartArtKontrBr.MdiParent = modPrv.oForm
        KartArtKontrBr.KojIzv = "KartArt"
        KartArtKontrBr.Show()
        PoslForm = KartArtKontrBr
    End Sub

    ''' <summary>
    ''' Same PodgEvKontrBr as KartArtKontrBr, selected by KojIzv "TekZal".
    ''' </summary>
    Private Shared Sub ZalArtKontrBr(ByVal AktMoznost As String)
        Dim ZalArtKontrBr As New PodgEvKontrBr(AktMoznost)
        ZalArtKontrBr.MdiParent = modPrv.oForm
        ZalArtKontrBr.KojIzv = "TekZal"
        ZalArtKontrBr.Show()
        PoslForm = ZalArtKontrBr
    End Sub

    Private Shared Sub AnalKnigaTrg(ByVal AktMoznost As String)
        Dim AnalKnigaTrg As New PodgAnalKnigaTrg(AktMoznost)
        AnalKnigaTrg.MdiParent = modPrv.oForm
        AnalKnigaTrg.Show()
        PoslForm = AnalKnigaTrg
    End Sub

    Private Shared Sub DnZalProd(ByVal AktMoznost As String)
        Dim DnZalProd As New PodgDnZalProd(AktMoznost)
        DnZalProd.MdiParent = modPrv.oForm
        DnZalProd.Show()
        PoslForm = DnZalProd
    End Sub

    Private Shared Sub OznciNePrenesen(ByVal AktMoznost As String)
        Dim OznciNePrenesen As New ObrOznNePren(AktMoznost)
        OznciNePrenesen.MdiParent = modPrv.oForm
        OznciNePrenesen.Show()
        PoslForm = OznciNePrenesen
    End Sub

    Private Shared Sub KonfDat(ByVal AktMoznost As String)
        Dim KonfDat As New ObrKonfDat(AktMoznost)
        KonfDat.MdiParent = modPrv.oForm
        KonfDat.Show()
        PoslForm = KonfDat
    End Sub

    Private Shared Sub PostaviBrNal(ByVal AktMoznost As String)
        Dim PostaviBr As New ObrBrisiAnFinDok(AktMoznost)
        PostaviBr.MdiParent = modPrv.oForm
        PostaviBr.Show()
        PoslForm = PostaviBr
    End Sub

    Private Shared Sub SledenBrDok(ByVal AktMoznost As String)
        Dim SledBr As New ObrSledenBrDok(AktMoznost)
        SledBr.MdiParent = modPrv.oForm
        SledBr.Show()
        PoslForm = SledBr
    End Sub

    Private Shared Sub ObrKonfigIzm(ByVal AktMoznost As String)
        Dim ObrIzmKonf As New ObrKonfigIzm(AktMoznost)
        ObrIzmKonf.MdiParent = modPrv.oForm
        ObrIzmKonf.Show()
        PoslForm = ObrIzmKonf
    End Sub

    ''' <summary>
    ''' KartProm and KartPromPromKom build the same MaskKartProm over a new BazaKartProm and pass
    ''' the caller's PodTip through unchanged. The only difference is the fourth argument: an empty
    ''' string here and "D" in KartPromPromKom.
    ''' </summary>
    Private Shared Sub KartProm(ByVal AktMoznost As String, ByVal PodTip As String)
        Dim BazaKP As New BazaKartProm
        Dim MaskProm As New MaskKartProm(BazaKP, AktMoznost, PodTip, "")
        MaskProm.MdiParent = modPrv.oForm
        MaskProm.Show()
        PoslForm = MaskProm
    End Sub

    ''' <summary>
    ''' Identical to KartProm except that the fourth MaskKartProm argument is "D" and not an empty
    ''' string.
    ''' </summary>
    Private Shared Sub KartPromPromKom(ByVal AktMoznost As String, ByVal PodTip As String)
        Dim BazaKP As New BazaKartProm
        Dim MaskProm As New MaskKartProm(BazaKP, AktMoznost, PodTip, "D")
        MaskProm.MdiParent = modPrv.oForm
        MaskProm.Show()
        PoslForm = MaskProm
    End Sub

    Private Shared Sub KartPromKorGrupno(ByVal AktMoznost As String)
        Dim KartPr As New ObrPromKorNaSka(AktMoznost)
        KartPr.MdiParent = modPrv.oForm
        KartPr.Show()
        PoslForm = KartPr
    End Sub

    ''' <summary>
    ''' GrpUplKor and GrpUplKorFixUpl open different classes, ObrGrupnaUplKor here and
    ''' ObrGrupnaUplKorFixIznos there. The shared local name GrpUpl links nothing between them.
    ''' </summary>
    Private Shared Sub GrpUplKor(ByVal AktMoznost As String)
        Dim GrpUpl As New ObrGrupnaUplKor(AktMoznost)
        GrpUpl.MdiParent = modPrv.oForm
        GrpUpl.Show()
        PoslForm = GrpUpl
    End Sub

    Private Shared Sub GrpUplKorFixUpl(ByVal AktMoznost As String)
        Dim GrpUpl As New ObrGrupnaUplKorFixIznos(AktMoznost)
        GrpUpl.MdiParent = modPrv.oForm
        GrpUpl.Show()
        PoslForm = GrpUpl
    End Sub

    Private Shared Sub StaviUplVoNalog(ByVal AktMoznost As String)
        Dim UplVoNal As New ObrStaviUplVoNal(AktMoznost)
        UplVoNal.MdiParent = modPrv.oForm
        UplVoNal.Show()
        PoslForm = UplVoNal
    End Sub

    ''' <summary>
    ''' The local is named UplVoNal as in StaviUplVoNalog, but the form built is ObrIzvadiUplOdKasa.
    ''' The two subs share no instance.
    ''' </summary>
    Private Shared Sub IzvadiUplOdKasa(ByVal AktMoznost As String)
        Dim UplVoNal As New ObrIzvadiUplOdKasa(AktMoznost)
        UplVoNal.MdiParent = modPrv.oForm
        UplVoNal.Show()
        PoslForm = UplVoNal
    End Sub

    ''' <summary>
    ''' Each call creates its own BazaDoznaki before the mask. Two windows opened by two calls
    ''' therefore each hold a separate Baza object, and the same pattern applies to every Mask sub
    ''' below.
    ''' </summary>
    Private Shared Sub VnesDoznaki(ByVal AktMoznost As String)
        Dim BazaDozn As New BazaDoznaki
        Dim MaskDozna As New MaskDoznaki(BazaDozn, AktMoznost)
        MaskDozna.MdiParent = modPrv.oForm
        MaskDozna.Show()
        PoslForm = MaskDozna
    End Sub

    Private Shared Sub VnesPrevoznik(ByVal AktMoznost As String)
        Dim BazaPrev As New BazaPrevoznik
        Dim MaskPrev As New MaskPrevoznik(BazaPrev, AktMoznost)
        MaskPrev.MdiParent = modPrv.oForm
        MaskPrev.Show()
        PoslForm = MaskPrev
    End Sub

    ''' <summary>
    ''' Acts only when TekParam.Tip_DozvOrgArt is not empty. VB string "=" treats Nothing as equal
    ''' to "", so a Nothing value also takes the early exit. In that case Msg.Kazi shows the message
    ''' keyed "nedov-ovlast", no Baza object or form is created, and PoslForm keeps the form it held
    ''' before.
    ''' </summary>
    Private Shared Sub DozvOrgArt(ByVal AktMoznost As String)
        If TekParam.Tip_DozvOrgArt = "" Then
            Msg.Kazi("nedov-ovlast")
            Exit Sub
        End If
        ' The form variable is declared first and assigned once its BazaDozvOrgArt exists. The
        ' result is the same as a single Dim with New.
        Dim MaskOrg As MaskDozvOrgArt

        Dim BazaOrg As New BazaDozvOrgArt
        MaskOrg = New MaskDozvOrgArt(BazaOrg, AktMoznost)

        MaskOrg.MdiParent = modPrv.oForm
        MaskOrg.Show()

        PoslForm = MaskOrg
    End Sub

    Private Shared Sub CeniGrOrg1(ByVal AktMoznost As String)
        Dim MaskGrOrg As MaskCenGrOrg1

        Dim BazaGrOrg As New BazaCenGrOrg1
        MaskGrOrg = New MaskCenGrOrg1(BazaGrOrg, AktMoznost)

        MaskGrOrg.MdiParent = modPrv.oForm
        MaskGrOrg.Show()

        PoslForm = MaskGrOrg
    End Sub

    Private Shared Sub Blok_1_Komint(ByVal AktMoznost As String)
        Dim ObrBlok_1_K As New ObrBlok_1_Kom(AktMoznost)
        ObrBlok_1_K.MdiParent = modPrv.oForm
        ObrBlok_1_K.Show()
        PoslForm = ObrBlok_1_K
    End Sub

    Private Shared Sub BlokKomintAvt(ByVal AktMoznost As String)
        Dim Blok As New ObrBlokKom(AktMoznost)
        Blok.MdiParent = modPrv.oForm
        Blok.Show()
        PoslForm = Blok
    End Sub

    ''' <summary>
    ''' The caller's Status is passed unchanged as the second ObrStatNar constructor argument, so
    ''' the same sub can open that form for different statuses.
    ''' </summary>
    Private Shared Sub ObrSpremNar(ByVal AktMoznost As String, ByVal Status As String)
        Dim ObrSpNar As New ObrStatNar(AktMoznost, Status)
        ObrSpNar.MdiParent = modPrv.oForm
        ObrSpNar.Show()
        PoslForm = ObrSpNar
    End Sub

    ''' <summary>
    ''' The local variable has the same name as its type, ObrStatFra. Every member access after the
    ''' declaration goes to that local instance. Status is forwarded as in ObrSpremNar.
    ''' </summary>
    Private Shared Sub ObrOtvZatvFri(ByVal AktMoznost As String, ByVal Status As String)
        Dim ObrStatFra As New ObrStatFra(AktMoznost, Status)
        ObrStatFra.MdiParent = modPrv.oForm
        ObrStatFra.Show()
        PoslForm = ObrStatFra
    End Sub

    Private Shared Sub TransportenNalog(ByVal AktMoznost As String)
        Dim BazaTNal As New BazaTransNal
        Dim MaskTNal As New MaskTransNal(BazaTNal, AktMoznost)

        MaskTNal.MdiParent = modPrv.oForm
        MaskTNal.Show()

        PoslForm = MaskTNal
    End Sub

    Private Shared Sub KatAsortListi(ByVal AktMoznost As String)
        Dim BazaKatAL As New BazaKatAsortListi
        Dim MaskKatAsort As New MaskKatAsortListi(BazaKatAL, AktMoznost)
        MaskKatAsort.MdiParent = modPrv.oForm
        MaskKatAsort.Show()
        PoslForm = MaskKatAsort
    End Sub

    Private Shared Sub VnVidVozila(ByVal AktMoznost As String)
        Dim BazaVidV As New BazaVidVozila
        Dim MaskVidV As New MaskvidVozila(BazaVidV, AktMoznost)
        MaskVidV.MdiParent = modPrv.oForm
        MaskVidV.Show()
        PoslForm = MaskVidV
    End Sub

    Private Shared Sub CenPoVidVozila(ByVal AktMoznost As String)
        Dim BazaCenV As New BazaCenVidVoz
        Dim MaskCenVV As New MaskCenVidVoz(BazaCenV, AktMoznost)
        MaskCenVV.MdiParent = modPrv.oForm
        MaskCenVV.Show()
        PoslForm = MaskCenVV
    End Sub

    Private Shared Sub PolniSite1Sif(ByVal AktMoznost As String)
        Dim PolniSite1 As New ObrPolniSite1Sif(AktMoznost)
        PolniSite1.MdiParent = modPrv.oForm
        PolniSite1.Show()
        PoslForm = PolniSite1
    End Sub

    Private Shared Sub CenPoArt(ByVal AktMoznost As String)
        Dim BazaCenP As New BazaCenPoArt
        Dim MaskCenPA As New MaskCenPoArt(BazaCenP, AktMoznost)
        MaskCenPA.MdiParent = modPrv.oForm
        MaskCenPA.Show()
        PoslForm = MaskCenPA
    End Sub

    Private Shared Sub PocNabCeni(ByVal AktMoznost As String)
        Dim BazaCenP As New BazaPocNabCeni
        Dim MskPocNabCen As New MaskPocNabCeni(BazaCenP, AktMoznost)
        MskPocNabCen.MdiParent = modPrv.oForm
        MskPocNabCen.Show()
        PoslForm = MskPocNabCen
    End Sub

    Private Shared Sub VnFiskProm(ByVal AktMoznost As String)
        Dim BazaFP As New BazaFiskProm
        Dim MaskFisProm As New MaskFiskProm(BazaFP, AktMoznost)
        MaskFisProm.MdiParent = modPrv.oForm
        MaskFisProm.Show()
        PoslForm = MaskFisProm
    End Sub

    ''' <summary>
    ''' Fills DefKom from the action code, then opens MaskUslKomercPer with it. Each of the six
    ''' recognised codes assigns all eleven fields. In all six, VlIzl is "I", Sif_Kup_Gen is a
    ''' single space and VnesiDodUces is "N", so the codes differ only in Tip_Sif_Kup, Tip_Sif_Art
    ''' and six flags. A code that matches none of the branches reaches the constructor with no
    ''' DefKom field assigned here.
    ''' </summary>
    Private Shared Sub UslKomercPer(ByVal AktMoznost As String)
        Dim DefKom As DefUslKomerc
        ' It is the only branch with a blank Tip_Sif_Kup. Tip_Sif_Art is "A", VnesiCena,
        ' VnesiMalCena and VnesiMarza are "D", and the remaining flags are "N".
        If AktMoznost = "a-uslkomper2cart" Then
            DefKom.VlIzl = "I"
            DefKom.Tip_Sif_Kup = " "
            DefKom.Sif_Kup_Gen = " "
            DefKom.Tip_Sif_Art = "A"
            DefKom.VnesiCena = "D"
            DefKom.VnesiMalCena = "D"
            DefKom.VnesiMarza = "D"
            DefKom.VnesiUces = "N"
            DefKom.VnesiRok = "N"
            DefKom.VnesiDodUces = "N"
            DefKom.Periodicen = "N"
        ElseIf AktMoznost = "a-uslkomperkupa3" Then
            DefKom.VlIzl = "I"
            DefKom.Tip_Sif_Kup = "K"
            DefKom.Sif_Kup_Gen = " "
            DefKom.Tip_Sif_Art = "3"
            DefKom.VnesiCena = "N"
            DefKom.VnesiMalCena = "N"
            DefKom.VnesiMarza = "N"
            DefKom.VnesiUces = "D"
            DefKom.VnesiRok = "D"
            DefKom.VnesiDodUces = "N"
            DefKom.Periodicen = "N"
        ElseIf AktMoznost = "a-uslkomperkupkomb" Then
            DefKom.VlIzl = "I"
            DefKom.Tip_Sif_Kup = "K"
            DefKom.Sif_Kup_Gen = " "
            DefKom.Tip_Sif_Art = "K"
            DefKom.VnesiCena = "D"
            DefKom.VnesiMalCena = "D"
            DefKom.VnesiMarza = "N"
            DefKom.VnesiUces = "D"
            DefKom.VnesiRok = "N"
            DefKom.VnesiDodUces = "N"
            DefKom.Periodicen = "N"
        ElseIf AktMoznost = "a-uslkomperkupdob" Then
            DefKom.VlIzl = "I"
            DefKom.Tip_Sif_Kup = "K"
            DefKom.Sif_Kup_Gen = " "
            DefKom.Tip_Sif_Art = "D"
            DefKom.VnesiCena = "N"
            DefKom.VnesiMalCena = "N"
            DefKom.VnesiMarza = "N"
            DefKom.VnesiUces = "D"
            DefKom.VnesiRok = "N"
            DefKom.VnesiDodUces = "N"
            DefKom.Periodicen = "N"
        ElseIf AktMoznost = "a-uslkomper2kdr1" Then
            DefKom.VlIzl = "I"
            DefKom.Tip_Sif_Kup = "1"
            DefKom.Sif_Kup_Gen = " "
            DefKom.Tip_Sif_Art = "A"
            DefKom.VnesiCena = "D"
            DefKom.VnesiMalCena = "N"
            DefKom.VnesiMarza = "N"
            DefKom.VnesiUces = "N"
            DefKom.VnesiRok = "N"
            DefKom.VnesiDodUces = "N"
            DefKom.Periodicen = "D"
        ElseIf AktMoznost = "a-uslkompergrkupkomb" Then
            DefKom.VlIzl = "I"
            DefKom.Tip_Sif_Kup = "1"
            DefKom.Sif_Kup_Gen = " "
            DefKom.Tip_Sif_Art = "K"
            DefKom.VnesiCena = "D"
            DefKom.VnesiMalCena = "D"
            DefKom.VnesiMarza = "N"
            DefKom.VnesiUces = "D"
            DefKom.VnesiRok = "N"
            DefKom.VnesiDodUces = "N"
            DefKom.Periodicen = "N"
        End If

        ' DefKom is handed over exactly as the branches above left it, together with a new
        ' BazaUslKomercPer. The fourth constructor argument is always False from this sub.
        Dim MaskUslKomPer As MaskUslKomercPer
        Dim BazaComUslPer As New BazaUslKomercPer
        MaskUslKomPer = New MaskUslKomercPer(BazaComUslPer, AktMoznost, DefKom, False)
        MaskUslKomPer.MdiParent = modPrv.oForm
        MaskUslKomPer.Show()

        PoslForm = MaskUslKomPer
    End Sub

    Private Shared Sub RasprPopis(ByVal AktMoznost As String)
        Dim RasprPopis As New ObrRasprPopis(AktMoznost)
        RasprPopis.MdiParent = modPrv.oForm
        RasprPopis.Show()
        PoslForm = RasprPopis
    End Sub

    Private Shared Sub ObrPromProdC(ByVal AktMoznost As String)
        Dim ObTekPromCen As New ObrPromProdCena(AktMoznost)
        ObTekPromCen.MdiParent = modPrv.oForm
        ObTekPromCen.Show()
        PoslForm = ObTekPromCen
    End Sub

    Private Shared Sub ObrFaktVoDBF(ByVal AktMoznost As String)
        Dim ObFaVoDBF As New ObrStavrVoDBF(AktMoznost)
        ObFaVoDBF.MdiParent = modPrv.oForm
        ObFaVoDBF.Show()
        PoslForm = ObFaVoDBF
    End Sub

    Private Shared Sub ZatvGlkKl47(ByVal AktMoznost As String)
        Dim GLK47 As New ObrZatvGlkKl47(AktMoznost)
        GLK47.MdiParent = modPrv.oForm
        GLK47.Show()
        PoslForm = GLK47
    End Sub

    ''' <summary>
    ''' MaskFinOdobr is paired with a BazaFinDok, not a Baza class of matching name. It is held in a
    ''' variable typed as Form, so only Form members such as MdiParent and Show are used through it.
    ''' PoslForm receives it the same way as in the other subs.
    ''' </summary>
    Private Shared Sub PoedVnesFinOdobr(ByVal AktMoznost As String)
        Dim MaskPoedVnesFinOdobr As Form
        Dim BazaPoedVnesOdobr As New BazaFinDok
        MaskPoedVnesFinOdobr = New MaskFinOdobr(BazaPoedVnesOdobr, AktMoznost)
        MaskPoedVnesFinOdobr.MdiParent = modPrv.oForm
        MaskPoedVnesFinOdobr.Show()
        PoslForm = MaskPoedVnesFinOdobr
    End Sub

    Private Shared Sub Divizii(ByVal AktMoznost As String)
        Dim BazaDiv As New BazaDivizii
        Dim MaskDiv As New MaskDivizii(BazaDiv, AktMoznost)
        MaskDiv.MdiParent = modPrv.oForm
        MaskDiv.Show()
        PoslForm = MaskDiv
    End Sub

    Private Shared Sub NivoCeniKartKor(ByVal AktMoznost As String)
        Dim MaskNiv As MaskNivoCeniKartKor

        Dim BazaNiv As New BazaNivoCeniKartKor
        MaskNiv = New MaskNivoCeniKartKor(BazaNiv, AktMoznost)

        MaskNiv.MdiParent = modPrv.oForm
        MaskNiv.Show()

        PoslForm = MaskNiv
    End Sub

    Private Shared Sub TipKartKor(ByVal AktMoznost As String)
        Dim MaskTipKarKor As MaskTipKartKor

        Dim BazaTipKarKor As New BazaTipKartKor
        MaskTipKarKor = New MaskTipKartKor(BazaTipKarKor, AktMoznost)

        MaskTipKarKor.MdiParent = modPrv.oForm
        MaskTipKarKor.Show()

        PoslForm = MaskTipKarKor
    End Sub

    Private Shared Sub CenKartKor(ByVal AktMoznost As String)
        Dim BazaCenKarKor As New BazaCenKartKor
        Dim MaskCenKarKor As New MaskCenKartKor(BazaCenKarKor, AktMoznost)
        MaskCenKarKor.MdiParent = modPrv.oForm
        MaskCenKarKor.Show()
        PoslForm = MaskCenKarKor
    End Sub

    Private Shared Sub Operatori(ByVal AktMoznost As String)
        Dim BazaOper As New BazaOperatori
        Dim MaskOper As New MaskOperatori(BazaOper, AktMoznost)
        MaskOper.MdiParent = modPrv.oForm
        MaskOper.Show()
        PoslForm = MaskOper

    End Sub

    Private Shared Sub CeniPlanski(ByVal AktMoznost As String)
        Dim BazaCeniPlan As New BazaCeniPlanski
        Dim MaskCPlan As New MaskCeniPlanski(BazaCeniPlan, AktMoznost)
        MaskCPlan.MdiParent = modPrv.oForm
        MaskCPlan.Show()
        PoslForm = MaskCPlan
    End Sub

    ''' <summary>
    ''' PreglZbDokr and PreglObicDokr open the same PodgPregZbDokr and differ only in the second
    ''' constructor argument: "Z" here and "D" in PreglObicDokr.
    ''' </summary>
    Private Shared Sub PreglZbDokr(ByVal AktMoznost As String)
        Dim PreglZb As New PodgPregZbDokr(AktMoznost, "Z")
        PreglZb.MdiParent = modPrv.oForm
        PreglZb.Show()
        PoslForm = PreglZb
    End Sub

    ''' <summary>
    ''' Uses the separate class PodgKontZbDok with the same "Z" second argument as PreglZbDokr.
    ''' </summary>
    Private Shared Sub KontrZbDokr(ByVal AktMoznost As String)
        Dim KontrZb As New PodgKontZbDok(AktMoznost, "Z")
        KontrZb.MdiParent = modPrv.oForm
        KontrZb.Show()
        PoslForm = KontrZb
    End Sub

    ''' <summary>
    ''' Same PodgPregZbDokr as PreglZbDokr, selected by the second argument "D".
    ''' </summary>
    Private Shared Sub PreglObicDokr(ByVal AktMoznost As String)
        Dim PreglOb As New PodgPregZbDokr(AktMoznost, "D")
        PreglOb.MdiParent = modPrv.oForm
        PreglOb.Show()
        PoslForm = PreglOb
    End Sub

    Private Shared Sub PreglKatHier(ByVal AktMoznost As String)
        Dim PreglKatH As New PodgPreglKatHier(AktMoznost)
        PreglKatH.MdiParent = modPrv.oForm
        PreglKatH.Show()
        PoslForm = PreglKatH
    End Sub

    Private Shared Sub RelIspor(ByVal AktMoznost As String)
        Dim BazaRelacIspor As New BazaRelacIspor
        Dim MaskRelIspor As New MaskRelacIspor(BazaRelacIspor, AktMoznost)
        MaskRelIspor.MdiParent = modPrv.oForm
        MaskRelIspor.Show()
        PoslForm = MaskRelIspor
    End Sub

    Private Shared Sub Prodadeno_Vrateno(ByVal AktMoznost As String)
        Dim ProdadenoVrateno As New PodgProdSoVrat(AktMoznost)
        ProdadenoVrateno.MdiParent = modPrv.oForm
        ProdadenoVrateno.Show()
        PoslForm = ProdadenoVrateno
    End Sub

    ''' <summary>
    ''' ZbMarkPrev, ZbPrevForm and ZbFaktBezPrev all use a local named Pregled or similar, but each
    ''' builds a different Obr class. No state passes between them apart from PoslForm.
    ''' </summary>
    Private Shared Sub ZbMarkPrev(ByVal AktMoznost As String)
        Dim Pregled As New ObrZbMarkPrev(AktMoznost)
        Pregled.MdiParent = modPrv.oForm
        Pregled.Show()
        PoslForm = Pregled
    End Sub

    Private Shared Sub ZbPrevForm(ByVal AktMoznost As String)
        Dim Pregled As New ObrZbPrevForm(AktMoznost)
        Pregled.MdiParent = modPrv.oForm
        Pregled.Show()
        PoslForm = Pregled
    End Sub

    Private Shared Sub ZbFaktBezPrev(ByVal AktMoznost As String)
        Dim ZbFaktBez As New ObrZbFaktForm(AktMoznost)
        ZbFaktBez.MdiParent = modPrv.oForm
        ZbFaktBez.Show()
        PoslForm = ZbFaktBez
    End Sub

    Private Shared Sub KatHier(ByVal AktMoznost As String)
        Dim MaskKatHie As MaskKatHier

        Dim BazaKatHie As New BazaKatHier
        MaskKatHie = New MaskKatHier(BazaKatHie, AktMoznost)

        MaskKatHie.MdiParent = modPrv.oForm
        MaskKatHie.Show()

        PoslForm = MaskKatHie
    End Sub

    Private Shared Sub VidProdObj(ByVal AktMoznost As String)
        Dim MaskVProdObj As MaskVidProdObj
        Dim BazaVProdObj As New BazaVidProdObj

        MaskVProdObj = New MaskVidProdObj(BazaVProdObj, AktMoznost)
        MaskVProdObj.MdiParent = modPrv.oForm
        MaskVProdObj.Show()
        PoslForm = MaskVProdObj
    End Sub

    Private Shared Sub TipKomint(ByVal AktMoznost As String)
        Dim MaskTipKomi As MaskTipKomint
        Dim BazaTipKomi As New BazaTipKomint

        MaskTipKomi = New MaskTipKomint(BazaTipKomi, AktMoznost)
        MaskTipKomi.MdiParent = modPrv.oForm
        MaskTipKomi.Show()
        PoslForm = MaskTipKomi
    End Sub

    Private Shared Sub KomercUslKup(ByVal AktMoznost As String)
        Dim ObKomercUslov As New ObrKomercUsl(AktMoznost)
        ObKomercUslov.MdiParent = modPrv.oForm
        ObKomercUslov.Show()
        PoslForm = ObKomercUslov
    End Sub

    Private Shared Sub ProdSporedbaPoGod(ByVal AktMoznost As String)
        Dim ProdPoredb As New PodgProdSporedba(AktMoznost)

        ProdPoredb.MdiParent = modPrv.oForm
        ProdPoredb.Show()
        PoslForm = ProdPoredb
    End Sub

    Private Shared Sub MesIzvNes(ByVal AktMoznost As String)
        Dim MesIzNes As New PodgMesIzvN(AktMoznost)
        MesIzNes.MdiParent = modPrv.oForm
        MesIzNes.Show()
        PoslForm = MesIzNes
    End Sub

    ''' <summary>
    ''' RandemanGR and PecTrebGR open PodgRandGR and differ only in KojIzv: "RAN" here and "TRE"
    ''' there. Both name their local PregledRand.
    ''' </summary>
    Private Shared Sub RandemanGR(ByVal AktMoznost As String)
        Dim PregledRand As New PodgRandGR(AktMoznost)
        PregledRand.MdiParent = modPrv.oForm
        PregledRand.KojIzv = "RAN"
        PregledRand.Show()
        PoslForm = PregledRand
    End Sub

    ''' <summary>
    ''' Same PodgRandGR as RandemanGR, selected by KojIzv "TRE".
    ''' </summary>
    Private Shared Sub PecTrebGR(ByVal AktMoznost As String)
        Dim PregledRand As New PodgRandGR(AktMoznost)
        PregledRand.MdiParent = modPrv.oForm
        PregledRand.KojIzv = "TRE"
        PregledRand.Show()
        PoslForm = PregledRand
    End Sub

    Private Shared Sub KomercUslTipKom(ByVal AktMoznost As String)
        Dim ObKomercUslTip As New ObrKomercUslTip(AktMoznost)
        ObKomercUslTip.MdiParent = modPrv.oForm
        ObKomercUslTip.Show()
        PoslForm = ObKomercUslTip
    End Sub

    Private Shared Sub KomintPat(ByVal AktMoznost As String)
        Dim MaskKomPat As MaskKomintPat

        Dim BazaKomPat As New BazaKomintPat
        MaskKomPat = New MaskKomintPat(BazaKomPat, AktMoznost)
        MaskKomPat.MdiParent = modPrv.oForm
        MaskKomPat.Show()

        PoslForm = MaskKomPat
    End Sub

    Private Shared Sub PlanProTre(ByVal AktMoznost As String)
        Dim MaskPlanPT As MaskPlanPro

        Dim BazaPlanPT As New BazaPlanPro
        MaskPlanPT = New MaskPlanPro(BazaPlanPT, AktMoznost)

        MaskPlanPT.MdiParent = modPrv.oForm
        MaskPlanPT.Show()

        PoslForm = MaskPlanPT
    End Sub

    Private Shared Sub PregSostavKontr(ByVal AktMoznost As String)
        Dim PregledGR As New PodgSostavGR(AktMoznost)
        PregledGR.MdiParent = modPrv.oForm
        PregledGR.Show()
        PoslForm = PregledGR
    End Sub

    ''' <summary>
    ''' RandMeso, KontrMeso and KartArtMeso share PodgMeso and set KojIzv to "RAN", "KON" and
    ''' "KART". "RAN" also appears in RandemanGR, but there it goes to a different class,
    ''' PodgRandGR.
    ''' </summary>
    Private Shared Sub RandMeso(ByVal AktMoznost As String)
        Dim RandMeso As New PodgMeso(AktMoznost)
        RandMeso.MdiParent = modPrv.oForm
        RandMeso.KojIzv = "RAN"
        RandMeso.Show()
        PoslForm = RandMeso
    End Sub

    ''' <summary>
    ''' PodgMeso variant selected by KojIzv "KON".
    ''' </summary>
    Private Shared Sub KontrMeso(ByVal AktMoznost As String)
        Dim KontrMeso As New PodgMeso(AktMoznost)
        KontrMeso.MdiParent = modPrv.oForm
        KontrMeso.KojIzv = "KON"
        KontrMeso.Show()
        PoslForm = KontrMeso
    End Sub

    ''' <summary>
    ''' PodgMeso variant selected by KojIzv "KART".
    ''' </summary>
    Private Shared Sub KartArtMeso(ByVal AktMoznost As String)
        Dim KartArtMeso As New PodgMeso(AktMoznost)
        KartArtMeso.MdiParent = modPrv.oForm
        KartArtMeso.KojIzv = "KART"
        KartArtMeso.Show()
        PoslForm = KartArtMeso
    End Sub

    ''' <summary>
    ''' Opens PodgSalesToTrade with KojIzv "SOL". This class is separate from the PodgManRep used by
    ''' the SalesToTrade sub.
    ''' </summary>
    Private Shared Sub SoldDistr(ByVal AktMoznost As String)
        Dim SoldDistr As New PodgSalesToTrade(AktMoznost)
        SoldDistr.MdiParent = modPrv.oForm
        SoldDistr.KojIzv = "SOL"
        SoldDistr.Show()
        PoslForm = SoldDistr
    End Sub

    Private Shared Sub PreglAkcii(ByVal AktMoznost As String)
        Dim PreglAkc As New PodgPreglAkcii(AktMoznost)
        PreglAkc.MdiParent = modPrv.oForm
        PreglAkc.Show()
        PoslForm = PreglAkc
    End Sub

    ''' <summary>
    ''' ProdPoAkciiPromo and ZbPoArtAkcii both construct PodgProdPoAkcii from the action code alone,
    ''' with no KojIzv or extra argument.
    ''' </summary>
    Private Shared Sub ProdPoAkciiPromo(ByVal AktMoznost As String)
        Dim ProdPoAkc As New PodgProdPoAkcii(AktMoznost)
        ProdPoAkc.MdiParent = modPrv.oForm
        ProdPoAkc.Show()
        PoslForm = ProdPoAkc
    End Sub

    ''' <summary>
    ''' Built exactly as in ProdPoAkciiPromo, so any difference between the two windows can come
    ''' only from the AktMoznost value the caller passes.
    ''' </summary>
    Private Shared Sub ZbPoArtAkcii(ByVal AktMoznost As String)
        Dim ProdPoAkcZb As New PodgProdPoAkcii(AktMoznost)
        ProdPoAkcZb.MdiParent = modPrv.oForm
        ProdPoAkcZb.Show()
        PoslForm = ProdPoAkcZb
    End Sub

End Class
