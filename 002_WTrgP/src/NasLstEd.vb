' Turns a details-view ListView into an editable grid. Each column after the fixed column 0 can
' own a floating text box laid over the current row's cell, so typing goes into real text controls
' while the list holds the stored text. All cell moves go through OdiNaKelija: it skips read-only
' columns, runs the field-exit and row-change routines via ObrabNapustanjeKelija, copies the boxes
' back into the row being left, then repositions and reloads the boxes for the new cell. Row and
' column counts are kept as highest 0-based indexes (-1 when empty), and column 0 holds the row
' number; most public members take 1-based row numbers and column keys that KoloniMap turns into
' indexes. A row gets one cell per column that exists when it is added, so columns are set up
' first, and a fill is closed by ZavrsiCrtanje, ZavrsiCrtanjeBezFokus, Pocni or PocniBezFokus,
' which place the boxes and raise VoNovaRedica for the starting row.
Imports System.ComponentModel

Public Class NasLstEd : Inherits ListView

    ''' <summary>
    ''' Values passed as integers to PostaviBoja and RStatus; only Greska and Predupreduvanje get
    ''' their own colour or marker, so Dobro, Prazno and any other number fall to the neutral
    ''' branch.
    ''' </summary>
    Public Enum LstSostojbi
        Dobro = 0
        Prazno = 1
        ' predupreduvanje sto se prefrla vo ReviewList
        Predupreduvanje = 2
        ' greska sto prefrla vo RevievList i momentalno zapira!!
        Greska = 3
    End Enum

    ''' <summary>
    ''' Chooses which NasLstSort comparer ColumnClick builds for a column; set per column by
    ''' StaviPodred, Broj for column 0 and Tekst for every other column by default.
    ''' </summary>
    Public Enum LstPodred
        Tekst
        Datum
        Broj
    End Enum

    ''' <summary>
    ''' Current sort direction per column; StaviTekPodred keeps a direction only on the last clicked
    ''' column and sets Nema on all others.
    ''' </summary>
    Public Enum LstTekPodred
        Nema
        Rastecki
        Opagacki
    End Enum

    ''' <summary>
    ''' Filled by txtPlovi_KeyDown: reset to Neutralna on every key, Desno for Right, Enter and Tab,
    ''' Levo for Left. OdiNaKolonaTekRedicaNasoka reads it to pick which column to jump to.
    ''' </summary>
    Private Enum PoslednaNasoka
        Neutralna = 0
        Desno
        Levo
    End Enum
    ' poslednaNasoka
    Private bPoslednaNasoka As PoslednaNasoka = PoslednaNasoka.Neutralna

    '---Moze brisenje-------------------------------
    Private bMozeBrisenjeRed As Boolean = False

    '---Moze podreduvanje kolona--------------------
    Private bMozePodreduvanjeKoloni As Boolean = True

    ''' <summary>
    ''' True only while OdiNaKelija moves focus into the new box, so the Leave event that this focus
    ''' change fires skips the forced exit processing that OdiNaKelija has already run.
    ''' </summary>
    Private IzlezPodMojaKontrola As Boolean = False

    ''' <summary>
    ''' Pixels per average character used by DodajKolonaSirChar, e.g. 8 characters give a column 88
    ''' pixels wide.
    ''' </summary>
    Private TockiVoProsecenChar As Integer = 11
    ''' <summary>
    ''' Extra shift that SiteKoordinati applies to the date control inside a date column, relative
    ''' to where a plain text box would go.
    ''' </summary>
    Private YoffDatum As Integer = -2
    Private XoffDatum As Integer = -3

    '---Spec Font Koloni-----------------------------
    Private bSpecFontKoloni As Boolean = False

    ''' <summary>
    ''' Number of blank rows DodajPraznaRedica appends at once when the caret runs past the last
    ''' row; changed through KolkuNaednasPrazni.
    ''' </summary>
    Private DodajNaednasPrazni As Integer = 10

    ''' <summary>
    ''' Margin added to the list width when SiteKoordinati finds the boxes reaching past the right
    ''' edge.
    ''' </summary>
    Private RazlikaNaSirini As Integer = 14

    '-- Rutina za promena na redica
    Delegate Function PromenaNaRed(ByVal OdRed As Integer) As Boolean
    ''' <summary>
    ''' Row-change check, called with the 1-based number of the row being left after its boxes are
    ''' stored; returning False keeps the caret in that row.
    ''' </summary>
    Private RutinaZaPromenaNaRed As PromenaNaRed = Nothing

    '-- Rutina za predLeave
    Delegate Function PredLeave(ByVal OdRed As Integer, ByVal txtPole As OpstTextBox, ByVal DaliPredLeave As Boolean) As Boolean
    ''' <summary>
    ''' Called twice on every Leave of a box, first with DaliPredLeave True before the grid's own
    ''' leave handling and then with False after it.
    ''' </summary>
    Private RutinaPredLeave As PredLeave = Nothing

    '---Boi-------------------------------------------
    Private BojaTekovenRed As Color = Color.Yellow
    ''' <summary>
    ''' Back colour of the box that has focus; the other boxes of the current row get
    ''' BojaTekovenRed, and BojaPredupredi and BojaGreska colour column 0 via PostaviBoja.
    ''' </summary>
    Private BojaTekovnoPole As Color = Color.FromArgb(214, 214, 231)
    Private BojaPredupredi As Color = Color.Pink
    Private BojaGreska As Color = Color.Red

    '-- Za nulto pole
    Private SirinaNultaKolona As Integer = 30
    ''' <summary>
    ''' Row-number cells in column 0 use this family, with the size chosen in StilRedica from the
    ''' row number.
    ''' </summary>
    Private ImeFontNultaKolona As String = "Arial"
    ''' <summary>
    ''' Header family, and also the family of the default row font FontKelii until SetirajFont
    ''' replaces it.
    ''' </summary>
    Private ImeFontNaslov As String = TekProm.fontTekNum

    '-- Font na redici
    Private FontKelii As New Font(ImeFontNaslov, 10)

    '---x-offsetot ja krani kelijata-----------------
    Private XoffKelija As Integer = 8
    ''' <summary>
    ''' Each box starts XoffKelija pixels right of its column edge and is 11 pixels narrower than
    ''' the column, e.g. a 100-pixel column gets an 89-pixel box.
    ''' </summary>
    Private XoffSirinaKelija As Integer = -11
    '---y-offsetot ja krani kelijata-----------------
    Private YoffKelija As Integer = 1
    ''' <summary>
    ''' Boxes sit YoffKelija pixels below the row top and keep the row's height plus
    ''' YoffVisinaKelija.
    ''' </summary>
    Private YoffVisinaKelija As Integer = 0

    ''' <summary>
    ''' Mirror of the current row's ReadOnlyNas, refreshed in JaviVoNovaRedica and
    ''' OsveziTekRedReadOnly; together with DaliMozeEdit it gates typing, storing boxes into cells
    ''' and deleting rows.
    ''' </summary>
    Private RedicaMozeEdit As Boolean = True
    ''' <summary>
    ''' Rows skipped by plain PageUp and PageDown.
    ''' </summary>
    Private IncrPgDown As Integer = 10

    ' Hashtable za konvertiranje od kluc na kolona vo indeks
    Private KoloniMap As New Hashtable
    ''' <summary>
    ''' Index-to-key table, the reverse of KoloniMap, filled in the same order as the columns.
    ''' </summary>
    Private TextKoloniMap() As String
    ''' <summary>
    ''' Box per column index; an entry may be Nothing, and such a column is never entered by
    ''' navigation.
    ''' </summary>
    Private AcTxtPlovi() As OpstTextBox
    Delegate Function IzlezOdPole() As Boolean
    ''' <summary>
    ''' Optional field-exit check per column; returning False keeps the caret in the field.
    ''' </summary>
    Private AcRutinaIzlezOdPole() As IzlezOdPole
    Delegate Function VlezVoPole() As Boolean
    ''' <summary>
    ''' Optional routine per column, invoked by TextNapred each time its box takes focus.
    ''' </summary>
    Private AcRutinaVlezVoPole() As VlezVoPole

    ''' <summary>
    ''' Current cell as 0-based row and column indexes; -1 means no current cell, as after
    ''' PraznaLista or while ColumnClick sorts.
    ''' </summary>
    Public TekRed As Integer
    Public TekKol As Integer

    '-- Dali moze da se editira
    Private DaliMozeEdit As Boolean
    ' dali e editiran vo momentov
    Private eEditiran As Boolean

    ''' <summary>
    ''' Consecutive refusals of the row-change and field-exit routines; ObrabNapustanjeKelija resets
    ''' each to 0 on an accepted exit or after the fifth refusal.
    ''' </summary>
    Private KolkuObidiZaIzlezRed As Integer = 0
    Private KolkuObidiZaIzlezPole As Integer = 0

    ''' <summary>
    ''' False until boxes have been placed once; Pocni and PocniBezFokus clear it so the next move
    ''' places them again.
    ''' </summary>
    Private ImamKoordinati As Boolean

    Private acPodred() As LstPodred
    Private acTekPodred() As LstTekPodred
    ''' <summary>
    ''' Highest row and column index, not counts: -1 when empty, so BrojNaRedici returns KolkuRedici
    ''' + 1.
    ''' </summary>
    Private KolkuRedici As Integer
    Private KolkuKoloni As Integer


    '-- Kontruktor -------
    Private Sub OpstiSetiranja(ByVal Ime As String, ByVal xKoor As Integer, ByVal yKoor As Integer, ByVal Sirina As Integer _
                                    , ByVal Visina As Integer, ByVal DaliEditabilno As Boolean)


        ' Shared constructor setup; DaliEditabilno becomes DaliMozeEdit, which decides whether
        ' rows can be typed into, deleted or appended.
        Me.Location = New System.Drawing.Point(xKoor, yKoor)
        Me.Name = Ime
        Me.Size = New System.Drawing.Size(Sirina, Visina)
        Me.GridLines = True
        Me.TabStop = False
        Me.View = System.Windows.Forms.View.Details

        '---Flag-ot koj kazuva dali e editabilen---
        DaliMozeEdit = DaliEditabilno
    End Sub


    '------------------------------------------------------------------------------------
    '   Konstruktor so fontovi za naslov i redici
    '------------------------------------------------------------------------------------
  Public Sub New(ByVal Ime As String, ByVal xKoor As Integer, ByVal yKoor As Integer, ByVal Sirina As Integer, ByVal Visina As Integer, _
                                  ByVal TxtPloviNulto As OpstTextBox, ByVal DaliEditabilno As Boolean, _
                                                            ByVal MojFontNaslov As Font, ByVal MojFontRedici As Font)

        ' Must run before DodajKolona so the counters start at -1 and the fixed column lands at
        ' index 0.
        PraznaLista()

        ' Column 0 is added before SetirajFont, so its box takes the default FontKelii; boxes of
        ' columns added later take MojFontRedici.
        OpstiSetiranja(Ime, xKoor, yKoor, Sirina, Visina, DaliEditabilno)

        '---Na Implicitno zadavanje dodadena pomosna kolona
        DodajKolona("fix-kluc", "", TxtPloviNulto, SirinaNultaKolona)

        '-- Font ---
        SetirajFont(MojFontNaslov, MojFontRedici)
    End Sub

    Public Sub New(ByVal Ime As String, ByVal xKoor As Integer, ByVal yKoor As Integer, ByVal Sirina As Integer, ByVal Visina As Integer, _
                                  ByVal TxtPloviNulto As OpstTextBox, ByVal DaliEditabilno As Boolean)

        ' Same setup as the other constructor but without font changes; column 0 is 30 pixels wide
        ' with the header Odberi.
        PraznaLista()

        OpstiSetiranja(Ime, xKoor, yKoor, Sirina, Visina, DaliEditabilno)

        '---Kolona posveteno za  -Odberi- 30
        DodajKolona("fix-kluc", "Odberi", TxtPloviNulto, 30)

    End Sub

    '---Javi - vo forma dali moze nova redica ----
    Public Sub PostaviCallBackRutini(ByVal Rutina As PromenaNaRed)
        ' Sets only the row-change routine and leaves any earlier RutinaPredLeave in place.
        RutinaZaPromenaNaRed = Rutina
    End Sub

    Public Sub PostaviCallBackRutini(ByVal Rutina As PromenaNaRed, ByVal RutinaPredLeave As PredLeave)
        RutinaZaPromenaNaRed = Rutina
        Me.RutinaPredLeave = RutinaPredLeave
    End Sub

    ''' <summary>
    ''' Affects later appends only; rows already added stay as they are.
    ''' </summary>
    Public Sub KolkuNaednasPrazni(ByVal Kolku As Integer)
        DodajNaednasPrazni = Kolku
    End Sub

    ''' <summary>
    ''' Me.Font sets the header font; FontKelii is read by DodajKolona and StilRedica when later
    ''' columns and rows are added, so existing boxes and rows keep their fonts.
    ''' </summary>
    Public Sub SetirajFont(ByVal MojFontNaslov As Font, ByVal MojFontRedici As Font)
        Me.Font = MojFontNaslov
        FontKelii = MojFontRedici
    End Sub


    ''' <summary>
    ''' When True, boxes keep their own font and StilRedica copies each box's font into its column's
    ''' cells; it only affects columns and rows added after it is set.
    ''' </summary>
    Public Property SpecFontKoloni() As Boolean
        Get
            Return bSpecFontKoloni
        End Get
        Set(ByVal Value As Boolean)
            bSpecFontKoloni = Value
        End Set
    End Property



    ''' <summary>
    ''' Checked only by the Ctrl+Delete key path; BrisiTekRedica and BrisiRedici do not read it.
    ''' </summary>
    Public Property MozeBrisenjeRed() As Boolean
        Get
            Return bMozeBrisenjeRed
        End Get
        Set(ByVal Value As Boolean)
            bMozeBrisenjeRed = Value
        End Set
    End Property

    ''' <summary>
    ''' Read by ColumnClick only after the editable case has returned, so it matters only for
    ''' read-only grids.
    ''' </summary>
    Public Property MozePodreduvanjeKoloni() As Boolean
        Get
            Return bMozePodreduvanjeKoloni
        End Get
        Set(ByVal Value As Boolean)
            bMozePodreduvanjeKoloni = Value
        End Set
    End Property

    Public Sub DodajKolonaSirChar(ByVal KlucKolona As String, ByVal ImeKolona As String, ByVal TxtPlovi As OpstTextBox _
                                        , ByVal KolkuKarakteri As Integer, Optional ByVal SkokajGo As Boolean = False, Optional ByVal RutinaIzlezPole As IzlezOdPole = Nothing)

        ' Width in pixels from a character count, e.g. 12 characters × 11 = 132.
        Dim Sirina As Integer = KolkuKarakteri * TockiVoProsecenChar

        DodajKolona(KlucKolona, ImeKolona, TxtPlovi, Sirina, SkokajGo, RutinaIzlezPole)

    End Sub

    Public Sub DodajKolona(ByVal KlucKolona As String, ByVal ImeKolona As String, ByVal TxtPlovi As OpstTextBox, ByVal Sirina As Integer, _
                                                         Optional ByVal SkokajGo As Boolean = False, Optional ByVal RutinaIzlezPole As IzlezOdPole = Nothing)
        ' Forwards with no entry routine for the column.
        DodajKolona(KlucKolona, ImeKolona, TxtPlovi, Sirina, SkokajGo, RutinaIzlezPole, Nothing)
    End Sub

    Public Sub DodajKolona(ByVal KlucKolona As String, ByVal ImeKolona As String, ByVal TxtPlovi As OpstTextBox, ByVal Sirina As Integer, _
                                                         ByVal SkokajGo As Boolean, ByVal RutinaIzlezPole As IzlezOdPole, ByVal RutinaVlezPole As VlezVoPole)
        '-- Elasticko resize na nizite
        KolkuKoloni += 1

        ' Every per-column array grows by one with ReDim Preserve, so index KolkuKoloni is the new
        ' column and earlier entries are kept.
        ReDim Preserve AcTxtPlovi(KolkuKoloni)
        ReDim Preserve TextKoloniMap(KolkuKoloni)
        ReDim Preserve AcRutinaIzlezOdPole(KolkuKoloni)

        ReDim Preserve acTekPodred(KolkuKoloni)
        ReDim Preserve acPodred(KolkuKoloni)
        ReDim Preserve AcRutinaVlezVoPole(KolkuKoloni)

        ' Numeric-box columns and column 0 are right-aligned; all other columns are left-aligned.
        If (TypeOf (TxtPlovi) Is NumTextBox) Or KolkuKoloni = 0 Then
            Columns.Add(ImeKolona, Sirina, HorizontalAlignment.Right)
        Else
            Columns.Add(ImeKolona, Sirina, HorizontalAlignment.Left)
        End If

        Dim datumNalivala As DatumTextBox = Nothing
        If Not TxtPlovi Is Nothing Then
            With TxtPlovi
                ' Temporary placement; SiteKoordinati moves and sizes the box over the cell on the
                ' first navigation.
                .Location = New System.Drawing.Point(1, 1)
                .Size = New System.Drawing.Size(10, 10)
                .Visible = True
                .MozeReadOnly = False
                ' A SkokajGo column's box is read-only, so OdiNaKelija passes over it when moving.
                .ReadOnly = SkokajGo
                If Not SpecFontKoloni Then .Font = FontKelii
            End With
            ' A date column's visible control is the inner DatumBox, so it gets the same placement
            ' and font as the outer box.
            If TypeOf (TxtPlovi) Is OpstTextDatum Then
                datumNalivala = CType(TxtPlovi, OpstTextDatum).DatumBox
                With datumNalivala
                    .Location = New System.Drawing.Point(1, 1)
                    .Size = New System.Drawing.Size(10, 10)
                    .Visible = True
                    If Not SpecFontKoloni Then .Font = FontKelii
                End With
            End If
        End If
        AcTxtPlovi(KolkuKoloni) = TxtPlovi
        AcRutinaIzlezOdPole(KolkuKoloni) = RutinaIzlezPole
        AcRutinaVlezVoPole(KolkuKoloni) = RutinaVlezPole

        ' Osnovno podreduvanje na nultata kolona
        If KolkuKoloni = 0 Then
            acPodred(KolkuKoloni) = LstPodred.Broj
            acTekPodred(KolkuKoloni) = LstTekPodred.Rastecki
        Else
            acPodred(KolkuKoloni) = LstPodred.Tekst
            acTekPodred(KolkuKoloni) = LstTekPodred.Nema
        End If
        TextKoloniMap(KolkuKoloni) = KlucKolona

        ' Keys, Enter, DoubleClick, Leave and MouseUp of each box feed the grid's navigation; the
        ' inner date control gets the same handlers except MouseUp.
        If Not TxtPlovi Is Nothing Then
            AddHandler CType(TxtPlovi, TextBox).KeyDown, AddressOf Me.txtPlovi_KeyDown
            AddHandler CType(TxtPlovi, TextBox).KeyPress, AddressOf Me.txtPlovi_KeyPress
            AddHandler CType(TxtPlovi, TextBox).Enter, AddressOf Me.txtPlovi_Enter
            AddHandler CType(TxtPlovi, TextBox).DoubleClick, AddressOf Me.txtPlovi_DoubleClick
            AddHandler CType(TxtPlovi, TextBox).Leave, AddressOf Me.txtPlovi_Leave

            AddHandler CType(TxtPlovi, TextBox).MouseUp, AddressOf Me.txtMouseUp

            If Not datumNalivala Is Nothing Then
                AddHandler datumNalivala.KeyDown, AddressOf Me.txtPlovi_KeyDown
                AddHandler datumNalivala.KeyPress, AddressOf Me.txtPlovi_KeyPress
                AddHandler datumNalivala.Enter, AddressOf Me.txtPlovi_Enter
                AddHandler datumNalivala.DoubleClick, AddressOf Me.txtPlovi_DoubleClick
                AddHandler datumNalivala.Leave, AddressOf Me.txtPlovi_Leave
            End If
        End If

        ' A key used twice points to the newest column, while TextKoloniMap keeps both entries.
        KoloniMap(KlucKolona) = KolkuKoloni

    End Sub

    Public Sub PoleSetSirina(ByVal KlucKolona As String, ByVal Sirina As Integer)
        ' A key missing from KoloniMap yields Nothing, which CInt turns into 0, so an unknown key
        ' addresses column 0.
        Dim konverz As Integer = CInt(KoloniMap(KlucKolona))
        Columns(konverz).Width = Sirina
    End Sub

    Public Sub PoleSetReadOnly(ByVal KlucKolona As String, ByVal DaliReadOnly As Boolean)
        Dim Konverz As Integer = CInt(KoloniMap(KlucKolona))
        ' Changing ReadOnly here also changes navigation, since OdiNaKelija skips columns whose
        ' box is read-only.
        AcTxtPlovi(Konverz).ReadOnly = DaliReadOnly
    End Sub

    Public Function PoleGetReadOnly(ByVal KlucKolona As String) As Boolean
        Dim Konverz As Integer = CInt(KoloniMap(KlucKolona))
        Return AcTxtPlovi(Konverz).ReadOnly
    End Function

    '-- Dodavanje redica so ReadOnly sopstvenost---
    Public Sub DodajRedica(ByVal Polinja() As String)
        ' Adds one editable row filled from Polinja.
        DodajRedica(Polinja, False)
    End Sub

    Public Sub DodajRedica(ByVal Polinja() As String, ByVal DaliReadOnly As Boolean)

        ' NasListViewItem carries ReadOnlyNas, which JaviVoNovaRedica copies into RedicaMozeEdit
        ' when the row becomes current.
        Dim ListRedica As New NasListViewItem

        ListRedica.ReadOnlyNas = DaliReadOnly

        Items.Add(ListRedica)
        ' The new item already has sub-item 0, so Polinja(0) goes into column 1; StilRedica then
        ' indexes every column, so Polinja needs at least one value per column after column 0.
        ListRedica.SubItems.AddRange(Polinja)

        KolkuRedici += 1
        ' Numbering example: with 3 rows KolkuRedici goes from 2 to 3, and the new row is labelled
        ' Str(4), which is " 4" with the leading sign space that Str adds.
        StilRedica(ListRedica, KolkuRedici + 1)

        ' Vo nultata kolona e redniot broj
        ListRedica.Text = Str(KolkuRedici + 1)

    End Sub

    Public Sub DodajRedica()
        ' Appends DodajNaednasPrazni blank rows (10 by default), not a single row.
        DodajPraznaRedica()
    End Sub


    Public Sub InsertRedica(ByVal PredRedica1Bazirana As Integer)
        ' 1-based to 0-based, e.g. InsertRedica(3) places the blank row at index 2, ahead of the
        ' old third row.
        InsertPraznaRedica(PredRedica1Bazirana - 1)

    End Sub

    Public Function OdiNaRedicaKolona(ByVal Redica As Integer, ByVal KlucKolona As String) As Boolean
        ' Redica is 1-based and may be 1..BrojNaRedici; True means only that the row was in range,
        ' because a move refused by the exit routines still returns True.
        Dim Kolona As Integer = CInt(KoloniMap(KlucKolona))
        If Redica >= 1 AndAlso Redica <= KolkuRedici + 1 Then
            OdTxtVoKelija()
            OdiNaKelija(Redica - 1, Kolona, True, True)
            Return True
        End If
        Return False
    End Function

    Public Function OdiNaRedicaKolona(ByVal Redica As Integer, ByVal KlucKolona As String, ByVal DaliFocus As Boolean) As Boolean
        Dim Kolona As Integer = CInt(KoloniMap(KlucKolona))
        If Redica >= 1 AndAlso Redica <= KolkuRedici + 1 Then
            OdTxtVoKelija()
            OdiNaKelija(Redica - 1, Kolona, True, DaliFocus)
            Return True
        End If
        Return False
    End Function

    Public Function OdiNaKolonaTekRedica(ByVal KlucKolona As String, ByVal DaliFocus As Boolean) As Boolean
        Dim Kolona As Integer = CInt(KoloniMap(KlucKolona))
        ' Unlike the overloads above, this one keeps the current row and only changes column.
        If TekRed >= 0 AndAlso TekRed <= KolkuRedici Then
            OdTxtVoKelija()
            OdiNaKelija(TekRed, Kolona, True, DaliFocus)
            Return True
        End If
        Return False
    End Function

    Public Function OdiNaKolonaTekRedicaNasoka(ByVal KlucKolonaDesno As String, ByVal KlucKolonaLevo As String, ByVal DaliFocus As Boolean) As Boolean
        Dim Kolona As Integer
        ' After Left the caret goes to the left-hand target; after Right, Enter, Tab or any other
        ' key it goes to the right-hand one.
        If bPoslednaNasoka = PoslednaNasoka.Levo Then
            Kolona = CInt(KoloniMap(KlucKolonaLevo))
        Else
            Kolona = CInt(KoloniMap(KlucKolonaDesno))
        End If
        If TekRed >= 0 AndAlso TekRed <= KolkuRedici Then
            OdTxtVoKelija()
            OdiNaKelija(TekRed, Kolona, True, DaliFocus)
            Return True
        End If
        Return False
    End Function

    Public Function OdiVoNarednaRedica() As Boolean
        ' Goes to column 1 of the next row; at the last row it returns False and appends nothing.
        If TekRed < KolkuRedici Then
            OdTxtVoKelija()
            OdiNaKelija(TekRed + 1, 1, True, True)
            Return True
        End If
        Return False
    End Function

    Public Function OdiVoPrethodnaRedica() As Boolean
        If TekRed > 0 Then
            OdTxtVoKelija()
            ' Enters the previous row at its last column moving backward, so trailing read-only
            ' columns are skipped leftward.
            OdiNaKelija(TekRed - 1, KolkuKoloni, False, True)
            Return True
        End If
        Return False
    End Function

    Public Sub ReadOnlyStavi(ByVal KojaRedica As Integer, ByVal DaliReadOnly As Boolean)
        ' KojaRedica is 1-based; indexes outside 0..KolkuRedici are ignored. RedicaMozeEdit for
        ' the current row is not changed here.
        Dim KojaRedicaBaza0 As Integer = KojaRedica - 1

        If KojaRedicaBaza0 >= 0 AndAlso KojaRedicaBaza0 <= KolkuRedici Then
            CType(Items(KojaRedicaBaza0), NasListViewItem).ReadOnlyNas = DaliReadOnly
        End If
    End Sub


    '     : procedura koja samo ja osvezuva editibilnosta na redicata
    Public Sub OsveziTekRedReadOnly()
        ' Call after changing the current row's ReadOnlyNas, because RedicaMozeEdit is otherwise
        ' refreshed only when a row becomes current.
        RedicaMozeEdit = Not CType(Items(TekRed), NasListViewItem).ReadOnlyNas
    End Sub
    '---------------------------------------------------
    '---Vrakja kolkava sirina ima cel grid, vo tocki
    '---------------------------------------------------
    Public Function SirinaPoKoloni() As Integer

        Dim Sirina As Integer = 0
        Dim i As Integer
        ' Includes column 0, e.g. widths 30, 80 and 120 give 230.
        For i = 0 To KolkuKoloni
            Sirina += Columns(i).Width
        Next
        Return Sirina
    End Function

    '--- PostaviBoja na redicata
    Public Sub PostaviBoja(ByVal KojStatus As Integer)

        ' Colours only the row-number cell of the current row; anything other than Greska or
        ' Predupreduvanje restores the Control colour that StilRedica gives new rows.
        If KojStatus = LstSostojbi.Greska Then
            Items(TekRed).SubItems(0).BackColor = BojaGreska
        ElseIf KojStatus = LstSostojbi.Predupreduvanje Then
            Items(TekRed).SubItems(0).BackColor = BojaPredupredi
        Else
            Items(TekRed).SubItems(0).BackColor = Color.FromKnownColor(KnownColor.Control)
        End If

    End Sub

    Public Function DobarRStatus() As String
        Return ""
    End Function

    Public Function RStatus(ByVal KlucKolona As String, ByVal KojStatus As Integer) As String
        Dim Kolona As Integer = CInt(KoloniMap(KlucKolona))

        If KojStatus = LstSostojbi.Greska Then
            ' Marker text in the given column of the current row: "NE" for Greska, "?" for
            ' Predupreduvanje, empty otherwise.
            Items(TekRed).SubItems(Kolona).Text = "NE"
        ElseIf KojStatus = LstSostojbi.Predupreduvanje Then
            Items(TekRed).SubItems(Kolona).Text = "?"
        Else
            Items(TekRed).SubItems(Kolona).Text = ""
        End If

    End Function

    Public Function StaviPodred(ByVal KlucKolona As String, ByVal Podred As LstPodred) As String
        Dim Kolona As Integer = CInt(KoloniMap(KlucKolona))
        ' Takes effect on the next header click of that column.
        acPodred(Kolona) = Podred
    End Function

    Public Function Pole(ByVal KlucKolona As String) As String
        Dim Kolona As Integer = CInt(KoloniMap(KlucKolona))
        ' Reads from TekRed, which is 0-based; the overload below takes a 1-based row number.
        Return Items(TekRed).SubItems(Kolona).Text
    End Function

    Public Function Pole(ByVal KlucKolona As String, ByVal KojRed As Integer) As String
        Dim Kolona As Integer = CInt(KoloniMap(KlucKolona))
        Return Items(KojRed - 1).SubItems(Kolona).Text
    End Function

    Public Function PoleDatum(ByVal KlucKolona As String, ByVal KojRed As Integer) As Date
        Dim Kolona As Integer = CInt(KoloniMap(KlucKolona))
        ' The cell text goes through Convert.ToDateTime, so blank or non-date text throws instead
        ' of returning a default.
        Return Convert.ToDateTime(Items(KojRed - 1).SubItems(Kolona).Text)
    End Function

    Public Function Stavi(ByVal KlucKolona As String, ByVal Vrednost As String) As String
        Dim Kolona As Integer = CInt(KoloniMap(KlucKolona))
        ' Writes only the cell. Leaving the current row stores every box back into its cells, so
        ' after writing the current row call OsveziOdLista or the boxes' older text overwrites
        ' this value.
        Items(TekRed).SubItems(Kolona).Text = Vrednost
    End Function

    Public Function Stavi(ByVal KlucKolona As String, ByVal KojRed As Integer, ByVal Vrednost As String) As String
        Dim Kolona As Integer = CInt(KoloniMap(KlucKolona))
        Items(KojRed - 1).SubItems(Kolona).Text = Vrednost
    End Function

    ' Brisi prazni redici spored kolona kriterium
    Public Sub BrisiPrazniRediciOdLista(ByVal wPoleKriterium As String)
        ' Removes every row whose criterion column is blank or only spaces and keeps KolkuRedici
        ' in step.
        Dim KolonaKriterium As Integer = CInt(KoloniMap(wPoleKriterium))

        Me.BeginUpdate()

        Dim ListRedica As ListViewItem
        ' Iterates over a copy of Items so removing rows does not disturb the enumeration.
        For Each ListRedica In New ArrayList(Me.Items)
            If ListRedica.SubItems(KolonaKriterium).Text.Trim = "" Then
                ListRedica.Remove()
                KolkuRedici -= 1
            End If
        Next
        Me.EndUpdate()
    End Sub

    ' Brisi prazni redici spored kolona kriterium i numericka kolona
    Public Sub BrisiPrazniRediciOdLista(ByVal wPoleKriterium As String, ByVal wNumPole As String)

        Dim KolonaKriterium As Integer = CInt(KoloniMap(wPoleKriterium))
        Dim NumKol As Integer = CInt(KoloniMap(wNumPole))

        Me.BeginUpdate()

        Dim ListRedica As ListViewItem
        For Each ListRedica In New ArrayList(Me.Items)
            If ListRedica.SubItems(KolonaKriterium).Text.Trim = "" Then
                ListRedica.Remove()
                KolkuRedici -= 1
            ElseIf Konv.TxtVoInt(ListRedica.SubItems(NumKol).Text.Trim) = 0 Then
                ListRedica.Remove()
                KolkuRedici -= 1
            End If
        Next
        Me.EndUpdate()
    End Sub

    Private Sub PraznaLista()
        ' Resets counters and per-column arrays to the empty state; the first DodajKolona after it
        ' creates index 0.
        KolkuRedici = -1
        KolkuKoloni = -1
        TekRed = -1
        TekKol = -1
        AcTxtPlovi = Nothing
        TextKoloniMap = Nothing

        AcRutinaIzlezOdPole = Nothing
        AcRutinaVlezVoPole = Nothing

        acPodred = Nothing
        acTekPodred = Nothing
    End Sub


    ' Prifateno - event vo formata za da gi napolni poliniata (detail form)
    Friend Delegate Sub PrifatenoEventHandler(ByVal KojaRedica As Integer)
    Friend Event Prifateno As PrifatenoEventHandler
    Private Sub JaviPrifateno()
        ' Carries the 0-based TekRed, whereas StegnaDeleteRedica is raised with a 1-based row.
        RaiseEvent Prifateno(TekRed)
    End Sub

    '-- Delegat  DoubleClick --
    Friend Delegate Sub JaviDblClickEventHandler(ByVal KojaRedica As Integer)
    Friend Event JaviDblClick As JaviDblClickEventHandler
    Private Sub KaziDblClick()
        ' Raised from a box double-click only when the grid is editable; read-only grids raise
        ' Prifateno instead.
        RaiseEvent JaviDblClick(TekRed)
    End Sub

    '----- Delegat aktivirano Pole
    Friend Delegate Sub BaraAktiviranjePoleEventHandler(ByVal KlucRedica As String)
    ''' <summary>
    ''' Raised with the clicked column's key when the header of an editable grid is clicked.
    ''' </summary>
    Friend Event BaraAktiviranjePole As BaraAktiviranjePoleEventHandler

    '----- Delegat greska vo brisenje
    Friend Delegate Sub StegnaDeleteRedicaEventHandler(ByVal KojaRedica As Integer)
    ''' <summary>
    ''' Raised with the 1-based row when Ctrl+Delete hits a read-only row in an editable grid.
    ''' </summary>
    Friend Event StegnaDeleteRedica As StegnaDeleteRedicaEventHandler

    Friend Delegate Sub VoNovaRedicaEventHandler(ByVal Kojaredica As Integer)
    Friend Event VoNovaRedica As VoNovaRedicaEventHandler
    Private Sub JaviVoNovaRedica()
        ' The event runs first, so a handler that changes the row's ReadOnlyNas is honoured by the
        ' line below.
        RaiseEvent VoNovaRedica(TekRed)
        RedicaMozeEdit = Not CType(Items(TekRed), NasListViewItem).ReadOnlyNas
    End Sub


    Public Sub BrisiLista()

        ' Removes all rows from a copy of Items inside one BeginUpdate/EndUpdate pair and marks
        ' the list empty.
        BeginUpdate()
        Dim ListRedica As ListViewItem
        For Each ListRedica In New ArrayList(Items)
            ListRedica.Remove()
        Next
        EndUpdate()
        KolkuRedici = -1
    End Sub


    '-- Napolni Lista so prazna redica
    Public Sub BrisiListaImaPrazenRed()

        ' KolkuRedici is reset before DodajRedica so the new blank rows are numbered from 1.
        BeginUpdate()
        Dim ListRedica As ListViewItem
        For Each ListRedica In New ArrayList(Items)
            ListRedica.Remove()
        Next
        KolkuRedici = -1
        EndUpdate()
        DodajRedica()

        ListRedica = Items.Item(0)
        ' Moves to row 0, column 1 without focusing the box, then forces the boxes to load from
        ' row 0's empty cells.
        OdiNaKelija(0, 1, True, False)
        NapolniPrikTxt(ListRedica, TekRed, TekKol, True)

    End Sub

    '-- Osvezi od lista
    Public Sub OsveziOdLista()
        ' Reloads the boxes from the current row's cells, e.g. after Stavi changed them; does
        ' nothing when there is no current row.
        If TekRed < 0 Then Return
        Dim ListRedica As ListViewItem
        ListRedica = Items.Item(TekRed)
        NapolniPrikTxt(ListRedica, TekRed, TekKol, True)

    End Sub


