' Declares the constants, state fields and controls of a partial class that inherits MaskOpst,
' with no methods here. The WithEvents controls near the end can have their events bound by
' Handles clauses in methods of this class. The plain fields keep their language defaults until
' code assigns them.
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.ControlChars
Imports WTrgP.rtnZelez
Imports WTrgP.Izvestai

Partial Public Class MaskDGen
    Inherits MaskOpst

    Private Const RazdelnikChar As Char = ","c
    ''' <summary>
    ''' Declared without bounds, so this public array stays Nothing until it is given a size with
    ''' ReDim or assigned a whole array, and indexing it before that throws.
    ''' </summary>
    Public bacAmbStavki() As BazaDokr.KatAmbStav
    Dim DGen As DGenDefStru

    ''' <summary>
    ''' Each of these String fields starts as Nothing, not as a string with content, until code
    ''' assigns it.
    ''' </summary>
    Dim bZalZbirenMag As String
    Dim bLadnoShift As Integer
    Dim PakuvMaska As String
    Dim LikvidMag As String
    Dim DepozAmbDali As String
    Dim NeProvDozvOrgTipSkrDok As String
    Dim bMozePrenKomDGen As String
    Dim bOstaviDuplArt As String
    Dim bPodigniDGenSite As String
    Const SirinaForma As Integer = 860
    Const VisinaForma As Integer = 610

    ''' <summary>
    ''' These Integer fields start at 0 until set.
    ''' </summary>
    Dim bZaokrSumaDok As Integer
    Dim bZaokrSumaDokDen As Integer
    Dim bZaokrStavkaDok As Integer

    Dim bSumaFormat As String
    Dim bPCenaFormat As String
    Dim bKolicFormat As String
    Dim bPakuvFormat As String

    Dim KonfSirPakuv As Integer

    ''' <summary>
    ''' Decimal keeps exact base-10 digits, so arithmetic with this value avoids binary
    ''' floating-point rounding; it starts at 0.
    ''' </summary>
    Dim bTekFaktor As Decimal
    Dim bTekSmatUsl As String
    Dim bTekKoefArt As rtnZelez.KoefArt

    Dim bGranDanok As Integer

    Dim resMat As ResN

    ''' <summary>
    ''' Both public flags start as False, and code outside the class can set them.
    ''' </summary>
    Public SlobTekstRasiren As Boolean
    Public SlobTekstRasirenG As Boolean
    Private bGridAktiven As Boolean

    ''' <summary>
    ''' An ErrorProvider shows a message and icon beside a control through SetError; this field
    ''' stays Nothing until an instance is created and assigned.
    ''' </summary>
    Private GreskaProv As System.Windows.Forms.ErrorProvider


