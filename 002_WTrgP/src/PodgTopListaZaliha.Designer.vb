Partial Class PodgTopListaZaliha
    Private WithEvents txtSifraOd As TugaSifra
    Private WithEvents txtSifraDo As TugaSifra
    Private WithEvents txtLok As OpstTextBox
    Private WithEvents txtNivo As TugaSifra
    Private WithEvents txtOrgEd As TugaSifra
    Private WithEvents txtArtDo As TugaSifra
    Private WithEvents txtPodg As TugaSifra
    Private WithEvents chKPod1 As OpstCheckBox
    Private WithEvents txtImeArtDel As OpstTextBox
    Private WithEvents txtSifZbiren As TugaSifra
    Private WithEvents chKPod2 As OpstCheckBox
    Private WithEvents chKPod3 As OpstCheckBox
    Private WithEvents chKPod4 As OpstCheckBox
    Private WithEvents chKPod5 As OpstCheckBox
    Private WithEvents chKPod6 As OpstCheckBox
    Private WithEvents txtGr As TugaSifra
    Private WithEvents chKPod7 As OpstCheckBox
    Private WithEvents lstPat As OpstChkListBox
    Private WithEvents lstGrupa As OpstChkListBox
    Private WithEvents txtTipKup As TugaSifra
    Private WithEvents txtPod6 As TugaSifra
    Private WithEvents txtBrNar As NumTextBox
    Private WithEvents txtPod7 As TugaSifra
    Private WithEvents txtIstTek As StrTextBox
    Private WithEvents MojTabOsnoven As OpstEdenTabPage
    Private WithEvents txtTZOrgEd As TugaSifra
    Private WithEvents MojTabTret As OpstEdenTabPage
    Private WithEvents txtTZGOrgEd As TugaSifra
    Private WithEvents txtDo As DatumTextBox
    Private WithEvents txtSifraDok As TugaSifra
    Private WithEvents txtPod2 As TugaSifra
    Private WithEvents txtBrDok As NumTextBox
    Private WithEvents txtPat As TugaSifra
    Private WithEvents MojTabPodelba As OpstEdenTabPage
    Private WithEvents txtOrgEdNar As TugaSifra
    Private WithEvents txtOd As DatumTextBox
    Private WithEvents txtBrandOd As TugaSifra
    Private WithEvents txtPod1 As TugaSifra
    Private WithEvents lstTipKup As OpstChkListBox
    Private WithEvents txtTipNar As TugaSifra
    Private WithEvents txtGOrgEd As TugaSifra
    Private WithEvents lstPodr As OpstListBox
    Private WithEvents txtSifraTip As TugaSifra
    Private WithEvents txtGrPat As TugaSifra
    Private WithEvents MojTabVtor As OpstEdenTabPage
    Private WithEvents lstObj As OpstSifComboBox
    Private WithEvents txtOrgEdDok As TugaSifra
    Private WithEvents txtPod5 As TugaSifra
    Private WithEvents MojTabPatnik As OpstEdenTabPage
    Private WithEvents txtArtOd As TugaSifra
    Private WithEvents MojTabPodArt As OpstEdenTabPage
    Private WithEvents MojTabGrPodg As OpstEdenTabPage
    Private WithEvents txtPod4 As TugaSifra
    Private WithEvents lstOrgEd As OpstChkListBox
    Private WithEvents txtKom As TugaSifra
    Private WithEvents txtDrugo7 As TugaSifra
    Private WithEvents txtDrugo1 As TugaSifra
    Private WithEvents txtDrugo2 As TugaSifra
    Private WithEvents txtDrugo3 As TugaSifra
    Private WithEvents txtDrugo6 As TugaSifra
    Private WithEvents txtDrugo4 As TugaSifra
    Private WithEvents txtPod3 As TugaSifra
    Private WithEvents txtDrugo5 As TugaSifra
    Private WithEvents lstPodg As OpstChkListBox
    'Labeli
    Private lblSifra_Obj As Label
    Private lblOrgEd As Label
    Private lblImeOrgEd As Label
    Private lblGOrgEd As Label
    Private lblGImeOrgEd As Label
    Private lblTZOrgEd As Label
    Private lblTZImeOrgEd As Label
    Private lblTZGOrgEd As Label
    Private lblTZGImeOrgEd As Label
    Private lblLstOE As Label
    Private lblGradovi As Label
    Private lstGradovi As OpstChkListBox
    Private lblPat As Label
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
    Private lblTipKup1 As Label
    Private lblArt As Label
    Private lblImeArt As Label
    Private lblArtDo As Label
    Private lblImeArtDo As Label
    Private lblImeArtDel As Label
    Private lblKom As Label
    Private lblImeKom As Label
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
    Private lblSifZbiren As Label
    Private lblImeSifZbiren As Label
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
    Private lblPod6 As Label
    Private lblImePod6 As Label
    Private lblPod7 As Label
    Private lblImePod7 As Label
    Private lblChPod1 As Label
    Private lblChPod2 As Label
    Private lblChPod3 As Label
    Private lblChPod4 As Label
    Private lblChPod5 As Label
    Private lblChPod6 As Label
    Private lblChPod7 As Label
    Private lblPatnik As Label
    Private lblImePat As Label
    Private lblGrPat As Label
    Private lblImeGrPat As Label
    Private lblImeDr1 As Label
    Private lblImeDr2 As Label
    Private lblImeDr3 As Label
    Private lblImeDr4 As Label
    Private lblImeDr5 As Label
    Private lblImeDr6 As Label
    Private lblImeDr7 As Label
    Private lblDr1 As Label
    Private lblDr2 As Label
    Private lblDr3 As Label
    Private lblDr4 As Label
    Private lblDr5 As Label
    Private lblDr6 As Label
    Private lblDr7 As Label
    Private lblReg As Label
    Private lstReg As OpstChkListBox
    Private lblIstTek As Label
    Private lblOpisIstTek As Label

    Private lblPoOrgEd As Label
    Private chPoOrgEd As OpstCheckBox
    Private lblNivo As Label
    Private lblImeNivo As Label
    Private lblGrupa As Label
    Private lblPodg1 As Label
    Private lblOrgEdDok As Label
    Private lblImeOrgEdDok As Label
    Private lblSifraDok As Label
    Private lblImeDok As Label
    Private lblBrDok As Label
    Private lblPodr As Label
    Private lblOrgEdNar As Label
    Private lblImeOrgEdNar As Label
    Private lblTipNar As Label
    Private lblImeTipNar As Label
    Private lblBrNar As Label

    'Radio Buttoni
    Private optSoDDV As OpstRadioButton
    Private optBezDDV As OpstRadioButton
    Private optBezRab As OpstRadioButton
    'Grupi
    Private grboxDokument As GroupBox
    Private grboxSelect As GroupBox
    Private grboxTekZal As GroupBox
    Private grboxDesno As GroupBox
    Private grboxLevo As GroupBox
    Private grboxRabat As GroupBox
    Private grboxNar As GroupBox
    Private grboxKoiCeni As GroupBox

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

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

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region
End Class
