' A numeric text box that filters keystrokes, checks the entered decimal on validation and
' rewrites the text with a stored format string. Constructors set alignment, maximum length, the
' zero-display option and sign rules, and each takes the decimal separator from RegSet.
' PostaviFormat builds the format with NajdiFormat and sets the magnitude limit. JasSumVoRed
' parses and checks the text, and OnValidating, VoRed and VoFormat all rely on it. With SoBezDanok
' on, the * and / keys scale the value by a factor from a delegate, so FaktorDanok must be
' assigned before either key is pressed.
Option Strict On
Option Explicit On 

Imports System.ComponentModel
Public Class NumTextBox
    Inherits WTrgP.OpstTextBox

    'Funkcija za prevzemanje informacija za baranata faktorDanok 
    Public Delegate Function FunkFaktorDanok() As Decimal

    ''' <summary>
    ''' Replaced in every constructor by the separator from RegSet, so keystroke filtering and the
    ''' '.' substitution use that character rather than this default.
    ''' </summary>
    Private bDecTocka As Char = "."c
    Private bSamoInt As Boolean
    Private bKolkuDec As Integer = -1
    Private bMaxDec As Integer = -1
    ''' <summary>
    ''' Largest allowed absolute value; zero or less disables the limit in JasSumVoRed.
    ''' </summary>
    Private bMaxBroj As Decimal = 0
    Private bFormatBroj As String = ""
    'Za DOS data gridot 
    Private bNulaKakoBlank As FormatirackiOpcii
    'So Odzakraen Min i Max broj
    Private bMozePoz As Boolean = True
    Private bMozeNeg As Boolean = True
    Private bMozeNula As Boolean = True
    Private bSoBezDanok As Boolean = False
    Private bFaktorDanok As FunkFaktorDanok

    ''' <summary>
    ''' Set only through BegajNaZnak; while false, no character triggers the tab jump in OnKeyPress.
    ''' </summary>
    Private bBegajNaZnakDali As Boolean = False
    Private bBegajNaZnak As Char

    ''' <summary>
    ''' Only this, the alignment and the SamoInt constructors set right alignment explicitly; the
    ''' MaxChar and zero-option constructors keep the base class alignment.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.TextAlign = HorizontalAlignment.Right
        OdrediDecimalnaTocka()
    End Sub
    Public Sub New(ByVal MaxChar As Integer)
        MyBase.New()
        Me.MaxLength = MaxChar
        OdrediDecimalnaTocka()
    End Sub
    Public Sub New(ByVal DaliNulaKakoBlank As FormatirackiOpcii, ByVal MaxChar As Integer)
        MyBase.New()
        Me.MaxLength = MaxChar
        bNulaKakoBlank = DaliNulaKakoBlank
        OdrediDecimalnaTocka()
    End Sub
    Public Sub New(ByVal DaliNulaKakoBlank As FormatirackiOpcii)
        MyBase.New()
        bNulaKakoBlank = DaliNulaKakoBlank
        OdrediDecimalnaTocka()
    End Sub
    Public Sub New(ByVal KojAlignment As HorizontalAlignment)
        MyBase.New()
        Me.TextAlign = KojAlignment
        OdrediDecimalnaTocka()
    End Sub
    Public Sub New(ByVal PozNegNula As String)
        MyBase.New()
        Me.TextAlign = HorizontalAlignment.Right
        Me.SrediPozNeg(PozNegNula)
        OdrediDecimalnaTocka()
    End Sub
    Public Sub New(ByVal DaliNulaKakoBlank As FormatirackiOpcii, ByVal PozNegNula As String)
        MyBase.New()
        bNulaKakoBlank = DaliNulaKakoBlank
        Me.SrediPozNeg(PozNegNula)
        OdrediDecimalnaTocka()
    End Sub
    Public Sub New(ByVal KojAlignment As HorizontalAlignment, ByVal PozNegNula As String)
        MyBase.New()
        Me.TextAlign = KojAlignment
        Me.SrediPozNeg(PozNegNula)
        OdrediDecimalnaTocka()
    End Sub
    Public Sub New(ByVal SamoInt As Boolean)
        MyBase.New()
        bSamoInt = SamoInt
        Me.TextAlign = HorizontalAlignment.Right
        OdrediDecimalnaTocka()
    End Sub
    Private Sub OdrediDecimalnaTocka()
        bDecTocka = RegSet.NajdiSetirajDecTocka()
    End Sub

    'So bez danok 
    Public Property SoBezDanok() As Boolean
        Get
            SoBezDanok = bSoBezDanok
        End Get
        Set(ByVal Value As Boolean)
            bSoBezDanok = Value
        End Set
    End Property

    Public WriteOnly Property FaktorDanok() As FunkFaktorDanok
        Set(ByVal Value As FunkFaktorDanok)
            bFaktorDanok = Value
        End Set
    End Property

    ''' <summary>
    ''' Each sign flag is true only if its symbol appears in the string, e.g. "+0" allows positives
    ''' and zero but not negatives; a string without any of the symbols forbids everything but empty
    ''' text.
    ''' </summary>
    Private Sub SrediPozNeg(ByVal PozNegNula As String)
        bMozePoz = False
        bMozeNeg = False
        bMozeNula = False
        If PozNegNula.IndexOf("+") > -1 Then
            bMozePoz = True
        End If
        If PozNegNula.IndexOf("-") > -1 Then
            bMozeNeg = True
        End If
        If PozNegNula.IndexOf("0") > -1 Then
            bMozeNula = True
        End If
    End Sub
    ''' <summary>
    ''' Same as the overload below but also hands the built format string back to the caller.
    ''' </summary>
    Public Sub PostaviFormat(ByVal KolkuDec As Integer, ByVal MaxDec As Integer, ByVal MaxBroj As Decimal, ByRef VratiFormat As String)
        bKolkuDec = KolkuDec
        bMaxDec = MaxDec
        bMaxBroj = MaxBroj
        bFormatBroj = NajdiFormat(KolkuDec, MaxDec)
        VratiFormat = bFormatBroj
    End Sub
    Public Sub PostaviFormat(ByVal KolkuDec As Integer, ByVal MaxDec As Integer, ByVal MaxBroj As Decimal)
        bKolkuDec = KolkuDec
        bMaxDec = MaxDec
        bMaxBroj = MaxBroj
        bFormatBroj = NajdiFormat(KolkuDec, MaxDec)
    End Sub

    Public Sub PostaviFormat(ByVal wFormatBroj As String)
        bFormatBroj = wFormatBroj
    End Sub


    ''' <summary>
    ''' Zeros are required decimals and '#' optional ones up to MaxDec. For example KolkuDec 2,
    ''' MaxDec 4 gives "0.00##"; KolkuDec 0, MaxDec 3 gives "0.###"; KolkuDec 3, MaxDec 2 gives
    ''' "0.000"; both zero or less gives "0".
    ''' </summary>
    Public Shared Function NajdiFormat( _
                ByVal KolkuDec As Integer, _
                ByVal MaxDec As Integer) As String
        If KolkuDec <= 0 Then
            If MaxDec <= 0 Then
                Return "0"
            Else
                Return "0" & "." & "#".PadRight(MaxDec, "#"c)
            End If
        ElseIf MaxDec <= KolkuDec Then
            Return "0" & "." & "0".PadRight(KolkuDec, "0"c)
        Else
            Return "0" & "." & _
                "0".PadRight(KolkuDec, "0"c) & _
                "#".PadRight(MaxDec - KolkuDec, "#"c)
        End If
    End Function
    Public Property MozePoz() As Boolean
        Get
            MozePoz = bMozePoz
        End Get
        Set(ByVal Value As Boolean)
            bMozePoz = Value
        End Set
    End Property
    Public Property MozeNeg() As Boolean
        Get
            MozeNeg = bMozeNeg
        End Get
        Set(ByVal Value As Boolean)
            bMozeNeg = Value
        End Set
    End Property
    Public Property MozeNula() As Boolean
        Get
            MozeNula = bMozeNula
        End Get
        Set(ByVal Value As Boolean)
            bMozeNula = Value
        End Set
    End Property

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        'Prvin, ja gi zema site vrednosti od klasata od koja e napravena
        MyBase.OnKeyPress(e)
        ' The matched character is swallowed and three Tab keystrokes are sent, moving focus
        ' forward three controls.
        If bBegajNaZnakDali AndAlso e.KeyChar = bBegajNaZnak Then
            e.Handled = True
            SendKeys.Send(vbTab)
            SendKeys.Send(vbTab)
            SendKeys.Send(vbTab)
            Exit Sub
        End If
        If Not (Char.IsDigit(e.KeyChar) OrElse _
            e.KeyChar = bDecTocka OrElse _
        e.KeyChar = "-" OrElse e.KeyChar = Chr(8)) Then
            ' When the separator is ',' a typed '.' is swallowed and ',' is sent instead; that new
            ' keystroke then passes the digit/separator check.
            If e.KeyChar = "." AndAlso _
                    bDecTocka <> e.KeyChar Then
                e.Handled = True
                SendKeys.Send(bDecTocka)
                Exit Sub
            End If
            'Ako e bezDanok i ako e Px ili Dx ovde treba vo vistinskoto polje da se napravi promena
            If bSoBezDanok Then
                ' The current text is converted, scaled by the delegate's factor, written back
                ' formatted and selected, e.g. 100 with factor 1.18 becomes 118 under "0.00" as
                ' "118.00".
                If e.KeyChar = "*" Then
                    Dim DecBezDanok As Decimal = Konv.TxtVoDec(Me.Text)
                    VoFormatEfik(DecBezDanok * bFaktorDanok())
                    SelectAll()
                ElseIf e.KeyChar = "/" Then
                    Dim DecBezDanok As Decimal = Konv.TxtVoDec(Me.Text)
                    VoFormatEfik(DecBezDanok / bFaktorDanok())
                    SelectAll()
                End If
            End If
            ' Every character outside digits, the separator, '-' and backspace is swallowed,
            ' including the * and / just handled.
            e.Handled = True
        End If
    End Sub

    Protected Overrides Sub OnValidating(ByVal e As CancelEventArgs)
        'Ovde se vrakjaat vo validating OFORMATENI !!!


        Dim Broj As Decimal
        Dim Ok As Boolean = JasSumVoRed(Broj)
        If Ok Then
            VoFormatEfik(Broj)
        End If

        ' A disabled or read-only box never cancels validation, so focus can leave even when the
        ' text fails the checks.
        If Me.Enabled AndAlso Not Me.ReadOnly Then
            e.Cancel = Not Ok
        End If
    End Sub

    Public Overrides Function VoRed() As Boolean
        ' Treba da vrakjam dali vo Redot site e sreden i vo Efiecienten Od Redot. 
        Dim DaliSeSred As Decimal
        Return JasSumVoRed(DaliSeSred)
    End Function

    ''' <summary>
    ''' Broj receives the parsed value, possibly with its sign flipped. Empty or blank text counts
    ''' as valid with Broj 0, so the zero rule is not applied to it. Parsing uses NumberStyles.Any
    ''' with the current culture, and any parse exception makes the result False.
    ''' </summary>
    Private Function JasSumVoRed(ByRef Broj As Decimal) As Boolean
        ' Treba da vrakjam dali vo Redot site e sreden i vo Efiecienten Od Redot. 
        Dim Vrati As String = Me.Text.Trim
        Broj = 0
        If Vrati = "" Then
            Return True
        Else
            Try
                Broj = Decimal.Parse(Vrati, Globalization.NumberStyles.Any)
                If bMaxBroj > 0 AndAlso bMaxBroj < Math.Abs(Broj) Then
                    Return False
                End If
                ' With positives barred but negatives allowed, the sign is forced, so entering 5
                ' yields -5; the next block does the reverse when negatives are barred.
                If Not bMozePoz AndAlso Broj > 0 Then
                    If bMozeNeg Then
                        Broj = -(Math.Abs(Broj))
                    Else
                        Return False
                    End If
                End If
                If Not bMozeNeg AndAlso Broj < 0 Then
                    If bMozePoz Then
                        Broj = (Math.Abs(Broj))
                    Else
                        Return False
                    End If
                End If
                ' Checked after the sign adjustments, so only a value that is zero after them
                ' fails here.
                If Not bMozeNula AndAlso Broj = 0 Then
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        End If
        Return True
    End Function

    ''' <summary>
    ''' With OstaviNula, text that is exactly "0" is left untouched. Otherwise the value is
    ''' formatted, and under NulaKakoBlank or OstaviNula a result converting back to zero is
    ''' cleared, so OstaviNula keeps "0" but blanks "0.00".
    ''' </summary>
    Public Sub VoFormatEfik(ByVal Broj As Decimal)
        ' Ovde gi sreduvam kako sto ke mi go vrati vo textboxot
        If bNulaKakoBlank = FormatirackiOpcii.OstaviNula Then
            If Me.Text.Trim = "0" Then
                Exit Sub
            End If
        End If
        Me.Text = Broj.ToString(bFormatBroj)
        If bNulaKakoBlank = FormatirackiOpcii.NulaKakoBlank OrElse _
            bNulaKakoBlank = FormatirackiOpcii.OstaviNula Then
            If Konv.TxtVoDec(Me.Text) = 0 Then
                Me.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike VoFormatEfik, the value comes from re-parsing the current text, and text that fails
    ''' JasSumVoRed is left as typed.
    ''' </summary>
    Public Overrides Sub VoFormat()
        ' Ovde gi sreduvam ako nesto mi go menuval.
        Dim Broj As Decimal
        Dim Ok As Boolean = JasSumVoRed(Broj)
        If Not Ok Then
            Exit Sub
        End If
        If bNulaKakoBlank = FormatirackiOpcii.OstaviNula Then
            If Me.Text.Trim = "0" Then
                Exit Sub
            End If
        End If
        Me.Text = Broj.ToString(bFormatBroj)
        If bNulaKakoBlank = FormatirackiOpcii.NulaKakoBlank OrElse _
            bNulaKakoBlank = FormatirackiOpcii.OstaviNula Then
            If Konv.TxtVoDec(Me.Text) = 0 Then
                Me.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Assigning a character enables the three-tab jump in OnKeyPress for that key.
    ''' </summary>
    Public WriteOnly Property BegajNaZnak() As Char
        Set(ByVal Value As Char)
            bBegajNaZnak = Value
            If bBegajNaZnak <> "" Then
                bBegajNaZnakDali = True
            Else
                bBegajNaZnakDali = False
            End If
        End Set
    End Property

#Region "NumFormatirackiOpcii"
    ''' <summary>
    ''' Selects how zero values are shown after formatting; see VoFormatEfik and VoFormat for how
    ''' each value is applied.
    ''' </summary>
    Public Enum FormatirackiOpcii
        Defaultot = 0       ' iskusvoto - formatot zadaden pri nejzna konstrukcija
        NulaKakoBlank = 1   ' vrakjanje blanko za NETA, SOZEMENA I ISPRAVENA VREDNOS 0 VO FORMATIRAN OBLIK
        OstaviNula = 2      ' vrakjanje 0 vo formatiran oblik 
    End Enum
#End Region

End Class
