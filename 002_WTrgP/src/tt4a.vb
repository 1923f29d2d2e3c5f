' Windows Forms controls built on TextBox, TabPage, ComboBox and RadioButton, plus an item class
' that pairs a code with a name for the combo boxes. The text box keeps privilege-filter state:
' the setters and PrivFilt... subs fill allowed or forbidden value lists and lock flags. The
' change-event handlers then re-apply those locks, and the Leave handler checks the trimmed text,
' either restoring the last accepted value or clearing the box. OpstSifrovnik items show
' themselves through ToString, and the two combo subclasses run type-ahead search through
' OdberiZapis and OdberiZapisPoIme.
Option Strict On
Public Class OpstTextBox : Inherits TextBox
  Private bDelOdKluc As Boolean = False
  ''' <summary>
  ''' When False, MojReadOnly ignores every call, so the read-only state and colour set elsewhere
  ''' are left untouched.
  ''' </summary>
  Private bMozeReadOnly As Boolean = True
  Private bImaPromena As Boolean = False

  ''' <summary>
  ''' Overridable hooks with no logic here: the base VoRed always reports True and VoFormat does
  ''' nothing, so any behaviour comes from overrides.
  ''' </summary>
  Overridable Function VoRed() As Boolean
    Return True
  End Function
  Overridable Sub VoFormat()
  End Sub

  Property DelOdKluc() As Boolean
    Get
      Return bDelOdKluc
    End Get
    Set(ByVal Value As Boolean)
      bDelOdKluc = Value
    End Set
  End Property

  Property MozeReadOnly() As Boolean
    Get
      Return bMozeReadOnly
    End Get
    Set(ByVal Value As Boolean)
      bMozeReadOnly = Value
    End Set
  End Property

  Property ImaPromena() As Boolean
    Get
      Return (bImaPromena)
    End Get
    Set(ByVal Value As Boolean)
      bImaPromena = Value
    End Set
  End Property

  ''' <summary>
  ''' Sets ReadOnly and then reads it back before choosing the colour. Setting it raises
  ''' ReadOnlyChanged, which may force it back to True under an active read-only lock, so the
  ''' background follows the final state rather than the requested one.
  ''' </summary>
  Sub MojReadOnly(ByVal DaliReadOnly As Boolean)
    If bMozeReadOnly = False Then
      Exit Sub
    End If

    Me.ReadOnly = DaliReadOnly
    If (Me.ReadOnly) Then
      Me.BackColor = SystemColors.Control
    Else
      Me.BackColor = Color.WhiteSmoke
    End If
  End Sub

  Sub FontLatinSet()
    ' Rebuilds the font from TekProm.fontTekLat at the current size; any bold or italic style is
    ' dropped because the style is always Regular.
    Font = New Font(TekProm.fontTekLat, Font.Size, FontStyle.Regular)
  End Sub

  '-------------PRIVILEGII------------------------------
  Dim bPrivFiltAkt As Boolean
  Dim bPrivFiltLock_RO As Boolean
  Dim bPrivFiltLock_ENABLED As Boolean
  Dim bPrivFiltLock_VISIBLE As Boolean
  Dim bPrivFiltIme As PrivFilt.IminjaPrivil = PrivFilt.IminjaPrivil.Nema


  WriteOnly Property PrivFiltAkt() As Boolean
    Set(ByVal Value As Boolean)
      bPrivFiltAkt = Value
    End Set
  End Property

  Property PrivFiltIme() As PrivFilt.IminjaPrivil
    Get
      Return bPrivFiltIme
    End Get
    Set(ByVal Value As PrivFilt.IminjaPrivil)
      bPrivFiltIme = Value
    End Set
  End Property

  WriteOnly Property PrivFiltLock_RO() As Boolean
    Set(ByVal Value As Boolean)
      bPrivFiltLock_RO = Value
    End Set
  End Property

  WriteOnly Property PrivFiltLock_VISIBLE() As Boolean
    Set(ByVal Value As Boolean)
      bPrivFiltLock_VISIBLE = Value
    End Set
  End Property

  WriteOnly Property PrivFiltLock_ENABLED() As Boolean
    Set(ByVal Value As Boolean)
      bPrivFiltLock_ENABLED = Value
    End Set
  End Property

  Public bPrivFiltMozniVr As String
  ''' <summary>
  ''' Assigning an allowed list also activates the filter. In Leave the allowed list takes
  ''' precedence, so a forbidden list is only checked while this one is empty.
  ''' </summary>
  WriteOnly Property PrivFiltMozniVr() As String
    Set(ByVal Value As String)
      bPrivFiltMozniVr = Value
      bPrivFiltAkt = True
    End Set
  End Property


  Public bPrivFiltKontraMozniVr As String
  WriteOnly Property PrivFiltKontraMozniVr() As String
    Set(ByVal Value As String)
      bPrivFiltKontraMozniVr = Value
      bPrivFiltAkt = True
    End Set
  End Property

  ''' <summary>
  ''' Last value that passed the filter; Leave restores it after a rejected entry. It stays Nothing
  ''' until PrivFiltPostaviDefVrednost runs or an entry is accepted.
  ''' </summary>
  Private bPrivFiltPosl_OK_Vredn As String

  ''' <summary>
  ''' The object is used only for the Artikl protection in Leave; while it is Nothing that check is
  ''' skipped and any text is kept.
  ''' </summary>
  WriteOnly Property PrivFiltObjekt() As PrivFilt
    Set(ByVal Value As PrivFilt)
      bPrivFilt = Value
    End Set
  End Property

  Private bPrivFiltStitiPrekuPodelbi As PrivFilt.ZastiteniPrekuPodelbi = PrivFilt.ZastiteniPrekuPodelbi.Nema
  Dim bPrivFilt As PrivFilt

  ''' <summary>
  ''' Undoes any attempt to clear ReadOnly while the lock is active. Setting it back to True raises
  ''' this event again, but the condition is then false, so it does not loop.
  ''' </summary>
  Private Sub OpstTextBox_ReadOnlyChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.ReadOnlyChanged
    If bPrivFiltAkt Then
      If bPrivFiltLock_RO AndAlso Not Me.ReadOnly Then
        Me.ReadOnly = True
      End If
    End If
  End Sub

  ''' <summary>
  ''' Same re-lock pattern as ReadOnlyChanged: with the visibility lock active, showing the box
  ''' immediately hides it again.
  ''' </summary>
  Private Sub OpstTextBox_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.VisibleChanged
    If bPrivFiltAkt Then
      If bPrivFiltLock_VISIBLE AndAlso Visible Then
        Visible = False
      End If
    End If
  End Sub

  ''' <summary>
  ''' With the enabled lock active, enabling the box immediately disables it again.
  ''' </summary>
  Private Sub OpstTextBox_EnabledChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.EnabledChanged
    If bPrivFiltAkt Then
      If bPrivFiltLock_ENABLED AndAlso Enabled Then
        Enabled = False
      End If
    End If
  End Sub

  ''' <summary>
  ''' Records the value as last accepted as well as displaying it, so a later rejected entry reverts
  ''' to it.
  ''' </summary>
  Sub PrivFiltPostaviDefVrednost(ByVal wDefVrednost As String)
    bPrivFiltPosl_OK_Vredn = wDefVrednost
    Me.Text = wDefVrednost
  End Sub


  ''' <summary>
  ''' Pins the box to a single value. ReadOnly is set before the lock is raised, so the handler sees
  ''' no change to revert; afterwards any attempt to make it editable is undone. The displayed
  ''' default is untrimmed, but the allowed list is the trimmed value.
  ''' </summary>
  Sub PrivFiltSamoOvaaVr(ByVal wSetVrednost As String)
    PrivFiltPostaviDefVrednost(wSetVrednost)
    bPrivFiltMozniVr = wSetVrednost.Trim
    bPrivFiltAkt = True
    Me.ReadOnly = True
    bPrivFiltLock_RO = True
  End Sub

  ''' <summary>
  ''' The default shown is the first entry that PrivFilt.PrvaVrednostOdLista takes from the list;
  ''' unlike PrivFiltSamoOvaaVr, the box stays editable.
  ''' </summary>
  Sub PrivFiltSamoOdMozniVr(ByVal wSetVrednost As String)
    PrivFiltPostaviDefVrednost(PrivFilt.PrvaVrednostOdLista(wSetVrednost))
    bPrivFiltMozniVr = wSetVrednost.Trim
    bPrivFiltAkt = True
    '--ovaa ne go zaklucuva za promeni
  End Sub
  ''' <summary>
  ''' Sets a forbidden list and clears the read-only lock, so later changes to ReadOnly are no
  ''' longer reverted.
  ''' </summary>
  Sub PrivFiltKontraSamoOvaaVr(ByVal wSetVrednost As String)
    bPrivFiltKontraMozniVr = wSetVrednost.Trim
    bPrivFiltAkt = True
    Me.ReadOnly = False
    bPrivFiltLock_RO = False
  End Sub

  Sub PrivFiltKontraSamoOdMozniVr(ByVal wSetVrednost As String)
    bPrivFiltKontraMozniVr = wSetVrednost.Trim
    bPrivFiltAkt = True
    '--ovaa ne go otklucuva za promena
  End Sub

  ''' <summary>
  ''' Only the Artikl kind is checked in Leave, and only when both value lists are empty.
  ''' </summary>
  Sub PrivFiltZastiteniPrekuPodelbi(ByVal wStoStitime As PrivFilt.ZastiteniPrekuPodelbi)
    bPrivFiltStitiPrekuPodelbi = wStoStitime
    bPrivFiltAkt = True
  End Sub

  ''' <summary>
  ''' Validates the trimmed text when focus leaves. With an allowed list, a rejected value reverts
  ''' to the last accepted one; an accepted value becomes the new last accepted, while the box keeps
  ''' its untrimmed text. With a forbidden list, a rejected value clears the box and leaves the last
  ''' accepted value unchanged. Empty text skips the Artikl check.
  ''' </summary>
  Private Sub OpstTextBox_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Leave
    If bPrivFiltAkt Then
      Dim NovaVr As String = Me.Text.Trim
      If bPrivFiltMozniVr <> "" Then
        If PrivFilt.DozvVrednost(bPrivFiltMozniVr, NovaVr) = False Then
          Me.Text = bPrivFiltPosl_OK_Vredn
        Else
          bPrivFiltPosl_OK_Vredn = NovaVr
        End If

      ElseIf bPrivFiltKontraMozniVr <> "" Then
        If PrivFilt.NeDozvVrednost(bPrivFiltKontraMozniVr, NovaVr) = False Then
          Me.Text = ""
        Else
          bPrivFiltPosl_OK_Vredn = NovaVr
        End If
      ElseIf bPrivFiltStitiPrekuPodelbi = PrivFilt.ZastiteniPrekuPodelbi.Artikl Then
        If NovaVr <> "" Then
          If Not bPrivFilt Is Nothing Then
            If bPrivFilt.ArtiklPrekuPodelba_Zastiti(NovaVr) = False Then
              Me.Text = bPrivFiltPosl_OK_Vredn
            Else
              bPrivFiltPosl_OK_Vredn = NovaVr
            End If
          End If
        End If
      End If
    End If
  End Sub

