Partial Class ObrKonfigIzm
    Inherits ObrOpst

    'UserControl1 overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If

        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private GreskaProv As New ErrorProvider
    Private lblPole, lblDataType, lblVrednostNum, lblVrednost As New Label
    Private lblAkcija, lblGolemina As New Label
    Private WithEvents txtPole As New System.Windows.Forms.TextBox
    Private WithEvents cboDataType As New OpstComboBox(ComboBoxStyle.DropDown, False)
    Private WithEvents txtGolemina As New System.Windows.Forms.TextBox
    Private WithEvents txtVrednost As New TextBox
    Private WithEvents txtAkcija As New StrTextBox(1, "DN", False, GreskaProv)
    Private lblInicDat As New Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

End Class
