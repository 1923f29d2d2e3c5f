' Builds the invoice section of the work-order form, tracks which panel and grid has focus, and
' recalculates item-line prices and totals. Entering a header field clears every active flag and
' hides the sub-panels. Entering a grid or invoice field sets that area's flag. The form's KeyDown
' handler reads these flags to choose what F4 to F9 do. Leaving the quantity, price, discount or
' packaging fields recomputes the dependent fields; in AutoAuto mode, VAT from
' MojRabNal.FixDDVProc is included. PrikSumi totals every line through IznosRed.
Imports System.Data.OleDb
Imports ADOR

Partial Public Class MaskRabNServis
 Inherits MaskOpst

 ''' <summary>
 ''' Places the panel at a fixed spot, then lays out the invoice fields. The container and group
 ''' calls stay in this order, and each field helper runs between NovGroup and ZavrsiGroup.
 ''' </summary>
 Private Sub OtvoriListaFakt(ByVal VoPanel As Panel)
  VoPanel.Location = New Point(0, 175)
  VoPanel.Size = New Size(890, 450)

  Dim TekTop As Integer, ImaKoef As Boolean, RedDodMJ As Control()
  Dim btnOpt As Button
  ImaKoef = True
  If bSistemAlt = "1" OrElse bSistemAlt = "2" OrElse bSistemAlt = "4" Then ImaKoef = False
  NovContainer(VoPanel)
  NovGroup(grboxFakt)

  DodPoleOpis("servisiral", 4, lblRabotnik2, txtRabotnik2, lblImeRab2, 10)
  ' The date boxes are created before DodPole receives them, so the layout gets live instances.
  txtDatPocServ = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema, False)
  txtDatKrServ = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema, False)
  txtDatIzdav = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema, False)
  DodPole("primeno-vreme", 9, lblDatPocServ, txtDatPocServ)
  DodPoleDesnoTxt(2, 6, lblPocMin, txtPocMin)
  DodPole("predadeno-vreme", 9, lblDatIzdav, txtDatIzdav)
  DodPoleDesnoTxt(2, 6, lblKrMin, txtKrMin)
  DodPole("traenje-vreme", 6, lblDolzMin, txtDolzMin)
  NadoluTek(1)

  ' The VAT-paid checkbox exists only in AutoAuto mode, the same mode in which line values include
  ' VAT.
  If TekParam.AutoAuto Then DodPole("mp-platen-ddv", 2, lblPlatenDDV, chkPlatenDDV) : lblPlatenDDV.AutoSize = True

  ' The confirm button sits at a fixed top of 200 inside the group. Its F9 caption matches the F9
  ' branch of the KeyDown handler.
  TekTop = 200
  btnOpt = btnFaktPotv
  With btnOpt
   .BackColor = ObrOpst.BojaPozadinaObr
   .Size = New Size(150, 50)
   .Text = resTek.GetStrRob("potvrda") & " (F9)"
   .Location = New Point(40, TekTop)
  End With
  grboxFakt.Controls.AddRange(New Control() {btnFaktPotv})
  ZavrsiGroup(600)
  ' Set after ZavrsiGroup, so this height is the one that remains.
  grboxFakt.Height = 300
  DefContainer()
 End Sub

 Private Sub PrikDodPolinja()
 End Sub


 ''' <summary>
 ''' Sorts the controls into focus groups. Header fields reset all flags, grid fields set their own
 ''' grid's flag, and Escape in a grid field sends focus back to that grid.
 ''' </summary>
 Private Sub DodajHandleri()
  ' popolnetVali
  AddHandler txtSifOETros.Enter, AddressOf Pole_Enter
  AddHandler txtBrRabNal.Enter, AddressOf Pole_Enter
  AddHandler txtDatOtv.Enter, AddressOf Pole_Enter
  AddHandler txtDatZatv.Enter, AddressOf Pole_Enter
  AddHandler txtSifKup.Enter, AddressOf Pole_Enter
  AddHandler txtImeKlient.Enter, AddressOf Pole_Enter
  AddHandler txtDogovor.Enter, AddressOf Pole_Enter
  AddHandler txtPonuda.Enter, AddressOf Pole_Enter
  AddHandler txtGarancija.Enter, AddressOf Pole_Enter
  AddHandler txtOpis.Enter, AddressOf Pole_Enter
  AddHandler txtRabotnik.Enter, AddressOf Pole_Enter
  AddHandler txtZabel.Enter, AddressOf Pole_Enter
  AddHandler txtOpis_RabN.Enter, AddressOf Pole_Enter
  AddHandler txtSifProiz.Enter, AddressOf Pole_Enter
  AddHandler txtSerBr.Enter, AddressOf Pole_Enter
  AddHandler txtSerBr1.Enter, AddressOf Pole_Enter

  ' dijalog servis
  AddHandler optServis.Enter, AddressOf Pole_Enter
  AddHandler optVoPogon.Enter, AddressOf Pole_Enter
  AddHandler optKlima.Enter, AddressOf Pole_Enter

  ' faktura
  If TekParam.AutoAuto Then
   ' In AutoAuto mode, focusing the invoice fields shows the invoice panel. Otherwise they act as
   ' header fields and hide it.
   AddHandler txtRabotnik2.Enter, AddressOf Pole_Enter_Fakt
   AddHandler txtDatPocServ.Enter, AddressOf Pole_Enter_Fakt
   AddHandler txtDatKrServ.Enter, AddressOf Pole_Enter_Fakt
   AddHandler txtDatIzdav.Enter, AddressOf Pole_Enter_Fakt
  Else
   AddHandler txtRabotnik2.Enter, AddressOf Pole_Enter
   AddHandler txtDatPocServ.Enter, AddressOf Pole_Enter
   AddHandler txtDatKrServ.Enter, AddressOf Pole_Enter
   AddHandler txtDatIzdav.Enter, AddressOf Pole_Enter
  End If
  AddHandler optAltServis.Enter, AddressOf Pole_Enter
  AddHandler optAltMont.Enter, AddressOf Pole_Enter
  AddHandler optAltDeMont.Enter, AddressOf Pole_Enter


  ' stavki
  AddHandler txtSifArt.Enter, AddressOf Pole_Enter2
  AddHandler txtImeArt.Enter, AddressOf Pole_Enter2
  AddHandler txtKolic.Enter, AddressOf Pole_Enter2
  AddHandler txtPakuv.Enter, AddressOf Pole_Enter2
  AddHandler txtCena.Enter, AddressOf Pole_Enter2
  AddHandler txtRabTros.Enter, AddressOf Pole_Enter2
  AddHandler txtCenPoRab.Enter, AddressOf Pole_Enter2
  AddHandler txtKrVredn.Enter, AddressOf Pole_Enter2
  AddHandler txtCenaR.Enter, AddressOf Pole_Enter2

  ' crtez-stavki
  AddHandler txtPozDog.Enter, AddressOf Pole_EnterDog
  AddHandler txtKolDog.Enter, AddressOf Pole_EnterDog
  AddHandler txtOpisDog.Enter, AddressOf Pole_EnterDog

  ' rabotni-casovi
  If TekParam.Zemjod = "D" Then
   ' Work-hour handlers are attached only when Zemjod is "D", the same condition the F6 branch
   ' tests.
   AddHandler txtSifRab.Enter, AddressOf Pole_EnterRabCasovi
   AddHandler txtDatum.Enter, AddressOf Pole_EnterRabCasovi
   AddHandler txtOperacija.Enter, AddressOf Pole_EnterRabCasovi
   AddHandler txtRabCasovi.Enter, AddressOf Pole_EnterRabCasovi
   AddHandler txtCenaCas.Enter, AddressOf Pole_EnterRabCasovi
  End If

  ' stavki
  AddHandler txtSifArt.KeyDown, AddressOf Pole_KeyDown2
  AddHandler txtImeArt.KeyDown, AddressOf Pole_KeyDown2
  AddHandler txtKolic.KeyDown, AddressOf Pole_KeyDown2
  AddHandler txtPakuv.KeyDown, AddressOf Pole_KeyDown2
  AddHandler txtCena.KeyDown, AddressOf Pole_KeyDown2
  AddHandler txtRabTros.KeyDown, AddressOf Pole_KeyDown2
  AddHandler txtCenPoRab.KeyDown, AddressOf Pole_KeyDown2
  AddHandler txtKrVredn.KeyDown, AddressOf Pole_KeyDown2
  AddHandler txtCenaR.KeyDown, AddressOf Pole_KeyDown2

  '   crtez-stavki
  AddHandler txtPozDog.KeyDown, AddressOf Pole_KeyDownDog
  AddHandler txtKolDog.KeyDown, AddressOf Pole_KeyDownDog
  AddHandler txtOpisDog.KeyDown, AddressOf Pole_KeyDownDog
 End Sub

 ''' <summary>
 ''' Clears all four flags and hides all four panels, so F5, F6 and F9 afterwards pass True to their
 ''' handlers.
 ''' </summary>
 Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
  bGridAktiven = False : pnlStavki.Visible = False
  bGridAktivenDog = False : pnlStavDog.Visible = False
  bGridAktRabCasovi = False : pnlRabCasovi.Visible = False
  bFaktAktiven = False : pnlFaktura.Visible = False
 End Sub
 ''' <summary>
 ''' Same reset as Pole_Enter, except the invoice panel stays visible and its flag is set.
 ''' </summary>
 Private Sub Pole_Enter_Fakt(ByVal sender As Object, ByVal e As System.EventArgs)
  bGridAktiven = False : pnlStavki.Visible = False
  bGridAktivenDog = False : pnlStavDog.Visible = False
  bGridAktRabCasovi = False : pnlRabCasovi.Visible = False
  bFaktAktiven = True : pnlFaktura.Visible = True
 End Sub
 ''' <summary>
 ''' Sets only the item flag. The other flags are cleared only by Pole_Enter and Pole_Enter_Fakt.
 ''' </summary>
 Private Sub Pole_Enter2(ByVal sender As Object, ByVal e As System.EventArgs)
  bGridAktiven = True
 End Sub

 Private Sub Pole_EnterDog(ByVal sender As Object, ByVal e As System.EventArgs)
  bGridAktivenDog = True
 End Sub

 Private Sub Pole_EnterRabCasovi(ByVal sender As Object, ByVal e As System.EventArgs)
  bGridAktRabCasovi = True
 End Sub

 Private Sub Pole_KeyDown2(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
  ' Escape returns focus to the "sifra_art" cell, and the key is consumed.
  If e.KeyValue = Keys.Escape Then lstStavki.VratiSeVoKelija("sifra_art") : e.Handled = True
 End Sub

 Private Sub Pole_KeyDownDog(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
  If e.KeyValue = Keys.Escape Then lstStavDog.VratiSeVoKelija("pozsif") : e.Handled = True
 End Sub

 ''' <summary>
 ''' On moving to another row, reloads the article's extra fields, recomputes packages from quantity
 ''' and refreshes the total.
 ''' </summary>
 Private Sub lstStavki_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstStavki.VoNovaRedica
  NajdiDodPolinja(lstStavki.Pole("sifart"), False)
  PrikDodPolinja()
  PresmPakuv()
  PrikSumi(lstStavki)
 End Sub
 Private Sub lstRabCasovi_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstRabCasovi.VoNovaRedica
  Dim Rab As String
  ' Reads the worker code of the row after KojaRedica. When it is empty, the date defaults to the
  ' work order's opening date.
  Rab = lstRabCasovi.Pole("sif-rab", KojaRedica + 1)
  If Rab = "" Then txtDatum.DatumBox.Value = txtDatOtv.Value
 End Sub

 Private Sub PrikSumi(ByVal lstOpst As NasLstEd)
  Dim i As Integer, BrRedici As Integer
  Dim IznosRedica, ZbirRedici As Decimal
  BrRedici = lstOpst.BrojNaRedici
  ZbirRedici = 0
  For i = 1 To BrRedici
   IznosRed(IznosRedica, lstOpst, i)
   ZbirRedici = ZbirRedici + IznosRedica
  Next i

  ZbirRedici = Decimal.Round(ZbirRedici, TekParam.ZaokrFra)
  lblDokVr2.Text = ZbirRedici.ToString(bSumaFormat)
 End Sub

 ''' <summary>
 ''' A row with a blank article code counts as 0. Example: qty 2, price 100, discount 10 gives
 ''' 2*100*0.9 = 180.00. With AutoAuto and an 18% VAT rate it gives 2*100*1.18*0.9 = 212.40. Each
 ''' line is rounded to 2 decimals before it is summed.
 ''' </summary>
 Private Sub IznosRed(ByRef IznosDok As Decimal, ByVal lstOpst As NasLstEd, ByVal KojRed As Integer)
  Dim Sif As String, noKol As Decimal, noCena As Decimal, rabatZaTros As Decimal
  With lstOpst
   Sif = .Pole("sifart", KojRed).Trim
   If Sif = "" Then IznosDok = 0 : Exit Sub
   noKol = Konv.TxtVoDec(.Pole("kolic", KojRed))
   noCena = Konv.TxtVoDec(.Pole("cena", KojRed))
   rabatZaTros = Konv.TxtVoDec(.Pole("rabtros", KojRed))
   If TekParam.AutoAuto Then
    IznosDok = Decimal.Round(noKol * noCena * (1 + MojRabNal.FixDDVProc() / 100) * (1 - rabatZaTros / 100), 2)
   Else
    IznosDok = Decimal.Round(noKol * noCena * (1 - rabatZaTros / 100), 2)
   End If
  End With
 End Sub

 ''' <summary>
 ''' Attached to the form's own KeyDown. Alt+F7 is tested before plain F7 because the plain F7
 ''' branch ignores Alt. Each listed key is marked handled even when its flag blocks the action.
 ''' </summary>
 Private Sub lstStavki_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
  If e.KeyCode = Keys.F4 AndAlso Not e.Alt Then
   If bGridAktiven Then PrikKartica(txtSifOETros.Text, txtSifArt.Text.Trim)
   e.Handled = True
   Return

  ElseIf e.KeyCode = Keys.F7 AndAlso e.Alt Then
   PrikZaliha(Nothing, Nothing)
   e.Handled = True
   Return

  ElseIf e.KeyCode = Keys.F7 Then
   If bGridAktiven Then PrikSiteOeZaliha(txtSifArt.Text.Trim, txtImeArt.Text.Trim)
   e.Handled = True
   Return

  ElseIf e.KeyCode = Keys.F6 Then
   If TekParam.Zemjod = "D" Then
    ' Passes False when the matching grid is active and True otherwise, using the same pattern as
    ' F5 and F9.
    If bGridAktRabCasovi Then CistoRabCasoviVnesi(False) Else CistoRabCasoviVnesi(True)
   Else
    If bGridAktivenDog Then CistoStavkiDogVnesi(False) Else CistoStavkiDogVnesi(True)
   End If
   e.Handled = True
   Return


  ElseIf e.KeyCode = Keys.F5 Then
   If bGridAktiven Then CistoTrosociVnesi(False) Else CistoTrosociVnesi(True)
   e.Handled = True
   Return

  ElseIf e.KeyCode = Keys.F9 Then
   If bFaktAktiven Then CistoFaktVnesi(False) Else CistoFaktVnesi(True)
   e.Handled = True
   Return
  End If

 End Sub

 Private Sub PrikKartica(ByVal OeSega As String, ByVal ArtSega As String)
  ' Shows the card only if Izbor.Opcii returns True. The first argument is "G" when EkranDef is
  ' "D", otherwise "E".
  If Izbor.Opcii("KartArt", "OrgEd", OeSega, "OrgEd", 3) Then
   Dim tRob As String
   If TekParam.EkranDef = "D" Then tRob = "G" Else tRob = "E"
   IzvMater.KarticaArt(tRob, OeSega, ArtSega, "", "", "", RastiOpagja.Opagjacki, "", DaNe.Ne, "", DaNe.Ne)
  End If
 End Sub
 Private Sub PrikSiteOeZaliha(ByVal wSifArt As String, ByVal wImeArt As String)
  ' A blank article code only beeps, and no dialog opens.
  If wSifArt = "" Then Beep() : Exit Sub
  Dim PrikZalSiteOe As New PrikZalSiteOe(wSifArt, wImeArt)
  PrikZalSiteOe.ShowDialog()
 End Sub

 ''' <summary>
 ''' Leave handlers always return True, so focus is never held. A blank article clears the line
 ''' value instead of computing it.
 ''' </summary>
 Private Function txtKolic_Izlez() As Boolean
  Dim Art As String = txtSifArt.Text.Trim
  If Art = "" Then PrikNulaVredn() : Return True
  PresmPakuv()
  PresmVrednTros()
  Return True
 End Function

 Private Function txtCena_Izlez() As Boolean
  PresmDrugiCeni()
  PresmVrednTros()
  Return True
 End Function

 Private Function txtCenaR_Izlez() As Boolean
  PresmRabatOdNetoCena()
  PresmCenaSoDDV()
  PresmVrednTros()
  Return True
 End Function

 Private Function txtRabTros_Izlez() As Boolean
  PresmDrugiCeni()
  PresmVrednTros()
  Return True
 End Function

 Private Function txtCenPoRab_Izlez() As Boolean
  PresmRabatObratno()
  PresmVrednTros()
  Return True
 End Function

 Private Sub PrikNulaVredn()
  txtKrVredn.Text = ""
 End Sub

 ''' <summary>
 ''' Uses the same formula as IznosRed, but without rounding the decimal. The "0.00" format rounds
 ''' only the shown text.
 ''' </summary>
 Private Sub PresmVrednTros()
  If TekParam.AutoAuto Then
   txtKrVredn.Text = (Konv.TxtVoDec(txtKolic.Text) * Konv.TxtVoDec(txtCena.Text) * _
     (1 + MojRabNal.FixDDVProc() / 100) * (1 - Konv.TxtVoDec(txtRabTros.Text) / 100)).ToString("0.00")
  Else
   txtKrVredn.Text = (Konv.TxtVoDec(txtKolic.Text) * Konv.TxtVoDec(txtCena.Text) * _
     (1 - Konv.TxtVoDec(txtRabTros.Text) / 100)).ToString("0.00")
  End If

 End Sub

 ''' <summary>
 ''' The net price must come first, because PresmCenaSoDDV works from the same price and discount.
 ''' </summary>
 Private Sub PresmDrugiCeni()
  'prv treba da se presmeta cenata sot rabat, pa posle so DDV...
  If TekParam.AutoAuto Then
   txtCenaR.Text = (Konv.TxtVoDec(txtCena.Text) * (1 - Konv.TxtVoDec(txtRabTros.Text) / 100)).ToString("0.####")
   PresmCenaSoDDV()
  End If

 End Sub

 Private Sub PresmCenaSoDDV()
  If TekParam.AutoAuto Then
   txtCenPoRab.Text = (Konv.TxtVoDec(txtCena.Text) * (1 + MojRabNal.FixDDVProc() / 100) * _
    (1 - Konv.TxtVoDec(txtRabTros.Text) / 100)).ToString("0.##")
  End If
 End Sub

 ''' <summary>
 ''' Discount = (1 - net / price) * 100. For example, price 100 and net 90 give 10. A zero price
 ''' leaves the discount blank instead of dividing by zero. The "#.##" format also shows a zero
 ''' discount as blank.
 ''' </summary>
 Private Sub PresmRabatOdNetoCena()
  If TekParam.AutoAuto Then
   If Konv.TxtVoDec(txtCena.Text) <> 0 Then
    txtRabTros.Text = ((1 - Konv.TxtVoDec(txtCenaR.Text) / _
        Konv.TxtVoDec(txtCena.Text)) * 100).ToString("#.##")
   Else
    txtRabTros.Text = ""
   End If
  End If
 End Sub


 ''' <summary>
 ''' Works backwards from the VAT-inclusive price. Example: 106.20 at 18% gives net 90, and
 ''' PresmRabatOdNetoCena then gives discount 10 from price 100.
 ''' </summary>
 Private Sub PresmRabatObratno()
  If TekParam.AutoAuto Then
   'cenata bez rabat se dobiva bez so DDV
   ' pa ja maknuvame DDVot

   txtCenaR.Text = (Konv.TxtVoDec(txtCenPoRab.Text) / _
     (1 + MojRabNal.FixDDVProc() / 100)).ToString("0.####")

   PresmRabatOdNetoCena()
  End If

 End Sub


 ''' <summary>
 ''' Packages = quantity / factor, only when packaging is on and the factor is positive. Example: 24
 ''' / 12 = 2.
 ''' </summary>
 Private Sub PresmPakuv()
  Dim reKol As Decimal
  If PakuvMaska = "D" AndAlso bTekFaktor > 0 Then
   reKol = Konv.TxtVoDec(txtKolic.Text)
   txtPakuv.Text = (reKol / bTekFaktor).ToString(bPakuvFormat)
  End If
 End Sub

 ''' <summary>
 ''' Reverse of PresmPakuv: quantity = packages * factor. A zero or negative package count leaves
 ''' the quantity unchanged.
 ''' </summary>
 Private Function txtPakuv_Izlez() As Boolean
  Dim reKolPak, reKol As Decimal
  Dim Art As String = txtSifArt.Text.Trim
  If Art = "" Then Return True
  If bTekFaktor <= 0 Then Return True
  reKolPak = Konv.TxtVoDec(txtPakuv.Text)
  If reKolPak > 0 Then
   reKol = reKolPak * bTekFaktor
   txtKolic.Text = reKol.ToString(bKolicFormat)
  End If
  Return True
 End Function

 ''' <summary>
 ''' Opens the stock report for the current cost-center code taken from txtSifOETros.
 ''' </summary>
 Private Sub PrikZaliha(ByVal sender As Object, ByVal e As System.EventArgs)
  Dim DtMesec As DaNe = DaNe.Ne
  IzvMater.ZalihaTek("E", txtSifOETros.Text, "", "", "", "", "", "", Podreduvanje.PoSifra, KojaZaliha.NeNula, DaNe.Da, DtMesec, _
     "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, KojaCena.Osnovna, DaNe.Ne, DaNe.Da, DaNe.Ne, "6", DaNe.Da, "", "", "", "", "", _
     DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, GrupirajPo.PoNisto, "", "", "", "", "", "", "", DaNe.Ne, "", "", "", "", "")
 End Sub

 ''' <summary>
 ''' Always allows the move to a new row.
 ''' </summary>
 Private Function OdiVoNovRed2(ByVal OdRed As Integer) As Boolean
  Return True
 End Function


 ''' <summary>
 ''' Passes the article code and the force flag straight to SpecDodPolinja.
 ''' </summary>
 Private Sub NajdiDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean)


  SpecDodPolinja(wSifArt, DrugArtiklPaZatoaForsiraj)

 End Sub
End Class
