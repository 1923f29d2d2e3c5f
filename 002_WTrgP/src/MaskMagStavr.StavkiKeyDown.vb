' Runs the stock-document entry form's keyboard shortcuts and the helpers behind them. These open
' stock cards and stock views, move focus between the header and the item grid, expand the
' free-text box, print labels and read scales. When the quantity field is left, packages are
' recalculated and a lot chooser may open; the WHM chooser fills the lot, status, location, expiry
' and SSCC fields. Lot entry proposes a lot number, recipient validation checks privileges, and
' cmdPrevz merges items from a recent receipt into the grid. The methods share form state such as
' bGridAktiven, SlobTekstRasiren, bTekFaktor and MojDokr.
Partial Public Class MaskMagStavr
    Inherits MaskOpst

    ''' <summary>
    ''' Bound to the form's own KeyDown, not the grid's. Every matched key sets e.Handled. Branch
    ''' order matters: Alt+F7 is tested before plain F7 because the plain F7 test ignores Alt, while
    ''' F5, F9, F10 and F11 fire with or without Alt.
    ''' </summary>
    Private Sub lstStavki_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Alt+F4 matches no branch here, so it is left unhandled.
        If e.KeyCode = Keys.F4 And e.Alt = False Then
            If bGridAktiven Then
                ' The stock card opens only while the item grid has focus, using the current org
                ' unit and article code.
                PrikKartica(txtSifOETros.Text.Trim, txtSifArt.Text.Trim)
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.F7 And e.Alt = True Then
            PrikZaliha(Nothing, Nothing)
            e.Handled = True
        ElseIf e.KeyCode = Keys.F7 Then
            If bGridAktiven Then
                PrikSiteOeZaliha(txtSifArt.Text.Trim, txtImeArt.Text.Trim)
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.F6 And e.Alt = False Then
            ' True swaps focus: from the grid to the header date, or from the header to the
            ' article code.
            ToggleDefKontrola(True)
            e.Handled = True
        ElseIf e.KeyCode = Keys.T And e.Alt = True Then
            ' When the box is expanded, ToggleDefKontrola(False) sends focus back to the current
            ' area, and SlobTekst's Leave shrinks it. Otherwise focusing SlobTekst makes its Enter
            ' expand it.
            If SlobTekstRasiren = True Then
                ToggleDefKontrola(False)
            Else
                OdiVoSlobTekst(Nothing, Nothing)
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.F5 Then
            ' The checkbox chooses between printing an identification card and printing a label.
            If chIdentifKart.Checked = True Then
                PecatiIdentifKart()
            Else
                PecatiOdmaEtiketa()
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.F9 Then
            PecatiOdmaEtiketaF9()
            e.Handled = True
        ElseIf e.KeyCode = Keys.F10 Then
            ProbajCitajOdVaga1()
            e.Handled = True
        ElseIf e.KeyCode = Keys.F11 Then
            ProbajCitajOdVaga2()
            e.Handled = True
        End If

    End Sub


    Private Sub PrikKartica(ByVal OeSega As String, ByVal ArtSega As String)
        ' Nothing opens when Izbor.Opcii returns False for this org unit.
        If Izbor.Opcii("KartArt", "OrgEd", OeSega, "OrgEd", 3) = False Then
            Exit Sub
        End If
        Dim wiskaz As String
        ' Display mode is "G" when TekParam.EkranDef is "D", and "E" otherwise.
        If TekParam.EkranDef = "D" Then
            wiskaz = "G"
        Else
            wiskaz = "E"
        End If
        IzvMater.KarticaArt(wiskaz, OeSega, ArtSega, "", "", "", RastiOpagja.Opagjacki, "", DaNe.Ne, "", DaNe.Ne)
    End Sub

    Private Sub PrikSiteOeZaliha(ByVal wSifArt As String, ByVal wImeArt As String)
        ' An empty article code only beeps; no dialog opens.
        If wSifArt = "" Then
            Beep()
            Exit Sub
        End If

        Dim iskZalSiteOe As New PrikZalSiteOe(wSifArt, wImeArt)
        iskZalSiteOe.ShowDialog()

    End Sub

    Private Sub SlobTekst_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Enter
        SlobTekstLok(True)
    End Sub

    Private Sub SlobTekst_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Leave
        SlobTekstLok(False)
    End Sub

    ''' <summary>
    ''' True enlarges the box over the form at (16,100), 765x205, in front of other controls. False
    ''' restores it to (630,30), 170x70, behind them. SlobTekstRasiren records the state that Alt+T
    ''' reads.
    ''' </summary>
    Private Sub SlobTekstLok(ByVal Rasiren As Boolean)
        If Rasiren = True Then
            SlobTekst.Location = New System.Drawing.Point(16, 100)
            SlobTekst.Size = New System.Drawing.Size(765, 205)
            SlobTekst.BringToFront()
            ' Clearing the selection stops the first keystroke after entry from replacing the
            ' whole text.
            SlobTekst.SelectionLength = 0
            SlobTekstRasiren = True
        Else
            SlobTekst.Location = New System.Drawing.Point(630, 30)
            SlobTekst.Size = New System.Drawing.Size(170, 70)
            SlobTekst.SendToBack()
            SlobTekstRasiren = False
        End If

    End Sub

    Private Sub OdiVoSlobTekst(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.ActiveControl = SlobTekst
    End Sub

    ''' <summary>
    ''' DaliToggle True moves to the other area, and False stays in the current one. Example:
    ''' bGridAktiven True and DaliToggle True give aPomDef 0, so bGridAktiven ends False and focus
    ''' goes to txtDatDok.
    ''' </summary>
    Private Sub ToggleDefKontrola(ByVal DaliToggle As Boolean)
        'DaliPoef false - rasiri def kontrola, ne ja poemni
        Dim aPomDef As Integer
        Dim aPomAkt As Integer
        If DaliToggle = True Then
            If bGridAktiven = True Then
                aPomDef = 0
            Else
                aPomDef = 1
            End If
        Else
            If bGridAktiven = True Then
                aPomDef = 1
            Else
                aPomDef = 0
            End If
        End If

        ' Cleared first so that only the branch that focuses txtSifArt sets it back to True.
        bGridAktiven = False
        aPomAkt = aPomDef
        If aPomAkt = 1 Then
            Me.ActiveControl = txtSifArt
            bGridAktiven = True
            GoTo GotovoToggle
        End If
        If aPomAkt = 0 Then
            Me.ActiveControl = txtDatDok
            GoTo GotovoToggle
        End If
GotovoToggle:
    End Sub

    ''' <summary>
    ''' Quantity exit. It returns True at once for an empty article code. It returns False only when
    ''' the WHM lot chooser yields no usable lot.
    ''' </summary>
    Private Function txtKolic_Izlez() As Boolean
        Dim Slob As String = txtSifArt.Text.Trim
        If Slob = "" Then
            Return True
        End If

        ' Packages are recalculated before any lot dialog, which may read txtKolic.
        PresmPakuv()

        ' The classic lot dialog opens only for output documents (VlIzl "I") whose lot tracking is
        ' "S".
        If MojDokr.LotoviEvid = "S" And MojDokr.VlIzl = "I" Then
            PrikSostojbiPoLotovi()
        End If


        ' The WHM chooser applies only when WHM is enabled and its start date is later than
        ' Konv.DefDatum.
        If TekParam.WHMNov10 = True AndAlso TekParam.PocDatWHM10 > Konv.DefDatum Then
            ' Three cases open it: output with positive Znak; output with negative Znak, Sifra_Za
            ' "3" and recipient LotoviImaPrim not "X"; and input with negative Znak.
            If ((MojDokr.VlIzl = "I" AndAlso MojDokr.Znak > 0) OrElse (MojDokr.VlIzl = "I" AndAlso MojDokr.Znak < 0 AndAlso MojDokr.Sifra_Za = "3" AndAlso MojDokr.LotoviImaPrim <> "X") OrElse (MojDokr.VlIzl = "V" AndAlso MojDokr.Znak < 0)) Then
                If PrikWHMSostojbiPoLotovi() = False Then
                    Return False
                End If

            End If
        End If


        ' The negative-stock check runs only when TekParam.ZabrMinusFors is "D".
        If TekParam.ZabrMinusFors = "D" Then
            If ProvNegZal(Slob, False) = False Then
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' The org unit is picked in steps: first txtSifOETros; then a positive Sifra_Oe_Whm; then, for
    ''' Sifra_Za "3" with negative Znak, the recipient's WHM unit or the recipient text box.
    ''' WHM_Def_Org then overrides any unit not taken from a document WHM code. Returns True only
    ''' when a lot was copied in, and also when no unit can be found, so that exit is not blocked.
    ''' </summary>
    Private Function PrikWHMSostojbiPoLotovi() As Boolean


        Dim bPrimenete As Boolean = True
        Dim cmWork1 As New System.Data.SqlClient.SqlCommand
        Dim bWHMMinLot As Boolean = False
        Dim cTekontKol As Decimal = Konv.TxtVoDec(txtKolic.Text)
        Dim lSostojbaOE As Boolean
        Dim wSostOE As String = txtSifOETros.Text.Trim
        lSostojbaOE = False
        ' lSostojbaOE marks a unit taken from a document WHM code, which shields it from the
        ' WHM_Def_Org override.
        If MojDokr.Sifra_Oe_Whm > 0 Then
            wSostOE = Konv.ObjVoStr(MojDokr.Sifra_Oe_Whm)
            lSostojbaOE = True
        End If
        If MojDokr.Sifra_Za = "3" AndAlso MojDokr.Znak < 0 Then
            If MojDokr.Sifra_Oe_Whm_Prim > 0 Then
                wSostOE = Konv.ObjVoStr(MojDokr.Sifra_Oe_Whm_Prim)
                lSostojbaOE = True
            Else
                wSostOE = txtSifOEPrim.Text.Trim
                lSostojbaOE = False
            End If
        End If
        ' A WHM_Def_Org value of "S" or empty never overrides.
        If TekParam.WHM_Def_Org <> "" AndAlso TekParam.WHM_Def_Org <> "S" AndAlso lSostojbaOE = False Then wSostOE = TekParam.WHM_Def_Org
        If wSostOE.Trim = "" Then
            Msg.Por("nevnorgprim")
            Return True
        End If
        Try


            ' The command is not executed here. It is handed to frmSelektWHMLot together with the
            ' current lot, status, location, quantity and document direction.
            With cmWork1
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_zal_art_od_WhmSost"
                .Parameters.Clear()
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_OE", wSostOE))
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Art", txtSifArt.Text))
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@SamoDozvIsporaka", "D"))
            End With


            Using iskSelLot As New frmSelektWHMLot(cmWork1, txtLot.Text, txtKatStatus.Text, txtLokac.Text, MojDokr.SostObj, cTekontKol, "D", MojDokr.VlIzl, MojDokr.Znak)
            iskSelLot.ShowDialog()
            Dim wWybranBroj As String = iskSelLot.OdbranLotBr
            ' When the dialog reports NegativnaZaliha, the fields stay untouched and the function
            ' returns False.
            If iskSelLot.NegativnaZaliha = True Then
                bWHMMinLot = False
                GoTo AfterIskLot
            End If

            ' The chosen lot, status, location, expiry and SSCC are all copied into the item
            ' fields.
            txtLot.Text = wWybranBroj
            txtKatStatus.Text = iskSelLot.OdbranSts
            txtLokac.Text = iskSelLot.OdbranaLok
            txtRokRed.Text = iskSelLot.OdbranRok
            txtSSCC.Text = iskSelLot.OdbranSSCC
            bWHMMinLot = True
AfterIskLot:
            iskSelLot.Close()
            End Using

        Catch ex As System.Exception
            ' Any exception is shown and makes the function return False.
            MessageBox.Show(ex.Message)
            bWHMMinLot = False
        End Try

        Return bWHMMinLot
    End Function
    ''' <summary>
    ''' Uses the document's own Sifra_oe. Only a non-blank chosen lot replaces txtLot, and the
    ''' outcome never affects the quantity exit result.
    ''' </summary>
    Private Sub PrikSostojbiPoLotovi()
        Dim cmWork1 As New System.Data.SqlClient.SqlCommand
        Dim bWHMMinLot As Boolean = False
        Dim cTekontKol As Decimal = Konv.TxtVoDec(txtKolic.Text)
        Try
            With cmWork1
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajSoMagZaArt"
                .Parameters.Clear()
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_OE", MojDokr.Sifra_oe))
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Art", txtSifArt.Text))
            End With


            Using iskSelLot As New frmSelektLot(cmWork1, txtLot.Text, MojDokr.SostObj, cTekontKol, "D", MojDokr.VlIzl, MojDokr.Znak)
            iskSelLot.ShowDialog()
            Dim wWybranBroj As String = iskSelLot.OdbranLotBr
            If wWybranBroj.Trim <> "" Then
                txtLot.Text = wWybranBroj
            End If
            iskSelLot.Close()
            End Using

        Catch ex As System.Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Packages are quantity divided by the factor, in bPakuvFormat; quantity 24 with factor 6
    ''' gives 4. txtFaktor is refreshed before the early exits. A factor of 0 or less skips the
    ''' division.
    ''' </summary>
    Private Sub PresmPakuv()
        txtFaktor.Text = bTekFaktor.ToString
        If TekParam.Whm = "D" Then Exit Sub
        If PakuvMaska <> "D" Then Exit Sub
        If bTekFaktor <= 0 Then Exit Sub
        Dim TekKol As Decimal = Konv.TxtVoDec(txtKolic.Text)
        txtPakuv.Text = (TekKol / bTekFaktor).ToString(bPakuvFormat)
    End Sub

    ''' <summary>
    ''' Reverse of PresmPakuv: quantity becomes packages times the factor. Returns False only on the
    ''' kg rule.
    ''' </summary>
    Private Function txtPakuv_Izlez() As Boolean
        Dim wSlob As String = txtSifArt.Text.Trim
        If wSlob = "" Then
            Return True
        End If
        Dim TPak As Decimal = Konv.TxtVoDec(txtPakuv.Text)
        Dim EdMera As String = txtEdM.Text.ToLower.PadRight(3)
        ' More than 1 package is rejected when the factor is 1 or less and the unit starts with
        ' "kg", unless MagOgrPakZaKG is "N". For example, 2 packages of a kg article with factor 1
        ' shows "paknad1".
        If TPak > 1 AndAlso bTekFaktor <= 1 AndAlso EdMera.StartsWith("kg") AndAlso MagOgrPakZaKG <> "N" Then
            Msg.Por("paknad1")
            Return False
        End If

        ' In WHM mode the multiplication happens only when PakuvMnoziWHM is "D".
        If TekParam.Whm = "D" Then
            If PakuvMnoziWHM <> "D" Then
                Return True
            End If
        End If
        ' Example: 3 packages with factor 12 set quantity to 36. A factor of exactly 1 leaves the
        ' quantity as typed.
        If TPak > 0 AndAlso bTekFaktor > 1 Then
            txtKolic.Text = (TPak * bTekFaktor).ToString(bKolicFormat)
        End If
        Return True
    End Function

    Private Sub txtSifOETros_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOETros.Enter
        If txtSifOETros.Text.Trim = "" Then Exit Sub
    End Sub

    Private Sub txtSifDok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Enter
        If txtSifDok.Text.Trim = "" Then Exit Sub
    End Sub

    ''' <summary>
    ''' Alt+F7 stock listing for the current org unit, using fixed options.
    ''' </summary>
    Private Sub PrikZaliha(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim bDaliSamoEPrikaz As [DaNe] = DaNe.Ne
        IzvMater.ZalihaTek("E", txtSifOETros.Text.Trim, "", "", "", "", "", "", Podreduvanje.PoSifra, KojaZaliha.NeNula, DaNe.Da, bDaliSamoEPrikaz, "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, KojaCena.Osnovna, DaNe.Ne, DaNe.Da, DaNe.Ne, "6", DaNe.Da, "", "", "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, GrupirajPo.PoNisto, "", "", "", "", "", "", "", DaNe.Ne, "", "", "", "", "")
    End Sub

    Private Sub txtLot_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLot.Enter
        ' The lot held on entry is kept in bBeseLot before any proposal changes it.
        bBeseLot = txtLot.Text
        ' In lot-with-expiry modes, input documents with an article but no lot get a lot built
        ' from the expiry date.
        If TekParam.PosebniMaski = PosebniMaskiMozni.LotSoRok OrElse (TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 AndAlso TekParam.FormaBarGS1.Lot_RokDatProiz = "R") Then

            If MojDokr.VlIzl = "V" AndAlso txtSifArt.Text <> "" AndAlso txtLot.Text = "" Then
                txtLot.Text = DajLotSoRok(txtSifArt.Text, txtDatDok.Value)
                GoTo GotovaLotProc
            End If
        End If

        ' An existing lot is never overwritten by the generic proposal.
        If txtLot.Text <> "" Then Exit Sub
        Dim DaliTrebaLot As Boolean = True

        ' Document types listed in acTipDokNePredlLot get no proposed lot.
        If Array.IndexOf(acTipDokNePredlLot, MojDokr.Sifra_dok) >= 0 Then
            DaliTrebaLot = False
        End If

        If DaliTrebaLot = False Then
            Exit Sub
        End If

        ' The generic proposal is built from the document date.
        txtLot.Text = BazaMagStavr.GenerirajLot(txtDatDok.Value, "")
GotovaLotProc:
    End Sub

    ''' <summary>
    ''' Adds the article's RokTraDen days to the date before generating the lot; 1 March with 30
    ''' days gives 31 March. If the article fails to load, the date is used unchanged.
    ''' </summary>
    Public Shared Function DajLotSoRok(ByVal wSifArt As String, ByVal wDat As Date) As String
        Dim greska As Greski
        Dim sNemaLotovi As String = ""

        Dim wArtPod As New BazaArtikl
        Dim bPrimenete As Boolean = wArtPod.Podigni(wSifArt, PodigniOpcii.Postoecki, greska)
        If bPrimenete = True Then
            wDat = wDat.AddDays(wArtPod.RokTraDen)
        End If
        sNemaLotovi = BazaMagStavr.GenerirajLot(wDat, "")

        Return sNemaLotovi
    End Function

    Private Sub txtSifOEPrim_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOEPrim.Validated
        ' When the user is limited to one recipient unit, any other unit is refused unless
        ' DozvPrimaSiteOrg is "D".
        If Zemi.OgraniciSamoNaOrgedVns <> "" Then
            If txtSifOEPrim.Text <> Zemi.OgraniciSamoNaOrgedVns Then
                If TekParam.DozvPrimaSiteOrg <> "D" Then
                    Call Korisnik.NemaPriv()
                    Ponisti_Akc(True)
                    Exit Sub
                End If
            End If
        End If

        With MojDokr
            ' The old recipient is saved before being overwritten, so a change on a loaded
            ' document can be detected.
            Dim sStariSif As String = .Sifra_prim
            .Sifra_prim = txtSifOEPrim.Text
            VidiKonfCeni()

            Dim wSostObjPrim As SostDataObj
            ' For new documents the recipient is checked as DefiniranNov.
            wSostObjPrim = SostDataObj.DefiniranNov


            If .SostObj = SostDataObj.DefiniranOdBaza Then
                wSostObjPrim = SostDataObj.DefiniranOdBaza
                If sStariSif <> "" AndAlso .Sifra_prim <> sStariSif Then
                    'Treba da se prodzoli utvrdeniot prim
                    Dim bPov As Boolean = [TekKorisnik].ProvDozvOrgTip(.Sifra_oe, .Sifra_dok, sStariSif, wSostObjPrim, True, "")
                    If bPov = False Then
                        Call Korisnik.NemaPriv()
                        Ponisti_Akc(True)
                        Exit Sub
                    End If
                    ' Once the old recipient passes, the new one is checked as new.
                    wSostObjPrim = SostDataObj.DefiniranNov
                End If
            End If
            Dim bPrimen As Boolean = [TekKorisnik].ProvDozvOrgTip(.Sifra_oe, .Sifra_dok, .Sifra_prim, wSostObjPrim, False, "")

            If bPrimen = False Then
                Call Korisnik.NemaPriv()
                Ponisti_Akc(True)
            End If


            Dim pOrgPrim As New BazaOrgEd
            Dim greshkaOrg As Greski
            ' If the lookup fails, LotoviImaPrim keeps its previous value; the quantity exit rule
            ' reads this value.
            If pOrgPrim.Podigni(txtSifOEPrim.Text, PodigniOpcii.Postoecki, greshkaOrg) Then
                With pOrgPrim
                    MojDokr.LotoviImaPrim = .LotoviEvid
                End With
            End If
        End With
    End Sub

    ''' <summary>
    ''' Copies items from a receipt ("V") of the last five days for txtSifOETros. Existing grid rows
    ''' are kept first, the chosen document's positive-quantity rows are appended, the grid is
    ''' redrawn with an empty row at the end, and totals are recomputed.
    ''' </summary>
    Private Sub cmdPrevz_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrevz.Click
        If MojDokr.SostObj = SostDataObj.Nedefiniran Then
            MsgBox("Prvo zapocni NOV dokument")
            Exit Sub
        End If
        Dim cmPom As New System.Data.SqlClient.SqlCommand
        With cmPom
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PreglMatDokKratok"
            .Parameters.Clear()
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_OE", txtSifOETros.Text))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Koi_TipDok", DBNull.Value))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@VlIzl", "V"))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Od", Date.Today.AddDays(-5)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Do", Date.Today))
        End With
        Dim iskPrevz As New frmMatic("Dokr", cmPom)
        iskPrevz.ShowDialog()
        ' When the picker returns NarednaForma, focus moves there on oForm.
        If iskPrevz.NarednaForma IsNot Nothing Then
            oForm.ActiveControl = iskPrevz.NarednaForma
        End If
        Dim VratenaSif As String = iskPrevz.Sifra
        iskPrevz.Close()
        ' If no document was chosen, only focus is reset.
        If VratenaSif = "" Then
            GoTo Prekini
        End If

        Dim DokrID As Integer
        DokrID = Konv.TxtVoInt(VratenaSif)


        Dim cm As New System.Data.SqlClient.SqlCommand
        Dim rsPod As System.Data.SqlClient.SqlDataReader
        Dim Oe As String = ""
        Dim i As Integer
        Dim iMaxRedici As Integer
        ' Starting capacity is the existing rows plus 50. Since VB arrays declare their upper
        ' bound, the array holds iMaxRedici+1 slots.
        iMaxRedici = 50 + lstStavki.BrojNaRedici
        Dim aStavci(iMaxRedici) As Stavr
        Dim iRedici As Integer = -1

        ' Grid rows are 1-based, and rows without an article code are dropped.
        For i = 1 To lstStavki.BrojNaRedici
            If lstStavki.Pole("sifart", i) <> "" Then
                iRedici = iRedici + 1
                aStavci(iRedici).STSifra_Art = lstStavki.Pole("sifart", i)
                aStavci(iRedici).STImeArt = lstStavki.Pole("imeart", i)
                aStavci(iRedici).STEdMera = lstStavki.Pole("edm", i)
                aStavci(iRedici).STTros = lstStavki.Pole("pakuv", i)
                aStavci(iRedici).STKolic = Konv.ObjVoDec(lstStavki.Pole("kolic", i))
                aStavci(iRedici).STKontrSer = lstStavki.Pole("lot", i)
                aStavci(iRedici).STTezina = Konv.TxtVoDec(lstStavki.Pole("faktor", i))
                aStavci(iRedici).STAlt_Kolic = Konv.TxtVoDec(lstStavki.Pole("altserbr", i))
                aStavci(iRedici).STRok = lstStavki.Pole("rokred", i)
                aStavci(iRedici).STLokacija = lstStavki.Pole("lokac", i)
                aStavci(iRedici).STSifra_KatStatus = lstStavki.Pole("katstatus", i)
            End If
        Next

        Dim wKolic As Decimal

        Try
            With cm
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniDokumentiSkrSoID"
                .Parameters.Clear()
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@DokrID", DokrID))
                rsPod = .ExecuteReader
            End With

            ' The source document's unit, type and number are stored in bSifOeDok, bSifDok and
            ' bBrDok.
            If rsPod.Read = True Then
                bSifOeDok = Convert.ToString(rsPod.Item("Sifra_OE"))
                bSifDok = Convert.ToString(rsPod.Item("Sifra_Dok"))
                bBrDok = Convert.ToString(rsPod.Item("Broj_Dok"))
            End If
            rsPod.Close()

            With cm
                ' The command is reused only after the first reader is closed, because SqlClient
                ' allows one open reader per connection unless multiple active result sets are
                ' enabled.
                .CommandText = "SP_PodigniMagStavr_DokrID"
                .Parameters.Clear()
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@DokrID", DokrID))
                rsPod = .ExecuteReader
            End With

            Do While rsPod.Read = True
                wKolic = Konv.ObjVoDec(rsPod.Item("Kolic"))
                ' Rows with zero or negative quantity are skipped.
                If wKolic > 0 Then
                    iRedici = iRedici + 1
                    ' Example: 10 existing rows give capacity 60. When iRedici reaches 61, it
                    ' grows to 80.
                    If iRedici > iMaxRedici Then
                        iMaxRedici = iMaxRedici + 20
                        ReDim Preserve aStavci(iMaxRedici)
                    End If

                    aStavci(iRedici).STSifra_Art = Konv.ObjVoStr(rsPod.Item("Sifra_Art"))
                    aStavci(iRedici).STImeArt = Konv.ObjVoStr(rsPod.Item("ImeArt"))
                    aStavci(iRedici).STEdMera = Konv.ObjVoStr(rsPod.Item("EdMera"))
                    aStavci(iRedici).STKolic = wKolic
                    aStavci(iRedici).STTros = Konv.ObjVoStr(rsPod.Item("Paketi"))
                    aStavci(iRedici).STKontrSer = Konv.ObjVoStr(rsPod.Item("LotBr"))
                    aStavci(iRedici).STTezina = Konv.ObjVoDec(rsPod.Item("ImaKomerc"))
                    aStavci(iRedici).STAlt_Kolic = Konv.ObjVoDec(rsPod.Item("AltSerBr"))
                    aStavci(iRedici).STImeArt2 = Konv.ObjVoStr(rsPod.Item("SpecOzn"))
                    aStavci(iRedici).STRok = Konv.ObjVoStr(rsPod.Item("rokred"))
                    aStavci(iRedici).STLokacija = Konv.ObjVoStr(rsPod.Item("lokacija"))
                    aStavci(iRedici).STSifra_KatStatus = Konv.ObjVoStr(rsPod.Item("Sifra_KatStatus"))
                    aStavci(iRedici).STSSCC = Konv.ObjVoStr(rsPod.Item("SSCC_Oznaka"))
                End If
            Loop
            rsPod.Close()

            ' Trims the array to the rows used. With no rows at all, iRedici stays -1, the array
            ' becomes empty and the fill loop runs zero times.
            iMaxRedici = iRedici
            ReDim Preserve aStavci(iMaxRedici)


            Dim sAlt As String
            Dim aNovRedica() As String
            lstStavki.PocniCrtanje()
            lstStavki.BrisiLista()
            For i = 0 To iMaxRedici
                sAlt = aStavci(i).STAlt_Kolic.ToString
                ' A zero alternate quantity is shown blank.
                If sAlt = "0" Then sAlt = ""
                ' GS1Plus keeps SpecOzn except 23-character values starting with "M"; every other
                ' mode clears it.
                If TekParam.PosebniMaski = PosebniMaskiMozni.GS1Plus Then
                    If aStavci(i).STImeArt2 <> "" AndAlso aStavci(i).STImeArt2.StartsWith("M") AndAlso aStavci(i).STImeArt2.Length = 23 Then
                        aStavci(i).STImeArt2 = ""
                    End If
                Else
                    aStavci(i).STImeArt2 = ""
                End If

                ' Array positions follow the grid's column order: the alternate quantity goes in
                ' the thirteenth slot and SpecOzn in the fourteenth.
                aNovRedica = New String() {aStavci(i).STSifra_Art, aStavci(i).STImeArt, aStavci(i).STEdMera, aStavci(i).STTros, aStavci(i).STKolic.ToString, aStavci(i).STKontrSer, aStavci(i).STTezina.ToString, aStavci(i).STRok, aStavci(i).STLokacija, aStavci(i).STSifra_KatStatus, "", "", sAlt, aStavci(i).STImeArt2, "", "0", "", "", ""}
                lstStavki.DodajRedica(aNovRedica)
            Next
            ' A trailing empty row is added for new entry.
            lstStavki.DodajRedica()
            lstStavki.ZavrsiCrtanje()
            lstStavki.Pocni()
        Catch ex As System.Exception
            ' Closing is wrapped because the reader may already be closed or never opened.
            Try
                rsPod.Close()
            Catch ex0 As System.Exception
            End Try
            MessageBox.Show(ex.Message)
        End Try

        ' Totals are recomputed even when loading failed.
        PrikSumi()

Prekini:
        ' Every path ends with focus on the article code.
        Me.ActiveControl = txtSifArt
    End Sub

End Class
