' A borderless TextBox that edits one grid cell and reports keys and looked-up values to its host
' through events instead of acting on them. The constructor fixes whether typing is allowed,
' whether Enter moves right, and which lookup the cell uses; a non-empty lookup name enables both
' F12 lookups and the lookup on leaving. On Enter the text is saved and the "already updated" flag
' is cleared, and F12 sets that flag after a successful pick so that leaving publishes nothing
' again. Values go out through EvePoleVrednost as pairs of a field name and a value.
Imports System.Windows.Forms
Imports System.Drawing


Public Class DataGridMojTextBox
    Inherits System.Windows.Forms.TextBox
    Enum GridTextBrojTip
        Tekst = 0
        Iznos = 1
        Datum = 2
        TugaSifra = 3
    End Enum


    ''' <summary>
    ''' False makes the cell read-only from the keyboard: each typed character is swallowed and
    ''' forwarded as StegnaEnter or StegnaNesto.
    ''' </summary>
    Private bMozeEdit As Boolean
    ''' <summary>
    ''' Set True when the user types any non-Enter character in an editable cell; the host reads and
    ''' resets it through Gnasen.
    ''' </summary>
    Private bGnasen As Boolean = False

    Private bDviziDesnoSoEnter As Boolean
    ''' <summary>
    ''' Selects the lookup: "KatHier", "Divizii", "Anal" and "GrAnalPlan" are matched by name on
    ''' F12, and any other non-empty value falls back to the article lookup.
    ''' </summary>
    Private bTugaSifra As String

    Private bDaliTuga As Boolean
    ''' <summary>
    ''' True after a successful F12 pick, so a lookup on Leave raises no EvePoleVrednost events.
    ''' </summary>
    Private bVekeAzuriran As Boolean = False

    ''' <summary>
    ''' The text as it was when focus arrived; leaving with the same text skips the lookup.
    ''' </summary>
    Private bBeseTuga As String = ""


    Public Event NapustivPole(ByVal EveVrednost As String)
    Public Event StegnaFunk(ByVal MojKey As Keys, ByVal EveVrednost As String)
    Public Event StegnaEnter(ByVal DviziDesnoSoEnter As Boolean)
    Public Event StegnaNesto(ByVal KojaTipka As String)

    Public Event BaraBrisenje()
    Public Event BaraInsert()
    Public Event StegnaClick()

    Public Event EvePoleVrednost(ByVal ImePole As String, ByVal EveVrednost As String)

    Sub New(ByVal MozeEdit As Boolean, ByVal DviziDesnoSoEnter As Boolean, ByVal TugaSifraOpis As String)
        MyBase.New()
        bMozeEdit = MozeEdit
        bDviziDesnoSoEnter = DviziDesnoSoEnter
        bTugaSifra = TugaSifraOpis
        If bTugaSifra <> "" Then
            bDaliTuga = True
        Else
            bDaliTuga = False
        End If
        Me.ForeColor = Color.Black
        Me.BackColor = Color.FromArgb(214, 214, 231)
        Me.BorderStyle = BorderStyle.None

    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If e.KeyChar = ChrW(13) Then
            ' Enter is swallowed and forwarded only for read-only cells or when Enter should move
            ' right; otherwise it reaches the TextBox normally.
            If bMozeEdit = False OrElse bDviziDesnoSoEnter = True Then
                e.Handled = True
                RaiseEvent StegnaEnter(bDviziDesnoSoEnter)
            End If
        Else
            If bMozeEdit = False Then
                e.Handled = True
                RaiseEvent StegnaNesto(e.KeyChar)
            Else
                bGnasen = True
            End If
        End If
    End Sub


    Property Gnasen() As Boolean
        Get
            Return bGnasen
        End Get
        Set(ByVal Value As Boolean)
            bGnasen = Value
        End Set
    End Property

    Private Sub DataGridMojTextBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' These keys are reported on release with the current text, before any other key check.
        If e.KeyCode = Keys.F7 OrElse e.KeyCode = Keys.F5 OrElse e.KeyCode = Keys.F9 Then
            RaiseEvent StegnaFunk(e.KeyCode, Me.Text)
            Exit Sub
        End If
        If e.KeyCode = Keys.Delete And e.Control Then
            RaiseEvent BaraBrisenje()
            Exit Sub
        End If
        If e.KeyCode = Keys.Insert And e.Control Then
            RaiseEvent BaraInsert()
            Exit Sub
        End If

        If e.KeyCode = Keys.F12 AndAlso bDaliTuga = True Then
            Dim s As String
            Dim ImeS As String
            s = Me.Text
            If bTugaSifra = "KatHier" Then
                ' When ListajSifri returns True, s and ImeS are published as the code and name
                ' fields. The code field is "sifra_podel" here and "sifra" for the next three
                ' lookups.
                If TugaSifra.ListajSifri("KatHier", s, ImeS) Then
                    bVekeAzuriran = True
                    RaiseEvent EvePoleVrednost("sifra_podel", s)
                    RaiseEvent EvePoleVrednost("ime", ImeS)
                    ' SendWait posts a Right and then a Left keystroke to the focused control,
                    ' waiting until each is processed.
                    System.Windows.Forms.SendKeys.SendWait("{Right}")
                    System.Windows.Forms.SendKeys.SendWait("{Left}")
                End If
            ElseIf bTugaSifra = "Divizii" Then
                If TugaSifra.ListajSifri("Divizii", s, ImeS) Then
                    bVekeAzuriran = True
                    RaiseEvent EvePoleVrednost("sifra", s)
                    RaiseEvent EvePoleVrednost("ime", ImeS)
                    System.Windows.Forms.SendKeys.SendWait("{Right}")
                    System.Windows.Forms.SendKeys.SendWait("{Left}")
                End If
            ElseIf bTugaSifra = "Anal" Then
                If TugaSifra.ListajSifri("Anal", s, ImeS) Then
                    bVekeAzuriran = True
                    RaiseEvent EvePoleVrednost("sifra", s)
                    RaiseEvent EvePoleVrednost("ime", ImeS)
                    System.Windows.Forms.SendKeys.SendWait("{Right}")
                    System.Windows.Forms.SendKeys.SendWait("{Left}")
                End If
            ElseIf bTugaSifra = "GrAnalPlan" Then
                If TugaSifra.ListajSifri("GrAnalPlan", s, ImeS) Then
                    bVekeAzuriran = True
                    RaiseEvent EvePoleVrednost("sifra", s)
                    RaiseEvent EvePoleVrednost("ime", ImeS)
                    System.Windows.Forms.SendKeys.SendWait("{Right}")
                    System.Windows.Forms.SendKeys.SendWait("{Left}")
                End If
            Else
                If TugaSifra.ListajSifri("KatArt", s, ImeS) Then
                    bVekeAzuriran = True
                    RaiseEvent EvePoleVrednost("sifra_art", s)
                    RaiseEvent EvePoleVrednost("imeart", ImeS)
                    ' After an article pick, the article is also loaded so that its ImaKomerc,
                    ' ImaBroevi and EdMera values are published; if loading fails, only the code
                    ' and name are sent.
                    Dim bArt As New BazaArtikl()
                    Dim IzvOp As Greski
                    If bArt.Podigni(s, PodigniOpcii.Postoecki, IzvOp) Then
                        RaiseEvent EvePoleVrednost("ImaKomerc", bArt.Imakomerc.ToString())
                        RaiseEvent EvePoleVrednost("ImaBroevi", bArt.Imabroevi.ToString())
                        RaiseEvent EvePoleVrednost("EdMera", bArt.EdM)
                    End If
                    System.Windows.Forms.SendKeys.SendWait("{Right}")
                    System.Windows.Forms.SendKeys.SendWait("{Left}")
                End If
            End If
        End If
    End Sub
    Private Sub DataGridMojTextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        Dim s As String
        s = Me.Text.Trim()
        ' Only "KatHier" uses the hierarchy lookup on leaving; every other kind, including
        ' Divizii, Anal and GrAnalPlan, goes through the article lookup in ObrabLeave.
        If bTugaSifra = "KatHier" Then
            ObrabLeavePodel(s)
        Else
            ObrabLeave(s)
        End If
    End Sub
    Private Function ObrabLeave(ByRef Poleto As String) As Boolean

        If bDaliTuga = True Then
            ' Empty text, or a cell with no lookup, returns False and raises nothing.
            If Poleto = "" Then Return False
            Dim ImeArt As String
            Dim bartObj As New BazaArtikl()

            ' Compares the trimmed text with the untrimmed text saved on Enter, so "A1 " on entry
            ' and "A1" on leaving counts as a change and triggers the lookup.
            If Poleto = bBeseTuga Then Return True

            Dim BazaGreska As Greski
            If bartObj.Podigni(Poleto, PodigniOpcii.Postoecki, BazaGreska) Then
                ImeArt = bartObj.ImeArt
                If bVekeAzuriran = False Then
                    RaiseEvent EvePoleVrednost("imeart", ImeArt)
                    RaiseEvent EvePoleVrednost("sifra_art", Poleto)
                    RaiseEvent EvePoleVrednost("ImaKomerc", bartObj.Imakomerc.ToString())
                    RaiseEvent EvePoleVrednost("ImaBroevi", bartObj.Imabroevi.ToString())
                    RaiseEvent EvePoleVrednost("EdMera", bartObj.EdM)
                End If
                Return True
            Else
                ' An unknown code clears only the name field; the code field itself is not sent.
                ImeArt = ""
                If bVekeAzuriran = False Then
                    RaiseEvent EvePoleVrednost("imeart", ImeArt)
                End If
                Return True
            End If
        End If
        Return False
    End Function


    Private Function ObrabLeavePodel(ByRef Poleto As String) As Boolean
        If bDaliTuga = True Then
            If Poleto = "" Then Return False
            Dim ImeKatHier As String
            Dim bartObj As New BazaKatHier()
            ' Follows the same rules as ObrabLeave, but uses the hierarchy table and the "ime" and
            ' "sifra_podel" fields.
            If Poleto = bBeseTuga Then Return True
            Dim BazaGreska As Greski
            If bartObj.Podigni(Poleto, PodigniOpcii.Postoecki, BazaGreska) Then
                ImeKatHier = bartObj.ImeKatHier
                If bVekeAzuriran = False Then
                    RaiseEvent EvePoleVrednost("ime", ImeKatHier)
                    RaiseEvent EvePoleVrednost("sifra_podel", Poleto)
                End If
                Return True
            Else
                ImeKatHier = ""
                If bVekeAzuriran = False Then
                    RaiseEvent EvePoleVrednost("ime", ImeKatHier)
                End If
                Return True
            End If
        End If
        Return False
    End Function

    Private Sub DataGridMojTextBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        ' Taken on every focus entry, so each edit is compared with its own starting text.
        bBeseTuga = Me.Text
        bVekeAzuriran = False
    End Sub
    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        RaiseEvent StegnaClick()
    End Sub


End Class
