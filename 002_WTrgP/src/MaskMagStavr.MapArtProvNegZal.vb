' Handles the order and stock checks of a single stock document: taking an order over into it,
' validating the expiry and SSCC fields, keeping stock from going negative, checks before a line
' is deleted, and linking and closing an order once the document is confirmed. cmdPrikNar_Click
' asks DajTipNarZaPrik for the order type, lists recent orders in a frmMatic dialog, reads the
' chosen order's keys and passes them to CistoPrevzOdNar. MapArtNapolni fills the shared
' MapArtDok/MapArtIma pair from the document's lines. ProvNegZal subtracts that map's net outflow
' from the entered quantity before comparing the result with the shown stock. txtRokRed_Enter
' saves bBeseRok, which txtRokRed_Izlez then compares against.
Imports System.Data.SqlClient

''' <summary>
''' Матична поединечна маска за влезно-излезни документи
''' </summary>
Partial Public Class MaskMagStavr
    Inherits MaskOpst


    '###############################################################
#Region " Spremanje na novi podatoci "
    '###############################################################

    Private Sub cmdPrikNar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrikNar.Click
      Dim oFormaPrikNar As frmMatic
      Dim r As SqlDataReader
      Dim Sqlc As SqlCommand
      Dim TmpNar As String
      Dim TmpNarID As Integer
      Dim TmpSifNar, TmpSifOENar, TmpBrNar As String
      Dim wTipNaracka As String = ""

      ' Orders can be taken over only when the document is in neither the DefiniranOdBaza nor the
      ' Nedefiniran state.
      If MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
         Msg.Por("prevznovdok")
         Exit Sub
      ElseIf MojDokr.SostObj = SostDataObj.Nedefiniran Then
         Msg.Por("prvozapnovdok")
         Exit Sub
      End If

      ' The Boolean result is ignored. If the lookup throws, wTipNaracka stays empty and the type
      ' filter below is sent as DBNull.
      DajTipNarZaPrik(txtSifOETros.Text, txtSifDok.Text, wTipNaracka)

      Sqlc = New SqlCommand
      With Sqlc
         .Connection = cn
         .CommandType = CommandType.StoredProcedure
         .CommandText = "sp_PreglNarKratok"
         .Parameters.Clear()
         ' For documents whose Sifra_Za is "3", a filled receiving unit is used; otherwise the
         ' cost unit is used.
         If MojDokr.Sifra_Za = "3" AndAlso txtSifOEPrim.Text <> "" Then
            .Parameters.Add(New SqlParameter("@Sifra_OE", txtSifOEPrim.Text))
         Else
            .Parameters.Add(New SqlParameter("@Sifra_OE", txtSifOETros.Text))
         End If
         .Parameters.Add(New SqlParameter("@Koi_TipNar", IIf(wTipNaracka = "", DBNull.Value, wTipNaracka)))
         '60 dena nanazad za neispolnetite naracki
         .Parameters.Add(New SqlParameter("@Datum_Od", DateTime.Today.AddDays(-60.0)))
         ' The window runs from today minus 60 days to today plus one, so orders dated today are
         ' included whatever their time part.
         .Parameters.Add(New SqlParameter("@Datum_Do", DateTime.Today.AddDays(1.0)))
         ' The customer filter is added only when a customer code is entered; otherwise the
         ' parameter is left out.
         If txtSifra_kup.Text <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Kup", txtSifra_kup.Text))
      End With

      ' The prepared command is passed to the dialog instead of being run here.
      oFormaPrikNar = New frmMatic("NARACKI", Sqlc)
      oFormaPrikNar.ShowDialog()
      If Not oFormaPrikNar.NarednaForma Is Nothing Then oForm.ActiveControl = oFormaPrikNar.NarednaForma
      ' Sifra holds the chosen order ID as text. Empty means nothing was chosen, and the later
      ' conversion to Integer relies on it being numeric.
      TmpNar = oFormaPrikNar.Sifra
      oFormaPrikNar.Close()

      If TmpNar <> "" Then
         TmpNarID = Konv.TxtVoInt(TmpNar)
         Sqlc = New SqlCommand()
         Try
            With Sqlc
               .Connection = cn
               .CommandType = CommandType.StoredProcedure
               .CommandText = "sp_PodigniNarackiSkrSoID"
               .Parameters.Clear()
               .Parameters.Add(New SqlParameter("@NarID", TmpNarID))
               r = .ExecuteReader
            End With
            ' Only the first row is read. If there is none, the three order keys stay Nothing and
            ' are still passed on.
            If r.Read Then
               TmpSifOENar = Konv.ObjVoStr(r("Sifra_OE"))
               TmpSifNar = Konv.ObjVoStr(r("Sifra_Nar"))
               TmpBrNar = Konv.ObjVoStr(r("Broj_Nar"))
            End If
            r.Close()
         Catch ex As Exception
            ' Close is wrapped in its own Try because r is still unassigned if ExecuteReader
            ' itself threw.
            Try : r.Close() : Catch : End Try
            MessageBox.Show(ex.Message)
         End Try
         CistoPrevzOdNar(TmpSifOENar, TmpSifNar, TmpBrNar)
      End If
    End Sub

    ''' <summary>
    ''' Returns True and passes back the order type from the output parameter through wSifNar.
    ''' Returns False on any database error and leaves wSifNar unchanged.
    ''' </summary>
    Private Function DajTipNarZaPrik(ByVal wSifOe As String, ByVal wSifDok As String, ByRef wSifNar As String) As Boolean
      Dim Sqlc As SqlCommand

      ' Under this firm setting, document codes 22 and 122 are looked up as 2 and 102. Because
      ' wSifDok is ByVal, the caller's value stays unchanged.
      If TekParam.FirmaRPT = "OBBEVIA" Then
         If wSifDok = "22" Then
            wSifDok = "2"
         ElseIf wSifDok = "122" Then
            wSifDok = "102"
         End If
      End If

      Try
         Sqlc = New SqlCommand()
         With Sqlc
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_DajTipNarZaPrik"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", wSifOe))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", wSifDok))
            .Parameters.Add(New SqlParameter("@Sifra_Nar", SqlDbType.Int))
            .Parameters("@Sifra_Nar").Direction = ParameterDirection.Output
            .ExecuteNonQuery()
            wSifNar = Konv.ObjVoStr(.Parameters("@Sifra_Nar").Value)
         End With
      Catch ex As Exception
         Return False
      End Try
      Return True
    End Function

#End Region


    ''' <summary>
    ''' When WHMNov10 is on and its start date is later than the default date, entering the mask
    ''' shrinks the form's left panel.
    ''' </summary>
    Private Sub MaskGKNal_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
      If TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > Konv.DefDatum Then
         oForm.LevPanelGolemina(False)
      End If
    End Sub

#Region " Rok na traenje validaciona funkcija "

    ''' <summary>
    ''' Under the same WHM10 condition, a non-empty expiry must be exactly six characters long and
    ''' pass BazaMagStavr.ProveriDatum. An empty value always passes this part.
    ''' </summary>
    Private Function txtRokRed_Izlez() As Boolean
      If TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > Konv.DefDatum Then
         If txtRokRed.Text <> "" Then
            If txtRokRed.Text.Length <> 6 Then
               Msg.Por("mora-ggmmdd")
               Return False
            End If
            If Not BazaMagStavr.ProveriDatum(txtRokRed.Text.Substring(0, 6)) Then
               Msg.Por("dat-ok")
               Return False
            End If
         End If
      End If

      ' With SSCC on, a stored incoming document with a positive sign may not change an expiry
      ' that already had a value on entering the field. Retyping the same value, trimmed, passes;
      ' clearing it does not.
      If TekParam.DaliSSCC = "D" And _
             MojDokr.VlIzl = "V" AndAlso _
             MojDokr.Znak > 0 AndAlso _
             MojDokr.SostObj = SostDataObj.DefiniranOdBaza AndAlso _
             bBeseRok.Trim <> txtRokRed.Text.Trim AndAlso bBeseRok.Trim <> "" Then
         Msg.Por("nemozeprom-rok")
         Return False
      End If

      Return True
    End Function

    Private Sub txtRokRed_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRokRed.Enter
      ' Stores the value on entry so the exit check can tell whether it changed.
      bBeseRok = txtRokRed.Text
    End Sub

#End Region

#Region "Suma reserviranost"

    ''' <summary>
    ''' Each line's quantity, multiplied by the normalised sign, is added under its article code via
    ''' ProvMinusJako.DodajKolic into the VoKolicPreth slot. A False flag, no strict control, or no
    ''' lines clears the map instead. For example, mZnak 3 becomes 1 and mZnak -5 becomes -1, so
    ''' only the direction carries over.
    ''' </summary>
    Public Sub MapArtNapolni(ByVal Napolni As Boolean, ByVal acStavki() As Stavr, ByVal mZnak As Integer, ByVal wSifOe As String, ByVal wSifZa As String)
      Dim f As Integer
      If Napolni = False Then
         MapArtPrazni()
         Exit Sub
      End If

      If Not TrebaJakaKontrolaMinus(wSifOe, wSifZa) Then
         MapArtPrazni()
         Exit Sub
      End If

      If acStavki Is Nothing Then
         f = 0
      Else
         f = acStavki.Length
      End If
      If f <= 0 Then
         MapArtPrazni()
         Exit Sub
      End If

      ' A new table on each fill, so entries from an earlier document cannot remain.
      MapArtDok = New Hashtable()
      MapArtIma = True

      If mZnak < 0 Then mZnak = -1 Else mZnak = 1    'minus ja zema preduprud.

      Dim r As Integer
      For r = 0 To f - 1
         ProvMinusJako.DodajKolic(MapArtDok, acStavki(r).STSifra_Art, mZnak * acStavki(r).STKolic, ProvMinusJako.VoKojaKolic.VoKolicPreth)
      Next

    End Sub

    ''' <summary>
    ''' The flag and the map are cleared together, so MapArtNetoIzlez then returns 0.
    ''' </summary>
    Private Sub MapArtPrazni()
      MapArtIma = False
      MapArtDok = Nothing
    End Sub

    ''' <summary>
    ''' Returns 0 whenever the map is not built; otherwise ProvMinusJako computes the figure for
    ''' wArt from the map.
    ''' </summary>
    Private Function MapArtNetoIzlez(ByVal wArt As String) As Decimal
      If Not MapArtIma Then Return 0
      Return ProvMinusJako.MapArtNetoIzlez(wArt, MapArtDok)
    End Function

    ''' <summary>
    ''' True only when Sifra_Za is not "2", ZabrMinusFors is "D" and PreduprNeg is "D" or "Z".
    ''' </summary>
    Private Function TrebaJakaKontrolaMinus(ByVal wSifOe As String, ByVal wSifZa As String) As Boolean
      Dim wkontrola As Boolean = False
      If wSifZa <> "2" AndAlso TekParam.ZabrMinusFors = "D" Then
         If MojDokr.PreduprNeg = "D" OrElse MojDokr.PreduprNeg = "Z" Then
            wkontrola = True
         End If
      End If
      Return wkontrola
    End Function

    ''' <summary>
    ''' Returns False with a beep and a message when the entered quantity, less the map's figure for
    ''' the article, exceeds the stock shown in lblTekSost.
    ''' </summary>
    Private Function ProvNegZal(ByVal wArt As String, ByVal OdIzlezOdRed As Boolean) As Boolean
      Dim wKolic, wZaliha As Decimal
      Dim wNaso As Decimal

      ' Incoming documents and documents with a negative sign are always allowed.
      If MojDokr.VlIzl = "V" OrElse MojDokr.Znak < 0 Then Return True  'sekogas se dozvoluva
      ' Document types listed in acMagStTipd are checked only when PreduprNeg is "D" or "Z".
      If System.Array.IndexOf(acMagStTipd, MojDokr.Sifra_dok) >= 0 AndAlso MojDokr.PreduprNeg <> "D" AndAlso MojDokr.PreduprNeg <> "Z" Then Return True
      wKolic = Konv.TxtVoDec(txtKolic.Text)
      If wKolic = 0 Then Return True
      If wArt = "" Then Return True 'ne istrazuvaj ako nema vneseno valiuda sifra


      'ova e preduprud (tekuc momentalna zaliha)
      Dim mZnak As Integer = 1
      If MojDokr.Znak < 0 Then mZnak = -1
      ' Example: entering 10 when MapArtNetoIzlez returns 4 gives wNaso 6. With 5 in stock the
      ' line is refused; with 6 it passes.
      wNaso = (mZnak * wKolic) - MapArtNetoIzlez(wArt)

      wZaliha = Konv.TxtVoDec(lblTekSost.Text)
      ' The 0.000001 margin keeps an exact match from being refused through decimal rounding. A
      ' wNaso of zero or below is never refused.
      If wNaso > 0 AndAlso wNaso > wZaliha + 0.000001 Then
         Beep()
         Msg.Kazi("nedovolna-zaliha")
         Return False
      End If


      Return True
    End Function

#End Region

#Region " Brisenje na stavka - problemi "
    ''' <summary>
    ''' First the strict minus check over the whole document runs. With PreduprNeg "D" the user may
    ''' confirm and go on; with "Z" a failure blocks the deletion. Then, under WHMNov10 and when
    ''' LotoviEvid is not "X", the WMS check runs, told whether the document is still new.
    ''' </summary>
    Protected Overrides Function DrugoProveriPredBrisenje() As Boolean
      Dim ima As Boolean = True
      If TekParam.ZabrMinusFors = "D" Then
         If MojDokr.PreduprNeg = "D" OrElse MojDokr.PreduprNeg = "Z" Then
            ima = ProvMinusJako.ProvMinusDokr(MojDokr, False, True, True)
            If Not ima AndAlso MojDokr.PreduprNeg = "D" Then
               If Msg.Norrelor("prodolzi", DaNe.Ne, True) Then ima = True
            End If
            If Not ima Then Return False
         End If
      End If

      If TekParam.WHMNov10 AndAlso MojDokr.LotoviEvid <> "X" Then 'vo isto vreme samo ednoto
         ima = ProvMinusJako.ProvMinusDokrWMS(MojDokr, MojDokr.SostObj = SostDataObj.DefiniranNov, False, True)
         If Not ima Then Return False
      End If

      Return True
    End Function

