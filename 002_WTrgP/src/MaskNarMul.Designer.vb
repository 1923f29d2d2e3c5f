Partial Class MaskNarMul
    Inherits WTrgP.MaskOpst

    Private GreskaProv As New ErrorProvider

    Protected lblSifra_oe As New Label, lblSifra_nar As New Label, lblBroj_nar As New Label
    Dim lblPrevoz As New Label, lblOsiguruv As New Label, lblCarina As New Label, lblSpedicija As New Label, lblDrugiTros As New Label
    Protected lblSifra_kup As New Label
    Protected lblSifra_Obj As New Label
    Dim lblIdentif_br As New Label
    Protected lblDatum_dok As New Label
    Dim lblRok As New Label, lblDatum_dosp As New Label, lblUces As New Label, lblSifra_Pat As New Label, lblKasa As New Label, lblSoDanok As New Label, lblMagSoDanok As New Label, lblPlatenDDV As New Label, lblKurs As New Label
    Private WithEvents txtKurs As New NumTextBox

    Protected lblImeDok As New Label, lblImeOrg As New Label, lblImeKup As New Label
    Dim lblImePat As New Label

    Friend WithEvents txtSifra_oe As New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv)
    Friend WithEvents txtSifra_nar As New TugaSifra("TipNarac", 3, lblImeDok, GreskaProv)
    Friend WithEvents txtBroj_nar As New NumTextBox
    Private WithEvents txtPrevoz As New WTrgP.NumTextBox
    Private WithEvents txtOsiguruv As New WTrgP.NumTextBox
    Private WithEvents txtCarina As New WTrgP.NumTextBox
    Private WithEvents txtSpedicija As New NumTextBox
    Private WithEvents txtDrugiTros As New NumTextBox
    Public WithEvents txtSifra_kup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv)
    Protected WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Friend WithEvents txtIdentif_br As New OpstTextBox
    Public WithEvents txtDatum_dok As New DatumTextBox
    Private WithEvents txtRok As New NumTextBox
    Private WithEvents txtDatum_dosp As New WTrgP.DatumTextBox
    Public WithEvents txtUces As New NumTextBox
    Public WithEvents txtKasa As New NumTextBox
    Private WithEvents txtSifra_Pat As New TugaSifra("Patnici", 4, lblImePat, GreskaProv)
    Public WithEvents chkSoDanok As New OpstCheckBox
    Public WithEvents chkMagSoDanok As New OpstCheckBox
    Public WithEvents chkPlatenDDV As New WTrgP.OpstCheckBox

    Dim grboxOsn As New GroupBox, grboxEkst As New GroupBox, grboxTros As New GroupBox

    Private WithEvents cmdPrevz As New System.Windows.Forms.Button
    Private WithEvents MeniKomint As New System.Windows.Forms.ContextMenu

#Region " Windows Form Designer generated code "
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MasNarMul
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MasNarMul"

    End Sub
#End Region

End Class
