Partial Class PodgSpecNal
    Inherits WTrgP.PodgOpst

    Private GreskaProv As New ErrorProvider
    Private lblTipKomint As New Label
    Private WithEvents txtTipKomint As New WTrgP.StrTextBox(1, "210", False, GreskaProv)
    Private lblOpisTipKomint As New Label
    Private lblTipNal As New Label
    Private lblImeTipNal As New Label
    Private WithEvents txtTipNal As New WTrgP.TugaSifra("TipNal", 6, lblImeTipNal, Nothing, True)
    Private lblDatNalOd As New Label
    Private lblDatNalDo As New Label
    Private WithEvents txtDatNalOd As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatNalDo As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblBrNalOd As New Label
    Private lblBrNalDo As New Label
    Private WithEvents txtBrNalOd As New WTrgP.OpstTextBox
    Private WithEvents txtBrNalDo As New WTrgP.OpstTextBox
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New WTrgP.TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing, True)
    Private lblKto As New Label
    Private lblImeKto As New Label
    Private WithEvents txtKto As New WTrgP.TugaSifra("Anal", 10, lblImeKto, Nothing, True)
    Private lblPrikStavki As New Label
    Private chPrikStavki As New OpstCheckBox
    Private lblch As New Label
    Private grboxPodr As New System.Windows.Forms.GroupBox
    Private grboxSelect As New System.Windows.Forms.GroupBox
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		'
		'MaskTarifi
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(656, 365)
		Me.Name = "MaskTarifi"

	End Sub

End Class
