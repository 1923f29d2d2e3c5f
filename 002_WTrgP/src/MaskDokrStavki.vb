' Declares per-instance state for a partial class (a shared string, event-bound controls, a lookup
' table, item arrays, decimals, format strings and rounding integers), with Option Strict Off
' allowing implicit narrowing and late binding.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Math
Imports WTrgP.OpstFunkcii
Imports WTrgP.StavkiKalkulacii
Imports System.Drawing.Printing
Imports System.Data.OleDb

Partial Public Class MaskDokrStavki
	
	''' <summary>
	''' Because this field is Shared, its value is read once when the type initializes and every
	''' instance sees that same value.
	''' </summary>
	Public Shared FixImeNabcKata As String = ResNasi.CenaNabSifr
	''' <summary>
	''' WithEvents makes Handles clauses follow whichever object is assigned to this field.
	''' </summary>
	Private WithEvents MojList As NasLstEd
	
    Dim bGranDanok As Integer
    Private WithEvents txtCRR As TugaSifra
    Public MapArtDok As Hashtable
    Dim bFceSoDan As String
    Public bacAmbStavki() As BazaDokr.KatAmbStav
    Public bacDokRasprStavki() As BazaDokr.DokRasprStav



    Dim bBeseDogCena As Decimal
    Dim bBeseMalCena As Decimal

    Dim bBeseGotCena As Decimal
    Dim bBeseFakturna As Decimal
    Dim bBeseVoTxt As OpstTextBox

    Dim bCenaFormat As String
    Dim bPCenaFormat As String
    Dim bKolicFormat As String
    Dim bSumaFormat As String
    Dim bPakuvFormat As String
    Dim bTezFormat As String

    Dim bZaokrPCena As Integer
    Dim bZaokrSumaDokInterna As Integer
    Dim bZaokrStavkaDok As Integer
    Dim bTekZelPellelor As rtnZelez.ZelPellelorArt
    Dim bTekKoefArt As rtnZelez.KoefArt

End Class
