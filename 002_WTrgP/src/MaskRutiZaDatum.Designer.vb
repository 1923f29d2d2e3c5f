Partial Class MaskRutiZaDatum
    Inherits MaskOpst

    Private GreskaProv As New ErrorProvider
    Private lblSifra_Pat As New Label
    Private lblIme_Pat As New Label
    Private WithEvents txtSifra_Pat As New TugaSifra("Patnici", lblIme_Pat, GreskaProv, False)
    Private lblDatum As New Label
    Private WithEvents txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private txtImeKup As New OpstTextBox
    Private txtSifra_Kup As New TugaSifra("Komint", 6, txtImeKup, GreskaProv, False)
    Private txtImeObj As New OpstTextBox
    Private WithEvents txtSifra_Obj As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
    Private txtAdresa As New OpstTextBox
    Private txtRbr As New NumTextBox
    Private grboxOsn As New GroupBox
    Private grboxDrug As New GroupBox
    Private WithEvents cmdPrevzDrRutaZaDatum As New System.Windows.Forms.Button
    Private WithEvents cmdPrevzDrRutaPlan As New System.Windows.Forms.Button
    Private WithEvents lstRutiPlan As NasLstEd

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
        'MaskRutiPlan
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(700, 365)
        Me.Name = "MaskRutiPlan"

    End Sub

End Class
