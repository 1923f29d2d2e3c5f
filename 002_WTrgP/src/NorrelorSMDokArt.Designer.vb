Partial Class NorrelorSMDokArt
    Inherits NorrelorOpst

    Private lblInterenBroj As New Label, lblIdentif_br As New Label, lblDatum_dok As New Label
    Public lbltxtInterenBroj As New Label
    Private lbltxtCenSoDanok As New Label
    Public WithEvents txtIdentif_br As New OpstTextBox
    Public WithEvents txtDatum_dok As New DatumTextBox
    Private txtImeArt As New OpstTextBox
    Private WithEvents txtArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    Private WithEvents txtLAN As New OpstTextBox

    Private WithEvents txtEdMera As New OpstTextBox
    Private WithEvents txtCena As New NumTextBox("+0")
    Private WithEvents txtCenaSoDDV As New NumTextBox("+0")
    Private txtProcDDV As New OpstTextBox

    Private WithEvents txtUces As New NumTextBox("+0"), txtKolic As New NumTextBox, txtC As New NumTextBox, txtMagCena As New NumTextBox("+0")

    Private WithEvents txtnCena As New NumTextBox("+0"), txtnUces As New NumTextBox("+0"), txtnKolic As New NumTextBox, txtPOsn As New NumTextBox, txtPOsnPren As New NumTextBox

    Private WithEvents txtNovE As New OpstTextBox
    Private WithEvents txtPTar As New OpstTextBox
    Private WithEvents cmdNovArt As New Button, cmdPrebar As New Button, cmdPopustDok As New Button
    Private WithEvents lstStavki As NasLstEd

    Private lblImeOsn As New Label, lblImeVlDDV As New Label, lblImeVkupno As New Label, lblImeVkupnoSite As New Label
    Private lblOsn As New Label, lblVlDDV As New Label, lblVkupno As New Label, lblVkupnoSite As New Label
    Private lblZaliha As New Label, lblOpisZaliha As New Label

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
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(900, 365)
        Me.Name = "NorrelorSMDokArt"

    End Sub

End Class
