''' <summary>
''' Serves as the base form for data-entry screens. Derived screens build their layout by calling
''' the Dod*, NovGroup* and Zavrsi* methods, which place labels, fields, buttons, radio buttons and
''' check boxes from one shared cursor (TekX, TekY, TekYOff, PocY, TekIndex) and a set of pixel
''' constants. Field widths are given in characters and turned into pixels at 11.5 per character.
''' Captions are looked up through resTek.GetStrRob unless they start with PrefixNeKod. Each field
''' is recorded with its caption label in MapTxtVoLbl, so once DodeliHandleri has wired Enter and
''' Validated, focusing a field paints it and its label and leaving it restores both. Form-level key
''' handlers collect a Ctrl+B barcode and turn Enter into Tab, and a shared counter cascades new
''' windows.
''' </summary>
Public Class EkranOpst

    ''' <summary>
    ''' Runs the designer setup first, then DrugoInicEkr. That points layout at the form itself and
    ''' stores wAktMoznost, which OpstiPodatociForma later uses to name the window.
    ''' </summary>
    Public Sub New(ByVal wAktMoznost As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Call DrugoInicEkr(wAktMoznost)
    End Sub

#Region " Sopstveni varijabli i konstanti "
    ''' <summary>
    ''' A caption beginning with this prefix is shown as written once the prefix is removed, e.g.
    ''' "#nekod#Total" becomes "Total". Any other caption is passed as a key to resTek.GetStrRob.
    ''' </summary>
    Public Shared PrefixNeKod As String = "#nekod#"
    Public Shared PrefixDaKod As String = "#dakod#"

    Public StabilenE As Boolean = True       ' Znaci koi ekrani nemaat promena vrz DataView i DataGrid
    Public EscapeZatvoriForma As Boolean = True
    ''' <summary>
    ''' Holds the characters of a barcode being read. It is cleared on Ctrl+B, filled in
    ''' Preview_KeyPress and handed to BarKodProcitan on Enter.
    ''' </summary>
    Protected AkumBarKod As String
    ''' <summary>
    ''' Base height that ZgolemenaVisina adds rows of spacing to.
    ''' </summary>
    Protected KonfDefVisinaForma As Integer = 550
    Protected KonfDefFontForma As String = TekProm.fontTekNum
    Protected KonfDefTockiFont As Integer = 10          ' Podrazbirana golemina 32 + 10 = 42 + 9 (labela) = 51 + 32 (Gap) = 83 ... mesto vo tek red vo ekran
    Protected KonfDefTockiLabela As Integer = 9

    ' Konfiguracija na Raster
    Private MapTxtVoLbl As New Hashtable 'Sodrzi delovi od oformuvanje na hashtable pobrzo managiranje na boja ..
    ''' <summary>
    ''' Pixel offsets for radio and check box groups. NovGroupRadio, NovGroupCheckBox, DodPoleRadio,
    ''' DodPoleCheckBox and their Zavrsi* methods use these instead of the edit-field offsets below.
    ''' </summary>
    Private KonfPrvGoreXRadio As Integer = 16
    Protected KonfPrvGoreYRadio As Integer = 20
    Private KonfOffPosleYRadio As Integer = 25
    Private KonfOffPrvoPoleXRadio As Integer = 10
    Private KonfOffPrvoPoleYRadio As Integer = 22
    Private KonfOffSlednoPoleYRadio As Integer = 20
    Private KonfVisinaTockiRadio As Integer = 16
    Protected KonfSirinaTockiRadio As Integer = 170
    Private KonfSirinaTockiCheckBox As Integer = 160

    ''' <summary>
    ''' Offsets for edit-field groups. SetirajParamForma rewrites KonfPrvGoreY, KonfOffPrvoPoleY,
    ''' KonfOffSlednoPoleY and KonfOffPosleY for denser masks, so it has to run before the first
    ''' group is placed.
    ''' </summary>
    Private KonfPrvGoreX As Integer = 16
    Protected KonfPrvGoreY As Integer = 20
    Protected KonfOffPrvoPoleX As Integer = 10
    Private KonfOffPrvoPoleY As Integer = 22
    ''' <summary>
    ''' The Me variants start their first field at X 26 and move TekY down 6 from where it already
    ''' stands. The group variants start at X 10 and set Y to 22 inside the group.
    ''' </summary>
    Protected KonfOffPrvoMePoleX As Integer = 26
    Private KonfOffPrvoMePoleY As Integer = 6

    Private KonfOffPosleY As Integer = 25
    Private KonfOffSlednaGrupaY As Integer = 5

    Private KonfOffSlednoPoleY As Integer = 30
    ''' <summary>
    ''' Extra Y added to the first DodPole of a group. NovGroup with a nonblank title adds 10 to it,
    ''' and CistNovGroup and ZavrsiGroup set it back to 0.
    ''' </summary>
    Private bTurniPrvoPoleY As Integer = 0
    Private KonfOffSlednoPoleYPriGroupSoNaslov As Integer = 10

    Private KonfVisinaTocki As Integer = 22
    Protected KonfSirinaLabelaTocki As Integer = 156
    Protected KonfSirinaDesnaLabelaTocki As Integer = 122
    Private KonfSirinaDesnaLabelaTockiSkr As Integer = 126
    Protected KonfOffX As Integer = 164
    Protected KonfOffXDesno As Integer = 130
    ''' <summary>
    ''' Converts widths in characters to pixels. Convert.ToInt32 rounds halves to even, so 5
    ''' characters give 57.5, stored as 58, and 3 characters give 34.5, stored as 34.
    ''' </summary>
    Private KonfProsecnaSirinaChar As Single = 11.5
    Private KonfProsecnaVisinaChar As Single = 14.5
    Private KonfOffXOpis As Integer = 10
    Protected KonfPlusXDesno As Integer = 320
    Private KonfPlusXDesnoSkr As Integer = 220

    Private KonfSirinaDesnoSkr As Integer = 200
    Private KonfRastojIstRed As Integer = 20
    Private KonfPredDodpole As Integer = 7
    Private KonfOffSlednoPoleXOdPreth As Integer = 20
    ''' <summary>
    ''' A caption longer than 23 characters gets a label 9 pixels taller (22 + 9 = 31) in DodPole
    ''' and DodPoleMe.
    ''' </summary>
    Private KonfCharsLabela As Integer = 23
    Private KonfDodatnaVisina As Integer = 9

    ''' <summary>
    ''' Layout cursor shared by all Dod* methods. TekContainer receives the controls of the Me
    ''' variants and TekGroup those of the group variants. TekX and TekY give the current row within
    ''' that parent, TekYOff carries extra height from a tall label into the next row, and TekIndex
    ''' supplies tab order.
    ''' </summary>
    Private TekContainer As Control
    Private TekGroup As Control
    Private TekY As Integer
    Private TekYOff As Integer
    Private TekX As Integer
    Private TekIndex As Integer
    Private MojTabIndex As Integer = 0

    ''' <summary>
    ''' PocY is the Y where the current group or ungrouped block starts; after a Zavrsi* call it is
    ''' where the next one may begin. PrvoPole marks that the next field is the first of its group.
    ''' </summary>
    Private PocY As Integer
    Private PrvoPole As Boolean

    ''' <summary>
    ''' Stays True until the first group in the current container is opened, so that group goes to
    ''' the fixed top offset instead of below PocY. NovContainer and DefContainer set it again.
    ''' </summary>
    Private DaliPrv As Boolean = True

    Private TipEkran As TipoviEkrani = TipoviEkrani.Maska
    Private MaxY As Integer = 0
    Private bAktMoznost As String = ""

    Private PocnaBarKod As Boolean = False

    Private FontNum As Font
    Private FontOpst As Font
    Private FontLabela As Font

    Public Shared KonfSirinaLabelaTockiSiroka As Integer = 296
    Public Shared KonfOffXSirokaLbl As Integer = 304
    Public Shared KonfOffXDesnoChkVoNiza As Integer = 81

    ''' <summary>
    ''' Shared by every EkranOpst instance, so each window positioned through NajdiLocation or
    ''' ForsirajMinLocation advances the cascade for the next one; the value cycles from 1 to 10.
    ''' Methods that take a KojPoRed parameter shadow this field and leave it untouched.
    ''' </summary>
    Private Shared KojPoRed As Integer = 0
    Private Shared KonfOffTabControlY As Integer = 23
    Private Shared KonfOffSlednaFormaX As Integer = 20
    Private Shared KonfOffSlednaFormaY As Integer = 10
    Private Shared KonfOffSlednaFormaXMin As Integer = 5
    Private Shared KonfOffSlednaFormaYMin As Integer = 5
    Private Shared KonfMaxSledniFormiNadolu As Integer = 2
    Private Shared KonfMaxSledniFormi As Integer = 10

#End Region

#Region " Pocetok i uvod na klasa "

    ''' <summary>
    ''' DefContainer has to run before any layout call, since the Me variants add to TekContainer,
    ''' which is Nothing until then.
    ''' </summary>
    Private Sub DrugoInicEkr(ByVal wAktMoznost As String)
        Call DefContainer()
        Call StaviAktMoznost(wAktMoznost)
    End Sub

    Protected Property KojTipEkran() As TipoviEkrani
        Get
            KojTipEkran = TipEkran
        End Get
        Set(ByVal Value As TipoviEkrani)
            TipEkran = Value
        End Set
    End Property
#End Region

#Region " Work with event - Poraki, boers, funkcii A-level "

    Public Sub StaviAktMoznost(ByVal wAktMoznost As String)
        bAktMoznost = wAktMoznost
    End Sub


    ReadOnly Property AktMoznost() As String
        Get
            AktMoznost = bAktMoznost
        End Get
    End Property

    ''' <summary>
    ''' Overridden by screens that have a left menu. The Nothing default is passed straight to
    ''' MeniLevo.MeniLevoPrik.
    ''' </summary>
    Protected Overridable Function DefMeniLevo() As String()
        Return Nothing
    End Function

    ''' <summary>
    ''' Returning False turns off the Enter-to-Tab handling in Preview_KeyPress. Barcode capture
    ''' still runs, because it is checked before this.
    ''' </summary>
    Protected Overridable Function MozePreviewNavig() As Boolean
        Return True
    End Function


    Protected Overridable Function DelegirajKeyUp() As Boolean
        DelegirajKeyUp = False
    End Function

    Protected Overridable Sub ObrabKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    End Sub

    ''' <summary>
    ''' Background restored to labels, check boxes and radio buttons on Validated. A screen that
    ''' overrides it gets the same colour back after each highlight.
    ''' </summary>
    Protected Overridable Function BojaPozadina() As Color
        Return Color.FromArgb(214, 214, 231)
    End Function

    Private Function BojaAktivnaLabela() As Color
        Return Color.FromArgb(189, 189, 214)
    End Function

    Private Function BojaAktivnoPole() As Color
        Return Color.FromArgb(255, 255, 192)
    End Function

    ''' <summary>
    ''' Colour a field gets on leaving it: the system control colour when it cannot be edited,
    ''' WhiteSmoke otherwise. Text boxes pass ReadOnly, while the date, list and combo handlers pass
    ''' Not Enabled.
    ''' </summary>
    Private Function BojaValidiranoPole(ByVal DaliReadOnly As Boolean) As Color
        If DaliReadOnly Then
            BojaValidiranoPole = System.Drawing.SystemColors.Control
        Else
            BojaValidiranoPole = System.Drawing.Color.WhiteSmoke
        End If
    End Function


    ''' <summary>
    ''' NumTextBox and DatumTextBox always get FontNum. For TugaSifra and Kluc, KirZaradiPrebar is
    ''' checked before SamoNum, so a numeric-only code that also has KirZaradiPrebar still gets
    ''' FontOpst. Every other control gets FontOpst.
    ''' </summary>
    Private Function OdrediFont(ByVal Kontrola As Control) As Font
        If TypeOf Kontrola Is NumTextBox OrElse TypeOf Kontrola Is DatumTextBox Then
            OdrediFont = FontNum
        ElseIf TypeOf Kontrola Is TugaSifra Then
            Dim MojaSifra As TugaSifra = CType(Kontrola, TugaSifra)
            If MojaSifra.KirZaradiPrebar Then
                OdrediFont = FontOpst
            ElseIf MojaSifra.SamoNum Then
                OdrediFont = FontNum
            Else
                OdrediFont = FontOpst
            End If
        ElseIf TypeOf Kontrola Is Kluc Then
            Dim MojKluc As Kluc = CType(Kontrola, Kluc)
            If MojKluc.KirZaradiPrebar Then
                OdrediFont = FontOpst
            ElseIf MojKluc.SamoNum Then
                OdrediFont = FontNum
            Else
                OdrediFont = FontOpst
            End If
        Else
            OdrediFont = FontOpst
        End If
    End Function

    ''' <summary>
    ''' Only a TugaSifra with LatinOpis gets FontNum for its description label; every other
    ''' control's description gets FontOpst.
    ''' </summary>
    Private Function OdrediFontOpis(ByVal Labela As Label, ByVal OrigKontrola As Control) As Font
        If TypeOf OrigKontrola Is TugaSifra Then
            Dim MojaSifra As TugaSifra = CType(OrigKontrola, TugaSifra)
            If MojaSifra.LatinOpis Then
                OdrediFontOpis = FontNum
            Else
                OdrediFontOpis = FontOpst
            End If
        Else
            OdrediFontOpis = FontOpst
        End If
    End Function

    Protected Overridable Sub NeposrednoPredPocetok()
    End Sub

    Public Overridable Function SakaPrekin() As Boolean
        Return Nothing
    End Function


