Partial Class ObrStorno
    Inherits ObrOpst

#Region " Kontroli "
    Dim GreskaProv As New ErrorProvider

    Private lblSifOe As New Label
    Private lblSifDok As New Label
    Private lblBrojDok As New Label
    Private lblImeOe As New Label
    Private lblImeDok As New Label
    Private WithEvents txtSifOe As New TugaSifra("OrgEd", 3, lblImeOe, GreskaProv)
    Private WithEvents txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
    Private lblBrDok As New Label
    Private WithEvents txtBrDok As New NumTextBox(True)

    Private lblObjasni As New Label
    Private lblKomint As New Label
    Private lblOpisKomint As New Label
    Private lblIznos As New Label
    Private lblOpisIznos As New Label
    Private lblDatum As New Label
    Private txtOpisDatum As New DatumTextBox
    Private lblNovDatum As New Label
    Private txtNovDatum As New DatumTextBox
    Private lblEksteren As New Label
    Private WithEvents txtEksteren As New OpstTextBox
    Private lblStornoFinDok As New Label
    Private chStornoFinDok As New OpstCheckBox
    Private lblZabel As New Label
    Private WithEvents txtZabel As New StrTextBox(50, "", True, GreskaProv)

    Private lblStornoMagDokument As New Label
    Private chStornoMagDokument As New OpstCheckBox

    Private grboxOsn As New GroupBox
#End Region

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

End Class
