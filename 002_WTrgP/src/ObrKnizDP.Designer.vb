Partial Public Class ObrKnizDP
    Inherits ObrOpst

    Private WithEvents txtBrDokDo As NumTextBox
    Private WithEvents txtBrDokOd As NumTextBox
    Private WithEvents txtGrOrgEd As TugaSifra
    Private WithEvents txtBrNalDo As NumTextBox
    Private WithEvents txtOrgEd As TugaSifra
    Private WithEvents cmdOtv As System.Windows.Forms.Button
    Private WithEvents txtBrNal As NumTextBox
    Private WithEvents txtDatOd As DatumTextBox
    Private WithEvents txtDatDo As DatumTextBox
    Private WithEvents txtSifNal As TugaSifra
    Private GreskaProv As System.Windows.Forms.ErrorProvider
    Private lblSifNal As System.Windows.Forms.Label
    Private lblImeNal As System.Windows.Forms.Label
    Private lblOrgEd As System.Windows.Forms.Label
    Private lblImeOrgEd As System.Windows.Forms.Label
    Private lblGrOrgEd As System.Windows.Forms.Label
    Private lblImeGrOrgEd As System.Windows.Forms.Label
    Private lblBrDokOd As System.Windows.Forms.Label
    Private lblDatOd As System.Windows.Forms.Label
    Private lblPrazen As System.Windows.Forms.Label
    Private lblBrNal As System.Windows.Forms.Label
    Private lblBrNalDo As System.Windows.Forms.Label
    Private lblZatvNal As System.Windows.Forms.Label
    Private chZatvNal As OpstCheckBox
    Private grboxOtv As System.Windows.Forms.GroupBox

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Form Designer generated code "
    Dim components As System.ComponentModel.IContainer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub
#End Region
End Class
