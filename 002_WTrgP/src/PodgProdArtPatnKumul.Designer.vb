Partial Class PodgProdArtPatnKumul

    Private GreskaProv As New ErrorProvider
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodArt As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabDok As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPat As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabBrAkt As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabParalBaza As New OpstEdenTabPage("", TipoviEkrani.Podg)

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblLstOE As New Label
    Private WithEvents lstOrgEd As New OpstChkListBox

    Private lblPat As New Label
    Private lblImePat As New Label
    Private WithEvents txtPat As New TugaSifra("Patnici", 3, lblImePat, Nothing)
    Private lblLstPat As New Label
    Private WithEvents lstPat As New OpstChkListBox

    Private lblIstTek As New Label
    Private WithEvents txtIstTek As New StrTextBox(1, "TI", False, GreskaProv)
    Private lblOpisIstTek As New Label

    Private lblGrPat As New Label
    Private lblImeGrPat As New Label
    Private WithEvents txtGrPat As New TugaSifra("GrPat", 6, lblImeGrPat, Nothing)

    Private lblGradovi As New Label
    Private lstGradovi As New OpstChkListBox

    Private lblDo As New Label
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private chSite As New OpstCheckBox
    Private lblch As New Label

    Private lblTipKup As New Label
    Private WithEvents lstTipKup As New OpstChkListBox

    Private lblSifTip As New Label
    Private WithEvents lstSifTip As New OpstTugaComboBox("TipKomint", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)

    Private lblArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New Label
    Private lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox
    Private lblSifra As New Label
    Private lblImeSifra As New Label
    Private lblImeSifraOd As New Label
    Private WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeSifraOd, Nothing)
    Private WithEvents txtSifraDo As New TugaSifra("Komint", 6, lblImeSifra, Nothing)
    Private lblBrands As New Label
    Private lblImeBrand As New Label
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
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
    Private lblPod6 As New Label
    Private lblImePod6 As New Label
    Private WithEvents txtPod6 As New TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)
    Private lblPod7 As New Label
    Private lblImePod7 As New Label
    Private WithEvents txtPod7 As New TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)

    Private lblChPod1 As New Label
    Private WithEvents chKPod1 As New OpstCheckBox
    Private lblChPod2 As New Label
    Private WithEvents chKPod2 As New OpstCheckBox
    Private lblChPod3 As New Label
    Private WithEvents chKPod3 As New OpstCheckBox
    Private lblChPod4 As New Label
    Private WithEvents chKPod4 As New OpstCheckBox
    Private lblChPod5 As New Label
    Private WithEvents chKPod5 As New OpstCheckBox
    Private lblChPod6 As New Label
    Private WithEvents chKPod6 As New OpstCheckBox
    Private lblChPod7 As New Label
    Private WithEvents chKPod7 As New OpstCheckBox

    Private lblNivo As New Label
    Private lblImeNivo As New Label
    Private WithEvents txtNivo As New TugaSifra("Nivo", 6, lblImeNivo, True, Nothing)

    Private lblReg As New Label
    Private lstReg As New OpstChkListBox

    Private lblTipDokProd As New Label
    Private lstTipDokProd As New OpstChkListBox

    Private lblImeDr1 As New Label
    Private lblImeDr2 As New Label
    Private lblImeDr3 As New Label
    Private lblImeDr4 As New Label
    Private lblImeDr5 As New Label
    Private lblImeDr6 As New Label
    Private lblImeDr7 As New Label
    Private lblDr1 As New Label
    Private lblDr2 As New Label
    Private lblDr3 As New Label
    Private lblDr4 As New Label
    Private lblDr5 As New Label
    Private lblDr6 As New Label
    Private lblDr7 As New Label
    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Private WithEvents txtDrugo6 As New TugaSifra("Drugo6", 4, lblImeDr6, GreskaProv, True)
    Private WithEvents txtDrugo7 As New TugaSifra("Drugo7", 4, lblImeDr7, GreskaProv, True)

    Private grboxDesno As New GroupBox
    Private grboxLevo As New GroupBox
    Private grboxSelect As New GroupBox
    Private grboxPrik As New GroupBox
    Private grboxPat As New GroupBox
    Private grboxPodArt As New GroupBox

    Private lblKolkuMesta As New Label
    Private WithEvents txtKolkuMesta As New StrTextBox(1, "23456", False, GreskaProv)
    Private lblOpisKolkuMesta As New Label
    Private lblPocnuvaSo As New Label
    Private WithEvents chPocnuvaSo As New OpstCheckBox

    Private lblDivizija As New Label
    Private lblImeDivizija As New Label
    Private WithEvents txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)

    Private lblVidProdObj As New Label
    Private WithEvents lstVidProdObj As New OpstTugaComboBox("VidProdObj", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)

    Private lblKomKomerc As New Label
    Private chKomKomerc As New OpstCheckBox
    Private lblGrKup As New Label

    Private WithEvents btnGrKup As New Button
    Private WithEvents wPopUpKomint As New NasPanelPopUpGrKomObj(5, 100, Nothing, Nothing, True, "M")
    Private lblGrArt As New Label
    Private WithEvents btnGrArt As New Button
    Private WithEvents wPopUpArt As New NasPanelPopUpGrArt(5, 100, Nothing, Nothing, True)

    Private lblMesec As New Label
    Private lblGod As New Label
    Private WithEvents optMesec As New OpstRadioButton
    Private WithEvents optGod As New OpstRadioButton

    Private pnlGrArtKup As New Panel

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

#End Region

End Class
