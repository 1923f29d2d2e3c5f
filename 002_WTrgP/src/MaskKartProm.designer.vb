Partial Class MaskKartProm
    Inherits MaskOpst

    Private GreskaProv As New ErrorProvider
    Private grboxOsn As New GroupBox
    Private lblSifOe As New Label
    Private lblImeOe As New Label
    Private lblBrojSka As New Label
    Private lblDatSka As New Label
    Private lblSifKor As New Label
    Private lblImeKor As New Label
    Private lblSifNac As New Label
    Private lblIznos As New Label
    Private WithEvents txtSifraOe As New TugaSifra("OrgEd", 3, lblImeOe, GreskaProv)
    Private WithEvents txtSifraKor As New TugaSifra("KartKor", TekParam.KartKor_Dolz_Sifra, lblImeKor, GreskaProv)
    Private WithEvents txtSifraNac As New OpstTextBox
    Private WithEvents txtBrojSka As New NumTextBox(True)
    Private WithEvents txtDatumSka As New DatumTextBox
    Private WithEvents txtIznos As New NumTextBox
    Private lblKomint As New Label
    Private lblImeKomint As New Label
    Private WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKomint, GreskaProv)
    Private lblFiltKomint As New Label
    Private lblFiltImeKomint As New Label
    Private WithEvents txtFiltKomint As New TugaSifra("Komint", 6, lblFiltImeKomint, Nothing)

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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'MaskKartProm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskKartProm"

    End Sub

End Class
