' Holds the field state of a form class derived from ObrOpst: event-bound list editors, operation
' and change-tracking values, and a header record with related numbers and dates. Option Strict
' Off permits implicit narrowing conversions and late binding throughout this file.
Option Strict Off
Option Explicit On 

Imports System.ComponentModel
Imports System.Threading

Partial Public Class ObrSMCenArtProdTab
    Inherits ObrOpst

    ''' <summary>
    ''' WithEvents lets Handles clauses in this class bind to this editor's events.
    ''' </summary>
    Private WithEvents lstCenDob As NasLstEd

    Private WithEvents lstPerCenCeni As WTrgP.NasLstEd

    Private bDenesNaServerot As Date

    ''' <summary>
    ''' Five separate TekOperac fields, each holding its own value.
    ''' </summary>
    Private bTekOperac, bTekOperac_W, bTekOperac_Y, bTekOperac_Z, bTekOperac_OTV As TekOperac
    Private bImaPromena As Boolean
    Private bBeseGlava As BazaTenokSMCenArtProd.SMCenArtProdGlava
    Private bDaliMozeEdit As Boolean
    Private bDaliImaPromena As Boolean


#Region " Web Form Designer Generated Code "
    
    Friend WithEvents lstCenDob_NNN As NasLstEd

#End Region
    Private bBeseZgolProcX As Decimal
    Private bBeseNabRX As Decimal
    Private bBeseMarzaX As Decimal
    Private bBeseCenaRX As Decimal
    Private bBeseProcMarza_W As Decimal
    Private bBeseYDatumNabC As Date
    Private bBeseY_Art As String
    Private bBeseNamalProc_Y As Decimal


#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

#End Region
End Class
