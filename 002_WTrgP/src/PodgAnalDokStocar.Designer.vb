Imports WTrgP.ModPrv
Partial Class PodgAnalDokStocar
    Inherits WTrgP.PodgOpst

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

    Private WithEvents optPoKategorii As WTrgP.OpstRadioButton
    Private WithEvents optPoOrged As WTrgP.OpstRadioButton
    Private WithEvents txtBrDokOd As WTrgP.OpstTextBox
    Private WithEvents txtDatumOd As WTrgP.DatumTextBox
    Private WithEvents optDetalno As WTrgP.OpstRadioButton
    Private WithEvents optIzlez As WTrgP.OpstRadioButton
    Private WithEvents optVlez As WTrgP.OpstRadioButton
    Private WithEvents txtDatumDo As WTrgP.DatumTextBox
    Private WithEvents txtBrDokDo As WTrgP.OpstTextBox
    Private WithEvents optSite As WTrgP.OpstRadioButton
    Private WithEvents txtSifDok As WTrgP.TugaSifra
    Private lblDatum_Od As System.Windows.Forms.Label
    Private lblDatum_Do As System.Windows.Forms.Label
    Private lblSifra_Oe As System.Windows.Forms.Label
    Private lblSifra_Div As System.Windows.Forms.Label
    Private lblSifra_TrosM As System.Windows.Forms.Label
    Private lblSifra_Rab As System.Windows.Forms.Label
    Private lblSifra_Mas As System.Windows.Forms.Label
    Private lblSif_Oper As System.Windows.Forms.Label
    Private lblImeOe As System.Windows.Forms.Label
    Private lblImeDiv As System.Windows.Forms.Label
    Private lblImeTrosM As System.Windows.Forms.Label
    Private lblImeRab As System.Windows.Forms.Label
    Private lblImeMas As System.Windows.Forms.Label
    Private lblImeOper As System.Windows.Forms.Label
    Private txtOrged As TugaSifra
    Private txtSifraDiv As TugaSifra
    Private txtSifraTrosM As TugaSifra
    Private lblOpisDok As System.Windows.Forms.Label
    Private lblSifDok As System.Windows.Forms.Label
    Private lblBrDok As System.Windows.Forms.Label
    Private lblch As System.Windows.Forms.Label
    Private chSite As WTrgP.OpstCheckBox
    Private grbox As System.Windows.Forms.GroupBox
    Private grboxPrik As System.Windows.Forms.GroupBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

End Class
