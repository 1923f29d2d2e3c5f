' A Windows form for entering and editing a document held in a BazaDokr object. The header holds
' organisational unit, document type and number, client, contract, remark, salesperson and date;
' below it is an editable item grid with gross, tare, net, shrinkage, quantity, price and amount.
' Header controls write back to the object on Validated, and the object's DodeliOdObj event
' refills the controls and rebuilds the grid. Leaving a weight, shrinkage or price cell recomputes
' net, quantity and amount, and a row change refreshes article data and the totals. Before a save,
' DrugoProveriAkc rebuilds the items from the grid through ProveriStavki, which appends summed
' packaging items; those packaging articles are hidden again whenever the grid is refilled.
Imports ADODB
Public Class MaskOtkup
    Inherits WTrgP.MaskOpst

    ''' <summary>
    ''' Fixed form height and width passed to OpstiPodatociForma in NacrtajEkran.
    ''' </summary>
    Const SirinaForma As Integer = 1100, VisinaForma As Integer = 620

    ''' <summary>
    ''' Date offered for a new document. It starts as today and is replaced by the date of each
    ''' document that passes DrugoProveriAkc, so consecutive new documents keep the last accepted
    ''' date.
    ''' </summary>
    Private bPoslDat As DateTime = DateTime.Today
    Private bKojaPodMaska As String
    ''' <summary>
    ''' Document type put in the type field for new or undefined documents, and whenever the typed
    ''' type is blank or not listed in DozvTipDokOtkup.
    ''' </summary>
    Private bDefTipDok As String = "8"
    ''' <summary>
    ''' Decimal places for rounding quantity, amount and the withheld personal tax total, read from
    ''' the parameter store once per form instance.
    ''' </summary>
    Private bZaokrKolic As Integer = TekParam.ZemiInt("zaokr_kolic"), bZaokrIznos As Integer = TekParam.ZemiInt("zaokr_iznos"), bZaokrPers As Integer = TekParam.ZemiInt("zaokr_pers")
    ''' <summary>
    ''' Percentages used by ProveriStavki for clients of type "2". The price is first reduced by
    ''' bProcOslPDan, and bProcPerDan is then taken of the remainder.
    ''' </summary>
    Private bProcOslPDan As Decimal = Konv.ObjVoDec(TekParam.ZemiStr("ProcOslPDan")), bProcPerDan As Decimal = Konv.ObjVoDec(TekParam.ZemiStr("Proc_PD1"))
    Private KonfSirPakuv As Integer = 50
    ''' <summary>
    ''' Document being edited; its DodeliOdObj event refills the header and the grid.
    ''' </summary>
    Public WithEvents MojDokrOtkup As BazaDokr
    ''' <summary>
    ''' One-shot timer, created only by the constructor that receives the key values from a calling
    ''' form.
    ''' </summary>
    Private WithEvents bTimer As System.Windows.Forms.Timer

    ''' <summary>
    ''' Factor between package count and quantity for the current article, set by the lookup in
    ''' SpecDodPolinja. PresmPakuv and txtPakuv_Izlez do nothing while it is zero or less.
    ''' </summary>
    Private bTekFaktor As Decimal = 0
    ''' <summary>
    ''' Number formats for the package, quantity, price and total fields; they are assigned only in
    ''' PostaviNumParam.
    ''' </summary>
    Private bKolicFormat As String, bPakuvFormat As String, bCenaFormat As String, bSumaFormat As String

    ''' <summary>
    ''' True while focus is in one of the grid editors and False while it is in a header field, set
    ''' by the Enter handlers added in DodajHandleri. The function keys and MozePreviewNavig act on
    ''' it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' Resource source for the grid column titles and the totals labels.
    ''' </summary>
    Dim resMat As ResN = ResNasi.ResMatDaj

    ''' <summary>
    ''' Set to "N" in NacrtajEkran, which keeps PresmPakuv from writing the package count.
    ''' </summary>
    Dim PakuvMaska As String

    ''' <summary>
    ''' Key values handed over by a calling form; bTimer_Tick writes them into the key fields.
    ''' </summary>
    Private bOdnadvorSifOe As String, bOdnadvorSifDok As String, bOdnadvorBrDok As String
    ''' <summary>
    ''' Form that PoDisposeSredi reactivates when this one is disposed.
    ''' </summary>
    Private bPovikanOdForm As System.Windows.Forms.Form
    ''' <summary>
    ''' Article codes read from the KatAmb table at load. DodeliMatStavki leaves rows with these
    ''' codes out of the grid, because ProveriStavki rebuilds such items from the package counts on
    ''' each check.
    ''' </summary>
    Private wSiteAmbArt() As String

    ''' <summary>
    ''' When not blank, this supplier code is stamped on every ordinary item built by ProveriStavki.
    ''' </summary>
    Dim DobavZaOtkup As String = TekParam.ZemiStr("DobavZaOtkup").Trim
    ''' <summary>
    ''' First contract number entered on a new document in this form. DodeliOdObj shows it again on
    ''' later new documents, so it need not be retyped.
    ''' </summary>
    Dim bBeseDogovor As String = ""
    ''' <summary>
    ''' Comma-separated list of document types accepted in the type field. Entries are compared with
    ''' the typed text exactly, so a space after a comma stops that entry from matching.
    ''' </summary>
    Dim DozvTipDokOtkup As String = TekParam.ZemiStr("dozvtipdokotkup").Trim


    ''' <summary>
    ''' Opens the form for a document chosen elsewhere. After the usual set-up it keeps the three
    ''' key values and the calling form, then starts a 300 ms timer whose single tick fills in the
    ''' keys once the form is running.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaDokr, ByVal AktMoznost As String, ByVal wKojaPodMaska As String, _
    ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrDok As String, _
    ByVal wPovikanOdForm As System.Windows.Forms.Form)

        ' The base constructor runs before InitializeComponent and CistNov, which create the
        ' controls and bind the document object.
        MyBase.New(LokObj, True, AktMoznost)
        '
        ' Required for Windows Form Designer support
        '
        InitializeComponent()
        CistNov(LokObj, wKojaPodMaska)
        bOdnadvorSifOe = wSifOe : bOdnadvorSifDok = wSifDok : bOdnadvorBrDok = wBrDok
        bPovikanOdForm = wPovikanOdForm

        bTimer = New Timer
        bTimer.Interval = 300
        bTimer.Enabled = True

    End Sub


    ''' <summary>
    ''' Plain constructor with no key values and no timer: the form opens empty and bPovikanOdForm
    ''' stays Nothing.
    ''' </summary>
    Sub New(ByVal LokObj As BazaDokr, ByVal AktMoznost As String, ByVal wKojaPodMaska As String)
        MyBase.New(LokObj, True, AktMoznost)
        '
        ' Required for Windows Form Designer support
        '
        InitializeComponent()
        CistNov(LokObj, wKojaPodMaska)
    End Sub

    ''' <summary>
    ''' Shared by both constructors. MojDokrOtkup is declared WithEvents, so assigning it here also
    ''' hooks MojDokrOtkup_DodeliOdObj.
    ''' </summary>
    Private Sub CistNov(ByVal LokObj As BazaDokr, ByVal wKojaPodMaska As String)

        MojDokrOtkup = LokObj
        bKojaPodMaska = wKojaPodMaska

    End Sub


    ''' <summary>
    ''' Lays out the header in two group boxes and marks the key fields, then builds the item grid
    ''' and its totals inside pnlStavki. The order of the DodPole calls sets the field order on
    ''' screen.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim wTOOLTIP As New System.Windows.Forms.ToolTip
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("qwe", VisinaForma, TekProm.fontTekNum, 9, SirinaForma)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        'Top Row Data

        DodPoleOpis("punkt", 3, Me.lblSifOE, txtSifOe, Me.lblImeOrg, 30)
        DodPoleOpis("m-SifDok", 4, lblSifDok, txtSifDok, lblImeDok, 30)

        DodPole("m-brdok", 6, Me.lblBrDok, txtBrDok)

        ZavrsiGroup(800)

        NovGroup(grboxDrugo)
        DodPoleOpis("mp-Sifra_dob", 6, Me.lblSifKup, txtSifKup, Me.lblImeKup, 10)
        ' A field used only to show the client details line filled by DetaliKup; AutoSize lets
        ' that text run its full length.
        DodPole("prazen", 30, Me.lblImeKlient, lbltxtImeKlient)
        lbltxtImeKlient.AutoSize = True

        DodPole("m-brotklista", 12, lblDogovor, txtDogovor)

        DodPoleDesno("kat-parcela", 20, Me.lblZabel, txtZabel)
        Me.lblZabel.AutoSize = True
        ' Moves the remark box 60 pixels right after DodPoleDesno has placed it, leaving room for
        ' the auto-sized label.
        Me.txtZabel.Location = New System.Drawing.Point(Me.txtZabel.Left + 60, Me.txtZabel.Top)

        '
        DodPoleOpis("p-komerc", 4, lblSifra_Pat, txtSifra_Pat, lblImePat, 9)
        DodPole("m-datpriem", 10, Me.lblDatOtv, txtDatumDok)
        ZavrsiGroup(800)

        ' These three fields hold the unit, document type and number that BazaDokr.Podigni takes
        ' to identify a document.
        txtSifOe.DelOdKluc = True
        txtBrDok.DelOdKluc = True
        txtSifDok.DelOdKluc = True

        PakuvMaska = "N"

        ''''Grid
        OtvoriLista(pnlStavki)
        ''''

        Me.Controls.Add(pnlStavki)

    End Sub

    '---
    Private Sub bTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        ' The timer is stopped first so the tick runs only once. The key fields then get the
        ' handed-over values, and two Enter keystrokes go to the focused control as if the user
        ' had confirmed the entry. Any error is swallowed, so a failed hand-over leaves an
        ' ordinary empty form.
        bTimer.Enabled = False
        Try
            txtSifOe.Text = bOdnadvorSifOe
            txtSifDok.Text = bOdnadvorSifDok
            txtBrDok.Text = bOdnadvorBrDok
            SendKeys.Send(ChrW(13) + ChrW(13))

        Catch ex As Exception
        End Try

    End Sub
    '---

    Protected Overrides Function MozeKopceNavig() As Boolean
        ' Answers False to the base form's navigation-button query; MozeKopcePregled below does
        ' the same for the preview button.
        Return False
    End Function


    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Runs at load. The packaging list is filled here because DodeliMatStavki walks wSiteAmbArt.
    ''' Focus starts on the unit field and the type field gets the default; the two group boxes are
    ''' then raised by 20 and 30 pixels.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        EnabDisab()
        OderdAmbArtikli()

        MeniLevo.DeaktLevo()
        Me.ActiveControl = txtSifOe

        txtSifDok.Text = bDefTipDok
        grboxOsn.Top = grboxOsn.Top - 20
        grboxDrugo.Top = grboxDrugo.Top - 30

    End Sub

    Private Sub EnabDisab()

    End Sub

    ''' <summary>
    ''' Reads every Sifra_Amb value that sp_Matic_Pregled returns for table KatAmb into wSiteAmbArt,
    ''' growing the array by one slot per row. On failure the reader is closed if possible and the
    ''' message is shown; the array keeps whatever rows were read before the error.
    ''' </summary>
    Private Sub OderdAmbArtikli()

        Dim i As Integer = -1

        Dim DRc As SqlClient.SqlDataReader
        Dim cmd As New SqlClient.SqlCommand

        Try
            ' With i at -1 this creates a zero-length array. If no rows come back, GetUpperBound
            ' returns -1 and the search loop in DodeliMatStavki runs zero times.
            ReDim wSiteAmbArt(i)

            With cmd

                .Connection = cn
                .CommandType = CommandType.StoredProcedure

                .CommandText = "sp_Matic_Pregled"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "KatAmb"))

                DRc = .ExecuteReader
            End With

            With DRc


                Do While .Read()
                    i = i + 1
                    ReDim Preserve wSiteAmbArt(i)
                    wSiteAmbArt(i) = Convert.ToString(.Item("Sifra_Amb"))
                Loop

                .Close()

            End With

        Catch ex As Exception
            Try
                DRc.Close()
            Catch ex3 As Exception
            End Try
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Clears the document object and refills every control from it, so the form shows a fresh
    ''' document. Focus goes back to the unit field only if that field can take it.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojDokrOtkup.Odnovo()
        MojDokrOtkup_DodeliOdObj()
        If txtSifOe.Visible AndAlso txtSifOe.Enabled Then _
        Me.ActiveControl = txtSifOe
    End Sub

    ''' <summary>
    ''' Copies the document object into the header, then rebuilds the grid. The name labels are
    ''' cleared here and filled again by their own lookups. For new documents the date and type come
    ''' from the form's remembered values instead of the object.
    ''' </summary>
    Private Sub MojDokrOtkup_DodeliOdObj() Handles MojDokrOtkup.DodeliOdObj
        With MojDokrOtkup
            txtSifOe.Text = .Sifra_oe : txtBrDok.Text = .Broj_dok : txtSifDok.Text = .Sifra_dok
            txtDatumDok.Value = .Datum_dok
            txtSifKup.Text = .Sifra_Kup
            txtZabel.Text = .Opis

            ' Documents loaded from the database show their stored contract field; new or
            ' undefined ones show the contract remembered from the first new document.
            If MojDokrOtkup.SostObj = SostDataObj.DefiniranOdBaza Then txtDogovor.Text = .Ispratnica Else txtDogovor.Text = bBeseDogovor
            txtSifra_Pat.Text = .Sifra_Pat

            lblImeOrg.Text = "" : lblImeKup.Text = ""
            lblImePat.Text = "" : lbltxtImeKlient.Text = ""

            ' This is a single-line If, so both the date assignment and the call to
            ' txtDatumDok_Validated run only for a new document. The remembered date is therefore
            ' also written back into the object.
            If MojDokrOtkup.SostObj = SostDataObj.DefiniranNov Then _
                txtDatumDok.Value = bPoslDat : txtDatumDok_Validated(Nothing, Nothing)
            If MojDokrOtkup.SostObj = SostDataObj.DefiniranNov OrElse MojDokrOtkup.SostObj = SostDataObj.Nedefiniran Then _
                txtSifDok.Text = bDefTipDok
            '---
        End With
        ' The grid is rebuilt only after the header, from the object's current Stavki.
        DodeliMatStavki()
        EnabDisab()

    End Sub
    ''' <summary>
    ''' Fills the grid from MojDokrOtkup.Stavki in array order, skipping items with no article code
    ''' and packaging articles listed in wSiteAmbArt, then adds one empty row for new input. Each
    ''' row follows the column order set in OtvoriLista: sifart, imeart, edm, pakuv, bramb, bruto,
    ''' tara, neto, kalo, kalokolic, kolic, cena, iznos. The pakuv cell always gets the empty
    ''' LoToken.
    ''' </summary>
    Private Sub DodeliMatStavki()
        Dim wArray As String()
        Dim Stavki() As Stavr = MojDokrOtkup.Stavki
        Dim i As Integer, StUB, J As Integer
        Dim wVkProdCena As String
        Dim wTara As String, WKaloProc As String, WKaloKolic As String
        Dim wBruto As String, wNeto As String
        Dim LoToken As String = ""
        Dim wIznosProd As String

        ' A document without items gives an upper bound of -1, so only the empty trailing row is
        ' drawn.
        If Stavki Is Nothing Then StUB = -1 Else StUB = Stavki.GetUpperBound(0)
        lstStavki.PocniCrtanje() : lstStavki.BrisiLista()
        Dim wIma As Boolean
        For i = 0 To StUB
            If Stavki(i).STSifra_Art <> "" Then
                wIma = False
                ' Linear search over the packaging codes; one match is enough to hide the row.
                For J = 0 To wSiteAmbArt.GetUpperBound(0)
                    If Stavki(i).STSifra_Art = wSiteAmbArt(J) Then wIma = True
                Next
                If Not wIma Then
                    ' The amount is recomputed from quantity and stock price rounded to two
                    ' places, e.g. 12.5 × 30.40 = 380.00, rather than read from the item.
                    Dim Iznos As Decimal = Math.Round(Stavki(i).STKolic * Stavki(i).STMagCena, 2)
                    wIznosProd = Iznos.ToString
                    ' Gross weight and shrinkage quantity are decoded from the packed STImeMat
                    ' text. The tare comes from STAlt_Kolic and the shrinkage percent from
                    ' STKaloProc, the fields where ProveriStavki stored them.
                    DePakKolic(Stavki(i).STImeMat, Stavki(i).STAlt_Kolic, Stavki(i).STKaloProc, wBruto, wNeto, wTara, WKaloProc, WKaloKolic)
                    wVkProdCena = Stavki(i).STMagCena.ToString("0.######")
                    wArray = New String() {Stavki(i).STSifra_Art, Stavki(i).STImeArt, Stavki(i).STSEdmera, LoToken, Stavki(i).STBrAmbal.ToString, _
                    wBruto, wTara, wNeto, WKaloProc, WKaloKolic, Stavki(i).STKolic.ToString, wVkProdCena, wIznosProd}
                    lstStavki.DodajRedica(wArray)
                End If
            End If
        Next
        'Add EOF
        lstStavki.DodajRedica()
        ' Ends drawing without moving focus into the grid.
        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()
    End Sub

    ''' <summary>
    ''' Each header Validated handler writes its control straight back to the document object, so
    ''' the object is current before DrugoProveriAkc reads it.
    ''' </summary>
    Private Sub txtZabel_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtZabel.Validated
        MojDokrOtkup.Opis = txtZabel.Text
    End Sub

    Private Sub txtDogovor_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtDogovor.Validated
        MojDokrOtkup.Ispratnica = txtDogovor.Text
        ' Only the first contract number typed on a new document is remembered; later edits change
        ' the document but not bBeseDogovor.
        If MojDokrOtkup.SostObj = SostDataObj.DefiniranNov AndAlso bBeseDogovor = "" Then bBeseDogovor = txtDogovor.Text
    End Sub

    Private Sub txtSifra_Pat_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtSifra_Pat.Validated
        MojDokrOtkup.Sifra_Pat = txtSifra_Pat.Text
    End Sub
    Private Sub txtSifKup_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtSifKup.Validated
        MojDokrOtkup.Sifra_Kup = txtSifKup.Text
        ' The client details line, and the remark field when it is empty, are refreshed for the
        ' new code.
        DetaliKup(MojDokrOtkup.Sifra_Kup)
    End Sub

    Private Sub txtBrDok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Enter
    End Sub

    ''' <summary>
    ''' Prints as many copies as the user asks for in the pec-dokumenti/kolku-beleski options
    ''' dialog; nothing is printed if that call returns False. An ArithmeticException triggers one
    ''' immediate retry of that copy, and a failure during the retry is not handled by this Try. Any
    ''' other error is shown, and the loop goes on with the next copy.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        Dim kolku As Integer = 1, j As Integer
        Dim wStranica As String = "P"
        If Izbor.Opcii("pec-dokumenti", "kolku-beleski", kolku) Then
            ' Lets the form repaint after the dialog closes, before printing starts.
            System.Windows.Forms.Application.DoEvents()
            For j = 1 To kolku
                Try
                    IzvOtkup.OtkupnaBeleska(wStranica, Konv.ObjVoInt(txtSifOe.Text), Konv.ObjVoInt(txtSifDok.Text), _
                    Konv.ObjVoInt(MojDokrOtkup.Broj_dok))

                Catch ex As ArithmeticException
                    IzvOtkup.OtkupnaBeleska(wStranica, Konv.ObjVoInt(txtSifOe.Text), Konv.ObjVoInt(txtSifDok.Text), _
                    Konv.ObjVoInt(MojDokrOtkup.Broj_dok))

                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Greska pri pecatenje-izlez")
                End Try
            Next
        End If
    End Sub

    Private Sub txtSifOe_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOe.Enter
        If txtSifOe.Text.Trim = "" Then
        End If

    End Sub

    ''' <summary>
    ''' Check run before the document is accepted. It requires a known client, rebuilds the item
    ''' array from the grid, and stores the withheld tax and the totals. A document that already has
    ''' a non-zero Broj_nal is let through only after that is undone. Returns False to stop, after a
    ''' message.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim WGRESKI As WTrgP.Greski
        Dim bKomentCena As String = ""
        Dim LokKom As New BazaKomint

        Dim wTipLice As String, wNasocnoDDV As String, wVremenskaStapka As String
        Dim wSumPers As Decimal

        If MojDokrOtkup.Sifra_Kup = "" Then _
        MsgBox("Ne e vnesen " + lblSifKup.Text) : Return False

        ' The client's Priv_Lice value selects the tax handling in ProveriStavki: "4" or blank,
        ' "2", or anything else.
        If Not LokKom.Podigni(MojDokrOtkup.Sifra_Kup, PodigniOpcii.Postoecki, WGRESKI) Then MsgBox("Nepoznat " + lblSifKup.Text) : Return False
        wTipLice = LokKom.Priv_Lice.Trim

        ' The three flags come back by position into ProveriStavki's wDanDokCena, wDanMagCena and
        ' wKodDanok. So wNasocnoDDV, wVremenskaStapka and bKomentCena here carry those values, in
        ' that order, to NajdiSmestiZbirovi.
        If Not ProveriStavki(wTipLice, wNasocnoDDV, wVremenskaStapka, bKomentCena, wSumPers) Then Return False

        ' For example, a total of 12.3456 with bZaokrPers 2 stores 12.35. The percentage is stored
        ' only when some tax was withheld; otherwise it is 0.
        MojDokrOtkup.Plat_PerDan = Math.Round(wSumPers, bZaokrPers)

        If wSumPers <> 0 Then MojDokrOtkup.Proc_PerDan = bProcPerDan Else MojDokrOtkup.Proc_PerDan = 0

        '---
        MojDokrOtkup.Kto = BazaTipDok.PrvoKonto(MojDokrOtkup.Sifra_dok)

        MojDokrOtkup.NajdiSmestiZbirovi(wNasocnoDDV, wVremenskaStapka, bKomentCena)

        ' Remembered so the next new document starts on this date.
        bPoslDat = MojDokrOtkup.Datum_dok

        With MojDokrOtkup
            ' For such a document ObrOtvKniz.OtvKniz is called, and the document is then read
            ' again from the database. The check goes on only if that fresh copy has Broj_nal 0,
            ' in which case the in-memory value is cleared too. A failed reload leaves Pom True,
            ' and the check fails.
            If .SostObj = SostDataObj.DefiniranOdBaza AndAlso .Broj_nal <> 0 Then
                Dim Zatv As Boolean, BrNalog As Integer
                Dim OtvKnizPar As New OpstTextBox
                Zatv = ObrOtvKniz.OtvKniz(.Sifra_oe, .Sifra_dok, Konv.TxtVoInt(.Broj_dok), Konv.TxtVoInt(.Broj_dok), _
                .Sifra_prim, .Imadodatna, OtvKnizPar, True, BrNalog)

                Dim LokDok As New BazaDokr, Pom As Boolean = True
                Dim GreskiDok As WTrgP.Greski

                If LokDok.Podigni(.Sifra_oe, .Sifra_dok, .Broj_dok, "", "", PodigniOpcii.Postoecki, GreskiDok) Then
                    If LokDok.Broj_nal = 0 Then Pom = False : MojDokrOtkup.Broj_nal = 0
                End If

                If Pom Then MsgBox("Greska pri odazzuriranje na dokumentot") : Return False
            End If
        End With
        '+++

        Return True

    End Function
    '+++
    Private Function ProveriStavki(ByVal wTipLice As String, ByRef wDanDokCena As String, ByRef wDanMagCena As String, ByRef wKodDanok As String, ByRef wSumPersDanok As Decimal) As Boolean
        ' Turns the grid rows into a new Stavr array for the document, reading rows 1 to
        ' BrojNaRedici and skipping rows with no code. It returns the price flags, the tax code
        ' and the withheld-tax total through the ByRef parameters, and it always returns True.
        ' Package counts are summed per packaging article and appended as zero-priced items after
        ' the ordinary ones.
        Dim j As Integer, m As Integer

        '---
        Dim StUBRed As Integer = lstStavki.BrojNaRedici
        Dim st As Integer, k As Integer
        Dim Stavki(-1) As Stavr

        '---
        Dim Pers As Decimal

        Dim WListaNaArt(-1) As ArtKolic
        Dim PUbArtKol As Integer = -1
        Dim ImaRabDDV As Boolean

        ImaRabDDV = False

        ' These are the defaults for any client type other than "4", blank or "2": both price
        ' flags "N" and tax code "C". Type "4" or blank gets flags "D" and an empty tax code; type
        ' "2" keeps the defaults and turns on the withheld tax.
        wDanDokCena = "N" : wDanMagCena = "N" : wKodDanok = "C"
        If wTipLice = "4" OrElse wTipLice = "" Then
            wKodDanok = "" : wDanDokCena = "D" : wDanMagCena = "D"
        ElseIf wTipLice = "2" Then : ImaRabDDV = True : End If
        ' The packaging totals list starts empty, with upper bound -1.
        wSumPersDanok = 0 : PUbArtKol = -1 : ReDim WListaNaArt(PUbArtKol)
        If StUBRed > 0 Then
            ' Sized to the row count plus one; the ReDim after the loops trims the slots that were
            ' not used.
            ReDim Stavki(StUBRed)
            Dim CenaOsn As Decimal, PTar As String
            Dim BrAmbMagKol As String
            st = -1

            For j = 0 To StUBRed - 1

                If lstStavki.Pole("sifart", j + 1).Trim <> "" Then
                    st = st + 1
                    k = st
                    ' st counts only rows with an article code, so blank rows leave no gaps and
                    ' STRBr numbers the items 1, 2, 3 in order.
                    Stavki(k).STRBr = st + 1 : Stavki(k).STVlIzl = "V"
                    Stavki(k).STSifra_Art = lstStavki.Pole("sifart", j + 1).Trim
                    Stavki(k).STKolic = Konv.TxtVoDec(lstStavki.Pole("kolic", j + 1))
                    Stavki(k).STDanDokCena = wDanDokCena : Stavki(k).STDanMagCena = wDanMagCena
                    ' Besides the tariff and tax percent, this lookup returns in BrAmbMagKol the
                    ' packaging article tied to this article, blank when there is none.
                    UnvMater.NajdiCeniITar(txtSifOe.Text, Stavki(k).STSifra_Art, 0, PTar, CenaOsn, "", "", "", BrAmbMagKol, "")
                    '---
                    Stavki(k).STPTar = PTar : Stavki(k).STPOsn = CenaOsn
                    ' With tax code "C" the carried-over percentage is zero; otherwise it equals
                    ' the article's percentage.
                    If wKodDanok = "C" Then Stavki(k).STPOsnPren = 0 Else Stavki(k).STPOsnPren = Stavki(k).STPOsn
                    Stavki(k).STMagCena = Konv.TxtVoDec(lstStavki.Pole("cena", j + 1))
                    If ImaRabDDV Then
                        ' For example, price 100 with bProcOslPDan 20 and bProcPerDan 15 gives 100
                        ' × 0.80 × 0.15 = 12. The document price becomes 88, and 12 × quantity is
                        ' added to the tax total.
                        Pers = Stavki(k).STMagCena * (1 - bProcOslPDan / 100) * bProcPerDan / 100
                    Else : Pers = 0
                    End If
                    '---
                    Stavki(k).STDokCena = Stavki(k).STMagCena - Pers

                    '---
                    wSumPersDanok = wSumPersDanok + Stavki(k).STKolic * Pers

                    If wDanMagCena = "D" Then
                        ' When the stock price includes tax, the tax is taken back out for the
                        ' purchase price: 118 at an 18 percent rate gives 100.
                        Stavki(k).STNabCena = Stavki(k).STMagCena / (1 + Stavki(k).STPOsn / 100)
                    Else
                        Stavki(k).STNabCena = Stavki(k).STMagCena
                    End If

                    Stavki(k).STKod_Danok = "D" : Stavki(k).STTros = "" : Stavki(k).STKontrSer = "" : Stavki(k).STUces = 0
                    Stavki(k).STCenaIznos = "N" : Stavki(k).STDobav = ""
                    If DobavZaOtkup <> "" Then Stavki(k).STDobav = DobavZaOtkup

                    ' Tare is kept in STAlt_Kolic and the package count is rounded to a whole
                    ' number. Gross and shrinkage quantity go into STImeMat through PakKolic, and
                    ' DePakKolic reads them back when the grid is refilled.
                    Stavki(k).STKaloProc = Konv.TxtVoDec(lstStavki.Pole("kalo", j + 1))
                    Stavki(k).STAlt_Kolic = Konv.TxtVoDec(lstStavki.Pole("tara", j + 1))
                    Stavki(k).STBrAmbal = Math.Round(Konv.TxtVoDec(lstStavki.Pole("bramb", j + 1)), 0)
                    PakKolic(Stavki(k).STImeMat, Stavki(k).STKaloProc, Konv.TxtVoDec(lstStavki.Pole("bruto", j + 1)), _
                    Konv.TxtVoDec(lstStavki.Pole("neto", j + 1)), Konv.TxtVoDec(lstStavki.Pole("kalokolic", j + 1)))
                    Stavki(k).STEdMera = ""
                    ' Package counts are totalled per packaging article: rows with 10 and 5
                    ' packages of the same packaging article add up to one entry of 15. After the
                    ' search, m points at the match, or at the new entry when none was found.
                    If BrAmbMagKol <> "" Then
                        Dim ima As Boolean = False
                        For m = 0 To PUbArtKol
                            If WListaNaArt(m).Sifra_Art = BrAmbMagKol Then ima = True : Exit For
                        Next
                        If Not ima Then
                            PUbArtKol += 1
                            ReDim Preserve WListaNaArt(PUbArtKol)
                            WListaNaArt(PUbArtKol).Sifra_Art = BrAmbMagKol
                            WListaNaArt(PUbArtKol).Kolic = 0
                            m = PUbArtKol
                        End If
                        WListaNaArt(m).Kolic = WListaNaArt(m).Kolic + CInt(Math.Round(Konv.TxtVoDec(lstStavki.Pole("bramb", _
                        j + 1)), 0))
                    End If
                End If
            Next
            ' Each packaging total becomes an item with zero prices and empty extra fields,
            ' numbered after the ordinary items. The array grows only when st passes its current
            ' upper bound.
            If PUbArtKol > -1 Then
                For m = 0 To PUbArtKol
                    st = st + 1
                    If st >= StUBRed Then ReDim Preserve Stavki(st)
                    k = st
                    Stavki(k).STRBr = st + 1 : Stavki(k).STVlIzl = "V"
                    Stavki(k).STSifra_Art = WListaNaArt(m).Sifra_Art
                    Stavki(k).STKolic = WListaNaArt(m).Kolic
                    Stavki(k).STDanDokCena = wDanDokCena : Stavki(k).STDanMagCena = wDanMagCena
                    Call UnvMater.NajdiCeniITar(txtSifOe.Text, WListaNaArt(m).Sifra_Art, 0, PTar, CenaOsn, "", "", "")
                    Stavki(k).STPTar = PTar : Stavki(k).STPOsn = CenaOsn
                    If wKodDanok = "C" Then Stavki(k).STPOsnPren = 0 Else Stavki(k).STPOsnPren = Stavki(k).STPOsn
                    Stavki(k).STMagCena = 0 : Stavki(k).STDokCena = 0 : Stavki(k).STNabCena = 0
                    Stavki(k).STKod_Danok = "D" : Stavki(k).STTros = "" : Stavki(k).STKontrSer = "" : Stavki(k).STUces = 0
                    Stavki(k).STCenaIznos = "N" : Stavki(k).STDobav = "" : Stavki(k).STKaloProc = 0
                    Stavki(k).STAlt_Kolic = 0 : Stavki(k).STBrAmbal = 0 : Stavki(k).STImeMat = "" : Stavki(k).STEdMera = ""
                Next m
            End If
            ' Trims the array to the items actually filled; with no filled rows st is -1 and the
            ' array is empty.
            ReDim Preserve Stavki(st)
        End If
        ' Replaces the document's items as a whole, including when the grid has no rows.
        MojDokrOtkup.Stavki = Stavki

        Return True
    End Function

    '---
    Private Sub CistoVnesi(ByVal wPrikazi As Boolean)
        If wPrikazi Then
            Me.ActiveControl = txtSifArt
        Else
            Me.ActiveControl = txtSifKup
        End If
    End Sub
    '-----------------------------------
    '+++
    Private Sub OtvoriLista(ByVal VoPanel As System.Windows.Forms.Panel)
        ' Builds the item grid inside the given panel: fonts, editor controls, thirteen columns
        ' and their exit callbacks. The column order here is the order DodeliMatStavki fills rows
        ' in, and the column keys are the names Pole reads elsewhere.
        Dim wVelFont As Integer = 12
        Dim wFontTEK As System.Drawing.Font, wFontTEKR As System.Drawing.Font, wFontNum As System.Drawing.Font
        wFontTEK = New System.Drawing.Font(TekProm.fontTek, wVelFont)
        wFontTEKR = New System.Drawing.Font(TekProm.fontTek, wVelFont)
        wFontNum = New System.Drawing.Font(TekProm.fontTekNum, wVelFont)

        VoPanel.Location = New System.Drawing.Point(0, 240)
        VoPanel.Size = New System.Drawing.Size(1050, 300)

        txtSifArt.Font = wFontNum
        txtImeArt.Font = wFontTEKR
        txtEdM.Font = wFontTEKR
        txtKolic.Font = wFontNum
        txtPakuv.Font = wFontNum
        txtCena.Font = wFontNum
        txtIznos.Font = wFontNum
        txtBrAmb.Font = wFontNum
        txtBruto.Font = wFontNum
        txtTara.Font = wFontNum
        txtNeto.Font = wFontNum
        txtKalo.Font = wFontNum
        txtKaloKolic.Font = wFontNum
        ' When article names use Latin script, the name editor switches to the numeric-field font
        ' at the same size.
        If TekParam.P_KirLatImeArt = "L" Then txtImeArt.Font = New System.Drawing.Font(TekProm.fontTekNum, txtImeArt.Font.Size)

        lstStavki = New WTrgP.NasLstEd(ModPrv.resTek.GetStrRob("meni-art"), 0, 0, 1050, 242, Nothing, True, wFontTEK, wFontTEKR)

        lstStavki.MozeBrisenjeRed = True

        With lstStavki
            .PocniCrtanje()
            .SpecFontKoloni = True
            ' The fifth argument is True only for the name, unit, package, quantity and amount
            ' columns, which this form fills itself. The last argument is the function called when
            ' the user leaves that cell.
            .DodajKolona("sifart", resMat.GetStrRob("mt-sifra_art"), Me.txtSifArt, 70, False, AddressOf txtSifArt_Izlez)
            .DodajKolona("imeart", resMat.GetStrRob("mt-imeart"), txtImeArt, 170, True, Nothing)
            .DodajKolona("edm", resMat.GetStrRob("mt-edmera"), txtEdM, 52, True, Nothing)
            Dim pom1 As Integer, pom2 As Boolean
            Const wBrAmbKaseta As Integer = 55
            Const wBrutoKaseta As Integer = 70
            Const wTaraKaseta As Integer = 70
            Const wNetoKaseta As Integer = 70
            Const wKaloProcKaseta As Integer = 70
            Const wKaloKolicKaseta As Integer = 70

            pom1 = 0 : pom2 = True

            ' The package column is given width 0.
            .DodajKolona("pakuv", resMat.GetStrRob("mt-pakuv"), Me.txtPakuv, pom1, pom2, AddressOf txtPakuv_Izlez)
            .DodajKolona("bramb", resMat.GetStrRob("mt-bramb"), txtBrAmb, wBrAmbKaseta, False, Nothing)
            .DodajKolona("bruto", resMat.GetStrRob("mt-bruto"), txtBruto, wBrutoKaseta, False, AddressOf txtBruto_Izlez)
            .DodajKolona("tara", resMat.GetStrRob("mt-tara"), txtTara, wTaraKaseta, False, AddressOf txtTara_Izlez)
            .DodajKolona("neto", resMat.GetStrRob("mt-neto"), txtNeto, wNetoKaseta, False, AddressOf txtNeto_Izlez)
            .DodajKolona("kalo", resMat.GetStrRob("mt-kaloproc"), txtKalo, wKaloProcKaseta, False, AddressOf txtKalo_Izlez)
            .DodajKolona("kalokolic", resMat.GetStrRob("mt-kalokolic"), txtKaloKolic, wKaloKolicKaseta, False, AddressOf txtKaloKolic_Izlez)
            .DodajKolona("kolic", resMat.GetStrRob("mt-kolic"), txtKolic, 80, True, Nothing)
            .DodajKolona("cena", resMat.GetStrRob("mt-cena"), Me.txtCena, 90, False, AddressOf txtCena_Izlez)
            .DodajKolona("iznos", resMat.GetStrRob("mt-iznos"), Me.txtIznos, 90, True, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' The new-row callback always returns True.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed2)
            DodajHandleri()
            .Pocni()
        End With

        ' The editor controls are placed in the same panel as the grid.
        VoPanel.Controls.AddRange(New System.Windows.Forms.Control() {Me.lstStavki, txtSifArt, txtImeArt, txtEdM, txtPakuv, txtBrAmb, txtBruto, txtTara, _
        txtNeto, txtKalo, txtKaloKolic, txtKolic, txtCena, txtIznos})

        NacrtajDodStavki(VoPanel)

    End Sub

    '---
    Private Sub PostaviNumParam()
        Dim mLok As New NumTextBox

        txtPakuv.PostaviFormat(0, 1, 9999999, bPakuvFormat)
        txtKolic.PostaviFormat(0, 3, 9999999, bKolicFormat)
        txtCena.PostaviFormat(0, 2, 9999999, bCenaFormat)
        ' The totals shown by PrikSumi use this format.
        bSumaFormat = NumTextBox.NajdiFormat(2, 2)
        '----
    End Sub

    ''' <summary>
    ''' Places a totals strip 4 pixels under the grid, with caption and value labels for total
    ''' quantity and total amount that PrikSumi fills.
    ''' </summary>
    Private Sub NacrtajDodStavki(ByVal VoPanel As System.Windows.Forms.Panel)
        Dim wFontTEK As New System.Drawing.Font(TekProm.fontTek, 10)
        Dim wFontTEKN As New System.Drawing.Font(TekProm.fontTekNum, 9)

        grboxDodStavki.Location = New Point(5, lstStavki.Top + lstStavki.Height + 4)
        '---
        grboxDodStavki.Size = New System.Drawing.Size(1040, 40)

        With lblpDokKolic : .Text = resMat.GetStrRob("mt-vk-kolic") : .Location = New Point(372, 13) : .AutoSize = True : .Font = wFontTEK : End With
        With lblDokKolic : .Location = New Point(470 + 29, 12) : .Size = New Size(90, 18) : .BorderStyle = BorderStyle.FixedSingle : .Font = wFontTEKN : End With
        With lblpDokVr2 : .Text = resMat.GetStrRob("mt-vk-iznos") : .Location = New Point(692, 13) : .AutoSize = True : .Font = wFontTEK : End With
        With lblDokVr2 : .Location = New Point(790, 12) : .Size = New Size(90, 18) : .BorderStyle = BorderStyle.FixedSingle : .Font = wFontTEKN : End With
        grboxDodStavki.Controls.AddRange(New Control() {lblpDokKolic, lblDokKolic, lblpDokVr2, lblDokVr2})
        VoPanel.Controls.AddRange(New Control() {grboxDodStavki})

    End Sub

    Private Sub PrikDodPolinja()
    End Sub

    '---
    '+++
    Private Sub DodajHandleri()
        ' Header fields clear bGridAktiven on entry and the listed grid editors set it. Escape in
        ' any of those editors returns to the article code cell.
        AddHandler txtSifOe.Enter, AddressOf Pole_Enter 'Handleasme GotFocus
        AddHandler txtBrDok.Enter, AddressOf Pole_Enter 'Handleasme GotFocus
        AddHandler txtSifDok.Enter, AddressOf Pole_Enter 'Handleasme GotFocus
        AddHandler txtDatumDok.Enter, AddressOf Pole_Enter 'Handleasme GotFocus
        AddHandler txtSifKup.Enter, AddressOf Pole_Enter 'Handleasme GotFocus
        AddHandler txtDogovor.Enter, AddressOf Pole_Enter 'Handleasme GotFocus
        AddHandler txtZabel.Enter, AddressOf Pole_Enter 'Handleasme GotFocus
        AddHandler txtSifra_Pat.Enter, AddressOf Pole_Enter 'Handleasme GotFocus
        AddHandler txtDogovor.Enter, AddressOf Pole_Enter 'Handleasme GotFocus

        '---
        AddHandler txtSifArt.Enter, AddressOf Pole_Enter2
        AddHandler txtKolic.Enter, AddressOf Pole_Enter2
        AddHandler txtPakuv.Enter, AddressOf Pole_Enter2
        AddHandler txtBrAmb.Enter, AddressOf Pole_Enter2
        AddHandler txtBruto.Enter, AddressOf Pole_Enter2
        AddHandler txtNeto.Enter, AddressOf Pole_Enter2
        AddHandler txtTara.Enter, AddressOf Pole_Enter2
        AddHandler txtKalo.Enter, AddressOf Pole_Enter2
        AddHandler txtKaloKolic.Enter, AddressOf Pole_Enter2
        '------

        AddHandler txtSifArt.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtKolic.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtPakuv.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtBrAmb.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtBruto.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtNeto.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtTara.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtKalo.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtKaloKolic.KeyDown, AddressOf Pole_KeyDown2


    End Sub

    '06.04.06 (greska pri pomestuvanje megju kontrole) bGridAktiven
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter2(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = True
    End Sub

    Private Sub Pole_KeyDown2(ByVal sender As Object, ByVal e As KeyEventArgs)

        If e.KeyValue = Keys.Escape Then
            lstStavki.VratiSeVoKelija("sifart")
        End If
    End Sub


    '---
    Private Function txtSifArt_Izlez() As Boolean 'Dozvoluva bez vnes na sifra (da moze da pominuva)
        ' Leaving the code cell looks up the article with the force flag taken from ImaPromena, so
        ' the price is overwritten only when that is True.
        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena)
        PrikDodPolinja()

        PresmPakuv()

        Return True
    End Function

    '---
    Private Sub txtSifArt_ImamVrednost() Handles txtSifArt.ImamPrivrVrednost
        ' Same lookup as txtSifArt_Izlez, but without recalculating the package count.
        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena)
        PrikDodPolinja()


    End Sub


    '---
    Private Sub lstStavki_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstStavki.VoNovaRedica
        ' Moving to another row refreshes the unit, stock and factor for that row's article
        ' without touching its price (force False), then recomputes the totals.
        NajdiDodPolinja(lstStavki.Pole("sifart"), False) : PrikDodPolinja()

        PresmPakuv()

        PrikSumi(lstStavki)
    End Sub

    '+++
    Private Sub PrikSumi(ByVal lstOpst As WTrgP.NasLstEd)
        ' Sums amount and quantity over rows 1 to BrojNaRedici; rows without a code count as zero.
        ' The amount total is rounded to whole units, e.g. 375.00 + 131.68 = 506.68 shown as 507,
        ' while the quantity total is shown unrounded.
        Dim BrojRedici As Integer = lstOpst.BrojNaRedici, i As Integer
        Dim wIznos As Decimal
        Dim wIznosTotal As Decimal = 0, wSumaVkIznos As Decimal = 0, WSumaDokKolic As Decimal = 0, wKolic As Decimal
        For i = 1 To BrojRedici
            Call IznosRed(wIznos, wKolic, lstOpst, i)
            wIznosTotal = wIznosTotal + wIznos
            WSumaDokKolic = WSumaDokKolic + wKolic
        Next
        wIznos = Math.Round(wIznosTotal, 0)
        lblDokKolic.Text = WSumaDokKolic.ToString
        lblDokVr2.Text = wIznos.ToString(bSumaFormat)
    End Sub

    ''' <summary>
    ''' Reads quantity and price from the row's grid text, not from the editors, and rounds their
    ''' product to two places.
    ''' </summary>
    Private Sub IznosRed(ByRef IznosDok As Decimal, ByRef wKolic As Decimal, ByVal lstOpst As WTrgP.NasLstEd, ByVal KojRed As Integer)
        Dim wSifArt As String, wCenaDok As Decimal, wCenaMag As Decimal
        With lstOpst
            wSifArt = .Pole("sifart", KojRed).Trim
            If wSifArt = "" Then IznosDok = 0 : wKolic = 0 : Exit Sub

            wKolic = Konv.TxtVoDec(.Pole("kolic", KojRed))
            wCenaDok = Konv.TxtVoDec(.Pole("cena", KojRed))

            wCenaMag = wCenaDok

            IznosDok = Math.Round(wKolic * wCenaDok, 2)
        End With
    End Sub

    '---    
    Private Sub lstStavki_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Handles the form's KeyDown: plain F4 and F7 are swallowed, Alt+F7 opens the stock
        ' report, and F6 switches focus between header and grid. The Alt+F7 test stays ahead of
        ' the plain F7 branch, which would otherwise catch it.
        If e.KeyCode = Keys.F4 AndAlso Not e.Alt Then
            If bGridAktiven Then
            End If
            e.Handled = True

        ElseIf e.KeyCode = Keys.F7 AndAlso e.Alt Then
            PrikZaliha(Nothing, Nothing)
            e.Handled = True

        ElseIf e.KeyCode = Keys.F7 Then
            If bGridAktiven Then
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.F6 Then

            If bGridAktiven Then
                CistoVnesi(False)
            Else
                CistoVnesi(True)
            End If
            e.Handled = True

        End If

    End Sub

    '+++   
    Private Function txtBruto_Izlez() As Boolean
        ' Leaving gross or tare recomputes net, and from it quantity and amount. With no article
        ' code nothing is recalculated. Every exit callback returns True, so the grid never holds
        ' the user in a cell.
        If Not ImaArt() Then Return True
        PresmNeto()
        Return True
    End Function
    Private Function txtTara_Izlez() As Boolean
        If Not ImaArt() Then Return True
        PresmNeto()
        Return True
    End Function

    ''' <summary>
    ''' Leaving net works backwards to the tare.
    ''' </summary>
    Private Function txtNeto_Izlez() As Boolean
        If Not ImaArt() Then Return True
        PresmTara()
        Return True
    End Function

    Private Function txtKalo_Izlez() As Boolean
        If Not ImaArt() Then Return True
        ' Shrinkage percent and shrinkage quantity exclude each other: a non-zero value in one
        ' sets the other to "0" before the quantity is recomputed.
        If Konv.TxtVoDec(txtKalo.Text) <> 0 Then txtKaloKolic.Text = "0"
        PresmKolic()
        Return True
    End Function

    Private Function txtKaloKolic_Izlez() As Boolean
        If Not ImaArt() Then Return True
        If Konv.TxtVoDec(txtKaloKolic.Text) <> 0 Then txtKalo.Text = "0"
        PresmKolic()
        Return True
    End Function

    ''' <summary>
    ''' A price change only changes the amount, through PresmKolic.
    ''' </summary>
    Private Function txtCena_Izlez() As Boolean
        If Not ImaArt() Then Return True
        PresmKolic()
        Return True
    End Function

    Private Sub PresmPakuv()
        ' Package count = quantity / factor, e.g. 120 / 12 = 10.
        If PakuvMaska = "D" AndAlso bTekFaktor > 0 Then
            Dim wKolic As Decimal = Konv.TxtVoDec(txtKolic.Text)
            txtPakuv.Text = (wKolic / bTekFaktor).ToString(bPakuvFormat)
        End If
    End Sub

    Private Function txtPakuv_Izlez() As Boolean

        ' The reverse of PresmPakuv: 10 packages with factor 12 give a quantity of 120. A zero or
        ' negative package count leaves the quantity alone.
        If txtSifArt.Text.Trim = "" Then Return True

        If bTekFaktor <= 0 Then Return True

        Dim wPakuv As Decimal = Konv.TxtVoDec(txtPakuv.Text)
        If wPakuv > 0 Then _
        txtKolic.Text = (wPakuv * bTekFaktor).ToString(bKolicFormat)

        Return True
    End Function

    '+++
    Private Sub PrikZaliha(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Opens the current-stock report for the unit in the header field.
        IzvMater.ZalihaTek("E", txtSifOe.Text, "", "", "", "", "", "", _
        Podreduvanje.PoSifra, KojaZaliha.NeNula, DaNe.Da, DaNe.Ne, "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, _
        KojaCena.Osnovna, DaNe.Ne, DaNe.Da, DaNe.Ne, "6", DaNe.Da, "", "", "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, _
        DaNe.Ne, GrupirajPo.PoNisto, "", "", "", "", "", "", "", DaNe.Ne, "", "", "", "", "")
    End Sub

    '+++
    '---
    Private Function OdiVoNovRed2(ByVal OdRed As Integer) As Boolean
        ' Callback for moving to a new row; returning True lets every move through.
        Return True
    End Function

    Private Sub NajdiDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean)
        SpecDodPolinja(wSifArt, DrugArtiklPaZatoaForsiraj)
    End Sub

    '+++
    Private Sub SpecDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean)
        ' Looks up the article through SP_lanvenex_opsiren for the current unit; blank codes
        ' return at once, and a zero return value means the article was found. On success it sets
        ' the package factor, the unit and the displayed stock, and sets the price only when
        ' forced. When the article is not found nothing on screen changes, and bTekFaktor keeps
        ' its previous value.
        wSifArt = wSifArt.Trim
        If wSifArt = "" Then Exit Sub

        Dim wcena As Object, cmd As New SqlClient.SqlCommand
        Dim wSProc As String = "SP_lanvenex_opsiren"
        Dim wImaArt As Boolean, sEdmera As String
        Dim LokLista As NasLstEd

        With cmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = wSProc
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_art", wSifArt))
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_oe", txtSifOe.Text))
            .Parameters.Add(New SqlClient.SqlParameter("@imeart", SqlDbType.Char, 40)) : .Parameters("@imeart").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@imeart2", SqlDbType.Char, 40)) : .Parameters("@imeart2").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", SqlDbType.Char, 10)) : .Parameters("@Lokacija").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@edmera", SqlDbType.Char, 5)) : .Parameters("@edmera").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@alt_ime", SqlDbType.Char, 40)) : .Parameters("@alt_ime").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@alt_ime2", SqlDbType.Char, 40)) : .Parameters("@alt_ime2").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@alt_edmera", SqlDbType.Char, 5)) : .Parameters("@alt_edmera").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@kto", SqlDbType.Char, 6)) : .Parameters("@kto").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlClient.SqlParameter("@proc_marza", SqlDbType.Decimal)) : .Parameters("@proc_marza").Direction = ParameterDirection.Output : .Parameters("@proc_marza").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@smatusl", SqlDbType.Char, 1)) : .Parameters("@smatusl").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@procosn", SqlDbType.Decimal)) : .Parameters("@procosn").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@vlez", SqlDbType.Decimal)) : .Parameters("@vlez").Direction = ParameterDirection.Output : .Parameters("@vlez").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@izlez", SqlDbType.Decimal)) : .Parameters("@izlez").Direction = ParameterDirection.Output : .Parameters("@izlez").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@cena", SqlDbType.Decimal)) : .Parameters("@cena").Direction = ParameterDirection.Output : .Parameters("@cena").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@dogcena", SqlDbType.Decimal)) : .Parameters("@dogcena").Direction = ParameterDirection.Output : .Parameters("@dogcena").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@malcena", SqlDbType.Decimal)) : .Parameters("@malcena").Direction = ParameterDirection.Output : .Parameters("@malcena").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@gotcena", SqlDbType.Decimal)) : .Parameters("@gotcena").Direction = ParameterDirection.Output : .Parameters("@gotcena").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@specena", SqlDbType.Decimal)) : .Parameters("@specena").Direction = ParameterDirection.Output : .Parameters("@specena").Scale = 4
            '23.04.2008 
            .Parameters.Add(New SqlClient.SqlParameter("@fakturna", SqlDbType.Decimal)) : .Parameters("@fakturna").Direction = ParameterDirection.Output : .Parameters("@fakturna").Scale = 4

            .Parameters.Add(New SqlClient.SqlParameter("@nabavna", SqlDbType.Decimal)) : .Parameters("@nabavna").Direction = ParameterDirection.Output : .Parameters("@nabavna").Scale = 4

            .Parameters.Add(New SqlClient.SqlParameter("@nnabcena", SqlDbType.Decimal)) : .Parameters("@nnabcena").Direction = ParameterDirection.Output : .Parameters("@nnabcena").Scale = 4

            .Parameters.Add(New SqlClient.SqlParameter("@sifra_tar", SqlDbType.Char, 3)) : .Parameters("@sifra_tar").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@dancena", SqlDbType.Char, 1)) : .Parameters("@dancena").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@popusmar", SqlDbType.Char, 1)) : .Parameters("@popusmar").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_podg", SqlDbType.Char, 6)) : .Parameters("@sifra_podg").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlClient.SqlParameter("@imakomerc", SqlDbType.Int)) : .Parameters("@imakomerc").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@tezina", SqlDbType.Float)) : .Parameters("@tezina").Direction = ParameterDirection.Output : .Parameters("@tezina").Scale = 4

            .Parameters.Add(New SqlClient.SqlParameter("@SpecRabat", SqlDbType.Decimal)) : .Parameters("@SpecRabat").Direction = ParameterDirection.Output : .Parameters("@SpecRabat").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@SpecRabatOd", SqlDbType.SmallDateTime)) : .Parameters("@SpecRabatOd").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@SpecRabatDo", SqlDbType.SmallDateTime)) : .Parameters("@SpecRabatDo").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@RokKontrDali", SqlDbType.Char, 1)) : .Parameters("@RokKontrDali").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int)) : .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            .ExecuteNonQuery()
            If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then wImaArt = True Else wImaArt = False

            If wImaArt Then
                bTekFaktor = Konv.ObjVoDec(cmd.Parameters("@imakomerc").Value) 'Fiksno za i da i kolic i pakuv
                sEdmera = Konv.ObjVoStr(cmd.Parameters("@edmera").Value).Trim
                LokLista = lstStavki
                With LokLista
                    txtEdM.Text = sEdmera
                    If DrugArtiklPaZatoaForsiraj Then
                        ' A null price from the database is shown as 0.
                        wcena = cmd.Parameters("@cena").Value : If IsDBNull(wcena) Then wcena = 0
                        txtCena.Text = Convert.ToDecimal(wcena).ToString
                    End If
                    ' Stock on hand is shown as incoming minus outgoing, e.g. 500 − 320 = 180.
                    lblTekSost.Text = (Konv.ObjVoDec(cmd.Parameters("@vlez").Value) - Konv.ObjVoDec(cmd.Parameters("@izlez").Value)).ToString
                End With
            Else
            End If
        End With
    End Sub

    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Preview navigation is refused while the grid has focus.
        If bGridAktiven Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Looks up the article's price. When wRest comes back "N" the tax percent is added and the
    ''' result rounded to six places, e.g. 100 at 18 becomes 118.
    ''' </summary>
    Private Function NajdiCenaSoaSoDDV(ByVal wSifOe As String, ByVal wSifArt As String) As Decimal
        Dim CenaNab As String = "1", CenaProd As Decimal, wPerOsn As Decimal
        Dim PerOsn As Decimal = 0, wRest As String
        CenaProd = UnvMater.NajdiCenaSoa(CenaNab, wSifArt, wPerOsn, wRest, PerOsn)
        If wRest = "N" Then CenaProd = Math.Round(CenaProd * (1 + wPerOsn / 100), 6)
        Return CenaProd
    End Function

    '---
    Private Sub txtSifOe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOe.Validated
        MojDokrOtkup.Sifra_oe = txtSifOe.Text
    End Sub
    Private Sub txtSifDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Validated
        ' A blank type falls back to the default and clears the number. A type listed in
        ' DozvTipDokOtkup is kept and any other is replaced by the default; in both non-blank
        ' cases the number field gets MojDokrOtkup.SledenBroj.
        Dim wSifDok As String = txtSifDok.Text
        If wSifDok = "" Then
            MojDokrOtkup.Sifra_dok = bDefTipDok : txtSifDok.Text = bDefTipDok : lblImeDok.Text = "" : txtBrDok.Text = ""
        Else
            If Array.IndexOf(DozvTipDokOtkup.Split(","c), wSifDok) >= 0 Then
                MojDokrOtkup.Sifra_dok = txtSifDok.Text
            Else
                MojDokrOtkup.Sifra_dok = bDefTipDok : txtSifDok.Text = bDefTipDok : lblImeDok.Text = ""
            End If
            txtBrDok.Text = MojDokrOtkup.SledenBroj
        End If
    End Sub
    Private Sub txtBrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Validated
        MojDokrOtkup.Broj_dok = txtBrDok.Text
    End Sub

    ''' <summary>
    ''' Decodes the 33-character text built by PakKolic: characters 4–15 hold the gross and 21–32
    ''' the shrinkage quantity, both in hundredths, so 12550 reads as 125.5. Shorter text gives
    ''' zeros. Net is gross minus tare, and the shrinkage quantity is blanked when a percentage is
    ''' set, so the grid shows only one of the two.
    ''' </summary>
    Public Shared Sub DePakKolic(ByVal wToken As String, ByVal wTara As Decimal, ByVal wKaloProc As Decimal, ByRef wcBruto As String, ByRef wcNeto As String, ByRef wcTara As String, ByRef wcKaloProc As String, ByRef wcKaloKolic As String)
        wcTara = wTara.ToString("0.###") : wcKaloProc = wKaloProc.ToString("0.##")
        Dim wBr As Decimal = 0, wKaloKolic As Decimal = 0
        If wToken.Length >= 33 Then
            wBr = Konv.TxtVoDec(wToken.Substring(4, 12)) / 100 : wKaloKolic = Konv.TxtVoDec(wToken.Substring(21, 12)) / 100
        End If
        wcBruto = wBr.ToString("0.###") : wcNeto = (wBr - wTara).ToString("0.###") : wcKaloKolic = wKaloKolic.ToString("0.###")
        If wKaloProc <> 0 Then wcKaloKolic = ""

    End Sub

    ''' <summary>
    ''' Packs gross and shrinkage quantity as "Bto:" + 12 characters + "Kalo:" + 12 characters, each
    ''' value in hundredths and right-aligned. A zero shrinkage quantity is derived from net and
    ''' percent: net 100 at 3 percent gives 3, stored as 300. Each value has to fit in 12 digits for
    ''' DePakKolic's fixed positions to read it back.
    ''' </summary>
    Public Shared Sub PakKolic(ByRef wToken As String, ByVal wKaloProc As Decimal, ByVal wBruto As Decimal, ByVal wNeto As Decimal, ByVal wKaloKolic As Decimal)
        If wKaloKolic = 0 Then wKaloKolic = wNeto * wKaloProc / 100
        wBruto = Math.Round(wBruto, 2) * 100 : wKaloKolic = Math.Round(wKaloKolic, 2) * 100

        wToken = "Bto:" + wBruto.ToString("0").PadLeft(12) + "Kalo:" + wKaloKolic.ToString("0").PadLeft(12)
    End Sub

    ''' <summary>
    ''' Quantity = (gross − tare) × (1 − percent/100) − shrinkage quantity, rounded to bZaokrKolic
    ''' places; amount = quantity × price, rounded to bZaokrIznos places. For example, gross 120 and
    ''' tare 20 with 5 percent give 95, and with a shrinkage quantity of 3 instead give 97. If both
    ''' shrinkage fields are set the percent is dropped; a negative result drops the shrinkage
    ''' quantity and is computed again.
    ''' </summary>
    Private Function PresmKolic() As Decimal
        Dim wBruto As Decimal = Konv.TxtVoDec(txtBruto.Text), wNeto As Decimal
        Dim wTara As Decimal = Konv.TxtVoDec(txtTara.Text), wKolic As Decimal

        Dim wKaloProc As Decimal = Konv.TxtVoDec(txtKalo.Text), wKaloKolic As Decimal = Konv.TxtVoDec(txtKaloKolic.Text)
        If wKaloKolic <> 0 AndAlso wKaloProc <> 0 Then wKaloProc = 0 : txtKalo.Text = "0"

        wKolic = Math.Round((wBruto - wTara) * (1 - wKaloProc / 100) - wKaloKolic, bZaokrKolic)

        If wKolic < 0 Then wKaloKolic = 0 : txtKaloKolic.Text = "0" : wKolic = Math.Round((wBruto - wTara) * _
        (1 - wKaloProc / 100) - wKaloKolic, bZaokrKolic)

        txtKolic.Text = wKolic.ToString
        wNeto = Math.Round(wKolic * Konv.TxtVoDec(txtCena.Text), bZaokrIznos)

        txtIznos.Text = wNeto.ToString
        Return wKolic
    End Function

    ''' <summary>
    ''' Net = gross − tare. A tare larger than the gross is cleared, so gross 50 and tare 60 give
    ''' net 50.
    ''' </summary>
    Private Sub PresmNeto()
        Dim wBruto As Decimal = Konv.TxtVoDec(txtBruto.Text), wTara As Decimal = Konv.TxtVoDec(txtTara.Text), wNeto As Decimal

        wNeto = wBruto - wTara : If wNeto < 0 Then wTara = 0 : txtTara.Text = "" : wNeto = wBruto

        txtNeto.Text = wNeto.ToString
        PresmKolic()
    End Sub

    ''' <summary>
    ''' Tare = gross − net. A net above the gross raises the gross to match and sets the tare to 0,
    ''' e.g. gross 40 and net 45 give gross 45.
    ''' </summary>
    Private Sub PresmTara()
        Dim wBruto As Decimal = Konv.TxtVoDec(txtBruto.Text), wNeto As Decimal = Konv.TxtVoDec(txtNeto.Text), wTara As Decimal
        wTara = wBruto - wNeto : If wTara < 0 Then wTara = 0 : wBruto = wNeto : txtBruto.Text = wBruto.ToString

        txtTara.Text = wTara.ToString

        PresmKolic()
    End Sub

    ''' <summary>
    ''' The exit callbacks use this to skip recalculation on rows with no article code.
    ''' </summary>
    Private Function ImaArt() As Boolean
        Dim SifArt As String = txtSifArt.Text.Trim
        If SifArt = "" Then Return False
        Return True
    End Function

    '+++
    Private Sub txtDatumDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumDok.Validated
        MojDokrOtkup.Datum_dok = txtDatumDok.Value
    End Sub

    '---
    Private Sub DetaliKup(ByVal wSifKup As String)

        ' Shows the client's address, place, tax number and registration number on one line; a
        ' blank or unknown code clears that line. The single-line If covers both statements, so an
        ' empty remark field is filled with the client's Brizjava and also written to the
        ' document.
        Dim WGRESKI As WTrgP.Greski, LokKom As New BazaKomint

        If wSifKup = "" Then lbltxtImeKlient.Text = "" : Exit Sub

        With LokKom
            If Not .Podigni(wSifKup, PodigniOpcii.Postoecki, WGRESKI) Then
                lbltxtImeKlient.Text = ""
            Else
                lbltxtImeKlient.Text = .Adresa.Trim + " " + .SMesto.Trim + " EMBGG " _
                + .Danocen.Trim + " LK " + .MatBr
            End If
            If txtZabel.Text.Trim = "" Then _
            txtZabel.Text = .Brizjava : txtZabel_Validated(Nothing, Nothing)
        End With


    End Sub

    ''' <summary>
    ''' When this form is disposed, focus returns to the calling form if one was passed in.
    ''' </summary>
    Public Overrides Sub PoDisposeSredi()
        If bPovikanOdForm IsNot Nothing Then bPovikanOdForm.Activate()
    End Sub

End Class
