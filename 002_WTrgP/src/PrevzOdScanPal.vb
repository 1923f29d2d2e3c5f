' Imports data collected by a scanner from dBASE tables into the application's documents, orders,
' activities, expenses, customers, inventory counts and payments, and reports progress in a
' fixed-layout dialog. Pressing the start button runs a preparation batch file and waits for it to
' finish. It then opens an ODBC connection to the folder typed in the text box and calls the table
' importers in a fixed order. Each importer opens its table through PostaviParametri and walks the
' rows, validating codes against master data, skipping records that already exist and saving new
' ones. Each returns a UvozRezult that DodajVoStatus shows as one row of the status list. The
' shared DbfCn connection must be open before any importer runs and is closed at the end; a second
' batch file and an optional report follow.
Imports ADODB
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared

Public Class PrevzOdScanPal
    ''' <summary>
    ''' ODBC connection to the dBASE folder. cmdPocni_Click creates and opens it, PostaviParametri
    ''' and OtvoriSta bind commands to it, and it is closed and set to Nothing before the click
    ''' handler returns.
    ''' </summary>
    Private DbfCn As ADODB.Connection
    ''' <summary>
    ''' Number of import steps started so far; it drives the overall progress bar stsTabeli.
    ''' </summary>
    Private KolkuTabeli As Integer
    ''' <summary>
    ''' Set at the end of cmdPocni_Click to whether the dBASE connection opened, not to whether
    ''' every table imported without rejected rows.
    ''' </summary>
    Private UspesnoZavrseno As Boolean = False
    ''' <summary>
    ''' Org unit code of the last document header read in DajOrdItems, even when that header was
    ''' rejected. PreglStavki shows its report for this unit and does nothing while it is empty.
    ''' </summary>
    Private PoslOrg As String = ""
    ''' <summary>
    ''' These field initializers run when the form is constructed, so each parameter is read once
    ''' per dialog. A value above zero makes incoming type-85 documents be booked under this org
    ''' unit, with the scanned unit kept as the receiving unit.
    ''' </summary>
    Private Tip85EPrenosOd As Integer = TekParam.ZemiInt("tip_85_e_prenos_od")
    ''' <summary>
    ''' When "D", incoming types 81 and 82 are handled as order types instead of documents (see
    ''' DajOrdItems).
    ''' </summary>
    Private ScanSamoNar As String = TekParam.ZemiStr("scan_samo_nar")
    ''' <summary>
    ''' When "D", DajUplati takes the payment account from the referenced material document type
    ''' when that type has one.
    ''' </summary>
    Private wZemiKtoUplOdMatDok As String = TekParam.ZemiStr("zemiktouplodmatdok")
    ''' <summary>
    ''' When "D", documents get the division of their first article in NajdiStavr, and payments get
    ''' a division from a stored procedure or a source field in DajUplati.
    ''' </summary>
    Private bDaliDivizii As String = TekParam.ZemiStr("DaliDivizii")

    ''' <summary>
    ''' Builds the dialog in code through NacrtajEkran, after the designer initialization.
    ''' </summary>
    Public Sub New(ByVal Zaedno As Boolean)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Call NacrtajEkran()

    End Sub

    ''' <summary>
    ''' Creates and lays out the controls in code: the path box, the start and exit buttons, two
    ''' progress bars (current table and overall), labels, and a seven-column status list. The
    ''' ACK/NAK and "Po novo" check boxes decide which batch file OdDosSredi runs. BeginInit and
    ''' SuspendLayout are paired with EndInit and ResumeLayout at the end, so layout is applied
    ''' once.
    ''' </summary>
    Private Sub NacrtajEkran()
        Me.lblPrevzemam = New System.Windows.Forms.Label
        Me.stsTabeli = New System.Windows.Forms.ProgressBar
        Me.stsTekTabela = New System.Windows.Forms.ProgressBar
        Me.cmdPocni = New System.Windows.Forms.Button
        Me.txtPatekaDBF = New System.Windows.Forms.TextBox
        Me.lvwStatus = New System.Windows.Forms.ListView
        Me.RBr = New System.Windows.Forms.ColumnHeader
        Me.IzvTabela = New System.Windows.Forms.ColumnHeader
        Me.KrTabela = New System.Windows.Forms.ColumnHeader
        Me.Status = New System.Windows.Forms.ColumnHeader
        Me.VkZapisi = New System.Windows.Forms.ColumnHeader
        Me.PrevZapisi = New System.Windows.Forms.ColumnHeader
        Me.Vreme = New System.Windows.Forms.ColumnHeader
        Me.lblDir = New System.Windows.Forms.Label
        Me.lblKonekcija = New System.Windows.Forms.Label
        Me.lblRecNo = New System.Windows.Forms.Label
        Me.cmdIzlez = New System.Windows.Forms.Button
        Me.DataView1 = New System.Data.DataView
        CType(Me.DataView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblPrevzemam
        '
        Me.lblPrevzemam.Location = New System.Drawing.Point(17, 93)
        Me.lblPrevzemam.Name = "lblPrevzemam"
        Me.lblPrevzemam.Size = New System.Drawing.Size(391, 16)
        Me.lblPrevzemam.TabIndex = 0
        '
        'stsTabeli
        '
        Me.stsTabeli.Cursor = System.Windows.Forms.Cursors.Default
        Me.stsTabeli.Location = New System.Drawing.Point(17, 155)
        Me.stsTabeli.Name = "stsTabeli"
        Me.stsTabeli.Size = New System.Drawing.Size(520, 16)
        Me.stsTabeli.Step = 1
        Me.stsTabeli.TabIndex = 1
        '
        'stsTekTabela
        '
        Me.stsTekTabela.Location = New System.Drawing.Point(17, 127)
        Me.stsTekTabela.Name = "stsTekTabela"
        Me.stsTekTabela.Size = New System.Drawing.Size(520, 16)
        Me.stsTekTabela.Step = 1
        Me.stsTekTabela.TabIndex = 2
        '
        'cmdPocni
        '
        Me.cmdPocni.Location = New System.Drawing.Point(17, 56)
        Me.cmdPocni.Name = "cmdPocni"
        Me.cmdPocni.Size = New System.Drawing.Size(104, 36)
        Me.cmdPocni.TabIndex = 3
        Me.cmdPocni.Text = "Prevzemi"
        '
        'txtPatekaDBF
        '
        Me.txtPatekaDBF.Location = New System.Drawing.Point(17, 32)
        Me.txtPatekaDBF.Name = "txtPatekaDBF"
        Me.txtPatekaDBF.Size = New System.Drawing.Size(392, 20)
        Me.txtPatekaDBF.TabIndex = 4
        ' Default source folder. cmdPocni_Click puts this text into both DBQ and DefaultDir of the
        ' connection string, so changing it redirects every table read.
        Me.txtPatekaDBF.Text = "c:\izvestai\"
        '
        'lvwStatus
        '
        Me.lvwStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        ' The column order must match the order in which DodajVoStatus, DodajVo1Status and the
        ' order summary in DajOrdItems add sub-items: number, source table, target table, status,
        ' total records, imported records, time.
        Me.lvwStatus.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.RBr, Me.IzvTabela, Me.KrTabela, Me.Status, Me.VkZapisi, Me.PrevZapisi, Me.Vreme})
        Me.lvwStatus.FullRowSelect = True
        Me.lvwStatus.GridLines = True
        Me.lvwStatus.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvwStatus.Location = New System.Drawing.Point(17, 194)
        Me.lvwStatus.MultiSelect = False
        Me.lvwStatus.Name = "lvwStatus"
        Me.lvwStatus.Size = New System.Drawing.Size(520, 200)
        Me.lvwStatus.TabIndex = 5
        Me.lvwStatus.View = System.Windows.Forms.View.Details
        '
        'RBr
        '
        Me.RBr.Text = "R. Br."
        Me.RBr.Width = 40
        '
        'IzvTabela
        '
        Me.IzvTabela.Text = "Izv. Tabela"
        Me.IzvTabela.Width = 80
        '
        'KrTabela
        '
        Me.KrTabela.Text = "Kr. Tabela"
        Me.KrTabela.Width = 80
        '
        'Status
        '
        Me.Status.Text = "Status"
        Me.Status.Width = 80
        '
        'VkZapisi
        '
        Me.VkZapisi.Text = "Vk. Zapisi"
        Me.VkZapisi.Width = 70
        '
        'PrevZapisi
        '
        Me.PrevZapisi.Text = "Prevz. Zapisi"
        Me.PrevZapisi.Width = 90
        '
        'Vreme
        '
        Me.Vreme.Text = "Vreme na Prevz."
        Me.Vreme.Width = 100
        '
        'lblDir
        '
        Me.lblDir.Location = New System.Drawing.Point(17, 8)
        Me.lblDir.Name = "lblDir"
        Me.lblDir.Size = New System.Drawing.Size(276, 16)
        Me.lblDir.TabIndex = 6
        Me.lblDir.Text = "Direktorium so primenite (Dbf) podatoci:"
        '
        'lblAckNak
        '
        Me.lblAckNak.Location = New System.Drawing.Point(300, 8)
        Me.lblAckNak.Size = New System.Drawing.Size(60, 16)
        Me.lblAckNak.TabIndex = 7
        Me.lblAckNak.Text = "ACK/NAK"
        Me.chkAckNak.Location = New System.Drawing.Point(361, 8)
        Me.chkAckNak.TabIndex = 7
        Me.chkAckNak.Size = New System.Drawing.Size(30, 16)
        ' Checked by default, so OdDosSredi picks the ACK/NAK batch variant unless the user clears
        ' the box.
        Me.chkAckNak.Checked = True

        ' The "Po novo" option is positioned and checked only for this firm setting. OdDosSredi
        ' reads it only under the same condition.
        If TekParam.KojaFirma = "CALNOREL" Then
            Me.lblPoNovo.Location = New System.Drawing.Point(420, 8)
            Me.lblPoNovo.Size = New System.Drawing.Size(60, 16)
            Me.lblPoNovo.TabIndex = 8
            Me.lblPoNovo.Text = "Po novo"
            Me.chkPoNovo.Location = New System.Drawing.Point(482, 8)
            Me.chkPoNovo.TabIndex = 8
            Me.chkPoNovo.Checked = True
        End If

        '
        'lblKonekcija
        '
        Me.lblKonekcija.Location = New System.Drawing.Point(136, 64)
        Me.lblKonekcija.Name = "lblKonekcija"
        Me.lblKonekcija.Size = New System.Drawing.Size(272, 20)
        Me.lblKonekcija.TabIndex = 8
        '
        'lblRecNo
        '
        Me.lblRecNo.Location = New System.Drawing.Point(416, 93)
        Me.lblRecNo.Name = "lblRecNo"
        Me.lblRecNo.Size = New System.Drawing.Size(120, 16)
        Me.lblRecNo.TabIndex = 9
        '
        'cmdIzlez
        '
        Me.cmdIzlez.Location = New System.Drawing.Point(432, 64)
        Me.cmdIzlez.Name = "cmdIzlez"
        Me.cmdIzlez.Size = New System.Drawing.Size(104, 20)
        Me.cmdIzlez.TabIndex = 10
        Me.cmdIzlez.Text = "Izlez"
        '
        'PrevzOdScanPal
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(554, 407)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.cmdIzlez, Me.lblRecNo, Me.lblKonekcija, Me.lblDir, Me.lblAckNak, Me.chkAckNak, Me.lblPoNovo, Me.chkPoNovo, Me.lvwStatus, Me.txtPatekaDBF, Me.cmdPocni, Me.stsTekTabela, Me.stsTabeli, Me.lblPrevzemam})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Obrabotka na prevzemeni podatoci od SCANPAL"
        CType(Me.DataView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' Runs the whole import once: preparation batch, connection, each table importer in a fixed
    ''' order, post-processing batch and optional report. The body is compiled only when CONFIG is
    ''' not MOBILE. After a successful connection the start button stays disabled, so the import
    ''' runs once per opened dialog. The button is re-enabled only when the connection failed, so
    ''' the user can correct the path and retry.
    ''' </summary>
    Private Sub cmdPocni_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPocni.Click
