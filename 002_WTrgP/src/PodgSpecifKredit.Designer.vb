Partial Class PodgSpecifKredit

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Dim GreskaProv As ErrorProvider = New ErrorProvider
    Dim lblSifOE As Label = New Label()
    Dim lblImeOE As Label = New Label()
    Dim lblDatum As Label = New Label()
    Dim lblSifra_kor As Label = New Label()
    Dim lblImeKor As Label = New Label()
    Dim lblDatum_Kredit_od As Label = New Label()
    Dim lblDatum_Kredit_Do As Label = New Label()
    Private WithEvents txtSifOE As TugaSifra = New TugaSifra("OrgEd", 3, lblImeOE, Nothing)
    Private WithEvents txtSifra_Kor As TugaSifra = New TugaSifra("KartKor", 8, lblImeKor, Nothing)
    Private WithEvents txtDatumOd As DatumTextBox = New DatumTextBox
    Private WithEvents txtDatumDo As DatumTextBox = New DatumTextBox
    Private grboxOsn As System.Windows.Forms.GroupBox = New System.Windows.Forms.GroupBox
    Private lblLstStatus As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents lstStatus As OpstChkListBox = New OpstChkListBox
    Private lblLstStatusZatv As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents lstStatusZatv As OpstChkListBox = New OpstChkListBox
    Private lblNacin_Presm As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents txtNacin_presm As NumTextBox = New NumTextBox
    Private lblTipOpom As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents lstTipOpom As OpstChkListBox = New OpstChkListBox

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        '
        'PodgSpecifKredit
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgSpecifKredit"

    End Sub

End Class
