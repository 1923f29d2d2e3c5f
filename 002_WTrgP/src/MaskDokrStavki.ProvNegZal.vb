' Adds price, quantity and validation helpers to the document item entry form. Tender prices are
' looked up and converted between net and gross with a tax percentage, based on the form's
' tender-net setting and its with-tax checkbox. Steel-item helpers use rtnZelez to convert between
' piece price, per-kilogram price, pieces and kilograms from the current row's text boxes.
' MapArtNapolni fills MapArtDok and MapArtIma from the document's existing items, and ProvNegZal
' reads them to net those quantities out before comparing against shown stock, so the map must be
' filled first. Other routines fill order links, control numbers, shop prices and reservation
' balances, and call stored procedures on the shared connection cn.
Imports WTrgP.Komponenti.Komponenti_1
Imports WTrgP.Komponenti.Komponenti_2
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Data.SqlClient

Partial Public Class MaskDokrStavki

#Region "Najdi Sifri za Tenderi"
  Private Sub AdjCenaTend1(ByVal selCmd As SqlCommand, ByRef Cena1 As Decimal)
    If Cena1 > 0 Then
      If bVoForma.CeniTendNeto = "D" Then
        If bVoForma.chkSoDanok.Checked = True Then
          Dim tmpProcOsn As Decimal
          tmpProcOsn = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
          Cena1 = Cena1 * (1 + tmpProcOsn / 100)
        End If
      Else 'CeniTendNeto="N"
        If bVoForma.chkSoDanok.Checked = False Then
          Dim tmpProcOsn As Decimal
          tmpProcOsn = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
          Cena1 = Cena1 / (1 + tmpProcOsn / 100)
        End If
      End If
    End If
  End Sub
  ''' <summary>
  ''' Replaces wCena with the tender price found for the article under the code from OdrSpcKom, on
  ''' the document date. wCena is left untouched when there is no code, when the returned Neto is
  ''' "N", or when the price is not positive. Net/gross conversion uses a fixed 18 percent, not a
  ''' parameter: 50 becomes 59, and 59 becomes 50.
  ''' </summary>
  Private Sub ProbajTendCenaAdh(ByVal wSifArt As String, ByRef wCena As Decimal)
    Dim wSpecTend As String
    wSpecTend = OdrSpcKom()
    If wSpecTend = "" Then
      Return
    End If
    Dim Cena As Decimal
    Dim Neto As String
    Cena = UnvMater.CenaTendNajdi(wSifArt, wSpecTend, bVoForma.MojDokr.Datum_dok, 0, False, Neto, "")
    If Neto <> "N" Then
      If Cena > 0 Then
        wCena = Cena
        If bVoForma.CeniTendNeto = "D" Then
          If bVoForma.chkSoDanok.Checked = True Then
            Dim tmpProcOsn As Decimal
            tmpProcOsn = 18
            wCena = wCena * (1 + tmpProcOsn / 100)
          End If
        Else 'CeniTendNeto="N"
          If bVoForma.chkSoDanok.Checked = False Then
            Dim tmpProcOsn As Decimal
            tmpProcOsn = 18
            wCena = wCena / (1 + tmpProcOsn / 100)
          End If
        End If
      End If
    End If
  End Sub
  ''' <summary>
  ''' Same tender lookup with the fixed code "900001", but the price is returned without net/gross
  ''' conversion. The result is 0 when Neto is "N" or the price is not positive.
  ''' </summary>
  Private Function ProbajSpecTendCena(ByVal wSifArt As String) As Decimal
    Dim Neto As String
    Dim wSpecOeTend As String
    wSpecOeTend = "900001"
    Dim Cena As Decimal
    Cena = UnvMater.CenaTendNajdi(wSifArt, wSpecOeTend, bVoForma.MojDokr.Datum_dok, 0, False, Neto, "")
    If Neto <> "N" Then
      If Cena > 0 Then
        Return Cena
      End If
    End If
    Return 0
  End Function
