Partial Class ObrVrziKatSerKlas
    Inherits ObrOpst

    ' UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    Private GreskaProv As New ErrorProvider()
    Private lblSifra_Oe As New System.Windows.Forms.Label()
    Private lblImeOrg As New System.Windows.Forms.Label()
    Private WithEvents txtSifra_Oe As New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv)
    Private lblBrojDok As New System.Windows.Forms.Label()
    Private WithEvents txtBrojDok As New OpstTextBox()

    Private lblSifra_Dok As New System.Windows.Forms.Label()
    Private lblImeDok As New System.Windows.Forms.Label()
    Private WithEvents txtSifra_Dok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
End Class
