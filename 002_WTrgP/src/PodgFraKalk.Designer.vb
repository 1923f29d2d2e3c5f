Partial Class PodgFraKalk
    Inherits PodgOpst

 Protected Overrides Sub Dispose(ByVal disposing As Boolean)
  If disposing Then
   If Not (components Is Nothing) Then
    components.Dispose()
   End If
  End If
  MyBase.Dispose(disposing)
 End Sub

 Private GreskaProv As New ErrorProvider
 Private txtPoraka As New TextBox
 Private lblOrgEd As New Label
 Private lblImeOrgEd As New Label
 Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
 Private lblSifraDok As New Label
 Private lblImeDok As New Label
 Private WithEvents txtSifraDok As New TugaSifra("TipDok", 6, lblImeDok, GreskaProv)
 Private lblBrDok As New Label
 Private WithEvents txtBrDok As New WTrgP.NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
 Private WithEvents txtBrDokDo As New WTrgP.NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
 Private lblPrOrgEd As New Label
 Private lblPrImeOrgEd As New Label
 Private WithEvents txtPrOrgEd As New TugaSifra("OrgEd", 6, lblPrImeOrgEd, Nothing)
 Private WithEvents chPLT As New OpstRadioButton
 Private WithEvents chKalk As New OpstRadioButton
 Private WithEvents chPList As New OpstRadioButton
 Private WithEvents chPriemnica As New OpstRadioButton
 Private WithEvents chOtkBel As New OpstRadioButton
 Private WithEvents chKalkKakoFakt As New OpstRadioButton
 Private WithEvents optFaktura As New OpstRadioButton
 Private WithEvents optIspr As New OpstRadioButton
 Private WithEvents optIsprNab As New OpstRadioButton
 Private WithEvents optTreb As New OpstRadioButton
 Private WithEvents optSmetka As New OpstRadioButton
 Private WithEvents optDraft As New OpstRadioButton
 Private WithEvents optPonuda As New OpstRadioButton
 Private WithEvents optTovList As New OpstRadioButton
 Private WithEvents optKomDokHrana As New OpstRadioButton
 Private WithEvents optTranspNal As New OpstRadioButton
 Private WithEvents optDokPelveLin As New OpstRadioButton
 Private grboxFaktura As New GroupBox
 Private grboxSelect As New GroupBox
 Private grboxDrugo As New GroupBox
 Private lblFisc As New Label
 Private chFisc As New OpstCheckBox
 Private lblSoVredn As New Label
 Private WithEvents chSoVredn As New OpstCheckBox
 Private lblDetalna As New Label
 Private WithEvents chDetalna As New OpstCheckBox
 Private lblBrKopii As New Label
 Private WithEvents txtBrKopii As New WTrgP.NumTextBox("+")
 Private lblMaloprodEd As New Label
 Private WithEvents chMaloprodEd As New OpstCheckBox
 Private lblPrikMarza As New Label
 Private WithEvents chPrikMarza As New OpstCheckBox
 Private WithEvents optStandKD As New OpstRadioButton
 Private WithEvents optProsKD As New OpstRadioButton
 Private lblPariVnes As New Label
 Private WithEvents txtPariVnes As New WTrgP.NumTextBox
 Private WithEvents cmdNuliraj As New System.Windows.Forms.Button
 Private WithEvents cmdKontrolenIzvestaj As New System.Windows.Forms.Button
 Private WithEvents cmdPerIzvEkran As New System.Windows.Forms.Button
 Private WithEvents cmdPerIzvDetalen As New System.Windows.Forms.Button
 Private WithEvents cmdPerIzvSkraten As New System.Windows.Forms.Button
 Private WithEvents cmdDijagnostika As New System.Windows.Forms.Button
 Private WithEvents cmdDatVre As New System.Windows.Forms.Button
 Private WithEvents cmdIzvPoBrSmetka As New System.Windows.Forms.Button
 Private WithEvents cmdIzvPoBrSmetkaSkraten As New System.Windows.Forms.Button
 Private WithEvents cmdZatvFiscSm As New System.Windows.Forms.Button
 Private WithEvents cmdZatvFiscStSm As New System.Windows.Forms.Button
 Private WithEvents cmdOtvFiscDok As New System.Windows.Forms.Button
 Private WithEvents cmdVnesiPari As New System.Windows.Forms.Button
 Private lblSmOd As New Label
 Private WithEvents txtSmOd As New WTrgP.NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
 Private WithEvents txtSmDo As New WTrgP.NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
 Private lblDatum As New Label
 'Opseg na datumi
 Private txtPocDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
 Private txtKrDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
 Private lblDatFakt As New Label
 Private WithEvents txtDatFaktOd As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
 Private WithEvents txtDatFaktDo As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
 Private chSite As New OpstCheckBox
 Private lblch As New Label
 Private lblKomint As New Label
 Private lblImeKomint As New Label
 Private WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKomint, Nothing)
 Private grboxExpXLS As New GroupBox
 Private lblPrinter As New Label
 Private WithEvents optCenaNsl1 As New WTrgP.OpstCheckBox
 Private WithEvents optCenaNsl2 As New WTrgP.OpstCheckBox
 'Pecati treb ceni
 Private lblTrebCena As New Label
 Private WithEvents lstTrebCena As New WTrgP.OpstListBox
 Private grboxKojaCena As New GroupBox
 Private lblDat As New Label
 Private WithEvents txtDat As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
 Private lblPecDat As New Label
 Private chPecDat As New OpstCheckBox
 Private WithEvents optDenari As New WTrgP.OpstRadioButton
 Private WithEvents optValuta As New WTrgP.OpstRadioButton
 Private grboxValuta As New GroupBox
 Private lblIdentifKart As New Label
 Private WithEvents chIdentifKart As New OpstCheckBox
 Private lblPoIzbor As New Label
 Private WithEvents chPoIzbor As New OpstCheckBox
 Private lblArtEt As New Label
 Private lblImeArtEt As New Label
 Private WithEvents txtArtEt As New TugaSifra("KatArt", 6, lblImeArtEt, Nothing, True)
 Private lblDatumEt As New Label
 Private txtDatumEt As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
 Private lblKontrEt As New Label
 Private WithEvents txtKontrEt As New WTrgP.OpstTextBox
 Private lblBrKopiiEt As New Label
 Private WithEvents txtBrKopiiEt As New WTrgP.NumTextBox("+")
 Private lblPocRbr As New Label
 Private WithEvents txtPocRbr As New WTrgP.NumTextBox("+")
 Private WithEvents optPrikCena As New WTrgP.OpstRadioButton
 Private WithEvents optPrikKolic As New WTrgP.OpstRadioButton
 Private WithEvents optPrikVredn As New WTrgP.OpstRadioButton
 Private grboxPonuda As New GroupBox
 Private lblPrikKolic As New Label
 Private WithEvents chPrikKolic As New WTrgP.OpstCheckBox
 Private WithEvents chGrpPoArt As New WTrgP.OpstCheckBox
 Private WithEvents chGrpPoArt2 As New WTrgP.OpstCheckBox
 Private WithEvents optPackListITI As New WTrgP.OpstRadioButton
 Private WithEvents chPrikNaslov As New OpstCheckBox

 Private components As System.ComponentModel.IContainer

 'NOTE: The following procedure is required by the Windows Form Designer
 'dodadeno od Form designerot
 <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
  Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
  Me.ClientSize = New System.Drawing.Size(656, 365)
  Me.Name = "PodgFraKalk"

 End Sub

End Class
