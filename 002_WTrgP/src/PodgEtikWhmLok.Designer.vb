Partial Class PodgEtikWhmLok

#Region " Windows Form Designer generated code "

    Private GreskaProv As New ErrorProvider()

    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblID As New System.Windows.Forms.Label
    Private WithEvents txtID As New OpstTextBox
    Private lblLokX As New System.Windows.Forms.Label
    Private WithEvents txtLokX As New OpstTextBox
    Private lblLokY As New System.Windows.Forms.Label
    Private WithEvents txtLokY As New OpstTextBox
    Private lblLokZ As New System.Windows.Forms.Label
    Private WithEvents txtLokZ As New OpstTextBox
    Private lblLokW As New System.Windows.Forms.Label
    Private WithEvents txtLokW As New OpstTextBox
    Private lblBrEtik As New System.Windows.Forms.Label
    Private WithEvents txtBrEtik As New NumTextBox

    Private lblStampac As New System.Windows.Forms.Label
    Private grboxKojaEtiketa As New System.Windows.Forms.GroupBox

    Dim cboPrinteri As New System.Windows.Forms.ComboBox
    Dim lblIzborLokac As New Label
    Dim lstIzborLokac As New OpstChkListBox(True)

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PodgEtikWmhLok
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgEtikWmhLok"

    End Sub

#End Region

End Class
