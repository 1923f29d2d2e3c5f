Partial Public Class PodgNaplEdnost

    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Dim GreskaProv As New ErrorProvider
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblch As New Label
    Private lblch1 As New Label
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblTipNal As New Label
    Private lblImeTipNal As New Label
    Private WithEvents txtTipNal As New TugaSifra("TipNal", 6, lblImeTipNal, Nothing)
    Private lblDatNalOd As New Label
    Private lblDatNalDo As New Label
    Private WithEvents txtDatNalOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatNalDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite1 As New OpstCheckBox
    Private lblKto As New Label
    Private lblImeKto As New Label
    Private WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, Nothing)
    Private lblKomerc As New Label
    Private lblImeKomerc As New Label
    Private WithEvents txtKomerc As New TugaSifra("Patnici", 3, lblImeKomerc, Nothing)
    Private lblIstTek As New Label
    Private WithEvents txtIstTek As New StrTextBox(1, "TI", False, GreskaProv)
    Private lblOpisIstTek As New Label
    Private lblKomintOd As New Label
    Private lblImeKomintOd As New Label
    Private lblKomintDo As New Label
    Private lblImeKomintDo As New Label
    Private WithEvents txtKomintOd As New TugaSifra("Komint", 6, lblImeKomintOd, Nothing)
    Private WithEvents txtKomintDo As New TugaSifra("Komint", 6, lblImeKomintDo, Nothing)
    Private lblChKomintOd As New Label
    Private WithEvents chKomintOd As New OpstCheckBox
    Private lblTipKup As New Label
    Private lblImeKup As New Label
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)
    Private lblChTipKup As New Label
    Private WithEvents chTipKup As New OpstCheckBox
    Private lblPod1 As New Label
    Private lblImePod1 As New Label
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Private lblChPod1 As New Label
    Private WithEvents chPod1 As New OpstCheckBox
    Private lblPod2 As New Label
    Private lblImePod2 As New Label
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Private lblChPod2 As New Label
    Private WithEvents chPod2 As New OpstCheckBox
    Private lblPod3 As New Label
    Private lblImePod3 As New Label
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Private lblPod4 As New Label
    Private lblImePod4 As New Label
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Private lblPod5 As New Label
    Private lblImePod5 As New Label
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    Private WithEvents OptKupuv As New OpstRadioButton
    Private WithEvents OptDobav As New OpstRadioButton
    Private grboxPoSto As New GroupBox
    Private WithEvents OptKomerc As New OpstRadioButton
    Private WithEvents OptOrg As New OpstRadioButton
    Private grboxKomOrg As New GroupBox
    Private lblPoDatNal As New Label
    Private WithEvents chPoDatNal As New OpstCheckBox
    Private lblStavki As New Label
    Private WithEvents chStavki As New OpstCheckBox
    Private lblGradovi As New Label
    Private lstGradovi As New OpstChkListBox
    Private lblReg As New Label
    Private lstReg As New OpstChkListBox
    Private lblKomercOd As New Label
    Private WithEvents chKomercOd As New OpstCheckBox
    Private lblDivizija As New Label
    Private lblImeDivizija As New Label
    Private WithEvents txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)
    Private grboxSelect As New System.Windows.Forms.GroupBox
    Private grboxOstatok As New GroupBox
    Private grboxNalog As New GroupBox

#Region " Windows Form Designer generated code "

    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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
        Me.Name = "PodgNaplEdnost"

    End Sub

#End Region

End Class