#End Region

#Region " Podrazbirani Parametri i Layout na Forma "
    ' =================================================================================================================
    ' =================================================================================================================
    ' Offseti za Y koordinata  (za pogolema gustina povekje prodot ..)
    ' =================================================================================================================
    Protected Sub SetirajParamForma(ByVal MojaTipMaska As TekProm.TipoviMaski)
        ' Only the four named densities change anything; any other value keeps the defaults. For
        ' example, PreGusta moves the first group to Y 5 and spaces rows 24 apart instead of 30.
        ' The group and field methods read these fields as they place controls, so later calls do
        ' not move what is already placed.
        If MojaTipMaska = TekProm.TipoviMaski.PreGusta Then
            KonfPrvGoreY = 5
            KonfOffSlednoPoleY = 24
            KonfOffPrvoPoleY = 8
            KonfOffPosleY = 30
        ElseIf MojaTipMaska = TekProm.TipoviMaski.Gusta Then
            KonfPrvGoreY = 21
            KonfOffSlednoPoleY = 26
            KonfOffPrvoPoleY = 10
            KonfOffPosleY = 30
        ElseIf MojaTipMaska = TekProm.TipoviMaski.Sredna Then
            KonfOffSlednoPoleY = 33
            KonfOffPrvoPoleY = 10
        ElseIf MojaTipMaska = TekProm.TipoviMaski.Mala Then
            KonfOffSlednoPoleY = 40
        End If
    End Sub

    ''' <summary>
    ''' The window title is the menu name of the value given to the constructor. Every overload ends
    ''' in PostaviFont, so one of them must be called before fields are placed; until then the font
    ''' fields are Nothing.
    ''' </summary>
    Protected Sub OpstiPodatociForma(ByVal Kod As String)
        Me.Text = MeniAktSite.MeniMapIme(bAktMoznost)
        Call PostaviFont()
    End Sub

    Protected Sub OpstiPodatociForma(ByVal Visina As Integer)
        Me.Height = Visina
        Call PostaviFont()
    End Sub

    Protected Sub OpstiPodatociForma(ByVal Sirina As Integer, ByVal Visina As Integer)
        Me.Height = Visina
        Me.Width = Sirina
        Call PostaviFont()
    End Sub

    Protected Sub OpstiPodatociForma(ByVal ImeFont As String, ByVal TockiFont As Integer)
        Me.Font = New System.Drawing.Font(ImeFont, TockiFont)
        Call PostaviFont()
    End Sub

    Protected Sub OpstiPodatociForma(ByVal Kod As String, ByVal Visina As Integer, ByVal ImeFont As String, ByVal TockiFont As Integer)
        Me.Text = MeniAktSite.MeniMapIme(bAktMoznost)
        Me.Font = New System.Drawing.Font(ImeFont, TockiFont)
        Me.Height = Visina
        Call PostaviFont()
    End Sub

    Protected Sub OpstiPodatociForma(ByVal Kod As String, ByVal Visina As Integer, ByVal ImeFont As String, ByVal TockiFont As Integer, ByVal Sirina As Integer)
        Me.Text = MeniAktSite.MeniMapIme(bAktMoznost)
        Me.Font = New System.Drawing.Font(ImeFont, TockiFont)
        Me.Height = Visina
        Me.Width = Sirina
        Call PostaviFont()
    End Sub

    ''' <summary>
    ''' Only stores the sizes. They take effect when PostaviFont next runs, so call this before
    ''' OpstiPodatociForma.
    ''' </summary>
    Protected Sub SetFontSizeTxtLbl(ByVal TockiTxt As Integer, ByVal TockiLbl As Integer)
        KonfDefTockiFont = TockiTxt
        KonfDefTockiLabela = TockiLbl
    End Sub

    ''' <summary>
    ''' FontNum and FontLabela always use the numeric face; only FontOpst uses TekProm.fontTek.
    ''' </summary>
    Private Sub PostaviFont()
        FontOpst = New Font(TekProm.fontTek, KonfDefTockiFont)
        ' A font this machine lacks (MAC C Swiss off Windows) comes as a taller stand-in, whose line
        ' Mono draws in no button or field of the screens' height: the Latin font then.
        If FontOpst.Name <> TekProm.fontTek Then FontOpst = New Font(TekProm.fontTekNum, KonfDefTockiFont)
        FontNum = New Font(TekProm.fontTekNum, KonfDefTockiFont)
        FontLabela = New Font(TekProm.fontTekNum, KonfDefTockiLabela)
    End Sub

    ''' <summary>
    ''' Adds rows of field spacing to the base height. At the default spacing of 30, 2.5 rows give
    ''' 550 + 75 = 625; at the Gusta spacing of 26 they give 550 + 65 = 615.
    ''' </summary>
    Protected Function ZgolemenaVisina(ByVal Redovi As Single) As Integer
        ZgolemenaVisina = KonfDefVisinaForma + Convert.ToInt32(Redovi * KonfOffSlednoPoleY)

    End Function

    Protected Overridable Sub SrediNaEnter()
    End Sub
#End Region

