' Opens the screens behind menu actions, one shared routine per action. Each routine builds a
' form, usually passing on the AktMoznost string it was called with, and for editing screens it
' also passes a newly created Baza object. It then makes the form a child of oForm, shows it
' without blocking, and stores it in PoslForm. Many routines reuse one form class and differ only
' in a constructor argument or in a property set before Show (KojIzv, KupDob, FraKalk, KojPregled,
' KojFinDok), so that value picks the variant. PoslForm is overwritten by every routine that opens
' a child form, so it holds only the latest one; ZaNas and SmeniPwd show modal dialogs and leave
' it alone.
Partial Public Class MeniAktSite

#Region "MeniAktivnosti Event Handlers - RowCellClick"

#Region "Prodazhba"

    Private Shared Sub IsplatniListi(ByVal AktMoznost As String)

        ' The form receives AktMoznost unchanged, and nothing else here reads it; the same
        ' pass-through holds for every routine below.
        Dim wForm As New PodgIspListi(AktMoznost)
        ' MdiParent must be set before Show so the window opens inside oForm rather than as a
        ' separate top-level window; WinForms throws if oForm is not an MDI container.
        wForm.MdiParent = oForm
        wForm.Show()

        ' Only the reference is replaced; a form opened earlier stays open as a child of oForm,
        ' but PoslForm no longer points to it.
        PoslForm = wForm
    End Sub

    Private Shared Sub Otkup(ByVal AktMoznost As String)

        ' A new BazaDokr is made on each call, so two open windows of this screen never share one
        ' instance.
        Dim wIzvExc As New BazaDokr
        ' The fixed third argument "K" is the only thing this call sets beyond the shared pattern.
        Dim wForm As New MaskOtkup(wIzvExc, AktMoznost, "K")
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub PreglOtkup(ByVal AktMoznost As String, ByVal DaliPreglOtkup As Boolean)

        ' DaliPreglOtkup is passed straight to the constructor, so one form class serves both
        ' callers that use this routine.
        Dim wForm As New PodgOtkup(AktMoznost, DaliPreglOtkup)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub SpecAnFin(ByVal AktMoznost As String)
        Dim wForm As New ObrSpecAnFin(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub ExpIxlatia(ByVal AktMoznost As String)
        Dim wForm As New ObrExpIxlatia(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub IzvDepoz(ByVal AktMoznost As String)

        Dim wForm As New PodgKorisnici(AktMoznost)
        ' KojIzv is set before Show, so the value is already in place when the form's Load event
        ' runs; the other routines that set a property first follow the same rule.
        wForm.KojIzv = "DEP"
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub KartDepoz(ByVal AktMoznost As String)

        Dim wIzvExc As New BazaKartDepoz
        Dim wForm As New MaskKartDepoz(wIzvExc, AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub


    Private Shared Sub MatDok(ByVal AktMoznost As String)

        ' The variable is declared without a value so that both branches below assign one MaskDokr
        ' and share the code after the If.
        Dim wForm As MaskDokr
        Dim wIzvExc As New BazaDokr
        ' An exact comparison with "D": any other value, including Nothing (which VB compares as
        ' an empty string), selects the Standarden variant.
        If Zemi.MeniProdMatDok = "D" Then
            wForm = New MaskDokr(wIzvExc, AktMoznost, MaskDokr.TipoviMaskaDokr.Prodavnica)
        Else
            wForm = New MaskDokr(wIzvExc, AktMoznost, MaskDokr.TipoviMaskaDokr.Standarden)
        End If

        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub ObrPiv(ByVal AktMoznost As String)

        Dim wForm As New ObrPiv(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub SkMatDok(ByVal AktMoznost As String)

        Dim wForm As MaskDokr
        Dim wIzvExc As New BazaDokr
        ' Unlike MatDok, this routine reads no setting and always opens the NaMalo variant.
        wForm = New MaskDokr(wIzvExc, AktMoznost, MaskDokr.TipoviMaskaDokr.NaMalo)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub


    Private Shared Sub Profak(ByVal AktMoznost As String)

        Dim wForm As MaskNar
        Dim wIzvExc As New BazaNaracki

        ' The view code defaults to "D" and is changed only by an exact match on AktMoznost. For
        ' example, "a-nar_prod" gives "P", "a-profak_vit" gives "V", and any other value keeps
        ' "D".
        Dim wVidPogled As String = "D"
        If AktMoznost = "a-nar_prod" Then
            wVidPogled = "P"
        ElseIf AktMoznost = "a-profak_vit" Then
            wVidPogled = "V"
        End If

        wForm = New MaskNar(wIzvExc, AktMoznost, wVidPogled)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub NarKup(ByVal AktMoznost As String)

        Dim wForm As MaskNarMul
        Dim wIzvExc As New BazaNaracki
        ' NarKup, NarDob, PakLista and CeniLista share MaskNarMul and differ only in the letter
        ' and code passed: K/10, D/20, P/30 and C/30.
        wForm = New MaskNarMul(wIzvExc, AktMoznost, "K", "10")
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub NarDob(ByVal AktMoznost As String)

        Dim wForm As MaskNarMul
        Dim wIzvExc As New BazaNaracki
        wForm = New MaskNarMul(wIzvExc, AktMoznost, "D", "20")
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub NarProd(ByVal AktMoznost As String)

        Dim wForm As MaskNar
        Dim wIzvExc As New BazaNaracki
        ' Unlike the MaskNarMul routines, this uses MaskNar with a five-argument constructor:
        ' "TN", an empty string and "55".
        wForm = New MaskNar(wIzvExc, AktMoznost, "TN", "", "55")
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub PakLista(ByVal AktMoznost As String)

        Dim wForm As MaskNarMul
        Dim wIzvExc As New BazaNaracki
        ' PakLista and CeniLista both pass "30", so only the letter argument ("P" here, "C" below)
        ' tells them apart.
        wForm = New MaskNarMul(wIzvExc, AktMoznost, "P", "30")
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub CeniLista(ByVal AktMoznost As String)

        Dim wForm As MaskNarMul
        Dim wIzvExc As New BazaNaracki
        wForm = New MaskNarMul(wIzvExc, AktMoznost, "C", "30")
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub NarPat(ByVal AktMoznost As String)

        ' The Baza object is created inline as a constructor argument; the effect is the same as
        ' the local variable used in the routines above.
        Dim wForm As New MaskNarPat(New BazaNaracki, AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub TipoviNaracki(ByVal AktMoznost As String)

        Dim wForm As New MaskTipNar(New BazaTipNar, AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

#End Region 'Prodazhba

    Private Shared Sub ZaNas(ByVal AktMoznost As String)

        ' ShowDialog is modal: the call returns only after the dialog closes. The dialog is not an
        ' MDI child, and PoslForm keeps its previous value.
        Dim wZNas As New frmAbout
        wZNas.ShowDialog()

    End Sub


    Private Shared Sub SmeniPwd()

        ' Same modal pattern as ZaNas; this routine takes no AktMoznost.
        Dim wZNas As New PromLozinka
        wZNas.ShowDialog()

    End Sub


    Private Shared Sub PostaviPrivilegii(ByVal AktMoznost As String)

        Dim wForm As New MaskPriv(New BazaPriv, AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub PostaviPrivOrgTip(ByVal AktMoznost As String)

        Dim wForm As New MaskPrivOrgTip(New BazaPrivOrgTip, AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub FinDok(ByVal AktMoznost As String)

        ' Declared as the base Form type because only MdiParent and Show are used before the form
        ' is stored in PoslForm.
        Dim wForm As Form
        wForm = New MaskFinDok(New BazaFinDok, AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub Kasa(ByVal AktMoznost As String, ByVal DaliDev As String)

        Dim wForm As Form
        ' DaliDev is a String here, unlike the Boolean flags of PreglOtkup and CeniGrOrg, and it
        ' is passed on unchanged.
        wForm = New MaskKasStav(New BazaKasStav, AktMoznost, DaliDev)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub SkrFinDok(ByVal AktMoznost As String)

        Dim wForm As Form
        wForm = New MaskSkrFinDok(New BazaFinDok, AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub


    Private Shared Sub DevKalk(ByVal AktMoznost As String)

        Dim wForm As MaskDevKalk
        wForm = New MaskDevKalk(New BazaDevKalk, AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub DevKalkSkr(ByVal AktMoznost As String)

        Dim wForm As MaskDevKalkSkr
        wForm = New MaskDevKalkSkr(New BazaDevKalk, AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub DevFri(ByVal AktMoznost As String)

        Dim wForm As MaskDevFra
        wForm = New MaskDevFra(New BazaDevFra, AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub DevNar(ByVal AktMoznost As String)

        Dim wForm As MaskDevNar
        wForm = New MaskDevNar(New BazaDevNar, AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub KonsDok(ByVal AktMoznost As String)

        Dim wForm As MaskKonsDok
        wForm = New MaskKonsDok(New BazaKonsDok, AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub Azuriranje(ByVal AktMoznost As String)

        Dim wForm As New obrKniz(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub ObrabOdob(ByVal AktMoznost As String)

        Dim wForm As New ObrOdobrenija(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub PovtornoKnizenje(ByVal AktMoznost As String)

        Dim wForm As New ObrPovtKniz(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub KnizBlagGLK(ByVal AktMoznost As String)

        Dim wForm As New ObrKnizBlag(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub KartAvtOdjava(ByVal AktMoznost As String)

        Dim wForm As New ObrAvtomOdjava(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub PopraviKnizGLKodAvt(ByVal AktMoznost As String)

        Dim wForm As New ObrPopraviKniz(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub PresmFIFO(ByVal AktMoznost As String)

        Dim wForm As New obrNabCeniFIFO(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub OtvAzurirani(ByVal AktMoznost As String)

        Dim wForm As New ObrOtvKniz(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub OtvAzFinVoGLK(ByVal AktMoznost As String)

        Dim wForm As New ObrOtvKnizFin(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub PromenaAzurirani(ByVal AktMoznost As String)

        Dim wForm As New ObrPromKnizDok(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub PratiMatKonObj(ByVal AktMoznost As String)

        Dim wForm As New ObrPrefMaticVoObj(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub PromCen(ByVal AktMoznost As String)

        Dim wForm As New ObrPromCena(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub PromCenProc(ByVal AktMoznost As String)

        Dim wForm As New ObrPromCenaProc(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub PromFixCen(ByVal AktMoznost As String)

        Dim wForm As New ObrPromFixC(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub


    Private Shared Sub CeniGrOrg(ByVal AktMoznost As String, ByVal DaliProd As Boolean)

        Dim wForm As MaskCenGrOrg
        ' DaliProd is passed straight to the constructor, so one MaskCenGrOrg class serves both
        ' callers.
        wForm = New MaskCenGrOrg(New BazaCenGrOrg, AktMoznost, DaliProd)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub CeniPodgr(ByVal AktMoznost As String)

        Dim wForm As MaskCenPodgr
        wForm = New MaskCenPodgr(New BazaCenPodgr, AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub KarticaArtikl(ByVal AktMoznost As String)

        Dim wForm As New PodgKartArt(AktMoznost)
        wForm.MdiParent = oForm
        ' KarticaArtikl, KarticaAmbalaza, SostojbaAmbalaza and SpecSostAmb share PodgKartArt and
        ' differ only in KojIzv: "K", "KAMB", "SAMB" and "SPAMB". Here it is set after MdiParent
        ' but still before Show.
        wForm.KojIzv = "K"
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub KarticaAmbalaza(ByVal AktMoznost As String)

        Dim wForm As New PodgKartArt(AktMoznost)
        wForm.MdiParent = oForm
        wForm.KojIzv = "KAMB"
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub SostojbaAmbalaza(ByVal AktMoznost As String)

        Dim wForm As New PodgKartArt(AktMoznost)
        wForm.MdiParent = oForm
        wForm.KojIzv = "SAMB"
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub SpecSostAmb(ByVal AktMoznost As String)

        Dim wForm As New PodgKartArt(AktMoznost)
        wForm.MdiParent = oForm
        wForm.KojIzv = "SPAMB"
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub TekZal(ByVal AktMoznost As String)
        Dim wForm As New PodgZalPoOE(AktMoznost)
        wForm.MdiParent = oForm
        ' TekZal and Cenovnik share PodgZalPoOE and differ only in KojIzv: "TekZal" or "Cenovnik".
        wForm.KojIzv = "TekZal"
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub ZalPocKraj(ByVal AktMoznost As String)

    End Sub


    Private Shared Sub Cenovnik(ByVal AktMoznost As String)
        Dim wForm As New PodgZalPoOE(AktMoznost)
        wForm.MdiParent = oForm
        wForm.KojIzv = "Cenovnik"
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub TopRealiz(ByVal AktMoznost As String)

        Dim wForm As New PodgTopRealiz(AktMoznost)
        wForm.MdiParent = oForm
        ' TopRealiz, NabMarza and ProdNaplPoKomint share PodgTopRealiz with KojIzv set to "R", "N"
        ' and "PNK".
        wForm.KojIzv = "R"
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub NabMarza(ByVal AktMoznost As String)

        Dim wForm As New PodgTopRealiz(AktMoznost)
        wForm.MdiParent = oForm
        wForm.KojIzv = "N"
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub ProdNaplPoKomint(ByVal AktMoznost As String)

        Dim wForm As New PodgTopRealiz(AktMoznost)
        wForm.MdiParent = oForm
        wForm.KojIzv = "PNK"
        wForm.Show()

        PoslForm = wForm
    End Sub


    Private Shared Sub AnalMatDok(ByVal AktMoznost As String)

        Dim wForm As New PodgAnalMatDok(AktMoznost)
        wForm.MdiParent = oForm
        ' AnalMatDok and LstRabatPoArt share PodgAnalMatDok with KojIzv "AMD" and "LR".
        wForm.KojIzv = "AMD"
        wForm.Show()

        PoslForm = wForm
    End Sub


    Private Shared Sub LstRabatPoArt(ByVal AktMoznost As String)

        Dim wForm As New PodgAnalMatDok(AktMoznost)
        wForm.MdiParent = oForm
        wForm.KojIzv = "LR"
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub SporCeni2Bazi(ByVal AktMoznost As String)

        Dim wForm As New PodgSporCeni2Bazi(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub PromArt(ByVal AktMoznost As String)

        Dim wForm As New PodgPromArt(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub PromArtTez(ByVal AktMoznost As String)

        Dim wForm As New PodgPromArtTez(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub Odjava(ByVal AktMoznost As String)

        Dim wForm As New PodgOdjava(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub IzvPromCeni(ByVal AktMoznost As String)

        ' KojIzv is not set here, so the form runs with whatever value it starts with;
        ' PreglNeazurNivelacii opens the same class with "NEAZUR".
        Dim wForm As New PodgIzvPromCena(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub PreglNeazurNivelacii(ByVal AktMoznost As String)

        Dim wForm As New PodgIzvPromCena(AktMoznost)
        wForm.MdiParent = oForm
        wForm.KojIzv = "NEAZUR"
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub IzvOutOf(ByVal AktMoznost As String)
        Dim wForm As New PodgOutOf(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub
    Private Shared Sub SostArt(ByVal AktMoznost As String)

        Dim wForm As New PodgSostArt(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub BarajDok(ByVal AktMoznost As String)

        Dim wForm As New PodgBarajDok(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub KartKup(ByVal AktMoznost As String)

        Dim wForm As New PodgKartIOS(AktMoznost)
        wForm.MdiParent = oForm
        ' KartKup and KartDob pass "K" or "D" in KupDob, while PodgSpecKom and PodgSpecOtvSta
        ' below use "1" and "2" for their two variants. Each form class has its own codes, so
        ' values cannot be moved between them.
        wForm.KupDob = "K"
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub KartDob(ByVal AktMoznost As String)

        Dim wForm As New PodgKartIOS(AktMoznost)
        wForm.MdiParent = oForm
        wForm.KupDob = "D"
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub SpecifKup(ByVal AktMoznost As String)

        Dim wForm As New PodgSpecKom(AktMoznost)
        ' "1" here and "2" in SpecifDob are the only difference between the two routines; the same
        ' holds for SpecOtvStaK and SpecOtvStaD.
        wForm.KupDob = "1"
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub SpecifDob(ByVal AktMoznost As String)

        Dim wForm As New PodgSpecKom(AktMoznost)
        wForm.KupDob = "2"
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub SpecOtvStaK(ByVal AktMoznost As String)

        Dim wForm As New PodgSpecOtvSta(AktMoznost)
        wForm.KupDob = "1"
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub SpecOtvStaD(ByVal AktMoznost As String)

        Dim wForm As New PodgSpecOtvSta(AktMoznost)
        wForm.KupDob = "2"
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub PregNaplata(ByVal AktMoznost As String)

        Dim wForm As New PodgKnigaFaktNapl(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub


    Private Shared Sub SpecKta(ByVal AktMoznost As String)

        Dim wForm As New PodgSpecPoKonta(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub


    Private Shared Sub AnalFinDok(ByVal AktMoznost As String)

        Dim wForm As New PodgAnalFinDok(AktMoznost)
        ' AnalFinDok and AnalFinDokNaplata share PodgAnalFinDok and differ only in KojFinDok:
        ' "Standardna" or "Naplata".
        wForm.KojFinDok = "Standardna"
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub AnalFinDokNaplata(ByVal AktMoznost As String)

        Dim wForm As New PodgAnalFinDok(AktMoznost)
        wForm.KojFinDok = "Naplata"
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub Artikl(ByVal AktMoznost As String, ByVal wBringToFront As Boolean)

        Dim wForm As MaskArt
        wForm = New MaskArt(New BazaArtikl, AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        ' Only when the caller asks does the routine set Ednokraten and raise the window above the
        ' other children. Both happen after Show, so the form's Load has already run without
        ' Ednokraten set.
        If wBringToFront = True Then
            wForm.Ednokraten = True
            wForm.BringToFront()
        End If

        PoslForm = wForm
    End Sub

    Private Shared Sub Komint(ByVal AktMoznost As String, ByVal wBringToFront As Boolean)

        Dim wForm As MaskKomint
        wForm = New MaskKomint(New BazaKomint, AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()
        ' Same as in Artikl: Ednokraten is set after Show and only when wBringToFront is True.
        If wBringToFront = True Then
            wForm.Ednokraten = True
            wForm.BringToFront()
        End If

        PoslForm = wForm
    End Sub

    Private Shared Sub DirKomint(ByVal AktMoznost As String, ByVal wSifKup As String, ByVal NekojForm As Form)

        Dim wForm As MaskKomint
        ' This overload also passes wSifKup and the calling form NekojForm to MaskKomint.
        wForm = New MaskKomint(New BazaKomint, AktMoznost, wSifKup, NekojForm)
        wForm.MdiParent = oForm
        ' Unlike Artikl and Komint, Ednokraten is always True here and is set before Show, so it
        ' is in place when the form loads; BringToFront is not called.
        wForm.Ednokraten = True
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub Nalog(ByVal AktMoznost As String)

        Dim wForm As New PodgFinNal(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub KnFakt(ByVal AktMoznost As String)

        Dim wForm As New PodgKnigaFakt(AktMoznost)
        wForm.MdiParent = oForm
        ' KnFakt, DnFinIzv and KompAnFinGK share PodgKnigaFakt with KojIzv "KF", "DFI" and "KOMP".
        wForm.KojIzv = "KF"
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub DnFinIzv(ByVal AktMoznost As String)

        Dim wForm As New PodgKnigaFakt(AktMoznost)
        wForm.MdiParent = oForm
        wForm.KojIzv = "DFI"
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub KompAnFinGK(ByVal AktMoznost As String)

        Dim wForm As New PodgKnigaFakt(AktMoznost)
        wForm.MdiParent = oForm
        wForm.KojIzv = "KOMP"
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub PregMatNal(ByVal AktMoznost As String)

        Dim wForm As New PodgPrMatNal(AktMoznost)
        wForm.MdiParent = oForm
        ' PregMatNal, PreglFinRazl and PreglRazlProd share PodgPrMatNal and differ only in
        ' KojPregled: "M", "FR" and "PCENI".
        wForm.KojPregled = "M"
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub PreglFinRazl(ByVal AktMoznost As String)

        Dim wForm As New PodgPrMatNal(AktMoznost)
        wForm.MdiParent = oForm
        wForm.KojPregled = "FR"
        wForm.Show()

        PoslForm = wForm
    End Sub


    Private Shared Sub PreglRazlProd(ByVal AktMoznost As String)

        Dim wForm As New PodgPrMatNal(AktMoznost)
        wForm.MdiParent = oForm
        wForm.KojPregled = "PCENI"
        wForm.Show()

        PoslForm = wForm
    End Sub


    Private Shared Sub NeraskStavki(ByVal AktMoznost As String)

        Dim wForm As New PodgNeraskStavki(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub SpecMatNal(ByVal AktMoznost As String)

        Dim wForm As New PodgSpecMatNal(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub SpecNal(ByVal AktMoznost As String)

        Dim wForm As New PodgSpecNal(AktMoznost)
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub IspFakt(ByVal AktMoznost As String)

        Dim wForm As New PodgFraKalk(AktMoznost)
        ' IspFakt, Kalk, PecKonsDok, PrDevKalk and OdobrZadol share PodgFraKalk with FraKalk "F",
        ' "K", "KD", "D" and "OZ".
        wForm.FraKalk = "F"
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub Kalk(ByVal AktMoznost As String)

        Dim wForm As New PodgFraKalk(AktMoznost)
        wForm.FraKalk = "K"
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub PecKonsDok(ByVal AktMoznost As String)

        Dim wForm As New PodgFraKalk(AktMoznost)
        wForm.FraKalk = "KD"
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub PecDevFra(ByVal AktMoznost As String)

        Dim wForm As New PodgDevFra(AktMoznost)
        ' PodgDevFra also uses FraKalk with "F" or "PF". Its "F" belongs to a different form class
        ' from PodgFraKalk's "F" in IspFakt, so the two are not interchangeable.
        wForm.FraKalk = "F"
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub PecDevProFakt(ByVal AktMoznost As String)

        Dim wForm As New PodgDevFra(AktMoznost)
        wForm.FraKalk = "PF"
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub PrDevKalk(ByVal AktMoznost As String)

        Dim wForm As New PodgFraKalk(AktMoznost)
        wForm.FraKalk = "D"
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

    Private Shared Sub OdobrZadol(ByVal AktMoznost As String)

        Dim wForm As New PodgFraKalk(AktMoznost)
        ' FraKalk is set before MdiParent and Show, so the variant is fixed before the form loads,
        ' as in the other PodgFraKalk routines.
        wForm.FraKalk = "OZ"
        wForm.MdiParent = oForm
        wForm.Show()

        PoslForm = wForm
    End Sub

#End Region 'MeniAktivnosti Event Handlers - RowCellClick

End Class
