''' <summary>
''' Dialog that takes every option name from MeniDef.DajSiteMoznosti and saves each one through
''' TekKorisnik.ZacuvajOperacija, paired with the default permission from
''' MeniDef.PoDefaultDozvolenaOpcija, in a single pass. The constructor builds the controls in
''' NacrtajEkran. The start button runs cmdPocni_Click, which calls DajOperacii for the loop and
''' then DodajVoStatus to add one summary row. The progress bars and labels are shared by these
''' methods. UspesnoZavrseno decides whether the pass may be started again.
''' </summary>
Public Class PrevzOperacii

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        NacrtajEkran()
    End Sub

#Region "struktura za eden bakarsko prv."
    ''' <summary>
    ''' Outcome of one pass, filled by DajOperacii and shown as one status row by DodajVoStatus.
    ''' VkZapisi counts the options offered, PrevZapisi counts those whose save returned True, and
    ''' Vreme is the elapsed wall-clock time.
    ''' </summary>
    Private Structure UvozRezult
        Friend IzvTabela As String  'izvorna tabela
        Friend KrTabela As String  'krajna tabela
        Friend Uspeh As Boolean     'dali prenosot e uspesen
        Friend VkZapisi As Integer     'vk zap vo izvorna tabela
        Friend PrevZapisi As Integer     'prenesuvani zapisi
        Friend Vreme As TimeSpan
    End Structure
#End Region

    ''' <summary>
    ''' Count of passes started in cmdPocni_Click; it drives the overall progress bar stsTabeli.
    ''' </summary>
    Private KolkuTabeli As Integer
    ''' <summary>
    ''' Taken from the pass result. While it is False the start button is re-enabled so the transfer
    ''' can be retried; once it is True the button stays disabled.
    ''' </summary>
    Private UspesnoZavrseno As Boolean = False

    ''' <summary>
    ''' Creates and positions every control. Layout is suspended until ResumeLayout(False) at the
    ''' end, so adding and sizing the controls does not trigger repeated layout passes.
    ''' </summary>
    Private Sub NacrtajEkran()
        Me.lblPrevzemam = New System.Windows.Forms.Label
        Me.stsTabeli = New System.Windows.Forms.ProgressBar
        Me.stsTekTabela = New System.Windows.Forms.ProgressBar
        Me.cmdPocni = New System.Windows.Forms.Button
        Me.lvwStatus = New System.Windows.Forms.ListView
        Me.lblRecNo = New System.Windows.Forms.Label
        Me.cmdIzlez = New System.Windows.Forms.Button
        Me.DataView1 = New System.Data.DataView
        CType(DataView1, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.cmdPocni.Text = "Prenesi"
        '
        'lvwStatus
        '
        Me.lvwStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        ' The six column widths add up to 50+100+60+100+100+110 = 520, the same as the list's own
        ' width.
        Me.lvwStatus.Columns.Add("R.br", 50, System.Windows.Forms.HorizontalAlignment.Right)
        Me.lvwStatus.Columns.Add("Tabela", 100, System.Windows.Forms.HorizontalAlignment.Left)
        Me.lvwStatus.Columns.Add("Status", 60, System.Windows.Forms.HorizontalAlignment.Left)
        Me.lvwStatus.Columns.Add("Vk.Zapisi", 100, System.Windows.Forms.HorizontalAlignment.Right)
        Me.lvwStatus.Columns.Add("Pren.Zapisi", 100, System.Windows.Forms.HorizontalAlignment.Right)
        Me.lvwStatus.Columns.Add("Traenje", 110, System.Windows.Forms.HorizontalAlignment.Left)
        Me.lvwStatus.FullRowSelect = True
        Me.lvwStatus.GridLines = True
        Me.lvwStatus.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvwStatus.Location = New System.Drawing.Point(17, 194)
        Me.lvwStatus.MultiSelect = False
        Me.lvwStatus.Name = "lvwStatus"
        Me.lvwStatus.Size = New System.Drawing.Size(520, 200)
        Me.lvwStatus.TabIndex = 5
        Me.lvwStatus.View = System.Windows.Forms.View.Details
        Me.lvwStatus.Font = New System.Drawing.Font(TekProm.fontTekNum, 12)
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
        'PrevzOperacii
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(600, 407)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.cmdIzlez, Me.lblRecNo, Me.lvwStatus, Me.cmdPocni, Me.stsTekTabela, Me.stsTabeli, Me.lblPrevzemam})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Prenesi gi kon centralnata baza NOVITE OPERACII"
        CType(DataView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' Runs one transfer pass. Both buttons are disabled first because the loop yields to the
    ''' message queue through DoEvents, and clicks processed there could otherwise restart the pass
    ''' or close the form mid-loop.
    ''' </summary>
    Private Sub cmdPocni_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPocni.Click
        cmdPocni.Enabled = False
        cmdIzlez.Enabled = False
        ' With Maximum 2, the overall bar is at value 1 while the pass runs and at KolkuTabeli + 1
        ' = 2, full, once the status row is written.
        stsTabeli.Maximum = 2
        KolkuTabeli = 0
        Try
            Dim Pocnal As DateTime = Now
            KolkuTabeli += 1
            stsTabeli.Value = KolkuTabeli
            Dim Rezultat As UvozRezult = DajOperacii()
            DodajVoStatus(Rezultat)
            stsTabeli.Value = KolkuTabeli + 1
            UspesnoZavrseno = Rezultat.Uspeh
        Catch exc As Exception
            MessageBox.Show(exc.Message)
        End Try
        ' Exit is re-enabled and focused whatever the outcome.
        If Not UspesnoZavrseno Then cmdPocni.Enabled = True
        cmdIzlez.Enabled = True
        cmdIzlez.Focus()

    End Sub

    ''' <summary>
    ''' Counts the saves that return True. Example: 5 options with 3 True returns give VkZapisi 5
    ''' and PrevZapisi 3. Uspeh still stays True, because it only turns False when an exception is
    ''' caught.
    ''' </summary>
    Private Function DajOperacii() As UvozRezult
        Dim i As Integer
        Dim Pocnal As DateTime = Now
        Dim AccTabela() As String = MeniDef.DajSiteMoznosti(Nothing)

        Dim rez As New UvozRezult

        ' UBound + 1 is the element count, so UBound 4 gives 5 entries. It also becomes the
        ' per-item bar's Maximum, so the value i + 1 reaches it exactly on the last entry.
        rez.IzvTabela = "Operacii" : rez.Uspeh = True : rez.VkZapisi = (UBound(AccTabela) + 1) : rez.PrevZapisi = 0

        With stsTekTabela
            .Maximum = rez.VkZapisi : .Value = 0
        End With

        Dim TekOp As String

        Try
            If rez.Uspeh Then
                lblPrevzemam.Text = "Prenesuvam Tabela " & rez.IzvTabela & " so " & rez.VkZapisi.ToString & " zapisi."
                For i = 0 To (rez.VkZapisi - 1)
                    stsTekTabela.Value = i + 1
                    ' Str puts a leading space before positive numbers, so the label shows e.g. "
                    ' 3".
                    lblRecNo.Text = Str(i + 1)
                    TekOp = AccTabela(i)
                    If TekKorisnik.ZacuvajOperacija(TekOp, "", MeniDef.PoDefaultDozvolenaOpcija(TekOp)) Then rez.PrevZapisi += 1
                    ' Lets the labels and the progress bar repaint between saves instead of
                    ' freezing until the whole loop ends.
                    System.Windows.Forms.Application.DoEvents()
                Next
            Else
                lblPrevzemam.Text = "Ne uspeav da ja otvoram tabelata " & rez.IzvTabela
            End If
        Catch exc As Exception
            MessageBox.Show(exc.Message)
            rez.Uspeh = False
        End Try

        Dim Zavrsilo As DateTime = Now
        rez.Vreme = Zavrsilo.Subtract(Pocnal)
        Return rez

    End Function

    Private Sub cmdIzlez_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdIzlez.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Row counter for the status list. It is reset to 1 on every call, so each row is numbered 1.
    ''' </summary>
    Private j As Integer
    Private Sub DodajVoStatus(ByVal Rez As UvozRezult)
        Dim lvi As ListViewItem
        j = 1

        lvi = New ListViewItem(j.ToString)
        lvwStatus.Items.Add(lvi)
        With lvi
            .SubItems.Add(Rez.IzvTabela)
            .SubItems.Add(Convert.ToString(IIf(Rez.Uspeh, "Uspeh", "Neuspeh")))
            .SubItems.Add(Rez.VkZapisi.ToString)
            .SubItems.Add(Rez.PrevZapisi.ToString)
            ' TimeSpan text begins with hh:mm:ss for durations under a day, so the first 8
            ' characters drop the fraction; for example, 00:00:03.1250000 becomes 00:00:03.
            .SubItems.Add(Rez.Vreme.ToString.Substring(0, 8))
            ' A failed pass is shown in red so it stands out from successful rows.
            If Rez.Uspeh Then .BackColor = Color.AntiqueWhite Else .BackColor = Color.Red
        End With
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
