Partial Public Class PodgSTTKomercReg
    Inherits PodgOpst

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

    Private WithEvents MojTabOsnoven As OpstEdenTabPage
    Private WithEvents MojTabTret As OpstEdenTabPage
    Private WithEvents MojTabPodelba As OpstEdenTabPage
    Private WithEvents MojTabVtor As OpstEdenTabPage

    Private WithEvents lstSifHier As OpstTugaComboBox

    Private WithEvents txtArtDo As TugaSifra
    Private WithEvents txtBrandOd As TugaSifra
    Private WithEvents txtLok As OpstTextBox
    Private WithEvents txtSifraDo As TugaSifra
    Private WithEvents txtTipKup As TugaSifra
    Private WithEvents txtSifMest As TugaSifra
    Private WithEvents txtSifraOd As TugaSifra
    Private WithEvents txtRabDenMes As NumTextBox
    Private WithEvents txtGOrgEd As TugaSifra
    Private WithEvents txtRabDenTek As NumTextBox
    Private WithEvents txtArtOd As TugaSifra
    Private WithEvents txtPat As TugaSifra
    Private WithEvents txtSifZbiren As TugaSifra
    Private WithEvents txtIstTek As StrTextBox
    Private WithEvents txtDo As DatumTextBox
    Private WithEvents txtOd As DatumTextBox
    Private WithEvents txtDrugo1 As TugaSifra
    Private WithEvents txtPodg As TugaSifra
    Private WithEvents txtDrugo2 As TugaSifra
    Private WithEvents txtGr As TugaSifra
    Private WithEvents txtDrugo3 As TugaSifra
    Private WithEvents txtPod2 As TugaSifra
    Private WithEvents txtDrugo4 As TugaSifra
    Private WithEvents txtDrugo5 As TugaSifra
    Private WithEvents txtPod3 As TugaSifra
    Private WithEvents txtOrgEd As TugaSifra
    Private WithEvents lstGrPat As OpstChkListBox
    Private WithEvents txtDob As TugaSifra
    Private WithEvents txtPod4 As TugaSifra
    Private WithEvents chPrikTezini As OpstCheckBox
    Private WithEvents txtNivo As TugaSifra
    Private WithEvents txtTipDok As TugaSifra
    Private WithEvents txtPod5 As TugaSifra
    Private WithEvents txtSifraTip As TugaSifra
    Private WithEvents txtPod1 As TugaSifra

    Private lblOrgEd As Label
    Private lblImeOrgEd As Label
    Private lblGOrgEd As Label
    Private lblGImeOrgEd As Label
    Private lblLstOE As Label
    Private lstOrgEd As OpstChkListBox
    Private lblGradovi As Label
    Private lstGradovi As OpstChkListBox
    Private lblTipDokProd As Label
    Private lstTipDokProd As OpstChkListBox
    Private lblOd As Label
    Private lblDo As Label
    Private chSite As OpstCheckBox
    Private lblch As Label
    Private lblTipKup As Label
    Private lblImeKup As Label
    Private lblSifraTip As Label
    Private lblImeSifraTip As Label
    Private lblArt As Label
    Private lblImeArt As Label
    Private lblArtDo As Label
    Private lblImeArtDo As Label
    Private lblGr As Label
    Private lblImeGr As Label
    Private lblPodg As Label
    Private lblImePodg As Label
    Private lblLok As Label
    Private lblSifra As Label
    Private lblImeSifra As Label
    Private lblImeSifraOd As Label
    Private lblBrands As Label
    Private lblImeBrand As Label
    Private lblPod1 As Label
    Private lblImePod1 As Label
    Private lblPod2 As Label
    Private lblImePod2 As Label
    Private lblPod3 As Label
    Private lblImePod3 As Label
    Private lblPod4 As Label
    Private lblImePod4 As Label
    Private lblPod5 As Label
    Private lblImePod5 As Label
    Private lblImeDr1 As Label
    Private lblImeDr2 As Label
    Private lblImeDr3 As Label
    Private lblImeDr4 As Label
    Private lblImeDr5 As Label
    Private lblDr1 As Label
    Private lblDr2 As Label
    Private lblDr3 As Label
    Private lblDr4 As Label
    Private lblDr5 As Label
    Private lblPatnik As Label
    Private lblImePat As Label
    Private lblIstTek As Label
    Private lblOpisIstTek As Label
    Private lblReg As Label
    Private lstReg As OpstChkListBox
    Private lblSifMst As Label
    Private lblImeMst As Label
    Private lblTipDok As Label
    Private lblImeTipDok As Label
    Private lblSifZbiren As Label
    Private lblImeSifZbiren As Label
    Private lblNivo As Label
    Private lblImeNivo As Label
    Private grboxSelect As GroupBox
    Private grboxNadz As GroupBox
    Private grboxPrikazi As GroupBox
    Private grboxPodKom As GroupBox
    Private grboxPodArt As GroupBox
    Private lblSifHier As Label
    Private lblRabDenMes As Label
    Private lblRabDenTek As Label
    Private lblPrikTezini As Label
    Private lblLstGrPat As Label
    Private lblDob As Label
    Private lblImeDob As Label

End Class
