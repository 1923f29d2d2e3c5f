Partial Class PodgRuti
    Inherits PodgOpst

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblGPat As New System.Windows.Forms.Label
    Private lblImeGPat As New System.Windows.Forms.Label
    Private WithEvents txtGrPat As New TugaSifra("GrPat", 6, lblImeGPat, True, Nothing)
    Private lblSifra_Pat As New System.Windows.Forms.Label
    Private lblImePat As New System.Windows.Forms.Label
    Private WithEvents txtSifra_Pat As New TugaSifra("Patnici", 6, lblImePat, True, Nothing)
    Private lblDatOd As New System.Windows.Forms.Label
    Private lblDatDo As New System.Windows.Forms.Label
    Private WithEvents txtDatOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblChSiteDatumi As New System.Windows.Forms.Label
    Private WithEvents chSiteDatumi As New OpstCheckBox
    Private lblChRazlProdMest As New System.Windows.Forms.Label
    Private WithEvents ChRazlProdMest As New OpstCheckBox
    Private lblDenOdNedela As New System.Windows.Forms.Label
    Private lblDodDenOdNedela As New System.Windows.Forms.Label
    Private WithEvents txtDenOdNedela As New StrTextBox(1, "1234567 ", False, GreskaProv)
    Private lblPod1 As New System.Windows.Forms.Label
    Private lblImePod1 As New System.Windows.Forms.Label
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Private lblChPod1 As New System.Windows.Forms.Label
    Private WithEvents chKPod1 As New OpstCheckBox
    Private lblKompaktno As New System.Windows.Forms.Label
    Private WithEvents ChKompaktno As New OpstCheckBox
    Private lblPoseteni As New System.Windows.Forms.Label
    Private lblOpisPoseteni As New System.Windows.Forms.Label
    Private lblImeVal As New System.Windows.Forms.Label
    Private lblSifVal As New System.Windows.Forms.Label
    Private lblKurs As New System.Windows.Forms.Label
    Private WithEvents txtPoseteni As New StrTextBox(1, "SDN", False, GreskaProv)
    Private WithEvents txtSifVal As New TugaSifra("KrsLista", 3, lblImeVal, GreskaProv)
    Private WithEvents txtKurs As New NumTextBox
    Private optPatnik As New OpstRadioButton
    Private optDatum As New OpstRadioButton
    Private groupGrpBy As New System.Windows.Forms.GroupBox
    Private lblChSoVrednosti As New System.Windows.Forms.Label
    Private WithEvents ChSoVrednosti As New OpstCheckBox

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
        'PodgRuti
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgRuti"

    End Sub

End Class
