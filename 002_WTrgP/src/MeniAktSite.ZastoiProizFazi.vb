' Opens one window per routine. Each shared sub builds a form, hands it the AktMoznost string
' unchanged, makes the shared oForm its MDI parent, shows it modelessly and then stores it in the
' shared PoslForm. Data-entry routines first create a fresh Baza object and pass it to the Mask
' form's constructor; the rest pass AktMoznost alone. A few subs set KojIzv or Ednokraten between
' construction and Show, which lets one form class serve several routines, as with PodgExcelAfter
' and PodgIzvPlanRealiz. DirArtikl and DirNarPat also take values from their caller and forward
' them to the form constructor, and DirNarPat derives one constructor argument from AktMoznost.
Partial Public Class MeniAktSite

    Private Shared Sub AnalizaSMAkcProd(ByVal AktMoznost As String)
        ' AktMoznost goes straight into the constructor with no check or change here, so an empty
        ' or Nothing value reaches the form as it is; the same holds in every sub below.
        Dim PSMAkc As New PodgSMAkciskaProd(AktMoznost)
        ' Setting MdiParent before Show makes the window appear inside oForm from its first paint.
        ' WinForms throws an ArgumentException if oForm is not an MDI container. A Nothing oForm
        ' leaves the window top-level.
        PSMAkc.MdiParent = oForm
        PSMAkc.Show()
        ' Show returns at once, so this line runs while the window is still open. The previous
        ' PoslForm reference is replaced, and nothing here closes the window it pointed to.
        PoslForm = PSMAkc
    End Sub

    Private Shared Sub FiscPromWAPT(ByVal AktMoznost As String)
        ' The second constructor argument is fixed at "FISK" in this routine; it is the only value
        ' besides AktMoznost that this sub supplies.
        Dim PPTApt5 As New PodgFiskPromWAPT(AktMoznost, "FISK")
        PPTApt5.MdiParent = oForm
        PPTApt5.Show()
        PoslForm = PPTApt5
    End Sub
    Private Shared Sub ProdPoPatArtMikro(ByVal AktMoznost As String)
        Dim PProdArtPat As New PodgProdArtPatnKumul(AktMoznost)
        PProdArtPat.MdiParent = oForm
        PProdArtPat.Show()
        PoslForm = PProdArtPat
    End Sub

    Private Shared Sub SporCenPoOrgEd(ByVal AktMoznost As String)
        Dim Form As New PodgSporCenOrgEd(AktMoznost)
        ' Form here is a local variable that holds a PodgSporCenOrgEd, not the Form type that
        ' appears in the DirArtikl and DirNarPat signatures.
        Form.MdiParent = oForm
        Form.Show()
        PoslForm = Form
    End Sub

    Private Shared Sub IzvSostAmbalaza(ByVal AktMoznost As String)
        Dim Form As New PodgIzvAmbalaza(AktMoznost)
        Form.MdiParent = oForm
        Form.Show()
        PoslForm = Form
    End Sub

    Private Shared Sub VnesPopisAmbalaza(ByVal AktMoznost As String)
        ' Data-entry routines like this one create a new Baza object on every call and give it to
        ' the Mask form. Two windows opened one after the other therefore each get their own data
        ' object rather than sharing one.
        Dim BazaLP As New BazaLPopisAmb
        Dim Form As New MaskLPopisAmb(BazaLP, AktMoznost)
        Form.MdiParent = oForm
        Form.Show()
        PoslForm = Form
    End Sub

    Private Shared Sub SpannaDM5(ByVal AktMoznost As String)
        Dim PSpMP5 As New PodgSpannaDM5(AktMoznost)
        PSpMP5.MdiParent = oForm
        PSpMP5.Show()
        PoslForm = PSpMP5
    End Sub

    Private Shared Sub SporCeniNaracLanvenex(ByVal AktMoznost As String)
        Dim PSporCNS As New PodgSporCeniNaracLanvenex(AktMoznost)
        PSporCNS.MdiParent = oForm
        PSporCNS.Show()
        PoslForm = PSporCNS
    End Sub

    Private Shared Sub AvtZapisnik(ByVal AktMoznost As String)
        Dim OAvtZap As New ObrAvtZapisnik(AktMoznost)
        OAvtZap.MdiParent = oForm
        OAvtZap.Show()
        PoslForm = OAvtZap
    End Sub

    Private Shared Sub ZbMakFaktOdProm(ByVal AktMoznost As String)
        Dim OZbirFakt As New ObrZbMakFaktOdProm(AktMoznost)
        OZbirFakt.MdiParent = oForm
        OZbirFakt.Show()
        PoslForm = OZbirFakt
    End Sub

    Private Shared Sub GrpGrpOrg(ByVal AktMoznost As String)
        Dim BazaGGO As New BazaGrpGrpOrg
        Dim Form As New MaskGrpGrpOrg(BazaGGO, AktMoznost)
        Form.MdiParent = oForm
        Form.Show()
        PoslForm = Form

    End Sub

    Private Shared Sub BrojacVlezDen(ByVal AktMoznost As String)
        ' This sub pairs BazaBrojacVlezDen with MaskBrojacVlezDen. PodgBrojacVlecDen below opens
        ' PodgBrojacVlezDen with AktMoznost alone, so the two routines create different classes
        ' even though their names are close.
        Dim BazaBVD As New BazaBrojacVlezDen
        Dim Form As New MaskBrojacVlezDen(BazaBVD, AktMoznost)
        Form.MdiParent = oForm
        Form.Show()
        PoslForm = Form
    End Sub

    Private Shared Sub PodgBrojacVlecDen(ByVal AktMoznost As String)
        Dim PBrojVD As New PodgBrojacVlezDen(AktMoznost)
        PBrojVD.MdiParent = oForm
        PBrojVD.Show()
        PoslForm = PBrojVD
    End Sub

    Private Shared Sub OtvoreniDelumZatv(ByVal AktMoznost As String)
        ' The local name PSpMP5 is reused from SpannaDM5 but holds a PodgOtvDelZatv. Local names
        ' across these subs do not track the form type, so read the New expression to see which
        ' window opens.
        Dim PSpMP5 As New PodgOtvDelZatv(AktMoznost)
        PSpMP5.MdiParent = oForm
        PSpMP5.Show()
        PoslForm = PSpMP5
    End Sub

    Private Shared Sub VnesKorRallaza(ByVal AktMoznost As String)
        Dim BazaKB As New BazaKartKor
        Dim Form As New MaskKartKorRallaza(BazaKB, AktMoznost)
        Form.MdiParent = oForm
        Form.Show()
        PoslForm = Form
    End Sub

    Private Shared Sub PreglKorRallaza(ByVal AktMoznost As String)
        Dim PKorBr As New PodgKorisniciRallaza(AktMoznost)
        ' KojIzv gets "P" right after construction, before MdiParent and Show. Any code the form
        ' runs in its Load event, which fires during Show, can see "P" only because it is assigned
        ' first.
        PKorBr.KojIzv = "P"

        PKorBr.MdiParent = oForm
        PKorBr.Show()
        PoslForm = PKorBr
    End Sub

    Private Shared Sub ProdDileriPeriod(ByVal AktMoznost As String)
        Dim PPvD As New PodgProdPoDileriPer(AktMoznost)
        PPvD.MdiParent = oForm
        PPvD.Show()
        PoslForm = PPvD
    End Sub
    Private Shared Sub ProdPoKategKup(ByVal AktMoznost As String)
        Dim PpKK As New PodgProdKategKup(AktMoznost)
        PpKK.MdiParent = oForm
        PpKK.Show()
        PoslForm = PpKK
    End Sub

    Private Shared Sub RasknNormPromOtv(ByVal AktMoznost As String)
        Dim RacNormOtv As New ObrRaskNormKontra(AktMoznost)
        RacNormOtv.MdiParent = oForm
        RacNormOtv.Show()
        PoslForm = RacNormOtv
    End Sub

    Private Shared Sub OstvVoProizPoBrivalin(ByVal AktMoznost As String)
        ' RacNormOtv is the same local name used in RasknNormPromOtv above, but here it holds a
        ' PodgOstvVoProizPoBrivalin, not an ObrRaskNormKontra.
        Dim RacNormOtv As New PodgOstvVoProizPoBrivalin(AktMoznost)
        RacNormOtv.MdiParent = oForm
        RacNormOtv.Show()
        PoslForm = RacNormOtv
    End Sub

    Private Shared Sub VnesInvPopis(ByVal AktMoznost As String)
        Dim Baza As New BazaInvPopis
        Dim Form As New MaskInvPopis(Baza, AktMoznost)
        Form.MdiParent = oForm
        Form.Show()
        PoslForm = Form
    End Sub

    Private Shared Sub EksportRallaza(ByVal AktMoznost As String)
        Dim ORobMag As New ObrExportMStrRALLAZA(AktMoznost)
        ORobMag.MdiParent = oForm
        ORobMag.Show()
        PoslForm = ORobMag
    End Sub

    Private Shared Sub ImportCenter(ByVal AktMoznost As String)
        ' ImportCenter and ExportCenter open two different classes, ObrImpTxtKalk and
        ' ObrExpTxtKalk, both held in a local named ORobMag like EksportRallaza above. Only the
        ' type in the New expression tells them apart.
        Dim ORobMag As New ObrImpTxtKalk(AktMoznost)
        ORobMag.MdiParent = oForm
        ORobMag.Show()
        PoslForm = ORobMag
    End Sub

    Private Shared Sub ExportCenter(ByVal AktMoznost As String)
        Dim ORobMag As New ObrExpTxtKalk(AktMoznost)
        ORobMag.MdiParent = oForm
        ORobMag.Show()
        PoslForm = ORobMag
    End Sub

    Private Shared Sub PlanProizDn(ByVal AktMoznost As String)
        Dim BazaPP As New BazaPlanProizDn
        Dim Form As New MaskPlanProizDn(BazaPP, AktMoznost)
        Form.MdiParent = oForm
        Form.Show()
        PoslForm = Form

    End Sub

    Private Shared Sub VnesDefNormi(ByVal AktMoznost As String)
        ' Baza is a new BazaDefNormi on each call. Moving it to a shared field would make every
        ' MaskDefNormi window opened from here work on one object.
        Dim Baza As New BazaDefNormi
        Dim Form As New MaskDefNormi(Baza, AktMoznost)
        Form.MdiParent = oForm
        Form.Show()
        PoslForm = Form
    End Sub

    Private Shared Sub OperMas(ByVal AktMoznost As String)
        Dim Baza As New BazaOperMas
        Dim Form As New MaskOperMas(Baza, AktMoznost)
        Form.MdiParent = oForm
        Form.Show()
        PoslForm = Form
    End Sub

    Private Shared Sub SifrMasini(ByVal AktMoznost As String)
        Dim BazaSm As New BazaMasini
        Dim FormSM As New MaskMasini(BazaSm, AktMoznost)
        FormSM.MdiParent = oForm
        FormSM.Show()
        PoslForm = FormSM
    End Sub

    Private Shared Sub SifrLinii(ByVal AktMoznost As String)
        ' SifrLinii repeats the BazaSm and FormSM local names from SifrMasini but creates
        ' BazaLinii and MaskLinii, a separate pair.
        Dim BazaSm As New BazaLinii
        Dim FormSM As New MaskLinii(BazaSm, AktMoznost)
        FormSM.MdiParent = oForm
        FormSM.Show()
        PoslForm = FormSM
    End Sub

    Private Shared Sub PriciniZaZastoj(ByVal AktMoznost As String)
        Dim BazaSm As New BazaPriciniZaZastoj
        Dim FormSM As New MaskPriciniZastoj(BazaSm, AktMoznost)
        FormSM.MdiParent = oForm
        FormSM.Show()
        PoslForm = FormSM
    End Sub

    Private Shared Sub PregIzvZastoi(ByVal AktMoznost As String)
        ' PregIzvZastoi and PregAnalizaZastoi both use a local named PSporCNS, as
        ' SporCeniNaracLanvenex does. Each creates its own class: PodgPregIzvZastoi here and
        ' PodgPregAnalizaZastoi below.
        Dim PSporCNS As New PodgPregIzvZastoi(AktMoznost)
        PSporCNS.MdiParent = oForm
        PSporCNS.Show()
        PoslForm = PSporCNS
    End Sub

    Private Shared Sub PregAnalizaZastoi(ByVal AktMoznost As String)
        Dim PSporCNS As New PodgPregAnalizaZastoi(AktMoznost)
        PSporCNS.MdiParent = oForm
        PSporCNS.Show()
        PoslForm = PSporCNS
    End Sub

    Private Shared Sub Zastoi(ByVal AktMoznost As String)
        ' Zastoi follows the Baza-plus-Mask pattern of PriciniZaZastoj above, with its own
        ' BazaZastoi and MaskZastoi classes.
        Dim BazaSm As New BazaZastoi
        Dim FormSM As New MaskZastoi(BazaSm, AktMoznost)
        FormSM.MdiParent = oForm
        FormSM.Show()
        PoslForm = FormSM
    End Sub

    Private Shared Sub PregledRabPlan(ByVal AktMoznost As String)
        Dim PRabPlan As New PodgRabotenPlan(AktMoznost)
        PRabPlan.MdiParent = oForm
        PRabPlan.Show()
        PoslForm = PRabPlan
    End Sub

    Private Shared Sub PreglPerFiTabKalk(ByVal AktMoznost As String)
        Dim PFiKal As New PodgFiTabelaKalk(AktMoznost)
        PFiKal.MdiParent = oForm
        PFiKal.Show()
        PoslForm = PFiKal
    End Sub

    Private Shared Sub PodgExcelAfter(ByVal AktMoznost As String)
        ' This sub shares its name with the form class PodgExcelAfter. New takes a type here, so
        ' the sub opens that form rather than calling itself.
        Dim PodgExcAf As New PodgExcelAfter(AktMoznost)
        PodgExcAf.MdiParent = oForm
        PodgExcAf.Show()
        PoslForm = PodgExcAf
    End Sub

    Private Shared Sub ArtTros(ByVal AktMoznost As String)
        Dim Baza As New BazaArtTros
        Dim Form As New MaskArtTros(Baza, AktMoznost)
        Form.MdiParent = oForm
        Form.Show()
        PoslForm = Form
    End Sub

    Private Shared Sub SpecProdPoArtGrp_APT5(ByVal AktMoznost As String)
        ' This is the same form class that PodgExcelAfter opens, with KojIzv set to "SPEC_PROM".
        ' MdiParent comes first here and KojIzv second, but both are assigned before Show, which
        ' is the order that matters for anything the form reads while loading.
        Dim PPPSV As New PodgExcelAfter(AktMoznost)
        PPPSV.MdiParent = oForm
        PPPSV.KojIzv = "SPEC_PROM"
        PPPSV.Show()
        PoslForm = PPPSV
    End Sub

    Private Shared Sub PodgNulaProdazba(ByVal AktMoznost As String)
        Dim PNP As New PodgNulaProdazba(AktMoznost)
        PNP.MdiParent = oForm
        PNP.Show()
        PoslForm = PNP
    End Sub

    Private Shared Sub PodgPobKupDatum(ByVal AktMoznost As String)
        Dim PNP As New PodgPobKupDatum(AktMoznost)
        PNP.MdiParent = oForm
        PNP.Show()
        PoslForm = PNP
    End Sub

    Private Shared Sub PodgZalStil(ByVal AktMoznost As String)
        Dim PNP As New PodgPregZalStil(AktMoznost)
        PNP.MdiParent = oForm
        PNP.Show()
        PoslForm = PNP
    End Sub

    Private Shared Sub PodgKartStil(ByVal AktMoznost As String)
        Dim PNP As New PodgPreglKartStil(AktMoznost)
        PNP.MdiParent = oForm
        PNP.Show()
        PoslForm = PNP
    End Sub

    Private Shared Sub PregObrExpLanvolio(ByVal AktMoznost As String)
        Dim PNP As New ObrExportLanvolio(AktMoznost)
        PNP.MdiParent = oForm
        PNP.Show()
        PoslForm = PNP
    End Sub

    Private Shared Sub ExportSema(ByVal AktMoznost As String)
        Dim PodgExpS As New PodgExportSema(AktMoznost)
        PodgExpS.MdiParent = oForm
        PodgExpS.Show()
        PoslForm = PodgExpS
    End Sub

    Private Shared Sub PovrziNarFaktRALLAZA(ByVal AktMoznost As String)
        Dim ObrPNB As New ObrPovrziNarFaktRALLAZA(AktMoznost)
        ObrPNB.MdiParent = oForm
        ObrPNB.Show()
        PoslForm = ObrPNB

    End Sub

    Private Shared Sub OptZalSMD(ByVal AktMoznost As String)
        Dim PDM As New PodgPrometDM5(AktMoznost)
        PDM.MdiParent = oForm
        ' PodgPrometDM5 receives KojIzv "OPTZAL" after MdiParent and before Show. This is the only
        ' sub in the class that opens PodgPrometDM5.
        PDM.KojIzv = "OPTZAL"
        PDM.Show()
        PoslForm = PDM
    End Sub

    Private Shared Sub ProdSoVrat(ByVal AktMoznost As String)
        Dim PSV As New PodgProdSoVrat(AktMoznost)
        PSV.MdiParent = oForm
        PSV.Show()
        PoslForm = PSV
    End Sub

    Private Shared Sub ImportSema(ByVal AktMoznost As String)
        Dim PSI As New PodgImportSema(AktMoznost)
        PSI.MdiParent = oForm
        PSI.Show()
        PoslForm = PSI
    End Sub

    Private Shared Sub RazlCeniZagl(ByVal AktMoznost As String)
        Dim PSI As New ObrRazlCeniZagl(AktMoznost)
        PSI.MdiParent = oForm
        PSI.Show()
        PoslForm = PSI
    End Sub

    Private Shared Sub NarPak(ByVal AktMoznost As String)
        Dim Baza As New BazaMagStavr
        ' MaskNarPak receives three empty strings after AktMoznost. NarPriemPak further down
        ' passes the same three empty strings to MaskNarPriem, and each of them creates its own
        ' new BazaMagStavr.
        Dim Form As New MaskNarPak(Baza, AktMoznost, "", "", "")
        Form.MdiParent = oForm
        Form.Show()
        PoslForm = Form
    End Sub

    Private Shared Sub UpravReversi(ByVal AktMoznost As String)
        Dim ORobMag As New ObrUprReversi(AktMoznost)
        ORobMag.MdiParent = oForm
        ORobMag.Show()
        PoslForm = ORobMag
    End Sub

    Private Shared Sub SpecOtvStavki(ByVal AktMoznost As String)
        Dim PSO As New PodgSpOtv(AktMoznost)
        PSO.MdiParent = oForm
        PSO.Show()
        PoslForm = PSO
    End Sub

    ''' <summary>
    ''' Unlike most subs here, this one takes wSifArt and NekojForm from its caller and passes both
    ''' to MaskArt without checks. An empty wSifArt or a Nothing NekojForm therefore reaches MaskArt
    ''' as is.
    ''' </summary>
    Private Shared Sub DirArtikl(ByVal AktMoznost As String, ByVal wSifArt As String, ByVal NekojForm As Form)
        Dim BazaA As New BazaArtikl
        Dim FormA As New MaskArt(BazaA, AktMoznost, wSifArt, NekojForm)
        FormA.MdiParent = oForm
        ' Ednokraten is set to True before Show, as in DirNarPat, so the form already holds it
        ' when it loads. None of the other subs here touch Ednokraten.
        FormA.Ednokraten = True
        FormA.Show()
        PoslForm = FormA
    End Sub

    Private Shared Sub NAvto(ByVal AktMoznost As String)
        Dim PNA As New PodgNAvto(AktMoznost)
        PNA.MdiParent = oForm
        PNA.Show()
        PoslForm = PNA
    End Sub

    Private Shared Sub SostArtVred(ByVal AktMoznost As String)
        Dim PSV As New PodgSostArtVred(AktMoznost)
        PSV.MdiParent = oForm
        PSV.Show()
        PoslForm = PSV
    End Sub

    Private Shared Sub SporedbaArtPOsn(ByVal AktMoznost As String)
        Dim PSV As New PodgSporedbaArtPOsn(AktMoznost)
        PSV.MdiParent = oForm
        PSV.Show()
        PoslForm = PSV
    End Sub

    Private Shared Sub BrisiDok(ByVal AktMoznost As String)
        Dim OBD As New ObrBrisiDok(AktMoznost)
        OBD.MdiParent = oForm
        OBD.Show()
        PoslForm = OBD
    End Sub

    Private Shared Sub ObrPerCenGrOrg(ByVal AktMoznost As String)
        Dim OPCGO As New ObrPerCenGrOrg(AktMoznost)
        OPCGO.MdiParent = oForm
        OPCGO.Show()
        PoslForm = OPCGO
    End Sub

    Private Shared Sub ExpWS(ByVal AktMoznost As String)
        Dim OBD As New ObrExpWS(AktMoznost)
        OBD.MdiParent = oForm
        OBD.Show()
        PoslForm = OBD
    End Sub

    Private Shared Sub PodgZalPoNarac(ByVal AktMoznost As String)
        Dim OBD As New PodgZalPoNarac(AktMoznost)
        OBD.MdiParent = oForm
        OBD.Show()
        PoslForm = OBD
    End Sub

    Private Shared Sub ZapisBrojTrgKng(ByVal AktMoznost As String)
        Dim OZBTK As New ObrZapBrTrgKng(AktMoznost)
        OZBTK.MdiParent = oForm
        OZBTK.Show()
        PoslForm = OZBTK
    End Sub

    Private Shared Sub ObrExpGIZOZP(ByVal AktMoznost As String)
        Dim OZBTK As New ObrExpGIZOZP(AktMoznost)
        OZBTK.MdiParent = oForm
        OZBTK.Show()
        PoslForm = OZBTK
    End Sub

    Private Shared Sub PreglKnigaNaRestoran(ByVal AktMoznost As String)
        Dim PKNA As New PodgKnigaRestoran(AktMoznost)
        PKNA.MdiParent = oForm
        PKNA.Show()
        PoslForm = PKNA
    End Sub

    Private Shared Sub SpecPobMTRX(ByVal AktMoznost As String)
        Dim PKNA As New PodgSpecPobMTRX(AktMoznost)
        PKNA.MdiParent = oForm
        PKNA.Show()
        PoslForm = PKNA
    End Sub

    Private Shared Sub NDGen(ByVal AktMoznost As String)
        Dim PKNA As New PodgNDGen(AktMoznost)
        PKNA.MdiParent = oForm
        PKNA.Show()
        PoslForm = PKNA
    End Sub

    Private Shared Sub NDMark(ByVal AktMoznost As String)
        Dim PKNA As New PodgNDMark(AktMoznost)
        PKNA.MdiParent = oForm
        PKNA.Show()
        PoslForm = PKNA
    End Sub

    Private Shared Sub DirNarPat(ByVal AktMoznost As String, ByVal wOe As String,
                                  ByVal wDok As String, ByVal wBroj As String,
                                  ByVal NekojForm As Form, ByVal NarID_Poteklo As Integer)
        Dim BazaN As New BazaNaracki
        ' varKakviFakOtvor starts as "D" and becomes "V" only when AktMoznost equals
        ' "a-profak_vit". For example, AktMoznost "a-profak_vit" gives MaskNar "V" as its third
        ' argument, and any other value, including an empty string, gives "D".
        Dim varKakviFakOtvor As String = "D"
        If AktMoznost = "a-profak_vit" Then varKakviFakOtvor = "V"
        ' After the derived flag, wOe, wDok, wBroj, NekojForm and NarID_Poteklo go to MaskNar in
        ' that order, unchanged. NarID_Poteklo is an Integer, so every caller has to supply a
        ' number even when it has no source order.
        Dim FormN As New MaskNar(BazaN, AktMoznost, varKakviFakOtvor, wOe, wDok, wBroj, NekojForm, NarID_Poteklo)
        FormN.MdiParent = oForm
        FormN.Ednokraten = True
        FormN.Show()
        PoslForm = FormN
    End Sub

    Private Shared Sub IzvFriz(ByVal AktMoznost As String)
        Dim PFriz As New PodgIzvFriz(AktMoznost)
        PFriz.MdiParent = oForm
        PFriz.Show()
        PoslForm = PFriz
    End Sub

    Private Shared Sub PodgAnalLot(ByVal AktMoznost As String)
        Dim PFriz As New PodgAnalizaLot(AktMoznost)
        PFriz.MdiParent = oForm
        PFriz.Show()
        PoslForm = PFriz
    End Sub

    Private Shared Sub FrizGolProdM(ByVal AktMoznost As String)
        ' FrizGolProdM follows the data-entry pattern with BazaGolProdMesto and MaskGolProdMesto;
        ' like the other Mask routines, it gets a fresh data object on each call.
        Dim BazaA As New BazaGolProdMesto
        Dim FormA As New MaskGolProdMesto(BazaA, AktMoznost)
        FormA.MdiParent = oForm
        FormA.Show()
        PoslForm = FormA
    End Sub

    Private Shared Sub NarPriemPak(ByVal AktMoznost As String)
        Dim Baza As New BazaMagStavr
        Dim Form As New MaskNarPriem(Baza, AktMoznost, "", "", "")
        Form.MdiParent = oForm
        Form.Show()
        PoslForm = Form
    End Sub

    Private Shared Sub PodgPreglSSCC(ByVal AktMoznost As String)
        Dim PS As New PodgPreglSSCC(AktMoznost)
        PS.MdiParent = oForm
        PS.Show()
        PoslForm = PS
    End Sub

    Private Shared Sub UslKolRabArt(ByVal AktMoznost As String)
        ' UslKolRabArt and UslKolRabKomint below are parallel routines. Each creates its own Baza
        ' class and the matching Mask form, so changes to one pair do not affect the other.
        Dim BazaA As New BazaUslKolRabArt
        Dim FormA As New MaskUslKolRabArt(BazaA, AktMoznost)
        FormA.MdiParent = oForm
        FormA.Show()
        PoslForm = FormA
    End Sub

    Private Shared Sub UslKolRabKomint(ByVal AktMoznost As String)
        Dim BazaA As New BazaUslKolRabKomint
        Dim FormA As New MaskUslKolRabKomint(BazaA, AktMoznost)
        FormA.MdiParent = oForm
        FormA.Show()
        PoslForm = FormA
    End Sub

    Private Shared Sub PodgIzvPOSTrans(ByVal AktMoznost As String)
        Dim PS As New PodgIzvPosTrans(AktMoznost)
        PS.MdiParent = oForm
        PS.Show()
        PoslForm = PS
    End Sub

    Private Shared Sub ObrImpTransakcii(ByVal AktMoznost As String)
        ' OIT has the same type name as this sub, ObrImpTransakcii. As with PodgExcelAfter, New
        ' resolves to the class, so the sub opens the form.
        Dim OIT As New ObrImpTransakcii(AktMoznost)
        OIT.MdiParent = oForm
        OIT.Show()
        PoslForm = OIT
    End Sub

    Private Shared Sub PodgProdKomLorraTroP(ByVal AktMoznost As String)
        Dim PS As New PodgProdKomLorraTro(AktMoznost)
        PS.MdiParent = oForm
        PS.Show()
        PoslForm = PS
    End Sub

    Private Shared Sub PodgPreglCenObbevia(ByVal AktMoznost As String)

        Dim PS As New PodgCenovObbevia(AktMoznost)
        PS.MdiParent = oForm
        ' PodgCenovObbevia opens with KojIzv "Cenovnik", set before Show like the other report
        ' modes.
        PS.KojIzv = "Cenovnik"
        PS.Show()
        PoslForm = PS
    End Sub

    Private Shared Sub AnalPoRabNal(ByVal AktMoznost As String)
        Dim PAG As New PodgAnalPoRabNal(AktMoznost)
        PAG.MdiParent = oForm
        PAG.Show()
        PoslForm = PAG
    End Sub

    Private Shared Sub KonsAnaliza(ByVal AktMoznost As String)
        Dim PKA As New PodgKonsAnaliza(AktMoznost)
        PKA.MdiParent = oForm
        PKA.Show()
        PoslForm = PKA
    End Sub

    Private Shared Sub ExportGlk(ByVal AktMoznost As String)
        Dim PEOGD As New PodgExportGLK(AktMoznost)
        PEOGD.MdiParent = oForm
        PEOGD.Show()
        PoslForm = PEOGD
    End Sub

    Private Shared Sub PodgPredProizv(ByVal AktMoznost As String)
        Dim PDP As New PodgPredProizv(AktMoznost)
        PDP.MdiParent = oForm
        PDP.Show()
        PoslForm = PDP
    End Sub

    Private Shared Sub ZbirniNaracka(ByVal AktMoznost As String)
        Dim ZNaracka As New ObrZbirnaNaracka(AktMoznost)
        ZNaracka.MdiParent = oForm
        ZNaracka.Show()
        PoslForm = ZNaracka
    End Sub

    Private Shared Sub PlanProdProiz(ByVal AktMoznost As String)
        Dim BazaPP As New BazaPlanProdProiz
        ' PlanProdProiz matches PlanProizDn in shape but uses BazaPlanProdProiz and
        ' MaskPlanProdProiz, a separate data and form pair.
        Dim Form As New MaskPlanProdProiz(BazaPP, AktMoznost)
        Form.MdiParent = oForm
        Form.Show()
        PoslForm = Form

    End Sub

    Private Shared Sub MaskProizFazi(ByVal AktMoznost As String)
        ' This sub is named after the form class MaskProizFazi that it opens. MaskProizProces and
        ' MaskProizProcesFazi below do the same, each paired with its own Baza class.
        Dim Baza As New BazaProizFazi
        Dim Form As New MaskProizFazi(Baza, AktMoznost)
        Form.MdiParent = oForm
        Form.Show()
        PoslForm = Form
    End Sub

    Private Shared Sub MaskProizProces(ByVal AktMoznost As String)
        Dim Baza As New BazaProizProces
        Dim Form As New MaskProizProces(Baza, AktMoznost)
        Form.MdiParent = oForm
        Form.Show()
        PoslForm = Form
    End Sub

    Private Shared Sub MaskProizProcesFazi(ByVal AktMoznost As String)
        Dim Baza As New BazaProizProcesFazi
        Dim Form As New MaskProizProcesFazi(Baza, AktMoznost)
        Form.MdiParent = oForm
        Form.Show()
        PoslForm = Form
    End Sub

    Private Shared Sub RabNalProizFazi(ByVal AktMoznost As String)
        Dim Baza As New BazaRabNalPPFazi
        ' RabNalProizFazi opens MaskRabNalPPFazi with a new BazaRabNalPPFazi. PreglRabNalPPFazi
        ' below opens PodgRabNalPPFazi with AktMoznost alone.
        Dim Form As New MaskRabNalPPFazi(Baza, AktMoznost)
        Form.MdiParent = oForm
        Form.Show()
        PoslForm = Form
    End Sub

    Private Shared Sub PreglRabNalPPFazi(ByVal AktMoznost As String)
        Dim PFL As New PodgRabNalPPFazi(AktMoznost)
        PFL.MdiParent = oForm
        PFL.Show()
        PoslForm = PFL
    End Sub

    Private Shared Sub PromAnalKlasOrgEd(ByVal AktMoznost As String)
        Dim PFL As New PodgPromAnalKlasOrged(AktMoznost)
        PFL.MdiParent = oForm
        PFL.Show()
        PoslForm = PFL
    End Sub

    Private Shared Sub PodgPecSpecDok(ByVal AktMoznost As String)
        Dim PPSD As New PodgPecSpecDok(AktMoznost)
        PPSD.MdiParent = oForm
        PPSD.Show()
        PoslForm = PPSD
    End Sub

    Private Shared Sub PodgIzvPlanRealiz(ByVal AktMoznost As String)
        Dim pPlaRea As New PodgIzvPlanRealiz(AktMoznost)
        pPlaRea.MdiParent = oForm
        ' KojIzv is "R" here. PodgPreglPlanGener below opens the same PodgIzvPlanRealiz class with
        ' "P", so the two subs differ only in that value, which is set before Show in both.
        pPlaRea.KojIzv = "R"
        pPlaRea.Show()
        PoslForm = pPlaRea
    End Sub

    Private Shared Sub SSCCGenerirajPecati(ByVal AktMoznost As String)
        Dim OOTA As New ObrSSCCGenerirajPecati(AktMoznost)
        OOTA.MdiParent = oForm
        OOTA.Show()
        PoslForm = OOTA
    End Sub

    Private Shared Sub ExportLorreto(ByVal AktMoznost As String)
        ' The local OOTA is reused from SSCCGenerirajPecati but holds an ObrExpLjMlekLorreto.
        Dim OOTA As New ObrExpLjMlekLorreto(AktMoznost)
        OOTA.MdiParent = oForm
        OOTA.Show()
        PoslForm = OOTA
    End Sub

    Private Shared Sub PodgPreglPlanGener(ByVal AktMoznost As String)
        Dim pPlaRea As New PodgIzvPlanRealiz(AktMoznost)
        pPlaRea.MdiParent = oForm
        ' This is the same form as PodgIzvPlanRealiz above, and only KojIzv "P" differs. Changing
        ' the form's constructor or its KojIzv handling affects both routines.
        pPlaRea.KojIzv = "P"
        pPlaRea.Show()
        PoslForm = pPlaRea
    End Sub

    Private Shared Sub EksportZennovo(ByVal AktMoznost As String)
        Dim ExpTik As New ObrExportZennovo(AktMoznost)
        ExpTik.MdiParent = oForm
        ExpTik.Show()
        PoslForm = ExpTik
    End Sub

    Private Shared Sub GenFileNLB(ByVal AktMoznost As String)
        ' GenFileNLB reuses the ExpTik local from EksportZennovo but creates ObrExportNalogNLB, so
        ' the two export routines share only the pattern, not the class.
        Dim ExpTik As New ObrExportNalogNLB(AktMoznost)
        ExpTik.MdiParent = oForm
        ExpTik.Show()
        PoslForm = ExpTik
    End Sub

End Class
