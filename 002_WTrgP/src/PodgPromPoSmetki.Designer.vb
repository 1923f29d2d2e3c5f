Partial Class PodgPromPoSmetki
    Inherits WTrgP.PodgOpst

    Private GreskaProv As System.Windows.Forms.ErrorProvider
    Private lblOrgEd As System.Windows.Forms.Label
    Private lblImeOrgEd As System.Windows.Forms.Label
    Private lblOd As System.Windows.Forms.Label
    Private lblDo As System.Windows.Forms.Label
    Private chSite As WTrgP.OpstCheckBox
    Private lblch As System.Windows.Forms.Label
    Private lblKom As System.Windows.Forms.Label
    Private lblImeKom As System.Windows.Forms.Label
    Private lblBrKasa As System.Windows.Forms.Label
    Private lblTipSka As System.Windows.Forms.Label
    Private lblImeTipSka As System.Windows.Forms.Label
    Private lblNaPolaSat As System.Windows.Forms.Label
    Private lblPoArtikal As System.Windows.Forms.Label
    Private lblGrupa As System.Windows.Forms.Label
    Private lblPodg As System.Windows.Forms.Label
    Private lblBrand As System.Windows.Forms.Label
    Private lblZBrand As System.Windows.Forms.Label
    Private lblADrugo1 As System.Windows.Forms.Label
    Private lblADrugo2 As System.Windows.Forms.Label
    Private lblADrugo3 As System.Windows.Forms.Label
    Private lblADrugo4 As System.Windows.Forms.Label
    Private lblADrugo5 As System.Windows.Forms.Label
    Private lblADrugo6 As System.Windows.Forms.Label
    Private lblADrugo7 As System.Windows.Forms.Label
    Private lblDob As System.Windows.Forms.Label
    Private lblImeDob As System.Windows.Forms.Label
    Private lblArt As System.Windows.Forms.Label
    Private lblImeArt As System.Windows.Forms.Label
    Private lblArtDo As System.Windows.Forms.Label
    Private lblImeArtDo As System.Windows.Forms.Label
    Private lblImeArtDel As System.Windows.Forms.Label
    Private lblZbZaPeriod As System.Windows.Forms.Label
    Private WithEvents chNaPolaSat As WTrgP.OpstCheckBox
    Private WithEvents chPoArtikal As WTrgP.OpstCheckBox
    Private WithEvents lstZBrand As WTrgP.OpstTugaComboBox
    Private WithEvents txtImeArtDel As WTrgP.OpstTextBox
    Private WithEvents txtTipSka As WTrgP.StrTextBox
    Private WithEvents lstADrugo1 As WTrgP.OpstTugaComboBox
    Private WithEvents lstADrugo2 As WTrgP.OpstTugaComboBox
    Private WithEvents lstBrand As WTrgP.OpstTugaComboBox
    Private WithEvents lstADrugo3 As WTrgP.OpstTugaComboBox
    Private WithEvents lstPodg As WTrgP.OpstTugaComboBox
    Private WithEvents lstADrugo4 As WTrgP.OpstTugaComboBox
    Private WithEvents lstADrugo5 As WTrgP.OpstTugaComboBox
    Private WithEvents txtDob As WTrgP.TugaSifra
    Private WithEvents lstADrugo6 As WTrgP.OpstTugaComboBox
    Private WithEvents txtDo As WTrgP.DatumTextBox
    Private WithEvents lstADrugo7 As WTrgP.OpstTugaComboBox
    Private WithEvents chZbZaPeriod As WTrgP.OpstCheckBox
    Private WithEvents txtOd As WTrgP.DatumTextBox
    Private WithEvents txtArt As WTrgP.TugaSifra
    Private WithEvents txtArtDo As WTrgP.TugaSifra
    Private WithEvents txtOrgEd As WTrgP.TugaSifra
    Private WithEvents txtKom As WTrgP.TugaSifra
    Private WithEvents lstGrupa As WTrgP.OpstTugaComboBox
    Private WithEvents txtBrKasa As WTrgP.NumTextBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PodgPromPoSmetki
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgPromPoSmetki"

    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
