Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Printing

Partial Public Class PecEtik
	Inherits System.Windows.Forms.Form
	
    Private pkInstalledPrinters As String

    ''' <summary>
    ''' Dim at class level is Private, like its neighbours. The field stays Nothing until a
    ''' PrinterResolution is assigned.
    ''' </summary>
    Dim pkResolution As System.Drawing.Printing.PrinterResolution 'holds resolution setting of the printer

    
	'Generalni promenlivi za nizite (prvo zatvora)
	
	
	'Promenlivi za Tekstilen magacin (prvo zatvora)
	
	'deklaracija za promenlivi

	'vtora cena
	
	'GLOBALNI FONT SIR ETIKETA
	
	'*********** KNITWEAR ETIKETA

	'PROMENLIVI ZA PECHALBA
	
	'za barkod
	'********************
	

     'deklaracija za promenlivi
	
	'********************************
	
	'PECHALBA ZA 128Bar

    '********
	
	'PECHALBA ACCESSORIES
	
	'******
	
    'Za etiketi od Trgovskata ednini ednostrani 31,8 x 8mm

    'Covecki zapalki (2 ista vo red, naslov pecati tekst/bar kod na levo vo naraceno) 


    Private bSpecOpis As String

    'Za etiketi - standard za lege i bokali

    ''' <summary>
    ''' Declared without bounds, so this is Nothing until ReDim or an assignment. Length or UBound
    ''' throws before then.
    ''' </summary>
    Private BarKodovi() As String


    '************

    Private iSlTekstX As Single
	Private iSlTekstY As Single
	
	Private iSirBar As Single
	Private iVisBar As Single
    Private iEtikHorOff As Single
    Private iEtikVertOff As Single

	'nov sektor za PecEtik.prn
	
	'PROMENLIVI ZA FRIZERSTVO ETIKETI

	
	
    'PROMENLIVI ZA FRIZERSTVO ETIKETI

    'PROMENLIVI ZA GLASSES ETIKETI

    'PROMENLIVI ZA GLASSES ETIKETI

    Private TekStrana As Integer
    Private PoslStrana As Integer

    'Etiketi se mestat po Horizontala i po vertikala


    Private bLMarg As Integer


    Private iiiBrEtik As Integer

    ''' <summary>
    ''' Nothing until allocated, like the other unbounded arrays here.
    ''' </summary>
    Private KojTekstEtiketa() As TekstEtiketa

    Private bVoForm As EkranOpst
	
	'Od VOExport
	Private bKojaEtiketa As String
	
	''' <summary>
	''' Shared, so one value serves every PecEtik instance and outlives any single form. Changing it
	''' affects all open instances. It starts explicitly at DaNe.Ne.
	''' </summary>
	Public Shared bTestEtiketa As DaNe = DaNe.Ne
	
End Class
