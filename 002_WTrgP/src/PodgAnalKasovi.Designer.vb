Partial Class PodgAnalKasovi

#Region " Windows Form Designer generated code "

    Private GreskaProv As New ErrorProvider

    Private lblTipNal As New Label
    Private lblImeTipNal As New Label
    Private WithEvents txtTipNal As New TugaSifra("TipNal", 6, lblImeTipNal, Nothing)
    Private lblBrNalOd As New Label
    Private lblBrNalDo As New Label
    Private WithEvents txtBrNalOd As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtBrNalDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblDatNalOd As New Label
    Private lblDatNalDo As New Label
    Private WithEvents txtDatNalOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatNalDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblch As New Label
    Private chSite As New OpstCheckBox
    Private lblOd As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite1 As New OpstCheckBox
    Private lblch1 As New Label
    Private lblKup As New Label
    Private lblImeKup As New Label
    Private WithEvents txtKupOd As New TugaSifra("Komint", 6, lblImeKup, Nothing)
    Private WithEvents txtKupDo As New OpstTextBox
    Private lblKto As New Label
    Private lblImeKto As New Label
    Private WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, Nothing)
    Private lblKasaGr As New Label
    Private txtKasaGr As New OpstTextBox
    Private WithEvents optPoDatum As New OpstRadioButton
    Private WithEvents optPoKonto As New OpstRadioButton
    Private WithEvents optPoKomint As New OpstRadioButton
    Private WithEvents optPoKasa As New OpstRadioButton
    Private lblGrup As New Label
    Private WithEvents chGrup As New OpstCheckBox
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Dim grboxPodred As New GroupBox
    Dim grboxKomint As New GroupBox
    Dim grboxNalog As New GroupBox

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
