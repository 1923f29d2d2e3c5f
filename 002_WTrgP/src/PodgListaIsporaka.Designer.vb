Partial Class PodgListaIsporaka
    Inherits PodgOpst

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

#Region " Mesta za snimanje "

    Private WithEvents txtKom As WTrgP.TugaSifra

#End Region

#Region " Mesta za snimanje "
    Private WithEvents lstPodr As WTrgP.OpstListBox
#End Region

#Region " Mesta za snimanje "

    Private WithEvents txtPod3 As WTrgP.TugaSifra

#End Region

#Region " Mesta za snimanje "

    Private WithEvents txtArtOd As WTrgP.TugaSifra

#End Region

#Region " Mesta za snimanje "

    Private WithEvents txtTipNal As WTrgP.TugaSifra

#End Region

#Region " Mesta za snimanje "

    Private WithEvents MojTabPodelba As OpstEdenTabPage

#End Region

#Region " Mesta za snimanje "

    Private WithEvents txtOd As WTrgP.DatumTextBox

#End Region

#Region " Mesta za snimanje "

    Private WithEvents txtPod2 As WTrgP.TugaSifra

#End Region

#Region " Mesta za snimanje "

    Private WithEvents txtDo As WTrgP.DatumTextBox

#End Region

#Region " Mesta za snimanje "

    Private WithEvents txtNivo As WTrgP.TugaSifra

#End Region

#Region " Mesta za snimanje "

    Private WithEvents txtPod1 As WTrgP.TugaSifra

#End Region

#Region " Mesta za snimanje "

    Private WithEvents txtBrNalDo As WTrgP.OpstTextBox

#End Region

#Region " Mesta za snimanje "

    Private WithEvents chTipKup As WTrgP.OpstCheckBox

#End Region

#Region " Mesta za snimanje "

    Private WithEvents MojTabOsnoven As OpstEdenTabPage

#End Region

#Region " Mesta za snimanje "

    Private WithEvents txtDatNalOd As WTrgP.DatumTextBox

#End Region

#Region " Mesta za snimanje "

    Private WithEvents txtPod4 As WTrgP.TugaSifra

#End Region

#Region " Mesta za snimanje "

    Private WithEvents txtDatNalDo As WTrgP.DatumTextBox

#End Region

#Region " Mesta za snimanje "

    Private WithEvents MojTabVtor As OpstEdenTabPage

#End Region

#Region " Mesta za snimanje "

    Private WithEvents txtPrOrgEd As WTrgP.TugaSifra

#End Region

#Region " Mesta za snimanje "

    Private WithEvents txtTipDok As WTrgP.TugaSifra

#End Region

#Region " Mesta za snimanje "

    Private WithEvents txtPod7 As WTrgP.TugaSifra

#End Region

#Region " Mesta za snimanje "

    Private WithEvents txtOrgEd As WTrgP.TugaSifra

#End Region

#Region " Mesta za snimanje "

    Private WithEvents txtBrDokOd As WTrgP.OpstTextBox

#End Region

#Region " Mesta za snimanje "

    Private WithEvents txtBrDokDo As WTrgP.OpstTextBox

#End Region

#Region " Mesta za snimanje "

    Private WithEvents txtPod5 As WTrgP.TugaSifra

#End Region

#Region " Mesta za snimanje "

    Private WithEvents txtPodg As WTrgP.TugaSifra

#End Region

#Region " Mesta za snimanje "

    Private WithEvents txtBrNalOd As WTrgP.OpstTextBox

#End Region

#Region " Mesta za snimanje "

    Private WithEvents txtPod6 As WTrgP.TugaSifra

#End Region

#Region " Mesta za snimanje "

    Private WithEvents txtLok As WTrgP.OpstTextBox

#End Region

#Region " Mesta za snimanje "

    Private WithEvents txtGr As WTrgP.TugaSifra

#End Region

#Region " Mesta za snimanje "

    Private WithEvents lstTipKomint As WTrgP.OpstListBox

#End Region

#Region " Mesta za snimanje "

    Private WithEvents chKFNivo As WTrgP.OpstCheckBox

#End Region

#Region " Mesta za snimanje "

    Private WithEvents txtGOrgEd As WTrgP.TugaSifra

#End Region

#Region " Mesta za snimanje "

    Private WithEvents txtKomint As WTrgP.TugaSifra

#End Region

#Region " Mesta za snimanje "

    Private WithEvents MojTabPrv As OpstEdenTabPage

#End Region

