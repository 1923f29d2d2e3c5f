Partial Class PodgKorisniciRallaza

    Private WithEvents txtKor As TugaSifra
    Private WithEvents optSite As New OpstRadioButton
    Private WithEvents txtAktiven As StrTextBox
    Private WithEvents txtKomint As TugaSifra
    Private WithEvents optNe As New OpstRadioButton
    Private WithEvents txtBezKomint As TugaSifra
    Private WithEvents chPocSost As New OpstCheckBox
    Private WithEvents txtTipKor As TugaSifra
    Private WithEvents txtGOrgEd As TugaSifra
    Private WithEvents optPoKom As New OpstRadioButton
    Private WithEvents chDatSka As New OpstCheckBox

    Private WithEvents chSifKor As New OpstCheckBox
    Private WithEvents chImeKor As New OpstCheckBox
    Private WithEvents txtDo As DatumTextBox
    Private WithEvents chSmetki As New OpstCheckBox
    Private WithEvents chUplati As New OpstCheckBox
    Private WithEvents txtOd As DatumTextBox
    Private WithEvents optSoTekProm As New OpstRadioButton
    Private WithEvents optSoSaldo As New OpstRadioButton
    Private WithEvents chPrikMatBr As New OpstCheckBox
    Private WithEvents lstPodr As New OpstListBox
    Private WithEvents txtZacOd As DatumTextBox
    Private WithEvents txtZacDo As DatumTextBox
    Private WithEvents optSiteKor As New OpstRadioButton
    Private WithEvents optKorSoProm As New OpstRadioButton
    Private WithEvents optKorBezProm As New OpstRadioButton
    Private WithEvents txtTipDok As TugaSifra
    Private WithEvents txtDen As NumTextBox
    Private WithEvents chSamoPodzb As New OpstCheckBox
    Private WithEvents txtDenDo As NumTextBox
    Private WithEvents txtMes As NumTextBox
    Private WithEvents txtMesDo As NumTextBox
    Private WithEvents txtPromOd As DatumTextBox
    Private WithEvents txtPromDo As DatumTextBox
    Friend WithEvents txtSifra_oe_Podigni As TugaSifra
    Private WithEvents txtKorDo As TugaSifra

    Private WithEvents txtPrOd As NumTextBox
    Private WithEvents txtPrDo As NumTextBox
    Private WithEvents txtIznos As NumTextBox
    Private WithEvents txtIznos2 As NumTextBox
    Private WithEvents txtIznos3 As NumTextBox
    Private WithEvents txtIznosOd As NumTextBox
    Private WithEvents txtOrgEd As TugaSifra
    Private WithEvents chStavki As New OpstCheckBox
    Private WithEvents chGrpByIzn As New OpstCheckBox
    Private WithEvents chZaIspr As New OpstCheckBox
    Private WithEvents optPoOrgEd As New OpstRadioButton
    Private WithEvents optPoDen As New OpstRadioButton
    Private WithEvents chPosUsl As New OpstCheckBox
    Private WithEvents chPrikAdr As New OpstCheckBox
    Private WithEvents txtKomintDo As TugaSifra
    Private WithEvents chPecEtik As New OpstCheckBox

    Private WithEvents txtDatAktDo As DatumTextBox
    Private WithEvents txtDolgPred As NumTextBox
    Private WithEvents txtTuzen As StrTextBox
    Private WithEvents optKredKlub As New OpstRadioButton
    Private WithEvents txtOrgEdProd As TugaSifra
    Private WithEvents optKredKart As New OpstRadioButton
    Private WithEvents optKlubKart As New OpstRadioButton
    Private WithEvents txtFiltKomint As TugaSifra
    Private WithEvents txtSpecif As StrTextBox
    Private WithEvents txtNacin As OpstTextBox

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private lblKomint As New Label
    Private lblImeKomint As New Label

    Private lblKomintDo As New Label
    Private lblImeKomintDo As New Label
    Private lblBezKomint As New Label
    Private lblImeBezKomint As New Label
    Private lblDaNe As New Label
    Private lblAktiven As New Label
    Private lblOd As New Label
    Private lblDo As New Label
    Private chSite As New OpstCheckBox
    Private lblCh As New Label
    Private lblPodr As New Label
    Private lblSamoPodzb As New Label
    Private lblPocSost As New Label
    Private lblKor As New Label
    Private lblImeKor As New Label
    Private lblKorDo As New Label
    Private lblImeKorDo As New Label
    Private lblTipKor As New Label
    Private lblImeTipKor As New Label
    Private lblIznos As New Label
    Private grboxOpt As New GroupBox
    Private grboxSmUplati As New GroupBox
    Private grboxSpecif As New GroupBox
    Private lblNacin As New Label
    Private lblPrikMatBr As New Label
    Private lblZacOd As New Label
    Private lblZacDo As New Label
    Private chSiteZ As New OpstCheckBox
    Private lblChZ As New Label
    Private grboxKor As New GroupBox
    Private lblDen As New Label
    Private lblMes As New Label
    Private lblPromOd As New Label
    Private chSiteP As New OpstCheckBox
    Private lblChP As New Label
    Private lblPromOdDo As New Label
    Private lblIznos2 As New Label
    Private lblGrpByIzn As New Label
    Private lblZaIspr As New Label
    Private lblPosUsl As New Label
    Private lblPrikAdr As New Label
    Private lblDolgPred As New Label
    Private lblTipDok As New Label
    Private lblImeTipDok As New Label
    Private grboxKoiKart As New GroupBox
    Private lblSpecif As New Label
    Private lblOpisSpecif As New Label
    Private lblFiltKomint As New Label
    Private lblFiltImeKomint As New Label
    Private lblOrgEdProd As New Label
    Private lblImeOrgEdProd As New Label

    Private optSkraten As New OpstRadioButton
    Private optStandard As New OpstRadioButton
    Private grboxOpt2 As New GroupBox
    Public lblSifra_Oe_Podigni As New Label
    Public lblImeOePodigni As New Label
    Private lblchAkt As New Label
    Private chSiteAkt As New OpstCheckBox
    Private lblDatAkt As New Label
    Private WithEvents txtDatAkt As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblDaNeT As New Label
    Private lblTuzen As New Label

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PodgKorisnici
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgKorisnici"

    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

End Class
