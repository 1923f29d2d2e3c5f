Partial Class PodgPregFixceni
    Inherits PodgOpst

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblch As New Label
    Private lblArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblPodg As New Label
    Private lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private WithEvents optSite As New OpstRadioButton
    Private WithEvents optNab As New OpstRadioButton
    Private WithEvents optProd As New OpstRadioButton
    Private WithEvents optCenaNsl1 As New OpstRadioButton
    Private WithEvents optCenaNsl2 As New OpstRadioButton
    Private WithEvents optCenaNsl3 As New OpstRadioButton
    Private lblDob As New Label
    Private lblImeDob As New Label
    Private WithEvents txtDob As New TugaSifra("Komint", 6, lblImeDob, Nothing)
    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox
    Private WithEvents chZgol As New OpstCheckBox
    Private WithEvents chNamal As New OpstCheckBox
    Private lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox
    Private grboxKojaCena As New GroupBox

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
