Partial Public Class PodgZalPoPelveLin
    Inherits WTrgP.PodgOpst

    'Required by the Windows Form Designer
    Dim GreskaProv As New ErrorProvider

    Private WithEvents MojTabOsnoven As OpstEdenTabPage = New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As OpstEdenTabPage = New OpstEdenTabPage("", TipoviEkrani.Podg)

    Dim lblOrgEd As Label = New Label
    Dim lblImeOrgEd As Label = New Label
    Private WithEvents txtOrgEd As TugaSifra = New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)

    Dim lblGOrgEd As Label = New Label
    Dim lblGImeOrgEd As Label = New Label
    Private WithEvents txtGOrgEd As TugaSifra = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

    Private WithEvents optSite As OpstRadioButton = New OpstRadioButton
    Private WithEvents optNeNula As OpstRadioButton = New OpstRadioButton
    Private WithEvents optPoz As OpstRadioButton = New OpstRadioButton
    Private WithEvents optNeg As OpstRadioButton = New OpstRadioButton
    Private WithEvents optNula As OpstRadioButton = New OpstRadioButton

    Dim lblArtOd As Label = New Label
    Dim lblImeArtOd As Label = New Label
    Private WithEvents txtArtOd As TugaSifra = New TugaSifra("KatArt", 6, lblImeArtOd, Nothing)

    Dim lblArtDo As Label = New Label
    Dim lblImeArtdo As Label = New Label
    Private WithEvents txtArtDo As TugaSifra = New TugaSifra("KatArt", 6, lblImeArtdo, Nothing)

    Dim lblPodg As Label = New Label
    Dim lblImePodg As Label = New Label
    Private WithEvents txtPodg As TugaSifra = New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)

    Dim lblNaDatum As Label = New Label
    Private WithEvents chNaDatum As OpstCheckBox = New OpstCheckBox
    Dim lblDatum As Label = New Label
    Private WithEvents txtDatum As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblDanok As Label = New Label
    Private WithEvents chDanok As OpstCheckBox = New OpstCheckBox

    Dim grboxSelect As GroupBox = New GroupBox
    Dim grboxKoiArt As GroupBox = New GroupBox
    Dim grboxKojaCena As GroupBox = New GroupBox
    Private WithEvents rbKatal As OpstRadioButton = New OpstRadioButton
    Private WithEvents rbNPSCena As OpstRadioButton = New OpstRadioButton
    Private WithEvents rbNabCena As OpstRadioButton = New OpstRadioButton
    Private WithEvents rbCenaNsl1 As OpstRadioButton = New OpstRadioButton
    Private WithEvents rbCenaNsl2 As OpstRadioButton = New OpstRadioButton
    Private WithEvents rbCenaNsl3 As OpstRadioButton = New OpstRadioButton
    Private WithEvents rbCenaSpe As OpstRadioButton = New OpstRadioButton
    Private WithEvents rbPoslNab As OpstRadioButton = New OpstRadioButton

    Dim lblSifBoja As Label = New Label
    Dim lblImeBoja As Label = New Label
    Public WithEvents txtSifBoja As TugaSifra = New TugaSifra("Boja", 4, lblImeBoja, GreskaProv)
    Dim lblSifVel As Label = New Label
    Dim lblImeVel As Label = New Label
    Private WithEvents txtSifVel As TugaSifra = New TugaSifra("Velicina", 3, lblImeVel, Nothing)

    Dim lblPecEtik As Label = New Label
    Private WithEvents chPecEtik As OpstCheckBox = New OpstCheckBox
    Dim lblKolicPoZaliha As Label = New Label
    Private WithEvents chKolicPoZaliha As OpstCheckBox = New OpstCheckBox
    Dim lblBrEtik As Label = New Label
    Private WithEvents txtBrEtik As WTrgP.NumTextBox = New NumTextBox("+0")

    Dim grboxKojaEtiketa As GroupBox = New GroupBox

    Private WithEvents opt As OpstRadioButton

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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PodgZalPoKontBr
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgZalPoKontBr"

    End Sub

End Class
