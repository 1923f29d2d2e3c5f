''' <summary>
''' Evaluates user-written arithmetic formulas through the DataTable expression engine. Init_Formula
''' extracts variable names from the formula text. Presmetaj builds a one-row table with a Decimal
''' column per variable and a computed column whose Expression is the formula, then reads the result
''' from that row. TestFormula chains extraction, dummy values and evaluation to check whether a
''' formula can be computed at all.
''' </summary>
Public Class FormulaPresm

	Private Shared cImePresmetanaKolona As String = "PRESM"

	Structure ElementFormula
		Public ImeVar As String
		Public VrVar As Decimal
	End Structure

	''' <summary>
	''' Creates one Decimal column for each of the first wKolkuElementi elements, then the result
	''' column, then a single empty row for Presmetaj to fill. The caller's table reference is
	''' replaced.
	''' </summary>
	Private Shared Function KreirajFlexTabela(ByRef Tabelata As DataTable,
											  ByVal wKolkuElementi As Integer, _
											  ByVal ParamArray Elementi() As FormulaPresm.ElementFormula) _
											  As Boolean

		Tabelata = New DataTable("FormulaPresm")
		Dim I As Integer
		Dim TipNum As Type
		TipNum = System.Type.GetType("System.Decimal")
		For I = 0 To wKolkuElementi - 1
			Tabelata.Columns.Add(Elementi(I).ImeVar, TipNum)
		Next
		' The expression stays empty here and is set only after the variable values are stored.
		Tabelata.Columns.Add(cImePresmetanaKolona, TipNum, "")

		Dim noviRed As DataRow

		noviRed = Tabelata.NewRow()
		Tabelata.Rows.Add(noviRed)

		Return True

	End Function

	Public Shared Function Presmetaj(ByVal wFormula As String, _
									 ByVal wDaliZaokr As String, _
									 ByVal wKolkuZaokr As Integer, _
									 ByRef wUspeh As Boolean, _
									ByVal ParamArray Elementi() As FormulaPresm.ElementFormula) As Decimal

		wUspeh = False
		Dim wPresmetana As Decimal = 0
		Dim I As Integer
		Dim FlexTabela As DataTable
		Dim wKolkuElementi As Integer

		' A Nothing array returns 0 with wUspeh still False. An empty array still builds a table,
		' so a formula made only of constants can evaluate.
		If Elementi Is Nothing Then Return 0

		wKolkuElementi = Elementi.Length

		KreirajFlexTabela(FlexTabela, wKolkuElementi, Elementi)

		For I = 0 To wKolkuElementi - 1
			Try
				' A failed assignment is ignored, which leaves that cell DBNull for the
				' expression.
				FlexTabela.Rows(0).Item(Elementi(I).ImeVar) = Elementi(I).VrVar
			Catch ex As Exception
			End Try
		Next
		Try
			' Assigning the Expression parses the formula and computes the row value. A syntax
			' error or an unknown column name throws, and the Catch shows the message regardless
			' of the caller's settings. The result then stays 0 and wUspeh stays False.
			FlexTabela.Columns(cImePresmetanaKolona).Expression = wFormula

			wPresmetana = Konv.ObjVoDec(FlexTabela.Rows(0).Item(cImePresmetanaKolona))

			If wDaliZaokr = "D" Then
				' Decimal Math.Round defaults to rounding half to even, so 2.345 with two places
				' becomes 2.34.
				wPresmetana = Math.Round(wPresmetana, wKolkuZaokr)
			End If
			wUspeh = True
		Catch ex As Exception
			MsgBox(ex.Message)
		End Try

		Return wPresmetana

	End Function


	''' <summary>
	''' These characters act as the token separators in Init_Formula; the comparison characters and
	''' the comma let iif conditions and arguments split apart.
	''' </summary>
	Private Shared Sub Init_Operators(ByRef acOperators As ArrayList)
		acOperators = New ArrayList
		acOperators.Add("+"c)
		acOperators.Add("-"c)
		acOperators.Add("/"c)
		acOperators.Add("*"c)
		acOperators.Add("^"c)
		acOperators.Add("("c)
		acOperators.Add(")"c)
		acOperators.Add(">"c)
		acOperators.Add("<"c)
		acOperators.Add("="c)
		acOperators.Add(","c)
	End Sub


	Private Shared Function VekeGoIma(ByVal acFormulaVars As ArrayList, ByVal wVar As String) As Boolean

		If acFormulaVars Is Nothing Then Return False

		If acFormulaVars.IndexOf(wVar) < 0 Then Return False

		Return True

	End Function

	''' <summary>
	''' Example: "A + B*2" becomes "a+b*2" and splits into "a", "b" and "2". The numeric "2" is
	''' dropped, giving the names a and b in order of first appearance, with duplicates skipped. Any
	''' other non-numeric token except iif is also treated as a variable. A formula with no
	''' variables yields an empty array.
	''' </summary>
	Public Shared Sub Init_Formula(ByVal wFormula As String, ByRef acElementiFormula() As FormulaPresm.ElementFormula)
		Dim acFormulaVars As ArrayList
		Dim acOperators As ArrayList

		Dim F1 As String
		Dim F2 As String

		Init_Operators(acOperators)
		Dim aVars() As String
		Dim i As Integer
		Dim stub As String
		Dim lBroj As Integer

		F1 = wFormula
		F2 = F1.Replace(" ", "") 'tie blanks
		F2 = F2.ToLower 'go smaluvam vo momentov

		acFormulaVars = New ArrayList

		aVars = F2.Split(CType(acOperators.ToArray(GetType(Char)), Char()))
		For Each stub In aVars
			stub = stub.Trim
			If stub <> "iif" Then
				If stub.Length > 0 Then
					If Not IsNumeric(stub) Then
						If Not VekeGoIma(acFormulaVars, stub) Then acFormulaVars.Add(stub)
					End If
				End If
			End If
		Next

		lBroj = acFormulaVars.Count
		ReDim acElementiFormula(lBroj - 1)
		For i = 0 To lBroj - 1
			acElementiFormula(i).ImeVar = Convert.ToString(acFormulaVars(i))
		Next
	End Sub

	''' <summary>
	''' Gives the variables 100, 110, 120 and so on. The structures are modified in place inside the
	''' caller's array.
	''' </summary>
	Private Shared Sub StaviRandomVrednosti(ByVal acElementiFormula() As FormulaPresm.ElementFormula)

		If acElementiFormula Is Nothing Then Return
		Dim I As Integer
		Dim Kolku As Integer
		Dim wVrednost As Decimal

		wVrednost = New Decimal(100)
		Kolku = acElementiFormula.Length

		For I = 0 To Kolku - 1
			acElementiFormula(I).VrVar = wVrednost
			wVrednost += New Decimal(10)
		Next
	End Sub

	Public Shared Function TestFormula(ByVal wFormula As String,
									ByVal wDaliZaokr As String, _
									ByVal wKolkuZaokr As Integer, _
									ByVal wZboruvaj As Boolean) As Boolean

		Dim Pom As Decimal

		Return TestFormula(wFormula, wDaliZaokr, wKolkuZaokr, Pom, wZboruvaj)

	End Function

	''' <summary>
	''' Evaluation uses the dummy values, so success only shows that the formula parses and
	''' computes. With wZboruvaj, message boxes show the formula, each variable with its value, a
	''' failure notice and the result.
	''' </summary>
	Public Shared Function TestFormula(ByVal wFormula As String, _
									ByVal wDaliZaokr As String, _
									ByVal wKolkuZaokr As Integer, _
									ByRef wPresmetana_Formula As Decimal, _
									ByVal wZboruvaj As Boolean) As Boolean

		Dim acElementiFormula() As FormulaPresm.ElementFormula

		Init_Formula(wFormula, acElementiFormula)
		StaviRandomVrednosti(acElementiFormula)
		Dim wUspeh As Boolean

		wPresmetana_Formula = Presmetaj(wFormula, wDaliZaokr, wKolkuZaokr, wUspeh, acElementiFormula)

		If wZboruvaj Then
			MsgBox("Formula: " & wFormula)

			Dim I As Integer
			For I = 0 To acElementiFormula.Length - 1
				MsgBox(acElementiFormula(I).ImeVar & ": " & acElementiFormula(I).VrVar.ToString)
			Next

			If (wUspeh = False) Then
				MsgBox("Formulata NE MOZE DA SE PRESMETA")
			End If

			MsgBox("Rezultat: " & wPresmetana_Formula)

		End If

		Return wUspeh

	End Function


End Class
