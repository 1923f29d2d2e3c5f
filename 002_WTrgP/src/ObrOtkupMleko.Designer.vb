Partial Class ObrOtkupMleko
    Inherits ObrOpst

#Region "Dispose"
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region
#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#End Region

    Private WithEvents lstStavki As NasLstEd

    Private GreskaProv As New ErrorProvider
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private WithEvents cmdPrik As New System.Windows.Forms.Button

    Private lblDatum As New System.Windows.Forms.Label
    Private WithEvents txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, False)
    Private lblSifArt As New System.Windows.Forms.Label
    Private lblImeArt As New System.Windows.Forms.Label
    Private WithEvents txtSifraArt As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv, False)
    Private txtImeKup As New OpstTextBox
    Private WithEvents txtSifraKup As New TugaSifra("Komint", 6, txtImeKup, Nothing)
    Private txtKolicina As New NumTextBox(HorizontalAlignment.Right)
    Private txtDokrID As New OpstTextBox
    Private txtBrDok As New OpstTextBox
    Private txtCepnat As New OpstTextBox

    Private lblDrugo1 As New System.Windows.Forms.Label
    Private lblIme_1 As New System.Windows.Forms.Label
    Private WithEvents txtDrugo1 As New OpstTugaComboBox("KDrugo1", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)

    Private lblSumaKolic As New System.Windows.Forms.Label
    Private lblImeSumaKolic As New System.Windows.Forms.Label
End Class
