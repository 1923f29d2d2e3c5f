Partial Class PodgSporedbaGodMes
    Private components As System.ComponentModel.IContainer
    Private GreskaProv As New ErrorProvider

    Private WithEvents MojTabOsnoven As OpstEdenTabPage _
               = New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As OpstEdenTabPage _
               = New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As OpstEdenTabPage _
               = New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabArt As OpstEdenTabPage _
               = New OpstEdenTabPage("", TipoviEkrani.Podg)

    Private lblOrgEd, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As TugaSifra = New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblGOrgEd, lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As TugaSifra = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblOd, lblDo As New Label
    Private WithEvents txtOd As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblArt, lblImeArt As New Label
    Private WithEvents txtArtOd As TugaSifra = New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo, lblImeArtDo As New Label
    Private WithEvents txtArtDo As TugaSifra = New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblKom, lblImeKom As New Label
    Private WithEvents txtKom As TugaSifra = New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblDob, lblImeDob As New Label
    Private WithEvents txtDob As TugaSifra = New TugaSifra("Komint", 6, lblImeDob, Nothing)
    Private lblKlkGodNazad, lblKlkGodNOpis As New Label
    Private WithEvents txtKlkGodNazad As NumTextBox = New NumTextBox
    Private lblBrDec, lblBrDecOpis As New Label
    Private WithEvents txtBrDec As NumTextBox = New NumTextBox("+0")
    Private lblGr, lblImeGr As New Label
    Private WithEvents txtGr As TugaSifra = New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg, lblImePodg As New Label
    Private WithEvents txtPodg As TugaSifra = New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblLok As New Label
    Private WithEvents txtLok As OpstTextBox = New OpstTextBox
    Private grboxArt As New GroupBox
    Private lblTipDokProd As New Label
    Private lstTipDokProd As OpstChkListBox = New OpstChkListBox
    Private lblPod1, lblImePod1 As New Label
    Private WithEvents txtPod1 As TugaSifra = New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Private lblPod2, lblImePod2 As New Label
    Private WithEvents txtPod2 As TugaSifra = New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Private lblPod3, lblImePod3 As New Label
    Private WithEvents txtPod3 As TugaSifra = New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Private lblPod4, lblImePod4 As New Label
    Private WithEvents txtPod4 As TugaSifra = New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Private lblPod5, lblImePod5 As New Label
    Private WithEvents txtPod5 As TugaSifra = New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    Private lblPod6, lblImePod6 As New Label
    Private WithEvents txtPod6 As TugaSifra = New TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)
    Private lblPod7, lblImePod7 As New Label
    Private WithEvents txtPod7 As TugaSifra = New TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)

    Private lblImeDr1 As New Label
    Private lblImeDr2 As New Label
    Private lblImeDr3 As New Label
    Private lblImeDr4 As New Label
    Private lblImeDr5 As New Label
    Private lblImeDr6 As New Label
    Private lblImeDr7 As New Label

    Private lblDr1 As New Label
    Private WithEvents txtDrugo1 As TugaSifra = New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private lblDr2 As New Label
    Private WithEvents txtDrugo2 As TugaSifra = New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private lblDr3 As New Label
    Private WithEvents txtDrugo3 As TugaSifra = New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private lblDr4 As New Label
    Private WithEvents txtDrugo4 As TugaSifra = New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private lblDr5 As New Label
    Private WithEvents txtDrugo5 As TugaSifra = New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Private lblDr6 As New Label
    Private WithEvents txtDrugo6 As TugaSifra = New TugaSifra("Drugo6", 4, lblImeDr6, GreskaProv, True)
    Private lblDr7 As New Label
    Private WithEvents txtDrugo7 As TugaSifra = New TugaSifra("Drugo7", 4, lblImeDr7, GreskaProv, True)

    Private lblGradovi As New Label
    Private lstGradovi As New OpstChkListBox
    Private lblReg As New Label
    Private lstReg As New OpstChkListBox
    Private lblBrand, lblImeBrand As New Label
    Private WithEvents txtBrand As TugaSifra = New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
    Private lblZBrand, lblImeZBrand As New Label
    Private WithEvents txtZBrand As TugaSifra = New TugaSifra("DrgPodel1", 4, lblImeZBrand, Nothing, True)
    Private lblPatnik, lblImePat As New Label
    Private WithEvents txtPat As TugaSifra = New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
    Private lblIstTek, lblOpisIstTek As New Label
    Private WithEvents txtIstTek As StrTextBox = New StrTextBox(1, "TI", False, GreskaProv)
    Private lblTipKup, lblImeKup As New Label
    Private WithEvents txtTipKup As TugaSifra = New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)
    Private lblSifraTip, lblImeSifraTip As New Label
    Private WithEvents txtSifraTip As TugaSifra = New TugaSifra("TipKomint", 3, lblImeSifraTip, True, Nothing)
    Private lblNivo, lblImeNivo As New Label
    Private WithEvents txtNivo As TugaSifra = New TugaSifra("Nivo", 2, lblImeNivo, True, Nothing)

    Private optKolic As New OpstRadioButton
    Private optBrendKol As New OpstRadioButton
    Private optTezina As New OpstRadioButton
    Private optPakuv As New OpstRadioButton
    Private optHL As New OpstRadioButton
    Private optAPod45 As New OpstRadioButton
    Private grboxOpt As New GroupBox

    Private optZPodg As New OpstRadioButton
    Private optZBrend As New OpstRadioButton
    Private optAPod1 As New OpstRadioButton
    Private optZMesec As New OpstRadioButton
    Private optZDen As New OpstRadioButton
    Private optZArt As New OpstRadioButton
    Private optZOrged As New OpstRadioButton
    Private grboxGrpBy As New GroupBox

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
    Private WithEvents txtSifZa As StrTextBox = New StrTextBox(1, "21", False, GreskaProv)
    Private lblKontraKomint As New Label
    Private chKontraKomint As New OpstCheckBox
    Private grboxPodArt As New GroupBox
    Private grboxPodKom As New GroupBox
    Private lblDivizija As New Label
    Private lblImeDivizija As New Label
    Private WithEvents txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, Nothing)

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub 'InitializeComponent
End Class
