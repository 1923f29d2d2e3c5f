' Fills the second item grid (lstStavki2) of a work-order document from one of two sources.
' PresmPoSostavPelveLin finds a work order and reads its rows. For each row it calls
' Presm_1_PoSostavPelveLin, which loads that item's composition rows and passes each one to
' Merge_Surov_Vo_GridVelicBoja. The merge keeps three ByRef parallel arrays (code, quantity,
' Sifra_Boja) aligned and sums the quantities of repeated code-and-Sifra_Boja pairs; the merged
' lines are then priced and drawn. CistoPrevzemiPoRabNalId instead copies a work order's own rows
' into the grid, optionally repricing them with NajdiPlanskaC. Both fillers use the form
' connection cn, wrap their grid writes in PocniCrtanje/BrisiLista and ZavrsiCrtanje/Pocni, and
' finish with PrikSumi; the remaining handlers pick source documents or work orders through
' dialogs.
Imports System.Data.SqlClient
Imports WTrgPCWin.StrUtils
Imports WTrgPCWin.UtilsBaza

Partial Public Class MaskDokRabNal
    Inherits MaskOpst

    ''' <summary>
    ''' Builds lstStavki2 from the compositions of the current work order's rows. The order id comes
    ''' from bFixRabNalId when TekParam.RabNalGen is set; otherwise it comes from SP_PodigniRabNal,
    ''' looked up by txtSifOETros and txtBrRabNal. If no id above zero is found, or either query
    ''' throws, the method returns and the grid is left untouched.
    ''' </summary>
    Private Sub PresmPoSostavPelveLin()
        ' A positive txtZaKolic replaces the quantity of every order row; zero or a negative value
        ' keeps each row's own Kolicina.
        Dim wKolic As Decimal = Konv.TxtVoDec(txtZaKolic.Text)
        ' One command object serves both stored procedures, and its parameters are cleared before
        ' each use.
        Dim cm As New SqlCommand
        Dim dr As SqlDataReader = Nothing
        Dim maticK As Integer

        If TekParam.RabNalGen Then
            maticK = Konv.TxtVoInt(Me.bFixRabNalId)
        Else

            Try

                With cm
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "SP_PodigniRabNal"
                    .Connection = cn
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_oeRab", Konv.ObjVoInt(txtSifOETros.Text)))
                    .Parameters.Add(New SqlParameter("@Broj_RabN", Konv.ObjVoInt(txtBrRabNal.Text)))
                    dr = .ExecuteReader

                    ' Only the first returned row is read; if there is none, maticK stays 0 and
                    ' the method ends at the maticK check.
                    If dr.Read Then
                        maticK = Konv.ObjVoInt(dr.Item("RabNalID"))
                    End If
                    dr.Close()

                End With

            Catch ex As Exception
                ' Closing the reader here releases cn, since an open SqlDataReader blocks other
                ' commands on the same connection.
                If dr IsNot Nothing Then dr.Close()
                MessageBox.Show(ex.GetBaseException.ToString() & " " & ex.Message)
                Return
            End Try

        End If


        ' Parallel arrays where index i in each set describes the same line: wProiz* hold the
        ' order's rows and wSurov* receive the merged lines built from their compositions. Nothing
        ' means empty.
        Dim wProizSifraArt() As String = Nothing
        Dim wProizkolic() As Decimal = Nothing
        Dim wProizBoja() As String = Nothing

        Dim wSurovSifraArt() As String = Nothing
        Dim wSurovkolic() As Decimal = Nothing
        Dim wSurovBoja() As String = Nothing


        If maticK > 0 Then
            Try
                With cm
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "SP_PodigniStaRabNalVelicBoja"
                    .Connection = cn
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@RabNalID", maticK))
                    dr = .ExecuteReader

                    ' Upper bound of the wProiz arrays; it starts at -1 so the first accepted row
                    ' lands at index 0.
                    Dim wUBnStaRabN As Integer = -1
                    Dim wApsKolic As Decimal
                    Dim wSifArt As String
                    Dim wProizBoja1 As String

                    While dr.Read
                        wSifArt = Konv.ObjVoStr(dr.Item("Sifra_Art"))

                        ' Example: with txtZaKolic = 5 every row gets quantity 5 whatever its
                        ' Kolicina; with txtZaKolic = 0 a row whose Kolicina is 12 keeps 12.
                        If wKolic > 0 Then
                            wApsKolic = wKolic
                        Else
                            wApsKolic = Konv.ObjVoDec(dr.Item("Kolicina"))
                        End If

                        wProizBoja1 = Konv.ObjVoStr(dr.Item("Sifra_Boja"))

                        ' Rows with an empty Sifra_Art are skipped, so they neither grow the
                        ' arrays nor get expanded.
                        If wSifArt <> "" Then

                            ' Each accepted row grows all three arrays by one through ReDim
                            ' Preserve, which keeps them the same length.
                            wUBnStaRabN = wUBnStaRabN + 1

                            ReDim Preserve wProizSifraArt(wUBnStaRabN)
                            ReDim Preserve wProizkolic(wUBnStaRabN)
                            ReDim Preserve wProizBoja(wUBnStaRabN)

                            wProizSifraArt(wUBnStaRabN) = wSifArt
                            wProizkolic(wUBnStaRabN) = wApsKolic
                            wProizBoja(wUBnStaRabN) = wProizBoja1
                        End If
                    End While
                    dr.Close()

                End With

            Catch ex As Exception
                If dr IsNot Nothing Then dr.Close()
                MessageBox.Show(ex.GetBaseException.ToString() & " " & ex.Message)
                Return
            End Try
        Else
            ' With no order id there is nothing to expand, so the grid is left as it is.
            If dr IsNot Nothing Then dr.Close()
            Return

        End If


        Dim wUblArt As Integer = -1

        ' Nothing here means the order had no usable rows, and the grid is not redrawn.
        If Not (wProizSifraArt Is Nothing) Then
            wUblArt = UBound(wProizSifraArt)
            Dim im As Integer, wCenaZaPr As Decimal

            ' Each call appends to, or adds into, the wSurov arrays. A code-and-Sifra_Boja pair
            ' used by several rows therefore ends up as one line with the summed quantity.
            For im = 0 To wUblArt
                Presm_1_PoSostavPelveLin(wSurovSifraArt, wSurovkolic, wSurovBoja, wProizSifraArt(im), wProizkolic(im), wProizBoja(im), wCenaZaPr)
            Next im

            Dim wBojaProizLot As String = ""

            Dim ilt As Integer
            Dim wSifStL As String
            Dim wLotBrojStL As String
            Dim wSifTar, wImeArt, wEdMera, wdodDanNab As String
            Dim wCena, wCenaNab, wdnp As Decimal


            ' Still Nothing when no row had any composition rows; in that case nothing is drawn.
            If Not (wSurovSifraArt Is Nothing) Then
                wUblArt = UBound(wSurovSifraArt)
                ' mLBrojStL runs parallel to the wSurov arrays and starts with one empty string
                ' per line. It is handed to DajLotSoKolic together with the code and quantity
                ' arrays, and its entries are later written to column 13.
                Dim mLBrojStL() As String
                ReDim mLBrojStL(wUblArt)

                Dim il As Integer

                For il = 0 To wUblArt
                    mLBrojStL(il) = ""
                Next il

                DajLotSoKolic(wSurovSifraArt, wSurovkolic, mLBrojStL)

                ' The bound is read again after DajLotSoKolic, so the loop below follows the
                ' arrays' length as they stand after that call.
                If Not (wSurovSifraArt Is Nothing) Then
                    wUblArt = UBound(wSurovSifraArt)
                End If


                ' The list is cleared before rows are added; ZavrsiCrtanje after the loop closes
                ' the bracket that PocniCrtanje opens.
                lstStavki2.PocniCrtanje()
                lstStavki2.BrisiLista()


                For ilt = 0 To wUblArt
                    wSifStL = wSurovSifraArt(ilt)
                    wLotBrojStL = wSurovBoja(ilt)

                    Dim najdiNab As Boolean

                    ' Choice of price source: if both the TekParam flag and the document's NabFifo
                    ' are "D", or VleciKatProsORG is "D", NajdiNabcKomercSoa is used, its wCena
                    ' replaces wCenaNab and wdodDanNab is forced to "N". Otherwise NajdiCeniITar
                    ' fills wCenaNab and wdodDanNab.
                    If (TekParam.NNabMestoKatC = "D" AndAlso Me.MojDokRabNal.NabFifo = "D") OrElse Me.MojDokRabNal.VleciKatProsORG = "D" Then
                        wdodDanNab = "N"
                        najdiNab = UnvMater.NajdiNabcKomercSoa(txtSifOETros.Text, wSifStL, False, wCenaNab, wCena, wSifTar, wdnp, wImeArt, wEdMera)
                        wCenaNab = wCena
                    Else
                        najdiNab = UnvMater.NajdiCeniITar(txtSifOETros.Text, wSifStL, wCenaNab, wSifTar, wdnp, wImeArt, wEdMera, wdodDanNab)
                    End If

                    ' Lines whose price lookup fails are not added to the grid.
                    If najdiNab Then
                        Dim wNab As Decimal
                        ' wdodDanNab tells whether wCenaNab already includes the percentage wdnp.
                        ' The price is grossed up or netted down only when that flag disagrees
                        ' with chkSoDanokTros. Example: wCenaNab 100 and wdnp 18 give 118 with
                        ' flag "N" and the box checked, and about 84.75 with flag "D" and the box
                        ' unchecked.
                        If (chkSoDanokTros.Checked AndAlso wdodDanNab = "N") Then
                            wNab = wCenaNab * (1 + wdnp / 100)
                        ElseIf (Not chkSoDanokTros.Checked AndAlso wdodDanNab = "D") Then
                            wNab = wCenaNab / (1 + wdnp / 100)
                        Else
                            wNab = wCenaNab
                        End If

                        Dim wProd As Decimal
                        ' Same adjustment for column 12, but driven by chkMagSoDanokTros, so the
                        ' two price columns differ when the two boxes differ.
                        If (chkMagSoDanokTros.Checked AndAlso wdodDanNab = "N") Then
                            wProd = wCenaNab * (1 + wdnp / 100)
                        ElseIf (Not chkMagSoDanokTros.Checked AndAlso wdodDanNab = "D") Then
                            wProd = wCenaNab / (1 + wdnp / 100)
                        Else
                            wProd = wCenaNab
                        End If


                        Dim wSt() As String = Nothing

                        ' Each grid row is a 27-element string array (indices 0 to 26), laid out
                        ' the same way as the rows built in CistoPrevzemiPoRabNalId.
                        ReDim wSt(26)

                        wSt(0) = wSifStL
                        wSt(1) = wImeArt
                        wSt(2) = wEdMera
                        wSt(3) = Konv.ObjVoStr(wLotBrojStL)
                        wSt(4) = ""
                        wSt(5) = ""
                        wSt(6) = ""
                        wSt(7) = ""
                        wSt(8) = "0"
                        ' Column 9 holds the merged quantity, column 11 the adjusted wNab and
                        ' column 12 wProd.
                        wSt(9) = Convert.ToString(wSurovkolic(ilt))
                        wSt(10) = "0"
                        wSt(11) = Convert.ToString(wNab)
                        wSt(12) = Convert.ToString(wProd)
                        wSt(13) = mLBrojStL(ilt)
                        wSt(14) = ""

                        wSt(15) = wSifTar
                        wSt(16) = wdnp.ToString

                        wSt(17) = ""
                        wSt(18) = ""
                        wSt(19) = ""
                        wSt(20) = ""
                        wSt(21) = ""
                        wSt(22) = ""
                        wSt(23) = ""
                        wSt(24) = ""
                        wSt(25) = ""
                        wSt(26) = ""



                        Me.lstStavki2.DodajRedica(wSt)

                    End If
                Next ilt


                ' After the loop, DodajRedica is called once more with no row. Drawing is then
                ' closed and Pocni called before PrikSumi totals the grid into lblDokVr2 and
                ' lblMagVr2.
                Me.lstStavki2.DodajRedica()
                Me.lstStavki2.ZavrsiCrtanje()
                Me.lstStavki2.Pocni()

                Me.PrikSumi(Me.lstStavki2, Me.lblDokVr2, Me.lblMagVr2, Me.chkSoDanokTros.Checked, Me.chkMagSoDanokTros.Checked)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the composition rows of one item code and Sifra_Boja with sp_PodigniSostPelveLinStavki
    ''' and merges each into the caller's arrays, scaled by wKolicProizvod. It returns through
    ''' wCenaNab a per-unit cost summed from the priced components.
    ''' </summary>
    Private Sub Presm_1_PoSostavPelveLin(ByRef acSifraSurov() As String, ByRef acKolicSurov() As Decimal,
                                       ByRef acBojaSurov() As String, ByVal wSifArt As String,
                                       ByVal wKolicProizvod As Decimal, ByVal wBoja As String, ByRef wCenaNab As Decimal)
        Dim cm As New SqlCommand
        Dim dr As SqlDataReader


        Dim i As Integer

        With cm
            .Connection = cn

            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniSostPelveLinStavki"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
            .Parameters.Add(New SqlParameter("@Sifra_Boja", wBoja))

            ' @DaliSurov is sent as "D" when txtSifDok is 40 and as "N" when it is 41; for any
            ' other value the parameter is not added at all.
            If Me.txtSifDok.Text = "40" Then
                .Parameters.Add(New SqlParameter("@DaliSurov", "D"))
            ElseIf Me.txtSifDok.Text = "41" Then
                .Parameters.Add(New SqlParameter("@DaliSurov", "N"))
            End If

        End With

        dr = cm.ExecuteReader()

        Dim wUBnSostavSur As Integer = -1

        Dim wSifSur(), wBojaSur() As String, wKolSur() As Decimal
        Dim wProVelBoja() As String

        ' All rows are first buffered into local arrays, and the reader is closed before the merge
        ' loop runs.
        While dr.Read

            Dim wSifraSurSos As String
            Dim wKolicSurSos As Decimal
            Dim wBojaSurSos As String
            wSifraSurSos = Convert.ToString(dr.Item("Sifra_Sur"))
            wKolicSurSos = Convert.ToDecimal(dr.Item("Kolic"))
            wBojaSurSos = Konv.ObjVoStr(dr.Item("Sifra_Boja_Sur"))

            wUBnSostavSur = wUBnSostavSur + 1
            ReDim Preserve wSifSur(wUBnSostavSur)
            ReDim Preserve wKolSur(wUBnSostavSur)
            ReDim Preserve wBojaSur(wUBnSostavSur)
            ReDim Preserve wProVelBoja(wUBnSostavSur)

            wSifSur(wUBnSostavSur) = wSifraSurSos
            wKolSur(wUBnSostavSur) = wKolicSurSos
            wBojaSur(wUBnSostavSur) = wBojaSurSos
        End While
        dr.Close()

        ' With no composition rows, a message is shown and the method exits without touching
        ' wCenaNab or the caller's arrays.
        If wUBnSostavSur < 0 Then
            Msg.Kazi("nema-sostav", " " & wSifArt)

            Exit Sub
        End If


        Dim CenaZaSurovi As Decimal = 0

        For i = 0 To wUBnSostavSur
            Dim wSifSurKome As String = wSifSur(i)
            Dim wKolSurKome As Decimal = wKolSur(i)
            Dim wbojaSurKome As String = wBojaSur(i)

            Merge_Surov_Vo_GridVelicBoja(acSifraSurov, acKolicSurov, acBojaSurov,
                                         wKolicProizvod, wSifSurKome, wKolSurKome, wbojaSurKome)

            Dim wFond As Decimal
            Dim wCena As Decimal
            Dim wProc As Decimal
            Dim DNab As String
            ' A component whose price is not found is still merged, but adds nothing to
            ' CenaZaSurovi.
            If UnvMater.NajdiCeniITar(txtSifOETros.Text, wSifSurKome, wCena, "", wProc, "", "", DNab) Then
                ' Example: Kolic 0.5 per unit, wKolicProizvod 10 and price 4 give 20. If DNab is
                ' "D" and wProc is 25, that becomes 16.
                wFond = wKolSurKome * wKolicProizvod * wCena
                If DNab = "D" Then wFond = wFond / (1 + wProc / 100)
                CenaZaSurovi = CenaZaSurovi + wFond
            End If
        Next i

        ' The per-unit figure is CenaZaSurovi divided by wKolicProizvod. It stays 0 when the
        ' quantity is zero or negative, which also avoids dividing by zero.
        wCenaNab = 0
        If wKolicProizvod > 0 Then wCenaNab = CenaZaSurovi / wKolicProizvod
    End Sub

    ''' <summary>
    ''' Adds Kolic times the row quantity for one code-and-Sifra_Boja pair into the three ByRef
    ''' parallel arrays, appending a new entry when the pair is absent. Example: pair A/red at 2 per
    ''' unit with quantity 5 adds 10; a later call for A/red at 1 per unit with quantity 3 raises it
    ''' to 13.
    ''' </summary>
    Private Sub Merge_Surov_Vo_GridVelicBoja(ByRef acSifraSurov() As String, ByRef acKolicSurov() As Decimal, ByRef acBojasurov() As String, ByVal wKolicProizvod As Decimal, ByVal wSifSur As String, ByVal wKolicSurov As Decimal, ByVal wBojaSurov As String)
        Dim ima As Boolean
        Dim i, wUblSur As Integer

        wUblSur = -1
        If Not (acSifraSurov Is Nothing) Then
            wUblSur = UBound(acSifraSurov)
        End If

        ' Linear search over the existing entries. On a match, Exit For leaves i on the matching
        ' index, which the Else branch then uses.
        For i = 0 To wUblSur
            If (acSifraSurov(i) = wSifSur And acBojasurov(i) = wBojaSurov) Then
                ima = True
                Exit For
            End If
        Next i


        If Not ima Then
            ' ReDim Preserve on ByRef parameters resizes the caller's arrays, so an array that was
            ' Nothing becomes a one-element array here.
            ReDim Preserve acSifraSurov(wUblSur + 1)
            ReDim Preserve acKolicSurov(wUblSur + 1)
            ReDim Preserve acBojasurov(wUblSur + 1)

            Dim j As Integer
            j = wUblSur + 1
            acSifraSurov(j) = wSifSur
            acKolicSurov(j) = wKolicProizvod * wKolicSurov
            acBojasurov(j) = wBojaSurov
        Else
            Dim j As Integer
            j = i

            acKolicSurov(j) += wKolicProizvod * wKolicSurov
        End If
    End Sub

    Private Sub cmdPrevz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevz.Click
        ' Copying is allowed only when the document is in neither the DefiniranOdBaza nor the
        ' Nedefiniran state; both of those states show a message and stop.
        If Me.MojDokRabNal.SostObj = SostDataObj.DefiniranOdBaza Then
            Msg.Por("prevznovdok")
            Return
        ElseIf Me.MojDokRabNal.SostObj = SostDataObj.Nedefiniran Then
            Msg.Por("prvozapnovdok")
            Return
        End If


        Dim ponudiObj As Boolean = False

        Dim wBrDok As String
        Dim wOdDok As Greski
        Dim FDokr As New BazaDokr
        Dim odOrgEd, ObrDok, odTipDok As String

        Dim odMagacin As String
        odMagacin = TekParam.ZemiStr("prevz_tek_magc")

        ' The dialog collects the org unit, document type and number. All three must convert to
        ' positive integers before the source document is loaded with PodigniOpcii.Postoecki.
        If Not Izbor.Opcii("prevz-dok", "OrgEd", odOrgEd, "OrgEd", 3, "tipdok", odTipDok, "TipDok", 3, "prevz-dok-broj", wBrDok, 8) Then
            Msg.Por("neizbra")

            Exit Sub
        ElseIf Konv.TxtVoInt(wBrDok) <= 0 OrElse Konv.TxtVoInt(odOrgEd) <= 0 OrElse Konv.TxtVoInt(odTipDok) <= 0 Then
            Msg.Por("neispbrdok")

            Exit Sub
        Else
            If Not FDokr.Podigni(odOrgEd, odTipDok, wBrDok, "", "", PodigniOpcii.Postoecki, wOdDok) Then
                Msg.Por("doknepost", UnvFormat.OeDokBroj(odOrgEd, odTipDok, wBrDok))
                Exit Sub
            Else
                ' Copies from the loaded document into MojDokRabNal, puts its Ispratnica into
                ' txtOpis, and runs txtOpis_Validated directly as a user edit would.
                Me.MojDokRabNal.KopirajOdDrugObj(FDokr, True, True, False, False, False, False, "D", False, False)

                Me.txtOpis.Text = MojDokRabNal.Ispratnica

                Me.txtOpis_Validated(Nothing, Nothing)
            End If
        End If

        ' Reached only after a successful copy, because every failure path above exits first.
        MojDokRabNal_DodeliOdObj()
    End Sub

    Private Sub txtIdentif_br_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIdentif_br.Validated
        MojDokRabNal.Identif_Br = txtIdentif_br.Text
    End Sub

    Private Sub txtPloviRokRed_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPloviRokRed.Enter
        ' Fills an empty txtPloviRokRed on entry, and only when txtSifArt2 is set and the GS1_128
        ' mask is active. The first rule uses DajLotSoRok with the document date; the second
        ' generates a value from WHMKakovRokProiz when bTrosIliProiz is "P". Each rule checks for
        ' an empty field, so the second runs only if the first left it blank.
        If txtPloviRokRed.Text.Trim = "" AndAlso txtSifArt2.Text <> "" AndAlso ProizLotFormatRL = "D" AndAlso
            TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 AndAlso TekParam.FormaBarGS1.Lot_RokDatProiz = "R" Then
            txtPloviRokRed.Text = MaskMagStavr.DajLotSoRok(txtSifArt2.Text, txtDatDok.Value)
        End If

        If txtPloviRokRed.Text.Trim = "" AndAlso txtSifArt2.Text <> "" AndAlso
            TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 AndAlso WHMKakovRokProiz <> "" AndAlso bTrosIliProiz = "P" Then
            txtPloviRokRed.Text = BazaMagStavr.GenerirajWHMRokProiz(txtSifArt2.Text, WHMKakovRokProiz, MojDokRabNal.Datum_dok)
        End If
    End Sub

    Private Sub PrasajRabotenNalog()
        Dim cm As New SqlCommand
        Try
            With cm
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PreglRabNalozi_Kratok"
                .Parameters.Clear()
                If Me.bTrosIliProiz.Trim = "T" Then
                    .Parameters.Add(New SqlParameter("@Sifra_OeRab", txtSifOETros.Text))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_OePrim", txtSifOETros.Text))
                End If

            End With
            Dim fRabNal As New frmSelektRabNalGen(cm, "", "")
            fRabNal.ShowDialog()
            Dim BrDok As String
            Dim sifOEDok As String
            Dim RabnalId As String

            sifOEDok = fRabNal.OdbranOE.Trim
            BrDok = fRabNal.OdbranBroj.Trim
            RabnalId = fRabNal.OdbranRabNalId.Trim

            fRabNal.Close()
            fRabNal.Dispose()

            If BrDok = "" Then
                txtDatDok.Focus()
                Exit Sub
            End If

            Me.txtBrRabNal.Text = BrDok
            SendKeys.Send(Chr(13))


        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Same picker over sp_PreglRabNalozi_Gen, without filters. A choice stores the org unit,
    ''' number and id in the bFix fields, which PresmPoSostavPelveLin and PrevzOdRabNal read when
    ''' TekParam.RabNalGen is set. An empty choice closes the form only when no fixed order was
    ''' stored before.
    ''' </summary>
    Private Sub PrasajGenRabotenNalog()
        Dim cm As New SqlCommand
        Try
            With cm
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PreglRabNalozi_Gen"
                .Parameters.Clear()

            End With
            Dim fRabNal As New frmSelektRabNalGen(cm, "", "")
            fRabNal.ShowDialog()
            Dim BrDok As String
            Dim sifOEDok As String
            Dim RabnalId As String

            sifOEDok = fRabNal.OdbranOE.Trim
            BrDok = fRabNal.OdbranBroj.Trim
            RabnalId = fRabNal.OdbranRabNalId.Trim

            fRabNal.Close()
            fRabNal.Dispose()
            If sifOEDok = "" Then
                If Me.bFixOeNal = "" Then
                    Me.Close()
                End If
            Else
                bFixOeNal = sifOEDok
                bFixBrojNal = BrDok
                bFixRabNalId = RabnalId

                PrikaziFixRabNal()


            End If


        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Exit Sub
        End Try
    End Sub

    Private Sub PrikaziFixRabNal()
        lbltxtBrojRabNal.Text = UnvFormat.OrgEdBrojRabNal(bFixOeNal, bFixBrojNal)
    End Sub

    Private Sub cmdPrevzRabN_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrevzOdRabN.Click
        PrevzOdRabNal()
    End Sub

    Private Sub PrevzOdRabNal()
        ' Both refusals reset the form through OdPocetok, unlike cmdPrevz_Click, which only shows
        ' a message.
        If Me.MojDokRabNal.SostObj = SostDataObj.DefiniranOdBaza Then
            Msg.Por("prevznovdok")
            OdPocetok()
            Return
        ElseIf Me.MojDokRabNal.SostObj = SostDataObj.Nedefiniran Then
            Msg.Por("zapnovdok")
            OdPocetok()
            Return
        End If

        Dim wBrDok As String
        Dim wSifOeRab As String = txtSifOETros.Text.Trim

        If Not Izbor.Opcii("prevz-rabn", "OrgEd", wSifOeRab, "OrgEd", 3, "prevz-dok-broj", wBrDok, 6) Then
            MsgBox("Ne izbra nisto")

            Exit Sub
        Else
            wSifOeRab = wSifOeRab.Trim
            wBrDok = wBrDok.Trim

            Dim RabNalId As Integer
            ' With RabNalGen, the fixed order id is used and the dialog only supplies the number.
            ' Otherwise the id is looked up from the dialog's org unit and number, and a failed
            ' lookup stops here.
            If TekParam.RabNalGen Then
                RabNalId = Konv.TxtVoInt(bFixRabNalId)
            Else
                If Not BazaRabN.NajdiRabNalIdPoPrima(wSifOeRab, wBrDok, RabNalId, Me.bPoluprDali) Then
                    MsgBox("Ne e otvoren rabotniot nalog")
                    Return
                End If
            End If

            CistoPrevzemiPoRabNalId(RabNalId, wBrDok)
        End If
    End Sub

    ''' <summary>
    ''' Writes the order number to txtBrRabNal and runs its validation handler. It then reads the
    ''' order rows with sp_PodigniStaRabNal into mStRabN and draws them into lstStavki2.
    ''' </summary>
    Private Sub CistoPrevzemiPoRabNalId(ByVal RabNalId As Integer, ByVal wOdBrojDok As String)
        Dim cmd As New SqlCommand
        Dim wStATus As String = ""
        Dim wUslObrab As String = ""
        Me.txtBrRabNal.Text = wOdBrojDok
        Me.txtBrRabNal_Validated(Nothing, Nothing)

        Dim mStRabN() As BazaRabN.RabNalStavPelveLin
        Dim i, wPotUblRN As Integer
        Dim dr As SqlDataReader = Nothing


        Try


            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniStaRabNal"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@RabNalID", RabNalId))

                dr = .ExecuteReader

            End With


            ' mPrvPotreb and mPotsCena list each distinct Sifra_Art once, with the ProcOsn of its
            ' first row, so planned prices are looked up once per code rather than once per row.
            Dim wPrvPotREd As Integer = -1
            Dim wP As Integer

            Dim wNodSl As Boolean
            Dim mPrvPotreb() As String
            Dim mPotsCena() As Decimal

            ' ReDim to -1 gives empty arrays rather than Nothing, so the For loops below simply
            ' run zero times when no rows arrive.
            ReDim mStRabN(-1)
            ReDim mPrvPotreb(-1)
            ReDim mPotsCena(-1)

            Dim wUbNovStRN As Integer = -1

            While dr.Read
                wUbNovStRN = wUbNovStRN + 1
                ReDim Preserve mStRabN(wUbNovStRN)

                mStRabN(wUbNovStRN).StSifra_Art = Konv.ObjVoStr(dr.Item("Sifra_Art"))
                mStRabN(wUbNovStRN).StKolic = Konv.ObjVoDec(dr.Item("kolic"))
                mStRabN(wUbNovStRN).StImeArt = Konv.ObjVoStr(dr.Item("ImeArt"))
                mStRabN(wUbNovStRN).StEdMera = Konv.ObjVoStr(dr.Item("EdMera"))
                mStRabN(wUbNovStRN).StCena = Konv.ObjVoDec(dr.Item("Cena"))
                mStRabN(wUbNovStRN).StSifra_Tar = Konv.ObjVoStr(dr.Item("Sifra_Tar"))
                mStRabN(wUbNovStRN).StProcOsn = Konv.ObjVoDec(dr.Item("ProcOsn"))

                wNodSl = False
                For wP = 0 To wPrvPotREd
                    If mPrvPotreb(wP) = mStRabN(wUbNovStRN).StSifra_Art Then
                        wNodSl = True
                        Exit For
                    End If
                Next

                If Not wNodSl Then
                    wPrvPotREd = wPrvPotREd + 1
                    ReDim Preserve mPrvPotreb(wPrvPotREd)
                    ReDim Preserve mPotsCena(wPrvPotREd)
                    mPrvPotreb(wPrvPotREd) = mStRabN(wUbNovStRN).StSifra_Art
                    mPotsCena(wPrvPotREd) = mStRabN(wUbNovStRN).StProcOsn
                End If
            End While
            dr.Close()

            Dim wCenaNab, wCenaProd As Decimal
            Dim SoDanokTr, MagSoDanokTr As Boolean

            SoDanokTr = Me.chkSoDanokTros.Checked
            MagSoDanokTr = Me.chkMagSoDanokTros.Checked

            ' When PlanCProizPredl is "D", the price NajdiPlanskaC returns for each distinct code
            ' overwrites StCena on every row with that code.
            If Me.PlanCProizPredl = "D" Then
                Dim xCPl As Decimal

                For i = 0 To wPrvPotREd

                    NajdiPlanskaC(mPotsCena(i), mPrvPotreb(i), txtSifOETros.Text, MojDokRabNal.Datum_dok, xCPl, SoDanokTr)

                    For wPotUblRN = 0 To wUbNovStRN
                        If mPrvPotreb(i) = mStRabN(wPotUblRN).StSifra_Art Then
                            mStRabN(wPotUblRN).StCena = xCPl
                        End If
                    Next
                Next i
            End If

            NajdiStatusBezDozvProd(wStATus, wUslObrab)

            Me.lstStavki2.PocniCrtanje()
            Me.lstStavki2.BrisiLista()

            For wPotUblRN = 0 To wUbNovStRN
                ' Column 12 equals the stored price when both checkboxes match. Otherwise
                ' StProcOsn is taken out when chkSoDanokTros is checked and added when it is not.
                ' Example: StCena 118 and StProcOsn 18 with only chkSoDanokTros checked give 100.
                If SoDanokTr = MagSoDanokTr Then
                    wCenaProd = mStRabN(wPotUblRN).StCena
                Else
                    If SoDanokTr = True Then
                        wCenaProd = mStRabN(wPotUblRN).StCena / ((1 + mStRabN(wPotUblRN).StProcOsn / 100))
                    Else
                        wCenaProd = mStRabN(wPotUblRN).StCena * ((1 + mStRabN(wPotUblRN).StProcOsn / 100))
                    End If
                End If

                Dim wSt() As String = Nothing

                ReDim wSt(26)

                wSt(0) = mStRabN(wPotUblRN).StSifra_Art
                wSt(1) = mStRabN(wPotUblRN).StImeArt
                wSt(2) = mStRabN(wPotUblRN).StEdMera
                wSt(3) = ""
                wSt(4) = ""
                wSt(5) = ""
                wSt(6) = ""
                wSt(7) = ""
                wSt(8) = ""
                wSt(9) = mStRabN(wPotUblRN).StKolic.ToString
                wSt(10) = "0"
                wSt(11) = mStRabN(wPotUblRN).StCena.ToString
                wSt(12) = wCenaProd.ToString
                wSt(13) = ""
                wSt(14) = ""

                wSt(15) = mStRabN(wPotUblRN).StSifra_Tar
                wSt(16) = mStRabN(wPotUblRN).StProcOsn.ToString

                wSt(17) = ""
                wSt(18) = ""
                wSt(19) = ""
                wSt(20) = ""
                wSt(21) = ""
                ' Columns 22 and 23 carry the values NajdiStatusBezDozvProd returned; they are
                ' fetched once and repeated on every row.
                wSt(22) = wStATus
                wSt(23) = wUslObrab
                wSt(24) = ""
                wSt(25) = ""
                wSt(26) = ""

                Me.lstStavki2.DodajRedica(wSt)
            Next

            Me.lstStavki2.DodajRedica()
            Me.lstStavki2.ZavrsiCrtanje()
            Me.lstStavki2.Pocni()

            Me.PrikSumi(Me.lstStavki2, Me.lblDokVr2, Me.lblMagVr2, Me.chkSoDanokTros.Checked, Me.chkMagSoDanokTros.Checked)

        Catch ex As Exception
            ' dr is still Nothing if ExecuteReader failed, so Close is wrapped in its own Try.
            Try
                dr.Close()
            Catch ex2 As Exception
            End Try
            MessageBox.Show(ex.GetBaseException.ToString() & " " & ex.Message)
            Return
        End Try
    End Sub
End Class
