' Opens the application's MDI child windows for reporting, data-entry and processing options, with
' one private shared method per option, so only code inside MeniAktSite can call them. Each method
' with a body constructs a new form from the AktMoznost string; a few also pass a second string,
' and most Mask forms first receive a freshly built Baza object. The method then attaches the form
' to the shared oForm, sometimes sets a report code, calls Show, and stores the form in the shared
' PoslForm. Several options reuse one form class and differ only in that code string. No method
' looks for an already open window, so every call opens another one.
Partial Public Class MeniAktSite

#Region " Objavi - Forma "

#End Region

#Region " Funkcii - Otvori Mask "


    ''' <summary>
    ''' The local is declared with its concrete type, so KojIzv can be set directly, without the
    ''' CType cast that the Form-typed locals further down need.
    ''' </summary>
    Private Shared Sub MesPoReg(ByVal AktMoznost As String)
        'modul za mesecni pregledi po reg na dokumenti
        Dim FormMesPoReg As New PodgSalesToTrade(AktMoznost)
        ' MdiParent is assigned before Show, so the form is already an MDI child of oForm when it
        ' first appears.
        FormMesPoReg.MdiParent = oForm
        ' KojIzv is set before Show, so the code is already in place when the form's Load event
        ' runs on first display.
        FormMesPoReg.KojIzv = "REG"
        FormMesPoReg.Show()
        ' PoslForm is overwritten on every open, so it refers only to the most recently opened
        ' form. Earlier windows stay open but are no longer referenced through it.
        PoslForm = FormMesPoReg
    End Sub

    ''' <summary>
    ''' PreglFiTab, PreglDefFiTab and PreglPerFiTab all build PodgFiTabela from the same AktMoznost.
    ''' They differ only in the code they set: P here, DEF and PER in the next two methods.
    ''' </summary>
    Private Shared Sub PreglFiTab(ByVal AktMoznost As String)
        'modul za prikaz na fin tabelite
        Dim FormFiTab As New PodgFiTabela(AktMoznost)
        FormFiTab.MdiParent = oForm
        FormFiTab.KojIzv = "P"
        FormFiTab.Show()
        PoslForm = FormFiTab
    End Sub
    ''' <summary>
    ''' The local shares the name of the PreglFiTab method above, but it is scoped to this method
    ''' and only holds the new PodgFiTabela.
    ''' </summary>
    Private Shared Sub PreglDefFiTab(ByVal AktMoznost As String)
        'modul za prikaz na tabelite vo defanzivna finansija
        Dim PreglFiTab As New PodgFiTabela(AktMoznost)
        PreglFiTab.MdiParent = oForm
        ' The code is a plain string that the compiler does not check, so it must be spelled
        ' exactly as PodgFiTabela expects.
        PreglFiTab.KojIzv = "DEF"
        PreglFiTab.Show()
        PoslForm = PreglFiTab
    End Sub
    Private Shared Sub PreglPerFiTab(ByVal AktMoznost As String)
        'modul za prikaz na tabelite na podatoci vo periodot
        Dim PreglFiTab As New PodgFiTabela(AktMoznost)
        PreglFiTab.MdiParent = oForm
        ' PER is the third and last PodgFiTabela variant opened from this file.
        PreglFiTab.KojIzv = "PER"
        PreglFiTab.Show()
        PoslForm = PreglFiTab
    End Sub

    ''' <summary>
    ''' A fresh BazaPrivKoncept is built on each call and handed to the mask, so two open windows
    ''' are never given the same Baza instance.
    ''' </summary>
    Private Shared Sub PrivKoncept(ByVal AktMoznost As String)
        'modul za pripis na vkupniot priliv na posebni troskovni mesta spored odreden koncept
        Dim FormPrivKoncept As System.Windows.Forms.Form
        Dim BazKoncept As New BazaPrivKoncept

        ' The Baza object is the first constructor argument and AktMoznost the second; the other
        ' Mask constructors in this file follow the same argument order.
        FormPrivKoncept = New MaskPrivKoncept(BazKoncept, AktMoznost)
        FormPrivKoncept.MdiParent = oForm
        FormPrivKoncept.Show()
        PoslForm = FormPrivKoncept
    End Sub
    ''' <summary>
    ''' TopVkrsPoKom, TopVkrsPoArt and ProdArtOpcKom share PodgVkrstProdKom. They differ only in the
    ''' codes VKRIT, AKRIT and OKRIT.
    ''' </summary>
    Private Shared Sub TopVkrsPoKom(ByVal AktMoznost As String)
        'topovi vkupen priliv po komitent
        Dim FormTopKom As System.Windows.Forms.Form
        FormTopKom = New PodgVkrstProdKom(AktMoznost)
        FormTopKom.MdiParent = oForm
        ' The local is typed as Form, so CType is needed to reach KojIzv. The cast cannot fail,
        ' because the object was just constructed as PodgVkrstProdKom.
        CType(FormTopKom, PodgVkrstProdKom).KojIzv = "VKRIT"
        FormTopKom.Show()
        PoslForm = FormTopKom
    End Sub
    Private Shared Sub TopVkrsPoArt(ByVal AktMoznost As String)
        'topovi vkupen priliv po Artikal
        Dim FormTopArt As System.Windows.Forms.Form
        FormTopArt = New PodgVkrstProdKom(AktMoznost)
        FormTopArt.MdiParent = oForm
        CType(FormTopArt, PodgVkrstProdKom).KojIzv = "AKRIT"
        FormTopArt.Show()
        PoslForm = FormTopArt
    End Sub
    ''' <summary>
    ''' Identical to TopVkrsPoArt except for the code OKRIT.
    ''' </summary>
    Private Shared Sub ProdArtOpcKom(ByVal AktMoznost As String)
        Dim FormTopArtKom As System.Windows.Forms.Form
        FormTopArtKom = New PodgVkrstProdKom(AktMoznost)
        FormTopArtKom.MdiParent = oForm
        CType(FormTopArtKom, PodgVkrstProdKom).KojIzv = "OKRIT"
        FormTopArtKom.Show()
        PoslForm = FormTopArtKom
    End Sub
    ''' <summary>
    ''' PlanPvo, PlanIsp, PecNedNarac and NaracOdKomerc all open PodgPlanPvoIsporaka, with the codes
    ''' P, I, PNN and NK respectively.
    ''' </summary>
    Private Shared Sub PlanPvo(ByVal AktMoznost As String)
        'plan na pivo izdavanje
        Dim FormPlanPvo As System.Windows.Forms.Form
        FormPlanPvo = New PodgPlanPvoIsporaka(AktMoznost)
        FormPlanPvo.MdiParent = oForm
        CType(FormPlanPvo, PodgPlanPvoIsporaka).KojIzv = "P"
        FormPlanPvo.Show()
        PoslForm = FormPlanPvo
    End Sub
    Private Shared Sub PlanIsp(ByVal AktMoznost As String)
        'plan na realno izdavanje
        Dim FormPlanIsp As System.Windows.Forms.Form
        FormPlanIsp = New PodgPlanPvoIsporaka(AktMoznost)
        FormPlanIsp.MdiParent = oForm
        CType(FormPlanIsp, PodgPlanPvoIsporaka).KojIzv = "I"
        FormPlanIsp.Show()
        PoslForm = FormPlanIsp
    End Sub
    Private Shared Sub PecNedNarac(ByVal AktMoznost As String)
        'Pec nedovrsena narackata za robata
        Dim PecNedNar As System.Windows.Forms.Form
        PecNedNar = New PodgPlanPvoIsporaka(AktMoznost)
        PecNedNar.MdiParent = oForm
        ' PNN turns the same planning form into the unfinished-order printout described above.
        CType(PecNedNar, PodgPlanPvoIsporaka).KojIzv = "PNN"
        PecNedNar.Show()
        PoslForm = PecNedNar
    End Sub
    ''' <summary>
    ''' NaracOdKomerc has no comment of its own; it is the fourth PodgPlanPvoIsporaka variant,
    ''' selected with NK.
    ''' </summary>
    Private Shared Sub NaracOdKomerc(ByVal AktMoznost As String)
        Dim NaracKom As System.Windows.Forms.Form
        NaracKom = New PodgPlanPvoIsporaka(AktMoznost)
        NaracKom.MdiParent = oForm
        CType(NaracKom, PodgPlanPvoIsporaka).KojIzv = "NK"
        NaracKom.Show()
        PoslForm = NaracKom
    End Sub
    Private Shared Sub DnevenPromet(ByVal AktMoznost As String)
        'modul za prikz na Dnevniot prikz
        Dim FormPromet As System.Windows.Forms.Form
        ' PodgDnPromet receives only AktMoznost, and no report code is set.
        FormPromet = New PodgDnPromet(AktMoznost)
        FormPromet.MdiParent = oForm
        FormPromet.Show()
        PoslForm = FormPromet
    End Sub
    ''' <summary>
    ''' The Baza object is created before the form variable, because the MaskKrsVaznost constructor
    ''' needs it.
    ''' </summary>
    Private Shared Sub KrsVaznost(ByVal AktMoznost As String)
        'modul za vnes na Vaznosta na daduvanje
        Dim BazaKrsVaznost As New BazaKrsVaznost
        Dim FormVaznost As System.Windows.Forms.Form
        FormVaznost = New MaskKrsVaznost(BazaKrsVaznost, AktMoznost)
        FormVaznost.MdiParent = oForm
        FormVaznost.Show()
        PoslForm = FormVaznost
    End Sub
    Private Shared Sub KursniRazliki(ByVal AktMoznost As String)
        Dim FormKursRaz As System.Windows.Forms.Form

        ' ObrKursniRazl gets neither a Baza object nor a code, only AktMoznost.
        FormKursRaz = New ObrKursniRazl(AktMoznost)
        FormKursRaz.MdiParent = oForm
        FormKursRaz.Show()
        PoslForm = FormKursRaz
    End Sub
    ''' <summary>
    ''' NekojParam is passed straight through as the third constructor argument; this method does
    ''' not inspect or change it.
    ''' </summary>
    Private Shared Sub PlanPer(ByVal AktMoznost As String, ByVal NekojParam As String)
        'plan Per
        Dim PlanPerF As System.Windows.Forms.Form
        Dim PlanPerF1 As New BazaPlanPer
        ' PlanPerF1 is a BazaPlanPer despite its name, and it is the Baza argument MaskPlanPer
        ' expects first.
        PlanPerF = New MaskPlanPer(PlanPerF1, AktMoznost, NekojParam)
        PlanPerF.MdiParent = oForm
        PlanPerF.Show()
        PoslForm = PlanPerF
    End Sub
    ''' <summary>
    ''' DefSet is forwarded unchanged as the second argument of PodgZalMMO, so every caller decides
    ''' which setting the form opens with.
    ''' </summary>
    Private Shared Sub ZalMMO(ByVal AktMoznost As String, ByVal DefSet As String)
        'konsin pogon
        Dim FormZalMMOF As System.Windows.Forms.Form
        FormZalMMOF = New PodgZalMMO(AktMoznost, DefSet)
        FormZalMMOF.MdiParent = oForm
        FormZalMMOF.Show()
        PoslForm = FormZalMMOF
    End Sub
    Private Shared Sub RealizGrupArt(ByVal AktMoznost As String)
        Dim FormRealPrA As System.Windows.Forms.Form
        FormRealPrA = New PodgRealPromet(AktMoznost)
        FormRealPrA.MdiParent = oForm
        FormRealPrA.Show()
        PoslForm = FormRealPrA
    End Sub
    Private Shared Sub PreglNedNar(ByVal AktMoznost As String)
        Dim FormPreglNedNar As System.Windows.Forms.Form
        FormPreglNedNar = New PodgPrNedNarac(AktMoznost)
        FormPreglNedNar.MdiParent = oForm
        FormPreglNedNar.Show()
        PoslForm = FormPreglNedNar
    End Sub

    Private Shared Sub MarzaDevKalk(ByVal AktMoznost As String)
        Rem promenet 17.05.2004
    End Sub
    ''' <summary>
    ''' The same pair pattern applies here: a new BazaOptZalOe on each call, then MaskOptZalOe built
    ''' around it.
    ''' </summary>
    Private Shared Sub OptimZalOE(ByVal AktMoznost As String)
        Dim BazaOptZal As New BazaOptZalOe
        Dim OptZal As System.Windows.Forms.Form
        OptZal = New MaskOptZalOe(BazaOptZal, AktMoznost)
        OptZal.MdiParent = oForm
        OptZal.Show()
        PoslForm = OptZal
    End Sub
    ''' <summary>
    ''' SostKons and KartKons share PodgSostKons and differ only in the Sost or Kart code.
    ''' </summary>
    Private Shared Sub SostKons(ByVal AktMoznost As String)
        Dim FormSostKons As System.Windows.Forms.Form

        FormSostKons = New PodgSostKons(AktMoznost)
        FormSostKons.MdiParent = oForm
        CType(FormSostKons, PodgSostKons).KojIzv = "Sost"    'Sostojba
        FormSostKons.Show()
        PoslForm = FormSostKons
    End Sub
    Private Shared Sub KartKons(ByVal AktMoznost As String)
        Dim FormKartKons As System.Windows.Forms.Form

        FormKartKons = New PodgSostKons(AktMoznost)
        FormKartKons.MdiParent = oForm
        CType(FormKartKons, PodgSostKons).KojIzv = "Kart"   'Kartica
        FormKartKons.Show()
        PoslForm = FormKartKons
    End Sub
    ''' <summary>
    ''' PreglPerCen and SpecPerCen share PodgPreglPerCen, with the codes PC and SP.
    ''' </summary>
    Private Shared Sub PreglPerCen(ByVal AktMoznost As String)
        Dim FormPerCen As System.Windows.Forms.Form

        FormPerCen = New PodgPreglPerCen(AktMoznost)
        FormPerCen.MdiParent = oForm
        CType(FormPerCen, PodgPreglPerCen).KojIzv = "PC"   'Pregled na perspektivni ceni
        FormPerCen.Show()
        PoslForm = FormPerCen
    End Sub
    Private Shared Sub SpecPerCen(ByVal AktMoznost As String)
        Dim FormSpecPerCen As System.Windows.Forms.Form

        FormSpecPerCen = New PodgPreglPerCen(AktMoznost)
        FormSpecPerCen.MdiParent = oForm
        ' SP has no inline comment, unlike PC above. It is the second PodgPreglPerCen variant.
        CType(FormSpecPerCen, PodgPreglPerCen).KojIzv = "SP"
        FormSpecPerCen.Show()
        PoslForm = FormSpecPerCen
    End Sub
    ''' <summary>
    ''' The local name FormEditKom does not match the class; the form opened is PodgEditXML.
    ''' </summary>
    Private Shared Sub EditXML(ByVal AktMoznost As String)
        Dim FormEditKom As System.Windows.Forms.Form
        FormEditKom = New PodgEditXML(AktMoznost)
        FormEditKom.MdiParent = oForm
        FormEditKom.Show()
        PoslForm = FormEditKom
    End Sub

    Private Shared Sub KartOrgEd(ByVal AktMoznost As String)
        Dim FormOrgEd As System.Windows.Forms.Form
        FormOrgEd = New PodgKartOrgEd(AktMoznost)
        FormOrgEd.MdiParent = oForm
        FormOrgEd.Show()
        PoslForm = FormOrgEd
    End Sub
    Private Shared Sub ProdNaplKomint(ByVal AktMoznost As String)
        Dim FormProdNapl As System.Windows.Forms.Form
        ' PodgProdNapl is opened without a code. ProdVoPeriod below reuses the local name
        ' FormProdNapl for a different class.
        FormProdNapl = New PodgProdNapl(AktMoznost)
        FormProdNapl.MdiParent = oForm
        FormProdNapl.Show()
        PoslForm = FormProdNapl
    End Sub
    Private Shared Sub AnalDevKalk(ByVal AktMoznost As String)
        Dim FormAnalDevKalk As System.Windows.Forms.Form
        FormAnalDevKalk = New PodgAnalDevKalk(AktMoznost)
        FormAnalDevKalk.MdiParent = oForm
        FormAnalDevKalk.Show()
        PoslForm = FormAnalDevKalk
    End Sub

    ''' <summary>
    ''' This option opens PodgProdPer, not PodgProdNapl, and sets its code through sKojIzv rather
    ''' than KojIzv.
    ''' </summary>
    Private Shared Sub ProdVoPeriod(ByVal AktMoznost As String)
        '20110727
        Dim FormProdNapl As New PodgProdPer(AktMoznost)
        ' sKojIzv is set before MdiParent and Show, so the PROD code is in place before the form
        ' is displayed.
        FormProdNapl.sKojIzv = "PROD"
        FormProdNapl.MdiParent = oForm
        FormProdNapl.Show()
        PoslForm = FormProdNapl
    End Sub

    Private Shared Sub PregDnAkt(ByVal AktMoznost As String)
        ' The local is declared as PodgPreglDnAkt directly; no code is set, so no cast is needed.
        Dim FormDnAkt As New PodgPreglDnAkt(AktMoznost)
        FormDnAkt.MdiParent = oForm
        FormDnAkt.Show()
        PoslForm = FormDnAkt
    End Sub


    ''' <summary>
    ''' PodgZaKompenz opens with AktMoznost only.
    ''' </summary>
    Private Shared Sub AnalKomp(ByVal AktMoznost As String)
        Dim FormAnalKomp As System.Windows.Forms.Form
        FormAnalKomp = New PodgZaKompenz(AktMoznost)
        FormAnalKomp.MdiParent = oForm
        FormAnalKomp.Show()
        PoslForm = FormAnalKomp
    End Sub
    ''' <summary>
    ''' IzvZaNaplata and PregDokTros both build PodgIzvNaplata with a local named IzvNapl. They
    ''' differ only in IP versus DT.
    ''' </summary>
    Private Shared Sub IzvZaNaplata(ByVal AktMoznost As String)
        Dim IzvNapl As System.Windows.Forms.Form
        IzvNapl = New PodgIzvNaplata(AktMoznost)
        IzvNapl.MdiParent = oForm
        CType(IzvNapl, PodgIzvNaplata).KojIzv = "IP"
        IzvNapl.Show()
        PoslForm = IzvNapl
    End Sub
    Private Shared Sub PregDokTros(ByVal AktMoznost As String)
        Dim IzvNapl As System.Windows.Forms.Form
        IzvNapl = New PodgIzvNaplata(AktMoznost)
        IzvNapl.MdiParent = oForm
        CType(IzvNapl, PodgIzvNaplata).KojIzv = "DT"
        IzvNapl.Show()
        PoslForm = IzvNapl
    End Sub
    Private Shared Sub PregProdPoNabC(ByVal AktMoznost As String)
        Dim IzvNapl As System.Windows.Forms.Form
        ' The local is again named IzvNapl, but here it holds a PodgProdPoNabC with no code.
        IzvNapl = New PodgProdPoNabC(AktMoznost)
        IzvNapl.MdiParent = oForm
        IzvNapl.Show()
        PoslForm = IzvNapl
    End Sub    '17.10.2011
    ''' <summary>
    ''' PodgSpecKomNaplata opens with no code.
    ''' </summary>
    Private Shared Sub SpecKomZaNaplata(ByVal AktMoznost As String)
        Dim SpecKom As System.Windows.Forms.Form
        SpecKom = New PodgSpecKomNaplata(AktMoznost)
        SpecKom.MdiParent = oForm
        SpecKom.Show()
        PoslForm = SpecKom
    End Sub

    Private Shared Sub BrisiRazlCeni(ByVal AktMoznost As String)
        Dim FormBrisiRaz As System.Windows.Forms.Form

        ' ObrBrisiRazlCeni takes only AktMoznost, like the other Obr forms in this file.
        FormBrisiRaz = New ObrBrisiRazlCeni(AktMoznost)
        FormBrisiRaz.MdiParent = oForm
        FormBrisiRaz.Show()
        PoslForm = FormBrisiRaz
    End Sub
    ''' <summary>
    ''' TipPerCenovnik and PerCenCeni each create their own Baza object, so the two masks never
    ''' receive the same instance from here.
    ''' </summary>
    Private Shared Sub TipPerCenovnik(ByVal AktMoznost As String)
        Dim BazaTipPerCen As New BazaTipPerCenovnik
        Dim TipPerCen As System.Windows.Forms.Form
        TipPerCen = New MaskTipPerCenovnik(BazaTipPerCen, AktMoznost)
        TipPerCen.MdiParent = oForm
        TipPerCen.Show()
        PoslForm = TipPerCen
    End Sub
    Private Shared Sub PerCenCeni(ByVal AktMoznost As String)
        Dim BazaPerCenCeni As New BazaPerCenCeni
        Dim MasPerCenCeni As System.Windows.Forms.Form
        MasPerCenCeni = New MaskPerCenCeni(BazaPerCenCeni, AktMoznost)
        MasPerCenCeni.MdiParent = oForm
        MasPerCenCeni.Show()
        PoslForm = MasPerCenCeni
    End Sub
    ''' <summary>
    ''' The method and the form class share the name ObrPromBrNal; the New expression here refers to
    ''' the class. ObrPromFixCArt and ObrSmeniMagCena below follow the same naming.
    ''' </summary>
    Private Shared Sub ObrPromBrNal(ByVal AktMoznost As String)
        Dim FormPromBN As System.Windows.Forms.Form
        FormPromBN = New ObrPromBrNal(AktMoznost)
        FormPromBN.MdiParent = oForm
        FormPromBN.Show()
        PoslForm = FormPromBN
    End Sub
    Private Shared Sub ObrPromFixCArt(ByVal AktMoznost As String)
        Dim FormProCArt As System.Windows.Forms.Form
        FormProCArt = New ObrPromFixCArt(AktMoznost)
        FormProCArt.MdiParent = oForm
        FormProCArt.Show()
        PoslForm = FormProCArt
    End Sub

    Private Shared Sub ObrSmeniMagCena(ByVal AktMoznost As String)
        Dim FormSmeniMagCena As System.Windows.Forms.Form
        FormSmeniMagCena = New ObrSmeniMagCena(AktMoznost)
        FormSmeniMagCena.MdiParent = oForm
        FormSmeniMagCena.Show()
        PoslForm = FormSmeniMagCena
    End Sub

    ''' <summary>
    ''' The method name differs from the pair it opens: MaskKLista, built around a fresh BazaKLista.
    ''' </summary>
    Private Shared Sub VnesQualerexListi(ByVal AktMoznost As String)
        Dim MasKlist As System.Windows.Forms.Form
        Dim BazaKlist As New BazaKLista
        MasKlist = New MaskKLista(BazaKlist, AktMoznost)
        MasKlist.MdiParent = oForm
        MasKlist.Show()
        PoslForm = MasKlist
    End Sub

    ''' <summary>
    ''' BazaNadezkor is simply the local name for the new BazaNadvKor instance.
    ''' </summary>
    Private Shared Sub NadvKor(ByVal AktMoznost As String)
        Dim BazaNadezkor As New BazaNadvKor
        Dim MasNadvkor As System.Windows.Forms.Form
        MasNadvkor = New MaskNadvKor(BazaNadezkor, AktMoznost)
        MasNadvkor.MdiParent = oForm
        MasNadvkor.Show()
        PoslForm = MasNadvkor
    End Sub
    ''' <summary>
    ''' Same Baza-plus-Mask pattern as NadvKor, using BazaKStapki and MaskKStapki.
    ''' </summary>
    Private Shared Sub VnKStapki(ByVal AktMoznost As String)
        Dim BazaKStapki As New BazaKStapki
        Dim MasKStapki As System.Windows.Forms.Form
        MasKStapki = New MaskKStapki(BazaKStapki, AktMoznost)
        MasKStapki.MdiParent = oForm
        MasKStapki.Show()
        PoslForm = MasKStapki
    End Sub
    ''' <summary>
    ''' Same pattern, using BazaUcesDenovi and MaskUcesDenovi.
    ''' </summary>
    Private Shared Sub UcesDenovi(ByVal AktMoznost As String)
        Dim BazaUcesDenovi As New BazaUcesDenovi
        Dim MasUcesDenovi As System.Windows.Forms.Form
        MasUcesDenovi = New MaskUcesDenovi(BazaUcesDenovi, AktMoznost)
        MasUcesDenovi.MdiParent = oForm
        MasUcesDenovi.Show()
        PoslForm = MasUcesDenovi
    End Sub
    ''' <summary>
    ''' Same pattern, using BazaBankSmetki and MaskBankSmetki.
    ''' </summary>
    Private Shared Sub BankSmetki(ByVal AktMoznost As String)
        Dim BazaBankSmetki As New BazaBankSmetki
        Dim MasBankSmetki As System.Windows.Forms.Form
        MasBankSmetki = New MaskBankSmetki(BazaBankSmetki, AktMoznost)
        MasBankSmetki.MdiParent = oForm
        MasBankSmetki.Show()
        PoslForm = MasBankSmetki
    End Sub
    ''' <summary>
    ''' CistoFinRazl is forwarded unchanged as the third MaskRazlProd argument, after the Baza
    ''' object and AktMoznost.
    ''' </summary>
    Private Shared Sub RazlProdVnes(ByVal AktMoznost As String, ByVal CistoFinRazl As String)
        Dim BazaRazlProd As New BazaRazlProd
        Dim MasRazlProd As System.Windows.Forms.Form
        MasRazlProd = New MaskRazlProd(BazaRazlProd, AktMoznost, CistoFinRazl)
        MasRazlProd.MdiParent = oForm
        MasRazlProd.Show()
        PoslForm = MasRazlProd
    End Sub
    ''' <summary>
    ''' BazaDnevAkt and MaskDnevAkt back this option, while PregDnAkt above opens the separate
    ''' PodgPreglDnAkt.
    ''' </summary>
    Private Shared Sub VnesDnAkt(ByVal AktMoznost As String)
        Dim BazaVnDnkt As New BazaDnevAkt
        Dim MVnesDnAkt As System.Windows.Forms.Form
        MVnesDnAkt = New MaskDnevAkt(BazaVnDnkt, AktMoznost)
        MVnesDnAkt.MdiParent = oForm
        MVnesDnAkt.Show()
        PoslForm = MVnesDnAkt
    End Sub
    ''' <summary>
    ''' Same pattern, using BazaTrosPatn and MaskTrosPatn.
    ''' </summary>
    Private Shared Sub TrosPatn(ByVal AktMoznost As String)
        Dim BazaTrPatn As New BazaTrosPatn
        Dim MTrosPatn As System.Windows.Forms.Form
        MTrosPatn = New MaskTrosPatn(BazaTrPatn, AktMoznost)
        MTrosPatn.MdiParent = oForm
        MTrosPatn.Show()
        PoslForm = MTrosPatn
    End Sub
    ''' <summary>
    ''' PodgRabFisc opens with no code.
    ''' </summary>
    Private Shared Sub RabFiscPrn(ByVal AktMoznost As String)
        Dim PrevzFiscPrn As System.Windows.Forms.Form
        PrevzFiscPrn = New PodgRabFisc(AktMoznost)
        PrevzFiscPrn.MdiParent = oForm
        PrevzFiscPrn.Show()
        PoslForm = PrevzFiscPrn
    End Sub

    ''' <summary>
    ''' PodgPresmQualerexKart opens with no code.
    ''' </summary>
    Private Shared Sub PresmQualerexPoKart(ByVal AktMoznost As String)
        Dim PresmKamp As System.Windows.Forms.Form
        PresmKamp = New PodgPresmQualerexKart(AktMoznost)
        PresmKamp.MdiParent = oForm
        PresmKamp.Show()
        PoslForm = PresmKamp
    End Sub
    ''' <summary>
    ''' PopLInventar, PopAInventar and IzvPromBlag all build PodgPopisInventar. They differ only in
    ''' the codes P, A and B.
    ''' </summary>
    Private Shared Sub PopLInventar(ByVal AktMoznost As String)
        Dim PopLInv As System.Windows.Forms.Form
        PopLInv = New PodgPopisInventar(AktMoznost)
        PopLInv.MdiParent = oForm
        CType(PopLInv, PodgPopisInventar).KojIzv = "P"
        PopLInv.Show()
        PoslForm = PopLInv
    End Sub
    Private Shared Sub PopAInventar(ByVal AktMoznost As String)
        Dim PopAInv As System.Windows.Forms.Form
        PopAInv = New PodgPopisInventar(AktMoznost)
        PopAInv.MdiParent = oForm
        CType(PopAInv, PodgPopisInventar).KojIzv = "A"
        PopAInv.Show()
        PoslForm = PopAInv
    End Sub
    ''' <summary>
    ''' The local is named FormPromBlag, but the class is still PodgPopisInventar; only the B code
    ''' separates this option from the two above.
    ''' </summary>
    Private Shared Sub IzvPromBlag(ByVal AktMoznost As String)
        Dim FormPromBlag As System.Windows.Forms.Form
        FormPromBlag = New PodgPopisInventar(AktMoznost)
        FormPromBlag.MdiParent = oForm
        CType(FormPromBlag, PodgPopisInventar).KojIzv = "B"
        FormPromBlag.Show()
        PoslForm = FormPromBlag
    End Sub
    ''' <summary>
    ''' Same Baza-plus-Mask pattern, using BazaSemiFix and MaskSemiFix.
    ''' </summary>
    Private Shared Sub SemiFix(ByVal AktMoznost As String)
        Dim BazaSemiFix As New BazaSemiFix
        Dim MasSemiFix As System.Windows.Forms.Form
        MasSemiFix = New MaskSemiFix(BazaSemiFix, AktMoznost)
        MasSemiFix.MdiParent = oForm
        MasSemiFix.Show()
        PoslForm = MasSemiFix
    End Sub
    ''' <summary>
    ''' KomercKartKup and ProdPatPoMes share PodgTopRealiz and differ only in KKK versus PKM.
    ''' </summary>
    Private Shared Sub KomercKartKup(ByVal AktMoznost As String)
        Dim KKK As System.Windows.Forms.Form
        KKK = New PodgTopRealiz(AktMoznost)
        KKK.MdiParent = oForm
        CType(KKK, PodgTopRealiz).KojIzv = "KKK"   'Prodazba Patnickovo vozidlo vo tekovniot mesec
        KKK.Show()
        PoslForm = KKK
    End Sub
    Private Shared Sub ProdPatPoMes(ByVal AktMoznost As String)
        Dim KKP As System.Windows.Forms.Form
        KKP = New PodgTopRealiz(AktMoznost)
        KKP.MdiParent = oForm
        CType(KKP, PodgTopRealiz).KojIzv = "PKM"  'Prodazba patnicki vozila po mesec
        KKP.Show()
        PoslForm = KKP
    End Sub
    ''' <summary>
    ''' PodgZalPoKontBr, PodgSporMatFin and PodgNeispArt in the next three methods all open with
    ''' AktMoznost and no code.
    ''' </summary>
    Private Shared Sub ZalPoKontBr(ByVal AktMoznost As String)
        Dim FZpKonB As System.Windows.Forms.Form
        FZpKonB = New PodgZalPoKontBr(AktMoznost)
        FZpKonB.MdiParent = oForm
        FZpKonB.Show()
        PoslForm = FZpKonB
    End Sub
    Private Shared Sub SporMatFin(ByVal AktMoznost As String)
        Dim FSpMatFin As System.Windows.Forms.Form
        FSpMatFin = New PodgSporMatFin(AktMoznost)
        FSpMatFin.MdiParent = oForm
        FSpMatFin.Show()
        PoslForm = FSpMatFin
    End Sub
    Private Shared Sub IzvNeispArt(ByVal AktMoznost As String)
        Dim FNeispArt As System.Windows.Forms.Form
        FNeispArt = New PodgNeispArt(AktMoznost)
        FNeispArt.MdiParent = oForm
        FNeispArt.Show()
        PoslForm = FNeispArt
    End Sub
    ''' <summary>
    ''' GAmbal and Ambal each pair a fresh Baza object with its matching mask. Here that is
    ''' BazaGAmbal with MaskGAmbal.
    ''' </summary>
    Private Shared Sub GAmbal(ByVal AktMoznost As String)
        Dim GAmb As System.Windows.Forms.Form
        Dim BazaGAmbal As New BazaGAmbal
        GAmb = New MaskGAmbal(BazaGAmbal, AktMoznost)
        GAmb.MdiParent = oForm
        GAmb.Show()
        PoslForm = GAmb
    End Sub
    Private Shared Sub Ambal(ByVal AktMoznost As String)
        Dim Amb As System.Windows.Forms.Form
        Dim BazaAmbal As New BazaAmbal
        Amb = New MaskAmbal(BazaAmbal, AktMoznost)
        Amb.MdiParent = oForm
        Amb.Show()
        PoslForm = Amb
    End Sub
    ''' <summary>
    ''' PodgPreglAmb is opened by eight methods in this file, each with its own code: ZAKOM, ZAOE,
    ''' SAKOM, SAOE, KAKOM, KAOE, ANAL and, in AmbalKartPP, AKART.
    ''' </summary>
    Private Shared Sub ZbPrAmbKup(ByVal AktMoznost As String)
        Dim ZbPrAmb As System.Windows.Forms.Form
        ZbPrAmb = New PodgPreglAmb(AktMoznost)
        ZbPrAmb.MdiParent = oForm
        CType(ZbPrAmb, PodgPreglAmb).KojIzv = "ZAKOM"
        ZbPrAmb.Show()
        PoslForm = ZbPrAmb
    End Sub
    ''' <summary>
    ''' The OE variants pair with the KOM ones: ZAOE here matches ZAKOM above, and the same holds
    ''' for SAOE with SAKOM and KAOE with KAKOM.
    ''' </summary>
    Private Shared Sub ZbPrAmbOE(ByVal AktMoznost As String)
        Dim ZbPrAmbOe As System.Windows.Forms.Form
        ZbPrAmbOe = New PodgPreglAmb(AktMoznost)
        ZbPrAmbOe.MdiParent = oForm
        CType(ZbPrAmbOe, PodgPreglAmb).KojIzv = "ZAOE"
        ZbPrAmbOe.Show()
        PoslForm = ZbPrAmbOe
    End Sub
    Private Shared Sub SostAmbKup(ByVal AktMoznost As String)
        Dim SostAmbKomp As System.Windows.Forms.Form
        SostAmbKomp = New PodgPreglAmb(AktMoznost)
        SostAmbKomp.MdiParent = oForm
        CType(SostAmbKomp, PodgPreglAmb).KojIzv = "SAKOM"
        SostAmbKomp.Show()
        PoslForm = SostAmbKomp
    End Sub
    Private Shared Sub SostAmbOE(ByVal AktMoznost As String)
        Dim FormSostAmbOE As System.Windows.Forms.Form
        FormSostAmbOE = New PodgPreglAmb(AktMoznost)
        FormSostAmbOE.MdiParent = oForm
        CType(FormSostAmbOE, PodgPreglAmb).KojIzv = "SAOE"
        FormSostAmbOE.Show()
        PoslForm = FormSostAmbOE
    End Sub
    Private Shared Sub KartAmbKup(ByVal AktMoznost As String)
        Dim KartAmbComp As System.Windows.Forms.Form
        KartAmbComp = New PodgPreglAmb(AktMoznost)
        KartAmbComp.MdiParent = oForm
        CType(KartAmbComp, PodgPreglAmb).KojIzv = "KAKOM"
        KartAmbComp.Show()
        PoslForm = KartAmbComp
    End Sub
    ''' <summary>
    ''' The local name KartAmbComp is reused from KartAmbKup; only the KAOE code differs.
    ''' </summary>
    Private Shared Sub KartAmbOE(ByVal AktMoznost As String)
        Dim KartAmbComp As System.Windows.Forms.Form
        KartAmbComp = New PodgPreglAmb(AktMoznost)
        KartAmbComp.MdiParent = oForm
        CType(KartAmbComp, PodgPreglAmb).KojIzv = "KAOE"
        KartAmbComp.Show()
        PoslForm = KartAmbComp
    End Sub
    ''' <summary>
    ''' ANAL has no KOM/OE counterpart among the PodgPreglAmb codes set here.
    ''' </summary>
    Private Shared Sub AnalAmbDok(ByVal AktMoznost As String)
        Dim FormAnalAmbDok As System.Windows.Forms.Form
        FormAnalAmbDok = New PodgPreglAmb(AktMoznost)
        FormAnalAmbDok.MdiParent = oForm
        CType(FormAnalAmbDok, PodgPreglAmb).KojIzv = "ANAL"
        FormAnalAmbDok.Show()
        PoslForm = FormAnalAmbDok
    End Sub
    ''' <summary>
    ''' SporPopisi sets no code, so PodgSporPopisi keeps whatever KojIzv its constructor leaves.
    ''' SporPopisiAlba below sets SPORa instead.
    ''' </summary>
    Private Shared Sub SporPopisi(ByVal AktMoznost As String)
        Dim SporPop As System.Windows.Forms.Form
        SporPop = New PodgSporPopisi(AktMoznost)
        SporPop.MdiParent = oForm
        SporPop.Show()
        PoslForm = SporPop
    End Sub
    Private Shared Sub SporPopisiAlba(ByVal AktMoznost As String)
        Dim SporPop As System.Windows.Forms.Form
        SporPop = New PodgSporPopisi(AktMoznost)
        SporPop.MdiParent = oForm
        CType(SporPop, PodgSporPopisi).KojIzv = "SPORa"
        SporPop.Show()
        PoslForm = SporPop
    End Sub
    ''' <summary>
    ''' AnalSledNarac and PreglSledNarac share PodgAnSledNarac with AN and PN.
    ''' </summary>
    Private Shared Sub AnalSledNarac(ByVal AktMoznost As String)
        Dim AnalSlNarac As System.Windows.Forms.Form
        AnalSlNarac = New PodgAnSledNarac(AktMoznost)
        AnalSlNarac.MdiParent = oForm
        CType(AnalSlNarac, PodgAnSledNarac).KojIzv = "AN"   'Analiza na sledenje narac
        AnalSlNarac.Show()
        PoslForm = AnalSlNarac
    End Sub
    Private Shared Sub PreglSledNarac(ByVal AktMoznost As String)
        Dim FormPreglSled As System.Windows.Forms.Form
        FormPreglSled = New PodgAnSledNarac(AktMoznost)
        FormPreglSled.MdiParent = oForm
        CType(FormPreglSled, PodgAnSledNarac).KojIzv = "PN"   'Pregled so prekrsuvanje
        FormPreglSled.Show()
        PoslForm = FormPreglSled
    End Sub

    ''' <summary>
    ''' PodgProdSoZaliha opens with no code.
    ''' </summary>
    Private Shared Sub ProdSoTekZal(ByVal AktMoznost As String)
        Dim FormProdSoZal As System.Windows.Forms.Form
        FormProdSoZal = New PodgProdSoZaliha(AktMoznost)
        FormProdSoZal.MdiParent = oForm
        FormProdSoZal.Show()
        PoslForm = FormProdSoZal
    End Sub
    Private Shared Sub GenPocNalGLK(ByVal AktMoznost As String)
        'generiranje na pocetni naloziza generalna kniga
        Dim ObrPocStan As System.Windows.Forms.Form
        ' ObrPocNalGLK receives only AktMoznost, like the other Obr forms.
        ObrPocStan = New ObrPocNalGLK(AktMoznost)
        ObrPocStan.MdiParent = oForm
        ObrPocStan.Show()
        PoslForm = ObrPocStan
    End Sub
    Private Shared Sub SostNarac(ByVal AktMoznost As String)
        Dim BazaNaracki As New BazaNaracki
        Dim FormSostNarac As System.Windows.Forms.Form
        ' Unlike most Mask forms here, MaskSostNarac is constructed from AktMoznost alone.
        FormSostNarac = New MaskSostNarac(AktMoznost)
        FormSostNarac.MdiParent = oForm
        FormSostNarac.Show()
        PoslForm = FormSostNarac
    End Sub
    Private Shared Sub PrevzFaktDob(ByVal AktMoznost As String)
        Dim ZapisMeniP As System.Windows.Forms.Form
        ' ObrPrevzFak opens with AktMoznost only.
        ZapisMeniP = New ObrPrevzFak(AktMoznost)
        ZapisMeniP.MdiParent = oForm
        ZapisMeniP.Show()
        PoslForm = ZapisMeniP
    End Sub
    ''' <summary>
    ''' OpcPocBroj is forwarded unchanged as the third argument of MaskPotvNarac, after a fresh
    ''' BazaNaracki and AktMoznost.
    ''' </summary>
    Private Shared Sub PotvNarac(ByVal AktMoznost As String, ByVal OpcPocBroj As String)
        Dim BazaNaracki As New BazaNaracki
        Dim FormPotvNarac As System.Windows.Forms.Form
        FormPotvNarac = New MaskPotvNarac(BazaNaracki, AktMoznost, OpcPocBroj)
        FormPotvNarac.MdiParent = oForm
        FormPotvNarac.Show()
        PoslForm = FormPotvNarac
    End Sub

    ''' <summary>
    ''' Same Baza-plus-Mask pattern, using BazaCekovi and MaskCekovi.
    ''' </summary>
    Private Shared Sub VnesCekovi(ByVal AktMoznost As String)
        Dim BazaCekovi As New BazaCekovi
        Dim Vneseni As System.Windows.Forms.Form
        Vneseni = New MaskCekovi(BazaCekovi, AktMoznost)
        Vneseni.MdiParent = oForm
        Vneseni.Show()
        PoslForm = Vneseni
    End Sub

    ''' <summary>
    ''' BazaAltSifArt and MaskAltSifArt back data entry here, while PregKomArtSifArt below opens the
    ''' separate PodgKomSifArt.
    ''' </summary>
    Private Shared Sub KomArtSifArt(ByVal AktMoznost As String)
        Dim BasAltSifArt As New BazaAltSifArt
        Dim FormAltSifArt As System.Windows.Forms.Form
        FormAltSifArt = New MaskAltSifArt(BasAltSifArt, AktMoznost)
        FormAltSifArt.MdiParent = oForm
        FormAltSifArt.Show()
        PoslForm = FormAltSifArt
    End Sub
    Private Shared Sub PregKomArtSifArt(ByVal AktMoznost As String)
        Dim PregKomSifArt As System.Windows.Forms.Form
        PregKomSifArt = New PodgKomSifArt(AktMoznost)
        PregKomSifArt.MdiParent = oForm
        PregKomSifArt.Show()
        PoslForm = PregKomSifArt
    End Sub
    ''' <summary>
    ''' PodgProdArt is opened by six methods in this file: PPer, PArt, SFakt, DnIzv, IzvProm and
    ''' SofMag. They are identical apart from that code.
    ''' </summary>
    Private Shared Sub ProdVoPeriodPP(ByVal AktMoznost As String)
        Dim ProdPP As System.Windows.Forms.Form
        ProdPP = New PodgProdArt(AktMoznost)
        ProdPP.MdiParent = oForm
        CType(ProdPP, PodgProdArt).KojIzv = "PPer"   'Prodazba po Period
        ProdPP.Show()
        PoslForm = ProdPP
    End Sub
    Private Shared Sub ProdArtPP(ByVal AktMoznost As String)
        Dim ProdPP As System.Windows.Forms.Form
        ProdPP = New PodgProdArt(AktMoznost)
        ProdPP.MdiParent = oForm
        CType(ProdPP, PodgProdArt).KojIzv = "PArt"   'Prodazba po Artikli
        ProdPP.Show()
        PoslForm = ProdPP
    End Sub
    ''' <summary>
    ''' SFakt is set without an inline label, unlike PPer and PArt above.
    ''' </summary>
    Private Shared Sub SpisokFakt(ByVal AktMoznost As String)
        Dim ProdPP As System.Windows.Forms.Form
        ProdPP = New PodgProdArt(AktMoznost)
        ProdPP.MdiParent = oForm
        CType(ProdPP, PodgProdArt).KojIzv = "SFakt"
        ProdPP.Show()
        PoslForm = ProdPP
    End Sub
    Private Shared Sub DnIzvDistrPP(ByVal AktMoznost As String)
        Dim ProdPP As System.Windows.Forms.Form
        ProdPP = New PodgProdArt(AktMoznost)
        ProdPP.MdiParent = oForm
        CType(ProdPP, PodgProdArt).KojIzv = "DnIzv"
        ProdPP.Show()
        PoslForm = ProdPP
    End Sub
    ''' <summary>
    ''' IzvProm is the fifth PodgProdArt code; each of these methods reuses the local name ProdPP.
    ''' </summary>
    Private Shared Sub IzvPromPP(ByVal AktMoznost As String)
        Dim ProdPP As System.Windows.Forms.Form
        ProdPP = New PodgProdArt(AktMoznost)
        ProdPP.MdiParent = oForm
        CType(ProdPP, PodgProdArt).KojIzv = "IzvProm"
        ProdPP.Show()
        PoslForm = ProdPP
    End Sub
    Private Shared Sub ProdSofMagPP(ByVal AktMoznost As String)
        Dim ProdPP As System.Windows.Forms.Form
        ProdPP = New PodgProdArt(AktMoznost)
        ProdPP.MdiParent = oForm
        CType(ProdPP, PodgProdArt).KojIzv = "SofMag"
        ProdPP.Show()
        PoslForm = ProdPP
    End Sub
    ''' <summary>
    ''' Despite the local name ProdPP and the PP suffix, this opens PodgPreglAmb with AKART, not
    ''' PodgProdArt.
    ''' </summary>
    Private Shared Sub AmbalKartPP(ByVal AktMoznost As String)
        Dim ProdPP As System.Windows.Forms.Form
        ProdPP = New PodgPreglAmb(AktMoznost)
        ProdPP.MdiParent = oForm
        CType(ProdPP, PodgPreglAmb).KojIzv = "AKART"
        ProdPP.Show()
        PoslForm = ProdPP
    End Sub
    ''' <summary>
    ''' PodgProdPlan, PodgSledProd, PodgPreglNaplata, PodgSumPrTipDok and PodgSpecCekovi in the next
    ''' five methods all open with AktMoznost and no code.
    ''' </summary>
    Private Shared Sub PlanIOstvProd(ByVal AktMoznost As String)
        Dim FormPlanIOstvProd As System.Windows.Forms.Form
        FormPlanIOstvProd = New PodgProdPlan(AktMoznost)
        FormPlanIOstvProd.MdiParent = oForm
        FormPlanIOstvProd.Show()
        PoslForm = FormPlanIOstvProd
    End Sub
    Private Shared Sub SledProdNedeli(ByVal AktMoznost As String)
        Dim FormProdNeded As System.Windows.Forms.Form
        FormProdNeded = New PodgSledProd(AktMoznost)
        FormProdNeded.MdiParent = oForm
        FormProdNeded.Show()
        PoslForm = FormProdNeded
    End Sub
    Private Shared Sub PreglNaplata(ByVal AktMoznost As String)
        Dim NaplPrik As System.Windows.Forms.Form
        NaplPrik = New PodgPreglNaplata(AktMoznost)
        NaplPrik.MdiParent = oForm
        NaplPrik.Show()
        PoslForm = NaplPrik
    End Sub
    Private Shared Sub SumPreglPoTipDok(ByVal AktMoznost As String)
        Dim PrPoTDok As System.Windows.Forms.Form
        PrPoTDok = New PodgSumPrTipDok(AktMoznost)
        PrPoTDok.MdiParent = oForm
        PrPoTDok.Show()
        PoslForm = PrPoTDok
    End Sub
    Private Shared Sub SpecCekovi(ByVal AktMoznost As String)
        Dim PregSpCek As System.Windows.Forms.Form
        PregSpCek = New PodgSpecCekovi(AktMoznost)
        PregSpCek.MdiParent = oForm
        PregSpCek.Show()
        PoslForm = PregSpCek
    End Sub
    ''' <summary>
    ''' StasaniFakt and IzvZaDolg share PodgStasaniFakt and differ only in FIN versus DOLG.
    ''' </summary>
    Private Shared Sub StasaniFakt(ByVal AktMoznost As String)
        Dim FormFinPreg As System.Windows.Forms.Form
        FormFinPreg = New PodgStasaniFakt(AktMoznost)
        FormFinPreg.MdiParent = oForm
        CType(FormFinPreg, PodgStasaniFakt).KojIzv = "FIN"
        FormFinPreg.Show()
        PoslForm = FormFinPreg
    End Sub
    Private Shared Sub IzvZaDolg(ByVal AktMoznost As String)
        Dim DolgPrik As System.Windows.Forms.Form
        DolgPrik = New PodgStasaniFakt(AktMoznost)
        DolgPrik.MdiParent = oForm
        CType(DolgPrik, PodgStasaniFakt).KojIzv = "DOLG"
        DolgPrik.Show()
        PoslForm = DolgPrik
    End Sub
    ''' <summary>
    ''' PodgSpecKomDir opens with no code.
    ''' </summary>
    Private Shared Sub SpecDolzDir(ByVal AktMoznost As String)
        Dim FormSpecDolzDir As System.Windows.Forms.Form
        FormSpecDolzDir = New PodgSpecKomDir(AktMoznost)
        FormSpecDolzDir.MdiParent = oForm
        FormSpecDolzDir.Show()
        PoslForm = FormSpecDolzDir
    End Sub
    ''' <summary>
    ''' PodgSpecPrincip opens with no code and is the last option in this file.
    ''' </summary>
    Private Shared Sub SpecKomPoPrinc(ByVal AktMoznost As String)
        Dim FormSpecKomPoPrinc As System.Windows.Forms.Form
        FormSpecKomPoPrinc = New PodgSpecPrincip(AktMoznost)
        FormSpecKomPoPrinc.MdiParent = oForm
        FormSpecKomPoPrinc.Show()
        PoslForm = FormSpecKomPoPrinc
    End Sub

#End Region


End Class
