' Declares the form's document-entry controls as WithEvents fields so their events can be bound
' with Handles clauses, and creates most of them when the form is constructed.
Partial Public Class MaskDokr
    Inherits WTrgP.MaskOpst

    ''' <summary>
    ''' Has no New, so it stays Nothing until assigned, as do the other TugaSifra fields.
    ''' </summary>
    Private WithEvents txtMest As WTrgP.TugaSifra
    ''' <summary>
    ''' DropDownList style allows only picking an existing entry, not typing free text.
    ''' </summary>
    Private WithEvents lstOsnUslProd As New WTrgP.OpstComboBox(ComboBoxStyle.DropDownList, False)
    Private WithEvents lstDogBr As New WTrgP.OpstComboBox(ComboBoxStyle.DropDownList, False)
    Private WithEvents lbltxtRegion As New System.Windows.Forms.Label
    Public WithEvents txtDatum_dok As New WTrgP.DatumTextBox
    Public WithEvents txtDatIspor As New WTrgP.DatumTextBox
    Private WithEvents txtKasaPoDDV As New WTrgP.NumTextBox
    Private WithEvents txtSifra_Pat As WTrgP.TugaSifra
    Public WithEvents txtSpremil As New WTrgP.OpstTextBox
    Private WithEvents txtProekt As WTrgP.TugaSifra
    Private WithEvents txtKto As WTrgP.TugaSifra
    Private WithEvents MeniKomint As New System.Windows.Forms.ContextMenu

End Class