#End Region

  ''' <summary>
  ''' Runs only when ElegKonv is "D". Documents with VlIzl "V" may change both quantity and price in
  ''' the dialog; other documents may change only quantity.
  ''' </summary>
  Private Sub VidiElegKonv()
    If bVoForma.ElegKonv <> "D" Then Return
    Dim wKolicPole As Boolean
    Dim wCenaPole As Boolean
    If bVoForma.MojDokr.VlIzl = "V" Then
      wKolicPole = True
      wCenaPole = True
    Else
      wKolicPole = True
      wCenaPole = False
    End If
    Dim frm As New NorrelorElegKonv("qwe", wKolicPole, wCenaPole, txtImeArt.Text)

    ' The dialog is seeded with the row's current quantity and price, and its results are computed
    ' before it is shown. A value is written back only if the user chose one, the value is
    ' positive and that field is allowed; price uses bCenaFormat.
    With frm
      .txtOrigKolic.Text = txtKolic.Text
      .txtOrigCena.Text = txtCena.Text
      .OsveziRezultati()
      .ShowDialog()
      If .Izbra Then
        Dim NovaKol As Decimal
        Dim NovaCena As Decimal
        NovaKol = Konv.TxtVoDec(.lbltxtNovaKolic.Text)
        NovaCena = Konv.TxtVoDec(.lbltxtNovaCena.Text)
        If wKolicPole AndAlso NovaKol > 0 Then
          txtKolic.Text = NovaKol.ToString
        End If
        If wCenaPole AndAlso NovaCena > 0 Then txtCena.Text = NovaCena.ToString(bCenaFormat)
      End If
    End With
    frm.Dispose()

  End Sub

#Region "Posebna dali vo posebni grupi od tabela artikal"
  ''' <summary>
  ''' PosFraGrupa is a comma-separated list, so "A1,B2" gives "A1" and "B2". Rows 1 to BrojNaRedici
  ''' are scanned and blank article codes are skipped. A row counts only when NajdiPodgrZaArt sets
  ''' NemaArt, and the first matching subgroup ends the scan with True.
  ''' </summary>
  Public Function ImaVoPosFraGrupa() As Boolean
    Dim acPodgr() As String = bVoForma.PosFraGrupa.Split(",")
    With MojList
      For I As Int32 = 1 To MojList.BrojNaRedici
        Dim wSifArt As String = .Pole("sifra_art", I).Trim
        If wSifArt = "" Then Continue For
        Dim wPodgr As String
        Dim NemaArt As Boolean
        wPodgr = UnvMater.NajdiPodgrZaArt(wSifArt, NemaArt)
        If NemaArt = True Then
          If VoSpecijalnite(wPodgr, acPodgr) = True Then Return True
        End If
      Next
    End With
    Return False
  End Function
  Private Function VoSpecijalnite(ByVal wPodgr As String, ByVal acPodgr() As String) As Boolean
    For I As Int32 = 0 To acPodgr.Length - 1
      If wPodgr.IndexOf(acPodgr(I)) >= 0 Then
        If acPodgr(I) = "" Then Continue For
        Return True
      End If
    Next
    Return False
  End Function
#End Region

  ''' <summary>
  ''' True only when Rabati3 is "3" and either Sifra_Za is "1" or FixOrgPrima is non-empty.
  ''' </summary>
  Public Function RabatiPovekeIma() As Boolean
    With bVoForma.MojDokr
      If .Rabati3 <> "3" Then Return False
      If .Sifra_Za = "1" OrElse .FixOrgPrima <> "" Then
        Return True
      End If
      Return False
    End With
  End Function
  Public Function KolicRabatRasprDali() As Boolean
    If TekParam.KolicRabat_Raspr = "D" Then Return True Else Return False
  End Function

