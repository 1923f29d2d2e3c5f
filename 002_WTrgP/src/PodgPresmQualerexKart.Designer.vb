Partial Class PodgPresmQualerexKart

    Private GreskaProv As New ErrorProvider

    Private lblKomint As New Label
    Private lblImeKomint As New Label
    Private WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKomint, Nothing)
    Private lblKomintDo As New Label
    Private lblImeKomintDo As New Label
    Private WithEvents txtKomintDo As New TugaSifra("Komint", 6, lblImeKomintDo, Nothing)

    Private lblKonto As New Label
    Private lblImeKonto As New Label
    Private WithEvents txtKonto As New TugaSifra("Anal", 10, lblImeKonto, Nothing)

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblDatQualerex As New Label
    Private WithEvents txtDatQualerex As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private WithEvents optKup As New OpstRadioButton
    Private WithEvents optDob As New OpstRadioButton

    Private WithEvents optDelumno As New OpstRadioButton
    Private WithEvents optPlateni As New OpstRadioButton
    Private WithEvents optNeplateni As New OpstRadioButton
    Private WithEvents optSite As New OpstRadioButton
    Private WithEvents optNeplatIDelumno As New OpstRadioButton

    Private grboxKupDob As New System.Windows.Forms.GroupBox
    Private grboxOpt As New System.Windows.Forms.GroupBox

    Private lblBrQualerexLista As New Label
    Private txtBrQualerexLista As New OpstTextBox
    Private lblDaliDevizno As New Label
    Private WithEvents chkDaliDevizno As New OpstCheckBox
    Private lblValuta As New Label
    Private lblImeValuta As New Label
    Private txtValuta As New TugaSifra("KrsLista", 3, lblImeValuta, GreskaProv, False)
    Private lblZgol As New Label
    Private WithEvents txtZgol As New NumTextBox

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

End Class
