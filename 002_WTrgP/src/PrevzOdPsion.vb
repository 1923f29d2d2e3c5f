''' <summary>
''' Imports records from DBF files into the application's own tables. The dialog offers a path box,
''' a start button, two progress bars and a status list. The start button runs external batch files
''' from the PsionPath folder and opens an ADO connection over ODBC to the typed folder. It then
''' imports three source tables in a fixed order: order headers with their items, then payments,
''' then activities. Each import checks every record against existing master data, skips duplicates
''' and saves through the Baza* classes, returning a UvozRezult that becomes one status row. The
''' deletion batch runs only when all three imports report success.
''' </summary>
Public Class PrevzOdPsion

    Public Sub New(ByVal Zaedno As Boolean)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Stored before NacrtajEkran runs; cmdPocni_Click reads it to decide whether the
        ' preparation batch runs before the sorting batch.
        bZaedno = Zaedno

        ' NacrtajEkran creates and places every control; because cmdPocni and cmdIzlez are
        ' assigned there, their Handles clauses attach the click handlers at that point.
        NacrtajEkran()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' When True, cmdPocni_Click first runs the preparation batch with the argument "N".
    ''' </summary>
    Private bZaedno As Boolean
    ''' <summary>
    ''' The single connection to the DBF folder, opened in cmdPocni_Click and used by
    ''' PostaviParametri and OtvoriSta for every recordset; it is closed and set to Nothing at the
    ''' end of each click.
    ''' </summary>
    Private DbfCn As ADODB.Connection
    ''' <summary>
    ''' Counts the tables started in the current run and drives stsTabeli: 1 for order headers, 2
    ''' for payments, 3 for activities.
    ''' </summary>
    Private KolkuTabeli As Integer
    ''' <summary>
    ''' Set at the end of cmdPocni_Click to whether the connection opened, whatever the number of
    ''' records actually imported.
    ''' </summary>
    Private UspesnoZavrseno As Boolean = False

    ''' <summary>
    ''' Folder holding the batch files, filled by OdrediPsionPath; batch names are appended to it
    ''' directly, so the value needs its trailing backslash, as the default has.
    ''' </summary>
    Private PsionPath As String


    ''' <summary>
    ''' Builds every control in code and sets its position, size and text; the form is a fixed
    ''' dialog without maximize or minimize boxes, centred on its parent.
    ''' </summary>
    Private Sub NacrtajEkran()

        ' PsionPath must be filled first, because txtPatekaDBF is initialised from it below and
        ' the user may edit that path before starting.
        OdrediPsionPath(PsionPath)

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
        ' The DBF folder defaults to the same folder as the batch files; whatever is in this box
        ' at click time is used for the connection.
        Me.txtPatekaDBF.Text = Me.PsionPath
        '
        'lvwStatus
        '
        Me.lvwStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        ' Column order matches the order in which DodajVoStatus adds sub-items: number, source
        ' table, target table, status, total records, imported records and elapsed time.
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
        'PrevzOdPsion
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(554, 407)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.cmdIzlez, Me.lblRecNo, Me.lblKonekcija, Me.lblDir, Me.lvwStatus, Me.txtPatekaDBF, Me.cmdPocni, Me.stsTekTabela, Me.stsTabeli, Me.lblPrevzemam})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Obrabotka na prevzemeni podatoci od PSION"
        CType(Me.DataView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' Runs one complete import: optional preparation batch, sorting batch, connection, the three
    ''' table imports and, if all succeed, the deletion batch. Each batch runs synchronously, so the
    ''' form waits until it exits.
    ''' </summary>
    Private Sub cmdPocni_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPocni.Click


        If bZaedno Then
            ' OdDosPodgotvi and OdDosSredi wait for their batch to finish and always return True,
            ' so these early exits are not reached with the current helpers.
            If OdDosPodgotvi("N") = False Then
                Exit Sub
            End If
        End If

        If OdDosSredi() = False Then
            Exit Sub
        End If

        ' Both buttons stay disabled while the imports run; the Application.DoEvents calls inside
        ' the loops keep the form repainting, and the disabled buttons keep a second click from
        ' re-entering this handler or closing the form midway.
        Me.cmdPocni.Enabled = False
        Me.cmdIzlez.Enabled = False

        Dim bDobroOtvoraj As Boolean

        Dim tConStr As String
        ' ADO connection through the OLE DB provider for ODBC; the two placeholder tokens are
        ' replaced below by the folder typed in txtPatekaDBF, which serves both as the database
        ' path and as the default directory.
        tConStr = "Provider=MSDASQL.1;Persist Security Info=False;Extended Properties=""DSN=dBASE Files;DBQ=#####;DefaultDir=?????;DriverId=533;MaxBufferSize=2048;PageTimeout=5;"""

        DbfCn = New ADODB.Connection
        ' For example, a folder c:\data\ gives DBQ=c:\data\;DefaultDir=c:\data\ in the extended
        ' properties.
        tConStr = Replace(tConStr, "#####", Me.txtPatekaDBF.Text)
        tConStr = Replace(tConStr, "?????", Me.txtPatekaDBF.Text)
        DbfCn.ConnectionString = tConStr

        ' bDobroOtvoraj records whether the connection opened; it gates the imports, decides
        ' whether cmdPocni is enabled again and becomes UspesnoZavrseno.
        bDobroOtvoraj = False
        Try

            DbfCn.Open()
            Me.lblKonekcija.Text = "Se povrzav so (Dbf) podatocite"
            bDobroOtvoraj = True

            ' Lets the form repaint lblKonekcija before the long import begins.
            Application.DoEvents()

        Catch TkoE As Exception
            Me.lblKonekcija.Text = "Izvornata (Dbf) Baza e nedostapna"
            MsgBox("Izvornata (Dbf) Baza e nedostapna")
        End Try

        ' Three import steps plus one final step: the bar reaches 1, 2 and 3 as each table starts
        ' and 4 after the last one.
        Me.stsTabeli.Maximum = 4 ' 1 + 3
        KolkuTabeli = 0

        If bDobroOtvoraj Then
            Try

                Dim t0 As Date = Now

                ' Success is accumulated with AndAlso; once one import fails it stays False, yet
                ' every later import still runs because each Daj call is made on its own line
                ' first. Headers True, payments False, activities True gives False.
                Dim bSiteUspeh As Boolean = True
                Dim rTek As UvozRezult

                KolkuTabeli += 1 '1
                Me.stsTabeli.Value = KolkuTabeli
                ' Order headers and their items are imported first, so DajOrdItems produces the
                ' first row in lvwStatus.
                rTek = DajOrdItems
                bSiteUspeh = bSiteUspeh AndAlso rTek.Uspeh
                DodajVoStatus(rTek)

                KolkuTabeli += 1 '2
                Me.stsTabeli.Value = KolkuTabeli
                rTek = DajPays
                bSiteUspeh = bSiteUspeh AndAlso rTek.Uspeh
                DodajVoStatus(rTek)

                KolkuTabeli += 1 '3
                Me.stsTabeli.Value = KolkuTabeli
                rTek = DajAkcija
                bSiteUspeh = bSiteUspeh AndAlso rTek.Uspeh
                DodajVoStatus(rTek)

                ' Fills the table bar completely once all three imports have returned.
                Me.stsTabeli.Value = KolkuTabeli + 1

                ' Runs the deletion batch only when all three imports have reported success. Each
                ' Daj function catches its own exceptions and reports failure in Uspeh.
                DbfCn.Close()
                ' OdDosBrisi waits for the deletion batch to exit before the buttons are
                ' re-enabled below.
                If bSiteUspeh Then
                    OdDosBrisi()
                End If

            Catch tE As Exception
                ' An exception raised here rather than inside a Daj function ends the remaining
                ' imports and skips the deletion batch.
                MessageBox.Show(tE.Message)
            End Try
        End If

        ' Covers the paths where the Try above was left before the connection was closed, so the
        ' connection is not kept open past this handler.
        If DbfCn IsNot Nothing AndAlso DbfCn.State = CInt(ADODB.ObjectStateEnum.adStateOpen) Then
            DbfCn.Close()
        End If
        DbfCn = Nothing

        ' After a failed connection the user can correct the path and click again; after a
        ' successful one cmdPocni stays disabled, so a form instance imports at most once.
        If bDobroOtvoraj = False Then
            Me.cmdPocni.Enabled = True
        End If

        Me.cmdIzlez.Enabled = True
        UspesnoZavrseno = bDobroOtvoraj

    End Sub


    ''' <summary>
    ''' Imports psn_akci records as BazaAkcija entries. A record is taken only if its five fields
    ''' are non-null, its time string can be shortened, its customer exists and the lookup by unit,
    ''' customer, date-time and activity finds no existing entry. The function name doubles as the
    ''' result variable that PostaviParametri fills.
    ''' </summary>
    Private Function DajAkcija() As UvozRezult

        Dim res As New ADODB.Recordset
        Dim cmd As New ADODB.Command

        Dim t0 As Date = Now

        Dim bDobro As Boolean
        Dim mOE As String
        Dim mKup As String
        Dim mDatVre As DateTime
        Dim mAkcija As String
        Dim mDati, mVreme As String

        Dim bBazaAkcija As New BazaAkcija

        ' Fills IzvTabela, Uspeh and VkZapisi of the result and opens res on the whole table; when
        ' the open fails Uspeh is False and the loop below is skipped.
        PostaviParametri("psn_akci", DajAkcija, cmd, res)

        Try


            If DajAkcija.Uspeh Then

                lblPrevzemam.Text = "Prevzemam Tabela " & DajAkcija.IzvTabela & " so " & res.RecordCount.ToString & " zapisi."
                ' MoveFirst is only called on a non-empty recordset; on an empty one EOF is
                ' already True and the loop body never runs.
                If res.RecordCount > 0 Then
                    res.MoveFirst()
                End If

                Do While res.EOF = False

                    ' AbsolutePosition runs from 1 up to RecordCount, which PostaviParametri set
                    ' as this bar's Maximum.
                    Me.stsTekTabela.Value = res.AbsolutePosition
                    lblRecNo.Text = res.AbsolutePosition.ToString

                    bDobro = True

                    Try

                        ' A null in any of the five fields skips the record without a message; the
                        ' GoTo jumps past the conversions so they never run on null values.
                        If res.Fields("Tocna_OE").Value Is DBNull.Value _
                        OrElse res.Fields("Sifra_Kup").Value Is DBNull.Value _
                        OrElse res.Fields("CDatum").Value Is DBNull.Value _
                        OrElse res.Fields("CVreme").Value Is DBNull.Value _
                        OrElse res.Fields("Aktivnost").Value Is DBNull.Value Then
                            bDobro = False
                            GoTo sldNext
                        End If

                        mOE = Convert.ToString(res.Fields("tocna_oe").Value)
                        mKup = Convert.ToString(res.Fields("sifra_kup").Value)
                        mDati = Convert.ToString(res.Fields("cdatum").Value)
                        mVreme = Convert.ToString(res.Fields("cvreme").Value)
                        mAkcija = Convert.ToString(res.Fields("aktivnost").Value)

                        ' Keeps the first six characters of the time and appends "00"; a value
                        ' shorter than six characters makes Substring throw, which the Catch below
                        ' turns into a skipped record.
                        mVreme = mVreme.Substring(0, 6) & "00"

                        ' DatVre.NapraviDatumVreme combines the date and time strings; an
                        ' exception there also lands in the Catch and only skips this record.
                        mDatVre = DatVre.NapraviDatumVreme(mDati, mVreme)


                    Catch BErr As Exception
                        bDobro = False
                    End Try

