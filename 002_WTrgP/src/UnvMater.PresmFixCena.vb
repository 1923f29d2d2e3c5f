' Shared helpers on UnvMater that call stored procedures over the shared connection cn and convert
' Cena values between the form that includes the @procosn percentage and the form that excludes
' it. Each database helper builds its own SqlCommand and reads the integer return value into
' @Greska. It reads output parameters only when that code is 0. Most helpers catch exceptions,
' show a message and return a default such as 0, "" or False. ZacuvajFixCeni instead lets
' exceptions escape. PresmFixCena does not execute anything: it reads output parameters from a
' command the caller has already run. MaloprCeniStaviIsti hands each unit code to Smeni1Cena.
Imports System
Imports System.Data
Imports System.Data.SqlClient

Imports WTrgP.Konteksti
Imports WTrgP.UnvBaza

Partial Public Class UnvMater

  Public Shared Sub PresmFixCena(ByRef Cena As Decimal, selCmd As SqlCommand, OrgEdSoa As String, wSifArt As String, PredvCena As FiksniCeni, wSoDanok As Boolean)

    Dim wProcDanok As Decimal
    Dim wKatCena As Decimal

    Dim wMoalDDanCena As String

    ' For the stored values, a TekParam flag of "D" means the value includes the percentage and
    ' "N" means it does not. The value is converted only when the flag and wSoDanok disagree. With
    ' any other flag value it is left as read.
    If PredvCena = FiksniCeni.DogCena Then
      Cena = Konv.ObjVoDec(selCmd.Parameters("@dogcena").Value)
      If TekParam.Cena1SoDanok = "D" And Not wSoDanok Then
        wProcDanok = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
        ' Removes the percentage. For example, with @dogcena 118 and @procosn 18, 118 / (1 + 0.18)
        ' = 100.
        Cena = Cena / (1 + (wProcDanok / 100))
      ElseIf TekParam.Cena1SoDanok = "N" And wSoDanok Then
        wProcDanok = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
        ' Adds the percentage. For example, with @dogcena 100 and @procosn 18, 100 * 1.18 = 118.
        Cena = Cena * (1 + (wProcDanok / 100))
      End If
    ElseIf PredvCena = FiksniCeni.MalCena Then
      Cena = Konv.ObjVoDec(selCmd.Parameters("@malcena").Value)
      ' Uses the same rule as the @dogcena branch, but with its own flag, Cena2SoDanok.
      If TekParam.Cena2SoDanok = "D" And Not wSoDanok Then
        wProcDanok = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
        Cena = Cena / (1 + (wProcDanok / 100))
      ElseIf TekParam.Cena2SoDanok = "N" And wSoDanok Then
        wProcDanok = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
        Cena = Cena * (1 + (wProcDanok / 100))
      End If
    ElseIf PredvCena = FiksniCeni.GotCena Then
      Cena = Konv.ObjVoDec(selCmd.Parameters("@gotcena").Value)
      ' Uses the same rule with the flag Cena3SoDanok.
      If TekParam.Cena3SoDanok = "D" And Not wSoDanok Then
        wProcDanok = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
        Cena = Cena / (1 + (wProcDanok / 100))
      ElseIf TekParam.Cena3SoDanok = "N" And wSoDanok Then
        wProcDanok = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
        Cena = Cena * (1 + (wProcDanok / 100))
      End If
    ElseIf PredvCena = FiksniCeni.SpeCena Then
      Cena = Konv.ObjVoDec(selCmd.Parameters("@specena").Value)
      ' Uses the same rule with the flag CenaSpeSoDanok.
      If TekParam.CenaSpeSoDanok = "D" And Not wSoDanok Then
        wProcDanok = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
        Cena = Cena / (1 + (wProcDanok / 100))
      ElseIf TekParam.CenaSpeSoDanok = "N" And wSoDanok Then
        wProcDanok = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
        Cena = Cena * (1 + (wProcDanok / 100))
      End If
    ElseIf PredvCena = FiksniCeni.NabCena Then
      Dim wCena As Decimal
      ' No TekParam flag is consulted here. @nabavna is always treated as including the
      ' percentage: it is divided when wSoDanok is False and used unchanged otherwise.
      wCena = Konv.ObjVoDec(selCmd.Parameters("@nabavna").Value)
      If Not wSoDanok Then
        wProcDanok = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
        Cena = wCena / (1 + (wProcDanok / 100))
      Else
        Cena = wCena
      End If
    ElseIf PredvCena = FiksniCeni.Fakturna Then
      Dim wCena As Decimal
      wCena = Konv.ObjVoDec(selCmd.Parameters("@fakturna").Value)
      ' @fakturna has no flag of its own, so it follows Cena1SoDanok, the same flag that governs
      ' @dogcena.
      If TekParam.Cena1SoDanok = "D" And Not wSoDanok Then
        wProcDanok = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
        Cena = wCena / (1 + (wProcDanok / 100))
      ElseIf TekParam.Cena1SoDanok = "N" And wSoDanok Then
        wProcDanok = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
        Cena = wCena * (1 + (wProcDanok / 100))
      Else
        Cena = wCena
      End If

    ElseIf PredvCena = FiksniCeni.KatalSoa Then


      ' Here the value comes from NajdiCeniITar for this unit and article, not from selCmd.
      ' @procosn is still read from selCmd, so the caller's command must carry it even in this
      ' branch.
      If NajdiCeniITar(OrgEdSoa, wSifArt, wKatCena, _
                          "", 0, "", "", _
                         wMoalDDanCena) Then

        Cena = wKatCena

        ' wMoalDDanCena plays the role of the TekParam flags for the value that was found. If it
        ' is neither "D" nor "N", the found value is used unchanged.
        If wMoalDDanCena = "D" And Not wSoDanok Then

          wProcDanok = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
          Cena = Cena / (1 + (wProcDanok / 100))

        ElseIf wMoalDDanCena = "N" And wSoDanok Then

          wProcDanok = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
          Cena = Cena * (1 + (wProcDanok / 100))
        End If
      End If

    End If
  End Sub

  Public Shared Function NajdiPoslUvozCena(wSifArt As String) As Decimal

    Dim selCmd As SqlCommand
    Dim sqlTxt As String
    Dim uspeh As Boolean
    Dim wDevCena As Decimal = 0

    ' A blank code returns 0 without touching the database.
    If wSifArt.Trim = "" Then Return 0

    selCmd = New SqlCommand
    sqlTxt = "SP_PoslDevCena"

    Try

      With selCmd
        .CommandType = CommandType.StoredProcedure
        .CommandText = sqlTxt
        .Connection = cn

        .Parameters.Clear()
        .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
        .Parameters.Add(New SqlParameter("@DevCena", SqlDbType.Decimal))
        .Parameters("@DevCena").Direction = ParameterDirection.Output
        ' Scale 4 keeps four decimal places on the output value.
        .Parameters("@DevCena").Scale = 4

        .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
        .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

        .ExecuteNonQuery()

        ' The ReturnValue parameter is filled only once ExecuteNonQuery has completed, so this
        ' check must follow the call.
        If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
          uspeh = True
        Else
          uspeh = False
        End If

        If uspeh Then
          wDevCena = Konv.ObjVoDec(selCmd.Parameters("@DevCena").Value)
        End If

      End With

    Catch ex As Exception
      uspeh = False
      ' cn must already be open. ExecuteNonQuery throws on a closed connection, and that error
      ' lands here and is shown to the user.
      MessageBox.Show(ex.GetBaseException.ToString + " " + ex.Message)
    End Try

    Return wDevCena
  End Function

  Public Shared Function NajdiPoslDomCena(wSifArt As String, wSifOe As String, ByRef wDanDokCena As String) As Decimal

    Dim selCmd As SqlCommand
    Dim sqlTxt As String
    Dim uspeh As Boolean
    Dim wDomCena As Decimal = 0

    ' The flag is set to "D" before any check. A blank input, a non-zero return code or an
    ' exception therefore leaves the caller with 0 and "D".
    wDanDokCena = "D"

    If wSifArt.Trim = "" OrElse wSifOe.Trim = "" Then Return 0

    selCmd = New SqlCommand
    sqlTxt = "SP_PoslDomCena"

    Try

      With selCmd
        .CommandType = CommandType.StoredProcedure
        .CommandText = sqlTxt
        .Connection = cn

        .Parameters.Clear()
        .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
        .Parameters.Add(New SqlParameter("@Sifra_Oe", wSifOe))

        .Parameters.Add(New SqlParameter("@DokCena", SqlDbType.Decimal))
        .Parameters("@DokCena").Direction = ParameterDirection.Output
        .Parameters("@DokCena").Scale = 4

        ' @DanDokCena is a one-character output, read back as a string only on success.
        .Parameters.Add(New SqlParameter("@DanDokCena", SqlDbType.Char, 1))
        .Parameters("@DanDokCena").Direction = ParameterDirection.Output

        .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
        .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

        .ExecuteNonQuery()

        If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
          uspeh = True
        Else
          uspeh = False
        End If

        If uspeh Then
          wDomCena = Konv.ObjVoDec(selCmd.Parameters("@DokCena").Value)
          wDanDokCena = Konv.ObjVoStr(selCmd.Parameters("@DanDokCena").Value)
        End If

      End With

    Catch ex As Exception
      uspeh = False
      MessageBox.Show(ex.GetBaseException.ToString + " " + ex.Message)
    End Try

    Return wDomCena
  End Function

  ''' <summary>
  ''' Asks SP_PodigniNarRealLok whether this order ID and location already have rows. No row, a
  ''' non-zero return code or an exception all yield False.
  ''' </summary>
  Public Shared Function VekeEPrevzemenaNarLok(wNarID As Integer, wLokac As String) As Boolean

    Dim selCmd As SqlCommand
    Dim selRead As SqlDataReader
    Dim sqlTxt As String
    Dim uspeh As Boolean = False
    Try

      selCmd = New SqlCommand
      sqlTxt = "SP_PodigniNarRealLok"

      With selCmd
        .CommandType = CommandType.StoredProcedure
        .CommandText = sqlTxt

        .Connection = cn

        .Parameters.Clear()
        .Parameters.Add(New SqlParameter("@NarID", wNarID))
        .Parameters.Add(New SqlParameter("@Lokacija", wLokac))

        .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
        .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

        selRead = .ExecuteReader(CommandBehavior.Default)

        ' True only when the return code is 0 and the procedure returns at least one row.
        ' The return code is set only after the reader is closed.
        If selRead.Read Then
          uspeh = True
        Else
          uspeh = False
        End If

        selRead.Close()

        If Convert.ToInt32(.Parameters("@Greska").Value) <> 0 Then
          uspeh = False
        End If

      End With

    Catch ex As Exception
      ' ExecuteReader may have failed before selRead was assigned. The inner Try swallows the
      ' error from closing a missing or already closed reader, so the original message is still
      ' shown.
      Try
        selRead.Close()
      Catch
      End Try
      MsgBox(ex.Message)
    End Try

    Return uspeh

  End Function

  ''' <summary>
  ''' Runs SP_ZacuvajNarRealLok for the order ID and location. It returns True only when the
  ''' procedure's return code is 0, and False after any exception.
  ''' </summary>
  Public Shared Function ZacuvajPrevzemenaNarLok(wNarID As Integer, wLokac As String) As Boolean

    Dim selCmd As SqlCommand
    Dim sqlTxt As String
    Dim uspeh As Boolean = False
    Try

      selCmd = New SqlCommand
      sqlTxt = "SP_ZacuvajNarRealLok"

      With selCmd
        .CommandType = CommandType.StoredProcedure
        .CommandText = sqlTxt
        .Connection = cn

        .Parameters.Clear()
        .Parameters.Add(New SqlParameter("@NarID", wNarID))
        .Parameters.Add(New SqlParameter("@Lokacija", wLokac))

        .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
        .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

        .ExecuteNonQuery()

        If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
          uspeh = True
        Else
          uspeh = False
        End If

      End With
    Catch ex As Exception
      MsgBox(ex.Message)
    End Try

    Return uspeh

  End Function

  ''' <summary>
  ''' Sends the same wCena and wDanCena for wSifArt to every unit code in OrgEd, one Smeni1Cena call
  ''' each.
  ''' </summary>
  Public Shared Function MaloprCeniStaviIsti(OrgEd() As String, wSifArt As String, wCena As Decimal, wDanCena As String) As Boolean

    Dim i As Integer
    Dim uspeh As Boolean

    uspeh = True

    ' A failure does not stop the loop, so later units are still updated and the result is False
    ' if any call failed. An empty array gives UBound -1, the loop is skipped and the result is
    ' True.
    For i = 0 To UBound(OrgEd)
      If Not Smeni1Cena(OrgEd(i), wSifArt, wCena, wDanCena) Then uspeh = False
    Next

    Return uspeh

  End Function

  ''' <summary>
  ''' Runs sp_902 for one unit and article with today's date. Success here means only that no
  ''' exception was raised, because no return code is read.
  ''' </summary>
  Private Shared Function Smeni1Cena(wSifOe As String, wSifArt As String, wNovaCena As Decimal, wDanCena As String) As Boolean

    Dim selCmd As New SqlCommand
    Dim wDatumNov As Date = Date.Today
    Dim uspeh As Boolean = False

    Try
      With selCmd
        .Connection = cn
        .CommandType = CommandType.StoredProcedure
        .CommandText = "sp_902"

        .Parameters.Clear()
        ' The unit code must parse as a 16-bit integer. Text such as "abc", or a value above
        ' 32767, throws here, and the Catch turns that into False with a message.
        .Parameters.Add(New SqlParameter("@Sifra_oe", Convert.ToInt16(wSifOe)))
        .Parameters.Add(New SqlParameter("@Sifra_art", wSifArt))
        .Parameters.Add(New SqlParameter("@KrCena", wNovaCena))
        .Parameters.Add(New SqlParameter("@DanKrCena", wDanCena))
        .Parameters.Add(New SqlParameter("@Datum_Dok", wDatumNov))

        .ExecuteNonQuery()
        uspeh = True
      End With
    Catch ex As Exception
      uspeh = False
      MsgBox(ex.Message)
    End Try

    Return uspeh

  End Function

  ''' <summary>
  ''' Writes four values for an article through sp_PostaviCeni. Unlike the other helpers it has no
  ''' Try, so connection errors reach the caller along with the DataException raised below.
  ''' </summary>
  Public Shared Sub ZacuvajFixCeni(wSifraArt As String, wSegaDogCena As Decimal, wSegaMalCena As Decimal, wSegaGotCena As Decimal, _
                                            wSegaFakturna As Decimal)

    Dim insCmd As New SqlClient.SqlCommand, insSqlTxt As String
    Dim greska As Int32

    insSqlTxt = "sp_PostaviCeni"

    With insCmd
      .CommandType = CommandType.StoredProcedure
      .CommandText = insSqlTxt
      .Connection = cn

      .Parameters.Clear()
      .Parameters.Add(New SqlParameter("@sifra_art", wSifraArt))

      .Parameters.Add(New SqlParameter("@dogcena", wSegaDogCena))
      .Parameters("@dogcena").Scale = 4
      .Parameters.Add(New SqlParameter("@malcena", wSegaMalCena))
      .Parameters("@malcena").Scale = 4
      .Parameters.Add(New SqlParameter("@gotcena", wSegaGotCena))
      .Parameters("@gotcena").Scale = 4
      .Parameters.Add(New SqlParameter("@fakturna", wSegaFakturna))
      .Parameters("@fakturna").Scale = 4

      .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
      .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

      .ExecuteNonQuery()

      greska = Convert.ToInt32(.Parameters("@Greska").Value)

      ' A non-zero return code becomes an exception, so the caller learns of a refused write even
      ' though the call itself completed.
      If greska <> 0 Then
        Throw New DataException("sp_PostaviCeni returned " & greska.ToString())
      End If

    End With

  End Sub

  ''' <summary>
  ''' Loads the article through BazaArtikl.Podigni with PodigniOpcii.Postoecki and returns its EdM,
  ''' or "" if the load fails. The greska value it returns is not examined.
  ''' </summary>
  Public Shared Function EdMeraDaj(wSifArt As String) As String
    Dim uspeh As Boolean
    Dim greska As Greski
    Dim tArt As New BazaArtikl

    uspeh = tArt.Podigni(wSifArt, PodigniOpcii.Postoecki, greska)

    If uspeh Then
      Return tArt.EdM
    Else
      Return ""
    End If

  End Function

  ''' <summary>
  ''' Follows the same load-and-fallback pattern as EdMeraDaj, returning DaliSurov or "".
  ''' </summary>
  Public Shared Function DaliSurovDaj(wSifArt As String) As String
    Dim uspeh As Boolean
    Dim greska As Greski
    Dim tArt As New BazaArtikl

    uspeh = tArt.Podigni(wSifArt, PodigniOpcii.Postoecki, greska)

    If uspeh Then
      Return tArt.DaliSurov
    Else
      Return ""
    End If

  End Function

  Public Shared Function DivizArt(SifArt As String) As Integer
    Dim selCmd As SqlCommand
    Dim sqlTxt As String
    Dim uspeh As Boolean
    Dim wSifDiv As Integer = 0

    selCmd = New SqlCommand
    sqlTxt = "SP_Daj_Diviz_Art"

    Try

      With selCmd
        .CommandType = CommandType.StoredProcedure
        .CommandText = sqlTxt
        .Connection = cn

        .Parameters.Clear()
        .Parameters.Add(New SqlParameter("@Sifra_Art", SifArt))
        .Parameters.Add(New SqlParameter("@Sifra_Div", SqlDbType.Int))
        .Parameters("@Sifra_Div").Direction = ParameterDirection.Output


        .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
        .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

        .ExecuteNonQuery()

        If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
          uspeh = True
        Else
          uspeh = False
        End If

        If uspeh Then
          wSifDiv = Konv.ObjVoInt(selCmd.Parameters("@Sifra_Div").Value)
        End If

      End With

    Catch ex As Exception
      uspeh = False
      MessageBox.Show(ex.GetBaseException.ToString + " " + ex.Message)
    End Try

    Return wSifDiv
  End Function

  Public Shared Function DepozAmbArt(SifArt As String) As String
    Dim selCmd As SqlCommand
    Dim sqlTxt As String
    Dim uspeh As Boolean
    Dim wSifDepAmb As String = ""

    selCmd = New SqlCommand
    sqlTxt = "SP_Daj_DepozAmb_Art"

    Try

      With selCmd
        .CommandType = CommandType.StoredProcedure
        .CommandText = sqlTxt
        .Connection = cn

        .Parameters.Clear()
        .Parameters.Add(New SqlParameter("@Sifra_Art", SifArt))
        ' The output is declared as NVarChar of size 20, so values from the procedure are received
        ' at most 20 characters long.
        .Parameters.Add(New SqlParameter("@Sif_Depoz_Amb", SqlDbType.NVarChar, 20))
        .Parameters("@Sif_Depoz_Amb").Direction = ParameterDirection.Output


        .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
        .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

        .ExecuteNonQuery()

        If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
          uspeh = True
        Else
          uspeh = False
        End If

        If uspeh Then
          wSifDepAmb = Konv.ObjVoStr(selCmd.Parameters("@Sif_Depoz_Amb").Value)
        End If

      End With

    Catch ex As Exception
      uspeh = False
      MessageBox.Show(ex.GetBaseException.ToString + " " + ex.Message)
    End Try

    Return wSifDepAmb
  End Function

  Public Shared Function NajdiPlanskaCena(wSifOe As String, wSifArt As String, wDatum As Date, ByRef wCena As Decimal, ByRef wDanCena As String) As Boolean

    Dim selCmd As SqlCommand
    Dim sqlTxt As String
    Dim uspeh As Boolean
    Dim wImaZapis As String

    ' With a blank unit or article code the method returns False before the database call, leaving
    ' wCena and wDanCena unchanged.
    If wSifArt.Trim = "" OrElse wSifOe.Trim = "" Then Return False

    selCmd = New SqlCommand
    sqlTxt = "SP_DajPlanCenaZaArt"

    Try

      With selCmd
        .CommandType = CommandType.StoredProcedure
        .CommandText = sqlTxt
        .Connection = cn

        .Parameters.Clear()
        .Parameters.Add(New SqlParameter("@Sifra_Oe", wSifOe))
        .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
        .Parameters.Add(New SqlParameter("@Datum_Cena", wDatum))

        .Parameters.Add(New SqlParameter("@Cena", SqlDbType.Decimal))
        .Parameters("@Cena").Direction = ParameterDirection.Output
        .Parameters("@Cena").Scale = 4

        .Parameters.Add(New SqlParameter("@DanCena", SqlDbType.Char, 1))
        .Parameters("@DanCena").Direction = ParameterDirection.Output

        .Parameters.Add(New SqlParameter("@ImaZapis", SqlDbType.Char, 1))
        .Parameters("@ImaZapis").Direction = ParameterDirection.Output

        .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
        .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

        .ExecuteNonQuery()

        If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
          uspeh = True
        Else
          uspeh = False
        End If

        If uspeh Then

          wCena = Konv.ObjVoDec(selCmd.Parameters("@Cena").Value)
          wDanCena = Konv.ObjVoStr(selCmd.Parameters("@DanCena").Value)
          wImaZapis = Konv.ObjVoStr(selCmd.Parameters("@ImaZapis").Value)
          ' wCena and wDanCena are overwritten whenever the return code is 0, so a False result
          ' for an article without a planned price (@ImaZapis "N") can still change the caller's
          ' variables. On the early return they stay untouched.
          If wImaZapis <> "D" Then uspeh = False

        End If

      End With

    Catch ex As Exception
      uspeh = False
      MessageBox.Show(ex.GetBaseException.ToString + " " + ex.Message)
    End Try

    Return uspeh
  End Function

  Public Shared Function LikvidDokr(wSifOe As String, wSifDok As String, wBrojDok As String) As String

    Dim selCmd As SqlCommand
    Dim sqlTxt As String
    Dim uspeh As Boolean
    Dim wLikvid As String = ""

    ' Only wSifOe is trimmed before the blank check. A wSifDok or wBrojDok made up only of spaces
    ' still reaches the procedure.
    If wSifOe.Trim = "" OrElse wSifDok = "" OrElse wBrojDok = "" Then Return ""

    selCmd = New SqlCommand
    sqlTxt = "SP_DajLikvidDokr"

    Try

      With selCmd
        .CommandType = CommandType.StoredProcedure
        .CommandText = sqlTxt
        .Connection = cn

        .Parameters.Clear()
        .Parameters.Add(New SqlParameter("@Sifra_Oe", wSifOe))
        .Parameters.Add(New SqlParameter("@Sifra_Dok", wSifDok))
        .Parameters.Add(New SqlParameter("@Broj_Dok", wBrojDok))

        ' @Likvid is a Bit output, so the text returned depends on how Konv.ObjVoStr renders that
        ' boolean value.
        .Parameters.Add(New SqlParameter("@Likvid", SqlDbType.Bit, 1))
        .Parameters("@Likvid").Direction = ParameterDirection.Output

        .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
        .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

        .ExecuteNonQuery()

        If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
          uspeh = True
        Else
          uspeh = False
        End If

        If uspeh Then
          wLikvid = Konv.ObjVoStr(selCmd.Parameters("@Likvid").Value)
        End If

      End With

    Catch ex As Exception
      uspeh = False
      MessageBox.Show(ex.GetBaseException.ToString + " " + ex.Message)
    End Try

    Return wLikvid

  End Function

End Class
