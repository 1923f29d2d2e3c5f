' Wraps a form that shows a message in txtPoraka with a caption taken from the form's own title
' text. Clicking KopceDA sets the dialog result to Yes, which closes the form when it was opened
' with ShowDialog.
Option Explicit On
Public Class MsgOpst


#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Property DA() As String
        Get
            DA = KopceDA.Text
        End Get
        Set(ByVal Value As String)
            KopceDA.Text = Value
        End Set
    End Property

    Public Property Naslov() As String
        Get
            Naslov = MyBase.Text
        End Get
        Set(ByVal Value As String)
            MyBase.Text = Value
        End Set
    End Property

    Public Property Poraka() As String
        Get
            Poraka = txtPoraka.Text
        End Get
        Set(ByVal Value As String)
            txtPoraka.Text = Value
        End Set
    End Property

    Private Sub KopceDA_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles KopceDA.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Yes
    End Sub


End Class
