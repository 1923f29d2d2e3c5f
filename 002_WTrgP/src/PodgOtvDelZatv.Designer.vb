Partial Class PodgOtvDelZatv
	Inherits WTrgP.PodgOpst

	Dim GreskaProv As New ErrorProvider()
	Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
	Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
	Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
	Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)
	Dim lblKonta As New Label()
	Private WithEvents lstKonta As New OpstChkListBox()
	Dim lblKupDob As New Label()
	Private WithEvents chKupDob As New OpstCheckBox()
	Dim lblSifra As New Label()
	Dim lblSifraDo As New Label()
	Dim lblImeSifraOd As New Label()
	Dim lblImeSifraDo As New Label()
	Private WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeSifraOd, Nothing)
	Private WithEvents txtSifraDo As New TugaSifra("Komint", 6, lblImeSifraDo, Nothing)
	Dim lblOrgEd As New Label()
	Dim lblImeOrgEd As New Label()
	Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing, True)
	Dim lblGOrgEd As New Label()
	Dim lblGImeOrgEd As New Label()
	Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing, True)
	Dim lblDatum_Do As New Label()
	Private WithEvents txtDatum_Do As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
	Dim lblDatum_Nal_Do As New Label()
	Private WithEvents txtDatum_Nal_Do As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
	Dim lblPatnik As New Label()
	Dim lblImePat As New Label()
	Private WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
	Dim lblIstTek As New Label()
	Private WithEvents txtIstTek As New StrTextBox(1, "TI", False, GreskaProv)
	Dim lblOpisIstTek As New Label()
	Dim lblTipKup As New Label()
	Dim lblImeKup As New Label()
	Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)
	Dim lblPod1 As New Label()
	Dim lblImePod1 As New Label()
	Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
	Dim lblPod2 As New Label()
	Dim lblImePod2 As New Label()
	Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
	Dim lblPod3 As New Label()
	Dim lblImePod3 As New Label()
	Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
	Dim lblPod4 As New Label()
	Dim lblImePod4 As New Label()
	Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
	Dim lblPod5 As New Label()
	Dim lblImePod5 As New Label()
	Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
	Dim lblPod6 As New Label()
	Dim lblImePod6 As New Label()
	Private WithEvents txtPod6 As New TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)
	Dim lblPod7 As New Label()
	Dim lblImePod7 As New Label()
	Private WithEvents txtPod7 As New TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)
	Dim lblNivo As New Label()
	Dim lblImeNivo As New Label()
	Private WithEvents txtNivo As New TugaSifra("Nivo", 2, lblImeNivo, True, Nothing)
	Dim lblChPod1 As New Label()
	Private WithEvents chPod1 As New OpstCheckBox()
	Dim lblChPod2 As New Label()
	Private WithEvents chPod2 As New OpstCheckBox()
	Dim lblChPod3 As New Label()
	Private WithEvents chPod3 As New OpstCheckBox()
	Dim lblChPod4 As New Label()
	Private WithEvents chPod4 As New OpstCheckBox()
	Dim lblChPod5 As New Label()
	Private WithEvents chPod5 As New OpstCheckBox()
	Dim lblChPod6 As New Label()
	Private WithEvents chPod6 As New OpstCheckBox()
	Dim lblChPod7 As New Label()
	Private WithEvents chPod7 As New OpstCheckBox()
	Dim lblSifraTip As New Label()
	Dim lblImeSifraTip As New Label()
	Private WithEvents txtSifraTip As New TugaSifra("TipKomint", 3, lblImeSifraTip, True, Nothing)
	Dim lblDivizija As New Label()
	Dim lblImeDivizija As New Label()
	Private WithEvents txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)
	Dim lblKomKajPat As New Label()
	Private WithEvents chKomKajPat As New OpstCheckBox()
	Dim lblGradovi As New Label()
	Dim lstGradovi As New OpstChkListBox()
	Dim lblReg As New Label()
	Dim lstReg As New OpstChkListBox()
	Dim lblTipDokLst As New Label()
	Dim lstTipDok As New OpstChkListBox()

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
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
		'
		'PodgOtvDelZatv
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(656, 365)
		Me.Name = "PodgOtvDelZatv"

	End Sub

End Class
