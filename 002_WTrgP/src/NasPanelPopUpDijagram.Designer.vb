Partial Class NasPanelPopUpDijagram

    Private grBox As New GroupBox
    Private WithEvents cmdBaraj As New Button
    Private WithEvents cmdKraj As New Button
    Private WithEvents optPie As New OpstRadioButton
    Private WithEvents optDough As New OpstRadioButton
    Private WithEvents optLine As New OpstRadioButton
    Private WithEvents optHorBar As New OpstRadioButton
    Private WithEvents optVertBar As New OpstRadioButton
    Private grboxOpt As New GroupBox
    Private lblTopX As New Label
    Private WithEvents txtTopX As New NumTextBox("0+")
    Private lblPrikOst As New Label
    Private WithEvents chPrikOst As New OpstCheckBox
    Private lblNaslovi As New Label
    Private WithEvents cboNaslovi As New OpstComboBox(ComboBoxStyle.DropDown, False)
    Private lblVredn As New Label
    Private WithEvents cboVredn As New OpstComboBox(ComboBoxStyle.DropDown, False)
    Private lblDolznaslov As New Label
    Private WithEvents txtDolzNaslov As New NumTextBox("0+")

End Class