#Region " Podalok layout rutini - Add base controls defaults "

    ''' <summary>
    ''' Lets a derived screen read the cursor, so it can place its own control on the current row.
    ''' </summary>
    Protected Sub KadeSumTek(ByRef X As Integer, ByRef Y As Integer)     ' so ByRef vakvi se smestuvaat izleznite parametri na Sub ..
        X = TekX
        Y = TekY
    End Sub

    ''' <summary>
    ''' Later Me-variant fields go into this control, and DaliPrv makes the next group start at the
    ''' top offset again. TekY and PocY are not reset here; NovBezGroup does that.
    ''' </summary>
    Public Sub NovContainer(ByVal NovContainer As Control)     ' pr. Parent
        TekContainer = NovContainer
        DaliPrv = True
    End Sub

    Protected Sub DefContainer()
        TekContainer = Me
        DaliPrv = True
    End Sub

    ''' <summary>
    ''' Places the tab control 23 pixels down at the form's current width and anchors it left and
    ''' right, so it stretches horizontally with the form while keeping the given height.
    ''' </summary>
    Public Sub NovTabCel(ByVal TabCel As TabControl, ByVal Visina As Integer)
        TekContainer.Controls.Add(TabCel)
        TabCel.Location = New Point(0, KonfOffTabControlY)
        TabCel.Size = New Size(Me.Width, Visina)
        TabCel.Anchor = CType(AnchorStyles.Left Or AnchorStyles.Right, AnchorStyles)
    End Sub

    ''' <summary>
    ''' Fixed-width variant anchored to the top left and placed at YKoord (default 0) rather than
    ''' 23.
    ''' </summary>
    Public Sub NovTabCelFixSir(ByVal TabCel As TabControl, ByVal Visina As Integer, ByVal Sirina As Integer, Optional ByVal YKoord As Integer = 0)
        TekContainer.Controls.Add(TabCel)
        TabCel.Location = New Point(0, YKoord)
        TabCel.Size = New Size(Sirina, Visina)
        TabCel.Anchor = CType(AnchorStyles.Top Or AnchorStyles.Left, AnchorStyles)
    End Sub

    Public Sub NovTabCelAnchorGore(ByVal TabCel As TabControl, ByVal Visina As Integer)
        TekContainer.Controls.Add(TabCel)
        TabCel.Location = New Point(0, KonfOffTabControlY)
        TabCel.Size = New Size(Me.Width, Visina)
        TabCel.Anchor = CType(AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right, AnchorStyles)
    End Sub

    ''' <summary>
    ''' The page caption is resolved the same way as field captions. The page is added to TabCel,
    ''' not to TekContainer.
    ''' </summary>
    Public Sub NovTabEden(ByVal KodIliTekst As String, ByVal TabNov As OpstTabPage, ByVal TabCel As TabControl)
        Dim PodTekst As String

        If KodIliTekst.StartsWith(EkranOpst.PrefixNeKod) Then
            PodTekst = OcistiOdPrefix(KodIliTekst, EkranOpst.PrefixNeKod)
        Else
            PodTekst = resTek.GetStrRob(KodIliTekst)
        End If

        TabNov.Text = PodTekst
        TabCel.TabPages.Add(TabNov)
    End Sub

    ''' <summary>
    ''' The panel is 10 pixels narrower than the current container and scrolls once its children
    ''' pass Visina. It does not become TekContainer; call NovContainer for that.
    ''' </summary>
    Public Sub NovPanel(ByVal pnlDodaj As Panel, ByVal Visina As Integer, ByVal OffSet As Integer)
        TekContainer.Controls.Add(pnlDodaj)
        pnlDodaj.Location = New Point(0, OffSet)
        pnlDodaj.Size = New Size(TekContainer.Width - 10, Visina)
        pnlDodaj.AutoScroll = True
        pnlDodaj.BorderStyle = BorderStyle.Fixed3D
    End Sub


#End Region

#Region " Podalok layout rutini - Add controls with label and textfield or label "
    ''' <summary>
    ''' Places a label on the current row without moving down, at the X a DodPoleMeDesnoTxt with the
    ''' same KojPoRed, SirChar and OffX would get, so captions line up with those fields. E.g. TekX
    ''' 26, SirChar 8 (92 px), KojPoRed 1, OffX 0 gives 26 + 164 + 112 = 302.
    ''' </summary>
    Public Sub DodLabelaMeDesno(ByVal KojPoRed As Integer, ByVal SirChar As Integer, ByVal lbl As Label, ByVal Tekst As String, ByVal OffX As Integer)
        Dim NoSirina As Integer = Convert.ToInt32(SirChar * KonfProsecnaSirinaChar)

        If PrvoPole Then
            TekX = KonfOffPrvoMePoleX
            TekY = TekY + KonfOffPrvoMePoleY
            PrvoPole = False
        End If
        TekIndex = TekIndex + 1

        lbl.Location = New Point(TekX + KonfOffX + OffX + KojPoRed * (NoSirina + KonfRastojIstRed), TekY)
        lbl.AutoSize = True
        lbl.Text = Tekst
        lbl.Font = FontLabela
        TekContainer.Controls.Add(lbl)
    End Sub


    ''' <summary>
    ''' Starts a new row the way DodPoleMe does but holds only a caption. The leading space matches
    ''' the captions of fields.
    ''' </summary>
    Public Sub DodLabelaMe(ByVal KodIliTekst As String, ByVal lbl As Label)
        Dim PodTekst As String

        If KodIliTekst.StartsWith(EkranOpst.PrefixNeKod) Then
            PodTekst = OcistiOdPrefix(KodIliTekst, EkranOpst.PrefixNeKod)
        Else
            PodTekst = resTek.GetStrRob(KodIliTekst)
        End If

        If PrvoPole Then
            TekX = KonfOffPrvoMePoleX
            TekY = TekY + KonfOffPrvoMePoleY
            PrvoPole = False
        Else
            TekY = TekY + KonfOffSlednoPoleY + TekYOff
        End If
        ' TekYOff is used once: it pushes this row down by the extra height of the previous tall
        ' label and is then cleared.
        TekYOff = 0

        lbl.Location = New Point(TekX, TekY)
        lbl.AutoSize = True
        lbl.Text = " " & PodTekst
        lbl.Font = FontLabela
        TekContainer.Controls.Add(lbl)
    End Sub

    ''' <summary>
    ''' Leaves an empty gap of Faktor rows; e.g. Faktor 0.5 at spacing 30 moves TekY down 15. On a
    ''' first field the first-field offsets are applied first, so the gap is measured from there.
    ''' </summary>
    Public Sub NadoluTekMe(Optional ByVal Faktor As Single = 1)
        Dim NoSirina As Integer = Convert.ToInt32(Faktor * KonfOffSlednoPoleY)

        If PrvoPole Then
            TekX = KonfOffPrvoMePoleX
            TekY = TekY + KonfOffPrvoMePoleY
            PrvoPole = False
        End If
        TekY = TekY + NoSirina
    End Sub

    ''' <summary>
    ''' Moves the cursor right by SirChar characters. Later rows keep the new TekX until the next
    ''' group resets it.
    ''' </summary>
    Protected Sub DesnoTekMe(ByVal SirChar As Integer)
        Dim NoSirina As Integer = Convert.ToInt32(SirChar * KonfProsecnaSirinaChar)
        If PrvoPole Then
            TekX = KonfOffPrvoMePoleX
            TekY = TekY + KonfOffPrvoMePoleY
            PrvoPole = False
        End If

        TekX = TekX + NoSirina
    End Sub

    ''' <summary>
    ''' Group counterpart of NadoluTekMe. On a first field it sets TekY to 22 inside the group
    ''' instead of adding to it.
    ''' </summary>
    Protected Sub NadoluTek(Optional ByVal Faktor As Single = 1)
        If PrvoPole Then
            TekX = KonfOffPrvoPoleX
            TekY = KonfOffPrvoPoleY
            PrvoPole = False
        End If

        TekY = TekY + Convert.ToInt32(Faktor * KonfOffSlednoPoleY)
    End Sub

    Protected Sub DesnoTek(ByVal SirChar As Integer)
        Dim NoSirina As Integer = Convert.ToInt32(SirChar * KonfProsecnaSirinaChar)

        If PrvoPole Then
            TekX = KonfOffPrvoPoleX
            TekY = KonfOffPrvoPoleY
            PrvoPole = False
        End If

        TekX = TekX + NoSirina
    End Sub

    ''' <summary>
    ''' Caption-only row inside the current group, added to TekGroup. TekIndex is not advanced,
    ''' since a label takes no tab stop.
    ''' </summary>
    Protected Sub DodLabela(ByVal KodIliTekst As String, ByVal lbl As Label)
        Dim PodTekst As String

        If KodIliTekst.StartsWith(EkranOpst.PrefixNeKod) Then
            PodTekst = OcistiOdPrefix(KodIliTekst, EkranOpst.PrefixNeKod)
        Else
            PodTekst = resTek.GetStrRob(KodIliTekst)
        End If

        If PrvoPole Then
            TekX = KonfOffPrvoPoleX
            TekY = KonfOffPrvoPoleY
            PrvoPole = False
        Else
            TekY = TekY + KonfOffSlednoPoleY + TekYOff
        End If
        TekYOff = 0

        lbl.Location = New Point(TekX, TekY)
        lbl.AutoSize = True
        lbl.Text = " " & PodTekst

        lbl.Font = FontLabela

        TekGroup.Controls.Add(lbl)
    End Sub

    ''' <summary>
    ''' Group counterpart of DodLabelaMeDesno, without OffX: X = TekX + 164 + KojPoRed × (width +
    ''' 20). As a first field it adds 22 to TekY rather than setting it.
    ''' </summary>
    Public Sub DodLabelaDesno(ByVal KojPoRed As Integer, ByVal SirChar As Integer, ByVal lbl As Label, ByVal Tekst As String, ByVal OffX As Integer)
        Dim NoSirina As Integer = Convert.ToInt32(SirChar * KonfProsecnaSirinaChar)

        If PrvoPole Then
            TekX = KonfOffPrvoPoleX
            TekY = TekY + KonfOffPrvoPoleY
            PrvoPole = False
        End If

        TekIndex = TekIndex + 1

        lbl.Location = New Point(TekX + KonfOffX + KojPoRed * (NoSirina + KonfRastojIstRed), TekY)
        lbl.AutoSize = True
        lbl.Text = Tekst
        lbl.Font = FontLabela
        TekGroup.Controls.Add(lbl)
    End Sub

    ''' <summary>
    ''' A button takes a row like a field, starting at TekX with no label column. Its width is
    ''' SirChar × 11.5, e.g. 12 characters give 138 pixels, and it takes the next tab index.
    ''' </summary>
    Protected Sub DodButton(ByVal Kod As String, ByVal SirChar As Integer, ByVal btn As Button)
        Dim NoSirina As Integer = Convert.ToInt32(SirChar * KonfProsecnaSirinaChar)

        If PrvoPole Then
            TekX = KonfOffPrvoPoleX
            TekY = KonfOffPrvoPoleY
            PrvoPole = False
        Else
            TekY = TekY + KonfOffSlednoPoleY + TekYOff
        End If
        TekYOff = 0

        btn.Location = New Point(TekX, TekY)
        btn.Text = " " & resTek.GetStrRob(Kod)
        btn.Width = NoSirina
        TekIndex = TekIndex + 1
        btn.TabIndex = TekIndex
        TekGroup.Controls.Add(btn)
    End Sub


    ''' <summary>
    ''' Me-variant button, added to TekContainer with the Me first-field offsets.
    ''' </summary>
    Protected Sub DodButtonMe(ByVal Kod As String, ByVal SirChar As Integer, ByVal btn As Button)
        Dim NoSirina As Integer = Convert.ToInt32(SirChar * KonfProsecnaSirinaChar)

        If PrvoPole Then
            TekX = KonfOffPrvoMePoleX
            TekY = TekY + KonfOffPrvoMePoleY
            PrvoPole = False
        Else
            TekY = TekY + KonfOffSlednoPoleY + TekYOff
        End If
        TekYOff = 0

        btn.Location = New Point(TekX, TekY)
        btn.Text = " " & resTek.GetStrRob(Kod)
        btn.Width = NoSirina
        TekIndex = TekIndex + 1
        btn.TabIndex = TekIndex
        TekContainer.Controls.Add(btn)
    End Sub

    ''' <summary>
    ''' After the field is placed, a trailing label goes 7 pixels past the end of the input on the
    ''' same row, at TekX + 164 + width + 7. Its caption always goes through resTek and is not
    ''' checked for PrefixNeKod.
    ''' </summary>
    Public Sub DodPoleMe(ByVal Kod As String, ByVal SirChar As Integer, ByVal lbl As Label, ByVal txt As Control, ByVal lblDodpole As Label, ByVal KodDodpole As String)
        Dim NoSirina As Integer = Convert.ToInt32(SirChar * KonfProsecnaSirinaChar)

        DodPoleMe(Kod, SirChar, lbl, txt)
        lblDodpole.Location = New Point(TekX + KonfOffX + NoSirina + KonfPredDodpole, TekY)
        lblDodpole.AutoSize = True
        lblDodpole.Text = " " & resTek.GetStrRob(KodDodpole)
        TekContainer.Controls.Add(lblDodpole)
    End Sub

    ''' <summary>
    ''' Uses the standard label width of 156 and input offset of 164.
    ''' </summary>
    Public Sub DodPoleMe(ByVal Kod As String, ByVal SirChar As Integer, ByVal lbl As Label, ByVal txt As Control)
        DodPoleMe(Kod, SirChar, lbl, txt, KonfSirinaLabelaTocki, KonfOffX)
    End Sub

    ''' <summary>
    ''' Main Me-variant row. The label goes at TekX and the input at TekX + OffX, both 22 high, and
    ''' the pair is recorded for highlighting; each call takes the next tab index. After a first
    ''' field at TekY 26, the next row goes to 26 + 30 + TekYOff. A caption over 23 characters makes
    ''' the label 31 high, but TekYOff is cleared again before returning, so the following row is
    ''' not moved down by it.
    ''' </summary>
    Public Sub DodPoleMe(ByVal KodIliTekst As String, ByVal SirChar As Integer, ByVal lbl As Label, ByVal txt As Control, ByVal SirinaLabelaTocki As Integer, ByVal OffX As Integer)
        Dim NoSirina As Integer = Convert.ToInt32(SirChar * KonfProsecnaSirinaChar)
        Dim DodatnaVisina As Integer = 0
        Dim PodTekst As String

        If KodIliTekst.StartsWith(EkranOpst.PrefixNeKod) Then
            PodTekst = OcistiOdPrefix(KodIliTekst, EkranOpst.PrefixNeKod)
        Else
            PodTekst = resTek.GetStrRob(KodIliTekst)
        End If

        If PodTekst.Length > KonfCharsLabela Then
            DodatnaVisina = KonfDodatnaVisina
        End If

        If PrvoPole Then
            TekX = KonfOffPrvoMePoleX
            TekY = TekY + KonfOffPrvoMePoleY
            PrvoPole = False
        Else
            TekY = TekY + KonfOffSlednoPoleY + TekYOff
        End If
        TekIndex = TekIndex + 1

        TekYOff = 0

        lbl.Location = New Point(TekX, TekY)
        lbl.Size = New Size(SirinaLabelaTocki, KonfVisinaTocki + DodatnaVisina)
        lbl.Text = " " & PodTekst
        lbl.Font = FontLabela
        txt.Location = New Point(TekX + OffX, TekY)
        txt.Size = New Size(NoSirina, KonfVisinaTocki)
        txt.Font = OdrediFont(txt)
        txt.TabIndex = TekIndex  ' <-- special

        If DodatnaVisina > TekYOff Then  ' Specijalna postavka za shpal
            TekYOff = DodatnaVisina
        End If

        DodajParTxtLbl(txt, lbl)

        TekYOff = 0

        TekContainer.Controls.AddRange(New Control() {lbl, txt})
    End Sub

    ''' <summary>
    ''' Puts an input on the current row without a caption of its own, OffCharOdPrvoPole characters
    ''' right of TekX. lbl is only recorded as the label to highlight; it is not placed. The input
    ''' goes into TekGroup and TekY is left as it is, also on a first field, where only TekX is set.
    ''' </summary>
    Public Sub DodPoleDesnoBezLbl(ByVal SirChar As Integer, ByVal txt As Control, ByVal lbl As Label, ByVal OffCharOdPrvoPole As Integer)
        Dim NoSirina As Integer = Convert.ToInt32(SirChar * KonfProsecnaSirinaChar)
        Dim NoOff As Integer = Convert.ToInt32(OffCharOdPrvoPole * KonfProsecnaSirinaChar)
        Dim DodatnaVisina As Integer = 0

        If PrvoPole Then
            TekX = KonfOffPrvoMePoleX
            PrvoPole = False
        End If
        TekIndex = TekIndex + 1

        TekYOff = 0
        txt.Location = New Point(TekX + NoOff, TekY)
        txt.Size = New Size(NoSirina, KonfVisinaTocki)
        txt.Font = OdrediFont(txt)
        txt.TabIndex = TekIndex  ' <-- special

        If DodatnaVisina > TekYOff Then  ' Specijalna postavka za shpal
            TekYOff = DodatnaVisina
        End If

        DodajParTxtLbl(txt, lbl)
        TekYOff = 0
        TekGroup.Controls.Add(txt)
    End Sub

    ''' <summary>
    ''' Same as the overload below with no extra X shift.
    ''' </summary>
    Public Sub DodPoleMeDesnoTxt(ByVal KojPoRed As Integer, ByVal SirChar As Integer, ByVal lbl As Label, ByVal txt As Control)
        DodPoleMeDesnoTxt(KojPoRed, SirChar, lbl, txt, 0)
    End Sub

    ''' <summary>
    ''' Extra inputs on the row of the last field, numbered by KojPoRed: X = TekX + 164 + OffX +
    ''' KojPoRed × (width + 20). With TekX 26 and SirChar 8 (92 px), KojPoRed 0 lies at 190, under
    ''' the main field, and KojPoRed 1 at 302, after a 20-pixel gap. Inputs on one row need the same
    ''' SirChar for the columns to be even.
    ''' </summary>
    Public Sub DodPoleMeDesnoTxt(ByVal KojPoRed As Integer, ByVal SirChar As Integer, ByVal lbl As Label, ByVal txt As Control, ByVal OffX As Integer)
        Dim NoSirina As Integer = Convert.ToInt32(SirChar * KonfProsecnaSirinaChar)

        If PrvoPole Then
            TekX = KonfOffPrvoMePoleX
            TekY = TekY + KonfOffPrvoMePoleY
            PrvoPole = False
        End If
        TekIndex = TekIndex + 1

        txt.Location = New Point(TekX + KonfOffX + OffX + KojPoRed * (NoSirina + KonfRastojIstRed), TekY)
        txt.Size = New Size(NoSirina, KonfVisinaTocki)
        txt.Font = OdrediFont(txt)
        txt.TabIndex = TekIndex  ' <-- special
        DodajParTxtLbl(txt, lbl)
        TekContainer.Controls.Add(txt)
    End Sub

    ''' <summary>
    ''' Right-hand column on the current row: the label goes at TekX + 320 and is 122 wide, and the
    ''' input goes at TekX + 450. TekY is not advanced, so call this after the left field of the
    ''' row. As a first field it sets TekY to 6 rather than adding 6, unlike DodPoleMe.
    ''' </summary>
    Public Sub DodPoleMeDesno(ByVal KodIliTekst As String, ByVal SirChar As Integer, ByVal lbl As Label, ByVal txt As Control)
        Dim NoSirina As Integer = Convert.ToInt32(SirChar * KonfProsecnaSirinaChar)
        Dim PodTekst As String

        If KodIliTekst.StartsWith(EkranOpst.PrefixNeKod) Then
            PodTekst = OcistiOdPrefix(KodIliTekst, EkranOpst.PrefixNeKod)
        Else
            PodTekst = resTek.GetStrRob(KodIliTekst)
        End If

        If PrvoPole Then
            TekX = KonfOffPrvoMePoleX
            TekY = KonfOffPrvoMePoleY
            PrvoPole = False
        End If

        TekIndex = TekIndex + 1
        lbl.Location = New Point(TekX + KonfPlusXDesno, TekY)
        lbl.Size = New Size(KonfSirinaDesnaLabelaTocki, KonfVisinaTocki)
        lbl.Text = " " & PodTekst
        lbl.Font = FontLabela
        txt.Location = New Point(TekX + KonfPlusXDesno + KonfOffXDesno, TekY)
        txt.Size = New Size(NoSirina, KonfVisinaTocki)
        txt.Font = OdrediFont(txt)
        txt.TabIndex = TekIndex  ' <-- special

        DodajParTxtLbl(txt, lbl)

        TekContainer.Controls.AddRange(New Control() {lbl, txt})
    End Sub


    ''' <summary>
    ''' Narrower right column that can repeat across the row; each KojPoRed step shifts 200 pixels,
    ''' with KojPoRed 1 unshifted. E.g. TekX 26, KojPoRed 2 puts the label at 26 + 220 + 200 = 446
    ''' and the input at 576. The caption always goes through resTek.
    ''' </summary>
    Public Sub DodPoleMeDesnoSkr(ByVal Kod As String, ByVal SirChar As Integer, ByVal lbl As Label, ByVal txt As Control, ByVal KojPoRed As Integer)
        Dim NoSirina As Integer = Convert.ToInt32(SirChar * KonfProsecnaSirinaChar)
        Dim OffSet As Integer = (KojPoRed - 1) * KonfSirinaDesnoSkr

        If PrvoPole Then
            TekX = KonfOffPrvoMePoleX
            TekY = KonfOffPrvoMePoleY
            PrvoPole = False
        End If

        TekIndex = TekIndex + 1
        lbl.Location = New Point(TekX + KonfPlusXDesnoSkr + OffSet, TekY)
        lbl.Size = New Size(KonfSirinaDesnaLabelaTockiSkr, KonfVisinaTocki)
        lbl.Text = " " & resTek.GetStrRob(Kod)
        lbl.Font = FontLabela
        txt.Location = New Point(TekX + KonfPlusXDesnoSkr + KonfOffXDesno + OffSet, TekY)
        txt.Size = New Size(NoSirina, KonfVisinaTocki)
        txt.Font = OdrediFont(txt)
        txt.TabIndex = TekIndex  ' <-- special

        DodajParTxtLbl(txt, lbl)

        TekContainer.Controls.AddRange(New Control() {lbl, txt})
    End Sub

    ''' <summary>
    ''' Group counterpart of DodPoleMeDesnoTxt, without OffX, added to TekGroup. As a first field it
    ''' adds 22 to TekY.
    ''' </summary>
    Public Sub DodPoleDesnoTxt(ByVal KojPoRed As Integer, ByVal SirChar As Integer, ByVal lbl As Label, ByVal txt As Control)
        Dim NoSirina As Integer = Convert.ToInt32(SirChar * KonfProsecnaSirinaChar)

        If PrvoPole Then
            TekX = KonfOffPrvoPoleX
            TekY = TekY + KonfOffPrvoPoleY
            PrvoPole = False
        End If
        TekIndex = TekIndex + 1

        txt.Location = New Point(TekX + KonfOffX + KojPoRed * (NoSirina + KonfRastojIstRed), TekY)
        txt.Size = New Size(NoSirina, KonfVisinaTocki)
        txt.Font = OdrediFont(txt)
        txt.TabIndex = TekIndex  ' <-- special
        DodajParTxtLbl(txt, lbl)
        TekGroup.Controls.Add(txt)
    End Sub

    ''' <summary>
    ''' Places the input 20 pixels past the right edge of txtVoOdnosNa; e.g. a field at 174 that is
    ''' 92 wide puts this one at 286. PrvoPole is not checked, so txtVoOdnosNa must already sit on
    ''' the current row.
    ''' </summary>
    Public Sub DodPoleDesnoTxtOdPreth(ByVal SirChar As Integer, ByVal lbl As Label, ByVal txt As Control, ByVal txtVoOdnosNa As Control)
        Dim NoSirina As Integer = Convert.ToInt32(SirChar * KonfProsecnaSirinaChar)

        TekIndex = TekIndex + 1
        txt.Location = New Point(txtVoOdnosNa.Location.X + txtVoOdnosNa.Size.Width + KonfOffSlednoPoleXOdPreth, TekY)
        txt.Size = New Size(NoSirina, KonfVisinaTocki)
        txt.Font = OdrediFont(txt)
        txt.TabIndex = TekIndex  ' <-- special
        DodajParTxtLbl(txt, lbl)
        TekGroup.Controls.Add(txt)
    End Sub

    ''' <summary>
    ''' Input on the current row with one label a row spacing above it and another a row spacing
    ''' below, both as wide as the input. Only the upper label gets a caption here. lbl is recorded
    ''' for highlighting but not added to the form.
    ''' </summary>
    Public Sub DodPoleMeDesnoTxt2Lbl(ByVal KojPoRed As Integer, ByVal SirChar As Integer, ByVal lbl As Label, ByVal txt As Control, ByVal lblGore As Label, ByVal GoreKod As String, ByVal lblDolu As Label)
        Dim NoSirina As Integer = Convert.ToInt32(SirChar * KonfProsecnaSirinaChar)

        If PrvoPole Then
            TekX = KonfOffPrvoMePoleX
            TekY = TekY + KonfOffPrvoMePoleY
            PrvoPole = False
        End If
        TekIndex = TekIndex + 1

        Dim KonfX As Integer = TekX + KonfOffX + KojPoRed * (NoSirina + KonfRastojIstRed)
        txt.Location = New Point(KonfX, TekY)
        txt.Size = New Size(NoSirina, KonfVisinaTocki)
        txt.Font = OdrediFont(txt)
        txt.TabIndex = TekIndex  ' <-- special

        lblGore.Location = New Point(KonfX, TekY - KonfOffSlednoPoleY)
        lblGore.Text = " " & resTek.GetStrRob(GoreKod)
        lblGore.Size = txt.Size

        lblDolu.Location = New Point(KonfX, TekY + KonfOffSlednoPoleY)
        lblDolu.Size = txt.Size

        DodajParTxtLbl(txt, lbl)
        TekContainer.Controls.AddRange(New Control() {txt, lblGore, lblDolu})
    End Sub


    ''' <summary>
    ''' Group counterpart of DodPoleMeDesnoTxt2Lbl; the input and both labels go into TekGroup.
    ''' </summary>
    Public Sub DodPoleDesnoTxt2Lbl(ByVal KojPoRed As Integer, ByVal SirChar As Integer, ByVal lbl As Label, ByVal txt As Control, ByVal lblGore As Label, ByVal GoreKod As String, ByVal lblDolu As Label)
        Dim NoSirina As Integer = Convert.ToInt32(SirChar * KonfProsecnaSirinaChar)

        If PrvoPole Then
            TekX = KonfOffPrvoPoleX
            TekY = KonfOffPrvoPoleY
            PrvoPole = False
        End If
        TekIndex = TekIndex + 1

        Dim KonfX As Integer = TekX + KonfOffX + KojPoRed * (NoSirina + KonfRastojIstRed)
        txt.Location = New Point(KonfX, TekY)
        txt.Size = New Size(NoSirina, KonfVisinaTocki)
        txt.Font = OdrediFont(txt)
        txt.TabIndex = TekIndex  ' <-- special

        lblGore.Location = New Point(KonfX, TekY - KonfOffSlednoPoleY)
        lblGore.Text = " " & resTek.GetStrRob(GoreKod)
        lblGore.Size = txt.Size

        lblDolu.Location = New Point(KonfX, TekY + KonfOffSlednoPoleY)
        lblDolu.Size = txt.Size

        DodajParTxtLbl(txt, lbl)
        TekGroup.Controls.AddRange(New Control() {txt, lblGore, lblDolu})
    End Sub

    ''' <summary>
    ''' Trailing label after the group field, at TekX + 164 + width + 7; its caption always goes
    ''' through resTek.
    ''' </summary>
    Public Sub DodPole(ByVal Kod As String, ByVal SirChar As Integer, ByVal lbl As Label, ByVal txt As Control, ByVal lblDodpole As Label, ByVal KodDodpole As String)
        Dim NoSirina As Integer = Convert.ToInt32(SirChar * KonfProsecnaSirinaChar)

        DodPole(Kod, SirChar, lbl, txt)
        lblDodpole.Location = New Point(TekX + KonfOffX + NoSirina + KonfPredDodpole, TekY)
        lblDodpole.AutoSize = True
        lblDodpole.Text = " " & resTek.GetStrRob(KodDodpole)
        TekGroup.Controls.Add(lblDodpole)
    End Sub

    ''' <summary>
    ''' Group-variant row. The first field goes to Y 22 plus bTurniPrvoPoleY (32 under a titled
    ''' group) and reuses the tab index the group was given. Each later row adds one to TekIndex and
    ''' moves down 30 plus TekYOff. Unlike DodPoleMe, TekYOff stays set after a caption over 23
    ''' characters, so the next row lands 9 pixels lower, e.g. at 61 instead of 52 after a first row
    ''' at 22.
    ''' </summary>
    Public Sub DodPole(ByVal KodIliTekst As String, ByVal SirChar As Integer, ByVal lbl As Label, ByVal txt As Control)
        Dim NoSirina As Integer = Convert.ToInt32(SirChar * KonfProsecnaSirinaChar)
        Dim DodatnaVisina As Integer = 0
        Dim PodTekst As String

        If KodIliTekst.StartsWith(EkranOpst.PrefixNeKod) Then
            PodTekst = OcistiOdPrefix(KodIliTekst, EkranOpst.PrefixNeKod)
        Else
            PodTekst = resTek.GetStrRob(KodIliTekst)
        End If

        If PodTekst.Length > KonfCharsLabela Then
            DodatnaVisina = KonfDodatnaVisina
        End If

        If PrvoPole Then
            TekX = KonfOffPrvoPoleX
            TekY = KonfOffPrvoPoleY + bTurniPrvoPoleY
            PrvoPole = False
        Else
            TekIndex = TekIndex + 1
            TekY = TekY + KonfOffSlednoPoleY + TekYOff
        End If
        TekYOff = 0

        lbl.Location = New Point(TekX, TekY)
        lbl.Size = New Size(KonfSirinaLabelaTocki, KonfVisinaTocki + DodatnaVisina)
        lbl.Text = " " & PodTekst
        lbl.Font = FontLabela
        txt.Location = New Point(TekX + KonfOffX, TekY)
        txt.Size = New Size(NoSirina, KonfVisinaTocki)
        txt.Font = OdrediFont(txt)
        txt.TabIndex = TekIndex  ' <-- special

        If DodatnaVisina > TekYOff Then  ' Specijalna postavka za shpal
            TekYOff = DodatnaVisina
        End If

        DodajParTxtLbl(txt, lbl)

        TekGroup.Controls.AddRange(New Control() {lbl, txt})
    End Sub


    ''' <summary>
    ''' Trailing label after the right-column input, at TekX + 320 + 130 + width + 7.
    ''' </summary>
    Public Sub DodPoleDesno(ByVal Kod As String, ByVal SirChar As Integer, ByVal lbl As Label, ByVal txt As Control, ByVal lblDodpole As Label, ByVal KodDodpole As String)
        Dim NoSirina As Integer = Convert.ToInt32(SirChar * KonfProsecnaSirinaChar)

        DodPoleDesno(Kod, SirChar, lbl, txt)
        lblDodpole.Location = New Point(TekX + KonfPlusXDesno + KonfOffXDesno + NoSirina + KonfPredDodpole, TekY)
        lblDodpole.AutoSize = True
        lblDodpole.Text = " " & resTek.GetStrRob(KodDodpole)
        TekGroup.Controls.Add(lblDodpole)
    End Sub

    ''' <summary>
    ''' Right-column pair in the current group, on the row of the last DodPole. The label goes at
    ''' TekX + 320 and is 122 wide, and the input at TekX + 450, e.g. 330 and 460 with TekX 10. TekY
    ''' is not advanced, and TekIndex is advanced only when this is not the first field.
    ''' </summary>
    Public Sub DodPoleDesno(ByVal KodIliTekst As String, ByVal SirChar As Integer, ByVal lbl As Label, ByVal txt As Control)
        Dim NoSirina As Integer = Convert.ToInt32(SirChar * KonfProsecnaSirinaChar)
        Dim PodTekst As String

        If KodIliTekst.StartsWith(EkranOpst.PrefixNeKod) Then
            PodTekst = OcistiOdPrefix(KodIliTekst, EkranOpst.PrefixNeKod)
        Else
            PodTekst = resTek.GetStrRob(KodIliTekst)
        End If

        If PrvoPole Then
            TekX = KonfOffPrvoPoleX
            TekY = KonfOffPrvoPoleY
            PrvoPole = False
        Else
            TekIndex = TekIndex + 1
        End If
        lbl.Location = New Point(TekX + KonfPlusXDesno, TekY)
        lbl.Size = New Size(KonfSirinaDesnaLabelaTocki, KonfVisinaTocki)
        lbl.Text = " " & PodTekst
        lbl.Font = FontLabela
        txt.Location = New Point(TekX + KonfPlusXDesno + KonfOffXDesno, TekY)
        txt.Size = New Size(NoSirina, KonfVisinaTocki)
        txt.Font = OdrediFont(txt)
        txt.TabIndex = TekIndex  ' <-- special

        DodajParTxtLbl(txt, lbl)
        TekGroup.Controls.AddRange(New Control() {lbl, txt})
    End Sub


    ''' <summary>
    ''' Description label 10 pixels past the right-column input. Its text is left to the caller, and
    ''' AutoSize sizes it to whatever text is set later.
    ''' </summary>
    Public Sub DodPoleDesnoOpis(ByVal KodIliTekst As String, ByVal SirChar As Integer, ByVal lbl As Label, ByVal txt As Control, ByVal lblOpis As Label, ByVal lblOpisSirChar As Integer)
        Dim NoSirina As Integer = Convert.ToInt32(SirChar * KonfProsecnaSirinaChar)
        Dim NoSirinaOpis As Integer = Convert.ToInt32(lblOpisSirChar * KonfProsecnaSirinaChar)

        DodPoleDesno(KodIliTekst, SirChar, lbl, txt)
        TekIndex = TekIndex + 1
        lblOpis.Location = New Point(TekX + KonfPlusXDesno + KonfOffXDesno + NoSirina + KonfOffXOpis, TekY)
        lblOpis.AutoSize = True
        lblOpis.Font = OdrediFontOpis(lblOpis, txt)
        TekGroup.Controls.Add(lblOpis)
    End Sub

    ''' <summary>
    ''' Me-variant of DodPoleDesnoOpis; the description goes into TekContainer.
    ''' </summary>
    Public Sub DodPoleDesnoOpisMe(ByVal KodIliTekst As String, ByVal SirChar As Integer, ByVal lbl As Label, ByVal txt As Control, ByVal lblOpis As Label, ByVal lblOpisSirChar As Integer)
        Dim NoSirina As Integer = Convert.ToInt32(SirChar * KonfProsecnaSirinaChar)
        Dim NoSirinaOpis As Integer = Convert.ToInt32(lblOpisSirChar * KonfProsecnaSirinaChar)

        DodPoleMeDesno(KodIliTekst, SirChar, lbl, txt)
        TekIndex = TekIndex + 1
        lblOpis.Location = New Point(TekX + KonfPlusXDesno + KonfOffXDesno + NoSirina + KonfOffXOpis, TekY)
        lblOpis.AutoSize = True
        lblOpis.Font = OdrediFontOpis(lblOpis, txt)
        TekContainer.Controls.Add(lblOpis)
    End Sub

    ''' <summary>
    ''' Description after a left field, at TekX + 164 + width + 10. AutoSize is switched on after
    ''' Size, so the lblOpisSirChar width holds only until the label sizes itself to its text.
    ''' </summary>
    Public Sub DodPoleOpisMe(ByVal Kod As String, ByVal SirChar As Integer, ByVal lbl As Label, ByVal txt As Control, ByVal lblOpis As Label, Optional ByVal lblOpisSirChar As Integer = 10)
        Dim NoSirina As Integer = Convert.ToInt32(SirChar * KonfProsecnaSirinaChar)
        Dim NoSirinaOpis As Integer = Convert.ToInt32(lblOpisSirChar * KonfProsecnaSirinaChar)

        DodPoleMe(Kod, SirChar, lbl, txt)
        TekIndex = TekIndex + 1
        lblOpis.Location = New Point(TekX + KonfOffX + NoSirina + KonfOffXOpis, TekY)
        lblOpis.Size = New Size(NoSirinaOpis, KonfVisinaTocki)
        lblOpis.Font = OdrediFontOpis(lblOpis, txt)
        lblOpis.AutoSize = True
        DodajParTxtLbl(txt, lbl)
        TekContainer.Controls.Add(lblOpis)
    End Sub

    ''' <summary>
    ''' Group counterpart of DodPoleOpisMe, with the description added to TekGroup.
    ''' </summary>
    Public Sub DodPoleOpis(ByVal Kod As String, ByVal SirChar As Integer, ByVal lbl As Label, ByVal txt As Control, ByVal lblOpis As Label, Optional ByVal lblOpisSirChar As Integer = 10)
        Dim NoSirina As Integer = Convert.ToInt32(SirChar * KonfProsecnaSirinaChar)
        Dim NoSirinaOpis As Integer = Convert.ToInt32(lblOpisSirChar * KonfProsecnaSirinaChar)

        DodPole(Kod, SirChar, lbl, txt)
        TekIndex = TekIndex + 1
        lblOpis.Location = New Point(TekX + KonfOffX + NoSirina + KonfOffXOpis, TekY)
        lblOpis.Size = New Size(NoSirinaOpis, KonfVisinaTocki)
        lblOpis.Font = OdrediFontOpis(lblOpis, txt)
        lblOpis.AutoSize = True
        TekGroup.Controls.Add(lblOpis)
    End Sub

    ''' <summary>
    ''' Starts an ungrouped block of Me-variant fields at PocY, which is 0 for the first block of a
    ''' container. PrvoPole makes the first field apply the Me first-field offsets from there.
    ''' </summary>
    Public Sub NovBezGroup()
        If DaliPrv Then
            PocY = 0
            DaliPrv = False
        End If
        TekY = PocY
        PrvoPole = True
    End Sub

