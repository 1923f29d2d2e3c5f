Imports WTrgP
Namespace Global.WTrgP
Partial Class PodgZVProd

#Region " Windows Form Designer generated code "

    Private GreskaProv As New ErrorProvider

    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)

    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

    Private lblOd, lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private lblArtOd, lblImeArtOd As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArtOd, Nothing)
    Private lblArtDo, lblImeArtdo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtdo, Nothing)
    Private lblDob, lblImeDob As New Label
    Private WithEvents txtDob As New TugaSifra("Komint", 6, lblImeDob, Nothing)
    Private lblGr, lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New Label
    Private WithEvents lstPodg As New OpstChkListBox
    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox
    Private grboxSelect, grboxKoiArt As New GroupBox
    Private lblImeTar, lblTar As New Label
    Private WithEvents txtTar As New TugaSifra("Tarifi", 3, lblImeTar, Nothing, True)

    Private lblBrands, lblImeBrand As New Label
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
    Private lblSifZbiren, lblImeSifZbiren As New Label
    Private WithEvents txtSifZbiren As New TugaSifra("DrgPodel1", 4, lblImeSifZbiren, Nothing, True)
    Private lblImeDr1, lblImeDr2, lblImeDr3, lblImeDr4, lblImeDr5 As New Label
    Private lblDr1, lblDr2, lblDr3, lblDr4, lblDr5 As New Label
    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Private lblChLok As New Label
    Private WithEvents chLok As New OpstCheckBox
    Private lblPrikIskl As New Label
    Private WithEvents chPrikIskl As New OpstCheckBox
    Private lblTipDokEkst As New Label
    Private lstTipDokEkst As New OpstChkListBox
    Private lblTipDokInt As New Label
    Private lstTipDokInt As New OpstChkListBox
    Private WithEvents optKolic As New OpstRadioButton
    Private WithEvents optTez As New OpstRadioButton
    Private WithEvents optVredn As New OpstRadioButton
    Private chDanok As New OpstCheckBox
    Private WithEvents optPodg As New OpstRadioButton
    Private WithEvents optArt As New OpstRadioButton
    Private grboxPrik As New GroupBox
    Private lblDanok, lblGodMes As New Label
    Private WithEvents txtGodMes As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    'Required by the Windows Form Designer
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
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

#End Region

End Class
End Namespace
