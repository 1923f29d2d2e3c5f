''' <summary>
''' Lists documents tied to orders for one organizational unit, lets the user mark rows with "+",
''' and then processes each marked row in its own transaction through a stored procedure, writing a
''' result line per row into TekstPoraki. One of two buttons loads the grid, and that choice sets
''' the mode: cmdPrik loads documents not yet invoiced within a date range, while cmdOtvori loads
''' invoiced ones. IzvrsiObrabotka relies on the mode stored in daliFakturirani and on the unit code
''' saved in sifOePodignata, so a load must come before processing. In the non-invoiced mode,
''' confirmed rows can be previewed or printed as they are processed. The grid is reloaded in the
''' same mode once all rows are done.
''' </summary>
Public Class ObrFaktOdNar

    ''' <summary>
    ''' Set to True when focus enters a text box inside the grid panel and to False when it enters a
    ''' handled control in the top group; MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private GreskaProv As New ErrorProvider

    ''' <summary>
    ''' Created in DrugoLoad; both load buttons call Javi and Brisi on it, so they depend on
    ''' DrugoLoad having run first.
    ''' </summary>
    Protected PorakaCekajTemp As JaviPor
    Protected PorakaCekajPredl As JaviPor

    Private lblSifOe As New Label
    Private lblLegenda As New Label
    Private lblImeOe As New Label
    Private lblDatumOd As New Label
    Private lblDatumDo As New Label
    Private lblPrikazi As New Label
    Private lblKopii As New Label

    Private WithEvents txtSifOe As New TugaSifra("OrgEd", 3, lblImeOe, Nothing)
    Private WithEvents txtDatumOd As New DatumTextBox
    Private WithEvents txtDatumDo As New DatumTextBox

    ''' <summary>
    ''' Read as the copy count only when the print option is chosen; preview always uses one copy.
    ''' </summary>
    Private txtKopii As New NumTextBox(NumTextBox.FormatirackiOpcii.Defaultot, 1)

    Private WithEvents cmdPrik As New Button
    Private WithEvents cmdOtvori As New Button

    '*****************************************************
    Private grboxOsn As New GroupBox
    Private grboxEkst As New GroupBox
    Private WithEvents optNisto As New OpstRadioButton
    Private WithEvents optEkr As New OpstRadioButton
    Private WithEvents optPrn As New OpstRadioButton
    Private WithEvents grboxPec As New GroupBox

    ''' <summary>
    ''' Editor for the "plus" column; a row is processed only when this cell trims to "+".
    ''' </summary>
    Private WithEvents txtPlus As New OpstTextBox
    Private txtOeDokBroj As New OpstTextBox
    Private txtDatum As New OpstTextDatum
    Private txtSifKup As New OpstTextBox
    Private txtSifObj As New OpstTextBox
    Private txtImeKup As New OpstTextBox
    Private txtImeGrad As New OpstTextBox
    Private txtAdresa As New OpstTextBox
    Private txtOeNarBroj As New OpstTextBox

    ''' <summary>
    ''' Editors for the hidden zero-width columns that carry the ids, currency flag, document code
    ''' and number used during processing.
    ''' </summary>
    Private txtDokrID As New OpstTextBox
    Private txtNarID As New OpstTextBox
    Private txtDev As New OpstTextBox
    Private txtSifDok As New OpstTextBox
    Private txtBrDok As New OpstTextBox

    Private pnlStavki As New Panel
    ''' <summary>
    ''' Records which button loaded the grid; IzvrsiObrabotka uses it to choose the procedure and
    ''' the message texts, and to reload in the same mode.
    ''' </summary>
    Private daliFakturirani As Boolean = False
    ''' <summary>
    ''' The unit code as it was when the grid was loaded, so editing txtSifOe later does not change
    ''' what processing and printing send.
    ''' </summary>
    Private sifOePodignata As String = ""

    ''' <summary>
    ''' Second resource set, used mainly for the messages of the invoiced mode.
    ''' </summary>
    Private resPorTek As ResN = ResNasi.ResPorDaj()

    Private WithEvents MojList As NasLstEd

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ("")
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return (False)
    End Function

    Protected Overrides Function ImaPonisti() As Boolean
        Return (True)
    End Function

    ''' <summary>
    ''' Builds the layout in three parts: the top group with the unit, the date range and the two
    ''' buttons; the print-option group; and the grid panel. Event handlers are attached only after
    ''' every control exists.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", TocnaVisina, TekProm.fontTekNum, 9, CInt(1100))

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPoleOpis("m-oe", 3, lblSifOe, txtSifOe, lblImeOe, 8)

        DodPole("p-dat_naracka", 8, lblDatumOd, txtDatumOd)
        DodPoleDesnoBezLbl(8, txtDatumDo, lblDatumDo, 23)

        ' Adds the from/to text to the first date label, because the second date box has no label
        ' of its own.
        lblDatumOd.Text = lblDatumOd.Text.Trim & " " & resTek.GetStrRob("p-od_do")

        DodButton("prazen", 10, cmdPrik)
        cmdPrik.Text = resTek.GetStrRob("m-prikazi") & " (F4)"

        DodButton("prazen", 10, cmdOtvori)

        ZavrsiGroup(400)

        '----------------------------------------------------
        NovGroupRadio(grboxPec, Me, "p-pecati")
        DodPoleRadio("p-ne", optNisto)
        DodPoleRadio("preview", optEkr)
        DodPoleRadio("print", optPrn)
        DodPole("p-br_kopii", 3, lblKopii, txtKopii)
        ZavrsiGroupRadio(190)

        '-------------------------------------------------------
        NovBezGroup()

        Dim fontStavki As New Font(TekProm.fontTek, 10)
        Dim fontTekNummm As New Font(TekProm.fontTekNum, 10)

        pnlStavki.Location = New Point(5, 160)
        pnlStavki.Size = New Size(610, 210)

        ' The order of the DodajKolona calls sets the column positions; PodigniDokrZaNaracka fills
        ' each row with an array in this same order, for example index 0 is the plus cell and
        ' index 7 is dokrid.
        MojList = New NasLstEd("MojLstFakt", 1, 5, 600, 200, Nothing, True, fontTekNummm, fontStavki)
        With MojList
            .TabIndex = 0
            .MozeBrisenjeRed = True
            .PocniCrtanje()
            .SpecFontKoloni = True

            .DodajKolona("plus", "", txtPlus, 22)
            .DodajKolona("oedokbroj", resTek.GetStrRob("mp-Identif_br"), txtOeDokBroj, 90, True)
            .DodajKolona("datum", resTek.GetStrRob("datum"), CType(txtDatum, OpstTextBox), 90, True)
            ' Columns with width 0 are not shown but still hold values that MojList.Pole can read
            ' back.
            .DodajKolona("sifkup", "", txtSifKup, 0, True)
            .DodajKolona("imekup", resTek.GetStrRob("m-komint"), txtImeKup, 160, True)
            .DodajKolona("imegrad", resTek.GetStrRob("p-grad"), txtImeGrad, 80, True)
            .DodajKolona("nartipbroj", resTek.GetStrRob("p-br_naracka"), txtOeNarBroj, 90, True)
            .DodajKolona("dokrid", "", txtDokrID, 0, True)
            .DodajKolona("narid", "", txtNarID, 0, True)
            .DodajKolona("dev", "", txtDev, 0, True)
            .DodajKolona("sifradok", "", txtSifDok, 0, True)
            .DodajKolona("brojdok", "", txtBrDok, 0, True)
            ' Called with no arguments, DodajRedica appends one empty row so the grid has an
            ' editable line.
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(New NasLstEd.PromenaNaRed(AddressOf OdiVoNovRed))
        End With
        ' The editors are added to the panel so that DodajHandleri, called below, finds them among
        ' pnlStavki.Controls.
        pnlStavki.Controls.AddRange(New Control() {MojList, txtPlus, txtOeDokBroj, txtDatum, txtSifKup, txtImeKup, txtImeGrad, _
                                                    txtOeNarBroj, txtDokrID, txtNarID, txtDev, txtSifDok, txtBrDok})
        Me.Controls.AddRange(New Control() {pnlStavki})

        ZavrsiNovBezGroup()

        '------------------------------------------------------------

        DodajHandleri()
        MojList.Pocni()
        ' One character is enough, because the only meaningful entry is "+".
        txtPlus.MaxLength = 1

    End Sub

    Protected Overrides Function BojaPozadinaAktuelna() As System.Drawing.Color
        Return System.Drawing.Color.LightBlue
    End Function

    ''' <summary>
    ''' Clears the grid first, then loads documents that are not yet invoiced for the entered unit
    ''' and date range. If the load fails, Odnovo has already left the grid empty with one blank
    ''' row.
    ''' </summary>
    Private Sub cmdPrik_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrik.Click
        PorakaCekajTemp.Javi()
        ' Lets the wait message paint before the blocking query runs.
        Application.DoEvents()

        If txtSifOe.Text.Trim <> "" Then

            Odnovo()

            daliFakturirani = False
            If PodigniDokrZaNaracka(False) Then
                ActiveControl = txtPlus
            End If
        Else
            ' With no unit code entered, only a message is shown and no query runs.
            Msg.Por("VnOrgEd")
        End If

        PorakaCekajTemp.Brisi()
    End Sub

    ''' <summary>
    ''' Loads already invoiced documents for the unit; in this mode the date range is not sent to
    ''' the procedure.
    ''' </summary>
    Private Sub cmdOtvori_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOtvori.Click
        PorakaCekajTemp.Javi()
        Application.DoEvents()

        If txtSifOe.Text.Trim <> "" Then

            Odnovo()
            daliFakturirani = True
            If PodigniDokrZaNaracka(True) Then
                ActiveControl = txtPlus
            End If
        Else
            Msg.Por("VnOrgEd")
        End If

        PorakaCekajTemp.Brisi()
    End Sub

    ''' <summary>
    ''' Runs the remaining setup after layout: it creates the wait message, sets defaults, and
    ''' places the print group to the right of the main group at the same top.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        txtSifOe.Text = ""
        txtSifOe.Enabled = True
        txtKopii.Text = "1"

        Me.Width = 1100
        pnlStavki.Width = 650


        PorakaCekajTemp = New JaviPor(JaviPor.OpasNivo.Pregled, Me, JaviPor.JaviDodOpc.Nisto)
        ForsirajNajlevoNajgore()

        pnlStavki.BackColor = pnlLev.BackColor
        ' Preview is the default print option.
        optEkr.Checked = True
        grboxPec.Location = New Point(grboxOsn.Left + grboxOsn.Width + 20, grboxOsn.Top)
        grboxPec.BringToFront()
        ' Narrows the copies label by 60 pixels and puts the copies box 5 pixels to its right.
        lblKopii.Width = lblKopii.Width - 60
        txtKopii.Left = lblKopii.Left + lblKopii.Width + 5
        txtKopii.BringToFront()

        cmdOtvori.Top = cmdPrik.Top
        cmdOtvori.Left = cmdPrik.Left + cmdPrik.Width + 10

        cmdOtvori.Text = resTek.GetStrRob("p-otvori") & " " & resTek.GetStrRob("fakturi")

        TekstPoraki.Visible = True
        TekstPoraki.Height = 100
        DefKontrola(True)
    End Sub

    ''' <summary>
    ''' The parameter is not used; focus always goes to the unit code box.
    ''' </summary>
    Private Sub DefKontrola(ByVal wGore As Boolean)
        ActiveControl = txtSifOe
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return (580)
    End Function

    ''' <summary>
    ''' Attaches focus handlers only to the top group and to the text boxes in the grid panel. The
    ''' print group gets none, so bGridAktiven keeps its last value while focus is there.
    ''' </summary>
    Private Sub DodajHandleri()
        DodajHandleriBlok(grboxOsn)

        Dim contr As Control
        For Each contr In pnlStavki.Controls
            If TypeOf contr Is OpstTextBox Then
                AddHandler contr.Enter, AddressOf Pole_Enter1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Checks only the direct child controls of the block; controls nested deeper get no handler.
    ''' </summary>
    Private Sub DodajHandleriBlok(ByVal MojBlok As Control)
        Dim contr As Control
        For Each contr In MojBlok.Controls
            If TypeOf contr Is OpstTextBox OrElse _
            TypeOf contr Is DatumTextBox OrElse _
            TypeOf contr Is Button Then
                AddHandler contr.Enter, AddressOf Pole_Enter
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
    ''' Reports False while the grid has focus and True otherwise.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven = True Then
            Return (False)
        Else
            Return (True)
        End If
    End Function

    Private Sub MojList_VoNovaRedica(ByVal Kojaredica As Integer) Handles MojList.VoNovaRedica
    End Sub

    ''' <summary>
    ''' Row-change callback: resets the row style to Regular and always returns True.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Dim fontticka As Integer = FontStyle.Regular
        MojList.PostaviBoja(fontticka)
        Return True
    End Function

    ''' <summary>
    ''' F4 key-downs are marked as handled; this handler does nothing else.
    ''' </summary>
    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F4 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Every "+" keystroke is swallowed. It writes "+" and moves to the next row only when the
    ''' hidden dokrid cell holds a positive number, so rows without an id stay unmarked; other keys
    ''' pass through unchanged.
    ''' </summary>
    Private Sub txtPlus_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPlus.KeyPress
        Select Case e.KeyChar
            Case "+"
                e.Handled = True
                If Konv.TxtVoInt(txtDokrID.Text) > 0 Then
                    txtPlus.Text = "+"
                    MojList.OdiVoNarednaRedica()

                End If
            Case Else
        End Select
    End Sub

    Private Sub Cepnato()

    End Sub

    ''' <summary>
    ''' The parameter shadows the field of the same name. The procedure is chosen by mode, and only
    ''' the non-invoiced procedure gets the date parameters. The function returns True once
    ''' ExecuteReader succeeds, even when no rows come back. On an exception it shows a message box
    ''' and returns False.
    ''' </summary>
    Private Function PodigniDokrZaNaracka(ByVal daliFakturirani As Boolean) As Boolean
        Dim rdr As SqlClient.SqlDataReader
        Dim resPodatoci As Boolean = False
        Dim SqlCmd As New SqlClient.SqlCommand
        '-----------------------------------------------------------
        Dim namProcedura As String

        If daliFakturirani = True Then
            namProcedura = "sp_Podigni_Nar_Faktura"
        Else
            namProcedura = "sp_Podigni_Nar_NeFakt"
        End If

        Try
            With SqlCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = namProcedura
                .CommandTimeout = 500
                .Connection = modPrv.cn

                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", txtSifOe.Text.Trim))

                If daliFakturirani = False Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", txtDatumOd.Value))
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", txtDatumDo.Value))
                End If

                rdr = .ExecuteReader()
                resPodatoci = True
            End With

            If resPodatoci Then
                With MojList
                    .PocniCrtanje()
                    .BrisiLista()
                    ' Saves the unit code now, so processing uses the unit the rows were actually
                    ' loaded for.
                    sifOePodignata = txtSifOe.Text

                    Dim niza() As String
                    Dim OeDokBroj As String
                    Dim DokBroj As String
                    Dim IdentifDokBroj As String

                    Dim NatOe, SifraDok As String

                    Dim DokrId As Integer
                    Dim Dat_Dok As String
                    Dim SifraKup, SifraObj, NatImeKup, NatImeObj, NatImeGrad As String
                    Dim Dev As String
                    Dim NarId As String

                    Do While rdr.Read
                        ' NatOe first holds the document's unit for the displayed document number;
                        ' below, it is reused for the order's unit.
                        NatOe = Konv.ObjVoStr(rdr.Item("Sifra_oe"))
                        SifraDok = Konv.ObjVoStr(rdr.Item("Sifra_Dok"))
                        DokBroj = Konv.ObjVoStr(rdr.Item("Broj_Dok"))
                        OeDokBroj = UnvFormat.OeDokBroj(NatOe, SifraDok, DokBroj)
                        DokrId = Konv.ObjVoInt(rdr.Item("DokrId"))
                        Dat_Dok = Konv.ObjVoStr(rdr.Item("Datum_Dok"))

                        SifraKup = Konv.ObjVoStr(rdr.Item("Sifra_Kup"))
                        SifraObj = Konv.ObjVoStr(rdr.Item("Sifra_Obj"))

                        NatImeKup = Konv.ObjVoStr(rdr.Item("ImeKup"))
                        NatImeObj = Konv.ObjVoStr(rdr.Item("ImeObj"))
                        ' Joins the customer and object names; the outer Trim stops an empty
                        ' object name from leaving a trailing space, for example "Market " plus ""
                        ' gives "Market".
                        NatImeKup = (NatImeKup.Trim & " " & NatImeObj).Trim

                        NatImeGrad = Konv.ObjVoStr(rdr.Item("ImeGrad"))
                        NarId = Konv.ObjVoStr(rdr.Item("NarID"))
                        Dev = Konv.ObjVoStr(rdr.Item("Dev")).Trim

                        NatOe = Konv.ObjVoStr(rdr.Item("Sifra_oeNar"))
                        Dim SifraNar As String = Konv.ObjVoStr(rdr.Item("Sifra_Nar"))
                        Dim BrojNar As String = Konv.ObjVoStr(rdr.Item("Broj_Nar"))
                        IdentifDokBroj = UnvFormat.OeDokBroj(NatOe, SifraNar, BrojNar)

                        ' The first element is a single space, so every loaded row starts
                        ' unmarked; the rest follow the column order set in NacrtajEkran.
                        niza = New String() {" ", OeDokBroj, Dat_Dok, SifraKup, NatImeKup, NatImeGrad, _
                                             IdentifDokBroj, Konv.ObjVoStr(DokrId), NarId, Dev, SifraDok, DokBroj}
                        .DodajRedica(niza)
                    Loop

                    ' The reader must be closed before the shared connection can run the
                    ' processing commands.
                    rdr.Close()

                    ' Appends a trailing empty row after the data rows, as Odnovo does.
                    .DodajRedica()
                    .ZavrsiCrtanjeBezFokus()
                    .PocniBezFokus()
                End With
            End If
        Catch ex As Exception
            resPodatoci = False
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try
        Return (resPodatoci)
    End Function

    ''' <summary>
    ''' Resets the grid to a single empty row and clears the message text.
    ''' </summary>
    Protected Sub Odnovo()
        With MojList
            .PocniCrtanje()
            .BrisiLista()


            .DodajRedica()

            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
        TekstPoraki.Text = ""
    End Sub

    ''' <summary>
    ''' Walks rows 1 through BrojNaRedici. Each marked row with positive ids gets its own
    ''' transaction, so a failure rolls back only that row, and a result line is appended to
    ''' TekstPoraki for every row attempted.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim wKatch As Boolean = True
        Dim wBrojRed As Integer = MojList.BrojNaRedici
        '----------------------------------------------------------------------------------------

        Dim wBrDok As String 'Broj na dokument
        Dim wDaliDev As Boolean = False 'Daliv e vo devizi?
        Dim wSeGotovaNaraka As Boolean = False 'Za faktura od nar, ovaj podatok mi treba

        Dim wRedica As Int32
        Dim wSifraDok As String

        Dim wStatus As String = ""
        Dim wPorakaNeVneseni As String = ""
        Dim wPorakaNeVneseniFakt As String = ""
        '----------------------------------------------------------------------------------------

        Dim wNarId, wDokrId As Integer
        '------------------------------------------------------------------------------
        TekstPoraki.Text = ""

        For wRedica = 1 To wBrojRed
            wPorakaNeVneseni = ""
            wNarId = -1
            wDokrId = -1

            ' The variable briefly holds the plus cell; the per-row message variable used later is
            ' wPorakaNeVneseniFakt.
            wPorakaNeVneseni = MojList.Pole("plus", wRedica)

            If wPorakaNeVneseni.Trim = "+" Then


                wDokrId = Konv.ObjVoInt(MojList.Pole("dokrid", wRedica))
                wNarId = Konv.ObjVoInt(MojList.Pole("narid", wRedica))


                ' Both ids must be positive; marked rows lacking either id are skipped without a
                ' message.
                If wDokrId > 0 And wNarId > 0 Then
                    'Ima odbreano, stoeme
                    wStatus = ""
                    wPorakaNeVneseniFakt = ""
                    wSeGotovaNaraka = False
                    wDaliDev = False

                    wSifraDok = Konv.ObjVoStr(MojList.Pole("sifradok", wRedica)).Trim
                    wBrDok = Konv.ObjVoStr(MojList.Pole("brojdok", wRedica)).Trim
                    ' A dev value of "D" sends the row to the currency printout below.
                    If Konv.ObjVoStr(MojList.Pole("dev", wRedica)).Trim = "D" Then wDaliDev = True
                    '-----------------------------------------------------------------------------------------------
                    Dim sqlTrans As SqlClient.SqlTransaction
                    Try


                        ' The transaction is opened on the shared connection that the load
                        ' procedures also use.
                        sqlTrans = modPrv.cn.BeginTransaction

                        If daliFakturirani = False Then

                            ' The commit happens whenever the procedure runs without error,
                            ' whatever status it returns. "P" gives the exists message, "U" gives
                            ' the entered message and enables printing, and any other status gives
                            ' the not-entered message with an empty reason.
                            If PotvrdiDokPrekuSPCisto(wNarId, wDokrId, wStatus, sqlTrans, wPorakaNeVneseniFakt) = True Then
                                sqlTrans.Commit()

                                If wStatus.Trim = "P" Then
                                    TekstPoraki.Text &= resTek.GetStrRob("nevneseno") & " : " & resTek.GetStrRob("postoi") & " " & MojList.Pole("oedokbroj", wRedica) & vbCrLf
                                ElseIf wStatus.Trim = "U" Then
                                    wSeGotovaNaraka = True
                                    TekstPoraki.Text &= resTek.GetStrRob("vnesen-dok") & " " & MojList.Pole("oedokbroj", wRedica) & vbCrLf
                                Else
                                    TekstPoraki.Text &= resTek.GetStrRob("nevneseno") & " " & MojList.Pole("oedokbroj", wRedica) & " : " & wPorakaNeVneseniFakt & vbCrLf
                                End If
                            Else
                                ' The procedure raised an error; that text is in
                                ' wPorakaNeVneseniFakt.
                                sqlTrans.Rollback()
                                TekstPoraki.Text &= resTek.GetStrRob("nevneseno") & " " & MojList.Pole("oedokbroj", wRedica) & " : " & wPorakaNeVneseniFakt & vbCrLf
                            End If
                        Else 'Ova e slucaj sa fakturiranite, ovde go nema proverkatadal moze da se vnese, tuku se obiduva od pozadina-SP

                            ' The unit code, document code and document number are passed as
                            ' integers, converted from the unit the rows were loaded for and the
                            ' hidden columns.
                            If OtvoriFaktura(wNarId, Konv.ObjVoInt(sifOePodignata.Trim), Konv.ObjVoInt(wSifraDok), Konv.ObjVoInt(wBrDok), wStatus, sqlTrans, wPorakaNeVneseniFakt) = True Then
                                sqlTrans.Commit()

                                ' In this mode "K" and "U" each get their own message, and any
                                ' other status gets the doknemen message.
                                If wStatus.Trim = "K" Then
                                    TekstPoraki.Text &= resPorTek.GetStrRob("prokdoknemen") & " " & MojList.Pole("oedokbroj", wRedica) & vbCrLf
                                ElseIf wStatus.Trim = "U" Then
                                    wSeGotovaNaraka = True
                                    TekstPoraki.Text &= resTek.GetStrRob("otvoren") & " " & MojList.Pole("oedokbroj", wRedica) & vbCrLf
                                Else
                                    TekstPoraki.Text &= resPorTek.GetStrRob("doknemen") & " " & MojList.Pole("oedokbroj", wRedica) & " : " & wPorakaNeVneseniFakt & vbCrLf
                                End If

                            Else
                                sqlTrans.Rollback()
                                TekstPoraki.Text &= resPorTek.GetStrRob("doknemen") & " " & MojList.Pole("oedokbroj", wRedica) & " : " & wPorakaNeVneseniFakt & vbCrLf
                            End If
                        End If

                    Catch Ex As Exception
                        ' The rollback is wrapped because the transaction may already be
                        ' committed, or may be Nothing if BeginTransaction itself threw; any error
                        ' here is ignored.
                        Try
                            sqlTrans.Rollback()
                        Catch
                        End Try

                        If daliFakturirani = False Then
                            TekstPoraki.Text &= resTek.GetStrRob("nevneseno") & " " & MojList.Pole("oedokbroj", wRedica) & " : " & Ex.Message & vbCrLf
                        Else
                            TekstPoraki.Text &= resPorTek.GetStrRob("doknemen") & " " & MojList.Pole("oedokbroj", wRedica) & " : " & Ex.Message & vbCrLf
                        End If
                    End Try

                    ' Printing applies only to rows confirmed with status "U" in the non-invoiced
                    ' mode.
                    If wSeGotovaNaraka And daliFakturirani = False Then
                        Try

                            Dim TipPecati As String = "E"
                            Dim BrojKopi As Integer = 1

                            ' With the no-print option chosen, the loop goes straight to the next
                            ' row.
                            If optNisto.Checked = True Then
                                Continue For
                            ElseIf optPrn.Checked = True Then
                                TipPecati = "P"
                                BrojKopi = Konv.ObjVoInt(txtKopii.Text.Trim)
                            End If

                            ' wKatch is always True, so currency documents go to DevFra and all
                            ' others go to FakturaKalkulacija.
                            If wDaliDev = wKatch Then
                                Application.DoEvents()
                                IzvMater.DevFra(TipPecati, sifOePodignata, wBrDok, TipObrazec.Faktura, False, BrojKopi, "E", wSifraDok, "", PrikaziSto.Kolicina, GrupirajPo.PoNisto, DaNe.Ne, "", "N")

                            Else
                                Application.DoEvents()
                                IzvMater.FakturaKalkulacija(TipPecati, sifOePodignata, wSifraDok, wBrDok, "", TipObrazec.Faktura, False, DaNe.Ne, BrojKopi, KojaCena.Osnovna, KojaCena.Osnovna, "D", DaNe.Ne, DaNe.Da, DaNe.Ne)
                            End If

                        Catch ex As Exception
                            ' A print failure is reported for the row and leaves the committed
                            ' data unchanged.
                            TekstPoraki.Text &= resTek.GetStrRob("grespec-izl") & " " & MojList.Pole("oedokbroj", wRedica) & " : " & ex.Message & vbCrLf
                        End Try
                    End If

                End If
            End If
        Next


        ' Reloads in the same mode so processed rows drop out or refresh. The reload reads the
        ' current txtSifOe and date fields rather than sifOePodignata.
        PodigniDokrZaNaracka(daliFakturirani)

    End Sub

    ''' <summary>
    ''' Runs the confirm procedure inside the caller's transaction and returns True whenever it
    ''' executes, passing the one-character status out through wRezultat. On an exception it returns
    ''' False, fills wPorakaGreska, and leaves wRezultat unchanged; the caller decides whether to
    ''' commit.
    ''' </summary>
    Private Shared Function PotvrdiDokPrekuSPCisto(ByVal wNarId As Integer, ByVal wDokrId As Integer, ByRef wRezultat As String, ByVal sqlTrans As SqlClient.SqlTransaction, ByRef wPorakaGreska As String) As Boolean
        Dim comSacu As New SqlClient.SqlCommand
        Dim resZacuvNaracka As Boolean = False
        Dim ErrorMessage As Exception
        '------------------------------------------------------------------------

        Try
            With comSacu
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ZacuvajStavrOdMagStIStaNar"
                .Connection = modPrv.cn
                .Transaction = sqlTrans

                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@DokrID", wDokrId))
                .Parameters.Add(New SqlClient.SqlParameter("@NarID", wNarId))

                .Parameters.Add(New SqlClient.SqlParameter("@Rezultat", SqlDbType.Char, 1))
                .Parameters("@Rezultat").Direction = ParameterDirection.Output
                .ExecuteNonQuery()

                wRezultat = Konv.ObjVoStr(.Parameters("@Rezultat").Value)
                resZacuvNaracka = True
            End With

        Catch ErrorMessage
            wPorakaGreska = "Greska -- sp_ZacuvajStavrOdMagStIStaNar " & ErrorMessage.Message
        End Try
        '--------------------------------------------------------------------------------------------------------------------------------------------
        Return (resZacuvNaracka)
    End Function

    ''' <summary>
    ''' Works like PotvrdiDokPrekuSPCisto but calls the procedure for invoiced documents, sending
    ''' the unit, document code, document number and order id. It returns True when the procedure
    ''' executes, and its status is read by the caller.
    ''' </summary>
    Private Function OtvoriFaktura(ByVal wNarId As Integer, ByVal Sifra_oe As Integer, ByVal Sifra_Dok As Integer, ByVal Broj_Dok As Integer, ByRef wRezultat As String, ByVal sqlTrans As SqlClient.SqlTransaction, ByRef wPorakaGreska As String) As Boolean
        Dim comSacu As New SqlClient.SqlCommand
        Dim resOtvoren As Boolean = False
        Dim ErrorMessage As Exception
        '------------------------------------------------------------------------

        Try
            With comSacu
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Brisi_Stavki_NaracStavr"
                .Connection = modPrv.cn
                .Transaction = sqlTrans

                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Sifra_oe))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Sifra_Dok))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Broj_Dok))
                .Parameters.Add(New SqlClient.SqlParameter("@NarID", wNarId))

                .Parameters.Add(New SqlClient.SqlParameter("@Rezultat", SqlDbType.Char, 1))
                .Parameters("@Rezultat").Direction = ParameterDirection.Output
                .ExecuteNonQuery()

                wRezultat = Konv.ObjVoStr(.Parameters("@Rezultat").Value)
                resOtvoren = True
            End With
        Catch ErrorMessage
            resOtvoren = False
            wPorakaGreska = "Greska -- sp_Brisi_Stavki_NararStavr " & ErrorMessage.Message
        End Try
        '--------------------------------------------------------------------------------------------------------------------------------------------
        Return (resOtvoren)
    End Function

    Public Shared Function OtovoriRealizanaNaracka(ByVal wNarId As Integer, ByRef wPorakaGreska As String, Optional ByVal sqlTrans As SqlClient.SqlTransaction = Nothing) As Boolean
        Dim comSacu As New SqlClient.SqlCommand
        Dim resOtvoren As Boolean = False
        Dim wRez As String
        Dim wDoks As String
        Dim ErrorMessage As Exception
        '------------------------------------------------------------------------

        Try
            With comSacu
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_WHM_Oslobodi_Naracka"
                .Connection = modPrv.cn
                If sqlTrans Is Nothing Then
                Else
                    .Transaction = sqlTrans
                End If

                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@NarId", wNarId))
                .Parameters.Add(New SqlClient.SqlParameter("@Rezultat", SqlDbType.Char, 1))
                .Parameters("@Rezultat").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Dokument", SqlDbType.VarChar, 40))
                .Parameters("@Dokument").Direction = ParameterDirection.Output

                .ExecuteNonQuery()

                wRez = Konv.ObjVoStr(.Parameters("@Rezultat").Value)
                If wRez = "S" Then
                    wDoks = Konv.ObjVoStr(.Parameters("@Dokument").Value)
                    MsgBox("Veke ima formirano faktura(" & wDoks & "). Prvo izbrisi gi stavkite na fakturata za da moze da se oslobodi narackata")
                    resOtvoren = True
                Else
                    resOtvoren = False
                End If

            End With
        Catch ErrorMessage
            resOtvoren = False
            MsgBox("SP_WHM_Oslobodi_Naracka -- NARID : " & Convert.ToString(wNarId) & "  " & ErrorMessage.Message)
        End Try
        '--------------------------------------------------------------------------------------------------------------------------------------------
        Return (resOtvoren)
    End Function

End Class
