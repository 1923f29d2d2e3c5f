Partial Class ObrPrifaten

    'UserControl overrides dispose to clean up the component list.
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
        components = New System.ComponentModel.Container()
    End Sub

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblSifra_Oe As New System.Windows.Forms.Label
    Private lblImeOe As New System.Windows.Forms.Label
    Private WithEvents txtSifra_Oe As New WTrgP.TugaSifra("OrgEd", lblImeOe, GreskaProv, True)
    Private lblSifra_Dok As New System.Windows.Forms.Label
    Private lblImeDok As New System.Windows.Forms.Label
    Private WithEvents txtSifra_Dok As New WTrgP.TugaSifra("TipDok", lblImeDok, GreskaProv, True)
    Private lblDatDo As New System.Windows.Forms.Label
    Private WithEvents txtDatDo As New WTrgP.DatumTextBox
    Private lblPredlozi As New System.Windows.Forms.Label
    Private WithEvents cmdPredlozi As New System.Windows.Forms.Button
    Private WithEvents lblPrikDok As New System.Windows.Forms.LinkLabel
    Private lblRaspredeleni As New System.Windows.Forms.Label
    Private chRaspredeleni As New WTrgP.OpstCheckBox
    Private lblNeraspredeleni As New System.Windows.Forms.Label
    Private chNeraspredeleni As New WTrgP.OpstCheckBox
    Private WithEvents txtOk As New WTrgP.OpstTextBox
    Private WithEvents txtCelBr As New WTrgP.OpstTextBox
    Private WithEvents txtDatDok As New WTrgP.OpstTextBox
    Private WithEvents txtKomint As New WTrgP.OpstTextBox
    Private WithEvents txtImeKup As New WTrgP.OpstTextBox
    Private WithEvents txtMesto As New WTrgP.OpstTextBox
    Private WithEvents txtImaDodatna As New WTrgP.OpstTextBox
    Private WithEvents txtIznos As New WTrgP.NumTextBox(HorizontalAlignment.Right)
    Private WithEvents txtSifOe As New WTrgP.OpstTextBox
    Private WithEvents txtSifDok As New WTrgP.OpstTextBox
    Private WithEvents txtBrDok As New WTrgP.OpstTextBox
    Private grBoxOsn As New System.Windows.Forms.GroupBox
    Private WithEvents lstFra As WTrgP.NasLstEd
    Private WithEvents bTimer As System.Windows.Forms.Timer

End Class
