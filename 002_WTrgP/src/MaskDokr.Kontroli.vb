' Declares, as one part of the MaskDokr form class derived from MaskOpst, the checkboxes, text
' boxes, buttons, labels and timer the form works with, all as WithEvents fields so handlers with
' Handles clauses bind to them. Most are created with the form object; the TugaSifra fields and
' the timer are declared without New and stay Nothing until assigned.
Partial Public Class MaskDokr
	Inherits MaskOpst

	''' <summary>
	''' Public fields like this one can be read and set from outside the class, while the Dim fields
	''' are Private.
	''' </summary>
	Public WithEvents chkMagSoDanok As New OpstCheckBox
    ''' <summary>
    ''' No Tick handler can run until an instance is assigned to this field.
    ''' </summary>
    Private WithEvents bTimer As System.Windows.Forms.Timer
    Dim WithEvents cmdRealNar As New System.Windows.Forms.Button
    ''' <summary>
    ''' Assigning a new control to a WithEvents field detaches handlers from the old control and
    ''' attaches them to the new one.
    ''' </summary>
    Public WithEvents txtKojaSmetka As TugaSifra
#Region " Windows Form Designer generated code "

	Dim WithEvents cmdOdProfra As New System.Windows.Forms.Button

	Dim WithEvents txtDatum_dosp As New DatumTextBox
	Dim WithEvents txtRok As New NumTextBox
	Public WithEvents txtSifra_kup As TugaSifra
    Public WithEvents chkSoDanok As New OpstCheckBox
    Dim WithEvents cmdImport As New System.Windows.Forms.Button
    Dim WithEvents cmdPrikNar As New System.Windows.Forms.Button

    Public WithEvents txtUces As New NumTextBox
    Dim WithEvents lblAvtTreb As New System.Windows.Forms.LinkLabel
    Dim WithEvents btnKorVoSka As New System.Windows.Forms.Button
    Dim WithEvents cmdMarzaSite As New System.Windows.Forms.Button
    Dim WithEvents txtIspratnica As New OpstTextBox
    Dim WithEvents cmdMargento As New System.Windows.Forms.Button
    Public WithEvents txtKurs As New NumTextBox
    Dim WithEvents cmdOsveziKomercUsl As New System.Windows.Forms.Button
    Dim WithEvents cmdPrevzOdPlanPer As New System.Windows.Forms.Button
    Dim WithEvents btnKom As New System.Windows.Forms.Button
    Dim WithEvents cmdPoDatDrugaBaza As New System.Windows.Forms.Button
    Dim WithEvents cmdPrevzDokOdDrBaza As New System.Windows.Forms.Button
    Dim WithEvents cmdPrevzOdZal As New System.Windows.Forms.Button
    Dim WithEvents cmdAmbal As New System.Windows.Forms.Button
    Dim WithEvents cmdPoDatNar As New System.Windows.Forms.Button
    Dim WithEvents cmdPoDat As New System.Windows.Forms.Button
    Dim WithEvents cmdScanpal As New System.Windows.Forms.Button
    Public WithEvents chkOdbOpis As New OpstCheckBox
    Public WithEvents lblOdbOpis As New System.Windows.Forms.Label

    Public WithEvents chkNorrelorPredlVlezMarza As New OpstCheckBox
    Public WithEvents chkNorrelorPredlVlezMalo As New OpstCheckBox
    Public WithEvents chkPlatenDDV As New OpstCheckBox
    Dim WithEvents txtSifMas As TugaSifra
    Dim WithEvents txtSerBr As New NumTextBox
    Dim WithEvents txtVnesPoeni As New NumTextBox
    Dim WithEvents txtPTrosok As New NumTextBox
    Dim WithEvents txtPrev As TugaSifra
    ''' <summary>
    ''' These three multi-line boxes differ only by the one-letter argument passed to their
    ''' constructor.
    ''' </summary>
    Public WithEvents SlobTekst As New OpstTextMultBox("D")
    Public WithEvents SlobTekstUsl As New OpstTextMultBox("U")
    Dim WithEvents txtSpremac As TugaSifra
    Public WithEvents SlobTekstG As New OpstTextMultBox("G")
#End Region
End Class
