Partial Class PodgOdjava

#Region " Windows Form Designer generated code "
    Private components As System.ComponentModel.IContainer
    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
#End Region

#Region " Deklaracii "
    Private GreskaProv As New ErrorProvider

    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabGrPodg As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)

    Dim lblOrgEd As New Label
    Dim lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)

    Dim lblGOrgEd As New Label
    Dim lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

    Dim lblOd As New Label
    Dim lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite As New OpstCheckBox

    Dim lblArt As New Label
    Dim lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)

    Dim lblArtDo As New Label
    Dim lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)

    Dim rbDDVDa As New OpstRadioButton
    Dim rbDDVNe As New OpstRadioButton

    Dim rbSifra As New OpstRadioButton
    Dim rbIme As New OpstRadioButton

    Dim lblDatNalOd As New Label
    Dim lblDatNalDo As New Label
    Private WithEvents txtDatNalOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatNalDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite1 As New OpstCheckBox

    Dim lblKom As New Label
    Dim lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)

    Dim lblGr As New Label
    Dim lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)

    Dim lblPodg As New Label
    Dim lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)

    Dim lblBrand As New Label
    Dim lblImeBrand As New Label
    Private WithEvents txtBrand As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)

    Dim lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox

    Dim lblVred As New Label
    Dim chVred As New OpstCheckBox
    Dim chVredSaldo As New OpstCheckBox
    Dim chVredVlez As New OpstCheckBox

    Dim lblSoStavki As New Label
    Private WithEvents chSoStavki As New OpstCheckBox
    Dim lblPoOrgEd As New Label
    Private WithEvents chPoOrgEd As New OpstCheckBox
    Dim lblch As New Label
    Dim lblch1 As New Label
    Dim lblDa As New Label
    Dim lblNe As New Label
    Dim lblKarticki As New Label
    Private WithEvents chKarticki As New OpstCheckBox
    Dim lblExportTxt As New Label
    Private WithEvents chExportTxt As New OpstCheckBox
    Dim lblSerBr As New Label
    Private WithEvents txtSerBrOd As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtSerBrDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)

    Dim lblStavki As New Label
    Private WithEvents chStavki As New OpstCheckBox
    Private WithEvents chPren As New OpstCheckBox
    Private WithEvents chPrikRazl As New OpstCheckBox
    Private WithEvents chPrikDozv As New OpstCheckBox
    Private WithEvents chVklDokPop As New OpstCheckBox

    Dim lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox

    Private WithEvents optSite As New OpstRadioButton
    Private WithEvents optNeNula As New OpstRadioButton
    Private WithEvents optPoz As New OpstRadioButton
    Private WithEvents optNeg As New OpstRadioButton

    Dim grboxKoiArt As New GroupBox
    Dim grboxSelect As New GroupBox
    Dim grboxPodred As New GroupBox
    Dim grboxPrik As New GroupBox

    Dim lblGrupa1 As New Label
    Private WithEvents lstGrupa As New OpstChkListBox
    Dim lblPodg1 As New Label
    Private WithEvents lstPodg As New OpstChkListBox
    Dim chDozvArt As New OpstCheckBox
    Dim lblDobOdKatart As New Label
    Private WithEvents chDobOdKatart As New OpstCheckBox
    Dim lblSifZbiren As New Label
    Dim lblImeSifZbiren As New Label
    Private WithEvents txtSifZbiren As New TugaSifra("DrgPodel1", 4, lblImeSifZbiren, Nothing, True)

    Private WithEvents optProdC As New OpstRadioButton
    Private WithEvents optPoslNabC As New OpstRadioButton
    Private WithEvents optProsNabC As New OpstRadioButton

    Dim grboxCeni As New GroupBox
    Dim grboxPodArt As New GroupBox
    Dim lblSiteAktivni As New Label
    Dim chSiteAktivni As New OpstCheckBox
    Dim lblProdDoDenes As New Label
    Private WithEvents chProdDoDenes As New OpstCheckBox

    Private WithEvents optBezOglProm As New OpstRadioButton
    Private WithEvents optSoPromet As New OpstRadioButton
    Private WithEvents optBezPromet As New OpstRadioButton
    Private WithEvents optSamoIzlez As New OpstRadioButton
    Private WithEvents chSiteArt As New OpstCheckBox
    Private WithEvents grboxKojPromet As New System.Windows.Forms.GroupBox

    Dim lblAktArt As New Label
    Dim lblDodAktArt As New Label
    Private WithEvents txtAktArt As New StrTextBox(1, "DN ", True, Nothing)

    Dim lblImeDr1 As New Label
    Dim lblImeDr2 As New Label
    Dim lblImeDr3 As New Label
    Dim lblImeDr4 As New Label
    Dim lblImeDr5 As New Label
    Dim lblImeDr6 As New Label
    Dim lblImeDr7 As New Label

    Dim lblDr1 As New Label
    Dim lblDr2 As New Label
    Dim lblDr3 As New Label
    Dim lblDr4 As New Label
    Dim lblDr5 As New Label
    Dim lblDr6 As New Label
    Dim lblDr7 As New Label

    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Private WithEvents txtDrugo6 As New TugaSifra("Drugo6", 4, lblImeDr6, GreskaProv, True)
    Private WithEvents txtDrugo7 As New TugaSifra("Drugo7", 4, lblImeDr7, GreskaProv, True)

    Private lblDiv As New Label
    Private lblImeDiv As New Label
    Private WithEvents txtDiv As New TugaSifra("Divizii", 4, lblImeDiv, Nothing, True)

    Private lblTipPerCen As New Label
    Private lblImeTipPerCen As New Label
    Private WithEvents txtTipPerCen As New TugaSifra("TipPerCenovnik", 4, lblImeTipPerCen, GreskaProv)
#End Region

End Class