#End Region

#Region " Layout nov RADIO i CHECKBOX Groupa & Pole od radio and checkbox "

    ''' <summary>
    ''' Same placement as CistNovGroup but with the radio offsets. Unlike CistNovGroup, this
    ''' advances TekIndex so the group gets its own tab slot, and it leaves bTurniPrvoPoleY alone.
    ''' The group goes into MojContainer, not TekContainer.
    ''' </summary>
    Public Sub NovGroupRadio(ByVal VoGroup As Control, ByVal MojContainer As Control, ByVal Kod As String)
        If DaliPrv Then
            TekX = KonfPrvGoreXRadio
            TekY = KonfPrvGoreYRadio
            DaliPrv = False
        Else
            TekX = KonfPrvGoreXRadio
            TekY = PocY + KonfOffSlednaGrupaY
        End If
        TekGroup = VoGroup

        VoGroup.Location = New Point(TekX, TekY)
        MojTabIndex = MojTabIndex + 1
        TekIndex = TekIndex + 1
        VoGroup.TabIndex = TekIndex

        VoGroup.Anchor = CType(AnchorStyles.Top Or AnchorStyles.Left, AnchorStyles)
        VoGroup.Text = resTek.GetStrRob(Kod)
        PrvoPole = True
        PocY = TekY
        TekYOff = 0
        MojContainer.Controls.Add(TekGroup)
    End Sub

    ''' <summary>
    ''' Sizes the group to its last button plus 25; e.g. three radios at 22, 42 and 62 give a height
    ''' of 87. PocY then moves to the group's bottom edge, so the next group starts 5 below it.
    ''' </summary>
    Public Sub ZavrsiGroupRadio(ByVal Sirina As Integer)
        TekY = TekY + KonfOffPosleYRadio + TekYOff
        TekGroup.Size = New Size(Sirina, TekY)
        PocY = PocY + TekY
        TekYOff = 0
    End Sub

    ''' <summary>
    ''' Radio buttons stack 20 apart from Y 22 inside the group, each 170 by 16.
    ''' </summary>
    Protected Sub DodPoleRadio(ByVal Kod As String, ByVal btn As OpstRadioButton)
        Dim PodTekst As String

        If Kod.StartsWith(EkranOpst.PrefixNeKod) Then
            PodTekst = OcistiOdPrefix(Kod, EkranOpst.PrefixNeKod)
        Else
            PodTekst = resTek.GetStrRob(Kod)
        End If

        If PrvoPole Then
            TekX = KonfOffPrvoPoleXRadio
            TekY = KonfOffPrvoPoleYRadio
            PrvoPole = False
        Else
            TekY = TekY + KonfOffSlednoPoleYRadio
        End If
        TekIndex = TekIndex + 1
        btn.Location = New Point(TekX, TekY)
        btn.Size = New Size(KonfSirinaTockiRadio, KonfVisinaTockiRadio)
        btn.Text = PodTekst
        btn.TabIndex = TekIndex  ' <-- special
        TekGroup.Controls.Add(btn)
    End Sub

    ''' <summary>
    ''' Same as NovGroupRadio, for a group of check boxes.
    ''' </summary>
    Public Sub NovGroupCheckBox(ByVal VoGroup As Control, ByVal MojContainer As Control, ByVal Kod As String)
        If DaliPrv Then
            TekX = KonfPrvGoreXRadio
            TekY = KonfPrvGoreYRadio
            DaliPrv = False
        Else
            TekX = KonfPrvGoreXRadio
            TekY = PocY + KonfOffSlednaGrupaY
        End If
        TekGroup = VoGroup

        VoGroup.Location = New Point(TekX, TekY)
        MojTabIndex = MojTabIndex + 1
        TekIndex = TekIndex + 1
        VoGroup.TabIndex = TekIndex

        VoGroup.Anchor = CType(AnchorStyles.Top Or AnchorStyles.Left, AnchorStyles)
        VoGroup.Text = resTek.GetStrRob(Kod)
        PrvoPole = True
        PocY = TekY
        TekYOff = 0
        MojContainer.Controls.Add(TekGroup)
    End Sub

    Public Sub ZavrsiGroupCheckBox(ByVal Sirina As Integer)
        ' A group given no box (its titles blank) closes under its caption, as one box less than one.
        If PrvoPole Then TekY = KonfOffPrvoPoleYRadio - KonfOffSlednoPoleYRadio
        ' With no boxes, TekY is 22 − 20 = 2 here, so the group ends up 27 high.
        TekY = TekY + KonfOffPosleYRadio + TekYOff
        TekGroup.Size = New Size(Sirina, TekY)
        PocY = PocY + TekY
        TekYOff = 0
    End Sub

    ''' <summary>
    ''' Stacks check boxes the same way as DodPoleRadio, but 160 wide.
    ''' </summary>
    Protected Sub DodPoleCheckBox(ByVal Kod As String, ByVal btn As OpstCheckBox)
        Dim PodTekst As String

        If Kod.StartsWith(EkranOpst.PrefixNeKod) Then
            PodTekst = OcistiOdPrefix(Kod, EkranOpst.PrefixNeKod)
        Else
            PodTekst = resTek.GetStrRob(Kod)
        End If

        If PrvoPole Then
            TekX = KonfOffPrvoPoleXRadio
            TekY = KonfOffPrvoPoleYRadio
            PrvoPole = False
        Else
            TekY = TekY + KonfOffSlednoPoleYRadio
        End If
        TekIndex = TekIndex + 1
        btn.Location = New Point(TekX, TekY)
        btn.Size = New Size(KonfSirinaTockiCheckBox, KonfVisinaTockiRadio)
        btn.Text = PodTekst
        btn.TabIndex = TekIndex  ' <-- special
        TekGroup.Controls.Add(btn)
    End Sub

