Partial Class PodgPreglAmb
    Inherits PodgOpst

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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

#End Region


#Region "Convert.TostringStVar"
    Private GreskaProv As New ErrorProvider
    Private lblOrgEd As New Label, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblGOrgEd As New Label, lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblOd As New Label, lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema), _
            txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox, _
            lblCh As New Label, _
            lblAmb As New Label, lblImeAmb As New Label
    Private WithEvents txtAmb As New TugaSifra("KatAmb", 6, lblImeAmb, Nothing)
    Private lblGAmb As New Label, lblImeGAmb As New Label
    Private WithEvents txtGAmb As New TugaSifra("KatAmb", 6, lblImeGAmb, Nothing)
    Private lblKom As New Label, lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing), _
            lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblSifra_Obj As New Label, _
            lblTipDok As New Label, lblImeTipDok As New Label
    Private WithEvents txtTipDok As New TugaSifra("TipDok", 6, lblImeTipDok, Nothing)
    Private lblPovrat As New Label, lblOpisPovrat As New Label
    Private WithEvents txtPovrat As New StrTextBox(1, "DN", False, GreskaProv)
    Private lblRegion As New Label, lblImeRegion As New Label
    Private WithEvents txtRegion As New TugaSifra("Gregion", 4, lblImeRegion, Nothing, True)
    Private lblSifra_Pat As New Label, lblImePat As New Label
    Private WithEvents txtSifra_Pat As New TugaSifra("Patnici", 6, lblImePat, True, Nothing)
    Private lblKupDob As New Label, _
            chKupDob As New OpstCheckBox, _
            lblIzvest As New Label, _
            chIzvest As New OpstCheckBox, _
            lblTipKup As New Label
    Private WithEvents lstTipKup As New OpstChkListBox
    Private chPoKomint As New OpstCheckBox, _
            chPoDatum As New OpstCheckBox, _
            chStavki As New OpstCheckBox, _
            optAmb As New OpstRadioButton, optGAmb As New OpstRadioButton, _
            optKolic As New OpstRadioButton, optPakuv As New OpstRadioButton, _
            optZaedno As New OpstRadioButton, _
            grboxOpt As New GroupBox
    Private WithEvents lstGAmb As New OpstChkListBox, _
            optCelosen As New OpstRadioButton, _
            optOdnDob As New OpstRadioButton, _
            optOdnKup As New OpstRadioButton, _
            chVklAmbOdDok As New OpstCheckBox
    Private grboxOpt2 As New GroupBox
    Private lblPod1 As New Label, lblImePod1 As New Label
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Private lblPod2 As New Label, lblImePod2 As New Label
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Private lblPod3 As New Label, lblImePod3 As New Label
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Private lblPod4 As New Label, lblImePod4 As New Label
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Private lblPod5 As New Label, lblImePod5 As New Label
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    Private lblPod6 As New Label, lblImePod6 As New Label
    Private WithEvents txtPod6 As New TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)
    Private lblPod7 As New Label, lblImePod7 As New Label
    Private WithEvents txtPod7 As New TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)
#End Region

End Class
