Partial Class MaskPotvNarac
    Inherits MaskOpst

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskFinRazl"

    End Sub

    Dim lblBroj_Nar As New Label
    Dim WithEvents txtBroj_Nar As New NumTextBox
    Dim lblDogovor As New Label
    Dim WithEvents txtDogovor As New OpstTextBox
    Dim lblRok As New Label
    Dim WithEvents txtRok As New NumTextBox
    Dim lblSifra_kup As New Label
    Dim lblImeKup As New Label
    Dim GreskaProv As New ErrorProvider
    Dim WithEvents txtSifra_kup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv)
    Dim lblDatum_dok As New Label
    Dim WithEvents txtDatum_dok As New DatumTextBox
    Dim lblVredn As New Label
    Dim WithEvents txtVredn As New NumTextBox
    Dim lblPlakOpis As New Label
    Dim WithEvents txtPlakOpis As New StrTextBox(4, "", True, GreskaProv)
    Dim lblStatNar As New Label
    Dim lblOpisStatNar As New Label
    Dim WithEvents txtStatNar As New StrTextBox(1, "RON", True, GreskaProv)
    Dim lblDat_Ocek_Dali As New Label
    Dim WithEvents chkDat_Ocek_Dali As New OpstCheckBox
    Dim lblDat_Ocek As New Label
    Dim WithEvents txtDat_Ocek As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblDat_Pristig_Dali As New Label
    Dim WithEvents chkDat_Pristig_Dali As New OpstCheckBox
    Dim lblDat_Pristig As New Label
    Dim WithEvents txtDat_Pristig As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblDat_Utov_Dali As New Label
    Dim WithEvents chkDat_Utov_Dali As New OpstCheckBox
    Dim lblDat_Utov As New Label
    Dim WithEvents txtDat_Utov As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim txtDat_Plak As New DatumTextBox
    Dim lblVet_Broj_Dali As New Label
    Dim WithEvents chkVet_Broj_Dali As New OpstCheckBox
    Dim lblVet_Broj As New Label
    Dim WithEvents txtVet_Broj As New OpstTextBox
    Dim lblDat_Vet_Vazn As New Label
    Dim WithEvents txtDat_Vet_Vazn As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblVozilo_Kont As New Label
    Dim WithEvents txtVozilo_Kont As New OpstTextBox
    Dim lblPaleti As New Label
    Dim WithEvents txtPaleti As New NumTextBox

    Dim grboxOsn As New GroupBox
    Dim WithEvents lblOsvezi As New LinkLabel
    Dim WithEvents lblOeNar As New Label

    Dim WithEvents pnlIzv As NasEditGrid

End Class
