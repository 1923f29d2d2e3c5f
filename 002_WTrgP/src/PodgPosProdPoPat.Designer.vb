Partial Public Class PodgPosProdPoPat

    Private GreskaProv As New ErrorProvider

    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodArt As New OpstEdenTabPage("", TipoviEkrani.Podg)

    Private lblOrgEd As New Label, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGOrgEd As New Label, lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblLstOE As New Label
    Private WithEvents lstOrgEd As New OpstChkListBox
    Private lblGradovi As New Label, lstGradovi As New OpstChkListBox
    Private lblPat As New Label
    Private WithEvents lstPat As New OpstChkListBox
    Private lblOd As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblDo As New Label
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblTipKup As New Label, lblImeKup As New Label
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)
    Private lblSifraTip As New Label, lblImeSifraTip As New Label
    Private WithEvents txtSifraTip As New TugaSifra("TipKomint", 3, lblImeSifraTip, True, Nothing)
    Private lblArt As New Label, lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo As New Label, lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblKom As New Label, lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblGr As New Label, lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New Label, lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox
    Private lblSifra As New Label, lblImeSifra As New Label, lblImeSifraOd As New Label
    Private WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeSifraOd, Nothing)
    Private WithEvents txtSifraDo As New TugaSifra("Komint", 6, lblImeSifra, Nothing)
    Private lblBrands As New Label, lblImeBrand As New Label
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
    Private lblPod1 As New Label, lblImePod1 As New Label
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Private lblPod2 As New Label, lblImePod2 As New Label
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Private lblPod3 As New Label, lblImePod3 As New Label
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Private lblPod4 As New Label, lblImePod4 As New Label
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Private lblPod5 As New Label, lblImePod5 As New Label
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    Private lblPod6 As New Label, lblImePod6 As New Label
    Private WithEvents txtPod6 As New TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)
    Private lblPod7 As New Label, lblImePod7 As New Label
    Private WithEvents txtPod7 As New TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)

    Private lblPatnik As New Label, lblImePat As New Label
    Private WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, Nothing, True)

    Private lblImeDr1 As New Label, lblImeDr2 As New Label, lblImeDr3 As New Label, lblImeDr4 As New Label
    Private lblImeDr5 As New Label, lblImeDr6 As New Label, lblImeDr7 As New Label

    Private lblDr1 As New Label, lblDr2 As New Label, lblDr3 As New Label, lblDr4 As New Label
    Private lblDr5 As New Label, lblDr6 As New Label, lblDr7 As New Label

    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Private WithEvents txtDrugo6 As New TugaSifra("Drugo6", 4, lblImeDr6, GreskaProv, True)
    Private WithEvents txtDrugo7 As New TugaSifra("Drugo7", 4, lblImeDr7, GreskaProv, True)

    Private lblReg As New Label, lstReg As New OpstChkListBox

    Private grboxDokument As New System.Windows.Forms.GroupBox
    Private grboxSelect As New System.Windows.Forms.GroupBox
    Private grboxDesno As New System.Windows.Forms.GroupBox
    Private grboxLevo As New System.Windows.Forms.GroupBox
    Private grboxRabat As New System.Windows.Forms.GroupBox
    Private grboxNar As New System.Windows.Forms.GroupBox
    Private grboxKoiCeni As New System.Windows.Forms.GroupBox

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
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
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

#End Region

End Class
