' A weighing form that reads a scale through a SeriskiOdVagaLanravan object and turns each reading
' into a net weight for an article, a package count and a lot. Each PrimenString reading has the
' tare in txtTara subtracted and the article's loss percentage taken off. In "K" mode the tare is
' built from trolley, bar and hook fields, and Stabilizirano is raised only when F5 is pressed. In
' other modes it is raised once a reading has repeated KolkuStabilno times and the article,
' package and lot fields are filled. The scale buttons close the current connection and open one
' for scale 1 or 2, and every exit path closes it.
Option Strict On
Option Explicit On 

Imports System.Windows.Forms

Public Class NorrelorOdVagaLANRAVAN
    Inherits NorrelorOpst

    ''' <summary>
    ''' Holds the current scale connection. A scale button replaces it with a new object rather than
    ''' reusing it, and WithEvents moves the handlers to that new object.
    ''' </summary>
    Private WithEvents rVaga As SeriskiOdVagaLanravan
    ''' <summary>
    ''' Tells the caller a weight is ready. It comes either after the stability count and field
    ''' checks, or from F5 in "K" mode, which skips those checks.
    ''' </summary>
    Public Event Stabilizirano()


    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)


        ' Any value here other than "N" disables the package field when the layout is built.
        bMagOgrPakZaKG = AktMoznost

        InitializeComponent()

    End Sub
    Protected Overrides Function ImeIzvestaj() As String

        Return ""

    End Function
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 250, fontTekNum, 9, 500)
        ' The layout depends on sKojaTara, so KojaTara must be set before this runs. "K" uses the
        ' medium mask so the extra tare rows fit.
        If sKojaTara = "K" Then
            SetirajParamForma(TipoviMaski.Sredna)
        Else
            SetirajParamForma(TipoviMaski.Mala)
        End If


        SetFontSizeTxtLbl(12, 12)


        NovContainer(pnlLev)
        NovBezGroup()



        DodPoleOpisMe("p-art", 7, lblSifArt, txtSifArt, lblImeArt, 20)
        txtSifArt.Font = New Font(fontTek, 15)
        lblImeArt.Font = New Font(fontTek, 15)
        DodPoleMe("p-lot", 20, lblLot, txtLot)
        txtLot.Font = New Font(fontTekNum, 15)
        If sKojaTara = "K" Then
            NadoluTekMe(0.5)
            ' These are the tare components for "K" mode: trolley weight, two bar weight and count
            ' pairs, and a hook weight with two counts that PresmetajTara multiplies together.
            DodPoleMe("p-tez_kolicka", 6, lblKolicKG, txtKolicKG)
            NadoluTekMe(0.5)
            DodPoleMe("p-tez_br_sipki", 6, lblSipkaKG, txtSipkaKG)
            DodPoleMeDesnoTxt(1, 8, lblSipkaKG, txtBrSipkaKG)
            NadoluTekMe(0.5)
            DodPoleMe("p-tez_br_sipki", 6, lblSipkaKG2, txtSipkaKG2)
            DodPoleMeDesnoTxt(1, 8, lblSipkaKG2, txtBrSipkaKG2)
            NadoluTekMe(0.5)
            DodPoleMe("p-tez_cengeli", 6, lblCengKG, txtCengKG)
            DodPoleMe("p-br_cengeli", 8, lblBrCengKG, txtBrCengKG)
            DodPoleMeDesnoTxt(1, 8, lblBrCengKG, txtBrCengKG2)

            txtKolicKG.Font = New Font(fontTekNum, 12)
            txtSipkaKG.Font = New Font(fontTekNum, 12)
            txtBrSipkaKG.Font = New Font(fontTekNum, 12)
            txtSipkaKG2.Font = New Font(fontTekNum, 12)
            txtBrSipkaKG2.Font = New Font(fontTekNum, 12)
            txtCengKG.Font = New Font(fontTekNum, 12)
            txtBrCengKG.Font = New Font(fontTekNum, 12)
            txtBrCengKG2.Font = New Font(fontTekNum, 12)

            ' Shows the raw gross reading from the scale.
            lblTezinaOdVaga.Location = New Point(550, 400)
            lblTezinaOdVaga.BorderStyle = BorderStyle.FixedSingle
            lblTezinaOdVaga.Font = New Font(fontTek, 10)
            lblTezinaOdVaga.TextAlign = ContentAlignment.MiddleRight
            Me.Controls.Add(lblTezinaOdVaga)
            NadoluTekMe(0.5)
        End If
        DodPoleMe("m-tara", 8, lblTara, txtTara)
        txtTara.Font = New Font(fontTekNum, 15)

        DodPoleMe("p-paket", 7, lblPak, txtPak)
        txtPak.Font = New Font(fontTekNum, 15)

        If bMagOgrPakZaKG <> "N" Then
            txtPak.Enabled = False
        End If

        DodPoleMe("tezina", 11, lblTezina, txtTezina)
        txtTezina.Font = New Font(fontTekNum, 15)
        ' The net weight comes from the scale, so tabbing skips this field.
        txtTezina.TabStop = False

        lblPoraka.Location = New Point(200, 250)
        lblPoraka.AutoSize = True
        lblPoraka.Font = New Font(fontTek, 20)
        lblPoraka.TabStop = False
        lblPoraka.FlatStyle = FlatStyle.System
        lblPoraka.TextAlign = ContentAlignment.MiddleCenter
        Me.Controls.Add(lblPoraka)

        cmdVaga1.Location = New Point(250, 460)
        cmdVaga1.Height = 40
        cmdVaga1.Text = "Vaga 1"
        cmdVaga1.Font = New Font(fontTek, 10)
        Me.Controls.Add(cmdVaga1)
        cmdVaga2.Location = New Point(330, 460)
        cmdVaga2.Height = 40
        cmdVaga2.Text = "Vaga 2"
        cmdVaga2.Font = New Font(fontTek, 10)
        Me.Controls.Add(cmdVaga2)

        ' Shows which scale is active. lblProcKalo below shows the article's loss percentage.
        lblKojaVaga.Location = New Point(550, 2)
        lblKojaVaga.BorderStyle = BorderStyle.FixedSingle
        lblKojaVaga.Font = New Font(fontTek, 10)

        Me.Controls.Add(lblKojaVaga)

        lblProcKalo.Location = New Point(550, 30)
        lblProcKalo.BorderStyle = BorderStyle.FixedSingle
        lblProcKalo.Font = New Font(fontTek, 10)
        lblProcKalo.TextAlign = ContentAlignment.MiddleRight
        Me.Controls.Add(lblProcKalo)


        cmdVoRed.Location = New Point(80, 460)
        cmdVoRed.Height = 40
        cmdVoRed.Text = resTek.GetStrRob("cmd-kraj")
        cmdVoRed.Font = New Font(fontTek, 10)
        Me.Controls.Add(cmdVoRed)

        ZavrsiNovBezGroup()


        NovContainer(pnlDesen)

        DefContainer()

    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.StartPosition = FormStartPosition.Manual
        Me.Location = New Point(0, 0)
        pnlLev.BackColor = Color.FromArgb(255, 255, 150)
        Me.Width = 700

        Me.ActiveControl = txtSifArt
        ' The package count starts at 1. A date-based lot is generated only when txtLot is still
        ' empty, so a lot set through Lot beforehand is kept.
        txtPak.Text = "1"
        If txtLot.Text = "" Then
            txtLot.Text = BazaMagStavr.GenerirajLot(Date.Now, "")
        End If
        cmdPrikazi.Hide()
        cmdKraj.Hide()
        If sKojaTara = "K" Then
            ' These are default weights only; the bar and hook counts are left for the user.
            txtKolicKG.Text = "80"
            txtSipkaKG.Text = "0.5"
            txtSipkaKG2.Text = "0.45"
            txtCengKG.Text = "0.025"
        End If

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 550
    End Function

    Public Property SifraArt() As String
        Get
            Return txtSifArt.Text.Trim
        End Get
        Set(ByVal value As String)
            txtSifArt.Text = value.ToString.Trim
        End Set
    End Property

    Public Property ImeArt() As String
        Get
            Return lblImeArt.Text.Trim
        End Get
        Set(ByVal value As String)
            lblImeArt.Text = value.ToString.Trim
        End Set
    End Property

    Public Property Pak() As String
        Get
            Return txtPak.Text.Trim
        End Get
        Set(ByVal value As String)
            txtPak.Text = value.ToString.Trim
        End Set
    End Property

    Public Property Tezina() As String
        Get
            Return txtTezina.Text.Trim
        End Get
        Set(ByVal value As String)
            txtTezina.Text = value.ToString.Trim
        End Set
    End Property

    Public Property Lot() As String
        Get
            Return txtLot.Text.Trim
        End Get
        Set(ByVal value As String)
            txtLot.Text = value.ToString.Trim
        End Set
    End Property

    Public Property KojaTara() As String
        Get
            Return sKojaTara
        End Get
        Set(ByVal value As String)
            ' This is read by NacrtajEkran, DrugoLoad, the reading handler and F5, so it should be
            ' set before the form loads. If it is never set, Nothing compares unequal to "K", so
            ' the stability-count mode applies.
            sKojaTara = value.ToString.Trim
        End Set
    End Property

    Private Sub NorrelorOdVaga_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed

        rVaga.Zatvori()

    End Sub

    Public Delegate Sub SetTextCallback(ByVal [text] As String)

    Private Sub rVaga_PrimenString(ByVal pProcitano As String) Handles rVaga.PrimenString


        If sKojaTara = "K" Then
            lblTezinaOdVaga.Text = pProcitano
            ' The tare is recomputed on every reading, so edits to the component fields take
            ' effect on the next reading.
            PresmetajTara()
            Application.DoEvents()

            Dim bTara As Decimal
            Dim bNeto As Decimal

            bTara = TxtVoDec(txtTara.Text)

            ' Example: a reading of 100 with a tare of 80.5 and a loss of 2 % gives (100 − 80.5) ×
            ' 0.98 = 19.11.
            bNeto = (TxtVoDec(pProcitano) - bTara) * (1 - bProcKalo / 100)

            txtTezina.Text = bNeto.ToString

            Application.DoEvents()

            ' No stability counting happens in this mode; the reading is only recorded.
            PoslednaStabilnaTezina = ObjVoDec(pProcitano)
        Else

            Dim bTara As Decimal
            Dim bNeto As Decimal

            bTara = TxtVoDec(txtTara.Text)

            bNeto = (TxtVoDec(pProcitano) - bTara) * (1 - bProcKalo / 100)
            ' Example: if a new raw reading arrives, the counter ends at 0 after the second reset
            ' below. Each identical reading after it then adds 1.
            If ObjVoDec(txtTezina.Text) <> bNeto Then
                BrojacStabilno = 0
            End If
            txtTezina.Text = bNeto.ToString
            BrojacStabilno += 1 

            If PoslednaStabilnaTezina <> ObjVoDec(pProcitano) Then
                PoslednaStabilnaTezina = ObjVoDec(pProcitano)
                BrojacStabilno = 0 
            End If
            ' With KolkuStabilno 5, this fires on the fifth identical reading after a change.
            ' Later identical readings push the counter past 5, so it fires only once per settled
            ' weight, and never for a zero or negative raw reading.
            If BrojacStabilno = KolkuStabilno AndAlso PoslednaStabilnaTezina > 0 Then
                rVaga_Stabilno()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Each missing field shows a prompt, moves focus to that field and clears the net weight
    ''' instead of raising Stabilizirano. Article, package and lot are checked in that order.
    ''' </summary>
    Private Sub rVaga_Stabilno() 

        If txtSifArt.Text.Trim = "" Then
            lblPoraka.Text = "Vnesi Artikal"
            Me.ActiveControl = txtSifArt
            txtTezina.Text = ""
            Return
        End If
        If txtPak.Text.Trim = "" Then
            lblPoraka.Text = "Vnesi Pakuvawa"
            Me.ActiveControl = txtPak
            txtTezina.Text = ""
            Return
        End If
        If txtLot.Text.Trim = "" Then
            lblPoraka.Text = "Vnesi Lot"
            Me.ActiveControl = txtLot
            txtTezina.Text = ""
            Return
        End If
        ' Focus returns to the article code, ready for the next item.
        Me.ActiveControl = txtSifArt

        RaiseEvent Stabilizirano()

    End Sub
    Private Sub rVaga_SeriskiGreska(ByVal pGreska As String) Handles rVaga.SeriskiGreska


    End Sub

    ''' <summary>
    ''' The connection is also closed in Closed and by cmdVoRed, so Zatvori can run more than once
    ''' on the way out.
    ''' </summary>
    Private Sub NorrelorOdVaga_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing


        rVaga.Zatvori()
        Application.DoEvents()

    End Sub


    Private Sub NorrelorOdVaga_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Starts on scale 1 and takes its required number of stable readings.
        rVaga = New SeriskiOdVagaLanravan(1)
        KolkuStabilno = rVaga.KolkuStabilno

        lblKojaVaga.Text = "Vaga 1"
        txtTezina.Text = ""
        txtSifArt.Focus()
        Application.DoEvents()


    End Sub

    Private Sub cmdVoRed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdVoRed.Click
        rVaga.Zatvori()
        Application.DoEvents()
        Me.Close()
    End Sub

    Private Sub cmdVaga1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdVaga1.Click


        ' The old connection is closed before it is replaced, then the new one is opened. Clearing
        ' the net weight keeps a value from the previous scale from being shown.
        rVaga.Zatvori()
        lblKojaVaga.Text = "Vaga 1"

        rVaga = New SeriskiOdVagaLanravan(1)
        KolkuStabilno = rVaga.KolkuStabilno

        rVaga.Otvori()
        txtTezina.Text = ""
        txtSifArt.Focus()
        Application.DoEvents()
    End Sub

    Private Sub cmdVaga2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdVaga2.Click

        rVaga.Zatvori()
        lblKojaVaga.Text = "Vaga 2"
        rVaga = New SeriskiOdVagaLanravan(2)
        KolkuStabilno = rVaga.KolkuStabilno

        rVaga.Otvori()
        txtTezina.Text = ""
        txtSifArt.Focus()
        Application.DoEvents()
    End Sub

    Private Sub txtSifArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifArt.Validated
        Dim ba As New BazaArtikl
        ' The loss percentage comes from the existing article record. An unknown code gives 0, so
        ' the net equals gross minus tare.
        If ba.Podigni(txtSifArt.Text.Trim, PodigniOpcii.Postoecki, Nothing) Then
            bProcKalo = ba.ProcKalo
        Else
            bProcKalo = 0
        End If
        lblProcKalo.Text = ObjVoStr(bProcKalo) & " %"
    End Sub

    Private Sub PresmetajTara()
        If sKojaTara = "K" Then
            ' Example: 80 + 0.5 × 4 + 0.45 × 2 + 0.025 × 3 × 2 = 80 + 2 + 0.9 + 0.15 = 83.05.
            txtTara.Text = ObjVoStr( _
                        ObjVoDec(txtKolicKG.Text) + _
                        ObjVoDec(txtSipkaKG.Text) * ObjVoDec(txtBrSipkaKG.Text) + _
                        ObjVoDec(txtSipkaKG2.Text) * ObjVoDec(txtBrSipkaKG2.Text) + _
                        ObjVoDec(txtCengKG.Text) * ObjVoDec(txtBrCengKG.Text) * ObjVoDec(txtBrCengKG2.Text))

        End If
    End Sub

    Private Sub NorrelorOdVagaLANRAVAN_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' In "K" mode, F5 is the only way to raise Stabilizirano, and it skips the field checks in
        ' rVaga_Stabilno. Marking the key handled stops it from being processed further.
        If sKojaTara = "K" AndAlso e.KeyCode = Keys.F5 Then

            RaiseEvent Stabilizirano()


            txtSifArt.Focus()
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' This is the article loss percentage set on validation and applied to every net weight.
    ''' </summary>
    Private bProcKalo As Decimal
    Private sKojaTara As String
    Private bMagOgrPakZaKG As String = ""
    ''' <summary>
    ''' The default of 5 is replaced by the value from the scale object whenever a scale is
    ''' selected.
    ''' </summary>
    Private KolkuStabilno As Integer = 5
    Private PoslednaStabilnaTezina As Decimal = 0
    ''' <summary>
    ''' Counts identical readings since the last change, and is compared for equality with
    ''' KolkuStabilno.
    ''' </summary>
    Public BrojacStabilno As Integer = 0

End Class
