' Holds the state of a Windows form that shows a Crystal Reports viewer next to a NasDataGrid,
' with buttons for printing, text, Excel, OOCalc, preview, search and diagram. The parameterised
' constructor stores the report and stored-procedure names and picks the title. It then trims and
' limits the comment and author, creates the FLXGIfc instance, and only then calls
' InitializeComponent and NacrtajEkran. Field initialisers read configuration, parameters and the
' current user whenever an instance is created. The Shared fields at the end are common to all
' open instances.
Option Strict Off
Option Explicit On 

Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Data.OleDb

Imports WTrgP.OfficeExcel
Imports WTrgP.OfficeExcel.ExcelGenerator

Partial Public Class IzvPreglOpst
	Inherits System.Windows.Forms.Form

  Private bDataGridIfc As DataGridIfc
  ' Pomosna rutina za prebaruvanje
  ' Promenlivi vo koi me zanimava mestoto
  Public OrgEdMestoNaslov As String
  Private bStabiliziran As Boolean = False

  Protected bRutinaPecatiDraft As DraftPecati
  Protected bRutinaSpecTxtIzv As SrvTxt.SpecStaviVoTxt

	Public oRpt As New CrystalDecisions.CrystalReports.Engine.ReportDocument
  Private WithEvents crViewer As New CrystalDecisions.Windows.Forms.CrystalReportViewer

	' ime na report-ot
  Protected sImeRep As String
  Public sNslRep As String
  Public sKomentar As String
  Public sAvtor As String
	' so vo koja rutina se generirani podatocite (za da ja povikame prostuvali.dll
  Protected sImeStProc As String
  Protected sOutput As String = "E"
  Protected sDraft As Boolean = False
  Private sOrientation As String = "P"
  Private sProred As String = "N"
  Private LevaMarg As Integer = 0
  Private DesnaMarg As Integer = 0
	Private ZoomProc As Integer = 100
	Private lblGore As New Label()
	Private lblDolu As New Label()
	''' <summary>
	''' RGB packs red + green*256 + blue*65536, so (255, 255, 255) gives 16777215; Option Strict Off
	''' lets the result go into an Integer.
	''' </summary>
	Private AltBoja As Integer = RGB(255, 255, 255)
	Private crTekFont As New System.Drawing.Font("Arial Black", 9, FontStyle.Underline)
  Protected iAdapt As New System.Data.SqlClient.SqlDataAdapter
  Public dsTek As New DataSet
  Public dsTekOrig As DataSet
  Private dsTrend As DataSet
  Protected WithEvents dgIzv As New NasDataGrid(False)
  Private WithEvents btnPecati As New System.Windows.Forms.Button
  Private WithEvents btnTxt As New System.Windows.Forms.Button
  Private WithEvents btnZbir As New System.Windows.Forms.Button

	Private bKolkuKopii As Integer = 1
  Private bFixSirKolExcel As Integer = 4000

  ' ova e labela na koja samo treba da se gleda sirinata i visinata za da se prikaze zbirot
  Private lblZbir As New Label
  Private WithEvents btnPecDok As New System.Windows.Forms.Button
  Private WithEvents btnExcel As New System.Windows.Forms.Button
  Private WithEvents btnOOCalc As New System.Windows.Forms.Button
  Private WithEvents btnPreview As New System.Windows.Forms.Button
  Private TabelaZaLW As New DataTable
  Private NslRepLW As String
  Private macTekstPosle() As String
  Private ZgolFontTocki As Integer
  Private bExcelParam As ExcelGenerator.ExcelParamStru
  Public JazikZaPec As String = String.Empty
  Private WithEvents btnSearch As New System.Windows.Forms.Button
  Private txtSearch As New OpstTextBox
  Private bPoslRedSearch As Integer = -1
  Private WithEvents btnInfo As New System.Windows.Forms.Button
  Private bSlikiParam As DataGridIfc.SlikiParametri
  Private bacOpcKoloni() As String = Nothing
  Private bacNevidliviKoloni() As String = Nothing
  Private bXMLParam As FormatIzv.XMLParamStru
  Private bImeXml As String = ""
  Public WithEvents lblSpecInfo As New System.Windows.Forms.Label
  Public WithEvents lblNaslovGrid1 As New System.Windows.Forms.ListBox
  Public WithEvents lblNaslovGrid2 As New System.Windows.Forms.ListBox
  Private pnlGore As New Panel()
  Private FixniColXLS As Boolean = False
  Private PrzTabela As Boolean = False
  Private bIzlezPriPrazen As Boolean = False
  Private sPrn As String = ""
  Private sCustomPrn As String = ""

  Private Opisi As String()
	Private ImaOpisi As Boolean = False
	Protected pvCollection As New ParameterValues
	Private pdvImePret As New ParameterDiscreteValue
	Private pdvAdresa As New ParameterDiscreteValue
	Private pdvSMesto As New ParameterDiscreteValue
	Private pdvAltBoja As New ParameterDiscreteValue
  Private PrikVredn As String = Zemi.PrikVredn
  Private ProcitajKonfig As New Zemi
  ''' <summary>
  ''' Both settings are read from configuration once per instance and passed through Konv.ObjVoStr
  ''' before being stored as strings.
  ''' </summary>
  Private RepShading As String = Konv.ObjVoStr(Zemi.ZemiKonfig("RepShading"))
  Private RepLinii As String = Konv.ObjVoStr(Zemi.ZemiKonfig("RepLinii"))
  Private iPecDokFakt As Integer
  Private iPecDokOrgEd As Integer
  Private iPecDokTipDok As Integer
  Private iPecDokBrDok As Integer
  Private iiMozeFakt As Integer = 0
  Private bSpecKolonaCR As DataGridIfc.SpecKolonaCTAB
  Private bSpecKolonaImeCR As String
  Public gAvtor As String = ""
  Public gKoment As String = ""
  ''' <summary>
  ''' Built once, when the instance is created, from ImeNaUserot and today's date formatted as an
  ''' eight-digit day-month-year folder name under a fixed root.
  ''' </summary>
  Private DirZaAttach As String = "C:\ib\wtrg\Data\Attach\" + ImeNaUserot + "\" + Format(Date.Now, "ddMMyyyy")
  Private WithEvents btnDiagram As New System.Windows.Forms.Button
  Private bProsecnaSirinaChar As Integer
  Private FLXGDef As FLXGIfc.FLXGDefinicija
  Private pnlFLXG As New System.Windows.Forms.Panel
  Private FLXG_acSpremniVrednosti() As Object
  Private FLXG_SufiksXml As String
  Private FLXG_dsTek As DataSet
  Private FLXG_KoloniZaLW() As KoloniOdGridot
  Private FLXG_BeseGrupiranje As String = ""
  Private FLXG_BeseFilter As String = ""
  Private FLXG_BeseMasterFilter As String = ""
  Private FLXG_BesePodreduvanje As String = ""
  Private FLXG_BeseDetalniRediciGrupa As String = ""
  Private bFLXG_DatOd As Date
  Private bFLXG_DatDo As Date
  Private bFLXG_DatReplace As String
  Private bFLXG_ImeDatOd As String
  Private bFLXG_ImeDatDo As String
  Private bptrPodg As Form
  Private bFLXG_KontrVredn() As FLXGIfc.KontrVredn
  Private SiteSubRepProc As String = "---------------------"
  ''' <summary>
  ''' The parameter is read and trimmed once per instance, so later changes to it do not affect a
  ''' form that is already open.
  ''' </summary>
  Private bPecatiRptKopce As String = TekParam.ZemiStr("PecatiRptKopce").Trim()
  Private WithEvents pd As New System.Windows.Forms.PrintDialog
  Private WithEvents crKopcePecati As New System.Windows.Forms.Button
  Private WithEvents pFLXG As FLXGIfc
  Protected WithEvents gTabelata As DataTable
  Protected WithEvents gTabelataOrig As DataTable
  Private WithEvents bTimer As System.Windows.Forms.Timer
  Private WithEvents bTimerResize As System.Windows.Forms.Timer

  ''' <summary>
  ''' These Shared values are kept between instances, so a value set by one form is seen by every
  ''' other instance of this class.
  ''' </summary>
  Private Shared sPaperFormat As String = ""
  Public Shared bZatvGridKogaIzbraNesto As Boolean = False
  Public Shared sLokalPrn As String = ""
  Public Shared bImaAltPrn As Boolean = False

  Private components As System.ComponentModel.IContainer

  ''' <summary>
  ''' Only creates the container and sets the caption; unlike the other constructor, it does not
  ''' call NacrtajEkran or set the report fields.
  ''' </summary>
  Public Sub New()
    MyBase.New()
    InitializeComponent()
  End Sub

  ''' <summary>
  ''' Disposes the components container only on an explicit Dispose, not during finalisation, then
  ''' lets the base Form dispose its own resources.
  ''' </summary>
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing AndAlso Not (components Is Nothing) Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    components = New System.ComponentModel.Container()
    Me.Text = "IzvPreglOpst"
  End Sub

  Public Sub New(ByVal ImeReport As String, ByVal ImeNaStoredProc As String, ByVal ReportNaslov As String, ByVal Komentar As String, ByVal Avtor As String)
    MyBase.New()
    ' Sets the same dashes that the field initialiser already gave.
    SiteSubRepProc = "---------------------"
    sImeRep = ImeReport
    sImeStProc = ImeNaStoredProc
    ' sImeRep and sImeStProc are already set when DajNaslovIzv runs; a non-empty result from it
    ' overrides ReportNaslov, while an empty string falls back to the passed title.
    Dim sNaslovIzv As String = DajNaslovIzv()
    If sNaslovIzv <> "" Then
      sNslRep = sNaslovIzv
    Else
      sNslRep = ReportNaslov
    End If
    NslRepLW = Konv.ObjVoStr(sNslRep)
    gAvtor = Avtor
    gKoment = Komentar
    ' Assigning to this WithEvents field attaches any handlers declared with Handles pFLXG, before
    ' the screen is built.
    pFLXG = New FLXGIfc
    ' A Nothing comment leaves sKomentar as Nothing. The length test uses the untrimmed text,
    ' while the cut is made on the trimmed text. A 200-character comment therefore becomes 125
    ' characters plus "**", 127 in all, and text of up to 127 characters is only trimmed.
    If Not Komentar Is Nothing Then
      If Komentar.Length > 127 Then
        sKomentar = Mid(Komentar.Trim(), 1, 125) & "**"
      Else
        sKomentar = Komentar.Trim()
      End If
    End If
    ' Same rule as for the comment: a 150-character author becomes its first 125 trimmed
    ' characters followed by "**", and Nothing leaves sAvtor as Nothing.
    If Not Avtor Is Nothing Then
      If Avtor.Length > 127 Then
        sAvtor = Mid(Avtor.Trim(), 1, 125) & "**"
      Else
        sAvtor = Avtor.Trim()
      End If
    End If
    InitializeComponent()
    NacrtajEkran()
  End Sub
End Class
