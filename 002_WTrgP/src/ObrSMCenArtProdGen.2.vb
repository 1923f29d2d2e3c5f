Partial Public Class ObrSMCenArtProdGen
    Inherits ObrOpst






    ''' <summary>
    ''' WithEvents lets Handles clauses in other parts of this partial class bind to these controls.
    ''' Assigning a new control to a field detaches its handlers from the old control and attaches
    ''' them to the new one.
    ''' </summary>
    Private WithEvents txtVaziDo1 As WTrgP.OpstTextBox

    Private WithEvents cmdSetMarzaX As System.Windows.Forms.Button

    Private WithEvents txtSifArtX As WTrgP.TugaSifra
    Private WithEvents txtVaziOd1 As WTrgP.OpstTextBox
    Private WithEvents txtCenaX As WTrgP.NumTextBox
    Private WithEvents txtCenaRX As WTrgP.NumTextBox
    Private WithEvents MojTabOsnoven As WTrgP.OpstEdenTabPage
    Private WithEvents txtMarzaX As WTrgP.NumTextBox
    Private WithEvents txtZalihaX As WTrgP.NumTextBox
    Private WithEvents txtMarzaStX As WTrgP.NumTextBox
    Private WithEvents txtNabStX As WTrgP.NumTextBox
    Private WithEvents txtPrazen1 As WTrgP.OpstTextBox
    Private WithEvents txtZgolProcX As WTrgP.NumTextBox
    Private WithEvents txtNabRX As WTrgP.NumTextBox
    Private WithEvents txtAktiven1 As WTrgP.OpstTextBox
    Private WithEvents lstCenGrOrgX As WTrgP.NasLstEd
    Private WithEvents cmdPrik2X As System.Windows.Forms.Button
    Private WithEvents txtRedAkc1 As WTrgP.OpstTextBox
    Private WithEvents txtXIdAkcCen As WTrgP.OpstTextBox
    Private WithEvents txtId1 As WTrgP.OpstTextBox
    Private WithEvents lstCenDob As WTrgP.NasLstEd
    Private WithEvents txtVaziOd As WTrgP.DatumTextBox
    Private WithEvents txtVaziDo As WTrgP.DatumTextBox
    Private WithEvents cmdEditCen As System.Windows.Forms.Button
    Private WithEvents cmdNovCen As System.Windows.Forms.Button
    Private WithEvents txtWArt As WTrgP.TugaSifra
    Private WithEvents lbltxtWIDCen As System.Windows.Forms.Label
    Private WithEvents lblWProcOsn As System.Windows.Forms.Label
    Private WithEvents chkAktiven As WTrgP.OpstCheckBox
    Private WithEvents lbltxtWProcOsn As System.Windows.Forms.Label


    ''' <summary>
    ''' Windows Forms groups radio buttons by their parent container. Whether the _W pair excludes
    ''' optAkciski and optRedoven therefore depends on where each is added, not on these
    ''' declarations.
    ''' </summary>
    Private WithEvents optRedoven_W As WTrgP.OpstRadioButton
    Private WithEvents optAkciski_W As WTrgP.OpstRadioButton
    Private WithEvents optAkciski As WTrgP.OpstRadioButton
    Private WithEvents optRedoven As WTrgP.OpstRadioButton
    Private WithEvents txtImeCen As WTrgP.OpstTextBox
    ''' <summary>
    ''' Despite its txt prefix this is a Label, so it only displays a value and never takes user
    ''' input.
    ''' </summary>
    Private WithEvents txtIDCen As System.Windows.Forms.Label
    Private WithEvents txtWZemiVaznost As WTrgP.DatumTextBox
    Private WithEvents cmdNovCen_W As System.Windows.Forms.Button
    Private WithEvents cmdIstorNabC_W As System.Windows.Forms.Button
    Private WithEvents cmdPoOrgEd_W As System.Windows.Forms.Button

    Private WithEvents cmdEditAkcCen_OTV As System.Windows.Forms.Button
    Private WithEvents txtWVaziOd As WTrgP.DatumTextBox
    Private WithEvents txtWVaziDo As WTrgP.DatumTextBox
    Private WithEvents cmdNovAkcCen_OTV As System.Windows.Forms.Button
    Private WithEvents txtWNovaCenaProd As WTrgP.NumTextBox
    Private WithEvents txtVaziDo_OTV As WTrgP.DatumTextBox
    Private WithEvents txtWNovaMarzaProc As WTrgP.NumTextBox
    Private WithEvents txtVaziOd_OTV As WTrgP.DatumTextBox
    Private WithEvents lbltxtYIdAkcCen As System.Windows.Forms.Label
    Private WithEvents lbltxtIdAkcCen_OTV As System.Windows.Forms.Label

    Private WithEvents txtKaskadno_DDD As WTrgP.OpstTextBox
    Private WithEvents txtYVaziOd As WTrgP.DatumTextBox
    Private WithEvents txtYVaziDo As WTrgP.DatumTextBox
    Private WithEvents txtPresm_DDD As WTrgP.OpstTextBox
    Private WithEvents txtYDefDatNabC As WTrgP.DatumTextBox
    Private WithEvents txtVaziDo_DDD As WTrgP.OpstTextBox
End Class
