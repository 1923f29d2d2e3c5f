' Declares the private WithEvents fields that hold the MaskArt form's numeric, date and text
' boxes, check boxes, buttons, picture box, label and context menu, so that methods of the class
' can bind to their events with Handles clauses.
Partial Public Class MaskArt
    Inherits MaskOpst

    #Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Each field is Nothing until a control is assigned to it, so reading a member of one before
    ''' then throws NullReferenceException.
    ''' </summary>
    Private WithEvents txtPCena5 As NumTextBox
    Private WithEvents txtPCena6 As NumTextBox
    Private WithEvents txtParcVoArt As NumTextBox
    Private WithEvents txtBarKod As BarTextBox
    ''' <summary>
    ''' Because the field is WithEvents, assigning a new menu detaches any Handles-bound handlers
    ''' from the old instance and attaches them to the new one.
    ''' </summary>
    Private WithEvents DesnoMeniSlika As Windows.Forms.ContextMenu
    Private WithEvents pboxSlika As Windows.Forms.PictureBox
    Private WithEvents chkSezonski As OpstCheckBox
    Private WithEvents chkIskluci As OpstCheckBox
    Private WithEvents txtPresmNabCena As NumTextBox
    Private WithEvents chkPromotiven As OpstCheckBox

    Private WithEvents lbltxtZaliha As Windows.Forms.Label
    Private WithEvents txtProdCena As NumTextBox
    Private WithEvents txtArtSabl As TugaSifra
    Private WithEvents txtDeklArt As OpstTextMultBox
    Private WithEvents txtKolkuDrg As NumTextBox
    ''' <summary>
    ''' Private access limits these fields to the members of MaskArt, across all its partial parts;
    ''' code in the base class MaskOpst cannot reach them.
    ''' </summary>
    Private WithEvents cmdIstorProdC As Windows.Forms.Button
    Private WithEvents txtSifra_ATC As TugaSifra
    Private WithEvents chkDozvoliRabat As OpstCheckBox
    Private WithEvents txtSpecena As NumTextBox
    Private WithEvents txtFakturna As NumTextBox
    Private WithEvents cmdIstorNabC As Windows.Forms.Button
    Private WithEvents txtSpecRabat As NumTextBox
    Private WithEvents txtSpecRabatDo As DatumTextBox
    Private WithEvents cmdProdC As Windows.Forms.Button
    Private WithEvents txtUces As NumTextBox
    Private WithEvents txtDatArtMozeNarPoc As DatumTextBox
    Private WithEvents cmdNabC As Windows.Forms.Button
    Private WithEvents txtSif_Depoz_Amb As TugaSifra
    Private WithEvents cmdKomercUsl As Windows.Forms.Button
    Private WithEvents txtSifra_VelSkala As TugaSifra
    Private WithEvents txtForsVelic As StrTextBox
    Private WithEvents txtKolicZaNar As NumTextBox
    Private WithEvents txtForsBoja As StrTextBox
    Private WithEvents lstBarKod As NasLstEd
    Private WithEvents txtDatArtMozeNarKr As DatumTextBox
    Private WithEvents txtPodTipUsl As StrTextBox
    Private WithEvents lblBarBrandIme As OpstTextBox
    Private WithEvents txtBarBrand As TugaSifra
    Private WithEvents txtDatArtMozePriemPoc As DatumTextBox
    Private WithEvents txtNomPakuv As OpstTextBox

    Private WithEvents txtVoPDA As StrTextBox
    Private WithEvents txtSirina As NumTextBox

    Private WithEvents txtGotcena As NumTextBox
    Private WithEvents txtDatArtKr As DatumTextBox

    Private WithEvents txtMalcena As NumTextBox
    Private WithEvents txtPCena4 As NumTextBox
    ''' <summary>
    ''' A Handles clause can name only events that the field's declared type exposes, so changing a
    ''' type here constrains every handler bound to that field.
    ''' </summary>
    Private WithEvents txtDatArtPoc As DatumTextBox

#End Region

End Class
