''' <summary>
''' Helpers for articles tracked by serial number: picking one price from an article's price set,
''' offering a multi-choice print menu, and reading or writing invoice and confirmation data through
''' stored procedures on the shared connection cn. The print path starts in IzborPecati. It turns
''' the user's ticked options into calls that look up the invoice for the article, and for its
''' serial number when TekParam.MatDokSoSerBr is "D". It then temporarily sets a form marker or
''' header text on that invoice, prints it, and puts the old value back. The database functions
''' report exceptions in a message box and signal failure only through a False or empty result.
''' </summary>
Public Class UnvForsSer

  Public Shared Function PresmBaznaCenaSer( _
                                        ByVal wSifOe As String, _
                                        ByVal wSifArt As String, _
                                        ByVal wKojaCena As String, _
                                        ByRef Cena As Decimal _
                                        ) As Boolean

    ' Prices are looked up under the code returned by Kluc.OdrBaznaSifra_PrefixForsSer, not under
    ' wSifArt itself.
    Dim wOdrBazSif As String = Kluc.OdrBaznaSifra_PrefixForsSer(wSifArt)
    Dim CenaNab, CenaProd, CenaApot, wRabGrupK, EdCenaPopust, _
        wRabGrupN, wMtroskGrupa, KompenzacProc, CenaSoDDV, _
        RabatProc, wKartPar As Decimal
    Dim RgrupSif, PodgrupSif As String
    Dim wMagacSif As String = Nothing
    Dim MtrosNamena As String

    ' These lookup arguments start at zero or Nothing. The price locals are not set here, so they
    ' hold the Decimal default of 0 when passed.
    wRabGrupK = 0
    PodgrupSif = Nothing
    RgrupSif = Nothing
    MtrosNamena = Nothing
    wRabGrupN = 0
    wMtroskGrupa = 0
    KompenzacProc = 0

    If UnvMater.NajdiCeniITar( _
                    wSifOe, wOdrBazSif, wRabGrupK, PodgrupSif, _
                    RabatProc, RgrupSif, MtrosNamena, wMagacSif, _
                    wRabGrupN, CenaNab, CenaSoDDV, CenaProd, _
                    wMtroskGrupa, EdCenaPopust, CenaApot, wKartPar, _
                    KompenzacProc) _
    Then

      ' wKojaCena selects one price by code: "1" gives CenaNab, "2" CenaSoDDV, "3" CenaProd, "14"
      ' EdCenaPopust, "15" CenaApot and "16" wKartPar. Any other code, such as "4", leaves Cena as
      ' the caller passed it while the function still returns True.
      If wKojaCena = "1" Then
        Cena = CenaNab
      ElseIf wKojaCena = "2" Then
        Cena = CenaSoDDV
      ElseIf wKojaCena = "3" Then
        Cena = CenaProd
      ElseIf wKojaCena = "14" Then
        Cena = EdCenaPopust
      ElseIf wKojaCena = "15" Then
        Cena = CenaApot
      ElseIf wKojaCena = "16" Then
        Cena = wKartPar
      End If

      PresmBaznaCenaSer = True
    Else
      ' False only when NajdiCeniITar fails, and Cena is then left untouched.
      PresmBaznaCenaSer = False
    End If

  End Function
  ''' <summary>
  ''' Overload with an empty serial number and empty header text, so the serial-specific options run
  ''' with "".
  ''' </summary>
  Public Shared Sub IzborPecati(ByVal wSifArt As String)
    IzborPecati(wSifArt, "", "")
  End Sub
  Public Shared Sub IzborPecati(ByVal wSifArt As String, _
                                ByVal wSerBr As String, _
                                 ByVal wTekstPred As String)

    Dim A() As String
    Dim B() As Integer = {}
    Dim UBound, I, ui As Integer

    ' A holds five option captions in a fixed order. Each caption's index is the case number
    ' handled in the loop below, so reordering A also requires reordering the Select Case.
    ReDim A(4)

    A(0) = resTek.GetStrRob("izjava-soobr")
    A(1) = resTek.GetStrRob("fakt-vozilo")
    A(2) = resTek.GetStrRob("p-faktura")
    A(3) = resTek.GetStrRob("meni-kart_art")
    A(4) = resTek.GetStrRob("kart-po-serbr")

    ' B receives the chosen option indices, and a Nothing B means there is nothing to print.
    ' Options run in the order they appear in B: for example, B = {1, 3} prints the special
    ' invoice first and then the full article card.
    If Izbor.OpciiChk("p-pecati", A, B) Then
      If B Is Nothing Then Exit Sub

      UBound = B.Length
      For I = 0 To UBound - 1
        ui = B(I)
        Select Case ui
          Case 0
            ' When serial-number documents are on ("D"), the declaration is printed for this
            ' serial number; otherwise the serial number is dropped.
            If TekParam.MatDokSoSerBr = "D" Then
              IzvMater.PecatiIzjava("E", wSifArt, True, 1, wSerBr)
            Else
              IzvMater.PecatiIzjava("E", wSifArt, True, 1, "")
            End If
          Case 1
            PecatiInteligSpecFra(wSifArt, wSerBr)
          Case 2
            PecatiInteligRedovnaFra(wSifArt, wSerBr, wTekstPred)
          Case 3
            PecatiKartArtCela(wSifArt)
          Case 4
            PecatiKartArtSerBr(wSifArt, wSerBr)
        End Select

      Next
    End If

  End Sub

  ''' <summary>
  ''' The full card is the serial card with an empty serial number.
  ''' </summary>
  Private Shared Sub PecatiKartArtCela(ByVal wSifArt As String)
    PecatiKartArtSerBr(wSifArt, "")
  End Sub

  Private Shared Sub PecatiKartArtSerBr(ByVal wSifArt As String, _
                                        ByVal wSerBr As String)
    ' Both date ranges given to AnalDokVozila run from today to today. The article code and serial
    ' number are passed near the end of the long positional argument list.
    Dim wOd As DateTime = Today
    Dim wDo As DateTime = Today
    Dim Koi As VlezIzlezKoi

    Koi.SiteDali = True

    IzvCD.AnalDokVozila("G", "", "", "", "", "", "", "", "", wOd, _
        wDo, True, wOd, wDo, True, "", "", "", "", Koi, "", "", "D", _
        wSifArt, wSerBr, "", "", "")

  End Sub

  ''' <summary>
  ''' Writes a form marker for one invoice. PecatiInteligSpecFra sets it to "V" before printing and
  ''' back to "" afterwards.
  ''' </summary>
  Public Shared Function Stavi_Spec_Forma_Pec( _
                              ByVal wSifra_Oe As Integer, _
                              ByVal wSifra_Dok As Integer, _
                              ByVal wBroj_Dok As Integer, _
                              ByVal wSpecFormaPec As String _
                               ) As Boolean
    Dim Cmd As New SqlClient.SqlCommand
    Stavi_Spec_Forma_Pec = False
    Try
      With Cmd
        .CommandType = CommandType.StoredProcedure
        .CommandText = "sp_set_spec_forma_pec"
        .Connection = cn

        .Parameters.Clear()
        .Parameters.Add( _
              New SqlClient.SqlParameter("@Sifra_Oe", wSifra_Oe))
        .Parameters.Add( _
              New SqlClient.SqlParameter("@Sifra_Dok", wSifra_Dok))
        .Parameters.Add( _
              New SqlClient.SqlParameter("@Broj_Dok", wBroj_Dok))
        .Parameters.Add( _
              New SqlClient.SqlParameter("@Spec_Forma_Pec", wSpecFormaPec))

        .ExecuteNonQuery()
        Stavi_Spec_Forma_Pec = True
      End With
    Catch Exc As Exception
      ' Shows both the innermost exception text and the outer message, then returns False; the
      ' other database functions below handle errors the same way.
      MessageBox.Show(Exc.GetBaseException.ToString + " " + Exc.Message)
    End Try

  End Function
  Public Shared Function Stavi_TekstPred_Pec( _
                              ByVal wSifra_Oe As Integer, _
                              ByVal wSifra_Dok As Integer, _
                              ByVal wBroj_Dok As Integer, _
                              ByVal wTekstPred_Set As String, _
                              ByRef wTekstPred_Bese As String _
                               ) As Boolean
    Dim Cmd As New SqlClient.SqlCommand
    Stavi_TekstPred_Pec = False
    Try
      With Cmd
        .CommandType = CommandType.StoredProcedure
        .CommandText = "sp_set_tekstpred"
        .Connection = cn

        .Parameters.Clear()
        .Parameters.Add( _
              New SqlClient.SqlParameter("@Sifra_Oe", wSifra_Oe))
        .Parameters.Add( _
              New SqlClient.SqlParameter("@Sifra_Dok", wSifra_Dok))
        .Parameters.Add( _
              New SqlClient.SqlParameter("@Broj_Dok", wBroj_Dok))
        .Parameters.Add( _
              New SqlClient.SqlParameter("@TekstPred", wTekstPred_Set))

        .Parameters.Add( _
              New SqlClient.SqlParameter( _
                                        "@TekstPred_Bese", _
                                        SqlDbType.NVarChar, _
                                        1500))
        .Parameters("@TekstPred_Bese").Direction = ParameterDirection.Output

        .ExecuteNonQuery()
        ' wTekstPred_Bese is assigned only after a successful execute.
        wTekstPred_Bese = ObjVoStr(Cmd.Parameters("@TekstPred_Bese").Value)
        Stavi_TekstPred_Pec = True
      End With
    Catch Exc As Exception
      MessageBox.Show(Exc.GetBaseException.ToString + " " + Exc.Message)
    End Try

  End Function
  Public Shared Function Najdi_Faktura_Za_Art( _
                              ByVal wSifArt As String, _
                              ByRef wSifra_Oe As Integer, _
                              ByRef wSifra_Dok As Integer, _
                              ByRef wBroj_Dok As Integer, _
                              ByVal wKontrSer As String _
                              ) As Boolean
    Dim Cmd As New SqlClient.SqlCommand
    Najdi_Faktura_Za_Art = False
    Try
      With Cmd
        .CommandType = CommandType.StoredProcedure
        ' When serial-number documents are on, the serial-aware procedure is called and @KontrSer
        ' is added; otherwise wKontrSer is ignored.
        If TekParam.MatDokSoSerBr = "D" Then
          .CommandText = "sp_najdi_faktura_za_art_ser"
        Else
          .CommandText = "sp_najdi_faktura_za_art"
        End If
        .Connection = cn

        .Parameters.Clear()
        .Parameters.Add( _
              New SqlClient.SqlParameter("@Sifra_Art", wSifArt))
        If TekParam.MatDokSoSerBr = "D" Then
          .Parameters.Add( _
                New SqlClient.SqlParameter("@KontrSer", wKontrSer))
        End If

        ' The outputs are SmallInt for the unit and document codes and Int for the document
        ' number.
        .Parameters.Add( _
              New SqlClient.SqlParameter("@Sifra_Oe", SqlDbType.SmallInt))
        .Parameters("@Sifra_Oe").Direction = ParameterDirection.Output
        .Parameters.Add( _
              New SqlClient.SqlParameter("@Sifra_Dok", SqlDbType.SmallInt))
        .Parameters("@Sifra_Dok").Direction = ParameterDirection.Output
        .Parameters.Add( _
              New SqlClient.SqlParameter("@Broj_Dok", SqlDbType.Int))
        .Parameters("@Broj_Dok").Direction = ParameterDirection.Output

        .ExecuteNonQuery()
        wSifra_Oe = ObjVoInt(Cmd.Parameters("@Sifra_Oe").Value)
        wSifra_Dok = ObjVoInt(Cmd.Parameters("@Sifra_Dok").Value)
        wBroj_Dok = ObjVoInt(Cmd.Parameters("@Broj_Dok").Value)
        ' Finding an invoice is signalled only by a positive Broj_Dok. With 0 the function returns
        ' False, even though all three ByRef values have already been overwritten.
        If wBroj_Dok > 0 Then
          Najdi_Faktura_Za_Art = True
        End If
      End With
    Catch Exc As Exception
      MessageBox.Show(Exc.GetBaseException.ToString + " " + Exc.Message)
    End Try

  End Function
  Public Shared Function Najdi_Redovna_Faktura_Za_Art( _
                              ByVal wSifArt As String, _
                              ByRef wSifra_Oe As Integer, _
                              ByRef wSifra_Dok As Integer, _
                              ByRef wBroj_Dok As Integer, _
                              ByVal wKontrSer As String _
                              ) As Boolean
    Dim Cmd As New SqlClient.SqlCommand
    Najdi_Redovna_Faktura_Za_Art = False
    Try
      With Cmd
        .CommandType = CommandType.StoredProcedure
        ' Differs from Najdi_Faktura_Za_Art only in the serial-aware procedure name. Without
        ' serial-number documents, both functions call sp_najdi_faktura_za_art.
        If TekParam.MatDokSoSerBr = "D" Then
          .CommandText = "sp_najdi_faktura_za_art_ser_fra"
        Else
          .CommandText = "sp_najdi_faktura_za_art"
        End If
        .Connection = cn

        .Parameters.Clear()
        .Parameters.Add( _
              New SqlClient.SqlParameter("@Sifra_Art", wSifArt))
        If TekParam.MatDokSoSerBr = "D" Then
          .Parameters.Add( _
                New SqlClient.SqlParameter("@KontrSer", wKontrSer))
        End If

        .Parameters.Add( _
              New SqlClient.SqlParameter("@Sifra_Oe", SqlDbType.SmallInt))
        .Parameters("@Sifra_Oe").Direction = ParameterDirection.Output
        .Parameters.Add( _
              New SqlClient.SqlParameter("@Sifra_Dok", SqlDbType.SmallInt))
        .Parameters("@Sifra_Dok").Direction = ParameterDirection.Output
        .Parameters.Add( _
              New SqlClient.SqlParameter("@Broj_Dok", SqlDbType.Int))
        .Parameters("@Broj_Dok").Direction = ParameterDirection.Output

        .ExecuteNonQuery()
        wSifra_Oe = ObjVoInt(Cmd.Parameters("@Sifra_Oe").Value)
        wSifra_Dok = ObjVoInt(Cmd.Parameters("@Sifra_Dok").Value)
        wBroj_Dok = ObjVoInt(Cmd.Parameters("@Broj_Dok").Value)
        If wBroj_Dok > 0 Then
          Najdi_Redovna_Faktura_Za_Art = True
        End If
      End With
    Catch Exc As Exception
      MessageBox.Show(Exc.GetBaseException.ToString + " " + Exc.Message)
    End Try

  End Function
  Private Shared Function PecatiInteligSpecFra(ByVal wSifArt As String, _
      ByVal wKontrSer As String) As Boolean
    Dim wSifOe, wSifDok, wBrojDok As Integer
    ' The three keys start at 0 and are filled by the lookup; nothing is printed when no invoice
    ' is found.
    Dim wVrati As Boolean = Najdi_Faktura_Za_Art(wSifArt, _
        wSifOe, wSifDok, wBrojDok, wKontrSer)

    If wVrati = False Then Exit Function
    ' The "V" marker and the article and serial values in IzvMater's shared fields must be in
    ' place before FakturaKalkulacija runs. If printing throws, the call that clears the marker is
    ' not reached.
    Stavi_Spec_Forma_Pec(wSifOe, wSifDok, wBrojDok, "V")
    IzvMater.KontrSerVozilo = wKontrSer
    IzvMater.SifArtVozilo = wSifArt
    IzvMater.FakturaKalkulacija("E", wSifOe.ToString, _
                         wSifDok.ToString, wBrojDok.ToString, "", _
                         TipObrazec.Faktura, False, DaNe.Ne, 1, _
                         KojaCena.Osnovna, KojaCena.Osnovna, "X", _
                         DaNe.Ne, DaNe.Da, DaNe.Ne)
    Stavi_Spec_Forma_Pec(wSifOe, wSifDok, wBrojDok, "")

  End Function
  Private Shared Function PecatiInteligRedovnaFra(ByVal wSifArt As String, _
      ByVal wKontrSer As String, ByVal wTekstPred As String) As Boolean
    Dim wSifOe, wSifDok, wBrojDok As Integer
    Dim wVrati As Boolean = Najdi_Redovna_Faktura_Za_Art(wSifArt, _
        wSifOe, wSifDok, wBrojDok, wKontrSer)
    Dim wTekstPred_Bese As String

    If wVrati = False Then Exit Function
    ' Clears the marker explicitly, so this invoice prints without the "V" form.
    Stavi_Spec_Forma_Pec(wSifOe, wSifDok, wBrojDok, "")
    ' If the first set call fails this stays "" and the restore below is skipped.
    wTekstPred_Bese = ""
    Dim wTekstPostaven As Boolean = Stavi_TekstPred_Pec(wSifOe, wSifDok, wBrojDok, _
                                wTekstPred, wTekstPred_Bese)

    IzvMater.FakturaKalkulacija("E", wSifOe.ToString, _
                                wSifDok.ToString, wBrojDok.ToString, "", _
                                TipObrazec.Faktura, False, DaNe.Ne, 1, _
                                KojaCena.Osnovna, KojaCena.Osnovna, "X", _
                                DaNe.Ne, DaNe.Da, DaNe.Ne)
    ' Writes the earlier header text back. The literal "" passed as the ByRef argument only
    ' discards the text returned by this second call.
    If wTekstPostaven Then
      Stavi_TekstPred_Pec(wSifOe, wSifDok, wBrojDok, _
                                  wTekstPred_Bese, "")
    End If

  End Function

  ''' <summary>
  ''' Returns the confirmation number and passes the guarantee number back by reference, read from
  ''' VarChar outputs of 20 and 30 characters. Both start empty, so a failed execute yields "" for
  ''' each.
  ''' </summary>
  Public Shared Function NajdiPotvrdaZaArtSer( _
                            ByVal wSifArt As String, _
                            ByVal wKontrSer As String, _
                            ByRef wGarancBr As String _
                            ) As String
    Dim Cmd As New SqlClient.SqlCommand
    Dim wPotvrdaBr As String
    wPotvrdaBr = ""
    wGarancBr = ""
    Try
      With Cmd
        .CommandType = CommandType.StoredProcedure
        .CommandText = "sp_daj_potvrda_art_ser"
        .Connection = cn

        .Parameters.Clear()
        .Parameters.Add( _
              New SqlClient.SqlParameter("@Sifra_Art", wSifArt))
        .Parameters.Add( _
              New SqlClient.SqlParameter("@KontrSer", wKontrSer))

        .Parameters.Add( _
              New SqlClient.SqlParameter( _
                                  "@PotvrdaBr", _
                                  SqlDbType.VarChar, _
                                  20))
        .Parameters("@PotvrdaBr").Direction = ParameterDirection.Output
        .Parameters.Add( _
              New SqlClient.SqlParameter( _
                                    "@GarancBr", _
                                    SqlDbType.VarChar, _
                                    30))
        .Parameters("@GarancBr").Direction = ParameterDirection.Output

        .ExecuteNonQuery()
        wPotvrdaBr = ObjVoStr(Cmd.Parameters("@PotvrdaBr").Value)
        wGarancBr = ObjVoStr(Cmd.Parameters("@GarancBr").Value)
      End With
    Catch Exc As Exception
      MessageBox.Show(Exc.GetBaseException.ToString + " " + Exc.Message)
    End Try
    Return wPotvrdaBr

  End Function
  ''' <summary>
  ''' Stores both numbers for the article and serial-number pair. Returns True once the procedure
  ''' has run, whatever number of rows it affected.
  ''' </summary>
  Public Shared Function SetPotvrdaZaArtSer( _
                            ByVal wSifArt As String, _
                            ByVal wKontrSer As String, _
                            ByVal wPotvrdaBr As String, _
                            ByVal wGarancBr As String _
                            ) As Boolean
    Dim Cmd As New SqlClient.SqlCommand
    SetPotvrdaZaArtSer = False
    Try
      With Cmd
        .CommandType = CommandType.StoredProcedure
        .CommandText = "sp_set_potvrda_art_ser"
        .Connection = cn

        .Parameters.Clear()
        .Parameters.Add( _
              New SqlClient.SqlParameter("@Sifra_Art", wSifArt))
        .Parameters.Add( _
              New SqlClient.SqlParameter("@KontrSer", wKontrSer))
        .Parameters.Add( _
              New SqlClient.SqlParameter("@PotvrdaBr", wPotvrdaBr))
        .Parameters.Add( _
              New SqlClient.SqlParameter("@GarancBr", wGarancBr))

        .ExecuteNonQuery()
        SetPotvrdaZaArtSer = True
      End With
    Catch Exc As Exception
      MessageBox.Show(Exc.GetBaseException.ToString + " " + Exc.Message)
    End Try

  End Function


End Class