#Region " Windows Form Designer generated code "

    Private lblSifOETros As System.Windows.Forms.Label
    Private lblImeOrgTros As System.Windows.Forms.Label
    Private lblSifOEProiz As System.Windows.Forms.Label
    Private lblImeOrgProiz As System.Windows.Forms.Label
    Private lblSifDokTros As System.Windows.Forms.Label
    Private lblImeDokTros As System.Windows.Forms.Label
    Private lblSifDokProiz As System.Windows.Forms.Label
    Private lblImeDokProiz As System.Windows.Forms.Label
    Private lblBrDokDokr As System.Windows.Forms.Label
    Private lblSifPrimTros As System.Windows.Forms.Label
    Private lblImePrimTros As System.Windows.Forms.Label
    Private lblSifPrimProiz As System.Windows.Forms.Label
    Private lblImePrimProiz As System.Windows.Forms.Label
    Private lblImeKup As System.Windows.Forms.Label
    Private lblSifra_kup As System.Windows.Forms.Label
    Private lblSifra_Obj As System.Windows.Forms.Label
    Private lblIdentif_Br As System.Windows.Forms.Label
    Private lblIspratnica As System.Windows.Forms.Label
    Private lblOpis As System.Windows.Forms.Label
    Private lblDatDok As System.Windows.Forms.Label
    Private lblRok As System.Windows.Forms.Label
    Private lblDatum_dosp As System.Windows.Forms.Label
    Private lblSifPrev As System.Windows.Forms.Label
    Private lblImePrev As System.Windows.Forms.Label
    Private lblSifra_kor As System.Windows.Forms.Label
    Private lblImeKor As System.Windows.Forms.Label
    Private grboxOsn As System.Windows.Forms.GroupBox
    Private txtImeArt As OpstTextBox
    Private txtKatBr As OpstTextBox
    Private grboxDodStavki As System.Windows.Forms.GroupBox
    Private lblSifTar As System.Windows.Forms.Label
    Private lblImeTar As System.Windows.Forms.Label
    Private lblpDokVr As System.Windows.Forms.Label
    Private lblDokVr As System.Windows.Forms.Label
    Private lblpMagVr As System.Windows.Forms.Label
    Private lblMagVr As System.Windows.Forms.Label
    Private lblpRazlVr As System.Windows.Forms.Label
    Private lblRazlVr As System.Windows.Forms.Label
    Private lblpTekSost As System.Windows.Forms.Label
    Private lblTekSost As System.Windows.Forms.Label
    Private lblpTekCena As System.Windows.Forms.Label
    Private lblTekCena As System.Windows.Forms.Label
    Private pnlStavki As System.Windows.Forms.Panel

    ''' <summary>
    ''' Each name on this Dim line has its own As clause, so both fields are Strings.
    ''' </summary>
    Dim bBeseSifraKup As String, bBeseSifraObj As String
    ''' <summary>
    ''' An unassigned Date holds Date.MinValue, midnight of 1 January of year 1, so a fresh field
    ''' never matches a real entered date.
    ''' </summary>
    Dim bBeseDatum As Date
    Dim bBeseKolic As Decimal
    Dim bBeseAltKolic As Decimal

    ''' <summary>
    ''' In VB.NET a single As clause after a comma list types every name, so both fields are Control
    ''' and both start as Nothing.
    ''' </summary>
    Dim bDefControl, bDefNeKlucControl As System.Windows.Forms.Control
    Dim bMozeDaSeRaboti As Boolean
    Dim bTekRokKontrDali As String
    Public ZemiSamoPrvKontr As String

    Dim bFixOe As String


    ''' <summary>
    ''' WithEvents lets methods bind to this control's events with Handles, and assigning a new
    ''' control to the field moves those bindings to the new instance.
    ''' </summary>
    Private WithEvents txtPloviTros As OpstTextBox

    ''' <summary>
    ''' Being Public and WithEvents, this control can be replaced from outside the class, and any
    ''' Handles bindings follow the replacing instance.
    ''' </summary>
    Public WithEvents txtSifra_kup As TugaSifra
    Private WithEvents txtPloviKontrSer1 As OpstTextBox
    Private WithEvents txtEdM As OpstTextBox
    Private WithEvents txtDrgKolic As NumTextBox
    Private WithEvents txtKolic As NumTextBox
    Private WithEvents cmdPoSostav As System.Windows.Forms.Button
    Private WithEvents txtSifra_Kor As TugaSifra
    Private WithEvents txtPloviOpisEdmera As OpstTextBox
    Private WithEvents txtSifPrev As TugaSifra
    Private WithEvents lstObj As OpstSifComboBox

    Private WithEvents txtIdentif_Br As StrTextBox
    Private WithEvents txtSifPrimProiz As TugaSifra
    Private WithEvents txtSifPrimTros As TugaSifra
    Private WithEvents txtOpis As OpstTextBox
    Private WithEvents txtBrDokDokr As NumTextBox
    Private WithEvents txtSifDokProiz As TugaSifra
    Private WithEvents txtSifDokTros As TugaSifra
    Private WithEvents txtSifOEProiz As TugaSifra
    Private WithEvents txtSifOETros As TugaSifra
    ''' <summary>
    ''' Public WithEvents, so handlers in this class receive the events of whatever BazaDGen
    ''' instance is assigned here, including one set from outside.
    ''' </summary>
    Public WithEvents MojIspr As BazaDGen


    Private WithEvents txtPOsn As NumTextBox

    Private WithEvents txtDatum_dosp As DatumTextBox
    Private WithEvents txtRok As NumTextBox
    Public WithEvents SlobTekst As OpstTextMultBox
    Public WithEvents SlobTekstG As OpstTextMultBox
    Private WithEvents lblDDvProc As Label
    Private WithEvents lblDPOsn As Label
    Private WithEvents cmdOdProfra As Button
    Private WithEvents txtDSifTar As TugaSifra
    Private WithEvents lstStavki As NasLstEd
    Private WithEvents txtAltKolic As NumTextBox
    Private WithEvents txtPloviKontrSer As OpstTextBox
    Private WithEvents txtPloviTekCena As OpstTextBox
    Private WithEvents txtDatDok As DatumTextBox

    Private components As System.ComponentModel.IContainer

#End Region

End Class
