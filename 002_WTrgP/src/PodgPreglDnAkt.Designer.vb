Partial Class PodgPreglDnAkt
    Inherits PodgOpst

#Region " Windows Form Designer generated code "

    Private GreskaProv As New System.Windows.Forms.ErrorProvider()
    Private WithEvents MojTabParalBaza As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private lblDatAkt As New Label
    Private lblOpisAkt As New Label
    Private lblTipAkt As New Label
    Private lblDatSAkt As New Label
    Private lblOpisSAkt As New Label
    Private lblTipSAkt As New Label
    Private lbldodTipAkt As New Label
    Private lblDodSTipAkt As New Label
    Private lblPom As New Label
    Private WithEvents txtDatAkt As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatAktDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatSAkt As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatSAktDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtTipAkt As New OpstTextBox
    Private WithEvents txtTipSAkt As New OpstTextBox

    Private lblKomint As New Label
    Private lblImeKomint As New Label
    Private WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKomint, GreskaProv)
    Private lblch As New Label
    Private lblch1 As New Label
    Private WithEvents chSite As New OpstCheckBox
    Private WithEvents chSite1 As New OpstCheckBox

    Private lblPrikOpis As New Label
    Private chPrikOpis As New OpstCheckBox

    Private lblPatnik As New Label
    Private lblImePat As New Label
    Private WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, CType(Nothing, System.Windows.Forms.ErrorProvider), True)
    Private lblBrDok As New Label
    Private WithEvents txtBrDokOd As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtBrDokDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents lblImeAkt As New Label
    Private WithEvents lblSImeAkt As New Label
    Private WithEvents txtSifTipAkt As New TugaSifra("TipAktivnosti", 5, lblImeAkt, True, GreskaProv)
    Private WithEvents txtSifTipSAkt As New TugaSifra("TipAktivnosti", 5, lblSImeAkt, True, GreskaProv)

    Private grboxAkt As New GroupBox
    Private grboxSAkt As New GroupBox
    Private grboxOsn As New GroupBox
    Private WithEvents chPrikZaedno2Bazi As New OpstCheckBox
    Private WithEvents chSelektSite As New OpstCheckBox
    Private lblFirParal As New Label
    Private WithEvents lstFirParal As New OpstChkListBox
    Private grboxBaza2 As New GroupBox

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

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

#End Region

End Class
