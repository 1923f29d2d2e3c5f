Partial Class PodgIdKarton

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgRabNalog"

    End Sub
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblOrgEd As New Label()
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblSifraDok As New Label
    Private lblImeDok As New Label()
    Private WithEvents txtSifraDok As New TugaSifra("TipDok", 6, lblImeDok, GreskaProv)
    Private lblBrDok As New Label
    Private WithEvents txtBrDok As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblSifArtOd As New Label
    Private lblImeArtOd As New Label
    Private WithEvents txtSifArtOd As New TugaSifra("KatArt", 6, lblImeArtOd, Nothing)
    Private lblSifArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtSifArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblKolicPoDok As New Label
    Private chKolicPoDok As New OpstCheckBox
    Private lblDodStampac As New Label
    Private lblStampac As New Label

End Class
