' Shows a grid of returnable packaging for a document and lets the user enter how much of each is
' returned. On opening, ZemiOdGridMatStavkiVoPole walks the document's item list and, through
' DodajAmbDadeno, sums the given amount per packaging code. CistoDadenoVrateno then fills the
' returned amounts from the saved entries passed in (DodeliAmbStavki), copies them from the given
' amounts (StaviDadenoVoVrateno), or leaves them at zero, and NapolniGrid shows the four parallel
' arrays, whose indexes must stay aligned. While the user edits, bTekFaktor links the quantity and
' package-count columns of the current row. Every close runs PotvrdiStavki, which writes the grid
' back into bacStaAmb with the sign flipped by bZnak, and the caller then reads acAmbStav,
' ImaRezultat, KakoPotvrda and PecatiDali. The shared CelosnoZamenetaAmbalaza builds the same kind
' of entries directly from the given amounts without showing the form.
Option Strict On
Option Explicit On 

Imports WTrgP.DB_00

Public Class NorrelorKatAmb

    Inherits System.Windows.Forms.Form

    'Brojki za sirina i visina na forma-ta.
    Private Const SirinaForma As Integer = 840
    Private Const VisinaForma As Integer = 610

    ''' <summary>
    ''' Format string passed to ToString for every quantity the grid shows, including the given
    ''' column, and to PostaviFormat for the quantity boxes.
    ''' </summary>
    Private bKolicFormat As String
    ''' <summary>
    ''' Units per package for the packaging code of the current row; 0 means no factor is known, and
    ''' then PresmPakuv and txtPakuv_Izlez change nothing. Only NajdiDodPolinja sets it.
    ''' </summary>
    Private bTekFaktor As Decimal = 0D
    Private bPakuvFormat As String
    ''' <summary>
    ''' On entry, the saved returned entries handed to the constructor, which DodeliAmbStavki reads
    ''' in ZapisanoVrateno mode. On close, PotvrdiStavki replaces it with the grid rows, and
    ''' acAmbStav returns it to the caller.
    ''' </summary>
    Private bacStaAmb() As BazaDokr.KatAmbStav
    Private resMat As ResN = ResNasi.ResMatDaj()
    Private bGridAktiven As Boolean = True

    ''' <summary>
    ''' Becomes True only in the Closed handler, after bacStaAmb has been rebuilt from the grid.
    ''' </summary>
    Private bImaRezultat As Boolean = False
    ''' <summary>
    ''' Stays Nisto unless a confirm button, F8, F3, F6 or Alt+A chose how the form closes.
    ''' </summary>
    Private bKakoPotvrda As KakoPopolniPotvrda = KakoPopolniPotvrda.Nisto
    ''' <summary>
    ''' Fixed sign between stored and shown quantities: a grid value of 5 is stored as -5 by
    ''' PotvrdiStavki, and DodeliAmbStavki multiplies it back to 5 when the entries are shown again.
    ''' </summary>
    Private bZnak As Integer = -1
    ''' <summary>
    ''' +1 or -1 taken from the document's Znak; it multiplies every item quantity read from the
    ''' document list, so the given amounts come out with one sign whatever the document's
    ''' direction.
    ''' </summary>
    Private bZnakDok As Integer = 1

    ''' <summary>
    ''' The document's item list. ZemiOdGridMatStavkiVoPole reads it each time the given amounts are
    ''' recomputed; this form does not write to it.
    ''' </summary>
    Private bStavrMojList As NasLstEd

    ''' <summary>
    ''' Order matters here: OtvoriLista must create lstStavki and bacStaAmb must already be set
    ''' before CistoDadenoVrateno runs, because it fills that grid and in ZapisanoVrateno mode reads
    ''' bacStaAmb. A Znak of zero is treated as positive.
    ''' </summary>
    Public Sub New(ByVal acStaAmb() As BazaDokr.KatAmbStav, ByVal MojDokr As BazaDokr, ByVal MojList As NasLstEd, ByVal KakoVrateno As KakoPopolniVrateno)
        MyBase.New()

        InitializeComponent()

        bacStaAmb = acStaAmb
        bStavrMojList = MojList
        ' Lets the form's KeyDown and KeyUp handlers see Alt+A and the function keys even while a
        ' text box in the grid has focus.
        Me.KeyPreview = True
        Me.Text = modPrv.resTek.GetStrRob("mp-vrat-ambal")
        If (MojDokr.Znak < 0) Then
            bZnakDok = -1
        Else
            bZnakDok = 1
        End If
        OtvoriLista(pnlStavki)
        CistoDadenoVrateno(KakoVrateno)

    End Sub

    ''' <summary>
    ''' Same steps as the other constructor; the only member used from the BazaDGen document is
    ''' Znak.
    ''' </summary>
    Public Sub New(ByVal acStaAmb() As BazaDokr.KatAmbStav, ByVal MojDokr As BazaDGen, ByVal MojList As NasLstEd, ByVal KakoVrateno As KakoPopolniVrateno)
        MyBase.New()

        InitializeComponent()

        bacStaAmb = acStaAmb
        bStavrMojList = MojList
        Me.KeyPreview = True
        Me.Text = modPrv.resTek.GetStrRob("mp-vrat-ambal")
        If (MojDokr.Znak < 0) Then
            bZnakDok = -1
        Else
            bZnakDok = 1
        End If
        OtvoriLista(pnlStavki)
        CistoDadenoVrateno(KakoVrateno)

    End Sub

    ''' <summary>
    ''' The column keys given here (sifart, imeart, pakuv, kolic, so_gamb, dadeno) are the names
    ''' Pole and Stavi use later, and NapolniGrid builds its row arrays in this same column order.
    ''' The exit callbacks on the code, package and quantity columns keep bTekFaktor, the package
    ''' count and the quantity of a row in step.
    ''' </summary>
    Private Sub OtvoriLista(ByVal VoPanel As Panel)

        Dim VelFont As Integer = 12
        Dim fontTek As New Font(TekProm.fontTek, VelFont)
        Dim fontTekM As New Font(TekProm.fontTek, VelFont)
        Dim fontTekNum As New Font(TekProm.fontTekNum, VelFont)
        txtSifAmb.Font = fontTekNum
        txtImeAmb.Font = fontTekM
        txtKolic.Font = fontTekNum
        txtSoGAmb.Font = fontTekNum
        txtPakuv.Font = fontTekNum
        txtSporedDadeno.Font = fontTekNum
        ' With P_KirLatImeArt equal to "L", the name column switches to the numeric font, keeping
        ' the size chosen above.
        If (TekParam.P_KirLatImeArt = "L") Then
            txtImeAmb.Font = New Font(TekProm.fontTekNum, txtImeAmb.Font.Size)
        End If

        Me.lstStavki = New NasLstEd(modPrv.resTek.GetStrRob("meni-art"), 0, 0, 830, 290, Nothing, True, fontTek, fontTekM)
        Me.lstStavki.MozeBrisenjeRed = True
        With Me.lstStavki
            .PocniCrtanje()
            .SpecFontKoloni = True
            .DodajKolona("sifart", resMat.GetStrRob("mt-sifra_art"), Me.txtSifAmb, 70, False, AddressOf txtSifAmb_Izlez)
            .DodajKolona("imeart", resMat.GetStrRob("mt-imeamb"), Me.txtImeAmb, 300, True, Nothing)
            .DodajKolona("pakuv", resMat.GetStrRob("mt-pakuv"), Me.txtPakuv, 50, False, AddressOf txtPakuv_Izlez)
            .DodajKolona("kolic", resMat.GetStrRob("mt-vrat"), Me.txtKolic, 80, False, AddressOf txtKolic_Izlez)
            .DodajKolona("so_gamb", resMat.GetStrRob("mt-so_gamb"), Me.txtSoGAmb, 130, True, Nothing)
            .DodajKolona("dadeno", resMat.GetStrRob("mt-spored-dadeno"), Me.txtSporedDadeno, 80, True, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed runs on each row change so that the row being left gets a valid so_gamb
            ' value.
            .PostaviCallBackRutini(New NasLstEd.PromenaNaRed(AddressOf OdiVoNovRed))
            .Pocni()
        End With
        Me.Controls.Add(VoPanel)
        VoPanel.Controls.AddRange(New Control() {Me.lstStavki, Me.txtSifAmb, Me.txtImeAmb, Me.txtPakuv, Me.txtKolic, Me.txtSoGAmb, Me.txtSporedDadeno})
        VoPanel.Location = New System.Drawing.Point(0, 20)
        VoPanel.Size = New System.Drawing.Size(790, 375)

        With Me.btnPotvrdi
            .Location = New System.Drawing.Point(20, 320)
            .Size = New System.Drawing.Size(120, 35)
            .Text = modPrv.resTek.GetStrRob("cmd-potv-dok")
            .TabStop = True
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        VoPanel.Controls.Add(Me.btnPotvrdi)

        With Me.btnPotvrdiPec
            .Location = New System.Drawing.Point(170, 320)
            .Size = New System.Drawing.Size(120, 35)
            .Text = modPrv.resTek.GetStrRob("cmd-potv-pec-dok")
            .TabStop = True
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        VoPanel.Controls.Add(Me.btnPotvrdiPec)

        With Me.btnPotv_OdiNazad
            .Location = New System.Drawing.Point(320, 320)
            .Size = New System.Drawing.Size(120, 35)
            .Text = modPrv.resTek.GetStrRob("cmd-potv-nazad-art")
            .TabStop = True
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        VoPanel.Controls.Add(Me.btnPotv_OdiNazad)

        With Me.btnDadeno
            .Location = New System.Drawing.Point(470, 320)
            .Size = New System.Drawing.Size(120, 35)
            .Text = Me.resMat.GetStrRob("cmd-se-vrat")
            .TabStop = True
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        VoPanel.Controls.Add(Me.btnDadeno)

        'Button za sitemiranje so gajbi na dokumentot
        With Me.btnSoGajbi
            .Location = New System.Drawing.Point(620, 320)
            .Size = New System.Drawing.Size(160, 25)
            .Text = modPrv.resTek.GetStrRob("so-gajbi-akt")
            .TabStop = False
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        VoPanel.Controls.Add(Me.btnSoGajbi)

        With Me.lblSoGajbi
            .Location = New System.Drawing.Point(620, 350)
            .Size = New System.Drawing.Size(160, 25)
            .Text = modPrv.resTek.GetStrRob("obj-so-gajbi")
        End With
        VoPanel.Controls.Add(Me.lblSoGajbi)

    End Sub

    Private Sub PostaviNumParam()

        Dim bNumSer As New NumTextBox
        Me.txtKolic.PostaviFormat(0, 2, 9999999, Me.bKolicFormat)
        Me.txtPakuv.PostaviFormat(0, 1, 99999999, Me.bPakuvFormat)
        Me.txtSporedDadeno.PostaviFormat(0, 2, 9999999, Me.bKolicFormat)

    End Sub

    ''' <summary>
    ''' If the so_gamb box holds anything other than D, N or G, empty included, D is written into
    ''' row OdRed, so each row that is left carries one of the three letters. Always returns True.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean

        If (Me.txtSoGAmb.Text <> "D" And Me.txtSoGAmb.Text <> "N" And Me.txtSoGAmb.Text <> "G") Then
            Me.lstStavki.Stavi("so_gamb", OdRed, "D")
        End If
        Return True

    End Function

    Private Sub btnSoGajbi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSoGajbi.Click

        Me.MojList_BaraAktiviranjePole("so_gamb")

    End Sub

    ''' <summary>
    ''' Flips the read-only state of the so_gamb column. It is reached both from the grid's
    ''' BaraAktiviranjePole event and from btnSoGajbi; any other column key is ignored.
    ''' </summary>
    Private Sub MojList_BaraAktiviranjePole(ByVal KlucRedica As String) Handles lstStavki.BaraAktiviranjePole

        If (KlucRedica = "so_gamb") Then
            Me.lstStavki.PoleSetReadOnly(KlucRedica, Not (Me.lstStavki.PoleGetReadOnly(KlucRedica)))
        End If

    End Sub

    '----------------------------------------------------------------------------
    'Name: NajdiDodPolinja (Najdi Dodatni Polinja)
    'This routine searches for SifAmb and takes its packing factor.
    '----------------------------------------------------------------------------
    Private Sub NajdiDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean)

        ' Three outcomes: a blank code gives 0; a code found gives its VoGAmb, with a stored 0
        ' read as 1 so that a known packaging always yields a usable divisor; a code not found
        ' gives 0.
        wSifArt = wSifArt.Trim()
        If (wSifArt = "") Then
            bTekFaktor = 0D
            Exit Sub
        End If

        Dim MojAmb As New BazaAmbal
        Dim wGreski As Greski
        If (MojAmb.Podigni(wSifArt, PodigniOpcii.Postoecki, wGreski)) Then
            Me.bTekFaktor = MojAmb.VoGAmb
            If (Me.bTekFaktor = 0D) Then bTekFaktor = 1D
        Else
            bTekFaktor = 0D
        End If

    End Sub

    '--------------------------------------------------------------------------
    'NAME: PotvrdiStavki
    'DESC: Se kopiraat stavkite od gridot vo vektorot bacStaAmb()
    'PLAN: Simplest way... isprazni.. dodavaj... setupvektor
    '--------------------------------------------------------------------------
    Private Function PotvrdiStavki() As Boolean

        ' Grid rows are read 1-based, so array slot i comes from row i+1. Rows with a blank code
        ' or a zero quantity are dropped, a so_gamb other than N or G becomes D, and each quantity
        ' is multiplied by bZnak, so a grid value of 5 is stored as -5. Always returns True.
        Dim KolStav As Integer = Me.lstStavki.BrojNaRedici

        ' Emptied first, so an empty grid yields an empty array rather than the entries the form
        ' was opened with.
        ReDim bacStaAmb(-1)

        If (KolStav <= 0) Then Return True

        ' KolStav+1 slots are more than the kept rows can need; the ReDim Preserve after the loop
        ' trims the array to the wBrAmb+1 slots used, or to an empty array when no row qualified.
        ReDim bacStaAmb(KolStav)
        Dim i As Integer
        Dim WkSifArt, WkImeArt, WkSoGAmb, Str As String
        Dim WkKolic As Decimal
        Dim wBrAmb As Integer = -1

        For i = 0 To KolStav - 1

            'Zema sifra i kolic
            WkSifArt = Me.lstStavki.Pole("sifart", i + 1).Trim()
            WkKolic = CDec(bZnak) * Konv.TxtVoDec(Me.lstStavki.Pole("kolic", i + 1))
            WkSoGAmb = Me.lstStavki.Pole("so_gamb", i + 1).Trim()
            If (WkSoGAmb <> "N" And WkSoGAmb <> "G") Then WkSoGAmb = "D"
            WkImeArt = Me.lstStavki.Pole("imeart", i + 1).Trim()

            If (WkSifArt <> "") AndAlso (WkKolic <> 0D) Then
                wBrAmb += 1
                bacStaAmb(wBrAmb).STSifra_Amb = WkSifArt
                bacStaAmb(wBrAmb).STKolic = WkKolic
                bacStaAmb(wBrAmb).STSoGamb = WkSoGAmb
                bacStaAmb(wBrAmb).STImeArt = WkImeArt
            End If

        Next i

        ReDim Preserve bacStaAmb(wBrAmb)
        Return True

    End Function
    '--------------------------------------------------------------------------
    'NAME: CelosnoZamenetaAmbalaza
    'DESC: Zemi gi od gridot, napravi korekcija na kolicinite, zemi gi site
    '      radi dadanje i zamena-zer-suma
    '--------------------------------------------------------------------------
    Public Shared Function CelosnoZamenetaAmbalaza(ByVal wZnakDok As Integer, _
                ByVal wStavrMojList As NasLstEd, _
                ByRef acStavkiAmb() As BazaDokr.KatAmbStav) As Boolean

        ' Starts empty, so every early return leaves an empty array. It returns False when the
        ' document-list lookup fails. Each packaging with a nonzero given amount becomes one entry
        ' with its quantity negated and so_gamb D, and no name is filled in. For example, a given
        ' amount of 24 gives STKolic -24, the same sign PotvrdiStavki stores.
        ReDim acStavkiAmb(-1)
        Dim acAmb(), acSoGAmb() As String
        Dim acKolicDadeno(), acKolicVrateno() As Decimal

        If (ZemiOdGridMatStavkiVoPole(wZnakDok, wStavrMojList, _
                acAmb, acKolicDadeno, acKolicVrateno, acSoGAmb) = False) Then
            Return False
        End If

        ' acAmb stays Nothing when no item in the document led to returnable packaging.
        If (acAmb Is Nothing) Then Return True
        Dim MaxIndAmb As Integer = UBound(acAmb)
        If (MaxIndAmb < 0) Then Return True

        Dim wIndAmb As Integer = -1
        Dim i As Integer
        Dim wSifAmb As String
        Dim wKolicAmb As Decimal
        Dim wSoGAmb As String
        Dim WZnak As Decimal = -1D

        ReDim acStavkiAmb(MaxIndAmb)
        For i = 0 To MaxIndAmb
            wSifAmb = acAmb(i)
            ' WZnak plays the part that bZnak plays in PotvrdiStavki.
            wKolicAmb = WZnak * acKolicDadeno(i)
            wSoGAmb = "D"

            If (wSifAmb <> "" AndAlso (wKolicAmb <> 0D)) Then
                wIndAmb += 1
                acStavkiAmb(wIndAmb).STSifra_Amb = wSifAmb
                acStavkiAmb(wIndAmb).STKolic = wKolicAmb
                acStavkiAmb(wIndAmb).STSoGamb = wSoGAmb
            End If
        Next
        ReDim Preserve acStavkiAmb(wIndAmb)

        Return True

    End Function

    ''' <summary>
    ''' On leaving the code box, reloads bTekFaktor for the code just typed so that the later
    ''' package and quantity exits use the right factor.
    ''' </summary>
    Private Function txtSifAmb_Izlez() As Boolean

        Me.NajdiDodPolinja(Me.txtSifAmb.Text, txtSifAmb.ImaPromena)
        Return True

    End Function

    Private Sub txtSifAmb_ImamVrednost() Handles txtSifAmb.ImamPrivrVrednost
        ' The same refresh runs when the code box raises ImamPrivrVrednost.
        Me.NajdiDodPolinja(Me.txtSifAmb.Text, txtSifAmb.ImaPromena)
    End Sub

    Private Sub lstStavki_VoNovaRedica(ByVal kojaredica As Integer) Handles lstStavki.VoNovaRedica
        ' On entering a row, reloads the factor from that row's code and recomputes its package
        ' count from its quantity, so bTekFaktor always belongs to the current row.
        NajdiDodPolinja(Me.lstStavki.Pole("sifart"), False)
        PresmPakuv()
    End Sub

    '--------------------------------------------------------------------------------
    'ALT keystrokes to Buttons are mapped here.
    '--------------------------------------------------------------------------------
    Private Sub lstStavki_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        'ALT
        If (e.Alt) Then
            ' alt-a 
            If e.KeyCode = Keys.A Then
                ' Marked handled, then does the same as F6 and btnPotv_OdiNazad: confirms and asks
                ' to go back to the document.
                e.Handled = True
                Me.CistoPotvrdi_Nazad()
            End If
        End If

    End Sub

    '----------------------------------------------------------------------------------------
    'ReturnTypes
    '----------------------------------------------------------------------------------------
    Public ReadOnly Property ImaRezultat() As Boolean
        Get
            Return bImaRezultat
        End Get
    End Property

    Public ReadOnly Property KakoPotvrda() As KakoPopolniPotvrda
        Get
            Return bKakoPotvrda
        End Get
    End Property

    Public ReadOnly Property acAmbStav() As BazaDokr.KatAmbStav()
        Get
            ' Returns the field itself; until the form has closed, it holds what the constructor
            ' received.
            Return Me.bacStaAmb
        End Get
    End Property

    ''' <summary>
    ''' Nisto leaves the returned column at zero, IstoSoDadeno copies each given amount into it, and
    ''' ZapisanoVrateno merges in the saved entries from bacStaAmb.
    ''' </summary>
    Public Enum KakoPopolniVrateno
        Nisto
        IstoSoDadeno
        ZapisanoVrateno
        ' Cistenje na ambalazata: vratenoto se pokazuva prazno, kako Nisto.
        NemaVrateno = Nisto
        Brisi = Nisto
    End Enum

    ''' <summary>
    ''' Nisto remains when the form is closed without a confirm action, for example from the
    ''' window's close box.
    ''' </summary>
    Public Enum KakoPopolniPotvrda
        Nisto
        PotvrdaCelDok
        PotvrdaNazadNaDok
    End Enum

    Private Sub NorrelorKatAmb_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' Runs on every close path, including the window's close box, so the grid is always copied
        ' into bacStaAmb and ImaRezultat set, whatever KakoPotvrda says.
        PotvrdiStavki()
        bImaRezultat = True
    End Sub

    Private Sub btnPotvrdi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPotvrdi.Click

        Me.CistoPotvrdi()

    End Sub

    Private Sub btnPotvrdiPec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPotvrdiPec.Click

        Me.CistoPotvrdiPec()

    End Sub

    Private Sub CistoPotvrdiPec()

        ' Set before Close, so the caller sees PecatiDali together with the PotvrdaCelDok result.
        bPecatiDali = True
        Me.CistoPotvrdi()

    End Sub

    Private Sub CistoPotvrdi()

        bKakoPotvrda = KakoPopolniPotvrda.PotvrdaCelDok
        ' Closing raises Closed, which copies the grid into bacStaAmb.
        Me.Close()

    End Sub

    Private Sub btnPotv_OdiNazad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPotv_OdiNazad.Click

        Me.CistoPotvrdi_Nazad()

    End Sub

    Private Sub CistoPotvrdi_Nazad()

        bKakoPotvrda = KakoPopolniPotvrda.PotvrdaNazadNaDok
        Me.Close()

    End Sub

    Private Sub btnDadeno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDadeno.Click

        ' Rebuilds the grid from the document list with returned equal to given; returned values
        ' already typed into the grid are replaced.
        CistoDadenoVrateno(KakoPopolniVrateno.IstoSoDadeno)

    End Sub

    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp

        Dim bTekstPole As Boolean = False

        ' F8, F3, F6 and F10 act on key release whatever control has focus; any exception raised
        ' here is shown in a message box and not passed on.
        Try

            Dim str As String = Me.ActiveControl.GetType().Name
            If (str = "TextBox" OrElse str = "NumTextBox" OrElse str = "TugaSifra" _
                   OrElse str = "StrTextBox" OrElse str = "Kluc" OrElse str = "OpstTextBox" _
                   OrElse str = "DatumTextBox" OrElse str = "BarTextBox") Then

                bTekstPole = True

            End If

            If (e.KeyCode = Keys.F8) Then
                e.Handled = True
                Me.CistoPotvrdi()
                Exit Sub
            End If

            If (e.KeyCode = Keys.F3) Then
                e.Handled = True
                Me.CistoPotvrdiPec()
                Exit Sub
            End If

            If (e.KeyCode = Keys.F6) Then
                e.Handled = True
                Me.CistoPotvrdi_Nazad()
                Exit Sub
            End If

            If (e.KeyCode = Keys.F10) Then
                e.Handled = True
                Me.CistoDadenoVrateno(WTrgP.NorrelorKatAmb.KakoPopolniVrateno.IstoSoDadeno)
                Exit Sub
            End If

        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException().ToString() & " " & ex.Message)
        End Try


    End Sub
    '-------------------------------------------------------------------------------
    'NAME: txtKolic_Izlez
    'DESC: Ovaa se koristi za korekcije na pakuvanje i kolic.
    '-------------------------------------------------------------------------------
    Private Function txtKolic_Izlez() As Boolean

        ' The package count is recomputed only when the row has a packaging code.
        Dim WkSifArt As String = Me.txtSifAmb.Text.Trim()
        If (WkSifArt <> "") Then
            PresmPakuv()
        End If
        Return True

    End Function

    '-------------------------------------------------------------------------------
    'NAME: txtPakuv_Izlez
    'DESC: Ako se promeni Pakuvanjeto ovaa se koristi za da ja promeni
    '      vistinskata kolicina pakuvanja.
    '-------------------------------------------------------------------------------
    Private Function txtPakuv_Izlez() As Boolean

        ' Needs a code and a positive factor. A package count of 3 with factor 12 sets the
        ' quantity to 36. A fractional count such as 2.5, or a fractional result such as 3 × 0.5 =
        ' 1.5, clears the package box and leaves the quantity unchanged. A count of 0 changes
        ' nothing.
        If (Me.txtSifAmb.Text.Trim() = "") Then Return True
        If (bTekFaktor <= 0D) Then Return True

        Dim WkPakuv As Decimal = Konv.TxtVoDec(Me.txtPakuv.Text)

        Dim WkKolic As Decimal
        If (WkPakuv <> 0D) Then
            WkKolic = WkPakuv * bTekFaktor
            If (Math.Truncate(WkPakuv) <> WkPakuv) OrElse _
            (Math.Truncate(WkKolic) <> WkKolic) Then
                Me.txtPakuv.Text = ""    'Postavi greska
            Else
                Me.txtKolic.Text = WkKolic.ToString(bKolicFormat)
            End If
        End If
        Return True

    End Function

    Private Sub PresmPakuv()

        ' Quantity 36 with factor 12 gives 3; 30 gives 2.5, which is still written, formatted with
        ' bPakuvFormat.
        If (Me.bTekFaktor > 0D) Then
            Me.txtPakuv.Text = (Konv.TxtVoDec(Me.txtKolic.Text) / bTekFaktor).ToString(Me.bPakuvFormat)
        End If

    End Sub

    '------------------------------------------------------ ----------------------------------
    'NAME: OdrPakuv
    'DESC: Vraka go pakuvanjeto za kolicinata, ako e cel broj
    '-------------------------------------------------------------------------------
    Private Function OdrPakuv(ByVal wKolic As Decimal, ByVal VoGAmb As Decimal) As String

        ' Gives a package count only when the division is whole: 24 with 12 gives "2", while 30
        ' with 12 (2.5) gives "". A zero quantity or a zero divisor also gives "".
        If (wKolic = 0D) OrElse (VoGAmb = 0D) Then Return ""

        Dim wPakuv As Decimal = wKolic / VoGAmb
        Dim wStrPakuv As String
        If (Math.Floor(wPakuv) = wPakuv) Then
            wStrPakuv = wPakuv.ToString(Me.bPakuvFormat)
        Else
            wStrPakuv = ""
        End If
        Return wStrPakuv

    End Function
    '-------------------------------------------------------------------------------
    'NAME: CistoDadenoVrateno
    'DESC: VOVedi gi sostojbite na ambalazata.
    '-------------------------------------------------------------------------------
    Private Sub CistoDadenoVrateno(ByVal KakoVrateno As KakoPopolniVrateno)

        ' The given amounts are recomputed from the document list on every call, so the grid
        ' follows the document's current items, and only the returned column depends on
        ' KakoVrateno.
        Dim acAmb(), acSoGAmb() As String
        Dim acKolicDadeno(), acKolicVrateno() As Decimal

        Dim bImaUspeh As Boolean = ZemiOdGridMatStavkiVoPole(bZnakDok, bStavrMojList, _
                acAmb, acKolicDadeno, acKolicVrateno, acSoGAmb)

        If (KakoVrateno = NorrelorKatAmb.KakoPopolniVrateno.ZapisanoVrateno) Then
            DodeliAmbStavki(acAmb, acKolicDadeno, acKolicVrateno, acSoGAmb)
        ElseIf (KakoVrateno = NorrelorKatAmb.KakoPopolniVrateno.IstoSoDadeno) Then
            StaviDadenoVoVrateno(acAmb, acKolicDadeno, acKolicVrateno)
        End If

        NapolniGrid(acAmb, acKolicDadeno, acKolicVrateno, acSoGAmb)

    End Sub

    '-------------------------------------------------------------------------------
    'NAME: ZemiOdGridMatStavkiVoPole
    'DESC: Vo slucaj da ima nepopolnets, generalno ke se zeme maksimalniot broj
    '      na redici. Ako ima nesto smrdilo, vraka FALSE
    '-------------------------------------------------------------------------------
    Private Shared Function ZemiOdGridMatStavkiVoPole(ByVal wZnakDok As Integer, ByVal wStavrMojList As NasLstEd, _
            ByRef acAmb() As String, _
            ByRef acAmbKolic() As Decimal, _
            ByRef acAmbVrateno() As Decimal, _
            ByRef acSoGAmb() As String) As Boolean

        ' The ByRef arrays grow only through DodajAmbDadeno and stay Nothing if nothing is added.
        ' Document rows with a blank code or a zero quantity are skipped. An article that is not
        ' found, or a packaging lookup that fails, returns False and stops the loop, leaving the
        ' arrays partly filled.
        Dim bMaHuba As Boolean = True

        Dim bTekBrBar As String
        Dim bKolic As Decimal
        For i As Integer = 1 To wStavrMojList.BrojNaRedici
            bTekBrBar = wStavrMojList.Pole("sifra_art", i).Trim()
            If (bTekBrBar <> "") Then
                bKolic = Konv.TxtVoDec(wStavrMojList.Pole("kolic", i))
                ' With a negative document Znak, a kolic of 10 becomes -10 here.
                bKolic = CDec(wZnakDok) * bKolic
                If (bKolic <> 0D) Then
                    Dim bBazaArt As New BazaArtikl
                    Dim wGreski As Greski
                    If (bBazaArt.Podigni(bTekBrBar, PodigniOpcii.Postoecki, wGreski)) Then
                        If (bBazaArt.Sifra_Amb <> "") Then
                            bMaHuba = DodajAmbDadeno(bBazaArt.Sifra_Amb, bKolic, acAmb, acAmbKolic, acAmbVrateno, acSoGAmb)
                        End If
                    Else
                        bMaHuba = False
                    End If
                End If
                If (bMaHuba = False) Then Exit For
            End If
        Next

        Return bMaHuba

    End Function
    '-------------------------------------------------------------------------------
    'NAME: DodajAmbDadeno
    'DESC: Vaka Kako i VraznaAmbNaVektor vo RptDokr1
    '-------------------------------------------------------------------------------
    Private Shared Function DodajAmbDadeno(ByVal wSifAmb As String, ByVal wKolicDadeno As Decimal, _
                ByRef acAmb() As String, _
                ByRef acAmbKolic() As Decimal, _
                ByRef acAmbVrateno() As Decimal, _
                ByRef acSoGAmb() As String) As Boolean

        ' Returns True whenever the packaging record is found, even when it is not returnable;
        ' only Povratna "D" with SodrziArt above zero adds anything. The amount is SodrziArt times
        ' the item quantity (2 × 10 = 20) and goes to the given column of the first slot with that
        ' code, found by code alone, unlike NajdiIndeAmbSoZnak. A new slot is appended to all four
        ' arrays with 0, 0 and "D", so the indexes stay parallel.
        Dim wGreski As Greski
        Dim Ambal As BazaAmbal
        Dim bRez As Boolean = False
        Ambal = New BazaAmbal
        If (Ambal.Podigni(wSifAmb, PodigniOpcii.Postoecki, wGreski)) Then
            bRez = True
            Dim bKolicVoGamb As Decimal
            bKolicVoGamb = Ambal.SodrziArt

            If (Ambal.Povratna = "D" AndAlso bKolicVoGamb > 0D) Then
                Dim bKolicVrateno As Decimal = bKolicVoGamb * wKolicDadeno
                Dim bAddNovZapis As Boolean
                Dim bInd As Integer
                If (acAmb Is Nothing) Then
                    bAddNovZapis = True
                Else
                    bInd = Array.IndexOf(acAmb, wSifAmb)
                    If (bInd < 0) Then
                        bAddNovZapis = True
                    End If
                End If
                If (bAddNovZapis) Then
                    UnvPole.DodajElementBaza(acAmb, wSifAmb)
                    UnvPole.DodajElementBaza(acAmbKolic, 0D)
                    UnvPole.DodajElementBaza(acAmbVrateno, 0D)
                    UnvPole.DodajElementBaza(acSoGAmb, "D")
                    bInd = UBound(acAmb)
                End If
                acAmbKolic(bInd) += bKolicVrateno
            End If
        Else
            bRez = False
        End If

        Return bRez

    End Function
    '-------------------------------------------------------------------------------------
    'NAME:DodajAmbVrateno 
    'PARAMS: 
    '   wSifAmb - Tekovna sifra na ambalazata sto se vrakja
    '   wKolicVrateno - vratena kolicina
    '   wSoGAmb - so gajbi (D/N/G)
    '   acAmb... vektori na sifri i kolicini na ambalaza
    'Ako najde zapis sto i odgovara vo vektorot, gi zbira kolicinite
    'Ako ne go najde go dodava
    '-------------------------------------------------------------------------------------
    Private Function DodajAmbVrateno(ByVal wSifAmb As String, ByVal wKolicVrateno As Decimal, _
                                ByVal wSoGAmb As String, _
                                ByRef acAmb() As String, _
                                ByRef acAmbKolic() As Decimal, _
                                ByRef acAmbVrateno() As Decimal, _
                                ByRef acSoGAmb() As String) As Boolean

        ' Always returns True. A slot with 0 given and the caller's so_gamb is appended when
        ' NajdiIndeAmbSoZnak finds no match. For example, a slot holding returned 5 (D) takes
        ' another +3 (D), making 8, but -2 (D) opens a new slot because the signs differ.
        Dim AmbOsn As BazaAmbal
        Dim bAddNovZapis As Boolean = False
        Dim bInd As Integer
        If (acAmb Is Nothing) Then
            bAddNovZapis = True
        Else
            bInd = NajdiIndeAmbSoZnak(acAmb, acAmbVrateno, acSoGAmb, wSifAmb, wKolicVrateno, wSoGAmb)
            If (bInd < 0) Then
                bAddNovZapis = True
            End If
        End If
        If (bAddNovZapis) Then
            UnvPole.DodajElementBaza(acAmb, wSifAmb)
            UnvPole.DodajElementBaza(acAmbKolic, 0D)
            UnvPole.DodajElementBaza(acAmbVrateno, 0D)
            UnvPole.DodajElementBaza(acSoGAmb, wSoGAmb)
            bInd = UBound(acAmb)
        End If

        acAmbVrateno(bInd) += wKolicVrateno
        Return True

    End Function

    '---------------------------------------------------------------------------
    'NAME: NajdiIndeAmbSoZnak
    'DESC: Go bara indeksot na ambalazata vo vektorot.
    '-- Uslov e isto da ima predznak, komplemeten na kolicinata.
    '---------------------------------------------------------------------------
    Private Function NajdiIndeAmbSoZnak(ByVal acAmb() As String, _
                                        ByVal acAmbVrateno() As Decimal, _
                                        ByVal acSoGAmb() As String, _
                                        ByVal wSifAmb As String, _
                                        ByVal wKolicVrateno As Decimal, _
                                        ByVal wSoGAmb As String) As Integer
        ' Returns the first slot with the same code, the same so_gamb and a returned value of the
        ' same sign as the new amount, with zero counting as either sign; returns -1 when there is
        ' none or when acAmb is Nothing.
        Dim i, GMaxVrateno As Integer
        Dim GSodrzina As Decimal
        Dim Ind As Integer = -1

        If (acAmb Is Nothing) Then Return -1

        GMaxVrateno = UBound(acAmb)
        For i = 0 To GMaxVrateno
            If (acAmb(i) = wSifAmb) Then
                GSodrzina = acAmbVrateno(i)
                If (wKolicVrateno >= 0D) AndAlso (GSodrzina >= 0) Then
                    'Ako se razlikuva SoGamb, ne go zema.
                    If (acSoGAmb(i) <> wSoGAmb) Then Continue For
                    Ind = i
                    Exit For
                ElseIf (wKolicVrateno <= 0D) AndAlso (GSodrzina <= 0) Then
                    'Ako se razlikuva SoGamb, ne go zema.
                    If (acSoGAmb(i) <> wSoGAmb) Then Continue For
                    Ind = i
                    Exit For
                End If
            End If
        Next i
        Return Ind

    End Function
    '-------------------------------------------------------------------------------
    'NAME: NapolniGrid
    'DESC: Gi polni redicite na gridot od vektorite.
    '-------------------------------------------------------------------------------
    Private Sub NapolniGrid(ByVal acAmb() As String, _
               ByVal acAmbKolic() As Decimal, _
               ByVal acAmbVrateno() As Decimal, ByVal acSoGAmb() As String)

        ' Clears the grid and adds one row per slot in the column order OtvoriLista set: code,
        ' name, the package count derived from the returned amount via OdrPakuv (a VoGAmb of 0 is
        ' read as 1), the returned amount in kolic, so_gamb, and the given amount in dadeno. An
        ' unknown code still gets a row, with a blank name and package count.
        Dim i As Integer
        Dim KolkuZapisi As Integer

        Me.lstStavki.PocniCrtanje()
        Me.lstStavki.BrisiLista()

        If (acAmb Is Nothing) Then
            KolkuZapisi = -1
        Else
            KolkuZapisi = UBound(acAmb)
        End If

        Dim Niza() As String
        Dim WkImeAmb As String
        Dim StrPakuvanje As String
        Dim WkKolicVoGamb As Decimal
        Dim BarKod As String
        Dim WSoGAmb As String
        Dim WkKolic As Decimal
        Dim WkBazaAmb As BazaAmbal
        Dim wGreski As Greski

        For i = 0 To KolkuZapisi
            WkBazaAmb = New BazaAmbal
            BarKod = acAmb(i)
            WkKolic = acAmbVrateno(i)
            WSoGAmb = acSoGAmb(i)

            If (WkBazaAmb.Podigni(BarKod, PodigniOpcii.Postoecki, wGreski)) Then
                WkImeAmb = WkBazaAmb.ImeAmb
                WkKolicVoGamb = WkBazaAmb.VoGAmb
                If (WkKolicVoGamb = 0D) Then WkKolicVoGamb = 1D
                StrPakuvanje = OdrPakuv(WkKolic, WkKolicVoGamb)
            Else
                WkImeAmb = ""
                StrPakuvanje = ""
            End If

            Niza = New String() {BarKod, WkImeAmb, StrPakuvanje, WkKolic.ToString(bKolicFormat).ToString, _
                     WSoGAmb, _
                     acAmbKolic(i).ToString(bKolicFormat)}
            Me.lstStavki.DodajRedica(Niza)
        Next

        ' The trailing empty row is where the user can enter further packaging.
        Me.lstStavki.DodajRedica()
        Me.lstStavki.ZavrsiCrtanjeBezFokus()
        Me.lstStavki.Pocni()

    End Sub
    '--------------------------------------------------------------------------------
    'NAME: DodeliAmbStavki
    'DESC: Gi dodava zapisanite vrateni stavki (bacStaAmb) vo vektorite.
    '--------------------------------------------------------------------------------
    Private Sub DodeliAmbStavki(ByRef acAmb() As String, _
                                ByRef acAmbKolic() As Decimal, _
                                ByRef acAmbVrateno() As Decimal, _
                                ByRef acSoGAmb() As String)

        ' Each saved entry with a code and a nonzero quantity is multiplied by bZnak, which undoes
        ' the sign PotvrdiStavki stored (-5 becomes 5), and is merged through DodajAmbVrateno. A
        ' code that is not among the given packaging gets its own slot with 0 given.
        Dim wIndVratAmb, GMaxVrateno As Integer
        Dim GKolic As Decimal
        Dim GSoGAmb As String

        If (bacStaAmb Is Nothing) Then
            GMaxVrateno = -1
        Else
            GMaxVrateno = UBound(bacStaAmb)
        End If
        For wIndVratAmb = 0 To GMaxVrateno
            Dim i As Integer = wIndVratAmb
            If (bacStaAmb(i).STSifra_Amb <> "") Then
                GKolic = CDec(bZnak) * bacStaAmb(i).STKolic
                GSoGAmb = bacStaAmb(i).STSoGamb
                If (GKolic <> 0D) Then
                    DodajAmbVrateno(bacStaAmb(i).STSifra_Amb, GKolic, GSoGAmb, _
                                acAmb, acAmbKolic, acAmbVrateno, acSoGAmb)
                End If
            End If
        Next

    End Sub
    '--------------------------------------------------------------------------------
    'NAME: StaviDadenoVoVrateno
    'DESC: Vratenoto se postavuva isto so dadenoto.
    '--------------------------------------------------------------------------------
    Private Sub StaviDadenoVoVrateno(ByRef acAmb() As String, _
                                     ByRef acAmbKolic() As Decimal, _
                                     ByRef acAmbVrateno() As Decimal)

        ' Copies given into returned index by index, which relies on the two arrays having the
        ' same length.
        Dim GMaxVrateno As Integer

        If (acAmbVrateno Is Nothing) Then
            GMaxVrateno = -1
        Else
            GMaxVrateno = UBound(acAmbVrateno)
        End If
        For i As Integer = 0 To GMaxVrateno
            acAmbVrateno(i) = acAmbKolic(i)
        Next

    End Sub

    ''' <summary>
    ''' Set only by CistoPotvrdiPec, from btnPotvrdiPec or F3; nothing in this class clears it.
    ''' </summary>
    Private bPecatiDali As Boolean = False

    Public ReadOnly Property PecatiDali() As Boolean
        Get
            Return bPecatiDali
        End Get
    End Property

End Class
