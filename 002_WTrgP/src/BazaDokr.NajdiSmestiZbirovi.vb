' Totals a document from its rows and runs the steps that follow once the document is saved.
' NajdiSmestiZbirovi and NajdiSmestiZbiroviBezZaokr call IznosRed for each element of bStavr and
' add up its ByRef outputs. They store the sums in the object's amount properties and negate them
' when Znak is negative. NaknadniObr reads those stored amounts (Toc200) and the rows for its
' follow-up work: price updates, immediate posting with an optional payment document, order
' closing, an extra financial document and copying retail prices. The shared helpers work without
' an instance: three run stored procedures on modPrv.cn, and SpakNultiKolic drops zero-quantity
' rows from an array.
Partial Public Class BazaDokr
    Inherits BazaOpstObj
    
    ''' <summary>
    ''' Adds up IznosRed's outputs over all rows, then rounds each total once: Toc200 to
    ''' ZaokrSumaDok places, Magvr and MagVrDan to ZaokrSumaDokInterna, and the four Danok/Pdanok
    ''' totals to a fixed 2 places. Marza is Magvr minus (Toc200 less both Danok totals). For
    ''' example, Mag total 120, Dok total 118, Danok1 18 and Danok2 0 give 120 - (118 - 18 - 0) =
    ''' 20.
    ''' </summary>
    Public Sub NajdiSmestiZbirovi(ByVal wDanDokCena As String, ByVal wDanMagCena As String, ByVal wKod_Danok As String)
        Dim RedenIznos As Decimal, RedenIznosBezDan As Decimal
        Dim RedenIznMagVrDan As Decimal
        Dim IznosDanok1 As Decimal, IznosDanok2 As Decimal
        Dim PIznosDanok1 As Decimal, PIznosDanok2 As Decimal
        Dim iRed As Integer
        Dim wIznosDok As Decimal
        Dim wIznosMag As Decimal
        ' Every accumulator starts at zero, so an empty or missing bStavr still writes zero totals
        ' and the three passed codes to the properties.
        Dim wIznosDanok1 As Decimal = 0, wIznosDanok2 As Decimal = 0
        With Me
            wIznosDok = 0
            wIznosMag = 0
            Dim wIznosMagVr As Decimal = 0
            Dim wPIznosDanok1 As Decimal = 0, wPIznosDanok2 As Decimal = 0
            If Not bStavr Is Nothing Then
                For iRed = 0 To UBound(bStavr)
                    ' IznosRed overwrites all eight ByRef outputs on every call, so nothing is
                    ' reset between rows. bKasa goes in as the ProcKasa percentage, which applies
                    ' to every row alike.
                    Me.IznosRed(bStavr(iRed), RedenIznos, RedenIznosBezDan, RedenIznMagVrDan, iRed, IznosDanok1, IznosDanok2, _
                                PIznosDanok1, PIznosDanok2, wKod_Danok, bKasa)
                    wIznosDok = wIznosDok + RedenIznos
                    wIznosMag = wIznosMag + RedenIznosBezDan
                    wIznosMagVr = wIznosMagVr + RedenIznMagVrDan
                    wIznosDanok1 = wIznosDanok1 + IznosDanok1  'ova e ama proverai dali e potrebno vo odnos Win8dsvg
                    wIznosDanok2 = wIznosDanok2 + IznosDanok2  'ova e ama proverai dali e potrebno vo odnos Win8dsvg
                    wPIznosDanok1 = wPIznosDanok1 + PIznosDanok1
                    wPIznosDanok2 = wPIznosDanok2 + PIznosDanok2
                Next iRed
            End If
            'ova treba porano od dole za da vrzi za IznMagVar
            wIznosDok = Math.Round(wIznosDok, ZaokrSumaDok)
            wIznosMag = Math.Round(wIznosMag, ZaokrSumaDokInterna)
            wIznosMagVr = Math.Round(wIznosMagVr, ZaokrSumaDokInterna)
            ' The four percentage totals always round to 2 places, whatever the ZaokrSuma settings
            ' are.
            wIznosDanok1 = Math.Round(wIznosDanok1, 2)
            wIznosDanok2 = Math.Round(wIznosDanok2, 2)
            wPIznosDanok1 = Math.Round(wPIznosDanok1, 2)
            wPIznosDanok2 = Math.Round(wPIznosDanok2, 2)

            .Toc200 = wIznosDok
            ' Marza is computed from the totals after rounding, so it matches the stored Toc200,
            ' Magvr and Danok values exactly.
            .Marza = wIznosMag - (wIznosDok - wIznosDanok1 - wIznosDanok2)
            .Danok1 = wIznosDanok1
            .Danok2 = wIznosDanok2
            .Magvr = wIznosMag
            .MagVrDan = wIznosMagVr
            .Pdanok1 = wPIznosDanok1
            .Pdanok2 = wPIznosDanok2
            .DanDokCena = wDanDokCena
            .DanMagCena = wDanMagCena
            .Kod_Danok = wKod_Danok
            ' With bSamoNivel "D", Toc200 is taken off MagVrDan and then zeroed, e.g. MagVrDan 150
            ' and Toc200 100 become 50 and 0. Marza is not recomputed, so it still reflects the
            ' Toc200 before zeroing. This runs before the Znak flip, so a negative sign applies to
            ' the difference.
            If (Not bSamoNivel Is Nothing) AndAlso (bSamoNivel = "D") Then
                .MagVrDan = .MagVrDan - .Toc200
                .Toc200 = 0
            End If
            ' Only a negative Znak flips the eight amounts; zero or positive leaves them as
            ' computed. The three code properties are never negated.
            If .Znak < 0 Then
                .Toc200 = -.Toc200
                .Marza = -.Marza
                .Danok1 = -.Danok1
                .Danok2 = -.Danok2
                .Magvr = -.Magvr
                .MagVrDan = -.MagVrDan
                .Pdanok1 = -.Pdanok1
                .Pdanok2 = -.Pdanok2
            End If
        End With
    End Sub
    ''' <summary>
    ''' Same accumulation and sign handling as NajdiSmestiZbirovi, but the totals are not rounded
    ''' and there is no bSamoNivel adjustment of MagVrDan and Toc200. Per-row amounts are still
    ''' rounded inside IznosRed, while the per-row Danok and PDanok values arrive unrounded and stay
    ''' unrounded here.
    ''' </summary>
    Public Sub NajdiSmestiZbiroviBezZaokr(ByVal wDanDokCena As String, ByVal wDanMagCena As String, ByVal wKod_Danok As String)
        Dim RedenIznos As Decimal, RedenIznosBezDan As Decimal
        Dim RedenIznMagVrDan As Decimal
        Dim IznosDanok1 As Decimal, IznosDanok2 As Decimal
        Dim PIznosDanok1 As Decimal, PIznosDanok2 As Decimal
        Dim iRed As Integer
        Dim wIznosDok As Decimal
        Dim wIznosMag As Decimal
        Dim wIznosDanok1 As Decimal = 0, wIznosDanok2 As Decimal = 0
        With Me
            wIznosDok = 0
            wIznosMag = 0
            Dim wIznosMagVr As Decimal = 0
            Dim wPIznosDanok1 As Decimal = 0, wPIznosDanok2 As Decimal = 0
            If Not bStavr Is Nothing Then
                For iRed = 0 To UBound(bStavr)
                    Me.IznosRed(bStavr(iRed), RedenIznos, RedenIznosBezDan, RedenIznMagVrDan, iRed, IznosDanok1, IznosDanok2, _
                                PIznosDanok1, PIznosDanok2, wKod_Danok, bKasa)
                    wIznosDok = wIznosDok + RedenIznos
                    wIznosMag = wIznosMag + RedenIznosBezDan
                    wIznosMagVr = wIznosMagVr + RedenIznMagVrDan
                    wIznosDanok1 = wIznosDanok1 + IznosDanok1  'ova e ama proverai dali e potrebno vo odnos Win8dsvg
                    wIznosDanok2 = wIznosDanok2 + IznosDanok2  'ova e ama proverai dali e potrebno vo odnos Win8dsvg
                    wPIznosDanok1 = wPIznosDanok1 + PIznosDanok1
                    wPIznosDanok2 = wPIznosDanok2 + PIznosDanok2
                Next iRed
            End If
            .Toc200 = wIznosDok
            .Marza = wIznosMag - (wIznosDok - wIznosDanok1 - wIznosDanok2)
            .Danok1 = wIznosDanok1
            .Danok2 = wIznosDanok2
            .Magvr = wIznosMag
            .MagVrDan = wIznosMagVr
            .Pdanok1 = wPIznosDanok1
            .Pdanok2 = wPIznosDanok2
            .DanDokCena = wDanDokCena
            .DanMagCena = wDanMagCena
            .Kod_Danok = wKod_Danok
            If .Znak < 0 Then
                .Toc200 = -.Toc200
                .Marza = -.Marza
                .Danok1 = -.Danok1
                .Danok2 = -.Danok2
                .Magvr = -.Magvr
                .MagVrDan = -.MagVrDan
                .Pdanok1 = -.Pdanok1
                .Pdanok2 = -.Pdanok2
            End If
        End With
    End Sub
    ''' <summary>
    ''' Computes one row's amounts from quantity, the two prices and two percentages: PosDan
    ''' (STPOsn) for the Mag side and PConstDan for the Dok side. The flags STDanDokCena and
    ''' STDanMagCena decide whether a price is divided down by its percentage or multiplied up.
    ''' NabIznos, MagIznos and MagIznosDan are rounded to ZaokrStavkaDok; the Danok and PDanok
    ''' outputs are not rounded.
    ''' </summary>
    Private Sub IznosRed(ByVal Stavka As Stavr, ByRef NabIznos As Decimal, ByRef MagIznos As Decimal, _
                ByRef MagIznosDan As Decimal, ByVal KojRed As Integer, ByRef Danok1 As Decimal, ByRef Danok2 As Decimal, _
                ByRef PDanok1 As Decimal, ByRef PDanok2 As Decimal, ByVal wKod_danok As String, ByVal ProcKasa As Decimal)
        'so promeni vo 96 ja zadrza samo i staroto
        Dim Uces As Decimal, DanDok As Decimal, PDanMag As Decimal, PIznDan As Decimal
        Dim Kolic As Decimal, DanMag As Decimal
        Dim DokCen As Decimal, MagCen As Decimal
        Dim PosDan As Decimal, PConstDan As Decimal
        Uces = Stavka.STUces
        PosDan = Stavka.STPOsn
        ' Code "C" forces PConstDan to 0, so DanDok and PIznDan both become 1 and Danok1 and
        ' Danok2 come out 0 for every row.
        If wKod_danok = "C" Then
            PConstDan = 0
        Else
            PConstDan = Stavka.STPOsnPren
        End If

        ' With flag "D", DokCena is used as is for NabIznos and is divided by PIznDan to get the
        ' base for Danok. Otherwise it is the base and NabIznos is multiplied up. With PConstDan
        ' 18: "D" gives DanDok 1 and PIznDan 1.18; anything else gives DanDok 1.18 and PIznDan 1.
        If Stavka.STDanDokCena = "D" Then
            DanDok = 1
            PIznDan = 1 + PConstDan / 100
        Else
            DanDok = 1 + PConstDan / 100
            PIznDan = 1
        End If
        ' Mirrors the Dok side for MagCena. With PosDan 5, MagCen 105, Kolic 1 and flag "D":
        ' MagIznos = 105 / 1.05 = 100 and MagIznosDan = 105. Without "D", MagCen 100 gives
        ' MagIznos 100 and MagIznosDan 105.
        If Stavka.STDanMagCena = "D" Then
            DanMag = 1 + PosDan / 100
            PDanMag = 1
        Else
            DanMag = 1
            PDanMag = 1 + PosDan / 100
        End If


        Kolic = Stavka.STKolic
        ' In bSamoNivel "D" mode every amount of the row is based on STAlt_Kolic instead of
        ' STKolic.
        If Not bSamoNivel Is Nothing Then
            If bSamoNivel = "D" Then
                Kolic = Stavka.STAlt_Kolic
            End If
        End If
        DokCen = Stavka.STDokCena
        MagCen = Stavka.STMagCena


        'pres so promeni 96
        If PosDan > GranDanok Then
            Danok2 = 0
            PDanok2 = 0
            ' Example: Kolic 2, DokCen 59, Uces 0, ProcKasa 0, PIznDan 1.18, PConstDan 18 gives
            ' (118 / 1.18) * 0.18 = 18. PDanok uses the Mag base: (Kolic * MagCen / DanMag) *
            ' PosDan / 100.
            Danok1 = ((Kolic * DokCen * (1 - Uces / 100) * (1 - ProcKasa / 100)) / PIznDan) * PConstDan / 100
            PDanok1 = ((Kolic * MagCen) / DanMag) * PosDan / 100
        Else
            Danok1 = 0
            PDanok1 = 0
            Danok2 = ((Kolic * DokCen * (1 - Uces / 100) * (1 - ProcKasa / 100)) / PIznDan) * PConstDan / 100
            PDanok2 = ((Kolic * MagCen) / DanMag) * PosDan / 100
        End If

        'nov od Win8dsvg
        NabIznos = Math.Round(Kolic * DokCen * DanDok * _
                                (1 - Uces / 100) * (1 - ProcKasa / 100), ZaokrStavkaDok)
        MagIznos = Math.Round((Kolic * MagCen) / DanMag, ZaokrStavkaDok)
        MagIznosDan = Math.Round(Kolic * MagCen * PDanMag, ZaokrStavkaDok)
    End Sub


    ''' <summary>
    ''' Runs the follow-up steps in a fixed order. BeseSostojba is the state the object was in,
    ''' which decides whether a payment document may be created.
    ''' </summary>
    Public Overrides Sub NaknadniObr(ByVal BeseSostojba As SostDataObj)
        'brojdok e BrojDok na fakturata

        If Sifra_Za = "1" Or Sifra_Za = "3" Then UnvMater.UslugiNabceniStaviNa0(bDokrId, Nothing)
        ' FIFO repricing needs both flags to be "D". It runs after UslugiNabceniStaviNa0 and only
        ' for Sifra_Za "1" or "3".
        If TekParam.NabCeniOdmaPresm = "D" AndAlso bNabFifo = "D" Then
            'vo slucaj da e nacin FIFO tretirana smetka
            If Sifra_Za = "1" Or Sifra_Za = "3" Then UnvMater.SrediNabCeniPoDok(bDokrId, Nothing)
        End If

        ' Posts just this one document: the same number and date are passed as both ends of each
        ' range to AzurDokumenti.
        If OdmaAz = "D" Then
            Dim wAzur As New OpstTextBox
            Dim bAzur As Boolean = obrKniz.AzurDokumenti(Me.Sifra_oe, Me.Sifra_dok, _
                Me.Broj_dok, Me.Broj_dok, Me.Datum_dok, Me.Datum_dok, "", wAzur, _
                Nothing, "", False, False, 0, "", "")
            ' A payment is created only when posting succeeded, UplDok is set and not "0", and the
            ' object was newly defined. Editing an existing document therefore never adds a second
            ' payment. The amount is Toc200 after the Znak sign was applied. The result of
            ' VnesiUplata is not acted on.
            If bAzur AndAlso UplDok <> "0" AndAlso UplDok <> "" AndAlso _
               BeseSostojba = SostDataObj.DefiniranNov Then
                Dim bNovaUPL As Boolean
                bNovaUPL = VnesiUplata(Me.Sifra_oe, Me.Sifra_dok, Me.Broj_dok, UplDok, Me.Toc200)
            End If
        End If

        ' SifAvtoDel "D" takes precedence: the ElseIf branch is skipped even when ParcZatvNar or
        ' bRealNacinZatv are set.
        If TekParam.SifAvtoDel = "D" Then
            If bRealOe <> "" Then
                ' NaracKontraStav runs only when StaviNaracReal reports success.
                If UnvMater.StaviNaracReal(bRealOe, bRealDok, bRealBroj, Nothing) Then
                    UnvMater.NaracKontraStav(bRealOe, bRealDok, bRealBroj, Nothing, 0)
                End If
            End If
        ElseIf ParcZatvNar = "D" OrElse _
               bRealNacinZatv = "E" OrElse _
               bRealNacinZatv = "D" OrElse _
               bRealNacinZatv = "C" Then
            'ramka (narac) za avt Deleg
            If bRealOe <> "" Then
                Dim wNacZ As String
                ' ParcZatvNar "D" forces mode "E" whatever bRealNacinZatv holds.
                If ParcZatvNar = "D" Then
                    wNacZ = "E"
                Else
                    wNacZ = bRealNacinZatv
                End If
                UnvMater.NaracKontraStavPoDokr(Me, bRealOe, bRealDok, bRealBroj, Nothing, wNacZ)
            End If
        End If

        '290504 za da sodrza
        'izmeni spored vlijanie vo nalog 13, vidi vo BazaFinDok

        If bIznosKP <> 0 Then
            ' A failure here only shows a message; the remaining steps still run and nothing is
            ' returned to the caller.
            If Not SrvFin.DodajFinDok(Me.Sifra_oe, OdmaKP, _
                Me.Sifra_Kup, bBrojKP, _
                Me.Kto, Me.Datum_dok, bIznosKP) Then
                MsgBox("Kasata primi ne e vnesena")
            End If
        End If

        'na 190605 ne e najdobro, ama baraa da ne prenesuvam mat.grupi
        'vo vrska so frankatura
        If TekParam.MaloprOrgIstiCeni <> "" AndAlso _
                TekParam.MaloprGrpIstiCeni <> "" AndAlso bDaliCenaSoa = "D" Then
            ' Sifra_Za "2" is matched on Sifra_oe and Sifra_Za "3" on Sifra_prim, each against
            ' either of the two configured units. MaloprOrg2IstiCeni is not checked for empty
            ' here.
            If (Sifra_Za = "2" AndAlso Sifra_oe = TekParam.MaloprOrgIstiCeni) OrElse _
                (Sifra_Za = "3" AndAlso Sifra_prim = TekParam.MaloprOrgIstiCeni) OrElse _
                (Sifra_Za = "2" AndAlso Sifra_oe = TekParam.MaloprOrg2IstiCeni) OrElse _
                (Sifra_Za = "3" AndAlso Sifra_prim = TekParam.MaloprOrg2IstiCeni) Then
                If Not bStavr Is Nothing Then
                    Dim wBaza As New BazaGrOrg
                    Dim wOrgEd() As String
                    Dim gGreska As Greski
                    With wBaza
                        ' If the group does not load, wOrgEd stays Nothing, the price copy is
                        ' skipped, and gGreska is not reported.
                        If .Podigni(TekParam.MaloprGrpIstiCeni, PodigniOpcii.Postoecki, gGreska) = True Then
                            wOrgEd = .OrgEdinici
                        Else
                            wOrgEd = Nothing
                        End If
                    End With
                    If Not wOrgEd Is Nothing Then
                        Dim iGrStav As Integer
                        For iGrStav = 0 To UBound(bStavr)
                            ' Each row pushes its article's STMagCena and STDanMagCena flag to
                            ' every unit of the loaded group. Rows repeating an article are
                            ' applied in array order.
                            UnvMater.MaloprCeniStaviIsti(wOrgEd, bStavr(iGrStav).STSifra_Art, bStavr(iGrStav).STMagCena, bStavr(iGrStav).STDanMagCena)
                        Next
                    End If
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Loads the existing financial document for the given unit, type and number, then saves a new
    ''' one of type SifDokUpl for Iznos. Customer, date and Kto are copied from the loaded document.
    ''' Returns False if the load or the save fails, and True otherwise.
    ''' </summary>
    Private Function VnesiUplata(ByVal SifOrgEd As String, ByVal SifDokFak As String, ByVal BrDokFak As String, ByVal SifDokUpl As String, ByVal Iznos As Decimal) As Boolean
        ' slucaj Fak->uplata K. pri 
        Dim DBet As New BazaFinDok
        Dim DUpl As New BazaFinDok
        Dim wBrNalog As Integer
        Dim bNniza As Boolean
        Dim ggGreska As Greski
        DBet.Odnovo()
        DBet.Sifra_OE = SifOrgEd
        DBet.Sifra_Dok = SifDokFak
        DBet.Broj_dok = BrDokFak

        bNniza = DBet.Podigni(True, PodigniOpcii.Postoecki, ggGreska)
        If bNniza Then
            'Ne e bitno kod koeficiti
            Dim wLinkVezna(0) As Integer
            Dim DodadenIznos(0) As Decimal
            wLinkVezna(0) = DBet.AnID
            DodadenIznos(0) = Iznos
            With DUpl
                .Odnovo()
                .ForsNov = True
                .Sifra_OE = SifOrgEd
                .Sifra_Dok = SifDokUpl
                ' Broj_Nal is read before SledenBroj and assigned back after it, so the new
                ' document keeps the value it had right after Odnovo.
                wBrNalog = .Broj_Nal
                .Broj_dok = DUpl.SledenBroj()
                .Broj_Nal = wBrNalog
                .Sifra_Kup = DBet.Sifra_Kup
                .Datum_Dok = DBet.Datum_Dok
                .Kto = DBet.Kto
                .Iznos = Iznos
                If Not .Zacuvaj(ggGreska) Then
                    Return False
                End If
            End With
        Else
            Return False
        End If
        Return True
    End Function

    Public Sub DenesenDatumStavi()
        bDatum_Dok = Date.Today
    End Sub

    Public Shared Function PostaviPrevoznik(ByVal wSifOe As String, ByVal wSifDok As String, _
             ByVal wBrojDok As String, ByVal wNovaSifraPrev As String, ByVal wopis As String, _
             ByVal wSmenaNaracka As String) As Boolean
        If wSifOe.Trim = "" OrElse wSifDok = "" OrElse wBrojDok = "" Then Return False
        Dim myCommand As New SqlClient.SqlCommand
        Dim sNameSP As String
        sNameSP = "SP_ZapisiPrevoznik"
        Try
            With myCommand
                .CommandType = CommandType.StoredProcedure
                .CommandText = sNameSP
                .Connection = modPrv.cn
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", wSifOe))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", wSifDok))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", wBrojDok))
                .Parameters.Add(New SqlClient.SqlParameter("@Opis", wopis))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prev", _
                                    IIf(wNovaSifraPrev.Trim = "", _
                                        DBNull.Value, wNovaSifraPrev)))
                If wSmenaNaracka.Trim <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Smena", wSmenaNaracka.Trim))
                End If
                ' A ReturnValue parameter receives the stored procedure's RETURN status, not a
                ' result set.
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    Return True
                Else
                    Return False
                End If
            End With

        Catch ex As Exception
            PostaviPrevoznik = False
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same guard, call and return-status pattern as PostaviPrevoznik, applied to the date.
    ''' </summary>
    Public Shared Function PostaviDatum(ByVal wSifOe As String, ByVal wSifDok As String, _
         ByVal wBrojDok As String, ByVal wNovDatum As Date) As Boolean
        If wSifOe.Trim = "" OrElse wSifDok = "" OrElse wBrojDok = "" Then Return False
        Dim myCommand As New SqlClient.SqlCommand
        Dim sNameSP As String
        sNameSP = "SP_Zapisi_Datum_Dokr_Stavr"
        Try
            With myCommand
                .CommandType = CommandType.StoredProcedure
                .CommandText = sNameSP
                .Connection = modPrv.cn
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", wSifOe))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", wSifDok))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", wBrojDok))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok", wNovDatum))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    Return True
                Else
                    Return False
                End If
            End With

        Catch ex As Exception
            PostaviDatum = False
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keeps only rows with a nonzero STKolic, in their original order, and replaces the caller's
    ''' array. The temporary array is given upper bound wDimStavki, one more slot than needed, then
    ''' trimmed to ind. Quantities 2, 0 and 5 leave ind at 1, giving two rows. If every row is zero,
    ''' ind stays -1 and the result is an empty array, not Nothing.
    ''' </summary>
    Public Shared Sub SpakNultiKolic(ByRef acStavki() As Stavr)
        If acStavki Is Nothing Then Exit Sub
        Dim stavki() As Stavr
        Dim i As Integer
        Dim wDimStavki As Integer
        wDimStavki = acStavki.Length
        If wDimStavki = 0 Then Exit Sub
        ReDim stavki(wDimStavki)
        Dim ind As Integer = -1
        For i = 0 To wDimStavki - 1
            If acStavki(i).STKolic <> 0 Then
                ind = ind + 1
                stavki(ind) = acStavki(i)
            End If
        Next
        ReDim Preserve stavki(ind)
        acStavki = stavki
    End Sub

    ''' <summary>
    ''' Fills the three keys as strings from the procedure's output parameters. On a nonzero status
    ''' or an exception it returns False and leaves the ByRef arguments unchanged.
    ''' </summary>
    Public Shared Function Najdi_OeDokBr_PoDokrId(ByVal wDokrId As Integer, _
            ByRef wSifOe As String, ByRef wSifDok As String, ByRef wBrojDok As String) As Boolean
        ' Both statements after Then belong to the single-line If. A non-positive id returns True
        ' with wSifOe set to "" and the other two arguments untouched, so callers must test wSifOe
        ' rather than the result.
        If wDokrId <= 0 Then wSifOe = "" : Return True
        Dim gGreska As Integer
        Dim sNameSP As String
        Dim myCommand As New SqlClient.SqlCommand
        Try
            With myCommand
                .Connection = modPrv.cn
                .CommandType = CommandType.StoredProcedure
                sNameSP = "SP_Najdi_OeDokBr_PoDokrId"
                .CommandText = sNameSP
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@DokrId", wDokrId))

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", SqlDbType.SmallInt))
                .Parameters("@Sifra_Oe").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", SqlDbType.SmallInt))
                .Parameters("@Sifra_Dok").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", SqlDbType.Int))
                .Parameters("@Broj_Dok").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                gGreska = Convert.ToInt32(.Parameters("@Greska").Value)

                If gGreska = 0 Then
                    Najdi_OeDokBr_PoDokrId = True
                    wSifOe = Konv.ObjVoStr(.Parameters("@Sifra_Oe").Value)
                    wSifDok = Konv.ObjVoStr(.Parameters("@Sifra_Dok").Value)
                    wBrojDok = Konv.ObjVoStr(.Parameters("@Broj_Dok").Value)
                Else
                    Najdi_OeDokBr_PoDokrId = False
                End If
            End With
        Catch ex As Exception
            Najdi_OeDokBr_PoDokrId = False
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try
    End Function

    Public Structure NemaStavr
        Public STSifra_Art As String
        Public STImeArt As String
        Public STNarac As Decimal
        Public STIsporac As Decimal
        Public STImeMat As String
        Public STAktNeakt As String
    End Structure

    Public Structure ZatvNarStav
        Public Sifra_Oe As String
        Public Sifra_Nar As String
        Public Broj_Nar As String
        Public GrNar As String
        Public DatumNar As DateTime
        ''' <summary>
        ''' Holds a reference to a BazaNaracki object, so copies of this structure share that one
        ''' object.
        ''' </summary>
        Public MojNarSamoKluc As BazaNaracki
    End Structure
    ''' <summary>
    ''' The numeric values are explicit, so stored integer codes keep their meaning if members are
    ''' reordered.
    ''' </summary>
    Public Enum KakviKontrolniBroevi As Integer
        Nikakvi = 0
        SeriskiBroeviSekvencijalni = 1
        KontrolniBroevi = 2
        SeriskiBroeviRandom = 3
    End Enum
    Public Structure BrStavrPolinja
        Dim DokID As Integer
        Dim Sifra_Art As String
        Dim SeriskiBr As String
    End Structure
    Public Delegate Sub DodeliOdObjEventHandler()
    Public Delegate Sub SmenetBrojEventHandler()
    Public Structure KatAmbStav
        Public STSifra_Amb As String
        Public STKolic As Decimal
        Public STSoGamb As String
        Public STImeArt As String
    End Structure
    Public Structure DokRasprStav
        Dim Sifra_Div As String
        Dim ImeDiv As String
        Dim Sifra_TrosM As String
        Dim ImeTrosM As String
        Dim Kolicina As Decimal
        Dim BrMarkica As String
    End Structure
End Class
