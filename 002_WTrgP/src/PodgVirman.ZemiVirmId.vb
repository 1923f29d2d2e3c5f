' Event handlers for a data-entry form. ZemiVirmId loads one stored record by ID through the
' sp_PodigniVirmani procedure, fills the fields and splits three digit strings into parts. Each
' party-code field looks up that party's banks when it is validated. Two checkboxes switch the
' main command button between save, delete and print modes, and grid rows are summed into two
' labels. KomBanSif picks one of two bank lookup styles, the bBese* fields remember which code
' each bank list was last built for, and bGridAktiven, set by the Enter handlers that
' DodajHandleri attaches, decides MozePreviewNavig.
Imports System.Data.SqlClient
Partial Public Class PodgVirman
    Inherits PodgOpst
#Region " Windows Form Designer generated code "

    'General/Declarations Event Procedures
    Private Sub opt50_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opt50.CheckedChanged
        ' The handler acts only when this option becomes checked, not when it is cleared. It swaps
        ' the PP40 group for the PP50 group, hides the Pov_Prim field and shows the recipient and
        ' recipient-bank controls.
        If opt50.Checked = True Then
            txtPovPrim.Visible = False : lblPovPrim.Visible = False
            txtCel.Text = tekstPP50
            grboxPP40.Visible = False : grboxPP50.Visible = True
            txtPovPrim.Visible = False : txtNacin.Visible = True
            txtPrimac.Visible = True : lblPrimac.Visible = True
            lblPBanka.Visible = True : optPBanka1.Visible = True : optPBanka2.Visible = True
            lblPSifra_Ban.Visible = True : lstPBan.Visible = True
            PrikaziCistoNaslov()
        End If
    End Sub

    Private Sub txtPriha_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPriha.Validated
        ' A part that is exactly "0" is shown blank, so "0" and an empty field look the same
        ' afterwards; "00" is left as typed.
        If txtPriha.Text = "0" Then txtPriha.Text = ""
    End Sub

    Private Sub txtPrihb_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrihb.Validated
        If txtPrihb.Text = "0" Then txtPrihb.Text = ""
    End Sub

    Private Sub txtNalog_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNalog.Validated
        If txtNalog.Text.Trim = "" Then lblImeNalog.Text = ""
        ' Any KomBanSif other than "D" reads the party record and offers its two bank accounts as
        ' a pair of options. "D" rebuilds a bank list for the code instead.
        If KomBanSif <> "D" Then
            Dim kom As New BazaKomint, go As Greski
            ' When no existing record matches the code, the bank options keep whatever they showed
            ' before.
            If kom.Podigni(txtNalog.Text.Trim, PodigniOpcii.Postoecki, go) Then
                sBanka1 = kom.Banka : sBanka2 = kom.Banka2
                optBanka1.Text = sBanka1 : optBanka2.Text = sBanka2
                ' The second bank is chosen only when the first is empty and the second is not.
                ' Otherwise the first is chosen, even when both are empty.
                If sBanka1 = "" And sBanka2 <> "" Then optBanka2.Checked = True Else optBanka1.Checked = True
            End If
        Else
            Dim tt As String = txtNalog.Text.Trim
            ' The bank list is rebuilt only when the code differs from the one last loaded.
            If bBeseBan <> tt Then
                lstBan.BrisiCelaLista()
                bBeseBan = ""
                ' The cache is set only after a successful rebuild for a non-empty code, so
                ' clearing the field leaves the list empty and the cache blank.
                If tt <> "" Then UnvKomBanki.KomObjZemi(tt, lstBan) : bBeseBan = txtNalog.Text.Trim
            End If
        End If
    End Sub

    Private Sub txtNalog1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNalog1.Validated
        ' Same two-branch lookup as txtNalog_Validated, but it drives the A-suffixed bank options,
        ' lstBan1 and its own cache bBeseBan1. It does not clear a name label on empty input.
        If KomBanSif <> "D" Then
            Dim kom As New BazaKomint, go As Greski
            If kom.Podigni(txtNalog1.Text.Trim, PodigniOpcii.Postoecki, go) Then
                sBanka1 = kom.Banka : sBanka2 = kom.Banka2
                optBankaA1.Text = sBanka1 : optBankaA2.Text = sBanka2
                If sBanka1 = "" And sBanka2 <> "" Then optBankaA2.Checked = True Else optBankaA1.Checked = True
            End If
        Else
            Dim tt As String = txtNalog1.Text.Trim
            If bBeseBan1 <> tt Then
                lstBan1.BrisiCelaLista()
                bBeseBan1 = ""
                If tt <> "" Then UnvKomBanki.KomObjZemi(tt, lstBan1) : bBeseBan1 = txtNalog1.Text.Trim
            End If
        End If
    End Sub

    Private Sub cmdXML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdXML.Click
        ' Each XML file is first passed to its Promeni routine and only then loaded into its grid
        ' (Virmani.xml into grd_Data, Pret.xml into grd_Pret), before OpstiPodatoci runs.
        PromeniXML("Virmani.xml") : PromeniXMLF("Pret.xml")
        PodigniXML("Virmani.xml", grd_Data) : PodigniXMLF("Pret.xml", grd_Pret)
        OpstiPodatoci()
    End Sub

    Private Sub grd_data_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grd_Data.MouseDown
        Dim Pom As DataGrid.HitTestInfo, iRow As Integer
        ' HitTest maps the mouse point to a grid region. The row number is read only for cells and
        ' row headers, the regions that belong to a data row.
        Pom = grd_Data.HitTest(e.X, e.Y)
        If Pom.Type = DataGrid.HitTestType.Cell Or Pom.Type = DataGrid.HitTestType.RowHeader Then
            iRow = Pom.Row()
        End If
    End Sub

    Private Sub txtBrKopii_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrKopii.Validated
        ' A blank or "0" entry becomes 1 before the range check, so the conversion below always
        ' sees a value.
        If txtBrKopii.Text.Trim = "" Or txtBrKopii.Text = "0" Then txtBrKopii.Text = "1"
        ' Counts above 10 need confirmation. For example, 12 keeps its value only if the br_kopii
        ' prompt is answered yes; otherwise it is reset to 1.
        If Convert.ToInt32(txtBrKopii.Text.Trim) > 10 Then
            If Msg.Norrelor("br_kopii", DaNe.Da) = False Then
                txtBrKopii.Text = "1"
            End If
        End If
    End Sub

    Private Sub txtPrimac_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPrimac.Validated
        If txtPrimac.Text.Trim = "" Then lblImePrimac.Text = ""
        ' Recipient counterpart of txtNalog_Validated. It fills sPBanka1/sPBanka2, the optPBanka
        ' pair and lstPBan, caching the code in bPBeseBan.
        If KomBanSif <> "D" Then
            Dim kom As New BazaKomint, go As Greski
            If kom.Podigni(txtPrimac.Text.Trim, PodigniOpcii.Postoecki, go) Then
                sPBanka1 = kom.Banka : sPBanka2 = kom.Banka2
                optPBanka1.Text = sPBanka1 : optPBanka2.Text = sPBanka2
                If sPBanka1 = "" And sPBanka2 <> "" Then optPBanka2.Checked = True Else optPBanka1.Checked = True
            End If
        Else
            Dim tt As String = txtPrimac.Text.Trim
            If bPBeseBan <> tt Then
                lstPBan.BrisiCelaLista()
                bPBeseBan = ""
                If tt <> "" Then UnvKomBanki.KomObjZemi(tt, lstPBan) : bPBeseBan = txtPrimac.Text.Trim
            End If
        End If
    End Sub

    Private Sub optBankaA1_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optBankaA1.CheckStateChanged
        ' Each pair of bank options is kept mutually exclusive by these handlers. Unchecking the
        ' partner fires its own handler, which does nothing because that partner is then
        ' unchecked.
        If optBankaA1.Checked = True Then
            optBankaA2.Checked = False
        End If
    End Sub

    Private Sub optBankaA2_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optBankaA2.CheckStateChanged
        If optBankaA2.Checked = True Then
            optBankaA1.Checked = False
        End If
    End Sub

    Private Sub optBanka1_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optBanka1.CheckStateChanged
        If optBanka1.Checked = True Then
            optBanka2.Checked = False
        End If
    End Sub

    Private Sub optBanka2_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optBanka2.CheckStateChanged
        If optBanka2.Checked = True Then
            optBanka1.Checked = False
        End If
    End Sub

    Private Sub optpBanka1_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPBanka1.CheckStateChanged
        If optPBanka1.Checked = True Then
            optPBanka2.Checked = False
        End If
    End Sub

    Private Sub optpBanka2_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPBanka2.CheckStateChanged
        If optPBanka2.Checked = True Then
            optPBanka1.Checked = False
        End If
    End Sub

    Private Sub optbanNalIOS1_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optBanNalIOS1.CheckStateChanged
        If optBanNalIOS1.Checked = True Then
            optBanNalIOS2.Checked = False
        End If
    End Sub

    Private Sub optbanNalIOS2_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optBanNalIOS2.CheckStateChanged
        If optBanNalIOS2.Checked = True Then
            optBanNalIOS1.Checked = False
        End If
    End Sub

    Private Sub optBanKupIOS1_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optBanKupIOS1.CheckStateChanged
        If optBanKupIOS1.Checked = True Then
            optBanKupIOS2.Checked = False
        End If
    End Sub

    Private Sub optBanKupIOS2_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optBanKupIOS2.CheckStateChanged
        If optBanKupIOS2.Checked = True Then
            optBanKupIOS1.Checked = False
        End If
    End Sub

    Public Overloads Sub ZemiVirmId(ByVal VirmId As Integer)
        Dim sBanN As String = ""
        Dim sBanP As String = ""
        ' The ID is shown even when it is zero or negative, and the label is later compared with
        ' "prazen" in chSamoSave_CheckedChanged.
        lblVirID.Text = VirmId.ToString
        ' Only a positive ID loads a stored record and offers deletion. Zero or less sets the form
        ' up for a new entry.
        If VirmId > 0 Then
            chBrisi.Visible = True
            chSamoSave.Text = " " & resTek.GetStrRob("priv-izmena")

            Dim mCmd As New SqlCommand, mRead As SqlDataReader
            With mCmd
                .Connection = cn : .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniVirmani"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@VirID", VirmId))
                ' The reader is opened on the shared connection cn and is closed in the Finally
                ' below even if filling a field throws.
                mRead = .ExecuteReader
            End With
            With mRead
                Try
                If .Read Then
                    ' Only the first row is used. Any code other than PP10, PP40 or PP50,
                    ' including an empty one, selects opt30.
                    Select Case Konv.ObjVoStr(mRead.Item("Sifra_Virman"))
                        Case "PP10" : opt10.Checked = True
                        Case "PP40" : opt40.Checked = True
                        Case "PP50" : opt50.Checked = True
                        Case Else : opt30.Checked = True
                    End Select
                    txtNalog.Text = Konv.ObjVoStr(mRead.Item("Sifra_Nal"))
                    txtPrimac.Text = Konv.ObjVoStr(mRead.Item("Sifra_Prim"))
                    txtIznos.Text = Konv.ObjVoStr(mRead.Item("Iznos"))
                    txtPovNal.Text = Konv.ObjVoStr(mRead.Item("Pov_Nal"))
                    txtPovPrim.Text = Konv.ObjVoStr(mRead.Item("Pov_Prim"))
                    txtCel.Text = Konv.ObjVoStr(mRead.Item("Cel"))
                    txtDatum.Value = Konv.ObjVoDate(mRead.Item("Dat_Upl"))
                    txtDatVal.Value = Konv.ObjVoDate(mRead.Item("Dat_Val"))
                    ' A value date equal to the date DatVre.PrvDatumGod returns for "01/01/2003"
                    ' is replaced by the payment date, so the two pickers match.
                    If txtDatVal.Value = DatVre.PrvDatumGod("01/01/2003") Then txtDatVal.Value = txtDatum.Value
                    txtSifra.Text = Konv.ObjVoStr(mRead.Item("Sifra"))
                    txtNacin.Text = Konv.ObjVoStr(mRead.Item("Nacin"))
                    ' Any exception while reading Prioritet is swallowed so the rest of the record
                    ' still loads. One example is a result set without that column, which makes
                    ' the reader's Item lookup throw.
                    Try
                        txtPrioritet.Text = Konv.ObjVoStr(mRead.Item("Prioritet"))
                    Catch
                    End Try
                    ' The bank names are kept in locals until the bank lists are rebuilt below,
                    ' because they can only be selected after that.
                    sBanN = Konv.ObjVoStr(mRead.Item("Banka_Nal"))
                    sBanP = Konv.ObjVoStr(mRead.Item("Banka_Prim"))

                    Dim MojBroj As String = ""
                    MojBroj = Konv.ObjVoStr(mRead.Item("Uplatna"))
                    ' Uplatna is split 3/3/5. For "12345678901" the parts are "123", "456" and
                    ' "78901". For "12345" they are "123" and "45" (Math.Min(3, 2) = 2), and the
                    ' third field is left unchanged.
                    If MojBroj <> "" Then
                        If MojBroj.Length > 2 Then txtUpla.Text = MojBroj.Substring(0, 3)
                        If MojBroj.Length > 3 Then txtUplb.Text = MojBroj.Substring(3, Math.Min(3, MojBroj.Length - 3))
                        If MojBroj.Length > 6 Then txtUplc.Text = MojBroj.Substring(6, Math.Min(5, MojBroj.Length - 6))
                    End If
                    MojBroj = Konv.ObjVoStr(mRead.Item("Budzet"))
                    If MojBroj <> "" Then
                        ' Budzet is split 10/3/2, so a 15-character value fills all three parts. A
                        ' value of 10 or fewer characters fills only the first part, and the
                        ' others keep their old text.
                        If MojBroj.Length > 9 Then txtBuga.Text = MojBroj.Substring(0, 10)
                        If MojBroj.Length > 10 Then txtBugb.Text = MojBroj.Substring(10, Math.Min(3, MojBroj.Length - 10))
                        If MojBroj.Length > 13 Then txtBugc.Text = MojBroj.Substring(13, Math.Min(2, MojBroj.Length - 13))
                    End If
                    MojBroj = Konv.ObjVoStr(mRead.Item("Prihodna"))
                    If MojBroj <> "" Then
                        ' Prihodna is split 6/2. For "12345678" the parts are "123456" and "78",
                        ' and a 7-character value gives a one-character second part.
                        If MojBroj.Length > 5 Then txtPriha.Text = MojBroj.Substring(0, 6)
                        If MojBroj.Length > 6 Then txtPrihb.Text = MojBroj.Substring(6, Math.Min(2, MojBroj.Length - 6))
                    End If
                End If
                Finally
                .Close()
                End Try
            End With
            ' Clearing the caches makes the two validation handlers rebuild their bank lists even
            ' when the loaded code equals the one already shown. They are called directly because
            ' setting Text does not raise Validated.
            bBeseBan = "" : bPBeseBan = ""
            txtNalog_Validated(Nothing, Nothing) : txtPrimac_Validated(Nothing, Nothing)
            ' The stored bank names are matched by part of the name, and only after the lists
            ' above are rebuilt for the loaded codes.
            lstBan.OdberiZapisPoDelOdIme(sBanN) : lstPBan.OdberiZapisPoDelOdIme(sBanP)
            MojTabCel.SelectedTab = MojTabOsnoven
        Else
            chBrisi.Visible = False
            chSamoSave.Text = " " & resTek.GetStrRob("priv-vnes")
        End If
    End Sub

    Private Sub txtIDOd_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIDOd.Validated
        ' Copying the start ID into the end ID makes a range of one record the default, which the
        ' user can then widen.
        txtIDDo.Text = txtIDOd.Text
    End Sub

    Private Sub chSamoSave_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chSamoSave.CheckedChanged
        If chSamoSave.Checked = True Then
            ' Save and delete modes exclude each other. Clearing chBrisi first may fire its
            ' handler, which resets the image and text to print mode, so the save image and text
            ' are set after it to win.
            chBrisi.Checked = False : SamoSave = DaNe.Da
            ' The button text reads as an edit unless the ID label holds "prazen", in which case
            ' it reads as a new entry.
            If lblVirID.Text.Trim <> "prazen" Then
                cmdPrikazi.Text = resTek.GetStrRob("priv-izmena")
            Else
                cmdPrikazi.Text = resTek.GetStrRob("priv-vnes")
            End If
            PostaviSlika("save.ico")
        Else
            SamoSave = DaNe.Ne
            PostaviSlika("printers2.ico")
            cmdPrikazi.Text = resTek.GetStrRob("p-pecati")
        End If
    End Sub

    Private Sub chBrisi_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chBrisi.CheckedChanged
        If chBrisi.Checked = True Then
            ' Mirror of chSamoSave_CheckedChanged. Clearing chSamoSave first lets its print-mode
            ' reset run before the delete image and text are applied.
            chSamoSave.Checked = False : SamoBrisi = DaNe.Da
            PostaviSlika("Rec1.ico")
            cmdPrikazi.Text = chBrisi.Text
        Else
            SamoBrisi = DaNe.Ne
            PostaviSlika("printers2.ico")
            cmdPrikazi.Text = resTek.GetStrRob("p-pecati")
        End If
    End Sub

    Private Sub PostaviSlika(ByVal ImeDat As String)
        Dim stara As Image = cmdPrikazi.Image
        ' The new image is loaded from the executable's folder before the old one is disposed, so
        ' the button never holds a disposed image. Image.FromFile throws if the file is missing,
        ' leaving the old image in place.
        cmdPrikazi.Image = Image.FromFile(PatekaExe & ImeDat)
        If stara IsNot Nothing Then stara.Dispose()
    End Sub

    ''' <summary>
    ''' Each Enter handler here selects the whole field, so typing replaces a part of a split number
    ''' instead of inserting into it.
    ''' </summary>
    Private Sub txtUpla_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUpla.Enter
        txtUpla.SelectAll()
    End Sub

    Private Sub txtUplb_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUplb.Enter
        txtUplb.SelectAll()
    End Sub

    Private Sub txtUplc_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUplc.Enter
        txtUplc.SelectAll()
    End Sub

    Private Sub txtBuga_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBuga.Enter
        txtBuga.SelectAll()
    End Sub

    Private Sub txtBugb_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBugb.Enter
        txtBugb.SelectAll()
    End Sub

    Private Sub txtBugc_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBugc.Enter
        txtBugc.SelectAll()
    End Sub

    Private Sub txtPriha_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPriha.Enter
        txtPriha.SelectAll()
    End Sub

    Private Sub txtPrihb_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPrihb.Enter
        txtPrihb.SelectAll()
    End Sub

    Private Sub txtPrimac_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPrimac.KeyDown
        ' F10 works only in opt30 mode with a non-empty recipient code. It fills the amount from
        ' the code's balance.
        If opt30.Checked = True Then
            If txtPrimac.Text <> "" Then
                If e.KeyCode = Keys.F10 Then
                    Dim mCmd As New SqlCommand
                    Dim iSaldo As Decimal, iSaldoDosp As Decimal
                    txtIznos.Text = ""
                    With mCmd
                        .Connection = cn : .CommandType = CommandType.StoredProcedure
                        .CommandText = "sp_SaldoDob"
                        .Parameters.Clear()
                        ' @Kto is sent as DBNull, and both balances come back as output decimals
                        ' with scale 2, initialised to 0 before the call.
                        .Parameters.Add(New SqlParameter("@Sifra_Kup", txtPrimac.Text))
                        .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
                        .Parameters.Add(New SqlParameter("@Saldo", SqlDbType.Decimal))
                        .Parameters("@Saldo").Direction = ParameterDirection.Output
                        .Parameters("@Saldo").Scale = 2
                        .Parameters("@Saldo").Value = 0
                        .Parameters.Add(New SqlParameter("@SaldoDosp", SqlDbType.Decimal))
                        .Parameters("@SaldoDosp").Direction = ParameterDirection.Output
                        .Parameters("@SaldoDosp").Scale = 2
                        .Parameters("@SaldoDosp").Value = 0
                        .ExecuteNonQuery()
                        iSaldo = Konv.ObjVoDec(.Parameters("@Saldo").Value)
                        iSaldoDosp = Konv.ObjVoDec(.Parameters("@SaldoDosp").Value)
                    End With
                    ' Only the SaldoDosp output fills the amount; iSaldo is read but not shown.
                    txtIznos.Text = Konv.ObjVoStr(iSaldoDosp)
                    ' The amount's Validated handler is called directly because assigning Text
                    ' does not raise it. Focus then returns to the amount for editing.
                    txtIznos_Validated(Nothing, Nothing)
                    txtIznos.Focus()
                End If
            End If
        End If
    End Sub

    Private Sub DodajHandleri()
        ' Text boxes directly inside grboxOsn mark the grid inactive on entry, and those directly
        ' inside pnlStavki mark it active. Nested containers are not searched, because Controls
        ' lists only direct children.
        DodajHandleriBlok(grboxOsn)
        For Each pom As Control In pnlStavki.Controls : If TypeOf pom Is OpstTextBox Then AddHandler pom.Enter, AddressOf Pole_Enter1
        Next
    End Sub

    Private Sub DodajHandleriBlok(ByVal MojBlok As Control)
        For Each pom As Control In MojBlok.Controls : If TypeOf pom Is OpstTextBox Then AddHandler pom.Enter, AddressOf Pole_Enter
        Next
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Private Sub txtNalIOS_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNalIOS.Validated
        If KomBanSif <> "D" Then
            Dim kom As New BazaKomint, go As Greski
            ' Unlike the other lookups, this one and txtSifra_kup_Validated use the untrimmed
            ' text. They also write the same sPBanka1/sPBanka2 fields that txtPrimac_Validated
            ' fills, so those fields hold the banks of whichever of the three was validated last.
            If kom.Podigni(txtNalIOS.Text, PodigniOpcii.Postoecki, go) Then
                sPBanka1 = kom.Banka : sPBanka2 = kom.Banka2
                optBanNalIOS1.Text = sPBanka1 : optBanNalIOS2.Text = sPBanka2
                If sPBanka1 = "" And sPBanka2 <> "" Then optBanNalIOS2.Checked = True Else optBanNalIOS1.Checked = True
            End If
        Else
            Dim tt As String = txtNalIOS.Text
            If bPIOSBeseBan <> tt Then
                lstBanNalIOS.BrisiCelaLista()
                bPIOSBeseBan = ""
                If tt <> "" Then UnvKomBanki.KomObjZemi(tt, lstBanNalIOS) : bPIOSBeseBan = txtNalIOS.Text
            End If
        End If
    End Sub

    Private Sub txtSifra_kup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_kup.Validated
        ' When the party code changes from a previously stored non-empty bStKom, the item list is
        ' cleared before the bank lookup.
        If bStKom <> "" And bStKom <> txtSifra_kup.Text Then MojList.BrisiLista()
        If KomBanSif <> "D" Then
            Dim kom As New BazaKomint, go As Greski
            If kom.Podigni(txtSifra_kup.Text, PodigniOpcii.Postoecki, go) Then
                sPBanka1 = kom.Banka : sPBanka2 = kom.Banka2
                optBanKupIOS1.Text = sPBanka1 : optBanKupIOS2.Text = sPBanka2
                If sPBanka1 = "" And sPBanka2 <> "" Then optBanKupIOS2.Checked = True Else optBanKupIOS1.Checked = True
            End If
        Else
            Dim tt As String = txtSifra_kup.Text
            If bNIOSBeseBan <> tt Then
                lstBanKupIOS.BrisiCelaLista()
                bNIOSBeseBan = ""
                If tt <> "" Then UnvKomBanki.KomObjZemi(tt, lstBanKupIOS) : bNIOSBeseBan = txtSifra_kup.Text
            End If
        End If
    End Sub

    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Preview navigation is allowed only while focus was last entered into a field outside the
        ' item grid panel, as tracked by bGridAktiven.
        If bGridAktiven = True Then Return False Else Return True
    End Function

    Private Sub MojList_VoNovaRedica(ByVal Kojaredica As Integer) Handles MojList.VoNovaRedica
        ' Moving to another list row refreshes the two sum labels without the grand totals.
        PrikSumi(False)
    End Sub

    Private Sub PrikSumi(ByVal SoVkupno As Boolean)
        Dim i As Integer, VDolzi As Decimal = 0D, VPobaruva As Decimal = 0D
        Dim Dolzi As Decimal = 0D, Pobaruva As Decimal = 0D
        ' Rows are numbered from 1 to BrojNaRedici, and a row with both amounts zero is skipped
        ' entirely. For example, rows (100, 0, "+"), (0, 50, "") and (20, 30, "+") give labels 120
        ' and 30.
        For i = 1 To MojList.BrojNaRedici
            If Konv.TxtVoDec(MojList.Pole("dolzi", i)) <> 0 OrElse _
            Konv.TxtVoDec(MojList.Pole("pobaruva", i)) <> 0 Then
                If SoVkupno Then
                    VDolzi = VDolzi + Convert.ToDecimal(MojList.Pole("dolzi", i))
                    VPobaruva = VPobaruva + Convert.ToDecimal(MojList.Pole("pobaruva", i))
                End If
                If MojList.Pole("plus", i) = "+" Then
                    Dolzi = Dolzi + Convert.ToDecimal(MojList.Pole("dolzi", i))
                    Pobaruva = Pobaruva + Convert.ToDecimal(MojList.Pole("pobaruva", i))
                End If
            End If
        Next
        ' The labels show only the "+"-marked sums, formatted with the same bIznosFormat used by
        ' the entry fields in PostaviNumParam.
        lblsDolzi.Text = Dolzi.ToString(bIznosFormat)
        lblsPobaruva.Text = Pobaruva.ToString(bIznosFormat)
    End Sub

    Private Sub PostaviNumParam()
        ' Both amount fields get identical PostaviFormat arguments, so debit and credit entries
        ' follow the same format as the sum labels.
        txtDolzi.PostaviFormat(2, 2, 1000000000, bIznosFormat)
        txtPobaruva.PostaviFormat(2, 2, 1000000000, bIznosFormat)
    End Sub

#End Region

End Class