#Region " Mesta za snimanje "

    Private WithEvents txtPat As WTrgP.TugaSifra

#End Region

#Region " Mesta za snimanje "

    Private WithEvents txtArtDo As WTrgP.TugaSifra

#End Region

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblOrgEd As System.Windows.Forms.Label
    Private lblImeOrgEd As System.Windows.Forms.Label
    Private lblGOrgEd As System.Windows.Forms.Label
    Private lblGImeOrgEd As System.Windows.Forms.Label
    Private lblOd As System.Windows.Forms.Label
    Private lblDo As System.Windows.Forms.Label
    Private chSite As OpstCheckBox
    Private lblTipDok As System.Windows.Forms.Label
    Private lblImeTipDok As System.Windows.Forms.Label
    Private lblTipNal As System.Windows.Forms.Label
    Private lblImeTipNal As System.Windows.Forms.Label
    Private lblBrNalOd As System.Windows.Forms.Label
    Private lblBrNalDo As System.Windows.Forms.Label
    Private lblDatNalOd As System.Windows.Forms.Label
    Private lblDatNalDo As System.Windows.Forms.Label
    Private chSite1 As WTrgP.OpstCheckBox
    Private lblBrDok As System.Windows.Forms.Label
    Private lblKomint As System.Windows.Forms.Label
    Private lblImeKomint As System.Windows.Forms.Label
    Private lblPrOrgEd As System.Windows.Forms.Label
    Private lblPrImeOrgEd As System.Windows.Forms.Label
    Private lblChTipKup As System.Windows.Forms.Label
    Private lblTipKomint As System.Windows.Forms.Label
    Private lblch As System.Windows.Forms.Label
    Private lblch1 As System.Windows.Forms.Label
    Private lblSoDanok As System.Windows.Forms.Label
    Private chSoDanok As WTrgP.OpstCheckBox
    Private lblChArt As System.Windows.Forms.Label
    Private lblUsl As System.Windows.Forms.Label
    Private chArt As WTrgP.OpstCheckBox
    Private chUsl As WTrgP.OpstCheckBox
    Private lblSamoFisc As System.Windows.Forms.Label
    Private chSamoFisc As WTrgP.OpstCheckBox
    Private lblPatnik As System.Windows.Forms.Label
    Private lblImePat As System.Windows.Forms.Label
    Private lblArt As System.Windows.Forms.Label
    Private lblImeArt As System.Windows.Forms.Label
    Private lblArtDo As System.Windows.Forms.Label
    Private lblImeArtDo As System.Windows.Forms.Label
    Private lblKom As System.Windows.Forms.Label
    Private lblImeKom As System.Windows.Forms.Label
    Private lblGr As System.Windows.Forms.Label
    Private lblImeGr As System.Windows.Forms.Label
    Private lblPodg As System.Windows.Forms.Label
    Private lblImePodg As System.Windows.Forms.Label
    Private lblNivo As System.Windows.Forms.Label
    Private lblImeNivo As System.Windows.Forms.Label
    Private lblKFNivo As System.Windows.Forms.Label
    Private lblLok As System.Windows.Forms.Label
    Private lblGradovi As System.Windows.Forms.Label
    Private lstGradovi As OpstChkListBox
    Private lblReg As System.Windows.Forms.Label
    Private lstReg As OpstChkListBox
    Private lblPodr As System.Windows.Forms.Label
    Private lblPod1 As System.Windows.Forms.Label
    Private lblImePod1 As System.Windows.Forms.Label
    Private lblPod2 As System.Windows.Forms.Label
    Private lblImePod2 As System.Windows.Forms.Label
    Private lblPod3 As System.Windows.Forms.Label
    Private lblImePod3 As System.Windows.Forms.Label
    Private lblPod4 As System.Windows.Forms.Label
    Private lblImePod4 As System.Windows.Forms.Label
    Private lblPod5 As System.Windows.Forms.Label
    Private lblImePod5 As System.Windows.Forms.Label
    Private lblPod6 As System.Windows.Forms.Label
    Private lblImePod6 As System.Windows.Forms.Label
    Private lblPod7 As System.Windows.Forms.Label
    Private lblImePod7 As System.Windows.Forms.Label
    Private grboxPodr As System.Windows.Forms.GroupBox
    Private grboxSelect As System.Windows.Forms.GroupBox
    Private grboxOpcii As System.Windows.Forms.GroupBox
    Private grboxPoArtikli As System.Windows.Forms.GroupBox
    Private grboxDesnoDrugo As System.Windows.Forms.GroupBox
End Class
