Partial Class PodgOcekRealiz
Inherits PodgOpst
Dim GreskaProv As New ErrorProvider

Dim lblOrgEd, lblImeOrgEd As New Label
Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
Dim lblOd, lblDo As New Label
Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
Dim lblch As New Label
Dim chSite As New OpstCheckBox
Dim lblKto, lblImeKto As New Label
Private WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, Nothing)
Dim lblKomintOd, lblImeKomintOd, lblKomintDo As New Label
Private WithEvents txtKomintOd As New TugaSifra("Komint", 6, lblImeKomintOd, Nothing)
Private WithEvents txtKomintDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
Dim lblKniga, lblOpisKniga As New Label
Private WithEvents txtKniga As New StrTextBox(1, "21", False, GreskaProv)
Dim lblPoKomint As New Label
Dim chPoKomint As New OpstCheckBox
Dim lblPat, lblImePat As New Label
Private WithEvents txtPat As New TugaSifra("Patnici", 3, lblImePat, Nothing)
Dim lblLstPat As New Label
Private WithEvents lstPat As New OpstChkListBox
Dim lblIstTek As New Label
Private WithEvents txtIstTek As New StrTextBox(1, "TI", False, GreskaProv)
Dim lblOpisIstTek As New Label
Dim lblPoSkala As New Label
Private WithEvents chPoSkala As New OpstCheckBox
Dim lblSkala1 As New Label
Private WithEvents optSkala1 As New OpstRadioButton
Dim lblSkala2 As New Label
Private WithEvents optSkala2 As New OpstRadioButton
Dim lblTipKup, lblImeKup As New Label
Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)
Dim lblPoIOS As New Label
Private WithEvents chPoIOS As New OpstCheckBox
Dim lblDatumPresm As New Label
Private WithEvents txtDatumPresm As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

End Class