#If CONFIG <> "MOBILE" Then
        ' OdDosSredi waits for its batch file to finish and returns True in every path, so the
        ' import always proceeds after it.
        If Not OdDosSredi() Then
            Return
        End If

        ' Both buttons are disabled during the import because the Application.DoEvents calls
        ' inside the loops let clicks be processed mid-import.
        cmdPocni.Enabled = False
        cmdIzlez.Enabled = False

        ' The ##### and ????? placeholders below are replaced with the folder from the text box,
        ' filling DBQ and DefaultDir. The table names used in PostaviParametri are then resolved
        ' as dBASE files in that folder.
        Dim CnString As String = "Provider=MSDASQL.1;" & _
                    "Persist Security Info=False;Extended Properties=""DSN=dBASE Files;DBQ=#####;DefaultDir=?????;DriverId=533;MaxBufferSize=2048;PageTimeout=5;"""
        Dim wVneseno As Boolean

        DbfCn = New ADODB.Connection

        CnString = Replace(CnString, "#####", txtPatekaDBF.Text)
        CnString = Replace(CnString, "?????", txtPatekaDBF.Text)
        DbfCn.ConnectionString = CnString

        wVneseno = False


        ' A failed open only shows a message and leaves wVneseno False. No importer runs, and the
        ' start button is enabled again further down.
        Try
            DbfCn.Open()
            lblKonekcija.Text = "Se povrzav so (Dbf) podatocite"
            wVneseno = True
            ' DoEvents repaints the connection label before the long synchronous import starts.
            Application.DoEvents()

        Catch ex As Exception
            lblKonekcija.Text = "Izvornata (Dbf) Baza e nedostapna"
            MsgBox("Izvornata (Dbf) Baza e nedostapna")
        End Try
        ' A maximum of 7 covers five fixed steps, the optional payment step and a final tick. For
        ' other firm settings the bar stops at 6 of 7; with payments it reaches 7 of 7.
        Me.stsTabeli.Maximum = 7
        KolkuTabeli = 0
        If wVneseno Then
            Dim CasStart As DateTime

            ' Documents run first so that PoslOrg is set before PreglStavki. Each importer returns
            ' its UvozRezult, which DodajVoStatus appends as one row. An exception escaping any
            ' importer skips the remaining steps, including the post-processing batch and the
            ' report.
            Try
                CasStart = Now
                KolkuTabeli += 1
                Me.stsTabeli.Value = KolkuTabeli
                DodajVoStatus(DajOrdItems())

                KolkuTabeli += 1
                Me.stsTabeli.Value = KolkuTabeli
                DodajVoStatus(DajAktivnosti())

                KolkuTabeli += 1
                Me.stsTabeli.Value = KolkuTabeli
                DodajVoStatus(DajTrosoci())

                KolkuTabeli += 1
                Me.stsTabeli.Value = KolkuTabeli
                DodajVoStatus(AzurKomint())

                KolkuTabeli += 1
                Me.stsTabeli.Value = KolkuTabeli
                DodajVoStatus(DajInventar())

                ' Payments are imported only for this firm setting. The same setting makes
                ' DajOrdItems accept type 87 as a document and read the Vrska field.
                If TekParam.KojaFirma = "SOLROZO" Then
                    KolkuTabeli += 1
                    Me.stsTabeli.Value = KolkuTabeli
                    DodajVoStatus(DajUplati())
                End If

                ' Final tick: the bar is pushed one step past the last importer to show that the
                ' table phase is complete.
                Me.stsTabeli.Value = KolkuTabeli + 1

                ' The post-processing batch and the report run only when every step above finished
                ' without an escaping exception.
                Call OdDosPosle()
                Call PreglStavki()
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End If

        ' The connection is closed whether or not the import succeeded. Setting DbfCn to Nothing
        ' leaves no connection object for a later click to reuse.
        If DbfCn IsNot Nothing AndAlso DbfCn.State = CInt(ADODB.ObjectStateEnum.adStateOpen) Then
            DbfCn.Close()
        End If
        DbfCn = Nothing

        If Not wVneseno Then
            cmdPocni.Enabled = True
        End If
        cmdIzlez.Enabled = True

        UspesnoZavrseno = wVneseno
#End If
    End Sub
