Partial Public Class PodgProd
    Inherits PodgOpst

    Private components As System.ComponentModel.IContainer

    Private GreskaProv As New ErrorProvider

    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabProba As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabTipDokProd As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)

    Private lblOrged As New Label
    Private WithEvents lstOrgEd As New OpstChkListBox
    Private lblChOrgEd As New Label
    Private WithEvents chOrged As New OpstCheckBox
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

    Private lblDatOd As New Label
    Private lblDatDo As New Label
    Private WithEvents txtDatOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblch As New Label
    Private chSite As New OpstCheckBox
    Private lblDatNabOd As New Label
    Private lblDatNabDo As New Label
    Private WithEvents txtDatNabOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatNabDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblchNab As New Label
    Private chSiteNab As New OpstCheckBox
    Private optKratok As New OpstRadioButton
    Private optSoAnaliza As New OpstRadioButton
    Private optTekZal As New OpstRadioButton
    Private optDatZal As New OpstRadioButton
    Private optProd As New OpstRadioButton
    Private optNab As New OpstRadioButton
    Private optArtikli As New OpstRadioButton
    Private optPodg As New OpstRadioButton
    Private optGrupi As New OpstRadioButton
    Private optDob As New OpstRadioButton
    Private optDobKatart As New OpstRadioButton
    Private optBrend As New OpstRadioButton
    Private optZBrend As New OpstRadioButton
    Private WithEvents optObrtDenKomint As New OpstRadioButton
    Private WithEvents optObrtDenMarket As New OpstRadioButton
    Private lblKolku As New Label
    Private txtKolku As New NumTextBox("+0")

    Private lblDenaNazadZal As New Label
    Private lblOpisDenaNazadZal As New Label
    Private txtDenaNazadZal As New NumTextBox("+0")
    Private lblFixSir As New Label

    Private txtFixSir As New NumTextBox("+0")
    Private lblChNegativna As New Label
    Private chNegativna As New OpstCheckBox
    Private lblChSoDanok As New Label

    Private chSoDanok As New OpstCheckBox
    Private lblGrupa As New Label
    Private WithEvents lstGrupa As New OpstChkListBox
    Private lblPGrupa As New Label
    Private WithEvents lstPGrupa As New OpstChkListBox
    Private lblChGrupa As New Label
    Private WithEvents chGrupa As New OpstCheckBox
    Private lblChPGrupa As New Label
    Private WithEvents chPGrupa As New OpstCheckBox
    Private lblDob As New Label
    Private lblImeDob As New Label
    Private WithEvents txtDob As New TugaSifra("Komint", 6, lblImeDob, Nothing)
    Private lblKomint As New Label
    Private lblImeKomint As New Label
    Private WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKomint, Nothing)
    Private WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblSifra_Obj As New Label
    Private lblChKto As New Label
    Private WithEvents chKto As New OpstCheckBox
    Private lblVklOProd As New Label
    Private WithEvents chVklOProd As New OpstCheckBox

    Private lblPrethBaza As New Label
    Private WithEvents chPrethBaza As New OpstCheckBox

    Private lblDobArt As New Label
    Private lblImeDobArt As New Label
    Private WithEvents txtDobArt As New TugaSifra("Komint", 6, lblImeDobArt, Nothing)
    Private lblChKtoArt As New Label
    Private WithEvents chKtoArt As New OpstCheckBox

    Private lblBrand As New Label
    Private WithEvents lstBrand As New OpstChkListBox
    Private lblChBrand As New Label
    Private WithEvents chBrand As New OpstCheckBox
    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox
    Private lblChLok As New Label
    Private WithEvents chLok As New OpstCheckBox
    Private lblVklFinRazl As New Label
    Private WithEvents chVklFinRazl As New OpstCheckBox
    Private lblTipDokProd As New Label

    Private lstTipDokProd As New OpstChkListBox

    Private lblArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)

    Private lblArtDo As New Label

    Private lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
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
    Private WithEvents optKatal As New OpstRadioButton
    Private WithEvents optCenaNsl1 As New OpstRadioButton
    Private WithEvents optCenaNsl2 As New OpstRadioButton
    Private WithEvents optCenaNsl3 As New OpstRadioButton
    Private WithEvents optCenaSpe As New OpstRadioButton
    Private WithEvents optCenaNab As New OpstRadioButton
    Private lblPrikRazl As New Label
    Private WithEvents chPrikRazl As New OpstCheckBox
    Private grboxKakov As New GroupBox
    Private grboxZaliha As New GroupBox
    Private grboxPrikaz As New GroupBox
    Private grboxKojaCena As New GroupBox
    Private WithEvents MojTabKPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)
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
    Private lblPatnik As New Label
    Private lblImePat As New Label
    Private WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
    Private lblIstTek As New Label
    Private WithEvents txtIstTek As New StrTextBox(1, "TI", False, GreskaProv)
    Private lblOpisIstTek As New Label
    Private lblDobOdKatart As New Label
    Private WithEvents chDobOdKatart As New OpstCheckBox
    Private lblDivizija As New Label
    Private lblImeDivizija As New Label
    Private WithEvents txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)
    Private lblDenZal As New Label
    Private txtDenZal As New NumTextBox
    Private lblZaokr As New Label
    Private lblZaokOpis As New Label
    Private txtZaokr As New NumTextBox
    Private lblSifZbiren As New Label

    Private lblImeSifZbiren As New Label
    Private WithEvents txtSifZbiren As New TugaSifra("DrgPodel1", 4, lblImeSifZbiren, Nothing, True)
    Private lblGrupirajPodg As New Label
    Private WithEvents chGrupirajPodg As New OpstCheckBox

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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

End Class
