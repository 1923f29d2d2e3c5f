Partial Class ObrDnevenExport
    Inherits ObrOpst

    Private WithEvents txtOrgEd As TugaSifra
    Private WithEvents optXML As OpstRadioButton
    Private WithEvents txtBrDokOd, txtBrDokDo As NumTextBox
    Private WithEvents grboxOpt As GroupBox
    Private WithEvents chkPrik_i_na_Ekran As OpstCheckBox
    Private WithEvents txtSifDok As TugaSifra
    Private WithEvents txtSifKup As TugaSifra
    Private WithEvents optDBF As OpstRadioButton
    Private WithEvents txtDatOd As DatumTextBox
    Private WithEvents txtDatDo As DatumTextBox
    Private lblSifKup, lblImeKup, lblOrgEd, lblImeOrgEd As Label
    Private lblSifDok, lblImeDok, lblBrDokOd, lblDatOd As Label
    Private grboxFile As GroupBox
    Private lblExcelArt As Label
    Private txtExcelArt As OpstTextBox
    Private lblExcelDok As Label
    Private txtExcelDok As OpstTextBox
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

End Class