#Region "Narachuvanja"
  ''' <summary>
  ''' Works only in MZT mode. For each item, the order id is found from the document id, article and
  ''' quantity, then its two codes are written as "cNar2/cNar1" into STNarVrska. Items whose lookups
  ''' fail or give a non-positive id keep their previous link. When Stavki is Nothing, the upper
  ''' bound -1 makes the loop run zero times.
  ''' </summary>
  Public Sub PopolniNarVrski(ByVal MojDokr As BazaDokr)
    If TekParam.PosebniMaski <> PosebniMaskiMozni.MZT Then
      Return
    End If
    Dim I As Integer
    Dim iZavrsiNa As Integer
    If MojDokr.Stavki Is Nothing Then
      iZavrsiNa = -1
    Else
      iZavrsiNa = MojDokr.Stavki.GetUpperBound(0)
    End If
    Dim iNarId As Integer
    Dim cNar1 As String
    Dim cNar2 As String
    For I = 0 To iZavrsiNa
      With MojDokr.Stavki(I)
        If UnvNarVoDokr.DajNarIdPoDokr(MojDokr.DokrID, .STSifra_Art, .STKolic, iNarId) = False Then Continue For
        If iNarId <= 0 Then Continue For
        If UnvNarVoDokr.DajSifNarZaNarId(iNarId, "", cNar2, cNar1) = False Then Continue For
        .STNarVrska = cNar2.ToString & "/" & cNar1.ToString
      End With
    Next
  End Sub
  ''' <summary>
  ''' The order link is required only for document codes "8" and "9" in MZT mode.
  ''' </summary>
  Private Function TrebaNarVrska() As Boolean
    If TekParam.PosebniMaski <> PosebniMaskiMozni.MZT Then Return False
    If bVoForma.MojDokr.Sifra_dok = "8" OrElse bVoForma.MojDokr.Sifra_dok = "9" Then
      Return True
    End If
    Return False
  End Function
  ''' <summary>
  ''' Leave-validation for the order link field. An empty field, or a document that needs no link,
  ''' passes. For an unknown order, or an article with no or zero quantity on that order, the user
  ''' is asked. False is returned only when the user declines, which keeps focus in the field. The
  ''' quantity check converts the text returned by NajdiIdNar to an integer and uses it as the order
  ''' id.
  ''' </summary>
  Private Function txtNarVrska_Izlez() As Boolean
    If TrebaNarVrska() = False Then Return True
    Dim cSifNar As String
    cSifNar = txtNarVrska.Text.Trim
    If cSifNar = "" Then Return True
    Dim iNarId As Integer
    cSifNar = NajdiIdNar(cSifNar, iNarId)
    If cSifNar = "" Then
      If Msg.Norrelor("nar-ne-postoi", DaNe.Ne, True) = False Then Return False
      Return True
    End If
    Dim cKolic As Decimal
    If UnvNarVoDokr.DajKolicPoNarIdArt(Konv.TxtVoInt(cSifNar), txtSifraArt.Text, cKolic) = False OrElse cKolic = 0 Then
      If Msg.Norrelor("art-ne-e-vo-nar", DaNe.Ne, True) = False Then Return False
      Return True
    End If
    Return True
  End Function
