' Fills the current document's line items from outside sources and then prices them. The sources
' are a handheld scanner (either through a picked or typed stored order, or read directly), a
' generic import file, the realized quantities of an existing order, and an optimal-stock
' proposal. Each path first refuses when MojDokr.SostObj is DefiniranOdBaza or Nedefiniran. It
' then loads items into MojDokr and MatStavki and runs at most one step from a chain of ElseIf
' pricing rules. Next it calls MatStavki.StavkiOdPocetok and, for a DefiniranNov document, reloads
' the grid from MojDokr. Last, it applies FiksniCeniResi when ForsBTekC is "D" and
' TekOpcijaFixCena is above zero, so that forced price always comes after the chain.
Option Strict Off
Option Explicit On 
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms

Partial Public Class MaskDokr
    Inherits MaskOpst

    ''' <summary>
    ''' Public entry that mirrors the scanner button: it does nothing unless cmdScanpal is enabled,
    ''' visible and placed on a parent, and it is blocked for the IzlFriFix mask.
    ''' </summary>
    Public Sub PrevzOdScanpalAct()
        If cmdScanpal.Enabled = False Then Exit Sub
        If cmdScanpal.Visible = False Then Exit Sub
        If cmdScanpal.Parent Is Nothing Then Exit Sub
        If bTipMaska = TipoviMaskaDokr.IzlFriFix Then Exit Sub

        ' Moving focus to the button first lets the previously focused control finish its
        ' Leave/Validating handling before the items are replaced.
        Me.ActiveControl = cmdScanpal
        PrevzOdScanpal()
    End Sub

    ''' <summary>
    ''' Reads items straight from the scanner through ObrDokOdScanpal.PrevzGeneralno, with no stored
    ''' order chosen; when that returns False the document and grid are left untouched. The same Kol
    ''' array is handed to both the grid and the document.
    ''' </summary>
    Private Sub PrevzVoZivoOdScanpal()
        Dim Kol() As Stavr

        If ObrDokOdScanpal.PrevzGeneralno(Kol) Then
            MatStavki.SitePodatMatStavki(Kol)
            MojDokr.Stavki = Kol
            ' Only the first matching branch of this chain runs. Predicted prices win here;
            ' afterwards, group prices are added only when PredvidenaCenaM is 0 and CenaGrupaPredl
            ' is "D", keyed by Sifra_prim for Sifra_Za "3" and by Sifra_oe otherwise.
            If MatStavki.PredvidenaCena > 0 OrElse MatStavki.PredvidenaCenaM > 0 Then
                MatStavki.SrediPredvCeni()
                If MatStavki.PredvidenaCenaM = 0 AndAlso CenaGrupaPredl = "D" Then
                    If MojDokr.Sifra_Za = "3" Then
                        MatStavki.SrediFixCeniTX(MojDokr.Sifra_prim, True)
                    Else
                        MatStavki.SrediFixCeniTX(MojDokr.Sifra_oe, True)
                    End If
                End If
            ElseIf MatStavki.TrebaPredlNab(MojDokr) AndAlso MatStavki.TrebaPredlCistoPoGrupaOe(MojDokr) Then
                MatStavki.SrediFixCeniTX(MojDokr.Sifra_oe, False)
            ElseIf MojDokr.Sifra_Za = "1" AndAlso TekParam.CeniFixKolku > 0 Then
                MatStavki.StaviFixCenOdKataTekOpc()
            ElseIf MojDokr.Sifra_Za = "3" AndAlso MaskDokrStavki.TrebaPredlSpecDok(MojDokr) OrElse _
             (MatStavki.TrebaPredlNab(MojDokr) AndAlso TekParam.TxOrgOsnProdC <> "") Then
                ' AndAlso binds tighter than OrElse, so this runs for (Sifra_Za "3" with
                ' TrebaPredlSpecDok) or for (TrebaPredlNab with a non-empty TxOrgOsnProdC).
                MatStavki.SrediFixCeniTX("", False)
            ElseIf MojDokr.Sifra_Za = "3" AndAlso TekParam.PrevzFixcMal > 0 Then
                ' After catalog fixed prices are set from PrevzFixcMal, both tax checkboxes are
                ' forced on.
                MatStavki.StaviFixCenOdKata(TekParam.PrevzFixcMal)
                chkSoDanok.Checked = True
                chkMagSoDanok.Checked = True
            End If
            ' This check sits outside the chain above, so for Sifra_Za "2" catalog purchase prices
            ' are written even if a chain branch already priced the items. It is triggered by
            ' either PredlNabCVlez or the scan_vlez_poslnab parameter.
            If MojDokr.Sifra_Za = "2" Then
                If TekParam.PredlNabCVlez = "D" OrElse TekParam.ZemiStr("scan_vlez_poslnab") = "D" Then
                    MatStavki.StaviNabCenOdKata()
                    chkSoDanok.Checked = True
                    chkMagSoDanok.Checked = True
                End If
            End If
            'ova za da nema opr fokusiranje
            MatStavki.SrediUslKomercVidiRabat()

            ' The grid is rewound and the document reassigned to the form before the grid is
            ' reloaded from the object for new documents.
            MatStavki.StavkiOdPocetok()
            Me.CistoMojDokrDodeli("D")
            If MojDokr.SostObj = SostDataObj.DefiniranNov Then MatStavki.ZemiStavkiOdObj(MojDokr)

            ' The forced fixed price runs last, so it overrides whatever the pricing chain set.
            If TekParam.ForsBTekC = "D" Then
                If TekOpcijaFixCena > 0 Then
                    Me.FiksniCeniResi(TekOpcijaFixCena)
                End If
            End If

            AktivenGoren()
        End If
    End Sub

    ''' <summary>
    ''' Puts focus back on txtIdentif_br and falls back to txtDatum_dok if that assignment throws; a
    ''' failure of the fallback is swallowed, so focus may stay where it was.
    ''' </summary>
    Private Sub AktivenGoren()
        'fix za scanpalOdgovor kad so odgovorena barkoda
        'fokusot se vraka nazad na prvata kontrola 
        Try
            Me.ActiveControl = txtIdentif_br
        Catch ex As Exception
            Try
                Me.ActiveControl = txtDatum_dok
            Catch ex2 As Exception

            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Three modes are chosen by parameters: with scan_dokbr "D" a PickListNar dialog supplies the
    ''' order; otherwise with scanpal_dir "D" it reads the scanner directly and returns; otherwise
    ''' the user types the unit and number.
    ''' </summary>
    Private Sub PrevzOdScanpal()
        If MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
            Msg.Por("prevznovdok") : Exit Sub
        ElseIf MojDokr.SostObj = SostDataObj.Nedefiniran Then
            Msg.Por("zapnovdok") : Exit Sub
        End If

        Dim BrojOrg, BrojDok As String
        Dim Greska As Greski
        Dim StNarObj As BazaNaracki
        Dim TipStarDok As String
        Dim vbOdbrNar As Boolean = False
        Dim vcBrojNar, vcSifraNar, vcSifraOe As String
        Dim k As Boolean

        ' scan_dokbr is tested first, so when both parameters are "D" the direct scanner read
        ' never runs.
        If TekParam.ZemiStr("scan_dokbr") = "D" Then
            Dim Picky As New PickListNar("951") 'partner-dobav.
            Picky.SrediGrid(200, 100, 800, 400)
            Picky.ShowDialog()
            vcSifraOe = Picky.OdbrSifraOe
            vcSifraNar = Picky.OdbrSifraNar
            vcBrojNar = Picky.OdbrBrojNar
            ' When no order number comes back from the dialog, vbOdbrNar stays False and control
            ' falls through to the manual-entry rules below.
            If vcBrojNar <> "" Then vbOdbrNar = True
            Picky.Close()
            Picky.Dispose()
        ElseIf TekParam.ZemiStr("scanpal_dir") = "D" Then
            Me.PrevzVoZivoOdScanpal()
            Exit Sub
        End If

        ' Without a picked order, only Sifra_Za "2" documents may continue to manual entry; the
        ' others stop with "dokpriem".
        If Not vbOdbrNar AndAlso MojDokr.Sifra_Za <> "2" Then
            Msg.Por("dokpriem") : Exit Sub
        End If

        ' "951" is the document type for manual entry; a picked order replaces it with its own
        ' vcSifraNar, together with its unit and number.
        TipStarDok = "951"
        If vbOdbrNar Then
            BrojOrg = vcSifraOe : TipStarDok = vcSifraNar : BrojDok = vcBrojNar
        ElseIf Not Izbor.Opcii("prevz-scanpal", _
            "org-ed", BrojOrg, "OrgEd", 3, _
            "broj-dok", BrojDok, 6) Then
            Msg.Por("neizbra") : Exit Sub
        End If
        ' TxtVoInt must give a positive number for both values, so a unit "0" or a document number
        ' "-5" is refused with its own message.
        If Konv.TxtVoInt(BrojOrg) <= 0 Then
            Msg.Por("neisporged") : Exit Sub
        ElseIf Konv.TxtVoInt(BrojDok) <= 0 Then
            Msg.Por("neispdokbr") : Exit Sub
        End If

        StNarObj = New BazaNaracki()
        BrojOrg = BrojOrg.Trim() : BrojDok = BrojDok.Trim()
        ' Trimmed values load an existing order only; if it is not found, the message shows the
        ' formatted unit/type/number and nothing is copied.
        If Not StNarObj.Podigni(BrojOrg, TipStarDok, BrojDok, _
               PodigniOpcii.Postoecki, Greska) Then
            Msg.Por("doknepost", UnvFormat.OeDokBroj(BrojOrg, TipStarDok, BrojDok))
            Exit Sub
        End If

        ' k becomes True when the order's Sifra_Nar is one entry of the comma list TipNarPrevzUsl.
        ' For example, "951,960" with Sifra_Nar "960" gives True. The list is not trimmed, so
        ' "951, 960" would not match "960".
        k = False
        If TipNarPrevzUsl <> "" Then
            Dim lista() As String = TipNarPrevzUsl.Split(CChar(","))
            If Array.IndexOf(lista, StNarObj.Sifra_Nar) >= 0 Then k = True
        End If

        MojDokr.KopirajOdDrugNar(StNarObj, True, True, _
                                 False, False, False, k, True, True, False, StNarObj.NacinZatv, False, False, TipNarBO, wTipNPrevzKolTrans)
        'once site podatoci da se stau vredn prevzemeni
        If MatStavki.TrebaPredlNab(MojDokr) Then
            ' Both branches do the same thing: catalog purchase prices with tax boxes on, either
            ' when TrebaPredlNab holds or for a Sifra_Za "2" document with PredlNabCVlez "D".
            MatStavki.StaviNabCenOdKata()
            chkSoDanok.Checked = True
            chkMagSoDanok.Checked = True
        ElseIf TekParam.PredlNabCVlez = "D" AndAlso MojDokr.Sifra_Za = "2" Then
            MatStavki.StaviNabCenOdKata()
            chkSoDanok.Checked = True
            chkMagSoDanok.Checked = True
        End If

        ' Unlike the direct scanner path, predicted prices come last here, so group or special
        ' fixed prices take precedence over them, and there is no CenaGrupaPredl step.
        If MatStavki.TrebaPredlNab(MojDokr) AndAlso MatStavki.TrebaPredlCistoPoGrupaOe(MojDokr) Then
            MatStavki.SrediFixCeniTX(MojDokr.Sifra_oe, False)
        ElseIf (MojDokr.Sifra_Za = "3" AndAlso MaskDokrStavki.TrebaPredlSpecDok(MojDokr)) OrElse (MatStavki.TrebaPredlNab(MojDokr) AndAlso TekParam.TxOrgOsnProdC <> "") Then
            MatStavki.SrediFixCeniTX("", False)
        ElseIf MatStavki.PredvidenaCena > 0 OrElse MatStavki.PredvidenaCenaM > 0 Then
            MatStavki.SrediPredvCeni()
        End If

        MatStavki.StavkiOdPocetok()
        Me.CistoMojDokrDodeli("D")
        'pateche gore pri definirnov i koga nema pred toa org promena
        If MojDokr.SostObj = SostDataObj.DefiniranNov Then MatStavki.ZemiStavkiOdObj(MojDokr)

        If TekParam.ForsBTekC = "D" Then
            If TekOpcijaFixCena > 0 Then
                Me.FiksniCeniResi(TekOpcijaFixCena)
            End If
        End If

        AktivenGoren()
    End Sub

    Private Sub cmdImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImport.Click
        Me.CistoImport()
    End Sub

    ''' <summary>
    ''' Reads a file in the "nargen" format into a DataSet, converts its first table into order
    ''' items, wraps them in a temporary order, and copies that into the document. Any step
    ''' returning False aborts before MojDokr is changed.
    ''' </summary>
    Private Sub CistoImport()
        If MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
            Msg.Por("prevznovdok") : Exit Sub
        ElseIf MojDokr.SostObj = SostDataObj.Nedefiniran Then
            Msg.Por("zapnovdok") : Exit Sub
        End If

        Dim ImpKolic() As StaNaracki
        Dim ds As DataSet
        Dim NacinZatv1, DanDokCena As String

        Dim Format As String = "nargen"
        'ako saka importot
        If Not ObrImportGen.ImpNar(Format, ds) Then Exit Sub

        'ova za da moze da gi sredi site kolicini
        NacinZatv1 = "D" : DanDokCena = "D"
        Dim NarTmp As New BazaNaracki() : NarTmp.Sifra_Nar = "1239" 'da NE zema fiskalizacija, pa vo masak kontr.

        ' For a document whose VlIzl is "V", the temporary order gets DanDokCena "N" and
        ' DanMagCena "D". Otherwise both strings stay "D" and the temporary order's flags are left
        ' as created.
        If MojDokr.VlIzl = "V" Then
            NacinZatv1 = "N" : DanDokCena = "D"
            NarTmp.DanDokCena = NacinZatv1 : NarTmp.DanMagCena = DanDokCena
        End If

        ' Only ds.Tables(0) is converted; the resulting items arrive in ImpKolic and become the
        ' temporary order's Stavki.
        If Not UnvNarForm.FormNarStavki(MojDokr.Sifra_oe, _
          ds.Tables(0), NacinZatv1, DanDokCena, False, ImpKolic, Nothing) Then
            Exit Sub
        End If

        NarTmp.Stavki = ImpKolic
        MojDokr.KopirajOdDrugNar(NarTmp, True, False, False, False, True, True, False, True, True, "", False, False, "", "")

        ' For Sifra_Za "2" with both margin-column settings "D", current prices with margin are
        ' taken instead of predicted prices.
        If MojDokr.Sifra_Za = "2" AndAlso PrikKolonaMarza = "D" AndAlso SysKolonaMarza = "D" Then
            MatStavki.ZemiTekCenaPrikMarza()
        ElseIf MatStavki.PredvidenaCena > 0 OrElse MatStavki.PredvidenaCenaM > 0 Then
            MatStavki.SrediPredvCeni()
        End If

        MatStavki.StavkiOdPocetok()
        ' This path reassigns through MojDokr_DodeliOdObj rather than CistoMojDokrDodeli, which
        ' the other transfers use.
        Me.MojDokr_DodeliOdObj()
        If MojDokr.SostObj = SostDataObj.DefiniranNov Then MatStavki.ZemiStavkiOdObj(MojDokr)

        If TekParam.ForsBTekC = "D" Then
            If TekOpcijaFixCena > 0 Then
                Me.FiksniCeniResi(TekOpcijaFixCena)
            End If
        End If

        ' The tax checkbox follows the copied document: DanDokCena "N" clears it and any other
        ' value, including empty, sets it. chkMagSoDanok is not touched here.
        If MojDokr.DanDokCena = "N" Then
            chkSoDanok.Checked = False
        Else
            chkSoDanok.Checked = True
        End If
        Me.ActiveControl = txtIdentif_br
    End Sub


    Private Sub cmdPrevz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevz.Click
        PrevzOdDok(False)
    End Sub

    Private Sub cmdOdProfra_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOdProfra.Click
        PrevzOdProfra()
    End Sub

    ''' <summary>
    ''' These three buttons share PrevzPoDat and differ only in its two Boolean arguments.
    ''' </summary>
    Private Sub cmdPoDat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPoDat.Click
        PrevzPoDat(True, False)
    End Sub

    Private Sub cmdPoDatNar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPoDatNar.Click
        PrevzPoDat(False, False)
    End Sub

    Private Sub cmdPoDatDrugaBaza_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPoDatDrugaBaza.Click
        PrevzPoDat(True, True)
    End Sub

    Private Sub cmdAmbal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAmbal.Click
        MatStavki.CistoAmb()
    End Sub

    Private Sub cmdRealNar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRealNar.Click
        PrevzOdRealNarAct()
    End Sub

    ''' <summary>
    ''' Proposes items from optimal stock for the recipient. It needs Sifra_prim to be filled and
    ''' refuses when the grid already holds at least one article, so it never merges with existing
    ''' rows.
    ''' </summary>
    Public Sub PredlOptZal()
        If MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
            Msg.Por("neprevznovdok") : Exit Sub
        ElseIf MojDokr.SostObj = SostDataObj.Nedefiniran Then
            Msg.Por("prvozapnovdok") : Exit Sub
        End If

        If MojDokr.Sifra_prim = "" Then
            Msg.Por("prvovnprorged")
            txtSifra_prim.Focus() : Exit Sub
        End If
        If MatStavki.ImaBaremEdenArtikl() Then
            Msg.Por("dokimaart") : Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor
        Dim Kol() As Stavr
        MatStavki.ZemiPoOptZal(Kol)
        MatStavki.SitePodatMatStavki(Kol)
        Me.Cursor = Cursors.Default
        MojDokr.Stavki = Kol

        ' A special discount for Sifra_Za "3" is applied before the price chain, and only when
        ' GledajPopustMar is "D".
        If MojDokr.Sifra_Za = "3" AndAlso MojDokr.PrimaSpecPopust > 0 Then
            If GledajPopustMar = "D" Then MatStavki.SrediSpecCeni(MojDokr.PrimaSpecPopust)
        End If
        ' Chain order: predicted prices, then special-document fixed prices, then catalog fixed
        ' prices from PrevzFixcMal (with both tax boxes forced on); at most one runs.
        If MatStavki.PredvidenaCena > 0 OrElse MatStavki.PredvidenaCenaM > 0 Then
            MatStavki.SrediPredvCeni()

        ElseIf MojDokr.Sifra_Za = "3" AndAlso MaskDokrStavki.TrebaPredlSpecDok(MojDokr) Then
            MatStavki.SrediFixCeniTX("", False)

        ElseIf MojDokr.Sifra_Za = "3" AndAlso TekParam.PrevzFixcMal > 0 Then
            MatStavki.StaviFixCenOdKata(TekParam.PrevzFixcMal)
            chkSoDanok.Checked = True
            chkMagSoDanok.Checked = True
        End If

        MatStavki.StavkiOdPocetok()
        If MojDokr.SostObj = SostDataObj.DefiniranNov Then MatStavki.ZemiStavkiOdObj(MojDokr)


        If TekParam.ForsBTekC = "D" Then
            If TekOpcijaFixCena > 0 Then
                Me.FiksniCeniResi(TekOpcijaFixCena)
            End If
        End If

        Me.ActiveControl = txtDatum_dok
    End Sub

    ''' <summary>
    ''' Same guards as the scanner entry, but it blocks the FixDrgFri mask and also stops with
    ''' "prvozapnovdok" when bDozvoliFunk is False.
    ''' </summary>
    Public Sub PrevzOdProfraAct()
        If cmdOdProfra.Enabled = False Then Exit Sub
        If cmdOdProfra.Visible = False Then Exit Sub
        If cmdOdProfra.Parent Is Nothing Then Exit Sub
        If bTipMaska = TipoviMaskaDokr.FixDrgFri Then Exit Sub
        If Not bDozvoliFunk Then Msg.Por("prvozapnovdok") : Exit Sub

        Me.ActiveControl = cmdOdProfra
        PrevzOdProfra()
    End Sub

    Public Sub PrevzOdRealNarAct()
        If cmdRealNar.Enabled = False Then Exit Sub
        If cmdRealNar.Visible = False Then Exit Sub
        If cmdRealNar.Parent Is Nothing Then Exit Sub
        If bTipMaska = TipoviMaskaDokr.FixDrgFri Then Exit Sub
        If Not bDozvoliFunk Then Msg.Por("prvozapnovdok") : Exit Sub

        Me.ActiveControl = cmdRealNar
        PrevzOdRealNar()
    End Sub

    ''' <summary>
    ''' Loads an existing order chosen by unit, type and number, replaces its quantities with the
    ''' realized ones, and copies it into the document with one of two flag sets. It then prices and
    ''' discounts the items.
    ''' </summary>
    Private Sub PrevzOdRealNar()
        If MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
            Msg.Por("prevznovdok") : Exit Sub
        ElseIf MojDokr.SostObj = SostDataObj.Nedefiniran Then
            Msg.Por("prvozapnovdok") : Exit Sub
        End If

        Dim Greska, Greska2 As Greski
        Dim StNarObj As BazaNaracki
        Dim ImaFix As Boolean
        Dim BrojOrg, TipStarDok, BrDokot As String
        Dim acArtKolic() As ArtKolic
        Dim Prepr As BazaKomint

        ' The dialog fields are prefilled with the document's own unit and the prof_prevz_dok
        ' parameter as the order type.
        BrojOrg = MojDokr.Sifra_oe : TipStarDok = TekParam.ZemiStr("prof_prevz_dok")
        If Not Izbor.Opcii("prevz-dok", _
            "OrgEd", BrojOrg, "OrgEd", 3, _
            "tipdok", TipStarDok, "TipNarac", 3, _
            "prevz-dok-broj", BrDokot, 8) Then
            Msg.Por("neizbra") : Exit Sub
        End If

        StNarObj = New BazaNaracki()
        BrojOrg = BrojOrg.Trim() : TipStarDok = TipStarDok.Trim() : BrDokot = BrDokot.Trim()
        If Not StNarObj.Podigni(BrojOrg, TipStarDok, BrDokot, _
              PodigniOpcii.Postoecki, Greska) Then
            Msg.Por("profaktnarnepostoi", UnvFormat.OeDokBroj(BrojOrg, TipStarDok, BrDokot))
            Exit Sub
        End If

        ' When realized quantities are found, PopolniStarNar rewrites the loaded order's
        ' quantities; otherwise the order keeps its own quantities.
        If UnvNarVoDokr.DajRealizNarPoDokr(StNarObj.Sifra_oe, _
            StNarObj.Sifra_Nar, StNarObj.Broj_Nar, acArtKolic) Then
            Call PopolniStarNar(StNarObj, acArtKolic)
        End If

        Dim FolderMagacin As String
        Dim SistNalozuv, bTipNar As Boolean
        Dim bPrevzNaMagacin As Boolean = False
        Dim FixCVon As Boolean
        bTipNar = False
        ' bTipNar is True only when PakuvOpc is "K".
        If PakuvOpc = "K" Then bTipNar = True

        FixCVon = False
        FolderMagacin = "N"
        SistNalozuv = False

        Dim lista() As String
        Dim KopiraKomint As Boolean
        Dim ImaMarzaIs As Boolean
        Dim i As Integer
        If TipNarPrevzUsl <> "" Then
            lista = TipNarPrevzUsl.Split(CChar(","))
            If Array.IndexOf(lista, StNarObj.Sifra_Nar) >= 0 Then ImaFix = True
        End If

        ' za domasen magacin na fixen ili za izlfri
        If bTipMaska = TipoviMaskaDokr.IzlFriFix OrElse NarPrevzRokUces = "D" Then
            ' For the IzlFriFix mask or NarPrevzRokUces "D", the order is copied without any
            ' pricing chain, so FixCVon stays False and the tax boxes are later taken from the
            ' order.
            KopiraKomint = False : ImaMarzaIs = True

            MojDokr.KopirajOdDrugNar(StNarObj, True, True, _
                                    True, False, False, ImaFix, False, True, ImaMarzaIs, FolderMagacin, _
                                    bTipNar, True, TipNarBO, wTipNPrevzKolTrans)
        Else
            ' bPrevzNaMagacin turns on for the MZT special mask or for RabatOdPodgr "D";
            ' KopiraKomint turns on for FaktSamoPoNar "D" or SistemNarNalozuv "D".
            If TekParam.PosebniMaski = PosebniMaskiMozni.MZT Then bPrevzNaMagacin = True
            If RabatOdPodgr = "D" Then bPrevzNaMagacin = True
            KopiraKomint = False
            If FaktSamoPoNar = "D" Then KopiraKomint = True
            If TekParam.SistemNarNalozuv = "D" Then KopiraKomint = True

            ImaFix = False
            If TipNarPrevzUsl <> "" Then
                lista = TipNarPrevzUsl.Split(CChar(","))
                If Array.IndexOf(lista, StNarObj.Sifra_Nar) >= 0 Then ImaFix = True
            End If

            MojDokr.KopirajOdDrugNar(StNarObj, True, True, _
                                      False, False, False, ImaFix, False, True, bPrevzNaMagacin, FolderMagacin, _
                                      bTipNar, KopiraKomint, TipNarBO, wTipNPrevzKolTrans)

            ' For the MZT mask every copied item gets the fixed values 18 for STPOsn and
            ' STPOsnPren and "1" for STPTar.
            If TekParam.PosebniMaski = PosebniMaskiMozni.MZT Then
                For i = 0 To MojDokr.Stavki.Length - 1
                    MojDokr.Stavki(i).STPOsn = 18
                    MojDokr.Stavki(i).STPOsnPren = 18
                    MojDokr.Stavki(i).STPTar = "1"
                Next
            End If
            'ova da ima od postoecki nar predvidena cena, prevzemena
            If MatStavki.PredvidenaCena > 0 OrElse MatStavki.PredvidenaCenaM > 0 Then
                ' FixCVon records that a pricing branch ran, which suppresses the order-based tax
                ' checkbox step below.
                MatStavki.SrediPredvCeni()
                FixCVon = True

                ' Copies prices into warehouse prices only when PredvidenaCena is exactly one
                ' above CeniFixKolku, PredvidenaCenaM is 0 and nar_prevz_pren_magc is "D". For
                ' example, CeniFixKolku 3 needs PredvidenaCena 4.
                If MatStavki.PredvidenaCena = TekParam.CeniFixKolku + 1 AndAlso MatStavki.PredvidenaCenaM = 0 AndAlso TekParam.ZemiStr("nar_prevz_pren_magc") = "D" Then
                    MatStavki.StaviCeniVoMagCeni()
                End If
            ElseIf MatStavki.TrebaPredlNab(MojDokr) AndAlso MatStavki.TrebaPredlCistoPoGrupaOe(MojDokr) Then
                MatStavki.SrediFixCeniTX(MojDokr.Sifra_oe, False)
                FixCVon = True
            ElseIf MojDokr.Sifra_Za = "3" AndAlso MaskDokrStavki.TrebaPredlSpecDok(MojDokr) OrElse _
              (MatStavki.TrebaPredlNab(MojDokr) AndAlso TekParam.TxOrgOsnProdC <> "") Then
                MatStavki.SrediFixCeniTX("", False)
                FixCVon = True
            ElseIf MojDokr.Sifra_Za = "3" AndAlso TekParam.PrevzFixcMal > 0 Then
                MatStavki.StaviFixCenOdKata(TekParam.PrevzFixcMal)
                chkSoDanok.Checked = True
                chkMagSoDanok.Checked = True
                FixCVon = True
            ElseIf CenaGrupaPredl = "D" Then
                If MojDokr.Sifra_Za = "3" Then
                    MatStavki.SrediFixCeniTX(MojDokr.Sifra_prim, True)
                Else
                    MatStavki.SrediFixCeniTX(MojDokr.Sifra_oe, True)
                End If
                FixCVon = True
            End If
        End If

        MatStavki.StavkiOdPocetok()
        Me.MojDokr.DenesenDatumStavi()

        ' The document is reassigned with "N" under NarPrevzRokUces and with "D" otherwise.
        If NarPrevzRokUces = "D" Then
            Me.CistoMojDokrDodeli("N")
        Else
            Me.CistoMojDokrDodeli("D")
        End If
        If Not FixCVon Then Me.VidiCheckSoDanokNar(StNarObj, MojDokr)
        ' FaktSamoPoNar is not local, so setting it here persists and makes KopiraKomint True on
        ' later transfers.
        If NarZabrCenaPrevz = "D" Then FaktSamoPoNar = "D"
        If MojDokr.SostObj = SostDataObj.DefiniranNov Then MatStavki.ZemiStavkiOdObj(MojDokr)

        If TekParam.ForsBTekC = "D" Then
            If TekOpcijaFixCena > 0 Then
                Me.FiksniCeniResi(TekOpcijaFixCena)
            End If
        End If

        Prepr = New BazaKomint()
        ' bForsUcesKom is updated only when the customer Sifra_Kup loads; otherwise it keeps its
        ' previous value.
        If Prepr.Podigni(MojDokr.Sifra_Kup, PodigniOpcii.Postoecki, Greska2) Then
            bForsUcesKom = Prepr.ForsUces
        End If


        ' With NarPrevzRokUces "D", discounts are only zeroed for excluded document types.
        ' Otherwise, on the Standarden mask for Sifra_Za "1", the discount becomes MojDokr.Uces
        ' (or 0 for excluded types) and special discounts apply for SpecRabatMod "D", "F" or "2".
        If NarPrevzRokUces = "D" Then
            If IsklRabatTipDok(MojDokr.Sifra_dok) Then
                MatStavki.PostaviRabat(0)
            End If
        Else
            'site ovie pravat tuka, a ostanatoto na krajot
            If bTipMaska = TipoviMaskaDokr.Standarden Then
                If RabatOdKom = "D" OrElse PredlOdNivo.IndexOf("R") >= 0 Then
                    If MojDokr.Sifra_Za = "1" AndAlso RabatOdPodgr <> "D" Then
                        If IsklRabatTipDok(MojDokr.Sifra_dok) Then
                            MatStavki.PostaviRabat(0)
                        Else
                            MatStavki.PostaviRabat(MojDokr.Uces)
                        End If
                    End If
                End If
                If MojDokr.Sifra_Za = "1" Then
                    If SpecRabatMod = "D" OrElse SpecRabatMod = "F" OrElse SpecRabatMod = "2" Then
                        MatStavki.SiteOdrSpecRabat(SpecRabatMod)
                    End If
                End If
            End If
        End If
        ' Subgroup discount limits are applied last in both branches, so they act on whatever
        ' discount was set above.
        If RabatOgrPodgrIma Then MatStavki.PostaviRabatPaziPodgr()

        Me.ActiveControl = txtDatum_dok
    End Sub

    ''' <summary>
    ''' Zeroes every item quantity, then for each realized article writes its quantity into the
    ''' first item with the same article code. For example, items A(5), B(3), A(2) with realized A=4
    ''' become A(4), B(0), A(0); if an article repeats in acArtKolic, its later quantity wins.
    ''' </summary>
    Private Sub PopolniStarNar(ByVal StarNar As BazaNaracki, ByVal acArtKolic() As ArtKolic)
        If StarNar.Stavki Is Nothing Then Exit Sub

        ' po default site KOLIC = 0
        Dim i, j, m, BrojArt As Integer
        Dim Art As String

        m = StarNar.Stavki.Length
        For i = 0 To m - 1
            StarNar.Stavki(i).STKolic = 0
        Next
        ' With no realized list, every quantity stays zero.
        If acArtKolic Is Nothing Then Exit Sub

        BrojArt = acArtKolic.Length
        For j = 0 To BrojArt - 1

            Art = acArtKolic(j).Sifra_Art
            For i = 0 To m - 1
                If StarNar.Stavki(i).STSifra_Art = Art Then
                    StarNar.Stavki(i).STKolic = acArtKolic(j).Kolic : Exit For
                End If
            Next

        Next
    End Sub

End Class
