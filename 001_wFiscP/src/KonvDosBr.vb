Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports FP

''' <summary>
''' Converts text and database values to numbers and strings. Invalid input becomes 0 or "" instead
''' of raising an error.
''' </summary>
Public Class KonvDosBr
	' ====================================================================
	'  
	'  Description: Konverzija na broevi vo DosBr, string vo DosStr ...
	'  
	' ====================================================================

#Region " AAA - Konverzija na vrednosti vo Single "

	' ====================================================================
	Public Shared Function TxtVoSingle(ByVal Txt As String) As Single
		' ===================================================================

		' Opis:   Konverzija od Text na Realen Broj (Single)

		' Ulez:   Text
		' Izlez:  Realen Broj

		' ===================================================================

		Dim wNumFormat As Globalization.NumberFormatInfo
		Call InicNumFormat(wNumFormat)

		Try
			' Nothing also equals "" in Visual Basic, so it returns 0 as well.
			If Txt = "" Then
				TxtVoSingle = 0
				Exit Function
			End If
			' Any text that fails to convert, such as "abc", is caught and gives 0.
			TxtVoSingle = Convert.ToSingle(Txt, wNumFormat)
		Catch
			TxtVoSingle = 0
		End Try

		' ===================================================================
	End Function

	' ====================================================================
	Public Shared Function ObjVoSingle(ByVal Obj As Object) As Single
		' ====================================================================

		' Opis:   Konverzija od Objekt na Realen Broj (Single)

		' Ulez:   Objekt
		' Izlez:  Realen Broj

		' ====================================================================

		Dim wNumFormat As Globalization.NumberFormatInfo
		Call InicNumFormat(wNumFormat)

		Try
			' A DBNull field gives 0. Any value that fails to convert also gives 0 through the
			' Catch.
			If Obj Is DBNull.Value Then
				ObjVoSingle = 0
				Exit Function
			End If
			ObjVoSingle = Convert.ToSingle(Obj, wNumFormat)
		Catch
			ObjVoSingle = 0
		End Try

		' ====================================================================
	End Function

#End Region

#Region " AAA - Konverzija na vrednosti vo String "

	' ====================================================================
	Private Shared Sub InicNumFormat(ByRef wNumFormat As Globalization.NumberFormatInfo)
		' ====================================================================

		' Opis:   Formatot za konverzija na broevite (vo float, single...

		' Ulez:   Na sistemot (Regional Settings od Control Panel)

		' ====================================================================

		wNumFormat = CType(Globalization.NumberFormatInfo.CurrentInfo.Clone( _
		), Globalization.NumberFormatInfo)
		' These settings can be changed only because the format is a clone. CurrentInfo itself is
		' read-only.
		wNumFormat.NumberGroupSeparator = ""
		' The decimal point is always a dot, whatever the regional settings, so "3.50" gives 3.5.
		wNumFormat.NumberDecimalSeparator = "."

		' ====================================================================
	End Sub

	''' <summary>
	''' A DBNull field gives "". Other values go through Convert.ToString.
	''' </summary>
	Public Shared Function ObjVoStr( _
	  ByVal Sto As Object _
	  ) As String
		' ========================================================
		' Opis:   Konverzija od nesto vo String

		' Ulez:   Bilo kakov objekt
		' Izlez:  String
		' ========================================================

		If Sto Is DBNull.Value Then
			ObjVoStr = ""
		Else
			ObjVoStr = Convert.ToString(Sto)
		End If

	End Function

#End Region

End Class
