' Each Private Shared sub here opens one window of the program, hosts it in the main window and
' records it in PoslForm. Entries take one of three shapes: a Mask form built from a fresh Baza
' object plus AktMoznost, or a Podg or Obr form built from AktMoznost alone, some with one more
' fixed or caller-supplied argument. Values such as KojIzv, KojEMail or Ednokraten are set before
' Show so the form has them when it loads. Every sub except the modal branch of DirKredit sets
' MdiParent to modPrv.oForm, and every sub ends by storing its new form in PoslForm. No sub checks
' for an open window of the same kind, so repeated calls open separate copies.
Imports System.Data.SqlClient
Imports System.Math

Partial Public Class MeniAktSite

#Region "Kredit Funkcii"

    ''' <summary>
    ''' Opens MaskKredit with False as the third argument. ZatvKredit opens the same mask the same
    ''' way but passes True. Each call builds a new BazaKredit, so two open loan windows never share
    ''' one data object.
    ''' </summary>
    Private Shared Sub Kredit(ByVal AktMoznost As String)
        Dim Baza As New BazaKredit
        Dim Maska As New MaskKredit(Baza, AktMoznost, False)
        ' MdiParent must be set before Show so the form opens inside the main window instead of as
        ' a separate top-level window. WinForms throws an ArgumentException here unless
        ' modPrv.oForm is an MDI container.
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        ' Runs only after Show has returned without error, so the remembered form is always one
        ' that actually opened.
        PoslForm = Maska
    End Sub

    ''' <summary>
    ''' Opens the loan mask already aimed at the record given by wPodTip, wOe and wBroj. The calling
    ''' form and object are handed on to the mask as they are.
    ''' </summary>
    Private Shared Sub DirKredit(ByVal AktMoznost As String, ByVal wPodTip As String, ByVal wOe As String, _
                                 ByVal wBroj As String, ByVal NekojForm As Form, ByVal NekojObj As Object)
        ' As in Kredit, a new BazaKredit is made on every call, so a mask opened here never shares
        ' its object with another open loan window.
        Dim Baza As New BazaKredit
        ' Same constructor as Kredit, with the five extra arguments appended. The third argument
        ' stays False, as in Kredit.
        Dim Maska As New MaskKredit(Baza, AktMoznost, False, wPodTip, wOe, wBroj, NekojForm, NekojObj)
        ' Set before showing, so the value is already in place when the form's Load event runs.
        Maska.Ednokraten = True
        ' Only the exact value "X" opens the mask as a modal dialog. Any other value opens it
        ' modeless, like the other entries.
        If wPodTip = "X" Then
            ' ShowDialog blocks until the mask is closed. The PoslForm assignment below therefore
            ' runs only after the dialog has gone. On the Show path it runs immediately.
            ' A form with an MdiParent cannot be shown with ShowDialog, so the modal mask gets
            ' none.
            Maska.ShowDialog()
        Else
            ' Only this branch hosts the mask in the main window. Show returns as soon as the mask
            ' is on screen, so the caller carries on while the mask stays open.
            Maska.MdiParent = modPrv.oForm
            Maska.Show()
        End If
        ' On the "X" path the mask stored here belongs to a dialog that has already been closed by
        ' the time this line runs.
        PoslForm = Maska
    End Sub

    ''' <summary>
    ''' This report entry builds its form from AktMoznost alone. No Baza object is handed in from
    ''' here.
    ''' </summary>
    Private Shared Sub PreglVozila(ByVal AktMoznost As String)
        Dim Pod As New PodgPreglVozila(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        ' Each entry here overwrites PoslForm, so it reflects only the latest call and not every
        ' window still open.
        PoslForm = Pod
    End Sub

    Private Shared Sub OtkupMleko(ByVal AktMoznost As String)
        ' If this constructor throws, nothing after it runs: no window appears and PoslForm keeps
        ' its previous value. The same holds for every entry here, since each constructor call
        ' comes before MdiParent, Show and PoslForm.
        Dim Obraboten As New ObrOtkupMleko(AktMoznost)
        Obraboten.MdiParent = modPrv.oForm
        Obraboten.Show()
        PoslForm = Obraboten
    End Sub

    Private Shared Sub FormDNPDok(ByVal AktMoznost As String)
        Dim Obraboten As New ObrFormDNPDok(AktMoznost)
        Obraboten.MdiParent = modPrv.oForm
        Obraboten.Show()
        PoslForm = Obraboten
    End Sub

    Private Shared Sub FormFaktNegZal(ByVal AktMoznost As String)
        Dim Obraboten As New ObrFormFaktNegZal(AktMoznost)
        Obraboten.MdiParent = modPrv.oForm
        Obraboten.Show()
        PoslForm = Obraboten
    End Sub

    Private Shared Sub VnesKorJalvarex(ByVal AktMoznost As String)
        ' The pairing of Baza type and mask type is fixed per entry. Here a BazaKartKor feeds
        ' MaskKartKorJalvarex, so a change to either type means checking the other constructor's
        ' signature.
        Dim Baza As New BazaKartKor
        Dim Maska As New MaskKartKorJalvarex(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska
    End Sub

    Private Shared Sub ExcelKartKor(ByVal AktMoznost As String)
        ' ObrExcelKartKor gets no BazaKartKor, although VnesKorJalvarex above builds one. Each
        ' entry decides for itself whether a Baza object is created.
        Dim Obraboten As New ObrExcelKartKor(AktMoznost)
        Obraboten.MdiParent = modPrv.oForm
        Obraboten.Show()
        PoslForm = Obraboten
    End Sub

    Private Shared Sub ObrtZaliha(ByVal AktMoznost As String)
        Dim Pod As New PodgObrtZaliha(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub

    Private Shared Sub CeniPodgrInv(ByVal AktMoznost As String)
        ' The mask type adds Invert to its name while the object type does not. MaskCenPodgrInvert
        ' is still constructed from a BazaCenPodgr.
        Dim Baza As New BazaCenPodgr
        Dim Maska As New MaskCenPodgrInvert(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska
    End Sub

    Private Shared Sub PreglJalvarexKor(ByVal AktMoznost As String)
        Dim Pod As New PodgKorisnici(AktMoznost)
        ' Both properties are fixed here and set before Show, so PodgKorisnici already has them
        ' when Load runs.
        Pod.KojIzv = "P"
        Pod.TipKlubKart = "C"
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub

    Private Shared Sub SporedbaGodmes(ByVal AktMoznost As String)
        Dim Pod As New PodgSporedbaGodMes(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub

    Private Shared Sub TrgKnigaPat(ByVal AktMoznost As String)
        Dim Obraboten As New ObrVnesTrgKniga(AktMoznost)
        Obraboten.MdiParent = modPrv.oForm
        Obraboten.Show()
        PoslForm = Obraboten
    End Sub

    Private Shared Sub EtikNivoCeni(ByVal AktMoznost As String)
        Dim Pod As New PodgEtik(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        ' KojIzv is set after MdiParent but still before Show. Only its position relative to Show
        ' matters for Load to see it.
        Pod.KojIzv = "NIVO"
        Pod.Show()
        PoslForm = Pod
    End Sub

#End Region

#Region "Kredit Trans"


    Private Shared Sub UplPoKredit(ByVal AktMoznost As String)
        ' This is a BazaKreditTrans, not a BazaKredit, so this mask works on a different object
        ' type from the one behind Kredit, DirKredit and ZatvKredit.
        Dim Baza As New BazaKreditTrans
        Dim Maska As New MaskKreditTrans(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska
    End Sub

    Private Shared Sub PregledKredit(ByVal AktMoznost As String)
        ' Built from AktMoznost only. Unlike the Kredit masks, no Baza object is involved in
        ' opening this overview.
        Dim Pod As New PodgKredit(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub

    Private Shared Sub KartKredit(ByVal AktMoznost As String)
        Dim Pod As New PodgKartKredit(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub

#End Region

#Region "KreditOpomena"

    Private Shared Sub OpomenaKredit(ByVal AktMoznost As String)
        ' A third object type for this area. None of the Baza objects from the Kredit regions is
        ' reused by OpomenaKredit.
        Dim Baza As New BazaKreditOpomena
        Dim Maska As New MaskKreditOpomena(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska
    End Sub

    Private Shared Sub PecDokKredit(ByVal AktMoznost As String)
        Dim Pod As New PodgPecDokKredit(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub

#End Region

#Region "Cen Vo Komintent"

    ''' <summary>
    ''' wPodTip goes straight into KojIzv with no check. Whatever value the caller passes is what
    ''' the report receives.
    ''' </summary>
    Private Shared Sub PregCenKomIzveden(ByVal AktMoznost As String, ByVal wPodTip As String)
        Dim Pod As New PodgCenPoKomint(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        ' An empty string or Nothing in wPodTip is passed through as well. How PodgCenPoKomint
        ' reacts to it is decided inside that form.
        Pod.KojIzv = wPodTip
        Pod.Show()
        PoslForm = Pod
    End Sub

#End Region

#Region "Dnevnik Na Trosoci"


    Private Shared Sub TrosokMesto(ByVal AktMoznost As String)
        ' The four Trosok entries in this region follow the Mask pattern, and each creates its own
        ' Baza type, so their masks never share an object.
        Dim Baza As New BazaTrosokMesto
        Dim Maska As New MaskTrosokMesto(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska
    End Sub

    Private Shared Sub TrosokVid(ByVal AktMoznost As String)
        Dim Baza As New BazaTrosokVid
        ' The mask type is written MaskTrosokvid, with a lower-case v. VB identifiers are
        ' case-insensitive, so MaskTrosokVid would bind to the same type.
        Dim Maska As New MaskTrosokvid(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska
    End Sub

    Private Shared Sub KonfAzurTros(ByVal AktMoznost As String)
        Dim Baza As New BazaKonfAzurTros
        Dim Maska As New MaskKonfAzurTros(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska
    End Sub

    Private Shared Sub Trosok4Tip(ByVal AktMoznost As String)
        Dim Baza As New BazaTrosok4Tip
        Dim Maska As New MaskTrosok4Tip(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska
    End Sub

#End Region

#Region "PatnoNalSoET"

    Private Shared Sub NagrPatnEt(ByVal AktMoznost As String)
        Dim Pod As New PodgNagrPatn2(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        ' Fixed to "ET" before Show, so PodgNagrPatn2 has it when it loads.
        Pod.KojIzv = "ET"
        Pod.Show()
        PoslForm = Pod
    End Sub

#End Region

#Region "Spec Prometni Koris. Klub"

    ''' <summary>
    ''' Unlike PregCenKomIzveden, wPodTip goes into the constructor rather than a property, so it is
    ''' available during construction as well as at Load.
    ''' </summary>
    Private Shared Sub ProdPoKorKlub(ByVal AktMoznost As String, ByVal wPodTip As String)
        Dim Pod As New PodgSpecPromKor(AktMoznost, wPodTip)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub

#End Region

#Region "RutiPlan"

    Private Shared Sub RutiPlan(ByVal AktMoznost As String)
        ' RutiPlan and RutiZaDatum create distinct Baza types, so planning and per-date masks
        ' opened from here hold separate objects.
        Dim Baza As New BazaRutiPlan
        Dim Maska As New MaskRutiPlan(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska
    End Sub

    Private Shared Sub GrKup(ByVal AktMoznost As String)
        Dim Baza As New BazaGrKup
        Dim Maska As New MaskGrKup(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska
    End Sub

    Private Shared Sub ObrDnevenExport(ByVal AktMoznost As String)
        ' The sub has the same name as the form type it creates. After New, VB looks only for a
        ' type, so this runs the form's constructor and is not a recursive call to the sub.
        Dim Obraboten As New ObrDnevenExport(AktMoznost)
        Obraboten.MdiParent = modPrv.oForm
        Obraboten.Show()
        PoslForm = Obraboten
    End Sub

    Private Shared Sub RutiZaDatum(ByVal AktMoznost As String)
        Dim Baza As New BazaRutiZaDatum
        Dim Maska As New MaskRutiZaDatum(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska
    End Sub

#End Region

#Region "IzvBat"

    Private Shared Sub IzvBat(ByVal AktMoznost As String)
        ' IzvBat and IzvKonsigCD each sit in their own region, but they open their Podg form with
        ' the same steps as the report entries above.
        Dim Pod As New PodgIzvBat(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub

#End Region

#Region "IzvKonsigCD"

    Private Shared Sub IzvKonsigCD(ByVal AktMoznost As String)
        Dim Pod As New PodgKonsigIzvCD(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub

#End Region

#Region "Fakturi po Odjava"

    Private Shared Sub FaktPoOdj(ByVal AktMoznost As String)
        Dim Obraboten As New ObrFaktPoOdj(AktMoznost)
        Obraboten.MdiParent = modPrv.oForm
        Obraboten.Show()
        PoslForm = Obraboten
    End Sub
#End Region

#Region "Uplatnici Po Tekovni Konsignacioni Smetki"

    Private Shared Sub UplKons(ByVal AktMoznost As String)
        ' The second constructor argument is always "U" from this entry. No caller can choose
        ' another value through this method.
        Dim Obraboten As New ObrUplKons(AktMoznost, "U")
        Obraboten.MdiParent = modPrv.oForm
        Obraboten.Show()
        PoslForm = Obraboten
    End Sub

#End Region

#Region "Prikazi Ruti"

    ''' <summary>
    ''' wPodTip is passed into the constructor unchanged.
    ''' </summary>
    Private Shared Sub PreglRuti(ByVal AktMoznost As String, ByVal wPodTip As String)
        Dim Pod As New PodgRuti(AktMoznost, wPodTip)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub

    Private Shared Sub PrGrKup(ByVal AktMoznost As String)
        Dim Pod As New PodgPrGrKup(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub

    Private Shared Sub RealizNaracDen(ByVal AktMoznost As String)
        Dim Pod As New PodgRealizNarac(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub

#End Region

#Region "Cenovnik Otkup"

    Private Shared Sub CenovnikOtkup(ByVal AktMoznost As String)
        ' A fresh BazaCenovnikOtkup is made for each mask. The overview entry below builds its
        ' form without one.
        Dim Baza As New BazaCenovnikOtkup
        Dim Maska As New MaskCenovnikOtkup(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska
    End Sub

    Private Shared Sub PreglCenovnikOtkup(ByVal AktMoznost As String)
        ' PreglCenovnikOtkup opens a PodgCenovnikOtkup from AktMoznost only and holds no reference
        ' to any mask opened by CenovnikOtkup.
        Dim Pod As New PodgCenovnikOtkup(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub

#End Region

#Region "VrziKategorijaSerijaKlasa"
    Private Shared Sub VrziKatSerKlas(ByVal AktMoznost As String)
        Dim Obraboten As New ObrVrziKatSerKlas(AktMoznost)
        Obraboten.MdiParent = modPrv.oForm
        Obraboten.Show()
        PoslForm = Obraboten
    End Sub
#End Region

#Region "Pregled Na Otkupni Beleski"

    Private Shared Sub PreglOtkBeleska(ByVal AktMoznost As String)
        Dim Pod As New PodgOtkBeleska(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub

#End Region

#Region "PrivFiltOper"

    Private Shared Sub PrivFiltOper(ByVal AktMoznost As String)
        Dim Baza As New BazaPrivFiltOper
        Dim Maska As New MaskPrivFiltOper(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska
    End Sub

#End Region

#Region "Vnes Fi Raspredelba"

    Private Shared Sub VnesFiRaspredelba(ByVal AktMoznost As String)
        Dim Baza As New BazaFiRaspr
        Dim Maska As New MaskFiRaspr(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska
    End Sub

#End Region

#Region "Proekt"

    Private Shared Sub Proekt(ByVal AktMoznost As String)
        ' Proekt creates its BazaProekt here. RealProekt and PreglProekti further down do not
        ' receive this object.
        Dim Baza As New BazaProekt
        Dim Maska As New MaskProekt(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska
    End Sub
#End Region

#Region "DirRabNal"

    ''' <summary>
    ''' Like DirKredit, but there is no modal branch: the mask is always shown modeless. The form
    ''' passed in is handed on to MaskRabN.
    ''' </summary>
    Private Shared Sub DirRabNal(ByVal AktMoznost As String, ByVal wOe As String, _
                                 ByVal wBroj As String, ByVal NekojForm As Form)
        ' A fresh BazaRabN per call, as DirKredit does with BazaKredit, so two direct work-order
        ' masks never share an object.
        Dim Baza As New BazaRabN
        ' Unlike DirKredit, no sub-type and no extra object are passed. MaskRabN receives only
        ' wOe, wBroj and the calling form, and the caller cannot ask for a modal mask.
        Dim Maska As New MaskRabN(Baza, AktMoznost, wOe, wBroj, NekojForm)
        ' Here MdiParent is set before Ednokraten, the reverse of DirKredit's order. Both still
        ' come before Show, so the order between them makes no difference.
        Maska.MdiParent = modPrv.oForm
        ' Set before Show, for the same reason as in DirKredit: the form must already have the
        ' value when it loads.
        Maska.Ednokraten = True
        Maska.Show()                'zatoa shto  direkcija ne dava shansa i ne stignuva da gi pozeme vrednostite 
        PoslForm = Maska
    End Sub

#End Region

#Region "RealProekt"

    Private Shared Sub RealProekt(ByVal AktMoznost As String)
        ' Built from AktMoznost only, with no BazaProekt. Nothing opened by Proekt is passed to
        ' this form.
        Dim Pod As New PodgRealProekt(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub

#End Region

#Region "TipProdMesto "

    Private Shared Sub TipProdMesto(ByVal AktMoznost As String)
        Dim Baza As New BazaTipProdMesto
        Dim Maska As New MaskTipProdMesto(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska

    End Sub

#End Region

#Region "Magacinski Lokacii"

    Private Shared Sub PreglLokacMag(ByVal AktMoznost As String)
        Dim Pod As New PodgWhmSekcii(AktMoznost)
        ' Fixed to "LOKACII" before MdiParent and Show. Only the ordering against Show matters.
        Pod.KojIzv = "LOKACII"
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub

    Private Shared Sub PecEtikLokWHM(ByVal AktMoznost As String)
        ' No KojIzv is set here, unlike EtikNivoCeni. PodgEtikWhmLok is a different type from
        ' PodgEtik, so the NIVO setting there does not carry over.
        Dim Pod As New PodgEtikWhmLok(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub

    Private Shared Sub WhmLOkacGrupi(ByVal AktMoznost As String)
        ' This Mask entry builds its own BazaWhmLokacGrupi. It shares nothing with the two Podg
        ' entries above in the same region.
        Dim Baza As New BazaWhmLokacGrupi
        Dim Maska As New MaskWhmLokacGrupi(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska
    End Sub
#End Region

#Region "PvzApt5Rcp "

    Private Shared Sub PvzApt5Rcp(ByVal AktMoznost As String)
        Dim Obraboten As New ObrPvzApt5Rcp(AktMoznost)
        Obraboten.MdiParent = modPrv.oForm
        Obraboten.Show()
        PoslForm = Obraboten
    End Sub
#End Region

#Region "Prifakjawje"

    Private Shared Sub Prifati(ByVal AktMoznost As String)
        ' The sub is named Prifati but the form type is ObrPrifaten. To trace this window, search
        ' by the type name.
        Dim Obraboten As New ObrPrifaten(AktMoznost)
        Obraboten.MdiParent = modPrv.oForm
        Obraboten.Show()
        PoslForm = Obraboten
    End Sub

#End Region

#Region "ATCKodovi"

    Private Shared Sub ATCKodovi(ByVal AktMoznost As String)
        Dim Baza As New BazaATCKodovi
        Dim Maska As New MaskATCKodovi(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska

    End Sub

#End Region

#Region "Otvoreni Dokumenti od komitent Tek Godina"

    Private Shared Sub OtvDokKom(ByVal AktMoznost As String)
        Dim Pod As New PodgOtvDokKom(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub

#End Region

#Region "EMail Jalvarex"

    Private Shared Sub EMailJalvarex(ByVal AktMoznost As String)
        ' PodgEMail is built from AktMoznost alone. Its KojEMail value comes only from the
        ' assignment below, so any other entry that opens PodgEMail must set its own value.
        Dim Pod As New PodgEMail(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        ' Fixed to "Jalvarex" before Show, so PodgEMail has it when Load runs.
        Pod.KojEMail = "Jalvarex"
        Pod.Show()
        PoslForm = Pod
    End Sub

#End Region

#Region "ObrPromKartKor Jalvarex Klub"

    Private Shared Sub ObrPromKartKorJalvarex(ByVal AktMoznost As String)
        ' Same-name case as ObrDnevenExport: New resolves ObrPromKartKorJalvarex as the form type,
        ' not as this sub.
        Dim Obraboten As New ObrPromKartKorJalvarex(AktMoznost)
        Obraboten.MdiParent = modPrv.oForm
        Obraboten.Show()
        PoslForm = Obraboten

    End Sub

#End Region

#Region "Analiza na Vozila"

    ''' <summary>
    ''' wPodOpcija goes into the constructor unchanged. This method adds nothing of its own beyond
    ''' the usual opening steps.
    ''' </summary>
    Private Shared Sub AnalVozila(ByVal AktMoznost As String, ByVal wPodOpcija As String)
        Dim Pod As New PodgAnalVozila(AktMoznost, wPodOpcija)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub

#End Region

#Region "Rabotni Kalendar 09"
    Private Shared Sub RabKalendar(ByVal AktMoznost As String)
        Dim Baza As New BazaRabKalendar
        Dim Maska As New MaskRabKalendar(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska
    End Sub

#End Region

#Region "Import Dok Gen"

    Private Shared Sub ObrImportDokGen(ByVal AktMoznost As String)
        ' The sub's name ends in Gen, but it builds a plain ObrImportDok from AktMoznost. No extra
        ' argument marks the difference.
        Dim Obraboten As New ObrImportDok(AktMoznost)
        Obraboten.MdiParent = modPrv.oForm
        Obraboten.Show()
        PoslForm = Obraboten
    End Sub

#End Region

#Region "Obrabotka Za Barkodovi Markiranje Namenski Proizvodi"

    Private Shared Sub ObrZbMarkPrevNarac(ByVal AktMoznost As String)
        ' Again the sub and the form type share one name. The New expression can only mean the
        ' type's constructor.
        Dim Obraboten As New ObrZbMarkPrevNarac(AktMoznost)
        Obraboten.MdiParent = modPrv.oForm
        Obraboten.Show()
        PoslForm = Obraboten
    End Sub

#End Region

#Region "Pregled Na Fiscalni Smetki Po Kasieri"

    Private Shared Sub RabFiscKS(ByVal AktMoznost As String)
        ' Despite the sub's name, only a PodgFiscKS is opened. No Baza object or mask is created.
        Dim Pod As New PodgFiscKS(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub

#End Region

#Region "Prodazba Po Pateni Ili Linija Prodavnici 12"

    Private Shared Sub PosProdPoPatn(ByVal AktMoznost As String)
        Dim Pod As New PodgPosProdPoPat(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub

#End Region


#Region "Evidencija na Declarations"

    Private Shared Sub EvDekl(ByVal AktMoznost As String)
        ' EvDekl edits through a mask on a new BazaEvDekl. PreglEvDekl below opens a Podg form
        ' with no Baza object.
        Dim Baza As New BazaEvDekl
        Dim Maska As New MaskEvDekl(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska
    End Sub

    Private Shared Sub PreglEvDekl(ByVal AktMoznost As String)
        Dim Pod As New PodgPreglEvDekl(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub


#End Region

#Region "Zatvoranje Na Krediti"

    ''' <summary>
    ''' Identical to Kredit except that the third MaskKredit argument is True. A change to one of
    ''' these two openers usually needs the same change in the other.
    ''' </summary>
    Private Shared Sub ZatvKredit(ByVal AktMoznost As String)
        Dim Baza As New BazaKredit
        ' A fresh BazaKredit here as well, so this window does not share its data object with an
        ' open Kredit window.
        Dim Maska As New MaskKredit(Baza, AktMoznost, True)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska

    End Sub

#End Region

#Region "Prodaza Po Meseci"

    Private Shared Sub ProdMeseci(ByVal AktMoznost As String)
        Dim Pod As New PodgProdPoMeseci(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub

#End Region

#Region "PratiWebMatic"

    Private Shared Sub PratiWebMatic(ByVal AktMoznost As String)
        Dim Obraboten As New ObrPratiWebMatic(AktMoznost)
        Obraboten.MdiParent = modPrv.oForm
        Obraboten.Show()
        PoslForm = Obraboten

    End Sub

#End Region

#Region "Komintentski liimiti na divizii"

    Private Shared Sub KomLimitDiv(ByVal AktMoznost As String)
        Dim Baza As New BazaKomLimitDiv
        Dim Maska As New MaskKomLimitDiv(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska

    End Sub

    Private Shared Sub PreglKomLimitDiv(ByVal AktMoznost As String)
        ' KomLimitDiv edits through a mask on BazaKomLimitDiv. This entry and PreglKomLimitDivArh
        ' open two separate Podg forms, and none of the three windows is given a reference to
        ' another here.
        Dim Pod As New PodgPreglKomLimitDiv(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub

    Private Shared Sub PreglKomLimitDivArh(ByVal AktMoznost As String)
        ' This is a different type from PodgPreglKomLimitDiv. Both are built the same way, from
        ' AktMoznost alone.
        Dim Pod As New PodgPreglKomLimitDivArh(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub

#End Region

#Region "Sporedba Za Dva Periodi"

    Private Shared Sub SporedbaDvaPeriodi(ByVal AktMoznost As String)
        Dim Pod As New PodgSporedbaZaDvaPeriodi(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub

#End Region

#Region "ProdaziPoVozila"

    Private Shared Sub ProdVozila(ByVal AktMoznost As String)
        Dim Pod As New PodgProdVozilaCD(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod

    End Sub

#End Region

#Region "Dadeni Popusti Jalvarex Klub"

    Private Shared Sub DadeniPopusti(ByVal AktMoznost As String)
        Dim Pod As New PodgJalvarexDadeniPopusti(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod

    End Sub

#End Region

#Region "Pregled na specif prometi spored strategija za merki cel "

    Private Shared Sub PreglSPrometADH(ByVal AktMoznost As String)
        Dim Pod As New PodgSPrometADH(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub

#End Region

#Region "Pregled na specifikacija na krediti spored izvori"
    Private Shared Sub SpecifKrediti(ByVal AktMoznost As String)
        Dim Pod As New PodgSpecifKredit(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub
#End Region

#Region "Pregled na Izlozenost Artikli"
    Private Shared Sub Izlozenost(ByVal AktMoznost As String)
        Dim Pod As New PodgIzlozenostArt(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub

#End Region

#Region "Grupi na organizacioni Objekti"

    Private Shared Sub GrObj(ByVal AktMoznost As String)
        ' BazaGrKupObj and MaskGrKupObj are separate types from the BazaGrKup and MaskGrKup used
        ' by GrKup, so the two group entries never share an object.
        Dim Baza As New BazaGrKupObj
        Dim Maska As New MaskGrKupObj(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska

    End Sub
#End Region

#Region "Kredit Skala Datum Reden Broj"
    Private Shared Sub KreditSkala(ByVal AktMoznost As String)
        Dim Pod As New PodgKreditSkalaDatum(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub

#End Region

#Region "ImeArtAntiArt"
    Private Shared Sub IzmArtKom(ByVal AktMoznost As String)
        ' The sub name, its region title and the type PodgIzmenaArtKom differ. The constructed
        ' type is the reliable link to the window's code.
        Dim Pod As New PodgIzmenaArtKom(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub
#End Region

#Region "ProknizniNalziVoBlag"
    Private Shared Sub ProvKnizNaloziVoBlag(ByVal AktMoznost As String)
        Dim Pod As New PodgProvBlag(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub
#End Region

#Region "KniziKnjizenIzvod"
    Private Shared Sub KniziIzvod(ByVal AktMoznost As String)
        ' No separate data object is built for this entry. ObrKnizIzvod is constructed from
        ' AktMoznost alone and stored under the name Baza.
        Dim Baza As New ObrKnizIzvod(AktMoznost)
        Baza.MdiParent = modPrv.oForm
        Baza.Show()
        PoslForm = Baza
    End Sub
#End Region

#Region "PreglpoekteArt"
    Private Shared Sub PreglProekti(ByVal AktMoznost As String)
        ' As above, the variable named Baza holds the PodgSledProekt form itself.
        Dim Baza As New PodgSledProekt(AktMoznost)
        Baza.MdiParent = modPrv.oForm
        Baza.Show()
        PoslForm = Baza
    End Sub


#End Region

#Region "Default Parametri na arhikatlista"
    Private Shared Sub DefPAramArt(ByVal AktMoznost As String)
        ' The sub keeps its mixed-case name DefPAramArt. Because VB ignores case, callers may
        ' spell it either way.
        Dim Baza As New BazaArkaKatList
        Dim Maska As New MaskArkaKatList(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska
    End Sub


#End Region

#Region "Grupi na artikli"

    Private Shared Sub GrArt(ByVal AktMoznost As String)
        ' GrArt edits through MaskGrArt on a new BazaGrArt. PrGrArt further down opens a
        ' PodgPrGrArt and receives none of this.
        Dim Baza As New BazaGrArt
        Dim Maska As New MaskGrArt(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska

    End Sub


#End Region

#Region "Spremac"

    Private Shared Sub Spremac(ByVal AktMoznost As String)
        ' A new BazaSpremac per call. PreglSumarSpremac below opens its Podg form without it.
        Dim Baza As New BazaSpremac
        Dim Maska As New MaskSpremac(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska

    End Sub
#End Region


#Region "Pregled na sumarnite kartici na sporemac"

    Private Shared Sub PreglSumarSpremac(ByVal AktMoznost As String)
        Dim Pod As New PodgSumarSpremac(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub

#End Region


#Region "Prodadeni vo period specificirana grupa artikli"

    Private Shared Sub PrGrArt(ByVal AktMoznost As String)
        Dim Pod As New PodgPrGrArt(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub
#End Region

#Region "Boja"

    Private Shared Sub Boja(ByVal AktMoznost As String)
        Dim Baza As New BazaBoja
        Dim Maska As New MaskBoja(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska

    End Sub

#End Region

#Region "skala Golemina"

    Private Shared Sub Golemina(ByVal AktMoznost As String)
        ' The sub names differ from the type names here. Golemina uses the BazaVelicina and
        ' MaskVelicina pair, and SeriiGolemini uses BazaVelicSkala and MaskVelicSkala.
        Dim Baza As New BazaVelicina
        Dim Maska As New MaskVelicina(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska

    End Sub

#End Region

#Region "Seriija Goleminia"

    Private Shared Sub SeriiGolemini(ByVal AktMoznost As String)
        Dim Baza As New BazaVelicSkala
        Dim Maska As New MaskVelicSkala(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska
    End Sub

#End Region

#Region "Sostav bois"
    Private Shared Sub SostavBoi(ByVal AktMoznost As String)
        ' SostavBoi is the only entry here that creates a BazaPelveLinSostav. ZalPelveLin and
        ' KartArtPelveLin below open Podg forms without one.
        Dim Baza As New BazaPelveLinSostav
        Dim Maska As New MaskPelveLinSostav(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska
    End Sub
#End Region

#Region "Fazi"
    Private Shared Sub Fazi(ByVal AktMoznost As String)
        ' Fazi and RabNalFazi create distinct Baza types, BazaFazi and BazaRabNalFazi, so their
        ' masks never share an object.
        Dim Baza As New BazaFazi
        Dim Maska As New MaskFazi(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska
    End Sub

#End Region

#Region "RabNalFazi"

    Private Shared Sub RabNalFazi(ByVal AktMoznost As String)
        Dim Baza As New BazaRabNalFazi
        Dim Maska As New MaskRabNalFazi(Baza, AktMoznost)
        Maska.MdiParent = modPrv.oForm
        Maska.Show()
        PoslForm = Maska
    End Sub
#End Region


#Region "Pregled na Srabotki po fazi"
    Private Shared Sub PreglSrabPoFazi(ByVal AktMoznost As String)
        ' Built from AktMoznost only. Nothing opened by Fazi or RabNalFazi is handed to this form.
        Dim Pod As New PodgSrabPoFazi(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod
    End Sub

#End Region

#Region "Zalihi specif bois i veliciina"
    Private Shared Sub ZalPelveLin(ByVal AktMoznost As String)
        Dim Pod As New PodgZalPoPelveLin(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod

    End Sub

#End Region

#Region "Kartici Spc Boi i Vel"
    Private Shared Sub KartArtPelveLin(ByVal AktMoznost As String)
        ' The last entry repeats the Podg steps: construct from AktMoznost, host in modPrv.oForm,
        ' show modeless, then record the form in PoslForm.
        Dim Pod As New PodgKartArtPelveLin(AktMoznost)
        Pod.MdiParent = modPrv.oForm
        Pod.Show()
        PoslForm = Pod

    End Sub

#End Region


End Class
