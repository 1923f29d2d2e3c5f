Partial Public Class MaskFinRazl
    Inherits WTrgP.MaskOpst

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskFinRazl"

    End Sub

#End Region

    '-------- Site kontroli -----------
    Private GreskaProv As New ErrorProvider
    Private lblSifOE, lblImeOrg, lblBrDok, lblDatum_Dok As New Label
    Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv)
    Private WithEvents txtBrDok As New NumTextBox(True)
    Private WithEvents txtDatum_Dok As New WTrgP.DatumTextBox
    Private grboxOsn As New GroupBox
    Private txtImeArt As New OpstTextBox
    Private WithEvents txtSifArt As New WTrgP.TugaSifra("KatArt", 6, txtImeArt, Nothing)
    Private WithEvents txtEdMera As New WTrgP.OpstTextBox
    Private WithEvents txtVlez As New NumTextBox
    Private WithEvents txtIzlez As New NumTextBox
    Private WithEvents txtSifTar As New WTrgP.OpstTextBox
    Private WithEvents txtPOsn As New WTrgP.NumTextBox
    Private WithEvents txtPloviTekSost As New WTrgP.OpstTextBox
    Private WithEvents txtPloviTekCena As New WTrgP.OpstTextBox
    Private grboxDodStavki As New GroupBox
    Private lblSifTar, lblImeTar As New Label
    Private WithEvents txtDSifTar As New TugaSifra("Tarifi", 3, lblImeTar, Nothing)
    Private WithEvents lblDDvProc As New System.Windows.Forms.Label
    Private WithEvents lblDPOsn As New System.Windows.Forms.Label
    Private lblpTekSost, lblTekSost, _
                lblpTekCena, lblTekCena, lblpZbirVlez, lblZbirVlez, _
                lblpZbirIzlez, lblZbirIzlez As New Label
    Private WithEvents lstStavki As NasLstEd
    Private pnlStavki As New Panel
End Class
