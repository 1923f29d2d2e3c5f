' Imports data from a folder of dBASE tables into the application's own record classes, and shows
' progress and per-table results on a fixed dialog. A click on cmdPocni runs OdDosMark and opens
' the shared ADO connection DbfCn from the folder typed in txtPatekaDBF. It then runs DajKomint,
' DajKatart and DajDokr in that fixed order, and each one returns an UvozRezult that DodajVoStatus
' adds as a row in lvwStatus. The order matters because DajKatart and DajDokr check codes against
' BazaKomint records, and DajDokr also checks that each item's article exists, so the earlier
' stages must already have saved those records. DbfCn has to be open before PostaviParametri,
' OtvoriAbar, OtvoriSta, NajdiKodovi or NajdiStavr run, and it is closed and cleared at the end of
' each click. The row loops call DoEvents so the progress bars and labels repaint, which is why
' both buttons are disabled during a run.
Partial Public Class PrevzDbf

    ''' <summary>
    ''' Controls are created in NacrtajEkran after InitializeComponent, so every field that the
    ''' Handles clauses and the import code use is assigned before the form is shown.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        NacrtajEkran()

    End Sub

    ''' <summary>
    ''' Builds and positions every control in code. Because cmdPocni_Click and cmdIzlez_Click use
    ''' Handles, cmdPocni and cmdIzlez must be WithEvents fields, and assigning them here is what
    ''' attaches those handlers.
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
        ' DataView1 needs the ISupportInitialize BeginInit/EndInit pair around its setup; EndInit
        ' comes just before ResumeLayout at the end.
        CType(Me.DataView1, System.ComponentModel.ISupportInitialize).BeginInit()
        ' Layout is suspended while sizes and positions are set, so the form lays out once when
        ' ResumeLayout(False) runs.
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
        ' stsTabeli is driven by setting Value directly from KolkuTabeli in cmdPocni_Click, so
        ' Step is not what moves it during an import.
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
        ' This default folder is the only input to the connection string; cmdPocni_Click puts
        ' whatever the box holds into both DBQ and DefaultDir.
        Me.txtPatekaDBF.Text = "c:\usg1"
        '
        'lvwStatus
        '
        Me.lvwStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        ' Column order must match the order of SubItems.Add in DodajVoStatus: row number, source
        ' table, KrTabela, status, total rows, saved rows, elapsed time.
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
        'PrevzDbf
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(554, 407)
        ' All controls are attached in one AddRange call, inside the SuspendLayout/ResumeLayout
        ' pair.
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.cmdIzlez, Me.lblRecNo, Me.lblKonekcija, Me.lblDir, Me.lvwStatus, Me.txtPatekaDBF, Me.cmdPocni, Me.stsTekTabela, Me.stsTabeli, Me.lblPrevzemam})
        ' A fixed dialog with no maximize or minimize box keeps the hard-coded pixel layout above
        ' intact.
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Prevzemi podatoci od Centrala"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Prevzemi podatoci od Centrala"
        CType(Me.DataView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    ''' <summary>
    ''' Connection shared by every opening routine below; it is created and opened in cmdPocni_Click
    ''' and set to Nothing again before that handler returns, so the other routines work only during
    ''' a click.
    ''' </summary>
    Private DbfCn As ADODB.Connection
    ''' <summary>
    ''' Number of import stages started so far; it is reset to 0 at the start of each run and
    ''' written to stsTabeli.Value.
    ''' </summary>
    Private KolkuTabeli As Integer
    ''' <summary>
    ''' Set at the end of each run from whether the connection opened, not from whether the
    ''' individual tables succeeded.
    ''' </summary>
    Private UspesnoZavrseno As Boolean = False
    ''' <summary>
    ''' Runs the whole import: the external step, connection open, the three stages in dependency
    ''' order, then cleanup and button re-enabling.
    ''' </summary>
    Private Sub cmdPocni_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPocni.Click


        ' OdDosMark returns True in every case, so this exit is never taken. If Shell inside it
        ' throws, the exception leaves this handler before any button is disabled.
        If Not OdDosMark() Then
            Exit Sub
        End If

        ' Both buttons stay disabled while the loops pump messages with DoEvents, so a second
        ' click cannot start another run or close the form mid-import.
        cmdPocni.Enabled = False
        cmdIzlez.Enabled = False

        Dim CnStr As String, IzvorenOK As Boolean
        ' The two placeholders are text-replaced below; the remaining provider and driver settings
        ' are passed through unchanged.
        Const CnString As String = "Provider=MSDASQL.1;Persist Security Info=False;Extended Properties=""DSN=dBASE Files;DBQ=#####;DefaultDir=?????;DriverId=533;MaxBufferSize=2048;PageTimeout=5;"""

        '------- Otvori ja Vistata do Centralnata Baza
        DbfCn = New ADODB.Connection
        CnStr = CnString
        ' If the text box holds folder F, both DBQ=F and DefaultDir=F end up in the string. The
        ' text is inserted as typed, with no trimming or checks.
        CnStr = Replace(CnStr, "#####", Me.txtPatekaDBF.Text)
        CnStr = Replace(CnStr, "?????", Me.txtPatekaDBF.Text)
        DbfCn.ConnectionString = CnStr

        IzvorenOK = False
        Try
            ' Any failure to open is caught below, and IzvorenOK stays False, which skips all
            ' three stages and re-enables cmdPocni.
            DbfCn.Open()
            lblKonekcija.Text = "Se povrzav so (Dbf) podatocite"

            IzvorenOK = True
            ' Lets the connection label repaint before the long, UI-blocking import loops begin.
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            lblKonekcija.Text = "Izvornata (Dbf) Baza e nedostapna"
            MsgBox("Izvornata (Dbf) Baza e nedostapna")
        End Try


        ' Three stages plus one final step: KolkuTabeli reaches 3 after DajDokr, and the last
        ' assignment sets 4 so the bar shows full.
        stsTabeli.Maximum = 4
        KolkuTabeli = 0
        If IzvorenOK = True Then
            Try
                Dim VremeNaPocetok, VremeNaKraj As Date, Rez As UvozRezult
                VremeNaPocetok = Now

                '------------Obrabotka-na-Komintenti-----------
                KolkuTabeli += 1
                stsTabeli.Value = KolkuTabeli
                ' The Daj functions catch row-loop errors themselves, but an exception raised
                ' before their inner Try lands in the Catch below. That skips the remaining stages
                ' and their status rows.
                Rez = DajKomint()
                Call DodajVoStatus(Rez)

                '------------Obrabotka-na-Artikli--------------
                KolkuTabeli += 1
                stsTabeli.Value = KolkuTabeli
                Rez = DajKatart()
                Call DodajVoStatus(Rez)

                '------------Obrabotka-na-Dokument-------------
                KolkuTabeli += 1
                stsTabeli.Value = KolkuTabeli
                Rez = DajDokr()
                Call DodajVoStatus(Rez)

                ' Only reached when all three stages returned without an exception escaping; 3 + 1
                ' = 4 equals Maximum.
                stsTabeli.Value = KolkuTabeli + 1

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try

        End If

        ' Runs on both the success and failure paths. State is compared as an Integer because the
        ' ADO property is numeric.
        If DbfCn IsNot Nothing AndAlso DbfCn.State = CInt(ADODB.ObjectStateEnum.adStateOpen) Then
            DbfCn.Close()
        End If
        DbfCn = Nothing

        ' cmdPocni is re-enabled only when the connection failed, so after a successful run the
        ' import cannot be started again from the same form instance; exit is always re-enabled.
        If IzvorenOK = False Then
            cmdPocni.Enabled = True
        End If

        cmdIzlez.Enabled = True
        UspesnoZavrseno = IzvorenOK

    End Sub
    ''' <summary>
    ''' Copies each row of qw1komin whose Sifra_Kup converts to a positive number into a BazaKomint
    ''' record, loaded through Podigni with PodigniOpcii.PostoiNepostoi and then saved. Only
    ''' successful saves are counted in PrevZapisi. The returned UvozRezult also carries the elapsed
    ''' time and whether the loop finished without an exception.
    ''' </summary>
    Private Function DajKomint() As UvozRezult
        Dim cmd As New ADODB.Command, BazaKom As BazaKomint
        Dim rs As New ADODB.Recordset
        Dim VremeNaPocetok, VremeNaKraj As Date, Rez As UvozRezult
        VremeNaPocetok = Now
        BazaKom = New BazaKomint
        ' PostaviParametri opens the whole table on DbfCn, fills Rez.IzvTabela, Uspeh and
        ' VkZapisi, and sets the maximum of the per-table progress bar.
        Call PostaviParametri("qw1komin", "", Rez, cmd, rs)
        Try
            If Rez.Uspeh = True Then
                ' RecordCount is usable here because PostaviParametri opens the recordset with a
                ' client-side static cursor.
                lblPrevzemam.Text = "Prevzemam Tabela " & Rez.IzvTabela & " so " & rs.RecordCount.ToString & " zapisi."
                ' On an empty table MoveFirst is skipped and EOF is already True, so the loop body
                ' never runs and PrevZapisi stays 0.
                If rs.RecordCount > 0 Then rs.MoveFirst()
                Do While Not rs.EOF
                    ' AbsolutePosition runs from 1 to RecordCount, and stsTekTabela.Maximum was
                    ' set to RecordCount, so the value stays in range up to the last row.
                    stsTekTabela.Value = rs.AbsolutePosition
                    lblRecNo.Text = rs.AbsolutePosition.ToString
                    ' Rows with a null or non-positive code are skipped without a message and are
                    ' not counted.
                    If Not rs.Fields("Sifra_Kup").Value Is System.DBNull.Value Then
                        If Konv.TxtVoInt(Convert.ToString(rs.Fields("Sifra_Kup").Value)) > 0 Then

                            Dim Sifra As String, Greska As Greski
                            ' The trimmed text is the key passed to Podigni; the positive-number
                            ' test above uses the untrimmed value.
                            Sifra = Convert.ToString(rs.Fields("Sifra_Kup").Value).Trim
                            ' The same BazaKom instance serves every row, so Odnovo is called
                            ' before each Podigni.
                            BazaKom.Odnovo()
                            ' Fields are copied only when Podigni returns True; otherwise the row
                            ' is skipped silently and Greska is not reported.
                            If BazaKom.Podigni(Sifra, PodigniOpcii.PostoiNepostoi, Greska) = True Then
                                With BazaKom
                                    ' Reading .Value.ToString turns a null DBF field into an empty
                                    ' string, because DBNull's ToString returns String.Empty.
                                    .ImeKup = rs.Fields("imekup").Value.ToString
                                    ' Fields with no source column are set to empty strings, which
                                    ' overwrites any values an existing record already had.
                                    .ImeKup2 = ""
                                    .Adresa = rs.Fields("adresa").Value.ToString
                                    .Adresa2 = ""
                                    .Posta = rs.Fields("posta").Value.ToString
                                    .SMesto = rs.Fields("smesto").Value.ToString
                                    .Zemja = rs.Fields("zemja").Value.ToString
                                    .Telefon = rs.Fields("telefon").Value.ToString
                                    .Telefon1 = ""
                                    .Fax = rs.Fields("fax").Value.ToString
                                    .EMail = ""
                                    .Web = ""
                                    .Ziro = rs.Fields("ziro").Value.ToString
                                    .Danocen = rs.Fields("danocen").Value.ToString
                                    .Banka = rs.Fields("banka").Value.ToString
                                    .TipKup = ""
                                    .Sifra_Reg = ""


                                    ' PrevZapisi counts only records whose Zacuvaj returned True,
                                    ' so it can be lower than the number of rows that passed the
                                    ' code checks.
                                    If .Zacuvaj(Greska) = True Then
                                        Rez.PrevZapisi += 1
                                    End If

                                End With
                            End If
                        End If
                    End If

                    rs.MoveNext()
                    ' Lets the form repaint progress during the loop; both buttons were disabled
                    ' for that reason.
                    System.Windows.Forms.Application.DoEvents()
                Loop
            Else
                lblPrevzemam.Text = "Ne uspeav da ja otvoram tabelata " & Rez.IzvTabela
            End If
        Catch ex As Exception
            ' An exception ends the loop for this table. PrevZapisi keeps the count saved so far,
            ' and the status row is marked as failed.
            MessageBox.Show(ex.Message & ":" & ex.Source)
            Rez.Uspeh = False
        Finally
            ' The recordset is released here but not closed; the connection itself is closed later
            ' in cmdPocni_Click.
            rs = Nothing
            cmd = Nothing
        End Try
        VremeNaKraj = Now
        ' Vreme covers the whole stage, opening the table included, and is shown in the last
        ' status column.
        Rez.Vreme = VremeNaKraj.Subtract(VremeNaPocetok)
        Return Rez
    End Function
    ''' <summary>
    ''' Imports qw1kikka rows whose Sifra_Art converts to a positive number into BazaArtikl records.
    ''' It first checks that qw1abark can be opened at all. Each row is checked against tariffs,
    ''' subgroups and BazaKomint codes, and the article's bar codes are merged from qw1abark, the
    ''' existing record and the row's own nom column before saving.
    ''' </summary>
    Private Function DajKatart() As UvozRezult
        Dim cmd As New ADODB.Command
        Dim cmdBarKodovi As ADODB.Command
        Dim rs As New ADODB.Recordset
        Dim rsBarKodovi As ADODB.Recordset
        Dim VremeNaPocetok, VremeNaKraj As DateTime
        Dim Rez As UvozRezult, BazaArt As BazaArtikl, OK As Boolean
        cmdBarKodovi = New ADODB.Command
        rsBarKodovi = New ADODB.Recordset
        VremeNaPocetok = Now
        BazaArt = New BazaArtikl
        Call PostaviParametri("qw1kikka", "", Rez, cmd, rs)
        If Rez.Uspeh = True Then
            ' This opens the whole qw1abark table only to prove it is readable; the recordset is
            ' dropped right away, and NajdiKodovi later runs a separate query per article. If it
            ' fails, Uspeh becomes False and no row is imported.
            Call OtvoriAbar("qw1abark", OK, cmdBarKodovi, rsBarKodovi)
            cmdBarKodovi = Nothing
            rsBarKodovi = Nothing
            Rez.Uspeh = OK
        End If
        Try
            If Rez.Uspeh = True Then
                Dim Sifra As String, Nom1 As String
                Dim BarKodovi As ABarKod(), Sifra_Tar As String, Sifra_podg As String, TK_Komint As String, Greska As Greski
                Dim Flag As Boolean, Ime_Art As String

                lblPrevzemam.Text = "Prevzemam Tabela " & Rez.IzvTabela & " so " & rs.RecordCount.ToString & " zapisi."
                If rs.RecordCount > 0 Then rs.MoveFirst()
                Do While Not rs.EOF
                    stsTekTabela.Value = rs.AbsolutePosition
                    lblRecNo.Text = rs.AbsolutePosition.ToString
                    If Convert.ToString(rs.Fields("Sifra_Art").Value).Trim <> "" Then
                        If Konv.TxtVoInt(Convert.ToString(rs.Fields("Sifra_Art").Value)) > 0 Then
                            Sifra = Convert.ToString(rs.Fields("Sifra_Art").Value).Trim
                            ' BarKodovi starts as the codes qw1abark lists for this article; it is
                            ' an empty array when there are none or the query fails.
                            Call NajdiKodovi(Sifra, BarKodovi)
                            Sifra_Tar = rs.Fields("sifra_tar").Value.ToString
                            ' sifra_podg and kto are passed through SrediSifra with width 6 before
                            ' they are looked up.
                            Sifra_podg = SrediSifra(rs.Fields("sifra_podg").Value.ToString, 6)
                            TK_Komint = SrediSifra(rs.Fields("kto").Value.ToString.Trim, 6)
                            ' A kto that converts to 0 is treated as no code at all, and is stored
                            ' empty.
                            If Konv.TxtVoInt(TK_Komint) = 0 Then TK_Komint = ""
                            Ime_Art = rs.Fields("imeart").Value.ToString
                            Nom1 = rs.Fields("nom").Value.ToString.Trim : Flag = True
                            ' A missing tariff is the only check that rejects the row: it shows a
                            ' message for that row, and Flag=False stops everything that follows.
                            If ImaSifraTar(Sifra_Tar) = False Then
                                MsgBox("Ne postoi tarifata " & Sifra_Tar & " za " & Sifra & " " & Ime_Art.Trim) : Flag = False
                            End If
                            ' An unknown subgroup is replaced by the value from DefSifraPodg, and
                            ' an unknown kto is cleared, so neither one blocks the import.
                            If Flag = True AndAlso ImaSifraPodg(Sifra_podg) = False Then Sifra_podg = DefSifraPodg()
                            If Flag = True AndAlso ImaKomint(TK_Komint) = False Then TK_Komint = ""
                            BazaArt.Odnovo()
                            ' Podigni with PostoiNepostoi decides whether this row is written at
                            ' all; when it returns False the row is skipped without a message.
                            If Flag = True AndAlso BazaArt.Podigni(Sifra, PodigniOpcii.PostoiNepostoi, Greska) = True Then
                                With BazaArt
                                    .ProveriIstBarKod = DaNe.Ne
                                    .ImeArt = Ime_Art
                                    .EdM = rs.Fields("edmera").Value.ToString
                                    .SMatUsl = rs.Fields("smatusl").Value.ToString
                                    .Lokacija = rs.Fields("lokacija").Value.ToString
                                    .Sifra_Tar = Sifra_Tar
                                    .Sifra_podg = Sifra_podg
                                    .Kto = TK_Komint
                                    ' These fields have no source column and are reset to fixed
                                    ' defaults, overwriting values an existing article already
                                    ' had.
                                    .PopusMar = "N"
                                    .Tezina = 0
                                    .KolkuDrg = 0
                                    .Imakomerc = 0
                                    .DrgPodel = ""
                                    .Imabroevi = 0
                                    .Dogcena = 0
                                    .Gotcena = 0
                                    ' Numeric columns are read as text and converted with
                                    ' Konv.TxtVoDec, so null fields arrive as empty strings.
                                    .Marza = Konv.TxtVoDec(rs.Fields("proc_marza").Value.ToString)
                                    .SMin_Sost = Konv.TxtVoDec(rs.Fields("smin_sost").Value.ToString)
                                    .SMax_Sost = Konv.TxtVoDec(rs.Fields("smax_sost").Value.ToString)
                                    .SOpt_Sost = Konv.TxtVoDec(rs.Fields("sopt_sost").Value.ToString)

                                    ' Merge order: the qw1abark codes first, then codes already on
                                    ' the record, then the record's own Nom, then the row's nom.
                                    ' Example: qw1abark {A,B}, record {B,C}, Nom C, row nom D
                                    ' gives {A,B,C,D}.
                                    MergajKodovi(BarKodovi, .BarKodovi)
                                    MergajEdenKod(BarKodovi, .Nom)
                                    MergajEdenKod(BarKodovi, Nom1)
                                    ' The merged array replaces the record's bar codes before
                                    ' saving; ProveriIstBarKod was set to DaNe.Ne above.
                                    .BarKodovi = BarKodovi

                                    If .Zacuvaj(Greska) = True Then
                                        Rez.PrevZapisi += 1
                                    End If
                                End With
                            End If
                        End If
                    End If
                    rs.MoveNext()
                    System.Windows.Forms.Application.DoEvents()
                Loop
            Else
                lblPrevzemam.Text = "Ne uspeav da ja otvoram tabelata " & Rez.IzvTabela
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Rez.Uspeh = False
        Finally
            rs = Nothing
            cmd = Nothing
            rsBarKodovi = Nothing
            cmdBarKodovi = Nothing
        End Try
        VremeNaKraj = Now
        Rez.Vreme = VremeNaKraj.Subtract(VremeNaPocetok)
        Return Rez
    End Function
    ''' <summary>
    ''' Appends one code to NoviKodovi unless it is blank or already present. Both sides are
    ''' compared trimmed, so " X " and "X" count as the same code. The array is passed ByRef and
    ''' grows by one through ReDim Preserve.
    ''' </summary>
    Private Sub MergajEdenKod(ByRef NoviKodovi() As ABarKod, ByVal wNom1 As String)
        Dim i As Integer
        Dim MaxNov As Integer
        Dim Flag As Boolean
        ' An array created with ReDim (-1) has upper bound -1, so the search loop does not run and
        ' the code is simply appended as element 0.
        MaxNov = UBound(NoviKodovi)
        Dim Nom1 As String

        Nom1 = wNom1.Trim

        Flag = False
        For i = 0 To MaxNov
            If NoviKodovi(i).Nom.Trim = Nom1 Then Flag = True : Exit For
        Next
        If Flag = False Then
            If Nom1.Trim <> "" Then
                MaxNov = MaxNov + 1
                ReDim Preserve NoviKodovi(MaxNov)
                ' Example: with {A,B} and wNom1 " C ", MaxNov goes from 1 to 2 and the array
                ' becomes {A,B,C}; with wNom1 "B" it is left unchanged.
                NoviKodovi(MaxNov).Nom = Nom1
            End If
        End If
    End Sub
    ''' <summary>
    ''' Appends each non-blank, trimmed code from TekovniKodovi that NoviKodovi does not already
    ''' hold. MaxNov grows as codes are added, so later entries are also checked against codes
    ''' appended earlier in this call, and repeats within TekovniKodovi collapse to one.
    ''' </summary>
    Private Sub MergajKodovi(ByRef NoviKodovi() As ABarKod, ByVal TekovniKodovi() As ABarKod)
        Dim n, k, MaxNov, MaxKod As Integer
        MaxNov = UBound(NoviKodovi)
        MaxKod = UBound(TekovniKodovi)
        Dim NoviKod As String
        Dim jang2 As Boolean = False

        For n = 0 To MaxKod
            NoviKod = TekovniKodovi(n).Nom.Trim
            jang2 = False
            For k = 0 To MaxNov
                ' Only the incoming code is trimmed here; the existing entries are compared as
                ' stored.
                If NoviKodovi(k).Nom = NoviKod Then jang2 = True : Exit For
            Next
            If jang2 = False Then
                If NoviKod.Trim <> "" Then
                    MaxNov = MaxNov + 1
                    ReDim Preserve NoviKodovi(MaxNov)
                    NoviKodovi(MaxNov).Nom = NoviKod
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Queries qw1abark for one article's codes and returns them ByRef as an array of the
    ''' non-blank, trimmed nom values. The array is always reset, so a failed query or no rows
    ''' yields an empty array with upper bound -1.
    ''' </summary>
    Private Sub NajdiKodovi(ByVal Sifra_Art As String, ByRef BarKodovite() As ABarKod)
        Dim cmd As New ADODB.Command
        Dim rs As New ADODB.Recordset
        Dim Ord As Integer, BarKod As ABarKod
        ' Ord holds the last filled index; starting at -1 makes the first code go to index 0.
        Ord = -1
        Dim DobroE As Boolean
        Call OtvoriAbar("qw1abark", DobroE, cmd, rs, Sifra_Art)
        ReDim BarKodovite(-1)
        If DobroE = True Then
            If rs.RecordCount > 0 Then rs.MoveFirst()
            Do While Not rs.EOF
                Dim Nom1 As String
                Nom1 = rs.Fields("nom").Value.ToString.Trim
                If Nom1 <> "" Then
                    Ord = Ord + 1
                    ReDim Preserve BarKodovite(Ord)
                    BarKod.Nom = Nom1
                    BarKodovite(Ord) = BarKod
                End If
                rs.MoveNext()
            Loop
        End If
        ' The recordset is closed only if OtvoriAbar managed to open it.
        If rs.State <> ADODB.ObjectStateEnum.adStateClosed Then rs.Close()
        cmd = Nothing
        rs = Nothing
    End Sub
    ''' <summary>
    ''' Holds the three per-item prices that DajCeni computes and NajdiStavr copies into each item.
    ''' </summary>
    Private Structure Ceni
        Friend DokCena As Decimal
        Friend MagCena As Decimal
        Friend NabCena As Decimal
    End Structure

    ''' <summary>
    ''' Imports document headers from qw1dokr together with their items from qw1stavr. Each header
    ''' passes an ImaGreska gate: key fields, the type code prefix and Imadodatna; then the
    ''' referenced type, konto, units, BazaKomint code and traveller code; and finally a duplicate
    ''' check. The BazaDokr is then filled, its items are loaded by NajdiStavr, totals are computed
    ''' and the record is saved. Most failed checks show a message; a failed row is skipped and the
    ''' loop goes on.
    ''' </summary>
    Private Function DajDokr() As UvozRezult
        Dim cmd As New ADODB.Command
        Dim cmdStavki As ADODB.Command
        Dim rs As New ADODB.Recordset
        Dim rsStavki As ADODB.Recordset
        Dim VremeNaPocetok, VremeNaKraj As DateTime
        Dim Rez As UvozRezult
        Dim ImaStavki As Boolean
        cmdStavki = New ADODB.Command
        rsStavki = New ADODB.Recordset
        VremeNaPocetok = Now
        Dim MojDokr As BazaDokr
        MojDokr = New BazaDokr
        Dim MojaTipDok As BazaTipDok
        MojaTipDok = New BazaTipDok
        Call PostaviParametri("qw1dokr", "", Rez, cmd, rs)
        If Rez.Uspeh = True Then
            ' Opens the whole qw1stavr table only to prove it is readable; the recordset is
            ' dropped, and NajdiStavr later queries the items of each document separately.
            Call OtvoriSta("qw1stavr", ImaStavki, cmdStavki, rsStavki, "", "", "", "")
            cmdStavki = Nothing
            rsStavki = Nothing
            Rez.Uspeh = ImaStavki
        End If

        Try
            If Rez.Uspeh = True Then
                Dim ImaGreska As Boolean
                Dim Stavkite() As Stavr
                Dim Sifra_oe, Sifra_Dok, Broj_dok, DanDokCena, DanMagCena, Imadodatna, Sifra_prim As String, Greska As Greski
                Dim Sifra_Kup, Sifra_Pat, Kto, Dangols As String
                Dim MojGreska As Greski
                lblPrevzemam.Text = "Prevzemam Tabela " & Rez.IzvTabela & " so " & rs.RecordCount.ToString & " zapisi."

                If rs.RecordCount > 0 Then rs.MoveFirst()
                Do While Not rs.EOF
                    stsTekTabela.Value = rs.AbsolutePosition
                    lblRecNo.Text = rs.AbsolutePosition.ToString

                    ImaGreska = False
                    ' Rows missing any part of the document key are rejected without a message.
                    If rs.Fields("Sifra_OE").Value Is System.DBNull.Value OrElse rs.Fields("Sifra_Dok").Value Is System.DBNull.Value OrElse _
                       rs.Fields("Broj_dok").Value Is System.DBNull.Value Then
                        ImaGreska = True
                    Else
                        Sifra_oe = Convert.ToString(rs.Fields("sifra_oe").Value)
                        Sifra_Dok = Convert.ToString(rs.Fields("sifra_dok").Value)
                        Broj_dok = Convert.ToString(rs.Fields("broj_dok").Value)

                        ' Rejected without a message.
                        If Sifra_Dok.StartsWith("90") Then
                            'Ova ne va<i - Nivelacija ima drug ²Colona za odreduvanje VlezIzlez
                            'Sifra_Dok="90" ------ ova zna~i Nivelacija - 
                            '                              trgovija na malo, seriski ili trgovija na malo, bez serija
                            ImaGreska = True

                        ElseIf rs.Fields("imadodatna") Is System.DBNull.Value Then
                            Imadodatna = " "
                            Sifra_prim = ""
                        Else
                            ' After Trim a blank value becomes "", which is normalised to " ". "D"
                            ' takes the second unit from sifra_prim, and any other value rejects
                            ' the row.
                            Imadodatna = Convert.ToString(rs.Fields("imadodatna").Value).Trim
                            If Imadodatna = "D" Then
                                Sifra_prim = Convert.ToString(rs.Fields("sifra_prim").Value)
                            ElseIf Imadodatna = " " Then
                                Sifra_prim = ""
                            ElseIf Imadodatna = "" Then
                                Imadodatna = " "
                                Sifra_prim = ""
                            Else
                                ImaGreska = True
                            End If
                        End If
                    End If

                    If ImaGreska = False Then
                        If rs.Fields("sifra_kup") Is System.DBNull.Value Then
                            Sifra_Kup = ""

                        Else
                            Sifra_Kup = Convert.ToString(rs.Fields("sifra_kup").Value).Trim
                            ' "000000" stands for no code. The BazaKomint code is also cleared
                            ' whenever Imadodatna is not " ", so only documents without the "D"
                            ' flag keep it.
                            If Sifra_Kup = "000000" Then
                                Sifra_Kup = ""
                            ElseIf Imadodatna <> " " Then
                                Sifra_Kup = ""
                            End If
                        End If
                        If rs.Fields("kto") Is System.DBNull.Value Then
                            Kto = ""
                        Else
                            Kto = Convert.ToString(rs.Fields("kto").Value).Trim
                            If Kto = "000000" Then Kto = ""
                        End If
                        ' ToString makes a null sifra_pat an empty string, and "000" is likewise
                        ' cleared; an empty code skips the ImaPatnik check below.
                        Sifra_Pat = rs.Fields("sifra_pat").Value.ToString
                        If Sifra_Pat = "000" Then Sifra_Pat = ""
                    End If

                    ' This lookup runs even when ImaGreska is already set. On success
                    ' MojaTipDok.Vl_Izl feeds OdrDanCena; on failure it shows a message and
                    ' rejects the row.
                    If MojaTipDok.Podigni(Sifra_Dok, PodigniOpcii.Postoecki, Greska) = False Then
                        MsgBox(modPrv.resTek.GetStrRob("nepostoi") & " " & modPrv.resTek.GetStrRob("m-TipDok") & " " & Sifra_Dok) 'Ne postoi tip dok 
                        ImaGreska = True
                    End If

                    If ImaGreska = False Then
                        ' kto is required: an empty value or one that ImaAnalKonto does not find
                        ' rejects the row. Each later check runs only while no earlier one failed,
                        ' so a row gets at most one of these messages.
                        If Kto = "" OrElse ImaAnalKonto(Kto) = False Then
                            MsgBox(KaziDok(Sifra_oe, Sifra_Dok, Broj_dok) & " " & modPrv.resTek.GetStrRob("nepostoi") & " " & modPrv.resTek.GetStrRob("m-kto_anal") & " " & Kto)
                            ImaGreska = True
                        End If
                    End If
                    If ImaGreska = False Then
                        If ImaOrg(Sifra_oe) = False Then
                            MsgBox(KaziDok(Sifra_oe, Sifra_Dok, Broj_dok) & " " & modPrv.resTek.GetStrRob("nepostoi") & " " & modPrv.resTek.GetStrRob("m-SifOE") & " " & Sifra_oe)
                            ImaGreska = True
                        End If
                    End If
                    If ImaGreska = False Then
                        ' The second unit is checked only for "D" documents, the only case in
                        ' which Sifra_prim is filled.
                        If Sifra_prim <> "" Then
                            If ImaOrg(Sifra_prim) = False Then
                                MsgBox(KaziDok(Sifra_oe, Sifra_Dok, Broj_dok) & " " & modPrv.resTek.GetStrRob("nepostoi") & " " & modPrv.resTek.GetStrRob("m-SifOE") & " " & Sifra_prim)
                                ImaGreska = True
                            End If
                        End If
                    End If
                    If ImaGreska = False Then
                        If Sifra_Kup <> "" Then
                            If ImaKomint(Sifra_Kup) = False Then
                                MsgBox(KaziDok(Sifra_oe, Sifra_Dok, Broj_dok) & " " & modPrv.resTek.GetStrRob("nepostoi") & " " & modPrv.resTek.GetStrRob("m-komint") & " " & Sifra_Kup)
                                ImaGreska = True
                            End If
                        End If
                    End If
                    If ImaGreska = False Then
                        If Sifra_Pat <> "" Then
                            If ImaPatnik(Sifra_Pat) = False Then
                                MsgBox(KaziDok(Sifra_oe, Sifra_Dok, Broj_dok) & " " & modPrv.resTek.GetStrRob("nepostoi") & " " & modPrv.resTek.GetStrRob("m-patnik") & " " & Sifra_Pat)
                                ImaGreska = True
                            End If
                        End If
                    End If

                    If ImaGreska = False Then
                        Dangols = rs.Fields("dangols").Value.ToString
                        ' OdrDanCena turns characters of dangols, the type's Vl_Izl and Imadodatna
                        ' into the two flags that DajCeni and the items use.
                        Call OdrDanCena(DanDokCena, DanMagCena, Dangols, MojaTipDok.Vl_Izl, Imadodatna)

                        ' ForsNov is turned off for the existence probe. Podigni with Postoecki
                        ' returning True means the document already exists, and it is rejected as
                        ' a duplicate rather than overwritten.
                        MojDokr.ForsNov = False
                        MojGreska.ImaException = False
                        If MojDokr.Podigni(Sifra_oe, Sifra_Dok, Broj_dok, Sifra_prim, Imadodatna, PodigniOpcii.Postoecki, MojGreska) = True Then
                            MsgBox(KaziDok(Sifra_oe, Sifra_Dok, Broj_dok) & " veke postoi i nema da bide prevzemen")
                            ImaGreska = True
                        End If
                        ' An exception reported through MojGreska rejects the row even when
                        ' Podigni returned False.
                        If MojGreska.ImaException = True Then
                            MsgBox(KaziDok(Sifra_oe, Sifra_Dok, Broj_dok) & " nema da bide prevzemen")
                            ImaGreska = True
                        End If
                        MojDokr.ForsNov = True
                    End If

                    If ImaGreska = False Then
                        With MojDokr
                            ' Odnovo clears the object after the probe, and ForsNov is set to True
                            ' again after that so the save creates a new document.
                            .Odnovo()
                            .ForsNov = True
                            .Sifra_oe = Sifra_oe
                            .Sifra_dok = Sifra_Dok
                            .Broj_dok = Broj_dok
                            .Sifra_prim = Sifra_prim
                            .Imadodatna = Imadodatna
                            .Sifra_Kup = Sifra_Kup
                            .Broj_nal = 0
                            .Identif_Br = rs.Fields("identif_br").Value.ToString
                            .Ispratnica = ""
                            .Opis = rs.Fields("opis").Value.ToString
                            .Sifra_Obj = ""
                            ' A null datum_dok, uces, kasa or rok makes Convert throw, which ends
                            ' the whole qw1dokr loop in the Catch below rather than just skipping
                            ' this row.
                            .Datum_dok = Convert.ToDateTime(rs.Fields("datum_dok").Value)
                            .Uces = Convert.ToDecimal(rs.Fields("uces").Value)
                            .Kasa = Convert.ToDecimal(rs.Fields("kasa").Value)
                            .KasaPoDDV = 0
                            .Rok = Convert.ToInt32(rs.Fields("rok").Value)
                            .Sifra_Pat = Sifra_Pat
                            .SerBr = ""
                            .Kto = Kto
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
                            .DanDokCena = DanDokCena
                            .DanMagCena = DanMagCena
                            .CenaIznos = ""
                            .ProcMarza = 0
                            .TekstPosle = ""
                            .TekstPred = ""
                            .Kod_Danok = ""
                        End With
                    End If

                    If ImaGreska = False Then
                        ' Any unknown article or tariff among the items rejects the whole
                        ' document; the partly filled Stavkite is then not used.
                        ImaGreska = Not NajdiStavr(Sifra_oe, Sifra_Dok, Broj_dok, Imadodatna, DanDokCena, DanMagCena, MojDokr, Stavkite)
                    End If
                    If ImaGreska = False Then
                        MojDokr.Stavki = Stavkite
                        ' Totals are computed only after Stavki holds this document's items, using
                        ' the same two flags that priced them.
                        MojDokr.NajdiSmestiZbirovi(DanDokCena, DanMagCena, "")
                    End If

                    If ImaGreska = False Then
                        ' Only documents whose Zacuvaj returned True are counted in PrevZapisi.
                        If MojDokr.Zacuvaj(MojGreska) = True Then
                            Rez.PrevZapisi += 1
                        End If
                    End If

                    rs.MoveNext()
                    System.Windows.Forms.Application.DoEvents()
                Loop
            Else
                lblPrevzemam.Text = "Ne uspeav da ja otvoram tabelata " & Rez.IzvTabela
            End If
        Catch ex As Exception
            ' The message gives the count saved so far, the recordset position and broj_dok, so
            ' the failing row can be located; the loop stops here for all remaining rows.
            MessageBox.Show(ex.Message & ":" & Rez.PrevZapisi.ToString & ":" & rs.AbsolutePosition & ":" & Convert.ToString(rs.Fields("Broj_dok").Value))
            Rez.Uspeh = False
        Finally
            rs = Nothing
            cmd = Nothing
            rsStavki = Nothing
            cmdStavki = Nothing
        End Try

        VremeNaKraj = Now
        Rez.Vreme = VremeNaKraj.Subtract(VremeNaPocetok)
        Return Rez
    End Function
    ''' <summary>
    ''' Loads the items of one document from qw1stavr and builds the Stavr array passed ByRef. It
    ''' stops at the first item whose article or tariff is unknown and returns False. Null numeric
    ''' fields become 0, except POsn, which falls back to the tariff's ProcOsn. Prices come from
    ''' DajCeni, and quantities take their sign from MojDokr.Znak.
    ''' </summary>
    Private Function NajdiStavr(ByVal Sifra_oe As String, ByVal Sifra_dok As String, ByVal Broj_dok As String, _
                                ByVal Imadodatna As String, ByVal wDanDokCena As String, ByVal wDanMagCena As String, _
                                ByVal MojDokr As BazaDokr, ByRef Stavkite() As Stavr) As Boolean
        Dim cmd As New ADODB.Command
        Dim rs As New ADODB.Recordset
        Dim Ordinal As Integer
        Dim DobroE As Boolean = True
        Ordinal = -1
        ' OtvoriSta resets DobroE to False first, so its True initial value does not survive a
        ' failed open.
        Call OtvoriSta("qw1stavr", DobroE, cmd, rs, Sifra_oe, Sifra_dok, Broj_dok, Imadodatna)
        ' Starting from an empty array means a document with no items returns True with zero
        ' entries.
        ReDim Stavkite(-1)

        If DobroE = True Then
            If rs.RecordCount > 0 Then rs.MoveFirst()
            Do While Not rs.EOF
                Dim cena, ProdCena As Decimal
                Dim Uces, IDanok, MojaPOsn As Decimal
                Dim Vr_Ceni As Ceni, Sifra_Art As String, Sifra_tar As String
                Sifra_Art = rs.Fields("Sifra_art").Value.ToString
                If Not ImaSifraArt(Sifra_Art) Then
                    MsgBox(KaziDok(MojDokr.Sifra_oe, MojDokr.Sifra_dok, MojDokr.Broj_dok) & " " & modPrv.resTek.GetStrRob("nepostoi") & " " & modPrv.resTek.GetStrRob("m-sifart") & " " & Sifra_Art)
                    DobroE = False
                    Exit Do
                Else
                    Sifra_tar = rs.Fields("Ptar").Value.ToString
                    If Not ImaSifraTar(Sifra_tar) Then
                        MsgBox(KaziDok(MojDokr.Sifra_oe, MojDokr.Sifra_dok, MojDokr.Broj_dok) & " " & modPrv.resTek.GetStrRob("nepostoi") & " " & modPrv.resTek.GetStrRob("m-SifTar") & " " & Sifra_tar & " za artikl " & Sifra_Art)
                        DobroE = False
                        Exit Do
                    End If
                    If rs.Fields("Cena").Value Is System.DBNull.Value Then
                        cena = 0
                    Else
                        cena = Convert.ToDecimal(rs.Fields("Cena").Value)
                    End If
                    If rs.Fields("Prod_Cena").Value Is System.DBNull.Value Then
                        ProdCena = 0
                    Else
                        ProdCena = Convert.ToDecimal(rs.Fields("Prod_Cena").Value)
                    End If
                    If rs.Fields("Uces").Value Is System.DBNull.Value Then
                        Uces = 0
                    Else
                        Uces = Convert.ToDecimal(rs.Fields("Uces").Value)
                    End If
                    If rs.Fields("POsn").Value Is System.DBNull.Value Then
                        ' When the item has no POsn of its own, the value comes from the tariff
                        ' found above, or 0 if the lookup fails.
                        MojaPOsn = TarPosn(Sifra_tar)
                    Else
                        MojaPOsn = Convert.ToDecimal(rs.Fields("POsn").Value)
                    End If
                    If rs.Fields("IDanok").Value Is System.DBNull.Value Then
                        IDanok = 0
                    Else
                        IDanok = Convert.ToDecimal(rs.Fields("IDanok").Value)
                    End If

                    ' The prices depend on direction, Imadodatna and the two flags; see DajCeni
                    ' for the formulas.
                    Vr_Ceni = DajCeni(MojDokr.VlIzl, Imadodatna, wDanDokCena, wDanMagCena, cena, ProdCena, Uces, MojaPOsn, IDanok)

                    Ordinal = Ordinal + 1
                    ReDim Preserve Stavkite(Ordinal)
                    With Stavkite(Ordinal)
                        ' Item numbers are 1-based while the array index is 0-based.
                        .STRBr = Ordinal + 1
                        .STVlIzl = MojDokr.VlIzl
                        .STSifra_Art = Sifra_Art
                        .STPTar = Sifra_tar
                        .STPOsn = MojaPOsn
                        .STPOsnPren = MojaPOsn
                        .STDobav = ""
                        ' The source sign is dropped and MojDokr.Znak supplies it: kolic -3 with
                        ' Znak 1 gives 3, and kolic 3 with Znak -1 gives -3. A null kolic makes
                        ' Convert throw.
                        .STKolic = MojDokr.Znak * Math.Abs(Convert.ToDecimal(rs.Fields("kolic").Value))
                        .STDokCena = Vr_Ceni.DokCena
                        .STMagCena = Vr_Ceni.MagCena
                        .STNabCena = Vr_Ceni.NabCena
                        .STUces = Uces
                        .STDanDokCena = wDanDokCena
                        .STDanMagCena = wDanMagCena
                        .STCenaIznos = "N"
                        .STKod_Danok = "D"
                        .STKontrSer = ""
                        .STTros = ""
                        .STImeMat = ""
                        .STEdMera = ""
                    End With
                End If
                rs.MoveNext()
            Loop
        End If
        If rs.State <> ADODB.ObjectStateEnum.adStateClosed Then rs.Close()
        cmd = Nothing
        rs = Nothing
        Return DobroE
    End Function
    ''' <summary>
    ''' Existence check: a fresh BazaArtikl is loaded with Postoecki, and any error detail in Greska
    ''' is discarded.
    ''' </summary>
    Private Function ImaSifraArt(ByVal wSifra_art As String) As Boolean
        Dim ObArtikli As BazaArtikl, Greska As Greski
        ObArtikli = New BazaArtikl
        Return ObArtikli.Podigni(wSifra_art, PodigniOpcii.Postoecki, Greska)
    End Function
    Private Function ImaSifraTar(ByVal wSifra_tar As String) As Boolean
        Dim obTarifa As BazaTarifi, Greska As Greski
        obTarifa = New BazaTarifi
        Return obTarifa.Podigni(wSifra_tar, PodigniOpcii.Postoecki, Greska)
    End Function
    ''' <summary>
    ''' Returns the tariff's ProcOsn, or 0 when the tariff cannot be loaded.
    ''' </summary>
    Private Function TarPosn(ByVal wSifra_tar As String) As Decimal
        Dim obTarifa As BazaTarifi, Greska As Greski
        obTarifa = New BazaTarifi
        If obTarifa.Podigni(wSifra_tar, PodigniOpcii.Postoecki, Greska) = True Then
            Return obTarifa.ProcOsn
        Else
            Return 0
        End If
    End Function
    Private Function ImaSifraPodg(ByVal wSifra_podg As String) As Boolean
        Dim obPodgr As BazaPodgrupi, Greska As Greski
        obPodgr = New BazaPodgrupi
        Return obPodgr.Podigni(wSifra_podg, PodigniOpcii.Postoecki, Greska)
    End Function
    ''' <summary>
    ''' Fallback for an unknown subgroup code in DajKatart: returns whatever NarZapis.Nareden gives
    ''' for "Podgrupi" with width 6.
    ''' </summary>
    Private Function DefSifraPodg() As String
        Return NarZapis.Nareden("Podgrupi", 6, "", "Sleden", False, "")
    End Function
    ''' <summary>
    ''' Used by both DajKatart and DajDokr, so BazaKomint codes saved earlier by DajKomint in the
    ''' same run are already visible here.
    ''' </summary>
    Private Function ImaKomint(ByVal wKom As String) As Boolean
        Dim obKomint As BazaKomint, Greska As Greski
        obKomint = New BazaKomint
        Return obKomint.Podigni(wKom, PodigniOpcii.Postoecki, Greska)
    End Function
    Private Function ImaOrg(ByVal wOrg As String) As Boolean
        Dim bazOrgEd As BazaOrgEd, Greska As Greski
        bazOrgEd = New BazaOrgEd
        Return bazOrgEd.Podigni(wOrg, PodigniOpcii.Postoecki, Greska)
    End Function
    Private Function ImaDok(ByVal wDok As String) As Boolean
        Dim bazDok As BazaTipDok, Greska As Greski
        bazDok = New BazaTipDok
        Return bazDok.Podigni(wDok, PodigniOpcii.Postoecki, Greska)
    End Function
    Private Function ImaAnalKonto(ByVal wAnalKto As String) As Boolean
        Dim bazAnal As BazaAnal, Greska As Greski
        bazAnal = New BazaAnal
        Return bazAnal.Podigni(wAnalKto, PodigniOpcii.Postoecki, Greska)
    End Function
    Private Function ImaPatnik(ByVal wPatnik As String) As Boolean
        Dim BazaPat As BazaPatnici, Greska As Greski
        BazaPat = New BazaPatnici
        Return BazaPat.Podigni(wPatnik, PodigniOpcii.Postoecki, Greska)
    End Function
    ''' <summary>
    ''' Prefixes "Dok:" to UnvFormat.OeDokBroj's text; every per-document message in DajDokr and
    ''' NajdiStavr starts with it.
    ''' </summary>
    Private Function KaziDok(ByVal wOe As String, ByVal wDok As String, ByVal wBroj As String) As String
        Return "Dok:" & UnvFormat.OeDokBroj(wOe, wDok, wBroj)
    End Function

    Private Sub cmdIzlez_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdIzlez.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Sets the two flags ByRef from dangols. DanDokCena is always character 0. DanMagCena is
    ''' character 3 only for documents with no "D" flag and Vl_Izl "V", and "D" otherwise. Example:
    ''' "DxxN" with "V" gives "D" and "N". Shorter strings make Substring throw, and other
    ''' Imadodatna values leave both flags untouched.
    ''' </summary>
    Private Sub OdrDanCena(ByRef wDanDokCena As String, ByRef wDanMagCena As String, ByVal wDangolS As String, ByVal wVl_Izl As String, ByVal wImaDodatna As String)
        If wImaDodatna = " " OrElse wImaDodatna = "" Then
            If wVl_Izl = "V" Then
                wDanDokCena = wDangolS.Substring(0, 1)
                wDanMagCena = wDangolS.Substring(3, 1)
            Else
                wDanDokCena = wDangolS.Substring(0, 1)
                wDanMagCena = "D"
            End If
        ElseIf wImaDodatna = "D" Then
            wDanDokCena = wDangolS.Substring(0, 1)
            wDanMagCena = "D"
        End If
    End Sub
    ''' <summary>
    ''' Returns document, stock and purchase prices for one item. Only " " and "D" are handled, so
    ''' any other ImaDod returns all zeros. Example, no flag, "V", Cena 100, Uces 10, POsn 18: with
    ''' flag "D", NabCena = 100*0.9/1.18 ≈ 76.27; otherwise 90. Outgoing or "D" documents take
    ''' NabCena from IDanok/(1+POsn/100), e.g. 118/1.18 = 100.
    ''' </summary>
    Private Function DajCeni(ByVal VlIzl As String, ByVal ImaDod As String, ByVal wDanDokCena As String, ByVal wDanMagCena As String, ByVal Cena As Decimal, ByVal PCena As Decimal, ByVal Uces As Decimal, ByVal POsn As Decimal, ByVal IDanok As Decimal) As Ceni
        If ImaDod = " " Then
            If VlIzl = "V" Then
                DajCeni.DokCena = Cena
                DajCeni.MagCena = PCena
                If wDanDokCena = "D" Then
                    DajCeni.NabCena = Cena * (1 - Uces / 100) / (1 + POsn / 100)
                Else
                    DajCeni.NabCena = Cena * (1 - Uces / 100)
                End If
            Else
                DajCeni.DokCena = Cena
                DajCeni.MagCena = IDanok
                DajCeni.NabCena = IDanok / (1 + POsn / 100)
            End If
        ElseIf ImaDod = "D" Then
            DajCeni.DokCena = Cena
            DajCeni.MagCena = Cena
            DajCeni.NabCena = IDanok / (1 + POsn / 100)
        End If
    End Function
    ''' <summary>
    ''' Result of one import stage as shown by DodajVoStatus. KrTabela is left empty by every
    ''' function here, so that status column stays blank.
    ''' </summary>
    Private Structure UvozRezult
        Friend IzvTabela As String
        Friend KrTabela As String
        Friend Uspeh As Boolean
        Friend VkZapisi As Integer
        Friend PrevZapisi As Integer
        Friend Vreme As TimeSpan
    End Structure
    ''' <summary>
    ''' Opens the named table on DbfCn as a table-type command into rs, then records the outcome in
    ''' Rez. cmd and rs must already be created, because only their properties are set here. The
    ''' client-side static cursor makes RecordCount valid, and that count becomes VkZapisi and the
    ''' progress maximum.
    ''' </summary>
    Private Sub PostaviParametri(ByVal ImeIzvTbl As String, ByVal Ime_Proc As String, ByRef Rez As UvozRezult, ByRef cmd As ADODB.Command, ByRef rs As ADODB.Recordset)

        Rez.IzvTabela = ImeIzvTbl : Rez.Uspeh = False : Rez.VkZapisi = 0 : Rez.PrevZapisi = 0
        With cmd
            .ActiveConnection = DbfCn
            .CommandType = ADODB.CommandTypeEnum.adCmdTable
            .CommandText() = Rez.IzvTabela
            .CommandTimeout = 60
        End With

        With rs
            .Source = cmd
            .CursorLocation = ADODB.CursorLocationEnum.adUseClientBatch
            .CursorType = ADODB.CursorTypeEnum.adOpenStatic
            Try
                ' A failed open shows a message instead of throwing, so the caller only has to
                ' test Rez.Uspeh.
                .Open(, , ADODB.CursorTypeEnum.adOpenUnspecified, ADODB.LockTypeEnum.adLockUnspecified, -1)
                Rez.Uspeh = True
                Rez.VkZapisi = .RecordCount
            Catch ex As Exception
                MsgBox("Ja nema datotekata " & Rez.IzvTabela)
                Rez.VkZapisi = 0
                Rez.Uspeh = False
            Finally
                Rez.PrevZapisi = 0
            End Try
        End With
        With stsTekTabela
            ' After a failed open Maximum becomes 0; the callers then skip their loops, so Value
            ' is never raised above it.
            .Maximum = Rez.VkZapisi
            .Value = 0
        End With
    End Sub
    ''' <summary>
    ''' With Sifra_Art it runs a SELECT of nom for that one article; without it, it opens the whole
    ''' table named by ImeIzvTbl. Quotes in the code are doubled, so O'1 becomes 'O''1' in the WHERE
    ''' clause. DobroE reports whether the open succeeded.
    ''' </summary>
    Private Sub OtvoriAbar(ByVal ImeIzvTbl As String, ByRef DobroE As Boolean, ByRef cmd As ADODB.Command, ByRef rs As ADODB.Recordset, Optional ByVal Sifra_Art As String = "")
        DobroE = False
        With cmd
            If Sifra_Art <> "" Then
                .ActiveConnection = DbfCn
                .CommandType = ADODB.CommandTypeEnum.adCmdText
                .CommandText() = "SELECT nom FROM qw1abark WHERE Sifra_Art='" & Replace(Sifra_Art, "'", "''") & "'"
            Else
                .ActiveConnection = DbfCn
                .CommandType = ADODB.CommandTypeEnum.adCmdTable
                .CommandText = ImeIzvTbl
            End If
            .CommandTimeout = 60
        End With

        With rs
            .Source = cmd
            .CursorLocation = ADODB.CursorLocationEnum.adUseClientBatch
            .CursorType = ADODB.CursorTypeEnum.adOpenStatic
            Try
                .Open(, , ADODB.CursorTypeEnum.adOpenUnspecified, ADODB.LockTypeEnum.adLockUnspecified, -1)
                DobroE = True
            Catch ex As Exception
                ' The message names ImeIzvTbl in both modes, including a failed per-article query.
                MsgBox("Ja nema datotekata " & ImeIzvTbl)
                DobroE = False
            End Try
        End With
    End Sub
    ''' <summary>
    ''' Opens qw1stavr items for one document when Sifra_oe is given, or the whole table named by
    ''' ImeIzvTbl when Sifra_oe is empty. A blank Imadodatna leaves that column out of the filter,
    ''' while "D" adds it, so plain documents match on unit, type and number only.
    ''' </summary>
    Private Sub OtvoriSta(ByVal ImeIzvTbl As String, ByRef DobroE As Boolean, ByRef cmd As ADODB.Command, ByRef rs As ADODB.Recordset, ByVal Sifra_oe As String, ByVal Sifra_dok As String, ByVal Broj_dok As String, ByVal Imadodatna As String)
        DobroE = False
        With cmd
            If Sifra_oe <> "" Then
                .ActiveConnection = DbfCn
                .CommandType = ADODB.CommandTypeEnum.adCmdText
                If Imadodatna = "" OrElse Imadodatna = " " Then
                    .CommandText() = "SELECT * FROM qw1stavr WHERE Sifra_oe='" & Replace(Sifra_oe, "'", "''") & "' and Sifra_dok='" & Replace(Sifra_dok, "'", "''") & "' and Broj_dok='" & Replace(Broj_dok, "'", "''") & "'"
                Else
                    .CommandText() = "SELECT * FROM qw1stavr WHERE Sifra_oe='" & Replace(Sifra_oe, "'", "''") & "' and Sifra_dok='" & Replace(Sifra_dok, "'", "''") & "' and Broj_dok='" & Replace(Broj_dok, "'", "''") & "' and Imadodatna='" & Replace(Imadodatna, "'", "''") & "'"
                End If

            Else
                .ActiveConnection = DbfCn
                .CommandType = ADODB.CommandTypeEnum.adCmdTable
                .CommandText = ImeIzvTbl
            End If
            .CommandTimeout = 60
        End With
        With rs
            .Source = cmd
            .CursorLocation = ADODB.CursorLocationEnum.adUseClientBatch
            .CursorType = ADODB.CursorTypeEnum.adOpenStatic
            Try
                .Open(, , ADODB.CursorTypeEnum.adOpenUnspecified, ADODB.LockTypeEnum.adLockUnspecified, -1)
                DobroE = True
            Catch ex As Exception
                MsgBox("Ja nema datotekata " & ImeIzvTbl)
                DobroE = False
            End Try
        End With
    End Sub
    ''' <summary>
    ''' Adds one row to lvwStatus for a finished stage: the UvozRezult fields in column order, with
    ''' the row colour set by Uspeh.
    ''' </summary>
    Private Sub DodajVoStatus(ByVal Rez As UvozRezult)
        ' A Static local keeps its value across calls on this form instance, so row numbers keep
        ' rising over repeated runs instead of restarting at 1.
        Static r As Integer
        r += 1
        Dim lvwI As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(r.ToString())
        Me.lvwStatus.Items.Add(lvwI)
        With lvwI
            .SubItems.Add(Rez.IzvTabela)
            .SubItems.Add(Rez.KrTabela)
            .SubItems.Add(CStr(IIf(Rez.Uspeh, "Uspeh", "Neuspeh")))
            .SubItems.Add(Rez.VkZapisi.ToString)
            .SubItems.Add(Rez.PrevZapisi.ToString)
            .SubItems.Add(Rez.Vreme.ToString)

            If Rez.Uspeh = True Then
                .BackColor = Color.AntiqueWhite
            Else
                .BackColor = Color.Red
            End If
        End With
        ' Repaints the list at once, since the next stage would otherwise block the UI thread
        ' before the row appears.
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Runs a fixed batch file through Shell with Wait=True, so the import waits until that process
    ''' exits. It returns True in every case.
    ''' </summary>
    Private Function OdDosMark() As Boolean
        Dim Putanka As String
        Putanka = "c:\usg1\wmark.bat"
        Shell(Putanka, AppWinStyle.MaximizedFocus, True)
        Return True
    End Function
End Class
