' A full-screen form that takes an article code, runs a MultiscanUtil scan for it, shows the five
' values MultiscanUtil reports, and stores them against the article through the stored procedure
' sp_Promeni_Art_Multiscan. F4 starts a scan, or stops one that is running and resets the form.
' MultiscanUtil events drive the display: DodeliParam copies its values into read-only boxes,
' Status_Pocni starts a dot-animation timer, and Status_Zavrsi stops it. After the scan ends, the
' values are either saved at once when the auto-save checkbox is ticked (F6 toggles it) or wait
' for confirm (button or F8) or cancel (button or F2). Every save or cancel path ends in
' ResetirajKontroli, so the buttons are only enabled between a finished manual scan and the
' operator's choice.
Imports System.Windows.Forms
Imports System.Windows.Forms.DialogResult
Imports System.Data
Imports System.Drawing
Imports System.Drawing.Font
Imports System.Drawing.Point
Imports System.Data.SqlClient
Imports System.Text

Partial Public Class MaskMultiscan
    Inherits ObrOpst

    ''' <summary>
    ''' Shared with txtArt through its constructor; NacrtajEkran sets its ContainerControl to this
    ''' form.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    Private lblOrgEd, lblRabotnik, lblSmena, lblRabNal, lblDatum As New Label
    Private lblImeOrgEd, lblImeRabotnik, lblImeSmena As New Label
    Private lblArt, lblImeArt As New Label
    ''' <summary>
    ''' lblImeArt is passed in here, and the F4 and F8 checks treat an empty lblImeArt as no valid
    ''' article chosen.
    ''' </summary>
    Private WithEvents txtArt As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv)
    Private lblBarkod As New Label
    Private txtBarkod As New OpstTextBox
    Private lblDolzina, lblSirina, lblVisina, lblVolumen, lblTezina As New Label
    Private txtDolzina, txtSirina, txtVisina, txtVolumen, txtTezina As New OpstTextBox


    Private grboxInfo As New GroupBox
    Private grboxZapisVoBaza As New GroupBox
    ''' <summary>
    ''' Interval is set to 800 ms in the constructor; it runs only between the Status_Pocni and
    ''' Status_Zavrsi events.
    ''' </summary>
    Private WithEvents tmrSken As New System.Windows.Forms.Timer
    Private WithEvents btnZapisi As New System.Windows.Forms.Button
    Private WithEvents btnOtkazi As New System.Windows.Forms.Button
    Private lblInfo As New Label
    Private lblStatus As New Label
    Private chAvtZapisi As New OpstCheckBox
    Private pnlGlaven As New Panel

    ''' <summary>
    ''' WithEvents is what lets the Handles clauses below bind to DodeliParam, Status_Pocni and
    ''' Status_Zavrsi.
    ''' </summary>
    Private WithEvents multiscanUtil As New MultiscanUtil

    ''' <summary>
    ''' Vertical gap in pixels between stacked rows in both value columns laid out in DrugoLoad.
    ''' </summary>
    Private prostor As Integer = 40
    Private sPoraka As String = ""

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        tmrSken.Interval = 800

    End Sub

    ''' <summary>
    ''' Sends the values currently held by multiscanUtil, not the text in the boxes, together with
    ''' the given article code. It runs on the inherited connection cn, which must already be open
    ''' for ExecuteNonQuery. An exception propagates to the caller, and every caller then skips
    ''' ResetirajKontroli, leaving the form as it was.
    ''' </summary>
    Private Sub VnesiVoBaza(ByVal SifArt As String)
        Dim ProcMaskArtStatus As New SqlClient.SqlCommand

        With ProcMaskArtStatus
            .CommandText = "sp_Promeni_Art_Multiscan"
            .CommandType = CommandType.StoredProcedure
            .Connection = cn
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", SifArt))
            .Parameters.Add(New SqlClient.SqlParameter("@Dolzina", multiscanUtil.Dolzina))
            .Parameters.Add(New SqlClient.SqlParameter("@Sirina", multiscanUtil.Sirina))
            .Parameters.Add(New SqlClient.SqlParameter("@Visina", multiscanUtil.Visina))
            .Parameters.Add(New SqlClient.SqlParameter("@Volumen", multiscanUtil.Volumen))
            .Parameters.Add(New SqlClient.SqlParameter("@Tezina", multiscanUtil.Tezina))
            .ExecuteNonQuery()
        End With

    End Sub

    ''' <summary>
    ''' Only creates, labels and parents the controls; sizes, fonts and positions are applied later
    ''' in DrugoLoad.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim fontNum As Font = New Font(TekProm.fontTekNum, 10)
        Dim fontObicen As Font = New Font(TekProm.fontTek, 10)

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("m-zastoi", 550, TekProm.fontTekNum, 9, 1000)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        Me.Controls.Add(pnlGlaven)
        pnlGlaven.Controls.Add(lblArt)
        lblArt.Text = resTek.GetString("p-art")
        pnlGlaven.Controls.Add(txtArt)
        pnlGlaven.Controls.Add(lblImeArt)
        Me.Controls.Add(lblInfo)
        Me.Controls.Add(lblStatus)

        lblDolzina.Text = resTek.GetString("m-dolz")
        lblSirina.Text = resTek.GetString("m-sir")
        lblVisina.Text = resTek.GetString("m-vis")
        lblVolumen.Text = resTek.GetString("p-volumen")
        lblTezina.Text = resTek.GetString("p-tezina")
        pnlGlaven.Controls.Add(lblSirina)
        pnlGlaven.Controls.Add(txtSirina)
        pnlGlaven.Controls.Add(lblDolzina)
        pnlGlaven.Controls.Add(txtDolzina)
        pnlGlaven.Controls.Add(lblVisina)
        pnlGlaven.Controls.Add(txtVisina)
        pnlGlaven.Controls.Add(lblVolumen)
        pnlGlaven.Controls.Add(txtVolumen)
        pnlGlaven.Controls.Add(lblTezina)
        pnlGlaven.Controls.Add(txtTezina)
        txtSirina.BackColor = Me.BackColor

        ' The "(F6)" suffix matches the F6 branch in Form_KeyDown that toggles this box.
        chAvtZapisi.Text = resTek.GetString("avt-zapis-baza") & "(F6)"
        pnlGlaven.Controls.Add(chAvtZapisi)

        grboxZapisVoBaza.Size = New Size(160, 50)
        grboxZapisVoBaza.Text = resTek.GetString("zapis-vo-baza")

        pnlGlaven.Controls.Add(btnZapisi)
        btnZapisi.Text = resTek.GetString("cmd-potv") '"Zapi{i"
        pnlGlaven.Controls.Add(btnOtkazi)
        btnOtkazi.Text = resTek.GetString("cmd-poni") '"Poni{ti"
    End Sub

    Private Sub DodajHandleri()

    End Sub

    ''' <summary>
    ''' Hides the inherited controls, starts with both buttons disabled, and fills the value boxes
    ''' before laying everything out against the primary screen size.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        cmdKraj.Hide()
        cmdObrabotka.Hide()
        TekstPoraki.Hide()
        cmdBrisi.Hide()
        cmdPonisti.Hide()
        pnlLev.Hide()

        PostaviButtoni(False)
        ' Called directly rather than through the event, so the boxes show whatever multiscanUtil
        ' holds before any scan.
        multiscanUtil_DodeliParam()

        Dim visina As Integer, sirina As Integer
        Dim f1, f2, f3 As Font

        visina = Windows.Forms.Screen.PrimaryScreen.Bounds.Height
        sirina = Windows.Forms.Screen.PrimaryScreen.Bounds.Width

        With pnlGlaven
            .BorderStyle = BorderStyle.FixedSingle
            .Location = New Point(10, 10)
            ' For a 1920x1080 screen the panel is 1900x930. lblInfo then sits at y 950 with height
            ' 1080-930-50 = 100 and width 1920/1.5 = 1280. lblStatus starts at x 10+1280+10 = 1300
            ' with width 1900-1280-10 = 610, so it ends flush with the panel at x 1910.
            .Height = visina - 150
            .Width = sirina - 20
        End With

        f1 = New System.Drawing.Font(TekProm.fontTekLat, 25, FontStyle.Regular)
        f2 = New System.Drawing.Font(TekProm.fontTek, 25, FontStyle.Regular)
        f3 = New System.Drawing.Font(TekProm.fontTekLat, 18, FontStyle.Regular)
        txtArt.Font = f1
        txtArt.Width += 40

        lblArt.Font = f1
        lblArt.Width += 40
        lblArt.Height += 40


        lblImeArt.Font = f2
        lblImeArt.Width += 350
        lblImeArt.Height += 40

        ' Each row is chained left to right with a 10 px gap after the previous control's right
        ' edge, so widths must be adjusted before these locations are computed.
        lblArt.Location = New Point(100, 30)
        txtArt.Location = New Point(lblArt.Location.X + lblArt.Width + 10, lblArt.Location.Y)
        lblImeArt.Location = New Point(txtArt.Location.X + txtArt.Width + 10, txtArt.Location.Y)

        With lblInfo
            .BorderStyle = BorderStyle.FixedSingle
            .Location = New Point(pnlGlaven.Location.X, pnlGlaven.Height + 20)
            .Height = visina - pnlGlaven.Height - 50
            .Width = Konv.ObjVoInt(sirina / 1.5)
            .Font = New Font(TekProm.fontTek, 20, FontStyle.Regular)
            .Text = UnvMakKodnaStr.CistoKonv_UTF8_MK("Za skenirawe od Multiskan vnesete art. i pritisnete F4.")
            .TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        End With

        With lblStatus
            .BorderStyle = BorderStyle.FixedSingle
            .Location = New Point(lblInfo.Location.X + lblInfo.Width + 10, lblInfo.Location.Y)
            .Height = visina - pnlGlaven.Height - 50
            .Width = Konv.ObjVoInt(pnlGlaven.Width - lblInfo.Width - 10)
            .Text = UnvMakKodnaStr.CistoKonv_UTF8_MK("^ekam za sken.")
            .Font = f2
            .TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        End With

        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None

        lblStatus.ForeColor = Color.Blue
        lblSirina.Font = f2
        lblSirina.Width += 80
        lblSirina.Height += 40

        txtSirina.Font = f1
        txtSirina.Width += 40
        ' The left column stacks Sirina, Dolzina and Visina, each placed prostor pixels below the
        ' previous row's bottom edge.
        lblSirina.Location = New Point(100, lblArt.Height + 150)
        txtSirina.Location = New Point(lblSirina.Location.X + lblSirina.Width + 10, lblSirina.Location.Y)

        lblDolzina.Font = f1
        lblDolzina.Width += 80
        lblDolzina.Height += 40

        txtDolzina.Font = f1
        txtDolzina.Width += 40
        lblDolzina.Location = New Point(100, lblSirina.Top + lblSirina.Height + prostor)
        txtDolzina.Location = New Point(lblDolzina.Location.X + lblDolzina.Width + 10, lblDolzina.Location.Y)

        lblVisina.Font = f1
        lblVisina.Width += 80
        lblVisina.Height += 40


        txtVisina.Font = f1
        txtVisina.Width += 40
        lblVisina.Location = New Point(100, lblDolzina.Top + lblDolzina.Height + prostor)
        txtVisina.Location = New Point(lblVisina.Location.X + lblVisina.Width + 10, lblVisina.Location.Y)

        lblVolumen.Font = f1
        lblVolumen.Width += 80
        lblVolumen.Height += 40


        txtVolumen.Font = f1
        txtVolumen.Width += 40
        ' The right column starts 20 px past the right edge of txtSirina and is aligned with the
        ' first left row; Tezina stacks below it with the same prostor gap.
        lblVolumen.Location = New Point(txtSirina.Left + txtSirina.Width + 20, lblSirina.Top)
        txtVolumen.Location = New Point(lblVolumen.Location.X + lblVolumen.Width + 10, lblVolumen.Location.Y)

        lblTezina.Font = f1
        lblTezina.Width += 80
        lblTezina.Height += 40

        txtTezina.Font = f1
        txtTezina.Width += 40
        lblTezina.Location = New Point(txtSirina.Left + txtSirina.Width + 20, lblVolumen.Top + lblVolumen.Height + prostor)
        txtTezina.Location = New Point(lblTezina.Location.X + lblTezina.Width + 10, lblTezina.Location.Y)

        ' These boxes are display-only; their text comes solely from multiscanUtil_DodeliParam.
        txtSirina.ReadOnly = True
        txtDolzina.ReadOnly = True
        txtVisina.ReadOnly = True
        txtVolumen.ReadOnly = True
        txtTezina.ReadOnly = True

        chAvtZapisi.Height += 40
        chAvtZapisi.Font = f3
        chAvtZapisi.Width += 300
        ' The checkbox goes 50 px under the Visina row, and both buttons are chained to its right.
        chAvtZapisi.Location = New Point(100, lblVisina.Top + lblVisina.Height + 50)
        chAvtZapisi.ForeColor = Color.Blue

        btnZapisi.Size = New System.Drawing.Size(180, 40)
        btnZapisi.Font = f3
        btnZapisi.Location = New Point(chAvtZapisi.Location.X + chAvtZapisi.Width + 10, chAvtZapisi.Top + 10)

        btnOtkazi.Size = New System.Drawing.Size(180, 40)
        btnOtkazi.Font = f3
        btnOtkazi.Location = New Point(btnZapisi.Left + btnZapisi.Width + 30, btnZapisi.Top)


        grboxZapisVoBaza.Font = f1
        grboxZapisVoBaza.ForeColor = Color.Red
        grboxZapisVoBaza.Location = New Point(pnlGlaven.Location.X + pnlGlaven.Width - 300, pnlGlaven.Location.Y + pnlGlaven.Height - 40)

    End Sub

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Function TocnaVisina() As Integer
        Return 600
    End Function

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-sifr-mas", "a-opermas", "a-pricini-zastoj", "a-vnes-def-normi", "a-zastoi", "a-izvzastoi"}
    End Function


    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If (e.KeyCode = Keys.F4) Then '119 kod F8 115 kod F4
            'Ako nema vnesen artikl ne smee da ja zapocne skenot

            If txtArt.Text = "" Or lblImeArt.Text = "" Then
                Msg.Por("VnArtikl")
                Exit Sub
            End If

            ' F4 toggles the scan. Stopping one goes straight to ResetirajKontroli, which clears
            ' the article and values and leaves the buttons disabled, so nothing is saved on this
            ' path.
            If multiscanUtil.SeSkenira = True Then 'Ako se skenira
                multiscanUtil.Zavrsi()

                ResetirajKontroli()

                Exit Sub
            Else
                multiscanUtil.Pocni()

            End If
        ElseIf (e.KeyCode = Keys.F6) Then 'F6 kod avtomatsko zapisuvanje vo baza
            ' Only affects what the next Status_Zavrsi does; a scan already finished and awaiting
            ' confirmation is not saved by ticking it.
            If chAvtZapisi.Checked = True Then
                chAvtZapisi.Checked = False
            Else
                chAvtZapisi.Checked = True
            End If
        ElseIf (e.KeyCode = Keys.F8) Then 'F8 zapisi vo baza
            ' Same guard as F4, so a save never runs with an empty article code or unresolved
            ' name.
            If txtArt.Text = "" Or lblImeArt.Text = "" Then
                Msg.Por("VnArtikl")
                Exit Sub
            End If
            ' F8 saves only when a finished scan is waiting for confirmation, as the confirm button does.
            If Not btnZapisi.Enabled Then
                Exit Sub
            End If
            VnesiVoBaza(txtArt.Text)
            ResetirajKontroli()
        ElseIf (e.KeyCode = Keys.F2) Then 'F2 klikni kopce ponisti
            ' Behaves like the cancel button but is not gated on btnOtkazi being enabled, so it
            ' also clears an article typed before any scan.
            ResetirajKontroli()
            Exit Sub
        End If


    End Sub


    ''' <summary>
    ''' Also called directly from DrugoLoad and ResetirajKontroli to redisplay the current values,
    ''' not only when multiscanUtil raises DodeliParam.
    ''' </summary>
    Private Sub multiscanUtil_DodeliParam() Handles multiscanUtil.DodeliParam
        txtSirina.Text = multiscanUtil.Sirina.ToString()
        txtVisina.Text = multiscanUtil.Visina.ToString()
        txtDolzina.Text = multiscanUtil.Dolzina.ToString()
        txtVolumen.Text = multiscanUtil.Volumen.ToString()
        txtTezina.Text = multiscanUtil.Tezina.ToString()
    End Sub

    Private Sub multiscanUtil_Status_Pocni() Handles multiscanUtil.Status_Pocni
        ' The text set here is the base the timer appends dots to until Status_Zavrsi replaces it.
        lblStatus.Text = UnvMakKodnaStr.CistoKonv_UTF8_MK("Po~na sken.")
        lblStatus.ForeColor = Color.Green
        tmrSken.Start()
    End Sub

    Private Sub multiscanUtil_Status_Zavrsi() Handles multiscanUtil.Status_Zavrsi
        lblStatus.Text = UnvMakKodnaStr.CistoKonv_UTF8_MK("Zavr{i sken.")
        lblStatus.ForeColor = Color.Blue
        tmrSken.Stop()

        ' Auto-save saves and resets without confirmation. Otherwise the buttons are enabled,
        ' which is also what lets F8 pass its btnZapisi.Enabled check.
        If chAvtZapisi.Checked = True Then
            VnesiVoBaza(txtArt.Text)
            ResetirajKontroli()
        Else
            PostaviButtoni(True) 'Go setiram da bidat vo Enable, bidejki AvtomatskZapisi e false, 
            'znaci Idae na potvrda, zapisi vo baza ae ja zabra bidejki ne se upravuva noramdlno kontrolata
        End If

    End Sub


    ''' <summary>
    ''' Confirm and cancel are always switched together.
    ''' </summary>
    Public Sub PostaviButtoni(ByVal DaliEnable As Boolean)
        btnZapisi.Enabled = DaliEnable
        btnOtkazi.Enabled = DaliEnable
    End Sub

    Private Sub tmrSken_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrSken.Tick
        ' The text keeps growing one dot per tick, since it is only replaced when Status_Zavrsi
        ' sets new text.
        lblStatus.Text += "."
    End Sub

    Private Sub btnZapisi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZapisi.Click
        VnesiVoBaza(txtArt.Text)
        ResetirajKontroli()
    End Sub

    Private Sub btnOtkazi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOtkazi.Click
        ResetirajKontroli()
    End Sub

    ''' <summary>
    ''' The data in multiscanUtil is reset before the boxes are redisplayed, so they show the reset
    ''' values rather than the last scan. Focus returns to txtArt for the next article, and the
    ''' buttons are disabled so F8 cannot resave the cleared values.
    ''' </summary>
    Public Sub ResetirajKontroli()
        txtArt.Text = ""
        lblImeArt.Text = ""
        multiscanUtil.ResetirajPodatoci()
        multiscanUtil_DodeliParam()

        Me.ActiveControl = txtArt
        txtArt.Focus()
        PostaviButtoni(False)
    End Sub
End Class
