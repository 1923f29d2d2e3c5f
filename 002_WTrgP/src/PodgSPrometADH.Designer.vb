Imports System.ComponentModel

Partial Public Class PodgSPrometADH
    Inherits PodgOpst

    Private GreskaProv As New ErrorProvider
    Private lblOrgEd As New Label
    Private WithEvents lstOrgEd As New OpstTugaComboBox("OrgEd", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblch As New Label
    Private lblBrKasa As New Label
    Private WithEvents txtBrKasa As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblOper As New Label
    Private lblImeOper As New Label
    Private WithEvents txtOper As New TugaSifra("Operatori", 6, lblImeOper, Nothing, True)
    Private lblGrpKasa As New Label
    Private WithEvents txtGrp_Kasa As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)


    Private lblKlucSodrz As New Label
    Private lblIme_KlucSodrz As New Label
    Private WithEvents lstKlucSodrz As New OpstChkListBox
    Private grboxKlucSodrz As New GroupBox

    Private lblStavki As New Label
    Private WithEvents chStavki As New OpstCheckBox

    Private lblTopLista As New Label
    Private WithEvents chTopLista As New OpstCheckBox

    Private lblDob As New Label
    Private lblImeDob As New Label
    Private WithEvents txtDob As New TugaSifra("Komint", 6, lblImeDob, Nothing)

    Private lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox
    Private WithEvents optPoKor As New OpstRadioButton
    Private WithEvents optPoArt As New OpstRadioButton
    Private grboxOpt As New GroupBox

    Private lblTipKor As New Label
    Private lblImeTipKor As New Label
    Private WithEvents txtTipKor As New TugaSifra("TipKartKor", 2, lblImeTipKor, Nothing)
    Private lblKomint As New Label
    Private lblImeKomint As New Label
    Private WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKomint, Nothing)

    Private components As IContainer
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> Private Sub _
     InitializeComponent()

        '
        'PodgPromPoSmetki
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgPromPoSmetki"

    End Sub
End Class


Partial Public Class PodgSpOtv
	Inherits PodgOpst

	Private GreskaProv As New ErrorProvider
	Private lblDatDo As New Label
	Private WithEvents txtDatDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

	Private lblKto As New Label
	Private lblImeKto As New Label
	Private WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, Nothing)

	Private components As IContainer
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
		MyBase.Dispose(disposing)
	End Sub
	<System.Diagnostics.DebuggerStepThrough()> Private Sub _
	 InitializeComponent()

		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(656, 365)
		Me.Name = "PodgSpOtv"

	End Sub
End Class
