' Keeps the per-article rows of lstCenGrOrgX consistent and saves them as one batch. The
' entry/exit handlers and the two bulk buttons recompute the fields zgolproc, novanabc, marza and
' cenar from each other. CistaObrab_X collects the rows, checks them against the group header and
' against overlapping existing records, and then writes them in one SqlTransaction. Field handlers
' come in _Vlez/_Izlez pairs: _Vlez stores the value on entry in a b-prefixed field, and _Izlez
' recomputes dependent fields only if that value changed. The rest refills the lstCenDob_NNN and
' lstCenDob_DDD grids and drives the _OTV header editor.
Imports System.Data.SqlClient

Partial Public Class ObrSMCenArtProdTab
    Inherits WTrgP.ObrOpst

    ''' <summary>
    ''' Returns True when nothing was entered, returns the confirmation answer in analysis mode
    ''' without writing anything, returns False when a check fails, and otherwise returns whether
    ''' the transaction committed.
    ''' </summary>
    Private Function CistaObrab_X() As Boolean
        Dim oGlavaDok As BazaTenokSMCenArtProd.SMCenArtProdGlava
        Dim oPrenosnaT As SqlTransaction
        Dim oUspesno As Boolean
        ' Starts empty so that a ProveriStavki_X that returns early still leaves a zero-length
        ' array and Length is safe to read.
        Dim acCeni() As AkcCeni = {}
        If Not ProveriStavki_X(acCeni) Then
            Return False
        End If
        Dim wBrStav As Integer = acCeni.Length
        If wBrStav <= 0 Then
            MsgBox("Nije unet nijedan artikl sa cenom")
            Return True
        End If
        ' In analysis mode the database is never touched; the answer to the yes/no prompt, which
        ' defaults to DaNe.Ne, becomes the return value.
        If optAnalizaX.Checked Then
            Dim wPovtori As Boolean
            wPovtori = False
            If Msg.Norrelor("analiza-samo-prodolzi", DaNe.Ne) Then
                wPovtori = True
            Else
                wPovtori = False
            End If
            Return wPovtori
        End If

        ' oGlavaDok is filled field by field without New, so it is a value type; ProverkiPredAz_X
        ' therefore gets a copy, and the per-row fields it overwrites do not leak back here.
        oGlavaDok.SMCenArtProdGrupenId = Konv.TxtVoInt(txtXIdAkcCen.Text)
        oGlavaDok.OpisCenArtProd = txtXImeAkcCen.Text
        oGlavaDok.SmCenArtProdId = 0
        oGlavaDok.Vazi_Od = txtXVaziOd.Value
        oGlavaDok.Vazi_Do = txtXVaziDo.Value
        ' Sifra_Art, CenaProd and SmCenArtProdId are placeholders here; the save loop overwrites
        ' them for each row.
        oGlavaDok.Sifra_Art = ""
        oGlavaDok.SmCenArtProd_Ime = ""
        ' TipRedAkc is "A" only when optAkciskiX is checked; any other state, including the
        ' analysis option, yields "R".
        If optAkciskiX.Checked Then
            oGlavaDok.TipRedAkc = "A"
        Else
            oGlavaDok.TipRedAkc = "R"
        End If
        oGlavaDok.Aktiven = "D"
        oGlavaDok.CenaProd = 0
        oGlavaDok.DatumNabC = Date.Today

        ' Besides validating, this call sets Id_Za_Zatv on each element of acCeni. Arrays are
        ' references, so the loop below sees those ids.
        If Not ProverkiPredAz_X(oGlavaDok, acCeni) Then
            Return False
        End If

        Dim wMsg As String = ""
        Try
            ' All closures and inserts for every row share this transaction, so one failure rolls
            ' back the whole batch.
            oPrenosnaT = cn.BeginTransaction()
            Dim i, wBrOre As Integer
            wBrOre = acCeni.Length
            For I = 0 To wBrOre - 1
                ' ProveriStavki_X has already filtered on the same two conditions, so this test
                ' repeats it and skips nothing in practice.
                If acCeni(I).Sifra_Art.Trim <> "" AndAlso acCeni(I).AkcCena > 0 Then
                    oGlavaDok.Sifra_Art = acCeni(I).Sifra_Art
                    oGlavaDok.CenaProd = acCeni(I).AkcCena
                    ' Reset for each row so that every saved row is sent with id 0 and does not
                    ' carry a value from the previous iteration.
                    oGlavaDok.SmCenArtProdId = 0

                    ' A positive Id_Za_Zatv means the validation found one existing regular record
                    ' that may be closed. Its end is set to the day before the new Vazi_Od, so the
                    ' old and new periods meet without overlapping.
                    If acCeni(I).Id_Za_Zatv > 0 Then
                        oUspesno = BazaTenokSMCenArtProd.ZatvoriCenDoDatum(acCeni(I).Id_Za_Zatv, _
                                    oGlavaDok.Sifra_Art, oGlavaDok.Vazi_Od.AddDays(-1), _
                                    oPrenosnaT, wMsg)
                        If Not oUspesno Then
                            Exit For
                        End If
                    End If

                    oUspesno = BazaTenokSMCenArtProd.ZacuvajCenGlava(oGlavaDok, oPrenosnaT, wMsg)
                    If Not oUspesno Then
                        Exit For
                    End If
                End If
            Next

            ' A failed close or save leaves oUspesno False and exits the loop. The rollback then
            ' discards the rows already written in this batch, and wMsg is shown only when the
            ' data layer filled it.
            If Not oUspesno Then
                oPrenosnaT.Rollback()
                If wMsg = "" Then
                Else
                    MsgBox(wMsg)
                End If
            Else
                oPrenosnaT.Commit()
            End If
        Catch ex As Exception
            ' On an exception the rollback has its own Try, so a failing rollback cannot hide the
            ' original error. Any data-layer message is shown first, then the exception text.
            oUspesno = False
            Try
                oPrenosnaT.Rollback()
            Catch ex1 As Exception
            End Try
            If wMsg = "" Then
            Else
                MsgBox(wMsg)
            End If
            MsgBox(ex.Message)
        End Try

        Return oUspesno
    End Function
    ''' <summary>
    ''' Resets the whole X tab: the grid, the article fields, both dates to today, the group id and
    ''' name, analysis mode, the lstSifPodgX lookup and the layout fields. Focus moves to the
    ''' article field only when requested.
    ''' </summary>
    Private Sub Odnovo_X(ByVal wDaliFocus As Boolean)
        ListaOdnovoX()
        txtSifArtTocenX.Text = ""
        lblImeArtTocenX.Text = ""
        txtXVaziOd.Value = Date.Today
        txtXVaziDo.Value = Date.Today
        txtXIdAkcCen.Text = ""
        txtXImeAkcCen.Text = ""
        ' Setting analysis mode last makes a later Save a dry run until the user picks another
        ' option.
        optAnalizaX.Checked = True
        lstSifPodgX.NajdiPrikazi("", "")
        txtSifra_LayOutX.Text = ""
        lblImeLayOutX.Text = ""

        If wDaliFocus Then
            Me.ActiveControl = txtSifArtTocenX
        End If
    End Sub


    ''' <summary>
    ''' Empties lstCenGrOrgX and leaves it with the single row that DodajRedica adds, drawn without
    ''' taking focus.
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

    Private Function txtZgolProcX_Vlez() As Boolean
        ' Stores the value on entry so that txtZgolProcX_Izlez can tell whether the user actually
        ' changed it.
        bBeseZgolProcX = Konv.TxtVoDec(txtZgolProcX.Text)
        Return True
    End Function
    Private Function txtZgolProcX_Izlez() As Boolean
        Dim wZgolProc As Decimal
        Dim wNovaNabC As Decimal

        ' With no article loaded the exit handler does nothing and always returns True, so leaving
        ' the field is never blocked.
        If txtSifArtX.Text.Trim = "" Then
        Else
            wZgolProc = Konv.TxtVoDec(txtZgolProcX.Text)

            If wZgolProc = bBeseZgolProcX Then
            Else
                ' The new purchase price is the current one raised by the percentage, then rounded
                ' to 3 decimals. Example: txtNabStX 80 and 12.5% give 90.000, shown as "90". After
                ' that the margin is refreshed from the new value.
                wNovaNabC = Konv.TxtVoDec(txtNabStX.Text) * (1 + (wZgolProc / 100))
                wNovaNabC = Math.Round(wNovaNabC, 3)
                txtNabRX.Text = wNovaNabC.ToString("0.###")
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
        Dim oNovaNabC, oTekNabC, wZgolProc As Decimal

        If txtSifArtX.Text.Trim = "" Then
        Else
            oNovaNabC = Konv.TxtVoDec(txtNabRX.Text)
            ' If the value is unchanged, the increase percent is not recomputed, so a manually
            ' typed percentage survives tabbing through this field.
            If oNovaNabC = bBeseNabRX Then
            Else
                oTekNabC = Konv.TxtVoDec(txtNabStX.Text)
                oNovaNabC = Konv.TxtVoDec(txtNabRX.Text)
                ' The increase percent is derived backwards from the two purchase prices and shown
                ' with 2 decimals, and then the margin is refreshed.
                PresmZgolNabCX(oTekNabC, oNovaNabC, wZgolProc)
                txtZgolProcX.Text = wZgolProc.ToString("0.00")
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
        Dim wSpecMarza As Decimal
        Dim wNabC, wOsnov, wProdC As Decimal

        If txtSifArtX.Text.Trim = "" Then
        Else
            wSpecMarza = Konv.TxtVoDec(txtMarzaX.Text)
            ' A changed margin drives the selling price: cenar is rebuilt from the txtNabRX
            ' purchase price and the txtProcOsnX percentage, so txtCenaRX is overwritten.
            If wSpecMarza = bBeseMarzaX Then
            Else
                wNabC = Konv.TxtVoDec(txtNabRX.Text)
                wOsnov = Konv.TxtVoDec(txtProcOsnX.Text)
                wProdC = PresmProdCena_SpecMarza(wNabC, wSpecMarza, wOsnov)
                txtCenaRX.Text = wProdC.ToString("0.##")
            End If
        End If

        Return True
    End Function

    Private Function txtCenaRX_Vlez() As Boolean
        bBeseCenaRX = Konv.TxtVoDec(txtCenaRX.Text)
        Return True
    End Function

    Private Function txtCenaRX_Izlez() As Boolean
        Dim oProdC As Decimal

        If txtSifArtX.Text.Trim = "" Then
        Else
            oProdC = Konv.TxtVoDec(txtCenaRX.Text)
            ' A changed selling price only updates the margin; the purchase price and the increase
            ' percent stay as they are.
            If oProdC = bBeseCenaRX Then
            Else
                PresmPrikaziNovaProdMarzaX()
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Percentage change from the current to the new price. Example: 80 to 100 gives
    ''' ((100/80)-1)*100 = 25. A non-positive current price yields 0 to avoid dividing by zero.
    ''' </summary>
    Private Shared Sub PresmZgolNabCX(ByVal wTekNabCena As Decimal, _
                 ByVal wNovaNabCena As Decimal, ByRef wZgolProc As Decimal)
        If wTekNabCena <= 0 Then
            wZgolProc = 0
        Else
            wZgolProc = ((wNovaNabCena / wTekNabCena) - 1) * 100
        End If
    End Sub

    ''' <summary>
    ''' Reads the new purchase price, the selling price and the percentage from the text boxes and
    ''' writes the margin back, formatted to 2 decimals. The computation itself is done in
    ''' PresmProcenti_X.
    ''' </summary>
    Private Sub PresmPrikaziNovaProdMarzaX()
        Dim wNovNabC, wOsnov, wProdC, wSpecMarza As Decimal
        Dim oArtPodat As UnvSM.SMArtPodat

        wNovNabC = Konv.TxtVoDec(txtNabRX.Text)
        wProdC = Konv.TxtVoDec(txtCenaRX.Text)
        wOsnov = Konv.TxtVoDec(txtProcOsnX.Text)
        ' oArtPodat is a value type used without New; only these three fields are set before the
        ' call, and the rest keep their defaults.
        With oArtPodat
            .ProdCenaBruto = wProdC
            .ProcOsn = wOsnov
            .NabCenaNeto = wNovNabC
        End With
        PresmProcenti_X(oArtPodat, wSpecMarza)
        txtMarzaX.Text = wSpecMarza.ToString("0.00")
    End Sub

    Private Sub cmdSetZgolX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSetZgolX.Click
        CistoSetZgol_SiteX()
    End Sub

    Private Sub cmdSetMarza_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSetMarzaX.Click
        CistoSetMarza_SiteX()
    End Sub

    ''' <summary>
    ''' Applies one increase percentage to every grid row. For each row it writes zgolproc, then
    ''' novanabc derived from teknabc, then marza recomputed against the unchanged cenar.
    ''' </summary>
    Private Sub CistoSetZgol_SiteX()
        Dim wSetZgol, wTekNabCX As Decimal
        Dim wZgolProc, wNovaNabCX, wCenaRX, wMarzaX, wProcOsnX As Decimal
        Dim I, wBrStavki As Integer
        Dim wSifArtX As String
        wSetZgol = Konv.TxtVoDec(txtSetZgolX.Text)
        ' Values below -100 are ignored because they would make the new purchase price negative;
        ' exactly -100 is accepted and gives 0.
        If wSetZgol < -100 Then
            Exit Sub
        End If
        wBrStavki = lstCenGrOrgX.BrojNaRedici
        ' Pole and Stavi use 1-based row numbers, so the loop runs from 1 to BrojNaRedici
        ' inclusive.
        For I = 1 To wBrStavki
            With lstCenGrOrgX
                wSifArtX = Konv.ObjVoStr(.Pole("art", I)).Trim
                wTekNabCX = Konv.ObjVoDec(.Pole("teknabc", I))
                wCenaRX = Konv.ObjVoDec(.Pole("cenar", I))
                wProcOsnX = Konv.ObjVoDec(.Pole("procosn", I))
            End With

            ' Rows with no article, or with a current purchase price of zero or less, are left
            ' untouched. This includes the empty row that the grid keeps at the end.
            If wSifArtX = "" OrElse wTekNabCX <= 0 Then
                Continue For
            End If
            wZgolProc = wSetZgol
            lstCenGrOrgX.Stavi("zgolproc", I, wZgolProc.ToString("0.00"))

            wNovaNabCX = Math.Round(wTekNabCX * (1 + (wZgolProc / 100)), 3)
            lstCenGrOrgX.Stavi("novanabc", I, wNovaNabCX.ToString("0.###"))

            wMarzaX = PresmProdMarzaX(wNovaNabCX, wCenaRX, wProcOsnX)
            lstCenGrOrgX.Stavi("marza", I, wMarzaX.ToString("0.00"))
        Next

        ' The Stavi calls only write cell values; OsveziOdLista runs once after the loop so the
        ' grid is refreshed a single time.
        lstCenGrOrgX.OsveziOdLista()
    End Sub

    ''' <summary>
    ''' Applies one margin to every row and derives cenar from it. The base is novanabc, not
    ''' teknabc, so it builds on whatever CistoSetZgol_SiteX or manual edits put there.
    ''' </summary>
    Private Sub CistoSetMarza_SiteX()
        Dim wSpecMarza, wNabCX, wCenaRX, wProcOsnX As Decimal
        Dim I, wBrStavki As Integer
        Dim wSifArtX As String

        wSpecMarza = Konv.TxtVoDec(txtSetMarzaX.Text)
        ' The same lower bound as the bulk increase: a margin below -100 is ignored.
        If wSpecMarza < -100 Then
            Exit Sub
        End If
        wBrStavki = lstCenGrOrgX.BrojNaRedici
        For I = 1 To wBrStavki
            With lstCenGrOrgX
                wSifArtX = Konv.ObjVoStr(.Pole("art", I)).Trim
                wNabCX = Konv.ObjVoDec(.Pole("novanabc", I))
                wProcOsnX = Konv.ObjVoDec(.Pole("procosn", I))
            End With

            ' Rows with no article or with a non-positive novanabc are skipped, so they keep their
            ' current cenar and marza.
            If wSifArtX = "" OrElse wNabCX <= 0 Then
                Continue For
            End If
            lstCenGrOrgX.Stavi("marza", I, wSpecMarza.ToString("0.00"))
            wCenaRX = PresmProdCena_SpecMarza(wNabCX, wSpecMarza, wProcOsnX)
            lstCenGrOrgX.Stavi("cenar", I, wCenaRX.ToString("0.##"))
        Next

        lstCenGrOrgX.OsveziOdLista()
    End Sub

    ''' <summary>
    ''' Solves for the selling price that yields the given margin on top of the percentage. Example:
    ''' purchase 100, margin 20, percentage 18: 1/1.18 - 0.20 = 0.64746, and 100/0.64746 = 154.45,
    ''' which rounds to 154. Math.Round with no mode rounds to even at .5. If the divisor is zero,
    ''' for example percentage 0 with margin 100, the exception is swallowed and 0 is returned.
    ''' </summary>
    Private Shared Function PresmProdCena_SpecMarza(ByVal wNabCena As Decimal, _
                    ByVal wMarzaProc As Decimal, ByVal wProcOsn As Decimal) As Decimal
        Dim wCenaSoDDV As Decimal = 0
        Try
            wCenaSoDDV = Math.Round((wNabCena / ((1 / (1 + (wProcOsn / 100))) - _
                                (wMarzaProc / 100))), 0)
        Catch ex As Exception
        End Try

        Return wCenaSoDDV
    End Function

    ''' <summary>
    ''' The reverse of PresmProdCena_SpecMarza for a single grid row: it packs the three values and
    ''' returns the margin that PresmProcenti_X produces.
    ''' </summary>
    Private Shared Function PresmProdMarzaX(ByVal wNab As Decimal, ByVal wProd As Decimal, _
                                        ByVal wProcOsn As Decimal) As Decimal
        Dim oRez As Decimal
        Dim oArtPodat As UnvSM.SMArtPodat

        With oArtPodat
            .ProdCenaBruto = wProd
            .ProcOsn = wProcOsn
            .NabCenaNeto = wNab
        End With

        PresmProcenti_X(oArtPodat, oRez)

        Return oRez
    End Function
    ''' <summary>
    ''' Unpacks the structure and forwards to PresmProdMarza in the order purchase, selling,
    ''' percentage, which callers must keep.
    ''' </summary>
    Private Shared Sub PresmProcenti_X(ByVal cArtPodat As UnvSM.SMArtPodat, ByRef wMarza As Decimal)
        PresmProdMarza(cArtPodat.NabCenaNeto, cArtPodat.ProdCenaBruto, cArtPodat.ProcOsn, wMarza)
    End Sub

    ''' <summary>
    ''' Copies every grid row that has both an article and a positive cenar into acCeni, in grid
    ''' order and without gaps. Rows that fail either test are dropped without notice, and the
    ''' function always returns True.
    ''' </summary>
    Private Function ProveriStavki_X(ByRef acCeni() As AkcCeni) As Boolean
        Dim wBrStav As Integer
        Dim wCenaProd As Decimal
        Dim oSifArt As String
        Dim i, j As Integer

        acCeni = {}

        wBrStav = lstCenGrOrgX.BrojNaRedici
        If wBrStav <= 0 Then
            Return True
        End If

        ' Sized for the worst case and then trimmed. If no row qualifies, j stays -1 and ReDim
        ' Preserve to -1 leaves a zero-length array, which the caller treats as "nothing entered".
        ReDim acCeni(wBrStav)

        j = -1
        For i = 0 To wBrStav - 1
            ' Grid rows are 1-based, hence i + 1. Id_Za_Zatv is not set here, so it stays 0 until
            ' ProverkiPredAz_X fills it.
            oSifArt = lstCenGrOrgX.Pole("art", i + 1).Trim
            wCenaProd = Konv.TxtVoDec(lstCenGrOrgX.Pole("cenar", i + 1))
            If Not oSifArt = "" AndAlso wCenaProd > 0 Then
                j += 1
                acCeni(j).Sifra_Art = oSifArt
                acCeni(j).AkcCena = wCenaProd
            End If
        Next

        ReDim Preserve acCeni(j)

        Return True
    End Function

    ''' <summary>
    ''' Checks run in order: a valid date range, a group id required for type "A", an existing group
    ''' header matching the form, then a per-article overlap test. The first failure shows a message
    ''' and returns False.
    ''' </summary>
    Private Function ProverkiPredAz_X(ByVal cGlavaDok As BazaTenokSMCenArtProd.SMCenArtProdGlava, _
                            ByRef acCeni() As AkcCeni) As Boolean
        Dim wZap, i, wBrOre As Integer
        Dim wDatDen As Date

        Dim oImeW As String
        If cGlavaDok.Vazi_Do < cGlavaDok.Vazi_Od Then
            Msg.Kazi("vaznost-od-do-opseg")
            Return False
        End If
        If cGlavaDok.TipRedAkc = "A" AndAlso cGlavaDok.SMCenArtProdGrupenId <= 0 Then
            Msg.Kazi("akc-cen-mora-id")
            Return False
        End If

        ' When the group id is found, its stored dates, its name (compared trimmed and
        ' case-insensitively) and its type must all match the form. If the lookup returns False,
        ' no header check is made.
        If cGlavaDok.SMCenArtProdGrupenId > 0 Then
            Dim oDatOd, oDatDo As Date
            Dim oTipRedAkc As String
            If BazaTenokSMCenArtProd.NajdiGlavaPodatID(cGlavaDok.SMCenArtProdGrupenId, oDatOd, oDatDo, _
                                oImeW, oTipRedAkc) Then
                If oDatOd <> txtXVaziOd.Value OrElse oDatDo <> txtXVaziDo.Value OrElse oImeW.Trim.ToUpper <> _
                             txtXImeAkcCen.Text.Trim.ToUpper Then
                    Msg.Kazi("pod-ne-odg-grupen-cen")
                    Return False
                End If

                If (oTipRedAkc = "R" AndAlso Not optRedovenX.Checked) OrElse _
                    (oTipRedAkc = "A" AndAlso Not optAkciskiX.Checked) Then
                    Msg.Kazi("id-ne-ist-tip-redakc")
                    Return False
                End If

            End If
        End If

        wDatDen = DatVre.DatumNaServerot(True)
        wBrOre = acCeni.Length
        For i = 0 To wBrOre - 1
            Dim wBrPov, wDrugicenPoc As Integer
            wBrPov = 0
            wDrugicenPoc = 0

            ' The copy of the header is reused as the query record for each article, so every
            ' field that ImaPreklopuvanje might read is reset for each row.
            cGlavaDok.Sifra_Art = acCeni(i).Sifra_Art
            cGlavaDok.CenaProd = acCeni(i).AkcCena
            cGlavaDok.SmCenArtProdId = 0
            cGlavaDok.SifrA_Art_Orig = ""
            ' Cleared first so that a row that needs no closing keeps 0, and the save loop then
            ' skips the close call for it.
            acCeni(i).Id_Za_Zatv = 0

            wZap = 0
            If cGlavaDok.Sifra_Art <> "" AndAlso cGlavaDok.CenaProd <> 0 Then
                ' The conflict branch is entered when ImaPreklopuvanje returns False or reports
                ' wBrPov > 0. It can be resolved only for a regular ("R") record where
                ' wDrugicenPoc is exactly 1; MozeDaSeZatvoriCenDat must then supply a positive id,
                ' which the save step closes.
                If Not BazaTenokSMCenArtProd.ImaPreklopuvanje(cGlavaDok, wBrPov, wDrugicenPoc) OrElse wBrPov > 0 Then
                    If wBrPov > 0 AndAlso wDrugicenPoc = 1 AndAlso cGlavaDok.TipRedAkc = "R" Then
                        BazaTenokSMCenArtProd.MozeDaSeZatvoriCenDat(cGlavaDok, wBrPov, wZap)
                        acCeni(i).Id_Za_Zatv = wZap
                    End If
                    ' Any other overlap, or a closing id of 0 or less, stops validation with a
                    ' message that includes wBrPov.
                    If wZap <= 0 Then
                        Msg.Kazi("preklop-so-cenovnik", ". " + wBrPov.ToString)
                        Return False
                    End If
                End If
            End If
        Next

        Return True
    End Function
    ''' <summary>
    ''' Loads a group header by id and copies its name, type and dates onto the form. Ids of 0 or
    ''' less, and ids that are not found, leave the form unchanged.
    ''' </summary>
    Private Sub txtXIdAkcCen_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtXIdAkcCen.Validated
        Dim wId As Integer
        Dim wDatO, wDatD As Date
        Dim wImeW, wEvOznTip As String

        wId = Konv.TxtVoInt(txtXIdAkcCen.Text)
        If wId <= 0 Then
            Exit Sub
        End If
        If Not BazaTenokSMCenArtProd.NajdiGlavaPodatID(wId, wDatO, wDatD, wImeW, wEvOznTip) Then
            Exit Sub
        End If
        txtXImeAkcCen.Text = wImeW
        ' Checking an option raises its CheckedChanged handler, which resets both dates. The
        ' stored dates are therefore assigned only afterwards, or they would be overwritten. A
        ' type other than "R" or "A" leaves the options as they are.
        If wEvOznTip = "R" Then
            optRedovenX.Checked = True
        ElseIf wEvOznTip = "A" Then
            optAkciskiX.Checked = True
        End If
        Windows.Forms.Application.DoEvents()
        txtXVaziOd.Value = wDatO
        txtXVaziDo.Value = wDatD
    End Sub

    ''' <summary>
    ''' Choosing regular sets the range from today to MaxDatCen(); choosing the other type, below,
    ''' sets both ends to today.
    ''' </summary>
    Private Sub optRedovenX_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optRedovenX.CheckedChanged
        If optRedovenX.Checked Then
            txtXVaziOd.Value = Date.Today
            txtXVaziDo.Value = MaxDatCen()
        End If
    End Sub

    Private Sub optAkciskiX_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optAkciskiX.CheckedChanged
        If optAkciskiX.Checked Then
            txtXVaziOd.Value = Date.Today
            txtXVaziDo.Value = Date.Today
        End If
    End Sub

    ''' <summary>
    ''' Only MojTabPoed has behaviour: on entry it copies txtWArt into txtArt, but only when txtArt
    ''' is editable and still empty, so text typed earlier is not overwritten.
    ''' </summary>
    Private Sub MojTabCel_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MojTabCel.SelectedIndexChanged
        If MojTabCel.SelectedTab Is MojTabOsnoven Then
        ElseIf MojTabCel.SelectedTab Is MojTabPoed Then
            If txtArt.Enabled AndAlso Not txtArt.ReadOnly AndAlso txtArt.Text.Trim = "" Then
                txtArt.Text = txtWArt.Text
                Me.ActiveControl = txtArt
                txtArt.SelectAll()
            End If
        ElseIf MojTabCel.SelectedTab Is MojTabAkc Then
        Else
        End If
    End Sub


    ''' <summary>
    ''' Warns when PopolnetostSoCena reports wSoCena = "N", and shows the returned date in the
    ''' message. A False return from the lookup shows nothing.
    ''' </summary>
    Private Sub ProveriPopolnetost(ByVal wSifArt As String)
        Dim wSoCena As String = ""
        Dim wNajNeposDat As Date
        If Not BazaTenokSMCenArtProd.PopolnetostSoCena(wSifArt, wSoCena, wNajNeposDat) Then
            Exit Sub
        End If
        If wSoCena = "N" Then
            Msg.Kazi("ima-datumi-bez-cena", ".(" + wNajNeposDat.ToShortDateString + ")")
        End If
    End Sub


    ''' <summary>
    ''' Same reset pattern as ListaOdnovoX, applied to lstCenDob_NNN.
    ''' </summary>
    Private Sub Cisti_NNN()
        With lstCenDob_NNN
            .PocniCrtanje()
            .BrisiLista()
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub
    ''' <summary>
    ''' Rebuilds lstCenDob_NNN from the PodigniCenGlava records. Only records with Aktiven = "D"
    ''' whose Vazi_Do is not before bDenesNaServerot are listed, and an empty row is always added
    ''' last.
    ''' </summary>
    Private Sub Napolni_NNN(ByVal wSifArt As String)
        Dim wBrStav As Integer
        Dim wArrSMCenArtNabGl() As BazaTenokSMCenArtNab.SMCenArtNabGlava
        Dim oRedica() As String
        Dim wBrGr As Decimal
        Dim wRabKomercStavka1 As String
        Dim wRabKomercStavka2 As String
        Dim wRabKomercStavka3 As String
        Dim wReasonOdb As Boolean
        Dim wNavLog As String
        Dim i, k As Integer

        With lstCenDob_NNN
            .PocniCrtanje()
            .BrisiLista()
            wNavLog = ""
            wReasonOdb = False
            If BazaTenokSMCenArtNab.PodigniCenGlava(wSifArt, wArrSMCenArtNabGl, wNavLog) Then
                If Not wArrSMCenArtNabGl Is Nothing Then
                    wBrStav = wArrSMCenArtNabGl.Length - 1
                    For k = 0 To wBrStav
                        i = k
                        If wArrSMCenArtNabGl(i).Vazi_Do >= bDenesNaServerot AndAlso _
                                           wArrSMCenArtNabGl(i).Aktiven = "D" Then
                            ' Each Dod_HierDob flag is shown as "F" when it is "N" and as "D" for
                            ' any other value, including an empty one.
                            If wArrSMCenArtNabGl(i).Dod_HierDob1 = "N" Then
                                wRabKomercStavka1 = "F"
                            Else
                                wRabKomercStavka1 = "D"
                            End If
                            If wArrSMCenArtNabGl(i).Dod_HierDob2 = "N" Then
                                wRabKomercStavka2 = "F"
                            Else
                                wRabKomercStavka2 = "D"
                            End If
                            If wArrSMCenArtNabGl(i).Dod_HierDob3 = "N" Then
                                wRabKomercStavka3 = "F"
                            Else
                                wRabKomercStavka3 = "D"
                            End If
                            ' ReDim(12) gives 13 cells, and their order must match the column
                            ' layout of lstCenDob_NNN.
                            ReDim oRedica(12)
                            oRedica(0) = wArrSMCenArtNabGl(i).SmCenArtNabId.ToString("0")
                            oRedica(1) = wArrSMCenArtNabGl(i).Vazi_Od.ToShortDateString
                            oRedica(2) = wArrSMCenArtNabGl(i).Vazi_Do.ToShortDateString
                            oRedica(3) = wArrSMCenArtNabGl(i).CenaNab.ToString("0.00##")
                            oRedica(4) = wArrSMCenArtNabGl(i).RabatProc1.ToString("0.##")
                            oRedica(5) = wRabKomercStavka1
                            oRedica(6) = wArrSMCenArtNabGl(i).RabatProc2.ToString("0.##")
                            oRedica(7) = wRabKomercStavka2
                            oRedica(8) = wArrSMCenArtNabGl(i).RabatProc3.ToString("0.##")
                            oRedica(9) = wRabKomercStavka3
                            oRedica(10) = wBrGr.ToString("0.##")
                            oRedica(11) = wArrSMCenArtNabGl(i).TipRedAkc
                            oRedica(12) = wArrSMCenArtNabGl(i).Aktiven
                            lstCenDob_NNN.DodajRedica(oRedica)
                        End If
                    Next
                End If
            End If

            ' Runs even if the load fails or returns Nothing, so the grid always ends up with at
            ' least the trailing empty row.
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub
    ''' <summary>
    ''' Opens the PreglEffNabCeni view for the article in txtWArt, with today as both dates. Blank
    ''' articles are ignored, and any exception is shown in a message box instead of escaping the
    ''' click handler.
    ''' </summary>
    Private Sub cmdIstorNabC_W_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdIstorNabC_W.Click
        Try
            If txtWArt.Text.Trim = "" Then
            Else
                IzvDM5.PreglEffNabCeni("G", txtWArt.Text, True, Date.Today, Date.Today, "")
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Same as the handler above, but for txtArt on the other tab.
    ''' </summary>
    Private Sub cmdIstorNabC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdIstorNabC.Click
        Try
            If txtArt.Text.Trim = "" Then
            Else
                IzvDM5.PreglEffNabCeni("G", txtArt.Text, True, Date.Today, Date.Today, "")
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Same reset pattern, applied to lstCenDob_DDD.
    ''' </summary>
    Private Sub Cisti_DDD()
        With lstCenDob_DDD
            .PocniCrtanje()
            .BrisiLista()
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub
    ''' <summary>
    ''' Rebuilds lstCenDob_DDD from PodigniAktUslStavki, using the same Aktiven = "D" and Vazi_Do
    ''' filter as Napolni_NNN. Each row has 10 cells in fixed column order.
    ''' </summary>
    Private Sub Napolni_DDD(ByVal wSifArt As String)
        Dim wBrStav As Integer
        Dim wArrSMCenDobAkt() As BazaTenokSMCenDob.SMCenDobAktSta
        Dim oRedica() As String
        Dim wReasonOdb As Boolean
        Dim wNavLog As String
        Dim i, k As Integer

        With lstCenDob_DDD
            .PocniCrtanje()
            .BrisiLista()
            wNavLog = ""
            wReasonOdb = False
            If BazaTenokSMCenDob.PodigniAktUslStavki(wSifArt, wArrSMCenDobAkt, wNavLog) Then
                If Not wArrSMCenDobAkt Is Nothing Then
                    wBrStav = wArrSMCenDobAkt.Length - 1
                    For k = 0 To wBrStav
                        i = k
                        If wArrSMCenDobAkt(i).Vazi_Do >= bDenesNaServerot AndAlso _
                                           wArrSMCenDobAkt(i).Aktiven = "D" Then
                            ReDim oRedica(9)
                            oRedica(0) = wArrSMCenDobAkt(i).SmCenDobId.ToString("0")
                            oRedica(1) = wArrSMCenDobAkt(i).Vazi_Od.ToShortDateString
                            oRedica(2) = wArrSMCenDobAkt(i).Vazi_Do.ToShortDateString
                            oRedica(3) = wArrSMCenDobAkt(i).Broj_PresmGrupa.ToString("0")
                            oRedica(4) = wArrSMCenDobAkt(i).RabatProc1.ToString("0.##")
                            oRedica(5) = wArrSMCenDobAkt(i).Kaskadno
                            oRedica(6) = wArrSMCenDobAkt(i).RabatProc2.ToString("0.##")
                            oRedica(7) = wArrSMCenDobAkt(i).RabatProc3.ToString("0.##")
                            oRedica(8) = wArrSMCenDobAkt(i).TipRedAkc
                            oRedica(9) = wArrSMCenDobAkt(i).Aktiven
                            lstCenDob_DDD.DodajRedica(oRedica)
                        End If
                    Next
                End If
            End If

            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub

    ''' <summary>
    ''' Clamps the start date so that it can never be earlier than bDenesNaServerot; the end date
    ''' below gets the same clamp.
    ''' </summary>
    Private Sub txtVaziOd_OTV_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtVaziOd_OTV.Validated
        If txtVaziOd_OTV.Value < bDenesNaServerot Then
            txtVaziOd_OTV.Value = bDenesNaServerot
        End If
    End Sub

    Private Sub txtVaziDo_OTV_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtVaziDo_OTV.Validated
        If txtVaziDo_OTV.Value < bDenesNaServerot Then
            txtVaziDo_OTV.Value = bDenesNaServerot
        End If
    End Sub

    ''' <summary>
    ''' Order matters: fields are cleared before the mode is set to Nov so the label shows the new
    ''' mode, Polinja_Pri_Nov_OTV then adjusts the fields, and finally the header is unlocked for
    ''' typing.
    ''' </summary>
    Private Sub VleziVoModVnes_OTV()
        Iscisti_OTV()
        bTekOperac_OTV = TekOperac.Nov
        SetDaliMozeEditOperac_OTV()
        Polinja_Pri_Nov_OTV()
        txtImeAkcCen_OTV.Focus()
        txtImeAkcCen_OTV.SelectAll()
        PostaviReadOnly_OTV(False)
    End Sub
    ''' <summary>
    ''' Toggles whether the name and both dates can be edited, switches the group background between
    ''' BojaPozadina() and BojaEdit, and recolours the labels inside the group to match.
    ''' </summary>
    Private Sub PostaviReadOnly_OTV(ByVal wReadOnly As Boolean)
        With Me
            .txtImeAkcCen_OTV.ReadOnly = wReadOnly
            .txtVaziOd_OTV.Enabled = Not wReadOnly
            .txtVaziDo_OTV.Enabled = Not wReadOnly
            If wReadOnly Then
                Me.grboxTek_OTV.BackColor = BojaPozadina()
            Else
                Me.grboxTek_OTV.BackColor = Me.BojaEdit
            End If
            GeneralnoOboiLbl(Me.grboxTek_OTV, Me.grboxTek_OTV.BackColor)
        End With
    End Sub
    ''' <summary>
    ''' Clears the id label and the name, sets both dates to today and re-enables them; the
    ''' read-only state and the colours are left alone.
    ''' </summary>
    Private Sub Iscisti_OTV()
        With Me
            .lbltxtIdAkcCen_OTV.Text = ""
            .txtImeAkcCen_OTV.Text = ""
            .txtVaziOd_OTV.Value = Date.Today
            .txtVaziDo_OTV.Value = Date.Today
            .txtVaziOd_OTV.Enabled = True
            .txtVaziDo_OTV.Enabled = True
        End With
    End Sub

    ''' <summary>
    ''' Shows the current mode as a resource string; any mode other than Izmena or Nov shows an
    ''' empty label.
    ''' </summary>
    Private Sub SetDaliMozeEditOperac_OTV()
        If bTekOperac_OTV = TekOperac.Izmena Then
            lblTekOperac_OTV.Text = resTek.GetStrRob("akc-odbaza")
        ElseIf bTekOperac_OTV = TekOperac.Nov Then
            lblTekOperac_OTV.Text = resTek.GetStrRob("akc-nov")
        Else
            lblTekOperac_OTV.Text = ""
        End If
    End Sub

    Private Sub cmdNovAkcCen_OTV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNovAkcCen_OTV.Click
        PrasajSrediPotvrda_OTV()
        VleziVoModVnes_OTV()
    End Sub

    ''' <summary>
    ''' Lists the headers returned for type "A" in a selection dialog and loads the chosen one.
    ''' OdbranCenId is read before Dispose. An empty list, a cancelled choice or a failed load falls
    ''' through to the id check below.
    ''' </summary>
    Private Sub cmdEditAkcCen_OTV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEditAkcCen_OTV.Click
        PrasajSrediPotvrda_OTV()
        Dim wArrbSmCenProdGrupen As BazaTenokSmCenProdGrupen.SMCenProdGrupen
        Dim dsPodatoci As New DataSet
        Dim oiMaDataPodatoci As Boolean = False
        Dim oSQL As String
        If BazaTenokSmCenProdGrupen.PodigniIdniCenProdGrupen("A", dsPodatoci, oSQL) Then
            If dsPodatoci.Tables(0).Rows.Count < 1 Then
                Msg.Kazi("nema-akciski-cenovnici")
            Else
                Dim frmCenovnik As New frmSelektAkcCen(dsPodatoci.Tables(0))
                frmCenovnik.ShowDialog()
                Dim woIdNa_Cen As String = frmCenovnik.OdbranCenId
                frmCenovnik.Dispose()
                Dim woId_Cen As Integer = Konv.ObjVoInt(woIdNa_Cen)
                If woId_Cen <= 0 Then
                Else
                    If Not BazaTenokSmCenProdGrupen.PodigniCenProdGrupenGlava(woId_Cen, wArrbSmCenProdGrupen, oSQL) Then

                    Else
                        PostaviReadOnly_OTV(False)
                        Napolni_OTV(wArrbSmCenProdGrupen)
                        oiMaDataPodatoci = True
                    End If
                End If
            End If
        End If
        ' Edit mode depends on the id label text rather than on the load result; if the label
        ' holds no positive id, the editor is reset and the mode stays unchanged.
        If Konv.TxtVoInt(lbltxtIdAkcCen_OTV.Text) <= 0 Then
            Odnovo_OTV(True)
            Exit Sub
        End If
        txtImeAkcCen_OTV.Focus()
        bTekOperac_OTV = TekOperac.Izmena
        SetDaliMozeEditOperac_OTV()

    End Sub
End Class
