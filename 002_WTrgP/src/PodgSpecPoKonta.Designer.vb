Partial Class PodgSpecPoKonta
    Inherits WTrgP.PodgOpst

    Private GreskaProv As New ErrorProvider
    Dim lblPodr As New Label
    Dim lblPodrOpis As New Label
    Private WithEvents txtPodr As New StrTextBox(1, "AS", False, GreskaProv)
    Dim lblSifra As New Label
    Dim lblImeSifra As New Label
    Private WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeSifra, Nothing)
    Private WithEvents txtSifraDo As New TugaSifra("Komint", 6, lblImeSifra, Nothing)
    Dim lblImeKomint As New Label
    Private WithEvents txtImeOd As New OpstTextBox
    Private WithEvents txtImeDo As New OpstTextBox
    Dim lblOrgEd As New Label
    Dim lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Dim lblOd As New Label
    Dim lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite As New OpstCheckBox
    Dim lblDatNalOd As New Label
    Dim lblDatNalDo As New Label
    Private WithEvents txtDatNalOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatNalDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite1 As New OpstCheckBox
    Dim lblch As New Label
    Dim lblch1 As New Label
    Dim grboxKomint As New GroupBox
    Dim grboxSelect As New GroupBox
    Private WithEvents optKup As New OpstRadioButton
    Private WithEvents optDob As New OpstRadioButton
    Private WithEvents optKupDob As New OpstRadioButton
    Dim grboxKupDob As New GroupBox

    Private components As System.ComponentModel.IContainer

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
        Me.Name = "MaskTarifi"
    End Sub
End Class