sldNext:

                    If bDobro Then
                        ' Activities for customers missing from the customer table are dropped
                        ' silently, unlike the payment and order imports, which show a message.
                        If ImaKomint(mKup) = False Then bDobro = False
                    End If

                    If bDobro Then
                        Dim gr_dummy As Greski

                        gr_dummy.Poraka = ""
                        gr_dummy.ImaException = False

                        ' ForsNov is False only around the existence lookup and True again before
                        ' the save; the same sequence is used for every Baza object in this class.
                        bBazaAkcija.ForsNov = False
                        ' Podigni returning True means a matching entry already exists, so the
                        ' record is treated as a duplicate and skipped; an exception reported in
                        ' gr_dummy also skips it.
                        If bBazaAkcija.Podigni(mOE, mKup, mDatVre, mAkcija, PodigniOpcii.Postoecki, gr_dummy) Then
                            bDobro = False
                        End If

                        If gr_dummy.ImaException Then
                            bDobro = False
                        End If

                        bBazaAkcija.ForsNov = True

                    End If

                    If bDobro Then
                        With bBazaAkcija
                            .Odnovo()
                            .ForsNov = True
                            .Sifra_OE = mOE
                            .Sifra_Kup = mKup
                            .DatumVreme = mDatVre
                            .Aktivnost = mAkcija
                        End With
                    End If

                    If bDobro Then

                        Dim gr_cel As Greski

                        ' Only a successful Zacuvaj raises PrevZapisi, so VkZapisi minus
                        ' PrevZapisi is the number of skipped or unsaved records; a failed save
                        ' does not set Uspeh to False.
                        If bBazaAkcija.Zacuvaj(gr_cel) Then
                            DajAkcija.PrevZapisi += 1
                        End If
                    End If

                    res.MoveNext()

                    ' Keeps the form and progress bars responsive while the loop runs on the UI
                    ' thread.
                    Application.DoEvents()

                Loop

            Else
                lblPrevzemam.Text = "Ne uspeav da ja otvoram tabelata " & DajAkcija.IzvTabela

            End If

        Catch Errs As Exception
            ' Any exception reaching here aborts the rest of the table; the message shows how many
            ' records were saved so far and the customer of the current record, and Uspeh False
            ' blocks the deletion batch.
            MessageBox.Show(Errs.Message + ":" + DajAkcija.PrevZapisi.ToString + " (Kupuvac:" + Convert.ToString(res.Fields("sifra_kup").Value) + ")")
            DajAkcija.Uspeh = False
        Finally
            ' Runs on every path, including after an exception, so the recordset is closed before
            ' the import is timed.
            If res.State = ADODB.ObjectStateEnum.adStateOpen Then res.Close()
            res = Nothing
            cmd = Nothing
        End Try


        ' Elapsed time covers opening the table and every lookup and save; it appears in the last
        ' status column.
        DajAkcija.Vreme = Now.Subtract(t0)

    End Function

    ''' <summary>
    ''' Imports payment records from psn_pays as BazaFinDok records. Only types 306 and 307 are
    ''' accepted, and each record needs an existing customer, a document type whose first account
    ''' exists in BazaAnal, an existing unit, and no existing document with the same unit, type and
    ''' number. Each accepted record is attached to a batch by SrediNalog before it is saved.
    ''' </summary>
    Private Function DajPays() As UvozRezult

        Dim res As New ADODB.Recordset
        Dim cmd As New ADODB.Command

        Dim t0 As Date = Now

        Dim bDobro As Boolean

        Dim mBroj_Dok As String
        Dim mTipDok As String
        Dim mOE_Dok As String
        Dim mKto_Dok As String
        Dim mKonto As String

        Dim bBazaFindok As New BazaFinDok
        Dim bBazaTip As New BazaTipDok

        ' The only document types accepted from psn_pays; any other sifra_dok value is skipped
        ' without a message.
        Dim ValidenPat1 As String = "306"
        Dim ValidenPat2 As String = "307"

        PostaviParametri("psn_pays", DajPays, cmd, res)

        Try

        If DajPays.Uspeh Then

            lblPrevzemam.Text = "Prevzemam Tabela " & DajPays.IzvTabela & " so " & res.RecordCount.ToString & " zapisi."

            If res.RecordCount > 0 Then
                res.MoveFirst()
            End If

            Do While res.EOF = False

                Me.stsTekTabela.Value = res.AbsolutePosition
                lblRecNo.Text = res.AbsolutePosition.ToString

                bDobro = True

                ' A null unit, type or number skips the record silently.
                If res.Fields("Sifra_OE").Value Is DBNull.Value _
                OrElse res.Fields("Sifra_Dok").Value Is DBNull.Value _
                OrElse res.Fields("Broj_dok").Value Is DBNull.Value Then
                    bDobro = False
                Else

                    mOE_Dok = Convert.ToString(res.Fields("sifra_oe").Value)
                    mTipDok = Convert.ToString(res.Fields("sifra_dok").Value)
                    mBroj_Dok = Convert.ToString(res.Fields("broj_dok").Value)

                    If mTipDok <> ValidenPat1 AndAlso mTipDok <> ValidenPat2 Then
                        bDobro = False
                    End If

                End If

                If bDobro Then
                    If res.Fields("sifra_kup") Is DBNull.Value Then
                        mKto_Dok = ""
                    Else
                        ' The customer code is trimmed, and a trimmed value of "000000" is
                        ' replaced by an empty string and then handled like a missing customer.
                        mKto_Dok = Convert.ToString(res.Fields("sifra_kup").Value).Trim
                        If mKto_Dok = "000000" Then
                            mKto_Dok = ""
                        End If
                    End If

                    ' Payments require a customer: an empty code or one that ImaKomint cannot find
                    ' skips the record with a message built from KaziDok and texts from resTek.
                    If mKto_Dok = "" OrElse ImaKomint(mKto_Dok) = False Then
                        bDobro = False
                        MsgBox(KaziDok(mOE_Dok, mTipDok, mBroj_Dok) + " " + resTek.GetStrRob("nepostoi") + " " + resTek.GetStrRob("m-komint") + " " + mKto_Dok)
                    End If

                End If

                If bBazaTip.Podigni(mTipDok, PodigniOpcii.Postoecki, Nothing) = False Then
                    MsgBox(resTek.GetStrRob("nepostoi") + " " + resTek.GetStrRob("m-TipDok") + " " + mTipDok)
                    bDobro = False
                Else
                    ' PrvoKonto is called on the BazaTipDok type with the type code and gives the
                    ' account stored on the document; it must be non-empty and exist in BazaAnal.
                    mKonto = BazaTipDok.PrvoKonto(mTipDok)
                End If

                If bDobro Then
                    If mKonto = "" OrElse ImaAnalKonto(mKonto) = False Then
                        MsgBox(KaziDok(mOE_Dok, mTipDok, mBroj_Dok) + " " + resTek.GetStrRob("nepostoi") + " " + resTek.GetStrRob("m-kto_anal") + " " + mKonto)
                        bDobro = False
                    End If
                End If

                If bDobro Then
                    If ImaOrg(mOE_Dok) = False Then
                        MsgBox(KaziDok(mOE_Dok, mTipDok, mBroj_Dok) + " " + resTek.GetStrRob("nepostoi") + " " + resTek.GetStrRob("m-SifOE") + " " + mOE_Dok)
                        bDobro = False
                    End If
                End If

                If bDobro Then

                    Dim gr_dummy As Greski

                    bBazaFindok.ForsNov = False

                    gr_dummy.Poraka = ""
                    gr_dummy.ImaException = False

                    bBazaFindok.Sifra_Dok = mTipDok
                    ' Podigni returning True means a document with this unit, type and number
                    ' already exists, so it is reported and skipped; an exception in gr_dummy also
                    ' skips it.
                    If bBazaFindok.Podigni(mOE_Dok, mTipDok, mBroj_Dok, PodigniOpcii.Postoecki, gr_dummy) Then
                        bBazaFindok.Sifra_Dok = mTipDok
                        MsgBox(KaziDok(mOE_Dok, mTipDok, mBroj_Dok) + " veke postoi i nema da bide prevzemen")
                        bDobro = False
                    End If

                    If gr_dummy.ImaException Then
                        MsgBox(KaziDok(mOE_Dok, mTipDok, mBroj_Dok) + " nema da bide prevzemen")
                        bDobro = False
                    End If

                    bBazaFindok.ForsNov = True

                End If

                If bDobro Then
                    With bBazaFindok
                        .Odnovo()
                        .ForsNov = True
                        .Sifra_OE = mOE_Dok
                        .Sifra_Dok = mTipDok
                        .Broj_dok = mBroj_Dok
                        .Sifra_Kup = mKto_Dok
                        ' Datum and Bruto are converted without null checks; a null in either
                        ' throws, which ends the whole table in the Catch below and marks it
                        ' failed.
                        .Datum_Dok = Convert.ToDateTime(res.Fields("Datum").Value)
                        .Sifra_pat = ""
                        ' The gross amount goes on the Pobaruva side with Dolzi 0, and the account
                        ' is the type's first account found above.
                        .Pobaruva = Convert.ToDecimal(res.Fields("Bruto").Value)
                        .Dolzi = 0
                        .Kto = mKonto
                        ' SrediNalog finds or creates the batch for the document date and writes
                        ' its number into Broj_Nal; when it returns False the payment is not
                        ' saved.
                        bDobro = SrediNalog(bBazaFindok)
                    End With
                End If

                If bDobro Then

                    Dim gr_cel As Greski

                    If bBazaFindok.Zacuvaj(gr_cel) Then
                        ' Counts only saved payments; a failed save leaves Uspeh unchanged.
                        DajPays.PrevZapisi += 1
                    End If
                End If

                res.MoveNext()

                Application.DoEvents()

            Loop

        Else
            lblPrevzemam.Text = "Ne uspeav da ja otvoram tabelata " & DajPays.IzvTabela
        End If

        Catch Errs As Exception
            ' Aborts the rest of the table; the message shows the number saved, the current
            ' position and the current document number, and Uspeh False blocks the deletion batch.
            MessageBox.Show(Errs.Message + ":" + DajPays.PrevZapisi.ToString + ":" & res.AbsolutePosition & ":" + Convert.ToString(res.Fields("Broj_dok").Value))
            DajPays.Uspeh = False
        Finally
            If res.State = ADODB.ObjectStateEnum.adStateOpen Then res.Close()
            res = Nothing
            cmd = Nothing
        End Try

        DajPays.Vreme = Now.Subtract(t0)

    End Function

    ''' <summary>
    ''' Imports order headers from psn_ordh with their items from psn_ordi. Type 020 becomes a
    ''' BazaNaracki order with StaNaracki items; types 001, 016, 023, 024 and 030 become BazaDokr
    ''' documents with Stavr items. Each header is checked against master data and for duplicates,
    ''' its items are read and priced, totals are computed and the document is saved with one
    ''' Zacuvaj call.
    ''' </summary>
    Private Function DajOrdItems() As UvozRezult

        Dim res As New ADODB.Recordset
        Dim cmd As New ADODB.Command

        Dim resStavki As New ADODB.Recordset
        Dim cmdStavki As New ADODB.Command

        Dim t0 As Date = Now

        Dim bDobro As Boolean

        Dim mPariteten As String
        Dim mBroj_Dok As String
        Dim mNaBro As String
        Dim mTipDok As String
        Dim mOE_Dok As String
        Dim mKto_Dok As String
        Dim mPrim As String
        Dim mIstaOrigBroj As String
        Dim mKonto As String


        Dim bBazaDokr As New BazaDokr
        Dim bBazaNaracki As New BazaNaracki
        Dim bBazaDok As New BazaTipDok
        Dim bBazaNar As New BazaTipNar
        Dim bBazaStavr() As Stavr
        Dim bBazaStavNar() As StaNaracki

        Dim DobroE As Boolean

        ' The six accepted types; ValidenPat3_1 ("020") alone is routed to orders, every other
        ' accepted type to documents.
        Dim ValidenPat1 As String = "001"
        Dim ValidenPat2 As String = "030"
        Dim ValidenPat3_2, ValidenPat3_3, ValidenPat3_1 As String
        ValidenPat3_2 = "016"
        ValidenPat3_3 = "023"
        ValidenPat3_1 = "020"
        Dim ValidenPat_OdKol4 As String = "024"


        Dim mDanDokCena As String
        Dim mDanMagCena As String


        PostaviParametri("psn_ordh", DajOrdItems, cmd, res)

        ' psn_ordi is opened here only to confirm it can be opened, and the recordset is closed
        ' at once. The items are read again per header in NajdiStavr and NajdiStavNar. If this
        ' open fails, the whole table counts as failed.
        If DajOrdItems.Uspeh Then
            OtvoriSta("psn_ordi", DobroE, cmdStavki, resStavki, "", "", "", "", "")
            If resStavki.State = ADODB.ObjectStateEnum.adStateOpen Then resStavki.Close()
            cmdStavki = Nothing
            resStavki = Nothing
            DajOrdItems.Uspeh = DobroE
        End If


        Try

        ' Uspeh here also requires that psn_ordi could be opened in the check above.
        If DajOrdItems.Uspeh Then

            lblPrevzemam.Text = "Prevzemam Tabela " & DajOrdItems.IzvTabela & " so " & res.RecordCount.ToString & " zapisi."

            If res.RecordCount > 0 Then
                res.MoveFirst()
            End If

            Do While res.EOF = False

                Me.stsTekTabela.Value = res.AbsolutePosition
                lblRecNo.Text = res.AbsolutePosition.ToString

                bDobro = True

                If res.Fields("Sifra_OE").Value Is DBNull.Value _
                OrElse res.Fields("Sifra_Dok").Value Is DBNull.Value _
                OrElse res.Fields("Broj_dok").Value Is DBNull.Value Then
                    bDobro = False
                Else

                    mOE_Dok = Convert.ToString(res.Fields("sifra_oe").Value)
                    mTipDok = Convert.ToString(res.Fields("sifra_dok").Value)
                    mBroj_Dok = Convert.ToString(res.Fields("broj_dok").Value)
                    ' broj links this header to its rows in psn_ordi; OtvoriSta filters the items
                    ' on Broj equal to this value, not on unit, type and number.
                    mNaBro = Convert.ToString(res.Fields("broj").Value)
                    ' mPrim is set to a single space and mIstaOrigBroj to an empty string for each
                    ' header; both go into the duplicate lookup and the saved document, and the
                    ' space selects the first branch of DajCeni for the items.
                    mPrim = " "
                    mIstaOrigBroj = ""

                    If mTipDok <> ValidenPat1 AndAlso mTipDok <> ValidenPat3_2 _
                    AndAlso mTipDok <> ValidenPat2 AndAlso mTipDok <> ValidenPat3_1 _
                    AndAlso mTipDok <> ValidenPat3_3 _
                    AndAlso mTipDok <> ValidenPat_OdKol4 Then
                        bDobro = False
                    End If

                End If

                If bDobro Then

                    ' The unit code is also used as the salesperson code; it is checked with
                    ' ImaPatnik below and stored as Sifra_Pat.
                    mPariteten = mOE_Dok

                    ' Unlike payments, a customer is optional here: an empty code, including a
                    ' trimmed "000000", skips the customer check further down.
                    If res.Fields("sifra_kup") Is DBNull.Value Then
                        mKto_Dok = ""
                    Else
                        mKto_Dok = Convert.ToString(res.Fields("sifra_kup").Value).Trim
                        If mKto_Dok = "000000" Then
                            mKto_Dok = ""
                        End If
                    End If

                End If

                ' Orders look up their type in BazaTipNar and need no account; documents look up
                ' BazaTipDok and take the type's first account, which is then checked in BazaAnal.
                If mTipDok = ValidenPat3_1 Then
                    If bBazaNar.Podigni(mTipDok, PodigniOpcii.Postoecki, Nothing) = False Then
                        MsgBox(resTek.GetStrRob("nepostoi") + " " + resTek.GetStrRob("m-TipDok") + " " + mTipDok)
                        bDobro = False
                    End If
                Else
                    If bBazaDok.Podigni(mTipDok, PodigniOpcii.Postoecki, Nothing) = False Then
                        MsgBox(resTek.GetStrRob("nepostoi") + " " + resTek.GetStrRob("m-TipDok") + " " + mTipDok)
                        bDobro = False
                    Else
                        mKonto = BazaTipDok.PrvoKonto(mTipDok)
                    End If
                End If

                If mTipDok <> ValidenPat3_1 Then
                    If bDobro Then
                        If mKonto = "" OrElse ImaAnalKonto(mKonto) = False Then
                            MsgBox(KaziDok(mOE_Dok, mTipDok, mBroj_Dok) + " " + resTek.GetStrRob("nepostoi") + " " + resTek.GetStrRob("m-kto_anal") + " " + mKonto)
                            bDobro = False
                        End If
                    End If
                End If

                If bDobro Then
                    If ImaOrg(mOE_Dok) = False Then
                        MsgBox(KaziDok(mOE_Dok, mTipDok, mBroj_Dok) + " " + resTek.GetStrRob("nepostoi") + " " + resTek.GetStrRob("m-SifOE") + " " + mOE_Dok)
                        bDobro = False
                    End If
                End If

                If bDobro AndAlso mIstaOrigBroj <> "" Then
                    If ImaOrg(mIstaOrigBroj) = False Then
                        MsgBox(KaziDok(mOE_Dok, mTipDok, mBroj_Dok) + " " + resTek.GetStrRob("nepostoi") + " " + resTek.GetStrRob("m-SifOE") + " " + mIstaOrigBroj)
                        bDobro = False
                    End If
                End If


                If bDobro AndAlso mKto_Dok <> "" Then
                    If ImaKomint(mKto_Dok) = False Then
                        MsgBox(KaziDok(mOE_Dok, mTipDok, mBroj_Dok) + " " + resTek.GetStrRob("nepostoi") + " " + resTek.GetStrRob("m-komint") + " " + mKto_Dok)
                        bDobro = False
                    End If
                End If

                ' The salesperson code comes from the unit code, so every accepted header needs a
                ' BazaPatnici entry with that code.
                If bDobro AndAlso mPariteten <> "" Then
                    If ImaPatnik(mPariteten) = False Then
                        MsgBox(KaziDok(mOE_Dok, mTipDok, mBroj_Dok) + " " + resTek.GetStrRob("nepostoi") + " " + resTek.GetStrRob("m-patnik") + " " + mPariteten)
                        bDobro = False
                    End If
                End If


                If bDobro AndAlso mTipDok = ValidenPat3_1 Then

                    If bDobro Then

                        ' Both price flags are "N", so DajCeni computes the purchase price as
                        ' price less discount without removing tax.
                        mDanDokCena = "N"
                        mDanMagCena = "N"

                        Dim gr_dummy As Greski

                        bBazaNaracki.ForsNov = False

                        gr_dummy.ImaException = False

                        ' Podigni returning True means the order already exists, so it is reported
                        ' and skipped; an exception in gr_dummy also skips it.
                        If bBazaNaracki.Podigni(mOE_Dok, mTipDok, mBroj_Dok, PodigniOpcii.Postoecki, gr_dummy) Then
                            MsgBox(KaziDok(mOE_Dok, mTipDok, mBroj_Dok) + " veke postoi i nema da bide prevzemen")
                            bDobro = False
                        End If

                        If gr_dummy.ImaException Then
                            MsgBox(KaziDok(mOE_Dok, mTipDok, mBroj_Dok) + " nema da bide prevzemen")
                            bDobro = False
                        End If

                        bBazaNaracki.ForsNov = True

                    End If


                    If bDobro Then
                        With bBazaNaracki
                            .Odnovo()
                            .ForsNov = True
                            .Sifra_oe = mOE_Dok
                            .Sifra_Nar = mTipDok
                            .Broj_Nar = mBroj_Dok
                            .Sifra_Kup = mKto_Dok
                            .Identif_Br = ""
                            .Opis = ""
                            .Sifra_Obj = ""
                            ' datum, rabat and rok are converted without null checks; a null
                            ' throws and the outer Catch stops the whole table, marking it failed.
                            .Datum_dok = Convert.ToDateTime(res.Fields("datum").Value)
                            .Uces = Convert.ToDecimal(res.Fields("rabat").Value)
                            .Rok = Convert.ToInt32(res.Fields("rok").Value)
                            .Sifra_Pat = mPariteten
                            .Kurs = 1
                            .KojaVal = ""
                            .Toc200 = 0
                            .DanDokCena = mDanDokCena
                            .DanMagCena = mDanMagCena
                            .CenaIznos = ""
                            .TekstPosle = ""
                            .Kod_Danok = ""
                        End With
                    End If

                    If bDobro Then
                        ' Reads the items by the header's broj; a missing article or tariff
                        ' returns False and the whole order is dropped, including items already
                        ' read.
                        bDobro = NajdiStavNar(mOE_Dok, mTipDok, mBroj_Dok, mDanDokCena, mDanMagCena, bBazaNaracki, bBazaStavNar, mNaBro)
                    End If

                    If bDobro Then
                        ' Items are attached before NajdiSmestiZbirovi so the totals are computed
                        ' from them.
                        bBazaNaracki.Stavki = bBazaStavNar
                        bBazaNaracki.NajdiSmestiZbirovi(mDanDokCena, mDanMagCena, "")
                    End If

                    If bDobro Then

                        Dim gr_cel As Greski

                        If bBazaNaracki.Zacuvaj(gr_cel) Then
                            ' Counts headers saved, not item lines.
                            DajOrdItems.PrevZapisi += 1
                        End If

                    End If

                Else
                    If bDobro Then

                        mDanDokCena = "N"
                        mDanMagCena = "N"

                        Dim gr_dummy As Greski

                        bBazaDokr.ForsNov = False

                        gr_dummy.ImaException = False

                        ' The duplicate lookup for documents also takes mIstaOrigBroj and mPrim as
                        ' part of its key.
                        If bBazaDokr.Podigni(mOE_Dok, mTipDok, mBroj_Dok, mIstaOrigBroj, mPrim, PodigniOpcii.Postoecki, gr_dummy) Then
                            MsgBox(KaziDok(mOE_Dok, mTipDok, mBroj_Dok) + " veke postoi i nema da bide prevzemen")
                            bDobro = False
                        End If

                        If gr_dummy.ImaException Then
                            MsgBox(KaziDok(mOE_Dok, mTipDok, mBroj_Dok) + " nema da bide prevzemen")
                            bDobro = False
                        End If

                        bBazaDokr.ForsNov = True
                    End If


                    If bDobro Then
                        ' Fields with no counterpart in psn_ordh are set to empty strings or zero,
                        ' with Kurs 1 and no currency code.
                        With bBazaDokr
                            .Odnovo()
                            .ForsNov = True
                            .Sifra_oe = mOE_Dok
                            .Sifra_dok = mTipDok
                            .Broj_dok = mBroj_Dok
                            .Sifra_prim = mIstaOrigBroj
                            .Imadodatna = mPrim
                            .Sifra_Kup = mKto_Dok
                            .Broj_nal = 0
                            .Identif_Br = ""
                            .Ispratnica = ""
                            .Opis = ""
                            .Sifra_Obj = ""
                            .Datum_dok = Convert.ToDateTime(res.Fields("datum").Value)
                            .Uces = Convert.ToDecimal(res.Fields("rabat").Value)
                            .Kasa = 0
                            .KasaPoDDV = 0
                            .Rok = Convert.ToInt32(res.Fields("rok").Value)
                            .Sifra_Pat = mPariteten
                            .SerBr = ""
                            .Kto = mKonto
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
                            .DanDokCena = mDanDokCena
                            .DanMagCena = mDanMagCena
                            .CenaIznos = ""
                            .ProcMarza = 0
                            .TekstPosle = ""
                            .TekstPred = ""
                            .Kod_Danok = ""

                        End With
                    End If

                    If bDobro Then
                        ' Same item reading as for orders, but into Stavr lines that also carry
                        ' VlIzl and a purchase price.
                        bDobro = NajdiStavr(mOE_Dok, mTipDok, mBroj_Dok, mPrim, mDanDokCena, mDanMagCena, bBazaDokr, bBazaStavr, mNaBro)
                    End If

                    If bDobro Then
                        bBazaDokr.Stavki = bBazaStavr
                        ' Totals are computed only after the items are attached, and only for
                        ' documents whose items were all found.
                        bBazaDokr.NajdiSmestiZbirovi(mDanDokCena, mDanMagCena, "")
                    End If

                    If bDobro Then

                        Dim gr_cel As Greski

                        If bBazaDokr.Zacuvaj(gr_cel) Then
                            DajOrdItems.PrevZapisi += 1
                        End If
                    End If

                End If


                res.MoveNext()
                Application.DoEvents()

            Loop

        Else
            lblPrevzemam.Text = "Ne uspeav da ja otvoram tabelata " & DajOrdItems.IzvTabela
        End If

        Catch Errs As Exception
            MessageBox.Show(Errs.Message + ":" + DajOrdItems.PrevZapisi.ToString + ":" & res.AbsolutePosition & ":" + Convert.ToString(res.Fields("Broj_dok").Value))
            DajOrdItems.Uspeh = False
        Finally
            If res.State = ADODB.ObjectStateEnum.adStateOpen Then res.Close()
            res = Nothing
            cmd = Nothing
            resStavki = Nothing
            cmdStavki = Nothing
        End Try

        DajOrdItems.Vreme = Now.Subtract(t0)

    End Function

    ''' <summary>
    ''' Reads the psn_ordi rows of one document and turns each into a Stavr line. Each row's article
    ''' must exist and that article's tariff must exist; the tariff's ProcOsn is the tax rate used
    ''' for pricing. Returns False at the first missing article or tariff, leaving Stavkite partly
    ''' filled, and the caller then drops the document. With no matching rows it returns True and an
    ''' empty array.
    ''' </summary>
    Private Function NajdiStavr(ByVal Sifra_oe As String, ByVal Sifra_dok As String, ByVal Broj_dok As String, ByVal Imadodatna As String, ByVal wDanDokCena As String, ByVal wDanMagCena As String, ByVal MojDokr As BazaDokr, ByRef Stavkite() As Stavr, ByVal wOrigBroj As String) As Boolean
        Dim bDobro As Boolean = True

        Dim cmdStavki As New ADODB.Command
        Dim resStavki As New ADODB.Recordset

        Dim mRBr As Integer = -1

        Dim bBazaArtikl As New BazaArtikl
        Dim bBazaTarifi As New BazaTarifi

        ' A non-empty Sifra_oe makes OtvoriSta filter psn_ordi on Broj = wOrigBroj; a failed open
        ' leaves bDobro False and the loop is skipped.
        OtvoriSta("psn_ordi", bDobro, cmdStavki, resStavki, Sifra_oe, Sifra_dok, Broj_dok, Imadodatna, wOrigBroj)

        Dim mSifArt As String
        Dim mStvPtar As String
        Dim mPOsn, mUces, mCena As Decimal
        Dim mIDanok As Decimal

        Dim bICena As Decimal

        ' Starts from an empty array so a document without rows gets zero items rather than
        ' Nothing.
        Stavkite = New Stavr() {}

        If bDobro = True Then

            If resStavki.RecordCount > 0 Then
                resStavki.MoveFirst()
            End If

            Do While resStavki.EOF = False

                mSifArt = resStavki.Fields("Sifra_art").Value.ToString

                If bBazaArtikl.Podigni(mSifArt, PodigniOpcii.Postoecki, Nothing) = False Then
                    MsgBox(KaziDok(MojDokr.Sifra_oe, MojDokr.Sifra_dok, MojDokr.Broj_dok) + " " + resTek.GetStrRob("nepostoi") + " " + resTek.GetStrRob("m-sifart") + " " + mSifArt)
                    bDobro = False
                    GoTo extNajdi
                End If

                mStvPtar = bBazaArtikl.Sifra_Tar

                If bBazaTarifi.Podigni(mStvPtar, PodigniOpcii.Postoecki, Nothing) = False Then
                    MsgBox(KaziDok(MojDokr.Sifra_oe, MojDokr.Sifra_dok, MojDokr.Broj_dok) + " " + resTek.GetStrRob("nepostoi") + " " + resTek.GetStrRob("m-SifTar") + " " + mStvPtar + " za artikl " + mSifArt)
                    bDobro = False
                    GoTo extNajdi
                End If

                mPOsn = bBazaTarifi.ProcOsn

                ' A null price or discount counts as 0.
                If resStavki.Fields("Cena").Value Is DBNull.Value = False Then
                    mCena = Convert.ToDecimal(resStavki.Fields("Cena").Value)
                Else
                    mCena = 0
                End If

                ' mIDanok is passed as DajCeni's PCena and bICena as its IDanok, both 0, so
                ' MagCena comes out 0 in either VlIzl branch.
                mIDanok = 0

                If resStavki.Fields("Rabat").Value Is DBNull.Value = False Then
                    mUces = Convert.ToDecimal(resStavki.Fields("Rabat").Value)
                Else
                    mUces = 0
                End If

                Dim pCeni As Ceni

                bICena = 0

                ' With VlIzl "V", Imadodatna " ", Cena 118, Rabat 10 and both flags "N", DajCeni
                ' gives DokCena 118, MagCena 0 and NabCena 106.2; the division that follows, with
                ' ProcOsn 18, turns DokCena into 100.
                pCeni = DajCeni(MojDokr.VlIzl, Imadodatna, wDanDokCena, wDanMagCena, mCena, mIDanok, mUces, mPOsn, bICena)

                '' zatoa sto na ovaa verzija ne zema so DDV

                pCeni.DokCena = pCeni.DokCena / (1 + (mPOsn / 100))

                ' The array grows by one element per row with ReDim Preserve; mRBr starts at -1 so
                ' the first row lands at index 0 with STRBr 1.
                mRBr += 1
                ReDim Preserve Stavkite(mRBr)

                With Stavkite(mRBr)
                    .STRBr = mRBr + 1
                    .STVlIzl = MojDokr.VlIzl
                    .STSifra_Art = mSifArt
                    .STPTar = mStvPtar
                    .STPOsn = mPOsn
                    .STPOsnPren = mPOsn
                    .STDobav = ""
                    ' The quantity is stored as its absolute value; a null kolic throws out of
                    ' this function into the Catch of DajOrdItems, ending that table.
                    .STKolic = Math.Abs(Convert.ToDecimal(resStavki.Fields("kolic").Value))
                    .STDokCena = pCeni.DokCena
                    .STMagCena = pCeni.MagCena
                    .STNabCena = pCeni.NabCena
                    .STUces = mUces
                    .STDanDokCena = wDanDokCena
                    .STDanMagCena = wDanMagCena
                    .STCenaIznos = "N"
                    .STKod_Danok = "D"
                    .STKontrSer = ""
                    .STTros = ""
                    .STImeMat = ""
                    .STEdMera = ""
                End With

                resStavki.MoveNext()

            Loop

        End If

