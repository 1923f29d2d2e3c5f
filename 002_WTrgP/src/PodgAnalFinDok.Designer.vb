Partial Class PodgAnalFinDok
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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

    Dim GreskaProv As New Windows.Forms.ErrorProvider
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabOrgEd As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Dim lblOrgEd As New System.Windows.Forms.Label
    Dim lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Dim lblGOrgEd As New System.Windows.Forms.Label
    Dim lblGImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Dim lblLstOE As New System.Windows.Forms.Label
    Dim lstOrgEd As New WTrgP.OpstChkListBox
    Dim lblOd As New System.Windows.Forms.Label
    Dim lblDo As New System.Windows.Forms.Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite As New OpstCheckBox
    Dim lblTipDok As New System.Windows.Forms.Label
    Dim lblImeTipDok As New System.Windows.Forms.Label
    Private WithEvents txtTipDok As New TugaSifra("TipDok", 6, lblImeTipDok, Nothing)
    Dim lblTipDok2 As New System.Windows.Forms.Label
    Dim lblImeTipDok2 As New System.Windows.Forms.Label
    Private WithEvents txtTipDok2 As New TugaSifra("TipDok", 6, lblImeTipDok2, Nothing)
    Dim lblTipNal As New System.Windows.Forms.Label
    Dim lblImeTipNal As New System.Windows.Forms.Label
    Private WithEvents txtTipNal As New TugaSifra("TipNal", 6, lblImeTipNal, Nothing)
    Dim lblBrNalOd As New System.Windows.Forms.Label
    Dim lblBrNalDo As New System.Windows.Forms.Label
    Private WithEvents txtBrNalOd As New OpstTextBox
    Private WithEvents txtBrNalDo As New OpstTextBox
    Dim lblDatNalOd As New System.Windows.Forms.Label
    Dim lblDatNalDo As New System.Windows.Forms.Label
    Private WithEvents txtDatNalOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatNalDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite1 As New OpstCheckBox
    Dim lblBrDok As New System.Windows.Forms.Label
    Private WithEvents txtBrDokOd As New OpstTextBox
    Private WithEvents txtBrDokDo As New OpstTextBox
    Dim lblKto As New System.Windows.Forms.Label
    Dim lblImeKto As New System.Windows.Forms.Label
    Private WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, Nothing)
    Dim lblKomint As New System.Windows.Forms.Label
    Dim lblImeKomint As New System.Windows.Forms.Label
    Private WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKomint, Nothing)
    Dim lblKomintDo As New System.Windows.Forms.Label
    Dim lblImeKomintDo As New System.Windows.Forms.Label
    Private WithEvents txtKomintDo As New TugaSifra("Komint", 6, lblImeKomintDo, Nothing)
    Dim lblIme As New System.Windows.Forms.Label
    Private WithEvents txtImeOd As New OpstTextBox
    Private WithEvents txtImeDo As New OpstTextBox
    Dim lblChKomint As New System.Windows.Forms.Label
    Private WithEvents chKomint As New OpstCheckBox
    Dim lblBezExt As New System.Windows.Forms.Label
    Private WithEvents chBezExt As New OpstCheckBox
    Dim lblSoDDV As New System.Windows.Forms.Label
    Private WithEvents chSoDDV As New OpstCheckBox
    Dim lblTipKomint As New System.Windows.Forms.Label
    Private WithEvents txtTipKomint As New StrTextBox(1, "21 ", False, GreskaProv)
    Dim lblOpisTipKomint As New System.Windows.Forms.Label
    Dim lblch As New System.Windows.Forms.Label
    Dim lblch1 As New System.Windows.Forms.Label
    Private WithEvents optPoDen As New OpstRadioButton
    Private WithEvents optPoKomint As New OpstRadioButton
    Private WithEvents optDetalno As New OpstRadioButton
    Private WithEvents optPoDenPoKomint As New OpstRadioButton
    Private WithEvents optZbirPoNalozi As New OpstRadioButton
    Private WithEvents optZbirPoDatum As New OpstRadioButton
    Private WithEvents optPoOrgEd As New OpstRadioButton
    Private WithEvents optZbirPoKPodel1 As New OpstRadioButton
    Dim chStavki As New OpstCheckBox
    Dim lblPatnik As New System.Windows.Forms.Label
    Dim lblImePat As New System.Windows.Forms.Label
    Private WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
    Dim lblIstTek As New System.Windows.Forms.Label
    Private WithEvents txtIstTek As New StrTextBox(1, "TI", False, GreskaProv)
    Dim lblOpisIstTek As New System.Windows.Forms.Label
    Dim lblTipKup As New System.Windows.Forms.Label
    Dim lblImeKup As New System.Windows.Forms.Label
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)
    Dim lblChTipKup As New System.Windows.Forms.Label
    Private WithEvents chTipKup As New OpstCheckBox
    Dim lblPod1 As New System.Windows.Forms.Label
    Dim lblImePod1 As New System.Windows.Forms.Label
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Dim lblChPod1 As New System.Windows.Forms.Label
    Private WithEvents chPod1 As New OpstCheckBox
    Dim lblPod2 As New System.Windows.Forms.Label
    Dim lblImePod2 As New System.Windows.Forms.Label
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Dim lblChPod2 As New System.Windows.Forms.Label
    Private WithEvents chPod2 As New OpstCheckBox
    Dim lblPod3 As New System.Windows.Forms.Label
    Dim lblImePod3 As New System.Windows.Forms.Label
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Dim lblChPod3 As New System.Windows.Forms.Label
    Private WithEvents chPod3 As New OpstCheckBox
    Dim lblPod4 As New System.Windows.Forms.Label
    Dim lblImePod4 As New System.Windows.Forms.Label
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Dim lblChPod4 As New System.Windows.Forms.Label
    Private WithEvents chPod4 As New OpstCheckBox
    Dim lblPod5 As New System.Windows.Forms.Label
    Dim lblImePod5 As New System.Windows.Forms.Label
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    Dim lblChPod5 As New System.Windows.Forms.Label
    Private WithEvents chPod5 As New OpstCheckBox
    Dim lblSifraTip As New System.Windows.Forms.Label
    Dim lblImeSifraTip As New System.Windows.Forms.Label
    Private WithEvents txtSifraTip As New TugaSifra("TipKomint", 3, lblImeSifraTip, True, Nothing)
    Dim lblNivo As New System.Windows.Forms.Label
    Dim lblImeNivo As New System.Windows.Forms.Label
    Private WithEvents txtNivo As New TugaSifra("Nivo", 6, lblImeNivo, True, Nothing)
    Dim lblKFNivo As New System.Windows.Forms.Label
    Private WithEvents chNivo As New OpstCheckBox
    Dim lblTipKup1 As New System.Windows.Forms.Label
    Private WithEvents lstTipKup As New WTrgP.OpstChkListBox
    Dim grboxPodr As New System.Windows.Forms.GroupBox
    Dim grboxSelect As New System.Windows.Forms.GroupBox
    Dim grboxKomint As New System.Windows.Forms.GroupBox
    Dim lblTipDokLst As New System.Windows.Forms.Label
    Dim lstTipDok As New OpstChkListBox
    Dim lblSkala As New System.Windows.Forms.Label
    Private WithEvents lstSkala As New OpstChkListBox
    Dim lblDivizija As New System.Windows.Forms.Label
    Dim lblImeDivizija As New System.Windows.Forms.Label
    Private WithEvents txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)
    Dim lblNemaDiv As New System.Windows.Forms.Label
    Private WithEvents chNemaDiv As New OpstCheckBox

End Class
