Partial Class MaskCenGrOrg

#Region " Windows Form Designer generated code "

    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private GreskaProv As New ErrorProvider
    Private lblSifArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv)
    Private lblTekC As New Label
    Private lblTekCena As New Label
    Private lblNabCena As New Label
    Private lblPOsn As New Label
    Private WithEvents txtNabCena As New NumTextBox(HorizontalAlignment.Right, "0+")
    Private WithEvents txtNabCena1 As New NumTextBox(HorizontalAlignment.Right, "0+")
    Private lblSifGrpMarza As New Label
    Private lblImeGrpMarza As New Label
    Private WithEvents txtGrpMarza As New TugaSifra("GrpMarza", 3, lblImeGrpMarza, Nothing)
    Private WithEvents cmdPredl As New System.Windows.Forms.Button
    Private WithEvents cmdPredlPoPrethProc As New System.Windows.Forms.Button
    Private txtImeGrOrg As New OpstTextBox
    Private txtSifGrOrg As New TugaSifra("GrOrg", 6, txtImeGrOrg, Nothing)
    Private WithEvents txtCena As New NumTextBox(HorizontalAlignment.Right, "0+")
    Private WithEvents txtCenaR As New NumTextBox(HorizontalAlignment.Right, "0+")
    Private WithEvents txtDozv As New StrTextBox(1, "ND", True, GreskaProv)
    Private WithEvents txtMarza As New NumTextBox
    Private WithEvents txtZaliha As New NumTextBox
    Private WithEvents txtMarzaSt As New NumTextBox
    Private txtZaokr As New OpstTextBox
    Private txtDanCeni As New OpstTextBox
    Private lblOznakaGrOrg As New Label
    Private lblAkcProd As New Label
    Private WithEvents chAkcProd As New OpstCheckBox
    Private PrikaziArtVoPerCen As New OpstTextBox
    Private WithEvents lstCenGrOrg As NasLstEd

    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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
        'MaskCenGrOrg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskCenGrOrg"

    End Sub

#End Region

End Class