#Region "EdicijaNasochena"
    Public Sub PocniCrtanje()
        ' Opens a BeginUpdate that ZavrsiCrtanje or ZavrsiCrtanjeBezFokus closes with EndUpdate.
        BeginUpdate()
    End Sub

    Public Sub ZavrsiCrtanje()
        ' Fokusirajse na prvata kontrola
        TekRed = 0
        TekKol = 1
        ' Adds a single blank row when the fill left the list empty, so row 0 exists for
        ' OdiNaKelija.
        If KolkuRedici < 0 Then DodajEdnaRedica()
        EndUpdate()
        OdiNaKelija(TekRed, TekKol, True, True)
        JaviVoNovaRedica()
    End Sub

    Public Sub ZavrsiCrtanjeBezFokus()
        ' Adds no row, so the list needs at least one row before this is called.
        TekRed = 0
        TekKol = 1
        EndUpdate()
        OdiNaKelija(TekRed, TekKol, True, False)
        JaviVoNovaRedica()
    End Sub


    Public Sub Pocni()
        ' Clearing ImamKoordinati forces the boxes to be placed and filled at the current cell
        ' even though the row is unchanged.
        ImamKoordinati = False
        OdiNaKelija(TekRed, TekKol, True, True)
        JaviVoNovaRedica()
    End Sub

    Public Sub PocniBezFokus()
        ImamKoordinati = False
        OdiNaKelija(TekRed, TekKol, True, False)
        JaviVoNovaRedica()
    End Sub
