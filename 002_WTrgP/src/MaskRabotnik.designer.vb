Partial Class MaskRabotnik
    Inherits WTrgP.MaskOpst

    'Form overrides dispose to clean up the component list.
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

    Private GreskaProv As System.Windows.Forms.ErrorProvider
    Private lblSifra As System.Windows.Forms.Label
    Private lblIme As System.Windows.Forms.Label
    Private lblDodIme As System.Windows.Forms.Label
    Private grboxOsn As System.Windows.Forms.GroupBox
    Private lblTelefon As System.Windows.Forms.Label
    Private lblAdresa As System.Windows.Forms.Label
    Private lblTelefon_Mob As System.Windows.Forms.Label
    Private lblEmail_Adr As System.Windows.Forms.Label
    Private lblRabMesto As System.Windows.Forms.Label
    Private lblOrgEd As System.Windows.Forms.Label
    Private lblImeOrgEd As System.Windows.Forms.Label

    Private WithEvents txtTelefon_Mob As StrTextBox
    Private WithEvents txtOrgEd As WTrgP.OpstTextBox
    Private WithEvents txtemail_adr As StrTextBox
    Private WithEvents txtAdresa As StrTextBox
    Private WithEvents txtRabMesto As StrTextBox
    Private WithEvents txtTelefon As OpstTextBox
    Private WithEvents txtSifra As Kluc
    Private WithEvents txtIme As StrTextBox

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  Do not modify it
    ' using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'MaskRabotnik
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskRabotnik"

    End Sub

End Class
