Partial Class MaskPodgrupi

    Private WithEvents txtMarzaMal As NumTextBox
    Private WithEvents txtIme As StrTextBox
    Private WithEvents txtMarzaGol As NumTextBox
    Private WithEvents lstSifPodgrWeb As OpstTugaComboBox
    Private WithEvents txtProcMinZal As NumTextBox
    Private WithEvents txtProcMaxZal As NumTextBox
    Private WithEvents txtGrpMarza As TugaSifra
    Private WithEvents txtIme2 As StrTextBox
    Private WithEvents txtTekGr As TugaSifra
    Private lblSifra As System.Windows.Forms.Label
    Private lblIme As System.Windows.Forms.Label
    Private lblIme2 As System.Windows.Forms.Label
    Private lblPeriodNar As Label
    Private lblPeriodSigurn As Label
    Private lblMarzaMal As Label
    Private lblMarzaGol As Label
    Private WithEvents txtPlanskaC As NumTextBox
    Private lblPlanskaC As Label
    Private WithEvents txtPeriodNar As NumTextBox
    Private WithEvents txtSifra As Kluc
    Private lblSifGru As Label
    Private WithEvents lstSifGru As OpstTugaComboBox
    Private WithEvents txtPeriodSigurn As NumTextBox
    Private lblSifPodgrWeb As Label
    Private lblGrpMarza As Label
    Private lblImeGrpMarza As Label
    Private lblProcMinZal As Label
    Private lblProcMaxZal As Label
    Private lblTekGr As Label
    Private lblImeTekGr As Label
    Private grboxOsn As GroupBox

#Region " Windows Form Designer generated code "
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub _
        InitializeComponent()
        '
        'MaskPodgrupi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskPodgrupi"

    End Sub

#End Region

End Class
