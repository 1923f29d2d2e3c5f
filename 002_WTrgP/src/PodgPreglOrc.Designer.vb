Partial Class PodgPreglOrc

    Private GreskaProv As New ErrorProvider

    Private lblOd As New Label
    Private lblDo As New Label
    Private lblCh As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox

    Private lblGOrgEd1 As New Label
    Private lblGImeOrgEd1 As New Label
    Private WithEvents txtGOrgEd1 As New TugaSifra("GrOrg", 6, lblGImeOrgEd1, True, Nothing)
    Private lblGOrgEd2 As New Label
    Private lblGImeOrgEd2 As New Label
    Private WithEvents txtGOrgEd2 As New TugaSifra("GrOrg", 6, lblGImeOrgEd2, True, Nothing)
    Private lblKupuv As New Label
    Private lblImeKupuv As New Label
    Private WithEvents txtKupuv As New TugaSifra("Komint", 6, lblImeKupuv, Nothing)
    Private lblDobav As New Label
    Private lblImeDobav As New Label
    Private WithEvents txtDobav As New TugaSifra("Komint", 6, lblImeDobav, Nothing)

    Private WithEvents optProdazna As New OpstRadioButton
    Private WithEvents optNabavna As New OpstRadioButton
    Private grboxOpt As New GroupBox
    ' Radio Buttoni
    Private grboxRadio As New GroupBox
    Private optNaGolemo As New OpstRadioButton
    Private optNaMalo As New OpstRadioButton
    Private lblDanok As New Label
    Private chDanok As New OpstCheckBox
    ' Zbirno po oddelen artikal Labeli CheckBoxes
    Private lblZbPoArt As New Label
    Private chZbPoArt As New OpstCheckBox

    Private lblSifra_TipC As New Label
    Private lblImeTipPerCen As New Label
    Private WithEvents txtTipPerCen As New TugaSifra("TipPerCenovnik", 4, lblImeTipPerCen, GreskaProv)

    ' Sporedi so period
    Private lblSporediSoPeriod As New Label
    Private WithEvents chSporediSoPeriod As New OpstCheckBox

    Private lblDatSporedbaOd As New Label
    Private lblDatSporedbaDo As New Label
    Private WithEvents txtDatSporedbaOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatSporedbaDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private lblArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)

    Private lblOrged As New Label
    Private lblImeOrged As New Label
    Private WithEvents txtOrged As New TugaSifra("OrgEd", 6, lblImeOrged, GreskaProv, True)
    Private lblGrOrg As New Label
    Private lblImeGrOrg As New Label
    Private WithEvents txtGrOrg As New TugaSifra("GrOrg", 6, lblImeGrOrg, True, GreskaProv, True)

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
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
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

End Class
