Partial Class MaskDnevAkt

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblSifra As New System.Windows.Forms.Label
    Private lblDatAkt As New System.Windows.Forms.Label
    Private lblOpisAkt As New System.Windows.Forms.Label
    Private lblTipAkt As New System.Windows.Forms.Label
    Private lblDatSAkt As New System.Windows.Forms.Label
    Private lblOpisSAkt As New System.Windows.Forms.Label
    Private lblTipSAkt As New System.Windows.Forms.Label
    Private lbldodTipAkt As New System.Windows.Forms.Label
    Private lblDodSTipAkt As New System.Windows.Forms.Label
    Private lblImeAkt As New System.Windows.Forms.Label
    Private lblSImeAkt As New System.Windows.Forms.Label
    Private grboxAkt As New System.Windows.Forms.GroupBox
    Private grboxSAkt As New System.Windows.Forms.GroupBox
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private WithEvents txtDatAkt As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatSAkt As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtOpisAkt As New WTrgP.OpstTextMultBox("D")
    Private WithEvents txtOpisSAkt As New WTrgP.OpstTextMultBox("D")
    Private WithEvents txtTipAkt As New WTrgP.OpstTextBox   '3891 Dodaj
    Private WithEvents txtTipSAkt As New WTrgP.OpstTextBox
    Private WithEvents txtSifTipAkt As New TugaSifra("TipAktivnosti", 5, lblImeAkt, True, GreskaProv)    '3891 dodedn txtTipAkt.Text
    Private WithEvents txtSifTipSAkt As New TugaSifra("TipAktivnosti", 5, lblSImeAkt, True, GreskaProv)
    Private lblKomint As New System.Windows.Forms.Label
    Private lblImeKomint As New System.Windows.Forms.Label
    Private WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKomint, GreskaProv)
    Private lblDog As New System.Windows.Forms.Label
    Private WithEvents chDog As New WTrgP.OpstCheckBox
    Private WithEvents txtSifra As Kluc

    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskDnevAkt
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

End Class
