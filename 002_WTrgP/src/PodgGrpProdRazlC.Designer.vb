Partial Class PodgGrpProdRazlC

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblOrgEd As New Label()
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblch As New Label
    Private WithEvents optBrand As New OpstRadioButton
    Private WithEvents optPodg As New OpstRadioButton
    Private WithEvents optGr As New OpstRadioButton
    Private WithEvents optPod1 As New OpstRadioButton
    Private WithEvents optPod2 As New OpstRadioButton
    Private WithEvents optPod3 As New OpstRadioButton
    Private WithEvents optPod4 As New OpstRadioButton
    Private WithEvents optPod5 As New OpstRadioButton
    Private WithEvents optPod6 As New OpstRadioButton
    Private WithEvents optPod7 As New OpstRadioButton
    Private WithEvents optDob As New OpstRadioButton
    Private WithEvents chNegSm As New OpstCheckBox
    Private WithEvents opt1Cifra As New OpstRadioButton, opt2Cifra As New OpstRadioButton, opt3Cifra As New OpstRadioButton
    Private WithEvents chPoKrsLst As New OpstCheckBox
    Private grboxOpt As New GroupBox

    Private lblTipDokProd As New Label
    Private lstTipDokProd As New OpstChkListBox
    Private lblVal As New Label
    Private lblImeVal As New Label
    Private WithEvents txtVal As New TugaSifra("KrsLista", 3, lblImeVal, Nothing)

End Class
