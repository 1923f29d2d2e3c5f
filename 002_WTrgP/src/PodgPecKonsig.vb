' Builds one parameter form whose behaviour depends on KojIzv. For "PocNabC" it shows only an
' organisational unit field and passes that value to IzvFin.PregPocNabC. For other values it also
' shows a document code field and a from–to document number range, and it prints each number in
' the range separately. With "PakLista" each document goes through IzvMater.PakingLista, and
' otherwise through IzvMater.Konsignacija. NacrtajEkran, DrugoLoad, ImeIzvestaj and ImeInterno all
' read sKojIzv, so KojIzv must be set before the form is drawn and loaded. The Validating handlers
' trim each input when focus leaves it.
Option Strict Off
Option Explicit On 
Imports System.ComponentModel
Imports System
Imports System.Data.ODBC

Public Class PodgPecKonsig
	Inherits WTrgP.PodgOpst

	Public Sub New(ByVal AktMoznost As String)
		MyBase.New("", AktMoznost)

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call
	End Sub

	Private WithEvents MojKomintent As New BazaKomint
	Private GreskaProv As New ErrorProvider()
	Private txtPoraka As TextBox = New TextBox
	Private lblOrgEd As Label = New Label
	Private lblImeOrgEd As Label = New Label
	Private WithEvents txtOrgEd As TugaSifra = New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
	Private lblSifraDok As Label = New Label
	Private lblImeDok As Label = New Label
	Private WithEvents txtSifraDok As TugaSifra = New TugaSifra("TipDok", 6, lblImeDok, GreskaProv)
	Private lblBrDok As Label = New Label
	Private WithEvents txtBrDok As NumTextBox = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
	Private WithEvents txtBrDokDo As NumTextBox = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
	''' <summary>
	''' Code elsewhere in this class also tests for "PakLista". Any other value falls through to the
	''' consignment printing path and its title.
	''' </summary>
	Private sKojIzv As String 'Konsig,PocNabC
	Protected Overrides Function DaliMozePrekin() As Boolean
		Return True
	End Function

	Protected Overrides Function ImeIzvestaj() As String
		If sKojIzv = "PocNabC" Then
			Return "PREGLED NA PO^ETNI NABAVNI CENI"
		ElseIf sKojIzv = "PakLista" Then
			Return ""
		Else
			Return "PE^ATEWE NA DOKUMENTI OD MAGACIN TIP S"
		End If
	End Function

	Protected Overrides Function ImeInterno() As String
		' The user name is combined with the report kind, so each kind yields a different internal
		' name for the same user.
		Return ImeNaUserot + sKojIzv + "PodgPecKonsig"
	End Function

	Protected Overrides Sub NacrtajEkran()
		GreskaProv.ContainerControl = Me
		OpstiPodatociForma("p-pr_dev_kalk", 550, fontTekNum, 9, 880)
		SetirajParamForma(TekProm.TipoviMaski.Mala)
		NovContainer(pnlLev)
		NovBezGroup()
		NadoluTekMe(0.1)
		DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
		' IzvrsiPrikaz reads these document fields only when the kind is not "PocNabC", which
		' keeps the layout and the report path consistent.
		If sKojIzv <> "PocNabC" Then
			DodPoleOpisMe("m-SifDok", 6, lblSifraDok, txtSifraDok, lblImeDok, 10)
			DodPoleMe("p-br_ecd", 6, lblBrDok, txtBrDok)
			' Adds the end of the range to the right of txtBrDok, on the same label row.
			DodPoleMeDesnoTxt(1, 6, lblBrDok, txtBrDokDo)
		End If
		ZavrsiNovBezGroup()
		NovContainer(pnlDesen)
		DefContainer()
	End Sub

	Protected Overrides Sub DrugoLoad()
		ActiveControl = txtOrgEd
		If sKojIzv = "PakLista" Then
			lblBrDok.Text = resTek.GetStrRob("m-brdok")
		End If
		IminjataPostavi()
	End Sub

	Private Sub IminjataPostavi()
		txtOrgEd.Name = "tOrgEd"
		txtSifraDok.Name = "tSifraDok"
		txtBrDok.Name = "tBrDok"
		txtBrDokDo.Name = "tBrDokDo"
	End Sub

	Protected Overrides Sub NaknPoPotv()
		ActiveControl = txtOrgEd
	End Sub

	Protected Overrides Function TocnaVisina() As Integer
		Return ZgolemenaVisina(2)
	End Function

	Protected Overrides Sub IzvrsiPrikaz()
		Dim sBrDok As String
		Dim UkolBrDok, i As Integer
		Dim da As Boolean = True
		If sKojIzv = "PocNabC" Then
			IzvFin.PregPocNabC(KadeIzv, txtOrgEd.Text)
		Else
			' If the end is blank, only the start number is printed. Example: from 10 to 12 gives
			' 12 − 10 + 1 = 3 documents (10, 11, 12). If the end is below the start, the count is
			' zero or less and the loop does not run.
			If txtBrDokDo.Text.Trim = "" Then
				UkolBrDok = 1
			Else
				UkolBrDok = TxtVoInt(txtBrDokDo.Text.Trim) - TxtVoInt(txtBrDok.Text.Trim) + 1
			End If
			' For 50 or more documents the user is asked to confirm, with No as the default.
			' Declining prints nothing.
			If UkolBrDok >= 50 Then
				da = Msg.Norrelor("p-brdok", DaNe.Ne)
			End If
			If da Then
				For i = 0 To UkolBrDok - 1
					' Consecutive numbers are built from the start value. Each number is passed as
					' both bounds to Konsignacija, so every call covers exactly one document.
					sBrDok = Convert.ToString(TxtVoInt(txtBrDok.Text.Trim) + i)
					If sKojIzv = "PakLista" Then
						IzvMater.PakingLista(KadeIzv, txtOrgEd.Text, sBrDok, TipObrazec.Faktura, 1, txtSifraDok.Text)
					Else
						IzvMater.Konsignacija(KadeIzv, txtOrgEd.Text.Trim, "", "", "", "", "", "", "", txtSifraDok.Text.Trim, "", "", sBrDok, sBrDok, "", "", "", "", "", KojaZaliha.Site, GrupirajPo.PoDokument, "Pecati", DaNe.Da, "", DaNe.Ne, DaNe.Ne, DaNe.Ne)
					End If
				Next
			End If
		End If
	End Sub

	''' <summary>
	''' Trimming on validation means the values IzvrsiPrikaz reads are normally already trimmed,
	''' including in the PakingLista call, which does not trim them itself.
	''' </summary>
	Private Sub txtorged_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtOrgEd.Validating
		txtOrgEd.Text = Trim(txtOrgEd.Text)
	End Sub

	Private Sub txtBrDok_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtBrDok.Validating
		txtBrDok.Text = Trim(txtBrDok.Text)
	End Sub

	Private Sub txtBrDokDo_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtBrDokDo.Validating
		txtBrDokDo.Text = Trim(txtBrDokDo.Text)
	End Sub

    Private Sub txtSifraDok_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtSifraDok.Validating
        txtSifraDok.Text = Trim(txtSifraDok.Text)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-pregart", "a-pregkomint", "a-kartart", "a-kartkup", "a-analmatdok"}
    End Function

	Public Property KojIzv() As String
		Get
			Return sKojIzv
		End Get
		Set(ByVal Value As String)
			sKojIzv = Value
		End Set
	End Property
End Class