#If CONFIG <> "MOBILE" Then
    ''' <summary>
    ''' Imports document and order headers from the distinct header rows of PRIMIDOK, and their
    ''' items from the same table. Each header passes a chain of checks: required fields, known
    ''' type, type definition with an analytic account, org units, customer, patnik, and not already
    ''' stored. Any failure sets bStatusKYP to False, and the row is skipped with a message while
    ''' the loop continues. Accepted rows are built into a BazaDokr (document types) or a
    ''' BazaNaracki (order types) and saved. Per-type value totals and an order count are added to
    ''' the status list.
    ''' </summary>
    Private Function DajOrdItems() As UvozRezult
        Dim Ex As Greski
        Dim Status As UvozRezult
        Dim StaEd() As Stavr
        Dim StaEdNar() As StaNaracki
        Dim JBNdanochenBroj As String
        Dim bDanDokCena As String
        Dim bDanMagCena As String
        Dim SifDokNar As String
        Dim dlxlImadod As String
        Dim Sifra_oe1 As String
        Dim KupFr As String
        Dim JBNpreduzece As String
        Dim BrojStavkiSale As String
        Dim KupVr As String
        Dim DodatnaL As String

        Dim rs1 As New ADODB.Recordset
        Dim cmd1 As New ADODB.Command
        Dim rs2 As New ADODB.Recordset
        Dim cmd2 As New ADODB.Command

        Dim CasStart As DateTime = Now
        Dim bStatusKYP As Boolean
        Dim VoPostapka As Boolean
        Dim PrDbaz As New BazaDokr
        Dim PrNardok As New BazaNaracki
        Dim BtDok As New BazaTipDok
        Dim BtN As New BazaTipNar

        ' Type codes accepted as material documents; the TipNar* codes are order types. Code 87 is
        ' in both sets: it is a document only for one firm setting and an order otherwise.
        Dim Tip81 As String = "81"
        Dim Tip82 As String = "82"
        Dim Tip83 As String = "83"
        Dim Tip84 As String = "84"
        Dim Tip85 As String = "85"
        Dim Tip86 As String = "86"
        Dim Tip87 As String = "87"
        Dim TipNar87 As String = "87"
        Dim TipNar88 As String = "88"
        Dim TipNar89 As String = "89"

        ' Running sums of Toc200 over saved documents, one per type, shown by DodajVo1Status after
        ' the loop.
        Dim BrDok81 As Decimal = 0
        Dim BrDok82 As Decimal = 0
        Dim BrDok83 As Decimal = 0
        Dim BrDok84 As Decimal = 0
        Dim BrDok85 As Decimal = 0
        Dim BrDok86 As Decimal = 0
        Dim BrDok87 As Decimal = 0
        ' Number of orders saved. When it is above zero it is shown as a separate row in the
        ' status list.
        Dim OstvNarac As Integer = 0

        Dim SifObj As String
        Dim Sifra_div88 As String = ""

        ' Clearing Tip81 and Tip82 makes incoming 81 and 82 fail the document test, and the
        ' reassigned TipNar88 and TipNar89 make them order types. Incoming 88 and 89 then match no
        ' set and are rejected. An empty code never matches, because every SifDokNar starts with
        ' "8".
        If ScanSamoNar = "D" Then
            Tip81 = ""
            Tip82 = ""
            TipNar88 = "81"
            TipNar89 = "82"
        End If

        ' Opens the header query. On failure Status.Uspeh stays False and the Else branch reports
        ' the table that could not be opened.
        PostaviParametri("primidok", Status, cmd1, rs1)

        Dim wVreme As String
        Dim wVrska As String
        Dim Fd As Boolean
        Dim SifOeStav As String

        Try
            If Status.Uspeh Then
                lblPrevzemam.Text = "Prevzemam Tabela " & Status.IzvTabela & _
                 " so " & rs1.RecordCount.ToString() & " dokumenti."
                ' MoveFirst is called only when records exist, because on an empty ADO recordset
                ' MoveFirst raises an error. EOF then ends the loop immediately.
                If rs1.RecordCount > 0 Then
                    Call rs1.MoveFirst()
                End If

                While (Not rs1.EOF)
                    VoPostapka = False

                    ' AbsolutePosition is 1-based and at most RecordCount, which PostaviParametri
                    ' set as the maximum of this bar.
                    stsTekTabela.Value = rs1.AbsolutePosition
                    lblRecNo.Text = rs1.AbsolutePosition.ToString()

                    ' bStatusKYP is this header's accept flag. Each check below can only set it to
                    ' False, so a header is saved only when every check passes.
                    bStatusKYP = True

                    ' Headers missing an org unit, type or number are skipped.
                    If IsDBNull(rs1.Fields("Sifra_OE").Value) OrElse _
                      IsDBNull(rs1.Fields("Tip").Value) OrElse _
                      IsDBNull(rs1.Fields("Broj").Value) Then

                        bStatusKYP = False
                    Else
                        JBNpreduzece = Convert.ToString(rs1.Fields("sifra_oe").Value)
                        ' The source holds only the second digit of the type. Prefixing "8" gives
                        ' the internal code, so Tip "5" becomes "85". OtvoriSta reverses this by
                        ' taking the second character.
                        SifDokNar = "8" & Convert.ToString(rs1.Fields("tip").Value)
                        JBNdanochenBroj = Convert.ToString(rs1.Fields("broj").Value)

                        ' Remembered for PreglStavki before any validation, so a rejected header
                        ' still sets it.
                        PoslOrg = JBNpreduzece
                        dlxlImadod = " "
                        DodatnaL = ""

                        ' The empty branches only classify the code. A code that is neither a
                        ' document type (87 only for one firm setting) nor an order type is
                        ' rejected.
                        If SifDokNar = Tip81 OrElse _
                           SifDokNar = Tip82 OrElse _
                           SifDokNar = Tip83 OrElse _
                           SifDokNar = Tip84 OrElse _
                           SifDokNar = Tip85 OrElse _
                           SifDokNar = Tip86 Then

                        ElseIf SifDokNar = Tip87 AndAlso TekParam.KojaFirma = "SOLROZO" Then

                        ElseIf SifDokNar = TipNar87 OrElse SifDokNar = TipNar88 OrElse _
                          SifDokNar = TipNar89 Then

                        Else
                            bStatusKYP = False
                        End If

                        ' Redirected type-85 document. It is booked under the org unit from the
                        ' parameter, the scanned unit goes in as the receiving unit (Sifra_prim)
                        ' with Imadodatna "D", and VoPostapka tells the code to read items under
                        ' the scanned unit. Example: scanned unit 12 and parameter 3 give document
                        ' 3-85/number with receiving unit 12, and its items are read for unit 12.
                        If SifDokNar = Tip85 AndAlso Tip85EPrenosOd > 0 Then
                            DodatnaL = JBNpreduzece
                            JBNpreduzece = Tip85EPrenosOd.ToString()
                            dlxlImadod = "D"
                            VoPostapka = True
                        End If
                    End If

                    ' KupVr is the booking org unit code. It is checked as a patnik below and
                    ' stored as Sifra_Pat.
                    If bStatusKYP Then
                        KupVr = JBNpreduzece
                        If IsDBNull(rs1.Fields("sifra_kup").Value) Then
                            KupFr = ""
                        Else
                            KupFr = Convert.ToString(rs1.Fields("sifra_kup").Value).Trim()
                            ' An all-zero customer code counts as no customer, so the ImaKomint
                            ' check below is skipped for it.
                            If KupFr = "000000" Then KupFr = ""
                        End If
                    End If

                    ' Fd selects the document path (BazaDokr); otherwise the code is handled as an
                    ' order (BazaNaracki). It uses the same rule as the classification above.
                    Fd = False

                    If SifDokNar = Tip81 OrElse _
                      SifDokNar = Tip82 OrElse _
                      SifDokNar = Tip83 OrElse _
                      SifDokNar = Tip84 OrElse _
                      SifDokNar = Tip85 OrElse _
                      SifDokNar = Tip86 OrElse _
                      (SifDokNar = Tip87 AndAlso TekParam.KojaFirma = "SOLROZO") Then
                        Fd = True
                    End If

                    If Fd Then
                        ' The document type must exist. Its first account becomes the document
                        ' account (Kto) and must also exist as an analytic account, or the
                        ' document is rejected.
                        If Not BtDok.Podigni(SifDokNar, PodigniOpcii.Postoecki, Ex) Then
                            MsgBox(resTek.GetStrRob("nepostoi") & " " & resTek.GetStrRob("m-TipDok") & " " & SifDokNar)
                            bStatusKYP = False
                        Else
                            Sifra_oe1 = BazaTipDok.PrvoKonto(SifDokNar)
                        End If


                        If Sifra_oe1 = "" OrElse Not ImaAnalKonto(Sifra_oe1) Then
                            MsgBox(KaziDok(JBNpreduzece, SifDokNar, JBNdanochenBroj) & " " & _
                              resTek.GetStrRob("nepostoi") & " " & _
                              resTek.GetStrRob("m-kto_anal") & " " & Sifra_oe1)
                            bStatusKYP = False
                        End If
                    Else
                        ' For orders, only the order type definition has to exist; no account is
                        ' needed.
                        If Not BtN.Podigni(SifDokNar, PodigniOpcii.Postoecki, Ex) Then
                            MsgBox(resTek.GetStrRob("nepostoi") & " " & resTek.GetStrRob("m-SifNar") & " " & SifDokNar)
                            bStatusKYP = False
                        End If
                    End If

                    If bStatusKYP Then
                        ' The booking unit must exist. For redirected 85 documents, the next check
                        ' also requires the scanned unit in DodatnaL.
                        If Not ImaOrg(JBNpreduzece) Then
                            MsgBox(KaziDok(JBNpreduzece, SifDokNar, JBNdanochenBroj) & " " & resTek.GetStrRob("nepostoi") & " " & _
                              resTek.GetStrRob("m-SifOE") & " " & JBNpreduzece)
                            bStatusKYP = False
                        End If
                    End If

                    If bStatusKYP Then
                        If DodatnaL <> "" Then
                            If Not ImaOrg(DodatnaL) Then
                                MsgBox(KaziDok(JBNpreduzece, SifDokNar, JBNdanochenBroj) & " " & _
                                  resTek.GetStrRob("nepostoi") & " " & _
                                  resTek.GetStrRob("m-SifOE") & " " & DodatnaL)
                                bStatusKYP = False
                            End If
                        End If
                    End If

                    If bStatusKYP Then
                        If KupFr <> "" Then
                            ' An unknown customer code rejects the document; an empty code was
                            ' already treated as no customer.
                            If Not ImaKomint(KupFr) Then
                                MsgBox(KaziDok(JBNpreduzece, SifDokNar, JBNdanochenBroj) & " " & _
                                  resTek.GetStrRob("nepostoi") & " " & _
                                  resTek.GetStrRob("m-komint") & " " & KupFr)
                                bStatusKYP = False
                            End If
                        End If
                    End If

                    If bStatusKYP Then
                        If KupVr <> "" Then
                            If Not ImaPatnik(KupVr) Then
                                MsgBox(KaziDok(JBNpreduzece, SifDokNar, JBNdanochenBroj) & " " & _
                                  resTek.GetStrRob("nepostoi") & " " & _
                                  resTek.GetStrRob("m-patnik") & " " & KupVr)
                                bStatusKYP = False
                            End If
                        End If
                    End If

                    ' Document and warehouse prices are always treated as including tax ("D"). In
                    ' DajCeni this selects the formula that removes the tax when deriving the
                    ' purchase price.
                    If bStatusKYP Then
                        bDanDokCena = "D"
                        bDanMagCena = "D"

                        If Fd Then
                            ' ForsNov is switched off only for the existence lookup and back on
                            ' afterwards. Podigni returning True means the document is already
                            ' stored, so it is not imported a second time. An exception during the
                            ' lookup also rejects it. Ex.ImaException is cleared first so a flag
                            ' from an earlier row cannot reject this one.
                            PrDbaz.ForsNov = False
                            Ex.ImaException = False
                            If PrDbaz.Podigni(JBNpreduzece, SifDokNar, JBNdanochenBroj, DodatnaL, dlxlImadod, PodigniOpcii.Postoecki, Ex) Then
                                MsgBox(KaziDok(JBNpreduzece, SifDokNar, JBNdanochenBroj) & " veke postoi i nema da bide prevzemen")
                                bStatusKYP = False
                            End If

                            If Ex.ImaException Then
                                MsgBox(KaziDok(JBNpreduzece, SifDokNar, JBNdanochenBroj) & " nema da bide prevzemen")
                                bStatusKYP = False
                            End If
                            PrDbaz.ForsNov = True
                        Else

                            ' Same existence check for orders: a stored order with this unit, type
                            ' and number, or a lookup exception, rejects the header.
                            PrNardok.ForsNov = False
                            Ex.ImaException = False
                            If PrNardok.Podigni(JBNpreduzece, SifDokNar, JBNdanochenBroj, PodigniOpcii.Postoecki, Ex) Then
                                MsgBox(KaziDok(JBNpreduzece, SifDokNar, JBNdanochenBroj) & " veke postoi i nema da bide prevzemen")
                                bStatusKYP = False
                            End If

                            If Ex.ImaException Then
                                MsgBox(KaziDok(JBNpreduzece, SifDokNar, JBNdanochenBroj) & " nema da bide prevzemen")
                                bStatusKYP = False
                            End If

                            PrNardok.ForsNov = True
                        End If
                    End If

                    ' Object codes that do not convert to a number of at least 1 are stored as
                    ' empty.
                    SifObj = Konv.ObjVoStr(rs1.Fields("Sifra_Obj").Value)
                    If Konv.TxtVoInt(SifObj) < 1 Then SifObj = ""

                    ' Vrska is selected by the header query only for this firm setting (see
                    ' PostaviParametri), so it is read only then. It is stored as Ispratnica.
                    If TekParam.KojaFirma = "SOLROZO" Then
                        wVrska = Konv.ObjVoStr(rs1.Fields("Vrska").Value).Trim()
                    Else
                        wVrska = ""
                    End If

                    If bStatusKYP Then
                        If Fd Then
                            ' Odnovo resets the object before the fields are set, so nothing
                            ' carries over from the previous document or from the existence
                            ' lookup. Totals and taxes start at zero; NajdiSmestiZbirovi fills
                            ' them after the items are attached.
                            With PrDbaz
                                .Odnovo()
                                .ForsNov = True

                                .Sifra_oe = JBNpreduzece
                                .Sifra_dok = SifDokNar
                                .Broj_dok = JBNdanochenBroj
                                .Sifra_prim = DodatnaL
                                .Imadodatna = dlxlImadod
                                .Sifra_Kup = KupFr
                                .Broj_nal = 0
                                .Identif_Br = ""
                                .Ispratnica = wVrska
                                .Opis = ""

                                .Sifra_Obj = SifObj

                                .Datum_dok = Convert.ToDateTime(rs1.Fields("datum_Dok").Value)
                                .Sifra_Mest = Konv.ObjVoStr(rs1.Fields("frizid").Value)
                                .Uces = 0
                                .Kasa = 0

                                .KasaPoDDV = 0

                                .Rok = Konv.ObjVoInt(rs1.Fields("rok").Value)
                                .Sifra_Pat = KupVr
                                .SerBr = ""
                                .Kto = Sifra_oe1
                                .Kurs = 1
                                .KojaVal = ""
                                .Toc200 = 0
                                .Marza = 0
                                .Magvr = 0
                                .MagVrDan = 0
                                .Danok1 = 0
                                .Danok2 = 0
                                .Pdanok1 = 0
                                .Pdanok2 = 0
                                .PTrosok = 0
                                .DanDokCena = bDanDokCena
                                .DanMagCena = bDanMagCena

                                .CenaIznos = ""
                                .ProcMarza = 0
                                .TekstPosle = ""
                                .TekstPred = ""
                                .Kod_Danok = ""
                            End With

                            wVreme = ""
                            If bStatusKYP Then
                                ' For redirected 85 documents the items are read under the scanned
                                ' unit, because the source item rows still carry that unit.
                                SifOeStav = JBNpreduzece
                                If VoPostapka Then
                                    SifOeStav = DodatnaL
                                End If
                                ' NajdiStavr fills StaEd, the division and the time. It returns
                                ' False for an unknown article or tariff, or when the item query
                                ' does not open, and that rejects the whole document.
                                bStatusKYP = NajdiStavr(SifOeStav, SifDokNar, JBNdanochenBroj, dlxlImadod, bDanDokCena, bDanMagCena, PrDbaz, StaEd, BrojStavkiSale, _
                                    Sifra_div88, wVreme)
                            End If

                            If bStatusKYP Then
                                PrDbaz.Vreme_Dok = wVreme
                                PrDbaz.Sifra_Div = Sifra_div88
                                PrDbaz.Stavki = StaEd
                                ' Totals are computed after Stavki is set and before Zacuvaj,
                                ' because Toc200 is read after saving for the per-type sums.
                                PrDbaz.NajdiSmestiZbirovi(bDanDokCena, bDanMagCena, "")
                            End If

                            If bStatusKYP Then
                                ' Only a successful save adds to PrevZapisi and to the type total.
                                ' A failed save shows no message here.
                                If PrDbaz.Zacuvaj(Ex) Then
                                    Status.PrevZapisi += 1

                                    ' The totals use literal codes, so with ScanSamoNar "D"
                                    ' incoming 81 and 82 are orders and add nothing here.
                                    If SifDokNar = "81" Then
                                        BrDok81 += PrDbaz.Toc200
                                    ElseIf SifDokNar = "82" Then
                                        BrDok82 += PrDbaz.Toc200
                                    ElseIf SifDokNar = "83" Then
                                        BrDok83 += PrDbaz.Toc200
                                    ElseIf SifDokNar = "84" Then
                                        BrDok84 += PrDbaz.Toc200
                                    ElseIf SifDokNar = "85" Then
                                        BrDok85 += PrDbaz.Toc200
                                    ElseIf SifDokNar = "86" Then
                                        BrDok86 += PrDbaz.Toc200
                                    ElseIf SifDokNar = "87" Then
                                        BrDok87 += PrDbaz.Toc200
                                    End If
                                End If
                            End If
                        Else
                            ' The order object gets only header fields; its prices and totals come
                            ' from NajdiStavNar and NajdiSmestiZbirovi below.
                            With PrNardok
                                .Odnovo()
                                .ForsNov = True
                                .Sifra_oe = JBNpreduzece
                                .Sifra_Nar = SifDokNar
                                .Broj_Nar = JBNdanochenBroj
                                .Sifra_Kup = KupFr
                                .Sifra_Obj = SifObj

                                .Datum_dok = Convert.ToDateTime(rs1.Fields("datum_Dok").Value)
                                .Rok = Konv.ObjVoInt(rs1.Fields("rok").Value)
                                .Sifra_Pat = KupVr
                                .DanDokCena = bDanDokCena
                                .DanMagCena = bDanMagCena
                            End With

                            If bStatusKYP Then
                                ' Orders have no redirection, so their items are always read under
                                ' the header's own unit.
                                bStatusKYP = NajdiStavNar(JBNpreduzece, SifDokNar, JBNdanochenBroj, _
                                  bDanDokCena, bDanMagCena, PrNardok, StaEdNar, BrojStavkiSale)
                            End If

                            If bStatusKYP Then
                                PrNardok.Stavki = StaEdNar
                                PrNardok.NajdiSmestiZbirovi(bDanDokCena, bDanMagCena, "")
                            End If

                            If bStatusKYP Then
                                If PrNardok.Zacuvaj(Ex) Then
                                    OstvNarac += 1
                                End If
                            End If
                        End If
                    End If

                    ' MoveNext runs for every row, accepted or not, so one bad header does not
                    ' stop the rest.
                    Call rs1.MoveNext()
                    Application.DoEvents()

                End While
            Else
                lblPrevzemam.Text = "Ne uspeav da ja otvoram tabelata " & Status.IzvTabela
            End If

        Catch exc As Exception
            ' The message carries the error text, the saved count, the record position and the
            ' document number so the failing row can be located. Rows after it are not processed,
            ' and Uspeh becomes False.
            Dim pS As String
            pS = exc.Message & ":" & Status.PrevZapisi.ToString() & ":" & _
              rs1.AbsolutePosition & ":" & _
              Convert.ToString(rs1.Fields("Broj").Value)

            MessageBox.Show(pS)
            Status.Uspeh = False

        Finally
            rs1 = Nothing
            cmd1 = Nothing
            rs2 = Nothing
            cmd2 = Nothing
        End Try

        Dim CasKraj As DateTime = Now
        Status.Vreme = CasKraj.Subtract(CasStart)

        ' Only types with a nonzero sum get a row. The row added after them, with an empty type,
        ' always shows the grand total.
        If BrDok81 <> 0 Then
            DodajVo1Status("81", BrDok81)
        End If
        If BrDok82 <> 0 Then
            DodajVo1Status("82", BrDok82)
        End If
        If BrDok83 <> 0 Then
            DodajVo1Status("83", BrDok83)
        End If
        If BrDok84 <> 0 Then
            DodajVo1Status("84", BrDok84)
        End If
        If BrDok85 <> 0 Then
            DodajVo1Status("85", BrDok85)
        End If
        If BrDok86 <> 0 Then
            DodajVo1Status("86", BrDok86)
        End If
        If BrDok87 <> 0 Then
            DodajVo1Status("87", BrDok87)
        End If

        DodajVo1Status("", BrDok81 + BrDok82 + BrDok83 + BrDok84 + BrDok85 + BrDok86 + BrDok87)
        ' Orders get their own row in the same seven-column layout, with the count in the
        ' imported-records column.
        If OstvNarac > 0 Then
            Dim d As Integer = 1
            Dim Lsi As New ListViewItem(d.ToString())
            lvwStatus.Items.Add(Lsi)
            With Lsi
                .SubItems.Add(Status.IzvTabela)
                .SubItems.Add("naracki/odjavi")
                .SubItems.Add("")
                .SubItems.Add("")
                .SubItems.Add(OstvNarac.ToString())
                .SubItems.Add("")
            End With
        End If

        Return Status

    End Function

    ''' <summary>
    ''' Reads the items of one document from the source table and turns each row into a Stavr. For
    ''' each item it looks up the article and its tariff for the tax percentage and computes prices
    ''' through DajCeni. It stops at the first unknown article or tariff and returns False, and the
    ''' caller then drops the document. wSifra_Div gets the first article's division when divisions
    ''' are on. wVreme holds the Vreme of the last item read.
    ''' </summary>
    Private Function NajdiStavr(ByVal Sifra_oe As String, ByVal Sifra_dok As String, _
        ByVal Broj_dok As String, ByVal Imadodatna As String, ByVal wDanDokCena As String, ByVal wDanMagCena As String, ByVal MojDokr As BazaDokr, _
        ByRef Stavkite() As Stavr, ByVal wOrigBroj As String, ByRef wSifra_Div As String, ByRef wVreme As String) As Boolean

        Dim Rez As Boolean = True
        Dim cmd1 As New ADODB.Command
        Dim Ex As Greski
        Dim Cena As Decimal
        Dim UcesVr As Decimal
        Dim iPrArt As Integer = -1
        Dim MojArt As New BazaArtikl
        Dim MojTar As New BazaTarifi
        Dim POsnTar As Decimal
        Dim Ceni As Ceni
        Dim rs1 As New ADODB.Recordset

        ' Rez is overwritten by OtvoriSta with whether the item query opened.
        OtvoriSta("primidok", Rez, cmd1, rs1, Sifra_oe, Sifra_dok, Broj_dok, Imadodatna)
        wSifra_Div = ""
        ' ReDim to -1 gives an empty array, so a document with no item rows returns True with zero
        ' items.
        ReDim Stavkite(-1)

        If Rez Then
            If rs1.RecordCount > 0 Then
                rs1.MoveFirst()
            End If

            Dim wSifra_art As String

            While (Not rs1.EOF)
                wSifra_art = rs1.Fields("Sifra_art").Value.ToString()


                If Not MojArt.Podigni(wSifra_art, PodigniOpcii.Postoecki, Ex) Then
                    MsgBox(KaziDok(MojDokr.Sifra_oe, MojDokr.Sifra_dok, MojDokr.Broj_dok) & " " & _
                      resTek.GetStrRob("nepostoi") & " " & _
                      resTek.GetStrRob("m-sifart") & " " & wSifra_art)
                    Rez = False
                    Exit While
                End If

                ' Only the first article sets the division; later articles do not change it.
                If bDaliDivizii = "D" AndAlso wSifra_Div = "" Then
                    wSifra_Div = MojArt.Sifra_div
                End If

                Dim sTarifa As String
                sTarifa = MojArt.Sifra_Tar

                If Not MojTar.Podigni(sTarifa, PodigniOpcii.Postoecki, Ex) Then
                    MsgBox(KaziDok(MojDokr.Sifra_oe, MojDokr.Sifra_dok, MojDokr.Broj_dok) & " " & _
                      resTek.GetStrRob("nepostoi") & " " & _
                      resTek.GetStrRob("m-SifTar") & " " & sTarifa & " za artikl " & wSifra_art)
                    Rez = False
                    Exit While
                End If

                ' ProcOsn of the tariff is the tax percentage used by DajCeni and stored with the
                ' item.
                POsnTar = MojTar.ProcOsn

                If Not IsDBNull(rs1.Fields("Cena").Value) Then
                    Cena = Convert.ToDecimal(rs1.Fields("Cena").Value)
                Else
                    Cena = 0
                End If

                UcesVr = 0
                Dim Rabat As Decimal

                Rabat = Konv.ObjVoDec(rs1.Fields("Rabat").Value)

                ' Vreme may be missing from the table. The exception is swallowed, and the time
                ' stays empty for this item.
                wVreme = ""
                Try
                    wVreme = Konv.ObjVoStr(rs1.Fields("Vreme").Value).Trim()
                Catch EX2 As Exception

                End Try

                Dim vbrdok As String

                ' Serial number range. With Poc_Br "100" and Kr_Br "150" this becomes OznSerBrStav
                ' & "100-150". An empty Poc_Br leaves it empty.
                vbrdok = Konv.ObjVoStr(rs1.Fields("Poc_Br").Value).Trim()

                If vbrdok <> "" Then
                    vbrdok = BazaDokr.OznSerBrStav & vbrdok
                    vbrdok += "-" & Konv.ObjVoStr(rs1.Fields("Kr_Br").Value).Trim
                End If

                Dim KasDDV As Decimal = 0

                ' The arguments map onto DajCeni's parameters as follows: UcesVr (always 0) is
                ' PCena, Rabat is Uces, and KasDDV (always 0) is IDanok.
                Ceni = DajCeni(MojDokr.VlIzl, Imadodatna, wDanDokCena, wDanMagCena, Cena, UcesVr, Rabat, POsnTar, KasDDV)

                ' ReDim Preserve grows the array by one per item. STRBr numbers the items from 1.
                iPrArt += 1
                ReDim Preserve Stavkite(iPrArt)
                With Stavkite(iPrArt)
                    .STRBr = iPrArt + 1
                    .STVlIzl = MojDokr.VlIzl
                    .STSifra_Art = wSifra_art
                    .STPTar = sTarifa
                    .STPOsn = POsnTar
                    .STPOsnPren = POsnTar
                    .STDobav = ""
                    ' Quantity is stored as an absolute value, so a scanned -5 becomes 5.
                    .STKolic = Math.Abs(Convert.ToDecimal(rs1.Fields("kolic").Value))
                    .STDokCena = Ceni.DokCena
                    .STMagCena = Ceni.MagCena
                    .STNabCena = Ceni.NabCena
                    .STUces = Rabat
                    .STDanDokCena = wDanDokCena
                    .STDanMagCena = wDanMagCena
                    .STCenaIznos = "N"
                    .STKod_Danok = "D"
                    .STTros = ""
                    .STImeMat = ""
                    .STEdMera = ""
                    .STKontrSer = vbrdok
                End With

                rs1.MoveNext()
            End While
        End If

        If rs1.State = ADODB.ObjectStateEnum.adStateOpen Then
            rs1.Close()
        End If
        cmd1 = Nothing
        rs1 = Nothing

        Return Rez
    End Function

    ''' <summary>
    ''' Order counterpart of NajdiStavr. It reads the same source table and makes the same article
    ''' and tariff checks. Prices come straight from Cena, no division or time is collected, and an
    ''' empty Imadodatna is passed to OtvoriSta. Returns False at the first unknown article or
    ''' tariff.
    ''' </summary>
    Private Function NajdiStavNar(ByVal Sifra_oe As String, _
     ByVal Sifra_Nar As String, ByVal Broj_Nar As String, ByVal wDanDokCena As String, ByVal wDanMagCena As String, ByVal MojNar As BazaNaracki, _
     ByRef Stavkite() As StaNaracki, ByVal wOrigBroj As String) As Boolean

        Dim Rez As Boolean = True
        Dim cmd1 As New ADODB.Command
        Dim Ex As Greski
        Dim Cena As Decimal
        Dim UcesVr As Decimal
        Dim iPrArt As Integer = -1
        Dim MojArt As New BazaArtikl
        Dim MojTar As New BazaTarifi
        Dim POsnTar As Decimal
        Dim Ceni As Ceni
        Dim rs1 As New ADODB.Recordset

        OtvoriSta("primidok", Rez, cmd1, rs1, Sifra_oe, Sifra_Nar, Broj_Nar, "")
        ReDim Stavkite(-1)

        If Rez Then
            If rs1.RecordCount > 0 Then
                rs1.MoveFirst()
            End If

            Dim wSifra_art As String

            While (Not rs1.EOF)
                wSifra_art = rs1.Fields("Sifra_art").Value.ToString()

                If Not MojArt.Podigni(wSifra_art, PodigniOpcii.Postoecki, Ex) Then
                    MsgBox(KaziDok(MojNar.Sifra_oe, MojNar.Sifra_Nar, MojNar.Broj_Nar) & " " & _
                      resTek.GetStrRob("nepostoi") & " " & _
                      resTek.GetStrRob("m-sifart") & " " & wSifra_art)
                    Rez = False
                    Exit While
                End If

                Dim sTarifa As String
                sTarifa = MojArt.Sifra_Tar

                If Not MojTar.Podigni(sTarifa, PodigniOpcii.Postoecki, Ex) Then
                    MsgBox(KaziDok(MojNar.Sifra_oe, MojNar.Sifra_Nar, MojNar.Broj_Nar) & " " & _
                      resTek.GetStrRob("nepostoi") & " " & _
                      resTek.GetStrRob("m-SifTar") & " " & sTarifa & " za artikl " & wSifra_art)
                    Rez = False
                    Exit While
                End If

                POsnTar = MojTar.ProcOsn

                If Not IsDBNull(rs1.Fields("Cena").Value) Then
                    Cena = Convert.ToDecimal(rs1.Fields("Cena").Value)
                Else
                    Cena = 0
                End If

                UcesVr = 0
                Dim Rabat As Decimal = Konv.ObjVoDec(rs1.Fields("Rabat").Value)

                Dim vbrdok As String

                vbrdok = Konv.ObjVoStr(rs1.Fields("Poc_Br").Value).Trim()

                If vbrdok <> "" Then
                    vbrdok = BazaDokr.OznSerBrStav & vbrdok
                    vbrdok += "-" & Konv.ObjVoStr(rs1.Fields("Kr_Br").Value).Trim
                End If

                ' Orders bypass DajCeni and use Cena as it is: Cena 50 gives a document price and
                ' a warehouse price of 50.
                Ceni.DokCena = Cena
                Ceni.MagCena = Cena

                iPrArt += 1
                ReDim Preserve Stavkite(iPrArt)
                With Stavkite(iPrArt)
                    .STRBr = iPrArt + 1
                    .STSifra_Art = wSifra_art
                    .STPTar = sTarifa
                    .STPOsn = POsnTar
                    .STPOsnPren = POsnTar
                    .STKolic = Math.Abs(Convert.ToDecimal(rs1.Fields("kolic").Value))
                    .STDokCena = Ceni.DokCena
                    .STMagCena = Ceni.MagCena
                    .STUces = Rabat
                    .STDanDokCena = wDanDokCena
                    .STDanMagCena = wDanMagCena
                    .STCenaIznos = "N"
                    .STKontrSer = vbrdok
                    .STImeMat = ""
                    .STEdMera = ""
                    .STCenaIznos = ""
                End With

                rs1.MoveNext()
            End While
        End If

        cmd1 = Nothing
        rs1 = Nothing

        Return Rez
    End Function

    ''' <summary>
    ''' Existence check: loads the article with Postoecki and returns whether it was found. The
    ''' error details in Ex are discarded. The following helpers do the same for their own tables.
    ''' </summary>
    Private Function ImaSifraArt(ByVal wSifra_art As String) As Boolean
        Dim MojArt As New BazaArtikl
        Dim Ex As Greski
        Return MojArt.Podigni(wSifra_art, PodigniOpcii.Postoecki, Ex)
    End Function

    Private Function ImaSifraTar(ByVal wSifra_tar As String) As Boolean
        Dim MojTar As New BazaTarifi
        Dim Ex As Greski
        Return MojTar.Podigni(wSifra_tar, PodigniOpcii.Postoecki, Ex)
    End Function

    ''' <summary>
    ''' Tax base percentage of a tariff, or 0 when the tariff is not found.
    ''' </summary>
    Private Function TarPosn(ByVal wSifra_tar As String) As Decimal
        Dim MojTar As New BazaTarifi
        Dim Ex As Greski
        If MojTar.Podigni(wSifra_tar, PodigniOpcii.Postoecki, Ex) Then
            Return MojTar.ProcOsn
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Used in DajOrdItems to reject documents whose customer code is unknown.
    ''' </summary>
    Private Function ImaKomint(ByVal wKom As String) As Boolean
        Dim MojKom As New BazaKomint
        Dim Ex As Greski
        Return MojKom.Podigni(wKom, PodigniOpcii.Postoecki, Ex)
    End Function

    ''' <summary>
    ''' Used for both the booking unit and the receiving unit of redirected documents.
    ''' </summary>
    Private Function ImaOrg(ByVal wOrg As String) As Boolean
        Dim MojOrg As New BazaOrgEd
        Dim Ex As Greski
        Return MojOrg.Podigni(wOrg, PodigniOpcii.Postoecki, Ex)
    End Function

    Private Function ImaDok(ByVal wDok As String) As Boolean
        Dim MojOrg As New BazaTipDok
        Dim Ex As Greski
        Return MojOrg.Podigni(wDok, PodigniOpcii.Postoecki, Ex)
    End Function

    Private Function ImaAnalKonto(ByVal wAnalKto As String) As Boolean
        Dim MojOrg As New BazaAnal
        Dim Ex As Greski
        Return MojOrg.Podigni(wAnalKto, PodigniOpcii.Postoecki, Ex)
    End Function

    ''' <summary>
    ''' Checks the patnik code, which DajOrdItems fills with the booking org unit code.
    ''' </summary>
    Private Function ImaPatnik(ByVal wPatnik As String) As Boolean
        Dim MojOrg As New BazaPatnici
        Dim Ex As Greski
        Return MojOrg.Podigni(wPatnik, PodigniOpcii.Postoecki, Ex)
    End Function

    ''' <summary>
    ''' Message prefix for one document: ("5", "81", "123") gives "Dok:5-81/123".
    ''' </summary>
    Private Function KaziDok(ByVal wOe As String, _
                        ByVal wDok As String, _
                        ByVal wBroj As String) As String
        Return "Dok:" & wOe & "-" & wDok & "/" & wBroj
    End Function

    Private Sub cmdIzlez_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdIzlez.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Assigns a ledger number of 1000 plus the day of the year of the document date, and creates
    ''' that ledger when it does not exist. Example: 1 February is day 32, which gives 1032. A new
    ''' ledger is saved with Sts_kniz "N" and the document's date. Returns True when the ledger was
    ''' found or saved; otherwise Broj_Nal is left unchanged and the result is False.
    ''' </summary>
    Private Function SrediNalog(ByVal bFindok As BazaFinDok) As Boolean
        Dim NalogInt As Integer = 1000 + bFindok.Datum_Dok.DayOfYear
        Dim Ex As Greski
        Dim BdN As New BazaNalozi
        Dim Vrati As Boolean = False

        With bFindok
            If BdN.Podigni(.Sifra_Nal, NalogInt, PodigniOpcii.Postoecki, Ex) Then
                .Broj_Nal = NalogInt
                Vrati = True
            Else
                BdN.Odnovo()
                BdN.Sifra_Nal = .Sifra_Nal
                BdN.Broj_Nal = NalogInt
                BdN.Sts_kniz = "N"
                BdN.Datum_Nal = bFindok.Datum_Dok

                If BdN.Zacuvaj(Ex) Then
                    .Broj_Nal = NalogInt
                    Vrati = True
                End If
            End If
        End With

        Return Vrati
    End Function

    ''' <summary>
    ''' Computes the document, warehouse and purchase prices of one item. For normal items (ImaDod "
    ''' ") with VlIzl "V", the purchase price removes the discount and, when document prices include
    ''' tax, also the tax. Example: Cena 118, Uces 10, POsn 18 gives 118 × 0.9 / 1.18 = 90; without
    ''' tax it is 118 × 0.9 = 106.2. Other VlIzl values copy Cena to both prices with a purchase
    ''' price of 0. Any ImaDod other than " " or "D" returns all zeros.
    ''' </summary>
    Private Function DajCeni(ByVal VlIzl As String, _
      ByVal ImaDod As String, ByVal wDanDokCena As String, ByVal wDanMagCena As String, _
      ByVal Cena As Decimal, ByVal PCena As Decimal, ByVal Uces As Decimal, _
      ByVal POsn As Decimal, ByVal IDanok As Decimal) As Ceni
        Dim rez As New Ceni

        If ImaDod = " " Then
            If VlIzl = "V" Then
                rez.DokCena = Cena
                ' The warehouse price comes from PCena, which NajdiStavr passes as 0.
                rez.MagCena = PCena

                If wDanDokCena = "D" Then
                    rez.NabCena = Cena * (1 - (Uces / 100)) / (1 + (POsn / 100))
                Else
                    rez.NabCena = Cena * (1 - (Uces / 100))
                End If
            Else
                rez.DokCena = Cena
                rez.MagCena = Cena
                rez.NabCena = 0
            End If
        Else
            If ImaDod = "D" Then
                rez.DokCena = Cena
                rez.MagCena = Cena
                ' The purchase price is derived from IDanok with the tax removed. NajdiStavr
                ' passes 0, which gives 0.
                rez.NabCena = IDanok / (1 + (POsn / 100))
            End If


        End If
        Return rez
    End Function

    ''' <summary>
    ''' Imports activities from the primiakt table as BazaAkcija objects. A row needs a customer, an
    ''' activity code, a date and an org unit, and its date is combined with the time from Vreme. An
    ''' activity that already exists with the same unit, customer, date-time and code is skipped
    ''' with a message; the others are saved and counted in PrevZapisi.
    ''' </summary>
    Private Function DajAktivnosti() As UvozRezult
        Dim rs1 As New ADODB.Recordset
        Dim cmd1 As New ADODB.Command
        Dim Uslov As Boolean
        Dim SifraAkc As String
        Dim SifKup As String
        Dim DatVr As DateTime
        Dim SifPrOe As String
        Dim CasStart As DateTime = Now
        Dim PrAct As New BazaAkcija
        Dim ExGr As Greski

        Dim Status As UvozRezult
        ' Opens primiakt with SELECT * and sets the current-table bar; on failure the Else branch
        ' reports it.
        PostaviParametri("primiakt", Status, cmd1, rs1)

        Try
            If Status.Uspeh Then
                lblPrevzemam.Text = "Prevzemam Tabela " & Status.IzvTabela & _
                 " so " & rs1.RecordCount.ToString() & " dokumenti."
                If rs1.RecordCount > 0 Then
                    Call rs1.MoveFirst()
                End If

                Dim Minuti As Integer
                Dim CasV As String

                While (Not rs1.EOF)
                    stsTekTabela.Value = rs1.AbsolutePosition
                    lblRecNo.Text = rs1.AbsolutePosition.ToString()

                    Uslov = True
                    If IsDBNull(rs1.Fields("Sifra_Kup").Value) OrElse _
                      IsDBNull(rs1.Fields("SifAkc").Value) OrElse _
                      IsDBNull(rs1.Fields("Datum").Value) OrElse _
                      IsDBNull(rs1.Fields("Sifra_OE").Value) Then

                        Uslov = False
                    Else
                        SifPrOe = Convert.ToString(rs1.Fields("Sifra_OE").Value)
                        SifKup = Convert.ToString(rs1.Fields("Sifra_Kup").Value)
                        SifraAkc = Convert.ToString(rs1.Fields("SifAkc").Value)
                        DatVr = Convert.ToDateTime(rs1.Fields("Datum").Value)

                        CasV = Konv.ObjVoStr(rs1.Fields("Vreme").Value).Trim()
                        Minuti = 0

                        ' Vreme is read as HH:MM: "08:30" gives 8 × 60 + 30 = 510 minutes added to
                        ' the date. A value of two to four characters adds only the hours.
                        ' Non-digit characters make Convert raise, which ends the loop through the
                        ' Catch.
                        If CasV.Length >= 2 Then
                            Minuti = Convert.ToInt32(CasV.Substring(0, 2)) * 60
                        End If

                        If CasV.Length >= 5 Then
                            Minuti += Convert.ToInt32(CasV.Substring(3, 2))
                        End If

                        DatVr = DatVr.AddMinutes(Minuti)
                    End If

                    If Uslov Then
                        ' Existence lookup with ForsNov off. A found activity or a lookup
                        ' exception rejects the row; ExGr is cleared first so an earlier flag is
                        ' not carried over.
                        PrAct.ForsNov = False
                        ExGr.ImaException = False
                        If PrAct.Podigni(SifPrOe, SifKup, DatVr, SifraAkc, PodigniOpcii.Postoecki, ExGr) Then
                            MsgBox("Akt. " & SifraAkc & " za " & SifKup & " na " & DatVr.ToString() & " veke postoi i nema da bide prevzemena")
                            Uslov = False
                        End If
                        If ExGr.ImaException Then
                            MsgBox("Akt. " & SifraAkc & " za " & SifKup & " na " & DatVr.ToString() & " nema da bide prevzemen")
                            Uslov = False
                        End If
                        PrAct.ForsNov = True
                    End If

                    ' Object codes below 1 are stored as empty, as in DajOrdItems.
                    Dim SifObjekt As String
                    SifObjekt = Konv.ObjVoStr(rs1.Fields("Sifra_Obj").Value)
                    If Konv.TxtVoInt(SifObjekt) < 1 Then SifObjekt = ""

                    If Uslov Then
                        With PrAct
                            ' Odnovo clears the object the lookup loaded before the new values are
                            ' set.
                            .Odnovo()
                            .ForsNov = True
                            .Sifra_OE = SifPrOe
                            .Sifra_Kup = SifKup
                            .Aktivnost = SifraAkc
                            .DatumVreme = DatVr
                            .Sifra_Obj = SifObjekt
                            .SoBarKod = Konv.ObjVoStr(rs1.Fields("SoBarKod").Value)
                        End With
                    End If

                    If Uslov Then
                        If PrAct.Zacuvaj(ExGr) Then
                            Status.PrevZapisi += 1
                        End If
                    End If


                    Call rs1.MoveNext()
                    Application.DoEvents()

                End While
            Else
                lblPrevzemam.Text = "Ne uspeav da ja otvoram tabelata " & Status.IzvTabela
            End If

        Catch exc As Exception
            Dim pS As String
            pS = exc.Message & ":" & Status.PrevZapisi.ToString() & ":" & _
              rs1.AbsolutePosition & ":" & _
              Convert.ToString(rs1.Fields("Broj_dok").Value)

            MessageBox.Show(pS)
            Status.Uspeh = False

        Finally
            rs1 = Nothing
            cmd1 = Nothing
        End Try

        Dim CasKraj As DateTime = Now
        Status.Vreme = CasKraj.Subtract(CasStart)

        Return Status
    End Function

    ''' <summary>
    ''' Imports expense rows from primitro. Each valid row becomes a separate BazaTrosPatn for its
    ''' org unit, with one item holding the description, amount, start and end km, and date. A row
    ''' needs a date and an org unit. No existence check is made here, so each valid row is passed
    ''' to Zacuvaj, and PrevZapisi counts the successful saves.
    ''' </summary>
    Private Function DajTrosoci() As UvozRezult
        Dim rs1 As New ADODB.Recordset
        Dim cmd1 As New ADODB.Command
        Dim cmd2 As New ADODB.Command
        Dim Uslov As Boolean
        Dim SifPrOe As String
        Dim CasStart As DateTime = Now
        Dim PrTpr As New BazaTrosPatn
        Dim ExGr As Greski

        Dim vStavki() As BazaTrosPatn.StTrosPatn
        Dim Status As UvozRezult
        ' Opens primitro and prepares the progress bar; Status.Uspeh tells whether the loop runs.
        PostaviParametri("primitro", Status, cmd1, rs1)

        Try
            If Status.Uspeh Then
                lblPrevzemam.Text = "Prevzemam Tabela " & Status.IzvTabela & _
                 " so " & rs1.RecordCount.ToString() & " dokumenti."
                If rs1.RecordCount > 0 Then
                    Call rs1.MoveFirst()
                End If

                While (Not rs1.EOF)
                    stsTekTabela.Value = rs1.AbsolutePosition
                    lblRecNo.Text = rs1.AbsolutePosition.ToString()

                    Uslov = True
                    If IsDBNull(rs1.Fields("Datum_Dok").Value) OrElse _
                      IsDBNull(rs1.Fields("Sifra_OE").Value) Then

                        Uslov = False
                    Else
                        SifPrOe = Convert.ToString(rs1.Fields("Sifra_OE").Value)
                        PrTpr.ForsNov = True
                    End If

                    If Uslov Then
                        ' A fresh one-element array is made for each row, so items never
                        ' accumulate across rows.
                        ReDim vStavki(0)
                        vStavki(0).Opis = Konv.ObjVoStr(rs1.Fields("Opis").Value)
                        vStavki(0).Iznos = Konv.ObjVoDec(rs1.Fields("Iznos").Value)
                        vStavki(0).PocKM = Konv.ObjVoStr(rs1.Fields("Poc_Km").Value)
                        vStavki(0).KrKM = Konv.ObjVoStr(rs1.Fields("Kr_Km").Value)
                        vStavki(0).Datum_Dok = Konv.ObjVoDate(rs1.Fields("Datum_Dok").Value)
                        With PrTpr
                            ' Odnovo is called before the fields are set, so each row is saved as
                            ' its own expense record.
                            .Odnovo()
                            .ForsNov = True
                            .Sifra_Oe = SifPrOe
                            .StavkiTros = vStavki
                        End With
                    End If

                    If Uslov Then
                        If PrTpr.Zacuvaj(ExGr) Then
                            Status.PrevZapisi += 1
                        End If
                    End If


                    Call rs1.MoveNext()
                    Application.DoEvents()

                End While
            Else
                lblPrevzemam.Text = "Ne uspeav da ja otvoram tabelata " & Status.IzvTabela
            End If

        Catch exc As Exception
            Dim pS As String
            pS = exc.Message & ":" & Status.PrevZapisi.ToString() & ":" & _
              rs1.AbsolutePosition & ":" & _
              Convert.ToString(rs1.Fields("Broj_dok").Value)

            MessageBox.Show(pS)
            Status.Uspeh = False

        Finally
            rs1 = Nothing
            cmd1 = Nothing
        End Try

        Dim CasKraj As DateTime = Now
        Status.Vreme = CasKraj.Subtract(CasStart)

        Return Status
    End Function

    ''' <summary>
    ''' Updates existing customers from primikom, or a customer's object when Sifra_Obj is 1 or
    ''' more. The record must first be found with Postoecki, so nothing new is created. A found
    ''' record gets its address, contact, classification and point-of-sale fields overwritten and is
    ''' saved; PrevZapisi counts the saves.
    ''' </summary>
    Private Function AzurKomint() As UvozRezult
        Dim rs1 As New ADODB.Recordset
        Dim cmd1 As New ADODB.Command
        Dim cmd2 As New ADODB.Command
        Dim Uslov As Boolean
        Dim SifraKup As String
        Dim CasStart As DateTime = Now
        Dim PrKmt As New BazaKomint
        Dim PrKObj As New BazaKObj
        Dim ExGr As Greski
        Dim SifObjekt As Integer

        Dim Status As UvozRezult
        ' Opens primikom with all columns; the field names read below must exist in it.
        PostaviParametri("primikom", Status, cmd1, rs1)

        Try
            If Status.Uspeh Then
                lblPrevzemam.Text = "Azuriram od Tabela " & Status.IzvTabela & _
                 " so " & rs1.RecordCount.ToString() & " dokumenti."
                If rs1.RecordCount > 0 Then
                    Call rs1.MoveFirst()
                End If

                While (Not rs1.EOF)
                    stsTekTabela.Value = rs1.AbsolutePosition
                    lblRecNo.Text = rs1.AbsolutePosition.ToString()

                    Uslov = True
                    If IsDBNull(rs1.Fields("Sifra_Kup").Value) Then

                        Uslov = False
                    Else
                        SifraKup = Convert.ToString(rs1.Fields("Sifra_Kup").Value)

                        SifObjekt = Konv.ObjVoInt(rs1.Fields("Sifra_Obj").Value)

                        ' Cleared per row so an exception flag from an earlier customer does not
                        ' block this one.
                        ExGr.ImaException = False

                        ' A value below 1 selects the customer record itself; otherwise the
                        ' customer object with that number is updated.
                        If SifObjekt < 1 Then
                            If Not PrKmt.Podigni(SifraKup, PodigniOpcii.Postoecki, ExGr) Then
                                MsgBox("Ne moze da se podigne kup. " & SifraKup & " i za nego pod. nema da se promenat")
                                Uslov = False
                            End If
                            If ExGr.ImaException Then
                                MsgBox("Ex.: Kupuvac " & SifraKup & " nema da se azurira")
                                Uslov = False
                            End If
                        Else
                            If Not PrKObj.Podigni(SifraKup, SifObjekt.ToString(), PodigniOpcii.Postoecki, ExGr) Then
                                MsgBox("Ne moze da se podigne obj " & SifObjekt.ToString() & " kup. " & SifraKup & " i za nego pod. nema da se promenat")
                                Uslov = False
                            End If
                            If ExGr.ImaException Then
                                MsgBox("Ex.: Kupuvac " & SifraKup & "/" & SifObjekt.ToString() & " nema da se azurira")
                                Uslov = False
                            End If
                        End If
                    End If


                    If Uslov Then
                        ' The same branch condition as in the lookup, so the object that was
                        ' loaded is the one updated.
                        If SifObjekt < 1 Then
                            With PrKmt
                                .Adresa = Konv.ObjVoStr(rs1.Fields("Adresa").Value)
                                .Telefon = Konv.ObjVoStr(rs1.Fields("Telefon").Value)
                                .SMesto = Konv.ObjVoStr(rs1.Fields("SMesto").Value)
                                .Posta = Konv.ObjVoStr(rs1.Fields("Posta").Value)
                                .Aktiven = Konv.ObjVoStr(rs1.Fields("Aktiven").Value)
                                .TipKup = Konv.ObjVoStr(rs1.Fields("TipKup").Value)
                                .Sifra_grad = Konv.ObjVoStr(rs1.Fields("Sifra_Grad").Value)
                                .KDrugo1 = Konv.ObjVoStr(rs1.Fields("KDrugo1").Value)
                                .KDrugo2 = Konv.ObjVoStr(rs1.Fields("KDrugo2").Value)
                                .KDrugo3 = Konv.ObjVoStr(rs1.Fields("KDrugo3").Value)

                                .BrAktProdM = Konv.ObjVoInt(rs1.Fields("BrAktProdM").Value)
                                .BrProdM = Konv.ObjVoInt(rs1.Fields("BrProdMest").Value)
                                ' DirDistr and ZemaOd are written only to customers, not to
                                ' customer objects.
                                .DirDistr = Konv.ObjVoStr(rs1.Fields("DirDistr").Value)
                                .ZemaOd = Konv.ObjVoStr(rs1.Fields("ZemaOd").Value)
                            End With

                            If PrKmt.Zacuvaj(ExGr) Then
                                Status.PrevZapisi += 1
                            End If
                        Else
                            With PrKObj
                                .Adresa = Konv.ObjVoStr(rs1.Fields("Adresa").Value)
                                .Telefon = Konv.ObjVoStr(rs1.Fields("Telefon").Value)
                                .SMesto = Konv.ObjVoStr(rs1.Fields("SMesto").Value)
                                .Posta = Konv.ObjVoStr(rs1.Fields("Posta").Value)
                                .Aktiven = Konv.ObjVoStr(rs1.Fields("Aktiven").Value)
                                .TipKup = Konv.ObjVoStr(rs1.Fields("TipKup").Value)
                                .Sifra_grad = Konv.ObjVoStr(rs1.Fields("Sifra_Grad").Value)
                                ' On objects, the KDrugo source fields go into the Sifra_KD
                                ' fields.
                                .Sifra_KD1 = Konv.ObjVoStr(rs1.Fields("KDrugo1").Value)
                                .Sifra_KD2 = Konv.ObjVoStr(rs1.Fields("KDrugo2").Value)
                                .Sifra_KD3 = Konv.ObjVoStr(rs1.Fields("KDrugo3").Value)

                                .BrAktProdM = Konv.ObjVoInt(rs1.Fields("BrAktProdM").Value)
                                .BrProdM = Konv.ObjVoInt(rs1.Fields("BrProdMest").Value)
                            End With

                            If PrKObj.Zacuvaj(ExGr) Then
                                Status.PrevZapisi += 1
                            End If
                        End If
                    End If


                    Call rs1.MoveNext()
                    Application.DoEvents()

                End While
            Else
                lblPrevzemam.Text = "Ne uspeav da ja otvoram tabelata " & Status.IzvTabela
            End If

        Catch exc As Exception
            Dim pS As String
            pS = exc.Message & ":" & Status.PrevZapisi.ToString() & ":" & _
              rs1.AbsolutePosition & ":" & _
              Convert.ToString(rs1.Fields("Sifra_Kup").Value)

            MessageBox.Show(pS)
            Status.Uspeh = False

        Finally
            rs1 = Nothing
            cmd1 = Nothing
        End Try

        Dim CasKraj As DateTime = Now
        Status.Vreme = CasKraj.Subtract(CasStart)

        Return Status
    End Function

    ''' <summary>
    ''' Reads inventory count rows from primiinv into StavPop, then writes them through the
    ''' SP_ZacuvajInvPopis stored procedure on the main SQL connection cn. All rows go under one
    ''' count number: MAX(BrojInvP) + 1 for the org unit, dated today. The unit is the one from the
    ''' last valid row read. PrevZapisi counts the rows for which the procedure returns 0.
    ''' </summary>
    Private Function DajInventar() As UvozRezult
        Dim rs1 As New ADODB.Recordset
        Dim cmd1 As New ADODB.Command

        Dim Uslov As Boolean
        Dim SifraKup As String
        Dim SifPrOe As String
        Dim CasStart As DateTime = Now
        Dim PrInvP As New BazaAkcija

        Dim Kolic As Decimal
        Dim SifObjekt As String
        Dim SifMest As String
        Dim Status As UvozRezult
        Dim Por As Integer = -1
        Dim StavPop() As InvPopis

        ' Opens primiinv; the label reports items rather than documents because each row is one
        ' count line.
        PostaviParametri("primiinv", Status, cmd1, rs1)

        Try
            If Status.Uspeh Then
                lblPrevzemam.Text = "Prevzemam Tabela " & Status.IzvTabela & _
                 " so " & rs1.RecordCount.ToString() & " stavki."
                If rs1.RecordCount > 0 Then
                    Call rs1.MoveFirst()
                End If

                While (Not rs1.EOF)
                    stsTekTabela.Value = rs1.AbsolutePosition
                    lblRecNo.Text = rs1.AbsolutePosition.ToString()

                    Uslov = True
                    ' Rows without a customer or an org unit are left out of StavPop.
                    If IsDBNull(rs1.Fields("Sifra_Kup").Value) OrElse _
                      IsDBNull(rs1.Fields("Sifra_OE").Value) Then

                        Uslov = False
                    Else
                        SifPrOe = Convert.ToString(rs1.Fields("Sifra_OE").Value)
                        SifraKup = Convert.ToString(rs1.Fields("Sifra_Kup").Value)

                        SifObjekt = Konv.ObjVoStr(rs1.Fields("Sifra_Obj").Value)
                        If Konv.TxtVoInt(SifObjekt) < 1 Then SifObjekt = ""
                        SifMest = Konv.ObjVoStr(rs1.Fields("Frizid").Value)
                        ' Frizid codes below 1 become empty and are sent as NULL later.
                        If Konv.TxtVoInt(SifMest) < 1 Then SifMest = ""

                        Kolic = Konv.ObjVoDec(rs1.Fields("Kolic").Value)
                    End If

                    ' Rows are only collected here; nothing is written until the whole table has
                    ' been read.
                    If Uslov Then
                        Por += 1
                        ReDim Preserve StavPop(Por)
                        With StavPop(Por)
                            .Sifra_Kup = SifraKup
                            .Sifra_Mest = SifMest
                            .Sifra_Obj = SifObjekt
                            .Kolic = Kolic
                        End With
                    End If

                    Call rs1.MoveNext()
                    Application.DoEvents()

                End While
            Else
                lblPrevzemam.Text = "Ne uspeav da ja otvoram tabelata " & Status.IzvTabela
            End If

        Catch exc As Exception
            Dim pS As String
            pS = exc.Message & ":" & Status.PrevZapisi.ToString() & ":" & _
              rs1.AbsolutePosition & ":" & _
              Convert.ToString(rs1.Fields("Sifra_Kup").Value)

            MessageBox.Show(pS)
            Status.Uspeh = False

        Finally
            rs1 = Nothing
            cmd1 = Nothing
        End Try

        ' Runs only when at least one row was collected. Por is the last index, so Por + 1 rows
        ' are written.
        If Por > -1 Then
            Dim i As Integer
            Dim dlxlBrPot As Integer = 0
            Dim myConnRose As New SqlClient.SqlCommand
            Dim myCommand As SqlClient.SqlCommand
            Dim mystring As String
            Dim myDate As Date
            Dim wResult As Integer

            Dim SqlRd1 As SqlClient.SqlDataReader

            With myConnRose
                .Connection = cn
                .CommandType = CommandType.Text
                .CommandText = "SELECT MAX(BrojInvP) FROM InvPopis where sifra_oe = @sifra_oe"
                ' CLng requires SifPrOe to be numeric. Otherwise the conversion raises, and
                ' because this part is outside the Try, the exception goes up to cmdPocni_Click.
                .Parameters.Add(New SqlClient.SqlParameter("@sifra_oe", CLng(SifPrOe)))

                SqlRd1 = .ExecuteReader()
            End With

            ' MAX over no rows returns NULL and leaves dlxlBrPot at 0, which becomes 1 below. The
            ' first count for a unit is therefore number 1; with an existing maximum of 7, the
            ' next count is 8.
            If SqlRd1.Read Then
                If SqlRd1(0) IsNot DBNull.Value Then
                    dlxlBrPot = Convert.ToInt32(SqlRd1(0)) + 1
                End If
            End If

            SqlRd1.Close()

            If dlxlBrPot = 0 Then dlxlBrPot = 1

            myCommand = New SqlClient.SqlCommand
            mystring = "SP_ZacuvajInvPopis"

            ' One date for the whole count, taken once before the loop.
            myDate = DateTime.Today
            For i = 0 To Por
                With myCommand
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = mystring
                    .Connection = cn
                    ' Parameters are cleared for each row because the same command object is
                    ' reused.
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@sifra_oe", SifPrOe))
                    .Parameters.Add(New SqlClient.SqlParameter("@BrojInvP", dlxlBrPot))
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_InvP", myDate))
                    .Parameters.Add(New SqlClient.SqlParameter("@sifra_Kup", StavPop(i).Sifra_Kup))
                    ' Empty object and Frizid codes are sent as DBNull, so the procedure receives
                    ' NULL rather than an empty string.
                    If StavPop(i).Sifra_Obj = "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@sifra_obj", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@sifra_obj", StavPop(i).Sifra_Obj))
                    End If
                    If StavPop(i).Sifra_Mest = "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@sifra_mest", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@sifra_mest", StavPop(i).Sifra_Mest))
                    End If
                    .Parameters.Add(New SqlClient.SqlParameter("@popis", StavPop(i).Kolic))
                    ' Scale 4 passes up to four decimal places of the quantity.
                    .Parameters("@popis").Scale = 4

                    .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                    ' The procedure's RETURN value is read as an error code; 0 means the row was
                    ' saved.
                    .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                    .ExecuteNonQuery()

                    wResult = Convert.ToInt32(.Parameters("@Greska").Value())

                    If wResult = 0 Then
                        Status.PrevZapisi += 1
                    End If

                    ' DoEvents keeps the dialog responsive during the write loop.
                    Application.DoEvents()

                End With
            Next
        End If

        Dim CasKraj As DateTime = Now
        Status.Vreme = CasKraj.Subtract(CasStart)

        Return Status
    End Function

    ''' <summary>
    ''' Imports payments from primikas as financial documents of the type in SifDokAvansUpl. That
    ''' type's first account and ledger code are loaded first, and without an account nothing is
    ''' imported. Each row needs a date, an org unit and a customer. A payment already stored with
    ''' the same unit, type and number is skipped. A referenced material document supplies the
    ''' reference text and, depending on parameters, the division and the account.
    ''' </summary>
    Private Function DajUplati() As UvozRezult
        Dim rs1 As New ADODB.Recordset
        Dim cmd1 As New ADODB.Command
        Dim Uslov As Boolean
        Dim PrUpl As New BazaFinDok
        Dim CasStart As DateTime = Now
        Dim ExGr As Greski
        Dim Pok As Integer
        Dim Uplati As Uplati
        Dim SifDokAvansUpl As String
        Dim SifraNalog2 As String
        Dim KtoPol As String = ""
        Dim KtoUpl As String
        Dim BrojDokDok As String
        Dim DDvId As String = ""
        Dim SifDokNar As String
        Dim BtDok1 As New BazaTipDok
        Dim Ex As Greski
        Dim DokObraz As String = ""
        Dim Sifra_dok_mat As String = ""
        Dim KtoPom As String = ""
        Dim Status As UvozRezult
        Dim cmd2 As New SqlClient.SqlCommand

        ' cmd2 is prepared once and reused for the division lookup on each row.
        With cmd2
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_DajDivizijaOdDokr"
        End With

        SifDokAvansUpl = "380"
        ' KtoPol stays empty when this type is not found, which triggers the early return below.
        If BtDok1.Podigni(SifDokAvansUpl, PodigniOpcii.Postoecki, Ex) Then
            KtoPol = BazaTipDok.PrvoKonto(SifDokAvansUpl)
            SifraNalog2 = BtDok1.Sifra_Nal.ToString()
        End If

        PostaviParametri("primikas", Status, cmd1, rs1)

        ' This check comes after PostaviParametri, so the table has already been opened and the
        ' bar sized when the function returns early.
        If KtoPol = "" Then
            MsgBox("NE E DEF. KONTO ZA UPLATATA")
            Status.Uspeh = False
            Status.PrevZapisi = 0
            Return Status
        End If

        Try
            If Status.Uspeh Then
                Pok = rs1.RecordCount

                lblPrevzemam.Text = "Prevzemam Tabela " & Status.IzvTabela & _
                 " so " & Pok.ToString() & " dokumenti."
                If Pok > 0 Then
                    Call rs1.MoveFirst()
                End If

                While (Not rs1.EOF)
                    stsTekTabela.Value = rs1.AbsolutePosition
                    lblRecNo.Text = rs1.AbsolutePosition.ToString()

                    Uslov = True
                    If IsDBNull(rs1.Fields("Datum_Dok").Value) OrElse _
                      IsDBNull(rs1.Fields("Sifra_OE").Value) OrElse _
                      IsDBNull(rs1.Fields("Sifra_Kup").Value) Then

                        Uslov = False
                    Else
                        BrojDokDok = ""
                        DDvId = ""

                        Uplati.Sifra_OE = Convert.ToString(rs1.Fields("Sifra_OE").Value)
                        Uplati.Broj_Dok = Convert.ToString(rs1.Fields("Broj_Dok").Value)
                        Uplati.Sifra_Kup = Convert.ToString(rs1.Fields("Sifra_Kup").Value)
                        Uplati.Iznos = Konv.ObjVoDec(rs1.Fields("Iznos").Value)
                        Uplati.Datum = Konv.ObjVoDate(rs1.Fields("Datum_Dok").Value)
                        SifDokNar = Konv.ObjVoStr(rs1.Fields("SifDok_Mat").Value)
                        DokObraz = Konv.ObjVoStr(rs1.Fields("BrojDok_Ma").Value).Trim()

                        ' Reference text in the form unit-type/number, for example "5-81/123",
                        ' built only when the row names a material document type.
                        If SifDokNar <> "" Then
                            BrojDokDok = Uplati.Sifra_OE & "-" & SifDokNar & "/" & DokObraz
                        End If

                        ' With divisions on, a referenced material document gives the division
                        ' through the stored procedure's output parameter (up to 5 characters).
                        ' Without a reference number, the row's Diviz field is used instead.
                        If bDaliDivizii = "D" AndAlso DokObraz <> "" Then
                            With cmd2
                                .Parameters.Clear()

                                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Uplati.Sifra_OE))
                                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", SifDokNar))
                                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", DokObraz))
                                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", SqlDbType.VarChar, 5))
                                .Parameters("@Sifra_Div").Direction = ParameterDirection.Output
                                .Parameters("@Sifra_Div").Value = ""

                                .ExecuteNonQuery()

                                DDvId = Convert.ToString(.Parameters("@Sifra_Div").Value)
                            End With
                        ElseIf bDaliDivizii = "D" Then
                            DDvId = Konv.ObjVoStr(rs1.Fields("Diviz").Value).Trim()
                        End If

                        ' Existence lookup by unit, type and number with ForsNov off. A found
                        ' payment or a lookup exception rejects the row.
                        PrUpl.ForsNov = False
                        Ex.ImaException = False
                        PrUpl.Sifra_OE = Uplati.Sifra_OE
                        PrUpl.Sifra_Dok = SifDokAvansUpl
                        PrUpl.Broj_dok = Uplati.Broj_Dok
                        If PrUpl.Podigni(True, PodigniOpcii.Postoecki, Ex) Then
                            MsgBox("Upl. " & UnvFormat.OeDokBroj(Uplati.Sifra_OE, SifDokAvansUpl, Uplati.Broj_Dok) & " za " & Uplati.Sifra_Kup & " veke postoi i nema da bide prevzemena")
                            Uslov = False
                        End If
                        If Ex.ImaException Then
                            MsgBox("Upl. za " & Uplati.Sifra_Kup & " nema da bide prevzemen")
                            Uslov = False
                        End If
                        PrUpl.ForsNov = True
                    End If

                    If Uslov Then
                        KtoUpl = KtoPol
                        ' The first account of the referenced material document type replaces the
                        ' default only when it is not empty.
                        If wZemiKtoUplOdMatDok = "D" Then
                            Sifra_dok_mat = Konv.ObjVoStr(rs1.Fields("SifDok_Mat").Value)
                            If Sifra_dok_mat <> "" Then
                                KtoPom = BazaTipDok.PrvoKonto(Sifra_dok_mat)
                                If KtoPom <> "" Then KtoUpl = KtoPom
                            End If
                        End If

                        With PrUpl
                            ' Odnovo clears what the lookup loaded. The payment is then filled
                            ' with the fixed type, the loaded ledger code and ledger number 1.
                            .Odnovo()
                            .ForsNov = True
                            .Sifra_OE = Uplati.Sifra_OE
                            .Sifra_Dok = SifDokAvansUpl
                            .Broj_dok = Uplati.Broj_Dok
                            .Sifra_Nal = SifraNalog2
                            .Broj_Nal = 1
                            .Brojdok = BrojDokDok
                            .Sifra_Kup = Uplati.Sifra_Kup
                            ' The org unit code also goes in as Sifra_pat, as KupVr does in
                            ' DajOrdItems.
                            .Sifra_pat = Uplati.Sifra_OE
                            .Datum_Dok = Uplati.Datum
                            .Iznos = Uplati.Iznos
                            .Kto = KtoUpl
                            .Sifra_Div = DDvId
                            .ProveriGLK = False

                            If .Zacuvaj(ExGr) Then
                                Status.PrevZapisi += 1
                            End If
                        End With

                    End If

                    Call rs1.MoveNext()
                    Application.DoEvents()

                End While
            Else
                lblPrevzemam.Text = "Ne uspeav da ja otvoram tabelata " & Status.IzvTabela
            End If

        Catch exc As Exception
            Dim pS As String
            pS = exc.Message & ":" & Status.PrevZapisi.ToString() & ":" & _
              rs1.AbsolutePosition & ":" & _
              Convert.ToString(rs1.Fields("Broj_dok").Value)

            MessageBox.Show(pS)
            Status.Uspeh = False

        Finally
            rs1 = Nothing
            cmd1 = Nothing
        End Try

        Dim CasKraj As DateTime = Now
        Status.Vreme = CasKraj.Subtract(CasStart)

        Return Status
    End Function

    ''' <summary>
    ''' Prepares and opens one source table and resets the result record. For PRIMIDOK only the
    ''' distinct header columns are selected (plus Vrska for one firm setting), so each document
    ''' appears once even though the table has one row per item. Other tables are read whole. A
    ''' client-side static cursor gives a usable RecordCount, which is stored as VkZapisi and as the
    ''' maximum of the current-table bar. On failure a message is shown and Uspeh stays False with
    ''' zero records.
    ''' </summary>
    Private Sub PostaviParametri(ByVal ImeIzvTbl As String, ByRef Rez As UvozRezult, _
      ByRef cmd As ADODB.Command, ByRef rs As ADODB.Recordset)
        Rez.IzvTabela = ImeIzvTbl
        Rez.Uspeh = False
        Rez.VkZapisi = 0
        Rez.PrevZapisi = 0

        If ImeIzvTbl = "primidok" Then
            With cmd
                .ActiveConnection = DbfCn
                .CommandType = ADODB.CommandTypeEnum.adCmdText
                If TekParam.KojaFirma = "SOLROZO" Then
                    .CommandText = "SELECT DISTINCT Sifra_OE, Tip, Broj, Sifra_Kup, Sifra_Obj, Frizid, Datum_Dok, Rok, Vrska FROM PRIMIDOK"
                Else
                    .CommandText = "SELECT DISTINCT Sifra_OE, Tip, Broj, Sifra_Kup, Sifra_Obj, Frizid, Datum_Dok, Rok FROM PRIMIDOK"
                End If
                ' A 60-second command timeout applies to every source query.
                .CommandTimeout = 60
            End With
        Else
            With cmd
                .ActiveConnection = DbfCn
                .CommandType = ADODB.CommandTypeEnum.adCmdText
                .CommandText = "SELECT * FROM " & ImeIzvTbl
                .CommandTimeout = 60
            End With
        End If


        With rs
            .Source = cmd
            ' A client cursor is needed so that RecordCount and AbsolutePosition work for the
            ' progress display and MoveFirst.
            .CursorLocation = ADODB.CursorLocationEnum.adUseClient
            .CursorType = ADODB.CursorTypeEnum.adOpenStatic
            Try
                .Open()
                Rez.Uspeh = True
                Rez.VkZapisi = .RecordCount
            Catch ex As Exception
                MsgBox("Ja nema datotekata ili gi nema site polinja: " & Rez.IzvTabela)
                Rez.VkZapisi = 0
                Rez.Uspeh = False
            Finally
                ' PrevZapisi is reset here in both outcomes, so each importer's count starts at 0.
                Rez.PrevZapisi = 0
            End Try
        End With

        With stsTekTabela
            ' With zero records the maximum is 0, and the loops do not set Value because EOF is
            ' true at once.
            .Maximum = Rez.VkZapisi
            .Value = 0
        End With
    End Sub

    ''' <summary>
    ''' Opens the item rows of one document by filtering on the unit, the one-character type and the
    ''' number. Single quotes inside values are doubled, so a quote stays part of the literal. The
    ''' type filter uses the second character of the internal code, so "81" filters on "1". An empty
    ''' Sifra_oe falls back to the distinct header query.
    ''' </summary>
    Private Sub OtvoriSta(ByVal ImeIzvTbl As String, ByRef DobroE As Boolean, _
      ByRef cmd As ADODB.Command, ByRef rs As ADODB.Recordset, _
    ByVal Sifra_oe As String, ByVal Sifra_dok As String, _
    ByVal Broj_dok As String, ByVal Imadodatna As String)
        DobroE = False
        With cmd
            If Sifra_oe <> "" Then
                .ActiveConnection = DbfCn
                .CommandType = ADODB.CommandTypeEnum.adCmdText
                .CommandText = "SELECT * FROM " & ImeIzvTbl & _
                  " WHERE Sifra_OE='" & Replace(Sifra_oe, "'", "''") & _
                  "' AND Tip='" & Replace(Sifra_dok.Substring(1, 1), "'", "''") & _
                  "' AND Broj = '" & Replace(Broj_dok, "'", "''") & "'"
            Else
                .ActiveConnection = DbfCn
                .CommandType = ADODB.CommandTypeEnum.adCmdText
                .CommandText = "SELECT DISTINCT Sifra_OE, Tip, Broj, Sifra_Kup, Sifra_Obj, Frizid, Datum_Dok, Rok FROM " & ImeIzvTbl
            End If

            .CommandTimeout = 60
        End With

        With rs
            .Source = cmd
            .CursorLocation = ADODB.CursorLocationEnum.adUseClient
            .CursorType = ADODB.CursorTypeEnum.adOpenStatic
            Try
                .Open()
                DobroE = True
            Catch ex As Exception
                MsgBox("Ja nema datotekata ili gi nema site polinja: " & ImeIzvTbl)
                DobroE = False
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Appends one row per importer result. The row number column always shows 1, because m is set
    ''' to 1 on each call. Successful tables are shaded antique white and failed ones red, and
    ''' DoEvents shows the row at once.
    ''' </summary>
    Private Sub DodajVoStatus(ByVal Rez As UvozRezult)
        Dim Lsi As ListViewItem
        m = 1
        Lsi = New ListViewItem(m.ToString())
        lvwStatus.Items.Add(Lsi)

        With Lsi
            .SubItems.Add(Rez.IzvTabela)
            .SubItems.Add(Rez.KrTabela)
            ' IIf returns Object, hence the Convert.ToString.
            .SubItems.Add(Convert.ToString(IIf(Rez.Uspeh, "Uspeh", "Neuspeh")))
            .SubItems.Add(Rez.VkZapisi.ToString())
            .SubItems.Add(Rez.PrevZapisi.ToString())
            .SubItems.Add(Rez.Vreme.ToString())
            If Rez.Uspeh Then
                .BackColor = Color.AntiqueWhite
            Else
                .BackColor = Color.Red
            End If
        End With
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Row number for DodajVoStatus; it is set to 1 on every call.
    ''' </summary>
    Dim m As Integer
    ''' <summary>
    ''' Appends a total row for one document type, or the grand total when TipDok is empty. The
    ''' amount goes in the status column with thousands separators and two decimals: 1234.5 shows as
    ''' "1,234.50", and 0.5 shows as ".50" because the pattern has no mandatory leading digit.
    ''' </summary>
    Private Sub DodajVo1Status(ByVal TipDok As String, ByVal Iznos As Decimal)
        Dim Lsi As ListViewItem
        Dim TekstDok$ = ""
        If TipDok <> "" Then
            TekstDok = "Tip Dok. " & TipDok
        End If
        p = 1
        Lsi = New ListViewItem(p.ToString())
        lvwStatus.Items.Add(Lsi)

        With Lsi
            .SubItems.Add(TekstDok)
            .SubItems.Add("Vkupen iznos")
            .SubItems.Add(Format(Iznos, "###,###,###.00"))
            .SubItems.Add("")
            .SubItems.Add("")
            .SubItems.Add("")

        End With
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Runs one of three preparation batch files and waits for it to finish (Shell with Wait True)
    ''' before the import reads the dBASE files. For the firm setting with the "Po novo" option,
    ''' clearing that box selects the first file. In all other cases the ACK/NAK box chooses between
    ''' the other two.
    ''' </summary>
    Private Function OdDosSredi() As Boolean
        Dim cmdline As String
        Dim Uspeh As Boolean = True

        If TekParam.KojaFirma = "CALNOREL" AndAlso chkPoNovo.Checked = False Then
            Uspeh = False
        End If

        If Not Uspeh Then
            cmdline = "c:\izvestai\wprimist.bat"
        Else
            If chkAckNak.Checked = True Then
                cmdline = "c:\izvestai\wprimisa.bat"
            Else
                cmdline = "c:\izvestai\wprimisc.bat"
            End If
        End If

        Shell(cmdline, AppWinStyle.MaximizedFocus, True)

        Return True
    End Function

    ''' <summary>
    ''' Runs the post-processing batch file and waits for it. cmdPocni_Click calls it only after all
    ''' importers have finished without an escaping exception.
    ''' </summary>
    Private Function OdDosPosle() As Boolean
        Dim cmdline As String = "c:\izvestai\wposlesc.bat"

        Shell(cmdline, AppWinStyle.MaximizedFocus, True)

        Return True
    End Function

    ''' <summary>
    ''' Row number for DodajVo1Status; it is set to 1 on every call.
    ''' </summary>
    Dim p As Integer

    ''' <summary>
    ''' When the scan-report parameter is "D", shows a detailed material document analysis with the
    ''' Izlez option for PoslOrg, passing today's date twice. Nothing is shown when no document
    ''' header was read and PoslOrg is empty.
    ''' </summary>
    Private Sub PreglStavki()
        If TekParam.PrikAnalScan = "D" Then
            If PoslOrg = "" Then Return
            IzvMater.AnalMatDok("E", "", "", PoslOrg, "", "", "", "", "", DateTime.Today.ToString, DateTime.Today.ToString, "", "", "", VlezIzlez.Izlez, KakovReport.Detalen, DaNe.Da, DaNe.Da, "", "", "", DaNe.Ne, DaNe.Ne, "", DaNe.Ne, DaNe.Ne, "", DaNe.Ne, "", "", "", DaNe.Da, "", "", "", "", "", DaNe.Ne, DaNe.Ne, "", "V", "", "", "", DaNe.Ne, DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, DaNe.Ne, "", "", "", "", "", "", "", "", "", "", Sostojba.Site, "", "", "")
        End If
    End Sub

