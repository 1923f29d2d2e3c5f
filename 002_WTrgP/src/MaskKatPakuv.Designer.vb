Partial Class MaskKatPakuv
    Inherits MaskOpst

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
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
        'MaskKObj
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskKObj"

    End Sub

    Private lblSifra_Art As New Label()
    Private lblImeArt As New Label()
    Private lblSifra_KatPak As New Label()
    Private lblKatPak As New Label()
    Private lblImeKatPak As New Label()
    Private lblSifra_KatPak_Pomalo As New Label()
    Private lblImeKatPakPom As New Label()
    Private lblSifKup As New Label()
    Private lblImeKup As New Label()
    Private lblSodrzi_Kolic As New Label()
    Private lblNom_Pakuv As New Label()
    Private lblNom_Pakuv_Pomalo As New Label()
    Private GreskaProv As New ErrorProvider()
    Private WithEvents txtSifra_Art As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv)
    Private WithEvents txtSifra_KatPak As New TugaSifra("TipKatPakuv", 3, lblImeKatPak, GreskaProv)
    Private WithEvents txtSifra_KatPak_Pomalo As New TugaSifra("TipKatPakuv", 3, lblImeKatPakPom, GreskaProv)
    Private WithEvents txtSodrzi_Kolic As New NumTextBox("+0")
    Private WithEvents txtNom_Pakuv As New StrTextBox(50, "", True, GreskaProv)
    Private WithEvents txtNom_Pakuv_Pomalo As New StrTextBox(50, "", True, GreskaProv)
    Private grboxOsn As New GroupBox()
    Private grboxDrPod As New GroupBox()
    Private grboxKraj As New GroupBox()
    Private grboxPomalo As New GroupBox()
End Class
