Partial Class MaskKatHier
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
        'MaskKatHier
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskKatHier"

    End Sub

    Private GreskaProv As New ErrorProvider()
    Private WithEvents txtIme As New StrTextBox(50, "", False, GreskaProv)
    Private WithEvents txtAltIme As New StrTextBox(50, "", True, GreskaProv)
    Private lblSifra As New Label()
    Private lblIme As New Label()
    Private lblAltIme As New Label()
    Private lblSifGru As New Label()
    Private WithEvents lstSifGru As New OpstTugaComboBox("KatHier", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private grboxOsn As New GroupBox()
    Private WithEvents txtSifra As Kluc
End Class
