' Declares the controls of a form that derives from MaskOpst. Each control is held in a WithEvents
' field, so any method of this class with a Handles clause naming the field receives that
' control's events. Assigning a new instance to a field detaches those handlers from the old
' object and attaches them to the new one.
Partial Public Class MaskArt
    Inherits MaskOpst

#Region " Windows Form Designer generated code "
    ''' <summary>
    ''' These fields are Private, so Handles clauses that bind to them work only inside this class,
    ''' not in classes derived from it.
    ''' </summary>
    Private WithEvents chkStatusArt As WTrgP.OpstCheckBox
    Private WithEvents txtDatArtMozePriemKr As WTrgP.DatumTextBox
    Private WithEvents txtAktiven As WTrgP.StrTextBox
    Private WithEvents MojArtikl As WTrgP.BazaArtikl
    Private WithEvents txtTipEtik As WTrgP.OpstTextBox
    Private WithEvents txtSifra As WTrgP.Kluc

    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread, so a Tick handler can read and set the
    ''' controls declared here directly, without marshalling.
    ''' </summary>
    Private WithEvents bTimer As System.Windows.Forms.Timer
    Private WithEvents txtPatRef As WTrgP.TugaSifra
    Private WithEvents txtPatMan As WTrgP.TugaSifra
    Private WithEvents MojTabKarakt2 As WTrgP.OpstEdenTabPage
    Private WithEvents txtDenIsp As WTrgP.NumTextBox
    Private WithEvents chkBlokadaPop As WTrgP.OpstCheckBox
    Private WithEvents txtPoteklo As WTrgP.OpstTextBox
    Private WithEvents chkSeVodiNaZal As WTrgP.OpstCheckBox
    Private WithEvents txtIzvorNab As WTrgP.OpstTextBox
    Private WithEvents txtZemja As WTrgP.TugaSifra
    Private WithEvents txtPresmGrupa As WTrgP.NumTextBox
    Private WithEvents txtKategArt As WTrgP.OpstTextBox
    Private WithEvents txtTipEtalon As WTrgP.StrTextBox
    Private WithEvents txtGrupa_Marza As WTrgP.TugaSifra
    Private WithEvents txtKolicEtalon As WTrgP.NumTextBox
    Private WithEvents txtGrupa_GrOrg As WTrgP.TugaSifra
    Private WithEvents txtDenZaRokIspor As WTrgP.NumTextBox
    Private WithEvents chkPrivLabel As WTrgP.OpstCheckBox
    Private WithEvents txtBrivalin As WTrgP.NumTextBox
    Private WithEvents txtLayOutUnit As WTrgP.TugaSifra
    Private WithEvents txtEdM As WTrgP.StrTextBox
    Private WithEvents lstEdMera As WTrgP.OpstTugaComboBox
    Private WithEvents txtAltEdM As WTrgP.StrTextBox
    Private WithEvents txtMatUsl As WTrgP.StrTextBox
    Private WithEvents txtTekGr As WTrgP.TugaSifra
    Private WithEvents txtMakProiz As WTrgP.StrTextBox
    Private WithEvents txtPopustM As WTrgP.StrTextBox
    Private WithEvents txtTipArtZal As WTrgP.TugaSifra
    Private WithEvents txtMarza As WTrgP.NumTextBox
    Private WithEvents txtMinS As WTrgP.NumTextBox
    Private WithEvents txtMaxS As WTrgP.NumTextBox
    Private WithEvents txtOptS As WTrgP.NumTextBox
    Private WithEvents txtTekPGr As WTrgP.TugaSifra
    Private WithEvents txtVolumen As WTrgP.NumTextBox
    Private WithEvents MojTabDM5 As WTrgP.OpstEdenTabPage
    Private WithEvents txtKtoAnal As WTrgP.TugaSifra
    Private WithEvents txtKoef As WTrgP.NumTextBox
    Private WithEvents txtProcKalo As WTrgP.NumTextBox
    Private WithEvents txtAvtNar As WTrgP.StrTextBox
    Private WithEvents txtStil As WTrgP.TugaSifra
    ''' <summary>
    ''' This is the only field typed as the standard Windows Forms Button. Its Click event reaches
    ''' only methods that name this field in a Handles clause or attach a handler explicitly.
    ''' </summary>
    Private WithEvents cmdGrKup As System.Windows.Forms.Button
    Private WithEvents txtDolzinaPak As WTrgP.NumTextBox
#End Region

End Class
