' Runs a weighing-station form that reads a serial scale and prepares GS1 label data for an
' article. Each reading from rVaga becomes a net weight, using the tare field and the article's
' shrink percentage, which is loaded when the article code is validated. When the scale reports a
' stable weight, the required fields are checked in a fixed order, and Stabilizirano is raised
' only if all of them pass; F5 raises it without any checks. The shared OdLotVoSpecOzn builds a
' GS1 element string from lot, quantity, packages and expiry. The scale connection is opened on
' Load, switched by the two scale buttons and closed on exit.
Imports System.ComponentModel

Public Class NorrelorOdVagaCALNOREL

    Public Event Stabilizirano()
    ''' <summary>
    ''' Serial scale connection, created in the Load handler; the close, switch and reading handlers
    ''' all assume Load has already run.
    ''' </summary>
    Private WithEvents rVaga As SeriskiOdVagaCALNOREL  '20.08.2016
    ''' <summary>
    ''' Shrink percentage of the current article, set when the article code is validated and 0 when
    ''' the article is not found; every scale reading is reduced by it.
    ''' </summary>
    Private bProcKalo As Decimal

    Public Sub New(ByVal AktMoznost As String)

        ' Passes an empty first argument and the caller's option string to the base form.
        MyBase.New("", AktMoznost)

        InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""

    End Function

    ''' <summary>
    ''' Lays out the left panel fields in tab order with enlarged fonts, then places the message
    ''' label, the exit and scale-switch buttons and the two info labels directly on the form.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        'GRESKA 6: Nema setirano (postaveno) Container
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("", 250, TekProm.FontTekNum, 9, 500)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        SetFontSizeTxtLbl(12, 12)

        NovContainer(pnlLev)
        NovBezGroup()

        ' Article code with its name label beside it; the name label is what the ImeArt property
        ' reads and writes.
        DodPoleOpisMe("p-art", 7, lblSifArt, txtSifArt, lblImeArt, 20)
        txtSifArt.Font = New Font(TekProm.FontTek, 15)
        lblImeArt.Font = New Font(TekProm.FontTek, 15)
        DodPoleMe("p-lot", 20, lblLot, txtLot)
        txtLot.Font = New Font(TekProm.FontTekNum, 15)
        DodPoleMe("m-rok", 20, lblRokRed, txtRokRed)
        txtRokRed.Font = New Font(TekProm.FontTekNum, 15)
        DodPoleMe("m-tara", 7, lblTara, txtTara)
        txtTara.Font = New Font(TekProm.FontTekNum, 15)
        DodPoleMe("p-paket", 7, lblPak, txtPak)
        txtPak.Font = New Font(TekProm.FontTekNum, 15)
        DodPoleMe("tezina", 11, lblTezina, txtTezina)
        txtTezina.Font = New Font(TekProm.FontTekNum, 15)
        ' Weight is filled from the scale reading, so Tab skips it.
        txtTezina.TabStop = False

        ' Shows the prompt set by the stable-weight check when a required field is empty.
        lblPoraka.Location = New Point(200, 250)
        lblPoraka.AutoSize = True
        lblPoraka.Font = New Font(TekProm.FontTek, 20)
        lblPoraka.TabStop = False
        lblPoraka.FlatStyle = System.Windows.Forms.FlatStyle.System
        lblPoraka.TextAlign = ContentAlignment.MiddleCenter
        Controls.Add(lblPoraka)

        '20.08.2016
        cmdVoRed.Location = New System.Drawing.Point(80, 360)
        cmdVoRed.Height = 40
        ' Exit text comes from the resource strings; this button replaces the hidden base Kraj
        ' button.
        cmdVoRed.Text = modPrv.resTek.GetStrRob("cmd-kraj")
        Controls.Add(cmdVoRed)

        cmdVaga1.Location = New System.Drawing.Point(250, 360)
        cmdVaga1.Height = 40
        cmdVaga1.Text = "Vaga 1"
        cmdVaga1.Font = New Font(TekProm.FontTek, 10)
        Controls.Add(cmdVaga1)

        ' Displays the shrink percentage loaded for the current article.
        lblProcKalo.Location = New Point(550, 30)
        lblProcKalo.BorderStyle = BorderStyle.FixedSingle
        lblProcKalo.Font = New Font(TekProm.FontTek, 10)
        lblProcKalo.TextAlign = ContentAlignment.MiddleRight
        Controls.Add(lblProcKalo)

        cmdVaga2.Location = New System.Drawing.Point(330, 360)
        cmdVaga2.Height = 40
        cmdVaga2.Text = "Vaga 2"
        cmdVaga2.Font = New Font(TekProm.FontTek, 10)
        Controls.Add(cmdVaga2)

        ' Displays which scale port is currently open.
        lblKojaVaga.Location = New Point(550, 2)
        lblKojaVaga.BorderStyle = BorderStyle.FixedSingle
        lblKojaVaga.Font = New Font(TekProm.FontTek, 10)
        Controls.Add(lblKojaVaga)

        ZavrsiNovBezGroup()

        'GRESKA 8: Ekranot e nisko 
        '08.07.2003
        NovContainer(pnlDesen)

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        StartPosition = FormStartPosition.Manual
        Me.Location = New Point(0, 0)
        ' Pale yellow background (RGB 255, 255, 150) marks the entry panel.
        pnlLev.BackColor = Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(150, Byte))

        Me.Width = 700

        Me.ActiveControl = txtSifArt

        ' Defaults to one package and a lot built from the current date, so a first reading can
        ' pass the stable-weight check without typing these.
        txtPak.Text = "1"
        txtLot.Text = GenerirajLot(Now, "")

        ' The base form's show and exit buttons are not used here; cmdVoRed closes the form
        ' instead.
        cmdPrikazi.Hide()
        cmdKraj.Hide()

    End Sub

    ''' <summary>
    ''' Fixed form height used by the base layout.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer

        'GRESKA 8: Ekranot e nisko
        '07.07.2003
        Return 450

    End Function

    ''' <summary>
    ''' These properties expose the form fields to the caller as trimmed text, trimming in both
    ''' directions.
    ''' </summary>
    Public Property SifraArt() As String
        Get
            Return txtSifArt.Text.Trim
        End Get
        Set(ByVal Value As String)
            txtSifArt.Text = Value.ToString.Trim
        End Set
    End Property

    Public Property ImeArt() As String
        Get
            Return lblImeArt.Text.Trim
        End Get
        Set(ByVal Value As String)
            lblImeArt.Text = Value.ToString.Trim
        End Set
    End Property

    Public Property Pak() As String
        Get
            Return txtPak.Text.Trim
        End Get
        Set(ByVal Value As String)
            txtPak.Text = Value.ToString.Trim
        End Set
    End Property

    Public Property Tezina() As String
        Get
            Return txtTezina.Text.Trim
        End Get
        Set(ByVal Value As String)
            txtTezina.Text = (Value.ToString.Trim)
        End Set
    End Property

    Public Property Lot() As String
        Get
            Return txtLot.Text.Trim
        End Get
        Set(ByVal Value As String)
            txtLot.Text = Value.ToString.Trim
        End Set
    End Property

    Public Property Rok() As String
        Get
            Return txtRokRed.Text.Trim
        End Get
        Set(ByVal Value As String)
            txtRokRed.Text = Value.ToString.Trim
        End Set
    End Property


    ''' <summary>
    ''' Closes the scale connection after the form has closed; the Closing handler also calls
    ''' Zatvori earlier in the same shutdown.
    ''' </summary>
    Private Sub NorrelorOdVaga_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        'Zavrsena obrada
        'GRESKA :
        'Ne e zatvorena vagata
        '22.01.2003

        rVaga.Zatvori()

    End Sub

    Private Sub rVaga_PrimenString(ByVal pProcitano As String) Handles rVaga.PrimenString
        Dim wTez As Decimal
        Dim wTez1, wTara As Decimal

        ' Tare typed by the user is subtracted from every reading before shrink is applied.
        wTara = Konv.TxtVoDec(txtTara.Text)

        ' Net weight is (reading − tare) × (1 − shrink/100); for example, reading 12.5, tare 0.5
        ' and shrink 2 give 12.0 × 0.98 = 11.76.
        wTez1 = ((Konv.TxtVoDec(pProcitano) - wTara) * (1 - bProcKalo / 100))
        wTez = wTez1

        txtTezina.Text = wTez.ToString

    End Sub

    'GRESKA: . Ne proveruvaj dali e stabilna vagata
    '	. Ne go guta enterot od stabilna vaga
    '	. Ne obrnuva uka~je na fokusot posto pecati
    ' za posto pecati, ide na obrnuvanje pred pecatenje da
    ' se napravat site provervi dali e setirano vse sto treba
    '22.01.2003
    Private Sub rVaga_Stabilno() Handles rVaga.Stabilno

        ' Checks run in this order and stop at the first failure: article, weight, packages, lot,
        ' then expiry only when WHMNov10 is set. Each failure clears rVaga's stability flag and
        ' counter and moves focus to the missing field.
        If txtSifArt.Text.Trim = "" Then
            lblPoraka.Text = "Vnesi Artikal"
            rVaga.DaliStabilna = False
            rVaga.StBroj = 0
            Me.ActiveControl = txtSifArt

        ElseIf Konv.ObjVoDec(txtTezina.Text.Trim) = 0 Then
            rVaga.DaliStabilna = False
            rVaga.StBroj = 0

            Me.ActiveControl = txtTezina

        ElseIf txtPak.Text.Trim = "" Then
            lblPoraka.Text = "Vnesi Pakuvawa"
            rVaga.DaliStabilna = False
            rVaga.StBroj = 0

            Me.ActiveControl = txtPak

        ElseIf txtLot.Text.Trim = "" Then
            lblPoraka.Text = "Vnesi Lot"
            rVaga.DaliStabilna = False
            rVaga.StBroj = 0

            Me.ActiveControl = txtLot

            'GRESKA 22:
        ElseIf TekParam.WHMNov10 AndAlso txtRokRed.Text.Trim = "" Then
            lblPoraka.Text = "Vnesi Rok"
            rVaga.DaliStabilna = False
            rVaga.StBroj = 0

            Me.ActiveControl = txtRokRed

        Else
            ' Focus returns to the article code before the event is raised, ready for the next
            ' item.
            Me.ActiveControl = Me.txtSifArt

            RaiseEvent Stabilizirano()
        End If

    End Sub

    Private Sub rVaga_SeriskiGreska(ByVal pGreska As String) _
    Handles rVaga.SeriskiGreska

        ' Any serial error is shown and the form closes, which runs the Closing and Closed
        ' handlers and closes the scale.
        MsgBox(pGreska)

        Close()

    End Sub

    Private Sub NorrelorOdVaga_Closing(ByVal sender As Object, _
ByVal e As System.ComponentModel.CancelEventArgs) _
Handles MyBase.Closing

        ' The scale is closed before the form goes away; DoEvents lets pending messages from the
        ' port run first.
        rVaga.Zatvori()
        System.Windows.Forms.Application.DoEvents()


    End Sub

    Private Sub NorrelorOdVaga_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'GRESKA: . Ne proveruvaj dali e veke vaga otvorena

        lblKojaVaga.Text = "Vaga 1"

        ' A new scale object is created and opened on every load, and the label starts on scale 1,
        ' matching Otvori.
        rVaga = New SeriskiOdVagaCALNOREL
        rVaga.Otvori()

    End Sub

    Private Sub NorrelorOdVagaLANRAVAN_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' F5 raises Stabilizirano directly, skipping every field check done in rVaga_Stabilno.
        If e.KeyCode = Keys.F5 Then
            RaiseEvent Stabilizirano()
            txtSifArt.Focus()

            e.Handled = True
        End If
    End Sub

    Private Sub Stabilno()
        'GRESKA 3:
        '.FOCUS
        '.Ne ja Namenuval Naredbata Za Pecatenje !!!
        '28.06.2003
        PecatiOdmaEtiketa()

    End Sub

    ''' <summary>
    ''' Reads the same fields as PecatiOdmaEtiketa and applies the same one-package default, but
    ''' builds no label.
    ''' </summary>
    Private Sub PecatiOdmaEtiketa1()

        Dim wSifArt As String
        Dim wTezina, wPaketi As Decimal

        rVaga.pStr = ""

        wSifArt = txtSifArt.Text.Trim
        wTezina = Konv.TxtVoDec(txtTezina.Text.Trim)
        wPaketi = Konv.TxtVoDec(txtPak.Text.Trim)
        If wPaketi = 0 Then
            wPaketi = 1
        End If

        Application.DoEvents()

        If wTezina > 0 Then
            Dim wTara As Decimal
            wTara = Konv.TxtVoDec("0")

            Application.DoEvents()

        End If

    End Sub

    ''' <summary>
    ''' Collects article data and the GS1 element string, then creates a PecEtikGS1 from an XML
    ''' template under Etiketi\GS1 in the program folder.
    ''' </summary>
    Private Sub PecatiOdmaEtiketa()


        Dim wEtiket As BazaArtikl
        Dim wGreska As Greski
        Dim wSifArt As String
        Dim wTezina, wPaketi As Decimal
        Dim wTara As Decimal
        Dim wLot, wPorLot, wRok As String
        Dim wRokTraen, wDatProiz As Date
        Dim wDatPak As Date
        Dim wArtBrFr As String

        Dim wIzgledEtiKasici As String  '16.10.2013
        Dim wImeEtiketKasici As String
        Dim wNaslovaEtikEtal As String
        Dim wOznPretpak As String   '09.07.2016
        Dim vAdrDizEkstEtik As String '11.12.2017

        Dim wAdrDizFor As String   '09.07.2016
        Dim wIme_Etiketa, wTipEtiketa As String '09.07.2016

        Dim wDefImeEtiketa As String '09.07.2016
        Dim wSpecOznPost As String  '11.12.2017
        Dim wDeklArt As String
        Dim wOznSerija, wOznSmena As String

        Dim vDanDatZaIzrabSmena As Integer '12.04.2018

        wSifArt = txtSifArt.Text.Trim

        wTezina = Konv.TxtVoDec(txtTezina.Text.Trim)
        wPaketi = Konv.TxtVoDec(txtPak.Text.Trim)
        ' Zero or unparsable packages count as one package.
        If wPaketi = 0 Then
            wPaketi = 1
        End If
        ' Tare is passed to OdLotVoSpecOzn as its factor argument, so with 0 the quantity is
        ' always encoded as a net weight (AI 310n), never as a count.
        wTara = Konv.TxtVoDec("0")

        wSpecOznPost = ""
        wLot = txtLot.Text.Trim
        wPorLot = ""
        wRok = ""
        wArtBrFr = ""
        wIzgledEtiKasici = ""
        wImeEtiketKasici = ""
        wNaslovaEtikEtal = ""
        vAdrDizEkstEtik = ""
        wDeklArt = ""
        wOznSerija = ""
        wOznSmena = ""

        wEtiket = New BazaArtikl
        wDefImeEtiketa = ""
        wAdrDizFor = modPrv.PatekaExe & "Etiketi\GS1\" '09.07.2016
        wIme_Etiketa = "GS128"
        wTipEtiketa = ""
        wOznPretpak = ""

        ' When the article exists, its label type, declaration, name and shelf-life days are
        ' taken; otherwise the defaults above stay empty.
        If wEtiket.Podigni(wSifArt, PodigniOpcii.Postoecki, wGreska) Then   '12.04.2018
            wDefImeEtiketa = wEtiket.TipEtiketa
            wDeklArt = wEtiket.DeklArt

            wOznPretpak = wEtiket.ImeArt.Trim

            vDanDatZaIzrabSmena = wEtiket.RokTraDen
        End If

        ' The template name is GS128 followed by the article's label type, e.g. type A gives
        ' GS128A.xml; with no type, plain GS128.xml is used.
        If wDefImeEtiketa <> "" Then
            wIme_Etiketa = wIme_Etiketa & wDefImeEtiketa
        End If

        ' An empty wSpecOznPost makes OdLotVoSpecOzn build the string from lot, weight and expiry,
        ' and True requests the GS1 generation step.
        wSpecOznPost = OdLotVoSpecOzn(wLot, wSifArt, wTezina, wTara, wPaketi, "", txtRokRed.Text, True)

        ' Articles with a label type use the long constructor with the extra label fields; the
        ' others use the short one.
        If wDefImeEtiketa <> "" Then
            Dim wPecEtikOdRed As PecEtikGS1 = New PecEtikGS1(Me, wSifArt, wOznPretpak, wSpecOznPost, _
            wLot, txtRokRed.Text.Trim, 1, wTezina, wAdrDizFor & wIme_Etiketa & ".xml", _
            wPorLot, wRok, wArtBrFr, wRokTraen, wIzgledEtiKasici, wImeEtiketKasici, wDatProiz, _
            wNaslovaEtikEtal, vAdrDizEkstEtik, wDeklArt, wDatPak, wTipEtiketa, wOznSerija, wOznSmena)
        Else
            Dim wPecEtikOdRed As PecEtikGS1 = New PecEtikGS1(Me, wSifArt, wOznPretpak, wSpecOznPost, _
                    wLot, txtRokRed.Text.Trim, 1, wTezina, wAdrDizFor & wIme_Etiketa & ".xml")
        End If

    End Sub

    ''' <summary>
    ''' Builds a GS1 element string. The prefix is AI 02 (content GTIN) or AI 240 (article code),
    ''' followed by AI 37 (count) or AI 310n (net weight), then AI 15 (expiry) and AI 10 (lot), with
    ''' Chr(29) as the group separator after variable-length fields. When GS1 generation is
    ''' requested, the result goes through BarAnalizaGS1.GenerirajGS1.
    ''' </summary>
    Public Shared Function OdLotVoSpecOzn(ByVal wLot As String, ByVal wSifArt As String, _
    ByVal wKolic As Decimal, ByVal wFaktor As Decimal, ByVal wPaketi As Decimal, _
    ByVal wSpecOznPost As String, ByVal wRokRed As String, Optional ByVal wSakamGS1Fors As Boolean = False) As String


        Dim vSakamGS1Fors As Boolean
        ' The optional flag is compared with this True value, so GS1 generation runs only when the
        ' caller passes True.
        vSakamGS1Fors = True

        Dim wBroj As Integer
        Dim wGreska As Greski
        Dim wBarKodovi As BazaABarPak.BarKodovi
        Dim wBazaABarPak As BazaABarPak

        Dim wSpecOzn As String
        Dim wOmotSpecOzn As String
        Dim wOmotIdentArt As String
        Dim wOmotKolic As String
        Dim wOmotRok As String
        Dim vDaliNajdenBarKodZaPakPecRabM As Boolean
        Dim wPaketi1 As Decimal
        Dim vKolic, vPrevKolic As String
        Dim vDaliTrebaBarKod As Boolean

        Dim vDaliKolicPetTar As Boolean     '25.03.2019

        wSpecOzn = ""
        wOmotIdentArt = ""

        vDaliTrebaBarKod = True
        vDaliKolicPetTar = True

        wOmotSpecOzn = "020"

        If wSpecOznPost = "" Then

            If wRokRed.Trim = "" Then
                ' With no expiry, the lot stands in for the date, padded to six characters: lot AB
                ' becomes AB followed by four spaces.
                wOmotRok = wLot.PadRight(6)
            Else    'GRESKA 11: Se pomesti rokRed.Trim
                wOmotRok = wRokRed
            End If

            If wOmotRok.Length > 6 Then
                wOmotRok = wOmotRok.Substring(0, 6)
            End If
            ' The expiry is cut to six characters and prefixed with AI 15, e.g. expiry YYMMDD
            ' becomes 15YYMMDD.
            wOmotRok = "15" + wOmotRok

            wOmotIdentArt = ""
            vDaliNajdenBarKodZaPakPecRabM = False

            wBazaABarPak = New BazaABarPak
            wBazaABarPak.Sifra_Art = wSifArt

            If wBazaABarPak.Podigni(True, PodigniOpcii.Postoecki, wGreska) Then
                ' A bar code registered for this factor is tried first, then the one registered
                ' for quantity 0. Padding to 13 digits after the 020 prefix gives the 14-digit
                ' GTIN that AI 02 expects.
                If wBazaABarPak.DajBarKodZaKolic(wFaktor, wBarKodovi) Then
                    vDaliNajdenBarKodZaPakPecRabM = True

                    If wBarKodovi.BarKOd IsNot Nothing AndAlso wBarKodovi.BarKOd.Trim <> "" Then
                        wOmotIdentArt = wBarKodovi.BarKOd.PadLeft(13, "0")
                    End If
                End If

                If vDaliNajdenBarKodZaPakPecRabM = False AndAlso wBazaABarPak.DajBarKodZaKolic(0, wBarKodovi) Then
                    vDaliNajdenBarKodZaPakPecRabM = True

                    If wBarKodovi.BarKOd IsNot Nothing AndAlso wBarKodovi.BarKOd.Trim <> "" Then
                        wOmotIdentArt = wBarKodovi.BarKOd.PadLeft(13, "0")
                    End If
                End If
            End If

            ' Without any bar code, the article code is used under AI 240, and ZapisGS1 later gets
            ' it as additional information instead of an item identifier.
            If wOmotIdentArt.Trim = "" Then
                wOmotSpecOzn = "240"
                wOmotIdentArt = wSifArt + Chr(29)
                vDaliTrebaBarKod = False
            End If

            ' Whole quantity with a whole nonzero factor is encoded as a count under AI 37:
            ' quantity 24 and factor 6 give 374 followed by the separator.
            If wFaktor <> 0 AndAlso Math.Floor(wFaktor) = wFaktor AndAlso wKolic = Math.Floor(wKolic) Then

                wOmotKolic = "37" + Math.Round(wKolic / wFaktor, 0).ToString + Chr(29)
                vDaliKolicPetTar = False

            Else

                ' Weight per package is encoded; packages of 0 are treated as 1.
                wPaketi1 = wPaketi
                If wPaketi1 = 0 Then
                    wPaketi1 = 1
                End If

                wBroj = 0

                'overa novupatvanje na bracna kolicina
                If TekParam.FormaBarGS1.DecZaKolic = -1 Then
                    vKolic = wKolic.ToString.Trim
                    While vKolic.Length > 1
                        vPrevKolic = vKolic.Substring(vKolic.Length - 1, 1)

                        If vPrevKolic = "." OrElse vPrevKolic = "," Then
                            Exit While
                        ElseIf vPrevKolic = "0" And wBroj = 0 Then
                        Else
                            wBroj += 1
                        End If

                        vKolic = vKolic.Substring(0, vKolic.Length - 1)
                    End While
                Else
                    wBroj = TekParam.FormaBarGS1.DecZaKolic
                End If

                vKolic = NumTextBox.NajdiFormat(wBroj, wBroj)
                ' The rounded quantity per package, with separators removed, must fit in six
                ' digits; otherwise the weight element is left out. With 11.76 and 2 decimals, it
                ' becomes 1176 under AI 3102.
                wOmotKolic = Math.Round(wKolic / wPaketi1, wBroj).ToString(vKolic)

                wOmotKolic = wOmotKolic.Replace(".", "")
                wOmotKolic = wOmotKolic.Replace(",", "")

                If wOmotKolic.Length > 6 Then '25.03.2019
                    wOmotKolic = ""
                Else
                    wOmotKolic = TekProm.SrediSifra(wOmotKolic, 6)
                    wOmotKolic = "310" + wBroj.ToString + wOmotKolic '25.03.2019
                End If
            End If

            ' The order is identifier, quantity, expiry, then lot under AI 10 followed by the
            ' separator when a lot is present.
            wSpecOzn = wOmotSpecOzn + wOmotIdentArt + wOmotKolic + wOmotRok
            If wLot.Trim <> "" Then
                wSpecOzn = wSpecOzn + "10" + wLot.Trim + Chr(29)
            End If
        Else
            wSpecOzn = wSpecOznPost
        End If

        ' From here on the string holds the lot text, and that is what GenerirajGS1 receives and
        ' what is returned when GS1 generation is not requested.
        wSpecOzn = wLot

        If wSakamGS1Fors = vSakamGS1Fors Then

            Dim vString1, vString2 As String
            Dim zapisGS1 As BarAnalizaGS1.ZapisGS1

            vString1 = ""
            vString2 = ""

            ' ZapisGS1 gets the bar code as item identifier only when one was found, and gets the
            ' weight as net weight unless the count path under AI 37 was taken.
            If vDaliTrebaBarKod = True Then
                zapisGS1.Identif_Art = wOmotIdentArt.Trim
            Else
                zapisGS1.DodatnaInformacija = wSifArt.Trim
            End If

            If vDaliKolicPetTar = True Then
                zapisGS1.NetoTezina = wKolic
            Else
                zapisGS1.Kolic = wKolic
            End If

            zapisGS1.RokTraenje = wRokRed
            zapisGS1.LotBr = wLot

            ' When GenerirajGS1 reports failure, its message in vString1 is shown and an empty
            ' string is returned.
            If BarAnalizaGS1.GenerirajGS1(zapisGS1, wSpecOzn, vString2, vString1) = False Then
                MsgBox(vString1)
                Return ""
            End If
        End If

        Return wSpecOzn
    End Function

    Public Shared Function GenerirajLot1(ByVal wSifArt As String, ByVal wBoja As String, ByVal wGolemina As String) As String
        ' Joins code, colour and size as "code colour:size", e.g. A1, red and M give "A1 red:M".
        Return wSifArt.Trim + " " + wBoja.Trim + ":" + wGolemina.Trim
    End Function

    ''' <summary>
    ''' Builds a fixed-layout code: M, the article code left-padded with zeros to six, the lot
    ''' padded or cut to nine, then a seven-character quantity.
    ''' </summary>
    Public Shared Function OdLotVoSpecOzn1(ByVal wLot As String, ByVal wSifArt As String, ByVal wKolic As Decimal, ByVal wFaktor As Decimal, ByVal wPaketi As Decimal) As String
        Dim wSpecOzn, wOmotKolic As String
        Dim wTez As Decimal
        Dim wOmotLot As String

        wSpecOzn = ""
        wOmotLot = wLot.PadRight(9)
        If wOmotLot.Length > 9 Then
            wOmotLot = wOmotLot.Substring(0, 9)
        End If

        If wFaktor <> 0 AndAlso Math.Floor(wFaktor) = wFaktor Then
            ' A whole nonzero factor is written as P plus six digits, e.g. factor 12 gives
            ' P000012.
            wOmotKolic = "P" + Convert.ToInt32(wFaktor).ToString.PadLeft(6, "0")
        Else
            If wPaketi <> 0 Then
                ' Otherwise, weight per package is rounded to three decimals, cut to seven
                ' characters, given a trailing dot if none is present, and zero-padded on the
                ' left: 2.5 becomes 00002.5.
                wTez = Math.Round(wKolic / wPaketi, 3)
                wOmotKolic = wTez.ToString
            Else
                wTez = Math.Round(wKolic, 3)
                wOmotKolic = wTez.ToString
            End If

            If wOmotKolic.Length > 7 Then
                wOmotKolic = wOmotKolic.Remove(7, wOmotKolic.Length - 7)
            End If
            If wOmotKolic.IndexOf("."c) < 0 Then
                wOmotKolic = wOmotKolic & "."
            End If
            wOmotKolic = wOmotKolic.PadLeft(7, "0")
        End If

        wSpecOzn = "M" + wSifArt.PadLeft(6, "0") + wOmotLot + wOmotKolic

        Return wSpecOzn

    End Function


    Private Function GenerirajLot(ByVal wDatumDok As Date, ByVal wDodOzn As String) As String
        Dim wLot As String
        wLot = ""
        ' Lot is YYMMDD of the given date plus the trimmed suffix, cut to nine characters, so at
        ' most three suffix characters survive.
        wLot = wDatumDok.Year.ToString.Substring(2, 2) + wDatumDok.Month.ToString.PadLeft(2, "0") + _
        wDatumDok.Day.ToString.PadLeft(2, "0")

        wLot = wLot + wDodOzn.Trim

        If wLot.Length > 9 Then
            wLot = wLot.Substring(0, 9)
        End If

        Return wLot

    End Function


    Private Sub txtTara_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTara.Validated
        ' After the tare is entered, focus goes back to the article code.
        Me.ActiveControl = txtSifArt
    End Sub
    '20.08.2016
    Private Sub cmdVoRed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdVoRed.Click
        ' Exit closes the scale before closing the form; the Closing handler then closes it again.
        rVaga.Zatvori()
        System.Windows.Forms.Application.DoEvents()
        Close()
    End Sub
    '20.08.2016
    Private Sub cmdVaga1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdVaga1.Click
        ' Switching scales closes the current port, clears the weight and tare readings from the
        ' old scale and its reading buffer, then opens scale 1 through Otvori.
        rVaga.Zatvori()

        lblKojaVaga.Text = "Vaga 1"
        txtTezina.Text = ""
        txtTara.Text = ""
        txtSifArt.Focus()

        System.Windows.Forms.Application.DoEvents()

        rVaga.pStr = ""
        rVaga.Otvori()

    End Sub
    '20.08.2016
    Private Sub cmdVaga2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdVaga2.Click
        rVaga.Zatvori()

        lblKojaVaga.Text = "Vaga 2"
        txtTezina.Text = ""
        txtTara.Text = ""
        txtSifArt.Focus()

        System.Windows.Forms.Application.DoEvents()

        rVaga.pStr = ""
        ' Scale 2 uses Otvori2; otherwise the reset steps are the same as for scale 1.
        rVaga.Otvori2()

    End Sub


    Private Sub txtSifArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifArt.Validated
        Dim vArtikl As New BazaArtikl
        Dim wGreska As Greski

        ' Loads the article's shrink percentage for the next readings; an unknown code resets it
        ' to 0 so no shrink is applied.
        If vArtikl.Podigni(txtSifArt.Text.Trim, PodigniOpcii.Postoecki, wGreska) Then
            bProcKalo = vArtikl.ProcKalo
        Else
            bProcKalo = 0
        End If

        lblProcKalo.Text = Konv.ObjVoStr(bProcKalo) & " %"

    End Sub
    Public Delegate Sub SetTextCallback(ByVal [text] As String)

    Private Sub txtRokRed_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRokRed.Enter
        Dim vGreska As Greski

        Dim vArtikl As New BazaArtikl
        ' Expiry defaults to today plus the article's shelf-life days, or today when the article
        ' is not found; for example, 10 shelf-life days give the date ten days ahead.
        Dim wDatum As Date = Today.Date
        If vArtikl.Podigni(txtSifArt.Text.Trim, PodigniOpcii.Postoecki, vGreska) Then
            wDatum = wDatum.AddDays(vArtikl.RokTraDen)
        End If

        ' The date is written as YYMMDD only when it is later than Konv.DefDatum, so the field is
        ' left unchanged otherwise.
        If wDatum > Konv.DefDatum Then

            Dim wDen, wMesec, wGodina As Integer

            wGodina = wDatum.Year
            wMesec = wDatum.Month
            wDen = wDatum.Day

            txtRokRed.Text = wGodina.ToString.Substring(2, 2) + _
                wMesec.ToString.PadLeft(2, "0") + _
                wDen.ToString.PadLeft(2, "0")

        End If
    End Sub

End Class
