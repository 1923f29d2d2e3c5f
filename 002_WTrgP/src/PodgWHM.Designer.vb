Partial Class PodgWHM
    Inherits WTrgP.PodgOpst

    Private GreskaProv As New ErrorProvider
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New WTrgP.TugaSifra("OrgEd", 3, lblImeOrgEd, Nothing)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New WTrgP.TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblOrgEdMat As New Label
    Private lblImeOrgEdMat As New Label
    Private WithEvents txtOrgEdMat As New WTrgP.TugaSifra("OrgEd", 3, lblImeOrgEdMat, Nothing, True)
    Private lblSifArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtSifArt As New WTrgP.TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblSifArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtSifArtDo As New WTrgP.TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblLot As New Label
    Private WithEvents txtLot As New WTrgP.OpstTextBox
    Private lblLok As New Label
    Private lblImeLok As New Label
    Private WithEvents txtLok As New WTrgP.TugaSifra("WhmLokacija", 10, lblImeLok, True, Nothing, True)
    Private lblRok As New Label
    Private WithEvents txtRokOd As New WTrgP.OpstTextBox
    Private WithEvents txtRokDo As New WTrgP.OpstTextBox
    Private lblStatus As New Label
    Private lblImeStatus As New Label
    Private WithEvents txtStatus As New WTrgP.TugaSifra("KatStatus", 3, lblImeStatus, Nothing)
    Private lblPoArt As New Label
    Private WithEvents chPoArt As New OpstCheckBox
    Private lblWHM10 As New Label
    Private WithEvents chWHM10 As New OpstCheckBox
    Private lblZbirno As New Label
    Private WithEvents chZbirno As New OpstCheckBox
    Private lblIzvExpiryDate As New Label
    Private WithEvents chIzvExpiryDate As New OpstCheckBox
    Private WithEvents optPoNisto As New OpstRadioButton
    Private WithEvents optPoArt As New OpstRadioButton
    Private WithEvents optPoLokac As New OpstRadioButton
    Private WithEvents optPoGrupa As New OpstRadioButton
    Private WithEvents optPoPodg As New OpstRadioButton
    Private WithEvents optPoKto As New OpstRadioButton
    Private WithEvents optPoDiv As New OpstRadioButton
    Private WithEvents optPoBrend As New OpstRadioButton
    Private WithEvents optPoDr1 As New OpstRadioButton
    Private WithEvents optPoDr2 As New OpstRadioButton
    Private WithEvents optPoDr3 As New OpstRadioButton
    Private WithEvents optPoDr4 As New OpstRadioButton
    Private WithEvents optPoDr5 As New OpstRadioButton
    Private WithEvents optPoDr6 As New OpstRadioButton
    Private WithEvents optPoDr7 As New OpstRadioButton
    Private grboxGrp As New GroupBox
    Private grboxKoiArt As New GroupBox
    Private WithEvents optSite As New OpstRadioButton
    Private WithEvents optNeNula As New OpstRadioButton
    Private WithEvents optNula As New OpstRadioButton
    Private WithEvents optPoz As New OpstRadioButton
    Private WithEvents optNeg As New OpstRadioButton
    Private lblSifraDok As New Label
    Private lblImeDok As New Label
    Private WithEvents txtSifraDok As New WTrgP.TugaSifra("TipDok", 6, lblImeDok, Nothing)
    Private lblBrDok As New Label
    Private WithEvents txtBrDok As New WTrgP.NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtBrDokDo As New WTrgP.NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblRzD As New Label
    Private WithEvents txtRzD As New WTrgP.NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblch As New Label
    Private lblScLista As New Label
    Private lblImeScLista As New Label
    Private WithEvents txtScLista As New WTrgP.StrTextBox(1, "21", False, Nothing)
    Private lblTipDok As New Label
    Private lstTipDok As New OpstChkListBox
    Private lblSamoRazl As New Label
    Private WithEvents chSamoRazl As New OpstCheckBox
    Private lblGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtGr As New WTrgP.TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New Label
    Private lblImePodg As New Label
    Private WithEvents txtPodg As New WTrgP.TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As New WTrgP.TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblKomint As New Label
    Private lblImeKomint As New Label
    Private WithEvents txtKomint As New WTrgP.TugaSifra("Komint", 6, lblImeKomint, Nothing)
    Private lblDivizija As New Label
    Private WithEvents lstDivizija As New OpstTugaComboBox("Divizii", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private lblNaDatum As New Label
    Private WithEvents chNaDatum As New OpstCheckBox
    Private lblDatum As New Label
    Private WithEvents txtDatum As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblSamoArtSoMag As New Label
    Private WithEvents chSamoArtSoMag As New OpstCheckBox
    Private lblMinPaketi As New Label
    Private txtMinPaketi As New NumTextBox
    Private lblIdentifKart As New Label
    Private WithEvents chIdentifKart As New OpstCheckBox
    Private lblPecCeni As New Label
    Private WithEvents chPecCeni As New OpstCheckBox
    Private lblBrend As New Label
    Private lblImeBrend As New Label
    Private WithEvents txtBrend As New WTrgP.TugaSifra("DrgPodel", 4, lblImeBrend, Nothing, True)
    Private lblImeDr1 As New Label
    Private lblImeDr2 As New Label
    Private lblImeDr3 As New Label
    Private lblImeDr4 As New Label
    Private lblImeDr5 As New Label
    Private lblImeDr6 As New Label
    Private lblImeDr7 As New Label
    Private lblDr1 As New Label
    Private lblDr2 As New Label
    Private lblDr3 As New Label
    Private lblDr4 As New Label
    Private lblDr5 As New Label
    Private lblDr6 As New Label
    Private lblDr7 As New Label
    Private WithEvents txtDrugo1 As New WTrgP.TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New WTrgP.TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New WTrgP.TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New WTrgP.TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New WTrgP.TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Private WithEvents txtDrugo6 As New WTrgP.TugaSifra("Drugo6", 4, lblImeDr6, GreskaProv, True)
    Private WithEvents txtDrugo7 As New WTrgP.TugaSifra("Drugo7", 4, lblImeDr7, GreskaProv, True)
    Private grboxGrupiraj As New GroupBox
    Private grboxPodel As New GroupBox
    Private lblPecEtik As New Label
    Private WithEvents chPecEtikEAN128 As New OpstCheckBox
    Private lblKolicPoDok As New Label
    Private WithEvents chKolicPoDok As New OpstCheckBox
    Private lblBrEtik As New Label
    Private WithEvents txtBrEtik As New WTrgP.NumTextBox("+0")
    Private grboxPecEtik As New GroupBox
    Private lblStavka As New Label
    Private txtStavka As New NumTextBox("+0")
    Private lblSSCC As New Label
    Private lblImeSSCC As New Label
    Private WithEvents txtSSCC As New WTrgP.TugaSifra("SSCC", 18, lblImeSSCC, Nothing, True)
#Region " Windows Form Designer generated code "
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
        Me.components = New System.ComponentModel.Container
    End Sub
#End Region
End Class
