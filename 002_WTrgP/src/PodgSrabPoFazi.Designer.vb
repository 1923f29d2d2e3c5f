Partial Class PodgSrabPoFazi
    Inherits PodgOpst

    'Required by the Windows Form Designer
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

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PodgRabNalog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgRabNalog"

    End Sub

    Dim GreskaProv As New ErrorProvider

    Dim lblOrgEd As New Label()
    Dim lblImeOrgEd As New Label()
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblOd As New System.Windows.Forms.Label()
    Private lblDo As New System.Windows.Forms.Label()
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox()
    Private lblch As New System.Windows.Forms.Label()
    Private lblSifSmena As New System.Windows.Forms.Label()
    Private lblImeSmena As New System.Windows.Forms.Label()
    Private lblBrRab As New System.Windows.Forms.Label()
    Private WithEvents txtSifSmena As New TugaSifra("Smeni", 3, lblImeSmena, Nothing)
    Private lblFaza As New System.Windows.Forms.Label()
    Private lblImeFaza As New System.Windows.Forms.Label()
    Private WithEvents txtFaza As New TugaSifra("Fazi", 3, lblImeFaza, Nothing)
    Private lblBrNal As New System.Windows.Forms.Label()
    Private WithEvents txtBrNal As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents optPoNal As New OpstRadioButton()
    Private WithEvents optPoBrig As New OpstRadioButton()
    Private grboxOpt As New System.Windows.Forms.GroupBox()

End Class
