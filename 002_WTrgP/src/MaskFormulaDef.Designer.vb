Partial Class MaskFormulaDef
    Inherits MaskOpst

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblSifra As New System.Windows.Forms.Label
    Private lblIme As New System.Windows.Forms.Label
    Private lblFormula1 As New System.Windows.Forms.Label
    Private lblDaliZaok As New System.Windows.Forms.Label
    Private lblBrDecimali As New System.Windows.Forms.Label
    Private lblopis As New System.Windows.Forms.Label
    Private WithEvents txtIme As New StrTextBox(40, "", False, GreskaProv)
    Private WithEvents txtFormula1 As New OpstTextMultBox("")
    Private WithEvents txtDaliZaok As New StrTextBox(1, "DN", True, Nothing)
    Private WithEvents txtBrDecimali As New StrTextBox(5, "", True, Nothing)
    Private WithEvents cmdProveri As New System.Windows.Forms.Button
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private WithEvents txtSifra As Kluc

#Region " Windows Form Designer generated code "

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        '
        'MaskFormulaDef
        '
        Me.Text = "MaskFormulaDef"

    End Sub

#End Region

End Class
