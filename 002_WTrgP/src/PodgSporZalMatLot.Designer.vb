Partial Class PodgSporZalMatLot
    Inherits PodgOpst

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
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

    Private GreskaProv As New ErrorProvider()

    Private lblDatDo As Label = New Label()
    Private WithEvents txtDatDo As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblOrgEd As Label = New Label()
    Private lblImeOrgEd As Label = New Label()
    Private WithEvents txtOrgEd As TugaSifra = New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblArtOd As Label = New Label()
    Private lblImeArtOd As Label = New Label()
    Private WithEvents txtArtOd As TugaSifra = New TugaSifra("KatArt", 6, lblImeArtOd, Nothing)
    Private lblArtDo As Label = New Label()
    Private lblImeArtdo As Label = New Label()
    Private WithEvents txtArtDo As TugaSifra = New TugaSifra("KatArt", 6, lblImeArtdo, Nothing)
    Private lblSamoRazl As New Label()
    Private WithEvents chSamoRazl As New OpstCheckBox()
End Class
