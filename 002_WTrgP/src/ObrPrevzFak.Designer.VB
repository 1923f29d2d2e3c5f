Partial Class ObrPrevzFak
    Inherits WTrgP.ObrOpst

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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private WithEvents cmdPrik As New System.Windows.Forms.Button
    Private lblDatum As New System.Windows.Forms.Label
    Private txtDatum As New DatumTextBox
    Private lblOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgOd As New OpstTextBox
    Private WithEvents txtOrgDo As New OpstTextBox
    Private lblPateka As New System.Windows.Forms.Label
    Private WithEvents txtPatekaDBF As New OpstTextBox
    Private lblTabeli As New System.Windows.Forms.Label
    Private WithEvents txtFakt As New OpstTextBox
    Private WithEvents txtStav As New OpstTextBox

End Class