#End Region

#Region " PrasanjaPoPotvrdi: Zatvaranje naracki "
    ''' <summary>
    ''' Runs after confirmation. Under WHMNov10, and only when all three order keys are filled, the
    ''' order is loaded. If it is not found, a message is shown and nothing is linked.
    ''' </summary>
    Protected Overloads Overrides Sub PrasanjaPoPotvrdi()
      If TekParam.WHMNov10 AndAlso _
             bSifOeNar <> "" AndAlso _
             bSifNar <> "" AndAlso _
             bBrNar <> "" Then
         Dim oBazaNar As BazaNaracki
         Dim N As Greski
         oBazaNar = New BazaNaracki
         If Not oBazaNar.Podigni(bSifOeNar, bSifNar, bBrNar, PodigniOpcii.Postoecki, N) Then
            MsgBox("Prof-ra/Naracka " & UnvFormat.OeDokBroj(bSifOeNar, bSifNar, bBrNar) & " ne postoi")
            Exit Sub
         End If

         Dim cstext As String
         Dim trMov As SqlTransaction
         ' Linking the document to the order and closing the order share one transaction. If
         ' either step returns False or throws, both are rolled back, so the link never stays
         ' without the closed order. A thrown error is rolled back and its message is shown.
         trMov = cn.BeginTransaction
         Try
            If UnvNarForm.DodajNarRealDok(MojDokr.DokrID, oBazaNar.NarID, cstext, trMov, cn) Then
               If UnvNarForm.ZatvNaracka(MojDokr.DokrID, oBazaNar.NarID, cstext, trMov) Then
                  trMov.Commit()
               Else
                  trMov.Rollback()
               End If
            Else
               trMov.Rollback()
            End If
         Catch ex As Exception
            trMov.Rollback()
            MessageBox.Show(ex.Message)
         End Try
      End If
    End Sub
