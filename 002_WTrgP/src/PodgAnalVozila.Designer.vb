Partial Class PodgAnalVozila
    Inherits WTrgP.PodgOpst

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Dim GreskaProv As ErrorProvider = New ErrorProvider
    Dim lblIzv As Label = New Label
    Private WithEvents lstIzv As OpstSifComboBox = New OpstSifComboBox(False, OpstSifrovnik.KakovSifrovnikString.SamoIme)
    Dim lblOrgEd As Label = New Label
    Dim lblImeOrgEd As Label = New Label
    Private WithEvents txtOrgEd As TugaSifra = New TugaSifra("OrgEd", 6, lblImeOrgEd)
    Dim lblGOrgEd As Label = New Label
    Dim lblGImeOrgEd As Label = New Label
    Private WithEvents txtGOrgEd As TugaSifra = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True)
    Dim lblArt As Label = New Label
    Dim lblImeArt As Label = New Label
    Private WithEvents txtArt As TugaSifra = New TugaSifra("KatArt", 6, lblImeArt)
    Dim lblKontrSer As Label = New Label
    Private WithEvents txtKontrSer As OpstTextBox = New OpstTextBox
    Dim lblKontrSerExt As Label = New Label
    Private WithEvents txtKontrSerExt As OpstTextBox = New OpstTextBox
    Dim lblAltKontrSer As Label = New Label
    Private WithEvents txtAltKontrSer As OpstTextBox = New OpstTextBox
    Dim lblOd As Label = New Label
    Dim lblDo As Label = New Label
    Private WithEvents txtOd As DatumTextBox = New DatumTextBox(WTrgP.DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As DatumTextBox = New DatumTextBox(WTrgP.DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite As OpstCheckBox = New OpstCheckBox
    Dim chDatVnes As OpstCheckBox = New OpstCheckBox
    Dim lblTipDok As Label = New Label
    Private WithEvents txtListTipDok As OpstTextBox = New OpstTextBox
    Dim lblTipNal As Label = New Label
    Dim lblImeTipNal As Label = New Label
    Private WithEvents txtTipNal As TugaSifra = New TugaSifra("TipNal", 6, lblImeTipNal)
    Dim lblBrNalOd As Label = New Label
    Dim lblBrNalDo As Label = New Label
    Private WithEvents txtBrNalOd As OpstTextBox = New OpstTextBox
    Private WithEvents txtBrNalDo As OpstTextBox = New OpstTextBox
    Dim lblDatNalOd As Label = New Label
    Dim lblDatNalDo As Label = New Label
    Private WithEvents txtDatNalOd As DatumTextBox = New DatumTextBox(WTrgP.DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatNalDo As DatumTextBox = New DatumTextBox(WTrgP.DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite1 As OpstCheckBox = New OpstCheckBox
    Dim lblBrDok As Label = New Label
    Private WithEvents txtBrDokOd As OpstTextBox = New OpstTextBox
    Private WithEvents txtBrDokDo As OpstTextBox = New OpstTextBox
    Dim lblKomint As Label = New Label
    Dim lblImeKomint As Label = New Label
    Private WithEvents txtKomint As TugaSifra = New TugaSifra("Komint", 6, lblImeKomint)
    Private WithEvents lstObj As WTrgP.OpstSifComboBox = New WTrgP.OpstSifComboBox(True, WTrgP.OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Dim lblSifra_Obj As Label = New Label
    Dim lblch As Label = New Label
    Dim lblch1 As Label = New Label
    Dim lblPatnik As Label = New Label
    Dim lblImePat As Label = New Label
    Private WithEvents txtPat As WTrgP.TugaSifra = New WTrgP.TugaSifra("Patnici", 4, lblImePat, Nothing, True)
    Dim lblNivo As Label = New Label
    Dim lblImeNivo As Label = New Label
    Private WithEvents txtNivo As WTrgP.TugaSifra = New WTrgP.TugaSifra("Nivo", 6, lblImeNivo, True)
    Dim lblSifMst As Label = New Label
    Dim lblImeMst As Label = New Label
    Private WithEvents txtSifMest As WTrgP.TugaSifra = New WTrgP.TugaSifra("ProdMest", 6, lblImeMst, Nothing, True)
    Dim lblOperator As Label = New Label
    Private WithEvents txtOperator As WTrgP.OpstTextBox = New WTrgP.OpstTextBox
    Dim optVlez As WTrgP.OpstCheckBox = New WTrgP.OpstCheckBox
    Dim optIzlez As WTrgP.OpstCheckBox = New WTrgP.OpstCheckBox
    Dim optPrenVlez As WTrgP.OpstCheckBox = New WTrgP.OpstCheckBox
    Dim optPrenIzlez As WTrgP.OpstCheckBox = New WTrgP.OpstCheckBox

    Dim grboxPodr As GroupBox = New GroupBox
    Dim grboxOrgEd As GroupBox = New GroupBox
    Dim grboxDesnoDrugo As GroupBox = New GroupBox
    Dim grboxVlIzl As GroupBox = New GroupBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgAnalVozila"

    End Sub

End Class
