Partial Class PodgPrSostav
    Inherits PodgOpst

    Private GreskaProv As System.Windows.Forms.ErrorProvider = New System.Windows.Forms.ErrorProvider
    Private lblArt As System.Windows.Forms.Label = New System.Windows.Forms.Label 'label ypu artikal
    Private lblImeArt As System.Windows.Forms.Label = New System.Windows.Forms.Label 'ime na artikal so label
    Private lblArtDo As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblImeArtDo As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents txtArtOd As TugaSifra = New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private WithEvents txtArtDo As TugaSifra = New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblSur As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblImeSur As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblSurDo As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblImeSurDo As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents txtSurOd As TugaSifra = New TugaSifra("KatArt", 6, lblImeSur, Nothing)
    Private WithEvents txtSurDo As TugaSifra = New TugaSifra("KatArt", 6, lblImeSurDo, Nothing)
    Private lblOrgEd As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblImeOrgEd As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As TugaSifra = New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGOrgEd As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblGImeOrgEd As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents txtGOrgEd As TugaSifra = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblDob As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblImeDob As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents txtDob As TugaSifra = New TugaSifra("Komint", 6, lblImeDob, Nothing)
    Private lblFixTros As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents txtFixTros As NumTextBox = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblPrikCeni As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents chPrikCeni As OpstCheckBox = New OpstCheckBox
    Private lblNabC As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents chNabCeni As OpstRadioButton = New OpstRadioButton
    Private lblNNabC As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents chNNabCeni As OpstRadioButton = New OpstRadioButton
    Private lblStavki As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents chStavki As OpstCheckBox = New OpstCheckBox
    Private lblSoDanok As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents chSoDanok As OpstCheckBox = New OpstCheckBox
    Private lblPrikSur As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents chPrikSur As OpstCheckBox = New OpstCheckBox
    Private lblPodr As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents lstPodr As OpstListBox = New OpstListBox
    Private lblOd As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblDo As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents txtOd As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As OpstCheckBox = New OpstCheckBox
    Private lblch As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblBrDok As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents txtBrDok As NumTextBox = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtBrDokDo As NumTextBox = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents optPoRabNal As OpstRadioButton = New OpstRadioButton
    Private WithEvents optpoArt As OpstRadioButton = New OpstRadioButton
    Private grboxOpt As System.Windows.Forms.GroupBox = New System.Windows.Forms.GroupBox
    Private WithEvents optKatArt As OpstRadioButton = New OpstRadioButton
    Private WithEvents optOptZalOe As OpstRadioButton = New OpstRadioButton
    Private WithEvents optCrossTab As OpstRadioButton = New OpstRadioButton
    Private WithEvents optSamoNedoz As OpstRadioButton = New OpstRadioButton
    Private grboxLev As System.Windows.Forms.GroupBox = New System.Windows.Forms.GroupBox
    Private grboxOrg As System.Windows.Forms.GroupBox = New System.Windows.Forms.GroupBox
    Private grboxKojaZal As System.Windows.Forms.GroupBox = New System.Windows.Forms.GroupBox
    Private lblArtOdSifr As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents chArtOdSifr As OpstCheckBox = New OpstCheckBox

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

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = ""

    End Sub

End Class
