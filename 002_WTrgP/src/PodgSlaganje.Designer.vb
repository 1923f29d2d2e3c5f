Partial Class PodgSlaganje
    Inherits PodgOpst

    Private WithEvents txtRazl As NumTextBox
    Private WithEvents chPoNal As OpstCheckBox

    Private WithEvents txtDatOd As DatumTextBox

    Private WithEvents chZbOrged As OpstCheckBox
    Private WithEvents txtGOrgEd As TugaSifra
    Private WithEvents txtDatDo As DatumTextBox
    Private WithEvents txtSlag As TugaSifra
    Private WithEvents txtOrgEd As TugaSifra

    Private GreskaProv As New ErrorProvider

    Private lblSlag As New Label
    Private lblImeSlag As New Label
    Private lblDatOd As New Label
    Private lblDatDo As New Label
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private lblChZbOrgEd As New Label
    Private lblPoNal As New Label
    Private lblRazl As New Label

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        'MaskTarifi
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub
End Class
