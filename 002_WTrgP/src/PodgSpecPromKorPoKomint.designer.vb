Partial Class PodgSpecPromKorPoKomint
    Inherits WTrgP.PodgOpst

    Private lblZBrand As New System.Windows.Forms.Label
    Private WithEvents lstZBrand As New OpstTugaComboBox("DrgPodel1", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private lblADrugo1 As New System.Windows.Forms.Label
    Private WithEvents lstADrugo1 As New OpstTugaComboBox("Drugo1", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private lblADrugo2 As New System.Windows.Forms.Label
    Private WithEvents lstADrugo2 As New OpstTugaComboBox("Drugo2", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private lblADrugo3 As New System.Windows.Forms.Label
    Private WithEvents lstADrugo3 As New OpstTugaComboBox("Drugo3", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private lblADrugo4 As New System.Windows.Forms.Label
    Private WithEvents lstADrugo4 As New OpstTugaComboBox("Drugo4", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private lblADrugo5 As New System.Windows.Forms.Label
    Private WithEvents lstADrugo5 As New OpstTugaComboBox("Drugo5", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private lblADrugo6 As New System.Windows.Forms.Label
    Private WithEvents lstADrugo6 As New OpstTugaComboBox("Drugo6", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private lblADrugo7 As New System.Windows.Forms.Label
    Private WithEvents lstADrugo7 As New OpstTugaComboBox("Drugo7", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private lblOd As New System.Windows.Forms.Label
    Private lblDo As New System.Windows.Forms.Label
    Private WithEvents txtOd As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblch As New System.Windows.Forms.Label
    Private lblArt As New System.Windows.Forms.Label
    Private lblImeArt As New System.Windows.Forms.Label
    Private WithEvents txtArt As New WTrgP.TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo As New System.Windows.Forms.Label
    Private lblImeArtDo As New System.Windows.Forms.Label
    Private WithEvents txtArtDo As New WTrgP.TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblOper As New System.Windows.Forms.Label
    Private lblImeOper As New System.Windows.Forms.Label
    Private WithEvents txtOper As New WTrgP.TugaSifra("Operatori", 6, lblImeOper, Nothing)
    Private lblGrpKasa As New System.Windows.Forms.Label
    Private WithEvents txtGrp_Kasa As New WTrgP.NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblBrKasa As New System.Windows.Forms.Label
    Private WithEvents txtBrKasa As New WTrgP.NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblSifra_Nac As New System.Windows.Forms.Label
    Private WithEvents lstSifra_Nac As New OpstTugaComboBox("NacPlak", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private lblKart As New System.Windows.Forms.Label
    Private lblImeKor As New System.Windows.Forms.Label
    Private WithEvents txtKart As New WTrgP.TugaSifra("KartKor", TekParam.KartKor_Dolz_Sifra, lblImeKor, Nothing)
    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New WTrgP.TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblPodg As New System.Windows.Forms.Label
    Private WithEvents lstPodg As New OpstTugaComboBox("Podgrupi", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private lblGrupa As New System.Windows.Forms.Label
    Private WithEvents lstGrupa As New OpstTugaComboBox("Grupi", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private lblBrend As New System.Windows.Forms.Label
    Private WithEvents lstBrend As New OpstTugaComboBox("DrgPodel", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private lblchAkt As New System.Windows.Forms.Label
    Private chSiteAkt As New OpstCheckBox
    Private lblDatAkt As New System.Windows.Forms.Label
    Private WithEvents txtDatAkt As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatAktDo As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblTipKor As New System.Windows.Forms.Label
    Private lblImeTipKor As New System.Windows.Forms.Label
    Private WithEvents txtTipKor As New WTrgP.TugaSifra("TipKartKor", 2, lblImeTipKor, Nothing)
    Private GreskaProv As New System.Windows.Forms.ErrorProvider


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

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgSpecPromKor"

    End Sub

End Class
