Partial Class PodgKorisnici
    Inherits WTrgP.PodgOpst

#Region " Component Designer generated code "

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgKorisnici"

    End Sub

#End Region

    Private GreskaProv As New ErrorProvider()

    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblGOrgEd As New System.Windows.Forms.Label
    Private lblGImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True)
    Private lblKomint As New System.Windows.Forms.Label
    Private lblImeKomint As New System.Windows.Forms.Label
    Private WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKomint)
    Private lblKomintDo As New System.Windows.Forms.Label
    Private lblImeKomintDo As New System.Windows.Forms.Label
    Private WithEvents txtKomintDo As New TugaSifra("Komint", 6, lblImeKomintDo)
    Private lblBezKomint As New System.Windows.Forms.Label
    Private lblImeBezKomint As New System.Windows.Forms.Label
    Private WithEvents txtBezKomint As New TugaSifra("Komint", 6, lblImeBezKomint)
    Private lblDaNe As New System.Windows.Forms.Label
    Private lblAktiven As New System.Windows.Forms.Label
    Private WithEvents txtAktiven As New StrTextBox(1, "DNS", False, GreskaProv)
    Private lblOd As New System.Windows.Forms.Label
    Private lblDo As New System.Windows.Forms.Label
    Private WithEvents txtOd As New DatumTextBox()
    Private WithEvents txtDo As New DatumTextBox()
    Private chSite As New OpstCheckBox
    Private lblCh As New System.Windows.Forms.Label
    Private lblPodr As New System.Windows.Forms.Label
    Private WithEvents lstPodr As New OpstListBox
    Private lblSamoPodzb As New System.Windows.Forms.Label
    Private WithEvents chSamoPodzb As New OpstCheckBox
    Private lblPocSost As New System.Windows.Forms.Label
    Private WithEvents chPocSost As New OpstCheckBox
    Private lblKor As New System.Windows.Forms.Label
    Private lblImeKor As New System.Windows.Forms.Label
    Private WithEvents txtKor As New TugaSifra("KartKor", TekParam.KartKor_Dolz_Sifra, lblImeKor)
    Private lblKorDo As New System.Windows.Forms.Label
    Private lblImeKorDo As New System.Windows.Forms.Label
    Private WithEvents txtKorDo As New TugaSifra("KartKor", TekParam.KartKor_Dolz_Sifra, lblImeKorDo)
    Private lblTipKor As New System.Windows.Forms.Label
    Private lblImeTipKor As New System.Windows.Forms.Label
    Private WithEvents txtTipKor As New TugaSifra("TipKartKor", 2, lblImeTipKor)
    Private lblIznos As New System.Windows.Forms.Label
    Private WithEvents txtIznosOd As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
    Private WithEvents optNe As New OpstRadioButton
    Private WithEvents optPoKom As New OpstRadioButton
    Private WithEvents optPoOrgEd As New OpstRadioButton
    Private WithEvents optPoDen As New OpstRadioButton
    Private grboxOpt As New GroupBox
    Private WithEvents chDatSka As New OpstCheckBox
    Private WithEvents chSifKor As New OpstCheckBox
    Private WithEvents chImeKor As New OpstCheckBox
    Private WithEvents chSmetki As New OpstCheckBox
    Private WithEvents chUplati As New OpstCheckBox
    Private grboxSmUplati As New GroupBox
    Private WithEvents optSite As New OpstRadioButton
    Private WithEvents optSoTekProm As New OpstRadioButton
    Private WithEvents optSoSaldo As New OpstRadioButton
    Private grboxSpecif As New GroupBox
    Private lblNacin As New System.Windows.Forms.Label
    Private WithEvents txtNacin As New OpstTextBox
    Private lblPrikMatBr As New System.Windows.Forms.Label
    Private WithEvents chPrikMatBr As New OpstCheckBox
    Private lblZacOd As New System.Windows.Forms.Label
    Private lblZacDo As New System.Windows.Forms.Label
    Private WithEvents txtZacOd As New DatumTextBox()
    Private WithEvents txtZacDo As New DatumTextBox()
    Private chSiteZ As New OpstCheckBox
    Private lblChZ As New System.Windows.Forms.Label
    Private WithEvents optSiteKor As New OpstRadioButton
    Private WithEvents optKorSoProm As New OpstRadioButton
    Private WithEvents optKorBezProm As New OpstRadioButton
    Private grboxKor As New GroupBox
    Private lblDen As New System.Windows.Forms.Label
    Private WithEvents txtDen As New NumTextBox("0+")
    Private WithEvents txtDenDo As New NumTextBox("0+")
    Private lblMes As New System.Windows.Forms.Label
    Private WithEvents txtMes As New NumTextBox("0+")
    Private WithEvents txtMesDo As New NumTextBox("0+")
    Private lblPromOd As New System.Windows.Forms.Label
    Private WithEvents txtPromOd As New DatumTextBox()
    Private WithEvents txtPromDo As New DatumTextBox()
    Private chSiteP As New OpstCheckBox
    Private lblChP As New System.Windows.Forms.Label
    Private lblPromOdDo As New System.Windows.Forms.Label
    Private WithEvents txtPrOd As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtPrDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblIznos2 As New System.Windows.Forms.Label
    Private WithEvents txtIznos As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtIznos2 As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtIznos3 As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblGrpByIzn As New System.Windows.Forms.Label
    Private WithEvents chGrpByIzn As New OpstCheckBox
    Private WithEvents chStavki As New OpstCheckBox
    Private lblZaIspr As New System.Windows.Forms.Label
    Private WithEvents chZaIspr As New OpstCheckBox
    Private lblPosUsl As New System.Windows.Forms.Label
    Private WithEvents chPosUsl As New OpstCheckBox
    Private lblPrikAdr As New System.Windows.Forms.Label
    Private WithEvents chPrikAdr As New OpstCheckBox
    Private WithEvents chPecEtik As New OpstCheckBox
    Private lblDolgPred As New System.Windows.Forms.Label
    Private WithEvents txtDolgPred As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblTipDok As New System.Windows.Forms.Label
    Private lblImeTipDok As New System.Windows.Forms.Label
    Private WithEvents txtTipDok As New TugaSifra("TipDok", 6, lblImeTipDok)
    Private WithEvents optKredKlub As New OpstRadioButton
    Private WithEvents optKredKart As New OpstRadioButton
    Private WithEvents optKlubKart As New OpstRadioButton
    Private grboxKoiKart As New GroupBox
    Private lblSpecif As New System.Windows.Forms.Label
    Private lblOpisSpecif As New System.Windows.Forms.Label
    Private WithEvents txtSpecif As New StrTextBox(1, "DN", False, GreskaProv)
    Private lblFiltKomint As New System.Windows.Forms.Label
    Private lblFiltImeKomint As New System.Windows.Forms.Label
    Private WithEvents txtFiltKomint As New TugaSifra("Komint", 6, lblFiltImeKomint)

    Private lblOrgEdProd As New System.Windows.Forms.Label
    Private lblImeOrgEdProd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEdProd As New TugaSifra("OrgEd", 6, lblImeOrgEdProd, GreskaProv)

    Private optSkraten As New OpstRadioButton
    Private optStandard As New OpstRadioButton
    Private grboxOpt2 As New GroupBox
    Public lblSifra_Oe_Podigni As New System.Windows.Forms.Label
    Public lblImeOePodigni As New System.Windows.Forms.Label
    Friend WithEvents txtSifra_oe_Podigni As New TugaSifra("OrgEd", 6, lblImeOePodigni, GreskaProv)
    Private lblchAkt As New System.Windows.Forms.Label
    Private chSiteAkt As New OpstCheckBox
    Private lblDatAkt As New System.Windows.Forms.Label
    Private WithEvents txtDatAkt As New DatumTextBox()
    Private WithEvents txtDatAktDo As New DatumTextBox()
    Private lblDaNeT As New System.Windows.Forms.Label
    Private lblTuzen As New System.Windows.Forms.Label
    Private WithEvents txtTuzen As New StrTextBox(1, "DNS", False, GreskaProv)

End Class
