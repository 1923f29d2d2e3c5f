' Builds the item records of a processing work order from two editable grids and keeps the shared
' order object, MojRabNal, in step with the form's header fields. lstStavki is the "P" grid and
' lstStavki2 the "T" grid. ProveriStavki turns a grid's filled rows into a Stavr array on
' MojRabNal, applying lot, expiry and warehouse-location settings. The organisational-unit
' handlers read the unit's record, set tax and lot flags, check user permissions and rebuild grid
' columns through SrediKoloniZaWHM. On each row change, PrikSumi totals the grid through IznosRed,
' and PrikRazl then compares the "P" warehouse total with the "T" document total.
Imports System.Data.SqlClient

Partial Public Class MaskZapPrerab
    Inherits MaskOpst

    ''' <summary>
    ''' Copies each grid row with a non-blank sifart into a Stavr record and stores the array on
    ''' MojRabNal: MatTrosStavki for KoiStavki "T", MatProizStavki otherwise. VkKolicina returns the
    ''' summed kolic. Blank rows are skipped and STRBr is renumbered, so filled rows 1 and 3 become
    ''' STRBr 1 and 2. The records are stored before the single-article check, so MojRabNal holds
    ''' them even when the function returns False.
    ''' </summary>
    Private Function ProveriStavki(ByVal lstOpst As NasLstEd, ByVal KoiStavki As String, ByRef VkKolicina As Decimal) As Boolean
        Dim i As Integer = 0
        Dim ix As Integer
        Dim lastok As Integer = lstOpst.BrojNaRedici
        Dim lastokx As Integer
        Dim MaxI As Integer
        Dim MaxIx As Integer
        ' Starting empty means a grid with no rows still stores an empty array on MojRabNal rather
        ' than Nothing.
        Dim lastRec As Stavr() = {}
        VkKolicina = 0
        Dim ArtDvoj(), ArtDvoj2() As String
        If lastok > 0 Then
            ' ReDim with lastok allocates lastok+1 slots; the unused tail is cut off by the ReDim
            ' Preserve after the loop.
            ReDim lastRec(lastok)
            ' MaxI and MaxIx hold the last used index, so -1 means nothing has been stored yet;
            ' each is incremented before it is written.
            MaxI = -1
            ReDim ArtDvoj(lastok)
            MaxIx = -1
            For ix = 0 To lastok - 1
                If lstOpst.Pole("sifart", ix + 1).Trim <> "" Then
                    Dim ima As Boolean = False
                    ' Linear search of the distinct article codes collected so far; ArtDvoj ends
                    ' up holding each sifart once, in first-seen order.
                    For lastokx = 0 To MaxIx
                        If ArtDvoj(lastokx) = lstOpst.Pole("sifart", ix + 1).Trim Then
                            ima = True
                            Exit For
                        End If
                    Next
                    If ima = False Then
                        'stavi go ova vo dvojka
                        MaxIx = MaxIx + 1
                        ArtDvoj(MaxIx) = lstOpst.Pole("sifart", ix + 1).Trim
                    End If
                    MaxI = MaxI + 1
                    With lastRec(MaxI)
                        .STRBr = MaxI + 1
                        .STSifra_Art = lstOpst.Pole("sifart", ix + 1).Trim
                        .STKolic = Konv.TxtVoDec(lstOpst.Pole("kolic", ix + 1))
                        VkKolicina += .STKolic
                        .STDokCena = Konv.TxtVoDec(lstOpst.Pole("cena", ix + 1))
                        .STMagCena = Konv.TxtVoDec(lstOpst.Pole("pcena", ix + 1))
                        ' Tax code "V" is used only for "T" rows when bPomosen is "D"; every other
                        ' case gets "D".
                        If bPomosen = "D" AndAlso KoiStavki = "T" Then
                            .STKod_Danok = "V"
                        Else
                            .STKod_Danok = "D"
                        End If
                        ' Both lot fields start blank, so a row keeps an empty lot unless one of
                        ' the settings below selects the kontrser column.
                        .STKontrSer = ""
                        .STTros = ""
                        If KoiStavki = "P" OrElse Zemi.OrgTrosSoLot <> "" Then
                            .STKontrSer = lstOpst.Pole("kontrser", ix + 1)
                        ElseIf KoiStavki = "P" AndAlso TekParam.PosebniMaski = PosebniMaskiMozni.Selviria Then
                            .STKontrSer = lstOpst.Pole("kontrser", ix + 1)
                        ElseIf KoiStavki = "T" AndAlso ZapTrosRokKontr = "D" Then
                            .STKontrSer = lstOpst.Pole("kontrser", ix + 1)
                        End If
                        ' STTros takes the same kontrser text whenever OrgTrosSoLot is set or
                        ' either lot flag is "D", independent of KoiStavki.
                        If Zemi.OrgTrosSoLot <> "" OrElse LotVoZPrerab = "D" OrElse TekParam.Whm = "D" Then
                            .STTros = lstOpst.Pole("kontrser", ix + 1)
                        End If
                        .STAlt_Kolic = Konv.TxtVoDec(lstOpst.Pole("altkolic", ix + 1))
                        .STDobav = ""
                        If DobavVoZPrerab = "D" AndAlso Konv.ObjVoStr(txtDobav.Text) <> "" Then
                            .STDobav = txtDobav.Text
                        End If
                        .STUces = 0.0
                        .STCenaIznos = "N"
                        .STPTar = lstOpst.Pole("ptar", ix + 1)
                        .STPOsn = Konv.TxtVoDec(lstOpst.Pole("posn", ix + 1))
                        .STPOsnPren = .STPOsn
                        .STNabCena = 0.0
                        .STImeMat = ""
                        .STEdMera = ""
                        ' A row without a token gets a new one from TokenKontr.DajNov, so every
                        ' stored record carries a token; existing tokens are copied untrimmed.
                        If lstOpst.Pole("tokenkontr", ix + 1).Trim = "" Then
                            .STTokenKontr = TokenKontr.DajNov()
                        Else
                            .STTokenKontr = lstOpst.Pole("tokenkontr", ix + 1)
                        End If
                        .STSifra_KatStatus = lstOpst.Pole("sts", ix + 1)
                        ' The rokred expiry is copied only under ProizLotFormatRL "D"; the
                        ' warehouse branch below can still overwrite it.
                        If ProizLotFormatRL = "D" Then
                            .STRok = lstOpst.Pole("rokred", ix + 1)
                        Else
                            .STRok = ""
                        End If
                        ' Warehouse mode needs Whm "D", WHMNov10, and a start date later than
                        ' Konv.DefDatum. Rok is then always copied. Location and warehouse unit
                        ' are filled only when the order's lot-evidence flag for that side is not
                        ' "X". The unit comes from the form's text box when WHM_Def_Org is blank
                        ' or "S", otherwise from WHM_Def_Org; a positive unit stored on the order
                        ' overrides both.
                        If TekParam.Whm = "D" AndAlso TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > Konv.DefDatum Then
                            .STRok = lstOpst.Pole("rokred", ix + 1)
                            If (KoiStavki = "T" AndAlso MojRabNal.LotoviEvidTros <> "X") Then
                                .STLokacija = lstOpst.Pole("whmlokac", ix + 1)
                                If TekParam.WHM_Def_Org = "" OrElse TekParam.WHM_Def_Org = "S" Then
                                    .STOE_WHM = txtSifOETros.Text
                                Else
                                    .STOE_WHM = TekParam.WHM_Def_Org
                                End If
                                If MojRabNal.Sifra_Oe_Whm_Tros > 0 Then
                                    .STOE_WHM = Konv.ObjVoStr(MojRabNal.Sifra_Oe_Whm_Tros)
                                End If
                            ElseIf (KoiStavki = "P" AndAlso MojRabNal.LotoviEvidProiz <> "X") Then
                                .STLokacija = lstOpst.Pole("whmlokac", ix + 1)
                                If TekParam.WHM_Def_Org = "" OrElse TekParam.WHM_Def_Org = "S" Then
                                    .STOE_WHM = txtSifOEProiz.Text
                                Else
                                    .STOE_WHM = TekParam.WHM_Def_Org
                                End If
                                If MojRabNal.Sifra_Oe_Whm_Proiz > 0 Then
                                    .STOE_WHM = Konv.ObjVoStr(MojRabNal.Sifra_Oe_Whm_Proiz)
                                End If
                            End If
                        End If
                    End With
                End If

            Next ix
            ' Trims both arrays to the used length; when every row was blank MaxI is still -1,
            ' which yields an empty array.
            ReDim Preserve lastRec(MaxI)
            ReDim Preserve ArtDvoj(MaxIx)
        End If
        If KoiStavki = "T" Then
            MojRabNal.MatTrosStavki = lastRec
        Else
            MojRabNal.MatProizStavki = lastRec
        End If
        ' MaxIx > 0 means at least two distinct articles. For example, rows A, B, A give ArtDvoj
        ' {A, B} and MaxIx 1. "D" always rejects this; any other non-empty value is a comma list
        ' of units, and the order is rejected when its "P" unit appears in that list.
        If KoiStavki = "P" AndAlso MaxIx > 0 Then
            If OgrVnsSamo1ArtProiz = "D" Then
                Msg.Por("pro-eden-art")
                Return False
            ElseIf OgrVnsSamo1ArtProiz <> "" Then
                ArtDvoj2 = OgrVnsSamo1ArtProiz.Split(CChar(","))
                If Array.IndexOf(ArtDvoj2, MojRabNal.Sifra_OeProiz) >= 0 Then
                    Msg.Por("pro-eden-art")
                    Return False
                End If
            End If
        End If
        Return True
    End Function

    Private Sub txtDatDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDok.Validated
        MojRabNal.Datum_Otv = txtDatDok.Value
    End Sub

    Private Sub txtOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpis.Validated
        MojRabNal.Opis = txtOpis.Text
    End Sub

    Private Sub txtBrGotovi_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrGotovi.Validated
        MojRabNal.BrGotovi = Konv.TxtVoInt(txtBrGotovi.Text)
    End Sub
    ''' <summary>
    ''' Escape sends the grid cursor back to the sifra_art cell and moves focus to the date field;
    ''' the 2 variant does the same for lstStavki2.
    ''' </summary>
    Private Sub Pole_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyValue = Windows.Forms.Keys.Escape Then
            lstStavki.VratiSeVoKelija("sifra_art")
            Me.ActiveControl = txtDatDok
        End If
    End Sub
    Private Sub Pole_KeyDown2(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyValue = Windows.Forms.Keys.Escape Then
            lstStavki2.VratiSeVoKelija("sifra_art")
            Me.ActiveControl = txtDatDok
        End If
    End Sub

    ''' <summary>
    ''' A unit restriction in OgraniciSamoNaOrgedVns silently replaces whatever was typed, and its
    ''' name label is refreshed. txtKolicTopli stays enabled only for units listed in
    ''' acOrgZVKolTopli and is cleared otherwise. The unit's record supplies bTrosRokKontrDali.
    ''' </summary>
    Private Sub txtSifOETros_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOETros.Validated
        If Zemi.OgraniciSamoNaOrgedVns <> "" AndAlso txtSifOETros.Text.Trim <> Zemi.OgraniciSamoNaOrgedVns Then
            txtSifOETros.Text = Zemi.OgraniciSamoNaOrgedVns
            lblImeOrgTros.Text = BazaOrgEd.ImeDaj(txtSifOETros.Text)
        End If
        MojRabNal.Sifra_OeTros = txtSifOETros.Text
        If OrgZVKolTopli.Trim <> "" Then
            If Array.IndexOf(acOrgZVKolTopli, txtSifOETros.Text) < 0 Then
                txtKolicTopli.Text = ""
                txtKolicTopli.Enabled = False
            Else
                txtKolicTopli.Enabled = True
            End If
        End If
        If MojRabNal.Sifra_OeTros <> "" Then
            Dim bzoe As New BazaOrgEd
            Dim gr As Greski
            If bzoe.Podigni(MojRabNal.Sifra_OeTros, PodigniOpcii.Postoecki, gr) Then
                bTrosRokKontrDali = bzoe.DaliRokKontr
            End If

        End If

        ' The "T" grid gets the warehouse column layout when warehouse mode applies, and the plain
        ' layout when no lot setting is active; in any other case its columns are left as they
        ' are.
        If MojRabNal.LotoviEvidTros <> "X" AndAlso TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > Konv.DefDatum Then
            SrediKoloniZaWHM(lstStavki2, True, "T")
        ElseIf LotVoZPrerab <> "D" AndAlso Zemi.OrgTrosSoLot = "" Then
            SrediKoloniZaWHM(lstStavki2, False, "T")
        End If
        ' bZbirKolicZaOE is searched as plain text with IndexOf, so the labels show whenever the
        ' unit code occurs anywhere inside that string.
        If bZbirKolicZaOE <> String.Empty AndAlso bZbirKolicZaOE.IndexOf(txtSifOETros.Text.Trim()) > -1 Then
            lblpTekKolic.Visible = True
            lblTekKolic.Visible = True
        Else
            lblpTekKolic.Visible = False
            lblTekKolic.Visible = False
        End If
    End Sub

    Private Sub txtSifOEProiz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOEProiz.Validated
        If Zemi.OgraniciSamoNaOrgedVns <> "" AndAlso txtSifOEProiz.Text.Trim <> Zemi.OgraniciSamoNaOrgedVns Then
            txtSifOEProiz.Text = Zemi.OgraniciSamoNaOrgedVns
        End If
        With MojRabNal
            .Sifra_OeProiz = txtSifOEProiz.Text
            ' For a new order the tax checkboxes follow the unit's CeniSoDanok. Under bPomosen "D"
            ' or ForsPrerabDokNetoProiz "D", the document price is forced to exclude tax and only
            ' the warehouse price follows the unit. For an order already loaded, only the expiry
            ' and FIFO flags are refreshed and the tax settings stay as they were.
            If .SostObj = SostDataObj.DefiniranNov Then
                Dim bzoe As New BazaOrgEd
                Dim gr As Greski
                If bzoe.Podigni(.Sifra_OeProiz, PodigniOpcii.Postoecki, gr) Then
                    bProizRokKontrDali = bzoe.DaliRokKontr
                    bNabFifoOEProiz = bzoe.NabFifo
                    If bPomosen = "D" OrElse ForsPrerabDokNetoProiz = "D" Then
                        chkSoDanokProiz.Checked = False
                        .DanCenaProiz = "N"
                        If bzoe.CeniSoDanok = "D" Then
                            chkMagSoDanokProiz.Checked = True
                            .DanMagCenaProiz = "D"
                        Else
                            chkMagSoDanokProiz.Checked = False
                            .DanMagCenaProiz = "N"
                        End If
                    Else
                        If bzoe.CeniSoDanok = "D" Then
                            chkSoDanokProiz.Checked = True
                            chkMagSoDanokProiz.Checked = True
                            .DanCenaProiz = "D"
                            .DanMagCenaProiz = "D"
                        Else
                            chkSoDanokProiz.Checked = False
                            chkMagSoDanokProiz.Checked = False
                            .DanCenaProiz = "N"
                            .DanMagCenaProiz = "N"
                        End If
                    End If
                End If
            Else
                Dim bzoe As New BazaOrgEd
                Dim gr As Greski
                If bzoe.Podigni(.Sifra_OeProiz, PodigniOpcii.Postoecki, gr) Then
                    bProizRokKontrDali = bzoe.DaliRokKontr
                    bNabFifoOEProiz = bzoe.NabFifo
                End If
            End If
            ' For a loaded order whose "P" unit differs from bBeseSifraPrim, the previous unit is
            ' first checked as a loaded record; on failure the action is cancelled and the handler
            ' returns. The new unit is then checked as a new definition. A failure of that second
            ' check cancels the action but does not return, so the column setup below still runs.
            Dim soDef As SostDataObj = SostDataObj.DefiniranNov
            If .SostObj = SostDataObj.DefiniranOdBaza Then
                soDef = SostDataObj.DefiniranOdBaza
                If bBeseSifraPrim <> "" AndAlso .Sifra_OeProiz <> bBeseSifraPrim Then
                    If Not modPrv.TekKorisnik.ProvDozvOrgTip(.Sifra_OeTros, .Sifra_Dok_Proiz, bBeseSifraPrim, soDef, True, "") Then
                        Korisnik.NemaPriv()
                        Ponisti_Akc(True) 'vo slucaj da ima akcelerator
                        Return
                    End If
                    soDef = SostDataObj.DefiniranNov
                End If
            End If
            If Not modPrv.TekKorisnik.ProvDozvOrgTip(.Sifra_OeTros, .Sifra_Dok_Proiz, .Sifra_OeProiz, soDef, False, "") Then
                Korisnik.NemaPriv()
                Ponisti_Akc(True) 'vo slucaj da ima akcelerator
            End If
        End With
        If MojRabNal.LotoviEvidProiz <> "X" AndAlso TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > Konv.DefDatum Then
            SrediKoloniZaWHM(lstStavki, True, "P")
        ElseIf LotVoZPrerab <> "D" AndAlso Zemi.OrgTrosSoLot = "" Then
            SrediKoloniZaWHM(lstStavki, False, "P")
        End If
    End Sub
    ''' <summary>
    ''' Keys of the left-side menu entries for this form; "a-" and "h-" prefixes mark the two
    ''' groups.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-otv-rabnal", "a-treb-proiz", "a-priem-proiz", "a-anal_rabnal",
                             "a-pec_rabnal", "a-sostav", "a-pr_sostav", "a-semi_fix", "a-proizv_votek",
                             "h-F12", "h-MF7", "h-MF6", "h-MF4"}
    End Function

    Private Sub txtBrRabNal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrRabNal.Validated
        MojRabNal.BrojRabN = txtBrRabNal.Text.Trim
    End Sub

    ''' <summary>
    ''' For an unsaved order, or one whose number is below 1, entering the field replaces its text
    ''' with the next number from SledenBroj. This happens only once the "T" unit is filled.
    ''' </summary>
    Private Sub txtBrRabNal_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrRabNal.Enter
        If Konv.TxtVoInt(txtBrRabNal.Text) < 1 OrElse MojRabNal.SostObj <> SostDataObj.DefiniranOdBaza Then
            If txtSifOETros.Text <> "" Then
                txtBrRabNal.Text = MojRabNal.SledenBroj(cn, bPomosen)
            End If
        End If
    End Sub

    Private Sub txtDSifTar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDSifTar.Validated
        ObrDSifTar(txtDSifTar, lblDPOsn, lstStavki, txtSifTar, txtPOsn)
    End Sub

    Private Sub txtDSifTar2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDSifTar2.Validated
        ObrDSifTar(txtDSifTar2, lblDPOsn2, lstStavki2, txtSifTar2, txtPOsn2)
    End Sub

    ''' <summary>
    ''' Looks up a tariff through the stored procedure sp_PodigniTarifa; the label takes procosn
    ''' from the last row read and stays unchanged when no row comes back. On any exception the
    ''' message is shown and the handler returns before the grid's current row or the text boxes are
    ''' updated. On success ptar and posn are written to the current row and copied to the form
    ''' fields.
    ''' </summary>
    Private Sub ObrDSifTar(ByVal wtxtDSifTar As TextBox, ByVal wlblDPOsn As Label, ByVal lstOpst As NasLstEd, ByVal wtxtSifTar As TextBox, ByVal wtxtPOsn As TextBox)
        Dim rdr As SqlDataReader
        Dim cmd As SqlCommand
        Try
            cmd = New SqlCommand
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniTarifa"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@sifra_tar", wtxtDSifTar.Text))
                rdr = .ExecuteReader
            End With
            With rdr
                Do While .Read = True
                    wlblDPOsn.Text = Convert.ToString(.Item("procosn"))
                Loop
                .Close()
            End With
        Catch eSql As Exception
            ' The inner Try absorbs a failed Close, such as when the exception came before rdr was
            ' assigned.
            Try
                MessageBox.Show(eSql.Message)
                rdr.Close()
            Catch

            End Try
            Return
        End Try
        With lstOpst
            .Stavi("ptar", wtxtDSifTar.Text)
            .Stavi("posn", wlblDPOsn.Text)
        End With
        wtxtSifTar.Text = wtxtDSifTar.Text
        wtxtPOsn.Text = wlblDPOsn.Text
    End Sub


    ''' <summary>
    ''' Fills the lot for "P" article entry. Units listed in ZapPrerabProizLotOdTros take the
    ''' order's Lot. Otherwise, a blank lot under OrgTrosSoLot takes kontrser from the first "T"
    ''' row. Unless bPomosen is "D", that value is then replaced: by DajLotSoRok for LotSoRok masks
    ''' with the lot still blank, by a generated lot when bPoslLot is empty, or by bPoslLot.
    ''' </summary>
    Private Function txtSifArt_Izlez() As Boolean

        Dim dvoj() As String
        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena, 1)
        PrikDodPolinja()
        ' Splitting an empty string gives one empty element, so the <> "" test is what prevents a
        ' blank unit code from matching.
        dvoj = ZapPrerabProizLotOdTros.Split(","c)
        If ZapPrerabProizLotOdTros <> "" AndAlso Not dvoj Is Nothing AndAlso Array.IndexOf(dvoj, MojRabNal.Sifra_OeProiz) >= 0 Then
            If Konv.ObjVoStr(MojRabNal.Lot).Trim <> "" Then
                txtPloviKontrSer.Text = Konv.ObjVoStr(MojRabNal.Lot).Trim
            End If
        ElseIf txtPloviKontrSer.Text = "" AndAlso Zemi.OrgTrosSoLot <> "" Then
            txtPloviKontrSer.Text = lstStavki2.Pole("kontrser", 1)
            If bPomosen <> "D" Then
                If TekParam.PosebniMaski = PosebniMaskiMozni.LotSoRok AndAlso txtSifArt.Text <> "" AndAlso txtPloviKontrSer.Text = "" Then
                    txtPloviKontrSer.Text = MaskMagStavr.DajLotSoRok(txtSifArt.Text, txtDatDok.Value)
                ElseIf bPoslLot = "" Then
                    txtPloviKontrSer.Text = BazaMagStavr.GenerirajLot(txtDatDok.Value, "")
                Else
                    txtPloviKontrSer.Text = bPoslLot
                End If
            End If
        End If
        ' In warehouse mode, the order's first "P" location becomes the default location whenever
        ' it is set.
        If TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > Konv.DefDatum AndAlso MojRabNal.LotoviEvidProiz <> "X" AndAlso MojRabNal.WHM_1LokProiz.Trim <> "" Then
            txtLokac.Text = MojRabNal.WHM_1LokProiz
        End If
        Return True
    End Function

    Private Function txtKontrSer_Izlez() As Boolean
        ' Remembered so the next "P" article can reuse the last entered lot in txtSifArt_Izlez.
        bPoslLot = txtPloviKontrSer.Text
        Return True
    End Function
    Private Function txtSifArt2_Izlez() As Boolean
        NajdiDodPolinja(txtSifArt2.Text, txtSifArt2.ImaPromena, 2)
        PrikDodPolinja2()
        Return True
    End Function

    Private Sub txtSifArt_ImamVrednost() Handles txtSifArt.ImamPrivrVrednost
        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena, 1)
        PrikDodPolinja()
    End Sub

    Private Sub txtSifArt2_ImamVrednost() Handles txtSifArt2.ImamPrivrVrednost
        NajdiDodPolinja(txtSifArt2.Text, txtSifArt2.ImaPromena, 2)
        PrikDodPolinja2()
    End Sub
    ''' <summary>
    ''' On each row change the grid refreshes the article's extra fields, packaging and totals. The
    ''' difference label is recomputed after PrikSumi because it reads the label that call just
    ''' wrote. A row without a token gets a new one shown in txtTokenKontr.
    ''' </summary>
    Private Sub lstStavki_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstStavki.VoNovaRedica
        NajdiDodPolinja(lstStavki.Pole("sifart"), False, 1)
        PrikDodPolinja()
        PresmPakuv()
        PrikSumi(lstStavki, lblDokVr, lblMagVr, chkSoDanokProiz.Checked, chkMagSoDanokProiz.Checked, True)
        PrikRazl()
        If lstStavki.Pole("tokenkontr").Trim = "" Then
            txtTokenKontr.Text = TokenKontr.DajNov
        End If
    End Sub

    Private Sub lstStavki2_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstStavki2.VoNovaRedica
        NajdiDodPolinja(lstStavki2.Pole("sifart"), False, 2)
        PrikDodPolinja2()
        PresmPakuv2()
        PrikSumi(lstStavki2, lblDokVr2, lblMagVr2, chkSoDanokTros.Checked, chkMagSoDanokTros.Checked, False)
        PrikRazl()
        If lstStavki2.Pole("tokenkontr").Trim = "" Then
            txtTokenKontr2.Text = TokenKontr.DajNov
        End If
    End Sub

    ''' <summary>
    ''' "P" warehouse total minus "T" document total, both read back from labels, so it is only
    ''' current after PrikSumi has run for both grids; for example 1000.00 minus 850.00 shows
    ''' 150.00.
    ''' </summary>
    Private Sub PrikRazl()
        lblRazlVr.Text = (Konv.TxtVoDec(lblMagVr.Text) - Konv.TxtVoDec(lblDokVr2.Text)).ToString(bSumaFormat)
    End Sub

    ''' <summary>
    ''' Totals rows 1 to BrojNaRedici through IznosRed with both BaraSoDan arguments False, so
    ''' amounts are requested without tax. Each total is rounded to bZaokrSumaDok places and shown
    ''' with bSumaFormat.
    ''' </summary>
    Private Sub PrikSumi(ByVal lstOpst As NasLstEd, ByVal wlblDokVr As Label, ByVal wlblMagVr As Label, ByVal SoDanDok As Boolean, ByVal SoDanMag As Boolean, ByVal ObicniotBezDvojkata As Boolean)
        Dim lastok As Integer = lstOpst.BrojNaRedici
        Dim ix As Integer
        Dim IznosDok, IznosMag, Danok1, Danok2 As Decimal
        Dim SumaDok As Decimal = 0
        Dim SumaMag As Decimal = 0
        Dim SumaDanokVo As Decimal = 0
        Dim SumaDanokIzvan As Decimal = 0
        For ix = 1 To lastok
            IznosRed(IznosDok, IznosMag, lstOpst, ix, False, False, Danok1, Danok2, SoDanDok, SoDanMag, ObicniotBezDvojkata)
            SumaDok += IznosDok
            SumaMag += IznosMag
            SumaDanokVo += Danok1
            SumaDanokIzvan += Danok2
        Next ix
        SumaDanokVo = Decimal.Round(SumaDanokVo, 2)
        SumaDanokIzvan = Decimal.Round(SumaDanokIzvan, 2)
        SumaDok = Decimal.Round(SumaDok, bZaokrSumaDok)
        SumaMag = Decimal.Round(SumaMag, bZaokrSumaDok)
        wlblDokVr.Text = SumaDok.ToString(bSumaFormat)
        wlblMagVr.Text = SumaMag.ToString(bSumaFormat)
    End Sub

    ''' <summary>
    ''' The Bara flags give the wanted price form and the wSo flags the stored one; the coefficient
    ''' converts between them. For example, posn 18, a tax-included price of 118 and tax-free wanted
    ''' give Koef 1/1.18, so 2 units make 200.00. Tax is computed from cena alone, without the
    ''' coefficient, and goes to Danok1 when the rate exceeds bGranDanok, otherwise to Danok2.
    ''' </summary>
    Private Sub IznosRed(ByRef IznosDok As Decimal, ByRef IznosMag As Decimal, ByVal lstOpst As NasLstEd, ByVal KojRed As Integer, ByVal BaraSoDanDok As Boolean, ByVal BaraSoDanMag As Boolean, ByRef Danok1 As Decimal, ByRef Danok2 As Decimal, ByVal wSoDanDok As Boolean, ByVal wSoDanMag As Boolean, ByVal ObicniotBezDvojkata As Boolean)
        'wso_danok = Kakva slika treba da ima
        'bara_so_dan = Kakva slika sakam
        Dim Prodolz, Cena, PosnProcent, PCena As Decimal
        PosnProcent = Konv.TxtVoDec(lstOpst.Pole("posn", KojRed))
        With lstOpst
            Dim KoefDok, KoefMag, Kolic2 As Decimal
            Dim nSifra As String = lstOpst.Pole("sifart", KojRed).Trim
            ' Rows without an article contribute zero to every sum.
            If nSifra = "" Then
                IznosDok = 0.0
                IznosMag = 0.0
                Danok1 = 0.0
                Danok2 = 0.0
            Else
                If BaraSoDanDok Then
                    If wSoDanDok Then
                        KoefDok = 1
                    Else
                        KoefDok = 1 + PosnProcent / 100
                    End If
                Else
                    If wSoDanDok Then
                        KoefDok = 1 / (1 + PosnProcent / 100)
                    Else
                        KoefDok = 1
                    End If
                End If
                If BaraSoDanMag Then
                    If wSoDanMag Then
                        KoefMag = 1
                    Else
                        KoefMag = 1 + PosnProcent / 100
                    End If
                Else
                    If wSoDanMag Then
                        KoefMag = 1 / (1 + PosnProcent / 100)
                    Else
                        KoefMag = 1
                    End If
                End If
                Kolic2 = Konv.TxtVoDec(lstOpst.Pole("kolic", KojRed))
                ' For the "P" grid (ObicniotBezDvojkata True) of a new order under ZapisPrik1Tros
                ' "D", quantity counts as 1, so the amounts equal one unit's price.
                If ObicniotBezDvojkata AndAlso ZapisPrik1Tros = "D" AndAlso MojRabNal.SostObj = SostDataObj.DefiniranNov Then
                    Kolic2 = 1
                End If
                Cena = Konv.TxtVoDec(lstOpst.Pole("cena", KojRed))
                PCena = Konv.TxtVoDec(lstOpst.Pole("pcena", KojRed))
                'za danok
                If PosnProcent > bGranDanok Then
                    Danok2 = 0.0
                    Danok1 = (Kolic2 * Cena * PosnProcent) / 100
                Else
                    Danok1 = 0.0
                    Danok2 = (Kolic2 * Cena * PosnProcent) / 100
                End If
                IznosDok = Decimal.Round(Kolic2 * Cena * KoefDok, bZaokrStavkaDok)
                IznosMag = Decimal.Round(Kolic2 * PCena * KoefMag, bZaokrStavkaDok)
            End If
        End With
    End Sub

End Class
