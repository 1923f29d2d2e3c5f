' Loads an order object (MojNar) into the order entry form and decides whether it may be edited.
' OdPocetok resets the object and its item grid, then runs the same fill path that the
' MojNar.DodeliOdObj event uses, and finally sets focus according to the order sub-type.
' CistoMojNarDodeli copies the object's fields into the controls, applies tax-flag defaults for
' new orders, and runs a chain of status checks that call Ponisti_Akc when editing is refused.
' DodeliAdhOdScanpal takes a new number from SledenBroj while keeping the loaded items, and
' MarkNarSts asks a stored procedure whether the order is marked.
Imports System.Data.SqlClient


Partial Public Class MaskNar
  Inherits MaskOpst



  ''' <summary>
  ''' Each customer-specific text is cleared after the emptied object has been copied into the form,
  ''' so no values from the previous order remain.
  ''' </summary>
  Protected Overrides Sub OdPocetok()
    MojNar.Odnovo()
    MatStavki.StavkiOdPocetok()
    MojNar_DodeliOdObj()
    TekProm.KoiOeZalF12 = ""
    SegaKomintKDrugo1 = ""
    SegaKomintKDrugo2 = ""
    SegaKomintSlobRabat = ""
    InicDNVrski()

    ' Sub-type "S" fills defaults and focuses the number field when bDefNar2 is blank or
    ' bNarSamoDat is "D", and the code field otherwise. "TN" fills its own defaults. Any other
    ' sub-type focuses the org unit field, but only when that field is visible and enabled.
    If PodTipNar = "S" Then
      PopolniOeDok()
      PopolniDrugoDef()
      If bDefNar2.Trim = "" Or bNarSamoDat = "D" Then
        Me.ActiveControl = txtBroj_nar
      Else
        Me.ActiveControl = txtSifra_nar
      End If
    ElseIf PodTipNar = "TN" Then
      PopolniDefTN()
    Else
      If txtSifra_oe.Visible And txtSifra_oe.Enabled Then
        If bPredlDefNar = "D" Then PrikOeDok()
        Me.ActiveControl = txtSifra_oe
      End If
    End If
    ProcitavFiksniSega = False
    TekOpcijaFixCena = -100
    ' When input is restricted to one org unit, the code is forced in and its Validated handler is
    ' called directly so that dependent data loads as if the user had typed it.
    If Zemi.OgraniciSamoNaOrgedVns <> "" Then
      txtSifra_oe.Text = Zemi.OgraniciSamoNaOrgedVns.Trim
      txtSifra_oe_Validated(Nothing, Nothing)
    End If
    If Zemi.DozvoleniNarDok.Trim <> "" Then
      ' The first allowed document type is preselected.
      txtSifra_nar.Text = DozvNarDok(0)
    End If
  End Sub


  Public Sub NeutralizirajPozicija()
    ' Pending window messages are pumped before and after the focus move so that the move and any
    ' events it raises are processed before returning.
    System.Windows.Forms.Application.DoEvents()
    Me.ActiveControl = txtSifra_kup
    System.Windows.Forms.Application.DoEvents()
  End Sub

  Public Sub DodeliAdhOdScanpal(ByVal wBeseKup As String, ByVal wBeseDat As Date)
    System.Windows.Forms.Application.DoEvents()
    ' The items are saved before SledenBroj runs and are put back afterwards, so the scanned items
    ' survive even if that call resets Stavki.
    Dim w As StaNaracki() = MojNar.Stavki
    MojNar.Broj_Nar = MojNar.SledenBroj()
    MojNar.Stavki = w
    MojNar.Sifra_Kup = wBeseKup
    MojNar.Datum_dok = wBeseDat
    System.Windows.Forms.Application.DoEvents()
    MojNar_DodeliOdObj()
    MatStavki.ZemiStavkiOdObj(MojNar)
    System.Windows.Forms.Application.DoEvents()
  End Sub

  Protected Sub MojNar_DodeliOdObj() Handles MojNar.DodeliOdObj
    CistoMojNarDodeli()
    ' The org unit code is recorded after every fill, so F12 lookups use the loaded order's unit.
    TekProm.KoiOeZalF12 = txtSifra_oe.Text
  End Sub

  Private Sub CistoMojNarDodeli()
    ' ap is compared with the results of the UnvNarForm checks below, so "= ap" simply tests for
    ' True.
    Const ap As Boolean = True
    Dim ss As String, w As String
    SegaCeniKomintTend = False

    With MojNar
      txtSifra_oe.Text = .Sifra_oe
      txtSifra_nar.Text = .Sifra_Nar
      txtBroj_nar.Text = .Broj_Nar
      txtSifra_kup.Text = .Sifra_Kup

      lstObj.BrisiCelaLista()

      ' For sub-type "K", the rep field is filled only when KomercBrzNar is "D".
      If PodTipNar = "K" Then
        If KomercBrzNar = "D" Then
          txtSifra_Pat.Text = .Sifra_Pat
        End If
      Else
        txtSifra_Pat.Text = .Sifra_Pat
      End If
      txtKojaSmetka.Text = .KojaSmetka
      txtIdentif_br.Text = .Identif_Br
      txtProekt.Text = .Broj_Proekt
      If ProektVoDokr = "D" Then
        lblImeBrProekt.Text = BazaProekt.ImeDaj(.Broj_Proekt)
      End If
      lbltxtGarancija.Text = ""

      ' New date-only orders default to tomorrow and shift "1". This is set before the date
      ' controls are filled so that they show it.
      If PodTipNar = "S" AndAlso bNarSamoDat = "D" AndAlso MojNar.SostObj = SostDataObj.DefiniranNov Then
        MojNar.Datum_dok = Date.Today.AddDays(1)
        MojNar.Smena = "1"
      End If

      txtDatum_dok.Value = .Datum_dok
      txtSmena.Text = .Smena
      txtRok.Text = .Rok.ToString
      ' The due date is the document date plus Rok days, e.g. a date of the 10th with Rok 15 gives
      ' the 25th.
      txtDatum_dosp.Value = .Datum_dok.AddDays(.Rok)
      txtUces.Text = .Uces.ToString
      txtKasa.Text = .Kasa.ToString
      txtNivo.Text = .Sifra_Nivo
      txtKurs.Text = .Kurs.ToString
      lbltxtSaldo.Text = ""
      lbltxtSaldo.BackColor = lblSaldo.BackColor
      PresmDospevanje(True)

      If .DanDokCena = "D" Then
        chkSoDanok.Checked = True
      Else
        chkSoDanok.Checked = False
      End If

      If .DanMagCena = "D" Then
        chkMagSoDanok.Checked = True
      Else
        chkMagSoDanok.Checked = False
      End If

      ' A Kod_Danok of "C" leaves the box unchecked, and any other value, including blank, checks
      ' it.
      If .Kod_Danok = "C" Then
        chkPlatenDDV.Checked = False
      Else
        chkPlatenDDV.Checked = True
      End If

      ' For new orders the stored tax flags are overridden. With DM5 or UpMal, document prices are
      ' without tax and stock prices with tax. Otherwise both follow OEDanCena.
      If .SostObj = SostDataObj.DefiniranNov Then
        If TekParam.DM5 = "D" OrElse TekParam.UpMal Then
          chkSoDanok.Checked = False
          chkMagSoDanok.Checked = True
        Else
          If .OEDanCena = "D" Then
            chkSoDanok.Checked = True
            chkMagSoDanok.Checked = True
          Else
            chkSoDanok.Checked = False
            chkMagSoDanok.Checked = False
          End If
        End If
        chkPlatenDDV.Checked = True
      End If

      SlobTekst.Text = .TekstPosle
      SlobTekstG.Text = .TekstPred
      SlobTekstUsl.Text = ""


      If txtSifra_nar.Text.Trim = "" Then lblImeDok.Text = ""
      If txtSifra_oe.Text.Trim = "" Then lblImeOrg.Text = ""

      If Not .Sifra_Kup.Trim = "" Then
        ZemiListaObj(.Sifra_Kup, .Sifra_Obj, False, Nothing, ss)
        lbltxtGarancija.Text = PresmGaranc(.Sifra_Kup).ToString
      End If
      KObjSifraKupCen = ""
      ' The object validation is run only when Sifra_Obj converts to a positive integer and
      ' KObjZemiOdDrCen is "D".
      If Konv.TxtVoInt(.Sifra_Obj) > 0 AndAlso KObjZemiOdDrCen = "D" Then
        lstObj_Validated(Nothing, Nothing)
      End If
      ' bSeLoadira is True only while the expected-date controls are being set.
      bSeLoadira = True
      txtDat_Ocek.Value = .Dat_Ocek
      chkDat_Ocek_Dali.Checked = MojNar.Dat_Ocek_Dali
      bSeLoadira = False

      lblImeKup.Text = ""
      lblImePat.Text = ""
      lblImeNivo.Text = ""

      txtPrev.Text = .Sifra_Prev

      ' Items are read into the grid only for orders loaded from the database. Under DM5, weekly
      ' sales are filled first.
      If MojNar.SostObj = SostDataObj.DefiniranOdBaza Then
        If TekParam.DM5 = "D" Then
          MatStavki.NapolniNedelnaProd(txtSifra_kup.Text.Trim, MojNar.Sifra_oe, MojNar.Sifra_Nar, txtFloatingWait, txtSifra_kup)
        End If
        MatStavki.ZemiStavkiOdObj(MojNar)
      End If

      bSkeniranaNar = False
      ' For existing orders the checks run in order: split, realized, has Sifra_Prev (when
      ' ZabrIzmenaImaPrev is "D"), scanned items (the user may confirm), the IzmMatPredupredi
      ' prompt when not called from another form, and another operator's order. The first failure
      ' cancels and leaves the sub.
      If MojNar.SostObj = SostDataObj.DefiniranOdBaza Then
        If UnvNarForm.DaliPodelenaNaracka(.NarID) = ap Then
          Msg.Por("nar-izmPodel-ne")
          Ponisti_Akc(True)
          Exit Sub
        End If
        If UnvNarForm.DaliRealiziranaNaracka(.NarID) = ap Then
          Msg.Por("nar-izmReal-ne")
          Ponisti_Akc(True)
          Exit Sub
        End If

        If ZabrIzmenaImaPrev = "D" AndAlso MojNar.Sifra_Prev.Trim <> "" Then
          Msg.Por("naracka_ima_prev")
          Ponisti_Akc(True)
          Exit Sub
        End If

        Dim ii As Integer = 0
        If UnvNarForm.ProveriSkeniranoPoNaracka(MojNar.NarID, ii) = ap Then
          Dim sPor As String = PrefixNeKod & resTek.GetStrRob("m-imaMagStavkiNar")
          ' The "__" placeholder in the message is replaced by the count ii that the scan check
          ' returns.
          sPor = sPor.Replace("__", ii.ToString)
          If Not Msg.Norrelor(sPor, DaNe.Ne, True) Then
            Ponisti_Akc(True)
            Exit Sub
          End If
        End If

        If TekParam.IzmMatPredupredi AndAlso bPovikanOdForm Is Nothing Then
          If Not DaliDaProdolziSoIzm() Then
            Ponisti_Akc()
            Exit Sub
          End If
        End If

        ' The operator comparison ignores case, and the user "naradmin" bypasses it.
        If IzmenaTugaNar = "N" AndAlso MojNar.SifraOper.ToLower <> ImeNaUserot.ToLower _
           AndAlso ImeNaUserot.ToLower <> "naradmin" Then
          Msg.Kazi("izmena-tuga-nar-ne", ".(" & MojNar.SifraOper & ")")
          Ponisti_Akc()
          Exit Sub
        End If
      End If
      If MojNar.SostObj = SostDataObj.DefiniranNov Then
        If TekParam.DM5 = "D" OrElse TekParam.UpMal Then
          chkSoDanok.Checked = False
          ' A new type "26" order for an org code of up to two characters gets a fixed read-only
          ' customer, e.g. org "5" gives "009005".
          If MojNar.Sifra_Nar = "26" AndAlso MojNar.Sifra_oe.Length <= 2 Then
            MojNar.Sifra_Kup = "0090" & MojNar.Sifra_oe.PadLeft(2, "0"c)
            ZemiListaObj(MojNar.Sifra_Kup, MojNar.Sifra_Obj, False, Nothing, "")
            txtSifra_kup.ReadOnly = True
            txtSifra_kup.Text = MojNar.Sifra_Kup
            lblImeKup.Text = BazaKomint.ImeDaj(MojNar.Sifra_Kup)
          End If
        End If
      End If

      If TekParam.DM5 = "D" OrElse TekParam.UpMal Then
        If (MojNar.SostObj = SostDataObj.DefiniranNov OrElse MojNar.SostObj = SostDataObj.DefiniranOdBaza) Then
          Dim wDaliNov As Boolean = False
          If MojNar.SostObj = SostDataObj.DefiniranNov Then wDaliNov = True
          ' w receives the refusal text that is shown to the user.
          If Not UnvDokNarVrski.MozeVnesIzmNar(MojNar.Sifra_oe, MojNar.Sifra_Nar, MojNar.Broj_Nar, w, wDaliNov) Then
            MessageBox.Show(w)
            Ponisti_Akc()
            Exit Sub
          End If
        End If
      End If

      ' Unlike the checks above, these do not exit, so the price settings and general conditions
      ' below still run after Ponisti_Akc.
      If .Realiziran = "D" OrElse .Realiziran = "P" Then
        Msg.Por("RealDokNeMoze")
        Ponisti_Akc(True)
      ElseIf .Prenesen = "D" Then
        Msg.Por("prendoknemen")
        Ponisti_Akc(True)
      ElseIf .StatDokNar = "N" Then
        Msg.Por("narnal")
        Ponisti_Akc(True)
      ElseIf .DaliDev = "D" AndAlso .Sifra_Nar.Trim <> "" Then
        Msg.Por("tipnardev")
        txtSifra_nar.Text = ""
        MojNar.Sifra_Nar = ""
        Ponisti_Akc(True)
      ElseIf bZatvNar = "D" AndAlso .StatNar = "Z" Then
        Msg.Por("narzatv")
        Ponisti_Akc(True)
      End If

      If AvtNar = "D" AndAlso MarkNarSts(.NarID) Then
        Msg.Por("mark-nar")
        Ponisti_Akc(True)
      End If

      Dim wVleziCena As String, wVleziCenaM As String
      ' Any value other than "N", including blank, is passed as "D".
      If .VleziCena = "N" Then wVleziCena = "N" Else wVleziCena = "D"
      If .VleziCenaM = "N" Then wVleziCenaM = "N" Else wVleziCenaM = "D"
      MatStavki.PredvideniCeniStavi(wVleziCena, wVleziCenaM)
    End With

    PodigniRabatOpstiUslovi()
    PostaviAktPoleOpstiUslovi()
    BrisiListaOsnUslProd()


    Dim fVr As Integer
    ' For FirmaRPT "SWL" with document type 11 or 12 (text converted to an integer), the tax-paid
    ' box is cleared, so Kod_Danok becomes "C".
    If TekParam.FirmaRPT = "SWL" Then
      fVr = Konv.ObjVoInt(txtSifra_nar.Text)
      If fVr = 11 Or fVr = 12 Then
        chkPlatenDDV.Checked = False
        If chkPlatenDDV.Checked Then
          MojNar.Kod_Danok = ""
        Else
          MojNar.Kod_Danok = "C"
        End If
      End If
    End If
  End Sub

  Private Function MarkNarSts(ByVal wNarID As Integer) As Boolean
    Dim Vrati As String = ""
    Try
      Dim cmd As SqlCommand = New SqlCommand
      With cmd
        .Connection = cn
        .CommandType = CommandType.StoredProcedure
        .CommandText = "sp_ProvPoslStsNar"
        .Parameters.Clear()
        .Parameters.Add(New SqlParameter("@NarID", wNarID))
        .Parameters.Add("@MozeIzm", SqlDbType.Char, 1)
        .Parameters("@MozeIzm").Direction = ParameterDirection.Output

        .ExecuteNonQuery()

        Vrati = Konv.ObjVoStr(.Parameters("@MozeIzm").Value)
      End With

      If Vrati = "N" Then Return True Else Return False
    Catch ex As Exception
      MessageBox.Show(ex.Message)
      Return True
    End Try
  End Function
End Class
