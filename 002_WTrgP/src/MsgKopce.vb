''' <summary>
''' Shows a one-button message dialog whose properties read and write straight through to the button
''' caption, the form title and two message labels. Clicking the button sets DialogResult to Yes,
''' which closes the form when it is shown with ShowDialog and returns Yes to the caller.
''' </summary>
Public Class MsgKopce

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub 'New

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


#End Region

    Private Sub KopceDA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KopceDA.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Yes
    End Sub
End Class
