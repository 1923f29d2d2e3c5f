Partial Public Class MaskABarPak

    Private GreskaProv As New ErrorProvider
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private lblSifra_Art As New System.Windows.Forms.Label
    Private lblImeArt As New System.Windows.Forms.Label
    Private lblOpis As New System.Windows.Forms.Label
    Private lblBarKod As New System.Windows.Forms.Label
    Private WithEvents txtSifra_Art As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv)
    Private lblKatPak As New OpstTextBox
    Private WithEvents txtKatPak As New TugaSifra("TipKatPakuv", 3, lblKatPak, Nothing)
    Private WithEvents txtCena As New NumTextBox
    Private WithEvents txtBarKOd As New OpstTextBox
    Private WithEvents txtOpis As New OpstTextBox
    Private WithEvents txtZaKolic As New NumTextBox(True)
    Private WithEvents txtNetoTez As New NumTextBox
    Private WithEvents txtBrutoTez As New NumTextBox
    Private WithEvents lstStavki As NasLstEd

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskABarPak
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskABarPak"

    End Sub

End Class
