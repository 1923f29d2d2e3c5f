''' <summary>
''' A flat-styled Windows Forms check box whose state can also be set by typing digits. It stores a
''' set of plain values that the control itself never reads, except that MozeEnabled gates
''' MojEnabled. The KeyPress handler maps "1" to checked and "0" or "2" to unchecked. "3" sets the
''' indeterminate state, but only when ThreeState is on. VoRed and VoFormat are overridable hooks:
''' VoRed returns True and VoFormat does nothing here.
''' </summary>
Public Class OpstCheckBox
    Inherits System.Windows.Forms.CheckBox
    Private bDelOdKluc As Boolean = False
    Private bXPole As Integer = 0
    Private bYPole As Integer = 0
    Private bMozeEnabled As Boolean = True 'DokolkuBrojot e kontrolot da ima Enabled=True vo realen rezim
    Private bSpecOzn As String = ""
    Private bKodOpc As String = ""
    Private bKojPoRed As Integer 'koi e brojot na poleto po red
    Private bBlokBoiNaEnter As Boolean

    Public Sub New()
        MyBase.New()
        MyBase.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    End Sub
    ''' <summary>
    ''' Same as the parameterless constructor, but also sets ThreeState, which decides whether the
    ''' "3" key is honoured.
    ''' </summary>
    Public Sub New(ByVal DaliThreeState As Boolean)
        MyBase.New()
        MyBase.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        MyBase.ThreeState = DaliThreeState
    End Sub
    ''' <summary>
    ''' The base answer is True unconditionally; derived controls may override it.
    ''' </summary>
    Public Overridable Function VoRed() As Boolean
        VoRed = True
    End Function
    Public Overridable Sub VoFormat()
    End Sub
    Public Property DelOdKluc() As Boolean
        Get
            DelOdKluc = bDelOdKluc
        End Get
        Set(ByVal Value As Boolean)
            bDelOdKluc = Value
        End Set
    End Property
    ''' <summary>
    ''' For example, with ThreeState on, typing "3" gives Indeterminate. With it off, "3" and any
    ''' other key fall through every branch and leave the state as it was.
    ''' </summary>
    Private Sub OpstCheckBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If MyBase.ThreeState Then
            If e.KeyChar = "1" Then
                MyBase.CheckState = System.Windows.Forms.CheckState.Checked
            ElseIf e.KeyChar = "0" OrElse e.KeyChar = "2" Then
                MyBase.CheckState = System.Windows.Forms.CheckState.Unchecked
            ElseIf e.KeyChar = "3" Then
                MyBase.CheckState = System.Windows.Forms.CheckState.Indeterminate
            End If
        Else
            If e.KeyChar = "1" Then
                MyBase.Checked = True
            ElseIf e.KeyChar = "0" OrElse e.KeyChar = "2" Then
                MyBase.Checked = False
            End If
        End If

    End Sub
    ''' <summary>
    ''' Only the key-up of Up and Down is marked handled; their key-down is left to the base
    ''' control.
    ''' </summary>
    Private Sub OpstCheckBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If e.KeyCode = System.Windows.Forms.Keys.Down OrElse e.KeyCode = System.Windows.Forms.Keys.Up Then
            e.Handled = True
        End If
    End Sub
    Public Property XPole() As Integer
        Get
            XPole = bXPole
        End Get
        Set(ByVal Value As Integer)
            bXPole = Value
        End Set
    End Property
    Public Property YPole() As Integer
        Get
            YPole = bYPole
        End Get
        Set(ByVal Value As Integer)
            bYPole = Value
        End Set
    End Property
    Public Property MozeEnabled() As Boolean
        Get
            MozeEnabled = bMozeEnabled
        End Get
        Set(ByVal Value As Boolean)
            bMozeEnabled = Value
        End Set
    End Property
    Public Property SpecOzn() As String
        Get
            SpecOzn = bSpecOzn
        End Get
        Set(ByVal Value As String)
            bSpecOzn = Value
        End Set
    End Property
    Public Property KodOpc() As String
        Get
            KodOpc = bKodOpc
        End Get
        Set(ByVal Value As String)
            bKodOpc = Value
        End Set
    End Property
    ''' <summary>
    ''' Enabled changes only through this call when MozeEnabled permits it.
    ''' </summary>
    Public Sub MojEnabled(ByVal DaliEnabled As Boolean)
        ' With MozeEnabled False, MojEnabled(True) returns here and Enabled keeps whatever value
        ' it already had.
        If Not bMozeEnabled Then Exit Sub
        MyBase.Enabled = DaliEnabled
    End Sub
    Public Property KojPoRed() As Integer
        Get
            Return bKojPoRed
        End Get
        Set(ByVal Value As Integer)
            bKojPoRed = Value
        End Set
    End Property
    Public Property BlokBoiNaEnter() As Boolean
        Get
            Return bBlokBoiNaEnter
        End Get
        Set(ByVal Value As Boolean)
            bBlokBoiNaEnter = Value
        End Set
    End Property
End Class
