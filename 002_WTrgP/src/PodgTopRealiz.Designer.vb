Partial Class PodgTopRealiz
    Inherits PodgOpst

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

    Private GreskaProv As New ErrorProvider

    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabTret As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPatnik As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabBrand As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)


    '***** Kontroli
    Private WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)

    Private lblSifra_Obj As New Label
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True)
    Private lblTZOrgEd As New Label
    Private lblTZImeOrgEd As New Label
    Private WithEvents txtTZOrgEd As New TugaSifra("OrgEd", 6, lblTZImeOrgEd)
    Private lblTZGOrgEd As New Label
    Private lblTZGImeOrgEd As New Label
    Private WithEvents txtTZGOrgEd As New TugaSifra("GrOrg", 6, lblTZGImeOrgEd, True)
    Private lblLstOE As New Label()
    Private lstOrgEd As New OpstChkListBox
    Private lblGradovi As New Label
    Private lstGradovi As New OpstChkListBox
    Private lblPat As New Label
    Private WithEvents lstPat As New OpstChkListBox
    Private lblIstTek As New Label
    Private WithEvents txtIstTek As New StrTextBox(1, "TI", False, GreskaProv)
    Private lblOpisIstTek As New Label()

    Private lblTipDokProd As New Label
    Private lstTipDokProd As New OpstChkListBox
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox

    Private lblch As New Label
    Private chDatVnes As New OpstCheckBox

    Private lblTipKup As New Label
    Private lblImeKup As New Label
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True)

    Private lblSifraTip As New Label
    Private lblImeSifraTip As New Label
    Private WithEvents txtSifraTip As New TugaSifra("TipKomint", 3, lblImeSifraTip, True)
    Private lblTipKup1 As New Label
    Private WithEvents lstTipKup As New OpstChkListBox

    'Kupuvac, objekt
    Private optKup As New OpstRadioButton
    Private optObj As New OpstRadioButton
    Private lblKupObj As New Label

    Private lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox

    Private lblZapisi As New Label
    Private txtZapisi As New NumTextBox

    Private lblTekZal As New Label
    Private chTekZal As New OpstCheckBox
    Private lblStavki As New Label
    Private chStavki As New OpstCheckBox
    Private lblPrikTezina As New Label
    Private WithEvents chPrikTezina As New OpstCheckBox

    Private lblArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt)
    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo)
    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom)

    Private lblPosr As New Label
    Private lblImePosr As New Label
    Private WithEvents txtPosr As New TugaSifra("Komint", 6, lblImePosr)

    Private lblGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr)
    Private lblPodg As New Label
    Private lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg)
    Private lblKolkuMesta As New Label
    Private WithEvents txtKolkuMesta As New StrTextBox(1, "23456", False, GreskaProv)
    Private lblOpisKolkuMesta As New Label()
    Private lblPocnuvaSo As New Label
    Private WithEvents chPocnuvaSo As New OpstCheckBox
    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox
    Private lblSifra As New Label
    Private lblImeSifra As New Label   'za txtSifraDo
    Private lblImeSifraOd As New Label 'za txtSifraOd
    Private WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeSifraOd)
    Private WithEvents txtSifraDo As New TugaSifra("Komint", 6, lblImeSifra)

    Private lblBrands As New Label
    Private lblImeBrand As New Label
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, , True)
    Private lblBrandDo As New Label
    Private lblImeBrandDo As New Label
    Private WithEvents txtBrandDo As New TugaSifra("DrgPodel", 4, lblImeBrandDo, , True)

    Private lblRazbij As New Label
    Private chRazbij As New OpstCheckBox

    Private lblDanok As New Label
    Private chDanok As New OpstCheckBox
    Private lblPoEdMera As New Label
    Private WithEvents chPoEdMera As New OpstCheckBox

    Private lblSifZbiren As New Label
    Private lblImeSifZbiren As New Label
    Private WithEvents txtSifZbiren As New TugaSifra("DrgPodel1", 4, lblImeSifZbiren, , True)

    Private lblPod1 As New Label
    Private lblImePod1 As New Label
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, , True)
    Private lblPod2 As New Label
    Private lblImePod2 As New Label
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, , True)
    Private lblPod3 As New Label
    Private lblImePod3 As New Label
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, , True)
    Private lblPod4 As New Label
    Private lblImePod4 As New Label
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, , True)
    Private lblPod5 As New Label
    Private lblImePod5 As New Label
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, , True)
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
    Private WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, , True)

    Private lblReg As New Label
    Private lstReg As New OpstChkListBox

    '*** kontroli za RAZL
    Private lblSifMst As New Label
    Private lblImeMst As New Label
    Private WithEvents txtSifMest As New TugaSifra("ProdMest", 6, lblImeMst, , True)

    Private lblPoProdMst As New Label
    Private chPoProdMst As New OpstCheckBox
    '*** kraj kontroli za RAZL


    Private lblDenovi As New Label
    Private WithEvents txtDenovi As New NumTextBox
    Private lblIznos As New Label
    Private WithEvents txtIznosOd As New NumTextBox
    Private WithEvents txtIznosDo As New NumTextBox

    Private WithEvents optBrand As New OpstRadioButton
    Private WithEvents optPodg As New OpstRadioButton
    Private WithEvents optGr As New OpstRadioButton
    Private WithEvents optPod1 As New OpstRadioButton
    Private WithEvents optPod2 As New OpstRadioButton
    Private WithEvents optPod3 As New OpstRadioButton
    Private WithEvents optPod4 As New OpstRadioButton
    Private WithEvents optPod5 As New OpstRadioButton
    Private WithEvents optArt As New OpstRadioButton

    ' ************************* 3 na MOJ_TAB_DESNO 
    Private grboxPoMes As New GroupBox
    Private optSoDDV As New OpstRadioButton
    Private optBezDDV As New OpstRadioButton
    Private optBezRab As New OpstRadioButton
    Private optNPS As New OpstRadioButton

    Private optPoBrand As New OpstRadioButton
    Private WithEvents optPoKomerc As New OpstRadioButton
    Private grboxKojIzv As New GroupBox

    Private grboxSelect As New GroupBox
    Private grboxKupObj As New GroupBox
    Private grboxKoiCeni As New GroupBox
    Private grboxTekZal As New GroupBox  'za RAZ
    Private grboxDesno As New GroupBox
    Private grboxLevo As New GroupBox
    Private grboxPrikazi As New GroupBox
    Private grboxRabat As New GroupBox
    Private grboxPodKom As New GroupBox
    Private grboxPodArt As New GroupBox

    'Razl
    Private WithEvents optProdazna As New OpstRadioButton
    Private WithEvents optNabavna As New OpstRadioButton
    Private grboxProcMarza As New GroupBox

End Class
