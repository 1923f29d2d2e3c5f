Partial Class ObrStatNar
#Region "Windows Form Designer generated code "
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblSifra_Oe As New System.Windows.Forms.Label
    Private lblImeOe As New System.Windows.Forms.Label
    Private WithEvents txtSifra_Oe As New TugaSifra("OrgEd", lblImeOe, GreskaProv, True)
    Private lblSifra_Nar As New System.Windows.Forms.Label
    Private lblImeNar As New System.Windows.Forms.Label
    Private WithEvents txtSifra_Nar As New TugaSifra("TipNarac", lblImeNar, GreskaProv, True)
    Private lblDatOd As New System.Windows.Forms.Label
    Private WithEvents txtDatOd As New DatumTextBox
    Private WithEvents txtDatDo As New DatumTextBox
    Private lblPredlozi As New System.Windows.Forms.Label
    Private WithEvents cmdPredlozi As New System.Windows.Forms.Button
    Private WithEvents lblPrikDok As New System.Windows.Forms.LinkLabel
    Private WithEvents txtOk As New OpstTextBox
    Private WithEvents txtCelBr As New OpstTextBox
    Private WithEvents txtDatNar As New OpstTextBox
    Private WithEvents txtKomint As New OpstTextBox
    Private WithEvents txtImeKup As New OpstTextBox
    Private WithEvents txtMesto As New OpstTextBox
    Private WithEvents txtIznos As New NumTextBox(System.Windows.Forms.HorizontalAlignment.Right)
    Private WithEvents txtSifOe As New OpstTextBox
    Private WithEvents txtSifNar As New OpstTextBox
    Private WithEvents txtBrNar As New OpstTextBox
    Private lblSamoTekKor As New System.Windows.Forms.Label
    Private WithEvents chSamoTekKor As New OpstCheckBox
    Private grBoxOsn As New System.Windows.Forms.GroupBox
    Private WithEvents cmdIzv As New System.Windows.Forms.Button

    Private WithEvents lstNaracki As NasLstEd

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub
#End Region
End Class
