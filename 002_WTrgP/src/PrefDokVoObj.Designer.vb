Partial Class PrefDokVoObj
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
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
        Me.Name = "PrefDokVoObj"

    End Sub

    Friend WithEvents lblPrevzemam As New System.Windows.Forms.Label
    Friend WithEvents lblGr As New System.Windows.Forms.Label
    Friend WithEvents lblKomint As New System.Windows.Forms.Label
    Friend WithEvents lblKatArt As New System.Windows.Forms.Label
    Friend WithEvents lblDokr As New System.Windows.Forms.Label
    Friend WithEvents lblNar As New System.Windows.Forms.Label
    Friend WithEvents lblRazl As New System.Windows.Forms.Label
    Friend WithEvents stsGr As New System.Windows.Forms.ProgressBar
    Friend WithEvents stsKomint As New System.Windows.Forms.ProgressBar
    Friend WithEvents stsKatArt As New System.Windows.Forms.ProgressBar
    Friend WithEvents stsDokr As New System.Windows.Forms.ProgressBar
    Friend WithEvents stsNar As New System.Windows.Forms.ProgressBar
    Friend WithEvents stsRazl As New System.Windows.Forms.ProgressBar

    Friend lblStsGr As New System.Windows.Forms.Label
    Friend lblStsKom As New System.Windows.Forms.Label
    Friend lblStsArt As New System.Windows.Forms.Label
    Friend lblStsDok As New System.Windows.Forms.Label
    Friend lblStsNar As New System.Windows.Forms.Label
    Friend lblStsRazl As New System.Windows.Forms.Label

    Private lblTekGr As New System.Windows.Forms.Label
    Private lblTekKom As New System.Windows.Forms.Label
    Private lblTekArt As New System.Windows.Forms.Label
    Private lblTekDok As New System.Windows.Forms.Label
    Private lblTekNar As New System.Windows.Forms.Label
    Private lblTekRazl As New System.Windows.Forms.Label

    Friend WithEvents cmdPocni As New System.Windows.Forms.Button
    Friend WithEvents cmdKraj As New System.Windows.Forms.Button

    Private lblDatOd As New System.Windows.Forms.Label
    Private lblDatDo As New System.Windows.Forms.Label

    Friend WithEvents txtDatOd As New WTrgP.DatumTextBox
    Friend WithEvents txtDatDo As New WTrgP.DatumTextBox
    Friend WithEvents optSamoNar As New WTrgP.OpstRadioButton
    Friend WithEvents optSoNar As New WTrgP.OpstRadioButton
    Friend WithEvents optBezNar As New WTrgP.OpstRadioButton
    Friend WithEvents grboxNar As New System.Windows.Forms.GroupBox

    Private lblArtOd As New System.Windows.Forms.Label
    Private lblArtDo As New System.Windows.Forms.Label

    Friend WithEvents txtArtOd As New WTrgP.NumTextBox("0+")
    Friend WithEvents txtArtDo As New WTrgP.NumTextBox("0+")
    Friend WithEvents optSamoRazl As New WTrgP.OpstRadioButton
    Friend WithEvents optSoRazl As New WTrgP.OpstRadioButton
    Friend WithEvents optBezRazl As New WTrgP.OpstRadioButton
    Friend WithEvents grboxRazl As New System.Windows.Forms.GroupBox
    Friend WithEvents chkBezMatic As New System.Windows.Forms.CheckBox
    Friend WithEvents lvwStatus As New System.Windows.Forms.ListView
    Friend WithEvents cRBr As New System.Windows.Forms.ColumnHeader
    Friend WithEvents cSifMark As New System.Windows.Forms.ColumnHeader
    Friend WithEvents cImeMark As New System.Windows.Forms.ColumnHeader
    Friend WithEvents cOrgEd As New System.Windows.Forms.ColumnHeader
    Friend WithEvents cIP As New System.Windows.Forms.ColumnHeader
    Friend WithEvents cBaza As New System.Windows.Forms.ColumnHeader
    Friend WithEvents cRaboti As New System.Windows.Forms.ColumnHeader
    Friend WithEvents cStatus As New System.Windows.Forms.ColumnHeader
    Friend WithEvents cOEKnizi As New System.Windows.Forms.ColumnHeader
    Friend WithEvents cIsprateni As New System.Windows.Forms.ColumnHeader
    Friend WithEvents cGreski As New System.Windows.Forms.ColumnHeader
    Friend WithEvents cPostoecki As New System.Windows.Forms.ColumnHeader

End Class
