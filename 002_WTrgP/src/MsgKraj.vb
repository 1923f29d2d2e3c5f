''' <summary>
''' Shows a two-button yes/no message dialog whose DA, NE, Naslov, Poraka and Poraka2 properties
''' read and write straight through to the button captions, the form title and the two message
''' labels. Clicking DA returns Yes and clicking NE returns No; setting DialogResult closes a form
''' shown with ShowDialog. Both constructors assign CancelButton after InitializeComponent, once
''' KopceNE exists, so Esc presses NE and returns No by default. Setting MozeEsc to False clears
''' CancelButton so Esc does nothing, and setting it back to True restores NE.
''' </summary>
Public Class MsgKraj
    Private bDefKopce As DaNe = DaNe.Da
    Private bMozeEsc As Boolean = True
#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        CancelButton = KopceNE
        'Add any initialization after the InitializeComponent() call
    End Sub
    Public Sub New(ByVal DefKopce As DaNe)
        MyBase.New()
        bDefKopce = DefKopce
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        CancelButton = KopceNE

        'Add any initialization after the InitializeComponent() call
    End Sub
#End Region

#Region " Opisni promenlivi "
    Public Property DA() As String
        Get
            Return (KopceDA.Text)
        End Get
        Set(ByVal Value As String)
            KopceDA.Text = Value
        End Set
    End Property
    Public Property NE() As String
        Get
            Return (KopceNE.Text)
        End Get
        Set(ByVal Value As String)
            KopceNE.Text = Value
        End Set
    End Property
    Public Property Naslov() As String
        Get
            Return (Me.Text)
        End Get
        Set(ByVal Value As String)
            Me.Text = Value
        End Set
    End Property
    Public Property Poraka() As String
        Get
            Return (lblPoraka.Text)
        End Get
        Set(ByVal Value As String)
            lblPoraka.Text = Value
        End Set
    End Property
    Public Property Poraka2() As String
        Get
            Return (lblPoraka2.Text)
        End Get
        Set(ByVal Value As String)
            lblPoraka2.Text = Value
        End Set
    End Property

    Public Property MozeEsc() As Boolean
        Get
            Return (bMozeEsc)
        End Get
        Set(ByVal Value As Boolean)
            bMozeEsc = Value
            If bMozeEsc = True Then
                CancelButton = KopceNE
            Else
                CancelButton = Nothing
            End If
        End Set
    End Property
#End Region

    Private Sub KopceDA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KopceDA.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Yes
    End Sub

    Private Sub KopceNE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KopceNE.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.No
    End Sub
End Class
