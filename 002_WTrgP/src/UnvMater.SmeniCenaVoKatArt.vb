' Shared helpers on the partial UnvMater class that call SQL Server stored procedures over the
' shared connection cn. They read and write article-catalogue prices, commercial-article links,
' promotional discounts, last sale prices, stock held in another database, and single prices on
' documents. Nearly every method builds a fresh SqlCommand, fills its parameters, runs it, and
' turns output parameters, reader columns or scalars into .NET values through ObjVoInt or
' ObjVoDec. Errors are caught and shown in a message box instead of being rethrown, so callers
' learn of failure only through a False or 0 result. NajdiCenaSporedTezPodgr differs: it loads
' BazaArtikl and BazaPodgrupi objects. The public AzFirmaArt loops over items and calls its
' private overload once per item.
Option Explicit On
Imports System.Data.SqlClient
Imports System.Data.SqlTypes

Partial Public Class UnvMater

    ''' <summary>27-10-2008
    ''' Da se utvrdi dali daden artikl ima komercijalen artikl
    ''' </summary>
    ''' <returns>Vrakja ID_ArtKomerc vo slucaj da artiklot ima, 0 vo sprotivno</returns>
    Public Shared Function ImaKomercArt(ByVal SifArt As String) As Int32

        Dim cmPostoi As New SqlCommand
        Dim cSql As String
        Dim bVrati_Greska As Boolean
        ' The function name doubles as the result variable. Setting it to 0 first means any path
        ' that skips the assignment below, including an exception, returns 0.
        ImaKomercArt = 0

        cSql = "SP_Daj_ImaKomerc_Art"

        Try

            With cmPostoi
                .CommandType = CommandType.StoredProcedure
                .CommandText = cSql
                .Connection = cn

                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@Sifra_Art", SifArt))
                .Parameters.Add(New SqlParameter("@ImaKomerc", SqlDbType.Int))
                .Parameters("@ImaKomerc").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                ' ParameterDirection.ReturnValue captures the procedure's RETURN status, not an
                ' output column; "@Greska" is only the key used to read it back.
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                ' Only a return status of 0 counts as success. Any other status leaves the result
                ' at 0 even if @ImaKomerc was filled: status 1 with @ImaKomerc 15 still returns 0.
                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    bVrati_Greska = True
                Else
                    bVrati_Greska = False
                End If

                If bVrati_Greska Then
                    ImaKomercArt = ObjVoInt(cmPostoi.Parameters("@ImaKomerc").Value)
                End If

            End With

        Catch ex As Exception
            bVrati_Greska = False

            ' The exception is not rethrown, so the caller receives 0, exactly as for an article
            ' with no commercial article.
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' proverka dali artiklot sodrzi EndE, tj ima komercijalen artikl A dali ne.<br/>
    ''' Vo taa primarna<br/>
    ''' 27-10-2008
    ''' </summary>
    ''' <param name="SifArt">Sifra_Art</param>
    ''' <param name="wSodrziEd">Decimal-promenliva, vo nea se vrakja boja zosto sodrzi EndE artiklot, nikogas, 1 komplet, 2 EndE</param>
    ''' <param name="wImaKomerc">Vo slucaj da ima vrakja vo koj komerc ima, 0 vo sprotivno</param>
    Public Shared Function SodrziEdArt(ByVal SifArt As String, ByRef wSodrziEd As Decimal, ByRef wImaKomerc As Int32) As Boolean
        Dim cmPostoi As New SqlCommand

        ' The ByRef outputs are cleared first, so the caller sees 0 in both if the call throws
        ' before they are assigned.
        wSodrziEd = 0
        wImaKomerc = 0

        Try

            With cmPostoi
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Daj_ImaKomSodrzEd_Art"
                .Connection = cn

                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@Sifra_Art", SifArt))
                .Parameters.Add(New SqlParameter("@ImaKomerc", SqlDbType.Int))
                .Parameters("@ImaKomerc").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@SodrziEd", SqlDbType.Decimal))
                .Parameters("@SodrziEd").Direction = ParameterDirection.Output
                ' Scale 6 lets the decimal output keep up to six fractional digits; with the
                ' default scale of 0 the fractional part would not come back.
                .Parameters("@SodrziEd").Scale = 6

                .ExecuteNonQuery()

                ' Both outputs are taken without checking the procedure's return status. A True
                ' result only means that no exception occurred.
                wImaKomerc = ObjVoInt(cmPostoi.Parameters("@ImaKomerc").Value)
                wSodrziEd = ObjVoDec(cmPostoi.Parameters("@SodrziEd").Value)

            End With

        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
            Return False

        End Try

        Return True

    End Function

    ''' <summary>
    ''' Price from weight: subgroup Planska_Cena × article Tezina / TekParam.TezFaktor, rounded to 4
    ''' places. For example, 120 × 0.5 / 1000 gives 0.06. When the result is False, wCenata is left
    ''' exactly as the caller passed it.
    ''' </summary>
    Public Shared Function NajdiCenaSporedTezPodgr(wSifArt As String, ByRef wCenata As Decimal) As Boolean
        Dim xGreski As Greski
        Dim wBazaA As New BazaArtikl
        Dim xGreska As Greski

        ' The subgroup is looked up by the loaded article's Sifra_podg, so the article load has to
        ' succeed first.
        If wBazaA.Podigni(wSifArt, PodigniOpcii.Postoecki, xGreski) Then
            Dim wBazaPodgrupi As New BazaPodgrupi
            Dim wVoBaza As Boolean = wBazaPodgrupi.Podigni(wBazaA.Sifra_podg, PodigniOpcii.Postoecki, xGreska)

            ' A subgroup that fails to load, or a weight or planned price of zero or less, gives
            ' False with no price.
            If wVoBaza AndAlso wBazaA.Tezina > 0 AndAlso wBazaPodgrupi.Planska_Cena > 0 Then
                ' Tezina is converted to Decimal so the whole product and division stay in Decimal
                ' arithmetic before Math.Round.
                wCenata = Math.Round(wBazaPodgrupi.Planska_Cena * Convert.ToDecimal(wBazaA.Tezina) / TekParam.TezFaktor, 4)
                Return True
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Nothing happens for a Nothing array or for a company code of 0 or less, so the default of 0
    ''' makes the call a no-op. The per-item results are ignored; a failing item shows its own
    ''' message and the loop goes on.
    ''' </summary>
    Public Shared Sub AzFirmaArt(ByVal acStavki() As Stavr, Optional wSifraFirma As Integer = 0)
        Dim wIdPF As Integer
        Dim wSifArt As String
        If acStavki Is Nothing Then Exit Sub
        If wSifraFirma <= 0 Then Exit Sub

        For wIdPF = 0 To acStavki.Length - 1

            wSifArt = acStavki(wIdPF).STSifra_Art

            AzFirmaArt(wSifArt, wSifraFirma)
        Next

    End Sub

    ''' <summary>
    ''' Stores wSifraFirma in the article's Drugo5 through SP_Stavi_Art_Drugo5. Returns True only
    ''' when the procedure's return status is 0; any exception gives False.
    ''' </summary>
    Private Shared Function AzFirmaArt(ByVal wSifArt As String, ByVal wSifraFirma As Integer) As Boolean
        Dim wGreska As String = ""
        Dim cmPostoi As New SqlCommand
        Dim cSql As String
        Dim bVrati_Greska As Boolean

        cSql = "SP_Stavi_Art_Drugo5"

        Try

            With cmPostoi
                .CommandType = CommandType.StoredProcedure
                .CommandText = cSql
                .Connection = cn

                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlParameter("@Drugo5", wSifraFirma))

                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    bVrati_Greska = True
                Else
                    bVrati_Greska = False
                End If

            End With

        Catch ex As Exception
            bVrati_Greska = False

            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try

        Return bVrati_Greska

    End Function

    Public Shared Function KnizenLiEDok(wDokrId As Int32) As Boolean
        ' Non-positive IDs return False without touching the database.
        If wDokrId <= 0 Then Return False

        Dim cm As New SqlCommand
        Dim bVrati_Greska As Boolean
        Dim wBrNal As Int32 = 0

        Try
            With cm
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_Knizen_Li_E_Dok"
                .Connection = cn

                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@DokrId", wDokrId))

                .Parameters.Add(New SqlParameter("@Broj_Nal", SqlDbType.Int))
                .Parameters("@Broj_Nal").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    bVrati_Greska = True
                Else
                    bVrati_Greska = False
                End If

                If bVrati_Greska Then
                    wBrNal = ObjVoInt(cm.Parameters("@Broj_Nal").Value)

                End If

            End With

        Catch ex As Exception
            bVrati_Greska = False
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)

        End Try

        ' The answer rests only on @Broj_Nal. Status 0 with Broj_Nal 57 gives True. A non-zero
        ' status or an exception leaves wBrNal at 0, which gives False.
        If wBrNal = 0 Then Return False Else Return True

    End Function

    Public Shared Function SmeniCenaVoKatArt(ByVal wSifArt As String, ByVal NovaCena As Decimal, Optional KojaCena As String = "CenaOsn", Optional NovaSoDanok As String = "N", Optional TrebaSoDanok As String = "N", Optional TrebaZaokr As Int32 = 2, Optional POsn As Decimal = 18) As Boolean
        'NovaSoDanok - vo kojot kalkulator vnesuvame, Trebasodanok - dali sakame izracunata vrednost da ja vrakjame so danok
        Dim cm As SqlCommand
        ' wRetVal becomes True only after ExecuteNonQuery returns, so an exception leaves it
        ' False.
        Dim wRetVal As Boolean = False

        ' A price of zero or less and a blank article code are rejected before any tax conversion
        ' or database call.
        If NovaCena <= 0 Then Return False
        If wSifArt.Trim = "" Then Return False

        ' Only the exact value "D" means "with tax"; any other string means "without". With POsn
        ' 18 and TrebaZaokr 2, a gross 118 becomes 118 / 1.18 = 100.00, and a net 100 becomes 100
        ' × 1.18 = 118.00. Equal flags send the price unchanged.
        If NovaSoDanok <> TrebaSoDanok Then
            If NovaSoDanok = "D" AndAlso TrebaSoDanok <> "D" Then
                NovaCena = Math.Round(NovaCena / (1 + (POsn / 100)), TrebaZaokr)
            ElseIf (NovaSoDanok <> "D" AndAlso TrebaSoDanok = "D") Then
                NovaCena = Math.Round(NovaCena * (1 + (POsn / 100)), TrebaZaokr)
            End If
        End If

        Try
            cm = New SqlCommand

            With cm
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PromeniEdnaCenaKatArt"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_art", wSifArt))
                .Parameters.Add(New SqlParameter("@NovaCena", NovaCena))
                ' KojaCena is passed to the procedure unchanged, defaulting to "CenaOsn".
                .Parameters.Add(New SqlParameter("@KojaCena", KojaCena))

                ' The procedure's return status is not read, so True means only that no exception
                ' occurred.
                .ExecuteNonQuery()
                wRetVal = True
            End With
        Catch ex As Exception
            MsgBox(ex.Message)

        End Try


        Return wRetVal

    End Function

    'brza promena na NPS
    Public Shared Function SmeniNPSVoKatArt(ByVal wSifArt As String, ByVal NovaCena As Decimal) As Boolean
        ' Same guards as SmeniCenaVoKatArt, but no tax conversion and no price selector; the value
        ' is sent as given.
        If NovaCena <= 0 Then Return False
        If wSifArt.Trim = "" Then Return False

        Dim wRetVal As Boolean = False

        Try
            Dim cm = New SqlCommand

            With cm
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PromeniNPSKatArt"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_art", wSifArt))
                .Parameters.Add(New SqlParameter("@NovaCena", NovaCena))
                .ExecuteNonQuery()
                wRetVal = True
            End With
        Catch ex As Exception
            MsgBox(ex.Message)

        End Try

        Return wRetVal
    End Function

    Public Shared Function DajRabatZaAkcija(Sifra_Art As String, Sifra_PodelKup As String, _
                                            wDatum As DateTime, ByRef Rabat As Decimal, Sifra_Kup As String) As Boolean
        Dim cm As New SqlCommand
        Dim ReadCM As SqlDataReader

        ' Rabat is zeroed before the guard, so a blank article code returns False with Rabat 0.
        Rabat = 0
        If Sifra_Art.Trim = "" Then Return False

        Try
            With cm
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajAkcRabatZaPodelKup"
                .Connection = cn

                .Parameters.Clear()
                ' An empty partition or customer code is sent as DBNull rather than as an empty
                ' string.
                .Parameters.Add(New SqlParameter("@Sifra_Podelba", IIf(Sifra_PodelKup = "", DBNull.Value, Sifra_PodelKup)))
                .Parameters.Add(New SqlParameter("@Sifra_Art", Sifra_Art))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(Sifra_Kup = "", DBNull.Value, Sifra_Kup)))
                .Parameters.Add(New SqlParameter("@Datum", wDatum))

                ReadCM = .ExecuteReader()
                With ReadCM
                    ' Only the first row's Rabat is used. When there are no rows, Rabat stays 0
                    ' but the function still returns True.
                    If .Read Then
                        Rabat = ObjVoDec(.Item("Rabat"))
                    End If
                    .Close()
                End With
            End With

            Return True
        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' No check on the code or the value, unlike SmeniCenaVoKatArt. True means only that no
    ''' exception occurred.
    ''' </summary>
    Public Shared Function Stavi_Kata_PCena6(ByVal SifArt As String, wPCena6 As Decimal) As Boolean
        Dim cm As SqlCommand
        Dim wRetVal As Boolean = False

        Try
            cm = New SqlCommand

            With cm
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_stavi_pcena6_kata"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Art", SifArt))
                .Parameters.Add(New SqlParameter("@PCena6", wPCena6))

                .ExecuteNonQuery()
                wRetVal = True
            End With
        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)

        End Try

        Return wRetVal

    End Function

    Public Shared Function Stavi_Kata_MalCena(ByVal SifArt As String, wCena As Decimal) As Boolean
        Dim cm As SqlCommand
        Dim wRetVal As Boolean = False

        Try
            cm = New SqlCommand

            With cm
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_stavi_malcena_kata"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Art", SifArt))
                .Parameters.Add(New SqlParameter("@MalCena", wCena))

                .ExecuteNonQuery()
                wRetVal = True
            End With
        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)

        End Try

        Return wRetVal

    End Function

    ''' <summary>
    ''' The document is identified by organisational-unit code, document type and number together.
    ''' True means only that no exception occurred.
    ''' </summary>
    Public Shared Function Mark_0_Pec_Dok(wSifOe As String, wSifDok As String, wBrDok As String) As Boolean
        Dim cm As SqlCommand
        Dim wRetVal As Boolean = False

        Try
            cm = New SqlCommand

            With cm
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_mark_0_pec_dok"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe", wSifOe))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", wSifDok))
                .Parameters.Add(New SqlParameter("@Broj_Dok", wBrDok))

                .ExecuteNonQuery()
                wRetVal = True
            End With
        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)

        End Try

        Return wRetVal
    End Function

    ''' <summary>
    ''' The target database name is passed as a parameter to the procedure. wZaliha is zeroed first,
    ''' so it stays 0 on an exception.
    ''' </summary>
    Public Shared Function ProvZalOdDrugaBaza(wImeBaza As String, wSifOe As String, wSifArt As String, ByRef wZaliha As Decimal) As Boolean

        wZaliha = 0

        Dim cm As New SqlCommand
        Try
            With cm
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Lanvenex_Zal_Druga_Baza"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@ImeBaza", wImeBaza))
                .Parameters.Add(New SqlParameter("@Sifra_Oe", wSifOe))
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))

                ' ExecuteScalar yields the first column of the first row, or Nothing when no rows
                ' come back. ObjVoDec turns that into the decimal stock.
                wZaliha = ObjVoDec(.ExecuteScalar)


            End With
            Return True

        Catch ex As Exception
            MsgBox(ex.Message)
            Return False

        End Try

    End Function

    Public Shared Function NajdiPoslProdCenaZaKup(ByVal wSifKup As String, wSifOe As String, ByVal wSifArt As String, ByRef wCena As Decimal,
                                                  wVratiCSoDan As String, wVlIzl As String, ByRef wUces As Decimal) As Boolean

        ' Both outputs are zeroed first, so a call that finds no row returns True with price 0 and
        ' share 0.
        wCena = 0
        wUces = 0
        Dim ReadCM As SqlDataReader
        Dim cm As New SqlCommand

        Try

            With cm
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PoslProdCenaZaKup"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Kup", wSifKup))
                ' Only the organisational-unit code is mapped from empty to DBNull; the customer
                ' and article codes are sent as given.
                .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(wSifOe = "", DBNull.Value, wSifOe)))
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlParameter("@VratiCenaSoDan", wVratiCSoDan))
                .Parameters.Add(New SqlParameter("@VlIzl", wVlIzl))

                ReadCM = .ExecuteReader
            End With

            With ReadCM
                ' Only the first row is read: DokCena becomes the price and Uces the share.
                If .Read Then
                    wCena = ObjVoDec(.Item("DokCena"))
                    wUces = ObjVoDec(.Item("Uces"))
                End If

                .Close()
            End With

            Return True
        Catch ex As Exception
            MsgBox(ex.Message)

            ' The inner empty Catch swallows any error from closing the reader, including when
            ' ExecuteReader never returned one.
            Try
                ReadCM.Close()
            Catch
            End Try

            Return False
        End Try


    End Function

    ''' <summary>
    ''' Scalar version of the customer lookup, keyed by a primary organisational unit. An empty
    ''' wSifOe is sent as DBNull.
    ''' </summary>
    Public Shared Function NajdiPoslProdCenaZaOrg(wSifOEPrim As String, wSifOe As String, ByVal wSifArt As String, ByRef wCena As Decimal, wVratiCSoDan As String) As Boolean

        wCena = 0
        Dim cm As New SqlCommand

        Try

            With cm
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PoslProdCenaZaOE"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OEPrim", wSifOEPrim))
                .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(wSifOe = "", DBNull.Value, wSifOe)))
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlParameter("@VratiCenaSoDan", wVratiCSoDan))

                wCena = ObjVoDec(.ExecuteScalar)
            End With

            Return True
        Catch ex As Exception
            MsgBox(ex.Message)

            Return False
        End Try


    End Function

    '/////////////////////////////////// Cednata cena na dok ////////////////// 
    'Vadenje na EdnaCena
    Public Shared Function DajEdnaCenaDok_CUDNA(ByVal SifOrgEd As String, ByVal SifTipDok As String, ByVal BrDok As String) As Decimal

        ' Returns the @DokCena output, which has scale 6, for the document given by unit, type and
        ' number. An exception also returns 0, so 0 cannot tell an error apart from a zero price.
        Dim cm As New SqlCommand

        Dim wPom As Decimal
        Try
            With cm
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_Daj_1Cena_Dok"
                .Connection = cn

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@sifra_oe", SifOrgEd))
                .Parameters.Add(New SqlParameter("@sifra_dok", SifTipDok))
                .Parameters.Add(New SqlParameter("@broj_dok", BrDok))

                .Parameters.Add(New SqlParameter("@DokCena", SqlDbType.Decimal))
                .Parameters("@DokCena").Direction = ParameterDirection.Output
                .Parameters("@DokCena").Scale = 6

                .ExecuteNonQuery()

                wPom = ObjVoDec(cm.Parameters("@DokCena").Value)

            End With

        Catch ex As Exception
            MsgBox(ex.Message)
            Return 0
        End Try
        Return wPom


    End Function

    '15-04-2013
    Public Shared Function DajEdnaCenaDok_CUDNA_ID(ByVal wDokrID As Integer) As Decimal

        ' Same as DajEdnaCenaDok_CUDNA, but the document is identified by its row ID alone.
        Dim cm As New SqlCommand

        Dim wPom As Decimal
        Try
            With cm
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_Daj_1Cena_Dok_ID"
                .Connection = cn

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@DokrId", wDokrID))

                .Parameters.Add(New SqlParameter("@DokCena", SqlDbType.Decimal))
                .Parameters("@DokCena").Direction = ParameterDirection.Output
                .Parameters("@DokCena").Scale = 6

                .ExecuteNonQuery()

                wPom = ObjVoDec(cm.Parameters("@DokCena").Value)

            End With

        Catch ex As Exception
            MsgBox(ex.Message)
            Return 0
        End Try
        Return wPom


    End Function

    'VpisEdnaCenaDok
    Public Shared Function StaviEdnaCenaDok_CUDNA(ByVal SifOrgEd As String, ByVal SifTipDok As String, ByVal BrDok As String, ByVal wDali_i_MagCena As String, ByVal wCena As Decimal) As Boolean

        ' Sends the price as @TrsCena together with the wDali_i_MagCena flag, both unchanged. True
        ' means only that no exception occurred.
        Dim cm As New SqlCommand


        Try
            With cm
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_Stavi_1Cena_Dok"
                .Connection = cn

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@sifra_oe", SifOrgEd))
                .Parameters.Add(New SqlParameter("@sifra_dok", SifTipDok))
                .Parameters.Add(New SqlParameter("@broj_dok", BrDok))
                .Parameters.Add(New SqlParameter("@Dali_I_MagCena", wDali_i_MagCena))
                .Parameters.Add(New SqlParameter("@TrsCena", wCena))

                .ExecuteNonQuery()

            End With

            Return True
        Catch ex As Exception
            MsgBox(ex.Message)

            Return False
        End Try


    End Function

    'Vpis 15-04-2013
    Public Shared Function StaviEdnaCenaDok_CUDNA_ID(ByVal wDokrId As Integer, ByVal wDali_i_MagCena As String, ByVal wCena As Decimal) As Boolean

        ' ID-keyed counterpart of StaviEdnaCenaDok_CUDNA, with the same parameters apart from the
        ' document key.
        Dim cm As New SqlCommand
        Try
            With cm
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_Stavi_1Cena_Dok_ID"
                .Connection = cn

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@DokrId", wDokrId))
                .Parameters.Add(New SqlParameter("@Dali_I_MagCena", wDali_i_MagCena))
                .Parameters.Add(New SqlParameter("@TrsCena", wCena))

                .ExecuteNonQuery()

            End With

            Return True
        Catch ex As Exception
            MsgBox(ex.Message)

            Return False
        End Try


    End Function

End Class
