Partial Class MaskMagZapPrerab
    Inherits WTrgP.MaskOpst

    Public WithEvents SlobTekst As New OpstTextMultBox("D")
    Private GreskaProv As New ErrorProvider

#Region "Labels"
    Private lblSifOETros As New Label
    Private lblSifOEProiz As New Label
    Private lblImeOrgTros As New Label
    Private lblImeOrgProiz As New Label
    Private lblSifDok As New Label
    Private lblImeDok As New Label
    Private lblBrDok As New Label
    Private lblBrRabNal As New Label
    Private lblDatDok As New Label
    Private lblStorno As New Label
    Private lblOpis As New Label
    Private lblBrGotovi As New Label
    Private lblSifNal As New Label
    Private lblImeNal As New Label
#End Region

    Private WithEvents txtSifOETros As New TugaSifra("OrgEd", 3, lblImeOrgTros, GreskaProv)
    Private WithEvents txtSifOEProiz As New TugaSifra("OrgEd", 3, lblImeOrgProiz, GreskaProv)
    Private WithEvents txtSifNal As New TugaSifra("TipNal", 3, lblImeNal, GreskaProv)
    Private WithEvents txtBrRabNal As New NumTextBox(True)
    Private WithEvents txtDatDok As New DatumTextBox
    Private WithEvents txtOpis As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtBrGotovi As New NumTextBox
    Private lblDobav As New Label
    Private lblImeDobav As New Label
    Private WithEvents txtDobav As New TugaSifra("Komint", 6, lblImeDobav, Nothing)
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private WithEvents cmdPoSostav As New System.Windows.Forms.Button
    Private WithEvents cmdPredlDokPotr As New System.Windows.Forms.Button
    Private WithEvents cmdPresmCenaCini As New System.Windows.Forms.Button

#Region "Smetani kontroli"
    Private txtImeArt As New OpstTextBox
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    Private WithEvents txtPakuv As New NumTextBox("+0")
    Private WithEvents txtKolic As New NumTextBox
    Private WithEvents txtEdM As New OpstTextBox
    Private WithEvents txtPloviKontrSer As New OpstTextBox
    Private WithEvents txtFaktor As New NumTextBox
    Private WithEvents txtAltKolic As New NumTextBox
    Private grboxDodStavki As New System.Windows.Forms.GroupBox
    Private WithEvents lblVkKolicOp As New System.Windows.Forms.Label
    Private WithEvents lblVkKolic As New System.Windows.Forms.Label
    Private pnlStavki As New System.Windows.Forms.Panel

    Private txtImeArt2 As New OpstTextBox
    Private WithEvents txtSifArt2 As New TugaSifra("KatArt", 6, txtImeArt2, Nothing)
    Private WithEvents txtPakuv2 As New NumTextBox("+0")
    Private WithEvents txtKolic2 As New NumTextBox
    Private WithEvents txtEdM2 As New OpstTextBox
    Private WithEvents txtPloviKontrSer2 As New OpstTextBox
    Private WithEvents txtFaktor2 As New NumTextBox
    Private WithEvents txtAltKolic2 As New NumTextBox
    Private grboxDodStavki2 As New System.Windows.Forms.GroupBox
    Private WithEvents lblVkKolicOp2 As New System.Windows.Forms.Label
    Private WithEvents lblVkKolic2 As New System.Windows.Forms.Label
    Private pnlStavki2 As New System.Windows.Forms.Panel
#End Region

    Private WithEvents cmdOdVaga As New System.Windows.Forms.Button
    Private chAvtPecEtik As New OpstCheckBox
    Private lblAvtPecEtik As New System.Windows.Forms.Label

    Private WithEvents lstStavki As NasLstEd
    Private WithEvents lstStavki2 As NasLstEd

    'Form overrides dispose to clean up the component list.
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
        'MaskFinDok
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskFinDok"

    End Sub

End Class