#End Region

#Region "Vo konformitetot treba da ima svojstva BrojRBrojKTekovnaR"
    Public ReadOnly Property BrojNaRedici() As Integer
        Get
            ' Count properties convert the stored highest indexes to 1-based counts and position.
            Return KolkuRedici + 1
        End Get
    End Property
    Public ReadOnly Property BrojNaKoloni() As Integer
        Get
            Return KolkuKoloni + 1
        End Get
    End Property
    Public ReadOnly Property TekovnaRedica() As Integer
        Get
            Return TekRed + 1
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Because the target is the current cell, ObrabNapustanjeKelija runs no checks and the call
    ''' only puts focus back into the box.
    ''' </summary>
    Public Sub VratiSeVoKelija()
        ' Vrati go kursorot vo tekovnata kelija
        OdiNaKelija(TekRed, TekKol, True, True)
    End Sub

    Public Sub VratiSeVoKelija(ByVal KojaKol As Integer)
        ' KojaKol is a column index, not a key.
        OdiNaKelija(TekRed, KojaKol, True, True)
    End Sub

    Public Sub VratiSeVoKelija(ByVal KlucKolona As String)
        Dim konverz As Integer = CInt(KoloniMap(KlucKolona))
        OdiNaKelija(TekRed, konverz, True, True)
    End Sub

    Private Sub StilRedica(ByVal ListRedica As ListViewItem, ByVal rBr As Integer)

        ' Needed so that the column-0 back colour and per-column fonts set below apply to
        ' individual cells.
        ListRedica.UseItemStyleForSubItems = False
        ListRedica.SubItems(0).BackColor = Color.FromKnownColor(KnownColor.Control)

        Dim Dim_Font_rBr As Integer

        ' Font size shrinks with the row number so it fits the 30-pixel column, e.g. row 250 gets
        ' size 8 and row 1500 size 7.
        If rBr < 100 Then
            Dim_Font_rBr = 10
        ElseIf rBr < 1000 Then
            Dim_Font_rBr = 8
        Else
            Dim_Font_rBr = 7
        End If
        ListRedica.SubItems(0).Font = New Font(ImeFontNultaKolona, Dim_Font_rBr)

        Dim i As Integer
        ' Column 0 is skipped because it was styled above.
        For i = 1 To KolkuKoloni
            If SpecFontKoloni Then
                ListRedica.SubItems(i).Font = AcTxtPlovi(i).Font
            Else
                ListRedica.SubItems(i).Font = FontKelii
            End If
        Next
    End Sub

    Private Sub InsertPraznaRedica(ByVal PredRedica0Bazirana As Integer)
        Dim i, j As Integer

        Dim ListRedica As New NasListViewItem
        ' The item is inserted at the given index and then gets one empty sub-item per column
        ' after column 0.
        Items.Insert(PredRedica0Bazirana, ListRedica)

        For j = 1 To KolkuKoloni
            ListRedica.SubItems.Add("")
        Next

        KolkuRedici += 1
        StilRedica(ListRedica, PredRedica0Bazirana + 1)

        ' Vo nultata kolona e redniot broj
        ListRedica.Text = Str(PredRedica0Bazirana + 1)

        ' Prenumeriraj gi slednite redici
        BeginUpdate()
        ' Every row after the inserted one is relabelled, e.g. inserting at index 2 of 5 rows
        ' relabels indexes 3 to 5 as " 4" to " 6".
        For i = PredRedica0Bazirana + 1 To KolkuRedici
            Items(i).Text = Str(i + 1)
        Next
        EndUpdate()
    End Sub

    Private Sub DodajPraznaRedica()
        Dim i As Integer
        ' Repeats DodajEdnaRedica DodajNaednasPrazni times; with 0 it adds nothing.
        For i = 1 To DodajNaednasPrazni
            DodajEdnaRedica()
        Next
    End Sub

    Private Sub DodajEdnaRedica()
        ' Appends one blank row, styled and numbered as in DodajRedica.
        Dim ListRedica As New NasListViewItem
        Items.Add(ListRedica)

        Dim j As Integer
        For j = 1 To KolkuKoloni
            ListRedica.SubItems.Add("")
        Next

        KolkuRedici += 1
        StilRedica(ListRedica, KolkuRedici + 1)

        ' Vo nultata kolona e redniot broj
        ListRedica.Text = Str(KolkuRedici + 1)
    End Sub

    '-----------------------------------------
    ' Brisi Redica
    '-----------------------------------------
    Public Sub BrisiTekRedica()
        ' Deleting needs both the grid and the current row to be editable; otherwise it beeps.
        If Not DaliMozeEdit OrElse Not RedicaMozeEdit Then
            Beep()
            Return
        End If

        If KolkuRedici >= 0 Then
            Dim ListRedica As ListViewItem = Items.Item(TekRed)
            ListRedica.Remove()
            KolkuRedici -= 1

            ' Ako se izbrisala i poslednata, povtorno dodaj
            If KolkuRedici < 0 Then DodajRedica()
            ' Clamps the current row, e.g. deleting index 4 of 5 rows leaves KolkuRedici 3 and
            ' TekRed 3.
            If TekRed > KolkuRedici Then TekRed = KolkuRedici
            ' Only rows from the current one onward need new labels, since earlier rows did not
            ' move.
            BroeviNaRedici(TekRed)

            ListRedica = Items.Item(TekRed)
            NapolniPrikTxt(ListRedica, TekRed, TekKol, True)
            JaviVoNovaRedica()
        End If
    End Sub

    Public Sub BrisiRedici(ByVal PocRed As Integer, ByVal KrRed As Integer)
        Dim ListRedica As ListViewItem
        If KolkuRedici >= 0 Then
            BeginUpdate()
            Dim i As Integer
            ' Removes the inclusive 0-based range from the end backward so the remaining indexes
            ' stay valid, e.g. PocRed 2 and KrRed 4 remove 4, 3 and 2.
            For i = KrRed To PocRed Step -1
                ListRedica = Items.Item(i)
                ListRedica.Remove()
                KolkuRedici -= 1
            Next
            EndUpdate()


            ' Ako se izbrisala i poslednata, povtorno dodaj
            If KolkuRedici < 0 Then DodajRedica()
            ' The caret lands on the row that took the place of the first removed row, or on the
            ' new last row.
            If PocRed > KolkuRedici Then PocRed = KolkuRedici
            TekRed = PocRed
            BroeviNaRedici(TekRed)

            ListRedica = Items.Item(TekRed)
            NapolniPrikTxt(ListRedica, TekRed, TekKol, True)
            JaviVoNovaRedica()
        End If

    End Sub

    '---Prenumeriranje na redicite---
    Private Sub BroeviNaRedici(ByVal TekRed As Integer)

        Dim i As Integer
        ' The parameter shares the field's name and hides it here, so relabelling starts at the
        ' passed index.
        For i = TekRed To KolkuRedici
            Items.Item(i).Text = Str(i + 1)
        Next

    End Sub

    Private Function OdiNaKelija(ByVal BaraRed As Integer, ByVal BaraKol As Integer, ByVal Napred As Boolean, ByVal DaliTextNapred As Boolean) As Boolean

        Dim TekKolStar As Integer
        OdiNaKelija = False
        Dim ListRedica As ListViewItem
        ' BaraRed must be in 0..KolkuRedici, since the ListView item indexer throws for other
        ' values.
        ListRedica = Items.Item(BaraRed)

        If Not ListRedica Is Nothing Then
            ' A column without a box or with a read-only box cannot hold the caret: UkotviNapred
            ' tries the next cell in the requested direction and then the other direction, e.g.
            ' Right from column 1 with column 2 read-only ends in column 3.
            If Me.AcTxtPlovi(BaraKol) Is Nothing OrElse Me.AcTxtPlovi(BaraKol).ReadOnly Then
                OdiNaKelija = UkotviNapred(BaraRed, BaraKol, Napred)
                If Not OdiNaKelija Then OdiNaKelija = UkotviNapred(BaraRed, BaraKol, Not Napred)
                Return OdiNaKelija
            Else
                ' Exit checks and storing of the old row happen before any state changes; on
                ' refusal TekRed, TekKol and focus stay as they were.
                If Not ObrabNapustanjeKelija(False, BaraRed, BaraKol) Then
                    Return False
                End If

                ' Prenesi ja vo txt boxot, dodadeno 15juni 2005
                NapolniPrikTxt(ListRedica, BaraRed, BaraKol, False)

                ' TekKolStar keeps the previous row. NapolniPrikTxt above ran while TekRed still
                ' held the old row, so it reloads the boxes only when the row changes.
                TekKolStar = TekRed
                ' Ja zemame novata kelija:
                TekRed = BaraRed
                TekKol = BaraKol

                ' VoNovaRedica fires only on a row change, not on a column change within a row.
                If TekRed <> TekKolStar Then JaviVoNovaRedica()

                If DaliTextNapred Then
                    ' Marks the coming focus change as the grid's own, so the old box's Leave does
                    ' not repeat the exit processing.
                    IzlezPodMojaKontrola = True
                    TextNapred()
                    IzlezPodMojaKontrola = False
                End If
                OdiNaKelija = True
            End If
        End If
    End Function

    Private Sub NapolniPrikTxt(ByVal ListRedica As ListViewItem, ByVal BaraRed As Integer, ByVal BaraKol As Integer _
                                                                       , ByVal ForsirajPolnenje As Boolean)
        ' EnsureVisible first so Bounds gives the row's on-screen position after any scroll.
        EnsureVisible(BaraRed)
        Dim Rekt As System.Drawing.Rectangle = Items.Item(BaraRed).Bounds
        Rekt.X = PresmLevaKoor(BaraKol)
        Rekt.Width = Columns(BaraKol).Width

        ' Boxes are placed and filled on the first call; afterwards only when forced or when the
        ' target row differs from TekRed, so moving within a row keeps the typed text.
        If Not ImamKoordinati Then
            SiteKoordinati(ListRedica, Rekt, True)
            ImamKoordinati = True
        Else
            If ForsirajPolnenje OrElse BaraRed <> TekRed Then SiteKoordinati(ListRedica, Rekt, True)
        End If
    End Sub

    Public Sub SrediKoordinati(ByVal OdListVoTxt As Boolean)

        ' Places the boxes over the current row; OdListVoTxt decides whether cell text is copied
        ' into them as well.
        If TekRed < 0 Then Return

        Dim ListRedica As ListViewItem = Items.Item(TekRed)

        If Not ListRedica Is Nothing Then
            Dim Rekt As System.Drawing.Rectangle

            Rekt = Items.Item(TekRed).Bounds
            ' The column-1 rectangle is only a carrier: SiteKoordinati reads just its Y and
            ' Height.
            Rekt.X = PresmLevaKoor(1)
            Rekt.Width = Columns(1).Width

            SiteKoordinati(ListRedica, Rekt, OdListVoTxt)
        End If
    End Sub


    Private Sub OtkrijNaKojaKelija(ByVal xKoor As Integer, ByVal yKoor As Integer _
                                                       , ByRef ListRedica As ListViewItem, ByRef Kolona As Integer)
        Dim TekKol As Integer
        Dim klikToc As System.Drawing.Point = New Point(xKoor, yKoor)
        ' The row is looked up at x = 5, so any horizontal click position finds the row by its y
        ' coordinate alone.
        ListRedica = GetItemAt(5, yKoor)

        If Not ListRedica Is Nothing Then
            Dim ListViewitThingyRect As System.Drawing.Rectangle = ListRedica.GetBounds(ItemBoundsPortion.ItemOnly)
            Dim tek As System.Drawing.Rectangle
            Dim ColHeader As ColumnHeader

            Dim tX As Integer = 0
            ' Walks the column widths from the item's left edge; when the point lies past the last
            ' column, Kolona keeps the caller's value, which is 0 in OdiNaKelijaOdPixel.
            For TekKol = 0 To KolkuKoloni
                ColHeader = Columns(TekKol)
                tek = New Rectangle(ListViewitThingyRect.Left + tX, ListViewitThingyRect.Top, ColHeader.Width, ListViewitThingyRect.Height)
                If tek.Contains(klikToc) Then
                    Kolona = TekKol
                    Exit Sub
                End If
                tX += Columns(TekKol).Width
            Next
        End If

    End Sub

    Private Sub OdiNaKelijaOdPixel(ByVal xKoor As Integer, ByVal yKoor As Integer)

        Dim BaraKol As Integer
        Dim ListRedica As ListViewItem = Nothing

        OtkrijNaKojaKelija(xKoor, yKoor, ListRedica, BaraKol)

        ' Clicks that hit no row do nothing.
        If Not ListRedica Is Nothing Then OdiNaKelija(ListRedica.Index, BaraKol, True, True)

    End Sub

    Private Function UkotviNapred(ByVal BaraRed As Integer, ByVal BaraKol As Integer, ByVal Napred As Boolean) As Boolean

        ' Forward order: next column, then column 1 of the next row, then, in an editable grid,
        ' append blank rows and enter the first new row. Backward stops at column 1 and then moves
        ' to the last column of the previous row.
        If Napred Then
            If BaraKol < KolkuKoloni Then
                Return OdiNaKelija(BaraRed, BaraKol + 1, True, True)
            ElseIf BaraRed < KolkuRedici Then
                Return OdiNaKelija(BaraRed + 1, 1, True, True)
            ElseIf Not DaliMozeEdit Then
                Return False
            Else
                DodajPraznaRedica()
                Return OdiNaKelija(BaraRed + 1, 1, True, True)
            End If
        Else
            If BaraKol > 1 Then
                Return OdiNaKelija(BaraRed, BaraKol - 1, False, True)
            ElseIf BaraRed > 0 Then
                Return OdiNaKelija(BaraRed - 1, KolkuKoloni, False, True)
            End If
        End If

        Return False

    End Function

    '---Kako argument ja primame ListRedicata
    Private Sub SiteKoordinati(ByVal ListRedica As ListViewItem, ByVal MojRect As Rectangle, ByVal OdListVoTxt As Boolean)
        Dim BaraKol As Integer

        Dim XTemp As Integer

        Dim wTxtBox As OpstTextBox
        Dim XoffSirinaKelijaTemp As Integer

        ' Boxes are laid out in the list's parent coordinates, so the list's Left and Top are
        ' added to the cell offsets.
        XoffSirinaKelijaTemp = XoffSirinaKelija
        XTemp = Me.Left + XoffKelija

        For BaraKol = 0 To KolkuKoloni
            wTxtBox = AcTxtPlovi(BaraKol)
            ' Column 0 never gets a box placed; every column's width is still added to XTemp, so
            ' later boxes line up.
            If BaraKol > 0 AndAlso Not wTxtBox Is Nothing Then
                If OdListVoTxt Then StaviVoTxt(ListRedica, BaraKol)
                Dim datumnalivala As DatumTextBox
                If TypeOf (wTxtBox) Is OpstTextDatum Then
                    datumnalivala = CType(wTxtBox, OpstTextDatum).DatumBox
                    datumnalivala.BringToFront()
                    ' The date control is shifted by XoffDatum and YoffDatum and drawn 10 pixels
                    ' wider than a plain box would be.
                    datumnalivala.SetBounds(XTemp + XoffDatum, MojRect.Y + Me.Top + YoffKelija + YoffDatum, Columns(BaraKol).Width + XoffSirinaKelijaTemp + 10, MojRect.Height + YoffVisinaKelija)
                    datumnalivala.BackColor = BojaTekovenRed
                    datumnalivala = Nothing
                Else
                    wTxtBox.BringToFront()
                End If

                wTxtBox.AutoSize = False
                wTxtBox.SetBounds(XTemp, MojRect.Y + Me.Top + YoffKelija, Columns(BaraKol).Width + XoffSirinaKelijaTemp, MojRect.Height + YoffVisinaKelija)
                wTxtBox.BorderStyle = BorderStyle.None
                wTxtBox.BackColor = BojaTekovenRed
            End If

            XTemp += Columns(BaraKol).Width
        Next

        ' Widens the list when the boxes overrun it, e.g. Left 20 and widths 30+100+200 give XTemp
        ' 358; 338 exceeds a Width of 300, so Width becomes 352.
        If XTemp - Me.Left > Me.Width Then
            Me.Width = XTemp - Me.Left + RazlikaNaSirini
        End If

    End Sub

    '---Vraka leva koordinata na kolonata --vo tocki---
    Private Function PresmLevaKoor(ByVal Barakol As Integer) As Integer
        ' Left edge in parent coordinates, e.g. Left 10 with column widths 30 and 80 puts column 2
        ' at 120.
        Dim BaraDoKrajKoor As Integer = Me.Left
        Dim i As Integer
        For i = 0 To Barakol - 1
            BaraDoKrajKoor += Columns(i).Width
        Next
        Return BaraDoKrajKoor
    End Function

    '----------------------------------------------------------------------
    ' Od kelijata vo text kontrolata
    Private Sub StaviVoTxt(ByVal ListRedica As ListViewItem, ByVal BaraKol As Integer)
        Dim tekTxtBox As OpstTextBox = AcTxtPlovi(BaraKol)
        ' A date column's text goes through Konv.ObjVoDate into the inner DatumBox value; other
        ' boxes take the text directly, and both copy the cell's colours.
        If TypeOf (tekTxtBox) Is OpstTextDatum Then
            Dim wllivaKut As ListViewItem.ListViewSubItem = ListRedica.SubItems(BaraKol)
            Dim NalivDatum As DatumTextBox = CType(tekTxtBox, OpstTextDatum).DatumBox

            NalivDatum.Value = Konv.ObjVoDate(wllivaKut.Text)
            NalivDatum.BackColor = wllivaKut.BackColor
            NalivDatum.ForeColor = wllivaKut.ForeColor

        Else
            Dim eLiven As ListViewItem.ListViewSubItem = ListRedica.SubItems(BaraKol)
            tekTxtBox.Text = eLiven.Text
            tekTxtBox.BackColor = eLiven.BackColor
            tekTxtBox.ForeColor = eLiven.ForeColor
        End If
        ' A freshly loaded box counts as unedited until a key reaches the Else branch of
        ' txtPlovi_KeyDown.
        eEditiran = False
    End Sub
    '---------------------------------------------------------------------

    Private Function TxtVoRed() As Boolean
        ' A read-only grid or row has nothing to validate, so leaving always succeeds; otherwise
        ' the current box's VoRed decides.
        If Not DaliMozeEdit OrElse Not RedicaMozeEdit Then Return True
        Return AcTxtPlovi(TekKol).VoRed()
    End Function

    Public Sub SmestiVoKeliiTekovenRed()
        SmestiVoKelii(TekRed)
    End Sub

    Private Sub SmestiVoKelii(ByVal KojRed As Integer)
        ' Nothing is stored for a read-only grid or row, so cell text set by code there is never
        ' overwritten.
        If Not DaliMozeEdit Then Return
        If Not RedicaMozeEdit Then Return

        Dim i As Integer
        For i = 0 To KolkuKoloni
            Dim tekTxtBox As OpstTextBox = AcTxtPlovi(i)
            If i > 0 AndAlso Not tekTxtBox Is Nothing Then
                If TypeOf (tekTxtBox) Is OpstTextDatum Then
                    ' Date columns store the picker value as a short date string rather than the
                    ' outer box text.
                    Me.Items.Item(KojRed).SubItems(i).Text = CType(tekTxtBox, OpstTextDatum).DatumBox.Value.ToShortDateString
                Else
                    Me.Items.Item(KojRed).SubItems(i).Text = tekTxtBox.Text
                End If
            End If
        Next
    End Sub

    Private Sub OdTxtVoKelija()
        Dim txtPlovi As TextBox = AcTxtPlovi(TekKol)

        ' Only makes the box visible; copying its value into the cell happens in
        ' ObrabNapustanjeKelija during the following OdiNaKelija.
        txtPlovi.Visible = True
    End Sub

    Private Sub DeselektirajTxt()
        Dim txtPlovi As TextBox = AcTxtPlovi(TekKol)

        txtPlovi.SelectionLength = 0
    End Sub

    Private Sub TextNapred()

        Dim txtPlovi As OpstTextBox = AcTxtPlovi(TekKol)
        ' Date columns focus the inner picker with its up-down buttons hidden; other boxes are
        ' focused with all text selected. Both reset ImaPromena.
        If TypeOf (txtPlovi) Is OpstTextDatum Then
            Dim DatumNaliv As DatumTextBox = CType(txtPlovi, OpstTextDatum).DatumBox
            DatumNaliv.Visible = True
            DatumNaliv.Focus()
            DatumNaliv.BringToFront()
            DatumNaliv.ShowUpDown = False
            txtPlovi.ImaPromena = False
        Else
            With txtPlovi
                .Visible = True
                .Focus()
                .BringToFront()
                .SelectAll()
                .ImaPromena = False
            End With
        End If

        ' Highlights the focused box; ObrabNapustanjeKelija gives it back BojaTekovenRed when the
        ' field is left.
        txtPlovi.BackColor = BojaTekovnoPole

        Dim rutina As VlezVoPole
        ' The column's entry routine, if any, runs after focus has moved.
        rutina = AcRutinaVlezVoPole(TekKol)
        If Not rutina Is Nothing Then rutina.Invoke()

    End Sub

    ''' <summary>
    ''' Lets the form switch a box between the focused colour and the current-row colour.
    ''' </summary>
    Public Sub BojaPostavi(ByVal txtPole As OpstTextBox, ByVal DaliNaglaseno As Boolean)
        If DaliNaglaseno Then
            txtPole.BackColor = BojaTekovnoPole
        Else
            txtPole.BackColor = BojaTekovenRed
        End If

    End Sub

    Private Sub TextDeselect()
        Dim txtPlovi As TextBox = AcTxtPlovi(TekKol)

        txtPlovi.SelectionLength = 0
    End Sub

    '-----------------------------------------------------------------------------
    '    Dvizenje niz kelijite so tastatura
    '-----------------------------------------------------------------------------
    Private Sub txtPlovi_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)

        ' The direction is reset on every key, so only the branches below that set it leave a
        ' value for OdiNaKolonaTekRedicaNasoka.
        bPoslednaNasoka = PoslednaNasoka.Neutralna

        ' For TugaSifra and BarTextBox, Enter always calls PamtiImaloEnter on a TugaSifra, and
        ' while PocnaBarKod is True the grid does not move.
        If TypeOf (sender) Is TugaSifra OrElse TypeOf (sender) Is BarTextBox Then
            If e.KeyCode = Keys.Enter Then
                Dim tsClose As TugaSifra = Nothing
                Dim btClose As BarTextBox = Nothing
                If TypeOf (sender) Is TugaSifra Then
                    tsClose = CType(sender, TugaSifra)
                    ' ova vo slucaj da ima vneseno BarCode
                    tsClose.PamtiImaloEnter()
                    If tsClose.PocnaBarKod Then Return
                Else
                    btClose = CType(sender, BarTextBox)
                    If btClose.PocnaBarKod Then Return
                End If
            End If

            ' AndAlso binds tighter than OrElse, so this reads PageDown or PageUp or Ctrl+B:
            ' Ctrl+B and plain PageUp or PageDown are left to these boxes, while Ctrl+PageUp and
            ' Ctrl+PageDown go on to the grid branches.
            If e.KeyCode = Keys.PageDown OrElse e.KeyCode = Keys.PageUp OrElse e.KeyCode = Keys.B AndAlso e.Control Then
                If e.KeyCode = Keys.B AndAlso e.Control Then Return
                If Not e.Control Then Return
            End If
        End If

        ' The numpad plus only clears the selection outside date fields; in a date field it falls
        ' through to the editing branch at the end.
        If e.KeyCode = Keys.Add AndAlso Not NaDatumPole() Then
            TextDeselect()
            e.Handled = True

        ElseIf e.KeyCode = Keys.Delete AndAlso e.Control Then
            ' Ctrl+Delete needs an editable grid, an editable row and MozeBrisenjeRed; a read-only
            ' row raises StegnaDeleteRedica instead of beeping.
            If Not DaliMozeEdit Then
                Beep()
            ElseIf Not RedicaMozeEdit Then
                RaiseEvent StegnaDeleteRedica(TekRed + 1)
            Else
                If Not bMozeBrisenjeRed Then
                    Beep()
                Else
                    BrisiTekRedica()
                    If KolkuRedici < 0 Then
                        DodajPraznaRedica()
                        OdiNaKelija(0, TekKol, True, True)
                    ElseIf TekRed <= KolkuRedici Then
                        OdiNaKelija(TekRed, TekKol, True, True)
                    Else
                        OdiNaKelija(TekRed - 1, TekKol, True, True)
                    End If
                End If
            End If

            e.Handled = True

        ElseIf e.KeyCode = Keys.Right Then
            ' Right in a date field, or with the caret not at the end of the text, is left
            ' unhandled so the control moves its own caret.
            bPoslednaNasoka = PoslednaNasoka.Desno
            If NaDatumPole() Then Exit Sub
            If Not NaPoslChar() Then Exit Sub

            ' The grid moves only when the current box accepts leaving; past the last column of
            ' the last row an editable grid appends blank rows.
            If TxtVoRed() Then
                If TekKol < KolkuKoloni Then
                    OdTxtVoKelija()
                    OdiNaKelija(TekRed, TekKol + 1, True, True)
                ElseIf TekRed < KolkuRedici Then
                    OdTxtVoKelija()
                    OdiNaKelija(TekRed + 1, 1, True, True)
                Else
                    If Not DaliMozeEdit Then
                        Beep()
                    Else
                        OdTxtVoKelija()
                        DodajPraznaRedica()
                        OdiNaKelija(TekRed + 1, 1, True, True)
                    End If
                End If
            End If
            e.Handled = True

        ElseIf e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Tab Then
            bPoslednaNasoka = PoslednaNasoka.Desno
            ' In a read-only grid or row, Enter accepts the row for the form. Otherwise it moves
            ' like Right, without the caret check. Tab reaches here only where the form passes it
            ' to the box (MaskGKNal) and moves as Enter does.
            If Not DaliMozeEdit OrElse Not RedicaMozeEdit Then
                JaviPrifateno()
            Else
                If TxtVoRed() Then
                    If TekKol < KolkuKoloni Then
                        OdTxtVoKelija()
                        OdiNaKelija(TekRed, TekKol + 1, True, True)
                    ElseIf TekRed < KolkuRedici Then
                        OdTxtVoKelija()
                        OdiNaKelija(TekRed + 1, 1, True, True)
                    Else
                        ' No DaliMozeEdit test is needed here because this branch runs only for an
                        ' editable grid and row.
                        OdTxtVoKelija()
                        DodajPraznaRedica()
                        OdiNaKelija(TekRed + 1, 1, True, True)
                    End If
                End If
            End If

            e.Handled = True


        ElseIf e.KeyCode = Keys.Left Then
            ' Left leaves the field only with the caret at position 0 or all text selected; at
            ' column 1 of row 0 it beeps.
            bPoslednaNasoka = PoslednaNasoka.Levo
            If Not NaPrvChar() Then Exit Sub

            If TxtVoRed() Then
                If TekKol > 1 Then
                    OdTxtVoKelija()
                    OdiNaKelija(TekRed, TekKol - 1, False, True)
                ElseIf TekRed > 0 Then
                    OdTxtVoKelija()
                    OdiNaKelija(TekRed - 1, KolkuKoloni, False, True)
                Else
                    Beep()
                End If
            End If
            e.Handled = True

        ElseIf e.KeyCode = Keys.Up Then
            ' Up and Down keep the column; Down past the last row appends blank rows and enters
            ' column 1 of the first new one.
            If TxtVoRed() Then
                If TekRed > 0 Then
                    OdTxtVoKelija()
                    OdiNaKelija(TekRed - 1, TekKol, False, True)
                Else
                    Beep()
                End If
            End If

            e.Handled = True

        ElseIf e.KeyCode = Keys.Down Then
            If TxtVoRed() Then
                If TekRed < KolkuRedici Then
                    OdTxtVoKelija()
                    OdiNaKelija(TekRed + 1, TekKol, True, True)
                Else
                    If Not DaliMozeEdit Then
                        Beep()
                    Else
                        OdTxtVoKelija()
                        DodajPraznaRedica()
                        OdiNaKelija(TekRed + 1, 1, True, True)
                    End If
                End If
            End If

            e.Handled = True

        ElseIf (e.KeyCode = Keys.PageDown Or e.KeyCode = Keys.End) AndAlso e.Control Then
            ' Checked before plain PageDown and PageUp, so with Ctrl held these jump to the last
            ' or first row.
            If TxtVoRed() Then
                OdTxtVoKelija()
                OdiNaKelija(KolkuRedici, TekKol, True, True)
            End If
            e.Handled = True

        ElseIf (e.KeyCode = Keys.PageUp Or e.KeyCode = Keys.Home) AndAlso e.Control Then
            If TxtVoRed() Then
                OdTxtVoKelija()
                OdiNaKelija(0, TekKol, False, True)
            End If
            e.Handled = True

        ElseIf e.KeyCode = Keys.Home OrElse e.KeyCode = Keys.F5 Then
            ' Home without Ctrl, and F5, go to column 1 of the current row.
            If TxtVoRed() Then
                OdTxtVoKelija()
                OdiNaKelija(TekRed, 1, False, True)
            End If
            e.Handled = True

        ElseIf e.KeyCode = Keys.PageDown Then
            If TxtVoRed() Then
                If TekRed < KolkuRedici Then
                    OdTxtVoKelija()
                    ' Jumps IncrPgDown rows but not past the end, e.g. row 5 of 0..12 with a step
                    ' of 10 lands on row 12.
                    If TekRed + IncrPgDown <= KolkuRedici Then
                        OdiNaKelija(TekRed + IncrPgDown, TekKol, True, True)
                    Else
                        OdiNaKelija(KolkuRedici, TekKol, True, True)
                    End If
                Else
                    Beep()
                End If
            End If
            e.Handled = True

        ElseIf e.KeyCode = Keys.PageUp Then
            If TxtVoRed() Then
                If TekRed > 0 Then
                    OdTxtVoKelija()
                    ' Jumps back IncrPgDown rows but not before row 0.
                    If TekRed - IncrPgDown >= 0 Then
                        OdiNaKelija(TekRed - IncrPgDown, TekKol, False, True)
                    Else
                        OdiNaKelija(0, TekKol, False, True)
                    End If
                Else
                    Beep()
                End If
            End If
            e.Handled = True

        ElseIf e.KeyCode = Keys.Insert Then
            ' Insert clears the selection and is otherwise left to the box.
            DeselektirajTxt()
        Else
            ' Any other key in a read-only grid or row is suppressed with a beep; in an editable
            ' one it marks the box as edited.
            If Not DaliMozeEdit OrElse Not RedicaMozeEdit Then
                e.Handled = True
                Beep()
            Else
                eEditiran = True
            End If
        End If


    End Sub

    Private Sub txtPlovi_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        ' Enter's character is always swallowed, since txtPlovi_KeyDown already moved on it; all
        ' characters are swallowed when the grid or row is read-only.
        If e.KeyChar = ChrW(13) Then
            e.Handled = True
        ElseIf Not DaliMozeEdit OrElse Not RedicaMozeEdit Then
            e.Handled = True
        End If
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        ' Keys pressed on the list itself return focus to the current box; the base method is not
        ' called, so the list's own KeyDown event is not raised.
        TextNapred()
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        ' As with keys, the base method is not called, so the list's own MouseUp event is not
        ' raised.
        AdjClick()
        OdMousePozicija(e.X, e.Y)
    End Sub

    Private Sub txtMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)

        Dim tekTxtBox As OpstTextBox = CType(sender, OpstTextBox)

        AdjClick()
        Dim lisa As Integer = 0
        Dim vrna As Integer = 0
        ' Converts a click inside a box to list coordinates by adding the box offset, e.g. a box
        ' at X 150 in a list at X 20 turns a click at x 5 into 135.
        For i As Integer = 0 To KolkuKoloni
            If AcTxtPlovi(i) Is tekTxtBox Then
                lisa = tekTxtBox.Bounds.X - Me.Bounds.X
                vrna = tekTxtBox.Bounds.Y - Me.Bounds.Y
                Exit For
            End If
        Next
        OdMousePozicija(e.X + lisa, e.Y + vrna)

    End Sub

    Private Sub AdjClick()
        ' Any exception from these TugaSifra calls is ignored, so the click is always processed.
        Try
            Dim tekTxtBox As TextBox = AcTxtPlovi(TekKol)
            Dim tekTug As TugaSifra

            If TypeOf (tekTxtBox) Is TugaSifra Then
                tekTug = CType(tekTxtBox, TugaSifra)
                If tekTug.ImaPromena OrElse tekTug.ImaPromenaPoPgUpDnDaj Then
                    tekTug.ImaPromena = True
                    tekTug.SrediNuliAkoTreba()
                    tekTug.JaviImamPrivrVrednost()

                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub OdMousePozicija(ByVal xKoor As Integer, ByVal yKoor As Integer)

        ' A box that refuses to be left gets focus back and the click moves nothing.
        If Not TxtVoRed() Then
            TextNapred()
            Return
        End If

        OdTxtVoKelija()
        OdiNaKelijaOdPixel(xKoor, yKoor)
    End Sub


    Private Sub NasLstEd_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Validating

    End Sub


    Private Function NaPrvChar() As Boolean
        Dim txtPlovi As TextBox = AcTxtPlovi(TekKol)

        If txtPlovi.SelectedText <> "" Then
            If txtPlovi.SelectionLength = txtPlovi.TextLength Then
                NaPrvChar = True
            End If
        ElseIf txtPlovi.SelectionStart = 0 Then
            NaPrvChar = True
        End If

    End Function

    Private Function NaPoslChar() As Boolean
        Dim txtPlovi As TextBox = AcTxtPlovi(TekKol)

        If txtPlovi.SelectedText <> "" Then
            If txtPlovi.SelectionLength = txtPlovi.TextLength Then
                NaPoslChar = True
            End If
        ElseIf txtPlovi.SelectionStart = txtPlovi.TextLength Then
            NaPoslChar = True
        End If
    End Function

    Private Function NaDatumPole() As Boolean
        Dim txtPlovi As OpstTextBox = AcTxtPlovi(TekKol)
        NaDatumPole = TypeOf (txtPlovi) Is OpstTextDatum
    End Function

    Private Sub NasLstEd_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
    End Sub

    '---Kontroli....
    Private Sub txtPlovi_Enter(ByVal sender As Object, ByVal e As EventArgs)
        SrediKoordinati(False)
    End Sub

    Private Sub txtPlovi_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        If Not DaliMozeEdit Then
            JaviPrifateno()
        Else
            KaziDblClick()
        End If
    End Sub

    Private Sub txtPlovi_Leave(ByVal sender As Object, ByVal e As EventArgs)

        ' Leave runs both for clicks elsewhere and for OdiNaKelija's own focus changes; the pre
        ' and post calls to RutinaPredLeave happen in both cases.
        If Not RutinaPredLeave Is Nothing AndAlso TekKol >= 0 Then
            RutinaPredLeave.Invoke(TekRed + 1, AcTxtPlovi(TekKol), True)
        End If
        '--- Za promena na redica na listata so klik
        If Not IzlezPodMojaKontrola Then
            ' For focus lost outside the grid's own moves, the current cell is left with forced
            ' exit processing so the boxes are stored into the row.
            If TekRed >= 0 Then
                Dim ListRedica As ListViewItem = Items.Item(TekRed)
                If Not ListRedica Is Nothing Then
                    ' The result is not used: focus has already gone elsewhere, so a refusal
                    ' cannot keep it in the box.
                    If Not ObrabNapustanjeKelija(True, 0, 0) Then
                    End If
                End If
                SrediKoordinati(False)
            End If
        End If

        If Not RutinaPredLeave Is Nothing AndAlso TekKol >= 0 Then
            RutinaPredLeave.Invoke(TekRed + 1, AcTxtPlovi(TekKol), False)
        End If

    End Sub

    '---
    ' true - forsiraj
    Private Function ObrabNapustanjeKelija(ByVal Forsiraj As Boolean, ByVal BaraRed As Integer, ByVal BaraKol As Integer) As Boolean

        ' BezKutrianje turns True only when KorNorrelorLoz grants authorization after the fifth
        ' refusal, letting that refusal pass.
        Dim BezKutrianje As Boolean = False

        ' The field stage runs when forced or when the target cell differs; TekKol of -1 skips it.
        If Forsiraj OrElse BaraRed <> TekRed OrElse BaraKol <> TekKol Then
            If TekKol >= 0 Then

                Dim Rutina As IzlezOdPole
                Rutina = AcRutinaIzlezOdPole(TekKol)
                If Not Rutina Is Nothing Then
                    If Not Rutina.Invoke() Then
                        KolkuObidiZaIzlezPole += 1
                        ' The fifth consecutive refusal resets the counter and asks KorNorrelorLoz for
                        ' authorization. If it is granted, the field may be left anyway. Refusals
                        ' one to four simply keep the user in the field.
                        If KolkuObidiZaIzlezPole = 5 Then
                            KolkuObidiZaIzlezPole = 0
                            If KorNorrelorLoz.AvtorizirajIzlezOdPoleGrid() Then BezKutrianje = True
                        End If

                        If Not BezKutrianje Then Return False
                    End If

                    ' An accepted exit clears the counter, so only refusals in a row count toward
                    ' five.
                    KolkuObidiZaIzlezPole = 0
                End If

                ' The field being left loses the focused colour.
                AcTxtPlovi(TekKol).BackColor = BojaTekovenRed
            End If
        End If

        BezKutrianje = False
        ' The row stage runs only when forced or when the row changes, and only after the field
        ' stage has passed.
        If Forsiraj OrElse BaraRed <> TekRed Then
            If TekRed >= 0 Then

                ' Formats the current box and stores all boxes into the row before the row routine
                ' runs, so that routine reads the new values through Pole.
                AcTxtPlovi(TekKol).VoFormat()
                SmestiVoKelii(TekRed)

                If Not RutinaZaPromenaNaRed Is Nothing Then
                    ' The row routine gets the 1-based row; refusals count like field refusals
                    ' above.
                    If Not RutinaZaPromenaNaRed.Invoke(TekRed + 1) Then

                        KolkuObidiZaIzlezRed += 1
                        ' Same rule as for fields: on the fifth refusal in a row, authorization
                        ' from KorNorrelorLoz may let the row be left.
                        If KolkuObidiZaIzlezRed = 5 Then
                            KolkuObidiZaIzlezRed = 0
                            If KorNorrelorLoz.AvtorizirajIzlezOdRedicaGrid() Then BezKutrianje = True
                        End If

                        If Not BezKutrianje Then Return False
                    End If
                    KolkuObidiZaIzlezRed = 0
                End If
            End If
        End If
        '---
        Return True

    End Function

    '---Klik na kolonite---
    Private Sub NasLstEd_ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) Handles MyBase.ColumnClick

        ' A click on the row-number header exports instead of sorting.
        If e.Column = 0 Then
            CistoExportExcelOdLstEd()
            Return
        End If

        ' Editable grids never sort; the form receives the column key and the user hears a beep.
        If DaliMozeEdit Then
            RaiseEvent BaraAktiviranjePole(TextKoloniMap(e.Column))
            Beep()
            Return
        End If

        If Not MozePodreduvanjeKoloni Then Return

        Dim TekPodred As LstTekPodred
        TekPodred = acTekPodred(e.Column)
        ' Toggles direction: a column at Nema or Opagacki goes ascending, an ascending one goes
        ' descending, so a first click always sorts ascending.
        If TekPodred = LstTekPodred.Rastecki Then
            TekPodred = LstTekPodred.Opagacki
        Else
            TekPodred = LstTekPodred.Rastecki
        End If

        Dim Podred As LstPodred
        Podred = acPodred(e.Column)

        ' With no current cell, the OdiNaKelija below skips both exit stages, so boxes are not
        ' stored into whichever item now sits at the old index.
        TekRed = -1
        TekKol = -1

        ' The comparer type follows the column's LstPodred set by StaviPodred.
        If Podred = LstPodred.Broj Then
            ListViewItemSorter = New NasLstSort.SortPoBroj(e.Column, TekPodred)
        ElseIf Podred = LstPodred.Datum Then
            ListViewItemSorter = New NasLstSort.SortPoDatum(e.Column, TekPodred)
        Else
            ListViewItemSorter = New NasLstSort.SortPoTekst(e.Column, TekPodred)
        End If

        Sort()
        ' Na nulta kolona vo Rastecki ocisti go sorterot
        If e.Column = 0 AndAlso TekPodred = LstTekPodred.Rastecki Then
            ListViewItemSorter = Nothing
            Sort()
        End If
        ' After sorting, the caret goes to column 1 of the new first row.
        OdiNaKelija(0, 1, True, True)
        StaviTekPodred(e.Column, TekPodred)
    End Sub

    Private Sub StaviTekPodred(ByVal OsvenNa As Integer, ByVal TekPodred As LstTekPodred)
        Dim i As Integer
        ' Only the clicked column keeps a direction; all others reset to Nema, so switching
        ' columns starts ascending again.
        For i = 0 To KolkuKoloni
            If i = OsvenNa Then
                acTekPodred(i) = TekPodred
            Else
                acTekPodred(i) = LstTekPodred.Nema
            End If
        Next
    End Sub

    Public Sub NaslovKolona(ByVal KlucKolona As String, ByVal NovoIme As String)
        Dim i As Integer
        ' Searches the key table linearly, so every column registered under the key is renamed.
        For i = 0 To KolkuKoloni
            If TextKoloniMap(i) = KlucKolona Then
                Me.Columns(i).Text = NovoIme
            End If
        Next
    End Sub

    '--- Export vo Excel
    Public Function CistoExportExcelOdLstEd() As Boolean

        Dim dc As DataColumn
        Dim i As Integer
        Dim al As ArrayList
        Dim KolCnt As Integer
        Dim IzlezDtTab As DataTable
        Dim row As DataRow
        Dim ImeT As System.Type
        ImeT = GetType(String)
        Dim tekKontr As Control
        Dim Ime As String

        al = New ArrayList
        IzlezDtTab = New DataTable("ExpExcel")
        ' Exports columns 1 onward whose width is above 1 pixel; numeric-box columns become
        ' Decimal and all others String, and headers are collected in the same order.
        For i = 1 To KolkuKoloni
            If MyBase.Columns.Item(i).Width > 1 Then
                tekKontr = AcTxtPlovi(i)
                Ime = tekKontr.GetType.Name
                If Ime = "NumTextBox" Then
                    ImeT = GetType(Decimal)
                ElseIf Ime = "OpstTextDatum" OrElse Ime = "DatumTextBox" Then
                    ImeT = GetType(String)
                Else
                    ImeT = GetType(String)
                End If

                al.Add(Me.Columns(i).Text)
                With IzlezDtTab.Columns
                    ' The data column is named by the column key so Pole can read each cell
                    ' through KoloniMap; keys must differ, as DataTable rejects duplicate names.
                    .Add(TextKoloniMap(i), ImeT)
                End With
            End If
        Next

        KolCnt = al.Count
        ' The export stops with a message when more than 253 columns or 65500 rows would be
        ' written.
        If KolCnt > 253 Then
            Msg.Kazi("mnogu-kol-excel", " (" & KolCnt.ToString & ")")
            Return False
        End If

        Dim rows As Integer = KolkuRedici + 1
        If rows > 65500 Then
            Msg.Kazi("mnogu-red-excel", " (" & rows.ToString & ")")
            Return False
        End If

        Dim KojRed As Integer
        For KojRed = 1 To KolkuRedici + 1
            row = IzlezDtTab.NewRow
            ' A row is skipped when its first exported column is blank; once that column has text,
            ' every column of the row is filled.
            Dim NePrairaj As Boolean = True
            For Each dc In IzlezDtTab.Columns
                If NePrairaj AndAlso Me.Pole(dc.ColumnName, KojRed).Trim = "" Then Exit For
                NePrairaj = False
                If dc.DataType.Name = "Decimal" Then
                    row(dc.ColumnName) = Konv.ObjVoDec(Me.Pole(dc.ColumnName, KojRed))
                Else
                    row(dc.ColumnName) = Me.Pole(dc.ColumnName, KojRed)
                End If

            Next
            ' Rows skipped above leave no entry in the table.
            If NePrairaj Then Continue For
            IzlezDtTab.Rows.Add(row)
        Next


        Dim ds As DataSet
        ' The workbook is produced only when at least one row survived; the title joins three
        ' TekParam values with commas.
        If IzlezDtTab.Rows.Count > 0 Then
            ds = New DataSet
            ds.Tables.Add(IzlezDtTab)

            Dim Slika As DataGridIfc.SlikiParametri
            Dim EX As New OfficeExcel.ExcelGenerator
            DataGridIfc.DefSlikiParam(Slika)

            Dim excelParamStru As OfficeExcel.ExcelGenerator.ExcelParamStru
            EX.CreateExcePregl(ds, al, TekParam.ImePret.Trim & ", " & TekParam.AdresaPret.Trim & ", " & TekParam.MestoPret, "a", "List", "b", Slika, False, excelParamStru, "A5", "A6")

            Return True

        End If

        ' False also covers a list whose rows all have a blank first exported column.
        Return False
    End Function

    ''' <summary>
    ''' Switches editing on or off after construction; it affects navigation past the end, typing,
    ''' deleting and header clicks.
    ''' </summary>
    Public Property EditabilenGrid() As Boolean
        Get
            Return DaliMozeEdit
        End Get
        Set(ByVal Value As Boolean)
            DaliMozeEdit = Value
        End Set
    End Property


End Class
