Partial Class PodgStasaniFakt
    Inherits WTrgP.PodgOpst

    Private GreskaProv As New ErrorProvider
    Private lblKomint As New Label
    Private lblImeKomint As New Label
    Private lblImeKomintOd As New Label
    Private WithEvents txtKomintOd As New TugaSifra("Komint", 6, lblImeKomintOd, Nothing)
    Private WithEvents txtKomintDo As New TugaSifra("Komint", 6, lblImeKomint, Nothing)
    Private lblTipKup As New Label
    Private lblImeKup As New Label
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)
    Private lblPod1 As New Label
    Private lblImePod1 As New Label
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Private lblPod2 As New Label
    Private lblImePod2 As New Label
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Private lblPod3 As New Label
    Private lblImePod3 As New Label
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Private lblPod4 As New Label
    Private lblImePod4 As New Label
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Private lblPod5 As New Label
    Private lblImePod5 As New Label
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    Private lblSifraTip As New Label
    Private lblImeSifraTip As New Label
    Private WithEvents txtSifraTip As New TugaSifra("TipKomint", 3, lblImeSifraTip, True, Nothing)
    Private lblNivo As New Label
    Private lblImeNivo As New Label
    Private WithEvents txtNivo As New TugaSifra("Nivo", 4, lblImeNivo, Nothing, True)
    Private lblAktKom As New Label
    Private lblDodAktKom As New Label
    Private WithEvents txtAktKom As New StrTextBox(1, "DN ", True, Nothing)
    Private lblMozeIspor As New Label
    Private lblDodMozeIspor As New Label
    Private WithEvents txtMozeIspor As New StrTextBox(1, "DN ", True, Nothing)
    Private lblPatnik As New Label
    Private lblImePat As New Label
    Private WithEvents txtPat As New TugaSifra("Patnici", 3, lblImePat, Nothing, True)
    Private lblIstTek As New Label
    Private WithEvents txtIstTek As New StrTextBox(1, "TI", False, GreskaProv)
    Private lblOpisIstTek As New Label
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblch As New Label
    Private lblGradovi As New Label
    Private lstGradovi As New OpstChkListBox
    Private lblReg As New Label
    Private lstReg As New OpstChkListBox
    Private lblDatDolg As New Label
    Private WithEvents txtDatDolg As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents optPoPatnik As New OpstRadioButton
    Private WithEvents optPoKomint As New OpstRadioButton
    Private lblDen1 As New Label
    Private lblDen2 As New Label
    Private WithEvents txtDen1 As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtDen2 As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblDivizija As New Label
    Private lblImeDivizija As New Label
    Private WithEvents txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)
    Private grboxGrp As New GroupBox
    Private lblKonto As New Label
    Private lblImeKonto As New Label
    Private WithEvents txtKonto As New TugaSifra("Anal", 4, lblImeKonto, GreskaProv)

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PodgStasaniFakt
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = ""

    End Sub

End Class
