Partial Class ObrFinVoGstav
    Inherits WTrgP.ObrOpst

    Private WithEvents txtBrNal As NumTextBox
    Private WithEvents txtSifNal As TugaSifra
    Private WithEvents txtSifDok As TugaSifra
    Private WithEvents txtBrDokDo As NumTextBox
    Private WithEvents txtDatDo As DatumTextBox
    Private WithEvents txtOrgEd As TugaSifra
    Private WithEvents txtDatOd As DatumTextBox
    Private WithEvents txtBrDokOd As NumTextBox

    Private GreskaProv As System.Windows.Forms.ErrorProvider
    Private lblOrgEd As System.Windows.Forms.Label
    Private lblImeOrgEd As System.Windows.Forms.Label
    Private lblSifDok As System.Windows.Forms.Label
    Private lblImeDok As System.Windows.Forms.Label
    Private lblSifNal As System.Windows.Forms.Label
    Private lblImeNal As System.Windows.Forms.Label
    Private lblBrDokOd As System.Windows.Forms.Label
    Private lblDatOd As System.Windows.Forms.Label
    Private lblBrNal As System.Windows.Forms.Label
    Private lblPrazen As System.Windows.Forms.Label
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

End Class
