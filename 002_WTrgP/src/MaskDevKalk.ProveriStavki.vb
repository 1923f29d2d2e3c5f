' Works on the form for a calculation document (MojDevKalk). ProveriStavki reads the item grid
' (lstStavki) into MatStavki. In one mode it merges rows that carry a colour or size into one item
' per article and builds lot-coded warehouse rows. It then runs PresmTrosDanok and stores the
' results and the lstNaim tariff rows on MojDevKalk. The Validated handlers copy each header field
' into MojDevKalk as the user leaves it, and refill the rate by currency and date when it is
' needed. Leaving the calculation number can load the items from a stored procedure linked to the
' document, but only while the grid is still empty. The tab helpers add a financial document to
' MojDevKalk and open a tab for it.
Imports System.Data.SqlClient

Partial Public Class MaskDevKalk
    Inherits MaskOpstSoTab


    ''' <summary>
    ''' Returns False only when PresmTrosDanok fails. Rows with a blank article are skipped in both
    ''' modes. The two ByRef control amounts are handed on to PresmTrosDanok unchanged, so it is
    ''' what can set them.
    ''' </summary>
    Private Function ProveriStavki(ByVal DaliZemiServiranaSuma As Boolean, _
       ByRef wKONTR_DevIznos As Decimal, ByRef wKONTR_CarEgzaktno As Decimal, _
       ByVal wSamoKontrolno As Boolean) As Boolean
        ' Grid rows are read with 1-based indexes (brstavki + 1), while the arrays built from them
        ' are 0-based.
        Dim brStvk As Int32 = lstStavki.BrojNaRedici
        Dim NaoFatanaStavka As Int32
        Dim NovaStavka As Int32
        Dim DanProdCena As String
        Dim ImalStavka As Boolean = True
        ' The checkbox becomes a "D"/"N" flag that is copied into every item's StDanProdCena.
        If chkMagSoDanok.CheckState = CheckState.Checked Then
            DanProdCena = "D"
        Else
            DanProdCena = "N"
        End If

        Dim ImaMagaStvrStavki As Boolean = False
        Dim MagStStav() As BazaMagStavr.MagStavrStav
        ' ReDim with upper bound brStvk gives brStvk + 1 slots, so every grid row fits. The array
        ' is trimmed to the slots actually used at 114.
        ReDim MagStStav(brStvk)
        ' In this mode, rows of the same article that have a colour or size are summed into one
        ' item. Each such row also becomes one warehouse row that points back to that item.
        If TekParam.DaliPelveLin = "D" Then
            Dim daliImalaVeke As Boolean = False
            Dim NovaStavkaArt As Int32
            ReDim MatStavki(brStvk)
            ' NaoFatanaStavka is the index of the last filled MatStavki slot and NovaStavkaArt the
            ' same for MagStStav; -1 means none yet.
            NaoFatanaStavka = -1
            NovaStavkaArt = -1
            For brstavki As Int32 = 0 To brStvk - 1
                Dim ArtSifra, BojaSifra, VelicSifra As String
                Dim KolicStavka, PrelevStavka As Decimal
                ArtSifra = lstStavki.Pole("sifart", brstavki + 1).Trim
                KolicStavka = TxtVoDec(lstStavki.Pole("kolic", brstavki + 1))
                BojaSifra = lstStavki.Pole("boja", brstavki + 1)
                VelicSifra = lstStavki.Pole("vel", brstavki + 1)
                PrelevStavka = TxtVoDec(lstStavki.Pole("prelev", brstavki + 1))

                ' This mode also skips zero-quantity rows, which the other mode keeps.
                If ArtSifra <> "" AndAlso KolicStavka <> 0 Then
                    If BojaSifra <> "" OrElse VelicSifra <> "" Then
                        ' The lot built from article, colour and size is stored as both SpecOzn
                        ' and LotBr of the warehouse row.
                        Dim Lot As String = BazaMagStavr.GenerirajLot(ArtSifra, BojaSifra, VelicSifra)

                        NovaStavkaArt = NovaStavkaArt + 1
                        ' STRbr is the 1-based sequence number of the warehouse row.
                        MagStStav(NovaStavkaArt).STRbr = NovaStavkaArt + 1
                        MagStStav(NovaStavkaArt).STVlIzl = "I"
                        MagStStav(NovaStavkaArt).Sifra_Art = ArtSifra
                        MagStStav(NovaStavkaArt).Kolic = KolicStavka
                        MagStStav(NovaStavkaArt).Paketi = 1
                        MagStStav(NovaStavkaArt).SpecOzn = Lot
                        MagStStav(NovaStavkaArt).LotBr = Lot
                        MagStStav(NovaStavkaArt).Lokacija = ""

                        MagStStav(NovaStavkaArt).SifraKatPak = "1"
                        MagStStav(NovaStavkaArt).SifraKatStatus = "1"
                        MagStStav(NovaStavkaArt).RokRed = ""
                        MagStStav(NovaStavkaArt).WHMSys = ""
                    End If

                    daliImalaVeke = False
                    ' Only rows with a colour or size are merged, so a plain row always opens a
                    ' new item even if its article repeats. On a match, Exit For leaves NovaStavka
                    ' at the index found. Unfilled slots never match a non-blank article. For
                    ' example, rows A/red 2 and A/blue 3 give one item A with StKolic 5 and two
                    ' warehouse rows whose Lokacija is both "1".
                    If BojaSifra <> "" OrElse VelicSifra <> "" Then
                        For NovaStavka = 0 To brStvk
                            If MatStavki(NovaStavka).StSifra_Art = ArtSifra Then
                                daliImalaVeke = True
                                Exit For
                            End If
                        Next
                    End If
                    If daliImalaVeke = False Then
                        ' Price, tariff, name and the other header fields come only from the first
                        ' row of an article. Later merged rows add just quantity, alternative
                        ' quantity and levy.
                        NaoFatanaStavka = NaoFatanaStavka + 1
                        NovaStavka = NaoFatanaStavka
                        MatStavki(NaoFatanaStavka).StSifra_Art = ArtSifra
                        ' StKolic, STAlt_Kolic and StPrelev start at zero because they are
                        ' accumulated at 101 to 106 for every row merged here.
                        MatStavki(NaoFatanaStavka).StKolic = 0
                        MatStavki(NaoFatanaStavka).StImeArt = lstStavki.Pole("imeart", brstavki + 1).Trim
                        MatStavki(NaoFatanaStavka).StEdMera = lstStavki.Pole("edm", brstavki + 1).Trim
                        MatStavki(NaoFatanaStavka).StDevCena = TxtVoDec(lstStavki.Pole("devcena", brstavki + 1))
                        MatStavki(NaoFatanaStavka).StUces = TxtVoDec(lstStavki.Pole("uces", brstavki + 1))
                        MatStavki(NaoFatanaStavka).StCenaIznos = "N"
                        MatStavki(NaoFatanaStavka).StPTar = lstStavki.Pole("ptar", brstavki + 1)
                        MatStavki(NaoFatanaStavka).StPOsn = TxtVoDec(lstStavki.Pole("posn", brstavki + 1))
                        MatStavki(NaoFatanaStavka).StCarBroj = lstStavki.Pole("carbr", brstavki + 1)
                        MatStavki(NaoFatanaStavka).StCarProc = TxtVoDec(lstStavki.Pole("carproc", brstavki + 1))
                        MatStavki(NaoFatanaStavka).StPrelev = 0
                        MatStavki(NaoFatanaStavka).STAlt_Kolic = 0
                        MatStavki(NaoFatanaStavka).StKaloProc = TxtVoDec(lstStavki.Pole("kaloproc", brstavki + 1))
                        MatStavki(NaoFatanaStavka).StTrPredCar = TxtVoDec(lstStavki.Pole("trpred", brstavki + 1))
                        MatStavki(NaoFatanaStavka).StTrPoCar = TxtVoDec(lstStavki.Pole("trpo", brstavki + 1))
                        MatStavki(NaoFatanaStavka).StProdCena = TxtVoDec(lstStavki.Pole("prodcena", brstavki + 1))
                        MatStavki(NaoFatanaStavka).StDanProdCena = DanProdCena
                        MatStavki(NaoFatanaStavka).StNabCena = 0
                        MatStavki(NaoFatanaStavka).StEdPlatDan = 0
                        MatStavki(NaoFatanaStavka).StEdTrosok = 0
                        MatStavki(NaoFatanaStavka).StKontrSer = lstStavki.Pole("kontrser", brstavki + 1)
                        MatStavki(NaoFatanaStavka).STSpecCena = TxtVoDec(lstStavki.Pole("cenakgr", brstavki + 1))
                        ' The colour and size fields are blanked because a merged item can cover
                        ' several of them.
                        MatStavki(NaoFatanaStavka).STSifBoja = ""
                        MatStavki(NaoFatanaStavka).STimeBoja = ""
                        MatStavki(NaoFatanaStavka).STSifVelic = ""
                        MatStavki(NaoFatanaStavka).StImeVelic = ""
                    End If

                    MatStavki(NovaStavka).StKolic += KolicStavka
                    MatStavki(NovaStavka).STAlt_Kolic += TxtVoDec(lstStavki.Pole("altkolic", brstavki + 1))
                    ' With PrelevEdm "D" the row levy is per unit and is multiplied by the row's
                    ' quantity, e.g. 0.5 on a row of 4 adds 2. Otherwise the row value is added as
                    ' it is.
                    If PrelevEdm = "D" And MatStavki(NovaStavka).StKolic <> 0 Then
                        MatStavki(NovaStavka).StPrelev += (PrelevStavka * KolicStavka)
                    Else
                        MatStavki(NovaStavka).StPrelev += PrelevStavka
                    End If

                    If BojaSifra <> "" Or VelicSifra <> "" Then
                        ' Links the warehouse row to the 1-based position of the item it was
                        ' merged into.
                        MagStStav(NovaStavkaArt).Lokacija = (NovaStavka + 1).ToString
                    End If
                End If
            Next
            ' Trims to the rows filled. When none were made the bound is -1, which leaves an empty
            ' array, and ImaMagaStvrStavki stays False.
            ReDim Preserve MagStStav(NovaStavkaArt)
            If NovaStavkaArt > -1 Then ImaMagaStvrStavki = True
        Else
            ' Plain mode: each row with a non-blank article becomes its own item, with no merging.
            ReDim MatStavki(brStvk)
            NaoFatanaStavka = -1
            For brstavki As Int32 = 0 To brStvk - 1
                If lstStavki.Pole("sifart", brstavki + 1).Trim <> "" Then
                    NaoFatanaStavka = NaoFatanaStavka + 1
                    NovaStavka = NaoFatanaStavka
                    MatStavki(NovaStavka).StSifra_Art = lstStavki.Pole("sifart", brstavki + 1).Trim
                    MatStavki(NovaStavka).StImeArt = lstStavki.Pole("imeart", brstavki + 1).Trim
                    MatStavki(NovaStavka).StEdMera = lstStavki.Pole("edm", brstavki + 1).Trim
                    MatStavki(NovaStavka).StKolic = TxtVoDec(lstStavki.Pole("kolic", brstavki + 1))
                    MatStavki(NovaStavka).StDevCena = TxtVoDec(lstStavki.Pole("devcena", brstavki + 1))
                    MatStavki(NovaStavka).StUces = TxtVoDec(lstStavki.Pole("uces", brstavki + 1))
                    MatStavki(NovaStavka).StCenaIznos = "N"
                    MatStavki(NovaStavka).StPTar = lstStavki.Pole("ptar", brstavki + 1)
                    MatStavki(NovaStavka).StPOsn = TxtVoDec(lstStavki.Pole("posn", brstavki + 1))
                    MatStavki(NovaStavka).StCarBroj = lstStavki.Pole("carbr", brstavki + 1)
                    MatStavki(NovaStavka).StCarProc = TxtVoDec(lstStavki.Pole("carproc", brstavki + 1))
                    MatStavki(NovaStavka).StPrelev = TxtVoDec(lstStavki.Pole("prelev", brstavki + 1))
                    ' A per-unit levy becomes a row total, e.g. 0.5 × 4 = 2. A zero quantity
                    ' leaves the value as entered.
                    If PrelevEdm = "D" And MatStavki(NovaStavka).StKolic <> 0 Then
                        MatStavki(NovaStavka).StPrelev = MatStavki(NovaStavka).StPrelev * MatStavki(NovaStavka).StKolic
                    End If

                    MatStavki(NovaStavka).STAlt_Kolic = TxtVoDec(lstStavki.Pole("altkolic", brstavki + 1))
                    MatStavki(NovaStavka).StKaloProc = TxtVoDec(lstStavki.Pole("kaloproc", brstavki + 1))
                    MatStavki(NovaStavka).StTrPredCar = TxtVoDec(lstStavki.Pole("trpred", brstavki + 1))
                    MatStavki(NovaStavka).StTrPoCar = TxtVoDec(lstStavki.Pole("trpo", brstavki + 1))
                    MatStavki(NovaStavka).StProdCena = TxtVoDec(lstStavki.Pole("prodcena", brstavki + 1))
                    MatStavki(NovaStavka).StDanProdCena = DanProdCena
                    MatStavki(NovaStavka).StNabCena = 0
                    MatStavki(NovaStavka).StEdPlatDan = 0
                    MatStavki(NovaStavka).StEdTrosok = 0
                    MatStavki(NovaStavka).StKontrSer = lstStavki.Pole("kontrser", brstavki + 1)
                    MatStavki(NovaStavka).STSpecCena = TxtVoDec(lstStavki.Pole("cenakgr", brstavki + 1))
                End If
            Next
        End If
        ' Trims to the items filled. If there are none, the bound is -1 and an empty array goes on
        ' to PresmTrosDanok.
        ReDim Preserve MatStavki(NaoFatanaStavka)
        If Not PresmTrosDanok(MatStavki, DaliZemiServiranaSuma, wKONTR_DevIznos, _
                              wKONTR_CarEgzaktno, wSamoKontrolno) Then ImalStavka = False

        ' Assigned after PresmTrosDanok has run, so whatever it wrote into the items is what
        ' MojDevKalk receives.
        MojDevKalk.MatDevStavki = MatStavki
        ' Warehouse rows and the AzMagStavr flag are handed over only in the merging mode.
        If TekParam.DaliPelveLin = "D" Then
            MojDevKalk.MagStavr = MagStStav
            MojDevKalk.AzMagStavr = "D"
        End If

        brStvk = lstNaim.BrojNaRedici
        ' Reset first, so an empty lstNaim leaves an empty array rather than the previous rows.
        ReDim Me.CarNaim(-1)
        If brStvk > 0 Then
            ReDim Me.CarNaim(brStvk)
            NaoFatanaStavka = -1
            For brstavki As Int32 = 0 To brStvk - 1
                ' Only rows with a tariff number become CarNaim entries, each with the two amounts
                ' d1 and d2.
                If lstNaim.Pole("carbr", brstavki + 1).Trim <> "" Then
                    NaoFatanaStavka = NaoFatanaStavka + 1
                    NovaStavka = NaoFatanaStavka
                    Me.CarNaim(NovaStavka).CarBroj = lstNaim.Pole("carbr", brstavki + 1).Trim
                    Me.CarNaim(NovaStavka).Danok1 = TxtVoDec(lstNaim.Pole("d1", brstavki + 1))
                    Me.CarNaim(NovaStavka).Danok2 = TxtVoDec(lstNaim.Pole("d2", brstavki + 1))
                End If
            Next
            ReDim Preserve Me.CarNaim(NaoFatanaStavka)
        End If
        MojDevKalk.DevNaim = Me.CarNaim
        ' CarNaimSt is not built here; it is passed on as it currently stands.
        MojDevKalk.DevNaimSt = Me.CarNaimSt

        Return ImalStavka
    End Function

    ''' <summary>
    ''' Stores the number, then calls PredvCeniVidi.
    ''' </summary>
    Private Sub txtBrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Validated
        MojDevKalk.Broj_dok = txtBrDok.Text
        PredvCeniVidi()
    End Sub

    ''' <summary>
    ''' Replaces the items with rows from a stored procedure for the linked document. It runs only
    ''' when the object was loaded from the database, its document type is listed in acMagStTipd,
    ''' and the grid has no article yet. The flag is cleared first so every early exit leaves it
    ''' False.
    ''' </summary>
    Private Sub ZemiOdMagStavr()
        'znaci se fiksirala sostojba od objekt ili nov zapis
        bOdMagStavr_i_Nar = False
        If MojDevKalk.SostObj <> SostDataObj.DefiniranOdBaza Then Exit Sub
        If Not MagStTipdIma Then Exit Sub
        If Array.IndexOf(acMagStTipd, MojDevKalk.Sifra_dok) < 0 Then Exit Sub

        ' Keeps items the user already entered from being overwritten.
        If ImaBaremEdenArtikl() Then Exit Sub

        Dim BrojNaStvki As Int32 = -1
        Dim bruststep As Int32
        Dim NovStavki() As DevStavki

        Dim ImeSPKonk As String
        Dim MySqlCom As New System.Data.SqlClient.SqlCommand
        Dim Citac1 As SqlClient.SqlDataReader
        Dim KolicStav As Decimal
        ' The array grows in steps of 50. Bound 50 holds indexes 0 to 50, so the 52nd row (index
        ' 51) grows it to bound 100; 249 trims it back.
        bruststep = 50

        ' In the merging mode the other procedure is used, and its rows also supply Sifra_Boja and
        ' Sifra_Velic.
        If TekParam.DaliPelveLin = "D" Then ImeSPKonk = "sp_DajZbStavOdMagStavrPelveLin" _
        Else ImeSPKonk = "sp_DajZbStavOdMagStavr"

        ReDim NovStavki(bruststep)
        Try
            With MySqlCom
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = ImeSPKonk
                .Parameters.Clear()
                ' The procedure is keyed on DokrID of the document linked to MojDevKalk.
                .Parameters.Add(New SqlParameter("@DokrID", MojDevKalk.BazaDokrVrzana.DokrID))
                Citac1 = .ExecuteReader
            End With
            With Citac1
                While .Read
                    KolicStav = Convert.ToDecimal(.Item("Kolic"))

                    Dim SifraStav As String = Convert.ToString(.Item("Sifra_Art"))
                    Dim sifraBoja As String
                    Dim sifraVelic As String
                    If TekParam.DaliPelveLin = "D" Then
                        sifraBoja = ObjVoStr(.Item("Sifra_Boja"))
                        sifraVelic = ObjVoStr(.Item("Sifra_Velic"))
                    End If
                    BrojNaStvki += 1
                    If BrojNaStvki > bruststep Then
                        bruststep = bruststep + 50
                        ReDim Preserve NovStavki(bruststep)
                    End If
                    With NovStavki(BrojNaStvki)
                        .StSifra_Art = SifraStav
                        .StKolic = KolicStav
                        If TekParam.DaliPelveLin = "D" Then
                            .STSifBoja = sifraBoja
                            .STSifVelic = sifraVelic
                        End If
                    End With
                End While
            End With
            Citac1.Close()
            ' Trims to the rows read; zero rows leave an empty array.
            ReDim Preserve NovStavki(BrojNaStvki)
            ' Prices, names and tariffs are filled in place before the array is assigned to
            ' MojDevKalk.
            SitePodatMatStavki(NovStavki)
            MojDevKalk.MatDevStavki = NovStavki
            ' The flag is set only when a RealOe reference exists.
            If MojDevKalk.RealOe <> "" Then bOdMagStavr_i_Nar = True

            ' The grid is reset to one blank row before DodeliMatStavki runs. Focus then moves to
            ' the date field.
            StavkiOdPocetok()
            DodeliMatStavki()
            Me.ActiveControl = txtDatDok
        Catch ex As Exception
            Try
                Citac1.Close()
            Catch ex1 As Exception
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Only the first grid row is checked.
    ''' </summary>
    Private Function ImaBaremEdenArtikl() As Boolean
        If lstStavki.BrojNaRedici > 0 Then
            If lstStavki.Pole("sifart", 1).Trim <> "" Then Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Fills each item in place with name, unit, tariff and prices from article lookups, and zeroes
    ''' the cost, customs and levy fields. When all three Real references are set, a linked order is
    ''' loaded and its prices take precedence.
    ''' </summary>
    Private Sub SitePodatMatStavki(ByVal Stavkite() As DevStavki)
        'vo site polinja za vo slucaj na prenos od mag stavri
        If Stavkite Is Nothing Then Exit Sub
        Dim brust As Int32 = UBound(Stavkite)
        Dim kj, kij As Int32
        Dim GRPoracBaz As New BazaDevNar
        Dim Greski As Greski
        Dim ImaNar As Boolean = False
        ' The order is loaded only when all three references are non-empty, and ImaNar is True
        ' only if Podigni succeeds.
        If (MojDevKalk.RealOe <> "") AndAlso (MojDevKalk.RealDok <> "") AndAlso _
        (MojDevKalk.RealBroj <> "") Then
            If GRPoracBaz.Podigni(MojDevKalk.RealOe, _
            MojDevKalk.RealDok, MojDevKalk.RealBroj, _
            PodigniOpcii.Postoecki, Greski) Then
                ImaNar = True
            End If
        End If

        Dim DDSnov As Decimal
        Dim DanProdCena As String = "N"
        Dim DDS As String = "N"

        For kj = 0 To brust
            Dim kitnoTrosDanNab, kitnoTrosDanProd As Decimal
            Dim DanNab, NazArt, EdMera, PodTar As String
            Dim PTarOsn As Decimal
            kij = kj
            kitnoTrosDanNab = 0
            DDSnov = 0
            ' A failed lookup ends the whole method. Items before it are already filled, the rest
            ' stay as read, and ParcZatvNar is not set.
            If Not UnvMater.NajdiCeniITar(txtSifOE.Text, _
               Stavkite(kij).StSifra_Art, kitnoTrosDanProd, PodTar, _
               PTarOsn, NazArt, EdMera, DanNab) Then Exit Sub

            ' The purchase price is the last import price only for DevKalkPoslNab "D", "P" or "2";
            ' otherwise it stays 0.
            If DevKalkPoslNab = "D" OrElse DevKalkPoslNab = "P" OrElse DevKalkPoslNab = "2" Then
                kitnoTrosDanNab = UnvMater.NajdiPoslUvozCena(Stavkite(kij).StSifra_Art)
            End If

            ' The first order line with the same article overrides the purchase price and supplies
            ' StUces. Without a match both keep the values set above.
            If ImaNar Then
                For kk As Int32 = 0 To UBound(GRPoracBaz.MatDevNarStavki)
                    If GRPoracBaz.MatDevNarStavki(kk).StSifra_Art = _
                      Stavkite(kij).StSifra_Art Then
                        kitnoTrosDanNab = GRPoracBaz.MatDevNarStavki(kk).StDevCena
                        DDSnov = GRPoracBaz.MatDevNarStavki(kk).StUces
                        Exit For
                    End If
                Next
            End If

            Stavkite(kij).StEdMera = EdMera
            Stavkite(kij).StImeArt = NazArt
            Stavkite(kij).StUces = DDSnov
            Stavkite(kij).StDevCena = kitnoTrosDanNab
            Stavkite(kij).StCenaIznos = "N"
            Stavkite(kij).StDanProdCena = DDS
            Stavkite(kij).StDrugiTros = 0

            ' A looked-up sale price that includes tax is brought to the price without tax at the
            ' tariff rate, e.g. 118 at 18 becomes 100. The result is then rounded to 2 decimals.
            If DDS = "D" AndAlso DanNab = "N" Then
                kitnoTrosDanProd = kitnoTrosDanProd / (1 + (PTarOsn / 100))
            ElseIf DDS = "N" AndAlso DanNab = "D" Then
                kitnoTrosDanProd = kitnoTrosDanProd / (1 + (PTarOsn / 100))
            End If
            kitnoTrosDanProd = Math.Round(kitnoTrosDanProd, 2)
            Stavkite(kij).StProdCena = kitnoTrosDanProd

            ' The tariff rate is stored in both StPOsn and StPosnPren.
            Stavkite(kij).StPOsn = PTarOsn   'vo prodcena
            Stavkite(kij).StPTar = PodTar   '      "
            Stavkite(kij).StPosnPren = PTarOsn
            Stavkite(kij).StTrPredCar = 0
            Stavkite(kij).StTrPoCar = 0
            Stavkite(kij).StNabCena = 0
            Stavkite(kij).StEdPlatDan = 0
            Stavkite(kij).StEdTrosok = 0

            Stavkite(kij).StCarBroj = ""
            Stavkite(kij).StCarProc = 0
            Stavkite(kij).StCarina = 0
            Stavkite(kij).StDrugiTros = 0
            Stavkite(kij).StTrosPredCar = 0
            Stavkite(kij).StPrelev = 0
            Stavkite(kij).StKaloProc = 0
            Stavkite(kij).StEdPrelevman = 0
            Stavkite(kij).StEdSpedicija = 0
            Stavkite(kij).StEdBankProviz = 0
            Stavkite(kij).StEdKalo = 0
            ' A missing colour or size becomes "", while codes read from the procedure are kept.
            Stavkite(kij).STSifBoja = ObjVoStr(IIf(Stavkite(kij).STSifBoja IsNot Nothing, Stavkite(kij).STSifBoja, ""))
            Stavkite(kij).STimeBoja = ""
            Stavkite(kij).STSifVelic = ObjVoStr(IIf(Stavkite(kij).STSifVelic IsNot Nothing, Stavkite(kij).STSifVelic, ""))
            Stavkite(kij).StImeVelic = ""
        Next
        ' Set whenever all three references are non-empty, even if the order failed to load.
        If MojDevKalk.RealOe <> "" AndAlso MojDevKalk.RealDok <> "" AndAlso _
          MojDevKalk.RealBroj <> "" Then MojDevKalk.ParcZatvNar = "D"
    End Sub

    ''' <summary>
    ''' Clears the grid and adds one blank row between PocniCrtanje and ZavrsiCrtanje, then calls
    ''' Pocni.
    ''' </summary>
    Public Sub StavkiOdPocetok()
        With Me.lstStavki
            .PocniCrtanje()
            .BrisiLista()
            .DodajRedica()
            .ZavrsiCrtanje()
            .Pocni()
        End With
    End Sub

    Private Sub txtBrNal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrNal.Validated
        MojDevKalk.Broj_nal = Konv.TxtVoInt(Me.txtBrNal.Text)
        ' With BezNalMat "D" any non-zero number is forced back to 0 in both the field and the
        ' object.
        If MojDevKalk.Broj_nal <> 0 AndAlso BezNalMat = "D" Then
            Me.txtBrNal.Text = "0"
            MojDevKalk.Broj_nal = 0
        End If
    End Sub

    Private Sub txtECD_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtECD.Validated
        MojDevKalk.ECD = txtECD.Text
    End Sub

    Private Sub txtDatDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDok.Validated
        MojDevKalk.Datum_dok = Me.txtDatDok.Value
        ' The rate is refetched only for a new object or when the current rate is 0 or less. A
        ' lookup result of 0 keeps the old rate.
        If Me.txtSifVal.Text <> "" Then
            If MojDevKalk.SostObj = SostDataObj.DefiniranNov OrElse Konv.TxtVoDec(Me.txtKurs.Text) <= 0 Then
                Dim ZemikursNoza As Decimal
                ZemikursNoza = BazaKrsVaznost.DajKursZaDatum(Me.txtSifVal.Text, Me.txtDatDok.Value, 0, 0, 0)
                If ZemikursNoza <> 0 Then
                    Me.txtKurs.Text = ZemikursNoza.ToString
                    MojDevKalk.Kurs = Konv.ObjVoDec(Me.txtKurs.Text)
                End If
            End If
        End If
    End Sub

    Private Sub txtOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpis.Validated
        MojDevKalk.Opis = Me.txtOpis.Text
    End Sub

    Private Sub txtSifDok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Enter
        ' An empty field gets "132" as its default when entered.
        If Me.txtSifDok.Text = "" Then Me.txtSifDok.Text = "132"
    End Sub

    Private Sub txtSifDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Validated
        Dim DaliOK As Boolean
        Dim vkZnak As Int32 = 1
        ' vkZnak is filled through the ByRef argument. An invalid code falls back to "132" with
        ' sign 1.
        DaliOK = BazaDevKalk.ProvTipDokDevKalk(Me.txtSifDok.Text, vkZnak)
        If DaliOK = False Then
            Me.txtSifDok.Text = "132"
            MojDevKalk.Sifra_dok = "132"
            MojDevKalk.Znak = 1
        Else
            MojDevKalk.Znak = vkZnak
        End If

        ' Runs in both branches, so Sifra_dok always matches the final field text.
        MojDevKalk.Sifra_dok = Me.txtSifDok.Text
    End Sub


    Private Sub txtBrNal_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBrNal.KeyDown
        ' F11 opens the MaskNalozi form with a new BazaNalozi as an MDI child of oForm.
        If e.KeyCode = Keys.F11 Then
            Dim MaskaNal As MaskNalozi
            Dim MojNalog As New BazaNalozi
            MaskaNal = New MaskNalozi(MojNalog, "a-vnesnal")
            MaskaNal.MdiParent = oForm
            MaskaNal.Show()
        End If
    End Sub

    Private Sub txtSifOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOE.Validated
        MojDevKalk.Sifra_oe = txtSifOE.Text

        ' With Nabavni "D" the prodcena column is made read-only and given the hidden width, and
        ' the grid is narrowed.
        If MojDevKalk.Nabavni = "D" Then
            lstStavki.PoleSetReadOnly("prodcena", True)
            lstStavki.PoleSetSirina("prodcena", KonfSirinaSkriena)
            lstStavki.Width = KonfSirGridSkraten
        Else
            lstStavki.PoleSetReadOnly("prodcena", False)
            lstStavki.PoleSetSirina("prodcena", KonfSirinaPCena)
            lstStavki.Width = KonfSirGridSirok
        End If
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' Five entries, indexes 0 to 4.
        Dim Meni(4) As String
        Meni(0) = "a-katart"
        Meni(1) = "a-tipdok"
        Meni(2) = "a-tekzal"
        Meni(3) = "a-cbroevi"
        Meni(4) = "h-MF10"
        Return Meni
    End Function


    Private Sub txtBrKalk_Validated(ByVal sender As Object, ByVal _
         e As System.EventArgs) Handles txtBrKalk.Validated
        MojDevKalk.Broj_kalk = Me.txtBrKalk.Text.Trim
        ' The number is stored first, then the items are loaded if ZemiOdMagStavr's conditions
        ' hold.
        ZemiOdMagStavr()
    End Sub

    Private Sub txtSifNal_Validated(ByVal sender As Object, ByVal e As _
         System.EventArgs) Handles txtSifNal.Validated
        MojDevKalk.Sifra_nal = Me.txtSifNal.Text.Trim
    End Sub

    Private Sub txtStorno_Validated(ByVal sender As Object, ByVal e As _
           System.EventArgs) Handles txtStorno.Validated
        MojDevKalk.Storno = Me.txtStorno.Text
    End Sub

    Private Sub txtSifVal_Validated(ByVal sender As Object, ByVal e As _
         System.EventArgs) Handles txtSifVal.Validated
        MojDevKalk.KojaVal = Me.txtSifVal.Text.Trim
        ' A blank currency clears the name label and fetches no rate.
        If Me.txtSifVal.Text.Trim = "" Then lblImeVal.Text = ""
        If Me.txtSifVal.Text.Trim <> "" Then
            ' Same rule as for the date: refetch only for a new object or when the rate is 0 or
            ' less, and keep the old text on a 0 result.
            If MojDevKalk.SostObj = SostDataObj.DefiniranNov OrElse Konv.TxtVoDec(Me.txtKurs.Text) <= 0 Then
                Dim ZemikursNoza As Decimal
                ZemikursNoza = _
                 BazaKrsVaznost.DajKursZaDatum(Me.txtSifVal.Text, Me.txtDatDok.Value, 0, 0, 0)
                If ZemikursNoza <> 0 Then
                    Me.txtKurs.Text = ZemikursNoza.ToString
                    MojDevKalk.Kurs = Konv.ObjVoDec(Me.txtKurs.Text)
                End If
            End If
        End If
    End Sub

    Private Sub txtKurs_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKurs.Validated
        MojDevKalk.Kurs = Konv.ObjVoDec(Me.txtKurs.Text)
        ' A rate of 0 or less, including text that does not parse to a positive number, triggers a
        ' lookup. A 0 result keeps the typed value.
        If MojDevKalk.Kurs <= 0 Then
            Dim ZemikursNoza As Decimal
            ZemikursNoza = BazaKrsVaznost.DajKursZaDatum(Me.txtSifVal.Text, Me.txtDatDok.Value, 0, 0, 0)
            If ZemikursNoza <> 0 Then
                Me.txtKurs.Text = ZemikursNoza.ToString
                MojDevKalk.Kurs = Konv.ObjVoDec(Me.txtKurs.Text)
            End If
        End If
    End Sub


    Private Function CistoOtvoriNovTab(ByVal EdenFin As BazaFinDok, ByVal _
       KojPodTip As String, ByVal SegaFiksirajSostojba As BazaOpstObj.FiksiraniSostojbi) _
       As MaskTabFinDok
        Dim MaskaZaDadena As MaskTabFinDok
        Dim NazivTabOd As String
        ' The tab title joins five header fields with single spaces.
        NazivTabOd = txtSifOE.Text & " " & txtBrKalk.Text & " " & txtSifVal.Text & " " & txtKurs.Text & _
        " " & txtSifDok.Text
        ' The state is fixed on the financial document before the tab is built on it.
        EdenFin.FiksiranaSostojba = SegaFiksirajSostojba
        MaskaZaDadena = New MaskTabFinDok(EdenFin, NazivTabOd, Me, MojTabCel, _
                                          KojPodTip)
        ' A BaraNov request from the tab opens a further tab, and IzbrisanTab goes to
        ' MojTab_IzbrisanTab.
        AddHandler MaskaZaDadena.BaraNov, _
                          AddressOf Me.MojTab_BaraNov
        AddHandler MaskaZaDadena.IzbrisanTab, _
                  AddressOf Me.MojTab_IzbrisanTab
        DodeliHandleri(MaskaZaDadena)
        Return MaskaZaDadena
    End Function


    ''' <summary>
    ''' Opens another tab of the requested subtype and selects it.
    ''' </summary>
    Private Sub MojTab_BaraNov(ByVal KojPodTip As String)
        Dim nov As MaskTabFinDok = OtvoriNovTab(KojPodTip)
        Me.MojTabCel.SelectedTab = nov
    End Sub

    Protected Overrides Sub OtvoriNovTabSoKod(ByVal PodTip As String)
        OtvoriNovTab(PodTip)
    End Sub

    Private Function OtvoriNovTab(ByVal PodTip As String) As MaskTabFinDok
        Dim EdenFin As BazaFinDok
        ' A new financial document is first added to MojDevKalk, and the tab is built on it in
        ' state Nov.
        EdenFin = MojDevKalk.DodajNovFinDok
        Dim nov As MaskTabFinDok = _
          CistoOtvoriNovTab(EdenFin, PodTip, BazaOpstObj.FiksiraniSostojbi.Nov)
        Return nov
    End Function

End Class
