Partial Class ObrImportDok
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider
    Private grboxOsn As New GroupBox
    Private WithEvents cmdPrik As New Button
    Private lblDatum As New Label
    Private txtDatum As New DatumTextBox
    Private lblServer As New Label
    Private WithEvents txtServer As New OpstTextBox
    Private lblTabela As New Label
    Private WithEvents txtTabela As New OpstTextBox
    Private lblBaza As New Label
    Private WithEvents txtBaza As New OpstTextBox
    Private dirBrowser As New SaveFileDialog
    Private lblSifOe As New Label
    Private lblSifDok As New Label
    Private lblImeDok As New Label
    Private lblBrDok As New Label
    Private WithEvents txtSifOE As New NumTextBox
    Private WithEvents txtSifDok As New NumTextBox
    Private WithEvents txtBrDok As New NumTextBox
    Private lblBrojacDobri As New Label
    Private lblBrojacDobriDok As New Label
    Private lblBrojacDobriStav As New Label
    Private lblBrojacLosi As New Label
    Private lblBrojacLosiDok As New Label
    Private lblBrojacLosiStav As New Label
    Private lblTekDok As New Label
    Private grboxOpcii As New GroupBox
    Private grboxDok As New GroupBox
    Private WithEvents btnOdDat As New OpstRadioButton
    Private WithEvents btnOnLine As New OpstRadioButton

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
    End Sub

End Class
