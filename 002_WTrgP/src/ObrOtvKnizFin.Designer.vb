Partial Class ObrOtvKnizFin
    Inherits ObrOpst

    Private WithEvents txtDatDo As DatumTextBox
    Private WithEvents txtOrgEd As TugaSifra
    Private WithEvents txtDatOd As DatumTextBox
    Private WithEvents txtSifDok As TugaSifra
    Private WithEvents txtBrDokOd As NumTextBox
    Private WithEvents txtBrDokDo As NumTextBox

    Private GreskaProv As New ErrorProvider
    Private lblOrgEd As New Label, lblImeOrgEd As New Label
    Private lblSifDok As New Label, lblImeDok As New Label
    Private lblBrDokOd As New Label
    Private lblDatOd As New Label
    Private lblPrazen As New Label

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)

    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

End Class
