Partial Class PodgSpecKompoKta

#Region " Windows Form Designer generated code "

    Private GreskaProv As New ErrorProvider
    Private WithEvents MojTabOsnoven As New WTrgP.OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabVtor As New WTrgP.OpstEdenTabPage("", TipoviEkrani.Podg)
    Private lblKonta As New Label
    Private WithEvents lstKonta As New WTrgP.OpstChkListBox
    Private lblSifra As New System.Windows.Forms.Label
    Private lblSifraDo As New System.Windows.Forms.Label
    Private lblImeSifraOd As New System.Windows.Forms.Label
    Private lblImeSifraDo As New System.Windows.Forms.Label
    Private WithEvents txtSifraOd As New WTrgP.TugaSifra("Komint", 6, lblImeSifraOd, Nothing)
    Private WithEvents txtSifraDo As New WTrgP.TugaSifra("Komint", 6, lblImeSifraDo, Nothing)
    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New WTrgP.TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGOrgEd As New System.Windows.Forms.Label
    Private lblGImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtGOrgEd As New WTrgP.TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblOd As New System.Windows.Forms.Label
    Private lblDo As New System.Windows.Forms.Label
    Private WithEvents txtOd As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New WTrgP.OpstCheckBox
    Private lblDatNalOd As New System.Windows.Forms.Label
    Private lblDatNalDo As New System.Windows.Forms.Label
    Private WithEvents txtDatNalOd As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatNalDo As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite1 As New WTrgP.OpstCheckBox
    Private lblch As New System.Windows.Forms.Label
    Private lblch1 As New System.Windows.Forms.Label
    Private lblPatnik As New System.Windows.Forms.Label
    Private lblImePat As New System.Windows.Forms.Label
    Private WithEvents txtPat As New WTrgP.TugaSifra("Patnici", 4, lblImePat, Nothing, True)
    Private lblIstTek As New System.Windows.Forms.Label
    Private WithEvents txtIstTek As New WTrgP.StrTextBox(1, "TI", False, GreskaProv)
    Private lblOpisIstTek As New System.Windows.Forms.Label
    Private lblTipKup As New System.Windows.Forms.Label
    Private WithEvents lstTipKup As New WTrgP.OpstChkListBox
    Private lblPod1 As New System.Windows.Forms.Label
    Private lblImePod1 As New System.Windows.Forms.Label
    Private WithEvents txtPod1 As New WTrgP.TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Private lblPod2 As New System.Windows.Forms.Label
    Private lblImePod2 As New System.Windows.Forms.Label
    Private WithEvents txtPod2 As New WTrgP.TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Private lblPod3 As New System.Windows.Forms.Label
    Private lblImePod3 As New System.Windows.Forms.Label
    Private WithEvents txtPod3 As New WTrgP.TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Private lblPod4 As New System.Windows.Forms.Label
    Private lblImePod4 As New System.Windows.Forms.Label
    Private WithEvents txtPod4 As New WTrgP.TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Private lblPod5 As New System.Windows.Forms.Label
    Private lblImePod5 As New System.Windows.Forms.Label
    Private WithEvents txtPod5 As New WTrgP.TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    Private lblSifraTip As New System.Windows.Forms.Label
    Private lblImeSifraTip As New System.Windows.Forms.Label
    Private WithEvents txtSifraTip As New WTrgP.TugaSifra("TipKomint", 3, lblImeSifraTip, True, Nothing)
    Private lblNivo As New System.Windows.Forms.Label
    Private lblImeNivo As New System.Windows.Forms.Label
    Private WithEvents txtNivo As New WTrgP.TugaSifra("Nivo", 2, lblImeNivo, True, Nothing)
    Private grboxKomint As New System.Windows.Forms.GroupBox
    Private grboxSelect As New System.Windows.Forms.GroupBox
    Private lblGradovi As New System.Windows.Forms.Label
    Private lstGradovi As New WTrgP.OpstChkListBox
    Private lblReg As New System.Windows.Forms.Label
    Private lstReg As New WTrgP.OpstChkListBox
    Private lblDivizija As New System.Windows.Forms.Label
    Private lblImeDivizija As New System.Windows.Forms.Label
    Private WithEvents txtDivizija As New WTrgP.TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)
    Private WithEvents optDrugo1 As New WTrgP.OpstRadioButton
    Private WithEvents optDrugo2 As New WTrgP.OpstRadioButton
    Private WithEvents optDrugo3 As New WTrgP.OpstRadioButton
    Private WithEvents optDrugo4 As New WTrgP.OpstRadioButton
    Private WithEvents optDrugo5 As New WTrgP.OpstRadioButton
    Private WithEvents optTipKom As New WTrgP.OpstRadioButton
    Private WithEvents optGrad As New WTrgP.OpstRadioButton
    Private WithEvents optRegion As New WTrgP.OpstRadioButton
    Private WithEvents optNivo As New WTrgP.OpstRadioButton
    Private WithEvents optPatI As New WTrgP.OpstRadioButton
    Private WithEvents optPatT As New WTrgP.OpstRadioButton
    Private grboxOpt As New System.Windows.Forms.GroupBox
    Private lblKojaSpec As New System.Windows.Forms.Label
    Private WithEvents lstKojaSpec As New WTrgP.OpstListBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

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

End Class
