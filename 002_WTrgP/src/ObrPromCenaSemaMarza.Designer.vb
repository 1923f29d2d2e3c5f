Partial Class ObrPromCenaSemaMarza
    Inherits ObrOpst

    Private GreskaProv As ErrorProvider = New ErrorProvider()
    Private lblGOrgEd As Label = New Label()
    Private lblGImeOrgEd As Label = New Label()
    Private WithEvents txtGOrgEd As TugaSifra = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblSifArtOd As Label = New Label()
    Private lblImeArtOd As Label = New Label()
    Private WithEvents txtSifArtOd As TugaSifra = New TugaSifra("KatArt", 6, lblImeArtOd, Nothing)
    Private lblSifArtDo As Label = New Label()
    Private lblImeArtDo As Label = New Label()
    Private WithEvents txtSifArtDo As TugaSifra = New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblSifPodgr As Label = New Label()
    Private lblImePodgr As Label = New Label()
    Private WithEvents txtSifPodgr As TugaSifra = New TugaSifra("Podgrupi", 6, lblImePodgr, Nothing)
    Private lblSifGr As Label = New Label()
    Private lblImeGr As Label = New Label()
    Private WithEvents txtSifGr As TugaSifra = New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblKto As Label = New Label()
    Private lblImeKto As Label = New Label()
    Private WithEvents txtKto As TugaSifra = New TugaSifra("Komint", 6, lblImeKto, Nothing)
    Private lblMinZgol As Label = New Label()
    Private WithEvents txtMinZgol As NumTextBox = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblMaxZgol As Label = New Label()
    Private WithEvents txtMaxZgol As NumTextBox = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)

    Private lblGrpMarza As Label = New Label()
    Private lblImeGrpMarza As Label = New Label()
    Private WithEvents txtGrpMarza As TugaSifra

#Region " Windows Form Designer generated code "
    'Required by the Windows Form Designer

    Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container

    End Sub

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
