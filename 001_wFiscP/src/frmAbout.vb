' Prints the version, build and creation date constants to the console when Prikazi is "D", then
' waits for Enter. In every case it returns True.
Imports System.Data.OleDb

Public Class frmAbout

#Region " Prikaz verzija "

	Const SEGA_VER = "1.3"
	Const SEGA_BUILD = "8553"
	Const SEGA_DATUM = "19.08.2008"

#End Region

#Region " Verzija "

	Public Shared Function Verzija( _
	  ByVal wFiscParam As ModPoc.FiscParam) As Boolean

		If wFiscParam.Prikazi = "D" Then
			Console.WriteLine("Verzija: " & SEGA_VER)
			Console.WriteLine("Build:   " & SEGA_BUILD)
			Console.WriteLine("Kreiran: " & SEGA_DATUM)
			Console.WriteLine()
			Console.Write("Pritisni (Enter)  ")
			Console.ReadLine()
		End If

		Verzija = True

	End Function

#End Region

End Class
