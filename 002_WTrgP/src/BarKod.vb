' Resolves a scanned or typed code to an article code, and builds and reads the 13-character
' labels printed by a weighing scale. NajdiSifraOdBar tries several lookups in order. When
' TekParam.DaliPelveLin is "D" it first tries the lot form or the sub-code lookup, then the
' SP_ArtKod procedure, which opens a pick list when several articles match, and last
' MerenArtiklLiE to read the code as a scale label. MerenArtiklLiE and NapraviBarKodVaga share the
' positions in TekParam.BarVagaKonfig, so a label built by one is read back by the other while
' that configuration is active. All database calls use the shared connection modPrv.cn, which must
' already be open.
Imports System.Data.SqlClient

Public Class BarKod
    ''' <summary>
    ''' true/false - vicialista - vo robiten-tab samo od kartKor/kartArt
    ''' </summary>
    Public Shared Function ProvDaliMozeBar(ByVal KojSifr As String) As Boolean
        Dim MozeBarKod As Boolean = True

        If KojSifr = "KatArt" OrElse KojSifr = "KartKor" Then
            MozeBarKod = True
        Else
            MozeBarKod = False
        End If

        Return MozeBarKod
    End Function

    ''' <summary>
    ''' Short form for callers that need no weighed quantity: the literal 0 goes to the ByRef
    ''' parameter through a temporary, so any quantity read from a scale label is discarded.
    ''' </summary>
    Public Shared Function NajdiSifraOdBar(ByVal ZaBarKod As String, _
                                           Optional ByRef wBoja As String = "", Optional ByRef wGol As String = "") As String
        Return NajdiSifraOdBar(ZaBarKod, wBoja, wGol, 0)
    End Function
    ''' <summary>
    ''' Returns an empty code when the lookup finds nothing, fails or raises an error, or when the
    ''' user leaves the pick list without a choice; wBoja and wGol are filled only by the two
    ''' lookups tried when TekParam.DaliPelveLin is "D".
    ''' </summary>
    Public Shared Function NajdiSifraOdBar(ByVal ZaBarKod As String, _
                    ByRef wBoja As String, ByRef wGol As String, _
                    ByRef wMerenaKolic As Decimal) As String
        Dim wSifra As String = ""
        Dim SQLCommand As New SqlCommand
        Dim MojRead As SqlClient.SqlDataReader
        Dim SpName, TTT As String, UIBnd As Integer = -1
        Dim acSiteSifri() As String, acSiteIminja() As String, acNomArt() As String
        Dim AktOPF As String

        ' Cleared first so a quantity from an earlier call never survives when this code turns out
        ' not to be a scale label.
        wMerenaKolic = 0
        TTT = ZaBarKod.Trim
        If TTT = "" Then Return wSifra

        If TekParam.DaliPelveLin = "D" Then
            ' A colon marks a lot code; the answer of BazaMagStavr.OdLot_BojaGol is returned as
            ' is, even if empty, so such codes never reach SP_ArtKod.
            If TTT.IndexOf(":") >= 0 Then
                BazaMagStavr.OdLot_BojaGol(TTT, wBoja, wGol, wSifra)

                Return wSifra
            Else
                ' An empty article code from the sub-code lookup falls through to the ordinary
                ' lookup below.
                DajArtBojaGolOdPodsifri(TTT, wBoja, wGol, wSifra)
                If wSifra <> "" Then
                    Return wSifra
                End If
            End If
        End If

        Try
            SpName = "SP_ArtKod"
            With SQLCommand
                .CommandType = CommandType.StoredProcedure
                .CommandText = SpName
                .Connection = modPrv.cn
                .Parameters.Clear()
                ' The trimmed text is sent, so leading or trailing spaces from the scanner do not
                ' affect the match.
                .Parameters.Add(New SqlClient.SqlParameter("@Nom", TTT))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                MojRead = SQLCommand.ExecuteReader
                If Convert.ToInt64(.Parameters("@Greska").Value) = 0 Then
                    Do While MojRead.Read
                        If MojRead.Item("sifra_art") Is DBNull.Value Then
                        Else
                            wSifra = Convert.ToString(MojRead.Item("sifra_art"))
                            AktOPF = Convert.ToString(MojRead.Item("imeart"))
                            ' UIBnd is the number of matched rows minus one: it stays -1 with no
                            ' match and reaches 1 or more when at least two articles share the
                            ' code, which is what opens the pick list below.
                            UIBnd += 1
                            If UIBnd = 0 Then
                                ReDim acSiteSifri(UIBnd)
                                ReDim acSiteIminja(UIBnd)
                                ReDim acNomArt(UIBnd)
                            ElseIf UIBnd < 100 Then
                                ' The three arrays stay parallel: index i holds the code, name and
                                ' scanned text of the same row.
                                ReDim Preserve acSiteSifri(UIBnd), acSiteIminja(UIBnd), acNomArt(UIBnd)
                            End If
                            acSiteSifri(UIBnd) = wSifra
                            acSiteIminja(UIBnd) = AktOPF
                            acNomArt(UIBnd) = TTT
                        End If
                    Loop
                End If

                MojRead.Close()

                ' The return value is set only after the reader is closed.
                If Convert.ToInt64(.Parameters("@Greska").Value) <> 0 Then
                    ' A non-zero return value discards any rows read and skips the pick list.
                    wSifra = ""
                    UIBnd = -1
                End If

                ' With two or more matches the user chooses; until then wSifra holds the last row
                ' read. A single match is returned directly.
                If UIBnd > 0 Then IzborOdBarKod(wSifra, acSiteSifri, acSiteIminja, acNomArt)
            End With
        Catch Kontra As System.Exception
            ' The reader is closed on error as well, because the shared connection cannot run
            ' another command while a reader is open on it.
            If MojRead IsNot Nothing AndAlso Not MojRead.IsClosed Then MojRead.Close()
            MsgBox(Kontra.Message)
            Return ""
        End Try

        If wSifra = "" Then
            Dim wBar As String

            ' Last resort: the untrimmed text is tried as a scale label (MerenArtiklLiE trims it
            ' itself); on success its article part becomes the code and wMerenaKolic the weighed
            ' quantity, while the amount flag and amount are passed as literals and dropped.
            If BarKod.MerenArtiklLiE(ZaBarKod, wBar, wMerenaKolic, False, 0) Then
                wSifra = wBar
            End If
        End If

        Return wSifra
    End Function

    ''' <summary>
    ''' Fills article, colour and size codes from the output parameters of sp_NajdiArtOdKatPodSifra;
    ''' on an error the message is shown and the ByRef arguments keep whatever the caller passed in.
    ''' </summary>
    Private Shared Sub DajArtBojaGolOdPodsifri(ByVal wNom As String, _
                ByRef wSifBoja As String, ByRef wSifGol As String, ByRef wSifArt As String)

        Try
            Dim SQLCommand As New SqlCommand
            With SQLCommand
                .Connection = modPrv.cn
                .CommandText = "sp_NajdiArtOdKatPodSifra"
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Nom", wNom))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", SqlDbType.VarChar, 20))
                .Parameters("@Sifra_Art").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Boja", SqlDbType.SmallInt))
                .Parameters("@Sifra_Boja").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Velic", SqlDbType.SmallInt))
                .Parameters("@Sifra_Velic").Direction = ParameterDirection.Output

                .ExecuteNonQuery()
                wSifArt = Konv.ObjVoStr(.Parameters("@Sifra_Art").Value)
                wSifBoja = Konv.ObjVoStr(.Parameters("@Sifra_Boja").Value)
                wSifGol = Konv.ObjVoStr(.Parameters("@Sifra_Velic").Value)

            End With
        Catch KontraS As System.Exception
            MsgBox(KontraS.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Shows the modal pick list built from the three parallel arrays; an empty choice sets wSif to
    ''' an empty code, which sends NajdiSifraOdBar on to the scale-label check.
    ''' </summary>
    Private Shared Sub IzborOdBarKod(ByRef wSif As String, _
                    ByVal acSiteSifri() As String, ByVal acSiteIminja() As String, ByVal acSiteNom() As String)
        Dim PickListFormaPict As New PickListArtikl(acSiteSifri, acSiteIminja, acSiteNom)
        PickListFormaPict.SrediGrid(200, 100, 700, 400)
        PickListFormaPict.ShowDialog()
        Dim wOdbraninaPickLista As String = PickListFormaPict.Odbrano
        If wOdbraninaPickLista <> "" Then
            wSif = wOdbraninaPickLista
        Else
            wSif = ""
        End If
        PickListFormaPict.Close()

    End Sub


    ''' <summary>
    ''' Accepts only a trimmed 13-character code starting with the configured prefix, or with "20"
    ''' when the configuration is off or has no prefix. Configured Poc_ positions are 1-based, hence
    ''' the -1. Without configuration, 2012340012509 gives article "1234" from index 2 and weight
    ''' text "01250" from index 7; if that reads as 1250 the quantity is 1.25. The last character is
    ''' not read.
    ''' </summary>
    Public Shared Function MerenArtiklLiE(ByVal wNekojString As String, _
                        ByRef wSifraArt As String, ByRef wKolic As Decimal, _
                        ByRef wDaliIznosOdVaga As Boolean, _
                        ByRef wDobienIznosOdVaga As Decimal) As Boolean
        wNekojString = wNekojString.Trim

        Dim DolzNekoj As Integer = wNekojString.Length
        If DolzNekoj <> 13 Then Return False

        If TekParam.BarVagaKonfig.BarKonfigAktiven AndAlso TekParam.BarVagaKonfig.Prefix <> "" Then
            If wNekojString.StartsWith(TekParam.BarVagaKonfig.Prefix) = False Then Return False
        Else
            If wNekojString.StartsWith("20") = False Then Return False
        End If

        If TekParam.BarVagaKonfig.BarKonfigAktiven Then
            wSifraArt = wNekojString.Substring(TekParam.BarVagaKonfig.Poc_Sifr - 1, TekParam.BarVagaKonfig.Dolz_Sifr)

            If TekParam.BarVagaKonfig.VagaDavaIznos = "D" Then
                wDaliIznosOdVaga = True
                wKolic = 0
                wDobienIznosOdVaga = Konv.TxtVoDec(wNekojString.Substring(TekParam.BarVagaKonfig.Poc_Tez - 1, TekParam.BarVagaKonfig.Dolz_Tez))
            Else
                wDaliIznosOdVaga = False
                ' Weight digits count as grams and are divided by 1000; in amount mode the digits
                ' are kept undivided and the quantity is 0.
                wKolic = Konv.TxtVoDec(wNekojString.Substring(TekParam.BarVagaKonfig.Poc_Tez - 1, TekParam.BarVagaKonfig.Dolz_Tez)) / 1000
            End If

        Else
            If TekParam.BarVagaKonfig.VagaDavaIznos = "D" Then
                wDaliIznosOdVaga = True
                ' In amount mode the article part grows to six characters and the amount is the
                ' four characters from index 8.
                wSifraArt = wNekojString.Substring(2, 6)
                wKolic = 0
                wDobienIznosOdVaga = Konv.TxtVoDec(wNekojString.Substring(8, 4))
            Else
                wDaliIznosOdVaga = False
                wSifraArt = wNekojString.Substring(2, 4)
                wKolic = Konv.TxtVoDec(wNekojString.Substring(7, 5)) / 1000
            End If

        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns True whenever the call itself ran, whatever the output value; on an error the
    ''' message is shown, False is returned and wKolicPak is left unchanged.
    ''' </summary>
    Public Shared Function KolicVoBarPak(ByVal wSifArt As String, _
            ByVal wNom As String, ByRef wKolicPak As Decimal) As Boolean
        Dim DaliUspeshno As Boolean = False

        Try
            Dim SQLCommand As New SqlCommand
            With SQLCommand
                .Connection = modPrv.cn
                .CommandText = "sp_Daj_ZaKolic_Nom"
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlClient.SqlParameter("@Nom", wNom))
                .Parameters.Add(New SqlClient.SqlParameter("@ZaKolic", SqlDbType.Decimal))
                ' The output parameter is declared with two decimal places, so the package
                ' quantity comes back at that precision.
                .Parameters("@ZaKolic").Scale = 2
                .Parameters("@ZaKolic").Direction = ParameterDirection.Output

                .ExecuteNonQuery()
                wKolicPak = Konv.ObjVoDec(.Parameters("@ZaKolic").Value)
                DaliUspeshno = True
            End With
        Catch KontraS As System.Exception
            MsgBox(KontraS.Message)
        End Try

        Return DaliUspeshno
    End Function

    ''' <summary>
    ''' Builds a label only when the configuration is active and has a prefix, otherwise BarKod
    ''' becomes an empty code; prefix, padded article code and padded weight are joined in the
    ''' layout MerenArtiklLiE reads back.
    ''' </summary>
    Public Shared Sub NapraviBarKodVaga(ByVal Sifra_Art As String, ByVal Kolic As Decimal, ByRef BarKod As String)
        Dim wPom As String, TettFul As String, NetiTeziFul As String

        wPom = ""
        If TekParam.BarVagaKonfig.BarKonfigAktiven AndAlso TekParam.BarVagaKonfig.Prefix <> "" Then
            wPom &= TekParam.BarVagaKonfig.Prefix

            TettFul = TekProm.SrediSifra(Sifra_Art, TekParam.BarVagaKonfig.Dolz_Sifr)
            wPom &= TettFul


            ' Weight becomes whole kilograms followed by exactly three gram digits: 1.25 gives "1"
            ' and "0.250" cut to "250", so "1250" goes to TekProm.SrediSifra for padding to
            ' Dolz_Tez.
            Kolic = Math.Round(Kolic, 3)
            Dim Kil As String = Math.Floor(CDbl(Kolic)).ToString
            Dim Gr As String = (CDbl(Kolic) - Math.Floor(CDbl(Kolic))).ToString("0.000").Substring(2, 3)

            NetiTeziFul = TekProm.SrediSifra(Kil & Gr, TekParam.BarVagaKonfig.Dolz_Tez)
            wPom &= NetiTeziFul
        End If

        BarKod = wPom
    End Sub


End Class
