' Builds a parameter form on the shared PodgOpst base that collects a number of up to six digits
' and passes it to IzvFin.PecKomp. NacrtajEkran lays out the fields, and IzvrsiPrikaz reads them
' and runs the report. When the CijaFakt parameter holds one particular value, a second text field
' is shown and its value is passed as well.
Option Strict Off
Option Explicit On 
Imports System.ComponentModel

Public Class PodgPecKomp
	Inherits WTrgP.PodgOpst

	Public Sub New(ByVal AktMoznost As String)
		MyBase.New("", AktMoznost)

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call

	End Sub

	Private GreskaProv As New ErrorProvider
	Private lblBrKomp As New Label
	Private WithEvents txtBrKomp As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 6)
	Private lblBrProt As New Label
	Private WithEvents txtBrProt As New OpstTextBox
	''' <summary>
	''' Read once per form instance. NacrtajEkran and IzvrsiPrikaz compare it with the same literal,
	''' so the second field is read only when it was also added to the screen.
	''' </summary>
	Private KojaFirma As String = TekParam.ZemiStr("CijaFakt")

	Protected Overrides Function ImeIzvestaj() As String
		Return "PE^ATEWE NA KOPMENZACIJA"
	End Function

	Protected Overrides Sub NacrtajEkran()
		GreskaProv.ContainerControl = Me
		OpstiPodatociForma("meni-toplist", 550, fontTekNum, 9, 880)
		SetirajParamForma(TekProm.TipoviMaski.Mala)
		NovContainer(pnlLev)
		NovBezGroup()
		NadoluTekMe(0.01)
		DodPoleMe("p-br_komp", 6, lblBrKomp, txtBrKomp)
		If KojaFirma = "GARMERO" Then
			DodPoleMe("p-br_prot", 6, lblBrProt, txtBrProt)
		End If
		ZavrsiNovBezGroup()
		NovContainer(pnlDesen)
		DefContainer()
	End Sub

	Protected Overrides Sub DrugoLoad()
		ActiveControl = txtBrKomp
	End Sub

	Protected Overrides Sub NaknPoPotv()
		ActiveControl = txtBrKomp
	End Sub

	Protected Overrides Sub IzvrsiPrikaz()
		Dim BrKomp As Integer = ObjVoInt(txtBrKomp.Text.Trim)
		Dim BrProt As String = String.Empty
		' Without this match BrProt stays String.Empty, so PecKomp always receives a string, never
		' Nothing.
		If KojaFirma = "GARMERO" Then
			BrProt = ObjVoStr(txtBrProt.Text.Trim)
		End If
		IzvFin.PecKomp(KadeIzv, BrKomp, BrProt, 1)
	End Sub

    Protected Overrides Function DefMeniLevo() As String()
		Return New String() {"", "a-komp_sost", "a-komp_pec", "a-komp_anal", "h-F8p", "h-F11", "h-F12"}
	End Function
End Class
