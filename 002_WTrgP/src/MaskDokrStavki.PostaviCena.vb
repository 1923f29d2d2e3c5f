' Maintains prices and discounts for a document's line items in two places: the on-screen grid
' MojList, whose rows run from 1 to BrojNaRedici and are read with Pole and written with Stavi,
' and the document's Stavki array, indexed from 0 to UBound. The grid methods load each article
' with BazaArtikl.Podigni, pick a price or discount, adjust it for tax or margin, write it into a
' column and then refresh the grid with OsveziOdLista where they call it. The array methods
' rewrite STDokCena, STMagCena or STUces directly and often convert between gross and net using
' the item's STPOsn percentage. Each method that walks a Stavki array first returns when that
' array is Nothing.
Imports System.Data.SqlClient

Partial Public Class MaskDokrStavki


  ''' <summary>
  ''' Turns each row's foreign-currency price in the "altkolic" column into a document price with
  ''' the document's exchange rate. The grid is refreshed once, after the loop.
  ''' </summary>
  Public Sub SrediSiteCeniSporedKurs()
    Dim i As Int32
    Dim Sifra As String
    Dim Kurs As Decimal = bVoForma.MojDokr.Kurs
    Dim DevCena As Decimal
    Dim Cena As Decimal

    With MojList
      For i = 1 To .BrojNaRedici
        Sifra = .Pole("sifra_art", i).Trim
        If Sifra <> "" Then
          DevCena = Konv.TxtVoDec(.Pole("altkolic", i))
          Cena = DevCenaVoDokCenaVrati(DevCena, Kurs)
          ' Only a positive result overwrites "cena", so a row whose conversion gives 0 keeps its
          ' previous price.
          If Cena > 0 Then
            .Stavi("cena", i, Cena.ToString)
          End If
        End If
      Next
    End With
    MojList.OsveziOdLista()
  End Sub

  ''' <summary>
  ''' Puts a new discount into the header field and then into every row that has an article code.
  ''' For documents with Sifra_Za "1", the header checks use the current article's subgroup and
  ''' flag, while the row loop loads each row's own article.
  ''' </summary>
  Public Sub PostaviRabat(ByVal NovUces As Decimal)
    Dim i As Int32
    Dim PostavUces As String, SifArt As String, Greska As Greski
    Dim TekUces As String = NovUces.ToString
    Dim NovoPole As NumTextBox

    ' The same test appears again for each row in the loop below, so the header field and the row
    ' column always match: "ucesosn" when there are several discounts and quantity distribution is
    ' off, "rabat" otherwise.
    If RabatiPovekeIma() AndAlso Not KolicRabatRasprDali() Then
      NovoPole = txtPloviUcesOsn
    Else
      NovoPole = txtRabat
    End If

    NovoPole.Text = TekUces

    If bVoForma.MojDokr.Sifra_Za = "1" Then
      If bVoForma.RabatOgrPodgrIma AndAlso _
          Array.IndexOf(bVoForma.acRabatNePodgr, bTekPgr) >= 0 AndAlso bVoForma.bForsUcesKom <> "D" Then
        NovoPole.Text = "0"
      End If
      If bVoForma.IsklRabatTipDok() AndAlso bVoForma.bForsUcesKom <> "D" Then
        NovoPole.Text = "0"
        If RabatiPovekeIma() Then txtRabat.Text = "0"
      End If

      ' Under "D" a discount is allowed only when the article flag is exactly "D", so a blank flag
      ' blocks it. Under "A" only an explicit "N" blocks it, so a blank flag lets it through. A
      ' forced discount ("D" in bForsUcesKom) overrides both.
      If TekParam.RabatArtDali = "D" Then
        If bTekRabatDali <> "D" Then
          If bVoForma.bForsUcesKom <> "D" Then
            NovoPole.Text = "0"
          End If
        End If
      ElseIf TekParam.RabatArtDali = "A" Then
        If bTekRabatDali = "N" Then
          If bVoForma.bForsUcesKom <> "D" Then
            NovoPole.Text = "0"
          End If
        End If
      End If
    End If

    With MojList
      For i = 1 To .BrojNaRedici
        SifArt = .Pole("sifra_art", i).Trim
        If SifArt <> "" Then
          PostavUces = TekUces
          ' A zero discount needs no rules, so no article is loaded for that row.
          If NovUces = 0 Then
            PostavUces = "0"
          ElseIf bVoForma.MojDokr.Sifra_Za = "1" Then
            If bVoForma.RabatOgrPodgrIma Then
              Dim OBazaArtikl As New BazaArtikl
              ' If the article cannot be loaded, the subgroup rule is skipped and the row keeps
              ' the discount it would otherwise get.
              If OBazaArtikl.Podigni(SifArt, PodigniOpcii.Postoecki, Greska) Then
                If Array.IndexOf(bVoForma.acRabatNePodgr, OBazaArtikl.Sifra_podg) >= 0 AndAlso bVoForma.bForsUcesKom <> "D" Then
                  PostavUces = "0"
                End If
              End If
            End If
            If bVoForma.IsklRabatTipDok() Then
              PostavUces = "0"
            End If
            ' A second load of the same article supplies its discount flag. The flag rules mirror
            ' the header checks above.
            If TekParam.RabatArtDali = "D" OrElse TekParam.RabatArtDali = "A" Then
              Dim OBazaArt As New BazaArtikl
              If OBazaArt.Podigni(SifArt, PodigniOpcii.Postoecki, Greska) Then
                If TekParam.RabatArtDali = "D" Then
                  If OBazaArt.RabatDali <> "D" Then
                    If bVoForma.bForsUcesKom <> "D" Then
                      PostavUces = "0"
                    End If
                  End If
                ElseIf TekParam.RabatArtDali = "A" Then
                  If OBazaArt.RabatDali = "N" Then
                    If bVoForma.bForsUcesKom <> "D" Then
                      PostavUces = "0"
                    End If
                  End If
                End If
              End If
            End If
          End If

          If RabatiPovekeIma() AndAlso Not KolicRabatRasprDali() Then
            .Stavi("ucesosn", i, PostavUces)
          Else
            .Stavi("rabat", i, PostavUces)
          End If
        End If
      Next
    End With
  End Sub

  ''' <summary>
  ''' Resets every row's discount to 0. The exception is special-discount mode "D": when
  ''' NajdiCeniITar finds a nonzero value for this org unit and article, and the document date falls
  ''' inside its validity range, that value becomes the row's discount.
  ''' </summary>
  Public Sub PostaviRabat_0_AmaPaziNaSpecRabatOdArtikl(ByVal wSifOe As String, ByVal wDokDat As Date)
    Dim i As Int32
    Dim SifArt As String
    Dim Rabat As Decimal
    Dim Cena As Decimal, VaziDo, VaziOd As Date

    With MojList
      For i = 1 To .BrojNaRedici
        SifArt = .Pole("sifra_art", i).Trim
        If SifArt <> "" Then
          Rabat = 0

          ' Both ends of the range count, so a document dated exactly on VaziOd or VaziDo still
          ' gets the special discount.
          If bVoForma.SpecRabatMod = "D" AndAlso UnvMater.NajdiCeniITar(wSifOe, SifArt, Cena, VaziOd, VaziDo) AndAlso Cena <> 0 AndAlso wDokDat >= VaziOd AndAlso wDokDat <= VaziDo Then
            Rabat += Cena
          End If
          .Stavi("rabat", i, Rabat.ToString)
        End If
      Next
    End With
  End Sub

  ''' <summary>
  ''' Fills each row's price from a source chosen by wTekCena. The values 1, 2 and 3 take the
  ''' article's fixed prices. Values above CeniFixKolku take, in order, the price list from
  ''' NajdiCeniITar, the special price, the purchase price or the invoice price.
  ''' </summary>
  Public Sub PostaviCena(ByVal wTekCena As Int32)
    Dim ZemiDanok As Boolean = True
    Dim i As Int32
    Dim PProcOsn As Decimal
    Dim Cena As Decimal
    Dim TekSoDanok As String
    Dim OdrDaPostavi As Boolean

    With MojList
      For i = 1 To .BrojNaRedici
        Dim OBazaArtikl As New BazaArtikl
        Dim SifArt As String = .Pole("sifra_art", i).Trim
        If SifArt <> "" Then
          Dim Greska As Greski
          If OBazaArtikl.Podigni(SifArt, PodigniOpcii.Postoecki, Greska) Then
            ' Only a failed price-list lookup clears this flag. Every other branch writes its
            ' price.
            OdrDaPostavi = True

            If wTekCena = (TekParam.CeniFixKolku + 1) Then
              If Not UnvMater.NajdiCeniITar(bVoForma.txtSifra_oe.Text, SifArt, Cena, "", 0, "", "", TekSoDanok) Then
                OdrDaPostavi = False
              Else
                If bVoForma.FraMarza = "D" OrElse bVoForma.FraMarza = "U" Then
                  If bVoForma.MojDokr.ProcMarza <> 0 Then
                    ' Applies the document margin and rounds to one decimal, e.g. 100 with a 20%
                    ' margin gives 120.0.
                    Cena = Math.Round(Cena * (1 + bVoForma.MojDokr.ProcMarza / 100), 1)
                  End If
                End If
              End If
            ElseIf wTekCena = (TekParam.CeniFixKolku + 2) Then
              Cena = OBazaArtikl.Specena
              If TrebaSpecGrpCenKom() Then ProbajTendCenaAdh(SifArt, Cena)
              TekSoDanok = TekParam.CenaSpeSoDanok
            ElseIf wTekCena = (TekParam.CeniFixKolku + 3) Then
              Cena = OBazaArtikl.Nabavna
              TekSoDanok = "D"
              If bVoForma.FraMarza = "D" OrElse bVoForma.FraMarza = "U" Then
                If bVoForma.MojDokr.ProcMarza <> 0 Then
                  Cena = Math.Round(Cena * (1 + bVoForma.MojDokr.ProcMarza / 100), 1)
                End If
              End If
            ElseIf wTekCena = (TekParam.CeniFixKolku + 4) Then
              Cena = OBazaArtikl.Fakturna
              TekSoDanok = TekParam.Cena1SoDanok
              ' With ItiDali "D", the invoice price is treated as net whatever Cena1SoDanok says.
              If TekParam.ItiDali = "D" Then TekSoDanok = "N"
            ElseIf wTekCena = 1 Then
              Cena = OBazaArtikl.Dogcena
              If TrebaSpecGrpCenKom() Then ProbajTendCenaAdh(SifArt, Cena)
              TekSoDanok = TekParam.Cena1SoDanok
            ElseIf wTekCena = 2 Then
              Cena = OBazaArtikl.Malcena
              If TrebaSpecGrpCenKom() Then ProbajTendCenaAdh(SifArt, Cena)
              TekSoDanok = TekParam.Cena2SoDanok
            ElseIf wTekCena = 3 Then
              Cena = OBazaArtikl.Gotcena
              If TrebaSpecGrpCenKom() Then ProbajTendCenaAdh(SifArt, Cena)
              TekSoDanok = TekParam.Cena3SoDanok
            End If

            ' Brings the source price to the document's tax mode. For example, a gross 118 with
            ' procosn 18 becomes 100 on a net document, and a net 100 becomes 118 on a gross one.
            ' ZemiDanok is always True, so the second test depends on the checkbox alone.
            If TekSoDanok = "D" And Not bVoForma.chkSoDanok.Checked Then
              PProcOsn = Konv.TxtVoDec(.Pole("procosn", i))
              Cena = Cena / (1 + PProcOsn / 100)

            ElseIf TekSoDanok = "N" And bVoForma.chkSoDanok.Checked = ZemiDanok Then
              PProcOsn = Konv.TxtVoDec(.Pole("procosn", i))
              Cena = Cena * (1 + PProcOsn / 100)

            End If

            If OdrDaPostavi Then
              ' With DokCenaDevTipD "D", the price is written to the foreign-currency column
              ' "altkolic" and turned into "cena" by SrediSiteCeniSporedKurs after the loop.
              If bVoForma.MojDokr.DokCenaDevTipD = "D" Then
                .Stavi("altkolic", i, Cena.ToString(bCenaFormat))
              Else
                .Stavi("cena", i, Cena.ToString(bCenaFormat))
              End If
            End If
          End If
        End If
      Next
      If bVoForma.MojDokr.DokCenaDevTipD = "D" Then SrediSiteCeniSporedKurs()
      MojList.OsveziOdLista()
    End With
  End Sub

  ''' <summary>
  ''' Lowers Cena by ProcPopust and rounds to whole units. Modifier "N" exempts the article. A
  ''' modifier between "2" and "9" in string order divides the percentage, e.g. 10% with "2" takes
  ''' 200 to 190. Any other modifier applies the full percentage.
  ''' </summary>
  Private Sub PresmSpecCena(ByRef Cena As Decimal, ByVal ProcPopust As Decimal, ByVal Modifikator As String)
    If ProcPopust <> 0 Then
      If Modifikator = "N" Then Return
      Dim ZgolPom As Decimal = 1
      If Modifikator >= "2" AndAlso Modifikator <= "9" Then ZgolPom = Convert.ToDecimal(Modifikator)
      Cena = Math.Round(Cena * (1 - (ProcPopust / ZgolPom) / 100), 0)
    End If
  End Sub

  Public Sub SrediSpecCeni(ByVal SpecPopust As Decimal)
    If bVoForma.MojDokr.Stavki Is Nothing Then Return
    Dim i As Int32, OBaza As New BazaArtikl
    Dim Modif As String, Cena As Decimal, Sifra As String
    Dim Greska As Greski
    With bVoForma.MojDokr
      For i = 0 To UBound(.Stavki)
        With .Stavki(i)
          Sifra = .STSifra_Art
          Cena = .STDokCena
          Modif = "D"
          ' If the article is not found, Modif stays "D" and the full percentage applies.
          If OBaza.Podigni(Sifra, PodigniOpcii.Postoecki, Greska) Then Modif = OBaza.PopusMar
          PresmSpecCena(Cena, SpecPopust, Modif)
          ' The discounted price is written to both the document price and the warehouse price.
          .STDokCena = Cena
          .STMagCena = Cena
        End With
      Next
    End With
  End Sub

  ''' <summary>
  ''' Copies each article's stored discount onto its item. Items whose article cannot be loaded get
  ''' 0.
  ''' </summary>
  Public Sub SrediArtUces()
    If bVoForma.MojDokr.Stavki Is Nothing Then Return
    Dim i As Int32, OBaza As New BazaArtikl
    Dim Uces As Decimal, Sifra As String
    Dim Greska As Greski
    With bVoForma.MojDokr
      For i = 0 To UBound(.Stavki)
        With .Stavki(i)
          Sifra = .STSifra_Art
          Uces = 0
          If OBaza.Podigni(Sifra, PodigniOpcii.Postoecki, Greska) Then Uces = OBaza.Uces
          .STUces = Uces
        End With
      Next
    End With
  End Sub

  ''' <summary>
  ''' Maps the checked price button to fixed price 1, 2 or 3. If none is checked, nothing changes.
  ''' </summary>
  Public Sub StaviFixCenOdKataTekOpc()
    If btnCena1.Checked Then
      StaviFixCenOdKata(1)
    ElseIf btnCena2.Checked Then
      StaviFixCenOdKata(2)
    ElseIf btnCena3.Checked Then
      StaviFixCenOdKata(3)
    End If
  End Sub

  Public Sub StaviFixCenOdKata(ByVal wKoja As Int32)
    If bVoForma.MojDokr.Stavki Is Nothing Then Exit Sub
    Dim i As Int32, OBaza As New BazaArtikl, Greska As Greski
    ' A wKoja of 0 passes these guards but matches no branch below, so for found articles it only
    ' copies STDokCena into STMagCena.
    If wKoja < 0 Then Exit Sub
    If wKoja > 3 Then Exit Sub
    With bVoForma.MojDokr
      For i = 0 To UBound(.Stavki)
        With .Stavki(i)
          If OBaza.Podigni(.STSifra_Art, PodigniOpcii.Postoecki, Greska) Then
            If wKoja = 1 Then
              .STDokCena = OBaza.Dogcena
            ElseIf wKoja = 2 Then
              .STDokCena = OBaza.Malcena
            ElseIf wKoja = 3 Then
              .STDokCena = OBaza.Gotcena
            End If
            ' The warehouse price follows the document price for every article that loaded.
            .STMagCena = .STDokCena
          End If
        End With
      Next
    End With
  End Sub

  ''' <summary>
  ''' Multiplies every item's document price by the rate and rounds to two decimals, e.g. 12.34 at
  ''' 61.5 gives 758.91. The warehouse price is set to the same value.
  ''' </summary>
  Public Sub MnoziCeniKurs(ByVal wKurs As Decimal)
    If bVoForma.MojDokr.Stavki Is Nothing Then Exit Sub
    Dim i As Int32
    With bVoForma.MojDokr
      For i = 0 To UBound(.Stavki)
        With .Stavki(i)
          .STDokCena = Math.Round(.STDokCena * wKurs, 2)
          .STMagCena = .STDokCena
        End With
      Next
    End With
  End Sub

  ''' <summary>
  ''' Replaces only the document price with the purchase price. STMagCena is left unchanged, and so
  ''' are items whose article cannot be loaded.
  ''' </summary>
  Public Sub StaviNabCenOdKata()
    Dim i As Int32, OBaza As New BazaArtikl
    If bVoForma.MojDokr.Stavki Is Nothing Then Exit Sub
    Dim Greska As Greski
    With bVoForma.MojDokr
      For i = 0 To UBound(.Stavki)
        With .Stavki(i)
          If OBaza.Podigni(.STSifra_Art, PodigniOpcii.Postoecki, Greska) Then
            .STDokCena = OBaza.Nabavna
          End If
        End With
      Next
    End With
  End Sub

  ''' <summary>
  ''' Checks every item's price against the fixed-price rules of an org unit. The warehouse price is
  ''' always set from the checked value. The document price is set only for Sifra_Za "3" when
  ''' NabCPrenZaCenGrOrg is not "D".
  ''' </summary>
  Public Sub SrediFixCeniTX(ByVal wSpecOe As String, ByVal PustiBezZboruvanje As Boolean)
    If bVoForma.MojDokr.Stavki Is Nothing Then Exit Sub
    Dim i As Int32, OBaza As New BazaArtikl, Greska As Greski, ImeArt As String, Cena As Decimal

    ' Concatenating with "" turns a Nothing Sifra_Za into an empty string, so the comparisons
    ' below are safe to make.
    Dim Sifra_za As String = "" & bVoForma.MojDokr.Sifra_Za

    With bVoForma.MojDokr
      For i = 0 To UBound(.Stavki)
        Dim SifraArt As String = .Stavki(i).STSifra_Art
        Cena = .Stavki(i).STDokCena

        If OBaza.Podigni(SifraArt, PodigniOpcii.Postoecki, Greska) Then
          ImeArt = OBaza.ImeArt
        Else
          ImeArt = ""
        End If

        Dim StaviNaDok As Boolean = True

        Dim TestOe As String
        ' For Sifra_Za "2" without a given org unit, the default org unit is checked and
        ' StaviNaDok is cleared for the call.
        If Sifra_za = "2" Then
          If wSpecOe = "" Then
            TestOe = TekParam.TxOrgOsnProdC
            StaviNaDok = False
          Else
            TestOe = wSpecOe
          End If
        Else
          TestOe = bVoForma.MojDokr.Sifra_prim
        End If

        If OdrProvFixCenaTX(TestOe, SifraArt, Cena, ImeArt, PustiBezZboruvanje, StaviNaDok) Then
          ' With PustiBezZboruvanje set, only a positive checked price is written, so a 0 from the
          ' check leaves the item alone.
          If Not PustiBezZboruvanje OrElse Cena > 0 Then
            If Sifra_za = "3" AndAlso bVoForma.NabCPrenZaCenGrOrg <> "D" Then
              .Stavki(i).STDokCena = Cena
            End If
            .Stavki(i).STMagCena = Cena
          End If
        End If
      Next
    End With
  End Sub

  Public Sub SrediPredvCeni()
    If bVoForma.MojDokr.Stavki Is Nothing Then Exit Sub
    Dim i As Int32, OSel As SqlCommand
    Dim DokCena, MagCena As Decimal
    Dim NabCenaOd As String
    Dim PredvOd0 As String
    Dim Sifra_za As String = "" & bVoForma.MojDokr.Sifra_Za

    PredvOd0 = bVoForma.PredvCeni0Moze
    NabCenaOd = bVoForma.MojDokr.NabCenaOdLanvenex
    With bVoForma.MojDokr
      For i = 0 To UBound(.Stavki)
        Dim SifraArt As String = .Stavki(i).STSifra_Art

        If SifraArt.Trim <> "" Then
          DokCena = .Stavki(i).STDokCena
          MagCena = .Stavki(i).STMagCena

          OSel = New SqlCommand
          Dim IsFixPr As Boolean, Greska As String
          QueryFixniPolinja(OSel, SifraArt, IsFixPr, Greska)
          If Convert.ToInt32(OSel.Parameters("@Greska").Value) = 0 Then
            If PredvidenaCena > 0 Then
              ' Starts at -1 so the discount is copied below only when PresmFixProdCena sets a
              ' positive value.
              Dim PPredvUces As Decimal = -1
              PresmFixProdCena(DokCena, OSel, bVoForma.MojDokr.Sifra_oe, SifraArt, PPredvUces, False)
              ' A zero predicted price is written only when PredvCeni0Moze is "D". Otherwise the
              ' existing price stays.
              If DokCena > 0 OrElse (DokCena = 0 AndAlso PredvOd0 = "D") Then .Stavki(i).STDokCena = DokCena
              If NabCenaOd = "F" AndAlso PPredvUces > 0 AndAlso bVoForma.MojDokr.Sifra_Za = "2" Then .Stavki(i).STUces = PPredvUces
            End If
            If PredvidenaCenaM > 0 Then
              ' For Sifra_za "3", the warehouse price is computed for Sifra_prim instead of
              ' Sifra_oe.
              If Sifra_za = "3" Then
                PresmFixProdCenaM(MagCena, OSel, bVoForma.MojDokr.Sifra_prim, SifraArt, False)
              Else
                PresmFixProdCenaM(MagCena, OSel, bVoForma.MojDokr.Sifra_oe, SifraArt, False)
              End If
              ' AndAlso binds tighter than OrElse, so with PredvOd0 "M" the warehouse price is
              ' written even when it is 0. With "D" it is written at 0 only when DokCena is also
              ' 0.
              If MagCena > 0 OrElse (DokCena = 0 AndAlso PredvOd0 = "D" OrElse PredvOd0 = "M") Then .Stavki(i).STMagCena = MagCena

              ' When the predicted warehouse price is 0 on a Sifra_Za "2" document and
              ' TrebaPredlNab agrees, the fixed-price check supplies the warehouse price instead.
              If TrebaPredlNab(bVoForma.MojDokr) AndAlso MagCena = 0 AndAlso bVoForma.MojDokr.Sifra_Za = "2" Then
                Dim ImeArt As String = ""
                OdrProvFixCenaTX(bVoForma.MojDokr.Sifra_oe, SifraArt, MagCena, ImeArt, False, True)
                .Stavki(i).STMagCena = MagCena
              End If
            End If
          End If
        End If
      Next
    End With
  End Sub

  ''' <summary>
  ''' Does the same as SrediPredvCeni but has no "M" option and no fallback check. A zero warehouse
  ''' price is written only with PredvOd0 "D" and a zero document price.
  ''' </summary>
  Public Sub StaviNabCena()
    If bVoForma.MojDokr.Stavki Is Nothing Then Exit Sub
    Dim i As Int32
    Dim DokCena, MagCena As Decimal
    Dim NabCenaOd As String
    Dim PredvOd0 As String
    Dim Sifra_za As String = "" & bVoForma.MojDokr.Sifra_Za

    PredvOd0 = bVoForma.PredvCeni0Moze
    NabCenaOd = bVoForma.MojDokr.NabCenaOdLanvenex
    With bVoForma.MojDokr
      For i = 0 To UBound(.Stavki)
        Dim SifraArt As String = .Stavki(i).STSifra_Art
        If SifraArt.Trim <> "" Then
          DokCena = .Stavki(i).STDokCena
          MagCena = .Stavki(i).STMagCena


          Dim OSel As New SqlCommand
          Dim IsFixPr As Boolean, Greska As String
          QueryFixniPolinja(OSel, SifraArt, IsFixPr, Greska)
          If Convert.ToInt32(OSel.Parameters("@Greska").Value) = 0 Then
            If PredvidenaCena > 0 Then
              Dim PPredvUces As Decimal = -1
              PresmFixProdCena(DokCena, OSel, bVoForma.MojDokr.Sifra_oe, SifraArt, PPredvUces, False)
              If DokCena > 0 OrElse (DokCena = 0 AndAlso PredvOd0 = "D") Then .Stavki(i).STDokCena = DokCena
              If NabCenaOd = "F" AndAlso PPredvUces > 0 AndAlso bVoForma.MojDokr.Sifra_Za = "2" Then .Stavki(i).STUces = PPredvUces
            End If
            If PredvidenaCenaM > 0 Then
              If Sifra_za = "3" Then
                PresmFixProdCenaM(MagCena, OSel, bVoForma.MojDokr.Sifra_prim, SifraArt, False)
              Else
                PresmFixProdCenaM(MagCena, OSel, bVoForma.MojDokr.Sifra_oe, SifraArt, False)
              End If
              If MagCena > 0 OrElse (DokCena = 0 AndAlso (PredvOd0 = "D")) Then .Stavki(i).STMagCena = MagCena
            End If
          End If
        End If
      Next
    End With
  End Sub

  ''' <summary>
  ''' Derives each warehouse price from the document price according to the two tax checkboxes,
  ''' without rounding. If both are in the same state the price is copied. If the document is gross
  ''' and the warehouse is not, 118 at 18% becomes 100. Otherwise it is multiplied up.
  ''' </summary>
  Public Sub StaviCeniVoMagCeni()
    If bVoForma.MojDokr.Stavki Is Nothing Then Exit Sub
    With bVoForma.MojDokr
      Dim i As Int32
      For i = 0 To UBound(.Stavki)
        With .Stavki(i)
          Dim SifraArt As String = .STSifra_Art
          If SifraArt.Trim <> "" Then
            Dim DokCena As Decimal = .STDokCena
            Dim Pdv As Decimal = .STPOsn
            Dim Kolk As Decimal
            If bVoForma.chkSoDanok.CheckState = bVoForma.chkMagSoDanok.CheckState Then
              Kolk = 1
            ElseIf bVoForma.chkSoDanok.CheckState = CheckState.Checked Then
              Kolk = 1 / (1 + Pdv / 100)
            Else
              Kolk = (1 + Pdv / 100)
            End If
            .STMagCena = DokCena * Kolk
          End If
        End With
      Next
    End With
  End Sub

  ''' <summary>
  ''' This is the inverse of StaviCeniVoMagCeni. Here the warehouse checkbox decides the direction,
  ''' and the document price is rewritten from the warehouse price.
  ''' </summary>
  Public Sub StaviMagCeniVoDok()
    If bVoForma.MojDokr.Stavki Is Nothing Then Exit Sub
    With bVoForma.MojDokr
      Dim i As Int32
      For i = 0 To UBound(.Stavki)
        With .Stavki(i)
          Dim SifraArt As String = .STSifra_Art
          If SifraArt.Trim <> "" Then
            Dim MagCena As Decimal = .STMagCena
            Dim Pdv As Decimal = .STPOsn
            Dim Kolk As Decimal
            If bVoForma.chkSoDanok.CheckState = bVoForma.chkMagSoDanok.CheckState Then
              Kolk = 1
            ElseIf bVoForma.chkMagSoDanok.CheckState = CheckState.Checked Then
              Kolk = 1 / (1 + Pdv / 100)
            Else
              Kolk = (1 + Pdv / 100)
            End If
            .STDokCena = MagCena * Kolk
          End If
        End With
      Next
    End With
  End Sub

  ''' <summary>
  ''' Raises the document and warehouse prices by their own percentages; a percentage of 0 leaves
  ''' that price untouched. Results are rounded to one decimal, or six when Drzava is "BH".
  ''' </summary>
  Public Sub SrediZgolDat(ByVal ZgolDokCena As Int32, ByVal ZgolMagCena As Int32, ByVal PreciznoSoDDV As Boolean)
    If bVoForma.MojDokr.Stavki Is Nothing Then Exit Sub
    Dim i As Int32, ZgolDok As Int32 = 1
    Dim DokCena, MagCena As Decimal
    If TekParam.Drzava = "BH" Then ZgolDok = 6
    With bVoForma.MojDokr
      For i = 0 To UBound(.Stavki)
        With .Stavki(i)
          Dim SifraArt As String = .STSifra_Art
          If SifraArt.Trim <> "" Then
            DokCena = .STDokCena
            MagCena = .STMagCena
            If ZgolDokCena <> 0 Then
              DokCena = DokCena * (1 + Convert.ToDecimal(ZgolDokCena) / 100)
              ' Rounds the gross price to cents and converts it back to net, so the net result
              ' matches a gross price in whole cents before the final rounding.
              If PreciznoSoDDV Then
                DokCena = Math.Round(DokCena * (1 + .STPOsn / 100), 2)
                DokCena = DokCena / (1 + .STPOsn / 100)
              End If
              .STDokCena = Decimal.Round(DokCena, ZgolDok)
            End If
            If ZgolMagCena <> 0 Then
              MagCena = MagCena * (1 + Convert.ToDecimal(ZgolMagCena) / 100)
              If PreciznoSoDDV Then
                MagCena = Math.Round(MagCena * (1 + .STPOsn / 100), 2)
                MagCena = MagCena / (1 + .STPOsn / 100)
              End If
              .STMagCena = Decimal.Round(MagCena, ZgolDok)
            End If
          End If
        End With
      Next
    End With
  End Sub

  ''' <summary>
  ''' Adds or removes the item's tax from the document price of the given document, not necessarily
  ''' the form's, and rounds to six decimals.
  ''' </summary>
  Public Sub SvediCeniDodajDanok(ByVal DodajDanok As Boolean, ByVal TekDokr As BazaDokr)
    If TekDokr.Stavki Is Nothing Then Exit Sub
    Dim i As Int32
    With TekDokr
      For i = 0 To UBound(.Stavki)
        With .Stavki(i)
          Dim SifraArt As String = .STSifra_Art
          If SifraArt.Trim <> "" Then
            Dim TPrice As Decimal
            If DodajDanok Then
              TPrice = .STDokCena * (1 + .STPOsn / 100)
            Else
              TPrice = .STDokCena / (1 + .STPOsn / 100)
            End If
            .STDokCena = Math.Round(TPrice, 6)
          End If
        End With
      Next
    End With
  End Sub

  ''' <summary>
  ''' Runs when the grid moves to a new row. Pole without a row index reads the article code of the
  ''' current row. The article's extra fields are looked up first, then the derived values and
  ''' totals are recalculated and shown, and the barcode and pending-line flags are reset.
  ''' </summary>
  Private Sub MojList_VoNovaRedica(ByVal KojaRedica As Integer) Handles MojList.VoNovaRedica
    Dim SifraArt As String = MojList.Pole("sifra_art")
    NajdiDodPolinja(SifraArt, False, False)
    NajdiPrimaPolinja(SifraArt)
    PrikDodPolinja()
    PresmRazlCena()
    PresmPakuv(False)
    PresmTez()
    PresmDanEdIVkupno()
    FcePresm()
    PrikSumi()
    bImaDaOdisNaLin = 0
    Me.txtSifraArt.OdBarKodDali = False
    VidiFlexPakuvMaska(False)
    PredlDobavFlex(KojaRedica)
  End Sub

End Class
