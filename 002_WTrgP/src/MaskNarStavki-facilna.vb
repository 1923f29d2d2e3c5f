' Moves order line items between a BazaNaracki object's Stavki array and the MojList grid, in both
' directions, and prices articles from stored-procedure output parameters. ZemiStavkiOdObj writes
' items into the grid, either replacing its rows or merging quantities into rows with the same
' article code. ZacuvajStavkiVoObj reads the grid back into a new, renumbered Stavki array. The
' two are mirrored by settings in TekParam and bVoForma: the back-order quantity is added to the
' shown quantity on load and subtracted on save, and KutijaBr and STImeMat swap the same way.
' PresmFixProdCena and FceNapolni read the same SqlCommand parameters to choose, tax-adjust and
' cache prices.
Imports System.Drawing

Partial Public Class MaskNarStavki


#Region " Presmetuvanja od list na stavki vo obicen objekt overno "
    ''' <summary>
    ''' With wDaliBrisiGrid True every grid row is cleared first; with False the existing rows stay
    ''' and only rows whose sifra_art is empty are removed. With wDaliMerge True, an item whose
    ''' article code is already in the grid adds its quantity to the first such row instead of
    ''' adding a new one.
    ''' </summary>
    Public Sub ZemiStavkiOdObj(ByVal MojNar As BazaNaracki, ByVal wDaliBrisiGrid As Boolean, ByVal wDaliMerge As Boolean)
        ' The status is read once here and the same value is written into every row this call
        ' adds.
        Dim wSost As String = MojList.DobarRStatus()
        Dim wStavki() As String
        Dim I As Integer
        Dim wCrr As String
        Dim wPaketi As String = ""
        Dim wSEdmera, wBRKKontrSer As String
        Dim wDaliPrPak As Boolean = False
        Dim wNedelnProd As UnvDM.NedelnaProd
        If bVoForma.TrosPakuv = "D" Then wDaliPrPak = True
        If wDaliBrisiGrid = False Then
            MojList.BrisiPrazniRediciOdLista("sifra_art")
        End If
        ' PocniCrtanje opens a block of grid updates that is closed by ZavrsiCrtanjeBezFokus after
        ' the loop, so every added row falls between the two calls.
        MojList.PocniCrtanje()
        If wDaliBrisiGrid = True Then
            MojList.BrisiLista()
        End If
        ' When Stavki is Nothing the loop is skipped, but the trailing empty row is still added
        ' below.
        If MojNar.Stavki IsNot Nothing Then
            For I = 0 To MojNar.Stavki.GetUpperBound(0)
                With MojNar.Stavki(I)
                    Dim Opis1, Opis2, AltKolic As String
                    If wDaliPrPak Then
                        ' wPaketi is declared outside the loop and is only reassigned when
                        ' packaging is tracked, so it stays "" in that case; a zero or negative
                        ' package count also shows as "".
                        If .STPaketi > 0 Then wPaketi = .STPaketi.ToString Else wPaketi = ""
                    End If
                    If .STKontrSer Is Nothing Then wBRKKontrSer = "" Else wBRKKontrSer = .STKontrSer
                    ' Three discount layouts. With several discounts distributed by quantity, only
                    ' the base discount is shown, in the AltKolic slot. With several discounts,
                    ' base and quantity discounts go into Opis1 and Opis2 and the additional one
                    ' into AltKolic. Otherwise the single total STUces is shown.
                    If RabatiPovekeIma() AndAlso KolicRabatRasprDali() Then
                        Opis1 = ""
                        Opis2 = ""
                        AltKolic = .STUcesOsn.ToString
                    ElseIf RabatiPovekeIma() Then
                        Opis1 = .STUcesOsn.ToString
                        Opis2 = .STUcesKol.ToString
                        AltKolic = .STUcesDod.ToString
                    Else
                        Opis1 = ""
                        Opis2 = ""
                        AltKolic = .STUces.ToString
                    End If
                    ' Example: STKolic 10 and STKolic_BO 3 with DaliBO "D" shows 13.
                    ' ZacuvajStavkiVoObj subtracts the nakn column back out, giving 10 again.
                    Dim TekKol As Decimal = .STKolic
                    If bVoForma.MojNar.DaliBO = "D" Then TekKol += .STKolic_BO
                    Dim KutijaBr As String = .STKutijaBr
                    ' For sub-type "P" or UpMal the box column shows the material name. On save a
                    ' non-blank kutijabr overwrites STImeMat, reversing this swap.
                    If bVoForma.PodTipNar = "P" OrElse TekParam.UpMal Then
                        KutijaBr = .STImeMat
                    End If
                    wCrr = Konv.ObjVoStr(.STCrr)
                    ' When DM5 is "D" the color and size fields are reused for four weekly sales
                    ' figures, formatted with "0" to whole numbers. These values are written into
                    ' the object's own item. On save, DM5 "D" clears boja and vel, so the figures
                    ' are not stored back.
                    If TekParam.DM5 = "D" Then
                        If Not MozeZaOvojTipNarNedeli() Then
                            .STSifBoja = ""
                            .STImeBoja = ""
                            .STSifVelic = ""
                            .StImeVelic = ""
                        Else
                            If NajdiNedelnaProd(.STSifra_Art, wNedelnProd) Then
                                .STSifBoja = wNedelnProd.Nedela1.ToString("0")
                                .STImeBoja = wNedelnProd.Nedela2.ToString("0")
                                .STSifVelic = wNedelnProd.Nedela3.ToString("0")
                                .StImeVelic = wNedelnProd.Nedela4.ToString("0")
                            Else
                                .STSifBoja = ""
                                .STImeBoja = ""
                                .STSifVelic = ""
                                .StImeVelic = ""
                            End If
                        End If
                        ' Under DM5 the unit of measure is lower-cased and converted from an
                        ' object; otherwise STSEdmera is used as it is.
                        wSEdmera = Konv.ObjVoStr(.STSEdmera).ToLower()
                    Else
                        wSEdmera = .STSEdmera
                    End If
                    Dim wKatStatus As String = Konv.ObjVoStr(.STSifra_KatStatus)
                    ' wNema stays True unless a merge finds a matching row, and only then is a new
                    ' row added.
                    Dim wNema As Boolean = True
                    If wDaliMerge = True Then
                        Dim L As Integer
                        Dim wKolDec, wVkKolDec As Decimal
                        Dim wVkKolStr As String
                        ' Grid rows are 1-based. Example: an existing row with kolic 5 and an
                        ' incoming TekKol of 13 becomes 18. With back orders, the nakn column also
                        ' gets STKolic_BO added, so the save side still subtracts the right
                        ' amount.
                        For L = 1 To MojList.BrojNaRedici
                            If MojList.Pole("sifra_art", L) = .STSifra_Art Then
                                wKolDec = Konv.ObjVoDec(MojList.Pole("kolic", L))
                                wVkKolDec = wKolDec + TekKol
                                wVkKolStr = wVkKolDec.ToString()
                                MojList.Stavi("kolic", L, wVkKolStr)
                                If bVoForma.MojNar.DaliBO = "D" Then MojList.Stavi("nakn", L, (Konv.ObjVoDec(MojList.Pole("nakn", L)) + .STKolic_BO).ToString())
                                wNema = False
                                Exit For
                            End If
                        Next
                    End If
                    If wNema = True Then
                        ' Both arrays hold 37 positional values that must follow the grid's column
                        ' order. They differ only in where the alternative quantity sits: after
                        ' the back-order quantity when AltKolicEDevCena is "D", otherwise before
                        ' the package count.
                        If bVoForma.AltKolicEDevCena = "D" Then
                            wStavki = New String() {.STSifra_Art, .STImeArt, Konv.ObjVoStr(.STBarKod), Konv.ObjVoStr(.STNekojPodat), wSEdmera, _
                                wKatStatus, .STSifBoja, .STImeBoja, .STSifVelic, .StImeVelic, _
                                wPaketi, TekKol.ToString(), .STAlt_Kolic.ToString(), .STKolic_BO.ToString(), _
                                .STDokCena.ToString(), AltKolic, .STMagCena.ToString(), wCrr, "", .STNarIdOdNar.ToString(), _
                                .STLokacija, KutijaBr, wSost, .STPTar.ToString(), .STPOsn.ToString(), "", "", "", .STImeMat, wBRKKontrSer, .STTezina.ToString(), _
                                Opis1, Opis2, "", "", "", ""}
                        Else
                            wStavki = New String() {.STSifra_Art, .STImeArt, Konv.ObjVoStr(.STBarKod), Konv.ObjVoStr(.STNekojPodat), wSEdmera, _
                                wKatStatus, .STSifBoja, .STImeBoja, .STSifVelic, .StImeVelic, .STAlt_Kolic.ToString(), _
                                wPaketi, TekKol.ToString(), .STKolic_BO.ToString(), .STDokCena.ToString(), AltKolic, .STMagCena.ToString(), wCrr, "", .STNarIdOdNar.ToString(), _
                                .STLokacija, KutijaBr, wSost, .STPTar.ToString(), .STPOsn.ToString(), "", "", "", .STImeMat, wBRKKontrSer, .STTezina.ToString(), _
                                Opis1, Opis2, "", "", "", ""}
                        End If
                        MojList.DodajRedica(wStavki)
                    End If
                End With
            Next I
        End If
        ' One empty row is always appended after the items. The blank-code check in
        ' ZacuvajStavkiVoObj skips it on save.
        MojList.DodajRedica()
        MojList.ZavrsiCrtanjeBezFokus()
        ' PrikSkrijMagCena runs only after drawing has been closed, so it applies to the finished
        ' set of rows.
        PrikSkrijMagCena()
        MojList.PocniBezFokus()
    End Sub

    ''' <summary>
    ''' Rebuilds MojNar.Stavki from the grid, replacing the old array. If no row qualifies, wStavki
    ''' is never dimensioned and Stavki becomes Nothing. A wKod_Danok of "C" zeroes the transferred
    ''' tax percentage.
    ''' </summary>
    Public Sub ZacuvajStavkiVoObj(ByVal MojNar As BazaNaracki, ByVal wKod_Danok As String)
        Dim I As Integer
        Dim wCrr As String
        Dim wBRisaja As Integer = 0
        Dim wStavki() As StaNaracki
        Dim wVlIzl As Boolean = False
        If MojNar.VlIzl = "V" Then wVlIzl = True
        For I = 1 To MojList.BrojNaRedici
            ' The condition is true when DM5 is "D", UpMal is set or NarPoAsortSpec is "D". Only
            ' then are rows with zero or negative quantity dropped; otherwise such rows are saved.
            If Not (TekParam.DM5 <> "D" AndAlso _
                    TekParam.UpMal = False AndAlso _
                    bVoForma.NarPoAsortSpec <> "D") Then
                If Konv.TxtVoDec(MojList.Pole("kolic", I)) <= 0 Then
                    GoTo NemaVoDetProd
                End If
            End If
            ' Rows without an article code are always skipped, including the trailing empty row
            ' that ZemiStavkiOdObj adds.
            If MojList.Pole("sifra_art", I).Trim() = "" Then
                GoTo NemaVoDetProd
            End If
            wBRisaja = wBRisaja + 1
            ' The array grows by one for each accepted row. STRBr therefore runs 1, 2, 3… over
            ' saved items only, not over grid row numbers.
            ReDim Preserve wStavki(wBRisaja - 1)
            With wStavki(wBRisaja - 1)
                .STRBr = wBRisaja
                .STSifra_Art = MojList.Pole("sifra_art", I)
                .STKolic = Konv.TxtVoDec(MojList.Pole("kolic", I))
                .STDokCena = Konv.TxtVoDec(MojList.Pole("cena", I))
                .STMagCena = Konv.TxtVoDec(MojList.Pole("pcena", I))
                .STPOsn = Konv.TxtVoDec(MojList.Pole("procosn", I))
                ' Under "C", STPOsnPren is 0, and for VlIzl "I" the tax percentage itself is also
                ' 0. For any other code the transferred percentage equals STPOsn.
                If wKod_Danok = "C" Then
                    .STPOsnPren = 0
                    If MojNar.VlIzl = "I" Then
                        .STPOsn = 0
                    End If
                Else
                    .STPOsnPren = .STPOsn
                End If
                .STPTar = MojList.Pole("sifra_tar", I)
                If RabatiPovekeIma() AndAlso KolicRabatRasprDali() Then
                    .STUcesOsn = Konv.TxtVoDec(MojList.Pole("rabat", I))
                    .STUcesKol = Konv.TxtVoDec(MojList.Pole("uceskol", I))
                    .STUcesDod = 0
                    ' Discounts compound rather than add. Example: base 10 and quantity 5 give (1
                    ' − 0.9 × 0.95 × 1) × 100 = 14.5. Here the grid's rabat column holds the base
                    ' discount, mirroring the load side.
                    .STUces = (1 - (1 - .STUcesOsn / 100) * _
                                   (1 - .STUcesKol / 100) * _
                                   (1 - .STUcesDod / 100)) * _
                                   100
                ElseIf RabatiPovekeIma() Then
                    ' In this layout the rabat column holds the additional discount, while the
                    ' base and quantity discounts come from their own columns.
                    .STUcesOsn = Konv.TxtVoDec(MojList.Pole("ucesosn", I))
                    .STUcesKol = Konv.TxtVoDec(MojList.Pole("uceskol", I))
                    .STUcesDod = Konv.TxtVoDec(MojList.Pole("rabat", I))
                    .STUces = (1 - (1 - .STUcesOsn / 100) * _
                                   (1 - .STUcesKol / 100) * _
                                   (1 - .STUcesDod / 100)) * _
                                   100
                Else
                    .STUces = Konv.TxtVoDec(MojList.Pole("rabat", I))
                    .STUcesOsn = 0
                    .STUcesKol = 0
                    .STUcesDod = 0
                End If
                ' The two checkboxes are stored as "D"/"N" flags saying whether the document price
                ' and the warehouse price include tax.
                If bVoForma.chkSoDanok.CheckState = CheckState.Checked Then
                    .STDanDokCena = "D"
                Else
                    .STDanDokCena = "N"
                End If
                If bVoForma.chkMagSoDanok.CheckState = CheckState.Checked Then
                    .STDanMagCena = "D"
                Else
                    .STDanMagCena = "N"
                End If
                .STCenaIznos = "N"
                .STNarIdOdNar = Konv.TxtVoInt(MojList.Pole("naridodnar", I))
                .STLokacija = MojList.Pole("lokacija", I)
                .STKutijaBr = MojList.Pole("kutijabr", I)
                .STSifra_KatStatus = MojList.Pole("katstatus", I)
                .STKontrSer = MojList.Pole("kontrser", I)
                .STPaketi = 0
                If bVoForma.TrosPakuv = "D" Then
                    ' Packages are read only when packaging is tracked, rounded to two decimals;
                    ' otherwise they stay 0.
                    .STPaketi = Math.Round(Konv.TxtVoDec(MojList.Pole("pakuv", I)), 2)
                End If
                .STImeMat = MojList.Pole("imemat", I)
                If bVoForma.PodTipNar = "P" OrElse TekParam.UpMal Then
                    If MojList.Pole("kutijabr", I).Trim() <> "" Then
                        .STImeMat = MojList.Pole("kutijabr", I)
                    End If
                End If
                .STEdMera = ""
                .STAlt_Kolic = Konv.TxtVoDec(MojList.Pole("altkolic", I))
                .STKolic_BO = Konv.TxtVoDec(MojList.Pole("nakn", I))
                .STRealFlag_KBO = ""
                ' This reverses the load-time addition of the back-order quantity, so STKolic
                ' holds only the non-back-order part.
                If bVoForma.MojNar.DaliBO = "D" Then
                    .STKolic = .STKolic - .STKolic_BO
                End If
                .STCrr = ""
                wCrr = MojList.Pole("crr", I)
                ' The crr value is kept only if it converts to a positive integer; anything else
                ' is stored as "".
                If Konv.TxtVoInt(wCrr) > 0 Then .STCrr = wCrr
                ' Under DM5 the color and size columns hold weekly sales figures, so they are not
                ' saved as color or size.
                If TekParam.DM5 = "D" Then
                    .STSifBoja = ""
                    .STSifVelic = ""
                Else
                    .STSifBoja = MojList.Pole("boja", I)
                    .STSifVelic = MojList.Pole("vel", I)
                End If
            End With
NemaVoDetProd:
        Next I
        MojNar.Stavki = wStavki
    End Sub

    ''' <summary>
    ''' Resets the grid to one empty row and then calls NazadStavki and InicNedeliProd, in that
    ''' order.
    ''' </summary>
    Public Sub StavkiOdPocetok()
        With MojList
            .PocniCrtanje()
            .BrisiLista()
            .DodajRedica()
            .ZavrsiCrtanje()
            .Pocni()
            NazadStavki()
            InicNedeliProd()
        End With
    End Sub
#End Region

    Private Sub txtMarza_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMarza.KeyPress
        ' Marking the key as handled consumes the Enter, and focus goes back to the grid cell.
        ' txtSifraTar below does the same.
        If e.KeyChar = ChrW(Keys.Enter) Then
            e.Handled = True
            MojList.VratiSeVoKelija()
        End If
    End Sub

    Private Sub txtSifraTar_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSifraTar.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            e.Handled = True
            MojList.VratiSeVoKelija()
        End If
    End Sub

    ''' <summary>
    ''' Turns the tax percentage in txtPloviProcOsn into a multiplier, for example 18 into 1.18.
    ''' </summary>
    Private Function TekArtFaktorDanok() As Decimal
        Return 1 + (Konv.TxtVoDec(txtPloviProcOsn.Text) / 100)
    End Function

    ''' <summary>
    ''' Returns without touching the database when the article code is blank or MarzaOdMatVoArt is
    ''' "N". Otherwise it calls SP_IzmeniMarza on the shared connection cn, which must already be
    ''' open for ExecuteNonQuery to run.
    ''' </summary>
    Private Sub AzurProcMarza(ByVal wSifArt As String, ByVal SegaMarza As Decimal)
        If wSifArt.Trim() = "" Then Exit Sub
        If TekParam.MarzaOdMatVoArt = "N" Then Exit Sub
        Dim cmdIzmMarza As SqlClient.SqlCommand
        cmdIzmMarza = New SqlClient.SqlCommand
        With cmdIzmMarza
            .CommandType = CommandType.StoredProcedure
            .CommandText = "SP_IzmeniMarza"
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_art", wSifArt))
            .Parameters.Add(New SqlClient.SqlParameter("@proc_marza", SegaMarza))
            ' Scale 4 sends the margin with four decimal places.
            .Parameters("@proc_marza").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
            ' The procedure's return value is read through this parameter after execution.
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            .ExecuteNonQuery()
            'Ne memorirame greska ako ja ima, bidejki ne e lose akoia
            If CType(.Parameters("@Greska").Value, Integer) <> 0 Then
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns False when the tariff with the trimmed code cannot be loaded, and then leaves
    ''' ProcOsn unchanged. On success it copies the tariff's tax percentage.
    ''' </summary>
    Private Function NajdiProcOsnOdTar(ByVal Sifra_Tar As String, ByRef ProcOsn As Decimal) As Boolean
        Dim Tarifa As New BazaTarifi
        Dim Greski As Greski
        If Tarifa.Podigni(Sifra_Tar.Trim, PodigniOpcii.Postoecki, Greski) = False Then Return False
        ProcOsn = Tarifa.ProcOsn
        Return True
    End Function

    ''' <summary>
    ''' The first checked price radio button in this ElseIf chain chooses which output parameter
    ''' supplies the price; if none is checked, Cena keeps its incoming value. The price is then
    ''' converted to match the document's tax setting.
    ''' </summary>
    Private Sub PresmFixProdCena(ByRef Cena As Decimal, _
                                 ByVal selCmd As SqlClient.SqlCommand, _
                                 ByVal wSifArt As String)
        Dim PomCena, PomPOsn As Decimal
        If btnCena1.Checked Then
            Cena = Konv.ObjVoDec(selCmd.Parameters.Item("@dogcena").Value)
            ' Only the first two price levels consult conditional customer prices, passing level 1
            ' or 2 together with the customer and the document date.
            If bVoForma.UslCeniFixIma Then
                NajdiUslCena(True, 1, wSifArt, bVoForma.MojNar.Sifra_Kup, Cena, _
                    bVoForma.MojNar.Datum_dok, bVoForma.UslCeniFixMap, PomCena)
            End If
            ' Example: a stored price of 118 that includes 18% tax becomes 118 / 1.18 = 100 for a
            ' document without tax. If the stored price excludes tax and the document includes it,
            ' the price is multiplied instead. When both settings agree, the price is unchanged.
            If TekParam.Cena1SoDanok = "D" And Not bVoForma.chkSoDanok.Checked Then
                PomPOsn = selCmd.Parameters.Item("@procosn").Value
                Cena = Cena / (1 + (PomPOsn / 100))
            ElseIf TekParam.Cena1SoDanok = "N" And bVoForma.chkSoDanok.Checked Then
                PomPOsn = selCmd.Parameters.Item("@procosn").Value
                Cena = Cena * (1 + (PomPOsn / 100))
            End If
        ElseIf btnCena2.Checked Then
            Cena = Konv.ObjVoDec(selCmd.Parameters.Item("@malcena").Value)
            If bVoForma.UslCeniFixIma Then
                NajdiUslCena(True, 2, wSifArt, bVoForma.MojNar.Sifra_Kup, Cena, _
                    bVoForma.MojNar.Datum_dok, bVoForma.UslCeniFixMap, PomCena)
            End If
            If TekParam.Cena2SoDanok = "D" And Not bVoForma.chkSoDanok.Checked Then
                PomPOsn = selCmd.Parameters.Item("@procosn").Value
                Cena = Cena / (1 + (PomPOsn / 100))
            ElseIf TekParam.Cena2SoDanok = "N" And bVoForma.chkSoDanok.Checked Then
                PomPOsn = selCmd.Parameters.Item("@procosn").Value
                Cena = Cena * (1 + (PomPOsn / 100))
            End If
        ElseIf btnCena3.Checked Then
            Cena = Konv.ObjVoDec(selCmd.Parameters.Item("@gotcena").Value)
            If TekParam.Cena3SoDanok = "D" And Not bVoForma.chkSoDanok.Checked Then
                PomPOsn = selCmd.Parameters.Item("@procosn").Value
                Cena = Cena / (1 + (PomPOsn / 100))
            ElseIf TekParam.Cena3SoDanok = "N" And bVoForma.chkSoDanok.Checked Then
                PomPOsn = selCmd.Parameters.Item("@procosn").Value
                Cena = Cena * (1 + (PomPOsn / 100))
            End If
        ElseIf btnCena4.Checked Then
            Cena = Konv.ObjVoDec(selCmd.Parameters.Item("@PCena4").Value)
            If TekParam.Cena4SoDanok = "D" And Not bVoForma.chkSoDanok.Checked Then
                PomPOsn = selCmd.Parameters.Item("@procosn").Value
                Cena = Cena / (1 + (PomPOsn / 100))
            ElseIf TekParam.Cena4SoDanok = "N" And bVoForma.chkSoDanok.Checked Then
                PomPOsn = selCmd.Parameters.Item("@procosn").Value
                Cena = Cena * (1 + (PomPOsn / 100))
            End If
        ElseIf btnCena5.Checked Then
            Cena = Konv.ObjVoDec(selCmd.Parameters.Item("@PCena5").Value)
            If TekParam.Cena5SoDanok = "D" And Not bVoForma.chkSoDanok.Checked Then
                PomPOsn = selCmd.Parameters.Item("@procosn").Value
                Cena = Cena / (1 + (PomPOsn / 100))
            ElseIf TekParam.Cena5SoDanok = "N" And bVoForma.chkSoDanok.Checked Then
                PomPOsn = selCmd.Parameters.Item("@procosn").Value
                Cena = Cena * (1 + (PomPOsn / 100))
            End If
        ElseIf btnCena6.Checked Then
            Cena = Konv.ObjVoDec(selCmd.Parameters.Item("@PCena6").Value)
            If TekParam.Cena6SoDanok = "D" And Not bVoForma.chkSoDanok.Checked Then
                PomPOsn = selCmd.Parameters.Item("@procosn").Value
                Cena = Cena / (1 + (PomPOsn / 100))
            ElseIf TekParam.Cena6SoDanok = "N" And bVoForma.chkSoDanok.Checked Then
                PomPOsn = selCmd.Parameters.Item("@procosn").Value
                Cena = Cena * (1 + (PomPOsn / 100))
            End If
        ElseIf btnFakturna.Checked Then
            ' The invoice price uses the Cena1SoDanok setting to decide whether its stored value
            ' includes tax.
            Cena = Konv.ObjVoDec(selCmd.Parameters.Item("@fakturna").Value)
            If TekParam.Cena1SoDanok = "D" And Not bVoForma.chkSoDanok.Checked Then
                PomPOsn = selCmd.Parameters.Item("@procosn").Value
                Cena = Cena / (1 + (PomPOsn / 100))
            ElseIf TekParam.Cena1SoDanok = "N" And bVoForma.chkSoDanok.Checked Then
                PomPOsn = selCmd.Parameters.Item("@procosn").Value
                Cena = Cena * (1 + (PomPOsn / 100))
            End If
        ElseIf btnSpeCena.Checked Then
            Cena = Konv.ObjVoDec(selCmd.Parameters.Item("@specena").Value)
            If TekParam.CenaSpeSoDanok = "D" And Not bVoForma.chkSoDanok.Checked Then
                PomPOsn = selCmd.Parameters.Item("@procosn").Value
                Cena = Cena / (1 + (PomPOsn / 100))
            ElseIf TekParam.CenaSpeSoDanok = "N" And bVoForma.chkSoDanok.Checked Then
                PomPOsn = selCmd.Parameters.Item("@procosn").Value
                Cena = Cena * (1 + (PomPOsn / 100))
            End If
        ElseIf btnKatNabCena.Checked Then
            Dim wKolona As String
            wKolona = ""
            ' The purchase price ignores the TekParam flags. bNabCKatArtBezDDV "D" means it is
            ' stored without tax, so tax is added only for documents with tax; otherwise tax is
            ' removed only for documents without it.
            If bVoForma.bNabCKatArtBezDDV = "D" Then
                Cena = Konv.ObjVoDec(selCmd.Parameters.Item("@nabavna").Value)
                If bVoForma.chkSoDanok.Checked Then
                    PomPOsn = selCmd.Parameters.Item("@procosn").Value
                    Cena = Cena * (1 + (PomPOsn / 100))
                End If
            Else
                Cena = Konv.ObjVoDec(selCmd.Parameters.Item("@nabavna").Value)
                If Not bVoForma.chkSoDanok.Checked Then
                    PomPOsn = selCmd.Parameters.Item("@procosn").Value
                    Cena = Cena / (1 + (PomPOsn / 100))
                End If
            End If
        End If
    End Sub

