Partial Public Class obrRasknNorm
    Inherits ObrOpst

    Private WithEvents txtBrNal As WTrgP.NumTextBox
    Private WithEvents txtSifDok As WTrgP.TugaSifra
    Private WithEvents txtGrOrgEd As WTrgP.TugaSifra
    Private WithEvents txtDatDo As WTrgP.DatumTextBox
    Private WithEvents txtOrgEd As WTrgP.TugaSifra
    Private WithEvents txtBrDokOd As WTrgP.NumTextBox
    Private WithEvents txtDatOd As WTrgP.DatumTextBox
    Private WithEvents txtBrDokDo As WTrgP.NumTextBox
    Private GreskaProv As System.Windows.Forms.ErrorProvider
    Private lblOrgEd As System.Windows.Forms.Label
    Private lblImeOrgEd As System.Windows.Forms.Label
    Private lblGrOrgEd As System.Windows.Forms.Label
    Private lblImeGrOrgEd As System.Windows.Forms.Label
    Private lblSifDok As System.Windows.Forms.Label
    Private lblImeDok As System.Windows.Forms.Label
    Private lblBrDokOd As System.Windows.Forms.Label
    Private lblDatOd As System.Windows.Forms.Label
    Private lblPrazen As System.Windows.Forms.Label
    Private lblBrNal As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

End Class
