Partial Public Class MaskDokr
	Inherits MaskOpst

	''' <summary>
	''' WithEvents means any Handles clause on this field follows the instance assigned to it, so
	''' assigning a new control here moves those handlers to the new control.
	''' </summary>
	Public WithEvents chkMagSoDanok As OpstCheckBox
    ''' <summary>
    ''' A Windows Forms timer raises Tick on the UI thread, so its handler can touch the form's
    ''' controls directly but blocks the form while it runs.
    ''' </summary>
    Private WithEvents bTimer As System.Windows.Forms.Timer
    ''' <summary>
    ''' At class level, Dim makes a field Private, so only this class can reach these controls,
    ''' unlike the Public ones.
    ''' </summary>
    Dim WithEvents cmdRealNar As System.Windows.Forms.Button
    Public WithEvents txtKojaSmetka As TugaSifra
#Region " Windows Form Designer generated code "

	''' <summary>
	''' The Windows Forms designer rewrites this region, so hand edits here can be lost.
	''' </summary>
	Dim WithEvents cmdOdProfra As System.Windows.Forms.Button

	Dim WithEvents txtDatum_dosp As DatumTextBox
	Dim WithEvents txtRok As NumTextBox
	Public WithEvents txtSifra_kup As TugaSifra
    Public WithEvents chkSoDanok As OpstCheckBox
    Dim WithEvents cmdImport As System.Windows.Forms.Button
    Dim WithEvents cmdPrikNar As System.Windows.Forms.Button

    Public WithEvents txtUces As NumTextBox
    Dim WithEvents lblAvtTreb As System.Windows.Forms.LinkLabel
    Dim WithEvents btnKorVoSka As System.Windows.Forms.Button
    Dim WithEvents cmdMarzaSite As System.Windows.Forms.Button
    Dim WithEvents txtIspratnica As OpstTextBox
    Dim WithEvents cmdMargento As System.Windows.Forms.Button
    Public WithEvents txtKurs As NumTextBox
    Dim WithEvents cmdOsveziKomercUsl As System.Windows.Forms.Button
    Dim WithEvents cmdPrevzOdPlanPer As System.Windows.Forms.Button
    Dim WithEvents btnKom As System.Windows.Forms.Button
    Dim WithEvents cmdPoDatDrugaBaza As System.Windows.Forms.Button
    Dim WithEvents cmdPrevzDokOdDrBaza As System.Windows.Forms.Button
    Dim WithEvents cmdPrevzOdZal As System.Windows.Forms.Button
    Dim WithEvents cmdAmbal As System.Windows.Forms.Button
    Dim WithEvents cmdPoDatNar As System.Windows.Forms.Button
    Dim WithEvents cmdPoDat As System.Windows.Forms.Button
    Dim WithEvents cmdScanpal As System.Windows.Forms.Button
    Public WithEvents chkOdbOpis As OpstCheckBox
    Public WithEvents lblOdbOpis As System.Windows.Forms.Label

    Public WithEvents chkNorrelorPredlVlezMarza As OpstCheckBox
    Public WithEvents chkNorrelorPredlVlezMalo As OpstCheckBox
    Public WithEvents chkPlatenDDV As OpstCheckBox
    Dim WithEvents txtSifMas As TugaSifra
    Dim WithEvents txtSerBr As NumTextBox
    Dim WithEvents txtVnesPoeni As NumTextBox
    Dim WithEvents txtPTrosok As NumTextBox
    Dim WithEvents txtPrev As TugaSifra
    Public WithEvents SlobTekst As OpstTextMultBox
    Public WithEvents SlobTekstUsl As OpstTextMultBox
    Dim WithEvents txtSpremac As TugaSifra
    Public WithEvents SlobTekstG As OpstTextMultBox
#End Region
End Class
