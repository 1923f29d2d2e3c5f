Partial Class PodgSporedbaZaDvaPeriodi
Inherits PodgOpst

     Dim GreskaProv As New ErrorProvider

    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabArt As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)

    Private lblLstPatnici As New Label
    Private lstPatnici As New OpstChkListBox

    Private WithEvents optPoBrend As New OpstRadioButton
    Private WithEvents optPoZbirenBrend As New OpstRadioButton
    Private WithEvents optPoGrupi As New OpstRadioButton
    Private WithEvents optPoPodgr As New OpstRadioButton
    Private WithEvents optPoPodelba4Art As New OpstRadioButton

    Private WithEvents optTezina As New OpstRadioButton
    Private WithEvents optVrednost As New OpstRadioButton
    Private WithEvents optProdadeno As New OpstRadioButton
    Private WithEvents optProdadenoVrateno As New OpstRadioButton


    Private lblGr As New Label()
    Private lblImeGr As New Label()
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr)
    Private lblPodg As New Label()
    Private lblImePodg As New Label()
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg)

    Private lblchObj As New Label()
    Private WithEvents chSiteObj As New OpstCheckBox

    Private lblOrgEd As New Label()
    Private lblImeOrgEd As New Label()
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblGOrgEd As New Label()
    Private lblGImeOrgEd As New Label()
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True)
    Private lblOd As New Label()
    Private lblDo As New Label()
    Private WithEvents txtOd As New DatumTextBox()
    Private WithEvents txtDo As New DatumTextBox()


    Private lblDatOd As New Label()
    Private lblDatDo As New Label()
    Private WithEvents txtDatOd As New DatumTextBox()
    Private WithEvents txtDatDo As New DatumTextBox()
    Private lblArt As New Label()
    Private lblImeArt As New Label()
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt)
    Private lblArtDo As New Label()
    Private lblImeArtDo As New Label()
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo)
    Private lblKom As New Label()
    Private lblImeKom As New Label()
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom)
    Private lblDob As New Label()
    Private lblImeDob As New Label()
    Private WithEvents txtDob As New TugaSifra("Komint", 6, lblImeDob)
    Private lblKlkGodNazad As New Label
    Private lblKlkGodNOpis As New Label
    Private WithEvents txtKlkGodNazad As New NumTextBox
    Private lblBrDec As New Label
    Private lblBrDecOpis As New Label
    Private WithEvents txtBrDec As New NumTextBox("+0")

    Private lblLstGr As New Label
    Private lstGr As New OpstChkListBox
    Private lblLstPodgr As New Label
    Private lstPodgr As New OpstChkListBox
    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox

    Private grboxArt As New GroupBox
    Private grboxDrFiltri As New GroupBox

    Private lblTipDokProd As New Label
    Private lstTipDokProd As New OpstChkListBox

    Private lblPod1 As New Label()
    Private lblImePod1 As New Label()
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, , True)
    Private lblPod2 As New Label()
    Private lblImePod2 As New Label()
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, , True)
    Private lblPod3 As New Label()
    Private lblImePod3 As New Label()
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, , True)
    Private lblPod4 As New Label()
    Private lblImePod4 As New Label()
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, , True)
    Private lblPod5 As New Label()
    Private lblImePod5 As New Label()
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, , True)
    Private lblPod6 As New Label()
    Private lblImePod6 As New Label()
    Private WithEvents txtPod6 As New TugaSifra("KDrugo6", 4, lblImePod6, , True)
    Private lblPod7 As New Label()
    Private lblImePod7 As New Label()
    Private WithEvents txtPod7 As New TugaSifra("KDrugo7", 4, lblImePod7, , True)


    Private lblImeDr1 As New Label()
    Private lblImeDr2 As New Label()
    Private lblImeDr3 As New Label()
    Private lblImeDr4 As New Label()
    Private lblImeDr5 As New Label()
    Private lblImeDr6 As New Label()
    Private lblImeDr7 As New Label()

    Private lblDr1 As New Label()
    Private lblDr2 As New Label()
    Private lblDr3 As New Label()
    Private lblDr4 As New Label()
    Private lblDr5 As New Label()
    Private lblDr6 As New Label()
    Private lblDr7 As New Label()

    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Private WithEvents txtDrugo6 As New TugaSifra("Drugo6", 4, lblImeDr6, GreskaProv, True)
    Private WithEvents txtDrugo7 As New TugaSifra("Drugo7", 4, lblImeDr7, GreskaProv, True)


    Private lblGradovi As New Label
    Private lstGradovi As New OpstChkListBox

    Private lblReg As New Label
    Private lstReg As New OpstChkListBox

    Private lblBrand As New Label()
    Private lblImeBrand As New Label()
    Private WithEvents txtBrand As New TugaSifra("DrgPodel", 4, lblImeBrand, , True)

    Private lblZBrand As New Label()
    Private lblImeZBrand As New Label()
    Private WithEvents txtZBrand As New TugaSifra("DrgPodel1", 4, lblImeZBrand, , True)

    Private lblPatnik As New Label()
    Private lblImePat As New Label()
    Private WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, , True)
    Private lblPatnikDo As New Label()
    Private lblImePatDo As New Label()
    Private WithEvents txtPatDo As New TugaSifra("Patnici", 4, lblImePatDo, , True)

    Private lblIstTek As New Label()
    Private lblOpisIstTek As New Label()
    Private WithEvents txtIstTek As New StrTextBox(1, "TI", False, GreskaProv)


    Private lblTipKup As New Label()
    Private lblImeKup As New Label()
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True)

    Private lblSifraTip As New Label()
    Private lblImeSifraTip As New Label()
    Private WithEvents txtSifraTip As New TugaSifra("TipKomint", 3, lblImeSifraTip, True)

    Private lblNivo As New Label()
    Private lblImeNivo As New Label()
    Private WithEvents txtNivo As New TugaSifra("Nivo", 2, lblImeNivo, True)

    Private optKomint As New OpstRadioButton
    Private optArt As New OpstRadioButton
    Private optKomObj As New OpstRadioButton
    Private optPakuv As New OpstRadioButton
    Private optHL As New OpstRadioButton
    Private optAPod45 As New OpstRadioButton
    Private grboxOpt As New GroupBox
    Private grboxOpt1 As New GroupBox
    Private grboxOpt2 As New GroupBox

    Private optZPodg As New OpstRadioButton
    Private optZBrend As New OpstRadioButton
    Private optAPod1 As New OpstRadioButton
    Private optZMesec As New OpstRadioButton
    Private optZDen As New OpstRadioButton
    Private optZArt As New OpstRadioButton
    Private optZOrged As New OpstRadioButton
    Private grboxGrpBy As New GroupBox()

    Private lblDijagram As New Label
    Private chDijagram As New OpstCheckBox

    Private lblSpored As New Label
    Private WithEvents optSpored As New OpstRadioButton
    Private lblMesecen As New Label
    Private WithEvents optMesecen As New OpstRadioButton
    Private lblPoPod5 As New Label
    Private WithEvents optPoPod5 As New OpstRadioButton
    Private lblPoGrad As New Label
    Private WithEvents optPoGrad As New OpstRadioButton
    Private lblSporGrupi As New Label
    Private WithEvents optSporGrupi As New OpstRadioButton

    Private lblSifZa As New Label
    Private lblImeSifZa As New Label
    Private WithEvents txtSifZa As New StrTextBox(1, "21", False, GreskaProv)

    Private lblKontraKomint As New Label
    Private chKontraKomint As New OpstCheckBox
    Private lblSoDanok As New Label
    Private chSoDanok As New OpstCheckBox

    Private grboxPodArt As New GroupBox
    Private grboxPodKom As New GroupBox

    Private grPeriod1 As New GroupBox
    Private grPeriod2 As New GroupBox

    Private lblSifra_Obj As New Label
    Private WithEvents lstObj As New OpstSifComboBox()
    Private lblObj As New Label
    Private lblImeObj As New Label
    Private WithEvents txtObj As New TugaSifra("Kobjekti", 6, lblImeObj, GreskaProv)

    Private lblGrad As New Label()
    Private lblImeGrad As New Label()
    Private WithEvents txtGrad As New TugaSifra("Grad", 6, lblImeGrad, GreskaProv)
    Private lblGrPat As New Label()
    Private lblImeGrPat As New Label()
    Private WithEvents txtGrPat As New TugaSifra("GrPat", 6, lblImeGrPat, GreskaProv)
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> _
       Private Sub InitializeComponent()
        '
        'PodgSporedbaZaDvaPeriodi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

#End Region

End Class
