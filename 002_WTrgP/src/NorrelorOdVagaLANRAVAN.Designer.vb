Partial Class NorrelorOdVagaLANRAVAN

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private GreskaProv As New ErrorProvider
    Private lblSifArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblPoraka As New Label
    Private lblPak As New Label
    Private WithEvents txtPak As New NumTextBox
    Private lblTezina As New Label
    Private WithEvents txtTezina As New NumTextBox
    Private lblLot As New Label
    Private WithEvents txtLot As New OpstTextBox
    Private lblTara As New Label
    Private WithEvents txtTara As New NumTextBox
    Private WithEvents cmdVoRed As New System.Windows.Forms.Button
    Private WithEvents cmdVaga1 As New System.Windows.Forms.Button
    Private WithEvents cmdVaga2 As New System.Windows.Forms.Button
    Private lblKojaVaga As New Label
    Private lblProcKalo As New Label
    Private lblKolicKG As New Label
    Private WithEvents txtKolicKG As New NumTextBox
    Private lblSipkaKG As New Label
    Private WithEvents txtSipkaKG As New NumTextBox
    Private WithEvents txtBrSipkaKG As New NumTextBox
    Private lblSipkaKG2 As New Label
    Private WithEvents txtSipkaKG2 As New NumTextBox
    Private WithEvents txtBrSipkaKG2 As New NumTextBox
    Private lblCengKG As New Label
    Private WithEvents txtCengKG As New NumTextBox
    Private lblBrCengKG As New Label
    Private WithEvents txtBrCengKG As New NumTextBox
    Private WithEvents txtBrCengKG2 As New NumTextBox
    Private WithEvents lblTezinaOdVaga As New Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskOdVaga"

    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
