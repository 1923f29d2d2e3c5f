Partial Class MaskAltSifArt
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
        Me.Name = "MaskArt"

    End Sub

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, GreskaProv)
    Private grboxOsn As New GroupBox
    Private txtImeArt As New OpstTextBox
    Private WithEvents txtArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    Private txtAltSif As New OpstTextBox
    Private txtPrikazi As New StrTextBox(1, "ND", False, GreskaProv)
    Private WithEvents lstStavki As NasLstEd
End Class