extNajdi:

        ' Reached after the loop and from both GoTo jumps, so the item recordset is closed on each
        ' of those paths.
        If resStavki.State = ADODB.ObjectStateEnum.adStateOpen Then resStavki.Close()
        cmdStavki = Nothing
        resStavki = Nothing

        NajdiStavr = bDobro

    End Function

    ''' <summary>
    ''' Reads the items of one order into StaNaracki lines, following NajdiStavr. It always prices
    ''' with the " " branch of DajCeni, stores no purchase price, and takes the sign of each
    ''' quantity from MojNar.Znak.
    ''' </summary>
    Private Function NajdiStavNar(ByVal Sifra_oe As String, ByVal Sifra_dok As String, ByVal Broj_dok As String, ByVal wDanDokCena As String, ByVal wDanMagCena As String, ByVal MojNar As BazaNaracki, ByRef StavNar() As StaNaracki, ByVal wOrigBroj As String) As Boolean
        Dim bDobro As Boolean = True

        Dim cmdStavki As New ADODB.Command
        Dim resStavki As New ADODB.Recordset

        Dim mRBr As Integer = -1

        Dim bBazaArtikl As New BazaArtikl
        Dim bBazaTarifi As New BazaTarifi

        ' An empty Imadodatna is passed, which does not affect the query; only Sifra_oe and
        ' wOrigBroj shape it.
        OtvoriSta("psn_ordi", bDobro, cmdStavki, resStavki, Sifra_oe, Sifra_dok, Broj_dok, "", wOrigBroj)

        Dim mSifArt As String
        Dim mStvPtar As String
        Dim mPOsn, mUces, mCena As Decimal
        Dim mIDanok As Decimal

        Dim bICena As Decimal

        StavNar = New StaNaracki() {}

        If bDobro = True Then

            If resStavki.RecordCount > 0 Then
                resStavki.MoveFirst()
            End If

            Do While resStavki.EOF = False

                mSifArt = resStavki.Fields("Sifra_art").Value.ToString

                If bBazaArtikl.Podigni(mSifArt, PodigniOpcii.Postoecki, Nothing) = False Then
                    MsgBox(KaziDok(MojNar.Sifra_oe, MojNar.Sifra_Nar, MojNar.Broj_Nar) + " " + resTek.GetStrRob("nepostoi") + " " + resTek.GetStrRob("m-sifart") + " " + mSifArt)
                    bDobro = False
                    GoTo extNajdiNar
                End If

                mStvPtar = bBazaArtikl.Sifra_Tar

                If bBazaTarifi.Podigni(mStvPtar, PodigniOpcii.Postoecki, Nothing) = False Then
                    MsgBox(KaziDok(MojNar.Sifra_oe, MojNar.Sifra_Nar, MojNar.Broj_Nar) + " " + resTek.GetStrRob("nepostoi") + " " + resTek.GetStrRob("m-SifTar") + " " + mStvPtar + " za artikl " + mSifArt)
                    bDobro = False
                    GoTo extNajdiNar
                End If

                mPOsn = bBazaTarifi.ProcOsn

                If resStavki.Fields("Cena").Value Is DBNull.Value = False Then
                    mCena = Convert.ToDecimal(resStavki.Fields("Cena").Value)
                Else
                    mCena = 0
                End If

                mIDanok = 0

                If resStavki.Fields("Rabat").Value Is DBNull.Value = False Then
                    mUces = Convert.ToDecimal(resStavki.Fields("Rabat").Value)
                Else
                    mUces = 0
                End If

                Dim pCeni As Ceni

                bICena = 0

                ' The " " argument selects the first branch of DajCeni for every order.
                pCeni = DajCeni(MojNar.VlIzl, " ", wDanDokCena, wDanMagCena, mCena, mIDanok, mUces, mPOsn, bICena)

                '' zatoa sto na ovaa verzija ne zema so DDV

                pCeni.DokCena = pCeni.DokCena / (1 + (mPOsn / 100))

                mRBr += 1
                ReDim Preserve StavNar(mRBr)

                With StavNar(mRBr)
                    .STRBr = mRBr + 1
                    .STSifra_Art = mSifArt
                    .STPTar = mStvPtar
                    .STPOsn = mPOsn
                    .STPOsnPren = mPOsn
                    ' The absolute quantity is multiplied by MojNar.Znak, so the order decides the
                    ' sign; with a Znak of -1, a source quantity of 5 or -5 both become -5.
                    .STKolic = MojNar.Znak * Math.Abs(Convert.ToDecimal(resStavki.Fields("kolic").Value))
                    .STDokCena = pCeni.DokCena
                    .STMagCena = pCeni.MagCena
                    .STUces = mUces
                    .STDanDokCena = wDanDokCena
                    .STDanMagCena = wDanMagCena
                    .STCenaIznos = "N"
                    .STImeMat = ""
                    .STEdMera = ""
                End With

                resStavki.MoveNext()

            Loop

        End If

extNajdiNar:

        If resStavki.State = ADODB.ObjectStateEnum.adStateOpen Then resStavki.Close()
        cmdStavki = Nothing
        resStavki = Nothing

        NajdiStavNar = bDobro

    End Function


    ''' <summary>
    ''' Existence check for an article code through Podigni in Postoecki mode; the other Ima*
    ''' helpers below follow the same pattern with their own Baza class.
    ''' </summary>
    Private Function ImaSifraArt(ByVal wSifra_art As String) As Boolean

        Dim MyTemp As New BazaArtikl

        ImaSifraArt = MyTemp.Podigni(wSifra_art, PodigniOpcii.Postoecki, Nothing)

    End Function

    Private Function ImaSifraTar(ByVal wSifra_tar As String) As Boolean

        Dim MyTemp As New BazaTarifi

        ImaSifraTar = MyTemp.Podigni(wSifra_tar, PodigniOpcii.Postoecki, Nothing)

    End Function

    ''' <summary>
    ''' Returns the tariff's ProcOsn, or 0 when the tariff is not found, so a missing tariff cannot
    ''' be told apart from a zero rate.
    ''' </summary>
    Private Function TarPosn(ByVal wSifra_tar As String) As Decimal

        Dim MyTemp As New BazaTarifi
        If MyTemp.Podigni(wSifra_tar, PodigniOpcii.Postoecki, Nothing) Then
            TarPosn = MyTemp.ProcOsn
        Else
            TarPosn = 0
        End If

    End Function

    ''' <summary>
    ''' Used by all three imports to confirm a customer exists; each call creates a new BazaKomint.
    ''' </summary>
    Private Function ImaKomint(ByVal wKom As String) As Boolean

        Dim MyTemp As New BazaKomint

        ImaKomint = MyTemp.Podigni(wKom, PodigniOpcii.Postoecki, Nothing)

    End Function

    Private Function ImaOrg(ByVal wOrg As String) As Boolean

        Dim MyTemp As New BazaOrgEd

        ImaOrg = MyTemp.Podigni(wOrg, PodigniOpcii.Postoecki, Nothing)

    End Function

    Private Function ImaDok(ByVal wDok As String) As Boolean
        Dim MyTemp As New BazaTipDok

        ImaDok = MyTemp.Podigni(wDok, PodigniOpcii.Postoecki, Nothing)
    End Function

    Private Function ImaAnalKonto(ByVal wAnalKto As String) As Boolean

        Dim MyTemp As New BazaAnal
        ImaAnalKonto = MyTemp.Podigni(wAnalKto, PodigniOpcii.Postoecki, Nothing)
    End Function

    Private Function ImaPatnik(ByVal wPatnik As String) As Boolean

        Dim MyTemp As New BazaPatnici

        ImaPatnik = MyTemp.Podigni(wPatnik, PodigniOpcii.Postoecki, Nothing)
    End Function

    ''' <summary>
    ''' Builds the document label used in the messages; unit 01, type 306 and number 15 give
    ''' Dok:01-306/15.
    ''' </summary>
    Private Function KaziDok(ByVal wOe As String, ByVal wDok As String, ByVal wBroj As String) As String
        KaziDok = "Dok:" & wOe & "-" & wDok & "/" & wBroj
    End Function

    Private Sub cmdIzlez_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdIzlez.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Attaches a payment document to a batch numbered 1000 plus the day of the year of its date,
    ''' so 5 February gives 1036 and 31 December of a leap year gives 1366. Documents of one date
    ''' with the same Sifra_Nal therefore share a batch. An existing batch is reused; otherwise a
    ''' new one with Sts_kniz "N", dated on the document date, is saved. Returns True only when
    ''' Broj_Nal was set.
    ''' </summary>
    Private Function SrediNalog(ByVal bFindok As BazaFinDok) As Boolean

        Dim iBrNal As Integer = 1000 + bFindok.Datum_Dok.DayOfYear
        Dim grSred As Greski

        Dim bBazaNalozi As New BazaNalozi

        SrediNalog = False

        With bFindok
            ' Found means the batch already exists, possibly created for an earlier payment in
            ' this same import.
            If bBazaNalozi.Podigni(.Sifra_Nal, iBrNal, PodigniOpcii.Postoecki, grSred) Then
                .Broj_Nal = iBrNal
                SrediNalog = True
                GoTo zavrsiGo
            End If

            bBazaNalozi.Odnovo()
            bBazaNalozi.Sifra_Nal = .Sifra_Nal
            bBazaNalozi.Broj_Nal = iBrNal
            bBazaNalozi.Sts_kniz = "N"
            bBazaNalozi.Datum_Nal = bFindok.Datum_Dok

            ' If this save fails too, the result stays False and DajPays skips the payment.
            If bBazaNalozi.Zacuvaj(grSred) Then
                .Broj_Nal = iBrNal
                SrediNalog = True
                GoTo zavrsiGo
            End If

zavrsiGo:
        End With

    End Function


    ''' <summary>
    ''' Computes the document, stock and purchase prices of one item line. With ImaDod " " and VlIzl
    ''' "V", DokCena is Cena, MagCena is PCena, and NabCena is Cena less the discount, also divided
    ''' by 1 + POsn/100 when wDanDokCena is "D". Cena 118, Uces 10 and POsn 18 give 106.2, or 90
    ''' with "D". Other VlIzl values and ImaDod "D" base the purchase price on IDanok, and any other
    ''' ImaDod leaves all three prices 0.
    ''' </summary>
    Private Function DajCeni(ByVal VlIzl As String, ByVal ImaDod As String, ByVal wDanDokCena As String, ByVal wDanMagCena As String, ByVal Cena As Decimal, ByVal PCena As Decimal, ByVal Uces As Decimal, ByVal POsn As Decimal, ByVal IDanok As Decimal) As Ceni

        If ImaDod = " " Then
            If VlIzl = "V" Then
                DajCeni.DokCena = Cena
                DajCeni.MagCena = PCena
                If wDanDokCena = "D" Then
                    DajCeni.NabCena = Cena * (1 - Uces / 100) / (1 + (POsn / 100))
                Else
                    DajCeni.NabCena = Cena * (1 - Uces / 100)
                End If
            Else
                DajCeni.DokCena = Cena
                DajCeni.MagCena = IDanok
                DajCeni.NabCena = IDanok / (1 + (POsn / 100))
            End If
        ElseIf ImaDod = "D" Then
            DajCeni.DokCena = Cena
            DajCeni.MagCena = Cena
            DajCeni.NabCena = IDanok / (1 + (POsn / 100))
        End If

    End Function


    ''' <summary>
    ''' Opens a whole source table as one import step. It resets the result, binds cmd to DbfCn as a
    ''' table command with a 60 second timeout and opens rs with a client-side static cursor, whose
    ''' RecordCount becomes VkZapisi. It also resets stsTekTabela for the new table.
    ''' </summary>
    Private Sub PostaviParametri(ByVal ImeIzvTbl As String, ByRef Rez As UvozRezult, ByRef cmd As ADODB.Command, ByRef rs As ADODB.Recordset)
        Rez.IzvTabela = ImeIzvTbl

        Rez.Uspeh = False
        ' Assigning Nothing to an Integer field sets it to 0.
        Rez.VkZapisi = Nothing
        Rez.PrevZapisi = Nothing

        With cmd
            .ActiveConnection = DbfCn
            .CommandType = ADODB.CommandTypeEnum.adCmdTable
            .CommandText = Rez.IzvTabela
            .CommandTimeout = 60
        End With

        With rs
            .Source = cmd
            ' A client-side cursor gives an exact RecordCount, which is used both for VkZapisi and
            ' for the progress bar's Maximum.
            .CursorLocation = ADODB.CursorLocationEnum.adUseClient
            .CursorType = ADODB.CursorTypeEnum.adOpenStatic

            Try
                .Open()

                Rez.Uspeh = True
                Rez.VkZapisi = .RecordCount

            Catch TrgE As Exception
                ' Any open error, not only a missing file, is reported with this message and
                ' leaves Uspeh False.
                MsgBox("Ja nema datotekata " + Rez.IzvTabela)
                Rez.VkZapisi = Nothing
                Rez.Uspeh = False
            Finally
                Rez.PrevZapisi = Nothing
            End Try

        End With

        With Me.stsTekTabela
            ' After a failed open VkZapisi is 0, so the bar's Maximum becomes 0.
            .Maximum = Rez.VkZapisi
            .Value = Nothing
        End With

    End Sub

    ''' <summary>
    ''' Opens psn_ordi either whole, when Sifra_oe is empty, or filtered to rows whose Broj equals
    ''' OrigBroj; Sifra_dok, Broj_dok and Imadodatna do not change the query. DobroE reports whether
    ''' the open succeeded.
    ''' </summary>
    Private Sub OtvoriSta(ByVal ImeIzvTbl As String, ByRef DobroE As Boolean, ByRef cmd As ADODB.Command, ByRef rs As ADODB.Recordset, ByVal Sifra_oe As String, ByVal Sifra_dok As String, ByVal Broj_dok As String, ByVal Imadodatna As String, ByVal OrigBroj As String)

        DobroE = False

        With cmd
            If Sifra_oe <> "" Then
                .ActiveConnection = DbfCn
                .CommandType = ADODB.CommandTypeEnum.adCmdText
                ' Single quotes in OrigBroj are doubled so the value stays one string literal;
                ' 12'3 becomes Broj='12''3'.
                .CommandText = "SELECT * FROM psn_ordi WHERE " + "Broj='" + Replace(OrigBroj, "'", "''") + "'"
            Else
                .ActiveConnection = DbfCn
                .CommandType = ADODB.CommandTypeEnum.adCmdTable
                .CommandText = ImeIzvTbl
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
            Catch TrgE As Exception
                MsgBox("Ja nema datotekata " + ImeIzvTbl)
                DobroE = False
            End Try

        End With

    End Sub


    ''' <summary>
    ''' Adds one status row per imported table; the row number comes from a Static counter that
    ''' keeps counting across calls on the same form instance.
    ''' </summary>
    Private Sub DodajVoStatus(ByVal Rez As UvozRezult)
        Static q As Integer
        Dim rwi As ListViewItem

        q += 1
        rwi = New ListViewItem(q.ToString)
        Me.lvwStatus.Items.Add(rwi)

        With rwi
            .SubItems.Add(Rez.IzvTabela)
            .SubItems.Add(Rez.KrTabela)
            ' IIf returns Object, so the chosen text is converted back to a String.
            .SubItems.Add(Convert.ToString(IIf(Rez.Uspeh, "Uspeh", "Neuspeh")))
            .SubItems.Add(Rez.VkZapisi.ToString)
            .SubItems.Add(Rez.PrevZapisi.ToString)
            .SubItems.Add(Rez.Vreme.ToString)

            ' Failed tables get a red row, so a run that skipped the deletion batch can be spotted
            ' at a glance.
            If Rez.Uspeh Then
                .BackColor = Color.AntiqueWhite
            Else
                .BackColor = Color.Red
            End If
        End With

        ' Shows the new row at once, before the next table starts.
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Runs the sorting batch from PsionPath in a maximized window and waits until it exits; the
    ''' result is always True.
    ''' </summary>
    Private Function OdDosSredi() As Boolean

        Dim cmd As String
        cmd = PsionPath + "wpsi_sre.bat"
        Shell(cmd, AppWinStyle.MaximizedFocus, True)

        OdDosSredi = True
    End Function

    ''' <summary>
    ''' Runs the deletion batch the same way; cmdPocni_Click calls it only after all three imports
    ''' succeeded and the connection was closed.
    ''' </summary>
    Private Function OdDosBrisi() As Boolean

        Dim cmd As String
        cmd = PsionPath + "wpsi_brs.bat"
        Shell(cmd, AppWinStyle.MaximizedFocus, True)

        OdDosBrisi = True
    End Function

    ''' <summary>
    ''' Runs the preparation batch with Modem as its argument and waits for it; cmdPocni_Click
    ''' passes "N".
    ''' </summary>
    Private Function OdDosPodgotvi(ByVal Modem As String) As Boolean

        Dim cmd As String
        cmd = PsionPath + "wpsi_pra.bat " + Modem
        Shell(cmd, AppWinStyle.MaximizedFocus, True)

        OdDosPodgotvi = True
    End Function

    ''' <summary>
    ''' Prices produced by DajCeni for one item line; any field a branch does not assign stays 0.
    ''' </summary>
    Private Structure Ceni
        Dim DokCena As Decimal
        Dim MagCena As Decimal
        Dim NabCena As Decimal
    End Structure

    ''' <summary>
    ''' Result of one table import, filled by PostaviParametri and the Daj function and shown by
    ''' DodajVoStatus: VkZapisi is the source row count, PrevZapisi the number saved, Vreme the
    ''' elapsed time.
    ''' </summary>
    Private Structure UvozRezult
        Dim IzvTabela As String
        Dim KrTabela As String
        Dim Uspeh As Boolean
        Dim VkZapisi As Integer
        Dim PrevZapisi As Integer
        Dim Vreme As TimeSpan
    End Structure

    ''' <summary>
    ''' Shared, so it can be called without a form instance; reads the psion_path parameter from
    ''' TekParam, trimmed, and falls back to c:\psion\ when it is empty.
    ''' </summary>
    Public Shared Sub OdrediPsionPath(ByRef wPsionPath As String)
        wPsionPath = TekParam.ZemiStr("psion_path").Trim
        If wPsionPath = "" Then
            wPsionPath = "c:\psion\"
        End If
    End Sub

End Class
