Partial Class MaskZapPrerab
    Inherits WTrgP.MaskOpst

    Private WithEvents txtDSifTar2 As TugaSifra
    Private WithEvents txtPloviKontrSer2 As New OpstTextBox
    Private WithEvents txtPloviKatSts As TugaSifra
    Private WithEvents txtDatDok As New DatumTextBox
    Private WithEvents txtEdM As New OpstTextBox
    Private WithEvents txtPloviSostDat As New OpstTextBox
    Private WithEvents cmdOdVaga As New System.Windows.Forms.Button
    Private WithEvents txtTokenKontr As New OpstTextBox
    Private WithEvents cmdRasturnica As New System.Windows.Forms.Button
    Private WithEvents txtPakuv As New NumTextBox
    Private WithEvents txtPloviRokRed As New OpstTextBox
    Private WithEvents txtPCena As New NumTextBox
    Private WithEvents cmdPredlPoNar As New System.Windows.Forms.Button
    Private WithEvents txtSifTar As New OpstTextBox
    Private WithEvents txtPloviTekSost As New OpstTextBox
    Private WithEvents txtPloviTekCena As New OpstTextBox
    Private WithEvents txtPloviImeSts As New OpstTextBox
    Private WithEvents txtPloviKontrSer As New OpstTextBox
    Private WithEvents txtAltKolic As New NumTextBox
    Private WithEvents cmdPresmCenaCini As New System.Windows.Forms.Button
    Private WithEvents txtDobav As TugaSifra
    Private WithEvents txtPloviTekCena2 As New OpstTextBox
    Private WithEvents txtDSifTar As TugaSifra
    Private WithEvents lblDDvProc As New System.Windows.Forms.Label
    Private WithEvents cmdPoMapArt As New System.Windows.Forms.Button
    Private WithEvents lblDPOsn As New System.Windows.Forms.Label
    Private WithEvents txtPloviTekSost2 As New OpstTextBox
    Private WithEvents cmdPredlDokPotr As New System.Windows.Forms.Button
    Private WithEvents txtPOsn2 As New NumTextBox
    Private WithEvents txtKolic As New NumTextBox
    Private WithEvents txtSifTar2 As New OpstTextBox
    Private WithEvents txtAltBrRN As New OpstTextBox
    Private WithEvents txtPCena2 As New NumTextBox
    Private WithEvents txtEdM2 As New OpstTextBox
    Private WithEvents txtBrGotovi As New NumTextBox
    Private WithEvents txtKolic2 As New NumTextBox
    Private WithEvents frmOdVagaZV As NorrelorOdVagaZV
    Private WithEvents bTimer As System.Windows.Forms.Timer
    Private WithEvents txtPakuv2 As New NumTextBox
    Private WithEvents txtSifArt2 As TugaSifra
    Private WithEvents txtSifNal As TugaSifra
    Private WithEvents cmdPoSostav As New System.Windows.Forms.Button
    Private WithEvents txtPOsn As New NumTextBox
    Private WithEvents txtCena2 As New NumTextBox
    Private WithEvents chAvtPecEtik As New OpstCheckBox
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
        Me.txtSifOETros = New TugaSifra("OrgEd", 3, lblImeOrgTros, GreskaProv)
        Me.txtSifOEProiz = New TugaSifra("OrgEd", 3, lblImeOrgProiz, GreskaProv)
        Me.txtDobav = New TugaSifra("Komint", 6, lblImeDobav, Nothing)
        Me.txtSifSmena = New TugaSifra("Smeni", 3, lblImeSmena, Nothing)
        Me.txtSifNal = New TugaSifra("TipNal", 3, lblImeNal, GreskaProv)
        Me.txtSifra_PFaza = New TugaSifra("ProizFazi", 6, lblImePFazi, GreskaProv, True)
        Me.txtSifArt = New TugaSifra("KatArt", 6, txtImeArt, Nothing)
        Me.txtSifArt2 = New TugaSifra("KatArt", 6, txtImeArt2, Nothing)
        Me.txtPloviKatSts = New TugaSifra("KatStatus", 2, txtPloviImeSts, Nothing)
        Me.txtPloviKatSts2 = New TugaSifra("KatStatus", 2, txtPloviImeSts2, Nothing)
        Me.txtDSifTar = New TugaSifra("Tarifi", 3, lblImeTar, Nothing)
        Me.txtDSifTar2 = New TugaSifra("Tarifi", 3, lblImeTar2, Nothing)
        Me.txtPoluprProiz = New StrTextBox(1, "DN", False, GreskaProv)
        Me.txtPoluprTros = New StrTextBox(1, "DN", False, GreskaProv)
        Me.txtOpis = New StrTextBox(40, "", True, GreskaProv)
        '
        'MaskZapPrerab
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskZapPrerab"

    End Sub

End Class
