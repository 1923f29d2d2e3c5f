Partial Class PodgKomBezProd
    Inherits PodgOpst
    Private GreskaProv As New ErrorProvider
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGradovi As New Label
    Private lstGradovi As New OpstChkListBox
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblch As New Label
    Private lblArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New Label
    Private lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblSifra As New Label
    Private lblImeSifra As New Label
    Private lblImeSifraOd As New Label
    Private WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeSifraOd, Nothing)
    Private WithEvents txtSifraDo As New TugaSifra("Komint", 6, lblImeSifra, Nothing)
    Private lblBrands As New Label
    Private lblImeBrand As New Label
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
    Private lblSifZbiren As New Label
    Private lblImeSifZbiren As New Label
    Private WithEvents txtSifZbiren As New TugaSifra("DrgPodel1", 4, lblImeSifZbiren, Nothing, True)
    Private lblPod1 As New Label
    Private lblImePod1 As New Label
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Private lblPod2 As New Label
    Private lblImePod2 As New Label
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Private lblPod3 As New Label
    Private lblImePod3 As New Label
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Private lblPod4 As New Label
    Private lblImePod4 As New Label
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Private lblPod5 As New Label
    Private lblImePod5 As New Label
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    Private lblImeDr1 As New Label
    Private lblImeDr2 As New Label
    Private lblImeDr3 As New Label
    Private lblImeDr4 As New Label
    Private lblImeDr5 As New Label
    Private lblDr1 As New Label
    Private lblDr2 As New Label
    Private lblDr3 As New Label
    Private lblDr4 As New Label
    Private lblDr5 As New Label
    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Private lblPatnik As New Label
    Private lblImePat As New Label
    Private WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
    Private lblReg As New Label
    Private lstReg As New OpstChkListBox
    Private lblAktKom As New Label
    Private lblDodAktKom As New Label
    Private WithEvents txtAktKom As New StrTextBox(1, "DN ", True, Nothing)
    Private grboxSelect As New System.Windows.Forms.GroupBox
    Private grboxPodKom As New System.Windows.Forms.GroupBox
    Private grboxPodArt As New System.Windows.Forms.GroupBox
    Private lblGrKup As New System.Windows.Forms.Label
    Private WithEvents btnGrKup As New System.Windows.Forms.Button
    Private WithEvents wPopUpKomint As New NasPanelPopUpGrKomObj(5, 100, Nothing, Nothing, True, "M")
    Private lblGrArt As New System.Windows.Forms.Label
    Private WithEvents btnGrArt As New System.Windows.Forms.Button
    Private WithEvents wPopUpArt As New NasPanelPopUpGrArt(5, 100, Nothing, Nothing, True)
    Private pnlGrArtKup As New System.Windows.Forms.Panel
    Private lblKomKajPat As New System.Windows.Forms.Label
    Private WithEvents chKomKajPat As New OpstCheckBox
    ' Required by the Visual Basic Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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
