' Opens the application's windows from menu choices: the methods build a window, hand it
' AktMoznost and, where needed, a selector, then show it inside oForm and mostly record it in
' PoslForm. Master-data entries pair a new Baza object with a Mask window. Reviews and reports
' reuse a few window classes (PodgBezParam, PodgArt, PodgTopLista, PodgProd and others), told
' apart by a key string or by a KojIzv, KojTopList or Etik value. oForm and PoslForm are shared by
' these methods: oForm is read as the MDI parent, and PoslForm is overwritten with the newly shown
' window. The order these methods keep is: construct, set the selector and MdiParent, call Show,
' then assign PoslForm.
Imports System.Data.SqlClient
Imports WTrgP.modGlob
Imports WTrgP.modPrv
Imports System.Web.Mail
Imports System.Security.Cryptography
Imports System.Web

Partial Public Class MeniAktSite

#Region "Akciza"


    ''' <summary>
    ''' Master-data entries pair a new data object with its own entry window, so two open windows of
    ''' the same kind never share one. Each call opens another window; none of these methods looks
    ''' for a window that is already open.
    ''' </summary>
    Private Shared Sub Podgrupi(ByVal AktMoznost As String)
        Dim Baza As New BazaPodgrupi
        ' The window takes the data object first and AktMoznost second; every Baza and Mask pair
        ' in this file uses that same argument order.
        Dim Maska As New MaskPodgrupi(Baza, AktMoznost)
        ' MdiParent must be set before Show, or the window opens as a separate top-level form
        ' instead of inside the main window. oForm must be an MDI container, otherwise this
        ' assignment throws.
        Maska.MdiParent = oForm
        ' Show is modeless and returns at once. The local Maska then goes out of scope, but the
        ' window stays alive because it is open and listed in oForm.MdiChildren.
        Maska.Show()
        ' This assignment runs only after Show returns. If the constructor or Show throws,
        ' PoslForm keeps the window stored by an earlier call; each successful call replaces the
        ' previous value.
        PoslForm = Maska
    End Sub
    ''' <summary>
    ''' Worked case: calling Grupi twice gives two MaskGrupi windows, each with its own BazaGrupi,
    ''' and PoslForm ends on the second one.
    ''' </summary>
    Private Shared Sub Grupi(ByVal AktMoznost As String)
        Dim Baza As New BazaGrupi
        Dim Maska As New MaskGrupi(Baza, AktMoznost)
        Maska.MdiParent = oForm
        Maska.Show()
        PoslForm = Maska
    End Sub
    ''' <summary>
    ''' This entry edits through MaskOrgEd, while PregOE opens a different class, PodgBezParam with
    ''' the key "OrgEd", so the two never share an instance.
    ''' </summary>
    Private Shared Sub Orged(ByVal AktMoznost As String)
        Dim Baza As New BazaOrgEd
        Dim Maska As New MaskOrgEd(Baza, AktMoznost)
        Maska.MdiParent = oForm
        Maska.Show()
        PoslForm = Maska
    End Sub
    ''' <summary>
    ''' No method in this file tests or alters AktMoznost; the windows that take it receive it
    ''' exactly as passed in.
    ''' </summary>
    Private Shared Sub VnAkciiPromo(ByVal AktMoznost As String)
        Dim Baza As New BazaAkciiPromo
        Dim Maska As New MaskAkciiPromo(Baza, AktMoznost)
        Maska.MdiParent = oForm
        Maska.Show()
        PoslForm = Maska
    End Sub
    Private Shared Sub ProdMest(ByVal AktMoznost As String)
        Dim Baza As New BazaProdMest
        Dim Maska As New MaskProdMest(Baza, AktMoznost)
        Maska.MdiParent = oForm
        Maska.Show()
        PoslForm = Maska
    End Sub
    ''' <summary>
    ''' StaProdMest looks like ProdMest but uses its own pair, BazaStaProd with MaskStaProd; mixing
    ''' halves of the two pairs would hand a window the wrong data class.
    ''' </summary>
    Private Shared Sub StaProdMest(ByVal AktMoznost As String)
        Dim Baza As New BazaStaProd
        Dim Maska As New MaskStaProd(Baza, AktMoznost)
        Maska.MdiParent = oForm
        Maska.Show()
        PoslForm = Maska
    End Sub
    Private Shared Sub Tarifi(ByVal AktMoznost As String)
        Dim Baza As New BazaTarifi
        Dim Maska As New MaskTarifi(Baza, AktMoznost)
        Maska.MdiParent = oForm
        Maska.Show()
        PoslForm = Maska
    End Sub
    Private Shared Sub Nivo(ByVal AktMoznost As String)
        Dim Baza As New BazaNivo
        Dim Maska As New MaskNivo(Baza, AktMoznost)
        Maska.MdiParent = oForm
        Maska.Show()
        PoslForm = Maska
    End Sub
    ''' <summary>
    ''' TipDok and TipNal, like Nivo above, each have a review counterpart (PregTipDok, PregTipNal,
    ''' Pregnivo) whose PodgBezParam key repeats the entry's name.
    ''' </summary>
    Private Shared Sub TipDok(ByVal AktMoznost As String)
        Dim Baza As New BazaTipDok
        Dim Maska As New MaskTipDok(Baza, AktMoznost)
        Maska.MdiParent = oForm
        Maska.Show()
        PoslForm = Maska
    End Sub
    Private Shared Sub TipNal(ByVal AktMoznost As String)
        Dim Baza As New BazaTipNal
        Dim Maska As New MaskTipNal(Baza, AktMoznost)
        Maska.MdiParent = oForm
        Maska.Show()
        PoslForm = Maska
    End Sub
    ''' <summary>
    ''' The review counterpart of this entry is PregKtoAnal, which does not use a PodgBezParam key
    ''' but opens PodgPregAnal with KojIzv "AK".
    ''' </summary>
    Private Shared Sub KtoAnal(ByVal AktMoznost As String)
        Dim Baza As New BazaAnal
        Dim Maska As New MaskAnal(Baza, AktMoznost)
        Maska.MdiParent = oForm
        Maska.Show()
        PoslForm = Maska
    End Sub
    Private Shared Sub GrAnal(ByVal AktMoznost As String)
        Dim Baza As New BazaGrAnal
        Dim Maska As New MaskGrAnal(Baza, AktMoznost)
        Maska.MdiParent = oForm
        Maska.Show()
        PoslForm = Maska
    End Sub
    Private Shared Sub Sint(ByVal AktMoznost As String)
        Dim Baza As New BazaSint
        Dim Maska As New MaskSint(Baza, AktMoznost)
        Maska.MdiParent = oForm
        Maska.Show()
        PoslForm = Maska
    End Sub
    Private Shared Sub Klas(ByVal AktMoznost As String)
        Dim Baza As New BazaKlas
        Dim Maska As New MaskKlas(Baza, AktMoznost)
        Maska.MdiParent = oForm
        Maska.Show()
        PoslForm = Maska
    End Sub
    ''' <summary>
    ''' MaskBrand edits with a BazaBrand object; the matching review, PregBrand, goes through
    ''' PodgBezParam instead.
    ''' </summary>
    Private Shared Sub Brand(ByVal AktMoznost As String)
        Dim Baza As New BazaBrand
        Dim Maska As New MaskBrand(Baza, AktMoznost)
        Maska.MdiParent = oForm
        Maska.Show()
        PoslForm = Maska
    End Sub
    'Артикли
    Private Shared Sub PregArt(ByVal AktMoznost As String)
        ' PregArt, PecDeklArt and PecEtikPoSifrArt share one window class, and KojIzv alone tells
        ' them apart. It is set before Show so the value is already in place when Show raises the
        ' form's Load event.
        Dim Podgot As New PodgArt(AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.KojIzv = "Pregl"
        Podgot.Show()
        PoslForm = Podgot
    End Sub

    Private Shared Sub PecDeklArt(ByVal AktMoznost As String)
        ' Worked case: PecDeklArt builds the same PodgArt as PregArt and sets "Dekl" where PregArt
        ' sets "Pregl"; nothing else in the two methods differs.
        Dim Podgot As New PodgArt(AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.KojIzv = "Dekl"
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PecEtikPoSifrArt(ByVal AktMoznost As String)
        Dim Podgot As New PodgArt(AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.KojIzv = "Etik"
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub KaloRazl(ByVal AktMoznost As String)
        ' KaloRazl and OtstCeni open the same window class and differ only in KojIzv ("Kalo" and
        ' "Ceni").
        Dim Podgot As New PodgKaloRazl(AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.KojIzv = "Kalo"
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub OtstCeni(ByVal AktMoznost As String)
        Dim Podgot As New PodgKaloRazl(AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.KojIzv = "Ceni"
        Podgot.Show()
        PoslForm = Podgot
    End Sub

    Private Shared Sub PregKomint(ByVal AktMoznost As String)
        ' PregKomint and PecEtikKomint share PodgPregKomint. Their KojIzv values are upper case
        ' ("PREG", "ETIK"), unlike most other KojIzv values, and must stay as written.
        Dim Podgot As New PodgPregKomint(AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.KojIzv = "PREG"
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PecEtikKomint(ByVal AktMoznost As String)
        Dim Podgot As New PodgPregKomint(AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.KojIzv = "ETIK"
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PregPodgr(ByVal AktMoznost As String)
        ' No selector is set here; PodgPodgrArt receives only AktMoznost before Show.
        Dim Podgot As New PodgPodgrArt(AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub

    Private Shared Sub MaticTrgKniga(ByVal AktMoznost As String)
        ' PodgBezParam takes a key string as its first argument. The menu entries that follow
        ' differ only in that key, so two entries given the same key open the same review.
        Dim Podgot As New PodgBezParam("KnigaTrg", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PreglPartic(ByVal AktMoznost As String)
        ' Keys rarely match the method names: PreglPartic passes "LstPartic", and PreglKolRab
        ' passes "Usl_KolRab_Fra", underscores included.
        Dim Podgot As New PodgBezParam("LstPartic", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PreglKolRab(ByVal AktMoznost As String)
        Dim Podgot As New PodgBezParam("Usl_KolRab_Fra", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PregVidVozila(ByVal AktMoznost As String)
        ' PregVidVozila and PregCVidVozila differ only in the key, "VidVozila" and "CenVidVozila";
        ' swapping the two literals would swap which review each entry opens.
        Dim Podgot As New PodgBezParam("VidVozila", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PregCVidVozila(ByVal AktMoznost As String)
        Dim Podgot As New PodgBezParam("CenVidVozila", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PregGr(ByVal AktMoznost As String)
        ' PregGr passes "Grupi", the same word as the Grupi entry method, but it opens a
        ' PodgBezParam review, not MaskGrupi.
        Dim Podgot As New PodgBezParam("Grupi", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PregGrNar(ByVal AktMoznost As String)
        ' PregGrNar and PregTipNar pass "GrNar" and "TipNarac"; the second key is not the method
        ' name with Preg removed.
        Dim Podgot As New PodgBezParam("GrNar", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PregTipNar(ByVal AktMoznost As String)
        Dim Podgot As New PodgBezParam("TipNarac", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PregOE(ByVal AktMoznost As String)
        Dim Podgot As New PodgBezParam("OrgEd", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PregBrand(ByVal AktMoznost As String)
        ' The key here is "DrgPodel", not "Brand"; keys do not follow the method names.
        Dim Podgot As New PodgBezParam("DrgPodel", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub

    Private Shared Sub PodKom1(ByVal AktMoznost As String)
        ' PodKom1 to PodKom5 pass KDrugo1 to KDrugo5, and PodArt1 to PodArt5 pass Drugo1 to
        ' Drugo5. Only the trailing digit changes between entries.
        Dim Podgot As New PodgBezParam("KDrugo1", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PodKom2(ByVal AktMoznost As String)
        Dim Podgot As New PodgBezParam("KDrugo2", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PodKom3(ByVal AktMoznost As String)
        Dim Podgot As New PodgBezParam("KDrugo3", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PodKom4(ByVal AktMoznost As String)
        Dim Podgot As New PodgBezParam("KDrugo4", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PodKom5(ByVal AktMoznost As String)
        Dim Podgot As New PodgBezParam("KDrugo5", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub

    Private Shared Sub PodArt1(ByVal AktMoznost As String)
        ' Worked case: PodArt3 passes "Drugo3" while PodKom3 passes "KDrugo3"; the leading K is
        ' the only difference between the two families' keys.
        Dim Podgot As New PodgBezParam("Drugo1", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PodArt2(ByVal AktMoznost As String)
        Dim Podgot As New PodgBezParam("Drugo2", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PodArt3(ByVal AktMoznost As String)
        Dim Podgot As New PodgBezParam("Drugo3", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PodArt4(ByVal AktMoznost As String)
        Dim Podgot As New PodgBezParam("Drugo4", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PodArt5(ByVal AktMoznost As String)
        Dim Podgot As New PodgBezParam("Drugo5", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PregTar(ByVal AktMoznost As String)
        ' PregTar's key "Tarifi" is also the name of the Tarifi entry method, which opens
        ' MaskTarifi with a BazaTarifi object instead.
        Dim Podgot As New PodgBezParam("Tarifi", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PreglRab(ByVal AktMoznost As String)
        ' PreglRab, PregKanProd and PregVidProd pass "Rabotnik", "TipKomint" and "VidProdObj";
        ' none of these keys can be read off the method names.
        Dim Podgot As New PodgBezParam("Rabotnik", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PregKanProd(ByVal AktMoznost As String)
        Dim Podgot As New PodgBezParam("TipKomint", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PregVidProd(ByVal AktMoznost As String)
        Dim Podgot As New PodgBezParam("VidProdObj", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub Pregnivo(ByVal AktMoznost As String)
        ' The lower-case n in Pregnivo does not matter to callers, because VB resolves identifiers
        ' without regard to case.
        Dim Podgot As New PodgBezParam("Nivo", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PregTipDok(ByVal AktMoznost As String)
        Dim Podgot As New PodgBezParam("TipDok", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PreglTipPerCen(ByVal AktMoznost As String)
        ' The key "TipPerCenovnik" is longer than the TipPerCen in the method name and is passed
        ' in full.
        Dim Podgot As New PodgBezParam("TipPerCenovnik", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PregTipNal(ByVal AktMoznost As String)
        Dim Podgot As New PodgBezParam("TipNal", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PregKtoAnal(ByVal AktMoznost As String)
        ' PregKtoAnal and PregSemaFixTros share PodgPregAnal and differ only in KojIzv ("AK" and
        ' "FT").
        Dim Podgot As New PodgPregAnal(AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.KojIzv = "AK"
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PregSemaFixTros(ByVal AktMoznost As String)
        Dim Podgot As New PodgPregAnal(AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.KojIzv = "FT"
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PregKatPrior(ByVal AktMoznost As String)
        ' Priority categories get their own window class and set no report selector.
        Dim Podgot As New PodgPregKatPrior(AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    'Аналитика
    Private Shared Sub PreglKtoKlas(ByVal AktMoznost As String)
        ' PreglKtoKlas passes "Klas", the name of the Klas entry; PreglGrAnal and PreglSint below
        ' do the same for GrAnal and Sint.
        Dim Podgot As New PodgBezParam("Klas", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PreglGrAnal(ByVal AktMoznost As String)
        Dim Podgot As New PodgBezParam("GrAnal", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PrKatAmbal(ByVal AktMoznost As String)
        ' PrKatAmbal and PrKatGAmbal differ only by the G in their keys, "KatAmb" and "KatGAmb".
        Dim Podgot As New PodgBezParam("KatAmb", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PrKatGAmbal(ByVal AktMoznost As String)
        Dim Podgot As New PodgBezParam("KatGAmb", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PreglSint(ByVal AktMoznost As String)
        Dim Podgot As New PodgBezParam("Sint", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub Raskniz(ByVal AktMoznost As String)
        ' Unlike the master-data entries, no data object is created here; ObrRasknKasa is built
        ' from AktMoznost alone.
        Dim maskraskniz As New ObrRasknKasa(AktMoznost)
        maskraskniz.MdiParent = oForm
        maskraskniz.Show()
        PoslForm = maskraskniz
    End Sub
    Private Shared Sub RasknNorm(ByVal AktMoznost As String)
        ' obrRasknNorm is written with a lower-case o, which still names the class because VB
        ' identifiers are case-insensitive.
        Dim maskraskniz As New obrRasknNorm(AktMoznost)
        maskraskniz.MdiParent = oForm
        maskraskniz.Show()
        PoslForm = maskraskniz
    End Sub
    Private Shared Sub RasknNormProm(ByVal AktMoznost As String, ByVal KojPromet As String)
        ' KojPromet is forwarded unchanged. This method does not check it, so the caller decides
        ' what the window receives.
        Dim maskraskniz As New ObrRaskNormOdPromet(AktMoznost, KojPromet)
        maskraskniz.MdiParent = oForm
        maskraskniz.Show()
        PoslForm = maskraskniz
    End Sub
    Private Shared Sub Export(ByVal AktMoznost As String)
        ' Export and ExpScanPal open distinct classes, ObrExp and ObrExp1Pat, each built from
        ' AktMoznost only.
        Dim maskexport As New ObrExp(AktMoznost)
        maskexport.MdiParent = oForm
        maskexport.Show()
        PoslForm = maskexport
    End Sub
    Private Shared Sub ExpScanPal(ByVal AktMoznost As String)
        Dim maskexp As New ObrExp1Pat(AktMoznost)
        maskexp.MdiParent = oForm
        maskexp.Show()
        PoslForm = maskexp
    End Sub
    Private Shared Sub ExpPodravka(ByVal AktMoznost As String)

    End Sub

    Private Shared Sub RaspredeliPromet(ByVal AktMoznost As String)
        ' ObrRaspredelba follows the same construct, parent, Show and record sequence, and the
        ' method returns while the window is still open.
        Dim maskexport As New ObrRaspredelba(AktMoznost)
        maskexport.MdiParent = oForm
        maskexport.Show()
        PoslForm = maskexport
    End Sub
    Private Shared Sub OFinZatv(ByVal AktMoznost As String)
        ' Closing and reopening financial periods each use their own window. Unlike the
        ' master-data entries, neither window receives a data object.
        Dim Maska As New ObrZatvFin(AktMoznost)
        Maska.MdiParent = oForm
        Maska.Show()
        PoslForm = Maska
    End Sub
    Private Shared Sub OFinOtv(ByVal AktMoznost As String)
        ' ObrOtvFinZatv is a separate class from ObrZatvFin, and each call makes a new instance,
        ' so a closing window and a reopening window can be open at the same time.
        Dim Maska As New ObrOtvFinZatv(AktMoznost)
        Maska.MdiParent = oForm
        Maska.Show()
        PoslForm = Maska
    End Sub
    Private Shared Sub GRegion(ByVal AktMoznost As String)
        ' GRegion and GTipkup pair BazaGRegion with MaskRegion and BazaGTipKup with MaskTipKup;
        ' the window class names lack the G that the data class names carry.
        Dim Baza As New BazaGRegion
        Dim Maska As New MaskRegion(Baza, AktMoznost)
        Maska.MdiParent = oForm
        Maska.Show()
        PoslForm = Maska
    End Sub
    Private Shared Sub GTipkup(ByVal AktMoznost As String)
        Dim Baza As New BazaGTipKup
        Dim Maska As New MaskTipKup(Baza, AktMoznost)
        Maska.MdiParent = oForm
        Maska.Show()
        PoslForm = Maska
    End Sub
    Private Shared Sub KObjekt(ByVal AktMoznost As String)
        Dim Baza As New BazaKObj
        ' Maska is declared As Form, so only Form members are reachable through it. Anything
        ' specific to MaskKObj would need a cast.
        Dim Maska As Form
        ' Assigning MaskKObj to a Form variable is a widening conversion and needs no cast; the
        ' object is still a MaskKObj and runs its own code when shown.
        Maska = New MaskKObj(Baza, AktMoznost)
        Maska.MdiParent = oForm
        Maska.Show()
        PoslForm = Maska
    End Sub
    Private Shared Sub PMarket(ByVal AktMoznost As String)
        ' PMarket, PKrsLista and PCBroevi pass "Marketi", "KrsLista" and "CBroevi" as their keys.
        Dim Podgot As New PodgBezParam("Marketi", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PKrsLista(ByVal AktMoznost As String)
        Dim Podgot As New PodgBezParam("KrsLista", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PCBroevi(ByVal AktMoznost As String)
        Dim Podgot As New PodgBezParam("CBroevi", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PRegion(ByVal AktMoznost As String)
        ' The keys "Gregion" and "Gtipkup" are passed in exactly this mixed case, which differs
        ' from the casing of the BazaGRegion and BazaGTipKup names.
        Dim Podgot As New PodgBezParam("Gregion", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PTipKup(ByVal AktMoznost As String)
        Dim Podgot As New PodgBezParam("Gtipkup", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PKObjekt(ByVal AktMoznost As String)
        ' The objects review uses its own class rather than a PodgBezParam key.
        Dim Podgot As New PodgPrObjekti(AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub TopListaVrednost(ByVal AktMoznost As String)
        Dim Podgot As New PodgTopLista(AktMoznost)
        ' The nine top-list entries share PodgTopLista and differ only in KojTopList. It is set
        ' before MdiParent here; that order does not matter as long as both come before Show.
        Podgot.KojTopList = "TopVrednost"
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub TopListaKup(ByVal AktMoznost As String)
        Dim Podgot As New PodgTopLista(AktMoznost)
        ' Each top-list method sets a different literal. The full set is TopVrednost, TopKupuvac,
        ' AnalObrt, OptimZal, TopOrgEd, ProdPoKup, PayVsTurn, BrandTopPoMes and BrandTopPod2.
        Podgot.KojTopList = "TopKupuvac"
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub TopListaAnal(ByVal AktMoznost As String)
        Dim Podgot As New PodgTopLista(AktMoznost)
        Podgot.KojTopList = "AnalObrt"
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub TopListaOpt(ByVal AktMoznost As String)
        Dim Podgot As New PodgTopLista(AktMoznost)
        Podgot.KojTopList = "OptimZal"
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub TopListaOrg(ByVal AktMoznost As String)
        Dim Podgot As New PodgTopLista(AktMoznost)
        Podgot.KojTopList = "TopOrgEd"
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub ProdPoKupPoMes(ByVal AktMoznost As String)
        Dim Podgot As New PodgTopLista(AktMoznost)
        ' ProdPoKupPoMes passes "ProdPoKup" without the PoMes ending, while BrandPoMes keeps that
        ' ending in "BrandTopPoMes".
        Podgot.KojTopList = "ProdPoKup"
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub PayTurn(ByVal AktMoznost As String)
        Dim Podgot As New PodgTopLista(AktMoznost)
        Podgot.KojTopList = "PayVsTurn"
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub BrandPoMes(ByVal AktMoznost As String)
        Dim Podgot As New PodgTopLista(AktMoznost)
        Podgot.KojTopList = "BrandTopPoMes"
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub TopPodelba2(ByVal AktMoznost As String)
        Dim Podgot As New PodgTopLista(AktMoznost)
        ' "BrandTopPod2" and "BrandTopPoMes" share the BrandTop prefix and differ only after it.
        Podgot.KojTopList = "BrandTopPod2"
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub

    Private Shared Sub Abc(ByVal AktMoznost As String)
        Dim Podgot As New PodgProd(AktMoznost)
        ' The PodgProd entries select their report through KojIzv. The values vary in case ("abc",
        ' "ProdPoDob", "nulaprod", "OptZalOrgEd", "razlceni") and are passed exactly as written.
        Podgot.KojIzv = "abc"
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub prodPoDob(ByVal AktMoznost As String)
        ' The lower-case p in prodPoDob makes no difference, since a call written ProdPoDob
        ' resolves to this method.
        Dim Podgot As New PodgProd(AktMoznost)
        Podgot.KojIzv = "ProdPoDob"
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub NulaProd(ByVal AktMoznost As String)
        Dim Podgot As New PodgProd(AktMoznost)
        Podgot.KojIzv = "nulaprod"
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub OptZalOrgEd(ByVal AktMoznost As String)
        Dim Podgot As New PodgProd(AktMoznost)
        ' OptZalOrgEd passes a KojIzv equal to its own method name. TopListaOpt, which sets
        ' KojTopList "OptimZal" on PodgTopLista, is a separate window and a separate class.
        Podgot.KojIzv = "OptZalOrgEd"
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub RazlCeni(ByVal AktMoznost As String)
        Dim Podgot As New PodgProd(AktMoznost)
        Podgot.KojIzv = "razlceni"
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub Patnik(ByVal AktMoznost As String)
        Dim Baza As New BazaPatnici
        ' Travellers follow the master-data pattern: one new data object per window.
        Dim Maska As New MaskPatnici(Baza, AktMoznost)
        Maska.MdiParent = oForm
        Maska.Show()
        PoslForm = Maska
    End Sub
    Private Shared Sub PregPatnik(ByVal AktMoznost As String)
        ' PregPatnik's key "Patnici" matches the stem of BazaPatnici and MaskPatnici, but this
        ' review opens PodgBezParam, not the Patnik entry window.
        Dim Podgot As New PodgBezParam("Patnici", AktMoznost)
        Podgot.MdiParent = oForm
        Podgot.Show()
        PoslForm = Podgot
    End Sub
    Private Shared Sub NalogOtv(ByVal AktMoznost As String)
        Dim Baza As New BazaNalozi
        ' Orders open the same way, with a new data object for each window.
        Dim Maska As New MaskNalozi(Baza, AktMoznost)
        Maska.MdiParent = oForm
        Maska.Show()
        PoslForm = Maska
    End Sub

    Private Shared Sub PrevzOdDbf(ByVal AktMoznost As String)
        ' PrevzDbf is created with no arguments, so AktMoznost does not reach this window.
        Dim Maska As New PrevzDbf
        Maska.MdiParent = oForm
        Maska.Show()
    End Sub

    Private Shared Sub PecLabeli(ByVal AktMoznost As String, ByVal PoNovo As String)
        ' Only the exact value "D" opens PodgPecEtik2. Any other value, Nothing included, falls
        ' back to PodgPecLabeli. Both branches set Etik to the same value, so PoNovo picks the
        ' window class but never the label kind. The same split is repeated in PecLabPoDok
        ' ("Kalk") and PecLabTekZal ("Zal").
        If PoNovo = "D" Then
            ' Podgot is declared once in each branch. A Dim inside an If or Else block is scoped
            ' to that block, so the PodgPecEtik2 and PodgPecLabeli declarations do not clash.
            Dim Podgot As New PodgPecEtik2(AktMoznost)
            Podgot.MdiParent = oForm
            Podgot.Etik = "Razl"
            Podgot.Show()
            PoslForm = Podgot
        Else
            Dim Podgot As New PodgPecLabeli(AktMoznost)
            Podgot.MdiParent = oForm
            Podgot.Etik = "Razl"
            Podgot.Show()
            PoslForm = Podgot
        End If
    End Sub
    Private Shared Sub PecLabPoDok(ByVal AktMoznost As String, ByVal PoNovo As String)
        If PoNovo = "D" Then
            ' Worked case: PecLabPoDok(x, "D") opens PodgPecEtik2 with Etik "Kalk", and
            ' PecLabPoDok(x, "N") opens PodgPecLabeli with the same "Kalk".
            Dim Podgot As New PodgPecEtik2(AktMoznost)
            Podgot.MdiParent = oForm
            Podgot.Etik = "Kalk"
            Podgot.Show()
            PoslForm = Podgot
        Else
            Dim Podgot As New PodgPecLabeli(AktMoznost)
            Podgot.MdiParent = oForm
            Podgot.Etik = "Kalk"
            Podgot.Show()
            PoslForm = Podgot
        End If
    End Sub
    Private Shared Sub PecLabTekZal(ByVal AktMoznost As String, ByVal PoNovo As String)
        If PoNovo = "D" Then
            Dim Podgot As New PodgPecEtik2(AktMoznost)
            Podgot.MdiParent = oForm
            ' "Zal" is written separately in each branch, so changing the label kind means editing
            ' both branches to keep the two window classes in step.
            Podgot.Etik = "Zal"
            Podgot.Show()
            PoslForm = Podgot
        Else
            Dim Podgot As New PodgPecLabeli(AktMoznost)
            Podgot.MdiParent = oForm
            Podgot.Etik = "Zal"
            Podgot.Show()
            PoslForm = Podgot
        End If
    End Sub

#End Region

End Class
