' Fills the secondary item grid lstStavki2 of a work-order document from a work order found by ID,
' in one of two ways. PredlPoRabNal lists the order's own item rows with their prices, optionally
' replacing them with plan prices. PresmPoSostav breaks each order article into its components
' through Presm_1_PoSostav, which accumulates quantities with Merge_Surov_Vo_Grid; DajLotSoKolic
' then splits them across lots before each component is priced. Both paths share the open
' connection cn, MojDokRabNal, txtSifOETros and the two tax checkboxes, and both finish by
' redrawing the grid and calling PrikSumi for the totals.
Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient

Imports WTrgP.Konv
Imports WTrgP.ModSqlTypes
Imports WTrgP.BazaDokRabNal
Imports WTrgP.BazaRabN
Imports WTrgP.UnvMater

Partial Public Class MaskDokRabNal
    Inherits MaskOpst

    ''' <summary>
    ''' Loads the work order's item rows into Stavki, optionally overwrites their prices with plan
    ''' prices per distinct article, then rewrites lstStavki2 with one row per item.
    ''' </summary>
    Private Sub PredlPoRabNal() 'przRabNal, przSurSta

        Dim cmd As New SqlCommand
        Dim RabNalID As Int32
        Dim iArt As Integer, iStav As Integer, zaBrStav As Integer
        Dim Stavki As RabNalStavPelveLin()
        Dim Rs As SqlDataReader

        Dim RedDok() As String, wCena() As Decimal

        '* RabNalID
        If TekParam.RabNalGen Then

            ' With RabNalGen set, the order ID comes straight from bFixRabNalId and no lookup is
            ' made.
            RabNalID = TxtVoInt(bFixRabNalId)

        Else
            ' Otherwise the ID is looked up from the document's org unit and order number; if it
            ' is not found the user is told and nothing in the grid changes.
            If Not NajdiRabNalIdPoPrima(MojDokRabNal.Sifra_oe, MojDokRabNal.BrojRabN, RabNalID, bPoluprDali) Then

                MsgBox("Ne e otvoren rabotniot nalog")
                Exit Sub

            End If
        End If

        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniStaRabNalPelveLin"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@RabNalID", RabNalID))
                Rs = .ExecuteReader
            End With

            Dim iRedDok As Integer
            Dim PlanCen As Decimal

            ' The -1 counters and ReDim(-1) give zero-length arrays, so when the reader returns no
            ' rows every later "0 To -1" loop is skipped and the grid ends up holding only the
            ' trailing empty row.
            iRedDok = -1
            ReDim Stavki(-1)
            ReDim RedDok(-1)
            ReDim wCena(-1)
            zaBrStav = -1

            Do While Rs.Read
                zaBrStav = zaBrStav + 1

                ReDim Preserve Stavki(zaBrStav)

                Stavki(zaBrStav).StSifra_Art = ObjVoStr(Rs("Sifra_Art"))
                Stavki(zaBrStav).StSifBoja = ObjVoStr(Rs("Sifra_Boja"))
                Stavki(zaBrStav).StImeBoja = ObjVoStr(Rs("SkrImeBoja"))
                Stavki(zaBrStav).StSifVel = ObjVoStr(Rs("Sifra_Velic"))
                Stavki(zaBrStav).stImeVel = ObjVoStr(Rs("SkrImeVelic"))
                Stavki(zaBrStav).StKolic = ObjVoDec(Rs("kolicina"))
                Stavki(zaBrStav).StImeArt = ObjVoStr(Rs("ImeArt"))
                Stavki(zaBrStav).StEdMera = ObjVoStr(Rs("EdMera"))
                Stavki(zaBrStav).StCena = ObjVoDec(Rs("Cena"))
                Stavki(zaBrStav).StSifra_Tar = ObjVoStr(Rs("Sifra_Tar"))
                Stavki(zaBrStav).StProcOsn = ObjVoDec(Rs("ProcOsn"))

                ' RedDok collects each article code once, in first-seen order. wCena takes the
                ' ProcOsn of the first row seen for that article and is later passed to
                ' NajdiPlanskaC.
                Dim Nasli As Boolean
                Nasli = False
                For iArt = 0 To iRedDok
                    If RedDok(iArt) = Stavki(zaBrStav).StSifra_Art Then
                        Nasli = True
                        Exit For
                    End If
                Next iArt
                If Not Nasli Then
                    iRedDok = iRedDok + 1
                    ReDim Preserve RedDok(iRedDok), wCena(iRedDok)
                    RedDok(iRedDok) = Stavki(zaBrStav).StSifra_Art
                    wCena(iRedDok) = Stavki(zaBrStav).StProcOsn
                End If
            Loop

            Rs.Close()

            Dim SoDanok As Boolean, MagSoDanok As Boolean
            SoDanok = chkSoDanokTros.Checked
            MagSoDanok = chkMagSoDanokTros.Checked

            '* planska cena
            If PlanCProizPredl = "D" Then

                ' Plan prices are looked up once per distinct article, and PlanCen is then copied
                ' into StCena of every Stavki row with that article code.
                For iArt = 0 To iRedDok
                    NajdiPlanskaC(wCena(iArt), RedDok(iArt), txtSifOETros.Text, MojDokRabNal.Datum_dok, PlanCen, SoDanok)

                    For iStav = 0 To zaBrStav
                        If RedDok(iArt) = Stavki(iStav).StSifra_Art Then
                            Stavki(iStav).StCena = PlanCen
                        End If
                    Next


                    '* prijava ako nema planska cena
                    If MoraDaImaPlanCena = "D" Then
                        If MojDokRabNal.VleciPlanskaC = "D" Then
                            ' The warning is raised per article, and only when both
                            ' MoraDaImaPlanCena and the document's VleciPlanskaC are "D".
                            If PlanCen <= 0 Then
                                Msg.Por("nema-cenaplan")
                            End If
                        End If
                    End If
                Next iArt

            End If


            lstStavki2.PocniCrtanje()
            lstStavki2.BrisiLista()

            Dim NovaCN As Decimal

            For iStav = 0 To zaBrStav

                ' StCena is treated as the document-side price and NovaCN as the warehouse price,
                ' converted only when the two tax flags differ. For example, StCena 118 with
                ' ProcOsn 18, document with tax and warehouse without: 118 / 1.18 = 100; the
                ' opposite case gives 100 * 1.18 = 118.
                If SoDanok = MagSoDanok Then
                    NovaCN = Stavki(iStav).StCena
                ElseIf SoDanok Then
                    NovaCN = Stavki(iStav).StCena / (1 + Stavki(iStav).StProcOsn / 100)
                Else
                    NovaCN = Stavki(iStav).StCena * (1 + Stavki(iStav).StProcOsn / 100)
                End If

                Dim SlogDok As String()

                ' Column positions match the row built in PresmPoSostav: quantity at index 9,
                ' document price at 11, warehouse price at 12, tariff code at 15 and rate at 16,
                ' for 27 columns in all.
                SlogDok = New String() {Stavki(iStav).StSifra_Art, Stavki(iStav).StImeArt, _
                                            Stavki(iStav).StEdMera, Stavki(iStav).StSifBoja, _
                                            Stavki(iStav).StImeBoja, Stavki(iStav).StSifVel, _
                                            Stavki(iStav).stImeVel, "", "", _
                                            Stavki(iStav).StKolic.ToString(), "0", _
                                            Stavki(iStav).StCena.ToString(), NovaCN.ToString(), _
                                            "", "", _
                                            Stavki(iStav).StSifra_Tar, Stavki(iStav).StProcOsn.ToString, _
                                            "", "", "", "", "", "", "", "", "", ""}

                lstStavki2.DodajRedica(SlogDok)

            Next

            ' After the data rows an empty row is appended before drawing ends and the grid is
            ' restarted.
            lstStavki2.DodajRedica()
            lstStavki2.ZavrsiCrtanje()
            lstStavki2.Pocni()

            ' Totals are recomputed from the freshly filled grid and written to the two value
            ' labels.
            PrikSumi(lstStavki2, lblDokVr2, lblMagVr2, chkSoDanokTros.Checked, chkMagSoDanokTros.Checked)

        Catch ex As Exception
            ' Closing the reader is wrapped in its own Try, so a failure there does not hide the
            ' original exception reported below.
            Try
                Rs.Close()
            Catch exi As Exception
            End Try
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try

    End Sub

    '* RABNAL 
    Private Sub PresmPoSostav() ' przSurSta

        ' Builds lstStavki2 from the components of every article in the work order. It finds the
        ' order, gathers its articles and quantities, sums component needs, splits them by lot,
        ' then prices each component row.
        Dim iArt As Integer

        Dim TrosoviP() As Decimal, CenaNab As Decimal
        Dim Trosovi() As String, LotSer() As String
        Dim RedDok() As String, KolicDok() As Decimal

        Dim ProizKol As Decimal
        Dim TrosVid As String, NovaCN As Decimal

        ' A positive quantity typed in txtZaKolic replaces every row's own Kolic when component
        ' needs are computed.
        ProizKol = TxtVoDec(txtZaKolic.Text)

        Dim RabNalID As Int32
        Dim iSur As Integer
        Dim SifraArt As String, Trosok As Decimal, ZaUgovor As Decimal
        Dim SifTar As String, ProcDDVTros As Decimal
        Dim ImeArt As String, MernaEd As String
        Dim NovaCena As Decimal, MagCena As Decimal
        Dim VleciPlanCena As String
        Dim ImaCena As Boolean
        Dim Rs As SqlDataReader

        Dim cmd As New SqlCommand

        If TekParam.RabNalGen Then

            RabNalID = TxtVoInt(bFixRabNalId)

            ' Jumping over the lookup leaves Rs unset, which is why the no-order branch checks Rs
            ' for Nothing before closing it.
            GoTo RabNalidnajden

        End If

        '* RabNalID
        Try

            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_PodigniRabNal"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_oeRab", ObjVoInt(txtSifOETros.Text)))
                .Parameters.Add(New SqlParameter("@Broj_RabN", ObjVoInt(txtBrRabNal.Text)))
                Rs = .ExecuteReader
                ' Only the first returned row is read. If there is none, RabNalID stays 0 and the
                ' method exits at the RabNalID > 0 check.
                If Rs.Read Then
                    RabNalID = ObjVoInt(Rs("RabNalID"))
                End If
                Rs.Close()
            End With

        Catch ex As Exception
            If Rs IsNot Nothing Then Rs.Close()
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
            Exit Sub
        End Try

