Partial Class PodgIzvPromCena
    Inherits WTrgP.PodgOpst

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgIzvPromCena"

    End Sub

    Dim GreskaProv As System.Windows.Forms.ErrorProvider
    Dim lblOrgEd As System.Windows.Forms.Label, lblImeOrgEd As System.Windows.Forms.Label
    Dim lblGOrgEd As System.Windows.Forms.Label, lblGImeOrgEd As System.Windows.Forms.Label
    Dim lblOd As System.Windows.Forms.Label, lblDo As System.Windows.Forms.Label, lblCh As System.Windows.Forms.Label
    Dim chSite As OpstCheckBox
    Dim lblArt As System.Windows.Forms.Label, lblImeArt As System.Windows.Forms.Label
    Dim lblArtDo As System.Windows.Forms.Label, lblImeArtDo As System.Windows.Forms.Label
    Dim lblKom As System.Windows.Forms.Label, lblImeKom As System.Windows.Forms.Label
    Dim lblGr As System.Windows.Forms.Label, lblImeGr As System.Windows.Forms.Label
    Dim lblPodg As System.Windows.Forms.Label, lblImePodg As System.Windows.Forms.Label
    Dim lblLok As System.Windows.Forms.Label, lblPodr As System.Windows.Forms.Label
    Dim lblSamoNaZal As System.Windows.Forms.Label
    Dim lblZgol As System.Windows.Forms.Label, lblNamal As System.Windows.Forms.Label, lblSoDanok As System.Windows.Forms.Label
    Dim lblStavki As System.Windows.Forms.Label, lblStrana As System.Windows.Forms.Label, lblPretar As System.Windows.Forms.Label
    Dim grboxKojaKolic As System.Windows.Forms.GroupBox
    Dim lblPrikKup As System.Windows.Forms.Label
    Dim lblOper As System.Windows.Forms.Label
    Dim lblOrig_Dok As System.Windows.Forms.Label
    Dim lblOrig_Broj As System.Windows.Forms.Label, lblBrRazl As System.Windows.Forms.Label
    Dim grboxKoiArt As System.Windows.Forms.GroupBox
    Dim lblBrNal As System.Windows.Forms.Label
    Dim lblImeNal As System.Windows.Forms.Label
    Dim lblSifNal As System.Windows.Forms.Label

    Private WithEvents opt904 As OpstCheckBox

    Private WithEvents txtBrRazl As NumTextBox

    Private WithEvents txtOrig_Broj As OpstTextBox

    Private WithEvents txtKom As TugaSifra

    Private WithEvents chStavki As OpstCheckBox

    Private WithEvents txtOrig_Dok As OpstTextBox

    Private WithEvents txtArtOd As TugaSifra

    Private WithEvents txtGr As TugaSifra

    Private WithEvents lstOper As OpstSifComboBox

    Private WithEvents chPrikKup As OpstCheckBox

    Private WithEvents txtPodg As TugaSifra

    Private WithEvents txtOd As DatumTextBox

    Private WithEvents txtDo As DatumTextBox

    Private WithEvents txtBrNal As NumTextBox

    Private WithEvents txtSifNal As TugaSifra

    Private WithEvents chPretar As OpstCheckBox

    Private WithEvents txtOrgEd As TugaSifra

    Private WithEvents lstPodr As OpstListBox

    Private WithEvents txtGOrgEd As TugaSifra

    Private WithEvents chStrana As OpstCheckBox

    Private WithEvents txtArtDo As TugaSifra

    Private WithEvents optSite As OpstRadioButton

    Private WithEvents txtLok As OpstTextBox

    Private WithEvents optPoz As OpstRadioButton

    Private WithEvents optNeg As OpstRadioButton

    Private WithEvents optNula As OpstRadioButton

    Private WithEvents opt902 As OpstCheckBox

    Private WithEvents opt903 As OpstCheckBox

    Private WithEvents optNeNula As OpstRadioButton

    Private WithEvents chSamoNaZal As OpstCheckBox

    Private WithEvents chZgol As OpstCheckBox

    Private WithEvents chSoDanok As OpstCheckBox

    Private WithEvents chNamal As OpstCheckBox

End Class
