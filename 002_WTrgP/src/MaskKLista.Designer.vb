Partial Public Class MaskKLista

    ' izgled 
    Private GreskaProv As New ErrorProvider
    Private lblBrDok As New Label
    Private lblSifKom As New Label
    Private lblImeKom As New Label
    Private lblOpis As New Label
    Private lblDatKli As New Label
    Private WithEvents txtSifKom As New TugaSifra("Komint", 6, lblImeKom, GreskaProv)
    Private WithEvents txtBrDok As New NumTextBox(True)
    Private WithEvents txtOpis As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtDatKli As New DatumTextBox
    Private lblExtBrDok As New Label
    Private lblDatDok As New Label
    Private lblRok As New Label
    Private lblIznos As New Label
    Private lblDatDosp As New Label
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private WithEvents txtExtBrDok As New StrTextBox(25, "", True, GreskaProv)
    Private WithEvents txtRok As New NumTextBox(True)
    Private WithEvents txtDatDok As New OpstTextDatum(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatDosp As New OpstTextDatum(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatUpl As New OpstTextDatum(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtIznos As New NumTextBox
    Private WithEvents txtEkster As New OpstTextBox
    Private WithEvents txtAnID1 As New OpstTextBox
    Private WithEvents txtAnID2 As New OpstTextBox
    Private lblZbirStavki As New Label
    Private lblVkIzn As New Label
    Private lblZgol As New System.Windows.Forms.Label
    Private WithEvents txtZgol As New NumTextBox
    Private WithEvents lstStavki As NasLstEd

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        'MaskKLista
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskKLista"

    End Sub

End Class
