' Opens screens from menu actions. Each action builds one form from the action string AktMoznost,
' with a fresh Baza object for the screens that take one. It sets any mode property the form
' reads, makes the form a child of the shared MDI container oForm and shows it without blocking.
' It then stores it in the shared PoslForm, so PoslForm always points at the last screen opened
' here. Several form types are reused by more than one action and are told apart only by a mode
' string or a constructor argument. The Dir actions also pass fixed identifying values and the
' calling NekojForm at construction.
Partial Public Class MeniAktSite

    ''' <summary>
    ''' Every action below follows the same steps: build the form, attach it to oForm as an MDI
    ''' child, show it, then record it in PoslForm. There is no check for an open instance, so
    ''' choosing the same item twice opens two windows.
    ''' </summary>
    Private Shared Sub StaDokrOdobr(ByVal AktMoznost As String)
        ' A new Baza is created per window, so two open copies of this screen never share one
        ' instance through this class.
        Dim Baza As New BazaDokrOdobr
        ' AktMoznost is passed through unchanged; no action in this class checks or alters it.
        Dim Frm As New MaskDokrOdobr(Baza, AktMoznost)
        ' Set before Show so the window opens inside oForm from the start rather than as a
        ' top-level window. Windows Forms throws ArgumentException here if oForm is not an MDI
        ' container.
        Frm.MdiParent = oForm
        ' Show is non-modal, so the method returns as soon as the window appears and the screen
        ' stays open after this Sub ends; the menu is not blocked while it is in use.
        Frm.Show()
        ' PoslForm is overwritten by every action in this class. If the constructor, the MdiParent
        ' assignment or Show throws, this line is never reached and PoslForm keeps the form it
        ' held before.
        PoslForm = Frm
    End Sub

    Private Shared Sub AnalnaracPoPat(ByVal AktMoznost As String)
        ' This form is built from AktMoznost alone. Unlike the Mask screens, no Baza object is
        ' created for it here.
        Dim Frm As New PodgAnalNarackiPoPat(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub IzvPromNabC(ByVal AktMoznost As String)
        Dim Frm As New PodgPromNabC(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub STTPoKomerc(ByVal AktMoznost As String)
        Dim Frm As New PodgSTTKomercReg(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub PopisAmb(ByVal AktMoznost As String)
        Dim Frm As New ObrPopisAmbalaza(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub PecOdobZadolPoArt(ByVal AktMoznost As String)
        ' PecOdobZadolPoArt is the only action in this class that opens PodgFinOZ, so "OZArt" is
        ' the only key this class ever gives that form.
        Dim Frm As New PodgFinOZ(AktMoznost)
        Frm.MdiParent = oForm
        ' KojIzv picks the report variant and must be set before Show. Show raises Load the first
        ' time, so any Load logic would otherwise see the form's default instead.
        Frm.KojIzv = "OZArt"
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub VidDog(ByVal AktMoznost As String)
        Dim Baza As New BazaVidDog
        Dim Frm As New MaskVidDog(Baza, AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub VernTraenje(ByVal AktMoznost As String)
        Dim Baza As New BazaVernTraenje
        Dim Frm As New MaskVernTraenje(Baza, AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub TarModel(ByVal AktMoznost As String)
        Dim Baza As New BazaTarModel
        Dim Frm As New MaskTarModel(Baza, AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub CenImp(ByVal AktMoznost As String)
        Dim Baza As New BazaCenImp
        Dim Frm As New MaskCenImp(Baza, AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub MinusKart(ByVal AktMoznost As String)
        Dim Frm As New PodgMinusKart(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub SporZalMagMatRabotenje(ByVal AktMoznost As String)
        ' PodgWHM is opened only here, always with "SPOR_ZAL". The string is passed exactly as
        ' written, so its spelling and case must match whatever the form compares it with.
        Dim Frm As New PodgWHM(AktMoznost)
        Frm.MdiParent = oForm
        Frm.KojIzv = "SPOR_ZAL"
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub NaplEdnost(ByVal AktMoznost As String)
        Dim Frm As New PodgNaplEdnost(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub KartLot2Tab(ByVal AktMoznost As String)
        Dim Frm As New PodgKartLot(AktMoznost)
        Frm.MdiParent = oForm
        ' This is the only action that opens PodgKartLot, so the form's own default KojIzv is
        ' never reached from this class.
        Frm.KojIzv = "2Tab"
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub Karakt(ByVal AktMoznost As String)
        Dim Baza As New BazaKarakt
        Dim Frm As New MaskKarakt(Baza, AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub ProvLikvDok(ByVal AktMoznost As String)
        ' ProvLikvDok and the other Obr screens follow the same pattern. They take only AktMoznost
        ' and need no mode property.
        Dim Frm As New ObrProvLikvDok(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub MerenjaZaArt(ByVal AktMoznost As String)
        Dim Baza As New BazaMerenjaZaArt
        Dim Frm As New MaskMerenjaZaArt(Baza, AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub PresmZaZbDok(ByVal AktMoznost As String)
        ' The method name does not follow the form name: PresmZaZbDok builds ObrZbPri. To find
        ' which action opens a form, search for the form type, not the action name.
        Dim Frm As New ObrZbPri(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub PreglDokPrenosnici(ByVal AktMoznost As String)
        Dim Frm As New PodgPreglPren(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    ''' <summary>
    ''' Opens the single journal entry given by wTipNal and wBrojNal. NekojForm is handed to the new
    ''' form unchanged. Ednokraten is set before Show, as in every other Dir action.
    ''' </summary>
    Private Shared Sub DirGknal(ByVal AktMoznost As String, ByVal wTipNal As String, ByVal wBrojNal As String, ByVal NekojForm As Form)
        Dim Baza As New BazaGKNal
        ' The journal type and number are fixed through the constructor, not through properties
        ' set later. This screen therefore knows which entry to open from the moment it exists.
        Dim Frm As MaskGKNal = New MaskGKNal(Baza, AktMoznost, wTipNal, wBrojNal, NekojForm)
        Frm.MdiParent = oForm
        ' Gknal in the other partial file opens the same MaskGKNal with only Baza and AktMoznost
        ' and never sets Ednokraten. This flag is what separates the direct-open path from the
        ' menu path.
        Frm.Ednokraten = True
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub SporZalMatLot(ByVal AktMoznost As String)
        ' SporZalMatLot and SporZalMagMatRabotenje look alike but build different form types,
        ' PodgSporZalMatLot and PodgWHM.
        Dim Frm As New PodgSporZalMatLot(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub AMDBrz(ByVal AktMoznost As String)
        Dim Frm As New PodgAMDBrz(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub DirMatDok(ByVal AktMoznost As String, ByVal wOe As String, ByVal wDok As String, ByVal wBroj As String, ByVal NekojForm As Form)
        Dim Baza As New BazaDokr
        ' Arguments go in the order Baza, AktMoznost, mask type, wOe, wDok, wBroj, NekojForm. The
        ' three document strings share the type String, so swapping two of them would still
        ' compile and would open the wrong document.
        Dim Frm As MaskDokr = New MaskDokr(Baza, AktMoznost, MaskDokr.TipoviMaskaDokr.Standarden, wOe, wDok, wBroj, NekojForm)
        Frm.MdiParent = oForm
        Frm.Ednokraten = True
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub PecPresmOtkup(ByVal AktMoznost As String)
        Dim Frm As New PodgPecDok3Param(AktMoznost)
        Frm.MdiParent = oForm
        ' "PresmOtkup" is the only KojIzv value this class sets on PodgPecDok3Param.
        Frm.KojIzv = "PresmOtkup"
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub PecOtkLista(ByVal AktMoznost As String)
        ' The second constructor argument selects the list variant. PodgOtkLista is opened with
        ' "O" here, "S" in SpecArtOtkLista and "I" in PecIspLista.
        Dim Frm As New PodgOtkLista(AktMoznost, "O")
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub SpecArtOtkLista(ByVal AktMoznost As String)
        Dim Frm As New PodgOtkLista(AktMoznost, "S")
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub DirOtkup(ByVal AktMoznost As String, ByVal wOe As String, ByVal wDok As String, ByVal wBroj As String, ByVal NekojForm As Form)
        Dim Baza As New BazaDokr
        ' Uses the same BazaDokr type as DirMatDok, but a different screen, with "K" as its third
        ' constructor argument where DirMatDok passes TipoviMaskaDokr.Standarden.
        Dim Frm As MaskOtkup = New MaskOtkup(Baza, AktMoznost, "K", wOe, wDok, wBroj, NekojForm)
        Frm.MdiParent = oForm
        Frm.Ednokraten = True
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub MarkIspListi(ByVal AktMoznost As String)
        ' MarkIspListi opens ObrMarkIspLista, while PecIspLista opens PodgOtkLista with "I". These
        ' are separate form types despite the similar names.
        Dim Frm As New ObrMarkIspLista(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub PecIspLista(ByVal AktMoznost As String)
        Dim Frm As New PodgOtkLista(AktMoznost, "I")
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub LstPartic(ByVal AktMoznost As String)
        Dim Baza As New BazaLstPartic
        Dim Frm As New MaskLstPartic(Baza, AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub NarBO(ByVal AktMoznost As String)
        Dim Baza As New BazaNaracki
        ' This "S" is a constructor argument of MaskNarBO. It has no link to the "S" passed to
        ' PodgOtkLista in SpecArtOtkLista, because each constructor reads its own argument.
        Dim Frm As New MaskNarBO(Baza, AktMoznost, "S")
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub OtkazNarBO(ByVal AktMoznost As String)
        ' OtkazNarBO gets no Baza, although NarBO above builds MaskNarBO with a new BazaNaracki.
        ' The two actions share no object.
        Dim Frm As New ObrOtkaziNar(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub DDVPrijava(ByVal AktMoznost As String)
        Dim Frm As New PodgPreglDDVPrijava(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub PodgZaPrenos(ByVal AktMoznost As String)
        ' The method is named PodgZaPrenos but builds ObrPodZaPrenos. No form type called
        ' PodgZaPrenos is used in this class.
        Dim Frm As New ObrPodZaPrenos(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub ObrKonsolProm(ByVal AktMoznost As String)
        ' ObrKonsolProm builds ObrRasknProm. The type that is created, not the method name,
        ' decides which screen opens.
        Dim Frm As New ObrRasknProm(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub ProdZV_EkstInt(ByVal AktMoznost As String)
        Dim Frm As New PodgZVProd(AktMoznost)
        Frm.MdiParent = oForm
        ' Each PodgZVProd action builds its own instance, so two of these reports can be open at
        ' once with different keys.
        Frm.KojIzv = "EkstInt"
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub IntRealZV_Mes(ByVal AktMoznost As String)
        ' PodgZVProd serves several reports that differ only by KojIzv: "EkstInt", "IntRealMes",
        ' "ZalPoMes", "ProizPoMes" and "Realiz". "PerFinIzv" and "OpstiTros" are set on
        ' PodgZVProd1 instead, so moving a key between the two forms changes which form reads it.
        Dim Frm As New PodgZVProd(AktMoznost)
        Frm.MdiParent = oForm
        Frm.KojIzv = "IntRealMes"
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub SmeniProizv(ByVal AktMoznost As String)
        Dim Baza As New BazaSmeni
        Dim Frm As New MaskSmeni(Baza, AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub TopListaSoZaliha(ByVal AktMoznost As String)
        ' KojTopList is left at the form's default here. UpravSoZaliha is the only action in this
        ' class that changes it.
        Dim Frm As New PodgTopListaZaliha(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub FinSostNaDatum(ByVal AktMoznost As String)
        Dim Frm As New PodgFinSostDat(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub PecEtikKasa(ByVal AktMoznost As String)
        Dim Frm As New PodgEtik(AktMoznost)
        Frm.MdiParent = oForm
        ' "KASA" is the only key this class sets on PodgEtik. The label screens in the other
        ' partial file use an Etik property instead of KojIzv.
        Frm.KojIzv = "KASA"
        Frm.Show()
        PoslForm = Frm
    End Sub

    ''' <summary>
    ''' Same form as TopListaSoZaliha; the only difference is KojTopList set to "UPRAV" before Show.
    ''' </summary>
    Private Shared Sub UpravSoZaliha(ByVal AktMoznost As String)
        Dim Frm As New PodgTopListaZaliha(AktMoznost)
        Frm.MdiParent = oForm
        Frm.KojTopList = "UPRAV"
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub IzvAkcRab(ByVal AktMoznost As String)
        Dim Frm As New PodgProdPoAkcCena(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub PlanAzPodel(ByVal AktMoznost As String)
        Dim Baza As New BazaPlanAzPodel
        Dim Frm As New MaskPlanAzPodel(Baza, AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub CRRKodovi(ByVal AktMoznost As String)
        Dim Baza As New BazaCRRKodovi
        Dim Frm As New MaskCRRKodovi(Baza, AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub PCrrKodovi(ByVal AktMoznost As String)
        ' PCrrKodovi builds PodgCrrKodovi from AktMoznost alone. CRRKodovi above builds
        ' MaskCRRKodovi with a BazaCRRKodovi, and the two action names differ only by a leading P
        ' and by case.
        Dim Frm As New PodgCrrKodovi(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub ObrOslobodiDok(ByVal AktMoznost As String)
        ' The method and the form share the name ObrOslobodiDok. The New expression takes the
        ' class, because the name is used there as a type.
        Dim Frm As New ObrOslobodiDok(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub SMRPromet(ByVal AktMoznost As String)
        Dim Frm As New PodgSmrPromet(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub CRR_Report(ByVal AktMoznost As String)
        Dim Frm As New Podg_CRR_CFR(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub SMRZal(ByVal AktMoznost As String)
        Dim Frm As New PodgSmrZal(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub SMRCenZalPellelor(ByVal AktMoznost As String)
        Dim Frm As New PodgSmrCenZalPellelor(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub EkvivArt(ByVal AktMoznost As String)
        Dim Baza As New BazaEkvivArt
        Dim Frm As New MaskEkvivArt(Baza, AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub IzvPlakKons(ByVal AktMoznost As String)
        Dim Frm As New PodgPlakKomp(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub GrpPromCenaSemaMarza(ByVal AktMoznost As String)
        Dim Frm As New ObrPromCenaSemaMarza(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub PecIdKarton(ByVal AktMoznost As String)
        Dim Frm As New PodgIdKarton(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub PreglNesprovC(ByVal AktMoznost As String)
        Dim Frm As New PodgNesprovC(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub FormulaDef(ByVal AktMoznost As String)
        Dim Baza As New BazaFormulaDef
        Dim Frm As New MaskFormulaDef(Baza, AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub PregFormulaDef(ByVal AktMoznost As String)
        ' Unlike the other actions, the report key comes first and AktMoznost second.
        Dim Frm As New PodgBezParam("FormulaDef", AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub PromCenaGrid(ByVal AktMoznost As String)
        Dim Frm As New ObrPromCeniGrupno(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub OtvStaKupZaDob(ByVal AktMoznost As String)
        Dim Frm As New PodgOtvStaKup(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub PromSifKup(ByVal AktMoznost As String)
        Dim Frm As New ObrPromSifEdenKup(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub SostKomintK(ByVal AktMoznost As String)
        Dim Frm As New PodgSostKomintK(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    ''' <summary>
    ''' Same form as BilSost, which leaves KojIzv at its default; here it is set to "BU". Setting it
    ''' ahead of MdiParent still places it before Show.
    ''' </summary>
    Private Shared Sub BilansUspeh(ByVal AktMoznost As String)
        Dim Frm As New PodgBilSost(AktMoznost)
        Frm.KojIzv = "BU"
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub ZV_PerFinIzv(ByVal AktMoznost As String)
        ' This is a separate form type from PodgZVProd. A KojIzv value accepted by one form is not
        ' implied to work on the other.
        Dim Frm As New PodgZVProd1(AktMoznost)
        Frm.MdiParent = oForm
        Frm.KojIzv = "PerFinIzv"
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub ZV_ZalPoMes(ByVal AktMoznost As String)
        Dim Frm As New PodgZVProd(AktMoznost)
        Frm.MdiParent = oForm
        Frm.KojIzv = "ZalPoMes"
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub ZV_ProizPoMes(ByVal AktMoznost As String)
        Dim Frm As New PodgZVProd(AktMoznost)
        Frm.MdiParent = oForm
        Frm.KojIzv = "ProizPoMes"
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub ZV_OpstiTros(ByVal AktMoznost As String)
        Dim Frm As New PodgZVProd1(AktMoznost)
        Frm.MdiParent = oForm
        Frm.KojIzv = "OpstiTros"
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub PolniKnigaTrg(ByVal AktMoznost As String)
        Dim Frm As New ObrPolniKnigaTrg(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub PolniAkciiPromoStaTemp(ByVal AktMoznost As String)
        Dim Frm As New ObrPolniAkciiPromoStaTemp(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub BilSost(ByVal AktMoznost As String)
        Dim Frm As New PodgBilSost(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub ZV_Realizacija(ByVal AktMoznost As String)
        Dim Frm As New PodgZVProd(AktMoznost)
        Frm.MdiParent = oForm
        ' The key is shortened to "Realiz" while the method is named ZV_Realizacija. Only the key
        ' string reaches the form.
        Frm.KojIzv = "Realiz"
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub EkvivDezen(ByVal AktMoznost As String)
        Dim Baza As New BazaEkvivDezen
        Dim Frm As New MaskEkvivDezen(Baza, AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub VnesCenPoKomintDog(ByVal AktMoznost As String)
        Dim Baza As New BazaCenovnikDog
        Dim Frm As New MaskCenovnikDog(Baza, AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub ProdNaplPodg(ByVal AktMoznost As String)
        Dim Frm As New PodgProdNaplPodgrupi(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub SpecCenDog(ByVal AktMoznost As String)
        ' PodgCenDog is shared by three actions that differ only by KojIzv: "Spec" here, "Anal" in
        ' AnalCenDog and "Dok" in PecCenDog.
        Dim Frm As New PodgCenDog(AktMoznost)
        Frm.MdiParent = oForm
        Frm.KojIzv = "Spec"
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub AnalCenDog(ByVal AktMoznost As String)
        Dim Frm As New PodgCenDog(AktMoznost)
        Frm.MdiParent = oForm
        Frm.KojIzv = "Anal"
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub PecCenDog(ByVal AktMoznost As String)
        Dim Frm As New PodgCenDog(AktMoznost)
        Frm.MdiParent = oForm
        Frm.KojIzv = "Dok"
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub TopPoArtKartKor(ByVal AktMoznost As String)
        Dim Frm As New PodgProdKartKorAPT5(AktMoznost)
        Frm.MdiParent = oForm
        ' This "Dok" is read by PodgProdKartKorAPT5, not PodgCenDog. Each form reads its own
        ' KojIzv, so the same string is not tied to one meaning across forms.
        Frm.KojIzv = "Dok"
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub ProdPoVremeAPT5(ByVal AktMoznost As String)
        ' The APT5 suffix does not point to one form. TopPoArtKartKor builds PodgProdKartKorAPT5,
        ' while ProdPoVremeAPT5 builds PodgPromPoSmetki.
        Dim Frm As New PodgPromPoSmetki(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub AktivPerCen(ByVal AktMoznost As String)
        Dim Frm As New ObrAktivPerCen(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub OZFinDokKArt(ByVal AktMoznost As String)
        Dim Frm As New ObrOZfindokkart(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub WhmMagSekKonf(ByVal AktMoznost As String)
        ' The plural and singular names are distinct pairs: BazaWhmSekcii goes with MaskWhmSekcii,
        ' and BazaWhmSekcija goes with MaskWhmSekcija in WhmSekKonf. Each action pairs the Baza
        ' and Mask of the same stem.
        Dim Baza As New BazaWhmSekcii
        Dim Frm As New MaskWhmSekcii(Baza, AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub WhmSekKonf(ByVal AktMoznost As String)
        Dim Baza As New BazaWhmSekcija
        Dim Frm As New MaskWhmSekcija(Baza, AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub PreglSolsalixMag(ByVal AktMoznost As String)
        Dim Frm As New PodgWhmSekcii(AktMoznost)
        ' PodgWhmSekcii shares its stem with MaskWhmSekcii but is a separate form type. "SEKCII"
        ' is the only key this class sets on it.
        Frm.KojIzv = "SEKCII"
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub WhmMagLokKonf(ByVal AktMoznost As String)
        ' The same plural and singular pairing holds here: BazaWhmLokacii with MaskWhmLokacii, and
        ' BazaWhmLokacija with MaskWhmLokacija in WhmLokKonf.
        Dim Baza As New BazaWhmLokacii
        Dim Frm As New MaskWhmLokacii(Baza, AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub WhmLokKonf(ByVal AktMoznost As String)
        Dim Baza As New BazaWhmLokacija
        Dim Frm As New MaskWhmLokacija(Baza, AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub ZalPoCenaIAmb(ByVal AktMoznost As String)
        Dim Frm As New PodgZalihaPoCenaiAmb(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub ExportPellaria(ByVal AktMoznost As String)
        Dim Frm As New ObrExpPellaria(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub PromSifArt(ByVal AktMoznost As String)
        Dim Frm As New ObrPromSifArt(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub ZbMarkPrevRalmelia(ByVal AktMoznost As String)
        Dim Frm As New ObrZbMarkPrevRalmelia(AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    ''' <summary>
    ''' Ednokraten is set and the window raised above the other MDI children only when wBringToFront
    ''' is True. Unlike the Dir actions, both happen after Show, so Load has already run with the
    ''' earlier value of Ednokraten.
    ''' </summary>
    Private Shared Sub Vozila(ByVal AktMoznost As String, ByVal wBringToFront As Boolean)
        Dim Baza As New BazaVozila
        Dim Frm As MaskVozila = New MaskVozila(Baza, AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        ' Comparing with True gives the same result as testing wBringToFront directly. With False
        ' the screen is only shown, and Ednokraten keeps whatever value the form had after Load.
        If wBringToFront = True Then
            Frm.Ednokraten = True
            ' BringToFront changes only the stacking order among oForm's children. It has no
            ' effect on PoslForm, which is set on the next line in both branches.
            Frm.BringToFront()
        End If
        PoslForm = Frm
    End Sub

    ''' <summary>
    ''' Same screen as Vozila, but opened for the article code wSifArt. Here Ednokraten is always
    ''' set, and before Show.
    ''' </summary>
    Private Shared Sub DirVozila(ByVal AktMoznost As String, ByVal wSifArt As String, ByVal NekojForm As Form)
        Dim Baza As New BazaVozila
        ' MaskVozila is built through two constructors in this class: (Baza, AktMoznost) in Vozila
        ' and (Baza, AktMoznost, wSifArt, NekojForm) here. The overload is chosen by the argument
        ' list.
        Dim Frm As MaskVozila = New MaskVozila(Baza, AktMoznost, wSifArt, NekojForm)
        Frm.MdiParent = oForm
        Frm.Ednokraten = True
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub VozIzjava(ByVal AktMoznost As String)
        Dim Baza As New BazaVozIzjava
        ' Declaring Frm As MaskVozIzjava and then assigning New gives the same typed variable as
        ' Dim Frm As New. Both styles appear in this class with no difference in behaviour.
        Dim Frm As MaskVozIzjava = New MaskVozIzjava(Baza, AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub KreditStatus(ByVal AktMoznost As String)
        Dim Baza As New BazaKreditStatus
        ' KreditStatus and KreditTipOpomena each build their own Baza and Mask pair. Neither
        ' shares an object with the other or with any earlier action.
        Dim Frm As MaskKreditStatus = New MaskKreditStatus(Baza, AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

    Private Shared Sub KreditTipOpomena(ByVal AktMoznost As String)
        Dim Baza As New BazaKreditTipOpomena
        Dim Frm As MaskKreditTipOpomena = New MaskKreditTipOpomena(Baza, AktMoznost)
        Frm.MdiParent = oForm
        Frm.Show()
        PoslForm = Frm
    End Sub

End Class
