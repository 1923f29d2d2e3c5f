Partial Class PodgPopisInventar
    Inherits WTrgP.PodgOpst

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblDatOd As New System.Windows.Forms.Label
    Private WithEvents txtDatOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblch As New System.Windows.Forms.Label
    Private lblBrOd As New System.Windows.Forms.Label
    Private WithEvents txtBrOd As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtBrDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGOrgEd As New System.Windows.Forms.Label
    Private lblGImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, Nothing)
    Private lblKup As New System.Windows.Forms.Label
    Private lblImeKup As New System.Windows.Forms.Label
    Private WithEvents txtKupuvac As New TugaSifra("Komint", 6, lblImeKup, Nothing)
    Private lblTipProdMest As New System.Windows.Forms.Label
    Private lblTipImeProdMest As New System.Windows.Forms.Label
    Private WithEvents txtTipProdMest As New TugaSifra("TipProdMesto", 6, lblTipImeProdMest, Nothing)
    Private lblPatnik As New System.Windows.Forms.Label
    Private lblImePatnik As New System.Windows.Forms.Label
    Private WithEvents txtPatnik As New TugaSifra("Patnici", 6, lblImePatnik, Nothing)
    Private lblSemaBr As New System.Windows.Forms.Label
    Private WithEvents txtSemaBr As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private optSkraten As New OpstRadioButton
    Private optStandard As New OpstRadioButton
    Private grboxOpt As New System.Windows.Forms.GroupBox
    Private WithEvents optPopisani As New OpstRadioButton
    Private WithEvents optNepopisani As New OpstRadioButton
    Private WithEvents optSite As New OpstRadioButton
    Private grboxIzvestaj As New System.Windows.Forms.GroupBox
    Private lblStavki As New System.Windows.Forms.Label
    Private WithEvents chStavki As New OpstCheckBox
    Private lblPrikSite As New System.Windows.Forms.Label
    Private WithEvents chPrikSite As New OpstCheckBox

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

#End Region

End Class
