Partial Class MaskFiskProm

    Private lblSifra_Oe As New Label
    Private lblImeOrg As New Label
    Private lblDatum_Dok As New Label
    Private lblTar1 As New Label
    Private lblTar2 As New Label
    Private lblTar0 As New Label
    Private lblGotovina As New Label
    Private lblCek As New Label
    Private lblKredit As New Label
    Private lblPosn1 As New Label
    Private lblPosn2 As New Label
    Private lblBrKasa As New Label
    Private lblBr_Smetki As New Label
    Private lblLinii As New Label
    Private lblPromet As New Label
    Private lblPredadeno As New Label
    Private lblPocetno As New Label
    Private lblOstVoKasa As New Label
    Private lblDr_Izlezi As New Label
    Private lblVnTrgKn As New Label
    Private lblOpisVnTrgKn As New Label
    Private lblDanok1 As New Label
    Private lblPresmDanok1 As New Label
    Private lblDanok2 As New Label
    Private lblPresmDanok2 As New Label
    Private WithEvents txtDanok1 As New NumTextBox
    Private WithEvents txtDanok2 As New NumTextBox
    Private GreskaProv As New ErrorProvider
    Private WithEvents txtSifra_Oe As New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv)
    Private WithEvents txtDatum_Dok As New DatumTextBox
    Private WithEvents txtBrKasa As New NumTextBox
    Private WithEvents txtTar1 As New NumTextBox
    Private WithEvents txtTar2 As New NumTextBox
    Private WithEvents txtTar0 As New NumTextBox
    Private WithEvents txtGotovina As New NumTextBox
    Private WithEvents txtCek As New NumTextBox
    Private WithEvents txtKredit As New NumTextBox
    Private WithEvents txtPosn1 As New NumTextBox
    Private WithEvents txtPosn2 As New NumTextBox
    Private WithEvents txtBr_Smetki As New NumTextBox
    Private WithEvents txtLinii As New NumTextBox
    Private WithEvents txtPromet As New NumTextBox
    Private WithEvents txtPredadeno As New NumTextBox
    Private WithEvents txtPocetno As New NumTextBox
    Private WithEvents txtOstVoKasa As New NumTextBox
    Private WithEvents txtDr_Izlezi As New NumTextBox
    Private WithEvents chkVnTrgKn As New OpstCheckBox
    Private grboxOsn As New GroupBox
    Private grboxDrPod As New GroupBox
    Private grboxOpc As New GroupBox
    Private grboxPodelba As New GroupBox

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskKObj
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskKObj"

    End Sub

End Class