End Class

' ------------------ OpstTabPage --------------
Public MustInherit Class OpstTabPage : Inherits System.Windows.Forms.TabPage
  ''' <summary>
  ''' Sub-type string; it is required by the only constructor, so every derived page must pass one.
  ''' </summary>
  Private bPodTip As String

  Public Sub New(ByVal pPodTip As String)
    bPodTip = pPodTip
  End Sub

  Property PodTip() As String
    Get
      Return bPodTip
    End Get
    Set(ByVal Value As String)
      bPodTip = Value
    End Set
  End Property

End Class

'-----------------  OpstSifrovnik ---------------------
' za polinja so sifrovnici
Public Class OpstSifrovnik
  Private bSifra As String
  Private bIme As String
  ''' <summary>
  ''' Selects one of the four display formats produced by ToString.
  ''' </summary>
  Enum KakovSifrovnikString
    ImePaSifra
    SifraPaIme
    SamoSifra
    SamoIme
  End Enum
  Private bNasTip As KakovSifrovnikString
  ''' <summary>
  ''' Width reserved for the code in the SifraPaIme format.
  ''' </summary>
  Private bDolzSifra As Integer

  Public Sub New(ByVal Sifra As String, ByVal Ime As String, _
                  ByVal NasTip As KakovSifrovnikString, ByVal wDolzSifra As Integer)
    bSifra = Sifra
    bIme = Ime
    bNasTip = NasTip
    bDolzSifra = wDolzSifra
  End Sub

  ''' <summary>
  ''' A code of one space with an empty name is a blank row shown as four spaces. Example for
  ''' SifraPaIme with code "12" and width 8: "(12)" is padded to 11 characters, so the name starts
  ''' after 7 spaces. A bNasTip outside the four values falls through and returns Nothing.
  ''' </summary>
  Public Overrides Function ToString() As String
    If bSifra = " " And bIme = "" Then
      Return " ".PadRight(4)
    End If

    If bNasTip = KakovSifrovnikString.ImePaSifra Then
      Return bIme & "   " & "(" & bSifra.ToString & ")"
    ElseIf bNasTip = KakovSifrovnikString.SifraPaIme Then
      Return ("(" & bSifra.ToString & ")").PadRight(bDolzSifra + 3) & bIme
    ElseIf bNasTip = KakovSifrovnikString.SamoIme Then
      Return bIme
    ElseIf bNasTip = KakovSifrovnikString.SamoSifra Then
      Return bSifra.ToString
    End If
  End Function

  Property Sifra() As String
    Get
      Return bSifra
    End Get
    Set(ByVal Value As String)
      bSifra = Value
    End Set
  End Property

  ''' <summary>
  ''' Reads the code through Konv.TxtVoInt; the setter stores the integer as its decimal string.
  ''' </summary>
  Property SifraKakoInt() As Integer
    Get
      Return Konv.TxtVoInt(bSifra)
    End Get
    Set(ByVal Value As Integer)
      bSifra = Value.ToString
    End Set
  End Property


  Property Ime() As String
    Get
      Return bIme
    End Get
    Set(ByVal Value As String)
      bIme = Value
    End Set
  End Property

End Class

''' <summary>
''' Combo in DropDownList style whose typed characters build a search buffer instead of text.
''' </summary>
Public Class OpstSifListBox : Inherits OpstComboBoxSoSifra
  ''' <summary>
  ''' A pause longer than this many seconds between keys starts a new search buffer.
  ''' </summary>
  Private SekundiPredReset As Double = 1

  ''' <summary>
  ''' Defaults to wPagackiPriVlez True and a code width of 8.
  ''' </summary>
  Sub New(ByVal DaliSortiran As Boolean, ByVal NasTip As OpstSifrovnik.KakovSifrovnikString)
    MyBase.new(ComboBoxStyle.DropDownList, DaliSortiran, NasTip, True, 8)
  End Sub
  Sub New(ByVal DaliSortiran As Boolean, ByVal NasTip As OpstSifrovnik.KakovSifrovnikString, ByVal wPagackiPriVlez As Boolean, ByVal wDolzSifra As Integer)
    MyBase.new(ComboBoxStyle.DropDownList, DaliSortiran, NasTip, wPagackiPriVlez, wDolzSifra)
  End Sub

  ''' <summary>
  ''' Trace: quickly typing "1" then "2" gives Vnesol "12" and a code search on "12". A following
  ''' letter "a" replaces the buffer with "a" and searches by name. Once the buffer starts with a
  ''' letter, every key is appended to it and searched by name. A key that is neither a letter nor a
  ''' digit is ignored on an empty buffer and left unhandled. Escape leaves the buffer as it is, but
  ''' the timestamp still updates.
  ''' </summary>
  Private Sub OpstSifComboBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles MyBase.KeyPress
    Dim Poln As TimeSpan = Now.Subtract(KogaVnesol)
    Dim bNasol As Boolean = False

    If Poln.TotalSeconds > SekundiPredReset Then
      Vnesol = ""
    End If
    Select Case e.KeyChar
      Case Chr(27) ' escape
      ' Character 46 and "+" clear the buffer, so the next key starts a fresh search.
      Case Chr(46), "+"c
        Vnesol = ""
      Case Else
        If Vnesol.Trim = "" Then 'pocetok
          If Char.IsDigit(e.KeyChar) Then
            Vnesol = Vnesol + e.KeyChar
            Dim DaliUsogl As Boolean
            bNasol = OdberiZapis(Vnesol, DaliUsogl)
            e.Handled = True
          ElseIf Char.IsLetter(e.KeyChar) Then
            Vnesol = Vnesol + e.KeyChar
            bNasol = OdberiZapisPoIme(Vnesol)
            e.Handled = True
          End If
        Else
          If Char.IsDigit(Vnesol.Chars(0)) Then  'tekot vo ovaa Vnesol vo momentov e Sifra
            If Char.IsLetter(e.KeyChar) Then
              Vnesol = e.KeyChar
              bNasol = OdberiZapisPoIme(Vnesol) 'reinicializiraj za nova Vnesol
              e.Handled = True
            ElseIf Char.IsDigit(e.KeyChar) Then
              Vnesol = Vnesol + e.KeyChar
              Dim DaliUsogl As Boolean
              bNasol = OdberiZapis(Vnesol, DaliUsogl) 'odberi zapis vo odnos na dosegasnata sifra
              e.Handled = True
            End If
          ElseIf Char.IsLetter(Vnesol.Chars(0)) Then
            Vnesol = Vnesol + e.KeyChar
            bNasol = OdberiZapisPoIme(Vnesol)
            e.Handled = True
          End If
        End If
    End Select

    KogaVnesol = Now
  End Sub
End Class

Public Class OpstSifComboBox : Inherits OpstComboBoxSoSifra

  ''' <summary>
  ''' Editable DropDown style, sorted and showing code then name by default, with a code width of 8.
  ''' </summary>
  Sub New(Optional ByVal DaliSortiran As Boolean = True, Optional ByVal NasTip As OpstSifrovnik.KakovSifrovnikString = OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    MyBase.new(ComboBoxStyle.DropDown, DaliSortiran, NasTip, True, 8)
  End Sub
  Sub New(ByVal DaliSortiran As Boolean, ByVal NasTip As OpstSifrovnik.KakovSifrovnikString, ByVal wPagackiPriVlez As Boolean, ByVal wDolzSifra As Integer)
    MyBase.new(ComboBoxStyle.DropDown, DaliSortiran, NasTip, wPagackiPriVlez, wDolzSifra)
  End Sub
  ''' <summary>
  ''' In DropDown style the key message first goes to ProcessKeyPreview, which passes it to the
  ''' parent chain; if that consumes it, the combo's own key handling is skipped.
  ''' </summary>
  Protected Overrides Function ProcessKeyEventArgs(ByRef WMsg As Message) As Boolean
    If DropDownStyle = ComboBoxStyle.DropDown Then
      If ProcessKeyPreview(WMsg) Then
        Return True
      End If
    End If
    Return MyBase.ProcessKeyEventArgs(WMsg)
  End Function

  ''' <summary>
  ''' Letters, digits and separators are marked handled so the combo does not insert them itself;
  ''' SegaNajdi writes the text instead. Backspace passes offset -1, and character code 46 (the
  ''' value of Keys.Delete) passes offset 0.
  ''' </summary>
  Private Sub OpstSifComboBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles MyBase.KeyPress
    Dim bZnak As Char = e.KeyChar
    If Char.IsLetter(bZnak) OrElse Char.IsDigit(bZnak) OrElse Char.IsSeparator(bZnak) Then
      SegaNajdi(0, bZnak, e)
      e.Handled = True
    ElseIf bZnak = Chr(8) Then
      SegaNajdi(-1, bZnak, e)
    ElseIf e.KeyChar = Chr(Keys.Delete) Then
      SegaNajdi(0, bZnak, e)
    End If
  End Sub
  'baras od posledniot zapisan poteg
  Private Sub SegaNajdi(ByVal wOff As Integer, ByVal StegnalChar As Char, ByVal e As System.Windows.Forms.KeyPressEventArgs)
    ' For the 1.0-family values of TekProm.kojFrameWork, the older path only re-searches the
    ' existing text and shifts the caret by wOff. Otherwise the text is rebuilt from the caret and
    ' the key, and the key is marked handled.
    If TekProm.kojFrameWork = NetFramework.Net1_0 Or TekProm.kojFrameWork = NetFramework.Net1_0_SP1 Or TekProm.kojFrameWork = NetFramework.Net1_0_SP2 Then
      SegaNajdi_PrvobitenFW(wOff)
    Else
      SegaNajdi_NovFW(StegnalChar)
      e.Handled = True
    End If
  End Sub

  ''' <summary>
  ''' Text is cut at the caret before the key is added. Example: Text "12" with the caret at 2, key
  ''' "3", gives "123"; backspace then gives "12". A completion highlighted after the caret is
  ''' therefore dropped on the next key, and backspace with the caret at 0 changes nothing.
  ''' </summary>
  Private Sub SegaNajdi_NovFW(ByVal StegnalChar As Char)
    Dim bSifra As Boolean
    Dim UspeaSegaNajdi As Boolean
    Dim DaliSegaeSifra As Boolean
    Dim VremBroj As Integer
    If StegnalChar = Chr(8) OrElse StegnalChar = Chr(46) Then
      Dim Pozicija As Integer = SelectionStart
      If Pozicija > 0 Then
        Text = Text.Substring(0, Pozicija - 1)
      End If
    Else
      Dim Pozicija As Integer = SelectionStart
      If Pozicija >= 0 Then
        Text = Text.Substring(0, Pozicija)
      End If
      Text = Text & StegnalChar
    End If

    ' Typed length before the search, used as the start of the highlighted completion.
    VremBroj = Me.Text.Length
    If Text.Length > 0 AndAlso Char.IsDigit(Text(0)) Then  ' tekstot vo Textot e Sifra
      Dim txt As String = Text  ' zacuvaj ja sifrata
      UspeaSegaNajdi = OdberiZapis(Text, bSifra) ' DALI IMA SIFRIRANA TAKVA VO KOMBO.
      If UspeaSegaNajdi Then Text = txt  ' DA NE SE LOMI SO RESETERINGOT.
      DaliSegaeSifra = True
    Else  ' tekstot ne e sifra
      UspeaSegaNajdi = OdberiZapisPoIme(Text)
      DaliSegaeSifra = False
    End If

    If UspeaSegaNajdi Then
      If DaliSegaeSifra Then
        ' A full code match replaces the text with the item's code and selects everything after
        ' what was typed.
        If bSifra Then ' najden
          Dim DatCB As OpstSifrovnik = CType(Me.SelectedItem, OpstSifrovnik)
          Text = DatCB.Sifra
          SelectionStart = AdjSel(VremBroj, 0)
          SelectionLength = Text.Length
        Else ' Delumno najden
          SelectionStart = AdjSel(Text.Length, 0)
        End If
      Else ' nadji ja nitamu
        ' A name match shows the full name with the untyped remainder selected, so the next key
        ' overwrites it.
        Dim DatCB As OpstSifrovnik = CType(Me.SelectedItem, OpstSifrovnik)
        Text = DatCB.Ime
        SelectionStart = AdjSel(VremBroj, 0)
        SelectionLength = Text.Length
        DatCB = CType(Me.SelectedItem, OpstSifrovnik)
      End If
    Else ' ne go nasol barem delumno
      SelectionStart = Text.Length
      ' This runs when nothing matches. The first item is selected when the list has one.
      If Items.Count > 0 Then SelectedIndex = 0
    End If

  End Sub

  ''' <summary>
  ''' Leaves Text as it is; after the search, wOff of -1 moves the caret one place back for
  ''' backspace.
  ''' </summary>
  Private Sub SegaNajdi_PrvobitenFW(ByVal wOff As Integer)
    Dim bSifra As Boolean
    Dim UspeaSegaNajdi As Boolean
    Dim DaliSegaeSifra As Boolean
    Dim VremBroj As Integer
    VremBroj = Me.Text.Length


    If Text.Length > 0 AndAlso Char.IsDigit(Text(0)) Then  ' tekstot vo Textot e Sifra
      Dim txt As String = Text  ' zacuvaj ja sifrata
      UspeaSegaNajdi = OdberiZapis(Text, bSifra) ' DALI IMA SIFRIRANA TAKVA VO KOMBO.
      If UspeaSegaNajdi Then Text = txt  ' DA NE SE LOMI SO RESETERINGOT.
      DaliSegaeSifra = True
    Else  ' tekstot ne e sifra
      UspeaSegaNajdi = OdberiZapisPoIme(Text)
      DaliSegaeSifra = False
    End If

    If UspeaSegaNajdi Then
      If DaliSegaeSifra Then
        If bSifra Then ' najden
          Dim DatCB As OpstSifrovnik = CType(Me.SelectedItem, OpstSifrovnik)
          Text = DatCB.Sifra
          SelectionStart = AdjSel(VremBroj, wOff)
          SelectionLength = Text.Length
        Else ' Delumno najden
          SelectionStart = AdjSel(Text.Length, wOff)
        End If
      Else ' nadji ja nitamu
        Dim DatCB As OpstSifrovnik = CType(Me.SelectedItem, OpstSifrovnik)
        Text = DatCB.Ime
        SelectionStart = AdjSel(VremBroj, wOff)
        SelectionLength = Text.Length
        DatCB = CType(Me.SelectedItem, OpstSifrovnik)
      End If
    Else ' ne go nasol barem delumno
      SelectionStart = Text.Length
    End If
  End Sub

  ''' <summary>
  ''' Adds the offset, clamped at zero: (5, -1) gives 4 and (0, -1) gives 0.
  ''' </summary>
  Private Function AdjSel(ByVal wBeseDolg As Integer, ByVal wOff As Integer) As Integer
    If wBeseDolg + wOff >= 0 Then
      Return wBeseDolg + wOff
    Else
      Return 0
    End If
  End Function

End Class


Public Class OpstRadioButton : Inherits System.Windows.Forms.RadioButton
  Private bDelOdKluc As Boolean = False
  Private bKojPoRed As Integer = 0

  Sub New()
    ' Flat appearance is applied in the constructor, so each instance starts flat.
    FlatStyle = FlatStyle.Flat
  End Sub

  Property DelOdKluc() As Boolean
    Get
      Return bDelOdKluc
    End Get
    Set(ByVal Value As Boolean)
      bDelOdKluc = Value
    End Set
  End Property

  ' dali kopcinjata se raporedeni na linija ili nivoa
  ' -1 paralelno  n>=0 nadolu
  Property KojPoRed() As Integer
    Get
      Return bKojPoRed
    End Get
    Set(ByVal Value As Integer)
      bKojPoRed = Value
    End Set
  End Property
End Class
