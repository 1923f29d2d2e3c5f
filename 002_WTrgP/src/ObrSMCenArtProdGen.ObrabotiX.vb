' Lets the user load articles into the lstCenGrOrgX grid through a stored procedure, adjust the
' purchase price increase, margin and sale price per row or for all rows at once, and save each
' priced row as a sale price record. Saving first collects the grid rows with ProveriStavki_X,
' validates the group, dates and overlaps with ProverkiPredAz_X, and then writes every row in a
' single transaction. The single-article fields come in _Vlez/_Izlez pairs: entering a field
' stores its value in a form field, and leaving it recalculates the neighbouring fields only when
' that value changed. The grid always keeps a trailing blank row, and row 1 holding an article
' code is taken to mean that an unsaved list is loaded. Side handlers fill a list of supplier
' purchase prices, open purchase price history, and open a dialog that edits price items per
' organisational unit.
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Partial Public Class ObrSMCenArtProdGen
    Inherits ObrOpst

    '============= KOMANDNO DUGME =====================
    Private Sub CistoPredloziX()
        ' Row 1 having a code means a loaded list is still pending, so a new load is refused
        ' rather than clearing the grid.
        If lstCenGrOrgX.Pole("art", 1).Trim <> "" Then
            MsgBox("Prvo potvrdi ili otkazi tekovna lista")
            Exit Sub
        End If

        ' Only non-empty filters are sent as parameters below, so at least one of the three must
        ' be given.
        If txtSifArtTocenX.Text.Trim = "" AndAlso lstSifPodgX.SelektiranaSifra.Trim = "" AndAlso txtSifra_LayOutX.Text.Trim = "" Then
            MsgBox("Mora da se odbere kriterium del od ime i/ili sifra")
            Exit Sub
        End If
        ' The load button stays disabled until the grid is redrawn at the end; this happens even
        ' when the query fails.
        cmdPrik2X.Enabled = False
        lstCenGrOrgX.PocniCrtanje()
        lstCenGrOrgX.BrisiLista()

        Dim rsSt As SqlDataReader
        Dim cmd As New SqlCommand
        Dim Redica As Integer
        Dim SoloRed() As String
        Dim lStopa As Decimal
        Dim lCenaNov As Decimal
        Dim lMarzaW As Decimal
        Dim lZaliha As Decimal
        Dim lProdC As Decimal
        Dim mPodat As UnvSM.SMArtPodat

        Try
            With cmd

                .Connection = cn
                .CommandTimeout = 300
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_PodigniProd_Filter"

                .Parameters.Clear()
                ' Each parameter is added only when its filter has text, so the procedure receives
                ' just the criteria the user entered.
                If txtSifArtTocenX.Text.Trim <> "" Then
                    .Parameters.Add(New SqlParameter("@SifArtTocen", txtSifArtTocenX.Text.Trim))
                End If
                If txtSifra_LayOutX.Text.Trim <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_LayOut", txtSifra_LayOutX.Text.Trim))
                End If
                If lstSifPodgX.SelektiranaSifra.Trim <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Podg", lstSifPodgX.SelektiranaSifra.Trim))
                End If

                rsSt = .ExecuteReader
            End With

            With rsSt
                Do While .Read
                    Redica += 1
                    lZaliha = Konv.ObjVoDec(rsSt("zaliha"))
                    lCenaNov = Konv.ObjVoDec(rsSt("nabcena"))
                    lProdC = Konv.ObjVoDec(rsSt("prodcena"))
                    lStopa = Konv.ObjVoDec(rsSt("procosn"))

                    mPodat.ProdCenaBruto = lProdC
                    mPodat.ProcOsn = lStopa
                    mPodat.NabCenaNeto = lCenaNov
                    ' The margin is computed through PresmProcenti_X, the same routine the field
                    ' editors and bulk routines use, so loaded and edited margins agree.
                    PresmProcenti_X(mPodat, lMarzaW)

                    ' The eleven cells are code, name, stock, purchase price, a blank, the
                    ' purchase price again, margin, sale price, margin and sale price once more,
                    ' and the rate. At load the new purchase price starts equal to the current
                    ' one.
                    SoloRed = {Konv.ObjVoStr(rsSt("Sifra_art")).Trim, Konv.ObjVoStr(rsSt("ImeArt")).Trim,
                               lZaliha.ToString("0.###"), lCenaNov.ToString("0.###"), "",
                               lCenaNov.ToString("0.###"), lMarzaW.ToString("0.00"),
                               lProdC.ToString("0.##"), lMarzaW.ToString("0.00"),
                               lProdC.ToString("0.##"), lStopa.ToString}

                    lstCenGrOrgX.DodajRedica(SoloRed)
                Loop
                .Close()
            End With
        Catch ex As Exception
            ' The failure may have come from ExecuteReader before a reader existed, so any error
            ' from closing it is ignored.
            Try : rsSt.Close() : Catch : End Try
            MsgBox(ex.Message)
        End Try
        With lstCenGrOrgX
            ' A blank row is appended after the data, which leaves the grid usable even when
            ' nothing was found or the query failed.
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
        txtSifArtX.Focus()
        cmdPrik2X.Enabled = True
    End Sub

    Private Sub Obraboti_X()
        cmdObrabotka.Enabled = False
        ' The button is disabled for the whole save so a second click cannot start another one.
        ' Only a True result resets the form.
        Dim bUspesno As Boolean = CistaObrab_X()
        cmdObrabotka.Enabled = True
        If bUspesno Then
            Odnovo_X(True)
        End If
    End Sub

    Private Function CistaObrab_X() As Boolean
        Dim lAcCeniX() As AkcCeni = {}
        ' ProveriStavki_X always returns True and fills lAcCeniX with only the rows that have both
        ' a code and a positive sale price.
        If ProveriStavki_X(lAcCeniX) = False Then Return False
        Dim BrojNaRedici As Integer = lAcCeniX.Length
        ' An empty selection still returns True, so Obraboti_X resets the form after the message.
        If BrojNaRedici <= 0 Then
            MsgBox("Nije unet nijedan artikl sa cenom")
            Return True
        End If

        ' Analysis mode writes nothing. The user is asked, with No as the default answer, whether
        ' to continue. Yes returns True and clears the form without saving; No leaves the grid as
        ' it is.
        If optAnalizaX.Checked Then
            Dim PozitivniProd As Boolean
            Dim DaliProd As Boolean = False
            PozitivniProd = Msg.Norrelor("analiza-samo-prodolzi", DaNe.Ne)
            If PozitivniProd Then
                DaliProd = True
            Else
                DaliProd = False
            End If
            Return DaliProd
        End If

        Dim bIzb As Boolean
        Dim cGlava As New BazaTenokSMCenArtProd.SMCenArtProdGlava

        ' Header fields shared by all rows are filled once here. Sifra_Art, CenaProd and
        ' SmCenArtProdId are overwritten for each item by the checks and by the save loop.
        cGlava.SMCenArtProdGrupenId = Konv.TxtVoInt(txtXIdAkcCen.Text)
        cGlava.OpisCenArtProd = txtXImeAkcCen.Text
        cGlava.SmCenArtProdId = 0
        cGlava.Vazi_Od = txtXVaziOd.Value
        cGlava.Vazi_Do = txtXVaziDo.Value
        cGlava.Sifra_Art = ""
        cGlava.SmCenArtProd_Ime = ""
        ' "A" marks an action price and "R" a regular one. The checks below allow closing an
        ' existing price only for "R".
        If optAkciskiX.Checked Then
            cGlava.TipRedAkc = "A"
        Else
            cGlava.TipRedAkc = "R"
        End If
        cGlava.Aktiven = "D"
        cGlava.CenaProd = 0
        cGlava.DatumNabC = Date.Today

        ' Besides validating, ProverkiPredAz_X sets each item's Id_Za_Zatv, which the loop below
        ' uses to close an existing price first.
        If ProverkiPredAz_X(cGlava, lAcCeniX) = False Then Return False

        Dim sMsgGreska As String = ""
        Dim I As Integer
        Dim trn As SqlTransaction

        Try
            ' All rows are written in one transaction, so either every row is stored or none is.
            trn = cn.BeginTransaction

            Dim IndBr As Integer = lAcCeniX.Length
            For I = 0 To IndBr - 1
                If lAcCeniX(I).Sifra_Art.Trim <> "" AndAlso lAcCeniX(I).AkcCena > 0 Then
                    cGlava.Sifra_Art = lAcCeniX(I).Sifra_Art
                    cGlava.CenaProd = lAcCeniX(I).AkcCena
                    cGlava.SmCenArtProdId = 0

                    ' An existing price is closed to the day before the new validity starts; for
                    ' example, a new price valid from the 10th ends the old one on the 9th.
                    If lAcCeniX(I).Id_Za_Zatv > 0 Then
                        bIzb = BazaTenokSMCenArtProd.ZatvoriCenDoDatum(lAcCeniX(I).Id_Za_Zatv, cGlava.Sifra_Art,
                                                                       cGlava.Vazi_Od.AddDays(-1), trn, sMsgGreska)
                        ' Any failed call stops the loop with bIzb False, which leads to the
                        ' rollback below.
                        If bIzb = False Then Exit For
                    End If

                    bIzb = BazaTenokSMCenArtProd.ZacuvajCenGlava(cGlava, trn, sMsgGreska)

                    If bIzb = False Then Exit For
                End If
            Next I

            ' bIzb is also the function's result, so after a rollback the form keeps its data for
            ' correction.
            If bIzb = False Then
                trn.Rollback()
                If sMsgGreska <> "" Then MsgBox(sMsgGreska)
            Else
                trn.Commit()
            End If

        Catch ex As Exception
            bIzb = False
            ' The transaction may not exist if BeginTransaction itself failed, so an error from
            ' this rollback is ignored.
            Try : trn.Rollback() : Catch : End Try
            If sMsgGreska <> "" Then MsgBox(sMsgGreska)
            MsgBox(ex.Message)
        End Try

        Return bIzb
    End Function

    Private Sub Odnovo_X(ByVal wDaliFocus As Boolean)
        ListaOdnovoX()
        txtSifArtTocenX.Text = ""
        lblImeArtTocenX.Text = ""
        txtXVaziOd.Value = Date.Today
        txtXVaziDo.Value = Date.Today
        txtXIdAkcCen.Text = ""
        txtXImeAkcCen.Text = ""
        ' The mode goes back to analysis, so every new list starts in the mode that writes
        ' nothing.
        optAnalizaX.Checked = True

        lstSifPodgX.NajdiPrikazi("", "")

        txtSifra_LayOutX.Text = ""
        lblImeLayOutX.Text = ""

        ' Focus moves to the article filter only when the caller asks for it.
        If wDaliFocus Then Me.ActiveControl = txtSifArtTocenX
    End Sub

    ''' <summary>
    ''' Leaves the grid holding only one blank row, which is the state CistoPredloziX accepts for a
    ''' new load.
    ''' </summary>
    Private Sub ListaOdnovoX()
        With lstCenGrOrgX
            .PocniCrtanje()
            .BrisiLista()
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub

    '======================== TXT ==============================
    Private Function txtZgolProcX_Vlez() As Boolean
        ' The value stored on entry is compared on exit in txtZgolProcX_Izlez, so tabbing through
        ' the field without a change does not overwrite the neighbouring fields.
        bBeseZgolProcX = Konv.TxtVoDec(txtZgolProcX.Text)
        Return True
    End Function

    Private Function txtZgolProcX_Izlez() As Boolean
        ' Nothing is recalculated while no single article is chosen in txtSifArtX.
        If txtSifArtX.Text.Trim = "" Then
        Else
            Dim fZgByte As Decimal = Konv.TxtVoDec(txtZgolProcX.Text)
            If fZgByte = bBeseZgolProcX Then
            Else
                Dim NovaNabCena As Decimal
                ' The new purchase price is the current one raised by the percentage and rounded
                ' to 3 decimals; for example, 100 with 5 gives 105.000, shown as "105". The margin
                ' is then recomputed against the unchanged sale price.
                NovaNabCena = Math.Round(Konv.TxtVoDec(txtNabStX.Text) * (1 + fZgByte / 100), 3)
                txtNabRX.Text = NovaNabCena.ToString("0.###")

                PresmPrikaziNovaProdMarzaX()
            End If
        End If
        Return True
    End Function

    Private Function txtNabRX_Vlez() As Boolean
        bBeseNabRX = Konv.TxtVoDec(txtNabRX.Text)
        Return True
    End Function

    Private Function txtNabRX_Izlez() As Boolean
        If txtSifArtX.Text.Trim = "" Then
        Else
            Dim fRabByte As Decimal = Konv.TxtVoDec(txtNabRX.Text)
            If fRabByte = bBeseNabRX Then
            Else
                Dim NovZgolNabC As Decimal
                Dim TekNabC As Decimal = Konv.TxtVoDec(txtNabStX.Text)
                Dim NovaNabC As Decimal = Konv.TxtVoDec(txtNabRX.Text)
                ' Editing the new purchase price works in the other direction: the increase
                ' percentage is derived from it first, and then the margin.
                PresmZgolNabCX(TekNabC, NovaNabC, NovZgolNabC)
                txtZgolProcX.Text = NovZgolNabC.ToString("0.00")

                PresmPrikaziNovaProdMarzaX()
            End If
        End If
        Return True
    End Function

    Private Function txtMarzaX_Vlez() As Boolean
        bBeseMarzaX = Konv.TxtVoDec(txtMarzaX.Text)
        Return True
    End Function

    Private Function txtMarzaX_Izlez() As Boolean
        If txtSifArtX.Text.Trim = "" Then
        Else
            Dim fMaByte As Decimal = Konv.TxtVoDec(txtMarzaX.Text)
            If fMaByte = bBeseMarzaX Then
            Else
                Dim dProdCena As Decimal
                Dim lNabCena As Decimal = Konv.TxtVoDec(txtNabRX.Text)
                Dim fProcOsn As Decimal = Konv.TxtVoDec(txtProcOsnX.Text)
                ' A changed margin produces a new sale price, and the margin stays as typed. The
                ' mode used is the one chosen inside PresmProdCena_SpecMarza.
                dProdCena = PresmProdCena_SpecMarza(lNabCena, fMaByte, fProcOsn)
                txtCenaRX.Text = dProdCena.ToString("0.##")
            End If
        End If
        Return True
    End Function

    Private Function txtCenaRX_Vlez() As Boolean
        bBeseCenaRX = Konv.TxtVoDec(txtCenaRX.Text)
        Return True
    End Function

    Private Function txtCenaRX_Izlez() As Boolean
        If txtSifArtX.Text.Trim = "" Then
        Else
            Dim fProdCBy As Decimal = Konv.TxtVoDec(txtCenaRX.Text)
            If fProdCBy = bBeseCenaRX Then
            Else
                ' A changed sale price updates only the margin; both purchase prices stay as they
                ' are.
                PresmPrikaziNovaProdMarzaX()
            End If
        End If
        Return True
    End Function

    Private Shared Sub PresmZgolNabCX(ByVal wTekNabCena As Decimal, ByVal wNovaNabCena As Decimal, _
                                     ByRef wZgolProc As Decimal)
        ' A non-positive current price gives 0 instead of dividing by zero. For example, 100
        ' raised to 110 gives ((110 / 100) - 1) * 100 = 10.
        If wTekNabCena <= 0 Then
            wZgolProc = 0
        Else
            wZgolProc = ((wNovaNabCena / wTekNabCena) - 1) * 100
        End If
    End Sub

    ''' <summary>
    ''' Reads all three inputs from the text fields, not from the grid, and writes the resulting
    ''' margin to txtMarzaX.
    ''' </summary>
    Private Sub PresmPrikaziNovaProdMarzaX()
        Dim bProdMar As Decimal
        Dim lNabCena As Decimal = Konv.TxtVoDec(txtNabRX.Text)
        Dim dProdCena As Decimal = Konv.TxtVoDec(txtCenaRX.Text)
        Dim fProcOsn As Decimal = Konv.TxtVoDec(txtProcOsnX.Text)
        Dim mPodat As UnvSM.SMArtPodat
        mPodat.ProdCenaBruto = dProdCena
        mPodat.ProcOsn = fProcOsn
        mPodat.NabCenaNeto = lNabCena
        PresmProcenti_X(mPodat, bProdMar)
        txtMarzaX.Text = bProdMar.ToString("0.00")
    End Sub

    Private Sub cmdSetZgolX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSetZgolX.Click
        CistoSetZgol_SiteX()
    End Sub

    Private Sub cmdSetMarza_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSetMarzaX.Click
        CistoSetMarza_SiteX()
    End Sub

    Private Sub CistoSetZgol_SiteX()
        Dim Red1, I As Integer
        Dim lArtSif As String
        Dim lNabCena As Decimal
        Dim lProdCena As Decimal
        Dim lProdMarza As Decimal
        Dim lStopa As Decimal

        Dim dSetZgol As Decimal = Konv.TxtVoDec(txtSetZgolX.Text)
        ' A percentage below -100 would make the purchase price negative, so the command is
        ' ignored; -100 itself gives zero.
        If dSetZgol < -100 Then Exit Sub

        ' Grid rows are 1-based. Rows without a code or without a positive current purchase price,
        ' including the trailing blank row, are left untouched.
        Red1 = lstCenGrOrgX.BrojNaRedici
        For I = 1 To Red1
            With lstCenGrOrgX
                lArtSif = Konv.ObjVoStr(.Pole("art", I)).Trim
                lNabCena = Konv.ObjVoDec(.Pole("teknabc", I))
                lProdCena = Konv.ObjVoDec(.Pole("cenar", I))

                lStopa = Konv.ObjVoDec(.Pole("procosn", I))

                If lArtSif <> "" AndAlso lNabCena > 0 Then
                    .Stavi("zgolproc", I, dSetZgol.ToString("0.00"))

                    Dim lNovaNabCena As Decimal
                    ' This is the same formula as the single-field editor; for example, 80 with 10
                    ' gives 88.000. The margin is then recomputed from the new purchase price and
                    ' the row's existing sale price.
                    lNovaNabCena = Math.Round(lNabCena * (1 + dSetZgol / 100), 3)
                    .Stavi("novanabc", I, lNovaNabCena.ToString("0.###"))

                    lProdMarza = PresmProdMarzaX(lNovaNabCena, lProdCena, lStopa)
                    .Stavi("marza", I, lProdMarza.ToString("0.00"))
                End If
            End With
        Next I
        ' The grid is redrawn once, after all cells have been written with Stavi.
        lstCenGrOrgX.OsveziOdLista()
    End Sub

    Private Sub CistoSetMarza_SiteX()
        Dim Red1, I As Integer
        Dim lArtSif As String
        Dim lNovaNabCena, lProdCena As Decimal
        Dim lStopa As Decimal

        Dim dSetMarza As Decimal = Konv.TxtVoDec(txtSetMarzaX.Text)
        ' Margins below -100 are rejected in the same way as increases in CistoSetZgol_SiteX.
        If dSetMarza < -100 Then Exit Sub

        Red1 = lstCenGrOrgX.BrojNaRedici
        For I = 1 To Red1
            With lstCenGrOrgX
                lArtSif = Konv.ObjVoStr(.Pole("art", I)).Trim
                ' This reads the new purchase price, so an increase applied earlier is taken into
                ' account. Here the sale price is derived from the margin, not the margin from the
                ' price.
                lNovaNabCena = Konv.ObjVoDec(.Pole("novanabc", I))
                lStopa = Konv.ObjVoDec(.Pole("procosn", I))

                If lArtSif <> "" AndAlso lNovaNabCena > 0 Then
                    .Stavi("marza", I, dSetMarza.ToString("0.00"))
                    lProdCena = PresmProdCena_SpecMarza(lNovaNabCena, dSetMarza, lStopa)
                    .Stavi("cenar", I, lProdCena.ToString("0.##"))
                End If
            End With
        Next I
        lstCenGrOrgX.OsveziOdLista()
    End Sub

    ''' <summary>
    ''' Builds a gross sale price from the purchase price, a margin percentage and the rate
    ''' percentage, rounded to TekParam.SmProdCZaokr decimals. Any exception, such as a zero divisor
    ''' in the second mode, returns 0.
    ''' </summary>
    Private Shared Function PresmProdCena_SpecMarza(ByVal wNabCena As Decimal, ByVal wMarzaProc As Decimal,
                                                    ByVal wProcOsn As Decimal) As Decimal
        Dim IzlProd As Decimal = 0
        Try
            ' OdNabavna treats the margin as a markup on the purchase price and then applies the
            ' rate; for example, 100, 20 and 18 give 100 * 1.2 * 1.18 = 141.6.
            If SmCen.SmMarzaTipPresmSpec = SmCen.MarzaTipPresm.OdNabavna Then
                IzlProd = Math.Round(wNabCena * (1 + (wMarzaProc / 100)) * (1 + (wProcOsn / 100)), TekParam.SmProdCZaokr)
            Else

                ' The other mode treats the margin as a share of the gross price. For example, 100
                ' / (1 / 1.18 - 0.2) ≈ 154.45, of which about 130.89 is left after the rate, and
                ' 30.89 above cost is 20% of 154.45.
                IzlProd = Math.Round(wNabCena / (1 / (1 + (wProcOsn / 100)) - (wMarzaProc / 100)), TekParam.SmProdCZaokr)
            End If
        Catch ex As Exception

        End Try
        Return IzlProd
    End Function

    ''' <summary>
    ''' Packs the three values into SMArtPodat so the bulk routines use the same margin calculation
    ''' as loading.
    ''' </summary>
    Private Shared Function PresmProdMarzaX(ByVal wNab As Decimal, ByVal wProd As Decimal, ByVal wProcOsn As Decimal) As Decimal
        Dim IzlMarz As Decimal
        Dim mPodat As UnvSM.SMArtPodat
        mPodat.ProdCenaBruto = wProd
        mPodat.ProcOsn = wProcOsn
        mPodat.NabCenaNeto = wNab
        PresmProcenti_X(mPodat, IzlMarz)
        Return IzlMarz
    End Function

    ''' <summary>
    ''' Every margin in this file passes through here to PresmProdMarza and comes back through the
    ''' ByRef argument.
    ''' </summary>
    Private Shared Sub PresmProcenti_X(ByVal cArtPodat As UnvSM.SMArtPodat, ByRef wMarza As Decimal)
        PresmProdMarza(cArtPodat.NabCenaNeto, cArtPodat.ProdCenaBruto, cArtPodat.ProcOsn, wMarza)
    End Sub

    Private Function ProveriStavki_X(ByRef acCeni() As AkcCeni) As Boolean
        ' Starts as an empty array, so a grid without rows yields zero items.
        ReDim acCeni(-1)
        Dim Red1 As Integer = lstCenGrOrgX.BrojNaRedici
        If Red1 <= 0 Then Return True

        ' Red1 + 1 slots always suffice; the array is trimmed to the used part after the loop.
        ReDim acCeni(Red1)

        Dim sSif As String
        Dim dNovaCena As Decimal
        Dim I As Integer
        Dim brIzl As Integer = -1
        ' Grid rows are 1-based and the array is 0-based, hence I + 1. For example, three rows
        ' where only rows 1 and 3 qualify give a two-element array.
        For I = 0 To Red1 - 1
            sSif = lstCenGrOrgX.Pole("art", I + 1).Trim
            dNovaCena = Konv.TxtVoDec(lstCenGrOrgX.Pole("cenar", I + 1))

            If sSif <> "" AndAlso dNovaCena > 0 Then
                brIzl += 1
                acCeni(brIzl).Sifra_Art = sSif
                acCeni(brIzl).AkcCena = dNovaCena
            End If
        Next I

        ' With no qualifying rows brIzl stays -1, so the array ends up empty again.
        ReDim Preserve acCeni(brIzl)
        Return True
    End Function

    Private Function ProverkiPredAz_X(ByVal cGlavaDok As BazaTenokSMCenArtProd.SMCenArtProdGlava,
                                    ByRef acCeni() As AkcCeni) As Boolean
        If cGlavaDok.Vazi_Do < cGlavaDok.Vazi_Od Then
            Msg.Kazi("vaznost-od-do-opseg")
            Return False
        End If

        ' Action prices must belong to a group, while regular prices may be saved without one.
        If cGlavaDok.TipRedAkc = "A" AndAlso cGlavaDok.SMCenArtProdGrupenId <= 0 Then
            Msg.Kazi("akc-cen-mora-id")
            Return False
        End If

        Dim NajdenID As Boolean

        ' A group id found in the database must match the form on dates, description (ignoring
        ' case and outer spaces) and type. An id that is not found passes without these checks.
        If cGlavaDok.SMCenArtProdGrupenId > 0 Then
            Dim DatOd As Date
            Dim DatDo As Date
            Dim OpisCenGrup As String
            Dim TipRed As String
            NajdenID = BazaTenokSMCenArtProd.NajdiGlavaPodatID(cGlavaDok.SMCenArtProdGrupenId, DatOd, DatDo,
                                                               OpisCenGrup, TipRed)
            If NajdenID Then
                If DatOd <> txtXVaziOd.Value OrElse DatDo <> txtXVaziDo.Value OrElse
               OpisCenGrup.Trim.ToUpper <> txtXImeAkcCen.Text.Trim.ToUpper Then
                    Msg.Kazi("pod-ne-odg-grupen-cen")
                    Return False
                End If

                If (TipRed = "R" AndAlso optRedovenX.Checked = False) OrElse
                   (TipRed = "A" AndAlso optAkciskiX.Checked = False) Then
                    Msg.Kazi("id-ne-ist-tip-redakc")
                    Return False
                End If
            End If
        End If

        'PROVERKA ZA PREKLOP
        Dim WDatDen As Date = DatVre.DatumNaServerot(True)

        Dim IzlBr As Integer
        Dim IzlBrJ As Integer
        Dim VazenID As Integer
        Dim I As Integer
        Dim BrojNaStavki As Integer = acCeni.Length
        ' cGlavaDok is reused for each item, and Id_Za_Zatv is reset so no value from an earlier
        ' check survives.
        For I = 0 To BrojNaStavki - 1
            IzlBr = 0
            IzlBrJ = 0
            cGlavaDok.Sifra_Art = acCeni(I).Sifra_Art
            cGlavaDok.CenaProd = acCeni(I).AkcCena
            cGlavaDok.SmCenArtProdId = 0
            cGlavaDok.SifrA_Art_Orig = ""
            acCeni(I).Id_Za_Zatv = 0

            VazenID = 0
            If cGlavaDok.Sifra_Art <> "" AndAlso cGlavaDok.CenaProd <> 0 Then
                ' An item passes directly only when ImaPreklopuvanje returns True with IzlBr not
                ' positive. Otherwise a regular price with IzlBrJ = 1 may still pass if
                ' MozeDaSeZatvoriCenDat returns an id to close. That id is kept in the item so
                ' CistaObrab_X closes the old price in the same transaction.
                If BazaTenokSMCenArtProd.ImaPreklopuvanje(cGlavaDok, IzlBr, IzlBrJ) = True AndAlso IzlBr <= 0 Then
                Else
                    If IzlBr > 0 AndAlso IzlBrJ = 1 AndAlso cGlavaDok.TipRedAkc = "R" Then
                        BazaTenokSMCenArtProd.MozeDaSeZatvoriCenDat(cGlavaDok, IzlBr, VazenID)
                        acCeni(I).Id_Za_Zatv = VazenID
                    End If

                    ' Without an id to close, the whole save stops, and IzlBr is appended to the
                    ' message.
                    If VazenID <= 0 Then
                        Msg.Kazi("preklop-so-cenovnik", ". " & IzlBr.ToString)
                        Return False
                    End If
                End If
            End If
        Next I

        Return True
    End Function

    Private Sub txtXIdAkcCen_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtXIdAkcCen.Validated
        Dim dwID As Integer = Konv.TxtVoInt(txtXIdAkcCen.Text)
        If dwID > 0 Then
            Dim DatOd, DatDo As Date
            Dim OpisCenGrup As String
            Dim TipRed As String
            ' Entering an existing group id loads that group's description, type and validity into
            ' the form.
            If BazaTenokSMCenArtProd.NajdiGlavaPodatID(dwID, DatOd, DatDo, OpisCenGrup, TipRed) Then
                txtXImeAkcCen.Text = OpisCenGrup
                ' Setting an option runs its CheckedChanged handler, which resets the dates. The
                ' stored dates are therefore assigned afterwards so they are not overwritten.
                If TipRed = "R" Then
                    optRedovenX.Checked = True
                ElseIf TipRed = "A" Then
                    optAkciskiX.Checked = True
                End If
                Application.DoEvents()
                txtXVaziOd.Value = DatOd
                txtXVaziDo.Value = DatDo
            End If
        Else

        End If
    End Sub

    Private Sub optRedovenX_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optRedovenX.CheckedChanged
        If optRedovenX.Checked Then
            txtXVaziOd.Value = Date.Today
            ' Regular prices default to running from today until MaxDatCen(), while action prices
            ' default to a single day.
            txtXVaziDo.Value = MaxDatCen()
        End If
    End Sub

    Private Sub optAkciskiX_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optAkciskiX.CheckedChanged
        If optAkciskiX.Checked Then
            txtXVaziOd.Value = Date.Today
            txtXVaziDo.Value = Date.Today
        End If
    End Sub

    Private Sub MojTabCel_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MojTabCel.SelectedIndexChanged
        If MojTabCel.SelectedTab Is MojTabOsnoven Then

        ElseIf MojTabCel.SelectedTab Is MojTabPoed Then '================== POEDNOSTAVENO
            ' On the simplified tab, the article from txtWArt is copied only into an empty,
            ' editable txtArt and then selected.
            If txtArt.Enabled AndAlso txtArt.ReadOnly = False AndAlso txtArt.Text.Trim = "" Then
                txtArt.Text = txtWArt.Text
                Me.ActiveControl = txtArt
                txtArt.SelectAll()
            End If
        ElseIf MojTabCel.SelectedTab Is MojTabAkc Then '================== AKCISKI

        End If
    End Sub

    Private Sub ProveriPopolnetost(ByVal wSifArt As String)
        Dim IzlProdCena As String = ""
        Dim IzlVaziDo As Date
        ' The warning appears only when the lookup succeeds and returns "N", and it shows the date
        ' returned with it.
        If BazaTenokSMCenArtProd.PopolnetostSoCena(wSifArt, IzlProdCena, IzlVaziDo) = True AndAlso IzlProdCena = "N" Then
            Msg.Kazi("ima-datumi-bez-cena", "." & "(" & IzlVaziDo.ToShortDateString & ")")
        End If
    End Sub

    Private Sub Cisti_NNN()
        ' Leaves the supplier price list with only one blank row.
        With lstCenDob_NNN
            .PocniCrtanje()
            .BrisiLista()
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub

    Private Sub Napolni_NNN(ByVal wSifArt As String)
        With lstCenDob_NNN
            .PocniCrtanje()
            .BrisiLista()

            Dim sMsg As String = ""
            Dim nabGlaRedi() As BazaTenokSMCenArtNab.SMCenArtNabGlava
            If BazaTenokSMCenArtNab.PodigniCenGlava(wSifArt, nabGlaRedi, sMsg) AndAlso nabGlaRedi IsNot Nothing Then
                Dim PoslStav As Integer
                PoslStav = nabGlaRedi.Length - 1

                Dim I As Integer
                For I = 0 To PoslStav
                    ' Only headers still valid on bDenesNaServerot or later and marked active "D"
                    ' are shown.
                    If nabGlaRedi(I).Vazi_Do >= bDenesNaServerot AndAlso
                       nabGlaRedi(I).Aktiven = "D" Then
                        Dim SoloRed() As String

                        Dim Hd1 As String
                        ' Each hierarchy flag "N" becomes "F"; any other value, including an empty
                        ' one, becomes "D".
                        If nabGlaRedi(I).Dod_HierDob1 = "N" Then
                            Hd1 = "F"
                        Else
                            Hd1 = "D"
                        End If
                        Dim Hd2 As String
                        If nabGlaRedi(I).Dod_HierDob2 = "N" Then
                            Hd2 = "F"
                        Else
                            Hd2 = "D"
                        End If
                        Dim Hd3 As String
                        If nabGlaRedi(I).Dod_HierDob3 = "N" Then
                            Hd3 = "F"
                        Else
                            Hd3 = "D"
                        End If

                        ' The row has thirteen cells, and the eleventh is always 0.
                        SoloRed = {nabGlaRedi(I).SmCenArtNabId.ToString("0"), nabGlaRedi(I).Vazi_Od.ToShortDateString,
                                   nabGlaRedi(I).Vazi_Do.ToShortDateString, nabGlaRedi(I).CenaNab.ToString("0.00##"),
                                   nabGlaRedi(I).RabatProc1.ToString("0.##"), Hd1,
                                   nabGlaRedi(I).RabatProc2.ToString("0.##"), Hd2,
                                   nabGlaRedi(I).RabatProc3.ToString("0.##"), Hd3,
                                   0.ToString("0.##"), nabGlaRedi(I).TipRedAkc, nabGlaRedi(I).Aktiven}
                        lstCenDob_NNN.DodajRedica(SoloRed)
                    End If

                Next I
            End If

            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub

    Private Sub cmdIstorNabC_W_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdIstorNabC_W.Click
        Try
            If txtWArt.Text.Trim <> "" Then
                ' Opens the purchase price history for the article, with today as both dates.
                IzvDM5.PreglEffNabCeni("G", txtWArt.Text, True, Date.Today, Date.Today, "")
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    '=========== PODEDUVANJA ==============
    Private Sub cmdPoOrgEd_W_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPoOrgEd_W.Click
        Obezb_Org_W()

        Dim lArtik As BazaArtikl = New BazaArtikl
        Dim Gre As Greski
        Dim lGrMar As Integer
        With lArtik
            ' The margin group stays 0 when the article cannot be loaded.
            If .Podigni(txtWArt.Text.Trim, PodigniOpcii.Postoecki, Gre) Then
                lGrMar = lArtik.Grupa_Marza
            End If
        End With

        Dim NorrelorSmCenGr As New NorrelorSmCenGrOrg(txtWArt.Text.Trim, lblWImeArt.Text.Trim, Konv.TxtVoDec(lbltxtWTekNabCena.Text),
                                              Konv.TxtVoDec(lbltxtWProcOsn.Text), lGrMar,
                                              acSmCenArtPr_Org_W, "a-CenGrOrg")
        NorrelorSmCenGr.ShowDialog()

        ' Results are stored only when the dialog reports a choice. The items, article code, price
        ' id and bTekCenVerif are then set together, so they all refer to the same article.
        If NorrelorSmCenGr.Izbra Then
            acSmCenArtPr_Org_W = NorrelorSmCenGr.StavkiPopolneti

            bTekCen_SifArt_Org_W = txtWArt.Text.Trim
            bTekCenVerif = True
            bTekCen_ID_Org_W = Konv.TxtVoInt(lbltxtWIDCen.Text.Trim)
        End If
    End Sub

End Class