#End Region

  ''' <summary>
  ''' A non-zero customer discount takes priority; otherwise bTekGotCena is shown.
  ''' </summary>
  Private Sub SrediRabatKomArtPrior()
    If bVoForma.SegaKomintRabat <> 0 Then
      txtRabat.Text = bVoForma.SegaKomintRabat.ToString
    Else
      txtRabat.Text = bTekGotCena.ToString
    End If
  End Sub
  ''' <summary>
  ''' For each item, fetches the current price and tax rate for wSifOe. wNeto tells whether that
  ''' price includes tax, and it is compared with the warehouse with-tax checkbox. If they agree,
  ''' the price is copied. Otherwise it is converted with wProcNab: a needed "D" from a found net
  ''' 100 at 5 gives 105. Items with a failed lookup or a non-positive price keep their STMagCena.
  ''' </summary>
  Public Sub PrevzTekMagCeni(ByVal wSifOe As String)
    If bVoForma.MojDokr.Stavki Is Nothing Then Exit Sub
    Dim wPoDdv As String = "D"
    If bVoForma.chkMagSoDanok.Checked = False Then wPoDdv = "N"
    For I As Int32 = 0 To UBound(bVoForma.MojDokr.Stavki)
      With bVoForma.MojDokr.Stavki(I)
        Dim wCenaProd As Decimal
        Dim wSifTC As String = ""
        Dim wPovrzTC As String = ""
        Dim wProcNab As Decimal
        Dim wNeto As String
        Dim wOpisCenaNab As String = ""
        Dim wDonosRab As Decimal
        Dim wOpisCenaProd As String = ""
        Dim wDopIznos As Decimal = 0
        If UnvMater.NajdiCeniITar(wSifOe, .STSifra_Art, wCenaProd, wSifTC, wProcNab, wPovrzTC, wOpisCenaNab, wNeto, wDonosRab, wOpisCenaProd, wDopIznos) = True Then
          If wCenaProd <= 0 Then Continue For
          If wPoDdv = wNeto Then
            .STMagCena = wCenaProd
          ElseIf wPoDdv = "D" Then
            .STMagCena = wCenaProd * (1 + (wProcNab / 100))
          ElseIf wPoDdv = "N" Then
            .STMagCena = wCenaProd / (1 + (wProcNab / 100))
          End If
        End If
      End With
    Next
  End Sub
  ''' <summary>
  ''' Copies the cost centre code and name from the row above. Rows are numbered from 1, so the
  ''' first row has nothing to copy.
  ''' </summary>
  Private Sub PredlCRROdPreth()
    Dim wPrethR As Int32
    wPrethR = MojList.TekovnaRedica
    If wPrethR <= 1 Then Exit Sub
    txtCRR.Text = MojList.Pole("crr", wPrethR - 1)
    txtImeCRR.Text = MojList.Pole("crrime", wPrethR - 1)
  End Sub
  ''' <summary>
  ''' Per-kilogram price of the current row, computed from price, tax percent, and the pieces and
  ''' kilogram fields, using the article data held in bTekZelPellelor.
  ''' </summary>
  Private Sub CenaKgrPresm(ByVal wCena As Decimal, ByVal wProcOsn As Decimal, ByVal DokCena_e_SoDDV As Boolean)
    Dim cKgr As Decimal = rtnZelez.PresmCenaKgr(bTekZelPellelor, wCena, DokCena_e_SoDDV, wProcOsn, _
      Konv.TxtVoDec(txtKolic.Text), Konv.TxtVoDec(txtAltKolic.Text))

    txtCenaKgr.Text = cKgr.ToString
  End Sub
  ''' <summary>
  ''' Same calculation for a row that is not current. It loads the article's data through CeniDaj
  ''' instead of using bTekZelPellelor.
  ''' </summary>
  Private Function PresmCenaKgrNeTekovenRed(ByVal wSifArt As String, ByVal wDokCena As Decimal, ByVal DokCena_e_SoDDV As Boolean, _
      ByVal wPosn As Decimal, ByVal wKolic As Decimal, ByVal wKgr As Decimal) As Decimal
    Dim MojZelJol As rtnZelez.ZelPellelorArt
    rtnZelez.CeniDaj(wSifArt, MojZelJol, wPosn)
    Dim wCenaKgr As Decimal = rtnZelez.PresmCenaKgr(MojZelJol, wDokCena, DokCena_e_SoDDV, _
    wPosn, wKolic, wKgr)
    Return wCenaKgr
  End Function
  ''' <summary>
  ''' Inverse of CenaKgrPresm: piece price from per-kilogram price. Only a positive result is
  ''' written, so a zero result leaves the price unchanged.
  ''' </summary>
  Private Sub CenaProdSporedKgrPresm(ByVal wCenaKgr As Decimal, ByVal wProcOsn As Decimal, ByVal DokCena_e_SoDDV As Boolean)
    Dim CenaProd As Decimal = rtnZelez.PresmCenaProdSporedKgr(bTekZelPellelor, wCenaKgr, wProcOsn, _
      DokCena_e_SoDDV, Konv.TxtVoDec(txtKolic.Text), Konv.TxtVoDec(txtAltKolic.Text))
    If CenaProd > 0 Then
      txtCena.Text = CenaProd.ToString
    End If
  End Sub
  ''' <summary>
  ''' Derives kilograms from the piece price and per-kilogram price and writes a positive result to
  ''' txtAltKolic. The local named CenaProd holds that kilogram figure.
  ''' </summary>
  Private Sub KgrPresmSporedCenaParce_i_CenaKg(ByVal wDokCena As Decimal, ByVal wCenaKgr As Decimal, ByVal wKolic As Decimal, ByVal wProcOsn As Decimal, ByVal DokCena_e_SoDDV As Boolean)
    Dim CenaProd As Decimal
    CenaProd = rtnZelez.PresmKgrSporedCenaParce_i_CenaKg(bTekZelPellelor, wDokCena, wCenaKgr, wProcOsn, DokCena_e_SoDDV, Konv.TxtVoDec(txtKolic.Text))
    If CenaProd > 0 Then
      txtAltKolic.Text = CenaProd.ToString
    End If
  End Sub
  ''' <summary>
  ''' Fills the focused field. In the kilogram field, kilograms are suggested from pieces; in the
  ''' pieces field, pieces are suggested from kilograms and rounded to whole pieces. The suggested
  ''' value is remembered in bBeseAltKolic or bBeseKolic, and the per-kilogram price is recomputed.
  ''' Any other focus does nothing.
  ''' </summary>
  Private Sub Inteli_1_od_4_Polinja()
    If bVoForma.ActiveControl Is txtAltKolic Then
      txtAltKolic.Text = rtnZelez.Predlozi_Kgr(txtSifraArt.Text, Konv.TxtVoDec(txtKolic.Text), bTekZelPellelor).ToString
      bBeseAltKolic = Konv.TxtVoDec(txtAltKolic.Text)
      CenaKgrPresm(Konv.TxtVoDec(txtCena.Text), Konv.TxtVoDec(MojList.Pole("procosn")), bVoForma.chkSoDanok.Checked)
    ElseIf bVoForma.ActiveControl Is txtKolic Then
      txtKolic.Text = Math.Round(rtnZelez.Predlozi_Parcinja(txtSifraArt.Text, Konv.TxtVoDec(txtAltKolic.Text), bTekZelPellelor), 0).ToString
      bBeseKolic = Konv.TxtVoDec(txtKolic.Text)
      CenaKgrPresm(Konv.TxtVoDec(txtCena.Text), Konv.TxtVoDec(MojList.Pole("procosn")), bVoForma.chkSoDanok.Checked)
    End If
  End Sub
  ''' <summary>
  ''' With AkciiProdTab on, deleting a row that belongs to a package clears every row of that
  ''' package.
  ''' </summary>
  Private Sub MojList_StegnaDeleteRedica(ByVal KojaRedica As Integer) Handles MojList.StegnaDeleteRedica
    If TekParam.AkciiProdTab = True Then
      Dim cArtPaket As String
      cArtPaket = MojList.Pole("artpaket", KojaRedica)
      If cArtPaket = "" Then Return
      BrisiSiteSoOvojPaket(cArtPaket)
    End If
  End Sub
  ''' <summary>
  ''' Rows are blanked, not removed: article and package cleared, action count and quantity set to
  ''' "0", read-only lifted. The current row's read-only state and the grid display are then
  ''' refreshed.
  ''' </summary>
  Private Sub BrisiSiteSoOvojPaket(ByVal wArtPaket As String)
    wArtPaket = wArtPaket.Trim
    If wArtPaket = "" Then Exit Sub
    With MojList
      For I As Int32 = 1 To .BrojNaRedici
        Dim wArt As String
        wArt = .Pole("artpaket", I).Trim
        If wArt = wArtPaket Then
          .Stavi("sifra_art", I, "")
          .Stavi("artpaket", I, "")
          .Stavi("akciikolku", I, "0")
          .Stavi("kolic", I, "0")
          .ReadOnlyStavi(I, False)
        End If
      Next
      .OsveziTekRedReadOnly()
      .OsveziOdLista()
    End With
  End Sub
  ''' <summary>
  ''' Returns True only when Set_Dali_E succeeds and flags the article. wAktivenE carries whatever
  ''' the lookup set.
  ''' </summary>
  Private Function SetEArtiklot(ByVal wSifArt As String, ByVal wDatum As Date, ByRef wAktivenE As Boolean) As Boolean
    Dim wEArtiklot As Boolean
    Dim I As Boolean = BazaTenokAkciiPromo.Set_Dali_E(wSifArt, wDatum, wEArtiklot, wAktivenE)
    If I = False Then Return False
    Return wEArtiklot
  End Function

