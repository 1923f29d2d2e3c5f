Partial Public Class PodgAnalNab
    Inherits PodgOpst

    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabProba As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabTret As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabTipDok As New OpstEdenTabPage("", TipoviEkrani.Podg)

    Private WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblSifra_Obj As New System.Windows.Forms.Label

    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)

    Private lblArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)

    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtArtdo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)

    Private lblKomint As New Label
    Private lblImeKomint As New Label
    Private WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKomint, Nothing)

    Private lblDatOd As New Label
    Private lblDatDo As New Label
    Private WithEvents txtDatOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private lblch As New Label
    Private chSite As New OpstCheckBox

    Private lblOrged As New Label
    Private WithEvents lstOrgEd As New OpstChkListBox
    Private lblChOrgEd As New Label
    Private WithEvents chOrged As New OpstCheckBox

    Private lblOrgedZal As New Label
    Private WithEvents lstOrgEdZal As New OpstChkListBox

    Private lblGrupa As New Label
    Private WithEvents lstGrupa As New OpstChkListBox
    Private lblChGrupa As New Label
    Private WithEvents chGrupa As New OpstCheckBox

    Private lblPGrupa As New Label
    Private WithEvents lstPGrupa As New OpstChkListBox
    Private lblChPGrupa As New Label
    Private WithEvents chPGrupa As New OpstCheckBox

    Private lblKto As New Label
    Private WithEvents lstKto As New OpstChkListBox
    Private lblChKto As New Label
    Private WithEvents chKto As New OpstCheckBox

    Private lblBrand As New Label
    Private WithEvents lstBrand As New OpstChkListBox
    Private lblChBrand As New Label
    Private WithEvents chBrand As New OpstCheckBox

    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox
    Private lblChLok As New Label
    Private WithEvents chLok As New OpstCheckBox

    Private lblChSoDanok As New Label
    Private chSoDanok As New OpstCheckBox
    Private lblRazbijSostav As New Label
    Private chRazbijSostav As New OpstCheckBox
    Private lblTipDokProd As New Label
    Private lstTipDokProd As New OpstChkListBox

    Private optSite As New OpstRadioButton
    Private optPoz As New OpstRadioButton
    Private optNeg As New OpstRadioButton
    Private grboxOpt As New GroupBox
    Private grboxKakov As New GroupBox
    Private grboxZaliha As New GroupBox
    Private grboxPrikaz As New GroupBox

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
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
        Me.Name = "MaskTarifi"

    End Sub

End Class
