Partial Class PodgPreglVozila

    Private lblDatDo As System.Windows.Forms.Label
    Private lblZapSo As System.Windows.Forms.Label
    Private WithEvents txtDatDo As DatumTextBox
    Private WithEvents txtZapSO As StrTextBox
    Private lblDatOd As System.Windows.Forms.Label
    Private WithEvents txtDatOd As DatumTextBox
    Private lblSifra_Art_Od As System.Windows.Forms.Label
    Private lblIme_Art_Od As System.Windows.Forms.Label
    Private WithEvents txtSifra_Art_Od As TugaSifra
    Private lblSifra_Art_Do As System.Windows.Forms.Label
    Private lblIme_Art_Do As System.Windows.Forms.Label
    Private WithEvents txtSifra_Art_Do As TugaSifra
    Private lblDrugo1 As System.Windows.Forms.Label
    Private lblIme_1 As System.Windows.Forms.Label
    Private WithEvents txtDrugo1 As OpstTugaComboBox
    Private lblDrugo2 As System.Windows.Forms.Label
    Private lblIme_2 As System.Windows.Forms.Label
    Private WithEvents txtDrugo2 As OpstTugaComboBox
    Private lblDrugo3 As System.Windows.Forms.Label
    Private lblIme_3 As System.Windows.Forms.Label
    Private WithEvents txtDrugo3 As OpstTugaComboBox
    Private lblDrugo4 As System.Windows.Forms.Label
    Private WithEvents txtDrugo4 As OpstTugaComboBox
    Private lblIme_4 As System.Windows.Forms.Label
    Private lblSifra_drg As System.Windows.Forms.Label
    Private lblIme_drg As System.Windows.Forms.Label
    Private WithEvents txtSifra_drg As WTrgP.OpstTugaComboBox
    Private lblSifra_Drg1 As System.Windows.Forms.Label
    Private lblIme_drg1 As System.Windows.Forms.Label
    Private WithEvents txtSifra_Drg1 As WTrgP.OpstTugaComboBox
    Private WithEvents txtSifra_Kup As WTrgP.TugaSifra
    Private lblSifra_Kup As System.Windows.Forms.Label
    Private lblImeKup As System.Windows.Forms.Label
    Private WithEvents txtBrSasija As WTrgP.StrTextBox
    Private WithEvents txtSifra_Podg As WTrgP.OpstTugaComboBox
    Private lblSifra_podg As System.Windows.Forms.Label
    Private lblImePodg As System.Windows.Forms.Label
    Private WithEvents txtBrMotor As WTrgP.StrTextBox
    Private WithEvents txtGodProiz As WTrgP.StrTextBox
    Private WithEvents txtSifra_Gr As WTrgP.OpstTugaComboBox
    Private lblSifra_gr As System.Windows.Forms.Label
    Private lblImeGr As System.Windows.Forms.Label
    Private lblGodProiz As System.Windows.Forms.Label
    Private lblModGod As System.Windows.Forms.Label
    Private lblBrSasija As System.Windows.Forms.Label
    Private lblBrMotor As System.Windows.Forms.Label
    Private WithEvents txtModGod As WTrgP.StrTextBox

    'Form overrides dispose to clean up the component list.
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
        '
        'PodgPreglVozila
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgPreglVozila"

    End Sub

End Class