#End Region

#Region " Layout nov Groupa & Pole od edit box "

    ''' <summary>
    ''' The overloads differ only in the parent and a title. A nonblank title adds 10 to
    ''' bTurniPrvoPoleY so the first field clears the caption.
    ''' </summary>
    Public Sub NovGroup(ByVal VoGroup As Control)
        CistNovGroup(VoGroup, TekContainer)
    End Sub

    Public Sub NovGroup(ByVal VoGroup As Control, ByVal MojContainer As Control)
        CistNovGroup(VoGroup, MojContainer)
    End Sub

    Public Sub NovGroup(ByVal VoGroup As Control, ByVal MojContainer As Control, ByVal Kod As String)
        CistNovGroup(VoGroup, MojContainer)
        VoGroup.Text = resTek.GetStrRob(Kod)
        If VoGroup.Text <> "" Then
            bTurniPrvoPoleY = bTurniPrvoPoleY + KonfOffSlednoPoleYPriGroupSoNaslov
        End If
    End Sub

    Public Sub NovGroup(ByVal VoGroup As Control, ByVal Kod As String)
        CistNovGroup(VoGroup, TekContainer)
        VoGroup.Text = resTek.GetStrRob(Kod)
        If VoGroup.Text <> "" Then
            bTurniPrvoPoleY = bTurniPrvoPoleY + KonfOffSlednoPoleYPriGroupSoNaslov
        End If
    End Sub

    ''' <summary>
    ''' Places the group at (16, 20) if it is the first group of the container, otherwise 5 below
    ''' PocY, and makes it TekGroup. The group takes TekIndex unchanged, and its first DodPole
    ''' reuses that value. bTurniPrvoPoleY is reset here, so the title check in NovGroup has to come
    ''' after this call.
    ''' </summary>
    Private Sub CistNovGroup(ByVal VoGroup As Control, ByVal MojContainer As Control)
        If DaliPrv Then
            TekX = KonfPrvGoreX
            TekY = KonfPrvGoreY
            DaliPrv = False
        Else
            TekX = KonfPrvGoreX
            TekY = PocY + KonfOffSlednaGrupaY
        End If
        TekGroup = VoGroup

        VoGroup.Location = New Point(TekX, TekY)
        MojTabIndex = MojTabIndex + 1
        VoGroup.TabIndex = TekIndex
        VoGroup.Anchor = CType(AnchorStyles.Top Or AnchorStyles.Left, AnchorStyles)
        PrvoPole = True
        PocY = TekY
        TekYOff = 0
        bTurniPrvoPoleY = 0
        MojContainer.Controls.Add(TekGroup)
    End Sub

    ''' <summary>
    ''' TekY is relative to the group, so the height is the last row plus 25 plus TekYOff, and PocY
    ''' becomes the group's bottom edge. E.g. a group at Y 20 with fields at 22, 52 and 82 is 107
    ''' high; PocY becomes 127 and the next group starts at 132.
    ''' </summary>
    Public Sub ZavrsiGroup(Optional ByVal Sirina As Integer = 624)
        TekY = TekY + KonfOffPosleY + TekYOff
        TekGroup.Size = New Size(Sirina, TekY)
        PocY = PocY + TekY
        TekYOff = 0
        bTurniPrvoPoleY = 0
    End Sub

    ''' <summary>
    ''' TekY is already in container coordinates here, so PocY is set to it rather than added to.
    ''' </summary>
    Public Sub ZavrsiNovBezGroup()
        TekY = TekY + KonfOffPosleY + TekYOff
        PocY = TekY
        TekYOff = 0
    End Sub

