Partial Class PodgPreglServis

#Region " Windows Form Designer generated code "


    'Clean up any resources being used.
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
        'PodgPreglServis
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = ""

    End Sub

#End Region

    Private WithEvents optAltSite As New OpstRadioButton
    Private WithEvents optAltServis As New OpstRadioButton
    Private WithEvents optAltMont As New OpstRadioButton
    Private WithEvents optAltDeMont As New OpstRadioButton
    Private grboxAltOpt As New GroupBox
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As TugaSifra = _
        New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblOrgEdPvo As New Label
    Private lblImeOrgEdPvo As New Label
    Private WithEvents txtOrgEdPvo As TugaSifra = _
        New TugaSifra("OrgEd", 6, lblImeOrgEdPvo, Nothing)
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As DatumTextBox = _
        New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As DatumTextBox = _
        New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)


    Private chSite As New OpstCheckBox
    Private lblch As New Label
    Private lblKomint As New Label
    Private lblImeKomint As New Label
    Private WithEvents txtKomint As TugaSifra = _
        New TugaSifra("Komint", 6, lblImeKomint, Nothing)
    Private lblArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtArt As TugaSifra = _
        New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblSerBr As New Label
    Private WithEvents txtSerBr As New OpstTextBox
    Private lblOtvoreni As New Label
    Private WithEvents chOtvoreni As New OpstCheckBox
    Private lblZatvoreni As New Label
    Private WithEvents chZatvoreni As New OpstCheckBox
    Private lblZavrseniNezatv As New Label
    Private WithEvents chZavrseniNezatv As New OpstCheckBox
    Private lblPodGarancija As New Label
    Private WithEvents chPodGarancija As New OpstCheckBox
    Private lblDrugi As New Label
    Private WithEvents chDrugi As New OpstCheckBox
    Private lblSpecif As New Label
    Private WithEvents chSpecif As New OpstCheckBox

    Private grboxLev As New GroupBox
    Private grboxOrg As New GroupBox
    Private lblGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtGr As TugaSifra = _
        New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New Label
    Private lblImePodg As New Label
    Private WithEvents txtPodg As TugaSifra = _
        New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)

    Private lblRabotnik As New Label
    Private lblImeRabotnik As New Label
    Private WithEvents txtRabotnik As TugaSifra = _
        New TugaSifra("Rabotnik", 4, lblImeRabotnik, Nothing)
    Private lblRabotnik2 As New Label
    Private lblImeRabotnik2 As New Label
    Private WithEvents txtRabotnik2 As TugaSifra = _
        New TugaSifra("Rabotnik", 4, lblImeRabotnik2, Nothing)
End Class
