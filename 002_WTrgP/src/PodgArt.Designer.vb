Partial Public Class PodgArt
    Inherits PodgOpst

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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PodgArt
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgArt"

    End Sub

    Private WithEvents txtTar As TugaSifra
    Private WithEvents lblPodr As Label
    Private WithEvents lstPodr As OpstListBox
    Private WithEvents lblItems As Label
    Private WithEvents lstItems As OpstChkListBox
    Private WithEvents lblGroupBy As Label
    Private WithEvents lstGroupBy As OpstChkListBox
    Private WithEvents txtPodg As TugaSifra
    Private WithEvents txtBrandOd As TugaSifra
    Private WithEvents txtSifraDok As TugaSifra
    Private WithEvents txtBrDok As NumTextBox
    Private WithEvents txtGr As TugaSifra
    Private WithEvents txtArtOd As TugaSifra
    Private WithEvents txtArtDo As TugaSifra
    Private WithEvents txtKom As TugaSifra
    Private WithEvents txtKomint As TugaSifra
    Private WithEvents txtDivizija As TugaSifra
    Private WithEvents txtAktArt As StrTextBox
    Private WithEvents txtVoPDA As StrTextBox
    Private WithEvents txtOrgEd As TugaSifra
    Private WithEvents txtLok As OpstTextBox
    Private WithEvents chPrikCena As OpstCheckBox
    Private WithEvents chPrikHier As OpstCheckBox
    Private WithEvents chPrikStrIme As OpstCheckBox
    Private WithEvents chPrikBarKod As OpstCheckBox
    Private WithEvents chPrikSiteBarKod As OpstCheckBox
    Private WithEvents chPocnuvaSo As OpstCheckBox
    Private WithEvents chPrikSlika As OpstCheckBox
    Private WithEvents txtKolkuMesta As StrTextBox
    Private WithEvents txtDatDodOd As DatumTextBox
    Private WithEvents txtDatDodDo As DatumTextBox
    Private WithEvents chArtStr As OpstCheckBox
    Private WithEvents txtDatIzmOd As DatumTextBox
    Private WithEvents txtDatIzmDo As DatumTextBox
    Private WithEvents txtBrEtik As NumTextBox
    Private WithEvents chKolicPoDok As OpstCheckBox
    Private WithEvents chkIzlistan As OpstCheckBox
    Private WithEvents chkNeIzlistan As OpstCheckBox
    Private WithEvents chkSezonski As OpstCheckBox
    Private WithEvents chkASezonski As OpstCheckBox
    Private WithEvents chkPromotiven As OpstCheckBox
    Private WithEvents chkAPromotiven As OpstCheckBox
    Private WithEvents lstSifHier As OpstTugaComboBox
    Private WithEvents lstDrugo1 As OpstTugaComboBox
    Private WithEvents lstDrugo2 As OpstTugaComboBox
    Private WithEvents lstDrugo3 As OpstTugaComboBox
    Private WithEvents lstDrugo4 As OpstTugaComboBox
    Private WithEvents lstDrugo5 As OpstTugaComboBox
    Private WithEvents lstDrugo6 As OpstTugaComboBox
    Private WithEvents lstDrugo7 As OpstTugaComboBox

    Private WithEvents optDefault As OpstRadioButton
    Private WithEvents optGrPodg As OpstRadioButton
    Private WithEvents optProPodg As OpstRadioButton
    Private WithEvents optBrandPodg As OpstRadioButton
    Private WithEvents optPoDok As OpstRadioButton
    Private WithEvents optPoKatArt As OpstRadioButton
    Private WithEvents rbCenaNsl1 As OpstRadioButton
    Private WithEvents rbCenaNsl2 As OpstRadioButton
    Private WithEvents rbCenaNsl3 As OpstRadioButton
    Private WithEvents rbCenaSpe As OpstRadioButton
    Private WithEvents rbCenaKasa As OpstRadioButton
    Private WithEvents rbKatal As OpstRadioButton
    Private WithEvents rbNPSCena As OpstRadioButton

    Private WithEvents rbCenaNsl1Z As OpstRadioButton
    Private WithEvents rbCenaNsl2Z As OpstRadioButton
    Private WithEvents rbCenaNsl3Z As OpstRadioButton
    Private WithEvents rbCenaSpeZ As OpstRadioButton
    Private WithEvents rbNPSCenaZ As OpstRadioButton
    Private WithEvents rbCenaKasaZ As OpstRadioButton
    Private WithEvents rbKatalZ As OpstRadioButton
    Dim lblKomint As Label
    Dim lblImeKomint As Label
    Dim lblArt As Label
    Dim lblImeArt As Label
    Dim lblArtDo As Label
    Dim lblImeArtDo As Label
    Dim lblKom As Label
    Dim lblImeKom As Label
    Dim lblGr As Label
    Dim lblImeGr As Label
    Dim lblPodg As Label
    Dim lblImePodg As Label
    Dim lblBrands As Label
    Dim lblImeBrand As Label
    Dim lblImeTar As Label
    Dim lblTar As Label
    Dim lblLok As Label
    Dim grboxAvtoDel As GroupBox
    Dim lblPrikCena As Label
    Dim lblPrikHier As Label
    Dim lblPrikStrIme As Label
    Dim lblPrikBarKod As Label
    Dim lblPrikSiteBarKod As Label
    Dim lblPrikSlika As Label
    Dim lblDatDodOd As Label
    Dim lblDatDodDo As Label
    Dim chSite As OpstCheckBox
    Dim lblch As Label
    Dim lblDatIzmOd As Label
    Dim lblDatIzmDo As Label
    Dim chSite1 As OpstCheckBox
    Dim lblch1 As Label
    Dim lblKolkuMesta As Label
    Dim lblOpisKolkuMesta As Label
    Dim lblPocnuvaSo As Label
    Dim lblArtStr As Label
    Dim grboxPodr As GroupBox
    Dim grboxDatumi As GroupBox
    Dim grboxDesno As GroupBox
    Dim grboxDrFiltri As GroupBox
    Dim lblBrEtik As Label
    Dim lblOrgEd As Label
    Dim lblImeOrgEd As Label
    Dim lblSifraDok As Label
    Dim lblImeDok As Label
    Dim lblBrDok As Label
    Dim lblKolicPoDok As Label
    Dim lblDodStampac As Label
    Dim lblStampac As Label
    Dim grboxDob As GroupBox
    Dim grboxPoDok As GroupBox
    Dim lblDivizija As Label
    Dim lblImeDivizija As Label
    Dim lblSifHier As Label
    Dim lblAktArt As Label
    Dim lblDodAktart As Label
    Dim grboxKojaCena As GroupBox
    Dim grboxKojaCenaZ As GroupBox
    Dim lblVoPDA As Label
    Dim lblOpisVoPDA As Label
    Dim lblPodel1 As Label
    Dim lblPodel2 As Label
    Dim lblPodel3 As Label
    Dim lblPodel4 As Label
    Dim lblPodel5 As Label
    Dim lblPodel6 As Label
    Dim lblPodel7 As Label
    Dim lblchkSezonski As Label
    Dim lblchkASezonski As Label
    Dim lblchkPromotiven As Label
    Dim lblchkAPromotiven As Label
    Dim lblchkNeIzlistan As Label
    Dim lblchkIzlistan As Label
    Dim grboxIzlistan As GroupBox
    Dim txtIzlistanOd As DatumTextBox
    Dim txtIzlistanDo As DatumTextBox

End Class
