Partial Class PodgNulaProdazba

    Inherits WTrgP.PodgOpst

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

    Private lblDatumOd As New System.Windows.Forms.Label
    Private lblDatumDo As New System.Windows.Forms.Label
    Private lblBilZalDatum As New System.Windows.Forms.Label

    Private txtDatumOd As New WTrgP.DatumTextBox(WTrgP.DatumTextBox.OgranicuvanjaDatum.Nema)
    Private txtDatumDo As New WTrgP.DatumTextBox(WTrgP.DatumTextBox.OgranicuvanjaDatum.Nema)
    Private txtBilZalDatum As New WTrgP.DatumTextBox(WTrgP.DatumTextBox.OgranicuvanjaDatum.Nema)

    Private grpBox As New System.Windows.Forms.GroupBox
    Private grpBoxD As New System.Windows.Forms.GroupBox

    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New WTrgP.TugaSifra("OrgEd", 6, lblImeOrgEd, True, Nothing)

    Private lblArtOd As New System.Windows.Forms.Label
    Private lblImeArtOd As New System.Windows.Forms.Label
    Private WithEvents txtArtOd As New WTrgP.TugaSifra("KatArt", 6, lblImeArtOd, Nothing)

    Private lblArtDo As New System.Windows.Forms.Label
    Private lblImeArtdo As New System.Windows.Forms.Label
    Private WithEvents txtArtDo As New WTrgP.TugaSifra("KatArt", 6, lblImeArtdo, Nothing)

    Private lblGr As New System.Windows.Forms.Label
    Private lblImeGr As New System.Windows.Forms.Label
    Private WithEvents txtGr As New WTrgP.TugaSifra("Grupi", 3, lblImeGr, Nothing)

    Private lblPodg As New System.Windows.Forms.Label
    Private lblImePodg As New System.Windows.Forms.Label
    Private WithEvents txtPodg As New WTrgP.TugaSifra("Podgrupi", 6, lblImePodg, Nothing)

    Private lblLok As New System.Windows.Forms.Label
    Private WithEvents txtLok As New WTrgP.OpstTextBox

    Private lblBrands As New System.Windows.Forms.Label
    Private lblImeBrand As New System.Windows.Forms.Label
    Private WithEvents txtBrand As New WTrgP.TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)

    Private lblKom As New System.Windows.Forms.Label
    Private lblImeKom As New System.Windows.Forms.Label
    Private WithEvents txtKom As New WTrgP.TugaSifra("Komint", 6, lblImeKom, Nothing)

    Private lblDiv As New System.Windows.Forms.Label
    Private lblImeDiv As New System.Windows.Forms.Label
    Private WithEvents txtSifraDiv As New WTrgP.TugaSifra("Divizii", 6, lblImeDiv, Nothing)

    Private lblPrikArt As New System.Windows.Forms.Label
    Private chPrikArt As New WTrgP.OpstCheckBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PodgNulaProdazba
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = ""

    End Sub

End Class
