' Reads weights from one of two scales, subtracts a tare, applies the article's shrinkage
' percentage and, once the reading holds steady, checks the entry fields, adds the weight to a
' running total and raises Stabilizirano so the host can read the results through the public
' properties. NacrtajEkran builds the layout from the mode string and the scale configuration, and
' DrugoLoad sets defaults and opens scale 1. Each raw reading from mVaga passes through
' Vaga_ProcitanaVrednost to Prikazi on the UI thread, which computes the net weight and counts
' steady readings until Stabilno or a manual confirmation calls KaziStabilno. Validating the
' article loads its shrinkage and shelf days, generates lot or expiry values, and for issues may
' open a lot selection dialog backed by a stored procedure. Odnovo clears the per-item fields
' between entries while the tare and the total are kept.
Imports System.Data.SqlClient

Partial Public Class NorrelorOdVagaZV
    Inherits NorrelorOpst
#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' The mode string is kept in bMagOgrPakZaKG for NacrtajEkran. "S" disables the package,
    ''' article, lot and expiry fields, "N" leaves the package field editable, and any other value
    ''' disables only the package field.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        bMagOgrPakZaKG = AktMoznost

        InitializeComponent()

    End Sub

    'Klasata Master Iz nasleduva da go nadele ovaa: 
    Protected Overrides Function ImeIzvestaj() As String
        'nema Crystal izvestaj
        Return ""
    End Function

    'Klasata - nasleduvac (Child) zadolzitelno treba da ja nadefinira ovaa:
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 250, TekProm.fontTekNum, 9, 500)
        ' The configuration is read before any layout because sKojaTara picks the mask size and
        ' decides whether the tare-component rows are drawn.
        ZemiKonfig()

        If sKojaTara = "K" Then
            SetirajParamForma(TekProm.TipoviMaski.Sredna)
        Else
            SetirajParamForma(TekProm.TipoviMaski.Mala)
        End If

        SetFontSizeTxtLbl(12, 12)

        NovContainer(pnlLev)
        NovBezGroup()
        DodPoleOpisMe("p-art", 7, lblSifArt, txtSifArt, lblImeArt, 20)
        txtSifArt.Font = New Font(TekProm.fontTek, 15)
        lblImeArt.Font = New Font(TekProm.fontTek, 15)
        DodPoleMe("p-lot", 14, lblLot, txtLot)
        txtLot.Font = New Font(TekProm.fontTekNum, 15)
        ' The location, expiry, status and label-type fields exist only under WHMNov10.
        ' ProveriPolinja and txtRok_Validated test the same flag before they rely on the expiry
        ' field.
        If TekParam.WHMNov10 Then
            DodPoleDesnoOpisMe("Lokacija", 6, lblLokacija, txtLokacija, lblLokacijaIme, 6)
            lblLokacija.Font = New Font(TekProm.fontTek, 13)
            lblLokacijaIme.Font = New Font(TekProm.fontTek, 13)
            DodPoleMe("m-rok", 10, lblRok, txtRok)
            txtRok.Font = New Font(TekProm.fontTekNum, 15)
            DodPoleDesnoOpisMe("status", 6, lblStatus, txtStatus, lblStatusIme, 6)
            lblStatus.Font = New Font(TekProm.fontTekNum, 12)
            lblStatusIme.Font = New Font(TekProm.fontTekNum, 12)
            DodPoleMeDesno(AltIm.NajdiOpcImeMaska("tip-etik"), 2, lblTipEtiketa, txtTipEtiketa)
            ' The label-type field is moved by hand to sit one row under the status field in the
            ' same column, which overrides the position DodPoleMeDesno gave it; it accepts one
            ' character.
            txtTipEtiketa.Top = txtStatus.Top + txtStatus.Height + 3
            txtTipEtiketa.Left = txtStatus.Left
            txtTipEtiketa.MaxLength = 1
            lblTipEtiketa.Top = txtTipEtiketa.Top
            lblTipEtiketa.Left = lblStatus.Left
            lblTipEtiketa.Font = New Font(TekProm.fontTekNum, 12)
        End If

        'Malku pokratko/prosirok - Kolicka(Ram), Sipka(Ram) i Cengel(Ram)
        If sKojaTara = "K" Then

            ' For "K" the tare is built from parts: a trolley weight, two rows of bar weight times
            ' bar count, and a hook weight times two counts. txtKolicKG_Validated sums these into
            ' txtTara.
            NadoluTekMe(0.5)
            DodPoleMe("p-tez_kolicka", 6, lblKolicKG, txtKolicKG)
            NadoluTekMe(0.5)

            DodPoleMe("p-tez_br_sipki", 6, lblSipkaKG, txtSipkaKG)
            ' DodPoleMeDesnoTxt puts the count box on the same row, to the right of the weight
            ' field that was just added.
            DodPoleMeDesnoTxt(1, 8, lblSipkaKG, txtBrSipkaKG)
            NadoluTekMe(0.5)

            DodPoleMe("p-tez_br_sipki", 6, lblSipkaKG2, txtSipkaKG2)
            DodPoleMeDesnoTxt(1, 8, lblSipkaKG2, txtBrSipkaKG2)
            NadoluTekMe(0.5)

            DodPoleMe("p-tez_cengeli", 6, lblCengKG, txtCengKG)
            DodPoleMe("p-br_cengeli", 8, lblBrCengKG, txtBrCengKG)
            DodPoleMeDesnoTxt(1, 8, lblBrCengKG, txtBrCengKG2)

            txtKolicKG.Font = New Font(TekProm.fontTekNum, 12)
            txtSipkaKG.Font = New Font(TekProm.fontTekNum, 12)
            txtBrSipkaKG.Font = New Font(TekProm.fontTekNum, 12)
            txtSipkaKG2.Font = New Font(TekProm.fontTekNum, 12)
            txtBrSipkaKG2.Font = New Font(TekProm.fontTekNum, 12)
            txtCengKG.Font = New Font(TekProm.fontTekNum, 12)
            txtBrCengKG.Font = New Font(TekProm.fontTekNum, 12)
            txtBrCengKG2.Font = New Font(TekProm.fontTekNum, 12)

            NadoluTekMe(0.5)

        End If

        ' Without "K" the tare is typed straight into txtTara. With "K" it is overwritten whenever
        ' a component field is validated.
        DodPoleMe("m-tara", 8, lblTara, txtTara)
        txtTara.Font = New Font(TekProm.fontTekNum, 15)
        DodPoleMe("p-paket", 7, lblPak, txtPak)
        txtPak.Font = New Font(TekProm.fontTekNum, 15)
        If bMagOgrPakZaKG = "S" Then
            txtPak.Enabled = False
            txtSifArt.Enabled = False
            txtLot.Enabled = False
            txtRok.Enabled = False

        ElseIf bMagOgrPakZaKG <> "N" Then
            txtPak.Enabled = False
        End If

        ' txtTezina shows the computed net weight. It is left out of the tab order unless the
        ' manual-confirmation setup below puts it back.
        DodPoleMe("tezina", 11, lblTezina, txtTezina)
        txtTezina.Font = New Font(TekProm.fontTekNum, 15)
        txtTezina.TabStop = False

        ' lblPoraka shows the missing-field prompt set by ProveriPolinja and is cleared once all
        ' fields pass.
        lblPoraka.Location = New Point(200, 250)
        lblPoraka.AutoSize = True
        lblPoraka.Font = New Font(TekProm.fontTek, 20)
        lblPoraka.TabStop = False
        lblPoraka.FlatStyle = FlatStyle.System
        lblPoraka.TextAlign = Drawing.ContentAlignment.MiddleCenter
        Controls.Add(lblPoraka)

        With cmdPotvrdi
            .Location = New Point(80, 400)
            .Height = 35
            .Width = 95
            .Text = resTek.GetStrRob("cmd-prevz-vaga")
            .Font = New Font(TekProm.fontTek, 10)
        End With
        Controls.Add(cmdPotvrdi)

        ' In automatic mode (option not "D" and bPrevzemisoKopce False) Stabilno accepts the
        ' weight on its own, so the confirm button is hidden. The click and F5 handlers act only
        ' in the opposite case.
        If KopceZaDirPrevzVaga <> "D" AndAlso Not bPrevzemisoKopce Then
            txtTezina.TabStop = True
            cmdPotvrdi.TabStop = True
            cmdPotvrdi.Visible = False
        End If
        With cmdVoRed
            .Location = New Point(80, 460)
            .Height = 40
            .Text = resTek.GetStrRob("cmd-kraj")
            .Font = New Font(TekProm.fontTek, 10)
        End With
        Controls.Add(cmdVoRed)

        With cmdTotal
            .Location = New Point(200, 460)
            .Height = 40
            ' TOTAL raises KliknatTotal with the running sum of accepted weights.
            .Text = "TOTAL"
            .Font = New Font(TekProm.fontTek, 10)
        End With
        Controls.Add(cmdTotal)

        'copce za vagi:
        With cmdVaga1
            .Location = New Point(330, 460)
            .Height = 40
            .Text = "Vaga 1"
            .Font = New Font(TekProm.fontTek, 10)
        End With
        Controls.Add(cmdVaga1)

        'copce za vagi:
        With cmdVaga2
            .Location = New Point(410, 460)
            .Height = 40
            .Text = "Vaga 2"
            .Font = New Font(TekProm.fontTek, 10)
        End With
        Controls.Add(cmdVaga2)

        ' lblProcKalo shows the current article's shrinkage percentage and lblTotal shows the
        ' running total from KaziStabilno.
        With lblProcKalo
            .Location = New Point(550, 30)
            .BorderStyle = BorderStyle.FixedSingle
            .Font = New Font(TekProm.fontTek, 10)
            .TextAlign = Drawing.ContentAlignment.MiddleRight
        End With
        Controls.Add(lblProcKalo)

        With lblTotal
            .Location = New Point(550, 60)
            .BorderStyle = BorderStyle.FixedSingle
            .Font = New Font(TekProm.fontTek, 10)
            .TextAlign = Drawing.ContentAlignment.MiddleRight
        End With
        Controls.Add(lblTotal)

        ' Closes the left-panel group before switching the current container to pnlDesen and
        ' calling DefContainer.
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()

    End Sub


    'Klasata - nasledenik (Child) moze da go iskoristi ovoj overload. 
    Protected Overrides Sub DrugoLoad()

        ' The form is pinned to the screen's top-left corner at a fixed width of 700.
        StartPosition = FormStartPosition.Manual
        Me.Location = New Point(0, 0)
        pnlLev.BackColor = Color.FromArgb(255, 255, 150)
        Me.Width = 700

        txtPak.Text = "1"
        ' A lot is generated from the document date only for receipts ("V") without WHMNov10 and
        ' only when none was given. Under WHMNov10 the lot comes from the article or selection
        ' logic instead.
        If txtLot.Text = "" AndAlso wVlIzl = "V" AndAlso TekParam.WHMNov10 = False Then
            txtLot.Text = BazaMagStavr.GenerirajLot(wDatumDok, "")
        End If
        cmdPrikazi.Hide()
        cmdKraj.Hide()
        ' Runs again at load, so a non-blank KojaTara in the configuration file overrides any
        ' value set through the KojaTara property.
        ZemiKonfig()

        ' These are the default tare parts for "K". The counts stay empty until the user fills
        ' them, and txtKolicKG_Validated multiplies them in.
        If sKojaTara = "K" Then
            txtKolicKG.Text = "80"
            txtSipkaKG.Text = "0.5"
            txtSipkaKG2.Text = "0.45"
            txtCengKG.Text = "0.025"
        End If

        ' Clearing bLotFIKS here means a lot set through SetFixLot before load stays only in
        ' txtLot and is not used as the @LotBr filter.
        bLotFIKS = ""
        txtTezina.PostaviFormat(0, 3, 9999999, bKolicFormat)

        ' A new scale object is created and scale 1 is opened by default, so readings start
        ' arriving through PrimenaVrednost once the port is open.
        mVaga = New VagaZV
        OtvoriVaga1()

        Me.ActiveControl = txtSifArt
    End Sub

    ''' <summary>
    ''' Each setting comes from VagaKonfig.xml under PatekaVagaKonfig. A numeric value replaces the
    ''' field's default only when it is greater than 0, so a zero or non-positive entry keeps the
    ''' initializer (ports 1 and 2, substring 5 and 8, 9600 baud, 50 steady readings).
    ''' </summary>
    Private Sub ZemiKonfig()
        Dim wTemp As Integer = 0
        Dim KojaTaraTemp As String = ""
        'Primarily stavamo kako da raboti so serijskite portovi i priklucnuvanje kon vagata:
        wTemp = ObjVoInt(Zemi.ZemiDrugXML(PatekaVagaKonfig, "VagaKonfig.xml", "Vaga1ComPort"))
        If wTemp > 0 Then Vaga1Com = wTemp
        wTemp = ObjVoInt(Zemi.ZemiDrugXML(PatekaVagaKonfig, "VagaKonfig.xml", "Vaga2ComPort"))
        If wTemp > 0 Then Vaga2Com = wTemp
        ' StrPoc and StrDolz give the start index and length of the weight inside each scale's raw
        ' string. Each scale has its own pair, copied into the active pair by OtvoriVaga1 or
        ' OtvoriVaga2.
        wTemp = ObjVoInt(Zemi.ZemiDrugXML(PatekaVagaKonfig, "VagaKonfig.xml", "StrPoc1"))
        If wTemp > 0 Then StrPoc1 = wTemp

        wTemp = ObjVoInt(Zemi.ZemiDrugXML(PatekaVagaKonfig, "VagaKonfig.xml", "StrDolz1"))
        If wTemp > 0 Then StrDolz1 = wTemp
        wTemp = ObjVoInt(Zemi.ZemiDrugXML(PatekaVagaKonfig, "VagaKonfig.xml", "StrPoc2"))
        If wTemp > 0 Then StrPoc2 = wTemp
        wTemp = ObjVoInt(Zemi.ZemiDrugXML(PatekaVagaKonfig, "VagaKonfig.xml", "StrDolz2"))
        If wTemp > 0 Then StrDolz2 = wTemp

        wTemp = ObjVoInt(Zemi.ZemiDrugXML(PatekaVagaKonfig, "VagaKonfig.xml", "Vaga1BaudRate"))
        If wTemp > 0 Then Vaga1BaudRate = wTemp
        wTemp = ObjVoInt(Zemi.ZemiDrugXML(PatekaVagaKonfig, "VagaKonfig.xml", "Vaga2BaudRate"))
        If wTemp > 0 Then Vaga2BaudRate = wTemp

        ' KolkuStabilno is how many consecutive steady readings make a weight stable. A value of 1
        ' takes the immediate-accept path in Prikazi.
        wTemp = ObjVoInt(Zemi.ZemiDrugXML(PatekaVagaKonfig, "VagaKonfig.xml", "KolkuStabilno"))
        If wTemp > 0 Then KolkuStabilno = wTemp

        ' KojaTara is trimmed, and a blank value leaves the current sKojaTara unchanged.
        KojaTaraTemp = ObjVoStr(Zemi.ZemiDrugXML(PatekaVagaKonfig, "VagaKonfig.xml", "KojaTara"))
        If KojaTaraTemp.Trim <> "" Then
            sKojaTara = KojaTaraTemp.Trim
        End If

    End Sub

    ''' <summary>
    ''' Switches parsing, port and baud rate to scale 1 and opens the port. Only the other scale's
    ''' button stays enabled, and BrojacVaga is zeroed so the stability count starts over on the new
    ''' scale.
    ''' </summary>
    Private Sub OtvoriVaga1()
        StrPoc = StrPoc1
        StrDolz = StrDolz1
        mVaga.Port = Vaga1Com
        mVaga.BaudRate = Vaga1BaudRate
        mVaga.OtvoriPort()
        cmdVaga1.Enabled = False
        cmdVaga2.Enabled = True
        BrojacVaga = 0
        Me.ActiveControl = txtSifArt
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Mirror of OtvoriVaga1 for scale 2, using the StrPoc2/StrDolz2 window and the Vaga2 port and
    ''' baud rate.
    ''' </summary>
    Private Sub OtvoriVaga2()
        StrPoc = StrPoc2
        StrDolz = StrDolz2
        mVaga.Port = Vaga2Com
        mVaga.BaudRate = Vaga2BaudRate
        mVaga.OtvoriPort()
        cmdVaga1.Enabled = True
        cmdVaga2.Enabled = False
        BrojacVaga = 0
        Me.ActiveControl = txtSifArt
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Fixed form height of 550.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 550
    End Function

