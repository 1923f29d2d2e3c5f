Partial Class PodgAnalMatArt
    Inherits PodgOpst

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Dim GreskaProv As New ErrorProvider
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabIznos As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabRabat As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabKDrugo As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Dim lblOrgEd As New Label
    Dim lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Dim lblGOrgEd As New Label
    Dim lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Dim lblOd As New Label
    Dim lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite As New OpstCheckBox
    Dim chDatVnes As New OpstCheckBox
    Dim lblTipDok As New Label
    Dim lblImeTipDok As New Label
    Private WithEvents txtTipDok As New TugaSifra("TipDok", 6, lblImeTipDok, Nothing)
    Dim lblVlIz As New Label
    Dim lblOpisVlIz As New Label
    Private WithEvents txtVlIz As New StrTextBox(1, "IVS", False, GreskaProv)
    Dim lblTipNal As New Label
    Dim lblImeTipNal As New Label
    Private WithEvents txtTipNal As New TugaSifra("TipNal", 6, lblImeTipNal, Nothing)
    Dim lblBrNalOd As New Label
    Dim lblBrNalDo As New Label
    Private WithEvents txtBrNalOd As New OpstTextBox
    Private WithEvents txtBrNalDo As New OpstTextBox
    Dim lblDatNalOd As New Label
    Dim lblDatNalDo As New Label
    Private WithEvents txtDatNalOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatNalDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite1 As New OpstCheckBox
    Dim lblBrDok As New Label
    Private WithEvents txtBrDokOd As New OpstTextBox
    Private WithEvents txtBrDokDo As New OpstTextBox
    Dim lblKomint As New Label
    Dim lblImeKomint As New Label
    Private WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKomint, Nothing)
    Private WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Dim lblSifra_Obj As New Label
    Dim lblPrOrgEd As New Label
    Dim lblPrImeOrgEd As New Label
    Private WithEvents txtPrOrgEd As New TugaSifra("OrgEd", 6, lblPrImeOrgEd, Nothing)
    Dim lblSpremac As New Label
    Dim lblOpisSpremac As New Label
    Private WithEvents txtSpremac As New TugaSifra("Spremac", lblOpisSpremac, Nothing, True)
    Dim lblChTipKup As New Label
    Private WithEvents chTipKup As New OpstCheckBox
    Dim lblTipKomint As New Label
    Private WithEvents lstTipKomint As New OpstListBox
    Dim lblch As New Label
    Dim lblch1 As New Label
    Dim lblChArt As New Label
    Dim lblUsl As New Label
    Dim chArt As New OpstCheckBox
    Dim chUsl As New OpstCheckBox
    Dim lblSamoFisc As New Label
    Dim chSamoFisc As New OpstCheckBox
    Dim lblSamoNeFisc As New Label
    Dim chSamoNeFisc As New OpstCheckBox
    Dim lblPatnik As New Label
    Dim lblImePat As New Label
    Private WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
    Dim lblArt As New Label
    Dim lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Dim lblImeDr1 As New Label
    Dim lblImeDr2 As New Label
    Dim lblImeDr3 As New Label
    Dim lblImeDr4 As New Label
    Dim lblImeDr5 As New Label
    Dim lblImeDr6 As New Label
    Dim lblImeDr7 As New Label
    Dim lblDr1 As New Label
    Dim lblDr2 As New Label
    Dim lblDr3 As New Label
    Dim lblDr4 As New Label
    Dim lblDr5 As New Label
    Dim lblDr6 As New Label
    Dim lblDr7 As New Label
    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Private WithEvents txtDrugo6 As New TugaSifra("Drugo6", 4, lblImeDr6, GreskaProv, True)
    Private WithEvents txtDrugo7 As New TugaSifra("Drugo7", 4, lblImeDr7, GreskaProv, True)
    Dim lblKom As New Label
    Dim lblImeKom As New Label
    Private WithEvents txtKom As New WTrgP.TugaSifra("Komint", 6, lblImeKom, Nothing)
    Dim lblGr As New Label
    Dim lblImeGr As New Label
    Private WithEvents txtGr As New WTrgP.TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Dim lblPodg As New Label
    Dim lblImePodg As New Label
    Private WithEvents txtPodg As New WTrgP.TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Dim lblNivo As New Label
    Dim lblImeNivo As New Label
    Private WithEvents txtNivo As New TugaSifra("Nivo", 6, lblImeNivo, True, Nothing)
    Dim lblSifMst As New Label
    Dim lblImeMst As New Label
    Private WithEvents txtSifMest As New TugaSifra("ProdMest", 6, lblImeMst, Nothing, True)
    Dim lblKFNivo As New Label
    Private WithEvents chKFNivo As New OpstCheckBox
    Dim lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox
    Dim lblNemaKomint As New Label
    Private WithEvents chNemaKomint As New OpstCheckBox
    Dim lblNemaPatnik As New Label
    Private WithEvents chNemaPatnik As New OpstCheckBox
    Dim lblOperator As New Label
    Private WithEvents txtOperator As New OpstTextBox
    Dim lblGradovi As New Label
    Dim lstGradovi As New OpstChkListBox
    Dim lblSpremil As New Label
    Private WithEvents txtSpremil As New OpstTextBox
    Dim lblPrev As New Label
    Dim lblImePrev As New Label
    Private WithEvents txtPrev As New TugaSifra("Prevoznik", 6, lblImePrev, Nothing)
    Dim grboxPodr As New GroupBox
    Dim grboxSelect As New GroupBox
    Dim grboxOpcii As New GroupBox
    Dim grboxPoArtikli As New GroupBox
    Dim grboxDesnoDrugo As New GroupBox
    Dim grboxPodArt As New GroupBox
    Dim lblKto As New Label
    Dim lblImeKto As New Label
    Private WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, Nothing)
    Dim lblPod1 As New Label
    Dim lblImePod1 As New Label
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Dim lblPod2 As New Label
    Dim lblImePod2 As New Label
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Dim lblPod3 As New Label
    Dim lblImePod3 As New Label
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Dim lblPod4 As New Label
    Dim lblImePod4 As New Label
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Dim lblPod5 As New Label
    Dim lblImePod5 As New Label
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    Dim lblPod6 As New Label
    Dim lblImePod6 As New Label
    Private WithEvents txtPod6 As New TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)
    Dim lblPod7 As New Label
    Dim lblImePod7 As New Label
    Private WithEvents txtPod7 As New TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)
    Dim lblBrend As New Label
    Dim lblImeBrend As New Label
    Private WithEvents txtBrend As New TugaSifra("DrgPodel", 4, lblImeBrend, Nothing, True)
    Dim lblDogBr As New Label
    Private WithEvents txtDogBr As New OpstTextBox
    '-------------region----------------
    Dim lblRegion As New Label
    Dim lblImeRegion As New Label
    Private WithEvents txtRegion As New TugaSifra("Gregion", 4, lblImeRegion, Nothing, True)
    '-----------------------------------

#Region " Windows Form Designer generated code "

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
