' Reads one XML file of fiscal commands, selected by name, and fills the caller's item and payment
' tables from it. The reader walks the elements in document order and sorts each one by the first
' attribute it finds. An element with KojaKomanda sets the command and the FiscParam fields, using
' defaults where attributes are missing. An element with ImeArt adds an item row to Tabelata, and
' one with IznosPlak adds a payment row to TabelaPlak. The returned command comes from the last
' command element, or is Nisto if the file has none.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.OleDb
Imports System.Xml
Imports FP

Public Class DataGridIfc
   '====================================================================
   ' 
   ' Opis:     Citanje na komanda, stavki i plakanja od XML datoteka
   ' 
   '====================================================================

   '====================================================================
   Public Shared Function NajdiGridParam( _
	ByVal Tabelata As DataTable, _
	ByVal TabelaPlak As DataTable, _
	ByVal sIme As String, _
	ByRef wFiscParam As ModPoc.FiscParam, _
	ByRef wKakoOtvoriFiok As ModPoc.KakoOtvoriFiok) As ModPoc.FiscKomandi
   '====================================================================

	'=====================================================================
	' Citanje na XML datoteka so osnovni konfiguracioni parametri
	'=====================================================================
	Dim wImeArt As String
	Dim wCena As String
	Dim wKolic As String
	Dim wDDV As String
	Dim wIznosPlak As String
	Dim wNacinPlak As String
	Dim wPor1 As String
	Dim wPor2 As String
	Dim wMK As String
	Dim RecCount As Integer = -1
	Dim BezKomanda As Boolean = False

	' These defaults are what the caller gets if the file holds no KojaKomanda element.
	NajdiGridParam = ModPoc.FiscKomandi.Nisto
	wKakoOtvoriFiok = ModPoc.KakoOtvoriFiok.Nikako

	' The file name is PatekaKonfig, then sIme, then ".xml", joined as plain strings, so sIme
	' "Smetka1" opens PatekaKonfig & "Smetka1.xml".
	Dim objXMLDocTMP As New XmlTextReader( _
				   ModPoc.PatekaKonfig & sIme & ".xml")
	' With no resolver, external references such as DTDs are not fetched while reading.
	objXMLDocTMP.XmlResolver = Nothing
	Try
	' Rows are appended in the order their elements appear in the file.
	Do While (objXMLDocTMP.Read())
		If objXMLDocTMP.NodeType = Xml.XmlNodeType.Element Then
			If objXMLDocTMP.HasAttributes Then
				' The three kinds are tested in this order, so an element with KojaKomanda is
				' handled only as a command, even if it also has ImeArt or IznosPlak.
				If objXMLDocTMP.MoveToAttribute("KojaKomanda") _
				Then
					' The raw text is kept even when OdrediKomanda does not recognise it and maps
					' it to Nisto.
					wFiscParam.OrigKomanda = _
					 objXMLDocTMP.Value

					NajdiGridParam = _
					  OdrediKomanda(objXMLDocTMP.Value)

					If objXMLDocTMP.MoveToAttribute("ComPort") Then
						' Convert.ToByte throws on text that is not a whole number from 0 to 255,
						' and the exception reaches the caller once Finally has closed the reader.
						wFiscParam.ComPort = Convert.ToByte(objXMLDocTMP.Value)
					Else
						wFiscParam.ComPort = 0
					End If

					If objXMLDocTMP.MoveToAttribute("Prikazi") Then
						wFiscParam.Prikazi = objXMLDocTMP.Value
					Else
						wFiscParam.Prikazi = "N"
					End If

					If objXMLDocTMP.MoveToAttribute("IznosPari") Then
						' TxtVoSingle reads "." as the decimal separator and gives 0 for empty or
						' unparsable text, so "150.50" becomes 150.5.
						wFiscParam.IznosPari = _
						 KonvDosBr.TxtVoSingle( _
						   objXMLDocTMP.Value)
					Else
						wFiscParam.IznosPari = 0
					End If

					If objXMLDocTMP.MoveToAttribute("Datum") Then
						wFiscParam.Datum = _
						  objXMLDocTMP.Value
					Else
						wFiscParam.Datum = ""
					End If

					If objXMLDocTMP.MoveToAttribute("Vreme") Then
						wFiscParam.Vreme = _
						 objXMLDocTMP.Value
					Else
						wFiscParam.Vreme = ""
					End If

					If objXMLDocTMP.MoveToAttribute("Datum2") Then
						wFiscParam.Datum2 = _
						 objXMLDocTMP.Value
					Else
						wFiscParam.Datum2 = ""
					End If

					If objXMLDocTMP.MoveToAttribute("Zapis") Then
						wFiscParam.Zapis = _
						  objXMLDocTMP.Value
					Else
						wFiscParam.Zapis = ""
					End If

					If objXMLDocTMP.MoveToAttribute("Zapis2") Then
						wFiscParam.Zapis2 = _
						  objXMLDocTMP.Value
					Else
						wFiscParam.Zapis2 = ""
					End If

					If objXMLDocTMP.MoveToAttribute("SerFiok") Then
						Dim wKakoOtvoriFiok1 As String
						wKakoOtvoriFiok1 = _
						  Konv.ObjVoStr( _
							  objXMLDocTMP.Value)
						' The match is exact, so "dtr" or any other value falls through to Nikako.
						If wKakoOtvoriFiok1 = "DTR" Then
							wKakoOtvoriFiok = _
							  ModPoc.KakoOtvoriFiok.DTR
						ElseIf wKakoOtvoriFiok1 = "RTS" Then
							wKakoOtvoriFiok = _
							  ModPoc.KakoOtvoriFiok.RTS
						Else
							wKakoOtvoriFiok = _
							  ModPoc.KakoOtvoriFiok.Nikako
						End If
					Else
						wKakoOtvoriFiok = _
						  ModPoc.KakoOtvoriFiok.Nikako
					End If

					If objXMLDocTMP.MoveToAttribute("MilliSec") Then
						wFiscParam.MilliSec = objXMLDocTMP.Value
					Else
						wFiscParam.MilliSec = ""
					End If

				ElseIf objXMLDocTMP.MoveToAttribute("ImeArt") Then

					' Missing Kolic, Cena or DDV are stored as empty strings, not as zero.
					wImeArt = objXMLDocTMP.Value

					If objXMLDocTMP.MoveToAttribute("Kolic") Then
						wKolic = objXMLDocTMP.Value
					Else
						wKolic = ""
					End If

					If objXMLDocTMP.MoveToAttribute("Cena") Then
						wCena = objXMLDocTMP.Value
					Else
						wCena = ""
					End If

					If objXMLDocTMP.MoveToAttribute("DDV") Then
						wDDV = objXMLDocTMP.Value
					Else
						wDDV = ""
					End If

					If objXMLDocTMP.MoveToAttribute("MK") Then
						wMK = objXMLDocTMP.Value
						' Only an exact "D" survives, so "d" or "Y" is stored as "N".
						If wMK <> "D" Then wMK = "N"
					Else
						wMK = "N"
					End If

					DodajRedica(Tabelata, _
					  wImeArt, _
					  wKolic, _
					  wCena, _
					  wDDV, _
					  wMK)

				ElseIf objXMLDocTMP.MoveToAttribute("IznosPlak") Then
					' A payment element needs only IznosPlak, and the other payment fields default
					' to empty strings.
					wIznosPlak = objXMLDocTMP.Value

					If objXMLDocTMP.MoveToAttribute("NacinPlak") Then
						wNacinPlak = objXMLDocTMP.Value
					Else
						wNacinPlak = ""
					End If

					If objXMLDocTMP.MoveToAttribute("Por1") Then
						wPor1 = objXMLDocTMP.Value
					Else
						wPor1 = ""
					End If

					If objXMLDocTMP.MoveToAttribute("Por2") Then
						wPor2 = objXMLDocTMP.Value
					Else
						wPor2 = ""
					End If

					DodajRedicaPlak(TabelaPlak, _
					  wIznosPlak, _
					  wNacinPlak, _
					  wPor1, _
					  wPor2)

				End If
			End If
			' Puts the reader back on the element node after the attribute moves, before the next
			' Read.
			objXMLDocTMP.MoveToElement()
		End If
	Loop
	Finally
	' Closing in Finally releases the file even when a conversion throws.
	objXMLDocTMP.Close()
	End Try

  End Function

	''' <summary>
	''' Compares the text with each known name in turn, and anything else, such as "smetka" in lower
	''' case, yields Nisto.
	''' </summary>
	Private Shared Function OdrediKomanda(ByVal wKomanda As String) _
	  As ModPoc.FiscKomandi
	  ' ====================================================================

	  If wKomanda = "Smetka" Then
		  OdrediKomanda = ModPoc.FiscKomandi.Smetka
	  ElseIf wKomanda = "StornoSmetka" Then
		  OdrediKomanda = ModPoc.FiscKomandi.StornoSmetka

	  ElseIf wKomanda = "DijEkran" Then
		  OdrediKomanda = ModPoc.FiscKomandi.DijEkran
	  ElseIf wKomanda = "DijPrinter" Then
		  OdrediKomanda = ModPoc.FiscKomandi.DijPrinter

	  ElseIf wKomanda = "KontrIzv" Then
		  OdrediKomanda = ModPoc.FiscKomandi.KontrIzv
	  ElseIf wKomanda = "Nuliranje" Then
		  OdrediKomanda = ModPoc.FiscKomandi.Nuliranje
	  ElseIf wKomanda = "ZatvSka" Then
		  OdrediKomanda = ModPoc.FiscKomandi.ZatvSka
	  ElseIf wKomanda = "ZatvStornoSka" Then
		  OdrediKomanda = ModPoc.FiscKomandi.ZatvStornoSka

	  ElseIf wKomanda = "Verzija" Then
		  OdrediKomanda = ModPoc.FiscKomandi.Verzija

	  ElseIf wKomanda = "VnesPari" Then
		  OdrediKomanda = ModPoc.FiscKomandi.VnesPari
	  ElseIf wKomanda = "VremeProcitaj" Then
		  OdrediKomanda = ModPoc.FiscKomandi.VremeProcitaj
	  ElseIf wKomanda = "VremeZapisi" Then
		  OdrediKomanda = ModPoc.FiscKomandi.VremeZapisi

	  ElseIf wKomanda = "SkratenPoDatum" Then
		  OdrediKomanda = ModPoc.FiscKomandi.SkratenPoDatum
	  ElseIf wKomanda = "DetalenPoDatum" Then
		  OdrediKomanda = ModPoc.FiscKomandi.DetalenPoDatum
	  ElseIf wKomanda = "SkratenPoZapis" Then
		  OdrediKomanda = ModPoc.FiscKomandi.SkratenPoZapis
	  ElseIf wKomanda = "DetalenPoZapis" Then
		  OdrediKomanda = ModPoc.FiscKomandi.DetalenPoZapis
	  ElseIf wKomanda = "NaslovRedica" Then
		  OdrediKomanda = ModPoc.FiscKomandi.NaslovRedica

	  ElseIf wKomanda = "DnevenEkran" Then
		  OdrediKomanda = ModPoc.FiscKomandi.DnevenEkran

	  ElseIf wKomanda = "OtvoriFioka" Then
		  OdrediKomanda = ModPoc.FiscKomandi.OtvoriFioka
	  Else
		  OdrediKomanda = ModPoc.FiscKomandi.Nisto
	  End If
  End Function

  Private Shared Sub DodajRedica( _
	ByVal Tabelata As DataTable, _
	ByVal wImeArt As String, _
	ByVal wKolic As String, _
	ByVal wCena As String, _
	ByVal wDDV As String, _
	ByVal wMK As String)
	  ' ====================================================================

	  Dim NewRow As DataRow = Tabelata.NewRow

	' Tabelata must already have columns ImeArt, Kolic, Cena, DDV and MK, or Item throws. Every
	' value arrives as a string.
	With NewRow
		.Item("ImeArt") = wImeArt
		.Item("Kolic") = wKolic
		.Item("Cena") = wCena
		.Item("DDV") = wDDV
		.Item("MK") = wMK
	End With

	  ' The row is appended after any rows already in the table, so earlier content is kept.
	  Tabelata.Rows.Add(NewRow)

  End Sub

	Private Shared Sub DodajRedicaPlak( _
	ByVal Tabelata As DataTable, _
	ByVal wIznosPlak As String, _
	ByVal wNacinPlak As String, _
	ByVal wPor1 As String, _
	ByVal wPor2 As String)
		' ====================================================================

		Dim NewRow As DataRow = Tabelata.NewRow

		' TabelaPlak must already have columns IznosPlak, NacinPlak, Por1 and Por2, or Item
		' throws.
		With NewRow
			.Item("IznosPlak") = wIznosPlak
			.Item("NacinPlak") = wNacinPlak
			.Item("Por1") = wPor1
			.Item("Por2") = wPor2
		End With

		Tabelata.Rows.Add(NewRow)

	End Sub

End Class
