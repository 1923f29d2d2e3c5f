' Lists an org unit's documents in the MojList grid, lets the user mark rows, and on processing
' toggles each marked document's SMSt status; per-document options edit headers or items, create a
' storno, or correct tax rates and purchase prices. CistoPrik (F4 or cmdPrik) clears the grid and
' refills it from sp_SM_Daj_Dok_Likv. Keys typed in the row text boxes mark rows, open the options
' or reload one row. All writes go through stored procedures on cn, and the corrections run inside
' one transaction that ends with Rekalk_Zbirovi_Dokr. Marks live only in the grid, so every reload
' clears them.
Imports System.Data.SqlClient

Public Class ObrSMLikv
    ''' <summary>
    ''' True while focus is in one of the grid's text boxes: Pole_Enter1 sets it, Pole_Enter on the
    ''' header controls clears it, and MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Wait message shown by CistoPrik around the reload; it stays Nothing until DrugoLoad creates
    ''' it.
    ''' </summary>
    Protected PorakaCekajTemp As JaviPor
    Protected PorakaCekajPredl As JaviPor
    ''' <summary>
    ''' Each of these settings keeps the value TekParam.ZemiStr gave it when the form was
    ''' constructed. TipDokRazlTarMoze is split on commas by ProverkaRazlTar and compared against a
    ''' trimmed document code.
    ''' </summary>
    Private TipDokRazlTarMoze As String = TekParam.ZemiStr("TipDok_Razl_Tar_Moze").Trim
    ''' <summary>
    ''' When "D", pressing "+" marks a row at once and skips the tax-rate comparison in
    ''' ProverkaRazlTar.
    ''' </summary>
    Private IgnorRazlTar As String = TekParam.ZemiStr("Likv_Ignor_RazlTar").Trim
    Private bNabCKatArtBezDDV As String = TekParam.ZemiStr("NabCKatArtBezDDV")
    ''' <summary>
    ''' When "D", CistaObrab gives a document status "L" only if its row's hidden proveren cell
    ''' holds "D", which is set after a successful header edit. The header dialog also starts with
    ''' an empty amount.
    ''' </summary>
    Private bSMLikvMoraProv As String = TekParam.ZemiStr("SMLikvMoraProv")
    ''' <summary>
    ''' When "D" and the document has VlIzl "V", IzmeniOpstiPod hands the loaded document to the
    ''' header dialog; the value also goes to the item dialog.
    ''' </summary>
    Private PreduprDobPriPriem As String = TekParam.ZemiStr("PreduprDobPriPriem")
    ''' <summary>
    ''' When "D", DrugoLoad deactivates the left menu and MyBase_Closing reactivates it; the value
    ''' is also passed to the item dialog.
    ''' </summary>
    Private TesnaMaska As String = TekParam.ZemiStr("TesnaMaska")
    ''' <summary>
    ''' Group code given to NajdiGrOrgPredlC, which builds the org-unit list passed to the item
    ''' dialog.
    ''' </summary>
    Private TxGrOrgPredlNabc As String = TekParam.ZemiStr("tx_grorg_predl_nabc")
    Private bTxTipdPredlNabcGrupa As String = TekParam.ZemiStr("tx_tipd_predl_nabc_grupa")

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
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
    ''' Builds the header group, the hidden print group and the grid. Order matters here:
    ''' DodajHandleri walks pnlStavki.Controls, so the grid text boxes must already be in the panel
    ''' when it runs, or they would never set bGridAktiven.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", TocnaVisina(), TekProm.fontTekNum, 9, 1100)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        KonfPrvGoreY = 2
        EscapeZatvoriForma = False

        NovGroup(grboxOsn)
        DodPoleOpis("m-oe", 3, lblSifOe, txtSifOe, lblImeOe, 8)
        DodPoleOpis("m-SifDok", 3, lblSifDok, txtSifra_Dok, lblImeDok, 30)
        DodPoleDesnoOpis("m-kupuvac", 6, lblSifKup, txtSifra_Kup, lblImeKup, 15)
        lblSifKup.Width = 100
        DodPoleDesnoBezLbl(15, optOtvoreni, lblImeDok, 10)
        optOtvoreni.Text = resTek.GetStrRob("p-otvoreni")
        DodPole("m-datdok", 8, lblDatumOd, txtDatumOd)
        txtDatumOd.Value = PrvDatumGod(Date.Today)
        DodPoleDesnoBezLbl(8, txtDatumDo, lblDatumOd, 23)
        txtDatumDo.Value = Date.Today
        DodPoleDesnoBezLbl(20, cmdPrik, lblDatumOd, 45)
        With cmdPrik
            .Top -= 10
            .Height += 10
            .Font = New Font(.Font.Name, MyBase.Font.Size + 3)
            .Text = resTek.GetStrRob("m-prikazi") & " (F4)"
        End With
        DodPoleDesnoBezLbl(12, lblSuma, lblDatumOd, 32)
        With lblSuma
            .BorderStyle = BorderStyle.FixedSingle
        End With
        DodPoleDesnoBezLbl(15, optZatvoreni, lblSuma, 10)
        ' The two radio buttons are stacked at the same left, just right of cmdPrik. The open one
        ' starts checked, so a first load sends KoiSMSt "O".
        optZatvoreni.Left = cmdPrik.Left + cmdPrik.Width + 115
        optZatvoreni.Text = resTek.GetStrRob("p-zatv")
        optOtvoreni.Left = optZatvoreni.Left
        optOtvoreni.Font = New Font(optOtvoreni.Font.Name, 12, FontStyle.Regular)
        optZatvoreni.Font = optOtvoreni.Font
        optOtvoreni.Checked = True
        ZavrsiGroup(1060)

        NovGroupRadio(grboxPec, Me, "p-pecati")
        DodPoleRadio("p-ne", optNisto)
        DodPoleRadio("preview", optEkr)
        DodPoleRadio("print", optPrn)
        DodPole("p-br_kopii", 3, lblKopii, txtKopii)
        ZavrsiGroupRadio(250)

        NovBezGroup()
        DodLabelaMe("help-smlikv", lblLegenda)
        lblLegenda.Font = New Font(lblLegenda.Font.Name, 12, FontStyle.Regular)
        lblLegenda.Top = grboxOsn.Top + grboxOsn.Height + 2

        Dim ItemFont As New Font(TekProm.fontTek, 10)
        Dim NumFont As New Font(TekProm.fontTekNum, 10)
        Dim LstFont As New Font(TekProm.fontTekNum, 10)
        Dim Nmf As New Font(TekProm.fontTekNum, 9)
        With pnlStavki
            .Location = New Point(5, 120)
            .Size = New Size(1080, 350)
        End With
        ' The grid columns map one to one, in order, onto the 17 values PodigniDokrZaLikv builds
        ' per row. The width-0 columns dokrid, sifradok, brojdok and proveren are hidden but carry
        ' the keys read by PresmSuma, CistaObrab and ImaNestoBelezeno.
        MojList = New NasLstEd("MojLstFakt", 1, 2, 1070, 370, Nothing, True, LstFont, ItemFont)
        With MojList
            .TabIndex = 0
            .MozeBrisenjeRed = False
            .PocniCrtanje()
            .SpecFontKoloni = True
            ' The plus cell holds "+" for a marked row and a blank otherwise; txtPlus is limited
            ' to one character at the end of this method.
            .DodajKolona("plus", "+-", txtPlus, 30, False, Nothing)
            ' Shows the document's SMSt as read from the database; CistaObrab sends a blank for a
            ' row showing "L" and "L" for any other value.
            .DodajKolona("besest", "ST", txtBeseSt, 30, True, Nothing)
            .DodajKolona("oedokbroj", resTek.GetStrRob("m-interen"), txtOeDokBroj, 90, True, Nothing)
            .DodajKolona("identif", resTek.GetStrRob("mp-Identif_br"), txtIdentif_Br, 90, True, Nothing)
            .DodajKolona("datum", resTek.GetStrRob("datum"), txtDatum, 80, True, Nothing)
            .DodajKolona("rok", resTek.GetStrRob("m-rok"), txtRok, 45, True, Nothing)
            .DodajKolona("sifkup", resTek.GetStrRob("Sifra"), txtSifKup, 60, True, Nothing)
            .DodajKolona("imekup", resTek.GetStrRob("m-komint"), txtImeKup, 135, True, Nothing)
            .DodajKolona("toc200", resTek.GetStrRob("m-iznos"), txtToc200, 95, True, Nothing)
            .DodajKolona("danok1", "Tar 1", txtDanok1, 80, True, Nothing)
            .DodajKolona("danok2", "Tar 2", txtDanok2, 80, True, Nothing)
            .DodajKolona("marza", resTek.GetStrRob("m-DMarza"), txtMarza, 90, True, Nothing)
            .DodajKolona("magvrdan", resTek.GetStrRob("krt-prod-so-ddv"), txtMagVrDan, 105, True, Nothing)
            .DodajKolona("dokrid", "", txtDokrID, 0, True, Nothing)
            .DodajKolona("sifradok", "", txtSifDok, 0, True, Nothing)
            .DodajKolona("brojdok", "", txtBrDok, 0, True, Nothing)
            .DodajKolona("proveren", "", txtProveren, 0, True, Nothing)
            ' Called with no data, DodajRedica appends the empty trailing row that every fill of
            ' the list ends with.
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
        End With
        pnlStavki.Controls.AddRange(New Control() {MojList, txtPlus, txtBeseSt, txtOeDokBroj, txtIdentif_Br, txtDatum, txtRok, txtSifKup, txtImeKup, txtToc200, txtDanok1, txtDanok2, txtMarza, txtMagVrDan, txtDokrID, txtSifDok, txtBrDok, txtProveren})

        Me.Controls.AddRange(New Control() {pnlStavki})

        ZavrsiNovBezGroup()

        DodajHandleri()

        MojList.Pocni()
        txtPlus.MaxLength = 1
        PostaviSUMLAbeli()
    End Sub
    ''' <summary>
    ''' Places five bordered totals labels at a fixed top under the grid, left to right for the
    ''' toc200, danok1, danok2, marza and magvrdan sums. They show "0" until PodigniDokrZaLikv
    ''' writes the sums of the loaded rows.
    ''' </summary>
    Private Sub PostaviSUMLAbeli()
        Dim xTop As Integer = 478
        With lblSUMIznos
            .BorderStyle = BorderStyle.FixedSingle
            .Top = xTop
            .Left = 600
            .Text = "0"
            .Width = 93
            .TextAlign = ContentAlignment.MiddleRight
        End With
        Me.Controls.Add(lblSUMIznos)
        With lblSUMTar1
            .BorderStyle = BorderStyle.FixedSingle
            .Top = xTop
            .Left = 695
            .Text = "0"
            .Width = 78
            .TextAlign = ContentAlignment.MiddleRight
        End With
        Me.Controls.Add(lblSUMTar1)
        With lblSUMTar2
            .BorderStyle = BorderStyle.FixedSingle
            .Top = xTop
            .Left = 775
            .Text = "0"
            .Width = 78
            .TextAlign = ContentAlignment.MiddleRight
        End With
        Me.Controls.Add(lblSUMTar2)
        With lblSUMMarza
            .BorderStyle = BorderStyle.FixedSingle
            .Top = xTop
            .Left = 855
            .Text = "0"
            .Width = 88
            .TextAlign = ContentAlignment.MiddleRight
        End With
        Me.Controls.Add(lblSUMMarza)
        With lblSUMProdVred
            .BorderStyle = BorderStyle.FixedSingle
            .Top = xTop
            .Left = 945
            .Text = "0"
            .Width = 102
            .TextAlign = ContentAlignment.MiddleRight
        End With
        Me.Controls.Add(lblSUMProdVred)

    End Sub
    Private Sub cmdPrik_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrik.Click
        CistoPrik()
    End Sub

    ''' <summary>
    ''' Runs after the layout. When DM5 is "D" or UpMal is set, the org unit defaults to 1 and both
    ''' name labels are filled. The print group is positioned but hidden, preview is pre-selected,
    ''' and copies start at 1.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        If TekParam.DM5 = "D" OrElse TekParam.UpMal Then
            txtSifOe.Text = "1"
            lblImeOe.Text = BazaOrgEd.ImeDaj(txtSifOe.Text)
            lblImeDok.Text = BazaTipDok.DajIme(txtSifra_Dok.Text)
        End If
        txtKopii.Text = "1"
        Me.Width = 1100
        lblImeKup.Width = 350
        PorakaCekajTemp = New JaviPor(JaviPor.OpasNivo.Pregled, Me, JaviPor.JaviDodOpc.Nisto)
        ForsirajNajlevoNajgore()
        pnlStavki.BackColor = pnlLev.BackColor
        lblSifKup.Left += 25
        optEkr.Checked = True
        ' The print group is placed to the right of the header group at the same top, then hidden
        ' a few lines below.
        grboxPec.Location = New Point(grboxOsn.Left + grboxOsn.Width + 20, grboxOsn.Top)
        grboxPec.BringToFront()
        grboxPec.Visible = False
        lblKopii.Width = lblKopii.Width - 60
        txtKopii.Left = lblKopii.Left + lblKopii.Width + 5
        txtKopii.BringToFront()
        cmdPrik.Left = cmdPrik.Left + 5
        cmdOtvori.Top = cmdPrik.Top
        cmdOtvori.Left = cmdPrik.Left + cmdPrik.Width + 10
        cmdOtvori.Text = resTek.GetStrRob("p-otvori") & " " & resTek.GetStrRob("fakturi")
        TekstPoraki.Visible = False
        TekstPoraki.Height = 30
        ' Paired with MyBase_Closing, which calls MeniLevo.AktLevo under the same test.
        If TesnaMaska.ToUpper.Trim = "D" Then
            MeniLevo.DeaktLevo()
        End If

        DefKontrola(True)
    End Sub
    Private Sub DefKontrola(ByVal wGore As Boolean)
        Me.ActiveControl = txtSifOe
    End Sub
    ''' <summary>
    ''' Fixed form height, passed to OpstiPodatociForma at the start of NacrtajEkran.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 580
    End Function
    ''' <summary>
    ''' Text, date and button controls in grboxOsn clear bGridAktiven on Enter, while the grid's
    ''' text boxes in pnlStavki set it. Only OpstTextBox controls in the panel are hooked, so
    ''' MojList itself never changes the flag.
    ''' </summary>
    Private Sub DodajHandleri()
        DodajHandleriBlok(grboxOsn)

        For Each Ctl As Control In pnlStavki.Controls
            If TypeOf Ctl Is OpstTextBox Then
                AddHandler Ctl.Enter, AddressOf Pole_Enter1
            End If
        Next
    End Sub
    Private Sub DodajHandleriBlok(ByVal MojBlok As Control)
        For Each Ctl As Control In MojBlok.Controls
            If TypeOf Ctl Is OpstTextBox OrElse TypeOf Ctl Is DatumTextBox OrElse TypeOf Ctl Is Button Then
                AddHandler Ctl.Enter, AddressOf Pole_Enter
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
    ''' Base-class hook that refuses preview navigation while the most recent Enter came from a grid
    ''' text box.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven = True Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub MojList_VoNovaRedica(ByVal Kojaredica As Integer) Handles MojList.VoNovaRedica
    End Sub

    ''' <summary>
    ''' Row-change callback registered in NacrtajEkran: every row gets colour 0, and it returns True
    ''' in every case.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Dim NovaBoja As Integer = 0
        MojList.PostaviBoja(NovaBoja)
        Return True
    End Function
    ''' <summary>
    ''' F4 reloads the list just like cmdPrik; Handled keeps the key from being processed further.
    ''' </summary>
    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F4 Then
            e.Handled = True
            CistoPrik()
        End If
    End Sub
    ''' <summary>
    ''' Reload entry point. It refuses while any row is marked, so marks must first be processed or
    ''' dropped with cancel. Otherwise it shows the wait message, runs DoEvents so the message
    ''' paints, empties the grid with Odnovo, refills it, and puts focus on the plus column if the
    ''' fill succeeded.
    ''' </summary>
    Private Sub CistoPrik()
        If ImaNestoBelezeno() Then
            MsgBox("Prvo potvrdi ili otkazi tekovna lista")
            Exit Sub
        End If
        PorakaCekajTemp.Javi()
        System.Windows.Forms.Application.DoEvents()
        ' An empty org unit only gets the VnOrgEd message, and the grid keeps its rows.
        If txtSifOe.Text.Trim <> "" Then
            Odnovo()
            If PodigniDokrZaLikv() Then
                Me.ActiveControl = txtPlus
            End If
        ElseIf txtSifOe.Text.Trim = "" Then
            Msg.Por("VnOrgEd")
        End If
        ' The wait message is removed on both branches; PodigniDokrZaLikv catches its own
        ' exceptions, so this line is still reached after a failed query.
        PorakaCekajTemp.Brisi()
    End Sub
    ''' <summary>
    ''' Shared by the grid's other text boxes and txtSifObj: "*" opens the per-document options and
    ''' "/" reloads the current row from the database. Any other key is left to normal editing.
    ''' </summary>
    Private Sub txt_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSifDok.KeyPress, txtOeDokBroj.KeyPress, txtSifKup.KeyPress, txtBrDok.KeyPress, txtIdentif_Br.KeyPress, txtDatum.KeyPress, txtDokrID.KeyPress, txtDanok1.KeyPress, txtRok.KeyPress, txtSifObj.KeyPress, txtImeKup.KeyPress, txtToc200.KeyPress, txtDanok2.KeyPress, txtMagVrDan.KeyPress, txtMarza.KeyPress
        Select Case e.KeyChar
            Case "*"
                e.Handled = True
                CistoRazniOpcii()
            Case "/"
                e.Handled = True
                RefreshOdBaza()
        End Select
    End Sub
    ''' <summary>
    ''' Marks or unmarks the current row. A row whose hidden dokrid is not positive, such as the
    ''' empty trailing row, is ignored by "+" and "-".
    ''' </summary>
    Private Sub txtPlus_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPlus.KeyPress
        Select Case e.KeyChar
            Case "+"
                e.Handled = True
                If TxtVoInt(Me.txtDokrID.Text) > 0 Then
                    Dim ImaseRazliki As String = ""
                    ' With IgnorRazlTar "D" the row is marked and the cursor moves on. Otherwise
                    ' ProverkaRazlTar runs first. With no differences, or when the comparison
                    ' itself failed, the row is marked. With differences, whether or not the user
                    ' let them be corrected, the row stays unmarked and is reloaded. A False
                    ' result from a failed correction leaves the row as it was.
                    If IgnorRazlTar = "D" Then
                        Me.txtPlus.Text = "+"
                        MojList.OdiVoNarednaRedica()
                    Else
                        If ProverkaRazlTar(Me.txtSifOe.Text.Trim, Me.txtSifDok.Text.Trim, Me.txtBrDok.Text.Trim, ImaseRazliki) Then
                            If ImaseRazliki = "D" Then ' ако има razlika во tarifi не се печати
                                RefreshOdBaza()
                            Else
                                Me.txtPlus.Text = "+"
                                MojList.OdiVoNarednaRedica()
                            End If
                        End If
                    End If
                    ' Totals are recomputed after every "+" on a real row, even when the row ended
                    ' up unmarked.
                    PresmSuma()
                End If
            Case "-"
                e.Handled = True
                If TxtVoInt(Me.txtDokrID.Text) > 0 Then
                    ' A single blank unmarks the row; PresmSuma and ImaNestoBelezeno trim the cell
                    ' before testing it for "+".
                    Me.txtPlus.Text = " "
                    MojList.OdiVoNarednaRedica()
                    PresmSuma()
                End If
            Case "*"
                e.Handled = True
                CistoRazniOpcii()
            Case "/"
                e.Handled = True
                RefreshOdBaza()
        End Select
    End Sub
    Private Sub Cepnato()

    End Sub
    ''' <summary>
    ''' Fills the grid from sp_SM_Daj_Dok_Likv and returns True when the query ran. Document type
    ''' and customer are sent only when filled, while both dates are always sent. KoiSMSt is "O"
    ''' when only the open button is checked, "Z" when only the closed one is, and "S" otherwise.
    ''' Every row arrives unmarked, so the PresmSuma call after the fill leaves lblSuma at 0.00.
    ''' </summary>
    Private Function PodigniDokrZaLikv() As Boolean
        Dim dr As SqlDataReader
        Dim cmd As New SqlCommand
        Dim wCmdTxt As String
        Dim podatoci() As String
        Dim Uspesno As Boolean = False
        Dim DennovSoDDV As Decimal = 0, DanokVk1 As Decimal = 0, DanokVk2 As Decimal = 0
        Dim Razlika1 As Decimal = 0
        Dim Razlika2 As Decimal = 0
        Dim dRazlika As Date
        Dim wOeDokBr As String, wSifOe As String, wRokVal As String, wSifDok As String, wBrDok As String
        Dim DokId As Integer
        Dim IdentifBr As String, SifKup As String, ImeKup As String
        Dim nToc200 As Decimal, nDanok1 As Decimal, nDanok2 As Decimal, nMagVrDan As Decimal, nMarza As Decimal
        Dim wDatDokS As String
        Dim nSMSt As String
        Dim KoiSMSt As String

        KoiSMSt = "S"
        If optOtvoreni.Checked AndAlso Not optZatvoreni.Checked Then
            KoiSMSt = "O"
        ElseIf Not optOtvoreni.Checked AndAlso optZatvoreni.Checked Then
            KoiSMSt = "Z"
        End If

        wCmdTxt = "sp_SM_Daj_Dok_Likv"
        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = wCmdTxt
                ' Allows 500 seconds for the query, against the SqlCommand default of 30.
                .CommandTimeout = 500
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe", Me.txtSifOe.Text.Trim))
                If Me.txtSifra_Dok.Text.Trim <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Dok", Me.txtSifra_Dok.Text.Trim))
                End If
                If Me.txtSifra_Kup.Text.Trim <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", Me.txtSifra_Kup.Text.Trim))
                End If
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Me.txtDatumOd.Value))
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Me.txtDatumDo.Value))
                .Parameters.Add(New SqlParameter("@KoiSMSt", KoiSMSt))
                dr = .ExecuteReader()
                Uspesno = True
            End With
            If Uspesno Then
                ' The list is cleared only after the reader has opened, so a failed query leaves
                ' the previous rows in place.
                MojList.PocniCrtanje()
                MojList.BrisiLista()
                While dr.Read
                    wSifOe = ObjVoStr(dr.Item("Sifra_oe"))
                    wSifDok = ObjVoStr(dr.Item("Sifra_Dok"))
                    wBrDok = ObjVoStr(dr.Item("Broj_Dok"))
                    nSMSt = ObjVoStr(dr.Item("SMSt"))
                    ' The visible interen column gets the display form built by
                    ' UnvFormat.OeDokBroj, and the raw type and number also go into the hidden
                    ' columns used by the stored procedures.
                    wOeDokBr = UnvFormat.OeDokBroj(wSifOe, wSifDok, wBrDok)
                    DokId = ObjVoInt(dr.Item("DokrId"))
                    nToc200 = ObjVoDec(dr.Item("Toc200"))
                    nDanok1 = ObjVoDec(dr.Item("Danok1"))
                    nDanok2 = ObjVoDec(dr.Item("Danok2"))
                    nMagVrDan = ObjVoDec(dr.Item("MagVrDan"))
                    nMarza = ObjVoDec(dr.Item("Marza"))
                    dRazlika = ObjVoDate(dr.Item("Datum_Dok"))
                    wDatDokS = dRazlika.ToShortDateString
                    wRokVal = ObjVoStr(dr.Item("Rok"))
                    IdentifBr = ObjVoStr(dr.Item("Identif_Br"))
                    SifKup = ObjVoStr(dr.Item("Sifra_Kup"))
                    ImeKup = ObjVoStr(dr.Item("ImeKup"))

                    ' Running sums in the order of the totals labels: DennovSoDDV for toc200,
                    ' Razlika1 and Razlika2 for danok1 and danok2, DanokVk1 for marza, and
                    ' DanokVk2 for magvrdan. For example, two rows with toc200 of 100.00 and 25.50
                    ' leave lblSUMIznos at "125.50".
                    DennovSoDDV = DennovSoDDV + nToc200
                    Razlika1 = Razlika1 + nDanok1
                    Razlika2 = Razlika2 + nDanok2
                    DanokVk1 = DanokVk1 + nMarza
                    DanokVk2 = DanokVk2 + nMagVrDan
                    Dim a As String = " "
                    ' The element order must match the column order from NacrtajEkran: the first
                    ' element is the blank plus value and the last is the empty proveren flag.
                    podatoci = New String() {a, nSMSt, wOeDokBr, IdentifBr, wDatDokS, wRokVal, SifKup, ImeKup, nToc200.ToString("0.00"), nDanok1.ToString("0.00"), nDanok2.ToString("0.00"), nMarza.ToString("0.00"), nMagVrDan.ToString("0.00"), ObjVoStr(DokId), wSifDok, wBrDok, ""}
                    MojList.DodajRedica(podatoci)
                End While
                dr.Close()
                MojList.DodajRedica()
                MojList.ZavrsiCrtanjeBezFokus()
                MojList.PocniBezFokus()
                PresmSuma()
                lblSUMIznos.Text = DennovSoDDV.ToString("0.00")
                lblSUMTar1.Text = Razlika1.ToString("0.00")
                lblSUMTar2.Text = Razlika2.ToString("0.00")
                lblSUMMarza.Text = DanokVk1.ToString("0.00")
                lblSUMProdVred.Text = DanokVk2.ToString("0.00")

            End If
        Catch ex As Exception
            ' On failure the reader is closed if it was opened; the inner Try absorbs the error
            ' raised when it never was.
            Uspesno = False
            Try
                dr.Close()
            Catch ex2 As Exception

            End Try
            System.Windows.Forms.MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try
        Return Uspesno
    End Function
    ''' <summary>
    ''' Empties the grid down to the single trailing row and clears the message text; CistoPrik
    ''' calls it before each fill.
    ''' </summary>
    Protected Sub Odnovo()
        MojList.PocniCrtanje()
        MojList.BrisiLista()
        MojList.DodajRedica()
        MojList.ZavrsiCrtanjeBezFokus()
        MojList.PocniBezFokus()
        TekstPoraki.Text = ""
    End Sub
    ''' <summary>
    ''' Only rows that are both marked and have a positive dokrid count. Rows are read by 1-based
    ''' index up to BrojNaRedici, and the sum is written with two decimals. For example, marked rows
    ''' of 100.00 and 25.50 show "125.50", and no marks show "0.00".
    ''' </summary>
    Private Sub PresmSuma()
        'Ovie funkcii ja presmetuvaat sumata na izbrani dokumenti i ja vo2montiraat vo lzbar text boxot za sumata
        Dim i As Integer = 0, UlovnoBr2 As Integer, posta As Integer = 0
        Dim plu As String = ""
        UlovnoBr2 = MojList.BrojNaRedici
        Dim Suma As Decimal = 0
        For i = 1 To UlovnoBr2
            plu = ""
            posta = -1
            plu = MojList.Pole("plus", i)
            If plu.Trim = "+" Then
                posta = ObjVoInt(MojList.Pole("dokrid", i))
                If posta > 0 Then
                    Suma = Suma + ObjVoDec(MojList.Pole("toc200", i))
                End If
            End If
        Next i
        lblSuma.Text = Suma.ToString("0.00")
    End Sub
    ''' <summary>
    ''' Cancel reloads the list with the current filters, which drops every mark because each row is
    ''' rebuilt unmarked.
    ''' </summary>
    Protected Overrides Sub IzvrsiPonistuvanje()
        PodigniDokrZaLikv()

    End Sub
    ''' <summary>
    ''' Processing needs a positive org unit. cmdObrabotka is disabled while the marked rows are
    ''' written, then the list is reloaded so the new statuses show and the marks clear.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        If TxtVoInt(txtSifOe.Text.Trim) <= 0 Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If
        cmdObrabotka.Enabled = False
        CistaObrab()
        cmdObrabotka.Enabled = True
        PodigniDokrZaLikv()

    End Sub
    ''' <summary>
    ''' Walks the marked rows in grid order and toggles each document's SMSt: a row showing "L" gets
    ''' a blank, and any other row gets "L". When bSMLikvMoraProv is "D", a row headed for "L"
    ''' without "D" in proveren only gets the neproveren-dok message and is skipped. The first
    ''' Likv_1 failure stops the loop, and rows already written keep their new status.
    ''' </summary>
    Private Sub CistaObrab()
        Dim wSifOe As String, wSifDok As String, wBrDok As String
        Dim i As Integer = 0, UlovnoBr2 As Integer, posta As Integer = 0
        Dim Plus As String = ""
        Dim SMSt As String, BesoStar As String
        UlovnoBr2 = MojList.BrojNaRedici
        For i = 1 To UlovnoBr2
            Plus = ""
            posta = -1
            Plus = MojList.Pole("plus", i)
            If Plus.Trim = "+" Then
                posta = ObjVoInt(MojList.Pole("dokrid", i))
                If posta > 0 Then
                    BesoStar = ObjVoStr(MojList.Pole("besest", i)).Trim
                    If BesoStar = "L" Then
                        SMSt = " "
                    Else
                        SMSt = "L"
                    End If
                    wSifDok = ObjVoStr(MojList.Pole("sifradok", i)).Trim
                    wBrDok = ObjVoStr(MojList.Pole("brojdok", i)).Trim
                    ' The org unit comes from the header field, not from the grid row.
                    wSifOe = Me.txtSifOe.Text.Trim
                    If bSMLikvMoraProv = "D" AndAlso SMSt = "L" AndAlso MojList.Pole("proveren", i) <> "D" Then
                        Msg.Por("neproveren-dok", UnvFormat.OeDokBroj(wSifOe, wSifDok, wBrDok))
                    ElseIf Not Likv_1(wSifOe, wSifDok, wBrDok, posta, SMSt) Then
                        Exit Sub
                    End If
                End If
            End If
        Next i

    End Sub
    ''' <summary>
    ''' Writes one status with sp_SM_Stavi_SMst, without a transaction, so each call stands on its
    ''' own. It returns False without calling the procedure when the org unit or DokrId is not
    ''' positive, and False after showing the error when the call throws.
    ''' </summary>
    Private Function Likv_1(ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrDok As String, ByVal wDokrId As Integer, ByVal wSMSt As String) As Boolean
        If TxtVoInt(wSifOe) <= 0 OrElse wDokrId <= 0 Then
            Return False
        End If
        Dim cmd As New SqlCommand

        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_Stavi_SMst"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe", wSifOe))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", wSifDok))
                .Parameters.Add(New SqlParameter("@Broj_Dok", wBrDok))
                .Parameters.Add(New SqlParameter("@DokrId", wDokrId))
                .Parameters.Add(New SqlParameter("@SMst", wSMSt))
                .ExecuteNonQuery()
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Opens the option list for the current grid row, with the branches treating Izlez as the
    ''' 1-based position in PrefOpc: 1 is p-plt and 8 is refresh-dok. Every action uses the header
    ''' txtSifOe together with the row's hidden type, number and dokrid.
    ''' </summary>
    Private Sub CistoRazniOpcii()
        Dim Izlez As Integer = 1
        Dim PrefOpc() As String = {resTek.GetStrRob("p-plt"), resTek.GetStrRob("p-kalk"), resTek.GetStrRob("korekc-opsti-pod"), resTek.GetStrRob("korekc-po-artikli"), resTek.GetStrRob("m-storno"), resTek.GetStrRob("korekc-ddv-stapki"), resTek.GetStrRob("korekc-fakt-ceni"), resTek.GetStrRob("refresh-dok")}
        If Izbor.OpciiGrp("prazen", PrefOpc, Izlez) Then
            ' The header edit, item edit, tax-rate correction and price correction all need
            ' MozeIzmena to succeed and report "D" (a stored SMSt that is blank or "N"); a failed
            ' lookup also blocks them.
            If Izlez = 3 OrElse Izlez = 4 OrElse Izlez = 6 OrElse Izlez = 7 Then
                Dim wMozeIzm As String = ""
                If Not MozeIzmena(txtSifOe.Text, txtSifDok.Text, txtBrDok.Text, wMozeIzm) OrElse wMozeIzm = "N" Then
                    Msg.Kazi("ne-moze-prom-zaradi-status")
                    Exit Sub
                End If
            End If
            ' Item edit, storno and price correction are refused for the document types that
            ' SpecDokPoArt picks out.
            If Izlez = 4 OrElse Izlez = 5 OrElse Izlez = 7 Then
                If SpecDokPoArt(txtSifDok.Text) Then
                    Msg.Kazi("ne-moze-likv-art-tipd")
                    Exit Sub
                End If
            End If
            If Izlez = 1 Then
                ' Options 1 and 2 differ only in the TipObrazec passed to
                ' IzvMater.FakturaKalkulacija.
                IzvMater.FakturaKalkulacija("E", txtSifOe.Text, txtSifDok.Text, txtBrDok.Text, "", TipObrazec.PLT, False, DaNe.Ne, 1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
            ElseIf Izlez = 2 Then
                IzvMater.FakturaKalkulacija("E", txtSifOe.Text, txtSifDok.Text, txtBrDok.Text, "", TipObrazec.Kalkulacija, False, DaNe.Ne, 1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
            ElseIf Izlez = 3 Then
                If IzmeniOpstiPod(txtSifOe.Text, txtSifDok.Text, txtBrDok.Text, TxtVoInt(txtDokrID.Text)) Then
                    ' A successful header edit sets the hidden proveren cell to "D", which
                    ' CistaObrab requires before status "L" when bSMLikvMoraProv is "D". The flag
                    ' lives only in the grid and is gone after the next reload.
                    txtProveren.Text = "D"
                    RefreshOdBaza()
                End If
            ElseIf Izlez = 4 Then
                If IzmeniPoArt(txtSifOe.Text, txtSifDok.Text, txtBrDok.Text, TxtVoInt(txtDokrID.Text)) Then
                    RefreshOdBaza()
                End If
                ' With bSMLikvMoraProv "D", the header dialog follows the item edit whether or not
                ' any items changed, so the row can become checked in the same pass.
                If bSMLikvMoraProv = "D" Then
                    If IzmeniOpstiPod(txtSifOe.Text, txtSifDok.Text, txtBrDok.Text, TxtVoInt(txtDokrID.Text)) Then
                        txtProveren.Text = "D"
                        RefreshOdBaza()
                    End If
                End If
            ElseIf Izlez = 5 Then
                ' No row reload follows a storno; the new document is reported only by the message
                ' from CistoStorno.
                NapraviStorno(txtSifOe.Text, txtSifDok.Text, txtBrDok.Text, TxtVoInt(txtDokrID.Text))
            ElseIf Izlez = 6 Then
                If KorekcDDVStapki(txtSifOe.Text, txtSifDok.Text, txtBrDok.Text, TxtVoInt(txtDokrID.Text)) Then
                    RefreshOdBaza()
                End If
            ElseIf Izlez = 7 Then
                If KorekcNabCeni(txtSifOe.Text, txtSifDok.Text, txtBrDok.Text, TxtVoInt(txtDokrID.Text)) Then
                    RefreshOdBaza()
                End If
            ElseIf Izlez = 8 Then
                RefreshOdBaza()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reloads the current row's visible and hidden cells from a BazaDokr keyed by the header org
    ''' unit and the row's type and number. If the document cannot be loaded, the row is left
    ''' unchanged. The plus, besest and proveren cells are not touched, so a mark survives the
    ''' reload.
    ''' </summary>
    Private Sub RefreshOdBaza()
        Dim wSifOe As String, wSifDok As String, wBrojDok As String, MojDok As BazaDokr
        wSifOe = txtSifOe.Text
        wSifDok = txtSifDok.Text
        wBrojDok = txtBrDok.Text
        MojDok = New BazaDokr
        With MojDok
            .Sifra_oe = wSifOe
            .Sifra_dok = wSifDok
            .Broj_dok = wBrojDok
            If .SostObj = SostDataObj.DefiniranOdBaza Then
                txtOeDokBroj.Text = UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_dok, .Broj_dok)
                txtDatum.Text = .Datum_dok.ToShortDateString
                txtSifKup.Text = .Sifra_Kup
                txtImeKup.Text = BazaKomint.ImeDaj(.Sifra_Kup)
                txtDokrID.Text = .DokrID.ToString("0")
                txtToc200.Text = .Toc200.ToString("0.00")
                txtSifDok.Text = wSifDok
                txtBrDok.Text = .Broj_dok
                txtIdentif_Br.Text = .Identif_Br
                txtDanok1.Text = .Danok1.ToString("0.00")
                txtDanok2.Text = .Danok2.ToString("0.00")
                txtMagVrDan.Text = .MagVrDan.ToString("0.00")
                txtMarza.Text = .Marza.ToString("0.00")
                txtRok.Text = .Rok.ToString("0")
            End If
        End With
    End Sub
    ''' <summary>
    ''' Edits one document header. It loads the document, checks MozeIzmDatum against both the
    ''' stored and the new date, shows NorrelorSMLikv prefilled with the stored values, and writes
    ''' the result with sp_SM_Stavi_Opsti_Dokr inside a transaction. The entered toc200 must stay
    ''' within 5 of the recomputed total, or nothing is written.
    ''' </summary>
    Private Function IzmeniOpstiPod(ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrojDok As String, ByVal wDokrId As Integer) As Boolean
        If TxtVoInt(wSifOe) <= 0 OrElse wDokrId <= 0 Then
            Return False
        End If
        Dim cmd As SqlCommand
        Dim StrinCmd As String
        Dim Dozvola As Boolean
        Dim DatumOd As Date = DatumNaServerot(True)
        Dim PomDatum As Date
        Dim SifKup As String, BrojPomD As Integer
        Dim Ispratnica As String, Identif_Br As String, Kd As String, wKto As String
        Dim nNovToc200 As Decimal
        Dim Uspesno As Boolean = False, Tran As Data.SqlClient.SqlTransaction, wToc200Sega As Decimal
        Kd = ""
        Dim MojDokr As New BazaDokr
        With MojDokr
            .Sifra_oe = wSifOe
            .Sifra_dok = wSifDok
            .Broj_dok = wBrojDok
            If Not .SostObj = SostDataObj.DefiniranOdBaza Then
                MsgBox("Can not load document")
                Return False
            End If
            If Not MozeIzmDatum(wSifOe, wSifDok, wBrojDok, .Datum_dok) Then
                Return False
            End If
            SifKup = .Sifra_Kup
            nNovToc200 = .Toc200
            PomDatum = .Datum_dok
            BrojPomD = .Rok
            Identif_Br = .Identif_Br
            Ispratnica = .Ispratnica
            Kd = .Kod_Danok
            wKto = .Kto
            ' nNovToc200 is read before NajdiSmestiZbirovi and wToc200Sega after it, so the dialog
            ' can show the two amounts side by side when they differ.
            Call .NajdiSmestiZbirovi(MojDokr.DanDokCena, MojDokr.DanMagCena, Kd)
            wToc200Sega = .Toc200
        End With
        Dim wForm As New NorrelorSMLikv("a-qwe", bSMLikvMoraProv)
        With wForm
            .lbltxtInterenBroj.Text = UnvFormat.OeDokBroj(wSifOe, wSifDok, wBrojDok)
            If PreduprDobPriPriem = "D" AndAlso MojDokr.VlIzl = "V" Then
                .wMojDokr = MojDokr
            Else
                .wMojDokr = Nothing
            End If
            .txtIspratnica.Text = Ispratnica
            .txtIdentif_br.Text = Identif_Br
            .txtDatum_dok.Value = PomDatum
            .txtRok.Text = BrojPomD.ToString
            .txtDatum_dosp.Value = PomDatum.AddDays(BrojPomD)
            .txtKomint.Text = SifKup
            .lblImeKomint.Text = BazaKomint.ImeDaj(SifKup)
            ' With bSMLikvMoraProv "D" the amount starts empty instead of prefilled, and the
            ' recomputed value is shown next to it.
            If bSMLikvMoraProv = "D" Then
                .txtToc200.Text = ""
            Else
                .txtToc200.Text = nNovToc200.ToString("0.00")
            End If
            .lbltxtPoPresmToc200.Text = wToc200Sega.ToString("0.00")
            .txtKto.Text = wKto
            .Kod_Danok = Kd
            .wSifDok = wSifDok
            .ShowDialog()
            If Not .Izbra Then
                Return False
            End If
            SifKup = .txtKomint.Text.Trim
            nNovToc200 = TxtVoDec(.txtToc200.Text)
            PomDatum = .txtDatum_dok.Value
            BrojPomD = TxtVoInt(.txtRok.Text)
            Identif_Br = .txtIdentif_br.Text.Trim
            Ispratnica = .txtIspratnica.Text.Trim
            wKto = .txtKto.Text
            Kd = .Kod_Danok
            ' SmenetKodDanok reports a changed tax code. The totals are then recomputed under the
            ' new code so the amount check below compares against them, and after the write
            ' KorekcDDVStapki runs.
            Dozvola = .SmenetKodDanok
            If Dozvola Then
                Call MojDokr.NajdiSmestiZbirovi(MojDokr.DanDokCena, MojDokr.DanMagCena, Kd)
                wToc200Sega = MojDokr.Toc200
            End If
        End With

        If Not MozeIzmDatum(wSifOe, wSifDok, wBrojDok, PomDatum) Then
            Return False
        End If
        ' For example, typing 1000.00 against a computed 1006.00 gives a difference of -6.00,
        ' which is above 5 in absolute value, so razl-iznos shows "-6.00 den" and the edit is
        ' dropped. The suffix follows TekParam.Drzava: km for BH, eur for HR and CG, din for SR,
        ' and den otherwise.
        If Math.Abs(nNovToc200 - wToc200Sega) > 5 Then
            Dim dRazl As Decimal = nNovToc200 - wToc200Sega
            Dim OfMoneyT As String = " den"
            If TekParam.Drzava = "BH" Then
                OfMoneyT = " km"
            ElseIf TekParam.Drzava = "HR" Then
                OfMoneyT = " eur"
            ElseIf TekParam.Drzava = "SR" Then
                OfMoneyT = " din"
            ElseIf TekParam.Drzava = "HR" OrElse TekParam.Drzava = "CG" Then
                OfMoneyT = " eur"
            End If
            Msg.Kazi("razl-iznos", dRazl.ToString & OfMoneyT)
            Msg.Kazi("dok-nema-da-e-izmenet")
            Return False
        End If
        cmd = New SqlCommand
        StrinCmd = ""
        ' The transaction is opened on cn and attached to the command, which must carry it to run
        ' on that connection.
        Tran = cn.BeginTransaction
        Try
            With cmd
                .Transaction = Tran
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_Stavi_Opsti_Dokr"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe", wSifOe))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", wSifDok))
                .Parameters.Add(New SqlParameter("@Broj_Dok", wBrojDok))
                .Parameters.Add(New SqlParameter("@DokrId", wDokrId))
                .Parameters.Add(New SqlParameter("@nSifra_Kup", SifKup))
                .Parameters.Add(New SqlParameter("@nToc200", nNovToc200))
                .Parameters.Add(New SqlParameter("@nDatum_Dok", PomDatum))
                .Parameters.Add(New SqlParameter("@nRok", BrojPomD))
                .Parameters.Add(New SqlParameter("@nIdentif_Br", Identif_Br))
                .Parameters.Add(New SqlParameter("@nIspratnica", Ispratnica))
                .Parameters.Add(New SqlParameter("@Kto", wKto))
                .Parameters.Add(New SqlParameter("@Kod_Danok", Kd))
                .ExecuteNonQuery()
                Uspesno = True
            End With
            If Uspesno Then
                Tran.Commit()
                Msg.Kazi(PrefixNeKod & resTek.GetStrRob("vneseno"))
            Else
                Tran.Rollback()
                Msg.Kazi(PrefixNeKod & resTek.GetStrRob("nevneseno"))
            End If
            ' Runs after the commit and outside the transaction; its outcome does not change the
            ' returned Uspesno.
            If Dozvola AndAlso KorekcDDVStapki(wSifOe, wSifDok, wBrojDok, wDokrId) Then
                RefreshOdBaza()
            End If
        Catch ex As Exception
            Uspesno = False
            Try
                Tran.Rollback()
            Catch ex2 As Exception

            End Try
            MsgBox(ex.Message)
        End Try
        wForm = Nothing
        Return Uspesno
    End Function
    ''' <summary>
    ''' Creates a storno for the current document. It refuses when UnvStorno reports the document as
    ''' already storniran. The storno type comes from the document type's SifraDokStorno, which must
    ''' be positive and loadable. The user is asked for a date and identifier, prefilled with today
    ''' and the original identifier, and the new date is checked with MozeIzmDatum before
    ''' CistoStorno takes over.
    ''' </summary>
    Private Function NapraviStorno(ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrojDok As String, ByVal wDokrId As Integer) As Boolean
        If TxtVoInt(wSifOe) <= 0 OrElse wDokrId <= 0 Then
            Return False
        End If
        Dim MojDatumServer As Date = DatumNaServerot(True)
        Dim NovDatum As Date, NovIdentif As String
        Dim MojDokrOrig As New BazaDokr
        Dim ZatStorno As UnvStorno.StornoDokr
        With MojDokrOrig
            .Sifra_oe = wSifOe
            .Sifra_dok = wSifDok
            .Broj_dok = wBrojDok
            If Not .SostObj = SostDataObj.DefiniranOdBaza Then
                MsgBox("Can not load document")
                Return False
            End If
            ZatStorno = UnvStorno.ProveriDokrStorno(MojDokrOrig.DokrID)
            If ZatStorno = UnvStorno.StornoDokr.Storniran OrElse ZatStorno = UnvStorno.StornoDokr.Storniran_i_StornoNaDrugDok Then
                Msg.Por("dok-e-storniran")
                Return False
            End If
        End With
        Dim MojTipDok As New BazaTipDok, Pag As Greski, PagStor As Greski, MojTipDokStor As BazaTipDok
        If Not MojTipDok.Podigni(wSifDok, PodigniOpcii.Postoecki, Pag) Then
            Msg.Kazi(PrefixNeKod & resTek.GetStrRob("vnesidok"))
            Return False
        End If
        Dim wSifDokStorno As String = MojTipDok.SifraDokStorno
        If TxtVoInt(wSifDokStorno) <= 0 Then
            Msg.Kazi(PrefixNeKod & resTek.GetStrRob("nema-storno-dok") & ": " & wSifDokStorno)
            Return False
        End If
        MojTipDokStor = New BazaTipDok
        If Not MojTipDokStor.Podigni(wSifDokStorno, PodigniOpcii.Postoecki, PagStor) Then
            Msg.Kazi(PrefixNeKod & resTek.GetStrRob("nema-storno-dok") & ": " & wSifDokStorno)
            Return False
        End If

        NovDatum = Date.Today
        NovIdentif = MojDokrOrig.Identif_Br

        Dim wFormStornoPodat As New NorrelorSMDatIdentif("a-vnesi-podat-storno", "")
        With wFormStornoPodat
            .lbltxtInterenBroj.Text = UnvFormat.OeDokBroj(wSifOe, wSifDok, wBrojDok)
            .txtIdentif_br.Text = NovIdentif
            .txtDatum_dok.Value = NovDatum
            .ShowDialog()
            If Not .Izbra Then
                Return False
            End If
            NovIdentif = .txtIdentif_br.Text.Trim
            NovDatum = .txtDatum_dok.Value
            If Not MozeIzmDatum(wSifOe, wSifDok, wBrojDok, NovDatum) Then
                Return False
            End If

        End With
        Return CistoStorno(MojDokrOrig, wSifDokStorno, NovDatum, NovIdentif)

    End Function
    ''' <summary>
    ''' After confirmation, builds a new BazaDokr with the next number of the storno type, copied
    ''' from the original through KopirajOdDrugObj. It saves the document and the UnvStorno link in
    ''' one transaction, so either both are written or neither is.
    ''' </summary>
    Private Function CistoStorno(ByVal MojDokrOrig As BazaDokr, ByVal wSifDokStorno As String, ByVal wNovDatum As Date, ByVal wNovIdentif As String) As Boolean
        Dim Pag As Greski
        TekstPoraki.Text = ""
        If Not Msg.Norrelor("kreir-storno-dok", DaNe.Ne, True) Then
            Return False
        End If
        Dim MojDokrStorno As New BazaDokr, Uspesno As Boolean = False
        With MojDokrStorno
            .ForsNov = True
            .Sifra_oe = MojDokrOrig.Sifra_oe
            .Sifra_dok = wSifDokStorno
            .Broj_dok = .SledenBroj
            .Sifra_prim = ""
            .Imadodatna = ""
            .Broj_nal = 0
            Call .KopirajOdDrugObj(MojDokrOrig, True, True, True, False, True, True, "D", True, True)
            .Sifra_Div = MojDokrOrig.Sifra_Div
            .Kod_Danok = MojDokrOrig.Kod_Danok
            ' Each copied item takes the document-level DanDokCena and DanMagCena before the
            ' totals are recomputed.
            If Not .Stavki Is Nothing Then
                Dim RRR As Integer = .Stavki.Length
                For RBR As Integer = 0 To RRR - 1
                    .Stavki(RBR).STDanDokCena = .DanDokCena
                    .Stavki(RBR).STDanMagCena = .DanMagCena
                Next
            End If
            .Datum_dok = wNovDatum
            .Identif_Br = wNovIdentif
            Call .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, .Kod_Danok)
            Dim myTrans As Data.SqlClient.SqlTransaction
            myTrans = cn.BeginTransaction
            Try
                Uspesno = .Zacuvaj(Pag, myTrans)
                If Uspesno Then Uspesno = UnvStorno.DodajDokrStorno(MojDokrOrig.DokrID, .DokrID, myTrans)
                If Uspesno Then
                    myTrans.Commit()
                    Msg.Kazi(PrefixNeKod & resTek.GetStrRob("m-vnesendok") & " " & UnvFormat.OeDokBroj(MojDokrStorno.Sifra_oe, MojDokrStorno.Sifra_dok, MojDokrStorno.Broj_dok))
                Else
                    myTrans.Rollback()
                    Msg.Kazi(PrefixNeKod & resTek.GetStrRob("nevneseno"))
                End If
            Catch ex As Exception
                Uspesno = False
                Try
                    myTrans.Rollback()
                Catch ex2 As Exception

                End Try
                MsgBox(ex.Message)
            End Try
        End With
        Return Uspesno
    End Function
    ''' <summary>
    ''' Returns True at the first row PresmSuma would count, a "+" with a positive dokrid; CistoPrik
    ''' uses it to refuse a reload that would discard marks.
    ''' </summary>
    Private Function ImaNestoBelezeno() As Boolean
        Dim i As Integer = 0, UlovnoBr2 As Integer, posta As Integer = 0
        Dim plu As String = ""
        UlovnoBr2 = MojList.BrojNaRedici
        Dim Suma As Decimal = 0
        For i = 1 To UlovnoBr2
            plu = MojList.Pole("plus", i)
            If plu.Trim = "+" Then
                posta = ObjVoInt(MojList.Pole("dokrid", i))
                If posta > 0 Then
                    Return True
                End If
            End If
        Next i
        Return False
    End Function
    ''' <summary>
    ''' Edits the items of one document. After loading, the date check and a recompute of the
    ''' totals, NorrelorSMDokArt shows the items with the price column chosen by PredvCeniVidi and
    ''' the org-unit list from NajdiGrOrgPredlC. The changes from DajRazliki are written one by one
    ''' with Izmeni_1_Stavr and the totals recalculated, all in one transaction. The first failure
    ''' rolls back every change and shows its message.
    ''' </summary>
    Private Function IzmeniPoArt(ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrojDok As String, ByVal wDokrId As Integer) As Boolean
        If TxtVoInt(wSifOe) <= 0 OrElse wDokrId <= 0 Then
            Return False
        End If
        Dim DatumOd As Date = DatumNaServerot(True)
        Dim MojDokr As BazaDokr
        Dim Uspesno As Boolean = False
        MojDokr = New BazaDokr
        With MojDokr
            .Sifra_oe = wSifOe
            .Sifra_dok = wSifDok
            .Broj_dok = wBrojDok
            If Not .SostObj = SostDataObj.DefiniranOdBaza Then
                MsgBox("Can not load document")
                Return False
            End If
            If Not MozeIzmDatum(wSifOe, wSifDok, wBrojDok, .Datum_dok) Then
                Return False
            End If
            Call .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, .Kod_Danok)
        End With
        Dim wToc200 As Decimal = MojDokr.Toc200
        Dim SviRazl As NorrelorSMDokArt.SMDokArt(), RRR As Integer
        Dim aSt() As String = Nothing
        ' The org-unit list is built only when TekParam.TxTipdPredlNabC is set; otherwise aSt
        ' stays Nothing.
        If Not TekParam.TxTipdPredlNabC = "" Then
            Call NajdiGrOrgPredlC(TxGrOrgPredlNabc, aSt)
        End If
        Dim Predvidena, PredvidenaM As Integer
        Call PredvCeniVidi(MojDokr, Predvidena, PredvidenaM)

        Dim wForm As New NorrelorSMDokArt("a-sm-izmdokart", MojDokr.Sifra_oe, MojDokr.Stavki, MojDokr, bNabCKatArtBezDDV, PreduprDobPriPriem, TesnaMaska, aSt, bTxTipdPredlNabcGrupa, Predvidena)

        With wForm
            .lbltxtInterenBroj.Text = UnvFormat.OeDokBroj(wSifOe, wSifDok, wBrojDok)
            .ShowDialog()
            If Not .Izbra Then
                Return False
            End If
            SviRazl = .DajRazliki()

            ' Both Nothing and an empty array count as no change, and nothing is written.
            If SviRazl Is Nothing OrElse SviRazl.Length <= 0 Then
                'na prv pogon da ne bara potvrda ako nema razlika
                Msg.Kazi("nema-promena-stavki")
                Return False
            End If
            RRR = SviRazl.Length
            Dim Poraka As String = ""
            Dim SqlTr As Data.SqlClient.SqlTransaction
            SqlTr = cn.BeginTransaction
            Try
                Dim IRed As Integer
                For IRed = 0 To RRR - 1
                    Uspesno = Izmeni_1_Stavr(MojDokr, SviRazl(IRed), SqlTr, Poraka)
                    If Not Uspesno Then Exit For
                Next
                If Uspesno Then Uspesno = Rekalk_Zbirovi_Dokr(MojDokr, SqlTr, Poraka)
                If Uspesno Then
                    SqlTr.Commit()
                    Msg.Kazi(PrefixNeKod & resTek.GetStrRob("vneseno"), RRR.ToString & " art")
                Else
                    SqlTr.Rollback()
                    MsgBox(Poraka)
                    Msg.Kazi(PrefixNeKod & resTek.GetStrRob("nevneseno"))
                End If


            Catch ex As Exception
                Uspesno = False
                Try
                    SqlTr.Rollback()
                Catch ex2 As Exception

                End Try
                MsgBox(Poraka)
            End Try
        End With
        Return Uspesno
    End Function
    ''' <summary>
    ''' Copies the group's OrgEdinici into the ByRef array, growing it by one slot per unit. The
    ''' result is Nothing when the group cannot be loaded or has no units, and whatever array came
    ''' in is discarded either way.
    ''' </summary>
    Private Shared Sub NajdiGrOrgPredlC(ByVal TxGrOrgPredlNabc As String, ByRef acTxGrOrgPredlNabc() As String)
        Dim cGrO As New BazaGrOrg, Gr As Greski
        acTxGrOrgPredlNabc = Nothing
        If Not cGrO.Podigni(TxGrOrgPredlNabc, PodigniOpcii.Postoecki, Gr) Then Exit Sub
        If cGrO.OrgEdinici Is Nothing Then Exit Sub
        acTxGrOrgPredlNabc = New String() {}
        For IOE As Integer = 0 To UBound(cGrO.OrgEdinici)
            ReDim Preserve acTxGrOrgPredlNabc(IOE)
            acTxGrOrgPredlNabc(IOE) = cGrO.OrgEdinici(IOE)
        Next
    End Sub

    ''' <summary>
    ''' Works out which fixed price column to propose, as a column number, with -1 meaning none.
    ''' Only KonfICeni "D", "C" or "K" go on, and with "K" both results end at -1. Once
    ''' UnvMater.DajKoiCeniIMoze succeeds, a result stays 0 when its code is empty or maps outside 1
    ''' to CeniFixKolku + 4.
    ''' </summary>
    Private Sub PredvCeniVidi(ByVal wMojDokr As BazaDokr, ByRef wPredvidenaCena As Integer, ByRef wPredvidenaCenaM As Integer)
        Dim KonfCen As String = TekParam.KonfICeni
        Dim wTipdPredlNabcGrupa As String = ""
        Dim wTxTipdPredlCena As String = ""
        Dim wTxTipdPredlCenaM As String = ""
        Dim wPredvNemaSvojaPredlC As Boolean = False
        wPredvidenaCena = -1
        wPredvidenaCenaM = -1
        Dim sMagacinski As String = ""
        Dim sPoslednaNabc As String = ""
        If Not (KonfCen = "D" OrElse KonfCen = "C" OrElse KonfCen = "K") Then Exit Sub
        If wMojDokr.Sifra_oe = "" OrElse wMojDokr.Sifra_dok.Trim = "" Then Exit Sub
        If wMojDokr.Sifra_Za = "3" AndAlso wMojDokr.Sifra_prim.Trim = "" Then
            'A sporno nema primatel = nekvo ispravka ne znam za koj arhivski dokument
            Exit Sub
        End If
        If Not UnvMater.DajKoiCeniIMoze(wMojDokr.Sifra_dok, wMojDokr.Sifra_oe, wMojDokr.Sifra_prim, wTxTipdPredlCena, wTxTipdPredlCenaM, wTipdPredlNabcGrupa, sMagacinski, sPoslednaNabc) Then Exit Sub
        If (sMagacinski = "N" AndAlso wMojDokr.VlIzl = "I" AndAlso TekParam.PrivDozvoliDokCenaIzlez = "D" AndAlso TekKorisnik.ProvPrivKonceptDefNe(Korisnik.PrivKoncept.DozvoliDokCenaIzlez) = "D") Then sMagacinski = "D"
        wPredvidenaCena = 0 : wPredvidenaCenaM = 0
        If Not wTxTipdPredlCena = "" Then
            If KonfCen = "D" OrElse KonfCen = "C" Then
                Dim kFx As Integer = NajdiFixOpc(wTxTipdPredlCena)
                ' For example, with CeniFixKolku 6, a code starting with "7" maps to 8, which is
                ' within the limit of 10, so 8 is proposed.
                If kFx > 0 AndAlso kFx <= TekParam.CeniFixKolku + 4 Then wPredvidenaCena = kFx
            End If
        End If
        If Not wTxTipdPredlCenaM = "" Then
            If KonfCen = "D" OrElse KonfCen = "C" Then
                Dim kFx As Integer = NajdiFixOpc(wTxTipdPredlCenaM)
                If kFx > 0 AndAlso kFx <= TekParam.CeniFixKolku + 4 Then wPredvidenaCenaM = kFx
            End If
        End If
        If wTipdPredlNabcGrupa = "N" Then wPredvNemaSvojaPredlC = True
        If KonfCen = "K" Then
            wPredvidenaCena = -1
            wPredvidenaCenaM = -1
        End If
    End Sub
    ''' <summary>
    ''' Maps the first character of a price code to a column: 7 gives CeniFixKolku + 2, 0 gives + 1,
    ''' 8 gives + 3, 9 gives + 4, and other digits stay as they are. With CeniFixKolku 6, the codes
    ''' 0, 7, 8 and 9 give 7, 8, 9 and 10. The code must not be empty because Substring(0, 1) needs
    ''' one character, and both callers check for that.
    ''' </summary>
    Private Function NajdiFixOpc(ByVal wKoiCeni As String) As Integer
        Dim nKolona As Integer = TxtVoInt(wKoiCeni.Substring(0, 1))
        If nKolona = 7 Then
            nKolona = TekParam.CeniFixKolku + 2 'FaktC = 7, а povekepatnoto ja ima vo red 12 na mesto pozicija 9  
        ElseIf nKolona = 0 Then
            nKolona = TekParam.CeniFixKolku + 1  '8-ta kolona vo pricelni opcii
        ElseIf nKolona = 8 Then
            nKolona = TekParam.CeniFixKolku + 3
        ElseIf nKolona = 9 Then
            nKolona = TekParam.CeniFixKolku + 4
        End If
        Return nKolona
    End Function
    ''' <summary>
    ''' Changes one existing item through sp_SM_IzmStavr_Vlez, or adds it through Nov_1_Stavr when
    ''' NovE is "D", inside the caller's transaction. Only documents with VlIzl "V" and a Sifra_Za
    ''' other than "3" are allowed.
    ''' </summary>
    Private Function Izmeni_1_Stavr(ByVal wMojDokr As BazaDokr, ByVal cRazl As NorrelorSMDokArt.SMDokArt, ByVal sqlTrans As Data.SqlClient.SqlTransaction, ByRef wPoraka As String) As Boolean
        If TxtVoInt(wMojDokr.Sifra_oe) <= 0 OrElse wMojDokr.DokrID <= 0 OrElse wMojDokr.SostObj <> SostDataObj.DefiniranOdBaza Then
            wPoraka = "Unexpected error -- undefined BazaDokr"
            Return False
        End If
        Dim cmd As SqlCommand
        If Not wMojDokr.VlIzl = "V" OrElse wMojDokr.Sifra_Za = "3" Then
            Dim RRP As ResN = ResNasi.ResPorDaj
            wPoraka = RRP.GetStrRob("dozvldok")
            Return False
        End If
        Dim wNabCena As Decimal
        ' The price is nDokCena less nUces percent and less the document's Kasa percent, divided
        ' by 1 + POsnPren/100 when DanDokCena is "D", then rounded to 6 places. For example, 100
        ' with 10 and 2 gives 88.2, and with POsnPren 18 that becomes 74.745763.
        wNabCena = cRazl.nDokCena * (1 - cRazl.nUces / 100) * (1 - wMojDokr.Kasa / 100)
        If wMojDokr.DanDokCena = "D" Then wNabCena = wNabCena / (1 + cRazl.POsnPren / 100)
        wNabCena = Math.Round(wNabCena, 6)
        If cRazl.NovE = "D" Then
            Return Nov_1_Stavr(wMojDokr, cRazl, wNabCena, sqlTrans, wPoraka)
        End If
        cmd = New SqlCommand
        Dim Greska As Integer
        Try
            With cmd
                .Transaction = sqlTrans
                .CommandType = CommandType.StoredProcedure

                .CommandText = "sp_SM_IzmStavr_Vlez"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe", wMojDokr.Sifra_oe))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", wMojDokr.Sifra_dok))
                .Parameters.Add(New SqlParameter("@Broj_Dok", wMojDokr.Broj_dok))
                .Parameters.Add(New SqlParameter("@DokrId", wMojDokr.DokrID))
                .Parameters.Add(New SqlParameter("@Sifra_Art", cRazl.Sifra_Art))
                .Parameters.Add(New SqlParameter("@nKolic", cRazl.nKolic))
                .Parameters.Add(New SqlParameter("@nDokCena", cRazl.nDokCena))
                .Parameters.Add(New SqlParameter("@nUces", cRazl.nUces))
                .Parameters.Add(New SqlParameter("@nNabCena", wNabCena))
                ' The procedure reports problems through the @KodGreska output instead of
                ' throwing. Any nonzero code fails the item, and 7001 and 7002 get an added
                ' explanation.
                .Parameters.Add(New SqlParameter("@KodGreska", SqlDbType.Int))
                .Parameters("@KodGreska").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                Greska = Convert.ToInt32(.Parameters("@KodGreska").Value)
                If Not Greska = 0 Then
                    wPoraka = "Greska " & Greska.ToString
                    If Greska = 7001 Then
                        wPoraka &= ": artiklot nema cena vo org.ed"
                    ElseIf Greska = 7002 Then
                        wPoraka &= ": dokumentot e neocekuvano izmenet od drug agent (go nema artiklot)"
                    End If
                    Return False
                End If
            End With
        Catch ex As Exception
            wPoraka = ex.Message
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Recalculates the document totals with sp_SM_Rekalk_Zbirovi_1Dokr inside the caller's
    ''' transaction, passing TekParam.ZaokrFra. Every correction path calls it after its item
    ''' changes and before the commit.
    ''' </summary>
    Private Function Rekalk_Zbirovi_Dokr(ByVal wMojDokr As BazaDokr, ByVal sqlTrans As Data.SqlClient.SqlTransaction, ByRef wPoraka As String) As Boolean
        If TxtVoInt(wMojDokr.Sifra_oe) <= 0 OrElse wMojDokr.DokrID <= 0 OrElse wMojDokr.SostObj <> SostDataObj.DefiniranOdBaza Then
            wPoraka = "Unexpected error -- undefined BazaDokr"
            Return False
        End If
        Dim cmd As New SqlCommand

        Try
            With cmd
                .Transaction = sqlTrans
                .CommandType = CommandType.StoredProcedure

                .CommandText = "sp_SM_Rekalk_Zbirovi_1Dokr"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe", wMojDokr.Sifra_oe))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", wMojDokr.Sifra_dok))
                .Parameters.Add(New SqlParameter("@Broj_Dok", wMojDokr.Broj_dok))
                .Parameters.Add(New SqlParameter("@ZaokrFra", TekParam.ZaokrFra))
                .ExecuteNonQuery()

            End With
        Catch ex As Exception
            wPoraka = ex.Message
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Inserts a new item with sp_SM_DodajStavr_Vlez, using the price Izmeni_1_Stavr already
    ''' computed. Fixed values go in for VlIzl, CenaIznos, Kod_Danok, DaliCenaSoa and StaviNabcKata,
    ''' and the BigInt parameters are added with a type but no value.
    ''' </summary>
    Private Function Nov_1_Stavr(ByVal wMojDokr As BazaDokr, ByVal cRazl As NorrelorSMDokArt.SMDokArt, ByVal wnNabCena As Decimal, ByVal sqlTrans As Data.SqlClient.SqlTransaction, ByRef wPoraka As String) As Boolean
        If TxtVoInt(wMojDokr.Sifra_oe) <= 0 OrElse wMojDokr.DokrID <= 0 OrElse wMojDokr.SostObj <> SostDataObj.DefiniranOdBaza Then
            wPoraka = "Unexpected error -- undefined BazaDokr"
            Return False
        End If
        Dim cmd As New SqlCommand
        Dim wNabCKatArtSoDDV As String = "N", Greska As Integer
        Try
            With cmd
                .Transaction = sqlTrans
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_DodajStavr_Vlez"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe", wMojDokr.Sifra_oe))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", wMojDokr.Sifra_dok))
                .Parameters.Add(New SqlParameter("@Broj_Dok", wMojDokr.Broj_dok))
                .Parameters.Add(New SqlParameter("@DokrId", wMojDokr.DokrID))
                .Parameters.Add(New SqlParameter("@Sifra_Art", cRazl.Sifra_Art))
                .Parameters.Add(New SqlParameter("@VlIzl", "V"))
                .Parameters.Add(New SqlParameter("@Kolic", cRazl.nKolic))
                .Parameters.Add(New SqlParameter("@DokCena", cRazl.nDokCena))
                .Parameters.Add(New SqlParameter("@Uces", cRazl.nUces))
                .Parameters.Add(New SqlParameter("@NabCena", Math.Round(wnNabCena, 6)))
                .Parameters.Add(New SqlParameter("@MagCena", cRazl.MagCena))
                .Parameters.Add(New SqlParameter("@POsn", cRazl.POsn))
                .Parameters.Add(New SqlParameter("@POsnPren", cRazl.POsnPren))
                .Parameters.Add(New SqlParameter("@PTar", cRazl.PTar))
                .Parameters.Add(New SqlParameter("@DanDokCena", wMojDokr.DanDokCena))
                .Parameters.Add(New SqlParameter("@DanMagCena", wMojDokr.DanMagCena))
                .Parameters.Add(New SqlParameter("@CenaIznos", "N"))
                .Parameters.Add(New SqlParameter("@Kod_Danok", "D"))
                .Parameters.Add(New SqlParameter("@Datum_Dok", wMojDokr.Datum_dok))
                .Parameters.Add(New SqlParameter("@Tros", ""))
                .Parameters.Add(New SqlParameter("@KontrSer", DBNull.Value))
                .Parameters.Add(New SqlParameter("@DaliCenaSoa", wNabCKatArtSoDDV))
                .Parameters.Add(New SqlParameter("@ImeMat", ""))
                .Parameters.Add(New SqlParameter("@EdMera", ""))
                .Parameters.Add(New SqlParameter("@StaviNabcKata", "N"))
                .Parameters.Add(New SqlParameter("@Dobav", DBNull.Value))
                .Parameters.Add(New SqlParameter("@KaloProc", SqlDbType.BigInt))
                .Parameters.Add(New SqlParameter("@UcesOsn", SqlDbType.BigInt))
                .Parameters.Add(New SqlParameter("@UcesKol", SqlDbType.BigInt))
                .Parameters.Add(New SqlParameter("@UcesDod", SqlDbType.BigInt))
                .Parameters.Add(New SqlParameter("@Proc_Rand", SqlDbType.BigInt))
                .Parameters.Add(New SqlParameter("@Alt_Kolic", SqlDbType.BigInt))
                .Parameters.Add(New SqlParameter("@TrsCena", SqlDbType.BigInt))
                .Parameters.Add(New SqlParameter("@KodGreska", SqlDbType.Int))
                .Parameters("@KodGreska").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                Greska = Convert.ToInt32(.Parameters("@KodGreska").Value)
                If Not Greska = 0 Then
                    wPoraka = "Greska " & Greska.ToString
                    If Greska = 7001 Then
                        wPoraka &= ": artiklot nema cena vo org.ed"
                    ElseIf Greska = 7002 Then
                        wPoraka &= ": dokumentot e neocekuvano izmenet od drug agent (go nema artiklot)"
                    End If
                    Return False
                End If
            End With
        Catch ex As Exception
            wPoraka = ex.Message
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Reads the document's SMSt through a one-character output parameter: a blank or "N" sets
    ''' wMozeIzm to "D", and anything else sets "N". The return value only says whether the lookup
    ''' ran; after an exception the error is shown and wMozeIzm keeps the caller's value.
    ''' </summary>
    Private Function MozeIzmena(ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrojDok As String, ByRef wMozeIzm As String) As Boolean
        If TxtVoInt(wSifOe) <= 0 Then
            Return False
        End If
        Dim cmd As New SqlCommand
        Dim StrInst As String = "sp_SM_Daj_SMSt"
        Dim Uspesno As Boolean = False, PomStat As String
        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = StrInst
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe", wSifOe))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", wSifDok))
                .Parameters.Add(New SqlParameter("@Broj_Dok", wBrojDok))
                .Parameters.Add(New SqlParameter("@SMSt", SqlDbType.Char, 1))
                .Parameters("@SMSt").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                PomStat = ObjVoStr(.Parameters("@SMSt").Value).Trim
                If PomStat = "" OrElse PomStat = "N" Then ' neizgotvena likvidacija
                    wMozeIzm = "D"
                Else
                    wMozeIzm = "N"
                End If
                Uspesno = True
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return Uspesno
    End Function
    ''' <summary>
    ''' Refuses a document date older than the server date minus the allowed days. The allowance is
    ''' TekParam.SMDenoviIzm, replaced by UnvSM.DajDenoviIzm's count when that call succeeds with a
    ''' positive number. For example, with 10 days and no time of day involved, a date 11 days back
    ''' fails and one 10 days back passes.
    ''' </summary>
    Private Function MozeIzmDatum(ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrDok As String, ByVal wDatum_Dok As Date) As Boolean
        Dim DDD As Integer = TekParam.SMDenoviIzm, DatumMoze As Date
        DatumMoze = DatumNaServerot(True)
        Dim PomDen As Integer
        If UnvSM.DajDenoviIzm(wSifOe, wSifDok, wBrDok, PomDen) AndAlso PomDen > 0 Then
            DDD = PomDen
        End If
        If wDatum_Dok < DatumMoze.AddDays(-DDD) Then
            Msg.Kazi("nema-izm-star-datum")
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' True for document codes 131 and 132 and for any type whose DaliMater and Dev are both "D"; a
    ''' type that cannot be loaded counts as False.
    ''' </summary>
    Private Shared Function SpecDokPoArt(ByVal wSifDok As String) As Boolean
        If wSifDok.Trim = "132" OrElse wSifDok.Trim = "131" Then
            Return True
        End If
        Dim cTipDok As New BazaTipDok, Gr As Greski
        With cTipDok
            If .Podigni(wSifDok, PodigniOpcii.Postoecki, Gr) AndAlso .DaliMater = "D" AndAlso .Dev = "D" Then
                Return True
            End If
        End With
        Return False
    End Function
    ''' <summary>
    ''' Fills a new DataSet from sp_SM_Razlicni_Tar and sets wImaRazliki to "D" when its first table
    ''' has rows, or "N" otherwise. A non-positive org unit, type or number fails before the call.
    ''' After an exception the message is shown, False is returned, and wImaRazliki keeps its
    ''' incoming value.
    ''' </summary>
    Private Function SporediTarifiTek(ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrDok As String, ByVal wGledajPOsnPren As String, ByRef wPoraka As String, ByRef wImaRazliki As String, ByRef dsAdapter As DataSet) As Boolean
        'этa procedura ja sporeduva DokR.Danok1 so super(RP.Tar,Art.Tar)
        If TxtVoInt(wSifOe) <= 0 OrElse TxtVoInt(wSifDok) <= 0 OrElse TxtVoInt(wBrDok) <= 0 Then
            wPoraka = "Unexpected error -- undefined BazaDokr"
            Return False
        End If
        wPoraka = ""
        Dim cmd As New SqlCommand, wCmdTxt As String
        Dim da As SqlDataAdapter
        Dim RecCount As Integer
        wCmdTxt = "sp_SM_Razlicni_Tar"
        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = wCmdTxt
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe", wSifOe))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", wSifDok))
                .Parameters.Add(New SqlParameter("@Broj_Dok", wBrDok))
                .Parameters.Add(New SqlParameter("@GledajPOsnPren", wGledajPOsnPren))
                da = New SqlDataAdapter(cmd)
                dsAdapter = New DataSet
                da.Fill(dsAdapter)
                RecCount = dsAdapter.Tables(0).Rows.Count
                If RecCount <= 0 Then
                    wImaRazliki = "N"
                Else
                    wImaRazliki = "D"
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
            wPoraka = ex.Message
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' GledajPOsnPren is "N" for codes 131 and 132 and for codes listed in TipDokRazlTarMoze, and
    ''' "D" otherwise. List entries are compared as split, untrimmed, so a space after a comma keeps
    ''' that entry from matching. A failed comparison returns True with no differences. When
    ''' differences exist, it shows their count and the IzvBrz report and returns the correction
    ''' result, or True if the user declines.
    ''' </summary>
    Private Function ProverkaRazlTar(ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrDok As String, ByRef wImaseRazliki As String) As Boolean
        wImaseRazliki = "N"
        Dim dsAdapter As DataSet, GledajPOsnPren As String = "D", ImaSoliRed As String, RedBroj As Integer, PomPor As String
        If wSifDok = "132" OrElse wSifDok = "131" Then
            GledajPOsnPren = "N"
        ElseIf Not TipDokRazlTarMoze = "" Then
            Dim aTipDokMoze() As String = TipDokRazlTarMoze.Split(","c)
            If Not aTipDokMoze Is Nothing AndAlso Array.IndexOf(aTipDokMoze, wSifDok.Trim) >= 0 Then GledajPOsnPren = "N"
        End If
        ImaSoliRed = "N"
        PomPor = ""
        If Not SporediTarifiTek(wSifOe, wSifDok, wBrDok, GledajPOsnPren, PomPor, ImaSoliRed, dsAdapter) Then
            Return True
        End If
        If ImaSoliRed <> "D" Then Return True
        wImaseRazliki = "D"
        RedBroj = dsAdapter.Tables(0).Rows.Count
        Msg.Kazi("dok-ima-razl-tar", "." & RedBroj.ToString("0") & " razl.art.")
        Call IzvBrz.RazlTarDokList(dsAdapter, GledajPOsnPren)
        Dim UspNakKorZBirDDV As Boolean = False
        If Msg.Norrelor("da-se-koregiraat-ddv-stapki", DaNe.Ne, True) Then
            UspNakKorZBirDDV = CistoKorekcDDVStapki(wSifOe, wSifDok, wBrDok, GledajPOsnPren)
        Else
            UspNakKorZBirDDV = True
        End If
        Return UspNakKorZBirDDV
    End Function

    ''' <summary>
    ''' Used by option 6 and after a tax-code change in IzmeniOpstiPod. It returns True only when
    ''' differences were found and then corrected or declined by the user; with no differences it
    ''' shows nema-razl-ddv-stapki and returns False. The check reads the header org unit and the
    ''' current row's type and number rather than its parameters.
    ''' </summary>
    Private Function KorekcDDVStapki(ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrojDok As String, ByVal wDokrId As Integer) As Boolean
        If TxtVoInt(wSifOe) <= 0 OrElse wDokrId <= 0 Then
            Return False
        End If
        Dim ImaseRazliki As String
        If Not ProverkaRazlTar(txtSifOe.Text.Trim, txtSifDok.Text.Trim, txtBrDok.Text.Trim, ImaseRazliki) Then
            Return False
        End If
        If ImaseRazliki <> "D" Then
            Msg.Kazi("nema-razl-ddv-stapki", "")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Every code must parse to a positive number. The method loads the document, applies
    ''' MozeIzmDatum, then runs Kor_1_DDVStapki and Rekalk_Zbirovi_Dokr in one transaction,
    ''' committing only if both succeed.
    ''' </summary>
    Private Function CistoKorekcDDVStapki(ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrojDok As String, ByVal wGledajPOsnPren As String) As Boolean
        If TxtVoInt(wSifOe) <= 0 OrElse TxtVoInt(wSifDok) <= 0 OrElse TxtVoInt(wBrojDok) <= 0 Then
            Return False
        End If
        Dim DatumOd As Date = DatumNaServerot(True)
        Dim MojDokr As BazaDokr
        Dim Uspesno As Boolean = False
        MojDokr = New BazaDokr
        With MojDokr
            .Sifra_oe = wSifOe
            .Sifra_dok = wSifDok
            .Broj_dok = wBrojDok
            If Not .SostObj = SostDataObj.DefiniranOdBaza Then
                MsgBox("Can not load document")
                Return False
            End If
            If Not MozeIzmDatum(wSifOe, wSifDok, wBrojDok, .Datum_dok) Then
                Return False
            End If
        End With
        Dim Poraka As String = ""
        Dim SqlTr As Data.SqlClient.SqlTransaction
        SqlTr = cn.BeginTransaction
        Try

            Uspesno = Kor_1_DDVStapki(MojDokr, SqlTr, Poraka, wGledajPOsnPren)
            If Uspesno Then Uspesno = Rekalk_Zbirovi_Dokr(MojDokr, SqlTr, Poraka)
            If Uspesno Then
                SqlTr.Commit()
                Msg.Kazi(PrefixNeKod & resTek.GetStrRob("vneseno"))
            Else
                SqlTr.Rollback()
                MsgBox(Poraka)
                Msg.Kazi(PrefixNeKod & resTek.GetStrRob("nevneseno"))
            End If


        Catch ex As Exception
            Uspesno = False
            Try
                SqlTr.Rollback()
            Catch ex2 As Exception

            End Try
            MsgBox(Poraka)
        End Try
        Return Uspesno
    End Function

    ''' <summary>
    ''' Calls sp_SM_Koreg_Tar_Dok with the same GledajPOsnPren used for the comparison, inside the
    ''' caller's transaction; an exception becomes wPoraka and False.
    ''' </summary>
    Private Function Kor_1_DDVStapki(ByVal wMojDokr As BazaDokr, ByVal sqlTrans As Data.SqlClient.SqlTransaction, ByRef wPoraka As String, ByVal wGledajPOsnPren As String) As Boolean
        If TxtVoInt(wMojDokr.Sifra_oe) <= 0 OrElse wMojDokr.DokrID <= 0 OrElse wMojDokr.SostObj <> SostDataObj.DefiniranOdBaza Then
            wPoraka = "Unexpected error -- undefined BazaDokr"
            Return False
        End If
        Dim cmd As New SqlCommand

        Try
            With cmd
                .Transaction = sqlTrans
                .CommandType = CommandType.StoredProcedure

                .CommandText = "sp_SM_Koreg_Tar_Dok"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe", wMojDokr.Sifra_oe))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", wMojDokr.Sifra_dok))
                .Parameters.Add(New SqlParameter("@Broj_Dok", wMojDokr.Broj_dok))
                .Parameters.Add(New SqlParameter("@GledajPOsnPren", wGledajPOsnPren))
                .ExecuteNonQuery()

            End With
        Catch ex As Exception
            wPoraka = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Option 7 works like KorekcDDVStapki but for purchase prices: True only when differences were
    ''' found and then corrected or declined by the user, reading the current row's fields.
    ''' </summary>
    Private Function KorekcNabCeni(ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrojDok As String, ByVal wDokrId As Integer) As Boolean
        If TxtVoInt(wSifOe) <= 0 OrElse wDokrId <= 0 Then
            Return False
        End If
        Dim ImaseRazliki As String
        If Not ProverkaNabCeni(txtSifOe.Text.Trim, txtSifDok.Text.Trim, txtBrDok.Text.Trim, ImaseRazliki) Then
            Return False
        End If
        If ImaseRazliki <> "D" Then
            Msg.Kazi("nema-razl-fakt-ceni", "")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Follows the same flow as ProverkaRazlTar but needs no type-dependent flag. A failed
    ''' comparison counts as no differences, and found differences are listed by
    ''' IzvBrz.RazlFaktCeniList before the user is asked.
    ''' </summary>
    Private Function ProverkaNabCeni(ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrDok As String, ByRef wImaseRazliki As String) As Boolean
        wImaseRazliki = "N"
        Dim dsAdapter As DataSet, ImaSoliRed As String, RedBroj As Integer, PomPor As String
        ImaSoliRed = "N"
        PomPor = ""
        If Not SporediNabCeniTek(wSifOe, wSifDok, wBrDok, PomPor, ImaSoliRed, dsAdapter) Then
            Return True
        End If
        If ImaSoliRed <> "D" Then Return True
        wImaseRazliki = "D"
        RedBroj = dsAdapter.Tables(0).Rows.Count
        Msg.Kazi("dok-ima-razl-fakt-ceni", "." & RedBroj.ToString("0") & " razl.art.")
        Call IzvBrz.RazlFaktCeniList(dsAdapter)
        Dim UspNakKorDok As Boolean = False
        If Msg.Norrelor("da-se-koregiraat-fakt-ceni", DaNe.Ne, True) Then
            UspNakKorDok = CistoKorekcNabCeni(wSifOe, wSifDok, wBrDok)
        Else
            UspNakKorDok = True
        End If
        Return UspNakKorDok
    End Function

    ''' <summary>
    ''' Loads the document, applies MozeIzmDatum, then runs Kor_1_NabCeni and Rekalk_Zbirovi_Dokr in
    ''' one transaction, committing only if both succeed.
    ''' </summary>
    Private Function CistoKorekcNabCeni(ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrojDok As String) As Boolean
        If TxtVoInt(wSifOe) <= 0 OrElse TxtVoInt(wSifDok) <= 0 OrElse TxtVoInt(wBrojDok) <= 0 Then
            Return False
        End If
        Dim DatumOd As Date = DatumNaServerot(True)
        Dim MojDokr As BazaDokr
        Dim Uspesno As Boolean = False
        MojDokr = New BazaDokr
        With MojDokr
            .Sifra_oe = wSifOe
            .Sifra_dok = wSifDok
            .Broj_dok = wBrojDok
            If Not .SostObj = SostDataObj.DefiniranOdBaza Then
                MsgBox("Can not load document")
                Return False
            End If
            If Not MozeIzmDatum(wSifOe, wSifDok, wBrojDok, .Datum_dok) Then
                Return False
            End If
        End With
        Dim Poraka As String = ""
        Dim SqlTr As Data.SqlClient.SqlTransaction
        SqlTr = cn.BeginTransaction
        Try

            Uspesno = Kor_1_NabCeni(MojDokr, SqlTr, Poraka)
            If Uspesno Then Uspesno = Rekalk_Zbirovi_Dokr(MojDokr, SqlTr, Poraka)
            If Uspesno Then
                SqlTr.Commit()
                Msg.Kazi(PrefixNeKod & resTek.GetStrRob("vneseno"))
            Else
                SqlTr.Rollback()
                MsgBox(Poraka)
                Msg.Kazi(PrefixNeKod & resTek.GetStrRob("nevneseno"))
            End If


        Catch ex As Exception
            Uspesno = False
            Try
                SqlTr.Rollback()
            Catch ex2 As Exception

            End Try
            MsgBox(Poraka)
        End Try
        Return Uspesno
    End Function

    Private Function Kor_1_NabCeni(ByVal wMojDokr As BazaDokr, ByVal sqlTrans As Data.SqlClient.SqlTransaction, ByRef wPoraka As String) As Boolean
        If TxtVoInt(wMojDokr.Sifra_oe) <= 0 OrElse wMojDokr.DokrID <= 0 OrElse wMojDokr.SostObj <> SostDataObj.DefiniranOdBaza Then
            wPoraka = "Unexpected error -- undefined BazaDokr"
            Return False
        End If
        Dim cmd As New SqlCommand
        Try
            With cmd
                .Transaction = sqlTrans
                .CommandType = CommandType.StoredProcedure
                If TekParam.DM5 = "D" OrElse TekParam.UpMal Then
                    .CommandText = "sp_SM_Koreg_Nab_Ceni"
                Else
                    .CommandText = "sp_Koreg_Nab_Ceni"
                End If
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe", wMojDokr.Sifra_oe))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", wMojDokr.Sifra_dok))
                .Parameters.Add(New SqlParameter("@Broj_Dok", wMojDokr.Broj_dok))
                If Not TekParam.DM5 = "D" AndAlso bNabCKatArtBezDDV = "D" Then .Parameters.Add(New SqlParameter("@NabCKatArtBezDDV", bNabCKatArtBezDDV))
                .ExecuteNonQuery()

            End With
        Catch ex As Exception
            wPoraka = ex.Message
            Return False
        End Try
        Return True
    End Function
    Private Function SporediNabCeniTek(ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrDok As String, ByRef wPoraka As String, ByRef wImaRazliki As String, ByRef dsAdapter As DataSet) As Boolean
        If TxtVoInt(wSifOe) <= 0 OrElse TxtVoInt(wSifDok) <= 0 OrElse TxtVoInt(wBrDok) <= 0 Then
            wPoraka = "Unexpected error -- undefined BazaDokr"
            Return False
        End If
        wPoraka = ""
        Dim cmd As New SqlCommand, wCmdTxt As String
        Dim da As SqlDataAdapter
        Dim RecCount As Integer
        wCmdTxt = "sp_SM_Razlicni_Nab_Ceni"
        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = wCmdTxt
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe", wSifOe))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", wSifDok))
                .Parameters.Add(New SqlParameter("@Broj_Dok", wBrDok))
                If TekParam.DM5 = "D" OrElse TekParam.UpMal OrElse bNabCKatArtBezDDV = "D" Then
                    .Parameters.Add(New SqlParameter("@NabCKatArtSoDDV", "N"))
                Else
                    .Parameters.Add(New SqlParameter("@NabCKatArtSoDDV", "D"))
                End If
                da = New SqlDataAdapter(cmd)
                dsAdapter = New DataSet
                da.Fill(dsAdapter)
                RecCount = dsAdapter.Tables(0).Rows.Count
                If RecCount <= 0 Then
                    wImaRazliki = "N"
                Else
                    wImaRazliki = "D"
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
            wPoraka = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Runs on Closed and restores the left menu that DrugoLoad deactivated when TesnaMaska is "D".
    ''' </summary>
    Private Sub MyBase_Closing(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        If TesnaMaska.ToUpper.Trim = "D" Then
            MeniLevo.AktLevo()
        End If
    End Sub

End Class
