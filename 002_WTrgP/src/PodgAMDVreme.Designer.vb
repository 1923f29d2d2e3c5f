Partial Class PodgAMDVreme
    Inherits WTrgP.PodgOpst

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Dim GreskaProv As New ErrorProvider

    Dim lblOrgEd As New Label
    Dim lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New WTrgP.TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Dim lblGOrgEd As New Label
    Dim lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New WTrgP.TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

    Dim lblLstOE As New Label
    Private WithEvents lstOrgEd As New WTrgP.OpstChkListBox
    Dim lblOd As New Label
    Dim lblDo As New Label
    Private WithEvents txtOd As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Dim chSite As New WTrgP.OpstCheckBox
    Dim chDatVnes As New WTrgP.OpstCheckBox

    Dim lblTipDok As New Label
    Dim lblImeTipDok As New Label
    Private WithEvents txtTipDok As New WTrgP.TugaSifra("TipDok", 6, lblImeTipDok, Nothing)

    Dim lblVlIz As New Label
    Dim lblOpisVlIz As New Label
    Private WithEvents txtVlIz As New WTrgP.StrTextBox(1, "IVS", False, GreskaProv)

    Dim lblTipNal As New Label
    Dim lblImeTipNal As New Label
    Private WithEvents txtTipNal As New WTrgP.TugaSifra("TipNal", 6, lblImeTipNal, Nothing)

    Dim lblBrNalOd As New Label
    Dim lblBrNalDo As New Label
    Private WithEvents txtBrNalOd As New WTrgP.OpstTextBox
    Private WithEvents txtBrNalDo As New WTrgP.OpstTextBox
    Dim lblDatNalOd As New Label
    Dim lblDatNalDo As New Label
    Private WithEvents txtDatNalOd As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatNalDo As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite1 As New WTrgP.OpstCheckBox

    Dim lblBrDok As New Label
    Private WithEvents txtBrDokOd As New WTrgP.OpstTextBox
    Private WithEvents txtBrDokDo As New WTrgP.OpstTextBox
    Dim lblKomint As New Label
    Dim lblImeKomint As New Label
    Private WithEvents txtKomint As New WTrgP.TugaSifra("Komint", 6, lblImeKomint, Nothing)
    Private WithEvents lstObj As New WTrgP.OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Dim lblSifra_Obj As New Label

    Dim lblch As New Label
    Dim lblch1 As New Label
    Dim lblSamoFisc As New Label
    Dim chSamoFisc As New WTrgP.OpstCheckBox
    Dim lblPatnik As New Label
    Dim lblImePat As New Label
    Private WithEvents txtPat As New WTrgP.TugaSifra("Patnici", 4, lblImePat, Nothing, True)
    Dim lblNivo As New Label
    Dim lblImeNivo As New Label
    Private WithEvents txtNivo As New WTrgP.TugaSifra("Nivo", 6, lblImeNivo, True, Nothing)
    Dim lblSifMst As New Label
    Dim lblImeMst As New Label
    Private WithEvents txtSifMest As New WTrgP.TugaSifra("ProdMest", 6, lblImeMst, Nothing, True)

    Dim lblOperator As New Label
    Private WithEvents txtOperator As New WTrgP.OpstTextBox

    Dim optPoTipDok As New WTrgP.OpstRadioButton
    Dim optPoDatum As New WTrgP.OpstRadioButton

    Dim grboxPodr As New GroupBox
    Dim grboxOrgEd As New GroupBox
    Dim grboxDesnoDrugo As New GroupBox
    Dim grboxGrpBy As New GroupBox
    Dim lblSamoNeFisc As New Label
    Dim chSamoNeFisc As New WTrgP.OpstCheckBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PodgAMDVreme
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgAMDVreme"

    End Sub

End Class
