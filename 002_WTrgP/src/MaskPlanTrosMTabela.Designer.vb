Imports WTrgP.TugaGrid

Partial Class MaskPlanTrosMTabela
    Inherits MaskOpst

    Private grboxOsnoven As New GroupBox
    Private grboxVtor As New GroupBox
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 4, lblImeOrgEd, Nothing)
    Private lblGodina As New Label
    Private WithEvents txtGodina As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblRbr As New Label
    Private WithEvents txtRbr As New NumTextBox("0+")
    Private lblVid As New Label
    Private lblVidOpis As New Label
    Private WithEvents txtVid As New StrTextBox(2, "1 2 3 4 5 6 7 8 9 1011 ", True, Nothing)
    Private lblNavodnuvanje As New Label
    Private lblNavOpis As New Label
    Private WithEvents txtNavodnuvanje As New StrTextBox(1, "123 ", True, Nothing)
    Private lblPredl As New Label
    Private WithEvents btnPredl As New System.Windows.Forms.Button
    Private txtImeSifra_TrosM As New OpstTextBox
    Private WithEvents txtSifra_TrosM As New TugaSifra("TrosokMesto", 3, txtImeSifra_TrosM, Nothing)
    Private txtImeSifra_Div As New OpstTextBox
    Private WithEvents txtSifra_Div As New TugaSifra("Divizii", 3, txtImeSifra_Div, Nothing)
    Private WithEvents txtKapacitet As New NumTextBox("0+")
    Private WithEvents txtPrinos As New NumTextBox("0+")
    Private WithEvents txtZabeleska As New OpstTextBox
    Private txtSifra_TrosM2 As New OpstTextBox
    Private txtImeSifra_TrosM2 As New OpstTextBox
    Private txtSifra_Div2 As New OpstTextBox
    Private txtImeSifra_Div2 As New OpstTextBox
    Private WithEvents txtRbrZetva As New NumTextBox("0+")
    Private WithEvents txtKapacitet2 As New NumTextBox("0+")
    Private WithEvents txtPrinos2 As New NumTextBox("0+")
    Private WithEvents txtZabeleska2 As New OpstTextBox
    Private WithEvents lstStavki As NasLstEd
    Private WithEvents lstStavki2 As NasLstEd

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskPlanTrosMTabela
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskPlanTrosMTabela"

    End Sub

End Class
