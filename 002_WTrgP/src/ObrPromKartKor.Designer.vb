Partial Class ObrPromKartKor
    Inherits ObrOpst

    Private WithEvents txtAkcija As StrTextBox
    Private WithEvents txtAktiven As StrTextBox
    Private WithEvents btnAktiven As OpstRadioButton
    Private WithEvents btnLimit As OpstRadioButton
    Private WithEvents txtSifra_Kup As TugaSifra
    Private WithEvents txtLimit As NumTextBox

    Private GreskaProv As New System.Windows.Forms.ErrorProvider

    Private lblSifra_Kup As New System.Windows.Forms.Label
    Private lblImeKup As New System.Windows.Forms.Label
    Private lblLimit As New System.Windows.Forms.Label
    Private lblAktiven As New System.Windows.Forms.Label
    Private lblAktDaNe As New System.Windows.Forms.Label
    Private grboxSts As New System.Windows.Forms.GroupBox
    Private lblAkcija As New System.Windows.Forms.Label

#Region " Windows Form Designer generated code "

    'This call is required by the Windows Form Designer.
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#End Region

End Class
