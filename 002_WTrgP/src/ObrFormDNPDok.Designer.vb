Partial Public Class ObrFormDNPDok
    Inherits WTrgP.ObrOpst

    Private GreskaProv As ErrorProvider = New ErrorProvider
    Private grboxOsn As GroupBox = New GroupBox
    Private lblDatOd As Label = New Label
    Private WithEvents txtDatOd As DatumTextBox = New DatumTextBox
    Private lblDatDo As Label = New Label
    Private WithEvents txtDatDo As DatumTextBox = New DatumTextBox
    Private lblOrgEd As Label = New Label
    Private lblImeOrgEd As Label = New Label
    Private WithEvents txtOrgEd As TugaSifra = New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)
    Private lblTipDokList As Label = New Label
    Private txtTipDokList As OpstTextBox = New OpstTextBox
    Private lblMaxIznos As Label = New Label
    Private txtMaxIznos As NumTextBox = New NumTextBox
    Private lblNaslovSumaDok As Label = New Label
    Private lblNaslovSumaNab As Label = New Label
    Private lblNaslovSumaNabMarza As Label = New Label
    Private lblSumaDok As Label = New Label
    Private lbltxtSumaDok As Label = New Label
    Private lbltxtSumaNab As Label = New Label
    Private lbltxtSumaNabMarza As Label = New Label
    Private WithEvents cmdPrikazi As System.Windows.Forms.Button = New System.Windows.Forms.Button
    Private WithEvents cmdSite As System.Windows.Forms.Button = New System.Windows.Forms.Button
    Private WithEvents pnlIzv As NasEditGrid

    'Form overrides dispose to clean up the component list.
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
        components = New System.ComponentModel.Container
    End Sub

End Class