#End Region


    Private Structure ScanListaStru
      Dim Sifra_Oe As Integer
      Dim Tip_Lista As Integer
      Dim Broj_Lista As Integer
    End Structure

    ''' <summary>
    ''' Returns True and stores the shared location in Sifra_prim, with Imadodatna set to "Z", only
    ''' when every line with an article resolves to one location. The first mismatch names the
    ''' previous and the current article.
    ''' </summary>
    Private Function IstaLokacija() As Boolean
      Dim i As Integer
      Dim oLokacija As String = ""
      Dim prethArt, stLok, stArt As String
      With lstStavki
         ' Every row with an article must resolve to the same location. The first row that has
         ' an article sets the reference location.
         For i = 1 To .BrojNaRedici
            stArt = .Pole("sifart", i).Trim
            If stArt <> "" Then
               stLok = UnvMater.NajdiLokacZaArt(stArt, True)
               ' prethArt stays Nothing until the first article row, so only that row sets the
               ' reference.
               If prethArt Is Nothing Then oLokacija = stLok
               If stLok <> oLokacija Then
                  Msg.Por("ArtRazlLok", prethArt & ", " & stArt)
                  Return False
               End If
               prethArt = stArt
            End If
         Next
      End With
      ' An empty resulting location is refused, including when no row has an article.
      If oLokacija = "" AndAlso oLokacija = "" Then
         Msg.Por("artlokac", prethArt)
         Return False
      End If
      MojDokr.Imadodatna = "Z"
      MojDokr.Sifra_prim = oLokacija
      Return True
    End Function


#Region " Brisenje prova "

    Protected Overrides Function BrisiProverkaPrivil() As Boolean
      With MojDokr
         ' The delete privilege depends on the document's unit, type, Sifra_prim and state as
         ' checked by TekKorisnik.ProvDozvOrgTip.
         Return TekKorisnik.ProvDozvOrgTip(.Sifra_oe, .Sifra_dok, .Sifra_prim, .SostObj, True, "")
      End With
    End Function

#End Region

#Region " SSCC "

    ''' <summary>
    ''' An empty SSCC always passes. A filled one must pass the format check. For incoming documents
    ''' with a positive sign, the stored procedure also reports where the code was already received
    ''' and the current and previous quantities.
    ''' </summary>
    Private Function txtSSCC_Izlez() As Boolean
      If txtSSCC.Text.Trim = "" Then Return True

      Dim Sqlc As SqlCommand
      Dim wBrDok As Integer
      Dim wKolicPreth, wKolicSost As Decimal
      Dim wSifOe, wSifDok As Integer
      Dim wKolic As Decimal
      ' Any exception during the pallet check is shown and the field is refused.
      Try
         If Not UnvFunkcii.ProveriSSCCKod(txtSSCC.Text) Then
            Msg.Por("nepravilen-sscc")
            Return False
         End If
         If MojDokr.VlIzl = "V" AndAlso MojDokr.Znak > 0 Then
            Sqlc = New SqlCommand()
            With Sqlc
               .Connection = cn
               .CommandType = CommandType.StoredProcedure
               .CommandText = "sp_PostoiSSCCVoMagStavrKakoVlezZaDok"
               .Parameters.Clear()
               .Parameters.Add(New SqlParameter("@SSCC_Oznaka", txtSSCC.Text))
               ' A DokrID of 0 means the document is not saved yet, so DBNull is sent.
               .Parameters.Add(New SqlParameter("@DokrID", IIf(MojDokr.DokrID = 0, DBNull.Value, MojDokr.DokrID)))
               .Parameters.Add(New SqlParameter("@KolicSost", SqlDbType.Decimal))
               ' A scale of 6 keeps six decimal places on the returned quantities.
               .Parameters("@KolicSost").Scale = 6
               .Parameters("@KolicSost").Direction = ParameterDirection.Output
               .Parameters.Add(New SqlParameter("@KolicPreth", SqlDbType.Decimal))
               .Parameters("@KolicPreth").Scale = 6
               .Parameters("@KolicPreth").Direction = ParameterDirection.Output
               .Parameters.Add(New SqlParameter("@Sifra_OE", SqlDbType.SmallInt))
               .Parameters("@Sifra_OE").Direction = ParameterDirection.Output
               .Parameters.Add(New SqlParameter("@Sifra_Dok", SqlDbType.SmallInt))
               .Parameters("@Sifra_Dok").Direction = ParameterDirection.Output
               .Parameters.Add(New SqlParameter("@Broj_Dok", SqlDbType.Int))
               .Parameters("@Broj_Dok").Direction = ParameterDirection.Output
               .ExecuteNonQuery()
               wKolicPreth = Konv.ObjVoDec(.Parameters("@KolicPreth").Value)
               wKolicSost = Konv.ObjVoDec(.Parameters("@KolicSost").Value)
               wSifOe = Konv.ObjVoInt(.Parameters("@Sifra_OE").Value)
               wSifDok = Konv.ObjVoInt(.Parameters("@Sifra_Dok").Value)
               wBrDok = Konv.ObjVoInt(.Parameters("@Broj_Dok").Value)
               ' A positive Broj_Dok means the SSCC was already received on another document,
               ' which is named in the message.
               If wBrDok > 0 Then
                  Msg.Por("ima-priem-sscc", UnvFormat.OeDokBroj(wSifOe.ToString, wSifDok.ToString, wBrDok.ToString))
                  Return False
               End If
               If MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
                  wKolic = Konv.TxtVoDec(txtKolic.Text)
                  ' For a stored document the pallet must not go negative. Example: entering 3
                  ' with previous 10 and current 5 gives -2, so the line is refused and -2 is
                  ' shown.
                  If wKolic - wKolicPreth + wKolicSost < 0 Then
                     Msg.Por("ke-dobie-negzal", (wKolic - wKolicPreth + wKolicSost).ToString)
                     Return False
                  End If
               End If
            End With
         End If
      Catch ex As Exception
         MessageBox.Show(ex.Message)
         Return False
      End Try
      Return True
    End Function

    ''' <summary>
    ''' F12 opens the SSCC picker. A chosen value is trimmed into the field, and an Enter keystroke
    ''' is sent to the focused control.
    ''' </summary>
    Private Sub txtSSCC_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSSCC.KeyDown
      If e.KeyCode = Keys.F12 Then
         Dim oFormaSSCC As New frmMatic("SSCC", "", "S")
         oFormaSSCC.ShowDialog()
         Dim wOdbrano As String = oFormaSSCC.Odbrano
         If wOdbrano <> "" Then
            txtSSCC.Text = wOdbrano.Trim
            SendKeys.Send(vbCr)
         End If
      End If
    End Sub

#End Region

End Class
