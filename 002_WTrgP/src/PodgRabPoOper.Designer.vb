Partial Class PodgRabPoOper
    Inherits WTrgP.PodgOpst

    Private GreskaProv As New ErrorProvider
    Private lblDatum_Od As New System.Windows.Forms.Label
    Private lblDatum_Do As New System.Windows.Forms.Label
    Private lblSifra_Oe As New System.Windows.Forms.Label
    Private lblSifra_Div As New System.Windows.Forms.Label
    Private lblSifra_TrosM As New System.Windows.Forms.Label
    Private lblSifra_Rab As New System.Windows.Forms.Label
    Private lblSifra_Mas As New System.Windows.Forms.Label
    Private lblSif_Oper As New System.Windows.Forms.Label

    Private lblImeOe As New System.Windows.Forms.Label
    Private lblImeDiv As New System.Windows.Forms.Label
    Private lblImeTrosM As New System.Windows.Forms.Label
    Private lblImeRab As New System.Windows.Forms.Label
    Private lblImeMas As New System.Windows.Forms.Label
    Private lblImeOper As New System.Windows.Forms.Label

    Private txtOrged As New TugaSifra("OrgEd", lblImeOe, GreskaProv, True)
    Private txtSifraDiv As New TugaSifra("Divizii", lblImeDiv, GreskaProv, True)
    Private txtSifraTrosM As New TugaSifra("TrosokMesto", lblImeTrosM, GreskaProv, True)
    Private txtSifraRab As New TugaSifra("Rabotnik", lblImeRab, GreskaProv, True)
    Private txtSifraMas As New TugaSifra("Masini", lblImeMas, GreskaProv, True)
    Private txtSifraOper As New TugaSifra("Operac", lblImeOper, GreskaProv, True)

    Private WithEvents txtDatumOd As New WTrgP.DatumTextBox
    Private WithEvents txtDatumDo As New WTrgP.DatumTextBox

    'Required by the Windows Form Designer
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
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

End Class
