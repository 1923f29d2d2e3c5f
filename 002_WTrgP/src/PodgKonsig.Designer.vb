Partial Public Class PodgKonsig
    Inherits PodgOpst

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabTret As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPatnik As New OpstEdenTabPage("", TipoviEkrani.Podg)

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)

    Private lblLstOE As New Label
    Private WithEvents lstOrgEd As New OpstChkListBox
    Private lblTipDok As New Label
    Private lstTipDok As New OpstChkListBox

    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private chSite As New OpstCheckBox
    Private lblch As New Label

    Private lblIzlOd As New Label
    Private lblIzlDo As New Label
    Private WithEvents txtIzlOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtIzlDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private chSite1 As New OpstCheckBox
    Private lblch1 As New Label

    Private lblArtLevo As New Label
    Private lblImeArtLevo As New Label
    Private WithEvents txtArtLevo As New TugaSifra("KatArt", 6, lblImeArtLevo, Nothing)

    Private lblArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)

    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)

    Private lblBrDokOd As New Label
    Private WithEvents txtBrDokOd As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtBrDokDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)

    Private lblCarBr As New Label
    Private WithEvents txtCarBr As New OpstTextBox

    Private lblBrECD As New Label
    Private WithEvents txtBrECD As New OpstTextBox

    Private lblSifra As New Label
    Private lblImeSifra As New Label
    Private lblImeSifraOd As New Label
    Private WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeSifraOd, Nothing)
    Private WithEvents txtSifraDo As New TugaSifra("Komint", 6, lblImeSifra, Nothing)

    Private lblTipKup As New Label
    Private lblImeKup As New Label
    Private WithEvents txtTipKup As New TugaSifra("Komint", 6, lblImeKup, True, Nothing)

    Private lblGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)

    Private lblPodg As New Label
    Private lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)

    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox

    Private lblBrands As New Label
    Private lblImeBrand As New Label
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)

    Private lblSamoPodzb As New Label
    Private WithEvents chSamoPodzb As New OpstCheckBox

    Private WithEvents optSoSost As New OpstRadioButton
    Private WithEvents optBezSost As New OpstRadioButton
    Private WithEvents optSiteSost As New OpstRadioButton
    Private WithEvents chBTezina As New OpstCheckBox

    Private WithEvents optPoArtikl As New OpstRadioButton
    Private WithEvents optPoECD As New OpstRadioButton
    Private WithEvents optPoCarBr As New OpstRadioButton

    Private WithEvents optSostojba As New OpstRadioButton
    Private WithEvents optKartica As New OpstRadioButton
    Private WithEvents chCarObvr As New OpstCheckBox
    Private WithEvents optNalog As New OpstRadioButton
    Private WithEvents optKonsIzl As New OpstRadioButton
    Private WithEvents optSledenje As New OpstRadioButton
    Private WithEvents optDenari As New OpstRadioButton
    Private WithEvents optValuta As New OpstRadioButton

    Private grboxSelect As New GroupBox
    Private grboxSostojba As New GroupBox
    Private grboxGrupiraj As New GroupBox
    Private grboxKojIzv As New GroupBox
    Private grboxDesno As New GroupBox
    Private grboxValuta As New GroupBox
    Private lblKurs As New Label
    Private WithEvents txtKurs As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblObj As New Label
    Private WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)

#Region " Windows Form Designer generated code "

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PodgKonsig
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub
#End Region

End Class
