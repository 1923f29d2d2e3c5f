Partial Class MaskStaProd
    Inherits WTrgP.MaskOpst

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private GreskaProv As New ErrorProvider
    Private lblBrojDok As New Label
    Private WithEvents txtBrojDok As New OpstTextBox
    Private lblIdentifBr As New Label
    Private WithEvents txtIdentifBr As New OpstTextBox
    Private lblSifra_Mest As New Label
    Private lblSifra_Kup As New Label
    Private lblImeMest As New Label
    Private lblImeKup As New Label
    Private lblSifra_Obj As New Label
    Private lblSifra_Ser As New Label
    Private lblImeSer As New Label
    Private lblDatumDok As New Label
    Private lblVlIzlPros As New Label
    Private lblDodVlIzlPros As New Label
    Private lblOpis As New Label
    Private lblIznos As New Label
    Private lblDodVlIzlProsVtor As New Label
    Private lblNovoMest As New Label
    Private WithEvents txtNovoMest As New OpstTextBox
    Private WithEvents txtSifra_Mest As New TugaSifra("ProdMest", 6, lblImeMest, GreskaProv)
    Private WithEvents txtSifra_Kup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv)
    Private WithEvents txtSifra_Ser As New TugaSifra("Komint", 6, lblImeSer, GreskaProv)
    Private WithEvents txtDatumDok As New DatumTextBox
    Private WithEvents txtOpis As New OpstTextBox
    Private WithEvents txtVlIzlPros As New StrTextBox(1, "NVISKODAPRZE", False, GreskaProv)
    Private WithEvents txtIznos As New NumTextBox
    Private lblSifra_Pat As New Label
    Private lblImePat As New Label
    Private lblSifra_PatZal As New Label
    Private lblImePatZal As New Label
    Private WithEvents txtSifra_Pat As New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
    Private WithEvents txtSifra_PatZal As New TugaSifra("Patnici", 4, lblImePatZal, Nothing, True)
    Protected WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private grboxOsn As New GroupBox
    Private grboxDrugo As New GroupBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'MaskFinDok
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskFinDok"

    End Sub

End Class
