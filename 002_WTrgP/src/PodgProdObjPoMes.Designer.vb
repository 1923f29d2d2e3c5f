Partial Class PodgProdObjPoMes
    Inherits WTrgP.PodgOpst

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private WithEvents MojTabOsnoven As New WTrgP.OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As New WTrgP.OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabParalBaza As New WTrgP.OpstEdenTabPage("", TipoviEkrani.Podg)

    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing, True)
    Private lblGOrgEd As New System.Windows.Forms.Label
    Private lblGImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing, True)
    Private lblTipKup As New System.Windows.Forms.Label
    Private lblImeKup As New System.Windows.Forms.Label
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)
    Private lblLstOE As New System.Windows.Forms.Label
    Private lstOrgEd As New OpstChkListBox
    Private lblGradovi As New System.Windows.Forms.Label
    Private lstGradovi As New OpstChkListBox
    Private lblOd As New System.Windows.Forms.Label
    Private lblDo As New System.Windows.Forms.Label
    Private WithEvents txtOd As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblch As New System.Windows.Forms.Label
    Private chDatVnes As New OpstCheckBox
    Private lblBrand As New System.Windows.Forms.Label
    Private lblImeBrand As New System.Windows.Forms.Label
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 6, lblImeBrand, Nothing)
    Private lblKom As New System.Windows.Forms.Label
    Private lblImeKom As New System.Windows.Forms.Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblGr As New System.Windows.Forms.Label
    Private lblImeGr As New System.Windows.Forms.Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New System.Windows.Forms.Label
    Private lblImePodg As New System.Windows.Forms.Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblLok As New System.Windows.Forms.Label
    Private WithEvents txtLok As New OpstTextBox
    Private lblSifra As New System.Windows.Forms.Label
    Private lblImeSifra As New System.Windows.Forms.Label
    Private WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeSifra, Nothing)
    Private lblKomDo As New System.Windows.Forms.Label
    Private lblImeKomDo As New System.Windows.Forms.Label
    Private WithEvents txtKomDo As New TugaSifra("Komint", 6, lblImeKomDo, Nothing)
    Private lblPod1 As New System.Windows.Forms.Label
    Private lblImePod1 As New System.Windows.Forms.Label
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Private lblPod2 As New System.Windows.Forms.Label
    Private lblImePod2 As New System.Windows.Forms.Label
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Private lblPod3 As New System.Windows.Forms.Label
    Private lblImePod3 As New System.Windows.Forms.Label
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Private lblPod4 As New System.Windows.Forms.Label
    Private lblImePod4 As New System.Windows.Forms.Label
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Private lblPod5 As New System.Windows.Forms.Label
    Private lblImePod5 As New System.Windows.Forms.Label
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    Private lblPod6 As New System.Windows.Forms.Label
    Private lblImePod6 As New System.Windows.Forms.Label
    Private WithEvents txtPod6 As New TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)
    Private lblPod7 As New System.Windows.Forms.Label
    Private lblImePod7 As New System.Windows.Forms.Label
    Private WithEvents txtPod7 As New TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)
    Private lblPatnik As New System.Windows.Forms.Label
    Private lblImePat As New System.Windows.Forms.Label
    Private WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
    Private lblIstTek As New System.Windows.Forms.Label
    Private WithEvents txtIstTek As New StrTextBox(1, "TI", False, GreskaProv)
    Private lblOpisIstTek As New System.Windows.Forms.Label
    Private lblImeDr1 As New System.Windows.Forms.Label
    Private lblImeDr2 As New System.Windows.Forms.Label
    Private lblImeDr3 As New System.Windows.Forms.Label
    Private lblImeDr4 As New System.Windows.Forms.Label
    Private lblImeDr5 As New System.Windows.Forms.Label
    Private lblDr1 As New System.Windows.Forms.Label
    Private lblDr2 As New System.Windows.Forms.Label
    Private lblDr3 As New System.Windows.Forms.Label
    Private lblDr4 As New System.Windows.Forms.Label
    Private lblDr5 As New System.Windows.Forms.Label
    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Private lblDr6 As New System.Windows.Forms.Label
    Private lblDr7 As New System.Windows.Forms.Label
    Private lblImeDr6 As New System.Windows.Forms.Label
    Private lblImeDr7 As New System.Windows.Forms.Label
    Private WithEvents txtDrugo6 As New TugaSifra("Drugo6", 4, lblImeDr6, GreskaProv, True)
    Private WithEvents txtDrugo7 As New TugaSifra("Drugo7", 4, lblImeDr7, GreskaProv, True)
    Private optSoDDV As New OpstRadioButton
    Private optBezDDV As New OpstRadioButton
    Private optBezRab As New OpstRadioButton
    Private optNPS As New OpstRadioButton
    Private lblCeni As New System.Windows.Forms.Label
    Private optTipKup As New OpstRadioButton
    Private optPod1 As New OpstRadioButton
    Private optPod2 As New OpstRadioButton
    Private optPod3 As New OpstRadioButton
    Private optPod4 As New OpstRadioButton
    Private optPod5 As New OpstRadioButton
    Private WithEvents rbVred As New WTrgP.OpstRadioButton
    Private WithEvents rbKomint As New WTrgP.OpstRadioButton
    Private lblDijagram As New System.Windows.Forms.Label
    Private chDijagram As New OpstCheckBox
    Private lblRazbij As New System.Windows.Forms.Label
    Private chRazbij As New OpstCheckBox
    Private lblPrikGrad As New System.Windows.Forms.Label
    Private WithEvents chPrikGrad As New WTrgP.OpstCheckBox
    Private optKolic As New OpstRadioButton
    Private optBKolic As New OpstRadioButton
    Private grboxOpt As New System.Windows.Forms.GroupBox
    Private lblArt As New System.Windows.Forms.Label
    Private lblImeArt As New System.Windows.Forms.Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo As New System.Windows.Forms.Label
    Private lblImeArtDo As New System.Windows.Forms.Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblKomStr As New System.Windows.Forms.Label
    Private WithEvents chKomStr As New OpstCheckBox
    Private lblPodr As New System.Windows.Forms.Label
    Private WithEvents lstPodr As New OpstListBox

    Private grboxSelect As New System.Windows.Forms.GroupBox
    Private grboxKupObj As New System.Windows.Forms.GroupBox
    Private grboxKoiCeni As New System.Windows.Forms.GroupBox
    Private grboxDesno As New System.Windows.Forms.GroupBox
    Private grboxLevo As New System.Windows.Forms.GroupBox
    Private grboxPodKom As New System.Windows.Forms.GroupBox
    Private grboxPodArt As New System.Windows.Forms.GroupBox

    Private lblGrKup As New System.Windows.Forms.Label
    Private WithEvents btnGrKup As New System.Windows.Forms.Button
    Private WithEvents wPopUpKomint As New WTrgP.NasPanelPopUpGrKomObj(5, 100, Nothing, Nothing, True, "M")
    Private lblGrArt As New System.Windows.Forms.Label
    Private WithEvents btnGrArt As New System.Windows.Forms.Button
    Private WithEvents wPopUpArt As New WTrgP.NasPanelPopUpGrArt(5, 100, Nothing, Nothing, True)

    Private pnlGrArtKup As New System.Windows.Forms.Panel

    Private lblFirParal As New System.Windows.Forms.Label
    Private WithEvents lstFirParal As New OpstChkListBox
    Private lblchPrethBaza As New System.Windows.Forms.Label
    Private WithEvents chPrethBaza As New OpstCheckBox

    Private components As System.ComponentModel.IContainer

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

End Class
