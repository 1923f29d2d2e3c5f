Partial Class ObrKonfDat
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
    Private lblDelovGod As New System.Windows.Forms.Label
    Private lblZatvoreno_Do, lblIdni_Denovi_Nal, lblIdni_Denovi_Dok, lblIdni_Denovi_Nar As New Label
    Private WithEvents txtDelovGod As New DatumTextBox
    Private WithEvents txtZatvoreno_Do As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtIdni_Denovi_Nal As New NumTextBox
    Private WithEvents txtIdni_Denovi_Dok As New NumTextBox
    Private WithEvents txtIdni_Denovi_Nar As New NumTextBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

End Class