RabNalidnajden:

        If RabNalID > 0 Then
            '* RabNal-Stavki
            Try
                Dim iRedDok As Integer
                With cmd
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "SP_PodigniStaRabNal"
                    .Connection = cn
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@RabNalID", RabNalID))
                    Rs = .ExecuteReader
                    iRedDok = -1

                    Do While Rs.Read


                        SifraArt = ObjVoStr(Rs("Sifra_Art"))

                        If ProizKol > 0 Then
                            ZaUgovor = ProizKol
                        Else
                            ZaUgovor = ObjVoDec(Rs("Kolic"))
                        End If

                        ' Rows with a blank article code are skipped. Repeated article codes are
                        ' kept as separate entries here, and their components are summed later by
                        ' Merge_Surov_Vo_Grid.
                        If SifraArt <> "" Then

                            iRedDok = iRedDok + 1

                            ReDim Preserve RedDok(iRedDok), KolicDok(iRedDok)

                            RedDok(iRedDok) = SifraArt
                            KolicDok(iRedDok) = ZaUgovor
                        End If

                    Loop
                    Rs.Close()
                End With
            Catch ex As Exception
                If Rs IsNot Nothing Then Rs.Close()
                MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
                Exit Sub
            End Try
        Else
            '* nema otvoren RabNal
            If Not Rs Is Nothing Then Rs.Close()
            Exit Sub
        End If

        '* presmetka
        Dim BrTrosV As Integer
        BrTrosV = -1

        ' RedDok is still Nothing when the order had no usable rows, and then the grid is left
        ' untouched.
        If Not RedDok Is Nothing Then
            BrTrosV = UBound(RedDok)

            For iArt = 0 To BrTrosV
                ' Each call adds this article's component needs into Trosovi/TrosoviP. CenaNab is
                ' overwritten on every call and is not used afterwards.
                Presm_1_PoSostav(Trosovi, TrosoviP, RedDok(iArt), KolicDok(iArt), CenaNab)
            Next

            TrosVid = ""

            If Not Trosovi Is Nothing Then
                BrTrosV = UBound(Trosovi)

                ' LotSer is sized and blanked to match Trosovi, because DajLotSoKolic copies the
                ' same number of elements from all three arrays.
                ReDim LotSer(UBound(Trosovi))
                For iSur = 0 To BrTrosV
                    LotSer(iSur) = ""
                Next

                DajLotSoKolic(Trosovi, TrosoviP, LotSer)

                If Not Trosovi Is Nothing Then
                    ' DajLotSoKolic may append extra lot rows, so the upper bound is read again
                    ' before the grid loop.
                    BrTrosV = UBound(Trosovi)
                End If

                lstStavki2.PocniCrtanje()
                lstStavki2.BrisiLista()

                For iSur = 0 To BrTrosV
                    SifraArt = Trosovi(iSur)

                    ' Two price sources are used. When the condition holds, the price comes from
                    ' NajdiNabcKomercSoa, its NovaCena output is used as Trosok, and it is treated
                    ' as a price without tax ("N"). Otherwise NajdiCeniITar supplies the price and
                    ' sets VleciPlanCena to say whether it includes tax.
                    If (TekParam.NNabMestoKatC = "D" AndAlso MojDokRabNal.NabFifo = "D") _
                        OrElse MojDokRabNal.VleciKatProsORG = "D" Then

                        VleciPlanCena = "N"

                        ImaCena = NajdiNabcKomercSoa(txtSifOETros.Text, SifraArt, False, Trosok, NovaCena, SifTar, ProcDDVTros, ImeArt, MernaEd)
                        Trosok = NovaCena
                    Else
                        ImaCena = NajdiCeniITar(txtSifOETros.Text, SifraArt, Trosok, SifTar, ProcDDVTros, ImeArt, MernaEd, VleciPlanCena)
                    End If

                    ' Components for which no price is found get no grid row at all.
                    If ImaCena Then
                        ' "N" marks a price without tax and "D" a price with tax; conversion
                        ' happens only when that differs from the checkbox. For example, Trosok
                        ' 100, rate 18, "N", with tax checked gives 118; Trosok 118, "D",
                        ' unchecked gives 100.
                        If chkSoDanokTros.Checked AndAlso VleciPlanCena = "N" Then
                            NovaCN = Trosok * (1 + ProcDDVTros / 100)
                        ElseIf Not chkSoDanokTros.Checked AndAlso VleciPlanCena = "D" Then
                            NovaCN = Trosok / (1 + ProcDDVTros / 100)
                        Else
                            NovaCN = Trosok
                        End If

                        ' The warehouse price follows the same rule, but against
                        ' chkMagSoDanokTros.
                        If chkMagSoDanokTros.Checked AndAlso VleciPlanCena = "N" Then
                            MagCena = Trosok * (1 + ProcDDVTros / 100)
                        ElseIf Not chkMagSoDanokTros.Checked AndAlso VleciPlanCena = "D" Then
                            MagCena = Trosok / (1 + ProcDDVTros / 100)
                        Else
                            MagCena = Trosok
                        End If

                        Dim SlogDok As String()

                        SlogDok = New String() {SifraArt, ImeArt, _
                          MernaEd, "", _
                          "", "", _
                          "", "", _
                          "0", System.Convert.ToString(TrosoviP(iSur)), _
                          "0", System.Convert.ToString(NovaCN), _
                          System.Convert.ToString(MagCena), LotSer(iSur), _
                          "", SifTar, ProcDDVTros.ToString, _
                          "", "", "", "", "", "", "", "", "", ""}

                        lstStavki2.DodajRedica(SlogDok)
                    End If

                Next

                lstStavki2.DodajRedica()
                lstStavki2.ZavrsiCrtanje()
                lstStavki2.Pocni()

                PrikSumi(lstStavki2, lblDokVr2, lblMagVr2, chkSoDanokTros.Checked, chkMagSoDanokTros.Checked)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reads the components of one article, adds wKolicProizvod times each per-unit need into the
    ''' caller's accumulators, and returns through wCenaNab the tax-free component cost per produced
    ''' unit.
    ''' </summary>
    Private Sub Presm_1_PoSostav(ByRef acSifraSurov() As String, ByRef acKolicSurov() As Decimal, ByVal wSifArt As String, _
                                        ByVal wKolicProizvod As Decimal, ByRef wCenaNab As Decimal)
        Dim tCena As Decimal, iSur As Integer
        Dim Cmd As New System.Data.SqlClient.SqlCommand
        Dim Rs As SqlDataReader
        Dim wSifSur() As String, wKolicSurov() As Decimal, wSifraManip() As String
        Dim tVidCenaDan As String
        Dim tProcDDV As Decimal, tIznos As Decimal
        Dim tZaKol As Decimal
        Dim wSifraSurov As String
        Dim wKolicNaSur As Decimal
        Dim brSurov As Integer = -1, wNabVk As Decimal

        With Cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniSostav"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
        End With

        Rs = Cmd.ExecuteReader

        Do While Rs.Read
            tZaKol = ObjVoDec(Rs("Za_Kolku"))
            ' A missing or non-positive batch size is treated as 1, so the division below never
            ' divides by zero.
            If tZaKol <= 0 Then tZaKol = 1
            wSifraSurov = System.Convert.ToString(Rs("Sifra_Sur"))
            wKolicNaSur = System.Convert.ToDecimal(Rs("Ima_kolic"))

            brSurov = brSurov + 1
            ReDim Preserve wSifSur(brSurov), wKolicSurov(brSurov), wSifraManip(brSurov)

            wSifSur(brSurov) = wSifraSurov
            ' Per-unit need is the batch quantity divided by the batch size; for example, 5 per 10
            ' units gives 0.5 per unit.
            wKolicSurov(brSurov) = wKolicNaSur / tZaKol
        Loop

        Rs.Close()

        ' When an article has no components a message names it, and the accumulators and wCenaNab
        ' are left unchanged.
        If brSurov < 0 Then
            Msg.Kazi("nema-sostav", " " & wSifArt)
            Exit Sub
        End If

        '* presmetka
        wNabVk = 0
        For iSur = 0 To brSurov
            wSifraSurov = wSifSur(iSur)

            wKolicNaSur = wKolicSurov(iSur)

            ' The accumulators are updated even when the component has no price, so quantities and
            ' cost can cover different component sets.
            Call Merge_Surov_Vo_Grid(acSifraSurov, acKolicSurov, wKolicProizvod, wSifraSurov, wKolicNaSur)

            ' The value is per-unit need × produced quantity × price. A price flagged "D" has its
            ' tax removed, for example 0.5 × 20 × 118 at 18% = 1180 / 1.18 = 1000.
            If NajdiCeniITar(txtSifOETros.Text, wSifraSurov, tCena, "", tProcDDV, "", "", tVidCenaDan) Then
                tIznos = wKolicNaSur * wKolicProizvod * tCena
                If tVidCenaDan = "D" Then
                    tIznos = tIznos / (1 + tProcDDV / 100)
                End If
                wNabVk = wNabVk + tIznos
            End If

        Next

        ' The total is spread over the produced quantity; for a zero or negative quantity the
        ' result is 0.
        wCenaNab = 0
        If wKolicProizvod > 0 Then
            wCenaNab = wNabVk / wKolicProizvod
        End If

    End Sub

    ''' <summary>
    ''' Splits each component quantity across lots by calling a stored procedure per component. It
    ''' rebuilds the three parallel arrays in place and returns False only when an exception was
    ''' caught.
    ''' </summary>
    Private Function DajLotSoKolic(ByRef acSifraSurov() As String, ByRef acKolicSurov() As Decimal, ByRef acLotSurov() As String) As Boolean

        ' Nothing to split; the caller's arrays are returned unchanged.
        If acSifraSurov Is Nothing Then Return True

        Dim iSur As Int32

        Dim brSur As Int32 = UBound(acSifraSurov)
        Dim wSifraSurov(brSur) As String, wKolicSurov(brSur) As Decimal, wLotSurov(brSur) As String

        ' The work copies let rows be appended while the loop below still reads the original
        ' entries.
        System.Array.Copy(acSifraSurov, wSifraSurov, brSur + 1)
        System.Array.Copy(acKolicSurov, wKolicSurov, brSur + 1)
        System.Array.Copy(acLotSurov, wLotSurov, brSur + 1)

        ' Lot splitting happens only with LotoviEvid "S" and bTrosIliProiz "T"; in every other
        ' case the arrays come back as they were.
        If MojDokRabNal.LotoviEvid = "S" AndAlso bTrosIliProiz = "T" Then
            Dim wKolic As Decimal, wLot As String
            Dim Rs As SqlDataReader
            Dim Cmd As SqlCommand
            Dim SumVoNabKol As Decimal
            Dim Csor As Int32

            Try
                Cmd = New SqlCommand

                ' The bound is taken from acSifraSurov, which is not replaced until after the
                ' loop, so appended rows are never processed again.
                For iSur = 0 To UBound(acSifraSurov)

                    With Cmd
                        .CommandType = CommandType.StoredProcedure
                        .Connection = cn
                        .CommandText = "sp_DajPotrKolicSoNajstarLot"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@Sifra_OE", MojDokRabNal.Sifra_oe))
                        .Parameters.Add(New SqlParameter("@Sifra_Art", acSifraSurov(iSur)))
                        .Parameters.Add(New SqlParameter("@PotrKolic", acKolicSurov(iSur)))
                        Rs = .ExecuteReader
                    End With

                    SumVoNabKol = 0

                    Csor = 0
                    With Rs
                        Do While .Read

                            wLot = ObjVoStr(.Item("LotBr"))
                            wKolic = ObjVoDec(.Item("Sostojba"))
                            SumVoNabKol = SumVoNabKol + wKolic

                            ' The first returned lot overwrites the component's own slot, and any
                            ' further lots are appended at the end of the arrays, so one
                            ' component's lots are not adjacent.
                            If Csor = 0 Then
                                wKolicSurov(iSur) = wKolic
                                wLotSurov(iSur) = wLot
                            Else
                                brSur = brSur + 1
                                ReDim Preserve wSifraSurov(brSur), wKolicSurov(brSur), wLotSurov(brSur)

                                wSifraSurov(brSur) = acSifraSurov(iSur)
                                wKolicSurov(brSur) = wKolic
                                wLotSurov(brSur) = wLot
                            End If

                            Csor = Csor + 1

                        Loop

                        .Close()
                    End With

                    ' A shortfall gets a row with an empty lot. For example, need 10 with lots of
                    ' 6 and 3 adds a third row of 1. If no lot rows came back, the original entry
                    ' keeps its full quantity and empty lot.
                    If SumVoNabKol < acKolicSurov(iSur) Then
                        If Csor > 0 Then
                            brSur = brSur + 1
                            ReDim Preserve wSifraSurov(brSur), wKolicSurov(brSur), wLotSurov(brSur)

                            wSifraSurov(brSur) = acSifraSurov(iSur)
                            wKolicSurov(brSur) = acKolicSurov(iSur) - SumVoNabKol
                            wLotSurov(brSur) = ""
                        End If
                    End If

                Next

                '* prekopiraj
                ReDim acSifraSurov(brSur), acKolicSurov(brSur), acLotSurov(brSur)
                ' The rebuilt arrays replace the caller's only after every component succeeded. On
                ' an exception the caller keeps its input unchanged.
                System.Array.Copy(wSifraSurov, acSifraSurov, brSur + 1)
                System.Array.Copy(wKolicSurov, acKolicSurov, brSur + 1)
                System.Array.Copy(wLotSurov, acLotSurov, brSur + 1)


            Catch Exc As Exception
                MessageBox.Show(Exc.Message)
                Return False
            End Try
        End If

        Return True

    End Function

    ''' <summary>
    ''' Adds wKolicProizvod × wKolicSurov to the component's running total, appending a new entry
    ''' when its code is not yet present. The two arrays must stay the same length.
    ''' </summary>
    Private Sub Merge_Surov_Vo_Grid(ByRef acSifraSurov() As String, ByRef acKolicSurov() As Decimal, _
        ByVal wKolicProizvod As Decimal, ByVal wSifSur As String, ByVal wKolicSurov As Decimal)
        Dim I9 As Int32, iTek As Int32

        Dim Nasli As Boolean
        Dim m1 As Int32 = -1
        ' A Nothing accumulator gives m1 = -1, so the search is skipped and ReDim Preserve creates
        ' one-element arrays.
        If Not acSifraSurov Is Nothing Then
            m1 = UBound(acSifraSurov)
        End If
        For iTek = 0 To m1
            If acSifraSurov(iTek) = wSifSur Then
                Nasli = True
                Exit For
            End If
        Next
        If Not Nasli Then
            ReDim Preserve acSifraSurov(m1 + 1), acKolicSurov(m1 + 1)
            I9 = m1 + 1
            acSifraSurov(I9) = wSifSur
            ' For example, 20 produced units at 0.5 per unit add 10 to the component's total.
            acKolicSurov(I9) = wKolicProizvod * wKolicSurov
        Else
            I9 = iTek
            acKolicSurov(I9) = acKolicSurov(I9) + wKolicProizvod * wKolicSurov
        End If

    End Sub

    ''' <summary>
    ''' When KomintVoDokRabNal is "D", the trimmed partner code is copied into the document as soon
    ''' as the field is validated.
    ''' </summary>
    Private Sub txtKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKomint.Validated

        If KomintVoDokRabNal = "D" Then
            MojDokRabNal.Sifra_Kup = txtKomint.Text.Trim()
        End If

    End Sub
End Class
