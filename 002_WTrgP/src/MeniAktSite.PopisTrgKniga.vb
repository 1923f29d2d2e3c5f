' Menu actions that each open one window of the application. Nearly all of them build the form,
' set its MdiParent to the shared container oForm, show it without blocking, and store it in the
' shared PoslForm field, so PoslForm holds the window opened most recently through them. Many
' launchers differ only in a mode string (KojIzv, KojPopis, KojRep, KojPreg, Etik, AnalSint or
' KojBrandIzv) assigned before Show, which lets one form class serve several menu entries. Mask
' editors also receive a newly built Baza object next to AktMoznost. The Pref launchers instead
' open a modal dialog with ShowDialog, which blocks until it closes and uses neither oForm nor
' PoslForm.
Imports WTrgP.DefaultBoundPropertyAttribute
Imports BaznaKlasa
Imports System.Math
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports CrystalDecisions.Windows.Forms
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Windows

Partial Public Class MeniAktSite

    ''' <summary>
    ''' Picks between two label forms on PoNovo. Only a value equal to "D" opens PodgPecEtik2, and
    ''' any other value, including Nothing and the empty string, falls through to PodgPecLabeli.
    ''' Both branches set Etik to "Nar", so PoNovo decides which form does the printing but not the
    ''' label mode.
    ''' </summary>
    Private Shared Sub PecLabPoNar(ByVal AktMoznost As String, ByVal PoNovo As String)
        If PoNovo = "D" Then
            Dim frm = New PodgPecEtik2(AktMoznost)
            ' Assigned before Show so the window opens inside the container. WinForms raises
            ' ArgumentException at this assignment if oForm is not marked as an MDI container.
            frm.MdiParent = oForm
            ' The mode is set before Show because Show raises the form's Load event, so the value
            ' is already in place by then.
            frm.Etik = "Nar"
            frm.Show()
            ' Overwrites the previous value, so after this call PoslForm refers to this form and
            ' no longer to the one stored by the launcher called before.
            PoslForm = frm
        Else
            Dim frm = New PodgPecLabeli(AktMoznost)
            frm.MdiParent = oForm
            frm.Etik = "Nar"
            frm.Show()
            PoslForm = frm
        End If
    End Sub

    ''' <summary>
    ''' Reuses PodgPecLabeli, the fallback form of PecLabPoNar, with Etik set to "SerBr" instead of
    ''' "Nar".
    ''' </summary>
    Private Shared Sub PecSerBr(ByVal AktMoznost As String)
        Dim frm = New PodgPecLabeli(AktMoznost)
        frm.MdiParent = oForm
        frm.Etik = "SerBr"
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' Only AktMoznost reaches PodgPromTar, and no mode property is assigned, so the form opens
    ''' with its own defaults.
    ''' </summary>
    Private Shared Sub PromTar(ByVal AktMoznost As String)
        Dim frm = New PodgPromTar(AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub RekapNal(ByVal AktMoznost As String)
        Dim frm = New PodgRekap(AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub


    ''' <summary>
    ''' PodgBrandRoute backs two menu entries. This one sets KojBrandIzv to "O" and BrandProm sets
    ''' "P", and nothing else differs between them.
    ''' </summary>
    Private Shared Sub BrandRoute(ByVal AktMoznost As String)
        Dim frm = New PodgBrandRoute(AktMoznost)
        frm.MdiParent = oForm
        frm.KojBrandIzv = "O"
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub BrandProm(ByVal AktMoznost As String)
        Dim frm = New PodgBrandRoute(AktMoznost)
        frm.MdiParent = oForm
        frm.KojBrandIzv = "P"
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' ProdObjPoMes, AktKlienti and KDrugo11 all open PodgProdObjPoMes and differ only in KojIzv:
    ''' "ObjPoMes", "AktKlienti" and "ProdPoMes" respectively.
    ''' </summary>
    Private Shared Sub ProdObjPoMes(ByVal AktMoznost As String)
        Dim frm = New PodgProdObjPoMes(AktMoznost)
        frm.MdiParent = oForm
        frm.KojIzv = "ObjPoMes"
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub AktKlienti(ByVal AktMoznost As String)
        Dim frm = New PodgProdObjPoMes(AktMoznost)
        frm.MdiParent = oForm
        frm.KojIzv = "AktKlienti"
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub KDrugo11(ByVal AktMoznost As String)
        Dim frm = New PodgProdObjPoMes(AktMoznost)
        frm.MdiParent = oForm
        frm.KojIzv = "ProdPoMes"
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' A new BazaGrOrg is built on every call and passed to MaskGrOrg along with AktMoznost, so two
    ''' windows opened from this entry get separate instances from this code.
    ''' </summary>
    Private Shared Sub GrOrg(ByVal AktMoznost As String)
        Dim Baza As New BazaGrOrg
        Dim frm = New MaskGrOrg(Baza, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub


    ''' <summary>
    ''' Same build-and-pass pattern as GrOrg, here with BazaKDrugo1 and MaskKDrugo1. KDrugo2 and
    ''' KDrugo3 repeat it for their own pairs.
    ''' </summary>
    Private Shared Sub KDrugo1(ByVal AktMoznost As String)
        Dim Baza As New BazaKDrugo1
        Dim frm = New MaskKDrugo1(Baza, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub KDrugo2(ByVal AktMoznost As String)
        Dim Baza As New BazaKDrugo2
        Dim frm = New MaskKDrugo2(Baza, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub KDrugo3(ByVal AktMoznost As String)
        Dim Baza As New BazaKDrugo3
        Dim frm = New MaskKDrugo3(Baza, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' The method name and the classes differ: DrgPodel1 pairs BazaZbBrand with MaskZbBrand.
    ''' </summary>
    Private Shared Sub DrgPodel1(ByVal AktMoznost As String)
        Dim Baza As New BazaZbBrand
        Dim frm = New MaskZbBrand(Baza, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' PodgBezParam takes a key string ahead of AktMoznost. Here the key is "DrgPodel1", while
    ''' PregGradovi further down passes "Grad".
    ''' </summary>
    Private Shared Sub DrgPodel10(ByVal AktMoznost As String)
        Dim frm = New PodgBezParam("DrgPodel1", AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' PodgPrGrOrgEd gets KojPreg "GOE" here and "Kor" from PregGrKor. KojPreg is set before
    ''' MdiParent, unlike most launchers, but it is still assigned before Show raises Load.
    ''' </summary>
    Private Shared Sub PrGrOrgEd(ByVal AktMoznost As String)
        Dim frm = New PodgPrGrOrgEd(AktMoznost)
        frm.KojPreg = "GOE"
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub PregGrKor(ByVal AktMoznost As String)
        Dim frm = New PodgPrGrOrgEd(AktMoznost)
        frm.KojPreg = "Kor"
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' Popis and LPopis open editor masks with fresh BazaPopis and BazaLPopis objects. GenLPopis,
    ''' RPopis, ZPopis and OPopis, which follow, pass AktMoznost alone.
    ''' </summary>
    Private Shared Sub Popis(ByVal AktMoznost As String)
        Dim Baza As New BazaPopis
        Dim frm = New MaskPopis(Baza, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub LPopis(ByVal AktMoznost As String)
        Dim Baza As New BazaLPopis
        Dim frm = New MaskLPopis(Baza, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub GenLPopis(ByVal AktMoznost As String)
        Dim frm = New ObrGenPopis(AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub RPopis(ByVal AktMoznost As String)
        Dim frm = New ObrKnizPopis(AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub ZPopis(ByVal AktMoznost As String)
        Dim frm = New ObrZatvPopis(AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub OPopis(ByVal AktMoznost As String)
        Dim frm = New ObrOtvPopis(AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub KonScanpal(ByVal AktMoznost As String)
        Dim frm = New ObrKonScanpal(AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' Seven launchers in this file open PodgPopis, each with its own KojPopis: "Opst", "Lista",
    ''' "Art", "Zaliha", "KusVis", "Manjak" and "ArtVoPopis". The string is passed through as
    ''' written, with no check here.
    ''' </summary>
    Private Shared Sub PregPopisi(ByVal AktMoznost As String)
        Dim frm = New PodgPopis(AktMoznost)
        frm.KojPopis = "Opst"
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub ListaPopis(ByVal AktMoznost As String)
        Dim frm = New PodgPopis(AktMoznost)
        frm.KojPopis = "Lista"
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub ArtPopis(ByVal AktMoznost As String)
        Dim frm = New PodgPopis(AktMoznost)
        frm.KojPopis = "Art"
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub ZalihaPopis(ByVal AktMoznost As String)
        Dim frm = New PodgPopis(AktMoznost)
        frm.KojPopis = "Zaliha"
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub KusokVisokPopis(ByVal AktMoznost As String)
        Dim frm = New PodgPopis(AktMoznost)
        frm.KojPopis = "KusVis"
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub PrevzOdScanpal(ByVal AktMoznost As String)
        Dim frm = New ObrOdScanpal(AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub PrevzDokOdScanpal(ByVal AktMoznost As String)
        Dim frm = New ObrDokOdScanpal(AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub ManjakPoCeni(ByVal AktMoznost As String)
        Dim frm = New PodgPopis(AktMoznost)
        frm.KojPopis = "Manjak"
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub ArtVoPopis(ByVal AktMoznost As String)
        Dim frm = New PodgPopis(AktMoznost)
        frm.KojPopis = "ArtVoPopis"
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' KojIzv is not assigned here, so PodgPlanC keeps the property's initial value. AnalPlanCen
    ''' below sets it.
    ''' </summary>
    Private Shared Sub PregCeniPlan(ByVal AktMoznost As String)
        Dim frm = New PodgPlanC(AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' This uses the same form as PregCeniPlan in its analytics mode ("ANAL").
    ''' </summary>
    Private Shared Sub AnalPlanCen(ByVal AktMoznost As String)
        Dim frm = New PodgPlanC(AktMoznost)
        frm.KojIzv = "ANAL"
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' PodgProizv gets KojIzv "SUR" here, "GOT" in PromGotPr and "RAN" in Randeman. Apart from that
    ''' the three launchers are the same.
    ''' </summary>
    Private Shared Sub PromSur(ByVal AktMoznost As String)
        Dim frm = New PodgProizv(AktMoznost)
        frm.MdiParent = oForm
        frm.KojIzv = "SUR"
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub PromGotPr(ByVal AktMoznost As String)
        Dim frm = New PodgProizv(AktMoznost)
        frm.MdiParent = oForm
        frm.KojIzv = "GOT"
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub Randeman(ByVal AktMoznost As String)
        Dim frm = New PodgProizv(AktMoznost)
        frm.MdiParent = oForm
        frm.KojIzv = "RAN"
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' Follows the fresh-instance pattern of GrOrg, with BazaMarketi and MaskMarketi.
    ''' </summary>
    Private Shared Sub AMarketi(ByVal AktMoznost As String)
        Dim Baza As New BazaMarketi
        Dim frm = New MaskMarketi(Baza, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub


    Private Shared Sub DetMatDok(ByVal AktMoznost As String)
        Dim frm = New PodgDetalenMatDok(AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub TrgKniga(ByVal AktMoznost As String)
        Dim frm = New PodgIzvTrgKniga(AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' Opens the same PodgIzvTrgKniga as TrgKniga but sets KojIzv to "Disk". TrgKniga leaves that
    ''' property unassigned.
    ''' </summary>
    Private Shared Sub TrgKnigaDisk(ByVal AktMoznost As String)
        Dim frm = New PodgIzvTrgKniga(AktMoznost)
        frm.MdiParent = oForm
        frm.KojIzv = "Disk"
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' Opens the editing mask MaskKnigaTrg with its own new BazaKnigaTrg, not the PodgIzvTrgKniga
    ''' form used by the two launchers above.
    ''' </summary>
    Private Shared Sub TrgKnigaVn(ByVal AktMoznost As String)
        Dim Baza As New BazaKnigaTrg
        Dim frm = New MaskKnigaTrg(Baza, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm

    End Sub

    ''' <summary>
    ''' KursLista, CarBroj, Sostav, GSostav, SostavKontr and GotSurOrg each pair a newly built Baza
    ''' object with its Mask form and set no mode property.
    ''' </summary>
    Private Shared Sub KursLista(ByVal AktMoznost As String)
        Dim Baza As New BazaValuti
        Dim frm = New MaskValuti(Baza, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub CarBroj(ByVal AktMoznost As String)
        Dim Baza As New BazaCBroevi
        Dim frm = New MaskCBroevi(Baza, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub Sostav(ByVal AktMoznost As String)
        Dim Baza As New BazaSostav
        Dim frm = New MaskSostav(Baza, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub GSostav(ByVal AktMoznost As String)
        Dim Baza As New BazaGSostav
        Dim frm = New MaskGSostav(Baza, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub SostavKontr(ByVal AktMoznost As String)
        Dim Baza As New BazaSostavKontr
        Dim frm = New MaskSostavKontr(Baza, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub GotSurOrg(ByVal AktMoznost As String)
        Dim Baza As New BazaGotSurOrg
        Dim frm = New MaskGotSurOrg(Baza, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' PodgPrSostav backs four entries, chosen by KojIzv: "S" here, "Z" in PregOptZalOE, "PFT" in
    ''' PreglFixTrosPer and "NormGOrgEd" in PreglNormGOrgEd.
    ''' </summary>
    Private Shared Sub PrSostav(ByVal AktMoznost As String)
        Dim frm = New PodgPrSostav(AktMoznost)
        frm.MdiParent = oForm
        frm.KojIzv = "S"
        frm.Show()
        PoslForm = frm
    End Sub
    Private Shared Sub PregOptZalOE(ByVal AktMoznost As String)
        Dim frm = New PodgPrSostav(AktMoznost)
        frm.MdiParent = oForm
        frm.KojIzv = "Z"
        frm.Show()
        PoslForm = frm
    End Sub
    Private Shared Sub PreglFixTrosPer(ByVal AktMoznost As String)
        Dim frm = New PodgPrSostav(AktMoznost)
        frm.MdiParent = oForm
        frm.KojIzv = "PFT"
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub PreglNormGOrgEd(ByVal AktMoznost As String)
        Dim frm = New PodgPrSostav(AktMoznost)
        frm.MdiParent = oForm
        frm.KojIzv = "NormGOrgEd"
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub NeazurDok(ByVal AktMoznost As String)
        Dim frm = New PodgNeazDok(AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub NeplFakt(ByVal AktMoznost As String)
        Dim frm = New PodgSpecNenplPob(AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' The Boolean Zaedno goes to the PrevzOdScanPal constructor, and the window opens modeless
    ''' inside oForm like the other MDI children.
    ''' </summary>
    Private Shared Sub OdScanpal(ByVal AktMoznost As String, ByVal Zaedno As Boolean)
        Dim frm = New PrevzOdScanPal(Zaedno)
        frm.MdiParent = oForm
        frm.Show()

    End Sub

    ''' <summary>
    ''' Second use of PodgBezParam, with the key "Grad". Gradovi below opens the editing mask for
    ''' the same area.
    ''' </summary>
    Private Shared Sub PregGradovi(ByVal AktMoznost As String)
        Dim frm = New PodgBezParam("Grad", AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm

    End Sub

    Private Shared Sub Gradovi(ByVal AktMoznost As String)
        Dim Baza As New BazaGrad
        Dim frm = New MaskGrad(Baza, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm

    End Sub

    Private Shared Sub BrandZaliha(ByVal AktMoznost As String)

    End Sub

    ''' <summary>
    ''' ShowDialog returns only when the dialog closes, so the code that called this launcher waits
    ''' until then. No MdiParent is set, and it must stay that way because WinForms will not show an
    ''' MDI child modally.
    ''' </summary>
    Private Shared Sub PrefVoObj(ByVal AktMoznost As String)
        Dim frm As New PrefDokVoObj
        frm.ShowDialog()

    End Sub

    ''' <summary>
    ''' Same modal pattern as PrefVoObj. The DialogResult is ignored and the form is not read
    ''' afterwards, so nothing here depends on how the dialog was closed.
    ''' </summary>
    Private Shared Sub PrefDokVoDrFirma(ByVal AktMoznost As String)
        Dim frm As New PrefDokVoDrFirma
        frm.ShowDialog()

    End Sub

    ''' <summary>
    ''' The menu entry PrefKomerc opens the PrefCentrala dialog, so look up the class name when
    ''' following this entry.
    ''' </summary>
    Private Shared Sub PrefKomerc(ByVal AktMoznost As String)
        Dim frm As New PrefCentrala
        frm.ShowDialog()

    End Sub

    ''' <summary>
    ''' PodgAktivnosti opens in "PreglAkt" mode here and in "KontrIzv" mode from KontrIzvArtKafana.
    ''' </summary>
    Private Shared Sub IzvAktivnosti(ByVal AktMoznost As String)
        Dim frm = New PodgAktivnosti(AktMoznost)
        frm.MdiParent = oForm
        frm.KojIzv = "PreglAkt"
        frm.Show()
        PoslForm = frm

    End Sub

    Private Shared Sub KontrIzvArtKafana(ByVal AktMoznost As String)
        Dim frm = New PodgAktivnosti(AktMoznost)
        frm.MdiParent = oForm
        frm.KojIzv = "KontrIzv"
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub ORCpoDok(ByVal AktMoznost As String)
        Dim frm = New PodgORCPoDok(AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub BlanPopLista(ByVal AktMoznost As String)
        Dim frm = New PodgBlanPopLista(AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub PrCeniPoGorgEd(ByVal AktMoznost As String)
        Dim frm = New PodgCeniPoGOE(AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub NarackaScanPal(ByVal AktMoznost As String)
        Dim frm = New PodgNarackaScanPal(AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm

    End Sub

    ''' <summary>
    ''' PodgAnalNaracki gets KojIzv "AN" here and "PR" in PreglIspecNarac.
    ''' </summary>
    Private Shared Sub AnalNaracki(ByVal AktMoznost As String)
        Dim frm = New PodgAnalNaracki(AktMoznost)
        frm.MdiParent = oForm
        frm.KojIzv = "AN"
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub PreglIspecNarac(ByVal AktMoznost As String)
        Dim frm = New PodgAnalNaracki(AktMoznost)
        frm.MdiParent = oForm
        frm.KojIzv = "PR"
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub PecVirman(ByVal AktMoznost As String)
        Dim frm = New PodgVirman(AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub SporedbaFixCeni(ByVal AktMoznost As String)
        Dim frm = New PodgSporedba(AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub PromenaFixCeni(ByVal AktMoznost As String)
        Dim frm = New PodgPregFixceni(AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub IzvGotovina(ByVal AktMoznost As String)
        Dim frm = New PodgGotovina(AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub PreglLog(ByVal AktMoznost As String)
        Dim frm = New PodgPregledLog(AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' The launcher named PodgNarac opens PodgKomercijalisti. It does not create an instance of a
    ''' class with its own name.
    ''' </summary>
    Private Shared Sub PodgNarac(ByVal AktMoznost As String)
        Dim frm = New PodgKomercijalisti(AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm

    End Sub

    Private Shared Sub PecKomp(ByVal AktMoznost As String)
        Dim frm = New PodgPecKomp(AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub AnalKompenz(ByVal AktMoznost As String)
        Dim frm = New PodgAnalKompenz(AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' SostavuvKomp, Gknal and AvtKont continue the Baza/Mask pairing with BazaKomp, BazaGKNal and
    ''' BazaAvtKont.
    ''' </summary>
    Private Shared Sub SostavuvKomp(ByVal AktMoznost As String)
        Dim Baza As New BazaKomp
        Dim frm = New MaskKomp(Baza, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub Gknal(ByVal AktMoznost As String)
        Dim Baza As New BazaGKNal
        Dim frm = New MaskGKNal(Baza, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub AvtKont(ByVal AktMoznost As String)
        Dim Baza As New BazaAvtKont
        Dim frm = New MaskAvtKont(Baza, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub PreglNalog(ByVal AktMoznost As String)
        Dim frm = New PodgPreglNalog(AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' AnalSint "A" here and "S" in KartSint choose between the two variants of PodgKartAnal. These
    ''' are the only launchers in this file that set AnalSint.
    ''' </summary>
    Private Shared Sub KartAnal(ByVal AktMoznost As String)
        Dim frm = New PodgKartAnal(AktMoznost)
        frm.MdiParent = oForm
        frm.AnalSint = "A"
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub KartSint(ByVal AktMoznost As String)
        Dim frm = New PodgKartAnal(AktMoznost)
        frm.MdiParent = oForm
        frm.AnalSint = "S"
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub BrutoBilans(ByVal AktMoznost As String)
        Dim frm = New PodgBrutoBilans(AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub PreglNalozi(ByVal AktMoznost As String)
        Dim frm = New PodgPreglNalozi(AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' KojIzv is set to the empty string explicitly. VB's = treats "" and Nothing as equal, but
    ''' String methods such as Length work on "" and fail on Nothing.
    ''' </summary>
    Private Shared Sub PreglOrc(ByVal AktMoznost As String)
        Dim frm = New PodgPreglOrc(AktMoznost)
        frm.MdiParent = oForm
        frm.KojIzv = ""
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' PodgRabNalog has three modes set here: "RN" in this launcher, "KL" in PecKontrList and
    ''' "ETIK" in PecEtikPoKontrList.
    ''' </summary>
    Private Shared Sub Pecrabnal(ByVal AktMoznost As String)
        Dim frm = New PodgRabNalog(AktMoznost)
        frm.MdiParent = oForm
        frm.KojIzv = "RN"
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub PecKontrList(ByVal AktMoznost As String)
        Dim frm = New PodgRabNalog(AktMoznost)
        frm.MdiParent = oForm
        frm.KojIzv = "KL"
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub PecEtikPoKontrList(ByVal AktMoznost As String)
        Dim frm = New PodgRabNalog(AktMoznost)
        frm.MdiParent = oForm
        frm.KojIzv = "ETIK"
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' ObrFinVoGstav receives AktMoznost only and is shown like the other Obr forms, with no mode
    ''' property.
    ''' </summary>
    Private Shared Sub FinVoGStav(ByVal AktMoznost As String)
        Dim frm = New ObrFinVoGstav(AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub KonfCeni(ByVal AktMoznost As String)
        Dim Baza As New BazaKonfCeni
        Dim frm = New MaskKonfCeni(Baza, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' Pairs BazaIzmLogo with MaskIzmLogo, so the menu name differs from the class names.
    ''' </summary>
    Private Shared Sub PromLogo(ByVal AktMoznost As String)
        Dim Baza As New BazaIzmLogo
        Dim frm = New MaskIzmLogo(Baza, AktMoznost)
        frm.MdiParent = oForm
        frm.Show()
        PoslForm = frm

    End Sub

    ''' <summary>
    ''' PodgAnalProd covers three entries by KojIzv: "AP" here, "ABC" from ABCLager and "MPPM" from
    ''' MesProdProsMarza.
    ''' </summary>
    Private Shared Sub AnalProd(ByVal AktMoznost As String)
        Dim frm = New PodgAnalProd(AktMoznost)
        frm.MdiParent = oForm
        frm.KojIzv = "AP"
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub ABCLager(ByVal AktMoznost As String)
        Dim frm = New PodgAnalProd(AktMoznost)
        frm.MdiParent = oForm
        frm.KojIzv = "ABC"
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub MesProdProsMarza(ByVal AktMoznost As String)
        Dim frm = New PodgAnalProd(AktMoznost)
        frm.MdiParent = oForm
        frm.KojIzv = "MPPM"
        frm.Show()
        PoslForm = frm
    End Sub
    ''' <summary>
    ''' PodgAnalRabNal reads its mode from KojRep, not KojIzv. The values set in this file are "A"
    ''' here, "Fisc" in PrFiscProm and "PRepro" in PotrRepro.
    ''' </summary>
    Private Shared Sub AnalRabNal(ByVal AktMoznost As String)
        Dim frm = New PodgAnalRabNal(AktMoznost)
        frm.MdiParent = oForm
        frm.KojRep = "A"
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' PodgPvoPoRabNal gets KojIzv "PotrNorm" here and "TekPvo" in PvoVoTek.
    ''' </summary>
    Private Shared Sub PotrPoNorm(ByVal AktMoznost As String)
        Dim frm = New PodgPvoPoRabNal(AktMoznost)
        frm.MdiParent = oForm
        frm.KojIzv = "PotrNorm"
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub PvoVoTek(ByVal AktMoznost As String)
        Dim frm = New PodgPvoPoRabNal(AktMoznost)
        frm.MdiParent = oForm
        frm.KojIzv = "TekPvo"
        frm.Show()
        PoslForm = frm
    End Sub

    Private Shared Sub PrFiscProm(ByVal AktMoznost As String)
        Dim frm = New PodgAnalRabNal(AktMoznost)
        frm.MdiParent = oForm
        frm.KojRep = "Fisc"
        frm.Show()
        PoslForm = frm
    End Sub

    ''' <summary>
    ''' Third PodgAnalRabNal entry. As in the other two, KojRep is set after MdiParent and before
    ''' Show.
    ''' </summary>
    Private Shared Sub PotrRepro(ByVal AktMoznost As String)
        Dim frm = New PodgAnalRabNal(AktMoznost)
        frm.MdiParent = oForm
        frm.KojRep = "PRepro"
        frm.Show()
        PoslForm = frm
    End Sub

End Class
