Partial Class PodgAnalMatDok
    Inherits WTrgP.PodgOpst

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private WithEvents txtLok As WTrgP.OpstTextBox
    Private WithEvents MojTabPrv As WTrgP.OpstEdenTabPage

    Private WithEvents txtKomint As WTrgP.TugaSifra
    Private WithEvents txtIspratnica As WTrgP.OpstTextBox
    Private WithEvents chNemaDiv As WTrgP.OpstCheckBox
    Private WithEvents txtArtDo As WTrgP.TugaSifra
    Private WithEvents txtPod5 As WTrgP.TugaSifra
    Private WithEvents txtDivizija As WTrgP.TugaSifra
    Private WithEvents txtBrNalOd As WTrgP.OpstTextBox
    Private WithEvents txtArtOd As WTrgP.TugaSifra
    Private WithEvents txtPod4 As WTrgP.TugaSifra
    Private WithEvents lstPodr As WTrgP.OpstListBox
    Private WithEvents txtMasina As WTrgP.TugaSifra
    Private WithEvents txtPod3 As WTrgP.TugaSifra
    Private WithEvents txtPod2 As WTrgP.TugaSifra
    Private WithEvents lstObj As WTrgP.OpstSifComboBox
    Private WithEvents txtDrugo1 As WTrgP.TugaSifra
    Private WithEvents chTipKup As WTrgP.OpstCheckBox
    Private WithEvents txtDrugo2 As WTrgP.TugaSifra
    Private WithEvents txtDrugo3 As WTrgP.TugaSifra
    Private WithEvents txtDrugo4 As WTrgP.TugaSifra
    Private WithEvents txtDrugo5 As WTrgP.TugaSifra
    Private WithEvents optPoKomint As WTrgP.OpstRadioButton
    Private WithEvents txtDrugo6 As WTrgP.TugaSifra
    Private WithEvents optPoDen As WTrgP.OpstRadioButton
    Private WithEvents txtDrugo7 As WTrgP.TugaSifra
    Private WithEvents txtOperator As WTrgP.OpstTextBox
    Private WithEvents chArtikli As WTrgP.OpstCheckBox
    Private WithEvents optDetalno As WTrgP.OpstRadioButton
    Private WithEvents txtRegion As WTrgP.TugaSifra
    Private WithEvents txtDogBr As WTrgP.OpstTextBox
    Private WithEvents MojTabOsnoven As WTrgP.OpstEdenTabPage
    Private WithEvents txtPat As WTrgP.TugaSifra
    Private WithEvents txtIznosOd As WTrgP.NumTextBox
    Private WithEvents txtGr As WTrgP.TugaSifra
    Private WithEvents txtPodg As WTrgP.TugaSifra
    Private WithEvents txtPrOrgEd As WTrgP.TugaSifra
    Private WithEvents txtGOrgEd As WTrgP.TugaSifra
    Private WithEvents txtPrev As WTrgP.TugaSifra
    Private WithEvents txtBrend As WTrgP.TugaSifra
    Private WithEvents txtRabAkc As WTrgP.NumTextBox
    Private WithEvents txtSpremac As WTrgP.TugaSifra
    Private WithEvents MojTabIznos As WTrgP.OpstEdenTabPage
    Private WithEvents MojTabVtor As WTrgP.OpstEdenTabPage
    Private WithEvents txtTipNal As WTrgP.TugaSifra
    Private WithEvents MojTabRabat As WTrgP.OpstEdenTabPage
    Private WithEvents txtSpremil As WTrgP.OpstTextBox
    Private WithEvents MojTabKDrugo As WTrgP.OpstEdenTabPage
    Private WithEvents chKFNivo As WTrgP.OpstCheckBox
    Private WithEvents chNemaKomint As WTrgP.OpstCheckBox
    Private WithEvents txtPod1 As WTrgP.TugaSifra
    Private WithEvents lstTipKomint As WTrgP.OpstListBox
    Private WithEvents chNemaPatnik As WTrgP.OpstCheckBox
    Private WithEvents txtPod6 As WTrgP.TugaSifra
    Private WithEvents txtPod7 As WTrgP.TugaSifra
    Private WithEvents txtBrNalDo As WTrgP.OpstTextBox
    Private WithEvents txtIznosDo As WTrgP.NumTextBox
    Private WithEvents txtVlIz As WTrgP.StrTextBox
    Private WithEvents txtDatNalOd As WTrgP.DatumTextBox
    Private WithEvents txtDatNalDo As WTrgP.DatumTextBox
    Private WithEvents txtNivo As WTrgP.TugaSifra
    Private WithEvents lstTipDokProd As WTrgP.OpstChkListBox
    Private WithEvents txtSifMest As WTrgP.TugaSifra
    Private WithEvents txtDo As WTrgP.DatumTextBox
    Private WithEvents txtOd As WTrgP.DatumTextBox

    Private WithEvents txtKto As WTrgP.TugaSifra

    Private WithEvents MojTabIspor As WTrgP.OpstEdenTabPage
    Private WithEvents txtBrDokDo As WTrgP.OpstTextBox
    Private WithEvents txtBrDokOd As WTrgP.OpstTextBox
    Private WithEvents MojTabTipDok As WTrgP.OpstEdenTabPage
    Private WithEvents optZbirno As WTrgP.OpstRadioButton
    Private WithEvents txtOrgEd As WTrgP.TugaSifra
    Private WithEvents optPoMesec As WTrgP.OpstRadioButton
    Private WithEvents txtTipDok As WTrgP.TugaSifra
    Private WithEvents optPoDok As WTrgP.OpstRadioButton
    Private WithEvents optPoGrad As WTrgP.OpstRadioButton

    Private WithEvents txtRabAkcDo As WTrgP.NumTextBox
    Private WithEvents optPoArt As WTrgP.OpstRadioButton
    Private WithEvents chFinRazl As WTrgP.OpstCheckBox
    Private WithEvents optPoDokPoArt As WTrgP.OpstRadioButton
    Private WithEvents chPrikDivDok As WTrgP.OpstCheckBox
    Private WithEvents txtDatumIsporDo As WTrgP.DatumTextBox
    Private WithEvents chPrikPodg As WTrgP.OpstCheckBox
    Private WithEvents txtDatumIsporOd As WTrgP.DatumTextBox
    Private WithEvents chDokSoRabat As WTrgP.OpstCheckBox
    Private WithEvents chPrikTezA As WTrgP.OpstCheckBox
    Private WithEvents MojTabPodelba As WTrgP.OpstEdenTabPage
    Private WithEvents chBezOdbRabat As WTrgP.OpstCheckBox
    Private WithEvents lstTipDokNematerjalni As WTrgP.OpstChkListBox
    Private WithEvents optPoKomintArt As WTrgP.OpstRadioButton
    Private WithEvents optPoIspBr As WTrgP.OpstRadioButton
    Private WithEvents lstTipDokPrenosnica As WTrgP.OpstChkListBox
    Private WithEvents chPrikTez As WTrgP.OpstCheckBox
    Private WithEvents optGrpDok As WTrgP.OpstRadioButton
    Private WithEvents lstTipDokNab As WTrgP.OpstChkListBox
    Private WithEvents optGrpArt As WTrgP.OpstRadioButton
    Private WithEvents optGrpArtAkc As WTrgP.OpstRadioButton
    Private WithEvents optGrpKomint As WTrgP.OpstRadioButton
    Private WithEvents chAmbPoDok As WTrgP.OpstCheckBox
    Private WithEvents chRabPlak As WTrgP.OpstCheckBox
    Private WithEvents txtRabPlak As WTrgP.NumTextBox
    Private WithEvents txtRabPlakDo As WTrgP.NumTextBox
    Private WithEvents chRabKol As WTrgP.OpstCheckBox
    Private WithEvents txtRabKol As WTrgP.NumTextBox
    Private WithEvents txtRabKolDo As WTrgP.NumTextBox
    Private WithEvents chPrikPersDan As WTrgP.OpstCheckBox
    Private WithEvents optSiteI As WTrgP.OpstRadioButton
    Private WithEvents chRabAkc As WTrgP.OpstCheckBox
    Private WithEvents txtRabVk As WTrgP.NumTextBox
    Private WithEvents optNeIspor As WTrgP.OpstRadioButton
    Private WithEvents optIspor As WTrgP.OpstRadioButton
    Private WithEvents txtKom As WTrgP.TugaSifra

    Private lblOrgEd As System.Windows.Forms.Label
    Private lblImeOrgEd As System.Windows.Forms.Label
    Private lblGOrgEd As System.Windows.Forms.Label
    Private lblGImeOrgEd As System.Windows.Forms.Label
    Private lblOd As System.Windows.Forms.Label
    Private lblDo As System.Windows.Forms.Label
    Private chSite As WTrgP.OpstCheckBox
    Private chDatVnes As WTrgP.OpstCheckBox
    Private lblTipDok As System.Windows.Forms.Label
    Private lblImeTipDok As System.Windows.Forms.Label
    Private lblVlIz As System.Windows.Forms.Label
    Private lblOpisVlIz As System.Windows.Forms.Label
    Private lblTipNal As System.Windows.Forms.Label
    Private lblImeTipNal As System.Windows.Forms.Label
    Private lblBrNalOd As System.Windows.Forms.Label
    Private lblBrNalDo As System.Windows.Forms.Label
    Private lblDatNalOd As System.Windows.Forms.Label
    Private lblDatNalDo As System.Windows.Forms.Label
    Private chSite1 As WTrgP.OpstCheckBox
    Private lblBrDok As System.Windows.Forms.Label
    Private lblKomint As System.Windows.Forms.Label
    Private lblImeKomint As System.Windows.Forms.Label
    Private lblSifra_Obj As System.Windows.Forms.Label
    Private lblPrOrgEd As System.Windows.Forms.Label
    Private lblPrImeOrgEd As System.Windows.Forms.Label
    Private lblSpremac As System.Windows.Forms.Label
    Private lblOpisSpremac As System.Windows.Forms.Label
    Private lblChTipKup As System.Windows.Forms.Label
    Private lblTipKomint As System.Windows.Forms.Label
    Private lblch As System.Windows.Forms.Label
    Private lblch1 As System.Windows.Forms.Label
    Private chStavki As WTrgP.OpstCheckBox
    Private lblStavki As System.Windows.Forms.Label
    Private lblSoDanok As System.Windows.Forms.Label
    Private chSoDanok As WTrgP.OpstCheckBox
    Private lblChArt As System.Windows.Forms.Label
    Private lblUsl As System.Windows.Forms.Label
    Private chArt As WTrgP.OpstCheckBox
    Private chUsl As WTrgP.OpstCheckBox
    Private lblSamoFisc As System.Windows.Forms.Label
    Private chSamoFisc As WTrgP.OpstCheckBox
    Private lblSamoNeFisc As System.Windows.Forms.Label
    Private chSamoNeFisc As WTrgP.OpstCheckBox
    Private lblArtikli As System.Windows.Forms.Label
    Private lblPatnik As System.Windows.Forms.Label
    Private lblImePat As System.Windows.Forms.Label
    Private lblArt As System.Windows.Forms.Label
    Private lblImeArt As System.Windows.Forms.Label
    Private lblArtDo As System.Windows.Forms.Label
    Private lblImeArtDo As System.Windows.Forms.Label
    Private lblImeDr1 As System.Windows.Forms.Label
    Private lblImeDr2 As System.Windows.Forms.Label
    Private lblImeDr3 As System.Windows.Forms.Label
    Private lblImeDr4 As System.Windows.Forms.Label
    Private lblImeDr5 As System.Windows.Forms.Label
    Private lblImeDr6 As System.Windows.Forms.Label
    Private lblImeDr7 As System.Windows.Forms.Label
    Private lblDr1 As System.Windows.Forms.Label
    Private lblDr2 As System.Windows.Forms.Label
    Private lblDr3 As System.Windows.Forms.Label
    Private lblDr4 As System.Windows.Forms.Label
    Private lblDr5 As System.Windows.Forms.Label
    Private lblDr6 As System.Windows.Forms.Label
    Private lblDr7 As System.Windows.Forms.Label
    Private lblKom As System.Windows.Forms.Label
    Private lblImeKom As System.Windows.Forms.Label
    Private lblGr As System.Windows.Forms.Label
    Private lblImeGr As System.Windows.Forms.Label
    Private lblPodg As System.Windows.Forms.Label
    Private lblImePodg As System.Windows.Forms.Label
    Private lblNivo As System.Windows.Forms.Label
    Private lblImeNivo As System.Windows.Forms.Label
    Private lblSifMst As System.Windows.Forms.Label
    Private lblImeMst As System.Windows.Forms.Label
    Private lblIznos As System.Windows.Forms.Label
    Private lblSoDDV As System.Windows.Forms.Label
    Private optSoDDV As WTrgP.OpstRadioButton
    Private lblBezDDV As System.Windows.Forms.Label
    Private optPoDokCena As WTrgP.OpstRadioButton
    Private lblKFNivo As System.Windows.Forms.Label
    Private lblPrikPodg As System.Windows.Forms.Label
    Private lblDokSoRabat As System.Windows.Forms.Label
    Private lblBezOdbRabat As System.Windows.Forms.Label
    Private lblLok As System.Windows.Forms.Label
    Private grboxOpt As System.Windows.Forms.GroupBox
    Private lblNemaKomint As System.Windows.Forms.Label
    Private lblNemaPatnik As System.Windows.Forms.Label
    Private lblOperator As System.Windows.Forms.Label
    Private lblGradovi As System.Windows.Forms.Label
    Private lstGradovi As WTrgP.OpstChkListBox
    Private lblPodr As System.Windows.Forms.Label
    Private lblDivizija As System.Windows.Forms.Label
    Private lblImeDivizija As System.Windows.Forms.Label
    Private lblNemaDiv As System.Windows.Forms.Label
    Private lblPrikTez As System.Windows.Forms.Label
    Private lblSpremil As System.Windows.Forms.Label
    Private lblPrev As System.Windows.Forms.Label
    Private lblImePrev As System.Windows.Forms.Label
    Private grboxPodr As System.Windows.Forms.GroupBox
    Private grboxSelect As System.Windows.Forms.GroupBox
    Private grboxOpcii As System.Windows.Forms.GroupBox
    Private grboxPoArtikli As System.Windows.Forms.GroupBox
    Private grboxDesnoDrugo As System.Windows.Forms.GroupBox
    Private grboxPodArt As System.Windows.Forms.GroupBox
    Private grboxGrpBy As System.Windows.Forms.GroupBox
    Private lblRabPlak As System.Windows.Forms.Label
    Private lblRabPlakDo As System.Windows.Forms.Label
    Private lblRabKol As System.Windows.Forms.Label
    Private lblRabKolDo As System.Windows.Forms.Label
    Private lblRabAkc As System.Windows.Forms.Label
    Private lblRabAkcDo As System.Windows.Forms.Label
    Private lblRabVk As System.Windows.Forms.Label
    Private lblPrik As System.Windows.Forms.Label
    Private lblPrik1 As System.Windows.Forms.Label
    Private lblOpRabPlak As System.Windows.Forms.Label
    Private lblOpRabKol As System.Windows.Forms.Label
    Private lblOpRabAkc As System.Windows.Forms.Label
    Private lblOpRabVk As System.Windows.Forms.Label
    Private lblKto As System.Windows.Forms.Label
    Private lblImeKto As System.Windows.Forms.Label
    Private lblPod1 As System.Windows.Forms.Label
    Private lblImePod1 As System.Windows.Forms.Label
    Private lblPod2 As System.Windows.Forms.Label
    Private lblImePod2 As System.Windows.Forms.Label
    Private lblPod3 As System.Windows.Forms.Label
    Private lblImePod3 As System.Windows.Forms.Label
    Private lblPod4 As System.Windows.Forms.Label
    Private lblImePod4 As System.Windows.Forms.Label
    Private lblPod5 As System.Windows.Forms.Label
    Private lblImePod5 As System.Windows.Forms.Label
    Private lblPod6 As System.Windows.Forms.Label
    Private lblImePod6 As System.Windows.Forms.Label
    Private lblPod7 As System.Windows.Forms.Label
    Private lblImePod7 As System.Windows.Forms.Label
    Private lblBrend As System.Windows.Forms.Label
    Private lblImeBrend As System.Windows.Forms.Label
    Private lblAmbPoDok As System.Windows.Forms.Label
    Private lblDogBr As System.Windows.Forms.Label
    Private lblRegion As System.Windows.Forms.Label
    Private lblImeRegion As System.Windows.Forms.Label
    Private lblIspratnica As System.Windows.Forms.Label
    Private lblTipDokNab As System.Windows.Forms.Label
    Private lblTipDokProd As System.Windows.Forms.Label
    Private lblTipDokPrenosnica As System.Windows.Forms.Label
    Private lblTipDokNematerjalni As System.Windows.Forms.Label

    Private grboxIspor As System.Windows.Forms.GroupBox
    Private lblRazbij As System.Windows.Forms.Label
    Private chRazbij As WTrgP.OpstCheckBox
    Private lblPrikTezA As System.Windows.Forms.Label
    Private lblDatumIsporOd As System.Windows.Forms.Label
    Private lblDatumIsporDo As System.Windows.Forms.Label
    Private lblch2 As System.Windows.Forms.Label
    Private chSite2 As WTrgP.OpstCheckBox
    Private lblPrikDivDok As System.Windows.Forms.Label
    Private lblMasina As System.Windows.Forms.Label
    Private lblImeMasina As System.Windows.Forms.Label

#Region " Windows Form Designer generated code "

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

#End Region

End Class