#End Region

#Region " Code added by developer "


    Public Delegate Sub SetTextCallback(ByVal text As String)

#Region " Properties "

    Private GreskaProv As New ErrorProvider
    Private lblSifArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, lblImeArt, Nothing)

    Private lblPoraka As New Label
    Private lblPak As New Label
    Private WithEvents txtPak As New NumTextBox
    Private lblTezina As New Label
    Private WithEvents txtTezina As New NumTextBox
    Private lblLot As New Label
    Private WithEvents txtLot As New OpstTextBox
    Private lblRok As New Label
    Private WithEvents txtRok As New OpstTextBox
    Private lblStatus As New Label
    Private lblStatusIme As New Label
    Private WithEvents txtStatus As New TugaSifra("KatStatus", 6, lblStatusIme, Nothing)
    Private lblLokacija As New Label
    Private lblLokacijaIme As New Label
    Private WithEvents txtLokacija As New OpstTextBox
    Private lblTipEtiketa As New Label
    Private WithEvents txtTipEtiketa As New OpstTextBox

    Private lblTara As New Label
    Private WithEvents txtTara As New NumTextBox

    Private WithEvents cmdVoRed As New Button
    Private WithEvents cmdTotal As New Button

    Private WithEvents cmdVaga1 As New Button
    Private WithEvents cmdVaga2 As New Button

    Private WithEvents cmdPotvrdi As New Button

    Private lblProcKalo As New Label
    Private lblTotal As New Label
    ''' <summary>
    ''' bProcKalo is the shrinkage percentage used in Prikazi. It is loaded from the article and
    ''' forced to 0 for receipts unless bForsProcKalo is set.
    ''' </summary>
    Private bProcKalo As Decimal
    ''' <summary>
    ''' wRokTra is the article's shelf life in days, added to wDatumDok when an expiry-based lot or
    ''' expiry is generated.
    ''' </summary>
    Private wRokTra As Integer = 0
    Private wDatumDok As Date = Nothing
    ''' <summary>
    ''' wTotal accumulates every accepted weight. Odnovo does not reset it.
    ''' </summary>
    Private wTotal As Decimal = 0

    Private sKojaTara As String

    Private lblKolicKG As New Label
    Private WithEvents txtKolicKG As New NumTextBox
    Private lblSipkaKG As New Label
    Private WithEvents txtSipkaKG As New NumTextBox
    Private WithEvents txtBrSipkaKG As New NumTextBox
    Private lblSipkaKG2 As New Label
    Private WithEvents txtSipkaKG2 As New NumTextBox
    Private WithEvents txtBrSipkaKG2 As New NumTextBox
    Private lblCengKG As New Label
    Private WithEvents txtCengKG As New NumTextBox
    Private lblBrCengKG As New Label
    Private WithEvents txtBrCengKG As New NumTextBox
    Private WithEvents txtBrCengKG2 As New NumTextBox

#End Region

    Private bMagOgrPakZaKG As String = ""

#Region " Private Variables "

    ''' <summary>
    ''' StrPoc and StrDolz are the active parse window used by Prikazi, overwritten whenever a scale
    ''' is opened.
    ''' </summary>
    Private StrPoc As Integer = 5
    Private StrDolz As Integer = 8
    Private Vaga1Com As Integer = 1
    Private Vaga2Com As Integer = 2

    Private StrPoc1 As Integer = 5
    Private StrDolz1 As Integer = 8
    Private StrPoc2 As Integer = 5
    Private StrDolz2 As Integer = 8

    Private Vaga1BaudRate As Integer = 9600
    Private Vaga2BaudRate As Integer = 9600
    Private KolkuStabilno As Integer = 50

    Public Event KliknatTotal(ByVal eTotal As Decimal)
    Private WithEvents mVaga As VagaZV
    Private PrimenString As String = ""
    ''' <summary>
    ''' StarStr keeps the raw string of the last reading that started a new load or was accepted
    ''' immediately.
    ''' </summary>
    Private StarStr As String = ""
    ''' <summary>
    ''' BrojacVaga counts consecutive steady readings since the last new load. Prikazi and the
    ''' scale-opening methods zero it.
    ''' </summary>
    Private BrojacVaga As Integer = 0
    ''' <summary>
    ''' KopceZaDirPrevzVaga "D", or bPrevzemisoKopce True, switches to manual acceptance by button
    ''' or F5. Otherwise acceptance is automatic on stability.
    ''' </summary>
    Private KopceZaDirPrevzVaga As String = TekParam.ZemiStr("KopceZaDirPrevzVaga")
    Private WHMKakovRokProiz As String = TekParam.ZemiStr("WHMKakovRokProiz")
    Public bPrevzemisoKopce As Boolean = False
    ''' <summary>
    ''' bForsProcKalo keeps the article's shrinkage applied for receipts, where Prikazi would
    ''' otherwise zero it.
    ''' </summary>
    Public bForsProcKalo As Boolean = False
    ''' <summary>
    ''' PredlStsWHM is either one status code or a comma list of org=status pairs, applied in
    ''' txtSifArt_Validated.
    ''' </summary>
    Private PredlStsWHM As String = TekParam.ZemiStr("PredlStsWHM")

    Private wSifOE, wLotoviEvid, wVlIzl, wBeseArt, bLotFIKS As String

    Private bKolicFormat As String
    ''' <summary>
    ''' bSifra_Oe_Whm is the org unit's alternate code from BazaOrgEd, preferred by
    ''' PrikWHMSostojbiPoLotovi when it is greater than 0.
    ''' </summary>
    Private bSifra_Oe_Whm As Integer

    ''' <summary>
    ''' The sign of wZnak, together with wVlIzl, decides whether the lot, expiry, location and
    ''' status fields are locked after article validation.
    ''' </summary>
    Private wZnak As Integer
    ''' <summary>
    ''' wPrethodnaTezina is the net weight at the last new load. Each reading is compared with it,
    ''' not with the previous reading, so a slow drift past 0.15 also counts as a new load.
    ''' </summary>
    Private wPrethodnaTezina As Decimal

#End Region


    ''' <summary>
    ''' Stabilizirano is raised after an accepted weight has been added to the total. The host then
    ''' reads the fields through the properties.
    ''' </summary>
    Public Event Stabilizirano()

    ''' <summary>
    ''' Invoke runs Prikazi on the form's UI thread and blocks the caller until it finishes, so
    ''' controls are touched only from that thread whichever thread raised the event. PrimenString
    ''' carries the reading across.
    ''' </summary>
    Private Sub Vaga_ProcitanaVrednost(ByVal Vrednost As String) Handles mVaga.PrimenaVrednost
        PrimenString = Vrednost
        Me.Invoke(New MethodInvoker(AddressOf Prikazi))

    End Sub

    ''' <summary>
    ''' Net weight is (parsed substring − tare) × (1 − percent/100). For example, a substring of
    ''' 125.40, a tare of 83.65 and 2 % give 41.75 × 0.98 = 40.915. The raw string must be at least
    ''' StrPoc + StrDolz characters long (13 with the defaults), or Substring throws.
    ''' </summary>
    Private Sub Prikazi()
        Dim nTezina As Decimal

        Dim wTxtTara As Decimal = Konv.TxtVoDec(txtTara.Text)

        ' The zero written here stays in bProcKalo until the next article validation reloads it.
        If VlIzl = "V" AndAlso Not bForsProcKalo Then bProcKalo = 0


        nTezina = (Konv.ObjVoDec(PrimenString.Substring(StrPoc, StrDolz)) - wTxtTara) * (1 - bProcKalo / 100)
        txtTezina.Text = ObjVoStr(nTezina.ToString(bKolicFormat))
        Application.DoEvents()

        ' A change above 0.15 (after tare and shrinkage) with a positive weight counts as a new
        ' load and restarts the count. Smaller changes and zero weights count toward stability;
        ' a negative weight restarts the count.
        If Math.Abs(wPrethodnaTezina - nTezina) > 0.15 AndAlso nTezina > 0 Then
            StarStr = PrimenString

            wPrethodnaTezina = nTezina
            BrojacVaga = 0
        ElseIf nTezina >= 0 Then
            BrojacVaga = BrojacVaga + 1
        Else
            BrojacVaga = 0
        End If
        ' With KolkuStabilno = 1, every non-negative reading is taken as stable and confirmed at once.
        If KolkuStabilno = 1 AndAlso nTezina >= 0 Then
            StarStr = PrimenString

            wPrethodnaTezina = nTezina
            Stabilno()
            nTezina = 0
            BrojacVaga = 0
        End If
        ' The equality test fires only once per load. With KolkuStabilno 50, the 50th steady
        ' reading after a jump calls Stabilno, and later steady readings push the count past 50
        ' without calling it again until the next jump resets it.
        If BrojacVaga = KolkuStabilno Then
            Stabilno()
        End If
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Acts only after the fields pass and in manual mode. Comparing with bFlPrevzemiKopce, which
    ''' is always True, just tests bPrevzemisoKopce.
    ''' </summary>
    Private Sub cmdPotvrdi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPotvrdi.Click
        Dim bFlPrevzemiKopce As Boolean = True
        Application.DoEvents()

        If ProveriPolinja() Then
            If KopceZaDirPrevzVaga = "D" OrElse bPrevzemisoKopce = bFlPrevzemiKopce Then
                KaziStabilno()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The automatic path runs only when manual mode is off, so in each setup exactly one of
    ''' Stabilno or the button/F5 path can accept a weight.
    ''' </summary>
    Private Sub Stabilno()
        If ProveriPolinja() Then
            If KopceZaDirPrevzVaga <> "D" AndAlso Not bPrevzemisoKopce Then
                KaziStabilno()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The total adds the displayed, formatted text of txtTezina, not the unrounded computed value.
    ''' Focus goes back to the article field for the next item before the host is notified.
    ''' </summary>
    Private Sub KaziStabilno()
        Me.ActiveControl = txtSifArt
        wTotal = wTotal + ObjVoDec(txtTezina.Text.Trim)
        lblTotal.Text = ObjVoStr(wTotal)

        RaiseEvent Stabilizirano()
    End Sub

    ''' <summary>
    ''' Fields are checked in a fixed order: article, package, lot, then expiry (only under
    ''' WHMNov10). The first empty one gets the prompt and the focus, and the prompt is cleared only
    ''' when all pass, since bFlConc is always True.
    ''' </summary>
    Private Function ProveriPolinja() As Boolean

        Dim bFlConc As Boolean = True

        Dim wFlKomp As Boolean = True

        If txtSifArt.Text.Trim = "" Then
            lblPoraka.Text = "Vnesi Artikal"
            Me.ActiveControl = txtSifArt
            wFlKomp = False
        ElseIf txtPak.Text.Trim = "" Then
            lblPoraka.Text = "Vnesi Pakuvawa"
            Me.ActiveControl = txtPak
            wFlKomp = False
        ElseIf txtLot.Text.Trim = "" Then
            lblPoraka.Text = "Vnesi Lot"
            Me.ActiveControl = txtLot
            wFlKomp = False

        ElseIf TekParam.WHMNov10 AndAlso txtRok.Text = "" Then
            lblPoraka.Text = "Vnesi ROK"
            Me.ActiveControl = txtRok
            wFlKomp = False
        End If

        If wFlKomp = bFlConc Then lblPoraka.Text = ""

        Return wFlKomp
    End Function

    ''' <summary>
    ''' After the tare is entered, focus jumps back to the article field.
    ''' </summary>
    Private Sub txtTara_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTara.Validated
        Me.ActiveControl = txtSifArt
    End Sub

    Private Sub cmdVoRed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdVoRed.Click
        Application.DoEvents()
        Close()
    End Sub

    Private Sub cmdTotal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTotal.Click
        RaiseEvent KliknatTotal(wTotal)
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Saves the article code on entry so Validated can tell whether it changed.
    ''' </summary>
    Private Sub txtSifArt_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifArt.Enter
        wBeseArt = txtSifArt.Text
    End Sub

    Private Sub txtSifArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifArt.Validated
        Dim wFrm As BazaArtikl
        wFrm = New BazaArtikl
        ' Resetting here makes an article that is not found show 0 % and weigh without shrinkage.
        bProcKalo = 0

        Dim wGreski As Greski

        If wBeseArt <> txtSifArt.Text OrElse bProcKalo = 0 Then
            If wFrm.Podigni(txtSifArt.Text.Trim, PodigniOpcii.Postoecki, wGreski) Then

                If TekParam.WHMNov10 AndAlso LotoviEvid <> "X" Then
                    txtTipEtiketa.Text = wFrm.TipEtiketa
                End If
                bProcKalo = wFrm.ProcKalo
                wRokTra = wFrm.RokTraDen
                ' When the article changed, the stability reference is cleared, so the next
                ' positive reading above 0.15 counts as a new load.
                If wBeseArt <> txtSifArt.Text Then
                    StarStr = ""
                    wPrethodnaTezina = 0
                End If

                ' Expiry-style lots are the document date plus shelf days; for example, a 30-day
                ' article on a document dated the 1st gets the 31st. Under WHMNov10 this goes into
                ' txtRok and only for receipts; otherwise it replaces txtLot.
                If TekParam.PosebniMaski = PosebniMaskiMozni.LotSoRok OrElse (TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 AndAlso TekParam.FormaBarGS1.Lot_RokDatProiz = "R") Then

                    If TekParam.WHMNov10 Then
                        If wVlIzl = "V" Then
                            txtRok.Text = BazaMagStavr.GenerirajLot(wDatumDok.AddDays(wRokTra), "")
                        End If
                    Else
                        txtLot.Text = BazaMagStavr.GenerirajLot(wDatumDok.AddDays(wRokTra), "")
                    End If
                ElseIf txtLot.ReadOnly <> True Then
                    If txtLot.Text = "" Then
                        txtLot.Text = BazaMagStavr.GenerirajLot(wDatumDok, "")
                    End If
                End If

                ' This comes after the expiry generation above, so for GS1_128 with
                ' WHMKakovRokProiz set it replaces any txtRok value written there.
                If TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > DefDatum AndAlso TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 AndAlso WHMKakovRokProiz <> "" AndAlso wVlIzl = "V" Then
                    txtRok.Text = BazaMagStavr.GenerirajWHMRokProiz(txtSifArt.Text, WHMKakovRokProiz, wDatumDok)
                End If

            End If

        End If
        lblProcKalo.Text = ObjVoStr(bProcKalo) & " %"

        ' Recomputes the tare from the component fields, which matters only when sKojaTara is "K".
        txtKolicKG_Validated(sender, e)

        ' Lot selection needs both an article and an org unit. Plain lot tracking ("S") on issue
        ' uses the simple dialog, and WHM issue reopens selection only when the lot or expiry is
        ' missing or the article changed.
        If txtSifArt.Text.Trim <> "" AndAlso wSifOE <> "" Then


            If wLotoviEvid = "S" AndAlso wVlIzl = "I" Then
                PrikSostojbiPoLotovi()
            End If

            If TekParam.WHMNov10 AndAlso wVlIzl = "I" Then
                If txtLot.Text = "" OrElse txtRok.Text = "" OrElse txtSifArt.Text <> wBeseArt Then

                    ' If the WHM selection fails (negative stock or an error), validation stops
                    ' here, so neither the field locking nor the status suggestion below runs.
                    If Not PrikWHMSostojbiPoLotovi() Then
                        Exit Sub
                    End If
                End If
            End If

        End If

        If TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > DefDatum AndAlso wLotoviEvid <> "X" Then

            ' An issue with positive wZnak, or a receipt with negative wZnak, locks lot, expiry,
            ' location and status. Every other case re-enables them, even after the selection
            ' dialog locked them.
            If wVlIzl.Trim = "I" AndAlso wZnak > 0 Then
                txtLot.Enabled = False
                txtRok.Enabled = False
                txtLokacija.Enabled = False
                txtStatus.Enabled = False
            ElseIf wVlIzl.Trim = "V" AndAlso wZnak < 0 Then
                txtLot.Enabled = False
                txtRok.Enabled = False
                txtLokacija.Enabled = False
                txtStatus.Enabled = False
            Else
                txtLot.Enabled = True
                txtRok.Enabled = True
                txtLokacija.Enabled = True
                txtStatus.Enabled = True
            End If

        End If

        ' A status is suggested only when the field is empty. With "=" after the first character,
        ' the value is treated as pairs; for example, "10=A,20=B" with Sifra_Oe "20" sets "B", and
        ' no matching pair leaves it empty. Otherwise the whole string is the status.
        If TekParam.Whm = "D" AndAlso TekParam.WHMNov10 AndAlso PredlStsWHM <> "" AndAlso txtStatus.Text = "" Then
            Dim WorgEd() As String
            Dim stWorgEd As String
            Dim stSif As String
            Dim stSts As String
            Dim i As Integer

            If PredlStsWHM.IndexOf("=") > 0 Then

                WorgEd = PredlStsWHM.Split(","c)
                i = 0
                For i = 0 To UBound(WorgEd)
                    stWorgEd = WorgEd(i)
                    stSif = ""
                    stSts = ""
                    If stWorgEd.IndexOf("="c) > 0 Then
                        stSif = stWorgEd.Split("="c)(0)
                        stSts = stWorgEd.Split("="c)(1)

                        If stSif.Trim = Sifra_Oe Then
                            txtStatus.Text = stSts.Trim
                            Exit For
                        End If

                    End If
                Next
            Else
                txtStatus.Text = PredlStsWHM
            End If
        End If

    End Sub

    ''' <summary>
    ''' Fills and locks the article field, so the user cannot change the article.
    ''' </summary>
    Public Sub SetFixSifraArt(ByVal wSifArt As String)
        txtSifArt.Text = wSifArt
        txtSifArt.Enabled = False
    End Sub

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
            txtTezina.Text = Value.ToString.Trim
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

    Public ReadOnly Property TipEtiketa() As String
        Get
            Return txtTipEtiketa.Text.Trim
        End Get
    End Property
    Public Property Rok() As String
        Get
            Return txtRok.Text.Trim
        End Get
        Set(ByVal Value As String)
            txtRok.Text = Value.ToString.Trim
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

    Public Property DatumDok() As Date
        Get
            Return wDatumDok
        End Get
        Set(ByVal Value As Date)
            wDatumDok = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting the org unit also loads it through BazaOrgEd. A positive Sifra_Oe_Whm is stored,
    ''' otherwise 0; if the load fails, bSifra_Oe_Whm keeps its previous value.
    ''' </summary>
    Public Property Sifra_Oe() As String
        Get
            Return wSifOE
        End Get
        Set(ByVal Value As String)
            wSifOE = Value

            Dim wFrm As BazaOrgEd

            wFrm = New BazaOrgEd
            Dim wGreski As Greski
            If wFrm.Podigni(wSifOE, PodigniOpcii.Postoecki, wGreski) Then
                If wFrm.Sifra_Oe_Whm > 0 Then
                    bSifra_Oe_Whm = wFrm.Sifra_Oe_Whm
                Else
                    bSifra_Oe_Whm = 0
                End If
            End If

        End Set
    End Property

    Public Property LotoviEvid() As String
        Get
            Return wLotoviEvid
        End Get
        Set(ByVal Value As String)
            wLotoviEvid = Value

        End Set
    End Property

    Public Property VlIzl() As String
        Get
            Return wVlIzl
        End Get
        Set(ByVal Value As String)
            wVlIzl = Value
        End Set
    End Property

    Public Property KatStatus() As String
        Get
            Return txtStatus.Text.Trim
        End Get
        Set(ByVal Value As String)
            txtStatus.Text = Value
        End Set
    End Property

    Public Property Lokacija() As String
        Get
            Return txtLokacija.Text.Trim
        End Get
        Set(ByVal Value As String)
            txtLokacija.Text = Value
        End Set
    End Property

    Public Property Znak() As Integer
        Get
            Return wZnak
        End Get
        Set(ByVal Value As Integer)
            wZnak = Value
        End Set
    End Property

    ''' <summary>
    ''' WHM_DefLok and Lokacija read and write the same location field. This one trims on set.
    ''' </summary>
    Public Property WHM_DefLok() As String
        Get
            Return txtLokacija.Text.Trim
        End Get
        Set(ByVal Value As String)
            txtLokacija.Text = Value.Trim
        End Set
    End Property

    ''' <summary>
    ''' Tare = trolley + bar1 weight × count + bar2 weight × count + hook weight × count1 × count2.
    ''' For example, 80 + 0.5×4 + 0.45×2 + 0.025×10×3 = 83.65. It is shared by all eight component
    ''' fields and also called from txtSifArt_Validated.
    ''' </summary>
    Private Sub txtKolicKG_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKolicKG.Validated, txtSipkaKG.Validated, txtBrSipkaKG.Validated, txtSipkaKG2.Validated, txtBrSipkaKG2.Validated, txtCengKG.Validated, txtBrCengKG.Validated, txtBrCengKG2.Validated
        If sKojaTara = "K" Then
            txtTara.Text = ObjVoStr(ObjVoDec(txtKolicKG.Text) + ObjVoDec(txtSipkaKG.Text) * ObjVoDec(txtBrSipkaKG.Text) + ObjVoDec(txtSipkaKG2.Text) * ObjVoDec(txtBrSipkaKG2.Text) _
                + ObjVoDec(txtCengKG.Text) * ObjVoDec(txtBrCengKG.Text) * ObjVoDec(txtBrCengKG2.Text))
        End If
    End Sub

    Private Sub NorrelorOdVagaZV_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' The scale port is closed when the form closes.
        mVaga.ZatvoriPort()
    End Sub

    Private Sub cmdVaga1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdVaga1.Click
        OtvoriVaga1()
        Application.DoEvents()
    End Sub

    Private Sub cmdVaga2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdVaga2.Click
        OtvoriVaga2()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Returns True only when a lot was chosen without negative stock. Errors are shown in a
    ''' message box and return False, and the caller then stops its own validation.
    ''' </summary>
    Private Function PrikWHMSostojbiPoLotovi() As Boolean
        Dim cmdMasterMg As SqlClient.SqlCommand
        cmdMasterMg = New SqlClient.SqlCommand
        Dim bFlSelekcijaIzvrsena As Boolean = False
        Dim decTezina As Decimal
        decTezina = Konv.TxtVoDec(txtTezina.Text)
        Dim wSifraOe As Integer

        If TekParam.WHMNov10 AndAlso LotoviEvid <> "X" Then
            ' Lot and expiry are cleared first, so the dialog always receives an empty current lot
            ' under WHMNov10.
            txtLot.Text = ""
            txtRok.Text = ""
        End If

        wSifraOe = 0
        Try
            wSifraOe = ObjVoInt(wSifOE)

            ' Org code priority: the numeric wSifOE, replaced by bSifra_Oe_Whm when that is
            ' positive. Only when bSifra_Oe_Whm is 0 does a WHM_Def_Org that is neither blank nor
            ' "S" win.
            If bSifra_Oe_Whm > 0 Then
                wSifraOe = bSifra_Oe_Whm
            End If

            With cmdMasterMg
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_zal_art_od_WhmSost"
                .Parameters.Clear()
                If TekParam.WHM_Def_Org.Trim <> "S" AndAlso TekParam.WHM_Def_Org.Trim <> "" AndAlso bSifra_Oe_Whm = 0 Then
                    wSifraOe = ObjVoInt(TekParam.WHM_Def_Org)
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", wSifraOe))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", txtSifArt.Text))
                ' The lot filter is sent only when SetFixLot supplied a non-blank lot.
                If Not bLotFIKS Is Nothing AndAlso bLotFIKS.Trim <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@LotBr", bLotFIKS))
                End If
            End With

            Dim stPom As String
            Using frmSel As New frmSelektWHMLot(cmdMasterMg, txtLot.Text, "", "", SostDataObj.DefiniranNov, decTezina, "D", wVlIzl, wZnak)

            frmSel.ShowDialog()
            stPom = frmSel.OdbranLotBr

            txtLot.Text = stPom
            ' The chosen lot is written and the WHM fields are locked even when the stock is
            ' negative. In that case status, location and expiry are not copied.
            txtLot.Enabled = False
            txtRok.Enabled = False
            txtStatus.Enabled = False
            txtLokacija.Enabled = False

            If frmSel.NegativnaZaliha = True Then
                bFlSelekcijaIzvrsena = False
            Else
                txtStatus.Text = frmSel.OdbranSts
                txtLokacija.Text = frmSel.OdbranaLok
                txtRok.Text = frmSel.OdbranRok
                bFlSelekcijaIzvrsena = True
            End If
            frmSel.Close()
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            bFlSelekcijaIzvrsena = False
        End Try

        Return bFlSelekcijaIzvrsena

    End Function

    ''' <summary>
    ''' Uses the raw wSifOE string as the org parameter. The lot is replaced only when the dialog
    ''' returns a non-blank value, so a cancelled selection keeps the current lot, and errors are
    ''' only shown.
    ''' </summary>
    Private Sub PrikSostojbiPoLotovi()
        Dim cmdMasterMg As SqlClient.SqlCommand
        cmdMasterMg = New SqlClient.SqlCommand
        Dim bFlSelekcijaIzvrsena As Boolean = False
        Dim decTezina As Decimal
        decTezina = Konv.TxtVoDec(txtTezina.Text)

        Try
            With cmdMasterMg
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajSoMagZaArt"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", wSifOE))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", txtSifArt.Text))
            End With

            Dim stPom As String
            Using frmSel As New frmSelektLot(cmdMasterMg, txtLot.Text, SostDataObj.DefiniranNov, decTezina, "D", wVlIzl, wZnak)

            frmSel.ShowDialog()
            stPom = frmSel.OdbranLotBr

            If stPom.Trim <> "" Then
                txtLot.Text = stPom
            End If
            frmSel.Close()
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    Private Sub txtRok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRok.Validated

        ' Under WHM an entered expiry must be exactly six characters and pass ProveriDatum;
        ' otherwise it is cleared after the message. An empty value is allowed here and caught by
        ' ProveriPolinja.
        If TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > DefDatum AndAlso txtRok.Text <> "" Then
            If txtRok.Text.Length <> 6 Then
                Msg.Por("mora-ggmmdd")
                txtRok.Text = ""
            ElseIf Not BazaMagStavr.ProveriDatum(txtRok.Text.Substring(0, 6)) Then
                Msg.Por("dat-ok")
                txtRok.Text = ""
            End If
        End If

    End Sub

    ''' <summary>
    ''' F5 is the keyboard version of the confirm button with the same manual-mode condition, though
    ''' here the mode is tested before the fields.
    ''' </summary>
    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim bFlPrevzemiKopce As Boolean = True

        If e.KeyCode = Keys.F5 Then
            If KopceZaDirPrevzVaga = "D" OrElse bPrevzemisoKopce = bFlPrevzemiKopce Then
                If ProveriPolinja() Then
                    KaziStabilno()
                End If
            End If
        End If
        Return
    End Sub

    ''' <summary>
    ''' With the lot read-only, txtSifArt_Validated skips lot generation in its last branch.
    ''' </summary>
    Public Sub SetLotReadOnly(ByVal wReadOnly As Boolean)
        txtLot.ReadOnly = wReadOnly
    End Sub

    ''' <summary>
    ''' Clears the per-item fields for the next entry while keeping the package, tare and total. The
    ''' trolley weight is kept for "K", where it is a tare part.
    ''' </summary>
    Public Sub Odnovo()
        txtSifArt.Text = ""
        txtLot.Text = ""
        txtRok.Text = ""
        If sKojaTara <> "K" Then txtKolicKG.Text = ""
        bLotFIKS = ""
        txtLokacija.Text = ""
        txtStatus.Text = ""
    End Sub

    Public Sub SetFixLot(ByVal wLot As String)
        txtLot.Text = wLot
        bLotFIKS = wLot
    End Sub

    Private Sub txtLokacija_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtLokacija.KeyDown

        ' F12 opens the location lookup for the current org unit, keeps only the text before the
        ' first space of the choice, and sends Enter to move on. Nothing happens without an org
        ' unit or a choice.
        If e.KeyCode = Keys.F12 Then
            Dim stRes As String
            Dim wOE As String = Sifra_Oe
            If wOE.Trim <> "" Then
                Dim Forma As frmMatic = New frmMatic("WHMLOKACIJA", wOE, "S")
                Forma.ShowDialog()
                stRes = Forma.Odbrano

                If stRes <> "" Then
                    Dim wInd As Integer = stRes.IndexOf(" ")
                    If wInd > 0 Then
                        stRes = stRes.Split(" "c)(0)
                    End If

                    txtLokacija.Text = stRes.Trim
                    SendKeys.Send(vbCr)
                End If

            End If
        End If

    End Sub
#End Region 'Code added by developer


End Class
