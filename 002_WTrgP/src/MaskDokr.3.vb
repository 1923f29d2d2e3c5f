Partial Public Class MaskDokr
    Inherits WTrgP.MaskOpst

    Private WithEvents txtMest As WTrgP.TugaSifra
    Private WithEvents lstOsnUslProd As WTrgP.OpstComboBox
    Private WithEvents lstDogBr As WTrgP.OpstComboBox
    Private WithEvents lbltxtRegion As System.Windows.Forms.Label
    ''' <summary>
    ''' Public, unlike most fields here, so code outside this form can read or replace these boxes
    ''' directly.
    ''' </summary>
    Public WithEvents txtDatum_dok As WTrgP.DatumTextBox
    Public WithEvents txtDatIspor As WTrgP.DatumTextBox
    Private WithEvents txtKasaPoDDV As WTrgP.NumTextBox
    Private WithEvents txtSifra_Pat As WTrgP.TugaSifra
    Public WithEvents txtSpremil As WTrgP.OpstTextBox
    Private WithEvents txtProekt As WTrgP.TugaSifra
    Private WithEvents txtKto As WTrgP.TugaSifra
    Private WithEvents MeniKomint As System.Windows.Forms.ContextMenu

End Class
