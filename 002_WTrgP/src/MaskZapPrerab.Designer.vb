Partial Class MaskZapPrerab
    Inherits WTrgP.MaskOpst

    Private WithEvents txtDSifTar2 As TugaSifra
    Private WithEvents txtPloviKontrSer2 As OpstTextBox
    Private WithEvents txtPloviKatSts As TugaSifra
    Private WithEvents txtDatDok As DatumTextBox
    Private WithEvents txtEdM As OpstTextBox
    Private WithEvents txtPloviSostDat As OpstTextBox
    Private WithEvents cmdOdVaga As System.Windows.Forms.Button
    Private WithEvents txtTokenKontr As OpstTextBox
    Private WithEvents cmdRasturnica As System.Windows.Forms.Button
    Private WithEvents txtPakuv As NumTextBox
    Private WithEvents txtPloviRokRed As OpstTextBox
    Private WithEvents txtPCena As NumTextBox
    Private WithEvents cmdPredlPoNar As System.Windows.Forms.Button
    Private WithEvents txtSifTar As OpstTextBox
    Private WithEvents txtPloviTekSost As OpstTextBox
    Private WithEvents txtPloviTekCena As OpstTextBox
    Private WithEvents txtPloviImeSts As OpstTextBox
    Private WithEvents txtPloviKontrSer As OpstTextBox
    Private WithEvents txtAltKolic As NumTextBox
    Private WithEvents cmdPresmCenaCini As System.Windows.Forms.Button
    Private WithEvents txtDobav As TugaSifra
    Private WithEvents txtPloviTekCena2 As OpstTextBox
    Private WithEvents txtDSifTar As TugaSifra
    Private WithEvents lblDDvProc As System.Windows.Forms.Label
    Private WithEvents cmdPoMapArt As System.Windows.Forms.Button
    Private WithEvents lblDPOsn As System.Windows.Forms.Label
    Private WithEvents txtPloviTekSost2 As OpstTextBox
    Private WithEvents cmdPredlDokPotr As System.Windows.Forms.Button
    Private WithEvents txtPOsn2 As NumTextBox
    Private WithEvents txtKolic As NumTextBox
    Private WithEvents txtSifTar2 As OpstTextBox
    Private WithEvents txtAltBrRN As OpstTextBox
    Private WithEvents txtPCena2 As NumTextBox
    Private WithEvents txtEdM2 As OpstTextBox
    Private WithEvents txtBrGotovi As NumTextBox
    Private WithEvents txtKolic2 As NumTextBox
    Private WithEvents frmOdVagaZV As NorrelorOdVagaZV
    Private WithEvents bTimer As System.Windows.Forms.Timer
    Private WithEvents txtPakuv2 As NumTextBox
    Private WithEvents txtSifArt2 As TugaSifra
    Private WithEvents txtSifNal As TugaSifra
    Private WithEvents cmdPoSostav As System.Windows.Forms.Button
    Private WithEvents txtPOsn As NumTextBox
    Private WithEvents txtCena2 As NumTextBox
    Private WithEvents chAvtPecEtik As OpstCheckBox
    Private WithEvents txtOpis As StrTextBox

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskZapPrerab
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskZapPrerab"

    End Sub

End Class
