' A weighing form that reads net weight from a serial scale, taking off a tare and the article's
' loss percentage from each reading. The tare is either typed in or, in the "K" layout, built from
' cart, bar and hook weights. Leaving the article code loads its loss percentage, recomputes the
' tare and may open a lot-selection dialog fed by a stored procedure. When the scale reports a
' stable reading, the form checks article, weight, packages and lot in that order, then raises
' Stabilizirano. The scale is opened on Load, switched by two buttons and closed on exit and
' close.
Option Explicit On 
Option Strict On

Imports System.Data
Imports System.Data.SqlClient
Imports System.ComponentModel


Public Class NorrelorOdVaga
    Inherits NorrelorOpst

    Public Delegate Sub SetTextCallback(ByVal text As String)

    ''' <summary>
    ''' Raised only from rVaga_Stabilno, after every field check passes; listeners can then read the
    ''' public properties.
    ''' </summary>
    Public Event Stabilizirano()
    ''' <summary>
    ''' Created in the Load handler, so its events start only after the form has loaded; Zatvori is
    ''' called before each reopen and on every close path.
    ''' </summary>
    Private WithEvents rVaga As SeriskiOdVaga
    ''' <summary>
    ''' Loss percentage of the current article, set when txtSifArt is validated (0 if the article
    ''' isn't found) and applied to every scale reading.
    ''' </summary>
    Private bProcKalo As Decimal
    ''' <summary>
    ''' "K" selects the medium layout with cart, bar and hook fields and a computed tare; any other
    ''' value gives the small layout with tare typed in.
    ''' </summary>
    Private sKojaTara As String

    ''' <summary>
    ''' Holds the constructor's option string; any value other than "N" locks the packages box.
    ''' </summary>
    Private bMagOgrPakZaKG As String = ""
    ''' <summary>
    ''' Defaults to "1". Assigning it through MojaOrgEd also looks up bSifra_Oe_Whm.
    ''' </summary>
    Private bMojaOrgEd As String = "1"
    ''' <summary>
    ''' "S" makes article validation open the lot-balance dialog; otherwise the WHM lot dialog is
    ''' used when WHMNov10 is on.
    ''' </summary>
    Private bLotoviEvid As String = "N"
    ''' <summary>
    ''' With WHMNov10 on, "V" makes load generate a date-based lot; any other value leaves the lot
    ''' empty for the WHM dialog to fill.
    ''' </summary>
    Private bVlIzl As String = "V"

    ''' <summary>
    ''' Warehouse org-unit code from the org-unit record, 0 when not positive; when above 0 it takes
    ''' priority in the WHM lot query.
    ''' </summary>
    Private bSifra_Oe_Whm As Int32

    ''' <summary>
    ''' The option string goes to the base form and is also kept to decide whether packages can be
    ''' edited.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost)

        bMagOgrPakZaKG = AktMoznost

        InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        ImeIzvestaj = ""
    End Function

    ''' <summary>
    ''' Reads sKojaTara to choose the layout and field set, so KojaTara has to be set before this
    ''' runs.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = CType(Me, ContainerControl)

        OpstiPodatociForma("", 250, TekProm.fontTekNum, 9, 500)
        If sKojaTara = "K" Then
            SetirajParamForma(TekProm.TipoviMaski.Sredna)
        Else
            SetirajParamForma(TekProm.TipoviMaski.Mala)
        End If
        SetFontSizeTxtLbl(12, 12)

        NovContainer(pnlLev)

        NovBezGroup()
        DodPoleOpisMe("p-art", 7, lblSifArt, txtSifArt, lblImeArt, 20)
        txtSifArt.Font = New System.Drawing.Font(TekProm.fontTek, 15)
        lblImeArt.Font = New System.Drawing.Font(TekProm.fontTek, 15)
        DodPoleMe("p-lot", 20, lblLot, txtLot)
        ' txtRok exists only under WHMNov10, the same condition that lets PrikWHMSostojbiPoLotovi
        ' write the expiry into it.
        If TekParam.WHMNov10 Then
            DodPoleMe("m-rok", 20, lblRok, txtRok)
            txtRok.Font = New System.Drawing.Font(TekProm.fontTekNum, 15)
        End If
        txtLot.Font = New System.Drawing.Font(TekProm.fontTekNum, 15)
        ' Cart weight, two bar weights with their counts, and a hook weight with two counts; all
        ' of them feed the tare in txtKolicKG_Validated.
        If sKojaTara = "K" Then
            NadoluTekMe(0.5)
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
            txtKolicKG.Font = New System.Drawing.Font(TekProm.fontTekNum, 12)
            txtSipkaKG.Font = New System.Drawing.Font(TekProm.fontTekNum, 12)
            txtBrSipkaKG.Font = New System.Drawing.Font(TekProm.fontTekNum, 12)
            txtSipkaKG2.Font = New System.Drawing.Font(TekProm.fontTekNum, 12)
            txtBrSipkaKG2.Font = New System.Drawing.Font(TekProm.fontTekNum, 12)
            txtCengKG.Font = New System.Drawing.Font(TekProm.fontTekNum, 12)
            txtBrCengKG.Font = New System.Drawing.Font(TekProm.fontTekNum, 12)
            txtBrCengKG2.Font = New System.Drawing.Font(TekProm.fontTekNum, 12)
            NadoluTekMe(0.5)
        End If
        DodPoleMe("m-tara", 8, lblTara, txtTara)
        txtTara.Font = New System.Drawing.Font(TekProm.fontTekNum, 15)
        DodPoleMe("p-paket", 7, lblPak, txtPak)
        txtPak.Font = New System.Drawing.Font(TekProm.fontTekNum, 15)
        ' Packages stay editable only when the option string is "N".
        If bMagOgrPakZaKG <> "N" Then
            txtPak.Enabled = False
        End If
        DodPoleMe("tezina", 11, lblTezina, txtTezina)
        txtTezina.Font = New System.Drawing.Font(TekProm.fontTekNum, 15)
        ' Net weight is written by the scale handler, so tabbing skips it.
        txtTezina.TabStop = False
        lblPoraka.Location = New Point(200, 250)
        lblPoraka.AutoSize = True
        lblPoraka.Font = New System.Drawing.Font(TekProm.fontTek, 20)
        lblPoraka.TabStop = False
        lblPoraka.FlatStyle = FlatStyle.System
        lblPoraka.TextAlign = ContentAlignment.MiddleCenter
        Controls.Add(lblPoraka)
        cmdVaga1.Location = New Point(250, 460)
        cmdVaga1.Height = 40
        cmdVaga1.Text = "Vaga 1"
        cmdVaga1.Font = New System.Drawing.Font(TekProm.fontTek, 10)
        Controls.Add(cmdVaga1)
        cmdVaga2.Location = New Point(330, 460)
        cmdVaga2.Height = 40
        cmdVaga2.Text = "Vaga 2"
        cmdVaga2.Font = New System.Drawing.Font(TekProm.fontTek, 10)
        Controls.Add(cmdVaga2)
        lblKojaVaga.Location = New Point(550, 2)
        lblKojaVaga.BorderStyle = BorderStyle.FixedSingle
        lblKojaVaga.Font = New System.Drawing.Font(TekProm.fontTek, 10)
        Controls.Add(lblKojaVaga)
        lblProcKalo.Location = New Point(550, 30)
        lblProcKalo.BorderStyle = BorderStyle.FixedSingle
        lblProcKalo.Font = New System.Drawing.Font(TekProm.fontTek, 10)
        lblProcKalo.TextAlign = ContentAlignment.MiddleRight
        Controls.Add(lblProcKalo)
        cmdVoRed.Location = New Point(80, 460)
        cmdVoRed.Height = 40
        cmdVoRed.Text = resTek.GetStrRob("cmd-kraj")
        cmdVoRed.Font = New System.Drawing.Font(TekProm.fontTek, 10)
        Controls.Add(cmdVoRed)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        StartPosition = FormStartPosition.Manual
        Location = New Point(0, 0)

        pnlLev.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(150, Byte))
        Me.Width = 700

        ActiveControl = txtSifArt
        txtPak.Text = "1"
        ' Under WHMNov10 the lot is regenerated or cleared on every load; otherwise a date lot is
        ' filled in only when the box is empty, so an existing lot is kept.
        If TekParam.WHMNov10 Then
            If bVlIzl = "V" Then
                txtLot.Text = GenerirajLot(Date.Now, "")
            Else
                txtLot.Text = ""
            End If
        Else
            If txtLot.Text = "" Then
                txtLot.Text = GenerirajLot(Date.Now, "")
            End If
        End If

        cmdPrikazi.Hide()
        cmdKraj.Hide()

        ' Default tare parts. The counts start empty, so once validated the tare comes out as 80
        ' until bar or hook counts are entered.
        If sKojaTara = "K" Then
            txtKolicKG.Text = "80"
            txtSipkaKG.Text = "0.5"
            txtSipkaKG2.Text = "0.45"
            txtCengKG.Text = "0.025"
        End If

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = 550
    End Function

    ''' <summary>
    ''' Every text property trims on both get and set, so callers never see surrounding spaces.
    ''' </summary>
    Public Property SifraArt() As String
        Get
            Return txtSifArt.Text.Trim()
        End Get
        Set(ByVal Value As String)
            txtSifArt.Text = Value.ToString.Trim
        End Set
    End Property

    Public Property ImeArt() As String
        Get
            Return lblImeArt.Text.Trim()
        End Get
        Set(ByVal Value As String)
            lblImeArt.Text = Value.ToString.Trim
        End Set
    End Property

    Public Property Pak() As String
        Get
            Return txtPak.Text.Trim()
        End Get
        Set(ByVal Value As String)
            txtPak.Text = Value.ToString.Trim
        End Set
    End Property

    Public Property Tezina() As String
        Get
            Return txtTezina.Text.Trim()
        End Get
        Set(ByVal Value As String)
            txtTezina.Text = Value.ToString.Trim
        End Set
    End Property

    Public Property Lot() As String
        Get
            Return txtLot.Text.Trim()
        End Get
        Set(ByVal Value As String)
            txtLot.Text = Value.ToString.Trim
        End Set
    End Property

    Public Property Rok() As String
        Get
            Return txtRok.Text.Trim()
        End Get
        Set(ByVal Value As String)
            txtRok.Text = Value.ToString.Trim
        End Set
    End Property

    ''' <summary>
    ''' Stores the trimmed code and loads the org-unit record; if the load fails, bSifra_Oe_Whm
    ''' keeps whatever value it had before.
    ''' </summary>
    Public Property MojaOrgEd() As String
        Get
            Return bMojaOrgEd
        End Get
        Set(ByVal Value As String)
            bMojaOrgEd = Value.ToString.Trim
            Dim Greski As Greski

            Dim MojaOrgEdBaza As New BazaOrgEd
            If MojaOrgEdBaza.Podigni(bMojaOrgEd, PodigniOpcii.Postoecki, Greski) Then
                If MojaOrgEdBaza.Sifra_Oe_Whm > 0 Then
                    bSifra_Oe_Whm = MojaOrgEdBaza.Sifra_Oe_Whm
                Else
                    bSifra_Oe_Whm = 0
                End If
            End If
        End Set
    End Property


    Public Property VlIzl() As String
        Get
            Return bVlIzl
        End Get
        Set(ByVal Value As String)
            bVlIzl = Value.ToString.Trim
        End Set
    End Property


    Public Property LotoviEvid() As String
        Get
            Return bLotoviEvid
        End Get
        Set(ByVal Value As String)
            bLotoviEvid = Value.ToString.Trim
        End Set
    End Property

    Public Property KojaTara() As String
        Get
            Return sKojaTara
        End Get
        Set(ByVal Value As String)
            sKojaTara = Value.ToString.Trim
        End Set
    End Property

    ''' <summary>
    ''' Zatvori also runs from the Closing handler and from cmdVoRed, so it is reached more than
    ''' once for a single close.
    ''' </summary>
    Private Sub NorrelorOdVaga_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        rVaga.Zatvori()
    End Sub

    ''' <summary>
    ''' Net = (reading − tare) × (1 − loss/100). Example: reading 100.5, tare 80.5, loss 2 gives 20
    ''' × 0.98 = 19.6.
    ''' </summary>
    Private Sub rVaga_PrimenString(ByVal pProcitano As String) Handles rVaga.PrimenString
        Dim NovaTezina As Decimal
        Dim NovaTara As Decimal

        NovaTara = Konv.TxtVoDec(txtTara.Text)
        NovaTezina = (Konv.TxtVoDec(pProcitano) - NovaTara) * (1 - bProcKalo / 100)
        txtTezina.Text = NovaTezina.ToString

    End Sub

    ''' <summary>
    ''' Queries sp_DajSoMagZaArt for the article using the org unit from configuration (not
    ''' bMojaOrgEd) and replaces the lot only when the dialog returns a non-blank lot.
    ''' </summary>
    Private Sub PrikSostojbiPoLotovi()
        Dim zaLotCom As System.Data.SqlClient.SqlCommand = New SqlCommand
        Dim Pronajden As Boolean = False
        Dim TezZaPriem As Decimal = Konv.TxtVoDec(txtTezina.Text)
        Dim wSifraOE As String = Zemi.ZemiKonfig("MojaOrgEd").Trim

        Try
            With zaLotCom
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajSoMagZaArt"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", wSifraOE))
                .Parameters.Add(New SqlParameter("@Sifra_Art", txtSifArt.Text))
            End With

            Using SelektLotDial As New frmSelektLot(zaLotCom, txtLot.Text, SostDataObj.DefiniranNov, TezZaPriem, "D", "I", 1)

            SelektLotDial.ShowDialog()
            Dim tLotBr1 As String = SelektLotDial.OdbranLotBr
            If tLotBr1.Trim <> "" Then
                txtLot.Text = tLotBr1
            End If
            SelektLotDial.Close()
            End Using

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The checks run in a fixed order. Each failure clears DaliStabilna and StBroj so the scale
    ''' must settle again before retrying. A zero weight fails without a message, and a previous
    ''' message is not cleared on success.
    ''' </summary>
    Private Sub rVaga_Stabilno() Handles rVaga.Stabilno
        If txtSifArt.Text.Trim = "" Then
            lblPoraka.Text = "Vnesi Artikal"
            rVaga.DaliStabilna = False
            rVaga.StBroj = 0
            ActiveControl = txtSifArt
        ElseIf Konv.ObjVoDec(txtTezina.Text.Trim) = 0 Then
            rVaga.DaliStabilna = False
            rVaga.StBroj = 0
        ElseIf txtPak.Text.Trim = "" Then
            lblPoraka.Text = "Vnesi Pakuvawa"
            rVaga.DaliStabilna = False
            rVaga.StBroj = 0
            ActiveControl = txtPak
        ElseIf txtLot.Text.Trim = "" Then
            lblPoraka.Text = "Vnesi Lot"
            rVaga.DaliStabilna = False
            rVaga.StBroj = 0
            ActiveControl = txtLot
        Else
            ActiveControl = txtSifArt
            RaiseEvent Stabilizirano()
        End If

    End Sub


    ''' <summary>
    ''' Closing the form runs the Closing and Closed handlers, which close the port.
    ''' </summary>
    Private Sub rVaga_SeriskiGreska(ByVal pGreska As String) Handles rVaga.SeriskiGreska
        MsgBox(pGreska)
        Close()
    End Sub

    Private Sub NorrelorOdVaga_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        rVaga.Zatvori()
    End Sub

    ''' <summary>
    ''' The port is closed before it is opened, and DoEvents lets the cleared weight and the focus
    ''' change be processed first; scale 1 is the default.
    ''' </summary>
    Private Sub NorrelorOdVaga_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        rVaga = New SeriskiOdVaga(False)
        lblKojaVaga.Text = "Vaga 1"
        rVaga.Zatvori()
        txtTezina.Text = ""
        txtSifArt.Focus()
        Application.DoEvents()
        rVaga.Otvori()

    End Sub

    ''' <summary>
    ''' Prints a label for the current entry and then lets pending UI messages run.
    ''' </summary>
    Private Sub Stabilno()
        PecatiOdmaEtiketa()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Packages of 0 become 1, and the factor passed is 0, so the special code always takes the
    ''' weight-per-package branch.
    ''' </summary>
    Private Sub PecatiOdmaEtiketa()
        Dim oPEtik As PecEtik

        Dim wSifArt As String
        Dim wTezina As Decimal
        Dim wPaketi As Decimal
        Dim wNormKolic As Decimal

        wSifArt = txtSifArt.Text.Trim
        wTezina = Konv.TxtVoDec(txtTezina.Text.Trim)
        wPaketi = Konv.TxtVoDec(txtPak.Text.Trim)
        If wPaketi = 0 Then
            wPaketi = 1
        End If
        wNormKolic = Konv.TxtVoDec("0")
        Dim wSpecOzn As String = OdLotVoSpecOzn(txtLot.Text, wSifArt, wTezina, wNormKolic, wPaketi)

        oPEtik = New PecEtik(Me, wSifArt, wSpecOzn, txtLot.Text.Trim, Konv.ObjVoInt(wPaketi))

        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Builds "M" + article left-padded with zeros to 6 + lot padded or cut to 9 + a 7-character
    ''' quantity part. Example: lot "240115", article "123", quantity 25, factor 0, packages 2 →
    ''' 12.5 → "M000123240115   00012.5".
    ''' </summary>
    Public Shared Function OdLotVoSpecOzn(ByVal wLot As String, ByVal wSifArt As String, ByVal wKolic As Decimal, ByVal wFaktor As Decimal, ByVal wPaketi As Decimal) As String

        Dim SpecOzn As String = ""

        Dim LotPad As String = wLot.PadRight(9)
        If LotPad.Length > 9 Then LotPad = LotPad.Substring(0, 9)

        Dim GolemPom As String
        ' A non-zero whole factor is coded as "P" plus six digits, e.g. factor 12 gives "P000012".
        If wFaktor <> 0 AndAlso Math.Floor(wFaktor) = wFaktor Then
            GolemPom = "P" & Convert.ToInt32(wFaktor).ToString.PadLeft(6, "0"c)
        Else
            If wPaketi <> 0 Then
                Dim TezMalBroj As Decimal = Math.Round(wKolic / wPaketi, 3)
                GolemPom = TezMalBroj.ToString(System.Globalization.CultureInfo.InvariantCulture)
            Else
                Dim TezMalBroj As Decimal = Math.Round(wKolic, 3)
                GolemPom = TezMalBroj.ToString(System.Globalization.CultureInfo.InvariantCulture)
            End If
            ' Cuts to 7 characters, dropping trailing decimals: 1234.567 becomes "1234.56".
            If GolemPom.Length > 7 Then GolemPom = GolemPom.Remove(7, GolemPom.Length - 7)
            ' Whole results get a trailing dot so the part still reads as a decimal: 5 becomes
            ' "5." and then "000005.".
            If GolemPom.IndexOf("."c) < 0 Then GolemPom = GolemPom & "."
            GolemPom = GolemPom.PadLeft(7, "0"c)
        End If
        SpecOzn = "M" & wSifArt.PadLeft(6, "0"c) & LotPad & GolemPom

        Return SpecOzn

    End Function


    ''' <summary>
    ''' The lot is the date's two-digit year, month and day (six digits) plus the trimmed suffix,
    ''' capped at 9 characters to fit the lot slot in OdLotVoSpecOzn.
    ''' </summary>
    Private Function GenerirajLot(ByVal wDatumDok As Date, ByVal wDodOzn As String) As String
        Dim Pom1 As String
        Dim wLot As String = ""
        Pom1 = wDatumDok.Year.ToString.Substring(2, 2) & wDatumDok.Month.ToString.PadLeft(2, "0"c) _
         & wDatumDok.Day.ToString.PadLeft(2, "0"c)
        wLot = Pom1 & wDodOzn.Trim
        If wLot.Length > 9 Then
            wLot = wLot.Substring(0, 9)
        End If
        GenerirajLot = wLot
    End Function

    ''' <summary>
    ''' Focus goes back to the article code after the tare is entered.
    ''' </summary>
    Private Sub txtTara_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTara.Validated
        ActiveControl = txtSifArt
    End Sub

    Private Sub cmdVoRed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdVoRed.Click
        rVaga.Zatvori()
        Application.DoEvents()
        Close()
    End Sub

    ''' <summary>
    ''' Switching scales always closes the port, clears the shown weight and reopens it; scale 1
    ''' uses Otvori.
    ''' </summary>
    Private Sub cmdVaga1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdVaga1.Click
        lblKojaVaga.Text = "Vaga 1"
        rVaga.Zatvori()
        txtTezina.Text = ""
        txtSifArt.Focus()
        Application.DoEvents()
        rVaga.Otvori()
    End Sub

    ''' <summary>
    ''' Scale 2 uses Otvori2 after the same close-and-clear steps.
    ''' </summary>
    Private Sub cmdVaga2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdVaga2.Click
        lblKojaVaga.Text = "Vaga 2"
        rVaga.Zatvori()
        txtTezina.Text = ""
        txtSifArt.Focus()
        Application.DoEvents()
        rVaga.Otvori2()
    End Sub

    ''' <summary>
    ''' The org code starts as bMojaOrgEd, is replaced by bSifra_Oe_Whm when that is positive, and
    ''' otherwise by WHM_Def_Org when that is neither "S" nor blank. Lot and expiry are overwritten
    ''' even when blank. The function returns False when the dialog reports negative stock or an
    ''' exception is shown.
    ''' </summary>
    Private Function PrikWHMSostojbiPoLotovi() As Boolean
        PrikWHMSostojbiPoLotovi = True
        Dim zaLotCom As System.Data.SqlClient.SqlCommand = New SqlCommand
        Dim pronajden As Boolean = False
        Dim TezZaPriem As Decimal = Konv.TxtVoDec(txtTezina.Text)
        Dim wSifraOE As Int32 = 0

        Try
            wSifraOE = Konv.ObjVoInt(bMojaOrgEd)
            If bSifra_Oe_Whm > 0 Then
                wSifraOE = bSifra_Oe_Whm
            End If
            With zaLotCom
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_zal_art_od_WhmSost"

                .Parameters.Clear()
                If TekParam.WHM_Def_Org.Trim <> "S" AndAlso TekParam.WHM_Def_Org.Trim <> "" AndAlso bSifra_Oe_Whm = 0 Then
                    wSifraOE = Konv.ObjVoInt(TekParam.WHM_Def_Org)
                End If

                .Parameters.Add(New SqlParameter("@Sifra_OE", wSifraOE))
                .Parameters.Add(New SqlParameter("@Sifra_Art", txtSifArt.Text))
            End With
            Using SelektLotDial As New frmSelektWHMLot(zaLotCom, txtLot.Text, "", "", SostDataObj.DefiniranNov, TezZaPriem, "D", "I", 1)

            SelektLotDial.ShowDialog()
            Dim tLotBr1 As String = SelektLotDial.OdbranLotBr
            txtLot.Text = tLotBr1
            txtRok.Text = SelektLotDial.OdbranRok
            PrikWHMSostojbiPoLotovi = Not SelektLotDial.NegativnaZaliha
            SelektLotDial.Close()
            End Using

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            PrikWHMSostojbiPoLotovi = False
        End Try

    End Function

    ''' <summary>
    ''' Loads the loss percentage, recomputes the tare, then opens a lot dialog only when both the
    ''' article and the org unit are non-blank.
    ''' </summary>
    Private Sub txtSifArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifArt.Validated
        Dim Greski As Greski
        Dim art As New BazaArtikl

        If art.Podigni(txtSifArt.Text.Trim, PodigniOpcii.Postoecki, Greski) Then
            bProcKalo = art.ProcKalo
        Else
            bProcKalo = 0
        End If
        lblProcKalo.Text = Konv.ObjVoStr(bProcKalo) & " %"
        txtKolicKG_Validated(sender, e)
        If txtSifArt.Text.Trim <> "" AndAlso bMojaOrgEd <> "" Then
            If bLotoviEvid = "S" Then
                PrikSostojbiPoLotovi()
            Else
                If TekParam.WHMNov10 Then
                    If Not PrikWHMSostojbiPoLotovi() Then
                        Exit Sub
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Tare = cart + bar1 × count1 + bar2 × count2 + hook × count × count2. Example: 80 + 0.5×4 +
    ''' 0.45×2 + 0.025×3×2 = 83.05. Outside the "K" layout the tare is left as typed.
    ''' </summary>
    Private Sub txtKolicKG_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKolicKG.Validated, txtBrSipkaKG2.Validated, txtSipkaKG2.Validated, txtCengKG.Validated, txtBrCengKG.Validated, txtSipkaKG.Validated, txtBrSipkaKG.Validated, txtBrCengKG2.Validated
        If sKojaTara = "K" Then
            txtTara.Text = Konv.ObjVoStr(Konv.ObjVoDec(txtKolicKG.Text) + Konv.ObjVoDec(txtSipkaKG.Text) * Konv.ObjVoDec(txtBrSipkaKG.Text) + Konv.ObjVoDec(txtSipkaKG2.Text) * Konv.ObjVoDec(txtBrSipkaKG2.Text) + Konv.ObjVoDec(txtCengKG.Text) * Konv.ObjVoDec(txtBrCengKG.Text) * Konv.ObjVoDec(txtBrCengKG2.Text))
        End If

    End Sub

End Class
