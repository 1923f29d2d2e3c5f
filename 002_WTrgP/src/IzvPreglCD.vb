' Opens related reports from a row selected in a report grid, and turns an order preview into a
' saved order. SprovediOdNestoStoIzbra compares the lowercased stored procedure name with its
' known names, reads that procedure's key columns from the selected gTabelata row and opens the
' matching card, document or print. For the two order-preview procedures, DodatnaObrabVoDataSet
' first copies the _Preth columns into nar1, BO and NaPat when the data set is loaded. On
' confirmation, CistoSprovediPotvrda calls VnesiNarCist, which reads those columns back, saves a
' single order for gSifraKup and can print it.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Web.Mail
Imports System.Drawing.Printing

Public Class IzvPreglCD

    ' Pokazuvac da se *obrabotuva* selektiranata stavka od treto (posredno) pole

    Public gSifraOe As String = ""

    ''' <summary>
    ''' VnesiNarCist writes this into the saved order as Sifra_Kup, so the caller must set it before
    ''' the user confirms.
    ''' </summary>
    Public gSifraKup As String

    Public gGrupaOe As String = ""

    ' Tekovna sostojba na zadadeni filter
    Public gFiltTab As IzvPreglOpst.FilterTabela = Nothing

    ' Pomosni promenlivi

    Public sSifNal, sBrNal, sDatNal As String

    ''' <summary>
    ''' dDatDokOd is set by the caller. SprovediOdNestoStoIzbra overwrites dDatDokDo with today's
    ''' date on every row selection.
    ''' </summary>
    Public dDatDokOd, dDatDokDo As Date

    Public NasaNarBroj As String

    Public Sub New(ByVal ImeReport As String, _
                   ByVal ImeNaStoredProc As String, _
                   ByVal ReportNaslov As String, _
                   ByVal Komentar As String, _
                   ByVal Avtor As String)

        MyBase.New(ImeReport, ImeNaStoredProc, ReportNaslov, Komentar, Avtor)

    End Sub

    ''' <summary>
    ''' TekRedNulaBaziran indexes gTabelata.Rows directly, so it must be a zero-based row of that
    ''' table.
    ''' </summary>
    Protected Overrides Sub SprovediOdNestoStoIzbra(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String)

        ' Za ovoj slucaj izvr{uvanjeto go prevzemame tuka

        Dim sp, pole As String
        sp = sImeStProc.ToLower.Trim
        pole = ImeNaPoleto.ToLower.Trim

        Dim ImaUslov As Boolean = False
        dDatDokDo = Date.Today()

        Dim sSifDok, sBrDok, sVlIzl, sSifOe, sSifArt, sSerBr, sKsBr, sVlVoKsBr, sIznosCen, sSifMest, sImeMat As String

        Try

            If sp = "sp_zal_kons_gr" _
            OrElse sp = "sp_zal_kons" _
            OrElse sp = "sp_zal_kons_dat" _
            OrElse sp = "sp_sost_kons_dok" _
            OrElse sp = "sp_sost_kons_dok_nepl" _
            OrElse sp = "sp_sum_kons" Then


                sSifArt = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Art").ToString.Trim
                ' A row without an article code leaves the Try with ImaUslov still False, so the
                ' no-report message appears below.
                If sSifArt = "" Then Exit Try

                sSifOe = ""
                ' If this procedure's result has no Sifra_oe column, the lookup throws and the
                ' code stays empty instead of aborting the drill-down.
                Try
                    sSifOe = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_oe").ToString.Trim
                Catch

                End Try

                ' The article is passed as both bounds, so the card covers only that article from
                ' dDatDokOd to today.
                KartKonsOrg("G", False, dDatDokOd, dDatDokDo, sSifOe, "", False, "", sSifArt, sSifArt, "", "", "", "")
                ImaUslov = True
                ' This returns at once, so the no-report check below is never reached for this
                ' branch.
                Exit Sub

            ElseIf sp = "sp_kartkons" _
                OrElse sp = "sp_kart_serbr_kons_org" _
                OrElse sp = "sp_kart_kons_org" _
                OrElse sp = "sp_analiza_konsignacija_anal" Then

                sVlIzl = gTabelata.Rows(TekRedNulaBaziran).Item("VlIzl").ToString
                sSifOe = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_OE").ToString
                sSifDok = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Dok").ToString
                sBrDok = gTabelata.Rows(TekRedNulaBaziran).Item("Broj_Dok").ToString

                ' A "V" row opens as TipObrazec.Kalkulacija and any other value opens as
                ' TipObrazec.Faktura. The two calls are otherwise identical.
                If sVlIzl = "V" Then
                    FakturaKalkulacija("E", sSifOe, sSifDok, sBrDok, "", TipObrazec.Kalkulacija, False, DaNe.Ne, 1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                Else
                    FakturaKalkulacija("E", sSifOe, sSifDok, sBrDok, "", TipObrazec.Faktura, False, DaNe.Ne, 1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                End If

                ImaUslov = True
                Exit Sub

            ElseIf sp = "sp_analdokvozila" Then

                sSifOe = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_OE").ToString
                sSifDok = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Dok").ToString
                sBrDok = gTabelata.Rows(TekRedNulaBaziran).Item("Broj_Dok").ToString
                sSifArt = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Art").ToString
                sSerBr = gTabelata.Rows(TekRedNulaBaziran).Item("SerBr").ToString

                ' TekstPred is read only after the row's three document keys have been assigned to
                ' BazaDok.
                If sSifArt <> "" Then
                    Dim TekstPred As String = ""
                    Dim BazaDok As New BazaDokr
                    With BazaDok
                        .Sifra_oe = sSifOe
                        .Sifra_dok = sSifDok
                        .Broj_dok = sBrDok
                        TekstPred = .TekstPred
                    End With
                    Call UnvForsSer.IzborPecati(sSifArt, sSerBr, TekstPred)
                End If

                ' This is set even when the article code is empty, so such a row shows neither a
                ' print nor the no-report message.
                ImaUslov = True

            ElseIf sp = "sp_zal_serbr_dat" _
                OrElse sp = "sp_zal_kons_gr_dat" Then

                sSifArt = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Art").ToString
                sSerBr = ""
                sSifOe = ""

                ' sp_zal_serbr_dat filters by LotBr and leaves the unit empty. sp_zal_kons_gr_dat
                ' filters by Sifra_Oe and leaves the serial empty.
                If sp = "sp_zal_serbr_dat" Then
                    sSerBr = gTabelata.Rows(TekRedNulaBaziran).Item("LotBr").ToString
                Else
                    sSifOe = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Oe").ToString
                End If

                If sSifArt <> "" Then
                    Dim SD As VlezIzlezKoi
                    With SD
                        .SiteDali = True
                    End With
                    ' Every date argument is today. The article and serial from the row go in the
                    ' trailing arguments.
                    AnalDokVozila("G", "", "", sSifOe, "", "", "", "", "", Date.Today, Date.Today, True, Date.Today, Date.Today, True, "", "", "", "", SD, "", "", "D", sSifArt, sSerBr, "", "", "")
                End If

                ImaUslov = True
            End If

        Catch exc As Exception
            ' Any failure, such as a column missing from this procedure's result, shows its text
            ' and leaves without the no-report message.
            MsgBox(exc.Message)
            Exit Sub
        End Try

        If Not ImaUslov Then
            MsgBox("Nema nareden izvestaj")
        End If

    End Sub

    Protected Overrides Sub CistoSprovediPotvrda()

        ' Ako se klikne na o.k. vo forma za proverka. Ako ima poveke opcii
        ' za klikanje, sekoja ima kod vo soodvetnata rutina.

        Dim sp As String
        sp = sImeStProc.ToLower.Trim

        ' Only the two order-preview procedures have confirmation work, and these are the same two
        ' that DodatnaObrabVoDataSet prepares.
        If sp = "sp_pregled_navto" OrElse sp = "sp_pregled_nd_gen" Then
            VnesiNarCist()
        Else
            MsgBox("Nema sto da se raboti pri potvrda")
        End If

    End Sub

    ''' <summary>
    ''' Asks for an order date and description, builds order lines from the grid, saves them as one
    ''' order and then offers to print it.
    ''' </summary>
    Private Sub VnesiNarCist()

        Dim s As String
        Dim ppz As NorrelorZaNar
        Dim i, VkSt, MaxStav As Integer
        Dim bvz As BazaNaracki
        Dim nar1, BO, KolOs, CenaEUR As Decimal
        Dim grc As Greski
        Dim sva, sam, SifArt As String
        Dim Najdeno As Boolean

        Dim ListQSifNov As String = ""

        ' The order code and MagacinNar are used both when saving and when printing, so the
        ' printed order matches the saved one.
        Dim sifop As String = "92"

        Dim PosebenParam As Decimal

        Dim DatKomNar As Date

        Dim NameRab As String
        Dim PTar As String, POsn As Decimal

        Dim MagacinNar As String = "1"
        If Konv.TxtVoInt(NasaNarBroj) > 0 Then
        End If

        DatKomNar = Date.Today
        NameRab = ""

        ppz = New NorrelorZaNar("a-qwe", DatKomNar, NameRab)
        ppz.ShowDialog()

        ' The dialog is modal, so its values are read after it closes and before it is disposed.
        DatKomNar = ppz.txtDatNar.Value
        NameRab = ppz.txtOpis.Text
        ppz.Dispose()

        bvz = New BazaNaracki
        MaxStav = 1000
        ' nizav holds indexes 0 to 1000. VkSt is the last filled index, and -1 means no lines yet.
        Dim nizav(MaxStav) As StaNaracki
        VkSt = -1

        ' The loop stops at Count - 2, so the last grid row is never turned into a line. For 10
        ' rows, indexes 0 to 8 are read.
        For i = 0 To gTabelata.Rows.Count - 2

            SifArt = gTabelata.Rows(i).Item("Sifra_Art").ToString.Trim
            If SifArt <> "" Then

                ' Each quantity has its own Try, so an unreadable value counts as 0 without
                ' discarding the other two.
                Try
                    nar1 = Konv.ObjVoDec(gTabelata.Rows(i).Item("nar1"))
                Catch
                    nar1 = 0
                End Try

                Try
                    BO = Konv.ObjVoDec(gTabelata.Rows(i).Item("BO"))
                Catch
                    BO = 0
                End Try

                Try
                    KolOs = Konv.ObjVoDec(gTabelata.Rows(i).Item("NaPat"))
                Catch
                    KolOs = 0
                End Try


                ' A row is kept when any quantity is positive. For example, nar1 = 0, BO = 0 and
                ' NaPat = 5 still becomes a line.
                If nar1 > 0 OrElse BO > 0 OrElse KolOs > 0 Then
                    CenaEUR = Konv.ObjVoDec(gTabelata.Rows(i).Item("CenaEUR"))
                    ' Rows whose article NajdiCeniITar does not find for MagacinNar are skipped
                    ' without notice.
                    Najdeno = UnvMater.NajdiCeniITar(MagacinNar, SifArt, PosebenParam, PTar, POsn, sam, sva, "")
                    PTar = TekProm.SrediSifra(PTar, 3)
                    If Najdeno Then
                        VkSt = VkSt + 1
                        ' The array grows in steps of 1000. When VkSt reaches 1001, it is resized
                        ' to 0..2000 and the existing lines are kept.
                        If VkSt > MaxStav Then
                            MaxStav = MaxStav + 1000
                            ReDim Preserve nizav(MaxStav)
                        End If

                        With nizav(VkSt)
                            .STSifra_Art = SifArt
                            .STImeArt = sam : .STSEdmera = sva
                            ' Line numbers are one-based, while array indexes are zero-based.
                            .STRBr = VkSt + 1
                            .STKolic = nar1
                            .STKolic_BO = BO
                            .STKolicOdZal = KolOs
                            .STPTar = PTar
                            .STPOsn = POsn
                            .STPOsnPren = .STPOsn
                            .STDokCena = CenaEUR
                            .STMagCena = CenaEUR
                            .STUces = 0
                            .STDanDokCena = "N"
                            .STDanMagCena = "N"
                            .STCenaIznos = "N"
                            .STImeMat = ""
                            .STEdMera = ""
                            .STKontrSer = ""
                        End With
                    End If
                End If
            End If
        Next

        ' This trims the array to exactly VkSt + 1 lines. With no qualifying row it becomes empty
        ' and nothing is saved.
        MaxStav = VkSt
        ReDim Preserve nizav(MaxStav)

        If VkSt > -1 Then
            With bvz
                ' Odnovo runs before any field is set. SledenBroj is read only after the unit and
                ' order code are assigned.
                .Odnovo()
                .ForsNov = True
                .Sifra_oe = MagacinNar
                .Sifra_Nar = sifop
                s = .SledenBroj
                .Broj_Nar = s

                .Datum_dok = DatKomNar
                .Identif_Br = NameRab
                .Sifra_Kup = gSifraKup
                .DanDokCena = "N"
                .DanMagCena = "N"
                .CenaIznos = ""
                .Stavki = nizav

                ' The totals are computed from Stavki, so this must come after the lines are
                ' assigned.
                .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")

                If .Zacuvaj(grc) Then
                    ListQSifNov = "Vnesen dokument " & MagacinNar & "-" & .Sifra_Nar & "/" & .Broj_Nar & Chr(13)
                End If
            End With
        End If

        ' An empty list means either no line qualified or the save failed. Both cases show the
        ' message and skip printing.
        If ListQSifNov = "" Then
            MsgBox("NE E VNESEN NI EDEN DOKUMENT")
            Exit Sub
        Else
            MsgBox(ListQSifNov)
        End If

        Dim Brojce, aprint As Integer
        Dim AliPrint As DaNe = DaNe.Da

        Brojce = 1
        ' Brojce starts at 1 and is passed to Izbor.Opcii. Printing happens only if that returns
        ' True, once for each copy counted in Brojce.
        If Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", Brojce) Then
            For aprint = 1 To Brojce
                IzvMater.Naracka("P", MagacinNar, sifop, bvz.Broj_Nar, False, "", AliPrint, DaNe.Ne, DaNe.Ne, TipObrazec.Naracka)
            Next aprint

        End If

    End Sub


    ''' <summary>
    ''' For the order-preview procedures, each row of the first table starts with its previous-order
    ''' quantities, and VnesiNarCist later reads these as the defaults.
    ''' </summary>
    Protected Overrides Sub DodatnaObrabVoDataSet(ByVal dsTek As DataSet, ByVal sImeStProc As String)

        If sImeStProc.ToLower = "sp_pregled_navto" OrElse sImeStProc.ToLower = "sp_pregled_nd_gen" Then
            Dim kol1, kol2 As Integer
            Dim vt As DataTable

            vt = dsTek.Tables(0)
            kol2 = vt.Rows.Count
            For kol1 = 0 To kol2 - 1
                With vt.Rows(kol1)
                    .Item("BO") = .Item("BO_Preth")
                    .Item("nar1") = .Item("Nar_Preth")
                    .Item("NaPat") = .Item("NaPat_Preth")
                End With
            Next

        End If

    End Sub

End Class
