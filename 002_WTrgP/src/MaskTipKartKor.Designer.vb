Partial Class MaskTipKartKor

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

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private WithEvents txtIme As New StrTextBox(30, "", False, GreskaProv)
    Private lblSifra As New System.Windows.Forms.Label
    Private lblIme As New System.Windows.Forms.Label
    Private lblDaliKredit As New System.Windows.Forms.Label
    Private lblDodDaliKredit As New System.Windows.Forms.Label
    Private lblImeKartKor As New System.Windows.Forms.Label
    Private lblDodImeKartKor As New System.Windows.Forms.Label
    Private lblFix_Popust As New System.Windows.Forms.Label
    Private WithEvents txtSifra_CeniKartKor As New TugaSifra("NivoCeniKartKor", 4, lblDodImeKartKor, GreskaProv, True)
    Private WithEvents txtDaliKredit As StrTextBox = New StrTextBox(1, "DN", False, Nothing)
    Private WithEvents txtFix_Popust As NumTextBox = New NumTextBox(0)
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private lblPrefixKod As New System.Windows.Forms.Label
    Private lblPersDetal As New System.Windows.Forms.Label
    Private WithEvents txtPrefixKod As New StrTextBox(2, "", True, GreskaProv)
    Private WithEvents txtPersDetali As New StrTextBox(1, "DN", False, GreskaProv)
    Private WithEvents txtSifra As Kluc

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

End Class
