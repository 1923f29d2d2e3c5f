' Builds a Windows Forms dialog whose controls, counters and flags are all field initializers,
' created in declaration order right after the base constructor runs and before
' InitializeComponent. The constructor then applies the designer settings and calls NacrtajEkran
' last, so NacrtajEkran sees every control already built and the form already sized and named.
' Both TugaSifra fields receive a label that is declared earlier, so that label already exists
' when they are constructed.
Imports System.Data.SqlClient

Partial Public Class PrefDokVoDrFirma
    Inherits System.Windows.Forms.Form

    Dim ZapisiKonfObj As Integer = 0
    Dim ZapisiKonfObjMatic As Integer = 0
    Dim cnCen As SqlConnection
    Dim PostapkataVoTek As Boolean = False

    Dim grboxZemi As New GroupBox
    Dim grboxPrati As New GroupBox
    Dim lblSifOE As New Label
    Dim lblImeOE As New Label
    ''' <summary>
    ''' lblImeOE must stay declared above this line; moving it below would pass Nothing to the
    ''' TugaSifra constructor.
    ''' </summary>
    Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOE, Nothing)

    ''' <summary>
    ''' WithEvents lets Handles clauses attach to these controls, unlike the plain Friend labels
    ''' further down.
    ''' </summary>
    Friend WithEvents lblPrevzemam As New System.Windows.Forms.Label
    Friend WithEvents lblGr As New System.Windows.Forms.Label
    Friend WithEvents lblKomint As New System.Windows.Forms.Label
    Friend WithEvents lblKatArt As New System.Windows.Forms.Label
    Friend WithEvents lblDrZaArt As New System.Windows.Forms.Label
    Friend WithEvents lblNar As New System.Windows.Forms.Label
    Friend WithEvents lblDrZaKom As New System.Windows.Forms.Label
    Friend WithEvents stsGr As New System.Windows.Forms.ProgressBar
    Friend WithEvents stsKomint As New System.Windows.Forms.ProgressBar
    Friend WithEvents stsKatArt As New System.Windows.Forms.ProgressBar
    Friend WithEvents stsDrZaArt As New System.Windows.Forms.ProgressBar
    Friend WithEvents stsNar As New System.Windows.Forms.ProgressBar
    Friend WithEvents stsDrZaKom As New System.Windows.Forms.ProgressBar

    Friend lblStsGr As New System.Windows.Forms.Label
    Friend lblStsKom As New System.Windows.Forms.Label
    Friend lblStsArt As New System.Windows.Forms.Label
    Friend lblStsDok As New System.Windows.Forms.Label
    Friend lblStsNar As New System.Windows.Forms.Label
    Friend lblstsDrZaKom As New System.Windows.Forms.Label
    Dim lblTekGr As New Label
    Dim lblTekKom As New Label
    Dim lblTekArt As New Label
    Dim lblTekDok As New Label
    Dim lblTekNar As New Label
    Dim lblTekRazl As New Label
    Dim lblTekIOS As New Label

    Friend WithEvents cmdPocni As New System.Windows.Forms.Button
    Friend WithEvents cmdKraj As New System.Windows.Forms.Button

    Dim lblDatOd As New Label
    Dim lblDatDo As New Label
    Friend WithEvents txtDatOd As New DatumTextBox
    Friend WithEvents txtDatDo As New DatumTextBox
    Dim lblBrDena As New Label
    Private WithEvents txtBrDena As New NumTextBox

    Dim chPratiDok As New OpstCheckBox
    Dim chPratiNar As New OpstCheckBox
    Dim chFinDok As New OpstCheckBox
    Dim chPratiArt As New OpstCheckBox
    Dim chPratiKom As New OpstCheckBox
    Dim chPratiPodSifr As New OpstCheckBox

    Dim chZemiArt As New OpstCheckBox
    Dim chZemiKom As New OpstCheckBox
    Dim chZemiPodSifrArt As New OpstCheckBox
    Dim chZemiPodSifrKom As New OpstCheckBox

    Dim chSamoOsnPod As New OpstCheckBox

    Dim lblSifDok As New Label
    Dim lblImeDok As New Label
    ''' <summary>
    ''' As with txtSifOE, lblImeDok must be declared first or the constructor receives Nothing.
    ''' </summary>
    Dim txtSifDok As New TugaSifra("TipDok", lblImeDok, Nothing, True)

    Friend WithEvents cmdZemi As New System.Windows.Forms.Button

    Dim lblStatus As New Label
    Dim txtOznDrugObj As New OpstTextBox

    Dim Rbr As Integer = 0
    ''' <summary>
    ''' Stays Nothing until assigned.
    ''' </summary>
    Dim TekOrgEd As String

    Dim RbrArt As Integer
#Region "Windows Form Designer generated code "
    Public Sub New()
        ' MyBase.New must come first; VB runs the field initializers straight after it.
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Runs after InitializeComponent so that it works on a form whose size, scaling and name
        ' are already set.
        NacrtajEkran()
    End Sub
    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' Disposing is False on the finalizer path, where managed objects such as the components
        ' container must not be touched.
        If Disposing Then
            ' Guards against components still being Nothing, which is the case if
            ' InitializeComponent never ran.
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        ' The base form is disposed on both the explicit and the finalizer path.
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(776, 325)
        Me.Name = "PrefKomerc"
    End Sub
#End Region

    ''' <summary>
    ''' These headers and the ListView are declared without New, so they stay Nothing until
    ''' assigned, and WithEvents handlers attach only at that assignment.
    ''' </summary>
    Friend WithEvents SifPrima As System.Windows.Forms.ColumnHeader
    Friend WithEvents cRBr As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvwStatus As System.Windows.Forms.ListView
    Friend WithEvents BrDok As System.Windows.Forms.ColumnHeader
    Friend WithEvents SifDok As System.Windows.Forms.ColumnHeader
    Friend WithEvents Status As System.Windows.Forms.ColumnHeader
    Friend WithEvents SifOE As System.Windows.Forms.ColumnHeader
    Friend WithEvents Opis As System.Windows.Forms.ColumnHeader

End Class
