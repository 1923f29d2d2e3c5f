' Runs a Windows Forms entry mask for a BazaDevNar document, with a header of key, customer and
' date fields and an item grid (NasLstEd) whose rows are filled from stored procedures and
' totalled live. Header controls write their values into MojaDevNar in their Validated handlers.
' Grid rows reach the object only when DrugoProveriAkc calls ProveriStavki, which rebuilds
' MojaDevNar.MatDevNarStavki, while loading goes the other way through MojaDevNar_DodeliOdObj and
' DodeliMatStavki. Focus drives the layout: once txtSifOE has been validated, entering a grid
' field expands the item panel (NapredStavki), entering a header field collapses it (NazadStavki),
' and bGridAktiven records which state holds. The column order set in OtvoriLista must match the
' positional row arrays built in DodeliMatStavki.
Option Strict On
Option Explicit On 
Imports System.Data.SqlClient

Partial Public Class MaskDevNar
    Inherits MaskOpst

    ''' <summary>
    ''' Decimal places used when rounding: bZaokrSumaDok for the grid total in PrikSumi,
    ''' bZaokrSumaDokDen for that total multiplied by txtKurs and for DevIznos when txtSifVal equals
    ''' bSifraDenar, and bZaokrStavkaDok for each row amount in IznosRed.
    ''' </summary>
    Dim bZaokrSumaDok As Integer = 2
    Dim bZaokrSumaDokDen As Integer = 0
    Dim bZaokrStavkaDok As Integer = 6
    ''' <summary>
    ''' Format strings for ToString. PostaviNumParam fills bSumaFormat from
    ''' NumTextBox.NajdiFormat(2, 2). It passes the other three to PostaviFormat, and later calls
    ''' read them from there.
    ''' </summary>
    Dim bSumaFormat As String
    Dim bPCenaFormat As String
    Dim bKolicFormat As String
    Dim bPakuvFormat As String
    ''' <summary>
    ''' Width of the pakuv column when PakuvMaska is "D". The paleti column, when shown, gets 20
    ''' more, so 70.
    ''' </summary>
    Private KonfSirPakuv As Integer = 50
    Dim bTekFaktor As Decimal = 0
    Dim bTekTezina As Decimal = 0
    Dim bTekImaBroevi As Decimal = 0
    ''' <summary>
    ''' PostaviNumParam sets this to 12. IznosRed sends tax rates strictly above it into its first
    ''' tax total and rates up to and including it into the second.
    ''' </summary>
    Private bGranDanok As Integer                  'granica za vtor danok


    ''' <summary>
    ''' Used by OdiVoNovRed to check that a typed ozndekl value exists for the row's article.
    ''' </summary>
    Public MojaBazaDeklArt As BazaDeklArt

    ''' <summary>
    ''' CistoKom sets SegaCeniKomintTend only when this setting is "D", "V" or "2" and the customer
    ''' has entries. VidiTendCena then consults it when proposing prices.
    ''' </summary>
    Public CeniKomintTend As String = TekParam.ZemiStr("ceni_komint_dog")
    Public SegaCeniKomintTend As Boolean = False

    ''' <summary>
    ''' Comma-separated list of Sifra_Nar values. VidiTendCena matches Sifra_Nar exactly against the
    ''' split entries, so any space after a comma stays part of the following entry.
    ''' </summary>
    Public TendCeniTipd As String = TekParam.ZemiStr("tend_ceni_tipd").Trim
    Public acTendCeniTipd() As String = TendCeniTipd.Split(CChar(","))


    ''' <summary>
    ''' Settings read once per form instance at construction and compared against literal flags such
    ''' as "D" throughout the mask.
    ''' </summary>
    Dim PakuvMaska As String = TekParam.ZemiStr("pakuv_maska")
    Dim bSifraDenar As String = TekParam.ZemiStr("sifradenar")
    Dim bPredlDefNar As String = TekParam.ZemiStr("predl_def_nar")
    Dim PrikTezStavka As String = TekParam.ZemiStr("dok_prik_tez")
    Dim bPredlKojaCena As String = TekParam.ZemiStr("fixc_devizna")
    Dim bNormDevNar As String = TekParam.ZemiStr("norm_dev_nar")
    Dim bDefOe As String = TekParam.ZemiStr("nar_brz_oe")
    Dim bDefNar As String = TekParam.ZemiStr("nar_brz_dok")
    Dim MozeC0Izlez As String = TekParam.ZemiStr("moze_c0_izl")
    Dim bDaliPaleti As String = TekParam.ZemiStr("dali_paleti")
    Dim PakuvDec As String = TekParam.ZemiStr("pakuv_dec")
    Dim DaliVoIzjava As String = TekParam.ZemiStr("dalivoizjava")
    Dim bFakt_Stil As String = TekParam.ZemiStr("Fakt_Stil")



    Dim resMat As ResN = ResNasi.ResMatDaj()


    ''' <summary>
    ''' Three multi-line text boxes. The SlobTekstLok* methods switch each one between a small
    ''' docked size and an expanded overlay, and record the current state in the matching Rasiren
    ''' flags.
    ''' </summary>
    Public WithEvents SlobTekst As New OpstTextMultBox("D")
    Public WithEvents SlobTekstG As New OpstTextMultBox("G")
    Public WithEvents SlobTekstUsl As New OpstTextMultBox("U")

    Public SlobTekstRasiren As Boolean
    Public SlobTekstRasirenG As Boolean
    Public SlobTekstRasirenUsl As Boolean

    ''' <summary>
    ''' bGridAktiven is True while the item panel is expanded. bGledajStavki stays False until
    ''' txtSifOE has been validated, and until then the Enter handlers leave the panel where it is.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Public bGledajStavki As Boolean = False

    ''' <summary>
    ''' Shared by the TugaSifra and StrTextBox controls below to show validation errors next to the
    ''' field.
    ''' </summary>
    Private GreskaProv As New ErrorProvider

    Private lblSifOE As New Label
    Private lblImeOrg As New Label
    Private lblSifNar As New Label
    Private lblImeNar As New Label
    Private lblBrNar As New Label
    Private lblSifKup As New Label
    Private lblImeKup As New Label
    Private lblBrDevF As New Label
    Private lblSifKom As New Label
    Private lblImeKom As New Label
    Private lblDatDok As New Label
    Private lblRok As New Label
    Private lblDatDosp As New Label
    Private lblStorno As New Label
    Private lblOpis As New Label
    Private lblECD As New Label
    Private lblVozilo As New Label
    Private lblKoleti As New Label
    Private lblPaleti As New Label
    Private lblBruto As New Label
    Private lblNeto As New Label
    Private lblSifVal As New Label
    Private lblImeVal As New Label
    Private lblKurs As New Label
    Private lblIspratnica As New Label
    Private lblKojaSmetka As New Label
    Private lblSwift As New Label

    ''' <summary>
    ''' Each TugaSifra lookup is built with a table name, a field width and the label that receives
    ''' the description of the entered code.
    ''' </summary>
    Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv)
    Private WithEvents txtSifNar As New TugaSifra("TipNarac", 3, lblImeNar, GreskaProv)
    Private WithEvents txtBrDevF As New NumTextBox(True)
    Private WithEvents txtStorno As New StrTextBox(1, "DN", False, GreskaProv)
    Private lblDatum_dosp As New Label
    Private WithEvents txtDatum_dosp As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtSifKup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv)
    Private WithEvents txtRok As New NumTextBox(True)
    Private WithEvents txtDatDok As New DatumTextBox
    Private WithEvents txtDatDosp As New DatumTextBox
    Private WithEvents txtSifVal As New TugaSifra("KrsLista", 3, lblImeVal, GreskaProv)
    Private WithEvents txtKurs As New NumTextBox
    Private WithEvents txtOpis As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtECD As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtVozilo As New OpstTextBox
    Private WithEvents txtKoleti As New NumTextBox
    Private WithEvents txtPaleti As New NumTextBox
    Private WithEvents txtBruto As New NumTextBox
    Private WithEvents txtNeto As New NumTextBox
    Private lblSifPat As New Label
    Private lblImePat As New Label
    Private WithEvents txtSifraPat As New TugaSifra("Patnici", lblImePat, Nothing, True)
    Private lblParitet As New Label
    Private lblIzn_Prevoz As New Label
    Private lblUsl_Plakanje As New Label
    Private WithEvents txtParitet As New StrTextBox(30, "", True, GreskaProv)
    Private WithEvents txtIzn_Prevoz As New NumTextBox
    Private WithEvents txtUsl_Plakanje As New StrTextBox(30, "", True, GreskaProv)
    Private WithEvents txtIspratnica As New OpstTextBox
    Private lblKojaSmetkaOpis As New Label
    Public WithEvents txtKojaSmetka As New TugaSifra("BankSmetki", 1, lblKojaSmetkaOpis, True, GreskaProv, True)
    Public WithEvents txtSwift As New OpstTextBox

    Private lblSoDanok As New Label
    Public WithEvents chkSoDanok As New OpstCheckBox

    Private grboxOsn As New GroupBox
    Private txtImeArt As New OpstTextBox
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    Private WithEvents txtPakuv As New NumTextBox("+0")
    Private WithEvents txtKolic As New NumTextBox
    Private WithEvents txtEdM As New OpstTextBox
    Private WithEvents txtDevCena As New NumTextBox
    Private WithEvents txtUces As New NumTextBox
    Private WithEvents txtKolOdZal As New NumTextBox
    Private WithEvents txtSifTar As New OpstTextBox
    Private WithEvents txtPOsn As New NumTextBox
    Private WithEvents txtPloviTekSost As New OpstTextBox
    Private WithEvents txtPloviTekCena As New OpstTextBox
    Private WithEvents txtPloviImeMat As New OpstTextBox
    Private WithEvents txtPloviTez As New OpstTextBox
    Private WithEvents txtPaletiSta As New NumTextBox("+0")
    Private WithEvents txtOzn As New OpstTextBox
    Private WithEvents txtVoIzjava As New StrTextBox(1, "ND", False, Nothing)
    Private WithEvents txtEdmSto As New StrTextBox(1, "BN ", False, Nothing)

    Private grboxDodStavki As New GroupBox
    Private lblSifTar As New Label
    Private lblImeTar As New Label
    Private WithEvents txtDSifTar As New TugaSifra("Tarifi", 3, lblImeTar, Nothing)
    Private WithEvents lblDDvProc As New Label
    Private WithEvents lblDPOsn As New Label
    Private lblpDevVr As New Label
    Private lblDevVr As New Label
    Private lblpDenarVr As New Label
    Private lblDenarVr As New Label
    Private lblpTekSost As New Label
    Private lblTekSost As New Label
    Private lblpTekCena As New Label
    Private lblTekCena As New Label
    Private lblpTezEd As New Label
    Private lblTezEd As New Label
    Private lblpTezVkupno As New Label
    Private lblTezVkupno As New Label
    Private lblTenderska As New Label

    ''' <summary>
    ''' Working buffer of rows. DodeliMatStavki fills it from the object when loading, and
    ''' ProveriStavki rebuilds it from the grid before handing it back to MojaDevNar.
    ''' </summary>
    Private MatStavki() As DevFraStavki

    Private pnlStavki As New Panel
    ''' <summary>
    ''' Extra width added to the item panel by optional grid columns. NacrtajEkran accumulates it,
    ''' and NazadStavki and NapredStavki add it to the base width of 890.
    ''' </summary>
    Private pnlStavkiPlusSir As Integer = 0

    Private WithEvents cmdPrevzNar As New System.Windows.Forms.Button

    ''' <summary>
    ''' Key values and order id passed in by the seven-argument constructor. The timer copies the
    ''' keys into the header, and bOdnadvorNarId decides what confirm and cancel do with the
    ''' document.
    ''' </summary>
    Dim bOdnadvorSifOe, bOdnadvorSifDok, bOdnadvorBrDok As String
    Dim bPovikanOdForm As Form
    Dim bOdnadvorNarId As Integer = 0

    Dim DevNarDefJazik As String = TekParam.ZemiStr("f3_devnar_defjazik")
    Dim DevNarVrednTipNar As String = TekParam.ZemiStr("f3_devnar_vredn_tipnar")

    Private lblDat_Ocek_Dali As New Label
    Private WithEvents chkDat_Ocek_Dali As New OpstCheckBox
    Private lblDat_Ocek As New Label
    Private WithEvents txtDat_Ocek As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    ''' <summary>
    ''' NarDaliDatOcek and PovRabatiVoGrid come from the Konfig table in InicParamOdKonfig.
    ''' bSeLoadira is raised while DodeliOdObj sets the date check box, so its CheckedChanged
    ''' handler does not overwrite the stored date with today.
    ''' </summary>
    Dim NarDaliDatOcek As String = ""
    Dim bSeLoadira As Boolean = False

    Private WithEvents txtRabat2 As New NumTextBox(True)

    Dim PovRabatiVoGrid As String = ""
    ''' <summary>
    ''' rabati3 holds OrgEd.Rabati3 for the current org unit. Together with PovRabatiVoGrid = "2", a
    ''' value of "3" switches the grid to two discount columns that are combined multiplicatively.
    ''' </summary>
    Dim rabati3 As String = ""
    Dim OrgEd As New BazaOrgEd

    Private lblImeBoja As New OpstTextBox
    Private lblImeVel As New OpstTextBox

    Private WithEvents txtSifBoja As New TugaSifra("Boja", 4, lblImeBoja, Nothing)
    Private WithEvents txtSifVel As New TugaSifra("Velicina", 4, lblImeVel, Nothing)

    Private WithEvents lstStavki As NasLstEd
    Private WithEvents bTimer As System.Windows.Forms.Timer
    Public WithEvents MojaDevNar As BazaDevNar

    ''' <summary>
    ''' Opens the mask for a specific document on behalf of another form. Keys typed from code would
    ''' be lost before the form is shown, so they are applied later by bTimer.
    ''' </summary>
    Sub New(ByVal LokObj As BazaDevNar, ByVal AktMoznost As String, _
            ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrDok As String, ByVal wPovikanOdForm As Form, ByVal NarID_Poteklo As Integer)
        Me.New(LokObj, AktMoznost)
        bOdnadvorSifOe = wSifOe
        bOdnadvorSifDok = wSifDok
        bOdnadvorBrDok = wBrDok
        bOdnadvorNarId = NarID_Poteklo
        bPovikanOdForm = wPovikanOdForm
        ' A 300 ms one-shot timer gives the form time to appear and take focus before the key
        ' fields are filled.
        bTimer = New System.Windows.Forms.Timer
        bTimer.Interval = 300
        bTimer.Enabled = True
        InicParamOdKonfig()
    End Sub
    ''' <summary>
    ''' Disables itself first so it fires only once, then fills the three key fields. Exceptions are
    ''' swallowed so a failed fill leaves the form open and empty.
    ''' </summary>
    Private Sub bTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        bTimer.Enabled = False
        Try
            txtSifOE.Text = bOdnadvorSifOe
            txtSifNar.Text = bOdnadvorSifDok
            txtBrDevF.Text = bOdnadvorBrDok
            ' Three Enter keystrokes are queued so focus passes over the org unit, type and number
            ' fields as if the user had typed them, which runs their Validated handlers and loads
            ' the document.
            System.Windows.Forms.SendKeys.Send(Chr(13) + Chr(13) + Chr(13))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only acts when the mask was opened with an outside order id. If the saved document has at
    ''' least one item, UnvNarForm.DopolnaNarSoPodnar links it to that order. A document with no
    ''' items, or with a Nothing array, is deleted instead.
    ''' </summary>
    Protected Overrides Sub PrasanjaPoPotvrdi()
        If bOdnadvorNarId > 0 Then
            Dim RealizNema As Boolean = False
            If MojaDevNar.MatDevNarStavki IsNot Nothing Then
                ' UBound of an empty array is -1, so ">= 0" means at least one item.
                If UBound(MojaDevNar.MatDevNarStavki) >= 0 Then
                    UnvNarForm.DopolnaNarSoPodnar(bOdnadvorNarId, MojaDevNar.DevNarID)
                    Exit Sub
                Else
                    RealizNema = True
                End If
            Else
                RealizNema = True
            End If
            If RealizNema Then
                MojaDevNar.Brisi(New Greski())
            End If
        End If
    End Sub
    ''' <summary>
    ''' Cancel counterpart of PrasanjaPoPotvrdi. For an outside order id, a document with no items
    ''' is deleted. It never links, and it always allows the cancel by returning True.
    ''' </summary>
    Protected Overrides Function DrugoProveriPonisti() As Boolean
        If bOdnadvorNarId > 0 Then
            Dim RealizNema As Boolean = False
            If MojaDevNar.MatDevNarStavki IsNot Nothing Then
                If UBound(MojaDevNar.MatDevNarStavki) < 0 Then
                    RealizNema = True
                End If
            Else
                RealizNema = True
            End If
            If RealizNema Then
                MojaDevNar.Brisi(New Greski())
            End If
        End If
        Return True
    End Function
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function
    ''' <summary>
    ''' Preview navigation is offered only while the item panel is collapsed.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False Else Return True
    End Function

    ''' <summary>
    ''' Base constructor. It draws the controls through InitializeComponent, loads the Konfig
    ''' settings, then binds MojaDevNar and creates the BazaDeklArt used for ozndekl checks.
    ''' </summary>
    Sub New(ByVal LokObj As BazaDevNar, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)
        InitializeComponent()
        InicParamOdKonfig()
        MojaDevNar = LokObj
        MojaBazaDeklArt = New BazaDeklArt
    End Sub

    ''' <summary>
    ''' Reads NarDaliDatOcek and PovRabatiVoGrid from the first row of Konfig. On any exception it
    ''' closes the reader if ExecuteReader succeeded, shows the message and returns False. Both
    ''' fields then keep their "" initial values, which hides the expected-date controls and the
    ''' second discount column.
    ''' </summary>
    Private Function InicParamOdKonfig() As Boolean
        Dim DataRdr As SqlDataReader
        Dim selCmd As New SqlCommand
        Dim Otvoren As Boolean = False
        Try
            With selCmd
                .Connection = modPrv.cn
                .CommandType = CommandType.Text
                .CommandText = "SELECT * FROM Konfig"
                DataRdr = .ExecuteReader()
                Otvoren = True
            End With
            With DataRdr
                ' Only the first row is read, so Konfig is treated as a single-row table.
                .Read()
                NarDaliDatOcek = TekParam.ZemiStrOdReader("NarDaliDatOcek", DataRdr)
                PovRabatiVoGrid = TekParam.ZemiStrOdReader("PovRabatiVoGrid", DataRdr)
                .Close()
            End With
        Catch ex As Exception
            If Otvoren Then
                DataRdr.Close()
            End If
            MsgBox(ex.Message)
            Return False
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Sizes the form and then lays out the header. Optional features widen both the form and the
    ''' item panel. With DaliDeklArt "D", PovRabatiVoGrid "2" and DaliPelveLin "D" all set,
    ''' pnlStavkiPlusSir becomes 150 + 125 + 200 = 475, so the panel is 1365 wide and the form grows
    ''' by 160 + 150 + 65 + 210 = 585.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim wTooltip As New ToolTip
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-devkalk", 550, TekProm.fontTekNum, 9, 750)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        Me.Width += 160
        Me.Height += 70
        If TekParam.DaliDeklArt = "D" Then
            Me.Width += 150
            pnlStavkiPlusSir = 150
        End If
        If PovRabatiVoGrid = "2" Then
            Me.Width += 65
            pnlStavkiPlusSir += 125
        End If
        If TekParam.DaliPelveLin = "D" Then
            Me.Width += 210
            pnlStavkiPlusSir += 200
        End If

        NovGroup(grboxOsn)
        DodPoleOpis("m-SifOE", 3, lblSifOE, txtSifOE, lblImeOrg, 30)
        DodPoleOpis("m-SifNar", 3, lblSifNar, txtSifNar, lblImeNar, 30)
        DodPole("p-br_naracka", 6, lblBrDevF, txtBrDevF)
        DodPoleDesno("p-dat_naracka", 8, lblDatDok, txtDatDok)
        NadoluTekMe(0.1F)
        DodPoleOpis("mp-Sifra_kup", 6, lblSifKup, txtSifKup, lblImeKup, 12)
        ' The customer name label is made taller and moved up 10 pixels so longer names can wrap
        ' over two lines beside the code.
        lblImeKup.Height += 20
        lblImeKup.Location = New Point(lblImeKup.Location.X, lblImeKup.Location.Y - 10)
        lblImeKup.TextAlign = ContentAlignment.MiddleLeft
        DodPoleDesnoOpis("m-komercskr", 3, lblSifPat, txtSifraPat, lblImePat, 15)
        ' bNormDevNar "D" gives a short header with only the opis field. Any other value shows
        ' instead the block from vozilo through swift, the optional expected-date pair and the
        ' account selector, which also moves the collapsed item panel lower in NazadStavki.
        If bNormDevNar = "D" Then
            DodPole("m-opis", 30, lblOpis, txtOpis)
        End If
        DodPoleOpis("m-val", 3, lblSifVal, txtSifVal, lblImeVal, 5)
        DodPoleDesno("m-kurs", 6, lblKurs, txtKurs)
        DodPole("mp-Rok", 4, lblRok, txtRok)
        DodPoleDesno("mp-Datum_dosp", 8, lblDatum_dosp, txtDatum_dosp)
        If bNormDevNar <> "D" Then
            DodPole("mp-vozilo", 13, lblVozilo, txtVozilo)
            DodPoleDesno("m-opis", 11, lblIspratnica, txtIspratnica)
            DodPole("m-paritet", 18, lblParitet, txtParitet)
            DodPoleDesno("m-ecd", 11, lblECD, txtECD)
            DodPole("m-usl_plak", 18, lblUsl_Plakanje, txtUsl_Plakanje)
            DodPoleDesno("m-prevoz1", 8, lblIzn_Prevoz, txtIzn_Prevoz)
            DodPole(AltIm.NajdiOpcImeMaska("mp-koleti"), 8, lblKoleti, txtKoleti)
            DodPoleDesno("mp-paleti", 8, lblPaleti, txtPaleti)

            DodPole("mp-bruto", 7, lblBruto, txtBruto)
            DodPoleDesno("mp-neto", 6, lblNeto, txtNeto)
            NadoluTekMe(0.1F)
            DodPole("m-swift", 10, lblSwift, txtSwift)
            ' txtDat_Ocek is placed next to its check box with no label of its own and brought to
            ' front so the check-box label does not cover it.
            If NarDaliDatOcek = "D" Then
                DodPoleDesno("ocek-prist", 4, lblDat_Ocek_Dali, chkDat_Ocek_Dali)
                lblDat_Ocek_Dali.Width += 10
                chkDat_Ocek_Dali.Left += 2
                DodPoleDesnoBezLbl(9, txtDat_Ocek, lblDat_Ocek_Dali, 42)
                txtDat_Ocek.BringToFront()
            End If

            If TekParam.PovekeSmetki = "D" OrElse TekParam.PovekeSmetki = "K" Then
                DodPoleDesnoOpis("m-kojasmetka", 2, lblKojaSmetka, txtKojaSmetka, lblKojaSmetkaOpis, 10)
                lblKojaSmetkaOpis.AutoSize = False
                lblKojaSmetkaOpis.Width = 100
            End If
        End If
        ' Fixed-position button that calls PrevzOdNar. TabStop is off so keyboard navigation
        ' through the header skips it.
        With cmdPrevzNar
            .Location = New Point(650, 180)
            .Size = New Size(120, 35)
            .Text = resTek.GetStrRob("cmd_oddevnar")
            .TabStop = False
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        Me.Controls.Add(cmdPrevzNar)
        DodPole("mp-presm-danok", 2, lblSoDanok, chkSoDanok)

        ZavrsiGroup(600)
        ' The free-text boxes start collapsed and are added directly to the form rather than to
        ' the header group, so they can be expanded over it.
        SlobTekstLokG(False)
        SlobTekstLok(False)
        Me.Controls.Add(SlobTekstG)
        Me.Controls.Add(SlobTekst)
        SlobTekstLokUsl(False)
        Me.Controls.Add(SlobTekstUsl)
        ' DelOdKluc marks the three key fields that identify the document.
        txtSifOE.DelOdKluc = True
        txtSifNar.DelOdKluc = True
        txtBrDevF.DelOdKluc = True
        lblImeNar.AutoSize = False
        ' NazadStavki sizes pnlStavki before OtvoriLista fills it, and PostaviNumParam must run
        ' before the first ToString that uses the format fields.
        NazadStavki()
        OtvoriLista(pnlStavki)
        Me.Controls.Add(pnlStavki)
        PostaviNumParam()
        PostaviLatFontovi()
        txtDatDok.ForsEnabled = True
        EscapeZatvoriForma = False
    End Sub

    ''' <summary>
    ''' Builds the item grid. Each DodajKolona binds a grid column to an editor control, with a
    ''' width, a read-only flag and an optional exit callback. Width 0 with read-only hides a column
    ''' that still stores a value per row, which is how ptar, posn, zaliha, tekcena, imemat and
    ''' tezina travel with each row.
    ''' </summary>
    Private Sub OtvoriLista(ByVal VoPanel As Panel)
        Const clVisFontov As Integer = 12
        Dim fontLista As Drawing.Font
        Dim fontListaEd As Drawing.Font
        Dim fontListaNum As Drawing.Font
        fontLista = New Font(TekProm.fontTek, clVisFontov)
        fontListaEd = New Font(TekProm.fontTek, clVisFontov)
        fontListaNum = New Font(TekProm.fontTekNum, clVisFontov)

        txtSifArt.VoForma = Me
        txtSifArt.Font = fontListaNum
        txtImeArt.Font = fontListaEd
        txtEdM.Font = fontListaEd
        txtKolic.Font = fontListaNum
        txtDevCena.Font = fontListaNum
        txtUces.Font = fontListaNum
        txtRabat2.Font = fontListaNum
        txtPakuv.Font = fontListaNum
        txtKolOdZal.Font = fontListaNum
        txtPaletiSta.Font = fontListaNum
        txtOzn.Font = fontListaEd
        txtVoIzjava.Font = fontListaEd
        txtEdmSto.Font = fontListaEd
        txtSifBoja.Font = fontListaNum
        lblImeBoja.Font = fontListaEd
        txtSifVel.Font = fontListaNum
        lblImeVel.Font = New Font(TekProm.fontTekNum, 8)
        If TekParam.P_KirLatImeArt = "L" Then txtImeArt.Font = New Font(TekProm.fontTekNum, txtImeArt.Font.Size)
        lstStavki = New NasLstEd(resTek.GetStrRob("meni-art"), 17, 5, 820, 190, Nothing, True, fontLista, fontListaEd)
        lstStavki.MozeBrisenjeRed = True
        With lstStavki
            .PocniCrtanje()
            .SpecFontKoloni = True
            ' Column order is a contract: DodeliMatStavki passes each row as a positional string
            ' array in exactly this order, so inserting, removing or reordering a column here must
            ' be mirrored there.
            .DodajKolona("sifart", resMat.GetStrRob("mt-sifra_art"), txtSifArt, 70, False, AddressOf txtSifArt_Izlez)
            .DodajKolona("imeart", resMat.GetStrRob("mt-imeart"), txtImeArt, 350, True, Nothing)
            .DodajKolona("edm", resMat.GetStrRob("mt-edmera"), txtEdM, 62, True, Nothing)
            Dim DaliPelveLin As Boolean = False
            If TekParam.DaliPelveLin = "D" Then DaliPelveLin = True
            ' Color and size columns are shown only under DaliPelveLin. That mode also skips the
            ' duplicate-article check in txtSifArt_Izlez, so the same article can appear in
            ' several rows.
            .DodajKolona("boja", resMat.GetStrRob("boja"), txtSifBoja, Konv.ObjVoInt(IIf(DaliPelveLin, 55, 0)), Not DaliPelveLin, Nothing)
            .DodajKolona("imeboja", resMat.GetStrRob("m-ime"), lblImeBoja, Konv.ObjVoInt(IIf(DaliPelveLin, 75, 0)), True, Nothing)
            .DodajKolona("vel", resMat.GetStrRob("m-velicina"), txtSifVel, Konv.ObjVoInt(IIf(DaliPelveLin, 55, 0)), Not DaliPelveLin, Nothing)
            .DodajKolona("imevel", resMat.GetStrRob("m-ime"), lblImeVel, Konv.ObjVoInt(IIf(DaliPelveLin, 35, 0)), True, Nothing)
            Dim wSirPakuv As Integer
            Dim wZakPakuv As Boolean
            If bDaliPaleti = "D" Then
                wSirPakuv = KonfSirPakuv + 20
                wZakPakuv = False
            Else
                wSirPakuv = 0
                wZakPakuv = True
            End If
            .DodajKolona("paleti", resMat.GetStrRob("mt-paleti"), txtPaletiSta, wSirPakuv, wZakPakuv, AddressOf txtPaletiSta_Izlez)
            ' When hidden, the pakuv column gets width 1 rather than 0, while still being
            ' read-only.
            If PakuvMaska = "D" Then
                wSirPakuv = KonfSirPakuv
                wZakPakuv = False
            Else
                wSirPakuv = 1
                wZakPakuv = True
            End If
            .DodajKolona("pakuv", resMat.GetStrRob("mt-pakuv"), txtPakuv, wSirPakuv, wZakPakuv, AddressOf txtPakuv_Izlez)
            .DodajKolona("kolic", resMat.GetStrRob("mt-kolic"), txtKolic, 90, False, Nothing)
            .DodajKolona("devcena", resMat.GetStrRob("mt-devcena"), txtDevCena, 90, False, Nothing)
            .DodajKolona("uces", resMat.GetStrRob("mt-rabat"), txtUces, 50, False, Nothing)
            ' Second discount column, created hidden. txtSifOE_Validated widens it to 55 and makes
            ' it editable when PovRabatiVoGrid is "2" and rabati3 is "3".
            .DodajKolona("ucesdod", resMat.GetStrRob("mt-rabat") + " 2", txtRabat2, 0, True, Nothing)
            .DodajKolona("ptar", "", txtSifTar, 0, True, Nothing)
            .DodajKolona("posn", "", txtPOsn, 0, True, Nothing)
            .DodajKolona("zaliha", "", txtPloviTekSost, 0, True, Nothing)
            .DodajKolona("tekcena", "", txtPloviTekCena, 0, True, Nothing)
            .DodajKolona("imemat", "", txtPloviImeMat, 0, True, Nothing)
            .DodajKolona("tezina", "", txtPloviTez, 0, True, Nothing)
            ' Created hidden. NapredStavki shows it at width 100 only when MojaDevNar.Dali_OdZal
            ' is "D".
            .DodajKolona("kolicodzal", resMat.GetStrRob("kol-od-zal"), txtKolOdZal, 0, False, Nothing)

            Dim ZakOzndd As Boolean = True
            Dim SirOzndd As Integer = 0
            If TekParam.DaliDeklArt = "D" Then
                ZakOzndd = False
                SirOzndd = 60
            End If
            .DodajKolona("ozndekl", "Ozn", txtOzn, SirOzndd, ZakOzndd, AddressOf txtOzn_Izlez)

            ZakOzndd = True
            SirOzndd = 0
            ' The dalivoizjava and edmsto columns are both controlled by the same DaliVoIzjava
            ' setting.
            If DaliVoIzjava.Trim = "D" Then
                ZakOzndd = False
                SirOzndd = 20
            End If
            .DodajKolona("dalivoizjava", "IZ", txtVoIzjava, SirOzndd, ZakOzndd, Nothing)

            ZakOzndd = True
            SirOzndd = 0
            If DaliVoIzjava.Trim = "D" Then
                ZakOzndd = False
                SirOzndd = 20
            End If
            .DodajKolona("edmsto", "BN ", txtEdmSto, SirOzndd, ZakOzndd, Nothing)

            ' One empty row is added for input. OdiVoNovRed is registered as the row callback, and
            ' its Boolean result reports whether the row's checks passed.
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleriGlavni()
            .Pocni()
        End With

        ' The editor controls are added to the same panel as the grid so they can be positioned
        ' over the grid cells they edit.
        VoPanel.Controls.AddRange(New Control() {lstStavki, txtSifArt, txtImeArt, txtEdM, txtSifBoja, lblImeBoja, _
                                                 txtSifVel, lblImeVel, txtPaletiSta, txtPakuv, _
        txtKolic, txtDevCena, txtUces, txtRabat2, _
        txtSifTar, txtPOsn, txtKolOdZal, txtOzn, txtVoIzjava, txtEdmSto})
        NacrtajDodStavki(VoPanel)
    End Sub
    ''' <summary>
    ''' Gives the free-text header fields the same font as txtSifOE.
    ''' </summary>
    Private Sub PostaviLatFontovi()
        Dim FontLat As Font = txtSifOE.Font
        txtSwift.Font = FontLat
        txtVozilo.Font = FontLat
        txtECD.Font = FontLat
        txtIspratnica.Font = FontLat
        txtOpis.Font = FontLat
        txtParitet.Font = FontLat
        txtUsl_Plakanje.Font = FontLat
        lblImeKup.Font = FontLat
    End Sub

    ''' <summary>
    ''' wTxt is a throwaway box used only to obtain bPCenaFormat (2 to 5 decimals). Packages get 0
    ''' to 1 decimals, and quantities get up to TekParam.KDec.
    ''' </summary>
    Private Sub PostaviNumParam()
        Dim wTxt As New NumTextBox
        wTxt.PostaviFormat(2, 5, 100000, bPCenaFormat)
        txtPakuv.PostaviFormat(0, 1, 9999999, bPakuvFormat)
        txtKolic.PostaviFormat(0, TekParam.KDec, 99999999, bKolicFormat)
        bSumaFormat = NumTextBox.NajdiFormat(2, 2)
        bGranDanok = 12
    End Sub


    ''' <summary>
    ''' Builds the group below the grid that shows the current row's tariff, tax rate, stock,
    ''' reference price and the document totals. Its top is tied to lstStavki.Top so it follows the
    ''' grid.
    ''' </summary>
    Private Sub NacrtajDodStavki(ByVal VoPanel As Panel)
        Dim fontLista As Font
        Dim fontListaNum As Font
        fontLista = New Font(TekProm.fontTek, 10)
        fontListaNum = New Font(TekProm.fontTekNum, 9)
        With grboxDodStavki
            .Location = New Point(17, lstStavki.Top + 205)
            .Size = New Size(600, 65)
        End With
        lblSifTar.Text = resTek.GetStrRob("tarifa")
        lblSifTar.Location = New Point(6, 13)
        lblSifTar.AutoSize = True
        lblSifTar.Font = fontListaNum
        txtDSifTar.Location = New Point(54, 12)
        txtDSifTar.Size = New Size(30, 18)

        lblTenderska.Location = New Point(110, 12)
        lblTenderska.Font = fontListaNum
        lblTenderska.AutoSize = True

        lblDDvProc.Text = resTek.GetStrRob("m-ProcOsn")
        lblDDvProc.Location = New Point(160, 13)
        lblDDvProc.Size = New Size(55, 18)
        lblDDvProc.Font = fontListaNum
        lblDPOsn.Location = New Point(220, 13)
        lblDPOsn.Size = New Size(30, 17)
        lblDPOsn.BorderStyle = BorderStyle.FixedSingle
        lblDPOsn.Font = fontListaNum

        lblpTekSost.Text = resMat.GetStrRob("md-teksost")
        lblpTekSost.Location = New Point(297, 13)
        lblpTekSost.AutoSize = True
        lblpTekSost.Font = fontListaNum
        lblTekSost.Location = New Point(350, 12)
        lblTekSost.Size = New Size(80, 17)
        lblTekSost.BorderStyle = BorderStyle.FixedSingle
        lblTekSost.Font = fontListaNum
        lblTekSost.BackColor = Color.GreenYellow

        lblpTekCena.Text = resMat.GetStrRob("md-tekcena")
        lblpTekCena.Location = New Point(455, 13)
        lblpTekCena.AutoSize = True
        lblpTekCena.Font = fontListaNum
        lblTekCena.Location = New Point(504, 12)
        lblTekCena.Size = New Size(70, 18)
        lblTekCena.BorderStyle = BorderStyle.FixedSingle
        lblTekCena.Font = fontListaNum

        lblpDevVr.Text = resMat.GetStrRob("md-deviz-vr")
        lblpDevVr.Location = New Point(278, 41)
        lblpDevVr.AutoSize = True
        lblpDevVr.Font = fontListaNum
        lblDevVr.Location = New Point(350, 38)
        lblDevVr.Size = New Size(90, 18)
        lblDevVr.BorderStyle = BorderStyle.FixedSingle
        lblDevVr.Font = fontListaNum
        lblDevVr.BackColor = Color.Yellow

        lblpDenarVr.Text = resMat.GetStrRob("md-denar-vr")
        lblpDenarVr.Location = New Point(455, 39)
        lblpDenarVr.AutoSize = True
        lblpDenarVr.Font = fontListaNum
        lblDenarVr.Location = New Point(504, 38)
        lblDenarVr.Size = New Size(90, 18)
        lblDenarVr.BorderStyle = BorderStyle.FixedSingle
        lblDenarVr.Font = fontListaNum
        ' Weight fields for the current row and the whole document are created only when
        ' PrikTezStavka is "D". PrikTezStavkaEdna and PrikSumi write to them only under the same
        ' flag.
        If PrikTezStavka = "D" Then
            lblpTezEd.Text = resMat.GetStrRob("tez-ed")
            lblpTezEd.Location = New Point(4, 39)
            lblpTezEd.Font = fontListaNum
            lblpTezEd.AutoSize = True
            lblTezEd.Location = New Point(54, 38)
            lblTezEd.Size = New Size(60, 17)
            lblTezEd.BorderStyle = BorderStyle.FixedSingle
            lblTezEd.BackColor = Color.LightPink
            lblpTezVkupno.Text = resMat.GetStrRob("vk-tez")
            lblpTezVkupno.Location = New Point(117, 38)
            lblpTezVkupno.Font = fontListaNum
            lblpTezVkupno.AutoSize = True
            lblTezVkupno.Location = New Point(187, 39)
            lblTezVkupno.Size = New Size(87, 17)
            lblTezVkupno.BorderStyle = BorderStyle.FixedSingle
            lblTezVkupno.BackColor = Color.LightPink
            grboxDodStavki.Controls.AddRange(New Control() _
                           {lblpTezEd, lblTezEd, lblpTezVkupno, lblTezVkupno})
        End If

        grboxDodStavki.Controls.AddRange(New Control() _
                            {lblSifTar, txtDSifTar, lblDDvProc, _
                             lblTenderska, lblDPOsn, lblpDevVr, lblDevVr, _
                             lblpDenarVr, lblDenarVr, lblpTekSost, _
                             lblTekSost, lblpTekCena, lblTekCena})

        VoPanel.Controls.AddRange(New Control() {grboxDodStavki})
    End Sub

    ''' <summary>
    ''' Copies the current row's hidden column values into the summary controls and the row note
    ''' box, so they show the row under the cursor.
    ''' </summary>
    Private Sub PrikDodPolinja()
        With lstStavki
            txtDSifTar.Text = .Pole("ptar")
            lblDPOsn.Text = .Pole("posn")
            lblTekSost.Text = .Pole("zaliha")
            lblTekCena.Text = .Pole("tekcena")
            SlobTekstUsl.Text = lstStavki.Pole("imemat")
        End With
    End Sub

    ''' <summary>
    ''' Header fields get Pole_Enter, which collapses the grid, and grid editors get Pole_Enter1,
    ''' which expands it. The grid editors also get Pole_KeyDown, so Escape leaves the grid.
    ''' </summary>
    Private Sub DodajHandleriGlavni()
        AddHandler txtSifOE.Enter, AddressOf Pole_Enter
        AddHandler txtBrDevF.Enter, AddressOf Pole_Enter
        AddHandler txtSifNar.Enter, AddressOf Pole_Enter
        AddHandler txtStorno.Enter, AddressOf Pole_Enter
        AddHandler txtECD.Enter, AddressOf Pole_Enter
        AddHandler txtOpis.Enter, AddressOf Pole_Enter
        AddHandler txtRok.Enter, AddressOf Pole_Enter
        AddHandler txtDatDosp.Enter, AddressOf Pole_Enter
        AddHandler txtVozilo.Enter, AddressOf Pole_Enter
        AddHandler txtIspratnica.Enter, AddressOf Pole_Enter
        AddHandler txtSwift.Enter, AddressOf Pole_Enter
        AddHandler txtKojaSmetka.Enter, AddressOf Pole_Enter
        AddHandler txtKoleti.Enter, AddressOf Pole_Enter
        AddHandler txtPaleti.Enter, AddressOf Pole_Enter
        AddHandler txtBruto.Enter, AddressOf Pole_Enter
        AddHandler txtNeto.Enter, AddressOf Pole_Enter
        AddHandler txtSifKup.Enter, AddressOf Pole_Enter
        AddHandler txtKurs.Enter, AddressOf Pole_Enter
        AddHandler txtDatDok.Enter, AddressOf Pole_Enter
        AddHandler txtSifArt.Enter, AddressOf Pole_Enter1
        AddHandler txtKolic.Enter, AddressOf Pole_Enter1
        AddHandler txtDevCena.Enter, AddressOf Pole_Enter1
        AddHandler txtUces.Enter, AddressOf Pole_Enter1
        AddHandler txtRabat2.Enter, AddressOf Pole_Enter1
        AddHandler txtPakuv.Enter, AddressOf Pole_Enter1
        AddHandler txtDSifTar.Enter, AddressOf Pole_Enter1
        AddHandler txtKolOdZal.Enter, AddressOf Pole_Enter1
        AddHandler txtPaletiSta.Enter, AddressOf Pole_Enter1
        AddHandler txtOzn.Enter, AddressOf Pole_Enter1
        AddHandler txtSifArt.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtKolic.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtDevCena.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtUces.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPakuv.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtDSifTar.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtKolOdZal.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtOzn.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtVoIzjava.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtEdmSto.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtSifBoja.Enter, AddressOf Pole_Enter1
        AddHandler txtSifVel.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        ProbajNazadStavki()
    End Sub

    ''' <summary>
    ''' Row-leave check. Returning False reports the row as invalid. The note text and the weight,
    ''' rounded to 3 decimals, are stored into the row before any check, so they are kept even if a
    ''' check fails.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        lstStavki.Stavi("imemat", OdRed, SlobTekstUsl.Text)
        lstStavki.Stavi("tezina", OdRed, Math.Round(bTekTezina, 3).ToString)
        Dim Kolic As Decimal
        Dim SifArt As String = txtSifArt.Text.Trim
        Dim Cena As Decimal
        ' Only for documents whose VlIzl is "I", and only while MozeC0Izlez is "N" or "Z". A
        ' negative price, or any price of 0 or less under "Z", is refused outright. A zero price
        ' under "N" needs a confirmation that defaults to No.
        If MozeC0Izlez = "N" OrElse MozeC0Izlez = "Z" Then
            If MojaDevNar.VlIzl = "I" Then
                Cena = Konv.TxtVoDec(txtDevCena.Text)
                If Cena <= 0 AndAlso txtSifArt.Text.Trim <> "" Then
                    If Cena < 0 OrElse MozeC0Izlez = "Z" Then
                        Msg.Kazi("nema-cena")
                        Return False
                    End If
                    If Not Msg.Norrelor("nema-cena", DaNe.Ne, True) Then
                        Return False
                    End If
                End If
            End If
        End If
        ' A row with an article code must have a quantity above zero. A row with a blank code
        ' passes, so the trailing empty row never blocks.
        Kolic = Konv.TxtVoDec(txtKolic.Text)
        If Kolic <= 0 AndAlso SifArt <> "" Then
            Msg.Kazi("nema-kolic")
            Return False
        End If
        Dim DaliNajden As Boolean
        ' Under DaliDeklArt, ozndekl is uppercased. A non-blank value must exist in BazaDeklArt
        ' for this article, and for VlIzl "I" a row with an article may not leave it blank.
        If TekParam.DaliDeklArt = "D" Then
            DaliNajden = False
            txtOzn.Text = txtOzn.Text.Trim.ToUpper
            If txtOzn.Text.Trim <> "" Then
                DaliNajden = MojaBazaDeklArt.Podigni(txtSifArt.Text, txtOzn.Text.Trim, PodigniOpcii.Postoecki)
                If Not DaliNajden Then
                    Msg.Por("gresna-devOzn")
                    Return False
                End If
            End If
            If MojaDevNar.VlIzl = "I" AndAlso txtSifArt.Text <> "" AndAlso txtOzn.Text.Trim = "" Then
                Msg.Por("nema-devOzn")
                Return False
            End If
            lstStavki.Stavi("ozndekl", OdRed, txtOzn.Text)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Fills tariff, tax rate and unit from sp_Pregl_Katart_Kratok, then always continues to
    ''' SpecDodPolinja. The catalogue read is skipped when the row already has a tariff and the
    ''' article did not change, so a tariff the user edited survives a revisit to the row.
    ''' </summary>
    Private Sub NajdiDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean)
        wSifArt = wSifArt.Trim
        ' bTekImaBroevi is reset before the blank-code exit, so a blank row never reuses the
        ' previous article's value in txtPaletiSta_Izlez.
        bTekImaBroevi = 0
        If wSifArt = "" Then Exit Sub
        Dim DataRdr As SqlDataReader
        Dim selCmd As SqlCommand
        Try
            If DrugArtiklPaZatoaForsiraj OrElse txtDSifTar.Text.Trim = "" Then
                selCmd = New SqlCommand
                With selCmd
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_Pregl_Katart_Kratok"
                    .Connection = modPrv.cn
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
                    DataRdr = .ExecuteReader()
                End With
                With DataRdr
                    ' Only the first returned row is used. The tariff and rate go to both the
                    ' visible and the hidden controls, and to the current grid row.
                    If .Read Then
                        txtDSifTar.Text = Convert.ToString(.Item("Sifra_tar"))
                        lblDPOsn.Text = Convert.ToString(.Item("procosn"))
                        txtSifTar.Text = txtDSifTar.Text
                        txtPOsn.Text = lblDPOsn.Text
                        txtEdM.Text = Convert.ToString(.Item("EdMera"))
                        bTekImaBroevi = Konv.ObjVoDec(.Item("ImaBroevi"))
                        lstStavki.Stavi("ptar", txtDSifTar.Text)
                        lstStavki.Stavi("posn", lblDPOsn.Text)
                    End If
                    .Close()
                End With
            End If
        Catch myex As Exception
            ' Shows the error and tries to close the reader. A close failure, for example when
            ' ExecuteReader itself threw, is swallowed so SpecDodPolinja still runs.
            Try
                MessageBox.Show(myex.Message)
                DataRdr.Close()
            Catch
            End Try
        End Try
        SpecDodPolinja(wSifArt, DrugArtiklPaZatoaForsiraj)
    End Sub

    ''' <summary>
    ''' Calls SP_lanvenex_opsiren for the article and org unit and reads its output parameters. It
    ''' stores the reference price and stock in the row, loads bTekFaktor and bTekTezina, and
    ''' proposes a price when the row has none or the article changed. A non-zero return value
    ''' leaves everything untouched, including the bTek values from the previous article.
    ''' </summary>
    Private Sub SpecDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean)
        wSifArt = wSifArt.Trim
        If wSifArt = "" Then Exit Sub
        Dim Cena As Decimal
        Dim DanCena As String
        Dim ProcOsn As Decimal
        Dim VrednObj, IzlezObj As Object
        Dim selCmd As New SqlCommand
        Dim ImeProc As String = "SP_lanvenex_opsiren"
        Dim Uspesno As Boolean
        Dim Zaliha As Decimal
        Dim PredlCena As Boolean
        Dim Kurs As Decimal
        With selCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeProc
            .Connection = modPrv.cn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
            .Parameters.Add(New SqlParameter("@sifra_oe", Konv.TxtVoInt16(txtSifOE.Text)))
            .Parameters.Add(New SqlParameter("@imeart", SqlDbType.Char, 40))
            .Parameters("@imeart").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@imeart2", SqlDbType.Char, 40))
            .Parameters("@imeart2").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@Lokacija", SqlDbType.Char, 10))
            .Parameters("@Lokacija").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@edmera", SqlDbType.Char, 5))
            .Parameters("@edmera").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@alt_ime", SqlDbType.Char, 40))
            .Parameters("@alt_ime").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@alt_ime2", SqlDbType.Char, 40))
            .Parameters("@alt_ime2").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@alt_edmera", SqlDbType.Char, 5))
            .Parameters("@alt_edmera").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@kto", SqlDbType.Char, 6))
            .Parameters("@kto").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@proc_marza", SqlDbType.Decimal))
            .Parameters("@proc_marza").Direction = ParameterDirection.Output
            .Parameters("@proc_marza").Scale = 4
            .Parameters.Add(New SqlParameter("@smatusl", SqlDbType.Char, 1))
            .Parameters("@smatusl").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@procosn", SqlDbType.Decimal))
            .Parameters("@procosn").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@vlez", SqlDbType.Decimal))
            .Parameters("@vlez").Direction = ParameterDirection.Output
            .Parameters("@vlez").Scale = 4
            .Parameters.Add(New SqlParameter("@izlez", SqlDbType.Decimal))
            .Parameters("@izlez").Direction = ParameterDirection.Output
            .Parameters("@izlez").Scale = 4
            .Parameters.Add(New SqlParameter("@cena", SqlDbType.Decimal))
            .Parameters("@cena").Direction = ParameterDirection.Output
            .Parameters("@cena").Scale = 4
            .Parameters.Add(New SqlParameter("@dogcena", SqlDbType.Decimal))
            .Parameters("@dogcena").Direction = ParameterDirection.Output
            .Parameters("@dogcena").Scale = 4
            .Parameters.Add(New SqlParameter("@malcena", SqlDbType.Decimal))
            .Parameters("@malcena").Direction = ParameterDirection.Output
            .Parameters("@malcena").Scale = 4
            .Parameters.Add(New SqlParameter("@gotcena", SqlDbType.Decimal))
            .Parameters("@gotcena").Direction = ParameterDirection.Output
            .Parameters("@gotcena").Scale = 4
            .Parameters.Add(New SqlParameter("@specena", SqlDbType.Decimal))
            .Parameters("@specena").Direction = ParameterDirection.Output
            .Parameters("@specena").Scale = 4
            .Parameters.Add(New SqlParameter("@fakturna", SqlDbType.Decimal))
            .Parameters("@fakturna").Direction = ParameterDirection.Output
            .Parameters("@fakturna").Scale = 4
            .Parameters.Add(New SqlParameter("@nabavna", SqlDbType.Decimal))
            .Parameters("@nabavna").Direction = ParameterDirection.Output
            .Parameters("@nabavna").Scale = 4
            .Parameters.Add(New SqlParameter("@nnabcena", SqlDbType.Decimal))
            .Parameters("@nnabcena").Direction = ParameterDirection.Output
            .Parameters("@nnabcena").Scale = 4
            .Parameters.Add(New SqlParameter("@sifra_tar", SqlDbType.Char, 3))
            .Parameters("@sifra_tar").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@dancena", SqlDbType.Char, 1))
            .Parameters("@dancena").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@popusmar", SqlDbType.Char, 1))
            .Parameters("@popusmar").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@sifra_podg", SqlDbType.Char, 6))
            .Parameters("@sifra_podg").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@imakomerc", SqlDbType.Int))
            .Parameters("@imakomerc").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@tezina", SqlDbType.Float))
            .Parameters("@tezina").Direction = ParameterDirection.Output
            .Parameters("@tezina").Scale = 4
            .Parameters.Add(New SqlParameter("@SpecRabat", SqlDbType.Decimal))
            .Parameters("@SpecRabat").Direction = ParameterDirection.Output
            .Parameters("@SpecRabat").Scale = 4
            .Parameters.Add(New SqlParameter("@SpecRabatOd", SqlDbType.SmallDateTime))
            .Parameters("@SpecRabatOd").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@SpecRabatDo", SqlDbType.SmallDateTime))
            .Parameters("@SpecRabatDo").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            .ExecuteNonQuery()
            ' A return value of 0 is treated as success.
            If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                Uspesno = True
                DanCena = Convert.ToString(selCmd.Parameters("@dancena").Value)
                bTekFaktor = Konv.ObjVoDec(selCmd.Parameters("@imakomerc").Value)
                bTekTezina = Konv.ObjVoDec(selCmd.Parameters("@tezina").Value)
                With lstStavki
                    ' A price is proposed only for a new article or when the row's devcena is
                    ' still zero, so a price the user typed is not overwritten by revisiting the
                    ' row.
                    PredlCena = DrugArtiklPaZatoaForsiraj OrElse Konv.TxtVoDec(lstStavki.Pole("devcena")) = 0
                    VrednObj = selCmd.Parameters("@cena").Value
                    If IsDBNull(VrednObj) Then VrednObj = 0
                    Cena = Convert.ToDecimal(VrednObj)
                    ' When dancena is "D", the @cena output is treated as including tax and
                    ' divided out. For example, 118 with procosn 18 gives 118 / 1.18 = 100, and
                    ' this is what goes into tekcena.
                    If DanCena = "D" Then
                        ProcOsn = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
                        Cena = Cena / (1 + ProcOsn / 100)
                    End If
                    .Stavi("tekcena", Cena.ToString(bPCenaFormat))
                    If PredlCena Then
                        Kurs = Konv.TxtVoDec(txtKurs.Text)
                        ' The proposed price is divided by a positive txtKurs value and rounded to
                        ' 2 places. For example, 100 / 61.5 = 1.626 becomes 1.63. A zero or empty
                        ' rate keeps the undivided price.
                        If Kurs > 0 Then
                            Cena = Math.Round(Cena / Kurs, 2)
                        End If
                        ' For fixc_devizna "1", "2" or "3", PresmFixProdCena replaces Cena with
                        ' the raw @dogcena, @malcena or @gotcena value. That step comes after the
                        ' division, and VidiTendCena may still override the result.
                        If bPredlKojaCena <> "" AndAlso bPredlKojaCena <> "0" Then
                            PresmFixProdCena(Cena, selCmd, "", wSifArt, bPredlKojaCena)
                        End If
                        VidiTendCena(Cena, wSifArt)
                        txtDevCena.Text = Cena.ToString(bPCenaFormat)
                        ' Articles whose @smatusl is "U" get a quantity of 1 when the quantity is
                        ' still zero.
                        If Konv.ObjVoStr(selCmd.Parameters("@smatusl").Value) = "U" AndAlso Konv.ObjVoDec(txtKolic.Text) = 0 Then
                            txtKolic.Text = "1"
                        End If
                    Else
                        ' With no price proposal, VidiTendCena is called with 0 only to refresh
                        ' the indicator label for this article.
                        VidiTendCena(0, wSifArt)
                    End If
                    VrednObj = selCmd.Parameters("@vlez").Value
                    If IsDBNull(VrednObj) Then VrednObj = 0
                    IzlezObj = selCmd.Parameters("@izlez").Value
                    If IsDBNull(IzlezObj) Then IzlezObj = 0
                    ' Stock shown for the row is @vlez minus @izlez, with DBNull read as 0. For
                    ' example, 120 in and 45 out shows 75.
                    Zaliha = Convert.ToDecimal(VrednObj) - Convert.ToDecimal(IzlezObj)
                    .Stavi("zaliha", Zaliha.ToString(bKolicFormat))
                End With
            Else
                Uspesno = False
            End If
            If PrikTezStavka = "D" Then
                PrikTezStavkaEdna()
            End If
        End With
    End Sub

    ''' <summary>
    ''' Runs once after the form loads. It puts focus on the org unit field, makes the main grid
    ''' editors editable, and pre-fills the default org unit and type when predl_def_nar is "D".
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        ForsirajNajlevo()
        Me.ActiveControl = txtSifOE
        txtSifArt.MozeReadOnly = False
        txtKolic.MozeReadOnly = False
        txtDevCena.MozeReadOnly = False
        txtUces.MozeReadOnly = False
        txtKolOdZal.MozeReadOnly = False

        If bPredlDefNar = "D" Then
            PrikOeDok()
        End If
        lblSifPat.TextAlign = ContentAlignment.MiddleRight
        lblIzn_Prevoz.TextAlign = ContentAlignment.MiddleRight
        lblECD.TextAlign = ContentAlignment.MiddleRight
        lblImeKup.AutoSize = False
        SlobTekst.Font = New Font(TekProm.fontTekNum, 10)
        SlobTekstG.Font = New Font(TekProm.fontTekNum, 10)
        SlobTekstUsl.Font = New Font(TekProm.fontTekNum, 10)
    End Sub

    ''' <summary>
    ''' Start-over action: it resets the object, refreshes every control from it, then re-applies
    ''' the default keys.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojaDevNar.Odnovo()
        MojaDevNar_DodeliOdObj()
        If bPredlDefNar = "D" Then PrikOeDok()
        If txtSifOE.Visible And txtSifOE.Enabled Then
            Me.ActiveControl = txtSifOE
        End If
    End Sub
    ''' <summary>
    ''' The type field gets nar_brz_dok plus one, so a setting of 5 fills in 6.
    ''' </summary>
    Private Sub PrikOeDok()
        txtSifOE.Text = bDefOe
        txtSifNar.Text = (Konv.ObjVoInt(bDefNar) + 1).ToString
    End Sub

    ''' <summary>
    ''' Copies every header value of MojaDevNar into the controls and reloads the grid. For
    ''' documents loaded from the database, it then refuses editing in three cases: the user
    ''' declines the optional warning, UnvNarForm reports the order as split, or UnvNarForm reports
    ''' it as realised. Each refusal cancels through Ponisti_Akc.
    ''' </summary>
    Private Sub MojaDevNar_DodeliOdObj() Handles MojaDevNar.DodeliOdObj

        SegaCeniKomintTend = False
        Dim DodTek As Boolean = True

        With MojaDevNar
            txtSifOE.Text = .Sifra_oe
            txtSifNar.Text = .Sifra_Nar
            txtBrDevF.Text = .Broj_DevN
            txtStorno.Text = .Storno
            txtDatDok.Value = .Datum_Nar
            txtECD.Text = .ECD
            txtOpis.Text = .Opis
            txtSifVal.Text = .KojaVal
            txtKurs.Text = Convert.ToString(.Kurs)
            txtSifKup.Text = .Sifra_Kup
            txtVozilo.Text = .Vozilo
            txtKojaSmetka.Text = .KojaSmetka
            txtRok.Text = .Rok_Dosp.ToString
            ' The due date is first derived from the object, then PresmDospevanje(True) recomputes
            ' it from the control values, so both give Datum_Nar plus Rok_Dosp days.
            txtDatum_dosp.Value = .Datum_Nar.AddDays(.Rok_Dosp)
            PresmDospevanje(True)
            txtIspratnica.Text = .Ispratnica
            txtSwift.Text = .Swift
            txtKoleti.Text = .Koleti.ToString
            txtPaleti.Text = .Paleti.ToString
            txtBruto.Text = .Bruto.ToString
            txtNeto.Text = .Neto.ToString
            SlobTekst.Text = .TekstPosle
            SlobTekstG.Text = .TekstPred
            txtSifraPat.Text = .Sifra_Pat
            txtParitet.Text = .Paritet
            txtIzn_Prevoz.Text = Konv.ObjVoStr(.Izn_Prevoz)
            txtUsl_Plakanje.Text = .Usl_Plakanje
            SlobTekstUsl.Text = ""
            ' Description labels for org unit and type are cleared only for an undefined object,
            ' so a loaded document keeps the names its lookups showed.
            If MojaDevNar.SostObj = SostDataObj.Nedefiniran Then
                lblImeOrg.Text = ""
                lblImeNar.Text = ""
            End If
            lblImeKup.Text = ""
            lblImeVal.Text = ""
            If .Sifra_Kup.Trim <> "" Then CistoKom(.Sifra_Kup)


            chkSoDanok.Checked = .SoDanok

            ' Raised around the expected-date assignment so chkDat_Ocek_Dali_CheckedChanged does
            ' not replace the loaded date with today.
            bSeLoadira = True
            txtDat_Ocek.Value = .Dat_Ocek
            chkDat_Ocek_Dali.Checked = .Dat_Ocek_Dali
            bSeLoadira = False

            ' A new document takes its default texts for the current type. The Validated handlers
            ' are called directly so the texts are also written into MojaDevNar, since no focus
            ' change would trigger them.
            If .SostObj = SostDataObj.DefiniranNov Then
                SlobTekst.DefTekst(txtSifNar.Text)
                SlobTekst_Validated(Nothing, Nothing)
                SlobTekstG.DefTekst(txtSifNar.Text)
                SlobTekstG_Validated(Nothing, Nothing)
            End If

        End With
        DodeliMatStavki()

        ' The confirmation prompt appears only when the IzmMatPredupredi setting is on and the
        ' mask was not opened from another form. The split and realised checks use
        ' MojaBazaNarac.NarID and compare against DodTek, which is always True.
        If MojaDevNar.SostObj = SostDataObj.DefiniranOdBaza Then
            If TekParam.IzmMatPredupredi And bPovikanOdForm Is Nothing Then
                If Not DaliDaProdolziSoIzm() Then
                    Ponisti_Akc(True)
                    Exit Sub
                End If
            End If
            'Proveri podali nar veke e ispolnata    
            If UnvNarForm.DaliPodelenaNaracka(MojaDevNar.MojaBazaNarac.NarID) = DodTek Then
                Msg.Por("nar-izmPodel-ne")
                Ponisti_Akc(True)
                Exit Sub
            End If
            If UnvNarForm.DaliRealiziranaNaracka(MojaDevNar.MojaBazaNarac.NarID) = DodTek Then
                Msg.Por("nar-izmReal-ne")
                Ponisti_Akc(True)
                Exit Sub
            End If
        End If
        ' Resets the text boxes' own lists so their key-combination cycling in SlobTekst_KeyDown
        ' starts from the beginning for this document.
        SlobTekst.OdnovoLista()
        SlobTekstG.OdnovoLista()
    End Sub
    ''' <summary>
    ''' Rebuilds the grid from MojaDevNar.MatDevNarStavki. An empty array has UBound -1, which gives
    ''' an empty MatStavki and a grid holding only the trailing blank row. Items with a blank
    ''' article code are skipped.
    ''' </summary>
    Private Sub DodeliMatStavki()
        Dim Indx, UBoundStavki As Integer
        With MojaDevNar
            UBoundStavki = UBound(.MatDevNarStavki)
            ReDim MatStavki(UBoundStavki)
            Array.Copy(.MatDevNarStavki, MatStavki, UBoundStavki + 1)
        End With
        With lstStavki
            Dim wStavka() As String
            Dim wPaleti As String = ""
            .PocniCrtanje()
            .BrisiLista()
            For Indx = 0 To UBoundStavki
                If MatStavki(Indx).StSifra_Art <> "" Then
                    ' Positional row in OtvoriLista's column order. Empty strings fill imeboja,
                    ' imevel, zaliha and tekcena, and wPaleti fills pakuv. The uces cell holds
                    ' STUcesOsn in two-discount mode and StUces otherwise, matching how
                    ' ProveriStavki reads it back.
                    wStavka = New String() {MatStavki(Indx).StSifra_Art, _
                                            MatStavki(Indx).StImeArt, _
                                            MatStavki(Indx).StEdMera, _
                                            MatStavki(Indx).STSifBoja, _
                                            "", _
                                            MatStavki(Indx).STSifVelic, _
                                            "", _
                                            MatStavki(Indx).StPaleti.ToString, _
                                            wPaleti, _
                                            Convert.ToString(MatStavki(Indx).StKolic), _
                                            Convert.ToString(MatStavki(Indx).StDevCena), _
                                            Konv.ObjVoStr(IIf(PovRabatiVoGrid = "2" And rabati3 = "3", _
                                                      MatStavki(Indx).STUcesOsn, MatStavki(Indx).StUces)), _
                                            Convert.ToString(MatStavki(Indx).STUcesDod), _
                                            MatStavki(Indx).StPTar, _
                                            Convert.ToString(MatStavki(Indx).StPOsn), _
                                            "", _
                                            "", _
                                            MatStavki(Indx).STImeMat, _
                                            MatStavki(Indx).StTezina.ToString, _
                                            MatStavki(Indx).STKolicOdZal.ToString, _
                                            MatStavki(Indx).StOzn_Dekl, _
                                            MatStavki(Indx).SDaliVoIzjava, _
                                            MatStavki(Indx).STEdmSto}
                    .DodajRedica(wStavka)
                End If
            Next
            ' The extra empty row lets the user append an item. The grid is finished without
            ' taking focus, so loading does not expand the item panel.
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub

    Private Sub SlobTekst_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Validated
        MojaDevNar.TekstPosle = SlobTekst.Text
    End Sub
    Private Sub SlobTekstG_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekstG.Validated
        MojaDevNar.TekstPred = SlobTekstG.Text
    End Sub
    Private Sub SlobTekstUsl_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekstUsl.Validated
        If lstStavki.TekRed < 0 Then Exit Sub ' Da ne ja razvaluva pri brisenje
        lstStavki.Stavi("imemat", SlobTekstUsl.Text.Trim)
    End Sub
    ''' <summary>
    ''' Save-time check, run in this order: split or realised orders cancel the action, the grid is
    ''' written into the object, the user may choose to recompute packages and weights, and Usluzna
    ''' is set to "D" only when SiteUsluzni holds.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        'Proveri podali nar veke e ispolnata 
        Const cDaliProv As Boolean = True
        If UnvNarForm.DaliPodelenaNaracka(MojaDevNar.MojaBazaNarac.NarID) = cDaliProv Then
            Msg.Por("nar-izmPodel-ne")
            Ponisti_Akc(True)
            Return False
        End If
        If UnvNarForm.DaliRealiziranaNaracka(MojaDevNar.MojaBazaNarac.NarID) = cDaliProv Then
            Msg.Por("nar-izmReal-ne")
            Ponisti_Akc(True)
            Return False
        End If
        ' PresmKoleti reads MojaDevNar.MatDevNarStavki, so it has to run after ProveriStavki has
        ' replaced that array.
        Dim ProvStav As Boolean = ProveriStavki()
        If ProvStav Then
            If Msg.Norrelor("presm-kol-tez", DaNe.Ne, True) Then PresmKoleti()
        End If
        Dim wUsluzna As String = "N"
        If SiteUsluzni() Then wUsluzna = "D"
        MojaDevNar.Usluzna = wUsluzna
        Return ProvStav
    End Function
    ''' <summary>
    ''' Recomputes package count, net and gross weight and pallet total from each item's article
    ''' record, then writes them to both the controls and MojaDevNar. Items whose article is not
    ''' found add nothing to the weights but still add their pallet count.
    ''' </summary>
    Private Sub PresmKoleti()
        Dim StavInd, StavUBound As Integer
        Dim MatFraStav() As DevFraStavki = MojaDevNar.MatDevNarStavki
        Dim BrojKoleti, Bruto, Neto, Tez As Decimal
        Dim PrilKolic As Decimal
        BrojKoleti = 0
        PrilKolic = 0
        Neto = 0
        Bruto = 0
        Dim BazaArt As BazaArtikl
        Dim BazaGreska As Greski
        'Artikli
        If MatFraStav IsNot Nothing Then
            StavUBound = UBound(MatFraStav)
            For StavInd = 0 To StavUBound
                BazaArt = New BazaArtikl
                If BazaArt.Podigni(MatFraStav(StavInd).StSifra_Art, PodigniOpcii.Postoecki, BazaGreska) Then
                    Tez = BazaArt.Imakomerc
                    If Tez <> 0 Then
                        ' Package count per item is the floor of quantity divided by Imakomerc, so
                        ' 250 units with 24 per package add 10. Neto adds quantity times Tezina
                        ' divided by 1000, rounded to 2 places, so 250 at 500 adds 125.00. Bruto
                        ' works the same way with BrutoTezina.
                        BrojKoleti += CDec(Math.Floor(CDbl(MatFraStav(StavInd).StKolic / Tez)))
                    End If
                    If BazaArt.Tezina <> 0 Then
                        Neto += CDec(Math.Round(CType(MatFraStav(StavInd).StKolic, Single) * BazaArt.Tezina / 1000, 2))
                    End If
                    If BazaArt.BrutoTezina <> 0 Then
                        Bruto += CDec(Math.Round(MatFraStav(StavInd).StKolic * BazaArt.BrutoTezina / 1000, 2))
                    End If
                End If
                PrilKolic += MatFraStav(StavInd).StPaleti
            Next
        End If
        With MojaDevNar
            txtKoleti.Text = BrojKoleti.ToString
            ' Under the MZT mask variant the Bruto text box is left as typed, but the object still
            ' receives the computed value.
            If TekParam.PosebniMaski <> PosebniMaskiMozni.MZT Then
                txtBruto.Text = Bruto.ToString
            End If
            txtNeto.Text = Neto.ToString
            .Koleti = BrojKoleti
            .Bruto = Bruto
            .Neto = Neto
            ' Paleti in the object is overwritten only when dali_paleti is "D".
            If bDaliPaleti = "D" Then
                .Paleti = PrilKolic
            End If
        End With
    End Sub
    ''' <summary>
    ''' Sets each item's StDenCena to StDevCena times MojaDevNar.Kurs, so 1.63 at 61.5 gives
    ''' 100.245. The rate comes from the object, which holds the txtKurs value as of its last
    ''' validation.
    ''' </summary>
    Private Sub PresmDenCeni(ByVal MatDevFraStav() As DevFraStavki)
        If MatDevFraStav Is Nothing Then Exit Sub
        Dim StavInd, StavUBound As Integer
        StavUBound = UBound(MatDevFraStav)
        With MojaDevNar
            For StavInd = 0 To StavUBound
                MatDevFraStav(StavInd).StDenCena = MatDevFraStav(StavInd).StDevCena * .Kurs
            Next
        End With
    End Sub

    ''' <summary>
    ''' Collects every grid row with a non-blank article into MatStavki and stores it in MojaDevNar
    ''' along with DevIznos. Grid rows are 1-based, hence indx + 1. The array is first sized for
    ''' every row and then trimmed. When all rows are blank, CurInd stays -1 and ReDim Preserve
    ''' leaves an empty array. The result is always True.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim BrojStavki As Integer = lstStavki.BrojNaRedici
        MatStavki = New DevFraStavki() {}
        If BrojStavki > 0 Then
            ReDim MatStavki(BrojStavki)
            Dim indx, CurInd As Integer
            CurInd = -1
            For indx = 0 To BrojStavki - 1
                If lstStavki.Pole("sifart", indx + 1).Trim <> "" Then
                    CurInd += 1
                    MatStavki(CurInd).StSifra_Art = lstStavki.Pole("sifart", indx + 1).Trim
                    MatStavki(CurInd).StKolic = Konv.TxtVoDec(lstStavki.Pole("kolic", indx + 1))
                    MatStavki(CurInd).StDevCena = Konv.TxtVoDec(lstStavki.Pole("devcena", indx + 1))
                    If PovRabatiVoGrid = "2" AndAlso rabati3 = "3" Then
                        MatStavki(CurInd).STUcesOsn = Konv.TxtVoDec(lstStavki.Pole("uces", indx + 1))
                        MatStavki(CurInd).STUcesDod = Konv.TxtVoDec(lstStavki.Pole("ucesdod", indx + 1))
                        ' Two discounts combine multiplicatively: 10 and 5 give (1 - 0.90 * 0.95)
                        ' * 100 = 14.5 stored in StUces, with both parts kept separately.
                        MatStavki(CurInd).StUces = CDec((1 - (1 - MatStavki(CurInd).STUcesOsn / 100) * (1 - MatStavki(CurInd).STUcesDod / 100)) * 100)
                    Else
                        MatStavki(CurInd).StUces = Konv.TxtVoDec(lstStavki.Pole("uces", indx + 1))
                    End If
                    MatStavki(CurInd).StCenaIznos = "N"
                    MatStavki(CurInd).StPTar = lstStavki.Pole("ptar", indx + 1)
                    ' With chkSoDanok unchecked, each item's tax rate is stored as 0, matching how
                    ' IznosRed totals the rows.
                    If chkSoDanok.Checked Then
                        MatStavki(CurInd).StPOsn = Konv.TxtVoDec(lstStavki.Pole("posn", indx + 1))
                    Else
                        MatStavki(CurInd).StPOsn = 0
                    End If
                    ' StDenCena is cleared here and recomputed by PresmDenCeni once the array is
                    ' trimmed.
                    MatStavki(CurInd).StDenCena = 0
                    MatStavki(CurInd).STKolicOdZal = (Konv.TxtVoDec(lstStavki.Pole("kolicodzal", indx + 1)))
                    MatStavki(CurInd).STImeMat = (lstStavki.Pole("imemat", indx + 1))
                    MatStavki(CurInd).StPaleti = Konv.TxtVoDec(lstStavki.Pole("paleti", indx + 1))
                    MatStavki(CurInd).StOzn_Dekl = (lstStavki.Pole("ozndekl", indx + 1))
                    MatStavki(CurInd).SDaliVoIzjava = (lstStavki.Pole("dalivoizjava", indx + 1))
                    MatStavki(CurInd).STEdmSto = (lstStavki.Pole("edmsto", indx + 1))
                    If TekParam.DaliPelveLin = "D" Then
                        MatStavki(CurInd).STSifBoja = (lstStavki.Pole("boja", indx + 1))
                        MatStavki(CurInd).STSifVelic = (lstStavki.Pole("vel", indx + 1))
                    Else
                        MatStavki(CurInd).STSifBoja = ""
                        MatStavki(CurInd).STSifVelic = ""
                    End If
                End If
            Next
            ReDim Preserve MatStavki(CurInd)
            PresmDenCeni(MatStavki)
        End If
        MojaDevNar.MatDevNarStavki = MatStavki
        ' DevIznos is taken from lblDevVr, the total PrikSumi last displayed, rather than
        ' recomputed here. When txtSifVal equals bSifraDenar it is rounded to whole units, so
        ' 1234.56 becomes 1235.
        Dim Iznos As Decimal = Konv.ObjVoDec(lblDevVr.Text)
        If txtSifVal.Text.Trim = bSifraDenar Then
            Iznos = System.Math.Round(Iznos, bZaokrSumaDokDen)
        End If
        MojaDevNar.DevIznos = Iznos
        Return True
    End Function

    Private Sub txtIspratnica_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIspratnica.Validated
        MojaDevNar.Ispratnica = txtIspratnica.Text
    End Sub
    Private Sub txtECD_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtECD.Validated
        MojaDevNar.ECD = txtECD.Text
    End Sub
    ''' <summary>
    ''' After the customer changes, CistoKom re-evaluates the customer-specific price flag. If it is
    ''' set, StaviTendCeni rewrites the prices of items already in the object.
    ''' </summary>
    Private Sub txtSifKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifKup.Validated
        MojaDevNar.Sifra_Kup = txtSifKup.Text
        CistoKom(MojaDevNar.Sifra_Kup)
        If SegaCeniKomintTend Then StaviTendCeni()
    End Sub
    ''' <summary>
    ''' Recomputes the due date before storing the document date. For a new document it also
    ''' replaces txtKurs with the rate that BazaKrsVaznost returns for the txtSifVal code on that
    ''' date, unless that rate is 0.
    ''' </summary>
    Private Sub txtDatDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDok.Validated
        PresmDospevanje(True)
        MojaDevNar.Datum_Nar = txtDatDok.Value
        If txtSifVal.Text <> "" Then
            If MojaDevNar.SostObj = SostDataObj.DefiniranNov Then
                Dim wKursBrojki As Decimal = BazaKrsVaznost.DajKursZaDatum(txtSifVal.Text, txtDatDok.Value, 0, 0, 0)
                If wKursBrojki <> 0 Then txtKurs.Text = wKursBrojki.ToString
            End If
        End If
    End Sub

    Private Sub txtOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpis.Validated
        MojaDevNar.Opis = txtOpis.Text
    End Sub
    ''' <summary>
    ''' The customer label switches to the supplier caption when VlIzl is "V". A non-empty type for
    ''' which DaliDev is not "D" is rejected: the field is cleared and the action cancelled. Both
    ''' flags are read after Sifra_Nar has been assigned.
    ''' </summary>
    Private Sub txtSifNar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifNar.Validated
        Dim SifNar As String = txtSifNar.Text.Trim
        MojaDevNar.Sifra_Nar = SifNar

        If MojaDevNar.VlIzl = "V" Then
            lblSifKup.Text = " " + resTek.GetStrRob("mp-Sifra_dob")
        Else
            lblSifKup.Text = " " + resTek.GetStrRob("mp-Sifra_kup")
        End If
        If SifNar <> "" Then
            If MojaDevNar.DaliDev <> "D" Then
                MsgBox("Tipot na naracka ne e devizen -- odi vo soodvetnata moznost vo menito")
                SifNar = ""
                Ponisti_Akc(True)
            End If
        End If
        txtSifNar.Text = SifNar
    End Sub


    ''' <summary>
    ''' Escape inside a grid editor returns the cursor to the sifart cell, collapses the panel and
    ''' moves focus to the customer field.
    ''' </summary>
    Private Sub Pole_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyValue <> Keys.Escape Then Exit Sub
        lstStavki.VratiSeVoKelija("sifart")
        ProbajNazadStavki()
        Me.ActiveControl = txtSifKup
    End Sub

    ''' <summary>
    ''' The first validation here sets bGledajStavki, after which focus changes start moving the
    ''' item panel. rabati3 is refreshed only when the org unit is found, otherwise it keeps the
    ''' previous unit's value. The second discount column is then shown or hidden to match.
    ''' </summary>
    Private Sub txtSifOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOE.Validated
        MojaDevNar.Sifra_oe = txtSifOE.Text
        bGledajStavki = True
        If OrgEd.Podigni(txtSifOE.Text, PodigniOpcii.Postoecki, Nothing) Then
            rabati3 = OrgEd.Rabati3
        End If
        If PovRabatiVoGrid = "2" AndAlso rabati3 = "3" Then
            lstStavki.PoleSetReadOnly("ucesdod", False)
            lstStavki.PoleSetSirina("ucesdod", 55)
        Else
            lstStavki.PoleSetReadOnly("ucesdod", True)
            lstStavki.PoleSetSirina("ucesdod", 0)
        End If
    End Sub


    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-profak", "a-devnar", "", _
                                    "a-naracka_scan", "a-pec_devprofakt", "", _
                                    "a-anal_naracki", "a-analmatdok", "", _
                                    "a-kartkup", "a-kartdob"}
    End Function

    Private Sub txtBrDevF_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDevF.Validated
        MojaDevNar.Broj_DevN = txtBrDevF.Text.Trim
    End Sub
    Private Sub txtKojaSmetka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKojaSmetka.Validated
        MojaDevNar.KojaSmetka = txtKojaSmetka.Text
    End Sub

    Private Sub txtVozilo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVozilo.Validated
        MojaDevNar.Vozilo = txtVozilo.Text
    End Sub
    Private Sub txtSwift_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSwift.Validated
        MojaDevNar.Swift = txtSwift.Text
    End Sub
    Private Sub txtKoleti_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKoleti.Validated
        MojaDevNar.Koleti = Konv.TxtVoDec(txtKoleti.Text)
    End Sub
    Private Sub txtPaleti_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPaleti.Validated
        MojaDevNar.Paleti = Konv.TxtVoDec(txtPaleti.Text)
    End Sub
    Private Sub txtBruto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBruto.Validated
        MojaDevNar.Bruto = Konv.TxtVoDec(txtBruto.Text)
    End Sub
    Private Sub txtNeto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNeto.Validated
        MojaDevNar.Neto = Konv.TxtVoDec(txtNeto.Text)
    End Sub
    Private Sub txtStorno_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStorno.Validated
        MojaDevNar.Storno = txtStorno.Text
    End Sub
    ''' <summary>
    ''' For a new document, changing the code fetches the rate for the current document date and
    ''' replaces txtKurs, unless the returned rate is 0.
    ''' </summary>
    Private Sub txtSifVal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifVal.Validated
        MojaDevNar.KojaVal = txtSifVal.Text.Trim
        If txtSifVal.Text <> "" Then
            If MojaDevNar.SostObj = SostDataObj.DefiniranNov Then
                Dim wKursBrojki As Decimal = BazaKrsVaznost.DajKursZaDatum(txtSifVal.Text, txtDatDok.Value, 0, 0, 0)
                If wKursBrojki <> 0 Then txtKurs.Text = wKursBrojki.ToString
            End If
        End If
    End Sub
    ''' <summary>
    ''' PresmDenCeni and the rest of the object read Kurs from here. PrikSumi instead reads txtKurs
    ''' directly.
    ''' </summary>
    Private Sub txtKurs_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKurs.Validated
        MojaDevNar.Kurs = Konv.TxtVoDec(txtKurs.Text)
    End Sub
    ''' <summary>
    ''' Rok drives the date: the due date is recomputed from the current text before the rok is
    ''' stored.
    ''' </summary>
    Private Sub txtRok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRok.Validated
        PresmDospevanje(True)
        MojaDevNar.Rok_Dosp = Konv.TxtVoInt(txtRok.Text)
    End Sub
    ''' <summary>
    ''' The reverse direction: a typed due date recomputes rok, and then rok is stored.
    ''' </summary>
    Private Sub txtDatum_dosp_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_dosp.Validated
        PresmDospevanje(False)
        MojaDevNar.Rok_Dosp = Konv.TxtVoInt(txtRok.Text)
    End Sub
    ''' <summary>
    ''' True sets the due date to the document date plus rok days, so rok 30 gives a due date 30
    ''' days later. False sets rok to the day difference between the two dates, which is negative
    ''' for a due date before the document date.
    ''' </summary>
    Private Sub PresmDospevanje(ByVal PresmDatum As Boolean)
        If PresmDatum Then
            txtDatum_dosp.Value = DateAdd(DateInterval.Day, Konv.TxtVoDouble(txtRok.Text), txtDatDok.Value)
        Else
            txtRok.Text = Convert.ToString( _
                          DateDiff(DateInterval.Day, txtDatDok.Value, txtDatum_dosp.Value))
        End If
    End Sub
    ''' <summary>
    ''' Entering the number field with no number yet (below 1) and an org unit filled in proposes
    ''' the next free number from MojaDevNar.SledenBroj.
    ''' </summary>
    Private Sub txtBrDevF_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDevF.Enter
        If Konv.TxtVoInt(txtBrDevF.Text) < 1 And txtSifOE.Text <> "" Then
            txtBrDevF.Text = MojaDevNar.SledenBroj(modPrv.cn)
        End If
    End Sub

    ''' <summary>
    ''' Looks up the tax rate for the typed tariff and writes the tariff and rate into the current
    ''' row and the hidden editors. If several rows come back, the last one wins. If none come back,
    ''' lblDPOsn keeps its previous rate.
    ''' </summary>
    Private Sub txtDSifTar_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtDSifTar.Validated
        Dim DataRdrSeg As SqlDataReader
        Dim selCmd As SqlClient.SqlCommand
        Try
            selCmd = New SqlClient.SqlCommand
            With selCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniTarifa"
                .Connection = modPrv.cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@sifra_tar", txtDSifTar.Text))
                DataRdrSeg = .ExecuteReader()
            End With
            With DataRdrSeg
                Do While .Read
                    lblDPOsn.Text = Convert.ToString(.Item("procosn"))
                Loop
                .Close()
            End With
        Catch myex As Exception
            Try
                MessageBox.Show(myex.Message)
                DataRdrSeg.Close()
            Catch

            End Try
        End Try
        lstStavki.Stavi("ptar", txtDSifTar.Text)
        lstStavki.Stavi("posn", lblDPOsn.Text)
        txtSifTar.Text = txtDSifTar.Text
        txtPOsn.Text = lblDPOsn.Text
    End Sub
    ''' <summary>
    ''' Article exit callback: it loads the article data, refreshes the summary, then refuses the
    ''' cell if the same code already sits in another row. That duplicate check is skipped when
    ''' DaliPelveLin is "D".
    ''' </summary>
    Private Function txtSifArt_Izlez() As Boolean
        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena)
        PrikDodPolinja()
        Dim KadeRedica As Integer
        Dim SifArt As String = txtSifArt.Text.Trim
        If TekParam.DaliPelveLin <> "D" AndAlso ProvIstiArt(SifArt, lstStavki.TekovnaRedica, KadeRedica) Then
            MsgBox("Artiklot go ima na poveke stavki: " + SifArt + ": Linija " + KadeRedica.ToString)
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' With a per-pallet count from the catalogue and no quantity yet, quantity becomes pallets
    ''' times that count, and packages become quantity divided by bTekFaktor. For example, 3 pallets
    ''' at 40 give 120, and with 12 per package that gives 10.
    ''' </summary>
    Private Function txtPaletiSta_Izlez() As Boolean
        If bTekImaBroevi > 0 AndAlso Konv.TxtVoDec(txtKolic.Text) = 0 Then
            txtKolic.Text = (Konv.TxtVoDec(txtPaletiSta.Text) * bTekImaBroevi).ToString
            If bTekFaktor > 0 Then
                txtPakuv.Text = (Konv.TxtVoDec(txtKolic.Text) / bTekFaktor).ToString
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Fires while a code is being picked in the article field, so the summary reflects the article
    ''' before the cell is left.
    ''' </summary>
    Private Sub txtSifArt_ImamVrednost() Handles txtSifArt.ImamPrivrVrednost
        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena)
        PrikDodPolinja()
    End Sub

    ''' <summary>
    ''' On moving to another row, its article is re-read without forcing, so existing tariff and
    ''' price stay. Packages and totals are then recomputed.
    ''' </summary>
    Private Sub lstStavki_VoNovaRedica(ByVal kojaredica As Integer) Handles lstStavki.VoNovaRedica
        NajdiDodPolinja(lstStavki.Pole("sifart"), False)
        PrikDodPolinja()
        PresmPakuv()
        PrikSumi()
    End Sub
    ''' <summary>
    ''' Totals every grid row plus the transport amount. The sum is rounded to bZaokrSumaDok and its
    ''' txtKurs multiple to bZaokrSumaDokDen. For example, transport 50 plus rows 132.75 and 100
    ''' gives 282.75, and at 61.5 that shows 17389. The two tax totals are summed and rounded
    ''' alongside.
    ''' </summary>
    Private Sub PrikSumi()
        Dim Iznos As Decimal
        Dim BrojRedici As Integer = lstStavki.BrojNaRedici
        Dim Indx As Integer
        Dim IznosDenar, PresmDanDen, IznosSoDanDevizen As Decimal
        Dim PresmDanDev As Decimal
        Dim Danok1 As Decimal
        Dim Danok2 As Decimal
        Dim Tezina As Decimal
        Dim StavTezina As Decimal
        Iznos = Konv.TxtVoDec(txtIzn_Prevoz.Text)
        Danok1 = 0
        Danok2 = 0
        Tezina = 0
        For Indx = 1 To BrojRedici
            IznosRed(IznosSoDanDevizen, Indx, PresmDanDev, PresmDanDen, StavTezina)
            Iznos += IznosSoDanDevizen
            Danok1 += PresmDanDev
            Danok2 += PresmDanDen
            Tezina += StavTezina
        Next
        Iznos = Decimal.Round(Iznos, bZaokrSumaDok)
        Danok1 = Decimal.Round(Danok1, 2)
        Danok2 = Decimal.Round(Danok2, 2)
        IznosDenar = Decimal.Round(Iznos * Konv.TxtVoDec(txtKurs.Text), bZaokrSumaDokDen)
        lblDevVr.Text = Iznos.ToString(bSumaFormat)
        lblDenarVr.Text = IznosDenar.ToString(bSumaFormat)
        If PrikTezStavka = "D" Then
            lblTezVkupno.Text = BazaArtikl.PresmTezinaZaPrikaz(Tezina).ToString("0.00")
        End If
    End Sub
    ''' <summary>
    ''' Computes one row's amount with tax, its two tax parts and its weight. For quantity 10, price
    ''' 12.50, discount 10 and rate 18 with chkSoDanok checked, the base is 112.5. The rate is above
    ''' 12, so Danok1 = 20.25, and the amount is 112.5 * 1.18 = 132.75.
    ''' </summary>
    Private Sub IznosRed(ByRef IznosSoDanDevizen As Decimal, ByVal KojRed As Integer, ByRef Danok1 As Decimal, ByRef Danok2 As Decimal, ByRef wTezina As Decimal)
        Dim DanOsn As Decimal
        ' Blank rows contribute nothing. All ByRef outputs are zeroed because the caller reuses
        ' the same variables across rows.
        If Konv.ObjVoStr(lstStavki.Pole("sifart", KojRed)).Trim = "" Then
            IznosSoDanDevizen = 0
            Danok1 = 0
            Danok2 = 0
            wTezina = 0
            Exit Sub
        End If
        Dim PMetOpust As Decimal
        Dim KolStav As Decimal
        Dim Cena As Decimal
        Dim Osnovica, KoefDan As Decimal
        ' Uses the same combination of the two discounts as ProveriStavki, so the displayed totals
        ' match the saved StUces.
        If PovRabatiVoGrid = "2" And rabati3 = "3" Then

            Dim Uces1, Uces2 As Decimal
            Uces1 = Konv.TxtVoDec(lstStavki.Pole("uces", KojRed))
            Uces2 = Konv.TxtVoDec(lstStavki.Pole("ucesdod", KojRed))
            PMetOpust = CDec((1 - (1 - Uces1 / 100) * (1 - Uces2 / 100)) * 100)
        Else
            PMetOpust = Konv.TxtVoDec(lstStavki.Pole("uces", KojRed))
        End If
        If chkSoDanok.Checked Then
            DanOsn = Konv.TxtVoDec(lstStavki.Pole("posn", KojRed))
        Else
            DanOsn = 0
        End If
        KoefDan = 1 + DanOsn / 100
        KolStav = Konv.TxtVoDec(lstStavki.Pole("kolic", KojRed))
        Cena = Konv.TxtVoDec(lstStavki.Pole("devcena", KojRed))
        ' Only one of the two tax parts is non-zero per row, depending on whether the rate is
        ' above bGranDanok.
        If DanOsn > bGranDanok Then
            Danok2 = 0
            Danok1 = KolStav * Cena * (1 - PMetOpust / 100) * DanOsn / 100
        Else
            Danok1 = 0
            Danok2 = KolStav * Cena * (1 - PMetOpust / 100) * DanOsn / 100
        End If
        ' The tezina column holds per-unit weight, so the row weight is that times the quantity.
        wTezina = Konv.ObjVoDec(lstStavki.Pole("tezina", KojRed)) * KolStav
        IznosSoDanDevizen = Decimal.Round(KolStav * Cena * (1 - PMetOpust / 100) * (KoefDan), bZaokrStavkaDok)
    End Sub
    ''' <summary>
    ''' Asks for the copy count and the value option, then prints through IzvMater.DevProFakt.
    ''' Printing is abandoned when the F3FriFri count is not positive or the options dialog is
    ''' dismissed. Choosing "N" for the value option prints the IspratnicaBezVrednost form instead
    ''' of Faktura.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        Dim DaliVredn As DaNe
        Dim wWord8 As Integer = 1
        wWord8 = TekParam.F3FriFri
        Dim WTipFak As TipObrazec = TipObrazec.Faktura
        Dim wPrvBroj As String = "D"

        DaliVredn = DaNe.Ne
        If bFakt_Stil = "D" Then DaliVredn = UnvMater.PrasajDaliPoStilovi()

        ' With f3_devnar_vredn_tipnar "D", the value option defaults to the type's DaliVredn
        ' instead of "D".
        If DevNarVrednTipNar = "D" Then
            Dim LokNar As New BazaTipNar
            Dim BazaGreska As Greski
            If LokNar.Podigni(txtSifNar.Text, PodigniOpcii.Postoecki, BazaGreska) Then
                wPrvBroj = LokNar.DaliVredn
            End If
        End If
        Dim wJazik As String
        wJazik = DevNarDefJazik.ToUpper
        ' An empty f3_devnar_defjazik means "E". The language dialog is shown only for other
        ' values.
        If wJazik = "" Then wJazik = "E"
        If wWord8 <> 0 AndAlso wWord8 > 0 AndAlso Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", wWord8, "vredn-da-ne", wPrvBroj) Then
        Else
            Exit Sub
        End If
        If wJazik <> "E" Then Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", wJazik, 2)
        If wPrvBroj.ToUpper = "N" Then WTipFak = TipObrazec.IspratnicaBezVrednost
        Dim wVidVoIzj As String
        wVidVoIzj = "P"
        ' The output target comes from DefF3. Anything other than "G", "E" or "P" falls back to
        ' "P".
        wVidVoIzj = MojaDevNar.DefF3
        If wVidVoIzj <> "G" AndAlso wVidVoIzj <> "E" AndAlso wVidVoIzj <> "P" Then
            wVidVoIzj = "P"
        End If

        Application.DoEvents()
        Try
            ' An ArithmeticException from the first attempt triggers one identical retry. Any
            ' other exception is shown in a message box, and an exception from the retry is not
            ' caught here.
            IzvMater.DevProFakt(wVidVoIzj, txtSifOE.Text, MojaDevNar.Broj_DevN, WTipFak, False, wWord8, wJazik, txtSifNar.Text, DaliVredn)
        Catch ex As System.ArithmeticException
            IzvMater.DevProFakt(wVidVoIzj, txtSifOE.Text, MojaDevNar.Broj_DevN, WTipFak, False, wWord8, wJazik, txtSifNar.Text, DaliVredn)
        Catch myex As Exception
            MsgBox(myex.Message, MsgBoxStyle.Information, "Greska pri pecatenje-izlez")
        End Try

    End Sub

    ''' <summary>
    ''' Handles form-level key presses. F4 opens the article card and F7 opens stock for all org
    ''' units, both only while the grid is expanded. F12 jumps between the quantity or price editor
    ''' and the row note. Alt+T or Alt+D toggles the after-text box, Alt+G toggles the before-text
    ''' box, and F6 toggles between header and grid.
    ''' </summary>
    Private Sub lstStavki_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Const cAlt As Boolean = True
        If e.KeyCode = Keys.F4 AndAlso Not e.Alt Then
            If bGridAktiven Then PrikKartica(sender, Nothing)
            e.Handled = True
        ElseIf e.KeyCode = Keys.F12 Then
            If ActiveControl Is txtKolic OrElse ActiveControl Is txtDevCena Then
                ActiveControl = SlobTekstUsl
                e.Handled = True
            ElseIf ActiveControl Is SlobTekstUsl Then
                ActiveControl = txtKolic
                e.Handled = True
            End If
        ElseIf e.KeyCode = Keys.F7 Then
            If bGridAktiven Then PrikSiteOeZaliha(sender, Nothing)
            e.Handled = True
        ElseIf e.KeyCode = Keys.T And e.Alt = cAlt Or e.KeyCode = Keys.D And e.Alt = cAlt Then
            If SlobTekstRasiren Then
                ToggleDefKontrola(False)
            Else
                OdiVoSlobTekst(Nothing, Nothing)
            End If

            e.Handled = True
        ElseIf e.KeyCode = Keys.G And e.Alt = cAlt Then
            If SlobTekstRasirenG Then
                ToggleDefKontrola(False)
            Else
                OdiVoSlobTekstG(Nothing, Nothing)
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.F6 AndAlso Not e.Alt Then
            ToggleDefKontrola(True)
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Lets the user confirm or change the org unit, then opens the card for the current article.
    ''' The card goes to screen layout "G" when EkranDef is "D", and to "E" otherwise.
    ''' </summary>
    Private Sub PrikKartica(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim SifOe As String = txtSifOE.Text.Trim
        Dim SoKoj As Boolean = Izbor.Opcii("KartArt", "OrgEd", SifOe, "OrgEd", 3)
        If SoKoj Then
            If SifOe.Trim = "" Then SifOe = txtSifOE.Text.Trim
            Dim wEkranDef As String
            If TekParam.EkranDef = "D" Then
                wEkranDef = "G"
            Else
                wEkranDef = "E"
            End If
            IzvMater.KarticaArt(wEkranDef, SifOe, txtSifArt.Text.Trim, "", "", "", RastiOpagja.Opagjacki, "", DaNe.Ne, "", DaNe.Ne)
        End If
    End Sub
    ''' <summary>
    ''' Beeps and does nothing when the current row has no article code.
    ''' </summary>
    Private Sub PrikSiteOeZaliha(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim SifArt, ImeArt As String
        SifArt = txtSifArt.Text.Trim()
        If SifArt = "" Then Beep() : Exit Sub
        ImeArt = txtImeArt.Text.Trim()
        Dim frmPrikSiteOE As New PrikZalSiteOe(SifArt, ImeArt)
        frmPrikSiteOE.ShowDialog()
    End Sub
    ''' <summary>
    ''' Collapses the item panel only after txtSifOE has been validated and only if the panel is
    ''' currently expanded.
    ''' </summary>
    Public Sub ProbajNazadStavki()
        If Not bGledajStavki Then Exit Sub
        If bGridAktiven Then
            NazadStavki()
        Else
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Collapsed layout. For a short header (bNormDevNar "D") the panel keeps the same position and
    ''' size as when expanded, and only bGridAktiven changes.
    ''' </summary>
    Private Sub NazadStavki()
        If bNormDevNar = "D" Then
            pnlStavki.Location = New Point(0, 241)
            pnlStavki.Size = New Size(890 + pnlStavkiPlusSir, 275)
        Else
            pnlStavki.Location = New Point(0, 412)
            pnlStavki.Size = New Size(890 + pnlStavkiPlusSir, 120)
        End If
        pnlStavki.BringToFront()
        bGridAktiven = False
    End Sub
    ''' <summary>
    ''' Expanded layout: the panel covers the area below the key fields. The kolicodzal column
    ''' follows the current document's Dali_OdZal, and totals are refreshed because the summary
    ''' group becomes visible.
    ''' </summary>
    Private Sub NapredStavki()

        pnlStavki.Location = New Point(0, 241)
        pnlStavki.Size = New Size(890 + pnlStavkiPlusSir, 275)
        If MojaDevNar.Dali_OdZal = "D" Then
            lstStavki.PoleSetSirina("kolicodzal", 100)
            lstStavki.PoleSetReadOnly("kolicodzal", False)
        Else
            lstStavki.PoleSetSirina("kolicodzal", 0)
            lstStavki.PoleSetReadOnly("kolicodzal", True)
        End If
        pnlStavki.BringToFront()
        bGridAktiven = True
        PrikSumi()
    End Sub


    ''' <summary>
    ''' Grid editors expand the panel on first entry once txtSifOE has been validated. Entries while
    ''' the panel is already expanded do nothing.
    ''' </summary>
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        If bGledajStavki Then
            If bGridAktiven Then Exit Sub
            NapredStavki()
        End If
    End Sub
    Private Sub SlobTekst_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Enter
        SlobTekstLok(True)
    End Sub
    Private Sub SlobTekstG_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekstG.Enter
        SlobTekstLokG(True)
    End Sub
    Private Sub SlobTekstUsl_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekstUsl.Enter
        SlobTekstLokUsl(True)
    End Sub
    Private Sub SlobTekst_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Leave
        SlobTekstLok(False)
    End Sub
    Private Sub SlobTekstG_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekstG.Leave
        SlobTekstLokG(False)
    End Sub
    Private Sub SlobTekstUsl_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekstUsl.Leave
        SlobTekstLokUsl(False)
    End Sub
    ''' <summary>
    ''' Expanded, the box overlays the header at a large size with the selection cleared. Collapsed,
    ''' it returns to its small corner slot behind other controls. SlobTekstLokG and SlobTekstLokUsl
    ''' follow the same pattern at their own coordinates.
    ''' </summary>
    Private Sub SlobTekstLok(ByVal Rasiren As Boolean)
        If Rasiren Then
            SlobTekst.Location = New Point(16, 100)
            SlobTekst.Size = New Size(745, 205)
            SlobTekst.BringToFront()
            SlobTekst.SelectionLength = 0
            SlobTekstRasiren = True
        Else
            SlobTekst.Location = New Point(630, 110)
            SlobTekst.Size = New Size(170, 70)
            SlobTekst.SendToBack()
            SlobTekstRasiren = False
        End If
    End Sub
    Private Sub SlobTekstLokG(ByVal Rasiren As Boolean)
        If Rasiren Then
            SlobTekstG.Location = New Point(16, 100)
            SlobTekstG.Size = New Size(745, 205)
            SlobTekstG.BringToFront()
            SlobTekstG.SelectionLength = 0
            SlobTekstRasirenG = True
        Else
            SlobTekstG.Location = New Point(630, 30)
            SlobTekstG.Size = New Size(170, 70)
            SlobTekstG.SendToBack()
            SlobTekstRasirenG = False
        End If
    End Sub
    Private Sub SlobTekstLokUsl(ByVal Rasiren As Boolean)
        If Rasiren Then
            SlobTekstUsl.Location = New Point(16, 435)
            SlobTekstUsl.Size = New Size(265, 150)
            SlobTekstUsl.BringToFront()
            SlobTekstUsl.SelectionLength = 0
            SlobTekstRasirenUsl = True
        Else
            SlobTekstUsl.Location = New Point(540, 535)
            SlobTekstUsl.Size = New Size(310, 55)
            SlobTekstUsl.SendToBack()
            SlobTekstRasirenUsl = False
        End If
    End Sub
    Private Sub OdiVoSlobTekst(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.ActiveControl = SlobTekst
    End Sub
    Private Sub OdiVoSlobTekstG(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.ActiveControl = SlobTekstG
    End Sub
    Private Sub OdiVoSlobTekstUsl(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.ActiveControl = SlobTekstUsl
    End Sub
    ''' <summary>
    ''' Chooses where focus goes, and the Enter handlers of that control then expand or collapse the
    ''' panel. With DaliToggle True, focus moves to the side the panel is not on. With False, it
    ''' goes to txtSifArt while the panel is expanded and to txtSifKup while it is collapsed.
    ''' </summary>
    Private Sub ToggleDefKontrola(ByVal DaliToggle As Boolean)
        If (Not bGridAktiven And DaliToggle) Or (bGridAktiven And Not DaliToggle) Then
            Me.ActiveControl = txtSifArt
        Else
            Me.ActiveControl = txtSifKup
        End If
    End Sub
    ''' <summary>
    ''' Replaces Cena with one of the extra price outputs of SP_lanvenex_opsiren. Any code other
    ''' than "1", "2" or "3" leaves Cena unchanged.
    ''' </summary>
    Private Sub PresmFixProdCena(ByRef Cena As Decimal, ByVal selCmd As SqlClient.SqlCommand, ByVal OrgEdSoa As String, ByVal wSifArt As String, ByVal bPredlKojaCena As String)
        If bPredlKojaCena = "1" Then
            Cena = Konv.ObjVoDec(selCmd.Parameters("@dogcena").Value)
        ElseIf bPredlKojaCena = "2" Then
            Cena = Konv.ObjVoDec(selCmd.Parameters("@malcena").Value)
        ElseIf bPredlKojaCena = "3" Then
            Cena = Konv.ObjVoDec(selCmd.Parameters("@gotcena").Value)
        End If
    End Sub

    Private Function txtKolic_Izlez() As Boolean
        If txtSifArt.Text.Trim <> "" Then PresmPakuv()
        Return True
    End Function

    ''' <summary>
    ''' Packages are quantity divided by the current article's factor, so 120 units at 12 give 10.
    ''' Nothing happens unless PakuvMaska is "D" and the factor is positive.
    ''' </summary>
    Private Sub PresmPakuv()
        Dim Kolic As Decimal
        If PakuvMaska <> "D" OrElse bTekFaktor <= 0 Then Exit Sub
        Kolic = Konv.TxtVoDec(txtKolic.Text)
        txtPakuv.Text = (Kolic / bTekFaktor).ToString(bPakuvFormat)
    End Sub


    Private Function txtOzn_Izlez() As Boolean
        Return True

    End Function

    ''' <summary>
    ''' F12 in the ozndekl cell opens a picker and puts the chosen value in the cell. When
    ''' DeklArtPoKup is "D", the picker is filtered by article and customer, and a missing customer
    ''' only shows a message.
    ''' </summary>
    Private Sub TxtOzn_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtOzn.KeyDown

        If e.KeyCode <> Keys.F12 Then Exit Sub
        Dim BrojRed As Integer
        Dim frmLoc As frmMatic
        Dim DaliKupUved As Boolean = True
        If TekParam.DeklArtPoKup.Trim = "D" Then
            If txtSifKup.Text.Trim = "" Then
                DaliKupUved = False
                Msg.Por("nevnkup")
            Else
                Dim Filter As String = txtSifArt.Text + "*=" + txtSifKup.Text.Trim()
                frmLoc = New frmMatic("DEKLARTKUPUVACI", Filter, "S")
            End If
        Else
            frmLoc = New frmMatic("DEKLART", txtSifArt.Text, "S")
        End If
        If DaliKupUved Then
            frmLoc.ShowDialog()
            Dim Odb As String = frmLoc.Odbrano
            If Odb <> "" Then
                ' Only the part before the first space is kept. A value starting with a space
                ' (index 0) is kept whole and trimmed.
                BrojRed = Odb.IndexOf(" ")
                If BrojRed > 0 Then Odb = Odb.Split(" "c)(0)
                txtOzn.Text = Odb.Trim
                ' An Enter keystroke is queued so the cell is left as if the user had confirmed
                ' it.
                System.Windows.Forms.SendKeys.Send(Chr(13))

            End If
        End If
    End Sub

    ''' <summary>
    ''' Packages drive quantity: quantity becomes packages times bTekFaktor, so 3 at 12 gives 36.
    ''' When either the package count or the resulting quantity is fractional (2.5 at 12 gives 30)
    ''' and pakuv_dec is not "D", the package field is cleared and the quantity is left as it was.
    ''' </summary>
    Private Function txtPakuv_Izlez() As Boolean
        If txtSifArt.Text.Trim = "" Then Return True
        If bTekFaktor <= 0 Then Return True
        Dim Pakuvanja As Decimal = Konv.TxtVoDec(txtPakuv.Text)
        If Pakuvanja > 0 Then
            Dim Kolic As Decimal = Pakuvanja * bTekFaktor
            If Decimal.Truncate(Pakuvanja) <> Pakuvanja OrElse Decimal.Truncate(Kolic) <> Kolic Then
                If PakuvDec <> "D" Then
                    txtPakuv.Text = ""
                    Return True
                End If
            End If
            txtKolic.Text = Kolic.ToString(bKolicFormat)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Alt plus the numeric-keypad plus key loads the next text from the box's list for the current
    ''' type. SlobTekstG_KeyDown does the same for the other box.
    ''' </summary>
    Private Sub SlobTekst_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SlobTekst.KeyDown
        Const cAlt As Boolean = True
        If e.KeyCode = Keys.Add And e.Alt = cAlt Then
            SlobTekst.SledenLista(txtSifNar.Text.Trim)
            SlobTekst.SelectionLength = 0
        End If
    End Sub
    Private Sub SlobTekstG_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SlobTekstG.KeyDown
        Const cAlt As Boolean = True
        If e.KeyCode = Keys.Add And e.Alt = cAlt Then
            SlobTekstG.SledenLista(txtSifNar.Text.Trim)
            SlobTekstG.SelectionLength = 0
        End If
    End Sub
    ''' <summary>
    ''' True only for a non-empty item list in which every item has quantity exactly 1 and an
    ''' article found with SMatUsl "U". Any other quantity, or a missing article, makes it False.
    ''' </summary>
    Private Function SiteUsluzni() As Boolean
        If MojaDevNar.MatDevNarStavki Is Nothing Then Return False
        Dim UBoundStavki As Integer = UBound(MojaDevNar.MatDevNarStavki)
        If UBoundStavki < 0 Then Return False
        Dim Ind As Integer
        Dim DevKolic As Decimal
        Dim DaliUslug, cSifArt As String
        Dim BazaLok As BazaArtikl, Greska As Greski
        For Ind = 0 To UBoundStavki
            DevKolic = MojaDevNar.MatDevNarStavki(Ind).StKolic
            If DevKolic <> 1 Then Return False
            BazaLok = New BazaArtikl
            cSifArt = MojaDevNar.MatDevNarStavki(Ind).StSifra_Art
            If BazaLok.Podigni(cSifArt, PodigniOpcii.Postoecki, Greska) Then
                If Not BazaLok.SMatUsl = "U" Then Return False
            Else
                Return False
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Shows the current article's weight, taken from SpecDodPolinja, converted by
    ''' BazaArtikl.PresmTezinaZaPrikaz.
    ''' </summary>
    Private Sub PrikTezStavkaEdna()
        lblTezEd.Text = BazaArtikl.PresmTezinaZaPrikaz(bTekTezina).ToString("0.00")
    End Sub
    ''' <summary>
    ''' Sets SegaCeniKomintTend when the ceni_komint_dog setting allows customer prices and
    ''' UnvKomObj reports at least one price entry for this customer.
    ''' </summary>
    Private Sub CistoKom(ByVal SifKup As String)
        SegaCeniKomintTend = False
        If CeniKomintTend = "D" OrElse CeniKomintTend = "V" OrElse CeniKomintTend = "2" Then
            If UnvKomObj.CenKolkuZaKom(SifKup) > 0 Then
                SegaCeniKomintTend = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Decides whether the UnvMater.CenaTendNajdi price applies and sets the indicator label. For a
    ''' listed type (VlIzl "I" with setting "D" or "2", or "V" with "V" or "2"), the lookup result
    ''' always replaces Cena, even when it is 0. Otherwise the lookup runs only when
    ''' SegaCeniKomintTend is set, and only a positive result replaces Cena.
    ''' </summary>
    Private Sub VidiTendCena(ByRef Cena As Decimal, ByVal wSifArt As String)
        Dim DaliPoEdCian As Boolean
        Dim EdCianTekst As String
        Dim ImaTendTip As Boolean = False
        If CeniKomintTend = "D" OrElse CeniKomintTend = "2" Then
            If TendCeniTipd <> "" AndAlso MojaDevNar.VlIzl = "I" AndAlso Array.IndexOf(Of String)(acTendCeniTipd, MojaDevNar.Sifra_Nar) >= 0 Then
                ImaTendTip = True
                GoTo DaliTend
            End If
        End If
        If CeniKomintTend = "V" OrElse CeniKomintTend = "2" Then
            If TendCeniTipd <> "" AndAlso MojaDevNar.VlIzl = "V" AndAlso Array.IndexOf(Of String)(acTendCeniTipd, MojaDevNar.Sifra_Nar) >= 0 Then
                ImaTendTip = True
                GoTo DaliTend
            End If
        End If
        If SegaCeniKomintTend = False Then
            lblTenderska.Text = ""
            lblTenderska.BackColor = Color.WhiteSmoke
            Exit Sub
        End If

DaliTend:
        ' Looks up by article, customer and document date taken from MojaDevNar, so it sees those
        ' values as of their last validation.
        Dim NovaCena As Decimal = UnvMater.CenaTendNajdi(wSifArt, MojaDevNar.Sifra_Kup, MojaDevNar.Datum_Nar, 0, DaliPoEdCian, EdCianTekst, "")
        If NovaCena > 0 OrElse ImaTendTip Then
            Cena = NovaCena
            If NovaCena > 0 Then
                lblTenderska.Text = "tend"
                lblTenderska.BackColor = Color.Pink
            Else
                lblTenderska.Text = ""
                lblTenderska.BackColor = Color.WhiteSmoke
            End If
        Else
            lblTenderska.Text = ""
            lblTenderska.BackColor = Color.WhiteSmoke
        End If
    End Sub
    ''' <summary>
    ''' Scans the 1-based grid rows for the same code in a row other than NaKojaRedica, returning
    ''' True and that row number at the first match. An empty code never matches.
    ''' </summary>
    Private Function ProvIstiArt(ByVal wSifArt As String, ByVal NaKojaRedica As Integer, ByRef KadeDupla As Integer) As Boolean
        Dim indx As Integer
        Dim SifArtVoRedic As String
        If wSifArt = "" Then Return False

        With lstStavki
            For indx = 1 To lstStavki.BrojNaRedici
                SifArtVoRedic = .Pole("sifart", indx)
                If SifArtVoRedic = wSifArt Then
                    If indx <> NaKojaRedica Then
                        KadeDupla = indx
                        Return True
                    End If
                End If
            Next
        End With
        Return False
    End Function
    Private Sub cmdPrevzNar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevzNar.Click
        PrevzOdNar(False)
    End Sub
    ''' <summary>
    ''' Copies a chosen earlier document into a new, unsaved one. It first tries the code as a
    ''' BazaDevNar, and if that is not found, as a BazaNaracki. The customer, term, texts, Sifra_Pat
    ''' and items are copied, plus the currency code for a BazaDevNar source. After that, customer
    ''' prices are applied and the whole mask is refreshed.
    ''' </summary>
    Private Sub PrevzOdNar(ByVal SoReal As Boolean)
        If MojaDevNar.SostObj = SostDataObj.DefiniranOdBaza Then
            MsgBox("Moze da se prevzema samo vo NOV dokument")
            Exit Sub
        End If
        If MojaDevNar.SostObj = SostDataObj.Nedefiniran Then
            MsgBox("Prvo zapocni NOV dokument")
            Exit Sub
        End If
        With MojaDevNar
            Dim SifOe, TipNar, SifNarac As String
            SifOe = .Sifra_oe : TipNar = TekParam.ZemiStr("prof_prevz_dok")
            ' The dialog starts from the current org unit and the prof_prevz_dok type, and returns
            ' the chosen org unit, type and number through the same variables.
            Dim SoOpc As Boolean = Izbor.Opcii("prevz-dok", "OrgEd", SifOe, "OrgEd", 3, "tipdok", TipNar, "TipNarac", 3, "prevz-dok-broj", SifNarac, 8)
            If Not SoOpc Then
                MsgBox("Ne izbra nisto")
                Exit Sub
            End If
            Dim TipPrevz As String = ""
            Dim BazaDevNar As New BazaDevNar
            Dim BazaNar As New BazaNaracki
            Dim PodigniDevNar, PodigniNar As Boolean
            Dim BazaGreska As Greski
            SifOe = SifOe.Trim : TipNar = TipNar.Trim : SifNarac = SifNarac.Trim
            PodigniDevNar = BazaDevNar.Podigni(SifOe, TipNar, SifNarac, PodigniOpcii.Postoecki, BazaGreska)
            If PodigniDevNar Then
                TipPrevz = "U"
            End If
            If TipPrevz = "" Then
                PodigniNar = BazaNar.Podigni(SifOe, TipNar, SifNarac, PodigniOpcii.Postoecki, BazaGreska)
                If Not PodigniNar Then
                    MsgBox("Prof-ra/Naracka " + UnvFormat.OeDokBroj(SifOe, TipNar, SifNarac) + " ne postoi")
                    Return
                Else
                    TipPrevz = "D"
                End If
            End If
            Dim MatStavki() As ArtKolic
            If SoReal AndAlso UnvNarVoDokr.DajRealizNarPoDokr(BazaDevNar.Sifra_oe, BazaDevNar.Sifra_Nar, BazaDevNar.Broj_DevN, MatStavki) Then
            End If
            If TipPrevz = "U" Then
                .Sifra_Kup = BazaDevNar.Sifra_Kup
                .KojaVal = BazaDevNar.KojaVal
                .Rok_Dosp = BazaDevNar.Rok_Dosp
                .TekstPosle = BazaDevNar.TekstPosle
                .TekstPred = BazaDevNar.TekstPred
                .Sifra_Pat = BazaDevNar.Sifra_Pat
                .KopirajStavkiOdDevNar(BazaDevNar)
            Else
                .Sifra_Kup = BazaNar.Sifra_Kup
                .Rok_Dosp = BazaNar.Rok
                .TekstPosle = BazaNar.TekstPosle
                .TekstPred = BazaNar.TekstPred
                .KopirajStavkiOdDomNar(BazaNar)
                .Sifra_Pat = BazaNar.Sifra_Pat
            End If
            ' Customer prices are applied to the copied items before the grid is rebuilt, so the
            ' refreshed rows already show them.
            CistoKom(MojaDevNar.Sifra_Kup)
            If SegaCeniKomintTend Then StaviTendCeni()

            ' The grid is cleared and collapsed, then MojaDevNar_DodeliOdObj reloads every control
            ' and the grid from the object.
            StavkiOdPocetok()
            MojaDevNar_DodeliOdObj()
            ActiveControl = txtSifKup
            ' The source rate goes into txtKurs after the refresh, because MojaDevNar_DodeliOdObj
            ' sets txtKurs from MojaDevNar.Kurs. The object receives it only when txtKurs is
            ' validated.
            If TipPrevz = "U" Then txtKurs.Text = Konv.ObjVoStr(BazaDevNar.Kurs)
        End With
    End Sub
    ''' <summary>
    ''' Runs over every item in the object, and where VidiTendCena yields a positive price, it
    ''' overwrites StDevCena. Items with no such price keep their current price.
    ''' </summary>
    Private Sub StaviTendCeni()
        If MojaDevNar.MatDevNarStavki Is Nothing Then Exit Sub
        Dim Indx, Cena As Integer
        Dim DevStav() As DevFraStavki

        For Cena = 0 To UBound(MojaDevNar.MatDevNarStavki)
            DevStav = MojaDevNar.MatDevNarStavki
            Indx = Cena
            Dim TendCena As Decimal = 0
            VidiTendCena(TendCena, DevStav(Indx).StSifra_Art)
            If TendCena > 0 Then DevStav(Indx).StDevCena = TendCena
        Next
    End Sub
    ''' <summary>
    ''' Empties the grid to a single blank row and collapses the panel.
    ''' </summary>
    Public Sub StavkiOdPocetok()
        With lstStavki
            .PocniCrtanje()
            .BrisiLista()
            .DodajRedica()
            .ZavrsiCrtanje()
            .Pocni()
        End With
        NazadStavki()
    End Sub

    Private Sub txtSifraPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraPat.Validated
        MojaDevNar.Sifra_Pat = txtSifraPat.Text
    End Sub

    Private Sub txtParitet_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtParitet.Validated
        MojaDevNar.Paritet = txtParitet.Text
    End Sub

    Private Sub txtIzn_Prevoz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIzn_Prevoz.Validated
        MojaDevNar.Izn_Prevoz = Konv.ObjVoDec(txtIzn_Prevoz.Text)
    End Sub

    Private Sub txtUsl_Plakanje_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUsl_Plakanje.Validated
        MojaDevNar.Usl_Plakanje = txtUsl_Plakanje.Text
    End Sub
    Private Sub txtDat_Ocek_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDat_Ocek.Validated
        MojaDevNar.Dat_Ocek = txtDat_Ocek.Value
    End Sub
    ''' <summary>
    ''' Checking the box enables the date and writes the flag into MojaDevNar. When the user checks
    ''' it while the date was disabled and no load is in progress, the date is set to today and
    ''' stored as well.
    ''' </summary>
    Private Sub chkDat_Ocek_Dali_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDat_Ocek_Dali.CheckedChanged
        MojaDevNar.Dat_Ocek_Dali = chkDat_Ocek_Dali.Checked
        Dim dateEnabled As Boolean = txtDat_Ocek.Enabled
        txtDat_Ocek.Enabled = chkDat_Ocek_Dali.Checked
        If bSeLoadira = False AndAlso dateEnabled = False AndAlso MojaDevNar.Dat_Ocek_Dali = True Then
            txtDat_Ocek.Value = DateTime.Today
            txtDat_Ocek_Validated(Nothing, Nothing)
        End If
    End Sub
End Class
