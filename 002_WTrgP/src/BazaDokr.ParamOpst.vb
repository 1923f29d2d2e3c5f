' Builds the SQL parameters used to save a document header and its line items, and stores the keys
' the database returns. ParamOpst clears the command, has ParamKluc add the key parameters, then
' adds the header fields; with DaliDokrId it also marks @dokrid as output and @Broj_Dok as
' input-output, and SmestiID reads those back into bDokrId or bPrimaDokrId and bBroj_dok.
' CistoDodatnoNov reuses one command to call sp_ZacuvajStavr once per item in bStavr, passing the
' id SmestiID stored. A ParalDok pass swaps the sending and receiving units and forces direction
' "V"; ImaParalDok allows this only when bSifra_Za is "3". ZacuvajKPromet saves register turnover
' through BazaPromet on the same transaction.
Imports System.Data.SqlClient
Imports WTrgP.Konvertirano

Partial Public Class BazaDokr
    Inherits BazaOpstObj

    Private Sub ParamOpst(ByVal MojCmd As SqlCommand, ByVal DaliDokrId As Boolean, ByVal ParalDok As Boolean, ByVal DaliIzm As Boolean, ByVal DaliMozePovekeObidi As Boolean)
        With MojCmd
            ' Clearing first lets the same command be filled again for the main and the parallel
            ' pass without duplicate parameter names.
            .Parameters.Clear()
            ParamKluc(MojCmd, ParalDok, DaliIzm)
            If DaliIzm Then
                ' The receiving unit is null when there is no parallel document, unless
                ' bImaDodatna is "Z". Otherwise the two passes mirror each other: the parallel
                ' pass receives into bSifra_oe and sends from bSifra_prim, and the main pass does
                ' the reverse.
                If ImaParalDok() = False AndAlso bImaDodatna.Trim <> "Z" Then
                    .Parameters.Add(New SqlParameter("@novprima", System.DBNull.Value))
                Else
                    If ParalDok Then
                        .Parameters.Add(New SqlParameter("@novprima", Convert.ToInt16(bSifra_oe)))
                    Else
                        ' IIf evaluates both arguments, so Konv.TxtVoInt runs even when
                        ' bSifra_prim is empty. Its result is then discarded for DBNull.
                        .Parameters.Add(New SqlParameter("@novprima", IIf(bSifra_prim = "", System.DBNull.Value, Konv.TxtVoInt(bSifra_prim))))
                    End If
                End If
                ' Unlike @novprima, the sending unit depends only on ImaParalDok, not on
                ' bImaDodatna.
                If ImaParalDok() = False Then
                    .Parameters.Add(New SqlParameter("@novdava", System.DBNull.Value))
                Else
                    If ParalDok Then
                        .Parameters.Add(New SqlParameter("@novdava", Convert.ToInt16(bSifra_prim)))
                    Else
                        .Parameters.Add(New SqlParameter("@novdava", Convert.ToInt16(bSifra_oe)))
                    End If
                End If
            End If
            ' On the parallel pass the document is always written with direction "V", whatever
            ' bVlIzl holds.
            If ParalDok Then
                .Parameters.Add(New SqlParameter("@vlizl", "V"))
            Else
                .Parameters.Add(New SqlParameter("@vlizl", bVlIzl))
            End If

            .Parameters.Add(New SqlParameter("@Sifra_Za", bSifra_Za))
            .Parameters.Add(New SqlParameter("@Sifra_nal", Konv.ObjVoInt(bSifra_Nal)))
            If ParalDok Then
                ' A number of 0 means there is no order, so it is sent as DBNull. The parallel
                ' pass takes its number from bPrimaBroj_Nal.
                .Parameters.Add(New SqlParameter("@Broj_nal", IIf(bPrimaBroj_Nal = 0, System.DBNull.Value, bPrimaBroj_Nal)))
            Else
                .Parameters.Add(New SqlParameter("@Broj_nal", IIf(bBroj_Nal = 0, System.DBNull.Value, bBroj_Nal)))
            End If

            .Parameters.Add(New SqlParameter("@identif_br", bIdentif_Br))
            .Parameters.Add(New SqlParameter("@Ispratnica", bIspratnica))
            .Parameters.Add(New SqlParameter("@Opis", bOpis))
            .Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(bSifra_Kup = "", System.DBNull.Value, bSifra_Kup)))
            ' An empty code becomes DBNull. Any other text goes through Convert.ToInt16, which
            ' throws FormatException for non-numeric text and OverflowException above 32767.
            If bSifra_Obj = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_obj", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_obj", Convert.ToInt16(bSifra_Obj)))
            End If
            If bSifra_Mest = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_mest", System.DBNull.Value))
            Else
                ' Unlike the object code, the place code is converted to Int32, so larger values
                ' are accepted here.
                .Parameters.Add(New SqlParameter("@Sifra_mest", Convert.ToInt32(bSifra_Mest)))
            End If
            .Parameters.Add(New SqlParameter("@Datum_dok", bDatum_Dok))
            .Parameters.Add(New SqlParameter("@Uces", bUces))
            .Parameters.Add(New SqlParameter("@Kasa", bKasa))
            .Parameters.Add(New SqlParameter("@KasaPoDDV", bKasaPoDDV))
            .Parameters.Add(New SqlParameter("@rok", bRok))
            .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(bSifra_pat = "", System.DBNull.Value, bSifra_pat)))
            .Parameters.Add(New SqlParameter("@SerBr", bSerBr))
            .Parameters.Add(New SqlParameter("@KojaSmetka", bKojaSmetka))
            .Parameters.Add(New SqlParameter("@kto", bKto))
            .Parameters.Add(New SqlParameter("@Kurs", bKurs))
            .Parameters.Add(New SqlParameter("@KojaVal", IIf(bKojaVal = "", System.DBNull.Value, bKojaVal)))
            .Parameters.Add(New SqlParameter("@Toc200", bToc200))
            .Parameters.Add(New SqlParameter("@Marza", bMarza))
            .Parameters.Add(New SqlParameter("@Magvr", bMagvr))
            .Parameters.Add(New SqlParameter("@Magvrdan", bMagvrDan))
            .Parameters.Add(New SqlParameter("@Danok1", bDanok1))
            .Parameters.Add(New SqlParameter("@Danok2", bDanok2))
            .Parameters.Add(New SqlParameter("@Pdanok1", bPdanok1))
            .Parameters.Add(New SqlParameter("@Pdanok2", bPdanok2))
            .Parameters.Add(New SqlParameter("@PTrosok", bPTrosok))
            .Parameters.Add(New SqlParameter("@Dandokcena", bDanDokCena))
            .Parameters.Add(New SqlParameter("@DanMagCena", bDanMagCena))
            .Parameters.Add(New SqlParameter("@CenaIznos", bCenaIznos))
            .Parameters.Add(New SqlParameter("@ProcMarza", bProcMarza))
            .Parameters.Add(New SqlParameter("@tekstposle", bTekstPosle))
            .Parameters.Add(New SqlParameter("@Kod_danok", bKod_Danok))
            .Parameters.Add(New SqlParameter("@Sifra_Nivo", IIf(bNivo = "", System.DBNull.Value, bNivo)))
            .Parameters.Add(New SqlParameter("@Blokiran", IIf(bBlokiran = "", System.DBNull.Value, bBlokiran)))
            .Parameters.Add(New SqlParameter("@Sifra_OeNar", IIf(bRealOe = "", System.DBNull.Value, bRealOe)))
            .Parameters.Add(New SqlParameter("@Sifra_Nar", IIf(bRealDok = "", System.DBNull.Value, bRealDok)))
            .Parameters.Add(New SqlParameter("@Broj_Nar", IIf(bRealBroj = "", System.DBNull.Value, bRealBroj)))
            .Parameters.Add(New SqlParameter("@Izrab_Nar", IIf(bRealOper = "", System.DBNull.Value, bRealOper)))
            .Parameters.Add(New SqlParameter("@Spremil", IIf(bSpremil = "", System.DBNull.Value, bSpremil)))
            .Parameters.Add(New SqlParameter("@Usluzna", IIf(bUsluzna = "", System.DBNull.Value, bUsluzna)))
            .Parameters.Add(New SqlParameter("@TekstPred", bTekstPred))
            .Parameters.Add(New SqlParameter("@Spec_Forma_Pec", IIf(bSpecFormaPec = "", System.DBNull.Value, bSpecFormaPec)))
            ' With MapDivizProekt "P", the project number fills the @Sifra_Div slot instead of
            ' bSifra_Div.
            If TekParam.MapDivizProekt = "P" Then
                .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(bBrojProekt = "", System.DBNull.Value, bBrojProekt)))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(bSifra_Div = "", System.DBNull.Value, bSifra_Div)))
            End If
            ' The emptiness test is on bVreme_Dok, while the value sent is bDodadenNa.
            If bVreme_Dok = "" Then
                .Parameters.Add(New SqlParameter("@DodadenNa", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@DodadenNa", bDodadenNa))
            End If
            .Parameters.Add(New SqlParameter("@Sifra_Prev", IIf(bSifra_Prev = "", System.DBNull.Value, bSifra_Prev)))
            .Parameters.Add(New SqlParameter("@Likvid", IIf(bLikvid = "", System.DBNull.Value, bLikvid)))

            If DaliDokrId Then
                ' @Maxobidi is 1 unless both DaliMozePovekeObidi and bPovekeObidi are true. In
                ' that case the parameter is left out entirely.
                If Not DaliMozePovekeObidi Then
                    .Parameters.Add(New SqlParameter("@Maxobidi", 1))
                ElseIf Not bPovekeObidi Then
                    .Parameters.Add(New SqlParameter("@Maxobidi", 1))
                End If
                ' SmestiID reads the new row id back from @dokrid after execution. @Broj_Dok is
                ' sent in and may come back changed.
                .Parameters.Add(New SqlParameter("@dokrid", SqlDbType.Int))
                .Parameters.Item("@dokrid").Direction = ParameterDirection.Output
                .Parameters.Item("@Broj_Dok").Direction = ParameterDirection.InputOutput
            End If

            .Parameters.Add(New SqlParameter("@Plat_PerDan", bPlat_PerDan))
            .Parameters.Add(New SqlParameter("@Proc_PerDan", bProc_PerDan))

            ' These optional parameters are added only when they have a value, so the stored
            ' procedure receives no parameter at all for blank fields.
            If bDogBr <> "" Then .Parameters.Add(New SqlParameter("@DogBr", bDogBr))
            If bSifra_Kor <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Kor", bSifra_Kor))
            If bBrojProekt <> "" Then .Parameters.Add(New SqlParameter("@Broj_Proekt", bBrojProekt))
            .Parameters.Add(New SqlParameter("@Datum_Ispor", bDatIspor))
            If bAltBroj.Trim() <> "" Then .Parameters.Add(New SqlParameter("@AltBroj", bAltBroj))
            If bSSCC_Oznaka <> "" Then .Parameters.Add(New SqlParameter("@SSCC_Oznaka", bSSCC_Oznaka))
            If bVoBrNal_Glk.Trim() <> "" Then .Parameters.Add(New SqlParameter("@VoBrNal_Glk", Konv.ObjVoInt(bVoBrNal_Glk)))
            If bSifra_Mas <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Mas", bSifra_Mas))
            ' The other-company document id is sent only on insert, never on edit.
            If DaliIzm = False AndAlso bDokrIDDrFirma <> "" Then .Parameters.Add(New SqlParameter("@DokrIDDrFirma", bDokrIDDrFirma))
        End With
    End Sub

    ''' <summary>
    ''' The test is an exact match on "3" with no trimming, so " 3" yields False.
    ''' </summary>
    Public Overrides Function ImaParalDok() As Boolean
        'Tuka ImaParalDok strogo zavisi od tip.za 
        If bSifra_Za = "3" Then
            Return True
        End If
        Return False
    End Function

    Protected Overrides Sub SmestiID(ByVal NovCmd As SqlClient.SqlCommand, ByVal ParalDok As Boolean)
        If ParalDok Then
            bPrimaDokrId = Convert.ToInt32(NovCmd.Parameters.Item("@dokrid").Value)
        Else
            bDokrId = Convert.ToInt32(NovCmd.Parameters.Item("@dokrid").Value)
        End If
        bBroj_dok = Convert.ToString(NovCmd.Parameters.Item("@Broj_dok").Value)
    End Sub

    ''' <summary>
    ''' With no items, bStavAkciiProd is reset to Nothing and the function succeeds. Otherwise each
    ''' item is saved through its own sp_ZacuvajStavr call. The function returns True whenever the
    ''' loop finishes; a failing call surfaces as an exception from ExecuteNonQuery.
    ''' </summary>
    Private Function CistoDodatnoNov(ByVal MojCmd As SqlClient.SqlCommand, ByVal ParalDok As Boolean) As Boolean
        With MojCmd
            Dim i As Integer
            If bStavr Is Nothing Then
                bStavAkciiProd = Nothing
                Return True
            End If
            ' StaviNabcKata is "D" only for direction "V" with bDaliCenaSoa other than "N". The
            ' unit must match one of the four configured OrgNabcKat codes and the document type
            ' one of the four TipdNabcKat codes. The flag is the same for every item.
            Dim StaviNabcKata As String = "N"
            If bDaliCenaSoa <> "N" AndAlso bVlIzl = "V" Then
                If bSifra_oe = TekParam.OrgNabcKat1 OrElse bSifra_oe = TekParam.OrgNabcKat2 OrElse bSifra_oe = TekParam.OrgNabcKat3 OrElse bSifra_oe = TekParam.OrgNabcKat4 Then
                    If bSifra_dok = TekParam.TipdNabcKat1 OrElse bSifra_dok = TekParam.TipdNabcKat2 OrElse bSifra_dok = TekParam.TipdNabcKat3 OrElse bSifra_dok = TekParam.TipdNabcKat4 Then
                        StaviNabcKata = "D"
                    End If
                End If
            End If
            Dim wMaxAkciiProd As Integer = 0
            ' ReDim to -1 gives an empty array, so DodajStavAkciiProd starts from zero entries.
            ' wMaxAkciiProd tracks how many entries are filled.
            If TekParam.AkciiProdTab Then ReDim bStavAkciiProd(wMaxAkciiProd - 1)
            For i = 0 To UBound(bStavr)
                ' Text and parameters are reset on each pass because the previous item's
                ' parameters remain on the shared command. Keys are always built with DaliIzm
                ' False.
                .CommandText = "sp_ZacuvajStavr"
                .Parameters.Clear()
                ParamKluc(MojCmd, ParalDok, False)
                .Parameters.Add(New SqlParameter("@RBr", bStavr(i).STRBr))
                If ParalDok Then
                    .Parameters.Add(New SqlParameter("@VlIzl", "V"))
                Else
                    .Parameters.Add(New SqlParameter("@VlIzl", bStavr(i).STVlIzl))
                End If


                .Parameters.Add(New SqlParameter("@Sifra_art", bStavr(i).STSifra_Art))
                ' Quantities, alternate quantities and action counts are multiplied by bZnak. For
                ' example, a bZnak of -1 sends a quantity of 5 as -5.
                .Parameters.Add(New SqlParameter("@Kolic", bZnak * bStavr(i).STKolic))
                ' Prices are rounded to six decimals before sending.
                .Parameters.Add(New SqlParameter("@DokCena", Math.Round(bStavr(i).STDokCena, 6)))
                .Parameters.Add(New SqlParameter("@MagCena", Math.Round(bStavr(i).STMagCena, 6)))
                .Parameters.Add(New SqlParameter("@NabCena", Math.Round(bStavr(i).STNabCena, 6)))
                .Parameters.Add(New SqlParameter("@POsn", bStavr(i).STPOsn))
                .Parameters.Add(New SqlParameter("@POsnPren", bStavr(i).STPOsnPren))
                .Parameters.Add(New SqlParameter("@PTar", bStavr(i).STPTar))
                .Parameters.Add(New SqlParameter("@Uces", bStavr(i).STUces))
                .Parameters.Add(New SqlParameter("@DanDokCena", bStavr(i).STDanDokCena))
                .Parameters.Add(New SqlParameter("@DanMagCena", bStavr(i).STDanMagCena))
                .Parameters.Add(New SqlParameter("@CenaIznos", bStavr(i).STCenaIznos))
                .Parameters.Add(New SqlParameter("@Kod_Danok", bStavr(i).STKod_Danok))
                .Parameters.Add(New SqlParameter("@Datum_Dok", bDatum_Dok))
                .Parameters.Add(New SqlParameter("@Tros", bStavr(i).STTros))

                If bStavr(i).STKontrSer.Trim() = "" Then
                    .Parameters.Add(New SqlParameter("@KontrSer", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KontrSer", bStavr(i).STKontrSer.Trim()))
                End If
                .Parameters.Add(New SqlParameter("@DaliCenaSoa", bDaliCenaSoa))
                .Parameters.Add(New SqlParameter("@ImeMat", bStavr(i).STImeMat))
                .Parameters.Add(New SqlParameter("@EdMera", bStavr(i).STEdMera))
                .Parameters.Add(New SqlParameter("@StaviNabcKata", StaviNabcKata))
                If bStavr(i).STDobav.Trim() = "" Then
                    .Parameters.Add(New SqlParameter("@Dobav", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Dobav", bStavr(i).STDobav))
                End If
                .Parameters.Add(New SqlParameter("@KaloProc", bStavr(i).STKaloProc))

                ' The CRR code may be any object; it is compared as trimmed text and sent as an
                ' integer.
                If Konv.ObjVoStr(bStavr(i).STCrr).Trim() = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_CRR", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_CRR", Konv.ObjVoInt(bStavr(i).STCrr)))
                End If
                ' Items are tied to the header id from the matching pass, so the main and parallel
                ' documents each get their own items.
                If ParalDok Then
                    .Parameters.Add(New SqlParameter("@dokrid", bPrimaDokrId))
                Else
                    .Parameters.Add(New SqlParameter("@dokrid", bDokrId))
                End If
                ' Percentages are scaled by 100 into Int16, so 12.5 is sent as 1250. Anything
                ' above 327.67 overflows and throws.
                .Parameters.Add(New SqlParameter("@UcesOsn", Convert.ToInt16(bStavr(i).STUcesOsn * 100)))
                .Parameters.Add(New SqlParameter("@UcesKol", Convert.ToInt16(bStavr(i).STUcesKol * 100)))
                .Parameters.Add(New SqlParameter("@UcesDod", Convert.ToInt16(bStavr(i).STUcesDod * 100)))
                .Parameters.Add(New SqlParameter("@Proc_Rand", Convert.ToInt16(bStavr(i).STProc_Rand * 100)))

                .Parameters.Add(New SqlParameter("@Alt_Kolic", bZnak * bStavr(i).STAlt_Kolic))
                .Parameters.Add(New SqlParameter("@TrsCena", bStavr(i).STTrsCena))

                If bStavr(i).STNabCenaZadad Is Nothing OrElse bStavr(i).STNabCenaZadad = "" Then
                    .Parameters.Add(New SqlParameter("@NabCenaZadad", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@NabCenaZadad", bStavr(i).STNabCenaZadad))
                End If

                If bStavr(i).STBrAmbal <> 0 Then
                    .Parameters.Add(New SqlParameter("@BrAmbal", bStavr(i).STBrAmbal))
                End If
                ' This writes the normalized string back into the item, so a Nothing link becomes
                ' text before the Trim call.
                bStavr(i).STNarVrska = Konv.ObjVoStr(bStavr(i).STNarVrska)
                If bStavr(i).STNarVrska.Trim <> "" Then
                    .Parameters.Add(New SqlParameter("@NarID", bStavr(i).STNarVrska))
                End If
                If Konv.ObjVoStr(bStavr(i).STTokenKontr) = "" Then
                    .Parameters.Add(New SqlParameter("@TokenKontr", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@TokenKontr", Konv.ObjVoStr(bStavr(i).STTokenKontr)))
                End If

                ' An item with a package code is recorded once per code for the actions table when
                ' AkciiProdTab is on.
                If Konv.ObjVoStr(bStavr(i).STSifra_Art_Paket) = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Art_Paket", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Art_Paket", Konv.ObjVoStr(bStavr(i).STSifra_Art_Paket)))
                    If TekParam.AkciiProdTab Then
                        'Bukva na akcija (prodazba) za artiklot (paketot)
                        DodajStavAkciiProd(Konv.ObjVoStr(bStavr(i).STSifra_Art_Paket), bStavr(i).STKolku_Akcii, wMaxAkciiProd)
                    End If
                End If

                If bStavr(i).STKolku_Akcii = 0 Then
                    .Parameters.Add(New SqlParameter("@Kolku_Akcii", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Kolku_Akcii", bZnak * bStavr(i).STKolku_Akcii))
                End If
                If bNabCKatArtBezDDV = "D" Then
                    .Parameters.Add(New SqlParameter("@StaviNabCKataBezDDV", "D"))
                End If

                ' The procedure's return code is captured in @Greska, but the loop continues
                ' without reading it.
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters.Item("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
            Next
            ' When no package codes were collected, the array becomes Nothing rather than staying
            ' empty.
            If TekParam.AkciiProdTab AndAlso wMaxAkciiProd <= 0 Then bStavAkciiProd = Nothing
        End With

        Return True
    End Function

    ''' <summary>
    ''' Searches the first wKolkuAkciiProd entries and appends the code only if it is new, so a
    ''' repeated package keeps its first quantity. For example, with entries {A} and a call for B
    ''' with 3, the count becomes 2 and index 1 holds B with 3. The caller's counter is updated
    ''' through ByRef.
    ''' </summary>
    Private Sub DodajStavAkciiProd(ByVal wSifArtPaket As String, ByVal wKolku_Akcii As Integer, ByRef wKolkuAkciiProd As Integer)
        Dim i As Integer
        For i = 0 To wKolkuAkciiProd - 1
            If bStavAkciiProd(i).Sifra_Art = wSifArtPaket Then Exit Sub
        Next
        wKolkuAkciiProd = wKolkuAkciiProd + 1
        'Ne update-uvame i ne sakame da sozdavame prazni slogovi na tabelata
        ReDim Preserve bStavAkciiProd(wKolkuAkciiProd - 1)
        i = wKolkuAkciiProd - 1
        bStavAkciiProd(i).Sifra_Art = wSifArtPaket
        bStavAkciiProd(i).Kolic = wKolku_Akcii
    End Sub

    ''' <summary>
    ''' Returns True without saving unless bRegKasa is "D" and bPlkPromStavki exists. Otherwise it
    ''' hands the save to BazaPromet on the command's transaction, so the turnover commits or rolls
    ''' back with the document.
    ''' </summary>
    Private Function ZacuvajKPromet(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        If bRegKasa <> "D" Then Return True 'Ne smestuvaj promet

        If bPlkPromStavki Is Nothing Then
            Return True 'Promet ne e kreiran
        End If
        Dim qBazaProm As New BazaPromet
        Dim qGreski As Greski
        With qBazaProm
            ' The turnover is always saved as a new record on register "1". The document number is
            ' used both as the receipt number and as Departm.
            .ForsNov = True
            .Sifra_oe = Sifra_oe
            .Grp_Kasa = Sifra_dok
            .BrKasa = "1"
            .Broj_Ska = Broj_dok
            .Sifra_Oper = bSifOper
            .Departm = Broj_dok
            .StavkiPlkProm = StavkiPlkProm
            Return .Zacuvaj(qGreski, MojCmd.Transaction)
        End With
    End Function

End Class
