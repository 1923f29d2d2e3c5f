Partial Class PodgSledNaracki
    Inherits WTrgP.PodgOpst

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblTipNar As New Label
    Private lblImeTipNar As New Label
    Private WithEvents txtTipNar As New TugaSifra("TipNarac", 6, lblImeTipNar, Nothing)
    Private lblBrNar As New Label
    Private WithEvents txtBrNar As New OpstTextBox
    Private lblKomint As New Label
    Private lblImeKomint As New Label
    Private WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKomint, Nothing)
    Private lblch As New Label
    Private lblch1 As New Label
    Private lblArtOd As New Label
    Private lblImeArtOd As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArtOd, Nothing)
    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private WithEvents optPoDok As New OpstRadioButton
    Private WithEvents optPoArt As New OpstRadioButton
    Private WithEvents optPoDokPoArt As New OpstRadioButton
    Private grboxPoSto As New GroupBox
    Private WithEvents chDev As New OpstCheckBox
    Private WithEvents chDom As New OpstCheckBox
    Private grboxCh As New GroupBox
    Private WithEvents chKol As New OpstCheckBox
    Private WithEvents chVred As New OpstCheckBox
    Private WithEvents optSled As New OpstRadioButton
    Private WithEvents optNe As New OpstRadioButton
    Private grboxPrik As New GroupBox
    Private lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox
    Private lblGrNar As New Label
    Private lblImeGrNar As New Label
    Private WithEvents txtGrNar As New TugaSifra("GrNar", 3, lblImeGrNar, True, Nothing)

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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

End Class
