Partial Public Class PodgSpecOtvSta

#Region " Windows Form Designer generated code "

    Private components As System.ComponentModel.IContainer

    Dim GreskaProv As New ErrorProvider

    'Ova e zatoa sto se kreira sekvencijata na tabovi.
    Dim WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Dim WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Dim WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Dim WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)

    Dim lblPodr As New Label, lblPodrOpis As New Label
    Dim WithEvents txtPodr As New StrTextBox(1, "AS", False, GreskaProv)

    'Nazivi na konta
    Dim lblKto As New Label, lblImeKto As New Label
    Dim WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, Nothing)
    Dim lblKtoKontra As New Label, lblImeKtoKontra As New Label
    Dim WithEvents txtKtoKontra As New TugaSifra("Anal", 10, lblImeKtoKontra, Nothing)
    Dim lblKonta As New Label
    Dim WithEvents lstKonta As New OpstChkListBox
    ' Od i Do Sifri....
    Dim lblSifra As New Label, lblImeSifra As New Label, lblImeSifraDo As New Label, lblSifraDo As New Label
    Dim WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeSifra, Nothing), txtSifraDo As New TugaSifra("Komint", 6, lblImeSifraDo, Nothing)

    'Org Ed...
    Dim lblOrgEd As New Label, lblImeOrgEd As New Label
    Dim WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Dim lblGOrgEd As New Label, lblGImeOrgEd As New Label
    Dim WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Dim lblLstOE As New Label
    Dim WithEvents lstOrgEd As New OpstChkListBox

    Dim lblNivo As New Label, lblImeNivo As New Label
    Dim WithEvents txtNivo As New TugaSifra("Nivo", 2, lblImeNivo, True, Nothing)

    'Datumi Kretanje...
    Dim lblFraOd As New Label, lblFraDo As New Label
    Dim WithEvents txtFraOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema), txtFraDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite As New OpstCheckBox, lblDatUplOd As New Label, lblDatUplDo As New Label
    Dim WithEvents txtDatUplOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema), txtDatUplDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite1 As New OpstCheckBox, lblch As New Label, lblch1 As New Label
    Dim lblDatFaktOd As New Label, lblDatFaktDo As New Label, lblch2 As New Label
    Dim WithEvents txtDatFaktOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema), txtDatFaktDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite2 As New OpstCheckBox, lblDatNalOd As New Label, lblDatNalDo As New Label, lblch3 As New Label
    Dim WithEvents txtDatNalOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema), txtDatNalDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite3 As New OpstCheckBox

    Dim lblPod1 As New Label, lblImePod1 As New Label
    Dim WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Dim lblPod2 As New Label, lblImePod2 As New Label
    Dim WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Dim lblPod3 As New Label, lblImePod3 As New Label
    Dim WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Dim lblPod4 As New Label, lblImePod4 As New Label
    Dim WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Dim lblPod5 As New Label, lblImePod5 As New Label
    Dim WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    Dim lblPod6 As New Label, lblImePod6 As New Label
    Dim WithEvents txtPod6 As New TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)
    Dim lblPod7 As New Label, lblImePod7 As New Label
    Dim WithEvents txtPod7 As New TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)

    Dim lblChPod1 As New Label
    Dim WithEvents chKPod1 As New OpstCheckBox
    Dim lblChPod2 As New Label
    Dim WithEvents chKPod2 As New OpstCheckBox
    Dim lblChPod3 As New Label
    Dim WithEvents chKPod3 As New OpstCheckBox
    Dim lblChPod4 As New Label
    Dim WithEvents chKPod4 As New OpstCheckBox
    Dim lblChPod5 As New Label
    Dim WithEvents chKPod5 As New OpstCheckBox
    Dim lblChPod6 As New Label
    Dim WithEvents chKPod6 As New OpstCheckBox
    Dim lblChPod7 As New Label
    Dim WithEvents chKPod7 As New OpstCheckBox

    Dim lblSifraTip As New Label, lblImeSifraTip As New Label
    Dim WithEvents txtSifraTip As New TugaSifra("TipKomint", 3, lblImeSifraTip, True, Nothing)

    Dim lblKomerc As New Label, lblImeKomerc As New Label
    Dim WithEvents txtKomerc As New TugaSifra("Patnici", 3, lblImeKomerc, Nothing)


    Dim lblGPat As New Label, lblImeGPat As New Label
    Dim WithEvents txtGPat As New TugaSifra("GrPat", 6, lblImeGPat, True, Nothing)

    Dim lblIstTek As New Label
    Dim WithEvents txtIstTek As New StrTextBox(1, "TI", False, GreskaProv)
    Dim lblOpisIstTek As New Label
    Dim lblChTipKup As New Label
    Dim WithEvents chTipKup As New OpstCheckBox
    Dim lblChKomint As New Label
    Dim WithEvents chKomint As New OpstCheckBox
    Dim lblZbirno As New Label
    Dim WithEvents chZbirno As New OpstCheckBox
    Dim lblSiteOdobr As New Label
    Dim WithEvents chSiteOdobr As New OpstCheckBox
    Dim lblKupDobCel As New Label
    Dim WithEvents chKupDobCel As New OpstCheckBox
    Dim lblTipKup As New Label
    Dim WithEvents lstTipKup As New OpstChkListBox
    Dim lblImeKomint As New Label
    Dim WithEvents txtImeOd As New OpstTextBox, txtImeDo As New OpstTextBox
    Dim lblKupDob As New Label
    Dim WithEvents chKupDob As New OpstCheckBox
    'Radio za sortiranje
    Dim WithEvents optPoDatDok As New OpstRadioButton, optPoDatDosp As New OpstRadioButton
    Dim grboxKomint As New GroupBox, grboxSelect As New GroupBox
    Dim grboxPoSto As New GroupBox, grboxOrgEd As New GroupBox, lblTipDokLst As New Label
    Dim lstTipDok As New OpstChkListBox, lblParBaza As New Label
    Dim WithEvents chParBaza As New OpstCheckBox
    Dim lblGrupiran As New Label
    Dim chGrupiran As New OpstCheckBox, grboxBaza2 As New GroupBox
    Dim lblStavki As New Label
    Dim WithEvents chStavki As New OpstCheckBox
    Dim lblSamoGrupi As New Label
    Dim WithEvents chSamoGrupi As New OpstCheckBox

    Dim lblGradovi As New Label, lstGradovi As New OpstChkListBox
    Dim lblReg As New Label, lstReg As New OpstChkListBox
    Dim lblGroup As New Label
    Dim WithEvents lstGroup As New OpstListBox
    Dim lblIKupIDob As New Label
    Dim WithEvents chIKupIDob As New OpstCheckBox
    Dim lblISiteKupDob As New Label
    Dim WithEvents chISiteKupDob As New OpstCheckBox
    Dim lblDivizija As New Label, lblImeDivizija As New Label
    Dim WithEvents txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)
    Dim lblTopN As New Label
    Dim WithEvents txtTopN As New NumTextBox(5)
    Dim lblDevSpec As New Label
    Dim WithEvents chDevSpec As New OpstCheckBox
    Dim lblVal As New Label, lblImeVal As New Label
    Dim WithEvents txtVal As New TugaSifra("KrsLista", 3, lblImeVal, Nothing)
    Dim lblPrikNeplUpl As New Label
    Dim WithEvents chPrikNezatvUpl As New OpstCheckBox
    Dim lblBrPocSo As New Label
    Dim WithEvents txtBrPocSo As New OpstTextBox
    Dim lblSaldo As New Label
    Dim WithEvents txtSaldoOd As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
    Dim WithEvents txtSaldoDo As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
    Dim lblSaldoFakt As New Label
    Dim WithEvents txtSaldoFaktOd As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
    Dim WithEvents txtSaldoFaktDo As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
    Dim lblIzvEOS As New Label
    Dim WithEvents chEOS As New OpstCheckBox

    Dim lblZaZatv As New Label
    Dim WithEvents chZaZatv As New OpstCheckBox

    Dim lblchNivo As New Label
    Dim WithEvents chNivo As New OpstCheckBox
    Dim lblNivoIstTek As New Label
    Dim WithEvents txtNivoIstTek As New StrTextBox(1, "IT", False, GreskaProv)
    Dim lblNivoOpisIstTek As New Label

    Dim grboxPrik As New GroupBox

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
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

#End Region

End Class
