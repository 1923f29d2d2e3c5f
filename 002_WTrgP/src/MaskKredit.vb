''' <summary>
''' Edits one credit record held in a BazaKredit object: header fields, a grid of articles sold on
''' credit and a grid of instalments. Values go from the object into the controls in
''' MojKredit_DodeliOdObj. They go back into the object one field at a time in the Validated
''' handlers, while this class copies the two grids into StavkiKredit and StavkiTrans only in
''' DrugoProveriAkc. Changing principal, down payment, instalment count, rate or Nacin_presm reruns
''' PresmetkaPolinja, which recomputes interest and totals, and cmdKreirajRati turns those results
''' into a dated schedule in the grid. In read-only mode BojaPozadina returns LightPink, a close
''' button replaces the schedule button, and closing goes through ObrZatvKredit; the first
''' constructor can also prefill the key fields and a new credit's customer, principal and articles
''' from a calling form.
''' </summary>
Public Class MaskKredit
    Inherits MaskOpst

    ''' <summary>
    ''' Details handed in by a calling form through the first constructor's last argument. They are
    ''' read only when the loaded credit is DefiniranNov: a non-empty Sifra_Kor becomes the
    ''' customer, IznosZaKredit the principal and Stavki the article rows.
    ''' </summary>
    Public Structure KreditDetStr
        Public Sifra_Kor As String
        Public IznosZaKredit As Decimal
        Public Stavki() As Stavr
    End Structure

    ''' <summary>
    ''' True while focus is in an article grid editor (set by Pole_Enter1); together with
    ''' bGridAktiven2 for the instalment grid it makes MozePreviewNavig return False.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private bGridAktiven2 As Boolean = False
    ''' <summary>
    ''' Defaults read from TekParam once, when the form is built, and copied into a new credit by
    ''' MojKredit_DodeliOdObj: the monthly rate, the Kurs and Nacin_presm.
    ''' </summary>
    Private KreditMesProcentDef As Decimal = TekParam.ZemiDec("kredit_mes_procent")
    Private KreditDefKurs As Decimal = TekParam.ZemiDec("kredit_def_kurs")
    Private KreditDefNacin As Integer = TekParam.ZemiInt("kredit_def_nacin")

    Private GreskaProv As New ErrorProvider

    Private lblSifOE As Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblImeOE As Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblDatum As Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblBroj_Kredit As Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblSifra_kor As Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblImeKor As Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblDatum_Kredit As Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblDatumPoc_Kredit As Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblBroj_rati As Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblVkupenProcQualerex As Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblNacin_Presm As Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblVkupnaGlavnica As Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblVkupnaKamata As Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblPlatenoVednas As Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblPlatenoRati As Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblKurs As Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblOpisKredit As Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblStatusKredit As Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblDatum_Sud As Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblTip_posl_opomena As Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblDatum_odzemeno As Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblImeStatus As Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblImeOpomena As Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblProcQualerex As Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents txtProcQualerex As New NumTextBox()
    ''' <summary>
    ''' The text of txtSifOE and txtBroj_Kredit together identifies the credit for the next-number
    ''' lookup, printing, the credit card view and closing.
    ''' </summary>
    Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOE, GreskaProv)
    Private WithEvents txtBroj_Kredit As New NumTextBox()
    Private WithEvents txtSifra_Kor As New TugaSifra("KartKor", 8, lblImeKor)
    Private WithEvents txtDatum As New DatumTextBox()
    Private WithEvents txtDatumPoc_Kredit As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.BezIdniPovekeOd30)
    Private WithEvents txtBroj_rati As New NumTextBox()
    Private WithEvents txtVkupenProcQualerex As New NumTextBox()
    Private WithEvents txtNacin_presm As New NumTextBox()
    Private WithEvents txtVkupnaGlavnica As New NumTextBox()
    Private WithEvents txtVkupnaKamata As New NumTextBox()
    Private WithEvents txtPlatenoVednas As New NumTextBox()
    Private WithEvents lbltxtPlatenoRati As New Label()
    Private WithEvents txtKurs As New NumTextBox()
    Private lblVkupenKredit As Windows.Forms.Label = New System.Windows.Forms.Label
    Private lbltxtVkupenKredit As Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents txtOpisKredit As New StrTextBox(1000, "", True)
    Private WithEvents txtDatum_Sud As New DatumTextBox()
    Private WithEvents txtDatum_Odzemeno As New DatumTextBox()

    ''' <summary>
    ''' Editors that the article grid uses for its cells, one per column as registered in
    ''' NacrtajArtKredit; their Enter and KeyDown events are wired in DodajHandleri.
    ''' </summary>
    Private txtImeArt As New OpstTextBox()
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, txtImeArt)
    Private WithEvents txtKolicina As New NumTextBox()
    Private txtDokCena As New NumTextBox()
    Private txtPOsnPren As New OpstTextBox()
    ''' <summary>
    ''' Editors for the instalment grid columns, registered in NacrtajRatiKredit; txtDatumRata's
    ''' DatumBox is added to Controls separately from txtDatumRata itself.
    ''' </summary>
    Private WithEvents txtDatumRata As New OpstTextDatum()
    Private WithEvents txtIznosRata As New NumTextBox()
    Private txtRbr_Transakc As New OpstTextBox()
    Private WithEvents txtPlatenoRata As New NumTextBox()

    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private lblNaslovArtikli As New System.Windows.Forms.Label
    Private lblNaslovRati As New System.Windows.Forms.Label
    Private lblHelpRati As New System.Windows.Forms.Label
    Private lblSumRati As New System.Windows.Forms.Label
    Private lblSumPlateno As New System.Windows.Forms.Label
    Private lblSumSaldo As New System.Windows.Forms.Label

    Private WithEvents cmdKreirajRati As New System.Windows.Forms.Button
    Private WithEvents cmdZatvoriKredit As New System.Windows.Forms.Button
    Private WithEvents cmdKartica As New System.Windows.Forms.Button
    Private WithEvents cmdKartKor As New System.Windows.Forms.Button

    ''' <summary>
    ''' Set once the closed-status check in MojKredit_DodeliOdObj has run, so its message appears at
    ''' most once until OdPocetok clears the flag.
    ''' </summary>
    Private bKazavZatv As Boolean = False
    Private lblKreditStatus As New System.Windows.Forms.Label
    Private WithEvents lstKreditStatus As New OpstTugaComboBox("KreditStatus", True, OpstSifrovnik.KakovSifrovnikString.SamoIme, False)
    Private lblKreditTipOpomena As New System.Windows.Forms.Label
    Private WithEvents lstKreditTipOpomena As New OpstTugaComboBox("KreditTipOpomena", True, OpstSifrovnik.KakovSifrovnikString.SamoIme, False)
    Private lbltxtDatumPoslOpomena As New System.Windows.Forms.Label
    Private lbltxtDatumStatus As New System.Windows.Forms.Label

    ''' <summary>
    ''' Format strings for prices and for amounts. This class never assigns them except by passing
    ''' them to PostaviFormat in DrugoLoad, and they are used when grid cells and totals are
    ''' formatted.
    ''' </summary>
    Private bCenaFormat As String
    Private bIznosFormat As String

    Private WithEvents lstRati As NasLstEd
    Private WithEvents lstKredit As NasLstEd
    Private WithEvents bTimer As System.Windows.Forms.Timer

    ''' <summary>
    ''' Key values and the calling form from the first constructor; bTimer_Tick writes the two keys
    ''' into the fields and PoDisposeSredi reactivates the caller.
    ''' </summary>
    Private bOdnadvorSifOe As String
    Private bOdnadvorBrDok As String
    Private bPovikanOdForm As Form

    ''' <summary>
    ''' In bTimer_Tick only the value "I" lets bOdnadvorBrDok fill the credit number; any other
    ''' value leaves the number empty.
    ''' </summary>
    Private bPodTipOdnadvor As String
    Private bOdnadvorKreditDetStr As KreditDetStr

    ''' <summary>
    ''' True when the first constructor received a non-Nothing wOdnadvorObj; the second constructor
    ''' leaves it at its default False.
    ''' </summary>
    Private bImaOdnadvorDetali As Boolean

    ''' <summary>
    ''' The same object given to MaskOpst as LokObj; its DodeliOdObj event refills every control
    ''' through MojKredit_DodeliOdObj.
    ''' </summary>
    Private WithEvents MojKredit As BazaKredit

    ''' <summary>
    ''' Read-only mode: inverts the base editing flags, forces Ednokraten, changes the colour, swaps
    ''' the schedule button for the close button and blocks payments in CistaUplata.
    ''' </summary>
    Private bCistoReadOnly As Boolean

    ''' <summary>
    ''' Builds the form for a call from another form. CType unboxes wOdnadvorObj, so an object that
    ''' is not a KreditDetStr raises InvalidCastException here. The timer is started last with a 300
    ''' ms interval, and bTimer_Tick stops it on its first tick.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaKredit, ByVal AktMoznost As String, ByVal CistoReadOnly As Boolean, ByVal wPodTipOdnadvor As String, ByVal wSifOe As String, ByVal wBrDok As String, ByVal wPovikanOdForm As Form, ByVal wOdnadvorObj As Object)
        ' All three editing flags given to MaskOpst are the inverse of CistoReadOnly.
        MyBase.New(LokObj, Not CistoReadOnly, AktMoznost, 0, Not CistoReadOnly, Not CistoReadOnly)

        InitializeComponent()
        MojKredit = LokObj
        MojKredit.ImeTugaSifra = True
        bOdnadvorSifOe = wSifOe
        bOdnadvorBrDok = wBrDok
        bPodTipOdnadvor = wPodTipOdnadvor

        ' Shifts the base KonfPrvCmdOdDolu by 20, where the second constructor shifts it by 25.
        Me.KonfPrvCmdOdDolu = KonfPrvCmdOdDolu + 20
        bCistoReadOnly = CistoReadOnly
        bPovikanOdForm = wPovikanOdForm

        If wOdnadvorObj Is Nothing Then
            bImaOdnadvorDetali = False
        Else
            bImaOdnadvorDetali = True
            bOdnadvorKreditDetStr = CType(wOdnadvorObj, KreditDetStr)
        End If

        If bCistoReadOnly Then
            Me.Ednokraten = True
        End If

        bTimer = New System.Windows.Forms.Timer
        bTimer.Interval = 300
        bTimer.Enabled = True

    End Sub

    ''' <summary>
    ''' Builds the form without a caller: no outside keys, no outside details and no timer, so
    ''' bTimer_Tick never runs and PoDisposeSredi has no form to reactivate.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaKredit, ByVal AktMoznost As String, ByVal CistoReadOnly As Boolean)
        MyBase.New(LokObj, Not CistoReadOnly, AktMoznost, 0, Not CistoReadOnly, Not CistoReadOnly)

        InitializeComponent()
        MojKredit = LokObj
        MojKredit.ImeTugaSifra = True

        Me.KonfPrvCmdOdDolu = KonfPrvCmdOdDolu + 25
        bCistoReadOnly = CistoReadOnly

        If bCistoReadOnly Then
            Me.Ednokraten = True
        End If

        MojKredit.ImeTugaSifra = True
    End Sub

    ''' <summary>
    ''' Runs once, because it disables the timer first. It writes the outside OE code and, only for
    ''' sub-type "I", the outside credit number, then sends Tab, Up and two Enter keystrokes to
    ''' whatever control has focus; DoEvents lets the Tab be processed before the other keys are
    ''' sent.
    ''' </summary>
    Private Sub bTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        bTimer.Enabled = False
        Try
            Me.txtSifOE.Text = bOdnadvorSifOe
            If bPodTipOdnadvor = "I" Then
                Me.txtBroj_Kredit.Text = bOdnadvorBrDok
            Else
                Me.txtBroj_Kredit.Text = ""
            End If
            System.Windows.Forms.SendKeys.Send("{TAB}")
            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.SendKeys.Send("{UP}")
            System.Windows.Forms.SendKeys.Send(vbCr & vbCr)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Brings the calling form back to the front when the base class calls this; with no caller it
    ''' does nothing.
    ''' </summary>
    Public Overrides Sub PoDisposeSredi()
        If Not (bPovikanOdForm Is Nothing) Then
            bPovikanOdForm.Activate()

        End If
    End Sub

    Protected Overrides Function BojaPozadina() As System.Drawing.Color
        If bCistoReadOnly Then
            Return System.Drawing.Color.LightPink
        End If

        Return BojaPozadina_Default()
    End Function


    ''' <summary>
    ''' Lays out the header group, then the two grids. DodajHandleri, called inside
    ''' NacrtajArtKredit, also wires the header fields' Enter handlers, so the header's grid-flag
    ''' handling depends on the article grid being built here.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim iFont As Integer = 12
        Dim fo As New Font(TekProm.fontTekNum, iFont)
        Dim [for] As New Font(TekProm.fontTek, iFont)
        Dim for2 As New Font(TekProm.fontTekNum, iFont)

        txtSifArt.Font = for2
        txtImeArt.Font = fo
        ' With P_KirLatImeArt equal to "L" the article name uses the numeric font, like the code
        ' column.
        If TekParam.P_KirLatImeArt = "L" Then
            txtImeArt.Font = for2
        End If
        txtKolicina.Font = for2
        txtDokCena.Font = for2
        txtPOsnPren.Font = for2

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 650, TekProm.fontTekNum, 9)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        KonfPrvGoreY = 5

        NovGroup(grboxOsn)
        DodPoleOpis("p-OE", 3, lblSifOE, txtSifOE, lblImeOE, 30)
        DodPole("m-brkredit", 5, lblBroj_Kredit, txtBroj_Kredit)
        DodPoleOpis("m-sifkor", 8, lblSifra_kor, txtSifra_Kor, lblImeKor, 20)
        DodPole("m-datkredit", 8, lblDatum_Kredit, txtDatum)
        DodPole("m-datpoc", 8, lblDatumPoc_Kredit, txtDatumPoc_Kredit)
        DodPole("m-vkgla", 10, lblVkupnaGlavnica, txtVkupnaGlavnica)
        DodPoleDesno("m-kurs", 7, lblKurs, txtKurs)

        DodPole("m-nacpresm", 3, lblNacin_Presm, txtNacin_presm)
        DodPoleDesno("mes-proc-kamata", 5, lblProcQualerex, txtProcQualerex)

        DodPole("m-brrati", 5, lblBroj_rati, txtBroj_rati)
        DodPoleDesno("m-vkprockam", 5, lblVkupenProcQualerex, txtVkupenProcQualerex)
        DodPole("m-plved", 10, lblPlatenoVednas, txtPlatenoVednas)
        DodPole("m-vkkam", 10, lblVkupnaKamata, txtVkupnaKamata)
        DodPoleDesno("kredit-iznos", 10, lblVkupenKredit, lbltxtVkupenKredit)

        ' The credit total is a label, not an input; PrikaziVkupenKredit is the only code that
        ' sets its text.
        With lbltxtVkupenKredit
            .TextAlign = ContentAlignment.MiddleCenter
            .BackColor = Drawing.Color.LightPink
            .BorderStyle = BorderStyle.FixedSingle
            .Font = New Font(TekProm.fontTekNum, 11, FontStyle.Bold)
        End With

        DodPole("m-imestat", 20, lblKreditStatus, lstKreditStatus)
        DodPoleDesnoTxt(2, 10, lblKreditStatus, lbltxtDatumStatus)
        ' DodPoleDesnoTxt places the date label, then it is moved to 10 px right of the combo box
        ' on the same row so it stays beside the status name whatever the combo width.
        lbltxtDatumStatus.Location = New Point(lstKreditStatus.Left + lstKreditStatus.Width + 10, lstKreditStatus.Top)
        lbltxtDatumStatus.Font = New Font(TekProm.fontTekNum, 11, FontStyle.Regular)

        DodPole("m-imetipopomena", 20, lblKreditTipOpomena, lstKreditTipOpomena)
        DodPoleDesnoTxt(1, 10, lblKreditTipOpomena, lbltxtDatumPoslOpomena)
        lbltxtDatumPoslOpomena.Location = New Point(lstKreditTipOpomena.Left + lstKreditTipOpomena.Width + 10, lstKreditTipOpomena.Top)
        lbltxtDatumPoslOpomena.Font = New Font(TekProm.fontTekNum, 11, FontStyle.Regular)


        ZavrsiGroup(630)

        NovBezGroup()

        NacrtajArtKredit()
        NacrtajRatiKredit()

        ' DelOdKluc is set on both parts of the identifying pair, the OE code and the credit
        ' number.
        txtSifOE.DelOdKluc = True

        txtBroj_Kredit.DelOdKluc = True

    End Sub

    ''' <summary>
    ''' Builds the five-column article grid, its title 30 px above it and a row of buttons 60 px
    ''' above it. Buttons are 180 px wide with 10 px gaps, right-aligned to the grid: with the
    ''' grid's right edge at R, cmdKartica starts at R - 570, cmdKartKor at R - 380 and the third
    ''' slot at R - 190.
    ''' </summary>
    Private Sub NacrtajArtKredit()
        Dim iFont As Integer = 12
        Dim [for] As New Font(TekProm.fontTekNum, iFont)
        Dim f As New Font(TekProm.fontTek, iFont)

        txtSifArt.Font = [for]
        txtImeArt.Font = f


        txtKolicina.Font = [for]
        txtDokCena.Font = [for]
        txtPOsnPren.Font = [for]

        lstKredit = New NasLstEd("Kredit", iFont, 400, 570, 150, Nothing, True, [for], f)
        With lstKredit
            .PocniCrtanje()
            .SpecFontKoloni = True
            ' Only the code column has an exit callback; leaving it runs txtSifraArt_Izlez, which
            ' fills the price.
            .DodajKolona("art", resTek.GetStrRob("p-art"), txtSifArt, 90, False, AddressOf txtSifraArt_Izlez)
            .DodajKolona("imeart", resTek.GetStrRob("Ime"), txtImeArt, 260, True)
            .DodajKolona("kol", resTek.GetStrRob("p-kolicina"), txtKolicina, 80, False)
            .DodajKolona("dokcena", resTek.GetStrRob("tekcena"), txtDokCena, 110, False)
            .DodajKolona("posnpren", resTek.GetStrRob("DDV"), txtPOsnPren, 45, True)
            ' Starts the grid with one empty row.
            .DodajRedica()
            .ZavrsiCrtanje()

            .PostaviCallBackRutini(AddressOf OdiVoNovRed_Kredit)

            Me.DodajHandleri()
            .MozeBrisenjeRed = True
            .Pocni()
        End With

        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstKredit, txtSifArt, txtImeArt, txtKolicina, txtDokCena, txtPOsnPren})


        With lblNaslovArtikli
            .Location = New Point(lstKredit.Left, lstKredit.Top - 30)
            .AutoSize = True
            .Text = resTek.GetStrRob("artikli-na-kreditot")
            .Font = New Font(TekProm.fontTek, 14, FontStyle.Regular)
            Me.Controls.Add(lblNaslovArtikli)
        End With

        Dim iSirGr As Integer = 180
        With cmdKartica
            .Location = New Point(lstKredit.Left + lstKredit.Width - iSirGr - 10 - iSirGr - 10 - iSirGr - 10, lstKredit.Top - 60)
            .Size = New Size(iSirGr, 28)
            .BackColor = Color.LightPink
            .Text = resTek.GetStrRob("kart-za-kredit")
            .Font = New Font(TekProm.fontTek, 11, FontStyle.Regular)
            Me.Controls.Add(cmdKartica)
            ' TabStop is off so tabbing through the fields does not stop on these buttons.
            cmdKartica.TabStop = False
        End With

        With cmdKartKor
            .Location = New Point(lstKredit.Left + lstKredit.Width - iSirGr - 10 - iSirGr - 10, cmdKartica.Top)
            .Size = New Size(iSirGr, 28)
            .BackColor = Color.LightPink
            .Text = resTek.GetStrRob("kart-za-kor")
            .Font = New Font(TekProm.fontTek, 11, FontStyle.Regular)
            Me.Controls.Add(cmdKartKor)
            cmdKartKor.TabStop = False
        End With

        ' The third slot holds cmdZatvoriKredit, taller at 50 px, in read-only mode and
        ' cmdKreirajRati otherwise, so only one of the two is added to Controls.
        If bCistoReadOnly Then
            With cmdZatvoriKredit
                .Location = New Point(lstKredit.Left + lstKredit.Width - iSirGr - 10, cmdKartica.Top)
                .Size = New Size(iSirGr, 50)
                .BackColor = Color.LightCyan
                .Text = resTek.GetStrRob("zatvori-kredit")
                .Font = New Font(TekProm.fontTek, 11, FontStyle.Regular)
                Me.Controls.Add(cmdZatvoriKredit)
                cmdZatvoriKredit.TabStop = False
            End With
        Else

            With cmdKreirajRati
                .Location = New Point(lstKredit.Left + lstKredit.Width - iSirGr - 10, cmdKartica.Top)

                .Size = New Size(iSirGr, 28)
                .BackColor = Color.LightPink
                .Text = resTek.GetStrRob("kreiraj-rati")
                .Font = New Font(TekProm.fontTek, 11, FontStyle.Regular)
                Me.Controls.Add(cmdKreirajRati)
                cmdKreirajRati.TabStop = False
            End With

        End If


    End Sub

    ''' <summary>
    ''' Builds the four-column instalment grid, a help label and three total labels. lblSumRati and
    ''' lblSumPlateno sit side by side under the grid and lblSumSaldo sits below lblSumRati;
    ''' PresmSumaRati fills all three, and CistoZatvoriKredit reads the paid and balance totals back
    ''' from them.
    ''' </summary>
    Private Sub NacrtajRatiKredit()
        Dim iFont As Integer = 11
        Dim [for] As New Font(TekProm.fontTekNum, iFont)
        Dim f As New Font(TekProm.fontTek, iFont)

        txtDatumRata.Font = [for]
        txtDatumRata.DatumBox.Font = [for]
        txtIznosRata.Font = [for]
        txtRbr_Transakc.Font = [for]
        txtPlatenoRata.Font = [for]

        lstRati = New NasLstEd("Rati", 650, 60, 230, 490, Nothing, True, [for], f)
        With lstRati
            .PocniCrtanje()
            .SpecFontKoloni = True
            .DodajKolona("rbr", resTek.GetStrRob("m-rbr"), txtRbr_Transakc, 40, True)
            .DodajKolona("iznos", resTek.GetStrRob("m-iznos"), txtIznosRata, 98, False, AddressOf txtIznosRata_Izlez)
            .DodajKolona("plateno", resTek.GetStrRob("plateno"), txtPlatenoRata, 98, True)
            ' The amount and date columns get exit callbacks, and both of them simply return True.
            .DodajKolona("datum", resTek.GetStrRob("m-datdosp"), txtDatumRata, 110, False, AddressOf txtDatumRata_Izlez)

            .DodajRedica()
            .ZavrsiCrtanje()

            .PostaviCallBackRutini(AddressOf OdiVoNovRed_Rati)

            Me.DodajHandleri_2()
            .MozeBrisenjeRed = True
            .Pocni()
        End With

        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstRati, txtRbr_Transakc, txtDatumRata, txtDatumRata.DatumBox, txtIznosRata, txtPlatenoRata})


        With lblNaslovRati
            .Location = New Point(lstRati.Left, lstRati.Top - 30)
            .AutoSize = True
            .Text = resTek.GetStrRob("rati-na-kreditot")
            .Font = New Font(TekProm.fontTek, 14, FontStyle.Regular)
            Me.Controls.Add(lblNaslovRati)
        End With

        ' lblHelpRati starts hidden and is shown only when SostObj is DefiniranOdBaza; in
        ' read-only mode its text is empty.
        With lblHelpRati
            .Location = New Point(lstRati.Left + 200, lstRati.Top - 30)
            .AutoSize = True
            If bCistoReadOnly Then
                .Text = ""
            Else
                .Text = resTek.GetStrRob("rati-func")
            End If
            .Font = New Font(TekProm.fontTekNum, 12, FontStyle.Regular)
            .BackColor = Drawing.Color.LightGreen
            Me.Controls.Add(lblHelpRati)
            lblHelpRati.Visible = False
        End With

        With lblSumRati
            .Location = New Point(lstRati.Left + 44, lstRati.Top + lstRati.Height + 3)

            .Size = New Size(130, 25)
            .Font = New Font(TekProm.fontTekNum, 14, FontStyle.Regular)
            .TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            .BackColor = Drawing.Color.LightPink
            .BorderStyle = BorderStyle.FixedSingle
            Me.Controls.Add(lblSumRati)
        End With

        With lblSumPlateno
            .Location = New Point(lblSumRati.Left + lblSumRati.Width, lblSumRati.Top)
            .Size = lblSumRati.Size
            .Font = lblSumRati.Font
            .TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            .BackColor = Drawing.Color.LightGreen
            .BorderStyle = BorderStyle.FixedSingle
            Me.Controls.Add(lblSumPlateno)
        End With

        With lblSumSaldo
            .Location = New Point(lblSumRati.Left, lblSumRati.Top + lblSumRati.Height)

            .Size = lblSumRati.Size
            .Font = lblSumRati.Font
            .TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            .BackColor = Drawing.Color.LightPink
            .BorderStyle = BorderStyle.FixedSingle
            Me.Controls.Add(lblSumSaldo)
        End With

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 650
    End Function

    ''' <summary>
    ''' Header fields clear both grid flags on Enter and the article editors set bGridAktiven;
    ''' Pole_KeyDown1 is attached to the four article editors.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler Me.txtSifOE.Enter, AddressOf Pole_Enter
        AddHandler Me.txtBroj_Kredit.Enter, AddressOf Pole_Enter
        AddHandler Me.txtSifra_Kor.Enter, AddressOf Pole_Enter
        AddHandler Me.txtDatum.Enter, AddressOf Pole_Enter
        AddHandler Me.txtDatumPoc_Kredit.Enter, AddressOf Pole_Enter
        AddHandler Me.txtBroj_rati.Enter, AddressOf Pole_Enter
        AddHandler Me.txtVkupenProcQualerex.Enter, AddressOf Pole_Enter
        AddHandler Me.txtProcQualerex.Enter, AddressOf Pole_Enter
        AddHandler Me.txtNacin_presm.Enter, AddressOf Pole_Enter
        AddHandler Me.txtVkupnaGlavnica.Enter, AddressOf Pole_Enter
        AddHandler Me.txtVkupnaKamata.Enter, AddressOf Pole_Enter
        AddHandler Me.txtPlatenoVednas.Enter, AddressOf Pole_Enter
        AddHandler Me.txtKurs.Enter, AddressOf Pole_Enter

        AddHandler Me.txtSifArt.Enter, AddressOf Pole_Enter1
        AddHandler Me.txtKolicina.Enter, AddressOf Pole_Enter1
        AddHandler Me.txtDokCena.Enter, AddressOf Pole_Enter1
        AddHandler Me.txtPOsnPren.Enter, AddressOf Pole_Enter1

        AddHandler Me.txtSifArt.KeyDown, AddressOf Pole_KeyDown1
        AddHandler Me.txtKolicina.KeyDown, AddressOf Pole_KeyDown1
        AddHandler Me.txtDokCena.KeyDown, AddressOf Pole_KeyDown1
        AddHandler Me.txtPOsnPren.KeyDown, AddressOf Pole_KeyDown1
    End Sub

    ''' <summary>
    ''' Instalment editors set bGridAktiven2 on Enter, and F6 in any of these four starts
    ''' CistaUplata.
    ''' </summary>
    Private Sub DodajHandleri_2()

        AddHandler Me.txtDatumRata.Enter, AddressOf Pole_Enter2
        AddHandler Me.txtIznosRata.Enter, AddressOf Pole_Enter2
        AddHandler Me.txtPlatenoRata.Enter, AddressOf Pole_Enter2
        AddHandler Me.txtRbr_Transakc.Enter, AddressOf Pole_Enter2

        AddHandler Me.txtDatumRata.KeyDown, AddressOf Pole_KeyDown2
        AddHandler Me.txtIznosRata.KeyDown, AddressOf Pole_KeyDown2
        AddHandler Me.txtPlatenoRata.KeyDown, AddressOf Pole_KeyDown2
        AddHandler Me.txtRbr_Transakc.KeyDown, AddressOf Pole_KeyDown2
    End Sub


    Private Sub Pole_KeyDown1(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

    End Sub
    ''' <summary>
    ''' F6 records a payment for the instalment row being edited; Handled marks the key as consumed.
    ''' </summary>
    Private Sub Pole_KeyDown2(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.F6 Then
            e.Handled = True
            CistaUplata()
        End If
    End Sub

    ''' <summary>
    ''' F4 runs PrikKartica, the same action as the cmdKartica button.
    ''' </summary>
    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F4 Then
            e.Handled = True
            PrikKartica()
        End If
    End Sub

    ''' <summary>
    ''' The button is disabled while PrikKartica runs and re-enabled after it returns; cmdKartKor
    ''' below does the same around PrikKartKor.
    ''' </summary>
    Private Sub cmdKartica_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdKartica.Click
        cmdKartica.Enabled = False
        PrikKartica()
        cmdKartica.Enabled = True
    End Sub
    Private Sub cmdKartKor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdKartKor.Click
        cmdKartKor.Enabled = False
        PrikKartKor()
        cmdKartKor.Enabled = True
    End Sub


    ''' <summary>
    ''' Returns False while either grid's editor has focus, as tracked by the Pole_Enter handlers.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven OrElse bGridAktiven2 Then
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' These Enter handlers keep at most one of the two grid flags set; entering a header field
    ''' clears both.
    ''' </summary>
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
        bGridAktiven2 = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
        bGridAktiven2 = False
    End Sub
    Private Sub Pole_Enter2(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven2 = True
        bGridAktiven = False
    End Sub

    ''' <summary>
    ''' Callback given to the article grid through PostaviCallBackRutini; it calls ForsCepnat on the
    ''' credit and returns True, ignoring OdRed.
    ''' </summary>
    Private Function OdiVoNovRed_Kredit(ByVal OdRed As Integer) As Boolean
        Me.MojKredit.ForsCepnat()

        Return True
    End Function

    ''' <summary>
    ''' Same for the instalment grid, but it first refreshes the totals with PresmSumaRati.
    ''' </summary>
    Private Function OdiVoNovRed_Rati(ByVal OdRed As Integer) As Boolean
        PresmSumaRati()
        Me.MojKredit.ForsCepnat()

        Return True
    End Function


    ''' <summary>
    ''' Totals are also refreshed when the grid raises VoNovaRedica.
    ''' </summary>
    Private Sub lstRati_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstRati.VoNovaRedica
        PresmSumaRati()
    End Sub


    ''' <summary>
    ''' Puts focus on the OE code, widens the form by 400 px and sets the number formats for the
    ''' price, instalment amount and paid editors.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifOE


        Me.Width = Me.Width + 400

        txtDokCena.PostaviFormat(2, 2, 100000000, bCenaFormat)
        txtIznosRata.PostaviFormat(2, 2, 100000000, bIznosFormat)
        txtPlatenoRata.PostaviFormat(2, 2, 100000000)
    End Sub


    ''' <summary>
    ''' Resets for a fresh start: clears bKazavZatv, re-enables the article grid and the confirm
    ''' button that a closed status turns off, resets the object with Odnovo and refills all
    ''' controls. Focus then goes to the OE code when it can take it, replacing the focus that
    ''' MojKredit_DodeliOdObj put on the customer code.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        bKazavZatv = False
        Me.lstKredit.EditabilenGrid = True
        Me.ImaKopcePotvrda = True
        MojKredit.Odnovo()
        MojKredit_DodeliOdObj()

        If Me.txtSifOE.Visible AndAlso Me.txtSifOE.Enabled Then
            Me.ActiveControl = Me.txtSifOE
        End If
    End Sub

    ''' <summary>
    ''' Copies the object's fields into the controls, refills both grids and the total, then adjusts
    ''' for the object's state. A new credit gets the TekParam defaults and, when a caller gave
    ''' details, their customer, principal and articles, which replace the article rows just loaded.
    ''' A credit read with DefiniranOdBaza gets a read-only customer code and a one-time warning and
    ''' lock when DaliZatvorenDaj returns "D" for its status.
    ''' </summary>
    Private Sub MojKredit_DodeliOdObj() Handles MojKredit.DodeliOdObj
        With MojKredit
            txtSifOE.Text = .Sifra_OE
            txtBroj_Kredit.Text = .Broj_kredit.ToString
            txtSifra_Kor.Text = .Sifra_kor
            txtDatum.Value = .Datum_Kredit
            txtDatumPoc_Kredit.Value = .DatumPoc_Kredit
            txtBroj_rati.Text = .Broj_rati.ToString
            txtProcQualerex.Text = .ProcQualerex.ToString
            txtVkupenProcQualerex.Text = .VkupenProcQualerex.ToString
            txtNacin_presm.Text = Konv.ObjVoStr(.Nacin_presm)
            txtVkupnaGlavnica.Text = Konv.ObjVoStr(.VkupnaGlavnica)
            txtVkupnaKamata.Text = Konv.ObjVoStr(.VkupnaKamata)
            txtPlatenoVednas.Text = Konv.ObjVoStr(.PlatenoVednas)
            lbltxtPlatenoRati.Text = Konv.ObjVoStr(.PlatenoRati)
            txtKurs.Text = Konv.ObjVoStr(.Kurs)
            txtOpisKredit.Text = .OpisKredit
            txtDatum_Sud.Value = .Datum_Sud
            txtDatum_Odzemeno.Value = .Datum_Odzemeno
            lstKreditStatus.NajdiPrikazi(.Status_kredit, .ImeKreditStatus)
            lstKreditTipOpomena.NajdiPrikazi(.Tip_posl_Opomena, .ImeKreditTipOpomena)
            ' A date equal to Konv.DefDatum is shown as an empty label rather than as a date.
            If .Datum_posl_Opomena = Konv.DefDatum Then
                lbltxtDatumPoslOpomena.Text = ""
            Else
                lbltxtDatumPoslOpomena.Text = .Datum_posl_Opomena.ToShortDateString
            End If
            If .Datum_Status = Konv.DefDatum Then
                lbltxtDatumStatus.Text = ""
            Else
                lbltxtDatumStatus.Text = .Datum_Status.ToShortDateString
            End If

            lblImeKor.Text = .ImeKor
            PrikaziVkupenKredit()
            NapolniArtikliKredit()
            NapolniRatiKredit()

            ' Defaults are written to both the object and the text boxes, since the boxes were
            ' already filled from the object above.
            If .SostObj = SostDataObj.DefiniranNov Then
                .ProcQualerex = KreditMesProcentDef
                txtProcQualerex.Text = .ProcQualerex.ToString("0.##")
                .Nacin_presm = KreditDefNacin
                txtNacin_presm.Text = .Nacin_presm.ToString
                .Kurs = KreditDefKurs
                ' Up to 28 decimals with trailing zeros dropped, so 61.5 shows as "61.5" and 2 as
                ' "2".
                txtKurs.Text = .Kurs.ToString("0.############################")

                If bImaOdnadvorDetali Then
                    Dim wSifOrg As String
                    wSifOrg = Konv.ObjVoStr(bOdnadvorKreditDetStr.Sifra_Kor)

                    ' An empty outside customer code keeps the object's customer; the name comes
                    ' from BazaKartKor.ImeDaj because the structure carries only the code.
                    If wSifOrg <> "" Then
                        .Sifra_kor = wSifOrg
                        txtSifra_Kor.Text = .Sifra_kor
                        lblImeKor.Text = BazaKartKor.ImeDaj(.Sifra_kor)
                    End If

                    .VkupnaGlavnica = bOdnadvorKreditDetStr.IznosZaKredit
                    txtVkupnaGlavnica.Text = .VkupnaGlavnica.ToString
                    ' Replaces the article rows filled by NapolniArtikliKredit with the caller's
                    ' items.
                    NapolniStavkiOdnadvor(bOdnadvorKreditDetStr.Stavki)
                End If

            End If


            If .SostObj = SostDataObj.DefiniranOdBaza Then
                lblHelpRati.Visible = True
                ' Both branches make the instalment grid read-only, so within this class its cells
                ' change through cmdKreirajRati and CistaUplata.
                PostaviReadOnlyRati(True)
                txtSifra_Kor.ReadOnly = True
                If Not (bKazavZatv) Then
                    bKazavZatv = True
                    ' A "D" from DaliZatvorenDaj locks the form for this load: new background
                    ' colour, no confirm button and an article grid that cannot be edited.
                    If BazaKreditStatus.DaliZatvorenDaj(.Status_kredit) = "D" Then
                        MsgBox("KREDITOT E VEKE ZATVOREN")
                        Me.BackColor = System.Drawing.Color.LightGoldenrodYellow
                        Me.ImaKopcePotvrda = False
                        Me.lstKredit.EditabilenGrid = False
                    End If
                End If
            Else
                lblHelpRati.Visible = False
                PostaviReadOnlyRati(True)
            End If
        End With

        If Me.txtSifra_Kor.Visible AndAlso Me.txtSifra_Kor.Enabled Then
            Me.ActiveControl = Me.txtSifra_Kor
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the article grid from StavkiKredit: one row per item plus a trailing empty row, and
    ''' Nothing gives just the empty row. Quantity uses Convert.ToString, price uses bCenaFormat and
    ''' the last column uses "0.##", so 18 shows as "18" and 5.5 as "5.5".
    ''' </summary>
    Private Sub NapolniArtikliKredit()
        Dim rst As BazaKredit.KreditSta() = MojKredit.StavkiKredit
        Dim MaxInd, I As Integer
        Dim stavki() As String

        If rst Is Nothing Then
            MaxInd = -1
        Else
            MaxInd = rst.Length - 1
        End If

        With lstKredit
            .PocniCrtanje()
            .BrisiLista()
            For I = 0 To MaxInd
                Dim inin As Integer = I
                ReDim stavki(4)
                stavki(0) = rst(inin).Sifra_Art
                stavki(1) = rst(inin).ImeArt
                stavki(2) = Convert.ToString(rst(inin).Kolicina)
                stavki(3) = rst(inin).DokCena.ToString(bCenaFormat)
                stavki(4) = rst(inin).PosnPren.ToString("0.##")
                .DodajRedica(stavki)
            Next

            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()

            .PocniBezFokus()
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds the instalment grid from StavkiTrans and then the totals. A row with non-zero Dolzi
    ''' shows Dolzi and Plateno_Dolzi; a row with zero Dolzi and negative Pobaruva shows amount 0
    ''' and the Pobaruva in the paid column; other rows are not shown. Example: Dolzi 0 with
    ''' Pobaruva -500 appears as 0 and -500, which adds 500 to the balance in PresmSumaRati.
    ''' </summary>
    Private Sub NapolniRatiKredit()
        Dim rst As BazaKredit.KreditTra() = MojKredit.StavkiTrans
        Dim MaxInd, I As Integer
        Dim stavki() As String

        If rst Is Nothing Then
            MaxInd = -1
        Else
            MaxInd = rst.Length - 1
        End If

        With lstRati
            .PocniCrtanje()
            .BrisiLista()
            For I = 0 To MaxInd
                Dim inin As Integer = I
                If rst(inin).Dolzi <> 0 Then
                    ReDim stavki(3)
                    stavki(0) = rst(inin).Rbr_KreditTrans.ToString
                    stavki(1) = rst(inin).Dolzi.ToString(bIznosFormat)
                    stavki(2) = rst(inin).Plateno_Dolzi.ToString(bIznosFormat)
                    stavki(3) = rst(inin).Datum_Dosp.ToShortDateString()
                    .DodajRedica(stavki)


                ElseIf rst(inin).Pobaruva < 0 Then
                    ReDim stavki(3)
                    stavki(0) = rst(inin).Rbr_KreditTrans.ToString
                    stavki(1) = rst(inin).Dolzi.ToString(bIznosFormat)
                    stavki(2) = rst(inin).Pobaruva.ToString(bIznosFormat)
                    stavki(3) = rst(inin).Datum_Dosp.ToShortDateString()
                    .DodajRedica(stavki)

                End If

            Next

            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()

            .PocniBezFokus()
        End With

        PresmSumaRati()
    End Sub

    ''' <summary>
    ''' Copies both grids into MojKredit, articles first and instalments only if that succeeded;
    ''' both helpers return True as written, so this returns True.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim IsprPrvo As Boolean

        IsprPrvo = ProveriArtikli()
        If IsprPrvo Then
            IsprPrvo = ProveriRati()
        End If

        Return IsprPrvo
    End Function

    ''' <summary>
    ''' Builds StavkiKredit from grid rows whose code is not blank, renumbering Rbr from 1: codes in
    ''' rows 1 and 3 with row 2 blank give Rbr 1 and 2. The array gets one slot more than the row
    ''' count and is cut by ReDim Preserve; with no used rows MaxInd stays -1 and the result is an
    ''' empty array, not Nothing.
    ''' </summary>
    Private Function ProveriArtikli() As Boolean
        Dim zzz(-1) As BazaKredit.KreditSta
        Dim MaxRedica, I As Integer
        Dim MaxInd As Integer

        MaxRedica = lstKredit.BrojNaRedici
        MaxInd = -1

        If MaxRedica > 0 Then
            ReDim zzz(MaxRedica)
            For I = 0 To MaxRedica - 1
                ' Pole takes 1-based row numbers, hence I + 1.
                If lstKredit.Pole("art", I + 1).Trim <> "" Then
                    MaxInd += 1
                    zzz(MaxInd).Rbr = MaxInd + 1
                    zzz(MaxInd).Sifra_Art = lstKredit.Pole("art", I + 1).Trim
                    ' Quantity, price and the last column are parsed with Konv.TxtVoDec; the name
                    ' column is not stored.
                    zzz(MaxInd).Kolicina = Konv.TxtVoDec(lstKredit.Pole("kol", I + 1))
                    zzz(MaxInd).DokCena = Konv.TxtVoDec(lstKredit.Pole("dokcena", I + 1))
                    zzz(MaxInd).PosnPren = Konv.TxtVoDec(lstKredit.Pole("posnpren", I + 1))
                End If
            Next I
        End If

        ReDim Preserve zzz(MaxInd)

        MojKredit.StavkiKredit = zzz

        Return True
    End Function

    ''' <summary>
    ''' Builds StavkiTrans from rows with an amount above zero, so the trailing empty row and zero
    ''' rows drop out. Rbr is read from the grid rather than renumbered, each row gets the credit's
    ''' current Kurs, and the paid column is not copied.
    ''' </summary>
    Private Function ProveriRati() As Boolean
        Dim zzz(-1) As BazaKredit.KreditTra
        Dim MaxRedica, I As Integer
        Dim MaxInd As Integer

        MaxRedica = lstRati.BrojNaRedici
        MaxInd = -1

        If MaxRedica > 0 Then
            ReDim zzz(MaxRedica)
            For I = 0 To MaxRedica - 1
                If Konv.TxtVoDec(lstRati.Pole("iznos", I + 1)) > 0 Then
                    MaxInd += 1

                    zzz(MaxInd).Rbr_KreditTrans = Konv.TxtVoInt(lstRati.Pole("rbr", I + 1))
                    zzz(MaxInd).Datum_Dosp = Konv.ObjVoDate(lstRati.Pole("datum", I + 1))
                    zzz(MaxInd).Dolzi = Konv.TxtVoDec(lstRati.Pole("iznos", I + 1))
                    zzz(MaxInd).Kurs = MojKredit.Kurs

                End If
            Next I
        End If

        ReDim Preserve zzz(MaxInd)

        MojKredit.StavkiTrans = zzz

        Return True
    End Function


    ''' <summary>
    ''' Both base buttons are turned off for this form.
    ''' </summary>
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function


    ''' <summary>
    ''' Principal plus interest, so 12000 and 750 show as 12750 in bIznosFormat.
    ''' </summary>
    Private Sub PrikaziVkupenKredit()
        lbltxtVkupenKredit.Text = (MojKredit.VkupnaGlavnica + MojKredit.VkupnaKamata).ToString(bIznosFormat)
    End Sub

    ''' <summary>
    ''' Each Validated handler copies one control into MojKredit; those that feed the instalment
    ''' calculation also rerun PresmetkaPolinja, which can rewrite the interest, the total rate and,
    ''' with Nacin_presm above 0, the down payment box.
    ''' </summary>
    Private Sub txtSifOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOE.Validated
        MojKredit.Sifra_OE = txtSifOE.Text
    End Sub

    Private Sub txtDatum_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum.Validated
        MojKredit.Datum_Kredit = txtDatum.Value
    End Sub

    ''' <summary>
    ''' On entering the box, proposes the next number from BazaKredit.SledenBroj for the OE code,
    ''' but only when the current number is below 1 and an OE code is present; an existing number is
    ''' kept.
    ''' </summary>
    Private Sub txtBroj_Kredit_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBroj_Kredit.Enter
        If Konv.TxtVoInt(txtBroj_Kredit.Text) < 1 Then
            If txtSifOE.Text <> "" Then
                txtBroj_Kredit.Text = BazaKredit.SledenBroj(txtSifOE.Text, cn).ToString
            End If
        End If
    End Sub

    Private Sub txtBroj_Kredit_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBroj_Kredit.Validated
        MojKredit.Broj_kredit = Konv.ObjVoInt(txtBroj_Kredit.Text)
    End Sub

    Private Sub txtSifra_Kor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Kor.Validated
        MojKredit.Sifra_kor = txtSifra_Kor.Text
    End Sub

    Private Sub txtDatumPoc_kredit_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumPoc_Kredit.Validated
        MojKredit.DatumPoc_Kredit = txtDatumPoc_Kredit.Value
    End Sub

    Private Sub txtBroj_Rati_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBroj_rati.Validated
        MojKredit.Broj_rati = Konv.ObjVoInt(txtBroj_rati.Text)
        PresmetkaPolinja()
    End Sub

    Private Sub txtVkupenProcQualerex_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVkupenProcQualerex.Validated
        MojKredit.VkupenProcQualerex = Konv.ObjVoDec(txtVkupenProcQualerex.Text)
        PresmetkaPolinja()
    End Sub
    Private Sub txtProcQualerex_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProcQualerex.Validated
        MojKredit.ProcQualerex = Konv.ObjVoDec(txtProcQualerex.Text)
        PresmetkaPolinja()
    End Sub

    Private Sub txtNacin_presm_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNacin_presm.Validated
        MojKredit.Nacin_presm = Konv.ObjVoInt(txtNacin_presm.Text)
        PresmetkaPolinja()
    End Sub

    ''' <summary>
    ''' The typed interest is stored, but PresmetkaPolinja then overwrites it whenever its early
    ''' checks pass.
    ''' </summary>
    Private Sub txtVkupnaKamata_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVkupnaKamata.Validated
        MojKredit.VkupnaKamata = Konv.ObjVoDec(txtVkupnaKamata.Text)
        PresmetkaPolinja()
    End Sub

    Private Sub txtVkupnaGlavnica_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVkupnaGlavnica.Validated
        MojKredit.VkupnaGlavnica = Konv.ObjVoDec(txtVkupnaGlavnica.Text)
        PresmetkaPolinja()
    End Sub


    ''' <summary>
    ''' With Nacin_presm above 0, PresmetkaPolinja replaces the value just typed with its own down
    ''' payment.
    ''' </summary>
    Private Sub txtPlatenoVednas_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPlatenoVednas.Validated
        MojKredit.PlatenoVednas = Konv.ObjVoDec(txtPlatenoVednas.Text)
        PresmetkaPolinja()
    End Sub

    Private Sub txtKurs_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKurs.Validated
        MojKredit.Kurs = Konv.ObjVoDec(txtKurs.Text)
    End Sub

    Private Sub txtOpisKredit_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpisKredit.Validated
        MojKredit.OpisKredit = txtOpisKredit.Text
    End Sub

    Private Sub txtDAtum_Sud_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_Sud.Validated
        MojKredit.Datum_Sud = txtDatum_Sud.Value
    End Sub

    Private Sub txtDAtum_Odzemeno_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_Odzemeno.Validated
        MojKredit.Datum_Odzemeno = txtDatum_Odzemeno.Value
    End Sub

    ''' <summary>
    ''' Requires a non-zero credit number and OE code before printing; a missing one shows a message
    ''' built from two resource strings and stops.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        If Konv.TxtVoInt(txtBroj_Kredit.Text.Trim) = 0 Then
            MessageBox.Show(resTek.GetStrRob("nevneseno") & " " & resTek.GetStrRob("m-brpopl"))
            Exit Sub
        End If
        If Konv.TxtVoInt(txtSifOE.Text.Trim) = 0 Then
            MessageBox.Show(resTek.GetStrRob("nevneseno") & " " & resTek.GetStrRob("p-OE"))
            Exit Sub
        End If

        PecatiObrasciKredit(txtSifOE.Text.Trim, txtBroj_Kredit.Text.Trim)
    End Sub

    ''' <summary>
    ''' Shared, so printing needs no form instance. Options 0 and 1 start selected, and each entry
    ''' in OpcijaSel prints one document through IzvMater.PecDogKredit, mapping 0 to Faktura, 1 to
    ''' IspratnicaSoVrednost, 2 to IspratnicaBezVrednost and anything else to Izjava. A selection of
    ''' 0 and 3 prints Faktura then Izjava; nothing prints when OpciiChk returns False or OpcijaSel
    ''' is Nothing.
    ''' </summary>
    Public Shared Sub PecatiObrasciKredit(ByVal wSifOe As String, ByVal wBrDok As String)
        Dim OpcijaSel() As Integer = {0, 1}
        Dim AktTipObr As TipObrazec

        Dim wListOpi() As String = {resTek.GetStrRob("dogovor"), resTek.GetStrRob("ispr-komint"), resTek.GetStrRob("ispr-knig"), resTek.GetStrRob("pregl-rati")}

        If Izbor.OpciiChk("p-pecati", wListOpi, OpcijaSel) Then
            If OpcijaSel Is Nothing Then Exit Sub
            For igIzb As Integer = 0 To OpcijaSel.Length - 1
                Select Case OpcijaSel(igIzb)
                    Case 0
                        AktTipObr = TipObrazec.Faktura
                    Case 1
                        AktTipObr = TipObrazec.IspratnicaSoVrednost
                    Case 2
                        AktTipObr = TipObrazec.IspratnicaBezVrednost
                    Case Else
                        AktTipObr = TipObrazec.Izjava
                End Select
                IzvMater.PecDogKredit("P", wSifOe, wBrDok, AktTipObr, False, 1)
            Next igIzb
        End If
    End Sub

    ''' <summary>
    ''' Leaving the code cell fills the price when none is set or the code changed.
    ''' </summary>
    Private Function txtSifraArt_Izlez() As Boolean
        PrikTekCena(txtSifArt.ImaPromena, False)
        Return True
    End Function

    Private Function txtDatumRata_Izlez() As Boolean
        Return True
    End Function
    Private Function txtIznosRata_Izlez() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Runs when the code box raises ImamPrivrVrednost, with the same price lookup.
    ''' </summary>
    Private Sub txtSifraArt_ImamVrednost() Handles txtSifArt.ImamPrivrVrednost
        PrikTekCena(txtSifArt.ImaPromena, True)
    End Sub

    ''' <summary>
    ''' Looks up price and PosnPren through UnvMater.NajdiCeniITar for the header OE code and the
    ''' article code, so the OE code should be filled first. The lookup runs only when the price box
    ''' holds zero or ImaPromena is True, so a price typed for an unchanged article is kept; when
    ''' the lookup returns False both boxes stay as they were.
    ''' </summary>
    Private Sub PrikTekCena(ByVal ImaPromena As Boolean, ByVal OdUpDn As Boolean)
        Dim wDCD As Decimal
        Dim wTarba As String
        Dim wCenaDef As String
        Dim wPosnPren As Decimal
        Dim wSifOrg As String
        Dim wSifArt As String
        Dim wMernaEd As String
        Dim wKurs As String

        If Konv.TxtVoDec(txtDokCena.Text) = 0 OrElse ImaPromena Then
            wSifOrg = txtSifOE.Text
            wSifArt = txtSifArt.Text
            wMernaEd = ""

            If UnvMater.NajdiCeniITar(wSifOrg, wSifArt, wDCD, wTarba, wPosnPren, wMernaEd, wKurs, wCenaDef) Then
                txtDokCena.Text = wDCD.ToString(bCenaFormat)
                txtPOsnPren.Text = wPosnPren.ToString
            End If
        End If

    End Sub


    ''' <summary>
    ''' Guards the actions that need a credit: a Nedefiniran object shows the "vnesi-param-kredit"
    ''' message and returns False.
    ''' </summary>
    Private Function DefiniranKredit() As Boolean
        If MojKredit.SostObj = SostDataObj.Nedefiniran Then
            Msg.Kazi("vnesi-param-kredit")
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Builds the schedule in the grid only; nothing reaches StavkiTrans until DrugoProveriAkc. A
    ''' DefiniranOdBaza credit that already has transactions is refused. Row 1 is the down payment
    ''' dated Datum_Kredit, and rows 2 to Broj_rati are monthly instalments, each wEdnaRata except
    ''' the last, which takes what is left so the rows add up exactly to the amount to pay.
    ''' </summary>
    Private Sub cmdKreirajRati_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdKreirajRati.Click
        If Not DefiniranKredit() Then Exit Sub

        If MojKredit.SostObj = SostDataObj.DefiniranOdBaza AndAlso Not (MojKredit.StavkiTrans Is Nothing) AndAlso MojKredit.StavkiTrans.Length > 0 Then
            Msg.Kazi("rati-veke-kreirani")
            Exit Sub
        End If

        Dim wDatumKred, wDatumPoc, wDatumSled As Date
        Dim wIznosVednaRata, wKumulVednaRata As Decimal
        Dim I As Integer
        Dim wEdnaRata, wVkupnoKreditZaPlakanje As Decimal
        Dim Vnatre() As String
        Dim wRbr As Integer

        PresmetkaPolinja(wEdnaRata, wVkupnoKreditZaPlakanje)

        wDatumKred = MojKredit.Datum_Kredit
        wDatumPoc = MojKredit.DatumPoc_Kredit


        With lstRati
            .PocniCrtanje()
            .BrisiLista()

            wRbr = 0

            wRbr += 1
            ReDim Vnatre(3)
            Vnatre(0) = wRbr.ToString
            Vnatre(1) = MojKredit.PlatenoVednas.ToString(bIznosFormat)
            Vnatre(2) = "0"
            Vnatre(3) = wDatumKred.ToShortDateString
            .DodajRedica(Vnatre)

            wKumulVednaRata = 0

            ' Example: 10000 to pay with Broj_rati 4 gives wEdnaRata round(10000 / 3) = 3333; rows
            ' 2 and 3 get 3333 and row 4 gets 10000 - 6666 = 3334. With Broj_rati 1 or less the
            ' loop does not run and only the down payment row is made.
            For I = 2 To MojKredit.Broj_rati
                If I < MojKredit.Broj_rati Then
                    wIznosVednaRata = wEdnaRata
                Else
                    wIznosVednaRata = wVkupnoKreditZaPlakanje - wKumulVednaRata
                End If
                wKumulVednaRata += wIznosVednaRata

                wRbr += 1
                wDatumSled = wDatumPoc.AddMonths(I - 1)
                ReDim Vnatre(3)
                Vnatre(0) = wRbr.ToString
                Vnatre(1) = wIznosVednaRata.ToString(bIznosFormat)
                Vnatre(2) = "0"
                Vnatre(3) = wDatumSled.ToShortDateString
                .DodajRedica(Vnatre)
            Next I

            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With

        PresmSumaRati()
    End Sub

    ''' <summary>
    ''' Reruns the calculation for its effect on MojKredit and the text boxes, discarding the two
    ''' outputs.
    ''' </summary>
    Private Sub PresmetkaPolinja()
        Dim wEdnaRata As Decimal = 0
        Dim wVkupnoKreditZaPlakanje As Decimal = 0

        PresmetkaPolinja(wEdnaRata, wVkupnoKreditZaPlakanje)
    End Sub

    ''' <summary>
    ''' Computes the interest and the amount the instalments must repay, writes the results into
    ''' MojKredit and its boxes, and returns the per-instalment amount and that total. Broj_rati - 1
    ''' is the number of instalment rows that cmdKreirajRati makes after the down payment row.
    ''' </summary>
    Private Sub PresmetkaPolinja(ByRef wEdnaRata As Decimal, ByRef wVkupnoKreditZaPlakanje As Decimal)
        wEdnaRata = 0
        wVkupnoKreditZaPlakanje = 0

        ' Zero principal, one or fewer instalments, or a down payment equal to the principal leave
        ' both outputs at zero and change nothing else, not even the total label; past these
        ' checks the divisor Broj_rati - 1 is at least 1.
        If MojKredit.VkupnaGlavnica = 0 Then Exit Sub

        If MojKredit.Broj_rati <= 1 Then Exit Sub

        If MojKredit.VkupnaGlavnica - MojKredit.PlatenoVednas = 0 Then Exit Sub

        ' Nacin_presm above zero selects the percentage down payment method; zero or less uses the
        ' flat method below, which keeps the typed down payment.
        If MojKredit.Nacin_presm > 0 Then
            PresmetkaPolinja_OdmaKamata(wEdnaRata, wVkupnoKreditZaPlakanje)
        Else
            ' Math.Round on a Decimal with 0 decimals rounds halves to the even whole number, so
            ' 10000.5 becomes 10000 and 10001.5 becomes 10002.
            Dim wVkupnoGlavnica As Decimal = Math.Round(MojKredit.VkupnaGlavnica - MojKredit.PlatenoVednas, 0)
            ' Flat monthly rate times the number of paying months, not compounded. Example:
            ' ProcQualerex 1.5 with Broj_rati 6 gives 5 * 1.5 = 7.5 %.
            Dim wVkupnoGlavno_Qualerex_Zem As Decimal = (MojKredit.Broj_rati - 1) * MojKredit.ProcQualerex

            Dim wVkupnoKamata As Decimal = Math.Round((wVkupnoGlavnica * wVkupnoGlavno_Qualerex_Zem) / 100, 0)

            wVkupnoKreditZaPlakanje = wVkupnoGlavnica + wVkupnoKamata

            ' Example: principal 12000, down payment 2000, 6 instalments, ProcQualerex 1.5. Financed
            ' 10000, interest round(10000 * 7.5 / 100) = 750, to pay 10750, one instalment
            ' round(10750 / 5) = 2150.
            wEdnaRata = Math.Round(wVkupnoKreditZaPlakanje / (MojKredit.Broj_rati - 1), 0)

            ' The computed interest replaces any typed interest, and the total rate is shown with
            ' up to two decimals.
            MojKredit.VkupnaKamata = wVkupnoKamata
            txtVkupnaKamata.Text = MojKredit.VkupnaKamata.ToString(bIznosFormat)
            MojKredit.VkupenProcQualerex = wVkupnoGlavno_Qualerex_Zem
            txtVkupenProcQualerex.Text = wVkupnoGlavno_Qualerex_Zem.ToString("0.##")
        End If

        ' Reached in both methods, but only past the early exits.
        PrikaziVkupenKredit()
    End Sub

    ''' <summary>
    ''' The down payment is Nacin_presm % of the principal plus the whole interest, and the
    ''' instalments repay only the remaining principal. This overwrites any down payment typed by
    ''' the user. Example: principal 12000, Nacin_presm 20, 6 instalments, ProcQualerex 1.5. Down part
    ''' 2400, remaining 9600, interest round(9600 * 7.5 / 100) = 720, PlatenoVednas 2400 + 720 =
    ''' 3120, instalments total 9600, one instalment 1920.
    ''' </summary>
    Private Sub PresmetkaPolinja_OdmaKamata(ByRef wEdnaRata As Decimal, ByRef wVkupnoKreditZaPlakanje As Decimal)
        Dim wPlatenoVedn As Decimal = Math.Round((MojKredit.VkupnaGlavnica * MojKredit.Nacin_presm) / 100, 0)
        Dim wVkupnoGlavnica As Decimal = Math.Round(MojKredit.VkupnaGlavnica - wPlatenoVedn, 0)
        Dim wVkupnoGlavno_Qualerex_Zem As Decimal = (MojKredit.Broj_rati - 1) * MojKredit.ProcQualerex
        Dim wVkupnoKamata As Decimal = Math.Round((wVkupnoGlavnica * wVkupnoGlavno_Qualerex_Zem) / 100, 0)
        Dim wVkupnoKredit As Decimal

        wVkupnoKredit = wPlatenoVedn + wVkupnoKamata

        ' Because the instalments exclude interest, the interest is carried by PlatenoVednas,
        ' which becomes the first row in cmdKreirajRati.
        wVkupnoKreditZaPlakanje = wVkupnoGlavnica
        wEdnaRata = Math.Round(wVkupnoKreditZaPlakanje / (MojKredit.Broj_rati - 1), 0)

        MojKredit.PlatenoVednas = wVkupnoKredit
        txtPlatenoVednas.Text = MojKredit.PlatenoVednas.ToString(bIznosFormat)
        MojKredit.VkupnaKamata = wVkupnoKamata
        txtVkupnaKamata.Text = MojKredit.VkupnaKamata.ToString(bIznosFormat)
        MojKredit.VkupenProcQualerex = wVkupnoGlavno_Qualerex_Zem
        txtVkupenProcQualerex.Text = wVkupnoGlavno_Qualerex_Zem.ToString("0.##")

    End Sub

    ''' <summary>
    ''' Adds the amount and paid columns over all BrojNaRedici rows and shows both sums and their
    ''' difference. Example: a 3120 row and five 1920 rows with 3120 paid give 12720, 3120 and a
    ''' balance of 9600.
    ''' </summary>
    Private Sub PresmSumaRati()
        Dim MaxRi As Integer = lstRati.BrojNaRedici
        Dim wIznos, wPlateno As Decimal

        Dim wSumaIznos As Decimal = 0
        Dim wSumaPlateno As Decimal = 0

        For I As Integer = 1 To MaxRi

            wIznos = Konv.TxtVoDec(lstRati.Pole("iznos", I))
            wPlateno = Konv.TxtVoDec(lstRati.Pole("plateno", I))

            wSumaIznos += wIznos
            wSumaPlateno += Konv.TxtVoDec(lstRati.Pole("plateno", I))

        Next
        lblSumRati.Text = wSumaIznos.ToString(bIznosFormat)
        lblSumPlateno.Text = wSumaPlateno.ToString(bIznosFormat)
        lblSumSaldo.Text = (wSumaIznos - wSumaPlateno).ToString(bIznosFormat)
    End Sub
    ''' <summary>
    ''' Records a payment on the instalment row whose editors currently hold values, only when
    ''' SostObj is DefiniranOdBaza and not in read-only mode. The proposed payment is the unpaid
    ''' remainder, passed through Izbor.Opcii, and the value it holds after a confirm is stored with
    ''' today's date; the paid cell becomes old paid plus that payment. Example: an instalment of
    ''' 1920 with 500 paid proposes 1420, and accepting it shows 1920 paid.
    ''' </summary>
    Private Sub CistaUplata()
        Dim wIznosRata, wUplataTekDat, wIznosUplata As Decimal
        Dim wRbr_Rata As Integer
        Dim wDatumRata As Date

        If MojKredit.SostObj <> SostDataObj.DefiniranOdBaza Then Exit Sub

        If bCistoReadOnly Then Exit Sub

        wIznosRata = Konv.TxtVoDec(txtIznosRata.Text)
        wDatumRata = txtDatumRata.DatumBox.Value
        wRbr_Rata = Konv.TxtVoInt(txtRbr_Transakc.Text)
        wUplataTekDat = Konv.TxtVoDec(txtPlatenoRata.Text)

        ' Rows whose sequence number parses to 0 or less cannot take a payment.
        If wRbr_Rata <= 0 Then
            MsgBox("Moze da se vnese uplata samo na RATA (uplatata za PLATENO VEDNA[ ke bide avtomatski vnesena")
            Exit Sub
        End If

        ' Comparing absolute values also covers negative amounts; a row whose paid value already
        ' reaches its amount is refused.
        If Math.Abs(wUplataTekDat) >= Math.Abs(wIznosRata) Then
            MsgBox("Ratata e veke platena")
            Exit Sub
        End If

        wIznosUplata = wIznosRata - wUplataTekDat
        If Izbor.Opcii("vnes-na-uplata", "platen-iznos", wIznosUplata) Then
            BazaKreditTrans.CistaUplataZaStavka(MojKredit, wIznosUplata, wDatumRata, wRbr_Rata, Today)

            txtPlatenoRata.Text = (wIznosUplata + wUplataTekDat).ToString(bIznosFormat)
            lstRati.Stavi("plateno", txtPlatenoRata.Text)
            PresmSumaRati()
        End If

    End Sub

    ''' <summary>
    ''' Fills the article grid from caller-supplied Stavr lines, looking each name up with
    ''' BazaArtikl.ImeDaj. Formats and the trailing empty row match NapolniArtikliKredit, and
    ''' Nothing gives a grid with just that row.
    ''' </summary>
    Private Sub NapolniStavkiOdnadvor(ByVal acStavki() As Stavr)

        Dim MaxInd, I As Integer
        Dim stavki() As String
        Dim strArtName As String

        If acStavki Is Nothing Then
            MaxInd = -1
        Else
            MaxInd = acStavki.Length - 1
        End If

        With lstKredit
            .PocniCrtanje()
            .BrisiLista()
            For I = 0 To MaxInd
                Dim inin As Integer = I
                strArtName = BazaArtikl.ImeDaj(acStavki(inin).STSifra_Art)
                ReDim stavki(4)
                stavki(0) = acStavki(inin).STSifra_Art
                stavki(1) = strArtName
                stavki(2) = Convert.ToString(acStavki(inin).STKolic)
                stavki(3) = acStavki(inin).STDokCena.ToString(bCenaFormat)
                stavki(4) = acStavki(inin).STPOsnPren.ToString("0.##")
                .DodajRedica(stavki)
            Next

            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()

            .PocniBezFokus()
        End With
    End Sub

    ''' <summary>
    ''' EditabilenGrid is set to the inverse of the flag.
    ''' </summary>
    Private Sub PostaviReadOnlyRati(ByVal wDaliReadOnly As Boolean)
        With lstRati
            .EditabilenGrid = Not (wDaliReadOnly)
        End With

    End Sub

    ''' <summary>
    ''' Stores the selected code from the combo box, not its shown name.
    ''' </summary>
    Private Sub lstKreditStatus_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKreditStatus.Validated
        MojKredit.Status_kredit = lstKreditStatus.SelektiranaSifra()
    End Sub


    Private Sub lstKreditTipOpomena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKreditTipOpomena.Validated
        MojKredit.Tip_posl_Opomena = lstKreditTipOpomena.SelektiranaSifra()
    End Sub

    ''' <summary>
    ''' Opens the card by OE code and credit number with no customer; PrikKartKor below passes only
    ''' the customer code, with number 0.
    ''' </summary>
    Private Sub PrikKartica()
        If Not DefiniranKredit() Then Exit Sub
        IzvEdnost.PreglKartKredit("G", MojKredit.Sifra_OE, "", MojKredit.Broj_kredit, Nothing, Nothing, True, "X")
    End Sub
    Private Sub PrikKartKor()
        If Not DefiniranKredit() Then Exit Sub
        IzvEdnost.PreglKartKredit("G", "", MojKredit.Sifra_kor, 0, Nothing, Nothing, True, "X")
    End Sub

    ''' <summary>
    ''' Disabled while CistoZatvoriKredit runs, which ends by closing this form.
    ''' </summary>
    Private Sub cmdZatvoriKredit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdZatvoriKredit.Click
        cmdZatvoriKredit.Enabled = False
        CistoZatvoriKredit()
        cmdZatvoriKredit.Enabled = True
    End Sub

    ''' <summary>
    ''' Works only in read-only mode with both key boxes filled. The balance and paid amounts are
    ''' parsed back from lblSumSaldo and lblSumPlateno, so they are as current as the last
    ''' PresmSumaRati run. The form closes after the dialog whatever the dialog's outcome.
    ''' </summary>
    Private Sub CistoZatvoriKredit()
        If Not bCistoReadOnly Then Exit Sub
        If txtSifOE.Text.Trim = "" Then Exit Sub
        If txtBroj_Kredit.Text.Trim = "" Then Exit Sub

        Dim frmNew As New ObrZatvKredit("a-zatv-kredit", txtSifOE.Text.Trim, txtBroj_Kredit.Text, Konv.ObjVoDec(lblSumSaldo.Text), Konv.ObjVoDec(lblSumPlateno.Text), MojKredit.Kurs, MojKredit.Status_kredit)

        frmNew.ShowDialog()

        Me.Close()
    End Sub

    ''' <summary>
    ''' Read-only mode always locks the form; otherwise a DefiniranOdBaza credit is locked when
    ''' DaliZatvorenDaj gives "D" for its status, the same test MojKredit_DodeliOdObj uses.
    ''' </summary>
    Protected Overrides Sub SpecVoMaskaDozvoli()
        If bCistoReadOnly Then
            GeneralnoReadOnly(Me, False, True)
        Else
            If Me.MojKredit.SostObj = SostDataObj.DefiniranOdBaza Then
                If BazaKreditStatus.DaliZatvorenDaj(MojKredit.Status_kredit) = "D" Then
                    GeneralnoReadOnly(Me, False, True)
                End If
            End If
        End If
    End Sub

End Class
