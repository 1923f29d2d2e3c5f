Partial Class PodgKartIOS
    Inherits PodgOpst

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)

    Private GreskaProv As New ErrorProvider

    Private lblKomint As New Label
    Private lblImeKomint As New Label
    Private WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKomint, GreskaProv)
    Private lblKto As New Label
    Private lblImeKto As New Label
    Private WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, Nothing)
    Private lblKtoKontra As New Label
    Private lblImeKtoKontra As New Label
    Private WithEvents txtKtoKontra As New TugaSifra("Anal", 10, lblImeKtoKontra, Nothing)
    Private lblKFKtoKontra As New Label
    Private WithEvents chKFKtoKontra As New OpstCheckBox
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblVal As New Label
    Private lblImeVal As New Label
    Private WithEvents txtVal As New TugaSifra("KrsLista", 3, lblImeVal, Nothing)
    Private lblPatnik As New Label
    Private lblImePat As New Label
    Private WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
    Private lblGPat As New Label
    Private lblImeGPat As New Label
    Private WithEvents txtGPat As New TugaSifra("GrPat", 6, lblImeGPat, True, Nothing)
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblDatNalOd As New Label
    Private lblDatNalDo As New Label
    Private WithEvents txtDatNalOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatNalDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite1 As New OpstCheckBox
    Private lblDatDospOd As New Label
    Private lblDatDospDo As New Label
    Private WithEvents txtDatDospOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatDospDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite2 As New OpstCheckBox
    Private lblBtn As New Label
    Private WithEvents btnIos As New OpstRadioButton
    Private WithEvents btnKart As New OpstRadioButton
    Private WithEvents btnDevKart As New OpstRadioButton
    Private WithEvents btnDevIOS As New OpstRadioButton
    Private WithEvents btnOpomena As New OpstRadioButton
    Private WithEvents btnZatvStavki As New OpstRadioButton
    Private lblZapisi As New Label
    Private WithEvents chZapisi As New OpstCheckBox
    Private WithEvents optOpomena As New OpstRadioButton
    Private WithEvents optPredTuzba As New OpstRadioButton
    Private WithEvents optIzvod As New OpstRadioButton
    Private WithEvents chSamoSaldo As New OpstCheckBox
    Private grboxOpt As New GroupBox
    Private WithEvents chPlateni As New OpstCheckBox
    Private WithEvents chDelPlat As New OpstCheckBox
    Private grboxKoiFri As New GroupBox
    Private lblTekstGore As New Label
    Private WithEvents txtTekstGore As New OpstTextMultBox("D")
    Private lblTekstDolu As New Label
    Private WithEvents txtTekstDolu As New OpstTextMultBox("D")
    Private grboxTxt As New GroupBox
    Private lblZatv As New Label
    Private WithEvents chZatv As New OpstCheckBox
    Private WithEvents chZatvFakt As New OpstCheckBox
    Private WithEvents chZatvUpl As New OpstCheckBox
    Private grboxZatv As New GroupBox
    Private lblPoKonta As New Label
    Private WithEvents chPoKonta As New OpstCheckBox
    Private lblKupDob As New Label
    Private WithEvents chKupDob As New OpstCheckBox
    Private lblProred As New Label
    Private WithEvents chProred As New OpstCheckBox
    Private lblPoPatnik As New Label
    Private WithEvents chPoPatnik As New OpstCheckBox
    Private lblch As New Label
    Private lblch1 As New Label
    Private WithEvents optPoDatDok As New OpstRadioButton
    Private WithEvents optPoDatDosp As New OpstRadioButton
    Private WithEvents optPoDatNal As New OpstRadioButton
    Private lblParBaza As New Label
    Private WithEvents chParBaza As New OpstCheckBox
    Private grboxPodr As New GroupBox
    Private grboxKojaKart As New GroupBox
    Private grboxPoSto As New GroupBox
    Private lblStavki As New Label
    Private WithEvents chStavki As New OpstCheckBox
    Private lblStavki1 As New Label
    Private WithEvents chStavki1 As New OpstCheckBox
    Private lblTipNal As New Label
    Private lblImeTipNal As New Label
    Private WithEvents txtTipNal As New TugaSifra("TipNal", 6, lblImeTipNal, Nothing, True)
    Private lblDivizija As New Label
    Private lblImeDivizija As New Label
    Private WithEvents txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)
    Private lblPoDivizii As New Label
    Private WithEvents chPoDivizii As New OpstCheckBox
    Private lblGrpPoDiv As New Label
    Private WithEvents chGrpPoDiv As New OpstCheckBox
    Private lblPrebienPrethProm As New Label
    Private WithEvents chPrebienPrethProm As New OpstCheckBox
    Private lblNslOpomena As New Label
    Private lblNslOpomTuzba As New Label
    Private lblNslIzvod As New Label
    Private txtNslOpomena As New OpstTextBox
    Private txtNslOpomTuzba As New OpstTextBox
    Private txtNslIzvod As New OpstTextBox
    Private lblExpNaplIOS As New Label
    Private WithEvents chkExpNaplIOS As New OpstCheckBox
    Private lblIOSnaDatum As New Label
    Private WithEvents chIOSnaDatum As New OpstCheckBox

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PodgKartIOS
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgKartIos"

    End Sub

End Class
