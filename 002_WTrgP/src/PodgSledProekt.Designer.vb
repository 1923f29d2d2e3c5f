Partial Class PodgSledProekt
    Inherits PodgOpst

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private GreskaProv As New ErrorProvider
    Private lblBrProekt As New Label
    Private lblImeBrProekt As New Label
    Private WithEvents txtProekt As New WTrgP.TugaSifra("Proekt", 6, lblImeBrProekt, Nothing)
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New WTrgP.TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New WTrgP.TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents chSite As New WTrgP.OpstCheckBox
    Private lblch As New Label
    Private WithEvents chNaDat As New WTrgP.OpstCheckBox
    Private lblchNaDat As New Label
    Private lblNaDat As New Label
    Private WithEvents txtNaDat As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtArtOd As New WTrgP.TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtArtDo As New WTrgP.TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblSoDanok As New Label
    Private WithEvents chSoDanok As New WTrgP.OpstCheckBox
    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As New WTrgP.TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtGr As New WTrgP.TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New Label
    Private lblImePodg As New Label
    Private WithEvents txtPodg As New WTrgP.TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private WithEvents optPoDokumenti As New WTrgP.OpstRadioButton
    Private WithEvents optPoArtikli As New WTrgP.OpstRadioButton
    Private grboxIzv As New System.Windows.Forms.GroupBox
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private WithEvents optSiteDok As New WTrgP.OpstCheckBox
    Private WithEvents btnNov As New System.Windows.Forms.Button
    Private WithEvents btnSituacija As New System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PodgPregVozilaCD
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgPregVozilaCD"

    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

End Class