#Region "MinusGetNeg"
  ''' <summary>
  ''' Each item's quantity, signed by mZnak, is passed to DodajKolic into the previous-quantity
  ''' slot. mZnak is reduced to -1 or 1, and 0 counts as 1. The map is cleared instead when Napolni
  ''' is False, strict control is off, or there are no items.
  ''' </summary>
  Public Sub MapArtNapolni(ByVal Napolni As Boolean, ByVal acStavki() As Stavr, ByVal mZnak As Integer, ByVal wSifOe As String, ByVal wSifZa As String)
    'мзнак=1 за влез
    If Napolni = False Then
      MapArtPrazni()
      Exit Sub
    End If
    If TrebaJakaKontrolaMinus(wSifOe, wSifZa) = False Then
      MapArtPrazni()
      Exit Sub
    End If
    Dim Nudenata As Integer
    If acStavki Is Nothing Then
      Nudenata = 0
    Else
      Nudenata = acStavki.Length
    End If
    If Nudenata <= 0 Then
      MapArtPrazni()
      Exit Sub
    End If
    MapArtDok = New Hashtable
    MapArtIma = True
    If mZnak < 0 Then mZnak = -1 Else mZnak = 1
    For I As Int32 = 0 To Nudenata - 1
      ProvMinusJako.DodajKolic(MapArtDok, acStavki(I).STSifra_Art, mZnak * acStavki(I).STKolic, ProvMinusJako.VoKojaKolic.VoKolicPreth)
    Next
  End Sub
  ''' <summary>
  ''' Once cleared, MapArtNetoIzlez returns 0, so ProvNegZal nets nothing out.
  ''' </summary>
  Private Sub MapArtPrazni()
    MapArtIma = False
    MapArtDok = Nothing
  End Sub
  Private Function MapArtNetoIzlez(ByVal wArt As String) As Decimal
    If MapArtIma = False Then Return 0
    Return ProvMinusJako.MapArtNetoIzlez(wArt, MapArtDok)
  End Function
  ''' <summary>
  ''' Strict control needs ZabrMinusFors "D" and PreduprNeg "D" or "Z". Sifra_Za "2" turns it off
  ''' regardless.
  ''' </summary>
  Private Function TrebaJakaKontrolaMinus(ByVal wSifOe As String, ByVal wSifZa As String) As Boolean
    Dim I As Boolean = False
    If wSifZa = "2" Then Return False
    If TekParam.ZabrMinusFors = "D" Then
      If bVoForma.MojDokr.PreduprNeg = "D" OrElse bVoForma.MojDokr.PreduprNeg = "Z" Then
        I = True
      End If
    End If
    Return I
  End Function
  ''' <summary>
  ''' Passes without checking for input documents, negative sign, warnings off, services
  ''' (bTekSmatUsl "U"), zero quantity or a blank article. Otherwise the map's figure is subtracted
  ''' from the quantity. Example: quantity 10 with 4 from the map needs 6; with 5 in stock that
  ''' fails, beeps and warns. The 0.000001 margin absorbs rounding.
  ''' </summary>
  Private Function ProvNegZal(ByVal wArt As String, ByVal OdIzlezOdRed As Boolean) As Boolean
    If bVoForma.MojDokr.VlIzl = "V" OrElse bVoForma.MojDokr.Znak < 0 Then Return True
    If bVoForma.MojDokr.PreduprNeg <> "D" AndAlso bVoForma.MojDokr.PreduprNeg <> "Z" Then Return True
    If bTekSmatUsl = "U" Then Return True
    Dim wKolic As Decimal
    wKolic = Konv.TxtVoDec(txtKolic.Text)
    If wKolic = 0 Then
      Return True
    End If
    If wArt = "" Then Return True
    Dim NovoOdHaspotZal As Decimal
    Dim TekSostojba As Decimal
    Dim lZnak As Integer = 1
    If bVoForma.MojDokr.Znak < 0 Then lZnak = -1
    NovoOdHaspotZal = lZnak * wKolic - MapArtNetoIzlez(wArt)
    TekSostojba = Konv.TxtVoDec(lblTekSost.Text)
    If NovoOdHaspotZal > 0 AndAlso NovoOdHaspotZal > TekSostojba + 0.000001 Then
      Beep()
      Msg.Kazi("nedovolna-zaliha")
      Return False
    End If
    Return True
  End Function
