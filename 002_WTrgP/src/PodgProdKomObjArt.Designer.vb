Partial Public Class PodgProdKomObjArt
    Inherits PodgOpst

#Region "Connection"
    Private WithEvents txtOrgEd As TugaSifra
    Private WithEvents txtPat As TugaSifra
    Private WithEvents txtPodg As TugaSifra
    Private WithEvents txtGr As TugaSifra
    Private WithEvents txtDo As DatumTextBox
    Private WithEvents txtTipKup As TugaSifra
    Private WithEvents txtOd As DatumTextBox
    Private WithEvents txtPod1 As TugaSifra
    Private WithEvents MojTabPrv As OpstEdenTabPage
    Private WithEvents txtSifraDo As TugaSifra
    Private WithEvents txtSifraOd As TugaSifra
    Private WithEvents txtGOrgEd As TugaSifra
    Private WithEvents txtIstTek As StrTextBox
    Private WithEvents MojTabPodelbaArt As OpstEdenTabPage
    Private WithEvents txtBrandOd As TugaSifra
    Private WithEvents MojTabVtor As OpstEdenTabPage
    Private WithEvents lstPodr As OpstListBox
    Private WithEvents txtLok As OpstTextBox
    Private WithEvents MojTabPatnik As OpstEdenTabPage
    Private WithEvents MojTabBrand As OpstEdenTabPage
    Private WithEvents MojTabPodelba As OpstEdenTabPage
    Private WithEvents txtDrugo7 As TugaSifra
    Private WithEvents txtPod2 As TugaSifra
    Private WithEvents txtDrugo6 As TugaSifra
    Private WithEvents txtKom As TugaSifra
    Private WithEvents txtDrugo5 As TugaSifra
    Private WithEvents txtPod3 As TugaSifra
    Private WithEvents txtPod4 As TugaSifra
    Private WithEvents txtDrugo4 As TugaSifra
    Private WithEvents txtPod7 As TugaSifra
    Private WithEvents txtPod5 As TugaSifra
    Private WithEvents txtDrugo3 As TugaSifra
    Private WithEvents txtPod6 As TugaSifra
    Private WithEvents txtArtOd As TugaSifra
    Private WithEvents txtDrugo2 As TugaSifra
    Private WithEvents MojTabOsnoven As OpstEdenTabPage
    Private WithEvents MojTabTret As OpstEdenTabPage
    Private WithEvents txtSifraTip As TugaSifra
    Private WithEvents txtDrugo1 As TugaSifra
    Private WithEvents lstOrgEd As OpstChkListBox
    Private WithEvents txtArtDo As TugaSifra
#End Region

    Private lblOrgEd, lblImeOrgEd As Label
    Private lblGOrgEd, lblGImeOrgEd As Label
    Private lblLstOE As Label
    Private lblGradovi As Label, lstGradovi As OpstChkListBox
    Private lblIstTek, lblOpisIstTek As Label
    Private lblTipDokProd As Label, lstTipDokProd As OpstChkListBox
    Private lblOd, lblDo As Label
    Private chSite As OpstCheckBox, lblch As Label
    Private chDatVnes As OpstCheckBox
    Private lblTipKup, lblImeKup As Label
    Private lblSifraTip, lblImeSifraTip As Label
    Private lblPodr As Label
    Private lblArt, lblImeArt, lblArtDo, lblImeArtDo As Label
    Private lblKom, lblImeKom As Label
    Private lblGr, lblImeGr As Label
    Private lblPodg, lblImePodg As Label
    Private lblLok As Label
    Private lblSifra, lblImeSifra, lblImeSifraOd As Label
    Private lblBrands, lblImeBrand, lblPod1, lblImePod1, lblPod2, lblImePod2 As Label
    Private lblPod3, lblImePod3, lblPod4, lblImePod4, lblPod5, lblImePod5, lblPod6 As Label
    Private lblImePod6, lblPod7, lblImePod7, lblImeDr1, lblImeDr2, lblImeDr3 As Label
    Private lblImeDr4, lblImeDr5, lblImeDr6, lblImeDr7, lblDr1, lblDr2, lblDr3 As Label
    Private lblDr4, lblDr5, lblDr6, lblDr7 As Label
    Private lblPatnik, lblImePat As Label
    Private lblReg As Label, lstReg As OpstChkListBox

#Region " Windows Form Designer generated code "

    Private grboxSelect As System.Windows.Forms.GroupBox
    Private grboxKupObj As System.Windows.Forms.GroupBox
    Private grboxKoiCeni As System.Windows.Forms.GroupBox
    Private grboxDesno As System.Windows.Forms.GroupBox
    Private grboxLevo As System.Windows.Forms.GroupBox
    Private grboxPodKom As System.Windows.Forms.GroupBox
    Private grboxPodArt As System.Windows.Forms.GroupBox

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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

#End Region

End Class
