' Declares the screen's controls as private WithEvents fields of a partial class derived from
' ObrOpst: text, numeric and date boxes, radio buttons, a check box, labels, buttons, a tab page
' and list editors. Each field that uses New is built during field initialization, before the
' constructor body runs. WithEvents lets methods with Handles clauses on a field receive its
' events, and assigning a new object to the field moves those handlers to that object.
Partial Public Class ObrSMCenArtProdGen
    Inherits ObrOpst






    Private WithEvents txtVaziDo1 As New OpstTextBox

    Private WithEvents cmdSetMarzaX As New System.Windows.Forms.Button

    ''' <summary>
    ''' Declared without New, so txtSifArtX is Nothing until something assigns it; any member access
    ''' before then throws a NullReferenceException, and Handles clauses bind only once it is
    ''' assigned.
    ''' </summary>
    Private WithEvents txtSifArtX As WTrgP.TugaSifra
    Private WithEvents txtVaziOd1 As New OpstTextBox
    ''' <summary>
    ''' Built with right alignment and the string "0+", like txtCenaRX, txtNabStX and txtNabRX;
    ''' txtMarzaX, txtZalihaX, txtMarzaStX and txtZgolProcX use the constructor with no arguments.
    ''' </summary>
    Private WithEvents txtCenaX As New NumTextBox(HorizontalAlignment.Right, "0+")
    Private WithEvents txtCenaRX As New NumTextBox(HorizontalAlignment.Right, "0+")
    ''' <summary>
    ''' The tab page gets an empty string and TipoviEkrani.Obr.
    ''' </summary>
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Obr)
    Private WithEvents txtMarzaX As New NumTextBox
    Private WithEvents txtZalihaX As New NumTextBox
    Private WithEvents txtMarzaStX As New NumTextBox
    Private WithEvents txtNabStX As New NumTextBox(HorizontalAlignment.Right, "0+")
    Private WithEvents txtPrazen1 As New OpstTextBox
    Private WithEvents txtZgolProcX As New NumTextBox
    Private WithEvents txtNabRX As New NumTextBox(HorizontalAlignment.Right, "0+")
    Private WithEvents txtAktiven1 As New OpstTextBox
    ''' <summary>
    ''' Like txtSifArtX, this list editor and lstCenDob start as Nothing.
    ''' </summary>
    Private WithEvents lstCenGrOrgX As WTrgP.NasLstEd
    Private WithEvents cmdPrik2X As New System.Windows.Forms.Button
    Private WithEvents txtRedAkc1 As New OpstTextBox
    Private WithEvents txtXIdAkcCen As New OpstTextBox
    Private WithEvents txtId1 As New OpstTextBox
    Private WithEvents lstCenDob As WTrgP.NasLstEd
    ''' <summary>
    ''' Every DatumTextBox field here is constructed with OgranicuvanjaDatum.Nema.
    ''' </summary>
    Private WithEvents txtVaziOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtVaziDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents cmdEditCen As New System.Windows.Forms.Button
    Private WithEvents cmdNovCen As New System.Windows.Forms.Button
    ''' <summary>
    ''' Also declared without New, so it stays Nothing until assigned.
    ''' </summary>
    Private WithEvents txtWArt As WTrgP.TugaSifra
    Private WithEvents lbltxtWIDCen As New System.Windows.Forms.Label
    Private WithEvents lblWProcOsn As New System.Windows.Forms.Label
    Private WithEvents chkAktiven As New OpstCheckBox
    Private WithEvents lbltxtWProcOsn As New System.Windows.Forms.Label


    Private WithEvents optRedoven_W As New OpstRadioButton
    Private WithEvents optAkciski_W As New OpstRadioButton
    Private WithEvents optAkciski As New OpstRadioButton
    Private WithEvents optRedoven As New OpstRadioButton
    Private WithEvents txtImeCen As New OpstTextBox
    ''' <summary>
    ''' Despite the txt prefix, this field is a Label, not a text box.
    ''' </summary>
    Private WithEvents txtIDCen As New System.Windows.Forms.Label
    Private WithEvents txtWZemiVaznost As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents cmdNovCen_W As New System.Windows.Forms.Button
    Private WithEvents cmdIstorNabC_W As New System.Windows.Forms.Button
    Private WithEvents cmdPoOrgEd_W As New System.Windows.Forms.Button

    Private WithEvents cmdEditAkcCen_OTV As New System.Windows.Forms.Button
    Private WithEvents txtWVaziOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtWVaziDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents cmdNovAkcCen_OTV As New System.Windows.Forms.Button
    ''' <summary>
    ''' Passes "+0" with no alignment argument; the string's characters are in the reverse order of
    ''' the "0+" used by the price and purchase boxes above.
    ''' </summary>
    Private WithEvents txtWNovaCenaProd As New NumTextBox("+0")
    Private WithEvents txtVaziDo_OTV As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtWNovaMarzaProc As New NumTextBox("+0")
    Private WithEvents txtVaziOd_OTV As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents lbltxtYIdAkcCen As New System.Windows.Forms.Label
    Private WithEvents lbltxtIdAkcCen_OTV As New System.Windows.Forms.Label

    Private WithEvents txtKaskadno_DDD As New OpstTextBox
    Private WithEvents txtYVaziOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtYVaziDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtPresm_DDD As New OpstTextBox
    Private WithEvents txtYDefDatNabC As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtVaziDo_DDD As New OpstTextBox
End Class
