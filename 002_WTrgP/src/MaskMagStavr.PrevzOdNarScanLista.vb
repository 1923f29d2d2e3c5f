' Fills the line grid of a warehouse document, either from an existing order or pro-forma or from
' scanned lists read through stored procedures, and handles a few related form actions. The order
' takeover loads the order, checks that it can be taken over, and copies it into MojDokr. It then
' draws lstStavki from MojDokr.Stavki or MojDokr.MagStavr and finally records the realization link
' back to the order. The scan-list action keeps the grid's filled rows in an array, appends the
' rows returned for the chosen list, redraws the grid and adds the list key to bacOdLista. Both
' grid rebuilds run PocniCrtanje, BrisiLista, the data rows, one empty DodajRedica, ZavrsiCrtanje
' and Pocni, in that order. The remaining members couple checkboxes, save declaration text on the
' article, fill a WMS org unit on lines, and copy stock lines into the saved document's lines.
Imports System.Data.SqlClient
Imports System.Data.OleDb

Partial Public Class MaskMagStavr : Inherits MaskOpst



    ''' <summary>
    ''' Takes over the order given by org unit, type and number. It stops with a message if the
    ''' order does not exist, if it is not in status "N" while the status check is on, or if
    ''' NarCelaRealDali reports it as already realized.
    ''' </summary>
    Private Sub CistoPrevzOdNar(ByVal OdOrgEd As String, ByVal OdTipNar As String, ByVal OdBrojDok As String)

        Dim iStP As Integer

        Dim lok As Greski
        Dim linija As String()

        Dim bNar As New BazaNaracki

        If Not bNar.Podigni(OdOrgEd, OdTipNar, OdBrojDok, PodigniOpcii.Postoecki, lok) Then
            MsgBox("Prof-ra/Naracka " & UnvFormat.OeDokBroj(OdOrgEd, OdTipNar, OdBrojDok) & " ne postoi")
            Exit Sub
        End If

        ' The status check runs only when StatDokFors is "D". With any other setting, an order in
        ' any status is accepted.
        If TekParam.StatDokFors = "D" Then
            If Not bNar.StatDokNar = "N" Then
                MsgBox("Narackata ne e nalozena")
                Exit Sub
            End If
        End If

        ' The order's closing mode is passed both to the realization check and to the copy routine
        ' below.
        Dim NacinZatvIzv As String
        NacinZatvIzv = bNar.NacinZatv
        If UnvMater.NarCelaRealDali(bNar.Realiziran, NacinZatvIzv) Then
            MsgBox("Prof-ra/Naracka " & UnvFormat.OeDokBroj(OdOrgEd, OdTipNar, OdBrojDok) & " e veke realizirana")
            Exit Sub
        End If

        txtSifra_kup.Text = bNar.Sifra_Kup
        MojDokr.Sifra_Kup = bNar.Sifra_Kup


        Dim FokusNaKol As Boolean = False
        Dim VneziNovaLin As Boolean = True

        bSifOeNar = OdOrgEd
        bSifNar = OdTipNar
        bBrNar = OdBrojDok

        ' The date on the form is saved before the copy and written back afterwards, so the
        ' entered date survives whatever the copy sets. txtDatDok_Validated is then called
        ' directly to run the same handling as a manual date edit.
        Dim DatumSoF4 As Date

        DatumSoF4 = txtDatDok.Value

        ' Types listed in acMagStTipd (when MagStTipdIma) are copied with KopirajOdDrugNar and
        ' drawn from MojDokr.Stavki. All other types are copied with KopirajMagOdNar and drawn
        ' from MojDokr.MagStavr. The branch at 82 repeats this test, so the grid always reads the
        ' array that was just filled.
        If MagStTipdIma AndAlso Array.IndexOf(acMagStTipd, MojDokr.Sifra_dok) >= 0 Then
            MojDokr.KopirajOdDrugNar(bNar, True, True, True, False, True, False, False, True, True, NacinZatvIzv, VneziNovaLin, True, "", "")
        Else
            MojDokr.KopirajMagOdNar(bNar, True, True, True, False, True, False, False, True, True, NacinZatvIzv, VneziNovaLin, True, "")
        End If

        MojDokr.Datum_dok = DatumSoF4
        txtDatDok.Value = DatumSoF4
        txtDatDok_Validated(Nothing, Nothing)

        Dim LotSerBr As String
        LotSerBr = ""

        Dim VneziLot As Boolean
        VneziLot = True

        ' A lot is generated from the document date unless the type is in acTipDokNePredlLot, in
        ' which case LotSerBr stays empty. The same value goes on every row unless the
        ' lot-with-expiry setting replaces it per article.
        If Array.IndexOf(acTipDokNePredlLot, MojDokr.Sifra_dok) >= 0 Then
            VneziLot = False
        End If

        If VneziLot Then
            LotSerBr = BazaMagStavr.GenerirajLot(txtDatDok.Value, "")
        End If

        lstStavki.PocniCrtanje()

        lstStavki.BrisiLista()
        ' With MagStPrevzNarBezArt set to "D", no article rows are drawn, so the grid ends up
        ' holding only the trailing empty row.
        If MagStPrevzNarBezArt = "D" Then
            ' gi prenesuva samo dokumentacijata
        Else
            If MagStTipdIma AndAlso Array.IndexOf(acMagStTipd, MojDokr.Sifra_dok) >= 0 Then
                For iStP = 0 To UBound(MojDokr.Stavki)
                    ' AndAlso binds tighter than OrElse, so this holds for LotSoRok in every case,
                    ' or for GS1_128 only when Lot_RokDatProiz is "R". In that case DajLotSoRok
                    ' computes the lot per article and document date, overriding the generated
                    ' lot.
                    If TekParam.PosebniMaski = PosebniMaskiMozni.LotSoRok OrElse TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 AndAlso TekParam.FormaBarGS1.Lot_RokDatProiz = "R" Then
                        If MagStTipdIma AndAlso Array.IndexOf(acMagStTipd, MojDokr.Sifra_dok) >= 0 Then
                            LotSerBr = DajLotSoRok(MojDokr.Stavki(iStP).STSifra_Art, txtDatDok.Value)
                        Else
                            LotSerBr = DajLotSoRok(MojDokr.MagStavr(iStP).Sifra_Art, txtDatDok.Value)
                        End If
                    End If
                    ' Each row has 19 columns: code, name, unit, an empty pack count, quantity,
                    ' lot, and the alternate quantity in the seventh slot. The sixteenth slot gets
                    ' "0", the same slot the scan-list rebuild fills with Sifra_Oe_WHM.
                    linija = {MojDokr.Stavki(iStP).STSifra_Art, MojDokr.Stavki(iStP).STImeArt, MojDokr.Stavki(iStP).STEdMera, "", MojDokr.Stavki(iStP).STKolic.ToString, LotSerBr,
                              MojDokr.Stavki(iStP).STAlt_Kolic.ToString, "", "", "", "", "", "", "", "", "0", "", "", ""}
                    lstStavki.DodajRedica(linija)
                Next
            Else
                For iStP = 0 To UBound(MojDokr.MagStavr)
                    If TekParam.PosebniMaski = PosebniMaskiMozni.LotSoRok OrElse TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 AndAlso TekParam.FormaBarGS1.Lot_RokDatProiz = "R" Then
                        If MagStTipdIma AndAlso Array.IndexOf(acMagStTipd, MojDokr.Sifra_dok) >= 0 Then
                            LotSerBr = DajLotSoRok(MojDokr.Stavki(iStP).STSifra_Art, txtDatDok.Value)
                        Else
                            LotSerBr = DajLotSoRok(MojDokr.MagStavr(iStP).Sifra_Art, txtDatDok.Value)
                        End If
                    End If
                    ' Same 19-column layout, except the seventh slot is left empty because
                    ' MagStavr rows carry no alternate quantity here.
                    linija = {MojDokr.MagStavr(iStP).Sifra_Art, MojDokr.MagStavr(iStP).ImeArt, MojDokr.MagStavr(iStP).EdMera, "", MojDokr.MagStavr(iStP).Kolic.ToString,
                              LotSerBr, "", "", "", "", "", "", "", "", "", "0", "", "", ""}
                    lstStavki.DodajRedica(linija)
                Next
            End If
        End If

        ' One empty row is appended after the data rows, matching the scan-list rebuild, before
        ' drawing ends.
        lstStavki.DodajRedica()

        lstStavki.ZavrsiCrtanje()

        lstStavki.Pocni()

        ' The link to the source order is written only after a successful takeover. The early
        ' exits above leave any previous link unchanged.
        MojDokr.RealOe = OdOrgEd
        MojDokr.RealDok = OdTipNar
        MojDokr.RealBroj = OdBrojDok
        MojDokr.RealOper = bNar.SifraOper
        MojDokr.RealNacinZatv = bNar.NacinZatv

    End Sub


    ''' <summary>
    ''' The work-order number typed here is stored in two document fields, Broj_RabNal and
    ''' Ispratnica.
    ''' </summary>
    Private Sub txtBrRabNal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrRabNal.Validated

        MojDokr.Broj_RabNal = txtBrRabNal.Text
        MojDokr.Ispratnica = txtBrRabNal.Text

    End Sub


    ''' <summary>
    ''' Works only once a document has been started. The list type is 1 for outgoing documents
    ''' (VlIzl "I") and 2 otherwise. PrevzListi is "S" when all lists are wanted and "N" otherwise.
    ''' </summary>
    Private Sub cmdOdScanLista_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOdScanLista.Click

        If MojDokr.SostObj = SostDataObj.Nedefiniran Then
            MsgBox("Prvo zapocni NOV dokument")
            Exit Sub
        End If

        Dim TipLista As Integer
        TipLista = 2 'влезна-врак.
        If MojDokr.VlIzl = "I" Then
            TipLista = 1 'излезна
        End If

        Dim PrevzListi As String
        PrevzListi = "N"
        If chkSiteScanListi.Checked Then
            PrevzListi = "S"
        End If

        Dim Kmnd As New SqlCommand
        With Kmnd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PreglScanListi"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", txtSifOETros.Text))
            .Parameters.Add(New SqlParameter("@Tip_Lista", TipLista))
            .Parameters.Add(New SqlParameter("@PrevzListi", PrevzListi))
        End With

        ' The browse form lists scan lists from sp_PreglScanListi. Its Sifra carries the chosen
        ' list number, its Ime carries that list's org unit, and an empty Sifra means nothing was
        ' chosen.
        Dim frmMt As New frmMatic("ScanLista", Kmnd)
        frmMt.ShowDialog()
        If frmMt.NarednaForma IsNot Nothing Then
            CType(oForm, ContainerControl).ActiveControl = CType(frmMt.NarednaForma, Control)
        End If

        Dim sSifra As String
        sSifra = frmMt.Sifra

        frmMt.Close()

        If sSifra <> "" Then

            Dim BrojLista As Integer
            Dim SifraOe As String

            BrojLista = Konv.TxtVoInt(sSifra)

            ' This org unit is passed to the list procedure and later stamped as Sifra_Oe_WHM on
            ' every line read from the list.
            SifraOe = frmMt.Ime

            Dim rsList As SqlDataReader
            Dim KmndList As New SqlCommand
            Dim k As Integer
            Dim Kolic As Decimal
            Dim prodSif As String = ""


            ' ReDim with upper bound n gives n+1 slots, and StUneseni holds the index of the last
            ' filled slot, starting at -1. Example: a grid with 3 rows gives IznosStavki 53, which
            ' means 54 slots, indices 0 to 53.
            Dim IznosStavki As Integer
            IznosStavki = 50 + lstStavki.BrojNaRedici

            Dim StUneseni As Integer
            Dim MagStavrOdScanList(IznosStavki) As BazaMagStavr.MagStavrStav
            StUneseni = -1

            ' Grid rows with an empty article code are skipped, so the existing filled lines come
            ' first in the array and scanned lines are appended after them.
            For k = 1 To lstStavki.BrojNaRedici
                If lstStavki.Pole("sifart", k) = "" Then
                    ' doslednost
                Else
                    StUneseni = StUneseni + 1
                    MagStavrOdScanList(StUneseni).Sifra_Art = lstStavki.Pole("sifart", k)
                    MagStavrOdScanList(StUneseni).ImeArt = lstStavki.Pole("imeart", k)
                    MagStavrOdScanList(StUneseni).EdMera = lstStavki.Pole("edm", k)
                    MagStavrOdScanList(StUneseni).Paketi = Konv.ObjVoDec(lstStavki.Pole("pakuv", k))
                    MagStavrOdScanList(StUneseni).Kolic = Konv.ObjVoDec(lstStavki.Pole("kolic", k))
                    MagStavrOdScanList(StUneseni).LotBr = lstStavki.Pole("lot", k)
                    MagStavrOdScanList(StUneseni).ImaKomerc = Konv.TxtVoDec(lstStavki.Pole("faktor", k))
                    MagStavrOdScanList(StUneseni).RokRed = lstStavki.Pole("rokred", k)
                    MagStavrOdScanList(StUneseni).Lokacija = lstStavki.Pole("lokac", k)
                    MagStavrOdScanList(StUneseni).LokacPrima = lstStavki.Pole("LokacPrima", k)
                    MagStavrOdScanList(StUneseni).SifraKatStatus = lstStavki.Pole("katstatus", k)
                    MagStavrOdScanList(StUneseni).SifraKatPak = lstStavki.Pole("katpak", k)
                    MagStavrOdScanList(StUneseni).AltSerBr = lstStavki.Pole("altserbr", k)
                    MagStavrOdScanList(StUneseni).Sifra_Oper = Konv.ObjVoInt(lstStavki.Pole("sifra_oper", k))
                    MagStavrOdScanList(StUneseni).NarID = Konv.ObjVoInt(lstStavki.Pole("narid", k))
                    MagStavrOdScanList(StUneseni).SSCC = Konv.ObjVoStr(lstStavki.Pole("sscc", k))
                End If
            Next


            ' Lists for an org unit flagged by WHM_Star_Sistem always use
            ' sp_DajOdScanListaGrupirano. Otherwise the "10" procedure is used when WHMNov10 is on
            ' and the document date is on or after PocDatWHM10. The plain procedure is the
            ' fallback.
            Try

                Dim StarSistem As Boolean

                StarSistem = WHM_Star_Sistem(MojDokr.Sifra_oe)

                With KmndList
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    If StarSistem Then
                        .CommandText = "sp_DajOdScanListaGrupirano"
                    ElseIf TekParam.WHMNov10 AndAlso txtDatDok.Value >= TekParam.PocDatWHM10 Then
                        .CommandText = "sp_DajOdScanListaGrupirano10"
                    Else
                        .CommandText = "sp_DajOdScanListaGrupirano"
                    End If
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_OE", SifraOe))
                    .Parameters.Add(New SqlParameter("@Tip_Lista", TipLista))
                    .Parameters.Add(New SqlParameter("@Broj_Lista", BrojLista))
                End With

                rsList = KmndList.ExecuteReader()

                ' When the next index passes the upper bound, the array grows by 20 with Preserve.
                ' Example: with bound 53, writing index 54 raises the bound to 73.
                While rsList.Read
                    Kolic = Konv.ObjVoDec(rsList("Kolic"))
                    StUneseni = StUneseni + 1
                    If StUneseni > IznosStavki Then
                        IznosStavki = IznosStavki + 20
                        ReDim Preserve MagStavrOdScanList(IznosStavki)
                    End If
                    MagStavrOdScanList(StUneseni).Sifra_Art = Konv.ObjVoStr(rsList("Sifra_Art"))
                    MagStavrOdScanList(StUneseni).ImeArt = Konv.ObjVoStr(rsList("ImeArt"))
                    MagStavrOdScanList(StUneseni).EdMera = Konv.ObjVoStr(rsList("EdMera"))
                    If StarSistem Then
                        MagStavrOdScanList(StUneseni).Lokacija = Konv.ObjVoStr(rsList("Lokacija"))
                    Else
                        ' For the "10" procedure, the location stored on the line ends up as the
                        ' Lokac_ID column.
                        If TekParam.WHMNov10 AndAlso txtDatDok.Value >= TekParam.PocDatWHM10 Then
                            MagStavrOdScanList(StUneseni).Lokacija = LokacAnaliza.CistaLokacFlex(Konv.ObjVoStr(rsList("Lokacija")))
                            MagStavrOdScanList(StUneseni).Lokacija = Konv.ObjVoStr(rsList("Lokac_ID"))
                        Else
                            MagStavrOdScanList(StUneseni).Lokacija = Konv.ObjVoStr(rsList("Lokacija"))
                        End If
                    End If
                    MagStavrOdScanList(StUneseni).LotBr = Konv.ObjVoStr(rsList("LotBr"))
                    MagStavrOdScanList(StUneseni).ImaKomerc = 0
                    MagStavrOdScanList(StUneseni).RokRed = Konv.ObjVoStr(rsList("RokRed"))
                    MagStavrOdScanList(StUneseni).SifraKatStatus = Konv.ObjVoStr(rsList("Sifra_KatStatus"))
                    MagStavrOdScanList(StUneseni).SifraKatPak = Konv.ObjVoStr(rsList("Sifra_KatPak"))
                    MagStavrOdScanList(StUneseni).Kolic = Kolic
                    MagStavrOdScanList(StUneseni).Paketi = Konv.ObjVoDec(rsList("Kolic_Pak"))
                    MagStavrOdScanList(StUneseni).AltSerBr = ""
                    MagStavrOdScanList(StUneseni).LokacPrima = ""
                    MagStavrOdScanList(StUneseni).Sifra_Oe_WHM = Konv.TxtVoInt(SifraOe)
                    MagStavrOdScanList(StUneseni).Sifra_Oper = TekParam.ZemiIntOdReader("Sifra_Oper", rsList)
                    MagStavrOdScanList(StUneseni).SSCC = Konv.ObjVoStr(rsList("SSCC_Oznaka"))
                End While

                rsList.Close()

                ' The array is trimmed to exactly the filled count. If neither the grid nor the
                ' list supplied a row, StUneseni is -1, ReDim gives an empty array, and the draw
                ' loop does not run.
                IznosStavki = StUneseni
                ReDim Preserve MagStavrOdScanList(IznosStavki)

                Dim BrojVraceni As Integer

                Dim oTee As String()

                BrojVraceni = 0

                lstStavki.PocniCrtanje()

                lstStavki.BrisiLista()

                ' The rebuilt row layout differs from the order takeover: packs, ImaKomerc,
                ' RokRed, location, status and pack codes, the receiving location and SSCC are
                ' filled. The WMS org unit goes in the sixteenth slot and the operator in the
                ' eighteenth.
                For k = 0 To UBound(MagStavrOdScanList)
                    oTee = {MagStavrOdScanList(k).Sifra_Art, MagStavrOdScanList(k).ImeArt, MagStavrOdScanList(k).EdMera, MagStavrOdScanList(k).Paketi.ToString, MagStavrOdScanList(k).Kolic.ToString, MagStavrOdScanList(k).LotBr, MagStavrOdScanList(k).ImaKomerc.ToString, MagStavrOdScanList(k).RokRed, MagStavrOdScanList(k).Lokacija, MagStavrOdScanList(k).SifraKatStatus, MagStavrOdScanList(k).SifraKatPak, MagStavrOdScanList(k).LokacPrima, MagStavrOdScanList(k).AltSerBr, "", MagStavrOdScanList(k).SSCC, MagStavrOdScanList(k).Sifra_Oe_WHM.ToString, "", MagStavrOdScanList(k).Sifra_Oper.ToString, ""}
                    lstStavki.DodajRedica(oTee)
                    ' Blank codes can only come from the list procedure, since blank grid rows
                    ' were skipped earlier. They are counted and reported as unknown article
                    ' codes.
                    If MagStavrOdScanList(k).Sifra_Art.Trim = "" Then
                        BrojVraceni += 1
                    End If
                Next

                lstStavki.DodajRedica()

                lstStavki.ZavrsiCrtanje()

                lstStavki.Pocni()

                If BrojVraceni > 0 Then
                    MsgBox("Ima " & BrojVraceni.ToString & " nepoznati sifri na artikli")
                End If

                Dim StaraVel As Integer

                ' bacOdLista grows by one slot. Example: Length 2 becomes indices 0 to 2, and the
                ' new key goes at index 2. It must already be an array, because Length on Nothing
                ' throws, and that exception lands in the Catch below.
                StaraVel = bacOdLista.Length
                ReDim Preserve bacOdLista(StaraVel)
                bacOdLista(StaraVel).Sifra_Oe = Konv.TxtVoInt(SifraOe)
                bacOdLista(StaraVel).Tip_Lista = TipLista
                bacOdLista(StaraVel).Broj_Lista = BrojLista

            Catch ex As Exception
                ' The reader is closed in its own Try, since the failure may have happened before
                ' ExecuteReader assigned it. Any error from that close is swallowed so the
                ' original message is still shown.
                Try
                    rsList.Close()
                Catch ex2 As Exception

                End Try
                MessageBox.Show(ex.Message)
            End Try

        End If

        ' Focus returns to the article code box whether or not a list was picked.
        Me.ActiveControl = txtSifArt

    End Sub

    ''' <summary>
    ''' Checks, in this order, the org unit, a document number of at least 1, and the document type.
    ''' The first missing value shows its message and stops; otherwise the stock comparison report
    ''' runs for this document.
    ''' </summary>
    Private Sub cmdPrSporedba_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrSporedba.Click

        Dim SifraDok As String
        Dim SifraOe As String
        Dim BrojDok As String

        SifraDok = txtSifDok.Text
        SifraOe = txtSifOETros.Text
        BrojDok = txtBrDok.Text

        If SifraOe = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        ElseIf BrojDok = "" OrElse Konv.ObjVoInt(BrojDok) < 1 Then
            Msg.Por("VnBrDok")
            Exit Sub
        ElseIf SifraDok = "" Then
            Msg.Por("VnTipDok")
            Exit Sub
        End If

        IzvWHM.SporMagMater("E", SifraOe, "", "", "", SifraDok, DaNe.Ne, BrojDok, DaNe.Ne, "")

    End Sub

    ''' <summary>
    ''' Automatic label printing and F9 label printing exclude each other: checking one clears the
    ''' other.
    ''' </summary>
    Private Sub chAvtPecEtik_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chAvtPecEtik.CheckedChanged

        If chAvtPecEtik.Checked = True Then chAvtPecEtikF9.Checked = False

    End Sub

    Private Sub chAvtPecEtikF9_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chAvtPecEtikF9.CheckedChanged

        If chAvtPecEtikF9.Checked = True Then chAvtPecEtik.Checked = False

    End Sub

    ''' <summary>
    ''' Turning on scale reading with F5 forces automatic label printing on, which in turn clears
    ''' the F9 option through the handler above.
    ''' </summary>
    Private Sub chCitajVagaF5_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chCitajVagaF5.CheckedChanged

        If chCitajVagaF5.Checked = True Then chAvtPecEtik.Checked = True

    End Sub

    ''' <summary>
    ''' Builds the article's declaration text from lstDekl. Each row with a non-empty Opis adds
    ''' "*Opis: text", with rows joined by CRLF; the text is tekstst when it starts with "*",
    ''' otherwise Tekst. Example: rows (A, x, "") and (B, y, "*z") give "*A: x", CRLF, "*B: *z".
    ''' That example counts as changed because row A's Tekst differs from its empty tekstst.
    ''' </summary>
    Private Sub PromeniDeklArt()

        Dim PromenetaArt As Boolean
        Dim DekArtKom As Integer
        Dim DekArt As String = ""
        Dim DekOpis As String
        Dim DekTekst As String
        Dim DekTekStatusen As String
        Dim lok As Greski
        Dim Art As BazaArtikl

        PromenetaArt = False

        Try

            For DekArtKom = 1 To lstDekl.BrojNaRedici

                DekOpis = lstDekl.Pole("Opis", DekArtKom).Trim
                DekTekst = lstDekl.Pole("Tekst", DekArtKom).Trim
                DekTekStatusen = lstDekl.Pole("tekstst", DekArtKom).Trim

                ' A change is flagged only when Tekst differs from tekstst and tekstst is empty or
                ' lacks the leading "*". Once flagged, later rows only add text.
                If DekTekst <> DekTekStatusen AndAlso Not PromenetaArt Then
                    If DekTekStatusen <> "" AndAlso Not DekTekStatusen.StartsWith("*") Then
                        PromenetaArt = True
                    ElseIf DekTekStatusen = "" Then
                        PromenetaArt = True
                    End If
                End If

                If DekOpis <> "" Then
                    If DekArt <> "" Then DekArt = DekArt & vbCrLf
                    DekArt = DekArt & "*" & DekOpis & ": "
                    If DekTekStatusen <> "" AndAlso DekTekStatusen.StartsWith("*") Then
                        DekArt = DekArt & DekTekStatusen
                    Else
                        DekArt = DekArt & DekTekst
                    End If
                End If

            Next

            If PromenetaArt Then

                Art = New BazaArtikl
                ' The article is loaded by the code in txtSifArt. If it is not found, nothing is
                ' saved and no message is shown.
                If Art.Podigni(txtSifArt.Text, PodigniOpcii.Postoecki, lok) Then
                    Art.DeklArt = DekArt
                    Art.Zacuvaj(lok)
                End If

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Ensures every element of MatStavki gets one WMS org unit. The value is the first positive
    ''' sifra_oe_whm found in the grid; if none exists, the user is asked. It returns False only
    ''' when the user cancels or enters a value that is not positive, and True for Nothing without
    ''' asking.
    ''' </summary>
    Private Function InteliPopolniSifra_Oe_WHM(ByVal MatStavki() As BazaMagStavr.MagStavrStav) As Boolean

        If MatStavki Is Nothing Then
            Return True
        End If

        Dim i As Integer
        Dim IznosStavki As Integer
        Dim SifraOeWHM As Integer = 0
        Dim Odg As String
        Dim Odg2 As String
        Dim Doorg As Integer

        IznosStavki = lstStavki.BrojNaRedici

        For i = 1 To IznosStavki
            SifraOeWHM = Konv.TxtVoInt(lstStavki.Pole("sifra_oe_whm", i))
            If SifraOeWHM > 0 Then Exit For
        Next

        If SifraOeWHM <= 0 Then
            ' The dialog is prefilled from WHM_Def_Org, where "S" or an empty value becomes "1".
            Odg = TekParam.WHM_Def_Org.Trim
            If Odg = "S" Then Odg = ""
            If Odg = "" Then Odg = "1"
            Dim frmOrg As New NorrelorOrg("a-qwe", Odg, "Org.Ed.  WMS:")
            frmOrg.ShowDialog()
            Odg2 = frmOrg.txtSifOe.Text.Trim
            If Not frmOrg.Izbra OrElse Konv.TxtVoInt(Odg2) <= 0 Then
                Msg.Por("neizbra")
                Return False
            End If
            SifraOeWHM = Konv.TxtVoInt(Odg2)
        End If

        Doorg = MatStavki.Length

        ' The same org unit is written into every element. The caller sees the change because it
        ' is the same array.
        For i = 0 To Doorg - 1
            MatStavki(i).Sifra_Oe_WHM = SifraOeWHM
        Next

        Return True

    End Function

    ''' <summary>
    ''' When the scale form reports a clicked total, an F9 label is printed for that total.
    ''' </summary>
    Private Sub frmOdVagaZV_KliknatTotal(ByVal wTotal As Decimal) Handles frmOdVagaZV.KliknatTotal
        PecatiOdmaEtiketaF9Total(wTotal)
    End Sub

    Private Function DokOdmaStavrDali(ByVal wSifDok As String) As Boolean

        ' MaskMagOdmaStavr is a comma-separated list of document types, and the current document
        ' type MojDokr.Sifra_dok is tested against it by exact match. Example: "10,20" with type
        ' "20" gives True, but "10, 20" yields " 20" and would not match.
        If MaskMagOdmaStavr = "" Then Return False

        Dim ListaDok As String()
        ListaDok = MaskMagOdmaStavr.Split(New Char() {","c})

        If ListaDok Is Nothing OrElse ListaDok.Length <= 0 Then
            Return False
        End If

        If Array.IndexOf(ListaDok, MojDokr.Sifra_dok) < 0 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Runs only for types listed in MaskMagOdmaStavr. It reloads the document by org unit, type
    ''' and number, and requires the reloaded record to come from the database with the same DokrID
    ''' as MojDokr. It then converts MojDokr.MagStavr into Stavr lines, fills them into the reloaded
    ''' document, recomputes totals and saves. A False from the conversion or fill step exits
    ''' without a message.
    ''' </summary>
    Private Sub OdmaStavr()

        If DokOdmaStavrDali(MojDokr.Sifra_dok) = False Then Exit Sub

        Dim NeOdobreneStavki As Stavr()
        Dim Dokr As New BazaDokr

        With Dokr
            .Sifra_oe = MojDokr.Sifra_oe
            .Sifra_dok = MojDokr.Sifra_dok
            .Broj_dok = MojDokr.Broj_dok

            Dim lokPod As Greski
            .Podigni(.Sifra_oe, .Sifra_dok, .Broj_dok, "", "", PodigniOpcii.Postoecki, lokPod)

            If .SostObj <> SostDataObj.DefiniranOdBaza OrElse .DokrID <> MojDokr.DokrID Then
                MsgBox("Greska vo podiganje na " & UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_dok, .Broj_dok))
                Exit Sub
            End If
        End With

        If Not SrvStavr.StavrOdMagStavr(MojDokr.MagStavr, NeOdobreneStavki) Then Exit Sub

        With New SrvStavr
            If Not .NapolniStavr(Dokr, NeOdobreneStavki) Then Exit Sub
        End With

        Try
            With Dokr
                ' Totals are recomputed with the document's own price and tax settings before
                ' saving, so the saved sums match the new lines.
                .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, .Kod_Danok)
                Dim lok As Greski
                .Zacuvaj(lok)
            End With

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when the org code equals any of the three configured old-system org codes.
    ''' Empty settings never match, so an empty code with all settings empty returns False.
    ''' </summary>
    Public Shared Function WHM_Star_Sistem(ByVal wSifOe As String) As Boolean

        If TekParam.WHM_Star_Org <> "" AndAlso wSifOe = TekParam.WHM_Star_Org Then
            Return True
        ElseIf TekParam.WHM_Star_Org2 <> "" AndAlso wSifOe = TekParam.WHM_Star_Org2 Then
            Return True
        ElseIf TekParam.WHM_Star_Org3 <> "" AndAlso wSifOe = TekParam.WHM_Star_Org3 Then
            Return True
        Else
            Return False
        End If

    End Function

End Class
