Partial Class PodgKonsigIzvCD
    Inherits WTrgP.PodgOpst


    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private WithEvents chSoDanok As WTrgP.OpstCheckBox
    Private WithEvents txtKom As WTrgP.TugaSifra
    Private WithEvents txtGOrgEd As WTrgP.TugaSifra
    Private WithEvents txtArtDo As WTrgP.TugaSifra
    Private WithEvents txtArtOd As WTrgP.TugaSifra
    Private WithEvents optAnalitika As WTrgP.OpstRadioButton
    Private WithEvents txtDrugo3 As WTrgP.TugaSifra
    Private WithEvents chCrossTab As WTrgP.OpstCheckBox
    Private WithEvents txtDo As WTrgP.DatumTextBox
    Private WithEvents chSerBr As WTrgP.OpstCheckBox
    Private WithEvents optSumaren As WTrgP.OpstRadioButton
    Private WithEvents chSamoSoSerBr As WTrgP.OpstCheckBox
    Private WithEvents chNaDat As WTrgP.OpstCheckBox
    Private WithEvents txtOd As WTrgP.DatumTextBox
    Private WithEvents txtNaDat As WTrgP.DatumTextBox
    Private WithEvents optPromet As WTrgP.OpstRadioButton
    Private WithEvents optKartica As WTrgP.OpstRadioButton
    Private WithEvents optNovaZal As WTrgP.OpstCheckBox
    Private WithEvents optOdjaveniNeFakt As WTrgP.OpstCheckBox
    Private WithEvents optOdjaveniFakt As WTrgP.OpstCheckBox
    Private WithEvents optStornirani As WTrgP.OpstCheckBox
    Private WithEvents txtOrgEd As WTrgP.TugaSifra
    Private WithEvents chGod As WTrgP.OpstCheckBox
    Private WithEvents txtPodg As WTrgP.TugaSifra
    Private WithEvents txtGodina As WTrgP.DatumTextBox
    Private WithEvents optZaliha As WTrgP.OpstRadioButton
    Private WithEvents txtGr As WTrgP.TugaSifra
    Private WithEvents chSite As WTrgP.OpstCheckBox
    Private GreskaProv As System.Windows.Forms.ErrorProvider

    Private lblOrgEd As System.Windows.Forms.Label
    Private lblImeOrgEd As System.Windows.Forms.Label
    Private lblGOrgEd As System.Windows.Forms.Label
    Private lblGImeOrgEd As System.Windows.Forms.Label
    Private lblchCrossTab As System.Windows.Forms.Label
    Private lblchSerBr As System.Windows.Forms.Label
    Private lblchSamoSoSerBr As System.Windows.Forms.Label
    Private lblOd As System.Windows.Forms.Label
    Private lblDo As System.Windows.Forms.Label
    Private lblch As System.Windows.Forms.Label
    Private lblchNaDat As System.Windows.Forms.Label
    Private lblNaDat As System.Windows.Forms.Label
    Private lblArt As System.Windows.Forms.Label
    Private lblImeArt As System.Windows.Forms.Label
    Private lblArtDo As System.Windows.Forms.Label
    Private lblImeArtDo As System.Windows.Forms.Label
    Private lblSoDanok As System.Windows.Forms.Label
    Private lblKom As System.Windows.Forms.Label
    Private lblImeKom As System.Windows.Forms.Label
    Private lblGr As System.Windows.Forms.Label
    Private lblImeGr As System.Windows.Forms.Label
    Private lblPodg As System.Windows.Forms.Label
    Private lblImePodg As System.Windows.Forms.Label
    Private grboxIzv As System.Windows.Forms.GroupBox
    Private grboxKoiArt As System.Windows.Forms.GroupBox
    Private lblGodina As System.Windows.Forms.Label
    Private lblImeDr3 As System.Windows.Forms.Label
    Private lblDr3 As System.Windows.Forms.Label

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgKonsigIzvCD"

    End Sub

End Class
