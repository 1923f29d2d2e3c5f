Partial Class PodgIzvOsigKomint

#Region " Windows Form Designer generated code "

    ' Obvrrzuvac za grevkata.
    Private GreskaProv As New ErrorProvider

    'UserControl1 overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'Носечкото инстанцирање дефинирано со методот за инстанцинирање на Windows Form Designer.
    'Не го менувајте со уредникот "code".
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'UserControl1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgKartArt"

    End Sub

#End Region

    Dim lblOrgEd As New Label
    Dim lblImeOrgEd As New Label
    ' Izgradba na tugi kontroli.
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Dim lblSifKup As New Label
    Dim lblImeKup As New Label
    Private WithEvents txtSifKup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv)
    Dim lblOd As New Label
    Dim lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents optFaktPrijava As New OpstRadioButton
    Private WithEvents optRealProd As New OpstRadioButton
    Private WithEvents optFaktRaskn As New OpstRadioButton
    Dim lblStariDok As New Label
    Private WithEvents chStariDok As New OpstCheckBox
    Private grboxOpt As New GroupBox
End Class