#Region " Promena na General site informacii na forma MaskNar "

    ''' <summary>
    ''' The panel is brought to the front before FcePresm runs.
    ''' </summary>
    Private Sub PrikFceSite()
        Me.pnlFce.BringToFront()
        FcePresm()
    End Sub

    ''' <summary>
    ''' All five prices are cached every time, even when analysis is off or the panel is hidden. The
    ''' text boxes are filled only when both flags are True, and the special price has no text box
    ''' here.
    ''' </summary>
    Private Sub FceNapolni(ByVal selCmd As SqlClient.SqlCommand)
        bBeseDogCena = Konv.ObjVoDec(selCmd.Parameters.Item("@dogcena").Value)
        bBeseMalCena = Konv.ObjVoDec(selCmd.Parameters.Item("@malcena").Value)
        bBeseGotCena = Konv.ObjVoDec(selCmd.Parameters.Item("@gotcena").Value)
        bBeseFakturna = Konv.ObjVoDec(selCmd.Parameters.Item("@fakturna").Value)
        bBeseSpeCena = Konv.ObjVoDec(selCmd.Parameters.Item("@specena").Value)
        If bFceAnaliza = False Then Exit Sub
        If bFcePrikazan = False Then Exit Sub
        Me.txtFceCena1.Text = bBeseDogCena.ToString("0.00")
        Me.txtFceCena2.Text = bBeseMalCena.ToString("0.00")
        Me.txtFceCena3.Text = bBeseGotCena.ToString("0.00")
        Me.txtFceCenaFak.Text = bBeseFakturna.ToString("0.00")
    End Sub

#End Region

End Class
