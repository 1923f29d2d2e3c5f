' Reads one organisational unit's stock rows from the stored procedure sp_lanvenex_zaliha_oe_esl
' and turns each returned article into a TekstEtiketa record in the caller's ByRef array. The
' filters become procedure parameters, and empty filters are sent as DBNull. The reader runs on
' the shared connection cn. For every row the code picks the barcode and the label text, then
' works out the chosen current and old prices with and without VAT. It can also replace the
' current and old prices with the cash-register price. The reader is closed in Finally whether or
' not filling the rows succeeds.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports WTrgP.modPrv

Partial Public Class UnvMater

    '***************************************************************************************************************************************
    Public Shared Sub ElekLabeliZal(SifOrgEd As String, KoiArtikli As KojaZaliha, ArtikalOd As String, ArtikalDo As String, _
            Komintent As String, Podreduv As Podreduvanje, Grupa As String, Podgrupa As String, Lokacija As String, _
            PocnuvaSo As DaNe, KolkuMesta As String, dKojaCena As KojaCena, CeniOdKasa As DaNe, dKojaCenaSt As KojaCena, StariCeniOdKasa As DaNe, _
            wSifKup As String, wSifObj As String, ByRef KojTekstEtiketa As TekstEtiketa())

        ' Holds the stored procedure name that is used as the command text further down.
        Dim StrSql As String
        Dim edr As SqlDataReader
        Dim cm As SqlCommand
        Dim Broj As Integer
        Dim wKoiArtikli As String
        Dim wTipPodr As String
        Dim wPocnuvaSo As String
        Dim wSoPodgrupi As String
        Dim AltImeEtiketa As String
        Dim SoDanokCena As String
        Dim SoDanokMalCena As String
        Dim SoDanokDogCena As String
        Dim SoDanokStaraCena As String
        Dim SoDanokStaraMalCena As String
        Dim SoDanokStaraDogCena As String
        'Klucni zborovi za ovaa procedura ---> ElekLabeliZal

        StrSql = "sp_lanvenex_zaliha_oe_esl"
        ' The procedure always gets "S" for @Tip_Podr, whatever Podreduv says.
        wTipPodr = "S"

        ' These are fixed settings for whether MalCena (Cena2) and DogCena (Cena1) are stored with
        ' tax included. They drive bMalCena and bDogCena for every row, whatever price type the
        ' caller picked.
        SoDanokMalCena = TekParam.Cena2SoDanok.ToString.Trim
        SoDanokDogCena = TekParam.Cena1SoDanok.ToString.Trim
        ' The PecAltIme setting chooses how bTekst is built from Ime_3 and Ime_4 later in the row
        ' loop.
        AltImeEtiketa = TekParam.ZemiStr("PecAltIme")

        ' With no organisational unit the user gets a message and the sub returns before any query
        ' runs, so the caller's array is left as it was.
        If SifOrgEd = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If
        ' A blank upper bound turns the range into one article. If both bounds are empty, both go
        ' to the procedure as DBNull.
        If ArtikalDo.Trim = "" Then
            ArtikalDo = ArtikalOd
        End If
        wTipPodr = "S"
        ' If KoiArtikli matches none of these three values, wKoiArtikli stays Nothing. Nothing
        ' compares equal to "" at the later check, so @Koi_Artikli is sent as DBNull.
        If KoiArtikli = KojaZaliha.NeNula Then
            wKoiArtikli = "S"
        ElseIf KoiArtikli = KojaZaliha.Negativni Then           'Negativni 
            wKoiArtikli = "N"
        ElseIf KoiArtikli = KojaZaliha.Pozitivni Then
            wKoiArtikli = "P"
        End If

        ' "N" is the default and means the selected price is treated as net. Each branch below
        ' replaces it with the tax-included setting of the matching price column. For Osnovna the
        ' default is never read, because the row's own DanCena decides.
        SoDanokCena = "N"
        If dKojaCena = KojaCena.DogCena Then
            SoDanokCena = TekParam.Cena1SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.MalCena Then
            SoDanokCena = TekParam.Cena2SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.GotCena Then
            SoDanokCena = TekParam.Cena3SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.SpeCena Then
            SoDanokCena = TekParam.CenaSpeSoDanok.ToString.Trim
        End If

        SoDanokStaraMalCena = TekParam.Cena2SoDanok.ToString.Trim
        SoDanokStaraDogCena = TekParam.Cena1SoDanok.ToString.Trim
        SoDanokStaraCena = "N"
        If dKojaCenaSt = KojaCena.DogCena Then
            SoDanokStaraCena = TekParam.Cena1SoDanok.ToString.Trim
        ElseIf dKojaCenaSt = KojaCena.MalCena Then
            SoDanokStaraCena = TekParam.Cena2SoDanok.ToString.Trim
        ElseIf dKojaCenaSt = KojaCena.GotCena Then
            SoDanokStaraCena = TekParam.Cena3SoDanok.ToString.Trim
        ElseIf dKojaCenaSt = KojaCena.SpeCena Then
            SoDanokStaraCena = TekParam.CenaSpeSoDanok.ToString.Trim
        End If

        ' The command uses the module-level connection cn, which must already be open because the
        ' code never opens it here.
        cm = New SqlCommand()
        With cm
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = StrSql

            .Parameters.Clear()
            ' The organisational unit is converted to an integer before it is sent.
            .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
            ' Each optional filter is sent as DBNull instead of an empty string.
            If wKoiArtikli = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Artikli", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Artikli", wKoiArtikli))  'NENULA
            End If
            .Parameters.Add(New SqlParameter("@Tip_Podr", wTipPodr))    'TIP
            If ArtikalOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Od", ArtikalOd))
            End If
            If ArtikalDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Do", ArtikalDo))
            End If

            If Komintent = "" Then
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Komintent))
            End If


            If Grupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podgrupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgrupa))
            End If

            ' Both flags are fixed at "D" and the PocnuvaSo argument is not consulted.
            wSoPodgrupi = "D"
            .Parameters.Add(New SqlParameter("@SoPodgrupi", wSoPodgrupi))
            wPocnuvaSo = "D"
            .Parameters.Add(New SqlParameter("@PocnuvaSo", wPocnuvaSo))
            ' KolkuMesta goes to the procedure exactly as the caller passed it, as a string.
            .Parameters.Add(New SqlParameter("@KolkuMesta", KolkuMesta))
            If Lokacija = "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
            End If

        End With
        ' ExecuteReader runs before the Try. If it throws, there is no reader to close and the
        ' exception goes straight to the caller.
        edr = cm.ExecuteReader
        Try

        ' Starting at -1 makes the first row land at index 0, and Broj always ends as the last
        ' filled index.
        Broj = -1
        While edr.Read
            Broj = Broj + 1
            ' The array grows by one element per row. If the caller passed a non-empty array, the
            ' first ReDim Preserve cuts it to one element and rows overwrite it from index 0. When
            ' no rows come back, the caller's array is left untouched.
            If KojTekstEtiketa Is Nothing Then
                ReDim KojTekstEtiketa(Broj)
            Else
                ReDim Preserve KojTekstEtiketa(Broj)
            End If

            With KojTekstEtiketa(Broj)
                .bSif_art = Konv.ObjVoStr(edr("Sifra_Art")).Trim    'Sifra na Artikal

                ' The barcode depends on the company code. "TAC" uses the article code. "BIL" uses
                ' Nomen and falls back to the article code when Nomen is empty. Every other code
                ' uses Nomen even when it is empty.
                If TekParam.KojaFirma = "TAC" Then
                    .bSif_bar = .bSif_art  'Barkod
                ElseIf TekParam.KojaFirma = "BIL" Then
                    .bSif_bar = Konv.ObjVoStr(edr("Nomen")).Trim  'Barkod
                    If .bSif_bar = "" Then
                        .bSif_bar = .bSif_art  'Barkod
                    End If
                Else
                    .bSif_bar = Konv.ObjVoStr(edr("Nomen")).Trim  'Barkod
                End If
                .bImeart = UCase(Konv.ObjVoStr(edr("ImeArt"))).Trim  'Ime na Artikal
                .bImeArt2 = UCase(Konv.ObjVoStr(edr("ImeArt2"))).Trim     'Ime na Artikal2

                .bImaKomerc = Konv.ObjVoDouble(edr("ImaKomerc"))    'Komerc pakuvanje
                .bImaBroevi = Konv.ObjVoDouble(edr("ImaBroevi"))    'Broevi pakuvanje
                .bDDVProc = Konv.ObjVoDouble(edr("ProcOsn"))    'DDV Procent
                .bDeklArt = Konv.ObjVoStr(edr("DeklArt")).Trim       'Dekl. Ime na Artikal
                .bAltImeArt = Konv.ObjVoStr(edr("Alt_ime")).Trim
                .bImePodg = Konv.ObjVoStr(edr("Ime_Podg")).Trim

                .bAltIme2 = Konv.ObjVoStr(edr("Alt_ime2")).Trim
                .bIme_3 = Konv.ObjVoStr(edr("Ime_3")).Trim
                .bIme_4 = Konv.ObjVoStr(edr("Ime_4")).Trim
                ' bTekst is cleared first so that it stays empty when PecAltIme matches none of
                ' the cases, and also for "3/4", which only upper-cases the two names separately.
                .bTekst = ""
                .bRokTraDen = Konv.ObjVoInt(edr("RokTraDen"))
                .bVoPDA = Konv.ObjVoStr(edr("VoPDA")).Trim

                ' Example: with Ime_3 "milk" and Ime_4 "1L", the setting "34" gives "MILK  1L"
                ' with two spaces, and "43" gives "1L  MILK".
                If AltImeEtiketa = "3" Then
                    .bTekst = UCase(.bIme_3)
                ElseIf AltImeEtiketa = "4" Then
                    .bTekst = UCase(.bIme_4)
                ElseIf AltImeEtiketa = "3/4" Then
                    .bIme_3 = UCase(.bIme_3)
                    .bIme_4 = UCase(.bIme_4)
                ElseIf AltImeEtiketa = "34" Then
                    .bTekst = UCase(.bIme_3 + "  " + .bIme_4)
                ElseIf AltImeEtiketa = "43" Then
                    .bTekst = UCase(.bIme_4 + "  " + .bIme_3)
                End If

                ' For the basic price, the row's DanCena column decides whether Cena already
                ' includes VAT. Example: Cena 118 with ProcOsn 18 and DanCena "D" gives 100.00 net
                ' and 118.00 gross. With DanCena "N" it gives 118.00 net and 139.24 gross. bCena
                ' keeps the unrounded raw value. If dKojaCena matches no branch, none of the three
                ' current-price fields are set for that row.
                If dKojaCena = KojaCena.Osnovna Then
                    .bCena = Konv.ObjVoDouble(edr("Cena"))

                    If Konv.ObjVoStr(edr.Item("DanCena")) = "D" Then
                        .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(edr("Cena")) / (1 + (CDbl(.bDDVProc) / 100)), 2)
                        .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(edr.Item("Cena")), 2)
                    Else
                        .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(edr.Item("Cena")), 2)
                        .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(edr("Cena")) * (1 + (CDbl(.bDDVProc) / 100)), 2)
                    End If

                ElseIf dKojaCena = KojaCena.DogCena Then
                    .bCena = Konv.ObjVoDouble(edr("DogCena"))
                    If SoDanokCena = "D" Then
                        .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(edr("DogCena")) / (1 + (CDbl(.bDDVProc) / 100)), 2)
                        .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(edr.Item("DogCena")), 2)
                    Else
                        .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(edr.Item("DogCena")), 2)
                        .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(edr("DogCena")) * (1 + (CDbl(.bDDVProc) / 100)), 2)
                    End If
                ElseIf dKojaCena = KojaCena.MalCena Then
                    ' The retail price splits the same way, using the Cena2SoDanok flag captured
                    ' in SoDanokCena.
                    .bCena = Konv.ObjVoDouble(edr("MalCena"))
                    If SoDanokCena = "D" Then
                        .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(edr.Item("MalCena")) / (1 + (CDbl(.bDDVProc) / 100)), 2)
                        .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(edr.Item("MalCena")), 2)
                    Else
                        .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(edr("MalCena")), 2)
                        .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(edr("MalCena")) * (1 + (CDbl(.bDDVProc) / 100)), 2)
                    End If
                ElseIf dKojaCena = KojaCena.GotCena Then
                    .bCena = Konv.ObjVoDouble(edr("GotCena"))
                    If SoDanokCena = "D" Then
                        .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(edr.Item("GotCena")) / (1 + (CDbl(.bDDVProc) / 100)), 2)
                        .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(edr.Item("GotCena")), 2)
                    Else
                        .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(edr("GotCena")), 2)
                        .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(edr("GotCena")) * (1 + (CDbl(.bDDVProc) / 100)), 2)
                    End If
                ElseIf dKojaCena = KojaCena.SpeCena Then
                    .bCena = Konv.ObjVoDouble(edr("SpeCena"))
                    If SoDanokCena = "D" Then
                        .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(edr.Item("SpeCena")) / (1 + (CDbl(.bDDVProc) / 100)), 2)
                        .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(edr.Item("SpeCena")), 2)
                    Else
                        .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(edr("SpeCena")), 2)
                        .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(edr("SpeCena")) * (1 + (CDbl(.bDDVProc) / 100)), 2)
                    End If
                End If

                ' The package price is the rounded gross price times ImaKomerc. For example,
                ' 118.00 × 6 gives 708.00. A zero ImaKomerc gives 0.
                .bCenaPak = Math.Round(.bCenaSoDDV * .bImaKomerc, 2)

                ' Retail and contract gross prices are always filled from their own tax flags, so
                ' a label can show them next to the selected price.
                If SoDanokMalCena = "D" Then
                    .bMalCena = Math.Round(Konv.ObjVoDouble(edr.Item("MalCena")), 2)
                Else
                    .bMalCena = Math.Round(Konv.ObjVoDouble(edr("MalCena")) * (1 + (CDbl(.bDDVProc) / 100)), 2)
                End If
                If SoDanokDogCena = "D" Then
                    .bDogCena = Math.Round(Konv.ObjVoDouble(edr.Item("DogCena")), 2)
                Else
                    .bDogCena = Math.Round(Konv.ObjVoDouble(edr("DogCena")) * (1 + (CDbl(.bDDVProc) / 100)), 2)
                End If

                ' This mirrors the current-price block, using dKojaCenaSt and SoDanokStaraCena.
                ' For Osnovna it again relies on the row's DanCena.
                If dKojaCenaSt = KojaCena.Osnovna Then
                    .bStaraCena = Konv.ObjVoDouble(edr("Cena"))
                    If Konv.ObjVoStr(edr.Item("DanCena")) = "D" Then
                        .bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(edr("Cena")) / (1 + (CDbl(.bDDVProc) / 100)), 2)
                        .bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(edr.Item("Cena")), 2)
                    Else
                        .bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(edr.Item("Cena")), 2)
                        .bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(edr("Cena")) * (1 + (CDbl(.bDDVProc) / 100)), 2)
                    End If
                ElseIf dKojaCenaSt = KojaCena.DogCena Then
                    .bStaraCena = Konv.ObjVoDouble(edr("DogCena"))
                    If SoDanokStaraCena = "D" Then
                        .bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(edr.Item("DogCena")) / (1 + (CDbl(.bDDVProc) / 100)), 2)
                        .bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(edr.Item("DogCena")), 2)
                    Else
                        .bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(edr.Item("DogCena")), 2)
                        .bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(edr("DogCena")) * (1 + (CDbl(.bDDVProc) / 100)), 2)
                    End If
                ElseIf dKojaCenaSt = KojaCena.MalCena Then
                    .bStaraCena = Konv.ObjVoDouble(edr("MalCena"))

                    If SoDanokStaraCena = "D" Then
                        .bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(edr.Item("MalCena")) / (1 + (CDbl(.bDDVProc) / 100)), 2)
                        .bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(edr.Item("MalCena")), 2)
                    Else
                        .bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(edr.Item("MalCena")), 2)
                        .bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(edr("MalCena")) * (1 + (CDbl(.bDDVProc) / 100)), 2)
                    End If
                ElseIf dKojaCenaSt = KojaCena.GotCena Then
                    .bStaraCena = Konv.ObjVoDouble(edr("GotCena"))

                    If SoDanokStaraCena = "D" Then
                        .bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(edr.Item("GotCena")) / (1 + (CDbl(.bDDVProc) / 100)), 2)
                        .bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(edr.Item("GotCena")), 2)
                    Else
                        .bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(edr.Item("GotCena")), 2)
                        .bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(edr("GotCena")) * (1 + (CDbl(.bDDVProc) / 100)), 2)
                    End If
                ElseIf dKojaCenaSt = KojaCena.SpeCena Then
                    .bStaraCena = Konv.ObjVoDouble(edr("SpeCena"))

                    If SoDanokStaraCena = "D" Then
                        .bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(edr.Item("SpeCena")) / (1 + (CDbl(.bDDVProc) / 100)), 2)
                        .bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(edr.Item("SpeCena")), 2)
                    Else
                        .bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(edr.Item("SpeCena")), 2)
                        .bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(edr("SpeCena")) * (1 + (CDbl(.bDDVProc) / 100)), 2)
                    End If

                End If
                ' The old package price is built from the rounded old gross price, just like
                ' bCenaPak.
                .bStaraCenaPak = Math.Round(.bStaraCenaSoDDV * .bImaKomerc, 2)

                ' Both flags equal SoDanokMalCena and SoDanokDogCena, so these two values repeat
                ' the current retail and contract gross prices.
                If SoDanokStaraMalCena = "D" Then
                    .bStaraMalCena = Math.Round(Konv.ObjVoDouble(edr("MalCena")), 2)
                Else
                    .bStaraMalCena = Math.Round(Konv.ObjVoDouble(edr("MalCena")) * (1 + (CDbl(.bDDVProc) / 100)), 2)
                End If
                If SoDanokStaraDogCena = "D" Then
                    .bStaraDogCena = Math.Round(Konv.ObjVoDouble(edr("DogCena")), 2)
                Else
                    .bStaraDogCena = Math.Round(Konv.ObjVoDouble(edr("DogCena")) * (1 + (CDbl(.bDDVProc) / 100)), 2)
                End If

                'tuka go zema momentalnata cena od kasa
                If CeniOdKasa = DaNe.Da Then
                    ' Only bCena is replaced by the cash-register price. bCenaBezDDV, bCenaSoDDV
                    ' and bCenaPak keep the values worked out from the database row. The register
                    ' is queried once per article for each flag that is Da.
                    .bCena = Math.Round(Konv.ObjVoDouble(DosIfc.ZemiCenaOdKasa(KojTekstEtiketa(Broj).bSif_art)), 2)
                End If
                If StariCeniOdKasa = DaNe.Da Then
                    ' When both register flags are Da, bCena and bStaraCena get separately fetched
                    ' register prices for the same article code.
                    .bStaraCena = Math.Round(Konv.ObjVoDouble(DosIfc.ZemiCenaOdKasa(KojTekstEtiketa(Broj).bSif_art)), 2)
                End If

                ' IDLabela is read last, after all price work for the row is done.
                .bIDLabela = Konv.ObjVoInt(edr("IDLabela"))
            End With
        End While

        Finally
        ' Closing the reader in Finally frees cn for the next command, even when a conversion
        ' fails partway through. Rows filled before the failure stay in the array.
        edr.Close()
        End Try


    End Sub


    '*************************************************************************************************************************************************


End Class
