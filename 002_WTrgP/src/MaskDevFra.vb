' Holds the per-instance state of the MaskDevFra form, which extends MaskOpst: a designer
' container, a lookup table, format strings, flags, an item array and a list control; no code here
' assigns them, so each field keeps its default (Nothing, False or zero) until assigned.
Imports System.ComponentModel

Imports WTrgP.ModErrors
Imports WTrgP.ModSysParams
Imports WTrgP.ModSysFunc
Imports WTrgP.ModApp
Imports WTrgP.ModMagacin

Partial Public Class MaskDevFra
    Inherits MaskOpst


#Region " Windows Form Designer generated code "

    Private components As System.ComponentModel.IContainer

#End Region

#Region "Funkcii za slobodno tekstualno uredenje"

#End Region

#Region "GlavniDelovi"

#End Region

#Region "Nasled"

#End Region

#Region "Nov nasled"

#End Region


#Region "Pomos"


#End Region

#Region "MagacinskaNova"

#Region "Universalni"


#End Region

#Region "PromeniDelovi"

#End Region

#Region "Enter"

#End Region

#Region "NovaStavka"

#End Region

#Region "BrisiStavka"


#End Region

#Region "BrisiCeliDPData"


#End Region

#Region "NovKnigCnv"
#End Region

#End Region

#Region "UserKontrola"
#End Region


#Region "Smetki"
#End Region

#Region "Generated Codes"
#End Region

#Region "Prikazi Gore dole nazad napred"
#End Region

#Region "Komlet CPU Proc"


#End Region

#Region "Arhiva"

#End Region

#Region "MultiUser"

#End Region

#Region "ThreadSaf"

#End Region

#Region "ZastVV"

#End Region

#Region "VersionControl"

#End Region

#Region "RK"


#End Region

#Region "Tekstualno uredenje"

#Region "Dodadeni promenlivi"
    ''' <summary>
    ''' Hashtable keys and values are typed as Object, so reads need casts, and the field is Nothing
    ''' until a Hashtable is created; using it before then throws NullReferenceException.
    ''' </summary>
    Dim MapArtDok As Hashtable
#End Region

#Region "Tekstualno smetanje na Sporedna tabela"

#End Region

#Region "Tekstualno vo Usluga"

#End Region

    Dim bSumaFormat As String

#Region "Tekstualno Smetanje vo PCena"

    Dim bPCenaFormat As String

#End Region


#Region "Tekstualno Smetanje vo KolicFormat"

    Dim bKolicFormat As String

#End Region

#Region "Tekstualno smetanje Pakuvanje"
    Dim bPakuvFormat As String
#End Region


#Region "MulVlezTikaDodadeno"

#End Region

#Region "Tekstualno uredenje na Tezina"

#End Region

#Region "MagNovGenNar"

    Dim MagStTipd As String
    ''' <summary>
    ''' Declared without bounds, so the array is Nothing until it is assigned or ReDim'd; callers
    ''' outside the class can read and replace it directly.
    ''' </summary>
    Public acMagStTipd() As String
    Public MagStTipdIma As Boolean

#End Region

    Dim bForsKomerc As String

    Dim bGranDanok As Integer

#Region "CenaTendMasSer"


#End Region

#Region "PopustI =MaxPopust"

#End Region

#Region "Ovoj kod na devizna faktura"

#End Region

#Region "podesuvanje tip dokument vo mask"

#End Region

#Region "MozeNegativnaC0"

#End Region

#Region "setiranje length to char zaednicki"


#End Region
#Region "Menuvanje Noveski vo NasProcMetodi"

#End Region

#Region "Tekstualno uredenje Rasiren slob tekst"

    ''' <summary>
    ''' Public Boolean flags start as False and can be read or set from outside the class.
    ''' </summary>
    Public SlobTekstRasiren As Boolean
    Public SlobTekstRasirenG As Boolean
    Public SlobTekstRasirenUsl As Boolean

#End Region

    Dim iBrNal As Integer

#Region "Datagrid stuff"

    ''' <summary>
    ''' Declared without bounds, so it is Nothing until ReDim; a ReDim without Preserve drops any
    ''' items already stored.
    ''' </summary>
    Dim MatStavki() As DevFraStavki

#Region "NomVelicStavki"

#End Region


#End Region

#Region "Vo Osn"
    Dim bBeseSifraObj As String
#End Region

#Region "PovRabatiVoGr"
#End Region

#Region "NovaOrgEd"
#End Region

#Region "Ovoj kod na devizna faktura"
#End Region

#Region "Ovoj kod na devizna faktura"
#End Region

#Region "Ovoj kod na devizna faktura"

#End Region

#Region "Slob Tekst"
#End Region
#Region "Ovoj kod na devizna faktura"

#End Region

    ''' <summary>
    ''' WithEvents lets methods of this class bind to the control's events through Handles clauses;
    ''' assigning a new NasLstEd moves those bindings to it, and assigning Nothing detaches them.
    ''' </summary>
    Private WithEvents lstStavki As NasLstEd

#Region "Zaokr"

#End Region

#End Region
End Class
