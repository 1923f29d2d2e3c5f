Partial Class PodgSpecMatNal

    Private GreskaProv As New ErrorProvider()
    Private lblVlIz As New System.Windows.Forms.Label(), lblOpisVlIz As New System.Windows.Forms.Label()
    Private WithEvents txtVlIz As New StrTextBox(1, "VI", False, GreskaProv)
    Private lblTipKomint As New Label
    Private WithEvents lstTipKomint As New OpstListBox
    Private lblTipNal As New Label, lblImeTipNal As New Label
    Private WithEvents txtTipNal As New TugaSifra("TipNal", 6, lblImeTipNal, Nothing)
    Private lblDatNalOd As New Label, lblDatNalDo As New Label
    Private WithEvents txtDatNalOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatNalDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblBrNalOd As New Label, lblBrNalDo As New Label
    Private WithEvents txtBrNalOd As New OpstTextBox
    Private WithEvents txtBrNalDo As New OpstTextBox
    Private lblOrgEd As New Label, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblPrOrgEd As New Label, lblPrImeOrgEd As New Label
    Private WithEvents txtPrOrgEd As New TugaSifra("OrgEd", 6, lblPrImeOrgEd, Nothing)
    Private lblRabat As New Label, chRabat As New OpstCheckBox, lblPrikStavki As New Label, chPrikStavki As New OpstCheckBox
    Private lblPoOrgEd As New Label
    Private WithEvents chPoOrgEd As New OpstCheckBox
    Private lblch As New Label, grboxPodr As New GroupBox, grboxSelect As New GroupBox

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If

        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

End Class
