Partial Class ObrImpExcelDMPredPriem
    Inherits ObrOpst

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    Dim GreskaProv As New System.Windows.Forms.ErrorProvider
    Dim lblArt As New System.Windows.Forms.Label
    Dim dirBrowser As New System.Windows.Forms.OpenFileDialog
    Private WithEvents cmdImportNew As New System.Windows.Forms.Button
    Dim grboxOpc As New System.Windows.Forms.GroupBox
    Dim lblNestoGledaj As New System.Windows.Forms.Label
    Dim lbltxtNestoGledaj As New System.Windows.Forms.Label
    Dim lblBrojac As New System.Windows.Forms.Label
    Dim lbltxtBrojac As New System.Windows.Forms.Label
    Dim lblPateka As New System.Windows.Forms.Label
    Dim lblSifra_oe As New System.Windows.Forms.Label
    Dim lblSifra_nar As New System.Windows.Forms.Label
    Dim lblBroj_nar As New System.Windows.Forms.Label
    Dim lblImeDok As New System.Windows.Forms.Label
    Dim lblImeOrg As New System.Windows.Forms.Label
    Private WithEvents txtPatekaExcel As New OpstTextBox
    Friend WithEvents txtSifra_oe As New TugaSifra("OrgEd", 3, lblImeOrg, Nothing)
    Friend WithEvents txtSifra_nar As New TugaSifra("TipNarac", 3, lblImeDok, GreskaProv)
    Friend WithEvents txtBroj_nar As New NumTextBox
    Private WithEvents cmdBrowFile As New System.Windows.Forms.Button
    Dim lblSifKup As New System.Windows.Forms.Label
    Dim lblImeSifKup As New System.Windows.Forms.Label
    Dim txtSifKup As New OpstTextBox

End Class
