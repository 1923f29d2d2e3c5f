' Opens the windows behind a set of menu options: each Private Shared method builds one form,
' passes the AktMoznost string into its constructor and, except for ObrFraNaLenta, makes it an MDI
' child of the shared oForm before calling Show. Each method that opens a form then stores it in
' the shared PoslForm field, so PoslForm holds the form most recently opened from this file. Where
' the form is a Mask class, a new Baza object is created first and handed to its constructor.
' Several methods reuse one form class and differ only in a KojIzv value or an extra constructor
' argument. TrebProizPolu first asks the user to pick between two options and can return without
' opening anything.
Partial Public Class MeniAktSite

#Region "Здружување"
    ''' <summary>
    ''' Creates a new BazaLstPoeniIznos on every call and passes it with AktMoznost to
    ''' MaskLstPoeniIznos, so invoking the option twice opens two independent windows, each with its
    ''' own data object, rather than reusing an existing one.
    ''' </summary>
    Private Shared Sub PoeniIznos(ByVal AktMoznost As String)
        Dim L As BazaLstPoeniIznos = New BazaLstPoeniIznos
        Dim F As MaskLstPoeniIznos = New MaskLstPoeniIznos(L, AktMoznost)
        ' Setting MdiParent before Show makes the form open inside oForm; WinForms throws if oForm
        ' is not an MDI container, so it must already be configured that way whenever any method
        ' here runs.
        F.MdiParent = oForm
        F.Show()
        ' PoslForm is overwritten by every opening method in this file, so it tracks only the
        ' latest form; earlier windows stay open but are no longer reachable through it.
        PoslForm = F
    End Sub
    Private Shared Sub PromArtPelveLin(ByVal AktMoznost As String)
        Dim F As PodgPromArtPelveLin = New PodgPromArtPelveLin(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub
    Private Shared Sub VnesMMOZalOrgEd(ByVal AktMoznost As String)
        Dim F As ObrMMOZalPoOrg = New ObrMMOZalPoOrg(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub
    Private Shared Sub StornoOdjKons(ByVal AktMoznost As String)
        Dim F As ObrStornoOdj = New ObrStornoOdj(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub
    ''' <summary>
    ''' Unlike the rest of this file, the form gets no MDI parent and is shown modally with
    ''' ShowDialog; WinForms does not allow an MDI child form to be shown as a modal dialog.
    ''' </summary>
    Private Shared Sub ObrFraNaLenta(ByVal AktMoznost As String)
        Dim F As ObrVnesFaktOdLenta = New ObrVnesFaktOdLenta(AktMoznost)
        F.ShowDialog()
        ' ShowDialog blocks until the dialog is closed, so PoslForm is assigned a form that is no
        ' longer visible when this line runs.
        PoslForm = F
    End Sub

    Private Shared Sub CrrKod(ByVal AktMoznost As String)
        Dim F As PodgPreglCrrKodovi = New PodgPreglCrrKodovi(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub PregledOperatori(ByVal AktMoznost As String)
        Dim F As PodgPregOper = New PodgPregOper(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub
#End Region


#Region "Р - приоди"
    ''' <summary>
    ''' Methods in this region follow the same steps as above: construct the form with AktMoznost,
    ''' attach it to oForm, Show it and record it in PoslForm; a new entry needs that same sequence
    ''' with its own form class.
    ''' </summary>
    Private Shared Sub PreglSOstavPOBoi(ByVal AktMoznost As String)
        Dim F As PodgSostav = New PodgSostav(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub PreglPoBrPotv(ByVal AktMoznost As String)
        Dim F As PodgPrPoBrPotvrda = New PodgPrPoBrPotvrda(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub KnigaOruzje(ByVal AktMoznost As String)
        Dim F As PodgKnigaOruzje = New PodgKnigaOruzje(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    ''' <summary>
    ''' wPodOpcija is forwarded unchanged as the second constructor argument, the only difference
    ''' from the one-argument pattern used elsewhere in this file.
    ''' </summary>
    Private Shared Sub KartArtArs(ByVal AktMoznost As String, ByVal wPodOpcija As String)
        Dim F As PodgAnalVozila = New PodgAnalVozila(AktMoznost, wPodOpcija)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub PerCenCeniRedov(ByVal AktMoznost As String)
        Dim L As BazaPerCenCeniRedov = New BazaPerCenCeniRedov
        Dim F As MaskPerCenCeniRedov = New MaskPerCenCeniRedov(L, AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub
    Private Shared Sub OneBalance(ByVal AktMoznost As String)
        Dim F As PodgOneBalance = New PodgOneBalance(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub AnalOdobrArt(ByVal AktMoznost As String)
        Dim F As PodgAnalOdobrArt = New PodgAnalOdobrArt(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub OdrDatIsporNar(ByVal AktMoznost As String)
        Dim F As ObrOdrDatIsporakaNar = New ObrOdrDatIsporakaNar(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub PreglSPrometADHCela(ByVal AktMoznost As String)
        Dim F As PodgSPrometADH = New PodgSPrometADH(AktMoznost)
        F.MdiParent = oForm
        ' KojIzv is assigned before Show; Show raises the form's Load event on first display, so a
        ' value set afterwards would arrive too late for any setup that runs on Load.
        F.KojIzv = "AdhCela"
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub ExpDeta(ByVal AktMoznost As String)
        Dim F As ObrExpDeta = New ObrExpDeta(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub SporedbaNarIspor(ByVal AktMoznost As String)
        Dim F As PodgSporNarIspor = New PodgSporNarIspor(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub PreglABarPak(ByVal AktMoznost As String)
        Dim F As PodgABarPak = New PodgABarPak(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub GenerWMSLokac(ByVal AktMoznost As String)
        Dim F As ObrGenerLokPoSolsalix = New ObrGenerLokPoSolsalix(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    ''' <summary>
    ''' Opens MaskPlanBudzet with the mode string "DIV"; VnPlanBudzetPoKonta and
    ''' VnPlanBudzetPoGrKonta below differ only in passing "ANAL" and "GRANAL", and each of the
    ''' three creates its own BazaPlanBudzet.
    ''' </summary>
    Private Shared Sub VnPlanBudzet(ByVal AktMoznost As String)
        Dim L As BazaPlanBudzet = New BazaPlanBudzet
        Dim F As MaskPlanBudzet = New MaskPlanBudzet(L, AktMoznost, "DIV")
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub VnPlanBudzetPoKonta(ByVal AktMoznost As String)
        Dim L As BazaPlanBudzet = New BazaPlanBudzet
        Dim F As MaskPlanBudzet = New MaskPlanBudzet(L, AktMoznost, "ANAL")
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub VnPlanBudzetPoGrKonta(ByVal AktMoznost As String)
        Dim L As BazaPlanBudzet = New BazaPlanBudzet
        Dim F As MaskPlanBudzet = New MaskPlanBudzet(L, AktMoznost, "GRANAL")
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub


    ''' <summary>
    ''' AbarPak opens MaskABarPak on a new BazaABarPak, whereas PreglABarPak above opens PodgABarPak
    ''' with no data object.
    ''' </summary>
    Private Shared Sub AbarPak(ByVal AktMoznost As String)
        Dim L As BazaABarPak = New BazaABarPak
        Dim F As MaskABarPak = New MaskABarPak(L, AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub SostArtPelveLin(ByVal AktMoznost As String)
        Dim F As PodgSostArtPelveLin = New PodgSostArtPelveLin(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub PromNabCOrgEdi(ByVal AktMoznost As String)
        Dim F As ObrPromNabCPoOrg = New ObrPromNabCPoOrg(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    ''' <summary>
    ''' KojSifr is passed straight through to PodgPreglPlanBudzet, so the caller, not this method,
    ''' picks which variant the window opens with.
    ''' </summary>
    Private Shared Sub PreglBudzet(ByVal AktMoznost As String, ByVal KojSifr As String)
        Dim F As PodgPreglPlanBudzet = New PodgPreglPlanBudzet(AktMoznost, KojSifr)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub


    Private Shared Sub EvidRedovNaracKomerc(ByVal AktMoznost As String)
        Dim F As PodgEvidRedovnPatn = New PodgEvidRedovnPatn(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub ProdPerKomObjArt(ByVal AktMoznost As String)
        Dim F As PodgProdKomObjArt = New PodgProdKomObjArt(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub ServisPreglTros(ByVal AktMoznost As String)
        ' Passes True as the second constructor argument and sets KojIzv to "TROS" before Show, so
        ' both values are in place when the form first loads.
        Dim F As PodgPreglServis = New PodgPreglServis(AktMoznost, True)
        F.MdiParent = oForm
        F.KojIzv = "TROS"
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub PDDGIOZP(ByVal AktMoznost As String)
        Dim F As PodgPDDGIOZP = New PodgPDDGIOZP(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    ''' <summary>
    ''' wFazaRabNal is forwarded unchanged into the PodgAutoInter constructor alongside AktMoznost.
    ''' </summary>
    Private Shared Sub AutoInter(ByVal AktMoznost As String, ByVal wFazaRabNal As String)
        Dim F As PodgAutoInter = New PodgAutoInter(AktMoznost, wFazaRabNal)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    ''' <summary>
    ''' Opens MaskRabNServis on a fresh BazaRabN, with the fixed argument "P" followed by the
    ''' caller's wSistemAlt, wOe and wBroj values and the NekojForm reference.
    ''' </summary>
    Private Shared Sub DirRabNalServis(ByVal AktMoznost As String, ByVal wSistemAlt As String, ByVal wOe As String, ByVal wBroj As String, ByVal NekojForm As Form)
        Dim L As BazaRabN = New BazaRabN
        Dim F As MaskRabNServis = New MaskRabNServis(L, AktMoznost, "P", wSistemAlt, wOe, wBroj, NekojForm)
        F.MdiParent = oForm
        ' Ednokraten is set to True before Show; DirRabNalServis, DirProfak, DirNarac and
        ' DirDevNarac all do this, while the other methods in this file leave it untouched.
        F.Ednokraten = True
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub FondZaVodi(ByVal AktMoznost As String)
        Dim F As PodgProdPer = New PodgProdPer(AktMoznost)
        ' PodgProdPer takes its selector through sKojIzv rather than KojIzv, set here to "VODI"
        ' before the form is attached and shown.
        F.sKojIzv = "VODI"
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub ObrZbMarkPrevNalog(ByVal AktMoznost As String)
        Dim F As ObrZbMarkPrevNalog = New ObrZbMarkPrevNalog(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    ''' <summary>
    ''' Picks the wtipNar letter passed to MaskNar from AktMoznost: it starts as "D", becomes "P"
    ''' for "a-nar_prod" and "V" for "a-profak_vit". For example, "a-nar_prod" opens MaskNar with
    ''' "P", while any option string not listed keeps "D".
    ''' </summary>
    Private Shared Sub DirProfak(ByVal AktMoznost As String, ByVal wOe As String, ByVal wDok As String, ByVal wBroj As String, ByVal NekojForm As Form)
        Dim L As BazaNaracki = New BazaNaracki
        Dim wtipNar As String = "D"
        If AktMoznost = "a-nar_prod" Then
            wtipNar = "P"
        ElseIf AktMoznost = "a-profak_vit" Then
            wtipNar = "V"
        End If
        Dim F As MaskNar = New MaskNar(L, AktMoznost, wtipNar, wOe, wDok, wBroj, NekojForm)
        F.MdiParent = oForm
        F.Ednokraten = True
        F.Show()
        PoslForm = F
    End Sub
    ''' <summary>
    ''' Same steps as DirProfak, except that only "a-profak_vit" changes wtipNar (to "V"), so
    ''' "a-nar_prod" yields "D" here; NarID_Poteklo is forwarded as an extra MaskNar constructor
    ''' argument.
    ''' </summary>
    Private Shared Sub DirNarac(ByVal AktMoznost As String, ByVal wOe As String, ByVal wDok As String, ByVal wBroj As String, ByVal NekojForm As Form, ByVal NarID_Poteklo As Integer)

        Dim L As BazaNaracki = New BazaNaracki
        Dim wtipNar As String = "D"
        If AktMoznost = "a-profak_vit" Then
            wtipNar = "V"
        End If
        Dim F As MaskNar = New MaskNar(L, AktMoznost, wtipNar, wOe, wDok, wBroj, NekojForm, NarID_Poteklo)
        F.MdiParent = oForm
        F.Ednokraten = True
        F.Show()
        PoslForm = F
    End Sub
    ''' <summary>
    ''' Takes no type letter: MaskDevNar receives the caller's wOe, wDok, wBroj, NekojForm and
    ''' NarID_Poteklo directly, on a new BazaDevNar.
    ''' </summary>
    Private Shared Sub DirDevNarac(ByVal AktMoznost As String, ByVal wOe As String, ByVal wDok As String, ByVal wBroj As String, ByVal NekojForm As Form, ByVal NarID_Poteklo As Integer)

        Dim L As BazaDevNar = New BazaDevNar
        Dim F As MaskDevNar = New MaskDevNar(L, AktMoznost, wOe, wDok, wBroj, NekojForm, NarID_Poteklo)
        F.MdiParent = oForm
        F.Ednokraten = True
        F.Show()
        PoslForm = F
    End Sub
    Private Shared Sub MatAnalArt(ByVal AktMoznost As String)
        Dim F As PodgAnalMatArt = New PodgAnalMatArt(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    ''' <summary>
    ''' AnalWSMDok and SpecWSMDok open the same PodgAnalWHM class; this one leaves KojIzv at the
    ''' form's own initial value, while SpecWSMDok sets "SPEC".
    ''' </summary>
    Private Shared Sub AnalWSMDok(ByVal AktMoznost As String)
        Dim F As PodgAnalWHM = New PodgAnalWHM(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub SpecWSMDok(ByVal AktMoznost As String)
        Dim F As PodgAnalWHM = New PodgAnalWHM(AktMoznost)
        F.MdiParent = oForm
        F.KojIzv = "SPEC"
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub VidMatPak(ByVal AktMoznost As String)
        Dim L As BazaKatSpecTipMat = New BazaKatSpecTipMat
        Dim F As MaskKatSpecTipMat = New MaskKatSpecTipMat(L, AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub DefMatPak(ByVal AktMoznost As String)
        Dim L As BazaKatSpecPakuv = New BazaKatSpecPakuv
        Dim F As MaskKatSpecPakuv = New MaskKatSpecPakuv(L, AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub ProizSpecMatPak(ByVal AktMoznost As String)
        Dim F As PodgPrKatSpecPakuv = New PodgPrKatSpecPakuv(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub MesEvidMatPak(ByVal AktMoznost As String)
        Dim F As PodgAnalKatSpecPakuv = New PodgAnalKatSpecPakuv(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    ''' <summary>
    ''' Same form class as MesEvidMatPak, distinguished only by setting KojIzv to "G" before Show.
    ''' </summary>
    Private Shared Sub GodEvidMatPak(ByVal AktMoznost As String)
        Dim F As PodgAnalKatSpecPakuv = New PodgAnalKatSpecPakuv(AktMoznost)
        F.MdiParent = oForm
        F.KojIzv = "G"
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub ObrWHMPopisIfc(ByVal AktMoznost As String)
        Dim F As ObrWHMPopisIFC = New ObrWHMPopisIFC(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub VnesFaktOdUplati(ByVal AktMoznost As String)
        Dim F As ObrVnesFaktOdUplati = New ObrVnesFaktOdUplati(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub
    Private Shared Sub VnesUplatiZaKomint(ByVal AktMoznost As String)
        Dim F As ObrVnesUplatiZaKomint = New ObrVnesUplatiZaKomint(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub MapArtImport(ByVal AktMoznost As String)
        Dim L As BazaArtMapImport = New BazaArtMapImport
        Dim F As MaskArtMapImport = New MaskArtMapImport(L, AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub ExcelNarLanleno(ByVal AktMoznost As String)
        Dim F As ObrExcelNarLanleno = New ObrExcelNarLanleno(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub
    Private Shared Sub PrivilOperWHM(ByVal AktMoznost As String)
        Dim L As BazaWHMPrivOper = New BazaWHMPrivOper
        Dim F As MaskWHMPrivOper = New MaskWHMPrivOper(L, AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub
    Private Shared Sub KomintBezKomintPat(ByVal AktMoznost As String)
        Dim F As PodgKomintPat = New PodgKomintPat(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub
    ''' <summary>
    ''' Shares PodgKomintPat with KomintBezKomintPat; setting KojIzv to "PREGL" is the only
    ''' difference between the two entries.
    ''' </summary>
    Private Shared Sub PreglKomintPat(ByVal AktMoznost As String)
        Dim F As PodgKomintPat = New PodgKomintPat(AktMoznost)
        F.MdiParent = oForm
        F.KojIzv = "PREGL"
        F.Show()
        PoslForm = F
    End Sub
    Private Shared Sub DailyTrack(ByVal AktMoznost As String)
        Dim F As PodgDailyTracking = New PodgDailyTracking(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub
    Private Shared Sub SpecKartKorPoKomint(ByVal AktMoznost As String)
        Dim F As PodgSpecPromKorPoKomint = New PodgSpecPromKorPoKomint(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub BlagIzvDatumVnes(ByVal AktMoznost As String)
        Dim F As PodgBlagIzvDatVnes = New PodgBlagIzvDatVnes(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub IsporPONar(ByVal AktMoznost As String)
        Dim F As ObrIsporPoNar = New ObrIsporPoNar(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub ProdPoGodMesPatKup(ByVal AktMoznost As String)
        Dim F As PodgProdPoGodMesPatKup = New PodgProdPoGodMesPatKup(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub ObrOptZalPoOe(ByVal AktMoznost As String)
        Dim F As ObrPromOptZalPoOe = New ObrPromOptZalPoOe(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub
    Private Shared Sub ObrDistrib(ByVal AktMoznost As String)
        Dim F As ObrDistributeriZC = New ObrDistributeriZC(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub
    Private Shared Sub MCKatPozicii(ByVal AktMoznost As String)
        Dim L As BazaMCKatPoz = New BazaMCKatPoz
        Dim F As MaskMCKatPoz = New MaskMCKatPoz(L, AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub
    Private Shared Sub MCListi(ByVal AktMoznost As String)
        Dim L As BazaMCLista = New BazaMCLista
        Dim F As MaskMCLista = New MaskMCLista(L, AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub
    Private Shared Sub KartTrosMest(ByVal AktMoznost As String)
        Dim F As PodgKartVidTros = New PodgKartVidTros(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub
    Private Shared Sub WMSKritZal(ByVal AktMoznost As String)
        Dim F As PodgWHM = New PodgWHM(AktMoznost)
        F.MdiParent = oForm
        F.KojIzv = "KRIT"
        F.Show()
        PoslForm = F
    End Sub
    ''' <summary>
    ''' PodgPregTrans is opened with KojIzv "MCANAL" here and "MCSOSTDAT" in PreglMCSostDat, with
    ''' the same constructor call otherwise.
    ''' </summary>
    Private Shared Sub PreglTransMC(ByVal AktMoznost As String)
        Dim F As PodgPregTrans = New PodgPregTrans(AktMoznost)
        F.MdiParent = oForm
        F.KojIzv = "MCANAL"
        F.Show()
        PoslForm = F
    End Sub
    Private Shared Sub PreglIsporPoNar(ByVal AktMoznost As String)
        Dim F As PodgIsporPoNar = New PodgIsporPoNar(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub
    ''' <summary>
    ''' KojEkr is forwarded as the second ObrPrevzNarac constructor argument.
    ''' </summary>
    Private Shared Sub PrevzNarac(ByVal AktMoznost As String, ByVal KojEkr As String)
        Dim F As ObrPrevzNarac = New ObrPrevzNarac(AktMoznost, KojEkr)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub ProdImpZalNedMes(ByVal AktMoznost As String)
        Dim F As PodgSalesToTrade = New PodgSalesToTrade(AktMoznost)
        F.MdiParent = oForm
        F.KojIzv = "PZI_NM"
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub PreglMCSostDat(ByVal AktMoznost As String)
        Dim F As PodgPregTrans = New PodgPregTrans(AktMoznost)
        F.MdiParent = oForm
        F.KojIzv = "MCSOSTDAT"
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub SpecnenplpobIOS(ByVal AktMoznost As String)
        Dim F As PodgSpecNenplPobIOS = New PodgSpecNenplPobIOS(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub EtikWHMRokLot(ByVal AktMoznost As String)
        Dim F As PodgEtikABarPak = New PodgEtikABarPak(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub KArtArtDalrenia(ByVal AktMoznost As String)
        Dim F As PodgKartArtDalrenia = New PodgKartArtDalrenia(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub
    Private Shared Sub KatPodSifra(ByVal AktMoznost As String)
        Dim L As BazaKatPodSifra = New BazaKatPodSifra
        Dim F As MaskKatPodSifra = New MaskKatPodSifra(L, AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub DeklArt(ByVal AktMoznost As String)
        Dim L As BazaDeklArt = New BazaDeklArt
        Dim F As MaskDeklArt = New MaskDeklArt(L, AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub ObrFakturaOdNar(ByVal AktMoznost As String)
        Dim F As ObrFaktOdNar = New ObrFaktOdNar(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    ''' <summary>
    ''' Asks through Izbor.OpciiGrpRes for one of two options before opening anything; the answer is
    ''' read back from BrDatoteki after the call rather than taken from a return value.
    ''' </summary>
    Private Shared Sub TrebProizPolu(ByVal AktMoznost As String)
        Dim IzborOpcija() As String = {"x-vlez-polupr", "x-izlez-polupr"}
        ' BrDatoteki starts at 2, equal to the length of IzborOpcija, and is inspected after the
        ' call: 0 leaves with no form opened and PoslForm unchanged, 1 selects DokTip "P", and any
        ' other value, including an unchanged 2, selects "T".
        Dim BrDatoteki As Integer = 2
        Izbor.OpciiGrpRes("izberi-opcija", IzborOpcija, BrDatoteki)
        Dim DokTip As String = ""
        ' The exit comes before any Baza or Mask object is created, so backing out of the choice
        ' leaves nothing behind in this method.
        If BrDatoteki = 0 Then Exit Sub
        If BrDatoteki = 1 Then
            DokTip = "P"
        Else
            DokTip = "T"
        End If

        Dim B As BazaDokRabNal = New BazaDokRabNal
        ' MaskDokRabNal receives the chosen DokTip plus a fixed "D" as its last argument; the
        ' variable is named M rather than F but goes through the same attach, show and record
        ' steps.
        Dim M As MaskDokRabNal = New MaskDokRabNal(B, AktMoznost, DokTip, "D")
        M.MdiParent = oForm
        M.Show()
        PoslForm = M
    End Sub

    Private Shared Sub EtikDeklRAbN(ByVal AktMoznost As String)
        Dim F As PodgRabNalog = New PodgRabNalog(AktMoznost)
        F.MdiParent = oForm
        F.KojIzv = "ETDEKL"
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub TipAktivnosti(ByVal AktMoznost As String)
        Dim L As BazaTipAktivnost = New BazaTipAktivnost
        Dim F As MaskTipAktivnosti = New MaskTipAktivnosti(L, AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub
    Private Shared Sub OsigPob(ByVal AktMoznost As String)
        Dim F As PodgIzvOsigKomint = New PodgIzvOsigKomint(AktMoznost)
        F.MdiParent = oForm
        F.KojIzv = ""
        F.Show()
        PoslForm = F
    End Sub

    ''' <summary>
    ''' PromAnalMes and PromSintMes share PodgPromAnalMes and differ only in KojIzv, "A" here and
    ''' "S" in PromSintMes.
    ''' </summary>
    Private Shared Sub PromAnalMes(ByVal AktMoznost As String)
        Dim F As PodgPromAnalMes = New PodgPromAnalMes(AktMoznost)
        F.MdiParent = oForm
        F.KojIzv = "A"
        F.Show()
        PoslForm = F
    End Sub
    Private Shared Sub PromSintMes(ByVal AktMoznost As String)
        Dim F As PodgPromAnalMes = New PodgPromAnalMes(AktMoznost)
        F.MdiParent = oForm
        F.KojIzv = "S"
        F.Show()
        PoslForm = F
    End Sub
    Private Shared Sub PodelNar(ByVal AktMoznost As String)
        Dim F As ObrPodelNar = New ObrPodelNar(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    ''' <summary>
    ''' PecSituacija, PreglDogovReal and SpecDogovReal all open PodgProekti; this one sets no
    ''' KojIzv, while the other two set "P" and "S".
    ''' </summary>
    Private Shared Sub PecSituacija(ByVal AktMoznost As String)
        Dim F As PodgProekti = New PodgProekti(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub
    Private Shared Sub PreglDogovReal(ByVal AktMoznost As String)
        Dim F As PodgProekti = New PodgProekti(AktMoznost)
        F.MdiParent = oForm
        F.KojIzv = "P"
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub SpecDogovReal(ByVal AktMoznost As String)
        Dim F As PodgProekti = New PodgProekti(AktMoznost)
        F.MdiParent = oForm
        F.KojIzv = "S"
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub ProdmesPP(ByVal AktMoznost As String)
        Dim F As PodgProdPoMeseciPriPiv = New PodgProdPoMeseciPriPiv(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub UslKolRabFra(ByVal AktMoznost As String)
        Dim L As BazaUslKolRabFra = New BazaUslKolRabFra
        Dim F As MaskUslKolRabFra = New MaskUslKolRabFra(L, AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub SporedbaPlanskiCeni(ByVal AktMoznost As String)
        Dim F As PodgSporPlanCeni = New PodgSporPlanCeni(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    ''' <summary>
    ''' As with the other Baza and Mask pairs, each call builds a new BazaOgrArt, so every open
    ''' window of this kind works on its own data object.
    ''' </summary>
    Private Shared Sub OgranicuvanjeArt(ByVal AktMoznost As String)
        Dim L As BazaOgrArt = New BazaOgrArt
        Dim F As MaskOgrArt = New MaskOgrArt(L, AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    Private Shared Sub BrojVlezovi(ByVal AktMoznost As String)
        Dim F As PodgBrojVlezovi = New PodgBrojVlezovi(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub

    ''' <summary>
    ''' Last entry of the region; like the rest, it records the new PodgIskorTransVoz in PoslForm
    ''' only after Show has been called.
    ''' </summary>
    Private Shared Sub IskorTransVoz(ByVal AktMoznost As String)
        Dim F As PodgIskorTransVoz = New PodgIskorTransVoz(AktMoznost)
        F.MdiParent = oForm
        F.Show()
        PoslForm = F
    End Sub
#End Region


End Class