#End Region

#Region " Rutini za bojadisuvanje i nastani (Handlers) "
    Private Sub DodajParTxtLbl(ByVal txt As Control, ByVal lbl As Label)
        MapTxtVoLbl.Item(txt) = lbl
    End Sub

    ''' <summary>
    ''' Returns Nothing for a control that was never recorded, since a Hashtable gives Nothing for a
    ''' missing key; the callers check for that.
    ''' </summary>
    Private Function KojLblOdTxt(ByVal txt As Control) As Label
        KojLblOdTxt = CType(MapTxtVoLbl.Item(txt), Label)
    End Function

    ''' <summary>
    ''' Ctrl+B starts barcode capture, unless focus is on one of the four listed types, whose key is
    ''' left unhandled. During capture only Enter is acted on here: it ends capture and hands
    ''' AkumBarKod to BarKodProcitan. Alt+N calls Izbor.Opcii with this form's runtime type name.
    ''' </summary>
    Private Sub Preview_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.B AndAlso e.Control Then    ' Nova MakroPorakaBS
            If TypeOf Me.ActiveControl Is TugaSifra OrElse _
               TypeOf Me.ActiveControl Is Kluc OrElse _
               TypeOf Me.ActiveControl Is OpstChkListBox OrElse _
               TypeOf Me.ActiveControl Is BarTextBox Then
                ' nesto normalno sto treba ..
            Else
                PocnaBarKod = True
                e.Handled = True
                AkumBarKod = ""
            End If
        ElseIf PocnaBarKod Then
            If e.KeyCode = Keys.Enter Then
                PocnaBarKod = False
                e.Handled = True
                BarKodProcitan(AkumBarKod)
            End If
        ElseIf e.KeyCode = Keys.N AndAlso e.Alt = True Then
            e.Handled = True
            Izbor.Opcii("prazen", "ime-na-vb-klasa", Me.GetType().Name, 15)
        End If
    End Sub

    Private Sub Preview_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Dim DaliAktivnaKont As Boolean, VistTipKont As String
        Dim DaliSpecKont As Boolean
        Dim MojCh As Char

        ' During capture, every key press is marked handled, so the focused field receives none of
        ' the barcode characters.
        If PocnaBarKod Then
            If e.KeyChar = Chr(13) Then
                PocnaBarKod = False
            Else
                MojCh = e.KeyChar
                ' With DaliPelveLin "D" any non-control character is kept, including spaces and
                ' punctuation. Otherwise only letters and digits are kept, e.g. "12-34 A" is
                ' stored as "1234A".
                If TekParam.DaliPelveLin = "D" AndAlso Not Char.IsControl(e.KeyChar) Then
                    AkumBarKod = AkumBarKod & MojCh
                ElseIf Char.IsLetterOrDigit(MojCh) Then
                    AkumBarKod = AkumBarKod & MojCh
                End If
            End If

            e.Handled = True
            Exit Sub
        End If

        If Not MozePreviewNavig() Then Exit Sub

        ' Enter on one of the listed input types becomes Tab, which moves focus to the next
        ' control. The match is on the exact type name, so a subclass with another name is not
        ' included.
        If e.KeyChar = Chr(13) Then
            DaliAktivnaKont = False
            VistTipKont = Me.ActiveControl.GetType().Name

            If VistTipKont = "TextBox" OrElse _
                VistTipKont = "NumTextBox" OrElse _
                VistTipKont = "TugaSifra" OrElse _
                VistTipKont = "StrTextBox" OrElse _
                VistTipKont = "Kluc" OrElse _
                VistTipKont = "OpstTextBox" OrElse _
                VistTipKont = "DatumTextBox" OrElse _
                VistTipKont = "OpstRadioButton" OrElse _
                VistTipKont = "OpstCheckBox" OrElse _
                VistTipKont = "OpstChkListBox" OrElse _
                VistTipKont = "OpstComboBox" OrElse _
                VistTipKont = "OpstSifComboBox" OrElse _
                VistTipKont = "OpstSifListBox" OrElse _
                VistTipKont = "BarTextBox" Then
                DaliAktivnaKont = True
            End If

            If DaliAktivnaKont Then
                DaliSpecKont = False

                ' A TugaSifra or Kluc that is reading its own barcode keeps the Enter.
                If VistTipKont = "TugaSifra" Then
                    If CType(Me.ActiveControl, TugaSifra).PocnaBarKod Then
                        DaliSpecKont = True
                    End If
                ElseIf VistTipKont = "Kluc" Then
                    If CType(Me.ActiveControl, Kluc).PocnaBarKod Then
                        DaliSpecKont = True
                    End If
                End If

                If Not DaliSpecKont Then
                    System.Windows.Forms.SendKeys.Send(vbTab)
                    e.Handled = True
                End If
            End If
        Else
            ' Any other key clears the first status panel of modPrv.oForm.
            modPrv.oForm.staPrv.Panels.Item(0).Text = ""
        End If
    End Sub


    ''' <summary>
    ''' Walks the container tree depth-first and hooks Enter and Validated by exact type name,
    ''' descending into GroupBox, Panel, the two tab page types and TabControl. Call it once, after
    ''' layout: each call adds the handlers again, and controls added later are not hooked.
    ''' </summary>
    Public Sub DodeliHandleri(ByVal MojContainer As Control)
        Dim MojKont As Control
        Dim VistTipKont As String

        For Each MojKont In MojContainer.Controls
            VistTipKont = MojKont.GetType().Name
            If VistTipKont = "GroupBox" OrElse _
               VistTipKont = "Panel" OrElse _
               VistTipKont = "OpstMaskTabPage" OrElse _
               VistTipKont = "OpstEdenTabPage" OrElse _
               VistTipKont = "TabControl" Then
                DodeliHandleri(MojKont)
            ElseIf VistTipKont = "DatumTextBox" Then
                AddHandler MojKont.Enter, AddressOf NasePoleDatum_Enter
                AddHandler MojKont.Validated, AddressOf NasePoleDatum_Validated
            ElseIf VistTipKont = "OpstListBox" Then
                AddHandler MojKont.Enter, AddressOf OpstListBox_Enter
                AddHandler MojKont.Validated, AddressOf OpstListBox_Validated
            ElseIf VistTipKont = "OpstComboBox" OrElse _
                   VistTipKont = "OpstSifComboBox" OrElse _
                   VistTipKont = "OpstSifListBox" Then
                AddHandler MojKont.Enter, AddressOf OpstComboBox_Enter
                AddHandler MojKont.Validated, AddressOf OpstComboBox_Validated
            ElseIf VistTipKont = "OpstCheckBox" Then
                AddHandler MojKont.Enter, AddressOf OpstCheckBox_Enter
                AddHandler MojKont.Validated, AddressOf OpstCheckBox_Validated
            ElseIf VistTipKont = "OpstRadioButton" Then
                AddHandler MojKont.Enter, AddressOf OpstRadioButton_Enter
                AddHandler MojKont.Validated, AddressOf OpstRadioButton_Validated
            ElseIf VistTipKont = "OpstChkListBox" Then
                AddHandler MojKont.Enter, AddressOf OpstChkListBox_Enter
                AddHandler MojKont.Validated, AddressOf OpstCheckListBox_Validated
            ElseIf VistTipKont = "TextBox" OrElse _
                   VistTipKont = "NumTextBox" OrElse _
                   VistTipKont = "TugaSifra" OrElse _
                   VistTipKont = "StrTextBox" OrElse _
                   VistTipKont = "Kluc" OrElse _
                   VistTipKont = "OpstTextBox" OrElse _
                   VistTipKont = "BarTextBox" OrElse _
                   VistTipKont = "OpstTextMultBox" Then
                AddHandler MojKont.Enter, AddressOf NasePole_Enter
                AddHandler MojKont.Validated, AddressOf NasePole_Validated
            End If
        Next
    End Sub


    ''' <summary>
    ''' Casts to TextBox, so every type routed here must derive from it. The field turns yellow only
    ''' when it is editable; its label is highlighted either way.
    ''' </summary>
    Private Sub NasePole_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim MojTxt As System.Windows.Forms.TextBox = CType(sender, System.Windows.Forms.TextBox)
        Dim MojLbl As Label

        If Not MojTxt.ReadOnly And MojTxt.Enabled Then
            MojTxt.BackColor = BojaAktivnoPole()
        End If

        MojLbl = KojLblOdTxt(MojTxt)
        VidiLabela(MojLbl)
    End Sub

    ''' <summary>
    ''' With BlokBoiNaEnter, the box keeps its colour and its label only gains a border.
    ''' </summary>
    Private Sub OpstCheckBox_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim MojTxt As OpstCheckBox = CType(sender, OpstCheckBox)
        Dim MojLbl As Label

        If MojTxt.Enabled AndAlso Not MojTxt.BlokBoiNaEnter Then
            MojTxt.BackColor = BojaAktivnoPole()
        End If

        MojLbl = KojLblOdTxt(MojTxt)
        If MojTxt.BlokBoiNaEnter Then
            VidiLabelaBorder(MojLbl)
        Else
            VidiLabela(MojLbl)
        End If
    End Sub

    Private Sub OpstRadioButton_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim MojTxt As OpstRadioButton = CType(sender, OpstRadioButton)
        Dim MojLbl As Label

        If MojTxt.Enabled Then
            MojTxt.BackColor = BojaAktivnoPole()
        End If

        MojLbl = KojLblOdTxt(MojTxt)
        VidiLabela(MojLbl)
    End Sub


    Private Sub NasePoleDatum_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim MojTxt As DatumTextBox = CType(sender, DatumTextBox)
        Dim MojLbl As Label

        If MojTxt.Enabled Then
            MojTxt.BackColor = BojaAktivnoPole()
        End If

        MojLbl = KojLblOdTxt(MojTxt)
        VidiLabela(MojLbl)
    End Sub

    Private Sub OpstListBox_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim MojTxt As OpstListBox = CType(sender, OpstListBox)
        Dim MojLbl As Label

        If MojTxt.Enabled Then
            MojTxt.BackColor = BojaAktivnoPole()
        End If

        MojLbl = KojLblOdTxt(MojTxt)
        VidiLabela(MojLbl)
    End Sub

    Private Sub OpstComboBox_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim MojTxt As OpstComboBox = CType(sender, OpstComboBox)
        Dim MojLbl As Label

        If MojTxt.Enabled Then
            MojTxt.BackColor = BojaAktivnoPole()
        End If

        MojLbl = KojLblOdTxt(MojTxt)
        VidiLabela(MojLbl)
    End Sub

    Private Sub OpstChkListBox_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim MojTxt As OpstChkListBox = CType(sender, OpstChkListBox)
        Dim MojLbl As Label

        If MojTxt.Enabled Then
            MojTxt.BackColor = BojaAktivnoPole()
        End If

        MojLbl = KojLblOdTxt(MojTxt)
        VidiLabela(MojLbl)
    End Sub

    ''' <summary>
    ''' Restores the field to its validated colour and returns its label to the plain background.
    ''' </summary>
    Private Sub NasePole_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim MojTxt As System.Windows.Forms.TextBox = CType(sender, System.Windows.Forms.TextBox)
        Dim MojLbl As Label

        MojTxt.BackColor = BojaValidiranoPole(MojTxt.ReadOnly)
        MojLbl = KojLblOdTxt(MojTxt)

        If Not MojLbl Is Nothing Then
            MojLbl.BorderStyle = BorderStyle.None
            MojLbl.BackColor = BojaPozadina()
        End If
    End Sub

    ''' <summary>
    ''' Resets only the label of a text field and leaves the field's own colour, so a derived screen
    ''' can clear the highlight without validation.
    ''' </summary>
    Protected Sub VratiBojaPolePozadina(ByVal sender As System.Object)
        Dim MojTxt As System.Windows.Forms.TextBox = CType(sender, System.Windows.Forms.TextBox)
        Dim MojLbl As Label

        MojLbl = KojLblOdTxt(MojTxt)

        If Not MojLbl Is Nothing Then
            MojLbl.BorderStyle = BorderStyle.None
            MojLbl.BackColor = BojaPozadina()
        End If
    End Sub

    ''' <summary>
    ''' With BlokBoiNaEnter, neither the box nor its label background was changed on Enter, so only
    ''' the border is removed.
    ''' </summary>
    Private Sub OpstCheckBox_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim MojTxt As OpstCheckBox = CType(sender, OpstCheckBox)
        Dim MojLbl As Label

        If Not MojTxt.BlokBoiNaEnter Then MojTxt.BackColor = BojaPozadina()
        MojLbl = KojLblOdTxt(MojTxt)

        If Not MojLbl Is Nothing Then
            MojLbl.BorderStyle = BorderStyle.None
            If Not MojTxt.BlokBoiNaEnter Then MojLbl.BackColor = BojaPozadina()
        End If
    End Sub

    Private Sub OpstRadioButton_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim MojTxt As OpstRadioButton = CType(sender, OpstRadioButton)
        Dim MojLbl As Label

        MojTxt.BackColor = BojaPozadina()
        MojLbl = KojLblOdTxt(MojTxt)

        If Not MojLbl Is Nothing Then
            MojLbl.BorderStyle = BorderStyle.None
            MojLbl.BackColor = BojaPozadina()
        End If
    End Sub

    ''' <summary>
    ''' Uses Not Enabled rather than ReadOnly to choose the colour.
    ''' </summary>
    Private Sub NasePoleDatum_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim MojTxt As DatumTextBox = CType(sender, DatumTextBox)
        Dim MojLbl As Label

        MojTxt.BackColor = BojaValidiranoPole(Not MojTxt.Enabled)
        MojLbl = KojLblOdTxt(MojTxt)

        If Not MojLbl Is Nothing Then
            MojLbl.BorderStyle = BorderStyle.None
            MojLbl.BackColor = BojaPozadina()
        End If
    End Sub

    Private Sub OpstListBox_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim MojTxt As OpstListBox = CType(sender, OpstListBox)
        Dim MojLbl As Label

        MojTxt.BackColor = BojaValidiranoPole(Not MojTxt.Enabled)
        MojLbl = KojLblOdTxt(MojTxt)

        If Not MojLbl Is Nothing Then
            MojLbl.BorderStyle = BorderStyle.None
            MojLbl.BackColor = BojaPozadina()
        End If
    End Sub

    Private Sub OpstComboBox_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim MojTxt As OpstComboBox = CType(sender, OpstComboBox)
        Dim MojLbl As Label

        MojTxt.BackColor = BojaValidiranoPole(Not MojTxt.Enabled)
        MojLbl = KojLblOdTxt(MojTxt)

        If Not MojLbl Is Nothing Then
            MojLbl.BorderStyle = BorderStyle.None
            MojLbl.BackColor = BojaPozadina()
        End If
    End Sub

    Private Sub OpstCheckListBox_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim MojTxt As OpstChkListBox = CType(sender, OpstChkListBox)
        Dim MojLbl As Label

        MojTxt.BackColor = BojaValidiranoPole(Not MojTxt.Enabled)
        MojLbl = KojLblOdTxt(MojTxt)

        If Not MojLbl Is Nothing Then
            MojLbl.BorderStyle = BorderStyle.None
            MojLbl.BackColor = BojaPozadina()
        End If
    End Sub

    ''' <summary>
    ''' Skips labels whose text is blank or only spaces, so a field placed without a visible caption
    ''' gets no empty bordered box.
    ''' </summary>
    Private Sub VidiLabela(ByVal MojLbl As Label)
        If Not MojLbl Is Nothing AndAlso MojLbl.Text.Trim() <> "" Then
            MojLbl.BorderStyle = BorderStyle.FixedSingle
            MojLbl.BackColor = BojaAktivnaLabela()
        End If
    End Sub

    Private Sub VidiLabelaBorder(ByVal MojLbl As Label)
        If Not MojLbl Is Nothing AndAlso MojLbl.Text.Trim() <> "" Then
            MojLbl.BorderStyle = BorderStyle.FixedSingle
        End If
    End Sub


    ''' <summary>
    ''' The left panel's list for this screen; mdiPrv shows it when the screen comes in front.
    ''' </summary>
    Friend Sub PrikaziMeniLevo()
        MeniLevo.MeniLevoPrik(DefMeniLevo())
    End Sub

    ''' <summary>
    ''' Refreshes the side menu from DefMeniLevo each time the form is entered or activated (Mono
    ''' raises no Enter for an MDI child).
    ''' </summary>
    Private Sub EkranOpst_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter, MyBase.Activated
        ' heder za ekrani MozeNizOpcii
        MeniLevo.MeniLevoPrik(DefMeniLevo())

        ' Repeats the active control's Enter handler with no event arguments, so the highlight
        ' comes back when the form regains focus; those handlers do not read their arguments.
        ' OpstRadioButton is not among these types.
        If TypeOf Me.ActiveControl Is System.Windows.Forms.TextBox Then
            Call NasePole_Enter(Me.ActiveControl, Nothing)
        ElseIf TypeOf Me.ActiveControl Is DatumTextBox Then
            Call NasePoleDatum_Enter(Me.ActiveControl, Nothing)
        ElseIf TypeOf Me.ActiveControl Is OpstCheckBox Then
            Call OpstCheckBox_Enter(Me.ActiveControl, Nothing)
        ElseIf TypeOf Me.ActiveControl Is OpstListBox Then
            Call OpstListBox_Enter(Me.ActiveControl, Nothing)
        ElseIf TypeOf Me.ActiveControl Is OpstChkListBox Then
            Call OpstChkListBox_Enter(Me.ActiveControl, Nothing)
        ElseIf TypeOf Me.ActiveControl Is OpstComboBox OrElse _
            TypeOf Me.ActiveControl Is OpstSifComboBox OrElse _
            TypeOf Me.ActiveControl Is OpstSifListBox Then
            Call OpstComboBox_Enter(Me.ActiveControl, Nothing)
        End If

        Call SrediNaEnter()
    End Sub

#End Region


#Region " Rutini za Layout pomesture na sledni formi 'kaskadno' "

    ''' <summary>
    ''' Advances the shared counter and cascades the window: X = (k − 1) × 20, Y = ((k − 1) Mod 2) ×
    ''' 10. Positions are k 1 (0, 0), k 2 (20, 10), k 3 (40, 0), up to k 10 (180, 10); the next call
    ''' restarts at k 1.
    ''' </summary>
    Protected Sub NajdiLocation()
        If KojPoRed = 0 OrElse KojPoRed = KonfMaxSledniFormi Then
            KojPoRed = 1
        Else
            KojPoRed = KojPoRed + 1
        End If

        Dim MojaSirina As Integer = (KojPoRed - 1) * KonfOffSlednaFormaX
        Dim MojaVisina As Integer = ((KojPoRed - 1) Mod KonfMaxSledniFormiNadolu) * KonfOffSlednaFormaY

        Me.Location = New Point(MojaSirina, MojaVisina)
    End Sub

    ''' <summary>
    ''' Same cycle with 5-pixel steps; e.g. k 4 gives (15, 5). It shares the counter with
    ''' NajdiLocation.
    ''' </summary>
    Protected Sub ForsirajMinLocation()
        If KojPoRed = 0 OrElse KojPoRed = KonfMaxSledniFormi Then
            KojPoRed = 1
        Else
            KojPoRed = KojPoRed + 1
        End If

        Dim MojaSirina As Integer = (KojPoRed - 1) * KonfOffSlednaFormaXMin
        Dim MojaVisina As Integer = ((KojPoRed - 1) Mod KonfMaxSledniFormiNadolu) * KonfOffSlednaFormaYMin

        Me.Location = New Point(MojaSirina, MojaVisina)
    End Sub

    Protected Sub ForsirajNajlevo()
        Me.Location = New Point(0, Me.Location.Y)
    End Sub

    Protected Sub ForsirajNajgore()
        Me.Location = New Point(Me.Location.X, 0)
    End Sub

    Protected Sub ForsirajNajlevoNajgore()
        Me.Location = New Point(0, 0)
    End Sub

#End Region

    Private Sub EkranOpst_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Kod must not be Nothing, since StartsWith is called on it.
    ''' </summary>
    Public Shared Function OcistiOdPrefix(ByVal Kod As String, ByVal Prefix As String) As String
        If Kod.StartsWith(Prefix) Then
            OcistiOdPrefix = Kod.Remove(0, Prefix.Length)
        Else
            OcistiOdPrefix = Kod
        End If
    End Function

    ''' <summary>
    ''' Adds the leading space the layout methods also put before captions.
    ''' </summary>
    Public Shared Sub DodeliText(ByVal Kontrola As Control, ByVal wKod As String)
        Kontrola.Text = " " & resTek.GetStrRob(wKod)
    End Sub

    ''' <summary>
    ''' Receives the collected characters, which are empty if Enter follows Ctrl+B directly.
    ''' </summary>
    Protected Overridable Sub BarKodProcitan(ByVal BarKod As String)
    End Sub

    ''' <summary>
    ''' Moves the right-column label left and widens it by the same amount, so the input stays put.
    ''' E.g. 20 gives an offset of 300 and a width of 142, and the input stays at TekX + 300 + 150 =
    ''' TekX + 450.
    ''' </summary>
    Protected Sub PosirokiLabeliDesno(ByVal AdjDesnaLabela As Integer)
        KonfPlusXDesno = KonfPlusXDesno - AdjDesnaLabela
        KonfOffXDesno = KonfOffXDesno + AdjDesnaLabela
        KonfSirinaDesnaLabelaTocki = KonfSirinaDesnaLabelaTocki + AdjDesnaLabela
    End Sub

    ''' <summary>
    ''' Searches depth-first in Controls order and returns the first text-like control or combo box,
    ''' which may be inside a group, panel or tab page; it returns Nothing when there is none. Types
    ''' are matched by exact name, like in DodeliHandleri.
    ''' </summary>
    Protected Shared Function NajdiPrvaTextKontrola(ByVal MojContainer As Control) As Control
        Dim MojKont, Pronajdena As Control
        Dim VistTipKont As String

        For Each MojKont In MojContainer.Controls
            VistTipKont = MojKont.GetType().Name
            If VistTipKont = "GroupBox" OrElse _
               VistTipKont = "OpstMaskTabPage" OrElse _
               VistTipKont = "OpstEdenTabPage" OrElse _
               VistTipKont = "TabControl" OrElse _
               VistTipKont = "Panel" Then
                Pronajdena = NajdiPrvaTextKontrola(MojKont)
                If Not Pronajdena Is Nothing Then
                    NajdiPrvaTextKontrola = Pronajdena
                    Exit Function
                End If
            ElseIf VistTipKont = "TextBox" OrElse _
                   VistTipKont = "NumTextBox" OrElse _
                   VistTipKont = "TugaSifra" OrElse _
                   VistTipKont = "StrTextBox" OrElse _
                   VistTipKont = "Kluc" OrElse _
                   VistTipKont = "OpstTextBox" OrElse _
                   VistTipKont = "BarTextBox" OrElse _
                   VistTipKont = "OpstTextMultBox" Then
                NajdiPrvaTextKontrola = MojKont
                Exit Function
            ElseIf VistTipKont = "OpstSifComboBox" OrElse _
                   VistTipKont = "OpstTugaComboBox" OrElse _
                   VistTipKont = "OpstComboBox" Then
                NajdiPrvaTextKontrola = MojKont
                Exit Function
            End If
        Next

        NajdiPrvaTextKontrola = Nothing
    End Function

    ''' <summary>
    ''' Places a radio button on the current row, OffsetX right of TekX, without moving down, so it
    ''' can follow a DodPoleRadio to put two choices side by side.
    ''' </summary>
    Protected Sub DodPoleRadioDesno(ByVal Kod As String, ByVal btn As OpstRadioButton, ByVal Sirina As Integer, ByVal OffsetX As Integer)
        Dim PodTekst As String

        If Kod.StartsWith(EkranOpst.PrefixNeKod) Then
            PodTekst = OcistiOdPrefix(Kod, EkranOpst.PrefixNeKod)
        Else
            PodTekst = resTek.GetStrRob(Kod)
        End If

        If PrvoPole Then
            TekX = KonfOffPrvoPoleXRadio
            TekY = KonfOffPrvoPoleYRadio
            PrvoPole = False
        End If
        TekIndex = TekIndex + 1

        btn.Location = New Point(TekX + OffsetX, TekY)
        btn.Size = New Size(Sirina, KonfVisinaTockiRadio)
        btn.Text = PodTekst
        btn.TabIndex = TekIndex  ' <-- special
        TekGroup.Controls.Add(btn)
    End Sub

    ''' <summary>
    ''' Same as DodPoleRadio, with a caller-chosen width instead of 170.
    ''' </summary>
    Protected Sub DodPoleRadio(ByVal Kod As String, ByVal btn As OpstRadioButton, ByVal Sirina As Integer)
        Dim PodTekst As String

        If Kod.StartsWith(EkranOpst.PrefixNeKod) Then
            PodTekst = OcistiOdPrefix(Kod, EkranOpst.PrefixNeKod)
        Else
            PodTekst = resTek.GetStrRob(Kod)
        End If

        If PrvoPole Then
            TekX = KonfOffPrvoPoleXRadio
            TekY = KonfOffPrvoPoleYRadio
            PrvoPole = False
        Else
            TekY = TekY + KonfOffSlednoPoleYRadio
        End If
        TekIndex = TekIndex + 1
        btn.Location = New Point(TekX, TekY)
        btn.Size = New Size(Sirina, KonfVisinaTockiRadio)
        btn.Text = PodTekst
        btn.TabIndex = TekIndex  ' <-- special
        TekGroup.Controls.Add(btn)
    End Sub

End Class
