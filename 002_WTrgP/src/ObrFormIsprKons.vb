''' <summary>
''' Loads, for one org unit and date range, the rows returned by the stored procedure
''' sp_daj_Neisporac_Kons into an editable grid, lets the user mark rows with "+" and a quantity,
''' and saves the marked rows as one new BazaDokr document. F4 or the show button runs CistoPrik,
''' which clears the grid with Odnovo and refills it through PodigniNefakturirani. The "+" key
''' handler, the quantity exit callback and PresmVredn validate the current row, and PresmSuma keeps
''' the marked total in lbltxtSuma. IzvrsiObrabotka goes through CistaObrab, CistoFormDok,
''' NapraviDokr and AdjStavki to build and save the document, then reloads the grid. Enter handlers
''' flip the shared flag bGridAktiven, which decides whether MozePreviewNavig allows preview
''' navigation.
''' </summary>
Public Class ObrFormIsprKons

    ''' <summary>
    ''' Set to True when a text box inside pnlStavki receives focus and to False when a text box,
    ''' date box or button in grboxOsn does; MozePreviewNavig is its only reader.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' Created in DrugoLoad and shown and cleared around each load in CistoPrik, so CistoPrik must
    ''' not run before DrugoLoad has assigned it.
    ''' </summary>
    Protected PorakaCekajTemp As JaviPor
    Protected PorakaCekajPredl As JaviPor

    ''' <summary>
    ''' Read and trimmed once per form instance; NapraviDokr uses it as the new document's type and
    ''' falls back to "6" when it is empty.
    ''' </summary>
    Private TipdRazdolzKons As String = TekParam.ZemiStr("TipD_Razdolz_Kons").Trim

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Function ImaPonisti() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Builds the upper group, the hidden print group and the grid panel. The grid's column keys
    ''' are the names Pole looks up in PresmSuma, CistaObrab and ImaNestoBelezeno, so a renamed key
    ''' must be changed in those places too.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        Dim pnArt4, pnArt6, pnArt9, pnArt10 As Drawing.Font

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", TocnaVisina, TekProm.fontTekNum, 9, 1100)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        Me.KonfPrvGoreY = 2
        Me.EscapeZatvoriForma = False

        Me.NovGroup(grboxOsn)
        Me.DodPoleOpis("orged-kons", 3, lblSifOe, txtSifOe, lblImeOe, 8)
        Me.DodPoleOpis("komint", 6, lblKom, txtKom, lblImeKom, 30)

        Me.DodPole("m-datdok", 8, lblDatumOd, txtDatumOd)
        txtDatumOd.Value = DatVre.PrvDatumGod(Date.Today)
        Me.DodPoleDesnoBezLbl(8, txtDatumDo, lblDatumOd, 23)
        ' The range defaults to today as its end date; both values go unchanged to the stored
        ' procedure as @Datum_Dok_Od and @Datum_Dok_Do.
        txtDatumDo.Value = Date.Today

        DodPoleDesnoBezLbl(20, cmdPrik, lblDatumOd, 45)
        With Me.cmdPrik
            ' Raised 10 pixels and made 10 pixels taller to fit the font, which is 3 points larger
            ' than the form's; the F4 in the caption matches Me_KeyDown.
            .Top = .Top - 10
            .Height = .Height + 10
            .Font = New System.Drawing.Font(.Font.Name, Me.Font.Size + 3.0!)
            .Text = resTek.GetStrRob("m-prikazi") + " (F4)"
        End With

        DodPoleDesnoBezLbl(12, lbltxtSuma, lblDatumOd, 32)
        With lbltxtSuma
            .BorderStyle = BorderStyle.FixedSingle
            ' Moved to 10 pixels right of the end date, which replaces the left position
            ' DodPoleDesnoBezLbl gave it.
            .Left = txtDatumDo.Left + txtDatumDo.Width + 10
            .BorderStyle = BorderStyle.FixedSingle
            .TextAlign = ContentAlignment.MiddleRight
            .Font = New Font(TekProm.fontTekNum, 11, FontStyle.Regular)
        End With

        Me.ZavrsiGroup(990)

        Me.NovGroupRadio(Me.grboxPec, Me, "p-pecati")
        Me.DodPoleRadio("p-ne", Me.optNisto)
        Me.DodPoleRadio("preview", Me.optEkr)
        Me.DodPoleRadio("print", Me.optPrn)
        Me.DodPole("p-br_kopii", 3, Me.lblKopii, Me.txtKopii)
        Me.ZavrsiGroupRadio(250)

        Me.NovBezGroup()
        Me.DodLabelaMe("help-mark", Me.lblLegenda)
        Me.lblLegenda.Font = New Drawing.Font(Me.lblLegenda.Font.Name, 12.0!, Drawing.FontStyle.Regular)
        lblLegenda.Top = grboxOsn.Top + grboxOsn.Height + 2

        pnArt10 = New System.Drawing.Font(TekProm.fontTek, 10.0!)
        pnArt6 = New System.Drawing.Font(TekProm.fontTekNum, 10.0!)
        pnArt4 = New System.Drawing.Font(TekProm.fontTekNum, 10.0!)
        pnArt9 = New System.Drawing.Font(TekProm.fontTekNum, 9.0!)

        With pnlStavki
            .Location = New System.Drawing.Point(5, 120)
            .Size = New System.Drawing.Size(1080, 350)
        End With

        ' The grid sits inside pnlStavki; its row cells are edited through the text boxes bound to
        ' each column below.
        Me.MojList = New NasLstEd("MojLstFakt", 1, 2, 1070, 370, Nothing, True, pnArt4, pnArt10)
        With Me.MojList
            .TabIndex = 0
            .MozeBrisenjeRed = False
            Call .PocniCrtanje()
            .SpecFontKoloni = True
            ' The fifth argument is False only here and for "kolicsega", the two columns whose
            ' values the key handler and PresmVredn write.
            .DodajKolona("plus", "+-", Me.txtPlus, 30, False, Nothing)
            Call .DodajKolona("oedokbroj", resTek.GetStrRob("m-interen"), Me.txtOeDokBroj, 90, True, Nothing)
            Call .DodajKolona("identif", resTek.GetStrRob("mp-Identif_br"), Me.txtIdentif_Br, 90, True, Nothing)
            Call .DodajKolona("datum", resTek.GetStrRob("datum"), Me.txtDatum, 80, True, Nothing)
            Call .DodajKolona("sifra_art", resTek.GetStrRob("p-art"), Me.txtSifArt, 60, True, Nothing)
            Call .DodajKolona("imeart", resTek.GetStrRob("m-imeart"), Me.txtImeArt, 215, True, Nothing)
            Call .DodajKolona("kolicina", resTek.GetStrRob("p-kolicina"), Me.txtKolic, 90, True, Nothing)
            ' txtKolicSega_Izlez is passed as the column callback; it reruns PresmVredn so the
            ' entered quantity is checked and the row value recalculated.
            Call .DodajKolona("kolicsega", resTek.GetStrRob("kolic-ispr"), Me.txtKolicSega, 90, False, AddressOf Me.txtKolicSega_Izlez)
            Call .DodajKolona("magcena", resTek.GetStrRob("m-cena"), Me.txtMagCena, 85, True, Nothing)
            Call .DodajKolona("magvrdan", resTek.GetStrRob("krt-prod-so-ddv"), Me.txtMagVrDan, 105, True, Nothing)
            Call .DodajKolona("vrsega", resTek.GetStrRob("vr-ispr"), Me.txtVrSega, 105, True, Nothing)
            ' Zero-width columns hold the row id and the source document code and number.
            ' CistaObrab copies them into each saved item, and a dokrid of 0 stops a row from
            ' being marked.
            Call .DodajKolona("dokrid", "", Me.txtDokrID, 0, True, Nothing)
            Call .DodajKolona("sifradok", "", Me.txtSifDok, 0, True, Nothing)
            Call .DodajKolona("brojdok", "", Me.txtBrDok, 0, True, Nothing)
            Call .DodajRedica()
            Call .ZavrsiCrtanje()
            ' OdiVoNovRed runs on row changes, so the total is refreshed whenever the user leaves
            ' a row.
            Call .PostaviCallBackRutini(AddressOf Me.OdiVoNovRed)
        End With
        With pnlStavki.Controls
            ' The editor text boxes go into pnlStavki too, so the loop in DodajHandleri finds them
            ' and gives them the grid Enter handler.
            .AddRange(New Control() {Me.MojList, Me.txtPlus, Me.txtOeDokBroj, Me.txtIdentif_Br, Me.txtDatum _
                                 , Me.txtSifArt, Me.txtImeArt, Me.txtKolic, Me.txtKolicSega, Me.txtMagCena, Me.txtMagVrDan _
                                 , Me.txtVrSega, Me.txtDokrID, Me.txtSifDok, Me.txtBrDok})
        End With

        Me.Controls.AddRange(New Control() {Me.pnlStavki})
        Me.ZavrsiNovBezGroup()

        '' set up existing handlers
        DodajHandleri()

        Call MojList.Pocni()
        ' Limits the mark cell to one character; only "+" and "-" are intercepted in
        ' txtPlus_KeyPress.
        Me.txtPlus.MaxLength = 1

    End Sub

    Private Sub cmdPrik_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrik.Click
        Call CistoPrik()
    End Sub

    ''' <summary>
    ''' Sets org unit "10" with its name, one copy and the form width. It also places the print
    ''' group beside grboxOsn but hides it, with preview selected, and then focuses the org unit
    ''' field.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.txtSifOe.Text = "10"
        Me.lblImeOe.Text = BazaOrgEd.ImeDaj(Me.txtSifOe.Text)
        Me.txtKopii.Text = "1"
        Me.Width = 1100
        PorakaCekajTemp = New JaviPor(JaviPor.OpasNivo.Pregled, Me, JaviPor.JaviDodOpc.Nisto)

        ForsirajNajlevoNajgore()
        Me.pnlStavki.BackColor = Me.pnlLev.BackColor
        optEkr.Checked = True
        With Me.grboxPec
            .Location = New Point(Me.grboxOsn.Left + Me.grboxOsn.Width + 20, Me.grboxOsn.Top)
            .BringToFront()
            .Visible = False
        End With
        With Me.lblKopii
            .Width = .Width - 60
        End With
        With Me.txtKopii
            .Left = Me.lblKopii.Left + Me.lblKopii.Width + 5
            .BringToFront()
        End With
        TekstPoraki.Visible = False
        TekstPoraki.Height = 30
        Me.DefKontrola(True)

    End Sub
    Private Sub DefKontrola(ByVal wGore As Boolean)
        Me.ActiveControl = txtSifOe
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 580
    End Function
    ''' <summary>
    ''' Hooks Pole_Enter on the controls of grboxOsn and Pole_Enter1 on the text boxes of the grid
    ''' panel; together they keep bGridAktiven in step with where focus is.
    ''' </summary>
    Private Sub DodajHandleri()

        DodajHandleriBlok(grboxOsn)
        Dim c As Control
        For Each c In pnlStavki.Controls
            If TypeOf c Is OpstTextBox Then
                AddHandler c.Enter, AddressOf Pole_Enter1
            End If
        Next
    End Sub
    Private Sub DodajHandleriBlok(ByVal MojBlok As Control)
        Dim c As Control
        For Each c In MojBlok.Controls
            If TypeOf c Is OpstTextBox _
                    OrElse TypeOf c Is DatumTextBox _
                    OrElse TypeOf c Is Button Then
                AddHandler c.Enter, AddressOf Pole_Enter
            End If
        Next
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Returns False while focus is inside the grid, so preview navigation is allowed only when a
    ''' field or button in the upper group is active.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub MojList_VoNovaRedica(ByVal Kojaredica As Integer) Handles MojList.VoNovaRedica

    End Sub
    ''' <summary>
    ''' The row argument is not used; after recolouring, it recalculates the marked total and
    ''' returns True.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Dim ii As Integer = 0

        Me.MojList.PostaviBoja(ii)
        PresmSuma()
        Return True
    End Function

    ''' <summary>
    ''' Sets e.Handled so F4 does nothing else, then reloads the same way the show button does.
    ''' </summary>
    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F4 Then

            e.Handled = True
            CistoPrik()

        End If
    End Sub

    ''' <summary>
    ''' Refuses to reload while any row is marked with a dokrid above 0, so marks are not thrown
    ''' away. DoEvents lets the wait message paint before the query blocks, and focus moves to the
    ''' mark column only when the load succeeded.
    ''' </summary>
    Private Sub CistoPrik()
        If ImaNestoBelezeno() Then
            MsgBox("Prvo potvrdi ili otkazi tekovna lista")
            Exit Sub
        End If
        Me.PorakaCekajTemp.Javi()
        Application.DoEvents()
        If Me.txtSifOe.Text.Trim <> "" Then
            Call Me.Odnovo()
            If PodigniNefakturirani() Then
                Me.ActiveControl = Me.txtPlus
            End If
        ElseIf Me.txtSifOe.Text.Trim = "" Then
            Call Msg.Por("VnOrgEd")
        End If
        Me.PorakaCekajTemp.Brisi()

    End Sub

    Private Sub txt_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtIdentif_Br.KeyPress, txtBrDok.KeyPress, txtOeDokBroj.KeyPress, txtMagVrDan.KeyPress, txtDokrID.KeyPress, txtDatum.KeyPress, txtSifDok.KeyPress
        Dim s As String
        s = e.KeyChar
    End Sub

    ''' <summary>
    ''' "+" copies the row's full quantity into the current quantity, and "-" sets it to 0 with a
    ''' blank mark; both then validate and move to the next row. Example: quantity 5 at price 2
    ''' gives "+", 5 and 10.00. With "-", PresmVredn sees 0 and clears the mark. For a row without a
    ''' dokrid, "+" only blanks the mark and "-" changes nothing.
    ''' </summary>
    Private Sub txtPlus_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPlus.KeyPress
        Dim wPl As Decimal
        Dim s As String
        s = e.KeyChar

        If s = "+" Then
            e.Handled = True
            wPl = Konv.TxtVoInt(txtDokrID.Text)
            If wPl > 0 Then
                txtPlus.Text = "+"
                txtKolicSega.Text = txtKolic.Text
                Call Me.PresmVredn()
                Call Me.MojList.OdiVoNarednaRedica()
            Else
                txtPlus.Text = ""
            End If
        ElseIf s = "-" Then
            e.Handled = True
            wPl = Konv.TxtVoInt(txtDokrID.Text)
            If wPl > 0 Then
                txtPlus.Text = " "
                txtKolicSega.Text = "0"
                Call Me.PresmVredn()
                Call Me.MojList.OdiVoNarednaRedica()
            End If
        End If

    End Sub

    Private Sub Cepnato()
    End Sub

    ''' <summary>
    ''' Runs the stored procedure with the trimmed org unit code and both dates on connection cn,
    ''' with a 2000 second timeout. Each reader row becomes one grid row with a blank mark and a
    ''' current quantity of 0. The result is True once the reader opened, even with zero rows; an
    ''' exception shows a message box and gives False.
    ''' </summary>
    Private Function PodigniNefakturirani() As Boolean

        Dim Dat1 As Date
        Dim MojRs As SqlClient.SqlDataReader
        Dim bUspesno As Boolean = False
        Dim MyCmd As New SqlClient.SqlCommand

        Dim ttDok As String
        Dim ttSifOe As String
        Dim ttBrDok As String
        Dim ttDatum As String
        Dim ttIdentBr As String
        Dim ttSifArt As String
        Dim ttImeArt As String

        Dim ttOrd As Integer
        Dim ttKolic As Decimal
        Dim ttKolicTva As Decimal
        Dim ttMagCena As Decimal
        Dim ttVrTva As Decimal
        Dim ttDok1 As Decimal
        Dim ttOeDokBroj As String

        Dim redica() As String
        Try

            With MyCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_daj_Neisporac_Kons"
                .CommandTimeout = 2000
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Me.txtSifOe.Text.Trim))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", Me.txtDatumOd.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", Me.txtDatumDo.Value))


                MojRs = .ExecuteReader
                bUspesno = True
            End With

            If bUspesno Then
                Me.MojList.PocniCrtanje()

                MojList.BrisiLista()
                Do While MojRs.Read = True

                    ttSifOe = Konv.ObjVoStr(MojRs.Item("Sifra_oe"))
                    ttDok = Konv.ObjVoStr(MojRs.Item("Sifra_Dok"))
                    ttBrDok = Konv.ObjVoStr(MojRs.Item("Broj_Dok"))
                    ttOeDokBroj = UnvFormat.OeDokBroj(ttSifOe, ttDok, ttBrDok)

                    ttOrd = Konv.ObjVoInt(MojRs.Item("DokrId"))
                    ttKolic = Konv.ObjVoDec(MojRs.Item("Kolic"))
                    ttMagCena = Konv.ObjVoDec(MojRs.Item("MagCena"))
                    ' Row value at stock price, e.g. 3 × 12.5 = 37.50, shown in the "magvrdan"
                    ' column.
                    ttVrTva = ttKolic * ttMagCena
                    ttKolicTva = 0
                    ttDok1 = 0


                    Dat1 = Konv.ObjVoDate(MojRs.Item("Datum_Dok"))
                    ttDatum = Dat1.ToShortDateString
                    ttIdentBr = Konv.ObjVoStr(MojRs.Item("Identif_Br"))

                    ttSifArt = Konv.ObjVoStr(MojRs.Item("Sifra_Art"))
                    ttImeArt = Konv.ObjVoStr(MojRs.Item("ImeArt"))

                    ' The 14 values must follow the column order set in NacrtajEkran: quantity, 0
                    ' as current quantity, price, value, 0 as current value, then the hidden
                    ' dokrid, document code and document number.
                    redica = New String() {" ", ttOeDokBroj, ttIdentBr _
                                            , ttDatum, ttSifArt, ttImeArt, ttKolic.ToString("0.###") _
                                            , ttKolicTva.ToString("0.###") _
                                            , ttMagCena.ToString("0.###") _
                                            , ttVrTva.ToString("0.00") _
                                            , ttDok1.ToString("0.###") _
                                            , Konv.ObjVoStr(ttOrd) _
                                            , ttDok, ttBrDok}
                    Me.MojList.DodajRedica(redica)
                Loop
                MojRs.Close()
                ' Appends one empty row after the loaded rows, the same row Odnovo leaves in a
                ' cleared grid.
                Me.MojList.DodajRedica()
                Me.MojList.ZavrsiCrtanjeBezFokus()
                Me.MojList.PocniBezFokus()
                PresmSuma()

            End If
        Catch ex As Exception
            bUspesno = False
            ' MojRs is still Nothing if ExecuteReader threw, so the inner Try ignores a failed
            ' Close.
            Try
                MojRs.Close()
            Catch ex2 As Exception
            End Try
            MessageBox.Show(ex.GetBaseException.ToString + " " + ex.Message)
        End Try
        PodigniNefakturirani = bUspesno

    End Function

    ''' <summary>
    ''' Leaves the grid with a single empty row and clears the message text; CistoPrik calls it
    ''' before every load.
    ''' </summary>
    Protected Sub Odnovo()
        Me.MojList.PocniCrtanje()
        Me.MojList.BrisiLista()
        Me.MojList.DodajRedica()
        Me.MojList.ZavrsiCrtanjeBezFokus()
        Me.MojList.PocniBezFokus()
        Me.TekstPoraki.Text = ""
    End Sub

    ''' <summary>
    ''' Adds current quantity × price over rows 1 to BrojNaRedici that are marked "+" and have a
    ''' dokrid above 0. Example: marked rows 2 × 10 and 1.5 × 4 give 26.00. Unmarked rows count
    ''' nothing, whatever quantity they hold.
    ''' </summary>
    Private Sub PresmSuma()
        Dim ix, hRow As Integer
        Dim gr1 As String = ""
        Dim SvrDok As Integer

        hRow = Me.MojList.BrojNaRedici
        Dim SumaVnat As Decimal = 0

        For ix = 1 To hRow
            gr1 = ""
            SvrDok = -1
            gr1 = Me.MojList.Pole("plus", ix)
            If gr1.Trim = "+" Then
                SvrDok = Konv.ObjVoInt(Me.MojList.Pole("dokrid", ix))
                If SvrDok > 0 Then
                    SumaVnat = SumaVnat + Konv.ObjVoDec(Me.MojList.Pole("kolicsega", ix)) * Konv.ObjVoDec(Me.MojList.Pole("magcena", ix))
                End If
            End If
        Next

        Me.lbltxtSuma.Text = SumaVnat.ToString("0.00")
    End Sub

    ''' <summary>
    ''' Reloading from the database discards every mark and entered quantity.
    ''' </summary>
    Protected Overrides Sub IzvrsiPonistuvanje()
        Me.PodigniNefakturirani()
    End Sub

    Protected Overrides Sub IzvrsiObrabotka()
        ' The org unit code must convert to a positive integer; the load path only checks that it
        ' is non-blank.
        If Konv.TxtVoInt(Me.txtSifOe.Text.Trim) <= 0 Then
            Call Msg.Por("VnOrgEd")
            Exit Sub
        End If
        ' Disabled while the document is built and saved so it cannot be started twice. The grid
        ' is then reloaded, which also clears the marks that CistaObrab read.
        Me.cmdObrabotka.Enabled = False
        Call Me.CistaObrab()
        Me.cmdObrabotka.Enabled = True
        Call Me.PodigniNefakturirani()

    End Sub

    ''' <summary>
    ''' Keeps rows marked "+" that have a dokrid above 0, an article code and a quantity above 0.
    ''' The array gets BrojNaRedici + 1 slots, is filled from index 0 and cut to SvrDok + 1 entries.
    ''' Example: of 3 rows, rows 1 and 3 qualify and fill slots 0 and 1, leaving 2 entries. With
    ''' none, ReDim Preserve to -1 leaves an empty array and only the message appears.
    ''' </summary>
    Private Sub CistaObrab()
        Dim gr1 As String = ""
        Dim selRd As Integer
        Dim ix As Integer

        Dim SvrDok As Integer
        Dim dokId As Integer
        Dim ckol As Decimal
        Dim acStavkiSpremni() As StavkiSpremni

        selRd = Me.MojList.BrojNaRedici
        ReDim acStavkiSpremni(selRd)

        Dim ckat As String

        SvrDok = -1

        For ix = 1 To selRd
            gr1 = Me.MojList.Pole("plus", ix).Trim
            If gr1 = "+" Then
                dokId = Konv.ObjVoInt(Me.MojList.Pole("dokrid", ix))
                ckol = Konv.ObjVoDec(Me.MojList.Pole("kolicsega", ix))
                ckat = Konv.ObjVoStr(Me.MojList.Pole("sifra_art", ix)).Trim
                If dokId > 0 AndAlso ckat <> "" AndAlso ckol > 0 Then
                    SvrDok = SvrDok + 1
                    With acStavkiSpremni(SvrDok)
                        .Sifra_Dok = Konv.ObjVoStr(Me.MojList.Pole("sifradok", ix)).Trim
                        .Broj_Dok = Konv.ObjVoStr(Me.MojList.Pole("brojdok", ix)).Trim
                        .DokrId = dokId
                        .Sifra_Art = ckat
                        .Kolic = ckol
                        .MagCena = Konv.ObjVoDec(Me.MojList.Pole("magcena", ix))
                    End With
                End If

            End If
        Next

        ReDim Preserve acStavkiSpremni(SvrDok)

        If SvrDok >= 0 Then
            Call Me.CistoFormDok(acStavkiSpremni)
        Else
            MsgBox("Nema sto da se raboti")
        End If

    End Sub

    ''' <summary>
    ''' Stops at the first row marked "+" with a dokrid above 0, without checking its quantity;
    ''' CistoPrik uses it to block reloading.
    ''' </summary>
    Private Function ImaNestoBelezeno() As Boolean
        Dim i, brRed As Integer
        Dim gr1 As String

        Dim dokId As Integer

        brRed = Me.MojList.BrojNaRedici
        Dim SumaVnat As Decimal = 0
        For i = 1 To brRed
            gr1 = Me.MojList.Pole("plus", i)
            If gr1.Trim = "+" Then
                dokId = Konv.ObjVoInt(Me.MojList.Pole("dokrid", i))
                If dokId > 0 Then
                    Return True
                End If
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Carries one selected grid row from CistaObrab to AdjStavki; the quantity is the current
    ''' quantity, not the row's full quantity.
    ''' </summary>
    Private Structure StavkiSpremni
        Dim Sifra_Dok As String
        Dim Broj_Dok As String
        Dim DokrId As Integer
        Dim Sifra_Art As String
        Dim MagCena As Decimal
        Dim Kolic As Decimal
    End Structure

    ''' <summary>
    ''' Grid exit callback for the current quantity column; returning True lets the grid continue.
    ''' </summary>
    Private Function txtKolicSega_Izlez() As Boolean
        Me.PresmVredn()
        Return True
    End Function

    ''' <summary>
    ''' Keeps the entered quantity only when 0 &lt; quantity ≤ row quantity and the row has a
    ''' dokrid; otherwise the quantity becomes 0 and the mark is cleared. Example: with a row
    ''' quantity of 5, entering 7 resets to 0 and 0.00, while 3 at price 2.5 marks "+" and gives
    ''' 7.50.
    ''' </summary>
    Private Sub PresmVredn()
        Dim tVred2, ccol1 As Decimal
        ccol1 = Konv.TxtVoDec(txtKolicSega.Text)
        tVred2 = Konv.TxtVoDec(Me.txtKolic.Text)
        If ccol1 > 0 AndAlso ccol1 <= tVred2 AndAlso Konv.TxtVoInt(Me.txtDokrID.Text) > 0 Then
            txtPlus.Text = "+"
        Else
            txtKolicSega.Text = "0"
            ccol1 = 0
            txtPlus.Text = ""
        End If
        txtVrSega.Text = (ccol1 * Konv.TxtVoDec(txtMagCena.Text)).ToString("0.00")

    End Sub

    ''' <summary>
    ''' Shows the new document's formatted number after a successful Zacuvaj, otherwise the message
    ''' Zacuvaj left in wGreski.
    ''' </summary>
    Private Sub CistoFormDok(ByVal acSpremniStavki() As StavkiSpremni)
        Dim wMojDokr As BazaDokr
        Dim wGreski As Greski

        ' NapraviDokr always returns True as written. A failed save is reported before the list
        ' reloads.
        If NapraviDokr(wMojDokr, txtSifOe.Text, Me.txtKom.Text, acSpremniStavki) Then
            Dim wpor As String
            With wMojDokr
                If .Zacuvaj(wGreski) Then
                    wpor = UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_dok, .Broj_dok)
                    MsgBox("Formiran dokument broj: " + wpor)
                Else
                    MsgBox("Ne e formiran dokument " + wGreski.Poraka)
                End If
            End With
        End If
    End Sub
    ''' <summary>
    ''' Builds a new document (ForsNov) for the org unit, with the partner code taken from txtKom
    ''' and today's date rather than the range. Its number comes from SledenBroj, read after the org
    ''' unit and type are set, and its account from BazaTipDok.PrvoKonto for the type.
    ''' </summary>
    Private Function NapraviDokr(ByRef wMojDokr As BazaDokr _
                                    , ByVal wSifOe As String _
                                    , ByVal wSifKup As String _
                                    , ByVal acStavkiSpremni() As StavkiSpremni) As Boolean

        wMojDokr = New BazaDokr

        With wMojDokr
            .ForsNov = True
            .Sifra_oe = wSifOe

            .Sifra_dok = TipdRazdolzKons
            If .Sifra_dok = "" Then .Sifra_dok = "6"
            .Broj_dok = .SledenBroj

            .Sifra_prim = ""

            .Imadodatna = ""
            .Uces = 0
            .DanDokCena = "D"
            .DanMagCena = "D"
            .Kto = BazaTipDok.PrvoKonto(.Sifra_dok)
            .Sifra_Kup = wSifKup
            .Sifra_Obj = ""
            .Datum_dok = Date.Today
            .Rok = 0
            .Identif_Br = ""
            .Sifra_Pat = ""
            .Broj_nal = 0
            .Ispratnica = ""
            .Opis = ""
            .Kasa = 0
            .KasaPoDDV = 0
            .SerBr = ""

            .Kurs = 1
            .KojaVal = ""
            .Marza = 0
            .Magvr = 0
            .MagVrDan = 0
            .Danok1 = 0
            .Danok2 = 0
            .Pdanok1 = 0
            .Pdanok2 = 0
            .PTrosok = 0
            .CenaIznos = ""
            .ProcMarza = 0
            .TekstPosle = ""
            .TekstPred = ""

            .Kod_Danok = ""
            ' Items are attached before NajdiSmestiZbirovi, which receives the document's price
            ' flags and tax code.
            .Stavki = AdjStavki(acStavkiSpremni, wMojDokr)


            .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, .Kod_Danok)

        End With
        Return True

    End Function

    ''' <summary>
    ''' Builds one Stavr per selected row, numbered from 1, with both the document price and the
    ''' stock price taken from the row's MagCena. Base and tariff values come from
    ''' UnvMater.NajdiCeniITar for the document's org unit and the article. Example: two rows give
    ''' STRBr values 1 and 2.
    ''' </summary>
    Private Function AdjStavki(ByVal acStavkiSpremni() As StavkiSpremni, ByVal wMojDokr As BazaDokr) As Stavr()
        Dim astTKalk() As Stavr
        Dim i, d3 As Integer
        Dim TPCenaNm, TPOsnNm As Decimal
        Dim pSif, dtTm As String
        Dim TPTarNm As String

        ' Nothing in gives Nothing out; an empty array gives an empty result through ReDim to -1.
        If acStavkiSpremni Is Nothing Then Return Nothing

        d3 = acStavkiSpremni.Length
        ReDim astTKalk(d3 - 1)
        For i = 0 To d3 - 1
            pSif = wMojDokr.Sifra_oe
            dtTm = acStavkiSpremni(i).Sifra_Art
            Call UnvMater.NajdiCeniITar(pSif, dtTm, TPCenaNm, TPTarNm, TPOsnNm _
                                        , "", "", "", 0, 0, 0, 0, 0, 0, 0, 0, 0)
            With astTKalk(i)
                .STSifra_Art = acStavkiSpremni(i).Sifra_Art
                .STKolic = acStavkiSpremni(i).Kolic
                .STDokCena = acStavkiSpremni(i).MagCena
                .STMagCena = acStavkiSpremni(i).MagCena
                .STUces = 0
                .STRBr = i + 1
                .STVlIzl = wMojDokr.VlIzl
                .STPOsn = TPOsnNm
                .STPOsnPren = .STPOsn
                .STPTar = TPTarNm
                .STUcesOsn = 0
                .STUcesKol = 0
                .STUcesDod = 0
                .STDanDokCena = wMojDokr.DanDokCena
                .STDanMagCena = wMojDokr.DanMagCena
                .STNabCena = 0
                .STTrsCena = 0
                .STCenaIznos = "N"
                .STKod_Danok = "D"
                .STKontrSer = ""
                .STTros = ""
                .STAlt_Kolic = 0
                .STDobav = ""
                .STImeMat = ""
                .STEdMera = ""
                .STSMatUsl = "M"
                .STNarVrska = ""
                .STNarSifra_Nar = 0
                .STNabCenaZadad = ""

            End With
        Next
        Return astTKalk

    End Function

End Class
