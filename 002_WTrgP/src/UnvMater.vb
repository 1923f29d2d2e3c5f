' Provides shared, stateless lookups of article data for an article code and an OE code, or for an
' OE group, by running SQL Server stored procedures over the shared connection modPrv.cn. Every
' NajdiZal, NajdiCenaSoa, NajdiCeniITar and NajdiFixnaCenaEfik overload ends in the 26-argument
' NajdiCeniITar. That overload makes one SP_lanvenex_opsiren call and copies its output parameters
' into ByRef arguments. The shorter overloads declare throwaway locals for the values their
' callers do not ask for. NajdiZalGrp runs SP_lanvenex_zal_gr instead. No state is kept between
' calls, but modPrv.cn must be open first, and nothing here catches database exceptions.
Imports WTrgP.DataSet1

Partial Public Class UnvMater

  Public Shared Function NajdiZal(ByVal wSifOE As String, _
                           ByVal wSifArt As String) As Decimal

    ' These locals exist only to fill the ByRef list of the 11-argument NajdiCeniITar; everything
    ' except wSost is discarded when the method returns.
    Dim wCena As Decimal = 0
    Dim wTar As String = ""
    Dim wPosn As Decimal = 0
    Dim wImeArt As String = ""
    Dim wEdmera As String = ""
    Dim wDanCena As String = ""
    Dim wLokacija As String = ""
    Dim wImaKomerc As Decimal = 0
    ' wSost needs no initial value: it is returned only after a successful call, and that path
    ' always assigns it.
    Dim wSost As Decimal

    If NajdiCeniITar(wSifOE, wSifArt, wCena, wTar, wPosn, _
                     wImeArt, wEdmera, wDanCena, wSost, wLokacija, wImaKomerc) Then
      Return wSost
    End If

    ' Reached only when the procedure's return code is not 0.
    Return 0
  End Function

  Public Shared Function NajdiZal(ByVal wSifOE As String, _
                          ByVal wSifArt As String, _
                          ByRef wCena As Decimal) As Decimal

    Dim wTar As String = ""
    Dim wPosn As Decimal = 0
    Dim wImeArt As String = ""
    Dim wEdmera As String = ""
    Dim wDanCena As String = ""
    Dim wLokacija As String = ""
    Dim wImaKomerc As Decimal = 0
    Dim wSost As Decimal

    If NajdiCeniITar(wSifOE, wSifArt, wCena, wTar, wPosn, _
                     wImeArt, wEdmera, wDanCena, wSost, wLokacija, wImaKomerc) Then
      Return wSost
    End If

    Return 0
  End Function


  Public Shared Function NajdiCenaSoa(ByVal wSifOE As String, _
                                ByVal wSifArt As String, _
                                ByRef wPosn As Decimal, _
                                ByRef wDanCena As String, _
                                ByRef wSost As Decimal) As Decimal

    ' wCena starts at the Decimal default of 0 and is returned only after a successful call has
    ' overwritten it.
    Dim wCena As Decimal
    Dim wTar As String = ""
    Dim wImeArt As String = ""
    Dim wEdmera As String = ""
    Dim wLokacija As String = ""
    Dim wImaKomerc As Decimal = 0

    If NajdiCeniITar(wSifOE, wSifArt, wCena, wTar, wPosn, _
                     wImeArt, wEdmera, wDanCena, wSost, wLokacija, wImaKomerc) Then
      Return wCena
    End If

    Return 0
  End Function

  Public Shared Function NajdiCeniITar(ByVal wSifOE As String, _
                                        ByVal wSifArt As String, _
                                        ByRef wCena As Decimal, _
                                        ByRef wTar As String, _
                                        ByRef wPosn As Decimal, _
                                        ByRef wImeArt As String, _
                                        ByRef wEdmera As String, _
                                        ByRef wDanCena As String, _
                                        ByRef wSifra_Amb As String, _
                                        ByVal Nisto As String) As Boolean

    Dim wSpecRabat As Decimal
    Dim wSpecRabatOd As Date
    Dim wSpecRabatDo As Date
    Dim wSost As Decimal
    Dim wNabavna As Decimal
    Dim wMalCena As Decimal
    Dim wGotCena As Decimal
    Dim wSpeCena As Decimal
    Dim wPCena4 As Decimal
    Dim wPCena5 As Decimal
    Dim wPCena6 As Decimal
    Dim wRokKontrDali As String = ""
    Dim wLokacija As String = ""
    Dim wImaKomerc As Decimal
    Dim wDogCena As Decimal
    Dim wFaktcena As Decimal

    ' The empty DaliSpecRabat means the full overload does not assign the three special-discount
    ' locals.
    Return NajdiCeniITar(wSifOE, wSifArt, wCena, wTar, wPosn, wImeArt, wEdmera, _
                         wDanCena, wNabavna, wDogCena, wMalCena, wGotCena, _
                         wSpeCena, "", wSpecRabat, wSpecRabatOd, wSpecRabatDo, _
                         wSost, wRokKontrDali, wLokacija, wImaKomerc, _
                         wPCena4, wPCena5, wPCena6, wSifra_Amb, wFaktcena)

  End Function

  Public Shared Function NajdiCeniITar(ByVal wSifOE As String, _
                                        ByVal wSifArt As String, _
                                        ByRef wSpecRabat As Decimal, _
                                        ByRef wSpecRabatOd As Date, _
                                        ByRef wSpecRabatDo As Date) As Boolean

    Dim wCena As Decimal
    Dim wTar As String
    Dim wPosn As Decimal
    Dim wImeArt As String
    Dim wEdmera As String
    Dim wDanCena As String
    Dim wNabavna As Decimal
    Dim wDogCena As Decimal
    Dim wMalCena As Decimal
    Dim wGotCena As Decimal
    Dim wSpeCena As Decimal
    Dim wSost As Decimal
    Dim wPCena4 As Decimal
    Dim wPCena5 As Decimal
    Dim wPCena6 As Decimal
    Dim wRokKontrDali As String = ""
    Dim wLokacija As String = ""
    Dim wImaKomerc As Decimal
    Dim wSifra_Amb As String = ""
    Dim wFaktcena As Decimal

    Return NajdiCeniITar(wSifOE, wSifArt, wCena, wTar, wPosn, _
                         wImeArt, wEdmera, wDanCena, wNabavna, wDogCena, _
                         wMalCena, wGotCena, wSpeCena, "R", wSpecRabat, _
                         wSpecRabatOd, wSpecRabatDo, wSost, wRokKontrDali, _
                         wLokacija, wImaKomerc, wPCena4, wPCena5, _
                         wPCena6, wSifra_Amb, wFaktcena)

  End Function

  Public Shared Function NajdiCeniITar(ByVal wSifOE As String, _
                                       ByVal wSifArt As String, _
                                       ByRef wCena As Decimal, _
                                       ByRef wTar As String, _
                                       ByRef wPosn As Decimal, _
                                       ByRef wImeArt As String, _
                                       ByRef wEdmera As String, _
                                       ByRef wDanCena As String) As Boolean

    Dim wNabavna As Decimal
    Dim wDogCena As Decimal
    Dim wMalCena As Decimal
    Dim wGotCena As Decimal
    Dim wSpeCena As Decimal
    Dim wSpecRabat As Decimal
    Dim wSpecRabatOd As Date
    Dim wSpecRabatDo As Date
    Dim wSifra_Amb As String
    Dim wSost As Decimal
    Dim wPCena4 As Decimal
    Dim wPCena5 As Decimal
    Dim wPCena6 As Decimal
    Dim wRokKontrDali As String = ""
    Dim wLokacija As String = ""
    Dim wImaKomerc As Decimal
    Dim wFaktcena As Decimal

    Return NajdiCeniITar(wSifOE, wSifArt, wCena, wTar, wPosn, _
                         wImeArt, wEdmera, wDanCena, wNabavna, wDogCena, _
                         wMalCena, wGotCena, wSpeCena, "", wSpecRabat, _
                         wSpecRabatOd, wSpecRabatDo, wSost, wRokKontrDali, _
                         wLokacija, wImaKomerc, wPCena4, wPCena5, _
                         wPCena6, wSifra_Amb, wFaktcena)

  End Function

  Public Shared Function NajdiCeniITar(ByVal wSifOE As String, _
                                    ByVal wSifArt As String, _
                                    ByRef wCena As Decimal, _
                                    ByRef wTar As String, _
                                    ByRef wPosn As Decimal, _
                                    ByRef wImeArt As String, _
                                    ByRef wEdmera As String, _
                                    ByRef wDanCena As String, _
                                    ByRef wRokKontrDali As String) As Boolean

    Dim wNabavna As Decimal
    Dim wDogCena As Decimal
    Dim wMalCena As Decimal
    Dim wGotCena As Decimal
    Dim wSpeCena As Decimal
    Dim wSpecRabat As Decimal
    Dim wSpecRabatOd As Date
    Dim wSpecRabatDo As Date
    Dim wSifra_Amb As String
    Dim wSost As Decimal
    Dim wPCena4 As Decimal
    Dim wPCena5 As Decimal
    Dim wPCena6 As Decimal
    Dim wLokacija As String = ""
    Dim wImaKomerc As Decimal
    Dim wFaktcena As Decimal

    Return NajdiCeniITar(wSifOE, wSifArt, wCena, wTar, wPosn, _
                         wImeArt, wEdmera, wDanCena, wNabavna, wDogCena, _
                         wMalCena, wGotCena, wSpeCena, "", wSpecRabat, _
                         wSpecRabatOd, wSpecRabatDo, wSost, wRokKontrDali, _
                         wLokacija, wImaKomerc, wPCena4, wPCena5, _
                         wPCena6, wSifra_Amb, wFaktcena)
  End Function


  Public Shared Function NajdiCeniITar(ByVal wSifOE As String, _
                                   ByVal wSifArt As String, _
                                   ByRef wCena As Decimal, _
                                   ByRef wTar As String, _
                                   ByRef wPosn As Decimal, _
                                   ByRef wImeArt As String, _
                                   ByRef wEdmera As String, _
                                   ByRef wDanCena As String, _
                                   ByRef wSost As Decimal, _
                                   ByRef wLokacija As String, _
                                   ByRef wImaKomerc As Decimal) As Boolean

    Dim wNabavna As Decimal
    Dim wDogCena As Decimal
    Dim wMalCena As Decimal
    Dim wGotCena As Decimal
    Dim wSpeCena As Decimal
    Dim wSpecRabat As Decimal
    Dim wSpecRabatOd As Date
    Dim wSpecRabatDo As Date
    Dim wSifra_Amb As String
    Dim wPCena4 As Decimal
    Dim wPCena5 As Decimal
    Dim wPCena6 As Decimal
    Dim wRokKontrDali As String = ""
    Dim wFaktcena As Decimal

    Return NajdiCeniITar(wSifOE, wSifArt, wCena, wTar, wPosn, _
                         wImeArt, wEdmera, wDanCena, wNabavna, wDogCena, _
                         wMalCena, wGotCena, wSpeCena, "", wSpecRabat, _
                         wSpecRabatOd, wSpecRabatDo, wSost, wRokKontrDali, _
                         wLokacija, wImaKomerc, wPCena4, wPCena5, _
                         wPCena6, wSifra_Amb, wFaktcena)

  End Function

  Public Shared Function NajdiCeniITar(ByVal wSifOE As String, _
                                  ByVal wSifArt As String, _
                                  ByRef wCena As Decimal, _
                                  ByRef wTar As String, _
                                  ByRef wPosn As Decimal, _
                                  ByRef wImeArt As String, _
                                  ByRef wEdmera As String, _
                                  ByRef wDanCena As String, _
                                  ByRef wNabavna As Decimal, _
                                  ByRef wDogCena As Decimal, _
                                  ByRef wMalCena As Decimal, _
                                  ByRef wGotCena As Decimal, _
                                  ByRef wSpeCena As Decimal, _
                                  ByRef wPCena4 As Decimal, _
                                  ByRef wPCena5 As Decimal, _
                                  ByRef wPCena6 As Decimal, _
                                  ByRef wFaktCena As Decimal) As Boolean

    Dim wSpecRabat As Decimal
    Dim wSpecRabatOd As Date
    Dim wSpecRabatDo As Date
    Dim wSost As Decimal
    Dim wRokKontrDali As String = ""
    Dim wLokacija As String = ""
    Dim wImaKomerc As Decimal
    Dim wSifra_amb As String = ""

    Return NajdiCeniITar(wSifOE, wSifArt, wCena, wTar, wPosn, wImeArt, _
                         wEdmera, wDanCena, wNabavna, wDogCena, wMalCena, _
                         wGotCena, wSpeCena, "", wSpecRabat, wSpecRabatOd, _
                         wSpecRabatDo, wSost, wRokKontrDali, wLokacija, _
                         wImaKomerc, wPCena4, wPCena5, wPCena6, wSifra_amb, wFaktCena)
  End Function

  ''' <summary>
  ''' Picks one price column of the article by wFiksniCeni and returns it through wCena. It returns
  ''' False when the procedure's return code is not 0, or when wFiksniCeni matches none of the
  ''' listed members.
  ''' </summary>
  Public Shared Function NajdiFixnaCenaEfik(ByVal wSifOE As String, _
                             ByVal wSifArt As String, _
                             ByVal wFiksniCeni As FiksniCeni, _
                             ByRef wCena As Decimal) As Boolean

    Dim wTar1 As String
    Dim wPosn1 As Decimal
    Dim wImeArt1 As String
    Dim wEdmera1 As String
    Dim wDanCena1 As String
    Dim wNabavna1 As Decimal
    Dim wDogCena1 As Decimal
    Dim wMalCena1 As Decimal
    Dim wGotCena1 As Decimal
    Dim wSpeCena1 As Decimal
    ' An empty DaliSpecRabat1 keeps the special-discount locals unassigned, since only "R"
    ' requests them.
    Dim DaliSpecRabat1 As String = ""
    Dim wSpecRabat1 As Decimal
    Dim wSpecRabatOd1 As Date
    Dim wSpecRabatDo1 As Date
    Dim wSost1 As Decimal
    Dim wRokKontrDali1 As String = ""
    Dim wLokacija1 As String = ""
    Dim wImaKomerc1 As Decimal
    Dim wPCena4 As Decimal
    Dim wPCena5 As Decimal
    Dim wPCena6 As Decimal
    Dim wSifra_amb As String = ""
    Dim wFaktcena As Decimal

    ' wCena itself is passed, so after a successful call it already holds @cena before the Select
    ' Case runs.
    If NajdiCeniITar(wSifOE, wSifArt, wCena, wTar1, wPosn1, wImeArt1, _
                      wEdmera1, wDanCena1, wNabavna1, wDogCena1, wMalCena1, _
                      wGotCena1, wSpeCena1, DaliSpecRabat1, wSpecRabat1, wSpecRabatOd1, _
                      wSpecRabatDo1, wSost1, wRokKontrDali1, wLokacija1, wImaKomerc1, _
                      wPCena4, wPCena5, wPCena6, wSifra_amb, wFaktcena) Then
      ' For example, FiksniCeni.MalCena sets wCena to @malcena, and the method returns True.
      Select Case wFiksniCeni
        Case FiksniCeni.DogCena
          wCena = wDogCena1
        Case FiksniCeni.MalCena
          wCena = wMalCena1
        Case FiksniCeni.GotCena
          wCena = wGotCena1
        Case FiksniCeni.Fakturna
          wCena = wFaktcena
        Case FiksniCeni.SpeCena
          wCena = wSpeCena1
        ' KatalSoa has no assignment, so the result is the @cena value the call above already
        ' wrote into wCena.
        Case FiksniCeni.KatalSoa
        Case FiksniCeni.NabCena
          wCena = wNabavna1
        ' This returns False, but wCena has already been overwritten with @cena. After a False,
        ' wCena still holds the caller's value only when the procedure itself failed.
        Case Else
          Return False
      End Select
      Return True
    Else
      ' On procedure failure wCena was never assigned, so it keeps the caller's value.
      Return False
    End If

  End Function

  ''' <summary>
  ''' Full lookup that every other overload ends in. It runs SP_lanvenex_opsiren for one article and
  ''' unit and copies its output parameters into the ByRef arguments. It returns True only when
  ''' the procedure's return code is 0.
  ''' </summary>
  Public Shared Function NajdiCeniITar(ByVal wSifOE As String, _
           ByVal wSifArt As String, _
           ByRef wCena As Decimal, _
           ByRef wTar As String, _
           ByRef wPosn As Decimal, _
           ByRef wImeArt As String, _
           ByRef wEdmera As String, _
           ByRef wDanCena As String, _
           ByRef wNabavna As Decimal, _
           ByRef wDogCena As Decimal, _
           ByRef wMalCena As Decimal, _
           ByRef wGotCena As Decimal, _
           ByRef wSpeCena As Decimal, _
           ByVal DaliSpecRabat As String, _
           ByRef wSpecRabat As Decimal, _
           ByRef wSpecRabatOd As Date, _
           ByRef wSpecRabatDo As Date, _
           ByRef wSost As Decimal, _
           ByRef wRokKontrDali As String, _
           ByRef wLokacija As String, _
           ByRef wImaKomerc As Decimal, _
           ByRef wPCena4 As Decimal, _
           ByRef wPCena5 As Decimal, _
           ByRef wPCena6 As Decimal, _
           ByRef wSifra_amb As String, _
           ByRef wFaktCena As Decimal) As Boolean

    ' A new SqlCommand is built on every call against the shared modPrv.cn. ExecuteNonQuery needs
    ' that connection open, and any SqlException from it propagates to the caller.
    Dim cmd As SqlClient.SqlCommand
    Dim CommandText As String

    cmd = New SqlClient.SqlCommand
    CommandText = "SP_lanvenex_opsiren"
    With cmd
      .CommandType = CommandType.StoredProcedure
      .CommandText = CommandText
      .Connection = modPrv.cn
      .Parameters.Clear()

      .Parameters.Add(New SqlClient.SqlParameter("@sifra_art", wSifArt))
      ' @sifra_oe is bound to what Konv.TxtVoInt16 returns for wSifOE rather than to the raw
      ' string.
      .Parameters.Add(New SqlClient.SqlParameter("@sifra_oe", Konv.TxtVoInt16(wSifOE)))
      ' Char output parameters need an explicit size, and that size bounds the returned text: 40
      ' characters here, 10 for @Lokacija, 5 for @edmera.
      .Parameters.Add(New SqlClient.SqlParameter("@imeart", Data.SqlDbType.Char, 40))
      .Parameters("@imeart").Direction = ParameterDirection.Output
      ' @imeart2, @alt_ime, @alt_ime2, @alt_edmera, @kto, @proc_marza, @smatusl, @nnabcena,
      ' @popusmar, @sifra_podg and @tezina are bound as outputs, but their values are not copied
      ' into any argument.
      .Parameters.Add(New SqlClient.SqlParameter("@imeart2", Data.SqlDbType.Char, 40))
      .Parameters("@imeart2").Direction = ParameterDirection.Output
      .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Data.SqlDbType.Char, 10))
      .Parameters("@Lokacija").Direction = ParameterDirection.Output
      .Parameters.Add(New SqlClient.SqlParameter("@edmera", Data.SqlDbType.Char, 5))
      .Parameters("@edmera").Direction = ParameterDirection.Output
      .Parameters.Add(New SqlClient.SqlParameter("@alt_ime", Data.SqlDbType.Char, 40))
      .Parameters("@alt_ime").Direction = ParameterDirection.Output
      .Parameters.Add(New SqlClient.SqlParameter("@alt_ime2", Data.SqlDbType.Char, 40))
      .Parameters("@alt_ime2").Direction = ParameterDirection.Output
      .Parameters.Add(New SqlClient.SqlParameter("@alt_edmera", Data.SqlDbType.Char, 5))
      .Parameters("@alt_edmera").Direction = ParameterDirection.Output
      .Parameters.Add(New SqlClient.SqlParameter("@kto", Data.SqlDbType.Char, 6))
      .Parameters("@kto").Direction = ParameterDirection.Output
      ' Decimal outputs are given Scale 4, which sets how many decimal places the returned value
      ' carries.
      .Parameters.Add(New SqlClient.SqlParameter("@proc_marza", Data.SqlDbType.Decimal))
      .Parameters("@proc_marza").Direction = ParameterDirection.Output
      .Parameters("@proc_marza").Scale = 4
      .Parameters.Add(New SqlClient.SqlParameter("@smatusl", Data.SqlDbType.Char, 1))
      .Parameters("@smatusl").Direction = ParameterDirection.Output
      .Parameters.Add(New SqlClient.SqlParameter("@procosn", Data.SqlDbType.Decimal))
      .Parameters("@procosn").Direction = ParameterDirection.Output
      .Parameters("@procosn").Scale = 4
      .Parameters.Add(New SqlClient.SqlParameter("@vlez", Data.SqlDbType.Decimal))
      .Parameters("@vlez").Direction = ParameterDirection.Output
      .Parameters("@vlez").Scale = 4
      .Parameters.Add(New SqlClient.SqlParameter("@izlez", Data.SqlDbType.Decimal))
      .Parameters("@izlez").Direction = ParameterDirection.Output
      .Parameters("@izlez").Scale = 4
      .Parameters.Add(New SqlClient.SqlParameter("@cena", Data.SqlDbType.Decimal))
      .Parameters("@cena").Direction = ParameterDirection.Output
      .Parameters("@cena").Scale = 4
      .Parameters.Add(New SqlClient.SqlParameter("@dogcena", Data.SqlDbType.Decimal))
      .Parameters("@dogcena").Direction = ParameterDirection.Output
      .Parameters("@dogcena").Scale = 4
      .Parameters.Add(New SqlClient.SqlParameter("@malcena", Data.SqlDbType.Decimal))
      .Parameters("@malcena").Direction = ParameterDirection.Output
      .Parameters("@malcena").Scale = 4
      .Parameters.Add(New SqlClient.SqlParameter("@gotcena", Data.SqlDbType.Decimal))
      .Parameters("@gotcena").Direction = ParameterDirection.Output
      .Parameters("@gotcena").Scale = 4
      .Parameters.Add(New SqlClient.SqlParameter("@specena", Data.SqlDbType.Decimal))
      .Parameters("@specena").Direction = ParameterDirection.Output
      .Parameters("@specena").Scale = 4
      .Parameters.Add(New SqlClient.SqlParameter("@fakturna", Data.SqlDbType.Decimal))
      .Parameters("@fakturna").Direction = ParameterDirection.Output
      .Parameters("@fakturna").Scale = 4
      .Parameters.Add(New SqlClient.SqlParameter("@nabavna", Data.SqlDbType.Decimal))
      .Parameters("@nabavna").Direction = ParameterDirection.Output
      .Parameters("@nabavna").Scale = 4
      .Parameters.Add(New SqlClient.SqlParameter("@nnabcena", Data.SqlDbType.Decimal))
      .Parameters("@nnabcena").Direction = ParameterDirection.Output
      .Parameters("@nnabcena").Scale = 4
      .Parameters.Add(New SqlClient.SqlParameter("@sifra_tar", Data.SqlDbType.Char, 3))
      .Parameters("@sifra_tar").Direction = ParameterDirection.Output
      .Parameters.Add(New SqlClient.SqlParameter("@dancena", Data.SqlDbType.Char, 1))
      .Parameters("@dancena").Direction = ParameterDirection.Output
      .Parameters.Add(New SqlClient.SqlParameter("@popusmar", Data.SqlDbType.Char, 1))
      .Parameters("@popusmar").Direction = ParameterDirection.Output
      .Parameters.Add(New SqlClient.SqlParameter("@sifra_podg", Data.SqlDbType.Char, 6))
      .Parameters("@sifra_podg").Direction = ParameterDirection.Output
      .Parameters.Add(New SqlClient.SqlParameter("@imakomerc", Data.SqlDbType.Int))
      .Parameters("@imakomerc").Direction = ParameterDirection.Output
      .Parameters.Add(New SqlClient.SqlParameter("@tezina", Data.SqlDbType.Float))
      .Parameters("@tezina").Direction = ParameterDirection.Output
      .Parameters("@tezina").Scale = 4
      .Parameters.Add(New SqlClient.SqlParameter("@SpecRabat", Data.SqlDbType.Decimal))
      .Parameters("@SpecRabat").Direction = ParameterDirection.Output
      .Parameters("@SpecRabat").Scale = 4
      ' These SmallDateTime outputs are read into wSpecRabatOd and wSpecRabatDo only when
      ' DaliSpecRabat is "R".
      .Parameters.Add(New SqlClient.SqlParameter("@SpecRabatOd", Data.SqlDbType.SmallDateTime))
      .Parameters("@SpecRabatOd").Direction = ParameterDirection.Output
      .Parameters.Add(New SqlClient.SqlParameter("@SpecRabatDo", Data.SqlDbType.SmallDateTime))
      .Parameters("@SpecRabatDo").Direction = ParameterDirection.Output
      .Parameters.Add(New SqlClient.SqlParameter("@RokKontrDali", Data.SqlDbType.Char, 1))
      .Parameters("@RokKontrDali").Direction = ParameterDirection.Output
      .Parameters.Add(New SqlClient.SqlParameter("@PCena4", Data.SqlDbType.Decimal))
      .Parameters("@PCena4").Direction = ParameterDirection.Output
      .Parameters("@PCena4").Scale = 4
      .Parameters.Add(New SqlClient.SqlParameter("@PCena5", Data.SqlDbType.Decimal))
      .Parameters("@PCena5").Direction = ParameterDirection.Output
      .Parameters("@PCena5").Scale = 4
      .Parameters.Add(New SqlClient.SqlParameter("@PCena6", Data.SqlDbType.Decimal))
      .Parameters("@PCena6").Direction = ParameterDirection.Output
      .Parameters("@PCena6").Scale = 4
      .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Amb", Data.SqlDbType.Char, 6))
      .Parameters("@Sifra_Amb").Direction = ParameterDirection.Output
      ' @Greska is the procedure's RETURN value, not a declared parameter. Its value is available
      ' only after ExecuteNonQuery completes, and it alone decides between the two paths below.
      .Parameters.Add(New SqlClient.SqlParameter("@Greska", Data.SqlDbType.Int))
      .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
      .ExecuteNonQuery()
    End With

    ' Return code 0 means success. Any other code returns False, and no ByRef argument is written,
    ' so each keeps the value the caller passed in.
    If Convert.ToInt32(cmd.Parameters("@Greska").Value) = 0 Then
      wCena = Konv.ObjVoDec(cmd.Parameters("@cena").Value)
      wTar = Konv.ObjVoStr(cmd.Parameters("@sifra_tar").Value)
      wPosn = Konv.ObjVoDec(cmd.Parameters("@procosn").Value)
      wImeArt = Konv.ObjVoStr(cmd.Parameters("@imeart").Value)
      wEdmera = Konv.ObjVoStr(cmd.Parameters("@edmera").Value)
      wDanCena = Konv.ObjVoStr(cmd.Parameters("@dancena").Value)
      wNabavna = Konv.ObjVoDec(cmd.Parameters("@nabavna").Value)
      wDogCena = Konv.ObjVoDec(cmd.Parameters("@dogcena").Value)
      wMalCena = Konv.ObjVoDec(cmd.Parameters("@malcena").Value)
      wGotCena = Konv.ObjVoDec(cmd.Parameters("@gotcena").Value)
      wSpeCena = Konv.ObjVoDec(cmd.Parameters("@specena").Value)
      wPCena4 = Konv.ObjVoDec(cmd.Parameters("@PCena4").Value)
      wPCena5 = Konv.ObjVoDec(cmd.Parameters("@PCena5").Value)
      wPCena6 = Konv.ObjVoDec(cmd.Parameters("@PCena6").Value)
      wFaktCena = Konv.ObjVoDec(cmd.Parameters("@fakturna").Value)
      ' wSost is @vlez minus @izlez: @vlez 120 and @izlez 45 give 75, and a larger @izlez gives a
      ' negative result.
      wSost = Konv.ObjVoDec(cmd.Parameters("@vlez").Value) - Konv.ObjVoDec(cmd.Parameters("@izlez").Value)
      wLokacija = Konv.ObjVoStr(cmd.Parameters("@Lokacija").Value)
      ' @imakomerc arrives as an Int output but is stored in a Decimal argument.
      wImaKomerc = Konv.ObjVoDec(cmd.Parameters("@Imakomerc").Value)
      ' Only "R" fills the three special-discount arguments; any other value, including "", leaves
      ' them as passed.
      If DaliSpecRabat = "R" Then
        wSpecRabat = Konv.ObjVoDec(cmd.Parameters("@SpecRabat").Value)
        wSpecRabatOd = Konv.ObjVoDate(cmd.Parameters("@SpecRabatOd").Value)
        wSpecRabatDo = Konv.ObjVoDate(cmd.Parameters("@SpecRabatDo").Value)
      End If
      ' @RokKontrDali and @Sifra_Amb are copied on every successful call, whatever DaliSpecRabat
      ' holds.
      wRokKontrDali = Konv.ObjVoStr(cmd.Parameters("@RokKontrDali").Value)
      wSifra_amb = Konv.ObjVoStr(cmd.Parameters("@Sifra_Amb").Value)
      Return True
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Reads stock for a group of units through SP_lanvenex_zal_gr into wZaliha. It returns True only
  ''' for return code 0. On any other code wZaliha keeps the caller's value.
  ''' </summary>
  Public Shared Function NajdiZalGrp(ByVal wGrupaOE As String, _
                       ByVal wSifArt As String, _
                       ByRef wZaliha As Decimal) As Boolean

    ' Uses the same pattern as the full NajdiCeniITar: a fresh command on modPrv.cn, which must be
    ' open, with exceptions left to the caller.
    Dim cmd As SqlClient.SqlCommand
    Dim CommandText As String

    cmd = New SqlClient.SqlCommand
    CommandText = "SP_lanvenex_zal_gr"

    With cmd
      .CommandType = CommandType.StoredProcedure
      .CommandText = CommandText
      .Connection = modPrv.cn
      .Parameters.Clear()

      .Parameters.Add(New SqlClient.SqlParameter("@sifra_art", wSifArt))
      ' @gr_oe receives wGrupaOE as text without conversion, unlike @sifra_oe in NajdiCeniITar.
      .Parameters.Add(New SqlClient.SqlParameter("@gr_oe", wGrupaOE))
      .Parameters.Add(New SqlClient.SqlParameter("@zaliha", Data.SqlDbType.Decimal))
      .Parameters("@zaliha").Direction = ParameterDirection.Output
      ' Scale 4 matches the Decimal outputs of SP_lanvenex_opsiren, so both procedures return
      ' values with the same number of decimal places.
      .Parameters("@zaliha").Scale = 4
      .Parameters.Add(New SqlClient.SqlParameter("@Greska", Data.SqlDbType.Int))
      .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
      .ExecuteNonQuery()

    End With

    ' The return code is read only after ExecuteNonQuery; a nonzero code is the one failure here
    ' that does not throw.
    If Convert.ToInt32(cmd.Parameters("@Greska").Value) = 0 Then
      wZaliha = Konv.ObjVoDec(cmd.Parameters("@zaliha").Value)
      Return True
    Else
      Return False
    End If

  End Function

End Class