#End Region

#Region "KontrBr"
  ''' <summary>
  ''' For each item, takes the first control/serial entry from NajdiKontrSer whose quantity covers
  ''' the item's quantity. Items with no such entry keep their value.
  ''' </summary>
  Public Sub PredloziKontrBr()
    If bVoForma.MojDokr.Stavki Is Nothing Then Exit Sub
    Dim acLP() As LPopis
    For I As Int32 = 0 To UBound(bVoForma.MojDokr.Stavki)
      With bVoForma.MojDokr.Stavki(I)
        If UnvRokKontr.NajdiKontrSer(bVoForma.MojDokr.Sifra_oe, bVoForma.MojDokr.Stavki(I).STSifra_Art, acLP) = True Then
          For J As Int32 = 0 To UBound(acLP)
            If acLP(J).Kolicina >= bVoForma.MojDokr.Stavki(I).STKolic Then
              .STKontrSer = acLP(J).KontrSer
              Exit For
            End If
          Next
        End If
      End With
    Next
  End Sub
#End Region

  ''' <summary>
  ''' Only in DM5 or UpMal mode the price is reset to 0 and then set to the shop's gross price when
  ''' the article is found. Otherwise wProdCena is untouched.
  ''' </summary>
  Private Sub VidiTekCenaProdDM(ByVal wSifArt As String, ByRef wProdCena As Decimal)
    If TekParam.DM5 = "D" OrElse TekParam.UpMal = True Then
      wProdCena = 0
      Dim FI As UnvSM.SMArtPodat
      If UnvSM.NajdiArtPodat(bVoForma.MojDokr.Sifra_oe, wSifArt, FI) Then
        wProdCena = FI.ProdCenaBruto
      End If
    End If
  End Sub
  ''' <summary>
  ''' Re-runs NajdiDodPolinja for each non-blank row by moving the grid to it, relying on the move
  ''' to load that row into the edit fields. Moving to row 2 and then row 1 re-enters the first row
  ''' before the grid is redrawn.
  ''' </summary>
  Public Sub OsveziOdKomercUsl()
    If bVoForma.OsveziKomercUsl <> "D" Then Exit Sub
    If bVoForma.MojDokr.SostObj = SostDataObj.Nedefiniran Then Exit Sub
    With MojList
      For I As Int32 = 1 To .BrojNaRedici
        Dim wSifArt As String
        wSifArt = .Pole("sifra_art", I).Trim
        If wSifArt = "" Then Continue For
        MojList.OdiNaRedicaKolona(I, "sifra_art")
        NajdiDodPolinja(txtSifraArt.Text, True, False)
      Next
    End With
    MojList.OdiNaRedicaKolona(2, "kolic")
    MojList.OdiNaRedicaKolona(1, "kolic")
    MojList.OsveziOdLista()
  End Sub

  ''' <summary>
  ''' Nothing happens when the article or org unit is empty. When the procedure returns a row,
  ''' TipCen "1" or empty is shown as a period price list with both dates; any other TipCen is shown
  ''' as a regular price list with its start date. No row shows the "art_nema_perceni" message.
  ''' Exceptions are shown in a message box.
  ''' </summary>
  Private Sub ProveriArtVoPerCenPoOrgEd(ByVal Sifra_Art As String, ByVal Sifra_OE As String, ByVal Datum_Dok As Date)
    Dim dr As SqlDataReader
    Dim Gre As Boolean = False

    If Sifra_Art <> "" AndAlso Sifra_OE <> "" Then
      Dim cmd As SqlCommand = New SqlCommand
      Dim Cena As Decimal
      Dim Datum_do As Date
      Dim Datum_od As Date
      Dim Sifra_TipC As String
      Dim TipCen As String

      Try
        With cmd
          .Connection = cn
          .CommandType = CommandType.StoredProcedure
          .Parameters.Clear()
          .CommandText = "sp_ArtEVoPerCenovnikPoOrgEd"
          .Parameters.Add(New SqlParameter("@Sifra_Art", Sifra_Art))
          .Parameters.Add(New SqlParameter("@Sifra_OE", Sifra_OE))
          .Parameters.Add(New SqlParameter("@Datum_Dok", Datum_Dok))
          .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
          .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

          dr = .ExecuteReader()
          If dr.Read() Then
            TipCen = Konv.ObjVoStr(dr("TipCen"))
            Sifra_TipC = Konv.ObjVoStr(dr("Sifra_TipC"))
            Cena = Konv.ObjVoDec(dr("Cena"))
            Datum_od = Konv.ObjVoDate(dr("Datum_Od"))
            If TipCen = "1" OrElse TipCen = "" Then 'vo period.
              Datum_do = Konv.ObjVoDate(dr("Datum_Do"))
              MessageBox.Show("Vo per.cenovnik " & Sifra_TipC & " od " & Datum_od.ToString("dd.MM.yyyy") & " - " & _
                 Datum_do.ToString("dd.MM.yyyy") & " so cena " & Cena.ToString("#.00"))
            Else
              MessageBox.Show("Vo redoven cenovnik " & Sifra_TipC & " od " & Datum_od.ToString("dd.MM.yyyy") & _
                   " so cena " & Cena.ToString("#.00"))
            End If
          Else
            Msg.Por("art_nema_perceni")
          End If
          dr.Close()
        End With
      Catch er As Exception
        Gre = False
        MessageBox.Show(er.GetBaseException().ToString() & " " & er.Message)
      End Try
    End If

  End Sub

  Private Sub NapolniRezerv(ByVal wSifArt As String, ByVal wZalihata As Decimal)
    If bVoForma.wZalihaGrNarVoDokr = "" Then Exit Sub 'ne smee da gi zema zalihite
    If bVoForma.MojDokr.VlIzl <> "I" Then Exit Sub

    Dim MyCmd As New SqlClient.SqlCommand
    Dim StorProc As String
    StorProc = "SP_sonar"
    With MyCmd
      .CommandType = CommandType.StoredProcedure
      .CommandText = StorProc
      .Connection = cn
      .Parameters.Clear()
      .Parameters.Add(New SqlClient.SqlParameter("@sifra_art", wSifArt))
      .Parameters.Add(New SqlClient.SqlParameter("@sifra_oe", Konv.TxtVoInt16(bVoForma.txtSifra_oe.Text)))
      .Parameters.Add(New SqlClient.SqlParameter("@Sifra_GrNar", bVoForma.wZalihaGrNarVoDokr))
      .Parameters.Add(New SqlClient.SqlParameter("@vlez", SqlDbType.Decimal))
      .Parameters("@vlez").Direction = ParameterDirection.Output
      .Parameters("@vlez").Scale = 4
      .Parameters.Add(New SqlClient.SqlParameter("@izlez", SqlDbType.Decimal))
      .Parameters("@izlez").Direction = ParameterDirection.Output
      .Parameters("@izlez").Scale = 4
      .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
      .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

      Dim kolic As Decimal
      .ExecuteNonQuery()
      Dim Gre As Integer = Convert.ToInt32(.Parameters("@Greska").Value)
      If Gre = 0 Then
        kolic = Konv.ObjVoDec(MyCmd.Parameters("@vlez").Value) - Konv.ObjVoDec(MyCmd.Parameters("@izlez").Value)
        kolic = -kolic
        lblIznosDanok.Text = (wZalihata - kolic).ToString(bKolicFormat)
        If (wZalihata - kolic) >= 0 Then
          lblIznosDanok.BackColor = Color.GreenYellow
        Else
          lblIznosDanok.BackColor = Color.Pink
        End If
      End If
    End With
  End Sub

End Class
