''' <summary>
''' Builds a screen for cash-in/cash-out entry and for buttons that run an X report, a Z report, a
''' reprint of the last receipt and, only when FiskDriv.AktivenDriv is true while the screen is laid
''' out, a copy request. Every button handler disables its own button, then sends the work to
''' FiskDriv when FiskDriv.AktivenDriv is true or to FiskKS otherwise, and finally re-enables the
''' button. If the called routine raises an exception, the re-enable line is not reached. The base
''' display step is left empty, and its group and button are hidden on load, so the screen only acts
''' through these buttons.
''' </summary>
Public Class PodgFiscKS

	Private GreskaProv As ErrorProvider = New ErrorProvider
	Private txtPoraka As TextBox = New TextBox
	''' <summary>
	''' Background colour shared by the cash-in/out button and the Z-report button, which sets them
	''' apart from the light yellow ones.
	''' </summary>
	Private BojaOpasnaOpcija As Color = Color.LightPink

	Private grboxFaktura As New GroupBox, grboxSelect As New GroupBox, grboxDrugo As New GroupBox
	Private grboxNaslovSmetka As GroupBox = New GroupBox
	Private grBoxZatvoriSmetka As GroupBox = New GroupBox
	Private lblPrinter As New Label, lblFisc As New Label
	Private chFisc As OpstCheckBox = New OpstCheckBox
	Private lblPariVnes As Label = New Label
	Private WithEvents txtPariVnes As NumTextBox = New NumTextBox
	Private lblPariIzlez As Label = New Label
	Private WithEvents txtPariIzlez As NumTextBox = New NumTextBox
	Private WithEvents cmdPrepec As System.Windows.Forms.Button = New System.Windows.Forms.Button
	Private WithEvents cmdNuliraj As System.Windows.Forms.Button = New System.Windows.Forms.Button
	Private WithEvents cmdKontrolenIzvestaj As System.Windows.Forms.Button = New System.Windows.Forms.Button
	Private WithEvents cmdVnesiPari As System.Windows.Forms.Button = New System.Windows.Forms.Button
	Private WithEvents cmdDijagnostika As System.Windows.Forms.Button = New System.Windows.Forms.Button
	Private WithEvents cmdKopija As System.Windows.Forms.Button = New System.Windows.Forms.Button

	Public Sub New(ByVal AktMoznost As String)
		MyBase.New("", AktMoznost, False)

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
	End Sub

	Protected Overrides Sub NacrtajEkran()
		Dim lFont As Font
		Dim tButXRep, tButNfiskRac, tButClanari As Button

		GreskaProv.ContainerControl = Me
		Text = MeniAktSite.MeniMapIme(AktMoznost)
		NovContainer(pnlLev)

		NovGroup(grboxFaktura)

		lFont = New Font("Arial", 12, FontStyle.Regular)

		DodPole("rg-vl-pari", 12, lblPariVnes, txtPariVnes)
		lblPariVnes.Font = lFont
		txtPariVnes.Font = lFont

		DodPole("rg-izl-pari", 12, lblPariIzlez, txtPariIzlez)
		lblPariIzlez.Font = lFont
		txtPariIzlez.Font = lFont

		DodButton("rg-vl-izl-pari", 15, cmdVnesiPari)
		cmdVnesiPari.Font = txtPariVnes.Font
		cmdVnesiPari.BackColor = BojaOpasnaOpcija

		ZavrsiGroup(370)

		NovBezGroup()

		NadoluTekMe(1)
		DodLabelaMe("prazen", lblPrinter)
		' The label shows which path the buttons will take: either the FISKDRIV text or "KS/Com"
		' followed by the port number from FiskKS.OdrKomPort.
		If FiskDriv.AktivenDriv Then
			lblPrinter.Text = "FISKDRIV"
		Else
			lblPrinter.Text = "KS/Com" & FiskKS.OdrKomPort()
		End If

		DodButtonMe("x-rep", 25, cmdKontrolenIzvestaj)
		' The local variable refers to the same button, so doubling its height after DodButtonMe
		' has placed it makes the button itself twice as tall.
		tButXRep = cmdKontrolenIzvestaj
		tButXRep.Height = tButXRep.Height * 2
		cmdKontrolenIzvestaj.BackColor = Color.LightYellow
		cmdKontrolenIzvestaj.Font = lFont

		NadoluTekMe(1)
		DodButtonMe("z-rep", 25, cmdNuliraj)
		tButNfiskRac = cmdNuliraj
		tButNfiskRac.Height = tButNfiskRac.Height * 2
		cmdNuliraj.Font = lFont
		cmdNuliraj.BackColor = BojaOpasnaOpcija

		NadoluTekMe(1)
		DodButtonMe("prepec-posl-ska", 25, cmdPrepec)
		tButClanari = cmdPrepec
		tButClanari.Height = tButClanari.Height * 2
		cmdPrepec.Font = lFont
		cmdPrepec.BackColor = Color.LightYellow

		' The copy button exists only in driver mode, which is why cmdKopija_Click calls FiskDriv
		' directly without checking AktivenDriv.
		If FiskDriv.AktivenDriv Then
			NadoluTekMe(1)
			DodButtonMe("kopija", 25, cmdKopija)
			With cmdKopija
				.Height = .Height * 2
				.Font = lFont
				.BackColor = Color.LightYellow
			End With
		End If


		' The right-hand container is opened only after every left-panel control has been added,
		' and DefContainer then completes the layout.
		NovContainer(pnlDesen)
		DefContainer()
	End Sub

	Protected Overrides Function ImaDodOpc() As Boolean
		Return False
	End Function

	Private Sub DefKontrola()
		Me.ActiveControl = txtPariVnes
	End Sub

	''' <summary>
	''' Aligning the cash button with the amount box has to happen here, after NacrtajEkran has
	''' positioned both of them.
	''' </summary>
	Protected Overrides Sub DrugoLoad()

		DefKontrola()
		grpKadePrikazi.Visible = False
		cmdPrikazi.Visible = False
		cmdVnesiPari.Left = txtPariVnes.Left
		lblPrinter.Font = New Font(TekProm.fontTekNum, 9)
	End Sub

	Protected Overrides Sub NaknPoPotv()
		DefKontrola()
	End Sub

	Protected Overrides Function TocnaVisina() As Integer
		Return 610
	End Function

	Protected Overrides Sub IzvrsiPrikaz()

	End Sub

	Private Sub cmdKontrolenIzvestaj_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdKontrolenIzvestaj.Click
		cmdKontrolenIzvestaj.Enabled = False
		If FiskDriv.AktivenDriv Then
			FiskDriv.XZReport("X")
		Else
			FiskKS.XReport()
		End If
		cmdKontrolenIzvestaj.Enabled = True
	End Sub

	Private Sub cmdNuliraj_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNuliraj.Click
		cmdNuliraj.Enabled = False
		If FiskDriv.AktivenDriv Then
			FiskDriv.XZReport("Z")
		Else
			FiskKS.ZReport()
		End If
		cmdNuliraj.Enabled = True
	End Sub

	Private Sub cmdPrepec_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrepec.Click
		cmdPrepec.Enabled = False
		If FiskDriv.AktivenDriv Then
			FiskDriv.PrepecatiSmetka()
		Else
			FiskKS.PrepecatiSmetka()
		End If
		cmdPrepec.Enabled = True
	End Sub

	''' <summary>
	''' Exactly one of the two amounts must be above zero, and negative or zero entries count as not
	''' given. For example, in 500 and out 0 calls PecCashIn(True, 500, …) and clears the cash-in
	''' box. In 0 and out 200 calls PecCashIn(False, -200, …), passing the amount negated. When both
	''' are positive, or neither is, only a message is shown and both boxes keep their text.
	''' </summary>
	Private Sub cmdVnesiPari_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdVnesiPari.Click
		Dim nVnesPari, nIzlezPari As Decimal

		cmdVnesiPari.Enabled = False

		nVnesPari = Konv.TxtVoDec(txtPariVnes.Text)
		nIzlezPari = Konv.TxtVoDec(txtPariIzlez.Text)

		If nVnesPari > 0 AndAlso nIzlezPari > 0 Then
			MsgBox("Only CASH IN or CASH OUT")
		ElseIf nVnesPari > 0 Then
			If FiskDriv.AktivenDriv Then
				FiskDriv.PecCashIn(True, nVnesPari, TekParam.DefOeMat)
			Else
				FiskKS.PecCashIn(True, nVnesPari, TekParam.DefOeMat)
			End If
			txtPariVnes.Text = ""
		ElseIf nIzlezPari > 0 Then
			If FiskDriv.AktivenDriv Then
				FiskDriv.PecCashIn(False, -nIzlezPari, TekParam.DefOeMat)
			Else
				FiskKS.PecCashIn(False, -nIzlezPari, TekParam.DefOeMat)
			End If
			txtPariIzlez.Text = ""
		Else
			MsgBox("Amount <= 0 not allowed")
		End If

		cmdVnesiPari.Enabled = True
	End Sub

	Private Sub cmdKopija_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdKopija.Click
		Dim aPrasanje() As String
		Dim nBrKoj As Integer
		Dim nBrObj As Decimal
		Dim bBroj As Integer

		cmdKopija.Enabled = False
		ReDim aPrasanje(3)
		aPrasanje(0) = "po-fisk-smetka-broj" : aPrasanje(1) = "po-storno-smetka-broj" : aPrasanje(2) = "z-rep" : aPrasanje(3) = "KopceIZLEZ"

		' nBrKoj starts at 1 and is read after OpciiGrpRes to choose a branch; the fourth entry,
		' or any value other than 1 to 3, matches no branch, so nothing is requested.
		nBrKoj = 1
		Izbor.OpciiGrpRes("izberi-opcija", aPrasanje, nBrKoj)
		nBrObj = 0
		If nBrKoj = 1 Then
			If Izbor.Opcii(EkranOpst.PrefixNeKod & "", "po-fisk-smetka-broj", nBrObj) Then
				' The entered number is rounded to a whole receipt number, so 12.6 becomes 13, and
				' only results above zero are sent on.
				bBroj = Konv.ObjVoInt(Math.Round(nBrObj, 0))
				If bBroj > 0 Then
					FiskDriv.KopijaSmetka(bBroj)
				End If
			End If
		ElseIf nBrKoj = 2 Then
			If Izbor.Opcii(EkranOpst.PrefixNeKod & "", "po-storno-smetka-broj", nBrObj) Then
				bBroj = Konv.ObjVoInt(Math.Round(nBrObj, 0))
				If bBroj > 0 Then
					FiskDriv.KopijaStornoSmetka(bBroj)
				End If
			End If
		ElseIf nBrKoj = 3 Then
			' This branch prompts with the "po-z-rep-broj" key, although the menu entry that leads
			' here uses "z-rep".
			If Izbor.Opcii(EkranOpst.PrefixNeKod & "", "po-z-rep-broj", nBrObj) Then
				bBroj = Konv.ObjVoInt(Math.Round(nBrObj, 0))
				If bBroj > 0 Then
					FiskDriv.KopijaZRep(bBroj)
				End If
			End If
		End If

		cmdKopija.Enabled = True
	End Sub
End Class
