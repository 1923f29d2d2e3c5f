Partial Class MaskAmbal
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
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private WithEvents txtIme As New WTrgP.StrTextBox(30, "", False, GreskaProv)
    Private lblSifra As New Label
    Private lblIme As New Label
    Private grboxOsn As New GroupBox
    Private lblSodrziArt As New Label
    Private WithEvents txtSodrziArt As New WTrgP.NumTextBox
    Private lblSifra_GAmb As New System.Windows.Forms.Label
    Private lblImeGAmb As New System.Windows.Forms.Label
    Private WithEvents txtSifra_GAmb As New WTrgP.TugaSifra("KatAmb", 6, lblImeGAmb, GreskaProv)
    Private lblVoGAmb As New Label
    Private WithEvents txtVoGAmb As New WTrgP.NumTextBox
    Private lblPovratna As New Label
    Private lblDodPovratna As New System.Windows.Forms.Label
    Private WithEvents txtPovratna As New WTrgP.StrTextBox(1, "ND", False, GreskaProv)
    Private lblPlastika As New Label
    Private lblDodPlastika As New Label
    Private WithEvents txtPlastika As New WTrgP.StrTextBox(1, "ND", False, GreskaProv)
    Private lblPlastTez As New System.Windows.Forms.Label
    Private WithEvents txtPlastTez As New WTrgP.NumTextBox
    Private WithEvents txtSifra As WTrgP.Kluc
End Class
