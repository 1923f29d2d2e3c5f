Partial Public Class MaskCenPodgr3Rab

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lbltxtImeGen As New OpstTextBox
    Private lblSifraPodg As New System.Windows.Forms.Label
    Private WithEvents txtSifraPodg As New TugaSifra("Podgrupi", 6, lbltxtImeGen, Nothing)
    Private lblSifraGr As New System.Windows.Forms.Label
    Private WithEvents txtSifraGr As New TugaSifra("Grupi", 3, lbltxtImeGen, Nothing)
    Private lblSifraKat As New System.Windows.Forms.Label
    Private lblSifraKup As New System.Windows.Forms.Label
    Private lblImeKup As New System.Windows.Forms.Label
    Private WithEvents txtSifraKup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv)
    Private WithEvents txtRabat As New NumTextBox(HorizontalAlignment.Right, "0+")
    Private WithEvents txtRabat2 As New NumTextBox(HorizontalAlignment.Right, "0+")
    Private WithEvents txtRabat3 As New NumTextBox(HorizontalAlignment.Right, "0+")
    Private WithEvents txtSifraKat As TugaSifra
    Private WithEvents lstStavki As NasLstEd

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskCenPodgr3Rab
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskCenPodgr3Rab"

    End Sub

End Class
