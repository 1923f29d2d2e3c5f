Partial Public Class NorrelorSMLikv

#Region " Windows Form Designer generated code "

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
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(900, 365)
        Me.Name = "NorrelorSMLikv"
    End Sub

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblKomint As New System.Windows.Forms.Label
    Public lblImeKomint As New System.Windows.Forms.Label
    Public WithEvents txtKomint As TugaSifra = New TugaSifra("Komint", 6, lblImeKomint, Nothing)
    Private lblInterenBroj As New System.Windows.Forms.Label
    Private lblIdentif_br As New System.Windows.Forms.Label
    Private lblIspratnica As New System.Windows.Forms.Label
    Private lblDatum_dok As New System.Windows.Forms.Label
    Private lblRok As New System.Windows.Forms.Label
    Private lblToc200 As New System.Windows.Forms.Label
    Private lblDatum_dosp As New System.Windows.Forms.Label
    Private lblKto As New System.Windows.Forms.Label
    Private lblImeKto As New System.Windows.Forms.Label
    Private lblImaDDV As New System.Windows.Forms.Label
    Public lbltxtInterenBroj As New System.Windows.Forms.Label
    Public WithEvents txtIdentif_br As New OpstTextBox
    Public WithEvents txtIspratnica As New OpstTextBox
    Public WithEvents txtDatum_dok As New DatumTextBox
    Public WithEvents txtRok As New NumTextBox("+0")
    Public WithEvents txtToc200 As New NumTextBox
    Public WithEvents lbltxtPoPresmToc200 As New System.Windows.Forms.Label
    Public WithEvents txtDatum_dosp As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Public WithEvents txtKto As TugaSifra = New TugaSifra("Anal", 10, lblImeKto, Nothing)
    Public WithEvents chkPlatenDDV As New OpstCheckBox

#End Region

End Class
