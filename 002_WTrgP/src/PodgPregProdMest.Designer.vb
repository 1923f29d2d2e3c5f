Partial Class PodgPregProdMest
    Inherits WTrgP.PodgOpst

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblSifMst As New System.Windows.Forms.Label
    Private lblImeMst As New System.Windows.Forms.Label
    Private WithEvents txtSifMest As New TugaSifra("ProdMest", 6, lblImeMst, Nothing, True)

    'variabli za centrite za cost-account
    Private lblSifMstOd As New System.Windows.Forms.Label
    Private lblImeMstOd As New System.Windows.Forms.Label
    Private lblSifMstDo As New System.Windows.Forms.Label
    Private lblImeMstDo As New System.Windows.Forms.Label
    Private WithEvents txtSifMestOd As New TugaSifra("ProdMest", 6, lblImeMstOd, Nothing, True)
    Private WithEvents txtSifMestDo As New TugaSifra("ProdMest", 6, lblImeMstDo, Nothing, True)

    Private lblSif_TipProdM As New System.Windows.Forms.Label
    Private WithEvents lstSif_TipProdM As New OpstTugaComboBox("TipProdMesto", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private lblKom As New System.Windows.Forms.Label
    Private lblImeKom As New System.Windows.Forms.Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblSifra_Obj As New System.Windows.Forms.Label
    Private lblPosr As New System.Windows.Forms.Label
    Private lblImePosr As New System.Windows.Forms.Label
    Private WithEvents txtPosr As New TugaSifra("Komint", 6, lblImePosr, Nothing)
    Private lblServ As New System.Windows.Forms.Label
    Private lblImeServ As New System.Windows.Forms.Label
    Private WithEvents txtServ As New TugaSifra("Komint", 6, lblImeServ, Nothing)
    Private lblReg As New System.Windows.Forms.Label
    Private lblImeReg As New System.Windows.Forms.Label
    Private WithEvents txtReg As New TugaSifra("Gregion", 5, lblImeReg, Nothing)
    Private lblGrad As New System.Windows.Forms.Label
    Private lblImeGrad As New System.Windows.Forms.Label
    Private WithEvents txtGrad As New TugaSifra("Grad", 4, lblImeGrad, Nothing, True)
    Private optPoSifra As New OpstRadioButton
    Private optPoImeKom As New OpstRadioButton
    Private optPoReg As New OpstRadioButton
    Private optGrpPoKomint As New OpstRadioButton
    Private grboxPodr As New System.Windows.Forms.GroupBox
    Private lblOd As New System.Windows.Forms.Label
    Private lblDo As New System.Windows.Forms.Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblch As New System.Windows.Forms.Label
    Private WithEvents chVlez As New OpstCheckBox
    Private WithEvents chIzlez As New OpstCheckBox
    Private WithEvents chServis As New OpstCheckBox
    Private WithEvents chKontrola As New OpstCheckBox
    Private WithEvents chDrugo As New OpstCheckBox
    Private WithEvents chNabavka As New OpstCheckBox
    Private WithEvents chOtpis As New OpstCheckBox
    Private WithEvents chSporni As New OpstCheckBox
    Private WithEvents chRazres As New OpstCheckBox
    Private grboxOpt As New System.Windows.Forms.GroupBox
    Private WithEvents chAktivni As New OpstCheckBox
    Private WithEvents chOtpisani As New OpstCheckBox
    Private WithEvents chSporniMst As New OpstCheckBox
    Private WithEvents chNesporni As New OpstCheckBox
    Private grboxAktOtpis As New System.Windows.Forms.GroupBox
    Private grboxSporniNesporni As New System.Windows.Forms.GroupBox
    Private WithEvents chEtik As New OpstCheckBox
    Private grboxEtik As New System.Windows.Forms.GroupBox
    Private lblEtikBroj As New System.Windows.Forms.Label
    Private lblOpisEtikBroj As New System.Windows.Forms.Label
    Private WithEvents cmdEtikPecati As New System.Windows.Forms.Button
    Private WithEvents cmdEtikBrisi As New System.Windows.Forms.Button
    Private WithEvents optLager As New OpstRadioButton
    Private WithEvents optUpotr As New OpstRadioButton
    Private WithEvents optKajKomerc As New OpstRadioButton
    Private WithEvents optSite As New OpstRadioButton
    Private grboxKoiFriz As New System.Windows.Forms.GroupBox
    Private lblBrDok As New System.Windows.Forms.Label
    Private WithEvents txtBrDok As New NumTextBox
    Private lblLMarg As New System.Windows.Forms.Label
    Private WithEvents txtLMarg As New NumTextBox
    Private lblBrEtik As New System.Windows.Forms.Label
    Private WithEvents txtBrEtik As New NumTextBox
    Private lblPrikAdr As New System.Windows.Forms.Label
    Private WithEvents chPrikAdr As New OpstCheckBox
    Private WithEvents optPregl As New OpstRadioButton
    Private WithEvents optPopLista As New OpstRadioButton
    Private lblTipKup As New System.Windows.Forms.Label
    Private lblImeKup As New System.Windows.Forms.Label
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)
    Private lblPod2 As New System.Windows.Forms.Label
    Private lblImePod2 As New System.Windows.Forms.Label
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Private lblGrKup As New System.Windows.Forms.Label
    Private WithEvents btnGrKup As New System.Windows.Forms.Button
    Private WithEvents wPopUpKomint As New NasPanelPopUpGrKomObj(5, 100, Nothing, Nothing, True, "M")
    Private pnlGrArtKup As New System.Windows.Forms.Panel
    Private lblPatnik As New System.Windows.Forms.Label
    Private lblImePat As New System.Windows.Forms.Label
    Private WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
    Private WithEvents chKomKomerc As New OpstCheckBox
    Private lblKomKomerc As New System.Windows.Forms.Label
    Private lblPrikBarKod As New System.Windows.Forms.Label
    Private chPrikBarKod As New OpstCheckBox
    Private WithEvents chPatOdDok As New OpstCheckBox
    Private lblPatOdDok As New System.Windows.Forms.Label
    Private lblPatnikZal As New System.Windows.Forms.Label
    Private lblImePatZal As New System.Windows.Forms.Label
    Private WithEvents txtPatZal As New TugaSifra("Patnici", 4, lblImePatZal, Nothing, True)

End Class