#End If

#Region " Struktura2828 "
    ''' <summary>
    ''' One inventory count row held by DajInventar until all source rows are read. Empty Sifra_Obj
    ''' and Sifra_Mest are sent to the procedure as NULL.
    ''' </summary>
    Private Structure InvPopis
        Public Sifra_Kup As String
        Public Sifra_Obj As String
        Public Sifra_Mest As String

        Public Kolic As Decimal
    End Structure

#End Region

#Region " Struktura2828 "
    ''' <summary>
    ''' Values of one payment row that DajUplati collects before building the financial document.
    ''' </summary>
    Private Structure Uplati
        Public Sifra_OE As String
        Public Broj_Dok As String
        Public Sifra_Kup As String
        Public Iznos As Decimal
        Public Datum As DateTime
        Public Sifra_dok_mat As String
        Public Broj_Dok_Mat As String
    End Structure

#End Region

#Region " Struktura2828 "
    ''' <summary>
    ''' Prices of one item as returned by DajCeni; in NajdiStavNar only DokCena and MagCena are set.
    ''' </summary>
    Private Structure Ceni
        Friend DokCena As Decimal
        Friend MagCena As Decimal
        Friend NabCena As Decimal
    End Structure

#End Region

#Region " Struktura2828 "
    ''' <summary>
    ''' Result of one importer, shown as one row by DodajVoStatus. It holds the source table, the
    ''' success flag, records read (VkZapisi), records saved (PrevZapisi) and elapsed time.
    ''' </summary>
    Private Structure UvozRezult
        Friend IzvTabela As String
        Friend KrTabela As String
        Friend Uspeh As Boolean
        Friend VkZapisi As Integer
        Friend PrevZapisi As Integer
        Friend Vreme As TimeSpan
    End Structure

#End Region


End Class
