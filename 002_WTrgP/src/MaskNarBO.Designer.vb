Partial Class MaskNarBO
    Inherits MaskOpst

#Region " Windows Form Designer generated code "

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

    Public WithEvents SlobTekst As New OpstTextMultBox("D")
    Public WithEvents SlobTekstUsl As New OpstTextMultBox("U")
    Private GreskaProv As New ErrorProvider
    Protected lblSifra_oe As New Label
    Protected lblSifra_nar As New Label
    Protected lblBroj_nar As New Label
    Private lblToc200 As New Label
    Protected lblSifra_kup As New Label
    Protected lblSifra_Obj As New Label
    Protected lblIdentif_br As New Label
    Private lblSmena As New Label
    Private lblPrvaVtora As New Label
    Private lblGarancija As New Label
    Protected lblDatum_dok As New Label
    Protected lblRok As New Label
    Protected lblDatum_dosp As New Label
    Protected lblUces As New Label
    Protected lblSifra_Pat As New Label
    Private lblKasa As New Label
    Protected lblNivo As New Label
    Private lblSoDanok As New Label
    Private lblMagSoDanok As New Label
    Private lblPlatenDDV As New Label
    Protected lblImeDok As New Label
    Protected lblImeOrg As New Label
    Protected lblImeKup As New Label
    Protected lblImePat As New Label
    Protected lblImeNivo As New Label
    Private lblKojaSmetka As New Label
    Friend WithEvents txtSifra_oe As New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv)
    Friend WithEvents txtSifra_nar As New TugaSifra("TipNarac", 3, lblImeDok, GreskaProv)
    Friend WithEvents txtBroj_nar As New NumTextBox
    Private WithEvents txtToc200 As New NumTextBox
    Protected WithEvents txtNivo As New TugaSifra("Nivo", 3, lblImeNivo, True, GreskaProv, True)
    Public WithEvents txtSifra_kup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv)
    Protected WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Friend WithEvents txtIdentif_br As New OpstTextBox
    Private WithEvents txtSmena As New StrTextBox(1, "21", False, GreskaProv)
    Private lbltxtGarancija As New Label
    Public WithEvents txtDatum_dok As New DatumTextBox
    Protected WithEvents txtRok As New NumTextBox
    Protected WithEvents txtDatum_dosp As New DatumTextBox
    Public WithEvents txtUces As New NumTextBox
    Public WithEvents txtKasa As New NumTextBox
    Public WithEvents txtSifra_Pat As New TugaSifra("Patnici", 4, lblImePat, GreskaProv)
    Private lblSaldo As New Label
    Private lbltxtSaldo As New Label
    Private lblKojaSmetkaOpis As New Label
    Public WithEvents txtKojaSmetka As New TugaSifra("BankSmetki", 1, lblKojaSmetkaOpis, True, GreskaProv, True)
    Public WithEvents chkSoDanok As New OpstCheckBox
    Public WithEvents chkMagSoDanok As New OpstCheckBox
    Public WithEvents chkPlatenDDV As New OpstCheckBox
    Private lblProcMarza As New Label
    Public WithEvents txtProcMarza As New NumTextBox
    Private grboxOsn As New GroupBox
    Private grboxEkst As New GroupBox
    Private WithEvents cmdScanpal As New Button
    Private WithEvents cmdOdProfra As New Button
    Private WithEvents cmdNedNar As New Button
    Private WithEvents cmdPredlOdOdjava As New Button
    Private WithEvents cmdPredlOdZal0 As New Button
    Private WithEvents MeniKomint As New ContextMenu
    Private lblOsnUslProd As New Label
    Private WithEvents lstOsnUslProd As New OpstComboBox(ComboBoxStyle.DropDownList, False, True)

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MasNar"

    End Sub

#End Region

End Class
