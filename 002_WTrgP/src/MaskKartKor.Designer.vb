Imports MK.Validacija
Imports MK.Pecatenje
Imports MK.Podatoci
Imports MK.Proizvod

Imports MK.WindowsUI.Docs

Partial Public Class MaskKartKor
    Inherits MaskOpst

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Public lblSifOe, lblImeOe, lblSifKor, lblImeKor, lblImeKor2, lblImeKor3, lblMatBr, lblMatBr2 As New System.Windows.Forms.Label
    Public lblAdresa, lblPosta, lblMesto, lblTel, lblLK, lblAktiven, lblDodAktiven As New System.Windows.Forms.Label
    Public lblSifKup, lblImeKup, lblLimit As New System.Windows.Forms.Label
    Public lblSifra_TipKartKor As New System.Windows.Forms.Label
    Public lblIme_TipKartKor As New System.Windows.Forms.Label
    Public lblPoc_Popust As New System.Windows.Forms.Label
    Dim GreskaProv As New System.Windows.Forms.ErrorProvider
    Friend WithEvents txtSifOe As New TugaSifra("OrgEd", 3, lblImeOe, GreskaProv)
    Private WithEvents txtImeKor As New StrTextBox(30, "", False, GreskaProv)
    Friend WithEvents txtImeKor2 As New StrTextBox(30, "", True, GreskaProv)
    Friend WithEvents txtImeKor3 As New StrTextBox(30, "", True, GreskaProv)
    Friend WithEvents txtAdresa As New StrTextBox(30, "", True, GreskaProv)
    Friend WithEvents txtPosta As New StrTextBox(5, "", True, GreskaProv)
    Friend WithEvents txtMesto As New StrTextBox(15, "", True, GreskaProv)
    Friend WithEvents txtTel As New StrTextBox(12, "", True, GreskaProv)
    Friend WithEvents txtLK As New OpstTextBox
    Friend WithEvents txtMatBr2 As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 13)
    Friend WithEvents txtMatBr3 As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 13)
    Friend WithEvents txtAktiven As New StrTextBox(1, "ND", False, GreskaProv)
    Friend WithEvents txtLimit As New NumTextBox("+0")
    Friend WithEvents txtSifKup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv)
    Public lblSifra_Oe_Podigni As New System.Windows.Forms.Label
    Public lblImeOePodigni As New System.Windows.Forms.Label
    Friend WithEvents txtSifra_oe_Podigni As New TugaSifra("OrgEd", 6, lblImeOePodigni, GreskaProv)
    Friend WithEvents txtSifra_TipKartKor As New TugaSifra("TipKartKor", 4, lblIme_TipKartKor, GreskaProv)
    Friend WithEvents txtPoc_Popust As New NumTextBox("+0")
    Public lblRegBrLK As New System.Windows.Forms.Label
    Friend WithEvents txtRegBrLK As New OpstTextBox
    Friend WithEvents txtRegBrKor2 As New OpstTextBox
    Friend WithEvents txtRegBrKor3 As New OpstTextBox
    Dim grboxOsn, grboxDrPod, grboxKraj As New GroupBox
    Private lblTelmobil As New System.Windows.Forms.Label
    Private WithEvents txtTelmobil As New StrTextBox(20, "", True, GreskaProv)
    Private lblProfes As New System.Windows.Forms.Label
    Private WithEvents txtProfes As New StrTextBox(50, "", True, GreskaProv)
    Private lblTuzen As New System.Windows.Forms.Label
    Private lblDodTuzen As New System.Windows.Forms.Label
    Friend WithEvents txtTuzen As New StrTextBox(1, "DN", False, GreskaProv)
    Friend WithEvents txtSifKor As Kluc

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		'
		'MaskKartKor
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(656, 365)
		Me.Name = "MaskKartKor"

	End Sub
End Class
