Partial Class PodgPregKomint
    Inherits PodgOpst

#Region " Windows Form Designer generated code "

    'NOTE: The following procedure is required by the Windows Form Designer
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'REQUIRED BY THE WINDOWS FORM DESIGNER
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PodgPregKomint
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgPregKomint"

    End Sub

#End Region

#Region " Deklaracii Kontroli "
    'LABELS
    Private lblKomint As New Label
    Private lblImeKomint As New Label
    Private lblImeKomintOd As New Label
    Private lblTipKup, lblImeKup As New Label
    Private lblPod1, lblImePod1 As New Label
    Private lblPod2, lblImePod2 As New Label
    Private lblPod3, lblImePod3 As New Label
    Private lblPod4, lblImePod4 As New Label
    Private lblPod5, lblImePod5 As New Label
    Private lblPod6, lblImePod6 As New Label
    Private lblPod7, lblImePod7 As New Label
    Private lblChPod1, lblChPod2, lblChPod3, lblChPod4, lblChPod5 As New Label
    Private lblChPod6, lblChPod7 As New Label
    Private lblSifraTip, lblImeSifraTip As New Label
    Private lblVidProdObj As New Label
    Private lblGrad, lblImeGrad As New Label
    Private lblRegion, lblImeRegion As New Label
    Private lblNivo, lblImeNivo As New Label
    Private lblAktKom, lblDodAktKom As New Label
    Private lblMozeIspor, lblDodMozeIspor As New Label
    Private lblPatnik, lblImePat As New Label
    Private WithEvents lblPodr As New Label
    Private WithEvents lblItems As New Label
    Private WithEvents lblGroupBy As New Label
    Private lblSamoAkt, lblKomStr, lblPoObj, lblDatum As New Label
    Private lblKlMesec As New Label
    Private lblOd As New Label
    Private lblKojaCena As New Label
    Private lblLMarg, lblBrEtik, lblOdEtikBr As New Label
    Private lblPoIzbor As New Label
    Private lblDatIzmOd, lblDatIzmDo As New Label
    Private lblch1 As New Label
    Private lblStampac As New Label
    Private lblPrikSlika As New Label
    Private lblKomKomerc As New Label
    Private lblAktObj, lblDodAktObj As New Label
    Private lblPatOdObj As New Label


#End Region


#Region " Labeli "

    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)

    Private WithEvents txtSifraTip As New TugaSifra("TipKomint", 3, lblImeSifraTip, True, Nothing)

    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)

    Private WithEvents txtRegion As New TugaSifra("Gregion", 4, lblImeRegion, Nothing, True)
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)

    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents chPatOdObj As New OpstCheckBox
    Private WithEvents txtAktObj As New StrTextBox(1, "DN ", True, Nothing)

    Private WithEvents txtObj As New OpstTextBox

    Private WithEvents txtGrad As New TugaSifra("Grad", 4, lblImeGrad, Nothing, True)

    Private WithEvents txtLMarg As New NumTextBox("+0")
    Private WithEvents txtOdEtikBr As New NumTextBox("+0")
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Private WithEvents txtPod6 As New TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)
    Private WithEvents txtPod7 As New TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)
    Private WithEvents txtImeObj As New OpstTextBox
    Private WithEvents txtKomintDo As New TugaSifra("Komint", 6, lblImeKomint, Nothing)
    Private WithEvents chKlMesec As New OpstCheckBox
    Private WithEvents txtNivo As New TugaSifra("Nivo", 4, lblImeNivo, Nothing, True)


    Private WithEvents lstKom As NasLstEd

    Private WithEvents txtBrEtik As New NumTextBox("+0")

    Private WithEvents lstPodr As New OpstListBox
    Private WithEvents lstItems As New OpstChkListBox
    Private WithEvents lstGroupBy As New OpstChkListBox
    Private WithEvents lstVidProdObj As New OpstTugaComboBox("VidProdObj", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private WithEvents txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

#Region " Deklaracii validated od dole "

    Private txtImeKom As New OpstTextBox
    Private WithEvents txtSifKom As New TugaSifra("Komint", 6, txtImeKom, Nothing)
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)
#End Region
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
#Region " Labeli od dole "

    Private WithEvents chPoObj As New OpstCheckBox


    Private WithEvents txtKojaCena As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents chKomStr As New OpstCheckBox

    Private WithEvents txtOd As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtKomintOd As New TugaSifra("Komint", 6, lblImeKomintOd, Nothing)

    Private WithEvents txtDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents chSamoAkt As New OpstCheckBox

    Private WithEvents txtDatIzmDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private WithEvents txtPat As New TugaSifra("Patnici", 3, lblImePat, Nothing, True)

    Private WithEvents txtMozeIspor As New StrTextBox(1, "DN ", True, Nothing)
    Private WithEvents txtDatIzmOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents chKPod1 As New OpstCheckBox
    Private WithEvents chKPod2 As New OpstCheckBox
    Private WithEvents chKPod3 As New OpstCheckBox
    Private WithEvents chKPod4 As New OpstCheckBox
    Private WithEvents chKPod5 As New OpstCheckBox
    Private WithEvents chKPod6 As New OpstCheckBox
    Private WithEvents chKPod7 As New OpstCheckBox
    Private WithEvents chPrikSlika As New OpstCheckBox
    Private WithEvents txtAktKom As New StrTextBox(1, "DN ", True, Nothing)

    Private chPoIzbor As New OpstCheckBox
    Private chSite1 As New OpstCheckBox
    Private chKomKomerc As New OpstCheckBox

    Private WithEvents cmdExcel As New System.Windows.Forms.Button

#End Region

#End Region

#Region " Grupi i rakav raspored na kontroli "

    Private grboxPodr As New GroupBox
    Private grboxDesno As New GroupBox

#End Region

End Class
